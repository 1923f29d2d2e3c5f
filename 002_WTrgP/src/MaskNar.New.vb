' Opens a MaskOpst-based form with values supplied from outside. The constructor prepares the
' order object and settings through CistNov, stores the passed unit code, document code and
' number, then starts a 300 ms timer. When the timer first fires, it puts those values in three
' text boxes and sends three Enter keys, so entry continues once the form is shown.
Partial Public Class MaskNar
    Inherits MaskOpst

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
        bTimer = New Timer
        bTimer.Interval = 300
        ' The timer fires only once, because the tick handler disables it before doing anything
        ' else.
        bTimer.Enabled = True

    End Sub
    Private Sub CistNov(ByVal LokObj As BazaNaracki, ByVal AktMoznost As String, ByVal wPodTipNar As String)

        InitializeComponent()
        InicParamOdKonfig()

        MojNar = LokObj
        PodTipNar = wPodTipNar
        MojNar.DefDatNarPlusDena = bDefDatNarPlusDena

        If PakuvMaska = "K" Then
            ' A configured mask of "K" is handled as mask "D" with option "K".
            PakuvMaska = "D" : PakuvOpc = "K"
        End If

        ' A list holding only one empty entry counts as no restriction, so the flag is cleared.
        If RabatOgrLokacIma = True AndAlso UBound(acRabatNeLokac) = 0 AndAlso acRabatNeLokac(0) = "" Then
            RabatOgrLokacIma = False
        End If

        If PodgSlobFixIma = True AndAlso UBound(acPodgSlobFix) = 0 AndAlso acPodgSlobFix(0) = "" Then
            PodgSlobFixIma = False
        End If

        MojNar.PodigPodrStaNar = PodigPodrStaNar
        MojPodelArtKomUsl.ProcitajKomercUsl()

    End Sub

    Private Sub bTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles bTimer.Tick
        bTimer.Enabled = False
        Try
            txtSifra_oe.Text = bOdnadvorSifOe
            txtSifra_nar.Text = bOdnadvorSifDok
            txtBroj_nar.Text = bOdnadvorBrDok
            ' Any exception while filling the boxes or sending keys is swallowed.
            SendKeys.Send(vbCr + vbCr + vbCr)
        Catch ex As Exception
        End Try
    End Sub
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function
    Protected Overrides Function MozePreviewNavig() As Boolean
        ' Preview navigation is allowed unless MatStavki.bAktiven is True.
        If MatStavki.bAktiven = True Then Return False
        Return True
    End Function
End Class
