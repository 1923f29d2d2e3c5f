' Reads and writes the confirmed quantity rows of one document, keyed by wSifOe, wSifDok and
' wBrojDok, through stored procedures on the shared connection cn. PodigniStapotv loads the rows
' into an ArtKolic array. BrisiCenGlava deletes the document's rows and ZacuvajStaPotv inserts one
' row per array element; both run inside a transaction the caller passes in, so they can be
' committed or rolled back together. SmeniStat calls a status procedure with no transaction. The
' loader shows errors in a message box, while the other three return the message through wPoraka.
Option Strict Off
Option Explicit On
Public Class BazaTenokStaPotv
    ''' <summary>
    ''' Returns True only after every row has been read. Stavki keeps the caller's array if
    ''' ExecuteReader throws, and holds a partial array if the read loop fails partway.
    ''' </summary>
    Public Shared Function PodigniStapotv(ByVal wSifOe As String, ByVal wSifDok As String, ByVal wBrojDok As String, ByRef Stavki As ArtKolic()) As Boolean
        Dim MojCmd As New System.Data.SqlClient.SqlCommand
        Dim MojReader As System.Data.SqlClient.SqlDataReader
        Dim i As Integer
        Dim ind As Integer
        Dim uspesno As Boolean

        uspesno = False

        Try
            With MojCmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniStapotv"
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", wSifOe))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", wSifDok))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", wBrojDok))
                MojReader = .ExecuteReader()
            End With

            ' ReDim to -1 gives a zero-length array, so a document with no rows comes back as an
            ' empty array with UBound -1 rather than Nothing.
            i = -1
            ReDim Stavki(i)

            Do While MojReader.Read
                i += 1
                ' Grows the array by one element per row, keeping the earlier elements, so n rows
                ' cause n reallocations.
                ReDim Preserve Stavki(i)
                ind = i
                Stavki(ind).Sifra_Art = Konv.ObjVoStr(MojReader("Sifra_Art")).Trim
                ' The quantity is read from column Kolic_Potv and stored in Kolic.
                Stavki(ind).Kolic = Konv.ObjVoDec(MojReader("Kolic_Potv"))
            Loop
            MojReader.Close()
            uspesno = True
        Catch ex As Exception
            ' This is nested because MojReader is still Nothing when ExecuteReader itself failed;
            ' the error from closing it is swallowed so the original message is still shown.
            Try
                MojReader.Close()
            Catch ex1 As Exception
            End Try
            MsgBox(ex.Message)
        End Try


        Return (uspesno)

    End Function
    ''' <summary>
    ''' Removes the document's rows via sp_BrisiStaPotv inside MojaTrans. It returns False and sets
    ''' wPoraka on error, and leaves wPoraka untouched on success.
    ''' </summary>
    Public Shared Function BrisiCenGlava(ByVal wSifOe As String, ByVal wSifDok As String, ByVal wBrojDok As String, ByVal MojaTrans As System.Data.SqlClient.SqlTransaction, ByRef wPoraka As String) As Boolean
        Dim MojCmd As New System.Data.SqlClient.SqlCommand
        Dim uspesno As Boolean

        uspesno = False

        Try
            With MojCmd
                .Connection = cn
                ' SqlClient requires a command on a connection with a pending transaction to carry
                ' that transaction, otherwise execution throws.
                .Transaction = MojaTrans
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_BrisiStaPotv"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", wSifOe))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", wSifDok))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", wBrojDok))
                .ExecuteNonQuery()
            End With
            uspesno = True

        Catch ex As Exception
            wPoraka = ex.Message
        End Try

        Return (uspesno)
    End Function
    Public Shared Function ZacuvajStaPotv(ByVal wSifOe As String, ByVal wSifDok As String, ByVal wBrojDok As String, ByVal Stavki As ArtKolic(), ByVal MojaTrans As System.Data.SqlClient.SqlTransaction, ByRef wPoraka As String) As Boolean
        Dim i As Integer
        Dim MojCmd As New System.Data.SqlClient.SqlCommand
        Dim uspesno As Boolean

        uspesno = False

        Try
            ' With an empty array UBound is -1, so the loop does not run and the method returns
            ' True. If one row fails, the earlier rows stay pending in MojaTrans until the caller
            ' rolls back.
            For i = 0 To UBound(Stavki)
                With MojCmd
                    .Connection = cn
                    .Transaction = MojaTrans
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_ZacuvajStapotv"
                    ' The single command is reused for every row, so the parameters are cleared
                    ' before each row's five are added.
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", wSifOe))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", wSifDok))
                    .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", wBrojDok))

                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", Stavki(i).Sifra_Art))
                    .Parameters.Add(New SqlClient.SqlParameter("@Kolic", Stavki(i).Kolic))

                    .ExecuteNonQuery()
                End With
            Next
            uspesno = True
        Catch ex As Exception
            wPoraka = ex.Message
        End Try


        Return (uspesno)
    End Function
    ''' <summary>
    ''' Runs sp_IzmeniStatDokr outside any transaction, so it must not be called while cn has an
    ''' open transaction, or SqlClient throws and the message lands in wPoraka.
    ''' </summary>
    Public Shared Function SmeniStat(ByVal wSifOe As String, ByVal wSifDok As String, ByVal wBrojDok As String, ByRef wPoraka As String) As Boolean
        Dim MojCmd As New System.Data.SqlClient.SqlCommand
        Dim uspesno As Boolean

        uspesno = False

        Try
            With MojCmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_IzmeniStatDokr"
                .Parameters.Clear()

                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", wSifOe))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", wSifDok))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", wBrojDok))

                .ExecuteNonQuery()
            End With


            uspesno = True
        Catch ex As Exception
            wPoraka = ex.Message
        End Try

        Return (uspesno)

    End Function

End Class
