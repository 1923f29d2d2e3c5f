' A base data-entry form built around one BazaOpstObj held in MojObj, whose NovaSostojba event
' decides which fields and buttons are usable and what the status texts say. Every constructor
' calls InitializeComponent and then DrugoInic, which stores the object and the button options.
' Load then draws the shared button strip, wires handlers and starts in the undefined state.
' Confirm, cancel, delete and close each run a fixed sequence through Overridable hooks, which are
' empty or return True here, for subclasses to fill. F2, F3, F8 and Escape reach the same
' sequences through the form-level KeyUp handler.
Option Strict Off
Option Explicit On
Public Class MaskOpst

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Defaults: keep the designer size (0, 0), no confirm-and-print button, delete button and
    ''' standard confirm button shown.
    ''' </summary>
    Public Sub New(ByVal OpstObjekt As BazaOpstObj, ByVal AktMoznost As String)
        ' InitializeComponent runs before DrugoInic in every constructor, so the size DrugoInic
        ' sets comes after the designer's and the JaviPor it creates is tied to a fully built
        ' form.
        MyBase.New(AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        DrugoInic(OpstObjekt, 0, 0, False, True, True)
    End Sub

    ''' <summary>
    ''' Same defaults as the two-argument constructor, but the caller chooses whether the delete
    ''' button exists.
    ''' </summary>
    Public Sub New(ByVal OpstObjekt As BazaOpstObj, ByVal AktMoznost As String, ByVal ImaKopceBrisi As Boolean)
        MyBase.New(AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        DrugoInic(OpstObjekt, 0, 0, False, ImaKopceBrisi, True)
    End Sub

    ''' <summary>
    ''' The only constructor that lets the caller turn off the standard confirm button. wFatiMesto
    ''' is not forwarded to DrugoInic.
    ''' </summary>
    Public Sub New(ByVal OpstObjekt As BazaOpstObj, ByVal ImaPotvPec As Boolean, ByVal AktMoznost As String, ByVal wFatiMesto As Int32, ByVal ImaKopceBrisi As Boolean, ByVal ImaKopcePotv_STD As Boolean)
        MyBase.New(AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        DrugoInic(OpstObjekt, 0, 0, ImaPotvPec, ImaKopceBrisi, ImaKopcePotv_STD)
    End Sub

    ''' <summary>
    ''' A width or height of zero keeps the designer's value, because DrugoInic applies only
    ''' positive sizes.
    ''' </summary>
    Public Sub New(ByVal OpstObjekt As BazaOpstObj, ByVal SirinaForma As Int32, ByVal VisinaForma As Int32, ByVal AktMoznost As String)
        MyBase.New(AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        DrugoInic(OpstObjekt, SirinaForma, VisinaForma, False, True, True)
    End Sub

    ''' <summary>
    ''' Adds the confirm-and-print button when ImaPotvPec is True. Size, delete and confirm keep
    ''' their defaults.
    ''' </summary>
    Public Sub New(ByVal OpstObjekt As BazaOpstObj, ByVal ImaPotvPec As Boolean, ByVal AktMoznost As String)
        MyBase.New(AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        DrugoInic(OpstObjekt, 0, 0, ImaPotvPec, True, True)
    End Sub

    ''' <summary>
    ''' Combines an explicit size with the confirm-and-print option. Delete and standard confirm
    ''' stay on.
    ''' </summary>
    Public Sub New(ByVal OpstObjekt As BazaOpstObj, ByVal SirinaForma As Int32, ByVal VisinaForma As Int32, ByVal ImaPotvPec As Boolean, ByVal AktMoznost As String)
        MyBase.New(AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        DrugoInic(OpstObjekt, SirinaForma, VisinaForma, ImaPotvPec, True, True)
    End Sub

    ''' <summary>
    ''' Print option and delete option chosen by the caller, designer size kept.
    ''' </summary>
    Public Sub New(ByVal OpstObjekt As BazaOpstObj, ByVal ImaPotvPec As Boolean, ByVal AktMoznost As String, ByVal ImaKopceBrisi As Boolean)
        MyBase.New(AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        DrugoInic(OpstObjekt, 0, 0, ImaPotvPec, ImaKopceBrisi, True)
    End Sub

#End Region

#Region "Sredi sodrza"

    ''' <summary>
    ''' Called by Potvrdi_Akc after a successful save, or in print-only mode. Any exception it
    ''' throws is caught there and reported with "GrPec".
    ''' </summary>
    Protected Overridable Sub PecatiTekObjekt()
    End Sub
    ''' <summary>
    ''' Runs near the end of Load, after layout and status text and before focus is captured into
    ''' bSpecKontrola.
    ''' </summary>
    Protected Overridable Sub DrugoLoad()
    End Sub
    ''' <summary>
    ''' First drawing hook in Load, before the shared buttons are placed.
    ''' </summary>
    Protected Overridable Sub NacrtajEkran()
    End Sub
    ''' <summary>
    ''' Resets the form after cancel, confirm and successful delete. In Potvrdi_Akc its exceptions
    ''' are caught and reported with "GrOdPoc".
    ''' </summary>
    Protected Overridable Sub OdPocetok()
    End Sub
    ''' <summary>
    ''' Returning False makes cmdBrisi_Click call Korisnik.NemaPriv and stop before CistoBrisi.
    ''' </summary>
    Protected Overridable Function BrisiProverkaPrivil() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Returning False stops Potvrdi_Akc before anything is saved, and appends the "nevneseno" text
    ''' to status panel 0.
    ''' </summary>
    Protected Overridable Function DrugoProveriAkc() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Returning False aborts Ponisti_Akc before the status text, OdPocetok and the one-shot close.
    ''' </summary>
    Protected Overridable Function DrugoProveriPonisti() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' When True, a cancel, confirm or delete that runs to its end also closes the form.
    ''' </summary>
    Public Property Ednokraten() As Boolean
        Get
            Return bEdnokraten
        End Get
        Set(ByVal Vrakni As Boolean)
            Me.bEdnokraten = Vrakni
        End Set
    End Property
    ''' <summary>
    ''' Set from the constructor. Decides whether cmdPotvPec is drawn and enabled, and Potvrdi_Akc
    ''' drops print requests when it is False.
    ''' </summary>
    Dim bImaPotvPec As Boolean = False
    ''' <summary>
    ''' When False, cmdBrisi is neither placed nor added to the form.
    ''' </summary>
    Dim bImaKopceBrisi As Boolean = False
    Dim bEdnokraten As Boolean = False
    ''' <summary>
    ''' Changed through ImaKopcePotvrda. False switches Potvrdi_Akc to a print-only path that never
    ''' calls Zacuvaj.
    ''' </summary>
    Dim bImaKopcePotv As Boolean = True
    ''' <summary>
    ''' When False: cmdPotv is hidden, closing asks nothing about unsaved changes, and Potvrdi_Akc
    ''' returns without saving.
    ''' </summary>
    Dim bImaKopcePotv_STD As Boolean = True
    ''' <summary>
    ''' Forces Potvrdi_Akc to print even when printing was not requested.
    ''' </summary>
    Public SepakPecatiDivo As Boolean = False
    ''' <summary>
    ''' Created in DrugoInic. It shows the wait message during save, print and delete, and each path
    ''' clears it with Brisi or BrisiBrisenje.
    ''' </summary>
    Public PorakaCekaj As JaviPor
    ''' <summary>
    ''' Read once when the form instance is created. It is used only by the "KatAsortListi" preview
    ''' in CistPregled.
    ''' </summary>
    Dim bKatAsortPoSto As String = TekParam.ZemiStr("KatAsortPoSto")

    ''' <summary>
    ''' WithEvents, so assigning it in DrugoInic connects NovaSostojba to Vidi_NovaSostojba.
    ''' </summary>
    Private WithEvents MojObj As BazaOpstObj

    ''' <summary>
    ''' Shared tail of all constructors: the object, optional size, button flags and the
    ''' wait-message helper.
    ''' </summary>
    Private Sub DrugoInic(ByVal OpstObjekt As BazaOpstObj, ByVal SirinaForma As Int32, ByVal VisinaForma As Int32, ByVal ImaPotvPec As Boolean, ByVal ImaKopceBrisi As Boolean, ByVal ImaKopcePotv_STD As Boolean)
        MojObj = OpstObjekt
        If VisinaForma > 0 Then
            Me.Height = VisinaForma
        End If
        If SirinaForma > 0 Then
            Me.Width = SirinaForma
        End If
        bImaPotvPec = ImaPotvPec
        bImaKopceBrisi = ImaKopceBrisi
        bImaKopcePotv_STD = ImaKopcePotv_STD
        PorakaCekaj = New JaviPor(JaviPor.OpasNivo.Azuriranje, Me, JaviPor.JaviDodOpc.Nisto)
    End Sub

    ''' <summary>
    ''' Returns True when the form was torn down and False when the user chose to stay. The Closing
    ''' handler cancels the close on False. Example: a record loaded from the database
    ''' (DefiniranOdBaza) with CepnatObj True, and the user answers no to "ponisti-izm": bTekBezUs
    ''' becomes False and the form stays open.
    ''' </summary>
    Private Function ZavrsiForma() As Boolean

        Dim bTekBezUs As Boolean = True

        ' The question is asked only when the standard confirm button exists and ImaIzmeni reports
        ' changes. Otherwise the form closes without asking.
        If bImaKopcePotv_STD AndAlso ImaIzmeni Then
            If MojObj.SostObj = SostDataObj.DefiniranOdBaza Then
                bTekBezUs = Msg.Norrelor("ponisti-izm", DaNe.Ne)
            Else
                bTekBezUs = Msg.Norrelor("ponisti-vns", DaNe.Ne)
            End If
        End If

        ' Cleared whether or not the close goes ahead.
        StabilenE = False
        If bTekBezUs Then
            ' CloseIscisti runs while the controls still exist. PoDisposeSredi runs after Dispose,
            ' for work that must follow it.
            Me.CloseIscisti()
            Me.Dispose()
            PoDisposeSredi()
        End If
        Return bTekBezUs
    End Function

    ''' <summary>
    ''' An undefined object never counts as changed, even if CepnatObj is set. Otherwise the answer
    ''' is CepnatObj itself.
    ''' </summary>
    Public ReadOnly Property ImaIzmeni() As Boolean
        Get
            With MojObj
                If .SostObj = SostDataObj.Nedefiniran Then
                    ImaIzmeni = False
                Else
                    ImaIzmeni = .CepnatObj
                End If
            End With
        End Get
    End Property

    Public Overridable Sub CloseIscisti()
    End Sub

    Public Overridable Sub PoDisposeSredi()
    End Sub
    'End window 
#End Region

    'Kodot za Zavrsen prozorec

#Region "Azuriranje zatvoranje na forma"

    Private Sub frmArt_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' The close is cancelled exactly when ZavrsiForma reports that the user stayed.
        e.Cancel = Not ZavrsiForma()
    End Sub

    ''' <summary>
    ''' True while Mono's Close validates every field before Closing (.NET's Close calls no
    ''' ValidateChildren: a dialog's validates no field): the key fields' handlers then load nothing.
    ''' </summary>
    Protected bVoZatvoranje As Boolean

    ''' <summary>
    ''' The flag is raised only for the duration of the base call, so field handlers can tell a
    ''' validation pass started by this override from one started by focus changes.
    ''' </summary>
    Public Overloads Overrides Function ValidateChildren() As Boolean
        bVoZatvoranje = True
        ValidateChildren = MyBase.ValidateChildren()
        bVoZatvoranje = False
    End Function

#End Region ' Azuriranje zatvoranje na forma

#Region "Pocnuva forma, Tekst, Potvrdi"

    ''' <summary>
    ''' The control to focus once txtMaf has been validated. It is taken from ActiveControl after
    ''' DrugoLoad, before txtMaf can take focus.
    ''' </summary>
    Dim bSpecKontrola As Control
    Dim MozeDaEditira As Boolean = True
    Dim bIgnResServicePack As Boolean = False
    ''' <summary>
    ''' Distance of the button row from the form's bottom edge, subtracted from Me.Height when
    ''' placing buttons. It is Public, so it can be changed before Load runs.
    ''' </summary>
    Public KonfPrvCmdOdDolu As Int32 = 65
    ''' <summary>
    ''' Button layout in pixels: left margin 16, gap 10, height 35, standard width 75, navigation
    ''' width 36. A standard slot is therefore 85 pixels wide.
    ''' </summary>
    Dim KonfPrvCmdOdLevo As Int32 = 16
    Dim KonfSledenCmdOdLevo As Int32 = 10
    Dim KonfCmdVisina As Int32 = 35
    Dim KonfCmdSirina As Int32 = 75
    Dim KonfCmdNavigSirina As Int32 = 36
    ''' <summary>
    ''' True from just before Zacuvaj until the confirm finishes. Vidi_NovaSostojba skips its
    ''' permission checks while it is set.
    ''' </summary>
    Dim bVoFazaNaAzuriranje As Boolean = False

    ''' <summary>
    ''' Order matters: Height is set before NacrtajZaednicki, because the buttons take their Y from
    ''' Me.Height. Subclass drawing hooks surround the shared strip, and NajdiLocation runs after
    ''' layout resumes.
    ''' </summary>
    Private Sub MaskOpst_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.SuspendLayout()
        Height = KonfDefVisinaForma
        Font = New Drawing.Font(KonfDefFontForma, KonfDefTockiFont)
        NacrtajEkran()
        NacrtajZaednicki()
        NacrtajDrugi()

        Me.ResumeLayout(False)

        NajdiLocation()

        ' KeyPreview lets Preview_KeyUp see keys typed into any child control.
        Me.KeyPreview = True
        TekAkcija()

        DrugoLoad()

        bSpecKontrola = Me.ActiveControl

        ' txtMaf is added and focused unless IgnResServicePack is set or
        ' TekParam.OstaviProblemServicePack10 is "D". Its Validated handler later moves focus to
        ' bSpecKontrola.
        If Not bIgnResServicePack AndAlso Not TekParam.OstaviProblemServicePack10 = "D" Then
            Me.Controls.Add(Me.txtMaf)
            Me.ActiveControl = Me.txtMaf
        End If

        DodeliHandleri(Me)
        ' The form starts as undefined: key fields enabled, other fields read-only, confirm and
        ' delete disabled.
        DefDozvoli(SostDataObj.Nedefiniran, False, cmdPotv, cmdPotvPec, cmdBrisi)

        ' Last step of Load, after handlers are assigned and the initial enable state is set.
        StuffKeys_AkoTreba()
    End Sub

    ''' <summary>
    ''' Undefined: key fields on, everything else off, cmdPotv and cmdBrisi off. Defined and
    ''' unchanged: all on. Defined and changed (Cepnat): key fields locked, the rest on. Without the
    ''' print option cmdPotvPec is hidden rather than disabled.
    ''' </summary>
    Private Sub DefDozvoli(ByVal SostData As SostDataObj, ByVal Cepnat As Boolean, ByVal cmdPotv As Button, ByVal cmdPotvPec As Button, ByVal cmdBrisi As Button)
        Dim KlucEnabled, PonistiEnabled As Boolean
        If SostData = SostDataObj.Nedefiniran Then
            KlucEnabled = True
            PonistiEnabled = False
        Else
            If Not Cepnat Then
                KlucEnabled = True
            Else
                KlucEnabled = False
            End If
            PonistiEnabled = True
        End If
        cmdPotv.Enabled = PonistiEnabled
        If bImaPotvPec = True Then
            cmdPotvPec.Enabled = PonistiEnabled
        Else
            cmdPotvPec.Visible = False
        End If

        If SostData = SostDataObj.Nedefiniran Then
            cmdBrisi.Enabled = False
        Else
            cmdBrisi.Enabled = True
        End If

        ' SpecVoMaskaDozvoli runs last, so a subclass can override any setting made here.
        GeneralnoDozvoli(Me, KlucEnabled, PonistiEnabled)
        SpecVoMaskaDozvoli()
    End Sub

    ''' <summary>
    ''' Containers are recognised by exact type name, so a derived container with another name is
    ''' not descended into. Key membership uses TypeOf, and TugaSifra is tested before OpstTextBox
    ''' so that its TekSys flag is read.
    ''' </summary>
    Private Sub GeneralnoDozvoli(ByVal MojContainer As Control, ByVal KlucEnabled As Boolean, ByVal DrugoEnabled As Boolean)
        For Each Kont As Control In MojContainer.Controls
            Dim sTypeNameKont As String = Kont.GetType.Name
            If sTypeNameKont = "GroupBox" OrElse sTypeNameKont = "OpstMaskTabPage" OrElse sTypeNameKont = "OpstEdenTabPage" OrElse sTypeNameKont = "TabControl" OrElse sTypeNameKont = "Panel" Then
                GeneralnoDozvoli(Kont, KlucEnabled, DrugoEnabled)
            Else
                Dim bIsKluc, bTekSys As Boolean
                bTekSys = False
                If TypeOf Kont Is Kluc Then
                    bIsKluc = True
                ElseIf TypeOf Kont Is TugaSifra Then
                    bIsKluc = CType(Kont, TugaSifra).DelOdKluc
                    bTekSys = CType(Kont, TugaSifra).TekSys
                ElseIf TypeOf Kont Is DatumTextBox Then
                    bIsKluc = CType(Kont, DatumTextBox).DelOdKluc
                ElseIf TypeOf Kont Is OpstTextBox Then
                    bIsKluc = CType(Kont, OpstTextBox).DelOdKluc
                ElseIf TypeOf Kont Is OpstComboBoxSoSifra Then
                    bIsKluc = CType(Kont, OpstComboBoxSoSifra).DelOdKluc
                Else
                    bIsKluc = False
                End If

                ' Key and TekSys controls follow KlucEnabled. Other controls are matched by exact
                ' type name, and types not listed here, such as buttons, are left as they are.
                If bIsKluc OrElse bTekSys Then
                    Kont.Enabled = KlucEnabled
                ElseIf sTypeNameKont = "DatumTextBox" Then
                    ' With DrugoEnabled False, a DatumTextBox whose ForsEnabled is True stays
                    ' enabled, and one without it is disabled.
                    If DrugoEnabled Then
                        Kont.Enabled = True
                    Else
                        If CType(Kont, DatumTextBox).ForsEnabled Then
                            Kont.Enabled = True
                        Else
                            Kont.Enabled = DrugoEnabled
                        End If

                    End If
                ElseIf sTypeNameKont = "OpstCheckBox" Then
                    CType(Kont, OpstCheckBox).MojEnabled(DrugoEnabled)
                ElseIf sTypeNameKont = "TextBox" OrElse sTypeNameKont = "NumTextBox" OrElse sTypeNameKont = "TugaSifra" OrElse sTypeNameKont = "StrTextBox" OrElse sTypeNameKont = "Kluc" OrElse sTypeNameKont = "OpstTextBox" OrElse sTypeNameKont = "BarTextBox" OrElse sTypeNameKont = "OpstTextMultBox" Then
                    ' Text-like controls become read-only instead of disabled, through MojReadOnly
                    ' with the inverted flag.
                    CType(Kont, OpstTextBox).MojReadOnly(Not DrugoEnabled)
                ElseIf sTypeNameKont = "OpstSifComboBox" OrElse sTypeNameKont = "OpstTugaComboBox" OrElse sTypeNameKont = "OpstComboBox" Then
                    If DrugoEnabled Then
                        Kont.Enabled = True
                    Else
                        If CType(Kont, OpstComboBox).ForsEnabled Then
                            Kont.Enabled = True
                        Else
                            Kont.Enabled = DrugoEnabled
                        End If

                    End If

                End If
            End If
        Next Kont
    End Sub

    ''' <summary>
    ''' Shared default background. BojaPozadina overrides the base version, and a subclass can
    ''' override it again while still reaching this colour.
    ''' </summary>
    Protected Function BojaPozadina_Default() As Drawing.Color
        Return System.Drawing.Color.FromArgb(CType(214, Byte), CType(214, Byte), CType(231, Byte))
    End Function

    Protected Overrides Function BojaPozadina() As Drawing.Color
        Return BojaPozadina_Default()
    End Function

    Private Sub NacrtajZaednicki()
        BackColor = BojaPozadina()

        ' The label is added only when TekParam.MozeGorePor is not "N", but it is styled either
        ' way. TekAkcija also writes its text.
        If TekParam.MozeGorePor <> "N" Then
            Controls.Add(lblPor)
        End If
        lblPor.Text = UCase(" ")
        lblPor.BackColor = System.Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
        lblPor.AutoSize = True
        lblPor.Dock = System.Windows.Forms.DockStyle.Right
        lblPor.ForeColor = Drawing.Color.White
        lblPor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        lblPor.Font = New System.Drawing.Font(fontTek, 12, System.Drawing.FontStyle.Bold)

        ' Extra X offset carried along the row, starting at 0. SledenButton receives it by value,
        ' and NavigButton advances it by reference.
        Dim OffNav As Int32

        ' Example with print, delete, navigation and preview all on: cmdPotv at X=16, cmdPotvPec
        ' at 101. OffNav then becomes 85, which puts cmdPonisti in slot 1 at 186 and cmdBrisi at
        ' 271.
        If bImaKopcePotv_STD Then
            SledenButton("cmd-potv", cmdPotv, 0, 101, OffNav, PatekaExe & "4.ico")
        Else
            cmdPotv.Visible = False
        End If
        If bImaPotvPec Then
            SledenButton("cmd-potv-pec", cmdPotvPec, 1, 102, OffNav, PatekaExe & "printers2.ico")
            OffNav += KonfCmdSirina + KonfSledenCmdOdLevo
        End If
        SledenButton("cmd-poni", cmdPonisti, 1, 103, OffNav, PatekaExe & "nov.ico")
        If bImaKopceBrisi Then
            SledenButton("cmd-brisi", cmdBrisi, 2, 104, OffNav, PatekaExe & "Rec1.ico")
        End If
        ' Navigation buttons all use slot 3 and advance OffNav by 36 each. Continuing the example,
        ' they land at 356, 392, 428 and 464, and OffNav becomes 229, then 239 with the extra gap.
        If MozeKopceNavig() Then
            NavigButton("cmd-prv", cmdPrv, 3, 105, OffNav, PatekaExe & "prv.gif")
            NavigButton("cmd-nazad", cmdNazad, 3, 106, OffNav, PatekaExe & "prethoden.gif")
            NavigButton("cmd-napred", cmdNapred, 3, 107, OffNav, PatekaExe & "nareden.gif")
            NavigButton("cmd-posleden", cmdPosleden, 3, 108, OffNav, PatekaExe & "posleden.gif")
            OffNav += KonfSledenCmdOdLevo
        End If
        ' In the example cmdPreg sits at 16+255+239=510 and cmdKraj at 16+340+239=595. cmdKraj
        ' keeps slot 4 even when cmdPreg is absent.
        If MozeKopcePregled() Then
            SledenButton("cmd-preg", cmdPreg, 3, 109, OffNav, PatekaExe & "90.ico")
        End If
        SledenButton("cmd-kraj", cmdKraj, 4, 110, OffNav, PatekaExe & "2.ico")
        ' Remembered as the last button, so SledenButtonOdnadvor can append buttons after it.
        bPoslKopce = cmdKraj

        ' cmdPotv and cmdPotvPec are always added. Their Visible settings decide whether they
        ' show.
        Me.Controls.AddRange(New Control() {cmdPotv, cmdPotvPec, cmdPonisti})
        If bImaKopceBrisi Then
            Me.Controls.Add(cmdBrisi)
        End If
        If MozeKopceNavig() Then
            Me.Controls.AddRange(New Control() {cmdPrv, cmdNazad, cmdNapred, cmdPosleden})
        End If
        Me.Controls.Add(cmdKraj)
        If MozeKopcePregled() Then
            Me.Controls.Add(cmdPreg)
        End If

        ' These buttons can be clicked without first validating the focused field. cmdPotv and
        ' cmdPotvPec keep validation on, so a confirm validates the field being left.
        cmdPonisti.CausesValidation = False
        cmdPreg.CausesValidation = False
        cmdKraj.CausesValidation = False
        cmdBrisi.CausesValidation = False
        cmdPrv.CausesValidation = False
        cmdNazad.CausesValidation = False
        cmdNapred.CausesValidation = False
        cmdPosleden.CausesValidation = False
    End Sub

    Private Sub SledenButton(ByVal Kod As String, ByVal cmd As Button, ByVal KojButton As Int32, ByVal MojTabIndex As Int32, ByVal OffNavig As Int32, ByVal KojaSlika As String)
        ' Slot KojButton times 85 plus the left margin plus the navigation offset. Slot 2 with
        ' OffNav 0 gives 16+170=186.
        Dim X As Int32 = (KonfPrvCmdOdLevo + (KonfCmdSirina + KonfSledenCmdOdLevo) * KojButton) + OffNavig 'pomestuva soodveten button sprema navig
        Dim Y As Int32 = Me.Height - KonfPrvCmdOdDolu
        SledenButtonCist(X, Y, Kod, cmd, MojTabIndex, KojaSlika)
    End Sub

    Dim bPoslKopce As Button

    ''' <summary>
    ''' Needs Load to have run, because bPoslKopce is set in NacrtajZaednicki. It only places and
    ''' styles the button, one slot after the previous one with the next TabIndex; adding it to
    ''' Controls is left to the caller. Example: the first call after cmdKraj at X=595 gives X=680
    ''' and TabIndex 111.
    ''' </summary>
    Public Sub SledenButtonOdnadvor(ByVal Kod As String, ByVal cmd As Button, ByVal KojaSlika As String)
        Dim X As Int32 = bPoslKopce.Left + (KonfCmdSirina + KonfSledenCmdOdLevo)
        Dim Y As Int32 = bPoslKopce.Top
        SledenButtonCist(X, Y, Kod, cmd, bPoslKopce.TabIndex + 1, KojaSlika)
        bPoslKopce = cmd
    End Sub

    ''' <summary>
    ''' Anchoring to Left and Bottom keeps the row at the bottom edge when the form is resized.
    ''' Image.FromFile throws if the icon file is not found.
    ''' </summary>
    Private Sub SledenButtonCist(ByVal X As Int32, ByVal Y As Int32, ByVal Kod As String, ByVal cmd As Button, ByVal MojTabIndex As Int32, ByVal KojaSlika As String)
        cmd.Location = New System.Drawing.Point(X, Y)
        cmd.Size = New System.Drawing.Size(KonfCmdSirina, KonfCmdVisina)
        cmd.Text = resTek.GetStrRob(Kod)
        cmd.TabIndex = MojTabIndex
        cmd.BackColor = System.Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
        cmd.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        cmd.Image = System.Drawing.Image.FromFile(KojaSlika)
        cmd.ImageAlign = System.Drawing.ContentAlignment.BottomRight
        cmd.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        cmd.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Bottom
    End Sub

    ''' <summary>
    ''' Navigation buttons are narrower (36) and keep the default colour and alignment. Each call
    ''' moves the caller's OffNavig on by its own width.
    ''' </summary>
    Private Sub NavigButton(ByVal Kod As String, ByVal cmd As Button, ByVal KojButton As Int32, ByVal MojTabIndex As Int32, ByRef OffNavig As Int32, ByVal KoeSlice As String)
        Dim X As Int32 = (KonfPrvCmdOdLevo + (KonfCmdSirina + KonfSledenCmdOdLevo) * KojButton) + OffNavig
        Dim Y As Int32 = Me.Height - KonfPrvCmdOdDolu
        cmd.Location = New System.Drawing.Point(X, Y)
        cmd.Size = New System.Drawing.Size(KonfCmdNavigSirina, KonfCmdVisina)
        cmd.Text = resTek.GetStrRob(Kod)
        cmd.TabIndex = MojTabIndex
        cmd.Image = System.Drawing.Image.FromFile(KoeSlice)
        cmd.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        cmd.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Bottom
        OffNavig += KonfCmdNavigSirina
    End Sub

    ''' <summary>
    ''' Writes the state text to status panel 1 and to lblPor. A "*" marks a changed object: it
    ''' comes after the text in the panel and before it in the label.
    ''' </summary>
    Private Sub TekAkcija()
        Dim Sostojba As SostDataObj
        Dim Cepnat As Boolean

        With Me.MojObj
            Sostojba = .SostObj
            Cepnat = .CepnatObj
        End With
        Dim bStr As String
        If Cepnat Then
            bStr = "*"
        Else
            bStr = " "
        End If

        If Sostojba = SostDataObj.DefiniranOdBaza Then
            oForm.staPrv.Panels(1).Text = resTek.GetStrRob("akc-odbaza") + bStr
            lblPor.Text = " " & bStr & resTek.GetStrRob("akc-odbaza")
        ElseIf Sostojba = SostDataObj.DefiniranNov Then
            oForm.staPrv.Panels(1).Text = resTek.GetStrRob("akc-nov") + bStr
            lblPor.Text = " " & bStr & resTek.GetStrRob("akc-nov")
        ElseIf Sostojba = SostDataObj.Nedefiniran Then
            oForm.staPrv.Panels(1).Text = resTek.GetStrRob("akc-nedef") + bStr
            lblPor.Text = " " & bStr & resTek.GetStrRob("akc-nedef")
        End If
    End Sub

    Protected Sub Ponisti_Akc()
        Ponisti_Akc(False)
    End Sub

    ''' <summary>
    ''' The "dali-moze-bris" question is asked only for a new, changed object and only when
    ''' BezUslovno is False. Potvrdi_Akc passes True to reset without asking.
    ''' </summary>
    Protected Sub Ponisti_Akc(ByVal BezUslovno As Boolean)
        StabilenE = False
        If Not BezUslovno AndAlso MojObj.SostObj = SostDataObj.DefiniranNov AndAlso MojObj.CepnatObj Then
            If Not Msg.Norrelor("dali-moze-bris", DaNe.Ne) Then
                Exit Sub
            End If
        End If
        If Not DrugoProveriPonisti() Then
            Exit Sub
        End If
        ' The status text depends on the state before OdPocetok resets the form: "neizmeneto" for
        ' a loaded record, "nevneseno" for anything else.
        If MojObj.SostObj = SostDataObj.DefiniranOdBaza Then
            oForm.staPrv.Panels(0).Text = resTek.GetStrRob("neizmeneto")
        Else
            oForm.staPrv.Panels(0).Text = resTek.GetStrRob("nevneseno")
        End If
        OdPocetok()
        If bEdnokraten Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Lets subclasses start the same confirm sequence as the buttons and keys.
    ''' </summary>
    Protected Sub PotvrdiOdnadvor(ByVal DaliPec As Boolean)
        Potvrdi_Akc(DaliPec)
    End Sub

    Private Sub Potvrdi_Akc(ByVal DaliPec As Boolean)
        ' MozeDaEditira is False when Vidi_NovaSostojba found only view rights. A confirm on a
        ' defined object is then refused and the form is reset without a question.
        If Not MozeDaEditira Then
            If MojObj.SostObj = SostDataObj.DefiniranNov OrElse MojObj.SostObj = SostDataObj.DefiniranOdBaza Then
                Korisnik.JaviNeMoze()
                Ponisti_Akc(True)
                Exit Sub
            End If
        End If
        ' A print request is dropped when the form has no confirm-and-print button.
        If DaliPec Then
            If Not bImaPotvPec Then
                DaliPec = False
            End If
        End If

        ' Print-only mode: without the confirm button nothing is saved. The object is printed and
        ' the form reset only when printing was asked for or forced; otherwise nothing happens at
        ' all.
        If Not bImaKopcePotv Then
            If DaliPec OrElse SepakPecatiDivo Then
                PorakaCekaj.Javi()
                Application.DoEvents()
                PorakaCekaj.JaviPecatenjeVoTek()
                Try
                    Me.PecatiTekObjekt()
                Catch ex As System.Exception
                    Msg.Por("GrPec")
                End Try
                Try
                    OdPocetok()
                Catch ex As System.Exception
                    Msg.Por("GrOdPoc")
                End Try
                PorakaCekaj.Brisi()
                If bEdnokraten Then
                    Me.Close()
                End If
            End If
            Exit Sub
        End If

        If Not bImaKopcePotv_STD Then
            Exit Sub
        End If
        StabilenE = False
        Dim Greska As New Greski
        ' Validation hook before anything is shown as in progress. A refusal leaves the form as it
        ' was.
        If Not Me.DrugoProveriAkc() Then
            oForm.staPrv.Panels(0).Text += "   - " & resTek.GetStrRob("nevneseno")
            Exit Sub
        End If
        oForm.staPrv.Panels(1).Text = ""
        ' From here until the end every path clears the flag and the wait message, because the Try
        ' below catches any exception from saving.
        bVoFazaNaAzuriranje = True
        PorakaCekaj.Javi()
        Application.DoEvents()

        Dim Sostojba_Prv As SostDataObj

        ' The state from before the save picks the status text and is passed to NaknadniObr.
        Sostojba_Prv = MojObj.SostObj
        Try
            ' On failure the message in Greska is shown first. MojObj.PrvaGreska is used only when
            ' Greska has none, and nothing is shown when both are empty.
            If Not MojObj.Zacuvaj(Greska) Then
                If Greska.Poraka <> "" Then
                    MessageBox.Show(Greska.Poraka)
                ElseIf MojObj.PrvaGreska.Poraka <> "" Then
                    MessageBox.Show(MojObj.PrvaGreska.Poraka)
                End If
                If Sostojba_Prv = SostDataObj.DefiniranOdBaza Then
                    oForm.staPrv.Panels(0).Text = resTek.GetStrRob("neizmeneto")
                Else
                    oForm.staPrv.Panels(0).Text = resTek.GetStrRob("nevneseno")
                End If
            Else
                If Sostojba_Prv = SostDataObj.DefiniranOdBaza Then
                    oForm.staPrv.Panels(0).Text = resTek.GetStrRob("izmeneto")
                Else
                    oForm.staPrv.Panels(0).Text = resTek.GetStrRob("vneseno")
                End If

                ' After a successful save the order is fixed: NaknadniObr, DrugoSrabotiPredPec,
                ' PrasanjaPoPotvrdi, optional print, DrugoSrabotiPoPec, OdPocetok. Printing and
                ' the reset have their own Try, so a failed print still lets the form reset.
                MojObj.NaknadniObr(Sostojba_Prv)

                DrugoSrabotiPredPec()

                PrasanjaPoPotvrdi()

                If DaliPec OrElse SepakPecatiDivo Then
                    PorakaCekaj.JaviPecatenjeVoTek()
                    Try
                        Me.PecatiTekObjekt()
                    Catch ex As System.Exception
                        Msg.Por("GrPec")
                    End Try
                End If

                DrugoSrabotiPoPec()

                Try
                    OdPocetok()
                Catch ex As System.Exception
                    Msg.Por("GrOdPoc")
                End Try

            End If
        Catch ex As System.Exception
            Msg.Por("GrAzur")
        End Try
        bVoFazaNaAzuriranje = False
        PorakaCekaj.Brisi()
        If bEdnokraten Then
            Me.Close()
        End If
    End Sub

    Protected Overridable Sub PrasanjaPoPotvrdi()
    End Sub
    Protected Overridable Sub DrugoSrabotiPredPec()
    End Sub
    Protected Overridable Sub DrugoSrabotiPoPec()
    End Sub
    Protected Overridable Function DrugoProveriPredBrisenje() As Boolean
        Return True
    End Function
    Protected Overridable Sub DrugoSrabotiPoBrs()
    End Sub

    ''' <summary>
    ''' Runs on every NovaSostojba. Enable state and status text are refreshed first, and the
    ''' permission checks may then override them. During a save the checks are skipped, and an
    ''' undefined state leaves MozeDaEditira unchanged.
    ''' </summary>
    Private Sub Vidi_NovaSostojba(ByVal Sostojba As SostDataObj, ByVal Cepnat As Boolean) Handles MojObj.NovaSostojba
        DefDozvoli(Sostojba, Cepnat, cmdPotv, cmdPotvPec, cmdBrisi)
        TekAkcija()
        If Sostojba <> SostDataObj.Nedefiniran Then
            If Not bVoFazaNaAzuriranje Then
                If Sostojba = SostDataObj.DefiniranOdBaza Then
                    MozeDaEditira = True
                    ' Example: a user with Pregled but without Izmena loads a record.
                    ' MozeDaEditira becomes False and the controls fall back to the undefined
                    ' layout. Without Pregled as well, the user is told and MojObj.Odnovo resets
                    ' the object.
                    If Not TekKorisnik.ImaDozvola(AktMoznost, Korisnik.TipOperacija.Izmena) Then
                        StabilenE = False
                        If Not TekKorisnik.ImaDozvola(AktMoznost, Korisnik.TipOperacija.Pregled) Then
                            Call Korisnik.JaviNeMoze()
                            MojObj.Odnovo()
                            Exit Sub
                        Else
                            MozeDaEditira = False
                            DefDozvoli(SostDataObj.Nedefiniran, False, cmdPotv, cmdPotvPec, cmdBrisi)
                        End If
                    End If
                Else
                    ' For a new object the right checked is Vnes instead of Izmena, with the same
                    ' fallback to view-only or reset.
                    MozeDaEditira = True
                    If Not TekKorisnik.ImaDozvola(AktMoznost, Korisnik.TipOperacija.Vnes) Then
                        StabilenE = False
                        If Not TekKorisnik.ImaDozvola(AktMoznost, Korisnik.TipOperacija.Pregled) Then
                            Call Korisnik.JaviNeMoze()
                            MojObj.Odnovo()
                            Exit Sub
                        Else
                            MozeDaEditira = False
                            DefDozvoli(SostDataObj.Nedefiniran, False, cmdPotv, cmdPotvPec, cmdBrisi)
                        End If
                    End If
                End If
            End If
        End If
    End Sub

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
        ' A dialog ends through Close (its Closing handler runs ZavrsiForma): under Mono only that
        ' ends ShowDialog and gives back the windows it disabled; Dispose alone does not.
        If Modal Then Close() Else ZavrsiForma()
    End Sub

    Private Sub cmdPreg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPreg.Click
        Call CistPregled()
    End Sub

    ''' <summary>
    ''' TipEG is "G" only when the parameter says "G", and "E" for any other value. Some branches
    ''' pass TipEG, others a fixed "E" or "G".
    ''' </summary>
    Protected Overridable Sub CistPregled()
        If Not TekKorisnik.ImaDozvola(AktMoznost, Korisnik.TipOperacija.Pregled) Then
            Call Korisnik.JaviNeMoze()
            Exit Sub
        End If
        Dim TipEG As String = TekParam.ZemiStr("maska_grid_pregl").Trim
        If TipEG <> "G" Then
            TipEG = "E"
        End If
        If MojObj.InternoIme = "KatArt" Then
            IzvMatic.SifArt(TipEG, "", "", PodreduvanjeArtikli.PoSifra, "", "", "", "", "", "", KakovReport.Standarden, 0, 0, "", DaNe.Ne, PodreduvanjeArtikli.PoBrend, DaNe.Ne, "", "", "", "", DaNe.Ne, DaNe.Ne, DaNe.Ne, "", "", "", "", False, "", "", "", "", "", "", "", "", "", "", "", "", Date.Today, Date.Today)
        ElseIf MojObj.InternoIme = "Komint" Then
            IzvMatic.PregKomint(TipEG, "", "", "", "", "", Podreduvanje.PoSifra, "", KakovReport.Standarden, 0, 0, "", "N", "", DaNe.Ne, "", "", "", "", "", "", "", "", "", "", "", "", "", DaNe.Ne, "", "", "", "", DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Ne, "", "", "")
        ElseIf MojObj.InternoIme = "KObjekti" Then
            IzvMatic.PregObjekti(TipEG, "", "", "", "", "", "", "", "", "", "", "", "", "", DaNe.Nisto)
        ElseIf MojObj.InternoIme = "GrOrg" Then
            IzvMatic.PregGrOrgEd("E")
        ElseIf MojObj.InternoIme = "GrPat" Then
            IzvMatic.PregGrPat("E")
        ElseIf MojObj.InternoIme = "ProdMest" Then
            IzvMatic.PregProdMesta("E", "", "", "", "S", "", "S", False, 0, DaNe.Da, "", "", "", DaNe.Ne, "", "", "", "", "", DaNe.Ne, DaNe.Ne, "", "", "")
        ElseIf MojObj.InternoIme = "AvtKont" Then
            IzvFin.PrAvtKont("E")
        ElseIf MojObj.InternoIme = "KartKor" Then
            IzvMatic.PregKorisnici("E", "", "", "", "D", Podreduvanje.PoSifra, "", "", "", "", "", DaNe.Nisto, "", "", "", "", "", "", "", "", "S")
        ElseIf MojObj.InternoIme = "FiTabela" Then
            IzvMatic.PreglFiTab("E", "")
        ElseIf MojObj.InternoIme = "OptZalPoOe" Then
            IzvMatic.PregOptZalOE("E", "", "", "", PodreduvanjeArtikli.PoSifra, DaNe.Ne, DaNe.Ne, "", "", DaNe.Ne, DaNe.Ne)
        ElseIf MojObj.InternoIme = "BankSmetki" Then
            IzvMatic.PregBankSmetki("E")
        ElseIf MojObj.InternoIme = "Dnevnik" Then
            IzvMatic.PregDnevnik("E", "", "", "", "", "", "", "", DaNe.Da, "", "", "", "", DaNe.Ne)
        ElseIf MojObj.InternoIme = "Anal" Then
            IzvMatic.PregAnal(TipEG, "", "")
        ElseIf MojObj.InternoIme = "SifKupArt" Then
            IzvMatic.PregKomSifArt("E", "", "", "", "", "", "", "", "")
        ElseIf MojObj.InternoIme = "CenKartKor" Then
            IzvMatic.PregCenKartKor("E")
        ElseIf MojObj.InternoIme = "KatHier" Then
            IzvMatic.PreglKatHier("E", "", DaNe.Ne)
        ElseIf MojObj.InternoIme = "KatAsortListi" Then
            IzvMatic.PreglKatAsortListi("E", bKatAsortPoSto)
        ElseIf MojObj.InternoIme = "Podgrupi" Then
            IzvMatic.PodgrArt(TipEG, DaNe.Ne)
        ElseIf MojObj.InternoIme = "Grupi" Then
            IzvMater.PregledMatic(TipEG, MojObj.InternoIme)
        ElseIf MojObj.InternoIme = "KatPakuv" Then
            IzvMater.PregledMatic("G", MojObj.InternoIme)
        ElseIf MojObj.InternoIme = "TarModel" Then
            IzvMater.PregledMatic("G", MojObj.InternoIme.Trim)
        ElseIf MojObj.InternoIme = "VidDog" Then
            IzvMater.PregledMatic("G", MojObj.InternoIme)
        ElseIf MojObj.InternoIme = "VernTraenje" Then
            IzvMater.PregledMatic("G", MojObj.InternoIme)
        ElseIf MojObj.InternoIme = "Sint" Then
            IzvMater.PregledMatic(TipEG, MojObj.InternoIme)
        ElseIf MojObj.InternoIme = "Klas" Then
            IzvMater.PregledMatic(TipEG, MojObj.InternoIme)
        ElseIf MojObj.InternoIme = "Drugo1" AndAlso TekParam.KonvZelezo = "D" Then ' ponekogas propust - go vrakjam samo za Zelezo
            IzvMater.PregledMatic("G", MojObj.InternoIme)
        ElseIf MojObj.InternoIme = "WhmSekcija" OrElse MojObj.InternoIme = "WhmSekcii" Then
            IzvMater.PregledMatic("G", "WhmSekcija")
        ElseIf MojObj.InternoIme = "WhmLokacija" OrElse MojObj.InternoIme = "WhmLokacii" Then
            IzvMater.PregledMatic("G", "WhmLokacija")
        ElseIf MojObj.InternoIme = "Operatori" Then
            IzvMater.PregledMatic("G", MojObj.InternoIme)
        ElseIf MojObj.InternoIme = "NacPlak" Then
            IzvMater.PregledMatic("G", MojObj.InternoIme)
        ElseIf MojObj.InternoIme.StartsWith("Drugo") AndAlso MojObj.InternoIme.Length = 6 Then
            IzvMater.PregledMatic("G", MojObj.InternoIme)
        ElseIf MojObj.InternoIme = "DrgPodel" Then
            IzvMater.PregledMatic("G", MojObj.InternoIme)
        ElseIf MojObj.InternoIme = "DrgPodel1" Then
            IzvMater.PregledMatic("G", MojObj.InternoIme)
        ElseIf MojObj.InternoIme = "CenPodgr" Then
            IzvMatic.PreglCenPoPodgr("G", "", MaskCenPodgrInvert.TipKup)
        ElseIf MojObj.InternoIme = "TrosokMesto" OrElse MojObj.InternoIme = "TrosokVid" OrElse MojObj.InternoIme = "Trosok4Tip" Then
            IzvMater.PregledMatic("G", MojObj.InternoIme)
        ElseIf MojObj.InternoIme = "Spremac" Then
            IzvMater.PregledMatic("E", MojObj.InternoIme)
        ElseIf MojObj.InternoIme = "SostavPelveLin" Then
            IzvMatic.PreglSostavPelveLin("G")
        ElseIf MojObj.InternoIme = "Rabotnik" Then
            IzvMater.PregledMatic("G", MojObj.InternoIme)
        Else
            ' Any name not listed gets the "E" view from PregledMatic.
            IzvMater.PregledMatic("E", MojObj.InternoIme)
        End If

    End Sub

    ''' <summary>
    ''' Checks run in order: the Brisenje right, then the subclass privilege hook, and only then
    ''' CistoBrisi.
    ''' </summary>
    Private Sub cmdBrisi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdBrisi.Click
        StabilenE = False
        If Not TekKorisnik.ImaDozvola(AktMoznost, Korisnik.TipOperacija.Brisenje) Then
            Call Korisnik.JaviNeMoze()
            Exit Sub
        End If
        If Not BrisiProverkaPrivil() Then
            Call Korisnik.NemaPriv()
            Exit Sub
        End If
        CistoBrisi()
    End Sub

    Private Sub CistoBrisi()
        Dim Greska As New Greski

        ' An object not loaded from the database has nothing to delete, so the request becomes a
        ' normal cancel, with its own question.
        If MojObj.SostObj <> SostDataObj.DefiniranOdBaza Then
            Call Ponisti_Akc()
            Exit Sub
        End If

        If Not Msg.Norrelor("dali-moze-bris", DaNe.Ne) Then
            Exit Sub
        End If
        If Not DrugoProveriPredBrisenje() Then
            Exit Sub
        End If

        PorakaCekaj.JaviBrisenje()
        Application.DoEvents()
        ' On failure the status shows "izbrisano" prefixed with "p-ne" and the form keeps its
        ' data. DrugoSrabotiPoBrs and OdPocetok run only after a successful delete.
        If Not MojObj.Brisi(Greska) Then
            oForm.staPrv.Panels(0).Text = resTek.GetStrRob("p-ne") & resTek.GetStrRob("izbrisano")
        Else
            DrugoSrabotiPoBrs()
            oForm.staPrv.Panels(0).Text = resTek.GetStrRob("izbrisano")
            OdPocetok()
        End If
        PorakaCekaj.BrisiBrisenje()

        If bEdnokraten Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Active controls are classified by exact type name. For each key, DelegirajKeyUp True hands
    ''' it to ObrabKeyUp instead of the default action. An ActiveControl of Nothing throws inside
    ''' the Try and is reported in a message box.
    ''' </summary>
    Private Sub Preview_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Dim bControlIsTextBox As Boolean = False
        Dim bTugaOrComb As Boolean = False
        Try
            Dim StrTipKontr As String = Me.ActiveControl.GetType.Name
            If StrTipKontr = "TextBox" OrElse StrTipKontr = "NumTextBox" OrElse StrTipKontr = "TugaSifra" OrElse StrTipKontr = "StrTextBox" OrElse StrTipKontr = "Kluc" OrElse StrTipKontr = "OpstTextBox" OrElse StrTipKontr = "DatumTextBox" OrElse StrTipKontr = "BarTextBox" Then
                bControlIsTextBox = True
            ElseIf StrTipKontr = "OpstTugaComboBox" OrElse StrTipKontr = "OpstSifComboBox" OrElse StrTipKontr = "OpstComboBox" Then
                bTugaOrComb = True
            End If
            ' F2 moves focus to cmdPonisti and then cancels.
            If e.KeyCode = Keys.F2 Then
                If DelegirajKeyUp() Then
                    ObrabKeyUp(sender, e)
                Else
                    e.Handled = True
                    Me.IzleziOdPolePoni()
                    Me.Ponisti_Akc()
                End If
            ElseIf e.KeyCode = Keys.Escape OrElse (e.Alt AndAlso e.KeyCode = Keys.E) Then
                ' Escape is left to the listed combo boxes. Escape elsewhere, or Alt+E, closes the
                ' form only when the object is unchanged and EscapeZatvoriForma allows it.
                If bTugaOrComb AndAlso e.KeyCode = Keys.Escape Then
                    Exit Sub
                End If
                If DelegirajKeyUp() Then
                    ObrabKeyUp(sender, e)
                ElseIf Not MojObj.CepnatObj Then
                    If EscapeZatvoriForma Then
                        Me.Ponisti_Akc()
                        e.Handled = True
                        Me.Close()
                    End If
                End If
            ElseIf e.KeyCode = Keys.F8 Then
                If DelegirajKeyUp() Then
                    ObrabKeyUp(sender, e)
                Else
                    ' Focus moves to cmdPotv before confirming, so the field being edited is left
                    ' and validated before the save reads it.
                    Call Me.IzleziOdPole()
                    Call Me.Potvrdi_Akc(False)
                    e.Handled = True
                End If
            ElseIf e.KeyCode = Keys.F3 Then
                If DelegirajKeyUp() Then
                    ObrabKeyUp(sender, e)
                Else
                    Call Me.IzleziOdPole()
                    ' With Alt held, IzvPreglOpst.bImaAltPrn is True only for the duration of this
                    ' confirm-and-print call.
                    If e.Alt Then
                        IzvPreglOpst.bImaAltPrn = True
                    End If
                    Call Me.Potvrdi_Akc(True)
                    IzvPreglOpst.bImaAltPrn = False
                    e.Handled = True
                End If
            ElseIf e.KeyCode = Keys.Up Then
                If Not MozePreviewNavig() Then
                    Exit Sub
                End If
                ' Up and Down act as Shift+Tab and Tab, but only for text-like controls with a
                ' TabIndex above 0 and when MozePreviewNavig allows it.
                If Me.ActiveControl.TabIndex > 0 And bControlIsTextBox Then
                    System.Windows.Forms.SendKeys.Send("+" & vbTab)
                End If
            ElseIf e.KeyCode = Keys.Down Then
                If Not MozePreviewNavig() Then
                    Exit Sub
                End If
                If Me.ActiveControl.TabIndex > 0 And bControlIsTextBox Then
                    System.Windows.Forms.SendKeys.Send(vbTab)
                End If
            End If
        Catch ex As System.Exception
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Subclasses return the height to restore. The default keeps the current height, so
    ''' SrediNaEnter changes nothing unless this is overridden.
    ''' </summary>
    Protected Overridable Function TocnaVisina() As Integer
        Return Me.Height
    End Function

    Protected Overrides Sub SrediNaEnter()
        Me.Height = Me.TocnaVisina
    End Sub
    Private Sub IzleziOdPole()
        Me.ActiveControl = cmdPotv
    End Sub
    Private Sub IzleziOdPolePoni()
        Me.ActiveControl = cmdPonisti
    End Sub
#End Region 'Pocnuva forma, Tekst, Potvrdi

    ''' <summary>
    ''' Shared yes/no questions with "Ne" as the default answer, for callers outside the form.
    ''' </summary>
    Public Shared Function DaliDaProdolziSoIzm() As Boolean
        Return Msg.Norrelor("prodolzi-izm", DaNe.Ne)
    End Function
    Public Shared Function DaliDaProdolziSoIzmMatic() As Boolean
        Return Msg.Norrelor("prodolzi-izm-matic", DaNe.Ne)
    End Function

#Region "Change za TabSekcija"
    ''' <summary>
    ''' On a tab switch, the OpstChkListBox controls on the newly selected page re-check themselves
    ''' from their remembered state. Lists nested inside containers are reached through
    ''' GeneralnoSelectedIndexChanged.
    ''' </summary>
    Private Sub MojTabCel_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MojTabCel.SelectedIndexChanged
        Dim MojaStrana As TabPage = MojTabCel.SelectedTab
        If MojaStrana Is Nothing Then
            Exit Sub
        End If
        Dim Kont As Control
        Dim sTypeNameKont As String
        For Each Kont In MojaStrana.Controls
            sTypeNameKont = Kont.GetType.Name
            If sTypeNameKont = "OpstChkListBox" Then
                CType(Kont, OpstChkListBox).CekirajPoZapameteno()
            Else
                Me.GeneralnoSelectedIndexChanged(Kont)
            End If
        Next Kont
    End Sub

    ''' <summary>
    ''' Descends only into containers matched by exact type name, and touches only OpstChkListBox
    ''' controls.
    ''' </summary>
    Private Sub GeneralnoSelectedIndexChanged(ByVal MojContainer As Control)
        Dim Kont As Control
        For Each Kont In MojContainer.Controls
            Dim sTypeNameKont As String = Kont.GetType.Name
            If sTypeNameKont = "GroupBox" OrElse sTypeNameKont = "OpstMaskTabPage" OrElse sTypeNameKont = "OpstEdenTabPage" OrElse sTypeNameKont = "TabControl" OrElse sTypeNameKont = "Panel" Then
                Me.GeneralnoSelectedIndexChanged(Kont)
            ElseIf sTypeNameKont = "OpstChkListBox" Then
                CType(Kont, OpstChkListBox).CekirajPoZapameteno()
            End If
        Next Kont
    End Sub

#End Region 'Change za TabSekcija

#Region "Override arbitrerni"

    Protected Overridable Function MozeKopceNavig() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' While this returns False, the four navigation buttons do nothing when clicked.
    ''' </summary>
    Protected Overridable Function SamHandleNavig() As Boolean
        Return False
    End Function
    Protected Overridable Function MozeKopcePregled() As Boolean
        Return True
    End Function
    Protected Overridable Sub SpecVoMaskaDozvoli()
    End Sub

#End Region 'Override arbitrerni

#Region "Properties"

    Public ReadOnly Property VoFazaNaAzuriranje() As Boolean
        Get
            Return bVoFazaNaAzuriranje
        End Get
    End Property

    ''' <summary>
    ''' Setting the property also shows or hides cmdPotv, and switches Potvrdi_Akc between saving
    ''' and print-only.
    ''' </summary>
    Public Property ImaKopcePotvrda() As Boolean
        Get
            Return bImaKopcePotv
        End Get
        Set(ByVal Value As Boolean)
            bImaKopcePotv = Value
            cmdPotv.Visible = bImaKopcePotv
        End Set
    End Property

    ''' <summary>
    ''' Must be set before Load to keep txtMaf off the form.
    ''' </summary>
    Public Property IgnResServicePack() As Boolean
        Get
            IgnResServicePack = bIgnResServicePack
        End Get
        Set(ByVal Value As Boolean)
            bIgnResServicePack = Value
        End Set
    End Property

#End Region 'Properties

    ''' <summary>
    ''' Runs in Load after the shared button strip, inside the suspended layout.
    ''' </summary>
    Public Overridable Sub NacrtajDrugi()
        'Herit ja overrides
    End Sub

#Region "Prva kontrola relativno na Maj"

    ''' <summary>
    ''' Focus goes to the control captured after DrugoLoad or, failing that, to the first text
    ''' control. TabStop is then turned off so tabbing does not land on txtMaf again.
    ''' </summary>
    Private Sub txtMaf_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMaf.Validated

        If bSpecKontrola Is Nothing Then
            bSpecKontrola = NajdiPrvaTextKontrola(Me)
        End If

        Me.ActiveControl = bSpecKontrola
        txtMaf.TabStop = False
    End Sub

#End Region 'Prva kontrola relativno na Maj

    Private Sub cmdNapred_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNapred.Click
        If SamHandleNavig() Then
            HandleNavig("Sleden")
        End If
    End Sub
    Private Sub cmdNazad_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNazad.Click
        If SamHandleNavig() Then
            HandleNavig("Prethoden")
        End If
    End Sub
    Private Sub cmdPrv_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrv.Click
        If SamHandleNavig() Then
            HandleNavig("Prv")
        End If
    End Sub
    Private Sub cmdPosleden_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPosleden.Click
        If SamHandleNavig() Then
            HandleNavig("Posleden")
        End If
    End Sub
    ''' <summary>
    ''' Receives "Sleden", "Prethoden", "Prv" or "Posleden", and only when SamHandleNavig returns
    ''' True.
    ''' </summary>
    Protected Overridable Sub HandleNavig(ByVal KonKade As String)
    End Sub

    ''' <summary>
    ''' Last step of Load, after handlers and the initial enable state.
    ''' </summary>
    Protected Overridable Sub StuffKeys_AkoTreba()
    End Sub

    Private bVoModZaListanje As Boolean
    Protected Property VoModZaListanje() As Boolean
        Get
            Return bVoModZaListanje
        End Get
        Set(ByVal Value As Boolean)
            bVoModZaListanje = Value
        End Set
    End Property

    ''' <summary>
    ''' Same walk as GeneralnoDozvoli with the flags inverted, but with no ForsEnabled exception and
    ''' no TekSys handling. Example: DrugoReadOnly True disables a DatumTextBox even if ForsEnabled
    ''' is set.
    ''' </summary>
    Protected Sub GeneralnoReadOnly(ByVal MojContainer As Control, ByVal KlucReadOnly As Boolean, ByVal DrugoReadOnly As Boolean)
        For Each Kont As Control In MojContainer.Controls
            Dim sTypeNameKont As String = Kont.GetType.Name
            If sTypeNameKont = "GroupBox" OrElse sTypeNameKont = "OpstMaskTabPage" OrElse sTypeNameKont = "OpstEdenTabPage" OrElse sTypeNameKont = "TabControl" OrElse sTypeNameKont = "Panel" Then
                GeneralnoReadOnly(Kont, KlucReadOnly, DrugoReadOnly)
            Else
                Dim bIsKluc As Boolean
                If TypeOf Kont Is Kluc Then
                    bIsKluc = True
                ElseIf TypeOf Kont Is TugaSifra Then
                    bIsKluc = CType(Kont, TugaSifra).DelOdKluc
                ElseIf TypeOf Kont Is DatumTextBox Then
                    bIsKluc = CType(Kont, DatumTextBox).DelOdKluc
                ElseIf TypeOf Kont Is OpstTextBox Then
                    bIsKluc = CType(Kont, OpstTextBox).DelOdKluc
                ElseIf TypeOf Kont Is OpstComboBoxSoSifra Then
                    bIsKluc = CType(Kont, OpstComboBoxSoSifra).DelOdKluc
                Else
                    bIsKluc = False
                End If
                If bIsKluc Then
                    ' Key controls of the text types switch ReadOnly and stay enabled. Other key
                    ' controls are disabled instead.
                    If TypeOf Kont Is Kluc OrElse TypeOf Kont Is TugaSifra OrElse TypeOf Kont Is OpstTextBox Then
                        CType(Kont, OpstTextBox).ReadOnly = KlucReadOnly
                    Else
                        Kont.Enabled = Not KlucReadOnly
                    End If
                ElseIf sTypeNameKont = "DatumTextBox" Then
                    Kont.Enabled = Not DrugoReadOnly
                ElseIf sTypeNameKont = "OpstCheckBox" Then
                    CType(Kont, OpstCheckBox).MojEnabled(Not DrugoReadOnly)
                ElseIf sTypeNameKont = "TextBox" OrElse sTypeNameKont = "NumTextBox" OrElse sTypeNameKont = "TugaSifra" OrElse sTypeNameKont = "StrTextBox" OrElse sTypeNameKont = "Kluc" OrElse sTypeNameKont = "OpstTextBox" OrElse sTypeNameKont = "BarTextBox" OrElse sTypeNameKont = "OpstTextMultBox" Then
                    CType(Kont, OpstTextBox).MojReadOnly(DrugoReadOnly)
                ElseIf sTypeNameKont = "OpstSifComboBox" OrElse sTypeNameKont = "OpstTugaComboBox" OrElse sTypeNameKont = "OpstComboBox" Then
                    Kont.Enabled = Not DrugoReadOnly
                End If
            End If
        Next Kont
    End Sub

End Class
