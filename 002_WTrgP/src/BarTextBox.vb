''' <summary>
''' Text box that captures scanner keystrokes. Ctrl+B, or '#' typed into an empty box, starts
''' capture, and letters and digits are then collected without appearing. Enter puts the collected
''' text into the box and sends Enter again. PocnaBarKod shows whether capture is on, and leaving
''' the box ends it.
''' </summary>
Public Class BarTextBox
    Inherits OpstTextBox

    Public Sub New()
        MyBase.New()
        bPocnaBarKod = False
    End Sub

    Private bPocnaBarKod As Boolean
    Public ReadOnly Property PocnaBarKod() As Boolean
        Get
            Return bPocnaBarKod
        End Get
    End Property

    Private pAkumBar As String
    Private Sub BarTextBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.B AndAlso e.Control Then
            pAkumBar = ""
            bPocnaBarKod = True
            e.Handled = True
        End If
    End Sub

    Private Sub BarTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        Dim keyC As Char = e.KeyChar
        If keyC = "#"c Then
            Dim DosegaVnes As String = Me.Text.Trim

            ' '#' starts capture only when the box is blank or holds just "#"; elsewhere it is
            ' typed normally.
            If DosegaVnes = "" OrElse DosegaVnes = "#" Then
                pAkumBar = ""
                bPocnaBarKod = True
                e.Handled = True
                Exit Sub
            End If
        End If

        If Char.IsLetterOrDigit(keyC) Then Me.ImaPromena = True
        If Not bPocnaBarKod Then Exit Sub

        If Char.IsLetterOrDigit(keyC) Then
            pAkumBar &= keyC
            e.Handled = True
        ElseIf keyC = ControlChars.Cr Then
            bPocnaBarKod = False
            e.Handled = True
            Me.Text = pAkumBar
            Me.ImaPromena = True
            If Me.Text <> "" Then
                ' Enter is sent again only for a non-empty code, so the form's usual Enter
                ' handling sees a finished code.
                System.Windows.Forms.SendKeys.Send(ControlChars.Cr)
            End If
        End If

    End Sub

    Private Sub BarTextBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Validating
        bPocnaBarKod = False
    End Sub
End Class
