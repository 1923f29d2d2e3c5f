Partial Class MaskBanki
    Inherits WTrgP.MaskOpst

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblSifra As New System.Windows.Forms.Label
    Private lblIme As New System.Windows.Forms.Label
    Private lblZiro As New System.Windows.Forms.Label
    Private lblZabel As New System.Windows.Forms.Label
    Private lblDBr As New System.Windows.Forms.Label
    Private WithEvents txtIme As New StrTextBox(30, "", False, GreskaProv)
    Private WithEvents txtZiro As New StrTextBox(20, "", True, GreskaProv)
    Private WithEvents txtZabel As New StrTextBox(30, "", True, GreskaProv)
    Private WithEvents txtDBr As New StrTextBox(13, "", True, GreskaProv)
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private WithEvents txtSifra As WTrgP.Kluc

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskArt
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskArt"

    End Sub

End Class
