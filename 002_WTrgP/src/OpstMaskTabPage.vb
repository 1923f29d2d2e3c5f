' Base tab page for editing one data object. It draws confirm, confirm-and-print and delete
' buttons along the bottom plus a status label, and keeps control enablement and the label in step
' with the object's state. When the object raises NovaSostojba, the handler re-applies DefDozvoli
' and TekAkcija. Confirm asks DrugoProveriAkc and then raises BaraNov; delete flags or resets the
' object and raises IzbrisanTab, leaving the host to act. Derived pages supply field behaviour
' through the overridable hooks, which do nothing here.
Imports System.Windows.Forms
Imports System.ComponentModel
Imports WTrgP.OpstImeta
Imports WTrgP.Opreden

Public Class OpstMaskTabPage
    Inherits OpstTabPage


    Private WithEvents cmdBrisi As New System.Windows.Forms.Button
    Protected WithEvents cmdNazad As New System.Windows.Forms.Button
    Private WithEvents MojObj As BazaOpstObj
    Protected WithEvents cmdPosleden As New System.Windows.Forms.Button
    Protected WithEvents cmdPotv As New System.Windows.Forms.Button
    Private WithEvents cmdPotvPec As New System.Windows.Forms.Button

    Public Event IzbrisanTab(ByVal KojTab As OpstTabPage)
    Protected WithEvents cmdPrv As New System.Windows.Forms.Button
    Private WithEvents cmdPreg As New System.Windows.Forms.Button
    Protected WithEvents cmdNapred As New System.Windows.Forms.Button
    Public Event BaraNov(ByVal KojPodTip As String)
    ''' <summary>
    ''' Button layout in pixels: the first button sits 16 from the left and 40 above the bottom
    ''' edge, each button is 75x35, and there are 10 between buttons.
    ''' </summary>
    Private KonfPrvCmdOdDolu As Integer = 40
    Private KonfPrvCmdOdLevo As Integer = 16
    Private KonfSledenCmdOdLevo As Integer = 10
    Private KonfCmdVisina As Integer = 35
    Private KonfCmdSirina As Integer = 75
    Private KonfCmdNavigSirina As Integer = 36
    Private lblPor As New Label
    ''' <summary>
    ''' Controls whether the confirm-and-print button is shown. It is set in DrugoInic, which runs
    ''' after the buttons are drawn.
    ''' </summary>
    Private bImaPotvPec As Boolean = False
    Private bVoForma As Form
    ''' <summary>
    ''' Order matters. The buttons are drawn and enabled for an undefined object first, DrugoInic
    ''' then records the form and print flag, and TekAkcija writes the first status text.
    ''' </summary>
    Public Sub New(ByVal OpstObjekt As BazaOpstObj, ByVal AktMoznost As String, ByVal VoForma As Form, ByVal PodTip As String)
        MyBase.New(PodTip)
        MojObj = OpstObjekt
        NacrtajEkran()
        DrugoInic(OpstObjekt, 0, 0, False, VoForma)
        TekAkcija()
    End Sub


    Private Sub NacrtajEkran()

        NacrtajZaednicki()
        ' The page starts as if no object is defined: key fields are editable and saving is
        ' disabled.
        DefDozvoli(SostDataObj.Nedefiniran, False, cmdPotv, cmdPotvPec, cmdBrisi)
    End Sub

    Protected Overridable Sub PecatiTekObjekt()
        'override
    End Sub


    Protected Overridable Sub OdPocetok()
        'override
    End Sub
    Public Overridable Sub AktivirajPrvoPole()
        'override
    End Sub


    ''' <summary>
    ''' Gate for confirmation; returning False stops Potvrdi_Akc before anything is raised.
    ''' </summary>
    Protected Overridable Function DrugoProveriAkc() As Boolean
        Return True
    End Function
    Private Sub DrugoInic(ByVal OpstObjekt As BazaOpstObj, ByVal SirinaForma As Integer, ByVal VisinaForma As Integer, ByVal ImaPotvPec As Boolean, ByVal VoForma As Form)
        ' Zero or negative sizes keep the current dimensions, and the constructor passes 0 for
        ' both.
        If VisinaForma > 0 Then Me.Height = VisinaForma
        If SirinaForma > 0 Then Me.Width = SirinaForma
        bImaPotvPec = ImaPotvPec
        bVoForma = VoForma
        SrediPor()

    End Sub

    ''' <summary>
    ''' Returns True and disposes the page when closing may proceed. That happens immediately for an
    ''' unchanged object; otherwise the user must confirm discarding, with different prompts for a
    ''' loaded and a new object and No as the default.
    ''' </summary>
    Private Function ZavrsiForma() As Boolean
        Dim BaraNorrelor As Boolean
        BaraNorrelor = True
        If MojObj.CepnatObj Then
            If MojObj.SostObj = SostDataObj.DefiniranOdBaza Then
                BaraNorrelor = Msg.Norrelor("ponisti-izm", DaNe.Ne)
            Else
                BaraNorrelor = Msg.Norrelor("ponisti-vns", DaNe.Ne)
            End If
        End If
        If BaraNorrelor Then
            Me.Dispose()
        End If
        Return BaraNorrelor
    End Function
 
    Private Sub frmArt_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ' Cancelling the close is the inverse of ZavrsiForma's answer.
        e.Cancel = Not ZavrsiForma()
    End Sub

    Private Sub DefDozvoli(ByVal SostData As SostDataObj, ByVal Cepnat As Boolean, _
        ByVal cmdPotv As Button, ByVal cmdPotvPec As Button, ByVal cmdBrisi As Button)


        Dim MozePromenaNaKluc As Boolean
        Dim MozeCuvanje As Boolean
        ' For an undefined object, only key fields are editable and there is nothing to save. For
        ' a defined object, saving is allowed and key fields stay editable only until something
        ' changes, so a loaded, edited record locks its key.
        If SostData = SostDataObj.Nedefiniran Then
            MozePromenaNaKluc = True
            MozeCuvanje = False
        Else
            If Not Cepnat Then MozePromenaNaKluc = True Else MozePromenaNaKluc = False
            MozeCuvanje = True
        End If
        cmdPotv.Enabled = MozeCuvanje
        If bImaPotvPec Then
            cmdPotvPec.Enabled = MozeCuvanje
        Else
            cmdPotvPec.Visible = False
        End If
        cmdBrisi.Enabled = True
        GeneralnoDozvoli(Me, MozePromenaNaKluc, MozeCuvanje)
    End Sub


    Private Sub GeneralnoDozvoli(ByVal MojContainer As Windows.Forms.Control, ByVal KlucEnabled As Boolean, ByVal DrugoEnabled As Boolean)
        For Each ctl As Control In MojContainer.Controls
            Dim MojType As String
            MojType = ctl.GetType().Name
            ' Containers are matched by exact runtime type name, so derived container classes are
            ' not descended into.
            If MojType = "GroupBox" OrElse MojType = "OpstTabPage" OrElse MojType = "TabControl" Then
                GeneralnoDozvoli(ctl, KlucEnabled, DrugoEnabled)
            Else
                Dim MozePromenaNaKluc As Boolean
                Dim TekTugaSifra As TugaSifra
                Dim TekDatum As DatumTextBox
                Dim TekOpstTextBox As OpstTextBox
                ' Kluc always counts as a key field; the other field types decide through their
                ' DelOdKluc flag, and anything else is a non-key control.
                If TypeOf ctl Is Kluc Then
                    MozePromenaNaKluc = True
                ElseIf TypeOf ctl Is TugaSifra Then
                    TekTugaSifra = ctl
                    MozePromenaNaKluc = TekTugaSifra.DelOdKluc
                ElseIf TypeOf ctl Is DatumTextBox Then
                    TekDatum = ctl
                    MozePromenaNaKluc = TekDatum.DelOdKluc
                ElseIf TypeOf ctl Is OpstTextBox Then
                    TekOpstTextBox = ctl
                    MozePromenaNaKluc = TekOpstTextBox.DelOdKluc
                Else
                    MozePromenaNaKluc = False
                End If
                If MozePromenaNaKluc Then
                    ctl.Enabled = KlucEnabled
                Else
                    ' Non-key fields are made read-only rather than disabled when editing is off.
                    ' The exception is DatumTextBox, which is enabled or disabled, and controls of
                    ' other types are left as they are.
                    If MojType = "DatumTextBox" Then
                        ctl.Enabled = DrugoEnabled
                    ElseIf (MojType = "TextBox" Or MojType = "NumTextBox" Or MojType = "TugaSifra" OrElse MojType = "StrTextBox" OrElse MojType = "Kluc" OrElse MojType = "OpstTextBox") AndAlso TypeOf ctl Is OpstTextBox Then
                        TekOpstTextBox = ctl
                        TekOpstTextBox.MojReadOnly(Not DrugoEnabled)
                    End If
                End If
            End If
        Next
    End Sub
    Private Sub NacrtajZaednicki()

        Me.BackColor = System.Drawing.Color.FromArgb(CType(214, Byte), CType(214, Byte), CType(231, Byte))
        If TekParam.MozeGorePor = "D" Then Me.Controls.Add(lblPor)

        lblPor.Text = UCase(" ")
        lblPor.BackColor = System.Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
        lblPor.AutoSize = True
        lblPor.Dock = DockStyle.Right
        lblPor.ForeColor = System.Drawing.Color.White
        lblPor.BorderStyle = BorderStyle.FixedSingle
        lblPor.Font = New System.Drawing.Font(TekProm.fontTek, 12, FontStyle.Bold)
        Dim OffNavig As Integer
        OffNavig = 0

        ' Buttons use slots 0 and 2. Without the print button, delete sits at 16 + 2*85 = 186,
        ' leaving a gap; with it, OffNavig adds 85 and puts delete at 271.
        SledenButton("cmd-otvorinov", cmdPotv, 0, 101, OffNavig, PatekaExe + "4.ico")
        If bImaPotvPec Then
            SledenButton("cmd-potv-pec", cmdPotvPec, 1, 102, OffNavig, PatekaExe + "printers2.ico")
            OffNavig = OffNavig + (KonfCmdSirina + KonfSledenCmdOdLevo)
        End If
        SledenButton("cmd-brisi", cmdBrisi, 2, 104, OffNavig, PatekaExe + "Rec1.ico")

        Me.Controls.AddRange(New Control() {cmdPotv, cmdPotvPec, cmdBrisi})
        ' These buttons skip validation of the field being left, so they still work when the
        ' current field fails validation.
        cmdPreg.CausesValidation = False
        cmdBrisi.CausesValidation = False
        cmdPrv.CausesValidation = False
        cmdNazad.CausesValidation = False
        cmdNapred.CausesValidation = False
        cmdPosleden.CausesValidation = False
    End Sub
    
    Private Sub SledenButton(ByVal Kod As String, ByVal cmd As Button, ByVal KojButton As Integer, ByVal MojTabIndex As Integer, ByVal OffNavig As Integer, ByVal KojaSlika As String)
        Dim MojaLokacijaX As Integer
        Dim MojaLokacijaY As Integer
        ' X = 16 + slot*85 + offset, so slot 2 with no offset gives 186. Y sits 40 pixels above
        ' the bottom at this moment, and the bottom-left anchor keeps the button there on resize.
        MojaLokacijaX = KonfPrvCmdOdLevo + KojButton * (KonfCmdSirina + KonfSledenCmdOdLevo) + OffNavig
        MojaLokacijaY = Me.Height - KonfPrvCmdOdDolu
        cmd.Location = New System.Drawing.Point(MojaLokacijaX, MojaLokacijaY)
        cmd.Size = New System.Drawing.Size(KonfCmdSirina, KonfCmdVisina)
        cmd.Text = resTek.GetStrRob(Kod)
        cmd.TabIndex = MojTabIndex
        cmd.BackColor = System.Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
        cmd.FlatStyle = FlatStyle.Popup
        ' The image is read from disk here and released through the Disposed handler
        ' OslobodiSlika.
        cmd.Image = System.Drawing.Image.FromFile(KojaSlika)
        AddHandler cmd.Disposed, AddressOf OslobodiSlika
        cmd.ImageAlign = ContentAlignment.BottomRight
        cmd.TextAlign = ContentAlignment.BottomLeft
        cmd.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
    End Sub


    Private Sub OslobodiSlika(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim cmd As Button = CType(sender, Button)
        If cmd.Image IsNot Nothing Then cmd.Image.Dispose()
    End Sub

    Private Sub TekAkcija()
        Dim TekSost As SostDataObj
        Dim CepnatObj As Boolean
        Dim CepnatStr As String
        TekSost = MojObj.SostObj
        CepnatObj = MojObj.CepnatObj
        ' Status text is a space, then '*' if the object has unsaved changes or a space otherwise,
        ' then the resource string for its state.
        If CepnatObj Then
            CepnatStr = "*"
        Else
            CepnatStr = " "
        End If
        If TekSost = SostDataObj.DefiniranOdBaza Then
            lblPor.Text = " " & CepnatStr & resTek.GetStrRob("akc-odbaza")
        ElseIf TekSost = SostDataObj.DefiniranNov Then
            lblPor.Text = " " & CepnatStr & resTek.GetStrRob("akc-nov")
        ElseIf TekSost = SostDataObj.Nedefiniran Then
            lblPor.Text = " " & CepnatStr & resTek.GetStrRob("akc-nedef")
        End If

    End Sub

    ''' <summary>
    ''' Shows the unchanged or not-entered message in status panel 0, depending on whether the
    ''' object came from the database, then lets the derived page reset through OdPocetok.
    ''' </summary>
    Protected Sub Ponisti_Akc()
        If MojObj.SostObj = SostDataObj.DefiniranOdBaza Then
            oForm.staPrv.Panels(0).Text = resTek.GetStrRob("neizmeneto")
        Else
            oForm.staPrv.Panels(0).Text = resTek.GetStrRob("nevneseno")
        End If
        OdPocetok()
    End Sub

    Private Sub Potvrdi_Akc(ByVal DaliPec As Boolean)
        Dim sMsg As Greski
        
        If Not DrugoProveriAkc() Then Exit Sub


        oForm.staPrv.Panels(1).Text = ""
        ' Raises the request for a new entry of this PodTip; what happens next is left to the
        ' subscriber.
        RaiseEvent BaraNov(PodTip)
    End Sub


    Private Sub Vidi_NovaSostojba(ByVal Sostojba As SostDataObj, ByVal Cepnat As Boolean) Handles MojObj.NovaSostojba
        DefDozvoli(Sostojba, Cepnat, cmdPotv, cmdPotvPec, cmdBrisi)
        TekAkcija()
    End Sub
    Private Sub cmdPotvPec_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPotvPec.Click
        Potvrdi_Akc(True)
    End Sub

    Private Sub cmdPotv_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPotv.Click
        Potvrdi_Akc(False)
    End Sub


    Private Sub cmdPreg_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPreg.Click
        ' The object named KatArt gets its own report call with fixed defaults and today's date
        ' range; every other object uses the generic preview.
        If MojObj.InternoIme = "KatArt" Then
            IzvMatic.SifArt("G", "", "", PodreduvanjeArtikli.PoSifra, "", "", "", "", "", "", KakovReport.Standarden, 0, 0, "", DaNe.Ne, PodreduvanjeArtikli.PoBrend, DaNe.Ne, "", "", "", "", DaNe.Ne, DaNe.Ne, DaNe.Ne, "", "", "", "", False, "", "", "", "", "", "", "", "", "", "", "", "", Date.Today, Date.Today)
        Else
            IzvMater.PregledMatic("E", MojObj.InternoIme())
        End If

    End Sub

    Private Sub cmdBrisi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdBrisi.Click
        Dim sMsg As Greski
        oForm.staPrv.Panels(0).Text = resTek.GetStrRob("izbrisano")
        ' A record from the database is only flagged Izbrisan, while a new or undefined one is
        ' reset instead. IzbrisanTab is raised either way.
        If MojObj.SostObj = SostDataObj.DefiniranOdBaza Then
            MojObj.Izbrisan = True
        Else
            OdPocetok()
        End If
        RaiseEvent IzbrisanTab(Me)
    End Sub

    Protected Overridable Function TocnaVisina() As Integer
        Return Me.Height() 'override
    End Function

    Private Sub IzleziOdPole()
        ' Moves focus to the confirm button, which needs bVoForma as set in DrugoInic.
        bVoForma.ActiveControl = cmdPotv
    End Sub
    Private Sub SrediPor()

        ' Repeats the status label setup that NacrtajZaednicki also performs; the label is
        ' attached only when the MozeGorePor parameter is D.
        If TekParam.MozeGorePor = "D" Then Me.Controls.Add(lblPor)

        lblPor.Text = UCase(" ")
        lblPor.BackColor = System.Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))

        lblPor.AutoSize = True
        lblPor.Dock = DockStyle.Right
        lblPor.ForeColor = System.Drawing.Color.White
        lblPor.BorderStyle = BorderStyle.FixedSingle
        lblPor.Font = New System.Drawing.Font(TekProm.fontTek, 12, FontStyle.Bold)

    End Sub
    ''' <summary>
    ''' Gives the three buttons consecutive tab indexes from PocIndex, so 20 gives 20, 21 and 22,
    ''' replacing the 101, 102 and 104 set at construction.
    ''' </summary>
    Public Sub CmdStaviNovTabIndex(ByVal PocIndex As Integer)
        cmdPotv.TabIndex = PocIndex
        cmdPotvPec.TabIndex = PocIndex + 1
        cmdBrisi.TabIndex = PocIndex + 2
    End Sub
End Class
