' Edits one record of document layout settings held in a BazaIzmLogo object. The record covers the
' document type and its codes, a logo image, header texts, x/y positions and sizes for several
' blocks, fonts, display flags, decimal counts and paper size. NacrtajEkran builds four tabs of
' fields through the base-class layout helpers, and DrugoLoad then sets the sizes, positions and
' label texts that the helpers leave. Data moves both ways through the shared MoiIzmLogo object.
' MoiNalozi_DodeliOdObj copies its properties into the controls, both when the object raises
' DodeliOdObj and when OdPocetok calls it after Odnovo. The Validated, CheckedChanged and Click
' handlers write single values back as the user leaves or changes a control. The item order of
' lstTipObr and lstPodr is fixed, and the load code sets items by index, so both lists must be
' filled before any values are loaded.
Imports WTrgP.TekProm

''' <summary>
''' Overrides the MaskOpst hooks NacrtajEkran, DrugoLoad, OdPocetok and the button and height
''' queries. Everything else is private wiring between controls and MoiIzmLogo.
''' </summary>
Public Class MaskIzmLogo
    Inherits WTrgP.MaskOpst
    ''' <summary>
    ''' One error provider is shared by every TugaSifra and StrTextBox below. NacrtajEkran sets its
    ''' ContainerControl to this form so the error icons belong to it.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' KojaFirma and CijaFakt are trimmed once here and then compared with fixed codes in
    ''' NacrtajEkran and txtPrikAltSif_Validated.
    ''' </summary>
    Private KojaFirma As String = TekParam.KojaFirma.Trim
    Private CijaFakt As String = TekParam.ZemiStr("CijaFakt").Trim
    ''' <summary>
    ''' bTezTransp and LogoSpecForma are not trimmed, so only an exact "D" turns on the weight
    ''' override and the special-form text field.
    ''' </summary>
    Private bTezTransp As String = TekParam.ZemiStr("tez_transp")
    Private LogoSpecForma As String = TekParam.ZemiStr("LogoSpecForma")
    ''' <summary>
    ''' Each tab page starts with an empty caption. NacrtajEkran attaches MojTabPrv, MojTabTret,
    ''' MojTabPrik and MojTabVtor to MojTabCel in that order, giving each one a resource key.
    ''' </summary>
    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("")
    Private WithEvents MojTabPrv As New OpstEdenTabPage("")
    Private WithEvents MojTabVtor As New OpstEdenTabPage("")
    Private WithEvents MojTabTret As New OpstEdenTabPage("")
    Private WithEvents MojTabPrik As New OpstEdenTabPage("")
    ''' <summary>
    ''' Both dialogs are created once and reused on every click, so FontDlg opens with the font
    ''' picked the last time.
    ''' </summary>
    Private OpenFileDialog1 As New OpenFileDialog
    Private FontDlg As New FontDialog
    ''' <summary>
    ''' In a VB declaration such as "a, b As New GroupBox", each name gets its own new instance, so
    ''' these four group boxes are separate objects. The same holds for the paired label
    ''' declarations further down.
    ''' </summary>
    Private grboxSave, grboxManage, grboxLogo, grboxKomint As New GroupBox
    Private lblTipObr As New Label
    Private WithEvents lstTipObr As New OpstChkListBox
    Private lblSifOe, lblImeOe As New Label
    Private WithEvents txtSifOe As New TugaSifra("OrgEd", 3, lblImeOe, GreskaProv)
    Private lblSifDok, lblImeSifDok As New Label
    ''' <summary>
    ''' txtSifDok and txtTipNar both feed the single Sifra_Dok property. Which box is used depends
    ''' on whether list item 1, 13 or 29 of lstTipObr is checked.
    ''' </summary>
    Private WithEvents txtSifDok As New TugaSifra("TipDok", 6, lblImeSifDok, GreskaProv)
    Private lblTipNar, lblImeTipNar As New Label
    Private WithEvents txtTipNar As New TugaSifra("TipNarac", 6, lblImeTipNar, GreskaProv)
    Private lblPBoxSave As New Label
    Private WithEvents picboxSave As New PictureBox
    Private WithEvents lblBtnBrowse As New Label
    Private WithEvents btnBrowse As New Button
    Private lblFilePath, lblMail As New Label
    Private WithEvents txtMail As New OpstTextBox
    Private lblVisSir As New Label
    Private WithEvents txtVisLogo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 4)
    Private WithEvents txtSirLogo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 4)
    Private lblLefTop As New Label
    Private WithEvents txtLeftLogo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 4)
    Private WithEvents txtTopLogo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 4)
    Private lblVSKomint As New Label
    Private WithEvents txtVisKomint As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 4)
    Private WithEvents txtSirKomint As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 4)
    Private lblLTKomint As New Label
    Private WithEvents txtLeftKomint As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 5)
    Private WithEvents txtTopKomint As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 4)
    Private lblVSSlob As New Label
    Private WithEvents txtVisSlob As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 4)
    Private WithEvents txtSirSlob As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 5)
    Private lblLTSlob As New Label
    Private WithEvents txtLeftSlob As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 4)
    Private WithEvents txtTopSlob As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 4)
    Private lblAdresa As New Label
    Private WithEvents txtAdresa As New OpstTextBox
    Private lblMesto As New Label
    Private WithEvents txtMesto As New OpstTextBox
    Private lblBanka As New Label
    Private WithEvents txtBanka As New OpstTextBox
    Private lblZiro As New Label
    Private WithEvents txtZiro As New OpstTextBox
    Private lblDDVBroj As New Label
    Private WithEvents txtDDVBroj As New OpstTextBox
    Private lblTel As New Label
    Private WithEvents txtTel As New OpstTextBox
    Private lblImePret As New Label
    Private WithEvents txtImePret As New OpstTextBox
    Private lblText1 As New Label
    Private WithEvents txtText1 As New OpstTextBox
    Private lblText2 As New Label
    Private WithEvents txtText2 As New OpstTextBox
    Private lblText3 As New Label
    Private WithEvents txtText3 As New OpstTextBox
    Private lblText4 As New Label
    Private WithEvents txtText4 As New OpstTextBox
    Private lblLTDolu4 As New Label
    Private WithEvents txtLDolu4 As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 4)
    Private WithEvents txtTDolu4 As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 4)
    Private lblText5 As New Label
    Private WithEvents txtText5 As New OpstTextBox
    Private lblLTDolu5 As New Label
    Private WithEvents txtLDolu5 As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 4)
    Private WithEvents txtTDolu5 As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 4)
    Private lblText6 As New Label
    Private WithEvents txtText6 As New OpstTextBox
    Private lblLTDolu6 As New Label
    Private WithEvents txtLDolu6 As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 4)
    Private WithEvents txtTDolu6 As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 4)
    Private lblText7 As New Label
    Private WithEvents txtText7 As New OpstTextBox
    Private lblLTDolu7 As New Label
    Private WithEvents txtLDolu7 As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 4)
    Private WithEvents txtTDolu7 As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 4)
    Private grboxTDolu, grboxHeader As New GroupBox
    Private lblFontPret, lblImeFontPret As New Label
    Private WithEvents cmdFontPret As New Button
    Private lblFontNsl, lblImeFontNsl As New Label
    Private WithEvents cmdFontNsl As New Button
    Private lblFontEMail, lblImeFontEMail As New Label
    Private WithEvents cmdFontEMail As New Button
    Private grboxDetails As New GroupBox
    Private lblFontKomint, lblImeFontKomint As New Label
    Private WithEvents cmdFontKomint As New Button
    Private lblFontSlTekst, lblImeFontSlTekst As New Label
    Private WithEvents cmdFontSlTekst As New Button
    Private lblFontDospeva, lblImeFontDospeva As New Label
    Private WithEvents cmdFontDospeva As New Button
    Private grboxFooter As New GroupBox
    Private lblFontDolu1, lblImeFontDolu1 As New Label
    Private WithEvents cmdFontDolu1 As New Button
    Private lblFontDolu2, lblImeFontDolu2 As New Label
    Private WithEvents cmdFontDolu2 As New Button
    Private grboxPrikazi As New GroupBox
    Private lblPrikPakuv As New Label
    Private WithEvents chPrikPakuv As New OpstCheckBox
    Private lblPrikKomint As New Label
    Private WithEvents chPrikKomint As New OpstCheckBox
    Private lblPrikAltIme As New Label
    Private WithEvents chPrikAltIme As New OpstCheckBox
    Private WithEvents chIznSoBukvi As New OpstCheckBox
    Private lblPrikBarKod As New Label
    Private WithEvents chPrikBarKod As New OpstCheckBox
    Private lblPrikSubPoTarifi As New Label
    Private WithEvents chPrikSubPoTarifi As New OpstCheckBox
    Private lblPrikNeispArt As New Label
    Private WithEvents chPrikNeispArt As New OpstCheckBox
    Private WithEvents chPrikKontrBr As New OpstCheckBox
    Private WithEvents chPrikVremePec As New OpstCheckBox
    Private WithEvents chPrikBTezina As New OpstCheckBox
    Private WithEvents chPrikNTezina As New OpstCheckBox
    Private lblPrikDob As New Label
    Private WithEvents chPrikDob As New OpstCheckBox
    Private lblPrikAltImeKup As New Label
    Private WithEvents chPrikAltImeKup As New OpstCheckBox
    Private lblPresmPak, lblPresmPakOpis As New Label
    Private WithEvents txtPresmPak As New StrTextBox(1, "NDBA", False, GreskaProv)
    Private lblPrikAltSif, lblPrikAltSifOpis As New Label
    Private WithEvents txtPrikAltSif As New StrTextBox(1, "NDTA", False, GreskaProv)
    Private lblMemoGore As New Label
    Private WithEvents chMemoGore As New OpstCheckBox
    Private lblVisMemoGore As New Label
    Private WithEvents txtVisMemoGore As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 4)
    Private lblMemoDolu As New Label
    Private WithEvents chMemoDolu As New OpstCheckBox
    Private lblVisMemoDolu As New Label
    Private WithEvents txtVisMemoDolu As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 4)
    Private grboxMemo As New GroupBox
    Private lblDecKolic As New Label
    ''' <summary>
    ''' When the stored value is empty or DBNull, DodeliOdObj fills this box with "3" and txtDecCena
    ''' with "2". The trimmed text is written back on Validated.
    ''' </summary>
    Private WithEvents txtDecKolic As New StrTextBox(1, "0123456", False, GreskaProv)
    Private lblDecCena As New Label
    Private WithEvents txtDecCena As New StrTextBox(1, "01323456", False, GreskaProv)
    Private grboxDecimali As New GroupBox
    Private lblKasa As New Label
    Private WithEvents txtKasa As New OpstTextBox
    Private lblLeftOff As New Label
    Private WithEvents txtLeftOff As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 4)
    Private lblPatnikDaNe, lblPatnikDaNeOpis As New Label
    Private WithEvents txtPatnikDaNe As New StrTextBox(1, "SND", False, GreskaProv)
    Private lblDopTekst As New Label
    ''' <summary>
    ''' A multi-line box. DrugoLoad sets its height to 90, and NacrtajEkran adds it only for one
    ''' firm code.
    ''' </summary>
    Private WithEvents txtDopTekst As New OpstTextMultBox("D")
    Private lblLDopTekst As New Label
    Private WithEvents txtLDopTekst As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 4)
    Private WithEvents txtTDopTekst As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 4)
    Private lblSpecFormaPec As New Label
    Private WithEvents txtSpecFormaPec As New OpstTextBox
    Private lblPodr As New Label
    Private WithEvents lstPodr As New OpstListBox
    Private lblPaperSize As New Label
    Private WithEvents txtPaperSize As New OpstTextBox
    Private sPoraka As String = ""
    ''' <summary>
    ''' Declared WithEvents so that MoiNalozi_DodeliOdObj is wired to this object's DodeliOdObj
    ''' event. It refers to the same object the constructor passes to the base class.
    ''' </summary>
    Private WithEvents MoiIzmLogo As BazaIzmLogo
    ''' <summary>
    ''' Holds the last "name/size/style" text split by a font button. Each font click overwrites it
    ''' before reading its three parts.
    ''' </summary>
    Private sFont() As String
    ''' <summary>
    ''' bResetirajDrugoPriNov is switched off on the object before the controls exist. MoiIzmLogo is
    ''' assigned last, and WithEvents handlers attach only at that assignment, so DodeliOdObj events
    ''' raised earlier in construction do not reach MoiNalozi_DodeliOdObj.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaIzmLogo, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        LokObj.bResetirajDrugoPriNov = False
        InitializeComponent()
        MoiIzmLogo = LokObj
    End Sub

    ''' <summary>
    ''' Builds the tab pages in the order Prv, Tret, Prik, Vtor. Inside each tab, NovGroup opens a
    ''' group, DodPole and DodPoleOpis append label/control rows, and ZavrsiGroup closes it with a
    ''' width. Rows with the key "prazen" whose labels need text get it in DrugoLoad. Where
    ''' DodPoleDesnoTxt reuses the label of the row before, the two boxes share that label, which
    ''' DrugoLoad sets to an "x / y" or "width / height" caption.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-konfceni", 600, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovTabCelAnchorGore(MojTabCel, 510)
        NovTabEden("priv-vnes", MojTabPrv, MojTabCel)
        NovContainer(MojTabPrv)

        NovGroup(grboxSave, MojTabPrv, "prazen")
        ' The document-type check list comes first. Its items are added later by PopolniListi from
        ' DrugoLoad, not here.
        DodPole("prazen", 13, lblTipObr, lstTipObr)
        DodPoleOpis("p-OE", 6, lblSifOe, txtSifOe, lblImeOe, 10)
        DodPoleOpis("p-TD", 6, lblSifDok, txtSifDok, lblImeSifDok, 10)
        DodPoleOpis("p-tipnar", 6, lblTipNar, txtTipNar, lblImeTipNar, 10)
        DodPole("Ime", 22, lblImePret, txtImePret)
        DodPole("m-adresa", 15, lblAdresa, txtAdresa)
        DodPole("m-mesto", 15, lblMesto, txtMesto)
        DodPole("m-banka", 22, lblBanka, txtBanka)
        DodPole("m-ziro", 22, lblZiro, txtZiro)
        DodPole("m-ddvbroj", 22, lblDDVBroj, txtDDVBroj)
        DodPole("m-tel", 22, lblTel, txtTel)
        DodPole("m-mail", 22, lblMail, txtMail)
        DodPole("p-fra_left", 7, lblLeftOff, txtLeftOff)
        ' The kasa row is built here, but DrugoLoad hides it. Only lstTipObr_Validated shows it
        ' again, when item 0, 1, 3 or 31 is checked.
        DodPole("p-kasa", 10, lblKasa, txtKasa)

        NadoluTekMe(1)
        ZavrsiGroup(440)
        ' Where the helpers put this group and grboxLogo does not matter: DrugoLoad moves both
        ' into a column to the right of grboxSave.
        NovGroup(grboxKomint, MojTabPrv, "prazen")
        DodPole("p-do_komint", 7, lblVSKomint, txtSirKomint)
        DodPole("prazen", 7, lblLTKomint, txtLeftKomint)
        ' txtLeftKomint and txtTopKomint share lblLTKomint and hold the X and Y values that
        ' DodeliOdObj reads from LeftKom and TopKom.
        DodPoleDesnoTxt(1, 7, lblLTKomint, txtTopKomint)

        DodPole("p-slob_tekst", 7, lblVSSlob, txtSirSlob)
        DodPole("prazen", 7, lblLTSlob, txtLeftSlob)
        DodPoleDesnoTxt(1, 7, lblLTSlob, txtTopSlob)
        ZavrsiGroup(360)

        NovGroup(grboxLogo, MojTabPrv, "p-logo")
        DodPole("p-logo_baraj", 10, lblPBoxSave, picboxSave)
        NadoluTekMe(3)
        DodPole("prazen", 7, lblVisSir, txtSirLogo)
        DodPoleDesnoTxt(1, 7, lblVisSir, txtVisLogo)
        DodPole("prazen", 7, lblLefTop, txtLeftLogo)
        DodPoleDesnoTxt(1, 7, lblLefTop, txtTopLogo)
        ' lblBtnBrowse is the label for both the file-path row and the browse-button row.
        ' DrugoLoad hides it and moves lblFilePath 160 pixels left to fill the gap.
        DodPole("prazen", 30, lblBtnBrowse, lblFilePath)
        DodPole("prazen", 7, lblBtnBrowse, btnBrowse)
        NadoluTekMe(1)
        ZavrsiGroup(360)

        NovTabEden("p-dr_podat", MojTabTret, MojTabCel)
        NovContainer(MojTabTret)
        NovGroup(grboxTDolu, MojTabTret, "prazen")
        DodPole("p-txt2", 56, lblText2, txtText2)
        DodPole("p-txt3", 56, lblText3, txtText3)
        DodPole("p-txt4", 56, lblText4, txtText4)
        ' The special-form text row exists only for certain firm codes, for two CijaFakt codes, or
        ' when the LogoSpecForma parameter is exactly "D". Without the row, DodeliOdObj still
        ' fills txtSpecFormaPec, but the box never appears, so the user cannot change
        ' SpecFormaTekst.
        If KojaFirma = "CALNOREL" OrElse KojaFirma = "MIA" OrElse KojaFirma = "DEL" _
         OrElse CijaFakt = "SWM" OrElse CijaFakt = "SAM" OrElse LogoSpecForma = "D" Then
            DodPole("p-spec_tekst", 56, lblSpecFormaPec, txtSpecFormaPec)
        End If
        DodPole("prazen", 7, lblLTDolu4, txtLDolu4)
        DodPoleDesnoTxt(1, 7, lblLTDolu4, txtTDolu4)
        DodPole("p-txt5", 56, lblText5, txtText5)
        DodPole("prazen", 7, lblLTDolu5, txtLDolu5)
        DodPoleDesnoTxt(1, 7, lblLTDolu5, txtTDolu5)
        DodPole("p-txt6", 56, lblText6, txtText6)
        DodPole("prazen", 7, lblLTDolu6, txtLDolu6)
        DodPoleDesnoTxt(1, 7, lblLTDolu6, txtTDolu6)
        DodPole("p-txt7", 56, lblText7, txtText7)
        DodPole("prazen", 7, lblLTDolu7, txtLDolu7)
        DodPoleDesnoTxt(1, 7, lblLTDolu7, txtTDolu7)
        ' The extra multi-line text and its X/Y boxes are added only for one firm code. For other
        ' firms DodeliOdObj still loads DopTekst, LDopTxt and TDopTxt into the hidden boxes.
        If KojaFirma = "JPAU" Then
            DodPole("p-dop_txt", 34, lblDopTekst, txtDopTekst)
            NadoluTekMe(3)
            DodPole("prazen", 7, lblLDopTekst, txtLDopTekst)
            DodPoleDesnoTxt(1, 7, lblLDopTekst, txtTDopTekst)
        End If
        ' The label text "Paper Size" is set in DrugoLoad as a literal, not from resources.
        DodPole("prazen", 16, lblPaperSize, txtPaperSize)
        ZavrsiGroup(830)

        NovTabEden("p-prik", MojTabPrik, MojTabCel)
        NovContainer(MojTabPrik)
        NovGroup(grboxMemo, MojTabPrik, "p-memo")
        DodPole("p-memogore", 4, lblMemoGore, chMemoGore)
        DodPoleDesnoTxt(1, 5, lblMemoGore, txtVisMemoGore)
        DodPole("p-memodolu", 4, lblMemoDolu, chMemoDolu)
        DodPoleDesnoTxt(1, 5, lblMemoDolu, txtVisMemoDolu)
        ZavrsiGroup(400)
        ' The checkbox group holds the display flags. Each flag is written back as a one-letter
        ' code by its own handler.
        NovGroupCheckBox(grboxPrikazi, MojTabPrik, "p-prik")
        DodPoleCheckBox("komint", chPrikKomint)
        DodPoleCheckBox("p-pak", chPrikPakuv)
        DodPoleCheckBox("m-dobavuvac", chPrikDob)
        DodPoleCheckBox("p-alt_ime", chPrikAltIme)
        DodPoleCheckBox("p-prik_izn_bukvi", chIznSoBukvi)
        DodPoleCheckBox("p-bar", chPrikBarKod)
        DodPoleCheckBox("p-rekap_potarifi", chPrikSubPoTarifi)
        DodPoleCheckBox("p-neisp_art", chPrikNeispArt)
        DodPoleCheckBox("p-kontrbr_rok", chPrikKontrBr)
        DodPoleCheckBox("p-vreme", chPrikVremePec)
        DodPoleCheckBox("mp-bruto", chPrikBTezina)
        DodPoleCheckBox("mp-neto", chPrikNTezina)
        ' This checkbox is added but hidden in DrugoLoad. lstTipObr_Validated shows it only when
        ' list item 4 is the checked type.
        DodPoleCheckBox("prik-altime-kup", chPrikAltImeKup)
        ZavrsiGroupCheckBox(190)

        ' These four rows sit outside any group box. DrugoLoad moves lblPodr and lstPodr below
        ' grboxDecimali.
        NovBezGroup()
            DodPoleMe("p-presm_pak", 2, lblPresmPak, txtPresmPak, lblPresmPakOpis, "presmpak_opis")
            DodPoleMe("p-prik_alt_sif", 2, lblPrikAltSif, txtPrikAltSif, lblPrikAltSifOpis, "p-da_ne_tuga")
            DodPoleMe("p-prik_patnik", 2, lblPatnikDaNe, txtPatnikDaNe, lblPatnikDaNeOpis, "p-patnik_dane")
            DodPoleMe("p-podr", 12, lblPodr, lstPodr)
        ZavrsiNovBezGroup()

        NovGroup(grboxDecimali, MojTabPrik, "p-br_decimali")
        ' Unlike the other rows, the quantity label key comes from AltIm.NajdiOpcImeMaska instead
        ' of a fixed key.
        DodPole(AltIm.NajdiOpcImeMaska("p-kolicina"), 2, lblDecKolic, txtDecKolic)
        DodPole("m-cena", 2, lblDecCena, txtDecCena)

        ZavrsiGroup(210)
        NovTabEden("p-font", MojTabVtor, MojTabCel)
        NovContainer(MojTabVtor)
        NovGroup(grboxHeader, MojTabVtor, "p-header")
        DodPole("p-ime_firma", 7, lblFontPret, cmdFontPret)
        DodPoleDesnoTxt(1, 20, lblFontPret, lblImeFontPret)
        ' NadoluTekMe takes fractional steps here, which gives a smaller gap between font rows
        ' than the step of 1 used before each group closes.
        NadoluTekMe(0.7)
        DodPole("p-dr_firma", 7, lblFontNsl, cmdFontNsl)
        DodPoleDesnoTxt(1, 20, lblFontNsl, lblImeFontNsl)
        NadoluTekMe(0.7)
        DodPole("m-mail", 7, lblFontEMail, cmdFontEMail)
        DodPoleDesnoTxt(1, 20, lblFontEMail, lblImeFontEMail)
        NadoluTekMe(1)
        ZavrsiGroup(500)
        NovGroup(grboxDetails, MojTabVtor, "p-details")
        DodPole("p-do_komint", 7, lblFontKomint, cmdFontKomint)
        DodPoleDesnoTxt(1, 20, lblFontKomint, lblImeFontKomint)
        NadoluTekMe(0.7)
        DodPole("m-datdosp", 7, lblFontDospeva, cmdFontDospeva)
        DodPoleDesnoTxt(1, 20, lblFontDospeva, lblImeFontDospeva)
        NadoluTekMe(0.7)
        DodPole("p-slob_tekst", 7, lblFontSlTekst, cmdFontSlTekst)
        DodPoleDesnoTxt(1, 20, lblFontSlTekst, lblImeFontSlTekst)
        NadoluTekMe(1)
        ZavrsiGroup(500)
        NovGroup(grboxFooter, MojTabVtor, "p-footer")
        DodPole("p-txt1", 7, lblFontDolu1, cmdFontDolu1)
        DodPoleDesnoTxt(1, 20, lblFontDolu1, lblImeFontDolu1)
        NadoluTekMe(0.7)
        DodPole("p-txt2", 7, lblFontDolu2, cmdFontDolu2)
        DodPoleDesnoTxt(1, 20, lblFontDolu2, lblImeFontDolu2)
        NadoluTekMe(1)
        ZavrsiGroup(500)
        txtSifDok.DelOdKluc = True
        txtTipNar.DelOdKluc = True
        txtSifOe.DelOdKluc = True

    End Sub
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return True
    End Function

    Protected Overrides Function TocnaVisina() As Integer
        Return 620
    End Function
    ''' <summary>
    ''' Runs after the layout is built. PopolniListi must fill lstTipObr before any load code calls
    ''' SetItemCheckState on its indices, and PopolniListiPodr must fill lstPodr before
    ''' lstPodr.SetSelected is called.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = lstTipObr
        ForsirajNajlevoNajgore()
        ' Widens the list by 100 pixels after the helper has sized it, so the long type names fit.
        lstTipObr.Width = lstTipObr.Width + 100
        PopolniListi()
        ' A fixed 150x110 preview. Loaded images use CenterImage, so larger pictures are cropped
        ' in the view, not scaled.
        picboxSave.Size = New System.Drawing.Size(150, 110)
        picboxSave.BorderStyle = BorderStyle.FixedSingle
        picboxSave.BackColor = System.Drawing.Color.White

        FormatBtn(btnBrowse, resTek.GetStrRob("p-baraj"))
        FormatBtn(cmdFontPret, resTek.GetStrRob("p-font"))
        FormatBtn(cmdFontEMail, resTek.GetStrRob("p-font"))
        FormatBtn(cmdFontNsl, resTek.GetStrRob("p-font"))
        FormatBtn(cmdFontKomint, resTek.GetStrRob("p-font"))
        FormatBtn(cmdFontSlTekst, resTek.GetStrRob("p-font"))
        FormatBtn(cmdFontDospeva, resTek.GetStrRob("p-font"))
        FormatBtn(cmdFontDolu1, resTek.GetStrRob("p-font"))
        FormatBtn(cmdFontDolu2, resTek.GetStrRob("p-font"))
        ' lblFilePath is shown bold, and from here its left edge is shifted 160 pixels into the
        ' space of the label that is hidden next.
        lblFilePath.Font = New Font(fontTekNum, 10, FontStyle.Bold)
        lblFilePath.Left = lblFilePath.Left - 160
        lblBtnBrowse.Visible = False
        lblPBoxSave.Height = lblPBoxSave.Height + 60

        ' grboxKomint is aligned to the top of grboxSave, 15 pixels to its right.
        grboxKomint.Top = grboxSave.Top
        grboxKomint.Left = grboxSave.Left + grboxSave.Width + 15

        ' grboxLogo goes under grboxKomint with a 15-pixel gap. This works because grboxKomint.Top
        ' was just set equal to grboxSave.Top. For example, with grboxSave.Top = 10 and
        ' grboxKomint.Height = 200, grboxLogo.Top = 225.
        grboxLogo.Top = grboxSave.Top + grboxKomint.Height + 15
        grboxLogo.Left = grboxSave.Left + grboxSave.Width + 15
        ' The form is widened by 200 pixels so the right-hand column of groups fits.
        Me.Width = Me.Width + 200

        ' Every font-name label is placed 5 pixels past the right edge of cmdFontPret. With
        ' FormatBtn giving every font button a width of 80, that is button left + 85. This lines
        ' them up only while all font buttons share cmdFontPret's Left.
        lblImeFontPret.Left = cmdFontPret.Left + cmdFontPret.Width + 5
        lblImeFontNsl.Left = cmdFontPret.Left + cmdFontPret.Width + 5
        lblImeFontKomint.Left = cmdFontPret.Left + cmdFontPret.Width + 5
        lblImeFontSlTekst.Left = cmdFontPret.Left + cmdFontPret.Width + 5
        lblImeFontDospeva.Left = cmdFontPret.Left + cmdFontPret.Width + 5
        lblImeFontDolu1.Left = cmdFontPret.Left + cmdFontPret.Width + 5
        lblImeFontDolu2.Left = cmdFontPret.Left + cmdFontPret.Width + 5
        lblImeFontEMail.Left = cmdFontPret.Left + cmdFontPret.Width + 5
        lblImeFontEMail.Font = New Font(fontTekNum, 10, FontStyle.Regular)
        lblImeFontPret.Font = New Font(fontTekNum, 10, FontStyle.Regular)
        lblImeFontNsl.Font = New Font(fontTekNum, 10, FontStyle.Regular)
        lblImeFontKomint.Font = New Font(fontTekNum, 10, FontStyle.Regular)
        lblImeFontSlTekst.Font = New Font(fontTekNum, 10, FontStyle.Regular)
        lblImeFontDospeva.Font = New Font(fontTekNum, 10, FontStyle.Regular)
        lblImeFontDolu1.Font = New Font(fontTekNum, 10, FontStyle.Regular)
        lblImeFontDolu2.Font = New Font(fontTekNum, 10, FontStyle.Regular)
        ' The caption reads width then height, matching the order NacrtajEkran added txtSirLogo
        ' and then txtVisLogo.
        lblVisSir.Text = resTek.GetStrRob("p-sirina") & " / " & resTek.GetStrRob("p-visina")
        ' X/Y captions are built the same way for each position pair. Each pair's first box is the
        ' X value and the second the Y value, as DodeliOdObj loads them.
        lblLefTop.Text = resTek.GetStrRob("p-x") & " / " & resTek.GetStrRob("p-y")
        lblLefTop.TextAlign = ContentAlignment.MiddleRight
        lblLTKomint.Text = resTek.GetStrRob("p-x") & " / " & resTek.GetStrRob("p-y")
        lblLTKomint.TextAlign = ContentAlignment.MiddleRight

        lblLTSlob.Text = resTek.GetStrRob("p-x") & " / " & resTek.GetStrRob("p-y")
        lblLTSlob.TextAlign = ContentAlignment.MiddleRight

        grboxHeader.Font = New Font(fontTekNum, 10, FontStyle.Bold)
        grboxDetails.Font = New Font(fontTekNum, 10, FontStyle.Bold)
        grboxFooter.Font = New Font(fontTekNum, 10, FontStyle.Bold)
        ' The kasa row starts hidden. Visibility changes only in lstTipObr_Validated.
        lblKasa.Visible = False : txtKasa.Visible = False
        lblLTDolu4.Text = resTek.GetStrRob("p-x") & " / " & resTek.GetStrRob("p-y")
        lblLTDolu4.TextAlign = ContentAlignment.MiddleRight
        lblLTDolu5.Text = resTek.GetStrRob("p-x") & " / " & resTek.GetStrRob("p-y")
        lblLTDolu5.TextAlign = ContentAlignment.MiddleRight
        lblLTDolu6.Text = resTek.GetStrRob("p-x") & " / " & resTek.GetStrRob("p-y")
        lblLTDolu6.TextAlign = ContentAlignment.MiddleRight
        lblLTDolu7.Text = resTek.GetStrRob("p-x") & " / " & resTek.GetStrRob("p-y")
        lblLTDolu7.TextAlign = ContentAlignment.MiddleRight

        Me.chMemoGore.Text = resTek.GetStrRob("p-da")
        Me.chMemoDolu.Text = resTek.GetStrRob("p-da")
        Me.txtMail.Font = New Font("Tahoma", 9)
        Me.txtDopTekst.Height = 90
        lblLDopTekst.Text = resTek.GetStrRob("p-x") & " / " & resTek.GetStrRob("p-y")
        lblLDopTekst.TextAlign = ContentAlignment.MiddleRight

        ' Puts the decimals group level with the display-flag group, 10 pixels to its right.
        grboxDecimali.Top = Me.grboxPrikazi.Top

        grboxDecimali.Left = Me.grboxPrikazi.Left + Me.grboxPrikazi.Width + 10
        ' lstPodr is filled here, and then it and its label are placed under grboxDecimali. The
        ' list starts 60 pixels before the right edge of lblPodr at the same top, so BringToFront
        ' keeps the list above the overlapping label.
        PopolniListiPodr()
        Me.lstPodr.Height = Me.lstPodr.Height + 5
        Me.lblPodr.Left = grboxDecimali.Left
        Me.lblPodr.Top = grboxDecimali.Top + grboxDecimali.Height + 10
        Me.lstPodr.Left = Me.lblPodr.Left + Me.lblPodr.Width - 60
        Me.lstPodr.Top = Me.lblPodr.Top

        Me.lstPodr.BringToFront()

        ' Hidden at load. Only lstTipObr_Validated can show it, when list item 4 is the checked
        ' type.
        chPrikAltImeKup.Visible = False


        lblPaperSize.Text = "Paper Size"
        txtPaperSize.Font = New Font(fontTekLat, 10)

    End Sub
    ''' <summary>
    ''' The order of these items fixes their indices, and other methods test those indices directly:
    ''' DodeliOdObj checks 0 to 34, txtSifDok_Validated and txtTipNar_Validated test 1, 13 and 29
    ''' (NA, DN, PP), lstTipObr_Validated tests 0, 1, 3, 4 and 31, txtKasa_Validated tests 0, and
    ''' lstPodr_Validated tests 3. Inserting or reordering an item here means updating all of those.
    ''' The second argument is the code that ends up in TipObr.
    ''' </summary>
    Private Sub PopolniListi()

        ' The display texts are hard-coded, not taken from resTek, unlike the other captions on
        ' this form. PopolniListaPocni and PopolniListaZavrsi bracket the additions, and the font
        ' is set after filling.
        With lstTipObr
            .PopolniListaPocni()
            .DodajElement("FAKTURA", "FA")
            .DodajElement("PROFAKTURA / NARACKA", "NA")
            .DodajElement("ISPRATNICA", "IS")
            .DodajElement("PRENOSNICA", "PR")
            .DodajElement("DEVIZNA FAKTURA", "DF")
            .DodajElement("DEVIZNA KALKULACIJA", "DK")
            .DodajElement("ODOBRENIE", "OD")
            .DodajElement("MK DEVIZNA FAKTURA", "DM")
            .DodajElement("DOKUMENT-MAGACIN TIP S", "KD")
            .DodajElement("OPOMENA", "OP")
            .DodajElement("OPOMENA PRED TU@BA", "OT")
            .DodajElement("IZVOD", "IZ")
            .DodajElement("ODOBRENIE PO FAKTURI", "OF")
            .DodajElement("DEVIZNA NARA^KA", "DN")
            .DodajElement("KONTROLEN LIST", "KL")
            .DodajElement("KOMPENZACIJA", "KO")
            .DodajElement("RABOTEN NALOG", "RN")
            .DodajElement("PAKING LISTA", "PL")
            .DodajElement("ODOBRENIE PO ARTIKLI", "OA")
            .DodajElement("CENOVNIK PO KOMINTENTI(D)", "CD")
            .DodajElement("IZJAVA ZA SOOBRAZNOST", "SO")
            .DodajElement("DOGOVOR", "DG")
            .DodajElement("ISPRATNICA PO DOGOVOR", "DI")
            .DodajElement("DOGOVOR-RATI", "DR")
            .DodajElement("KALKULACIJA", "KA")
            .DodajElement("PLT", "PT")
            .DodajElement("PRIEMEN LIST", "LI")
            .DodajElement("PRIEMNICA/TREBUVAWE", "TR")
            .DodajElement("TRANSPORTEN NALOG", "TN")
            .DodajElement("PROEKT-PONUDA", "PP")
            .DodajElement("BARANJE ZA KONFIRMACIJA", "BK")
            .DodajElement("SMETKA", "SM")
            .DodajElement("RAB.NALOG SUROVINI", "RS")
            .DodajElement("KAMATNI LISTI", "LK")
            .DodajElement("MARKETING FAKTURI", "MA")
            .PopolniListaZavrsi()
            .Font = New Font(fontTek, 9)
        End With
    End Sub
    ''' <summary>
    ''' Eight entries with the codes "", F, S, A, K, P, L and B at indices 0 to 7. DodeliOdObj maps
    ''' Podr to these indices, and lstPodr_Validated maps the index back. The binding reads getIme
    ''' and getKod from each ArrListBox, so those member names must stay as they are.
    ''' </summary>
    Private Sub PopolniListiPodr()

        Dim lPom1 As New ArrayList
        Me.lstPodr.Font = New Font(fontTekNum, 9)
        With lPom1
            .Add(New ArrListBox(resTek.GetStrRob(""), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-povnes"), "F"))
            .Add(New ArrListBox(resTek.GetStrRob("p-sif_art"), "S"))
            .Add(New ArrListBox(resTek.GetStrRob("Ime"), "A"))
            .Add(New ArrListBox(resTek.GetStrRob("m-dobavuvac"), "K"))
            .Add(New ArrListBox(resTek.GetStrRob("Podgrupa"), "P"))
            .Add(New ArrListBox(resTek.GetStrRob("Lokacija"), "L"))
            .Add(New ArrListBox(resTek.GetStrRob("brend"), "B"))

        End With
        With lstPodr
            .DataSource = lPom1
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub
    ''' <summary>
    ''' Clears every type check, selects the first lstPodr entry (empty code) and removes the
    ''' preview. It then calls Odnovo on the object and copies the object's values into the controls
    ''' by calling the load method directly, without waiting for the event. Focus returns to the
    ''' type list.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        lstTipObr.Decekiraj()
        Me.lstPodr.SetSelected(0, True)
        picboxSave.Image = Nothing
        MoiIzmLogo.Odnovo()
        MoiNalozi_DodeliOdObj()

        Me.ActiveControl = lstTipObr
    End Sub

    ''' <summary>
    ''' Copies every property of MoiIzmLogo into its control. It runs when the object raises
    ''' DodeliOdObj and when OdPocetok calls it. Setting Checked on controls with CheckedChanged
    ''' handlers also writes values back to the object during the load.
    ''' </summary>
    Private Sub MoiNalozi_DodeliOdObj() Handles MoiIzmLogo.DodeliOdObj
        Dim sPom As String = Konv.ObjVoStr(MoiIzmLogo.TipObr)  ' TipDok
        Dim i As Integer
        With MoiIzmLogo
            ' For the codes NA, PP and DN, the document code goes into txtTipNar and txtSifDok is
            ' cleared. For any other type code, including an empty one, it goes into txtSifDok and
            ' txtTipNar is cleared.
            If sPom = "NA" OrElse sPom = "PP" OrElse sPom = "DN" Then
                Me.txtTipNar.Text = Konv.ObjVoStr(.Sifra_Dok)
                Me.txtSifDok.Text = ""
            Else
                Me.txtSifDok.Text = Konv.ObjVoStr(.Sifra_Dok)
                txtTipNar.Text = ""
            End If
            Me.txtSifOe.Text = Konv.ObjVoStr(.Sifra_Oe)

            ' Each known code checks the list item at the index PopolniListi gave it. For example,
            ' "DN" checks item 13. A code not in the chain checks nothing. No other items are
            ' unchecked here; OdPocetok clears them with Decekiraj first.
            If sPom = "FA" Then
                lstTipObr.SetItemCheckState(0, CheckState.Checked)
            ElseIf sPom = "NA" Then
                lstTipObr.SetItemCheckState(1, CheckState.Checked)
            ElseIf sPom = "IS" Then
                lstTipObr.SetItemCheckState(2, CheckState.Checked)
            ElseIf sPom = "PR" Then
                lstTipObr.SetItemCheckState(3, CheckState.Checked)
            ElseIf sPom = "DF" Then
                lstTipObr.SetItemCheckState(4, CheckState.Checked)
            ElseIf sPom = "DK" Then
                lstTipObr.SetItemCheckState(5, CheckState.Checked)
            ElseIf sPom = "OD" Then
                lstTipObr.SetItemCheckState(6, CheckState.Checked)
            ElseIf sPom = "DM" Then
                lstTipObr.SetItemCheckState(7, CheckState.Checked)
            ElseIf sPom = "KD" Then
                lstTipObr.SetItemCheckState(8, CheckState.Checked)
            ElseIf sPom = "OP" Then
                lstTipObr.SetItemCheckState(9, CheckState.Checked)
            ElseIf sPom = "OT" Then
                lstTipObr.SetItemCheckState(10, CheckState.Checked)
            ElseIf sPom = "IZ" Then
                lstTipObr.SetItemCheckState(11, CheckState.Checked)
            ElseIf sPom = "OF" Then
                lstTipObr.SetItemCheckState(12, CheckState.Checked)
            ElseIf sPom = "DN" Then
                lstTipObr.SetItemCheckState(13, CheckState.Checked)
            ElseIf sPom = "KL" Then
                lstTipObr.SetItemCheckState(14, CheckState.Checked)
            ElseIf sPom = "KO" Then
                lstTipObr.SetItemCheckState(15, CheckState.Checked)
            ElseIf sPom = "RN" Then
                lstTipObr.SetItemCheckState(16, CheckState.Checked)
            ElseIf sPom = "PL" Then
                lstTipObr.SetItemCheckState(17, CheckState.Checked)
            ElseIf sPom = "OA" Then
                lstTipObr.SetItemCheckState(18, CheckState.Checked)

            ElseIf sPom = "CD" Then
                lstTipObr.SetItemCheckState(19, CheckState.Checked)
            ElseIf sPom = "SO" Then
                lstTipObr.SetItemCheckState(20, CheckState.Checked)
            ElseIf sPom = "DG" Then
                lstTipObr.SetItemCheckState(21, CheckState.Checked)
            ElseIf sPom = "DI" Then
                lstTipObr.SetItemCheckState(22, CheckState.Checked)
            ElseIf sPom = "DR" Then
                lstTipObr.SetItemCheckState(23, CheckState.Checked)
            ElseIf sPom = "KA" Then
                lstTipObr.SetItemCheckState(24, CheckState.Checked)
            ElseIf sPom = "PT" Then
                lstTipObr.SetItemCheckState(25, CheckState.Checked)
            ElseIf sPom = "LI" Then
                lstTipObr.SetItemCheckState(26, CheckState.Checked)
            ElseIf sPom = "TR" Then
                lstTipObr.SetItemCheckState(27, CheckState.Checked)
            ElseIf sPom = "TN" Then
                lstTipObr.SetItemCheckState(28, CheckState.Checked)
            ElseIf sPom = "PP" Then
                lstTipObr.SetItemCheckState(29, CheckState.Checked)
            ElseIf sPom = "BK" Then
                lstTipObr.SetItemCheckState(30, CheckState.Checked)

            ElseIf sPom = "SM" Then
                lstTipObr.SetItemCheckState(31, CheckState.Checked)
            ElseIf sPom = "RS" Then
                lstTipObr.SetItemCheckState(32, CheckState.Checked)
            ElseIf sPom = "LK" Then
                lstTipObr.SetItemCheckState(33, CheckState.Checked)
            ElseIf sPom = "MA" Then
                lstTipObr.SetItemCheckState(34, CheckState.Checked)
            End If

            ' Image.FromStream needs its stream for the image's lifetime. The picture is therefore
            ' copied into a new Bitmap inside the Using block, so the preview keeps working after
            ' the source image is disposed and the stream is closed.
            If Not IsNothing(.Picture) Then
                Dim ms As New System.IO.MemoryStream(.Picture)
                With picboxSave
                    Using img As System.Drawing.Image = System.Drawing.Image.FromStream(ms)
                        .Image = New System.Drawing.Bitmap(img)
                    End Using
                    .SizeMode = PictureBoxSizeMode.CenterImage
                    .BorderStyle = BorderStyle.Fixed3D
                End With
                ms.Close()

            End If
            ' PrikPakuv is a three-way code shared by two checkboxes. "N" clears both, "K" checks
            ' only chPrikDob, and any other value, including an empty one, checks only
            ' chPrikPakuv.
            If .PrikPakuv = "N" Then
                Me.chPrikPakuv.CheckState = CheckState.Unchecked
                Me.chPrikDob.CheckState = CheckState.Unchecked
            ElseIf .PrikPakuv = "K" Then
                Me.chPrikDob.CheckState = CheckState.Checked
                Me.chPrikPakuv.CheckState = CheckState.Unchecked
            Else
                Me.chPrikPakuv.CheckState = CheckState.Checked
                Me.chPrikDob.CheckState = CheckState.Unchecked
            End If

            'chPrikKomint
            If .PrikKomint = "N" Then
                chPrikKomint.CheckState = CheckState.Unchecked
            Else
                chPrikKomint.CheckState = CheckState.Checked
            End If

            'chPrikAltIme
            If .PrikAltIme = "D" Then
                chPrikAltIme.CheckState = CheckState.Checked
            Else
                chPrikAltIme.CheckState = CheckState.Unchecked
            End If

            ' "R" is shown as "D", so the user sees a single value for both.
            ' txtPrikAltSif_Validated decides whether a typed "D" is stored as "R" again.
            If .PrikAltSif = "D" OrElse .PrikAltSif = "R" Then
                txtPrikAltSif.Text = "D"
            Else
                txtPrikAltSif.Text = .PrikAltSif
            End If

            If .IznBukvi = "D" Then
                chIznSoBukvi.CheckState = CheckState.Checked
            Else
                chIznSoBukvi.CheckState = CheckState.Unchecked
            End If

            ' PrikBarKod, PrikKontrBr and PrikVremePec follow the same rule: only "N" leaves the
            ' box clear.
            If .PrikBarKod = "N" Then
                chPrikBarKod.CheckState = CheckState.Unchecked
            Else
                chPrikBarKod.CheckState = CheckState.Checked
            End If

            If .PrikKontrBr = "N" Then
                chPrikKontrBr.CheckState = CheckState.Unchecked
            Else
                chPrikKontrBr.CheckState = CheckState.Checked
            End If
            If .PrikVremePec = "N" Then
                chPrikVremePec.Checked = False
            Else
                chPrikVremePec.Checked = True
            End If

            ' "T" shows only the net box checked, "D" both, "B" or "P" only gross, and anything
            ' else neither. A box that actually changes state fires chPrikBTezina_CheckedChanged.
            ' So a stored "P" with tez_transp not "D" and both boxes previously clear is rewritten
            ' as "B" during the load.
            If .PrikTezina = "T" Then
                chPrikNTezina.Checked = True
                chPrikBTezina.Checked = False
            ElseIf .PrikTezina = "D" Then
                chPrikNTezina.Checked = True
                chPrikBTezina.Checked = True
            ElseIf .PrikTezina = "B" OrElse .PrikTezina = "P" Then
                chPrikBTezina.Checked = True
                chPrikNTezina.Checked = False
            Else
                chPrikBTezina.Checked = False
                chPrikNTezina.Checked = False
            End If

            If .PrikSubPoTarifi = "N" Then
                chPrikSubPoTarifi.CheckState = CheckState.Unchecked
            Else
                chPrikSubPoTarifi.CheckState = CheckState.Checked
            End If

            If .PrikNeispArt = "N" Then
                chPrikNeispArt.CheckState = CheckState.Unchecked
            Else
                chPrikNeispArt.CheckState = CheckState.Checked
            End If

            ' Text fields are copied through Konv.ObjVoStr, so the controls receive a string for
            ' each property.
            txtImePret.Text = Konv.ObjVoStr(.ImePret)
            txtAdresa.Text = Konv.ObjVoStr(.Adresa)
            txtMesto.Text = Konv.ObjVoStr(.Mesto)
            txtBanka.Text = Konv.ObjVoStr(.Banka)
            txtZiro.Text = Konv.ObjVoStr(.Ziro)
            txtDDVBroj.Text = Konv.ObjVoStr(.DDVBroj)
            txtTel.Text = Konv.ObjVoStr(.Telefon)
            txtMail.Text = Konv.ObjVoStr(.EMail)
            txtLeftOff.Text = Konv.ObjVoStr(.LeftOff)
            txtText2.Text = Konv.ObjVoStr(.Txt2)
            txtText3.Text = Konv.ObjVoStr(.Txt3)
            txtSpecFormaPec.Text = Konv.ObjVoStr(.SpecFormaTekst)
            txtText4.Text = Konv.ObjVoStr(.Txt4)
            txtText5.Text = Konv.ObjVoStr(.Txt5)
            txtText6.Text = Konv.ObjVoStr(.Txt6)
            txtText7.Text = Konv.ObjVoStr(.Txt7)
            txtLDolu4.Text = Konv.ObjVoStr(.LDolu4)
            txtTDolu4.Text = Konv.ObjVoStr(.TDolu4)
            txtLDolu5.Text = Konv.ObjVoStr(.LDolu5)
            txtTDolu5.Text = Konv.ObjVoStr(.TDolu5)
            txtLDolu6.Text = Konv.ObjVoStr(.LDolu6)
            txtTDolu6.Text = Konv.ObjVoStr(.TDolu6)
            txtLDolu7.Text = Konv.ObjVoStr(.LDolu7)
            txtTDolu7.Text = Konv.ObjVoStr(.TDolu7)
            txtLeftKomint.Text = Konv.ObjVoStr(.LeftKom)
            txtTopKomint.Text = Konv.ObjVoStr(.TopKom)
            txtSirKomint.Text = Konv.ObjVoStr(.KomSir)
            txtVisKomint.Text = Konv.ObjVoStr(.KomVis)

            txtLeftSlob.Text = Konv.ObjVoStr(.SlobX)
            txtTopSlob.Text = Konv.ObjVoStr(.SlobY)
            txtSirSlob.Text = Konv.ObjVoStr(.SlobSir)
            txtVisSlob.Text = Konv.ObjVoStr(.SlobVis)

            txtLeftLogo.Text = Konv.ObjVoStr(.LogoX)
            txtTopLogo.Text = Konv.ObjVoStr(.LogoY)
            txtVisLogo.Text = Konv.ObjVoStr(.LogoVis)
            txtSirLogo.Text = Konv.ObjVoStr(.LogoSir)


            ' Each font label is built as name/size/style joined by "/". The text therefore always
            ' holds two slashes, even when all three parts are empty, which the font-button
            ' handlers rely on when they split it into three pieces.
            lblImeFontPret.Text = Konv.ObjVoStr(.FIPret) & "/" & Konv.ObjVoStr(.FGPret) & "/" & Konv.ObjVoStr(.FSPret)
            lblImeFontNsl.Text = Konv.ObjVoStr(.FINsl) & "/" & Konv.ObjVoStr(.FGNsl) & "/" & Konv.ObjVoStr(.FSNsl)
            lblImeFontKomint.Text = Konv.ObjVoStr(.FIKom) & "/" & Konv.ObjVoStr(.FGKom) & "/" & Konv.ObjVoStr(.FSKom)
            lblImeFontSlTekst.Text = Konv.ObjVoStr(.FISlob) & "/" & Konv.ObjVoStr(.FGSlob) & "/" & Konv.ObjVoStr(.FSSlob)
            lblImeFontDospeva.Text = Konv.ObjVoStr(.FIDosp) & "/" & Konv.ObjVoStr(.FGDosp) & "/" & Konv.ObjVoStr(.FSDosp)
            lblImeFontDolu1.Text = Konv.ObjVoStr(.FITxt1) & "/" & Konv.ObjVoStr(.FGTxt1) & "/" & Konv.ObjVoStr(.FSTxt1)
            lblImeFontDolu2.Text = Konv.ObjVoStr(.FITxt2) & "/" & Konv.ObjVoStr(.FGTxt2) & "/" & Konv.ObjVoStr(.FSTxt2)
            lblImeFontEMail.Text = Konv.ObjVoStr(.FIMail) & "/" & Konv.ObjVoStr(.FGMail) & "/" & Konv.ObjVoStr(.FSMail)


            ' An empty or DBNull decimal count falls back to 3 for quantity and 2 for price.
            If .DecKolic = "" Or .DecKolic Is System.DBNull.Value Then
                txtDecKolic.Text = "3"
            Else
                txtDecKolic.Text = Konv.ObjVoStr(.DecKolic)
            End If
            If .DecCena = "" Or .DecCena Is System.DBNull.Value Then
                txtDecCena.Text = "2"
            Else
                txtDecCena.Text = Konv.ObjVoStr(.DecCena)
            End If
            Me.txtKasa.Text = .Kasa
            Me.txtPatnikDaNe.Text = .PatnikDN
            Me.txtPresmPak.Text = .PakVoKG
            ' chMemoGore is set before txtVisMemoGore. Unchecking fires chMemoGore_CheckedChanged,
            ' which blanks the height, and the stored height is written right after. If the order
            ' were swapped, a loaded height would be lost.
            If .MemoGoreDN = "D" Then
                chMemoGore.Checked = True
            Else
                chMemoGore.Checked = False
            End If
            txtVisMemoGore.Text = Konv.ObjVoStr(.VisMemoGore)

            If .MemoDoluDN = "D" Then
                chMemoDolu.Checked = True
            Else
                chMemoDolu.Checked = False
            End If

            txtVisMemoDolu.Text = Konv.ObjVoStr(.VisMemoDolu)
            Me.txtDopTekst.Text = Konv.ObjVoStr(.DopTekst)
            Me.txtLDopTekst.Text = Konv.ObjVoStr(.LDopTxt)
            Me.txtTDopTekst.Text = Konv.ObjVoStr(.TDopTxt)
            If .PrikAltImeKup = "N" Then
                chPrikAltImeKup.CheckState = CheckState.Unchecked
            Else
                chPrikAltImeKup.CheckState = CheckState.Checked
            End If

            ' G and P both select entry 5, because lstPodr_Validated stores G for entry 5 when
            ' list item 3 is checked. Any other code, including an empty one, selects entry 0.
            i = 0
            If .Podr = "F" Then
                i = 1
            ElseIf .Podr = "S" Then
                i = 2
            ElseIf .Podr = "A" Then
                i = 3
            ElseIf .Podr = "K" Then
                i = 4
            ElseIf .Podr = "P" Then
                i = 5
            ElseIf .Podr = "G" Then
                i = 5
            ElseIf .Podr = "L" Then
                i = 6
            ElseIf .Podr = "B" Then
                i = 7
            End If
            Me.lstPodr.SetSelected(i, True)
            Me.lstPodr.SelectedIndex = i

            txtPaperSize.Text = .PapSize
        End With


    End Sub
    ''' <summary>
    ''' Opens the picker in C:\ with two filters. FilterIndex is 1-based, so the JPEG filter is
    ''' preselected. Nothing changes if the dialog is cancelled.
    ''' </summary>
    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        With OpenFileDialog1
            .InitialDirectory = "C:\"
            .Filter = "Bitmaps|*.bmp|JPEGs|*.jpg"
            .FilterIndex = 2
        End With

        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim fmt As System.Drawing.Imaging.ImageFormat
            With picboxSave
                ' The old preview image is kept aside and disposed only after the new one is in
                ' place, so the PictureBox never points to a disposed image.
                Dim stara As System.Drawing.Image = .Image
                ' Image.FromFile keeps the file locked until the image is disposed. The picture is
                ' copied into a Bitmap and the loaded image is disposed at End Using, which
                ' releases the file. RawFormat is read before that disposal, so the bytes can be
                ' saved in the file's own format.
                Using img As System.Drawing.Image = System.Drawing.Image.FromFile(OpenFileDialog1.FileName)
                    fmt = img.RawFormat
                    .Image = New System.Drawing.Bitmap(img)
                End Using
                If stara IsNot Nothing Then stara.Dispose()
                .SizeMode = PictureBoxSizeMode.CenterImage
                .BorderStyle = BorderStyle.Fixed3D
            End With
            lblFilePath.Text = OpenFileDialog1.FileName
            Dim s() As String
            s = Split(lblFilePath.Text, "\")
            Array.Reverse(s)
            Dim ms As New System.IO.MemoryStream
            ' The preview bitmap is encoded into memory in the source format, and the resulting
            ' bytes become MoiIzmLogo.Picture.
            picboxSave.Image.Save(ms, fmt)
            Dim a() As Byte = ms.ToArray
            Me.MoiIzmLogo.Picture = a
            ms.Close()

        End If
    End Sub

    ''' <summary>
    ''' From here on, most handlers copy a control's value into the matching MoiIzmLogo property
    ''' when the control raises Validated, which it does after losing focus and passing validation.
    ''' </summary>
    Private Sub txtSifOe_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOe.Validated
        MoiIzmLogo.Sifra_Oe = txtSifOe.Text
    End Sub
    ''' <summary>
    ''' Both code boxes defer to each other using the same test. With item 1, 13 or 29 checked, this
    ''' handler runs txtTipNar_Validated, which stores txtTipNar and clears txtSifDok. Otherwise
    ''' this box's text is stored and txtTipNar is cleared. Because both handlers test the same
    ''' condition, the calls never bounce back and forth.
    ''' </summary>
    Private Sub txtSifDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifDok.Validated
        If lstTipObr.GetItemChecked(1) = True OrElse lstTipObr.GetItemChecked(13) = True OrElse lstTipObr.GetItemChecked(29) = True Then
            txtTipNar_Validated(sender, e)
        Else
            MoiIzmLogo.Sifra_Dok = txtSifDok.Text
            Me.txtTipNar.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' The mirror of txtSifDok_Validated. With item 1, 13 or 29 checked, txtTipNar becomes
    ''' Sifra_Dok and txtSifDok is cleared. Otherwise txtSifDok_Validated stores its own text
    ''' instead.
    ''' </summary>
    Private Sub txtTipNar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipNar.Validated
        If lstTipObr.GetItemChecked(1) = True OrElse lstTipObr.GetItemChecked(13) = True OrElse lstTipObr.GetItemChecked(29) = True Then
            MoiIzmLogo.Sifra_Dok = txtTipNar.Text
            Me.txtSifDok.Text = ""
        Else
            txtSifDok_Validated(sender, e)
        End If
    End Sub
    ''' <summary>
    ''' Visibility follows the checked items. Item 0, 1, 3 or 31 shows the kasa and Podr rows. Item
    ''' 4 alone among the tested ones shows the alternate-buyer-name checkbox. Any other type hides
    ''' all three. The visibility is set before the count check below runs.
    ''' </summary>
    Private Sub lstTipObr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTipObr.Validated
        If lstTipObr.GetItemChecked(0) = True OrElse lstTipObr.GetItemChecked(3) = True _
            OrElse lstTipObr.GetItemChecked(1) = True OrElse lstTipObr.GetItemChecked(31) = True Then ' NA   
            lblKasa.Visible = True : txtKasa.Visible = True
            lblPodr.Visible = True : lstPodr.Visible = True
            chPrikAltImeKup.Visible = False
        ElseIf lstTipObr.GetItemChecked(4) = True Then 'DF
            lblKasa.Visible = False : txtKasa.Visible = False
            lblPodr.Visible = False : lstPodr.Visible = False
            chPrikAltImeKup.Visible = True
        Else
            lblKasa.Visible = False : txtKasa.Visible = False
            lblPodr.Visible = False : lstPodr.Visible = False
            chPrikAltImeKup.Visible = False
        End If
        ' More than one checked type clears all checks and shows a message. TipObr is then left
        ' unchanged, because the handler exits before the assignment.
        If lstTipObr.CheckedItems.Count > 1 Then
            lstTipObr.Decekiraj()
            Msg.Por("EdenTipObr")
            Exit Sub
        End If
        MoiIzmLogo.TipObr = lstTipObr.DajCekirani
    End Sub
    Private Sub txtImePret_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImePret.Validated
        MoiIzmLogo.ImePret = txtImePret.Text
    End Sub
    Private Sub txtAdresa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAdresa.Validated
        MoiIzmLogo.Adresa = txtAdresa.Text
    End Sub
    Private Sub txtMesto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMesto.Validated
        MoiIzmLogo.Mesto = txtMesto.Text
    End Sub
    Private Sub txtBanka_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBanka.Validated
        MoiIzmLogo.Banka = txtBanka.Text
    End Sub
    Private Sub txtZiro_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZiro.Validated
        MoiIzmLogo.Ziro = txtZiro.Text
    End Sub
    Private Sub txtDDVBroj_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDDVBroj.Validated
        MoiIzmLogo.DDVBroj = txtDDVBroj.Text
    End Sub
    Private Sub txtTel_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTel.Validated
        MoiIzmLogo.Telefon = txtTel.Text
    End Sub
    Private Sub txtMail_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMail.Validated
        MoiIzmLogo.EMail = txtMail.Text
    End Sub
    ''' <summary>
    ''' Txt1 is set to an empty string; the text in txtText1 is not read.
    ''' </summary>
    Private Sub txtText1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtText1.Validated
        MoiIzmLogo.Txt1 = ""
    End Sub
    Private Sub txtText2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtText2.Validated
        MoiIzmLogo.Txt2 = txtText2.Text
    End Sub
    Private Sub txtText3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtText3.Validated
        MoiIzmLogo.Txt3 = txtText3.Text
    End Sub
    Private Sub txtSpecFormaPec_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSpecFormaPec.Validated
        MoiIzmLogo.SpecFormaTekst = txtSpecFormaPec.Text
    End Sub
    Private Sub txtText4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtText4.Validated
        MoiIzmLogo.Txt4 = txtText4.Text
    End Sub
    Private Sub txtText5_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtText5.Validated
        MoiIzmLogo.Txt5 = txtText5.Text
    End Sub
    Private Sub txtText6_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtText6.Validated
        MoiIzmLogo.Txt6 = txtText6.Text
    End Sub
    Private Sub txtText7_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtText7.Validated
        MoiIzmLogo.Txt7 = txtText7.Text
    End Sub
    Private Sub txtLDolu4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLDolu4.Validated
        MoiIzmLogo.LDolu4 = txtLDolu4.Text
    End Sub
    Private Sub txtTDolu4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTDolu4.Validated
        MoiIzmLogo.TDolu4 = txtTDolu4.Text
    End Sub
    Private Sub txtLDolu5_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLDolu5.Validated
        MoiIzmLogo.LDolu5 = txtLDolu5.Text
    End Sub
    Private Sub txtTDolu5_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTDolu5.Validated
        MoiIzmLogo.TDolu5 = txtTDolu5.Text
    End Sub
    Private Sub txtLDolu6_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLDolu6.Validated
        MoiIzmLogo.LDolu6 = txtLDolu6.Text
    End Sub
    Private Sub txtTDolu6_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTDolu6.Validated
        MoiIzmLogo.TDolu6 = txtTDolu6.Text
    End Sub
    Private Sub txtLDolu7_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLDolu7.Validated
        MoiIzmLogo.LDolu7 = txtLDolu7.Text
    End Sub
    Private Sub txtTDolu7_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTDolu7.Validated
        MoiIzmLogo.TDolu7 = txtTDolu7.Text
    End Sub
    Private Sub txtLeftKomint_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLeftKomint.Validated
        MoiIzmLogo.LeftKom = txtLeftKomint.Text
    End Sub
    Private Sub txtTopKomint_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTopKomint.Validated
        MoiIzmLogo.TopKom = txtTopKomint.Text
    End Sub
    Private Sub txtVisKomint_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVisKomint.Validated
        MoiIzmLogo.KomVis = txtVisKomint.Text
    End Sub
    Private Sub txtSirKomint_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSirKomint.Validated
        MoiIzmLogo.KomSir = txtSirKomint.Text
    End Sub


    Private Sub txtLeftSlob_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLeftSlob.Validated
        MoiIzmLogo.SlobX = txtLeftSlob.Text
    End Sub
    Private Sub txtTopSlob_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTopSlob.Validated
        MoiIzmLogo.SlobY = txtTopSlob.Text
    End Sub
    Private Sub txtVisSlob_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVisSlob.Validated
        MoiIzmLogo.SlobVis = txtVisSlob.Text
    End Sub
    Private Sub txtSirSlob_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSirSlob.Validated
        MoiIzmLogo.SlobSir = txtSirSlob.Text
    End Sub

    Private Sub txtLeftLogo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLeftLogo.Validated
        MoiIzmLogo.LogoX = txtLeftLogo.Text
    End Sub
    Private Sub txtTopLogo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTopLogo.Validated
        MoiIzmLogo.LogoY = txtTopLogo.Text
    End Sub
    Private Sub txtVisLogo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVisLogo.Validated
        MoiIzmLogo.LogoVis = txtVisLogo.Text
    End Sub
    Private Sub txtSirLogo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSirLogo.Validated
        MoiIzmLogo.LogoSir = txtSirLogo.Text
    End Sub
    Private Sub txtLeftOff_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLeftOff.Validated
        MoiIzmLogo.LeftOff = txtLeftOff.Text
    End Sub
    ''' <summary>
    ''' The trimmed kasa text is stored only while item 0 is checked. With any other type, Kasa is
    ''' set to an empty string.
    ''' </summary>
    Private Sub txtKasa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKasa.Validated
        If lstTipObr.GetItemChecked(0) = True Then MoiIzmLogo.Kasa = txtKasa.Text.Trim Else MoiIzmLogo.Kasa = ""
    End Sub
    Private Sub txtDecKolic_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDecKolic.Validated
        MoiIzmLogo.DecKolic = txtDecKolic.Text.Trim
    End Sub
    Private Sub txtDecCena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDecCena.Validated
        MoiIzmLogo.DecCena = txtDecCena.Text.Trim
    End Sub
    Private Sub txtPatnikDaNe_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPatnikDaNe.Validated
        MoiIzmLogo.PatnikDN = txtPatnikDaNe.Text.Trim
    End Sub
    Private Sub txtPresmPak_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPresmPak.Validated
        MoiIzmLogo.PakVoKG = txtPresmPak.Text.Trim
    End Sub
    ''' <summary>
    ''' chPrikPakuv and chPrikDob share one code. Checking this box clears chPrikDob and stores "D".
    ''' If it is clear, the code is "N" when chPrikDob is also clear and "K" when chPrikDob is
    ''' checked.
    ''' </summary>
    Private Sub chPrikPakuv_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPrikPakuv.Validated

        If chPrikPakuv.CheckState = CheckState.Checked Then
            chPrikDob.Checked = False
            MoiIzmLogo.PrikPakuv = "D"
        ElseIf chPrikDob.Checked = False Then
            MoiIzmLogo.PrikPakuv = "N"
        Else
            MoiIzmLogo.PrikPakuv = "K"
        End If
    End Sub
    ''' <summary>
    ''' The mirror of chPrikPakuv_Validated. Checking this box clears chPrikPakuv and stores "K".
    ''' Otherwise the code is "N" or "D", depending on chPrikPakuv.
    ''' </summary>
    Private Sub chPrikDob_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPrikDob.Validated
        If chPrikDob.CheckState = CheckState.Checked Then
            chPrikPakuv.Checked = False
            MoiIzmLogo.PrikPakuv = "K"
        ElseIf chPrikPakuv.Checked = False Then
            MoiIzmLogo.PrikPakuv = "N"
        Else
            MoiIzmLogo.PrikPakuv = "D"
        End If
    End Sub
    ''' <summary>
    ''' Checked stores "D" and unchecked stores "N". The other plain flag handlers below follow the
    ''' same rule.
    ''' </summary>
    Private Sub chPrikKomint_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPrikKomint.Validated
        If chPrikKomint.CheckState = CheckState.Checked Then
            MoiIzmLogo.PrikKomint = "D"
        Else
            MoiIzmLogo.PrikKomint = "N"
        End If
    End Sub
    Private Sub chPrikAltIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPrikAltIme.Validated
        If chPrikAltIme.CheckState = CheckState.Checked Then
            MoiIzmLogo.PrikAltIme = "D"
        Else
            MoiIzmLogo.PrikAltIme = "N"
        End If
    End Sub
    ''' <summary>
    ''' For VIOLA the value "D" is stored as "R" when list item 3 is checked. Every other case
    ''' stores the typed text unchanged.
    ''' </summary>
    Private Sub txtPrikAltSif_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPrikAltSif.Validated
        If KojaFirma = "VIOLA" AndAlso lstTipObr.GetItemChecked(3) = True AndAlso txtPrikAltSif.Text = "D" Then
            MoiIzmLogo.PrikAltSif = "R"
        Else
            MoiIzmLogo.PrikAltSif = txtPrikAltSif.Text
        End If

    End Sub

    Private Sub chIznSoBukvi_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chIznSoBukvi.Validated
        If chIznSoBukvi.CheckState = CheckState.Checked Then
            MoiIzmLogo.IznBukvi = "D"
        Else
            MoiIzmLogo.IznBukvi = "N"
        End If
    End Sub
    Private Sub chPrikBarKod_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPrikBarKod.Validated
        If chPrikBarKod.CheckState = CheckState.Checked Then
            MoiIzmLogo.PrikBarKod = "D"
        Else
            MoiIzmLogo.PrikBarKod = "N"
        End If
    End Sub
    Private Sub chPrikKontrBr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPrikKontrBr.Validated
        If chPrikKontrBr.CheckState = CheckState.Checked Then
            MoiIzmLogo.PrikKontrBr = "D"
        Else
            MoiIzmLogo.PrikKontrBr = "N"
        End If
    End Sub
    Private Sub chPrikVremePec_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPrikVremePec.Validated
        If chPrikVremePec.Checked = True Then
            MoiIzmLogo.PrikVremePec = "D"
        Else
            MoiIzmLogo.PrikVremePec = "N"
        End If
    End Sub
    
    ''' <summary>
    ''' One handler serves both boxes. When the tez_transp parameter is "D", the value is always "P"
    ''' whatever is ticked. With neither box checked PrikTezina is stored as "N". Each change writes
    ''' the code for the current state of both boxes, including while DodeliOdObj sets the two boxes
    ''' one after the other.
    ''' </summary>
    Private Sub chPrikBTezina_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chPrikBTezina.CheckedChanged, chPrikNTezina.CheckedChanged
        If bTezTransp = "D" Then
            MoiIzmLogo.PrikTezina = "P" 'Na transportti - ambalaznata tezina pri nas
        ElseIf chPrikBTezina.Checked = True AndAlso chPrikNTezina.Checked = True Then
            MoiIzmLogo.PrikTezina = "D" 'bruto=neto
        ElseIf chPrikBTezina.Checked = True AndAlso chPrikNTezina.Checked = False Then
            MoiIzmLogo.PrikTezina = "B" 'bruto
        ElseIf chPrikBTezina.Checked = False AndAlso chPrikNTezina.Checked = True Then
            MoiIzmLogo.PrikTezina = "T" 'neto
        Else
            MoiIzmLogo.PrikTezina = "N"
        End If
    End Sub

    Private Sub chPrikSubPoTarifi_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPrikSubPoTarifi.Validated
        If chPrikSubPoTarifi.CheckState = CheckState.Checked Then
            MoiIzmLogo.PrikSubPoTarifi = "D"
        Else
            MoiIzmLogo.PrikSubPoTarifi = "N"
        End If
    End Sub
    Private Sub chPrikNeispArt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPrikNeispArt.Validated
        If chPrikNeispArt.CheckState = CheckState.Checked Then
            MoiIzmLogo.PrikNeispArt = "D"
        Else
            MoiIzmLogo.PrikNeispArt = "N"
        End If
    End Sub
    ''' <summary>
    ''' While the top memo box is unchecked, the height is blanked and the empty text is what gets
    ''' stored.
    ''' </summary>
    Private Sub txtVisMemoGore_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVisMemoGore.Validated
        If Me.chMemoGore.Checked = False Then Me.txtVisMemoGore.Text = ""
        MoiIzmLogo.VisMemoGore = txtVisMemoGore.Text
    End Sub
    Private Sub txtVisMemoDolu_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVisMemoDolu.Validated
        If Me.chMemoDolu.Checked = False Then Me.txtVisMemoDolu.Text = ""
        MoiIzmLogo.VisMemoDolu = txtVisMemoDolu.Text
    End Sub
    ''' <summary>
    ''' Unchecking also blanks the height box. VisMemoGore itself changes only when txtVisMemoGore
    ''' validates.
    ''' </summary>
    Private Sub chMemoGore_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chMemoGore.Validated
        If chMemoGore.Checked = True Then
            MoiIzmLogo.MemoGoreDN = "D"
        Else
            MoiIzmLogo.MemoGoreDN = "N"
            Me.txtVisMemoGore.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Blanks the height as soon as the box is cleared, including when DodeliOdObj sets Checked to
    ''' False during a load.
    ''' </summary>
    Private Sub chMemoGore_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chMemoGore.CheckedChanged
        If Me.chMemoGore.Checked = False Then Me.txtVisMemoGore.Text = ""
    End Sub
    Private Sub chMemoDolu_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chMemoDolu.Validated
        If chMemoDolu.Checked = True Then
            MoiIzmLogo.MemoDoluDN = "D"
        Else
            MoiIzmLogo.MemoDoluDN = "N"
        End If
    End Sub
    ''' <summary>
    ''' Same as chMemoGore_CheckedChanged, for the bottom memo height.
    ''' </summary>
    Private Sub chMemoDolu_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chMemoDolu.CheckedChanged
        If Me.chMemoDolu.Checked = False Then Me.txtVisMemoDolu.Text = ""
    End Sub
    'On click event on the button for Pret label font
    Private Sub cmdFontPret_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFontPret.Click
        ' LabelaFont changes the label only when the dialog returns OK. On Cancel, the current
        ' label text is split and stored again unchanged. For example, "Arial/10/Bold" gives
        ' FIPret "Arial", FGPret "10" and FSPret "Bold".
        LabelaFont(lblImeFontPret)
        sFont = Split(lblImeFontPret.Text, "/")
        MoiIzmLogo.FIPret = sFont(0)
        MoiIzmLogo.FGPret = sFont(1)
        MoiIzmLogo.FSPret = sFont(2)
    End Sub
    'On click event on the button for Nslov label font
    Private Sub cmdFontNsl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFontNsl.Click
        LabelaFont(lblImeFontNsl)
        sFont = Split(lblImeFontNsl.Text, "/")
        MoiIzmLogo.FINsl = sFont(0)
        MoiIzmLogo.FGNsl = sFont(1)
        MoiIzmLogo.FSNsl = sFont(2)
    End Sub
    'On click event on the button for EMail label font
    Private Sub cmdFontEMail_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFontEMail.Click
        LabelaFont(lblImeFontEMail)
        sFont = Split(lblImeFontEMail.Text, "/")
        MoiIzmLogo.FIMail = sFont(0)
        MoiIzmLogo.FGMail = sFont(1)
        MoiIzmLogo.FSMail = sFont(2)
    End Sub
    'On click event on the button for Komint label font
    Private Sub cmdFontKomint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFontKomint.Click
        LabelaFont(lblImeFontKomint)
        sFont = Split(lblImeFontKomint.Text, "/")
        MoiIzmLogo.FIKom = sFont(0)
        MoiIzmLogo.FGKom = sFont(1)
        MoiIzmLogo.FSKom = sFont(2)
    End Sub
    'On click event on the button for SlobodenTekst label font
    Private Sub cmdFontSlTekst_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFontSlTekst.Click
        LabelaFont(lblImeFontSlTekst)
        sFont = Split(lblImeFontSlTekst.Text, "/")
        MoiIzmLogo.FISlob = sFont(0)
        MoiIzmLogo.FGSlob = sFont(1)
        MoiIzmLogo.FSSlob = sFont(2)
    End Sub
    'On click event on the button for Dospeva label font
    Private Sub cmdFontDospeva_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFontDospeva.Click
        LabelaFont(lblImeFontDospeva)
        sFont = Split(lblImeFontDospeva.Text, "/")
        MoiIzmLogo.FIDosp = sFont(0)
        MoiIzmLogo.FGDosp = sFont(1)
        MoiIzmLogo.FSDosp = sFont(2)
    End Sub
    'On click event on the button for Txt1 dolu label font
    Private Sub cmdFontDolu1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFontDolu1.Click
        LabelaFont(lblImeFontDolu1)
        sFont = Split(lblImeFontDolu1.Text, "/")
        MoiIzmLogo.FITxt1 = sFont(0)
        MoiIzmLogo.FGTxt1 = sFont(1)
        MoiIzmLogo.FSTxt1 = sFont(2)
    End Sub
    'On click event on the button for Txt2 dolu label font
    Private Sub cmdFontDolu2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFontDolu2.Click
        LabelaFont(lblImeFontDolu2)
        sFont = Split(lblImeFontDolu2.Text, "/")
        MoiIzmLogo.FITxt2 = sFont(0)
        MoiIzmLogo.FGTxt2 = sFont(1)
        MoiIzmLogo.FSTxt2 = sFont(2)
    End Sub

    ''' <summary>
    ''' Returns the two keys the base class asks for through this override.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-orged", "a-tipdok"}
    End Function

    ''' <summary>
    ''' Every button gets the same 80x40 size. DrugoLoad relies on that width when it places the
    ''' font-name labels 5 pixels past cmdFontPret.
    ''' </summary>
    Private Sub FormatBtn(ByVal KojBtn As Button, ByVal sKojText As String)

        KojBtn.Size = New System.Drawing.Size(80, 40)
        KojBtn.BackColor = Color.FromArgb(189, 189, 214)

        KojBtn.FlatStyle = FlatStyle.Popup
        KojBtn.ImageAlign = ContentAlignment.BottomRight
        KojBtn.TextAlign = ContentAlignment.BottomLeft

        KojBtn.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        KojBtn.Text = sKojText

    End Sub

    ''' <summary>
    ''' Writes the chosen font as name/size/style. Style uses the FontStyle enum's ToString, so
    ''' combined styles come out with a comma, such as "Bold, Italic", and the text still has
    ''' exactly two slashes unless the font name contains one.
    ''' </summary>
    Private Sub LabelaFont(ByVal lbl As Label)
        With FontDlg
            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                lbl.Text = .Font.Name.ToString & "/" & .Font.Size.ToString & "/" & .Font.Style.ToString

            End If
        End With
    End Sub
    Private Sub txtDopTekst_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDopTekst.Validated

        MoiIzmLogo.DopTekst = txtDopTekst.Text
    End Sub
    Private Sub txtLDopTekst_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLDopTekst.Validated

        MoiIzmLogo.LDopTxt = txtLDopTekst.Text
    End Sub
    Private Sub txtTDopTekst_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTDopTekst.Validated

        MoiIzmLogo.TDopTxt = txtTDopTekst.Text
    End Sub
    ''' <summary>
    ''' Maps the selected index back to a one-letter code. Index 0, or no selection, stores an empty
    ''' string. Index 5 stores G when list item 3 is checked and P otherwise, which DodeliOdObj maps
    ''' back to index 5 in both cases.
    ''' </summary>
    Private Sub lstPodr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstPodr.Validated
        Dim sPom As String = ""
        If Me.lstPodr.SelectedIndex = 1 Then
            sPom = "F" 'Firma
        ElseIf Me.lstPodr.SelectedIndex = 2 Then
            sPom = "S" 'Sifra na artikal
        ElseIf Me.lstPodr.SelectedIndex = 3 Then
            sPom = "A" 'Naziv
        ElseIf Me.lstPodr.SelectedIndex = 4 Then
            sPom = "K" 'Dobavuvac
        ElseIf Me.lstPodr.SelectedIndex = 5 Then
            If lstTipObr.GetItemChecked(3) = True Then
                sPom = "G" 'Grupa za prenosnica
            Else
                sPom = "P" 'Podgrupa
            End If
        ElseIf Me.lstPodr.SelectedIndex = 6 Then
            sPom = "L" 'Lokacija
        ElseIf Me.lstPodr.SelectedIndex = 7 Then
            sPom = "B" 'Brend
        End If
        MoiIzmLogo.Podr = sPom
    End Sub
    ''' <summary>
    ''' Written on every check change, not on Validated, so the value DodeliOdObj sets while loading
    ''' is written back at once.
    ''' </summary>
    Private Sub chPrikAltImeKup_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chPrikAltImeKup.CheckedChanged
        If chPrikAltImeKup.Checked = True Then
            MoiIzmLogo.PrikAltImeKup = "D"
        Else
            MoiIzmLogo.PrikAltImeKup = "N"
        End If
    End Sub
    ''' <summary>
    ''' The paper size is stored trimmed. DodeliOdObj loads PapSize into the box as it is.
    ''' </summary>
    Private Sub txtPaperSize_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPaperSize.Validated
        MoiIzmLogo.PapSize = txtPaperSize.Text.Trim

    End Sub


End Class
