' Builds a filter screen for a document report in two layouts, chosen by KojIzv as "LR" or "AMD",
' and sends the filters to IzvMater.AnalMatDok or IzvMater.AAnalMatDok. The constructor only
' creates controls. NacrtajEkran places them according to sKojIzv and the parameter fields read at
' construction. DrugoLoad sets captions, defaults, positions and visibility, fills the lists and
' hands the form to RazresiPrivil. Event handlers keep paired filters exclusive and show or hide
' the fields each choice uses, while bBeseKom remembers which partner last filled lstObj.
' IzvrsiPredPrikaz resolves org-unit privileges, and IzvrsiPrikaz reads the controls into flags,
' strings and ranges and makes exactly one report call.
Partial Class PodgAnalMatDok
    Inherits WTrgP.PodgOpst

    ''' <summary>
    ''' Shared by txtVlIz, txtDivizija and the txtDrugo fields; NacrtajEkran binds it to this form.
    ''' </summary>
    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    ''' <summary>
    ''' Assigned in PostaviPrivFilt, where its RazresiPrivil receives the whole form after the
    ''' txtDrugo, txtPod and txtKom fields have their PrivFiltIme.
    ''' </summary>
    Private cPrivFilt As WTrgP.PrivFilt

    ''' <summary>
    ''' These parameters are read once, when the form is created. The comparisons below are exact,
    ''' so the values read without Trim must match "D" character for character.
    ''' </summary>
    Private Spremil_Dokr As String = TekParam.ZemiStr("Spremil_Dokr").Trim

    ''' <summary>
    ''' Holds the last partner code used to fill lstObj. txtKomint_Validated reloads the list only
    ''' when the code differs.
    ''' </summary>
    Private bBeseKom As String
    Private DaliVlez As String
    Private Koment() As String
    Private sKade As String
    Private sKoment As String
    Private sImeRep As String
    Private sNsl As String
    ''' <summary>
    ''' "LR" or "AMD" selects both the layout and the report. Set it through KojIzv before the
    ''' screen is drawn, because NacrtajEkran and DrugoLoad read it.
    ''' </summary>
    Private sKojIzv As String = ""
    Private AMDStavr As String = TekParam.ZemiStr("AnalMatStavki").Trim
    ''' <summary>
    ''' Only the two AAnalMatDok calls receive this value; AnalMatDok has no argument for it. Its
    ''' initial Da is replaced before either call reads it.
    ''' </summary>
    Private PrikVredn As DaNe = DaNe.Da
    ''' <summary>
    ''' "D" places optGrpArtAkc among the LR grouping options. Together with LR, it also adds the
    ''' discount range tab.
    ''' </summary>
    Private KolicRabati As String = TekParam.ZemiStr("Kolic_Rabati")
    ''' <summary>
    ''' When "D", IzvrsiPrikaz sets bSamoPoUtov, which only the non-LR article-level call passes;
    ''' the LR call sends DaNe.Ne in that slot.
    ''' </summary>
    Private SamoIzlZaUtov As String = TekParam.ZemiStr("SamoIzlZaUtov")
    ''' <summary>
    ''' Gates chAmbPoDok. NacrtajEkran places it, and the chArtikli and optPoKomintArt handlers show
    ''' or hide it, only when this is "D".
    ''' </summary>
    Private AmbalPoDok As String = TekParam.ZemiStr("PrikAmbal").Trim
    ''' <summary>
    ''' Read without Trim; only "D" places the delivery-date range fields and their all box on the
    ''' delivery tab.
    ''' </summary>
    Private PrikDatIspor As String = TekParam.ZemiStr("PrikDatIspor")

    ''' <summary>
    ''' Creates every control; NacrtajEkran places them later. Each description label is created
    ''' before the TugaSifra that receives it. Otherwise that field would still be Nothing when it
    ''' is passed in.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        ' The tab pages must exist before NacrtajEkran adds tabs and fields to them.
        Me.MojTabOsnoven = New OpstEdenTabPage("", TipoviEkrani.Podg)
        Me.MojTabPrv = New OpstEdenTabPage("", TipoviEkrani.Podg)
        Me.MojTabVtor = New OpstEdenTabPage("", TipoviEkrani.Podg)
        Me.MojTabIznos = New OpstEdenTabPage("", TipoviEkrani.Podg)
        Me.MojTabPodelba = New OpstEdenTabPage("", TipoviEkrani.Podg)
        Me.MojTabRabat = New OpstEdenTabPage("", TipoviEkrani.Podg)
        Me.MojTabKDrugo = New OpstEdenTabPage("", TipoviEkrani.Podg)
        Me.MojTabTipDok = New OpstEdenTabPage("", TipoviEkrani.Podg)
        Me.MojTabIspor = New OpstEdenTabPage("", TipoviEkrani.Podg)

        Me.lblOrgEd = New System.Windows.Forms.Label
        Me.lblImeOrgEd = New System.Windows.Forms.Label
        ' txtPrOrgEd below uses the same "OrgEd" lookup with its own label. Only txtOrgEd and
        ' txtGOrgEd are kept exclusive by the Validated handlers.
        Me.txtOrgEd = New WTrgP.TugaSifra("OrgEd", 6, Me.lblImeOrgEd, Nothing)
        Me.lblGOrgEd = New System.Windows.Forms.Label
        Me.lblGImeOrgEd = New System.Windows.Forms.Label
        ' The TugaSifra overloads differ. txtGOrgEd and txtNivo pass True before the error
        ' provider, while txtPat, txtSifMest, txtRegion and the txtDrugo and txtPod fields pass it
        ' after.
        Me.txtGOrgEd = New WTrgP.TugaSifra("GrOrg", 6, Me.lblGImeOrgEd, True, Nothing)
        Me.lblOd = New System.Windows.Forms.Label
        Me.lblDo = New System.Windows.Forms.Label
        Me.txtOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        Me.txtDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        Me.chSite = New OpstCheckBox
        Me.chDatVnes = New OpstCheckBox
        Me.lblTipDok = New System.Windows.Forms.Label
        Me.lblImeTipDok = New System.Windows.Forms.Label
        Me.txtTipDok = New TugaSifra("TipDok", 6, Me.lblImeTipDok, Nothing)
        Me.lblVlIz = New System.Windows.Forms.Label
        Me.lblOpisVlIz = New System.Windows.Forms.Label
        ' A one-character field. The string "IVS" lists the three letters that IzvrsiPrikaz maps
        ' to VlezIzlez and that txtVlIz_Validated tests.
        Me.txtVlIz = New StrTextBox(1, "IVS", False, GreskaProv)
        Me.lblTipNal = New System.Windows.Forms.Label
        Me.lblImeTipNal = New System.Windows.Forms.Label
        Me.txtTipNal = New TugaSifra("TipNal", 6, Me.lblImeTipNal, Nothing)
        Me.lblBrNalOd = New System.Windows.Forms.Label
        Me.lblBrNalDo = New System.Windows.Forms.Label
        Me.txtBrNalOd = New OpstTextBox
        Me.txtBrNalDo = New OpstTextBox
        Me.lblDatNalOd = New System.Windows.Forms.Label
        Me.lblDatNalDo = New System.Windows.Forms.Label
        Me.txtDatNalOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        Me.txtDatNalDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        Me.chSite1 = New OpstCheckBox
        Me.lblBrDok = New System.Windows.Forms.Label
        Me.txtBrDokOd = New OpstTextBox
        Me.txtBrDokDo = New OpstTextBox
        Me.lblKomint = New System.Windows.Forms.Label
        Me.lblImeKomint = New System.Windows.Forms.Label
        Me.txtKomint = New TugaSifra("Komint", 6, Me.lblImeKomint, Nothing)
        ' Refilled by UnvKomObj.KomObjZemi for the partner code in txtKomint. IzvrsiPrikaz sends
        ' its selected code as NematPoSaaToPat unless that code is empty or "0".
        Me.lstObj = New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
        Me.lblSifra_Obj = New System.Windows.Forms.Label
        Me.lblPrOrgEd = New System.Windows.Forms.Label
        Me.lblPrImeOrgEd = New System.Windows.Forms.Label
        Me.txtPrOrgEd = New WTrgP.TugaSifra("OrgEd", 6, Me.lblPrImeOrgEd, Nothing)
        Me.lblSpremac = New System.Windows.Forms.Label
        Me.lblOpisSpremac = New System.Windows.Forms.Label
        ' Unlike the other TugaSifra fields, it gets no width argument. It is placed only in AMD
        ' when Spremil_Dokr is "S", and then it replaces txtSpremil as the source of sSpremil.
        Me.txtSpremac = New WTrgP.TugaSifra("Spremac", Me.lblOpisSpremac, Nothing, True)
        Me.lblChTipKup = New System.Windows.Forms.Label
        Me.chTipKup = New OpstCheckBox
        Me.lblTipKomint = New System.Windows.Forms.Label
        ' Filled by PopolniListi. IzvrsiPrikaz derives the partner-type code from its TopIndex,
        ' not from the bound values.
        Me.lstTipKomint = New WTrgP.OpstListBox
        Me.lblch = New System.Windows.Forms.Label
        Me.lblch1 = New System.Windows.Forms.Label
        Me.chStavki = New OpstCheckBox
        Me.lblStavki = New System.Windows.Forms.Label
        Me.lblSoDanok = New System.Windows.Forms.Label
        Me.chSoDanok = New OpstCheckBox
        Me.lblChArt = New System.Windows.Forms.Label
        Me.lblUsl = New System.Windows.Forms.Label
        Me.chArt = New OpstCheckBox
        Me.chUsl = New OpstCheckBox
        Me.lblSamoFisc = New System.Windows.Forms.Label
        Me.chSamoFisc = New OpstCheckBox
        Me.lblSamoNeFisc = New System.Windows.Forms.Label
        Me.chSamoNeFisc = New OpstCheckBox
        Me.lblArtikli = New System.Windows.Forms.Label
        Me.chArtikli = New OpstCheckBox
        Me.optZbirno = New OpstRadioButton
        Me.optPoDen = New OpstRadioButton
        Me.optPoMesec = New OpstRadioButton
        Me.optDetalno = New OpstRadioButton
        Me.optPoKomint = New OpstRadioButton
        Me.optPoGrad = New OpstRadioButton

        Me.chFinRazl = New OpstCheckBox

        Me.lblPatnik = New System.Windows.Forms.Label
        Me.lblImePat = New System.Windows.Forms.Label
        ' txtPat and chNemaPatnik clear each other. Validating any text unchecks the box, and a
        ' checked box blanks the code both in its Validated handler and in IzvrsiPrikaz.
        Me.txtPat = New TugaSifra("Patnici", 4, Me.lblImePat, Nothing, True)
        Me.lblArt = New System.Windows.Forms.Label
        Me.lblImeArt = New System.Windows.Forms.Label
        Me.txtArtOd = New TugaSifra("KatArt", 6, Me.lblImeArt, Nothing)
        Me.lblArtDo = New System.Windows.Forms.Label
        Me.lblImeArtDo = New System.Windows.Forms.Label
        Me.txtArtDo = New TugaSifra("KatArt", 6, Me.lblImeArtDo, Nothing)
        Me.lblImeDr1 = New System.Windows.Forms.Label
        Me.lblImeDr2 = New System.Windows.Forms.Label
        Me.lblImeDr3 = New System.Windows.Forms.Label
        Me.lblImeDr4 = New System.Windows.Forms.Label
        Me.lblImeDr5 = New System.Windows.Forms.Label
        Me.lblImeDr6 = New System.Windows.Forms.Label
        Me.lblImeDr7 = New System.Windows.Forms.Label
        Me.lblDr1 = New System.Windows.Forms.Label
        Me.lblDr2 = New System.Windows.Forms.Label
        Me.lblDr3 = New System.Windows.Forms.Label
        Me.lblDr4 = New System.Windows.Forms.Label
        Me.lblDr5 = New System.Windows.Forms.Label
        Me.lblDr6 = New System.Windows.Forms.Label
        Me.lblDr7 = New System.Windows.Forms.Label
        ' Only txtDrugo1 to txtDrugo5 get privilege filters and reach AnalMatDok; all seven reach
        ' the AAnalMatDok calls.
        Me.txtDrugo1 = New TugaSifra("Drugo1", 4, Me.lblImeDr1, GreskaProv, True)
        Me.txtDrugo2 = New TugaSifra("Drugo2", 4, Me.lblImeDr2, GreskaProv, True)
        Me.txtDrugo3 = New TugaSifra("Drugo3", 4, Me.lblImeDr3, GreskaProv, True)
        Me.txtDrugo4 = New TugaSifra("Drugo4", 4, Me.lblImeDr4, GreskaProv, True)
        Me.txtDrugo5 = New TugaSifra("Drugo5", 4, Me.lblImeDr5, GreskaProv, True)
        Me.txtDrugo6 = New TugaSifra("Drugo6", 4, Me.lblImeDr6, GreskaProv, True)
        Me.txtDrugo7 = New TugaSifra("Drugo7", 4, Me.lblImeDr7, GreskaProv, True)

        Me.lblKom = New System.Windows.Forms.Label
        Me.lblImeKom = New System.Windows.Forms.Label
        ' Uses the same "Komint" lookup as txtKomint, but it sits in the article group, is read
        ' only by the AAnalMatDok calls and gets the Kto privilege filter in PostaviPrivFilt.
        Me.txtKom = New TugaSifra("Komint", 6, Me.lblImeKom, Nothing)
        Me.lblGr = New System.Windows.Forms.Label
        Me.lblImeGr = New System.Windows.Forms.Label
        Me.txtGr = New TugaSifra("Grupi", 3, Me.lblImeGr, Nothing)
        Me.lblPodg = New System.Windows.Forms.Label
        Me.lblImePodg = New System.Windows.Forms.Label
        Me.txtPodg = New TugaSifra("Podgrupi", 6, Me.lblImePodg, Nothing)
        Me.lblNivo = New System.Windows.Forms.Label
        Me.lblImeNivo = New System.Windows.Forms.Label
        Me.txtNivo = New TugaSifra("Nivo", 6, Me.lblImeNivo, True, Nothing)
        Me.lblSifMst = New System.Windows.Forms.Label
        Me.lblImeMst = New System.Windows.Forms.Label
        Me.txtSifMest = New TugaSifra("ProdMest", 6, Me.lblImeMst, Nothing, True)
        Me.lblIznos = New System.Windows.Forms.Label
        Me.txtIznosOd = New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)
        Me.txtIznosDo = New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)

        Me.lblSoDDV = New System.Windows.Forms.Label
        Me.optSoDDV = New OpstRadioButton
        Me.lblBezDDV = New System.Windows.Forms.Label
        Me.optPoDokCena = New OpstRadioButton

        Me.lblKFNivo = New System.Windows.Forms.Label
        Me.chKFNivo = New OpstCheckBox
        Me.lblPrikPodg = New System.Windows.Forms.Label
        Me.chPrikPodg = New OpstCheckBox
        Me.lblDokSoRabat = New System.Windows.Forms.Label
        Me.chDokSoRabat = New OpstCheckBox
        Me.lblBezOdbRabat = New System.Windows.Forms.Label
        Me.chBezOdbRabat = New OpstCheckBox
        Me.lblLok = New System.Windows.Forms.Label
        Me.txtLok = New OpstTextBox
        ' Article-level options. optPoArt, optPoDokPoArt, optPoKomintArt and optPoIspBr map to
        ' Detalno, and optPoDok leaves Detalno at PoDokument.
        Me.optPoDok = New OpstRadioButton
        Me.optPoArt = New OpstRadioButton
        Me.optPoDokPoArt = New OpstRadioButton
        Me.optPoKomintArt = New OpstRadioButton
        Me.optPoIspBr = New OpstRadioButton
        Me.grboxOpt = New System.Windows.Forms.GroupBox
        Me.lblNemaKomint = New System.Windows.Forms.Label
        Me.chNemaKomint = New OpstCheckBox
        Me.lblNemaPatnik = New System.Windows.Forms.Label
        Me.chNemaPatnik = New OpstCheckBox
        Me.lblOperator = New System.Windows.Forms.Label
        Me.txtOperator = New OpstTextBox
        Me.lblGradovi = New System.Windows.Forms.Label
        ' A checked list of cities, filled in DrugoLoad. Its checked codes become iPodr on every
        ' run, although it is placed only in AMD.
        Me.lstGradovi = New OpstChkListBox
        Me.lblPodr = New System.Windows.Forms.Label
        ' Holds two entries with empty codes. IzvrsiPrikaz tells them apart by TopIndex and sends
        ' kade2 as "B" for the second.
        Me.lstPodr = New OpstListBox
        Me.lblDivizija = New System.Windows.Forms.Label
        Me.lblImeDivizija = New System.Windows.Forms.Label
        ' A checked chNemaDiv blanks this code, both in chNemaDiv_Validated and again in
        ' IzvrsiPrikaz.
        Me.txtDivizija = New TugaSifra("Divizii", 4, Me.lblImeDivizija, GreskaProv)
        Me.lblNemaDiv = New System.Windows.Forms.Label
        Me.chNemaDiv = New OpstCheckBox
        Me.lblPrikTez = New System.Windows.Forms.Label
        Me.chPrikTez = New OpstCheckBox
        Me.lblSpremil = New System.Windows.Forms.Label
        ' Plain-text alternative to txtSpremac. In AMD, NacrtajEkran places exactly one of the
        ' two, chosen by Spremil_Dokr.
        Me.txtSpremil = New OpstTextBox
        Me.lblPrev = New System.Windows.Forms.Label
        Me.lblImePrev = New System.Windows.Forms.Label
        Me.txtPrev = New TugaSifra("Prevoznik", 6, Me.lblImePrev, Nothing)
        Me.grboxPodr = New System.Windows.Forms.GroupBox
        Me.grboxSelect = New System.Windows.Forms.GroupBox
        Me.grboxOpcii = New System.Windows.Forms.GroupBox
        Me.grboxPoArtikli = New System.Windows.Forms.GroupBox
        Me.grboxDesnoDrugo = New System.Windows.Forms.GroupBox
        Me.grboxPodArt = New System.Windows.Forms.GroupBox

        ' Grouping options for the non-AMD layout. IzvrsiPrikaz maps optGrpArt, optGrpKomint and
        ' optGrpArtAkc to GrupirajPoKoe and leaves optGrpDok as the PoDokument default.
        Me.optGrpDok = New OpstRadioButton
        Me.optGrpArt = New OpstRadioButton
        Me.optGrpArtAkc = New OpstRadioButton
        Me.optGrpKomint = New OpstRadioButton
        Me.grboxGrpBy = New System.Windows.Forms.GroupBox


        Me.chRabPlak = New OpstCheckBox
        Me.lblRabPlak = New System.Windows.Forms.Label
        ' These discount bounds are read only when their box is checked. Each upper bound is
        ' copied from its lower bound when the lower one is validated.
        Me.txtRabPlak = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
        Me.lblRabPlakDo = New System.Windows.Forms.Label
        Me.txtRabPlakDo = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)

        Me.chRabKol = New OpstCheckBox
        Me.lblRabKol = New System.Windows.Forms.Label
        Me.txtRabKol = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
        Me.lblRabKolDo = New System.Windows.Forms.Label
        Me.txtRabKolDo = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)

        Me.chRabAkc = New OpstCheckBox
        Me.lblRabAkc = New System.Windows.Forms.Label
        Me.txtRabAkc = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
        Me.lblRabAkcDo = New System.Windows.Forms.Label
        Me.txtRabAkcDo = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)

        Me.lblRabVk = New System.Windows.Forms.Label
        Me.txtRabVk = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
        Me.lblPrik = New System.Windows.Forms.Label
        Me.lblPrik1 = New System.Windows.Forms.Label
        Me.lblOpRabPlak = New System.Windows.Forms.Label
        Me.lblOpRabKol = New System.Windows.Forms.Label
        Me.lblOpRabAkc = New System.Windows.Forms.Label
        Me.lblOpRabVk = New System.Windows.Forms.Label
        Me.lblKto = New System.Windows.Forms.Label
        Me.lblImeKto = New System.Windows.Forms.Label
        ' Read only by the AAnalMatDok calls. DrugoLoad hides it in AMD, and the chArtikli handler
        ' shows it at article level.
        Me.txtKto = New TugaSifra("Anal", 10, Me.lblImeKto, Nothing)


        Me.chPrikPersDan = New OpstCheckBox
        Me.lblPod1 = New System.Windows.Forms.Label
        Me.lblImePod1 = New System.Windows.Forms.Label
        Me.txtPod1 = New TugaSifra("KDrugo1", 4, Me.lblImePod1, Nothing, True)
        Me.lblPod2 = New System.Windows.Forms.Label
        Me.lblImePod2 = New System.Windows.Forms.Label
        Me.txtPod2 = New TugaSifra("KDrugo2", 4, Me.lblImePod2, Nothing, True)
        Me.lblPod3 = New System.Windows.Forms.Label
        Me.lblImePod3 = New System.Windows.Forms.Label
        Me.txtPod3 = New TugaSifra("KDrugo3", 4, Me.lblImePod3, Nothing, True)
        Me.lblPod4 = New System.Windows.Forms.Label
        Me.lblImePod4 = New System.Windows.Forms.Label
        Me.txtPod4 = New TugaSifra("KDrugo4", 4, Me.lblImePod4, Nothing, True)
        Me.lblPod5 = New System.Windows.Forms.Label
        Me.lblImePod5 = New System.Windows.Forms.Label
        Me.txtPod5 = New TugaSifra("KDrugo5", 4, Me.lblImePod5, Nothing, True)
        Me.lblPod6 = New System.Windows.Forms.Label
        Me.lblImePod6 = New System.Windows.Forms.Label
        Me.txtPod6 = New TugaSifra("KDrugo6", 4, Me.lblImePod6, Nothing, True)
        Me.lblPod7 = New System.Windows.Forms.Label
        Me.lblImePod7 = New System.Windows.Forms.Label
        Me.txtPod7 = New TugaSifra("KDrugo7", 4, Me.lblImePod7, Nothing, True)
        Me.lblBrend = New System.Windows.Forms.Label
        Me.lblImeBrend = New System.Windows.Forms.Label
        Me.txtBrend = New TugaSifra("DrgPodel", 4, Me.lblImeBrend, Nothing, True)
        Me.lblAmbPoDok = New System.Windows.Forms.Label
        Me.chAmbPoDok = New OpstCheckBox
        Me.lblDogBr = New System.Windows.Forms.Label
        Me.txtDogBr = New OpstTextBox
        Me.lblRegion = New System.Windows.Forms.Label
        Me.lblImeRegion = New System.Windows.Forms.Label
        Me.txtRegion = New TugaSifra("Gregion", 4, Me.lblImeRegion, Nothing, True)
        Me.lblIspratnica = New System.Windows.Forms.Label
        Me.txtIspratnica = New OpstTextBox
        Me.lblTipDokNab = New System.Windows.Forms.Label
        ' The checked codes of these four lists are joined into pomserti in IzvrsiPrikaz and
        ' passed to every report call.
        Me.lstTipDokNab = New OpstChkListBox
        Me.lblTipDokProd = New System.Windows.Forms.Label
        Me.lstTipDokProd = New OpstChkListBox
        Me.lblTipDokPrenosnica = New System.Windows.Forms.Label
        Me.lstTipDokPrenosnica = New OpstChkListBox
        Me.lblTipDokNematerjalni = New System.Windows.Forms.Label
        Me.lstTipDokNematerjalni = New OpstChkListBox

        Me.optIspor = New OpstRadioButton
        Me.optNeIspor = New OpstRadioButton
        Me.optSiteI = New OpstRadioButton
        ' Holds optSiteI, optIspor and optNeIspor, which IzvrsiPrikaz maps to Sostojba for CSo.
        Me.grboxIspor = New System.Windows.Forms.GroupBox
        Me.lblRazbij = New System.Windows.Forms.Label
        Me.chRazbij = New OpstCheckBox

        Me.lblPrikTezA = New System.Windows.Forms.Label
        Me.chPrikTezA = New OpstCheckBox
        Me.lblDatumIsporOd = New System.Windows.Forms.Label
        Me.lblDatumIsporDo = New System.Windows.Forms.Label
        Me.txtDatumIsporOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        Me.txtDatumIsporDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        Me.lblch2 = New System.Windows.Forms.Label
        Me.chSite2 = New OpstCheckBox
        Me.lblPrikDivDok = New System.Windows.Forms.Label
        Me.chPrikDivDok = New OpstCheckBox

        Me.lblMasina = New System.Windows.Forms.Label
        Me.lblImeMasina = New System.Windows.Forms.Label
        ' Placed only in AMD, but IzvrsiPrikaz passes its trimmed text in every report call.
        Me.txtMasina = New TugaSifra("Masini", 15, Me.lblImeMasina, Nothing)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String

    End Function

    Protected Overrides Function ImeInterno() As String
        ' The name includes the variant, so each variant gets its own internal name. For example,
        ' user "X" with "LR" gives "XLRAnalMatDok".
        ImeInterno = modPrv.ImeNaUserot & "" & sKojIzv & "AnalMatDok"
    End Function

    Protected Overrides Function PregledKadeDef() As String
        PregledKadeDef = "G"
    End Function
    ''' <summary>
    ''' Lays out the controls created in New, and branches on sKojIzv and the parameter fields to
    ''' decide which fields appear. A control left unplaced still exists, and where IzvrsiPrikaz
    ''' reads it, its default or blank value is what gets sent.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-anal_mat_dok", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)


        'PODGOTOVKA NA LIV MENI
        NovContainer(Me.pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)

        ' Both org-unit fields are placed. Their Validated handlers clear one when the other gets
        ' a code, and IzvrsiPrikaz prefers txtOrgEd when both are filled.
        DodPoleOpisMe("p-OE", 6, Me.lblOrgEd, Me.txtOrgEd, Me.lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, Me.lblGOrgEd, Me.txtGOrgEd, Me.lblGImeOrgEd, 10)

        ' The document-date range puts txtDo to the right of txtOd. The next row holds the all box
        ' chSite and chDatVnes, which DrugoLoad lines up under txtDo.
        DodPoleMe("m-datdok", 8, Me.lblOd, CType(txtOd, Control))
        DodPoleMeDesnoTxt(1, 8, Me.lblOd, CType(txtDo, Control))
        DodPoleMe("prazen", 9, Me.lblch, CType(Me.chSite, Control))
        DodPoleMeDesnoTxt(1, 9, Me.lblch, CType(Me.chDatVnes, Control))

        DodPoleOpisMe("p-TD", 6, Me.lblTipDok, Me.txtTipDok, Me.lblImeTipDok, 10)

        DodPoleOpisMe("p-TN", 6, Me.lblTipNal, Me.txtTipNal, Me.lblImeTipNal, 10)


        ' The letter in txtVlIz decides which type lists stay enabled and whether chPrikPersDan
        ' and the txtIspratnica fields are offered.
        DodPoleOpisMe("p-VlIz", 2, Me.lblVlIz, Me.txtVlIz, Me.lblOpisVlIz, 15)


        ' chArtikli switches the form between document level and article level. In LR, DrugoLoad
        ' hides it, so the user cannot change it there.
        DodPoleMe("prazen", 10, Me.lblArtikli, CType(Me.chArtikli, Control))

        ' chAmbPoDok is placed only when AmbalPoDok = "D". Every later visibility change checks
        ' the same flag.
        If AmbalPoDok = "D" Then DodPoleMe("prazen", 10, Me.lblAmbPoDok, CType(Me.chAmbPoDok, Control))
        DodPoleMe("prazen", 10, Me.lblSoDanok, CType(Me.chSoDanok, Control))

        ' DrugoLoad checks chStavki. Unchecking it sends DaliStavki as Ne to every report call.
        DodPoleMe("prazen", 15, Me.lblStavki, CType(Me.chStavki, Control))

        ' This LR-only row pairs chDokSoRabat with the txtRabVk threshold. The range tab further
        ' down is LR-only as well.
        If sKojIzv = "LR" Then
            ' Added to the panel directly because DrugoLoad positions it next to txtRabVk.
            CType(Me.pnlLev, Control).Controls.Add(lblOpRabVk)
            DodPoleMe("p-samodok_sorabat", 3, Me.lblDokSoRabat, CType(Me.chDokSoRabat, Control))
            DodPoleMeDesnoTxt(1, 3, Me.lblDokSoRabat, CType(Me.txtRabVk, Control))

            NadoluTekMe(0.5)
            DodPoleOpisMe("p-TD", 6, Me.lblTipDok, Me.txtTipDok, Me.lblImeTipDok, 10)
            ' chRazbij is read only in the LR call, as bRazb. The non-LR article-level call sends
            ' DaNe.Nisto in that slot.
            DodPoleMe("prazen", 15, Me.lblRazbij, CType(Me.chRazbij, Control))
        End If
        ZavrsiNovBezGroup()

        'Opcii za prikaz
        If sKojIzv = "AMD" Then
            ' Document-level options. IzvrsiPrikaz maps them to DetalnoDok, which only AnalMatDok
            ' receives.
            NovGroupRadio(grboxOpcii, Me.pnlLev, "p-prik")

            DodPoleRadio("p-detalno", optDetalno)
            DodPoleRadio("p-zbirno", optZbirno)
            DodPoleRadio("p-po_den", optPoDen)
            DodPoleRadio("p-po_meseci", optPoMesec)
            DodPoleRadio("p-po_komint", optPoKomint)
            DodPoleRadio("p-po_grad", optPoGrad)
            DodPoleCheckBox("meni-fin_razl", Me.chFinRazl)
            DodPoleCheckBox("tezina-litri", Me.chPrikTez)
            DodPoleCheckBox("persdan", Me.chPrikPersDan)

            ZavrsiGroupRadio(190)


            ' Article-level options, mapped to Detalno for AAnalMatDok. DrugoLoad puts this group
            ' in the same column as grboxOpcii, and the chArtikli handler shows only one of the
            ' two at a time.
            NovGroupRadio(grboxOpt, Me.pnlLev, "p-prik")

            DodPoleRadio("p-samo_podok", optPoDok)
            DodPoleRadio("p-samo_poart", optPoArt)
            DodPoleRadio("p-ipodok_ipoart", optPoDokPoArt)

            DodPoleCheckBox("tezina-litri", Me.chPrikTezA)
            DodPoleRadio("p-po_komint", optPoKomintArt)
            ' Placed only with DaliPelveLin on. DrugoLoad then hides it until txtVlIz is "V" with
            ' chArtikli checked.
            If TekParam.DaliPelveLin = "D" Then DodPoleRadio("p-tar_br", optPoIspBr)

            ZavrsiGroupRadio(190)
        Else
            ' Any sKojIzv other than "AMD" takes this branch, while DrugoLoad and IzvrsiPrikaz
            ' test for "LR". A value that is neither gets this grouping layout but the non-LR
            ' handling everywhere else.
            NovGroupRadio(grboxGrpBy, Me.pnlLev, "p-grp_po")
            DodPoleRadio("m-dok", optGrpDok)
            DodPoleRadio("meni-art", optGrpArt)
            DodPoleRadio("meni-komint", optGrpKomint)
            If KolicRabati = "D" Then DodPoleRadio("p-art_akcrab", optGrpArtAkc)
            ZavrsiGroupRadio(190)
        End If

        'PODGOTOVKA NA DESEN DEL
        NovContainer(Me.pnlDesen)
        NovTabCelFixSir(Me.MojTabCel, 555, 420, 0)

        NovTabEden("prazen", Me.MojTabOsnoven, MojTabCel)
        NovContainer(Me.MojTabOsnoven)

        NovBezGroup()
        DodPoleMe("prazen", 20, Me.lblPrikPodg, CType(Me.chPrikPodg, Control))
        ZavrsiNovBezGroup()

        'Desen Gore 
        NovGroup(Me.grboxDesnoDrugo, MojTabOsnoven, "prazen")
        DodPole("m-brdok", 6, Me.lblBrDok, CType(Me.txtBrDokOd, Control))
        DodPoleDesnoTxt(1, 6, Me.lblBrDok, Me.txtBrDokDo)
        DodPoleOpis("komint", 6, Me.lblKomint, Me.txtKomint, Me.lblImeKomint, 10)
        DodPole("m-obj", 18, Me.lblSifra_Obj, CType(Me.lstObj, Control))
        DodPoleOpis("p-org_ed_pren", 6, Me.lblPrOrgEd, Me.txtPrOrgEd, Me.lblPrImeOrgEd, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("m-patnik"), 6, Me.lblPatnik, Me.txtPat, Me.lblImePat, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-prodmst"), 6, Me.lblSifMst, Me.txtSifMest, Me.lblImeMst, 15)
        DodPole("prazen", 15, Me.lblChTipKup, CType(Me.chTipKup, Control))
        DodPole("p-TipKom", 12, Me.lblTipKomint, CType(Me.lstTipKomint, Control))

        ' chSamoFisc and chSamoNeFisc share a row. DrugoLoad moves both and hides them in LR. Only
        ' AnalMatDok receives bSamoNeFisc; the AAnalMatDok calls get DaliSamoFisc alone.
        DodPole("prazen", 18, Me.lblSamoFisc, CType(Me.chSamoFisc, Control))
        DodPoleDesnoBezLbl(18, Me.chSamoNeFisc, Me.lblSamoNeFisc, 0)
        If sKojIzv = "AMD" Then
            DodPoleOpis("p-mas", 11, Me.lblMasina, Me.txtMasina, Me.lblImeMasina, 15)
        End If

        ZavrsiGroup(400)


        ' Article filters, read only by the AAnalMatDok calls. DrugoLoad hides this group at
        ' document level outside LR, and checking chAmbPoDok hides it as well.
        NovGroup(Me.grboxPoArtikli, Me.MojTabOsnoven, "p-po_art")
        DodPoleOpis("p-art_od", 6, Me.lblArt, Me.txtArtOd, Me.lblImeArt, 10)
        DodPoleOpis("p-art_do", 6, Me.lblArtDo, Me.txtArtDo, Me.lblImeArtDo, 10)

        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-komint_dob"), 6, Me.lblKom, Me.txtKom, Me.lblImeKom, 10)

        DodPoleOpis("Grupa", 6, Me.lblGr, Me.txtGr, Me.lblImeGr, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, Me.lblPodg, Me.txtPodg, Me.lblImePodg, 10)
        DodPole("Lokacija", 10, Me.lblLok, Me.txtLok)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("brend"), 6, Me.lblBrend, Me.txtBrend, Me.lblImeBrend, 10)
        ' DrugoLoad moves chArt onto the chUsl row and checks both boxes, which IzvrsiPrikaz turns
        ' into MaterUsl.Site.
        DodPole("prazen", 10, Me.lblChArt, CType(Me.chArt, Control))
        DodPole("prazen", 10, Me.lblUsl, CType(Me.chUsl, Control))
        ZavrsiGroup(400)
        'Desen dolu 

        NovTabEden("p-pod_art", Me.MojTabPodelba, MojTabCel)
        NovContainer(Me.MojTabPodelba)

        ' DrugoLoad hides the page holding the seven txtDrugo fields. The chArtikli handler shows
        ' it again, and in LR optGrpArt does.
        NovGroup(grboxPodArt, "prazen")
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, Me.lblDr1, Me.txtDrugo1, Me.lblImeDr1, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, Me.lblDr2, Me.txtDrugo2, Me.lblImeDr2, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, Me.lblDr3, Me.txtDrugo3, Me.lblImeDr3, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, Me.lblDr4, Me.txtDrugo4, Me.lblImeDr4, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, Me.lblDr5, Me.txtDrugo5, Me.lblImeDr5, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art6"), 4, Me.lblDr6, Me.txtDrugo6, Me.lblImeDr6, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art7"), 4, Me.lblDr7, Me.txtDrugo7, Me.lblImeDr7, 15)
        ZavrsiGroup(390)


        ' The seven txtPod fields on this page reach every report call, and each one has its own
        ' privilege filter.
        NovTabEden("p-pod_kom", Me.MojTabKDrugo, MojTabCel)
        NovContainer(Me.MojTabKDrugo)

        NovBezGroup()
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, Me.lblPod1, Me.txtPod1, Me.lblImePod1, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, Me.lblPod2, Me.txtPod2, Me.lblImePod2, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, Me.lblPod3, Me.txtPod3, Me.lblImePod3, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba4"), 4, Me.lblPod4, Me.txtPod4, Me.lblImePod4, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba5"), 4, Me.lblPod5, Me.txtPod5, Me.lblImePod5, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba6"), 4, Me.lblPod6, Me.txtPod6, Me.lblImePod6, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba7"), 4, Me.lblPod7, Me.txtPod7, Me.lblImePod7, 10)
        ZavrsiNovBezGroup()

        ' Order-number and order-date ranges. chSite1 is checked in DrugoLoad, which keeps the
        ' order-date range out of the report until one of its dates changes.
        NovTabEden("p-nalog", Me.MojTabPrv, MojTabCel)
        NovContainer(Me.MojTabPrv)

        NovGroup(grboxPodr, Me.MojTabPrv, "prazen")
        DodPole("m-brnal", 8, Me.lblBrNalOd, CType(Me.txtBrNalOd, Control))
        DodPoleDesnoTxt(1, 8, Me.lblBrNalOd, Me.txtBrNalDo)
        DodPole("m-datnal", 8, Me.lblDatNalOd, CType(Me.txtDatNalOd, Control))
        DodPoleDesnoTxt(1, 8, Me.lblDatNalOd, Me.txtDatNalDo)
        DodPole("prazen", 12, Me.lblch1, CType(Me.chSite1, Control))
        ZavrsiGroup(450)

        ' Only txtKto, txtDogBr, the level pair and txtRegion are placed in both layouts. Every
        ' other field in this block depends on the variant.
        NovTabEden("p-dr_filtri", Me.MojTabIznos, MojTabCel)
        NovContainer(Me.MojTabIznos)

        NovBezGroup()


        DodPoleOpisMe("m-kto_anal", 8, Me.lblKto, Me.txtKto, Me.lblImeKto, 10)
        DodPoleMe("p-dog_br", 10, Me.lblDogBr, CType(Me.txtDogBr, Control))

        If sKojIzv = "AMD" Then
            If TekParam.DaliPelveLin = "D" Then DodPoleMe("mp-Ispratnica", 13, Me.lblIspratnica, CType(Me.txtIspratnica, Control))
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-divizija"), 3, Me.lblDivizija, Me.txtDivizija, Me.lblImeDivizija, 20)
            DodPoleMe("prazen", 25, Me.lblPrikDivDok, CType(Me.chPrikDivDok, Control))

            ' The amount range is sent as raw text to AnalMatDok only; the AAnalMatDok calls have
            ' no slot for it.
            DodPoleMe("p-od_do", 6, Me.lblIznos, CType(Me.txtIznosOd, Control))
            DodPoleMeDesnoTxt(1, 6, Me.lblIznos, CType(Me.txtIznosDo, Control))
            ' optSoDDV and optPoDokCena share lblSoDDV. Only optPoDokCena is tested later: it
            ' turns DaliProdMest to Ne. optSoDDV, which DrugoLoad checks, leaves DaliProdMest at
            ' Da.
            DodPoleMe("prazen", 12, Me.lblSoDDV, CType(Me.optSoDDV, Control))
            DodPoleMe("prazen", 15, Me.lblSoDDV, CType(Me.optPoDokCena, Control))

            DodPoleMe("p-operator", 8, Me.lblOperator, CType(Me.txtOperator, Control))
            DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 12, Me.lblGradovi, CType(Me.lstGradovi, Control))
            NadoluTekMe(0.5)
            DodPoleMe("p-podr", 12, Me.lblPodr, CType(Me.lstPodr, Control))
            NadoluTekMe(0.3)
            DodPoleOpisMe("m-nivo", 6, Me.lblNivo, Me.txtNivo, Me.lblImeNivo, 10)
            DodPoleMe("prazen", 15, Me.lblKFNivo, CType(Me.chKFNivo, Control))

            If Spremil_Dokr = "S" Then
                DodPoleOpisMe("mp-spremil", 6, Me.lblSpremac, Me.txtSpremac, Me.lblOpisSpremac, 10)
            Else
                DodPoleMe("mp-spremil", 6, Me.lblSpremil, CType(Me.txtSpremil, Control))
            End If
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("prevoznik"), 6, Me.lblPrev, Me.txtPrev, Me.lblImePrev, 10)
            ' chBezOdbRabat becomes bPoAkciskiRabati, which only AnalMatDok receives.
            DodPoleMe("prazen", 15, Me.lblBezOdbRabat, CType(Me.chBezOdbRabat, Control))
            DodPoleMe("prazen", 15, Me.lblNemaKomint, CType(Me.chNemaKomint, Control))
            DodPoleMe("prazen", 15, Me.lblNemaPatnik, CType(Me.chNemaPatnik, Control))
            DodPoleMe("prazen", 15, Me.lblNemaDiv, CType(Me.chNemaDiv, Control))
        Else
            'ovde ednakuvaj so maticni
            DodPoleOpisMe("m-nivo", 6, Me.lblNivo, Me.txtNivo, Me.lblImeNivo, 10)
            ' In LR, only the level pair comes from this block. chKFNivo stays hidden until
            ' txtNivo gets a code.
            DodPoleMe("prazen", 15, Me.lblKFNivo, CType(Me.chKFNivo, Control))
        End If


        ' txtRegion is placed in both layouts, and its text reaches every report call.
        DodPoleOpisMe("m-region", 4, Me.lblRegion, Me.txtRegion, Me.lblImeRegion, 10)

        ZavrsiNovBezGroup()


        ' The discount tab exists only in LR with KolicRabati on, and only the LR call passes its
        ' values.
        If KolicRabati = "D" AndAlso sKojIzv = "LR" Then
            NovTabEden("mp-Uces", Me.MojTabRabat, MojTabCel)
            NovContainer(Me.MojTabRabat)

            NovBezGroup()
            NadoluTekMe(0.01)
            ' lblPrik1 is placed as the control of this heading row, and DrugoLoad makes lblPrik
            ' bold.
            DodPoleMe("p-prik", 10, Me.lblPrik, CType(Me.lblPrik1, Control))

            DodPoleMe("p-prik_rabplak", 3, Me.lblRabPlak, CType(Me.chRabPlak, Control))
            DodPoleMeDesnoTxt(1, 3, Me.lblRabPlak, CType(Me.txtRabPlak, Control))
            ' Each upper bound is placed on its own row here. DrugoLoad then moves it beside its
            ' lower bound.
            DodPoleMe("prazen", 3, Me.lblRabPlakDo, CType(Me.txtRabPlakDo, Control))

            DodPoleMe("p-prik_rabkol", 3, Me.lblRabKol, CType(Me.chRabKol, Control))
            DodPoleMeDesnoTxt(1, 3, Me.lblRabKol, CType(Me.txtRabKol, Control))
            DodPoleMe("prazen", 3, Me.lblRabKolDo, CType(Me.txtRabKolDo, Control))

            DodPoleMe("p-prik_rabakc", 3, Me.lblRabAkc, CType(Me.chRabAkc, Control))
            DodPoleMeDesnoTxt(1, 3, Me.lblRabAkc, CType(Me.txtRabAkc, Control))
            DodPoleMe("prazen", 3, Me.lblRabAkcDo, CType(Me.txtRabAkcDo, Control))

            ZavrsiNovBezGroup()
        End If

        'm-tipdokskr
        NovTabEden("m-tipdokskr", Me.MojTabTipDok, MojTabCel)
        ' Document types come from sp_PodigniMatTipDok in three lists split by sifra_za, plus an
        ' optional list from sp_matic_pregled.
        NovContainer(Me.MojTabTipDok)
        NovBezGroup()


        ' txtVlIz_Validated disables lstTipDokNab for "I" and lstTipDokProd for "V". The transfer
        ' list is never disabled.
        DodPoleMe("p-vlez", 16, Me.lblTipDokNab, CType(Me.lstTipDokNab, Control))
        NadoluTekMe(5)

        DodPoleMe("p-izlez", 16, Me.lblTipDokProd, CType(Me.lstTipDokProd, Control))
        NadoluTekMe(5)
        DodPoleMe("m-prenosnica", 16, Me.lblTipDokPrenosnica, CType(Me.lstTipDokPrenosnica, Control))
        ' Without this parameter the list is neither placed nor filled.
        If TekParam.DaliIzborNematejalniDok = "D" Then
            NadoluTekMe(4)
            DodPoleMe("tipdoknematerdok", 16, Me.lblTipDokNematerjalni, CType(Me.lstTipDokNematerjalni, Control))
        End If
        ZavrsiNovBezGroup()


        ' Delivery-state page. DrugoLoad checks optSiteI, so CSo is Site unless the user picks
        ' another option.
        NovTabEden("m-isporaka", Me.MojTabIspor, MojTabCel)
        NovContainer(Me.MojTabIspor)


        NovGroupRadio(Me.grboxIspor, Me.MojTabIspor, "prazen")

        DodPoleRadio("site", optSiteI)
        DodPoleRadio("isporacani", optIspor)
        DodPoleRadio("neisporacani", optNeIspor)
        ' Without PrikDatIspor these fields stay unplaced and chSite2 stays checked, so no such
        ' range is ever sent.
        If PrikDatIspor = "D" Then
            ' Editing either date unchecks chSite2, which adds the delivery range to the report.
            DodPole("m-dat-ispor", 8, Me.lblDatumIsporOd, CType(Me.txtDatumIsporOd, Control))
            DodPoleDesnoTxt(1, 8, Me.lblDatumIsporDo, Me.txtDatumIsporDo)
            DodPole("prazen", 12, Me.lblch2, CType(Me.chSite2, Control))
        End If
        ZavrsiGroupRadio(390)


        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        ' Focus starts on txtOrgEd, and NaknPoPotv returns it there.
        Me.ActiveControl = txtOrgEd
        Me.chSite.Text = resTek.GetStrRob("p-check")
        Me.lblOpisVlIz.Text = resTek.GetStrRob("p-lblvliz")
        Me.chSite1.Text = resTek.GetStrRob("p-check")
        Me.txtDatNalOd.Value = DatVre.PrvDatumGod(Now)
        ' chSite is never checked here, so by default the document-date range runs from the first
        ' day of the current year.
        Me.txtOd.Value = DatVre.PrvDatumGod(Now)
        ' This is set after txtDatNalOd.Value, whose ValueChanged handler clears chSite1. In the
        ' other order the "all" box would end up unchecked and the order-date range would be sent.
        Me.chSite1.CheckState = 1
        Me.chSite2.Text = resTek.GetStrRob("p-check")
        ' Checked by default, so the txtDatumIspor range is sent only after the user edits one of
        ' its two dates.
        Me.chSite2.CheckState = 1
        Me.chSoDanok.Text = resTek.GetStrRob("mp-So_danok")
        ' chSoDanok starts checked, so bSoDanok is Da unless the user clears it.
        Me.chSoDanok.Checked = True
        Me.chTipKup.Text = resTek.GetStrRob("p-kontra")
        Me.chArtikli.Text = resTek.GetStrRob("p-po_art")
        ' The form starts at document level. CheckStateChanged has not fired yet, so the article
        ' group is hidden here directly.
        If sKojIzv <> "LR" AndAlso Me.chArtikli.CheckState = 0 Then Me.grboxPoArtikli.Visible = False

        PopolniListi()
        PopolniListiPodr()


        ' Order of precedence: a fixed org-unit restriction (which makes both fields read-only),
        ' then DefOrg, then DefGrOrg, then "1".
        If Zemi.OgraniciSamoNaOrgedIzv <> "" Then
            Me.txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedIzv
            Me.txtOrgEd.ReadOnly = True
            Me.txtGOrgEd.ReadOnly = True
        ElseIf TekParam.DefOrg <> "" Then
            Me.txtOrgEd.Text = TekParam.DefOrg
        ElseIf TekParam.DefGrOrg <> "" Then
            Me.txtGOrgEd.Text = TekParam.DefGrOrg
        Else
            Me.txtOrgEd.Text = "1"
        End If


        Me.MojTabCel.Top -= 15


        ' chUsl goes 20 pixels below txtBrend, and chArt is then moved onto the same row at the
        ' lblUsl column.
        Me.chUsl.Top = Me.txtBrend.Top + 20

        Me.chArt.Left = Me.lblUsl.Left
        Me.chArt.BringToFront()
        Me.chArt.Top = Me.chUsl.Top
        ' Both boxes checked give MaterUsl.Site. Unchecking one narrows the article filter to the
        ' other.
        Me.chArt.Checked = True
        Me.chUsl.Checked = True

        Me.chArt.Text = resTek.GetStrRob("meni-art")
        Me.chUsl.Text = resTek.GetStrRob("p-usl")
        Me.chSamoFisc.Text = resTek.GetStrRob("p-samo_fisc")
        Me.chSamoFisc.Left = Me.lblSamoFisc.Left - 1
        Me.chSamoFisc.BringToFront()
        Me.chSamoNeFisc.Text = resTek.GetStrRob("p-samo_nefisc")
        Me.chSamoNeFisc.Left = Me.txtSifMest.Left + 17
        Me.chSamoNeFisc.BringToFront()


        Me.chKFNivo.Text = resTek.GetStrRob("p-kontra")
        Me.chBezOdbRabat.Text = resTek.GetStrRob("p-izn_predrab")
        ' Both start hidden. txtNivo_Validated shows chKFNivo, and txtPrOrgEd_Validated shows
        ' chTipKup, once their code fields are filled.
        Me.chKFNivo.Visible = False
        Me.chTipKup.Visible = False
        Me.chPrikPodg.Text = resTek.GetStrRob("p-prik_popodg")

        ' grboxOpt shares this column with grboxOpcii and stays hidden until chArtikli is checked.
        Me.grboxOpcii.Top = Me.grpKadePrikazi.Top - 85
        Me.grboxOpt.Top = Me.grpKadePrikazi.Top - 30
        Me.grboxOpcii.Left = Me.grpKadePrikazi.Left + Me.grpKadePrikazi.Width + 10
        Me.grboxOpt.Left = Me.grboxOpcii.Left
        Me.grboxOpt.Visible = False

        Me.grboxDesnoDrugo.Top -= 17
        Me.grboxPoArtikli.Top -= 24

        ' LR hides chArtikli, chPrikPodg and both fiscal boxes. IzvrsiPrikaz still reads them, so
        ' they are sent in whatever state they start with.
        If sKojIzv = "LR" Then
            Me.chArtikli.Visible = False
            Me.chPrikPodg.Visible = False
            Me.chSamoFisc.Visible = False
            Me.chSamoNeFisc.Visible = False
        Else
            ' Checks one option in each group. With none checked, IzvrsiPrikaz would fall through
            ' to PoMesec for documents.
            Me.optDetalno.Checked = True
            ' optPoDok is not tested in IzvrsiPrikaz. It yields Detalno as PoDokument by leaving
            ' the four tested article options unchecked.
            Me.optPoDok.Checked = True
        End If
        Me.chStavki.Checked = True
        Me.chStavki.Text = resTek.GetStrRob("p-stavki")
        Me.optSoDDV.Text = resTek.GetStrRob("mp-So_danok")
        Me.optPoDokCena.Text = resTek.GetStrRob("p-bez_rab")
        Me.optSoDDV.Checked = True

        Me.chNemaKomint.Text = resTek.GetStrRob("p-bez_komint")
        Me.chNemaPatnik.Text = resTek.GetStrRob("p-bez_patnik")

        Me.chNemaDiv.Text = resTek.GetStrRob("p-bez_divizija")
        Me.chDatVnes.Left = Me.txtDo.Left
        Me.chDatVnes.Text = resTek.GetStrRob("p-po_datvnes")

        Me.lstGradovi.Height = 60
        Me.lstGradovi.Width = 200
        Me.lstGradovi.PopolniLista("Grad")
        Me.lstPodr.Height = Me.lstPodr.Height + 10

        ' Defaults to "S". Validated has not run, so both type lists stay enabled.
        Me.txtVlIz.Text = "S"

        ' grboxGrpBy takes the column beside grpKadePrikazi that grboxOpcii uses. NacrtajEkran
        ' places only one of the two groups in each layout.
        Me.grboxGrpBy.Top = Me.grpKadePrikazi.Top
        Me.grboxGrpBy.Left = Me.grpKadePrikazi.Left + Me.grpKadePrikazi.Width + 10
        ' With optGrpDok checked, none of the three tested grouping options is checked, so
        ' GrupirajPoKoe stays PoDokument.
        Me.optGrpDok.Checked = True

        ' These % labels are positioned by hand below.
        Me.MojTabRabat.Controls.AddRange(New Control() {Me.lblOpRabPlak, Me.lblOpRabKol, Me.lblOpRabAkc})

        ' Each upper bound sits 10 pixels right of its lower bound, and its % label sits 10 pixels
        ' further right.
        Me.txtRabPlakDo.Top = Me.txtRabPlak.Top
        Me.txtRabPlakDo.Left = Me.txtRabPlak.Left + Me.txtRabPlak.Width + 10
        Me.lblOpRabPlak.Top = Me.txtRabPlak.Top
        Me.lblOpRabPlak.Left = Me.txtRabPlakDo.Left + Me.txtRabPlakDo.Width + 10
        Me.lblOpRabPlak.Text = "%"

        Me.txtRabKolDo.Top = Me.txtRabKol.Top
        Me.txtRabKolDo.Left = Me.txtRabKol.Left + Me.txtRabKol.Width + 10
        Me.lblOpRabKol.Top = Me.txtRabKol.Top
        Me.lblOpRabKol.Left = Me.txtRabKolDo.Left + Me.txtRabKolDo.Width + 10
        Me.lblOpRabKol.Text = "%"

        Me.txtRabAkcDo.Top = Me.txtRabAkc.Top
        Me.txtRabAkcDo.Left = Me.txtRabAkc.Left + Me.txtRabAkc.Width + 10
        Me.lblOpRabAkc.Top = Me.txtRabAkc.Top
        Me.lblOpRabAkc.Left = Me.txtRabAkcDo.Left + Me.txtRabAkcDo.Width + 10
        Me.lblOpRabAkc.Text = "%"

        Me.lblOpRabVk.Top = Me.txtRabVk.Top
        Me.lblOpRabVk.Left = Me.txtRabVk.Left + Me.txtRabVk.Width + 10
        Me.lblOpRabVk.Text = "%"

        ' These zeros are read only when the matching box is checked. txtRabVk is read only while
        ' chDokSoRabat is checked.
        Me.txtRabVk.Text = "0"
        Me.txtRabPlak.Text = "0"
        Me.txtRabKol.Text = "0"
        Me.txtRabAkc.Text = "0"

        Me.txtRabPlakDo.Text = "0"
        Me.txtRabKolDo.Text = "0"
        Me.txtRabAkcDo.Text = "0"

        Me.lblPrik.Font = New System.Drawing.Font("Tahoma", 9, System.Drawing.FontStyle.Bold)

        If sKojIzv = "AMD" Then
            Me.lblKto.Visible = False
            Me.txtKto.Visible = False
            Me.lblImeKto.Visible = False
        End If
        ' Shown only after txtVlIz validates as "V" with chArtikli unchecked.
        Me.chPrikPersDan.Visible = False

        ' Hidden even where AmbalPoDok placed it. Outside LR, the chArtikli handler shows it at
        ' article level.
        Me.chAmbPoDok.Text = resTek.GetStrRob("m-ambal")
        Me.chAmbPoDok.Visible = False


        ' The names are set before PostaviPrivFilt hands the whole form to RazresiPrivil.
        IminjataPostavi()
        PostaviPrivFilt()

        ' Applies the state the chArtikli handler would set for an unchecked box, because that
        ' handler has not run yet.
        If Me.chArtikli.CheckState = 0 Then
            Me.MojTabPodelba.Visible = False
            Me.grboxPodArt.Visible = False
        End If

        ' With DaliPelveLin on, these start hidden. txtVlIz_Validated and the chArtikli handler show
        ' them only for "V" with chArtikli checked.
        If TekParam.DaliPelveLin = "D" Then
            Me.lblIspratnica.Visible = False
            Me.txtIspratnica.Visible = False
            Me.optPoIspBr.Checked = False
            Me.optPoIspBr.Visible = False
        End If

        ' All three lists come from the same procedure, each with a different sifra_za value.
        ' txtVlIz_Validated later clears and disables lstTipDokProd or lstTipDokNab.
        Me.lstTipDokNab.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "2")
        Me.lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
        Me.lstTipDokPrenosnica.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "3")
        If TekParam.DaliIzborNematejalniDok = "D" Then
            Me.lstTipDokNematerjalni.PopolLstOdProcedura("sp_matic_pregled", "DaliMater", "N")
            Me.lstTipDokNematerjalni.Height = 70
            Me.lstTipDokNematerjalni.Width = 190
        End If
        Me.lstTipDokNab.Height = 150
        Me.lstTipDokNab.Width = 190
        Me.lstTipDokProd.Height = 150
        Me.lstTipDokProd.Width = 190

        Me.lstTipDokPrenosnica.Height = 130
        Me.lstTipDokPrenosnica.Width = 190

        Me.optSiteI.Checked = True
        Me.chRazbij.Text = resTek.GetStrRob("p-razbij")
        ' The caption joins the division label name with a resource text. chPrikDivDok becomes
        ' bPorIF, which only the non-LR article-level call receives.
        Me.chPrikDivDok.Text = AltIm.NajdiOpcImeMaskaCist("p-divizija") & " " & resTek.GetStrRob("od-dokument")
    End Sub

    ''' <summary>
    ''' Controls not listed here, among them txtDrugo6, txtDrugo7, txtBrend, lstGradovi and
    ''' chKFNivo, are not renamed.
    ''' </summary>
    Private Sub IminjataPostavi()

        Me.txtOrgEd.Name = "tOrgEd"
        Me.txtGOrgEd.Name = "tGOrgEd"
        Me.txtTipDok.Name = "tTipDok"
        Me.txtVlIz.Name = "tVlIz"
        Me.txtTipNal.Name = "tTipNal"
        Me.txtBrNalOd.Name = "tBrNalOd"
        Me.txtBrNalDo.Name = "tBrNalDo"
        Me.txtBrDokOd.Name = "tBrDokOd"
        Me.txtBrDokDo.Name = "tBrDokDo"
        Me.txtKomint.Name = "tKomint"
        Me.txtPrOrgEd.Name = "tPrOrgEd"
        Me.chStavki.Name = "cStavki"
        Me.chSoDanok.Name = "cSoDanok"
        Me.chArtikli.Name = "cArtikli"
        Me.chSamoFisc.Name = "cSamoFisc"
        Me.chSamoNeFisc.Name = "cSamoNeFisc"
        Me.optZbirno.Name = "oZbirno"
        Me.chPrikTez.Name = "cPrikTez"
        Me.optPoDen.Name = "oPoDen"
        Me.optPoMesec.Name = "oPoMesec"
        Me.optDetalno.Name = "oDetalno"
        Me.chFinRazl.Name = "cFinRazl"
        Me.optPoKomint.Name = "oPoKomint"
        Me.optPoGrad.Name = "oPoGrad"

        Me.txtPat.Name = "tPat"
        Me.txtArtOd.Name = "tArtOd"
        Me.txtArtDo.Name = "tArtDo"
        Me.txtDrugo1.Name = "tDrugo1"
        Me.txtDrugo2.Name = "tDrugo2"
        Me.txtDrugo3.Name = "tDrugo3"
        Me.txtDrugo4.Name = "tDrugo4"
        Me.txtDrugo5.Name = "tDrugo5"
        Me.txtKom.Name = "tKom"
        Me.txtGr.Name = "tGr"
        Me.txtPodg.Name = "tPodg"
        Me.txtNivo.Name = "tNivo"
        Me.txtSifMest.Name = "tSifMest"
        Me.txtIznosOd.Name = "tIznosOd"
        Me.txtIznosDo.Name = "tIznosDo"
        Me.optSoDDV.Name = "oSoDDV"
        Me.optPoDokCena.Name = "oPoDokCena"
        Me.chPrikPodg.Name = "cPrikPodg"
        Me.txtLok.Name = "tLok"
        Me.optPoDok.Name = "oPoDok"
        Me.optPoArt.Name = "oPoArt"
        Me.optPoDokPoArt.Name = "oPoDokPoArt"
        Me.optPoKomintArt.Name = "oPoKomintArt"
        Me.chNemaKomint.Name = "cNemaKomint"
        Me.chNemaPatnik.Name = "cNemaPatnik"
        Me.chArt.Name = "cArt"
        Me.chUsl.Name = "cUsl"

        Me.lstTipKomint.Name = "olbTipKomint"
        Me.lstPodr.Name = "olbPodr"

        Me.btnEkran.Name = "bEkran"
        Me.btnPreview.Name = "bPreview"
        Me.btnPrint.Name = "bPrint"

        Me.chDokSoRabat.Name = "cDokSoRabat"
        Me.txtRabVk.Name = "tRabVk"
        Me.chRabPlak.Name = "cRabPlak"
        Me.txtRabPlak.Name = "tRabPlak"
        Me.txtRabPlakDo.Name = "tRabPlakDo"
        Me.chRabKol.Name = "cRabKol"
        Me.txtRabKol.Name = "tRabKol"
        Me.txtRabKolDo.Name = "tRabKolDo"
        Me.chRabAkc.Name = "cRabAkc"
        Me.txtRabAkc.Name = "tRabAkc"
        Me.txtRabAkcDo.Name = "tRabAkcDo"

        Me.txtDivizija.Name = "tDivizija"
        Me.chNemaDiv.Name = "cNemaDiv"
        Me.txtOd.Name = "dtOd"
        Me.txtDo.Name = "dtDo"
        Me.txtSpremil.Name = "tSpremil"
        Me.txtPrev.Name = "tPrev"
        Me.optGrpDok.Name = "oGrpDok"
        Me.optGrpArt.Name = "oGrpArt"
        Me.optGrpKomint.Name = "oGrpKomint"
        Me.optGrpArtAkc.Name = "oGrpArtAkc"
        Me.txtKto.Name = "tKto"
        Me.txtPod1.Name = "tPod1"
        Me.txtPod2.Name = "tPod2"
        Me.txtPod3.Name = "tPod3"
        Me.txtPod4.Name = "tPod4"
        Me.txtPod5.Name = "tPod5"
        Me.txtPod6.Name = "tPod6"
        Me.txtPod7.Name = "tPod7"
        Me.txtRegion.Name = "tRegion"
        Me.optPoIspBr.Name = "oPoIspBr"
        Me.optSiteI.Name = "oSiteI"
        Me.optIspor.Name = "oIspor"
        Me.optNeIspor.Name = "oNeIspor"
        Me.chPrikTezA.Name = "cPrikTezA"
        Me.txtDatumIsporOd.Name = "dtIOd"
        Me.txtDatumIsporDo.Name = "dtIDo"
        Me.txtMasina.Name = "tMasina"

    End Sub

    ''' <summary>
    ''' Puts focus back on txtOrgEd, as DrugoLoad does at the start.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function


    ''' <summary>
    ''' Binds four entries to lstTipKomint: index 0 has an empty code, and indexes 1 to 3 follow.
    ''' IzvrsiPrikaz sends the index rather than the bound code. Reordering these Adds changes what
    ''' each entry sends, while editing the bound codes changes nothing that is sent.
    ''' </summary>
    Private Sub PopolniListi()
        Dim arrLokalVid As New ArrayList
        Me.lstTipKomint.Font = New Font(TekProm.fontTekNum, 9)

        With arrLokalVid
            .Add(New ArrListBox(resTek.GetStrRob("m-za_site"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("m-kupuvac"), "Kupuva~"))
            .Add(New ArrListBox(resTek.GetStrRob("m-dobavuvac"), "Dobavuva~"))
            .Add(New ArrListBox(resTek.GetStrRob("m-prenosnica"), "Prenosnica"))
        End With
        With Me.lstTipKomint
            .DataSource = arrLokalVid
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With


        Me.lstTipKomint.BorderStyle = BorderStyle.FixedSingle
        ' Index 0 is the entry with the empty code, so the default sends no partner-type filter.
        Me.lstTipKomint.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' Both entries carry an empty code, so only their position tells them apart. No SelectedIndex
    ''' is set here.
    ''' </summary>
    Private Sub PopolniListiPodr()
        Dim arrLokalVid As New ArrayList
        Me.lstPodr.Font = New Font(TekProm.fontTekNum, 9)

        With arrLokalVid
            .Add(New ArrListBox(resTek.GetStrRob("m-datdok"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("m-brdok"), ""))
        End With

        With Me.lstPodr
            .DataSource = arrLokalVid
            .DisplayMember = "getIme"
            .ValueMember = "getKod"

        End With

    End Sub

    Protected Overrides Function IzvrsiPredPrikaz() As Boolean
        Dim sSekretarki() As String
        ' sSekretarki is handed to DajOrgEdPrivil with the org unit, group and transfer org unit
        ' fields, then stored in SakamIzvZaOrgEd. Returning True lets the report continue.
        DajOrgEdPrivil(sSekretarki, Me.txtOrgEd.Text, Me.txtGOrgEd.Text, "", Me.txtPrOrgEd.Text, "", "")
        IzvestajotESoOrgEd = True
        SakamIzvZaOrgEd = sSekretarki
        Return True
    End Function
    ''' <summary>
    ''' Collects every filter into locals and makes one report call: AnalMatDok for non-LR document
    ''' level, and AAnalMatDok otherwise. Many controls are read whether or not the current layout
    ''' placed them.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        ' These are locals, so each run starts from their default values. Nothing carries over
        ' between runs except through the controls themselves.
        Dim DaliProdMest, DaliTipKup, DaliKFNivo, DaliSoUces, DaliArtikli, DaliSamoFisc, bFin, bPersDan As DaNe
        Dim GrupirajPoKoe As GrupirajPo
        Dim bSamoNeFisc, bNemaDiv, bNemaKom, bNemaPatnik As DaNe
        Dim bPrikTez, bPrikTezA, bSamoPoUtov, bPoAkciskiRabati, bPorIF, imamaAmb, bSoDanok As DaNe
        Dim DatOd, DatDo, DatNalOd, DatNalDo, DatIsporOd, DatIsporDo As String
        Dim Greski As Greski
        Dim GrupiraniKomintenti As String
        Dim kade As String
        Dim kade2 As String
        Dim MasterPodel As MaterUsl
        Dim unvKomint As String
        Dim Detalno, DetalnoDok As KakovReport
        Dim PomListboxCount As Integer
        Dim iPodr As String
        Dim s As String
        Dim Org2 As String
        Dim sSpremil As String
        Dim DaliPrikDatVnes As String
        Dim bRabPlak, bRabKol, bRabAkc As DaNe
        Dim RabKol, RabKolDo, RabAkc, RabAkcDo, RabPlak, RabPlakDo As Decimal
        Dim DaliStavki As DaNe = DaNe.Da

        ' Each flag here starts at Ne except DaliProdMest, and DaliStavki gets Da at its
        ' declaration. MasterPodel is assigned later, only on the paths that call AAnalMatDok.
        DaliSamoFisc = DaNe.Ne
        bSamoNeFisc = DaNe.Ne
        DaliKFNivo = DaNe.Ne
        DaliTipKup = DaNe.Ne
        DaliSoUces = DaNe.Ne
        Detalno = KakovReport.PoDokument
        DaliArtikli = DaNe.Ne
        DaliProdMest = DaNe.Da
        bNemaKom = DaNe.Ne
        bNemaPatnik = DaNe.Ne
        bNemaDiv = DaNe.Ne

        DaliPrikDatVnes = "D"
        ' Read on every run, although lstGradovi is placed only in AMD. The result goes to every
        ' report call as iPodr.
        iPodr = lstGradovi.DajCekiraniPoNovo
        ' kade2 stays "D" unless the second lstPodr entry is at the top. Only AnalMatDok receives
        ' it.
        kade2 = "D"
        bFin = DaNe.Ne

        GrupirajPoKoe = GrupirajPo.PoDokument
        bPoAkciskiRabati = DaNe.Ne

        bRabPlak = DaNe.Ne
        bRabKol = DaNe.Ne
        bRabAkc = DaNe.Ne

        bPrikTez = DaNe.Ne
        bSamoPoUtov = DaNe.Ne
        bPersDan = DaNe.Ne
        imamaAmb = DaNe.Ne
        bPrikTezA = DaNe.Ne
        ' kade stays "" unless txtIspratnica is read. Only the non-LR AAnalMatDok call passes
        ' kade; the LR call sends "" directly.
        kade = ""

        ' Which control supplies this value follows Spremil_Dokr, just as in NacrtajEkran, where
        ' only one of the two is placed.
        sSpremil = txtSpremil.Text
        If Spremil_Dokr = "S" Then
            sSpremil = txtSpremac.Text
        End If
        ' Each list gives its checked codes. pomserti below joins the four results.
        Dim TekstTipD As String = lstTipDokProd.DajCekiraniPoNovo
        Dim TekstTipDNab As String = lstTipDokNab.DajCekiraniPoNovo
        Dim TekstTipDPren As String = lstTipDokPrenosnica.DajCekiraniPoNovo()
        ' IIf is an ordinary function, so both of its arguments are evaluated. DajCekiraniPoNovo
        ' runs on lstTipDokNematerjalni even when that option is off. Only its result is then
        ' replaced by "".
        Dim TekstTipNemater As String = ObjVoStr(IIf(TekParam.DaliIzborNematejalniDok = "D", lstTipDokNematerjalni.DajCekiraniPoNovo(), ""))
        Dim DoRabat As Decimal
        Dim kakovV As VlezIzlez
        ' Site unless optIspor or optNeIspor is checked.
        Dim CSo As Sostojba = Sostojba.Site
        bPorIF = DaNe.Ne
        Dim NematPoSaaToPat As String = ""
        ' An empty code or "0" from lstObj means no filter on it.
        If Me.lstObj.SelektiranaSifra() <> "" And Me.lstObj.SelektiranaSifra() <> "0" Then
            NematPoSaaToPat = lstObj.SelektiranaSifra()
        End If


        ' chTipKup is shown only while txtPrOrgEd has a code, and only AnalMatDok receives
        ' DaliTipKup.
        If Me.chTipKup.Checked = True Then DaliTipKup = DaNe.Da
        If Me.chPrikPodg.Checked = True Then DaliSoUces = DaNe.Da
        ' Only LR sets DaliArtikli. The non-LR article-level call passes Ne.
        If sKojIzv = "LR" Then DaliArtikli = DaNe.Da
        If Me.optPoDokCena.Checked = True Then DaliProdMest = DaNe.Ne
        If Me.chPrikTez.Checked = True Then bPrikTez = DaNe.Da
        If Me.chPrikTezA.Checked = True Then bPrikTezA = DaNe.Da
        ' Both statements after Then are conditional. A run with chNemaKomint checked also blanks
        ' txtKomint, so the report never gets both.
        If Me.chNemaKomint.Checked = True Then bNemaKom = DaNe.Da : Me.txtKomint.Text = ""
        If Me.chNemaPatnik.Checked = True Then bNemaPatnik = DaNe.Da : Me.txtPat.Text = ""
        If Me.chNemaDiv.Checked = True Then bNemaDiv = DaNe.Da : Me.txtDivizija.Text = ""
        ' chDatVnes changes the flag from the default "D" to "V".
        If Me.chDatVnes.Checked = True Then DaliPrikDatVnes = "V"

        ' bFin reaches AnalMatDok only.
        If chFinRazl.Checked = True Then bFin = DaNe.Da

        If Me.chBezOdbRabat.Checked = True Then bPoAkciskiRabati = DaNe.Da

        ' The range values are read only for a checked box. An unchecked box leaves both of its
        ' bounds at 0.
        If Me.chRabPlak.Checked = True Then bRabPlak = DaNe.Da : RabPlak = ObjVoDec(Me.txtRabPlak.Text) : RabPlakDo = ObjVoDec(Me.txtRabPlakDo.Text)
        If Me.chRabKol.Checked = True Then bRabKol = DaNe.Da : RabKol = ObjVoDec(Me.txtRabKol.Text) : RabKolDo = ObjVoDec(Me.txtRabKolDo.Text)
        If Me.chRabAkc.Checked = True Then bRabAkc = DaNe.Da : RabAkc = ObjVoDec(Me.txtRabAkc.Text) : RabAkcDo = ObjVoDec(Me.txtRabAkcDo.Text)

        ' PrikVredn is a field, but it is reassigned here on every run, so nothing carries over
        ' from a previous run.
        If TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) = "N" Then
            PrikVredn = DaNe.Ne
        Else : PrikVredn = DaNe.Da
        End If

        If sKojIzv = "LR" Then
            ' In LR, an unchecked chDokSoRabat turns PrikVredn off whatever the privilege. Only
            ' the checked case reads txtRabVk into DoRabat; otherwise DoRabat stays 0.
            If Not Me.chDokSoRabat.Checked Then PrikVredn = DaNe.Ne Else DoRabat = ObjVoDec(txtRabVk.Text)

        End If
        ' Document-level output. Any state other than the five listed options, optPoMesec
        ' included, ends in PoMesec.
        If Me.chArtikli.CheckState = 0 Then

            If Me.optZbirno.Checked = True Then
                DetalnoDok = KakovReport.Zbiren
            ElseIf Me.optDetalno.Checked = True Then
                DetalnoDok = KakovReport.Detalen
            ElseIf Me.optPoDen.Checked = True Then
                DetalnoDok = KakovReport.PoDen
            ElseIf Me.optPoKomint.Checked = True Then
                DetalnoDok = KakovReport.PoKomintent
            ElseIf Me.optPoGrad.Checked = True Then
                DetalnoDok = KakovReport.PoGrad
            Else
                DetalnoDok = KakovReport.PoMesec
            End If
        Else
            DetalnoDok = KakovReport.PoArtikl

            ' With exactly one of chArt and chUsl checked, the filter uses that one. Both checked
            ' or both unchecked give Site, so clearing both does not select nothing.
            If Me.chArt.CheckState = 1 And Me.chUsl.CheckState = 0 Then
                MasterPodel = MaterUsl.Materijali
            ElseIf Me.chArt.CheckState = 0 And Me.chUsl.CheckState = 1 Then
                MasterPodel = MaterUsl.Uslugi
            Else : MasterPodel = MaterUsl.Site
            End If

        End If
        ' chArtikli is hidden in LR, so MasterPodel is recomputed here whatever its state.
        If sKojIzv = "LR" Then
            If Me.chArt.Checked = True AndAlso Me.chUsl.Checked = False Then
                MasterPodel = MaterUsl.Materijali
            ElseIf Me.chArt.Checked = False AndAlso Me.chUsl.Checked = True Then
                MasterPodel = MaterUsl.Uslugi
            Else : MasterPodel = MaterUsl.Site
            End If

        End If

        If Me.chStavki.Checked = False Then DaliStavki = DaNe.Ne
        If Me.chSoDanok.CheckState = 1 Then bSoDanok = DaNe.Da Else bSoDanok = DaNe.Ne
        ' These comparisons are exact. With any other text, including an empty field, kakovV keeps
        ' the default value of the VlezIzlez type.
        If txtVlIz.Text = "V" Then
            kakovV = VlezIzlez.Vlez
        ElseIf txtVlIz.Text = "I" Then
            kakovV = VlezIzlez.Izlez
        ElseIf txtVlIz.Text = "S" Then
            kakovV = VlezIzlez.Site
        End If

        ' On a single-line If, every statement after Then is conditional, including those after a
        ' colon. When an "all" box is checked, both bounds stay Nothing and no range is passed.
        If chSite.CheckState = 0 Then DatOd = Convert.ToString(txtOd.Value) : DatDo = Convert.ToString(txtDo.Value)
        If chSite1.CheckState = 0 Then DatNalOd = Convert.ToString(txtDatNalOd.Value) : DatNalDo = Convert.ToString(txtDatNalDo.Value)
        If chSite2.CheckState = 0 Then DatIsporOd = Convert.ToString(txtDatumIsporOd.Value) : DatIsporDo = Convert.ToString(txtDatumIsporDo.Value)

        ' The partner-type code comes from TopIndex, not from the bound getKod values. Position 0
        ' gives "" (no filter), 4 gives "9", and any other position gives its own index, e.g. 2
        ' gives "2". The item order in PopolniListi has to match these codes.
        PomListboxCount = lstTipKomint.TopIndex
        lstTipKomint.SetSelected(PomListboxCount, True)
        If lstTipKomint.TopIndex = 0 Then
            unvKomint = ""
        ElseIf lstTipKomint.TopIndex = 4 Then
            unvKomint = "9"
        Else : unvKomint = Convert.ToString(lstTipKomint.TopIndex)
        End If


        ' The org unit wins over the group. With only a group, the group is expanded to its org
        ' units and Org2 gets its code plus the label text. If Podigni fails, GrupiraniKomintenti
        ' stays Nothing. With both fields blank, s, GrupiraniKomintenti and Org2 all stay Nothing.
        If Me.txtOrgEd.Text.Trim <> "" Then
            s = Me.txtOrgEd.Text.Trim : GrupiraniKomintenti = "" : Org2 = ""
        ElseIf Me.txtGOrgEd.Text.Trim <> "" And Me.txtOrgEd.Text.Trim = "" Then
            With New BazaGrOrg
                If .Podigni(Me.txtGOrgEd.Text, PodigniOpcii.Postoecki, Greski) = True Then GrupiraniKomintenti = .DajNizaOrgEd()
            End With
            ' Org2 is built whether or not Podigni succeeded. For example, group code "G1" with
            ' label text "Main" gives "G1 Main".
            Org2 = Me.txtGOrgEd.Text.Trim & " " & Me.lblGImeOrgEd.Text.Trim : s = ""
        End If
        If Me.chSamoFisc.Checked = True Then DaliSamoFisc = DaNe.Da
        If Me.chSamoNeFisc.Checked = True Then bSamoNeFisc = DaNe.Da
        If SamoIzlZaUtov = "D" Then bSamoPoUtov = DaNe.Da

        ' chPrikPersDan is shown only for "V" at document level, so bPersDan is Da only there.
        ' Only AnalMatDok receives it.
        If Me.chPrikPersDan.Checked = True Then bPersDan = DaNe.Da
        If Me.chKFNivo.CheckState = 1 Then DaliKFNivo = DaNe.Da

        ' The second entry of lstPodr changes kade2 from the default "D" to "B". The choice is
        ' read from TopIndex.
        If Me.lstPodr.TopIndex = 1 Then kade2 = "B"
        ' With none of these four options checked, Detalno keeps its default of PoDokument.
        If Me.optPoArt.Checked = True Then
            Detalno = KakovReport.PoArtikl
        ElseIf Me.optPoDokPoArt.Checked = True Then
            Detalno = KakovReport.Detalen
        ElseIf Me.optPoKomintArt.Checked = True Then
            Detalno = KakovReport.PoKomintent
        ElseIf Me.optPoIspBr.Checked = True Then
            Detalno = KakovReport.PoNalog
        End If
        ' optGrpArtAkc maps to GrupirajPo.PoKasa. With none of the three checked, the grouping
        ' stays PoDokument.
        If Me.optGrpArt.Checked = True Then
            GrupirajPoKoe = GrupirajPo.PoArtkl
        ElseIf Me.optGrpKomint.Checked = True Then
            GrupirajPoKoe = GrupirajPo.PoKomint
        ElseIf Me.optGrpArtAkc.Checked = True Then
            GrupirajPoKoe = GrupirajPo.PoKasa
        End If
        ' Outside LR, leaving article level unchecks chAmbPoDok, so imamaAmb is Da only at article
        ' level.
        If Me.chAmbPoDok.Checked = True Then imamaAmb = DaNe.Da
        ' txtIspratnica is passed as kade only with DaliPelveLin on and txtVlIz set to "V";
        ' otherwise kade stays "".
        If TekParam.DaliPelveLin = "D" AndAlso txtVlIz.Text = "V" Then kade = Me.txtIspratnica.Text.Trim
        ' Joins the checked codes of the four type lists and skips the empty ones. For example,
        ' "A" from lstTipDokProd, "" from lstTipDokNab, "B" from lstTipDokPrenosnica and "" from
        ' the last list give "A,B,", and then "A,B".
        Dim pomserti As String = ""
        If TekstTipD <> "" Then pomserti = TekstTipD & ","
        If TekstTipDNab <> "" Then pomserti = pomserti & TekstTipDNab & ","
        If TekstTipDPren <> "" Then pomserti = pomserti & TekstTipDPren & ","
        If TekstTipNemater <> "" Then pomserti = pomserti & TekstTipNemater
        ' Only the single trailing comma is removed. With nothing checked, pomserti stays "".
        If pomserti.EndsWith(",") Then
            Dim Dolzina As Integer = pomserti.Length
            pomserti = pomserti.Remove(Dolzina - 1, 1)
        End If

        TekstTipD = pomserti
        If Me.optIspor.Checked = True Then
            CSo = Sostojba.Isporacani
        ElseIf Me.optNeIspor.Checked = True Then
            CSo = Sostojba.NeIsporacani
        End If
        If Me.chPrikDivDok.Checked Then bPorIF = DaNe.Da

        ' LR always calls AAnalMatDok with its discount arguments. Other variants call AnalMatDok
        ' when chArtikli is unchecked and AAnalMatDok when it is checked.
        If sKojIzv <> "LR" Then
            ' This branch uses DetalnoDok. Detalno, MasterPodel and GrupirajPoKoe matter only for
            ' the AAnalMatDok calls.
            If Me.chArtikli.CheckState = 0 Then

                ' Receives only txtDrugo1 to txtDrugo5. It passes txtSifMest, txtIznosOd,
                ' txtIznosDo and the txtDrugo and txtPod texts untrimmed, while most codes are
                ' trimmed.
                IzvMater.AnalMatDok(KadeIzv, txtTipNal.Text.Trim, txtTipDok.Text.Trim, s, txtPrOrgEd.Text.Trim, _
                  txtBrNalOd.Text.Trim, txtBrNalDo.Text.Trim, txtBrDokOd.Text.Trim, txtBrDokDo.Text.Trim, _
                  DatOd, DatDo, DatNalOd, DatNalDo, txtKomint.Text.Trim, kakovV, DetalnoDok, _
                  DaliStavki, bSoDanok, unvKomint, _
                  GrupiraniKomintenti, Org2, DaliSamoFisc, bSamoNeFisc, txtNivo.Text.Trim, _
                  DaliKFNivo, DaliTipKup, txtPat.Text.Trim, DaliSoUces, txtSifMest.Text, _
                  txtIznosOd.Text, txtIznosDo.Text, DaliProdMest, txtDrugo1.Text, txtDrugo2.Text, _
                  txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, bNemaKom, bNemaPatnik, txtOperator.Text, _
                  DaliPrikDatVnes, NematPoSaaToPat, iPodr, kade2, bFin, _
                  bPoAkciskiRabati, txtDivizija.Text, bNemaDiv, sSpremil, txtPrev.Text, _
                  bPrikTez, bPersDan, txtPod1.Text, txtPod2.Text, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtPod6.Text, txtPod7.Text, _
                  txtDogBr.Text.Trim, txtRegion.Text, pomserti, CSo, txtMasina.Text.Trim, DatIsporOd, DatIsporDo)

            Else


                ' The discount tab exists only in LR, so here the three discount flags are Ne and
                ' all seven amounts are 0.
                IzvMater.AAnalMatDok(KadeIzv, txtTipNal.Text.Trim, txtTipDok.Text.Trim, s, txtPrOrgEd.Text.Trim, _
                 txtBrNalOd.Text.Trim, txtBrNalDo.Text.Trim, txtBrDokOd.Text.Trim, txtBrDokDo.Text.Trim, _
                 DatOd, DatDo, DatNalOd, DatNalDo, txtKomint.Text.Trim, kakovV, DaliStavki, bSoDanok, unvKomint, _
                 txtArtOd.Text.Trim, txtArtDo.Text.Trim, txtKom.Text.Trim, txtGr.Text.Trim, txtPodg.Text.Trim, _
                 txtLok.Text.Trim, MasterPodel, GrupiraniKomintenti, Org2, DaliSamoFisc, txtNivo.Text.Trim, _
                 DaliKFNivo, txtPat.Text.Trim, DaliSoUces, Detalno, txtSifMest.Text, DaliArtikli, _
                 txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, _
                 txtDrugo6.Text, txtDrugo7.Text, bNemaKom, bNemaPatnik, txtOperator.Text, NematPoSaaToPat, _
                 DaliPrikDatVnes, iPodr, PrikVredn, sSpremil, txtPrev.Text, _
                 GrupirajPoKoe, DaNe.Ne, DaNe.Ne, DaNe.Ne, 0, 0, 0, 0, 0, 0, 0, bSamoPoUtov, txtKto.Text, _
                txtPod1.Text, txtPod2.Text, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtPod6.Text, txtPod7.Text, txtBrend.Text, _
                imamaAmb, txtDogBr.Text.Trim, txtRegion.Text, kade, pomserti, bNemaDiv, _
                txtDivizija.Text, CSo, DaNe.Nisto, bPrikTezA, DatIsporOd, DatIsporDo, txtMasina.Text.Trim, "", bPorIF)
            End If
        Else
            ' chRazbij is placed only in LR, so this is the only place its state is read.
            Dim bRazb As DaNe = DaNe.Ne
            If chRazbij.CheckState = 1 Then bRazb = DaNe.Da
            ' txtOperator, txtSpremil, txtSpremac, txtPrev, txtIspratnica, chNemaKomint and
            ' chNemaPatnik are placed only in the AMD layout. LR therefore passes "" and DaNe.Ne
            ' in their places.
            IzvMater.AAnalMatDok(KadeIzv, txtTipNal.Text.Trim, txtTipDok.Text.Trim, s, txtPrOrgEd.Text.Trim, _
              txtBrNalOd.Text.Trim, txtBrNalDo.Text.Trim, txtBrDokOd.Text.Trim, txtBrDokDo.Text.Trim, _
              DatOd, DatDo, DatNalOd, DatNalDo, txtKomint.Text.Trim, kakovV, DaliStavki, bSoDanok, unvKomint, _
              txtArtOd.Text.Trim, txtArtDo.Text.Trim, txtKom.Text.Trim, txtGr.Text.Trim, txtPodg.Text.Trim, _
              txtLok.Text.Trim, MasterPodel, GrupiraniKomintenti, Org2, DaliSamoFisc, txtNivo.Text.Trim, _
              DaliKFNivo, txtPat.Text.Trim, DaliSoUces, Detalno, txtSifMest.Text, DaliArtikli, _
              txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, _
              txtDrugo6.Text, txtDrugo7.Text, DaNe.Ne, DaNe.Ne, "", NematPoSaaToPat, _
              DaliPrikDatVnes, iPodr, PrikVredn, "", "", _
              GrupirajPoKoe, bRabPlak, bRabKol, bRabAkc, DoRabat, RabPlak, RabKol, RabAkc, RabPlakDo, RabKolDo, RabAkcDo, DaNe.Ne, txtKto.Text, _
              txtPod1.Text, txtPod2.Text, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtPod6.Text, txtPod7.Text, txtBrend.Text, _
              imamaAmb, txtDogBr.Text.Trim, txtRegion.Text, "", pomserti, bNemaDiv, _
              txtDivizija.Text, CSo, bRazb, DaNe.Ne, DatIsporOd, DatIsporDo, txtMasina.Text.Trim, "", DaNe.Ne)

        End If
    End Sub


    ''' <summary>
    ''' Any change to either bound, whether typed or set in code, unchecks chSite, so IzvrsiPrikaz
    ''' sends the range. Checking chSite again drops the range without touching the dates.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        Me.chSite.CheckState = 0
    End Sub

    Private Sub txtDatNalOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalOd.ValueChanged, txtDatNalDo.ValueChanged
        Me.chSite1.CheckState = 0
    End Sub
    Private Sub txtDatumIsporOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatumIsporOd.ValueChanged, txtDatumIsporDo.ValueChanged
        Me.chSite2.CheckState = 0
    End Sub
    ''' <summary>
    ''' Switches between document level and article level. Each branch checks a default option in
    ''' the group it shows. lstPodr is offered only at document level, and the txtKto fields only at
    ''' article level.
    ''' </summary>
    Private Sub chArtikli_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chArtikli.CheckStateChanged
        If Me.chArtikli.CheckState = 0 Then

            Me.MojTabPodelba.Visible = False
            Me.grboxPodArt.Visible = False
        Else : Me.MojTabPodelba.Visible = True
            Me.grboxPodArt.Visible = True
        End If

        If Me.chArtikli.CheckState = 0 Then
            Me.grboxPoArtikli.Visible = False
            Me.grboxOpcii.Visible = True
            ' Checking optDetalno also raises optDetalno_CheckedChanged, which shows lstPodr just
            ' as the next lines do.
            Me.optDetalno.Checked = True
            Me.grboxOpt.Visible = False
            lstPodr.Visible = True
            lblPodr.Visible = True

            If sKojIzv <> "LR" Then
                ' Unchecking raises chAmbPoDok_CheckedChanged. That handler does nothing here,
                ' because chArtikli is already unchecked and the article groups were hidden above.
                Me.chAmbPoDok.Checked = False
                If AmbalPoDok = "D" Then Me.chAmbPoDok.Visible = False : Me.lblAmbPoDok.Visible = False
            End If

            Me.lblKto.Visible = False
            Me.txtKto.Visible = False
            Me.lblImeKto.Visible = False
        Else
            Me.grboxPoArtikli.Visible = True
            Me.grboxOpcii.Visible = False
            Me.grboxOpt.Visible = True
            Me.optPoDok.Checked = True
            lstPodr.Visible = False
            lblPodr.Visible = False
            ' Shown only where the parameter placed it. Choosing optPoKomintArt hides it again.
            If sKojIzv <> "LR" AndAlso AmbalPoDok = "D" Then
                Me.chAmbPoDok.Visible = True
                Me.lblAmbPoDok.Visible = True
            End If

            Me.lblKto.Visible = True
            Me.txtKto.Visible = True
            Me.lblImeKto.Visible = True
        End If

        ' Same rule as in txtVlIz_Validated. Leaving article level also blanks txtIspratnica and
        ' moves the selection from optPoIspBr to optPoArt.
        If TekParam.DaliPelveLin = "D" AndAlso txtVlIz.Text = "V" Then
            If chArtikli.Checked = True Then
                Me.lblIspratnica.Visible = True
                Me.txtIspratnica.Visible = True
                Me.optPoIspBr.Visible = True
            Else
                Me.lblIspratnica.Visible = False
                Me.txtIspratnica.Text = ""
                Me.txtIspratnica.Visible = False
                Me.optPoArt.Checked = True
                Me.optPoIspBr.Visible = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' The org unit and the group are exclusive: filling one clears the other.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If Me.txtGOrgEd.Text.Trim <> "" Then
            Me.txtOrgEd.Text = ""
        End If
    End Sub
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If Me.txtOrgEd.Text.Trim <> "" Then
            Me.txtGOrgEd.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' chKFNivo only applies together with txtNivo. Emptying the code also unchecks the box, so a
    ''' hidden box is never sent checked.
    ''' </summary>
    Private Sub txtNivo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNivo.Validated
        If Me.txtNivo.Text.Trim <> "" Then
            Me.chKFNivo.Visible = True
        Else
            Me.chKFNivo.CheckState = 0
            Me.chKFNivo.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' The same show-or-clear rule for any text box and check box pair.
    ''' </summary>
    Private Function Proveri(ByVal txt As System.Windows.Forms.TextBox, ByVal ch As OpstCheckBox) As String
        If txt.Text.Trim <> "" Then
            ch.Visible = True
        Else
            ch.CheckState = 0
            ch.Visible = False
        End If
    End Function
    ''' <summary>
    ''' chTipKup is offered only while a transfer org unit is entered. Emptying that code also
    ''' unchecks it.
    ''' </summary>
    Private Sub txtPrOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPrOrgEd.Validated
        Proveri(Me.txtPrOrgEd, Me.chTipKup)
    End Sub
    Private Sub chNemaKomint_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chNemaKomint.Validated
        ' Setting txtKomint.Text here does not raise txtKomint_Validated, so lstObj keeps the
        ' items loaded for the earlier code.
        If Me.chNemaKomint.Checked = True Then
            Me.txtKomint.Text = ""
        End If

    End Sub
    Private Sub chNemaPatnik_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chNemaPatnik.Validated
        If Me.chNemaPatnik.Checked = True Then
            Me.txtPat.Text = ""
        End If

    End Sub
    Private Sub chNemaDiv_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chNemaDiv.Validated
        If Me.chNemaDiv.Checked = True Then
            Me.txtDivizija.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' lstObj is cleared and refilled only when the partner code has changed since the last fill.
    ''' An empty code leaves the list empty.
    ''' </summary>
    Private Sub txtKomint_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKomint.Validated
        Dim PrevziKodKomint As String
        ' Any code unchecks chNemaKomint, the reverse of chNemaKomint_Validated. The untrimmed
        ' text is tested, so an entry of only spaces also unchecks it.
        If Me.txtKomint.Text <> "" Then Me.chNemaKomint.Checked = False
        PrevziKodKomint = txtKomint.Text.Trim
        ' bBeseKom starts as Nothing, which VB string comparison treats as "", so leaving an empty
        ' field the first time does nothing. Entering "100" then differs, so lstObj is cleared and
        ' refilled for 100. Leaving the field again with "100" skips the reload.
        If bBeseKom <> PrevziKodKomint Then
            lstObj.BrisiCelaLista()

            If PrevziKodKomint <> "" Then UnvKomObj.KomObjZemi(PrevziKodKomint, lstObj)
            bBeseKom = txtKomint.Text.Trim
        End If
    End Sub
    Private Sub txtPatnik_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPat.Validated
        ' Mirror of the partner rule: any text unchecks chNemaPatnik.
        If Me.txtPat.Text <> "" Then Me.chNemaPatnik.Checked = False
    End Sub
    ''' <summary>
    ''' lstPodr is offered for optDetalno, optPoMesec and optPoKomint, and hidden for optZbirno and
    ''' optPoDen.
    ''' </summary>
    Private Sub optDetalno_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optDetalno.CheckedChanged
        ' optPoGrad has no handler here, so choosing it leaves lstPodr as the previously checked
        ' option set it.
        If Me.optDetalno.Checked = True Then
            lstPodr.Visible = True
            lblPodr.Visible = True
        End If
    End Sub
    Private Sub optPoMesec_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPoMesec.CheckedChanged
        If Me.optPoMesec.Checked = True Then
            lstPodr.Visible = True
            lblPodr.Visible = True
        End If
    End Sub
    Private Sub optPoKomint_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPoKomint.CheckedChanged
        If Me.optPoKomint.Checked = True Then
            lstPodr.Visible = True
            lblPodr.Visible = True
        End If
    End Sub
    Private Sub optZbirno_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optZbirno.CheckedChanged
        If Me.optZbirno.Checked = True Then
            lstPodr.Visible = False
            lblPodr.Visible = False
        End If
    End Sub
    Private Sub optPoDen_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPoDen.CheckedChanged
        If Me.optPoDen.Checked = True Then
            lstPodr.Visible = False
            lblPodr.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' The three range filters and the chDokSoRabat threshold are exclusive. Checking any range box
    ''' clears the threshold.
    ''' </summary>
    Private Sub chRabPlak_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chRabPlak.CheckedChanged, chRabKol.CheckedChanged, chRabAkc.CheckedChanged
        ' Unchecking chDokSoRabat here raises chDokSoRabat_CheckedChanged, which acts only when
        ' that box becomes checked.
        If Me.chRabPlak.Checked = True OrElse Me.chRabKol.Checked = True OrElse Me.chRabAkc.Checked = True Then Me.chDokSoRabat.Checked = False : Me.txtRabVk.Text = ""
    End Sub

    ''' <summary>
    ''' The reverse of the rule above. Unchecking each range box here also raises that handler.
    ''' </summary>
    Private Sub chDokSoRabat_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chDokSoRabat.CheckedChanged
        ' The range texts are blanked, not set to "0". They are read only after their box is
        ' checked again.
        If Me.chDokSoRabat.Checked = True Then
            Me.chRabPlak.Checked = False : Me.txtRabPlak.Text = ""
            Me.txtRabPlakDo.Text = ""
            Me.chRabKol.Checked = False : Me.txtRabKol.Text = ""
            Me.txtRabKolDo.Text = ""
            Me.chRabAkc.Checked = False : Me.txtRabAkc.Text = ""
            Me.txtRabAkcDo.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' A checked range starts as a single value. Entering 5 sets the upper bound to 5 as well, and
    ''' it can then be raised.
    ''' </summary>
    Private Sub txtRabPlak_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRabPlak.Validated
        If Me.chRabPlak.Checked = True Then
            txtRabPlakDo.Text = txtRabPlak.Text
        End If
    End Sub

    ''' <summary>
    ''' Same copy rule as txtRabPlak_Validated, for the quantity range.
    ''' </summary>
    Private Sub txtRabKol_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRabKol.Validated
        If Me.chRabKol.Checked = True Then
            Me.txtRabKolDo.Text = Me.txtRabKol.Text
        End If
    End Sub
    Private Sub txtRabAkc_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRabAkc.Validated
        If Me.chRabAkc.Checked = True Then
            Me.txtRabAkcDo.Text = Me.txtRabAkc.Text
        End If
    End Sub


    ''' <summary>
    ''' "V" disables lstTipDokProd and "I" disables lstTipDokNab. Each list is cleared first so no
    ''' hidden codes are sent. "S" enables both. chPrikPersDan is offered only for "V" with
    ''' chArtikli unchecked.
    ''' </summary>
    Private Sub txtVlIz_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVlIz.Validated
        ' Only this handler shows or hides chPrikPersDan; the chArtikli handler leaves it as it
        ' is.
        If Me.txtVlIz.Text = "V" AndAlso Me.chArtikli.Checked = False Then
            Me.chPrikPersDan.Visible = True
        Else
            Me.chPrikPersDan.Checked = False
            Me.chPrikPersDan.Visible = False
        End If

        ' For "V" at document level, optPoArt is checked before optPoIspBr is hidden. IzvrsiPrikaz
        ' therefore never maps a hidden option to PoNalog.
        If TekParam.DaliPelveLin = "D" AndAlso Me.txtVlIz.Text = "V" Then
            If Me.chArtikli.Checked = True Then
                Me.lblIspratnica.Visible = True
                Me.txtIspratnica.Visible = True
                Me.optPoIspBr.Visible = True
            Else
                Me.lblIspratnica.Visible = False
                Me.txtIspratnica.Text = ""
                Me.txtIspratnica.Visible = False
                Me.optPoArt.Checked = True
                Me.optPoIspBr.Visible = False
            End If
        End If
        ' Any text other than "V" or "I", including an empty field, enables both lists again but
        ' does not restore codes cleared earlier.
        If Me.txtVlIz.Text = "V" Then
            Me.lstTipDokProd.Decekiraj()
            Me.lstTipDokProd.Enabled = False
            Me.lstTipDokNab.Enabled = True

        ElseIf Me.txtVlIz.Text = "I" Then
            Me.lstTipDokNab.Decekiraj()
            Me.lstTipDokNab.Enabled = False
            Me.lstTipDokProd.Enabled = True
        Else
            Me.lstTipDokNab.Enabled = True
            Me.lstTipDokProd.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' chPrikTez and chPrikPersDan are exclusive.
    ''' </summary>
    Private Sub chPrikTez_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPrikTez.CheckedChanged
        ' Unchecking chPrikPersDan raises its handler, which acts only on a check, so the two
        ' handlers do not loop.
        If Me.chPrikTez.Checked Then
            chPrikPersDan.Checked = False
        End If
    End Sub

    Private Sub chPrikPersDan_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPrikPersDan.CheckedChanged
        If Me.chPrikPersDan.Checked Then
            chPrikTez.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Checking chAmbPoDok blanks txtArtOd, txtArtDo, txtKom, txtGr, txtPodg, txtLok, txtBrend and
    ''' txtDrugo1 to txtDrugo5. It also checks both chArt and chUsl, which gives MaterUsl.Site.
    ''' </summary>
    Private Sub chAmbPoDok_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chAmbPoDok.CheckedChanged
        ' The article groups stay hidden while this box is checked, so the blanked fields cannot
        ' be refilled until it is unchecked.
        If Me.chAmbPoDok.Checked = True Then
            Me.txtArtOd.Text = ""
            Me.txtArtDo.Text = ""
            Me.txtKom.Text = ""
            Me.txtGr.Text = ""
            Me.txtPodg.Text = ""
            Me.txtLok.Text = ""
            Me.txtBrend.Text = ""
            Me.chArt.Checked = True
            Me.chUsl.Checked = True
            Me.grboxPoArtikli.Visible = False

            Me.txtDrugo1.Text = ""
            Me.txtDrugo2.Text = ""
            Me.txtDrugo3.Text = ""
            Me.txtDrugo4.Text = ""
            Me.txtDrugo5.Text = ""
            Me.grboxPodArt.Visible = False
        ElseIf Me.chArtikli.CheckState <> 0 Then
            Me.grboxPoArtikli.Visible = True
            Me.grboxPodArt.Visible = True

        End If
    End Sub

    ''' <summary>
    ''' optPoKomintArt excludes chAmbPoDok and chPrikTezA, so both are unchecked and hidden.
    ''' </summary>
    Private Sub optPoKomintArt_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPoKomintArt.CheckedChanged
        If optPoKomintArt.Checked Then
            If AmbalPoDok = "D" Then
                chAmbPoDok.Checked = False
                chAmbPoDok.Visible = False
                lblAmbPoDok.Visible = False
            End If
        Else
            If AmbalPoDok = "D" Then
                chAmbPoDok.Visible = True
                lblAmbPoDok.Visible = True

            End If
        End If
        ' Leaving optPoKomintArt shows chPrikTezA again but leaves it unchecked.
        If optPoKomintArt.Checked Then
            chPrikTezA.Checked = False
            chPrikTezA.Visible = False
        Else
            chPrikTezA.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' txtTipDok and the checked type lists are exclusive. A code clears every list, and checking
    ''' any list clears the code.
    ''' </summary>
    Private Sub txtTipDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipDok.Validated
        ' The untrimmed text is tested, so even spaces clear the lists.
        If Me.txtTipDok.Text <> "" Then
            Me.lstTipDokProd.Decekiraj()
            Me.lstTipDokNab.Decekiraj()
            Me.lstTipDokPrenosnica.Decekiraj()
            ' The non-material list is cleared only when DaliIzborNematejalniDok placed and filled
            ' it.
            If TekParam.DaliIzborNematejalniDok = "D" Then Me.lstTipDokNematerjalni.Decekiraj()
        End If
    End Sub
    Private Sub lstTipDokProd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTipDokProd.Validated
        ' Runs when focus leaves the list. Any checked code blanks txtTipDok.
        If Me.lstTipDokProd.DaliECekirano = True Then
            Me.txtTipDok.Text = ""
        End If
    End Sub
    Private Sub lstTipDokNab_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTipDokNab.Validated
        If Me.lstTipDokNab.DaliECekirano = True Then
            Me.txtTipDok.Text = ""
        End If
    End Sub
    Private Sub lstTipDokPrenosnica_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTipDokPrenosnica.Validated
        If Me.lstTipDokPrenosnica.DaliECekirano = True Then
            Me.txtTipDok.Text = ""
        End If
    End Sub
    Private Sub lstTipDokNematerjalni_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTipDokNematerjalni.Validated
        If Me.lstTipDokNematerjalni.DaliECekirano = True Then
            Me.txtTipDok.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' The txtDrugo tab is shown only when grouping by article.
    ''' </summary>
    Private Sub optGrpArt_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optGrpArt.CheckedChanged
        ' Also fires when optGrpArt loses its check, which hides the tab again.
        If optGrpArt.Checked = True Then
            Me.MojTabPodelba.Visible = True
            Me.grboxPodArt.Visible = True
        Else
            Me.MojTabPodelba.Visible = False
            Me.grboxPodArt.Visible = False
        End If
    End Sub


    ''' <summary>
    ''' Assigns a privilege filter to each field before RazresiPrivil applies them to the form.
    ''' </summary>
    Private Sub PostaviPrivFilt()
        ' Only txtDrugo1 to txtDrugo5 get filter names; txtDrugo6 and txtDrugo7 get none here.
        txtDrugo1.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt1
        txtDrugo2.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt2
        txtDrugo3.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt3
        txtDrugo4.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt4
        txtDrugo5.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt5

        txtPod1.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup1
        txtPod2.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup2
        txtPod3.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup3
        txtPod4.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup4
        txtPod5.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup5
        txtPod6.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup6
        txtPod7.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup7

        txtKom.PrivFiltIme = PrivFilt.IminjaPrivil.Kto

        ' A new PrivFilt is created on each call. DrugoLoad calls this once, after
        ' IminjataPostavi.
        cPrivFilt = New PrivFilt()
        cPrivFilt.RazresiPrivil(Me, AktMoznost)
    End Sub

    ''' <summary>
    ''' Must be set before the form is drawn.
    ''' </summary>
    Public Property KojIzv() As String
        Get
            KojIzv = sKojIzv
        End Get

        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

    ''' <summary>
    ''' Twelve keys for the base's left menu. The empty entries sit between groups of keys.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", "a-ispfakt", "a-kalk", "", "a-anal_devfakt", "a-anal_devkalk", "a-anal_naracki", "", "a-kartart", "h-F8p", "h-F11", "h-F12"}
    End Function

End Class
