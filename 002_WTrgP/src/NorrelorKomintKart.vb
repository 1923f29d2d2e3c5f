' Shows a borderless form at a fixed position with a txtSifKom box prefilled from the constructor
' argument; callers read its trimmed text through SifraKupKart. NacrtajEkran hides cmdKraj and
' cmdPrikazi and turns off EscapeZatvoriForma, and Escape in txtSifKom raises pressESC for the
' owner to handle. A second field, txtSif, is placed four steps lower, and moving focus into it
' closes the form. DrugoLoad then sets position, size and colour after the base layout has run.
Option Strict Off
Option Explicit On

Public Class NorrelorKomintKart

    Public Event pressESC()
    Private bSifKupKartFilt As String
    Public Sub New(ByVal AktMoznost As String, ByVal wSifKupKartFilt As String)
        MyBase.New("", AktMoznost)
        'Иницијализација на компонентата
        Me.InitializeComponent()

        'Вистинска инициализација

        bSifKupKartFilt = wSifKupKartFilt

    End Sub
    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function
    Protected Overrides Sub NacrtajEkran()
        Me.EscapeZatvoriForma = False
        Me.cmdKraj.Hide()
        Me.cmdPrikazi.Hide()
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
        Me.GreskaProv.ContainerControl = Me
        Me.OpstiPodatociForma("", 50, TekProm.fontTekNum, 9, 200)

        Me.SetFontSizeTxtLbl(12, 12)

        Me.NovContainer(Me.pnlLev)
        Me.NovBezGroup()
        Me.NadoluTekMe(0.3)

        Me.DodPoleOpisMe("m-komint", 7, Me.lblSifKom, Me.txtSifKom, Me.lblImeKom, 20)
        Me.NadoluTekMe(4)

        Me.DodPoleMe("m-komint", 7, Me.lblIme, Me.txtSif)

        Me.txtSifKom.Font = New Font(TekProm.fontTek, 15)
        Me.lblImeKom.Font = New Font(TekProm.fontTek, 15)
        Me.ZavrsiNovBezGroup()

        Me.NovContainer(Me.pnlDesen)
        Me.DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.StartPosition = FormStartPosition.Manual
        Me.Location = New Point(150, 150)
        Me.pnlLev.BackColor = Color.FromArgb(245, 245, 220)
        ' Height and width are set after layout, so these values replace the size that layout
        ' produced.
        Me.Height = 115
        Me.Width = 600
        Me.ActiveControl = Me.txtSifKom
        Me.pnlLev.AutoScroll = False
        Me.txtSifKom.Text = Konv.ObjVoStr(bSifKupKartFilt)
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 550
    End Function

    Public ReadOnly Property SifraKupKart() As String
        Get
            Return Me.txtSifKom.Text.Trim
        End Get
    End Property


    Private Sub txtSif_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSif.Enter
        Me.Close()
    End Sub

    Private Sub txtSifKom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSifKom.KeyDown
        If e.KeyCode = Keys.Escape Then
            RaiseEvent pressESC()
            ' Marking the key handled keeps the text box from processing Escape any further.
            e.Handled = True
            Exit Sub
        End If
    End Sub

End Class
