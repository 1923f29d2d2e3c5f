' Stand-in for the serial-port classes Rs232, Rs232OdVaga, Rs232OdVagaCALNOREL,
' Rs232OdVagaLanravan, Rs232OdVagaZV and Rs232ZV (a wrapper of the Windows communications API
' that 002_WTrgP uses for scales, hand scanners and counters), written over
' System.IO.Ports.SerialPort. The five named ones are the same port class under the names their
' callers use. COM port n is the device named by the environment variable RS232_COM<n>; without
' it, /dev/ttyS<n-1> on Linux and COM<n> on Windows. A device whose modem lines Mono's SerialPort
' can't set (a pseudo-terminal, such as one end of a socat pty pair that plays the scale) is read
' and written as a file instead: a thread reads it into a queue that Read takes from.
' Read(n) waits up to Timeout milliseconds for n bytes and returns how many came, or -1 when none
' came; the bytes are then in InputStream (and as text in InputStreamString). Text goes both ways
' one byte a character (code page 1252).
Imports System.Collections.Concurrent
Imports System.IO.Ports
Imports System.Text

Public Class Rs232

    Public Enum DataParity
        Parity_None = 0
    End Enum

    Public Enum DataStopBit
        StopBit_1 = 1
    End Enum

    Public Enum Mode
        NonOverlapped = 0
    End Enum

    Private Porta As SerialPort
    Private Uredi As IO.FileStream
    Private Primeni As BlockingCollection(Of Byte)
    Private wPrimeno As Byte() = New Byte() {}

    Public Property Port As Integer = 1
    Public Property BaudRate As Integer = 9600
    Public Property DataBit As Integer = 8
    Public Property Parity As DataParity = DataParity.Parity_None
    Public Property StopBit As DataStopBit = DataStopBit.StopBit_1
    ''' <summary>Milliseconds Read waits.</summary>
    Public Property Timeout As Integer = 70
    Public Property WorkingMode As Mode = Mode.NonOverlapped

    Public Sub Open(ByVal Port As Integer, ByVal BaudRate As Integer, ByVal DataBit As Integer, ByVal Parity As DataParity, ByVal StopBit As DataStopBit, ByVal BufferSize As Integer)
        Me.Port = Port
        Me.BaudRate = BaudRate
        Me.DataBit = DataBit
        Me.Parity = Parity
        Me.StopBit = StopBit
        Open()
        If Porta IsNot Nothing Then Porta.ReadBufferSize = Math.Max(4096, BufferSize)
    End Sub

    ''' <summary>Opens the port with the settings in Port, BaudRate, DataBit, Parity and StopBit.</summary>
    Public Sub Open()
        If IsOpen Then Close()
        Dim Ime As String = Environment.GetEnvironmentVariable("RS232_COM" & Port)
        If Ime = "" Then Ime = If(System.IO.Path.DirectorySeparatorChar = "/"c, "/dev/ttyS" & (Port - 1), "COM" & Port)
        Porta = New SerialPort(Ime, BaudRate, IO.Ports.Parity.None, DataBit, StopBits.One)
        Try
            Porta.Open()
        Catch ex As IO.IOException When IO.File.Exists(Ime)
            ' "Inappropriate ioctl for device": the device is no serial port, but it can be read.
            Porta = Nothing
            Dim Tek As New IO.FileStream(Ime, IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.ReadWrite)
            Dim Red As New BlockingCollection(Of Byte)
            Uredi = Tek
            Primeni = Red
            Dim Citac As New Threading.Thread(Sub() CitajVo(Tek, Red)) With {.IsBackground = True}
            Citac.Start()
        End Try
    End Sub

    ''' <summary>Reads the device until it is closed, each byte into the queue.</summary>
    Private Shared Sub CitajVo(ByVal Tek As IO.FileStream, ByVal Red As BlockingCollection(Of Byte))
        Dim B(255) As Byte
        Try
            Do
                Dim n As Integer = Tek.Read(B, 0, B.Length)
                If n <= 0 Then Exit Do
                For i As Integer = 0 To n - 1
                    Red.Add(B(i))
                Next
            Loop
        Catch ex As Exception When Red.IsAddingCompleted OrElse TypeOf ex Is IO.IOException
            ' Closed meanwhile (Close completes the queue before it disposes the stream, which a
            ' Read still under way then ends with whatever it throws), or the device is gone.
        End Try
    End Sub

    Public Sub Close()
        If Porta IsNot Nothing Then
            Porta.Close()
            Porta = Nothing
        End If
        If Uredi IsNot Nothing Then
            Primeni.CompleteAdding()
            Uredi.Dispose()
            Uredi = Nothing
            Primeni = Nothing
        End If
    End Sub

    Public ReadOnly Property IsOpen As Boolean
        Get
            Return Uredi IsNot Nothing OrElse (Porta IsNot Nothing AndAlso Porta.IsOpen)
        End Get
    End Property

    Public Function Read(ByVal Bytes As Integer) As Integer
        Dim Bafer(Bytes - 1) As Byte
        Dim Procitani As Integer = 0
        Dim Kraj As Date = Date.Now.AddMilliseconds(Timeout)
        While Procitani < Bytes
            Dim Ostanuva As Integer = CInt((Kraj - Date.Now).TotalMilliseconds)
            If Ostanuva <= 0 Then Exit While
            If Primeni IsNot Nothing Then
                If Not Primeni.TryTake(Bafer(Procitani), Ostanuva) Then Exit While
                Procitani += 1
                Continue While
            End If
            Porta.ReadTimeout = Ostanuva
            Try
                Procitani += Porta.Read(Bafer, Procitani, Bytes - Procitani)
            Catch ex As TimeoutException
                Exit While
            End Try
        End While
        If Procitani = 0 Then Return -1
        ReDim Preserve Bafer(Procitani - 1)
        wPrimeno = Bafer
        Return Procitani
    End Function

    Public ReadOnly Property InputStream As Byte()
        Get
            Return wPrimeno
        End Get
    End Property

    Public ReadOnly Property InputStreamString As String
        Get
            Return Encoding.GetEncoding(1252).GetString(wPrimeno)
        End Get
    End Property

    Public Sub Write(ByVal Buffer As String)
        Dim B As Byte() = Encoding.GetEncoding(1252).GetBytes(Buffer)
        If Uredi IsNot Nothing Then
            Uredi.Write(B, 0, B.Length)
            Uredi.Flush()
            Return
        End If
        Porta.Write(B, 0, B.Length)
    End Sub

    Public Sub ClearInputBuffer()
        Dim B As Byte
        If Primeni IsNot Nothing Then
            While Primeni.TryTake(B)
            End While
        ElseIf IsOpen Then
            Porta.DiscardInBuffer()
        End If
    End Sub

    Public WriteOnly Property Dtr As Boolean
        Set(ByVal value As Boolean)
            If Porta IsNot Nothing Then Porta.DtrEnable = value
        End Set
    End Property

End Class

Public Class Rs232OdVaga
    Inherits Rs232
End Class

Public Class Rs232OdVagaCALNOREL
    Inherits Rs232
End Class

Public Class Rs232OdVagaLanravan
    Inherits Rs232
End Class

Public Class Rs232OdVagaZV
    Inherits Rs232
End Class

Public Class Rs232ZV
    Inherits Rs232
End Class
