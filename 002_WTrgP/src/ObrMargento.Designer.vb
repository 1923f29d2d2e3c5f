Partial Class ObrMargento
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
    Friend WithEvents lblStorno As System.Windows.Forms.Label
    Friend WithEvents lblIskoristi As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents txtStorno As System.Windows.Forms.TextBox
    Friend WithEvents lblSoberi As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents txtSoberi As System.Windows.Forms.TextBox
    Friend WithEvents txtIskoristi As System.Windows.Forms.TextBox
    Friend WithEvents btnIskoristi As System.Windows.Forms.Button
    Friend WithEvents btnStorno As System.Windows.Forms.Button
    Friend WithEvents btnSobiraj As System.Windows.Forms.Button
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.txtSoberi = New System.Windows.Forms.TextBox
        Me.btnSobiraj = New System.Windows.Forms.Button
        Me.btnStorno = New System.Windows.Forms.Button
        Me.btnIskoristi = New System.Windows.Forms.Button
        Me.lblSoberi = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.lblStorno = New System.Windows.Forms.Label
        Me.txtStorno = New System.Windows.Forms.TextBox
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.lblIskoristi = New System.Windows.Forms.Label
        Me.txtIskoristi = New System.Windows.Forms.TextBox
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtSoberi
        '
        Me.txtSoberi.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtSoberi.Location = New System.Drawing.Point(168, 24)
        Me.txtSoberi.Name = "txtSoberi"
        Me.txtSoberi.ReadOnly = True
        Me.txtSoberi.Size = New System.Drawing.Size(256, 30)
        Me.txtSoberi.TabIndex = 0
        Me.txtSoberi.Text = ""
        '
        'btnSobiraj
        '
        Me.btnSobiraj.Location = New System.Drawing.Point(344, 72)
        Me.btnSobiraj.Name = "btnSobiraj"
        Me.btnSobiraj.Size = New System.Drawing.Size(75, 40)
        Me.btnSobiraj.TabIndex = 1
        Me.btnSobiraj.Text = "Button1"
        '
        'btnStorno
        '
        Me.btnStorno.Location = New System.Drawing.Point(344, 64)
        Me.btnStorno.Name = "btnStorno"
        Me.btnStorno.Size = New System.Drawing.Size(75, 40)
        Me.btnStorno.TabIndex = 2
        Me.btnStorno.Text = "Button2"
        '
        'btnIskoristi
        '
        Me.btnIskoristi.Location = New System.Drawing.Point(344, 72)
        Me.btnIskoristi.Name = "btnIskoristi"
        Me.btnIskoristi.Size = New System.Drawing.Size(75, 40)
        Me.btnIskoristi.TabIndex = 3
        Me.btnIskoristi.Text = "Button3"
        '
        'lblSoberi
        '
        Me.lblSoberi.Location = New System.Drawing.Point(16, 32)
        Me.lblSoberi.Name = "lblSoberi"
        Me.lblSoberi.Size = New System.Drawing.Size(144, 16)
        Me.lblSoberi.TabIndex = 4
        Me.lblSoberi.Text = "Label1"
        Me.lblSoberi.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblSoberi, Me.txtSoberi, Me.btnSobiraj})
        Me.GroupBox1.Location = New System.Drawing.Point(32, 24)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(432, 120)
        Me.GroupBox1.TabIndex = 5
        Me.GroupBox1.TabStop = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnIskoristi, Me.txtIskoristi, Me.lblIskoristi})
        Me.GroupBox2.Location = New System.Drawing.Point(32, 152)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(432, 120)
        Me.GroupBox2.TabIndex = 6
        Me.GroupBox2.TabStop = False
        '
        'lblStorno
        '
        Me.lblStorno.Location = New System.Drawing.Point(16, 24)
        Me.lblStorno.Name = "lblStorno"
        Me.lblStorno.Size = New System.Drawing.Size(144, 16)
        Me.lblStorno.TabIndex = 5
        Me.lblStorno.Text = "Label1"
        Me.lblStorno.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtStorno
        '
        Me.txtStorno.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtStorno.Location = New System.Drawing.Point(168, 16)
        Me.txtStorno.Name = "txtStorno"
        Me.txtStorno.Size = New System.Drawing.Size(256, 30)
        Me.txtStorno.TabIndex = 4
        Me.txtStorno.Text = ""
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnStorno, Me.txtStorno, Me.lblStorno})
        Me.GroupBox3.Location = New System.Drawing.Point(32, 288)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(432, 112)
        Me.GroupBox3.TabIndex = 7
        Me.GroupBox3.TabStop = False
        '
        'lblIskoristi
        '
        Me.lblIskoristi.Location = New System.Drawing.Point(16, 32)
        Me.lblIskoristi.Name = "lblIskoristi"
        Me.lblIskoristi.Size = New System.Drawing.Size(144, 16)
        Me.lblIskoristi.TabIndex = 6
        Me.lblIskoristi.Text = "Label1"
        Me.lblIskoristi.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtIskoristi
        '
        Me.txtIskoristi.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtIskoristi.Location = New System.Drawing.Point(168, 24)
        Me.txtIskoristi.Name = "txtIskoristi"
        Me.txtIskoristi.Size = New System.Drawing.Size(256, 30)
        Me.txtIskoristi.TabIndex = 5
        Me.txtIskoristi.Text = ""
        '
        'ObrMargento
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(504, 426)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.GroupBox3, Me.GroupBox2, Me.GroupBox1})
        Me.MaximizeBox = False
        Me.Name = "ObrMargento"
        Me.Text = "Margento"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
