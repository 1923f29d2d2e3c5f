' Declares the fields of an options form derived from PodgOpst, along with its constructor and
' three overrides. Field initializers build every label, lookup box, check box, radio button, date
' box, number box and group box, and copy settings out of TekParam and Zemi. Lookup boxes are
' handed their name label and, in some cases, the shared GreskaProv, so the order of the
' declarations matters. The constructor calls the base constructor, runs InitializeComponent once
' all of these fields exist, and then sets bSmIti from the ItiDali parameter, which may also widen
' KonfSirinaForma. ImeInterno builds a name from ImeNaUserot and sKojIzv on each call, while
' PregledKadeDef returns a fixed value.
Imports WTrgP.ModulPodgotovki.RutKonverzija
Imports WTrgP.modPrv
Imports WTrgP.modFunkcii.FunkcDBVrednosti
Imports WTrgP.PodgotovkiPregled
Imports WTrgP.Zajednicki

Partial Public Class PodgZalPoOE
    Inherits PodgOpst

#Region " Windows Form Designer generated code "
    ''' <summary>
    ''' Declared before every field that receives it. Field initializers run in declaration order,
    ''' so moving this below txtOrgEd, txtDrugo1 to txtDrugo5, txtKolkuMesta or txtDivizija would
    ''' hand those controls Nothing instead of this shared provider. All of them report through this
    ''' one ErrorProvider.
    ''' </summary>
    Private GreskaProv As New ErrorProvider

    ''' <summary>
    ''' Because these are WithEvents, Handles clauses follow whatever object the field holds.
    ''' Assigning a new tab page detaches the handlers from the old one and attaches them to the new
    ''' one. They are created with blank captions before InitializeComponent runs.
    ''' </summary>
    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    ''' <summary>
    ''' The remaining tab pages are built the same way as MojTabOsnoven, each with the same blank
    ''' caption and TipoviEkrani.Podg, so all five start out alike until InitializeComponent or
    ''' later code sets them apart.
    ''' </summary>
    Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabParalBaza As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPodelba As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabProd As New OpstEdenTabPage("", TipoviEkrani.Podg)

    ''' <summary>
    ''' These settings are read once, when the form instance is built. A parameter changed while the
    ''' screen is open is not seen until a new instance is created. Only some values are trimmed:
    ''' TekZalPoslNabC, DaliAvto, SerBrIzv, TekZalPrikProd and TekZalTovList keep any surrounding
    ''' spaces.
    ''' </summary>
    Private StoricMaxSifArt As String = TekParam.StoricMaxSifArt.Trim
    ''' <summary>
    ''' Trimmed like StoricMaxSifArt, so comparisons against KojaFirma ignore leading or trailing
    ''' spaces in the stored parameter.
    ''' </summary>
    Private KojaFirma As String = TekParam.KojaFirma.Trim
    Private TekZalPoslNabC As String = TekParam.ZemiStr("TekzalPoslNabC")
    Private UCeniFix As String = TekParam.ZemiStr("Usl_Ceni_Fix_Map").Trim
    ''' <summary>
    ''' Unlike its neighbours, this value comes from Zemi rather than TekParam, but it is still read
    ''' only once, when the instance is built.
    ''' </summary>
    Private sPrikVredn As String = Zemi.PrikVredn
    ''' <summary>
    ''' Read with ZemiInt instead of ZemiStr, so it is held as an Integer, and no trimming step
    ''' applies to it.
    ''' </summary>
    Private KomintKontoKolku As Integer = TekParam.ZemiInt("Komint_Kto_Kolku")

    Private lblOrgEd As New System.Windows.Forms.Label
    Private lblImeOrgEd As New System.Windows.Forms.Label
    ''' <summary>
    ''' The name label is declared on the line above and passed in here. Every TugaSifra below
    ''' follows the same order, because a label declared after its control would still be Nothing
    ''' when the control is built.
    ''' </summary>
    Private WithEvents txtOrgEd As New WTrgP.TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    ''' <summary>
    ''' The caption label comes first and the name label second, the same pairing used for txtOrgEd
    ''' just above.
    ''' </summary>
    Private lblGOrgEd As New System.Windows.Forms.Label
    Private lblGImeOrgEd As New System.Windows.Forms.Label
    ''' <summary>
    ''' This lookup uses a different argument shape from txtOrgEd: True sits where txtOrgEd passes
    ''' GreskaProv, and the fifth argument is Nothing, so this box is not given the shared provider.
    ''' </summary>
    Private WithEvents txtGOrgEd As New WTrgP.TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblLstOE As New System.Windows.Forms.Label
    ''' <summary>
    ''' This is a checked list box, so several entries can be ticked at once, unlike the
    ''' single-selection lstPodr below it.
    ''' </summary>
    Private WithEvents lstOrgEd As New WTrgP.OpstChkListBox
    Private lblPodr As New System.Windows.Forms.Label
    Private WithEvents lstPodr As New WTrgP.OpstListBox
    ''' <summary>
    ''' In WinForms, radio buttons that share a parent container are mutually exclusive, so whether
    ''' these five exclude one another depends on where InitializeComponent places them.
    ''' </summary>
    Private WithEvents optSite As New WTrgP.OpstRadioButton
    Private WithEvents optNeNula As New WTrgP.OpstRadioButton
    Private WithEvents optPoz As New WTrgP.OpstRadioButton
    Private WithEvents optNeg As New WTrgP.OpstRadioButton
    Private WithEvents optNula As New WTrgP.OpstRadioButton
    Private lblArtOd As New System.Windows.Forms.Label
    Private lblImeArtOd As New System.Windows.Forms.Label
    ''' <summary>
    ''' txtArtOd and txtArtDo pass identical first two arguments and differ only in the label they
    ''' fill. Changing the width or lookup kind on one but not the other would make the pair
    ''' inconsistent.
    ''' </summary>
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArtOd, Nothing)
    Private lblArtDo As New System.Windows.Forms.Label
    Private lblImeArtdo As New System.Windows.Forms.Label
    Private WithEvents txtArtDo As New WTrgP.TugaSifra("KatArt", 6, lblImeArtdo, Nothing)
    Private lblKom As New System.Windows.Forms.Label
    Private lblImeKom As New System.Windows.Forms.Label
    ''' <summary>
    ''' The four Komint lookups are built the same way, each with its own name label declared
    ''' directly before it, so each can show its own name independently.
    ''' </summary>
    Private WithEvents txtKom As New WTrgP.TugaSifra("Komint", 6, lblImeKom, Nothing)
    Private lblKom2 As New System.Windows.Forms.Label
    Private lblImeKom2 As New System.Windows.Forms.Label
    Private WithEvents txtKom2 As New WTrgP.TugaSifra("Komint", 6, lblImeKom2, Nothing)
    Private lblKom3 As New System.Windows.Forms.Label
    Private lblImeKom3 As New System.Windows.Forms.Label
    Private WithEvents txtKom3 As New WTrgP.TugaSifra("Komint", 6, lblImeKom3, Nothing)
    Private lblKom4 As New System.Windows.Forms.Label
    Private lblImeKom4 As New System.Windows.Forms.Label
    Private WithEvents txtKom4 As New WTrgP.TugaSifra("Komint", 6, lblImeKom4, Nothing)
    Private lblGr As New System.Windows.Forms.Label
    Private lblImeGr As New System.Windows.Forms.Label
    ''' <summary>
    ''' The width here is 3, narrower than the 6 used by most lookups in this file, and txtTar uses
    ''' the same width.
    ''' </summary>
    Private WithEvents txtGr As New WTrgP.TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg As New System.Windows.Forms.Label
    Private lblImePodg As New System.Windows.Forms.Label
    Private WithEvents txtPodg As New WTrgP.TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private lblLok As New System.Windows.Forms.Label
    Private WithEvents txtLok As New WTrgP.OpstTextBox
    Private lblStavki As New System.Windows.Forms.Label
    Private WithEvents chStavki As New WTrgP.OpstCheckBox
    Private lblDanok As New System.Windows.Forms.Label
    ''' <summary>
    ''' Not declared WithEvents, so no Handles clause can attach to it. The same applies to chSite,
    ''' chSiteProd, lstTipDokProd, txtIzlistanOd, txtIzlistanDo and chPoStilovi. Their events can
    ''' only be wired with AddHandler.
    ''' </summary>
    Private chDanok As New WTrgP.OpstCheckBox
    Private lblNaDatum As New System.Windows.Forms.Label
    Private WithEvents chNaDatum As New WTrgP.OpstCheckBox
    Private lblNaBaranDatum As New System.Windows.Forms.Label
    Private WithEvents chNaBaranDatum As New WTrgP.OpstCheckBox
    Private lblGroupArt As New System.Windows.Forms.Label
    Private WithEvents chGroupArt As New WTrgP.OpstCheckBox
    Private lblDatum As New System.Windows.Forms.Label
    ''' <summary>
    ''' Every DatumTextBox in this file is built with OgranicuvanjaDatum.Nema, so all date boxes
    ''' share the same limit option.
    ''' </summary>
    Private WithEvents txtDatum As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    ''' <summary>
    ''' Group boxes take no constructor arguments, so where they sit among the declarations has no
    ''' effect on initializer order. Only labels and GreskaProv, which are passed into other
    ''' constructors, must come first.
    ''' </summary>
    Private grboxSelect As New System.Windows.Forms.GroupBox
    Private grboxKoiArt As New System.Windows.Forms.GroupBox
    Private grboxKojaCena As New System.Windows.Forms.GroupBox
    Private lblImeTar As New System.Windows.Forms.Label
    Private lblTar As New System.Windows.Forms.Label
    ''' <summary>
    ''' This is the five-argument form: Nothing in the fourth position and True in the fifth.
    ''' txtBrandOd, txtSifZbiren, the Drugo lookups and the Pod lookups use the same form.
    ''' </summary>
    Private WithEvents txtTar As New WTrgP.TugaSifra("Tarifi", 3, lblImeTar, Nothing, True)
    Private lblBrands As New System.Windows.Forms.Label
    Private lblImeBrand As New System.Windows.Forms.Label
    Private WithEvents txtBrandOd As New WTrgP.TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)
    Private lblSifZbiren As New System.Windows.Forms.Label
    Private lblImeSifZbiren As New System.Windows.Forms.Label
    Private WithEvents txtSifZbiren As New WTrgP.TugaSifra("DrgPodel1", 4, lblImeSifZbiren, Nothing, True)
    ''' <summary>
    ''' The five name labels are declared together as a block ahead of txtDrugo1 to txtDrugo5. This
    ''' still satisfies the ordering rule, because each label only has to be declared somewhere
    ''' above the control that receives it.
    ''' </summary>
    Private lblImeDr1 As New System.Windows.Forms.Label
    Private lblImeDr2 As New System.Windows.Forms.Label
    Private lblImeDr3 As New System.Windows.Forms.Label
    Private lblImeDr4 As New System.Windows.Forms.Label
    Private lblImeDr5 As New System.Windows.Forms.Label
    Private lblDr1 As New System.Windows.Forms.Label
    Private lblDr2 As New System.Windows.Forms.Label
    Private lblDr3 As New System.Windows.Forms.Label
    Private lblDr4 As New System.Windows.Forms.Label
    Private lblDr5 As New System.Windows.Forms.Label
    ''' <summary>
    ''' These five are the only five-argument lookups that receive GreskaProv in place of Nothing,
    ''' so their errors appear through the same provider as txtOrgEd's.
    ''' </summary>
    Private WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Private WithEvents txtDrugo2 As New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Private WithEvents txtDrugo3 As New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Private WithEvents txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Private WithEvents txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
    Private lblPod1 As New System.Windows.Forms.Label
    Private lblImePod1 As New System.Windows.Forms.Label
    ''' <summary>
    ''' The Pod lookups run from KDrugo1 to KDrugo7 with width 4, each paired with its own name
    ''' label.
    ''' </summary>
    Private WithEvents txtPod1 As New WTrgP.TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
    Private lblPod2 As New System.Windows.Forms.Label
    Private lblImePod2 As New System.Windows.Forms.Label
    Private WithEvents txtPod2 As New WTrgP.TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)
    Private lblPod3 As New System.Windows.Forms.Label
    Private lblImePod3 As New System.Windows.Forms.Label
    Private WithEvents txtPod3 As New WTrgP.TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)
    Private lblPod4 As New System.Windows.Forms.Label
    Private lblImePod4 As New System.Windows.Forms.Label
    Private WithEvents txtPod4 As New WTrgP.TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)
    Private lblPod5 As New System.Windows.Forms.Label
    Private lblImePod5 As New System.Windows.Forms.Label
    Private WithEvents txtPod5 As New WTrgP.TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)
    ''' <summary>
    ''' Declared between the fifth and sixth Pod lookups. Since no constructor argument refers to
    ''' it, this position has no effect on initializer order.
    ''' </summary>
    Private grboxPodKom As New System.Windows.Forms.GroupBox
    Private lblPod6 As New System.Windows.Forms.Label
    Private lblImePod6 As New System.Windows.Forms.Label
    Private WithEvents txtPod6 As New WTrgP.TugaSifra("KDrugo6", 4, lblImePod6, Nothing, True)
    Private lblPod7 As New System.Windows.Forms.Label
    Private lblImePod7 As New System.Windows.Forms.Label
    Private WithEvents txtPod7 As New WTrgP.TugaSifra("KDrugo7", 4, lblImePod7, Nothing, True)
    Private lblChLok As New System.Windows.Forms.Label
    Private WithEvents chLok As New WTrgP.OpstCheckBox
    Private lblRazbij As New System.Windows.Forms.Label
    Private WithEvents chRazbij As New WTrgP.OpstCheckBox
    Private lblPrikIskl As New System.Windows.Forms.Label
    Private WithEvents chPrikIskl As New WTrgP.OpstCheckBox
    ''' <summary>
    ''' Has no caption label declared for it, unlike chPrikIskl on the line above.
    ''' </summary>
    Private WithEvents chPrikIsklCross As New WTrgP.OpstCheckBox
    Private lblPoEdMera As New System.Windows.Forms.Label
    Private WithEvents chPoEdMera As New WTrgP.OpstCheckBox
    Private lblchkSezonski As New System.Windows.Forms.Label
    Private WithEvents chkSezonski As New WTrgP.OpstCheckBox
    Private lblchkASezonski As New System.Windows.Forms.Label
    Private WithEvents chkASezonski As New WTrgP.OpstCheckBox
    Private lblchkPromotiven As New System.Windows.Forms.Label
    Private WithEvents chkPromotiven As New WTrgP.OpstCheckBox
    Private lblchkAPromotiven As New System.Windows.Forms.Label
    Private WithEvents chkAPromotiven As New WTrgP.OpstCheckBox
    Private lblchkAltIme As New System.Windows.Forms.Label
    Private WithEvents chkAltIme As New WTrgP.OpstCheckBox
    Private lblchkAltIme2 As New System.Windows.Forms.Label
    Private WithEvents chkAltIme2 As New WTrgP.OpstCheckBox
    Private lblchkAltSifra As New System.Windows.Forms.Label
    Private WithEvents chkAltSifra As New WTrgP.OpstCheckBox
    Private lblSiteArt As New System.Windows.Forms.Label
    Private WithEvents chSiteArt As New WTrgP.OpstCheckBox
    ''' <summary>
    ''' These check boxes have radio-button counterparts at optPrikKolic to optUL. The check boxes
    ''' can be ticked independently of one another, while the radio buttons follow container
    ''' exclusivity.
    ''' </summary>
    Private WithEvents chPrikPakuv As New WTrgP.OpstCheckBox
    Private WithEvents chPrikTezina As New WTrgP.OpstCheckBox
    Private WithEvents chPrikVredn As New WTrgP.OpstCheckBox
    Private WithEvents chUL As New WTrgP.OpstCheckBox
    Private WithEvents chPrikLok As New WTrgP.OpstCheckBox
    Private grboxPrikazi As New System.Windows.Forms.GroupBox
    Private WithEvents optPrikKolic As New WTrgP.OpstRadioButton
    Private WithEvents optPrikPakuv As New WTrgP.OpstRadioButton
    Private WithEvents optPrikTezina As New WTrgP.OpstRadioButton
    Private WithEvents optPrikVredn As New WTrgP.OpstRadioButton
    Private WithEvents optUL As New WTrgP.OpstRadioButton
    Private grboxPrikVoCross As New System.Windows.Forms.GroupBox
    ''' <summary>
    ''' Despite the opt prefix, these are OpstCheckBox instances, so several can be checked
    ''' together. They are distinct from the rb radio buttons below, which cover similar choices but
    ''' allow only one selection per container.
    ''' </summary>
    Private WithEvents optKatal As New WTrgP.OpstCheckBox
    Private WithEvents optCenaNsl1 As New WTrgP.OpstCheckBox
    Private WithEvents optCenaNsl2 As New WTrgP.OpstCheckBox
    Private WithEvents optCenaNsl3 As New WTrgP.OpstCheckBox
    Private WithEvents optCenaSpe As New WTrgP.OpstCheckBox
    Private WithEvents optCenaNab As New WTrgP.OpstCheckBox
    Private WithEvents optPoslNab As New WTrgP.OpstCheckBox
    Private WithEvents optFakturna As New WTrgP.OpstCheckBox
    Private lblPrikZaliha As New System.Windows.Forms.Label
    Private WithEvents chPrikZaliha As New WTrgP.OpstCheckBox
    Private WithEvents rbKatal As New WTrgP.OpstRadioButton
    Private WithEvents rbNPSCena As New WTrgP.OpstRadioButton
    Private WithEvents rbNabCena As New WTrgP.OpstRadioButton
    Private WithEvents rbCenaNsl1 As New WTrgP.OpstRadioButton
    Private WithEvents rbCenaNsl2 As New WTrgP.OpstRadioButton
    Private WithEvents rbCenaNsl3 As New WTrgP.OpstRadioButton
    Private WithEvents rbCenaSpe As New WTrgP.OpstRadioButton
    Private WithEvents rbPoslNab As New WTrgP.OpstRadioButton
    Private WithEvents rbFakturna As New WTrgP.OpstRadioButton
    ''' <summary>
    ''' A further set of radio buttons. Whether they exclude the rb buttons above depends on whether
    ''' InitializeComponent puts them in the same container, such as grboxOpt.
    ''' </summary>
    Private WithEvents optPoNisto As New WTrgP.OpstRadioButton
    Private WithEvents optPoKomint As New WTrgP.OpstRadioButton
    Private WithEvents optPoBrand As New WTrgP.OpstRadioButton
    Private WithEvents optPoTarifa As New WTrgP.OpstRadioButton
    Private WithEvents optPoGrupa As New WTrgP.OpstRadioButton
    Private WithEvents optPoPodgrupa As New WTrgP.OpstRadioButton
    Private grboxOpt As New System.Windows.Forms.GroupBox
    Private lblCrossTab As New System.Windows.Forms.Label
    Private WithEvents chCrossTab As New WTrgP.OpstCheckBox
    Private lblAltSifra As New System.Windows.Forms.Label
    Private WithEvents chAltSifra As New WTrgP.OpstCheckBox
    Private lblKolkuMesta As New System.Windows.Forms.Label
    ''' <summary>
    ''' GreskaProv is declared far above, so it already exists when this box is built. Moving
    ''' GreskaProv below this line would hand this box Nothing.
    ''' </summary>
    Private WithEvents txtKolkuMesta As New WTrgP.StrTextBox(1, "23456", False, GreskaProv)
    Private lblOpisKolkuMesta As New System.Windows.Forms.Label
    Private lblPocnuvaSo As New System.Windows.Forms.Label
    Private WithEvents chPocnuvaSo As New WTrgP.OpstCheckBox
    ''' <summary>
    ''' This setting field sits among the control declarations, but it is read at construction like
    ''' the others. Its position changes nothing, because no initializer depends on it.
    ''' </summary>
    Private DaliAvto As String = TekParam.ZemiStr("SifAvtoDel")

    ''' <summary>
    ''' Trimmed, unlike DaliAvto just above it, so surrounding spaces in the stored parameter do not
    ''' reach comparisons.
    ''' </summary>
    Private PocnuvaSo As String = TekParam.ZemiStr("PodgPocnuvaSo").Trim

    Private lblKarticki As New System.Windows.Forms.Label
    Private WithEvents chKarticki As New WTrgP.OpstCheckBox
    Private lblSerBr As New System.Windows.Forms.Label
    Private lblSerBrDo As New System.Windows.Forms.Label
    ''' <summary>
    ''' txtSerBrOd, txtSerBrDo and txtKurs use NulaKakoBlank, whereas txtKolicOd and txtKolicDo
    ''' below use OstaviNula. The two groups of number boxes therefore format zero differently.
    ''' </summary>
    Private WithEvents txtSerBrOd As New WTrgP.NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtSerBrDo As New WTrgP.NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblKolic As New System.Windows.Forms.Label
    Private WithEvents txtKolicOd As New WTrgP.NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)
    Private WithEvents txtKolicDo As New WTrgP.NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)
    Private lblTraOd As New System.Windows.Forms.Label
    Private lblTraDo As New System.Windows.Forms.Label
    Private WithEvents txtTraOd As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtTraDo As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New WTrgP.OpstCheckBox
    Private lblCh As New System.Windows.Forms.Label
    Private WithEvents optNPS As New WTrgP.OpstRadioButton
    Private WithEvents optPNabC As New WTrgP.OpstRadioButton
    ''' <summary>
    ''' A second set of price radio buttons with the optg prefix, separate from the rb set. They are
    ''' exclusive with each other only if they share a container, such as grboxKoiCeni.
    ''' </summary>
    Private WithEvents optgKatal As New WTrgP.OpstRadioButton
    Private WithEvents optgNabCena As New WTrgP.OpstRadioButton
    Private WithEvents optgCenaNsl1 As New WTrgP.OpstRadioButton
    Private WithEvents optgCenaNsl2 As New WTrgP.OpstRadioButton
    Private WithEvents optgCenaNsl3 As New WTrgP.OpstRadioButton
    Private WithEvents optgCenaSpe As New WTrgP.OpstRadioButton
    Private grboxKoiCeni As New System.Windows.Forms.GroupBox
    Private lblSkraten As New System.Windows.Forms.Label
    Private WithEvents chSkraten As New WTrgP.OpstCheckBox
    Private lblPrikZaedno As New System.Windows.Forms.Label
    Private WithEvents chPrikZaedno As New WTrgP.OpstCheckBox
    Private grboxBaza2 As New System.Windows.Forms.GroupBox
    Private lblKurs As New System.Windows.Forms.Label
    Private WithEvents txtKurs As New WTrgP.NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblBrand As New System.Windows.Forms.Label
    Private WithEvents lstBrand As New WTrgP.OpstChkListBox
    Private lblFirParal As New System.Windows.Forms.Label
    Private WithEvents lstFirParal As New WTrgP.OpstChkListBox
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so code reading it before any assignment gets
    ''' a String value instead of a null reference.
    ''' </summary>
    Private KoiPrik As String = ""

    Private lblImeKto As New System.Windows.Forms.Label
    Private lblKto As New System.Windows.Forms.Label
    ''' <summary>
    ''' Width 10 is the largest passed to any TugaSifra in this file.
    ''' </summary>
    Private WithEvents txtKto As New WTrgP.TugaSifra("Anal", 10, lblImeKto, Nothing)
    Private lblAktArt As New System.Windows.Forms.Label
    Private lblDodAktArt As New System.Windows.Forms.Label
    Private WithEvents txtAktArt As New WTrgP.StrTextBox(1, "DN ", True, Nothing)
    Private lblDivizija As New System.Windows.Forms.Label
    Private lblImeDivizija As New System.Windows.Forms.Label
    Private WithEvents txtDivizija As New WTrgP.TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)
    Private lblImeArtDel As New System.Windows.Forms.Label
    ''' <summary>
    ''' Written without the WTrgP prefix, the same as txtArtOd and the txtDrugo lookups. It resolves
    ''' to the same type as the prefixed OpstTextBox used for txtLok.
    ''' </summary>
    Private WithEvents txtImeArtDel As New OpstTextBox
    Private lblPrikProd As New System.Windows.Forms.Label
    Private WithEvents chPrikProd As New WTrgP.OpstCheckBox
    Private lblProdOd As New System.Windows.Forms.Label
    Private lblProdDo As New System.Windows.Forms.Label
    Private WithEvents txtProdOd As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtProdDo As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSiteProd As New WTrgP.OpstCheckBox
    Private lblTipDokProd As New System.Windows.Forms.Label
    Private lstTipDokProd As New WTrgP.OpstChkListBox
    Private grboxProd As New System.Windows.Forms.GroupBox
    ''' <summary>
    ''' Dim at class level declares a Private field, so this behaves like its Private neighbours.
    ''' </summary>
    Dim SerBrIzv As String = TekParam.ZemiStr("SerBrIzv")

    Private TekZalPrikProd As String = TekParam.ZemiStr("TekZal_PrikProd")

    Private grBoxJazik As New System.Windows.Forms.GroupBox
    ''' <summary>
    ''' Three radio buttons declared together. grBoxJazik is declared just above them, so it is the
    ''' natural container for making them mutually exclusive, if InitializeComponent places them
    ''' there.
    ''' </summary>
    Private WithEvents optStand As New WTrgP.OpstRadioButton
    Private WithEvents optMak As New WTrgP.OpstRadioButton
    Private WithEvents optEng As New WTrgP.OpstRadioButton
    Private lblTovList As New System.Windows.Forms.Label
    Private WithEvents chTovList As New WTrgP.OpstCheckBox
    ''' <summary>
    ''' Read untrimmed at construction, like TekZalPrikProd at the line above it.
    ''' </summary>
    Private TekZalTovList As String = TekParam.ZemiStr("TekZal_TovList")

    Private lblPecKorica As New System.Windows.Forms.Label
    Private WithEvents chPecKorica As New WTrgP.OpstCheckBox
    Private lblchkNeIzlistan As New System.Windows.Forms.Label
    Private WithEvents chkNeIzlistan As New WTrgP.OpstCheckBox
    Private lblchkIzlistan As New System.Windows.Forms.Label
    Private WithEvents chkIzlistan As New WTrgP.OpstCheckBox
    Private grboxIzlistan As New System.Windows.Forms.GroupBox
    Private txtIzlistanOd As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private txtIzlistanDo As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    ''' <summary>
    ''' Trimmed, so surrounding spaces stored in the TekstKorCen parameter are removed once, when
    ''' the instance is built.
    ''' </summary>
    Private TekstKorCen As String = TekParam.ZemiStr("TekstKorCen").Trim

    Private lblTekstGore As New System.Windows.Forms.Label
    Private WithEvents txtTekstGore As New WTrgP.OpstTextMultBox("D")
    Private lblPoStilovi As New System.Windows.Forms.Label
    Private chPoStilovi As New WTrgP.OpstCheckBox

    ''' <summary>
    ''' AktMoznost is only forwarded to the base constructor. This class does not keep it in a field
    ''' of its own.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        ' This class's field initializers run after MyBase.New returns and before
        ' InitializeComponent. So the base constructor cannot rely on any field declared above,
        ' while InitializeComponent can.
        MyBase.New("", AktMoznost, True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Only the exact value "D" turns this on. Any other value, including blank, leaves bSmIti
        ' False and the form width unchanged.
        If TekParam.ItiDali = "D" Then
            ' Assigned only after InitializeComponent, so any value given to bSmIti by the base
            ' constructor or by InitializeComponent is overwritten here.
            bSmIti = True
            ' Added after InitializeComponent, so the 20 goes on top of whatever width that call
            ' configured.
            KonfSirinaForma = KonfSirinaForma + 20
        Else
            ' Set explicitly on this path as well, so bSmIti ends up False even if something
            ' earlier in construction had set it to True.
            bSmIti = False
        End If
    End Sub
#End Region

#Region "Novo vo originalno"

    Protected Overrides Function ImeIzvestaj() As String
    End Function
#End Region

    ''' <summary>
    ''' Evaluated on each call rather than stored, so the result follows the current values of
    ''' ImeNaUserot and sKojIzv at the moment it is asked for.
    ''' </summary>
    Protected Overrides Function ImeInterno() As String
        ' For example, with ImeNaUserot "U1" and sKojIzv "B" the result is "U1BSM_ZalPoOE". With
        ' sKojIzv still Nothing it is "U1SM_ZalPoOE". The name therefore differs per user and per
        ' value of sKojIzv.
        Return ImeNaUserot & sKojIzv & "SM_ZalPoOE"
    End Function

    ''' <summary>
    ''' Constant; it does not depend on bSmIti or sKojIzv.
    ''' </summary>
    Protected Overrides Function PregledKadeDef() As String
        Return "G"
    End Function

End Class
