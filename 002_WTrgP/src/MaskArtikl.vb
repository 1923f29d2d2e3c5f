' Opens the article form on a code passed in from outside: a 300 ms one-shot timer writes that
' code into the key field and sends Enter, and disposal reactivates the calling form.
Imports WTrg_ObjModel
Imports WTrg_BO_Zaliha

Partial Public Class MaskArt
    Inherits MaskOpst


    Public Sub New(ByVal LokObj As BazaArtikl, ByVal AktMoznost As String, ByVal wSifArt As String, ByVal wPovikanOdForm As Form)
        MyBase.New(LokObj, True, AktMoznost)
        CistNov(LokObj)
        bOdnadvorSifArt = wSifArt
        bPovikanOdForm = wPovikanOdForm
        bTimer = New Timer
        bTimer.Interval = 300
        bTimer.Enabled = True
    End Sub

    Private Sub CistNov(ByVal LokObj As BazaArtikl)
        InitializeComponent()
        InicParamOdKonfig()

        MojArtikl = LokObj
        ' Only the value "D" switches this on; any other value leaves the object's setting as it
        ' was.
        If bTrebaBarKodPakuv = "D" Then MojArtikl.TrebaBarKodPakuv = True
        MojArtikl.ImeTugaSifra = True

        MojArtikl.DigniSlikaDali = True

        txtSifra = New Kluc("KatArt", TekParam.ArtSir, MojArtikl, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

    Private Sub bTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles bTimer.Tick
        ' Disabled first so the code is entered only once.
        bTimer.Enabled = False
        Try
            txtSifra.Text = bOdnadvorSifArt
            SendKeys.Send(Chr(13))
        Catch ex As Exception
        End Try
    End Sub


    Public Overrides Sub PoDisposeSredi()
        If bPovikanOdForm IsNot Nothing Then bPovikanOdForm.Activate()
    End Sub

End Class
