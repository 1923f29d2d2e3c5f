' Declares the order-item entry part of MaskNarStavBO: grid column widths, public state flags, the
' resource object, the entry text boxes and context menu, the price-choice radio buttons, labels
' and panels, and the current-item values. Every control is created in a field initializer, so all
' of them exist before the constructor body runs. The constructor stores the owning MaskNarBO and
' then calls StavkiInic. StavkiInic calls NazadStavki, then OtvoriLista on pnlStavki, then adds
' that panel to the form, then calls PostaviNumParam, SrediDesnoMeni and Privremeno, and finally
' puts focus on txtSifraArt.
Imports System.Windows.Forms

Partial Public Class MaskNarStavBO
    Private KonfSirinaCena As Integer = 85 '...sirina na kolonata vo gridot
    ''' <summary>
    ''' Starts at zero, unlike KonfSirinaCena and KonfSirPakuv, which start at non-zero widths.
    ''' </summary>
    Private KonfSirinaSkriena As Integer = 0
    ''' <summary>
    ''' These public flags start False, and code outside the class can set them directly.
    ''' </summary>
    Public bGledajStavki As Boolean = False
    Public bAktiven As Boolean = False

    Private KonfSirPakuv As Integer = 43
    ''' <summary>
    ''' These public strings start empty, and the owning form or other callers can assign them.
    ''' </summary>
    Public VleziCena As String = ""
    Public VleziCenaM As String = ""

    ''' <summary>
    ''' Field initializers run before the constructor body, so resMat is already loaded when New
    ''' calls StavkiInic.
    ''' </summary>
    Private resMat As ResN = ResNasi.ResMatDaj()

    ''' <summary>
    ''' These WithEvents controls are created in field initializers, so their Handles clauses are
    ''' hooked up before the constructor body runs.
    ''' </summary>
    Private WithEvents txtImeArt As OpstTextBox = New OpstTextBox()
    Private WithEvents txtEdMera As OpstTextBox = New OpstTextBox()
    ''' <summary>
    ''' These six boxes are built with the "+0" argument, while txtRezerKolic, txtKolicBO and the
    ''' txtFce boxes below use the parameterless NumTextBox constructor.
    ''' </summary>
    Private WithEvents txtKolic As NumTextBox = New NumTextBox("+0")
    Private WithEvents txtCena As NumTextBox = New NumTextBox("+0")
    Private WithEvents txtRabat As NumTextBox = New NumTextBox("+0")
    Private WithEvents txtPCena As NumTextBox = New NumTextBox("+0")
    Private WithEvents txtStatus As OpstTextBox = New OpstTextBox()
    Private WithEvents txtPakuv As NumTextBox = New NumTextBox("+0")
    Private WithEvents txtNarIdOdNar As OpstTextBox = New OpstTextBox()
    Private WithEvents txtLokacija As OpstTextBox = New OpstTextBox()
    Private WithEvents txtKutijaBr As StrTextBox = New StrTextBox(10, "", True, Nothing)
    Private WithEvents txtPloviSifraTar As OpstTextBox = New OpstTextBox()
    Private WithEvents txtPloviProcOsn As OpstTextBox = New OpstTextBox()
    Private WithEvents txtPloviMarza As OpstTextBox = New OpstTextBox()
    Private WithEvents txtPloviTekSost As OpstTextBox = New OpstTextBox()
    Private WithEvents txtPloviTekCena As OpstTextBox = New OpstTextBox()
    Private WithEvents txtPloviNabCena As OpstTextBox = New OpstTextBox()
    Private WithEvents txtPloviImeMat As OpstTextBox = New OpstTextBox()
    Private WithEvents txtPloviKontrSer As OpstTextBox = New OpstTextBox()
    Private WithEvents txtPloviTez As OpstTextBox = New OpstTextBox()
    Private WithEvents txtRezerKolic As NumTextBox = New NumTextBox()
    Private WithEvents txtKolicBO As NumTextBox = New NumTextBox()
    ''' <summary>
    ''' Created as a field so it already exists when StavkiInic calls SrediDesnoMeni, and declared
    ''' WithEvents so Handles clauses in this class can bind to its events.
    ''' </summary>
    Private WithEvents DesnoMeni As ContextMenu = New ContextMenu()

    ''' <summary>
    ''' Current-item values start empty or zero until other code in the class fills them in.
    ''' </summary>
    Private bTekPgr As String = ""
    Private bTekFaktor As Decimal = 0
    Private bTekLokac As String = ""
    Private bTekRabatDali As String = ""
    Private bTekTezina As Decimal = 0

    Private pnlDodPod As GroupBox = New GroupBox()
    ''' <summary>
    ''' This single panel is the one StavkiInic adds to the form.
    ''' </summary>
    Private pnlStavki As Panel = New Panel()
    Private pnlKoiCeni As GroupBox = New GroupBox()
    Private WithEvents pnlFce As Panel = New Panel()
    Private lblpSifraTar As Label = New Label()
    Private WithEvents txtSifraTar As OpstTextBox = New OpstTextBox()
    Private lblTenderska As Label = New Label()
    Private lblpProcOsn As Label = New Label()
    Private lblProcOsn As Label = New Label()
    Private lblpTekRez As Label = New Label()
    Private lblTekRez As Label = New Label()
    Private lblpTekSost As Label = New Label()
    Private lblTekSost As Label = New Label()
    Private lblpTekCena As Label = New Label()
    Private lblTekCena As Label = New Label()
    Private lblpOstat As Label = New Label()
    Private lblOstat As Label = New Label()
    Private lblpDanEd As Label = New Label()
    Private lblDanEd As Label = New Label()
    Private lblpNabVr As Label = New Label()
    Private lblNabVr As Label = New Label()
    Private lblpMagVr As Label = New Label()
    Private lblMagVr As Label = New Label()
    Private lblpIznosStavka As Label = New Label()
    Private lblIznosStavka As Label = New Label()
    Private lblpIznosDanok As Label = New Label()
    Private lblIznosDanok As Label = New Label()
    Private lblpIznosTar1 As Label = New Label()
    Private lblIznosTar1 As Label = New Label()
    Private lblpIznosTar2 As Label = New Label()
    Private lblIznosTar2 As Label = New Label()
    Private lblCena1 As Label = New Label()
    Private lblCena2 As Label = New Label()
    Private lblCena3 As Label = New Label()
    Private lblCena0 As Label = New Label()
    Private lblCena4 As Label = New Label()
    Private lblCena5 As Label = New Label()
    Private lblCena6 As Label = New Label()
    Private lblFakturna As Label = New Label()
    ''' <summary>
    ''' These radio buttons are Public so outside code can read or set them, and WithEvents so
    ''' Handles clauses can respond to their events.
    ''' </summary>
    Public WithEvents btnCena1 As RadioButton = New RadioButton()
    Public WithEvents btnCena2 As RadioButton = New RadioButton()
    Public WithEvents btnCena3 As RadioButton = New RadioButton()
    Public WithEvents btnCena0 As RadioButton = New RadioButton()
    Public WithEvents btnCena4 As RadioButton = New RadioButton()
    Public WithEvents btnCena5 As RadioButton = New RadioButton()
    Public WithEvents btnCena6 As RadioButton = New RadioButton()
    Public WithEvents btnFakturna As RadioButton = New RadioButton()
    ''' <summary>
    ''' Declared WithEvents so a Handles clause in the class can react to its events.
    ''' </summary>
    Private WithEvents cmdAktRabat As Button = New Button()
    Private lblFceCena As Label = New Label()
    Private lblFceMarza As Label = New Label()
    Private lblFceCenaNab As Label = New Label()
    Private lblFceCenaNabVredn As Label = New Label()
    Private lblFceCena1 As Label = New Label()
    Private WithEvents txtFceCena1 As NumTextBox = New NumTextBox()
    Private WithEvents txtFceMarza1 As NumTextBox = New NumTextBox()
    Private lblFceCena2 As Label = New Label()
    Private WithEvents txtFceCena2 As NumTextBox = New NumTextBox()
    Private WithEvents txtFceMarza2 As NumTextBox = New NumTextBox()
    Private lblFceCena3 As Label = New Label()
    Private WithEvents txtFceCena3 As NumTextBox = New NumTextBox()
    Private WithEvents txtFceMarza3 As NumTextBox = New NumTextBox()
    Private lblFceCenaFak As Label = New Label()
    Private WithEvents txtFceCenaFak As NumTextBox = New NumTextBox()
    Private WithEvents txtFceMarzaFak As NumTextBox = New NumTextBox()

    ''' <summary>
    ''' Start at zero and empty, like the bTek values.
    ''' </summary>
    Private bBeseProcMarza As Decimal = 0
    Private bBeseSifraTar As String = ""

    ''' <summary>
    ''' The parameter is typed as MaskNarBO, so only that form type can construct this object, even
    ''' though StavkiInic itself accepts any Form.
    ''' </summary>
    Public Sub New(ByVal VoForma As MaskNarBO)
        ' The form is stored before StavkiInic runs, because StavkiInic receives it only as a
        ' plain Form.
        bVoForma = VoForma
        ' The same form object is passed on, so the stored bVoForma and the form the panel is
        ' added to are one instance.
        StavkiInic(VoForma)
    End Sub

    ''' <summary>
    ''' This accepts any Form, and every call adds this object's single pnlStavki to that form's
    ''' Controls.
    ''' </summary>
    Public Sub StavkiInic(ByVal VoForma As Form)
        ' NazadStavki runs first, before the list is opened and before anything is added to the
        ' form.
        NazadStavki()
        ' OtvoriLista receives pnlStavki while the panel is not yet on the form.
        OtvoriLista(pnlStavki)
        ' A WinForms control has only one parent, so calling StavkiInic again with a different
        ' form moves pnlStavki there rather than copying it.
        VoForma.Controls.Add(pnlStavki)
        ' These three calls come after the panel is on the form; Privremeno is the only one that
        ' also receives the form.
        PostaviNumParam()
        SrediDesnoMeni()
        Privremeno(VoForma)
        ' Focus is set last because ActiveControl only accepts a control inside this form, so
        ' txtSifraArt must already be assigned and on the form when this line runs.
        VoForma.ActiveControl = txtSifraArt
    End Sub

End Class
