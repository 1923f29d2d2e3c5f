''' <summary>
'''Štampa na ekran
''' </summary>
Public Class NorrelorOpst

    ''' <summary>
    ''' Builds the screen with the narrow layout and the txtMaf focus step enabled, because
    ''' bPocniRasireno and bUblProblSP keep their False defaults. The table code is only stored
    ''' here. ImeIzvestaj reads it later, during Load.
    ''' </summary>
    Public Sub New(ByVal KodTabela As String, ByVal AktMoznost As String)
        MyBase.New(AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        DrugoInic(KodTabela)


    End Sub
    ''' <summary>
    ''' Same as the first constructor, but it sets bPocniRasireno before Load runs. That flag
    ''' decides the first width chosen in StesniRasiriForma and whether Load calls ForsirajNajlevo.
    ''' </summary>
    Public Sub New(ByVal KodTabela As String, ByVal AktMoznost As String, ByVal PocniRasireno As Boolean)
        MyBase.New(AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        bPocniRasireno = PocniRasireno

        DrugoInic(KodTabela)


    End Sub
    ''' <summary>
    ''' Also sets bUblProblSP. When it is True, Load neither adds txtMaf nor gives it focus,
    ''' whatever TekParam holds.
    ''' </summary>
    Public Sub New(ByVal KodTabela As String, ByVal AktMoznost As String, ByVal PocniRasireno As Boolean, ByVal wUblaziProblSP As Boolean)
        MyBase.New(AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        bPocniRasireno = PocniRasireno
        bUblProblSP = wUblaziProblSP

        DrugoInic(KodTabela)


    End Sub

    ''' <summary>
    ''' The default title is the table name looked up from the code that DrugoInic stored.
    ''' PrikaziCistoNaslov puts a leading space in front of it.
    ''' </summary>
    Protected Overridable Function ImeIzvestaj() As String
        'Metoda za definicja izvestaja-override bez params (glavna konstruktor)
        Return Tabeli.KodVoImeTabela(KodTekTabela)
    End Function
    ''' <summary>
    ''' Hook called late in Load, after layout, location and KeyPreview are set. It runs before
    ''' txtMaf, DodeliHandleri and the automatic display.
    ''' </summary>
    Protected Overridable Sub DrugoLoad()
    End Sub
    ''' <summary>
    ''' Switches the whole layout. False gives a single left panel that fills the form, with no
    ''' splitter and no cmdDodatni, and a fixed width. True adds the splitter and the right panel
    ''' and makes F11 and cmdDodatni toggle the width.
    ''' </summary>
    Protected Overridable Function ImaDodOpc() As Boolean
        Return False
    End Function
    ''' <summary>
    ''' Hook run during Load after the title is prepared and before the width, buttons and panels
    ''' are set. Derived screens can fill pnlLev and pnlDesen here.
    ''' </summary>
    Protected Overridable Sub NacrtajEkran()
    End Sub

    ''' <summary>
    ''' DoEvents lets pending repaints finish before the possibly long IzvrsiPrikaz runs. Any
    ''' exception is shown in a message box instead of leaving the event handler that called it.
    ''' </summary>
    Private Sub CistoIzvrsiPrikaz(ByVal wPrikazVsPec As Boolean)
        Application.DoEvents()
        Try
            IzvrsiPrikaz()
        Catch exc As Exception
            MessageBox.Show(exc.GetBaseException.ToString + " " + exc.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Sets bIzbra to True so the caller can read Izbra as confirmed after the form closes.
    ''' </summary>
    Protected Overridable Sub IzvrsiPrikaz()
        'Pecati
        bIzbra = True
        Me.Close()
    End Sub
    Private Sub NacrtajLevPanel()
        ' Height 0 is enough because docking sets the height. The width is 415 by default and
        ' derived classes may change it before Load.
        pnlLev.Size = New Size(KonfSirinaLevPanel, 0)
        pnlLev.AutoScroll = True
        pnlLev.BorderStyle = Windows.Forms.BorderStyle.Fixed3D
        If ImaDodOpc() = True Then
            pnlLev.Dock = DockStyle.Left
        Else
            pnlLev.Dock = DockStyle.Fill
        End If
        pnlLev.BackColor = Color.FromArgb(214, 214, 231)
    End Sub

    Private Sub NacrtajDesenPanel()
        ' Docked Fill, so it takes whatever width is left to the right of the splitter.
        pnlDesen.AutoScroll = True
        pnlDesen.BorderStyle = Windows.Forms.BorderStyle.Fixed3D
        pnlDesen.Dock = DockStyle.Fill
        pnlDesen.BackColor = Color.FromArgb(214, 214, 231)
    End Sub
    Private Sub DrugoInic(ByVal KodTabela As String)
        KodTekTabela = KodTabela
        KojTipEkran = TipoviEkrani.Norrelor
    End Sub
    'Specijalen karakter za Norrelor
    Private bSpecijalenZnak As VnesOpst.SpecijalniIzlezniZnaci = VnesOpst.SpecijalniIzlezniZnaci.Nisto
    ''' <summary>
    ''' Outcome read through Izbra: True after IzvrsiPrikaz, False after IzleziBezPotvrda. If the
    ''' caller sets it True before showing the form, Load runs the display at once.
    ''' </summary>
    Protected bIzbra As Boolean = False
    'Konstanti za Prasigna Forma
    Protected resNorrelor As ResN = ResNasi.ResNorrelorDaj
    Protected pnlLev As New Panel
    Protected pnlDesen As New Panel
    Public splitVert As New Splitter
    ''' <summary>
    ''' Toggle state for StesniRasiriForma, inverted at the end of each call that has extra options.
    ''' After the first call, True means the form is currently wide.
    ''' </summary>
    Private FormaRasirena As Boolean = True
    ''' <summary>
    ''' Stays True until the first StesniRasiriForma call, which Load makes. That first call picks
    ''' the starting width instead of toggling.
    ''' </summary>
    Private PrvoTesnenje As Boolean = True
    ''' <summary>
    ''' Control that held focus right after DrugoLoad. txtMaf_Validated gives focus back to it.
    ''' </summary>
    Private bSpecKontrola As Control
    Private lblPor As New Label
    ''' <summary>
    ''' Narrow form width is this plus 15, so 430 by default. The wide width is KonfSirinaForma,
    ''' 880.
    ''' </summary>
    Protected KonfSirinaLevPanel As Integer = 415
    Private KonfSirinaForma As Integer = 880
    ''' <summary>
    ''' Button geometry used by SledenButton. Buttons sit 90 pixels above the form's bottom edge and
    ''' are 80 wide with a 15 pixel gap.
    ''' </summary>
    Private KonfPrvCmdOdDolu As Integer = 90
    Private KonfPrvCmdOdLevo As Integer = 16
    Private KonfSledenCmdOdLevo As Integer = 15
    Private KonfCmdVisina As Integer = 40
    Private KonfCmdSirina As Integer = 80
    Private KonfCmdNavigSirina As Integer = 36
    Private KonfOffOdKopcinjaNagore As Integer = 20
    Private KodTekTabela As String = ""
    Private bPocniRasireno As Boolean = False
    Private bUblProblSP As Boolean = False
    Private Sub MaskOpst_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The order matters. NacrtajEkran adds the derived controls before the width is chosen,
        ' and NacrtajZaednicki sets Height before buttons are placed relative to it. Layout stays
        ' suspended while controls are added.
        Me.SuspendLayout()

        PrikaziNaslov()

        NacrtajEkran()

        StesniRasiriForma()

        NacrtajZaednicki()
        NacrtajPaneli()

        Me.ResumeLayout(False)

        NajdiLocation()

        KeyPreview = True

        DrugoLoad()

        ' Captured before txtMaf may take focus, so focus can be returned after txtMaf is
        ' validated.
        bSpecKontrola = ActiveControl

        'Test za da vidi dali ima servicepack 10
        If Not bUblProblSP Then

            ' txtMaf is added and focused only when bUblProblSP is False and this parameter is not
            ' "D".
            If TekParam.OstaviProblemServicePack10 <> "D" Then

                Controls.Add(Me.txtMaf)
                ActiveControl = txtMaf

            End If

        End If

        ' Runs only after every control, including txtMaf and the buttons, is on the form.
        DodeliHandleri(Me)
        ' Re-enables cmdPrikazi and makes all recognised input fields enabled and editable.
        DefDozvoli(cmdPrikazi)

        'Ako bPocniRasireno forsiraj najlevo
        If bPocniRasireno Then ForsirajNajlevo()

        ' When Izbra was set True before showing, focus moves to cmdPrikazi and the display runs
        ' inside Load.
        If Izbra = True Then

            '------>Namerno za da ne zema vo predvid kakvo bilo
            ActiveControl = cmdPrikazi
            CistoIzvrsiPrikaz(True)

        End If

    End Sub
    Private Sub NacrtajPaneli()
        NacrtajLevPanel()
        NacrtajDesenPanel()

        ' MinSize and MinExtra of 0 let the user drag either panel down to zero width.
        Me.splitVert.Dock = DockStyle.Left
        Me.splitVert.MinExtra = 0
        Me.splitVert.MinSize = 0
        If ImaDodOpc() = True Then
            ' WinForms docks children from the last added to the first. So pnlLev takes the left
            ' edge, the splitter sits beside it, and pnlDesen fills the rest.
            Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.pnlDesen, splitVert, Me.pnlLev})
        Else
            Me.Controls.Add(Me.pnlLev)
        End If

    End Sub

    ''' <summary>
    ''' Trace without bPocniRasireno: Load narrows the form to 430 and FormaRasirena becomes False.
    ''' The first F11 widens it to 880, focuses pnlDesen and sets it True. The next F11 narrows it
    ''' to the current pnlLev width plus 15.
    ''' </summary>
    Protected Sub StesniRasiriForma()
        If ImaDodOpc() = False Then
            If PrvoTesnenje = True Then
                Me.Width = KonfSirinaLevPanel + 15
                PrvoTesnenje = False
            End If
            Exit Sub
        End If
        'Vo slucaj da ima opcija del stesni/rasiri
        If FormaRasirena = True Then
            If PrvoTesnenje = True Then
                'Proveri dali Bocni rasirena
                If bPocniRasireno = True Then
                    ' Starting wide: FormaRasirena is cleared here and then flipped back to True
                    ' below, so the state still says wide.
                    Me.Width = KonfSirinaForma
                    FormaRasirena = False
                Else
                    Me.Width = KonfSirinaLevPanel + 15
                End If

                PrvoTesnenje = False
            Else
                ' Uses the actual pnlLev width, which the splitter may have changed, rather than
                ' the configured 415.
                Me.Width = pnlLev.Width + 15
                SetPrvaAktKontrola(pnlLev)
            End If
        Else
            Me.Width = KonfSirinaForma
            'Celiot forma izgenerirana za  najlevo Kaj!!
            ForsirajNajlevo()
            'Ja najdi prvata active kontrola najle
            SetPrvaAktKontrola(pnlDesen)
        End If
        FormaRasirena = Not FormaRasirena

    End Sub
    Private Sub DefDozvoli(ByVal cmdPrikazi As System.Windows.Forms.Button)
        cmdPrikazi.Enabled = True
        GeneralnoDozvoli(Me, True, True)
    End Sub

    ''' <summary>
    ''' Types are matched by exact runtime type name, so a subclass with another name is left
    ''' unchanged. Recursion goes only into GroupBox children. Kluc is governed by KlucEnabled,
    ''' DatumTextBox by Enabled, and the text types by MojReadOnly.
    ''' </summary>
    Private Sub GeneralnoDozvoli(ByVal MojContainer As System.Windows.Forms.Control, ByVal KlucEnabled As Boolean, ByVal DrugoEnabled As Boolean)

        Dim tx As Windows.Forms.Control, txBar As OpstTextBox
        Dim MojType As String
        For Each tx In MojContainer.Controls
            MojType = tx.GetType.Name
            If MojType = "GroupBox" Then
                GeneralnoDozvoli(tx, KlucEnabled, DrugoEnabled)
            ElseIf MojType = "Kluc" Then
                tx.Enabled = KlucEnabled
            ElseIf MojType = "DatumTextBox" Then
                tx.Enabled = DrugoEnabled
            ElseIf MojType = "TextBox" OrElse _
                     MojType = "NumTextBox" OrElse MojType = "TugaSifra" OrElse _
                     MojType = "StrTextBox" OrElse MojType = "Kluc" OrElse _
                     MojType = "OpstTextBox" OrElse MojType = "BarTextBox" OrElse _
                     MojType = "OpstTextMultBox" Then
                txBar = tx
                txBar.MojReadOnly(Not DrugoEnabled)
            End If
        Next
    End Sub

    Private Sub PrikaziNaslov()
        'Iscrtaj Naslov
        PrikaziCistoNaslov()

        ' The title label is only added to the form when this parameter is "D". Its text and style
        ' are set either way.
        If TekParam.MozeGorePor = "D" Then Me.Controls.Add(Me.lblPor)

    End Sub
    ''' <summary>
    ''' Protected, so a derived screen can refresh the title text after what ImeIzvestaj returns has
    ''' changed.
    ''' </summary>
    Protected Sub PrikaziCistoNaslov()
        lblPor.Text = " " & ImeIzvestaj()
        lblPor.BackColor = Color.FromArgb(189, 189, 214)
        lblPor.AutoSize = True
        lblPor.ForeColor = Color.White
        lblPor.BorderStyle = BorderStyle.FixedSingle
        lblPor.Font = New Font(TekProm.fontTek, 12, FontStyle.Bold)

    End Sub
    Private Sub NacrtajZaednicki()
        Dim MinYKop As Integer = 0


        ' Must come before SledenButton, because each button's top is Height minus 90.
        Me.Height = TocnaVisina()
        Me.BackColor = Color.FromArgb(214, 214, 231)
        Me.AutoScroll = True

        Dim MysKoncic As String = "KopceVORED-F8"
        ' Uses a different resource key for the caption when '*' is enabled as a confirm key.
        If DaliZvezdaZaPotvrda() Then
            MysKoncic = "KopceVORED-F8-zv"
        End If
        SledenButton(MysKoncic, cmdPrikazi, 0, 101, MinYKop, PatekaExe & "4.ico")

        ' cmdDodatni is always positioned in slot 1, but it is only added to the form when
        ' ImaDodOpc is True. cmdKraj keeps slot 2 either way.
        SledenButton("cmd-" & "dodopc", cmdDodatni, 1, 103, MinYKop, PatekaExe & "20.ico")
        SledenButton("KopceNE-" & "F2", cmdKraj, 2, 108, MinYKop, PatekaExe & "2.ico")

        If ImaDodOpc() = True Then
            Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.cmdPrikazi, Me.cmdDodatni, Me.cmdKraj})
        Else
            Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.cmdPrikazi, Me.cmdKraj})
        End If

        ' Lets these buttons be clicked without first validating the field that has focus.
        cmdKraj.CausesValidation = False
        cmdDodatni.CausesValidation = False

    End Sub
    Private Sub SledenButton(ByVal Kod As String, ByVal cmd As System.Windows.Forms.Button, ByVal KojButton As Integer, ByVal MojTabIndex As Integer, ByVal OffNavig As Integer, ByVal KojaSlika As String)
        'Set-ni gi kopcinjata vo redici, sledno od levo, a offset-irani od gore
        Dim MojLeftDo As Integer = KonfPrvCmdOdLevo + (KojButton * (KonfCmdSirina + KonfSledenCmdOdLevo)) + OffNavig
        Dim MojTopDo As Integer = Me.Height - KonfPrvCmdOdDolu

        cmd.Location = New System.Drawing.Point(MojLeftDo, MojTopDo)
        cmd.Size = New System.Drawing.Size(KonfCmdSirina, KonfCmdVisina)
        cmd.Text = resNorrelor.GetStrRob(Kod)
        cmd.TabIndex = MojTabIndex
        cmd.BackColor = Color.FromArgb(189, 189, 214)
        cmd.FlatStyle = FlatStyle.Popup

        ' Image.FromFile keeps the file open until the image is disposed. The Disposed handler
        ' releases these images.
        cmd.Image = System.Drawing.Image.FromFile(KojaSlika)
        cmd.ImageAlign = ContentAlignment.BottomRight
        cmd.TextAlign = ContentAlignment.BottomLeft
        ' Bottom-left anchoring keeps the buttons at the same distance from the bottom when the
        ' height changes.
        cmd.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left

    End Sub


    Private Sub cmdPrikazi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrikazi.Click
        CistoIzvrsiPrikaz(True)
    End Sub
    Private Sub cmdKraj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKraj.Click
        IzleziBezPotvrda()
    End Sub

    Private Sub cmdDodatni_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDodatni.Click
        StesniRasiriForma()
    End Sub

    ''' <summary>
    ''' Releases the button images loaded from files in SledenButton. Buttons or images that are
    ''' Nothing are skipped.
    ''' </summary>
    Private Sub NorrelorOpst_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        'Oslobodi gi slikite na kopcinjata
        For Each cmd As System.Windows.Forms.Button In New System.Windows.Forms.Button() {cmdPrikazi, cmdDodatni, cmdKraj}
            If cmd IsNot Nothing AndAlso cmd.Image IsNot Nothing Then cmd.Image.Dispose()
        Next
    End Sub

    Private Sub Preview_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Dim bTextControl As Boolean = False

        Try
            'Set-ni go Me parametarot
            Dim Param As String = ActiveControl.GetType.Name
            'Direkcii gi samo Textbox-ovi
            If Param = "TextBox" OrElse Param = "NumTextBox" OrElse Param = "TugaSifra" OrElse _
                    Param = "StrTextBox" OrElse Param = "Kluc" OrElse Param = "OpstTextBox" OrElse Param = "DatumTextBox" OrElse _
                    Param = "OpstCheckBox" OrElse Param = "BarTextBox" Then
                bTextControl = True
            End If

            If e.KeyCode = Keys.F2 Then
                e.Handled = True
                IzleziBezPotvrda()
            ElseIf e.KeyCode = Keys.F11 Then
                StesniRasiriForma()
                e.Handled = True
            ElseIf e.KeyCode = Keys.Escape Then
                ' Escape closes only when EscapeZatvoriForma allows it. It leaves bIzbra
                ' unchanged, so the caller sees the last value.
                If EscapeZatvoriForma Then
                    e.Handled = True
                    Me.Close()
                End If
            ElseIf e.KeyCode = Keys.F8 Then 'Vo Norrelor izbrani po default
                'Nadolu (F8)
                IzleziOdPole()
                CistoIzvrsiPrikaz(True)
                e.Handled = True
            ElseIf e.KeyCode = Keys.Up Then
                'Nagore-Control +Up nagore isfokusiraj go prethodnoto  
                'Kontrola od toa so ima TagnaBroj POVELIK OD 0
                If MozePreviewNavig() = False Then Exit Sub
                ' Up becomes Shift+Tab and Down becomes Tab through SendKeys. This applies only to
                ' listed controls with TabIndex above 0, and only when MozePreviewNavig allows it.
                If ActiveControl.TabIndex > 0 And bTextControl = True Then
                    SendKeys.Send("+" & vbTab)
                    e.Handled = True
                End If
            ElseIf e.KeyCode = Keys.Down Then
                'Nadolu-Control +Down nadolu isfokusiraj go prethodnoto 
                'Kontrola od toa so ima TagnaBroj POVELIK OD 0
                If MozePreviewNavig() = False Then Exit Sub

                If ActiveControl.TabIndex > 0 And bTextControl = True Then
                    SendKeys.Send(vbTab)
                    e.Handled = True
                End If
            End If

        Catch exp As Exception
            MessageBox.Show(exp.GetBaseException.ToString + " " + exp.Message)
        End Try

    End Sub

    Private Sub NorrelorOpst_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress

        ' Reset on every key press, so the value reflects only the most recent confirming key.
        bSpecijalenZnak = VnesOpst.SpecijalniIzlezniZnaci.Nisto
        ' '*' and '/' confirm like F8 only when the matching override returns True. Otherwise the
        ' character passes through to the control.
        If CStr(e.KeyChar) = "*" Then
            If DaliZvezdaZaPotvrda() Then
                bSpecijalenZnak = VnesOpst.SpecijalniIzlezniZnaci.Zvezda
                IzleziOdPole()
                CistoIzvrsiPrikaz(True)
                e.Handled = True
            End If
        ElseIf CStr(e.KeyChar) = "/" Then
            If DaliKosaCrtaZaPotvrda() Then
                bSpecijalenZnak = VnesOpst.SpecijalniIzlezniZnaci.KosaCrta
                IzleziOdPole()
                CistoIzvrsiPrikaz(True)
                e.Handled = True
            End If
        End If


    End Sub
    ''' <summary>
    ''' Default form height. NacrtajZaednicki and SrediNaEnter both use this value, so an override
    ''' changes the height and the button row together.
    ''' </summary>
    Protected Overridable Function TocnaVisina() As Integer

        Return KonfDefVisinaForma

    End Function

    Protected Overrides Sub SrediNaEnter()
        'Ovaa ekran nema specijalen karakter pa sledi default rasirena visina 
        Me.Height = TocnaVisina()
    End Sub
    Private Sub IzleziOdPole()
        ' Taking focus away from the current field triggers its validation before any action that
        ' follows.
        ActiveControl = Me.cmdPrikazi
    End Sub
    ''' <summary>
    ''' Depth-first search for a control to focus. It descends into containers and skips labels. A
    ''' radio button is taken only when checked. Returns True as soon as one is focused.
    ''' </summary>
    Private Function SetPrvaAktKontrola(ByVal MojContainer As System.Windows.Forms.Control) As Boolean

        Dim tx As Windows.Forms.Control
        Dim txRadio As OpstRadioButton
        Dim MojType As String
        For Each tx In MojContainer.Controls
            MojType = tx.GetType.Name
            If MojType = "GroupBox" OrElse MojType = "OpstMaskTabPage" _
                    OrElse MojType = "OpstEdenTabPage" OrElse MojType = "TabControl" OrElse MojType = "Panel" Then
                If SetPrvaAktKontrola(tx) Then Return True
            ElseIf (Not (TypeOf tx Is System.Windows.Forms.Label)) Then
                If MojType = "OpstRadioButton" Then
                    txRadio = tx
                    If txRadio.Checked = False Then Continue For
                    Me.ActiveControl = tx
                    Return True
                Else
                    ' If setting ActiveControl throws for this control, the search goes on to the
                    ' next one.
                    Try
                        Me.ActiveControl = tx
                        Return True
                    Catch e As Exception
                        Continue For
                    End Try
                End If
            End If
        Next
        Return False

    End Function

    Public Property Izbra() As Boolean
        Get
            Return bIzbra
        End Get
        Set(ByVal Value As Boolean)
            bIzbra = Value
        End Set
    End Property
    Protected Sub IzleziBezPotvrda()
        ' A derived class can veto cancelling by returning False. The form then stays open and
        ' bIzbra keeps its value.
        If DaliSakaDaPonisti() = False Then Exit Sub
        bIzbra = False
        DodatnoBezPotvrda()
        Me.Close()

    End Sub
    Protected Overridable Function DaliSakaDaPonisti() As Boolean
        Return True
    End Function
    Protected Overridable Sub DodatnoBezPotvrda()

    End Sub
    Protected Overridable Function DaliZvezdaZaPotvrda() As Boolean
        Return False
    End Function
    Protected Overridable Function DaliKosaCrtaZaPotvrda() As Boolean
        Return False
    End Function

    Private Sub txtMaf_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMaf.Validated
        ' If nothing was captured at load, focus goes to the first text control in pnlLev. TabStop
        ' is cleared so tabbing never lands on txtMaf again.
        If bSpecKontrola Is Nothing Then bSpecKontrola = NajdiPrvaTextKontrola(pnlLev)
        ActiveControl = bSpecKontrola
        txtMaf.TabStop = False
    End Sub

    ''' <summary>
    ''' Affects txtMaf only if it is set before Load runs.
    ''' </summary>
    Protected WriteOnly Property UblProblSP() As Boolean
        Set(ByVal Value As Boolean)
            bUblProblSP = Value

        End Set
    End Property


End Class
