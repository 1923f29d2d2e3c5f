' Builds DataTables for report export and writes them into a new Excel workbook through COM
' automation. SrediTblZaKPI copies selected fields of a source table into a fixed 25-column KPI
' layout. SmestiVoTabelaSold pivots a long list of records, each with a column code, a pair of row
' codes and a value, into a wide table. In that table the first three rows repeat the column codes
' and each later row carries one row key. CreateExcelSold places each table of a DataSet on one
' sheet, two tables per band, and treats the first three rows and first five columns of a table as
' header area, adding count, percentage and average formulas there.
Option Strict Off
Option Explicit On 
Imports System.Runtime.InteropServices.Marshal
Imports System.Threading
Imports WTrgP.Zemjodelec
Imports WTrgP.Magacin
Imports WTrgP.Reporting

Namespace OfficeExcel

Partial Public Class ExcelGenerator

#Region "K P I   Excel"

    ''' <summary>
    ''' Returns a new table with one row per source row. Source fields go to fixed positions 0, 1,
    ''' 2, 5, 7, 9, 12, 14, 15, 21, 22 and 23, and the remaining cells get no value. The source
    ''' table must contain all twelve named fields, because a DataRow lookup by a missing column
    ''' name throws.
    ''' </summary>
    Public Function SrediTblZaKPI(ByVal dt As DataTable) As DataTable

        'KREIRANJE NA NOVA TABELA ZA EXCEL  
        Dim TblZaKPI As New DataTable("TabelaKPI")

        With TblZaKPI
            ' The column names carry trailing spaces because DataTable column names must be
            ' unique. The padding is what lets repeated labels such as "target", "tracking" and
            ' "index" coexist: "target   " and "target  " differ by one space.
            .Columns.Add("SRSif   ")
            .Columns.Add("SRIme    ")
            .Columns.Add("GPS           ", System.Type.GetType("System.Decimal"))
            .Columns.Add("GPR           ", System.Type.GetType("System.Decimal"))
            .Columns.Add("% of GPR  ", System.Type.GetType("System.Decimal"))
            .Columns.Add("NPS         ", System.Type.GetType("System.Decimal"))
            .Columns.Add("NPS tracking", System.Type.GetType("System.Decimal"))
            .Columns.Add("STT         ", System.Type.GetType("System.Decimal"))
            .Columns.Add("tracking      ", System.Type.GetType("System.Decimal"))
            .Columns.Add("total visits", System.Type.GetType("System.Int16"))
            .Columns.Add("tracking    ", System.Type.GetType("System.Int16"))
            .Columns.Add("visits/day ", System.Type.GetType("System.Decimal"))
            .Columns.Add("target   ", System.Type.GetType("System.Decimal"))
            .Columns.Add("index ", System.Type.GetType("System.Decimal"))
            .Columns.Add("Total No0", System.Type.GetType("System.Decimal"))
            .Columns.Add("target  ", System.Type.GetType("System.Decimal"))
            .Columns.Add("index", System.Type.GetType("System.Decimal"))
            .Columns.Add("kg/day           ", System.Type.GetType("System.Decimal"))
            .Columns.Add("kg/visit      ", System.Type.GetType("System.Decimal"))
            .Columns.Add("Average amount", System.Type.GetType("System.Decimal"))
            .Columns.Add("visit frequency", System.Type.GetType("System.Decimal"))
            .Columns.Add("SD           ", System.Type.GetType("System.Decimal"))
            .Columns.Add("Total debt", System.Type.GetType("System.Decimal"))
            .Columns.Add("overdue", System.Type.GetType("System.Decimal"))
            .Columns.Add("% 22/5       ", System.Type.GetType("System.Decimal"))

        End With

        'POLNENJE NA NOVA TABELA ZA EXPORT VO EXCEL  
        Dim i As Integer
        Dim newRow As Object()
        For i = 0 To dt.Rows.Count - 1
            ' Object(24) has 25 slots, indexes 0 to 24, one per column. Rows.Add maps slot n to
            ' column n.
            newRow = New Object(24) {}

            newRow(0) = dt.Rows(i)("Sifra_OE")
            newRow(1) = dt.Rows(i)("ImeOrg")
            newRow(2) = Konv.ObjVoDec(dt.Rows(i)("Vr_Krajna"))
            newRow(5) = Konv.ObjVoDec(dt.Rows(i)("Vr_SoRabat"))
            newRow(7) = Konv.ObjVoDec(dt.Rows(i)("KolicVoKg"))
            newRow(9) = Konv.ObjVoInt(dt.Rows(i)("Br_Fri"))
            newRow(12) = Konv.ObjVoInt(dt.Rows(i)("UspesniPoseti"))
            newRow(14) = Konv.ObjVoDec(dt.Rows(i)("Br_Komint"))
            newRow(15) = Konv.ObjVoInt(dt.Rows(i)("ProdMesta"))
            newRow(21) = Konv.ObjVoInt(dt.Rows(i)("Prodazba"))
            newRow(22) = Konv.ObjVoDec(dt.Rows(i)("Saldo"))
            newRow(23) = Konv.ObjVoDec(dt.Rows(i)("Dosp_Saldo"))

            ' Rows.Add converts each value to its column's type, and slots left as Nothing take
            ' the column's default value.
            TblZaKPI.Rows.Add(newRow)
        Next

        Return TblZaKPI

    End Function

