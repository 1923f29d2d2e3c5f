Partial Class MaskDrugoX

    Private GreskaProv As New ErrorProvider

    Private WithEvents txtIme As StrTextBox = New StrTextBox(30, "", False, GreskaProv)

    Private lblSifra As Label = New Label
    Private lblIme As Label = New Label

    Private lblSirina As Label = New Label
    Private lblVisina As Label = New Label
    Private LblTezina As Label = New Label
    Private lblKarakt As Label = New Label
    Private lblDodOzn2 As Label = New Label
    Private lblPoraka As Label = New Label
    Private lblCenaParam As Label = New Label
    Private lblCenaParam2 As Label = New Label

    Private grboxOsn As GroupBox = New GroupBox

    Private WithEvents txtSirina As NumTextBox = New NumTextBox
    Private WithEvents txtVisina As NumTextBox = New NumTextBox
    Private WithEvents txtTezina As NumTextBox = New NumTextBox
    Private WithEvents txtDodOzn2 As OpstTextBox = New OpstTextBox
    Private WithEvents txtPoraka As OpstTextBox = New OpstTextBox
    Private WithEvents txtCenaParam As NumTextBox = New NumTextBox
    Private WithEvents txtCenaParam2 As NumTextBox = New NumTextBox

    Private lblFormulaP As Label = New Label
    Private WithEvents txtFormulaP As OpstTextBox = New OpstTextBox

    Private WithEvents lstKarakt As OpstChkListBox = New OpstChkListBox

    Private lblKompr As Label = New Label

    Private WithEvents txtKompr As StrTextBox = New StrTextBox(1, "DN", True, Nothing)

    Private WithEvents txtSifra As Kluc

    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not (components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskDrugoX"

    End Sub

End Class
