''' <summary>
''' Reads one field of one row through the stored procedure sp_BrzQuer_Str, passing the table, key
''' column, key value and field name as parameters. EdnoPoleStr and EdnoPoleDec share PoleParam to
''' fill the command and differ only in how the scalar result is converted. Both show an error in a
''' message box and then return "" or zero instead of throwing.
''' </summary>
Public Class UnvBrzQuer
    Shared Function EdnoPoleStr(ByVal Tabela As String, ByVal Kluc As String, ByVal VrKluc As String, _
      ByVal Pole As String) As String
        Dim cmdPoleStr As New SqlClient.SqlCommand
        Dim VratiStr As String = ""
        Try

            ' ExecuteScalar needs the shared connection cn to be open already; nothing here opens
            ' or closes it.
            PoleParam(cmdPoleStr, Tabela, Kluc, VrKluc, Pole)
            VratiStr = Konv.ObjVoStr(cmdPoleStr.ExecuteScalar)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return VratiStr

    End Function
    Shared Function EdnoPoleDec(ByVal Tabela As String, ByVal Kluc As String, ByVal VrKluc As String, _
       ByVal Pole As String) As Decimal
        Dim cmdPoleDec As New SqlClient.SqlCommand
        Dim VratiDec As Decimal = Decimal.Zero
        Try
            PoleParam(cmdPoleDec, Tabela, Kluc, VrKluc, Pole)
            VratiDec = Konv.ObjVoDec(cmdPoleDec.ExecuteScalar)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return VratiDec
    End Function
    Private Shared Sub PoleParam(ByVal cmdPole As SqlClient.SqlCommand, _
       ByVal Tabela As String, ByVal Kluc As String, ByVal VrKluc As String, _
        ByVal Pole As String)
        ' Cel: Gi postavuva parametrite na komandata
        Try
            With cmdPole
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_BrzQuer_Str"
                ' Clearing first keeps the four parameters from being added twice if the same
                ' command object is passed in again.
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Tabela", Tabela))
                .Parameters.Add(New SqlClient.SqlParameter("@Kluc", Kluc))
                .Parameters.Add(New SqlClient.SqlParameter("@VrKluc", VrKluc))
                .Parameters.Add(New SqlClient.SqlParameter("@Pole", Pole))
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub
End Class
