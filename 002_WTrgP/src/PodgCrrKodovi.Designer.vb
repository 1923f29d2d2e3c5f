#If Almahahaha Then
#Else
#End If

Partial Class PodgCrrKodovi

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblTip As New System.Windows.Forms.Label
    Private WithEvents txtTip As New StrTextBox(10, "", True, GreskaProv)
    Private lblNivo As New System.Windows.Forms.Label
    Private WithEvents txtNivo As New StrTextBox(10, "", True, GreskaProv)
    Private grboxOsn As New System.Windows.Forms.GroupBox

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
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
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = ""

    End Sub

End Class

#If Almahahaha Then
#Else
#End If
