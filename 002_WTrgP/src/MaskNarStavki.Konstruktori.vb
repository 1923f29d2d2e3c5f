' Declares the fields of MaskNarStavki (text boxes, code pickers, labels, price radio buttons,
' panels, flags and cached values) and the constructor that places them on a host form. Field
' initializers run top to bottom before the constructor body, so every control here exists once
' set-up starts, and so does each label handed to a TugaSifra. The constructor keeps the owner in
' bVoForma and then runs StavkiInic. StavkiInic prepares pnlStavki, adds it to the form, runs
' further set-up steps, focuses txtSifraArt and finally reads two settings from TekParam. Controls
' declared WithEvents can have their events bound by Handles clauses in the class; the others can
' only be reached through AddHandler.
Partial Public Class MaskNarStavki

#Region " Konstruktori.vb "

    'Modularni Promenlivi
    Private KonfSirinaCena As Integer = 85
    Private KonfSirinaSkriena As Integer = 0
    Public bGledajStavki As Boolean = False
    Public bAktiven As Boolean = False 'ostanal da bide uste aktiven dodeka si bil azuriran

#End Region

#Region "Moduli2_no_mozebi_da_se_izdvoja"
    Dim bFcePrikazan As Boolean = False
    Dim bFceAnaliza As Boolean = False
    Dim KonfSirPakuv As Integer = 43
    Private bStaviNabCenaVoProd As Boolean = False

    Public VleziCena As String = ""
    Public VleziCenaM As String = ""
#End Region

#Region "Modularni Promenlivi  --- Test dali se koristi uste goreNavede"
    ''' <summary>
    ''' Filled once per instance from ResNasi.ResMatDaj() while the object is being constructed,
    ''' before the constructor body runs.
    ''' </summary>
    Private resMat As ResN = ResNasi.ResMatDaj()
#End Region

#Region "Kontroli"

    Private WithEvents txtImeArt As New OpstTextBox
    Private WithEvents txtEdMera As New OpstTextBox
    Private WithEvents txtBarKod As New OpstTextBox
    Private WithEvents txtNekojPodat As New OpstTextBox
    Private WithEvents txtKolic As New NumTextBox("+0")
    Private WithEvents txtCena As New NumTextBox("+0")
    Private WithEvents txtRabat As New NumTextBox("+0")
    Private WithEvents txtPCena As New NumTextBox("+0")
    Private WithEvents txtStatus As New OpstTextBox
    Private WithEvents txtPakuv As New NumTextBox("+0")
    Private WithEvents txtNarIdOdNar As New OpstTextBox
    Private WithEvents txtLokacija As New OpstTextBox
    Private WithEvents txtKutijaBr As New StrTextBox(10, "", True, Nothing)
    Private WithEvents txtPloviSifraTar As New OpstTextBox
    Private WithEvents txtPloviProcOsn As New OpstTextBox
    Private WithEvents txtPloviMarza As New OpstTextBox
    Private WithEvents txtPloviTekSost As New OpstTextBox
    Private WithEvents txtPloviTekCena As New OpstTextBox
    Private WithEvents txtPloviNabCena As New OpstTextBox
    Private WithEvents txtPloviImeMat As New OpstTextBox
    Private WithEvents txtPloviKontrSer As New OpstTextBox
    Private WithEvents txtPloviTez As New OpstTextBox
    Private WithEvents txtPloviUcesOsn As New NumTextBox
    Private WithEvents txtPloviUcesKol As New NumTextBox
    ''' <summary>
    ''' Unlike the boxes above, this one and the three after it are not WithEvents, so no Handles
    ''' clause can bind to their events.
    ''' </summary>
    Private txtPloviImaBroevi As New OpstTextBox
    Private txtPloviWHMSost As New OpstTextBox
    Private txtZalX As New NumTextBox
    Private txtRezX As New NumTextBox

#End Region

#Region "Pomosni_277za TK"

    Private lblImeBoja As New OpstTextBox
    Private lblImeVel As New OpstTextBox
    ''' <summary>
    ''' lblImeBoja and lblImeVel must stay declared above these lines, because initializers run in
    ''' order and moving them below would hand Nothing to the TugaSifra constructors.
    ''' </summary>
    Private WithEvents txtSifBoja As New TugaSifra("Boja", 4, lblImeBoja, Nothing)
    Private WithEvents txtSifVel As New TugaSifra("Velicina", 4, lblImeVel, Nothing)

