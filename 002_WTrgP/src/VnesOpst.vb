' Provides a base data-entry form that edits one BazaOpstObj and adds a shared row of buttons and
' keyboard shortcuts for confirming, confirming with printing, cancelling, deleting, navigating,
' preview and closing. A constructor stores the object and the button flags through DrugoInic, and
' the Load handler lays out the derived screen and then the common buttons. Button clicks,
' F2/F3/F8/Escape/Alt+E keys and the '*' key all lead to Ponisti_Akc, Potvrdi_Akc, CistoBrisi or
' ZavrsiForma. Those methods read MojObj.SostObj and MojObj.CepnatObj and call overridable hooks,
' so derived forms can veto, print or reset the screen.
Imports System.ComponentModel

Public Class VnesOpst

    ''' <summary>
    ''' Invisible-to-layout label that takes focus first after Load; its Validated handler then
    ''' moves focus to the real first field.
    ''' </summary>
    Private WithEvents txtMaf As New Label
    ''' <summary>
    ''' Control that receives focus after txtMaf is validated; captured from ActiveControl in Load,
    ''' or searched with NajdiPrvaTextKontrola when that was Nothing.
    ''' </summary>
    Private bSpecKontrola As Control
    ''' <summary>
    ''' When False, Potvrdi_Akc refuses to save a new or loaded object and cancels unconditionally
    ''' instead.
    ''' </summary>
    Private MozeDaEditira As Boolean = True

    Public Enum SpecijalniIzlezniZnaci
        Zvezda
        KosaCrta
        Nisto
    End Enum
    ''' <summary>
    ''' Set by the KeyPress handler to record which special key triggered the last confirm; reset to
    ''' Nisto on every key press.
    ''' </summary>
    Private bSpecijalenZnak As SpecijalniIzlezniZnaci = SpecijalniIzlezniZnaci.Nisto

#Region "Kopci"
    ''' <summary>
    ''' Pixel layout for the button row: top is form height minus 65, the first button starts 16
    ''' from the left, each slot is 75 wide plus a 10 gap, navigation buttons are 36 wide, and all
    ''' are 35 high.
    ''' </summary>
    Private KonfPrvCmdOdDolu As Integer = 65
    Private KonfPrvCmdOdLevo As Integer = 16
    Private KonfSledenCmdOdLevo As Integer = 10
    Private KonfCmdVisina As Integer = 35
    Private KonfCmdSirina As Integer = 75
    Private KonfCmdNavigSirina As Integer = 36
    ''' <summary>
    ''' True only while Potvrdi_Akc is waiting on MojObj.Zacuvaj.
    ''' </summary>
    Private bVoFazaNaAzuriranje As Boolean = False
    Private WithEvents cmdPotv As New System.Windows.Forms.Button
    Private WithEvents cmdPotvPec As New System.Windows.Forms.Button
    Private WithEvents cmdPonisti As New System.Windows.Forms.Button
    Private WithEvents cmdKraj As New System.Windows.Forms.Button
    Protected WithEvents cmdNapred As New System.Windows.Forms.Button
    Protected WithEvents cmdNazad As New System.Windows.Forms.Button
    Protected WithEvents cmdPrv As New System.Windows.Forms.Button
    Protected WithEvents cmdPosleden As New System.Windows.Forms.Button
    Private WithEvents cmdBrisi As New System.Windows.Forms.Button
    Private WithEvents cmdPreg As New System.Windows.Forms.Button
    Protected WithEvents MojTabCel As New TabControl()
    ''' <summary>
    ''' The four bIma flags decide which buttons are drawn and added, and whether F3, F8, F2 and '*'
    ''' act or are swallowed.
    ''' </summary>
    Private bImaPotvPec As Boolean = False ' od 1.2
    Private bImaKopceBrisi As Boolean = False
    ''' <summary>
    ''' When True, the form closes itself after each confirm, cancel or delete.
    ''' </summary>
    Private bEdnokraten As Boolean = False
    Private bImaPotv As Boolean = True
    Private bImaF2 As Boolean = True
#End Region

#Region "Promenlivi za realizacija na funkcioni prasanja na naveduvanje na vrednosti"
    ''' <summary>
    ''' When True, a successful confirm also prints even if the plain confirm button or F8 was used.
    ''' </summary>
    Public SepakPecatiDivo As Boolean = False  'dali sepak posle da se pecati?

