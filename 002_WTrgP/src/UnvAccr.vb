' Reads pairs of unit code and document code from the stored procedure SP_Daj_Razl_Accr and
' returns them as an array. An argument of "D" reads the Sifra_Oe/Sifra_Dok columns; any other
' value reads the _Acc columns. Rows where either trimmed value is empty are skipped. The first
' three kept pairs are also copied into the ByRef string pairs. On an error the message is shown,
' and the pairs gathered so far are still returned.
Option Strict Off
Option Explicit On 
Imports System.Data
Imports System.Data.SqlClient

Public Class UnvAccr

    ''' <summary>
    ''' One kept pair of trimmed codes, read from one result row.
    ''' </summary>
    Public Structure AccrKombinacii
        Dim Sifra_Dok As String
        Dim Sifra_Oe As String
    End Structure

    Public Shared Function DajAccrKombinacii(ByVal wDokIliAccr As String, ByRef wSifOe1 As String, ByRef wSifDok1 As String, ByRef wSifOe2 As String, ByRef wSifDok2 As String, ByRef wSifOe3 As String, ByRef wSifDok3 As String) As AccrKombinacii()

        Dim SifraDok As String
        Dim SifraOE As String

        Dim uspwFak As Boolean = False
        Dim cmd As New SqlCommand
        Dim lStrSQL As String = "SP_Daj_Razl_Accr"
        Dim rds As SqlDataReader = Nothing

        wSifOe1 = ""
        wSifOe2 = ""
        wSifOe3 = ""
        wSifDok1 = ""
        wSifDok2 = ""
        wSifDok3 = ""

        ' The count starts at -1, so JPStavki(-1) begins as an empty array. Each kept row raises
        ' the count and grows the array by one with ReDim Preserve.
        Dim BrojStavki As Integer = -1

        Dim JPStavki(BrojStavki) As AccrKombinacii
        Dim PrivStavka As AccrKombinacii

        Try
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = lStrSQL
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Dok_Ili_Accr", wDokIliAccr))
                rds = .ExecuteReader(CommandBehavior.Default)
                While rds.Read
                    ' Only "D" picks the document columns; "A" or any other value reads the
                    ' accrual columns.
                    If wDokIliAccr = "D" Then
                        SifraOE = rds("Sifra_Oe").ToString.Trim
                        SifraDok = rds("Sifra_Dok").ToString.Trim
                    Else '"A"
                        SifraOE = rds("Sifra_Oe_Acc").ToString.Trim
                        SifraDok = rds("Sifra_Dok_Acc").ToString.Trim
                    End If
                    ' A skipped row takes no slot, so slot numbers count kept rows only.
                    If SifraOE <> "" AndAlso SifraDok <> "" Then
                        PrivStavka.Sifra_Oe = SifraOE
                        PrivStavka.Sifra_Dok = SifraDok
                        BrojStavki = BrojStavki + 1
                        ReDim Preserve JPStavki(BrojStavki)
                        JPStavki(BrojStavki) = PrivStavka
                        ' With rows (1,10), (2,""), (3,30), (4,40), the kept pairs land at index
                        ' 0, 1 and 2. They fill the first, second and third ByRef pairs, and the
                        ' empty row is ignored. A fourth kept pair would go only into the array.
                        If BrojStavki = 0 Then
                            wSifOe1 = SifraOE
                            wSifDok1 = SifraDok
                        ElseIf BrojStavki = 1 Then
                            wSifOe2 = SifraOE
                            wSifDok2 = SifraDok
                        ElseIf BrojStavki = 2 Then
                            wSifOe3 = SifraOE
                            wSifDok3 = SifraDok
                        End If
                    End If
                End While
                rds.Close()
                uspwFak = True
            End With
        Catch ex As Exception
            uspwFak = False
            MessageBox.Show(ex.GetBaseException.ToString + " " + ex.Message)
            ' An error raised inside the loop skips the Close above, so the reader is closed here
            ' if it is still open.
            If Not rds Is Nothing AndAlso Not rds.IsClosed Then
                rds.Close()
            End If
        End Try

        ' The array is returned on failure too, holding whatever was read before the error.
        Return JPStavki

    End Function

End Class