#End Region

#Region ".........."

    Private txtImeCRR As New OpstTextBox
    Private WithEvents txtAltKolic As New NumTextBox
    Private WithEvents txtKolicBO As New NumTextBox
    Private WithEvents txtImeKatStatus As New OpstTextBox
    ''' <summary>
    ''' Relies on txtImeKatStatus being declared on the line above, for the same initializer-order
    ''' reason as the colour and size pickers.
    ''' </summary>
    Private WithEvents txtSifra_KatStatus As New TugaSifra("KatStatus", 3, txtImeKatStatus, Nothing)
    Private WithEvents DesnoMeni As New System.Windows.Forms.ContextMenu

#End Region

#Region "Pomosni za sostoj partija, kod prepisi.."
    'pomosni promlivi za sostojba, ako sakam da napravam prenesi od nar da
    'ne pravam ponovo select od sostojba, nego da gi zememe koj veke postoj na maska
    Dim bTekPgr As String = ""
    Dim bTekFaktor As Decimal = 0
    Dim bTekKomerc As Decimal = 0
    Dim bTekLokac As String = ""
    Dim bTekRabatDali As String = ""
    Dim bTekTezina As Decimal = 0
    Dim bTekRokKontrDali As String = ""
    Dim bTekImaBroevi As Integer = 0
    Dim bTekKto As String = ""
#End Region

    ''' <summary>
    ''' pnlStavki is the panel StavkiInic passes to OtvoriLista and then adds to the host form's
    ''' Controls.
    ''' </summary>
    Private pnlDodPod As New System.Windows.Forms.GroupBox
    Private pnlStavki As New System.Windows.Forms.Panel
    Private pnlKoiCeni As New System.Windows.Forms.GroupBox
    Private WithEvents pnlFce As New System.Windows.Forms.Panel

    Private lblpSifraTar As New System.Windows.Forms.Label
    Private WithEvents txtSifraTar As New OpstTextBox
    Private lblTenderska As New System.Windows.Forms.Label
    Private lblpProcOsn As New System.Windows.Forms.Label
    Private lblProcOsn As New System.Windows.Forms.Label
    Private lblpMarza As New System.Windows.Forms.Label
    Private WithEvents txtMarza As New NumTextBox(HorizontalAlignment.Left)

    Private lblpTekRez As New System.Windows.Forms.Label
    Private lblTekRez As New System.Windows.Forms.Label
    Private lblpTekSost As New System.Windows.Forms.Label
    Private lblTekSost As New System.Windows.Forms.Label
    Private lblpTekCena As New System.Windows.Forms.Label
    Private lblTekCena As New System.Windows.Forms.Label
    Private lblpOstat As New System.Windows.Forms.Label
    Private lblOstat As New System.Windows.Forms.Label
    Private lblpDanEd As New System.Windows.Forms.Label
    Private lblDanEd As New System.Windows.Forms.Label
    Private lblpNabVr As New System.Windows.Forms.Label
    Private lblNabVr As New System.Windows.Forms.Label
    Private lblpBO As New System.Windows.Forms.Label
    Private lblBO As New System.Windows.Forms.Label
    Private lblpMagVr As New System.Windows.Forms.Label
    Private lblMagVr As New System.Windows.Forms.Label
    Private lblpIznosStavka As New System.Windows.Forms.Label
    Private lblIznosStavka As New System.Windows.Forms.Label
    Private lblpTransPak As New System.Windows.Forms.Label
    Private lblTransPak As New System.Windows.Forms.Label
    Private lblpIznosDanok As New System.Windows.Forms.Label
    Private lblIznosDanok As New System.Windows.Forms.Label
    Private lblpIznosTar1 As New System.Windows.Forms.Label
    Private lblIznosTar1 As New System.Windows.Forms.Label
    Private lblpIznosTar2 As New System.Windows.Forms.Label
    Private lblIznosTar2 As New System.Windows.Forms.Label
    Private lblpWHMSost As New System.Windows.Forms.Label
    Private lblWHMSost As New System.Windows.Forms.Label
    Private lblCena1 As New System.Windows.Forms.Label
    Private lblCena2 As New System.Windows.Forms.Label
    Private lblCena3 As New System.Windows.Forms.Label
    Private lblCena0 As New System.Windows.Forms.Label
    Private lblSpeCena As New System.Windows.Forms.Label
    Private lblCena4 As New System.Windows.Forms.Label
    Private lblCena5 As New System.Windows.Forms.Label
    Private lblCena6 As New System.Windows.Forms.Label
    Private lblFakturna As New System.Windows.Forms.Label
    Private lblKatNabCena As New System.Windows.Forms.Label

    ''' <summary>
    ''' These radio buttons are Public and WithEvents, so code outside the class can read or change
    ''' which one is checked, and this class can react to the change.
    ''' </summary>
    Public WithEvents btnCena1 As New System.Windows.Forms.RadioButton
    Public WithEvents btnCena2 As New System.Windows.Forms.RadioButton
    Public WithEvents btnCena3 As New System.Windows.Forms.RadioButton
    Public WithEvents btnCena0 As New System.Windows.Forms.RadioButton
    Public WithEvents btnSpeCena As New System.Windows.Forms.RadioButton
    Public WithEvents btnCena4 As New System.Windows.Forms.RadioButton
    Public WithEvents btnCena5 As New System.Windows.Forms.RadioButton
    Public WithEvents btnCena6 As New System.Windows.Forms.RadioButton
    Public WithEvents btnFakturna As New System.Windows.Forms.RadioButton
    Public WithEvents btnKatNabCena As New System.Windows.Forms.RadioButton
    Private WithEvents cmdAktRabat As New System.Windows.Forms.Button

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

