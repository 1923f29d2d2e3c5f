''' <summary>
''' Runs an external command line and shows a monitoring window while it works. The constructor
''' stores the command and a file path and lays out the labels. On Load, a one-shot 100 ms timer
''' launches the command through Shell and starts a 300 ms poll timer. Each poll closes the form
''' once the file no longer exists; otherwise it shows the current log message and any error
''' reported by FiskKS. While an error is shown, P relaunches the command, and Escape asks for
''' confirmation before stopping the timers and closing.
''' </summary>
Public Class FiskKSMon

    ''' <summary>
    ''' NacrtajEkran replaces each of these labels with a new instance before adding it to the form.
    ''' </summary>
    Dim lblOperacija As New Label
    Dim lblStatusGreska As New Label
    Dim lblStatusTekoven As New Label
    Dim lblKod As New Label
    Dim lblHelp As New Label

    ''' <summary>
    ''' One-shot delay timer. Because it is WithEvents, assigning a new Timer in Load rewires
    ''' bTimerPoc_Tick to that instance.
    ''' </summary>
    Private WithEvents bTimerPoc As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Poll timer. It is recreated in bTimerPoc_Tick, and WithEvents moves the bTimer_Tick handler
    ''' to the new instance.
    ''' </summary>
    Private WithEvents bTimer As New System.Windows.Forms.Timer

    ''' <summary>
    ''' bCelaKomanda is the full command line passed to Shell. bImeFile is the path whose existence
    ''' decides whether polling continues.
    ''' </summary>
    Dim bCelaKomanda, bImeFile As String
    Dim bOrigImeFile As String

    'DONT TOUCH !!!!!!!!!!!!!!!
    Public Sub New(ByVal wCelaKomanda As String, ByVal wImeFile As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The form must see keys before its child controls do, or the P and Escape handlers below
        ' would not fire.
        KeyPreview = True

        bCelaKomanda = wCelaKomanda
        bImeFile = wImeFile
        bOrigImeFile = wImeFile
        ' The file path itself is used as the heading text.
        NacrtajEkran(bImeFile)
    End Sub

    ''' <summary>
    ''' Stacks the labels vertically with a 5 px gap. With hTop starting at 10: heading at 10
    ''' (height 20), current status at 35 (200), error at 240 (200), retry prompt at 445 (20), and
    ''' help at 465 + 35 = 500.
    ''' </summary>
    Private Sub NacrtajEkran(ByVal wPoraka As String)
        Me.StartPosition = FormStartPosition.Manual
        Me.Location = New System.Drawing.Point(150, 150)
        Me.BackColor = System.Drawing.Color.LightGreen

        Dim hWid As Integer
        Dim hTFont As Font
        Dim hHFont As Font
        Dim hGreenColor As Color

        Dim hFontSize As Integer
        Dim hTop As Integer
        Dim hLeft As Integer
        Dim hVert As Integer
        Dim hHei10 As Integer
        Dim hHei20 As Integer
        Dim hHei40 As Integer
        Dim hLabelPor As Integer
        Dim hLabelStatus As Integer

        hHei40 = 38
        hLeft = 5
        hVert = 5
        hTop = 5
        hHei10 = 20
        hLabelStatus = 200
        ' Both status boxes share the same 200 px height.
        hLabelPor = hLabelStatus
        hHei20 = 20
        hFontSize = 10


        ' The heading and status text use 12 pt; the help line uses 10 pt. Both come from the
        ' TekProm.fontTekNum family.
        hTFont = New Font(TekProm.fontTekNum, 10 + 2, FontStyle.Regular)
        hHFont = New Font(TekProm.fontTekNum, 10, FontStyle.Regular)
        hGreenColor = Me.BackColor

        hTop = hFontSize
        hWid = Me.Width - 15

        '***************************** lblOperacija *******************************
        lblOperacija = New Label
        With lblOperacija
            .Location = New System.Drawing.Point(hLeft, hTop)
            .Size = New System.Drawing.Size(hWid, hHei10)
            .Text = wPoraka
            .Font = hTFont
            .BackColor = hGreenColor
        End With

        Me.Controls.Add(lblOperacija)
        '*************************************************************************

        '***************************** lblStatusTekoven  ***************************
        hTop = hTop + (hHei10 + hVert)

        lblStatusTekoven = New Label
        With lblStatusTekoven
            .Location = New System.Drawing.Point(hLeft, hTop)
            .Size = New System.Drawing.Size(hWid, hLabelStatus)
            .Font = hTFont
            .BackColor = hGreenColor
            .BorderStyle = BorderStyle.Fixed3D
        End With

        Me.Controls.Add(lblStatusTekoven)
        '*************************************************************************

        '***************************** lblStatusGreska  ****************************
        hTop = hTop + (hLabelStatus + hVert)

        lblStatusGreska = New Label
        With lblStatusGreska
            .Location = New System.Drawing.Point(hLeft, hTop)
            .Size = New System.Drawing.Size(hWid, hLabelPor)
            .Font = hTFont
            .BackColor = hGreenColor
            .BorderStyle = BorderStyle.Fixed3D
        End With

        Me.Controls.Add(lblStatusGreska)
        '*************************************************************************

        '***************************** lblKod   ***************************
        hTop = hTop + (hLabelPor + hVert)

        lblKod = New Label
        With lblKod
            .Location = New System.Drawing.Point(hLeft, hTop)
            .Size = New System.Drawing.Size(hWid, hHei20)
            .Text = "Retry (P=yes)"
            .Font = hTFont
            .BackColor = hGreenColor

        End With

        Me.Controls.Add(lblKod)
        hTop = hTop + hHei20
        '*************************************************************************

        Me.PrikStatusTekoven("")
        Me.PrikStatusGreska("")

        hTop = hTop + 35
        '***************************** lblHelp   ***************************
        lblHelp = New Label
        With lblHelp
            .Location = New System.Drawing.Point(hLeft, hTop)
            .AutoSize = True
            .Text = modPrv.resTek.GetStrRob("esc-za-izlez")
            .Font = hHFont
            .BackColor = hGreenColor

        End With

        Me.Controls.Add(lblHelp)
        '*************************************************************************


    End Sub

    Private Sub IscistiPoraki()
        PrikStatusGreska("")
        PrikStatusTekoven("")
    End Sub

