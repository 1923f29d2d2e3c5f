' Builds the article form. The constructor passes the article object, cast to BazaOpstObj, and the
' option string to the MaskOpst base constructor. It then resets the form's flag and string fields
' and creates every label, text box, lookup field, combo box, group box, tab page, button and
' picture box the form holds. One ErrorProvider is created first, because most string text boxes
' and two lookup fields take it as an argument. Each lookup field receives a label or text box
' that was created earlier in the constructor. Three values are read from TekParam along the way,
' and CistNov is called with the same object only after every field has been assigned.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports System.Drawing.Imaging
Imports System.Drawing.Bitmap
Imports System.Drawing
Imports System.Drawing.Text
Imports System.Web
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports Microsoft.Office.Core
Imports System
Imports ADODB
Imports ADOR
Imports FiscProj

''' <summary>
''' Основна форма за работа со артикли
''' </summary>
Partial Public Class MaskArt
    Inherits MaskOpst 'Наследува од МаскОпст 

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' The article object arrives typed as BazaArtikl so the same reference can later go to CistNov
    ''' with its full type, while the base constructor only receives it as BazaOpstObj.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaArtikl, ByVal AktMoznost As String)
        ' The base constructor runs before any field below is set, so code it runs cannot rely on
        ' the controls created in this constructor.
        MyBase.New(CType(LokObj, BazaOpstObj), AktMoznost)

        bGridAktiven = False 'Индикатор дали е иницијализиран комбинациониот бокс за алтернативни единици
        bGridAktiven1 = False 'Индикатор дали е иницијализиран комбинациониот бокс за прв дропдаун 
        bGridAktivenOEM = False
        ' Although the name starts with b, this field holds a String and is reset to empty rather
        ' than False.
        bAltSifUniq = "" 'Индикатор дали алтернативната шифра е единствена
        NetoGotovVoCena6 = ""
        PrikManager = ""

        ' This must be created before the first StrTextBox and before the Podgrupi and DepozAmb
        ' lookup fields, since each of them is handed this ErrorProvider; a Nothing here would
        ' reach all of them.
        GreskaProv = New ErrorProvider

        'Креирање на сите објекти на формата
        txtIme = New StrTextBox(40, "", False, GreskaProv)
        txtEdM = New StrTextBox(5, "", True, GreskaProv)
        ' This unit list shows codes only, unlike the tariff, division, hierarchy and brand lists,
        ' which use SifraPaIme.
        lstEdMera = New OpstTugaComboBox("EdMeriList", True, OpstSifrovnik.KakovSifrovnikString.SamoSifra, False)
        txtAltEdM = New StrTextBox(5, "", True, GreskaProv)
        txtLokac = New StrTextBox(10, "", True, GreskaProv)
        txtMatUsl = New StrTextBox(1, "UM", False, GreskaProv)
        txtMakProiz = New StrTextBox(1, "DN", False, GreskaProv)
        txtPopustM = New StrTextBox(1, "KBR", False, GreskaProv)
        txtMarza = New NumTextBox
        txtMinS = New NumTextBox("+0")
        txtMaxS = New NumTextBox("+0")
        txtOptS = New NumTextBox("+0")
        txtVolumen = New NumTextBox("+0")
        lblKtoAnal = New Label
        ' This label must exist before the next line, because txtKtoAnal takes it as the control
        ' that shows the looked-up name; passing a label still set to Nothing would hand the
        ' lookup nothing to write to.
        lblImeKtoAnal = New Label
        txtKtoAnal = New TugaSifra("Anal", 6, lblImeKtoAnal, Nothing)
        txtKoef = New NumTextBox("+0")
        txtProcKalo = New NumTextBox("+0")

        lblImeDr1 = New Label()
        lblImeDr2 = New Label()
        lblImeDr3 = New Label()
        lblImeDr4 = New Label()
        lblImeDr5 = New Label()
        lblImeDr6 = New Label()
        lblImeDr7 = New Label()
        lblPodel1 = New Label()
        lblPodel2 = New Label()
        lblPodel3 = New Label()
        lblPodel4 = New Label()
        lblPodel5 = New Label()
        lblPodel6 = New Label()
        lblPodel7 = New Label()

        'Креирање на динамичките комбинации 
        lstDrugo1 = New OpstTugaComboBox("Drugo1", False, OpstSifrovnik.KakovSifrovnikString.SamoIme, False)
        ' Drugo1 and Drugo3 pass False as the second argument, while Drugo2 and Drugo4 through
        ' Drugo7 pass True. All seven lists display names only (SamoIme).
        lstDrugo2 = New OpstTugaComboBox("Drugo2", True, OpstSifrovnik.KakovSifrovnikString.SamoIme, False)
        lstDrugo3 = New OpstTugaComboBox("Drugo3", False, OpstSifrovnik.KakovSifrovnikString.SamoIme, False)
        lstDrugo4 = New OpstTugaComboBox("Drugo4", True, OpstSifrovnik.KakovSifrovnikString.SamoIme, False)
        lstDrugo5 = New OpstTugaComboBox("Drugo5", True, OpstSifrovnik.KakovSifrovnikString.SamoIme, False)
        lstDrugo6 = New OpstTugaComboBox("Drugo6", True, OpstSifrovnik.KakovSifrovnikString.SamoIme, False)
        lstDrugo7 = New OpstTugaComboBox("Drugo7", True, OpstSifrovnik.KakovSifrovnikString.SamoIme, False)

        'Лабели 
        lblSifra = New Label
        lblIme = New Label
        lblEdM = New Label
        lblAltEdM = New Label
        lblSifTar = New Label
        lblImeTar = New Label
        lblImeBrand = New Label
        lblCarBr = New Label
        lblImeCarBr = New Label
        lblMatUsl = New Label
        lblMakProiz = New Label
        lblSifKom = New Label
        lblImeKom = New Label
        lblMarza = New Label
        lblLokac = New Label
        lblPopustM = New Label
        lblSost = New Label
        lblBarKod = New Label
        lblVolumen = New Label
        lblDodVolumen = New Label
        lblKoef = New Label
        lblProcKalo = New Label
        lblLokacOpis = New Label

        lstSifTar = New OpstTugaComboBox("Tarifi", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False) 'Комбинација за тарифи 

        ' Both lookups reuse name labels created in the label block above (lblImeKom,
        ' lblImeCarBr). Those labels must keep being created before these lines if the blocks are
        ' reordered.
        txtSifKom = New TugaSifra("Komint", 6, lblImeKom, Nothing)
        txtCarBr = New TugaSifra("CBroevi", 10, lblImeCarBr, Nothing)

        lblDivizija = New Label
        lstDivizija = New OpstTugaComboBox("Divizii", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)

        lblSifAmb = New Label
        lblImeAmb = New Label
        txtSifAmb = New TugaSifra("KatAmb", 6, lblImeAmb, Nothing)

        'Групбоксови 
        grboxOsn = New GroupBox
        grboxDrPod = New GroupBox
        grboxAltSif = New GroupBox
        grboxSpecRabat = New GroupBox
        grBoxKomUsl = New GroupBox

        lblDod_PopustM = New Label

        'TexBox-ви
        lblImeArt = New Label
        lblImeArt2 = New Label
        txtImeArt2 = New OpstTextBox

        lblAltSifra = New Label
        txtAltSifra = New OpstTextBox

        lblAltIme = New Label
        txtAltIme = New OpstTextBox

        lblAltIme2 = New Label
        txtAltIme2 = New OpstTextBox

        lblPDA_Ime = New Label
        txtPDA_Ime = New OpstTextBox

        lblOpisPDA_Ime = New Label()

        lblImabroevi = New Label
        lblImakomerc = New Label
        lblImaPaleti = New Label
        lblTezina = New Label
        lblBruto = New Label
        lblSodrziEd = New Label
        lblProcAlkoh = New Label
        lblRokKontrDali = New Label
        lblDodRokKontrDali = New Label
        lblDaliSurov = New Label
        lblDodDaliSurov = New Label
        lblRokTraDen = New Label
        lblMultiFaktor = New Label
        lblParcVoArt = New Label
        lblRefTend = New Label

        txtRefTend = New StrTextBox(1, "RT ", False, GreskaProv)
        txtImabroevi = New NumTextBox("+0")
        txtImakomerc = New NumTextBox("+0")
        txtImaPaleti = New NumTextBox("+0")
        txtTezina = New NumTextBox("+0")
        txtBruto = New NumTextBox("+0")
        txtSodrziEd = New NumTextBox("+0")
        txtProcAlkoh = New NumTextBox("+0")
        txtRokKontrDali = New StrTextBox(1, "DN", True, GreskaProv)
        txtDaliSurov = New StrTextBox(1, "GSTN", False, GreskaProv)
        txtRokTraDen = New NumTextBox("+0")
        ' txtMultiFaktor uses the OstaviNula formatting option with a second argument of 3. The
        ' other numeric boxes in this group use the "+0" string form.
        txtMultiFaktor = New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula, 3)
        txtParcVoArt = New NumTextBox("+0")

        lblDogcena = New Label
        lblMalcena = New Label
        lblGotcena = New Label
        lblSpecena = New Label
        lblFakturna = New Label
        lblPCena4 = New Label
        lblPCena5 = New Label
        lblPCena6 = New Label
        lblPresmNabCena = New Label()
        lblZaliha = New Label()
        lblProdCena = New Label

        txtDogcena = New NumTextBox("+0")
        txtMalcena = New NumTextBox("+0")
        txtGotcena = New NumTextBox("+0")
        txtSpecena = New NumTextBox("+0")
        txtFakturna = New NumTextBox("+0")
        txtPCena4 = New NumTextBox("+0")
        txtPCena5 = New NumTextBox("+0")
        txtPCena6 = New NumTextBox("+0")
        txtPresmNabCena = New NumTextBox()
        lbltxtZaliha = New Label()
        txtProdCena = New NumTextBox("+0")

        lblDeklArt = New Label
        txtDeklArt = New OpstTextMultBox("")

        lblOpisCopyDekl = New Label

        lblKolkuDrg = New Label()
        txtKolkuDrg = New NumTextBox("+0")

        lblIskluci = New Label()
        chkIskluci = New OpstCheckBox()

        lblSifra_ATC = New Label
        lblImeATC = New Label
        ' This lookup uses the six-argument TugaSifra overload, with an extra True and False
        ' around the Nothing that most other lookups pass.
        txtSifra_ATC = New TugaSifra("ATCKodovi", 10, lblImeATC, True, Nothing, False)

        lblDozvoliRabat = New Label
        chkDozvoliRabat = New OpstCheckBox

        lblSpecRabat = New Label
        txtSpecRabat = New NumTextBox("+0")

        lblSpecRabatDat = New Label
        ' Both ends of the special-discount date range are built with OgranicuvanjaDatum.Nema, the
        ' same option used by every other DatumTextBox in this form.
        txtSpecRabatOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtSpecRabatDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

        lblUces = New Label
        txtUces = New NumTextBox("+0")

        lblAktiven = New Label
        lblDodAktiven = New Label
        txtAktiven = New StrTextBox(1, "ND", False, GreskaProv)

        lblSif_Depoz_Amb = New Label
        txtImeDepozAmb = New Label
        ' This is one of the two lookups that get the shared GreskaProv instead of Nothing. Its
        ' display control is a Label even though its name begins with txt.
        txtSif_Depoz_Amb = New TugaSifra("DepozAmb", 1, txtImeDepozAmb, GreskaProv)

        lblSifra_VelSkala = New Label
        lblIme_VelSkala = New Label
        txtSifra_VelSkala = New TugaSifra("VelicSkala", 10, lblIme_VelSkala, True, Nothing)

        lblForsVelic = New Label
        lblDodForsVelic = New Label
        txtForsVelic = New StrTextBox(1, "DN", True, GreskaProv)

        txtForsBoja = New StrTextBox(1, "DN", True, GreskaProv)


        sPoraka = ""
        txtBarKod = New BarTextBox

        ' An OpstTextBox, not a Label, serves here as the name display for the Drugo2 lookup
        ' below. The brand lookup at the next group has the same arrangement.
        lblImeDrgBK = New OpstTextBox
        txtDrugo2BK = New TugaSifra("Drugo2", 4, lblImeDrgBK, Nothing)

        txtZaKolicBK = New NumTextBox

        txtNomCenaPak = New NumTextBox("+0")
        txtNomOpisPak = New OpstTextBox()

        lblBarBrandIme = New OpstTextBox()
        ' The brand lookup in the bar-code area reads the DrgPodel table, the same table
        ' lstSifBrand uses, and passes an extra True after Nothing.
        txtBarBrand = New TugaSifra("DrgPodel", 4, lblBarBrandIme, Nothing, True)

        lblNomPakuv = New Label
        txtNomPakuv = New OpstTextBox()

        lblVoPDA = New Label
        ' Unlike the other StrTextBox fields, this one and the two later ones built with Nothing
        ' as the last argument are not tied to the form's ErrorProvider.
        txtVoPDA = New StrTextBox(1, "", True, Nothing)
        lblOpisVoPDA = New Label

        grboxPodelba = New GroupBox

        lblKatPriorVidObj = New Label
        lstKatPriorVidObj = New OpstChkListBox

        'Објект за слика и контекстно мени за сликата

        pboxSlika = New PictureBox

        ' The picture box and this context menu are only created here; no menu items are added in
        ' this constructor.
        DesnoMeniSlika = New ContextMenu

        'Структура на хиерархијата
        lblSifHier = New Label()
        lstSifHier = New OpstTugaComboBox("KatHier", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)

        'Лабела за шифрата на родителот и комбинација со шифра/име во зависност од параметарот
        lblSifPodg = New Label
        ' IIf returns Object, so CInt turns the chosen enum member back into an integer for the
        ' constructor. For example, when TekParam.AlfaPodgrupa is "D" the list uses ImePaSifra,
        ' and any other value, blank included, gives SifraPaIme. Both branches are plain
        ' constants, so IIf evaluating both arguments is harmless here.
        lstSifPodg = New OpstTugaComboBox("Podgrupi", True, CInt(IIf(TekParam.AlfaPodgrupa = "D", OpstSifrovnik.KakovSifrovnikString.ImePaSifra, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)), False)
        lblImePodg = New Label
        ' This subgroup lookup shares GreskaProv, and its name label is created on the line just
        ' above.
        txtSifPodg = New TugaSifra("Podgrupi", 6, lblImePodg, GreskaProv)
        'Label за шифрата на брендот и комбинацијата
        lblSifBrand = New Label
        lstSifBrand = New OpstTugaComboBox("DrgPodel", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)

        cmdArtStrana = New Button

        cmdPromRefBroj = New Button
        lblPromRefBroj = New Label

        'Табови
        MojTabOsnPod = New OpstEdenTabPage("") 'Основни податоци
        ' The basic-data tab is created with an empty string, while every other tab page in this
        ' form gets "NC".
        MojTabDrugiPod = New OpstEdenTabPage("NC") 'Други податоци 
        MojTabPodelba = New OpstEdenTabPage("NC") 'Таб за поделба
        MojTabKarakt = New OpstEdenTabPage("NC") 'Таб за карактеристики на производи
        grboxKarakt = New GroupBox 'Група за карактеристики

        ' These values start as empty strings, and PonistiPriPotvrda starts as False, so CistNov
        ' and later code see known values instead of Nothing.
        VnesiMatVoCen = "" 'Индентификатор за тоа дали да се внесува и наплаќа материјал во цена на услуга
        PonistiPriPotvrda = False

        OdmaPrenos = ""
        Turni = ""
        ImeArt2TretTab = ""

        'Текстбоксови од трет таб
        txtSifra_Karakt = New OpstTextBox
        txtImeKarakt = New OpstTextBox
        txtKarakt = New OpstTextBox
        txtOEM = New OpstTextBox

        ' The parameter value is trimmed once at construction, so trailing spaces stored with the
        ' setting do not affect later comparisons on PrikGrKup.
        PrikGrKup = TekParam.ZemiStr("PrikgrKup").Trim
        cmdGrKup = New Button
        lblLista = New Label

        bPrikGrDiv = ""

        lblAvtNar = New Label()
        lblDodAvtNar = New Label()
        txtAvtNar = New StrTextBox(1, "123 ", False, GreskaProv)

        MojTabDM5 = New OpstEdenTabPage("NC")
        lblTipArtZal = New Label
        lblImeTipArtZal = New Label
        txtTipArtZal = New TugaSifra("TipArtZal", 4, lblImeTipArtZal, Nothing)
        lblLayOutUnit = New Label
        lblImeLayOutUnit = New Label
        txtLayOutUnit = New TugaSifra("LayOutUnit", 4, lblImeLayOutUnit, Nothing)

        lblPrivLabel = New Label()
        chkPrivLabel = New OpstCheckBox()

        lblGrupa_GrOrg = New Label
        lblImeGrp = New Label
        txtGrupa_GrOrg = New TugaSifra("GrpGrpOrg", 6, lblImeGrp, Nothing)
        lblGrupa_Marza = New Label
        lblImeGrpMarza = New Label
        txtGrupa_Marza = New TugaSifra("GrpMarza", 6, lblImeGrpMarza, Nothing)
        lblKategArt = New Label()
        lblKategArtDod = New Label()
        txtKategArt = New OpstTextBox
        lblPresmGrupa = New Label()
        ' txtPresmGrupa is the only numeric box built from a Boolean argument. Its saved
        ' counterpart bOrigPresmGrupa is reset to the number 0 further down rather than to a
        ' string.
        txtPresmGrupa = New NumTextBox(True)
        lblIzvorNab = New Label
        txtIzvorNab = New OpstTextBox
        lblIzvorNabOpis = New Label
        lblSeVodiNaZal = New Label()
        chkSeVodiNaZal = New OpstCheckBox()
        lblBlokadaPop = New Label()
        chkBlokadaPop = New OpstCheckBox()
        lblPatMan = New Label
        lblImePatMan = New Label
        txtPatMan = New TugaSifra("Patnici", 4, lblImePatMan, Nothing, True)
        lblPatRef = New Label
        lblImePatRef = New Label
        txtPatRef = New TugaSifra("Patnici", 4, lblImePatRef, Nothing, True)
        lblTipEtik = New Label
        txtTipEtik = New OpstTextBox
        lblDimenzii = New Label
        txtDolzina = New NumTextBox("+0")
        txtSirina = New NumTextBox("+0")
        txtVisina = New NumTextBox("+0")
        lblPodTipUsl = New Label
        txtPodTipUsl = New StrTextBox(1, "89", False, Nothing)
        lblImePodTipUsl = New Label()
        lblKolicZaNar = New Label()
        txtKolicZaNar = New NumTextBox("+0")
        cmdKomercUsl = New Button
        cmdNabC = New Button()
        cmdProdC = New Button()

        cmdIstorNabC = New Button
        cmdIstorProdC = New Button
        lblArtSabl = New Label
        lblImeArtSabl = New Label
        txtArtSabl = New TugaSifra("KatArt", 6, lblImeArtSabl, Nothing)
        lblDatArtPoc = New Label
        txtDatArtPoc = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtDatArtKr = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        lblStatusArt = New Label
        lblStatusArtDod = New Label
        chkStatusArt = New OpstCheckBox
        lblSezonski = New Label
        lblSezonskiDod = New Label
        chkSezonski = New OpstCheckBox
        lblPromotiven = New Label
        chkPromotiven = New OpstCheckBox
        lblDatArtMozeNar = New Label
        txtDatArtMozeNarPoc = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtDatArtMozeNarKr = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        lblDatArtMozePriem = New Label
        txtDatArtMozePriemPoc = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtDatArtMozePriemKr = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

        lblCarProcKata = New Label

        txtCarProcKata = New NumTextBox("+0")

        MojTabKarakt2 = New OpstEdenTabPage("NC")
        lblDenIsp = New Label
        ' txtDenIsp uses the NulaKakoBlank formatting option instead of the "+0" form used by most
        ' numeric boxes.
        txtDenIsp = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
        lblPoteklo = New Label
        lblOpisPoteklo = New Label
        txtPoteklo = New OpstTextBox
        bOrigKto = ""
        ' These four stored values are cleared before CistNov runs. Account, tariff code and
        ' special price each reset to the empty value of its type: "" for strings and 0 for
        ' numbers.
        bOrigPresmGrupa = 0
        bOrigSifra_Tar = ""
        bOrigSpeCena = 0

        ' Like PrikGrKup, this parameter is read and trimmed once here and then kept in a field
        ' for the life of the form.
        ProvImaPodel = TekParam.ZemiStr("ProvImaPodelArt").Trim()

        lblZemja = New Label
        lblImeZemja = New Label
        txtZemja = New TugaSifra("Zemji", 4, lblImeZemja, Nothing, True)
        lblTipEtalon = New Label
        txtTipEtalon = New StrTextBox(1, "VTB ", False, Nothing)
        lblImeTipEtalon = New Label
        lblKolicEtalon = New Label
        txtKolicEtalon = New NumTextBox("+0")
        lblDenZaRokIspor = New Label
        txtDenZaRokIspor = New NumTextBox("+0")
        lblBrivalin = New Label
        txtBrivalin = New NumTextBox("+0")

        lblTekGr = New Label
        lblImeTekGr = New Label
        ' The current group and subgroup lookups have widths 3 and 6, and the subgroup one reads
        ' the same Podgrupi table as txtSifPodg and lstSifPodg.
        txtTekGr = New TugaSifra("Grupi", 3, lblImeTekGr, Nothing)
        lblTekPGr = New Label
        lblImeTekPGr = New Label
        txtTekPGr = New TugaSifra("Podgrupi", 6, lblImeTekPGr, Nothing)
        lblStil = New Label
        lblImeStil = New Label
        txtStil = New TugaSifra("Stil", 5, lblImeStil, True, Nothing)

        lblDimenziiPak = New Label
        txtDolzinaPak = New NumTextBox("+0")
        txtSirinaPak = New NumTextBox("+0")
        txtVisinaPak = New NumTextBox("+0")
        lblDimenziiPal = New Label
        txtDolzinaPal = New NumTextBox("+0")
        txtSirinaPal = New NumTextBox("+0")
        txtVisinaPal = New NumTextBox("+0")

        lblProiz = New Label
        lblImeProiz = New Label
        ' The producer lookup reads the Komint table, the same one txtSifKom uses, but writes to
        ' its own lblImeProiz label.
        txtProizvoditel = New TugaSifra("Komint", 6, lblImeProiz, Nothing)

        lblAmbalaza = New Label
        txtAmbalaza = New OpstTextBox

        ' CistNov is the last call, so every control field above has already been assigned when it
        ' runs. Moving it earlier would let it see fields that are still Nothing.
        CistNov(LokObj)
    End Sub

#End Region
End Class
