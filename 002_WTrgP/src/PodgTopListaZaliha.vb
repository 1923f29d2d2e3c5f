''' <summary>
''' Builds a parameter screen for a top list of sales with stock and sends the chosen filters to
''' IzvKomerc when the user asks to show it. The screen has two modes, picked by the KojTopList
''' property: "UPRAV" calls IzvKomerc.UpravSoZaliha, and any other value calls
''' IzvKomerc.TopListaSoZaliha, which also takes the document, order and per-organisational-unit
''' fields. The constructor creates every control, NacrtajEkran places them on tabs and panels
''' according to the mode, and DrugoLoad fills the lists and sets defaults. The Validated handlers
''' keep each single code field and its matching checked list mutually exclusive, so that
''' IzvrsiPrikaz can pick one source per filter by a fixed precedence.
''' </summary>
Public Class PodgTopListaZaliha
    Inherits PodgOpst
    ''' <summary>
    ''' Shared by the Drugo code fields, txtIstTek, txtNivo and the document fields; NacrtajEkran
    ''' attaches it to this form through ContainerControl.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Read once, when the object is built. A value such as "A,B" gives {"A","B"}, and DrugoLoad
    ''' pre-checks those entries in lstTipDokProd.
    ''' </summary>
    Private sTipDokProd() As String = Split(TekParam.TipDokProd, ",")
    Private PoNetoCeni As String = TekParam.PoNetoCeni
    ''' <summary>
    ''' Last customer code for which lstObj was loaded, so txtSifraOd_Validated reloads objects only
    ''' when the code changes. It starts as Nothing, which VB string comparison treats as equal to
    ''' "".
    ''' </summary>
    Private bBeseKom As String
    ''' <summary>
    ''' Report mode set through KojTopList. NacrtajEkran, DrugoLoad and IzvrsiPrikaz all compare it
    ''' with "UPRAV", so it must be set before the screen is drawn.
    ''' </summary>
    Private sKojTop As String

    ''' <summary>
    ''' Every control field is created here, before InitializeComponent, so that the layout methods
    ''' run later always find non-null controls. No control is placed on the form at this point.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        'Tabovi
        MojTabOsnoven = New OpstEdenTabPage("", TipoviEkrani.Podg)
        MojTabVtor = New OpstEdenTabPage("", TipoviEkrani.Podg)
        MojTabTret = New OpstEdenTabPage("", TipoviEkrani.Podg)
        MojTabPatnik = New OpstEdenTabPage("", TipoviEkrani.Podg)
        MojTabPodelba = New OpstEdenTabPage("", TipoviEkrani.Podg)
        MojTabPodArt = New OpstEdenTabPage("", TipoviEkrani.Podg)
        MojTabGrPodg = New OpstEdenTabPage("", TipoviEkrani.Podg)

        'comboBoxi

        lstObj = New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
        lblSifra_Obj = New Label
        'Labeli
        lblOrgEd = New Label
        lblImeOrgEd = New Label
        txtOrgEd = New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
        lblGOrgEd = New Label
        lblGImeOrgEd = New Label
        txtGOrgEd = New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
        lblTZOrgEd = New Label
        lblTZImeOrgEd = New Label
        txtTZOrgEd = New TugaSifra("OrgEd", 6, lblTZImeOrgEd, Nothing)
        lblTZGOrgEd = New Label
        lblTZGImeOrgEd = New Label
        txtTZGOrgEd = New TugaSifra("GrOrg", 6, lblTZGImeOrgEd, True, Nothing)
        lblLstOE = New Label
        lstOrgEd = New OpstChkListBox

        lblGradovi = New Label
        lstGradovi = New OpstChkListBox
        lblPat = New Label
        lstPat = New OpstChkListBox
        lblTipDokProd = New Label
        lstTipDokProd = New OpstChkListBox
        lblOd = New Label
        lblDo = New Label
        txtOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        chSite = New OpstCheckBox
        lblch = New Label
        lblTipKup = New Label
        lblImeKup = New Label
        txtTipKup = New TugaSifra("Gtipkup", 11, lblImeKup, True, Nothing)
        lblSifraTip = New Label
        lblImeSifraTip = New Label
        txtSifraTip = New TugaSifra("TipKomint", 3, lblImeSifraTip, True, Nothing)
        lblTipKup1 = New Label
        lstTipKup = New OpstChkListBox
        lblArt = New Label
        lblImeArt = New Label
        txtArtOd = New TugaSifra("KatArt", 6, lblImeArt, Nothing)
        lblArtDo = New Label
        lblImeArtDo = New Label
        txtArtDo = New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
        lblImeArtDel = New Label
        txtImeArtDel = New OpstTextBox
        lblKom = New Label
        lblImeKom = New Label
        txtKom = New TugaSifra("Komint", 6, lblImeKom, Nothing)
        lblGr = New Label
        lblImeGr = New Label
        txtGr = New TugaSifra("Grupi", 3, lblImeGr, Nothing)
        lblPodg = New Label
        lblImePodg = New Label
        txtPodg = New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
        lblLok = New Label
        txtLok = New OpstTextBox
        lblSifra = New Label
        lblImeSifra = New Label
        lblImeSifraOd = New Label
        txtSifraOd = New TugaSifra("Komint", 6, lblImeSifraOd, Nothing)
        txtSifraDo = New TugaSifra("Komint", 6, lblImeSifra, Nothing)
        lblBrands = New Label
        lblImeBrand = New Label
        txtBrandOd = New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)
        lblSifZbiren = New Label
        lblImeSifZbiren = New Label
        txtSifZbiren = New TugaSifra("DrgPodel1", 4, lblImeSifZbiren, Nothing, True)
        lblPod1 = New Label
        lblImePod1 = New Label
        txtPod1 = New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
        lblPod2 = New Label
        lblImePod2 = New Label
        txtPod2 = New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)
        lblPod3 = New Label
        lblImePod3 = New Label
        txtPod3 = New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)
        lblPod4 = New Label
        lblImePod4 = New Label
        txtPod4 = New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)
        lblPod5 = New Label
        lblImePod5 = New Label
        txtPod5 = New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)
        lblPod6 = New Label
        lblImePod6 = New Label
        txtPod6 = New TugaSifra("KDrugo6", 4, lblImePod6, Nothing, True)
        lblPod7 = New Label
        lblImePod7 = New Label
        txtPod7 = New TugaSifra("KDrugo7", 4, lblImePod7, Nothing, True)

        lblChPod1 = New Label
        chKPod1 = New OpstCheckBox
        lblChPod2 = New Label
        chKPod2 = New OpstCheckBox
        lblChPod3 = New Label
        chKPod3 = New OpstCheckBox
        lblChPod4 = New Label
        chKPod4 = New OpstCheckBox
        lblChPod5 = New Label
        chKPod5 = New OpstCheckBox
        lblChPod6 = New Label
        chKPod6 = New OpstCheckBox
        lblChPod7 = New Label
        chKPod7 = New OpstCheckBox

        lblPatnik = New Label
        lblImePat = New Label
        txtPat = New TugaSifra("Patnici", 4, lblImePat, Nothing, True)
        lblGrPat = New Label
        lblImeGrPat = New Label
        txtGrPat = New TugaSifra("GrPat", 6, lblImeGrPat, True, Nothing)

        'Sifra_Drugo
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

        ' These seven fields report errors through GreskaProv, while the KDrugo fields above pass
        ' Nothing and so show no error marks.
        txtDrugo1 = New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
        txtDrugo2 = New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
        txtDrugo3 = New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
        txtDrugo4 = New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
        txtDrugo5 = New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
        txtDrugo6 = New TugaSifra("Drugo6", 4, lblImeDr6, GreskaProv, True)
        txtDrugo7 = New TugaSifra("Drugo7", 4, lblImeDr7, GreskaProv, True)

        lblReg = New Label
        lstReg = New OpstChkListBox

        lblIstTek = New Label
        ' Single-character field. DrugoLoad fills it with "I" and its value is passed through
        ' unchanged to both report calls.
        txtIstTek = New StrTextBox(1, "TI", False, GreskaProv)
        lblOpisIstTek = New Label

        lblPoOrgEd = New Label
        chPoOrgEd = New OpstCheckBox
        lblNivo = New Label
        lblImeNivo = New Label
        txtNivo = New TugaSifra("Nivo", 2, lblImeNivo, True, GreskaProv, True)

        lblGrupa = New Label
        lstGrupa = New OpstChkListBox
        lblPodg1 = New Label
        lstPodg = New OpstChkListBox


        lblOrgEdDok = New Label
        lblImeOrgEdDok = New Label
        txtOrgEdDok = New TugaSifra("OrgEd", 6, lblImeOrgEdDok, GreskaProv)
        lblSifraDok = New Label
        lblImeDok = New Label
        txtSifraDok = New TugaSifra("TipDok", 6, lblImeDok, GreskaProv)
        lblBrDok = New Label
        txtBrDok = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)

        lblPodr = New Label
        lstPodr = New OpstListBox
        lblOrgEdNar = New Label
        lblImeOrgEdNar = New Label
        txtOrgEdNar = New TugaSifra("OrgEd", 6, lblImeOrgEdNar, Nothing)
        lblTipNar = New Label
        lblImeTipNar = New Label
        txtTipNar = New TugaSifra("TipNarac", 6, lblImeTipNar, Nothing)
        lblBrNar = New Label
        txtBrNar = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)

        'Radio Buttoni                               
        optSoDDV = New OpstRadioButton
        optBezDDV = New OpstRadioButton
        optBezRab = New OpstRadioButton

        'grupbox

        grboxDokument = New GroupBox
        grboxSelect = New GroupBox
        grboxTekZal = New GroupBox
        grboxDesno = New GroupBox
        grboxLevo = New GroupBox
        grboxRabat = New GroupBox
        grboxNar = New GroupBox
        grboxKoiCeni = New GroupBox
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Returns Nothing, so this screen supplies no report name of its own.
    ''' </summary>
    Protected Overrides Function ImeIzvestaj() As String
        Return Nothing
    End Function
    ''' <summary>
    ''' Joins the user name and a fixed suffix. For example, a user name "X" gives
    ''' "XTopListaZaliha".
    ''' </summary>
    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & "TopListaZaliha"
    End Function
    ''' <summary>
    ''' Lays out the left panel as a set of tabs and then the right panel of lists. Every DodPole
    ''' call needs the control already created by the constructor, and the result depends on sKojTop
    ''' being set beforehand.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-toplist", 550, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)

        NovContainer(pnlLev)

        NovTabCelFixSir(MojTabCel, 407, 421, 0)

        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)

        NovGroup(grboxSelect, MojTabOsnoven, "prazen")
        ' The per-organisational-unit checkbox and the "all dates" checkbox appear only outside
        ' UPRAV mode. In UPRAV mode chPoOrgEd and chSite stay off the screen, so pb4 and the date
        ' choice follow only from their default state.
        If sKojTop <> "UPRAV" Then
            DodPole("prazen", 18, lblPoOrgEd, chPoOrgEd)
        End If
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        ' txtGOrgEd is placed here only in UPRAV mode; otherwise the same control goes on the
        ' right panel further down. It is never placed in both spots.
        If sKojTop = "UPRAV" Then
            DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        End If
        DodPole("m-datdok", 8, lblOd, txtOd)
        DodPoleDesnoTxt(1, 8, lblOd, txtDo)
        If sKojTop <> "UPRAV" Then
            DodPole("prazen", 9, lblch, chSite)
        End If
        ZavrsiGroup(390)

        ' The current-stock group is shown in both modes. Its fields feed ptekzal in IzvrsiPrikaz
        ' independently of the sales organisational-unit selection.
        NovGroup(grboxTekZal, MojTabOsnoven, "p-zaliha")
        DodPoleOpis("p-OE", 6, lblTZOrgEd, txtTZOrgEd, lblTZImeOrgEd, 10)
        DodPoleOpis("p-gr_orged", 6, lblTZGOrgEd, txtTZGOrgEd, lblTZGImeOrgEd, 10)
        ZavrsiGroup(390)
        ' The document and order groups exist only for TopListaSoZaliha, which is the only call
        ' that reads txtOrgEdDok, txtSifraDok, txtBrDok and the Nar fields.
        If sKojTop <> "UPRAV" Then
            NovGroup(grboxDokument, MojTabOsnoven, "m-dok")
            DodPoleOpis("p-OE", 6, lblOrgEdDok, txtOrgEdDok, lblImeOrgEdDok, 10)
            DodPoleOpis("p-tipnar", 6, lblSifraDok, txtSifraDok, lblImeDok, 10)
            DodPole("p-br_naracka", 6, lblBrDok, txtBrDok)
            ZavrsiGroup(390)

            NovGroup(grboxNar, MojTabOsnoven, "m-naracki")
            DodPoleOpis("p-OE", 6, lblOrgEdNar, txtOrgEdNar, lblImeOrgEdNar, 10)
            DodPoleOpis("m-SifDok", 6, lblTipNar, txtTipNar, lblImeTipNar, 10)
            DodPole("m-brdok", 6, lblBrNar, txtBrNar)
            ZavrsiGroup(390)
        End If
        'koi Podatoci

        NovTabEden("p-pod_kom", MojTabPodelba, MojTabCel)
        NovContainer(MojTabPodelba)
        NovBezGroup()
        ' Each KDrugo field is paired with a contra checkbox. The checkboxes start hidden, and
        ' Proveri shows one only when its field holds text.
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleMe("prazen", 15, lblChPod1, chKPod1)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleMe("prazen", 15, lblChPod2, chKPod2)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleMe("prazen", 15, lblChPod3, chKPod3)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleMe("prazen", 15, lblChPod4, chKPod4)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
        DodPoleMe("prazen", 15, lblChPod5, chKPod5)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba6"), 4, lblPod6, txtPod6, lblImePod6, 10)
        DodPoleMe("prazen", 15, lblChPod6, chKPod6)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba7"), 4, lblPod7, txtPod7, lblImePod7, 10)
        DodPoleMe("prazen", 15, lblChPod7, chKPod7)

        ZavrsiNovBezGroup()

        NovTabEden("p-pod_art", MojTabPodArt, MojTabCel)
        NovContainer(MojTabPodArt)
        NovBezGroup()
        'Podatocna Sifra
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art6"), 4, lblDr6, txtDrugo6, lblImeDr6, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art7"), 4, lblDr7, txtDrugo7, lblImeDr7, 15)
        ZavrsiNovBezGroup()

        NovTabEden("m-tipdokskr", MojTabTret, MojTabCel)
        NovContainer(MojTabTret)
        NovBezGroup()
        DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)

        ZavrsiNovBezGroup()

        NovTabEden("p-dr_filtri", MojTabVtor, MojTabCel)
        NovContainer(MojTabVtor)

        NovBezGroup()

        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
        DodPoleMe("p-pocnuva_so", 8, lblImeArtDel, txtImeArtDel)
        NadoluTekMe(0.5)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
        DodPoleOpisMe("zbbrand", 6, lblSifZbiren, txtSifZbiren, lblImeSifZbiren, 10)
        DodPoleMe("Lokacija", 10, lblLok, txtLok)
        DodPoleOpisMe("prazen", 4, lblSifraTip, txtSifraTip, lblImeSifraTip, 10)
        DodPoleOpisMe("mp-nivo", 3, lblNivo, txtNivo, lblImeNivo, 15)


        ZavrsiNovBezGroup()

        NovTabEden(AltIm.NajdiOpcImeMaska("p-trgpat_k"), MojTabPatnik, MojTabCel)
        NovContainer(MojTabPatnik)
        NovBezGroup()

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-gr_pat"), 5, lblGrPat, txtGrPat, lblImeGrPat, 10)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-komerc"), 16, lblPat, lstPat)
        NadoluTekMe(2.5)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komerc"), 6, lblPatnik, txtPat, lblImePat, 10)

        DodPoleOpisMe("prazen", 2, lblIstTek, txtIstTek, lblOpisIstTek, 10)
        ZavrsiNovBezGroup()

        NovTabEden(AltIm.NajdiOpcImeMaska("p-gr_podg"), MojTabGrPodg, MojTabCel)
        NovContainer(MojTabGrPodg)
        NovBezGroup()
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleMe("prazen", 17, lblGrupa, lstGrupa)
        NadoluTekMe(2.5)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleMe("prazen", 17, lblPodg1, lstPodg)
        NadoluTekMe(2.5)

        ZavrsiNovBezGroup()


        ' ***************************************************** Desna Strana

        NovContainer(pnlDesen)
        NovBezGroup()
        NadoluTekMe(0.01)
        ' This is the other half of the mode switch: outside UPRAV mode, the organisational-unit
        ' group code sits above the unit list on the right panel.
        If sKojTop <> "UPRAV" Then

            DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        End If
        DodPoleMe("p-OE", 10, lblLstOE, lstOrgEd)
        NadoluTekMe(2)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)
        DodPoleMe("prazen", 10, lblTipKup1, lstTipKup)
        NadoluTekMe(2.5)

        DodPoleMe("m-region", 12, lblReg, lstReg)
        NadoluTekMe(2.5)

        DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)
        NadoluTekMe(2.5)

        ' The object list is filled only from txtSifraOd_Validated, once a customer code has been
        ' entered.
        DodPoleMe("m-obj", 20, lblSifra_Obj, lstObj)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_kto"), 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleMe("meni-komint", 6, lblSifra, txtSifraOd)
        DodPoleMeDesnoTxt(1, 6, lblSifra, txtSifraDo)
        DodPoleMe("prazen", 30, lblImeSifraOd, lblImeSifraOd)
        ZavrsiNovBezGroup()

        DefContainer()


    End Sub

    ''' <summary>
    ''' Sets the initial values once the controls are placed. The lists must be filled before
    ''' lstTipDokProd.CekirajOdLista runs, because it checks entries that already exist.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        chSite.Text = resTek.GetStrRob("p-check")
        lstOrgEd.Height = 60
        lstOrgEd.Width = 200
        lstOrgEd.PopolniLista("OrgEd")
        lstTipKup.Height = 100
        lstTipKup.Width = 200
        lstTipKup.PopolniLista("Gtipkup")
        chPoOrgEd.Text = resTek.GetStrRob("p-po_orged")
        ' The start date is set here, and txtOd_ValueChanged then clears chSite, so the form opens
        ' with a date range rather than "all dates".
        txtOd.Value = DatVre.PrvDatumGod(Now)

        grboxTekZal.Text = (UCase(grboxTekZal.Text))

        lstGradovi.Height = 100
        lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")
        ' Document types come from a stored procedure. Those named in TekParam.TipDokProd are
        ' checked by default and passed as sTipDok.
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
        lstTipDokProd.CekirajOdLista(sTipDokProd)
        lstTipDokProd.Height = 150
        lstTipDokProd.Width = 200

        lstPat.Height = 100
        lstPat.Width = 200
        lstPat.PopolniLista("Patnici")
        lblImeSifraOd.Left = lblSifra.Left

        lstObj.Height = 400
        lstObj.Visible = True
        lstReg.Height = 100
        lstReg.Width = 200
        lstReg.PopolniLista("Gregion")
        ' A default of "I" for this field; its label text comes from the "p-ist_tek" resource.
        txtIstTek.Text = "I"
        lblOpisIstTek.Text = resTek.GetStrRob("p-ist_tek")

        ' When TekParam.PodrComboPoIme contains "G" (for groups) or "P" (for subgroups), that list
        ' is filled in name-then-code form; otherwise the default form is used.
        If TekParam.PodrComboPoIme.IndexOf("G") >= 0 Then
            lstGrupa.PopolniLista("Grupi", OpstSifrovnik.KakovSifrovnikString.ImePaSifra)
        Else
            lstGrupa.PopolniLista("Grupi")
        End If

        If TekParam.PodrComboPoIme.IndexOf("P") >= 0 Then
            lstPodg.PopolniLista("Podgrupi", OpstSifrovnik.KakovSifrovnikString.ImePaSifra)
        Else
            lstPodg.PopolniLista("Podgrupi")
        End If

        lstGrupa.Height = 100
        lstPodg.Height = 100

        chKPod1.Text = resTek.GetStrRob("p-kontra")
        chKPod2.Text = resTek.GetStrRob("p-kontra")
        chKPod3.Text = resTek.GetStrRob("p-kontra")
        chKPod4.Text = resTek.GetStrRob("p-kontra")
        chKPod5.Text = resTek.GetStrRob("p-kontra")
        chKPod6.Text = resTek.GetStrRob("p-kontra")
        chKPod7.Text = resTek.GetStrRob("p-kontra")

        ' Hidden until the matching KDrugo field gets a value through Proveri, so no contra flag
        ' can be set for an empty filter.
        chKPod1.Visible = False
        chKPod2.Visible = False
        chKPod3.Visible = False
        chKPod4.Visible = False
        chKPod5.Visible = False
        chKPod6.Visible = False
        chKPod7.Visible = False

        ' The four group boxes are moved up by 25, 32, 39 and 46 pixels, each 7 pixels more than
        ' the one before, which closes the gaps between the stacked groups.
        grboxSelect.Top -= 25
        grboxTekZal.Top -= 32
        grboxDokument.Top -= 39
        grboxNar.Top -= 46
        grboxDokument.Text = (UCase(grboxDokument.Text))
        grboxNar.Text = (UCase(grboxNar.Text))

        ' In UPRAV mode the output-target box is hidden, because that branch of IzvrsiPrikaz
        ' passes the fixed "G" instead of KadeIzv.
        If sKojTop = "UPRAV" Then
            grpKadePrikazi.Visible = False
        End If
        IminjataPostavi()
    End Sub
    ''' <summary>
    ''' Gives fixed Name values to the input controls and buttons. These names are not read anywhere
    ''' else in this class.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtTZOrgEd.Name = "tTZOrgEd"
        txtTZGOrgEd.Name = "tTZGOrgEd"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtPodg.Name = "tPodg"

        txtGr.Name = "tGr"

        txtKom.Name = "tKom"
        txtLok.Name = "tLok"
        txtBrandOd.Name = "tBrandOd"
        txtTipKup.Name = "tTipKup"
        txtSifraTip.Name = "tSifraTip"
        txtSifraOd.Name = "tSifraOd"
        txtSifraDo.Name = "tSifraDo"

        txtPod1.Name = "tPod1"
        txtPod2.Name = "tPod2"
        txtPod3.Name = "tPod3"
        txtPod4.Name = "tPod4"
        txtPod5.Name = "tPod5"
        txtPod6.Name = "tPod6"
        txtPod7.Name = "tPod7"

        txtDrugo1.Name = "tDrugo1"
        txtDrugo2.Name = "tDrugo2"
        txtDrugo3.Name = "tDrugo3"
        txtDrugo4.Name = "tDrugo4"
        txtDrugo5.Name = "tDrugo5"
        txtDrugo6.Name = "tDrugo6"
        txtDrugo7.Name = "tDrugo7"

        btnEkran.Name = "bEkran"
        btnPreview.Name = "bPreview"
        btnPrint.Name = "bPrint"

        txtOd.Name = "dtOd"
        txtDo.Name = "dtDo"
        chSite.Name = "cSite"

        chPoOrgEd.Name = "cPoOrgEd"
    End Sub

    ''' <summary>
    ''' Binds four display entries to lstPodr. Each has "" as its code, so ValueMember yields an
    ''' empty string for every entry.
    ''' </summary>
    Private Sub PopolniListi()
        Dim Arr As New ArrayList
        lstPodr.Font = New System.Drawing.Font(fontTekNum, 9)
        With Arr
            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-azbucen"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-kolicina"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("sto"), ""))
        End With


        With lstPodr
            .DataSource = Arr
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    ''' <summary>
    ''' The form height is derived from ZgolemenaVisina with a factor of 2.9.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function
    ''' <summary>
    ''' After confirmation, focus goes back to the first organisational-unit field, the same one
    ''' DrugoLoad focuses.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub
    ''' <summary>
    ''' Turns the form state into the argument list of one of the two report calls. For each filter
    ''' that has both a single code field and a checked list, the text field wins when it is
    ''' non-empty, then a group code expanded to a list, and the checked list is used only as the
    ''' last resort.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim bDali As Boolean = True
        Dim ccena As KojaCena

        Dim ok1, ok2, ok, ok4, okt1, okt2, okt3, okt7, pb4 As DaNe
        Dim pb1, pb2 As String
        Dim pok2, pok3, pok4 As String
        Dim pok8 As PodreduvanjeKomerc
        Dim pok44 As String
        Dim txCountry As String
        Dim sTipDok, sTipDok2 As String
        Dim porgednar As String
        Dim porgedPatnik As String
        Dim ptekzal As String = ""
        sTipDok2 = ""
        txCountry = ""
        ' The DajCekiraniPoNovo results from the lists (document types, regions, groups,
        ' subgroups) are passed on as returned, with no further checks.
        sTipDok = lstTipDokProd.DajCekiraniPoNovo()

        porgedPatnik = ""
        porgednar = lstReg.DajCekiraniPoNovo()

        ok4 = DaNe.Ne
        pok2 = lstGrupa.DajCekiraniPoNovo()
        pok3 = lstPodg.DajCekiraniPoNovo()
        ok = DaNe.Ne
        ok1 = DaNe.Ne
        ok2 = DaNe.Ne
        okt1 = DaNe.Ne
        okt2 = DaNe.Ne
        okt3 = DaNe.Ne
        okt7 = DaNe.Ne
        ' Turns user "*" wildcards in the article-name prefix into "%". For example, "AB*C"
        ' becomes "AB%C".
        pok4 = Replace(txtImeArtDel.Text.Trim, "*", "%")

        pb4 = DaNe.Ne
        ' The price kind defaults to Krajna. optBezDDV selects SoRabat, and optBezRab selects
        ' Osnovna when optBezDDV is off. Only the UPRAV call receives ccena.
        ccena = KojaCena.Krajna
        If optBezDDV.Checked = bDali Then
            ccena = KojaCena.SoRabat
        ElseIf optBezRab.Checked = bDali Then
            ccena = KojaCena.Osnovna
        End If

        pok44 = ""
        ' Both an empty selection and the code "0" mean that no object is chosen, and both leave
        ' pok44 as "".
        If lstObj.SelektiranaSifra <> "" Then
            If lstObj.SelektiranaSifra <> "0" Then
                pok44 = lstObj.SelektiranaSifra
            End If
        End If

        Dim porged As String
        Dim prAliEla As String
        ' A single unit goes into prAliEla, with porged set to "". A group or a checked list goes
        ' into porged, with prAliEla set to "". So at most one of the two carries a value.
        If txtOrgEd.Text <> "" Then
            prAliEla = txtOrgEd.Text
            porged = ""
        ElseIf txtGOrgEd.Text <> "" And txtOrgEd.Text = "" Then
            Dim Org As New BazaGrOrg
            With Org
                If .Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, Nothing) = bDali Then
                    porged = .DajNizaOrgEd
                End If
            End With
            prAliEla = ""
        Else
            prAliEla = ""
            porged = lstOrgEd.DajCekiraniPoNovo()
        End If

        ' The stock unit follows the same single-then-group rule, but it has no list fallback. If
        ' both fields are empty, ptekzal stays "".
        If txtTZOrgEd.Text <> "" Then
            ptekzal = txtTZOrgEd.Text
        ElseIf txtTZGOrgEd.Text <> "" And txtTZOrgEd.Text = "" Then
            Dim Org As New BazaGrOrg
            With Org
                If .Podigni(txtTZGOrgEd.Text, PodigniOpcii.Postoecki, Nothing) = bDali Then
                    ptekzal = .DajNizaOrgEd
                End If
            End With
        End If

        ' A single customer type is wrapped in single quotes, for example 12 becomes '12', so it
        ' matches the quoted form that DajCekiraniSoNavodnici returns for the list.
        If txtTipKup.Text <> "" Then
            sTipDok2 = "'" & txtTipKup.Text & "'"
        Else
            sTipDok2 = lstTipKup.DajCekiraniSoNavodnici
        End If

        txCountry = lstGradovi.DajCekiraniPoNovo()

        ' When chSite is checked, both dates are sent as "". Otherwise the DatumTextBox values are
        ' converted with Convert.ToString.
        If chSite.Checked = False Then
            pb1 = Convert.ToString(txtOd.Value)
            pb2 = Convert.ToString(txtDo.Value)
        Else
            pb1 = ""
            pb2 = ""
        End If

        ' Salespeople use the same precedence: a single salesperson, then a group expanded through
        ' BazaGrPat, then the checked list.
        If txtPat.Text <> "" Then
            porgedPatnik = txtPat.Text
        ElseIf txtGrPat.Text <> "" And txtPat.Text = "" Then
            Dim Org As New BazaGrPat
            With Org
                If .Podigni(txtGrPat.Text, PodigniOpcii.Postoecki, Nothing) = bDali Then
                    porgedPatnik = .DajNizaPatnici
                End If
            End With
        Else
            porgedPatnik = lstPat.DajCekiraniPoNovo()
        End If

        ' Maps each contra checkbox to its flag: chKPod1 to ok1, chKPod2 to ok2, chKPod3 to ok,
        ' chKPod4 to okt1, chKPod5 to okt2, chKPod6 to okt3 and chKPod7 to okt7. The argument
        ' order of the calls below depends on this mapping.
        If chKPod1.Checked = bDali Then
            ok1 = DaNe.Da
        End If
        If chKPod2.Checked = bDali Then
            ok2 = DaNe.Da
        End If
        If chKPod3.Checked = bDali Then
            ok = DaNe.Da
        End If
        If chKPod4.Checked = bDali Then
            okt1 = DaNe.Da
        End If
        If chKPod5.Checked = bDali Then
            okt2 = DaNe.Da
        End If
        If chKPod6.Checked = bDali Then
            okt3 = DaNe.Da
        End If
        If chKPod7.Checked = bDali Then
            okt7 = DaNe.Da
        End If

        If chPoOrgEd.Checked = bDali Then
            pb4 = DaNe.Da
        End If

        ' Only the exact value "UPRAV" selects this branch. Any other value, including Nothing,
        ' runs TopListaSoZaliha.
        If sKojTop = "UPRAV" Then

            ' The output target is the fixed "G", and the price kind goes last. The document,
            ' order and per-unit arguments are not passed here.
            IzvKomerc.UpravSoZaliha("G", prAliEla, porged, pb1, pb2, txtArtOd.Text, txtArtDo.Text, pok4, txtSifraOd.Text, txtSifraDo.Text, txtKom.Text, pok2, pok3, txtLok.Text.Trim, txtBrandOd.Text, txtSifZbiren.Text, txtPod1.Text, txtPod2.Text, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtPod6.Text, txtPod7.Text, ok1, ok2, ok, okt1, okt2, okt3, okt7, sTipDok2, txCountry, porgednar, porgedPatnik, pok44, txtIstTek.Text, sTipDok, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, txtDrugo6.Text, txtDrugo7.Text, txtNivo.Text, ptekzal, ccena)
        Else
            ' The output target comes from KadeIzv. Compared with the UPRAV call, this one adds
            ' pok8 after the customer range, plus the document number, pb4 and order fields at the
            ' end.
            IzvKomerc.TopListaSoZaliha(KadeIzv, prAliEla, porged, pb1, pb2, txtArtOd.Text, txtArtDo.Text, pok4, txtSifraOd.Text, txtSifraDo.Text, pok8, txtKom.Text, pok2, pok3, txtLok.Text.Trim, txtBrandOd.Text, txtSifZbiren.Text, txtPod1.Text, txtPod2.Text, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtPod6.Text, txtPod7.Text, ok1, ok2, ok, okt1, okt2, okt3, okt7, sTipDok2, txCountry, porgednar, porgedPatnik, pok44, txtIstTek.Text, sTipDok, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, txtDrugo6.Text, txtDrugo7.Text, txtNivo.Text, ptekzal, txtOrgEdDok.Text, txtSifraDok.Text, txtBrDok.Text, pb4, txtOrgEdNar.Text, txtTipNar.Text, txtBrNar.Text)
        End If
    End Sub

    ''' <summary>
    ''' Typing a customer type clears the checked list, so IzvrsiPrikaz never has both sources
    ''' filled.
    ''' </summary>
    Private Sub txtTipKup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipKup.Validated
        If txtTipKup.Text <> "" Then
            lstTipKup.Decekiraj()
        End If

    End Sub

    ''' <summary>
    ''' The reverse of txtTipKup_Validated: checking any type in the list blanks the single code
    ''' field.
    ''' </summary>
    Private Sub lstTipKup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTipKup.Validated
        Dim bDali As Boolean = True
        If lstTipKup.DaliECekirano = bDali Then
            txtTipKup.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Reloads lstObj only when the customer code differs from bBeseKom. This avoids rebuilding the
    ''' list each time the field loses focus.
    ''' </summary>
    Private Sub txtSifraOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifraOd.Validated
        Dim tk As String = txtSifraOd.Text
        If bBeseKom <> tk Then
            lstObj.BrisiCelaLista()
            ' A non-empty code is copied into txtSifraDo, which narrows the customer range to that
            ' one customer, and its objects are loaded into lstObj. An empty code only leaves the
            ' list cleared.
            If tk <> "" Then
                txtSifraDo.Text = tk
                UnvKomObj.KomObjZemi(tk, lstObj)
            End If
            bBeseKom = txtSifraOd.Text
        End If
    End Sub

    ''' <summary>
    ''' A single sales unit also becomes the current-stock unit and clears both group fields and the
    ''' list. For example, entering 01 sets txtTZOrgEd to 01.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text <> "" Then
            txtTZOrgEd.Text = txtOrgEd.Text
            lstOrgEd.Decekiraj()
            txtGOrgEd.Text = ""
            txtTZGOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' The group counterpart of txtOrgEd_Validated: the group is copied to the stock group and the
    ''' single-unit fields are cleared.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text <> "" Then
            txtTZGOrgEd.Text = txtGOrgEd.Text
            lstOrgEd.Decekiraj()
            txtOrgEd.Text = ""
            txtTZOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Checking units in the list clears the single and group code fields. The stock fields keep
    ''' whatever they held.
    ''' </summary>
    Private Sub lstOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOrgEd.Validated
        Dim bDali As Boolean = True
        If lstOrgEd.DaliECekirano = bDali Then
            txtOrgEd.Text = ""
            txtGOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Within the stock group, a single unit and a group code exclude each other;
    ''' txtTZGOrgEd_Validated does the reverse.
    ''' </summary>
    Private Sub txtTZOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTZOrgEd.Validated
        If txtTZOrgEd.Text <> "" Then
            txtTZGOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtTZGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTZGOrgEd.Validated
        If txtTZGOrgEd.Text <> "" Then
            txtTZOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Both date fields share this handler: any date change turns off "all dates", so the change
    ''' takes effect.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.Checked = False
    End Sub
    ''' <summary>
    ''' The group and subgroup handlers apply the same code-or-list exclusion that is used for
    ''' customer types.
    ''' </summary>
    Private Sub txtGr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGr.Validated
        If txtGr.Text <> "" Then
            lstGrupa.Decekiraj()
        End If
    End Sub
    Private Sub lstGrupa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstGrupa.Validated
        Dim bDali As Boolean = True
        If lstGrupa.DaliECekirano = bDali Then
            txtGr.Text = ""
        End If
    End Sub

    Private Sub txtPodg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPodg.Validated
        If txtPodg.Text <> "" Then
            lstPodg.Decekiraj()
        End If
    End Sub

    Private Sub lstPodg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstPodg.Validated
        Dim bDali As Boolean = True
        If lstPodg.DaliECekirano = bDali Then
            txtPodg.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' A single salesperson clears both the salesperson list and the salesperson group.
    ''' </summary>
    Private Sub txtPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPat.Validated
        If txtPat.Text <> "" Then
            lstPat.Decekiraj()
            txtGrPat.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Checking salespeople clears both the single salesperson and the group code.
    ''' </summary>
    Private Sub lstPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstPat.Validated
        Dim bDali As Boolean = True
        If lstPat.DaliECekirano = bDali Then

            txtPat.Text = ""
            txtGrPat.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' A salesperson group clears the list and the single salesperson, which completes the
    ''' three-way exclusion.
    ''' </summary>
    Private Sub txtGrPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrPat.Validated
        If txtGrPat.Text <> "" Then
            lstPat.Decekiraj()
            txtPat.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Each KDrugo field re-runs Proveri after editing, so its contra checkbox shows only while the
    ''' field has a value.
    ''' </summary>
    Private Sub txtPod1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod1.Validated
        Proveri(txtPod1, chKPod1)
    End Sub
    Private Sub txtPod2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod2.Validated
        Proveri(txtPod2, chKPod2)
    End Sub

    Private Sub txtPod3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod3.Validated
        Proveri(txtPod3, chKPod3)
    End Sub

    Private Sub txtPod4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod4.Validated
        Proveri(txtPod4, chKPod4)
    End Sub

    Private Sub txtPod5_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod5.Validated
        Proveri(txtPod5, chKPod5)
    End Sub

    Private Sub txtPod6_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod6.Validated
        Proveri(txtPod6, chKPod6)
    End Sub

    Private Sub txtPod7_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod7.Validated
        Proveri(txtPod7, chKPod7)
    End Sub
    ''' <summary>
    ''' A value that is blank after Trim, such as "  ", hides the checkbox. The checkbox is
    ''' unchecked first, so a hidden checkbox can never leave its contra flag set in IzvrsiPrikaz.
    ''' </summary>
    Private Function Proveri(ByVal txt As TextBox, ByVal ch As OpstCheckBox) As String
        If txt.Text.Trim <> "" Then
            ch.Visible = True
        Else
            ch.CheckState = CheckState.Unchecked
            ch.Visible = False
        End If
    End Function
    ''' <summary>
    ''' The caller sets the report mode here. The value is read as stored, with no checks, and only
    ''' "UPRAV" has a special meaning.
    ''' </summary>
    Public Property KojTopList() As String
        Get
            Return sKojTop
        End Get
        Set(ByVal Value As String)
            sKojTop = Value
        End Set
    End Property
End Class
