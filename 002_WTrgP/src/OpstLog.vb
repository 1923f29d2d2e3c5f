' Writes log rows for a named log to a local text file, to the database through a stored
' procedure, or to both, as chosen at construction. The log name, current user and a single
' timestamp are captured once in the constructor and reused for every row, so all rows from one
' instance carry the same time. DodajRed dispatches by target and reports success only if each
' chosen target succeeded.
Imports System.Data.SqlClient
Imports System.IO
Imports WTrgP.OpstImeta

Public Class OpstLog
    Private bImeLog As String
    Private bKoga As DateTime
    Private bKorisnik As String
    Public Enum LogirajKade
        VoFile
        NaServer
        VoFileINaServer
    End Enum


    Private bLogirajKade As LogirajKade
    Private bLokalFile As String
    Public Sub New(ByVal ImeLog As String, ByVal KadeDaSeLogira As LogirajKade, ByVal LokalFile As String)
        bImeLog = ImeLog.Trim
        bKoga = Date.Now
        bKorisnik = ImeNaUserot.Trim
        bLogirajKade = KadeDaSeLogira
        bLokalFile = LokalFile.Trim
        ' For file targets, CreateText creates or truncates the file here, so each instance starts
        ' with an empty file; a failure is only reported in a message box and construction still
        ' completes.
        If KadeDaSeLogira = LogirajKade.VoFile OrElse KadeDaSeLogira = LogirajKade.VoFileINaServer Then
            If bLokalFile.Trim <> "" Then
                Try
                    Dim sw As StreamWriter = File.CreateText(bLokalFile)
                    ' Close the stream.
                    sw.Close()
                Catch MyEx As Exception
                    MsgBox("Ne mozam da kreiram datoteka " & bLokalFile)
                End Try
            End If
        End If
    End Sub


    Public Function DodajRed(ByVal Kod As String, ByVal Tip As String, ByVal Izvor As String, ByVal Tekst As String) As Boolean
        Dim Rezultat As Boolean
        Rezultat = True
        If bLogirajKade = LogirajKade.NaServer OrElse bLogirajKade = LogirajKade.VoFileINaServer Then
            ' Non-short-circuit And means the file write still runs after a server failure, but an
            ' exception from the server call leaves this method before the file step.
            Rezultat = Rezultat And DodajRedNaServer(Kod, Tip, Izvor, Tekst)
        End If
        If bLogirajKade = LogirajKade.VoFile OrElse bLogirajKade = LogirajKade.VoFileINaServer Then
            Rezultat = Rezultat And DodajRedVoFile(Kod, Tip, Izvor, Tekst)
        End If
        Return (Rezultat)
    End Function

    Public Function DodajRedNaServer(ByVal Kod As String, ByVal Tip As String, ByVal Izvor As String, ByVal Tekst As String) As Boolean
        Dim cm As New SqlCommand
        Dim sprocName As String = "SP_ZacuvajLog"
        Dim Rezultat As Boolean

        With cm
            .CommandType = CommandType.StoredProcedure
            .CommandText = sprocName

            .Connection = cn

            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@imelog", bImeLog))
            .Parameters.Add(New SqlParameter("@korisnik", bKorisnik))
            .Parameters.Add(New SqlParameter("@koga", bKoga))
            .Parameters.Add(New SqlParameter("@izvor", Izvor))
            .Parameters.Add(New SqlParameter("@tekst", Tekst))
            .Parameters.Add(New SqlParameter("@kod", Kod))
            .Parameters.Add(New SqlParameter("@tip", Tip))

            ' The procedure's return code comes back through this ReturnValue parameter; 0 means
            ' success and any other value yields False.
            .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

            ' Runs on the shared connection cn, which must already be open; errors from the call
            ' are not caught here.
            .ExecuteNonQuery()


            If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                Rezultat = True
            Else
                Rezultat = False
            End If

        End With
        Return (Rezultat)
    End Function
    Public Function DodajRedVoFile(ByVal Kod As String, ByVal Tip As String, ByVal Izvor As String, ByVal Tekst As String) As Boolean
        Dim sw As StreamWriter
        Try
            sw = File.AppendText(bLokalFile)
        Catch MyEx As Exception
            MsgBox("Ne mozam da dodavam vo " & bLokalFile)
            Return (False)
        End Try

        Dim bRez As Boolean
        Dim tekstrez As String
        bRez = True

        ' Builds fixed-width columns: type, timestamp, code and source are padded to 10, 20, 10
        ' and 10 characters, then the text follows. Longer values are not cut and push later
        ' columns right.
        tekstrez = Tip.PadRight(10) & " " & bKoga.ToString.PadRight(20) & " " & Kod.PadRight(10) & " " & Izvor.PadRight(10) & " " & Tekst
        Try
            sw.WriteLine(tekstrez)
        Catch MyEx As Exception
            bRez = False
        End Try

        ' Close the stream.
        sw.Close()
        Return (bRez)


    End Function
End Class
