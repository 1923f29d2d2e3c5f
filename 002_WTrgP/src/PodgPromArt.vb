''' <summary>
''' Collects filters and options from the user and passes them to one of three IzvMater calls:
''' PromArt, PromArtSoSerBr or KontPreg. The constructor creates every control. NacrtajEkran lays
''' the controls out on a left panel and two tab pages. DrugoLoad applies defaults, visibility and
''' privilege rules. The CheckedChanged and Validated handlers then keep related options consistent
''' by hiding, showing or clearing each other. Before output, IzvrsiPredPrikaz stores the permitted
''' org-unit list. IzvrsiPrikaz then turns control states into DaNe flags and short codes and picks
''' the call from chKontPr and chKarticki. The only state shared between handlers and IzvrsiPrikaz
''' is KontrSer, which NapraviKontrSer builds from RokKontr.
''' </summary>
Public Class PodgPromArt
    Inherits PodgOpst

    ''' <summary>
    ''' Controls are declared WithEvents so the Handles clauses further down can attach to them.
    ''' Each one is instantiated in the constructor.
    ''' </summary>
    Private WithEvents chSoDanok As OpstCheckBox
    Private WithEvents txtKom As TugaSifra
    Private WithEvents chSoPodZbirovi As OpstCheckBox
    Private WithEvents txtArtOd As TugaSifra
    Private WithEvents txtArtDo As TugaSifra
    Private WithEvents txtGOrgEd As TugaSifra
    Private WithEvents chAktivni As OpstCheckBox
    Private WithEvents txtDivizija As TugaSifra
    Private WithEvents txtLok As OpstTextBox
    Private WithEvents txtDatNalOd As DatumTextBox
    Private WithEvents txtDatNalDo As DatumTextBox
    Private WithEvents chSoStavki As OpstCheckBox
    Private WithEvents txtOrgEd As TugaSifra
    Private WithEvents chPrikCena As OpstCheckBox
    Private WithEvents txtBrand As TugaSifra
    Private WithEvents txtOd As DatumTextBox
    Private WithEvents txtDatKontr As DatumTextBox
    Private WithEvents txtDo As DatumTextBox
    Private WithEvents lstTipDok As OpstChkListBox
    Private WithEvents txtGr As TugaSifra
    Private WithEvents txtPodg As TugaSifra
    Private WithEvents chPrikKontrSer As OpstCheckBox
    Private WithEvents chAltKolic As OpstCheckBox
    Private WithEvents chKarticki As OpstCheckBox
    Private WithEvents lstPodr As OpstListBox
    Private WithEvents txtSerBrOd As NumTextBox
    Private WithEvents MojTabPrv As OpstEdenTabPage
    Private WithEvents chDecPromet As OpstCheckBox
    Private WithEvents chSamoRazl As OpstCheckBox
    Private WithEvents txtSerBrDo As NumTextBox
    Private WithEvents chRazlCena As OpstCheckBox
    Private WithEvents chPoGrad As OpstCheckBox
    Private WithEvents chKontPr As OpstCheckBox
    Private WithEvents chSamoKolic As OpstCheckBox
    Private WithEvents chVklStornoPren As OpstCheckBox
    Private WithEvents chVred As OpstCheckBox
    Private WithEvents chSporKatC As OpstCheckBox
    Private WithEvents chNeAktivni As OpstCheckBox
    Private WithEvents MojTabOsnoven As OpstEdenTabPage
    Private WithEvents optProdC As OpstRadioButton
    Private WithEvents optSe As OpstRadioButton
    Private WithEvents optNabVlProdIzl As OpstRadioButton
    Private WithEvents chSite As OpstCheckBox
    Private WithEvents chIzvDost As OpstCheckBox
    Private WithEvents chCenaNaDat As OpstCheckBox
    Private WithEvents chPrikGrPodg As OpstCheckBox
    Private WithEvents optPoslNabC As OpstRadioButton
    Private WithEvents chDupliBr As OpstCheckBox
    Private WithEvents optPoTransPak As OpstRadioButton
    Private WithEvents optProsNabC As OpstRadioButton
    Private WithEvents chBezSerBr As OpstCheckBox
    Private WithEvents chNabCeni As OpstCheckBox
    Private WithEvents optSamoIzlez As OpstRadioButton
    Private WithEvents optPoKomPak As OpstRadioButton
    Private WithEvents optBezPromet As OpstRadioButton
    Private WithEvents optPoTezina As OpstRadioButton
    Private WithEvents chSiteRokovi As OpstCheckBox
    Private WithEvents optPoKolic As OpstRadioButton
    Private WithEvents optSoPromet As OpstRadioButton

    ''' <summary>
    ''' Assigned to the form as its container in NacrtajEkran and passed into the txtOrgEd and
    ''' txtDivizija constructors.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Created in PostaviPrivFilt, which runs last in DrugoLoad.
    ''' </summary>
    Private cPrivFilt As PrivFilt

    Private lblOrgEd, lblImeOrgEd As Label
    Private lblGOrgEd, lblGImeOrgEd As Label
    Private lblOd, lblDo As Label
    Private lblArt, lblImeArt, lblArtDo, lblImeArtDo As Label
    Private lblSoDanok, lblPrikCena As Label
    Private lblPodr As Label
    Private lblDatNalOd, lblDatNalDo As Label
    Private chSite1 As OpstCheckBox
    Private lblKom, lblImeKom As Label
    Private lblGr, lblImeGr As Label
    Private lblPodg, lblImePodg As Label
    Private lblLok As Label
    Private lblVred As Label
    Private lblSoStavki As Label
    Private lblSoPodzbirovi As Label
    Private lblNabCeni As Label
    Private lblDecPromet As Label
    Private lblRazlCena As Label
    Private lblPoGrad As Label
    Private lblKontPr As Label
    Private lblSamoRazl As Label
    Private lblSamoKolic As Label
    Private lblSporKatC As Label
    Private lblch, lblch1 As Label
    Private lblKarticki As Label
    Private lblSerBr, lblSerBrDo As Label
    Private lblIzvDost As Label
    Private lblDupliBr As Label
    Private lblBezSerBr As Label
    ''' <summary>
    ''' Read once when the form is created. An empty value turns off all control-series fields. "R",
    ''' "K" and other values choose which fields NacrtajEkran adds, which ones VidiNevidiKontrSer
    ''' shows, and which prefix NapraviKontrSer writes.
    ''' </summary>
    Private RokKontr As String = TekParam.RokKontr
    Private lblPrikKontrSer, lblKontrSer As Label
    Private txtKontrSer As OpstTextBox
    Private lblDatKontr As Label
    ''' <summary>
    ''' Holds the last string built by NapraviKontrSer, or the empty string set by chSiteRokovi.
    ''' IzvrsiPrikaz passes it to PromArt as it stands, even when it does not rebuild it.
    ''' </summary>
    Private KontrSer As String = ""
    Private lblSiteRokovi As Label
    Private grboxPrikaziPo As GroupBox
    Private lblAltKolic As Label
    Private lblCenaNaDat As Label
    Private lblBrands, lblImeBrand As Label
    Private lblTipDok As Label
    Private grboxKont As GroupBox
    Private grboxArt As GroupBox
    Private grboxCeni As GroupBox
    Private grboxKojPromet As GroupBox
    ''' <summary>
    ''' Read once. Together with TekParam.SerBrDali, a value of "D" enables the serial-number fields
    ''' in NacrtajEkran and lets chKarticki stay checked.
    ''' </summary>
    Private SerBrIzv As String = TekParam.ZemiStr("SerBrIzv")
    Private lblDivizija, lblImeDivizija As Label
    Private lblVklStornoPren As Label

    ''' <summary>
    ''' All controls are instantiated here, before InitializeComponent. The layout code and the
    ''' event handlers below therefore never meet an unset field.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        ' The two tab pages are attached to MojTabCel in NacrtajEkran: MojTabOsnoven holds the
        ' checkbox and article groups, and MojTabPrv holds the remaining filters.
        MojTabOsnoven = New OpstEdenTabPage("", TipoviEkrani.Podg)
        MojTabPrv = New OpstEdenTabPage("", TipoviEkrani.Podg)

        lblOrgEd = New Label()
        lblImeOrgEd = New Label()
        ' Receives the name label and the shared error provider. The group box txtGOrgEd below
        ' uses a different overload without one.
        txtOrgEd = New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)

        lblGOrgEd = New Label()
        lblGImeOrgEd = New Label()
        txtGOrgEd = New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)

        lblOd = New Label()
        lblDo = New Label()
        ' Document-date range. chSite is its "all" switch, and the ValueChanged handler clears
        ' that switch whenever either date changes.
        txtOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

        chSite = New OpstCheckBox()

        lblArt = New Label()
        lblImeArt = New Label()
        ' txtArtOd and txtArtDo share the same "KatArt" lookup and form a from/to range.
        txtArtOd = New TugaSifra("KatArt", 6, lblImeArt)

        lblArtDo = New Label()
        lblImeArtDo = New Label()
        txtArtDo = New TugaSifra("KatArt", 6, lblImeArtDo)

        lblSoDanok = New Label()
        chSoDanok = New OpstCheckBox()

        lblPrikCena = New Label()
        chPrikCena = New OpstCheckBox()

        lblPodr = New Label()
        lstPodr = New OpstListBox()

        lblDatNalOd = New Label()
        lblDatNalDo = New Label()
        txtDatNalOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtDatNalDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        ' chSite1 plays the same role for txtDatNalOd/txtDatNalDo that chSite plays for
        ' txtOd/txtDo.
        chSite1 = New OpstCheckBox()

        lblKom = New Label()
        lblImeKom = New Label()
        txtKom = New TugaSifra("Komint", 6, lblImeKom)

        lblGr = New Label()
        lblImeGr = New Label()
        txtGr = New TugaSifra("Grupi", 3, lblImeGr)

        lblPodg = New Label()
        lblImePodg = New Label()
        txtPodg = New TugaSifra("Podgrupi", 6, lblImePodg)

        lblLok = New Label()
        txtLok = New OpstTextBox()

        lblVred = New Label()
        chVred = New OpstCheckBox()

        lblSoStavki = New Label()
        chSoStavki = New OpstCheckBox()

        lblSoPodzbirovi = New Label()
        chSoPodZbirovi = New OpstCheckBox()

        lblNabCeni = New Label()
        chNabCeni = New OpstCheckBox()

        lblDecPromet = New Label()
        chDecPromet = New OpstCheckBox()

        lblRazlCena = New Label()
        chRazlCena = New OpstCheckBox()

        lblPoGrad = New Label()
        chPoGrad = New OpstCheckBox()

        lblKontPr = New Label()
        chKontPr = New OpstCheckBox()

        lblSamoRazl = New Label()
        chSamoRazl = New OpstCheckBox()

        lblSamoKolic = New Label()
        chSamoKolic = New OpstCheckBox()

        lblSporKatC = New Label()
        chSporKatC = New OpstCheckBox()

        lblch = New Label()
        lblch1 = New Label()

        lblKarticki = New Label()
        chKarticki = New OpstCheckBox()

        lblSerBr = New Label()
        lblSerBrDo = New Label()
        ' Serial-number range boxes. They are only laid out when serial numbers are enabled, and
        ' only made visible while chKarticki is checked.
        txtSerBrOd = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
        txtSerBrDo = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)

        lblIzvDost = New Label()
        chIzvDost = New OpstCheckBox()

        lblDupliBr = New Label()
        chDupliBr = New OpstCheckBox()

        lblBezSerBr = New Label()
        chBezSerBr = New OpstCheckBox()

        lblPrikKontrSer = New Label()
        chPrikKontrSer = New OpstCheckBox()
        lblKontrSer = New Label()
        txtKontrSer = New OpstTextBox()
        lblDatKontr = New Label()
        txtDatKontr = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

        lblSiteRokovi = New Label()
        chSiteRokovi = New OpstCheckBox()

        optPoKolic = New OpstRadioButton()
        optPoTezina = New OpstRadioButton()
        optPoKomPak = New OpstRadioButton()
        optPoTransPak = New OpstRadioButton()
        chPrikGrPodg = New OpstCheckBox()
        ' Groups the four quantity-basis radios and chPrikGrPodg. It is hidden in chKontPr mode
        ' and in chKarticki mode.
        grboxPrikaziPo = New GroupBox()

        lblAltKolic = New Label()
        chAltKolic = New OpstCheckBox()

        lblCenaNaDat = New Label()
        chCenaNaDat = New OpstCheckBox()

        lblBrands = New Label()
        lblImeBrand = New Label()
        txtBrand = New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)
        lblTipDok = New Label()
        lstTipDok = New OpstChkListBox()

        grboxKont = New GroupBox()
        grboxArt = New GroupBox()

        optProdC = New OpstRadioButton()
        optPoslNabC = New OpstRadioButton()
        optProsNabC = New OpstRadioButton()
        optNabVlProdIzl = New OpstRadioButton()
        grboxCeni = New GroupBox()

        optSe = New OpstRadioButton()
        optSoPromet = New OpstRadioButton()
        optBezPromet = New OpstRadioButton()
        optSamoIzlez = New OpstRadioButton()
        chAktivni = New OpstCheckBox()
        chNeAktivni = New OpstCheckBox()
        grboxKojPromet = New GroupBox()

        lblDivizija = New Label()
        lblImeDivizija = New Label()
        ' Also reports through GreskaProv. chKarticki disables and empties it in serial-number
        ' mode.
        txtDivizija = New TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)

        lblVklStornoPren = New Label()
        chVklStornoPren = New OpstCheckBox()

        InitializeComponent()
    End Sub

    Protected Overrides Function ImeInterno() As String
        ' Appends "PromArt" to the base ImeNaUserot value.
        Return ImeNaUserot & "PromArt"
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        ' Comparing CheckState with 0 tests for Unchecked. Both Checked and Indeterminate return
        ' the fixed title, which matches the KontPreg branch chosen in IzvrsiPrikaz.
        If chKontPr.CheckState = 0 Then Return "" Else Return "KONTROLEN PREGLED NA MAGACIN"
    End Function

    Protected Overrides Function PregledKadeDef() As String
        Return "G"
    End Function

    ''' <summary>
    ''' Layout follows the order of calls. Each Nov* call opens a container or group, the Dod* calls
    ''' that follow add fields to it, and the matching Zavrsi* closes it. Moving a call therefore
    ''' moves the field on screen.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        ' Lets the shared ErrorProvider show its icons on this form.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-prom_art", 550, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' txtDo sits to the right of txtOd and reuses lblOd, so one caption covers the whole
        ' range.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        ' chSite is laid out beside the dates. When it is checked, IzvrsiPrikaz passes no date
        ' range.
        DodPoleMe("prazen", 10, lblch, chSite)
        DodPoleOpisMe("m-dobavuvac", 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleMe("prazen", 10, lblSoDanok, chSoDanok)
        DodPoleMe("prazen", 10, lblVred, chVred)
        DodPoleMe("prazen", 16, lblVklStornoPren, chVklStornoPren)
        DodPoleMe("prazen", 15, lblRazlCena, chRazlCena)
        DodPoleMe("prazen", 12, lblNabCeni, chNabCeni)
        DodPoleMe("prazen", 12, lblPrikCena, chPrikCena)
        DodPoleMe("prazen", 12, lblSoStavki, chSoStavki)
        DodPoleMe("prazen", 12, lblSoPodzbirovi, chSoPodZbirovi)
        DodPoleMe("prazen", 15, lblAltKolic, chAltKolic)
        DodPoleMe("p-podr", 13, lblPodr, lstPodr)

        ZavrsiNovBezGroup()

        ' The quantity-basis group lives on the left panel. optPoKolic is checked by default, so
        ' svkVrsta keeps its default "KL" unless another radio is chosen.
        NovGroupRadio(grboxPrikaziPo, pnlLev, "p-prikaz_po")
        DodPoleRadio(AltIm.NajdiOpcImeMaska("p-kolicina"), optPoKolic)
        DodPoleRadio("tezina", optPoTezina)
        DodPoleRadio("komercijalno", optPoKomPak)
        DodPoleRadio("transportno", optPoTransPak)
        DodPoleCheckBox("p-grupi_podgrupi", chPrikGrPodg)
        optPoKolic.Checked = True

        ZavrsiGroupRadio(190)

        NovContainer(pnlDesen)

        ' The right panel gets a tab control. Its first tab holds grboxKont (the options used by
        ' KontPreg) and grboxArt (the article filters).
        NovTabCelAnchorGore(MojTabCel, 570)
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)

        ' Every checkbox in this group except chDecPromet starts hidden.
        ' chKontPr_CheckStateChanged reveals them.
        NovGroupCheckBox(grboxKont, MojTabOsnoven, "prazen")
        DodPoleCheckBox("p-samo_decprom", chDecPromet)

        DodPoleCheckBox("p-kont_preg", chKontPr)
        DodPoleCheckBox("p-samo_razl", chSamoRazl)
        DodPoleCheckBox("p-samo_kolic", chSamoKolic)
        DodPoleCheckBox("p-sporso_tekC", chSporKatC)
        DodPoleCheckBox("cenanadat", chCenaNaDat)
        ZavrsiGroupCheckBox(190)

        NovGroup(grboxArt, MojTabOsnoven, "meni-art")

        DodPoleOpis("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
        DodPoleOpis("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)
        DodPoleOpis("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPole("Lokacija", 10, lblLok, txtLok)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)

        ' The serial-number controls are added only when either switch is "D". In every other case
        ' chKarticki never exists on screen, and its handler also refuses a checked state.
        If TekParam.SerBrDali = "D" OrElse SerBrIzv = "D" Then
            DodPole("prazen", 18, lblKarticki, chKarticki)
            DodPole("prazen", 18, lblDupliBr, chDupliBr)
            DodPole("prazen", 18, lblBezSerBr, chBezSerBr)
            DodPole("prazen", 18, lblIzvDost, chIzvDost)
            DodPole("prazen", 18, lblPoGrad, chPoGrad)

            DodPole("p-serbr", 13, lblSerBr, txtSerBrOd)
            DodPole("prazen", 13, lblSerBrDo, txtSerBrDo)
        End If

        ' "R" adds a date plus chSiteRokovi. "K" adds a text box captioned "boja" or "p-kontr_br"
        ' depending on TekParam.KontrEBoja. Any other non-empty value, such as "2", adds both a
        ' text box and a date.
        If RokKontr <> "" Then
            DodPole("prazen", 15, lblPrikKontrSer, chPrikKontrSer)
            If RokKontr = "R" Then
                DodPole("m-rok", 8, lblDatKontr, txtDatKontr)
                DodPole("prazen", 15, lblSiteRokovi, chSiteRokovi)
            ElseIf RokKontr = "K" Then
                If TekParam.KontrEBoja = "D" Then
                    DodPole("boja", 18, lblKontrSer, txtKontrSer)
                Else
                    DodPole("p-kontr_br", 18, lblKontrSer, txtKontrSer)
                End If
            Else
                DodPole("p-kontr_br", 10, lblKontrSer, txtKontrSer)
                DodPole("m-rok", 8, lblDatKontr, txtDatKontr)
            End If
        End If

        ZavrsiGroup(400)

        ' The second tab holds the document-date range, brand, document-type list, price-basis
        ' radios and the article-movement radios.
        NovTabEden("p-dr_filtri", MojTabPrv, MojTabCel)
        NovContainer(MojTabPrv)

        NovBezGroup()
        ' NadoluTekMe inserts vertical spacing between blocks within the ungrouped area.
        NadoluTekMe(0.01)

        DodPoleMe("m-datnal", 8, lblDatNalOd, txtDatNalOd)
        DodPoleMeDesnoTxt(1, 8, lblDatNalOd, txtDatNalDo)
        DodPoleMe("prazen", 10, lblch1, chSite1)

        NadoluTekMe(1)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrand, lblImeBrand, 10)
        DodPoleMe("m-TipDok", 16, lblTipDok, lstTipDok)

        NadoluTekMe(2)

        ZavrsiNovBezGroup()

        NovGroupRadio(grboxCeni, MojTabPrv, "meni-cena")
        DodPoleRadio("p-prod_cena", optProdC)
        DodPoleRadio("p-posl_nab", optPoslNabC)
        DodPoleRadio("p-pros_nab", optProsNabC)
        DodPoleRadio("p-so_nabavna", optNabVlProdIzl)
        ZavrsiGroupRadio(190)

        ' Reuses the "meni-art" caption key that grboxArt also uses.
        NovGroupRadio(grboxKojPromet, MojTabPrv, "meni-art")
        DodPoleRadio("mm-siteart", optSe)
        DodPoleRadio("p-art_sopromet", optSoPromet)
        DodPoleRadio("bez-izlez", optBezPromet)
        DodPoleRadio("samo-so-izlez", optSamoIzlez)
        ' chAktivni and chNeAktivni are checkboxes inside a radio group. IzvrsiPrikaz combines the
        ' two into qAlFltrAKT.
        DodPoleCheckBox("p-aktivni", chAktivni)
        DodPoleCheckBox("neaktivni", chNeAktivni)
        ZavrsiGroupRadio(190)

        DefContainer()
    End Sub

    ''' <summary>
    ''' Runs after layout. It sets captions and defaults, picks the org-unit default, hides the
    ''' mode-specific controls, applies privileges, fills the lists and names the controls.
    ''' PostaviPrivFilt comes last, once every control is ready.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtOrgEd

        chSite1.Text = resTek.GetStrRob("p-check")
        chSite.Text = resTek.GetStrRob("p-check")
        chSoDanok.Text = resTek.GetStrRob("mp-So_danok")
        ' Tax is included by default, so qSoDanok stays Da unless the user clears this box.
        chSoDanok.Checked = True

        ' chSite1 is checked after txtDatNalOd is assigned, so any ValueChanged raised by the
        ' assignment has already run and cannot clear it. chSite is never checked here, so the
        ' txtOd/txtDo range is used by default.
        txtDatNalOd.Value = DatVre.PrvDatumGod(Now)
        txtOd.Value = DatVre.PrvDatumGod(Now)
        chSite1.CheckState = CheckState.Checked

        ' Precedence for the starting org unit runs as follows. An enforced restriction fills
        ' txtOrgEd and locks both boxes. Otherwise the default unit is used, then the default
        ' group, and finally the literal "1".
        If Zemi.OgraniciSamoNaOrgedIzv <> "" Then
            txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedIzv
            txtOrgEd.ReadOnly = True
            txtGOrgEd.ReadOnly = True
        ElseIf TekParam.DefOrg <> "" Then
            txtOrgEd.Text = TekParam.DefOrg
        ElseIf TekParam.DefGrOrg <> "" Then
            txtGOrgEd.Text = TekParam.DefGrOrg
        Else
            txtOrgEd.Text = "1"
        End If

        ' Checking chVred fires chVred_CheckStateChanged. When PrikNabCIzl is "D", that handler
        ' shows and checks chNabCeni and hides chAltKolic.
        chVred.CheckState = CheckState.Checked
        chVred.Text = resTek.GetStrRob("p-vrednosti")

        chRazlCena.Checked = True
        chRazlCena.Text = resTek.GetStrRob("o-vklrazl")

        chSoStavki.Text = resTek.GetStrRob("p-stavki")
        ' The chSoStavki handler runs here and unchecks chSoPodZbirovi. The next line then hides
        ' chSoPodZbirovi no matter which group org unit was defaulted.
        chSoStavki.CheckState = CheckState.Checked

        chSoPodZbirovi.Text = resTek.GetStrRob("p-so_podzb")
        chSoPodZbirovi.Visible = False

        chNabCeni.Text = resTek.GetStrRob("p-po_nabceni")

        chPrikCena.Text = resTek.GetStrRob("p-prik_cena")

        ' The purchase-price option is shown and pre-checked only when PrikNabCIzl is "D".
        ' Otherwise it stays hidden and unchecked, so KakviCeni becomes Ne.
        If TekParam.PrikNabCIzl = "D" Then
            chNabCeni.Visible = True
            chNabCeni.CheckState = CheckState.Checked
        Else
            chNabCeni.Visible = False
        End If
        ' chSamoRazl starts checked but hidden. While chKontPr is off, its value only feeds
        ' SamoRazl, which goes to KontPreg alone.
        chSamoRazl.Checked = True
        chSamoRazl.Visible = False
        chSamoKolic.Visible = False

        chSporKatC.Visible = False
        chCenaNaDat.Visible = False

        ' The serial range and its labels stay hidden until chKarticki is checked.
        txtSerBrOd.Visible = False
        txtSerBrDo.Visible = False
        lblSerBr.Visible = False
        lblSerBrDo.Visible = False

        chKarticki.Text = resTek.GetStrRob("p-so_serbr")

        chIzvDost.Text = resTek.GetStrRob("p-izv_dost")
        chIzvDost.Visible = False
        chPoGrad.Text = resTek.GetStrRob("p-prod_pograd")
        chPoGrad.Visible = False
        chDupliBr.Text = resTek.GetStrRob("p-dupli_br")
        chDupliBr.Visible = False
        chBezSerBr.Text = resTek.GetStrRob("p-kart_bez_serbr")
        chBezSerBr.Visible = False

        chAltKolic.Text = resTek.GetStrRob("p-prik_altkolic")

        chSiteRokovi.Text = resTek.GetStrRob("p-site_rokovi")
        chSiteRokovi.Visible = False
        chSiteRokovi.CheckState = CheckState.Unchecked

        ' The control-series fields start hidden and appear only when chPrikKontrSer is checked.
        ' The checkbox caption depends on KontrEBoja.
        If RokKontr <> "" Then
            VidiNevidiKontrSer(DaNe.Ne)
            If TekParam.KontrEBoja = "D" Then
                chPrikKontrSer.Text = resTek.GetStrRob("p-so_boja")
            Else
                chPrikKontrSer.Text = resTek.GetStrRob("p-so_kontrser")
            End If
        End If

        ' Without the NabavniCeni privilege, chNabCeni is cleared and hidden, and none of the
        ' price radios is checked. qKojaCena then keeps its default Krajna in IzvrsiPrikaz. With
        ' the privilege, optProdC is selected, which also leaves Krajna.
        If TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) = "N" Then
            chNabCeni.Checked = False
            chNabCeni.Visible = False
        Else
            optProdC.Checked = True
        End If

        lblPodr.Height = lblPodr.Height + 5

        ' lstPodr starts with the two-entry list. chKarticki swaps it for the three-entry serial
        ' list and back again.
        PopolniListi()
        IminjataPostavi()

        ' Places the quantity-basis group to the right of grpKadePrikazi, 10 pixels from its right
        ' edge and aligned with its top.
        grboxPrikaziPo.Top = grpKadePrikazi.Top
        grboxPrikaziPo.Left = grpKadePrikazi.Left + grpKadePrikazi.Width + 10
        lstTipDok.Height = 100
        lstTipDok.Width = 200
        ' The document-type list is filled from "TipDok". Checked items reach IzvrsiPrikaz through
        ' DajCekiraniPoNovo.
        lstTipDok.PopolniLista("TipDok")


        chVklStornoPren.Text = resTek.GetStrRob("vkl-stornovl-pren")

        ' Nudges the two right-hand groups upward after layout.
        grboxKont.Top = grboxKont.Top - 15
        grboxArt.Top = grboxArt.Top - 20

        ' optSe leaves KakvaPozi empty, so no movement filter is applied by default.
        optSe.Checked = True
        PostaviPrivFilt()
    End Sub

    ''' <summary>
    ''' Assigns fixed Name values to selected controls. txtBrand, txtDivizija, chKontPr and the
    ''' price and movement radios are not renamed here.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtKom.Name = "tKom"
        txtGr.Name = "tGr"
        txtPodg.Name = "tPodg"
        txtLok.Name = "tLok"

        chPrikKontrSer.Name = "cPrikKontrSer"
        chSiteRokovi.Name = "cSiteRokovi"
        chIzvDost.Name = "cIzvDost"
        chPoGrad.Name = "cPoGrad"
        chSoDanok.Name = "cSoDanok"
        chPrikCena.Name = "cPrikCena"
        chVred.Name = "cVred"
        chRazlCena.Name = "cRazlCena"
        chSoStavki.Name = "cSoStavki"
        chSoPodZbirovi.Name = "cSoPodzbirovi"
        chAltKolic.Name = "cAltKolic"
        chDecPromet.Name = "cDecPromet"
        chKarticki.Name = "cKarticki"
        chDupliBr.Name = "cDupliBr"
        chBezSerBr.Name = "cBezSerBr"

        lstPodr.Name = "olbPodr"

        optPoKolic.Name = "oPoKolic"
        optPoTezina.Name = "oPoTezina"
        optPoKomPak.Name = "oPoKomPak"
        optPoTransPak.Name = "oPoTransPak"
        chPrikGrPodg.Name = "cPrikGrPodg"
        grboxPrikaziPo.Name = "gPrikaziPo"


        chVklStornoPren.Name = "cVklStornoPren"
        lstTipDok.Name = "chkTipDok"

    End Sub

    ''' <summary>
    ''' Binds lstPodr to two ArrListBox entries with codes "artikli" and "ime", showing getIme and
    ''' using getKod as the value. IzvrsiPrikaz reads position 1 as PoIme.
    ''' </summary>
    Private Sub PopolniListi()
        Dim arr As ArrayList = New ArrayList
        ' The font is reset on each fill because chKarticki rebinds the list repeatedly.
        lstPodr.Font = New Font(fontTekNum, 9)

        With arr
            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), "artikli"))
            .Add(New ArrListBox(resTek.GetStrRob("Ime"), "ime"))
        End With

        With lstPodr
            .DataSource = arr
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    ''' <summary>
    ''' Three entries with empty codes. IzvrsiPrikaz maps positions 0, 1 and 2 to PoSifra,
    ''' PoKomintent and PoDatDok while chKarticki is checked.
    ''' </summary>
    Private Sub PopolniListiSerBr()
        Dim arr As ArrayList = New ArrayList

        lstPodr.Font = New Font(fontTekNum, 9)

        With arr
            .Add(New ArrListBox(resTek.GetStrRob("p-serbr"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("komint"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("m-datdok"), ""))
        End With

        With lstPodr
            .DataSource = arr
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    Protected Overrides Sub NaknPoPotv()
        ' Returns focus to the org-unit box after confirmation.
        ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' Form height is derived from ZgolemenaVisina with factor 2.9.
        Return ZgolemenaVisina(2.9)
    End Function


    ''' <summary>
    ''' ListiOE is declared without a value and handed to DajOrgEdPrivil together with both org-unit
    ''' texts. Whatever it holds afterwards becomes SakamIzvZaOrgEd. The method always returns True.
    ''' </summary>
    Protected Overrides Function IzvrsiPredPrikaz() As Boolean
        Dim ListiOE As String()
        DajOrgEdPrivil(ListiOE, txtOrgEd.Text, txtGOrgEd.Text, "", "", "", "")
        IzvestajotESoOrgEd = True
        SakamIzvZaOrgEd = ListiOE

        Return True
    End Function

    ''' <summary>
    ''' Reads every control once and turns it into a flag or code, then calls exactly one IzvMater
    ''' method. Defaults set here apply whenever a control is hidden and left untouched.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim sOd, sDo As String
        Dim sDatNalOd, sDatNalDo As String
        Dim brDen As Integer
        Dim kriterium As Podreduvanje = Podreduvanje.PoSifra
        Dim qSoDanok As DaNe = DaNe.Da
        Dim KakviCeni As DaNe = DaNe.Da
        Dim vkCeni As DaNe
        Dim kakovRep As KakovReport = KakovReport.Standarden
        Dim DecNaVokupenPromet As DaNe = DaNe.Da
        Dim DaliNemaPromet As DaNe = DaNe.Da
        Dim SamoRazl As DaNe = DaNe.Da
        Dim SamoKolic As DaNe = DaNe.Ne
        Dim SoDecimali As DaNe = DaNe.Ne
        Dim VkupenIznos As DaNe = DaNe.Ne
        Dim NameArt As DaNe = DaNe.Ne

        Dim DaliPrikKontrSer As DaNe = DaNe.Ne
        Dim SamoOstanati As DaNe = DaNe.Ne
        ' "KL" matches optPoKolic, the default radio. The alternatives are "TZ", "KP" and "TP".
        Dim svkVrsta As String = "KL"
        Dim cenaNaDat As DaNe = DaNe.Ne
        Dim dupliBr As DaNe = DaNe.Ne
        Dim bezSerBr As DaNe = DaNe.Ne
        Dim qakCeni As DaNe = DaNe.Da
        Dim dupliSer As DaNe = DaNe.Ne
        Dim kbezSerBr As DaNe = DaNe.Ne
        Dim aqPrikGrPodg As DaNe = DaNe.Ne

        ' Codes of the checked document types. This is empty when nothing is checked.
        Dim momcp As String = lstTipDok.DajCekiraniPoNovo
        Dim qKojaCena As KojaCena = KojaCena.Krajna
        Dim qAlFltrAKT As String = ""
        Dim KakvaPozi As String = ""
        Dim sSoVklStorno As DaNe = DaNe.Ne


        ' A document-type filter and chRazlCena cannot both be on. Worked case: with one type
        ' checked, chRazlCena is cleared here, so DaliNemaPromet ends as Ne further down.
        If momcp.Trim <> "" Then chRazlCena.Checked = False

        ' In serial-number mode the sort criterion comes from lstPodr.TopIndex: 0 gives PoSifra, 1
        ' gives PoKomintent, and anything else gives PoDatDok. Outside that mode only position 1
        ' changes the default, to PoIme.
        If chKarticki.Checked = True Then
            If lstPodr.TopIndex = 0 Then
                kriterium = Podreduvanje.PoSifra
            ElseIf lstPodr.TopIndex = 1 Then
                kriterium = Podreduvanje.PoKomintent
            Else
                kriterium = Podreduvanje.PoDatDok
            End If
        Else
            If lstPodr.TopIndex = 1 Then kriterium = Podreduvanje.PoIme
        End If

        If chSoDanok.Checked = False Then
            qSoDanok = DaNe.Ne
        End If

        ' When control series are shown, KontrSer is rebuilt from the current date and text. If
        ' chSiteRokovi is checked, the value it left, normally empty, is kept instead.
        If chPrikKontrSer.Checked = True Then
            DaliPrikKontrSer = DaNe.Da
            If chSiteRokovi.Checked = False Then
                NapraviKontrSer(KontrSer, txtDatKontr.Value, txtKontrSer.Text)
            End If
        End If

        ' The range is passed only when chSite is unchecked. Otherwise sOd and sDo stay Nothing
        ' and brDen stays 0. Example: from the 1st to the 31st of a month, DateDiff gives 30 and
        ' the +1 makes the day count 31, inclusive.
        If chSite.CheckState = CheckState.Unchecked Then
            sOd = Convert.ToString(txtOd.Value) 'prviDatum
            sDo = Convert.ToString(txtDo.Value) 'vtoroDatum
            brDen = Konv.ObjVoInt(DateDiff(DateInterval.Day, txtOd.Value, txtDo.Value) + 1)
        End If

        ' The second date range follows chSite1 in the same way. When that box is checked or
        ' indeterminate, both values are Nothing.
        If chSite1.CheckState = CheckState.Unchecked Then
            sDatNalOd = Convert.ToString(txtDatNalOd.Value) 'prviDatum
            sDatNalDo = Convert.ToString(txtDatNalDo.Value) 'vtoroDatum
        End If

        If chVred.CheckState = CheckState.Checked Then
            vkCeni = DaNe.Da
        Else
            vkCeni = DaNe.Ne
        End If

        ' SamoOstanati is set from chSoStavki, and qakCeni follows chSoPodZbirovi.
        If chSoStavki.CheckState = CheckState.Checked Then
            SamoOstanati = DaNe.Da
        End If

        If chSoPodZbirovi.CheckState = CheckState.Unchecked Then
            qakCeni = DaNe.Ne
        End If

        If chNabCeni.CheckState = CheckState.Unchecked Then
            KakviCeni = DaNe.Ne
        End If

        ' Filling in an org-unit group switches the layout to KakovReport.PoArtikl.
        If txtGOrgEd.Text.Trim <> "" Then
            kakovRep = KakovReport.PoArtikl
        End If

        If chSamoRazl.Checked = False Then
            SamoRazl = DaNe.Ne
        End If

        ' The pairing crosses names. chSporKatC sets DecNaVokupenPromet, while chDecPromet sets
        ' SoDecimali below.
        If chSporKatC.CheckState = CheckState.Unchecked Then
            DecNaVokupenPromet = DaNe.Ne
        End If

        If chSamoKolic.Checked = True Then
            SamoKolic = DaNe.Da
        End If

        If chCenaNaDat.Checked = True Then
            cenaNaDat = DaNe.Da
        End If

        If chDecPromet.Checked = True Then
            SoDecimali = DaNe.Da
        End If

        If chPrikCena.Checked = True Then
            VkupenIznos = DaNe.Da
        End If

        ' The mapping from serial checkboxes to arguments crosses names: chIzvDost sets dupliSer,
        ' chPoGrad sets dupliBr, chDupliBr sets bezSerBr and chBezSerBr sets kbezSerBr. Keep these
        ' pairs aligned with PromArtSoSerBr's parameter order.
        If chIzvDost.Checked = True Then
            dupliSer = DaNe.Da
        End If

        If chPoGrad.Checked = True Then
            dupliBr = DaNe.Da
        End If

        If chDupliBr.Checked = True Then
            bezSerBr = DaNe.Da
        End If

        If chBezSerBr.Checked = True Then
            kbezSerBr = DaNe.Da
        End If
        If chRazlCena.Checked = False Then
            DaliNemaPromet = DaNe.Ne
        End If

        ' chAltKolic is passed as NameArt.
        If chAltKolic.Checked = True Then
            NameArt = DaNe.Da
        End If

        If chVklStornoPren.Checked = True Then
            sSoVklStorno = DaNe.Da
        End If

        If optPoTezina.Checked = True Then
            svkVrsta = "TZ"
        ElseIf optPoKomPak.Checked = True Then
            svkVrsta = "KP"
        ElseIf optPoTransPak.Checked = True Then
            svkVrsta = "TP"
        End If

        If chPrikGrPodg.Checked = True Then
            aqPrikGrPodg = DaNe.Da
        End If

        ' optProdC, or no checked radio at all, leaves KojaCena.Krajna.
        If optPoslNabC.Checked = True Then
            qKojaCena = KojaCena.NabCena
        ElseIf optProsNabC.Checked = True Then
            qKojaCena = KojaCena.NNabCena
        ElseIf optNabVlProdIzl.Checked = True Then
            qKojaCena = KojaCena.Osnovna
        End If

        ' "P", "N" and "I" select the movement filter. optSe leaves it empty.
        If optSoPromet.Checked = True Then
            KakvaPozi = "P"
        ElseIf optBezPromet.Checked = True Then
            KakvaPozi = "N"
        ElseIf optSamoIzlez.Checked = True Then
            KakvaPozi = "I"
        End If

        ' Exactly one of the two boxes must be checked to filter. Both checked or neither checked
        ' leaves qAlFltrAKT empty.
        If chAktivni.Checked = True AndAlso chNeAktivni.Checked = False Then
            qAlFltrAKT = "D"
        ElseIf chAktivni.Checked = False AndAlso chNeAktivni.Checked = True Then
            qAlFltrAKT = "N"
        End If

        ' Dispatch works as follows. chKontPr checked calls KontPreg regardless of chKarticki.
        ' Otherwise chKarticki chooses between PromArt and PromArtSoSerBr.
        If chKontPr.CheckState = CheckState.Unchecked Then
            If chKarticki.Checked = False Then
                IzvMater.PromArt(KadeIzv, txtOrgEd.Text.Trim, sOd, sDo, kriterium, qSoDanok, txtArtOd.Text.Trim, _
                           txtArtDo.Text.Trim, sDatNalOd, sDatNalDo, txtKom.Text.Trim, txtGr.Text.Trim, _
                           txtPodg.Text.Trim, txtLok.Text.Trim, vkCeni, txtGOrgEd.Text.Trim, SamoOstanati, _
                           qakCeni, KakviCeni, kakovRep, SoDecimali, VkupenIznos, DaliPrikKontrSer, _
                           KontrSer, DaliNemaPromet, svkVrsta, aqPrikGrPodg, NameArt, brDen, _
                           txtBrand.Text, momcp, qKojaCena, qAlFltrAKT, KakvaPozi, txtDivizija.Text, _
                           sSoVklStorno)
            Else
                ' This serial-number call receives txtGOrgEd.Text untrimmed and the raw
                ' serial-range text. It receives no tax, price, document-date, group or brand
                ' arguments.
                IzvMater.PromArtSoSerBr(KadeIzv, txtOrgEd.Text.Trim, txtGOrgEd.Text, sOd, sDo, kriterium, txtArtOd.Text.Trim, txtArtDo.Text.Trim, txtKom.Text.Trim, SamoOstanati, txtSerBrOd.Text, txtSerBrDo.Text, dupliSer, bezSerBr, kbezSerBr, dupliBr)
            End If
        Else
            ' KontPreg receives SamoRazl, SamoKolic, DecNaVokupenPromet and cenaNaDat. It does not
            ' receive brDen, svkVrsta, qKojaCena, KakvaPozi, KontrSer or the storno flag.
            IzvMater.KontPreg(KadeIzv, txtOrgEd.Text.Trim, sOd, sDo, kriterium, qSoDanok, txtArtOd.Text.Trim, _
                       txtArtDo.Text.Trim, sDatNalOd, sDatNalDo, txtKom.Text.Trim, txtGr.Text.Trim, _
                       txtPodg.Text.Trim, txtLok.Text.Trim, vkCeni, txtGOrgEd.Text.Trim, SamoOstanati, _
                       qakCeni, KakviCeni, SamoRazl, SamoKolic, DecNaVokupenPromet, _
                       cenaNaDat, txtBrand.Text, momcp)
        End If
    End Sub

    ''' <summary>
    ''' Editing either date unchecks chSite. False converts to 0, which is CheckState.Unchecked, so
    ''' a typed range is actually used.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.CheckState = False
    End Sub

    ''' <summary>
    ''' Does the same for the second range and chSite1.
    ''' </summary>
    Private Sub txtDatNalOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalOd.ValueChanged, txtDatNalDo.ValueChanged
        chSite1.CheckState = False
    End Sub

    '---------------------------11.02.01- sifra za firma (TugaSifra)----------------

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        ' The org unit and the org-unit group are exclusive. Validating a non-empty value in one
        ' clears the other. Clearing a box leaves the other untouched.
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Pairs with chSoStavki_CheckStateChanged. Checking chSoPodZbirovi clears chSoStavki, and
    ''' checking chSoStavki clears chSoPodZbirovi.
    ''' </summary>
    Private Sub chSoPodZbirovi_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chSoPodZbirovi.CheckStateChanged
        If chSoPodZbirovi.CheckState = CheckState.Checked Then
            chSoStavki.CheckState = CheckState.Unchecked
        End If

    End Sub

    ''' <summary>
    ''' Switches between KontPreg mode and normal mode. The checkboxes that only KontPreg reads are
    ''' shown, and preset, only in KontPreg mode, and the quantity-basis group is hidden there.
    ''' Setting chSporKatC checked fires its handler, which clears chCenaNaDat.
    ''' </summary>
    Private Sub chKontPr_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chKontPr.CheckStateChanged
        If chKontPr.CheckState = CheckState.Checked Then
            chSamoRazl.Visible = True
            chSamoRazl.Checked = True
            chCenaNaDat.Visible = True
            chSporKatC.Visible = True
            chSporKatC.Checked = True
            chSamoKolic.Visible = True
            chSamoKolic.Checked = False
            grboxPrikaziPo.Visible = False
        Else
            chSporKatC.Visible = False
            chSamoKolic.Visible = False
            chSamoRazl.Visible = False
            chCenaNaDat.Visible = False
            grboxPrikaziPo.Visible = True
        End If
        ' Hidden in KontPreg mode because KontPreg takes no storno argument.
        chVklStornoPren.Visible = Not chKontPr.Checked
        ' Called after the switch. ImeIzvestaj's result depends on chKontPr.
        PrikaziCistoNaslov()
    End Sub

    ''' <summary>
    ''' Checking chDecPromet clears chKontPr. That runs chKontPr_CheckStateChanged and returns the
    ''' form to normal mode.
    ''' </summary>
    Private Sub chDecPromet_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chDecPromet.CheckedChanged
        If chDecPromet.Checked = True Then
            chKontPr.Checked = False
        End If

    End Sub

    ''' <summary>
    ''' Acts only when PrikNabCIzl is "D". With values off, chAltKolic is offered in place of
    ''' chNabCeni. With values on, chAltKolic is cleared and chNabCeni is shown and re-checked.
    ''' </summary>
    Private Sub chVred_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chVred.CheckStateChanged
        If TekParam.PrikNabCIzl = "D" Then
            If chVred.CheckState = CheckState.Unchecked Then
                chNabCeni.Visible = False
                chAltKolic.Visible = True
            Else
                chAltKolic.Checked = False
                chAltKolic.Visible = False
                chNabCeni.Visible = True
                chNabCeni.CheckState = CheckState.Checked
            End If
        End If
    End Sub

    ''' <summary>
    ''' When no group org unit is entered, unchecking chSoStavki forces chSoPodZbirovi checked, even
    ''' though it stays hidden. That in turn reaffirms chSoStavki unchecked, so exactly one of the
    ''' two ends checked. With a group entered, chSoPodZbirovi is shown for the user to choose.
    ''' </summary>
    Private Sub chSoStavki_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chSoStavki.CheckStateChanged
        If chSoStavki.CheckState = CheckState.Checked Then
            chSoPodZbirovi.CheckState = CheckState.Unchecked
            If txtGOrgEd.Text.Trim <> "" Then
                chSoPodZbirovi.Visible = True
            Else
                chSoPodZbirovi.Visible = False
            End If

        Else

            If txtGOrgEd.Text.Trim <> "" Then
                chSoPodZbirovi.Visible = True
            Else
                chSoPodZbirovi.CheckState = CheckState.Checked
            End If

        End If
    End Sub

    ''' <summary>
    ''' The first line rejects the mode when serial numbers are disabled. Clearing Checked here
    ''' re-enters this handler, which takes the Else branch. While checked, the handler hides every
    ''' filter PromArtSoSerBr does not take and shows the serial ones. Unchecking restores them.
    ''' </summary>
    Private Sub chKarticki_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chKarticki.CheckedChanged
        If TekParam.SerBrDali <> "D" AndAlso SerBrIzv <> "D" Then chKarticki.Checked = False

        If chKarticki.Checked = True Then
            lblSerBr.Visible = True
            lblSerBrDo.Visible = True
            lblSerBr.Visible = True
            txtSerBrOd.Visible = True
            txtSerBrDo.Visible = True
            chIzvDost.Visible = True
            chPoGrad.Visible = True
            chDupliBr.Visible = True
            chBezSerBr.Visible = True
            chSoDanok.Visible = False
            chVred.Visible = False
            chRazlCena.Visible = False
            chNabCeni.Visible = False
            chPrikCena.Visible = False
            chSoPodZbirovi.Visible = False
            grboxKont.Visible = False
            lblGr.Visible = False
            lblImeGr.Visible = False
            txtGr.Visible = False
            lblPodg.Visible = False
            lblImePodg.Visible = False
            txtPodg.Visible = False
            lblLok.Visible = False
            txtLok.Visible = False
            lblDatNalOd.Visible = False
            txtDatNalOd.Visible = False
            txtDatNalDo.Visible = False
            chSite1.Visible = False

            ' Clearing chPrikKontrSer runs its handler. That handler in turn clears chKarticki
            ' when checked, so the two modes exclude each other.
            chPrikKontrSer.Checked = False
            grboxPrikaziPo.Visible = False
            ' Rebinds lstPodr to the three serial sort entries that IzvrsiPrikaz maps by position.
            PopolniListiSerBr()

            txtBrand.Visible = False
            lblBrands.Visible = False
            lblImeBrand.Visible = False
            lblTipDok.Visible = False
            lstTipDok.Visible = False

            txtDivizija.Enabled = False
            ' The division filter is emptied because the serial-number call takes no division
            ' argument.
            txtDivizija.Text = ""
        Else
            chIzvDost.Checked = False
            chIzvDost.Visible = False
            chPoGrad.Checked = False
            chPoGrad.Visible = False
            chDupliBr.Checked = False
            chDupliBr.Visible = False
            ' Unchecking chBezSerBr re-shows the serial range through its handler. The lines after
            ' it hide the range again, so this order must be kept.
            chBezSerBr.Checked = False
            chBezSerBr.Visible = False
            lblSerBr.Visible = False
            lblSerBrDo.Visible = False
            txtSerBrOd.Visible = False
            txtSerBrDo.Visible = False
            chSoDanok.Visible = True
            chVred.Visible = True
            chRazlCena.Visible = True
            chNabCeni.Visible = True
            chPrikCena.Visible = True
            ' chSoPodZbirovi comes back only when a group org unit is entered, matching
            ' chSoStavki_CheckStateChanged.
            If txtGOrgEd.Text <> "" Then chSoPodZbirovi.Visible = True
            grboxKont.Visible = True
            lblGr.Visible = True
            lblImeGr.Visible = True
            txtGr.Visible = True
            lblPodg.Visible = True
            lblImePodg.Visible = True
            txtPodg.Visible = True
            lblLok.Visible = True
            txtLok.Visible = True
            lblDatNalOd.Visible = True
            txtDatNalOd.Visible = True
            txtDatNalDo.Visible = True
            chSite1.Visible = True

            grboxPrikaziPo.Visible = True
            PopolniListi()

            txtBrand.Visible = True
            lblBrands.Visible = True
            lblImeBrand.Visible = True
            lblTipDok.Visible = True
            lstTipDok.Visible = True

            txtDivizija.Enabled = True
        End If
        chVklStornoPren.Visible = Not chKarticki.Checked
    End Sub

    ''' <summary>
    ''' Checking shows the RokKontr fields and forces chSoStavki on, whose handler clears
    ''' chSoPodZbirovi. It then hides both and clears chKarticki, chVred and chRazlCena. The result
    ''' is SamoOstanati Da, vkCeni Ne and DaliNemaPromet Ne.
    ''' </summary>
    Private Sub chPrikKontrSer_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPrikKontrSer.CheckedChanged
        If chPrikKontrSer.Checked = True Then
            VidiNevidiKontrSer(DaNe.Da)
            chSoStavki.Checked = True
            chSoPodZbirovi.Checked = False
            chSoStavki.Visible = False
            chSoPodZbirovi.Visible = False
            chKarticki.Checked = False
            chVred.Checked = False
            chRazlCena.Checked = False
            chRazlCena.Visible = False

        Else
            VidiNevidiKontrSer(DaNe.Ne)
            chSoStavki.Visible = True
            chRazlCena.Visible = True
            If txtGOrgEd.Text <> "" Then chSoPodZbirovi.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' chPoGrad, chIzvDost, chDupliBr and chBezSerBr are mutually exclusive. Checking one clears
    ''' the other three and hides chSoStavki, and unchecking shows chSoStavki again.
    ''' </summary>
    Private Sub chPoGrad_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPoGrad.CheckedChanged

        If chPoGrad.Checked = True Then
            chSoStavki.Visible = False

            chDupliBr.Checked = False
            chBezSerBr.Checked = False
            chIzvDost.Checked = False
        Else
            chSoStavki.Visible = True

        End If

    End Sub

    Private Sub chIzvDost_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chIzvDost.CheckedChanged

        If chIzvDost.Checked = True Then
            chSoStavki.Visible = False

            chDupliBr.Checked = False
            chBezSerBr.Checked = False
            chPoGrad.Checked = False
        Else
            chSoStavki.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Duplicate-number mode also hides the sort list, so the sort position has no visible control.
    ''' </summary>
    Private Sub chDupliBr_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chDupliBr.CheckedChanged
        If chDupliBr.Checked = True Then
            chSoStavki.Visible = False

            chIzvDost.Checked = False
            chPoGrad.Checked = False
            chBezSerBr.Checked = False
            lblPodr.Visible = False
            lstPodr.Visible = False
        Else
            lblPodr.Visible = True
            lstPodr.Visible = True

            chSoStavki.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' This mode hides both the serial range and the sort list. Unchecking brings both back.
    ''' </summary>
    Private Sub chBezSerBr_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chBezSerBr.CheckedChanged
        If chBezSerBr.Checked = True Then
            chSoStavki.Visible = False
            chDupliBr.Checked = False
            chIzvDost.Checked = False
            chPoGrad.Checked = False
            lblSerBr.Visible = False
            lblSerBrDo.Visible = False
            txtSerBrOd.Visible = False
            txtSerBrDo.Visible = False
            lblPodr.Visible = False
            lstPodr.Visible = False
        Else
            chSoStavki.Visible = True
            lblSerBr.Visible = True
            lblSerBrDo.Visible = True
            txtSerBrOd.Visible = True
            txtSerBrDo.Visible = True
            lblPodr.Visible = True
            lstPodr.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' The ByRef parameter shadows the field of the same name; both callers pass that field. Empty
    ''' RokKontr returns early, and unknown codes leave the value unchanged. Example: RokKontr "K"
    ''' with text "A12" gives "KK&gt;A12". "R" gives "RR&gt;" plus the date from DatumVoStrDMY, and
    ''' "2" gives "DD&gt;" plus that date followed by the text.
    ''' </summary>
    Private Sub NapraviKontrSer(ByRef KontrSer As String, ByVal Rok As Date, ByVal KontrBr As String)
        If RokKontr = "" Then Return

        If RokKontr = "R" Then
            KontrSer = "RR>" & DatumVoStrDMY(Rok)
        ElseIf RokKontr = "K" Then
            KontrSer = "KK>" & KontrBr
        ElseIf RokKontr = "2" Then
            KontrSer = "DD>" & DatumVoStrDMY(Rok) & KontrBr
        End If

    End Sub

    ''' <summary>
    ''' Shows the fields that the matching branch of NapraviKontrSer reads: the date for "R", the
    ''' text for "K", and both for "2". chSiteRokovi appears only for "R". Every hiding path also
    ''' empties txtKontrSer.
    ''' </summary>
    Private Sub VidiNevidiKontrSer(ByVal Prikazi As DaNe)
        If Prikazi = DaNe.Da Then
            If RokKontr = "R" Then
                lblDatKontr.Visible = True
                txtDatKontr.Visible = True
                lblKontrSer.Visible = False
                txtKontrSer.Text = ""
                txtKontrSer.Visible = False
                lblSiteRokovi.Visible = True
                chSiteRokovi.Visible = True
            ElseIf RokKontr = "K" Then
                lblDatKontr.Visible = False
                txtDatKontr.Visible = False
                lblKontrSer.Visible = True
                txtKontrSer.Visible = True
                lblSiteRokovi.Visible = False
                chSiteRokovi.Visible = False
            ElseIf RokKontr = "2" Then
                lblDatKontr.Visible = True
                txtDatKontr.Visible = True
                lblKontrSer.Visible = True
                txtKontrSer.Visible = True
                lblSiteRokovi.Visible = False
                chSiteRokovi.Visible = False
            Else
                lblDatKontr.Visible = False
                txtDatKontr.Visible = False
                lblKontrSer.Visible = False
                txtKontrSer.Text = ""
                txtKontrSer.Visible = False
                lblSiteRokovi.Visible = False
                chSiteRokovi.Visible = False
            End If
        Else
            lblDatKontr.Visible = False
            txtDatKontr.Visible = False
            lblKontrSer.Visible = False
            txtKontrSer.Text = ""
            txtKontrSer.Visible = False
            lblSiteRokovi.Visible = False
            chSiteRokovi.Visible = False
        End If
    End Sub



    ''' <summary>
    ''' chCenaNaDat excludes chSamoKolic, chSporKatC and chSite, and each of those clears
    ''' chCenaNaDat when checked. With chCenaNaDat on, chSite is unchecked, so IzvrsiPrikaz always
    ''' passes a date range.
    ''' </summary>
    Private Sub chCenaNaDat_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chCenaNaDat.CheckedChanged
        If chCenaNaDat.Checked = True Then
            chSamoKolic.Checked = False
            chSporKatC.Checked = False
            chSite.Checked = False
        End If
    End Sub

    Private Sub chSamoKolic_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chSamoKolic.CheckedChanged
        If chSamoKolic.Checked = True Then
            chCenaNaDat.Checked = False
        End If
    End Sub

    Private Sub chSporKatC_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chSporKatC.CheckedChanged
        If chSporKatC.Checked = True Then
            chCenaNaDat.Checked = False
        End If
    End Sub

    Private Sub chSite_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chSite.CheckedChanged
        If chSite.Checked = True Then
            chCenaNaDat.Checked = False
        End If
    End Sub

    Private Sub lstTipDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTipDok.Validated
        ' Checking any document type clears chRazlCena once the list loses focus. IzvrsiPrikaz
        ' repeats the check in case the user never leaves the list.
        If lstTipDok.DaliECekirano = True Then chRazlCena.Checked = False
    End Sub

    Private Sub chRazlCena_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chRazlCena.CheckedChanged
        ' The reverse direction: checking chRazlCena unchecks every document type.
        If chRazlCena.Checked = True Then lstTipDok.Decekiraj()
    End Sub

    ''' <summary>
    ''' Unchecked builds KontrSer from the current date and text. Checked empties it, so
    ''' IzvrsiPrikaz then passes an empty control series.
    ''' </summary>
    Private Sub chSiteRokovi_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chSiteRokovi.CheckedChanged
        If chSiteRokovi.Checked = False Then
            NapraviKontrSer(KontrSer, txtDatKontr.Value, txtKontrSer.Text)
        Else
            KontrSer = ""
        End If
    End Sub

    ''' <summary>
    ''' PrivFiltIme is set on txtKom before RazresiPrivil runs over the form for AktMoznost, so the
    ''' value is already in place during that pass.
    ''' </summary>
    Private Sub PostaviPrivFilt()
        txtKom.PrivFiltIme = PrivFilt.IminjaPrivil.Kto

        cPrivFilt = New PrivFilt
        cPrivFilt.RazresiPrivil(Me, AktMoznost)
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' Eight entries, with an empty string first.
        Dim str() As String = {"", "a-pregorg", "a-pregart", "a-kartart", "a-pregtipdok", "a-analmatdok", "a-ispfakt", "a-kalk"}

        Return str
    End Function


End Class
