Partial Class frmAbout
    Inherits System.Windows.Forms.Form

    Private WithEvents Ok As New System.Windows.Forms.Button
    Friend WithEvents iLogo As System.Windows.Forms.PictureBox
    Private lblIme As New System.Windows.Forms.Label
    Private lblVerzija As New System.Windows.Forms.Label
    Private lblBuild As New System.Windows.Forms.Label
    Private lblDatum As New System.Windows.Forms.Label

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
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmAbout))
        Me.iLogo = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'iLogo
        '
        Me.iLogo.Image = CType(resources.GetObject("iLogo.Image"), System.Drawing.Bitmap)
        Me.iLogo.Location = New System.Drawing.Point(8, 8)
        Me.iLogo.Name = "iLogo"
        Me.iLogo.Size = New System.Drawing.Size(120, 40)
        Me.iLogo.TabIndex = 0
        Me.iLogo.TabStop = False
        '
        'frmAbout
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(292, 333)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.iLogo})
        Me.Name = "frmAbout"
        Me.Text = "frmAbout"
        Me.ResumeLayout(False)

    End Sub

End Class
