' Keeps a local XML file of rows keyed by Sifra_Mest and merges fresh query results into it.
' ZemiProdMesta fills a DataSet from the caller's command and saves it to the temp file. If the
' permanent file is missing, it first seeds that file from the result's schema. It then drops
' every stored row whose Sifra_Mest appears in the new result, appends the temp rows and writes
' everything back. DajProdMesta and KolkuProdMesta read the permanent file, giving Nothing or 0
' when it cannot be read. BrisiProdMesta deletes the file.
Imports System.Data.OleDb
Imports System.Data
Imports System.Math
Imports System.Web.Services
Imports System.Windows.Forms

Public Class SrvEtikProd

    Private Shared wImeTrajna As String = "c:\izvestai\etikprod.xml"
    Private Shared wImeTemp As String = "c:\izvestai\tempprod.xml"

    ''' <summary>
    ''' File.Delete does not throw when the file is simply absent, so this still returns True in
    ''' that case.
    ''' </summary>
    Public Shared Function BrisiProdMesta() As Boolean
        Try
            IO.File.Delete(wImeTrajna)
            Return True
        Catch
        End Try
        Return False
    End Function


    Public Shared Function DajProdMesta() As DataTable
        Dim wSetEtik As DataSet
        Dim wTabEtik As DataTable = Nothing
        Try
            wSetEtik = New DataSet
            wSetEtik.ReadXml(wImeTrajna)
            ' Only the first table in the file is returned.
            wTabEtik = wSetEtik.Tables(0)
        Catch

        End Try
        Return (wTabEtik)
    End Function

    Public Shared Function KolkuProdMesta() As Integer
        Dim wSetEtik As DataSet
        Dim wTabEtik As DataTable = Nothing
        Dim wKolkuVoTab As Integer = 0
        Try
            wSetEtik = New DataSet
            wSetEtik.ReadXml(wImeTrajna)
            wTabEtik = wSetEtik.Tables(0)
            wKolkuVoTab = wTabEtik.Rows.Count
        Catch

        End Try
        Return (wKolkuVoTab)
    End Function

    Public Shared Sub ZemiProdMesta(ByVal cmdOvde As SqlClient.SqlCommand, ByRef wKolkuEtik As Integer)
        Dim adp As New SqlClient.SqlDataAdapter
        Dim dsZdrav As New DataSet
        Dim dsEtik As New DataSet
        Dim i As Integer
        Dim n As Integer
        Dim wSifMestDB As String
        Dim drselected() As DataRow
        Dim drnext As DataRow
        Dim wTabEtik As DataTable



        Dim wTabEtikTemp As DataTable = Nothing
        Try
            ' A missing or unreadable permanent file leaves wTabEtikTemp as Nothing, which selects
            ' the seeding branch below.
            dsEtik.ReadXml(wImeTrajna)
            wTabEtikTemp = dsEtik.Tables(0)
        Catch ex As Exception

        End Try
        adp.SelectCommand = cmdOvde
        adp.Fill(dsZdrav)
        ' The temp copy is written before the merge because it is read back into dsEtik after the
        ' old rows are removed.
        dsZdrav.WriteXml(wImeTemp)

        If wTabEtikTemp Is Nothing Then 'ne postoi etiketata na ova mesto
            ' 1. da se napravi shema za mesto
            dsZdrav.WriteXmlSchema(wImeTrajna)

            ' 2. da se otvori mestoXML
            dsEtik.ReadXml(wImeTrajna)
            wTabEtikTemp = dsEtik.Tables(0)
        End If

        wTabEtik = dsZdrav.Tables(0)
        n = wTabEtik.Rows.Count
        For i = 0 To n - 1
            wSifMestDB = wTabEtik.Rows(i).Item("Sifra_Mest").ToString
            ' The filter is built by appending the raw value. For example, a query row with
            ' Sifra_Mest 5 marks every stored row with Sifra_Mest = 5 as deleted, so stored
            ' entries for that key are replaced rather than duplicated.
            drselected = wTabEtikTemp.Select("Sifra_Mest = " & wSifMestDB)
            If Not drselected Is Nothing Then
                For Each drnext In drselected
                    drnext.Delete()
                Next
            End If
        Next
        ' AcceptChanges removes the rows marked as deleted before new rows are appended.
        dsEtik.AcceptChanges()

        ' ReadXml into the existing DataSet appends rows. For example, stored keys 1 and 2 merged
        ' with a query returning keys 2 and 3 leave the old key 1 rows plus the new rows for keys
        ' 2 and 3, and wKolkuEtik counts them all.
        dsEtik.ReadXml(wImeTemp)
        dsEtik.WriteXml(wImeTrajna)
        wKolkuEtik = dsEtik.Tables(0).Rows.Count
    End Sub


End Class
