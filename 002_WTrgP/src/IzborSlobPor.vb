''' <summary>
''' Prozorec so slobodna poraka (povekje redovi tekst). So SoIzbor True nudi "vo red" i "ne" i
''' OdbraNatamu kazuva dali korisnikot odbral da prodolzi; bez izbor ima samo "vo red".
''' Enter e "vo red", Esc e "ne".
''' </summary>
Public Class IzborSlobPor
    Inherits System.Windows.Forms.Form

    Private WithEvents KopceDA As New System.Windows.Forms.Button
    Private WithEvents KopceNE As New System.Windows.Forms.Button
    Private txtPoraka As New System.Windows.Forms.TextBox

    ''' <summary>
    ''' This stays False unless KopceDA is clicked. Closing the window leaves it False.
    ''' </summary>
    Private bOdbraNatamu As Boolean = False

    Public Sub New(ByVal Poraka As String, ByVal SoIzbor As Boolean)
        MyBase.New()
        NacrtajEkran(Poraka, SoIzbor)
        Me.KeyPreview = True
    End Sub

    Private Sub NacrtajEkran(ByVal Poraka As String, ByVal SoIzbor As Boolean)
        Dim rm As ResN = ResNasi.ResNorrelorDaj()

        SuspendLayout()

        txtPoraka.Multiline = True
        txtPoraka.ReadOnly = True
        txtPoraka.ScrollBars = ScrollBars.Vertical
        txtPoraka.Text = Poraka
        txtPoraka.Font = New System.Drawing.Font(TekProm.fontTek, 10)
        txtPoraka.Location = New System.Drawing.Point(10, 10)
        txtPoraka.Size = New System.Drawing.Size(420, 160)
        ' The read-only message takes no tab stop, so Tab moves only between the buttons.
        txtPoraka.TabStop = False

        KopceDA.Size = New System.Drawing.Size(80, 24)
        KopceDA.Text = rm.GetStrRob("KopceVORED")
        KopceDA.TabIndex = 0

        KopceNE.Size = New System.Drawing.Size(80, 24)
        KopceNE.Text = rm.GetStrRob("KopceNE")
        KopceNE.TabIndex = 1

        If SoIzbor Then
            KopceDA.Location = New System.Drawing.Point(130, 180)
            KopceNE.Location = New System.Drawing.Point(230, 180)
            Controls.AddRange(New System.Windows.Forms.Control() {txtPoraka, KopceDA, KopceNE})
            Me.CancelButton = KopceNE
        Else
            KopceDA.Location = New System.Drawing.Point(180, 180)
            Controls.AddRange(New System.Windows.Forms.Control() {txtPoraka, KopceDA})
            ' Without a choice, Esc clicks KopceDA, so OdbraNatamu becomes True.
            Me.CancelButton = KopceDA
        End If
        ' Enter clicks KopceDA in both modes.
        Me.AcceptButton = KopceDA

        AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        ClientSize = New System.Drawing.Size(440, 215)
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        ' Focus starts on KopceDA, so Enter works right away.
        ActiveControl = KopceDA

        ResumeLayout(False)
    End Sub

    Private Sub KopceDA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles KopceDA.Click
        bOdbraNatamu = True
        Me.DialogResult = DialogResult.Yes
    End Sub

    Private Sub KopceNE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles KopceNE.Click
        bOdbraNatamu = False
        Me.DialogResult = DialogResult.No
    End Sub

    Public ReadOnly Property OdbraNatamu() As Boolean
        Get
            Return bOdbraNatamu
        End Get
    End Property

End Class
