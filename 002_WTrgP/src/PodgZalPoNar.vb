''' <summary>
''' Collects filter values for a stock-by-orders report and passes them to IzvMater.ZalihaPoNar. The
''' constructor creates the input controls before InitializeComponent. NacrtajEkran lays them out in
''' a left and a right panel, and DrugoLoad fills the ordering list and sets defaults and initial
''' visibility. Validated and check-change handlers keep the unit and unit-group fields mutually
''' exclusive. They also switch between a normal mode and a date mode, which hides the stock filter,
''' the split option and the stock unit field. IzvrsiPrikaz turns checkbox, radio and list states
''' into DaNe and enum values for the report call.
''' </summary>
Public Class PodgZalPoNar

    Dim GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Trimmed once when the form is constructed. When it is non-empty, DrugoLoad uses it as the
    ''' default upper bound of the article range.
    ''' </summary>
    Dim StoricMaxSifArt As String = TekParam.StoricMaxSifArt.Trim
    Private KojaFirma As String = TekParam.KojaFirma

    Sub New(ByVal AktMoznost As String)
        ' The controls are built here, before InitializeComponent, so that the layout in
        ' NacrtajEkran and the Handles clauses below work on these instances.
        MyBase.New("", AktMoznost)
        txtOrgEd = New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
        txtGOrgEd = New TugaSifra("GrOrg", 6, lblGImeOrgEd, True)
        txtGrNar = New TugaSifra("GrNar", 3, lblImeGrNar, True)
        lstPodr = New OpstListBox
        txtArtOd = New TugaSifra("KatArt", 6, lblImeArt)
        txtArtDo = New TugaSifra("KatArt", 6, lblImeArtDo)
        txtKom = New TugaSifra("Komint", 6, lblImeKom)
        txtGr = New TugaSifra("Grupi", 3, lblImeGr)
        txtPodg = New TugaSifra("Podgrupi", 6, lblImePodg)
        txtLok = New OpstTextBox
        chRazbij = New OpstCheckBox
        txtTar = New TugaSifra("Tarifi", 3, lblImeTar, Nothing, True)
        txtBrandOd = New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)
        txtSifZbiren = New TugaSifra("DrgPodel1", 4, lblImeSifZbiren, Nothing, True)
        chLok = New OpstCheckBox
        rbCenaSpe = New OpstRadioButton
        chNaDatum = New OpstCheckBox
        txtDatum = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        chPrikIskl = New OpstCheckBox
        optSite = New OpstRadioButton
        optNeNula = New OpstRadioButton
        optPoz = New OpstRadioButton
        optNeg = New OpstRadioButton
        optNula = New OpstRadioButton
        txtOrgEdZal = New TugaSifra("OrgEd", 6, lblImeOrgEdZal)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return "ZALIHA PO NARA^KI"
    End Function
    Protected Overrides Sub NacrtajEkran()
        ' The error provider given to the unit field shows its messages on this form.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-zal_po_oe", 750, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleMe("prazen", 17, lblNaDatum, chNaDatum)

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleOpisMe("p-orged_zal", 6, lblOrgEdZal, txtOrgEdZal, lblImeOrgEdZal, 10)
        NadoluTekMe(0.5)
        DodPoleOpisMe("m-grnar", 4, lblGrNar, txtGrNar, lblImeGrNar, 10)

        DodPoleMe("datum", 8, lblDatum, txtDatum)
        ZavrsiNovBezGroup()

        NovGroup(grboxSelect, pnlLev, "meni-art")
        DodPoleOpis("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
        DodPoleOpis("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)
        DodPoleOpis("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
        DodPoleOpis("zbbrand", 6, lblSifZbiren, txtSifZbiren, lblImeSifZbiren, 10)
        ZavrsiGroup(390)

        NovGroupRadio(grboxKoiArt, pnlLev, "prazen")
        DodPoleRadio("m-za_site", optSite)
        DodPoleRadio("p-nenula", optNeNula)
        DodPoleRadio("p-basnula", optNula)
        DodPoleRadio("p-poz", optPoz)
        DodPoleRadio("p-neg", optNeg)
        ZavrsiGroupRadio(190)

        NovContainer(pnlDesen)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleOpisMe("komint", 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleMe("Lokacija", 10, lblLok, txtLok)
        DodPoleMe("prazen", 15, lblChLok, chLok)
        DodPoleOpisMe("tarifa", 3, lblTar, txtTar, lblImeTar, 10)
        DodPoleMe("p-podr", 11, lblPodr, lstPodr)

        DodPoleMe("prazen", 15, lblRazbij, chRazbij)
        DodPoleMe("prazen", 14, lblPrikIskl, chPrikIskl)
        ZavrsiNovBezGroup()

        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd

        PopolniListi()

        ' The location checkbox stays hidden until a location is entered; txtLok_Validated is what
        ' shows it.
        chLok.Text = resTek.GetStrRob("p-kontra")
        chLok.Visible = False
        If Not (StoricMaxSifArt = "") Then txtArtDo.Text = StoricMaxSifArt
        chRazbij.Text = resTek.GetStrRob("p-razbij")
        ' For this firm value the split option starts checked. That change runs
        ' chRazbij_CheckedChanged, which shows the stock unit field because date mode is off.
        If KojaFirma = "MIA" Then chRazbij.Checked = True
        txtDatum.Visible = False
        lblDatum.Visible = False
        chNaDatum.Text = resTek.GetStrRob("p-ceni_na_datum")
        chPrikIskl.Checked = True
        chPrikIskl.Text = resTek.GetStrRob("p-prikiskl")

        ' Moves the stock filter group level with grpKadePrikazi and places it to the right of it,
        ' with a 10 pixel gap.
        grboxKoiArt.Top = grpKadePrikazi.Top
        grboxKoiArt.Left += grpKadePrikazi.Width + 10

        ' Matches the NeNula default that IzvrsiPrikaz uses when no other option is checked.
        optNeNula.Checked = True
    End Sub

    Protected Overrides Sub DrugoLoadPoUserPref()
        PostaviDefSifBrand(txtBrandOd)
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function
    ''' <summary>
    ''' The order in which items are added fixes how SelectedIndex maps to an ordering in
    ''' IzvrsiPrikaz: index 0 is articles and index 1 is name. The list shows getIme and returns
    ''' getKod.
    ''' </summary>
    Private Sub PopolniListi()
        Dim lst As New ArrayList

        lstPodr.Font = New Font(TekProm.fontTekNum, 9)

        With lst
            .Add(New ArrListBox(resTek.GetStrRob("meni-art"), "artikli"))
            .Add(New ArrListBox(resTek.GetStrRob("Ime"), "ime"))
        End With

        With lstPodr
            .DataSource = lst
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub
    ''' <summary>
    ''' Every flag starts at the value that the unchecked or default state would give. Each check
    ''' below then only overrides the flag when its control differs from that default.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim PoZal As DaNe = DaNe.Ne, NetoVrednost As Boolean
        Dim DaliNaDatum, DaliPrikazSoRazb, DaliPrikSoIskl As DaNe

        Dim DaBool As Boolean = True
        Dim dLokConst As DaNe = DaNe.Ne


        Dim dPodr As Podreduvanje = Nothing
        DaliPrikazSoRazb = DaNe.Da
        DaliNaDatum = DaNe.Ne
        ' The date text is read even outside date mode. The report gets DaliNaDatum to tell
        ' whether the date applies.
        Dim aNaDatum As String = txtDatum.Value.ToString
        Dim orgEds As String = ""

        DaliPrikSoIskl = DaNe.Da
        Dim KojiPrikaz As KojaZaliha = KojaZaliha.NeNula
        ' With no selection (index -1) no branch matches, so dPodr is passed as Nothing.
        If lstPodr.SelectedIndex = 0 Then
            dPodr = Podreduvanje.PoSifra
        ElseIf lstPodr.SelectedIndex = 1 Then
            dPodr = Podreduvanje.PoIme
        ElseIf lstPodr.SelectedIndex = 2 Then
            dPodr = Podreduvanje.PoGrupa
        ElseIf lstPodr.SelectedIndex = 3 Then
            dPodr = Podreduvanje.PoPodgr
        ElseIf lstPodr.SelectedIndex = 4 Then
            dPodr = Podreduvanje.PoLokacija
        ElseIf lstPodr.SelectedIndex = 5 Then
            dPodr = Podreduvanje.PoKomintent
        End If
        ' optNeNula has no branch of its own. If it is checked, all four tests fail and KojiPrikaz
        ' keeps its NeNula default.
        If optSite.Checked = DaBool Then
            KojiPrikaz = KojaZaliha.Site
        ElseIf optPoz.Checked = DaBool Then
            KojiPrikaz = KojaZaliha.Pozitivni
        ElseIf optNula.Checked = DaBool Then
            KojiPrikaz = KojaZaliha.Nula
        ElseIf optNeg.Checked = DaBool Then
            KojiPrikaz = KojaZaliha.Negativni
        End If
        If chLok.CheckState = CheckState.Checked Then dLokConst = DaNe.Da
        If chRazbij.Checked = False Then DaliPrikazSoRazb = DaNe.Ne

        If chNaDatum.Checked = DaBool Then DaliNaDatum = DaNe.Da
        If chPrikIskl.Checked = False Then DaliPrikSoIskl = DaNe.Ne

        ' The group is resolved only if it exists. If Podigni fails, orgEds stays an empty string
        ' and the single unit code is passed as entered.
        If (txtGOrgEd.Text.Trim <> "") Then
            With New BazaGrOrg
                If .Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki) = DaBool Then orgEds = .DajNizaOrgEd
            End With
        End If
        ' The stock unit code is passed without Trim, unlike the other text fields.
        IzvMater.ZalihaPoNar(KadeIzv, txtOrgEd.Text.Trim, txtArtOd.Text.Trim, txtArtDo.Text.Trim, txtGr.Text.Trim, txtPodg.Text.Trim, txtLok.Text.Trim, txtKom.Text.Trim, dPodr, txtTar.Text.Trim, txtBrandOd.Text.Trim, txtSifZbiren.Text.Trim, dLokConst, txtGrNar.Text.Trim, DaliPrikazSoRazb, DaliNaDatum, aNaDatum, orgEds, DaliPrikSoIskl, KojiPrikaz, txtOrgEdZal.Text)

    End Sub
    ''' <summary>
    ''' A unit and a unit group are mutually exclusive. Entering a unit clears the group and, outside
    ''' date mode, copies the unit into the stock unit field as its default.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
            If chNaDatum.Checked = False Then txtOrgEdZal.Text = txtOrgEd.Text
        End If
    End Sub
    ''' <summary>
    ''' A group replaces any single unit, so the stock unit that copied it is cleared as well. A
    ''' whitespace-only entry changes nothing.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
            txtOrgEdZal.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' The checkbox only has meaning alongside a location. Clearing the location also unchecks it,
    ''' so IzvrsiPrikaz then sends DaNe.Ne.
    ''' </summary>
    Private Sub txtLok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLok.Validated
        If txtLok.Text.Trim <> "" Then
            chLok.Visible = True
        Else
            chLok.Visible = False
            chLok.CheckState = CheckState.Unchecked
        End If
    End Sub
    Private Sub chNaDatum_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chNaDatum.CheckStateChanged
        ' Date mode forces optSite, so IzvrsiPrikaz sends KojaZaliha.Site. Unchecking the split
        ' fires chRazbij_CheckedChanged, which clears the stock unit while date mode is already
        ' checked.
        If chNaDatum.CheckState = CheckState.Checked Then

            txtDatum.Visible = True
            lblDatum.Visible = True
            optSite.Checked = True
            grboxKoiArt.Visible = False
            chRazbij.Checked = False
            chRazbij.Visible = False
            lblRazbij.Visible = False
            txtOrgEdZal.Text = ""
            txtOrgEdZal.Visible = False
            lblOrgEdZal.Visible = False
            lblImeOrgEdZal.Visible = False
        Else
            txtDatum.Visible = False
            lblDatum.Visible = False

            grboxKoiArt.Visible = True
            chRazbij.Visible = True
            lblRazbij.Visible = True
            ' On leaving date mode, the stock unit field reappears only if the split is unchecked.
            ' Because date mode cleared the split on entry, it is normally shown again.
            If chRazbij.Checked = False Then
                txtOrgEdZal.Visible = True
                lblOrgEdZal.Visible = True
                lblImeOrgEdZal.Visible = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Visibility here depends only on date mode, not on the split's own new state. In date mode
    ''' the stock unit is cleared and hidden; otherwise it is shown.
    ''' </summary>
    Private Sub chRazbij_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chRazbij.CheckedChanged
        Dim DaBool As Boolean = True
        If chNaDatum.Checked = DaBool Then
            txtOrgEdZal.Text = ""
            txtOrgEdZal.Visible = False
            lblOrgEdZal.Visible = False
            lblImeOrgEdZal.Visible = False
        ElseIf chNaDatum.Checked = False Then
            txtOrgEdZal.Visible = True
            lblOrgEdZal.Visible = True
            lblImeOrgEdZal.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' Keys for the left-side menu entries, returned in display order.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim DefMeni() As String
        DefMeni = {"", _
               "a-pregorg", _
               "a-pregart", _
               "a-kartart", _
               "a-pregtipdok", _
               "a-analmatdok", _
               "a-ispfakt", _
               "a-kalk", _
               "h-F8p", _
               "h-F11", _
               "h-F12"}

        Return DefMeni
    End Function
End Class
