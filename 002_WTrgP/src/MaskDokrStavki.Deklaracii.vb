' Holds the state and the child controls of the MaskDokrStavki part of the form, and wires them to
' a host MaskDokr. Most fields are set from their initializers, and some of those read TekParam,
' so they take their values when the instance is created. Every control created with New exists
' before the constructor body runs. The constructor stores the host form and calls StavkiInic,
' which runs a fixed series of setup calls, puts pnlStavki onto the form, gives focus to
' txtSifraArt and sets bFceSoDan from two TekParam settings.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.ServiceProcess

Partial Public Class MaskDokrStavki

#Region "Declarations"

    Private WithEvents bVoForma As MaskDokr

    ''' <summary>
    ''' True only when TekParam.VisokaMatMaska is exactly "D"; any other value, including an empty
    ''' one, gives False.
    ''' </summary>
    Private Visoka As Boolean = CBool(IIf(TekParam.VisokaMatMaska = "D", True, False))
    ''' <summary>
    ''' Field initializers run in declaration order, so Visoka already holds its value here; if this
    ''' line moved above Visoka, it would read False and always give 0. Example: VisokaMatMaska =
    ''' "D" gives Visoka True and OffVisoka 175.
    ''' </summary>
    Private OffVisoka As Integer = CInt(IIf(Visoka = True, 175, 0))

    Private bImaDaOdisNaLin As Integer = 0 'Broj Na koj red sum vo Drugo5 ?
    Private bSkokPakFlex As Boolean = False

    Public MapArtIma As Boolean = False

    Public bGledajStavki As Boolean = False

    Public bAktiven As Boolean = False   'Ne e selet_od_ostani i ne e asistent

    Private bFcePrikazan As Boolean = False
    Private bFceAnaliza As Boolean = False   'Ova ke se smeni vo False koga ke se napravi prelog na F3->Fce Cena
    Private KomintPrenSmetka As String = "660663"
    Private bFceForsiran As Boolean = False

    Private bSkolPrikazan As Boolean = False
    Private bStaviNabCenaVoProd As Boolean = False

    ''' <summary>
    ''' The bBese* decimals all start at zero and keep values from earlier in the session, separate
    ''' from the values shown in the controls.
    ''' </summary>
    Private bBeseNabavnaKata As Decimal = 0
    Private bBeseTekovnaSoa As Decimal = 0
    Private bBeseTekovnaSoaDok As Decimal = 0
    Private bBeseKolic As Decimal = 0
    Private bBeseAltKolic As Decimal = 0
    Private bBeseCenaKgr As Decimal = 0
    Private bBeseCenaStrogo As Decimal = 0
    Private bBeseVredn As Decimal = 0

    ''' <summary>
    ''' The bTek* fields start as "M", empty strings or zeros until code assigns them.
    ''' </summary>
    Private bTekSmatUsl As String = "M"
    Private bTekPgr As String = ""
    Private bTekFaktor As Decimal = 0
    Private bTekKomerc As Decimal = 0
    Private bTekTezina As Decimal = 0
    Private bTekRabatDali As String = ""
    Private bTekRokKontrDali As String = ""
    Private bTekDrugo5 As Integer = 0
    Private bTekMalCena As Decimal = 0
    Private bTekSpeCena As Decimal = 0
    Private bTekGotCena As Decimal = 0
    Private bTekLokacija As String = ""

    ''' <summary>
    ''' Public and set to -1 rather than 0, so code outside this class can read or change them
    ''' directly.
    ''' </summary>
    Public PredvidenaCena As Integer = -1
    Public PredvidenaCenaM As Integer = -1
    Public VleziCena As String = ""
    Public VleziCenaM As String = ""

    Private bOpisKatNabCena As String = ""

    ''' <summary>
    ''' Fetched once per instance, when the object is created, from ResNasi.ResMatDaj.
    ''' </summary>
    Private resMat As ResN = ResNasi.ResMatDaj()

    ''' <summary>
    ''' Width settings with default values; KonfSirinaSkriena starts at zero.
    ''' </summary>
    Dim KonfSirinaPCena As Integer = 95
    Dim KonfSirinaSkriena As Integer = 0
    Dim KonfSirinaRazlC As Integer = 70

