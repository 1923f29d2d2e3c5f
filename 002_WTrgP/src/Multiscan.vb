' Reads package measurements (length, width, height, weight) sent over a serial port and publishes
' them as public Decimal fields on MultiscanUtil. Multiscan owns the Rs232 port and polls it on a
' background timer, raising PrimenaVrednost with the text collected up to a closing 'X'.
' MultiscanUtil starts the port with Pocni, parses each reading, raises DodeliParam so subscribers
' can read the fields, then closes the port and raises Status_Zavrsi on every path, including
' errors. PocniTest and ZavrsiTest drive the same events from a 3000 ms timer with a fixed sample
' string and no port.
Imports System.Text.RegularExpressions
Public Class MultiscanUtil
    Public Event Status_Pocni()
    ''' <summary>
    ''' Used only by the PocniTest/ZavrsiTest path; it fires once, 3000 ms after PocniTest, and
    ''' tmr_Tick then stops it.
    ''' </summary>
    Public WithEvents tmr As Timer

    Public Event Status_Zavrsi()
    Private WithEvents skener As New Multiscan
    Public Event DodeliParam()
    ''' <summary>
    ''' Reset only by ResetirajPodatoci; ParsirajPodatok leaves any field whose position is missing
    ''' from the reading at its old value.
    ''' </summary>
    Public Dolzina As Decimal = 0
    Public Sirina As Decimal = 0
    Public Visina As Decimal = 0
    Public Volumen As Decimal = 0
    Public Tezina As Decimal = 0
    Public SeSkenira As Boolean = False
    Public Sub New()
        tmr = New Timer
        tmr.Interval = 3000
    End Sub
    Public Sub ResetirajPodatoci()
        Dolzina = 0
        Sirina = 0
        Visina = 0
        Volumen = 0
        Tezina = 0
    End Sub
    Public Sub PocniTest()
        tmr.Start()
        RaiseEvent Status_Pocni()
    End Sub
    Public Sub ZavrsiTest()
        tmr.Stop()
        RaiseEvent Status_Zavrsi()
    End Sub

    ''' <summary>
    ''' Status_Pocni and SeSkenira = True happen only when the port opens, so a failed open raises
    ''' no events at all.
    ''' </summary>
    Public Sub Pocni()
        If Not skener.OtvoriPort() Then
            Exit Sub
        End If
        RaiseEvent Status_Pocni()
        SeSkenira = True
    End Sub

    Public Sub Zavrsi()
        skener.ZatvoriPort()
        RaiseEvent Status_Zavrsi()
        SeSkenira = False
    End Sub

    ''' <summary>
    ''' Takes each run of digits followed by ';' in order. For example, "120;80;50;2500;X" gives
    ''' Dolzina 120, Sirina 80, Visina 50 and Tezina 2.5 (the fourth value divided by 1000). Volumen
    ''' is 80*120*50/1000000 = 0.48. A fifth match is ignored, and the trailing 'X' has no ';', so
    ''' it never matches.
    ''' </summary>
    Public Sub ParsirajPodatok(ByVal podatok As String)
        Dim pattern As String
        pattern = "\d+;"
        Dim r As System.Text.RegularExpressions.Match
        Dim coll As MatchCollection
        Dim temp
        Dim m As Integer = 1

        coll = Regex.Matches(podatok, pattern)
        For Each r In coll
            temp = r.Value.Replace(";", "")
            Select Case m
                Case 1
                    Dolzina = Convert.ToDecimal(temp)
                Case 2
                    Sirina = Convert.ToDecimal(temp)
                Case 3
                    Visina = Convert.ToDecimal(temp)
                Case 4
                    Tezina = Convert.ToDecimal(temp) / 1000
                Case 5
            End Select
            m += 1
        Next
        ' Recomputed even when fewer than three values matched, so it can mix new values with
        ' values left from an earlier reading.
        Volumen = Sirina * Dolzina * Visina / 1000000
    End Sub
    ''' <summary>
    ''' Raised from Multiscan's timer thread. An empty reading only closes the port. A parse
    ''' failure, such as a digit run too long for Decimal, is caught and ends the same way.
    ''' </summary>
    Private Sub multiscan_PrimenaVrednost(ByVal Vrednost As String) Handles skener.PrimenaVrednost
        Try
            If Vrednost = "" Then
                skener.ZatvoriPort()
                RaiseEvent Status_Zavrsi()
                SeSkenira = False
            Else
                ParsirajPodatok(Vrednost)

                RaiseEvent DodeliParam()
                skener.ZatvoriPort()
                RaiseEvent Status_Zavrsi()
                SeSkenira = False
            End If
        Catch ex As Exception
            skener.ZatvoriPort()
            RaiseEvent Status_Zavrsi()
            SeSkenira = False
        End Try
    End Sub

    ''' <summary>
    ''' Parses a fixed sample instead of port data, so screens can be exercised without a scanner.
    ''' Status_Pocni came from PocniTest.
    ''' </summary>
    Private Sub tmr_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmr.Tick
        ParsirajPodatok("505;233;441;5267;04026;X")

        RaiseEvent DodeliParam()
        RaiseEvent Status_Zavrsi()

        tmr.Stop()

    End Sub

