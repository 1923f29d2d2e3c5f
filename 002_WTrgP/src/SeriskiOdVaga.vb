''' <summary>
''' Reads weight lines from one of two scales over a serial port and reports both each new reading
''' and when the reading has settled. Otvori or Otvori2 copies one scale's port, baud rate,
''' substring window and settle count into the active fields, reopens the single port and starts a
''' one-second timer. On each tick, ZemiOdSer either reads whole carriage-return lines or, once
''' enough ticks have passed without a line, raises Stabilno. The counters StBr, DaliSt and PrethStr
''' are shared between the timer path and the public properties, so callers can reset them.
''' </summary>
Public Class SeriskiOdVaga

    Public Event Stabilno()
    Public Event PrimenString(ByVal pProcitano As String)
    WithEvents TimRead As Timer
    Public Event SeriskiGreska(ByVal pGreska As String)
    ''' <summary>
    ''' A single port object serves both scales, so only one scale can be open at a time.
    ''' </summary>
    Dim Seriski As Rs232OdVaga

    Private sGreska As String
    Private sProcitan As String
    Dim cr As Char
    ''' <summary>
    ''' PrethStr holds the last distinct line, including its trailing carriage return, and is
    ''' compared against each new line.
    ''' </summary>
    Dim Str As String, PrethStr As String

    '----------------------------------------------------------------
    'Vaga MINEBEA RFID - TOP
    Dim StrPoc1 As Integer = 8
    ''' <summary>
    ''' StrPoc and StrDolz give the start index and length of the part of each line passed to
    ''' PrimenString.
    ''' </summary>
    Dim StrDolz1 As Integer = 8

    'Vaga MINEBEA RFID - SPOD
    Dim StrPoc2 As Integer = 8
    Dim StrDolz2 As Integer = 9
    '----------------------------------------------------------------

    Dim VremeSt1 As Integer = 4
    Dim com1 As Integer = 1
    Dim Vaga1BaudRate As Integer = 9600


    Dim VremeSt2 As Integer = 4
    Dim com2 As Integer = 1
    Dim Vaga2BaudRate As Integer = 9600

    ''' <summary>
    ''' Active window and settle count, overwritten by Otvori or Otvori2 before the port opens.
    ''' </summary>
    Dim Poc As Integer = 8
    Dim Dolz As Integer = 9
    Dim Vreme As Integer = 4

    Dim StBr As Integer = 0
    Dim DaliSt As Boolean = False
    Dim VoCitanje As Boolean = False

    Public Sub New(Optional ByVal OdNovKonfig As Boolean = False)
        TimRead = New Timer
        Seriski = New Rs232OdVaga
        TimRead.Interval = 1000

        If OdNovKonfig = False Then
            Dim nPom As Integer
            ' A result of zero keeps the default value, so a missing or zero setting never
            ' overrides it.
            nPom = Konv.ObjVoInt(Zemi.ZemiKonfig("Vaga1StrPoc"))
            If nPom <> 0 Then StrPoc1 = nPom
            nPom = Konv.ObjVoInt(Zemi.ZemiKonfig("Vaga2StrPoc"))
            If nPom <> 0 Then StrPoc2 = nPom

            nPom = Konv.ObjVoInt(Zemi.ZemiKonfig("Vaga1StrDolz"))
            If nPom <> 0 Then StrDolz1 = nPom
            nPom = Konv.ObjVoInt(Zemi.ZemiKonfig("Vaga2StrDolz"))
            If nPom <> 0 Then StrDolz2 = nPom

            nPom = Konv.ObjVoInt(Zemi.ZemiKonfig("Vaga1StVreme"))
            If nPom <> 0 Then VremeSt1 = nPom
            nPom = Konv.ObjVoInt(Zemi.ZemiKonfig("Vaga2StVreme"))
            If nPom <> 0 Then VremeSt2 = nPom

            nPom = Konv.ObjVoInt(Zemi.ZemiKonfig("Vaga1ComPort"))
            If nPom <> 0 Then com1 = nPom
            nPom = Konv.ObjVoInt(Zemi.ZemiKonfig("Vaga2ComPort"))
            If nPom <> 0 Then com2 = nPom

        Else
            ZemiKonfig()
        End If

    End Sub

    ''' <summary>
    ''' Unlike the constructor path, this also sets baud rates, and it ignores negative values as
    ''' well as zero.
    ''' </summary>
    Private Sub ZemiKonfig()
        Dim a As Integer = 0

        a = Konv.ObjVoInt(Zemi.ZemiDrugXML(PatekaVagaKonfig, "VagaKonfig.xml", "Vaga1ComPort"))
        If a > 0 Then com1 = a

        a = Konv.ObjVoInt(Zemi.ZemiDrugXML(PatekaVagaKonfig, "VagaKonfig.xml", "Vaga2ComPort"))
        If a > 0 Then com2 = a

        a = Konv.ObjVoInt(Zemi.ZemiDrugXML(PatekaVagaKonfig, "VagaKonfig.xml", "StrPoc1"))
        If a > 0 Then StrPoc1 = a

        a = Konv.ObjVoInt(Zemi.ZemiDrugXML(PatekaVagaKonfig, "VagaKonfig.xml", "StrDolz1"))
        If a > 0 Then StrDolz1 = a

        a = Konv.ObjVoInt(Zemi.ZemiDrugXML(PatekaVagaKonfig, "VagaKonfig.xml", "StrPoc2"))
        If a > 0 Then StrPoc2 = a

        a = Konv.ObjVoInt(Zemi.ZemiDrugXML(PatekaVagaKonfig, "VagaKonfig.xml", "StrDolz2"))
        If a > 0 Then StrDolz2 = a

        a = Konv.ObjVoInt(Zemi.ZemiDrugXML(PatekaVagaKonfig, "VagaKonfig.xml", "Vaga1BaudRate"))
        If a > 0 Then Vaga1BaudRate = a

        a = Konv.ObjVoInt(Zemi.ZemiDrugXML(PatekaVagaKonfig, "VagaKonfig.xml", "Vaga2BaudRate"))
        If a > 0 Then Vaga2BaudRate = a

        a = Konv.ObjVoInt(Zemi.ZemiDrugXML(PatekaVagaKonfig, "VagaKonfig.xml", "KolkuStabilno"))
        If a > 0 Then VremeSt1 = a
        ' One KolkuStabilno value drives both scales, so VremeSt2 always follows VremeSt1 here.
        VremeSt2 = VremeSt1
    End Sub

    Public Sub Otvori()
        Try
            Vreme = VremeSt1
            Poc = StrPoc1
            Dolz = StrDolz1
            ' Closing first and stopping the timer lets the port be switched between scales
            ' without a tick reading mid-reopen.
            Seriski.Close()
            TimRead.Enabled = False
            Seriski.Open(com1, Vaga1BaudRate, 8, Rs232OdVaga.DataParity.Parity_None, Rs232OdVaga.DataStopBit.StopBit_1, 200)


            ' Reached only if Open succeeds, so after a failure the timer stays off and no polling
            ' happens.
            TimRead.Enabled = True
        Catch ex As Exception
            sGreska = ex.Message
            RaiseEvent SeriskiGreska(ex.Message)
        End Try
    End Sub

    Public Sub Otvori2()
        Try
            Vreme = VremeSt2
            Poc = StrPoc2
            Dolz = StrDolz2
            Seriski.Close()
            TimRead.Enabled = False
            Seriski.Open(com2, Vaga2BaudRate, 8, Rs232OdVaga.DataParity.Parity_None, Rs232OdVaga.DataStopBit.StopBit_1, 200)
            TimRead.Enabled = True
        Catch ex As Exception
            sGreska = ex.Message
            RaiseEvent SeriskiGreska(ex.Message)
        End Try
    End Sub

    Public Sub Zatvori()
        Try
            Seriski.Close()
            TimRead.Enabled = False
        Catch ex As Exception
            RaiseEvent SeriskiGreska(ex.Message)
        End Try

    End Sub

    Public ReadOnly Property Greska() As String
        Get
            Return sGreska
        End Get
    End Property


    Private Sub TimRead_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimRead.Tick
        ' Guard against re-entry, because Application.DoEvents inside the read loop can let
        ' another Tick run.
        If VoCitanje Then Exit Sub
        VoCitanje = True
        Try
            ZemiOdSer()
        Finally
            VoCitanje = False
        End Try
        ' Counts finished ticks; lines reset StBr to 0 during the read, so a tick that received a
        ' line ends with StBr at 1.
        StBr += 1
    End Sub

    Private Sub ZemiOdSer()
        ' With Vreme 4, a line tick leaves StBr at 1 and four quiet ticks bring it to 5, so the
        ' sixth tick raises Stabilno instead of reading. DaliSt then blocks repeats until a new
        ' line clears it.
        If StBr > Vreme AndAlso DaliSt = False Then
            DaliSt = True
            RaiseEvent Stabilno()
        Else
            Try
                Str = ""
                ' Reads one byte at a time until Read returns -1, building up a line from
                ' InputStream(0).
                While Seriski.Read(1) <> -1
                    cr = Chr(Seriski.InputStream(0))
                    ' Null bytes are dropped, but the carriage return is kept as part of the line.
                    If cr <> Chr(0) Then Str = Str & cr
                    If cr = Chr(13) Then
                        ' Only a line that differs from the previous one is reported and clears
                        ' the stable flag.
                        If Str <> PrethStr Then
                            DaliSt = False
                            StBr = 0
                            PrethStr = Str
                            ' The line must hold at least Poc+Dolz characters (17 with the
                            ' defaults). A shorter one throws here after PrethStr and StBr are
                            ' already updated. The catch then stops reading until the next tick
                            ' and raises SeriskiGreska.
                            RaiseEvent PrimenString(Str.Substring(Poc, Dolz))
                            Application.DoEvents()
                            Str = ""
                        Else
                            Str = ""
                            ' A repeated line still resets the tick count, so Stabilno waits for
                            ' the stream to go quiet.
                            StBr = 0
                            Application.DoEvents()
                        End If
                    End If
                End While

            Catch ex As Exception
                sGreska = ex.Message
                RaiseEvent SeriskiGreska(ex.Message)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Writable so a caller can clear the flag and allow Stabilno to be raised again.
    ''' </summary>
    Public Property DaliStabilna() As Boolean
        Get
            Return DaliSt
        End Get
        Set(ByVal Value As Boolean)
            DaliSt = Value
        End Set
    End Property

    Public Property StBroj() As Integer
        Get
            Return StBr
        End Get
        Set(ByVal Value As Integer)
            StBr = Value
        End Set
    End Property

    Public Property pStr() As String
        Get
            Return PrethStr
        End Get
        Set(ByVal Value As String)
            PrethStr = Value
        End Set
    End Property


End Class
