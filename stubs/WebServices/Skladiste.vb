' The stand-in server's tables: what the program sends is kept here and read back from here. Each
' table is the file <name>.xml (DataTable XML with its schema) in the data folder beside the log
' (<log name>_podatoci). The central database's own tables (for example Komint, KatArt, Zalihi)
' are put there the same way before a run.
Imports System.IO

Friend Module Skladiste

    Friend Papka As String

    ''' <summary>The kept table (empty when there is none yet).</summary>
    Friend Function Tabela(ByVal Ime As String) As DataTable
        Dim Fajl As String = Path.Combine(Papka, Ime & ".xml")
        Dim T As New DataTable(Ime)
        If File.Exists(Fajl) Then T.ReadXml(Fajl)
        Return T
    End Function

    Friend Sub Zacuvaj(ByVal T As DataTable)
        T.WriteXml(Path.Combine(Papka, T.TableName & ".xml"), XmlWriteMode.WriteSchema)
    End Sub

    ''' <summary>
    ''' Adds the rows of Izvor to the kept table Ime. A row whose key columns match a kept row is
    ''' not added again. Returns, for each row of Izvor, whether it was already kept.
    ''' </summary>
    Friend Function Primi(ByVal Ime As String, ByVal Izvor As DataTable, ByVal ParamArray Kluc() As String) As List(Of Boolean)
        Return Stavi(Ime, Izvor, False, Kluc)
    End Function

    ''' <summary>As Primi, but a kept row with the same key takes the new values.</summary>
    Friend Function Zameni(ByVal Ime As String, ByVal Izvor As DataTable, ByVal ParamArray Kluc() As String) As List(Of Boolean)
        Return Stavi(Ime, Izvor, True, Kluc)
    End Function

    Private Function Stavi(ByVal Ime As String, ByVal Izvor As DataTable, ByVal Menuvaj As Boolean, ByVal Kluc() As String) As List(Of Boolean)
        Dim T As DataTable = Tabela(Ime)
        For Each C As DataColumn In Izvor.Columns
            If Not T.Columns.Contains(C.ColumnName) Then T.Columns.Add(C.ColumnName, C.DataType)
        Next
        Dim Veke As New List(Of Boolean)
        For Each R As DataRow In Izvor.Rows
            Dim N As DataRow = Najdi(T, R, Kluc)
            Veke.Add(N IsNot Nothing)
            If N Is Nothing OrElse Menuvaj Then
                If N Is Nothing Then N = T.NewRow() : T.Rows.Add(N)
                For Each C As DataColumn In Izvor.Columns
                    N(C.ColumnName) = R(C)
                Next
            End If
        Next
        Zacuvaj(T)
        Return Veke
    End Function

    ''' <summary>The kept row with the same key values as R (all of R's columns when no key is given).</summary>
    Friend Function Najdi(ByVal T As DataTable, ByVal R As DataRow, ByVal Kluc() As String) As DataRow
        Dim Koloni As New List(Of String)
        If Kluc.Length = 0 Then
            For Each C As DataColumn In R.Table.Columns
                Koloni.Add(C.ColumnName)
            Next
        Else
            Koloni.AddRange(Kluc)
        End If
        For Each K As DataRow In T.Rows
            Dim Isti As Boolean = True
            For Each Ime As String In Koloni
                If R.Table.Columns.Contains(Ime) AndAlso T.Columns.Contains(Ime) AndAlso _
                   Not String.Equals(Convert.ToString(K(Ime)).Trim, Convert.ToString(R(Ime)).Trim, StringComparison.OrdinalIgnoreCase) Then
                    Isti = False : Exit For
                End If
            Next
            If Isti Then Return K
        Next
        Return Nothing
    End Function

    ''' <summary>A DataSet with a copy of the kept table, only the rows Uslov lets through.</summary>
    Friend Function Dataset(ByVal Ime As String, Optional ByVal Uslov As Func(Of DataRow, Boolean) = Nothing) As DataSet
        Dim T As DataTable = Tabela(Ime)
        Dim Kopija As DataTable = T.Clone()
        For Each R As DataRow In T.Rows
            If Uslov Is Nothing OrElse Uslov(R) Then Kopija.ImportRow(R)
        Next
        Dim Ds As New DataSet
        Ds.Tables.Add(Kopija)
        Return Ds
    End Function

    ''' <summary>The value of a column, or "" when the row has no such column.</summary>
    Friend Function Pole(ByVal R As DataRow, ByVal Ime As String) As String
        If Not R.Table.Columns.Contains(Ime) Then Return ""
        Return Convert.ToString(R(Ime)).Trim
    End Function

    ''' <summary>An answer table with the given text columns.</summary>
    Friend Function Odgovor(ByVal ParamArray Koloni() As String) As DataTable
        Dim T As New DataTable("Rezultat")
        For Each K As String In Koloni
            T.Columns.Add(K, GetType(String))
        Next
        Return T
    End Function

End Module
