' Shared report launchers that each turn a set of filter strings into a stored-procedure call and
' hand it to an IzvPreglMatic report window. Each routine follows the same path. It may first
' build description lines through DajKoment and PolniKoment and read them back from the shared
' sInfo array. It then configures a SqlCommand on the shared connection cn with the timeout from
' TekOpc.TimeOutGolem, constructs the report, attaches the command with PostTekRep, sets any
' report-specific flags and calls Startuvaj. An empty filter string is sent as DBNull instead of
' an empty value, so the procedure receives an explicit null, and the window is shown only for
' output target "E" or "G".
Imports System.Data.SqlClient
Partial Public Class IzvMatic

    ''' <summary>
    ''' Dates arrive as text and go through Konv.TxtVoDate, and the brand code goes through
    ''' Konv.ObjVoInt, so any non-empty value must be in a form those converters accept.
    ''' </summary>
    Public Shared Sub ArtPromLok(ByVal EkranPrinter As String, ByVal DatOd As String, ByVal DatDo As String,
    ByVal ArtOd As String, ByVal ArtDo As String, ByVal KomOd As String, ByVal KomDo As String, ByVal Gr As String,
    ByVal Podg As String, ByVal Brand As String, ByVal Lok As String)
        Dim Sqlc As SqlCommand = New SqlCommand
        Dim izv As IzvPreglMatic
        Dim ImeRep As String = "crArtPromLok"
        Dim ImeProc As String = "sp_PreglKatLokProm"
        Dim NaslovVoRep As String = "PREGLED NA PROMENA NA LOKACIJA"
        Dim Orient As String = "P"
        Dim Opis As String = ""
        Dim Opis1 As String = ""
        Dim VoKomp As String = ""
        Dim ofer As String = ""

        ' Arguments are positional: dates go in the fourth and fifth slots, article and partner
        ' ranges in the next four, group and subgroup in the eleventh and twelfth, and brand in
        ' the fourteenth. The other routines here use the same slots for the article range, group
        ' and subgroup.
        DajKoment("", "", "", DatOd, DatDo, ArtOd, ArtDo, KomOd, KomDo, "", Gr, Podg, "", Brand, "", "", "", "", "", "", "")
        ' sInfo is read only after PolniKoment(Koment) has run, so this call must stay between
        ' DajKoment and the reads below.
        PolniKoment(Koment)
        Opis = sInfo(0)
        Opis1 = sInfo(1)
        VoKomp = sInfo(2)
        ofer = sInfo(3)

        With Sqlc
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = ImeProc

            If DatOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", Konv.TxtVoDate(DatOd)))
            End If

            If DatDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", Konv.TxtVoDate(DatDo)))
            End If

            If ArtOd <> "" Then
                .Parameters.Add(New SqlParameter("@Sif_Art_Od", ArtOd))
            Else
                .Parameters.Add(New SqlParameter("@Sif_Art_Od", DBNull.Value))
            End If

            If ArtDo <> "" Then
                .Parameters.Add(New SqlParameter("@Sif_Art_Do", ArtDo))
            Else
                .Parameters.Add(New SqlParameter("@Sif_Art_Do", DBNull.Value))
            End If

            If KomOd <> "" Then
                .Parameters.Add(New SqlParameter("@Komint_Od", KomOd))
            Else
                .Parameters.Add(New SqlParameter("@Komint_Od", DBNull.Value))
            End If

            If KomDo <> "" Then
                .Parameters.Add(New SqlParameter("@Komint_Do", KomDo))
            Else
                .Parameters.Add(New SqlParameter("@Komint_Do", DBNull.Value))
            End If
            '---
            If Podg <> "" Then
                .Parameters.Add(New SqlParameter("@Podgrupa", Podg))
            Else
                .Parameters.Add(New SqlParameter("@Podgrupa", DBNull.Value))
            End If

            If Gr <> "" Then
                .Parameters.Add(New SqlParameter("@Grupa", Gr))
            Else
                .Parameters.Add(New SqlParameter("@Grupa", DBNull.Value))
            End If
            '---
            If Brand <> "" Then
                ' The brand is bound as an integer, while the article, partner, group, subgroup
                ' and location codes are bound as the strings given.
                .Parameters.Add(New SqlParameter("@Sifra_Drg", Konv.ObjVoInt(Brand)))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Drg", DBNull.Value))
            End If

            If Lok <> "" Then
                .Parameters.Add(New SqlParameter("@Nova_Lok", Lok))
            Else
                .Parameters.Add(New SqlParameter("@Nova_Lok", DBNull.Value))
            End If

        End With

        ' The report object gets the title and both description lines first; output target and
        ' orientation are set next, and the command is attached with PostTekRep before Startuvaj
        ' runs.
        izv = New IzvPreglMatic(ImeRep, ImeProc, NaslovVoRep, Opis, Opis1)
        izv.Text = NaslovVoRep
        izv.OutPutNa = EkranPrinter
        izv.Orientacija = Orient
        izv.PostTekRep(Sqlc)
        izv.Startuvaj()
        ' Only the screen targets "E" and "G" open the window; for any other target value the
        ' window is not shown.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            izv.Show()
        End If
    End Sub

    ''' <summary>
    ''' Norm overview per organisational-unit group. PrikSur becomes a "D"/"N" flag for the report.
    ''' OrgEdCeni both filters the command as an integer code and switches a second report flag on.
    ''' </summary>
    Public Shared Sub PreglNormGOrgEd(ByVal EkranPrinter As String, ByVal KoiOE As String,
    ByVal ArtOd As String, ByVal ArtDo As String, ByVal SurOd As String, ByVal SurDo As String,
    ByVal PrikSur As DaNe, ByVal OrgEdCeni As String)

        Dim Sqlc As SqlCommand = New SqlCommand
        Dim izv As IzvPreglMatic
        Dim Greska As Greski
        Dim ImeRep As String = "crPrNormGOrgEd"
        Dim ImeProc As String = "sp_PregledGSostav"
        Dim NaslovVoRep As String = "PREGLED NA NORMATIVI PO GRUPI NA ORG. EDINICI"
        Dim Orient As String = "P"
        Dim Opis As String = ""
        Dim Opis1 As String = ""
        ' cenPostoi defaults to "D" and drops to "N" only when PrikSur is DaNe.Ne. CeniDa is "D"
        ' whenever an OrgEdCeni code is given; for example, OrgEdCeni "3" yields CeniDa "D" and
        ' @Sifra_OE_Ceni 3.
        Dim cenPostoi As String = "D"
        Dim CeniDa As String = "N"
        If PrikSur = DaNe.Ne Then
            cenPostoi = "N"
        End If
        If OrgEdCeni <> "" Then
            CeniDa = "D"
        End If
        DajKoment(OrgEdCeni, "", KoiOE, "", "", ArtOd, ArtDo, "", "", "", "", "", "", "", "", "", "", "", "", "", "")
        PolniKoment(Koment)
        Opis = sInfo(0)
        Opis1 = sInfo(1)
        ' Raw-material names are appended to Opis1 only when a lookup succeeds. If SurOd "100" has
        ' the name X and SurDo "200" has the name Y, Opis1 gains "surovina od 100 X do 200 Y". A
        ' failed lookup drops its part, so a found SurDo alone adds just " do 200 Y". No separator
        ' precedes the text, so it runs straight on from what PolniKoment produced.
        If SurOd <> "" OrElse SurDo <> "" Then
            Dim Sur1 As New BazaArtikl
            If Sur1.Podigni(SurOd, PodigniOpcii.Postoecki, Greska) Then
                Opis1 = Opis1 & "surovina od " & SurOd & " " & Sur1.ImeArt
            End If
            Dim Sur2 As New BazaArtikl
            If Sur2.Podigni(SurDo, PodigniOpcii.Postoecki, Greska) Then
                Opis1 = Opis1 & " do " & SurDo & " " & Sur2.ImeArt
            End If
        End If
        '--------------------
        With Sqlc
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = ImeProc

            If ArtOd <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtOd))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
            End If

            If ArtDo <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtDo))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
            End If

            If SurOd <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Sur_Od", SurOd))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Sur_Od", DBNull.Value))
            End If

            If SurDo <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Sur_Do", SurDo))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Sur_Do", DBNull.Value))
            End If
            ' KoiOE is sent as text, while OrgEdCeni is converted to an integer with
            ' Konv.ObjVoInt.
            If KoiOE <> "" Then
                .Parameters.Add(New SqlParameter("@Sif_GrOrg", KoiOE))
            Else
                .Parameters.Add(New SqlParameter("@Sif_GrOrg", DBNull.Value))
            End If
            If OrgEdCeni <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE_Ceni", Konv.ObjVoInt(OrgEdCeni)))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE_Ceni", DBNull.Value))
            End If
        End With

        izv = New IzvPreglMatic(ImeRep, ImeProc, NaslovVoRep, Opis, Opis1)
        izv.Text = NaslovVoRep
        izv.OutPutNa = EkranPrinter
        izv.Orientacija = Orient
        izv.PostTekRep(Sqlc)
        ' Both flags are passed after PostTekRep and before Startuvaj.
        izv.PrikSur(cenPostoi)
        izv.PrikCena(CeniDa)
        izv.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            izv.Show()
        End If
    End Sub
    ''' <summary>
    ''' Event-log overview. DajKoment is not used here: the description is built directly from the
    ''' log name and the time range.
    ''' </summary>
    Public Shared Sub PregledLog(ByVal EkranPrinter As String, ByVal ImeLog As String, ByVal OdKoga As String,
    ByVal DoKoga As String, ByVal KakovRep As KakovReport)

        Dim Sqlc As SqlCommand = New SqlCommand
        Dim izv As IzvPreglMatic
        Dim ImeRep As String = "crPregledLog"
        Dim ImeProc As String = "sp_Pregl_Log"
        Dim NaslovVoRep As String = "PREGLED NA NASTANI"
        Dim VoPecat As String = "S"
        Dim Orient As String = "P"
        Dim Opis As String = ""
        Dim Opis1 As String = ""
        Dim ImeArtVr As String = ""
        Dim SifArtVr As String = ""

        ' The incoming target is overwritten, so this report always goes to the screen, and the
        ' Show call below always runs.
        EkranPrinter = "E"

        ' The standard report needs a log name: a blank or whitespace-only ImeLog shows the VnIme
        ' message and returns before any command is built. Any other report kind skips this check
        ' and switches to the detail procedure and its report.
        If KakovRep = KakovReport.Standarden Then
            If ImeLog.Trim = "" Then
                Msg.Por("VnIme") : Exit Sub
            End If
        Else
            ImeProc = "sp_Pregl_Log_Detal"
            ImeRep = "crPreglLogDet"
        End If

        ' Opis puts the log name on the first line and " od <from> do <to>" on the second; empty
        ' bounds still leave the words od and do in place.
        Opis = ImeLog & vbCrLf & " od " & OdKoga & " do " & DoKoga
        '---------------------------------------------------
        With Sqlc
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = ImeProc

            If ImeLog <> "" Then
                .Parameters.Add(New SqlParameter("@ImeLog", ImeLog))
            Else
                .Parameters.Add(New SqlParameter("@ImeLog", DBNull.Value))
            End If

            ' Bounds are parsed with Convert.ToDateTime under the current culture, so text that
            ' does not parse throws a FormatException here instead of being sent as null. The
            ' lower bound is bound under the name @Koga.
            If OdKoga <> "" Then
                .Parameters.Add(New SqlParameter("@Koga", System.Convert.ToDateTime(OdKoga)))
            Else
                .Parameters.Add(New SqlParameter("@Koga", DBNull.Value))
            End If

            If DoKoga <> "" Then
                .Parameters.Add(New SqlParameter("@DoKoga", System.Convert.ToDateTime(DoKoga)))
            Else
                .Parameters.Add(New SqlParameter("@DoKoga", DBNull.Value))
            End If

        End With

        izv = New IzvPreglMatic(ImeRep, ImeProc, NaslovVoRep, Opis, Opis1)
        izv.Text = NaslovVoRep
        izv.OutPutNa = EkranPrinter
        izv.Orientacija = Orient
        izv.PostTekRep(Sqlc)
        izv.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            izv.Show()
        End If
    End Sub
    ''' <summary>
    ''' Analytic-account overview filtered by class and by a part of the account code; Klasa goes
    ''' into the nineteenth DajKoment slot.
    ''' </summary>
    Public Shared Sub PregAnal(ByVal EkranPrinter As String, ByVal Klasa As String, ByVal SifKtoDel As String)

        Dim Sqlc As SqlCommand = New SqlCommand
        Dim izv As IzvPreglMatic
        Dim ImeRep As String = "crPrAnal"
        Dim ImeProc As String = "sp_PreglAnal"
        Dim NaslovVoRep As String = "PREGLED NA ANALITI^KI KONTA"
        Dim Opis As String = ""
        Dim Opis1 As String = ""
        Dim Orient As String = "P"
        DajKoment("", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", Klasa, "", "")

        ' The title is swapped for report language HR or SR before the report is constructed, so
        ' the chosen text reaches both the report and the window caption.
        If Zemi.JazikIzv = "HR" OrElse Zemi.JazikIzv = "SR" Then NaslovVoRep = "PREGLED ANALITI^KIH KONTA"
        PolniKoment(Koment)
        Opis = sInfo(0)
        Opis1 = sInfo(1)
        With Sqlc
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = ImeProc

            If Klasa <> "" Then
                .Parameters.Add(New SqlParameter("@Klasa", Klasa))
            Else
                .Parameters.Add(New SqlParameter("@Klasa", DBNull.Value))
            End If
            If SifKtoDel <> "" Then
                .Parameters.Add(New SqlParameter("@DelSifKto", SifKtoDel))
            Else
                .Parameters.Add(New SqlParameter("@DelSifKto", DBNull.Value))
            End If
        End With
        izv = New IzvPreglMatic(ImeRep, ImeProc, NaslovVoRep, Opis, Opis1)
        izv.Text = NaslovVoRep
        izv.OutPutNa = EkranPrinter
        izv.Orientacija = Orient
        izv.PostTekRep(Sqlc)
        izv.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            izv.Show()
        End If
    End Sub

    ''' <summary>
    ''' Category-hierarchy overview. Unlike the other routines it sets no Orientacija, leaving
    ''' whatever IzvPreglMatic has by default.
    ''' </summary>
    Public Shared Sub PreglKatHier(ByVal EkranPrinter As String, _
    ByVal sifHier As String, ByVal PrikStrIme As DaNe)
        Dim PrikazStrIme As String = "N"
        Dim sqlc As SqlCommand = New SqlCommand
        Dim izv As IzvPreglMatic
        Dim ImeRep As String = "crPrKatHier"
        Dim ImeProc As String = "sp_PregledKatHier"
        Dim NaslovVoRep As String = "PREGLED NA KATEGORII"
        Dim Opis As String = ""
        Dim Opis1 As String = ""
        ' The DaNe choice is turned into "D" or "N" text and handed to the report through
        ' PrKatartStrIme after the command is attached.
        If PrikStrIme = DaNe.Da Then PrikazStrIme = "D"

        DajKoment("", "", "", "", "", "", "", "", "", "", "", "", "", "", "", _
                "", "", "", sifHier, "", "")
        '---------------------------------------------------------------
        PolniKoment(Koment)
        Opis = sInfo(0)
        Opis1 = sInfo(1)
        With sqlc
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = ImeProc

            If sifHier <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_KHier", sifHier))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_KHier", DBNull.Value))
            End If
        End With
        izv = New IzvPreglMatic(ImeRep, ImeProc, NaslovVoRep, Opis, Opis1)
        izv.Text = NaslovVoRep
        izv.OutPutNa = EkranPrinter
        izv.PostTekRep(sqlc)
        izv.PrKatartStrIme(PrikazStrIme)
        izv.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            izv.Show()
        End If
    End Sub

    ''' <summary>
    ''' Price list by article subgroup, filtered by a TipKup range, a subgroup range, a group and a
    ''' margin range. Podr is not sent to the procedure but given to the report through
    ''' izv.AvtoCenPodgr, and SvrtiKoloni chooses how the report is started.
    ''' </summary>
    Public Shared Sub AvtoCenPodgr(ByVal EkranPrinter As String, ByVal TipKup As String, ByVal TipKupDo As String, _
    ByVal Podg As String, ByVal PodgDo As String, ByVal Gr As String, ByVal MarzaOd As String, _
    ByVal MarzaDo As String, ByVal Podr As String, ByVal SvrtiKoloni As Boolean)

        Dim sqlc As SqlCommand = New SqlCommand
        Dim izv As IzvPreglMatic
        Dim procedura, Naslov, ImeRep, NazivNaMark, Opis, Opis1, Orient, TipPodr, VoKomp As String
        procedura = "sp_Pregl_CenPoPodgr"
        Naslov = "CENOVNIK PO PODGRUPI NA ARTIKLI"
        ImeRep = "crAvtoCenPodgr"
        NazivNaMark = ""
        Opis1 = ""
        Opis = ""
        VoKomp = ""
        Orient = "P"
        ' TipPodr is fixed at "TS" and is always sent as @Tip_Podr, whatever the other arguments
        ' are.
        TipPodr = "TS"
        '--------------------------------------------
        DajKoment("", "", "", "", "", "", "", "", "", "", Gr, Podg, "", "", "", "", "", "", "", TipKup, TipKupDo)
        PolniKoment(Koment)
        ' The first description line is kept in NazivNaMark and passed in the Opis position of the
        ' report constructor; Opis itself stays empty.
        NazivNaMark = sInfo(0)
        Opis1 = sInfo(1)


        ' Margins are appended to Opis1 without a label: MarzaOd "10" with MarzaDo "25" adds "10
        ' do 25", while MarzaDo "25" alone adds " do 25".
        If MarzaOd <> "" Then Opis1 = Opis1 & MarzaOd
        If MarzaDo <> "" Then Opis1 = Opis1 & " do " & MarzaDo
        '---------------------------------------------------
        With sqlc
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = procedura

            If TipKup = "" Then
                .Parameters.Add(New SqlParameter("@TipKup_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@TipKup_Od", TipKup))
            End If
            If TipKupDo = "" Then
                .Parameters.Add(New SqlParameter("@TipKup_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@TipKup_Do", TipKupDo))
            End If

            If Podg = "" Then
                .Parameters.Add(New SqlParameter("@Podelba_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Podelba_Od", Podg))
            End If

            If PodgDo = "" Then
                .Parameters.Add(New SqlParameter("@Podelba_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Podelba_Do", PodgDo))
            End If

            If Gr = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Gr", Gr))
            End If
            '--marzi----------------
            If MarzaOd = "" Then
                .Parameters.Add(New SqlParameter("@Marza_Od", DBNull.Value))
            Else
                ' Margins are bound as decimals through Konv.ObjVoDec, whereas the other filters
                ' stay strings.
                .Parameters.Add(New SqlParameter("@Marza_Od", Konv.ObjVoDec(MarzaOd)))
            End If

            If MarzaDo = "" Then
                .Parameters.Add(New SqlParameter("@Marza_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Marza_Do", Konv.ObjVoDec(MarzaDo)))
            End If
            .Parameters.Add(New SqlParameter("@Tip_Podr", TipPodr))
        End With

        izv = New IzvPreglMatic(ImeRep, procedura, Naslov, NazivNaMark, Opis1)
        izv.Text = Naslov
        izv.OutPutNa = EkranPrinter
        izv.Orientacija = Orient
        izv.PostTekRep(sqlc)
        izv.AvtoCenPodgr(Podr)
        ' With SvrtiKoloni the report starts with the "rot" argument; otherwise the parameterless
        ' Startuvaj is used, as in the other routines.
        If SvrtiKoloni = True Then
            izv.Startuvaj("rot")
        Else
            izv.Startuvaj()
        End If
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            izv.Show()
        End If
    End Sub
End Class
