' Declares the fields and constructor of a form class derived from MaskOpst. It holds per-instance
' copies of values read by key from TekParam, and the labels, text boxes, code pickers, combo
' boxes, group boxes, tab pages and picture box the form uses. Every field has an initializer. VB
' runs these in declaration order, after MyBase.New returns and before the rest of the constructor
' body. So the base constructor sees none of them, but CistNov sees all of them. Controls that
' take the shared ErrorProvider or a partner label or text box are declared after that partner, so
' it already exists when they are built.
Partial Public Class MaskKomint
    Inherits MaskOpst

    ''' <summary>
    ''' Starts False. Unlike the b-prefixed fields below, which hold String or Integer values read
    ''' from TekParam, this one is a plain Boolean flag.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    ''' <summary>
    ''' Each setting field below is read once, when the form instance is built. A setting changed
    ''' later is not seen until a new instance is created. The value is also not yet assigned while
    ''' MaskOpst's constructor runs, because VB runs these initializers only after MyBase.New
    ''' returns.
    ''' </summary>
    Private KojaFirma As String = TekParam.KojaFirma.Trim
    ''' <summary>
    ''' Read with ZemiStr and kept untrimmed. Unlike KojaFirma, PrikGrKup and the other fields that
    ''' call Trim, any comparison against this value must allow for surrounding spaces.
    ''' </summary>
    Private bDetaliKup As String = TekParam.ZemiStr("sopstv_detali_kom")
    Private bIzmeniMaticPredupredi As String = TekParam.ZemiStr("izmmaticpredupredi")
    Private bAvtBlokKomint As String = TekParam.ZemiStr("avt_blok_komint")
    Private bBrojObjekti As String = TekParam.ZemiStr("broj_obj_kom")
    Private MaskaKomMojaSka As String = TekParam.ZemiStr("MaskaKomMojaSka")
    Private MaskaKomDogAneks As String = TekParam.ZemiStr("MaskaKomDogAneks")
    Private MaskaKomKontakt As String = TekParam.ZemiStr("Maska_Kom_Kontakt")
    Private DaliKomSpecRabat As String = TekParam.ZemiStr("DaliKomSpecRabat")
    ''' <summary>
    ''' Read with ZemiInt rather than ZemiStr, so the field holds a number, as do PodelbiPrvEkran
    ''' and DolzDogBr.
    ''' </summary>
    Private bDodajVisMaskKom As Integer = TekParam.ZemiInt("DodajVisMaskKom")
    Private bSlikaKomPodigni As String = TekParam.ZemiStr("SlikaKomPodigni")
    Private PodelbiPrvEkran As Integer = TekParam.ZemiInt("podelbi_prv_ekran_kom")
    Private ProvImaPodel As String = TekParam.ZemiStr("ProvImaPodelKup")
    Private PrikGrKup As String = TekParam.ZemiStr("PrikgrKup").Trim
    ''' <summary>
    ''' The TekParam key "LimitPoDiv" differs from the field name TolerDenaDosp. Search by key, not
    ''' by field name, when tracing where this value comes from.
    ''' </summary>
    Private TolerDenaDosp As String = TekParam.ZemiStr("LimitPoDiv").Trim
    Private PrikTolerDenaKom As String = TekParam.ZemiStr("PrikTolerDenaKom")
    Private NoviKomintPodel As String = TekParam.ZemiStr("NoviKomintPodel")
    ''' <summary>
    ''' Trimmed like the settings around it, so it holds the key's text without leading or trailing
    ''' spaces.
    ''' </summary>
    Private RabatKomFors As String = TekParam.ZemiStr("Rabat_Kom_Fors").Trim
    Private DolzDogBr As Integer = TekParam.ZemiInt("Komint_DolzDogBr")
    Private KomKasaDali As String = TekParam.ZemiStr("Kom_Kasa_Dali").Trim
    Private KomMoraGrad As String = TekParam.ZemiStr("Kom_Mora_Grad").Trim
    Private RokPlakGot As String = TekParam.ZemiStr("Rok_Plak_Got").Trim

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Despite the region title, these are ordinary initialized fields. Position, size and text are
    ''' not set in these declarations. Their textual order matters wherever one field's initializer
    ''' uses another field.
    ''' </summary>
    Private lblTipKup As New System.Windows.Forms.Label
    Private lblImeTipKup As New System.Windows.Forms.Label
    Private lblRegion As New System.Windows.Forms.Label
    Private lblImeReg As New System.Windows.Forms.Label
    ''' <summary>
    ''' The label numbers 1 to 7, 11 and 12 match lstKDrugo1 to lstKDrugo7, lstKDrugo11 and
    ''' lstKDrugo12 below. lblImeKDr exists only for 1 to 7.
    ''' </summary>
    Private lblPodel1 As New System.Windows.Forms.Label
    Private lblPodel2 As New System.Windows.Forms.Label
    Private lblPodel3 As New System.Windows.Forms.Label
    Private lblPodel4 As New System.Windows.Forms.Label
    Private lblPodel5 As New System.Windows.Forms.Label
    Private lblPodel6 As New System.Windows.Forms.Label
    Private lblPodel7 As New System.Windows.Forms.Label
    Private lblPodel11 As New System.Windows.Forms.Label
    Private lblPodel12 As New System.Windows.Forms.Label
    Private lblImeKDr1 As New System.Windows.Forms.Label
    Private lblImeKDr2 As New System.Windows.Forms.Label
    Private lblImeKDr3 As New System.Windows.Forms.Label
    Private lblImeKDr4 As New System.Windows.Forms.Label
    Private lblImeKDr5 As New System.Windows.Forms.Label
    Private lblImeKDr6 As New System.Windows.Forms.Label
    Private lblImeKDr7 As New System.Windows.Forms.Label
    ''' <summary>
    ''' Built before txtPatnici and txtPatnici2, whose initializers receive these two labels. Moving
    ''' these lines below them would hand Nothing to those constructors.
    ''' </summary>
    Private lblImePatnici As New System.Windows.Forms.Label
    Private lblImePatnici2 As New System.Windows.Forms.Label
    Private lblImeGrad As New System.Windows.Forms.Label
    Private lblSopstv As New System.Windows.Forms.Label
    Private lblLK As New System.Windows.Forms.Label
    Private lblSopstvMat As New System.Windows.Forms.Label
    Private lblSopstvAdr As New System.Windows.Forms.Label
    Private lblSopstvMesto As New System.Windows.Forms.Label
    Private lblBrPoseti As New System.Windows.Forms.Label
    Private lblDodDirDistr As New System.Windows.Forms.Label
    Private lblDirDistr As New System.Windows.Forms.Label
    Private lblZemaOd As New System.Windows.Forms.Label
    Private lblKontakt As New System.Windows.Forms.Label
    Private lblZabel As New System.Windows.Forms.Label
    Private lblAktiven As New System.Windows.Forms.Label
    Private lblDodAktiven As New System.Windows.Forms.Label
    Private lblBrProdM As New System.Windows.Forms.Label
    Private lblAktBrProdM As New System.Windows.Forms.Label
    Private lblDogovorBroj As New System.Windows.Forms.Label
    Private lblBrIzjava As New System.Windows.Forms.Label
    Private lblMozeIsporaka As New System.Windows.Forms.Label
    Private lblGarancija As New System.Windows.Forms.Label
    Private lblMatBr As New System.Windows.Forms.Label
    Private lblAneks1 As New System.Windows.Forms.Label
    Private lblAneks2 As New System.Windows.Forms.Label
    Private lblM2 As New System.Windows.Forms.Label
    Private lblPriv_Lice As New System.Windows.Forms.Label
    Private lblDodPriv_Lice As New System.Windows.Forms.Label
    Private lblDodPriv_LiceDolu As New System.Windows.Forms.Label
    Private lblDodPriemPoNar As New System.Windows.Forms.Label
    ''' <summary>
    ''' A single ErrorProvider shared by most StrTextBox and several TugaSifra fields. It must stay
    ''' declared above every field that passes it, because initializers run top to bottom and a
    ''' later declaration would still be Nothing when they run.
    ''' </summary>
    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    ''' <summary>
    ''' Passes False as its third argument, where most StrTextBox fields here pass True. The other
    ''' fields that pass False are txtDirDistr, txtAktiven, txtTipCenaDatum and txtPriemPoNar.
    ''' </summary>
    Private WithEvents txtIme As New StrTextBox(40, "", False, GreskaProv)
    Private WithEvents txtIme2 As New StrTextBox(60, "", True, GreskaProv)
    Private WithEvents txtAltIme As New StrTextBox(40, "", True, GreskaProv)
    Private WithEvents txtAdresa As New StrTextBox(40, "", True, GreskaProv)
    Private WithEvents txtAdresa2 As New StrTextBox(40, "", True, GreskaProv)
    Private WithEvents txtAltAdresa As New StrTextBox(40, "", True, GreskaProv)
    Private WithEvents txtPosta As New StrTextBox(5, "", True, GreskaProv)
    Private WithEvents txtMesto As New StrTextBox(20, "", True, GreskaProv)
    Private WithEvents txtZemja As New StrTextBox(20, "", True, GreskaProv)
    Private WithEvents txtIspZemja As New StrTextBox(20, "", True, GreskaProv)
    Private WithEvents txtTel As New StrTextBox(20, "", True, GreskaProv)
    Private WithEvents txtTel1 As New StrTextBox(20, "", True, GreskaProv)
    Private WithEvents txtFax As New StrTextBox(20, "", True, GreskaProv)
    Private WithEvents txtEMail As New StrTextBox(40, "", True, GreskaProv)
    Private WithEvents txtWeb As New StrTextBox(30, "", True, GreskaProv)
    Private WithEvents txtZiro As New StrTextBox(35, "", True, GreskaProv)
    Private WithEvents txtZiro2 As New StrTextBox(35, "", True, GreskaProv)
    Private WithEvents txtBanka As New StrTextBox(30, "", True, GreskaProv)
    Private WithEvents txtBanka2 As New StrTextBox(30, "", True, GreskaProv)
    Private WithEvents txtDanocen As New StrTextBox(15, "", True, GreskaProv)
    ''' <summary>
    ''' The first string argument differs for each combo box ("Gtipkup", "GRegion", "KDrugo1" and so
    ''' on). The third argument picks a KakovSifrovnikString value: SamoIme for these first two,
    ''' SifraPaIme for most others, and ImePaSifra only for lstGrad.
    ''' </summary>
    Private WithEvents lstTipKup As New OpstTugaComboBox("Gtipkup", False, OpstSifrovnik.KakovSifrovnikString.SamoIme, False)
    Private WithEvents lstRegion As New OpstTugaComboBox("GRegion", False, OpstSifrovnik.KakovSifrovnikString.SamoIme, False)
    Private WithEvents lstKDrugo1 As New OpstTugaComboBox("KDrugo1", False, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    Private WithEvents lstKDrugo2 As New OpstTugaComboBox("KDrugo2", False, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    Private WithEvents lstKDrugo3 As New OpstTugaComboBox("KDrugo3", False, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    Private WithEvents lstKDrugo4 As New OpstTugaComboBox("KDrugo4", False, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    Private WithEvents lstKDrugo5 As New OpstTugaComboBox("KDrugo5", False, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    Private WithEvents lstKDrugo6 As New OpstTugaComboBox("KDrugo6", False, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    Private WithEvents lstKDrugo7 As New OpstTugaComboBox("KDrugo7", False, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    Private WithEvents lstKDrugo11 As New OpstTugaComboBox("KDrugo11", False, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    Private WithEvents lstKDrugo12 As New OpstTugaComboBox("KDrugo12", False, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    ''' <summary>
    ''' Both TugaSifra fields use the same "Patnici" argument and length 3, but each gets its own
    ''' label. Their displayed names therefore stay independent.
    ''' </summary>
    Private WithEvents txtPatnici As New TugaSifra("Patnici", 3, lblImePatnici, GreskaProv, True)
    Private WithEvents txtPatnici2 As New TugaSifra("Patnici", 3, lblImePatnici2, GreskaProv, True)
    Private WithEvents lstGrad As New OpstTugaComboBox("Grad", True, OpstSifrovnik.KakovSifrovnikString.ImePaSifra, False)
    Private WithEvents txtUces As New NumTextBox("+0")
    Private WithEvents txtSopstvenik As New StrTextBox(30, "", True, GreskaProv)
    Private WithEvents txtLK As New StrTextBox(13, "", True, GreskaProv)
    Private WithEvents txtSopstvMat As New StrTextBox(13, "", True, GreskaProv)
    Private WithEvents txtSopstvAdr As New StrTextBox(40, "", True, GreskaProv)
    Private WithEvents txtSopstvMesto As New StrTextBox(20, "", True, GreskaProv)
    Private WithEvents txtIspMesto As New StrTextBox(20, "", True, GreskaProv)
    ''' <summary>
    ''' Declared immediately before txtKojaSmetka so the label exists when that picker's initializer
    ''' runs.
    ''' </summary>
    Private lblKojaSmetkaOpis As New System.Windows.Forms.Label
    ''' <summary>
    ''' The only Public control in this declaration set, so code outside the class can reach it. It
    ''' also uses a six-argument TugaSifra constructor, with an extra True in fourth position.
    ''' </summary>
    Public WithEvents txtKojaSmetka As New TugaSifra("BankSmetki", 1, lblKojaSmetkaOpis, True, GreskaProv, True)
    Private WithEvents txtRok As New NumTextBox("+0")
    Private WithEvents txtKasa As New NumTextBox("+0")
    Private WithEvents txtKojaCena As New OpstTextBox
    Private WithEvents txtBrPoseti As New NumTextBox("+0")
    Private WithEvents txtDirDistr As New StrTextBox(1, "ND", False, GreskaProv)
    Private WithEvents txtZemaOd As New OpstTextBox
    Private WithEvents txtKontakt As New OpstTextBox
    Private WithEvents txtZabel As New StrTextBox(30, "", True, GreskaProv)
    Private WithEvents txtAktiven As New StrTextBox(1, "ND", False, GreskaProv)
    Private WithEvents txtSkrOznaka As New OpstTextBox
    Private WithEvents txtBrIzjava As New StrTextBox(100, "", True, GreskaProv)
    Private lblPrioritet As New System.Windows.Forms.Label
    Private lblSkrOznaka As New System.Windows.Forms.Label
    Private WithEvents txtPrioritet As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 6)
    Private lblRok_Dobav As New System.Windows.Forms.Label
    Private WithEvents txtRok_Dobav As New NumTextBox("+0")
    Private WithEvents txtAneks1 As New StrTextBox(100, "", True, GreskaProv)
    Private WithEvents txtAneks2 As New StrTextBox(100, "", True, GreskaProv)
    Private lblGodRabat As New System.Windows.Forms.Label
    Private lblSpecRabat As New System.Windows.Forms.Label
    Private WithEvents txtGodRabat As New NumTextBox
    Private WithEvents txtSpecRabat As New NumTextBox
    Private lblForsRabat As New System.Windows.Forms.Label
    Private WithEvents chkForsRabat As New OpstCheckBox
    Private WithEvents txtBrProdM As New NumTextBox("+0")
    Private WithEvents txtAktBrProdM As New NumTextBox("+0")
    Private WithEvents txtGarancija As New StrTextBox(30, "", True, GreskaProv)
    Private WithEvents txtMatBr As New StrTextBox(20, "", True, GreskaProv)
    Private WithEvents txtM2 As New NumTextBox("+0")
    Private WithEvents txtPriv_Lice As New StrTextBox(1, "1234", True, GreskaProv)
    Private lblMemoKup As New System.Windows.Forms.Label
    Private WithEvents txtMemoKup As New OpstTextMultBox("")
    ''' <summary>
    ''' Not WithEvents and not paired with a label. It is passed as the partner control of txtSifBan
    ''' on the next line, so it must stay declared first.
    ''' </summary>
    Private txtImeBan As New OpstTextBox
    ''' <summary>
    ''' Passes Nothing instead of GreskaProv, as do txtKtoAnal, txtPatMan, txtPatRef, txtKupSabl and
    ''' txtTekReg.
    ''' </summary>
    Private WithEvents txtSifBan As New TugaSifra("Banki", 6, txtImeBan, Nothing)
    Private txtSmetka As New OpstTextBox
    Private WithEvents txtImeKor As New StrTextBox(30, "", True, GreskaProv)
    Private WithEvents txtIBAN As New StrTextBox(25, "", True, GreskaProv)
    Private lblKtoAnal As New System.Windows.Forms.Label
    ''' <summary>
    ''' Must precede txtKtoAnal, which takes this label in its initializer.
    ''' </summary>
    Private lblImeKtoAnal As New System.Windows.Forms.Label
    Private WithEvents txtKtoAnal As New TugaSifra("Anal", 10, lblImeKtoAnal, Nothing)
    Private lblSifra As New System.Windows.Forms.Label
    Private lblImeKup As New System.Windows.Forms.Label
    Private lblImeKup2 As New System.Windows.Forms.Label
    Private lblAltIme As New System.Windows.Forms.Label
    Private lblAdresa As New System.Windows.Forms.Label
    Private lblAdresa2 As New System.Windows.Forms.Label
    Private lblAltAdresa As New System.Windows.Forms.Label
    Private lblPosta As New System.Windows.Forms.Label
    Private lblMesto As New System.Windows.Forms.Label
    Private lblZemja As New System.Windows.Forms.Label
    Private lblIspMesto As New System.Windows.Forms.Label
    Private lblIspZemja As New System.Windows.Forms.Label
    Private lblTel As New System.Windows.Forms.Label
    Private lblTel1 As New System.Windows.Forms.Label
    Private lblFax As New System.Windows.Forms.Label
    Private lblEMail As New System.Windows.Forms.Label
    Private lblWeb As New System.Windows.Forms.Label
    Private lblZiro As New System.Windows.Forms.Label
    Private lblBanka As New System.Windows.Forms.Label
    Private lblZiro2 As New System.Windows.Forms.Label
    Private lblBanka2 As New System.Windows.Forms.Label
    Private lblDanocen As New System.Windows.Forms.Label
    Private lblPatnici As New System.Windows.Forms.Label
    Private lblPatnici2 As New System.Windows.Forms.Label
    Private lblUces As New System.Windows.Forms.Label
    Private lblGrad As New System.Windows.Forms.Label
    Private lblRok As New System.Windows.Forms.Label
    Private lblKasa As New System.Windows.Forms.Label
    Private lblKojaCena As New System.Windows.Forms.Label
    Private lblLista As New System.Windows.Forms.Label
    Private lblNivo As New System.Windows.Forms.Label
    Private lblImeNivo As New System.Windows.Forms.Label
    ''' <summary>
    ''' The label lblImeNivo above is not passed to this combo box, unlike the labels given to the
    ''' TugaSifra pickers.
    ''' </summary>
    Private WithEvents lstNivo As New OpstTugaComboBox("Nivo", False, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    Private lblKojaSmetka As New System.Windows.Forms.Label
    Private lblKanalProd As New System.Windows.Forms.Label
    Private WithEvents lstKanalProd As New OpstTugaComboBox("TipKomint", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    Private lblSifVPJ As New System.Windows.Forms.Label
    Private WithEvents lstSifVPJ As New OpstTugaComboBox("VidProdObj", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    Private WithEvents cmdKomStrana As New System.Windows.Forms.Button
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private grboxDrPod As New System.Windows.Forms.GroupBox
    Private grboxKraj As New System.Windows.Forms.GroupBox
    Private grboxVtorTab As New System.Windows.Forms.GroupBox
    Private grboxPodelba As New System.Windows.Forms.GroupBox
    Private lblKomintPat As New System.Windows.Forms.Label
    Private WithEvents lstKomintPat As New OpstChkListBox
    Private WithEvents txtEMail2 As New StrTextBox(40, "", True, GreskaProv)
    Private WithEvents txtEMail3 As New StrTextBox(40, "", True, GreskaProv)
    ''' <summary>
    ''' Starts empty and is not read from TekParam, unlike the setting fields at the top.
    ''' </summary>
    Private sPoraka As String = ""
    Private lblLimitDolzi As New System.Windows.Forms.Label
    Private WithEvents txtLimitDolzi As New NumTextBox("0+")
    ''' <summary>
    ''' The first tab page gets an empty string argument, while every other OpstEdenTabPage here,
    ''' including MojTabDM5, gets "NC".
    ''' </summary>
    Private WithEvents MojTabOsnPod As New OpstEdenTabPage("")
    Private WithEvents MojTabVtor As New OpstEdenTabPage("NC")
    Private WithEvents MojTabKontakt As New OpstEdenTabPage("NC")
    Private WithEvents MojTabBanki As New OpstEdenTabPage("NC")
    Private WithEvents MojTabPodelba As New OpstEdenTabPage("NC")
    Private WithEvents MojTabKomerc As New OpstEdenTabPage("NC")
    ''' <summary>
    ''' These three strings and PonistiPriPotvrda start empty or False here. Nothing in these
    ''' declarations reads them from TekParam.
    ''' </summary>
    Private VnesiMatVoCen As String = ""
    Private OdmaPrenos As String = ""
    Private Turni As String = ""
    Private PonistiPriPotvrda As Boolean = False
    ''' <summary>
    ''' The picture box and the context menu on the next line are both WithEvents, so Handles
    ''' clauses in this class can attach to their events.
    ''' </summary>
    Private WithEvents pboxSlika As New System.Windows.Forms.PictureBox
    Private WithEvents DesnoMeniSlika As New System.Windows.Forms.ContextMenu
    Private WithEvents cmdGrKup As New System.Windows.Forms.Button
    Private lblTolerDenaDosp As New System.Windows.Forms.Label
    Private WithEvents txtTolerDenaDosp As New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)
    Private WithEvents cmdKomercUsl As New System.Windows.Forms.Button
    Private WithEvents MojTabDM5 As New OpstEdenTabPage("NC")
    Private lblPatMan As New System.Windows.Forms.Label
    ''' <summary>
    ''' Each label here and at the matching lines for txtPatRef, txtKupSabl and txtTekReg is
    ''' declared on the line just before the picker that receives it, which keeps the initialization
    ''' order valid.
    ''' </summary>
    Private lblImePatMan As New System.Windows.Forms.Label
    Private WithEvents txtPatMan As New TugaSifra("Patnici", 4, lblImePatMan, Nothing, True)
    Private lblPatRef As New System.Windows.Forms.Label
    Private lblImePatRef As New System.Windows.Forms.Label
    Private WithEvents txtPatRef As New TugaSifra("Patnici", 4, lblImePatRef, Nothing, True)
    Private lblTipCenaDatum As New System.Windows.Forms.Label
    Private WithEvents txtTipCenaDatum As New StrTextBox(1, "NP", False, Nothing)
    ''' <summary>
    ''' The only Label declared WithEvents, so its events can be handled through a Handles clause.
    ''' </summary>
    Private WithEvents lblImeTipCenaDatum As New System.Windows.Forms.Label
    Private lblKupSabl As New System.Windows.Forms.Label
    Private lblImeKupSabl As New System.Windows.Forms.Label
    Private WithEvents txtKupSabl As New TugaSifra("Komint", 6, lblImeKupSabl, Nothing)
    Private WithEvents cmdKopirajSabl As New System.Windows.Forms.Button
    Private lblDatKomPoc As New System.Windows.Forms.Label
    ''' <summary>
    ''' Both date boxes use the same OgranicuvanjaDatum.Nema option.
    ''' </summary>
    Private WithEvents txtDatKomPoc As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatKomKr As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblGLN As New System.Windows.Forms.Label
    Private WithEvents txtGLN As New StrTextBox(20, "", True, GreskaProv)
    Private lblPriemPoNar As New System.Windows.Forms.Label
    Private WithEvents txtPriemPoNar As New StrTextBox(1, "DN", False, GreskaProv)
    Private lblTekReg As New System.Windows.Forms.Label
    Private lblImeTekReg As New System.Windows.Forms.Label
    ''' <summary>
    ''' Takes "Gregion" with a lowercase r, while lstRegion uses "GRegion". Keep the exact strings
    ''' when editing either one.
    ''' </summary>
    Private WithEvents txtTekReg As New TugaSifra("Gregion", 4, lblImeTekReg, Nothing)
#End Region

    ''' <summary>
    ''' The constructor forwards both arguments unchanged to MaskOpst and then passes LokObj alone
    ''' to CistNov. AktMoznost is used only by the base constructor.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaKomint, ByVal AktMoznost As String)
        ' Must be the first statement, as VB requires. All field initializers in this class run
        ' right after this call returns.
        MyBase.New(LokObj, AktMoznost)
        ' Runs after every initializer above, so all settings, the ErrorProvider and every control
        ' field are already created. It receives the same LokObj object that was given to the base
        ' constructor.
        CistNov(LokObj)
    End Sub

End Class
