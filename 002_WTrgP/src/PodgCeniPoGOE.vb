''' <summary>
''' Builds and runs the parameter form for a report whose title names prices by groups of
''' organizational units. NacrtajEkran lays out two panels. The left holds report-variant radio
''' buttons, unit, date, margin and option fields; the right holds article, brand, group, location
''' and tariff filters. DrugoLoad then fills the ordering list, sets defaults and hides controls
''' that only some variants use. The CheckedChanged and CheckStateChanged handlers keep that
''' visibility in step with the chosen variant, and chFiksna and chMag together decide whether
''' chRazl may show. IzvrsiPrikaz reads the controls into flags and strings and passes them to one
''' of two IzvMater calls.
''' </summary>
Public Class PodgCeniPoGOE

    Public Sub New(ByVal AktMoznost As String)
        ' The first base argument is an empty string; AktMoznost is passed through unchanged.
        MyBase.New("", AktMoznost)

        ' txtDatum is created here, before InitializeComponent and NacrtajEkran, because
        ' NacrtajEkran places it with DodPoleMe; OgranicuvanjaDatum.Nema is the date-limit
        ' setting.
        txtDatum = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Protected Overrides Function ImeInterno() As String
        ' The key is per user: ImeNaUserot followed by the fixed suffix "CeniPoGOE".
        Return ImeNaUserot & "CeniPoGOE"
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        Return "PREGLED NA CENI PO GRUPI NA ORGANIZACIONI EDINICI"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-zal_po_oe", 550, fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovGroupRadio(grboxKoiArt, pnlLev, "prazen")

        DodPoleRadio("p-cen_grOE", optCenGOrgEd)
        DodPoleRadio("p-skraten", optSkraten)
        NadoluTekMe(0.3)
        ' When TekParam.DaliKaf is "D" the purchase-price variant is never added, so optCenNabCeni
        ' cannot be chosen and IzvrsiPrikaz never takes its branch.
        If TekParam.DaliKaf <> "D" Then DodPoleRadio("p-cen_grOE_nab", optCenNabCeni)
        DodPoleRadio("p-cen_grOE_site", optCenSiteGOrgEd)
        ' Sets the first variant as the default before the last radio is added; checking it raises
        ' optCenGOrgEd_CheckedChanged.
        optCenGOrgEd.Checked = True
        DodPoleRadio("p-razlcenisoart", optRazlCeniLanvenexCenGrOrg)
        ZavrsiGroupRadio(190)
        NovBezGroup()

        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleMe("datum", 9, lblDatum, txtDatum)

        DodPoleMe("marza-vs-nabC", 5, lblMarza, txtMarzaOd)
        DodPoleMeDesnoTxt(1, 5, lblMarza, txtMarzaDo)
        DodPoleMe("marza-vs-prodC", 5, lblMarzaN, txtMarzaNOd)
        DodPoleMeDesnoTxt(1, 5, lblMarzaN, txtMarzaNDo)

        DodPoleMe("prazen", 15, lblRazl, chRazl)
        DodPoleMe("p-podr", 10, lblPodr, lstPodr)
        ZavrsiNovBezGroup()

        ' The display-option checkboxes exist in a group only under the same DaliKaf condition as
        ' the purchase-price variant.
        If TekParam.DaliKaf <> "D" Then
            NovGroupCheckBox(grboxCekiraj, pnlLev, "p-prik")
            DodPoleCheckBox("p-prik_fiksna", chFiksna)
            DodPoleCheckBox("p-posl_dob", chPrikPoslDob)

            DodPoleCheckBox("p-prod_ceni_mag", chMag)
            DodPoleCheckBox("p-posl_nab_cena", chPoslNab)
            ZavrsiGroupCheckBox(190)
        End If

        NovContainer(pnlDesen)
        NovBezGroup()
        NadoluTekMe(0.01)

        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
        DodPoleOpisMe("zbbrand", 6, lblSifZbiren, txtSifZbiren, lblImeSifZbiren, 10)
        DodPoleOpisMe("p-kom_kto", 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleMe("Lokacija", 10, lblLok, txtLok)
        DodPoleOpisMe("tarifa", 3, lblTar, txtTar, lblImeTar, 10)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtGOrgEd
        ' The list must be filled before SetSelected(0) below, which would fail on an empty list.
        PopolniListi()
        ' chMag starts checked and hidden, so polMagCeni stays Da unless the user unchecks it
        ' while the purchase-price variant shows it.
        chMag.CheckState = 1
        chMag.Visible = False
        chPoslNab.Visible = False
        lstPodr.SetSelected(0, True)
        chFiksna.CheckState = 1
        grboxCekiraj.Top = 406
        ' Shifts the checkbox group right by its own width plus 5 pixels, so with Left 10 and
        ' Width 190 it lands at 205.
        grboxCekiraj.Left = grboxCekiraj.Left + grboxCekiraj.Width + 5
        lblDatum.Visible = False
        txtDatum.Visible = False
        chRazl.Text = resTek.GetStrRob("p-razlicni_ceni")
        chRazl.Visible = False
        PostaviDefSifBrand(txtBrandOd)
        txtOrgEd.Visible = False
        lblOrgEd.Visible = False
        ' Runs last, after layout and defaults, giving the main inputs fixed Name values.
        IminjataPostavi()
    End Sub

    Private Sub IminjataPostavi()
        txtGOrgEd.Name = "tGOrgEd"
        txtOrgEd.Name = "tOrgEd"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtPodg.Name = "tPodg"
        txtGr.Name = "tGr"
        txtKom.Name = "tKom"

        txtLok.Name = "tLok"
        txtTar.Name = "tTar"


        txtBrandOd.Name = "tBrandOd"
        txtSifZbiren.Name = "tSifZbiren"

        lstPodr.Name = "olbPodr"


        optCenGOrgEd.Name = "oCenGOrgEd"
        optSkraten.Name = "oSkraten"
        optCenNabCeni.Name = "oCenNabCeni"
        optCenSiteGOrgEd.Name = "oCenSiteGOrgEd"
        optRazlCeniLanvenexCenGrOrg.Name = "oRazlCeniLanvenexCenGrOrg"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtGOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.8)
    End Function

    Private Sub PopolniListi()
        Dim butA As New ArrayList
        Dim art As OpstListBox
        ' Each ArrListBox pairs a resource caption, read through getIme, with a code, read through
        ' getKod: "artikli", "ime" or "marza".
        lstPodr.Font = New Font(fontTekNum, 9)
        With butA
            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), "artikli"))
            .Add(New ArrListBox(resTek.GetStrRob("Ime"), "ime"))
            .Add(New ArrListBox(resTek.GetStrRob("m-DMarza"), "marza"))
        End With

        art = lstPodr
        With art
            .DataSource = butA
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        Dim daN As Boolean = True
        Dim datumPregled As String
        Dim cel As String
        Dim fPodr As Podreduvanje
        Dim polMagCeni, polFiksna, polPoslDob, polNab As DaNe
        Dim marzaOdNoZal, marzaDoNoZal, marzaOdNoProdZal, marzaDoNoProdZal As String
        Dim polVoRELZal As DaNe

        polMagCeni = DaNe.Da
        polFiksna = DaNe.Ne
        polNab = DaNe.Ne
        marzaOdNoZal = ""
        marzaDoNoZal = ""
        marzaDoNoProdZal = ""
        marzaOdNoProdZal = ""
        polVoRELZal = DaNe.Ne
        polPoslDob = DaNe.Ne

        ' Ordering is taken from lstPodr.TopIndex: 0 gives PoSifra, 1 PoIme, 2 PoKonto, and 3 to 5
        ' map to the other orders; any other value leaves fPodr unassigned.
        If lstPodr.TopIndex = 0 Then
            fPodr = Podreduvanje.PoSifra
        ElseIf lstPodr.TopIndex = 1 Then
            fPodr = Podreduvanje.PoIme
        ElseIf lstPodr.TopIndex = 2 Then
            fPodr = Podreduvanje.PoKonto
        ElseIf lstPodr.TopIndex = 3 Then
            fPodr = Podreduvanje.PoPodgr
        ElseIf lstPodr.TopIndex = 4 Then
            fPodr = Podreduvanje.PoLokacija
        ElseIf lstPodr.TopIndex = 5 Then
            fPodr = Podreduvanje.PoKomintent
        End If

        ' cel names the report variant. Both optCenSiteGOrgEd and optRazlCeniLanvenexCenGrOrg fall
        ' through to "crCeniSiteGOE", but only the CeniPoGOrged call below uses cel.
        If optCenGOrgEd.Checked = daN Then
            cel = "crCeniPoGOE"
        ElseIf optSkraten.Checked = daN Then
            cel = "crCeniPoGOeS"
        ElseIf optCenNabCeni.Checked = daN Then
            cel = "crCeniPoGOeNab"
            ' Magazine prices are dropped only for the purchase-price variant; every other variant
            ' keeps the Da default.
            If chMag.CheckState = CheckState.Unchecked Then polMagCeni = DaNe.Ne

        Else : cel = "crCeniSiteGOE"
        End If

        ' polFiksna and polNab follow the checkboxes even when they are hidden, so their last
        ' state still reaches the report.
        If chFiksna.CheckState = CheckState.Checked Then
            polFiksna = DaNe.Da
        Else : polFiksna = DaNe.Ne
        End If

        If chPoslNab.CheckState = CheckState.Checked Then
            polNab = DaNe.Da
        Else : polNab = DaNe.Ne
        End If
        ' The date is passed on every run, even for variants where txtDatum is hidden.
        datumPregled = txtDatum.Value.ToString

        ' Margin bounds go as trimmed text; a blank box yields an empty string rather than a
        ' number.
        marzaOdNoZal = txtMarzaOd.Text.Trim
        marzaDoNoZal = txtMarzaDo.Text.Trim
        marzaOdNoProdZal = txtMarzaNOd.Text.Trim
        marzaDoNoProdZal = txtMarzaNDo.Text.Trim
        ' The handlers keep chRazl unchecked unless both chFiksna and chMag are checked, so
        ' polVoRELZal is Da only in that case.
        If chRazl.CheckState = CheckState.Checked Then polVoRELZal = DaNe.Da

        If chPrikPoslDob.Checked = daN Then polPoslDob = DaNe.Da


        '29.09
        If optRazlCeniLanvenexCenGrOrg.Checked = daN Then
            ' This variant takes the single unit from txtOrgEd with the literal "G" and the
            ' article range, group, subgroup, location, customer and tariff; ordering, brand,
            ' flags, margins and date are not passed.
            IzvMater.RazlCeniLanvenexCenGrOrg("G", txtOrgEd.Text.Trim, txtArtOd.Text, txtArtDo.Text, txtGr.Text.Trim, txtPodg.Text.Trim, txtLok.Text.Trim, txtKom.Text, txtTar.Text.Trim)
        Else
            ' All other variants go through CeniPoGOrged with the unit group, the variant name in
            ' cel, the ordering and every flag and margin bound read above.
            IzvMater.CeniPoGOrged(KadeIzv, txtGOrgEd.Text, txtArtOd.Text, _
                                txtArtDo.Text, txtGr.Text, txtPodg.Text, txtLok.Text, _
                                txtKom.Text, fPodr, txtTar.Text.Trim, txtBrandOd.Text.Trim, txtSifZbiren.Text.Trim, cel, polMagCeni, polFiksna, datumPregled, polNab, marzaOdNoZal, marzaDoNoZal, polVoRELZal, polPoslDob, marzaOdNoProdZal, marzaDoNoProdZal)
        End If

    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' Menu codes for the left-side menu; the first entry is an empty string.
        DefMeniLevo = New String() {"", "a-pregorg", "a-pregart", "a-kartart", "a-pregtipdok", "a-analmatdok", "a-ispfakt", "a-kalk"}

    End Function

    ''' <summary>
    ''' Handles both optCenGOrgEd and optSkraten, and each radio raises CheckedChanged when it is
    ''' checked and again when it is cleared.
    ''' </summary>
    Private Sub optCenGOrgEd_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optCenGOrgEd.CheckedChanged, optSkraten.CheckedChanged
        Dim daN As Boolean = True
        If optCenGOrgEd.Checked = daN OrElse optSkraten.Checked = daN Then
            lblDatum.Visible = False
            txtDatum.Visible = False
            chMag.Visible = False
            ' Clearing chFiksna raises chFiksna_CheckStateChanged, which also clears and hides
            ' chRazl.
            chFiksna.Checked = False
        Else
            chFiksna.Checked = True
        End If
        If optCenGOrgEd.Checked = daN Then
            chPrikPoslDob.Visible = True
        Else : chPrikPoslDob.Checked = False
            chPrikPoslDob.Visible = False
        End If
        chPoslNab.Visible = False
    End Sub

    Private Sub optCenNabCeni_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optCenNabCeni.CheckedChanged
        Dim daN As Boolean = True
        If optCenNabCeni.Checked = daN Then
            lblDatum.Visible = False
            txtDatum.Visible = False
            chMag.Visible = True
            ' Setting CheckState to 1 (Checked) raises chFiksna_CheckStateChanged; chRazl then
            ' shows only if chMag is checked too.
            chFiksna.CheckState = 1
            ' The purchase-price variant hides both margin ranges, and the else branch restores
            ' them when the variant is left.
            lblMarza.Visible = False
            txtMarzaOd.Visible = False
            txtMarzaDo.Visible = False
            lblMarzaN.Visible = False
            txtMarzaNOd.Visible = False
            txtMarzaNDo.Visible = False
            chRazl.Visible = True
        Else
            chMag.Visible = False
            chFiksna.CheckState = 0
            lblMarza.Visible = True
            txtMarzaOd.Visible = True
            txtMarzaDo.Visible = True
            lblMarzaN.Visible = True
            txtMarzaNOd.Visible = True
            txtMarzaNDo.Visible = True
            chRazl.Visible = False
        End If
        chPoslNab.Visible = False
    End Sub

    Private Sub optCenSiteGOrgEd_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optCenSiteGOrgEd.CheckedChanged
        Dim daN As Boolean = True
        If optCenSiteGOrgEd.Checked = daN Then
            chMag.Visible = False
            ' chPoslNab is made visible only here, so polNab can be set by the user only in this
            ' variant.
            chPoslNab.Visible = True
            chFiksna.CheckState = 0
            lblDatum.Visible = True
            txtDatum.Visible = True
        Else
            chPoslNab.Visible = False
            chFiksna.CheckState = 1
        End If
    End Sub

    Private Sub chFiksna_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chFiksna.CheckStateChanged
        ' chRazl stays visible only when chFiksna and chMag are both checked; if either is
        ' unchecked it is cleared and hidden, e.g. chFiksna checked with chMag unchecked takes the
        ' ElseIf branch.
        If chFiksna.CheckState = 0 Then
            chRazl.CheckState = 0
            chRazl.Visible = False
        ElseIf chMag.CheckState = 0 Then
            chRazl.CheckState = 0
            chRazl.Visible = False
        Else
            chRazl.Visible = True
        End If
    End Sub

    Private Sub chMag_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chMag.CheckStateChanged
        ' Mirrors chFiksna_CheckStateChanged with the two checkboxes swapped, so the rule holds
        ' whichever one changes.
        If chMag.CheckState = 0 Then
            chRazl.CheckState = 0
            chRazl.Visible = False
        ElseIf chFiksna.CheckState = 0 Then
            chRazl.CheckState = 0
            chRazl.Visible = False
        Else
            chRazl.Visible = True
        End If
    End Sub


    '29.09
    Private Sub optRazlCeniLanvenexCenGrOrg_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optRazlCeniLanvenexCenGrOrg.CheckedChanged
        Dim daN As Boolean = True
        ' Swaps the unit-group input for the single-unit input and hides the option group, date,
        ' margins, brand and combined-code fields that RazlCeniLanvenexCenGrOrg does not use.
        If optRazlCeniLanvenexCenGrOrg.Checked = daN Then
            lblOrgEd.Visible = True
            txtOrgEd.Visible = True
            grboxCekiraj.Visible = False
            lblGOrgEd.Visible = False
            txtGOrgEd.Visible = False
            lblDatum.Visible = False
            txtDatum.Visible = False
            chMag.Visible = False
            chFiksna.Visible = False
            lblMarza.Visible = False
            txtMarzaOd.Visible = False
            txtMarzaDo.Visible = False
            lblMarzaN.Visible = False
            txtMarzaNOd.Visible = False
            txtMarzaNDo.Visible = False
            chRazl.Visible = False
            chPoslNab.Visible = False
            lblBrands.Visible = False
            txtBrandOd.Visible = False
            lblSifZbiren.Visible = False
            txtSifZbiren.Visible = False
            ' The ordering list leaves the tab order because this variant passes no ordering.
            lstPodr.TabStop = False
        Else
            ' Makes every listed control visible again, including date, chMag and chPoslNab, which
            ' the other variant handlers also set.
            lblOrgEd.Visible = False
            txtOrgEd.Visible = False
            grboxCekiraj.Visible = True
            lblGOrgEd.Visible = True
            txtGOrgEd.Visible = True
            lblDatum.Visible = True
            txtDatum.Visible = True
            chMag.Visible = True
            chFiksna.Visible = True
            lblMarza.Visible = True
            txtMarzaOd.Visible = True
            txtMarzaDo.Visible = True
            lblMarzaN.Visible = True
            txtMarzaNOd.Visible = True
            txtMarzaNDo.Visible = True
            chRazl.Visible = True
            chPoslNab.Visible = True
            lblBrands.Visible = True
            txtBrandOd.Visible = True
            lblSifZbiren.Visible = True
            txtSifZbiren.Visible = True
            lstPodr.TabStop = True
        End If
    End Sub

End Class
