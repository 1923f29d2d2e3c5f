''' <summary>
''' frmAbout shows the program name, version, build and date as bold labels, with captions taken
''' from a ResN resource and the values from the constants below, and an OK button whose picture is
''' loaded from a file in the PatekaExe folder. The labels are added to the form on Load and laid
''' out by NacrtajEkran; FormClosed detaches and disposes the picture. OK or Escape closes the form
''' through Zavrsi, while the S, D, F, P and L keys show diagnostic message boxes: a web service
''' test call, a batch run, framework version numbers, a number computed from today's date, and the
''' month names.
''' </summary>
Public Class frmAbout
    Private resAbout As ResN = ResNasi.ResAboutDaj

    ''' <summary>
    ''' Each constant is shown after three spaces following its resource caption in NacrtajEkran.
    ''' </summary>
    Private Const SEGA_VER As String = "1.3"
    Private Const SEGA_BUILD As String = "18058"
    Private Const SEGA_DATUM As String = "10.12.2013"


    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub frmAbout_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'init: form i labels
        Me.Controls.Add(Ok)
        Me.Controls.Add(iLogo)
        Me.Controls.Add(lblIme)
        Me.Controls.Add(lblVerzija)
        Me.Controls.Add(lblBuild)
        Me.Controls.Add(lblDatum)

        ' The window title uses the same "ime" resource string as lblIme.
        Me.Text = Me.resAbout.GetStrRob("ime")
        Me.BackColor = Color.White
        Call NacrtajEkran()

    End Sub

    Private Sub NacrtajEkran()

        Me.Location = New System.Drawing.Point(350, 200)
        ' KeyPreview routes keys to frmAbout_KeyDown even while the OK button has focus.
        Me.KeyPreview = True


        '' boena i Logo

        Me.Ok.Location = New System.Drawing.Point(205, 270)
        Me.Ok.Size = New System.Drawing.Size(80, 50)
        Me.Ok.Text = "OK"
        Me.Ok.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.Ok.BackColor = System.Drawing.Color.White
        Me.Ok.FlatStyle = FlatStyle.Popup

        ' PatekaExe is joined without a separator, so it has to end with one for the file to be
        ' found.
        Me.Ok.Image = System.Drawing.Image.FromFile(PatekaExe + "globe8.gif")
        Me.Ok.TextAlign = System.Drawing.ContentAlignment.BottomLeft

        Me.Ok.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right

        lblIme.Location = New System.Drawing.Point(30, 100)
        lblIme.AutoSize = True
        lblIme.Text = Me.resAbout.GetStrRob("ime")
        lblIme.Font = New System.Drawing.Font(TekProm.fontTekNum, 12, FontStyle.Bold)
        lblIme.BackColor = System.Drawing.Color.White
        lblIme.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        lblIme.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        lblIme.Anchor = AnchorStyles.Top Or AnchorStyles.Left

        lblVerzija.Location = New System.Drawing.Point(30, 140)
        lblVerzija.AutoSize = True
        lblVerzija.Text = Me.resAbout.GetStrRob("verzija") + "   " + SEGA_VER
        lblVerzija.Font = New System.Drawing.Font(TekProm.fontTekNum, 12, FontStyle.Bold)
        lblVerzija.BackColor = System.Drawing.Color.White
        lblVerzija.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        lblVerzija.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        lblVerzija.Anchor = AnchorStyles.Top Or AnchorStyles.Left


        lblBuild.Location = New System.Drawing.Point(30, 180)
        lblBuild.AutoSize = True
        lblBuild.Text = Me.resAbout.GetStrRob("build") + "   " + SEGA_BUILD
        lblBuild.Font = New System.Drawing.Font(TekProm.fontTekNum, 12, FontStyle.Bold)
        lblBuild.BackColor = System.Drawing.Color.White
        lblBuild.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        lblBuild.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        lblBuild.Anchor = AnchorStyles.Top Or AnchorStyles.Left

        lblDatum.Location = New System.Drawing.Point(30, 220)
        lblDatum.AutoSize = True
        lblDatum.Text = Me.resAbout.GetStrRob("datum") + "   " + SEGA_DATUM
        lblDatum.Font = New System.Drawing.Font(TekProm.fontTekNum, 12, FontStyle.Bold)
        lblDatum.BackColor = System.Drawing.Color.White
        lblDatum.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        lblDatum.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        lblDatum.Anchor = AnchorStyles.Top Or AnchorStyles.Left

    End Sub

    Private Sub Zavrsi()

        Me.Close()

    End Sub

    Private Sub frmAbout_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

        ' Detaching before Dispose keeps the button from painting a disposed image and releases
        ' the file opened by Image.FromFile.
        Dim slika As System.Drawing.Image = Me.Ok.Image
        Me.Ok.Image = Nothing
        If slika IsNot Nothing Then slika.Dispose()

    End Sub

    Private Sub Ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Ok.Click

        Call Zavrsi()

    End Sub

    Private Sub frmAbout_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
                                        Handles MyBase.KeyDown

        If e.KeyCode = Keys.Escape Then
            Call Zavrsi()
        ElseIf e.KeyCode = Keys.S Then
            Dim Prenos As New WTrgP.WebRefSrv.wTrgSrv
            MsgBox("Proba na " & Prenos.Url)
            Dim QQ As String = Prenos.Proba()
            MsgBox(QQ)


        ElseIf e.KeyCode = Keys.D Then
            Dim komandaa As String = "d:\netprg5\wTrgAux5\bin\Odnadvor.bat"
            ' Passing True makes Shell wait until the batch process exits before the handler
            ' returns.
            Shell(komandaa, AppWinStyle.MaximizedFocus, True)
        ElseIf e.KeyCode = Keys.T Then
        ElseIf e.KeyCode = Keys.F Then
            Dim satclk As String
            satclk = TekProm.FWorkMajor.ToString & "." & TekProm.FWorkMinor.ToString & "." & TekProm.FWorkBuild.ToString & "." & TekProm.FWorkRevision.ToString
            MsgBox("Runing on :" & TekProm.kojFrameWorkS & " ASSEMBLY: " & satclk)

        ElseIf e.KeyCode = Keys.P Then
            Dim denes As Date = Today
            Dim den As Integer = denes.Day
            Dim mesec As Integer = denes.Month
            ' If day, month, two-digit year and weekday number sum to 33, daySerial is 33 * 7877 =
            ' 259941.
            Dim god As Integer = denes.Year - 2000
            ' DayOfWeek converts to 0 for Sunday through 6 for Saturday.
            Dim satclk As Integer = denes.DayOfWeek
            MsgBox(satclk)
            Dim daySerial As Integer = (den + mesec + god + satclk) * 7877
            Dim sLastChar As String = ""
            ' The check keeps Substring from getting a start index of -1 when ImePret is blank
            ' after trimming.
            If TekParam.ImePret.Trim <> "" Then
                sLastChar = TekParam.ImePret.Trim.Substring(TekParam.ImePret.Trim.Length - 1)
            End If
            Dim Proba As String = daySerial.ToString + sLastChar
            MsgBox(Proba)
        ElseIf e.KeyCode = Keys.L Then
            For iMes As Integer = 1 To 12
                ' Shows one message box per month, twelve in a row, passing True to VratiMesecIme.
                MsgBox(DatVre.VratiMesecIme(iMes, True))
            Next


        End If


    End Sub

End Class
