' Reads weight lines from a serial scale, reports each new line and signals when the reading has
' settled. The constructor loads per-scale settings, then Otvori or Otvori2 picks scale 1 or 2,
' opens its port and starts a one-second timer. Each tick calls ZemiOdSer, which drains the port
' byte by byte and splits lines on CR. Poc, Dolz and Vreme are shared by both scales and hold
' whichever scale was opened last. StBr counts ticks since the last complete line, and DaliSt
' records whether Stabilno has already been raised for the current value.
Option Explicit On 

Imports System.Windows.Forms
Imports Microsoft.VisualBasic

Public Class SeriskiOdVagaCALNOREL
    'Komponenta za primanje na podatoci od vaga
    Public Event Stabilno()
    Public Event PrimenString(ByVal pProcitano As String)
    Dim sGreska As String
    Dim sProcitan As String
    Private WithEvents TimRead As System.Windows.Forms.Timer
    Dim Seriski As Rs232OdVagaCALNOREL
    Dim cr As Char 'Chr(ASCII Code)
    Dim Str As String
    Dim PrethStr As String

    ''' <summary>
    ''' Defaults for scale 1: substring start, substring length, ticks needed for stability and COM
    ''' port number; the next block holds the same four for scale 2.
    ''' </summary>
    Dim StrPoc1 As Integer = 8
    Dim StrDolz1 As Integer = 8
    Dim VremeSt1 As Integer = 4
    Dim com1 As Integer = 1

    Dim StrPoc2 As Integer = 8
    Dim StrDolz2 As Integer = 9
    Dim VremeSt2 As Integer = 4
    Dim com2 As Integer = 1

    Dim Poc As Integer = 8
    Dim Dolz As Integer = 9
    Dim Vreme As Integer = 4

    Dim StBr As Integer = 0
    Dim DaliSt As Boolean = False
    ''' <summary>
    ''' VoCitanje stops a second tick from entering ZemiOdSer while DoEvents inside it is pumping
    ''' messages.
    ''' </summary>
    Dim VoCitanje As Boolean = False
    Public Event SeriskiGreska(ByVal pGreska As String)
    Public Sub New()
        TimRead = New System.Windows.Forms.Timer
        Seriski = New Rs232OdVagaCALNOREL
        TimRead.Interval = 1000

        ' A configured value of zero keeps the default above, so no setting can be made zero
        ' through the configuration.
        Dim WPromenliva As Integer = Konv.ObjVoInt(Zemi.ZemiKonfig("Vaga1StrPoc"))
        If WPromenliva <> 0 Then StrPoc1 = WPromenliva
        WPromenliva = Konv.ObjVoInt(Zemi.ZemiKonfig("Vaga2StrPoc"))
        If WPromenliva <> 0 Then StrPoc2 = WPromenliva


        WPromenliva = Konv.ObjVoInt(Zemi.ZemiKonfig("Vaga1StrDolz"))
        If WPromenliva <> 0 Then StrDolz1 = WPromenliva
        WPromenliva = Konv.ObjVoInt(Zemi.ZemiKonfig("Vaga2StrDolz"))
        If WPromenliva <> 0 Then StrDolz2 = WPromenliva

        WPromenliva = Konv.ObjVoInt(Zemi.ZemiKonfig("Vaga1StVreme"))
        If WPromenliva <> 0 Then VremeSt1 = WPromenliva

        WPromenliva = Konv.ObjVoInt(Zemi.ZemiKonfig("Vaga2StVreme"))
        If WPromenliva <> 0 Then VremeSt2 = WPromenliva

        WPromenliva = Konv.ObjVoInt(Zemi.ZemiKonfig("Vaga1ComPort"))
        If WPromenliva <> 0 Then com1 = WPromenliva

        WPromenliva = Konv.ObjVoInt(Zemi.ZemiKonfig("Vaga2ComPort"))
        If WPromenliva <> 0 Then com2 = WPromenliva

    End Sub
    Public Sub Otvori()
        'Timer za redovno cekanje na vistinski vnes
        Try
            Vreme = VremeSt1
            Poc = StrPoc1
            Dolz = StrDolz1

            ' Closing first lets Otvori and Otvori2 switch scales on the same instance; the timer
            ' is stopped so no tick reads while the port is reopened.
            Seriski.Close()
            TimRead.Enabled = False
            Seriski.Open(com1, 9600, 8, Rs232OdVagaCALNOREL.DataParity.Parity_None, Rs232OdVagaCALNOREL.DataStopBit.StopBit_1, 200)
            TimRead.Enabled = True
        Catch ex As Exception
            sGreska = ex.Message
            RaiseEvent SeriskiGreska(ex.Message)
        End Try
    End Sub
    Public Sub Otvori2()
        'Timer za redovno cekanje na vistinski vnes
        Try
            Vreme = VremeSt2
            Poc = StrPoc2
            Dolz = StrDolz2

            Seriski.Close()
            TimRead.Enabled = False
            Seriski.Open(com2, 9600, 8, Rs232OdVagaCALNOREL.DataParity.Parity_None, Rs232OdVagaCALNOREL.DataStopBit.StopBit_1, 200)
            TimRead.Enabled = True
        Catch ex As Exception
            sGreska = ex.Message
            RaiseEvent SeriskiGreska(ex.Message)
        End Try
    End Sub
    Public Sub Zatvori()
        'Zatvora seriskata i go sopira timerot
        Try
            Seriski.Close()
            TimRead.Enabled = False
        Catch ex As Exception
            RaiseEvent SeriskiGreska(ex.Message)
        End Try
    End Sub
    ReadOnly Property Greska() As String
        Get
            Return sGreska
        End Get
    End Property
    Private Sub TimRead_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimRead.Tick
        If VoCitanje Then Exit Sub
        VoCitanje = True
        Try
            ZemiOdSer()
        Finally
            VoCitanje = False
        End Try
        ' StBr grows by one per tick even when ZemiOdSer returned early. With the default Vreme of
        ' 4 and no lines in between, the tick that sees StBr = 5 raises Stabilno, which is the
        ' fifth tick after the one that last saw a complete line.
        StBr += 1
    End Sub
    Private Sub ZemiOdSer()
        'Zema podatok od seriskata
        If StBr > Vreme AndAlso DaliSt = False Then
            'Sigurno stabilizirana
            DaliSt = True
            RaiseEvent Stabilno()
            Exit Sub
        End If

        Try
            ' Str is cleared at the start of every call, so the bytes of a line not finished
            ' before Read returns -1 are dropped.
            Str = ""
            While Seriski.Read(1) <> -1
                cr = Chr(Seriski.InputStream(0))
                ' A Char compared with Nothing is Chr(0), so NUL bytes are left out of the line.
                If cr <> Nothing Then
                    Str = Str & cr
                End If
                If cr = Chr(13) Then
                    ' Only a line that differs from the last one is reported; it restarts the
                    ' stability count and clears DaliSt.
                    If Str <> PrethStr Then
                        DaliSt = False
                        StBr = 0
                        PrethStr = Str
                        ' The line must be at least Poc + Dolz characters long, CR included; 8 + 9
                        ' needs 17. A shorter line throws into the Catch and raises SeriskiGreska.
                        ' PrethStr is already set, so that line is not reported again.
                        RaiseEvent PrimenString(Str.Substring(Poc, Dolz))
                        System.Windows.Forms.Application.DoEvents()
                        Str = ""
                    Else
                        ' A repeated line also zeroes StBr, so Stabilno needs more than Vreme
                        ' consecutive ticks in which no complete line arrived.
                        Str = ""
                        StBr = 0
                        System.Windows.Forms.Application.DoEvents()
                    End If

                End If
            End While
        Catch ex As Exception
            sGreska = ex.Message
            RaiseEvent SeriskiGreska(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' DaliStabilna, StBroj and pStr let the caller reset the stability state; clearing pStr, for
    ''' example, makes the next line be reported even if it equals the last one.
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
