' Builds material reports for one article or for packaging, each printed or shown through an
' IzvPreglMater report. Every method follows the same path: it checks its inputs and looks up code
' records to build heading text (OpisRep, and in SpecAmb also Kriterium), then fills a
' stored-procedure SqlCommand on the shared connection cn. Empty filter strings are sent as
' DBNull. The method then creates the report and hands it the command through PostTekRep, calls a
' report-specific setup method, then Startuvaj, and shows the report only for output "E" or "G".
' KarticaArt also runs an opening-balance procedure first, and KartArtSerBr adds a second command
' as a sub-report.
Imports System.Data.SqlClient

Partial Public Class IzvMater

    ''' <summary>
    ''' Builds the article card. The opening quantities and values up to the start date are fetched
    ''' first; the movement procedure is prepared but not executed here, since PostTekRep receives
    ''' it. Procedure names and the title depend on TekParam.DaliAvic, the user's NabavniCeni
    ''' privilege, the output target and the Ambalaza flag. The report layout is chosen by Ambalaza.
    ''' </summary>
    Public Shared Sub KarticaArt(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal ArtikalOd As String, ByVal Komintent As String, ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal RastOpagj As RastiOpagja, ByVal KoiOE As String, ByVal Ambalaza As DaNe, ByVal wKomerc As String, ByVal DajTekSost As DaNe)
        Dim cmd As New SqlCommand
        Dim cmd1 As New SqlCommand
        Dim Rep As IzvPreglMater
        Dim MatTab As String
        Dim VleznaKol As Decimal
        Dim IzleznaKol As Decimal
        Dim VleznaVr As Decimal
        Dim IzleznaVr As Decimal
        Dim OpisRep As String
        Dim Kriterium As String
        Dim cmdTxt As String
        Dim Greska As Greski

        ' wStoredP1 and wStoredP2 are both handed to the IzvPreglMater constructor, but only
        ' wStoredP2 becomes the CommandText of cmd.
        Dim wStoredP1 As String = "crKartArtVar1"
        Dim wStoredP2 As String = "sp_stavr_kartart_kup"

        Dim wIme As String
        wIme = UCase(resOpisi.GetStrRob("rt-kartart_var1"))
        Dim Orientacija As String = "P"
        Dim PrRazBoiZaOE As String = "R"
        VleznaKol = 0
        IzleznaKol = 0

        Dim VrednostV As Decimal = 0
        Dim VrednostI As Decimal = 0
        Dim PrikaziAmb As String = "N"
        Dim DaliTekSost As String = "N"
        ' Without the NabavniCeni privilege under DaliAvic "D", wStoredP1 always switches to the
        ' quantity-only variant, but wStoredP2 switches only for output "G". Example: privilege
        ' "N" with output "E" gives crKartArtVar1Kolic together with sp_stavr_kartart_kup.
        If TekParam.DaliAvic = "D" Then
            If TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) = "N" Then
                wStoredP1 = "crKartArtVar1Kolic"
                If EkranPrinter = "G" Then
                    wStoredP2 = "sp_stavr_kartart_kup_kol"
                End If
            End If
        End If
        ' wVkZal is passed to NajdiZalGrp and shown later in lblSpecInfo. It keeps its default 0
        ' when no default group is set, and the label is then left untouched.
        Dim wGrupa As String = TekParam.DefGrupaOrgZal
        Dim wVkZal As Decimal
        If wGrupa <> "" Then
            UnvMater.NajdiZalGrp(wGrupa, ArtikalOd, wVkZal)
        End If
        ' An empty article ends the method with a message and no report, but only after the group
        ' stock lookup above has already run.
        If ArtikalOd = "" Then
            Msg.Por("VnArtikl")
            Exit Sub
        End If

        ' PrRazBoiZaOE defaults to "R" and becomes "O" only for RastiOpagja.Opagjacki. It is
        ' passed on to KArt or KartAmb.
        If RastOpagj = RastiOpagja.Opagjacki Then
            PrRazBoiZaOE = "O"
        End If

        If DajTekSost = DaNe.Da Then
            DaliTekSost = "D"
        End If

        ' OpisRep starts as Nothing, which VB concatenation treats as an empty string. Each header
        ' line is added only when Podigni returns True, so a code that is not found is left out of
        ' the heading without any message.
        If SifOrgEd <> "" Then
            Dim OE As New BazaOrgEd
            If OE.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska) Then
                OpisRep = OpisRep & SifOrgEd & " " & OE.ImeOE & vbNewLine
            End If
        End If

        If ArtikalOd <> "" Then
            Dim Art As New BazaArtikl
            If Art.Podigni(ArtikalOd, PodigniOpcii.Postoecki, Greska) Then
                ' Under DaliAvic "D" the article line shows AltIme2 between the code and the name,
                ' separated by two spaces.
                If TekParam.DaliAvic = "D" Then
                    OpisRep = OpisRep & ArtikalOd & "  " & Art.AltIme2 & "  " & Art.ImeArt & vbNewLine
                Else
                    OpisRep = OpisRep & ArtikalOd & " " & Art.ImeArt & vbNewLine
                End If
            End If
        End If

        If Komintent <> "" Then
            Dim Kup As New BazaKomint
            If Kup.Podigni(Komintent, PodigniOpcii.Postoecki, Greska) Then
                ' The customer line is the last header line and gets no trailing newline.
                OpisRep = OpisRep & Komintent & " " & Kup.ImeKup.Trim & ""
            End If
        End If

        ' The packaging card overrides wStoredP1 and the resource title even if the privilege
        ' branch above changed them, but wStoredP2 stays as chosen. PrikaziAmb turns "D" only when
        ' a customer is also given.
        If Ambalaza = DaNe.Da Then
            wStoredP1 = "crKartAmb"
            wIme = "KARTICA NA AMBALA@A"
            If Komintent <> "" Then
                PrikaziAmb = "D"
            End If
        End If

        ' The opening balance is queried only when DatDokOd is set. Without a start date all four
        ' totals stay 0 and the card starts from zero.
        With cmd1
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_stavr_prom_art"

            If DatDokOd <> "" Then
                .Parameters.Clear()
                If Komintent = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", Komintent))
                End If
                If wKomerc = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Obj", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Obj", wKomerc))
                End If
                If SifOrgEd = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
                Else
                    ' SifOrgEd must be numeric: CInt raises InvalidCastException for other text.
                    ' The second command uses CShort, which also raises OverflowException outside
                    ' -32768..32767.
                    .Parameters.Add(New SqlParameter("@Sifra_OE", CInt(SifOrgEd)))
                End If
                If KoiOE = "" Then
                    .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
                End If
                If ArtikalOd = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Art", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Art", ArtikalOd))
                End If
                ' The order dates and the document start date go as DBNull. Only the document end
                ' date is bounded, to the day before DatDokOd, so the totals cover movements
                ' before the report period. Example: a period starting on day D gives totals
                ' through day D−1.
                .Parameters.Add(New SqlParameter("@Datum_Nal_Od", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Datum_Nal_Do", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DBNull.Value))
                If DatDokOd <> "" Then
                    .Parameters.Add(New SqlParameter("@Datum_Dok_Do", (DateAdd(DateInterval.Day, -1, CDate(DatDokOd)))))
                Else
                    .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value))
                End If
                ' Both flags are sent as "D" whatever the user's privileges are.
                .Parameters.Add(New SqlParameter("@SoDDV", "D"))
                .Parameters.Add(New SqlParameter("@PoProdaznaC", "D"))

                ' The four outputs are decimals with scale 4. CDec raises InvalidCastException if
                ' the procedure leaves any of them as DBNull, so each must come back set.
                .Parameters.Add(New SqlParameter("@Vlez", SqlDbType.Decimal))
                .Parameters("@Vlez").Value = DBNull.Value
                .Parameters("@Vlez").Scale = 4
                .Parameters("@Vlez").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Izlez", SqlDbType.Decimal))
                .Parameters("@Izlez").Value = DBNull.Value
                .Parameters("@Izlez").Scale = 4
                .Parameters("@Izlez").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Vr_Vlez", SqlDbType.Decimal))
                .Parameters("@Vr_Vlez").Value = DBNull.Value
                .Parameters("@Vr_Vlez").Scale = 4
                .Parameters("@Vr_Vlez").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Vr_Izlez", SqlDbType.Decimal))
                .Parameters("@Vr_Izlez").Value = DBNull.Value
                .Parameters("@Vr_Izlez").Scale = 4
                .Parameters("@Vr_Izlez").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                ' Output values are mapped as Vlez→VleznaKol, Vr_Vlez→VrednostV, Izlez→IzleznaKol
                ' and Vr_Izlez→VrednostI. These are the opening figures passed to the report.
                VleznaKol = CDec(.Parameters("@Vlez").Value)
                VrednostV = CDec(.Parameters("@Vr_Vlez").Value)
                IzleznaKol = CDec(.Parameters("@Izlez").Value)
                VrednostI = CDec(.Parameters("@Vr_Izlez").Value)
            End If
        End With
        ' The movement command uses the larger TimeOutGolem and gets the dates exactly as entered,
        ' unlike cmd1. It is only prepared here; the report receives it through PostTekRep.
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = wStoredP2

            .Parameters.Clear()
            ' DajTekSost is converted into the "D"/"N" string that the procedure receives.
            .Parameters.Add(New SqlParameter("@DajTekSost", DaliTekSost))
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", CShort(SifOrgEd)))
            End If
            If KoiOE = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
            End If
            If ArtikalOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art", ArtikalOd))
            End If
            If Komintent = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup", Komintent))
            End If
            If wKomerc = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Obj", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Obj", wKomerc))
            End If
            If DatDokOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", CDate(DatDokOd)))
            End If
            If DatDokDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", CDate(DatDokDo)))
            End If
        End With
        ' The report calls run in the same order in every method here: construct, set Text and
        ' output, PostTekRep, the layout method, Startuvaj, then Show.
        Rep = New IzvPreglMater(wStoredP1, wStoredP2, wIme, OpisRep, Kriterium)
        Rep.Text = wIme
        Rep.gSifraOe = SifOrgEd
        Rep.gGrupaOe = KoiOE
        Rep.OutPutNa = EkranPrinter
        Rep.Orientacija = Orientacija
        Rep.PostTekRep(cmd)
        ' The group stock label uses the resource caption followed by wVkZal in default ToString
        ' formatting.
        If wGrupa <> "" Then
            Rep.lblSpecInfo.Text = resTek.GetStrRob("g-vkzal") & "  " & wVkZal.ToString
        End If
        ' KArt and KartAmb both get the opening totals and the colour flag; KartAmb also gets
        ' PrikaziAmb.
        If Ambalaza = DaNe.Ne Then
            Rep.KArt(VleznaKol, IzleznaKol, VrednostV, VrednostI, PrRazBoiZaOE)
        Else
            Rep.KartAmb(VleznaKol, IzleznaKol, VrednostV, VrednostI, PrRazBoiZaOE, PrikaziAmb)
        End If

        ' Under DaliAvic "D" the printout language is set to "EN" and the heading font is
        ' switched.
        If TekParam.DaliAvic = "D" Then
            Rep.JazikZaPec = "EN"
            Rep.SetFontNaslovLat()
        End If
        ' Startuvaj gets name/value pairs for the opening quantities only, not the values. Users
        ' without the NabavniCeni privilege get the extra "ogrnab" argument.
        If TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) = "N" Then
            Rep.Startuvaj(New Object() {"KolicV", VleznaKol, "KolicI", IzleznaKol}, "ogrnab")
        Else
            Rep.Startuvaj(New Object() {"KolicV", VleznaKol, "KolicI", IzleznaKol})
        End If
        ' Any other EkranPrinter value only runs Startuvaj and opens no window.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If
    End Sub

    ''' <summary>
    ''' Builds the card for one serial number, with the deregistration records attached as a
    ''' sub-report. Unlike KarticaArt, a missing NabavniCeni privilege under DaliAvic "D" refuses
    ''' the report, before the article is even checked.
    ''' </summary>
    Public Shared Sub KartArtSerBr(ByVal EkranPrinter As String, ByVal ArtikalOd As String, ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal SerBr As String)
        If TekParam.DaliAvic = "D" Then
            If TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) = "N" Then
                Msg.Kazi("nedov-ovlast")
                Exit Sub
            End If
        End If

        Dim cmd As New SqlCommand
        Dim cmd1 As SqlCommand
        Dim Rep As IzvPreglMater
        Dim OpisRep As String
        Dim Kriterium As String
        Dim cmdTxt As String
        Dim Greska As Greski

        Dim wStoredP1 As String = "crKartArtSerBr"
        Dim wStoredP2 As String = "sp_KarticaNaSerBr"
        Dim wIme As String = "KARTICA NA ARTIKL"

        If ArtikalOd = "" Then
            Msg.Por("VnArtikl")
            Exit Sub
        End If

        Dim Art As New BazaArtikl
        If Art.Podigni(ArtikalOd, PodigniOpcii.Postoecki, Greska) Then
            OpisRep = OpisRep & ArtikalOd & " " & Art.ImeArt & vbNewLine
        End If
        ' The serial number line is always appended, even when the article lookup fails or SerBr
        ' is empty.
        OpisRep = OpisRep & "Seriski broj: " & SerBr
        ' Article and serial number are sent as given. The check above guarantees a non-empty
        ' article, but an empty SerBr goes as an empty string, not DBNull.
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = wStoredP2

            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Art", ArtikalOd))
            .Parameters.Add(New SqlParameter("@SeriskiBr", SerBr))
            If DatDokOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", CDate(DatDokOd)))
            End If
            If DatDokDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", CDate(DatDokDo)))
            End If
        End With
        Rep = New IzvPreglMater(wStoredP1, wStoredP2, wIme, OpisRep, Kriterium)
        Rep.Text = wIme
        Rep.OutPutNa = EkranPrinter
        Rep.PostTekRep(cmd)

        ''Odjavi na seriski broj
        cmd1 = New SqlCommand
        ' The sub-report command repeats the main filters with the standard timeout. It is
        ' registered through PostSubReport under its procedure name after PostTekRep and before
        ' Startuvaj.
        With cmd1
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_OdjavaNaSerBr"

            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Art", ArtikalOd))
            .Parameters.Add(New SqlParameter("@SeriskiBr", SerBr))
            If DatDokOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", CDate(DatDokOd)))
            End If
            If DatDokDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", CDate(DatDokDo)))
            End If
            Rep.PostSubReport(cmd1, "sp_OdjavaNaSerBr")
        End With
        ' Startuvaj runs without parameters because this card passes no opening totals.
        Rep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If
    End Sub

    ''' <summary>
    ''' Builds the packaging balance report. Unlike KarticaArt, every filter is optional, including
    ''' the article, and no opening balance is fetched.
    ''' </summary>
    Public Shared Sub SostAmb(ByVal EkranPrinter As String, ByVal ArtikalOd As String, ByVal Komintent As String, ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal wKomerc As String)
        Dim cmd As New SqlCommand
        Dim cmd1 As New SqlCommand
        Dim Rep As IzvPreglMater
        Dim MatTab As String
        Dim OpisRep As String
        Dim Kriterium As String
        Dim cmdTxt As String
        Dim Greska As Greski

        Dim wStoredP1 As String = "crSostAmb"
        Dim wStoredP2 As String = "sp_AmbalazaPoKomint"

        Dim wIme As String
        wIme = "SOSTOJBA NA AMBALA@A"
        Dim Orientacija As String = "P"
        Dim PostoiKup As String = "N"

        If ArtikalOd <> "" Then
            Dim Art As New BazaArtikl
            If Art.Podigni(ArtikalOd, PodigniOpcii.Postoecki, Greska) Then
                OpisRep = OpisRep & ArtikalOd & " " & Art.ImeArt & vbNewLine
            End If
        End If

        ' PostoiKup becomes "D" as soon as a customer code is given, even if its lookup fails. It
        ' is passed to Rep.SostAmb to choose the layout.
        If Komintent <> "" Then
            PostoiKup = "D"
            Dim Kup As New BazaKomint
            If Kup.Podigni(Komintent, PodigniOpcii.Postoecki, Greska) Then
                OpisRep = OpisRep & "Komintent: " & Komintent & " " & Kup.ImeKup.Trim() & ""
            End If
        End If

        ' This procedure takes its dates as @Datum_Od and @Datum_Do, not the @Datum_Dok_* names
        ' used by the card procedures.
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = wStoredP2

            .Parameters.Clear()
            If ArtikalOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art", ArtikalOd))
            End If
            If Komintent = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup", Komintent))
            End If
            If wKomerc = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Obj", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Obj", wKomerc))
            End If
            If DatDokOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", CDate(DatDokOd)))
            End If
            If DatDokDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", CDate(DatDokDo)))
            End If
        End With
        Rep = New IzvPreglMater(wStoredP1, wStoredP2, wIme, OpisRep, Kriterium)
        Rep.Text = wIme
        Rep.OutPutNa = EkranPrinter
        ' Orientation is fixed to "P" here. SpecAmb leaves it unset.
        Rep.Orientacija = Orientacija
        Rep.PostTekRep(cmd)
        Rep.SostAmb(PostoiKup)
        Rep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If
    End Sub

    ''' <summary>
    ''' Builds the packaging specification by organizational unit. The unit or group goes into
    ''' OpisRep, while the period, article and customer go into Kriterium.
    ''' </summary>
    Public Shared Sub SpecAmb(ByVal EkranPrinter As String, ByVal ArtikalOd As String, ByVal Komintent As String, ByVal DatOd As String, ByVal DatDo As String, ByVal OrgEd As String, ByVal KoiOE As String, ByVal wKomerc As String)
        Dim cmd As New SqlCommand
        Dim cmd1 As New SqlCommand
        Dim Rep As IzvPreglMater
        Dim OpisRep As String
        Dim Kriterium As String
        Dim cmdTxt As String
        Dim Greska As Greski

        Dim wStoredP1 As String = "crSpecAmb"
        Dim wStoredP2 As String = "sp_Ambalaza_PoOrged"

        Dim wIme As String
        wIme = "SPECIFIKACIJA NA SOSTOJBA NA AMBALA@A"
        Dim PostoiKup As String = "N"
        ' OpisRep is assigned rather than appended. When both OrgEd and KoiOE resolve, only the
        ' group line remains.
        If OrgEd <> "" Then
            Dim wOrgEd As New BazaOrgEd
            If wOrgEd.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska) Then
                OpisRep = OrgEd & " " & wOrgEd.ImeOE & vbNewLine
            End If
        End If

        If KoiOE <> "" Then
            Dim wGrupa As New BazaGrOrg
            If wGrupa.Podigni(KoiOE, PodigniOpcii.Postoecki, Greska) Then
                OpisRep = KoiOE & " " & wGrupa.ImeGrOrg & vbNewLine
            End If
        End If

        ' The period line is built only when DatOd is set, and DatDo is formatted alongside it
        ' even when empty.
        If DatOd <> "" Then
            Kriterium = "od " & Konv.DateTimeVoDat(DatOd) & " do " & Konv.DateTimeVoDat(DatDo) & vbNewLine
        End If

        If ArtikalOd <> "" Then
            Dim Art As New BazaArtikl
            If Art.Podigni(ArtikalOd, PodigniOpcii.Postoecki, Greska) Then
                Kriterium = Kriterium & ArtikalOd & " " & Art.ImeArt & vbNewLine
            End If
        End If

        ' As in SostAmb, PostoiKup depends only on a customer code being entered, not on a
        ' successful lookup.
        If Komintent <> "" Then
            PostoiKup = "D"
            Dim Kup As New BazaKomint
            If Kup.Podigni(Komintent, PodigniOpcii.Postoecki, Greska) Then
                Kriterium = Kriterium & "Komintent: " & Komintent & " " & Kup.ImeKup.Trim() & ""
            End If
        End If

        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = wStoredP2

            .Parameters.Clear()
            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Oe", DBNull.Value))
            Else
                ' The unit code is converted with Konv.ObjVoInt here, not with the direct CInt or
                ' CShort casts used in KarticaArt.
                .Parameters.Add(New SqlParameter("@Sifra_Oe", Konv.ObjVoInt(OrgEd)))
            End If
            If KoiOE = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
            End If
            If ArtikalOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art", ArtikalOd))
            End If
            If Komintent = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup", Komintent))
            End If
            If wKomerc = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Obj", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Obj", wKomerc))
            End If
            If DatOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", CDate(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", CDate(DatDo)))
            End If
        End With
        Rep = New IzvPreglMater(wStoredP1, wStoredP2, wIme, OpisRep, Kriterium)
        Rep.Text = wIme
        Rep.OutPutNa = EkranPrinter
        Rep.PostTekRep(cmd)
        ' SpAmb receives PostoiKup between PostTekRep and Startuvaj, the same position the other
        ' layout methods take.
        Rep.SpAmb(PostoiKup)
        Rep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If
    End Sub

End Class
