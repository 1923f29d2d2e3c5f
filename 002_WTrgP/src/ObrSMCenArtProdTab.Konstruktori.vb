' Builds the per-instance state of a price-editing form derived from ObrOpst: parameter values
' read from TekParam, five tab pages, and the WinForms controls that the other parts of the class
' lay out and handle. The constructor passes AktMoznost on to the base form. If the caller
' supplies a code, it stores it and starts a 300 ms timer. The timer's single tick writes that
' code into txtWArt and focuses it. The overrides at the end answer the base form's questions
' about its name, extra options, cancel and print. Option Strict Off lets the Object returned by
' IIf be passed where an enum is expected.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports WTrgP.OpstKor
Imports WTrgP.OpstFunkcii
Imports WTrgP.PomocniFunkcii
Imports WTrgP.OpstSifrovnik
Imports WTrgP.GlobalBLChGuard
Imports System.Threading

Partial Public Class ObrSMCenArtProdTab
	Inherits ObrOpst
    ''' <summary>
    ''' Field initializers run right after MyBase.New and before the rest of the constructor, so
    ''' each form keeps the TekParam values current when it was created. The group string is
    ''' trimmed; the three integers are kept as returned.
    ''' </summary>
    Dim SmProdGrupna As String = TekParam.ZemiStr("SmProd_Grupna").Trim
    Dim DenAkcNabPred As Integer = TekParam.ZemiInt("denakc_nab_pred")
    Dim DenAkcNabPo As Integer = TekParam.ZemiInt("denakc_nab_po")
    Dim DenAkcNabPredDef As Integer = TekParam.ZemiInt("denakc_nab_pred_def")

    ' *** ТАБ: ОСНОВЕН ***
	Dim MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Obr)
	' *** ТАБ: АКЦИСКИ ***
	Dim MojTabAkc As New OpstEdenTabPage("", TipoviEkrani.Obr)
	' *** ТАБ: АНАЛИЗА ***
	Dim MojTabAnaliza As New OpstEdenTabPage("", TipoviEkrani.Obr)
	' *** ТАБ: ПОЕД ***
	Dim MojTabPoed As New OpstEdenTabPage("", TipoviEkrani.Obr)

	''' <summary>
	''' A fifth tab page built like the four above, with an empty caption and the Obr screen type,
	''' but without a banner comment of its own.
	''' </summary>
	Dim MojTabOtvAkc As New OpstEdenTabPage("", TipoviEkrani.Obr)

	''' <summary>
	''' RGB 224,224,224 is a light grey, fixed for the life of the form.
	''' </summary>
	Dim BojaEdit As Color = Color.FromArgb(224, 224, 224)
	' True doklku grid-ot e AKTIVEN, False - doklku ne e aktiven, t.e.
	' dodadeno e ProcOsn kolonata
	Dim bGridAktivenCenDob As Boolean = False

	' True doklku grid-ot e aktiven, False - doklku ne e aktiven, t.e.
	' dodadeno e ProcOsn kolonata
	Dim bGridAktivenY As Boolean = False

	' True doklku grid-ot e aktiven, False - doklku ne e aktiven, t.e.
	' dodadeno e ProcOsn kolonata
	Dim bGridAktivenX As Boolean = False

	''' <summary>
	''' Each form instance gets its own ErrorProvider, so the error marks it sets on controls belong
	''' to this form only.
	''' </summary>
	Dim GreskaProv As New System.Windows.Forms.ErrorProvider

    ''' <summary>
    ''' Every control is created by a field initializer and declared WithEvents, so its Handles
    ''' clauses are hooked as soon as the field is assigned. Fields sharing a suffix (X, W, Y, _NNN,
    ''' _DDD, _OTV) form separate sets that repeat one another's fields, such as the VaziOd/VaziDo
    ''' date boxes.
    ''' </summary>
    Friend WithEvents grboxOsn As New System.Windows.Forms.GroupBox
    Friend WithEvents grboxTek As New System.Windows.Forms.GroupBox
    Friend WithEvents grboxUslovi As New System.Windows.Forms.GroupBox
    Friend WithEvents grboxOsnX As New System.Windows.Forms.GroupBox
    Friend WithEvents grboxOptX As New System.Windows.Forms.GroupBox
    Friend WithEvents optAnalizaX As New OpstRadioButton
    Friend WithEvents optRedovenX As New OpstRadioButton
    Friend WithEvents optAkciskiX As New OpstRadioButton
    Friend WithEvents lblSifArtTocenX As New System.Windows.Forms.Label
    Friend WithEvents lblImeArtTocenX As New System.Windows.Forms.Label
    ''' <summary>
    ''' The name label is passed by reference at construction time, so it must be declared above the
    ''' lookup. lblImeArtTocenX is two lines up, which makes it already assigned. Were the order
    ''' reversed, Nothing would be passed instead.
    ''' </summary>
    Friend WithEvents txtSifArtTocenX As New TugaSifra("KatArt", 6, lblImeArtTocenX, Nothing, True)
    Friend WithEvents lblSifPodgX As New System.Windows.Forms.Label
    ''' <summary>
    ''' IIf evaluates both enum values and picks ImePaSifra when TekParam.AlfaPodgrupa is exactly
    ''' "D", otherwise SifraPaIme. The comparison is case-sensitive under the default Option
    ''' Compare.
    ''' </summary>
    Friend WithEvents lstSifPodgX As New OpstTugaComboBox("Podgrupi", True, IIf(TekParam.AlfaPodgrupa = "D", OpstSifrovnik.KakovSifrovnikString.ImePaSifra, OpstSifrovnik.KakovSifrovnikString.SifraPaIme), False)
    Friend WithEvents lblSifra_LayOutX As New System.Windows.Forms.Label
    Friend WithEvents lblImeLayOutX As New System.Windows.Forms.Label
    Friend WithEvents txtSifra_LayOutX As New TugaSifra("LayOut", 4, lblImeLayOutX, False, Nothing)
    Friend WithEvents lblXVaziOd As New System.Windows.Forms.Label
    Friend WithEvents txtXVaziOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Friend WithEvents lblXVaziDo As New System.Windows.Forms.Label
    Friend WithEvents txtXVaziDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Friend WithEvents lblSetZgolX As New System.Windows.Forms.Label
    Friend WithEvents txtSetZgolX As New NumTextBox
    Friend WithEvents cmdSetZgolX As New System.Windows.Forms.Button
    Friend WithEvents lblSetMarzaX As New System.Windows.Forms.Label
    Friend WithEvents txtSetMarzaX As New NumTextBox
    Friend WithEvents cmdSetMarzaX As New System.Windows.Forms.Button
    Friend WithEvents txtImeArtX As New OpstTextBox
    ''' <summary>
    ''' The same declaration-order rule applies here: txtImeArtX is declared on the line above, so a
    ''' real box is passed as the name target.
    ''' </summary>
    Friend WithEvents txtSifArtX As New TugaSifra("KatArt", 6, txtImeArtX, Nothing)
    Friend WithEvents txtCenaX As New NumTextBox(HorizontalAlignment.Right, "0+")
    Friend WithEvents txtCenaRX As New NumTextBox(HorizontalAlignment.Right, "0+")
    Friend WithEvents txtMarzaX As New NumTextBox
    Friend WithEvents txtZalihaX As New NumTextBox
    Friend WithEvents txtMarzaStX As New NumTextBox
    Friend WithEvents txtNabStX As New NumTextBox(HorizontalAlignment.Right, "0+")
    Friend WithEvents txtZgolProcX As New NumTextBox
    Friend WithEvents txtNabRX As New NumTextBox(HorizontalAlignment.Right, "0+")
    Friend WithEvents txtProcOsnX As New NumTextBox
    Friend WithEvents cmdPrik2X As New System.Windows.Forms.Button
    Friend WithEvents lblXIdAkcCen As New System.Windows.Forms.Label
    Friend WithEvents txtXIdAkcCen As New OpstTextBox
    Friend WithEvents lblXImeAkcCen As New System.Windows.Forms.Label
    Friend WithEvents txtXImeAkcCen As New OpstTextBox
    Friend WithEvents grWboxOsn As New System.Windows.Forms.GroupBox
    Friend WithEvents lblWArt As New System.Windows.Forms.Label
    Friend WithEvents lblWImeArt As New System.Windows.Forms.Label
    ''' <summary>
    ''' CistoFokus_Art_W fills this box with the caller's code and focuses it when the form is
    ''' opened with a non-empty wSifraOdnadvor.
    ''' </summary>
    Friend WithEvents txtWArt As New TugaSifra("KatArt", 6, lblWImeArt, Nothing)
    Friend WithEvents lbltxtWIDCen As New System.Windows.Forms.Label
    Private WithEvents lblWProcOsn As New System.Windows.Forms.Label
    Private WithEvents lbltxtWProcOsn As New System.Windows.Forms.Label
    Private WithEvents optRedoven_W As New OpstRadioButton
    Private WithEvents optAkciski_W As New OpstRadioButton
    Friend WithEvents lblIdAkcCen_W As New System.Windows.Forms.Label
    Friend WithEvents lbltxtIDAkcCen_W As New System.Windows.Forms.Label
    Friend WithEvents lblImeAkcCen_W As New System.Windows.Forms.Label
    Friend WithEvents lblWTekNabCena As New System.Windows.Forms.Label
    Friend WithEvents lbltxtWTekNabCena As New System.Windows.Forms.Label
    Friend WithEvents lblWTekProdCena As New System.Windows.Forms.Label
    Friend WithEvents lbltxtWTekProdCena As New System.Windows.Forms.Label
    Friend WithEvents lblWTekMarzaProc As New System.Windows.Forms.Label
    Friend WithEvents lbltxtWTekMarzaProc As New System.Windows.Forms.Label
    Friend WithEvents lblWZemiVaznost As New System.Windows.Forms.Label
    Private WithEvents txtWZemiVaznost As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents cmdNovCen_W As New System.Windows.Forms.Button
    Friend WithEvents lblTekOperac_W As New System.Windows.Forms.Label
    Private WithEvents cmdIstorNabC_W As New System.Windows.Forms.Button
    Friend WithEvents cmdIstorNabC As New System.Windows.Forms.Button
    Friend WithEvents lblWVaziOd As New System.Windows.Forms.Label
    Private WithEvents txtWVaziOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Friend WithEvents lblWVaziDo As New System.Windows.Forms.Label
    Private WithEvents txtWVaziDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Friend WithEvents lblWNovaCenaProd As New System.Windows.Forms.Label
    Private WithEvents txtWNovaCenaProd As New NumTextBox("+0")
    Friend WithEvents lblWNovaMarzaProc As New System.Windows.Forms.Label
    Private WithEvents txtWNovaMarzaProc As New NumTextBox("+0")
    Friend WithEvents lblWTekSost As New System.Windows.Forms.Label
    Friend WithEvents lbltxtWTekSost As New System.Windows.Forms.Label
    Friend WithEvents lblYIdAkcCen As New System.Windows.Forms.Label
    Private WithEvents lbltxtYIdAkcCen As New System.Windows.Forms.Label
    Friend WithEvents lblYImeAkcCen As New System.Windows.Forms.Label
    Friend WithEvents lbltxtYImeAkcCen As New System.Windows.Forms.Label
    Friend WithEvents lblYVaziOd As New System.Windows.Forms.Label
    Friend WithEvents txtYVaziOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Friend WithEvents lblYVaziDo As New System.Windows.Forms.Label
    Friend WithEvents txtYVaziDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Friend WithEvents lblYDefDatNabC As New System.Windows.Forms.Label
    Friend WithEvents txtYDefDatNabC As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Friend WithEvents lblYOdberiAkcCen As New System.Windows.Forms.Label
    Friend WithEvents cmdYOdberiAkcCen As New System.Windows.Forms.Button
    Friend WithEvents txtYImeArt As New OpstTextBox
    ''' <summary>
    ''' Like txtSifArtX, the lookup writes the article name into a text box (txtYImeArt, declared
    ''' just above) rather than into a label.
    ''' </summary>
    Friend WithEvents txtYSifArt As New TugaSifra("KatArt", 6, txtYImeArt, Nothing)
    Friend WithEvents txtYDatumNabC As New OpstTextDatum(DatumTextBox.OgranicuvanjaDatum.Nema)
    Friend WithEvents txtYNamalProc As New NumTextBox
    Friend WithEvents txtYNovaCena As New NumTextBox("+0")
    Friend WithEvents txtYTekCena As New NumTextBox
    Friend WithEvents txtYTekNabCena As New NumTextBox
    Friend WithEvents txtYMarzaSoAkc As New NumTextBox
    Friend WithEvents txtYId1 As New OpstTextBox
    Friend WithEvents txtSifArtOrigY As New OpstTextBox
    Friend WithEvents txtProcOsnY As New NumTextBox
    Friend WithEvents lblArt As New System.Windows.Forms.Label
    Friend WithEvents lblImeArt As New System.Windows.Forms.Label
    Friend WithEvents txtArt As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Friend WithEvents lblIDCen As New System.Windows.Forms.Label
    Friend WithEvents txtIDCen As New System.Windows.Forms.Label
    Friend WithEvents lblImeCen As New System.Windows.Forms.Label
    Friend WithEvents txtImeCen As New OpstTextBox
    Friend WithEvents lblVaziOd As New System.Windows.Forms.Label
    Friend WithEvents txtVaziOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Friend WithEvents lblVaziDo As New System.Windows.Forms.Label
    Friend WithEvents txtVaziDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Friend WithEvents optRedoven As New OpstRadioButton
    Friend WithEvents lblAkciski As New System.Windows.Forms.Label
    Friend WithEvents optAkciski As New OpstRadioButton
    Friend WithEvents lblAktiven As New System.Windows.Forms.Label
    Friend WithEvents chkAktiven As New OpstCheckBox
    Friend WithEvents cmdNovCen As New System.Windows.Forms.Button
    Friend WithEvents cmdEditCen As New System.Windows.Forms.Button
    Friend WithEvents cmdBrowse As New System.Windows.Forms.Button
    Friend WithEvents lblTekOperac As New System.Windows.Forms.Label
    Friend WithEvents lblCenaProd As New System.Windows.Forms.Label
    Friend WithEvents lblRabat As New System.Windows.Forms.Label
    Friend WithEvents lblKask As New System.Windows.Forms.Label
    Friend WithEvents lblDodaj As New System.Windows.Forms.Label
    Friend WithEvents lblNaFakt As New System.Windows.Forms.Label
    Friend WithEvents lblAktivenStav As New System.Windows.Forms.Label
    Friend WithEvents lblCenID As New System.Windows.Forms.Label
    Friend WithEvents txtCenaProd As New NumTextBox("+0")
    Private WithEvents txtCenID As New NumTextBox("+0")
    Friend WithEvents txtId1 As New OpstTextBox
    Friend WithEvents txtIme1 As New OpstTextBox
    Friend WithEvents txtRedAkc1 As New OpstTextBox
    Friend WithEvents txtAktiven1 As New OpstTextBox
    Friend WithEvents txtPrazen1 As New OpstTextBox
    Private WithEvents txtCenaProd1 As New NumTextBox
    Private WithEvents txtCenId1 As New NumTextBox
    Friend WithEvents txtVaziOd1 As New OpstTextBox
    Friend WithEvents txtVaziDo1 As New OpstTextBox
    ''' <summary>
    ''' Despite the b prefix this is a String. It holds the wSifraOdnadvor passed to the
    ''' constructor. When that argument is empty, the field stays "", no timer is started and
    ''' txtWArt is not prefilled.
    ''' </summary>
    Dim bSifraOdnadvor As String = ""
    Private WithEvents txtId_NNN As New OpstTextBox
    Private WithEvents txtRedAkc_NNN As New OpstTextBox
    Private WithEvents txtAktiven_NNN As New OpstTextBox
    Private WithEvents txtCenaNab_NNN As New NumTextBox
    Private WithEvents txtRabat1_NNN As New NumTextBox
    Private WithEvents txtRabat2_NNN As New NumTextBox
    Friend WithEvents txtRabat3_NNN As New NumTextBox
    Friend WithEvents txtDodaj1_NNN As New OpstTextBox
    Friend WithEvents txtDodaj2_NNN As New OpstTextBox
    Friend WithEvents txtDodaj3_NNN As New OpstTextBox
    Friend WithEvents txtVaziOd_NNN As New OpstTextBox
    Friend WithEvents txtVaziDo_NNN As New OpstTextBox
    Friend WithEvents txtCenaEff_NNN As New NumTextBox
    Friend WithEvents txtId_DDD As New OpstTextBox
    Friend WithEvents txtRedAkc_DDD As New OpstTextBox
    Friend WithEvents txtAktiven_DDD As New OpstTextBox
    Friend WithEvents txtRabat1_DDD As New NumTextBox
    Friend WithEvents txtRabat2_DDD As New NumTextBox
    Friend WithEvents txtRabat3_DDD As New NumTextBox
    Friend WithEvents txtVaziOd_DDD As New OpstTextBox
    Friend WithEvents txtVaziDo_DDD As New OpstTextBox
    Friend WithEvents txtPresm_DDD As New OpstTextBox
    Friend WithEvents txtKaskadno_DDD As New OpstTextBox
    Friend WithEvents lblIdAkcCen_OTV As New System.Windows.Forms.Label
    Private WithEvents lbltxtIdAkcCen_OTV As New System.Windows.Forms.Label
    Friend WithEvents lblImeAkcCen_OTV As New System.Windows.Forms.Label
    Friend WithEvents txtImeAkcCen_OTV As New OpstTextBox
    Friend WithEvents grboxTek_OTV As New System.Windows.Forms.GroupBox
    Friend WithEvents lblVaziOd_OTV As New System.Windows.Forms.Label
    Friend WithEvents txtVaziOd_OTV As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Friend WithEvents lblVaziDo_OTV As New System.Windows.Forms.Label
    Friend WithEvents txtVaziDo_OTV As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Friend WithEvents lblNovAkcCen_OTV As New System.Windows.Forms.Label
    Friend WithEvents cmdNovAkcCen_OTV As New System.Windows.Forms.Button
    Friend WithEvents lblEditAkcCen_OTV As New System.Windows.Forms.Label
    Friend WithEvents cmdEditAkcCen_OTV As New System.Windows.Forms.Button
    Friend WithEvents lblTekOperac_OTV As New System.Windows.Forms.Label

	'Required by the Windows Form Designer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are released only when disposing is True. On a finalizer-style call with
        ' False, only the base class runs, since managed objects may already be gone.
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        ' Base disposal runs in both cases, and after this class's own components.
        MyBase.Dispose(disposing)
    End Sub
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		components = New System.ComponentModel.Container
	End Sub

	''' <summary>
	''' AktMoznost goes straight to the base form. wSifraOdnadvor decides whether the form opens
	''' with an article code preset on the W set of controls.
	''' </summary>
	Public Sub New(ByVal AktMoznost As String, _
		ByVal wSifraOdnadvor As String)
		' The empty first argument and AktMoznost go to ObrOpst. The field initializers above run
		' immediately after this call, before InitializeComponent.
		MyBase.New("", AktMoznost)
		'---------------------------------------------------------------------------
		' 18.10.2011
		' This call is required by the Windows Form Designer.
		InitializeComponent()
		'---------------------------------------------------------------------------
		' 18.10.2011
		' Add any initialization after the InitializeComponent() call.
		'---------------------------------------------------------------------------
		' 26.04.2013
		If wSifraOdnadvor <> "" Then
			' The code is stored here rather than written into txtWArt at once. It is applied from
			' the timer tick, after the form has loaded and shown.
			bSifraOdnadvor = wSifraOdnadvor

			' 16.02.2013 Вака требадоведе да збормува грешка за Enter на
			' соодветниот за почетно контрола на соодветниот таб (кој активно
			' не суспендиран е во овој момент). Во Load не можев да го користам
			' за тоа бидејќи тогаш без да знаме зошто таб-контролите губеле
			' фокус. Ова веројатно е можно да се користи и во другите обработки
			' соодветно и нарачливо, некогаш. (Спореди ObrSMKalkul)
			bTimer = New System.Windows.Forms.Timer
			' A 300 ms delay. Because bTimer is handled with Handles bTimer.Tick, assigning the
			' new Timer instance hooks bTimer_Tick automatically.
			bTimer.Interval = 300
			' Starts the timer, so the first tick arrives about 300 ms after construction, on the
			' UI thread.
			bTimer.Enabled = True
		End If
	End Sub

    Private Sub bTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bTimer.Tick
        ' Disabling the timer first makes it fire once. Without this line the code would be
        ' rewritten and the selection reset every 300 ms.
        bTimer.Enabled = False
        CistoFokus_Art_W()
    End Sub
    ''' <summary>
    ''' Applies the stored outside code to txtWArt. It is called only from the one-shot timer tick,
    ''' so it runs at most once per form.
    ''' </summary>
    Private Sub CistoFokus_Art_W()
        Dim ex As Exception

        ' Any exception from these steps is caught and ignored, so a failure to set focus leaves
        ' the form open without an error message.
        Try
            ' MojTabCel gets TabIndex 0 before the article box is filled and focused.
            MojTabCel.TabIndex = 0

            ' Setting Text can fire the lookup's own change handling, which fills lblWImeArt with
            ' the article's name.
            txtWArt.Text = bSifraOdnadvor
            txtWArt.Focus()
            ' Selecting the whole text means the user's first keystroke replaces the preset code
            ' rather than appending to it.
            txtWArt.SelectAll()
        Catch ex

        End Try
    End Sub

	''' <summary>
	''' Returns an empty name to the base form.
	''' </summary>
	Protected Overrides Function ImeObrabotka() As String
		ImeObrabotka = ""
	End Function

	''' <summary>
	''' False tells the base form there are no additional options for this screen.
	''' </summary>
	Protected Overrides Function ImaDodOpc() As Boolean
		ImaDodOpc = False
	End Function

	''' <summary>
	''' True tells the base form that cancel is available here.
	''' </summary>
	Protected Overrides Function ImaPonisti() As Boolean
		ImaPonisti = True
	End Function

	''' <summary>
	''' True tells the base form that printing is available here.
	''' </summary>
	Protected Overrides Function ImaPecati() As Boolean
		ImaPecati = True
	End Function

End Class
