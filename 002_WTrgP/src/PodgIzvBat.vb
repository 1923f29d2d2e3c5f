' Builds a report-parameter form with several tabs and side panels of filter fields, checked lists
' and radio groups, then turns the user's choices into one call on IzvBat. NacrtajEkran lays out
' the controls, and DrugoLoad then fills the lists and sets the defaults. DekodirajKojIzv must run
' first, because it sets bIzvBat, which decides which entries NapolniIzvBat puts into lstIzv.
' Event handlers keep competing inputs exclusive: one code versus a group code versus a checked
' list, the chNeRed/chNeKolona pair, and the chSkraten/chProsiren pair. IzvrsiPrikaz reads the
' controls into level codes, flags and strings, checks the chosen measure against the report in
' lstIzv, and sends the art_kup_mes, obj_mes, kup_razl and grp_razl reports to IzvBat.ProdPoKupBat
' and the others to IzvBat.VkrstProdBat.
Public Partial Class PodgIzvBat

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Dim GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Read once, when the instance's field initializers run, which is after the base constructor
    ''' returns and before InitializeComponent.
    ''' </summary>
    Dim KojaFirma As String = TekParam.KojaFirma.Trim()
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub New(ByVal AktMoznost As String)
        ' VB runs all field initializers of this class right after this base call, in declaration
        ' order. So GreskaProv already exists when later initializers such as txtIstTek and
        ' txtKolkuMesta receive it, and the TekParam values read by fields are captured here.
        MyBase.New("", AktMoznost, True)
        InitializeComponent()
    End Sub
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Dim sTipDokProd() As String = Split(TekParam.TipDokProd, ",")
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Dim PocnuvaSo As String = TekParam.ZemiStr("PodgPocnuvaSo").Trim
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    ''' <summary>
    ''' Each tab page is attached to MojTabCel and filled by NovTabEden followed by NovContainer in
    ''' NacrtajEkran. MojTabVtor and MojTabDok both use the "p-dr_filtri" caption key.
    ''' </summary>
    Private WithEvents MojTabVtor As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPodelba As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPodArt As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabDok As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPat As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabBrAkt As New OpstEdenTabPage("", TipoviEkrani.Podg)
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''
#Region "Promenlivi"
    Private lblIzv As New Label
    ''' <summary>
    ''' Report selector. Its SelektiranaSifra (kup_mes, art_mes, kup_grp_1 and so on) picks the
    ''' branch in IzvrsiPrikaz and the default measure in DefStiklirajKod. It is filled by
    ''' NapolniIzvBat.
    ''' </summary>
    Private WithEvents lstIzv As New OpstSifComboBox(False, OpstSifrovnik.KakovSifrovnikString.SamoIme)

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    ''' <summary>
    ''' Single code. In IzvrsiPrikaz it wins over txtGOrgEd and lstOrgEd and is sent as KoeOE. Its
    ''' Validated handler clears the other two inputs.
    ''' </summary>
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    ''' <summary>
    ''' Group code. When txtOrgEd is empty, it is expanded through BazaGrOrg.Podigni and
    ''' DajNizaOrgEd into the comma list NizaOE.
    ''' </summary>
    Private WithEvents txtGOrgEd As New WTrgP.TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblLstOE As New Label
    ''' <summary>
    ''' Filled from "OrgEd" in DrugoLoad. Its checked codes are used as NizaOE only when both
    ''' txtOrgEd and txtGOrgEd are empty, and checking anything here clears those two fields on
    ''' Validated.
    ''' </summary>
    Private WithEvents lstOrgEd As New WTrgP.OpstChkListBox

    Private lblPat As New Label
    Private lblImePat As New Label
    ''' <summary>
    ''' Single code. It takes priority over txtGrPat and lstPat when IzvrsiPrikaz builds KoiPat, and
    ''' its raw text is also passed on its own to ProdPoKupBat.
    ''' </summary>
    Private WithEvents txtPat As New TugaSifra("Patnici", 3, lblImePat, Nothing)
    Private lblLstPat As New Label
    ''' <summary>
    ''' Filled from "Patnici" in DrugoLoad. Its checked codes become KoiPat only when txtPat and
    ''' txtGrPat are both empty.
    ''' </summary>
    Private WithEvents lstPat As New OpstChkListBox

    Private lblIstTek As New Label
    ''' <summary>
    ''' Set to "I" in DrugoLoad. Its text goes unchanged to both IzvBat calls, and it is hidden
    ''' while chSkraten or chProsiren is checked.
    ''' </summary>
    Private WithEvents txtIstTek As New StrTextBox(1, "TI", False, GreskaProv)
    Private lblOpisIstTek As New Label

    Private lblGrPat As New Label
    Private lblImeGrPat As New Label
    ''' <summary>
    ''' Group code. When txtPat is empty it is expanded by BazaGrPat.DajNizaPatnici into KoiPat, and
    ''' its Validated handler clears txtPat and the lstPat checks.
    ''' </summary>
    Private WithEvents txtGrPat As New WTrgP.TugaSifra("GrPat", 6, lblImeGrPat, Nothing)

    Private lblGradovi As New Label
    ''' <summary>
    ''' Filled from "Grad". DajCekiraniPoNovo turns its checks into the Gradovi string that both
    ''' report calls receive.
    ''' </summary>
    Private lstGradovi As New WTrgP.OpstChkListBox

    Private lblOd As New Label
    Private lblDo As New Label
    ''' <summary>
    ''' Changing either date raises txtOd_ValueChanged, which unchecks chSite. ProdPoKupBat gets the
    ''' dates as strings only when chSite is unchecked, while VkrstProdBat gets chSite.Checked and
    ''' the raw values.
    ''' </summary>
    Private WithEvents txtOd As New WTrgP.DatumTextBox(WTrgP.DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New WTrgP.DatumTextBox(WTrgP.DatumTextBox.OgranicuvanjaDatum.Nema)
    ''' <summary>
    ''' When checked, Od and Do_ stay "" for ProdPoKupBat, so the dates are not applied on that
    ''' path.
    ''' </summary>
    Private chSite As New OpstCheckBox
    Private lblch As New Label
    ''' <summary>
    ''' When checked, Razdvoj is "V" instead of the default "D", and both report calls receive it.
    ''' </summary>
    Private chDatVnes As New OpstCheckBox
    Private lblOdSvrti As New Label

    Private lblTipKup As New Label
    ''' <summary>
    ''' Filled from "Gtipkup". Its checked codes are read with DajCekiraniSoNavodnici into
    ''' TIjaSifri, unlike the other lists, which use DajCekiraniPoNovo.
    ''' </summary>
    Private WithEvents lstTipKup As New OpstChkListBox

    Private lblSifTip As New Label
    ''' <summary>
    ''' Its SelektiranaSifra, trimmed, goes to both report calls as a single code.
    ''' </summary>
    Private WithEvents lstSifTip As New OpstTugaComboBox("TipKomint", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)

    Private lblVidProdObj As New Label
    ''' <summary>
    ''' Only VkrstProdBat receives its trimmed selection, as VidProdObj.
    ''' </summary>
    Private WithEvents lstVidProdObj As New OpstTugaComboBox("VidProdObj", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)

    ''' <summary>
    ''' optObj switches KojObjekt to Objekt, but kup_mes, art_mes and kup_grp_* force Komintent and
    ''' obj_mes forces Objekt. The group is shown only for art_kup_mes by DefStiklirajKod.
    ''' </summary>
    Private optKup As New OpstRadioButton
    Private optObj As New OpstRadioButton
    Private lblKupObj As New Label

    Private lblArt As New Label
    Private lblImeArt As New Label
    ''' <summary>
    ''' From/to pair on the same catalogue ("KatArt"), each with its own name label. Both texts are
    ''' passed as they are to both report calls.
    ''' </summary>
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblArtDo As New Label
    Private lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)

    Private lblKom As New Label
    Private lblImeKom As New Label
    ''' <summary>
    ''' Passed as txtKom.Text to both report calls. A column level "KO" is a separate choice made
    ''' with optDesnoKomint.
    ''' </summary>
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)

    Private lblGr As New Label
    Private lblImeGr As New Label
    ''' <summary>
    ''' ProdPoKupBat receives only this text. VkrstProdBat receives sGrupa, which joins the lstGrupa
    ''' checks with this code.
    ''' </summary>
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)

    Private lblPodg As New Label
    Private lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)

    Private lblLok As New Label
    ''' <summary>
    ''' Sent trimmed to VkrstProdBat and untrimmed to ProdPoKupBat.
    ''' </summary>
    Private WithEvents txtLok As New OpstTextBox

    Private lblSifra As New Label
    Private lblImeSifra As New Label
    Private lblImeSifraOd As New Label

    ''' <summary>
    ''' From/to pair. Leaving either field calls txtSifraOd_Validated, which enables optDesnoObj
    ''' only while both texts are equal.
    ''' </summary>
    Private WithEvents txtSifraOd As New TugaSifra("Komint", 6, lblImeSifraOd, Nothing)
    Private WithEvents txtSifraDo As New TugaSifra("Komint", 6, lblImeSifra, Nothing)

    Private lblBrands As New Label
    Private lblImeBrand As New Label
    ''' <summary>
    ''' Single code despite the "Od" suffix. Its text goes to both report calls.
    ''' </summary>
    Private WithEvents txtBrandOd As New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)

    Private lblRazbij As New Label
    ''' <summary>
    ''' CheckState Checked sets Prsifri to Da for both report calls.
    ''' </summary>
    Private chRazbij As New OpstCheckBox

    Private lblSvrtiGi As New Label
    ''' <summary>
    ''' Its handler swaps the captions of grboxLevo and grboxDesno between the "p-red" and
    ''' "p-kolona" strings.
    ''' </summary>
    Private WithEvents chSvrtiGi As New OpstCheckBox

    Private lblPod1 As New Label
    Private lblImePod1 As New Label
    ''' <summary>
    ''' txtPod1 to txtPod7 each have a Validated handler that calls Proveri, which shows the
    ''' matching chKPod box only while the field has non-blank text.
    ''' </summary>
    Private WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)

    Private lblPod2 As New Label
    Private lblImePod2 As New Label
    Private WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)

    Private lblPod3 As New Label
    Private lblImePod3 As New Label
    Private WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)

    Private lblPod4 As New Label
    Private lblImePod4 As New Label
    Private WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)

    Private lblPod5 As New Label
    Private lblImePod5 As New Label
    Private WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)

    Private lblPod6 As New Label
    Private lblImePod6 As New Label
    Private WithEvents txtPod6 As New TugaSifra("KDrugo6", 4, lblImePod6, Nothing, True)

    Private lblPod7 As New Label
    Private lblImePod7 As New Label
    Private WithEvents txtPod7 As New TugaSifra("KDrugo7", 4, lblImePod7, Nothing, True)

    Private lblChPod1 As New Label
    ''' <summary>
    ''' chKPod1 to chKPod7 start hidden and are unchecked whenever the paired txtPod is blanked or
    ''' chSkraten/chProsiren toggles. A checked box sets the matching bPod flag, which only
    ''' VkrstProdBat receives.
    ''' </summary>
    Private WithEvents chKPod1 As New OpstCheckBox
    Private lblChPod2 As New Label
    Private WithEvents chKPod2 As New OpstCheckBox
    Private lblChPod3 As New Label
    Private WithEvents chKPod3 As New OpstCheckBox
    Private lblChPod4 As New Label
    Private WithEvents chKPod4 As New OpstCheckBox
    Private lblChPod5 As New Label
    Private WithEvents chKPod5 As New OpstCheckBox
    Private lblChPod6 As New Label
    Private WithEvents chKPod6 As New OpstCheckBox
    Private lblChPod7 As New Label
    Private WithEvents chKPod7 As New OpstCheckBox

    Private lblNivo As New Label
    Private lblImeNivo As New Label
    ''' <summary>
    ''' Passed only to VkrstProdBat. Choosing optDesnoNivo is a separate setting, column level "NI".
    ''' </summary>
    Private WithEvents txtNivo As New TugaSifra("Nivo", 6, lblImeNivo, True, Nothing)

    Private lblReg As New Label
    ''' <summary>
    ''' Filled from "Gregion". Its checks become Regioni for both report calls.
    ''' </summary>
    Private lstReg As New WTrgP.OpstChkListBox

    Private lblTipDokProd As New Label
    ''' <summary>
    ''' Filled in DrugoLoad from the stored procedure sp_PodigniMatTipDok and pre-checked from the
    ''' comma-separated TekParam.TipDokProd values held in sTipDokProd.
    ''' </summary>
    Private lstTipDokProd As New OpstChkListBox

    ''' <summary>
    ''' One of these four sets KojaCena in IzvrsiPrikaz: optSoDDV keeps Krajna (the default),
    ''' optBezDDV gives SoRabat, optBezRab gives Osnovna and optNPS gives DeviznaNPS. The group is
    ''' hidden after load, so the default normally stands.
    ''' </summary>
    Private optSoDDV As New WTrgP.OpstRadioButton
    Private optBezDDV As New WTrgP.OpstRadioButton
    Private optBezRab As New WTrgP.OpstRadioButton
    Private optNPS As New WTrgP.OpstRadioButton

    ''' <summary>
    ''' Of this set, IzvrsiPrikaz reads optLevoPatnikI, optLevoPatnikT and optLevoMesec; these three
    ''' are placed inside grboxLevo. optLevoKD1 is checked in DrugoLoad and again whenever chSkraten
    ''' or chProsiren is checked.
    ''' </summary>
    Private optLevoKD1 As New OpstRadioButton
    Private optLevoKD2 As New OpstRadioButton
    Private optLevoKD3 As New OpstRadioButton
    Private optLevoKD4 As New OpstRadioButton
    Private optLevoKD5 As New OpstRadioButton
    Private optLevoKD6 As New OpstRadioButton
    Private optLevoKD7 As New OpstRadioButton
    Private optLevoGR As New OpstRadioButton
    Private optLevoRE As New OpstRadioButton
    Private optLevoTipKup As New OpstRadioButton
    Private optLevoNivo As New OpstRadioButton
    Private optLevoPatnikI As New OpstRadioButton
    Private optLevoPatnikT As New OpstRadioButton
    Private optLevoKomint As New OpstRadioButton
    Private optLevoTipKomint As New OpstRadioButton
    Private optLevoVidProdObj As New OpstRadioButton
    ''' <summary>
    ''' WithEvents only so that chSkraten_CheckedChanged and chProsiren_CheckedChanged can hide and
    ''' show it along with optDesnoOE.
    ''' </summary>
    Private WithEvents optLevoOE As New OpstRadioButton
    Private optLevoMes As New OpstRadioButton
    Private optLevoTipDok As New OpstRadioButton

    ''' <summary>
    ''' Each optDesno option maps to a two-letter KolonolNivo code in IzvrsiPrikaz. optDesnoKD1 has
    ''' no branch there, so it leaves the "D1" default in place.
    ''' </summary>
    Private optDesnoKD1 As New OpstRadioButton
    Private optDesnoKD2 As New OpstRadioButton
    Private optDesnoKD3 As New OpstRadioButton
    Private optDesnoKD4 As New OpstRadioButton
    Private optDesnoKD5 As New OpstRadioButton
    Private optDesnoKD6 As New OpstRadioButton
    Private optDesnoKD7 As New OpstRadioButton
    Private optDesnoGR As New OpstRadioButton
    Private optDesnoRE As New OpstRadioButton
    Private optDesnoTipKup As New OpstRadioButton
    Private optDesnoNivo As New OpstRadioButton
    Private optDesnoKomint As New OpstRadioButton
    ''' <summary>
    ''' Disabled at load and re-enabled only while txtSifraOd equals txtSifraDo. When chosen it
    ''' gives column level "OB".
    ''' </summary>
    Private optDesnoObj As New WTrgP.OpstRadioButton
    Private optDesnoPatnikI As New OpstRadioButton
    Private optDesnoPatnikT As New OpstRadioButton
    Private optDesnoTipKomint As New OpstRadioButton
    Private optDesnoVidProdObj As New OpstRadioButton
    Private WithEvents optDesnoOE As New OpstRadioButton
    Private optDesnoMes As New OpstRadioButton
    Private optDesnoTipDok As New OpstRadioButton


    ''' <summary>
    ''' Row options. IzvrsiPrikaz maps them to RedolNivo codes AR, GR, PG, D1–D7, BR, KT, ME, KH and
    ''' DI. optArt is WithEvents so that its handler can show or hide chPrikAltIme.
    ''' </summary>
    Private WithEvents optArt As New WTrgP.OpstRadioButton
    Private optGrupa As New OpstRadioButton
    Private optPodg As New OpstRadioButton
    Private optPod1 As New OpstRadioButton
    Private optPod2 As New OpstRadioButton
    Private optPod3 As New OpstRadioButton
    Private optPod4 As New OpstRadioButton
    Private optPod5 As New OpstRadioButton
    Private optPod6 As New OpstRadioButton
    Private optPod7 As New OpstRadioButton
    Private optBrand As New WTrgP.OpstRadioButton
    ''' <summary>
    ''' WithEvents so that its handler can show txtKoiDob. When it is checked, the row level becomes
    ''' "KT" and sKoeDobav takes the trimmed txtKoiDob text.
    ''' </summary>
    Private WithEvents optDob As New WTrgP.OpstRadioButton
    Private optMesec As New WTrgP.OpstRadioButton
    Private optKatHier As New WTrgP.OpstRadioButton
    Private optDiv As New WTrgP.OpstRadioButton

    Private WithEvents optLevoArt As New WTrgP.OpstRadioButton
    ''' <summary>
    ''' Hidden in DrugoLoad. Its checked state is still read into bPrikBrend for VkrstProdBat.
    ''' </summary>
    Private WithEvents chLevoPrikBrend As New WTrgP.OpstCheckBox

    Private optLevoGrupa As New OpstRadioButton
    Private optLevoPodg As New OpstRadioButton
    Private optLevoPod1 As New OpstRadioButton
    Private optLevoPod2 As New OpstRadioButton
    Private optLevoPod3 As New OpstRadioButton
    Private optLevoPod4 As New OpstRadioButton
    Private optLevoPod5 As New OpstRadioButton
    Private optLevoPod6 As New OpstRadioButton
    Private optLevoPod7 As New OpstRadioButton
    Private optLevoBrand As New OpstRadioButton
    Private WithEvents optLevoDob As New OpstRadioButton
    Private optLevoMesec As New OpstRadioButton
    Private optLevoKatHier As New OpstRadioButton
    Private optLevoDiv As New OpstRadioButton

    Private lblPrikazi As New Label
    ''' <summary>
    ''' Measure choices with codes K, B, P and V at indexes 0–3, set by PopolniLista.
    ''' StiklirajSamoOva checks them by index, so their order must not change.
    ''' </summary>
    Private lstPrikazi As New WTrgP.OpstChkListBox

    ''' <summary>
    ''' chNeKolona and chNeRed exclude each other and also clear chNeKomint and chNeArtikal. In
    ''' IzvrsiPrikaz they choose sStavIlis "K" or "A" and the RedKol caption text.
    ''' </summary>
    Private WithEvents chNeKolona As New WTrgP.OpstCheckBox
    Private WithEvents chNeRed As New WTrgP.OpstCheckBox
    Private grboxNeRaspr As New System.Windows.Forms.GroupBox
    ''' <summary>
    ''' Mutually exclusive pair. Checking either resets the row/column defaults, hides several
    ''' inputs and sets SkratenIzg to Da. chProsiren also sets Prosiren to Ne.
    ''' </summary>
    Private WithEvents chSkraten As New WTrgP.OpstCheckBox
    Private WithEvents chProsiren As New WTrgP.OpstCheckBox
    ''' <summary>
    ''' Both are checked at load. Unchecking chNeKomint sets bKomint to Ne and unchecking
    ''' chNeArtikal sets bMesec to Ne, and chNeRed or chNeKolona unchecks both.
    ''' </summary>
    Private WithEvents chNeKomint As New WTrgP.OpstCheckBox
    Private WithEvents chNeArtikal As New WTrgP.OpstCheckBox
    ''' <summary>
    ''' Placed just above grboxDesno and visible only while optDob is checked. Its trimmed text
    ''' becomes sKoeDobav only in that case.
    ''' </summary>
    Private txtKoiDob As New WTrgP.OpstTextBox
    Private lblImeDr1, lblImeDr2, lblImeDr3, lblImeDr4, lblImeDr5, lblImeDr6, lblImeDr7 As New Label
    Private lblDr1, lblDr2, lblDr3, lblDr4, lblDr5, lblDr6, lblDr7 As New Label
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private WithEvents txtDrugo1 As New WTrgP.TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    ''' <summary>
    ''' txtDrugo1 to txtDrugo7 share GreskaProv and fill the "p-pod_art" tab. All seven go to both
    ''' report calls, after the customer-side txtPod fields in the argument lists.
    ''' </summary>
    Private WithEvents txtDrugo2 As New WTrgP.TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Private WithEvents txtDrugo3 As New WTrgP.TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Private WithEvents txtDrugo4 As New WTrgP.TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Private WithEvents txtDrugo5 As New WTrgP.TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
    Private WithEvents txtDrugo6 As New WTrgP.TugaSifra("Drugo6", 4, lblImeDr6, GreskaProv, True)
    Private WithEvents txtDrugo7 As New WTrgP.TugaSifra("Drugo7", 4, lblImeDr7, GreskaProv, True)
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private grboxKupObj As New System.Windows.Forms.GroupBox
    ''' <summary>
    ''' grboxLevo is built with the "p-kolona" caption and the KolonolNivo options, and grboxDesno
    ''' with the "p-red" caption and the RedolNivo options. chSvrtiGi swaps only these captions.
    ''' </summary>
    Private grboxDesno As New System.Windows.Forms.GroupBox
    Private grboxLevo As New System.Windows.Forms.GroupBox
    Private grboxKoiCeni As New System.Windows.Forms.GroupBox
    Private grboxSelect As New System.Windows.Forms.GroupBox
    Private grboxPodKom As New System.Windows.Forms.GroupBox
    Private grboxPrik As New System.Windows.Forms.GroupBox
    Private grboxPat As New System.Windows.Forms.GroupBox
    Private grboxPodArt As New System.Windows.Forms.GroupBox

    Private lblPrikAltIme As New Label
    ''' <summary>
    ''' Visible only while optArt is checked. Its checked state sets bAltIme for VkrstProdBat.
    ''' </summary>
    Private WithEvents chPrikAltIme As New OpstCheckBox

    Private lblKolkuMesta As New Label
    ''' <summary>
    ''' Defaults to "6". It is copied into KolkuMesta only when chPocnuvaSo is checked.
    ''' </summary>
    Private WithEvents txtKolkuMesta As New WTrgP.StrTextBox(1, "23456", False, GreskaProv)
    Private lblOpisKolkuMesta As New Label

    Private lblPocnuvaSo As New Label
    ''' <summary>
    ''' Added to the form only when the "PodgPocnuvaSo" parameter, trimmed, equals "D". Its checked
    ''' state still sets bPocnuvaSo and KolkuMesta.
    ''' </summary>
    Private WithEvents chPocnuvaSo As New OpstCheckBox

    Private ZapamtiCek() As String
    ''' <summary>
    ''' Comma list of checked measure codes. MojTabOsnoven_Leave and IzvrsiPrikaz set it, and when
    ''' all four measures are checked with chSkraten or chProsiren, IzvrsiPrikaz uses the value left
    ''' by the last Leave.
    ''' </summary>
    Private KoiPrik As String

    Private lblDivizija As New Label
    Private lblImeDivizija As New Label
    ''' <summary>
    ''' Passed only to VkrstProdBat, as its last argument.
    ''' </summary>
    Private WithEvents txtDivizija As New TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)

    Private lblGrupa1 As New Label
    ''' <summary>
    ''' Its checked codes start sGrupa, and txtGr is appended to them. It is filled in DrugoLoad in
    ''' ImePaSifra form when TekParam.PodrComboPoIme contains "G".
    ''' </summary>
    Private WithEvents lstGrupa As New WTrgP.OpstChkListBox

#End Region
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Protected Overrides Function ImeInterno() As String
        ' Plain concatenation. With ImeNaUserot "U1" and sKojIzv "X" the result is "U1XIzvBat".
        ' sKojIzv stays Nothing unless KojIzv was set, and then this yields "U1IzvBat".
        Return ImeNaUserot + sKojIzv + "IzvBat"
    End Function
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Protected Overrides Sub NacrtajEkran()
        ' Binds the shared error provider to this form so the controls that received GreskaProv
        ' report errors here.
        Me.GreskaProv.ContainerControl = Me

        ' Must run before DrugoLoad calls NapolniIzvBat, because bIzvBat decides whether any
        ' reports are registered.
        DekodirajKojIzv()

        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
        Me.SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)

        ' Fixed-size tab host (390 by 421) that every NovTabEden call below attaches its page to.
        NovTabCelFixSir(MojTabCel, 390, 421, 0)
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)

        ' Selection group: the two code fields, the date range with txtDo on the same row as
        ' txtOd, and chSite with chDatVnes beside it.
        NovGroup(grboxSelect, MojTabOsnoven, "prazen")
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPole("m-datdok", 8, lblOd, txtOd)
        DodPoleDesnoTxt(1, 8, lblOd, txtDo)
        DodPole("prazen", 9, lblch, chSite)
        DodPoleDesnoTxt(1, 9, lblch, chDatVnes)
        ZavrsiGroup(390)
        DodPoleMe("izvestaj", 20, lblIzv, lstIzv)
        ' Moves the combo's left edge 80 left, narrows the label by 80 and widens the combo by 80,
        ' so the right edge stays put. For example, Left 200 and Width 150 become Left 120 and
        ' Width 230; both end at 350.
        Dim pomerilevo As Integer = 80
        lblIzv.Width -= pomerilevo
        lstIzv.Width += pomerilevo
        lstIzv.Left -= pomerilevo
        lstIzv.Font = New System.Drawing.Font(TekProm.fontTekNum, 10)

        ' The four radios here produce KojaCena. DrugoLoad later hides the whole group.
        NovGroupRadio(grboxKoiCeni, MojTabOsnoven, "meni-cena")
        DodPoleRadio("mp-So_danok", optSoDDV)
        DodPoleRadio("p-bez_ddv", optBezDDV)
        DodPoleRadio("p-bez_rab", optBezRab)
        DodPoleRadio("p-nps", optNPS)
        ZavrsiGroupRadio(190)

        ' KD3 to KD7 fields with their chKPod boxes live on this tab. KD1 and KD2 are placed on
        ' the right panel further down.
        NovTabEden("p-pod_kom", MojTabPodelba, MojTabCel)
        NovContainer(MojTabPodelba)
        NovBezGroup()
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

        ' Article-side fields txtDrugo1 to txtDrugo7. Their captions come from
        ' AltIm.NajdiOpcImeMaska.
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
        ZavrsiGroup(390)

        ' Article range, txtNivo, txtKom, txtLok and the lstTipKup list.
        NovTabEden("p-dr_filtri", MojTabVtor, MojTabCel)
        NovContainer(MojTabVtor)
        NovBezGroup()
        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
        DodPoleOpisMe("m-nivo", 6, lblNivo, txtNivo, lblImeNivo, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_kto"), 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleMe("Lokacija", 10, lblLok, txtLok)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 10, lblTipKup, lstTipKup)
        ZavrsiNovBezGroup()

        NovTabEden("p-dr_filtri", MojTabDok, MojTabCel)
        NovContainer(MojTabDok)
        NovBezGroup()
        ' Each NadoluTekMe call after a list moves the layout cursor down so the next field clears
        ' the list's height.
        DodPoleMe("meni-TD", 16, lblTipDokProd, lstTipDokProd)
        NadoluTekMe(4.6)
        DodPoleMe("m-region", 12, lblReg, lstReg)
        NadoluTekMe(1.2)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)
        NadoluTekMe(1.2)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-TipKom"), 18, lblSifTip, lstSifTip)
        DodPoleMe(AltIm.NajdiOpcImeMaska("m-vidprodobj"), 18, lblVidProdObj, lstVidProdObj)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)
        ZavrsiNovBezGroup()

        ' Tab for the txtGrPat, txtPat, txtIstTek and lstPat inputs, which feed KoiPat.
        NovTabEden(AltIm.NajdiOpcImeMaska("p-trgpat_k"), MojTabPat, MojTabCel)
        NovContainer(MojTabPat)
        NovGroup(grboxPat, MojTabPat, "prazen")

        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-gr_pat"), 5, lblGrPat, txtGrPat, lblImeGrPat, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-komerc"), 5, lblPat, txtPat, lblImePat, 10)
        DodPoleOpis("prazen", 2, lblIstTek, txtIstTek, lblOpisIstTek, 10)
        DodPole("p-po_izbor", 10, lblLstPat, lstPat)
        NadoluTekMe(3)
        ZavrsiGroup(390)

        '----------------------------------------------------------
        NovGroupCheckBox(grboxNeRaspr, pnlLev, "p-prik")
        ' Four checkboxes in a group on the left panel. DrugoLoad moves the group beside
        ' grpKadePrikazi.
        DodPoleCheckBox("p-nerasp_red", chNeRed)
        DodPoleCheckBox("p-nerasp_kol", chNeKolona)
        DodPoleCheckBox("p-nerasp_kom", chNeKomint)
        DodPoleCheckBox("p-nerasp_art", chNeArtikal)
        ZavrsiGroupCheckBox(190)
        '------------------------------------------------------------------
        NovContainer(pnlDesen)
        NovBezGroup()
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleMe(AltIm.NajdiOpcImeMaska("Grupa"), 17, lblGrupa1, lstGrupa)
        NadoluTekMe(2)

        ' chPocnuvaSo and txtKolkuMesta are laid out only under this parameter, around txtPodg.
        If PocnuvaSo = "D" Then
            DodPoleMe("prazen", 10, lblPocnuvaSo, chPocnuvaSo)
        End If
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        If PocnuvaSo = "D" Then
            DodPoleOpisMe("p-grp_po", 2, lblKolkuMesta, txtKolkuMesta, lblOpisKolkuMesta, 10)
        End If

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
        lblImeBrand.Font = New System.Drawing.Font(TekProm.fontTekNum, 10)
        NadoluTekMe(1)

        DodPoleMe("meni-komint", 6, lblSifra, txtSifraOd)
        ' txtSifraDo goes to the right of txtSifraOd on the same row. The next line places
        ' lblImeSifraOd below, aligned with lblSifra in DrugoLoad.
        DodPoleMeDesnoTxt(1, 6, lblSifra, txtSifraDo)
        DodPoleMe("prazen", 30, lblImeSifraOd, lblImeSifraOd)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleMe("prazen", 15, lblChPod1, chKPod1)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleMe("prazen", 15, lblChPod2, chKPod2)
        NadoluTekMe(1)
        ZavrsiNovBezGroup()

        ' Holds lstPrikazi plus the chSvrtiGi and chPrikAltIme toggles.
        NovGroup(grboxPrik, pnlDesen, "prazen")
        DodPole("p-prik", 16, lblPrikazi, lstPrikazi)
        NadoluTekMe(2.4)
        DodPole("prazen", 16, lblOdSvrti, chSvrtiGi)
        DodPole("prazen", 16, lblPrikAltIme, chPrikAltIme)
        ZavrsiGroup(390)


        NovGroupRadio(grboxKupObj, pnlDesen, "prazen")
        DodPoleRadio("m-kupuvac", optKup)
        DodPoleRadio("m-obj", optObj)
        ZavrsiGroupRadio(190)

        ' Column options. Besides the optDesno radios, optLevoPatnikT, optLevoPatnikI and
        ' optLevoMesec sit here and are read as column levels PT, PI and ME.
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

        ' Row options. DrugoLoad moves this group to the right of grboxLevo.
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
        ZavrsiGroupRadio(190)

        ' Closes the layout started by NovContainer calls above.
        DefContainer()
    End Sub
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Protected Overrides Sub DrugoLoad()
        ' Initial focus. NaknPoPotv returns focus here as well.
        Me.ActiveControl = txtOrgEd
        ' Defaults: KD1 on both sides, KojaCena Krajna and KomintObjekt Komintent.
        Me.optLevoKD1.Checked = True 'default izbor vo Kolona
        Me.optDesnoKD1.Checked = True 'default izbor vo Red
        Me.optSoDDV.Checked = True 'default izbor za cena
        Me.optKup.Checked = True
        ' If DatumTextBox raises ValueChanged on this assignment, txtOd_ValueChanged leaves chSite
        ' unchecked.
        txtOd.Value = PrvDatumGod(Now)
        chSite.Text = resTek.GetStrRob("p-check")
        txtOd.Value = PrvDatumGod(Now)
        lstOrgEd.Height = 60
        lstOrgEd.Width = 200
        lstOrgEd.PopolniLista("OrgEd")
        lstPat.Height = 120
        lstPat.Width = 200
        lstPat.PopolniLista("Patnici")
        chRazbij.Text = resTek.GetStrRob("p-razbij")
        lstGradovi.Height = 60
        lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")

        ' The customer-name label sits under the txtSifraOd/txtSifraDo pair, aligned with its
        ' caption.
        lblImeSifraOd.Left = lblSifra.Left

        lstReg.Height = 60
        lstReg.Width = 200
        lstReg.PopolniLista("Gregion")
        optLevoTipKup.Text = lblTipKup.Text
        optDesnoTipKup.Text = lblTipKup.Text

        ' Places the row group level with the column group, 10 pixels to its right.
        grboxDesno.Top = grboxLevo.Top
        grboxDesno.Left += grboxLevo.Width + 10
        ' Moves txtKoiDob 25 up and aligns it with grboxDesno, then hides it until optDob is
        ' checked.
        txtKoiDob.Top -= 25
        txtKoiDob.Left = grboxDesno.Left
        txtKoiDob.Visible = False

        ' Loads the list from the stored procedure and pre-checks the codes from
        ' TekParam.TipDokProd.
        Me.lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
        lstTipDokProd.CekirajOdLista(sTipDokProd)
        lstTipDokProd.Height = 150
        lstTipDokProd.Width = 200

        chSkraten.Text = resTek.GetStrRob("p-skraten")
        chProsiren.Text = resTek.GetStrRob("p-prosiren")
        ' Both start checked, so bKomint and bMesec stay Da unless the user clears them or picks
        ' chNeRed/chNeKolona.
        Me.chNeKomint.Checked = True
        Me.chNeArtikal.Checked = True
        Me.grboxNeRaspr.Top = Me.grpKadePrikazi.Top
        Me.grboxNeRaspr.Left = Me.grpKadePrikazi.Left + Me.grpKadePrikazi.Width + 10
        ' Stays disabled until txtSifraOd_Validated finds both code fields equal.
        optDesnoObj.Enabled = False
        grboxKoiCeni.Top -= 8
        chSvrtiGi.Text = resTek.GetString("p-red_vo_kolona")
        ' The suffixes are appended to the captions set in NacrtajEkran, so each pair shows the
        ' same caption plus "p-tek" or "p-ist".
        optLevoPatnikT.Text += resTek.GetString("p-tek")
        optLevoPatnikI.Text += resTek.GetString("p-ist")
        optDesnoPatnikT.Text += resTek.GetString("p-tek")
        optDesnoPatnikI.Text += resTek.GetString("p-ist")

        ' Fine vertical offsets applied after layout. Note that grboxKoiCeni is raised twice, by 8
        ' and then by 30.
        grboxPodKom.Top -= 15
        grboxPodArt.Top -= 20
        grboxSelect.Top -= 20
        grboxPrik.Top -= 30
        grboxKoiCeni.Top -= 30

        chPrikAltIme.Text = resTek.GetString("p-alt_ime")
        ' Hidden first; the next line checks optArt, whose handler shows the checkbox again when
        ' the check state changes.
        chPrikAltIme.Visible = False
        optArt.Checked = True
        optLevoArt.Checked = True
        chLevoPrikBrend.Visible = False

        ' txtIstTek starts as "I", and both report calls receive it.
        txtIstTek.Text = "I"
        lblOpisIstTek.Text = resTek.GetStrRob("p-ist_tek")
        chKPod1.Text = resTek.GetStrRob("p-kontra")
        chKPod2.Text = resTek.GetStrRob("p-kontra")
        chKPod3.Text = resTek.GetStrRob("p-kontra")
        chKPod4.Text = resTek.GetStrRob("p-kontra")
        chKPod5.Text = resTek.GetStrRob("p-kontra")
        chKPod6.Text = resTek.GetStrRob("p-kontra")
        chKPod7.Text = resTek.GetStrRob("p-kontra")

        ' Each chKPod box is hidden here and shown by Proveri once its txtPod field holds text.
        chKPod1.Visible = False
        chKPod2.Visible = False
        chKPod3.Visible = False
        chKPod4.Visible = False
        chKPod5.Visible = False
        chKPod6.Visible = False
        chKPod7.Visible = False

        chPocnuvaSo.Text = resTek.GetStrRob("p-pocnuva_so")
        txtKolkuMesta.Text = "6"
        lblOpisKolkuMesta.Text = resTek.GetStrRob("p-kolku_mesta")

        chDatVnes.Left = txtDo.Left
        chDatVnes.Text = resTek.GetStrRob("p-po_datvnes")

        lstTipKup.Height = 100
        lstTipKup.Width = 200
        lstTipKup.PopolniLista("Gtipkup")

        ' Chooses the ImePaSifra display when "G" appears anywhere in the parameter.
        If TekParam.PodrComboPoIme.IndexOf("G") >= 0 Then
            lstGrupa.PopolniLista("Grupi", OpstSifrovnik.KakovSifrovnikString.ImePaSifra)
        Else
            lstGrupa.PopolniLista("Grupi")
        End If
        lstGrupa.Height = 80

        ' PopolniLista must come first so StiklirajSamoOva can check item 3 ("V"). If filling
        ' lstIzv raises SelectedIndexChanged, DefStiklirajKod then replaces that default.
        PopolniLista()
        StiklirajSamoOva("V")
        NapolniIzvBat()

        btnEkran.Checked = True

        ' These groups stay hidden. DefStiklirajKod shows only grboxKupObj, and only for
        ' art_kup_mes.
        grboxKoiCeni.Visible = False
        grboxLevo.Visible = False
        grboxDesno.Visible = False
        grboxKupObj.Visible = False

    End Sub
    ''' <summary>
    ''' Set only through the KojIzv property. It is used in ImeInterno, not in DekodirajKojIzv.
    ''' </summary>
    Private sKojIzv As String
    ''' <summary>
    ''' The "IzvBat" parameter is compared after Trim and ToUpper. For example, " aneks" gives
    ''' Aneks, and any other value, including an empty one, leaves Nema.
    ''' </summary>
    Private Sub DekodirajKojIzv()
        Dim sTekst As String = TekParam.ZemiStr("IzvBat").Trim.ToUpper
        bIzvBat = PosebniIzvMozni.Nema
        If sTekst = "ANEKS" Then
            bIzvBat = PosebniIzvMozni.Aneks
        End If
    End Sub
    ''' <summary>
    ''' Registers the nine reports only in the Aneks case. The first argument of each is the code
    ''' that IzvrsiPrikaz and DefStiklirajKod test; the three kup_grp entries share one second
    ''' argument and differ only in code and suffix.
    ''' </summary>
    Private Sub NapolniIzvBat()
        Dim hndIzvBat As New hndIzvBat()
        If bIzvBat = PosebniIzvMozni.Aneks Then
            With hndIzvBat
                .Dodaj_1_Izv("kup_mes", "izvbat-kup-mes", "  (1,2,6) ")
                .Dodaj_1_Izv("art_mes", "izvbat-art-mes", "  (3,4) ")
                .Dodaj_1_Izv("art_kup_mes", "izvbat-art-kup-mes", "  (5) ")
                .Dodaj_1_Izv("obj_mes", "izvbat-obj-mes", "  (7) ")
                .Dodaj_1_Izv("kup_grp_1", "izvbat-kup-grp", "  (A-1) ")
                .Dodaj_1_Izv("kup_grp_2", "izvbat-kup-grp", "  (A-2) ")
                .Dodaj_1_Izv("kup_grp_3", "izvbat-kup-grp", "  (A-3) ")
                .Dodaj_1_Izv("kup_razl", "izvbat-kup-razl", "  (A-4) ")
                .Dodaj_1_Izv("grp_razl", "izvbat-grp-razl", "  (A-5) ")
            End With
        End If

        ' Copies whatever was registered into lstIzv. With Nema nothing was added, so IzvrsiPrikaz
        ' later reaches its no-report message.
        hndIzvBat.NapolniLista(lstIzv)
    End Sub
    ''' <summary>
    ''' Binds four ArrListBox items through getIme/getKod, giving codes K, B, P and V at indexes
    ''' 0–3. DajCekirani reads these codes back through ValueMember.
    ''' </summary>
    Private Sub PopolniLista()
        Dim lista As New ArrayList
        With lista
            .Add(New ArrListBox(resTek.GetStrRob("p-kolicina"), "K"))
            .Add(New ArrListBox(resTek.GetStrRob("kolkubrand"), "B"))
            .Add(New ArrListBox(resTek.GetStrRob("komercijalno"), "P"))
            .Add(New ArrListBox(resTek.GetStrRob("sto"), "V"))
        End With
        With lstPrikazi
            .DataSource = lista
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
            .Height += 80
        End With
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        ' The base form height is taken through ZgolemenaVisina with factor 2.7.
        Return ZgolemenaVisina(2.7)
    End Function
    Protected Overrides Sub NaknPoPotv()
        ' After confirmation, focus goes back to the first filter field.
        Me.ActiveControl = txtOrgEd
    End Sub
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Protected Overrides Sub IzvrsiPrikaz()
        ' Always True. Comparing a checkbox against it is the same as testing Checked directly.
        Dim ImaSelekValid As Boolean = True
        Dim Prosiren As DaNe = DaNe.Da
        Dim Od, Do_, RedKol As String
        Dim SkratenIzg As DaNe = DaNe.Ne
        Od = ""
        Do_ = ""
        RedKol = ""
        Dim PodreduvanjePoSifra As PodreduvanjeKomerc = WTrgP.PodreduvanjeKomerc.PoSifra
        Dim KojObjekt As WTrgP.KomintObjekt = WTrgP.KomintObjekt.Komintent
        Dim KoeOE As String = ""
        Dim NizaOE As String = ""
        Dim KoiPat As String = ""
        Dim lTipDokZaPromet As DaNe
        Dim RedolNivo, KolonolNivo As String
        Dim Prsifri As DaNe = DaNe.Ne
        ' These checked-list strings are read once at the start and passed unchanged later.
        Dim Gradovi As String = lstGradovi.DajCekiraniPoNovo
        Dim Regioni As String = lstReg.DajCekiraniPoNovo
        Dim TipoviDok As String = lstTipDokProd.DajCekiraniPoNovo
        ' Both level codes start at "D1". KD1 has no branch in the column chain, so choosing it
        ' keeps this value.
        RedolNivo = "D1"
        KolonolNivo = "D1"
        Dim KojaCena As WTrgP.KojaCena = WTrgP.KojaCena.Krajna
        Dim KojMeseci As KakovReport = KakovReport.Dinamicki
        Dim sStavIlis As String = ""
        Dim bDrgVo As DaNe = DaNe.Ne
        Dim Vakov As DaNe = DaNe.Ne
        Dim bMesec As DaNe = DaNe.Da
        Dim bKomint As DaNe = DaNe.Da
        Dim sKoeDobav As String = ""
        ' Number of checked measures, from 0 to 4, because lstPrikazi has four items.
        Dim OptPrik As Integer = lstPrikazi.KolkuImaCekirani
        Dim VidProdObj As String = lstVidProdObj.SelektiranaSifra.Trim
        Dim bAltIme As DaNe = DaNe.Ne
        Dim bPod1 As DaNe = DaNe.Ne
        Dim bPod2 As DaNe = DaNe.Ne
        Dim bPod3 As DaNe = DaNe.Ne
        Dim bPod4 As DaNe = DaNe.Ne
        Dim bPod5 As DaNe = DaNe.Ne
        Dim bPod6 As DaNe = DaNe.Ne
        Dim bPod7 As DaNe = DaNe.Ne
        Dim bPocnuvaSo As DaNe = DaNe.Ne
        Dim KolkuMesta As String = "6"
        Dim Razdvoj As String = "D"
        Dim bPrikBrend As DaNe = DaNe.Ne
        ' Unlike the other lists, the type codes are read with DajCekiraniSoNavodnici.
        Dim TIjaSifri As String = lstTipKup.DajCekiraniSoNavodnici
        Dim sGrupa As String = lstGrupa.DajCekiraniPoNovo
        '''''''''''''''''''''''''''''''''''''''''''''''''''''
        If OptPrik < 1 Then 'toj ne bi trebalo da moze, zatoa go napravi a ne testira
            ' With nothing checked the measure falls back to "V".
            KoiPrik = "V"
        ElseIf OptPrik > 3 Then
            ' Four checked means all of them. Without chSkraten or chProsiren the method calls Por
            ' with "Odb3Pod" and stops; with either, KoiPrik keeps the value set by the last
            ' MojTabOsnoven_Leave.
            If chSkraten.Checked = False Then
                If chProsiren.Checked = False Then
                    Por("Odb3Pod")
                    Exit Sub
                End If
            End If
        Else
            ' One to three checks become a comma list, for example "K,V" when items 0 and 3 are
            ' checked.
            KoiPrik = DajCekirani(lstPrikazi)
        End If
        '''''''''''''''''''''''''''''''''''''''''''''''''''''
        If chSkraten.Checked = ImaSelekValid OrElse chProsiren.Checked = ImaSelekValid Then SkratenIzg = DaNe.Da
        ' Resulting pairs: chSkraten gives SkratenIzg Da and Prosiren Da, chProsiren gives Da and
        ' Ne, and neither gives Ne and Da.
        If chProsiren.Checked = ImaSelekValid Then Prosiren = DaNe.Ne
        ' The defaults are Da, so bKomint and bMesec turn Ne only when the user clears these
        ' boxes.
        If chNeKomint.Checked = False Then bKomint = DaNe.Ne
        If chNeArtikal.Checked = False Then bMesec = DaNe.Ne
        ' Read only when optDob is the row choice, which is also the only case in which txtKoiDob
        ' is visible.
        If optDob.Checked = ImaSelekValid Then sKoeDobav = txtKoiDob.Text.Trim
        If chSvrtiGi.Checked = ImaSelekValid Then Vakov = DaNe.Da
        If chPrikAltIme.Checked = ImaSelekValid Then bAltIme = DaNe.Da
        If chKPod1.Checked = ImaSelekValid Then bPod1 = DaNe.Da
        If chKPod2.Checked = ImaSelekValid Then bPod2 = DaNe.Da
        If chKPod3.Checked = ImaSelekValid Then bPod3 = DaNe.Da
        If chKPod4.Checked = ImaSelekValid Then bPod4 = DaNe.Da
        If chKPod5.Checked = ImaSelekValid Then bPod5 = DaNe.Da
        If chKPod6.Checked = ImaSelekValid Then bPod6 = DaNe.Da
        If chKPod7.Checked = ImaSelekValid Then bPod7 = DaNe.Da
        ' Without this check, KolkuMesta stays "6" whatever txtKolkuMesta holds.
        If chPocnuvaSo.Checked = ImaSelekValid Then
            bPocnuvaSo = DaNe.Da
            KolkuMesta = txtKolkuMesta.Text
        End If
        If chDatVnes.Checked = ImaSelekValid Then Razdvoj = "V"
        ' RedKol is a caption built in pieces: for chNeKolona it is the "p-komint_vo" text plus
        ' the KD1 caption or the chosen column caption; for chNeRed it is the "p-art_vo" text plus
        ' the chosen row caption.
        If chNeKolona.Checked = ImaSelekValid Then
            RedKol = resTek.GetStrRob("p-komint_vo")
            If optDesnoKD1.Checked = ImaSelekValid Then
                RedKol &= optDesnoKD1.Text
            End If
        ElseIf chNeRed.Checked = ImaSelekValid Then
            RedKol = resTek.GetStrRob("p-art_vo")
        End If
        ' Always PoArtikl from here on, replacing the Dinamicki default.
        KojMeseci = KakovReport.PoArtikl
        ' The first checked row option wins and sets RedolNivo. The row caption is appended to
        ' RedKol only under chNeRed.
        If optArt.Checked Then
            RedolNivo = "AR"
            If chNeRed.Checked = ImaSelekValid Then
                RedKol &= optArt.Text
            End If
        ElseIf optGrupa.Checked = ImaSelekValid Then
            RedolNivo = "GR"
            If chNeRed.Checked = ImaSelekValid Then
                RedKol &= optGrupa.Text
            End If
        ElseIf optPodg.Checked = ImaSelekValid Then
            RedolNivo = "PG"
            If chNeRed.Checked = ImaSelekValid Then
                RedKol &= optPodg.Text
            End If
        ElseIf optPod1.Checked = ImaSelekValid Then
            RedolNivo = "D1"
            If chNeRed.Checked = ImaSelekValid Then
                RedKol &= optPod1.Text
            End If
        ElseIf optPod2.Checked = ImaSelekValid Then
            RedolNivo = "D2"
            If chNeRed.Checked = ImaSelekValid Then
                RedKol &= optPod2.Text
            End If
        ElseIf optPod3.Checked = ImaSelekValid Then
            RedolNivo = "D3"
            If chNeRed.Checked = ImaSelekValid Then
                RedKol &= optPod3.Text
            End If
        ElseIf optPod4.Checked = ImaSelekValid Then
            RedolNivo = "D4"
            If chNeRed.Checked = ImaSelekValid Then
                RedKol &= optPod4.Text
            End If
        ElseIf optPod5.Checked = ImaSelekValid Then
            RedolNivo = "D5"
            If chNeRed.Checked = ImaSelekValid Then
                RedKol &= optPod5.Text
            End If
        ElseIf optPod6.Checked = ImaSelekValid Then
            RedolNivo = "D6"
            If chNeRed.Checked = ImaSelekValid Then
                RedKol &= optPod6.Text
            End If
        ElseIf optPod7.Checked = ImaSelekValid Then
            RedolNivo = "D7"
            If chNeRed.Checked = ImaSelekValid Then
                RedKol &= optPod7.Text
            End If
        ElseIf optBrand.Checked = ImaSelekValid Then
            RedolNivo = "BR"
            If chNeRed.Checked = ImaSelekValid Then
                RedKol &= optBrand.Text
            End If
        ElseIf optDob.Checked = ImaSelekValid Then
            ' The supplier option maps to "KT", and sKoeDobav was filled above for this case.
            RedolNivo = "KT"
            If chNeRed.Checked = ImaSelekValid Then
                RedKol &= optDob.Text
            End If
        ElseIf optMesec.Checked = ImaSelekValid Then
            RedolNivo = "ME"
            If chNeRed.Checked = ImaSelekValid Then
                RedKol &= optMesec.Text
            End If
        ElseIf optKatHier.Checked = ImaSelekValid Then
            RedolNivo = "KH"
            If chNeRed.Checked = ImaSelekValid Then
                RedKol &= optKatHier.Text
            End If
        ElseIf optDiv.Checked = ImaSelekValid Then
            RedolNivo = "DI"
            If chNeRed.Checked = ImaSelekValid Then
                RedKol &= optDiv.Text
            End If
        End If

        ' Column chain: the first checked option sets KolonolNivo. For example, choosing
        ' optDesnoRE gives "RE", and under chNeKolona its caption is appended to RedKol.
        If optDesnoKD2.Checked = ImaSelekValid Then
            KolonolNivo = "D2"
            If chNeKolona.Checked = ImaSelekValid Then
                RedKol &= optDesnoKD2.Text
            End If

        ElseIf optDesnoKD3.Checked = ImaSelekValid Then
            KolonolNivo = "D3"
            If chNeKolona.Checked = ImaSelekValid Then
                RedKol &= optDesnoKD3.Text
            End If
        ElseIf optDesnoKD4.Checked = ImaSelekValid Then
            KolonolNivo = "D4"
            If chNeKolona.Checked = ImaSelekValid Then
                RedKol &= optDesnoKD4.Text
            End If
        ElseIf optDesnoKD5.Checked = ImaSelekValid Then
            KolonolNivo = "D5"
            If chNeKolona.Checked = ImaSelekValid Then
                RedKol &= optDesnoKD5.Text
            End If
        ElseIf optDesnoKD6.Checked = ImaSelekValid Then
            KolonolNivo = "D6"
            If chNeKolona.Checked = ImaSelekValid Then
                RedKol &= optDesnoKD6.Text
            End If
        ElseIf optDesnoKD7.Checked = ImaSelekValid Then
            KolonolNivo = "D7"
            If chNeKolona.Checked = ImaSelekValid Then
                RedKol &= optDesnoKD7.Text
            End If
        ElseIf optDesnoGR.Checked = ImaSelekValid Then
            KolonolNivo = "GR"
            If chNeKolona.Checked = ImaSelekValid Then RedKol &= optDesnoGR.Text
        ElseIf optDesnoRE.Checked = ImaSelekValid Then
            KolonolNivo = "RE"
            If chNeKolona.Checked = ImaSelekValid Then
                RedKol &= optDesnoRE.Text
            End If
        ElseIf optDesnoTipKup.Checked = ImaSelekValid Then
            KolonolNivo = "TK"
            If chNeKolona.Checked = ImaSelekValid Then
                RedKol &= optDesnoTipKup.Text
            End If
        ElseIf optDesnoNivo.Checked = ImaSelekValid Then
            KolonolNivo = "NI"
            If chNeKolona.Checked = ImaSelekValid Then
                RedKol &= optDesnoNivo.Text
            End If
        ElseIf optDesnoTipKomint.Checked = ImaSelekValid Then
            KolonolNivo = "ST"
            If chNeKolona.Checked = ImaSelekValid Then
                RedKol &= optDesnoTipKomint.Text
            End If
        ElseIf optDesnoVidProdObj.Checked = ImaSelekValid Then
            KolonolNivo = "VP"
            If chNeKolona.Checked = ImaSelekValid Then
                RedKol &= optDesnoVidProdObj.Text
            End If
        ElseIf optDesnoPatnikI.Checked = ImaSelekValid Then
            ' PI and PT add no caption to RedKol.
            KolonolNivo = "PI"
        ElseIf optDesnoPatnikT.Checked = ImaSelekValid Then
            KolonolNivo = "PT"
        ElseIf optDesnoOE.Checked = ImaSelekValid Then
            KolonolNivo = "OE"
            If chNeKolona.Checked = ImaSelekValid Then
                RedKol &= optDesnoOE.Text
            End If
        ElseIf optDesnoKomint.Checked = ImaSelekValid Then
            KolonolNivo = "KO"
            If chNeKolona.Checked = ImaSelekValid Then
                RedKol &= optDesnoKomint.Text
            End If
        ElseIf optDesnoObj.Checked = ImaSelekValid Then
            KolonolNivo = "OB"
            If chNeKolona.Checked = ImaSelekValid Then
                RedKol &= optDesnoObj.Text
            End If
        ElseIf optLevoMesec.Checked = ImaSelekValid Then
            KolonolNivo = "ME"
            If chNeKolona.Checked = ImaSelekValid Then
                RedKol &= optLevoMesec.Text
            End If
        ElseIf optDesnoMes.Checked = ImaSelekValid Then
            KolonolNivo = "ME"
            If chNeKolona.Checked = ImaSelekValid Then
                RedKol &= optDesnoMes.Text
            End If
        ElseIf optDesnoTipDok.Checked = ImaSelekValid Then
            KolonolNivo = "TD"
            If chNeKolona.Checked = ImaSelekValid Then
                RedKol &= optDesnoTipDok.Text
            End If
        End If
        ' Checked after the column chain, so optLevoPatnikI or optLevoPatnikT overrides whatever
        ' column level was chosen above.
        If optLevoPatnikI.Checked = ImaSelekValid Then
            KolonolNivo = "PI"
        ElseIf optLevoPatnikT.Checked = ImaSelekValid Then
            KolonolNivo = "PT"
        End If

        ' Rejects mixing the PI and PT codes across row and column, calls Por with "RazlRedKol"
        ' and stops.
        If (KolonolNivo = "PI" AndAlso RedolNivo = "PT") OrElse (KolonolNivo = "PT" AndAlso RedolNivo = "PI") Then
            Por("RazlRedKol")
            Exit Sub
        End If

        ' Priority is txtOrgEd, then txtGOrgEd, then lstOrgEd. If BazaGrOrg.Podigni does not
        ' return True, NizaOE stays "".
        If txtOrgEd.Text.Trim <> "" Then
            KoeOE = txtOrgEd.Text.Trim
        ElseIf txtGOrgEd.Text.Trim <> "" AndAlso txtOrgEd.Text.Trim = "" Then
            Dim GrOrgEd As New BazaGrOrg
            With GrOrgEd
                If .Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki) = ImaSelekValid Then
                    NizaOE = .DajNizaOrgEd
                End If
            End With
        Else
            NizaOE = Me.lstOrgEd.DajCekiraniPoNovo
        End If

        ' Same priority for KoiPat: txtPat, then txtGrPat, then lstPat. These tests are not
        ' trimmed, so a text of only spaces counts as filled here, unlike the txtOrgEd test.
        If txtPat.Text <> "" Then
            KoiPat = txtPat.Text
        ElseIf txtGrPat.Text <> "" And txtPat.Text = "" Then
            Dim GrPat As New BazaGrPat
            With GrPat
                If .Podigni(txtGrPat.Text, PodigniOpcii.Postoecki) = ImaSelekValid Then
                    KoiPat = .DajNizaPatnici
                End If
            End With
        Else
            KoiPat = lstPat.DajCekiraniPoNovo
        End If

        ' Maps the selected radio to KojaCena. With optSoDDV the Krajna default stays.
        If optBezDDV.Checked = ImaSelekValid Then
            KojaCena = WTrgP.KojaCena.SoRabat
        ElseIf optBezRab.Checked = ImaSelekValid Then
            KojaCena = WTrgP.KojaCena.Osnovna
        ElseIf optNPS.Checked = ImaSelekValid Then
            KojaCena = WTrgP.KojaCena.DeviznaNPS
        End If
        ' May be overridden below: kup_mes, art_mes and kup_grp_* force Komintent and obj_mes
        ' forces Objekt.
        If optObj.Checked Then
            KojObjekt = WTrgP.KomintObjekt.Objekt
        End If

        If chRazbij.CheckState = CheckState.Checked Then
            Prsifri = DaNe.Da
        End If


        ' chNeRed gives "A" and chNeKolona gives "K", both with bDrgVo Da. With neither, sStavIlis
        ' stays "" and bDrgVo stays Ne.
        If chNeRed.Checked = ImaSelekValid Then
            sStavIlis = "A"
            bDrgVo = DaNe.Da
        ElseIf chNeKolona.Checked = ImaSelekValid Then
            sStavIlis = "K"
            bDrgVo = DaNe.Da
        End If

        ' Od and Do_ go only to ProdPoKupBat; VkrstProdBat takes chSite.Checked and the raw date
        ' values instead.
        If chSite.Checked = False Then
            Od = System.Convert.ToString(txtOd.Value)
            Do_ = System.Convert.ToString(txtDo.Value)
        End If

        If chLevoPrikBrend.Checked Then bPrikBrend = DaNe.Da

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Vakov = DaNe.Ne
        ' Only a single code has a description. For example, KoiPrik "K,V" gives "", which leads
        ' to NeMozeOpcijata and no report.
        Dim KojPrik As String = PojasniPodatok(KoiPrik)
        If KojPrik = "" Then
            NeMozeOpcijata()
            Exit Sub
        End If
        ' Default for ProdPoKupBat. obj_mes, kup_razl and grp_razl replace it with Z, R and A.
        Dim RedVo As String = "K"
        Dim iKojIzv As String = lstIzv.SelektiranaSifra

        ' kup_mes forces row "ME", column "KO", Vakov Da and Komintent, whatever the row and
        ' column radios say.
        If iKojIzv = "kup_mes" Then
            RedolNivo = "ME"
            KolonolNivo = "KO"
            Vakov = DaNe.Da
            KojObjekt = WTrgP.KomintObjekt.Komintent
            If KoiPrik <> "K" AndAlso KoiPrik <> "B" AndAlso KoiPrik <> "V" AndAlso KoiPrik <> "P" Then
                NeMozeOpcijata()
                Exit Sub
            End If

        ElseIf iKojIzv = "art_mes" Then
            ' art_mes forces row "AR" and column "ME". Vakov keeps its earlier value here, unlike
            ' kup_mes and kup_grp_*.
            RedolNivo = "AR"
            KolonolNivo = "ME"
            KojObjekt = WTrgP.KomintObjekt.Komintent
        ElseIf iKojIzv = "art_kup_mes" Then
        ElseIf iKojIzv = "obj_mes" Then
            ' obj_mes always reports on Objekt, with RedVo "Z".
            RedVo = "Z"
            KojObjekt = WTrgP.KomintObjekt.Objekt
        ElseIf iKojIzv.StartsWith("kup_grp") Then
            ' All three kup_grp_* codes get row "GR", column "KO" and Vakov Da, and all three go
            ' to VkrstProdBat.
            RedolNivo = "GR"
            KolonolNivo = "KO"
            Vakov = DaNe.Da
            KojObjekt = WTrgP.KomintObjekt.Komintent
            If KoiPrik <> "K" AndAlso KoiPrik <> "B" AndAlso KoiPrik <> "V" AndAlso KoiPrik <> "P" Then
                NeMozeOpcijata()
                Exit Sub
            End If
        ElseIf iKojIzv = "kup_razl" Then
            ' kup_razl accepts only the "V" measure, and so does grp_razl below.
            If KoiPrik <> "V" Then
                NeMozeOpcijata()
                Exit Sub
            End If
            RedVo = "R"
        ElseIf iKojIzv = "grp_razl" Then
            If KoiPrik <> "V" Then
                NeMozeOpcijata()
                Exit Sub
            End If
            RedVo = "A"
        Else
            ' Reached when lstIzv has no selected code or an unknown one, as happens when no
            ' reports were registered.
            MsgBox("Ne e selektiran izvestaj")
            Exit Sub
        End If

        ' Merges the text field into the list value. For example, lstGrupa "01,02" and txtGr "05"
        ' give "01,02,05"; an empty list gives just "05".
        If txtGr.Text <> "" AndAlso sGrupa = "" Then
            sGrupa = txtGr.Text
        ElseIf txtGr.Text <> "" AndAlso sGrupa <> "" Then
            sGrupa &= "," & txtGr.Text
        End If

        ' These four reports go to ProdPoKupBat, and all others to VkrstProdBat. lTipDokZaPromet
        ' is Da for art_kup_mes and obj_mes and Ne for the two razl reports.
        If iKojIzv = "art_kup_mes" OrElse iKojIzv = "obj_mes" OrElse iKojIzv = "kup_razl" OrElse iKojIzv = "grp_razl" Then
            lTipDokZaPromet = DaNe.Da
            If iKojIzv = "kup_razl" OrElse iKojIzv = "grp_razl" Then lTipDokZaPromet = DaNe.Ne

            ' Arguments are positional. Inserting or reordering one shifts every later value, for
            ' example the txtPod and txtDrugo groups.
            IzvBat.ProdPoKupBat(iKojIzv, KojPrik, KoiPrik, KadeIzv, KoeOE, NizaOE, Od, Do_, _
                                txtArtOd.Text, txtArtDo.Text, txtSifraOd.Text, txtSifraDo.Text, PodreduvanjePoSifra, _
                                txtKom.Text, txtGr.Text, txtPodg.Text, txtLok.Text, _
                                TIjaSifri, KojObjekt, KojaCena, DaNe.Ne, Podvleci.PodvlKrajna, _
                                DaNe.Ne, DaNe.Ne, DaNe.Ne, "", txtBrandOd.Text, _
                                txtPod1.Text, txtPod2.Text, Prsifri, Gradovi, _
                                txtPod3.Text, txtPod4.Text, txtPod5.Text, _
                                lstSifTip.SelektiranaSifra().Trim(), Regioni, Razdvoj, _
                                txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, _
                                txtDrugo4.Text, txtDrugo5.Text, lTipDokZaPromet, DaNe.Da, DaNe.Ne, _
                                TipoviDok, DaNe.Ne, RedVo, "N", txtPat.Text, _
                                txtIstTek.Text, "", txtPod6.Text, txtPod7.Text, _
                                txtDrugo6.Text, txtDrugo7.Text)
        Else

            ''''''''''''''''''''''''' no ova dole e za vkrstena
            IzvBat.VkrstProdBat(iKojIzv, KojPrik, KadeIzv, KoeOE, NizaOE, chSite.Checked, txtOd.Value, txtDo.Value, _
                txtArtOd.Text, txtArtDo.Text, txtSifraOd.Text, _
                txtSifraDo.Text, PodreduvanjePoSifra, txtKom.Text, sGrupa, txtPodg.Text, txtLok.Text.Trim, _
                TIjaSifri, KojObjekt, txtBrandOd.Text, txtNivo.Text, txtPod1.Text, txtPod2.Text, Prsifri, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtPod6.Text, txtPod7.Text, _
                lstSifTip.SelektiranaSifra().Trim(), Regioni, Gradovi, RedolNivo, KolonolNivo, KojaCena, KojMeseci, bDrgVo, sStavIlis, RedKol, TipoviDok, _
                SkratenIzg, KoiPat, Prosiren, bKomint, bMesec, sKoeDobav, Vakov, OptPrik, KoiPrik, _
                txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, txtDrugo6.Text, txtDrugo7.Text, VidProdObj, bAltIme, txtIstTek.Text, bPod1, bPod2, bPod3, bPod4, bPod5, bPod6, bPod7, bPocnuvaSo, KolkuMesta, Razdvoj, bPrikBrend, txtDivizija.Text)

        End If
    End Sub
    ''' <summary>
    ''' Leaving a non-blank txtOrgEd clears the group code and the list checks, so only one of the
    ''' three inputs is filled.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub
    ''' <summary>
    ''' Same rule for the group code: it clears txtOrgEd and the list.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub
    ''' <summary>
    ''' Any checked item clears both text fields, so IzvrsiPrikaz falls through to the list.
    ''' </summary>
    Private Sub lstOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOrgEd.Validated
        Dim ima As Boolean = True
        If lstOrgEd.DaliECekirano = ima Then
            txtOrgEd.Text = ""
            txtGOrgEd.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Any date edit means dates should be applied, so chSite is cleared.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub
    ''' <summary>
    ''' chNeKolona excludes chNeRed. Because it also clears chNeKomint and chNeArtikal, bKomint and
    ''' bMesec become Ne.
    ''' </summary>
    Private Sub chNeKolona_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chNeKolona.CheckedChanged
        Dim ima As Boolean = True
        If chNeKolona.Checked = ima Then
            chNeRed.Checked = False
            chNeKomint.Checked = False
            chNeArtikal.Checked = False
        End If
    End Sub
    ''' <summary>
    ''' Mirror of chNeKolona_CheckedChanged.
    ''' </summary>
    Private Sub chNeRed_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chNeRed.CheckedChanged
        Dim Ima As Boolean = True
        If chNeRed.Checked = Ima Then
            chNeKolona.Checked = False
            chNeKomint.Checked = False
            chNeArtikal.Checked = False
        End If
    End Sub
    ''' <summary>
    ''' A non-blank txtPat clears the list and the group code. The test is not trimmed.
    ''' </summary>
    Private Sub txtPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPat.Validated
        If txtPat.Text <> "" Then
            lstPat.Decekiraj()
            txtGrPat.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Checked items clear both text inputs so that KoiPat comes from the list.
    ''' </summary>
    Private Sub lstPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstPat.Validated
        Dim Ima As Boolean = True
        If lstPat.DaliECekirano = Ima Then
            txtPat.Text = ""
            txtGrPat.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' A non-blank group code clears txtPat and the list.
    ''' </summary>
    Private Sub txtGrPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrPat.Validated
        If txtGrPat.Text <> "" Then
            lstPat.Decekiraj()
            txtPat.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Checking chSkraten unchecks chProsiren, whose handler then sees chSkraten checked and does
    ''' not restore anything. Unchecking chSkraten restores the hidden controls only when chProsiren
    ''' is also unchecked, and both paths clear every chKPod box.
    ''' </summary>
    Private Sub chSkraten_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chSkraten.CheckedChanged
        Dim Ima As Boolean = True
        If chSkraten.Checked = Ima Then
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
        End If
    End Sub
    ''' <summary>
    ''' Mirror of chSkraten_CheckedChanged. Unchecking one box while the other is checked leaves the
    ''' reduced layout in place.
    ''' </summary>
    Private Sub chProsiren_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chProsiren.CheckedChanged
        If chProsiren.Checked = True Then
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
        End If
    End Sub
    ''' <summary>
    ''' Keeps txtKoiDob visible only while optDob is checked, matching the only case in which
    ''' IzvrsiPrikaz reads it.
    ''' </summary>
    Private Sub optDob_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optDob.CheckedChanged
        Dim ima As Boolean = True
        If optDob.Checked = ima Then
            txtKoiDob.Visible = True
        Else
            txtKoiDob.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Written only from outside this file. ImeInterno reads the value.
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
    ''' DekodirajKojIzv chooses between these two values; Aneks enables the nine reports in
    ''' NapolniIzvBat.
    ''' </summary>
    Enum PosebniIzvMozni
        Nema
        Aneks
    End Enum
    Dim bIzvBat As PosebniIzvMozni
    ''' <summary>
    ''' The texts are compared exactly. Both "000123" enables optDesnoObj, while "000123" and
    ''' "000124" uncheck and disable it, so level "OB" cannot stay selected for a range.
    ''' </summary>
    Private Sub txtSifraOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifraOd.Validated, txtSifraDo.Validated
        If txtSifraOd.Text = txtSifraDo.Text Then
            optDesnoObj.Enabled = True
        Else
            optDesnoObj.Checked = False
            optDesnoObj.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Only the captions swap; the options inside each group stay where they are.
    ''' </summary>
    Private Sub chSvrtiGi_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chSvrtiGi.CheckedChanged
        If chSvrtiGi.Checked Then
            grboxDesno.Text = resTek.GetString("p-kolona")
            grboxLevo.Text = resTek.GetString("p-red")
        Else
            grboxDesno.Text = resTek.GetString("p-red")
            grboxLevo.Text = resTek.GetString("p-kolona")
        End If
    End Sub
    ''' <summary>
    ''' Each checked item is selected in turn so that SelectedValue returns its getKod value, and
    ''' the trailing comma is then removed. For example, items 0 and 3 give "K,V," and then "K,V".
    ''' The selection is left on the last checked item.
    ''' </summary>
    Private Shared Function DajCekirani(ByVal lst As OpstChkListBox) As String
        Dim i As Integer
        Dim buf As String = ""
        For i = 0 To lst.Items.Count - 1
            If lst.GetItemChecked(i) Then
                lst.SetSelected(i, True)
                buf = buf & System.Convert.ToString(lst.SelectedValue) & ","
            End If
        Next
        Return Mid(buf, 1, Len(buf) - 1)
    End Function
    ''' <summary>
    ''' Captures the checked measures when the main tab loses focus. IzvrsiPrikaz falls back on this
    ''' value when all four are checked with chSkraten or chProsiren.
    ''' </summary>
    Private Sub MojTabOsnoven_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MojTabOsnoven.Leave
        Dim OptPrik As Integer = lstPrikazi.KolkuImaCekirani
        Me.KoiPrik = ""
        ' With nothing checked, KoiPrik stays "" from the previous line.
        If OptPrik > 0 Then Me.KoiPrik = DajCekirani(lstPrikazi)

    End Sub
    ''' <summary>
    ''' Maps exactly one code to its text. Any other input, including comma lists such as "K,B",
    ''' returns "", and the caller then rejects the choice.
    ''' </summary>
    Private Function PojasniPodatok(ByVal wKoiPrik As String) As String
        If wKoiPrik = "K" Then Return "Koli~ina vo ed.mera"
        If wKoiPrik = "B" Then Return "Brend koli~ina (rolni)"
        If wKoiPrik = "P" Then Return "Komercijalni paketi"
        If wKoiPrik = "V" Then Return "Proda`ba so DDV"
        Return ""
    End Function
    ''' <summary>
    ''' Ties chPrikAltIme to the article row level: leaving optArt also clears the box, so bAltIme
    ''' cannot stay set for another row level.
    ''' </summary>
    Private Sub optArt_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optArt.CheckedChanged
        If optArt.Checked Then
            chPrikAltIme.Visible = True
        Else
            chPrikAltIme.Checked = False
            chPrikAltIme.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Each txtPod Validated handler passes its own field and paired chKPod box to Proveri.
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
    ''' A trimmed non-empty text shows the box. An empty one first unchecks the box and then hides
    ''' it, so a hidden box never sets its bPod flag.
    ''' </summary>
    Private Function Proveri(ByVal txt As System.Windows.Forms.TextBox, ByVal ch As OpstCheckBox) As String
        If txt.Text.Trim <> "" Then
            ch.Visible = True
        Else
            ch.CheckState = CheckState.Unchecked
            ch.Visible = False
        End If
    End Function
    Private Sub lstIzv_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstIzv.SelectedIndexChanged
        ' Any change of report resets the checked measure to that report's default.
        DefStiklirajKod()
    End Sub
    ''' <summary>
    ''' Clears every check, then checks the item at the index that PopolniLista gave the code. Any
    ''' other code leaves all four unchecked, and IzvrsiPrikaz then uses "V".
    ''' </summary>
    Private Sub StiklirajSamoOva(ByVal wKod As String)
        lstPrikazi.Decekiraj()
        If wKod = "K" Then
            lstPrikazi.SetItemChecked(0, True)
        ElseIf wKod = "B" Then
            lstPrikazi.SetItemChecked(1, True)

        ElseIf wKod = "P" Then
            lstPrikazi.SetItemChecked(2, True)

        ElseIf wKod = "V" Then
            lstPrikazi.SetItemChecked(3, True)

        End If
    End Sub
    ''' <summary>
    ''' Default measures: kup_mes, art_kup_mes and obj_mes get "B", art_mes gets "P", and kup_grp_*,
    ''' kup_razl and grp_razl get "V". Only art_kup_mes shows the grboxKupObj choice.
    ''' </summary>
    Private Sub DefStiklirajKod()
        Dim iKojIzv As String = lstIzv.SelektiranaSifra()

        If iKojIzv = "kup_mes" Then
            Me.StiklirajSamoOva("B")
            grboxKupObj.Visible = False
        ElseIf iKojIzv = "art_mes" Then
            Me.StiklirajSamoOva("P")
            grboxKupObj.Visible = False
        ElseIf iKojIzv = "art_kup_mes" Then
            Me.StiklirajSamoOva("B")
            grboxKupObj.Visible = True
        ElseIf iKojIzv = "obj_mes" Then
            StiklirajSamoOva("B")
            grboxKupObj.Visible = False
        ElseIf iKojIzv.StartsWith("kup_grp") Then
            StiklirajSamoOva("V")
            grboxKupObj.Visible = False
        ElseIf iKojIzv = "kup_razl" Then
            StiklirajSamoOva("V")
            grboxKupObj.Visible = False
        ElseIf iKojIzv = "grp_razl" Then
            StiklirajSamoOva("V")
            grboxKupObj.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Shared message for a measure that the selected report does not accept, or a measure list
    ''' with more than one code.
    ''' </summary>
    Private Sub NeMozeOpcijata()
        MsgBox("Ne moze da se prikaze izbraniot podatok")
    End Sub
End Class
