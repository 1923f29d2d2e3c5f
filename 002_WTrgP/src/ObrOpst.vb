''' <summary>
''' Base of the processing screens (Obr*): fields in pnlLev, extra options in pnlDesen, the message
''' box TekstPoraki and the buttons Obrabotka (F8), Ponisti (F2), Brisi, Pecati, Dodatni (F11) and
''' Kraj. A screen draws itself in NacrtajEkran and does its work in IzvrsiObrabotka; the base lays
''' out the rest, runs the work behind the wait message and colours everything in the processing
''' colour, BojaPozadinaObr.
''' </summary>
Partial Public Class ObrOpst

    Private bSpecKontrola As Control
    Private FormaRasirena As Boolean = True
    Private PrvoTesnenje As Boolean = True
    Protected KonfSirinaLevPanel As Integer = 415
    Private KonfSirinaForma As Integer = 880

    Private KonfPrvCmdOdDolu As Integer = 90
    Private KonfPrvCmdOdLevo As Integer = 16
    Private KonfSledenCmdOdLevo As Integer = 15
    Private KonfCmdVisina As Integer = 40
    Private KonfCmdSirina As Integer = 80
    Private KonfOffOdKopcinjaNagore As Integer = 20
    Private KonfVisinaPoraki As Integer = 150

    Protected PorakaCekaj As JaviPor
    Private KodTekTabela As String = ""
    Private bPocniRasireno As Boolean = False

    Public Sub New(ByVal KodTabela As String, ByVal AktMoznost As String)
        MyBase.New(AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        DrugoInic(KodTabela)
    End Sub

    Public Sub New(ByVal KodTabela As String, ByVal AktMoznost As String, ByVal PocniRasireno As Boolean)
        MyBase.New(AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        bPocniRasireno = PocniRasireno
        DrugoInic(KodTabela)
    End Sub

    Private Sub DrugoInic(ByVal KodTabela As String)
        KodTekTabela = KodTabela
        KojTipEkran = TipoviEkrani.Obr
        PorakaCekaj = New JaviPor(JaviPor.OpasNivo.ProcesiranjeVoTek, Me, JaviPor.JaviDodOpc.Nisto)
    End Sub

#Region " Za redefiniranje vo ekranite "

    ''' <summary>
    ''' Title of the screen. Empty gives the name of the menu option.
    ''' </summary>
    Protected Overridable Function ImeObrabotka() As String
        Return Tabeli.KodVoImeTabela(KodTekTabela)
    End Function

    Protected Overridable Function ImaDodOpc() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Set by forms without the extra-options button whose right panel still opens with F11.
    ''' </summary>
    Protected DodOpcSoKey As Boolean

    Protected Overridable Function ImaPonisti() As Boolean
        Return False
    End Function

    Protected Overridable Function ImaBrisi() As Boolean
        Return False
    End Function

    Protected Overridable Function ImaPecati() As Boolean
        Return False
    End Function

    Protected Overridable Sub NacrtajEkran()
    End Sub

    Protected Overridable Sub DrugoLoad()
    End Sub

    ''' <summary>
    ''' The work of the screen, run by the Obrabotka button and F8.
    ''' </summary>
    Protected Overridable Sub IzvrsiObrabotka()
    End Sub

    ''' <summary>
    ''' Runs after IzvrsiObrabotka, when the form is still open.
    ''' </summary>
    Protected Overridable Sub NaknPoPotv()
    End Sub

    ''' <summary>
    ''' False leaves the Obrabotka button disabled after a run, so the work can be done only once.
    ''' </summary>
    Protected Overridable Function DaliMozePak() As Boolean
        Return True
    End Function

    Protected Overridable Sub IzvrsiPonistuvanje()
    End Sub

    Protected Overridable Sub IzvrsiBrisenje()
    End Sub

    Protected Overridable Sub IzvrsiPrikazOdKlasa()
    End Sub

    Protected Overridable Function TocnaVisina() As Integer
        Return KonfDefVisinaForma
    End Function

    ''' <summary>
    ''' Asked when the form is closing; False keeps it open.
    ''' </summary>
    Protected Overridable Function MozeDaZatvoriForma() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Background of the panels and of the labels left by the cursor; a screen with an edit mode
    ''' returns its own colour while editing.
    ''' </summary>
    Protected Overridable Function BojaPozadinaAktuelna() As Color
        Return BojaPozadinaObr
    End Function

    Protected Overrides Function BojaPozadina() As Color
        Return BojaPozadinaAktuelna()
    End Function

    Protected Overridable Function BojaNaslov() As Color
        Return Color.FromArgb(230, 189, 189)
    End Function

    Public Shared ReadOnly Property BojaPozadinaObr() As Color
        Get
            Return Color.FromArgb(247, 214, 214)
        End Get
    End Property

#End Region

#Region " Crtanje "

    ''' <summary>
    ''' Order matters: NacrtajEkran sets the height and the panel width that the buttons, the message
    ''' box and the panels are placed by, and DrugoLoad runs on the finished layout.
    ''' </summary>
    Private Sub ObrOpst_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.SuspendLayout()
        PrikaziNaslov()
        NacrtajEkran()
        StesniRasiriForma()
        NacrtajZaednicki()
        NacrtajPaneli()
        Me.ResumeLayout(False)
        NajdiLocation()

        Me.KeyPreview = True
        Me.MojTabCel.Location = New Point(0, 20)
        DrugoLoad()

        ' Remembered before txtMaf takes focus, so txtMaf_Validated can hand focus back to it.
        bSpecKontrola = Me.ActiveControl
        If TekParam.OstaviProblemServicePack10 <> "D" Then
            Me.Controls.Add(txtMaf)
            Me.ActiveControl = txtMaf
        End If
        DodeliHandleri(Me)

        If bPocniRasireno Then ForsirajNajlevo()
    End Sub

    Private Sub PrikaziNaslov()
        Dim Naslov As String = ImeObrabotka()
        If Naslov = "" Then Naslov = MeniAktSite.MeniMapIme(AktMoznost)
        lblPor.Text = " " & Naslov
        lblPor.BackColor = BojaNaslov()
        lblPor.AutoSize = True
        lblPor.ForeColor = Color.White
        lblPor.BorderStyle = BorderStyle.FixedSingle
        lblPor.Font = New Font(TekProm.fontTek, 12, FontStyle.Bold)
        If TekParam.MozeGorePor = "D" Then Me.Controls.Add(lblPor)
    End Sub

    Protected Sub GolemoImeVidlivo(ByVal Vidlivo As Boolean)
        lblPor.Visible = Vidlivo
    End Sub

    Private Sub NacrtajZaednicki()
        ' The height comes first: the buttons and the message box are placed from the bottom.
        Me.Height = TocnaVisina()
        Me.BackColor = Color.FromArgb(214, 214, 231)
        Me.AutoScroll = True

        Dim KojButton As Integer = 0
        SledenButton("cmd-potv", cmdObrabotka, KojButton, 101, PatekaExe & "4.ico")
        Me.Controls.Add(cmdObrabotka)
        If ImaPonisti() Then
            KojButton += 1
            SledenButton("cmd-poni", cmdPonisti, KojButton, 102, PatekaExe & "nov.ico")
            Me.Controls.Add(cmdPonisti)
        End If
        If ImaBrisi() Then
            KojButton += 1
            SledenButton("cmd-brisi", cmdBrisi, KojButton, 103, PatekaExe & "Rec1.ico")
            Me.Controls.Add(cmdBrisi)
        End If
        If ImaPecati() Then
            KojButton += 1
            SledenButton("cmd-dirpec", cmdPecati, KojButton, 104, PatekaExe & "printers2.ico")
            Me.Controls.Add(cmdPecati)
        End If
        If ImaDodOpc() Then
            KojButton += 1
            SledenButton("cmd-dodopc", cmdDodatni, KojButton, 105, PatekaExe & "20.ico")
            Me.Controls.Add(cmdDodatni)
        End If
        KojButton += 1
        SledenButton("cmd-kraj", cmdKraj, KojButton, 108, PatekaExe & "2.ico")
        Me.Controls.Add(cmdKraj)

        ' Leaving, resetting and the panel toggle work even while a field fails validation.
        cmdKraj.CausesValidation = False
        cmdPonisti.CausesValidation = False
        cmdDodatni.CausesValidation = False

        ' The message box sits above the buttons and keeps its bottom edge there; the screens move
        ' its top and change its height to fit their fields.
        With TekstPoraki
            .Multiline = True
            .ReadOnly = True
            .ScrollBars = ScrollBars.Vertical
            .TabStop = False
            .Location = New Point(KonfPrvCmdOdLevo, Me.Height - KonfPrvCmdOdDolu - KonfOffOdKopcinjaNagore - KonfVisinaPoraki)
            .Size = New Size(KonfSirinaLevPanel - 2 * KonfPrvCmdOdLevo, KonfVisinaPoraki)
            .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        End With
        Me.Controls.Add(TekstPoraki)
    End Sub

    Private Sub SledenButton(ByVal Kod As String, ByVal cmd As Button, ByVal KojButton As Integer, ByVal MojTabIndex As Integer, ByVal KojaSlika As String)
        ' Button n sits at 16 + n*(80+15) from the left and 90 above the form bottom.
        cmd.Location = New Point(KonfPrvCmdOdLevo + KojButton * (KonfCmdSirina + KonfSledenCmdOdLevo), Me.Height - KonfPrvCmdOdDolu)
        cmd.Size = New Size(KonfCmdSirina, KonfCmdVisina)
        cmd.Text = resTek.GetStrRob(Kod)
        cmd.TabIndex = MojTabIndex
        cmd.BackColor = BojaNaslov()
        cmd.FlatStyle = FlatStyle.Popup
        cmd.Image = Image.FromFile(KojaSlika)
        cmd.ImageAlign = ContentAlignment.BottomRight
        cmd.TextAlign = ContentAlignment.BottomLeft
        cmd.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
    End Sub

    Private Sub NacrtajPaneli()
        pnlLev.Size = New Size(KonfSirinaLevPanel, 0)
        pnlLev.AutoScroll = True
        pnlLev.BorderStyle = BorderStyle.Fixed3D
        pnlLev.BackColor = BojaPozadina()
        pnlDesen.AutoScroll = True
        pnlDesen.BorderStyle = BorderStyle.Fixed3D
        pnlDesen.Dock = DockStyle.Fill
        pnlDesen.BackColor = BojaPozadina()
        splitVert.Dock = DockStyle.Left
        splitVert.MinExtra = 0
        splitVert.MinSize = 0
        If ImaDodOpc() OrElse DodOpcSoKey Then
            ' Docking follows z-order: pnlLev, added last, docks left first, the splitter goes next
            ' to it, and pnlDesen fills the rest.
            pnlLev.Dock = DockStyle.Left
            Me.Controls.AddRange(New Control() {pnlDesen, splitVert, pnlLev})
        Else
            pnlLev.Dock = DockStyle.Fill
            Me.Controls.Add(pnlLev)
        End If
    End Sub

    ''' <summary>
    ''' Toggles the width between narrow (left panel plus 15) and wide (KonfSirinaForma, with
    ''' pnlDesen). Without the extra options only the first call sets the width.
    ''' </summary>
    Protected Sub StesniRasiriForma()
        If ImaDodOpc() = False AndAlso Not DodOpcSoKey Then
            If PrvoTesnenje Then
                Me.Width = KonfSirinaLevPanel + 15
                PrvoTesnenje = False
            End If
            Exit Sub
        End If
        If FormaRasirena Then
            If PrvoTesnenje Then
                If bPocniRasireno Then
                    Me.Width = KonfSirinaForma
                    FormaRasirena = False
                Else
                    Me.Width = KonfSirinaLevPanel + 15
                End If
                PrvoTesnenje = False
            Else
                Me.Width = pnlLev.Width + 15
                SetPrvaAktKontrola(pnlLev)
            End If
        Else
            Me.Width = KonfSirinaForma
            ForsirajNajlevo()
            SetPrvaAktKontrola(pnlDesen)
        End If
        FormaRasirena = Not FormaRasirena
    End Sub

    ''' <summary>
    ''' Makes the form as wide as the left panel, after a screen has widened the panel.
    ''' </summary>
    Protected Sub RasiriForma()
        Me.Width = pnlLev.Width + 15
    End Sub

    ''' <summary>
    ''' Depth-first; labels are skipped, a radio button counts only when checked, and a control that
    ''' refuses focus is passed over.
    ''' </summary>
    Private Function SetPrvaAktKontrola(ByVal MojContainer As Control) As Boolean
        For Each mojKonc As Control In MojContainer.Controls
            Dim stip As String = mojKonc.GetType.Name
            If stip = "GroupBox" Or stip = "OpstMaskTabPage" Or stip = "OpstEdenTabPage" Or _
               stip = "TabControl" Or stip = "Panel" Then
                If SetPrvaAktKontrola(mojKonc) Then Return True
            ElseIf TypeOf mojKonc Is Label Then
            ElseIf TypeOf mojKonc Is OpstRadioButton Then
                If CType(mojKonc, OpstRadioButton).Checked Then
                    Me.ActiveControl = mojKonc
                    Return True
                End If
            Else
                Try
                    Me.ActiveControl = mojKonc
                    Return True
                Catch Ex As Exception
                End Try
            End If
        Next mojKonc
        Return False
    End Function

    Protected Overrides Sub SrediNaEnter()
        Me.Height = TocnaVisina()
    End Sub

