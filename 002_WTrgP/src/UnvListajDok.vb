' Asks the stored procedure sp_ListajDokr for another document relative to a starting one, passing
' a KonKade code and the start document's unit, type and number. The procedure returns the key of
' the found document in three output parameters, which are copied into wNajdenDok. The result
' counts as found only when the returned document number is positive. SQL or conversion failures
' are shown to the user and reported as False.
Imports System.Data.SqlClient
Imports System.Windows.Forms


Public Class UnvListajDok

    'Funkcija za dobivanje prv ili nareden dok
    Public Shared Function DajNavigDok(ByVal KonKade As String, ByVal wPocniOdDok As OeDokBroj, ByRef wNajdenDok As OeDokBroj) As Boolean
        Dim cmdNavigDok As New SqlCommand


        Dim Zapisano As Boolean = False
        'Kreiraj SQL Command
        Try
            With cmdNavigDok
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_ListajDokr"
                .Connection = cn

                .Parameters.Clear()

                'Dodadi parametri
                .Parameters.Add(New SqlParameter("@KonKade", KonKade))
                .Parameters.Add(New SqlParameter("@Sifra_Oe", wPocniOdDok.Sifra_OE))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", wPocniOdDok.Sifra_Dok))
                .Parameters.Add(New SqlParameter("@Broj_Dok", wPocniOdDok.Broj_dok))

                .Parameters.Add(New SqlParameter("@Sifra_Oe_Sleden", SqlDbType.Int))
                .Parameters("@Sifra_Oe_Sleden").Direction = ParameterDirection.Output

                .Parameters.Add(New SqlParameter("@Sifra_Dok_Sleden", SqlDbType.Int))
                .Parameters("@Sifra_Dok_Sleden").Direction = ParameterDirection.Output

                .Parameters.Add(New SqlParameter("@Broj_Dok_Sleden", SqlDbType.Int))
                .Parameters("@Broj_Dok_Sleden").Direction = ParameterDirection.Output

                .ExecuteNonQuery()

                ' These fields are written even when no document is found, so callers should rely
                ' on the return value, not on wNajdenDok, to tell whether a document was found.
                wNajdenDok.Sifra_OE = ObjVoInt(cmdNavigDok.Parameters("@Sifra_Oe_Sleden").Value)
                wNajdenDok.Sifra_Dok = ObjVoInt(cmdNavigDok.Parameters("@Sifra_Dok_Sleden").Value)

                wNajdenDok.Broj_dok = ObjVoInt(cmdNavigDok.Parameters("@Broj_Dok_Sleden").Value)
                ' Success means a positive document number; e.g. a returned 0 gives False.
                If wNajdenDok.Broj_dok > 0 Then Zapisano = True

            End With

            Return Zapisano

        Catch SQXcp As Exception

            'GREˆKA VO KOMUNIKACIJA SO SQL SERVER
            MessageBox.Show(SQXcp.GetBaseException.ToString & " " & SQXcp.Message)
            ' On any exception the error is shown and False is returned, and wNajdenDok is left as
            ' it was if the call failed before the outputs were copied.
            Return False
        End Try
    End Function



End Class
