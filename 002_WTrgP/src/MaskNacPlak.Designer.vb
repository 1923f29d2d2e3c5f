Partial Class MaskNacPlak
    Inherits MaskOpst

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblSifra As New System.Windows.Forms.Label
    Private lblIme As New System.Windows.Forms.Label
    Private lblFisc_Nacin As New System.Windows.Forms.Label
    Private lblDodFisc_Nac As New System.Windows.Forms.Label
    Private WithEvents txtIme As New StrTextBox(30, "", False, GreskaProv)
    Private WithEvents txtFisc_Nacin As New StrTextBox(1, "HDCNP", True, GreskaProv)
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private WithEvents txtSifra As Kluc

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskNacPlak
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskNacPlak"

    End Sub

End Class