#End Region

    ''' <summary>
    ''' Unlike the controls below, these two are not created at declaration, so they hold Nothing
    ''' until something assigns them.
    ''' </summary>
    Public WithEvents txtSifraArt As TugaSifra
    Private WithEvents txtDobav As TugaSifra

    Private WithEvents txtImeArt As New OpstTextBox
    Private WithEvents txtEdMera As New OpstTextBox
    ''' <summary>
    ''' Each NumTextBox here gets the same "+0" argument, while txtVrednRed and txtRazlRed below use
    ''' the parameterless constructor.
    ''' </summary>
    Public WithEvents txtKolic As New NumTextBox("+0")
    Private WithEvents txtCena As New NumTextBox("+0")
    Private WithEvents txtRabat As New NumTextBox("+0")
    Private WithEvents txtPCena As New NumTextBox("+0")
    Private WithEvents txtStatus As New OpstTextBox
    Private WithEvents txtPakuv As New NumTextBox("+0")
    Private WithEvents txtCenaKgr As New NumTextBox("+0")
    Private WithEvents txtVrednRed As New NumTextBox
    Private WithEvents txtRazlRed As New NumTextBox

    Private txtKatBr As New OpstTextBox

    Private txtPloviSifraTar As New OpstTextBox
    Private txtPloviProcOsn As New OpstTextBox
    Private txtPloviMarza As New OpstTextBox
    Private WithEvents txtPloviTekSost As New OpstTextBox
    Private WithEvents txtPloviTekCena As New OpstTextBox
    Private txtPloviNabCena As New OpstTextBox
    Private WithEvents txtPloviImeMat As New OpstTextBox
    Private WithEvents txtPloviKontrSer As New OpstTextBox
    Private txtPloviUcesOsn As New NumTextBox("+0")
    Private txtPloviUcesKol As New NumTextBox("+0")
    Private WithEvents txtPloviTros As New NumTextBox
    Private WithEvents txtAltKolic As New NumTextBox
    Private WithEvents txtPloviOpisEdmera As New OpstTextBox
    Private WithEvents txtPloviUsl As New OpstTextBox
    Private WithEvents txtPloviTez As New OpstTextBox
    Private txtNarVrska As New OpstTextBox

    ' Vo forma se lblImeBoja i lblImeVel
    Private lblImeBoja As New OpstTextBox
    Private lblImeVel As New OpstTextBox

    ''' <summary>
    ''' lblImeBoja and lblImeVel are declared above, so their initializers have already run and real
    ''' labels are passed here; declared after this line, they would be passed as Nothing.
    ''' </summary>
    Private WithEvents txtSifBoja As New TugaSifra("Boja", 4, lblImeBoja, Nothing)
    Private txtSifVel As New TugaSifra("Velicina", 4, lblImeVel, Nothing)

    Private txtImeDobav As New OpstTextBox
    Private txtImeCRR As New OpstTextBox

    Private txtArtPaket As New OpstTextBox
    Private txtAkciiKolku As New NumTextBox

    Private DesnoMeni As New ContextMenu

    Private pnlDodPod As New GroupBox
    Private pnlStavki As New Panel
    Private pnlKoiCeni As New GroupBox
    Private WithEvents pnlFce As New System.Windows.Forms.Panel
    Private WithEvents pnlSkol As New Panel
    Private lblpSifraTar As New System.Windows.Forms.Label
    Private WithEvents txtSifraTar As New WTrgP.OpstTextBox
    Private lblDrugo5 As New System.Windows.Forms.Label
    Private lblTenderska As New System.Windows.Forms.Label
    Private lblpProcOsn As New System.Windows.Forms.Label
    Private lblProcOsn As New System.Windows.Forms.Label
    Private lblpMarza As New System.Windows.Forms.Label
    ''' <summary>
    ''' Built with left horizontal alignment, unlike the other NumTextBox fields.
    ''' </summary>
    Private WithEvents txtMarza As New WTrgP.NumTextBox(System.Windows.Forms.HorizontalAlignment.Left)
    Private lblZal2 As New System.Windows.Forms.Label
    Private WithEvents lbltxtZal2 As New System.Windows.Forms.Label
    Private lblpTez As New System.Windows.Forms.Label
    Private lblTez As New System.Windows.Forms.Label
    Private lblpTekSost As New System.Windows.Forms.Label
    Private lblTekSost As New System.Windows.Forms.Label
    Private lblpTekCena As New System.Windows.Forms.Label
    Private lblTekCena As New System.Windows.Forms.Label
    Private lblpRazlCena As New System.Windows.Forms.Label
    Private lblRazlCena As New System.Windows.Forms.Label
    Private lblpDanEd As New System.Windows.Forms.Label
    Private lblDanEd As New System.Windows.Forms.Label
    Private lblpNabVr As New System.Windows.Forms.Label
    Public lblNabVr As New System.Windows.Forms.Label
    Private lblpNabVrNeto As New System.Windows.Forms.Label
    Private lblNabVrNeto As New System.Windows.Forms.Label
    Private lblpZalPrima As New System.Windows.Forms.Label
    Private lblZalPrima As New System.Windows.Forms.Label
    Private lblpMagVr As New System.Windows.Forms.Label
    Private lblMagVr As New System.Windows.Forms.Label
    Private lblpIznosStavka As New System.Windows.Forms.Label
    Private lblIznosStavka As New System.Windows.Forms.Label
    Private lblpIznosDanok As New System.Windows.Forms.Label
    Private lblIznosDanok As New System.Windows.Forms.Label
    Private lblpDogKolic As New System.Windows.Forms.Label
    Private lblDogKolic As New System.Windows.Forms.Label
    Private lblpRealKolic As New System.Windows.Forms.Label
    Private lblRealKolic As New System.Windows.Forms.Label
    Private lblpOstKolic As New System.Windows.Forms.Label
    Private lblOstKolic As New System.Windows.Forms.Label
    Private lblpIznosTar1 As New System.Windows.Forms.Label
    Private lblIznosTar1 As New System.Windows.Forms.Label
    Private lblpIznosTar2 As New System.Windows.Forms.Label
    Private lblIznosTar2 As New System.Windows.Forms.Label
    Private lblNekojInfo1 As New System.Windows.Forms.Label
    Private lblNekojInfo2 As New System.Windows.Forms.Label
    Private WithEvents cmdAktRabat As New System.Windows.Forms.Button
    Private lblCena1 As New System.Windows.Forms.Label
    Private lblCena2 As New System.Windows.Forms.Label
    Private lblCena3 As New System.Windows.Forms.Label
    Private lblCena0 As New System.Windows.Forms.Label
    Private lblSpeCena As New System.Windows.Forms.Label
    Private lblKatNabCena As New System.Windows.Forms.Label
    Private lblFakturna As New System.Windows.Forms.Label
    Private lblOpisMagCena As New System.Windows.Forms.Label
    ''' <summary>
    ''' These radio buttons are Public, so code outside this class can check or set which one is
    ''' selected.
    ''' </summary>
    Public btnCena1 As New System.Windows.Forms.RadioButton
    Public btnCena2 As New System.Windows.Forms.RadioButton
    Public btnCena3 As New System.Windows.Forms.RadioButton
    Public btnCena0 As New System.Windows.Forms.RadioButton
    Public btnSpeCena As New System.Windows.Forms.RadioButton
    Public btnKatNabCena As New System.Windows.Forms.RadioButton
    Public btnFakturna As New System.Windows.Forms.RadioButton
    Private lblSkolZal1 As New System.Windows.Forms.Label
    Private lblSkolZal2 As New System.Windows.Forms.Label
    Private lblKomercPak As New System.Windows.Forms.Label
    Private lblSkolZalTek1 As New System.Windows.Forms.Label
    Private lblSkolZalTek2 As New System.Windows.Forms.Label
    Private lblKomercPakTek As New System.Windows.Forms.Label
    Private lblFceCena As New System.Windows.Forms.Label
    Private lblFceMarza As New System.Windows.Forms.Label
    Private lblFceCenaNab As New System.Windows.Forms.Label
    Private lblFceCenaNabVredn As New System.Windows.Forms.Label
    Private lblFceCena1 As New System.Windows.Forms.Label
    Private WithEvents txtFceCena1 As New NumTextBox
    Private WithEvents txtFceMarza1 As New NumTextBox
    Private lblFceCena2 As New System.Windows.Forms.Label
    Private WithEvents txtFceCena2 As New NumTextBox
    Private WithEvents txtFceMarza2 As New NumTextBox
    Private lblFceCena3 As New System.Windows.Forms.Label
    Private WithEvents txtFceCena3 As New NumTextBox
    Private WithEvents txtFceMarza3 As New NumTextBox
    Private lblFceCenaFak As New System.Windows.Forms.Label
    Private WithEvents txtFceCenaFak As New NumTextBox
    Private WithEvents txtFceMarzaFak As New NumTextBox

    Private bBeseProcMarza As Decimal = 0
    Private bBeseSifraTar As String = ""
    Private bBeseCena As Decimal = 0
    Private bBesePCena As Decimal = 0
    Private bBeseOrigGot As Decimal = 0

    ''' <summary>
    ''' Starts at zero and holds a width value for code in this class.
    ''' </summary>
    Private wSirMarza As Integer = 0

    Public wImaArtikalBezBojaVel As Boolean = False

    ''' <summary>
    ''' Saving the form in a WithEvents field lets any handler declared with Handles on bVoForma
    ''' receive its events. All field initializers above have already run, so StavkiInic works on
    ''' created controls.
    ''' </summary>
    Public Sub New(ByVal VoForma As MaskDokr)
        bVoForma = VoForma
        StavkiInic(VoForma)
    End Sub

    ''' <summary>
    ''' Accepts any Form, not only MaskDokr. The order matters: OtvoriLista prepares pnlStavki
    ''' before the panel is added to the form's Controls, and focus is set only after the panel and
    ''' menu setup calls have finished.
    ''' </summary>
    Public Sub StavkiInic(ByVal VoForma As Form)
        NazadStavki()
        OtvoriLista(pnlStavki)
        VoForma.Controls.Add(pnlStavki)
        PostaviNumParam()
        SrediDesnoMeni()
        Privremeno(VoForma)
        VoForma.ActiveControl = txtSifraArt
        ' Defaults to "D" and turns to "N" only when both conditions hold. Example: CeniFixKolku =
        ' 2 with Cena1SoDanok = "N" gives "N"; CeniFixKolku = 0 leaves "D" whatever Cena1SoDanok
        ' is, because AndAlso skips the second test.
        bFceSoDan = "D"
        If TekParam.CeniFixKolku > 0 AndAlso TekParam.Cena1SoDanok = "N" Then
            bFceSoDan = "N"
        End If
    End Sub

End Class
