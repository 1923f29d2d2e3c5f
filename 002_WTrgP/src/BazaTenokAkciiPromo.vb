''' <summary>
''' Reads promotional-set data for an article code and document date through two stored procedures
''' on cn. Set_Dali_E asks sp_AkcPromoSet_DaliE for two one-character output flags and turns each
''' into a Boolean. Set_Podigni streams sp_AkcPromoSet_Podigni rows into an array of
''' AkciiPromoStavki. Both put their results in ByRef arguments and report success through their
''' return value. Any exception is shown in a message box and is not raised.
''' </summary>
Public Class BazaTenokAkciiPromo
    Shared Function Set_Dali_E(ByVal wSifArt As String, ByVal wDatum As Date, ByRef wSetE As Boolean, ByRef wAktivenE As Boolean) As Boolean
        Dim cmdKom As New SqlClient.SqlCommand
        Set_Dali_E = False
        Try
            With cmdKom
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_AkcPromoSet_DaliE"
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Paket", wSifArt))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok", wDatum))
                ' The output flags are Char(1). After execution, a trimmed value of "D" sets the
                ' matching ByRef Boolean to True, and any other value sets it to False.
                .Parameters.Add(New SqlClient.SqlParameter("@SetE", SqlDbType.Char, 1))
                .Parameters("@SetE").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@AktivenE", SqlDbType.Char, 1))
                .Parameters("@AktivenE").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                If ObjVoStr(.Parameters("@SetE").Value).Trim = "D" Then wSetE = True Else wSetE = False
                If ObjVoStr(.Parameters("@AktivenE").Value).Trim = "D" Then wAktivenE = True Else wAktivenE = False
            End With
            Set_Dali_E = True
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function
    Shared Function Set_Podigni(ByVal wSifArt As String, ByVal wDatum As Date, ByRef acAkciiPromoSta() As AkciiPromoStavki) As Boolean
        Dim cmdKom As New SqlClient.SqlCommand
        Dim sqlread As SqlClient.SqlDataReader
        Dim iBroj As Integer
        Set_Podigni = False
        Try
            With cmdKom
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_AkcPromoSet_Podigni"
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Paket", wSifArt))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok", wDatum))
                sqlread = .ExecuteReader
            End With
            ' Starting at -1 empties the array before the first row. A query with no rows
            ' therefore returns True with a zero-length array, not the caller's old contents.
            iBroj = -1
            ReDim acAkciiPromoSta(iBroj)
            Dim zi As Integer
            While sqlread.Read
                iBroj = iBroj + 1
                ' Each row grows the array by one element and keeps the earlier rows, so three
                ' rows end with indices 0 to 2.
                ReDim Preserve acAkciiPromoSta(iBroj)
                zi = iBroj
                acAkciiPromoSta(zi).Sifra_Art_Osn = ObjVoStr(sqlread!Sifra_Art_Osnoven).Trim
                acAkciiPromoSta(zi).Rabat = ObjVoDec(sqlread!Rabat)
                acAkciiPromoSta(zi).Kolicina = ObjVoDec(sqlread!Kolicina)
                acAkciiPromoSta(zi).Cena = ObjVoDec(sqlread!Cena)
            End While
            sqlread.Close()
            Set_Podigni = True
        Catch ex As Exception
            Try
                sqlread.Close()
            Catch
            End Try
            MsgBox(ex.Message)
        End Try
    End Function
End Class
