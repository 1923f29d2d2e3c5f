''' <summary>
''' Pop-up form that collects chart settings: one of five chart types, a top count, a check-box
''' flag, one entry from each of two comma-separated lists, and a title length. The constructor lays
''' out the fields through the base-class helpers. NaknadnoPostavi then shifts those fields and
''' fills the two combo boxes, and SledenButton places the two buttons along the bottom. The preview
''' button, or the form losing focus, runs NapustiSoRezultat, which hides the form and copies the
''' control values into the fields behind the public properties. The close button, F2 and Escape
''' only hide the form, so the previously committed values stay in place.
''' </summary>
Public Class NasPanelPopUpDijagram
    Inherits EkranOpst

    ''' <summary>
    ''' Button layout in pixels: the first button sits 90 above the bottom edge and 16 from the
    ''' left, and each further button sits 15 past the previous button's 80-pixel width.
    ''' </summary>
    Private KonfPrvCmdOdDolu As Integer = 90
    Private KonfPrvCmdOdLevo As Integer = 16
    Private KonfSledenCmdOdLevo As Integer = 15
    Private KonfCmdVisina As Integer = 40
    Private KonfCmdSirina As Integer = 80
    Private KonfCmdNavigSirina As Integer = 36
    Private bAktPanel As Boolean = False

    Private bVoForma As System.Windows.Forms.Form
    ''' <summary>
    ''' Set only by NapustiSoRezultat, and only when one of the chart radio buttons is checked.
    ''' </summary>
    Private bImaRezultat As Boolean = False
    Private Dijagram As shDijagram.VidDijagram = shDijagram.VidDijagram.PieChart

    ''' <summary>
    ''' Committed values that the public properties read back; these defaults hold until
    ''' NapustiSoRezultat first runs.
    ''' </summary>
    Private iTopX As Integer = 10
    Private bPrikOst As Boolean = False
    Private sNaslovi As String = ""
    Private iOdbrNsl As Integer = 0
    Private sVredn As String = ""
    Private iOdbrVredn As Integer = 0
    Private indVredn As Integer  'Indeksot na vrednosta sto e
    'povikana panelata od nea.
    Private iDolzNaslov As Integer = 12

    Public Sub New(ByVal xKoor As Integer, ByVal yKoor As Integer, _
            ByVal wNaslovi As String, ByVal wVredn As String, ByVal indV As Integer)
        MyBase.New("qwe")
        Font = New Font(TekProm.fontTekNum, 9)
        ' KeyPreview sends key presses from child controls to Preview_KeyUp first, which the
        ' arrow-key navigation relies on.
        KeyPreview = True
        Visible = False
        Location = New Point(xKoor, yKoor)
        Size = New Size(350, 440)
        Text = resTek.GetStrRob("postavi")
        sNaslovi = wNaslovi : sVredn = wVredn : indVredn = indV

        NovBezGroup()

        DodPoleMe("topx", 4, lblTopX, txtTopX)
        DodPoleMe("prazen", 14, lblPrikOst, chPrikOst)
        NadoluTekMe(1.0)
        DodPoleMe("p-naslov", 14, lblNaslovi, cboNaslovi)
        DodPoleMe("dolzina-treba-da-e", 3, lblDolznaslov, txtDolzNaslov)
        NadoluTekMe(1.0)
        DodPoleMe("p-vrednosti", 14, lblVredn, cboVredn)
        ZavrsiNovBezGroup()

        ' Must run after ZavrsiNovBezGroup, because it adjusts the controls that the DodPoleMe
        ' calls above have added.
        NaknadnoPostavi()

        NovGroupRadio(grboxOpt, Me, "p-prik")
        DodPoleRadio("p-pie", optPie)
        DodPoleRadio("p-dough", optDough)
        DodPoleRadio("p-linech", optLine)
        DodPoleRadio("p-horbar", optHorBar)
        DodPoleRadio("p-vertbar", optVertBar)
        ZavrsiGroupRadio(190)

        ' BrCmd stays 0, so neither button gets an extra offset: cmdBaraj lands at x 16, and
        ' cmdKraj, in slot 2, lands at 16 + 2*(80+15) = 206.
        Dim BrCmd As Integer = 0
        SledenButton("pregled", cmdBaraj, 0, 101, BrCmd, modPrv.PatekaExe & "4.ico")
        SledenButton("cmd-kraj", cmdKraj, 2, 108, BrCmd, modPrv.PatekaExe & "2.ico")

        Controls.Add(cmdBaraj)
        Controls.Add(cmdKraj)
    End Sub
    Private Sub NaknadnoPostavi()
        txtTopX.Text = "10"
        txtTopX.Left -= 100 : txtTopX.BringToFront()
        chPrikOst.Text = resTek.GetStrRob("prik-ost")
        chPrikOst.Checked = True
        chPrikOst.Left = txtTopX.Left : chPrikOst.BringToFront()
        cboNaslovi.Font = New Font(TekProm.fontTekNum, 10)
        cboNaslovi.Left = txtTopX.Left : cboNaslovi.BringToFront()

        ' The loop stops one short of UBound, so the last split piece is skipped and the list is
        ' expected to end with a comma: "A,B,C," gives four pieces and three items. After the
        ' loop, iNasl equals the item count, so three or more items preselect the third and fewer
        ' preselect the first.
        Dim RazdeliNasl() As String = Split(sNaslovi, ",")
        Dim iNasl As Integer
        If Not RazdeliNasl Is Nothing Then
            For iNasl = 0 To UBound(RazdeliNasl) - 1
                cboNaslovi.Items.Add(RazdeliNasl(iNasl))

            Next
            If iNasl > 2 Then
                cboNaslovi.SelectedIndex = 2
            Else
                cboNaslovi.SelectedIndex = 0
            End If
        End If
        cboVredn.Font = New Font(TekProm.fontTekNum, 10)
        cboVredn.Left = txtTopX.Left : cboVredn.BringToFront()

        ' Follows the same trailing-comma rule as the headings; the entry at indVredn is
        ' preselected and has to fall within the added items.
        Dim RazdeliVr() As String = Split(sVredn, ",")
        Dim iVr As Integer
        If Not sVredn Is Nothing Then
            For iVr = 0 To UBound(RazdeliVr) - 1
                cboVredn.Items.Add(RazdeliVr(iVr))
            Next
            cboVredn.SelectedIndex = indVredn
        End If
        txtDolzNaslov.Text = "12"
        txtDolzNaslov.Left -= 40 : txtDolzNaslov.BringToFront()
    End Sub
    ''' <summary>
    ''' Places a button in slot KojButton: left = 16 + KojButton*95 + OffNavig and top = form height
    ''' - 90, which is 350 for the 440 height set in the constructor. The bottom anchor keeps that
    ''' gap if the form is resized.
    ''' </summary>
    Private Sub SledenButton(ByVal Kod As String, ByVal cmd As Button, _
            ByVal KojButton As Integer, ByVal MojTabIndex As Integer, _
            ByVal OffNavig As Integer, ByVal KojaSlika As String)
        Dim PozLevo As Integer = KonfPrvCmdOdLevo + KojButton * _
                (KonfCmdSirina + KonfSledenCmdOdLevo) + OffNavig
        Dim PozGore As Integer = Me.Height - KonfPrvCmdOdDolu
        cmd.Location = New Point(PozLevo, PozGore)
        cmd.Size = New Size(KonfCmdSirina, KonfCmdVisina)
        cmd.Text = resTek.GetStrRob(Kod)
        cmd.TabIndex = MojTabIndex
        cmd.BackColor = System.Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
        cmd.FlatStyle = Windows.Forms.FlatStyle.Popup
        cmd.Image = System.Drawing.Image.FromFile(KojaSlika)
        cmd.ImageAlign = System.Drawing.ContentAlignment.BottomRight
        cmd.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        cmd.Anchor = AnchorStyles.Left Or AnchorStyles.Bottom

    End Sub

    Public ReadOnly Property AktPanel() As Boolean
        Get
            Return bAktPanel
        End Get
    End Property
    ''' <summary>
    ''' Resets the chart choice to pie on every activation instead of keeping the last one, and puts
    ''' focus in the count box.
    ''' </summary>
    Public Sub Aktiviraj()
        bAktPanel = True
        optPie.Checked = True
        txtTopX.Focus()
    End Sub
    Public Sub Deaktiviraj()
        Visible = False
        bAktPanel = False
    End Sub

    ''' <summary>
    ''' Losing focus counts as confirming, so the current control values are committed just as with
    ''' the preview button.
    ''' </summary>
    Private Sub NasPanelPopUpDijagram_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Leave
        NapustiSoRezultat()

    End Sub
    ''' <summary>
    ''' Hides the form first, then copies the control state into the fields. If no radio button is
    ''' checked, Dijagram keeps its earlier value and the scan below leaves bImaRezultat False. A
    ''' top count or title length that converts to zero or less falls back to 10 or 12 respectively.
    ''' </summary>
    Private Sub NapustiSoRezultat()
        Deaktiviraj()
        If optDough.Checked = True Then
            Dijagram = shDijagram.VidDijagram.DoughnutChart
        ElseIf optLine.Checked = True Then
            Dijagram = shDijagram.VidDijagram.LineChart
        ElseIf optVertBar.Checked = True Then
            Dijagram = shDijagram.VidDijagram.VertBarChart
        ElseIf optHorBar.Checked = True Then
            Dijagram = shDijagram.VidDijagram.HorBarChart
        ElseIf optPie.Checked = True Then
            Dijagram = shDijagram.VidDijagram.PieChart
        End If
        bPrikOst = chPrikOst.Checked
        If Konv.ObjVoInt(txtTopX.Text) > 0 Then
            iTopX = Konv.ObjVoInt(txtTopX.Text)
        Else : iTopX = 10
        End If
        iOdbrNsl = cboNaslovi.SelectedIndex
        iOdbrVredn = cboVredn.SelectedIndex
        bImaRezultat = False
        For Each KoCon As Control In grboxOpt.Controls
            If TypeOf KoCon Is OpstRadioButton Then
                Dim OptMe As OpstRadioButton = CType(KoCon, OpstRadioButton)
                If OptMe.Checked = True Then
                    bImaRezultat = True
                    Exit For
                End If
            End If
        Next

        If Konv.ObjVoInt(txtDolzNaslov.Text) > 0 Then
            iDolzNaslov = Konv.ObjVoInt(txtDolzNaslov.Text)
        Else : iDolzNaslov = 12
        End If
    End Sub


    ''' <summary>
    ''' Hides the form without committing, so the properties keep the values from the last commit.
    ''' </summary>
    Private Sub cmdKraj_Click(ByVal sender As Object, _
                ByVal e As System.EventArgs) Handles cmdKraj.Click
        Deaktiviraj()
    End Sub
    ''' <summary>
    ''' F2 closes without committing, while Escape closes only when the base-class flag
    ''' EscapeZatvoriForma allows it; F8, F12 and Alt+B are swallowed. Up and Down move focus back
    ''' or forward by sending Shift+Tab or Tab, but only from the text-like control types listed by
    ''' name, only when the control's TabIndex is above 0, and only when MozePreviewNavig agrees.
    ''' </summary>
    Private Sub Preview_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
                    Handles MyBase.KeyUp
        Dim CtrlGroup As Boolean = False
        Try
            Dim CtrlTypeName As String = ActiveControl.GetType.Name
            If CtrlTypeName = "TextBox" OrElse CtrlTypeName = "NumTextBox" _
              OrElse CtrlTypeName = "TugaSifra" OrElse CtrlTypeName = "StrTextBox" _
              OrElse CtrlTypeName = "Kluc" OrElse CtrlTypeName = "OpstTextBox" _
              OrElse CtrlTypeName = "DatumTextBox" OrElse CtrlTypeName = "OpstCheckBox" _
              OrElse CtrlTypeName = "BarTextBox" _
              Then
                CtrlGroup = True
            End If
            If e.KeyCode = Keys.F2 Then
                Deaktiviraj()
                e.Handled = True
                Return
            ElseIf e.KeyCode = Keys.Escape Then
                If EscapeZatvoriForma = True Then
                    Deaktiviraj()
                    e.Handled = True
                    Return
                End If
            ElseIf e.KeyCode = Keys.F8 OrElse e.KeyCode = Keys.F12 Then
                e.Handled = True
                Return
            ElseIf e.KeyCode = Keys.Up Then
                If MozePreviewNavig() = False Then Return
                If ActiveControl.TabIndex > 0 And CtrlGroup = True Then
                    System.Windows.Forms.SendKeys.Send("+" & vbTab)
                    e.Handled = True
                    Return
                End If
            ElseIf e.KeyCode = Keys.Down Then
                If MozePreviewNavig() = False Then Return
                If ActiveControl.TabIndex > 0 And CtrlGroup = True Then
                    System.Windows.Forms.SendKeys.Send(vbTab)
                    e.Handled = True
                    Return
                End If
            ElseIf e.KeyCode = Keys.B AndAlso e.Alt = True Then
                e.Handled = True
            End If
        Catch err As Exception
            ' Any exception, including one from reading ActiveControl when no control is active,
            ' is shown in a message box instead of propagating.
            MessageBox.Show(err.GetBaseException.ToString() & " " & err.Message)
            Exit Sub
        End Try
    End Sub


    Private Sub cmdBaraj_Click(ByVal sender As Object, _
                ByVal e As System.EventArgs) Handles cmdBaraj.Click

        NapustiSoRezultat()
    End Sub


    ''' <summary>
    ''' True only after a commit that found a checked chart radio button.
    ''' </summary>
    Public ReadOnly Property ImaRezultat() As Boolean
        Get
            Return bImaRezultat
        End Get
    End Property
    Public Property KojDijagram() As shDijagram.VidDijagram
        Get
            Return Dijagram
        End Get
        Set(ByVal Value As shDijagram.VidDijagram)
        End Set
    End Property
    ''' <summary>
    ''' The setters only store the value and do not update the controls, so the next
    ''' NapustiSoRezultat overwrites the value from the controls.
    ''' </summary>
    Public Property TopX() As Integer
        Get
            Return iTopX
        End Get
        Set(ByVal Value As Integer)
            If Value <> iTopX Then
                iTopX = Value
            End If
        End Set
    End Property
    Public Property PrikOst() As Boolean
        Get
            Return bPrikOst
        End Get
        Set(ByVal Value As Boolean)
            If Value <> bPrikOst Then
                bPrikOst = Value
            End If
        End Set
    End Property
    Public Property OdbranNaslov() As Integer
        Get
            Return iOdbrNsl
        End Get
        Set(ByVal Value As Integer)
            If Value <> iOdbrNsl Then
                iOdbrNsl = Value
            End If
        End Set
    End Property
    Public Property OdbranaVredn() As Integer
        Get
            Return iOdbrVredn
        End Get
        Set(ByVal Value As Integer)
            If Value <> iOdbrVredn Then
                iOdbrVredn = Value
            End If
        End Set
    End Property
    Public Property DolzNaslov() As Integer
        Get
            Return iDolzNaslov
        End Get
        Set(ByVal Value As Integer)
            If Value <> iDolzNaslov Then
                iDolzNaslov = Value
            End If
        End Set
    End Property


End Class
