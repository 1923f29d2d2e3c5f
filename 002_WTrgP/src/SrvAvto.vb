' Runs stored procedures on cn that read, query and record links between article codes and a
' customer code. Each public entry point that takes a customer code returns False on a blank code
' before touching the database. Failures are reported with a message box, and success comes back
' as the Boolean result. VrziVozilaSoKup calls Vrzi_1_Vozilo_So_Kup once per item, in array order,
' and stops at the first failure, so links already written stay recorded.
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Web.Services

Public Class SrvAvto
    ''' <summary>
    ''' The article code and count come back through the ByRef outputs only on success. If the call
    ''' throws, both outputs keep the values the caller passed in and the result is False.
    ''' </summary>
    Public Shared Function Daj_1_Voz_Kup(ByVal wSifKup As String, ByRef wSifArt As String, ByRef wKolkuVoz As Integer) As Boolean
        If wSifKup.Trim = "" Then Return False
        Dim wItem As Boolean = False
        Dim wCommand As New SqlCommand

        Try
            With wCommand
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Daj_1_Voz_Kup"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Kup", wSifKup))
                ' As an output parameter with Size 20, at most 20 characters of the procedure's
                ' value come back.
                .Parameters.Add(New SqlParameter("@Sifra_Art", SqlDbType.VarChar, 20))
                .Parameters("@Sifra_Art").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@KolkuVoz", SqlDbType.Int))
                .Parameters("@KolkuVoz").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                wSifArt = Konv.ObjVoStr(.Parameters("@Sifra_Art").Value)

                wKolkuVoz = Konv.ObjVoInt(.Parameters("@KolkuVoz").Value)
                wItem = True
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return wItem
    End Function
    ''' <summary>
    ''' The command is only built here, not executed, and the caller runs it and owns it. On a blank
    ''' code the result is False and SelCmd is left as it was, because the early return happens
    ''' before the new command is assigned.
    ''' </summary>
    Public Shared Function Spremi_Cmd_Daj_Voz_Kup(ByVal wSifKup As String, ByRef SelCmd As SqlClient.SqlCommand) As Boolean
        If wSifKup.Trim = "" Then Return False
        Dim wItem As Boolean = False

        SelCmd = New SqlCommand

        Try
            With SelCmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Daj_Voz_Kup"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Kup", wSifKup))
            End With
            wItem = True
        Catch ex As Exception
            MsgBox(ex.Message)
            wItem = False
        End Try
        Return wItem
    End Function

    ''' <summary>
    ''' An empty array gives True with no database calls, while a Nothing array gives False. For
    ''' example, with three items where the second link fails, the first link stays written, the
    ''' third is never tried, and the result is False.
    ''' </summary>
    Public Shared Function VrziVozilaSoKup(ByVal acMatStavki() As Stavr, ByVal wSifKup As String) As Boolean
        If wSifKup.Trim = "" Then Return False
        If acMatStavki Is Nothing Then Return False
        Dim wItem As Boolean = True
        Dim i As Integer, n As Integer
        n = acMatStavki.Length
        For i = 0 To n - 1
            If Not Vrzi_1_Vozilo_So_Kup(acMatStavki(i).STSifra_Art, wSifKup) Then
                wItem = False
                Exit For
            End If
        Next
        Return wItem
    End Function
    ''' <summary>
    ''' Unlike the other methods, this one does not check for a blank code. Each call is its own
    ''' ExecuteNonQuery with no transaction, so a batch of calls cannot be undone as a whole.
    ''' </summary>
    Public Shared Function Vrzi_1_Vozilo_So_Kup(ByVal wSifArt As String, ByVal wSifKup As String) As Boolean
        Dim wCommand As New SqlCommand
        Try
            With wCommand
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Vrzi_Voz_Kup"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
                .Parameters.Add(New SqlParameter("@Sifra_Kup", wSifKup))
                .ExecuteNonQuery()
            End With
            Return True
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try
    End Function
End Class
