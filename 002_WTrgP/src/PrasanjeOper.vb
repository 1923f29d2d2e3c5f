#Region "(SkriptaPrevod)"
' FAJL   : PrasanjeOper.vb
' JAZIK  : VB.NET (Visual-Basic)
' OPIS   : Dijalog za prasanje za vnesen oper
#End Region
#Region "Imports"
Imports WTrgP.ResNasi
Imports System.ComponentModel
Imports System.Resources
#End Region
Partial Public Class NorrelorOper
    Inherits Form

    Private bDefKopce As WTrgP.DaNe
    Private bMozeEsc As Boolean
    ''' <summary>
    ''' Width and height in pixels given to both text boxes by NacrtajPrasanja; they are set in the
    ''' constructor before NacrtajEkran runs, because drawing reads them.
    ''' </summary>
    Private bSirinaPole As Integer
    Private bSirinaPoleChk As Integer
    Private bVisinaPole As Integer
    ''' <summary>
    ''' Attempt ceiling and current count compared by PremnoguObidi; with a ceiling of 5, the check
    ''' stays False at a count of 5 and turns True at 6.
    ''' </summary>
    Private bMaxObidi As Integer
    Private bTekObidi As Integer
    ''' <summary>
    ''' Result exposed through KorValidiran: ProvValidiran sets it and KopceNE_Click clears it, and
    ''' it stays False from the constructor if the form closes any other way.
    ''' </summary>
    Private bValidiran As Boolean
    ''' <summary>
    ''' Raised only by the cancel button; once True, BiloSto_Enter returns at once, so a focus
    ''' change cannot validate a cancelled dialog.
    ''' </summary>
    Private bGotovo As Boolean
    ''' <summary>
    ''' Trimmed user name and password, filled by the Validated handlers of the two text boxes and
    ''' read back through LoginImeSega and PasswordSega.
    ''' </summary>
    Private bImeNaUserot As String
    Private bPasswordot As String
    ''' <summary>
    ''' default konstruktor
    ''' </summary>
    Public Sub New()
        MyBase.New()
        bDefKopce = WTrgP.DaNe.Da
        ' The buttons, labels and text boxes are created here because NacrtajEkran only positions
        ' and adds them; it creates PictureBox1 itself.
        Me.KopceDA = New System.Windows.Forms.Button()
        Me.KopceNE = New System.Windows.Forms.Button()
        Me.lblPoraka1 = New System.Windows.Forms.Label()
        Me.lblPoraka2 = New System.Windows.Forms.Label()
        Me.txtIzbor1 = New WTrgP.OpstTextBox()
        Me.txtIzbor2 = New WTrgP.OpstTextBox()
        Me.bMozeEsc = True
        Me.bSirinaPole = 130
        Me.bSirinaPoleChk = 210
        Me.bVisinaPole = 16
        Me.bMaxObidi = 5
        Me.bTekObidi = 0
        Me.bValidiran = False
        Me.bGotovo = False
        Me.bImeNaUserot = ""
        Me.bPasswordot = ""
        Me.NacrtajEkran()
        ' for Excape key
        Me.CancelButton = KopceNE
        ' KeyPreview lets the form's KeyPress and KeyUp handlers see keys before the focused
        ' control does, so Enter and the arrow keys can move focus between fields.
        Me.KeyPreview = True
    End Sub
    Public ReadOnly Property KorValidiran() As Boolean
        Get
            Return bValidiran
        End Get
    End Property
    Private Function ProvValidiran() As Boolean
        ' Sets the flag and returns True, so in the OrElse checks that call it the form closes
        ' without PremnoguObidi being evaluated.
        bValidiran = True
        Return bValidiran
    End Function
    Private Function PremnoguObidi() As Boolean
        If bTekObidi > bMaxObidi Then
            Return True
        End If
        Return False
    End Function
    Private Sub NacrtajEkran()
        ' Two resource sources: resMsg, typed on MsgKraj, supplies the picture and the form icon,
        ' and resNorrelor supplies the localized texts.
        Dim resMsg As New ResourceManager(GetType(MsgKraj))
        Dim resNorrelor As ResourceManager
        resNorrelor = ResNorrelorDaj()
        ' OffY is the top edge of the button row and ExtraY the client height; both go ByRef so
        ' NacrtajPrasanja may change them before the buttons and form size use them.
        Dim OffY As Integer = 88
        Dim ExtraY As Integer = 128
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.SuspendLayout()
        NacrtajPrasanja(resNorrelor, OffY, ExtraY)
        '
        'KopceDA
        '
        Me.KopceDA.Location = New System.Drawing.Point(74, OffY)
        Me.KopceDA.Size = New System.Drawing.Size(80, 24)
        ' TabIndex 100 and 101 put the buttons after the text boxes (1 and 2), so Enter-as-Tab
        ' moves from the password box to the OK button.
        Me.KopceDA.TabIndex = 100
        Me.KopceDA.Text = resNorrelor.GetString("KopceVORED")
        '
        'KopceNE
        '
        Me.KopceNE.Location = New System.Drawing.Point(194, OffY)
        Me.KopceNE.Size = New System.Drawing.Size(80, 24)
        Me.KopceNE.TabIndex = 101
        Me.KopceNE.Text = resNorrelor.GetString("KopceIZLEZ")
        Me.CausesValidation = False
        Me.PictureBox1.Image = CType(resMsg.GetObject("PictureBox1.Image"), System.Drawing.Bitmap)
        Me.PictureBox1.Location = New System.Drawing.Point(8, 24)
        Me.PictureBox1.Size = New System.Drawing.Size(56, 56)
        Me.PictureBox1.TabStop = False
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        ' Width 294 fits the text-box column, which starts at x 160 and is 130 wide (ending at
        ' 290); the height comes from ExtraY.
        Me.ClientSize = New System.Drawing.Size(294, ExtraY)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resMsg.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = resNorrelor.GetString("najava-korisnik")
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.PictureBox1, Me.KopceDA, Me.KopceNE, Me.lblPoraka1, Me.txtIzbor1, Me.lblPoraka2, Me.txtIzbor2})
        ' Layout was suspended before any control was configured and resumes only after all are
        ' added, so no layout pass runs halfway.
        Me.ResumeLayout(False)
    End Sub
    Private Sub NacrtajPrasanja(ByVal resNorrelor As System.Resources.ResourceManager, ByRef OffY As Integer, ByRef ExtraY As Integer)
        ' One font instance is shared by both labels and both text boxes.
        Dim FntTek As System.Drawing.Font = New System.Drawing.Font(TekProm.fontTekNum, 10.0!)

        '
        'lblPoraka1
        '
        Me.lblPoraka1.Location = New System.Drawing.Point(65, 18)
        Me.lblPoraka1.Size = New System.Drawing.Size(75, 16)
        Me.lblPoraka1.Font = FntTek
        Me.lblPoraka1.Text = resNorrelor.GetString("korisnik")
        '
        'txtIzbor1
        '
        Me.txtIzbor1.Location = New System.Drawing.Point(160, 18)
        Me.txtIzbor1.Size = New System.Drawing.Size(bSirinaPole, bVisinaPole)
        Me.txtIzbor1.TabIndex = 1
        Me.txtIzbor1.Font = FntTek
        Me.txtIzbor1.Text = ""
        '
        'lblPoraka2
        '
        Me.lblPoraka2.Location = New System.Drawing.Point(65, 48)
        Me.lblPoraka2.Size = New System.Drawing.Size(75, 16)
        Me.lblPoraka2.Font = FntTek
        Me.lblPoraka2.Text = resNorrelor.GetString("lozinka")
        '
        'txtIzbor2
        '
        Me.txtIzbor2.Location = New System.Drawing.Point(160, 48)
        Me.txtIzbor2.Size = New System.Drawing.Size(bSirinaPole, bVisinaPole)
        Me.txtIzbor2.TabIndex = 2
        Me.txtIzbor2.Font = FntTek
        ' Chr(42) is the asterisk, so typed password characters are masked.
        Me.txtIzbor2.PasswordChar = Chr(42)
        Me.txtIzbor2.Text = ""
    End Sub
    Private Sub txtIzbor2_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtIzbor2.Validated
        ' The trimmed text is stored on each validation, so an empty box also overwrites an
        ' earlier password with an empty string.
        bPasswordot = txtIzbor2.Text.Trim
        If bPasswordot = "" Then
            Exit Sub
        End If
    End Sub
    Private Sub KopceDA_Click(ByVal sender As Object, ByVal e As EventArgs) Handles KopceDA.Click
        ' Because ProvValidiran sets and returns True, clicking OK marks the entry validated and
        ' closes the dialog.
        If ProvValidiran() OrElse PremnoguObidi() Then Me.Close()
    End Sub
    Private Sub KopceNE_Click(ByVal sender As Object, ByVal e As EventArgs) Handles KopceNE.Click
        'default (vo slucaj da ostane neisprasano)
        bValidiran = False
        ' With bGotovo raised, any later BiloSto_Enter call returns early, keeping bValidiran
        ' False.
        bGotovo = True
        Me.Close()
    End Sub
    Private Sub Preview_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles MyBase.KeyPress
        ' Enter is turned into Tab and marked handled, so pressing Enter advances focus; from the
        ' password box it lands on OK and fires BiloSto_Enter.
        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Return) Then
            SendKeys.Send(vbTab)
            e.Handled = True
        End If
    End Sub
    Private Sub Preview_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyUp
        Dim bProverka As Boolean = False
        Try
            If Me.ActiveControl Is Nothing Then Exit Sub
            Dim sImeTip As String = Me.ActiveControl.GetType.Name
            ' Arrow navigation applies only when the focused control's runtime type name is
            ' exactly TextBox or OpstTextBox; derived types with other names are not matched.
            If sImeTip = "TextBox" OrElse sImeTip = "OpstTextBox" Then bProverka = True
            If bProverka Then
                If e.KeyCode = Keys.Down Then
                    SendKeys.Send(vbTab)
                ElseIf e.KeyCode = Keys.Up Then
                    ' In SendKeys notation "+" means Shift, so this sends Shift+Tab and moves
                    ' focus backward.
                    SendKeys.Send("+" & vbTab)
                End If
            End If

        Catch ex As Exception
            ' Any exception is shown to the user and swallowed, so a failed key send does not end
            ' the dialog.
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
        End Try
    End Sub


    Private Sub txtIzbor1_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtIzbor1.Validated
        bImeNaUserot = txtIzbor1.Text.Trim
    End Sub

    Private Sub KorNajavi_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Activate()
    End Sub

    ''' <summary>
    ''' Fires when focus enters OK or either text box: if not cancelled and the password box holds
    ''' non-blank text, the entry is validated and the form closes, so typing a password and
    ''' pressing Enter closes the dialog without a click.
    ''' </summary>
    Private Sub BiloSto_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles KopceDA.Enter, txtIzbor1.Enter, txtIzbor2.Enter
        If bGotovo = True Then Exit Sub
        'samo ako ima nesto vo tekstot
        If txtIzbor2.Text.Trim = "" Then Exit Sub
        If ProvValidiran() OrElse PremnoguObidi() Then Me.Close()
    End Sub
    Public ReadOnly Property LoginImeSega() As String
        Get
            Return bImeNaUserot
        End Get
    End Property
    Public ReadOnly Property PasswordSega() As String
        Get
            Return bPasswordot
        End Get
    End Property
