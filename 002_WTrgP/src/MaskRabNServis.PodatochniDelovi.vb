' Declares the controls, flags and TekParam settings of the MaskRabNServis form, together with its
' constructor and a one-shot timer handler. The constructor passes LokObj and AktMoznost to the
' MaskOpst base, stores the wSifOe, wBrNal and calling-form arguments in fields, and starts a 300
' ms timer. On its first tick, bTimer_Tick copies the stored values into txtSifOETros and
' txtBrRabNal and sends two Enter keystrokes, so these fields are filled only once the form is
' running. All controls and settings here are created per form instance during field
' initialization, before the constructor body runs.
Imports WTrgP.DatumTextBox
Imports System.Data.SqlClient
Imports CrystalDecisions

Partial Public Class MaskRabNServis
    Inherits MaskOpst

#Region "Podatochni Delovi"
    Dim SirinaForma As Integer = 880
    Dim VisinaForma As Integer = 632

    'Labeli za sifri na OE
    Private lblSifOETros As New System.Windows.Forms.Label
    Private lblSifOEProiz As New System.Windows.Forms.Label
    Private lblImeOrgTros As New System.Windows.Forms.Label
    Private lblImeOrgProiz As New System.Windows.Forms.Label
    Private lblBrRabNal As New System.Windows.Forms.Label
    ''' <summary>
    ''' Controls declared WithEvents, like txtBrRabNal, can be named in Handles clauses; one
    ''' declared without it, such as lblSifArt, cannot be, so such a declaration must change before
    ''' a Handles handler is added for it.
    ''' </summary>
    Private WithEvents txtBrRabNal As New WTrgP.NumTextBox(True)
    Private lblSifArt As New System.Windows.Forms.Label
    Private lblImeArt As New System.Windows.Forms.Label


    ''' <summary>
    ''' VB runs field initializers in the order they are written, so lblImeArt above already exists
    ''' when it is passed to this TugaSifra. Passing a control declared further down the file would
    ''' hand over Nothing instead.
    ''' </summary>
    Private WithEvents txtSifProiz As New WTrgP.TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblSerBr As New System.Windows.Forms.Label
    Private lblDatDok As New System.Windows.Forms.Label
    Private lblDatZatv As New System.Windows.Forms.Label
    Private lblOpis As New System.Windows.Forms.Label
    Private lblDatOcekZatv As New System.Windows.Forms.Label

    Private lblSifKup As New System.Windows.Forms.Label
    Private lblImeKup As New System.Windows.Forms.Label
    Private lblImeKlient As New System.Windows.Forms.Label
    Private lblDogovor As New System.Windows.Forms.Label
    Private lblPonuda As New System.Windows.Forms.Label
    Private lblRabotnik As New System.Windows.Forms.Label
    Private lblRabotnik2 As New System.Windows.Forms.Label
    Private lblImeRab As New System.Windows.Forms.Label
    Private lblImeRab2 As New System.Windows.Forms.Label

    Private lblZabel As New System.Windows.Forms.Label
    Private lblOpis_RabN As New System.Windows.Forms.Label
    Private lblDatOtv As New System.Windows.Forms.Label
    Private lblGarancija As New System.Windows.Forms.Label
    Private lblDodGaranc As New System.Windows.Forms.Label
    Private lblPomKm As New System.Windows.Forms.Label
    Private lblZaNaplata As New System.Windows.Forms.Label
    Private lblProcRabat As New System.Windows.Forms.Label
    Private lblDatumGar As New System.Windows.Forms.Label


    Private lblDatPocServ As New System.Windows.Forms.Label
    Private lblDatKrServ As New System.Windows.Forms.Label
    Private lblDatIzdav As New System.Windows.Forms.Label
    Private lblPocMin As New System.Windows.Forms.Label
    Private lblKrMin As New System.Windows.Forms.Label
    Private lblDolzMin As New System.Windows.Forms.Label


    Private grboxOpt As New System.Windows.Forms.GroupBox
    Private grboxFakt As New System.Windows.Forms.GroupBox
    Private grboxAltOpt As New System.Windows.Forms.GroupBox


    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private grboxDrugo As New System.Windows.Forms.GroupBox
    Private grboxDokTros As New System.Windows.Forms.GroupBox
    Private grboxDrugo1 As New System.Windows.Forms.GroupBox
    Private grBoxAuto1 As New System.Windows.Forms.GroupBox
    Private lblRNPole11 As New System.Windows.Forms.Label
    Private lblRNPole12 As New System.Windows.Forms.Label
    Private lblRNPole13 As New System.Windows.Forms.Label
    Private lblRNPole14 As New System.Windows.Forms.Label
    Private lblRNPole15 As New System.Windows.Forms.Label
    Private lblRNPole16 As New System.Windows.Forms.Label
    Private lblRNPole17 As New System.Windows.Forms.Label
    Private lblRNPole18 As New System.Windows.Forms.Label
    Private lblRNPole19 As New System.Windows.Forms.Label
    Private lblRNPole20 As New System.Windows.Forms.Label

    Private txtImeArt As New WTrgP.OpstTextBox
    Private txtImeArtVrzan As New WTrgP.OpstTextBox
    Private txtEdM As New WTrgP.OpstTextBox
    Private txtImeDog As New WTrgP.OpstTextBox
    Private WithEvents txtCenaN As New WTrgP.NumTextBox
    Private WithEvents txtCenaR As New WTrgP.NumTextBox
    Private grboxDodStavki As New System.Windows.Forms.GroupBox
    Private lblpBrutoKolic As New System.Windows.Forms.Label
    Private lblBrutoKolic As New System.Windows.Forms.Label
    Private lblTelefon As New System.Windows.Forms.Label
    Private lbltxtTelefon As New System.Windows.Forms.Label
    Private lblSifra_kor As New System.Windows.Forms.Label
    Private lblImeKor As New System.Windows.Forms.Label
    Private lblpDokVr2 As New System.Windows.Forms.Label
    Private lblDokVr2 As New System.Windows.Forms.Label

    Private lblpTekSost As New System.Windows.Forms.Label
    Private lblTekSost As New System.Windows.Forms.Label
    Private lblPlatenDDV As New System.Windows.Forms.Label


    Dim bTekSmatUsl As String = "M"

    ''' <summary>
    ''' GreskaProv is created ahead of every field that receives it (txtSifRab, txtSifOETros,
    ''' txtGarancija, txtSifDokTros), so they all share this one ErrorProvider. The other TugaSifra
    ''' fields pass Nothing in that position.
    ''' </summary>
    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private bGridAktiven As Boolean = False    'Indicira dali gridot za staviki e aktiven ili ne
    Private bGridAktivenDog As Boolean = False    'Indicira dali gridot za staviki od pp e aktiven ili ne
    Private bGridAktRabCasovi As Boolean = False    'Indicira dali gridot za sati e aktiven ili ne
    Private OdServis As Boolean = False
    Private bFaktAktiven As Boolean = False    'Indicira dali gridot za fakturi e aktiven ili ne
    ''' <summary>
    ''' ResNasi.ResMatDaj is called once per form instance, at field initialization time, not on
    ''' each use of resMat.
    ''' </summary>
    Private resMat As ResN = ResNasi.ResMatDaj()

    Private txtImeRab As New WTrgP.OpstTextBox
    Private txtSifRab As New WTrgP.TugaSifra("Rabotnik", 6, txtImeRab, GreskaProv)
    Private txtDatum As New WTrgP.OpstTextDatum
    Private txtOperacija As New WTrgP.OpstTextBox
    Private txtRabCasovi As New WTrgP.NumTextBox
    Private txtCenaCas As New WTrgP.NumTextBox
    Private lblSifDok As New System.Windows.Forms.Label
    Private lblImeDok As New System.Windows.Forms.Label
#End Region

#Region "UserDefined"

    'Preddefinirana vrednost na proizvodnata OE za troshok
    Dim DefProizOrgTrosok As Integer = TekParam.ZemiInt("proiz_org_trosok")

    'Preddefinirana vrednost na proizvodnata OE za proizvodstvo
    Dim DefProizOrgProizv As Integer = TekParam.ZemiInt("proiz_org_proizv")

    ''' <summary>
    ''' Each TekParam value in this region is read once, when the form is constructed. An already
    ''' open form keeps the value it read even if the parameter changes later.
    ''' </summary>
    Dim RN_DolgaZabel As String = TekParam.ZemiStr("RN_DolgaZabel")
    Dim CenaGarOdDefOrgTros As Boolean = False
    Dim KorVoRabnServis As String = TekParam.ZemiStr("Kor_Vo_Rabn_Servis")
    Dim bServisKlima As String = TekParam.ZemiStr("Servis_Klima")
    ''' <summary>
    ''' Trim strips surrounding spaces from these four string settings, so padding in the stored
    ''' parameter does not affect comparisons against them. RN_DolgaZabel, KorVoRabnServis and
    ''' bServisKlima are kept untrimmed.
    ''' </summary>
    Dim bRabnKoiCeniTros As String = TekParam.ZemiStr("Rabn_KoiCeni_Tros").Trim
    Dim RabN_Vreminja As String = TekParam.ZemiStr("rabn_vreminja").Trim
    Dim bDoBrojSleden As Integer = TekParam.ZemiInt("OgrBrojRabNServ")
    Dim bZabelVisokRabN As String = TekParam.ZemiStr("zabel_visok_rabn").Trim
    Dim bRabNUcesIma As String = TekParam.ZemiStr("rabnal_ucesima").Trim


    ''' <summary>
    ''' SlobTekst is Public WithEvents, so other code can reach it as well as this class's Handles
    ''' clauses. It is built with "D", whereas txtZabel and txtOpis_RabN pass an empty string.
    ''' </summary>
    Public WithEvents SlobTekst As New WTrgP.OpstTextMultBox("D")

#End Region

    ''' <summary>
    ''' MyBase.New must come first. VB then runs this class's field initializers, so every control
    ''' and TekParam value above exists before InitializeComponent and the assignments below run.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaRabN, ByVal AktMoznost As String, ByVal wKojaPodMaska As String, ByVal wSistemAlt As String, _
    ByVal wSifOe As String, ByVal wBrNal As String, ByVal wPovikanOdForm As System.Windows.Forms.Form)
        MyBase.New(LokObj, True, AktMoznost)

        InitializeComponent()
        ' The outside values are only stored here. They reach the controls later through
        ' bTimer_Tick, not during construction.
        MojRabNal = LokObj
        bKojaPodMaska = wKojaPodMaska
        bSistemAlt = wSistemAlt
        bOdnadvorSifOe = wSifOe
        bOdnadvorBrNal = wBrNal
        bPovikanOdForm = wPovikanOdForm

        ' The timer is enabled at once with a 300 ms interval. Its first tick switches it off, so
        ' the handler body runs a single time per form.
        bTimer = New Timer
        bTimer.Interval = 300
        bTimer.Enabled = True

        ' OdServis becomes True only when TekParam.Zemjod equals "D"; a value such as "DA" leaves
        ' it at its initial False. Nothing here sets it back to False.
        If TekParam.Zemjod = "D" Then OdServis = True

    End Sub

#Region "RabProc"

#Region "Kontroli"

    Private WithEvents txtPocMin As New WTrgP.OpstTextBox

    Private WithEvents txtKrMin As New WTrgP.OpstTextBox

    ''' <summary>
    ''' txtDatIzdav, txtDatKrServ and txtDatPocServ are built with OgranicuvanjaDatum.Nema and True.
    ''' txtDatOtv, txtDatZatv and txtDatumGar use the parameterless DatumTextBox constructor, so the
    ''' two groups are configured differently.
    ''' </summary>
    Private WithEvents txtDatIzdav As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema, True)
    Private WithEvents txtDolzMin As New WTrgP.OpstTextBox

    Private WithEvents optServis As New WTrgP.OpstRadioButton

    Private WithEvents optKlima As New WTrgP.OpstRadioButton

    Private WithEvents txtDatKrServ As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema, True)
    Private WithEvents txtZabel As New WTrgP.OpstTextMultBox("")

    Private WithEvents optVoPogon As New WTrgP.OpstRadioButton
    Private WithEvents txtDatPocServ As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema, True)
    Private WithEvents optAltServis As New WTrgP.OpstRadioButton
    Private WithEvents optAltMont As New WTrgP.OpstRadioButton

    Private WithEvents txtSifOETros As New WTrgP.TugaSifra("OrgEd", 3, lblImeOrgTros, GreskaProv)
    Private WithEvents optAltDeMont As New WTrgP.OpstRadioButton
    Private WithEvents txtProcRabat As New WTrgP.NumTextBox
    Private WithEvents lblRNPole1 As New System.Windows.Forms.Label
    Private WithEvents lblRNPole2 As New System.Windows.Forms.Label

    Private WithEvents lblRNPole3 As New System.Windows.Forms.Label
    Private WithEvents txtZaNaplata As New WTrgP.NumTextBox
    Private WithEvents lblRNPole4 As New System.Windows.Forms.Label
    Private WithEvents lblRNPole5 As New System.Windows.Forms.Label
    Private WithEvents lblRNPole6 As New System.Windows.Forms.Label

    Private WithEvents lblRNPole7 As New System.Windows.Forms.Label
    Private WithEvents txtPonuda As New WTrgP.OpstTextBox
    Private WithEvents lblRNPole8 As New System.Windows.Forms.Label
    Private WithEvents lblRNPole9 As New System.Windows.Forms.Label

    Private WithEvents chRNPole1 As New WTrgP.OpstCheckBox(True)
    Private WithEvents chRNPole2 As New WTrgP.OpstCheckBox(True)

    Private WithEvents txtImeKlient As New WTrgP.OpstTextBox

    Private WithEvents chRNPole3 As New WTrgP.OpstCheckBox(True)
    Private WithEvents chRNPole4 As New WTrgP.OpstCheckBox(True)
    Private WithEvents chRNPole5 As New WTrgP.OpstCheckBox(True)

    Private WithEvents txtDatOtv As New WTrgP.DatumTextBox
    Private WithEvents chRNPole6 As New WTrgP.OpstCheckBox(True)

    Private WithEvents chRNPole7 As New WTrgP.OpstCheckBox(True)

    Private WithEvents chRNPole8 As New WTrgP.OpstCheckBox(True)

    Private WithEvents chRNPole9 As New WTrgP.OpstCheckBox(True)

    Private WithEvents btnFaktura As New System.Windows.Forms.Button
    Private WithEvents txtCena As New WTrgP.NumTextBox

    Private WithEvents btnStavkiDog As New System.Windows.Forms.Button
    Private WithEvents btnRabCasovi As New System.Windows.Forms.Button

    Private WithEvents txtGarancija As New WTrgP.StrTextBox(1, "DN", False, GreskaProv)

    Private WithEvents txtRNPole11 As New WTrgP.OpstTextBox

    ''' <summary>
    ''' txtSifArt and txtSifProiz both pass "KatArt" and 6 but fill different name controls:
    ''' txtImeArtVrzan here, lblImeArt for txtSifProiz. Both declarations come earlier in the file,
    ''' so neither is Nothing when passed.
    ''' </summary>
    Private WithEvents txtSifArt As New WTrgP.TugaSifra("KatArt", 6, txtImeArtVrzan, Nothing)

    Private WithEvents txtRNPole12 As New WTrgP.OpstTextBox
    Private WithEvents txtRNPole13 As New WTrgP.OpstTextBox

    Private WithEvents txtRNPole14 As New WTrgP.OpstTextBox

    Private WithEvents txtRNPole15 As New WTrgP.OpstTextBox
    Private WithEvents btnTrosoci As New System.Windows.Forms.Button
    Private WithEvents txtRNPole16 As New WTrgP.OpstTextBox
    Private WithEvents txtRabotnik As New WTrgP.TugaSifra("Rabotnik", 6, lblImeRab, Nothing)

    Private WithEvents txtRNPole17 As New WTrgP.OpstTextBox
    Private WithEvents txtSerBr1 As New WTrgP.OpstTextBox
    Private WithEvents txtRNPole18 As New WTrgP.OpstTextBox
    Private WithEvents txtRNPole19 As New WTrgP.OpstTextBox
    ''' <summary>
    ''' lblImeDok is declared in the first region, above this line, so it is already created when
    ''' txtSifDokTros receives it together with GreskaProv.
    ''' </summary>
    Private WithEvents txtSifDokTros As New WTrgP.TugaSifra("TipDok", 3, lblImeDok, GreskaProv)

    Private WithEvents txtRNPole20 As New WTrgP.OpstTextBox
    Private WithEvents txtRabotnik2 As New WTrgP.TugaSifra("Rabotnik", 6, lblImeRab2, Nothing)

    Private WithEvents txtOpis_RabN As New WTrgP.OpstTextMultBox("")
    Private WithEvents txtPomKm As New WTrgP.NumTextBox

    Private WithEvents txtDatZatv As New WTrgP.DatumTextBox

    Private WithEvents txtDatumGar As New WTrgP.DatumTextBox


#End Region
#End Region

#Region "Dog_Top"
    Private WithEvents txtRabTros As New WTrgP.NumTextBox
    Private WithEvents txtCenPoRab As New WTrgP.NumTextBox

    Private WithEvents txtKrVredn As New WTrgP.NumTextBox
    Private WithEvents pnlRabCasovi As New System.Windows.Forms.Panel

    Private WithEvents txtOpisDog As New WTrgP.OpstTextBox
    Private WithEvents txtDogovor As New WTrgP.OpstTextBox

    Private WithEvents txtPozDog As New WTrgP.TugaSifra("KatArt", 6, txtImeDog, Nothing)

    Private WithEvents txtKolDog As New WTrgP.NumTextBox
    Private WithEvents pnlStavDog As New System.Windows.Forms.Panel

#End Region

#Region "Fakturi"
    Private WithEvents txtOpis As New WTrgP.OpstTextBox

    Private WithEvents pnlFaktura As New System.Windows.Forms.Panel
    Private WithEvents pnlStavki As New System.Windows.Forms.Panel

#End Region

#Region "DodStavki"

    Private WithEvents txtSifra_Kor As New WTrgP.TugaSifra("KartKor", 8, lblImeKor, Nothing)
    Private WithEvents txtSifKup As New WTrgP.TugaSifra("Komint", 6, lblImeKup, Nothing)

#End Region
#Region "Dog_Bottom"
    Private WithEvents btnFaktPotv As New System.Windows.Forms.Button
    Private WithEvents btnRabCasoviPotv As New System.Windows.Forms.Button
    Private WithEvents btnTrosPotv As New System.Windows.Forms.Button
    Private WithEvents btnDogPotv As New System.Windows.Forms.Button

    Private WithEvents btnArt As New System.Windows.Forms.Button

    Private WithEvents btnKom As New System.Windows.Forms.Button
    ''' <summary>
    ''' txtPakuv is the only NumTextBox here built with a string argument, "+0", and txtBrRabNal the
    ''' only one built with True. All the others, including txtKolic, use the parameterless form.
    ''' </summary>
    Private WithEvents txtPakuv As New WTrgP.NumTextBox("+0")
    Dim KonfSirPakuv As Integer = 50
#End Region

    Private bTekFaktor As Decimal = 0

    ''' <summary>
    ''' The timer is disabled before anything else, which keeps the tick one-shot even if the steps
    ''' below throw or take longer than the interval.
    ''' </summary>
    Private Sub bTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles bTimer.Tick
        bTimer.Enabled = False
        Try
            ' The values assigned here come straight from the wSifOe and wBrNal constructor
            ' arguments. txtSifOETros is set before txtBrRabNal.
            txtSifOETros.Text = bOdnadvorSifOe
            txtBrRabNal.Text = bOdnadvorBrNal
            ' SendKeys posts two Enter keystrokes to whichever control has focus when the tick
            ' runs, so their effect depends on focus at that moment. Any exception from these
            ' steps is caught and discarded, leaving whatever was already assigned in place.
            SendKeys.Send(vbCr & vbCr)
        Catch
        End Try
    End Sub

    Private WithEvents txtPloviTekSost As New WTrgP.OpstTextBox
    Private WithEvents txtPloviTekCena As New WTrgP.OpstTextBox

    ''' <summary>
    ''' chkPlatenDDV is Public, like SlobTekst, so code outside this class can read or set it
    ''' directly.
    ''' </summary>
    Public WithEvents chkPlatenDDV As New WTrgP.OpstCheckBox

    Private WithEvents txtSerBr As New OpstTextBox
    Private WithEvents txtKolic As New NumTextBox
End Class
