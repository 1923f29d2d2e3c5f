' Serves as the base form for report-preparation screens. A derived screen adds its own criteria
' controls and overrides hooks, and this class builds the shared layout around them: a left
' criteria panel, an optional right panel of extra options behind a splitter, a group of
' output-choice radio buttons and a bottom row of command buttons. Load runs a fixed sequence of
' drawing steps, then DrugoLoad, restored user preferences, DrugoLoadPoUserPref and the UDF list
' returned by the sp_Daj_UDFIzv stored procedure. The Show, direct-print and txt buttons and the
' F8 key all lead into CistoIzvrsiPrikaz, which checks permissions, turns the checked radio button
' into the output code KadeIzv and disables the buttons while IzvrsiPrikaz or IzvrsiDirPec runs.
' The flags PocnaPecatenje, BaraPrekin and bPocnaPodg are shared by that run, the key handler,
' SakaPrekin and the Closing handler, so that Escape or End during a run asks for cancellation and
' the form cannot be closed while data loads.
Partial Public Class PodgOpst

    ''' <summary>
    ''' Chooses whether a run uses the checked output button (Neutralen) or forces the text output
    ''' code T (VoTxtFormat), as btnTxt_Click passes.
    ''' </summary>
    Private Enum SpecFormatPrikaz
        Neutralen
        VoTxtFormat
    End Enum

    ''' <summary>
    ''' Control that was active after load. txtMaf_Validated hands focus back to it, or to the first
    ''' text control of pnlLev when it is Nothing.
    ''' </summary>
    Private bSpecKontrola As Control
    ''' <summary>
    ''' Set on the first Paint, so the restore of the first tab's checked lists in Me_Paint runs
    ''' only once.
    ''' </summary>
    Private PustenPaint As Boolean = False
    ''' <summary>
    ''' True when the next StesniRasiriForma call narrows the form to the left panel, False when it
    ''' widens the form to KonfSirinaForma. The first call sets it to match the starting width.
    ''' </summary>
    Private FormaRasirena As Boolean = True
    ''' <summary>
    ''' True until the first StesniRasiriForma call, which sets the starting width instead of
    ''' toggling.
    ''' </summary>
    Private PrvoTesnenje As Boolean = True
    ''' <summary>
    ''' Default left panel width, returned by TocnaSirinaLevPanel unless overridden. The narrowed
    ''' form is this plus 15, so 425 gives 440.
    ''' </summary>
    Private KonfSirinaLevPanel As Integer = 425
    Protected KonfSirinaForma As Integer = 865 'Rasirena

    ''' <summary>
    ''' SledenButton places button n at x = 16 + n * (80 + 15). Show sits at 16, extra options at
    ''' 111, Close at 206 and direct print at 301, each 40 high and 90 above the form's bottom edge.
    ''' </summary>
    Private KonfPrvCmdOdDolu As Integer = 90
    Private KonfPrvCmdOdLevo As Integer = 16
    Private KonfSledenCmdOdLevo As Integer = 15
    Private KonfCmdVisina As Integer = 40
    Private KonfCmdSirina As Integer = 80
    Private KonfCmdNavigSirina As Integer = 36
    ''' <summary>
    ''' Gap kept between the bottom of grpKadePrikazi and the top of the command buttons, both at
    ''' load and in SrediNaEnter.
    ''' </summary>
    Private KonfOffOdKopcinjaNagore As Integer = 20

    ''' <summary>
    ''' True while CistoIzvrsiPrikaz runs a report. During that time Escape and End request
    ''' cancellation instead of closing, and F8 does not start a second run.
    ''' </summary>
    Private PocnaPecatenje As Boolean = False
    ''' <summary>
    ''' Cancellation request set by the key handler and consumed by SakaPrekin. It is reset before
    ''' and after every run, so a stale request never carries over.
    ''' </summary>
    Private BaraPrekin As Boolean = False

    ''' <summary>
    ''' Output code of the current run: G for grid, E for preview, X for XML, XLS for Excel, P for
    ''' print and T for text. The default IzvrsiPrikaz passes it to IzvMater.PregledMatic.
    ''' </summary>
    Protected KadeIzv As String
    ''' <summary>
    ''' Wait message shown during a run. DrugoInic builds it according to DaliSamoPrinter and
    ''' DaliMozePrekin.
    ''' </summary>
    Protected PorakaCekaj As JaviPor
    ''' <summary>
    ''' Table code from the constructor. ImeIzvestaj turns it into the title, and when it is empty
    ''' the default IzvrsiPrikaz produces nothing.
    ''' </summary>
    Private KodTekTabela As String = ""
    ''' <summary>
    ''' True while a run is loading data. frm_Closing refuses to close the form during that time.
    ''' </summary>
    Private bPocnaPodg As Boolean = False
    ''' <summary>
    ''' Set only by the three-argument constructor. It makes the first StesniRasiriForma call open
    ''' the form wide and makes Load finish with ForsirajNajlevo.
    ''' </summary>
    Private bPocniRasireno As Boolean = False
    Private bAktMoznost As String = ""

    ''' <summary>
    ''' DrugoInic runs from the constructor, so the DaliSamoPrinter and DaliMozePrekin overrides are
    ''' called before any derived constructor body runs.
    ''' </summary>
    Public Sub New(ByVal KodTabela As String, ByVal AktMoznost As String)
        MyBase.New(AktMoznost)
        bAktMoznost = AktMoznost
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        DrugoInic(KodTabela)
    End Sub

    ''' <summary>
    ''' Same as the two-argument constructor, but also records whether the screen should open
    ''' widened with the right panel showing.
    ''' </summary>
    Public Sub New(ByVal KodTabela As String, ByVal AktMoznost As String, ByVal PocniRasireno As Boolean)
        MyBase.New(AktMoznost)
        bAktMoznost = AktMoznost
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        bPocniRasireno = PocniRasireno
        DrugoInic(KodTabela)
    End Sub

#Region " Form Events "


    ''' <summary>
    ''' Title text for lblPor. By default it is the table name looked up from KodTekTabela.
    ''' </summary>
    Protected Overridable Function ImeIzvestaj() As String        'FOUND IN PODGOPST
        Return Tabeli.KodVoImeTabela(KodTekTabela)
    End Function

    ''' <summary>
    ''' Key under which user preferences are stored and restored. The default empty string keeps the
    ''' opc button off the output group.
    ''' </summary>
    Protected Overridable Function ImeInterno() As String       'FOUND IN PODGOPST
        Return ""
    End Function

    ''' <summary>
    ''' Hook called during Load after the layout is built and before user preferences are applied.
    ''' </summary>
    Protected Overridable Sub DrugoLoad()
    End Sub

    ''' <summary>
    ''' Hook called after user preferences are applied, so it sees the values that UsrPrefer
    ''' restored.
    ''' </summary>
    Protected Overridable Sub DrugoLoadPoUserPref()
    End Sub

    ''' <summary>
    ''' Lets outside code run the DrugoLoad hook again without raising the Load event.
    ''' </summary>
    Public Sub OdnadvorLoad()
        DrugoLoad()
    End Sub

    ''' <summary>
    ''' Default output choice, used only when TekParam.EkranDef is D. P, G and XLS select their
    ''' buttons; any other value selects preview.
    ''' </summary>
    Protected Overridable Function PregledKadeDef() As String      'FOUND IN PODGOPST
        Return "E"
    End Function

    ''' <summary>
    ''' Forced output choice applied after the default. Only P, G and XLS change the selection; any
    ''' other value keeps it.
    ''' </summary>
    Protected Overridable Function PregledKadeFors() As String      'FOUND IN PODGOPST
        Return ""
    End Function

    ''' <summary>
    ''' Output choice from stored configuration for this menu option. It is applied last, so it wins
    ''' over the two above, but only P, G and E change the selection.
    ''' </summary>
    Protected Overridable Function PregledKadeFlex() As String      'FOUND IN PODGOPST
        Return BazaTenokKonfPregled.KadeDefPregl(bAktMoznost)
    End Function

    ''' <summary>
    ''' When this returns False, the preview and print radio buttons are not added and the txt
    ''' button moves to the row below the grid button.
    ''' </summary>
    Protected Overridable Function ImaCrystal() As Boolean      'FOUND IN PODGOPST
        'Override dokolku ne treba Crystal Report ekran da ima Preview i Print opcii
        Return True
    End Function

    ''' <summary>
    ''' Also decides whether the right panel, the splitter and the extra-options button are added,
    ''' and whether the left panel fills the form.
    ''' </summary>
    Protected Overridable Function ImaDodOpc() As Boolean      'FOUND IN PODGOPST
        'Override i napravi Return False kaj frmPlata dokolku ne treba dodatni opcii ekran da ima
        Return True
    End Function

    ''' <summary>
    ''' True adds the direct-print button to the form. Its click runs IzvrsiDirPec through
    ''' CistoIzvrsiPrikaz.
    ''' </summary>
    Protected Overridable Function ImaDirPecati() As Boolean      'FOUND IN PODGOPST
        Return False
    End Function


    ''' <summary>
    ''' Hook for the derived screen to add its own controls. Load calls it before the width, the
    ''' output group and the buttons are placed.
    ''' </summary>
    Protected Overridable Sub NacrtajEkran()
    End Sub

    ''' <summary>
    ''' Called after each run that ends with the form still open.
    ''' </summary>
    Protected Overridable Sub NaknPoPotv()
    End Sub

    ''' <summary>
    ''' False leaves Show, direct print and opc disabled after the first run, so only one run is
    ''' possible.
    ''' </summary>
    Protected Overridable Function DaliMozePak() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Decides whether the wait message offers cancellation (JaviDodOpc.Prekin).
    ''' </summary>
    Protected Overridable Function DaliMozePrekin() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Selects the Pecatenje level instead of Pregled for the wait message.
    ''' </summary>
    Protected Overridable Function DaliSamoPrinter() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Common path for every run: wPrikazVsPec True calls IzvrsiPrikaz and False calls
    ''' IzvrsiDirPec. Any exit before the buttons are disabled leaves the form unchanged.
    ''' </summary>
    Private Sub CistoIzvrsiPrikaz(ByVal wPrikazVsPec As Boolean, ByVal wSpecFormat As SpecFormatPrikaz)
        Dim i As Integer
        ' A False from the derived screen's gate stops the run before permissions are checked.
        If IzvrsiPredPrikaz() = False Then Exit Sub 'Ako ne prodolzuva
        ' Permissions are read the first time a run needs them.
        If TekKorisnik.ProvereniDozvOrgTip = False Then
            TekKorisnik.ProcitajDozvoli()
        End If
        ' When SakamIzvZaOrgEd lists entries, each must pass the view-permission check, and the
        ' first failure reports no privilege and aborts. Otherwise, a report flagged by
        ' IzvestajotESoOrgEd is refused to any user with view restrictions.
        If bSakamIzvZaOrgEd Is Nothing = False AndAlso UBound(bSakamIzvZaOrgEd) >= 0 Then
            For i = 0 To UBound(bSakamIzvZaOrgEd)
                If TekKorisnik.ProvDozvOrgTipPregl(bSakamIzvZaOrgEd(i)) = False Then
                    Korisnik.NemaPriv()
                    Exit Sub
                End If
            Next i
        Else
            If bIzvestajotESoOrgEd Then
                If TekKorisnik.ImaOgrZaPregled Then
                    Msg.Por("VnOrgEd")
                    Exit Sub
                End If
            End If
        End If
        ' The txt button forces T whatever is checked. Otherwise grid, preview, XML and Excel are
        ' tested in that order, and when none is checked the output is print.
        If wSpecFormat = SpecFormatPrikaz.VoTxtFormat Then
            KadeIzv = "T"
        Else
            If btnEkran.Checked Then
                KadeIzv = "G" 'Samo grid
            ElseIf btnPreview.Checked Then
                KadeIzv = "E" 'Ekran Preview
            ElseIf btnXML.Checked Then
                KadeIzv = "X" 'XML
            ElseIf btnXLS.Checked Then
                KadeIzv = "XLS" 'EXCEL
            Else
                KadeIzv = "P" 'Direkt pecati
            End If
        End If

        ' Buttons are disabled and the flags set before DoEvents lets the wait message paint.
        ' Clicks and F8 handled during DoEvents therefore cannot start a second run.
        cmdPrikazi.Enabled = False
        cmdKraj.Enabled = False
        cmdDirPecati.Enabled = False
        cmdUserPref.Enabled = False
        bPocnaPodg = True 'Za vreme Load-iranje na DataSet
        PocnaPecatenje = True
        BaraPrekin = False
        Call PorakaCekaj.Javi()
        System.Windows.Forms.Application.DoEvents()
        ' Exceptions from the run are shown rather than rethrown, so the cleanup below always
        ' follows.
        Try
            If wPrikazVsPec = True Then
                Call IzvrsiPrikaz()
            Else
                Call IzvrsiDirPec()
            End If
        Catch Ex As Exception
            MessageBox.Show(Ex.GetBaseException.ToString & " " & Ex.Message)
        End Try
        ' The run may have disposed the form, so controls are touched only while it still exists.
        If Me.IsDisposed = False Then
            bPocnaPodg = False
            Call PorakaCekaj.Brisi()
            ' Close is always re-enabled; the run buttons and opc only when DaliMozePak allows
            ' another run.
            If Me.DaliMozePak = True Then
                cmdPrikazi.Enabled = True
                cmdDirPecati.Enabled = True
                cmdUserPref.Enabled = True
            End If
            cmdKraj.Enabled = True
            Call NaknPoPotv()
        End If
        ' Reset whether or not the form survived, so Escape goes back to closing the form.
        BaraPrekin = False
        PocnaPecatenje = False
    End Sub

    ''' <summary>
    ''' Hands the output code and table code to IzvMater.PregledMatic. A screen with an empty table
    ''' code gets no output unless it overrides this.
    ''' </summary>
    Protected Overridable Sub IzvrsiPrikaz()
        If KodTekTabela <> "" Then IzvMater.PregledMatic(KadeIzv, KodTekTabela)
    End Sub

    ''' <summary>
    ''' Empty by default, so direct printing does nothing unless a screen overrides this.
    ''' </summary>
    Protected Overridable Sub IzvrsiDirPec()
    End Sub

    ''' <summary>Kursor za cekanje dodeka izvestajot se podgotvuva; StopPfm go vrakja.</summary>
    Protected Sub StartPfm()
        Me.Cursor = Cursors.WaitCursor
    End Sub

    Protected Sub StopPfm()
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Moves the output group down so its bottom sits 20 above Show, but only when it ends higher
    ''' than that; a lower group stays put. For example, a group at y 300 with height 190 ends at
    ''' 490. With Show at y 600 the limit is 580, so the group moves to y 390.
    ''' </summary>
    Private Sub NamestiGrupaPrikaziNa()
        Dim PosDolu As Integer = grpKadePrikazi.Location.Y + grpKadePrikazi.Height
        If PosDolu < cmdPrikazi.Location.Y - KonfOffOdKopcinjaNagore Then
            grpKadePrikazi.Location = New Point(grpKadePrikazi.Location.X, cmdPrikazi.Location.Y - KonfOffOdKopcinjaNagore - grpKadePrikazi.Height)
        End If
    End Sub

    Private Sub NacrtajLevPanel()
        pnlLev.Size = New Size(TocnaSirinaLevPanel, 0) 'Samo za pocetok, posle so anchor -> right i bottom ke se prosiri kako treba
        pnlLev.AutoScroll = True
        pnlLev.BorderStyle = BorderStyle.Fixed3D
        ' Without extra options the left panel fills the form instead of docking left.
        If ImaDodOpc() = True Then
            pnlLev.Dock = DockStyle.Left
        Else
            pnlLev.Dock = DockStyle.Fill
        End If
        pnlLev.BackColor = BojaPozadinaPodg
    End Sub

    Private Sub NacrtajDesenPanel()
        pnlDesen.AutoScroll = True
        pnlDesen.BorderStyle = BorderStyle.Fixed3D
        pnlDesen.Dock = DockStyle.Fill
        pnlDesen.BackColor = BojaPozadinaPodg
    End Sub

    Protected Overrides Function BojaPozadina() As System.Drawing.Color
        Return BojaPozadinaPodg
    End Function

    ''' <summary>
    ''' The four combinations of DaliSamoPrinter and DaliMozePrekin pick the wait message's level
    ''' and whether it offers cancellation.
    ''' </summary>
    Private Sub DrugoInic(ByVal KodTabela As String)
        KodTekTabela = KodTabela
        KojTipEkran = TipoviEkrani.Podg
        If DaliSamoPrinter() Then
            If DaliMozePrekin() Then
                PorakaCekaj = New JaviPor(JaviPor.OpasNivo.Pecatenje, Me, JaviPor.JaviDodOpc.Prekin)
            Else
                PorakaCekaj = New JaviPor(JaviPor.OpasNivo.Pecatenje, Me, JaviPor.JaviDodOpc.Nisto)
            End If
        Else
            If DaliMozePrekin() Then
                PorakaCekaj = New JaviPor(JaviPor.OpasNivo.Pregled, Me, JaviPor.JaviDodOpc.Prekin)
            Else
                PorakaCekaj = New JaviPor(JaviPor.OpasNivo.Pregled, Me, JaviPor.JaviDodOpc.Nisto)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Layout is built with layout suspended, in a fixed order: title, derived controls, starting
    ''' width, output group, buttons placed from TocnaVisina, then panels. The output group is
    ''' pulled toward the buttons last, because that step needs both the group and cmdPrikazi
    ''' already placed.
    ''' </summary>
    Private Sub MaskOpst_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.SuspendLayout()
        PrikaziNaslov()
        NacrtajEkran()
        StesniRasiriForma()
        NacrtajPrikaziNa()
        NacrtajZaednicki()
        NacrtajPaneli()
        NamestiGrupaPrikaziNa()
        Me.ResumeLayout(False)
        NajdiLocation()

        Me.KeyPreview = True     'Za da se fati Preview_KeyUp
        Me.MojTabCel.Location = New Point(0, 20)
        Call DrugoLoad()

        ' Preferences are restored only when allowed, and after DrugoLoad so the controls they
        ' fill already exist.
        If Zemi.UsrPreferDozv = "D" Then
            Call UsrPrefer.GetUserPref(Me, Me.ImeInterno)
        End If
        Call DrugoLoadPoUserPref()

        ' The current focus is remembered so that txtMaf_Validated can return focus to it after
        ' txtMaf takes it.
        bSpecKontrola = Me.ActiveControl
        If TekParam.OstaviProblemServicePack10 <> "D" Then
            'Ova sto sledi pravi problem, so ServicePack10
            Me.Controls.Add(txtMaf)
            Me.ActiveControl = txtMaf

        End If
        DodeliHandleri(Me)
        ' Enables both run buttons, enables key and date fields, and makes the text-like fields
        ' editable.
        DefDozvoli(cmdPrikazi, cmdDirPecati)
        ' Runs after NacrtajPrikaziNa, which has already put cboUDF into the output group.
        Call PopolniUDF()

        If bPocniRasireno Then
            Me.ForsirajNajlevo()
        End If

        lblPor.Visible = False
    End Sub


    ''' <summary>
    ''' Controls added later dock first. Adding pnlDesen, splitVert and pnlLev in that order puts
    ''' pnlLev at the left, the splitter beside it and pnlDesen in the remaining space.
    ''' </summary>
    Private Sub NacrtajPaneli()
        NacrtajLevPanel()
        NacrtajDesenPanel()
        splitVert.Dock = DockStyle.Left
        ' Zero minimums let the splitter shrink either panel to nothing.
        splitVert.MinExtra = 0
        splitVert.MinSize = 0
        If ImaDodOpc() Then
            Me.Controls.AddRange(New Control() {pnlDesen, splitVert, pnlLev})
        Else
            Me.Controls.Add(pnlLev)
        End If

    End Sub

    ''' <summary>
    ''' Toggles the form between the left panel alone and both panels. Without extra options, the
    ''' first call narrows the form once and later calls change nothing. With extra options, the
    ''' first call sets a narrow start, or a wide one when bPocniRasireno is set. Later narrowing
    ''' uses the current pnlLev width plus 15, which reflects any splitter drag, and focus goes to
    ''' the first usable control of the panel being revealed.
    ''' </summary>
    Protected Sub StesniRasiriForma()
        If ImaDodOpc() = False Then
            If PrvoTesnenje = True Then
                Me.Width = TocnaSirinaLevPanel + 15
                PrvoTesnenje = False
                Exit Sub
            End If
        Else
            If FormaRasirena = True Then
                If PrvoTesnenje Then
                    If bPocniRasireno Then
                        Me.Width = KonfSirinaForma
                        ' Set to False here so the flip at the end leaves it True, meaning the
                        ' next call narrows.
                        FormaRasirena = False
                    Else
                        Me.Width = Me.TocnaSirinaLevPanel + 15
                    End If
                    PrvoTesnenje = False
                Else
                    Me.Width = pnlLev.Width + 15
                    Me.SetPrvaAktKontrola(pnlLev)
                End If
            Else
                Me.Width = KonfSirinaForma
                ForsirajNajlevo()
                If TekParam.KojaFirma = "CALNOREL" Then
                    Me.WindowState = FormWindowState.Maximized
                End If
                Me.SetPrvaAktKontrola(pnlDesen)
            End If
            FormaRasirena = Not (FormaRasirena) 'Negirej, togluj
        End If
    End Sub

    ''' <summary>
    ''' Builds the output group and its radio buttons, places cboUDF and the small txt and opc
    ''' buttons, then picks the checked button in three passes: default, forced and flex. Each later
    ''' pass can override an earlier one.
    ''' </summary>
    Private Sub NacrtajPrikaziNa()
        Call NovGroupRadio(grpKadePrikazi, pnlLev, "prik-na")
        DodPoleRadio("ekran", btnEkran)
        If ImaCrystal() Then
            Call DodPoleRadio("preview", btnPreview)
            Call DodPoleRadio("print", btnPrint)
        End If
        Call DodPoleRadio("pec-XLS", btnXLS)
        Call NadoluTekMe(0.01F)


        Me.cboUDF.Size = New Size(175, btnPrint.Size.Height)
        Me.cboUDF.Location = New System.Drawing.Point(btnXLS.Location.X, btnXLS.Location.Y)
        Me.grpKadePrikazi.Controls.Add(Me.cboUDF)
        Me.cboUDF.BringToFront()

        btnXLS.Size = New Size(btnXLS.Size.Width - 40, btnXLS.Size.Height)
        btnPreview.Size = New Size(btnPreview.Size.Width - 40, btnPreview.Size.Height)

        btnTxt.TabStop = False
        btnTxt.Text = "txt"
        ' Without preview and print, txt goes one row below the grid button; otherwise it sits
        ' beside the print button. The opc button always sits beside the grid button.
        If ImaCrystal() = False Then
            btnTxt.Location = New Point(btnEkran.Location.X + 140, btnEkran.Location.Y + 25)
        Else
            btnTxt.Location = New Point(btnPrint.Location.X + 140, btnPrint.Location.Y - 3)
        End If
        btnTxt.Size = New Size(35, 20)
        btnTxt.FlatStyle = FlatStyle.Popup
        grpKadePrikazi.Controls.Add(btnTxt)
        btnTxt.BringToFront()

        cmdUserPref.TabStop = False
        cmdUserPref.Text = "opc"
        cmdUserPref.Location = New Point(btnEkran.Location.X + 140, btnEkran.Location.Y - 3)
        cmdUserPref.Size = New Size(35, 20)
        cmdUserPref.FlatStyle = FlatStyle.Popup
        ' opc is positioned in every case but added only when the screen has a preference key.
        If Me.ImeInterno <> "" Then
            Me.grpKadePrikazi.Controls.Add(cmdUserPref)
        End If
        cmdUserPref.BringToFront()

        Call ZavrsiGroupRadio(190)

        Dim stmp As String
        Dim stmpFl As String
        Dim stmpFors As String
        stmp = PregledKadeDef()
        ' Any EkranDef value other than D ignores PregledKadeDef and starts with preview.
        If TekParam.EkranDef <> "D" Then
            btnPreview.Checked = True
        ElseIf stmp = "P" Then  'Pecati
            btnPrint.Checked = True
        ElseIf stmp = "G" Then  'Grid Ekran
            btnEkran.Checked = True
        ElseIf stmp = "XLS" Then
            btnXLS.Checked = True
        Else
            btnPreview.Checked = True
        End If

        stmpFors = PregledKadeFors()
        If stmpFors = "P" Then  'Pecati
            btnPrint.Checked = True
        ElseIf stmpFors = "G" Then  'Grid Ekran
            btnEkran.Checked = True
        ElseIf stmpFors = "XLS" Then
            btnXLS.Checked = True
        End If

        stmpFl = PregledKadeFlex()
        If stmpFl = "P" Then  'Pecati
            btnPrint.Checked = True
        ElseIf stmpFl = "G" Then  'Grid Ekran
            btnEkran.Checked = True
        ElseIf stmpFl = "E" Then
            btnPreview.Checked = True
        End If
        Me.grpKadePrikazi.TabIndex = 98
    End Sub

    ''' <summary>
    ''' Called at load with both flags True, so key and date fields end up enabled and the listed
    ''' text fields editable.
    ''' </summary>
    Private Sub DefDozvoli(ByVal cmdPrikazi As Button, ByVal cmdDirPecati As Button)
        cmdPrikazi.Enabled = True
        cmdDirPecati.Enabled = True
        GeneralnoDozvoli(Me, True, True)
    End Sub

    ''' <summary>
    ''' Visits controls by their exact type name and recurses only into GroupBox children. Kluc
    ''' follows KlucEnabled and DatumTextBox follows DrugoEnabled. The listed text types are cast to
    ''' OpstTextBox and made read-only when DrugoEnabled is False.
    ''' </summary>
    Private Sub GeneralnoDozvoli(ByVal MojContainer As Control, ByVal KlucEnabled As Boolean, ByVal DrugoEnabled As Boolean)
        Dim stip As String
        Dim MaskMoza As OpstTextBox
        For Each mojkonc As Control In MojContainer.Controls
            stip = mojkonc.GetType.Name
            If stip = "GroupBox" Then
                Call GeneralnoDozvoli(mojkonc, KlucEnabled, DrugoEnabled)
            ElseIf stip = "Kluc" Then
                mojkonc.Enabled = KlucEnabled
            ElseIf stip = "DatumTextBox" Then
                mojkonc.Enabled = DrugoEnabled
            ElseIf stip = "TextBox" Or stip = "NumTextBox" Or stip = "TugaSifra" Or _
                   stip = "StrTextBox" Or stip = "Kluc" Or stip = "OpstTextBox" Or _
                   stip = "BarTextBox" Or stip = "OpstTextMultBox" Then
                MaskMoza = CType(mojkonc, OpstTextBox)
                MaskMoza.MojReadOnly(Not (DrugoEnabled))
            End If

        Next mojkonc
    End Sub

    ''' <summary>
    ''' The title text is set in every case; the label joins the form only when TekParam.MozeGorePor
    ''' is D.
    ''' </summary>
    Private Sub PrikaziNaslov()     'FOUND IN PODGOPST
        Call PrikaziCistoNaslov()
        If TekParam.MozeGorePor = "D" Then
            Me.Controls.Add(lblPor)
        End If
    End Sub

    ''' <summary>
    ''' Fills and styles lblPor, putting a leading space before the report name. Being Protected,
    ''' derived screens can call it to refresh the title.
    ''' </summary>
    Protected Sub PrikaziCistoNaslov()
        lblPor.Text = " " & ImeIzvestaj()
        lblPor.BackColor = Color.FromArgb(189, 189, 214)
        lblPor.AutoSize = True
        lblPor.ForeColor = Color.White
        lblPor.BorderStyle = BorderStyle.FixedSingle
        lblPor.Font = New Font(TekProm.fontTek, 12, FontStyle.Bold)

    End Sub

    ''' <summary>
    ''' Height is set before the buttons because SledenButton places each one KonfPrvCmdOdDolu above
    ''' Me.Height. The bottom anchor then keeps the buttons with later height changes.
    ''' </summary>
    Private Sub NacrtajZaednicki()
        Dim OffNavig As Integer = 0

        Me.Height = TocnaVisina()
        Me.BackColor = Color.FromArgb(214, 214, 231)
        Me.AutoScroll = True

        Call SledenButton("cmd-prik", cmdPrikazi, 0, 101, OffNavig, PatekaExe & "4.ico")
        Call SledenButton("cmd-dodopc", cmdDodatni, 1, 103, OffNavig, PatekaExe & "20.ico")
        Call SledenButton("cmd-kraj", cmdKraj, 2, 108, OffNavig, PatekaExe & "2.ico")
        Call SledenButton("cmd-dirpec", cmdDirPecati, 3, 109, OffNavig, PatekaExe & "4.ico")
        ' All four buttons are configured. cmdDodatni joins the form only with extra options, and
        ' cmdDirPecati only when ImaDirPecati is True.
        If ImaDodOpc() Then
            Me.Controls.AddRange(New Control() {cmdPrikazi, cmdDodatni, cmdKraj})
        Else
            Me.Controls.AddRange(New Control() {cmdPrikazi, cmdKraj})
        End If
        If ImaDirPecati() Then
            Me.Controls.Add(cmdDirPecati)
        End If

        ' Close and the extra-options toggle skip validation, so they work while a field holds an
        ' invalid value.
        cmdKraj.CausesValidation = False
        cmdDodatni.CausesValidation = False
    End Sub

    ''' <summary>
    ''' KojButton picks the column. The caption comes from resources by Kod, and KojaSlika is an
    ''' icon path under PatekaExe.
    ''' </summary>
    Private Sub SledenButton(ByVal Kod As String, ByVal cmd As Button, ByVal KojButton As Integer, ByVal MojTabIndex As Integer, ByVal OffNavig As Integer, ByVal KojaSlika As String)

        cmd.Location = New Point(KonfPrvCmdOdLevo + KojButton * (KonfCmdSirina + KonfSledenCmdOdLevo) + OffNavig, Me.Height - KonfPrvCmdOdDolu)
        cmd.Size = New Size(KonfCmdSirina, KonfCmdVisina)
        cmd.Text = resTek.GetStrRob(Kod)
        cmd.TabIndex = MojTabIndex
        cmd.BackColor = Color.FromArgb(189, 189, 214)
        cmd.FlatStyle = FlatStyle.Popup
        ' The file image is copied into a new Bitmap and disposed at once, so the icon file is not
        ' held open. OslobodiSlika releases the copy when the button is disposed.
        Using slika As Image = Image.FromFile(KojaSlika)
            cmd.Image = New Bitmap(slika)
        End Using
        AddHandler cmd.Disposed, AddressOf OslobodiSlika
        cmd.ImageAlign = ContentAlignment.BottomRight
        cmd.TextAlign = ContentAlignment.BottomLeft
        cmd.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
    End Sub

    ''' <summary>
    ''' Clears the image from the button before disposing it, so the button never paints a disposed
    ''' bitmap.
    ''' </summary>
    Private Sub OslobodiSlika(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim cmd As Button = CType(sender, Button)
        If cmd.Image IsNot Nothing Then
            Dim slika As Image = cmd.Image
            cmd.Image = Nothing
            slika.Dispose()
        End If
    End Sub

    Private Sub cmdPrikazi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrikazi.Click
        'Napravi prikaz na firsata ako treba, ne napravi dirty, potvrda ili request pred tuka

        Call CistoIzvrsiPrikaz(True, SpecFormatPrikaz.Neutralen)
    End Sub

    Private Sub cmdDirPecati_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDirPecati.Click
        Call CistoIzvrsiPrikaz(False, SpecFormatPrikaz.Neutralen)
    End Sub

    Private Sub cmdKraj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKraj.Click
        ' Disposes the form directly; during a run this button is disabled.
        Me.Dispose()
    End Sub

    Private Sub cmdDodatni_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDodatni.Click
        StesniRasiriForma()
    End Sub

    ''' <summary>
    ''' With KeyPreview on, keys from any child arrive here. F2 is swallowed and F11 toggles the
    ''' width. Escape and End request cancellation during a run, and Escape otherwise closes the
    ''' form when EscapeZatvoriForma allows it. F8 moves focus to Show and then runs. Up and Down
    ''' act as Shift+Tab and Tab in the listed input types when MozePreviewNavig allows.
    ''' </summary>
    Private Sub Preview_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        'Kalup kako vo Opener.vb no drugo posebno
        Dim SakaIzlez As Boolean = False
        Try
            Dim IntroStip As String
            IntroStip = Me.ActiveControl.GetType.Name
            If IntroStip = "TextBox" Or IntroStip = "NumTextBox" Or IntroStip = "TugaSifra" Or _
               IntroStip = "StrTextBox" Or IntroStip = "Kluc" Or IntroStip = "OpstTextBox" Or _
               IntroStip = "DatumTextBox" Or IntroStip = "OpstCheckBox" Or IntroStip = "BarTextBox" Then
                SakaIzlez = True
            End If
            If e.KeyCode = Keys.F2 Then
                e.Handled = True
            ElseIf e.KeyCode = Keys.F11 Then
                Call StesniRasiriForma()
                e.Handled = True
            ElseIf e.KeyCode = Keys.Escape Then
                If PocnaPecatenje Then
                    BaraPrekin = True
                    e.Handled = True
                ElseIf EscapeZatvoriForma Then
                    e.Handled = True
                    Me.Close()
                End If
            ElseIf e.KeyCode = Keys.End Then
                If PocnaPecatenje Then
                    BaraPrekin = True
                    e.Handled = True
                End If
            ElseIf e.KeyCode = Keys.F8 Then
                Call IzleziOdPole()
                ' Skipped while a run is active, so F8 cannot start a nested run through the
                ' DoEvents in CistoIzvrsiPrikaz.
                If PocnaPecatenje = False Then Me.CistoIzvrsiPrikaz(True, SpecFormatPrikaz.Neutralen)
                e.Handled = True
            ElseIf e.KeyCode = Keys.Up Then
                If MozePreviewNavig() = False Then
                    'Ne navigira
                ElseIf Me.ActiveControl.TabIndex > 0 And SakaIzlez Then
                    SendKeys.Send("+" & vbTab)
                    e.Handled = True
                End If
            ElseIf e.KeyCode = Keys.Down Then
                If MozePreviewNavig() = False Then
                    'Ne navigira
                ElseIf Me.ActiveControl.TabIndex > 0 And SakaIzlez Then
                    SendKeys.Send(vbTab)
                    e.Handled = True
                End If
            End If
        Catch Ex As Exception
            MessageBox.Show(Ex.GetBaseException.ToString & " " & Ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Form height applied at load and in SrediNaEnter; KonfDefVisinaForma unless overridden.
    ''' </summary>
    Protected Overridable Function TocnaVisina() As Integer        'FOUND IN PODGOPST
        Return KonfDefVisinaForma
    End Function

    Protected Overridable Function TocnaSirinaLevPanel() As Integer        'FOUND IN PODGOPST
        Return KonfSirinaLevPanel
    End Function

    Protected Overrides Sub SrediNaEnter()       'FOUND IN PODGOPST
        ' Height is reset first, so the growth below is measured from the base height every time.
        Me.Height = TocnaVisina()
        ' Unlike NamestiGrupaPrikaziNa, this places the group 20 above cmdPrikazi even where it lay
        ' lower; where a group of the screen's own in its column reaches lower than that, the form
        ' grows so that it starts 5 below that group (a screen that hides it stays as it is).
        Dim Dolu As Integer = pnlLev.Controls.OfType(Of GroupBox)().Where(Function(g) grpKadePrikazi.Visible AndAlso g IsNot grpKadePrikazi AndAlso g.Visible AndAlso g.Left < grpKadePrikazi.Right AndAlso g.Right > grpKadePrikazi.Left).Select(Function(g) g.Bottom + 5).DefaultIfEmpty(0).Max()
        ' For example, another group ending at 400 gives Dolu 405. With a group height of 190, an
        ' offset of 20 and Show at y 560, the form grows by 405+190+20-560 = 55. Show, anchored to
        ' the bottom, moves to 615, and the group lands at 615-20-190 = 405.
        Me.Height += Math.Max(0, Dolu + grpKadePrikazi.Height + KonfOffOdKopcinjaNagore - cmdPrikazi.Location.Y)
        grpKadePrikazi.Location = New Point(grpKadePrikazi.Location.X, cmdPrikazi.Location.Y - KonfOffOdKopcinjaNagore - grpKadePrikazi.Height)
    End Sub
    Protected Overrides Function DefMeniLevo() As String()       'FOUND IN PODGOPST
        DefMeniLevo = New String() {"", "a-pregorg", "a-pregart", "a-pregtipdok", "a-pregkomint", _
                                    "a-pregpgr", "a-preggr", "a-pregtar", "a-pregtipnal", "a-pregkto"}
    End Function

    ''' <summary>
    ''' Focusing cmdPrikazi makes the current field validate before F8 starts the run.
    ''' </summary>
    Private Sub IzleziOdPole()
        Me.ActiveControl = cmdPrikazi
    End Sub

#End Region

#Region " Form Start Data Calls and Methods "

    ''' <summary>
    ''' Blocks every close request, including the window's close box, while a run is loading data.
    ''' </summary>
    Private Sub frm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If bPocnaPodg Then
            Msg.Kazi("nemoze-izlez-podg")
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' DoEvents first lets a pending Escape or End set BaraPrekin. The request is consumed at once
    ''' and confirmed with the user, defaulting to No, and True is returned only on confirmation.
    ''' </summary>
    Public Overrides Function SakaPrekin() As Boolean
        System.Windows.Forms.Application.DoEvents()
        If BaraPrekin Then
            BaraPrekin = False
            If Msg.Norrelor("pec-prekin", DaNe.Ne, False) Then
                Return True
            End If
        End If
        Return False
    End Function

    Private Sub MojTabCel_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MojTabCel.SelectedIndexChanged
        CistoSelectedIndexChanged(MojTabCel.SelectedTab)
    End Sub

    ''' <summary>
    ''' Recurses through group boxes, tab pages, tab controls and panels by type name, and has each
    ''' OpstChkListBox re-check its remembered items.
    ''' </summary>
    Public Shared Sub CistoSelectedIndexChanged(ByVal MojContainer As Control)
        'Ova mora da bide Shared zosto go povikuva Ini.vb dokolku ima zacuvano checkirawe vo bihejvioralCheckedListBox-ovi
        Dim mojKonc As Control
        Dim stip As String
        Dim MaskMozaCL As OpstChkListBox
        For Each mojKonc In MojContainer.Controls
            stip = mojKonc.GetType.Name
            If stip = "GroupBox" Or stip = "OpstMaskTabPage" Or stip = "OpstEdenTabPage" Or _
               stip = "TabControl" Or stip = "Panel" Then 'pnlButtons
                Call CistoSelectedIndexChanged(mojKonc)
            ElseIf stip = "OpstChkListBox" Then
                MaskMozaCL = CType(mojKonc, OpstChkListBox)
                MaskMozaCL.CekirajPoZapameteno()
            End If
        Next mojKonc
    End Sub

    ''' <summary>
    ''' Depth-first search for the first focusable control. Labels are skipped, a radio button
    ''' counts only when checked, and any other control counts unless setting ActiveControl throws.
    ''' True stops the recursion all the way up.
    ''' </summary>
    Private Function SetPrvaAktKontrola(ByVal MojContainer As Control) As Boolean
        For Each mojKonc As Control In MojContainer.Controls
            Dim stip As String = mojKonc.GetType.Name
            If stip = "GroupBox" Or stip = "OpstMaskTabPage" Or stip = "OpstEdenTabPage" Or _
               stip = "TabControl" Or stip = "Panel" Then 'pnlButtons
                If SetPrvaAktKontrola(mojKonc) Then
                    Return True
                End If
            ElseIf TypeOf mojKonc Is Label Then
                'Ovie Su go Eksepsot 
            ElseIf stip = "OpstRadioButton" Then
                Dim mojRadio As OpstRadioButton = CType(mojKonc, OpstRadioButton)
                If mojRadio.Checked Then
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

    ''' <summary>
    ''' Same run as Show, but always with text output.
    ''' </summary>
    Private Sub btnTxt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTxt.Click
        Call CistoIzvrsiPrikaz(True, SpecFormatPrikaz.VoTxtFormat)
    End Sub

    ''' <summary>
    ''' Opens the preference chooser at the opc button, only when preferences are allowed.
    ''' </summary>
    Private Sub cmdUserPref_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUserPref.Click
        If Zemi.UsrPreferDozv = "D" Then
            Dim MojIUPFor As IzborUsrPrefer
            MojIUPFor = New IzborUsrPrefer
            MojIUPFor.ZemiIzborUserPref(cmdUserPref, New Point(0, 0), Me, Me.ImeInterno)
        End If
    End Sub

    ''' <summary>
    ''' Restores remembered checks on the first tab page at the first paint only. Later tab switches
    ''' do this through MojTabCel_SelectedIndexChanged.
    ''' </summary>
    Private Sub Me_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        If PustenPaint = False Then
            PustenPaint = True
            If Not (MojTabCel.TabPages Is Nothing) Then
                If MojTabCel.TabPages.Count = 0 Then
                    Exit Sub
                Else
                    CistoSelectedIndexChanged(MojTabCel.TabPages(0))
                End If
            End If
        End If
    End Sub

#End Region

#Region " Form Vna Form Routines "

    ''' <summary>
    ''' Shared background for the form and both panels, readable without an instance.
    ''' </summary>
    Public Shared ReadOnly Property BojaPozadinaPodg() As System.Drawing.Color
        Get
            Return Color.FromArgb(204, 232, 214)
        End Get
    End Property