End Class
Partial Public Class NorrelorOpcAmb
    Inherits NorrelorOpst

    ''' <summary>
    ''' Preset choice from the constructor; DrugoLoad turns it into the initially focused radio
    ''' button.
    ''' </summary>
    Private bDefKakoPotvrda As OpciiPotvrdaAmbalaza
    Public Enum OpciiPotvrdaAmbalaza
        CelosnoZameneta = 0
        NemaAmbalaza = 1
        VnesiNanovo = 2
        IspravkaVneseno = 3
        PotvrdiVneseno = 4
    End Enum
    Public Sub New(ByVal AktMoznost As String, ByVal KakoPotvrda As OpciiPotvrdaAmbalaza)
        ' The base gets an empty first argument plus AktMoznost, and the preset is stored before
        ' InitializeComponent runs.
        MyBase.New("", AktMoznost)
        bDefKakoPotvrda = KakoPotvrda
        InitializeComponent()
    End Sub
    Protected Overrides Function ImeIzvestaj() As String
        Return "Ambala`a"
    End Function
    ''' <summary>
    ''' Builds the form through base helpers in order: left container, a spacer block, a radio group
    ''' with the five options in enum order, another empty block, then the right container; each New
    ''' call is closed by its matching Zavrsi call before the next opens.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        Me.OpstiPodatociForma("", 250, TekProm.fontTekNum, 9, 880)
        Me.SetirajParamForma(TekProm.TipoviMaski.Mala)
        Me.NovContainer(pnlLev)

        Me.NovBezGroup()
        Me.NadoluTekMe(0.1!)
        Me.ZavrsiNovBezGroup()
        Me.NovGroupRadio(grboxOpt, Me, "prazen")
        Me.DodPoleRadio("cel-zam-amb", optCelosno)
        Me.DodPoleRadio("nema-amb", optNema)
        Me.DodPoleRadio("vnesi-nanovo", optVnesiNanovo)
        Me.DodPoleRadio("ispravka-vneseno", optIspravkaVneseno)
        Me.DodPoleRadio("potvrdi-vnesena-amb", optPotvrdiVneseno)
        Me.ZavrsiGroupRadio(190)
        Me.NovBezGroup()
        Me.ZavrsiNovBezGroup()

        Me.NovContainer(pnlDesen)
        Me.DefContainer()

    End Sub
    Protected Overrides Sub DrugoLoad()
        ' The group is fixed at 300 wide and every option gets 30 less (270), so the labels stay
        ' inside the group border.
        grboxOpt.Width = 300
        optCelosno.Width = grboxOpt.Width - 30
        optNema.Width = grboxOpt.Width - 30
        optVnesiNanovo.Width = grboxOpt.Width - 30
        optIspravkaVneseno.Width = grboxOpt.Width - 30
        optPotvrdiVneseno.Width = grboxOpt.Width - 30
        ' Only IspravkaVneseno and VnesiNanovo get their own option focused; every other preset,
        ' including NemaAmbalaza and PotvrdiVneseno, focuses optCelosno.
        If bDefKakoPotvrda = OpciiPotvrdaAmbalaza.IspravkaVneseno Then
            Me.ActiveControl = optIspravkaVneseno
        ElseIf bDefKakoPotvrda = OpciiPotvrdaAmbalaza.VnesiNanovo Then
            Me.ActiveControl = optVnesiNanovo
        Else
            Me.ActiveControl = optCelosno
        End If
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 280
    End Function
    Public ReadOnly Property AkcijaPotv() As OpciiPotvrdaAmbalaza
        Get
            ' Options are tested in enum order and the first checked one wins.
            If optCelosno.Checked Then
                Return OpciiPotvrdaAmbalaza.CelosnoZameneta
            ElseIf optNema.Checked Then
                Return OpciiPotvrdaAmbalaza.NemaAmbalaza
            ElseIf optVnesiNanovo.Checked Then
                Return OpciiPotvrdaAmbalaza.VnesiNanovo
            ElseIf optIspravkaVneseno.Checked Then
                Return OpciiPotvrdaAmbalaza.IspravkaVneseno
            ElseIf optPotvrdiVneseno.Checked Then
                Return OpciiPotvrdaAmbalaza.PotvrdiVneseno
            End If
            ' With nothing checked, Nothing converts to the enum's zero value, so the caller gets
            ' CelosnoZameneta.
            Return Nothing
        End Get
    End Property

End Class
