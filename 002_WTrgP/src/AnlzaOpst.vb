''' <summary>
''' Osnova na ekranite za analiza so potvrda (MaskSostNarac). Ekranot gi crta filterite i listata
''' (NacrtajEkran) i koga ke gi vcita podatocite so SetVlegovVoIgra(True) gi zaklucuva klucnite
''' polinja (DelOdKluc) i ja dozvoluva potvrdata. Potvrda (kopce, F8, a F3 so pecatenje) gi
''' povikuva DrugoProveriAkc i Potvrdi, pa NaknadniPotvrdi i OdPocetok; Ponisti (F2) vraka na
''' pocetok, Kraj (Esc) go zatvora ekranot.
''' </summary>
Public Class AnlzaOpst
    Inherits EkranOpst

    Private WithEvents cmdPotv As New Button
    Private WithEvents cmdPotvPec As New Button
    Private WithEvents cmdPonisti As New Button
    Private WithEvents cmdKraj As New Button

    Protected PorakaCitam As JaviPor
    Private PorakaCekaj As JaviPor

    Private bImaPotvPec As Boolean
    Private bVlegovVoIgra As Boolean = False

    ''' <summary>
    ''' Layout in pixels: the first button sits 16 from the left and 65 above the form's bottom
    ''' edge, and each further slot moves 75 + 10 = 85 to the right, so slot 1 starts at 101 and
    ''' slot 2 at 186.
    ''' </summary>
    Private KonfPrvCmdOdDolu As Integer = 65
    Private KonfPrvCmdOdLevo As Integer = 16
    Private KonfSledenCmdOdLevo As Integer = 10
    Private KonfCmdVisina As Integer = 35
    Private KonfCmdSirina As Integer = 75

    ''' <summary>
    ''' A width or height of zero or less keeps the base form's size; the size is set before Load,
    ''' so the button row is placed from the final Height.
    ''' </summary>
    Public Sub New(ByVal SirinaForma As Integer, ByVal VisinaForma As Integer, ByVal ImaPotvPec As Boolean, ByVal AktMoznost As String)
        MyBase.New(AktMoznost)
        If VisinaForma > 0 Then Height = VisinaForma
        If SirinaForma > 0 Then Width = SirinaForma
        bImaPotvPec = ImaPotvPec
        PorakaCekaj = New JaviPor(JaviPor.OpasNivo.Azuriranje, Me, JaviPor.JaviDodOpc.Nisto)
        PorakaCitam = New JaviPor(JaviPor.OpasNivo.Pregled, Me, JaviPor.JaviDodOpc.Nisto)
    End Sub

#Region "Sredi sodrza"
    Protected Overridable Sub NacrtajEkran()
    End Sub
    Protected Overridable Sub DrugoLoad()
    End Sub
    Protected Overridable Sub OdPocetok()
    End Sub
    Protected Overridable Function DrugoProveriAkc() As Boolean
        Return True
    End Function
    Protected Overridable Function Potvrdi(ByRef NasaGreska As Greski) As Boolean
        Return True
    End Function
    Protected Overridable Sub NaknadniPotvrdi()
    End Sub
    Protected Overridable Sub PecatiTekObjekt()
    End Sub
    Protected Overridable Sub RefreshJavi()
    End Sub
    Protected Overridable Sub FokusirajPrv()
    End Sub
