' Two shared lookups run stored procedures over the class's shared connection cn and hand their
' results back through ByRef arguments. Each returns True on success; on any exception it shows
' the message in a MessageBox and returns False, so callers must check the result before using the
' outputs.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient



Partial Public Class UnvMater


    ''' <summary>
    ''' Both output texts are trimmed, and wImaSpecText becomes True when either is nonblank, e.g. a
    ''' blank TextDolu2 with TextDolu3 "x" still gives True.
    ''' </summary>
    Public Shared Function NajdiSpecTextPoKom(ByVal wSifKup As String, ByRef wImaSpecText As Boolean, ByRef wText2 As String, ByRef wText3 As String) As Boolean
        Dim cmd As New SqlCommand

        wImaSpecText = False

        Try
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajSpecTextPoKom"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Kup", wSifKup))
                ' Variable-length output parameters need an explicit size; 1000 is the most
                ' characters read back.
                .Parameters.Add(New SqlParameter("@TextDolu2", SqlDbType.NVarChar, 1000))
                .Parameters("@TextDolu2").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@TextDolu3", SqlDbType.NVarChar, 1000))
                .Parameters("@TextDolu3").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                wText2 = Konv.ObjVoStr(cmd.Parameters("@TextDolu2").Value).Trim
                wText3 = Konv.ObjVoStr(cmd.Parameters("@TextDolu3").Value).Trim
                If wText2 <> "" Or wText3 <> "" Then wImaSpecText = True
            End With
            Return True
        Catch ex As System.Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try
    End Function

    Public Shared Function DajAkcizaStapka(ByVal Datum As DateTime, ByRef Akciza As Decimal) As Boolean
        Dim cmd As New SqlCommand
        Dim rdr As SqlDataReader = Nothing

        Akciza = 0

        Try
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajStapkaAkciza"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Datum", Datum))
                rdr = .ExecuteReader
            End With
            With rdr
                ' Only the last row's StapkaAkciza is kept; with no rows Akciza stays 0.
                While .Read
                    Akciza = Konv.ObjVoDec(rdr("StapkaAkciza"))
                End While
                .Close()
            End With
            Return True
        Catch ex As System.Exception
            ' Closing the reader here frees cn, which a still-open reader would keep busy for
            ' other commands.
            If rdr IsNot Nothing AndAlso Not rdr.IsClosed Then rdr.Close()
            MessageBox.Show(ex.Message)
            Return False
        End Try
    End Function

End Class
