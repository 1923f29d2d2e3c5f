' Opens additional SQL Server connections besides the shared one, reusing the stored user name and
' password with a chosen server and database. The two specialised functions only choose the
' database name and pass it with ImeNaSQLServerot to NapraviDrugaKonekcija, which builds the
' connection string and opens it. For the previous-year database, that name comes from the
' TekParam setting ImeBaza_PrethGod.
Imports System.Data.SqlClient
Imports System.Windows.Forms


Public Class UnvKonekcija


    Public Shared Function NapraviKonekcija_Baza_PrethGod(ByRef cnDrug As SqlConnection) As Boolean
        Dim ImeNovaPreth As String


        ImeNovaPreth = TekParam.ZemiStr("ImeBaza_PrethGod")
        Return NapraviDrugaKonekcija(ImeNovaPreth, ImeNaSQLServerot, cnDrug)


    End Function

    Public Shared Function NapraviKonekcija_IstServerDrugaBaza(ByVal wImeBaza As String, ByRef cnDrug As SqlConnection) As Boolean
        Return NapraviDrugaKonekcija(wImeBaza, ImeNaSQLServerot, cnDrug)
    End Function

    Public Shared Function NapraviDrugaKonekcija(ByVal wImeBaza As String, ByVal wImeServer As String, ByRef cnDrug As SqlConnection) As Boolean
        ' A blank user, database or server name returns False before cnDrug is assigned.
        If ImeNaUserot.Trim = "" OrElse wImeBaza.Trim = "" OrElse wImeServer.Trim = "" Then Return False

        Try
            'Pravi konekcija
            cnDrug = New SqlConnection
            cnDrug.ConnectionString = "server=" & wImeServer & _
                                    ";database=" & wImeBaza & _
                                    ";user ID=" & ImeNaUserot & _
                                    ";password=" & Passwordot

            cnDrug.Open()

        Catch SQXcp As SqlException
            'GREÈKA VO KONEKCIJATA NA SQL SERVER...
            MsgBox("Server:       " & SQXcp.Server & Chr(13) & _
                   "Greska Broj:  " & SQXcp.Number & Chr(13) & _
                   "Greska Tekst: " & SQXcp.Message)
            ' Only SqlException is caught here, so other exceptions reach the caller; after this
            ' failure cnDrug still holds the unopened connection.
            Return False

        End Try

        Return True
    End Function

    Public Shared Sub ZatvoriKonekcija(ByVal cnNekoja As SqlConnection)
        Try
            ' Errors on close are ignored, including the one raised for a Nothing argument.
            cnNekoja.Close()

        Catch Exc As Exception

        End Try
    End Sub


End Class
