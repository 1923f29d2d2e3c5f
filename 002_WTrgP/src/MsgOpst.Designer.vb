Partial Class MsgOpst
    Inherits System.Windows.Forms.Form

    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents KopceDA As System.Windows.Forms.Button
    Friend WithEvents txtPoraka As System.Windows.Forms.TextBox

    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MsgKraj))
        MyBase.Font = New Font(fontTekNum, 9)
        Me.KopceDA = New System.Windows.Forms.Button
        Me.txtPoraka = New System.Windows.Forms.TextBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'KopceDA
        '
        Me.KopceDA.Location = New System.Drawing.Point(74, 88)
        Me.KopceDA.Size = New System.Drawing.Size(80, 24)
        Me.KopceDA.TabIndex = 0
        '
        'txtPoraka
        '
        Me.txtPoraka.Location = New System.Drawing.Point(65, 18)
        Me.txtPoraka.Size = New System.Drawing.Size(200, 50)
        Me.txtPoraka.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtPoraka.ReadOnly = True
        Me.txtPoraka.TabStop = False
        Me.txtPoraka.Multiline = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Bitmap)
        Me.PictureBox1.Location = New System.Drawing.Point(8, 24)
        Me.PictureBox1.Size = New System.Drawing.Size(56, 56)
        Me.PictureBox1.TabIndex = 3
        Me.PictureBox1.TabStop = False
        '
        'MsgOpst
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(294, 128)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.PictureBox1, Me.txtPoraka, Me.KopceDA})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)
        SendKeys.Send(vbTab)
    End Sub

End Class
