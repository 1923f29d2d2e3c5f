' Shows a status window at a fixed screen position and builds its labels in code for a message,
' the current status, an error, a retry hint and a help line. On load a one-shot 100 ms timer
' starts a 300 ms polling timer and then calls CistoIzvrsiKomanda. Each poll closes the form once
' the file at bImeFile no longer exists; otherwise it shows the message and error text returned by
' FiskDriv. Pressing P retries only while an error is shown, and Escape closes the form after the
' user confirms in a modal dialog.
Option Strict Off
Option Explicit On
Imports System.IO
Imports System.Threading
Partial Public Class FiskDrivMon
    ''' <summary>
    ''' One-shot startup timer; its tick disables it and starts the polling timer, so the polling
    ''' work begins only after Load has run.
    ''' </summary>
    Private WithEvents bTimerPoc As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Polling timer; its tick handler is attached through WithEvents, so the instance assigned in
    ''' bTimerPoc_Tick is the one that raises ticks.
    ''' </summary>
    Private WithEvents bTimer As New System.Windows.Forms.Timer

    Dim bCelaKomanda As String  'Smestuva komanda od strana povikuvac - z1fr, zleg 

    Dim bImeFile As String ' povtor za povtorno izvrsuvanje
    ''' <summary>
    ''' Only bImeFile is read by the polling tick; this copy keeps the path exactly as it was passed
    ''' in.
    ''' </summary>
    Dim bOrigImeFile As String

    Public Sub New(ByVal wCelaKomanda As String, ByVal wImeFile As String)
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.KeyPreview = True  'Za da moze forma da lovi tasturni nastani

        bCelaKomanda = wCelaKomanda
        bImeFile = wImeFile 'Iskoristeno za detekcija na promena na statuskod file
        bOrigImeFile = wImeFile

        ' The file path is also shown as the first label's text.
        NacrtajEkran(bImeFile)
    End Sub

    Private Sub NacrtajEkran(ByVal wPoraka As String)
        'Plashenje na ekranot kako bubble vo desno-dole aglo na ekranot
        Dim t As Integer
        Dim desno As Integer
        Me.StartPosition = Windows.Forms.FormStartPosition.Manual 'tocka levo
        Me.Location = New Point(150, 150)
        Me.BackColor = Color.LightGreen


        Dim vis_Global As Integer = 38


        Dim g As Integer = 5
        Dim m As Integer = 5
        Dim v As Integer = 5
        Dim h As Integer = 20
        Dim hoper As Integer = 200
        Dim hgreska As Integer = hoper
        Dim hkod As Integer = 20
        Dim y As Integer = 10

        Dim ft As Font = New System.Drawing.Font(TekProm.fontTek, 12, FontStyle.Regular)
        Dim ft10 As Font = New System.Drawing.Font(TekProm.fontTek, 10, FontStyle.Regular)

        Dim Pozadina As Color
        Pozadina = Me.BackColor ' Color.LightGreen

        ' Each control's top is the previous top plus its height plus the gap v: with y=10 and
        ' h=20 the status label starts at 35, the error label at 240, the retry hint at 445 and
        ' the help line at 500.
        t = y
        ' Label width follows the form width as set by InitializeComponent at this point.
        desno = Me.Width - 15
        Me.lblOperacija = New Label
        With Me.lblOperacija
            .Location = New Point(g, t)
            .Size = New Size(desno, h)
            .Text = wPoraka
            .Font = ft
            .BackColor = Pozadina
        End With
        Me.Controls.Add(Me.lblOperacija)

        t = t + h + v
        Me.lblStatusTekoven = New Label
        With Me.lblStatusTekoven
            .Location = New Point(g, t)
            .Size = New Size(desno, hoper)
            .Font = ft
            .BackColor = Pozadina
            .BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        End With
        Me.Controls.Add(Me.lblStatusTekoven)

        t = t + hoper + v
        Me.lblStatusGreska = New Label
        With Me.lblStatusGreska
            .Location = New Point(g, t)
            .Size = New Size(desno, hgreska)
            .Font = ft
            .BackColor = Pozadina
            .BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        End With
        Me.Controls.Add(Me.lblStatusGreska)

        t = t + hgreska + v
        Me.lblKod = New Label
        With Me.lblKod
            .Location = New Point(g, t)
            .Size = New Size(desno, hkod)
            .Text = "Retry (P)"
            .Font = ft
            .BackColor = Pozadina
        End With
        Me.Controls.Add(Me.lblKod)

        t = t + hkod
        ' These calls dereference the labels, so they must come after the labels are created;
        ' empty text also hides the retry hint at start.
        Me.PrikStatusTekoven("")
        Me.PrikStatusGreska("")

        t = t + 35
        Me.lblHelp = New Label
        With Me.lblHelp
            .Location = New Point(g, t)
            .AutoSize = True
            .Text = modPrv.resTek.GetStrRob("esc-za-izlez")
            .Font = ft10
            .BackColor = Pozadina
        End With
        Me.Controls.Add(Me.lblHelp)


    End Sub

    Private Sub IscistiPoraki()
        Me.PrikStatusGreska("")
        Me.PrikStatusTekoven("")
    End Sub

    Private Sub PrikStatusGreska(ByVal wPorGreska As String)

        'Sekogas go setira tekstot
        Me.lblStatusGreska.Text = wPorGreska
        ' Any non-empty error turns the label pink and shows the retry hint, which
        ' MozePovtorenObid then allows.
        If wPorGreska <> "" Then
            Me.lblStatusGreska.BackColor = Color.LightPink
            Me.lblKod.Visible = True
        Else
            Me.lblStatusGreska.BackColor = Me.BackColor
            Me.lblKod.Visible = False
        End If
    End Sub

    Private Sub PrikStatusTekoven(ByVal wPorTekoven As String)

        Me.Skrati_Por(wPorTekoven)

        'Sekogas go setira tekstot
        Me.lblStatusTekoven.Text = wPorTekoven
        If wPorTekoven <> "" Then
            Me.lblStatusTekoven.BackColor = Color.LightGray
        Else
            Me.lblStatusTekoven.BackColor = Me.BackColor
        End If
    End Sub

    ''' <summary>
    ''' Keeps only the last 670 characters and then drops everything up to the first line feed, so
    ''' the text starts on a whole line. For 1000 characters with a line feed at index 40 of the
    ''' tail, the result is the 629 characters after it. ByRef changes the caller's string. Any
    ''' exception, such as Nothing input, leaves the string unchanged.
    ''' </summary>
    Private Sub Skrati_Por(ByRef wPorTekoven As String)
        Try


            Dim dolzina As Integer = wPorTekoven.Length
            Dim maksimalno As Integer = 670


            If dolzina > maksimalno Then
                Dim vlez As String = wPorTekoven.Substring(dolzina - maksimalno)
                Dim nBarlevo As Integer = vlez.IndexOf(Chr(10))
                ' A line feed at index 0 gives 0, so the whole 670-character tail is kept,
                ' including the leading line feed.
                If nBarlevo > 0 Then
                    wPorTekoven = vlez.Substring(nBarlevo + 1)
                Else
                    wPorTekoven = vlez
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Retry is allowed only while the error label holds non-whitespace text.
    ''' </summary>
    Private Function MozePovtorenObid() As Boolean
        ' Ako ima greska zatoa
        If Me.lblStatusGreska.Text.Trim <> "" Then
            Return True
        End If
        Return False
    End Function


    Private Sub Me_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        If e.KeyChar = "P"c OrElse e.KeyChar = "p"c Then
            e.Handled = True 'Odma da se trasne za da ne ostane na ekran
            If Me.MozePovtorenObid Then
                PovtorenObid()
            End If
        End If
    End Sub

    Private Sub IzborSoPor_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp

        If e.KeyCode = Keys.Escape Then  'Escape
            e.Handled = True
            ' Timers are stopped and the form is closed only on confirmation; otherwise polling
            ' continues.
            If PotvrdiDekaSaka() Then
                bTimerPoc.Enabled = False
                bTimer.Enabled = False
                bTimer.Dispose()
                Me.Close()
            End If
        End If

    End Sub

    ''' <summary>
    ''' The timer is off while the file and messages are read and is re-enabled only at the end, so
    ''' ticks do not overlap.
    ''' </summary>
    Private Sub bTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bTimer.Tick
        Dim wGreska As String
        Dim wPoraka As String


        'Da prestane da tika
        bTimer.Enabled = False

        'Proveruva dali ima nova porakav file. Stig da se snimi...
        If Not File.Exists(bImeFile) Then
            ' Exits without re-enabling the timer, so polling stops with the form.
            Me.Close()
            Exit Sub
        End If

        'Cita por vo tekov red
        wPoraka = FiskDriv.DajPorakaOdLogAkoIma()
        Me.PrikStatusTekoven(wPoraka)

        'Cita greska vo tekov red
        wGreska = FiskDriv.DajGreskaAkoJaIma()
        Me.PrikStatusGreska(wGreska)

        'Se vrakja na timer
        bTimer.Enabled = True
    End Sub

    ''' <summary>
    ''' Assigning a new timer to a WithEvents field moves the Tick handler to the new instance.
    ''' </summary>
    Private Sub FiskDrivMon_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Pocetni inicijalizacii
        bTimerPoc = New System.Windows.Forms.Timer()
        bTimerPoc.Interval = 100
        bTimerPoc.Enabled = True
    End Sub

    Private Sub bTimerPoc_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bTimerPoc.Tick
        bTimerPoc.Enabled = False
        ' The new instance gets the bTimer_Tick handler through WithEvents; polling starts before
        ' CistoIzvrsiKomanda is called.
        bTimer = New System.Windows.Forms.Timer()
        bTimer.Interval = 300
        bTimer.Enabled = True


        'Timerot starta slednata izvrsna funkcija.
        CistoIzvrsiKomanda()
    End Sub


    ''' <summary>
    ''' The labels are cleared first, so a retry starts with no error shown and the retry hint
    ''' hidden.
    ''' </summary>
    Private Sub PovtorenObid()

        'Ja cisti od prethodniot file
        Me.IscistiPoraki()

        'Proagja so procedura.
        Me.CistoIzvrsiKomanda()


    End Sub

    Private Sub CistoIzvrsiKomanda()
        ' Lets pending window messages, such as repainting the cleared labels, be processed before
        ' continuing.
        System.Windows.Forms.Application.DoEvents()
        Dim wFormaPov As Boolean = False 'nepozicionirana
    End Sub

    Private Function PotvrdiDekaSaka() As Boolean
        Dim wPorTekst As String
        ' The three resource strings are joined with CR LF, one per line, in the confirmation
        ' dialog.
        wPorTekst = modPrv.resTek.GetStrRob("fpor1") _
          + Chr(13) + Chr(10) + modPrv.resTek.GetStrRob("fpor2") _
          + Chr(13) + Chr(10) + modPrv.resTek.GetStrRob("fpor3")


        Dim fForm As New IzborSlobPor(wPorTekst, True)
        fForm.ShowDialog()

        ' The choice is read before Dispose so the value is taken while the form object is still
        ' intact.
        Dim bOdbra As Boolean = fForm.OdbraNatamu
        fForm.Dispose()
        Return bOdbra

    End Function

    Private Function PrilagodiImeFile() As String

    End Function
End Class
