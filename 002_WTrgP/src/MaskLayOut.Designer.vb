Partial Public Class MaskLayOut

    Private GreskaProv As New ErrorProvider
    Private WithEvents txtIme As New StrTextBox(100, "", False, GreskaProv)  'ime na LayOutot
    Private lblSifra As New System.Windows.Forms.Label
    Private lblIme As New System.Windows.Forms.Label
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private lblParamLayout1 As New System.Windows.Forms.Label
    Private WithEvents txtParamLayout1 As New StrTextBox(1, "", True, Nothing) 'param1 na LayOutot
    Private lblParamLayout2 As New System.Windows.Forms.Label
    Private WithEvents txtParamLayout2 As New StrTextBox(1, "", True, Nothing) 'param2 na LayOutot
    Private WithEvents txtSifra As Kluc

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskLayOut
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskLayOut"

    End Sub

End Class
