' Three shared report launchers in IzvFin turn filter strings from a caller into a
' stored-procedure SqlCommand, then hand that command to a new IzvPreglFin viewer. Each one maps
' empty filters to DBNull and DaNe flags to "D"/"N" text, and may look up names for a header
' (sLGor) or build a title (NaslovPr). Each then creates the viewer, passes it the command with
' PostTekRep, applies any report-specific settings, and only then calls Startuvaj. Every command
' uses the shared connection cn and the TekOpc.TimeOutGolem timeout, and the form is shown only
' for output "E" or "G".
Imports System.Data.SqlClient
Partial Public Class IzvFin

    ''<Summary>
    ''Specifikacija na naplata po komintent
    ''</Summary>
    Public Shared Sub SpecKomintNaplata(ByVal EkranPrinter As String, ByVal KomintOd As String, ByVal KomintDo As String, _
    ByVal Konta As String, ByVal DatDokOd As String, ByVal DatDokDo As String, _
    ByVal Pod1 As String, ByVal Pod2 As String, ByVal ImeParBaza As String, ByVal ParalBaza As DaNe, ByVal PrikZaedno As DaNe, _
    ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, ByVal Div As String)

        Dim Sqk As New SqlCommand
        Dim sFiltTab As String, sNFiltTab As String, ImeProc As String
        Dim IzvP As IzvPreglFin
        Dim IP As IzvPreglOpisi
        Dim sLGor As String = "", Sos() As String, NaslovPr As String = ""
        Dim ParBaza As String, SoZaedno As String

        ' ImeProc and sNFiltTab both go to the IzvPreglFin constructor, and sNFiltTab is also the
        ' name of the stored procedure that the command runs.
        ImeProc = "crSpecKomNaplata"

        sNFiltTab = "sp_SpecifikacijaNaKomintenti"
        sFiltTab = "SPECIFIKACIJA NA KUPUVA^I ZA NAPLATA"
        ' ParBaza starts at "N" and SoZaedno at "D", and the flags below flip them, so the
        ' procedure gets text rather than the enum; for example, ParalBaza=Da with PrikZaedno=Ne
        ' gives ParBaza "D" and SoZaedno "N".
        sLGor = "" : ParBaza = "N" : SoZaedno = "D"
        If ParalBaza = DaNe.Da Then ParBaza = "D"
        If PrikZaedno = DaNe.Ne Then SoZaedno = "N"

        ' The header gets the division code and name only when Podigni finds the division;
        ' otherwise sLGor stays empty and nothing is reported here.
        If Div <> "" Then
            Dim rDiv As New BazaDivizii
            Dim msg As Greski
            If rDiv.Podigni(Div, PodigniOpcii.Postoecki, msg) Then sLGor = Div & " " & rDiv.Ime
        End If

        With Sqk
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = sNFiltTab
            ' IIf evaluates both of its arguments, so Konv.ObjVoDate runs even for an empty date
            ' string; the DBNull branch is still the one passed.
            .Parameters.Add(New SqlParameter("@Datum_Dok_Od", _
            CObj(IIf(DatDokOd = "", DBNull.Value, Konv.ObjVoDate(DatDokOd)))))
            .Parameters.Add(New SqlParameter("@Datum_Dok_Do", _
            CObj(IIf(DatDokDo = "", DBNull.Value, Konv.ObjVoDate(DatDokDo)))))

            ' An empty range bound is sent as DBNull.
            .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", CObj(IIf(KomintOd = "", DBNull.Value, KomintOd))))
            .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", CObj(IIf(KomintDo = "", DBNull.Value, KomintDo))))
            .Parameters.Add(New SqlParameter("@KoiKta", CObj(IIf(Konta = "", DBNull.Value, Konta))))

            .Parameters.Add(New SqlParameter("@Pod1", CObj(IIf(Pod1 = "", DBNull.Value, Pod1))))
            .Parameters.Add(New SqlParameter("@Pod2", CObj(IIf(Pod2 = "", DBNull.Value, Pod2))))
            .Parameters.Add(New SqlParameter("@Pod3", CObj(IIf(Pod3 = "", DBNull.Value, Pod3))))
            .Parameters.Add(New SqlParameter("@Pod4", CObj(IIf(Pod4 = "", DBNull.Value, Pod4))))
            .Parameters.Add(New SqlParameter("@Pod5", CObj(IIf(Pod5 = "", DBNull.Value, Pod5))))

            ' @Baza2 is sent as given even when ParBaza is "N"; the viewer receives ImeParalBaza
            ' only when ParalBaza is Da.
            .Parameters.Add(New SqlParameter("@ParalelnaBaza", ParBaza))
            .Parameters.Add(New SqlParameter("@Baza2", ImeParBaza))
            .Parameters.Add(New SqlParameter("@PrikaziZaedno", SoZaedno))

            ' The division code is sent as an integer through Konv.ObjVoInt; as with the dates,
            ' IIf runs the conversion even when Div is empty.
            .Parameters.Add(New SqlParameter("@Sifra_Div", CObj(IIf(Div = "", DBNull.Value, Konv.ObjVoInt(Div)))))

        End With

        ' NaslovPr is still empty at this point, so this report has no extra title lines.
        IzvP = New IzvPreglFin(ImeProc, sNFiltTab, sFiltTab, sLGor, NaslovPr)

        ' Set to True here, and the description lines themselves are assigned to FlaOpisi after
        ' PopolniOpisi returns.
        IzvP.ImaFlaOpisi = True

        IP = New IzvPreglOpisi
        ' The long positional list fills only the document dates, the KomintOd/KomintDo range,
        ' Konta and Pod1 to Pod5, with every other slot empty or Ne; Sos is passed unassigned, and
        ' whatever it holds after this call becomes FlaOpisi.
        IP.PopolniOpisi("", "", "", DatDokOd, DatDokDo, _
        "", "", "", "", "", "", "", "", "", DaNe.Ne, KomintOd, DaNe.Ne, KomintDo, DaNe.Ne, _
        "", DaNe.Ne, Konta, "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", _
        "", "", "", "", "", "", _
        DaNe.Ne, "", "", DaNe.Ne, Pod1, "", DaNe.Ne, Pod2, "", DaNe.Ne, Pod3, "", DaNe.Ne, Pod4, "", DaNe.Ne, Pod5, "", _
        DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
        "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", _
        DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", _
        "", "", "", "", "", "", "", "", DaNe.Ne, "", Sos, "", "")
        IzvP.FlaOpisi = Sos
        IzvP.sDatDokOd = DatDokOd : IzvP.sDatDokDo = DatDokDo
        If ParalBaza = DaNe.Da Then IzvP.ImeParalBaza = ImeParBaza

        IzvP.Text = sFiltTab
        IzvP.OutPutNa = EkranPrinter
        ' The command must be attached with PostTekRep before Startuvaj runs it.
        IzvP.PostTekRep(Sqk)

        ' Only this report passes IzvP.gFiltTab to Startuvaj; the other two call it with no
        ' argument.
        IzvP.Startuvaj(IzvP.gFiltTab)

        ' For any other EkranPrinter value the form is not shown.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then IzvP.Show()

    End Sub
    ''<Summary>
    ''Specifikacija na dolzhnici vo direkcija
    ''</Summary>
    Public Shared Sub SpecKomintDir(ByVal EkranPrinter As String, ByVal KomintOd As String, ByVal KomintDo As String, _
    ByVal Konta As String, ByVal DatDokOd As String, ByVal DatDokDo As String, _
    ByVal OrgEd As String, ByVal DatNalOd As String, ByVal DatNalDo As String, ByVal KDrugo5 As String, ByVal SifZa As String, _
    ByVal TekProm As DaNe, ByVal PrethProm As DaNe, ByVal VkSaldo As DaNe, ByVal SamoKdrugo4 As DaNe)

        Dim Sqk As New SqlCommand
        Dim sFiltTab As String, sNFiltTab As String, ImeProc As String

        Dim IzvP As IzvPreglFin
        Dim IP As IzvPreglOpisi
        Dim sLGor As String = "", Sos() As String, NaslovPr As String = ""
        Dim TekProm1 As String = "D", PrethProm1 As String = "D", VkSaldo1 As String = "D", SamoKdrugo41 As String = "P"
        Dim SamoKdrugo As String

        ImeProc = "crSpecKomDir"

        sNFiltTab = "sp_Specif_Direkcija"
        sFiltTab = "SPECIFIKACIJA NA DOL@NICI (direkcija)"
        ' The three period flags default to "D" and SamoKdrugo defaults to "N", and the checks
        ' below override them.
        sLGor = "" : TekProm1 = "D" : PrethProm1 = "D" : VkSaldo1 = "D" : SamoKdrugo = "N"

        ' OrgEd is required: when it is empty the user gets a message and the method returns
        ' before any command is built, so the later DBNull branch for @Sifra_Oe is not reached
        ' from here.
        If OrgEd = "" Then Msg.Por("VnOrgEd") : Exit Sub
        If TekProm = DaNe.Ne Then TekProm1 = "N"
        If PrethProm = DaNe.Ne Then PrethProm1 = "N"
        If VkSaldo = DaNe.Ne Then VkSaldo1 = "N"
        If SamoKdrugo4 = DaNe.Da Then SamoKdrugo = "D"

        With Sqk
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = sNFiltTab

            ' @Sifra_Za is passed as given, even when it is empty.
            .Parameters.Add(New SqlParameter("@Sifra_Za", SifZa))

            ' Unlike the other two reports, this one parses dates with Convert.ToDateTime, which
            ' uses the current culture and throws FormatException on text it can't parse.
            If DatDokOd = "" Then .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DBNull.Value)) _
            Else .Parameters.Add(New SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatDokOd)))

            If DatDokDo = "" Then .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value)) _
            Else .Parameters.Add(New SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDo)))

            If DatNalOd = "" Then .Parameters.Add(New SqlParameter("@Datum_Nal_Od", DBNull.Value)) _
            Else .Parameters.Add(New SqlParameter("@Datum_Nal_Od", Convert.ToDateTime(DatNalOd)))

            If DatNalDo = "" Then .Parameters.Add(New SqlParameter("@Datum_Nal_Do", DBNull.Value)) _
            Else .Parameters.Add(New SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNalDo)))

            If KomintOd = "" Then .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", DBNull.Value)) _
            Else .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", KomintOd))

            If KomintDo = "" Then .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", DBNull.Value)) _
            Else .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", KomintDo))

            If Konta = "" Then .Parameters.Add(New SqlParameter("@KoiKta", DBNull.Value)) _
            Else .Parameters.Add(New SqlParameter("@KoiKta", Konta))

            ' The unit code is sent as an integer through Konv.ObjVoInt.
            If OrgEd = "" Then .Parameters.Add(New SqlParameter("@Sifra_Oe", DBNull.Value)) _
            Else .Parameters.Add(New SqlParameter("@Sifra_Oe", Konv.ObjVoInt(OrgEd)))

            If KDrugo5 = "" Then .Parameters.Add(New SqlParameter("@Pod5", DBNull.Value)) _
            Else .Parameters.Add(New SqlParameter("@Pod5", KDrugo5))

            ' This gets "D" only when SamoKdrugo4 is Da; otherwise it gets "N".
            .Parameters.Add(New SqlParameter("@ISiteSoKDrugo4", SamoKdrugo))

        End With

        IzvP = New IzvPreglFin(ImeProc, sNFiltTab, sFiltTab, sLGor, NaslovPr)

        IzvP.ImaFlaOpisi = True

        IP = New IzvPreglOpisi
        ' The first slot carries OrgEd, followed by the document dates and the order dates in
        ' their own positions, and KDrugo5 fills the slot that Pod5 filled in the first report.
        IP.PopolniOpisi(OrgEd, "", "", DatDokOd, DatDokDo, "", "", DatNalOd, DatNalDo, "", "", "", "", "", DaNe.Ne, KomintOd, DaNe.Ne, KomintDo, _
        DaNe.Ne, Konta, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", "", _
        DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, KDrugo5, "", _
        DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
        "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", _
        DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", _
        "", "", "", "", "", "", "", "", DaNe.Ne, "", Sos, "", "")

        IzvP.FlaOpisi = Sos
        IzvP.Text = sFiltTab
        IzvP.OutPutNa = EkranPrinter
        IzvP.PostTekRep(Sqk)
        ' The TekProm, PrethProm and VkSaldo choices go to the viewer, not to the stored
        ' procedure; each is "D" unless the caller passed Ne, and they must be set before
        ' Startuvaj.
        IzvP.SpecKomDir(TekProm1, PrethProm1, VkSaldo1)
        IzvP.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then IzvP.Show()

    End Sub
    ''<Summary>
    ''Specifikacija na komintenti po principali
    ''</Summary>
    Public Shared Sub SpecKomPoPrinc(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal KoiOE As String, _
    ByVal DatPoc As String, ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal Kom As String, ByVal PodArt As String, _
    ByVal KojIzv As KakovReport, ByVal ImePodArt As String)

        Dim Sqk As New SqlCommand
        Dim sFiltTab As String, sNFiltTab As String, ImeProc As String
        Dim IzvP As IzvPreglFin, sLGor As String = "", NaslovPr As String = ""
        ' KojIzv1 stays "U" unless PoUplati is chosen, and Orientacija "L" is passed to the viewer
        ' later.
        Dim KojIzv1 As String = "U", Orientacija As String = "L"
        Dim msg As Greski

        ImeProc = "crSpecKomPrinc"

        sNFiltTab = "sp_SpecifikacijaPoPrincipali"
        sFiltTab = "SPECIFIKACIJA NA KOMINTENTI PO PRINCIPALI"
        sLGor = "" : NaslovPr = "" : KojIzv1 = "U" : Orientacija = "L"

        ' The title always starts with the DatPoc line, and a second line for the document period
        ' is added when at least one of the two dates is given; the wording of both lines depends
        ' on KojIzv.
        If KojIzv = KakovReport.PoUplati Then
            KojIzv1 = "N"
            NaslovPr = "Nenaplateno po~nuvaj}i od " & Konv.DateTimeVoDat(DatPoc) & vbCrLf
            If DatDokOd <> "" Or DatDokDo <> "" Then NaslovPr = NaslovPr & "dokumenti od " & Konv.DateTimeVoDat(DatDokOd) & " do " & Konv.DateTimeVoDat(DatDokDo) & vbCrLf
        Else
            NaslovPr = "po~nuvaj}i od " & Konv.DateTimeVoDat(DatPoc) & vbCrLf
            If DatDokOd <> "" Or DatDokDo <> "" Then NaslovPr = NaslovPr & "Naplateno vo period od " & Konv.DateTimeVoDat(DatDokOd) & " do " & Konv.DateTimeVoDat(DatDokDo) & vbCrLf
        End If

        ' Up to three header lines build up in sLGor, one each for unit, unit group and komintent,
        ' and each is added only when its lookup succeeds; the komintent line has no trailing line
        ' break.
        If OrgEd <> "" Then
            Dim rOrgEd As New BazaOrgEd
            If rOrgEd.Podigni(OrgEd, PodigniOpcii.Postoecki, msg) Then sLGor = sLGor & "Org.ed.: " & OrgEd & " " & rOrgEd.ImeOE & vbCrLf
        End If

        If KoiOE <> "" Then
            Dim rKoiOE As New BazaGrOrg
            If rKoiOE.Podigni(KoiOE, PodigniOpcii.Postoecki, msg) Then sLGor = sLGor & "Grupa na org.ed.: " & KoiOE & " " & rKoiOE.ImeGrOrg & vbCrLf
        End If

        If Kom <> "" Then
            Dim rKom As New BazaKomint
            If rKom.Podigni(Kom, PodigniOpcii.Postoecki, msg) Then sLGor = sLGor & "Komintent: " & Kom & " " & rKom.ImeKup
        End If

        With Sqk
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = sNFiltTab

            ' @PodelArt is sent as given, while ImePodArt goes only to the viewer through
            ' SpecKomPrinc.
            .Parameters.Add(New SqlParameter("@PodelArt", PodArt))

            .Parameters.Add(New SqlParameter("@KojIzv", KojIzv1))
            ' @Sifra_OE is converted to an integer, while @Koi_Oe stays text.
            .Parameters.Add(New SqlParameter("@Sifra_OE", CObj(IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd)))))
            .Parameters.Add(New SqlParameter("@Koi_Oe", CObj(IIf(KoiOE = "", DBNull.Value, KoiOE))))
            ' @Datum_Poc has no empty check, so DatPoc is always converted and sent.
            .Parameters.Add(New SqlParameter("@Datum_Poc", Konv.ObjVoDate(DatPoc)))

            .Parameters.Add(New SqlParameter("@Datum_Od", CObj(IIf(DatDokOd = "", DBNull.Value, Konv.ObjVoDate(DatDokOd)))))
            .Parameters.Add(New SqlParameter("@Datum_Do", CObj(IIf(DatDokDo = "", DBNull.Value, Konv.ObjVoDate(DatDokDo)))))

            .Parameters.Add(New SqlParameter("@Sifra_Kup", CObj(IIf(Kom = "", DBNull.Value, Kom))))

        End With

        ' ImaFlaOpisi and FlaOpisi are not set for this report, so it carries only the header and
        ' title text.
        IzvP = New IzvPreglFin(ImeProc, sNFiltTab, sFiltTab, sLGor, NaslovPr)

        IzvP.Text = sFiltTab
        IzvP.OutPutNa = EkranPrinter
        IzvP.Orientacija = Orientacija

        IzvP.PostTekRep(Sqk)
        ' SpecKomPrinc is called after PostTekRep and before Startuvaj, the same place where
        ' SpecKomDir is called in the previous report.
        IzvP.SpecKomPrinc(ImePodArt)
        IzvP.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then IzvP.Show()

    End Sub

End Class
