Partial Class MsgKraj
    Inherits System.Windows.Forms.Form

    Friend WithEvents KopceNE As System.Windows.Forms.Button
    Friend WithEvents lblPoraka As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents KopceDA As System.Windows.Forms.Button
    Friend WithEvents lblPoraka2 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox

    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MsgKraj))
        Me.KopceDA = New System.Windows.Forms.Button
        Me.KopceNE = New System.Windows.Forms.Button
        Me.lblPoraka = New System.Windows.Forms.Label
        Me.lblPoraka2 = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'KopceDA
        '
        Me.KopceDA.Location = New System.Drawing.Point(74, 88)
        Me.KopceDA.Size = New System.Drawing.Size(80, 24)
        Me.KopceDA.TabIndex = 0
        Me.KopceDA.Text = "KopceDA"
        '
        'KopceNE
        '
        Me.KopceNE.Location = New System.Drawing.Point(194, 88)
        Me.KopceNE.Size = New System.Drawing.Size(80, 24)
        Me.KopceNE.TabIndex = 1
        Me.KopceNE.Text = "KopceNE"
        '
        'lblPoraka
        '
        Me.lblPoraka.Location = New System.Drawing.Point(65, 18)
        Me.lblPoraka.Size = New System.Drawing.Size(250, 16)
        Me.lblPoraka.TabIndex = 2
        '
        'lblPoraka2
        '
        Me.lblPoraka2.Location = New System.Drawing.Point(65, 38)
        Me.lblPoraka2.Size = New System.Drawing.Size(250, 16)
        Me.lblPoraka2.TabIndex = 3
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Bitmap)
        Me.PictureBox1.Location = New System.Drawing.Point(8, 24)
        Me.PictureBox1.Size = New System.Drawing.Size(56, 56)
        Me.PictureBox1.TabIndex = 3
        Me.PictureBox1.TabStop = False
        '
        'MsgKraj
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(314, 128)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.PictureBox1, Me.lblPoraka, Me.lblPoraka2, Me.KopceNE, Me.KopceDA})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)
        If bDefKopce = DaNe.Ne Then
            SendKeys.Send(vbTab)
        End If


    End Sub
End Class
