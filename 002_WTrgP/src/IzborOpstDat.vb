' Asks the user for one or two values in DatumTextBox fields beside message labels, with an image,
' an icon and Yes/No buttons, and exposes the entries through Izbor1 and Izbor2. The constructor
' stores the question count and the per-field flags. NacrtajEkran then places the buttons and
' calls NacrtajPrasanja to create the fields and labels. It loads the image and icon from
' MsgKraj's resources and adds the second row to the form only when more than one question is
' asked. Callers set Naslov, Poraka, Poraka2, DA and NE after construction and read the entries
' once the dialog returns. Enter and the arrow keys move focus between fields instead of closing.
Imports System.Resources

Public Class IzborOpstDat
    Inherits System.Windows.Forms.Form

    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox

    Dim KonfProsecnaSirinaChar As Single = 11.5
    Private bDefKopce As DaNe = DaNe.Da
    Private WithEvents KopceDA As New System.Windows.Forms.Button
    Private WithEvents KopceNE As New System.Windows.Forms.Button

    Dim lblPoraka As New Label, lblPoraka2 As New Label
    ''' <summary>
    ''' Mirrors MozeEsc; while true, Escape answers No.
    ''' </summary>
    Dim bMozeEsc As Boolean = True

    Dim bKolkuPrasanja As Integer
    ''' <summary>
    ''' Both fields are always created, even for one question, so Izbor2 can be read or set without
    ''' a null check; with one question the second field is just not shown.
    ''' </summary>
    Dim txtIzbor1, txtIzbor2 As DatumTextBox
    Dim bDaliDatum1, bDaliDatum2 As Boolean

    Dim bSirinaPoleChar As Integer = 8
    ''' <summary>
    ''' Field initializers run in declaration order, so this must stay below the two values it uses:
    ''' 8 characters at 11.5 pixels gives a field 92 pixels wide.
    ''' </summary>
    Dim bSirinaPole As Integer = Convert.ToInt32(bSirinaPoleChar * KonfProsecnaSirinaChar)
    Dim bVisinaPole As Integer = 16


    Public Sub New(ByVal DefKopce As DaNe, _
                   ByVal KolkuPrasanja As Integer, _
                   ByVal DaliDatum1 As Boolean, _
                   ByVal DaliDatum2 As Boolean)
        MyBase.New()

        bDefKopce = DefKopce
        bKolkuPrasanja = KolkuPrasanja
        bDaliDatum1 = DaliDatum1
        bDaliDatum2 = DaliDatum2
        NacrtajEkran()
        ' Escape clicks KopceNE, so the dialog returns No; MozeEsc can switch this off.
        Me.CancelButton = KopceNE  'ESC da vrakja Ne
        Me.KeyPreview = True
        Me.BringToFront()

    End Sub

    Public Property Izbor1() As Date
        Get
            Izbor1 = txtIzbor1.Value
        End Get
        Set(ByVal Value As Date)
            txtIzbor1.Value = Value
        End Set
    End Property
    Public Property Izbor2() As Date
        Get
            Izbor2 = txtIzbor2.Value
        End Get
        Set(ByVal Value As Date)
            txtIzbor2.Value = Value
        End Set
    End Property
    Public Property DA() As String
        Get
            DA = KopceDA.Text
        End Get
        Set(ByVal Value As String)
            KopceDA.Text = Value
        End Set
    End Property
    Public Property NE() As String
        Get
            NE = KopceNE.Text
        End Get
        Set(ByVal Value As String)
            KopceNE.Text = Value
        End Set
    End Property
    Public Property Naslov() As String
        Get
            Naslov = Me.Text
        End Get
        Set(ByVal Value As String)
            Me.Text = Value
        End Set
    End Property
    Public Property Poraka() As String
        Get
            Poraka = lblPoraka.Text
        End Get
        Set(ByVal Value As String)
            lblPoraka.Text = Value
        End Set
    End Property
    Public Property Poraka2() As String
        Get
            Poraka2 = lblPoraka2.Text
        End Get
        Set(ByVal Value As String)
            lblPoraka2.Text = Value
        End Set
    End Property
    Public Property MozeEsc() As Boolean
        Get
            MozeEsc = bMozeEsc
        End Get
        Set(ByVal Value As Boolean)
            bMozeEsc = Value
            If bMozeEsc = True Then
                ' With CancelButton cleared, Escape no longer produces a result, so the user has
                ' to press one of the buttons.
                Me.CancelButton = KopceNE
            Else
                Me.CancelButton = Nothing
            End If
        End Set
    End Property

    Private Sub NacrtajEkran()

        ' The image and icon keys read below must exist in the resources belonging to MsgKraj.
        Dim mgr As ResourceManager = New ResourceManager(GetType(MsgKraj))

        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        SuspendLayout()

        '
        'Kopce
        '
        KopceDA.Location = New System.Drawing.Point(74, 88)
        KopceDA.Size = New System.Drawing.Size(80, 24)
        KopceDA.TabIndex = 100
        ' Placeholder captions that callers replace through DA and NE.
        KopceDA.Text = "KopceDA"
        KopceNE.Location = New System.Drawing.Point(194, 88)
        KopceNE.Size = New System.Drawing.Size(80, 24)
        KopceNE.TabIndex = 101
        KopceNE.Text = "KopceNE"

        ' Must run before the AddRange below, because txtIzbor1 and txtIzbor2 are created there
        ' and would otherwise still be Nothing.
        NacrtajPrasanja()

        PictureBox1.Image = CType(mgr.GetObject("PictureBox1.Image"), System.Drawing.Bitmap)
        PictureBox1.Location = New System.Drawing.Point(8, 24)
        PictureBox1.Size = New System.Drawing.Size(56, 56)
        PictureBox1.TabStop = False

        AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        ' Width 394 fits a field that starts at 290 and is 92 wide; height 128 leaves room for the
        ' buttons at y 88.
        ClientSize = New System.Drawing.Size(394, 128)
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(mgr.GetObject("$this.Icon"), System.Drawing.Icon)
        StartPosition = System.Windows.Forms.FormStartPosition.CenterParent

        Controls.AddRange(New System.Windows.Forms.Control() {Me.PictureBox1, _
                                                    KopceDA, _
                                                    KopceNE, _
                                                     lblPoraka, _
                                                     txtIzbor1})

        ' With one question, the second label and field exist but stay off the form.
        If bKolkuPrasanja > 1 Then
            Controls.AddRange(New System.Windows.Forms.Control() { _
                                                                  lblPoraka2, _
                                                                  txtIzbor2})
        End If

        ResumeLayout(False)

    End Sub

    Private Sub NacrtajPrasanja()

        ' One font is shared by the labels and the fields.
        Dim fontTek As New System.Drawing.Font(TekProm.fontTekNum, 10)

        lblPoraka.Location = New System.Drawing.Point(65, 18)
        lblPoraka.AutoSize = True
        lblPoraka.Font = fontTek


        'Izbor1
        txtIzbor1 = New DatumTextBox(Not bDaliDatum1)
        txtIzbor2 = New DatumTextBox(Not bDaliDatum2)

        txtIzbor1.Location = New System.Drawing.Point(290, 18)
        txtIzbor1.Size = New System.Drawing.Size(bSirinaPole, bVisinaPole)
        txtIzbor1.TabIndex = 1
        txtIzbor1.Font = fontTek

        If bKolkuPrasanja > 1 Then
            'Izbor2
            lblPoraka2.Location = New System.Drawing.Point(65, 48)
            lblPoraka2.AutoSize = True
            lblPoraka2.Font = fontTek

            txtIzbor2.Location = New System.Drawing.Point(290, 48)
            txtIzbor2.Size = New System.Drawing.Size(bSirinaPole, bVisinaPole)
            txtIzbor2.TabIndex = 2
            txtIzbor2.Font = fontTek

        End If

    End Sub

    Private Sub KopceDA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles KopceDA.Click
        Me.DialogResult = DialogResult.Yes
    End Sub

    Private Sub KopceNE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles KopceNE.Click
        Me.DialogResult = DialogResult.No
    End Sub

    Private Sub Preview_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress

        ' Enter moves to the next control instead of accepting, so the user steps through the
        ' fields and confirms with Yes.
        If e.KeyChar() = CChar(ChrW(Keys.Enter)) Then
            SendKeys.Send(ChrW(Keys.Tab))
            e.Handled = True
        End If

    End Sub

    Private Sub Preview_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Dim bGotovoWin As Boolean = False

        Try

            Dim strKontrola As String

            ' Matching is by type name, so a subclass with another name gets no arrow-key
            ' movement; if no control is active this throws and is caught below.
            strKontrola = Me.ActiveControl.GetType.Name

            If strKontrola = "TextBox" _
            OrElse strKontrola = "NumTextBox" _
            OrElse strKontrola = "TugaSifra" _
            OrElse strKontrola = "StrTextBox" _
            OrElse strKontrola = "Kluc" _
            OrElse strKontrola = "OpstTextBox" _
            OrElse strKontrola = "DatumTextBox" Then
                bGotovoWin = True
            End If

            If bGotovoWin = True Then
                ' Down moves focus forward and Up moves it back, by simulating Tab or Shift+Tab.
                If e.KeyCode = System.Windows.Forms.Keys.Down Then
                    SendKeys.Send(ChrW(Keys.Tab))
                ElseIf e.KeyCode = System.Windows.Forms.Keys.Up Then
                    SendKeys.Send("+" & ChrW(Keys.Tab))
                End If
            End If

        Catch ex As Exception

            ' Any failure is shown in a message box, and the key then has no further effect.
            System.Windows.Forms.MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)

        End Try
    End Sub

End Class
