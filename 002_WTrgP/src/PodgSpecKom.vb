' Collects the filters for a partner specification report and sends them to one of two report
' builders. NacrtajEkran lays the controls out on a left panel and five tab pages. DrugoLoad then
' fills the lists, sets default dates and accounts from parameters, hides options that depend on
' other choices and applies the user's privileges. The event handlers keep choices consistent:
' turning one option on clears, unchecks or hides the options that exclude it, and several
' handlers set off others by changing checkboxes. IzvrsiPrikaz reads every control into flags and
' strings and calls SpecKomint, or SpecKomint2 for the opening-balance view, using the Shared
' KolGroupDinam and iBrPolinja that DajCekirani fills during the run.
Imports WTrgP.IzvFin
Imports mojFinOBJ.Objekti
Imports System.Windows.Forms

Partial Public Class PodgSpecKom
    '==================== referencirana borja ========================================
    Dim GreskaProv As New ErrorProvider
    '=================================================================================
    Dim cPrivFilt As PrivFilt
    '==================================================================================
    Dim WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    ''' <summary>
    ''' Tab pages for amounts, other filters, classifications and parallel databases. NacrtajEkran
    ''' adds them to MojTabCel after MojTabOsnoven, in the order MojTabPrv, MojTabVtor,
    ''' MojTabPodelba, MojTabParalBaza.
    ''' </summary>
    Dim WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg), MojTabVtor As New OpstEdenTabPage("", TipoviEkrani.Podg)
    ''' <summary>
    ''' DrugoLoad hides MojTabParalBaza unless DajFirParal returns databases. Its Leave and Paint
    ''' handlers store and re-apply the checked items of lstFirParal through KoiPrik.
    ''' </summary>
    Dim WithEvents MojTabPodelba As New OpstEdenTabPage("", TipoviEkrani.Podg), MojTabParalBaza As New OpstEdenTabPage("", TipoviEkrani.Podg)
    '=================================================================================
    Dim lblKto As New Label, lblImeKto As New Label
    ''' <summary>
    ''' Main account. DrugoLoad and the currency handler fill it from the default-account parameters
    ''' according to KupDob. IzvrsiPrikaz appends it, quoted, to KontiGrupa and also passes its raw
    ''' text.
    ''' </summary>
    Dim WithEvents txtKto As New TugaSifra("Anal", 10, lblImeKto, Nothing)
    Dim lblKtoKontra As New Label, lblImeKtoKontra As New Label
    ''' <summary>
    ''' Counter account. It is visible only while chKupDob is checked, and IzvrsiPrikaz adds it to
    ''' KontiGrupa only in that case, so a hidden value does not reach the account filter.
    ''' </summary>
    Dim WithEvents txtKtoKontra As New TugaSifra("Anal", 10, lblImeKtoKontra, Nothing)
    Dim lblKonta As New Label
    ''' <summary>
    ''' Accounts chosen from a list filled by sp_ListBoxKta. Their checked values arrive already
    ''' quoted and start KontiGrupa. For users without the account-choice privilege, this list is
    ''' unchecked and hidden.
    ''' </summary>
    Dim WithEvents lstKonta As New OpstChkListBox
    Dim lblSifra As New Label, lblSifraDo As New Label, lblImeSifraOd As New Label, lblImeSifraDo As New Label
    ''' <summary>
    ''' Partner code range. Both ends go to the report as raw text. Only the lower end has a
    ''' Validated handler, which shows chSifraOd through Proveri.
    ''' </summary>
    Dim WithEvents txtSifraOd As New TugaSifra("Komint", 6, lblImeSifraOd, Nothing), txtSifraDo As New TugaSifra("Komint", 6, lblImeSifraDo, Nothing)
    Dim lblChSifraOd As New Label
    ''' <summary>
    ''' Opposite-value checkbox for the partner code. When checked, it sets SoKonRB to Da. It is
    ''' visible only while txtSifraOd has text.
    ''' </summary>
    Dim WithEvents chSifraOd As New OpstCheckBox
    Dim lblImeKomint As New Label
    ''' <summary>
    ''' Name range. The lower bound is passed trimmed. The upper bound becomes PoIme with "z"
    ''' padding, built from txtImeOd when txtImeDo is empty.
    ''' </summary>
    Dim WithEvents txtImeOd As New OpstTextBox, txtImeDo As New OpstTextBox
    Dim lblOrgEd As New Label, lblImeOrgEd As New Label
    ''' <summary>
    ''' Unit. Entering one clears txtGOrgEd on Validated. IzvrsiPrikaz passes it as OrgEd and then
    ''' sends an empty group.
    ''' </summary>
    Dim WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Dim lblGOrgEd As New Label, lblGImeOrgEd As New Label
    ''' <summary>
    ''' Unit group, passed as filtOrgEd only when txtOrgEd is empty. A user with a fixed unit group
    ''' gets it filled and read-only in DrugoLoad. Currency mode hides this field but leaves its
    ''' text.
    ''' </summary>
    Dim WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Dim lblOd As New Label, lblDo As New Label
    ''' <summary>
    ''' Document date range. Changing either box unchecks chSite, so the typed range is the one
    ''' sent.
    ''' </summary>
    Dim WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema), txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim chSite As New OpstCheckBox
    Dim lblDatNalOd As New Label, lblDatNalDo As New Label
    ''' <summary>
    ''' Posting date range, paired with chSite1 the same way the document range is paired with
    ''' chSite. When both "all" boxes are cleared, IzvrsiPrikaz shows a message but still sends both
    ''' ranges.
    ''' </summary>
    Dim WithEvents txtDatNalOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema), txtDatNalDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim chSite1 As New OpstCheckBox
    Dim lblSaldo As New Label
    ''' <summary>
    ''' Balance range, sent as trimmed text. Entering either end unchecks chSaldoRO, and checking
    ''' chSaldoRO empties both ends.
    ''' </summary>
    Dim WithEvents txtSaldoOd As New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula), txtSaldoDo As New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)
    Dim lblch As New Label, lblch1 As New Label, lblKojaSpec As New Label
    ''' <summary>
    ''' Report-variant list. PopolniKojaSpec rebuilds its rows whenever chDevizna or chKupDob
    ''' changes. IzvrsiPrikaz and the handlers read only its TopIndex, so the row positions carry
    ''' the meaning.
    ''' </summary>
    Dim WithEvents lstKojaSpec As New OpstListBox
    ''' <summary>
    ''' Parameters are read once, when the form is constructed.
    ''' </summary>
    Dim PrikDodSaldo As String = TekParam.ZemiStr("SpecKom_DodSaldo")
    ''' <summary>
    ''' When this parameter is "D", IzvrsiPrikaz will not run with an empty main account.
    ''' </summary>
    Dim KtoMoraKartKup As String = TekParam.ZemiStr("Kto_Mora_KartKup")
    'PODELBA NA PREZEMACI
    Dim lblPatnik As New Label, lblImePat As New Label
    ''' <summary>
    ''' Rep code, passed trimmed. It and txtGPat clear each other on Validated.
    ''' </summary>
    Dim WithEvents txtPat As New TugaSifra("Patnici", 4, lblImePat, Nothing, True)
    Dim lblGPat As New Label, lblImeGPat As New Label
    ''' <summary>
    ''' Rep group. It is hidden and cleared in currency mode and on the opening-balance rows of
    ''' lstKojaSpec, and it is passed only to SpecKomint.
    ''' </summary>
    Dim WithEvents txtGPat As New TugaSifra("GrPat", 6, lblImeGPat, True, Nothing)
    Dim lblIstTek As New Label
    ''' <summary>
    ''' Source field. DrugoLoad gives it a default that depends on the company code, and its
    ''' Validated handler decides whether chKomKajPat is shown.
    ''' </summary>
    Dim WithEvents txtIstTek As New StrTextBox(1, "TI", False, GreskaProv)
    Dim lblOpisIstTek As New Label
    Dim lblTipKup As New Label
    ''' <summary>
    ''' Partner types. The checked values arrive quoted in TipKup. lstTipKup_Validated shows
    ''' chTipKup only while at least one type is checked.
    ''' </summary>
    Dim WithEvents lstTipKup As New OpstChkListBox
    Dim lblChTipKup As New Label
    Dim WithEvents chTipKup As New OpstCheckBox
    Dim lblPod1 As New Label, lblImePod1 As New Label
    ''' <summary>
    ''' Classification 1. Its Validated handler shows chPod1, and PostaviPrivFilt gives it a
    ''' privilege name before RazresiPrivil runs.
    ''' </summary>
    Dim WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
    Dim lblChPod1 As New Label
    ''' <summary>
    ''' Opposite-value checkbox for classification 1. When checked, it sets Pod1 to Da.
    ''' </summary>
    Dim WithEvents chPod1 As New OpstCheckBox
    Dim lblPoOrgEd As New Label
    ''' <summary>
    ''' Grouping by unit. It excludes grouping by rep, the balance option and, outside row 3 of
    ''' lstKojaSpec, the parallel databases. When checked, it makes DaliPatnikRamno "D".
    ''' </summary>
    Dim WithEvents chPoOrgEd As New OpstCheckBox
    Dim lblGrpPoPat As New Label
    ''' <summary>
    ''' Grouping by rep. When checked, it shows txtPatnOd, whose text becomes DaliPatnikRamno.
    ''' Currency mode, chKupDob, chProverka, the dynamic report and chPrikZaedno2Bazi all uncheck
    ''' it.
    ''' </summary>
    Dim WithEvents chGrpPoPat As New OpstCheckBox
    Dim lblPoPatnik As New Label
    ''' <summary>
    ''' Shown only on the opening-balance row of lstKojaSpec, where a checked box sets StyDev to Da.
    ''' Its CheckedChanged event is also wired to chGrpPoPat_CheckedChanged.
    ''' </summary>
    Dim WithEvents chPoPatnik As New OpstCheckBox
    Dim lblSaldoRO As New Label
    ''' <summary>
    ''' Balance option, sent as KomintSaldoRO. Checking it empties the balance range. Dynamic
    ''' columns and grouping by unit uncheck it.
    ''' </summary>
    Dim WithEvents chSaldoRO As New OpstCheckBox
    Dim lblPod2 As New Label, lblImePod2 As New Label
    ''' <summary>
    ''' Classifications 2 to 7 follow the pattern of txtPod1: a Validated handler shows the matching
    ''' checkbox, and PostaviPrivFilt assigns a privilege name.
    ''' </summary>
    Dim WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)
    Dim lblPod3 As New Label, lblImePod3 As New Label
    Dim WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)
    Dim lblPod4 As New Label, lblImePod4 As New Label
    Dim WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)
    Dim lblPod5 As New Label, lblImePod5 As New Label
    Dim WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)
    Dim lblPod6 As New Label, lblImePod6 As New Label
    Dim WithEvents txtPod6 As New TugaSifra("KDrugo6", 4, lblImePod6, Nothing, True)
    Dim lblPod7 As New Label, lblImePod7 As New Label
    Dim WithEvents txtPod7 As New TugaSifra("KDrugo7", 4, lblImePod7, Nothing, True)
    Dim lblSifraTip As New Label, lblImeSifraTip As New Label
    ''' <summary>
    ''' Partner type code, passed as text to both report builders.
    ''' </summary>
    Dim WithEvents txtSifraTip As New TugaSifra("TipKomint", 3, lblImeSifraTip, True, Nothing)
    Dim lblNivo As New Label, lblImeNivo As New Label
    ''' <summary>
    ''' Level, passed trimmed. Currency mode clears and hides it together with its description
    ''' label.
    ''' </summary>
    Dim WithEvents txtNivo As New TugaSifra("Nivo", 2, lblImeNivo, True, Nothing)
    'PODELBA NA PREZEMACI
    Dim lblChPod2 As New Label
    ''' <summary>
    ''' chPod2 to chPod7 set Pod2 to Pod7 the same way chPod1 sets Pod1.
    ''' </summary>
    Dim WithEvents chPod2 As New OpstCheckBox
    Dim lblChPod3 As New Label
    Dim WithEvents chPod3 As New OpstCheckBox
    Dim lblChPod4 As New Label
    Dim WithEvents chPod4 As New OpstCheckBox
    Dim lblChPod5 As New Label
    Dim WithEvents chPod5 As New OpstCheckBox
    Dim lblChPod6 As New Label
    Dim WithEvents chPod6 As New OpstCheckBox
    Dim lblChPod7 As New Label
    Dim WithEvents chPod7 As New OpstCheckBox
    Dim lblChProverka As New Label
    ''' <summary>
    ''' Check mode. Checking it clears lstItems and both grouping options. A dynamic report unchecks
    ''' it again in IzvrsiPrikaz.
    ''' </summary>
    Dim WithEvents chProverka As New OpstCheckBox
    Dim lblDevizna As New Label
    ''' <summary>
    ''' Currency mode. Its CheckStateChanged handler reshapes the screen and rebuilds lstKojaSpec,
    ''' and its CheckedChanged handler sets the netting default.
    ''' </summary>
    Dim WithEvents chDevizna As New OpstCheckBox
    Dim lblVal As New Label, lblImeVal As New Label
    ''' <summary>
    ''' Currency code. It is visible only in currency mode, but it is passed as text in every mode.
    ''' </summary>
    Dim WithEvents txtVal As New TugaSifra("KrsLista", 3, lblImeVal, Nothing)
    Dim lblKupDob As New Label
    ''' <summary>
    ''' Reports customers and suppliers together. Its caption depends on KupDob. Checking it turns
    ''' currency mode off and shows the counter account.
    ''' </summary>
    Dim WithEvents chKupDob As New OpstCheckBox
    Dim lblIKupIDob As New Label
    ''' <summary>
    ''' Sets TipZiro to Da. Currency mode unchecks and hides it.
    ''' </summary>
    Dim WithEvents chIKupIDob As New OpstCheckBox
    ''' <summary>
    ''' Extra columns for the dynamic report: 19 items from PopolniItems. Checking any item makes a
    ''' non-currency run dynamic.
    ''' </summary>
    Dim WithEvents lblItems As New Label, lstItems As New OpstChkListBox
    Dim lblTDolziOd As New Label
    ''' <summary>
    ''' Ranges in the current-turnover group. Each is passed as raw, untrimmed text.
    ''' </summary>
    Dim WithEvents txtTDolziOd As New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula), txtTDolziDo As New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)
    Dim lblTPobarOd As New Label
    Dim WithEvents txtTPobarOd As New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula), txtTPobarDo As New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)
    ''' <summary>
    ''' Hidden in currency mode, but the values in its boxes are still passed.
    ''' </summary>
    Dim grboxTekoven As New GroupBox
    Dim lblVDolziOd As New Label
    ''' <summary>
    ''' Ranges in the total-turnover group, also passed as raw text.
    ''' </summary>
    Dim WithEvents txtVDolziOd As New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula), txtVDolziDo As New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)
    Dim lblVPobarOd As New Label
    Dim WithEvents txtVPobarOd As New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula), txtVPobarDo As New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)
    Dim grboxVkupen As New GroupBox
    Dim grboxKomint As New GroupBox, grboxSelect As New GroupBox, grboxOdKomint As New GroupBox
    ''' <summary>
    ''' Shows both databases together. When checked, it sets PrikFirParal and turns off both
    ''' grouping options. Choosing dynamic columns, or a grouping option outside row 3, unchecks it.
    ''' </summary>
    Dim WithEvents chPrikZaedno2Bazi As New OpstCheckBox
    Dim lblFirParal As New Label
    ''' <summary>
    ''' Companies of the parallel databases. The company name is displayed and the database code is
    ''' the value, which reaches FirParal with its quotes stripped.
    ''' </summary>
    Dim WithEvents lstFirParal As New OpstChkListBox
    Dim grboxBaza2 As New GroupBox
    ''' <summary>
    ''' DajFirParal fills these in DrugoLoad. Prazno receives both of the outputs this screen does
    ''' not read.
    ''' </summary>
    Dim BaziParal() As String, FirmiParal() As String, Prazno() As String
    '==================================================================================
    Dim lblPodr As New Label
    ''' <summary>
    ''' Ordering: row 0 by code, row 1 by name.
    ''' </summary>
    Dim WithEvents lstPodr As New OpstListBox
    ''' <summary>
    ''' Cities and regions. Their checked values go unchanged into GradRegKomint and RegionKomint.
    ''' </summary>
    Dim lblGradovi As New Label, lstGradovi As New OpstChkListBox
    Dim lblReg As New Label, lstReg As New OpstChkListBox
    Dim lblGroup As New Label
    ''' <summary>
    ''' Subtotal level: row 0 partner, row 1 region, row 2 city. Currency mode hides it, yet its
    ''' TopIndex is still read.
    ''' </summary>
    Dim WithEvents lstGroup As New OpstListBox
    '==================================================================================
    Dim sKupDob As String
    ''' <summary>
    ''' Shared, so one value serves all open instances of this screen. DajCekirani writes these
    ''' fields and IzvrsiPrikaz clears them after each run.
    ''' </summary>
    Shared KolGroupDinam As String, iBrPolinja As Integer = 0
    ''' <summary>
    ''' Default accounts, read once when the form is constructed. With KupDob "1", txtKto gets
    ''' DefKonto and the counter account gets DefKontoDob; any other KupDob swaps them.
    ''' </summary>
    Dim DefKonto As String = TekParam.ZemiStr("DefKonto")
    Dim DefKontoDob As String = TekParam.ZemiStr("DefKontoDob")
    ''' <summary>
    ''' Currency variants of the defaults. Only the currency branch of chDevizna_CheckStateChanged
    ''' uses them, and it sets only txtKto.
    ''' </summary>
    Dim DevDefKonto As String = TekParam.ZemiStr("DevDefKonto")
    Dim DevDefKontoDob As String = TekParam.ZemiStr("DevDefKontoDob")
    '==================================================================================
    Dim lblDivizija As New Label, lblImeDivizija As New Label
    Dim WithEvents txtDivizija As New TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)
    Dim lblSamoKDrugo4 As New Label
    ''' <summary>
    ''' Restricts the report to classification 4 and sets SpecSoKDr4. Checking parallel databases or
    ''' entering currency mode unchecks and hides it.
    ''' </summary>
    Dim WithEvents chSamoKDrugo4 As New OpstCheckBox
    '==================================================================================
    Dim lblStavki As New Label
    ''' <summary>
    ''' Its checked state becomes DefStavki. Only unchecking it changes that value to Ne.
    ''' </summary>
    Dim WithEvents chStavki As New OpstCheckBox
    '==================================================================================
    Dim KojaFirma As String = TekParam.KojaFirma.Trim, KoiPrik As String = ""
    Dim lblPatnOd As New Label
    ''' <summary>
    ''' Rep-source text for grouping by rep, passed as DaliPatnikRamno. It is hidden unless
    ''' chGrpPoPat is checked, and it is reset to "P" when chGrpPoPat is unchecked.
    ''' </summary>
    Dim WithEvents txtPatnOd As New StrTextBox(1, "PK", False, GreskaProv)
    Dim lblOpisPatnOd As New Label
    Dim lblPrebienPrethProm As New Label
    ''' <summary>
    ''' Netting option, sent as PoVoKoponki to SpecKomint2 only. It becomes checked whenever
    ''' currency mode turns off. The lstKojaSpec handlers uncheck and hide it outside row 3.
    ''' </summary>
    Dim WithEvents chPrebienPrethProm As New OpstCheckBox
    '==================================================================================
    Dim PrikGrKup As String = TekParam.ZemiStr("PrikgrKup").Trim, GrKupObj As String
    Dim lblGrKup As New Label
    ''' <summary>
    ''' Opens wPopUpKomint when clicked.
    ''' </summary>
    Dim WithEvents btnGrKup As New Button
    Dim WithEvents wPopUpKomint As New NasPanelPopUpGrKomObj(5, 100, Nothing, Nothing, True, "F")
    Dim lblGrArt As New Label
    Dim WithEvents btnGrArt As New Button
    ''' <summary>
    ''' Article-group popup; its result is stored in GrArt.
    ''' </summary>
    Dim WithEvents wPopUpArt As New NasPanelPopUpGrArt(5, 100, Nothing, Nothing, True)
    ''' <summary>
    ''' DodajPanelGrKupArt places this panel directly on the form, and it holds only btnGrKup.
    ''' </summary>
    Dim pnlGrArtKup As New Panel, GrArt As String
    '==================================================================================
    Dim lblKomKajPat As New Label
    ''' <summary>
    ''' Comment option, sent as KomentarPuk to both builders. It is visible only while txtIstTek is
    ''' "T".
    ''' </summary>
    Dim WithEvents chKomKajPat As New OpstCheckBox
    '==================================================================================
    Dim lblNefaktIspr As New Label
    ''' <summary>
    ''' Shown for one company code. When checked, it makes PostaviZavrseten Da, which only
    ''' SpecKomint receives.
    ''' </summary>
    Dim WithEvents chNefaktIspr As New OpstCheckBox
    '==================================================================================

    '##################################################################################
    '##################################################################################


    Public Sub New(ByVal AktMoznost As String)
        ' The option code goes to the base class. PostaviPrivFilt later passes Me.AktMoznost to
        ' RazresiPrivil.
        MyBase.New("", AktMoznost)
        '==================================================================================
        InitializeComponent()
        '==================================================================================
    End Sub
    '##################################################################################
    Protected Overrides Function ImeInterno() As String

        ' The name includes the current user's name, so it differs per user.
        Return ImeNaUserot & "SpecKom"

    End Function
    '##################################################################################
    Protected Overrides Function PregledKadeDef() As String

        PregledKadeDef = "G"

    End Function
    '##################################################################################
    Protected Overrides Sub NacrtajEkran()


        '######################################################
        GreskaProv.ContainerControl = Me
        '######################################################
        OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        '##################################################
        NovContainer(pnlLev)

        ' The left panel holds controls outside any group: currency, both sides, accounts, dates,
        ' level, units and the grouping options.
        NovBezGroup()
        NadoluTekMe(-0.5)
        DodPoleMe("prazen", 16, lblDevizna, chDevizna)
        DodPoleMe("prazen", 13, lblKupDob, chKupDob)
        '##################################################
        DodPoleOpisMe("m-kto_anal", 8, lblKto, txtKto, lblImeKto, 10)
        DodPoleOpisMe("m-kto_anal", 8, lblKtoKontra, txtKtoKontra, lblImeKtoKontra, 10)
        '##################################################
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' txtDo sits in the same row as txtOd under lblOd, so the range has one caption.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        ' lblch is the caption row for chSite. DrugoLoad aligns its top with the checkbox.
        DodPoleMe("prazen", 10, lblch, chSite)
        '==================================================
        DodPoleOpisMe("m-nivo", 3, lblNivo, txtNivo, lblImeNivo, 10)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleMe("prazen", 18, lblPoOrgEd, chPoOrgEd)
        DodPoleMe("prazen", 18, lblGrpPoPat, chGrpPoPat)
        DodPoleMe("prazen", 18, lblPoPatnik, chPoPatnik)
        '==================================================

        DodPoleOpisMe("p-patnik-od", 2, lblPatnOd, txtPatnOd, lblOpisPatnOd, 10)

        ' Both rows start hidden: chStavki until a grouping option is on, and chNefaktIspr except
        ' for one company code.
        DodPoleMe("prazen", 18, lblStavki, chStavki)
        DodPoleMe("prazen", 18, lblNefaktIspr, chNefaktIspr)

        ZavrsiNovBezGroup()
        ' Adds the group panel only when PrikGrKup is "D".
        DodajPanelGrKupArt()
        '##################################################
        NovContainer(pnlDesen)
        ' MojTabCel holds every tab page that follows. Each NovTabEden call adds one page under a
        ' caption key.
        NovTabCelAnchorGore(MojTabCel, 570)
        NovTabEden("tab_osn", MojTabOsnoven, MojTabCel)
        '=====================================================================
        NovContainer(MojTabOsnoven)
        NovBezGroup()
        DodPoleMe("prazen", 14, lblChProverka, chProverka)
        DodPoleMe("prazen", 16, lblIKupIDob, chIKupIDob)
        '==================================================
        DodPoleMe("p-podr", 10, lblPodr, lstPodr)
        DodPoleMe("p-group_by", 10, lblGroup, lstGroup)
        DodPoleMe("p-prik", 15, lblKojaSpec, lstKojaSpec)
        '--------------------------------------------------
        DodPoleMe("prazen", 19, lblPrebienPrethProm, chPrebienPrethProm)
        ZavrsiNovBezGroup()
        '2. Group selekcija==============================================
        NovGroup(grboxSelect, MojTabOsnoven, "prazen")

        ' Captions for rep, rep group and division are looked up through AltIm.NajdiOpcImeMaska.
        DodPoleOpis(AltIm.NajdiOpcImeMaska("m-patnik"), 6, lblPatnik, txtPat, lblImePat, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("g-patnici"), 6, lblGPat, txtGPat, lblImeGPat, 10)
        DodPoleOpis("prazen", 2, lblIstTek, txtIstTek, lblOpisIstTek, 10)

        DodPole("prazen", 18, lblKomKajPat, chKomKajPat)

        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)

        DodPoleOpis("prazen", 4, lblSifraTip, txtSifraTip, lblImeSifraTip, 10)
        '------------------------------------------
        DodPole("m-datnal", 8, lblDatNalOd, txtDatNalOd)
        DodPoleDesnoTxt(1, 8, lblDatNalOd, txtDatNalDo)
        DodPole("prazen", 10, lblch1, chSite1)
        '--------------------------------------------------
        DodPoleOpis("m-val", 6, lblVal, txtVal, lblImeVal, 10)

        ZavrsiGroup(390)
        '2.1 Group-(Select Od_Komint)===================================
        NovGroup(grboxOdKomint, MojTabOsnoven, "prazen")
        ' lstItems gets its own group box, grboxOdKomint, which currency mode hides.
        DodPole("p-prik", 10, lblItems, lstItems)
        NadoluTekMe(2.5)
        ZavrsiGroup(390)
        '=========================================================================================
        '3.
        NovTabEden("m-iznos", MojTabPrv, MojTabCel)
        NovContainer(MojTabPrv)


        NovBezGroup()
        ' The balance range and balance option share the amount tab with the two turnover groups.
        DodPoleMe("p-saldo", 8, lblSaldo, txtSaldoOd)
        DodPoleMeDesnoTxt(1, 8, lblSaldo, txtSaldoDo)
        DodPoleMe("prazen", 16, lblSaldoRO, chSaldoRO)
        ZavrsiNovBezGroup()

        '3.1 Group1-(tekoven_promet)========================================
        NovGroup(grboxTekoven, MojTabPrv, "p-tek_prom")
        DodPole("m-dolzi", 8, lblTDolziOd, txtTDolziOd)
        DodPoleDesnoTxt(1, 8, lblTDolziOd, txtTDolziDo)
        '------------------------------------------
        DodPole("m-pobar", 8, lblTPobarOd, txtTPobarOd)
        DodPoleDesnoTxt(1, 8, lblTPobarOd, txtTPobarDo)
        ZavrsiGroup(390)

        '3.2 Group2-(vkupen_promet)=========================================
        NovGroup(grboxVkupen, MojTabPrv, "m-vkupenp")
        DodPole("m-dolzi", 8, lblVDolziOd, txtVDolziOd)
        DodPoleDesnoTxt(1, 8, lblVDolziOd, txtVDolziDo)
        '------------------------------------------
        DodPole("m-pobar", 8, lblVPobarOd, txtVPobarOd)
        DodPoleDesnoTxt(1, 8, lblVPobarOd, txtVPobarDo)
        ZavrsiGroup(390)

        '==================================================================================
        NovTabEden("p-dr_filtri", MojTabVtor, MojTabCel)
        NovContainer(MojTabVtor)

        '4.-(KUP_DOB)==================================================================
        NovGroup(grboxKomint, MojTabVtor, "p-kup_dob")
        ' Code range, with chSifraOd placed between its two ends.
        DodPoleOpis("od", 6, lblSifra, txtSifraOd, lblImeSifraOd, 10)
        DodPole("prazen", 15, lblChSifraOd, chSifraOd)
        NadoluTekMe(0.5)
        DodPoleOpis("do", 6, lblSifraDo, txtSifraDo, lblImeSifraDo, 10)
        '----------------------------------------------------------------------
        DodPole("Ime", 6, lblImeKomint, txtImeOd)
        DodPoleDesnoTxt(1, 6, lblImeKomint, txtImeDo)
        ZavrsiGroup(390)
        '======================================================================
        NovBezGroup()
        ' Cities, regions, accounts and partner types fill the rest of this tab.
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)
        NadoluTekMe(2.5)
        DodPoleMe("m-region", 12, lblReg, lstReg)
        NadoluTekMe(2.5)
        DodPoleMe("m-kto_anal", 18, lblKonta, lstKonta)
        NadoluTekMe(2.1)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 10, lblTipKup, lstTipKup)
        NadoluTekMe(2.0)
        DodPoleMe("prazen", 15, lblChTipKup, chTipKup)
        ZavrsiNovBezGroup()

        '=========================================================================================
        NovTabEden("podelba", MojTabPodelba, MojTabCel)
        NovContainer(MojTabPodelba)

        NovBezGroup()

        ' Each classification row is followed by its opposite-value checkbox, which stays hidden
        ' until the field has text.
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleMe("prazen", 15, lblChPod1, chPod1)
        NadoluTekMe(0.5)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleMe("prazen", 15, lblChPod2, chPod2)
        NadoluTekMe(0.5)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleMe("prazen", 15, lblChPod3, chPod3)
        NadoluTekMe(0.5)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleMe("prazen", 15, lblChPod4, chPod4)
        ' Only classification 4 has the extra restrict option.
        DodPoleMe("prazen", 20, lblSamoKDrugo4, chSamoKDrugo4)
        NadoluTekMe(0.5)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
        DodPoleMe("prazen", 15, lblChPod5, chPod5)
        NadoluTekMe(0.5)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba6"), 4, lblPod6, txtPod6, lblImePod6, 10)
        DodPoleMe("prazen", 15, lblChPod6, chPod6)
        NadoluTekMe(0.5)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba7"), 4, lblPod7, txtPod7, lblImePod7, 10)
        DodPoleMe("prazen", 15, lblChPod7, chPod7)

        ZavrsiNovBezGroup()
        '=======================================================================================
        NovTabEden("p-par_baza", MojTabParalBaza, MojTabCel)
        NovContainer(MojTabParalBaza)

        NovGroup(grboxBaza2, MojTabParalBaza, "p-par_baza")
        ' Parallel-database list and the option to show both together. The whole tab stays hidden
        ' when there are no parallel databases.
        DodPole("p-par_baza", 15, lblFirParal, lstFirParal)
        NadoluTekMe(1.6)
        DodPoleCheckBox("p-prik_zaedno", chPrikZaedno2Bazi)
        ZavrsiGroup(390)

        DefContainer()

    End Sub
    '##################################################################################
    Private Sub DodajPanelGrKupArt()
        ' The group panel is added only when parameter PrikgrKup is "D".
        If Me.PrikGrKup = "D" Then
            ' DrugoLoad also sets both buttons to 110 by 40 and gives the panel a different
            ' colour.
            btnGrArt.Size = New System.Drawing.Size(35, 20)
            btnGrArt.Location = New System.Drawing.Point(5, 48)
            '---------------------------------------------------------------------
            btnGrKup.Size = New System.Drawing.Size(35, 20)
            btnGrKup.Location = New System.Drawing.Point(4, 5)
            '--------------------------------------------------------------------
            With pnlGrArtKup
                .Size = New System.Drawing.Size(130, 90)
                ' Placed at a fixed point on the form itself, not inside pnlLev or a tab.
                .Location = New System.Drawing.Point(210, 440)
                .Controls.AddRange(New System.Windows.Forms.Control() {btnGrKup})
                .BackColor = System.Drawing.Color.FromArgb(CType((214), Byte), CType((214), Byte), _
                    CType((231), Byte))
            End With
            Me.Controls.AddRange(New System.Windows.Forms.Control() {pnlGrArtKup})
        End If
    End Sub
    '##################################################################################
    Protected Overrides Sub DrugoLoad()
        ' Focus starts on the main account, and NaknPoPotv puts it back there.
        Me.ActiveControl = txtKto
        '#################################################################################
        chSite.Text = resTek.GetStrRob("p-check")
        lblch.Top = chSite.Top
        chSite1.Text = resTek.GetStrRob("p-check")
        lblch1.Top = chSite1.Top
        ' Both start dates get DatVre.PrvDatumGod of the current time; the end dates keep their
        ' initial values.
        txtDatNalOd.Value = DatVre.PrvDatumGod(Now)
        txtOd.Value = DatVre.PrvDatumGod(Now)
        ' Must come after the values are set above. Setting a value fires ValueChanged, which
        ' unchecks these boxes.
        chSite.CheckState = CheckState.Checked
        chSite1.CheckState = CheckState.Checked

        ' All nine opposite-value checkboxes share one caption and start hidden. Proveri and
        ' lstTipKup_Validated show them.
        chSifraOd.Text = resTek.GetStrRob("p-kontra")
        chPod1.Text = resTek.GetStrRob("p-kontra")
        chPod2.Text = resTek.GetStrRob("p-kontra")
        chPod3.Text = resTek.GetStrRob("p-kontra")
        chPod4.Text = resTek.GetStrRob("p-kontra")
        chPod5.Text = resTek.GetStrRob("p-kontra")
        chPod6.Text = resTek.GetStrRob("p-kontra")
        chPod7.Text = resTek.GetStrRob("p-kontra")
        chTipKup.Text = resTek.GetStrRob("p-kontra")

        chSifraOd.Visible = False
        chPod1.Visible = False
        chPod2.Visible = False
        chPod3.Visible = False
        chPod4.Visible = False
        chPod5.Visible = False
        chPod6.Visible = False
        chPod7.Visible = False
        chTipKup.Visible = False


        chProverka.Text = resTek.GetStrRob("p-prov_ios")
        chDevizna.Text = resTek.GetStrRob("p-dev_spec")
        chIKupIDob.Text = resTek.GetStrRob("p-ikup_idob")
        chPoOrgEd.Text = resTek.GetStrRob("p-po_orged")
        chGrpPoPat.Text = resTek.GetStrRob("p-po_komerc")


        ' KupDob must be set before the form loads. It is read here and at 517.
        If sKupDob = "1" Then
            chKupDob.Text = resTek.GetStrRob("p-i_kako_dob")
        Else
            chKupDob.Text = resTek.GetStrRob("p-i_kako_kup")
        End If
        chKupDob.Font = New System.Drawing.Font(fontTekNum, 9, FontStyle.Bold)
        ' Fills lstItems before it is sized.
        PopolniItems()

        lstItems.Width = 170 : lstItems.Height = 100
        PopolniPodr()
        With lstPodr
            .Height = .Height + 5
        End With
        If PrikDodSaldo = "D" Then
            lstKojaSpec.TopIndex = 0
        End If
        ' One company code defaults to "I"; every other code gets "T".
        If KojaFirma = "SOLROZO" Then
            txtIstTek.Text = "I"
        Else
            txtIstTek.Text = "T"
        End If
        lblOpisIstTek.Text = resTek.GetStrRob("p-ist_tek")
        '============================================================================================
        lblVal.Visible = False
        txtVal.Visible = False

        '############################################################################################
        lstGradovi.Height = 100 : lstGradovi.Width = 200
        ' Cities and regions are filled from the lists "Grad" and "Gregion", each sized 200 by
        ' 100.
        lstGradovi.PopolniLista("Grad")
        lstReg.Height = 100 : lstReg.Width = 200
        lstReg.PopolniLista("Gregion")
        '############################################################################################
        With lstGroup : .Height = .Height + 5 : End With : PopolniGroup()
        With lstKojaSpec : .Height = .Height + 5 : End With : PopolniKojaSpec()


        With lblKtoKontra
            ' Appends the chKupDob caption chosen above, so this caption also depends on KupDob.
            .Text = .Text & chKupDob.Text
        End With

        lblKtoKontra.Visible = False
        txtKtoKontra.Visible = False
        lblImeKtoKontra.Visible = False


        ' Filled by the stored procedure sp_ListBoxKta with the arguments "" and "-1", then made
        ' 50 taller.
        lstKonta.PopolLstOdProcedura("sp_ListBoxKta", "", "-1")
        With lstKonta
            .Height = .Height + 50
        End With


        chSaldoRO.Text = resTek.GetStrRob("p-saldoRO")
        lstTipKup.Height = 70
        lstTipKup.Width = 200
        ' Partner types come from the list "Gtipkup", sized 200 by 70.
        lstTipKup.PopolniLista("Gtipkup")

        chPoPatnik.Text = resTek.GetStrRob("p-prik_patnik")
        ' Made visible only by lstKojaSpec_Validated.
        chPoPatnik.Visible = False

        ' The caption joins p-samo_so with the caption of classification 4.
        chSamoKDrugo4.Text = resTek.GetStrRob("p-samo_so") & resTek.GetStrRob(AltIm.NajdiOpcImeMaska("podelba4"))


        chStavki.Text = resTek.GetStrRob("p-stavki")
        ' Checked and hidden by default. The grouping handlers show it while a grouping option is
        ' on.
        chStavki.Checked = True
        chStavki.Visible = False

        chNefaktIspr.Text = resTek.GetStrRob("m-nefakt_ispr")
        ' Shown for one company code only. Elsewhere it stays hidden and unchecked, so
        ' PostaviZavrseten stays Ne.
        If KojaFirma = "VELLAZO" Then
            chNefaktIspr.Visible = True
        Else
            chNefaktIspr.Visible = False
        End If


        ' Must run before PostaviPrivFilt, so the names are in place when the form is handed to
        ' RazresiPrivil.
        IminjataPostavi()

        ' Same assignment as the non-currency branch of chDevizna_CheckStateChanged, so loading
        ' and leaving currency mode give the same accounts.
        If sKupDob = "1" Then
            txtKto.Text = DefKonto
            txtKtoKontra.Text = DefKontoDob
        Else
            txtKto.Text = DefKontoDob
            txtKtoKontra.Text = DefKonto
        End If
        '--------------------------------------------------------------------------------
        If TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.IzborKonto).Trim = "N" Then
            txtKto.ReadOnly = True
            txtKtoKontra.ReadOnly = True
            lstKonta.Decekiraj()
            lblKonta.Visible = False
            lstKonta.Visible = False
        End If

        ' A user tied to a unit group gets that group forced and locked. The unit is cleared, so
        ' IzvrsiPrikaz takes the group branch.
        Dim GrOrgIzv As String = TekKorisnik.ProvPrivKonceptTuga(Korisnik.PrivKoncept.GrOrgIzv).Trim
        If GrOrgIzv <> "" Then
            txtOrgEd.Text = ""
            txtOrgEd.ReadOnly = True
            txtGOrgEd.Text = GrOrgIzv
            txtGOrgEd.ReadOnly = True
        End If

        '#############################################################################
        'Paralelna baza
        '----------------------------------------------------------------------------

        MojTabParalBaza.Visible = False

        ' BaziParal staying Nothing means there are no parallel databases, and the tab stays
        ' hidden. Prazno is passed for the last two arguments and is not read on this screen.
        DajFirParal(BaziParal, FirmiParal, Prazno, Prazno)

        ' When BaziParal is not Nothing, there is at least one parallel database to list.
        If BaziParal Is Nothing = False Then
            MojTabParalBaza.Visible = True
            lstFirParal.Height = 80
            Dim iRed As Integer
            Dim Baza As System.Collections.ArrayList = New System.Collections.ArrayList
            lstFirParal.Font = New Font(fontTekNum, 9)
            ' FirmiParal must have at least as many entries as BaziParal. The company name is
            ' shown and the database code is the value.
            For iRed = 0 To UBound(BaziParal)
                Baza.Add(New ArrListBox(FirmiParal(iRed), BaziParal(iRed)))
            Next iRed
            With lstFirParal
                .DataSource = Baza
                .DisplayMember = "getIme"
                .ValueMember = "getKod"
            End With
        End If

        lblOpisPatnOd.Text = resTek.GetStrRob("patnik-od")
        ' Rep-source row hidden here; chGrpPoPat_CheckedChanged shows it.
        lblPatnOd.Visible = False
        ' Same default that chGrpPoPat_CheckedChanged restores.
        txtPatnOd.Text = "P"
        txtPatnOd.Visible = False
        lblOpisPatnOd.Visible = False

        chPrebienPrethProm.Text = resTek.GetStrRob("prik-preb-prethprom")

        ' Runs after all default values above are set.
        PostaviPrivFilt()


        ' These captions and sizes replace the ones DodajPanelGrKupArt sets.
        btnGrKup.Text = resTek.GetStrRob("p-gr_Diviz")
        btnGrKup.Height = 40 : btnGrKup.Width = 110
        btnGrArt.Text = resTek.GetStrRob("m-grart")
        btnGrArt.Height = 40 : btnGrArt.Width = 110
        pnlGrArtKup.BackColor = System.Drawing.Color.FromArgb(CType((204), Byte), CType((232), Byte), _
             CType((214), Byte))

        ' Caption only; txtIstTek_Validated decides visibility.
        chKomKajPat.Text = resTek.GetStrRob("komerc_od_raspr")

    End Sub
    '###################################################################################
    Private Sub IminjataPostavi()
        ' Gives controls fixed names. Not every control gets one: txtPod6, txtPod7, txtPatnOd,
        ' lstFirParal, lstItems, chKomKajPat and the opposite-value checkboxes keep their
        ' defaults.
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"

        txtKto.Name = "tKto"
        txtKtoKontra.Name = "tKtoKontra"
        txtSifraOd.Name = "tSifraOd"
        txtSifraDo.Name = "tSifraDo"

        txtImeOd.Name = "tImeOd"
        txtImeDo.Name = "tImeDo"
        txtSaldoOd.Name = "tSaldoOd"
        txtSaldoDo.Name = "tSaldoDo"
        txtPat.Name = "tPat"
        txtIstTek.Name = "tIstTek"


        txtDivizija.Name = "tDivizija"

        txtPod1.Name = "tPod1"
        txtPod2.Name = "tPod2"
        txtPod3.Name = "tPod3"
        txtPod4.Name = "tPod4"
        txtPod5.Name = "tPod5"
        txtSifraTip.Name = "tSifraTip"
        txtNivo.Name = "tNivo"
        txtVal.Name = "tVal"
        txtTDolziOd.Name = "tTDolziOd"
        txtTDolziDo.Name = "tTDolziDo"
        txtTPobarOd.Name = "tTPobarOd"
        txtTPobarDo.Name = "tTPobarDo"
        txtVDolziOd.Name = "tVDolziOd"
        txtVDolziDo.Name = "tVDolziDo"
        txtVPobarOd.Name = "tVPobarOd"
        txtVPobarDo.Name = "tVPobarDo"
        chProverka.Name = "cProverka"
        chDevizna.Name = "cDevizna"
        chKupDob.Name = "cKupDob"
        chIKupIDob.Name = "cIKupIDob"
        chPrikZaedno2Bazi.Name = "cPrikZaedno2Bazi"
        chPoOrgEd.Name = "cPoOrgEd"
        chGrpPoPat.Name = "cGrpPoPat"
        lstGroup.Name = "olbGroup"
        lstPodr.Name = "olbPodr"
        lstKojaSpec.Name = "olbKojaSpec"
        grboxOdKomint.Name = "gItems"
        ' The base-class buttons btnEkran, btnPreview and btnPrint are renamed too.
        btnEkran.Name = "bEkran"
        btnPreview.Name = "bPreview"
        btnPrint.Name = "bPrint"
        chSaldoRO.Name = "cSaldoRO"
        chPoPatnik.Name = "cPoPatnik"
        chSamoKDrugo4.Name = "cSamoKDrugo4"
        txtGPat.Name = "tGPat"
        chPrebienPrethProm.Name = "cPrebienPrethProm"
        chNefaktIspr.Name = "cNefaktIspr"
    End Sub
    '###################################################################################
    Private Sub PopolniItems()

        ' Nineteen column choices with fixed captions. Order matters, because DajCekirani writes
        ' indices 0 to 4, the turnover and balance rows, into KolGroupDinam.
        Dim lst As New System.Collections.ArrayList

        With lst
            .Add(New ArrListBox("Tek. prom. - dol`i", "Vk_Dolzi"))
            .Add(New ArrListBox("Tek. prom. - pobar", "Vk_Pobar"))
            .Add(New ArrListBox("Vk. promet - dol`i", "VkVk_Dolzi"))
            .Add(New ArrListBox("Vk. prom. - pobar.", "VkVk_Pobar"))
            .Add(New ArrListBox("Vk. promet - Saldo", "Saldo"))

            .Add(New ArrListBox("Podelba 1", "Kdrugo1"))
            .Add(New ArrListBox("Podelba 2", "Kdrugo2"))
            .Add(New ArrListBox("Sopstvenik", "Sopstvenik"))
            .Add(New ArrListBox("Adresa", "Adresa"))
            .Add(New ArrListBox("Mesto", "SMesto"))
            .Add(New ArrListBox("Telefon", "Telefon"))
            .Add(New ArrListBox("Faks", "Fax"))
            .Add(New ArrListBox("El. po{ta", "EMail"))
            .Add(New ArrListBox("Banka", "Banka"))
            .Add(New ArrListBox("@iro smetka", "Ziro"))
            .Add(New ArrListBox("EDB", "Danocen"))
            .Add(New ArrListBox("Patnik", "Sifra_Pat"))
            .Add(New ArrListBox("Nivo", "Sifra_Nivo"))
            .Add(New ArrListBox("Rabat", "Uces"))
        End With
        With lstItems
            .DataSource = lst
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
            ' The same list is also handed to DodeliEksternoArr.
            .DodeliEksternoArr(lst)
        End With

    End Sub
    '###################################################################################
    Private Sub PopolniPodr()

        ' Two rows with empty values, code then name. IzvrsiPrikaz reads only the position.
        Dim lst As New System.Collections.ArrayList

        lstPodr.Font = New Font(fontTekNum, 9)
        With lst
            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("Ime"), ""))
        End With
        With lstPodr
            .DataSource = lst
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub
    '###################################################################################
    Private Sub PopolniGroup()

        ' Three rows with empty values: partner, region, city. IzvrsiPrikaz maps their positions
        ' to SitePodr.
        Dim lst As New System.Collections.ArrayList

        lstGroup.Font = New Font(fontTekNum, 9)
        With lst
            .Add(New ArrListBox(resTek.GetStrRob("komint"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("m-region"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-grad"), ""))
        End With
        With lstGroup
            .DataSource = lst
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub
    '###################################################################################
    Private Sub PopolniKojaSpec()

        ' The rows depend on chDevizna and chKupDob at call time, so this must run again whenever
        ' either changes. Both non-currency lists have five rows and the currency list has three;
        ' all values are empty, so only positions matter.
        Dim lst As New System.Collections.ArrayList

        lstKojaSpec.Font = New Font(fontTekNum, 9)
        lst.Clear()
        If chDevizna.Checked = False Then
            If chKupDob.Checked = False Then
                With lst
                    .Add(New ArrListBox(resTek.GetStrRob("p-saldo_dolpob"), ""))
                    .Add(New ArrListBox(resTek.GetStrRob("p-tek_prom"), ""))
                    .Add(New ArrListBox(resTek.GetStrRob("p-bez_tekprom"), ""))
                    .Add(New ArrListBox(resTek.GetStrRob("p-prik_pocsaldo"), ""))
                    ' Without chKupDob, row 3 is the opening balance and row 4 is the complete
                    ' view, which sets KonZaRealizirani.
                    .Add(New ArrListBox(resTek.GetStrRob("p-kompletna"), ""))
                End With
            Else
                With lst
                    .Add(New ArrListBox(resTek.GetStrRob("p-saldo_dolpob"), ""))
                    .Add(New ArrListBox(resTek.GetStrRob("p-tek_prom"), ""))
                    .Add(New ArrListBox(resTek.GetStrRob("p-bez_tekprom"), ""))
                    ' With chKupDob, the shortened view takes row 3 and moves the opening balance
                    ' to row 4.
                    .Add(New ArrListBox(resTek.GetStrRob("p-skraten"), ""))
                    .Add(New ArrListBox(resTek.GetStrRob("p-prik_pocsaldo"), ""))
                End With
            End If
        Else

            With lst
                .Add(New ArrListBox(resTek.GetStrRob(""), ""))
                .Add(New ArrListBox(resTek.GetStrRob("p-samo_devprom"), ""))
                .Add(New ArrListBox(resTek.GetStrRob("p-samo_vkprom"), ""))
            End With
        End If
        With lstKojaSpec
            .DataSource = lst
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub
    '###################################################################################
    Protected Overrides Sub NaknPoPotv()

        ' Returns focus to the main account, as at load.
        Me.ActiveControl = txtKto

    End Sub
    '###################################################################################
    Protected Overrides Function TocnaVisina() As Integer

        Return ZgolemenaVisina(2.9)

    End Function
    '###################################################################################
    Protected Overrides Sub IzvrsiPrikaz()

        ' Local Boolean used in comparisons such as lstItems.DaliECekirano = Da. DaNe values are
        ' always written qualified.
        Dim Da As Boolean = True

        ' Runs before anything else is read, so the run stops without side effects when the
        ' required account is empty.
        If KtoMoraKartKup = "D" _
            AndAlso txtKto.Text.Trim = "" Then
            ' Shows message VnKto and leaves before any control or shared field is touched.
            Msg.Por("VnKto")
            Exit Sub
        End If

        Dim Prik_Komint As String, DatumDo As String
        Dim DatumOd As String, PoIme As String = ""

        ' KolPolinja is fixed at 6. BrPolinja is the total item count (19), not the checked count,
        ' and it matches the number of slots in Prik_Komint.
        Dim KolPolinja As Integer = 6
        ' This is always 19, the item count from PopolniItems. The report builders receive it
        ' together with the padded Prik_Komint string.
        Dim BrPolinja As Integer = lstItems.Items.Count
        ' Stays standard unless the dynamic or currency branch below changes it.
        Dim KakovReport As KakovReport = Izvestai.KakovReport.Standarden

        '==========================================================================================
        Dim OrgEd As String = ""

        ' DaliOrgEd is never changed in this procedure and is always passed as Ne.
        Dim DaliOrgEd As DaNe = DaNe.Ne  'po OrgEd -.grupirrani podatocii

        ' Carries the unit group. It stays empty whenever a unit is set.
        Dim filtOrgEd As String = ""

        '==========================================================================================
        Dim PoSoBaza As DaNe = DaNe.Da  'da ne=ne vrakjaj bez promet
        Dim StyDev As DaNe = DaNe.Ne
        Dim Prevod As DaNe = DaNe.Ne  'Moze selekcija nad devizna.Ja vrakja na denari.
        Dim TipReport As KupuvacDobavuvac
        Dim TipZiro As DaNe = DaNe.Ne
        Dim TipProverka As DaNe
        Dim KomentarPuk As DaNe = DaNe.Ne
        '========================================================================================
        Dim TutlutisaId As DaNe = DaNe.Ne
        '========================================================================================
        Dim DatumMensKrajOd, DatumMensKrajDo As String
        Dim Pod1 As DaNe = DaNe.Ne, Pod2 As DaNe = DaNe.Ne, Pod3 As DaNe = DaNe.Ne, Pod4 As DaNe = DaNe.Ne
        Dim Pod5 As DaNe = DaNe.Ne, Pod6 As DaNe = DaNe.Ne, Pod7 As DaNe = DaNe.Ne
        '========================================================================================
        Dim PodRedeno As Podreduvanje = Podreduvanje.PoSifra
        Dim ZemiSamoSaldo As DaNe = DaNe.Ne
        Dim DefStavki As DaNe = DaNe.Da
        Dim PostaviZavrseten As DaNe = DaNe.Ne
        ' Checked cities and regions, as returned by the lists' own DajCekirani.
        Dim GradRegKomint As String = lstGradovi.DajCekirani, RegionKomint As String = lstReg.DajCekirani
        ' Stays "K" unless lstGroup is on row 1 or 2.
        Dim SitePodr As String = "K"
        Dim DaliPatnikRamno As String = "N"
        ' Starts with the checked accounts. txtKto and, with both sides, txtKtoKontra are appended
        ' later.
        Dim KontiGrupa As String = lstKonta.DajCekiraniSoNavodnici

        Dim SamoDevTekProm As DaNe = DaNe.Ne
        Dim KomintSaldoRO As DaNe = DaNe.Ne

        Dim TipKup As String = lstTipKup.DajCekiraniSoNavodnici

        'Sopstena divizija============================================================================================================    
        Dim SpecDiviz As DaNe = DaNe.Ne
        Dim SpecSoKDr4 As DaNe = DaNe.Ne

        Dim PrikFirParal As DaNe = DaNe.Ne
        ' Single quotes are stripped from the checked parallel databases. When any database is
        ' checked, the block at 829 adds a trailing comma.
        Dim FirParal As String = Konv.ObjVoStr(Replace(lstFirParal.DajCekiraniSoNavodnici, "'", ""))
        Dim PrevzemiSdDDO4 As DaNe = DaNe.Ne
        'Kontrolen reden broj============================================================================================================
        Dim SoKonRB As DaNe = DaNe.Ne

        Dim PoVoKoponki As DaNe = DaNe.Ne
        Dim KonZaRealizirani As DaNe = DaNe.Ne

        If FirParal.Trim <> "" Then
            FirParal = FirParal & ","
        End If

        ' These list boxes are read by TopIndex, the row at the top. The selection is set to that
        ' row so the two agree. Index meanings follow the order in which the Popolni methods add
        ' rows; for lstPodr, 1 means ordering by name.
        Dim PosLst As Integer = lstPodr.TopIndex
        lstPodr.SetSelected(PosLst, True)
        If lstPodr.TopIndex = 1 Then PodRedeno = Podreduvanje.PoIme

        ' lstGroup rows come from PopolniGroup: 0 is partner (SitePodr stays "K"), 1 is region
        ' ("R"), 2 is city ("G").
        PosLst = lstGroup.TopIndex
        lstGroup.SetSelected(PosLst, True)
        If lstGroup.TopIndex = 1 Then
            SitePodr = "R"
        ElseIf lstGroup.TopIndex = 2 Then
            SitePodr = "G"
        End If

        ' What an index means depends on which list PopolniKojaSpec built, so this branch tests
        ' chDevizna and chKupDob in the same way. Without currency, rows 0-2 are the same in both
        ' lists. At row 3, the list with chKupDob has the shortened view, which sets
        ' ZemiSamoSaldo. The list without it has the opening-balance view, which sets
        ' PrevzemiSdDDO4 and sends the run to SpecKomint2.
        PosLst = lstKojaSpec.TopIndex
        lstKojaSpec.SetSelected(PosLst, True)
        ' The currency list has three rows. Row 0 (empty caption) sets neither flag, row 1 sets
        ' only currency turnover, and row 2 sets total turnover with PoSoBaza.
        If Not chDevizna.Checked Then
            If lstKojaSpec.TopIndex = 0 Then
                ' Row 0 sets StyDev to Da. Rows 1 and 2 set it to Ne and differ only in PoSoBaza,
                ' which row 2 turns off.
                StyDev = DaNe.Da : PoSoBaza = DaNe.Da
            ElseIf lstKojaSpec.TopIndex = 1 Then
                StyDev = DaNe.Ne : PoSoBaza = DaNe.Da
            ElseIf lstKojaSpec.TopIndex = 2 Then
                StyDev = DaNe.Ne : PoSoBaza = DaNe.Ne
            ElseIf lstKojaSpec.TopIndex = 3 Then
                If chKupDob.Checked = True Then
                    '=====================================
                    StyDev = DaNe.Ne
                    PoSoBaza = DaNe.Da
                    ZemiSamoSaldo = DaNe.Da
                Else
                    ' Example: without chKupDob, row 3 sends the run to SpecKomint2, with StyDev
                    ' Da only when chPoPatnik is checked.
                    PrevzemiSdDDO4 = DaNe.Da
                    If chPoPatnik.Checked = True Then
                        StyDev = DaNe.Da
                    End If
                End If
            ElseIf lstKojaSpec.TopIndex = 4 Then
                If chKupDob.Checked = True Then
                    PrevzemiSdDDO4 = DaNe.Da
                    If chPoPatnik.Checked = True Then
                        StyDev = DaNe.Da
                    End If
                Else
                    ' Row 4 without chKupDob, the complete view, sets KonZaRealizirani and stays
                    ' on the SpecKomint path.
                    KonZaRealizirani = DaNe.Da
                End If
            Else
                ' Any index above 4 also takes the opening-balance path.
                PrevzemiSdDDO4 = DaNe.Da
                If chPoPatnik.Checked = True Then
                    StyDev = DaNe.Da
                End If
            End If
        Else
            '=============================================================
            If lstKojaSpec.TopIndex = 0 Then
                '=====================================
                SamoDevTekProm = DaNe.Ne
                PoSoBaza = DaNe.Ne
            ElseIf lstKojaSpec.TopIndex = 1 Then
                '=====================================
                SamoDevTekProm = DaNe.Da
                PoSoBaza = DaNe.Ne
            Else
                SamoDevTekProm = DaNe.Ne
                ' Row 2 of the currency list, and any higher index, sends total turnover.
                PoSoBaza = DaNe.Da
            End If
        End If
        ' Choosing dynamic columns drops the parallel-database options and the balance option.
        ' chPrikZaedno2Bazi is cleared here, before it is read at 997, so PrikFirParal stays Ne.
        If lstItems.DaliECekirano = Da Then
            lstFirParal.Decekiraj()
            chPrikZaedno2Bazi.Checked = False
            chSaldoRO.Checked = False
            FirParal = ""
        End If
        ' Unit and unit group exclude each other. A unit wins, and the group is passed only when
        ' no unit is set. The two Validated handlers also keep only one of them filled.
        If txtOrgEd.Text.Trim <> "" Then
            ' Example: unit "01" together with group "G1" sends OrgEd "01" and an empty filtOrgEd.
            OrgEd = txtOrgEd.Text.Trim
            filtOrgEd = ""
        Else
            OrgEd = ""
            filtOrgEd = txtGOrgEd.Text.Trim
        End If

        ' Each of these checkboxes is visible only while its field has a value (see Proveri and
        ' lstTipKup_Validated). Hiding a box also unchecks it, so a flag cannot be Da for an empty
        ' field.
        If chSifraOd.CheckState = CheckState.Checked Then SoKonRB = DaNe.Da
        If chTipKup.CheckState = CheckState.Checked Then TutlutisaId = DaNe.Da
        If chPod1.CheckState = CheckState.Checked Then Pod1 = DaNe.Da
        If chPod2.CheckState = CheckState.Checked Then Pod2 = DaNe.Da
        If chPod3.CheckState = CheckState.Checked Then Pod3 = DaNe.Da
        If chPod4.CheckState = CheckState.Checked Then Pod4 = DaNe.Da
        If chPod5.CheckState = CheckState.Checked Then Pod5 = DaNe.Da
        If chPod6.CheckState = CheckState.Checked Then Pod6 = DaNe.Da
        If chPod7.CheckState = CheckState.Checked Then Pod7 = DaNe.Da
        If chSaldoRO.Checked = Da Then KomintSaldoRO = DaNe.Da
        If chSamoKDrugo4.Checked = Da Then SpecSoKDr4 = DaNe.Da
        ' Unchecking chStavki is the only way DefStavki becomes Ne, and it is passed only to
        ' SpecKomint.
        If chStavki.Checked = False Then DefStavki = DaNe.Ne


        If chPrebienPrethProm.Checked = Da Then
            PoVoKoponki = DaNe.Da
        End If

        If chKomKajPat.Checked = Da Then
            KomentarPuk = DaNe.Da
        End If

        ' While "all" is checked, DatumOd and DatumDo stay Nothing and are passed that way. The
        ' date boxes are read only when the box is cleared. The posting-date pair below follows
        ' the same rule.
        If chSite.Checked = False Then
            ' Dates go out as strings made by Convert.ToString from each box's value.
            DatumOd = Convert.ToString(txtOd.Value)
            DatumDo = Convert.ToString(txtDo.Value)

        End If
        '=================================================
        If chSite1.Checked = False Then

            DatumMensKrajOd = Convert.ToString(txtDatNalOd.Value)
            DatumMensKrajDo = Convert.ToString(txtDatNalDo.Value)


        End If
        '=================================================
        If chSite.Checked = False AndAlso chSite1.Checked = False Then
            ' Only a message. The run continues and sends both ranges.
            Msg.Por("NeDatNalDatDok")
        End If
        ' PoIme is the upper bound of the name range. It is padded with "z" to 25 characters so
        ' every name that starts with the typed text sorts below it. Example: "ABC" becomes "ABC"
        ' followed by 22 "z". Text of 25 or more characters gets no padding, because the loop then
        ' runs zero times.
        Dim StrPopolni As String = ""
        Dim I As Integer
        If txtImeDo.Text.Trim <> "" Then
            For I = 1 To 25 - Len(txtImeDo.Text.Trim)
                StrPopolni = StrPopolni & "z"
            Next I
        End If
        '===============================================================================================================
        If txtImeDo.Text.Trim <> "" Then
            PoIme = txtImeDo.Text.Trim & StrPopolni
        ElseIf txtImeOd.Text.Trim <> "" Then
            For I = 1 To 25 - Len(txtImeOd.Text.Trim)
                StrPopolni = StrPopolni & "z"
            Next I
            PoIme = txtImeOd.Text.Trim & StrPopolni
        Else : PoIme = ""
        End If
        If chProverka.CheckState = CheckState.Checked Then
            ' The dynamic branch below can force this back to Ne.
            TipProverka = DaNe.Da
        Else
            TipProverka = DaNe.Ne
        End If

        If chDevizna.CheckState = CheckState.Checked Then
            Prevod = DaNe.Da
        End If

        ' Without chKupDob, the side comes from KupDob: "1" means customers and any other value
        ' means suppliers. With chKupDob checked, both sides are reported.
        If chKupDob.CheckState = CheckState.Unchecked Then
            If sKupDob = "1" Then
                TipReport = KupuvacDobavuvac.Kupuvac
            Else
                TipReport = KupuvacDobavuvac.Dobavuvac
            End If
        Else
            TipReport = KupuvacDobavuvac.IKupIDob
        End If
        Dim KakVoImeKup As String
        ' The raw KupDob text is passed along as well, whatever its value.
        KakVoImeKup = sKupDob

        'Zapolnuva skrateno za group_dody, group_by
        Prik_Komint = DajCekirani(lstItems)

        ' Any checked item in lstItems turns a non-currency report into the dynamic one. The
        ' dynamic report then drops the check mode and both grouping options. Currency always
        ' takes precedence over dynamic.
        If iBrPolinja > 0 And chDevizna.Checked = False Then
            KakovReport = Izvestai.KakovReport.Dinamicki
            chProverka.CheckState = CheckState.Unchecked
            TipProverka = DaNe.Ne
            chPoOrgEd.Checked = False
            chGrpPoPat.Checked = False
        ElseIf chDevizna.Checked = True Then   'Prosireno dodadeno(13.10.97)
            KakovReport = Izvestai.KakovReport.Devizen
        End If

        If chIKupIDob.Checked = True Then
            TipZiro = DaNe.Da
        End If
        '-----------------------------------------------------------------
        If chPrikZaedno2Bazi.Checked = True Then
            ' Both grouping options are cleared before DaliPatnikRamno is worked out below, so it
            ' stays "N".
            PrikFirParal = DaNe.Da
            chPoOrgEd.Checked = False
            chGrpPoPat.Checked = False
        End If

        ' DaliPatnikRamno is "D" when grouping by unit and the text of txtPatnOd (default "P")
        ' when grouping by rep. Otherwise it stays "N".
        If chPoOrgEd.Checked = True Then
            DaliPatnikRamno = "D"
        ElseIf chGrpPoPat.Checked = True Then
            DaliPatnikRamno = txtPatnOd.Text
        End If
        '=================================================
        If txtKto.Text <> "" Then
            If KontiGrupa.Trim <> "" Then
                ' Example: a list value 'A' and txtKto 1200 give 'A','1200'. A quote inside the
                ' account is doubled, and the account text is not trimmed.
                KontiGrupa = KontiGrupa & ",'" & txtKto.Text.Replace("'", "''") & "'"
            Else
                KontiGrupa = KontiGrupa & "'" & txtKto.Text.Replace("'", "''") & "'"
            End If
        End If
        '===================================================
        If chKupDob.Checked = True AndAlso txtKtoKontra.Text <> "" Then
            If KontiGrupa.Trim <> "" Then
                KontiGrupa = KontiGrupa & ",'" & txtKtoKontra.Text.Replace("'", "''") & "'"
            Else
                KontiGrupa = KontiGrupa & "'" & txtKtoKontra.Text.Replace("'", "''") & "'"
            End If
        End If

        ' The division filter applies only when parameter DivizSpec is "D" or "T" and a division
        ' is entered.
        If TekParam.DivizSpec = "D" OrElse TekParam.DivizSpec = "T" Then
            If txtDivizija.Text <> "" Then
                SpecDiviz = DaNe.Da
            End If
        End If
        If chNefaktIspr.Checked = True Then
            PostaviZavrseten = DaNe.Da
        End If

        ' The opening-balance view goes to SpecKomint2. It always receives Ne for check, currency
        ' and rep grouping, the standard report type, and PoVoKoponki. GrKupObj, DefStavki,
        ' PostaviZavrseten and the rep-group code are passed only to SpecKomint.
        If PrevzemiSdDDO4 = DaNe.Ne Then
            ' txtKto.Text is passed twice, once beside txtKtoKontra and again after SitePodr.
            ' GrKupObj is whatever the group popup last returned.
            SpecKomint(KadeIzv, txtSifraOd.Text, SoKonRB, txtSifraDo.Text, OrgEd, txtKto.Text, txtKtoKontra.Text, KontiGrupa, DaliOrgEd, TipReport, PoSoBaza, DatumOd, DatumDo, DatumMensKrajOd, DatumMensKrajDo, txtSaldoOd.Text.Trim, txtSaldoDo.Text.Trim, TipKup, TutlutisaId, txtPod1.Text, Pod1, txtPod2.Text, Pod2, txtImeOd.Text.Trim, PoIme, TipProverka, Prevod, KakVoImeKup, txtNivo.Text.Trim, filtOrgEd, Prik_Komint, KolPolinja, BrPolinja, KakovReport, txtPat.Text.Trim, txtTDolziOd.Text, txtTDolziDo.Text, txtTPobarOd.Text, txtTPobarDo.Text, txtVDolziOd.Text, txtVDolziDo.Text, txtVPobarOd.Text, txtVPobarDo.Text, TipZiro, FirParal, PrikFirParal, PodRedeno, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtSifraTip.Text, StyDev, txtIstTek.Text, txtVal.Text, GradRegKomint, RegionKomint, SitePodr, txtKto.Text, SamoDevTekProm, DaliPatnikRamno, KolGroupDinam, ZemiSamoSaldo, KomintSaldoRO, Pod3, Pod4, Pod5, txtDivizija.Text, SpecSoKDr4, txtGPat.Text, txtPod6.Text, Pod6, txtPod7.Text, Pod7, SpecDiviz, DefStavki, GrKupObj, KomentarPuk, PostaviZavrseten)
        Else

            ' SpecKomint2 gets no separate account arguments at the start. The accounts reach it
            ' through KontiGrupa and the later txtKto.Text, and PoVoKoponki is passed to it as the
            ' last-but-one argument.
            SpecKomint2(KadeIzv, txtSifraOd.Text, SoKonRB, txtSifraDo.Text, OrgEd, KontiGrupa, DaliOrgEd, TipReport, PoSoBaza, DatumOd, DatumDo, DatumMensKrajOd, DatumMensKrajDo, txtSaldoOd.Text.Trim, txtSaldoDo.Text.Trim, TipKup, TutlutisaId, txtPod1.Text, Pod1, txtPod2.Text, Pod2, txtImeOd.Text.Trim, PoIme, DaNe.Ne, DaNe.Ne, KakVoImeKup, txtNivo.Text.Trim, filtOrgEd, Prik_Komint, KolPolinja, BrPolinja, Izvestai.KakovReport.Standarden, txtPat.Text.Trim, txtTDolziOd.Text, txtTDolziDo.Text, txtTPobarOd.Text, txtTPobarDo.Text, txtVDolziOd.Text, txtVDolziDo.Text, txtVPobarOd.Text, txtVPobarDo.Text, TipZiro, FirParal, PrikFirParal, PodRedeno, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtSifraTip.Text, StyDev, txtIstTek.Text, txtVal.Text, GradRegKomint, RegionKomint, SitePodr, txtKto.Text, SamoDevTekProm, DaNe.Ne, KolGroupDinam, DaNe.Ne, KomintSaldoRO, Pod3, Pod4, Pod5, txtDivizija.Text, SpecSoKDr4, txtPod6.Text, Pod6, txtPod7.Text, Pod7, PoVoKoponki, KomentarPuk)

        End If

        ' KolGroupDinam and iBrPolinja are Shared, and DajCekirani only appends to them. They must
        ' be cleared after every run. Otherwise the next run, on this or any other instance of the
        ' screen, starts with the old columns, and iBrPolinja > 0 forces the dynamic report.
        iBrPolinja = 0
        KolGroupDinam = ""
        FirParal = ""

    End Sub
    '###################################################################################
    Private Shared Function DajCekirani(ByVal lst As OpstChkListBox) As String
        Dim Da As Boolean = True
        Dim I As Integer
        Dim TmpPrik As String = ""
        ' Each item yields a 60-character slot when its texts fit, and the slots are joined by
        ' commas. For 19 items that is 19 × 60 + 18 = 1158 characters. PadRight does not truncate,
        ' so a longer value or caption widens its slot.
        For I = 0 To lst.Items.Count - 1
            ' The comma goes before every item except the first. After the first pass TmpPrik is
            ' never empty, because unchecked items add spaces too.
            If TmpPrik <> "" Then
                TmpPrik = TmpPrik & ","
            End If
            ' SetSelected moves the selection onto item I, so SelectedValue and SelectedItem below
            ' read this item and not an earlier selection.
            If lst.GetItemChecked(I) = Da Then
                lst.SetSelected(I, True)
                ' Indices 0-4 are the turnover and balance rows of PopolniItems. Checking items 0
                ' and 3 gives KolGroupDinam "03". Reordering PopolniItems changes this string.
                If I < 5 Then
                    ' Only indices below 5 are recorded, each as a single digit.
                    KolGroupDinam = KolGroupDinam & Konv.ObjVoStr(I)
                End If
                ' The value is left-aligned in 30 characters and the caption right-aligned in 30.
                TmpPrik = TmpPrik & _
                      Convert.ToString(lst.SelectedValue).PadRight(30) & _
                      lst.GetItemText(lst.SelectedItem).PadLeft(30)
                ' Only the last checked index survives here: checking items 2 and 7 leaves 8. Zero
                ' means nothing was checked.
                iBrPolinja = I + 1
            Else
                TmpPrik = TmpPrik & "".PadRight(60)
            End If
        Next
        Return TmpPrik

    End Function
    '###################################################################################
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged

        ' Editing either date clears "all", so the typed range is what gets used.
        chSite.CheckState = CheckState.Unchecked

    End Sub
    '###################################################################################
    Private Sub txtDatNalOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalOd.ValueChanged, txtDatNalDo.ValueChanged

        ' Same rule for the posting dates and chSite1.
        chSite1.CheckState = CheckState.Unchecked

    End Sub
    '###################################################################################
    Private Sub txtSifraOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifraOd.Validated

        ' Proveri shows chSifraOd or unchecks and hides it, depending on whether the code field
        ' has text.
        Proveri(txtSifraOd, chSifraOd)

    End Sub
    '###################################################################################
    Private Sub txtPod1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod1.Validated

        Proveri(txtPod1, chPod1)

    End Sub
    '###################################################################################
    Private Sub txtPod2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod2.Validated

        Proveri(txtPod2, chPod2)

    End Sub
    '###################################################################################
    Private Sub txtPod3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod3.Validated

        Proveri(txtPod3, chPod3)

    End Sub
    '###################################################################################
    Private Sub txtPod4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod4.Validated

        Proveri(txtPod4, chPod4)

    End Sub
    '###################################################################################
    Private Sub txtPod5_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod5.Validated

        Proveri(txtPod5, chPod5)

    End Sub
    '###################################################################################
    Private Sub txtPod6_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod6.Validated

        Proveri(txtPod6, chPod6)

    End Sub
    '###################################################################################
    Private Sub txtPod7_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod7.Validated

        Proveri(txtPod7, chPod7)

    End Sub
    '###################################################################################
    Private Sub lstTipKup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTipKup.Validated

        Dim Da As Boolean = True
        ' Same rule as Proveri, applied to the type list and its checkbox.
        If lstTipKup.DaliECekirano = Da Then
            chTipKup.Visible = True
        Else
            chTipKup.Checked = False
            chTipKup.Visible = False
        End If

    End Sub
    '###################################################################################
    Private Function Proveri(ByVal txt As System.Windows.Forms.TextBox, ByVal ch As OpstCheckBox) As String
        ' Shows the opposite-value checkbox only while the field has text. Emptying the field
        ' unchecks and hides it. Callers ignore the return value.
        If txt.Text.Trim <> "" Then
            ch.Visible = True
        Else
            ch.CheckState = CheckState.Unchecked
            ch.Visible = False
        End If
    End Function
    '###################################################################################
    Private Sub chDevizna_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chDevizna.CheckStateChanged

        ' Runs on every change, in both directions, before the screen is reshaped.
        PrikaziCistoNaslov()

        '-----------------------------------------------------------------------
        If chDevizna.CheckState = CheckState.Checked Then
            ' Unchecking chKupDob runs its handler, which makes chDevizna, chPoOrgEd and
            ' chGrpPoPat visible again. The hiding below must stay after this line.
            chKupDob.CheckState = CheckState.Unchecked
            chKupDob.Visible = False
            ' The level is cleared and hidden, so a currency run sends an empty level.
            lblNivo.Visible = False
            txtNivo.Text = "" : txtNivo.Visible = False
            lblImeNivo.Text = "" : lblImeNivo.Visible = False
            lblGOrgEd.Visible = False
            txtGOrgEd.Visible = False
            ' Hides the column list. Items already checked stay checked, but IzvrsiPrikaz picks
            ' the currency report ahead of the dynamic one.
            grboxOdKomint.Visible = False
            ' Unchecked so that TipZiro is Ne in currency mode.
            chIKupIDob.Checked = False : lblIKupIDob.Visible = False
            chIKupIDob.Visible = False
            lblVal.Visible = True
            txtVal.Visible = True
            ' Hidden, but its TopIndex is still read into SitePodr.
            lblGroup.Visible = False
            lstGroup.Visible = False
            ' Rebuilt after chDevizna is already checked, so the list gets the three currency
            ' rows.
            PopolniKojaSpec()

            chPoOrgEd.Checked = False
            chPoOrgEd.Visible = False
            chGrpPoPat.Checked = False
            chGrpPoPat.Visible = False

            If sKupDob = "1" Then
                ' Only txtKto changes here. The counter account is hidden, because chKupDob was
                ' just unchecked.
                txtKto.Text = DevDefKonto
            Else
                txtKto.Text = DevDefKontoDob
            End If
            ' lstFirParal_Validated shows this option again only outside currency mode.
            chSamoKDrugo4.Checked = False : chSamoKDrugo4.Visible = False
            lblGPat.Visible = False
            lblImeGPat.Visible = False
            ' The rep group is cleared so it cannot reach the report.
            txtGPat.Text = ""
            txtGPat.Visible = False

            ' The turnover groups are hidden, but their boxes keep their text and are still
            ' passed.
            grboxTekoven.Visible = False
            grboxVkupen.Visible = False
        Else
            ' Reverses the currency branch. The level and rep group come back empty, and the
            ' column list comes back as it was left.
            chPoOrgEd.Visible = True
            chGrpPoPat.Visible = True
            chKupDob.Visible = True
            lblNivo.Visible = True
            txtNivo.Visible = True
            lblImeNivo.Visible = True
            lblGOrgEd.Visible = True
            txtGOrgEd.Visible = True
            grboxOdKomint.Visible = True
            lblIKupIDob.Visible = True
            chIKupIDob.Visible = True
            lblVal.Visible = False
            txtVal.Visible = False
            lblGroup.Visible = True
            lstGroup.Visible = True
            PopolniKojaSpec()
            ' Restores the same default accounts that DrugoLoad sets.
            If sKupDob = "1" Then
                txtKto.Text = DefKonto
                txtKtoKontra.Text = DefKontoDob
            Else
                txtKto.Text = DefKontoDob
                txtKtoKontra.Text = DefKonto
            End If
            chSamoKDrugo4.Visible = True
            lblGPat.Visible = True
            lblImeGPat.Visible = True
            txtGPat.Visible = True

            grboxTekoven.Visible = True
            grboxVkupen.Visible = True

        End If

    End Sub
    '###################################################################################
    Private Sub chDevizna_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chDevizna.CheckedChanged
        ' The netting option is checked by default only outside currency mode. Its visibility is
        ' set by the lstKojaSpec handlers.
        chPrebienPrethProm.Checked = Not chDevizna.Checked
    End Sub
    '###################################################################################
    Private Sub chKupDob_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chKupDob.CheckStateChanged

        ' PopolniKojaSpec reads chKupDob here. When chDevizna gets unchecked below, its handler
        ' builds the list again.
        PopolniKojaSpec()

        If chKupDob.CheckState = CheckState.Checked Then
            ' Unchecking currency runs its handler, which shows the grouping options again and
            ' resets txtKto and txtKtoKontra to their defaults. The lines below hide the options
            ' again, so this line must stay first.
            chDevizna.CheckState = CheckState.Unchecked
            chDevizna.Visible = False
            ' The counter account is shown so it can be entered and joined into KontiGrupa.
            lblKtoKontra.Visible = True
            txtKtoKontra.Visible = True
            lblImeKtoKontra.Visible = True

            ' Both grouping options are unchecked and hidden while both sides are reported.
            chPoOrgEd.Checked = False
            chPoOrgEd.Visible = False
            chGrpPoPat.Checked = False
            chGrpPoPat.Visible = False

        Else
            ' Leaving both-sides mode shows currency and grouping again and hides the counter
            ' account. Its text stays, but it is no longer added to KontiGrupa.
            chDevizna.Visible = True
            chPoOrgEd.Visible = True
            chGrpPoPat.Visible = True
            lblKtoKontra.Visible = False
            txtKtoKontra.Visible = False
            lblImeKtoKontra.Visible = False
        End If

    End Sub
    '###################################################################################
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated

        ' An empty unit leaves the group as it is.
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
        End If

    End Sub
    '###################################################################################
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated

        ' Mirror of txtOrgEd_Validated: entering a group clears the unit.
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
        End If

    End Sub
    '###################################################################################
    Private Sub chProverka_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chProverka.CheckStateChanged

        Dim Da As Boolean = True
        If chProverka.Checked = Da Then
            ' With lstItems cleared, DajCekirani finds no checked item, so the run stays
            ' non-dynamic and check mode survives.
            lstItems.Decekiraj()
            chPoOrgEd.Checked = False
            chPoOrgEd.Visible = False
            chGrpPoPat.Checked = False
            chGrpPoPat.Visible = False
        Else
            ' The options are shown again but not re-checked.
            chPoOrgEd.Visible = True
            chGrpPoPat.Visible = True
        End If

    End Sub
    '###################################################################################
    Private Sub txtSaldoOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSaldoOd.Validated

        ' A balance range and the balance option exclude each other; see chSaldoRO_CheckedChanged.
        If txtSaldoOd.Text <> "" Then
            chSaldoRO.Checked = False
        End If

    End Sub
    '###################################################################################
    Private Sub txtSaldoDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSaldoDo.Validated

        If txtSaldoDo.Text <> "" Then
            chSaldoRO.Checked = False
        End If

    End Sub
    '###################################################################################
    Private Sub chSaldoRO_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chSaldoRO.CheckedChanged
        Dim Da As Boolean = True
        If chSaldoRO.Checked = Da Then
            ' Example: checking this while the range is 100 to 500 empties both boxes, so
            ' IzvrsiPrikaz sends empty balance bounds.
            txtSaldoOd.Text = ""
            txtSaldoDo.Text = ""
        End If
    End Sub
    '###################################################################################
    Private Sub chPoOrgEd_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPoOrgEd.CheckedChanged

        Dim Da As Boolean = True
        ' Grouping by unit excludes grouping by rep and the balance option. Outside row 3, it also
        ' clears the parallel databases.
        If chPoOrgEd.Checked = Da Then
            ' chSaldoRO stays hidden while grouping by unit and is shown again when grouping is
            ' cleared.
            chSaldoRO.Checked = False
            chSaldoRO.Visible = False

            ' Unchecking chGrpPoPat runs its handler, whose unchecked branch hides chStavki, so
            ' chStavki must be shown after this line.
            chGrpPoPat.Checked = False

            chStavki.Visible = True

            ' Row 3 keeps the parallel databases; any other row drops them.
            If lstKojaSpec.TopIndex <> 3 Then
                lstFirParal.Decekiraj()
                chPrikZaedno2Bazi.Checked = False
            End If
        Else
            chSaldoRO.Visible = True
            ' chStavki is hidden, but its last checked state still sets DefStavki.
            chStavki.Visible = False
        End If

    End Sub
    '###################################################################################
    Private Sub chGrpPoPat_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chGrpPoPat.CheckedChanged, chPoPatnik.CheckedChanged

        ' This handler also runs when chPoPatnik changes, but it branches only on chGrpPoPat.
        Dim Da As Boolean = True
        If chGrpPoPat.Checked = Da Then
            ' Unchecking chPoOrgEd runs its handler, which shows chSaldoRO and hides chStavki, so
            ' chStavki is shown only after it.
            chPoOrgEd.Checked = False
            chStavki.Visible = True
            If lstKojaSpec.TopIndex <> 3 Then
                lstFirParal.Decekiraj()
                chPrikZaedno2Bazi.Checked = False
            End If
            ' The rep-source row is shown, and its text becomes DaliPatnikRamno.
            lblPatnOd.Visible = True
            txtPatnOd.Visible = True
            lblOpisPatnOd.Visible = True
        Else
            lblPatnOd.Visible = False
            ' Resets to "P", the same default DrugoLoad sets, so DaliPatnikRamno starts from a
            ' known value.
            txtPatnOd.Text = "P"
            txtPatnOd.Visible = False
            lblOpisPatnOd.Visible = False
            chStavki.Visible = False
        End If

    End Sub
    '###################################################################################
    Private Sub lstKojaSpec_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstKojaSpec.Validated

        ' Applies only outside currency mode. Row 3 without chKupDob, and row 4 with it, show
        ' chPoPatnik and clear and hide the rep-group field. Netting is available only at row 3.
        If chDevizna.Checked = False Then
            If chKupDob.Checked = False Then
                If lstKojaSpec.TopIndex = 3 Then
                    chPoPatnik.Visible = True
                    lblGPat.Visible = False
                    lblImeGPat.Visible = False
                    ' The rep group is emptied so it does not go out with the opening-balance
                    ' view.
                    txtGPat.Text = ""
                    txtGPat.Visible = False
                Else
                    ' Other rows uncheck and hide chPoPatnik, so it no longer raises StyDev.
                    chPoPatnik.Checked = False
                    chPoPatnik.Visible = False
                    lblGPat.Visible = True
                    lblImeGPat.Visible = True
                    txtGPat.Visible = True
                End If
            Else
                If lstKojaSpec.TopIndex = 4 Then
                    chPoPatnik.Visible = True
                    lblGPat.Visible = False
                    lblImeGPat.Visible = False
                    txtGPat.Text = ""
                    txtGPat.Visible = False
                Else
                    chPoPatnik.Checked = False
                    chPoPatnik.Visible = False
                    lblGPat.Visible = True
                    lblImeGPat.Visible = True
                    txtGPat.Visible = True
                End If
            End If
            If lstKojaSpec.TopIndex = 3 Then
                chPrebienPrethProm.Visible = True
            Else
                chPrebienPrethProm.Checked = False
                chPrebienPrethProm.Visible = False
            End If
        End If
    End Sub
    '###################################################################################
    Private Sub lstKojaSpec_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstKojaSpec.SelectedValueChanged
        ' Same netting rule as lstKojaSpec_Validated, applied as soon as the selection changes
        ' instead of when focus leaves.
        If chDevizna.Checked = False Then
            If lstKojaSpec.TopIndex = 3 Then
                chPrebienPrethProm.Visible = True
            Else
                chPrebienPrethProm.Checked = False
                chPrebienPrethProm.Visible = False
            End If
        End If
    End Sub
    '###################################################################################
    Private Sub lstFirParal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstFirParal.Validated
        Dim Da As Boolean = True
        ' Parallel databases and the KDrugo4-only option exclude each other. The option is shown
        ' again only outside currency mode, because currency mode hides it too.
        If lstFirParal.DaliECekirano = Da Then
            chSamoKDrugo4.Checked = False
            chSamoKDrugo4.Visible = False
        Else
            If chDevizna.Checked = False Then
                chSamoKDrugo4.Visible = True
            End If
        End If
    End Sub
    '###################################################################################
    Private Sub txtPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPat.Validated

        ' A rep and a rep group exclude each other; the last one entered wins.
        If txtPat.Text <> "" Then
            txtGPat.Text = ""
        End If

    End Sub
    '###################################################################################
    Private Sub txtGPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGPat.Validated

        If txtGPat.Text <> "" Then
            ' Entering a rep group clears the rep.
            txtPat.Text = ""
        End If

    End Sub
    '###################################################################################
    Private Sub MojTabParalBaza_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MojTabParalBaza.Leave
        ' Leaving the tab saves the checked indices in KoiPrik, and Paint re-applies them.
        Dim KoiPostoi As Integer = lstFirParal.KolkuImaCekirani
        KoiPrik = ""
        If KoiPostoi > 0 Then
            ' Example: items 0 and 2 checked give KoiPrik "0,2".
            KoiPrik = Konv.ObjVoStr(DajCekirani2Bazi(lstFirParal))
        End If

    End Sub
    '###################################################################################
    Private Shared Function DajCekirani2Bazi(ByVal lst As OpstChkListBox) As String
        Dim Da As Boolean = True
        Dim I As Integer
        Dim TmpPrik As String = ""
        For I = 0 To lst.Items.Count - 1
            If lst.GetItemChecked(I) = Da Then
                lst.SetSelected(I, True)
                ' After SetSelected, SelectedIndex equals I.
                TmpPrik = TmpPrik & Convert.ToString(lst.SelectedIndex) & ","
            End If
        Next
        ' Drops the trailing comma. The caller runs this only when at least one item is checked,
        ' so TmpPrik is not empty here.
        Return Mid(TmpPrik, 1, Len(TmpPrik) - 1)
    End Function
    '###################################################################################
    Private Sub MojTabParalBaza_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MojTabParalBaza.Paint
        Dim I As Integer
        ' Every repaint re-checks the saved indices. It only checks items and never unchecks them.
        If KoiPrik.Trim <> "" Then
            Dim NizaBroevi() As String = Split(KoiPrik, ",")
            For I = 0 To UBound(NizaBroevi)
                ' Each stored index is converted with Konv.ObjVoInt and checked again in
                ' lstFirParal.
                lstFirParal.SetItemChecked(Konv.ObjVoInt(NizaBroevi(I)), True)
            Next


        End If
    End Sub

    ''' <summary>
    ''' The seven classification fields get their privilege names before RazresiPrivil is called. A
    ''' new PrivFilt is created on every call.
    ''' </summary>
    Private Sub PostaviPrivFilt()
        txtPod1.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup1
        txtPod2.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup2
        txtPod3.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup3
        txtPod4.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup4
        txtPod5.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup5
        txtPod6.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup6
        txtPod7.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup7

        cPrivFilt = New PrivFilt()
        ' The form itself is passed, so RazresiPrivil sees the control names set by
        ' IminjataPostavi and the privilege names set just above.
        cPrivFilt.RazresiPrivil(Me, Me.AktMoznost)

    End Sub
    '###################################################################################
    Private Sub btnGrKup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrKup.Click
        ' Opens the partner-group popup. Its choice comes back through wPopUpKomint_VratiPodatoci.
        wPopUpKomint.Aktiviraj()

    End Sub
    ''' <summary>
    ''' The chosen group reaches the report only on the SpecKomint path.
    ''' </summary>
    Private Sub wPopUpKomint_VratiPodatoci(ByVal Grkup As String) Handles wPopUpKomint.VratiPodatoci
        ' Copies the popup's GrKup property into GrKupObj, which the next SpecKomint run sends.
        GrKupObj = wPopUpKomint.GrKup

    End Sub

    ''' <summary>
    ''' Opens the article-group popup. Its choice returns through wPopUpArt_VratiPodatoci.
    ''' </summary>
    Private Sub btnGrArt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrArt.Click
        wPopUpArt.Aktiviraj()

    End Sub

    Private Sub wPopUpArt_VratiPodatoci(ByVal Grkup As String) Handles wPopUpArt.VratiPodatoci
        ' Copies the popup's GrArt property into the field of the same name.
        GrArt = wPopUpArt.GrArt

    End Sub

    Private Sub txtIstTek_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIstTek.Validated
        ' The comment option exists only for source "T". Hiding it unchecks it, so KomentarPuk
        ' stays Ne.
        If txtIstTek.Text = "T" Then
            chKomKajPat.Visible = True
        Else
            chKomKajPat.Checked = False
            chKomKajPat.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' "1" means customers and any other value means suppliers. It must be set before the form
    ''' loads.
    ''' </summary>
    Public Property KupDob() As String
        Get
            Return sKupDob
        End Get
        Set(ByVal Value As String)
            sKupDob = Value
        End Set
    End Property
    '###################################################################################
    Protected Overrides Function DefMeniLevo() As String()
        DefMeniLevo = New String() {"", "a-kartdob", "a-kartkup", "a-pregkomint", "a-analfindok"}
    End Function
End Class