End Class

Public Class Multiscan
    Public Event PrimenaVrednost(ByVal Vrednost As String)

    Public Event PrikazPoraka(ByVal poraka As String)

    Private WithEvents timVaga As Timers.Timer
    Private mojCom As Rs232
    Private PocniCitanje As Boolean = False
    Private tmrDaliStart As Boolean = True
    Private PrethASCII As Integer = 0
    ''' <summary>
    ''' Fixes the line at 9600 baud, no parity, 1 stop bit and 8 data bits. Port and BaudRate can be
    ''' changed through the properties before OtvoriPort.
    ''' </summary>
    Public Sub New()
        mojCom = New Rs232
        mojCom.BaudRate = 9600
        mojCom.Parity = Rs232.DataParity.Parity_None
        mojCom.StopBit = Rs232.DataStopBit.StopBit_1
        mojCom.DataBit = 8

        timVaga = New Timers.Timer
        timVaga.Interval = 100
        AddHandler timVaga.Elapsed, AddressOf PocniCitanjeCom
    End Sub

    ''' <summary>
    ''' Reopening an already open port closes it first. The result is True only when Open succeeds;
    ''' a missing port or an Open exception shows a message box and returns the default False.
    ''' </summary>
    Public Function OtvoriPort() As Boolean
        If mojCom Is Nothing Then
            Exit Function
        End If

        If mojCom.IsOpen Then
            ZatvoriPort()
        End If

        Try
            mojCom.Open()
            ' The 200 ms pause happens before the polling timer is enabled, so the first read
            ' waits for it.
            System.Threading.Thread.Sleep(200)
            timVaga.Enabled = True
            tmrDaliStart = True
            RaiseEvent PrikazPoraka("Startuvan Timer")
            Return True
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    Public Function ZatvoriPort() As Boolean
        If mojCom Is Nothing Then
            Exit Function
        End If

        Try
            mojCom.Close()
            System.Threading.Thread.Sleep(200)
            timVaga.Enabled = False
            tmrDaliStart = False
            RaiseEvent PrikazPoraka("Zatvoren timer")
            Return True
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs on a System.Timers.Timer thread every 100 ms. The timer is disabled while reading so
    ''' that a slow read cannot overlap the next tick.
    ''' </summary>
    Private Sub PocniCitanjeCom(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        Dim currChar As Integer
        Dim poz As Integer
        Dim podatok As String = ""

        timVaga.Enabled = False
        RaiseEvent PrikazPoraka("PocniCitanjeCom: Timer stop")
        Try
            While mojCom.Read(1) <> -1
                currChar = Asc(mojCom.InputStreamString)
                RaiseEvent PrikazPoraka(currChar.ToString)
                ' Zero bytes are not added to the text, but any other byte keeps polling alive by
                ' setting tmrDaliStart.
                If currChar <> 0 Then
                    podatok = podatok + mojCom.InputStreamString
                    tmrDaliStart = True
                End If
                ' Code 88 is 'X', the end of a reading. The handler closes the port, and
                ' tmrDaliStart = False stops the polling.
                If currChar = 88 Then
                    RaiseEvent PrimenaVrednost(podatok)
                    tmrDaliStart = False
                End If
                PrethASCII = currChar
            End While
        Catch
            mojCom.ClearInputBuffer()
            RaiseEvent PrikazPoraka("exception: cisti buffer")
        End Try
        ' Polling resumes only if the last byte was not 'X' and the port is still open. After the
        ' loop a closed port leaves the timer off.
        timVaga.Enabled = tmrDaliStart AndAlso mojCom.IsOpen
        RaiseEvent PrikazPoraka("PocniCitanjeCom: Timer start")
    End Sub

    Public Property Port() As Integer
        Get
            Port = mojCom.Port
        End Get
        Set(ByVal Value As Integer)
            mojCom.Port = Value
        End Set
    End Property

    Public Property BaudRate() As Integer
        Get
            BaudRate = mojCom.BaudRate
        End Get
        Set(ByVal Value As Integer)
            mojCom.BaudRate = Value
        End Set
    End Property

End Class
