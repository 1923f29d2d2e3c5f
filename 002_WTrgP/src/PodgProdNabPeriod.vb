' Collects the filters for a sales/purchases-over-a-period report and hands them to
' IzvKomerc.ProdNabPeriod. NacrtajEkran lays out the inputs: the main tab holds org unit, org-unit
' group, date range, partner and the display options, a second tab holds the five other
' classification codes, and the right panel holds the article range, group, subgroup, location and
' brand filters. DrugoLoad sets the default values. IzvrsiPrikaz turns the org-unit choice and the
' check and radio states into arguments. Two Validated handlers keep the org unit and the org-unit
' group mutually exclusive.
Partial Public Class PodgProdNabPeriod
    Inherits PodgOpst

    ''' <summary>
    ''' Shared by the five txtDrugo lookups. Its ContainerControl is set to this form at the start
    ''' of NacrtajEkran.
    ''' </summary>
    Private GreskaProv As New ErrorProvider

    '~~~~~~~~~~~~ OSNOVEN TABPAGE ~~~~~~~~~~~~
    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPodelba As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private lblOrgEd As New Label, lblImeOrgEd As New Label
    ''' <summary>
    ''' Filled alone, its trimmed code is passed to the report directly. Validating a non-blank
    ''' value clears txtGOrgEd.
    ''' </summary>
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblGOrgEd As New Label, lblGImeOrgEd As New Label
    ''' <summary>
    ''' Used only when txtOrgEd is blank. The group is loaded, and its org-unit list is passed to
    ''' the report instead of a single code.
    ''' </summary>
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblOd As New Label, lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblPodr As New Label
    Private WithEvents lstPodr As New OpstListBox
    Private lblArt As New Label, lblImeArt As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblArtDo As New Label, lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private lblKom As New Label, lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)
    Private lblGr As New Label, lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg As New Label, lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private lblLok As New Label
    Private WithEvents txtLok As New OpstTextBox
    Private lblBrands As New Label, lblImeBrand As New Label
    Private WithEvents txtBrandOd As New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)
    Private lblSifZbiren As New Label, lblImeSifZbiren As New Label
    Private WithEvents txtSifZbiren As New TugaSifra("DrgPodel1", 4, lblImeSifZbiren, Nothing, True)
    Private lblImeDr1 As New Label, lblImeDr2 As New Label, lblImeDr3 As New Label, lblImeDr4 As New Label, lblImeDr5 As New Label
    Private lblDr1 As New Label, lblDr2 As New Label, lblDr3 As New Label, lblDr4 As New Label, lblDr5 As New Label
    Private WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Private WithEvents txtDrugo2 As New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Private WithEvents txtDrugo3 As New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Private WithEvents txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Private WithEvents txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)

    Private lblNabavki As New Label
    Private WithEvents chNabavki As New OpstCheckBox
    Private WithEvents optDob As New OpstRadioButton, optPodg As New OpstRadioButton
    Private WithEvents chPrikArt As New OpstCheckBox, chPrikDobPodg As New OpstCheckBox
    Private grboxPodArt As New GroupBox, grboxPrik As New GroupBox, grboxStavki As New GroupBox
    '~~~~~~~~~~~~ OSNOVEN TABPAGE ~~~~~~~~~~~~~~~~~~~~~~~~~~~~----

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeInterno() As String
        ' Prefixing the current user's name makes the internal name differ for each user.
        ImeInterno = modPrv.ImeNaUserot + "ProdNabPeriod"
    End Function
    Protected Overrides Function ImeIzvestaj() As String
        ImeIzvestaj = "PRODA@BA / NABAVKA VO PERIOD"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~----+++++++++++++++++++++++++++++++++~~~~~~-.-.--~~~~~~-.-
        ' OSNOVEN TABPAGE
        '-----------
        NovContainer(pnlLev)
        ' The tab container is 390 high, the same width used when closing the second tab's group.
        NovTabCelAnchorGore(MojTabCel, 390)

        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)


        NovBezGroup()
        DodPoleMe("prazen", 15, lblNabavki, chNabavki)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' txtDo goes on the same row as txtOd, to its right, and shares lblOd as its caption.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        ' The caption comes from AltIm.NajdiOpcImeMaska rather than a fixed key, so it can follow
        ' an alternative naming. Rows 105 to 109, 121 and 124 work the same way.
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_kto"), 6, lblKom, txtKom, lblImeKom, 10)
        ZavrsiNovBezGroup()


        NovGroupRadio(grboxPrik, MojTabOsnoven, "p-prik")
        DodPoleRadio("m-dobavuvac", optDob)
        DodPoleRadio("Podgrupa", optPodg)
        ' The radio group picks the report's grouping: optDob gives Grupirano = Da and optPodg
        ' gives Ne.
        ZavrsiGroupRadio(190)

        NovGroupCheckBox(grboxStavki, MojTabOsnoven, "p-stavki")
        DodPoleCheckBox("meni-art", chPrikArt)
        DodPoleCheckBox("m-dobavuvac", chPrikDobPodg)
        ZavrsiGroupCheckBox(190)


        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~DVAANESET~~~~~~~~~~~~~~~~~~~~~~~~~~
        '-----------
        NovTabEden("podelba", MojTabPodelba, MojTabCel)
        NovContainer(MojTabPodelba)
        NovGroup(grboxPodArt, MojTabPodelba, "p-pod_art")

        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)

        ZavrsiGroup(390)

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~DVAANESET~~~~~~~~~~~~~~~~~~~~~~~~~~

        NovContainer(pnlDesen)
        NovBezGroup()
        NadoluTekMe(0.1)
        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleMe("Lokacija", 10, lblLok, txtLok)
        DodPoleOpisMe("zbbrand", 6, lblSifZbiren, txtSifZbiren, lblImeSifZbiren, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()

        ActiveControl = txtOrgEd

        ' The start date is derived from the current date through DatVre.PrvDatumGod. The end date
        ' is left unset.
        txtOd.Value = DatVre.PrvDatumGod(Now)

        chNabavki.Text = resTek.GetStrRob("p-nabavki")

        ' These defaults match the starting values in IzvrsiPrikaz. An untouched form reports
        ' grouped by supplier, with both item checkboxes on.
        optDob.Checked = True
        chPrikArt.Checked = True
        chPrikDobPodg.Checked = True

        IminjataPostavi()

    End Sub

    ''' <summary>
    ''' Gives each input a fixed Name with a type prefix: t for text, dt for dates, c for
    ''' checkboxes, o for options and olb for the list.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtLok.Name = "tLok"

        txtOd.Name = "dtOd"
        txtDo.Name = "dtDo"

        txtDrugo1.Name = "tDrugo1"
        txtDrugo2.Name = "tDrugo2"
        txtDrugo3.Name = "tDrugo3"
        txtDrugo4.Name = "tDrugo4"
        txtDrugo5.Name = "tDrugo5"
        txtKom.Name = "tKom"
        txtGr.Name = "tGr"
        txtPodg.Name = "tPodg"
        txtSifZbiren.Name = "tSifZbiren"
        txtBrandOd.Name = "tBrandOd"

        lstPodr.Name = "olbPodr"

        chNabavki.Name = "cNabavki"
        optDob.Name = "oDob"
        optPodg.Name = "oPodg"
        chPrikArt.Name = "cPrikArt"
        chPrikDobPodg.Name = "cPrikDobPodg"


    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' The form height is ZgolemenaVisina applied to 2.9.
        TocnaVisina = ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub NaknPoPotv()
        ' After confirmation, focus returns to the first filter, matching DrugoLoad.
        ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        Dim Datum1 As String, Datum2 As String, Nalevo As String, DoPer As String
        Dim Nabavki As DaNe, Grupirano As DaNe
        Dim pp As Boolean, ArtSoPrikaz As DaNe, dobprik As DaNe
        Dim Greska As Greski

        ' pp is only a True constant used in the Checked and Podigni comparisons below.
        pp = True
        Datum1 = Convert.ToString(txtOd.Value)
        Datum2 = Convert.ToString(txtDo.Value)
        Nabavki = DaNe.Ne
        Grupirano = DaNe.Da
        ArtSoPrikaz = DaNe.Da
        dobprik = DaNe.Da

        ' Example: OrgEd "12" gives Nalevo "12" and DoPer "". OrgEd blank with group "5" gives
        ' Nalevo "" and DoPer set to group 5's org-unit list. If both are blank, neither branch
        ' runs and both are passed as Nothing. If the group fails to load, DoPer likewise stays
        ' Nothing.
        If txtOrgEd.Text.Trim() <> "" Then
            Nalevo = txtOrgEd.Text.Trim()
            DoPer = ""
        ElseIf txtGOrgEd.Text.Trim() <> "" And txtOrgEd.Text.Trim() = "" Then
            Dim GrOrg As New BazaGrOrg
            If GrOrg.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, Greska) = pp Then
                DoPer = GrOrg.DajNizaOrgEd
            End If
            Nalevo = ""
        End If


        ' Each check or option state is mapped to DaNe. Only a checked chNabavki switches
        ' purchases on, and only optPodg turns off supplier grouping.
        If chNabavki.Checked = pp Then Nabavki = DaNe.Da
        If optPodg.Checked = pp Then Grupirano = DaNe.Ne

        ' The item checkboxes default to Da and are set to Ne only when unchecked.
        If chPrikArt.Checked = False Then ArtSoPrikaz = DaNe.Ne
        If chPrikDobPodg.Checked = False Then dobprik = DaNe.Ne



        ' Text filters are passed as typed. Only the location is trimmed, and the date values are
        ' converted to strings first.
        IzvKomerc.ProdNabPeriod(KadeIzv, Nalevo, DoPer, Datum1, Datum2, txtArtOd.Text, txtArtDo.Text, txtKom.Text, _
                                txtGr.Text, txtPodg.Text, txtLok.Text.Trim(), txtBrandOd.Text, txtSifZbiren.Text, _
                                txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, Nabavki, Grupirano, ArtSoPrikaz, dobprik)
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        ' Because of this and the handler below, only the field validated last keeps a value, so
        ' IzvrsiPrikaz never sees both.
        If txtOrgEd.Text.Trim() <> "" Then txtGOrgEd.Text = ""
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim() <> "" Then txtOrgEd.Text = ""
    End Sub

    Private Sub optPodg_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPodg.CheckedChanged
        If optPodg.Checked = True Then
            ' The caption of the second item checkbox follows the grouping choice, naming
            ' subgroups or suppliers to match the selected radio.
            chPrikDobPodg.Text = resTek.GetStrRob("Podgrupa")
        Else : chPrikDobPodg.Text = resTek.GetStrRob("m-dobavuvac")
        End If
    End Sub

End Class
