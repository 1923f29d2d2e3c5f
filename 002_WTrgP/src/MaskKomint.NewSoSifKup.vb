' Opens the form on an outside code: the constructor stores the code and the calling form, and a
' timer later types the code into txtSifra and presses Enter. On dispose, focus goes back to the
' caller.
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports System.Drawing

Partial Public Class MaskKomint
    Inherits MaskOpst


#Region " Standardni deklaracii za Windows Form Designer "
#End Region


    Public Sub New(ByVal LokObj As BazaKomint, ByVal AktMoznost As String, ByVal wSifKup As String, ByVal wPovikanOdForm As Form)
        MyBase.New(LokObj, True, AktMoznost)
        CistNov(LokObj)
        bOdnadvorSifKup = wSifKup
        bPovikanOdForm = wPovikanOdForm

        ' The 300 ms delay lets the form finish opening before the code is entered.
        bTimer = New Timer
        bTimer.Interval = 300
        bTimer.Enabled = True
    End Sub

    Private Sub CistNov(ByVal LokObj As BazaKomint)
        InitializeComponent()
        MoiKomintenti = LokObj
        MoiKomintenti.ImeTugaSifra = True
        If bSlikaKomPodigni = "D" Then MoiKomintenti.DigniSlikaDali = True
        txtSifra = New Kluc("Komint", 6, MoiKomintenti, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

    Private Sub bTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles bTimer.Tick
        ' The timer is disabled first, so the tick runs only once.
        bTimer.Enabled = False 'Edno nacrtuvanje
        Try
            txtSifra.Text = bOdnadvorSifKup
            ' Chr(13) sends an Enter keystroke to the active window; any error is ignored.
            SendKeys.Send(Chr(13))
        Catch ex As Exception
        End Try
    End Sub

    Public Overrides Sub PoDisposeSredi()
        ' The caller is reactivated only when one was passed.
        If bPovikanOdForm IsNot Nothing Then
            bPovikanOdForm.Activate()
        End If
    End Sub

End Class
