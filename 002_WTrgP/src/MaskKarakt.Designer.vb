Partial Class MaskKarakt
    Inherits WTrgP.MaskOpst

    Private WithEvents txtSifra As WTrgP.Kluc

    Private GreskaProv As System.Windows.Forms.ErrorProvider = New System.Windows.Forms.ErrorProvider

    Private WithEvents txtIme As WTrgP.StrTextBox = New WTrgP.StrTextBox(30, "", False, GreskaProv)
    Private lblSifra As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private lblIme As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private grboxOsn As System.Windows.Forms.GroupBox = New System.Windows.Forms.GroupBox
    Private lblSkrOzn As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private WithEvents txtSkrOzn As WTrgP.OpstTextBox = New WTrgP.OpstTextBox
    Private lblMaxDec As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private WithEvents txtMaxDec As WTrgP.NumTextBox = New WTrgP.NumTextBox(True)
    Private lblDefVredn As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Private WithEvents txtDefVredn As WTrgP.NumTextBox = New WTrgP.NumTextBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskKarakt
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 465)
        Me.Name = "MaskKarakt"

    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