#End Region

    ''' <summary>
    ''' NacrtajEkran runs before DrugoLoad and SetVlegovVoIgra, so the derived screen's controls
    ''' exist when key fields are enabled and confirmation is disabled at the end.
    ''' </summary>
    Private Sub AnlzaOpst_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SuspendLayout()
        Font = New Font(KonfDefFontForma, KonfDefTockiFont)
        NacrtajEkran()
        NacrtajKopcinja()
        ResumeLayout(False)
        KeyPreview = True
        DrugoLoad()
        SetVlegovVoIgra(False)
    End Sub

    Private Sub NacrtajKopcinja()
        BackColor = BojaPozadina()
        ' Without the print button the slots are Potvrdi 0, Ponisti 1, Kraj 2; with it Potvrdi 0,
        ' print 1, Ponisti 2, Kraj 3.
        Dim Slot As Integer = 0
        SledenButton("cmd-potv", cmdPotv, Slot, 101)
        If bImaPotvPec Then
            Slot += 1
            SledenButton("cmd-potv-pec", cmdPotvPec, Slot, 102)
        End If
        SledenButton("cmd-poni", cmdPonisti, Slot + 1, 103)
        SledenButton("cmd-kraj", cmdKraj, Slot + 2, 104)
        Controls.AddRange(New Control() {cmdPotv, cmdPonisti, cmdKraj})
        If bImaPotvPec Then Controls.Add(cmdPotvPec)
        ' With CausesValidation off, Ponisti and Kraj can be clicked while a field still fails its
        ' validation.
        cmdPonisti.CausesValidation = False
        cmdKraj.CausesValidation = False
    End Sub

    Private Sub SledenButton(ByVal Kod As String, ByVal cmd As Button, ByVal KojButton As Integer, ByVal MojTabIndex As Integer)
        cmd.Location = New Point(KonfPrvCmdOdLevo + (KonfCmdSirina + KonfSledenCmdOdLevo) * KojButton, Height - KonfPrvCmdOdDolu)
        cmd.Size = New Size(KonfCmdSirina, KonfCmdVisina)
        cmd.Text = resTek.GetStrRob(Kod)
        cmd.TabIndex = MojTabIndex
        cmd.BackColor = Color.FromArgb(189, 189, 214)
        cmd.FlatStyle = FlatStyle.Popup
        ' The bottom-left anchor keeps the row at the same distance from the bottom when the form
        ' is resized.
        cmd.Anchor = AnchorStyles.Left Or AnchorStyles.Bottom
    End Sub

    ''' <summary>
    ''' True koga podatocite za analizata se vcitani: klucnite polinja se zaklucuvaat, a potvrdata e
    ''' dozvolena. False gi otvora klucnite polinja za nov izbor.
    ''' </summary>
    Protected Sub SetVlegovVoIgra(ByVal Vlegov As Boolean)
        bVlegovVoIgra = Vlegov
        cmdPotv.Enabled = Vlegov
        ' cmdPotvPec exists from construction, so it can be toggled here even when it was never
        ' added to Controls.
        cmdPotvPec.Enabled = Vlegov
        DozvoliKluc(Me, Not Vlegov)
    End Sub

    ''' <summary>
    ''' Containers are only searched, never disabled themselves; controls without DelOdKluc, or of
    ''' other types, keep their Enabled state.
    ''' </summary>
    Private Sub DozvoliKluc(ByVal MojContainer As Control, ByVal KlucEnabled As Boolean)
        For Each Kont As Control In MojContainer.Controls
            Dim DelOdKluc As Boolean = False
            If TypeOf Kont Is GroupBox OrElse TypeOf Kont Is Panel OrElse TypeOf Kont Is TabControl OrElse TypeOf Kont Is TabPage Then
                DozvoliKluc(Kont, KlucEnabled)
            ElseIf TypeOf Kont Is DatumTextBox Then
                DelOdKluc = CType(Kont, DatumTextBox).DelOdKluc
            ElseIf TypeOf Kont Is OpstTextBox Then
                DelOdKluc = CType(Kont, OpstTextBox).DelOdKluc
            ElseIf TypeOf Kont Is OpstComboBoxSoSifra Then
                DelOdKluc = CType(Kont, OpstComboBoxSoSifra).DelOdKluc
            End If
            If DelOdKluc Then Kont.Enabled = KlucEnabled
        Next
    End Sub

    Private Sub Potvrdi_Akc(ByVal DaliPec As Boolean)
        ' Confirmation does nothing until the data has been loaded, whichever key or button
        ' started it.
        If Not bVlegovVoIgra Then Return
        If Not DrugoProveriAkc() Then
            oForm.staPrv.Panels(0).Text = resTek.GetStrRob("nevneseno")
            FokusirajPrv()
            Return
        End If
        Dim NasaGreska As Greski
        ' DoEvents lets the waiting message paint before Potvrdi, which may take long, blocks the
        ' form.
        PorakaCekaj.Javi()
        Application.DoEvents()
        Dim Uspesno As Boolean = False
        Try
            Uspesno = Potvrdi(NasaGreska)
        Catch ex As System.Exception
            Msg.Por("GrAzur")
        End Try
        PorakaCekaj.Brisi()
        If Not Uspesno Then
            If NasaGreska.Poraka <> "" Then MessageBox.Show(NasaGreska.Poraka)
            oForm.staPrv.Panels(0).Text = resTek.GetStrRob("nevneseno")
            FokusirajPrv()
            Return
        End If
        oForm.staPrv.Panels(0).Text = resTek.GetStrRob("vneseno")
        ' Printing happens only after a successful Potvrdi, and a print error does not stop
        ' NaknadniPotvrdi or OdPocetok from running.
        If DaliPec Then
            Try
                PecatiTekObjekt()
            Catch ex As System.Exception
                Msg.Por("GrPec")
            End Try
        End If
        ' NaknadniPotvrdi runs outside a Try, so an exception from it skips OdPocetok and reaches
        ' the caller.
        NaknadniPotvrdi()
        Try
            OdPocetok()
        Catch ex As System.Exception
            Msg.Por("GrOdPoc")
        End Try
    End Sub

    Private Sub Ponisti_Akc()
        ' Ponisti has no bVlegovVoIgra check, so it resets the screen whether or not data is
        ' loaded.
        OdPocetok()
    End Sub

    Private Sub cmdPotv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPotv.Click
        Potvrdi_Akc(False)
    End Sub

    Private Sub cmdPotvPec_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPotvPec.Click
        Potvrdi_Akc(True)
    End Sub

    Private Sub cmdPonisti_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPonisti.Click
        Ponisti_Akc()
    End Sub

    Private Sub cmdKraj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKraj.Click
        Close()
    End Sub

    ''' <summary>
    ''' KeyPreview, set in Load, delivers these keys to the form before the focused control; moving
    ''' focus to a button first lets the field being left run its validation.
    ''' </summary>
    Private Sub AnlzaOpst_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Try
            If e.KeyCode = Keys.F2 Then
                e.Handled = True
                cmdPonisti.Focus()
                Ponisti_Akc()
            ElseIf e.KeyCode = Keys.F8 Then
                e.Handled = True
                cmdPotv.Focus()
                Potvrdi_Akc(False)
            ElseIf e.KeyCode = Keys.F3 AndAlso bImaPotvPec Then
                e.Handled = True
                cmdPotv.Focus()
                Potvrdi_Akc(True)
            ElseIf e.KeyCode = Keys.Escape AndAlso EscapeZatvoriForma AndAlso Not bVlegovVoIgra Then
                e.Handled = True
                Close()
            End If
        Catch ex As System.Exception
            ' Errors from any key action are shown with the base exception text followed by the
            ' outer message.
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
        End Try
    End Sub

End Class
