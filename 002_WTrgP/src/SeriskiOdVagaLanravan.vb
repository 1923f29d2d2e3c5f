' Reads a fixed-position field from a serial scale that marks each reading with a start byte,
' using settings from VagaKonfig.xml chosen by scale number. The constructor loads the settings,
' opens the port and starts a one-second timer. Each tick calls ZemiOdSer, which raises
' PrimenString with at most one field and then empties the input buffer.
Option Explicit On 

Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports System.Xml

Public Class SeriskiOdVagaLanravan
    'Komponenta za primanje na podatoci od vaga
    Public Event PrimenString(ByVal pProcitano As String)
    Public Event SeriskiGreska(ByVal pGreska As String)
    Dim sGreska As String
    Private WithEvents TimVaga As System.Windows.Forms.Timer
    Dim Seriski As Rs232OdVagaLanravan
    Private Com As Integer = 2 'default vrednost na comport-o ( ova ja menuvam vo VagaKonfig.xml)
    Private BaudRate As Integer = 9600 ' Baudrate-ot, isto vo xml-to
    Public DeliSo As Decimal = 1
    Private StrPoc As Integer = 6
    Private StrDolz As Integer = 7
    Private ChrPocetok As Integer = 13
    Public KolkuStabilno As Integer = 5
    Private CelaDolzina As Integer = 0
    Private wKojaVaga As Integer = 1

    ''' <summary>
    ''' Every row of the first table in the file is applied in order, so a later row overrides an
    ''' earlier one. Each setting has its own Try, so a column missing for this scale makes the
    ''' DataRow indexer throw and the previous value is kept.
    ''' </summary>
    Private Sub ProcitajOdKonfig()
        Dim Xds As New DataSet()
        Xds.ReadXml("VagaKonfig.xml")

        Dim Drow As DataRow
        For Each Drow In Xds.Tables(0).Rows
            Try
                Com = Konv.ObjVoInt(Drow("Vaga" & CStr(wKojaVaga) & "ComPort"))
            Catch ex As Exception

            End Try
            Try
                BaudRate = Konv.ObjVoInt(Drow("Vaga" & CStr(wKojaVaga) & "BaudRate"))
            Catch ex As Exception

            End Try
            Try
                DeliSo = Konv.ObjVoDec(Drow("DeliSo" & CStr(wKojaVaga)))
            Catch ex As Exception

            End Try
            Try
                StrPoc = Konv.ObjVoInt(Drow("StrPoc" & CStr(wKojaVaga)))
            Catch ex As Exception
            End Try
            Try
                StrDolz = Konv.ObjVoInt(Drow("StrDolz" & CStr(wKojaVaga)))
            Catch ex As Exception
            End Try
            Try
                ChrPocetok = Konv.ObjVoInt(Drow("ChrPocetok" & CStr(wKojaVaga)))
            Catch ex As Exception
            End Try
            Try
                KolkuStabilno = Konv.ObjVoInt(Drow("KolkuStabilno" & CStr(wKojaVaga)))
            Catch ex As Exception
            End Try
        Next
        Xds = Nothing
    End Sub
    Public Sub New(Optional ByVal KojaVaga As Integer = 1)
        TimVaga = New System.Windows.Forms.Timer
        wKojaVaga = KojaVaga
        Seriski = New Rs232OdVagaLanravan
        ProcitajOdKonfig()
        CelaDolzina = StrPoc + StrDolz - 1

        Otvori()

        TimVaga.Interval = 1000
        TimVaga.Enabled = True
    End Sub

    ''' <summary>
    ''' Returns whether the port ended up open; if Open throws, the error is stored and raised and
    ''' the function returns False.
    ''' </summary>
    Public Function Otvori() As Boolean
        Try
            Seriski.Close()
            Seriski.Timeout = 200
            Seriski.Open(Com, BaudRate, 8, Rs232OdVagaLanravan.DataParity.Parity_None, Rs232OdVagaLanravan.DataStopBit.StopBit_1, 4096)
            Return Seriski.IsOpen

        Catch ex As Exception
            sGreska = ex.Message
            RaiseEvent SeriskiGreska(ex.Message)
        End Try
    End Function

    Public Sub Zatvori()
        Try
            Seriski.Close()
        Catch ex As Exception
            RaiseEvent SeriskiGreska(ex.Message)
        End Try
    End Sub
    ReadOnly Property Greska() As String
        Get
            Return sGreska
        End Get
    End Property

    Public Function DaliOtvCom() As Boolean
        Return Seriski.IsOpen
    End Function

    Private Sub ZemiOdSer()
        'Zema podatok od seriskata
        Dim CT As Integer
        Dim Str As String
        ' Any exception in this method is discarded without setting Greska or raising
        ' SeriskiGreska.
        Try
            CT = 0
            Str = ""
            While Seriski.Read(1) <> -1
                ' Bytes before the start byte are dropped one at a time until it is found or Read
                ' returns -1.
                If Seriski.InputStream(0) = ChrPocetok Then
                    ' The loop reads StrPoc + StrDolz bytes after the start byte but keeps only
                    ' those with CT above StrPoc. With the defaults 6 and 7 it reads 13 bytes and
                    ' returns bytes 8 to 13, six characters.
                    For CT = 0 To StrPoc + StrDolz - 1
                        Seriski.Read(1)
                        System.Windows.Forms.Application.DoEvents()
                        If CT > StrPoc Then
                            Str = Str & Chr(Seriski.InputStream(0))
                            System.Windows.Forms.Application.DoEvents()
                        End If
                    Next
                    ' Clearing the buffer drops the rest of the stream, so the next tick starts
                    ' from fresh data rather than a backlog.
                    Seriski.ClearInputBuffer()
                    RaiseEvent PrimenString(Str)
                    Exit While
                End If
            End While
        Catch ex As Exception
        End Try
    End Sub

    Private Sub TimVaga_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimVaga.Tick
        ' The timer is stopped while reading so that DoEvents inside ZemiOdSer cannot start
        ' another tick on top of this one.
        TimVaga.Enabled = False
        ZemiOdSer()
        TimVaga.Enabled = True
    End Sub

End Class
