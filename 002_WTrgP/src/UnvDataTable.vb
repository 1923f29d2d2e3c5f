''' <summary>
''' Helpers that copy, pad, total and de-duplicate DataTable contents held in a DataSet, addressing
''' tables and columns by name. The copy routines add their result back to the same DataSet. The
''' padding routines add blank rows and then accept changes. SelectDistinct sorts the source rows
''' and keeps one row per distinct combination of the given columns, using three private helpers
''' that share a last-values array.
''' </summary>
Public Class UnvDataTable
    Public Shared Sub KopirajTabela(ByVal PostIme As String, ByVal NovoIme As String, ByRef dsGl As DataSet)

        ' This table is replaced on the next line by a copy that keeps the schema and rows of
        ' PostIme.
        Dim d1 As New DataTable(NovoIme)

        d1 = dsGl.Tables(PostIme).Copy  'Kopiraj tabela
        d1.TableName = NovoIme
        ' Tables.Add throws if dsGl already holds a table named NovoIme, so the name must be new.
        dsGl.Tables.Add(d1)
    End Sub 'KopirajTabela
    Public Shared Function KopirajRedovi(ByVal PostIme1 As String, _
    ByVal PostIme2 As String, ByVal NovoIme As String, ByRef dsGl As DataSet) As DataTable
        'Kopiraj ja Tabelata PostIme2 vo kopija od Tabela PostIme1 i dodaj ja kako NovoIme
        Dim d1 As DataTable 'Vo nea ke vlezat kopii na redovite od Tabela PostIme2
        Dim DRvo, DRod As DataRow
        ' d1 starts with all rows of PostIme1, and the rows of PostIme2 are appended after them.
        d1 = dsGl.Tables(PostIme1).Copy  'Kopiraj tabela
        d1.TableName = NovoIme

        Dim d2 As DataTable
        d2 = dsGl.Tables(PostIme2).Copy
        For Each DRod In d2.Rows
            DRvo = d1.NewRow  'ja vzema postavenata shema 
            ' Copying goes by the column names of d2, so every column of PostIme2 must exist in
            ' PostIme1 or the indexer throws. Columns found only in PostIme1 keep the new row's
            ' defaults.
            KopirajRed(DRod, DRvo, d2)
            d1.Rows.Add(DRvo)
        Next
        dsGl.Tables.Add(d1)
        Return d1
    End Function
    Public Shared Function KopirajRed(ByVal OdRed As DataRow, ByVal VoRed As DataRow, _
        ByVal OdTabela As DataTable) As DataRow

        For Each col As DataColumn In OdTabela.Columns
            VoRed(col.ColumnName) = OdRed(col.ColumnName)

        Next
        ' Returns the same row object that was passed in; it is not added to any table here.
        Return VoRed
    End Function
    'Sekakvi pomosni rutini vo Datatable
    Public Shared Function VratiSuma(ByVal ImeTabela As String, ByVal ImePole As String _
    , ByVal ImePole2 As String, ByRef dsGl As DataSet) As Decimal()
        'Vrakja zbir na dve koloni

        Dim Suma As Decimal = 0, Suma2 As Decimal = 0
        Dim DR As DataRow
        Dim DT As DataTable
        DT = dsGl.Tables(ImeTabela)
        For Each DR In DT.Rows
            Suma = Suma + Konv.ObjVoDec(DR(ImePole))
            Suma2 = Suma2 + Konv.ObjVoDec(DR(ImePole2))
        Next
        ' Index 0 holds the total of ImePole and index 1 the total of ImePole2. An empty table
        ' gives 0 and 0.
        Dim sRet(1) As Decimal
        sRet(0) = Suma
        sRet(1) = Suma2
        Return sRet
    End Function

    Public Shared Function DodajRedovi(ByRef dsGl As DataSet, _
    ByVal ImeTabela As String, ByVal BrRedovi As Integer, ByVal ImeKolona As String, ByVal VrednKolona As Object) As DataTable
        'Dodadi BrRedovi na DataSet DsGl vo Tabela ImeTabela
        Dim k As Integer
        ' A BrRedovi below 1 adds nothing and returns the table as it is, without AcceptChanges.
        If BrRedovi >= 1 Then
            For k = 1 To BrRedovi
                Dim DR As DataRow
                DR = dsGl.Tables(ImeTabela).NewRow
                For Each col As DataColumn In dsGl.Tables(ImeTabela).Columns
                    If ImeKolona <> "" AndAlso col.ColumnName = ImeKolona Then
                        DR(col) = VrednKolona
                    Else
                        ' Every other column is set to DBNull, so a column that disallows nulls
                        ' makes this throw.
                        DR(col) = DBNull.Value
                    End If
                Next
                dsGl.Tables(ImeTabela).Rows.Add(DR)
            Next k
            ' AcceptChanges marks the padding rows, and any other pending edits in the table, as
            ' unchanged. A later adapter update therefore would not insert them.
            dsGl.Tables(ImeTabela).AcceptChanges()
        End If
        Return dsGl.Tables(ImeTabela)
    End Function
    Public Shared Function DodajRedoviMod(ByRef dsGl As DataSet, _
    ByVal ImeTabela As String, ByVal BrRedovi As Integer, ByVal ModRedovi As Integer, _
    ByVal ImeKolona As String, ByVal VrednKolona As Object) As DataTable
        'Dodadi BrRedovi na DataSet DsGl vo Tabela ImeTabela
        If BrRedovi >= 1 OrElse ModRedovi >= 1 Then
            Dim BrTekustRed As Integer = dsGl.Tables(ImeTabela).Rows.Count
            ' A positive ModRedovi overrides BrRedovi and pads the row count up to a multiple of
            ' ModRedovi, never below one full ModRedovi. With ModRedovi 10: 0 rows gets 10, 3 gets
            ' 7, 23 gets 7 to reach 30, and 20 gets none.
            If ModRedovi > 0 Then
                If BrTekustRed <= ModRedovi Then
                    BrRedovi = ModRedovi - BrTekustRed
                Else
                    Dim Ostanati As Integer = BrTekustRed Mod ModRedovi
                    If Ostanati > 0 Then
                        BrRedovi = ModRedovi - Ostanati
                    Else
                        BrRedovi = 0
                    End If
                End If
            End If
            Dim k As Integer
            For k = 1 To BrRedovi
                Dim DR As DataRow
                DR = dsGl.Tables(ImeTabela).NewRow
                For Each col As DataColumn In dsGl.Tables(ImeTabela).Columns
                    If col.ColumnName = ImeKolona Then
                        DR(col) = VrednKolona
                    Else
                        DR(col) = DBNull.Value
                    End If
                Next
                dsGl.Tables(ImeTabela).Rows.Add(DR)
            Next
            dsGl.Tables(ImeTabela).AcceptChanges()
        End If
        Return dsGl.Tables(ImeTabela)
    End Function


    Public Shared Function SelectDistinct(ByVal SourceTable As DataTable, _
    ByVal ParamArray acKoloniIminja() As String) As DataTable
        If acKoloniIminja Is Nothing OrElse acKoloniIminja.Length = 0 _
           Then Throw New ArgumentNullException("Nema niedno ime na kolona")

        ' Holds the values of the last kept row. Every slot starts as Nothing, so the first sorted
        ' row is always kept.
        Dim lastValues(acKoloniIminja.Length - 1) As Object
        Dim newTable As New DataTable

        '// Add Columns to DataTable
        For Each kolona As String In acKoloniIminja
            ' Each new column takes the name and DataType of the source column, which must exist.
            newTable.Columns.Add(kolona, SourceTable.Columns(kolona).DataType)
        Next

        '// Get All Rows Sorted by Argument Fields
        For Each Row As DataRow In SourceTable.Select("", _
            String.Join(", ", acKoloniIminja))

            '// Determine Duplicates
            If Not fieldValuesAreEqual(lastValues, Row, acKoloniIminja) Then
                ' Rows arrive sorted by the chosen columns, so equal combinations are adjacent and
                ' comparing with the previous kept row is enough. For example, (A,1),(B,2),(A,1)
                ' sorts to (A,1),(A,1),(B,2) and yields two rows.
                newTable.Rows.Add(createRowClone(Row, _
                    newTable.NewRow, acKoloniIminja))

                setLastValues(lastValues, Row, acKoloniIminja)
            End If
        Next

        Return newTable
    End Function
    '//-----------------------------------------------------------
    Private Shared Function fieldValuesAreEqual(ByVal lastValues() As Object, _
    ByVal currentRow As DataRow, ByVal acKoloniIminja() As String) As Boolean
        '// Initialize Variables
        fieldValuesAreEqual = True

        '// Loop through Predefined 'key' fields. If the values are different then return accordingly
        For i As Integer = 0 To acKoloniIminja.Length - 1

            ' A Nothing slot means no row has been kept yet and counts as different. Values are
            ' compared with Object.Equals, and DBNull equals DBNull, so null combinations collapse
            ' as well.
            If lastValues(i) Is Nothing OrElse Not lastValues(i).Equals(currentRow(acKoloniIminja(i))) Then

                fieldValuesAreEqual = False

                Exit For

            End If

        Next i

    End Function
    '//-----------------------------------------------------------
    Private Shared Function createRowClone(ByVal sourceRow As DataRow, _
    ByVal newRow As DataRow, ByVal acKoloniIminja() As String) As DataRow

        For Each s As String In acKoloniIminja
            ' Only the listed columns are copied. The row is returned unattached and is added by
            ' the caller.
            newRow(s) = sourceRow(s)
        Next
        Return newRow

    End Function
    '//-----------------------------------------------------------
    Private Shared Sub setLastValues(ByVal lastValues() As Object, _
        ByVal sourceRow As DataRow, ByVal acKoloniIminja() As String)

        For i As Integer = 0 To acKoloniIminja.Length - 1

            ' The array is passed ByVal, but that passes the array reference, so these writes
            ' update the caller's lastValues.
            lastValues(i) = sourceRow(acKoloniIminja(i))

        Next i
    End Sub
    ' DataTable funkcii 
    '******************************************************************************************
    Public Shared Function DodajKolona_Dec(ByVal wTabelata As DataTable, ByVal wImeKolona As String) As Boolean
        ' Cel: Dodava nova kolona od tip Decimal vo beleziste
        Try
            ' Returns True on success. Any exception, such as a duplicate column name, is
            ' swallowed, and the function then returns the default False.
            wTabelata.Columns.Add(wImeKolona, Type.GetType("System.Decimal"))
            Return True
        Catch ex As Exception

        End Try
        Exit Function
    End Function

End Class