#End Region

#Region " Obrabotka "

    ''' <summary>
    ''' Runs IzvrsiObrabotka with the Obrabotka button disabled and the wait message shown. An
    ''' exception is reported in a message box. The work may close the form; otherwise the button
    ''' comes back when DaliMozePak allows it and NaknPoPotv follows.
    ''' </summary>
    Private Sub CistoIzvrsiObrabotka()
        cmdObrabotka.Enabled = False
        PorakaCekaj.Javi()
        ' Lets the wait message paint before the work blocks the UI thread.
        Application.DoEvents()
        Try
            IzvrsiObrabotka()
        Catch Ex As Exception
            MessageBox.Show(Ex.GetBaseException.ToString & " " & Ex.Message)
        End Try
        If Me.IsDisposed Then Exit Sub
        PorakaCekaj.Brisi()
        If DaliMozePak() Then cmdObrabotka.Enabled = True
        NaknPoPotv()
    End Sub

    Private Sub cmdObrabotka_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdObrabotka.Click
        CistoIzvrsiObrabotka()
    End Sub

    Private Sub cmdPonisti_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPonisti.Click
        IzvrsiPonistuvanje()
    End Sub

    Private Sub cmdBrisi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrisi.Click
        IzvrsiBrisenje()
    End Sub

    Private Sub cmdPecati_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPecati.Click
        IzvrsiPrikazOdKlasa()
    End Sub

    Private Sub cmdDodatni_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDodatni.Click
        StesniRasiriForma()
    End Sub

    Private Sub ObrOpst_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If Not MozeDaZatvoriForma() Then e.Cancel = True
    End Sub

    Private Sub cmdKraj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKraj.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' F8 runs the work (while its button is enabled), F2 resets when the screen has Ponisti, F11
    ''' toggles the extra options, Escape closes when EscapeZatvoriForma allows it, and Up/Down move
    ''' between text fields unless MozePreviewNavig turns that off.
    ''' </summary>
    Private Sub Preview_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Try
            Dim stip As String = Me.ActiveControl.GetType.Name
            Dim SakaIzlez As Boolean = (stip = "TextBox" Or stip = "NumTextBox" Or stip = "TugaSifra" Or _
               stip = "StrTextBox" Or stip = "Kluc" Or stip = "OpstTextBox" Or _
               stip = "DatumTextBox" Or stip = "OpstCheckBox" Or stip = "BarTextBox")
            If e.KeyCode = Keys.F8 Then
                If cmdObrabotka.Enabled Then
                    ' Focus goes to the button first, so the field being edited is validated
                    ' before the work starts.
                    Me.ActiveControl = cmdObrabotka
                    CistoIzvrsiObrabotka()
                End If
                e.Handled = True
            ElseIf e.KeyCode = Keys.F2 Then
                If ImaPonisti() Then IzvrsiPonistuvanje()
                e.Handled = True
            ElseIf e.KeyCode = Keys.F11 Then
                StesniRasiriForma()
                e.Handled = True
            ElseIf e.KeyCode = Keys.Escape Then
                If EscapeZatvoriForma Then
                    e.Handled = True
                    Me.Close()
                End If
            ElseIf e.KeyCode = Keys.Up Then
                If MozePreviewNavig() AndAlso Me.ActiveControl.TabIndex > 0 And SakaIzlez Then
                    SendKeys.Send("+" & vbTab)
                    e.Handled = True
                End If
            ElseIf e.KeyCode = Keys.Down Then
                If MozePreviewNavig() AndAlso Me.ActiveControl.TabIndex > 0 And SakaIzlez Then
                    SendKeys.Send(vbTab)
                    e.Handled = True
                End If
            End If
        Catch Ex As Exception
            MessageBox.Show(Ex.GetBaseException.ToString & " " & Ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' txtMaf holds focus only at start. Leaving it sends focus to the control saved at load, or to
    ''' the first text control of pnlLev; it then loses its tab stop.
    ''' </summary>
    Private Sub txtMaf_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMaf.Validated
        If bSpecKontrola Is Nothing Then bSpecKontrola = NajdiPrvaTextKontrola(pnlLev)
        Me.ActiveControl = bSpecKontrola
        Me.txtMaf.TabStop = False
    End Sub

#End Region

End Class
