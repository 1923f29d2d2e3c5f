Imports WTrgP.NasPanelPodgot
Imports WTrgP.MasterPrilMasPodg
Imports WTrgP.ZaednickiPodgotovki

Partial Public Class PodgVkrstProdKom
    Inherits WTrgP.PodgOpst
    ''' <summary>
    ''' One error provider is shared by every text box built with it (txtIstTek, txtKolkuMesta,
    ''' txtDrugo1 to txtDrugo7, txtDivizija); NacrtajEkran sets its ContainerControl to this form
    ''' before any field is placed.
    ''' </summary>
    Dim GreskaProv As ErrorProvider = New ErrorProvider

    Dim cPrivFilt As PrivFilt

    ''' <summary>
    ''' Read once at construction; when it is not blank, DrugoLoad copies it into txtArtDo as the
    ''' default upper bound of the article range.
    ''' </summary>
    Dim StoricMaxSifArt As String = TekParam.StoricMaxSifArt.Trim

    Dim KojaFirma As String = TekParam.KojaFirma.Trim
    ''' <summary>
    ''' Comma-separated document types from the parameters, split into an array so DrugoLoad can
    ''' pre-check them in lstTipDokProd; for example "A,B" gives {"A","B"}.
    ''' </summary>
    Dim sTipDokProd() As String = Split(TekParam.TipDokProd, ",")
    ''' <summary>
    ''' PrikVredn and MeniPC together decide whether the value item "V" appears in lstPrikazi;
    ''' PopolniLista and MojTabOsnoven_Paint test the same pair, so any change to the rule must be
    ''' made in both places or the restored check indexes shift.
    ''' </summary>
    Dim PrikVredn As String = Zemi.PrikVredn
    Dim MeniPC As String = Zemi.MeniOznPC
    ''' <summary>
    ''' When this parameter is "D", NacrtajEkran adds chPocnuvaSo and txtKolkuMesta to the filters
    ''' tab; otherwise neither control is placed and PoPocetok keeps its default.
    ''' </summary>
    Dim PocnuvaSo As String = TekParam.ZemiStr("PodgPocnuvaSo").Trim

    ''' <summary>
    ''' Each tab page is one page of MojTabCel; MojTabOsnoven and MojTabParalBaza are declared
    ''' WithEvents because their Leave and Paint handlers save and restore checked list items.
    ''' </summary>
    Dim WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Dim WithEvents MojTabVtor As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Dim WithEvents MojTabPodelba As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Dim WithEvents MojTabPodArt As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Dim WithEvents MojTabDok As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Dim WithEvents MojTabPat As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Dim WithEvents MojTabBrAkt As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Dim WithEvents MojTabParalBaza As New OpstEdenTabPage("", TipoviEkrani.Podg)

    Dim lblOrgEd As New Label
    Dim lblImeOrgEd As New Label
    ''' <summary>
    ''' Org unit can come from this single code, from a group code in txtGOrgEd, or from checks in
    ''' lstOrgEd; the Validated handlers clear the other two, and IzvrsiPrikaz tries them in that
    ''' same order.
    ''' </summary>
    Dim WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)

    Dim lblGOrgEd As New Label
    Dim lblGImeOrgEd As New Label
    Dim WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)

    Dim lblLstOE As New Label
    Dim WithEvents lstOrgEd As New OpstChkListBox

    Dim lblPat As New Label
    Dim lblImePat As New Label
    ''' <summary>
    ''' Salesperson follows the same three-way rule as the org unit: a single code here, a group in
    ''' txtGrPat, or checks in lstPat, with each Validated handler clearing the other two.
    ''' </summary>
    Dim WithEvents txtPat As New TugaSifra("Patnici", 3, lblImePat, Nothing)
    Dim lblLstPat As New Label
    Dim WithEvents lstPat As New OpstChkListBox
    Dim lblIstTek As New Label
    ''' <summary>
    ''' Accepts one character from "TI"; DrugoLoad puts "I" in it, and its text goes to the report
    ''' unchanged.
    ''' </summary>
    Dim WithEvents txtIstTek As New StrTextBox(1, "TI", False, GreskaProv)
    Dim lblOpisIstTek As New Label

    Dim lblGrPat As New Label
    Dim lblImeGrPat As New Label
    Dim WithEvents txtGrPat As New TugaSifra("GrPat", 6, lblImeGrPat, Nothing)

    Dim lblGradovi As New Label
    ''' <summary>
    ''' Despite the name of the variable that later reads it (GrPat), this list holds cities and is
    ''' filled from "Grad".
    ''' </summary>
    Dim lstGradovi As New OpstChkListBox

    Dim lblOd As New Label
    ''' <summary>
    ''' Changing either date unchecks chSite through txtOd_ValueChanged, so editing the range makes
    ''' it take effect.
    ''' </summary>
    Dim WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim lblDo As New Label
    Dim WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    ''' <summary>
    ''' When checked, IzvrsiPrikaz leaves datOd and datDo empty instead of sending the two dates.
    ''' </summary>
    Dim chSite As New OpstCheckBox
    Dim lblch As New Label
    ''' <summary>
    ''' When checked, KojDatum becomes "V" instead of "D".
    ''' </summary>
    Dim chDatVnes As New OpstCheckBox

    Dim lblTipKup As New Label
    Dim WithEvents lstTipKup As New OpstChkListBox

    Dim lblSifTip As New Label
    Dim WithEvents lstSifTip As New OpstTugaComboBox("TipKomint", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    Dim lblVidProdObj As New Label
    Dim WithEvents lstVidProdObj As New OpstTugaComboBox("VidProdObj", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)

    ''' <summary>
    ''' optKup and optObj are only drawn in "VKRIT" mode; only optObj matters, turning KomintOb into
    ''' KomintObjekt.Objekt.
    ''' </summary>
    Dim optKup As New OpstRadioButton
    Dim optObj As New OpstRadioButton
    Dim lblKupObj As New Label

    Dim lblPodr As New Label
    ''' <summary>
    ''' Holds two items whose codes are both empty, so the chosen ordering is read from the list
    ''' position, not from a value.
    ''' </summary>
    Dim WithEvents lstPodr As New OpstListBox

    Dim lblArt As New Label
    Dim lblImeArt As New Label
    Dim WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Dim lblArtDo As New Label
    Dim lblImeArtDo As New Label
    Dim WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)

    Dim lblKom As New Label
    Dim lblImeKom As New Label
    Dim WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)


    Dim lblGr As New Label
    Dim lblImeGr As New Label
    Dim WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)

    Dim lblPodg As New Label
    Dim lblImePodg As New Label
    Dim WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)

    Dim lblLok As New Label
    Dim WithEvents txtLok As New OpstTextBox

    Dim lblSifra As New Label
    Dim lblImeSifra As New Label
    Dim lblImeSifraOd As New Label

    ''' <summary>
    ''' Customer code range sent as two separate bounds; txtSifraDo writes its looked-up name into
    ''' lblImeSifra and txtSifraOd into lblImeSifraOd.
    ''' </summary>
    Dim WithEvents txtSifraOd As New TugaSifra("Komint", 6, lblImeSifraOd, Nothing)
    Dim WithEvents txtSifraDo As New TugaSifra("Komint", 6, lblImeSifra, Nothing)

    Dim lblBrands As New Label
    Dim lblImeBrand As New Label
    Dim WithEvents txtBrandOd As New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)

    Dim lblRazbij As New Label
    Dim chRazbij As New OpstCheckBox

    Dim lblSvrtiGi As New Label
    Dim WithEvents chSvrtiGi As New OpstCheckBox

    Dim lblPod1 As New Label
    Dim lblImePod1 As New Label
    ''' <summary>
    ''' Each of txtPod1 to txtPod7 filters by one partition code; its Validated handler shows the
    ''' matching chKPod checkbox only while the box has text.
    ''' </summary>
    Dim WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)


    Dim lblPod2 As New Label
    Dim lblImePod2 As New Label
    Dim WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)

    Dim lblPod3 As New Label
    Dim lblImePod3 As New Label
    Dim WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)

    Dim lblPod4 As New Label
    Dim lblImePod4 As New Label
    Dim WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)

    Dim lblPod5 As New Label
    Dim lblImePod5 As New Label
    Dim WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)

    Dim lblPod6 As New Label
    Dim lblImePod6 As New Label
    Dim WithEvents txtPod6 As New TugaSifra("KDrugo6", 4, lblImePod6, Nothing, True)


    Dim lblPod7 As New Label
    Dim lblImePod7 As New Label
    Dim WithEvents txtPod7 As New TugaSifra("KDrugo7", 4, lblImePod7, Nothing, True)


    Dim lblChPod1 As New Label
    ''' <summary>
    ''' chKPod1 to chKPod7 start hidden and unchecked; a checked box turns the matching Pod1 to Pod7
    ''' argument into DaNe.Da.
    ''' </summary>
    Dim WithEvents chKPod1 As New OpstCheckBox

    Dim lblChPod2 As New Label
    Dim WithEvents chKPod2 As New OpstCheckBox

    Dim lblChPod3 As New Label
    Dim WithEvents chKPod3 As New OpstCheckBox

    Dim lblChPod4 As New Label
    Dim WithEvents chKPod4 As New OpstCheckBox

    Dim lblChPod5 As New Label
    Dim WithEvents chKPod5 As New OpstCheckBox

    Dim lblChPod6 As New Label
    Dim WithEvents chKPod6 As New OpstCheckBox

    Dim lblChPod7 As New Label
    Dim WithEvents chKPod7 As New OpstCheckBox

    Dim lblNivo As New Label
    Dim lblImeNivo As New Label
    Dim WithEvents txtNivo As New TugaSifra("Nivo", 6, lblImeNivo, True, Nothing)

    Dim lblReg As New Label
    Dim lstReg As New OpstChkListBox
    Dim lblTipDokProd As New Label
    Dim lstTipDokProd As New OpstChkListBox

    Dim optSoDDV As New OpstRadioButton
    Dim optBezDDV As New OpstRadioButton
    Dim optBezRab As New OpstRadioButton
    Dim optNPS As New OpstRadioButton

    ''' <summary>
    ''' optLevo* buttons supply the row code in "VKRIT" mode; in the other modes only the
    ''' article-side optLevo buttons (further down) and optLevoPatnikT/I are drawn.
    ''' </summary>
    Dim optLevoKD1 As New OpstRadioButton
    Dim optLevoKD2 As New OpstRadioButton
    Dim optLevoKD3 As New OpstRadioButton
    Dim optLevoKD4 As New OpstRadioButton
    Dim optLevoKD5 As New OpstRadioButton
    Dim optLevoKD6 As New OpstRadioButton
    Dim optLevoKD7 As New OpstRadioButton
    Dim optLevoGR As New OpstRadioButton
    Dim optLevoRE As New OpstRadioButton
    Dim optLevoTipKup As New OpstRadioButton
    Dim optLevoNivo As New OpstRadioButton
    Dim optLevoPatnikI As New OpstRadioButton
    Dim optLevoPatnikT As New OpstRadioButton
    Dim optLevoKomint As New OpstRadioButton
    Dim optLevoTipKomint As New OpstRadioButton
    Dim optLevoVidProdObj As New OpstRadioButton
    Dim WithEvents optLevoOE As New OpstRadioButton
    Dim optLevoMes As New OpstRadioButton
    Dim optLevoTipDok As New OpstRadioButton

    ''' <summary>
    ''' In "VKRIT" mode these buttons fill the column group; in "OKRIT" mode NacrtajEkran places
    ''' them in grboxLevo, which is captioned as columns, so they always feed SledniPati.
    ''' </summary>
    Dim optDesnoKD1 As New OpstRadioButton
    Dim optDesnoKD2 As New OpstRadioButton
    Dim optDesnoKD3 As New OpstRadioButton
    Dim optDesnoKD4 As New OpstRadioButton
    Dim optDesnoKD5 As New OpstRadioButton
    Dim optDesnoKD6 As New OpstRadioButton
    Dim optDesnoKD7 As New OpstRadioButton
    Dim optDesnoGR As New OpstRadioButton
    Dim optDesnoRE As New OpstRadioButton
    Dim optDesnoTipKup As New OpstRadioButton
    Dim optDesnoNivo As New OpstRadioButton
    Dim optDesnoKomint As New OpstRadioButton
    Dim optDesnoObj As New OpstRadioButton
    Dim optDesnoPatnikI As New OpstRadioButton
    Dim optDesnoPatnikT As New OpstRadioButton
    Dim optDesnoTipKomint As New OpstRadioButton
    Dim optDesnoVidProdObj As New OpstRadioButton
    Dim WithEvents optDesnoOE As New OpstRadioButton

    Dim optDesnoMes As New OpstRadioButton
    Dim optDesnoTipDok As New OpstRadioButton
    '********************************
    Dim optStil As New OpstRadioButton
    ''' <summary>
    ''' Row options used by "OKRIT" and "AKRIT"; each maps to a two-letter PrviPati code (AR, GR,
    ''' PG, D1 to D7, BR, KT, ME, KH, DI, SL).
    ''' </summary>
    Dim WithEvents optArt As New OpstRadioButton
    Dim optGrupa As New OpstRadioButton
    Dim optPodg As New OpstRadioButton
    Dim optPod1 As New OpstRadioButton
    Dim optPod2 As New OpstRadioButton
    Dim optPod3 As New OpstRadioButton
    Dim optPod4 As New OpstRadioButton
    Dim optPod5 As New OpstRadioButton
    Dim optPod6 As New OpstRadioButton
    Dim optPod7 As New OpstRadioButton
    Dim optBrand As New OpstRadioButton
    Dim WithEvents optDob As New OpstRadioButton

    Dim optMesec As New OpstRadioButton
    Dim optKatHier As New OpstRadioButton
    Dim optDiv As New OpstRadioButton


    ''' <summary>
    ''' Column options for "AKRIT" mode, mapping to the same two-letter codes as the row options, so
    ''' choosing the same dimension twice is rejected in IzvrsiPrikaz.
    ''' </summary>
    Dim WithEvents optLevoArt As New OpstRadioButton
    ''' <summary>
    ''' Shown only in "AKRIT" mode while chSvrtiGi and optLevoArt are both checked; it sets
    ''' BrendPrik.
    ''' </summary>
    Dim WithEvents chLevoPrikBrend As New OpstCheckBox
    Dim optLevoGrupa As New OpstRadioButton
    Dim optLevoPodg As New OpstRadioButton
    Dim optLevoPod1 As New OpstRadioButton
    Dim optLevoPod2 As New OpstRadioButton
    Dim optLevoPod3 As New OpstRadioButton
    Dim optLevoPod4 As New OpstRadioButton
    Dim optLevoPod5 As New OpstRadioButton
    Dim optLevoPod6 As New OpstRadioButton
    Dim optLevoPod7 As New OpstRadioButton

    Dim optLevoBrand As New OpstRadioButton

    Dim WithEvents optLevoDob As New OpstRadioButton
    Dim optLevoMesec As New OpstRadioButton
    Dim optLevoKatHier As New OpstRadioButton
    Dim optLevoDiv As New OpstRadioButton
    ''' <summary>
    ''' Comma-separated codes of the checked display items, for example "K,V,N"; filled on leaving
    ''' the main tab and in IzvrsiPrikaz, and read back in the tab's Paint handler.
    ''' </summary>
    Dim KoiPrik As String

    Dim lblPrikazi As New Label
    Dim lstPrikazi As New OpstChkListBox

    ''' <summary>
    ''' chNeKolona and chNeRed exclude each other; either one hides and clears the parallel-database
    ''' list and unchecks chNeKomint and chNeArtikal.
    ''' </summary>
    Dim WithEvents chNeKolona As New OpstCheckBox
    Dim WithEvents chNeRed As New OpstCheckBox

    Dim grboxNeRaspr As New GroupBox

    ''' <summary>
    ''' chSkraten and chProsiren exclude each other; either sets SamoBrAkt and also lets
    ''' IzvrsiPrikaz run with 0 or more than 3 display items checked.
    ''' </summary>
    Dim WithEvents chSkraten As New OpstCheckBox
    Dim WithEvents chProsiren As New OpstCheckBox
    Dim WithEvents chNeKomint As New OpstCheckBox
    Dim WithEvents chNeArtikal As New OpstCheckBox

    ''' <summary>
    ''' Visible only while optDob is checked, and IzvrsiPrikaz reads it into KoiIzbDob only in that
    ''' case.
    ''' </summary>
    Dim txtKoiDob As New OpstTextBox

    Dim lblImeDr1 As New Label
    Dim lblImeDr2 As New Label
    Dim lblImeDr3 As New Label
    Dim lblImeDr4 As New Label
    Dim lblImeDr5 As New Label
    Dim lblImeDr6 As New Label
    Dim lblImeDr7 As New Label

    Dim lblDr1 As New Label
    Dim lblDr2 As New Label
    Dim lblDr3 As New Label
    Dim lblDr4 As New Label
    Dim lblDr5 As New Label
    Dim lblDr6 As New Label
    Dim lblDr7 As New Label

    Dim WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Dim WithEvents txtDrugo2 As New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Dim WithEvents txtDrugo3 As New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Dim WithEvents txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Dim WithEvents txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
    Dim WithEvents txtDrugo6 As New TugaSifra("Drugo6", 4, lblImeDr6, GreskaProv, True)
    Dim WithEvents txtDrugo7 As New TugaSifra("Drugo7", 4, lblImeDr7, GreskaProv, True)

    Dim grboxKupObj As New GroupBox
    Dim grboxDesno As New GroupBox
    Dim grboxLevo As New GroupBox
    Dim grboxKoiCeni As New GroupBox
    Dim grboxSelect As New GroupBox
    Dim grboxPodKom As New GroupBox
    Dim grboxPrik As New GroupBox
    Dim grboxPat As New GroupBox
    Dim grboxPodArt As New GroupBox

    Dim lblPrikAltIme As New Label
    Dim WithEvents chPrikAltIme As New OpstCheckBox

    Dim lblKolkuMesta As New Label
    ''' <summary>
    ''' Accepts one digit from 2 to 6; DrugoLoad sets "6", and the value is sent only when
    ''' chPocnuvaSo is checked.
    ''' </summary>
    Dim WithEvents txtKolkuMesta As New StrTextBox(1, "23456", False, GreskaProv)
    Dim lblOpisKolkuMesta As New Label
    Dim lblPocnuvaSo As New Label
    Dim WithEvents chPocnuvaSo As New OpstCheckBox

    Dim ZapamtiCek() As String

    ''' <summary>
    ''' Comma-separated indexes (not values) of checked parallel-database items, for example "0,2",
    ''' used by MojTabParalBaza_Paint to re-check them.
    ''' </summary>
    Dim KoiPrikP As String = ""
    Dim lblDivizija, lblImeDivizija, lblFirParal As New Label
    ''' <summary>
    ''' Four parallel arrays filled together by DajFirParal; the same index in each describes one
    ''' database entry.
    ''' </summary>
    Dim BaziParal(), FirmiParal(), DaliKup(), DaliArt() As String
    Dim WithEvents txtDivizija As New TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)
    Dim WithEvents lstFirParal As New OpstChkListBox
    Dim sKojIzv As String
    ''' <summary>
    ''' When "D", DodajPanelGrKupArt adds a panel with two buttons that open the grouping pop-ups.
    ''' </summary>
    Dim PrikGrKup As String = TekParam.ZemiStr("PrikgrKup").Trim
    ''' <summary>
    ''' Set only when wPopUpKomint raises VratiPodatoci; if the pop-up is never used, IzvrsiPrikaz
    ''' passes it unassigned.
    ''' </summary>
    Dim GrKupObj As String
    Dim lblGrKup As New Label
    Dim WithEvents btnGrKup As New Button
    Dim WithEvents wPopUpKomint As New NasPanelPopUpGrKomObj(5, 100, Nothing, Nothing, True, "M")

    ''' <summary>
    ''' Filled the same way from wPopUpArt; unassigned until that pop-up returns data.
    ''' </summary>
    Dim GrArt As String
    Dim lblGrArt As New Label
    Dim WithEvents btnGrArt As New Button
    Dim WithEvents wPopUpArt As New NasPanelPopUpGrArt(5, 100, Nothing, Nothing, True)

    Dim lblSifZbiren As New Label
    Dim lblImeSifZbiren As New Label
    Dim WithEvents txtSifZbiren As New TugaSifra("DrgPodel1", 4, lblImeSifZbiren, Nothing, True)
    Dim pnlGrArtKup As New Panel

    Dim lblDajFinOdobr As New Label
    Dim chDajFinOdobr As New OpstCheckBox

    Dim lblSporProdOdob As New Label
    ''' <summary>
    ''' This box and chSporProdOdobVk exclude each other; either one sets OnoKojCek ("K" or "V") and
    ''' skips the display-count check in IzvrsiPrikaz.
    ''' </summary>
    Dim WithEvents chSporProdOdob As New OpstCheckBox

    Dim lblSporProdOdobVk As New Label
    Dim WithEvents chSporProdOdobVk As New OpstCheckBox


    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
    End Function

    ''' <summary>
    ''' Joins the user name, the mode and a fixed suffix, so the internal name differs per user and
    ''' per mode; for user "U1" in "OKRIT" mode it gives "U1OKRITVkrstProd".
    ''' </summary>
    Protected Overrides Function ImeInterno() As String
        Return modPrv.ImeNaUserot & sKojIzv & "VkrstProd"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        ' "OKRIT" mode gets a narrower tab area (390 instead of 408) next to its extra
        ' not-distributed group.
        If sKojIzv = "OKRIT" Then
            NovTabCelFixSir(MojTabCel, 390, 421, 0)
        Else
            NovTabCelFixSir(MojTabCel, 408, 421, 0)
        End If

        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)

        NovGroup(grboxSelect, MojTabOsnoven, "prazen")
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

        DodPole("m-datdok", 8, lblOd, txtOd)
        DodPoleDesnoTxt(1, 8, lblOd, txtDo)

        ' chSite and chDatVnes share one row; DrugoLoad later aligns chDatVnes with txtDo.
        DodPole("prazen", 9, lblch, chSite)
        DodPoleDesnoTxt(1, 9, lblch, chDatVnes)

        ZavrsiGroup(390)

        NovGroup(grboxPrik, MojTabOsnoven, "prazen")
        DodPole("p-prik", 16, lblPrikazi, lstPrikazi)

        ' Moves the layout cursor down past the tall lstPrikazi list so chSvrtiGi does not overlap
        ' it.
        NadoluTekMe(2.4)

        DodPole("prazen", 16, lblOd, chSvrtiGi)
        If sKojIzv = "OKRIT" Then
            DodPole("prazen", 16, lblPrikAltIme, chPrikAltIme)
        End If
        ZavrsiGroup(390)


        NovGroupRadio(grboxKoiCeni, MojTabOsnoven, "meni-cena")

        DodPoleRadio("mp-So_danok", optSoDDV)
        DodPoleRadio("p-bez_ddv", optBezDDV)
        DodPoleRadio("p-bez_rab", optBezRab)
        DodPoleRadio("p-nps", optNPS)

        ZavrsiGroupRadio(190)

        ' Partitions tab: each partition code box is followed by its hidden companion checkbox.
        NovTabEden("p-pod_kom", MojTabPodelba, MojTabCel)
        NovContainer(MojTabPodelba)
        NovBezGroup()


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
        NovGroup(grboxPodArt, MojTabPodArt, "prazen")
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art6"), 4, lblDr6, txtDrugo6, lblImeDr6, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art7"), 4, lblDr7, txtDrugo7, lblImeDr7, 15)

        DodPoleOpis("zbbrand", 6, lblSifZbiren, txtSifZbiren, lblImeSifZbiren, 10)
        ZavrsiGroup(390)

        NovTabEden("p-dr_filtri", MojTabVtor, MojTabCel)
        NovContainer(MojTabVtor)
        NovBezGroup()
        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
        DodPoleOpisMe("m-nivo", 6, lblNivo, txtNivo, lblImeNivo, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_kto"), 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        ' The digit-count field is drawn only together with chPocnuvaSo, so both exist on screen
        ' only when PocnuvaSo is "D".
        If PocnuvaSo = "D" Then
            DodPoleMe("prazen", 10, lblPocnuvaSo, chPocnuvaSo)
        End If
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        If PocnuvaSo = "D" Then
            DodPoleOpisMe("p-grp_po", 2, lblKolkuMesta, txtKolkuMesta, lblOpisKolkuMesta, 10)
        End If
        DodPoleMe("Lokacija", 10, lblLok, txtLok)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 10, lblTipKup, lstTipKup)
        ZavrsiNovBezGroup()
        ' The buyer/object choice is drawn only in "VKRIT" mode; in the other modes optObj is
        ' never shown and KomintOb stays Komintent.
        If sKojIzv = "VKRIT" Then
            NovGroupRadio(grboxKupObj, MojTabVtor, "prazen")
            DodPoleRadio("m-kupuvac", optKup)
            DodPoleRadio("m-obj", optObj)
            ZavrsiGroupRadio(150)
        End If

        NovTabEden("p-dr_filtri", MojTabDok, MojTabCel)
        NovContainer(MojTabDok)
        NovBezGroup()

        DodPoleMe("meni-TD", 16, lblTipDokProd, lstTipDokProd)
        NadoluTekMe(4.6)

        DodPoleMe("m-region", 12, lblReg, lstReg)
        NadoluTekMe(1.2)

        DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)
        NadoluTekMe(1.2)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-TipKom"), 18, lblSifTip, lstSifTip)
        DodPoleMe(AltIm.NajdiOpcImeMaska("m-vidprodobj"), 18, lblVidProdObj, lstVidProdObj)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)
        DodPoleMe("prazno", 25, lblDajFinOdobr, chDajFinOdobr)

        ZavrsiNovBezGroup()

        NovTabEden(AltIm.NajdiOpcImeMaska("p-trgpat_k"), MojTabPat, MojTabCel)
        NovContainer(MojTabPat)


        NovGroup(grboxPat, MojTabPat, "prazen")
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-gr_pat"), 5, lblGrPat, txtGrPat, lblImeGrPat, 10)

        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-komerc"), 5, lblPat, txtPat, lblImePat, 10)
        DodPoleOpis("prazen", 2, lblIstTek, txtIstTek, lblOpisIstTek, 10)
        DodPole("p-po_izbor", 10, lblLstPat, lstPat)
        NadoluTekMe(3)
        ZavrsiGroup(390)
        ' "OKRIT" mode gets all four not-distributed options, "VKRIT" only the customer one, and
        ' "AKRIT" none; the unchecked chNeRed and chNeKolona then leave NeRaspr as Ne.
        If sKojIzv = "OKRIT" Then

            NovGroupCheckBox(grboxNeRaspr, pnlLev, "p-prik")
            DodPoleCheckBox("p-nerasp_red", chNeRed) '1
            DodPoleCheckBox("p-nerasp_kol", chNeKolona) '2

            DodPoleCheckBox("p-nerasp_kom", chNeKomint) '3
            DodPoleCheckBox("p-nerasp_art", chNeArtikal) '4

            ZavrsiGroupCheckBox(190)

        ElseIf sKojIzv = "VKRIT" Then
            NovGroupCheckBox(grboxNeRaspr, pnlLev, "p-prik")

            DodPoleCheckBox("p-nerasp_kom", chNeKomint)

            ZavrsiGroupCheckBox(190)
        End If

        ' The tab with chSkraten and chProsiren exists only in "VKRIT" mode, so in the other modes
        ' SamoBrAkt always stays Ne.
        If sKojIzv = "VKRIT" Then
            NovTabEden("p-br_aktkom", MojTabBrAkt, MojTabCel)
            NovContainer(MojTabBrAkt)
            NovBezGroup()
            DodPoleMe("prazen", 15, lblRazbij, chSkraten)
            DodPoleMe("prazen", 15, lblRazbij, chProsiren)
            ZavrsiNovBezGroup()

        End If

        NovTabEden("p-par_baza", MojTabParalBaza, MojTabCel)
        NovContainer(MojTabParalBaza)
        NovBezGroup()
        DodPoleMe("p-par_baza", 15, lblFirParal, lstFirParal)

        ' The grouping panel is attached straight to MojTabOsnoven by DodajPanelGrKupArt, not to
        ' the current container.
        DodajPanelGrKupArt()
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        ' First radio group: rows from the optLevo set in "VKRIT", columns from the article-side
        ' optLevo set in "AKRIT", and otherwise ("OKRIT") columns from the optDesno set plus
        ' optLevoPatnikT/I and optLevoMesec, which is why IzvrsiPrikaz reads those three for the
        ' column code in that mode.
        If sKojIzv = "VKRIT" Then
            NovGroupRadio(grboxLevo, pnlDesen, "p-red")
            DodPoleRadio(AltIm.NajdiOpcImeMaska("meni-kdr1"), optLevoKD1)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("meni-kdr2"), optLevoKD2)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("meni-kdr3"), optLevoKD3)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("podelba4"), optLevoKD4)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("podelba5"), optLevoKD5)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("podelba6"), optLevoKD6)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("podelba7"), optLevoKD7)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-grad"), optLevoGR)
            DodPoleRadio("m-region", optLevoRE)
            DodPoleRadio("prazen", optLevoTipKup)
            DodPoleRadio("m-nivo", optLevoNivo)
            DodPoleRadio("meni-OE", optLevoOE)
            DodPoleRadio("komint", optLevoKomint)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-komerc"), optLevoPatnikT)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-komerc"), optLevoPatnikI)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-TipKom"), optLevoTipKomint)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("m-vidprodobj"), optLevoVidProdObj)
            DodPoleRadio("p-mesec", optLevoMes)
            DodPoleRadio("m-TipDok", optLevoTipDok)
            ZavrsiGroupRadio(190)
        ElseIf sKojIzv = "AKRIT" Then
            NovGroupRadio(grboxLevo, pnlDesen, "p-kolona")
            DodPoleRadio("p-art", optLevoArt)
            DodPoleCheckBox(AltIm.NajdiOpcImeMaska("brand"), chLevoPrikBrend)
            DodPoleRadio("meni-gr", optLevoGrupa)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("meni-podgr"), optLevoPodg)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod_art1"), optLevoPod1)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod_art2"), optLevoPod2)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod_art3"), optLevoPod3)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod_art4"), optLevoPod4)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod_art5"), optLevoPod5)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod_art6"), optLevoPod6)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod_art7"), optLevoPod7)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("brand"), optLevoBrand)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("m-dobavuvac"), optLevoDob)
            DodPoleRadio("m-SifKatHier", optLevoKatHier)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-divizija"), optLevoDiv)
            ZavrsiGroupRadio(190)

        Else
            NovGroupRadio(grboxLevo, pnlDesen, "p-kolona")
            DodPoleRadio(AltIm.NajdiOpcImeMaska("meni-kdr1"), optDesnoKD1)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("meni-kdr2"), optDesnoKD2)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("meni-kdr3"), optDesnoKD3)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("podelba4"), optDesnoKD4)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("podelba5"), optDesnoKD5)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("podelba6"), optDesnoKD6)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("podelba7"), optDesnoKD7)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-grad"), optDesnoGR)
            DodPoleRadio("m-region", optDesnoRE)
            DodPoleRadio("prazen", optDesnoTipKup)
            DodPoleRadio("m-nivo", optDesnoNivo)
            DodPoleRadio("meni-OE", optDesnoOE)
            DodPoleRadio("komint", optDesnoKomint)
            DodPoleRadio("m-obj", optDesnoObj)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-komerc"), optLevoPatnikT)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-komerc"), optLevoPatnikI)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-TipKom"), optDesnoTipKomint)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("m-vidprodobj"), optDesnoVidProdObj)
            DodPoleRadio("p-mesec", optLevoMesec)
            DodPoleRadio("m-TipDok", optDesnoTipDok)
            ZavrsiGroupRadio(190)
        End If

        ' Shared block for all modes: org-unit list, ordering list, split option and customer
        ' range.
        NovBezGroup()
        If sKojIzv = "AKRIT" Then
            NadoluTekMe(0.5)
        End If
        DodPoleMe("p-OE", 10, lblLstOE, lstOrgEd)
        If sKojIzv = "OKRIT" Then
            DodPoleMeDesnoTxt(1, 17, lblLstOE, txtKoiDob)
        End If
        NadoluTekMe(1.3)
        DodPoleMe("p-podr", 12, lblPodr, lstPodr)
        DodPoleMe("prazen", 15, lblRazbij, chRazbij)

        DodPoleMe("meni-komint", 6, lblSifra, txtSifraOd)
        DodPoleMeDesnoTxt(1, 6, lblSifra, txtSifraDo)
        DodPoleMe("prazen", 30, lblImeSifraOd, lblImeSifraOd)
        ZavrsiNovBezGroup()

        ' Second radio group: columns from the optDesno set in "VKRIT", rows from the article-side
        ' options in every other mode; chSvrtiGi swaps the two captions later.
        If sKojIzv = "VKRIT" Then

            NovGroupRadio(grboxDesno, pnlDesen, "p-kolona")
            DodPoleRadio(AltIm.NajdiOpcImeMaska("meni-kdr1"), optDesnoKD1)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("meni-kdr2"), optDesnoKD2)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("meni-kdr3"), optDesnoKD3)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("podelba4"), optDesnoKD4)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("podelba5"), optDesnoKD5)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("podelba6"), optDesnoKD6)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("podelba7"), optDesnoKD7)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-grad"), optDesnoGR)
            DodPoleRadio("m-region", optDesnoRE)
            DodPoleRadio("prazen", optDesnoTipKup)
            DodPoleRadio("m-nivo", optDesnoNivo)
            DodPoleRadio("meni-OE", optDesnoOE)
            DodPoleRadio("komint", optDesnoKomint)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-komerc"), optDesnoPatnikT)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-komerc"), optDesnoPatnikI)

            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-TipKom"), optDesnoTipKomint)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("m-vidprodobj"), optDesnoVidProdObj)
            DodPoleRadio("p-mesec", optDesnoMes)
            DodPoleRadio("m-TipDok", optDesnoTipDok)
            ZavrsiGroupRadio(190)
        Else
            NovGroupRadio(grboxDesno, pnlDesen, "p-red")
            DodPoleRadio("p-art", optArt)
            DodPoleRadio("meni-gr", optGrupa)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("meni-podgr"), optPodg)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod_art1"), optPod1)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod_art2"), optPod2)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod_art3"), optPod3)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod_art4"), optPod4)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod_art5"), optPod5)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod_art6"), optPod6)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod_art7"), optPod7)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("brand"), optBrand)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("m-dobavuvac"), optDob)
            DodPoleRadio("p-mesec", optMesec)
            DodPoleRadio("m-SifKatHier", optKatHier)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-divizija"), optDiv)
            If TekParam.DaliStil = "D" Then
                DodPoleRadio("p-stil", optStil)
            End If

            ZavrsiGroupRadio(190)
        End If
        If sKojIzv = "OKRIT" Then
            DodPoleMe("prazen", 15, lblSporProdOdob, chSporProdOdob)
            DodPoleMe("prazen", 17, lblSporProdOdobVk, chSporProdOdobVk)
        End If

        DefContainer()

    End Sub

    ''' <summary>
    ''' Adds the two grouping buttons only when PrikGrKup is "D"; the panel size and position differ
    ''' slightly for "OKRIT" mode, and DrugoLoad later overwrites the colour set here.
    ''' </summary>
    Private Sub DodajPanelGrKupArt()
        If PrikGrKup = "D" Then
            btnGrArt.Size = New Size(80, 35)
            btnGrArt.Location = New Point(4, 40)
            btnGrArt.Text = modPrv.resTek.GetStrRob("m-grart")

            btnGrKup.Size = New Size(80, 33)
            btnGrKup.Location = New Point(3, 5)
            btnGrKup.Text = modPrv.resTek.GetStrRob("p-gr_Diviz")

            If KojIzv = "OKRIT" Then
                With pnlGrArtKup
                    .Size = New Size(130, 70)
                    .Location = New Point(215, 280)
                    .Controls.AddRange(New Control() {btnGrArt, btnGrKup})
                    .BackColor = Color.FromArgb(214, 214, 231)
                End With
            Else
                With pnlGrArtKup
                    .Size = New Size(130, 73)
                    .Location = New Point(210, 280)
                    .Controls.AddRange(New Control() {btnGrArt, btnGrKup})
                    .BackColor = Color.FromArgb(214, 214, 231)
                End With
            End If

            MojTabOsnoven.Controls.AddRange(New Control() {pnlGrArtKup})

        End If
    End Sub

    ''' <summary>
    ''' Runs after NacrtajEkran; fills lists, sets defaults and fixes positions that depend on sizes
    ''' the layout produced.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Dim vPomoc As Integer
        Dim AlArBazParl As ArrayList
        Dim DaliPokazhi As Boolean

        Me.ActiveControl = txtOrgEd
        ' A fixed org unit for reports makes both org-unit boxes read-only with that code filled
        ' in; otherwise the default org unit is suggested.
        If Not Zemi.OgraniciSamoNaOrgedIzv = "" Then
            txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedIzv
            txtOrgEd.ReadOnly = True
            txtGOrgEd.ReadOnly = True

        Else
            txtOrgEd.Text = Konv.ObjVoStr(TekParam.DefOrg)
        End If


        ' Default axes are partition 1 in rows and partition 1 in columns; in "VKRIT" mode
        ' IzvrsiPrikaz rejects that pair until one side is changed.
        optLevoKD1.Checked = True
        optDesnoKD1.Checked = True

        optSoDDV.Checked = True
        optKup.Checked = True

        ' The period starts on the first day of the current year.
        txtOd.Value = DatVre.PrvDatumGod(Now)

        chSite.Text = modPrv.resTek.GetStrRob("p-check")


        If KojaFirma <> "CALNOREL" Then
            txtOd.Value = DatVre.PrvDatumGod(Now)
        End If


        ' The ordering list has to be filled before its first item can be selected.
        PopolniListi()
        lstPodr.SetSelected(0, True)

        With lstOrgEd
            .Height = 60
            .Width = 200
            .PopolniLista("OrgEd")
        End With
        With lstPat
            .Height = 120
            .Width = 200
            .PopolniLista("Patnici")
        End With
        ' For one KojaFirma value the split option starts checked.
        If KojaFirma = "WELBEVIO" Then
            chRazbij.CheckState = CheckState.Checked
        End If
        chRazbij.Text = modPrv.resTek.GetStrRob("p-razbij")
        With lstGradovi
            .Height = 60
            .Width = 200
            .PopolniLista("Grad")
        End With

        lblImeSifraOd.Left = lblSifra.Left

        If StoricMaxSifArt <> "" Then
            txtArtDo.Text = StoricMaxSifArt
        End If

        With lstReg
            .Height = 60
            .Width = 200
            .PopolniLista("Gregion")
        End With
        ' The buyer-type radio buttons were added with an empty caption, so they take the text of
        ' the buyer-type label.
        optLevoTipKup.Text = lblTipKup.Text
        optDesnoTipKup.Text = lblTipKup.Text
        ' Must follow NacrtajEkran because it names controls that only then have a place on the
        ' form.
        IminjataPostavi()
        ' The second group box is moved beside the first, 10 pixels to the right of it, at the
        ' same top.
        grboxDesno.Top = grboxLevo.Top
        grboxDesno.Left = grboxDesno.Left + grboxLevo.Width + 10

        ' In "OKRIT" mode txtKoiDob is pulled up and aligned with the second group, and it stays
        ' hidden until optDob is checked.
        If sKojIzv = "OKRIT" Then
            txtKoiDob.Top = txtKoiDob.Top - 25
            txtKoiDob.Left = grboxDesno.Left
            txtKoiDob.Visible = False
        End If
        If sKojIzv <> "OKRIT" Then
            grboxPrik.Top = grboxPrik.Top - 5
        End If
        ' Document types come from a stored procedure, then those listed in the TipDokProd
        ' parameter are pre-checked.
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
        lstTipDokProd.CekirajOdLista(sTipDokProd)
        With lstTipDokProd
            .Height = 150
            .Width = 200
        End With

        chSkraten.Text = modPrv.resTek.GetStrRob("p-skraten")
        chProsiren.Text = modPrv.resTek.GetStrRob("p-prosiren")

        ' Both start checked, so NeKomint and NeArt are Da unless the user clears them or checks
        ' chNeKolona/chNeRed, which clear them.
        chNeKomint.Checked = True
        chNeArtikal.Checked = True
        ' grpKadePrikazi belongs to the base class; the not-distributed group is placed 10 pixels
        ' to its right.
        grboxNeRaspr.Top = grpKadePrikazi.Top
        grboxNeRaspr.Left = grpKadePrikazi.Left + grpKadePrikazi.Width + 10
        grboxKoiCeni.Top = grboxKoiCeni.Top - 8
        chSvrtiGi.Text = modPrv.resTek.GetString("p-red_vo_kolona")
        optLevoPatnikT.Text += modPrv.resTek.GetString("p-tek")
        optLevoPatnikI.Text += modPrv.resTek.GetString("p-ist")
        optDesnoPatnikT.Text += modPrv.resTek.GetString("p-tek")
        optDesnoPatnikI.Text += modPrv.resTek.GetString("p-ist")

        grboxPodKom.Top = grboxPodKom.Top - 15


        grboxPodArt.Top = grboxPodArt.Top - 20
        If sKojIzv = "OKRIT" Then

            grboxSelect.Top = grboxSelect.Top - 20

            grboxPrik.Top = grboxPrik.Top - 30
            grboxKoiCeni.Top = grboxKoiCeni.Top - 30
        End If

        chPrikAltIme.Text = modPrv.resTek.GetString("p-alt_ime")
        ' Hidden here, then optArt.Checked below fires optArt_CheckedChanged, which shows it again
        ' in "OKRIT" mode; swapping these steps would leave it hidden there.
        chPrikAltIme.Visible = False

        ' Default rows (and in "AKRIT" mode columns) are by article.
        optArt.Checked = True
        optLevoArt.Checked = True

        chLevoPrikBrend.Visible = False
        txtIstTek.Text = "I"
        lblOpisIstTek.Text = modPrv.resTek.GetStrRob("p-ist_tek")
        chKPod1.Text = modPrv.resTek.GetStrRob("p-kontra")
        chKPod2.Text = modPrv.resTek.GetStrRob("p-kontra")
        chKPod3.Text = modPrv.resTek.GetStrRob("p-kontra")
        chKPod4.Text = modPrv.resTek.GetStrRob("p-kontra")
        chKPod5.Text = modPrv.resTek.GetStrRob("p-kontra")
        chKPod6.Text = modPrv.resTek.GetStrRob("p-kontra")
        chKPod7.Text = modPrv.resTek.GetStrRob("p-kontra")
        ' The partition checkboxes stay hidden until the matching code box gets text, so none can
        ' be sent as checked with an empty code.
        chKPod1.Visible = False
        chKPod2.Visible = False
        chKPod3.Visible = False
        chKPod4.Visible = False
        chKPod5.Visible = False
        chKPod6.Visible = False
        chKPod7.Visible = False
        chPocnuvaSo.Text = modPrv.resTek.GetStrRob("p-pocnuva_so")
        txtKolkuMesta.Text = "6"
        lblOpisKolkuMesta.Text = modPrv.resTek.GetStrRob("p-kolku_mesta")
        chDatVnes.Left = txtDo.Left
        chDatVnes.Text = modPrv.resTek.GetStrRob("p-po_datvnes")

        With lstTipKup
            .Height = 100
            .Width = 200
            .PopolniLista("Gtipkup")
        End With
        ' When no parallel databases exist, BaziParal stays Nothing and the list is left empty.
        DajFirParal(BaziParal, FirmiParal, DaliKup, DaliArt)

        If IsNothing(BaziParal) = False Then

            DaliPokazhi = False
            MojTabParalBaza.Visible = True
            With lstFirParal
                .Height = 80

                AlArBazParl = New ArrayList

                .Font = New Font(TekProm.fontTekNum, 9)
                ' In "AKRIT" mode an entry needs only DaliArt = "D"; in other modes it needs both
                ' DaliKup and DaliArt = "D". For DaliKup {"D","N"} and DaliArt {"D","D"}, "AKRIT"
                ' lists both entries and the other modes only the first.
                For vPomoc = 0 To UBound(BaziParal)
                    With AlArBazParl
                        If sKojIzv = "AKRIT" AndAlso DaliArt(vPomoc) = "D" Then
                            .Add(New ArrListBox(FirmiParal(vPomoc), BaziParal(vPomoc)))
                            DaliPokazhi = True
                        ElseIf DaliKup(vPomoc) = "D" AndAlso DaliArt(vPomoc) = "D" Then
                            .Add(New ArrListBox(FirmiParal(vPomoc), BaziParal(vPomoc)))
                            DaliPokazhi = True
                        End If
                    End With
                Next vPomoc
                ' The list is bound only when at least one entry passed, so an empty ArrayList is
                ' never set as its source.
                If DaliPokazhi = True Then
                    .DataSource = AlArBazParl

                    .DisplayMember = "getIme"

                    .ValueMember = "getKod"
                End If

            End With

        End If
        ' Fills lstPrikazi; its item order must stay in line with the fixed indexes in
        ' MojTabOsnoven_Paint.
        PopolniLista()
        ' Runs after every filter control exists and has its final name.
        PostaviPrivFilt()
        pnlGrArtKup.BackColor = Color.FromArgb(204, 232, 214)


        With chDajFinOdobr
            .Left = lblDajFinOdobr.Left
            .BringToFront()
            .Text = modPrv.resTek.GetStrRob("p-vkluci_fin_odobr")
        End With

        ' In "OKRIT" mode the two checkboxes are stacked under the second group, 5 pixels apart.
        If sKojIzv = "OKRIT" Then
            chSporProdOdob.Text = modPrv.resTek.GetStrRob("spor_prod_odobr")
            chSporProdOdob.Left = grboxDesno.Left
            chSporProdOdob.Top = grboxDesno.Top + grboxDesno.Height + 5

            chSporProdOdobVk.Text = modPrv.resTek.GetStrRob("spor_prod_odobr_vk")
            chSporProdOdobVk.Left = chSporProdOdob.Left
            chSporProdOdobVk.Top = chSporProdOdob.Top + chSporProdOdob.Height + 5

        End If

    End Sub

    ''' <summary>
    ''' Builds the display items in a fixed order; with every item present the codes
    ''' K,B,V,A,T,N,R,H,F,L sit at indexes 0 to 9, and MojTabOsnoven_Paint depends on that order.
    ''' </summary>
    Private Sub PopolniLista()
        Dim al As ArrayList = New Collections.ArrayList
        With al
            .Add(New ArrListBox(modPrv.resTek.GetStrRob("p-kolicina"), "K"))

            ' For one KojaFirma value the second item gets a different label but keeps code "B".
            If KojaFirma = "SOLROZO" Then
                .Add(New ArrListBox(modPrv.resTek.GetStrRob("p-ssu"), "B"))

            Else
                .Add(New ArrListBox(modPrv.resTek.GetStrRob("kolkubrand"), "B"))
            End If
            ' "V" is left out only when PrikVredn is "N" and MeniPC is that one menu code; the
            ' same test sets vPomest in the Paint handler.
            If Not PrikVredn = "N" OrElse Not MeniPC = "WRG" Then
                .Add(New ArrListBox(modPrv.resTek.GetStrRob("sto"), "V"))
            End If
            .Add(New ArrListBox(modPrv.resTek.GetStrRob("p-brojnost"), "A"))

            .Add(New ArrListBox(modPrv.resTek.GetStrRob("mp-bruto"), "T"))
            .Add(New ArrListBox(modPrv.resTek.GetStrRob("mp-neto"), "N"))
            ' "R" needs the cost-price privilege; without it every later item moves up one index.
            If Not modPrv.TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) = "N" Then
                .Add(New ArrListBox(modPrv.resTek.GetStrRob("m-razlceni"), "R"))
            End If
            .Add(New ArrListBox(modPrv.resTek.GetStrRob("p-hektolit"), "H"))
            .Add(New ArrListBox(modPrv.resTek.GetStrRob("p-br_izl"), "F"))
            .Add(New ArrListBox(modPrv.resTek.GetStrRob("m-litri"), "L"))
        End With


        With lstPrikazi
            .DataSource = al
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
            ' Extra height so all ten items fit.
            .Height += 80

        End With


    End Sub

    ''' <summary>
    ''' Applies the user's default brand code to txtBrandOd.
    ''' </summary>
    Protected Overrides Sub DrugoLoadPoUserPref()
        PostaviDefSifBrand(txtBrandOd)

    End Sub

    ''' <summary>
    ''' Gives each control a fixed, distinct Name, since controls created in code otherwise have
    ''' none.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtPodg.Name = "tPodg"
        txtGr.Name = "tGr"
        txtKom.Name = "tKom"
        txtLok.Name = "tLok"
        txtBrandOd.Name = "tBrandOd"

        txtSifraOd.Name = "tSifraOd"
        txtSifraDo.Name = "tSifraDo"

        txtPod1.Name = "tPod1"
        txtPod2.Name = "tPod2"
        txtPod3.Name = "tPod3"
        txtPod4.Name = "tPod4"
        txtPod5.Name = "tPod5"
        txtPod6.Name = "tPod6"
        txtPod7.Name = "tPod7"
        txtNivo.Name = "tNivo"

        chRazbij.Name = "cRazbij"
        optSoDDV.Name = "oSoDDV"
        optBezDDV.Name = "oBezDDV"
        optNPS.Name = "oNPS"
        optKup.Name = "oKup"
        optObj.Name = "oObj"

        optLevoKD1.Name = "oLevoKD1"
        optLevoKD2.Name = "oLevoKD2"
        optLevoKD3.Name = "oLevoKD3"
        optLevoKD4.Name = "oLevoKD4"
        optLevoKD5.Name = "oLevoKD5"
        optLevoKD6.Name = "oLevoKD6"
        optLevoKD7.Name = "oLevoKD7"
        optLevoGR.Name = "oLevoGR"
        optLevoRE.Name = "oLevoRE"
        optLevoTipKup.Name = "oLevoTipKup"
        optLevoNivo.Name = "oLevoNivo"
        optLevoTipKomint.Name = "oLevoTipKomint"
        optLevoVidProdObj.Name = "oLevoVidProdObj"
        optLevoOE.Name = "oLevoOE"
        optDesnoKD1.Name = "oDesnoKD1"
        optDesnoKD2.Name = "oDesnoKD2"
        optDesnoKD3.Name = "oDesnoKD3"
        optDesnoKD4.Name = "oDesnoKD4"
        optDesnoKD5.Name = "oDesnoKD5"
        optDesnoKD6.Name = "oDesnoKD6"
        optDesnoKD7.Name = "oDesnoKD7"
        optDesnoKomint.Name = "oDesnoKomint"
        optLevoKomint.Name = "oLevoKomint"
        optDesnoGR.Name = "oDesnoGR"
        optDesnoRE.Name = "oDesnoRE"
        optDesnoTipKup.Name = "oDesnoTipKup"
        optDesnoNivo.Name = "oDesnoNivo"
        optDesnoTipKomint.Name = "oDesnoTipKomint"
        optDesnoVidProdObj.Name = "oDesnoVidProdObj"
        optDesnoOE.Name = "oDesnoOE"


        optLevoPatnikT.Name = "oLevoPatnikT"
        optLevoPatnikI.Name = "oLevoPatnikI"
        optDesnoPatnikT.Name = "oDesnoPatnikT"
        optDesnoPatnikI.Name = "oDesnoPatnikI"

        optArt.Name = "oArt"
        optPodg.Name = "oPodg"
        optGrupa.Name = "oGr"
        optPod1.Name = "oPod1"
        optPod2.Name = "oPod2"
        optPod3.Name = "oPod3"
        optPod4.Name = "oPod4"
        optPod5.Name = "oPod5"
        optPod6.Name = "oPod6"
        optPod7.Name = "oPod7"
        optBrand.Name = "oBrand"

        optDob.Name = "oDob"
        optMesec.Name = "oMesec"
        optKatHier.Name = "oKatHier"

        optLevoArt.Name = "oLevoArt"
        optLevoPodg.Name = "oLevoPodg"
        optLevoGrupa.Name = "oLevoGr"
        optLevoPod1.Name = "oLevoPod1"
        optLevoPod2.Name = "oLevoPod2"
        optLevoPod3.Name = "oLevoPod3"
        optLevoPod4.Name = "oLevoPod4"
        optLevoPod5.Name = "oLevoPod5"
        optLevoPod6.Name = "oLevoPod6"
        optLevoPod7.Name = "oLevoPod7"

        optLevoBrand.Name = "oLevoBrand"
        optLevoDob.Name = "oLevoDob"
        optLevoMesec.Name = "oLevoMesec"
        optLevoMes.Name = "oLevoMes"
        optDesnoMes.Name = "oDesnoMes"

        optLevoKatHier.Name = "oLevoKatHier"
        optLevoTipDok.Name = "oLevoTipDok"
        optDesnoTipDok.Name = "oDesnoTipDok"

        lstPodr.Name = "olbPodr"
        chNeRed.Name = "cNeRed"
        chNeKolona.Name = "cNeKolona"
        txtPat.Name = "tPat"
        txtGrPat.Name = "tGrPat"
        txtIstTek.Name = "tIstTek"
        chSkraten.Name = "cSkraten"
        chProsiren.Name = "cProsiren"
        txtKoiDob.Name = "tKoiDob"
        chSvrtiGi.Name = "cSvrtiGi"
        chPrikAltIme.Name = "cPrikAltIme"
        txtOd.Name = "dtOd"
        txtDo.Name = "dtDo"
        txtDrugo1.Name = "tDrugo1"
        txtDrugo2.Name = "tDrugo2"
        txtDrugo3.Name = "tDrugo3"
        txtDrugo4.Name = "tDrugo4"
        txtDrugo5.Name = "tDrugo5"
        txtDrugo6.Name = "tDrugo6"
        txtDrugo7.Name = "tDrugo7"

        chSite.Name = "cSite"
        txtDivizija.Name = "tDivizija"
        optDiv.Name = "oDiv"
        chDajFinOdobr.Name = "cDajFinOdobr"
        chSporProdOdob.Name = "cSporProdOdob"
        chSporProdOdobVk.Name = "cSporProdOdobVk"



    End Sub

    ''' <summary>
    ''' Height of the screen as computed by the base class for a factor of 2.9.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    ''' <summary>
    ''' After confirmation, focus goes back to the org-unit code.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()

        Me.ActiveControl = txtOrgEd
    End Sub
    ''' <summary>
    ''' Both ordering items carry an empty code; the chosen order is read from the list position in
    ''' IzvrsiPrikaz.
    ''' </summary>
    Private Sub PopolniListi()
        Dim al As ArrayList = New Collections.ArrayList
        With lstPodr
            .Font = New Font(TekProm.fontTekNum, 9)
            With al
                .Add(New ArrListBox(modPrv.resTek.GetStrRob("Sifra"), ""))
                .Add(New ArrListBox(modPrv.resTek.GetStrRob("p-azbucen"), ""))
            End With
            .DataSource = al
            .DisplayMember = "getIme"

            .ValueMember = "getKod"
        End With


    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        ' Used for every checked-state comparison in this method.
        Const bp = True
        Dim datOd As String = ""
        Dim datDo As String = ""
        Dim KakvoGrupirame As PodreduvanjeKomerc = PodreduvanjeKomerc.PoSifra
        Dim KomintOb As KomintObjekt = KomintObjekt.Komintent
        Dim KoiOE As String = ""
        Dim NizaOE As String = ""
        Dim Razbij As DaNe = DaNe.Ne

        Dim GrPat As String = lstGradovi.DajCekiraniPoNovo
        Dim Region As String = lstReg.DajCekiraniPoNovo

        Dim GrupirajTD As String = lstTipDokProd.DajCekiraniPoNovo
        ' Both axes start as "D1"; that is also the code for partition 1, which has no branch
        ' below, so leaving either axis on partition 1 keeps "D1".
        Dim PrviPati As String = "D1"
        Dim SledniPati As String = "D1"
        Dim eNesoKojaCena As KojaCena = KojaCena.Krajna
        Dim KakovRep As KakovReport = KakovReport.Dinamicki

        Dim KoiStavki As String = ""
        Dim NeRaspr As DaNe = DaNe.Ne
        Dim PrikNeRedovi As String = ""
        Dim SamoBrAkt As DaNe = DaNe.Ne
        Dim StPrik As DaNe = DaNe.Da
        Dim NeKomint As DaNe = DaNe.Da
        Dim NeArt As DaNe = DaNe.Da
        Dim KoiIzbDob As String = ""
        Dim NaslovLevo As DaNe = DaNe.Ne
        ' Number of checked display items; it is sent to the report and validated against the 1 to
        ' 3 range below.
        Dim ImaPrikaz As Integer = lstPrikazi.KolkuImaCekirani
        Dim VidProdObj As String = lstVidProdObj.SelektiranaSifra.Trim
        Dim AltIme As DaNe = DaNe.Ne
        Dim Patnik As String = ""
        Dim Pod1 As DaNe = DaNe.Ne
        Dim Pod2 As DaNe = DaNe.Ne
        Dim Pod3 As DaNe = DaNe.Ne
        Dim Pod4 As DaNe = DaNe.Ne
        Dim Pod5 As DaNe = DaNe.Ne
        Dim Pod6 As DaNe = DaNe.Ne
        Dim Pod7 As DaNe = DaNe.Ne
        Dim PoPocetok As DaNe = DaNe.Ne
        Dim KolkuMesta As String = "6"
        Dim KojDatum As String = "D"
        Dim BrendPrik As DaNe = DaNe.Ne
        Dim TipKup As String = lstTipKup.DajCekiraniSoNavodnici
        ' Checked parallel-database values with every apostrophe removed.
        Dim KoiFirParal As String = Konv.ObjVoStr(Replace(lstFirParal.DajCekiraniSoNavodnici, "'", ""))
        Dim DajFinOdobr As DaNe = DaNe.Ne
        Dim OnoKojCek As String = ""
        Dim BrojPrik As Integer

        ' The count check is skipped when either disputed-sales box is checked. Otherwise 0 or
        ' more than 3 items stop with a message unless chSkraten or chProsiren is checked; with 4
        ' items and neither box, "Odb3Pod" is shown. KoiPrik is rebuilt only for 1 to 3 items,
        ' otherwise it keeps the value saved when the tab was left.
        If Not chSporProdOdob.Checked AndAlso Not chSporProdOdobVk.Checked Then
            If ImaPrikaz < 1 Then
                If Not chSkraten.Checked AndAlso Not chProsiren.Checked Then
                    Msg.Por("OdbPodatok")
                    Exit Sub
                End If
            ElseIf ImaPrikaz > 3 Then
                If Not chSkraten.Checked AndAlso Not chProsiren.Checked Then
                    Msg.Por("Odb3Pod")
                    Exit Sub
                End If
            Else
                KoiPrik = DajCekirani(lstPrikazi)
            End If
        End If

        ' Either short or extended form sets SamoBrAkt; only the extended form also turns StPrik
        ' to Ne.
        If chSkraten.Checked = bp OrElse chProsiren.Checked = bp Then
            SamoBrAkt = DaNe.Da
        End If
        If chProsiren.Checked = bp Then
            StPrik = DaNe.Ne
        End If
        If Not chNeKomint.Checked Then
            NeKomint = DaNe.Ne
        End If
        If Not chNeArtikal.Checked Then
            NeArt = DaNe.Ne
        End If
        If optDob.Checked = bp Then
            KoiIzbDob = txtKoiDob.Text.Trim
        End If
        If chSvrtiGi.Checked = bp Then
            NaslovLevo = DaNe.Da
        End If
        If chPrikAltIme.Checked = bp Then
            AltIme = DaNe.Da
        End If
        If chKPod1.Checked = bp Then
            Pod1 = DaNe.Da
        End If
        If chKPod2.Checked = bp Then
            Pod2 = DaNe.Da
        End If
        If chKPod3.Checked = bp Then
            Pod3 = DaNe.Da
        End If
        If chKPod4.Checked = bp Then
            Pod4 = DaNe.Da
        End If
        If chKPod5.Checked = bp Then
            Pod5 = DaNe.Da
        End If
        If chKPod6.Checked = bp Then
            Pod6 = DaNe.Da
        End If
        If chKPod7.Checked = bp Then
            Pod7 = DaNe.Da
        End If
        ' The digit count is read only with chPocnuvaSo checked; otherwise "6" is sent.
        If chPocnuvaSo.Checked = bp Then
            PoPocetok = DaNe.Da
            KolkuMesta = txtKolkuMesta.Text
        End If
        If chDatVnes.Checked = bp Then
            KojDatum = "V"
        End If
        ' PrikNeRedovi is built as a resource prefix followed by the caption of the chosen axis
        ' option. Partition 1 in columns has no branch in the column chain below, so its caption
        ' is appended here instead.
        If chNeKolona.Checked = bp Then
            PrikNeRedovi = modPrv.resTek.GetStrRob("p-komint_vo")
            If optDesnoKD1.Checked = bp Then
                PrikNeRedovi &= optDesnoKD1.Text
            End If
        ElseIf chNeRed.Checked = bp Then
            PrikNeRedovi = modPrv.resTek.GetStrRob("p-art_vo")
        End If

        ' "OKRIT" and "AKRIT" take the row code from the article-side buttons; "VKRIT" uses the
        ' optLevo chain after it, where partition 1 has no branch because "D1" is already the
        ' default.
        If sKojIzv = "OKRIT" OrElse sKojIzv = "AKRIT" Then
            If sKojIzv = "AKRIT" Then
                KakovRep = KakovReport.PoArtArt
            Else
                KakovRep = KakovReport.PoArtikl
            End If
            If optArt.Checked = bp Then
                PrviPati = "AR"
                If chNeRed.Checked = bp Then
                    PrikNeRedovi &= optArt.Text
                End If
            ElseIf optGrupa.Checked = bp Then
                PrviPati = "GR"
                If chNeRed.Checked = bp Then
                    PrikNeRedovi &= optGrupa.Text
                End If
            ElseIf optPodg.Checked = bp Then
                PrviPati = "PG"
                If chNeRed.Checked = bp Then
                    PrikNeRedovi &= optPodg.Text
                End If
            ElseIf optPod1.Checked = bp Then
                PrviPati = "D1"
                If chNeRed.Checked = bp Then
                    PrikNeRedovi &= optPod1.Text
                End If
            ElseIf optPod2.Checked = bp Then
                PrviPati = "D2"
                If chNeRed.Checked = bp Then
                    PrikNeRedovi &= optPod2.Text
                End If
            ElseIf optPod3.Checked = bp Then
                PrviPati = "D3"
                If chNeRed.Checked = bp Then
                    PrikNeRedovi &= optPod3.Text
                End If
            ElseIf optPod4.Checked = bp Then
                PrviPati = "D4"
                If chNeRed.Checked = bp Then
                    PrikNeRedovi &= optPod4.Text
                End If
            ElseIf optPod5.Checked = bp Then
                PrviPati = "D5"
                If chNeRed.Checked = bp Then
                    PrikNeRedovi &= optPod5.Text
                End If
            ElseIf optPod6.Checked = bp Then
                PrviPati = "D6"
                If chNeRed.Checked = bp Then
                    PrikNeRedovi &= optPod6.Text
                End If
            ElseIf optPod7.Checked = bp Then
                PrviPati = "D7"
                If chNeRed.Checked = bp Then
                    PrikNeRedovi &= optPod7.Text
                End If
            ElseIf optBrand.Checked = bp Then
                PrviPati = "BR"
                If chNeRed.Checked = bp Then
                    PrikNeRedovi &= optBrand.Text
                End If
            ElseIf optDob.Checked = bp Then
                PrviPati = "KT"
                If chNeRed.Checked = bp Then
                    PrikNeRedovi &= optDob.Text
                End If
            ElseIf optMesec.Checked = bp Then
                PrviPati = "ME"
                If chNeRed.Checked = bp Then
                    PrikNeRedovi &= optMesec.Text
                End If
            ElseIf optKatHier.Checked = bp Then
                PrviPati = "KH"
                If chNeRed.Checked = bp Then
                    PrikNeRedovi &= optKatHier.Text
                End If
            ElseIf optDiv.Checked = bp Then
                PrviPati = "DI"
                If chNeRed.Checked = bp Then
                    PrikNeRedovi &= optDiv.Text
                End If
            ElseIf optStil.Checked = bp Then
                PrviPati = "SL"
                If chNeRed.Checked = bp Then
                    PrikNeRedovi &= optStil.Text
                End If
            End If
        ElseIf optLevoKD2.Checked = bp Then
            ' From here on only "VKRIT" mode reaches these branches, since the other two modes are
            ' handled in the block above.
            PrviPati = "D2"
        ElseIf optLevoKD3.Checked = bp Then
            PrviPati = "D3"
        ElseIf optLevoKD4.Checked = bp Then
            PrviPati = "D4"
        ElseIf optLevoKD5.Checked = bp Then
            PrviPati = "D5"
        ElseIf optLevoKD6.Checked = bp Then
            PrviPati = "D6"
        ElseIf optLevoKD7.Checked = bp Then
            PrviPati = "D7"
        ElseIf optLevoGR.Checked = bp Then
            PrviPati = "GR"
        ElseIf optLevoRE.Checked = bp Then
            PrviPati = "RE"
        ElseIf optLevoTipKup.Checked = bp Then
            PrviPati = "TK"
        ElseIf optLevoNivo.Checked = bp Then
            PrviPati = "NI"
        ElseIf optLevoTipKomint.Checked = bp Then
            PrviPati = "ST"
        ElseIf optLevoVidProdObj.Checked = bp Then
            PrviPati = "VP"
        ElseIf optLevoOE.Checked = bp Then
            PrviPati = "OE"
        ElseIf optLevoKomint.Checked = bp Then
            PrviPati = "KO"
        ElseIf optLevoPatnikI.Checked = bp Then
            PrviPati = "PI"
        ElseIf optLevoPatnikT.Checked = bp Then
            PrviPati = "PT"
        ElseIf optLevoMes.Checked = bp Then
            PrviPati = "ME"
        ElseIf optLevoTipDok.Checked = bp Then
            PrviPati = "TD"
        End If

        ' "AKRIT" takes the column code from the article-side optLevo buttons; all other modes use
        ' the optDesno chain below, where partition 1 again relies on the "D1" default.
        If sKojIzv = "AKRIT" Then
            KakovRep = KakovReport.PoArtArt
            If optLevoArt.Checked = bp Then
                SledniPati = "AR"
                If chNeRed.Checked = bp Then
                    PrikNeRedovi &= optArt.Text
                End If
            ElseIf optLevoGrupa.Checked = bp Then
                SledniPati = "GR"
                If chNeRed.Checked = bp Then
                    PrikNeRedovi &= optGrupa.Text
                End If
            ElseIf optLevoPodg.Checked = bp Then
                SledniPati = "PG"
                If chNeRed.Checked = bp Then
                    PrikNeRedovi &= optPodg.Text
                End If
            ElseIf optLevoPod1.Checked = bp Then
                SledniPati = "D1"
                If chNeRed.Checked = bp Then
                    PrikNeRedovi &= optPod1.Text
                End If
            ElseIf optLevoPod2.Checked = bp Then
                SledniPati = "D2"
                If chNeRed.Checked = bp Then
                    PrikNeRedovi &= optPod2.Text
                End If
            ElseIf optLevoPod3.Checked = bp Then
                SledniPati = "D3"
                If chNeRed.Checked = bp Then
                    PrikNeRedovi &= optPod3.Text
                End If
            ElseIf optLevoPod4.Checked = bp Then
                SledniPati = "D4"
                If chNeRed.Checked = bp Then
                    PrikNeRedovi &= optPod4.Text
                End If
            ElseIf optLevoPod5.Checked = bp Then
                SledniPati = "D5"
                If chNeRed.Checked = bp Then
                    PrikNeRedovi &= optPod5.Text
                End If
            ElseIf optLevoPod6.Checked = bp Then
                SledniPati = "D6"
                If chNeRed.Checked = bp Then
                    PrikNeRedovi &= optPod6.Text
                End If
            ElseIf optLevoPod7.Checked = bp Then
                SledniPati = "D7"
                If chNeRed.Checked = bp Then
                    PrikNeRedovi &= optPod7.Text
                End If
            ElseIf optLevoBrand.Checked = bp Then
                SledniPati = "BR"
                If chNeRed.Checked = bp Then
                    PrikNeRedovi &= optBrand.Text
                End If
            ElseIf optLevoDob.Checked = bp Then
                SledniPati = "KT"
                If chNeRed.Checked = bp Then
                    PrikNeRedovi &= optDob.Text
                End If
            ElseIf optLevoKatHier.Checked = bp Then
                SledniPati = "KH"
                If chNeRed.Checked = bp Then
                    PrikNeRedovi &= optLevoKatHier.Text
                End If
            ElseIf optLevoDiv.Checked = bp Then
                SledniPati = "DI"
                If chNeRed.Checked = bp Then
                    PrikNeRedovi &= optLevoDiv.Text
                End If
            End If
        ElseIf optDesnoKD2.Checked = bp Then
            ' With chNeKolona checked, each column branch appends its caption to PrikNeRedovi; the
            ' salesperson branches append nothing.
            SledniPati = "D2"
            If chNeKolona.Checked = bp Then
                PrikNeRedovi &= optDesnoKD2.Text
            End If
        ElseIf optDesnoKD3.Checked = bp Then
            SledniPati = "D3"
            If chNeKolona.Checked = bp Then
                PrikNeRedovi &= optDesnoKD3.Text
            End If
        ElseIf optDesnoKD4.Checked = bp Then
            SledniPati = "D4"
            If chNeKolona.Checked = bp Then
                PrikNeRedovi &= optDesnoKD4.Text
            End If
        ElseIf optDesnoKD5.Checked = bp Then
            SledniPati = "D5"
            If chNeKolona.Checked = bp Then
                PrikNeRedovi &= optDesnoKD5.Text
            End If
        ElseIf optDesnoKD6.Checked = bp Then
            SledniPati = "D6"
            If chNeKolona.Checked = bp Then
                PrikNeRedovi &= optDesnoKD6.Text
            End If
        ElseIf optDesnoKD7.Checked = bp Then
            SledniPati = "D7"
            If chNeKolona.Checked = bp Then
                PrikNeRedovi &= optDesnoKD7.Text
            End If
        ElseIf optDesnoGR.Checked = bp Then
            SledniPati = "GR"
            If chNeKolona.Checked = bp Then
                PrikNeRedovi &= optDesnoGR.Text
            End If
        ElseIf optDesnoRE.Checked = bp Then
            SledniPati = "RE"
            If chNeKolona.Checked = bp Then
                PrikNeRedovi &= optDesnoRE.Text
            End If
        ElseIf optDesnoTipKup.Checked = bp Then
            SledniPati = "TK"
            If chNeKolona.Checked = bp Then
                PrikNeRedovi &= optDesnoTipKup.Text
            End If
        ElseIf optDesnoNivo.Checked = bp Then
            SledniPati = "NI"
            If chNeKolona.Checked = bp Then
                PrikNeRedovi &= optDesnoNivo.Text
            End If
        ElseIf optDesnoTipKomint.Checked = bp Then
            SledniPati = "ST"
            If chNeKolona.Checked = bp Then
                PrikNeRedovi &= optDesnoTipKomint.Text
            End If
        ElseIf optDesnoVidProdObj.Checked = bp Then
            SledniPati = "VP"
            If chNeKolona.Checked = bp Then
                PrikNeRedovi &= optDesnoVidProdObj.Text
            End If
        ElseIf optDesnoPatnikI.Checked = bp Then
            SledniPati = "PI"
        ElseIf optDesnoPatnikT.Checked = bp Then
            SledniPati = "PT"
        ElseIf optDesnoOE.Checked = bp Then
            SledniPati = "OE"
            If chNeKolona.Checked = bp Then
                PrikNeRedovi &= optDesnoOE.Text
            End If
        ElseIf optDesnoKomint.Checked = bp Then
            SledniPati = "KO"
            If chNeKolona.Checked = bp Then
                PrikNeRedovi &= optDesnoKomint.Text
            End If
        ElseIf optDesnoObj.Checked = bp Then
            SledniPati = "OB"
            If chNeKolona.Checked = bp Then
                PrikNeRedovi &= optDesnoObj.Text
            End If
        ElseIf optLevoMesec.Checked = bp Then
            ' optLevoMesec is drawn only in the "OKRIT" column group and optDesnoMes only in
            ' "VKRIT", so both lead to "ME".
            SledniPati = "ME"
            If chNeKolona.Checked = bp Then
                PrikNeRedovi &= optLevoMesec.Text
            End If
        ElseIf optDesnoMes.Checked = bp Then
            SledniPati = "ME"
            If chNeKolona.Checked = bp Then
                PrikNeRedovi &= optDesnoMes.Text
            End If
        ElseIf optDesnoTipDok.Checked = bp Then
            SledniPati = "TD"
            If chNeKolona.Checked = bp Then
                PrikNeRedovi &= optDesnoTipDok.Text
            End If
        End If

        ' In "OKRIT" mode optLevoPatnikI and optLevoPatnikT sit in the column group, so they
        ' override the column code taken above.
        If sKojIzv = "OKRIT" Then
            If optLevoPatnikI.Checked = bp Then
                SledniPati = "PI"
            ElseIf optLevoPatnikT.Checked = bp Then
                SledniPati = "PT"
            End If
        End If

        ' In "OKRIT" mode rows use the article-side codes and columns the other set, and the same
        ' two letters (GR, D1 to D7, ME) appear in both, so equal codes are allowed there. In the
        ' other modes equal codes mean one dimension on both axes; "VKRIT" with optLevoGR and
        ' optDesnoGR gives "GR" twice and stops.
        If sKojIzv <> "OKRIT" AndAlso SledniPati = PrviPati Then
            Msg.Por("RazlRedKol")
            Exit Sub
        End If
        ' The two salesperson variants may not be paired on the two axes in any mode.
        If (SledniPati = "PI" AndAlso PrviPati = "PT") OrElse (SledniPati = "PT" AndAlso PrviPati = "PI") Then
            Msg.Por("RazlRedKol")
            Exit Sub
        End If

        ' A single org-unit code wins; otherwise the group is loaded with BazaGrOrg and expanded
        ' into NizaOE; otherwise the checked list is used. If the group fails to load, NizaOE
        ' stays empty.
        If txtOrgEd.Text.Trim <> "" Then
            KoiOE = txtOrgEd.Text.Trim
        ElseIf txtGOrgEd.Text.Trim <> "" And txtOrgEd.Text.Trim = "" Then
            Dim ZemiOE As New BazaGrOrg
            Dim Greska As Greski
            If ZemiOE.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, Greska) = True Then
                NizaOE = ZemiOE.DajNizaOrgEd
            End If
        Else
            NizaOE = lstOrgEd.DajCekiraniPoNovo

        End If


        ' Same order as the org unit, but the code is compared untrimmed, and both a single code
        ' and a group end up in the one Patnik string.
        If txtPat.Text <> "" Then

            Patnik = txtPat.Text

        ElseIf txtGrPat.Text <> "" And txtPat.Text = "" Then

            Dim ZemiPat As New BazaGrPat
            Dim Greska As Greski
            If ZemiPat.Podigni(txtGrPat.Text, PodigniOpcii.Postoecki, Greska) = True Then
                Patnik = ZemiPat.DajNizaPatnici
            End If

        Else

            Patnik = lstPat.DajCekiraniPoNovo

        End If

        ' The ordering is taken from the list's TopIndex; a value of 1 gives ordering by name,
        ' anything else keeps ordering by code.
        BrojPrik = lstPodr.TopIndex

        lstPodr.SetSelected(BrojPrik, True)
        If lstPodr.TopIndex = 1 Then

            KakvoGrupirame = PodreduvanjeKomerc.PoIme
        End If
        ' Price basis defaults to KojaCena.Krajna, which matches optSoDDV; each other button picks
        ' another KojaCena value.
        If optBezDDV.Checked = True Then

            eNesoKojaCena = KojaCena.SoRabat
        ElseIf optBezRab.Checked = True Then
            eNesoKojaCena = KojaCena.Osnovna

        ElseIf optNPS.Checked = True Then
            eNesoKojaCena = KojaCena.DeviznaNPS
        End If
        If optObj.Checked Then
            KomintOb = KomintObjekt.Objekt
        End If

        If chRazbij.CheckState = CheckState.Checked Then
            Razbij = DaNe.Da
        End If

        ' chNeRed is tested first, giving KoiStavki "A"; chNeKolona gives "K". The handlers
        ' already keep at most one of them checked.
        If chNeRed.Checked = True Then
            KoiStavki = "A"
            NeRaspr = DaNe.Da

        ElseIf chNeKolona.Checked = True Then
            KoiStavki = "K"
            NeRaspr = DaNe.Da

        End If
        ' With chSite checked, both date strings stay empty.
        If Not chSite.Checked Then
            datOd = Convert.ToString(txtOd.Value)
            datDo = Convert.ToString(txtDo.Value)
        End If
        If chLevoPrikBrend.Checked = True Then
            BrendPrik = DaNe.Da
        End If

        If chDajFinOdobr.Checked Then
            DajFinOdobr = DaNe.Da
        End If
        ' "K" or "V" depending on which disputed-sales box is checked; the two boxes exclude each
        ' other, so at most one applies.
        If chSporProdOdob.Checked Then
            OnoKojCek = "K"
        ElseIf chSporProdOdobVk.Checked Then
            OnoKojCek = "V"

        End If
        ' Arguments are positional, so their order must match IzvKomerc.VkrstProd exactly; KadeIzv
        ' comes from the base class, and GrKupObj and GrArt are whatever the pop-ups last
        ' returned.
        IzvKomerc.VkrstProd(KadeIzv, KoiOE, NizaOE, datOd, datDo, txtArtOd.Text, txtArtDo.Text,
                            txtSifraOd.Text, txtSifraDo.Text,
                            KakvoGrupirame, txtKom.Text, txtGr.Text, txtPodg.Text, txtLok.Text.Trim, TipKup,
                            KomintOb, txtBrandOd.Text, txtNivo.Text, txtPod1.Text, txtPod2.Text,
                            Razbij, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtPod6.Text, txtPod7.Text, lstSifTip.SelektiranaSifra.Trim, Region, GrPat,
                            PrviPati, SledniPati, eNesoKojaCena, KakovRep,
                            NeRaspr, KoiStavki, PrikNeRedovi, GrupirajTD, SamoBrAkt, Patnik,
                            StPrik, NeKomint, NeArt, KoiIzbDob, NaslovLevo, ImaPrikaz, KoiPrik,
                            txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text,
                            txtDrugo5.Text, txtDrugo6.Text, txtDrugo7.Text, txtSifZbiren.Text, VidProdObj, AltIme,
                            txtIstTek.Text, Pod1, Pod2, Pod3, Pod4, Pod5, Pod6, Pod7,
                            PoPocetok, KolkuMesta, KojDatum, BrendPrik, txtDivizija.Text, KoiFirParal,
                            GrKupObj, GrArt, DajFinOdobr, OnoKojCek)


    End Sub
    ''' <summary>
    ''' A filled single org unit clears the group code and unchecks the list.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If

    End Sub

    ''' <summary>
    ''' A filled group clears the single code and unchecks the list.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If


    End Sub

    ''' <summary>
    ''' Any checked list item clears both text boxes, so the list alone is used.
    ''' </summary>
    Private Sub lstOrgEd_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstOrgEd.Validated
        If lstOrgEd.DaliECekirano = True Then
            txtOrgEd.Text = ""
            txtGOrgEd.Text = ""


        End If
    End Sub

    ''' <summary>
    ''' Handles both date boxes.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked

    End Sub

    ''' <summary>
    ''' Checking clears chNeRed, the two detail boxes and the parallel-database list and hides that
    ''' list. Setting chNeRed to False re-enters chNeRed_CheckedChanged, which does nothing because
    ''' this box is now checked. On uncheck, the list reappears only if chNeRed is also off.
    ''' </summary>
    Private Sub chNeKolona_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chNeKolona.CheckedChanged
        If chNeKolona.Checked = True Then
            chNeRed.Checked = False
            chNeKomint.Checked = False
            chNeArtikal.Checked = False
            lstFirParal.Decekiraj()
            lblFirParal.Visible = False
            lstFirParal.Visible = False

        ElseIf chNeRed.Checked = False Then
            lblFirParal.Visible = True
            lstFirParal.Visible = True
        End If

    End Sub
    ''' <summary>
    ''' Mirror of chNeKolona_CheckedChanged with the two boxes swapped.
    ''' </summary>
    Private Sub chNeRed_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chNeRed.CheckedChanged
        If chNeRed.Checked = True Then
            chNeKolona.Checked = False
            chNeKomint.Checked = False
            chNeArtikal.Checked = False
            lstFirParal.Decekiraj()
            lblFirParal.Visible = False
            lstFirParal.Visible = False
        ElseIf chNeKolona.Checked = False Then
            lblFirParal.Visible = True
            lstFirParal.Visible = True
        End If

    End Sub
    ''' <summary>
    ''' A non-empty code unchecks the list and clears the group.
    ''' </summary>
    Private Sub txtPat_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPat.Validated

        If txtPat.Text <> "" Then
            lstPat.Decekiraj()
            txtGrPat.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Any checked salesperson clears both text boxes.
    ''' </summary>
    Private Sub lstPat_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstPat.Validated
        If lstPat.DaliECekirano = True Then
            txtPat.Text = ""
            txtGrPat.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' A non-empty group unchecks the list and clears the single code.
    ''' </summary>
    Private Sub txtGrPat_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtGrPat.Validated
        If txtGrPat.Text <> "" Then
            lstPat.Decekiraj()
            txtPat.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Checking forces rows to partition 1 and columns to partition 2 before the org-unit,
    ''' customer, salesperson and month options are hidden, so a hidden option cannot stay selected.
    ''' It also hides and clears the group-OE, org-unit list, article partitions, digit count and
    ''' parallel databases. Clearing chProsiren re-enters its handler, which does nothing because
    ''' this box is checked. The restore branch runs only when chProsiren is also off.
    ''' </summary>
    Private Sub chSkraten_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chSkraten.CheckedChanged
        Const CekiranoE = True
        If chSkraten.Checked = CekiranoE Then
            chProsiren.Checked = False
            optLevoKD1.Checked = True
            optDesnoKD2.Checked = True
            optLevoOE.Visible = False
            optDesnoOE.Visible = False
            optLevoKomint.Visible = False
            optDesnoKomint.Visible = False
            optLevoPatnikI.Visible = False
            optDesnoPatnikI.Visible = False
            optLevoMes.Visible = False
            optDesnoMes.Visible = False
            txtGOrgEd.Text = ""
            lblGOrgEd.Visible = False
            txtGOrgEd.Visible = False
            lblGImeOrgEd.Visible = False
            lstOrgEd.Decekiraj()
            lstOrgEd.Visible = False
            lblLstOE.Visible = False
            grboxPodArt.Visible = False
            lblIstTek.Visible = False
            txtIstTek.Visible = False
            chKPod1.Checked = False
            chKPod2.Checked = False
            chKPod3.Checked = False
            chKPod4.Checked = False
            chKPod5.Checked = False
            chKPod6.Checked = False
            chKPod7.Checked = False
            grboxPodArt.Visible = False
            chPocnuvaSo.Visible = False
            txtKolkuMesta.Visible = False
            lstFirParal.Decekiraj()
            lblFirParal.Visible = False
            lstFirParal.Visible = False
        ElseIf chProsiren.Checked = False Then
            optLevoOE.Visible = True
            optDesnoOE.Visible = True
            optLevoKomint.Visible = True
            optDesnoKomint.Visible = True
            optLevoPatnikI.Visible = True
            optDesnoPatnikI.Visible = True
            lblGOrgEd.Visible = True
            txtGOrgEd.Visible = True
            lblGImeOrgEd.Visible = True
            lstOrgEd.Visible = True
            lblLstOE.Visible = True
            optLevoMes.Visible = True
            optDesnoMes.Visible = True
            grboxPodArt.Visible = True
            lblIstTek.Visible = True
            txtIstTek.Visible = True
            grboxPodArt.Visible = True
            chKPod1.Checked = False
            chKPod2.Checked = False
            chKPod3.Checked = False
            chKPod4.Checked = False
            chKPod5.Checked = False
            chKPod6.Checked = False
            chKPod7.Checked = False
            chPocnuvaSo.Visible = True
            txtKolkuMesta.Visible = True

            lblFirParal.Visible = True
            lstFirParal.Visible = True


        End If
    End Sub

    ''' <summary>
    ''' Mirror of chSkraten_CheckedChanged; the same controls are hidden, cleared or restored.
    ''' </summary>
    Private Sub chProsiren_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chProsiren.CheckedChanged
        Const CekiranoE = True
        If chProsiren.Checked = CekiranoE Then
            chSkraten.Checked = False
            optLevoKD1.Checked = True
            optDesnoKD2.Checked = True
            optLevoOE.Visible = False
            optDesnoOE.Visible = False
            optLevoKomint.Visible = False
            optDesnoKomint.Visible = False
            optLevoPatnikI.Visible = False
            optDesnoPatnikI.Visible = False
            txtGOrgEd.Text = ""
            lblGOrgEd.Visible = False
            txtGOrgEd.Visible = False
            lblGImeOrgEd.Visible = False
            lstOrgEd.Decekiraj()
            lstOrgEd.Visible = False
            lblLstOE.Visible = False
            optLevoMes.Visible = False
            optDesnoMes.Visible = False
            grboxPodArt.Visible = False
            lblIstTek.Visible = False
            txtIstTek.Visible = False
            chKPod1.Checked = False
            chKPod2.Checked = False
            chKPod3.Checked = False
            chKPod4.Checked = False
            chKPod5.Checked = False
            chKPod6.Checked = False
            chKPod7.Checked = False
            grboxPodArt.Visible = False
            chPocnuvaSo.Visible = False
            txtKolkuMesta.Visible = False
            lstFirParal.Decekiraj()
            lblFirParal.Visible = False
            lstFirParal.Visible = False
        ElseIf chSkraten.Checked = False Then
            optLevoOE.Visible = True
            optDesnoOE.Visible = True
            optLevoKomint.Visible = True
            optDesnoKomint.Visible = True
            optLevoPatnikI.Visible = True
            optDesnoPatnikI.Visible = True
            lblGOrgEd.Visible = True
            txtGOrgEd.Visible = True
            lblGImeOrgEd.Visible = True
            lstOrgEd.Visible = True
            lblLstOE.Visible = True
            optLevoMes.Visible = True
            optDesnoMes.Visible = True
            grboxPodArt.Visible = True
            lblIstTek.Visible = True
            txtIstTek.Visible = True
            grboxPodArt.Visible = True
            chKPod1.Checked = False
            chKPod2.Checked = False
            chKPod3.Checked = False
            chKPod4.Checked = False
            chKPod5.Checked = False
            chKPod6.Checked = False
            chKPod7.Checked = False
            chPocnuvaSo.Visible = True
            txtKolkuMesta.Visible = True

            lblFirParal.Visible = True
            lstFirParal.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Outside "OKRIT" mode, any change of this option while the short or extended form is on puts
    ''' rows back on partition 1.
    ''' </summary>
    Private Sub optLevoOE_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optLevoOE.CheckedChanged
        Const CekiranoE = True
        If sKojIzv = "OKRIT" Then Exit Sub
        If chSkraten.Checked = CekiranoE OrElse chProsiren.Checked = CekiranoE Then
            optLevoKD1.Checked = True

        End If
    End Sub

    ''' <summary>
    ''' Same guard for the column side, putting columns back on partition 2.
    ''' </summary>
    Private Sub optDesnoOE_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optDesnoOE.CheckedChanged
        Const CekiranoE = True
        If sKojIzv = "OKRIT" Then Exit Sub
        If chSkraten.Checked = CekiranoE OrElse chProsiren.Checked = CekiranoE Then

            optDesnoKD2.Checked = True
        End If
    End Sub


    ''' <summary>
    ''' The supplier text box follows optDob, since IzvrsiPrikaz only reads it when optDob is
    ''' checked.
    ''' </summary>
    Private Sub optDob_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optDob.CheckedChanged
        Dim JaPrikaziDobavuvac As Boolean = True
        If optDob.Checked = JaPrikaziDobavuvac Then
            txtKoiDob.Visible = True
        Else
            txtKoiDob.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Sets the mode read by the layout, load and run code; it has to be assigned before the screen
    ''' is drawn.
    ''' </summary>
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal value As String)
            sKojIzv = value
        End Set
    End Property

    Private Sub txtSifraOd_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSifraOd.Validated, txtSifraDo.Validated
        If sKojIzv = "OKRIT" Then
        End If

    End Sub
    ''' <summary>
    ''' Swaps the captions of the two groups. "VKRIT" normally shows rows on the left and columns on
    ''' the right, the other modes the opposite, and checking flips that. In "AKRIT" mode the brand
    ''' checkbox is shown only while this box and optLevoArt are both checked, and it is cleared
    ''' whenever it is hidden.
    ''' </summary>
    Private Sub chSvrtiGi_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chSvrtiGi.CheckedChanged
        Const DaliEZ As Boolean = True

        If chSvrtiGi.Checked = DaliEZ Then
            If sKojIzv = "VKRIT" Then
                grboxDesno.Text = modPrv.resTek.GetString("p-red")
                grboxLevo.Text = modPrv.resTek.GetString("p-kolona")
            Else
                grboxDesno.Text = modPrv.resTek.GetString("p-kolona")
                grboxLevo.Text = modPrv.resTek.GetString("p-red")
            End If
            If sKojIzv = "AKRIT" Then
                chLevoPrikBrend.Visible = optLevoArt.Checked
                If optLevoArt.Checked = False Then
                    chLevoPrikBrend.Checked = False
                End If

            End If
        Else
            If sKojIzv = "VKRIT" Then
                grboxDesno.Text = modPrv.resTek.GetString("p-kolona")
                grboxLevo.Text = modPrv.resTek.GetString("p-red")
            Else
                grboxDesno.Text = modPrv.resTek.GetString("p-red")
                grboxLevo.Text = modPrv.resTek.GetString("p-kolona")
            End If
            If sKojIzv = "AKRIT" Then
                chLevoPrikBrend.Checked = False
                chLevoPrikBrend.Visible = False
            End If

        End If

    End Sub
    ''' <summary>
    ''' Keeps the brand checkbox tied to the article column option in "AKRIT" mode with swapped
    ''' captions.
    ''' </summary>
    Private Sub optLevoArt_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optLevoArt.CheckedChanged
        Const da As Boolean = True
        If sKojIzv = "AKRIT" AndAlso chSvrtiGi.Checked = da Then

            chLevoPrikBrend.Visible = optLevoArt.Checked
            If optLevoArt.Checked = False Then
                chLevoPrikBrend.Checked = False
            End If

        End If
    End Sub
    ''' <summary>
    ''' Selects each checked item in turn so SelectedValue returns its code, then joins the codes
    ''' with commas; checks K and V give "K,V". The selection ends on the last checked item. Both
    ''' callers first make sure at least one item is checked, so there is always a trailing comma
    ''' for Mid to drop.
    ''' </summary>
    Private Shared Function DajCekirani(ByVal lst As OpstChkListBox) As String
        Const Cekiran As Boolean = True
        Dim vrati As String = ""
        For i As Integer = 0 To lst.Items.Count - 1


            If lst.GetItemChecked(i) = Cekiran Then

                lst.SetSelected(i, True)

                vrati = vrati & Convert.ToString(lst.SelectedValue) & ","

            End If


        Next
        Return Mid(vrati, 1, Len(vrati) - 1)


    End Function
    ''' <summary>
    ''' Saves the checked display codes whenever the main tab loses focus, so Paint can re-check
    ''' them.
    ''' </summary>
    Private Sub MojTabOsnoven_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MojTabOsnoven.Leave
        Dim Brojc As Integer = lstPrikazi.KolkuImaCekirani
        KoiPrik = ""
        If Brojc > 0 Then
            KoiPrik = DajCekirani(lstPrikazi)
        End If
    End Sub

    ''' <summary>
    ''' Re-checks items from KoiPrik on every paint. Each code is one distinct letter, so InStr
    ''' finds it no matter where it sits in the string.
    ''' </summary>
    Private Sub MojTabOsnoven_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MojTabOsnoven.Paint
        Dim vPomest As Integer = 0
        ' When the value item is left out, every item after "B" moves up one place: "A" goes from
        ' index 3 to 2. "V" itself needs no shift because it is absent in that case.
        If PrikVredn = "N" AndAlso MeniPC = "WRG" Then vPomest = 1
        ' Base index for "L", raised below by 3 or 2 depending on whether "R" is present.
        Dim zbor As Integer = 6 - vPomest

        If InStr(KoiPrik, "K") > 0 Then
            lstPrikazi.SetItemChecked(0, True)
        End If
        If InStr(KoiPrik, "B") > 0 Then
            lstPrikazi.SetItemChecked(1, True)
        End If
        If InStr(KoiPrik, "V") > 0 Then
            lstPrikazi.SetItemChecked(2, True)
        End If
        If InStr(KoiPrik, "A") > 0 Then
            lstPrikazi.SetItemChecked(3 - vPomest, True)
        End If
        If InStr(KoiPrik, "T") > 0 Then
            lstPrikazi.SetItemChecked(4 - vPomest, True)
        End If
        If InStr(KoiPrik, "N") > 0 Then
            lstPrikazi.SetItemChecked(5 - vPomest, True)
        End If
        If InStr(KoiPrik, "R") > 0 Then
            lstPrikazi.SetItemChecked(6 - vPomest, True)
        End If

        ' Without the cost-price privilege the "R" item is never added, so H, F and L each move up
        ' one place. With the privilege, L ends at index 6 + 3 = 9; without it, at 6 + 2 = 8; each
        ' one lower when the value item is left out.
        If Not modPrv.TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) = "N" Then
            If InStr(KoiPrik, "H") > 0 Then
                lstPrikazi.SetItemChecked(7 - vPomest, True)
            End If
            If InStr(KoiPrik, "F") > 0 Then
                lstPrikazi.SetItemChecked(8 - vPomest, True)
            End If
            zbor += 3
        Else
            If InStr(KoiPrik, "H") > 0 Then
                lstPrikazi.SetItemChecked(6 - vPomest, True)
            End If
            If InStr(KoiPrik, "F") > 0 Then
                lstPrikazi.SetItemChecked(7 - vPomest, True)
            End If
            zbor += 2

        End If
        If InStr(KoiPrik, "L") > 0 Then
            lstPrikazi.SetItemChecked(zbor, True)
        End If

    End Sub

    ''' <summary>
    ''' In "OKRIT" mode the alternative-name option appears only with rows by article, and it is
    ''' cleared when hidden.
    ''' </summary>
    Private Sub optArt_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optArt.CheckedChanged
        Dim Da As Boolean = True

        If sKojIzv = "OKRIT" Then
            If optArt.Checked = Da Then

                chPrikAltIme.Visible = True
            Else

                chPrikAltIme.Checked = False
                chPrikAltIme.Visible = False


            End If
        End If

    End Sub


    ''' <summary>
    ''' Each partition code box shows or hides its companion checkbox through Proveri.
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
    ''' Text that is not blank shows the checkbox; blank text unchecks it and hides it, so a hidden
    ''' box cannot set its Pod argument.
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
    ''' Gives each article and customer partition box, the account box and the start date their
    ''' privilege name, and only then passes the form and AktMoznost to PrivFilt.RazresiPrivil.
    ''' </summary>
    Private Sub PostaviPrivFilt()
        txtDrugo1.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt1
        txtDrugo2.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt2
        txtDrugo3.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt3
        txtDrugo4.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt4
        txtDrugo5.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt5
        txtDrugo6.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt6
        txtDrugo7.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt7
        txtPod1.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup1
        txtPod2.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup2
        txtPod3.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup3
        txtPod4.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup4
        txtPod5.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup5
        txtPod6.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup6
        txtPod7.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup7

        txtKom.PrivFiltIme = PrivFilt.IminjaPrivil.Kto
        txtOd.PrivFiltIme = PrivFilt.IminjaPrivil.Datum_Od

        cPrivFilt = New PrivFilt()
        cPrivFilt.RazresiPrivil(Me, AktMoznost)

    End Sub

    ''' <summary>
    ''' Saves checked parallel-database positions when the tab is left; KoiPrikP is cleared when
    ''' nothing is checked.
    ''' </summary>
    Private Sub MojTabParalBaza_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MojTabParalBaza.Leave
        Dim Brojc As Integer = lstFirParal.KolkuImaCekirani
        KoiPrikP = ""
        If Brojc > 0 Then

            KoiPrikP = Konv.ObjVoStr(DajCekirani2Bazi(lstFirParal))
        End If
    End Sub

    ''' <summary>
    ''' Works like DajCekirani but joins SelectedIndex values, because the Paint handler re-checks
    ''' items by position; checks on items 0 and 2 give "0,2". The only caller checks the count
    ''' first.
    ''' </summary>
    Private Shared Function DajCekirani2Bazi(ByVal lst As OpstChkListBox) As String
        Const Cekiran As Boolean = True
        Dim vrati As String = ""
        For i As Integer = 0 To lst.Items.Count - 1


            If lst.GetItemChecked(i) = Cekiran Then

                lst.SetSelected(i, True)

                vrati = vrati & Convert.ToString(lst.SelectedIndex) & ","

            End If
        Next
        Return Mid(vrati, 1, Len(vrati) - 1)
    End Function


    ''' <summary>
    ''' Re-checks saved positions only while the list is visible, since chNeRed, chNeKolona,
    ''' chSkraten and chProsiren hide and clear it.
    ''' </summary>
    Private Sub MojTabParalBaza_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MojTabParalBaza.Paint
        Dim Cekiraj() As String
        If KoiPrikP.Trim <> "" AndAlso lstFirParal.Visible Then
            Dim VrednostaGreski As Integer
            Dim pomocen As Integer
            Cekiraj = Split(KoiPrikP, ",")
            VrednostaGreski = UBound(Cekiraj)
            For pomocen = 0 To VrednostaGreski
                lstFirParal.SetItemChecked(Konv.ObjVoInt(Cekiraj(pomocen)), True)
            Next pomocen
        End If
    End Sub

    Private Sub btnGrKup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrKup.Click
        wPopUpKomint.Aktiviraj()

    End Sub

    ''' <summary>
    ''' Reads GrKup from the pop-up itself rather than from the event argument.
    ''' </summary>
    Private Sub wPopUpKomint_VratiPodatoci(ByVal Grkup As String) Handles wPopUpKomint.VratiPodatoci

        GrKupObj = wPopUpKomint.GrKup
    End Sub

    Private Sub btnGrArt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrArt.Click
        wPopUpArt.Aktiviraj()

    End Sub

    ''' <summary>
    ''' Reads GrArt from the article pop-up; the event argument is not used.
    ''' </summary>
    Private Sub wPopUpArt_VratiPodatoci(ByVal Grkup As String) Handles wPopUpArt.VratiPodatoci

        GrArt = wPopUpArt.GrArt
    End Sub

    ''' <summary>
    ''' The two disputed-sales boxes exclude each other, so OnoKojCek can only be "K" or "V".
    ''' </summary>
    Private Sub chSporProdOdobr_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chSporProdOdob.CheckedChanged
        If chSporProdOdob.Checked Then
            chSporProdOdobVk.Checked = False
        End If
    End Sub

    Private Sub chSporProdOdobrVk_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chSporProdOdobVk.CheckedChanged
        If chSporProdOdobVk.Checked Then
            chSporProdOdob.Checked = False
        End If
    End Sub
End Class
