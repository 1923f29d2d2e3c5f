' Runs the stored procedure sp_Daj_SSCCiArt on the shared connection cn for an SSCC label and
' article code, and returns its @Postoi output bit as a string through StoIma; also declares an
' SSCC article line structure.
Imports System.Data.SqlClient
Public Class BazaTenokSSCC


    ''' <summary>
    ''' Returns True only if the call succeeds; on any exception the message is shown, False is
    ''' returned and StoIma keeps its incoming value.
    ''' </summary>
    Public Shared Function DajSSCC_IArt(ByVal wSifArt As String, ByVal wSSCC As String, ByRef StoIma As String) As Boolean
        Dim MojCmd As New SqlCommand
        Dim uspesno As Boolean

        uspesno = False

        Try

            With MojCmd
                ' cn must already be open, or ExecuteNonQuery throws and the method returns False.
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Daj_SSCCiArt"
                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@SSCC_Oznaka", wSSCC))
                .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))

                ' The output bit is declared with size 1 so the procedure can write it back.
                .Parameters.Add(New SqlParameter("@Postoi", SqlDbType.Bit, 1))
                .Parameters.Item("@Postoi").Direction = ParameterDirection.Output

                .ExecuteNonQuery()
                ' The output value is filled in only after execution.
                StoIma = Konv.ObjVoStr(.Parameters.Item("@Postoi").Value)
            End With

            uspesno = True
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Return (uspesno)

    End Function

    Public Structure SSCCArtikli
        Dim SSCC_Oznaka As String
        Dim Sifra_Art As String
        Dim LotBr As String
        Dim RokRed As String
        Dim Kolic As Decimal
        Dim GTIN As String
        Dim Rbr As Integer
    End Structure


End Class
