' Wraps two stored procedures on the shared connection cn. One saves a row made of list number,
' Stil, ordinal and entry date; the other reads the last list number through an output parameter.
' Both show errors in a message box and return False.
Imports System.Data.SqlClient
Public Class BazaTenokStilList
    Public Shared Function ZacuvajStilListi(ByVal Broj_Lista As Integer, ByVal Stil As String, ByVal Reden_Broj As Integer, ByVal Datum_Vnes As Date) As Boolean
        Dim MojCmd As New SqlCommand
        Dim uspesno As Boolean

        uspesno = False
        Try

            With MojCmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_ZacuvajStilListi"

                .Parameters.Add(New SqlParameter("@Broj_Lista", Broj_Lista))
                .Parameters.Add(New SqlParameter("@Stil", Stil))
                .Parameters.Add(New SqlParameter("@Reden_Broj", Reden_Broj))
                .Parameters.Add(New SqlParameter("@Datum_Vnes", Datum_Vnes))

                .ExecuteNonQuery()
            End With

            uspesno = True
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try


        Return (uspesno)

    End Function

    ''' <summary>
    ''' Broj_Lista is written only after the procedure succeeds; on failure it keeps the caller's
    ''' value.
    ''' </summary>
    Public Shared Function DajPoslStilLista(ByRef Broj_Lista As Integer) As Boolean
        Dim MojCmd As New SqlCommand
        Dim uspesno As Boolean

        uspesno = False

        Try

            With MojCmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajPoslStilLista"

                ' The output parameter is typed Int and carries no input value; its value is read
                ' back only after ExecuteNonQuery returns.
                .Parameters.Add(New SqlParameter("@Broj_Lista", SqlDbType.Int))
                .Parameters.Item("@Broj_Lista").Direction = ParameterDirection.Output

                .ExecuteNonQuery()
                Broj_Lista = Konv.ObjVoInt(.Parameters.Item("@Broj_Lista").Value)
            End With

            uspesno = True
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Return (uspesno)

    End Function


End Class
