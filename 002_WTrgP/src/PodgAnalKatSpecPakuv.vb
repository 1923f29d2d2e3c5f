' Collects the filter settings for one analytic report run, from several tabs, and passes them in
' a single call to IzvMater.AnalKatSpecPakuv. The constructor creates every control and
' NacrtajEkran places them. DrugoLoad fills lists and sets defaults, and it wires the privilege
' filters. The Validated handlers keep exclusive inputs from being sent together: an org unit
' code, an org unit group and the checked org unit list, and also the "no partner" and "no
' traveller" boxes against their codes. IzvrsiPredPrikaz resolves the permitted org units before
' IzvrsiPrikaz turns the control states into report arguments. The variant in sKojIzv, set through
' KojIzv, changes the layout, the internal name and the PoDok argument.
Imports System.Windows.Forms
Public Class PodgAnalKatSpecPakuv
    Inherits PodgOpst
    ''' <summary>
    ''' One error provider is shared by txtVlIz, the seven txtDrugo fields and txtDivizija;
    ''' NacrtajEkran sets its ContainerControl to this form.
    ''' </summary>
    Dim GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Created and used in PostaviPrivFilt to apply privileges to the whole form for AktMoznost.
    ''' </summary>
    Dim cPrivFilt As PrivFilt
    ''' <summary>
    ''' Read once, trimmed, when the form is constructed. Both NacrtajEkran and IzvrsiPrikaz test it
    ''' for "S", so the visible preparer field and the value sent always come from the same control.
    ''' </summary>
    Dim Spremil_Dokr As String = TekParam.ZemiStr("Spremil_Dokr").Trim
    Dim lblOrgEd As Label
    Dim lblImeOrgEd As Label
    Dim lblGOrgEd As Label
    Dim lblGImeOrgEd As Label
    Dim lblOd As Label
    Dim lblDo As Label
    Dim chSite As OpstCheckBox
    Dim chDatVnes As OpstCheckBox
    Dim lblTipDok As Label
    Dim lblVlIz As Label
    Dim lblOpisVlIz As Label
    Dim lblTipNal As Label
    Dim lblImeTipNal As Label
    Dim lblBrNalOd As Label
    Dim lblBrNalDo As Label
    Dim lblDatNalOd As Label
    Dim lblDatNalDo As Label
    Dim chSite1 As OpstCheckBox
    Dim lblBrDok As Label
    Dim lblKomint As Label
    Dim lblImeKomint As Label
    Dim lblSifra_Obj As Label
    ''' <summary>
    ''' Partner code that lstObj was last loaded for. It starts as Nothing, and VB string comparison
    ''' treats Nothing as "", so an empty partner code at first validation does not clear the object
    ''' list.
    ''' </summary>
    Dim bBeseKom As String
    Dim lblPrOrgEd As Label
    Dim lblPrImeOrgEd As Label
    Dim lblSpremac As Label
    Dim lblOpisSpremac As Label
    Dim lblChTipKup As Label
    Dim lblTipKomint As Label
    Dim lblch As Label
    Dim lblch1 As Label
    Dim lblChArt As Label
    Dim lblUsl As Label
    Dim chArt As OpstCheckBox
    Dim chUsl As OpstCheckBox
    Dim lblSamoFisc As Label
    Dim chSamoFisc As OpstCheckBox
    Dim lblSamoNeFisc As Label
    Dim chSamoNeFisc As OpstCheckBox
    Dim lblPatnik As Label
    Dim lblImePat As Label
    Dim lblArt As Label
    Dim lblImeArt As Label
    Dim lblArtDo As Label
    Dim lblImeArtDo As Label
    Dim lblImeDr1 As Label
    Dim lblImeDr2 As Label
    Dim lblImeDr3 As Label
    Dim lblImeDr4 As Label
    Dim lblImeDr5 As Label
    Dim lblImeDr6 As Label
    Dim lblImeDr7 As Label
    Dim lblDr1 As Label
    Dim lblDr2 As Label
    Dim lblDr3 As Label
    Dim lblDr4 As Label
    Dim lblDr5 As Label
    Dim lblDr6 As Label
    Dim lblDr7 As Label
    Dim lblKom As Label
    Dim lblImeKom As Label
    Dim lblGr As Label
    Dim lblImeGr As Label
    Dim lblPodg As Label
    Dim lblImePodg As Label
    Dim lblNivo As Label
    Dim lblImeNivo As Label
    Dim lblSifMst As Label
    Dim lblImeMst As Label
    Dim lblKFNivo As Label
    Dim lblLok As Label
    Dim lblNemaKomint As Label
    Dim lblNemaPatnik As Label
    Dim lblOperator As Label
    Dim lblGradovi As Label
    Dim lstGradovi As OpstChkListBox
    Dim lblSpremil As Label
    Dim lblPrev As Label
    Dim lblImePrev As Label
    Dim grboxPodr As GroupBox
    Dim grboxSelect As GroupBox
    Dim grboxOpcii As GroupBox
    Dim grboxDesnoDrugo As GroupBox
    Dim grboxPodArt As GroupBox
    Dim lblKto As Label
    Dim lblImeKto As Label
    Dim lblPod1 As Label
    Dim lblImePod1 As Label
    Dim lblPod2 As Label
    Dim lblImePod2 As Label
    Dim lblPod3 As Label
    Dim lblImePod3 As Label
    Dim lblPod4 As Label
    Dim lblImePod4 As Label
    Dim lblPod5 As Label
    Dim lblImePod5 As Label
    Dim lblPod6 As Label
    Dim lblImePod6 As Label
    Dim lblPod7 As Label
    Dim lblImePod7 As Label
    Dim lblBrend As Label
    Dim lblImeBrend As Label
    Dim lblDogBr As Label
    Dim lblRegion As Label
    Dim lblImeRegion As Label
    Dim lblDivizija As Label
    Dim lblImeDivizija As Label
    Dim lblLstOE As Label
    Dim grboxOpt As GroupBox
    Dim lblLstOEDevVl As Label
    ''' <summary>
    ''' Report variant. When it is empty, NacrtajEkran adds the display-mode radio group. When it is
    ''' "G", IzvrsiPrikaz sends PoDok = Da. It is also built into the name ImeInterno returns.
    ''' </summary>
    Dim sKojIzv As String