#Region "Prikazuvanje tekst"
    ''' <summary>
    ''' Non-empty text turns the box pink and shows the "Retry (P=yes)" prompt; empty text restores
    ''' the background and hides it.
    ''' </summary>
    Private Sub PrikStatusGreska(ByVal wPorGreska As String)
        lblStatusGreska.Text = wPorGreska
        If wPorGreska <> "" Then
            lblStatusGreska.BackColor = System.Drawing.Color.LightPink
            lblKod.Visible = True
        Else
            lblStatusGreska.BackColor = Me.BackColor
            lblKod.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Non-empty text is shown on grey; empty text blends into the form background.
    ''' </summary>
    Private Sub PrikStatusTekoven(ByVal wPorTekoven As String)
        lblStatusTekoven.Text = wPorTekoven
        If wPorTekoven <> "" Then
            lblStatusTekoven.BackColor = System.Drawing.Color.LightGray
        Else
            lblStatusTekoven.BackColor = Me.BackColor
        End If
    End Sub

#End Region 'Prikazuvanje tekst

    ''' <summary>
    ''' A retry is offered only while the error box holds non-blank text, so whitespace alone does
    ''' not count.
    ''' </summary>
    Private Function MozePovtorenObid() As Boolean
        If lblStatusGreska.Text.Trim <> "" Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub Me_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        If e.KeyChar = "P"c OrElse e.KeyChar = "p"c Then
            ' Marking the key handled stops the character from reaching any focused control.
            e.Handled = True
            If MozePovtorenObid() Then PovtorenObid()
        End If

    End Sub
    Private Sub IzborSoPor_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        If e.KeyCode = Keys.Escape Then
            e.Handled = True
            ' Closing happens only if the user confirms; both timers are stopped first so no tick
            ' runs against a closing form.
            If PotvrdiDekaSaka() Then
                bTimerPoc.Enabled = False
                bTimer.Enabled = False
                bTimer.Dispose()
                Me.Close()
            End If
        End If
    End Sub
    Private Sub bTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles bTimer.Tick
        ' The timer is paused during the poll and re-enabled only on the path where the file still
        ' exists, so closing ends the polling.
        bTimer.Enabled = False
        If System.IO.File.Exists(bImeFile) = False Then
            Me.Close()
        Else
            Dim wPor, wTekovnaPor As String
            wTekovnaPor = FiskKS.DajPorakaOdLogAkoIma()

            PrikStatusTekoven(wTekovnaPor)

            wPor = FiskKS.DajGreskaAkoJaIma()
            PrikStatusGreska(wPor)
            bTimer.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Load runs before the form is displayed, so launching waits for the first tick of the message
    ''' loop instead of starting here.
    ''' </summary>
    Private Sub FiskKSMon_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        bTimerPoc = New System.Windows.Forms.Timer
        bTimerPoc.Interval = 100
        bTimerPoc.Enabled = True
    End Sub

    Private Sub bTimerPoc_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles bTimerPoc.Tick
        bTimerPoc.Enabled = False
        bTimer = New System.Windows.Forms.Timer
        bTimer.Interval = 300
        bTimer.Enabled = True
        ' bTimer is enabled before the launch, so polling starts right away.
        CistoIzvrsiKomanda()
    End Sub

    Private Sub PovtorenObid()
        ' The poll timer keeps running, so new status and error text replaces the cleared messages
        ' on the next tick.
        IscistiPoraki()
        CistoIzvrsiKomanda()

    End Sub

    Private Sub CistoIzvrsiKomanda()
        ' Processes pending window messages so the labels paint before the command starts.
        System.Windows.Forms.Application.DoEvents()

        Dim hWaitOnReturn As Boolean
        hWaitOnReturn = False
        If 0 <> 0 Then
            Try
                System.IO.File.Copy(bOrigImeFile, bImeFile, True)
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        Else
            ' With Wait set to False, Shell returns immediately and the command runs minimized
            ' without taking focus; progress is observed only through polling.
            Shell(bCelaKomanda, AppWinStyle.MinimizedNoFocus, hWaitOnReturn)
        End If
    End Sub

    ''' <summary>
    ''' Joins three resource strings with CRLF and shows them in a modal IzborSlobPor. OdbraNatamu
    ''' is read before the dialog is disposed.
    ''' </summary>
    Private Function PotvrdiDekaSaka() As Boolean
        Dim hPoraka As String
        hPoraka = modPrv.resTek.GetStrRob("fpor1") + vbCrLf + modPrv.resTek.GetStrRob("fpor2") + vbCrLf + modPrv.resTek.GetStrRob("fpor3")
        Dim Frm As IzborSlobPor
        Frm = New IzborSlobPor(hPoraka, True)
        Frm.ShowDialog()
        Dim hOdbra As Boolean = Frm.OdbraNatamu
        Frm.Dispose()
        Return hOdbra
    End Function

    ''' <summary>
    ''' Repeatedly cuts everything up to the first backslash, leaving the text after the last one.
    ''' For example, "C:\a\b.txt" becomes "a\b.txt", then "b.txt". Input with no backslash comes
    ''' back unchanged, and a trailing backslash yields an empty string.
    ''' </summary>
    Private Shared Function CistoImeFile(ByVal wSoPateka As String) As String
        Dim wPosZad As Integer
        Dim wZnak As String
        wZnak = "\"
        While True
            wPosZad = wSoPateka.IndexOf(wZnak)
            If wPosZad < 0 Then Exit While
            wSoPateka = wSoPateka.Substring(wPosZad + 1)
        End While


        Return wSoPateka
    End Function

End Class
