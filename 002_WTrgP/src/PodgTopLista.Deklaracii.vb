' Declares the state of the PodgTopLista form. It holds settings read once from TekParam and Zemi,
' the tab pages, and the labels, check boxes, radio buttons, list boxes and code-entry boxes that
' collect the report's filters and display options. Every field is built by its initializer. VB
' runs those initializers right after the base constructor and before the constructor body, so
' InitializeComponent finds every control and setting already created. ImeInterno joins
' ImeNaUserot and sKojTop into an internal name, and PregledKadeDef gives a default only for one
' sKojTop value.
Imports System.Drawing
Imports System.Windows.Forms
Imports ADODB
Imports WTrgP.OpstSifrovnik.KakovSifrovnikString

Partial Public Class PodgTopLista
    Inherits PodgOpst

#Region "Declarations"

    ''' <summary>
    ''' A single ErrorProvider handed to the txtDrugo boxes, txtIstTek, txtKolkuMesta, txtNivo,
    ''' txtDivizija and txtTipPerCen. It is declared first because field initializers run top to
    ''' bottom and those constructors receive it; declared below them, it would still be Nothing
    ''' when they are built.
    ''' </summary>
    Private GreskaProv As New ErrorProvider()

    ''' <summary>
    ''' Comma-separated list from the "tipdoknabavka" setting. Split does not trim, so "A,B" gives
    ''' {"A","B"} while "A, B" gives {"A"," B"}, and a doubled comma such as "A,,B" yields an empty
    ''' middle element.
    ''' </summary>
    Private sTipDokNab() As String = Split(TekParam.ZemiStr("tipdoknabavka"), ",")
    ''' <summary>
    ''' Same splitting rule as sTipDokNab, applied to TekParam.TipDokProd, so spaces after commas
    ''' stay inside the elements.
    ''' </summary>
    Private sTipDokProd() As String = Split(TekParam.TipDokProd, ",")
    ''' <summary>
    ''' Protected so derived classes can read it. It is trimmed and captured once when the form is
    ''' constructed, so later changes to TekParam are not seen by this instance.
    ''' </summary>
    Protected StoricMaxSifArt As String = TekParam.StoricMaxSifArt.Trim
    Protected KojaFirma As String = TekParam.KojaFirma.Trim
    Private PocnuvaSo As String = TekParam.ZemiStr("PodgPocnuvaSo").Trim
    ''' <summary>
    ''' PoNetoCeni, PrikVredn and KirLatGrPodg are copied as they come, without Trim. PrikVredn is
    ''' read from Zemi rather than TekParam.
    ''' </summary>
    Private PoNetoCeni As String = TekParam.PoNetoCeni
    Private PrikVredn As String = Zemi.PrikVredn
    Private KirLatGrPodg As String = TekParam.P_KirLatGrupi

    ''' <summary>
    ''' These settings are trimmed when captured, so a stored value with stray spaces, such as " D
    ''' ", is held as "D".
    ''' </summary>
    Private PrikGrKup As String = TekParam.ZemiStr("PrikgrKup").Trim
    Private PrikNPS As String = TekParam.ZemiStr("PrikNPS").Trim
    Private PrikGrArt As String = TekParam.ZemiStr("PrikGrArt").Trim
    Private Nagr2_PatnLokArt As String = TekParam.ZemiStr("Nagr2_PatnLokArt").Trim
    ''' <summary>
    ''' Starts as "N" on every new form regardless of any setting.
    ''' </summary>
    Private DaliPatLok As String = "N"
    ''' <summary>
    ''' Read through ZemiInt as an integer, unlike the string settings above.
    ''' </summary>
    Private KomintKontoKolku As Integer = TekParam.ZemiInt("Komint_Kto_Kolku")

    ''' <summary>
    ''' Every OpstEdenTabPage here is created with an empty caption string and TipoviEkrani.Podg.
    ''' </summary>
    Private MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private MojTabVtor As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private MojTabTret As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private MojTabPatnik As New OpstEdenTabPage("", TipoviEkrani.Podg)

    Private MojTabBrand As New OpstEdenTabPage("", TipoviEkrani.Podg)

    Private MojTabPodelba As New OpstEdenTabPage("", TipoviEkrani.Podg)

    Private MojTabPodArt As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private MojTabGrPodg As New OpstEdenTabPage("", TipoviEkrani.Podg)
    ''' <summary>
    ''' WithEvents lets Handles clauses in this partial class bind to this field's events; the same
    ''' holds for every WithEvents field below, and the fields without it cannot appear in a Handles
    ''' clause.
    ''' </summary>
    Private WithEvents MojTabParalBaza As New OpstEdenTabPage("", TipoviEkrani.Podg)
    ''' <summary>
    ''' Unlike the fields around it, this is a plain WinForms TabControl, not an OpstEdenTabPage.
    ''' </summary>
    Private MojTabCelD As New TabControl()
    Private MojTabPrvDesno As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabVtorDesno As New OpstEdenTabPage("", TipoviEkrani.Podg)

    Private lstObj As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Private lblSifra_Obj As New Label()
    Private lblOrgEd As New Label()
    Private lblImeOrgEd As New Label()
    ''' <summary>
    ''' Each TugaSifra receives the label that shows its name, so that label must be declared above
    ''' it. A label declared later would still be Nothing when passed, because initializers run in
    ''' declaration order.
    ''' </summary>
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblGOrgEd As New Label()
    Private lblGImeOrgEd As New Label()
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private chkPatLok As New OpstCheckBox()
    Private lblBezPromet As New Label()
    Private WithEvents chkBezPromet As New OpstCheckBox()
    Private lblTZOrgEd As New Label()
    Private lblTZImeOrgEd As New Label()
    ''' <summary>
    ''' txtTZOrgEd and txtTZGOrgEd use the same "OrgEd" and "GrOrg" lists as txtOrgEd and txtGOrgEd
    ''' but have their own name labels, so each pair holds and displays its own value.
    ''' </summary>
    Private WithEvents txtTZOrgEd As New TugaSifra("OrgEd", 6, lblTZImeOrgEd, Nothing)
    Private lblTZGOrgEd As New Label()
    Private lblTZGImeOrgEd As New Label()
    Private WithEvents txtTZGOrgEd As New TugaSifra("GrOrg", 6, lblTZGImeOrgEd, True, Nothing)
    Private lblLstOE As New Label()
    Private WithEvents lstOrgEd As New OpstChkListBox()
    Private lblGradovi As New Label()
    Private lstGradovi As New OpstChkListBox()
    Private lblPat As New Label()
    Private WithEvents lstPat As New OpstChkListBox()
    Private lblTipDokNab As New Label()
    Private lstTipDokNab As New OpstChkListBox()
    Private lblTipDokProd As New Label()
    Private lstTipDokProd As New OpstChkListBox()
    Private lblOd As New Label()
    Private lblDo As New Label()
    ''' <summary>
    ''' Both date boxes are built with the same OgranicuvanjaDatum.Nema option, and both are
    ''' WithEvents.
    ''' </summary>
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox()
    Private lblch As New Label()
    Private chDatVnes As New OpstCheckBox()
    Private lblTipKup As New Label()
    Private lblImeKup As New Label()
    ''' <summary>
    ''' Passes 11 as its second argument, the largest passed to any TugaSifra in this class.
    ''' </summary>
    Private WithEvents txtTipKup As New TugaSifra("Gtipkup", 11, lblImeKup, True, Nothing)
    Private lblSifraTip As New Label()
    Private lblImeSifraTip As New Label()
    Private txtSifraTip As New TugaSifra("TipKomint", 3, lblImeSifraTip, True, Nothing)
    Private lblTipKup1 As New Label()
    Private lstTipKup As New OpstChkListBox()
    Private optKup As New OpstRadioButton()
    Private optObj As New OpstRadioButton()
    Private lblKupObj As New Label()
    Private lblPodr As New Label()
    Private lstPodr As New OpstListBox()
    Private lblZapisi As New Label()
    Private txtZapisi As New NumTextBox()
    Private lblPakuv As New Label()
    Private chPakuv As New OpstCheckBox()
    Private lblTekZal As New Label()
    Private chTekZal As New OpstCheckBox()
    Private lblDijagram As New Label()
    Private chDijagram As New OpstCheckBox()
    Private lblStandKol As New Label()
    Private WithEvents chStandKol As New OpstCheckBox()
    Private WithEvents chPrikRabat As New OpstCheckBox()
    Private WithEvents chPoBrand As New OpstCheckBox()
    Private lblNovaStrana As New Label()
    Private chNovaStrana As New OpstCheckBox()
    Private lblPoMes As New Label()
    Private WithEvents chPoMes As New OpstCheckBox()
    Private lblArt As New Label()
    Private lblImeArt As New Label()
    ''' <summary>
    ''' txtArtOd and txtArtDo both use the "KatArt" list, and each writes its own label, lblImeArt
    ''' and lblImeArtDo.
    ''' </summary>
    Private txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblArtDo As New Label()
    Private lblImeArtDo As New Label()
    Private txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private lblKom As New Label()
    Private lblImeKom As New Label()
    ''' <summary>
    ''' Seven boxes use the "Komint" list: txtKom to txtKom4, txtPosr, txtSifraOd and txtSifraDo.
    ''' Each has a separate name label, so their descriptions do not overwrite one another.
    ''' </summary>
    Private txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)
    Private lblKom2 As New Label()
    Private lblImeKom2 As New Label()
    Private txtKom2 As New TugaSifra("Komint", 6, lblImeKom2, Nothing)
    Private lblKom3 As New Label()
    Private lblImeKom3 As New Label()
    Private txtKom3 As New TugaSifra("Komint", 6, lblImeKom3, Nothing)
    Private lblKom4 As New Label()
    Private lblImeKom4 As New Label()
    Private txtKom4 As New TugaSifra("Komint", 6, lblImeKom4, Nothing)
    Private lblPosr As New Label()
    Private lblImePosr As New Label()
    Private txtPosr As New TugaSifra("Komint", 6, lblImePosr, Nothing)
    Private lblGr As New Label()
    Private lblImeGr As New Label()
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg As New Label()
    Private lblImePodg As New Label()
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private lblLok As New Label()
    Private txtLok As New OpstTextBox()
    Private lblSifra As New Label()
    Private lblImeSifra As New Label()
    ''' <summary>
    ''' lblImeSifraOd is paired with txtSifraOd, while txtSifraDo writes to lblImeSifra declared
    ''' just above, so the two boxes keep separate labels despite the names.
    ''' </summary>
    Private lblImeSifraOd As New Label()
    Private WithEvents txtSifraOd As New TugaSifra("Komint", 6, lblImeSifraOd, Nothing)
    Private txtSifraDo As New TugaSifra("Komint", 6, lblImeSifra, Nothing)
    Private lblBrands As New Label()
    Private lblImeBrand As New Label()
    Private WithEvents txtBrandOd As New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)
    Private lblBrand As New Label()
    Private lstBrand As New OpstChkListBox()
    Private lblSubBrand As New Label()
    Private chSubBrand As New OpstCheckBox()
    Private lblRazbij As New Label()
    Private chRazbij As New OpstCheckBox()
    Private lblStavki As New Label()
    Private chStavki As New OpstCheckBox()
    Private WithEvents chSoProsek As New OpstCheckBox()
    Private WithEvents chProcZast As New OpstCheckBox()
    Private grboxTopPoMes As New GroupBox()
    Private lblNabavki As New Label()
    Private WithEvents chNabavki As New OpstCheckBox()
    Private WithEvents chPrikProd As New OpstCheckBox()
    Private chPrikTezina As New OpstCheckBox()
    Private chPrikDobav As New OpstCheckBox()
    Private WithEvents chPrikRazlCena As New OpstCheckBox()
    Private WithEvents chPrikKolic As New OpstCheckBox()
    Private WithEvents chPrikBKolic As New OpstCheckBox()
    Private optProdazna As New OpstRadioButton()
    Private optNabavna As New OpstRadioButton()
    Private chPrikAdr As New OpstCheckBox()
    Private chPrikLitri As New OpstCheckBox()
    Private lblPrikLitri As New Label()
    Private lblPrikKolic As New Label()
    Private WithEvents chTop10 As New OpstCheckBox()
    ''' <summary>
    ''' Radio buttons exclude one another only within the container they are added to. Which of
    ''' these options are mutually exclusive therefore depends on the GroupBox or page each is
    ''' placed in, not on declaration order.
    ''' </summary>
    Private optPoGr As New OpstRadioButton()
    Private optPoPodg As New OpstRadioButton()
    Private optVrednost As New OpstRadioButton()
    Private optKolicina As New OpstRadioButton()
    Private grboxKolVredn As New GroupBox()
    Private optPoKolic As New OpstRadioButton()
    Private optPoTezina As New OpstRadioButton()
    Private optPoKomPak As New OpstRadioButton()
    Private optPoTransPak As New OpstRadioButton()
    Private chPrikGrPodg As New OpstCheckBox()
    Private grboxPrikaziPo As New GroupBox()
    Private lblPrikTezina As New Label()
    Private lblPrikRCena As New Label()
    Private WithEvents chSoPodgr As New OpstCheckBox()
    Private WithEvents chSoBrendovi As New OpstCheckBox()
    Private WithEvents chSoAPod4 As New OpstCheckBox()
    Private lblSoVred As New Label()
    Private chSoVred As New OpstCheckBox()
    Private lblSifZbiren As New Label()
    Private lblImeSifZbiren As New Label()
    Private txtSifZbiren As New TugaSifra("DrgPodel1", 4, lblImeSifZbiren, Nothing, True)
    Private lblPod1 As New Label()
    Private lblImePod1 As New Label()
    ''' <summary>
    ''' txtPod1 to txtPod7 map one to one onto the lists "KDrugo1" to "KDrugo7" and onto lblImePod1
    ''' to lblImePod7. An added box of this kind needs its own label field declared above it.
    ''' </summary>
    Private WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
    Private lblPod2 As New Label()
    Private lblImePod2 As New Label()
    Private WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)
    Private lblPod3 As New Label()
    Private lblImePod3 As New Label()
    Private WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)
    Private lblPod4 As New Label()
    Private lblImePod4 As New Label()
    Private WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)
    Private lblPod5 As New Label()
    Private lblImePod5 As New Label()
    Private WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)
    Private lblPod6 As New Label()
    Private lblImePod6 As New Label()
    Private WithEvents txtPod6 As New TugaSifra("KDrugo6", 4, lblImePod6, Nothing, True)
    Private lblPod7 As New Label()
    Private lblImePod7 As New Label()
    Private WithEvents txtPod7 As New TugaSifra("KDrugo7", 4, lblImePod7, Nothing, True)
    Private lblChPod1 As New Label()
    Private chKPod1 As New OpstCheckBox()
    Private lblChPod2 As New Label()
    Private chKPod2 As New OpstCheckBox()
    Private lblChPod3 As New Label()
    Private chKPod3 As New OpstCheckBox()
    Private lblChPod4 As New Label()
    Private chKPod4 As New OpstCheckBox()
    Private lblChPod5 As New Label()
    Private chKPod5 As New OpstCheckBox()
    Private lblChPod6 As New Label()
    Private chKPod6 As New OpstCheckBox()
    Private lblChPod7 As New Label()
    Private chKPod7 As New OpstCheckBox()
    Private lblPatnik As New Label()
    Private lblImePat As New Label()
    Private WithEvents txtPat As New TugaSifra("Patnici", 4, lblImePat, Nothing, True)
    Private lblGrPat As New Label()
    Private lblImeGrPat As New Label()
    Private WithEvents txtGrPat As New TugaSifra("GrPat", 6, lblImeGrPat, True, Nothing)
    ''' <summary>
    ''' The fourteen lblImeDr and lblDr labels are declared before txtDrugo1 to txtDrugo7, so each
    ''' box receives an already constructed name label, lblImeDr1 to lblImeDr7 in order.
    ''' </summary>
    Private lblImeDr1 As New Label()
    Private lblImeDr2 As New Label()
    Private lblImeDr3 As New Label()
    Private lblImeDr4 As New Label()
    Private lblImeDr5 As New Label()
    Private lblImeDr6 As New Label()
    Private lblImeDr7 As New Label()
    Private lblDr1 As New Label()
    Private lblDr2 As New Label()
    Private lblDr3 As New Label()
    Private lblDr4 As New Label()
    Private lblDr5 As New Label()
    Private lblDr6 As New Label()
    Private lblDr7 As New Label()
    ''' <summary>
    ''' Unlike the KDrugo boxes, which pass Nothing, these seven pass GreskaProv, so they all
    ''' receive the same ErrorProvider instance.
    ''' </summary>
    Private txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Private txtDrugo2 As New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Private txtDrugo3 As New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Private txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Private txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
    Private txtDrugo6 As New TugaSifra("Drugo6", 4, lblImeDr6, GreskaProv, True)
    Private txtDrugo7 As New TugaSifra("Drugo7", 4, lblImeDr7, GreskaProv, True)
    Private lblReg As New Label()
    Private lstReg As New OpstChkListBox()
    Private lblSifMst As New Label()
    Private lblImeMst As New Label()
    Private txtSifMest As New TugaSifra("ProdMest", 6, lblImeMst, Nothing, True)
    Private lblPoProdMst As New Label()
    Private chPoProdMst As New OpstCheckBox()
    Private optSoDDV As New OpstRadioButton()
    Private optBezDDV As New OpstRadioButton()
    Private optBezRab As New OpstRadioButton()
    Private optNPS As New OpstRadioButton()
    Private optUl As New OpstRadioButton()
    Private chDevCeni As New OpstCheckBox()
    Private lblCeni As New Label()
    Private lblDenovi As New Label()
    Private txtDenovi As New NumTextBox()
    Private lblOpisDenovi As New Label()
    Private lblIznos As New Label()
    ''' <summary>
    ''' txtIznosOd and txtIznosDo are two NumTextBox fields that share the single label lblIznos.
    ''' </summary>
    Private txtIznosOd As New NumTextBox()
    Private txtIznosDo As New NumTextBox()
    Private optBrand As New OpstRadioButton()
    Private chPoPatGrPat As New OpstCheckBox()
    Private chPoBrendRov As New OpstCheckBox()
    Private chPoPatRov As New OpstCheckBox()
    Private optZBrand As New OpstRadioButton()
    Private optGrupa As New OpstRadioButton()
    Private optPodg As New OpstRadioButton()
    Private optArt As New OpstRadioButton()
    Private optGrad As New OpstRadioButton()
    Private optKomint As New OpstRadioButton()
    Private optADrugo4 As New OpstRadioButton()
    Private optKArtikli As New OpstRadioButton()
    Private WithEvents optPod4PatBrArt As New OpstRadioButton()
    Private WithEvents optPod4Datum As New OpstRadioButton()
    Private optObjekt As New OpstRadioButton()
    Private grboxPoMes As New GroupBox()
    Private optULT As New OpstRadioButton()
    Private optTez As New OpstRadioButton()
    Private optKolic As New OpstRadioButton()
    Private grboxKojaKolic As New GroupBox()
    Private lblIstTek As New Label()
    ''' <summary>
    ''' txtIstTek and txtKolkuMesta are both built with 1 as their first argument and GreskaProv as
    ''' their last, so they also share the form's ErrorProvider.
    ''' </summary>
    Private txtIstTek As New StrTextBox(1, "TI", False, GreskaProv)
    Private lblOpisIstTek As New Label()
    Private lblKolkuMesta As New Label()
    Private txtKolkuMesta As New StrTextBox(1, "23456", False, GreskaProv)
    Private lblOpisKolkuMesta As New Label()
    Private lblPocnuvaSo As New Label()
    Private chPocnuvaSo As New OpstCheckBox()
    Private lblPoEdMera As New Label()
    Private chPoEdMera As New OpstCheckBox()
    Private lblchPoOrgEd As New Label()
    Private chPoOrgEd As New OpstCheckBox()
    Private lblPoGodini As New Label()
    Private WithEvents chPoGodini As New OpstCheckBox()
    Private optPoOrgEd As New OpstRadioButton()
    Private optPoPat As New OpstRadioButton()
    Private optPoGrPat As New OpstRadioButton()
    Private optPoKomint As New OpstRadioButton()
    Private optPoPrevoz As New OpstRadioButton()
    Private optPoProdM As New OpstRadioButton()
    Private optPoLok As New OpstRadioButton()
    Private grboxTopOrgEd As New GroupBox()
    Private optPoMes As New OpstRadioButton()
    Private optPoNed As New OpstRadioButton()
    Private optPoDen As New OpstRadioButton()
    Private grboxKojPeriod As New GroupBox()
    Private lblKoef As New Label()
    Private txtKoef As New NumTextBox()
    Private lblSiteArt As New Label()
    Private chSiteArt As New OpstCheckBox()
    Private chSkraten As New OpstCheckBox()
    Private lblVklOProd As New Label()
    Private chVklOProd As New OpstCheckBox()
    Private lblNivo As New Label()
    Private lblImeNivo As New Label()
    ''' <summary>
    ''' The only TugaSifra in this class given both True and GreskaProv, followed by a further True.
    ''' </summary>
    Private txtNivo As New TugaSifra("Nivo", 2, lblImeNivo, True, GreskaProv, True)
    Private lblKojaCena As New Label()
    Private txtKojaCena As New OpstTextBox()
    Private lblGrupa As New Label()
    Private WithEvents lstGrupa As New OpstChkListBox()
    Private lblPodg1 As New Label()
    Private WithEvents lstPodg As New OpstChkListBox()
    ''' <summary>
    ''' Captured once from the "PrethBaza" setting and trimmed, the same way as the settings at the
    ''' top of the class.
    ''' </summary>
    Private ImeParBaza As String = TekParam.ZemiStr("PrethBaza").Trim
    Private lblchPrethBaza As New Label()
    Private WithEvents chPrethBaza As New OpstCheckBox()
    Private chPrikAltIme As New OpstCheckBox()
    Private chPrikAltSif As New OpstCheckBox()
    Private chPrikBarKod As New OpstCheckBox()
    Private lblFirParal As New Label()
    Private WithEvents lstFirParal As New OpstChkListBox()
    Private KoiPrik As String = ""
    Private lblDivizija As New Label()
    Private lblImeDivizija As New Label()
    Private txtDivizija As New TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)
    Private grboxSelect As New GroupBox()
    Private grboxKupObj As New GroupBox()
    Private grboxKoiCeni As New GroupBox()
    Private grboxTekZal As New GroupBox()
    Private grboxDesno As New GroupBox()
    Private grboxLevo As New GroupBox()
    Private grboxPrikazi As New GroupBox()
    Private grboxRabat As New GroupBox()
    Private lblZalDat As New Label()
    Private chZalDat As New OpstCheckBox()

    ''' <summary>
    ''' The group tab page, its label, its button and the wPopUpKomint panel are created together,
    ''' and the button and the panel are WithEvents so their events can be bound.
    ''' </summary>
    Private MojTabGrKup As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private lblGrKup As New Label()
    Private WithEvents btnGrKup As New Button()
    ''' <summary>
    ''' Built with 5, 100, two Nothing arguments, True and "M". wPopUpArt below takes the same first
    ''' five arguments without the final string.
    ''' </summary>
    Private WithEvents wPopUpKomint As New NasPanelPopUpGrKomObj(5, 100, Nothing, Nothing, True, "M")

    Private MojTabGrArt As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private lblGrArt As New Label()
    Private WithEvents btnGrArt As New Button()
    Private WithEvents wPopUpArt As New NasPanelPopUpGrArt(5, 100, Nothing, Nothing, True)

    Private pnlGrArtKup As New Panel()

    Private lblArtBezProd As New Label()
    Private chArtBezProd As New OpstCheckBox()
    Private lblSamoAkt As New Label()
    Private chSamoAkt As New OpstCheckBox()
    Private lblNerealNarac As New Label()
    Private chNerealNarac As New OpstCheckBox()
    Private lblTipDokKalo As New Label()
    Private lstTipDokKalo As New OpstChkListBox()
    Private lblKomKomerc As New Label()
    Private chKomKomerc As New OpstCheckBox()

    Private lblSifra_KatStatus As New Label()
    Private lblImeSifra_KatStatus As New Label()
    Private txtSifra_KatStatus As New TugaSifra("KatStatus", 3, lblImeSifra_KatStatus, Nothing, True)
    Private lblDajFinOdobr As New Label()
    Private chDajFinOdobr As New OpstCheckBox()

    Private lblPoStilovi As New Label()
    Private chPoStilovi As New OpstCheckBox()

    Private lblTipPerCen As New Label()
    Private lblImeTipPerCen As New Label()
    Private txtTipPerCen As New TugaSifra("TipPerCenovnik", 4, lblImeTipPerCen, GreskaProv)

#End Region

    ''' <summary>
    ''' Calls the base constructor with an empty first argument, AktMoznost and True. VB runs every
    ''' field initializer above between MyBase.New and the next statement, so InitializeComponent
    ''' sees all controls and TekParam values in place. Code that ran inside the base constructor
    ''' would still find these fields set to Nothing.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        Me.InitializeComponent()

    End Sub

    Protected Overrides Function ImeIzvestaj() As String

    End Function

    ''' <summary>
    ''' Builds the name by plain concatenation with no separator. With ImeNaUserot "U1" and sKojTop
    ''' "TopVrednost" the result is "U1TopVrednostTopLista", so each sKojTop value yields its own
    ''' name for the same ImeNaUserot.
    ''' </summary>
    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & sKojTop & "TopLista"
    End Function

    ''' <summary>
    ''' Returns "G" only when sKojTop equals "TopVrednost". For any other value the function ends
    ''' without a Return statement and yields Nothing, the default for String.
    ''' </summary>
    Protected Overrides Function PregledKadeDef() As String
        If sKojTop = "TopVrednost" Then
            Return "G"
        End If
    End Function

End Class
