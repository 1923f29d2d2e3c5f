' Builds and launches two commercial reports on the IzvKomerc class, each by filling a
' stored-procedure SqlCommand and handing it to an IzvPreglKomerc form. PodgAnPr runs a sales
' analysis; its subtitle and status line describe the active filters, mostly only when KojIzv is
' "P". NaracZalMMO prepares orders from min/max/optimal stock and adds filter descriptions through
' IzvPreglOpisi.PopolniOpisi. Both methods follow the same order: build the texts, set the
' connection, timeout and parameters, construct the form, pass it the command, start it, then show
' it for screen output.
Imports VB = Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient

Partial Public Class IzvKomerc
    ''' <summary>
    ''' Empty filter strings mean "no filter": they add no text to the titles and reach the
    ''' procedure as NULL, while KojIzv picks which texts are built.
    ''' </summary>
    Public Shared Sub PodgAnPr(ByVal EkranPrinter As String, ByVal KojIzv As String, ByVal KoiOE As String, _
    ByVal Datum_Od As String, ByVal Datum_Do As String, ByVal Sifra_Art_Od As String, _
    ByVal Sifra_Art_Do As String, ByVal Podred As Podreduvanje, ByVal Kto As String, _
    ByVal Sifra_Gr As String, ByVal Sifra_Podg As String, ByVal TipDokProd As String, _
    ByVal DenoviIspor As String, ByVal Plan As String, ByVal BrojNaDenovi As String, _
    ByVal DatIsporaka As String)
        Dim SqlCom As New SqlClient.SqlCommand
        Dim frmReport As IzvPreglKomerc
        Dim gPoedinecenIzvestaj As String
        Dim gNaslovIzvestaj As String
        Dim gPodnaslovIzvestaj As String
        Dim gStatusLinija1 As String
        Dim gPodred As String
        Dim Greska As Greski
        Dim ImeReportRpt As String

        ' The procedure name is used twice, as the command text and as a constructor argument to
        ' the report form.
        gPoedinecenIzvestaj = "sp_AnalizaNaProdazba"
        gNaslovIzvestaj = "Analiza na prodazba"
        gPodnaslovIzvestaj = ""
        gStatusLinija1 = ""
        ImeReportRpt = "crNesto"

        ' The date range appears in the subtitle only for "P" and "R"; other report kinds still
        ' send both dates to the procedure.
        If Datum_Od <> "" And (KojIzv = "P" Or KojIzv = "R") Then
            gPodnaslovIzvestaj = "od " & Konv.ObjVoDate(Datum_Od) & " do " & Konv.ObjVoDate(Datum_Do)
        End If
        ' This runs for every call, so the subtitle always ends with today's date, and it starts
        ' with an empty line when no range was added.
        gPodnaslovIzvestaj = gPodnaslovIzvestaj & vbNewLine & "Datum: " & Date.Today & vbNewLine
        If KoiOE <> "" And KojIzv = "P" Then
            gStatusLinija1 = "Org. ed.: " & KoiOE
        End If
        ' The article line is added only when Podigni finds an existing article; an unknown code
        ' adds no subtitle text but is still sent as @Sifra_Art_Od.
        If Sifra_Art_Od <> "" And KojIzv = "P" Then
            Dim KojArt As New BazaArtikl
            If KojArt.Podigni(Sifra_Art_Od, PodigniOpcii.Postoecki, Greska) Then
                gPodnaslovIzvestaj = gPodnaslovIzvestaj & Sifra_Art_Od & " " & KojArt.ImeArt & vbNewLine
            End If
        End If
        ' The " do " prefix makes the two article lines read as a range, for example "A1 name"
        ' followed by " do A9 name".
        If Sifra_Art_Do <> "" And KojIzv = "P" Then
            Dim KojArt As New BazaArtikl
            If KojArt.Podigni(Sifra_Art_Do, PodigniOpcii.Postoecki, Greska) Then
                gPodnaslovIzvestaj = gPodnaslovIzvestaj & " do " & Sifra_Art_Do & " " & KojArt.ImeArt & vbNewLine
            End If
        End If
        ' Supplier, group and subgroup go to the status line rather than the subtitle, each only
        ' when its lookup succeeds.
        If Kto <> "" And KojIzv = "P" Then
            Dim KojKto As New BazaKomint
            If KojKto.Podigni(Kto, PodigniOpcii.Postoecki, Greska) Then
                gStatusLinija1 = gStatusLinija1 & "Dobavuva~: " & _
                Kto & " " & KojKto.ImeKup & vbNewLine
            End If
        End If
        If Sifra_Gr <> "" And KojIzv = "P" Then
            Dim KojGrupa As New BazaGrupi
            If KojGrupa.Podigni(Sifra_Gr, PodigniOpcii.Postoecki, Greska) Then
                gStatusLinija1 = gStatusLinija1 & "Grupa: " & Sifra_Gr & " " & KojGrupa.ImeGrupa & vbNewLine
            End If
        End If
        If Sifra_Podg <> "" And KojIzv = "P" Then
            Dim KojPodgr As New BazaPodgrupi
            If KojPodgr.Podigni(Sifra_Podg, PodigniOpcii.Postoecki, Greska) Then
                gStatusLinija1 = gStatusLinija1 & "Podgrupa: " & Sifra_Podg & " " & KojPodgr.ImePodGr & vbNewLine
            End If
        End If
        If TipDokProd <> "" And KojIzv = "P" Then
            gPodnaslovIzvestaj = gPodnaslovIzvestaj & "Tip dok.: " & TipDokProd & vbNewLine
        End If
        If DenoviIspor <> "" And KojIzv = "P" Then
            gPodnaslovIzvestaj = gPodnaslovIzvestaj & "Denovi na ispor.: " & DenoviIspor & vbNewLine
        End If
        ' Number of days is the one filter shown only for "R".
        If BrojNaDenovi <> "" And KojIzv = "R" Then
            gPodnaslovIzvestaj = gPodnaslovIzvestaj & "Broj na denovi: " & BrojNaDenovi & vbNewLine
        End If
        If Plan <> "" And KojIzv = "P" Then
            gStatusLinija1 = gStatusLinija1 & "Sumaren plan: " & Plan & vbNewLine
        End If
        ' Every "P" run adds the delivery-date label, even when DatIsporaka is empty, and that
        ' value is used only in this status text, not as a procedure parameter.
        If KojIzv = "P" Then
            gStatusLinija1 = gStatusLinija1 & "Data na isporaka: " & DatIsporaka
        End If
        ' If Podred is neither PoIme nor PoSifra, gPodred stays Nothing, which VB compares as
        ' equal to "", so @Podred is sent as NULL.
        If Podred = Podreduvanje.PoIme Then
            gPodred = "I"
        End If
        If Podred = Podreduvanje.PoSifra Then
            gPodred = "S"
        End If
        With SqlCom
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = gPoedinecenIzvestaj
            '******************************************************************************
            .Parameters.Add(New SqlParameter("@KoiOE", VB.IIf(KoiOE = "", DBNull.Value, KoiOE)))
            ' Both dates must be text Convert.ToDateTime can parse, even when the subtitle ignored
            ' them, because an empty or invalid value throws here before the form is created.
            .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(Datum_Od)))
            .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(Datum_Do)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Od", VB.IIf(Sifra_Art_Od = "", DBNull.Value, Sifra_Art_Od)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Do", VB.IIf(Sifra_Art_Do = "", DBNull.Value, Sifra_Art_Do)))
            .Parameters.Add(New SqlParameter("@Podred", VB.IIf(gPodred = "", DBNull.Value, gPodred)))
            .Parameters.Add(New SqlParameter("@Kto", VB.IIf(Kto = "", DBNull.Value, Kto)))
            .Parameters.Add(New SqlParameter("@Sifra_Gr", VB.IIf(Sifra_Gr = "", DBNull.Value, Sifra_Gr)))
            .Parameters.Add(New SqlParameter("@Sifra_Podg", VB.IIf(Sifra_Podg = "", DBNull.Value, Sifra_Podg)))
            .Parameters.Add(New SqlParameter("@TipDokProd", VB.IIf(TipDokProd = "", DBNull.Value, TipDokProd)))
            .Parameters.Add(New SqlParameter("@DenoviIspor", VB.IIf(DenoviIspor = "", DBNull.Value, DenoviIspor)))
            .Parameters.Add(New SqlParameter("@Plan", VB.IIf(Plan = "", DBNull.Value, Plan)))
            .Parameters.Add(New SqlParameter("@BrojNaDenovi", VB.IIf(BrojNaDenovi = "", DBNull.Value, BrojNaDenovi)))
            ' KojIzv is sent unchanged and is also passed to Startuvaj, so the procedure and the
            ' form receive the same report kind.
            .Parameters.Add(New SqlParameter("@KojIzv", KojIzv))
        End With
        ' The form receives the finished title, subtitle and status texts, so every text change
        ' must happen above this line.
        frmReport = New IzvPreglKomerc(ImeReportRpt, gPoedinecenIzvestaj, gNaslovIzvestaj, gPodnaslovIzvestaj, gStatusLinija1)
        frmReport.Text = gNaslovIzvestaj
        frmReport.OutPutNa = EkranPrinter
        ' The command is passed to the form only after all its parameters are added.
        frmReport.PostTekRep(SqlCom)
        frmReport.Startuvaj(KojIzv)
        ' The form is shown only for "E" or "G"; for any other EkranPrinter value it is started
        ' but never shown.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmReport.Show()
        End If
    End Sub
    ''' <summary>
    ''' Unlike PodgAnPr, every filter here goes to the procedure, and the descriptive header comes
    ''' from PopolniOpisi rather than the subtitle.
    ''' </summary>
    Public Shared Sub NaracZalMMO(ByVal EkranPrinter As String, _
                                  ByVal OrgEd As String, _
                                  ByVal Podred As Podreduvanje, ByVal ArtikalOd As String, _
                                  ByVal ArtikalDo As String, _
                                  ByVal Konto As String, ByVal Grupa As String, _
                                  ByVal Podgrupa As String, ByVal Lokacija As String, _
                                  ByVal Brand As String, ByVal ZbBrand As String, _
                                  ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, _
                                  ByVal Drugo4 As String, ByVal Drugo5 As String, _
                                  ByVal PodNadEdn As String)
        Dim SqlCom As New SqlClient.SqlCommand
        Dim frmReport As IzvPreglKomerc
        Dim gPoedinecenIzvestaj As String
        Dim gNaslovIzvestaj As String
        Dim gPodnaslovIzvestaj As String
        Dim gStatusLinija1 As String
        Dim gStatusLinija2 As String
        Dim ImeReportRpt As String
        Dim gPodred As String
        Dim gTekst As String
        Dim gFlaOpisi As String()

        gPoedinecenIzvestaj = "sp_NaracSporedMinMaxOptZaliha"
        gNaslovIzvestaj = "PODGOTOVKA NA NARA^KI SPORED OPTIMALNATA ZALIHA"
        gPodnaslovIzvestaj = ""
        gStatusLinija1 = ""
        ' Sort codes here are "S" by default and "A" for PoIme, which differ from PodgAnPr's
        ' "S"/"I", so @Tip_Podr is never NULL.
        gPodred = "S"
        If Podred = Podreduvanje.PoIme Then
            gPodred = "A"
        End If
        gStatusLinija2 = ""
        gTekst = ""
        ImeReportRpt = "crxxxxxx"
        ' PodNadEdn is scanned for the letters P, N and E. For example, "PN" gives "Zaliha
        ' pomala,pogolema, od " and "PE" gives "Zaliha pomala,ednakva na ", each followed by a
        ' line break.
        If PodNadEdn <> "" Then
            gPodnaslovIzvestaj = "Zaliha "
            If InStr(PodNadEdn, "P") > 0 Then
                gPodnaslovIzvestaj = gPodnaslovIzvestaj & "pomala,"
            End If
            If InStr(PodNadEdn, "N") > 0 Then
                gPodnaslovIzvestaj = gPodnaslovIzvestaj & "pogolema,"
            End If
            If InStr(PodNadEdn, "E") > 0 Then
                gPodnaslovIzvestaj = gPodnaslovIzvestaj & "ednakva"
                ' gTekst is still empty here, so the phrase ends right after " na " or " od ".
                gPodnaslovIzvestaj = gPodnaslovIzvestaj & " na " & gTekst & vbNewLine
            Else
                gPodnaslovIzvestaj = gPodnaslovIzvestaj & " od " & gTekst & vbNewLine
            End If
        End If
        With SqlCom
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = gPoedinecenIzvestaj
            '******************************************************************************
            .Parameters.Add(New SqlParameter("@Tip_Podr", gPodred))
            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", OrgEd))
            End If

            If ArtikalOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Od", ArtikalOd))
            End If
            If ArtikalDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Do", ArtikalDo))
            End If

            If Konto = "" Then
                .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kto", Konto))
            End If

            If Grupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
            End If

            If Podgrupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgrupa))
            End If
            If Lokacija = "" Then
                .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Lokacija", Lokacija))
            End If
            ' dodadeno Brand
            If Brand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                ' Brand and ZbBrand must be integer text when not empty, because Convert.ToInt32
                ' throws on any other value.
                .Parameters.Add(New SqlParameter("@Sifra_Brand", Convert.ToInt32(Brand)))
            End If
            If ZbBrand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_ZBrand", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_ZBrand", Convert.ToInt32(ZbBrand)))
            End If
            ' kraj dodadeno Brand
            If Drugo1 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo1", DBNull.Value))
            Else
                ' The five Drugo values are converted by Konv.ObjVoInt, not Convert.ToInt32 as the
                ' brand codes are.
                .Parameters.Add(New SqlParameter("@Drugo1", Konv.ObjVoInt(Drugo1)))
            End If
            If Drugo2 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo2", Konv.ObjVoInt(Drugo2)))
            End If
            If Drugo3 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo3", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo3", Konv.ObjVoInt(Drugo3)))
            End If
            If Drugo4 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo4", Konv.ObjVoInt(Drugo4)))
            End If
            If Drugo5 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo5", Konv.ObjVoInt(Drugo5)))
            End If
            ' @PodNadEdn is the only filter sent without an empty check, so an empty selection
            ' reaches the procedure as an empty string, not as NULL.
            .Parameters.Add(New SqlParameter("@PodNadEdn", PodNadEdn))
        End With

        frmReport = New IzvPreglKomerc(ImeReportRpt, gPoedinecenIzvestaj, _
            gNaslovIzvestaj, gPodnaslovIzvestaj, gStatusLinija1)
        ' The form is told to expect filter descriptions before FlaOpisi is assigned below.
        frmReport.ImaFlaOpisi = True
        Dim IzvOpisi As New IzvPreglOpisi
        ' Only the filters this report uses are passed in: org unit, article range, account,
        ' group, subgroup, brand, brand group, location and Drugo1–Drugo2. All other slots get
        ' empty strings or DaNe.Ne, and gFlaOpisi is passed at the end.
        IzvPreglOpisi.PopolniOpisi(OrgEd, "", "", "", "", "", "", "", "", "", "", _
        ArtikalOd, ArtikalDo, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, Konto, _
        DaNe.Ne, "", Grupa, DaNe.Ne, "", Podgrupa, DaNe.Ne, _
        "", "", DaNe.Ne, "", "", _
        "", "", "", "", "", _
        Brand, DaNe.Ne, "", "", DaNe.Ne, _
        "", "", DaNe.Ne, "", "", _
        DaNe.Ne, "", "", DaNe.Ne, "", _
        "", DaNe.Ne, "", _
        ZbBrand, DaNe.Ne, "", "", DaNe.Ne, _
        "", Lokacija, DaNe.Ne, "", DaNe.Ne, _
        "", DaNe.Ne, "", "", DaNe.Ne, _
        "", Drugo1, DaNe.Ne, "", Drugo2, DaNe.Ne, _
        "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
        "", "", DaNe.Ne, "", "", DaNe.Ne, _
        "", "", "", "", "", _
        "", "", "", "", "", _
        "", "", "", DaNe.Ne, _
        "", gFlaOpisi, "", "")
        ' The form receives whatever gFlaOpisi holds after PopolniOpisi returns.
        frmReport.FlaOpisi = gFlaOpisi
        frmReport.Text = gNaslovIzvestaj
        frmReport.OutPutNa = EkranPrinter
        frmReport.PostTekRep(SqlCom)
        ' ZalihaMMO is called on the form after the command is passed and before Startuvaj, which
        ' gets no report-kind argument here.
        frmReport.ZalihaMMO()
        frmReport.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmReport.Show()
        End If
        ' gSifraOe1 is assigned last, after Startuvaj and any Show call.
        frmReport.gSifraOe1 = OrgEd
    End Sub
End Class