#End Region

#Region " Sold D i s t r i b u t i o n "

    'Kreiranje i vo Ex
    Public Sub CreateExcelSold(ByRef PrvDataSet As DataSet, ByVal KojIzv As String, ByVal datum As Date, Optional ByVal lsStartCell As String = "A1")

        ' The name of the current culture is saved so it can be restored at the end, and Excel is
        ' driven under en-US until then. The restore runs in a Finally block, so it also happens when
        ' the export fails.
        Dim DecimalSeparatorSave As String = System.Threading.Thread.CurrentThread.CurrentCulture.ToString  'zacuvuvanje na aktivniot kulturen info 

        ' Comparing LCIDs means the thread culture is replaced only when it differs from en-US.
        If System.Threading.Thread.CurrentThread.CurrentCulture.LCID <> New System.Globalization.CultureInfo("en-US").LCID Then

            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        End If
        Try

        Dim mExcelApp As Excel.Application
        Dim mExcelWorkbook As Excel.Workbook
        Dim mExcelWorksheet As Excel.Worksheet

        ' Sets the sheet count before adding the workbook, because the setting applies to
        ' workbooks created after it, so the new workbook holds one sheet.
        mExcelApp = New Excel.Application

        mExcelApp.SheetsInNewWorkbook = 1
        mExcelWorkbook = mExcelApp.Workbooks.Add
        mExcelWorksheet = CType(mExcelWorkbook.Sheets(1), Excel.Worksheet)

        mExcelWorksheet.Name = "Sold Distribution report"

        Dim lsLetter As String = Right(lsStartCell, 1)
        ' Keeps the original start cell so that each new band can return to its column letter
        ' after lsStartCell has been rewritten.
        Dim lsStartLetter As String = lsStartCell
        ' Top row of the current band of two tables. It starts at 6, and each new band adds the
        ' previous table's row count plus 9.
        Dim liCurrRow As Integer = 6
        Dim liCurrColumn As Integer = 0
        Dim i As Integer
        Dim j As Integer
        Dim llRows As Integer 'broj na redishta vo poedinechnata tabela
        Dim llCols As Integer 'broj na koloni vo poedinechnata tabela
        Dim RngWithValues As Excel.Range
        Dim RowDodat As Integer, ColDodat As Integer

        ' RowDodat is the header row of the table being drawn and ColDodat is its left column.
        ' Both are first read back from lsStartCell, taking the row from its last character and
        ' the column from its first character, so a start cell of one letter and one digit is
        ' assumed.
        For i = 0 To PrvDataSet.Tables.Count - 1

            RowDodat = Konv.ObjVoInt(Right(lsStartCell, 1))
            ColDodat = ConvertToInteger(Left(lsStartCell, 1))

            ' Even-indexed tables get ArrSumNeKumul here and odd-indexed tables get ArrSumKumul
            ' below.
            lArrSummaryColumns = ArrSumNeKumul

            ' An even, non-zero table starts a new band under the previous pair, back at the start
            ' column. Example: if table 1 had 20 rows, table 2 starts at row 6 + 20 + 9 = 35.
            If (i Mod 2) = 0 AndAlso i <> 0 Then

                lArrSummaryColumns = ArrSumNeKumul

                liCurrRow = liCurrRow + (llRows + 9)

                lsStartCell = "" & Left(lsStartLetter, 1) & "" & liCurrRow & ""

                Try
                    RowDodat = liCurrRow
                    ColDodat = ConvertToInteger(Left(lsStartLetter, 1))
                Catch ex As Exception
                End Try

            ElseIf (i Mod 2) <> 0 AndAlso i <> 0 Then

                lArrSummaryColumns = ArrSumKumul

                ColDodat = ColDodat + llCols

                RowDodat = liCurrRow

                lsStartCell = "" & ConvertToAlpha(ColDodat) & "" & RowDodat & ""

            End If

            ' The sizes are read after the placement branch, so that branch still sees the
            ' previous table's row and column counts.
            llRows = PrvDataSet.Tables(i).Rows.Count
            llCols = PrvDataSet.Tables(i).Columns.Count

            For j = 0 To llCols - 1

                ' Each table column is written as one vertical range, with table row r landing on
                ' sheet row RowDodat + 1 + r. Row RowDodat is left free for the column names.
                ' Columns from index 5 on show one decimal.
                RngWithValues = mExcelWorksheet.Range(mExcelWorksheet.Cells(RowDodat + 1, ColDodat + j), mExcelWorksheet.Cells(RowDodat + llRows, ColDodat + j))
                RngWithValues.Value = CreateArray(PrvDataSet.Tables(i).Rows(0)(j), PrvDataSet.Tables(i), j)

                If j > 4 Then
                    RngWithValues.NumberFormat = "0.0"
                Else
                    RngWithValues.NumberFormat = "General"
                End If

            Next

            ' telo is 2 by llCols + 1, but only its first row is filled. The one-row target range
            ' takes only that row.
            Dim telo(1, llCols) As String

            For j = 0 To llCols - 1
                telo(0, j) = PrvDataSet.Tables(i).Columns(j).ColumnName.ToString
            Next
            RngWithValues = mExcelWorksheet.Range(lsStartCell, mExcelWorksheet.Cells(RowDodat, ColDodat + llCols - 1))

            ' A COM error while writing the name row is swallowed and drawing continues.
            Try
                RngWithValues.Value2 = telo
                RngWithValues.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium)
            Catch en As System.Runtime.InteropServices.COMException

            End Try

            ' Header text turns upward on the name row and the code row, from the count column
            ' (offset 4) to the last column.
            RngWithValues = mExcelWorksheet.Range(ConvertToAlpha(ColDodat + 4) & RowDodat, ConvertToAlpha(ColDodat + llCols - 1) & RowDodat + 1)
            RngWithValues.Orientation = Excel.XlOrientation.xlUpward

            ' These Clear calls wipe the values and formats of the first columns of rows RowDodat
            ' to RowDodat + 3, so the merged blocks built next start from empty cells.
            RngWithValues = mExcelWorksheet.Range(ConvertToAlpha(ColDodat) & RowDodat, ConvertToAlpha(ColDodat + 3) & RowDodat + 3)
            RngWithValues.Clear()

            RngWithValues = mExcelWorksheet.Range(ConvertToAlpha(ColDodat) & RowDodat + 1, ConvertToAlpha(ColDodat + 4) & RowDodat + 3)
            RngWithValues.Clear()

            RngWithValues = mExcelWorksheet.Range(ConvertToAlpha(ColDodat) & RowDodat, ConvertToAlpha(ColDodat + 3) & RowDodat)
            RngWithValues.Clear()
            RngWithValues.Merge()
            ' DatumOd and DatumDo are class fields. The text reads day.month - day.month.year,
            ' without zero padding.
            RngWithValues.Value = DatumOd.Day & "." & DatumOd.Month & " - " & DatumDo.Day & "." & DatumDo.Month & "." & DatumDo.Year
            RngWithValues.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            RngWithValues.VerticalAlignment = Excel.XlVAlign.xlVAlignCenter
            RngWithValues.Font.Bold = True
            RngWithValues.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium)

            RngWithValues = mExcelWorksheet.Range(ConvertToAlpha(ColDodat) & RowDodat + 1, ConvertToAlpha(ColDodat + 3) & RowDodat + 1)
            RngWithValues.Clear()
            RngWithValues.Merge()
            RngWithValues.Value = "GLOBE CODE"
            RngWithValues.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            RngWithValues.VerticalAlignment = Excel.XlVAlign.xlVAlignCenter
            RngWithValues.Font.Bold = True
            RngWithValues.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium)

            ' Merges an empty bold block over the first four columns of the two rows that hold
            ' formulas in the measure columns.
            RngWithValues = mExcelWorksheet.Range(ConvertToAlpha(ColDodat) & RowDodat + 2, ConvertToAlpha(ColDodat + 3) & RowDodat + 3)
            RngWithValues.Clear()
            RngWithValues.Merge()
            RngWithValues.Value = ""
            RngWithValues.Font.Bold = True
            RngWithValues.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium)

            RngWithValues = mExcelWorksheet.Range(ConvertToAlpha(ColDodat + 4) & RowDodat + 2, ConvertToAlpha(ColDodat + 4) & RowDodat + 3)
            RngWithValues.Clear()
            RngWithValues.Merge()
            ' Averages the count column over the data rows, that is, the per-row counts filled in
            ' below. With RowDodat 6 and llRows 23, the range is rows 10 to 29.
            RngWithValues.Formula = "=AVERAGE(" & ConvertToAlpha(ColDodat + 4) & RowDodat + 4 & ":" & ConvertToAlpha(ColDodat + 4) & RowDodat + llRows & ")"
            RngWithValues.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium)
            RngWithValues.Font.Bold = True

            ' The name row and the code row become bold, with medium borders and palette colour
            ' index 20.
            RngWithValues = mExcelWorksheet.Range(ConvertToAlpha(ColDodat) & RowDodat, ConvertToAlpha(ColDodat + llCols - 1) & RowDodat + 1)
            RngWithValues.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium)
            RngWithValues.Borders(Excel.XlBordersIndex.xlInsideVertical).Weight = Excel.XlBorderWeight.xlMedium
            RngWithValues.Borders(Excel.XlBordersIndex.xlInsideHorizontal).Weight = Excel.XlBorderWeight.xlMedium
            RngWithValues.Font.Bold = True
            RngWithValues.Interior.ColorIndex = 20

            ' These two rows are emptied in the measure columns and set to whole-number format.
            ' They then receive the column counts and percentages.
            RngWithValues = mExcelWorksheet.Range(ConvertToAlpha(ColDodat + 5) & RowDodat + 2, ConvertToAlpha(ColDodat + llCols - 1) & RowDodat + 3)
            RngWithValues.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium)
            RngWithValues.Borders(Excel.XlBordersIndex.xlInsideVertical).Weight = Excel.XlBorderWeight.xlThin
            RngWithValues.Borders(Excel.XlBordersIndex.xlInsideHorizontal).Weight = Excel.XlBorderWeight.xlThin
            RngWithValues.Value = ""
            RngWithValues.NumberFormat = "0"

            ' Data starts at RowDodat + 4 because table rows 0 to 2 occupy RowDodat + 1 to
            ' RowDodat + 3. The last data row is RowDodat + llRows.
            RngWithValues = mExcelWorksheet.Range(ConvertToAlpha(ColDodat) & RowDodat + 4, ConvertToAlpha(ColDodat + 4) & RowDodat + llRows)
            RngWithValues.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium)
            RngWithValues.Borders(Excel.XlBordersIndex.xlInsideVertical).Weight = Excel.XlBorderWeight.xlMedium
            RngWithValues.Borders(Excel.XlBordersIndex.xlInsideHorizontal).Weight = Excel.XlBorderWeight.xlMedium

            RngWithValues = mExcelWorksheet.Range(ConvertToAlpha(ColDodat + 5) & RowDodat + 4, ConvertToAlpha(ColDodat + llCols - 1) & RowDodat + llRows)
            RngWithValues.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium)
            RngWithValues.Borders(Excel.XlBordersIndex.xlInsideVertical).Weight = Excel.XlBorderWeight.xlThin
            RngWithValues.Borders(Excel.XlBordersIndex.xlInsideHorizontal).Weight = Excel.XlBorderWeight.xlThin

            RngWithValues = mExcelWorksheet.Range(ConvertToAlpha(ColDodat) & RowDodat + 4, ConvertToAlpha(ColDodat + 3) & RowDodat + llRows)
            RngWithValues.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium)
            RngWithValues.Borders(Excel.XlBordersIndex.xlInsideVertical).Weight = Excel.XlBorderWeight.xlThin
            RngWithValues.Borders(Excel.XlBordersIndex.xlInsideHorizontal).Weight = Excel.XlBorderWeight.xlThin
            RngWithValues.Interior.ColorIndex = 20

            ' A formula set on a multi-cell range is entered with relative references, so Excel
            ' shifts the row for each cell. With RowDodat 6, the cell on row 11 counts row 11.
            ' Each row's count cell therefore holds how many measure columns have a number in that
            ' row.
            RngWithValues = mExcelWorksheet.Range(ConvertToAlpha(ColDodat + 4) & RowDodat + 4, ConvertToAlpha(ColDodat + 4) & RowDodat + llRows)
            RngWithValues.Formula = "=COUNT(" & ConvertToAlpha(ColDodat + 5) & RowDodat + 4 & ":" & ConvertToAlpha(ColDodat + llCols - 1) & RowDodat + 4 & ")"
            RngWithValues = mExcelWorksheet.Range(ConvertToAlpha(ColDodat + 5) & RowDodat + 2, ConvertToAlpha(ColDodat + llCols - 1) & RowDodat + 2)
            ' The same relative shift applies across columns. Each measure column's cell counts
            ' the numbers down its own data rows.
            RngWithValues.Formula = "=COUNT(" & ConvertToAlpha(ColDodat + 5) & RowDodat + 4 & ":" & ConvertToAlpha(ColDodat + 5) & RowDodat + llRows & ")"

            ' llRows - 3 leaves out the three header rows of the table, so a table of 13 rows
            ' divides by 10.
            RngWithValues = mExcelWorksheet.Range(ConvertToAlpha(ColDodat + 5) & RowDodat + 3, ConvertToAlpha(ColDodat + llCols - 1) & RowDodat + 3)
            ' Per column the count is divided by the number of data rows and multiplied by 100,
            ' so a count of 7 out of 10 rows shows 70.
            RngWithValues.Formula = "=" & ConvertToAlpha(ColDodat + 5) & RowDodat + 2 & "/" & (llRows - 3) & "*100"

            ' The code row shows whole numbers from offset 2 on.
            RngWithValues = mExcelWorksheet.Range(ConvertToAlpha(ColDodat + 2) & RowDodat + 1, ConvertToAlpha(ColDodat + llCols - 1) & RowDodat + 1)
            RngWithValues.NumberFormat = "0"

            ' The title sits three rows above the name row and spans the table's full width, so
            ' RowDodat must be at least 4 for this range to exist.
            RngWithValues = mExcelWorksheet.Range(ConvertToAlpha(ColDodat) & RowDodat - 3, ConvertToAlpha(ColDodat + llCols - 1) & RowDodat - 3)
            RngWithValues.Clear()
            RngWithValues.Merge()
            RngWithValues.Value = "Sold Distribution Report"
            RngWithValues.Font.Bold = True
            RngWithValues.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            RngWithValues.VerticalAlignment = Excel.XlVAlign.xlVAlignCenter

            ' This label goes one row above the name row, over the first four columns. Its text is
            ' chosen from PoSto, and any value other than "K", "V", "P" or "L" gets the last
            ' label.
            RngWithValues = mExcelWorksheet.Range(ConvertToAlpha(ColDodat) & RowDodat - 1, ConvertToAlpha(ColDodat + 3) & RowDodat - 1)
            RngWithValues.Clear()
            RngWithValues.Merge()
            RngWithValues.Font.Bold = True

            'DOPOLNITELEN OPIS
            If PoSto = "K" Then
                RngWithValues.Value = "Kolicina"
            ElseIf PoSto = "V" Then
                RngWithValues.Value = "Vrednost so DDV"
            ElseIf PoSto = "P" Then
                RngWithValues.Value = "Pakuvanja"
            ElseIf PoSto = "L" Then
                RngWithValues.Value = "Litri"
            Else
                RngWithValues.Value = "Tezina"
            End If

            ' Set inside the loop, so Excel appears once the first table is drawn and stays
            ' visible. If the DataSet has no tables, Excel stays hidden.
            mExcelApp.Visible = True

        Next

        ' Only the reference is dropped. Excel is not quit, so the workbook stays open for the
        ' user.
        mExcelApp = Nothing

        Finally
        ' Restores the culture by its saved name, including when the export throws.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo(DecimalSeparatorSave) 'vrakjanje na kulturen info
        End Try

    End Sub


    ''' <summary>
    ''' Returns a table named ImeTabela. It has five fixed columns and then one column per distinct
    ''' Sifra_Kolona, in first-seen order. Three header rows come first, then one row per distinct
    ''' pair of Sifra_Red and Sifra_Red_2. Cells hold TekPromet wherever a source row matches both
    ''' the column code and the row pair.
    ''' </summary>
    Public Function SmestiVoTabelaSold(ByVal NeSredenaTbl As DataTable, ByVal SigraKolOdTbl As String, ByVal SifraRedOdTbl As String, ByVal ImeKolVrednosti As String, ByVal ImeTabela As String, ByVal DaliKumul As Boolean) As DataTable

        Dim ArrKolItems As ArrayList
        Dim ArrKolNames As ArrayList

        Dim ArrRowItems_n As ArrayList 'od vistinskata tabela ja zema sifrata
        Dim ArrRowNames_n As ArrayList 'od vistinskata tabela ja zema imeto
        Dim ArrRowItems_2 As ArrayList 'ja 2-ta
        Dim ArrRowNames_2 As ArrayList
        Dim ArrRowItems_all As ArrayList 'ja objedinetata

        ' Both hashtables serve only as sets of keys that have been seen, because Add throws on a
        ' key that is already present.
        Dim HshKolMatrix As Hashtable
        Dim HshRedMatrix As Hashtable

        Dim dt As New DataTable(ImeTabela)
        Dim dr As DataRow

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim l As Integer

        Dim ImeKolona As String
        Dim ImeKolonaRed As String
        Dim SifraRed As String
        Dim SifraRedTbl As String

        HshKolMatrix = New Hashtable
        HshRedMatrix = New Hashtable

        l = 0
        i = 0
        k = 0
        j = 0

        ArrKolItems = New ArrayList
        ArrKolNames = New ArrayList

        ArrRowItems_n = New ArrayList
        ArrRowNames_n = New ArrayList

        ArrRowItems_2 = New ArrayList
        ArrRowNames_2 = New ArrayList

        ArrRowItems_all = New ArrayList

        HshKolMatrix.Clear()

        'PRVA KOLONA VO TABELA
        ArrKolItems.Add("Sifra_Kolona")
        ArrKolNames.Add("Sifra_Kolona")

        ArrKolItems.Add("Ime_Kolona")
        ArrKolNames.Add("Ime_Kolona")

        'VTORA KOLONA VO TABELA
        ArrKolItems.Add("Sifra_Kolona2")
        ArrKolNames.Add("Sifra_Kolona2")

        ArrKolItems.Add("Ime_Kolona2")
        ArrKolNames.Add("Ime_Kolona2")

        'PRVA MERKA
        ArrKolItems.Add("Sold Distribution")
        ArrKolNames.Add("Sold Distribution")

        For Each dr In NeSredenaTbl.Rows
            Try
                ' Add throws on a repeated code before either list is touched. Duplicates are
                ' therefore skipped, and ArrKolItems and ArrKolNames stay aligned index by index.
                HshKolMatrix.Add(dr("Sifra_Kolona"), "")
                ArrKolItems.Add(dr("Sifra_Kolona")) 'ID ili sifra_Kolona
                ArrKolNames.Add(dr("Ime_Kolona")) 'Opis
            Catch ex As Exception
            End Try
        Next

        For Each drr As DataRow In NeSredenaTbl.Rows
            Try

                ' The NullChar separator keeps pairs such as ("1", "23") and ("12", "3") from
                ' producing the same key. Only new pairs reach the list adds, so all row lists
                ' stay index-aligned with ArrRowItems_all.
                HshRedMatrix.Add(drr("Sifra_Red").ToString + ControlChars.NullChar + drr("Sifra_Red_2").ToString, "") 'spojuvanje na dvete sifri za vo hashtable
                ArrRowItems_all.Add(drr("Sifra_Red").ToString + ControlChars.NullChar + drr("Sifra_Red_2").ToString) 'spojuvanje na dvete sifri za vo hashtable

                ArrRowItems_n.Add(drr("Sifra_Red"))
                ArrRowNames_n.Add(drr("Ime_Red"))

                ArrRowItems_2.Add(drr("Sifra_Red_2"))
                ArrRowNames_2.Add(drr("Ime_Red_2"))

            Catch ex As Exception
            End Try
        Next

        ' Example: codes 10 and 11 both named "X" give columns "X" and "X (11)". Columns are added
        ' without a type, so they hold strings and TekPromet is stored as text.
        For i = 0 To ArrKolNames.Count - 1
            ' Columns are named by Ime_Kolona. A name already taken by another column gets its
            ' code appended.
            If dt.Columns.Contains(Konv.ObjVoStr(ArrKolNames(i))) Then
                dt.Columns.Add(Konv.ObjVoStr(ArrKolNames(i)) & " (" & Konv.ObjVoStr(ArrKolItems(i)) & ")")
            Else
                dt.Columns.Add(Konv.ObjVoStr(ArrKolNames(i)))
            End If

        Next
        ' The three identical header rows hold the column codes, and the fixed columns hold their
        ' own names. CreateExcelSold writes table rows 0 to 2 under its name row and replaces the
        ' second and third with count and percentage formulas in the measure columns.
        dt.Rows.Add(ArrKolItems.ToArray)
        dt.Rows.Add(ArrKolItems.ToArray)
        dt.Rows.Add(ArrKolItems.ToArray)

        'DODAVANJE NA KOLONITE
        For k = 0 To ArrRowItems_n.Count - 1
            ' Data row k lands at index k + 3. Only its four code and name cells are filled here,
            ' and the loop below fills the rest.
            dt.Rows.Add(ArrRowItems_n(k), ArrRowNames_n(k), ArrRowItems_2(k), ArrRowNames_2(k))
        Next

        ' Starting at 5 skips the fixed columns, so "Sold Distribution" stays empty here. For
        ' every cell the whole source table is scanned, so the cost is columns × row keys × source
        ' rows. When several source rows match one cell, the last match's value remains.
        For i = 5 To ArrKolItems.Count - 1
            For k = 0 To ArrRowItems_n.Count - 1
                For Each drr As DataRow In NeSredenaTbl.Rows
                    ImeKolona = Konv.ObjVoStr(ArrKolNames(i))
                    ImeKolonaRed = Konv.ObjVoStr(drr("Ime_Kolona"))
                    SifraRed = Konv.ObjVoStr(ArrRowItems_n(k))
                    SifraRedTbl = Konv.ObjVoStr(drr("Sifra_Red"))
                    ' Cells are matched on the column code and on the joined row key.
                    If (Konv.ObjVoStr(ArrKolItems(i)) = Konv.ObjVoStr(drr("Sifra_Kolona"))) _
                    AndAlso (Konv.ObjVoStr(ArrRowItems_all(k)) = Konv.ObjVoStr(drr("Sifra_Red").ToString + ControlChars.NullChar + drr("Sifra_Red_2").ToString)) Then

                        ' The offset of 3 skips the header rows.
                        dt.Rows(k + 3).Item(i) = drr("TekPromet")

                    End If
                Next
            Next
        Next

        Return dt

    End Function

#End Region

End Class

End Namespace
