' Polls a serial scale every 100 ms and turns its text lines, each ended by CR, into
' PrimenaVrednost events. The constructor sets its own Rs232ZV to 9600 baud, no parity, one stop
' bit and 8 data bits. OtvoriPort opens the port and starts the timer, and ZatvoriPort closes it
' and stops the timer. Each tick stops the timer, drains the port in PocniCitanjeCom and then
' restarts the timer, so ticks never overlap.
Imports System.IO.Ports
Imports System.Timers
Public Class VagaZV

    Private WithEvents timVaga As Timers.Timer

    Public Event PrimenaVrednost(ByVal Vrednost As String)

    'sopstven com za vaga
    Private mojCom As Rs232ZV

    Private PocniCitanje As Boolean = False

    Public Sub New()

        mojCom = New Rs232ZV()

        mojCom.BaudRate = 9600
        mojCom.Parity = Rs232ZV.DataParity.Parity_None
        mojCom.StopBit = Rs232ZV.DataStopBit.StopBit_1
        mojCom.DataBit = 8


        ' System.Timers.Timer raises Elapsed on a thread-pool thread, so PrimenaVrednost
        ' subscribers run off the UI thread.
        timVaga = New Timers.Timer()
        timVaga.Interval = 100
        AddHandler timVaga.Elapsed, AddressOf PocniCitanjeCom

     
    End Sub



    Public Function OtvoriPort() As Boolean

        If mojCom IsNot Nothing Then

            ' Reopening a port that is already open closes it first, which also stops the timer
            ' before it starts again.
            If mojCom.IsOpen = True Then
                ZatvoriPort()
            End If

            Try

                mojCom.Open()

                System.Threading.Thread.Sleep(200)
                timVaga.Start()

                Return True

            Catch ex As Exception
                MsgBox(ex.Message)

            End Try

        End If

        Return False
    End Function

    Public Function ZatvoriPort() As Boolean

        If (mojCom IsNot Nothing) Then

            Try

                mojCom.Close()

                System.Threading.Thread.Sleep(200)
                timVaga.Stop()

                Return True

            Catch ex As Exception
                MsgBox(ex.Message)

            End Try

        End If

        Return False
    End Function

    Private Sub PocniCitanjeCom(ByVal sender As Object, ByVal e As ElapsedEventArgs)
        timVaga.Stop()

        Dim loVrednost As String = ""
        Dim loVred_Povr As String = ""

        Try

            While mojCom.Read(1) <> -1

                Dim loKod As Integer = Asc(mojCom.InputStreamString)

                ' Example: for the input 1, 2, ., 5, CR, LF, the CR raises PrimenaVrednost("12.5")
                ' and the LF is dropped. Characters after the last CR are lost when the loop ends,
                ' because the buffer is local.
                Select Case loKod
                    Case 10

                    Case 13

                    Case Else
                        loVred_Povr = loVred_Povr + mojCom.InputStreamString

                End Select


                If loKod = 13 Then

                    loVrednost = loVred_Povr
                    loVred_Povr = ""

                    RaiseEvent PrimenaVrednost(loVrednost)

                End If

            End While


        Catch
            ' Any read error discards pending input, and the timer still restarts below.
            mojCom.ClearInputBuffer()
        End Try

        timVaga.Start()

    End Sub

    Public Property Port() As Integer
        Get
            Return mojCom.Port
        End Get
        Set(ByVal value As Integer)
            mojCom.Port = value
        End Set
    End Property

    Public Property BaudRate() As Integer
        Get
            Return mojCom.BaudRate
        End Get
        Set(ByVal value As Integer)
            mojCom.BaudRate = value
        End Set
    End Property
End Class
