' Builds and starts Crystal-style reports backed by SQL Server stored procedures: a credit
' reminder and three production/dispatch summaries. Each method follows the same order: it builds
' heading text from the filters, sets up a stored-procedure SqlCommand on the shared connection
' cn, creates an IzvPreglMater with layout name, procedure name and titles, and passes it the
' command through PostTekRep. It then calls Startuvaj and shows the form only for output codes "E"
' or "G". The reminder also adds a "Logo" subreport and layout data from NajdiPodZaDok before
' starting.
Imports System.Data.SqlClient
Imports WTrgP.UnvFunkcii
Imports WTrgP.UnvData
Imports System.Windows.Forms

Partial Public Class IzvMater

    ''' <summary>
    ''' Prints credit reminders for one organizational unit and, optionally, one credit, computed as
    ''' of DatPresm; KojObrazec decides whether the extra reminder text is added.
    ''' </summary>
    Public Shared Sub PecOpomenaKredit(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal BrKredit As String, _
     ByVal KojObrazec As TipObrazec, ByVal PoOpseg As Boolean, ByVal BrojNaKopii As Integer, ByVal DatPresm As Date)

        ' With zero or negative copies nothing is queried or built, so callers can use BrojNaKopii
        ' = 0 to suppress printing.
        If BrojNaKopii < 1 Then Exit Sub

        Dim cmdGolemTab As New SqlCommand, cmdMalaTab As New SqlCommand, cmd As New SqlCommand 'vo ovaa promenliva ja smestuvame strukturata
        Dim strFile As String, strRepName As String, strStoredProcName As String
        Dim strOpis As String, strDod As String, strLogo As String, strZabeleska As String
        Dim strTekst As String, strCalcIznos As String, strPecOpseg As String
        Dim intLogoID As Integer
        Dim strOrgEd As String, oOrgEd As BazaOrgEd, Err0 As Greski
        Dim oPomPod As IzvPreglMater
        Dim strPodatok1 As String, strPodatok2 As String, strPodatok3 As String, strPodatok4 As String, strPodatok5 As String, strPodatok6 As String
        Dim strPodatok7 As String, strPodatok8 As String, strPodatok9 As String, strPodatok10 As String, strPodatok11 As String, strPodatok12 As String
        Dim strPodatok13 As String, strPodatok14 As String, strPodatok15 As String, strPodatok16 As String, strPodatok17 As String, strPodatok18 As String
        Dim strPodatok19 As String, strPodatok20 As String, strPodatok21 As String, strPodatok22 As String, strPodatok23 As String
        Dim strPrikSostojki As String
        Dim intPodatok1 As Integer, intPodatok2 As Integer, intPodatok3 As Integer, intPodatok4 As Integer
        Dim fnt1 As Font, fnt2 As Font, fnt3 As Font, fnt4 As Font, fnt5 As Font, fnt6 As Font, fnt7 As Font, fnt8 As Font
        Dim lgAdr As Koordinati, lgPod As Koordinati
        Dim loAdr As Koordinati, loPod As Koordinati, HedAdr As Koordinati, HedPod As Koordinati
        Dim AdrOeKup As Koordinati, PodKomit As Koordinati
        Dim intBrRati As Integer, decBrDenovi As Decimal, decVkPov As Decimal, decPov As Decimal
        Dim intBrDenDocn As Integer, decVrat As Decimal, decDoVraten As Decimal

        Const strIzvestuvac As String = "IZVESTUVAWE"
        strFile = "crOpomKredit"
        strStoredProcName = "sp_PregledKrediti_Opomena"
        strRepName = strIzvestuvac
        strOpis = ""
        strDod = ""
        strLogo = ""

        Dim strBodovi As String = "DG"
        strOrgEd = "" : strZabeleska = ""

        Dim strRateValue As String = "N"

        ' The KadeOpomTxt parameter is resolved against PatekaExe by ZemiCelTXT; the result is
        ' used only by DogKreditTekst further down.
        strTekst = TekParam.ZemiStr("KadeOpomTxt").Trim

        strCalcIznos = UnvFunkcii.ZemiCelTXT(PatekaExe, strTekst)

        strPecOpseg = TekParam.ZemiStr("OpomDenoviDo").Trim

        ' An unset OpomDenoviDo parameter becomes "0", so DevFakt never receives an empty range
        ' value.
        If strPecOpseg = "" Then strPecOpseg = "0"

        '--Proverka dali se pecati podatoci za organizacioniot del
        oOrgEd = New BazaOrgEd
        ' strOrgEd keeps the empty string set above when the unit cannot be loaded, so the heading
        ' then has no unit name.
        If oOrgEd.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Err0) Then
            strOrgEd = oOrgEd.ImeOE.Trim
        End If


        ' Empty unit or credit codes are sent as DBNull, so the procedure gets NULL for that
        ' filter instead of a numeric code.
        With cmdMalaTab
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = strStoredProcName
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(SifOrgEd = "", DBNull.Value, Konv.ObjVoInt(SifOrgEd))))
            .Parameters.Add(New SqlParameter("@Broj_Kredit", IIf(BrKredit = "", DBNull.Value, Konv.ObjVoInt(BrKredit))))
            ' The same DatPresm is also used as the report date through Datum near the end, so the
            ' computation and the printed date match.
            .Parameters.Add(New SqlParameter("@DatumPresmetka", DatPresm))
        End With

        ' SifOrgEd must hold a numeric code here, because Convert.ToInt32 throws on an empty or
        ' non-numeric string. The values collected in these variables are handed on to DevFakt and
        ' FormatFaktLogo, and intLogoID selects the Logo row queried below.
        NajdiPodZaDok(strBodovi, Convert.ToInt32(SifOrgEd), 0, strPodatok1, strPodatok2, strPodatok3, strPodatok4, strPodatok5, strPodatok6, strPodatok7, strPodatok8, _
          strPodatok9, strPodatok10, strPodatok11, strPodatok12, strPodatok13, strPodatok14, fnt1, fnt2, fnt3, fnt4, fnt5, fnt6, fnt7, fnt8, _
          lgAdr, lgPod, loAdr, intLogoID, strPrikSostojki, strPodatok15, strPodatok16, strPodatok17, strPodatok18, strPodatok19, intPodatok1, intPodatok2, strPodatok20, _
          PodKomit, AdrOeKup, HedAdr, HedPod, strPodatok21, "", intPodatok3, intPodatok4, strPodatok22, loPod, "", "", strPodatok23, "", "", "")


        ' The report object is created only after the main command is ready, and PostTekRep gets
        ' that command before the subreport and format calls that follow.
        oPomPod = New IzvPreglMater(strFile, strStoredProcName, strRepName, strOpis.Trim, strDod.Trim)
        oPomPod.KolkuKopii = BrojNaKopii
        oPomPod.Text = strRepName
        oPomPod.OutPutNa = EkranPrinter
        oPomPod.PostTekRep(cmdMalaTab)

        With cmdGolemTab

            .Connection = cn  'definiraj kon koja konekcija
            .CommandTimeout = TekOpc.TimeOutStd

            ' Reads the single Logo row for intLogoID. It has no CommandType set, so it runs as
            ' plain text, unlike the stored-procedure commands.
            .CommandText = "Select Picture, PrikPakuv, PrikKomint, AltSifArt, AltImeArt, DecKolic, DecCena, Kasa, IznSoBukvi, PrikSubPoTarifi, MemoGore, MemoDolu, PresmPak, PrikNeispArt, PrikKontrBr, PrikVremePec, DopTekst from Logo where LogoID=" & intLogoID 'definicija Select za podatocite od glavni podatoci
        End With

        ' "Logo" is the subreport name this command is bound to inside crOpomKredit.
        oPomPod.PostSubReport(cmdGolemTab, "Logo")

        ' Empty strings and 0D fill the slots this reminder does not use; strPecOpseg and
        ' strRateValue ("N") go in the last positions.
        oPomPod.DevFakt(strOrgEd, strZabeleska, "", "", strPodatok1, strPodatok2, strPodatok3, strPodatok4, strPodatok5, strPodatok6, strPodatok7, strPodatok8, "", _
            strPodatok10, strPodatok11, strPodatok12, strPodatok13, strPodatok14, "", "", "", "", "", strLogo, "", strPodatok20, "", 0D, strPecOpseg, "", strRateValue)

        oPomPod.DogKredit(intBrRati, decBrDenovi, decVkPov, decPov, intBrDenDocn, decVrat, decDoVraten)
        oPomPod.FormatFaktLogo(fnt1, fnt2, fnt3, fnt4, fnt5, fnt6, fnt7, fnt8, lgAdr, lgPod, loAdr, strPrikSostojki, _
           PodKomit, AdrOeKup, HedAdr, HedPod, "", intPodatok3, intPodatok4, loPod)

        ' Only the Faktura form receives the text read from the KadeOpomTxt file; other forms
        ' print without it.
        If KojObrazec = TipObrazec.Faktura Then oPomPod.DogKreditTekst(strCalcIznos)

        oPomPod.Datum(DatPresm)

        ' Startuvaj runs after all data and formatting calls. The form is shown only for "E" or
        ' "G"; other output codes end here without a visible window.
        oPomPod.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            oPomPod.Show()
        End If
    End Sub

    Public Shared Sub SumarPoSpremacIPrevoznik(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal KojaGOrgEd As String, ByVal DatOd As String, ByVal DatDo As String, ByVal Podreduvanje As Podreduvanje, ByVal Spremac As String, ByVal Prevoznik As String)
        Dim cmd As New SqlCommand  'vo ovaa promenliva ja smestuvame strukturata
        Dim Rep As IzvPreglMater
        Dim Rep_Naslov As String, Tekst1 As String, Tekst2 As String
        Const Str_Izves As String = "crSumarSpremac"
        Const Str_SPName As String = "sp_Pregl_Sumar_Spremac"
        Rep_Naslov = "SUMAREN PREGLED PO SPREMA^I/PREVOZNICI"
        Dim Err0 As Greski
        ' "S" is the default order; only Podreduvanje.PoPrevoznik switches it to "P".
        Dim Podred As String = "S"

        Tekst1 = ""
        Tekst2 = ""
        If Podreduvanje = Podreduvanje.PoPrevoznik Then Podred = "P"

        ' Two different dates give a "from-to" line, and equal dates give a single "for" line. If
        ' either date is empty, no date line is added, even though the other date is still sent to
        ' the procedure.
        If DatOd <> "" And DatDo <> "" And DatOd <> DatDo Then
            Tekst2 = Tekst2 & modPrv.resOpisi.GetStrRob("p-od") & Convert.ToString(Format(Convert.ToDateTime(DatOd), "dd/MM/yyyy")) & modPrv.resOpisi.GetStrRob("p-do") & Convert.ToString(Format(Convert.ToDateTime(DatDo), "dd/MM/yyyy")) & vbCrLf
        ElseIf DatOd <> "" And DatDo <> "" And DatOd = DatDo Then
            Tekst2 = Tekst2 & modPrv.resOpisi.GetStrRob("p-za") & Convert.ToString(Format(Convert.ToDateTime(DatOd), "dd/MM/yyyy")) & vbCrLf
        End If

        ' Each filter that resolves to an existing record adds one line to Tekst1. A code that
        ' fails to load adds nothing to the heading but is still passed to the procedure below.
        If OrgEd <> "" Then
            Dim oOe As New BazaOrgEd
            If oOe.Podigni(OrgEd, PodigniOpcii.Postoecki, Err0) Then
                Tekst1 = Tekst1 & "Org. ed.: " & OrgEd & " " & oOe.ImeOE & vbCrLf
            End If
        End If
        If KojaGOrgEd <> "" Then
            Dim oGOe As New BazaGrOrg
            If oGOe.Podigni(KojaGOrgEd, PodigniOpcii.Postoecki, Err0) Then
                Tekst1 = Tekst1 & "Grupa Org. ed.: " & KojaGOrgEd & " " & oGOe.ImeGrOrg & vbCrLf
            End If
        End If
        If Spremac <> "" Then
            Dim oSpr As New BazaSpremac
            If oSpr.Podigni(Spremac, PodigniOpcii.Postoecki, Err0) Then
                Tekst1 = Tekst1 & "Spremil: " & oSpr.ImeSpremac & vbCrLf
            End If
        End If
        If Prevoznik <> "" Then
            Dim oPrev As New BazaPrevoznik
            If oPrev.Podigni(Prevoznik, PodigniOpcii.Postoecki, Err0) Then
                Tekst1 = Tekst1 & "Prevoznik: " & oPrev.ImePrev & vbCrLf
            End If
        End If

        With cmd
            .Connection = cn  'definiraj kon koja konekcija
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = Str_SPName  'definicija Select za podatocite od glavni podatoci
            ' Each empty filter becomes DBNull. Only OrgEd goes through Konv.ObjVoInt; the group,
            ' preparer and carrier codes are passed as strings.
            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Oe", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Oe", Konv.ObjVoInt(OrgEd)))
            End If
            If KojaGOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sif_GrOrg", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sif_GrOrg", KojaGOrgEd))
            End If
            If Spremac = "" Then
                .Parameters.Add(New SqlParameter("@Sif_Spremac", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sif_Spremac", Spremac))
            End If
            If Prevoznik = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Prev", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Prev", Prevoznik))
            End If
            If DatOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            End If
            .Parameters.Add(New SqlParameter("@Podred", Podred))

        End With
        ' Tekst1 (filters) and Tekst2 (date line) are passed untrimmed, so each keeps its trailing
        ' line break.
        Rep = New IzvPreglMater(Str_Izves, Str_SPName, Rep_Naslov, Tekst1, Tekst2)

        Rep.Text = Rep_Naslov
        Rep.OutPutNa = EkranPrinter 'P-printer,D-disk,E-ekran,N-pecatenje na disk za uslugi
        Rep.PostTekRep(cmd)

        Rep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Rep.Show()

    End Sub

    ''' <summary>
    ''' Overview of work done per phase. GrpBy "B" groups by brigade; any other value, including
    ''' empty, groups by work order.
    ''' </summary>
    Public Shared Sub PregSrabPoFazi(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal DatOd As String, ByVal DatDo As String, ByVal Smena As String, ByVal Faza As String, ByVal BrNal As String, ByVal GrpBy As String)
        Dim cmd As New SqlCommand  'vo ovaa promenliva ja smestuvame strukturata
        Dim Rep As IzvPreglMater
        Dim Rep_Naslov As String, Tekst1 As String, Tekst2 As String
        Dim Str_Izves As String = "crPreglSrabPoFazi"
        Const Str_SPName As String = "sp_PreglRabNalFazi"
        Dim Err0 As Greski
        Err0 = Nothing
        Rep_Naslov = "PREGLED NA SRABOTENO PO FAZI"
        Tekst1 = ""
        Tekst2 = ""

        ' The same GrpBy test picks the layout here and @VkZaNalog below, so the layout and the
        ' procedure flag always match: "B" gives _Brig with "N", anything else gives _Nalog with
        ' "D".
        If GrpBy = "B" Then
            Str_Izves = "crPreglSrabPoFazi_Brig"
        Else
            Str_Izves = "crPreglSrabPoFazi_Nalog"
        End If

        If OrgEd <> "" Then
            Dim oOe As New BazaOrgEd
            If oOe.Podigni(OrgEd, PodigniOpcii.Postoecki, Err0) Then
                Tekst1 = Tekst1 & "Org. ed.: " & OrgEd & " " & oOe.ImeOE & vbCrLf
            End If
        End If

        ' The date line goes into Tekst1 here, after the unit line, unlike the summary above,
        ' where it forms Tekst2.
        If DatOd <> "" And DatDo <> "" And DatOd <> DatDo Then
            Tekst1 = Tekst1 & modPrv.resOpisi.GetStrRob("p-od") & Convert.ToString(Format(Convert.ToDateTime(DatOd), "dd/MM/yyyy")) & modPrv.resOpisi.GetStrRob("p-do") & Convert.ToString(Format(Convert.ToDateTime(DatDo), "dd/MM/yyyy")) & vbCrLf
        ElseIf DatOd <> "" And DatDo <> "" And DatOd = DatDo Then
            Tekst1 = Tekst1 & modPrv.resOpisi.GetStrRob("p-za") & Convert.ToString(Format(Convert.ToDateTime(DatOd), "dd/MM/yyyy")) & vbCrLf
        End If

        If Smena <> "" Then
            Tekst2 = "Smena: " & Format(Smena, "#0")
        End If

        ' If Smena is empty, Tekst2 starts with a line break before "Faza:". The Trim at the
        ' constructor call removes it.
        If Faza <> "" Then
            Dim oFazi As New BazaFazi
            If oFazi.Podigni(Faza.ToString, PodigniOpcii.Postoecki, Err0) Then
                Tekst2 = Tekst2 & vbCrLf & "Faza: " & Faza & "  " & oFazi.Ime
            End If
        End If

        With cmd
            .Connection = cn  'definiraj kon koja konekcija
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = Str_SPName  'definicija Select za podatocite od glavni podatoci
            ' All numeric filters use the same rule: an empty string becomes DBNull, otherwise the
            ' value is converted with Konv.ObjVoInt.
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            If DatOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            End If
            .Parameters.Add(New SqlParameter("@Sifra_Smena", IIf(Smena = "", DBNull.Value, Konv.ObjVoInt(Smena))))
            .Parameters.Add(New SqlParameter("@Sifra_Faza", IIf(Faza = "", DBNull.Value, Konv.ObjVoInt(Faza))))
            .Parameters.Add(New SqlParameter("@Broj_RabN", IIf(BrNal = "", DBNull.Value, Konv.ObjVoInt(BrNal))))
            If GrpBy = "B" Then
                .Parameters.Add(New SqlParameter("@VkZaNalog", "N"))
            Else
                .Parameters.Add(New SqlParameter("@VkZaNalog", "D"))
            End If
        End With

        Rep = New IzvPreglMater(Str_Izves, Str_SPName, Rep_Naslov, Tekst1.Trim, Tekst2.Trim)
        ' gSifraOe receives the raw OrgEd string, which may be empty.
        Rep.gSifraOe = OrgEd
        Rep.Text = Rep_Naslov
        Rep.OutPutNa = EkranPrinter 'P-printer,D-disk,E-ekran,N-pecatenje na disk za uslugi
        ' Orientation is set before PostTekRep and Startuvaj, so the setting is in place when the
        ' report is started; the other methods here leave it unset.
        Rep.Orientacija = "L"
        Rep.PostTekRep(cmd)
        Rep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Rep.Show()

    End Sub

    Public Shared Sub PregRabNalPoFazi(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal BrNal As String, ByVal DatDok As String, ByVal Faza As String)
        Dim cmd As New SqlCommand  'vo ovaa promenliva ja smestuvame strukturata
        Dim Rep As IzvPreglMater
        Dim Rep_Naslov As String, Tekst1 As String, Tekst2 As String
        Dim Str_Izves As String = "crRabNalPoFazi_VB"
        Dim Str_SPName As String = "Sp_RabNal_VelicBojaPoFazi"
        Dim Err0 As Greski
        Err0 = Nothing
        Rep_Naslov = "RABOTEN NALOG"
        Tekst1 = ""
        Tekst2 = ""

        ' Tekst1 holds only the formatted document date, for example "05/11/2021" for the 5th of
        ' November, rather than filter lines.
        Tekst1 = Format(Convert.ToDateTime(DatDok), "dd/MM/yyyy")

        ' Tekst2 stays empty if the phase code does not load, yet the phase code is still passed
        ' to the procedure.
        If Faza <> "" Then
            Dim oFazi As New BazaFazi
            If oFazi.Podigni(Faza.ToString, PodigniOpcii.Postoecki, Err0) Then
                Tekst2 = "Faza: " & Faza & "  " & oFazi.Ime
            End If
        End If

        With cmd
            .Connection = cn  'definiraj kon koja konekcija
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = Str_SPName  'definicija Select za podatocite od glavni podatoci
            .Parameters.Add(New SqlParameter("@Sifra_OeRab", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@Broj_RabN", IIf(BrNal = "", DBNull.Value, Konv.ObjVoInt(BrNal))))
            .Parameters.Add(New SqlParameter("@Datum_Dok", Convert.ToDateTime(DatDok)))
            ' Unlike the other parameters, @Sifra_Faza has no DBNull mapping, so Faza is always
            ' converted with Konv.ObjVoInt, even when it is empty.
            .Parameters.Add(New SqlParameter("@Sifra_Faza", Konv.ObjVoInt(Faza)))
        End With

        ' Layout and procedure names are fixed local values, so this method always uses the VB
        ' work-order layout with Sp_RabNal_VelicBojaPoFazi.
        Rep = New IzvPreglMater(Str_Izves, Str_SPName, Rep_Naslov, Tekst1.Trim, Tekst2.Trim)
        Rep.gSifraOe = OrgEd
        Rep.Text = Rep_Naslov
        Rep.OutPutNa = EkranPrinter 'P-printer,D-disk,E-ekran,N-pecatenje na disk za uslugi
        Rep.PostTekRep(cmd)
        Rep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Rep.Show()

    End Sub
End Class
