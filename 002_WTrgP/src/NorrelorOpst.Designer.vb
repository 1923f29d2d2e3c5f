Partial Class NorrelorOpst
    Inherits EkranOpst

    Private WithEvents txtMaf As New System.Windows.Forms.Label
    Protected WithEvents cmdPrikazi As New System.Windows.Forms.Button
    Protected WithEvents cmdKraj As New System.Windows.Forms.Button
    Protected WithEvents cmdDodatni As New System.Windows.Forms.Button

    'Form overrides dispose to clean up the component list.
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'NorrelorOpst
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(776, 413)
        Me.Name = ""
        Me.Text = ""

    End Sub

End Class