#End Region


    ''' <summary>
    ''' Wait message shown during saving, printing and deleting; created in DrugoInic for this form.
    ''' </summary>
    Private PorakaCekaj As JaviPor

#Region "Glavni property-a"

    ''' <summary>
    ''' The data object being edited; its SostObj state and CepnatObj flag drive every confirm,
    ''' cancel, delete and close decision.
    ''' </summary>
    Private WithEvents MojObj As BazaOpstObj

#End Region

#Region "Noviot Close"
#End Region

#Region "Konstruktori"
    ''' <summary>
    ''' Default form: confirm, cancel (F2) and delete buttons, no confirm-and-print, size left to
    ''' the designer.
    ''' </summary>
    Public Sub New(ByVal OpstObjekt As BazaOpstObj, ByVal AktMoznost As String)
        MyBase.New(AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        DrugoInic(OpstObjekt, 0, 0, False, True, True, True)
    End Sub
    ''' <summary>
    ''' Form with confirm-and-print and delete buttons but without the plain confirm and cancel (F2)
    ''' buttons.
    ''' </summary>
    Public Sub New(ByVal OpstObjekt As BazaOpstObj, ByVal AktMoznost As String, ByVal OpcTip As String)
        MyBase.New(AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        DrugoInic(OpstObjekt, 0, 0, True, True, False, False)
    End Sub
    ''' <summary>
    ''' Like the default form, but the delete button is shown only when ImaKopceBrisi is True.
    ''' </summary>
    Public Sub New(ByVal OpstObjekt As BazaOpstObj, ByVal AktMoznost As String, ByVal ImaKopceBrisi As Boolean)
        MyBase.New(AktMoznost)
        InitializeComponent()
        DrugoInic(OpstObjekt, 0, 0, False, ImaKopceBrisi, True, True)
    End Sub

    ''' <summary>
    ''' Default button set with an explicit size; a width or height of zero or less keeps the
    ''' designer value.
    ''' </summary>
    Public Sub New( _
            ByVal OpstObjekt As BazaOpstObj, _
            ByVal SirinaForma As Integer, _
            ByVal VisinaForma As Integer, _
            ByVal AktMoznost As String)
        MyBase.New(AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        DrugoInic(OpstObjekt, SirinaForma, VisinaForma, False, True, True, True)
    End Sub
    ''' <summary>
    ''' Default button set, with the confirm-and-print button and F3/'*' shortcuts enabled by
    ''' ImaPotvPec.
    ''' </summary>
    Public Sub New( _
                    ByVal OpstObjekt As BazaOpstObj, ByVal ImaPotvPec As Boolean, ByVal AktMoznost As String)
        MyBase.New(AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        DrugoInic(OpstObjekt, 0, 0, ImaPotvPec, True, True, True)
    End Sub

    'V2.2
    Public Sub New( _
            ByVal OpstObjekt As BazaOpstObj, _
            ByVal SirinaForma As Integer, _
            ByVal VisinaForma As Integer, _
            ByVal ImaPotvPec As Boolean, _
            ByVal AktMoznost As String)
        ' Combines an explicit size with the ImaPotvPec choice; other buttons use the defaults.
        MyBase.New(AktMoznost)
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        DrugoInic(OpstObjekt, SirinaForma, VisinaForma, ImaPotvPec, True, True, True)
    End Sub

#End Region

    ''' <summary>
    ''' The Protected Overridable members below are hooks with empty or permissive defaults that
    ''' derived forms override to print, draw controls, reset the screen or veto an action.
    ''' </summary>
    Protected Overridable Sub PecatiTekObjekt()
    End Sub
    Protected Overridable Sub DrugoLoad()
    End Sub
    Protected Overridable Sub NacrtajEkran()
    End Sub
    Protected Overridable Sub OdPocetok()
    End Sub
    ''' <summary>
    ''' Returning False stops a delete with a no-privilege message after the menu-level permission
    ''' already passed.
    ''' </summary>
    Protected Overridable Function BrisiProverkaPrivil() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Returning False stops Potvrdi_Akc before saving and appends the not-entered text to the
    ''' status bar.
    ''' </summary>
    Protected Overridable Function DrugoProveriAkc() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Returning False stops Ponisti_Akc after its confirmation question, leaving the screen as it
    ''' is.
    ''' </summary>
    Protected Overridable Function DrugoProveriPonisti() As Boolean
        Return True
    End Function

    Public Property Ednokraten() As Boolean
        Get
            Ednokraten = bEdnokraten
        End Get
        Set(ByVal Vrednost As Boolean)
            bEdnokraten = Vrednost
        End Set
    End Property
    ''' <summary>
    ''' Shared constructor tail: stores the object, applies any positive size, records which buttons
    ''' exist and creates the wait message; all of this must happen before Load reads the flags.
    ''' </summary>
    Private Sub DrugoInic( _
            ByVal OpstObjekt As BazaOpstObj, _
            ByVal SirinaForma As Integer, ByVal VisinaForma As Integer, ByVal ImaPotvPec As Boolean, _
            ByVal ImaKopceBrisi As Boolean, ByVal ImaKopcePotv As Boolean, ByVal ImaKopceF2 As Boolean)
        MojObj = OpstObjekt
        If VisinaForma > 0 Then
            Me.Height = VisinaForma
        End If
        If SirinaForma > 0 Then
            Me.Width = SirinaForma
        End If
        bImaPotv = ImaKopcePotv
        bImaF2 = ImaKopceF2
        bImaPotvPec = ImaPotvPec
        bImaKopceBrisi = ImaKopceBrisi
        PorakaCekaj = New JaviPor(JaviPor.OpasNivo.Azuriranje, Me, _
        JaviPor.JaviDodOpc.Nisto)
    End Sub

    ''' <summary>
    ''' Asks for confirmation when MojObj.CepnatObj is set, using the change-cancel text for an
    ''' object loaded from the database and the entry-cancel text otherwise; with no pending change
    ''' it closes without asking. Returns whether the form was cleaned up and disposed.
    ''' </summary>
    Private Function ZavrsiForma() As Boolean
        Dim bDaliZatvori As Boolean = True
        If MojObj.CepnatObj Then
            If MojObj.SostObj = SostDataObj.DefiniranOdBaza Then
                bDaliZatvori = Msg.Norrelor("ponisti-izm", DaNe.Ne)
            Else
                bDaliZatvori = Msg.Norrelor("ponisti-vns", DaNe.Ne)
            End If
        End If
        ' StabilenE is cleared on every user action in this form, before any outcome is known.
        StabilenE = False
        If bDaliZatvori Then
            CloseIscisti()
            Me.Dispose()
        End If
        Return bDaliZatvori
    End Function

    Public Overridable Sub CloseIscisti()
    End Sub
    ''' <summary>
    ''' Cancels the close when the user declines to discard pending changes in ZavrsiForma.
    ''' </summary>
    Private Sub frmArt_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        e.Cancel = Not ZavrsiForma()
    End Sub

    ''' <summary>
    ''' Layout order matters: the height is fixed first because NacrtajZaednicki places buttons
    ''' relative to Me.Height, and the derived NacrtajEkran runs before the common buttons are
    ''' added.
    ''' </summary>
    Private Sub MaskOpst_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' ***** Aktiviraj iskumena forma *****
        ' **** Formata ja prikazhuvame zatoa shto ja skrivame pri
        ' crtanjeto
        SuspendLayout()

        ' ***** Odredi gi geometrijata na formata *****
        Me.Height = KonfDefVisinaForma

        ' ***** Odredi gi osnovnite karakteristiki *****
        Font = New System.Drawing.Font(KonfDefFontForma, KonfDefTockiFont)

        ' ***** Od virtuelnata --> ekransko *****
        NacrtajEkran()

        NacrtajZaednicki()

        ' ***** Nema vrakjanje se vo pozadina *****
        ResumeLayout(False)

        NajdiLocation()
        ' KeyPreview lets the form's KeyUp and KeyPress handlers see F2, F3, F8, Escape and '*'
        ' before the focused control does.
        KeyPreview = True

        DrugoLoad()

        ' ***** Se zema prvata kontrola ******
        bSpecKontrola = ActiveControl


        ' Unless the parameter is "D", focus is parked on txtMaf so its Validated event later
        ' moves focus to bSpecKontrola.
        If TekParam.OstaviProblemServicePack10 <> "D" Then
            Controls.Add(txtMaf)
            Me.ActiveControl = txtMaf
        End If
        DodeliHandleri(Me)
    End Sub

    ''' <summary>
    ''' Places the common buttons left to right; OffNavig shifts later buttons right. Without
    ''' confirm-and-print: confirm 16, cancel 101, delete 186, navigation from 271. With it,
    ''' OffNavig grows by 85, so confirm-and-print sits at 101 and cancel (also slot 1) moves to
    ''' 186.
    ''' </summary>
    Private Sub NacrtajZaednicki()
        Me.BackColor = Color.FromArgb(214, 214, 231)
        Dim OffNavig As Integer
        If bImaPotv = True Then
            SledenButton("cmd-potv", cmdPotv, 0, 101, OffNavig, PatekaExe + "4.ico")
        End If

        ' 1.2 =================> cmdPotvPec
        If bImaPotvPec = True Then
            System.Diagnostics.Debug.WriteLine("DEB BAG crtam cmd-potv-pec-zv")
            SledenButton("cmd-potv-pec-zv", cmdPotvPec, 1, 102, OffNavig, PatekaExe + "printers2.ico")
            ' Confirm-and-print shares slot 1 with cancel, so every later button is pushed one
            ' full slot (75 + 10 = 85) to the right.
            OffNavig = OffNavig + KonfCmdSirina + KonfSledenCmdOdLevo
        End If

        If bImaF2 = True Then
            SledenButton("cmd-poni", cmdPonisti, 1, 103, OffNavig, PatekaExe + "nov.ico")
        End If

        If bImaKopceBrisi = True Then
            SledenButton("cmd-brisi", cmdBrisi, 2, 104, OffNavig, PatekaExe + "Rec1.ico")
        End If


        ' -------------------------------------------------------------------
        If MozeKopceNavig() Then
            NavigButton("cmd-prv", cmdPrv, 3, 105, OffNavig, PatekaExe + "prv.gif")
            NavigButton("cmd-nazad", cmdNazad, 3, 106, OffNavig, PatekaExe + "prethoden.gif")
            NavigButton("cmd-napred", cmdNapred, 3, 107, OffNavig, PatekaExe + "nareden.gif")
            NavigButton("cmd-posleden", cmdPosleden, 3, 108, OffNavig, PatekaExe + "posleden.gif")
            OffNavig += KonfSledenCmdOdLevo
        End If

        ' -------------------------------------------------------------------
        If MozeKopcePregled() Then
            ' Preview uses slot 3 plus the navigation offset: 16 + 255 + 154 = 425 when navigation
            ' is shown and no print button.
            SledenButton("cmd-preg", cmdPreg, 3, 109, OffNavig, PatekaExe + "90.ico")
        End If

        ' The close button is always drawn, in slot 4 plus the accumulated offset, e.g. 16 + 340 +
        ' 154 = 510.
        SledenButton("cmd-kraj", cmdKraj, 4, 110, OffNavig, PatekaExe + "2.ico")

        ' 1.2 =================> cmdPotvPec
        If bImaPotv = True Then
            Controls.Add(cmdPotv)
        Else
            cmdPotv.Visible = False
        End If
        If bImaPotvPec = True Then
            Controls.Add(cmdPotvPec)
        Else
            cmdPotvPec.Visible = False
        End If
        If bImaF2 = True Then
            Controls.Add(cmdPonisti)
        Else
            cmdPonisti.Visible = False
        End If
        If bImaKopceBrisi = True Then
            Controls.Add(cmdBrisi)
        End If

        If MozeKopceNavig() Then
            Controls.AddRange(New System.Windows.Forms.Control() _
                                {cmdPrv, cmdNazad, cmdNapred, cmdPosleden})
        End If

        Controls.Add(cmdKraj)
        If MozeKopcePregled() Then
            Controls.Add(cmdPreg)
        End If

        ' These buttons do not trigger validation of the field being edited, so cancelling,
        ' closing or navigating works even when the current field holds invalid input.
        cmdPonisti.CausesValidation = False
        cmdPreg.CausesValidation = False
        cmdKraj.CausesValidation = False
        cmdBrisi.CausesValidation = False
        cmdPrv.CausesValidation = False
        cmdNazad.CausesValidation = False
        cmdNapred.CausesValidation = False
        cmdPosleden.CausesValidation = False

    End Sub

    ''' <summary>
    ''' Positions a full-width button at KonfPrvCmdOdLevo + KojButton * 85 + OffNavig, 65 pixels
    ''' above the form bottom, anchored bottom-left so it follows resizing; the caption comes from
    ''' resTek by key and the image is loaded from the file path.
    ''' </summary>
    Private Sub SledenButton(ByVal Kod As String, ByVal cmd As Button, _
    ByVal KojButton As Integer, ByVal MojTabIndex As Integer, ByVal OffNavig As Integer, _
    ByVal KojaSlika As String)
        Dim PModuloLevo As Integer = KonfPrvCmdOdLevo + KojButton * _
                (KonfCmdSirina + KonfSledenCmdOdLevo) + OffNavig
        Dim VisinaForma As Integer = Me.Height - KonfPrvCmdOdDolu
        cmd.Location = New System.Drawing.Point(PModuloLevo, VisinaForma)
        cmd.Size = New System.Drawing.Size(KonfCmdSirina, KonfCmdVisina)
        cmd.Text = resTek.GetString(Kod)
        cmd.TabIndex = MojTabIndex
        cmd.BackColor = Color.FromArgb(189, 189, 214)
        cmd.FlatStyle = FlatStyle.Popup
        cmd.Image = System.Drawing.Image.FromFile(KojaSlika)
        cmd.ImageAlign = System.Drawing.ContentAlignment.BottomRight
        cmd.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        cmd.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or AnchorStyles.Left
    End Sub
    ''' <summary>
    ''' Like SledenButton but 36 wide and without the colour and alignment settings; OffNavig is
    ''' ByRef and grows by 36 so consecutive navigation buttons do not overlap.
    ''' </summary>
    Private Sub NavigButton( _
            ByVal Kod As String, ByVal cmd As Button, _
                                       ByVal KojButton As Integer, _
                                       ByVal MojTabIndex As Integer, _
                                       ByRef OffNavig As Integer, _
                                       ByVal KoeSlice As String)
        Dim PocLevo As Integer = KonfPrvCmdOdLevo + KojButton * _
                                                       (KonfCmdSirina + KonfSledenCmdOdLevo) + _
                                                       OffNavig
        Dim VisinaForma As Integer = Me.Height - KonfPrvCmdOdDolu
        cmd.Location = New System.Drawing.Point(PocLevo, VisinaForma)
        cmd.Size = New System.Drawing.Size(KonfCmdNavigSirina, KonfCmdVisina)
        cmd.Text = resTek.GetString(Kod)
        cmd.TabIndex = MojTabIndex

        cmd.Image = System.Drawing.Image.FromFile(KoeSlice)
        cmd.FlatStyle = FlatStyle.Popup
        cmd.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or AnchorStyles.Left

        OffNavig += KonfCmdNavigSirina
    End Sub

    ''' <summary>
    ''' Cancels with the usual confirmation question.
    ''' </summary>
    Protected Sub Ponisti_Akc()
        Ponisti_Akc(False)
    End Sub
    ''' <summary>
    ''' With BezUslovno False, a new object that has pending changes needs a Yes before it is
    ''' discarded; an object loaded from the database is reset without asking. The derived veto
    ''' still applies, then the status text reflects the state and OdPocetok resets the screen.
    ''' </summary>
    Protected Sub Ponisti_Akc(ByVal BezUslovno As Boolean)
        StabilenE = False
        ' **** Akcija so ponishtuvanje
        If BezUslovno = False Then
            'Pomesteno pred btnPonisti.Click eden CAS!
            If MojObj.SostObj = SostDataObj.DefiniranNov Then
                If MojObj.CepnatObj Then
                    If Msg.Norrelor("dali-moze-bris", DaNe.Ne) = False Then
                        Exit Sub
                    End If
                End If
            End If
        End If
        If Not DrugoProveriPonisti() Then
            Exit Sub
        End If

        If MojObj.SostObj = SostDataObj.DefiniranOdBaza Then
            oForm.staPrv.Panels(0).Text = resTek.GetString("neizmeneto")
        Else
            oForm.staPrv.Panels(0).Text = resTek.GetString("nevneseno")
        End If
        OdPocetok()
        If bEdnokraten Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Confirms the current object: permission check, derived validation, save through
    ''' MojObj.Zacuvaj, then status text, post-processing, optional printing and screen reset.
    ''' DaliPec True requests printing after a successful save.
    ''' </summary>
    Private Sub Potvrdi_Akc(ByVal DaliPec As Boolean)
        ' **** Proveri dali ima dozvola da moze da vnesuva ******
        If Not MozeDaEditira Then
            If MojObj.SostObj = SostDataObj.DefiniranNov _
             OrElse MojObj.SostObj = SostDataObj.DefiniranOdBaza _
             Then
                Korisnik.JaviNeMoze()
                Ponisti_Akc(True)
                Exit Sub
            End If
        End If

        StabilenE = False
        If Not DrugoProveriAkc() Then
            oForm.staPrv.Panels(0).Text += "   - " + resTek.GetString("nevneseno")
            Exit Sub
        End If
        ' The state is read before saving because Zacuvaj can change it; the status text and
        ' NaknadniObr need to know whether this was an update or a new entry.
        Dim SostDoAzur As SostDataObj
        Dim Por As Greski

        oForm.staPrv.Panels(1).Text = ""

        bVoFazaNaAzuriranje = True
        PorakaCekaj.Javi()
        ' DoEvents lets the wait message paint before the save blocks the UI thread.
        System.Windows.Forms.Application.DoEvents()

        SostDoAzur = MojObj.SostObj()
        Try
            If Not MojObj.Zacuvaj(Por) Then

                ' The error text from Por is preferred; MojObj.PrvaGreska is used only when Por
                ' carries an empty message.
                If Por.Poraka <> "" Then
                    MessageBox.Show(Por.Poraka)
                Else
                    If MojObj.PrvaGreska.Poraka <> "" Then
                        MessageBox.Show(MojObj.PrvaGreska.Poraka)
                    End If
                End If

                If SostDoAzur = SostDataObj.DefiniranOdBaza Then
                    oForm.staPrv.Panels(0).Text = resTek.GetString("neizmeneto")
                Else
                    oForm.staPrv.Panels(0).Text = resTek.GetString("nevneseno")
                End If
            Else   'ako e Zacuvano
                If SostDoAzur = SostDataObj.DefiniranOdBaza Then
                    oForm.staPrv.Panels(0).Text = resTek.GetString("izmeneto")
                Else
                    oForm.staPrv.Panels(0).Text = resTek.GetString("vneseno")
                End If
                ' NaknadniObr receives the pre-save state, e.g. DefiniranOdBaza for an update even
                ' if the object's state has since changed.
                MojObj.NaknadniObr(SostDoAzur)

                If DaliPec OrElse SepakPecatiDivo Then 'SepakPecatiDivo true za Mobile,, ne mi treba bukvalna realizacija kako vo Opst (ce moze i taka da se napravi)
                    PorakaCekaj.JaviPecatenjeVoTek()
                    ' A printing failure only shows GrPec; the save has already succeeded and the
                    ' screen reset below still runs.
                    Try
                        PecatiTekObjekt()
                    Catch Ex As Exception
                        Msg.Por("GrPec")
                    End Try
                End If

                DrugoSrabotiPoPec()
                ' A failing reset shows GrOdPoc but still lets DrugoSrabotiMirnaSost run.
                Try
                    OdPocetok()
                Catch Ex As Exception
                    Msg.Por("GrOdPoc")
                End Try
                DrugoSrabotiMirnaSost()

            End If

        Catch ex As Exception
            Msg.Por("GrAzur")
        End Try

        bVoFazaNaAzuriranje = False
        PorakaCekaj.Brisi()

        ' A single-use form closes even when the save failed.
        If bEdnokraten Then
            Me.Close()
        End If
    End Sub

#Region "Glaven StaticBuildIn Click Event na Kopcite vo maskata"


    Private Sub cmdPotvPec_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPotvPec.Click
        Potvrdi_Akc(True)
    End Sub

    Private Sub cmdPotv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPotv.Click
        Potvrdi_Akc(False)
    End Sub


    Private Sub cmdPonisti_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPonisti.Click
        Ponisti_Akc()
    End Sub

    Private Sub cmdKraj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKraj.Click
        ZavrsiForma()
    End Sub

    Private Sub cmdPreg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPreg.Click
        CistPregled()
    End Sub
    ''' <summary>
    ''' Checks the Pregled permission for AktMoznost and reports when it is missing.
    ''' </summary>
    Private Sub CistPregled()
        If Not TekKorisnik.ImaDozvola(AktMoznost, Korisnik.TipOperacija.Pregled) Then
            Korisnik.JaviNeMoze()
            Exit Sub
        End If
    End Sub


    ''' <summary>
    ''' Two permission levels are checked in order: the menu-level Brisenje right first, then the
    ''' derived per-object check in BrisiProverkaPrivil.
    ''' </summary>
    Private Sub cmdBrisi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrisi.Click
        StabilenE = False
        ' **** Proveri prvo dali ima dozvola vo nivo na menu opcija **
        If Not TekKorisnik.ImaDozvola(AktMoznost, Korisnik.TipOperacija.Brisenje) Then
            Korisnik.JaviNeMoze()
            Exit Sub
        End If
        ' **** Proveri dali ima dozvola vo nivo na sekoj artikal ******
        If Not BrisiProverkaPrivil() Then
            Korisnik.NemaPriv()
            Exit Sub
        End If

        CistoBrisi()
    End Sub


#End Region
    ''' <summary>
    ''' An object not loaded from the database is only cancelled, not deleted; otherwise the user
    ''' must confirm, MojObj.Brisi runs behind a wait message, and the screen is reset only when the
    ''' delete succeeds.
    ''' </summary>
    Private Sub CistoBrisi()
        Dim Por As Greski
        ' **** Vo edno krajno vrakji go objektot vo baza. **cista sostojba**
        ' * tj BRISI
        If MojObj.SostObj <> SostDataObj.DefiniranOdBaza Then
            ' **** Aj bidejki go nema vo baza, brisenje e ekvivalentno na Ponistuvanje *******
            Ponisti_Akc()
            Exit Sub
        End If
        If Msg.Norrelor("dali-moze-bris", DaNe.Ne) = False Then Exit Sub
        Me.PorakaCekaj.JaviBrisenje()
        System.Windows.Forms.Application.DoEvents()

        If Not MojObj.Brisi(Por) Then
            oForm.staPrv.Panels(0).Text = resTek.GetString("p-ne") _
                                            + resTek.GetString("izbrisano")
        Else
            ' **Brisheweto e vo red**
            oForm.staPrv.Panels(0).Text = resTek.GetString("izbrisano")
            OdPocetok()
        End If
        Me.PorakaCekaj.BrisiBrisenje()
        If bEdnokraten Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Form-level key handling, enabled by KeyPreview. The focused control's runtime type name
    ''' decides whether arrow keys move between fields (text-style controls) and whether Escape is
    ''' left to a combo box. For F2, F3, F8 and Escape, a True DelegirajKeyUp hands the key to
    ''' ObrabKeyUp instead of the built-in action.
    ''' </summary>
    Private Sub Preview_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Dim ImeKontrola As String
        Dim DaliZapisSoVlez As Boolean = False
        Dim bVoCombo As Boolean = False
        Try
            ImeKontrola = ActiveControl.GetType.Name

            ' 7.10 za gi oznacuva mesta kade sto moze da se pisuva brojki
            If ImeKontrola = "TextBox" _
            OrElse ImeKontrola = "NumTextBox" _
            OrElse ImeKontrola = "TugaSifra" _
            OrElse ImeKontrola = "StrTextBox" _
            OrElse ImeKontrola = "Kluc" _
            OrElse ImeKontrola = "OpstTextBox" _
            OrElse ImeKontrola = "DatumTextBox" _
            OrElse ImeKontrola = "BarTextBox" _
            Then
                DaliZapisSoVlez = True

            ElseIf ImeKontrola = "OpstTugaComboBox" _
            OrElse ImeKontrola = "OpstSifComboBox" Then

                bVoCombo = True
            End If

            If e.KeyCode = Keys.F2 Then
                If DelegirajKeyUp() Then
                    ObrabKeyUp(sender, e)
                Else
                    ' F2 is swallowed either way; it cancels only when the cancel button exists.
                    If bImaF2 = False Then
                        e.Handled = True
                    Else
                        e.Handled = True
                        Ponisti_Akc()
                    End If
                End If
            ElseIf e.KeyCode = Keys.Escape OrElse (e.Alt = True AndAlso e.KeyCode = Keys.E) Then        ' *** Tuka sme . go RELEASED *****
                ' In the listed combo boxes Escape is left alone, though Alt+E still proceeds.
                If bVoCombo = True AndAlso e.KeyCode = Keys.Escape Then
                    Exit Sub
                End If

                If DelegirajKeyUp() Then
                    ObrabKeyUp(sender, e)
                    Exit Sub
                End If
                ' Escape closes only when there are no pending changes and EscapeZatvoriForma
                ' allows it; with changes it does nothing here.
                If Not MojObj.CepnatObj Then


                    If EscapeZatvoriForma Then
                        Ponisti_Akc()
                        e.Handled = True
                        Me.Close()
                    End If
                End If
            ElseIf e.KeyCode = Keys.F8 Then
                If DelegirajKeyUp() Then
                    ObrabKeyUp(sender, e)
                Else
                    If bImaPotv = False Then
                        e.Handled = True
                    Else

                        ' Focus leaves the current field first so its validation and data binding
                        ' finish before saving.
                        IzleziOdPole()
                        Potvrdi_Akc(False)

                        e.Handled = True
                    End If
                End If
            ElseIf e.KeyCode = Keys.F3 Then
                If DelegirajKeyUp() Then
                    ObrabKeyUp(sender, e)
                Else
                    If bImaPotvPec = False Then
                        e.Handled = True
                    Else
                        IzleziOdPole()

                        ' IzvPreglOpst.bImaAltPrn is set only for the duration of this
                        ' confirm-and-print when Alt is held, and cleared right after.
                        If e.Alt = True Then
                            IzvPreglOpst.bImaAltPrn = True
                        End If

                        Potvrdi_Akc(True)
                        IzvPreglOpst.bImaAltPrn = False

                        e.Handled = True

                    End If

                End If

            ElseIf e.KeyCode = Keys.Up Then
                ' ************ Strelka nagore ********
                If Not MozePreviewNavig() Then Exit Sub
                ' Up and Down act as Shift+Tab and Tab only in text-style controls with TabIndex
                ' above 0, and only when MozePreviewNavig allows it.
                If Me.ActiveControl.TabIndex > 0 And DaliZapisSoVlez Then
                    System.Windows.Forms.SendKeys.Send("+" + vbTab)
                End If
            ElseIf e.KeyCode = Keys.Down Then
                ' ************ Strelka nadolu ********
                If MozePreviewNavig() Then
                    If Me.ActiveControl.TabIndex > 0 And DaliZapisSoVlez Then
                        System.Windows.Forms.SendKeys.Send(vbTab)
                    End If
                End If
            End If


        Catch Ex As Exception
            ' Any exception in key handling is shown to the user rather than propagated.
            System.Windows.Forms.MessageBox.Show( _
                    Ex.GetBaseException().ToString + " " + Ex.Message)
        End Try
    End Sub

#Region "Prezemeno od NorrelorOpst 1.0.2"

    ''' <summary>
    ''' '*' is swallowed when there is no confirm-and-print button; otherwise, when
    ''' DaliZvezdaZaPotvrda agrees, it triggers confirm with printing, like F3 without Alt. When the
    ''' hook returns False the character passes through to the field.
    ''' </summary>
    Private Sub NorrelorOpst_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        bSpecijalenZnak = SpecijalniIzlezniZnaci.Nisto

        If e.KeyChar = "*" Then
            If Not bImaPotvPec Then
                e.Handled = True
            ElseIf DaliZvezdaZaPotvrda() Then
                bSpecijalenZnak = SpecijalniIzlezniZnaci.Zvezda
                IzleziOdPole()
                Potvrdi_Akc(True)
                e.Handled = True
            End If
        End If

    End Sub

    Protected Overridable Function DaliZvezdaZaPotvrda() As Boolean
        Return True
    End Function
    Protected Overridable Function DaliKosaCrtaZaPotvrda() As Boolean
        Return False
    End Function


#End Region

    ''' <summary>
    ''' Default keeps the current height; derived forms return the height SrediNaEnter should
    ''' restore.
    ''' </summary>
    Protected Overridable Function TocnaVisina() As Integer
        Return Me.Height
    End Function


    Protected Overrides Sub SrediNaEnter()
        Me.Height = TocnaVisina()
    End Sub
    ''' <summary>
    ''' Moves focus to the first visible of confirm, confirm-and-print or close, which forces the
    ''' field being edited to validate before an action runs.
    ''' </summary>
    Private Sub IzleziOdPole()
        If cmdPotv.Visible Then
            Me.ActiveControl = cmdPotv
        ElseIf cmdPotvPec.Visible Then
            Me.ActiveControl = cmdPotvPec
        ElseIf cmdKraj.Visible Then
            Me.ActiveControl = cmdKraj
        End If
    End Sub


    ''' <summary>
    ''' Returns the user's answer to the continue-with-changes question, with No as the default
    ''' answer.
    ''' </summary>
    Public Shared Function DaliDaProdolziSoIzm() As Boolean
        If Msg.Norrelor("prodolzi-izm", DaNe.Ne) Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Shared Function DaliDaProdolziSoIzmMatic() As Boolean
        If Msg.Norrelor("prodolzi-izm-matic", DaNe.Ne) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' On tab change, every OpstChkListBox on the newly selected page, also inside the containers
    ''' GeneralnoSelectedIndexChanged descends into, reapplies its remembered checks.
    ''' </summary>
    Private Sub MojTabCel_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MojTabCel.SelectedIndexChanged
        Dim MyTab As TabPage
        Dim objCont As Control

        MyTab = MojTabCel.SelectedTab 'Odredi go koj e selektiran
        If MyTab Is Nothing Then Exit Sub


        For Each objCont In MyTab.Controls

            Dim strName As String
            strName = objCont.GetType.Name

            If strName = "OpstChkListBox" Then

                Dim obj As OpstChkListBox
                obj = CType(objCont, OpstChkListBox)
                obj.CekirajPoZapameteno()
            Else
                GeneralnoSelectedIndexChanged(objCont)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Recurses only into containers whose exact runtime type name is listed, so a derived
    ''' container type with another name is not searched.
    ''' </summary>
    Private Sub GeneralnoSelectedIndexChanged(ByVal MojContainer As Control)
        Dim objCont As Control

        For Each objCont In MojContainer.Controls

            Dim strName As String
            strName = objCont.GetType.Name
            If strName = "GroupBox" _
                    OrElse strName = "OpstMaskTabPage" _
                    OrElse strName = "OpstEdenTabPage" _
                    OrElse strName = "TabControl" _
                    OrElse strName = "Panel" Then

                GeneralnoSelectedIndexChanged(objCont)
            ElseIf strName = "OpstChkListBox" Then
                Dim obj As OpstChkListBox
                obj = CType(objCont, OpstChkListBox)
                obj.CekirajPoZapameteno()

            End If

        Next


    End Sub




    ''' <summary>
    ''' Defaults show the navigation and preview buttons; derived forms return False to leave them
    ''' out of layout and controls.
    ''' </summary>
    Protected Overridable Function MozeKopceNavig() As Boolean
        Return True
    End Function
    Protected Overridable Function MozeKopcePregled() As Boolean
        Return True
    End Function
    Protected Overridable Sub SpecVoMaskaDozvoli()
    End Sub


    Protected Overridable Sub DrugoSrabotiPoPec()
    End Sub
    Protected Overridable Sub DrugoSrabotiMirnaSost()
    End Sub


    ''' <summary>
    ''' Runs once txtMaf loses focus after validation: focus moves to the remembered control, or the
    ''' first text control when none was active, and txtMaf leaves the tab order so it is not
    ''' visited again.
    ''' </summary>
    Private Sub txtMaf_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMaf.Validated
        If bSpecKontrola Is Nothing Then
            bSpecKontrola = NajdiPrvaTextKontrola(Me)
        End If

        Me.ActiveControl = bSpecKontrola
        Me.txtMaf.TabStop = False

    End Sub

End Class
