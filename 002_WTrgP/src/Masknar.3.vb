Partial Public Class MaskNar
    Inherits MaskOpst

    Dim PodigPodrStaNar As String = "", LimitPoDiv As String = ""
    Public CenPoPodgrTipArt As String = "", CenPoPodgr_Rabat2 As String = "", KomercMnoziNeto As String = ""
    Public bNabCKatArtBezDDV As String = "", NabCenaSifrovnik As String = "", PredlCenaVlezNar As String = ""

    Protected lblSifra_oe As New Label
    Protected lblSifra_nar As New Label
    Protected lblBroj_nar As New Label
    Dim lblToc200 As New Label
    Protected lblSifra_kup As New Label
    Protected lblSifra_Obj As New Label
    Protected lblIdentif_br As New Label
    Dim lblSmena As New Label
    Dim lblPrvaVtora As New Label
    Dim lblGarancija As New Label
    Protected lblDatum_dok As New Label
    Protected lblRok As New Label
    Protected lblDatum_dosp As New Label
    Protected lblUces As New Label
    Protected lblSifra_Pat As New Label
    Dim lblKasa As New Label
    Protected lblNivo As New Label
    Dim lblSoDanok As New Label
    Dim lblMagSoDanok As New Label
    Dim lblPlatenDDV As New Label
    Protected lblImeDok As New Label
    Protected lblImeOrg As New Label
    Protected lblImeKup As New Label
    Protected lblImePat As New Label
    Protected lblImeNivo As New Label
    Dim lblKojaSmetka As New Label
    Dim lbltxtGarancija As New Label
    Dim lblSaldo As New Label
    Dim lbltxtSaldo As New Label
    Dim txtFloatingWait As New Label
    Dim lblKojaSmetkaOpis As New Label
    Dim lblProcMarza As New Label
    Dim lblKurs As New Label
    Dim lblDat_Ocek_Dali As New Label
    Dim lblDat_Ocek As New Label
    Dim lblPrev As New Label
    Dim lblImePrev As New Label

    Dim grboxOsn, grboxEkst As New GroupBox
    Private WithEvents cmdScanpal As New Button
    Private WithEvents cmdOdProfra As New Button
    Private WithEvents cmdNedNar As New Button
    Private WithEvents cmdPredlOdOdjava As New Button
    Private WithEvents cmdPredlOdZal0 As New Button
    Private WithEvents cmdExcel As New Button
    Private WithEvents cmdOdDokr As New Button
    Private WithEvents cmdNerealizirani As New Button
    Private WithEvents cmdCelAsort As New Button
    Private WithEvents cmdImport As New Button
    Dim lblBrProekt, lblImeBrProekt As New Label
    Private WithEvents MeniKomint As New ContextMenu
    Dim lblOsnUslProd As New Label
    Private WithEvents lstOsnUslProd As New OpstComboBox(ComboBoxStyle.DropDownList, False, True)

    Dim bBeseKurs As Decimal = 0

    Public Sub New(ByVal LokObj As BazaNaracki, ByVal AktMoznost As String, ByVal PodTipNar As String, ByVal wSifOe As String, ByVal wSifDok As String, ByVal wBrDok As String, ByVal wPovikanOdForm As Form, ByVal NarID_Poteklo As Integer)
        MyBase.New(LokObj, True, AktMoznost)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        CistNov(LokObj, AktMoznost, PodTipNar)

        bOdnadvorSifOe = wSifOe
        bOdnadvorSifDok = wSifDok
        bOdnadvorBrDok = wBrDok
        bOdnadvorNarId = NarID_Poteklo
        bPovikanOdForm = wPovikanOdForm
        ' The load is deferred by 300 ms instead of done here. This lets the form finish showing
        ' and take focus, which SendKeys in the tick needs.
        bTimer = New Timer
        bTimer.Interval = 300
        bTimer.Enabled = True

    End Sub
    Private Sub CistNov(ByVal LokObj As BazaNaracki, ByVal AktMoznost As String, ByVal wPodTipNar As String)

        InitializeComponent()
        ' Runs before the values below are copied into MojNar, so MojNar gets whatever this sets.
        InicParamOdKonfig()

        MojNar = LokObj
        PodTipNar = wPodTipNar
        MojNar.DefDatNarPlusDena = bDefDatNarPlusDena

        ' Mode "K" becomes mask "D", with "K" kept in PakuvOpc. Later code sees "D" as the mask
        ' and must check PakuvOpc to tell the two modes apart.
        If PakuvMaska = "K" Then
            PakuvMaska = "D" : PakuvOpc = "K"
        End If

        ' A list holding one empty entry means no restriction, so the flag is cleared. AndAlso
        ' means the array is only read when the flag is True. In that case it must be assigned, or
        ' UBound fails.
        If RabatOgrLokacIma = True AndAlso UBound(acRabatNeLokac) = 0 AndAlso acRabatNeLokac(0) = "" Then
            RabatOgrLokacIma = False
        End If

        ' Same rule as above: a single empty entry switches the fixed-subgroup check off.
        If PodgSlobFixIma = True AndAlso UBound(acPodgSlobFix) = 0 AndAlso acPodgSlobFix(0) = "" Then
            PodgSlobFixIma = False
        End If

        MojNar.PodigPodrStaNar = PodigPodrStaNar
        MojPodelArtKomUsl.ProcitajKomercUsl()

    End Sub

    Private Sub bTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles bTimer.Tick
        ' Turned off first so the tick runs only once. Otherwise a new order-load attempt would
        ' start every 300 ms.
        bTimer.Enabled = False
        Try
            txtSifra_oe.Text = bOdnadvorSifOe
            txtSifra_nar.Text = bOdnadvorSifDok
            txtBroj_nar.Text = bOdnadvorBrDok
            ' Three Enters, one after each of the org unit, order type and number fields, so the
            ' screen reacts as if the user typed them. The order is loaded this way. SendKeys goes
            ' to the active window, so this form must have focus when the tick fires.
            SendKeys.Send(vbCr + vbCr + vbCr)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Record navigation buttons are always off on this screen.
    ''' </summary>
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function
    ''' <summary>
    ''' The browse button is always off on this screen.
    ''' </summary>
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function
    Protected Overrides Function MozePreviewNavig() As Boolean
        ' Preview navigation is blocked while the line-items grid is active. MatStavki must be
        ' assigned before this is called.
        If MatStavki.bAktiven = True Then Return False
        Return True
    End Function
End Class