#Region "lokalni promenlivi"

    Dim bBeseProcMarza As Decimal = 0
    Dim bBeseSifraTar As String = ""

    ''' <summary>
    ''' A new empty Hashtable is made for each instance, so its entries are never shared between two
    ''' MaskNarStavki objects.
    ''' </summary>
    Dim htNedelnaProd As New System.Collections.Hashtable

#End Region

    Public KojTipNarMoraKatStatus As String = ""

    ''' <summary>
    ''' WithEvents on the owner lets this class handle events raised by the MaskNar it was built
    ''' for.
    ''' </summary>
    Private WithEvents bVoForma As MaskNar
    ''' <summary>
    ''' Public and WithEvents, so other classes can reach it and this class can handle its events;
    ''' StavkiInic gives it focus on the host form.
    ''' </summary>
    Public WithEvents txtSifraArt As TugaSifra

#Region "Konstruktori"

    ''' <summary>
    ''' Stores the owner before StavkiInic runs, so bVoForma is already set for anything the set-up
    ''' steps call.
    ''' </summary>
    Public Sub New(ByVal VoForma As MaskNar)
        bVoForma = VoForma
        StavkiInic(VoForma)
    End Sub

    ''' <summary>
    ''' Takes any Form, not only MaskNar. The order matters: pnlStavki is prepared by OtvoriLista
    ''' before it joins the form's Controls, and the focus step comes after all the set-up calls.
    ''' </summary>
    Public Sub StavkiInic(ByVal VoForma As Form)
        NazadStavki()
        OtvoriLista(pnlStavki)
        VoForma.Controls.Add(pnlStavki)
        PostaviNumParam()
        SrediDesnoMeni()
        Privremeno(VoForma)
        ' WinForms only accepts a control already contained in the form as its ActiveControl, so
        ' this must stay after the panel is added and the other set-up calls have run.
        VoForma.ActiveControl = txtSifraArt

        ' Defaults to "D" and turns to "N" only when both conditions hold. With CeniFixKolku 0 it
        ' stays "D" whatever Cena1SoDanok is, while CeniFixKolku 2 with Cena1SoDanok "N" gives
        ' "N".
        bFceSoDan = "D"
        If TekParam.CeniFixKolku > 0 Then
            If TekParam.Cena1SoDanok = "N" Then
                bFceSoDan = "N"
            End If
        End If
        ' Upper-cased once here, so later comparisons against it see a single casing however the
        ' setting was stored.
        KojTipNarMoraKatStatus = TekParam.ZemiStr("KojTipNarMoraKatStatus").ToUpper
    End Sub

#End Region

End Class 'MaskNarStavki