#Region "Deklaracija"

    ''' <summary>
    ''' Creates the seven tab pages and every label, code field, list and check box before
    ''' InitializeComponent runs. NacrtajEkran later only arranges these existing instances, so a
    ''' control added there must also be created here.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        MojTabOsnoven = New OpstEdenTabPage("", TipoviEkrani.Podg)
        MojTabPrv = New OpstEdenTabPage("", TipoviEkrani.Podg)
        MojTabVtor = New OpstEdenTabPage("", TipoviEkrani.Podg)
        MojTabIznos = New OpstEdenTabPage("", TipoviEkrani.Podg)
        MojTabPodelba = New OpstEdenTabPage("", TipoviEkrani.Podg)
        MojTabRabat = New OpstEdenTabPage("", TipoviEkrani.Podg)
        MojTabKDrugo = New OpstEdenTabPage("", TipoviEkrani.Podg)

        lblOrgEd = New Label
        lblImeOrgEd = New Label
        ' Each coded field gets the label beside it, which it fills with the description of the
        ' entered code. txtOrgEd and txtPrOrgEd both look up "OrgEd" but use separate description
        ' labels.
        txtOrgEd = New TugaSifra("OrgEd", 6, lblImeOrgEd)
        lblGOrgEd = New Label
        lblGImeOrgEd = New Label
        txtGOrgEd = New TugaSifra("GrOrg", 6, lblGImeOrgEd, True)
        lblOd = New Label
        lblDo = New Label
        txtOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        chSite = New OpstCheckBox
        chDatVnes = New OpstCheckBox
        lblTipDok = New Label
        lstTipDok = New OpstChkListBox
        lblVlIz = New Label
        lblOpisVlIz = New Label
        txtVlIz = New StrTextBox(1, "IVS", False, GreskaProv)
        lblTipNal = New Label
        lblImeTipNal = New Label
        txtTipNal = New TugaSifra("TipNal", 6, lblImeTipNal)
        lblBrNalOd = New Label
        lblBrNalDo = New Label
        txtBrNalOd = New OpstTextBox()
        txtBrNalDo = New OpstTextBox()
        lblDatNalOd = New Label
        lblDatNalDo = New Label
        txtDatNalOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtDatNalDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        chSite1 = New OpstCheckBox
        lblBrDok = New Label
        txtBrDokOd = New OpstTextBox()
        txtBrDokDo = New OpstTextBox()
        lblKomint = New Label
        lblImeKomint = New Label
        txtKomint = New TugaSifra("Komint", 6, lblImeKomint)
        lstObj = New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
        lblSifra_Obj = New Label
        lblPrOrgEd = New Label
        lblPrImeOrgEd = New Label
        txtPrOrgEd = New TugaSifra("OrgEd", 6, lblPrImeOrgEd)
        lblSpremac = New Label
        lblOpisSpremac = New Label
        txtSpremac = New TugaSifra("Spremac", lblOpisSpremac, , True)
        lblChTipKup = New Label
        chTipKup = New OpstCheckBox
        lblTipKomint = New Label
        lstTipKomint = New OpstListBox
        lblch = New Label
        lblch1 = New Label
        lblChArt = New Label
        lblUsl = New Label
        chArt = New OpstCheckBox
        chUsl = New OpstCheckBox
        lblSamoFisc = New Label
        chSamoFisc = New OpstCheckBox
        lblSamoNeFisc = New Label
        chSamoNeFisc = New OpstCheckBox
        lblPatnik = New Label
        lblImePat = New Label
        txtPat = New TugaSifra("Patnici", 4, lblImePat, , True)
        lblArt = New Label
        lblImeArt = New Label
        txtArtOd = New TugaSifra("KatArt", 6, lblImeArt)
        lblArtDo = New Label
        lblImeArtDo = New Label
        txtArtDo = New TugaSifra("KatArt", 6, lblImeArtDo)
        lblImeDr1 = New Label
        lblImeDr2 = New Label
        lblImeDr3 = New Label
        lblImeDr4 = New Label
        lblImeDr5 = New Label
        lblImeDr6 = New Label
        lblImeDr7 = New Label
        lblDr1 = New Label
        lblDr2 = New Label
        lblDr3 = New Label
        lblDr4 = New Label
        lblDr5 = New Label
        lblDr6 = New Label
        lblDr7 = New Label
        ' The seven article-division fields share GreskaProv, so their errors appear through the
        ' same provider as txtVlIz and txtDivizija.
        txtDrugo1 = New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
        txtDrugo2 = New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
        txtDrugo3 = New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
        txtDrugo4 = New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
        txtDrugo5 = New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
        txtDrugo6 = New TugaSifra("Drugo6", 4, lblImeDr6, GreskaProv, True)
        txtDrugo7 = New TugaSifra("Drugo7", 4, lblImeDr7, GreskaProv, True)
        lblKom = New Label
        lblImeKom = New Label
        txtKom = New TugaSifra("Komint", 6, lblImeKom)
        lblGr = New Label
        lblImeGr = New Label
        txtGr = New TugaSifra("Grupi", 3, lblImeGr)
        lblPodg = New Label
        lblImePodg = New Label
        txtPodg = New TugaSifra("Podgrupi", 6, lblImePodg)
        lblNivo = New Label
        lblImeNivo = New Label
        txtNivo = New TugaSifra("Nivo", 6, lblImeNivo, True)
        lblSifMst = New Label
        lblImeMst = New Label
        txtSifMest = New TugaSifra("ProdMest", 6, lblImeMst, , True)
        lblKFNivo = New Label
        chKFNivo = New OpstCheckBox
        lblLok = New Label
        txtLok = New OpstTextBox
        lblNemaKomint = New Label
        chNemaKomint = New OpstCheckBox
        lblNemaPatnik = New Label
        chNemaPatnik = New OpstCheckBox
        lblOperator = New Label
        txtOperator = New OpstTextBox
        lblGradovi = New Label
        lstGradovi = New OpstChkListBox
        lblSpremil = New Label
        txtSpremil = New OpstTextBox
        lblPrev = New Label
        lblImePrev = New Label
        txtPrev = New TugaSifra("Prevoznik", 6, lblImePrev)
        grboxPodr = New GroupBox
        grboxSelect = New GroupBox
        grboxOpcii = New GroupBox
        grboxDesnoDrugo = New GroupBox
        grboxPodArt = New GroupBox
        lblKto = New Label
        lblImeKto = New Label
        txtKto = New TugaSifra("Anal", 10, lblImeKto)
        lblPod1 = New Label
        lblImePod1 = New Label
        txtPod1 = New TugaSifra("KDrugo1", 4, lblImePod1, , True)
        lblPod2 = New Label
        lblImePod2 = New Label
        txtPod2 = New TugaSifra("KDrugo2", 4, lblImePod2, , True)
        lblPod3 = New Label
        lblImePod3 = New Label
        txtPod3 = New TugaSifra("KDrugo3", 4, lblImePod3, , True)
        lblPod4 = New Label
        lblImePod4 = New Label
        txtPod4 = New TugaSifra("KDrugo4", 4, lblImePod4, , True)
        lblPod5 = New Label
        lblImePod5 = New Label
        txtPod5 = New TugaSifra("KDrugo5", 4, lblImePod5, , True)
        lblPod6 = New Label
        lblImePod6 = New Label
        txtPod6 = New TugaSifra("KDrugo6", 4, lblImePod6, , True)
        lblPod7 = New Label
        lblImePod7 = New Label
        txtPod7 = New TugaSifra("KDrugo7", 4, lblImePod7, , True)
        lblBrend = New Label
        lblImeBrend = New Label
        txtBrend = New TugaSifra("DrgPodel", 4, lblImeBrend, , True)
        lblDogBr = New Label
        txtDogBr = New OpstTextBox
        lblRegion = New Label
        lblImeRegion = New Label
        txtRegion = New TugaSifra("Gregion", 4, lblImeRegion, , True)
        lblDivizija = New Label
        lblImeDivizija = New Label
        txtDivizija = New TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)
        lblLstOE = New Label
        lstOrgEd = New OpstChkListBox
        optPoDok = New OpstRadioButton
        optPoArt = New OpstRadioButton
        optPoDokSkr = New OpstRadioButton
        chPrikIme = New OpstCheckBox
        optArtSoProdBezPakuv = New OpstRadioButton
        grboxOpt = New GroupBox
        lblLstOEDevVl = New Label
        lstOrgEdDevVl = New OpstChkListBox

        ' Runs only after every control above exists.
        Me.InitializeComponent()
    End Sub

