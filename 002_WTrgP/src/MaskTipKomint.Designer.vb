Partial Class MaskTipKomint

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblSifra As New System.Windows.Forms.Label
    Private lblIme As New System.Windows.Forms.Label
    Private lblAltIme As New System.Windows.Forms.Label
    Private WithEvents txtIme As New StrTextBox(40, "", False, GreskaProv)
    Private WithEvents txtAltIme As New StrTextBox(50, "", True, GreskaProv)
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private WithEvents txtSifra As Kluc

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskKatHier
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskKatHier"

    End Sub

End Class