#End Region

#Region "UDF"
    ''' <summary>
    ''' Backing table for cboUDF. Row 0 is a blank entry, so SelectedIndex 0 means no UDF is chosen.
    ''' </summary>
    Private UDFdt As New DataTable("UDF")
    ''' <summary>
    ''' Adds the three columns to UDFdt each time it runs, so it runs once per form; a second call
    ''' would hit duplicate column names.
    ''' </summary>
    Private Sub PopolniUDF()
        Dim sNaslov As String
        Dim sProcedura As String
        Dim sNaslovYKR As String
        Me.cboUDF.Items.Clear()
        With UDFdt.Columns
            .Add("Naslov", GetType(String))
            .Add("Procedura", GetType(String))
            .Add("XML", GetType(String))
        End With
        Dim red As DataRow
        Dim red2 As DataRow
        red = UDFdt.NewRow
        red("Naslov") = ""
        red("Procedura") = ""
        red("XML") = ""
        UDFdt.Rows.Add(red)
        ' Uses the connection cn as it stands. The reader is closed on both the success and the
        ' error path.
        Dim cmdRedovi As New SqlClient.SqlCommand
        Dim Readeri As SqlClient.SqlDataReader = Nothing
        Try
            With cmdRedovi
                .Connection = cn
                .CommandType = CommandType.StoredProcedure : .CommandText = "sp_Daj_UDFIzv"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Meni", bAktMoznost))
            End With

            Readeri = cmdRedovi.ExecuteReader
            Dim IsalUDF As Boolean = False
            While Readeri.Read
                ' Titles are upper-cased and trimmed for display, and the XML column becomes the
                ' combo's value.
                sNaslov = UCase(Konv.ObjVoStr(Readeri.Item("Naslov"))).Trim
                sProcedura = Konv.ObjVoStr(Readeri.Item("Procedura")).Trim
                sNaslovYKR = Konv.ObjVoStr(Readeri.Item("XML")).Trim
                red2 = UDFdt.NewRow
                red2("Naslov") = sNaslov
                red2("Procedura") = sProcedura
                red2("XML") = sNaslovYKR
                UDFdt.Rows.Add(red2)
                IsalUDF = True
            End While

            ' The combo is bound only when at least one row came back. Otherwise, and on any
            ' database error, it is hidden.
            If IsalUDF Then
                With cboUDF
                    .DataSource = UDFdt
                    .DisplayMember = UDFdt.Columns("Naslov").ToString
                    .ValueMember = UDFdt.Columns("XML").ToString
                End With
            Else
                Me.cboUDF.Visible = False
            End If

            Readeri.Close()
        Catch ex As Exception
            Try
                Readeri.Close()
            Catch

            End Try
            'vo sekoj slucaj dokolku ima problem so bazata - Zatoa trebaLAT
            Me.cboUDF.Visible = False           'Samo ako ne doagja do baza
        End Try

    End Sub

    ''' <summary>
    ''' Choosing a real UDF entry switches output to the grid; returning to the blank entry switches
    ''' it to preview.
    ''' </summary>
    Private Sub cboUDF_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboUDF.Validated
        If Me.cboUDF.SelectedIndex > 0 Then
            btnEkran.Checked = True
        Else
            btnPreview.Checked = True
        End If
    End Sub

#End Region

#Region "SakamIzvZaOrgEd"
    ''' <summary>
    ''' Entries checked one by one in CistoIzvrsiPrikaz. Nothing or an empty array falls back to the
    ''' IzvestajotESoOrgEd rule.
    ''' </summary>
    Private bSakamIzvZaOrgEd() As String = Nothing
    Private bIzvestajotESoOrgEd As Boolean = False

    ''' <summary>
    ''' Gate called first in CistoIzvrsiPrikaz; False stops the run.
    ''' </summary>
    Protected Overridable Function IzvrsiPredPrikaz() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The setter copies Value element by element and reallocates only when the length differs, so
    ''' later edits to the caller's array do not reach it. The getter returns the internal array
    ''' itself.
    ''' </summary>
    Public Property SakamIzvZaOrgEd() As String()
        Get
            Return bSakamIzvZaOrgEd
        End Get
        Set(ByVal Value As String())
            Dim num As Integer
            If Value Is Nothing Then
                bSakamIzvZaOrgEd = Nothing
            Else
                Dim uppr As Integer = UBound(Value)

                If bSakamIzvZaOrgEd Is Nothing OrElse (Value.Length <> bSakamIzvZaOrgEd.Length) Then
                    ReDim bSakamIzvZaOrgEd(uppr)
                End If
                For num = 0 To uppr
                    bSakamIzvZaOrgEd(num) = Value(num)
                Next num
            End If
        End Set
    End Property

    ''' <summary>
    ''' When True and SakamIzvZaOrgEd is empty, users with view restrictions cannot run the report.
    ''' </summary>
    Public Property IzvestajotESoOrgEd() As Boolean
        Get
            Return bIzvestajotESoOrgEd
        End Get
        Set(ByVal Value As Boolean)
            bIzvestajotESoOrgEd = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Forces grid output by checking it and hiding the preview, print and Excel buttons.
    ''' </summary>
    Public Sub SamoEkran_i_Def()
        btnEkran.Checked = True
        btnPreview.Visible = False
        btnPrint.Visible = False
        btnXLS.Visible = False
    End Sub

    ''' <summary>
    ''' Once txtMaf validates, focus goes to the remembered control, or to the first text control of
    ''' pnlLev. txtMaf then leaves the tab order, so tabbing does not return to it.
    ''' </summary>
    Private Sub txtMaf_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMaf.Validated
        If bSpecKontrola Is Nothing Then
            bSpecKontrola = EkranOpst.NajdiPrvaTextKontrola(pnlLev)
        End If
        Me.ActiveControl = bSpecKontrola
        Me.txtMaf.TabStop = False
    End Sub

End Class