#End Region

    Protected Overrides Function ImeIzvestaj() As String

    End Function

    Protected Overrides Function ImeInterno() As String
        ' Concatenates the user name, the variant and a fixed suffix. For example, variant "G"
        ' gives a name ending in "GAnalKatSpecPakuv", so each variant gets a distinct internal
        ' name.
        Return ImeNaUserot & sKojIzv & "AnalKatSpecPakuv"
    End Function

    Protected Overrides Function PregledKadeDef() As String
        Return "G"
    End Function

    ''' <summary>
    ''' Builds the layout in two panels. The left panel holds the optional display-mode group, the
    ''' org unit filters and the document date range. The right panel holds a tab control with the
    ''' main, article division, customer division, order and other-filter tabs. The numeric
    ''' arguments are field widths and vertical gaps.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        ' The provider must know its container before the shared fields can show errors on this
        ' form.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-anal_mat_dok", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        ' The display-mode radios exist only for the default variant. When sKojIzv is not empty
        ' they are never placed, and optPoDok, which DrugoLoad checks, decides nothing because it
        ' stays hidden.
        If sKojIzv = "" Then
            NovGroupRadio(grboxOpt, pnlLev, "p-prikaz_po")
            DodPoleRadio("m-dok", optPoDok) 'selektira dokumenti
            DodPoleRadio("meni-art", optPoArt) 'selektira stavki
            DodPoleRadio("p-skraten", optPoDokSkr)
            DodPoleRadio("art-bezvnes-spec", optArtSoProdBezPakuv)
            DodPoleCheckBox("Ime", chPrikIme)
            ZavrsiGroupRadio(190)
        End If
        '---------------- area so orgedinici !
        NovBezGroup()
        ' Org unit block: a single code, a group code and a checked list. The Validated handlers
        ' below keep only one of them filled.
        NadoluTekMe(0.01)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleMe("p-po_izbor", 10, lblLstOE, lstOrgEd)
        ' Leaves vertical room under the org unit list before the date fields.
        NadoluTekMe(3.5)
        '----------------------
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' The end date sits on the same row as the start date, one step to the right of lblOd.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 9, lblch, chSite)
        ' chDatVnes shares the row with chSite. DrugoLoad later aligns it horizontally with txtDo.
        DodPoleMeDesnoTxt(1, 9, lblch, chDatVnes)
        ZavrsiNovBezGroup()

        '------------------------------------------------------------------------
        NovContainer(pnlDesen)
        ' The tab control is anchored to the top with height 570, and every following NovTabEden
        ' adds a page to it.
        NovTabCelAnchorGore(MojTabCel, 570)
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)
        '----------------------------------------------------------------------------
        NovGroup(grboxDesnoDrugo, MojTabOsnoven, "prazen")
        ' The document-type list and the foreign-currency-entry org unit list each get extra space
        ' below them because DrugoLoad makes them 130 pixels tall.
        DodPole("p-izlez", 16, lblTipDok, lstTipDok)
        NadoluTekMe(4.5)
        DodPole("oe-eko-dev-vlez", 10, lblLstOEDevVl, lstOrgEdDevVl)
        NadoluTekMe(4.5)
        DodPole("m-brdok", 6, lblBrDok, txtBrDokOd)
        DodPoleDesnoTxt(1, 6, lblBrDok, txtBrDokDo)
        DodPoleOpis("p-TN", 6, lblTipNal, txtTipNal, lblImeTipNal, 10)
        DodPoleOpis("komint", 6, lblKomint, txtKomint, lblImeKomint, 10)
        DodPole("m-obj", 18, lblSifra_Obj, lstObj)
        ' The traveller and selling-point captions go through NajdiOpcImeMaska instead of fixed
        ' keys, so their text can vary by configuration.
        DodPoleOpis(NajdiOpcImeMaska("m-patnik"), 6, lblPatnik, txtPat, lblImePat, 10)
        DodPoleOpis(NajdiOpcImeMaska("p-prodmst"), 6, lblSifMst, txtSifMest, lblImeMst, 15)
        ZavrsiGroup(400)


        '--------------------- podel artikli -------------
        NovTabEden("meni-art", MojTabPodelba, MojTabCel)
        NovContainer(MojTabPodelba)

        NovGroup(grboxPodArt, "prazen")
        DodPoleOpis(NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpis(NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpis(NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpis(NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpis(NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        DodPoleOpis(NajdiOpcImeMaska("p-pod_art6"), 4, lblDr6, txtDrugo6, lblImeDr6, 15)
        DodPoleOpis(NajdiOpcImeMaska("p-pod_art7"), 4, lblDr7, txtDrugo7, lblImeDr7, 15)
        NadoluTekMe(1)
        DodPoleOpis(NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)
        DodPoleOpis("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
        DodPoleOpis("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)
        DodPoleOpis(NajdiOpcImeMaska("p-komint_dob"), 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleOpis("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpis(NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPole("Lokacija", 10, lblLok, txtLok)
        DodPoleOpis(NajdiOpcImeMaska("brend"), 6, lblBrend, txtBrend, lblImeBrend, 10)
        ' chArt and chUsl get their own rows here, but DrugoLoad moves both onto one row below the
        ' brand field.
        DodPole("prazen", 10, lblChArt, chArt)
        DodPole("prazen", 10, lblUsl, chUsl)
        ZavrsiGroup(390)

        ' Customer division tab, laid out without a group box, with one coded field per division
        ' level.
        NovTabEden("p-pod_kom", MojTabKDrugo, MojTabCel)
        NovContainer(MojTabKDrugo)
        NovBezGroup()
        DodPoleOpisMe(NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleOpisMe(NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleOpisMe(NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleOpisMe(NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleOpisMe(NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
        DodPoleOpisMe(NajdiOpcImeMaska("podelba6"), 4, lblPod6, txtPod6, lblImePod6, 10)
        DodPoleOpisMe(NajdiOpcImeMaska("podelba7"), 4, lblPod7, txtPod7, lblImePod7, 10)

        ZavrsiNovBezGroup()

        ' Order tab: order number range, order date range and the "all dates" box for order dates.
        NovTabEden("p-nalog", MojTabPrv, MojTabCel)

        NovContainer(MojTabPrv)

        NovGroup(grboxPodr, MojTabPrv, "prazen")
        DodPole("m-brnal", 8, lblBrNalOd, txtBrNalOd)
        DodPoleDesnoTxt(1, 8, lblBrNalOd, txtBrNalDo)
        DodPole("m-datnal", 8, lblDatNalOd, txtDatNalOd)
        DodPoleDesnoTxt(1, 8, lblDatNalOd, txtDatNalDo)
        DodPole("prazen", 12, lblch1, chSite1)
        ZavrsiGroup(450)
        ' Other-filters tab with account, contract number, operator, cities, level, preparer,
        ' carrier, the no-partner and no-traveller boxes, the fiscal options and region.
        NovTabEden("p-dr_filtri", MojTabIznos, MojTabCel)
        NovContainer(MojTabIznos)
        NovBezGroup()
        DodPoleOpisMe("m-kto_anal", 8, lblKto, txtKto, lblImeKto, 10)
        DodPoleMe("p-dog_br", 10, lblDogBr, txtDogBr)
        DodPoleMe("p-operator", 8, lblOperator, txtOperator)
        DodPoleMe(NajdiOpcImeMaska("p-grad"), 12, lblGradovi, lstGradovi)
        NadoluTekMe(2)
        DodPoleOpisMe("m-nivo", 6, lblNivo, txtNivo, lblImeNivo, 10)
        DodPoleMe("prazen", 15, lblKFNivo, chKFNivo)
        ' The preparer is either a coded lookup with description or plain text, depending on
        ' Spremil_Dokr. Only the chosen control is placed on the tab.
        If Spremil_Dokr = "S" Then
            DodPoleOpisMe("mp-spremil", 6, lblSpremac, txtSpremac, lblOpisSpremac, 10)
        Else
            DodPoleMe("mp-spremil", 6, lblSpremil, txtSpremil)
        End If
        DodPoleOpisMe("prevoznik", 6, lblPrev, txtPrev, lblImePrev, 10)
        DodPoleMe("prazen", 15, lblNemaKomint, chNemaKomint)
        DodPoleMe("prazen", 15, lblNemaPatnik, chNemaPatnik)
        DodPoleMe("prazen", 15, lblChTipKup, chTipKup)
        DodPoleMe("prazen", 18, lblSamoFisc, chSamoFisc)
        DodPoleMe("prazen", 18, lblSamoNeFisc, chSamoNeFisc)
        DodPoleOpisMe("m-region", 4, lblRegion, txtRegion, lblImeRegion, 10)
        ZavrsiNovBezGroup()

        ' Completes the container layout after all tabs are filled.
        DefContainer()

    End Sub

    ''' <summary>
    ''' Sets captions and defaults, fills the lists from code tables, repositions some controls,
    ''' then names the controls and applies privilege filters, in that order.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtOrgEd

        chSite.Text = resTek.GetStrRob("p-check")
        lblOpisVlIz.Text = resTek.GetStrRob("p-lblvliz")
        chSite1.Text = resTek.GetStrRob("p-check")

        ' Both date ranges start at the first day of the current year.
        txtDatNalOd.Value = PrvDatumGod(Now)
        txtOd.Value = PrvDatumGod(Now)

        ' chSite1 is checked only after the order date is assigned, because a ValueChanged raised
        ' by that assignment would run txtDatNalOd_ValueChanged and uncheck it.
        chSite1.CheckState = CheckState.Checked
        chTipKup.Text = resTek.GetStrRob("p-kontra")

        '==============ZAKAZANA RABOTA SO ORGED=============
        If Zemi.OgraniciSamoNaOrgedIzv <> "" Then
            txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedIzv
            txtOrgEd.ReadOnly = True
            txtGOrgEd.ReadOnly = True
        Else

            If TekParam.DefOrg <> "" Then
                txtOrgEd.Text = TekParam.DefOrg
            ElseIf TekParam.DefGrOrg <> "" Then
                txtGOrgEd.Text = TekParam.DefGrOrg
            Else
                txtOrgEd.Text = "1"
            End If
        End If
        '====================================================
        chUsl.Top = txtBrend.Top + 20
        chArt.Left = lblUsl.Left
        chArt.BringToFront()
        chArt.Top = chUsl.Top
        chArt.Checked = True
        chUsl.Checked = True
        chArt.Text = resTek.GetStrRob("meni-art")
        chUsl.Text = resTek.GetStrRob("p-usl")
        chSamoFisc.Text = resTek.GetStrRob("p-samo_fisc")
        chSamoNeFisc.Text = resTek.GetStrRob("p-samo_nefisc")

        chKFNivo.Text = resTek.GetStrRob("p-kontra")
        ' chKFNivo stays hidden until txtNivo has text; txtNivo_Validated shows it.
        chKFNivo.Visible = False
        chTipKup.Visible = False
        ' grboxOpcii is placed 85 pixels above grpKadePrikazi and 10 pixels to its right.
        grboxOpcii.Top = grpKadePrikazi.Top - 85
        grboxOpcii.Left = grpKadePrikazi.Left + grpKadePrikazi.Width + 10
        grboxDesnoDrugo.Top -= 5
        chNemaKomint.Text = resTek.GetStrRob("p-bez_komint")
        chNemaPatnik.Text = resTek.GetStrRob("p-bez_patnik")
        ' Aligns the entry-date box under the end date, on the row NacrtajEkran gave it next to
        ' chSite.
        chDatVnes.Left = txtDo.Left
        chDatVnes.Text = resTek.GetStrRob("p-po_datvnes")
        lstGradovi.Height = 80
        lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")
        ' "S" is the value IzvrsiPrikaz maps to VlezIzlez.Site.
        txtVlIz.Text = "S"
        lstTipDok.Height = 130
        lstTipDok.Width = 200
        ' Document types come from a stored procedure with two name/value condition pairs. The
        ' OnPaint override re-ticks the remembered entries.
        lstTipDok.PopLst2Uslovi("sp_PodigniMatTipDok", "Sifra_Za", "1", "Dev", "N")

        ' The default mode matches the TipASort default of KakovReport.PoDokument in IzvrsiPrikaz.
        optPoDok.Checked = True
        chPrikIme.Checked = True

        lstOrgEd.Height = 100
        lstOrgEd.Width = 200
        lstOrgEd.PopolniLista("OrgEd")

        lstOrgEdDevVl.Height = 130
        lstOrgEdDevVl.Width = 200
        lstOrgEdDevVl.PopolniLista("OrgEd")

        ' Names are assigned before PostaviPrivFilt, so they are already set when RazresiPrivil
        ' receives the form.
        IminjataPostavi()

        PostaviPrivFilt()

    End Sub

    ''' <summary>
    ''' Gives the controls fixed Name values, built from a short prefix for the control kind
    ''' followed by the field stem. txtDrugo6, txtDrugo7 and txtBrend receive no name here.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtVlIz.Name = "tVlIz"
        txtTipNal.Name = "tTipNal"
        txtBrNalOd.Name = "tBrNalOd"
        txtBrNalDo.Name = "tBrNalDo"
        txtBrDokOd.Name = "tBrDokOd"
        txtBrDokDo.Name = "tBrDokDo"
        txtKomint.Name = "tKomint"
        txtPrOrgEd.Name = "tPrOrgEd"
        chSamoFisc.Name = "cSamoFisc"
        chSamoNeFisc.Name = "cSamoNeFisc"
        txtPat.Name = "tPat"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtDrugo1.Name = "tDrugo1"
        txtDrugo2.Name = "tDrugo2"
        txtDrugo3.Name = "tDrugo3"
        txtDrugo4.Name = "tDrugo4"
        txtDrugo5.Name = "tDrugo5"
        txtKom.Name = "tKom"
        txtGr.Name = "tGr"
        txtPodg.Name = "tPodg"
        txtNivo.Name = "tNivo"
        txtSifMest.Name = "tSifMest"
        txtLok.Name = "tLok"
        chNemaKomint.Name = "cNemaKomint"
        chNemaPatnik.Name = "cNemaPatnik"
        chArt.Name = "cArt"
        chUsl.Name = "cUsl"
        lstTipKomint.Name = "olbTipKomint"
        btnEkran.Name = "bEkran"
        btnPreview.Name = "bPreview"
        btnPrint.Name = "bPrint"
        txtOd.Name = "dtOd"
        txtDo.Name = "dtDo"
        txtSpremil.Name = "tSpremil"
        txtPrev.Name = "tPrev"
        txtKto.Name = "tKto"
        txtPod1.Name = "tPod1"
        txtPod2.Name = "tPod2"
        txtPod3.Name = "tPod3"
        txtPod4.Name = "tPod4"
        txtPod5.Name = "tPod5"
        txtPod6.Name = "tPod6"
        txtPod7.Name = "tPod7"
        txtRegion.Name = "tRegion"
        lstTipDok.Name = "chkTipDok"
        optPoDok.Name = "oPoDok"
        optPoArt.Name = "oPoArt"
        optPoDokSkr.Name = "oPoDokSkr"
        txtDivizija.Name = "tDivizija"
        chPrikIme.Name = "cPrikIme"
        optArtSoProdBezPakuv.Name = "oArtSoProdBezPakuv"
        lstOrgEdDevVl.Name = "chkOrgEdDeVl"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        ' After confirmation, focus goes back to the first filter field, which is also where
        ' DrugoLoad puts it.
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    ''' <summary>
    ''' Combines the org unit code, the group, the checked list and txtPrOrgEd through
    ''' DajOrgEdPrivil. Whatever DajOrgEdPrivil leaves in vrOrgEd is stored in SakamIzvZaOrgEd with
    ''' the report flagged as org-unit-based. It returns True, so the display always goes ahead.
    ''' </summary>
    Protected Overrides Function IzvrsiPredPrikaz() As Boolean
        Dim vrOrgEd() As String

        DajOrgEdPrivil(vrOrgEd, txtOrgEd.Text, txtGOrgEd.Text, lstOrgEd.DajCekiraniPoNovo, txtPrOrgEd.Text, "", "")
        IzvestajotESoOrgEd = True

        SakamIzvZaOrgEd = vrOrgEd

        Return True
    End Function

    ''' <summary>
    ''' Converts each control into the value the report call expects, as DaNe flags, enum choices or
    ''' strings, and fills fixed arguments with constants. A date range whose "all" box is checked
    ''' is sent as Nothing.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Const bt As Boolean = True
        Const defKrat As String = "1"
        Dim Ddo As String, Dod As String, Ddat2 As String, Ddat1 As String
        Dim SoOrgEd As String
        Dim SoNizaOrgEd As String = ""
        Dim TipKup As DaNe = DaNe.Ne
        Dim SamoFisc As DaNe = DaNe.Ne
        Dim SamoNeFisc As DaNe = DaNe.Ne
        Dim ChkKFNivo As DaNe = DaNe.Ne
        Dim NemaKomint As DaNe = DaNe.Ne
        Dim NemaPatnik As DaNe = DaNe.Ne
        Dim cDatVnes As String = "D"
        Dim Gradovi As String
        Dim SamoPoGradovi As DaNe
        Dim Spremil As String
        Dim TipDok As String
        Dim PoDok As DaNe
        Dim TipASort As KakovReport
        Dim TipMatUsl As MaterUsl
        Dim TipVleIzl As VlezIzlez
        Dim OrgEdDevizaVl As String

        ' The free-text preparer is the default; when Spremil_Dokr is "S" the coded field replaces
        ' it, matching the control NacrtajEkran placed.
        Spremil = txtSpremil.Text
        If Spremil_Dokr = "S" Then
            Spremil = txtSpremac.Text
        End If
        TipDok = lstTipDok.DajCekiraniPoNovo
        PoDok = DaNe.Ne
        TipASort = KakovReport.PoDokument

        OrgEdDevizaVl = lstOrgEdDevVl.DajCekiraniPoNovo

        Dim Obj As String = ""
        ' A selected object code of "" or "0" counts as no object filter, so Obj stays "".
        If lstObj.SelektiranaSifra() <> "" And lstObj.SelektiranaSifra() <> "0" Then
            Obj = lstObj.SelektiranaSifra()
        End If

        If chTipKup.Checked = bt Then
            TipKup = DaNe.Da
        End If
        ' Selecting "no partner" also clears txtKomint, so a leftover partner code is never sent
        ' together with NemaKomint = Da. The traveller pair works the same way.
        If chNemaKomint.Checked = bt Then
            NemaKomint = DaNe.Da
            txtKomint.Text = ""
        End If
        If chNemaPatnik.Checked = bt Then
            NemaPatnik = DaNe.Da
            txtPat.Text = ""
        End If
        ' "D" is sent by default; the entry-date box switches it to "V".
        If chDatVnes.Checked = bt Then
            cDatVnes = "V"
        End If
        ' Only one box checked picks that kind. Both checked, or both unchecked, fall to
        ' MaterUsl.Site. For example, articles ticked and services unticked gives Materijali.
        If chArt.CheckState = CheckState.Checked And chUsl.CheckState = CheckState.Unchecked Then
            TipMatUsl = MaterUsl.Materijali
        ElseIf chArt.CheckState = CheckState.Unchecked And chUsl.CheckState = CheckState.Checked Then
            TipMatUsl = MaterUsl.Uslugi
        Else
            TipMatUsl = MaterUsl.Site
        End If


        ' "V", "I" and "S" map to Vlez, Izlez and Site. Any other text leaves TipVleIzl at its
        ' default value.
        If txtVlIz.Text = "V" Then
            TipVleIzl = VlezIzlez.Vlez
        ElseIf txtVlIz.Text = "I" Then
            TipVleIzl = VlezIzlez.Izlez
        ElseIf txtVlIz.Text = "S" Then
            TipVleIzl = VlezIzlez.Site
        End If

        ' Ddat1/Ddo hold the document date range and Ddat2/Dod the order date range. Each pair is
        ' left Nothing when its "all" box is checked.
        If chSite.CheckState = CheckState.Unchecked Then
            Ddat1 = Convert.ToString(txtOd.Value) : Ddo = Convert.ToString(txtDo.Value)
        End If
        If chSite1.CheckState = CheckState.Unchecked Then
            Ddat2 = Convert.ToString(txtDatNalOd.Value) : Dod = Convert.ToString(txtDatNalDo.Value)
        End If
        ' Org unit priority: the single code first, then the group, then the checked list. For
        ' example, an empty code with group "5" sends SoOrgEd = "" and the list of units that
        ' BazaGrOrg returns for group 5. If Podigni fails, SoNizaOrgEd stays "".
        If txtOrgEd.Text <> "" Then
            SoOrgEd = txtOrgEd.Text
            SoNizaOrgEd = ""
        Else
            If txtGOrgEd.Text <> "" And txtOrgEd.Text = "" Then
                Dim izv As New BazaGrOrg
                Dim Greska As Greski
                If izv.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, Greska) Then
                    SoNizaOrgEd = izv.DajNizaOrgEd
                End If
                izv = Nothing
                SoOrgEd = ""
            Else
                SoOrgEd = ""
                SoNizaOrgEd = lstOrgEd.DajCekiraniPoNovo()
            End If
        End If

        If chSamoFisc.Checked = bt Then
            SamoFisc = DaNe.Da
        End If
        If chSamoNeFisc.Checked = bt Then
            SamoNeFisc = DaNe.Da
        End If

        If chKFNivo.CheckState = CheckState.Checked Then
            ChkKFNivo = DaNe.Da
        End If
        Gradovi = lstGradovi.DajCekiraniPoNovo
        SamoPoGradovi = DaNe.Ne

        ' Only variant "G" sends PoDok = Da; every other variant sends Ne.
        If sKojIzv = "G" Then
            PoDok = DaNe.Da
        End If

        ' The checked radio overrides the PoDokument default: articles give PoArtikl, short gives
        ' Zbiren, and articles with sales but no packaging give Kontrolen.
        If optPoArt.Checked = bt Then
            TipASort = KakovReport.PoArtikl
        ElseIf optPoDokSkr.Checked = bt Then
            TipASort = KakovReport.Zbiren
        ElseIf optArtSoProdBezPakuv.Checked = bt Then
            TipASort = KakovReport.Kontrolen
        End If
        ' Argument order must match the receiving method exactly. The three DaNe.Ne values and the
        ' seven zero decimals are fixed here and never come from the form.
        IzvMater.AnalKatSpecPakuv(KadeIzv, txtTipNal.Text.Trim, TipDok, SoOrgEd, txtPrOrgEd.Text, txtBrNalOd.Text, txtBrNalDo.Text, _
                txtBrDokOd.Text, txtBrDokDo.Text, Ddat1, Ddo, Ddat2, Dod, txtKomint.Text, TipVleIzl, defKrat, txtArtOd.Text, _
        txtArtDo.Text, txtKom.Text, txtGr.Text, txtPodg.Text, txtLok.Text.Trim, TipMatUsl, SoNizaOrgEd, SamoFisc, txtNivo.Text, ChkKFNivo, txtPat.Text, _
         txtSifMest.Text, _
         txtDrugo1.Text, _
        txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, txtDrugo6.Text, txtDrugo7.Text, _
        NemaKomint, NemaPatnik, txtOperator.Text, Obj, cDatVnes, Gradovi, Spremil, txtPrev.Text, DaNe.Ne, DaNe.Ne, DaNe.Ne, _
        0D, 0D, 0D, 0D, 0D, 0D, 0D, txtKto.Text, txtPod1.Text, txtPod2.Text, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtPod6.Text, _
        txtPod7.Text, txtBrend.Text, txtDogBr.Text.Trim, txtRegion.Text, PoDok, TipASort, txtDivizija.Text, chPrikIme.Checked, _
        OrgEdDevizaVl)
    End Sub

    ''' <summary>
    ''' Any edit to either document date unchecks "all", so the range entered is actually applied in
    ''' IzvrsiPrikaz.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        ' sekogas kako ke se promeni datumot togas da neve celosno vrakjam...
        chSite.CheckState = CheckState.Unchecked
    End Sub

    ''' <summary>
    ''' Same rule for the order date range and chSite1.
    ''' </summary>
    Private Sub txtDatNalOd_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtDatNalOd.ValueChanged, txtDatNalDo.ValueChanged
        ' sekogas kako ke se promeni datumot togas da neve celosno vrakjam...
        chSite1.CheckState = CheckState.Unchecked
    End Sub

    ''' <summary>
    ''' A group entry clears the single code and the checked list, so IzvrsiPrikaz picks the group
    ''' branch.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then 'ako imame vnes grupna organizaciona edinica
            'brisi go vaynesot na orged
            txtOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub

    ''' <summary>
    ''' A single code clears the group and the checked list; the code then wins in IzvrsiPrikaz.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtOrgEd.Validated

        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub

    ''' <summary>
    ''' Any checked item clears both code fields, so the list is used as the filter, unless the
    ''' user is limited to one unit.
    ''' </summary>
    Private Sub lstOrgEd_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles lstOrgEd.Validated
        Const bt As Boolean = True
        If lstOrgEd.DaliECekirano = bt AndAlso Zemi.OgraniciSamoNaOrgedIzv = "" Then
            txtOrgEd.Text = "" : txtGOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' The level option makes sense only with a level. Clearing the level also unchecks the box, so
    ''' a hidden checked box can never set ChkKFNivo.
    ''' </summary>
    Private Sub txtNivo_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtNivo.Validated
        If txtNivo.Text.Trim() <> "" Then       'ako nivo ima vnes KFNivo
            chKFNivo.Visible = True
        Else        'ako nema nivo nema ni KFNivo
            chKFNivo.CheckState = CheckState.Unchecked
            chKFNivo.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Shows the check box while the text box has non-blank text. Otherwise it unchecks and hides
    ''' it, the same rule txtNivo_Validated applies to chKFNivo.
    ''' </summary>
    Private Function Proveri(ByVal txt As TextBox, ByVal ch As OpstCheckBox) As String
        If txt.Text.Trim <> "" Then
            ch.Visible = True
        Else
            ch.CheckState = CheckState.Unchecked
            ch.Visible = False
        End If
    End Function

    Private Sub txtPrOrgEd_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtPrOrgEd.Validated
        ' Ties chTipKup's visibility to whether txtPrOrgEd has text.
        Proveri(txtPrOrgEd, chTipKup)
    End Sub

    ''' <summary>
    ''' Checking "no partner" empties the partner code; txtKomint_Validated does the reverse, so at
    ''' most one of the two stays set.
    ''' </summary>
    Private Sub chNemaKomint_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles chNemaKomint.Validated
        Const bt As Boolean = True
        If chNemaKomint.Checked = bt Then
            txtKomint.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Mirror of the partner rule for the traveller code and chNemaPatnik.
    ''' </summary>
    Private Sub chNemaPatnik_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles chNemaPatnik.Validated
        Const bt As Boolean = True
        If chNemaPatnik.Checked = bt Then
            txtPat.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' A partner code unchecks "no partner" and reloads the partner's objects into lstObj.
    ''' </summary>
    Private Sub txtKomint_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKomint.Validated
        If txtKomint.Text <> "" Then
            chNemaKomint.Checked = False
        End If

        Dim sLok As String = txtKomint.Text.Trim

        ' The object list is cleared whenever the partner code differs from the last one loaded.
        ' It is refilled only for a non-empty code, and bBeseKom records the code it now matches.
        If bBeseKom <> sLok Then
            lstObj.BrisiCelaLista()
            bBeseKom = sLok
            If sLok <> "" Then
                ' Loads the objects of partner sLok into lstObj, which is where IzvrsiPrikaz reads
                ' the selected object code.
                UnvKomObj.KomObjZemi(sLok, lstObj)
                bBeseKom = txtKomint.Text.Trim
            End If
        End If
    End Sub

    ''' <summary>
    ''' Entering a traveller code unchecks "no traveller".
    ''' </summary>
    Private Sub txtPatnik_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtPat.Validated
        If txtPat.Text <> "" Then
            chNemaPatnik.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Assigns each division field and the supplier field a privilege name, then RazresiPrivil
    ''' applies privileges to the form for AktMoznost. The names must be set before that call.
    ''' </summary>
    Private Sub PostaviPrivFilt()
        txtDrugo1.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt1
        txtDrugo2.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt2
        txtDrugo3.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt3
        txtDrugo4.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt4
        txtDrugo5.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt5
        ' ----------------------------------------------------------
        txtPod1.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup1
        txtPod2.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup2
        txtPod3.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup3
        txtPod4.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup4
        txtPod5.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup5
        txtPod6.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup6
        txtPod7.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup7

        ' ----------------------------------------------------------
        txtKom.PrivFiltIme = PrivFilt.IminjaPrivil.Kto

        cPrivFilt = New PrivFilt
        cPrivFilt.RazresiPrivil(Me, AktMoznost)

    End Sub

    ''' <summary>
    ''' On every repaint, the document-type list and the currency-entry org unit list re-tick their
    ''' remembered entries before the base paint runs.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        lstTipDok.CekirajPoZapameteno()
        lstOrgEdDevVl.CekirajPoZapameteno()
        MyBase.OnPaint(e)
    End Sub

    ''' <summary>
    ''' Selects the report variant stored in sKojIzv. NacrtajEkran reads it when it builds the
    ''' layout.
    ''' </summary>
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns twelve resource keys for the left menu. Entries 0 and 3 are empty strings.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim MeniLevo As String() = New String(11) {}
        MeniLevo(0) = ""
        MeniLevo(1) = "a-vid-mat-pak"
        MeniLevo(2) = "a-def-mat-pak"
        MeniLevo(3) = ""
        MeniLevo(4) = "a-proizv_spec_pak"
        MeniLevo(5) = "a-mes_evid_pak"
        MeniLevo(6) = "a-god_evid_pak"
        MeniLevo(7) = "a-god_pazar_pak"
        MeniLevo(8) = "a-god_postap_pak"
        MeniLevo(9) = "h-F8p"
        MeniLevo(10) = "h-F11"
        MeniLevo(11) = "h-F12"
        Return MeniLevo
    End Function

End Class
