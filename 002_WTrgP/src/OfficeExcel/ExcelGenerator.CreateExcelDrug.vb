' Builds a KPI summary worksheet in a new Excel instance, using COM interop, from every table of a
' DataSet. Tables are laid out in bands of two. Each even-indexed table starts a band in the start
' cell's column, and the following odd-indexed table sits directly to its right. Each new band
' starts below the taller table of the band before it. For every table the method writes the data
' column by column, then the column names, group headings above them, the two working-day inputs,
' per-row formulas, and total, average and tracking rows beneath the data. Heading, formula and
' format positions are fixed offsets 0 to 24 from the table's first column. The thread culture is
' switched to en-US while Excel is driven and rebuilt in a Finally block.
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports CrystalDecisions.Shared

Namespace OfficeExcel
    Partial Public Class ExcelGenerator

        ''' <summary>
        ''' Writes the whole report on the calling thread and leaves Excel open for the user; it
        ''' returns nothing and saves nothing. lsStartCell names the column-name header cell of the
        ''' first table. Only its first character is read as the column and only its last as the
        ''' row, so it must be one letter and one digit. Its row must be at least 7, because labels
        ''' are written up to six rows above it. RabDena and PomRabDena are stored in cells that
        ''' every projection formula reads, so a PomRabDena of 0 makes those formulas show Excel's
        ''' division error.
        ''' </summary>
        Public Sub CreateExcelDrug(ByRef PrvDataSet As DataSet, ByVal datum As DateTime, _
            ByVal RabDena As Integer, ByVal PomRabDena As Integer, Optional ByVal lsStartCell As String = "A7")
            Dim lsEndRow As String
            Dim lsChar As String
            ' xlsRange is reused for every range the method touches, so each step sets it again
            ' before use and no step may rely on the range left by an earlier one.
            Dim xlsApp As Excel.Application
            Dim xlsWB As Excel.Workbook
            Dim xlsWS As Excel.Worksheet
            Dim xlsRange As Excel.Range
            ' Header row of the current band. It starts at the start cell's row and grows once per
            ' new band.
            Dim lEndRow As Integer
            ' Row count of the band's first (even-indexed) table. It is kept so it can be compared
            ' with the second table's count when the next band's header row is computed.
            Dim lBandRad As Integer

            ' The thread runs under en-US while Excel is driven. lCur keeps the original name so
            ' it can be rebuilt at the end. The restore runs in a Finally block, so it also
            ' happens when the Excel work fails.
            Dim lCur As String = System.Threading.Thread.CurrentThread.CurrentCulture.ToString()
            ' The comparison uses LCID, so a thread already on en-US is not switched here, but the
            ' Finally block still replaces its culture.
            If System.Threading.Thread.CurrentThread.CurrentCulture.LCID <> New System.Globalization.CultureInfo("en-US").LCID Then
                Dim us As New System.Globalization.CultureInfo("en-US")
                System.Threading.Thread.CurrentThread.CurrentCulture = us
            End If
            Try

            ' A new Excel instance for each call. It is made visible after the first table and is
            ' still running when the method ends.
            xlsApp = New Excel.Application
            ' Set before Workbooks.Add so the new workbook starts with a single sheet, which
            ' Sheets(1) then picks up.
            xlsApp.SheetsInNewWorkbook = 1

            'Add new Document ot Excel
            xlsWB = xlsApp.Workbooks.Add

            xlsWS = xlsWB.Sheets(1)

            ' Every table goes onto this one sheet; tables differ only by their computed position.
            xlsWS.Name = "SUMMARY REPORT"

            lsChar = Microsoft.VisualBasic.Right(lsStartCell, 1)
            ' lsEndRow keeps the original start cell for the whole call. Its first letter is the
            ' column at which every new band starts, so all bands are left-aligned with the first
            ' table.
            lsEndRow = lsStartCell

            Dim liInd As Integer
            Dim liTabInd As Integer

            ' sve temp tabele u excel fajl

            Dim Prv As System.Data.DataTable
            ' Rad and Kol carry over from the previous pass until they are reassigned below, and
            ' the placement code depends on that. Kol shifts an odd table right by the previous
            ' table's width, and Rad feeds the band spacing.
            Dim Rad As Integer
            Dim Kol As Integer
            Dim lil As Integer
            Dim lStartRow As Integer
            Dim lStartColumn As Integer

            ' lGreskaExp and lKom only hold the last caught exception. Apart from the message box
            ' in the heading block, caught failures are not reported and the report carries on.
            Dim lGreskaExp As Exception
            Dim lKom As System.Runtime.InteropServices.COMException

            ' cicle for extracting tables one after the other
            lEndRow = Konv.ObjVoInt(Right(lsStartCell, 1))
            liTabInd = 0
            ' Index parity decides placement. Index 0 uses the start cell, other even indexes open
            ' a new band lower down, and odd indexes sit beside the previous table in the same
            ' band.
            For liTabInd = 0 To PrvDataSet.Tables.Count - 1

                ' Both values are reset from lsStartCell on every pass. lStartColumn holds a row
                ' number and lStartRow a column number, as the Cells(row, column) calls below
                ' show.
                lStartColumn = Konv.ObjVoInt(Right(lsStartCell, 1))
                lStartRow = ConvertToInteger(Left(lsStartCell, 1))
                lArrSummaryColumns = ArrSumNeKumul
                ' Even index after the first: a new band begins in the original column, and its
                ' header row is moved down past the previous band.
                If liTabInd Mod 2 = 0 AndAlso liTabInd <> 0 Then
                    lArrSummaryColumns = ArrSumNeKumul
                    ' With lEndRow at 6 and a longest band table of 20 rows, the next band's header
                    ' row becomes 6 + 20 + 9 = 35.
                    lEndRow = lEndRow + (Math.Max(lBandRad, Rad) + 9)
                    ' lsStartCell is rebuilt so that the header ranges, which start from this
                    ' string, begin at the new band's top-left cell.
                    lsStartCell = Left(lsEndRow, 1) & lEndRow
                    ' A conversion failure here is stored in lGreskaExp and swallowed, which
                    ' leaves lStartRow at the value read from lsStartCell above.
                    Try
                        lStartColumn = lEndRow
                        lStartRow = ConvertToInteger(Left(lsEndRow, 1))
                    Catch exp As Exception
                        lGreskaExp = exp
                    End Try
                ElseIf liTabInd Mod 2 <> 0 AndAlso liTabInd <> 0 Then
                    lArrSummaryColumns = ArrSumKumul
                    lStartRow = lStartRow + Kol
                    lStartColumn = lEndRow
                    ' Keeps lsStartCell in step with the numeric position, because the header
                    ' ranges are anchored on it.
                    lsStartCell = ConvertToAlpha(lStartRow) & lStartColumn
                End If
                Prv = PrvDataSet.Tables(liTabInd)
                Rad = PrvDataSet.Tables(liTabInd).Rows.Count
                ' Only the band's first table sets lBandRad; the second table's count survives in
                ' Rad until the next band is placed.
                If liTabInd Mod 2 = 0 Then lBandRad = Rad
                Kol = PrvDataSet.Tables(liTabInd).Columns.Count

                ' Writes one column at a time into data rows lStartColumn+1 through
                ' lStartColumn+Rad. With the default start row 7 and 20 rows, that is rows 8 to
                ' 27.
                For lil = 0 To Kol - 1

                    ' The range is one column wide. With Rad 0 its corners are the header row and
                    ' the row below it, so the number format below still touches those two cells.
                    xlsRange = xlsWS.Range(xlsWS.Cells(lStartColumn + 1, lStartRow + lil), xlsWS.Cells(lStartColumn + Rad, lStartRow + lil))
                    ' Row 0 is read for every column, so an empty table writes no values.
                    If Rad > 0 Then xlsRange.Value = CreateArray(Prv.Rows(0).Item(lil), Prv, lil)

                    ' The first two columns keep General and every other column gets one decimal,
                    ' until the format lists at the end overwrite the offsets they name.
                    If lil > 1 Then
                        xlsRange.NumberFormat = "0.0"
                    Else
                        xlsRange.NumberFormat = "General"
                    End If
                Next

                ' The array is two rows by Kol+1 columns, but only row 0 is filled. Assigned to
                ' the one-row, Kol-wide header range below, Excel uses only its top-left Kol
                ' values.
                Dim lasKol As String(,) = New String(1, Kol) {}
                For lil = 0 To Kol - 1
                    lasKol(0, lil) = Prv.Columns.Item(lil).ColumnName.ToString()
                Next

                ' Offsets, counted from the table's first column, that get a column total; this
                ' assignment replaces whatever lArrSummaryColumns held before. The list must not
                ' share offsets with the ratio columns whose formulas reach into the total row (4,
                ' 10, 13, 16, 18, 19, 20, 24), because those formulas are written later and would
                ' replace the sums.
                lArrSummaryColumns = New Integer(13) {2, 3, 5, 6, 7, 8, 9, 11, 12, 14, 15, 17, 22, 23}

                liInd = 0
                For liInd = 0 To UBound(lArrSummaryColumns)
                    ' The total row is the first row under the data, lStartColumn+Rad+1. With
                    ' start row 7 and 20 data rows, each listed column gets SUM over rows 8 to 27
                    ' in row 28.
                    xlsRange = xlsWS.Range(xlsWS.Cells(lStartColumn + Rad + 1, lStartRow + lArrSummaryColumns(liInd)), _
                       xlsWS.Cells(lStartColumn + Rad + 1, lStartRow + lArrSummaryColumns(liInd)))
                    Try

                        xlsRange.Formula = "=SUM(" & ConvertToAlpha(lStartRow + lArrSummaryColumns(liInd)) & (lStartColumn + 1) & ":" & ConvertToAlpha(lStartRow + lArrSummaryColumns(liInd)) & (lStartColumn + Rad) & ")"

                        xlsRange.BorderAround( _
                            Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlThin, _
                            Excel.XlColorIndex.xlColorIndexAutomatic, Type.Missing)

                        xlsRange.Font.Bold = True
                    Catch KOMex As System.Runtime.InteropServices.COMException
                        lKom = KOMex
                    End Try
                Next

                ' Medium outline around the whole total row across Kol columns. Clearing its first
                ' two cells later removes that part of it, and the outline around the total and
                ' average rows is drawn afterwards.
                xlsRange = xlsWS.Range(xlsWS.Cells(lStartColumn + Rad + 1, lStartRow), _
                      xlsWS.Cells(lStartColumn + Rad + 1, lStartRow + Kol - 1))
                Try
                    xlsRange.BorderAround( _
                        Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium, _
                        Excel.XlColorIndex.xlColorIndexAutomatic, Type.Missing)

                Catch KOMex As System.Runtime.InteropServices.COMException
                    lKom = KOMex
                End Try

                ' Header row plus data rows get a thin inner grid and a thick outline, and the
                ' columns are fitted to the raw values.
                xlsRange = xlsWS.Range(lsStartCell, _
                      xlsWS.Cells(lStartColumn + Rad, lStartRow + Kol - 1))
                Try
                    xlsRange.Borders.Weight = Excel.XlBorderWeight.xlThin

                    xlsRange.BorderAround( _
                        Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlThick, _
                        Excel.XlColorIndex.xlColorIndexAutomatic, Type.Missing)
                    xlsRange.EntireColumn.AutoFit()
                Catch KOMex As System.Runtime.InteropServices.COMException
                    lKom = KOMex
                End Try

                xlsRange = xlsWS.Range(lsStartCell, xlsWS.Cells(lStartColumn, lStartRow + Kol - 1))
                Try
                    ' Assigning the string array to Value2 fills the whole header row in a single
                    ' call.
                    xlsRange.Value2 = lasKol
                    xlsRange.BorderAround( _
                        Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlThick, _
                        Excel.XlColorIndex.xlColorIndexAutomatic, Type.Missing)

                    ' The working-day inputs sit six and five rows above the header row, with
                    ' labels at offset 7 and values at offset 8. With start row 7 they land in
                    ' rows 1 and 2. Every projection and per-day formula below points at the two
                    ' value cells, so moving them means changing those formulas too.
                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + 7) & lStartColumn - 6, ConvertToAlpha(lStartRow + 7) & lStartColumn - 6)
                    xlsRange.Value = "TOTAL WORKING DAYS:"

                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + 7) & lStartColumn - 5, ConvertToAlpha(lStartRow + 7) & lStartColumn - 5)
                    xlsRange.Value = "WORKING DAYS PASSED:"

                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + 8) & lStartColumn - 6, ConvertToAlpha(lStartRow + 8) & lStartColumn - 6)
                    ' RabDena is the multiplier in every projection formula.
                    xlsRange.Value = RabDena

                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + 8) & lStartColumn - 5, ConvertToAlpha(lStartRow + 8) & lStartColumn - 5)
                    ' PomRabDena is the divisor in the projections and in the per-day columns.
                    xlsRange.Value = PomRabDena

                    ' Offsets 0 and 1 get labels merged over the heading row and the column-name
                    ' row. Clear removes the column name already in the lower cell, so the merged
                    ' cell holds only the new label.
                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow) & lStartColumn - 1, ConvertToAlpha(lStartRow) & lStartColumn)
                    xlsRange.Clear()
                    xlsRange.Merge()
                    xlsRange.Value = datum.Month.ToString & " - " & datum.Year.ToString
                    xlsRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
                    xlsRange.VerticalAlignment = Excel.XlVAlign.xlVAlignCenter
                    xlsRange.BorderAround( _
                        Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium, _
                        Excel.XlColorIndex.xlColorIndexAutomatic, Type.Missing)

                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + 1) & lStartColumn - 1, ConvertToAlpha(lStartRow + 1) & lStartColumn)
                    xlsRange.Clear()
                    xlsRange.Merge()
                    xlsRange.Value = "SR"

                    xlsRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
                    xlsRange.VerticalAlignment = Excel.XlVAlign.xlVAlignCenter
                    xlsRange.BorderAround( _
                        Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium, _
                        Excel.XlColorIndex.xlColorIndexAutomatic, Type.Missing)

                    ' Group headings occupy only the row above the column names, which holds
                    ' nothing yet, so no Clear is needed. Each bordered range below spans both
                    ' rows to frame the names under its heading. Headings cover offsets 2–6, 7–8,
                    ' 9–13, 14–16, 18–20, 21 and 22–24.
                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + 2) & lStartColumn - 1, ConvertToAlpha(lStartRow + 6) & lStartColumn - 1)
                    xlsRange.Merge()
                    xlsRange.Value = "Value"
                    xlsRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter

                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + 2) & lStartColumn - 1, ConvertToAlpha(lStartRow + 6) & lStartColumn)
                    xlsRange.BorderAround( _
                        Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium, _
                        Excel.XlColorIndex.xlColorIndexAutomatic, Type.Missing)

                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideHorizontal).LineStyle = Excel.XlLineStyle.xlContinuous
                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideHorizontal).Weight = Excel.XlBorderWeight.xlHairline

                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideVertical).LineStyle = Excel.XlLineStyle.xlContinuous
                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideVertical).Weight = Excel.XlBorderWeight.xlHairline

                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + 7) & lStartColumn - 1, ConvertToAlpha(lStartRow + 8) & lStartColumn - 1)
                    xlsRange.Merge()
                    xlsRange.Value = "Volume"
                    xlsRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter

                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + 7) & lStartColumn - 1, ConvertToAlpha(lStartRow + 8) & lStartColumn)
                    xlsRange.BorderAround( _
                        Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium, _
                        Excel.XlColorIndex.xlColorIndexAutomatic, Type.Missing)
                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideHorizontal).LineStyle = Excel.XlLineStyle.xlContinuous
                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideHorizontal).Weight = Excel.XlBorderWeight.xlHairline

                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideVertical).LineStyle = Excel.XlLineStyle.xlContinuous
                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideVertical).Weight = Excel.XlBorderWeight.xlHairline

                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + 9) & lStartColumn - 1, ConvertToAlpha(lStartRow + 13) & lStartColumn - 1)
                    xlsRange.Merge()
                    xlsRange.Value = "Effective Visits"
                    xlsRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter

                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + 9) & lStartColumn - 1, ConvertToAlpha(lStartRow + 13) & lStartColumn)
                    xlsRange.BorderAround( _
                          Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium, _
                          Excel.XlColorIndex.xlColorIndexAutomatic, Type.Missing)

                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideHorizontal).LineStyle = Excel.XlLineStyle.xlContinuous
                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideHorizontal).Weight = Excel.XlBorderWeight.xlHairline

                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideVertical).LineStyle = Excel.XlLineStyle.xlContinuous
                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideVertical).Weight = Excel.XlBorderWeight.xlHairline

                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + 14) & lStartColumn - 1, ConvertToAlpha(lStartRow + 16) & lStartColumn - 1)
                    xlsRange.Merge()
                    xlsRange.Value = "Number of Outlets"
                    xlsRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter

                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + 14) & lStartColumn - 1, ConvertToAlpha(lStartRow + 16) & lStartColumn)
                    xlsRange.BorderAround( _
                          Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium, _
                          Excel.XlColorIndex.xlColorIndexAutomatic, Type.Missing)

                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideHorizontal).LineStyle = Excel.XlLineStyle.xlContinuous
                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideHorizontal).Weight = Excel.XlBorderWeight.xlHairline

                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideVertical).LineStyle = Excel.XlLineStyle.xlContinuous
                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideVertical).Weight = Excel.XlBorderWeight.xlHairline

                    ' Offset 17 has no group heading, so, like offsets 0 and 1, its label takes
                    ' both header rows and clears the column name first.
                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + 17) & lStartColumn - 1, ConvertToAlpha(lStartRow + 17) & lStartColumn)
                    xlsRange.Clear()
                    xlsRange.Merge()
                    xlsRange.Value = "Kg / Day"
                    xlsRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
                    xlsRange.VerticalAlignment = Excel.XlVAlign.xlVAlignCenter
                    xlsRange.BorderAround( _
                          Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium, _
                          Excel.XlColorIndex.xlColorIndexAutomatic, Type.Missing)

                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + 18) & lStartColumn - 1, ConvertToAlpha(lStartRow + 20) & lStartColumn - 1)
                    xlsRange.Merge()
                    xlsRange.Value = "visit efficiency"
                    xlsRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter

                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + 18) & lStartColumn - 1, ConvertToAlpha(lStartRow + 20) & lStartColumn)
                    xlsRange.BorderAround( _
                          Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium, _
                          Excel.XlColorIndex.xlColorIndexAutomatic, Type.Missing)

                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideHorizontal).LineStyle = Excel.XlLineStyle.xlContinuous
                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideHorizontal).Weight = Excel.XlBorderWeight.xlHairline

                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideVertical).LineStyle = Excel.XlLineStyle.xlContinuous
                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideVertical).Weight = Excel.XlBorderWeight.xlHairline

                    ' A one-cell merge. Because the range is one column wide, the bordered area
                    ' gets only horizontal inner lines.
                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + 21) & lStartColumn - 1, ConvertToAlpha(lStartRow + 21) & lStartColumn - 1)
                    xlsRange.Merge()
                    xlsRange.Value = "sold distribution"
                    xlsRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter

                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + 21) & lStartColumn - 1, ConvertToAlpha(lStartRow + 21) & lStartColumn)
                    xlsRange.BorderAround( _
                          Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium, _
                          Excel.XlColorIndex.xlColorIndexAutomatic, Type.Missing)

                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideHorizontal).LineStyle = Excel.XlLineStyle.xlContinuous
                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideHorizontal).Weight = Excel.XlBorderWeight.xlHairline

                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + 22) & lStartColumn - 1, ConvertToAlpha(lStartRow + 24) & lStartColumn - 1)
                    xlsRange.Merge()
                    xlsRange.Value = "debts"
                    xlsRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter

                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + 22) & lStartColumn - 1, ConvertToAlpha(lStartRow + 24) & lStartColumn)
                    xlsRange.BorderAround( _
                          Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium, _
                          Excel.XlColorIndex.xlColorIndexAutomatic, Type.Missing)

                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideHorizontal).LineStyle = Excel.XlLineStyle.xlContinuous
                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideHorizontal).Weight = Excel.XlBorderWeight.xlHairline

                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideVertical).LineStyle = Excel.XlLineStyle.xlContinuous
                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideVertical).Weight = Excel.XlBorderWeight.xlHairline

                    ' The data-body outlines use a grouping that differs from the headings:
                    ' offsets 1–6, 7–8, 9–13, 14–17, 18–20 and 21–24, each with a hairline inner
                    ' grid over rows lStartColumn+1 to lStartColumn+Rad.
                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + 1) & lStartColumn + 1, ConvertToAlpha(lStartRow + 6) & (lStartColumn + Rad))
                    xlsRange.BorderAround( _
                        Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium, _
                        Excel.XlColorIndex.xlColorIndexAutomatic, Type.Missing)

                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideHorizontal).LineStyle = Excel.XlLineStyle.xlContinuous
                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideHorizontal).Weight = Excel.XlBorderWeight.xlHairline

                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideVertical).LineStyle = Excel.XlLineStyle.xlContinuous
                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideVertical).Weight = Excel.XlBorderWeight.xlHairline

                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + 7) & lStartColumn + 1, ConvertToAlpha(lStartRow + 8) & (lStartColumn + Rad))
                    xlsRange.BorderAround( _
                        Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium, _
                        Excel.XlColorIndex.xlColorIndexAutomatic, Type.Missing)

                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideHorizontal).LineStyle = Excel.XlLineStyle.xlContinuous
                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideHorizontal).Weight = Excel.XlBorderWeight.xlHairline

                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideVertical).LineStyle = Excel.XlLineStyle.xlContinuous
                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideVertical).Weight = Excel.XlBorderWeight.xlHairline

                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + 9) & lStartColumn + 1, ConvertToAlpha(lStartRow + 13) & (lStartColumn + Rad))
                    xlsRange.BorderAround( _
                        Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium, _
                        Excel.XlColorIndex.xlColorIndexAutomatic, Type.Missing)

                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideHorizontal).LineStyle = Excel.XlLineStyle.xlContinuous
                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideHorizontal).Weight = Excel.XlBorderWeight.xlHairline

                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideVertical).LineStyle = Excel.XlLineStyle.xlContinuous
                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideVertical).Weight = Excel.XlBorderWeight.xlHairline

                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + 14) & lStartColumn + 1, ConvertToAlpha(lStartRow + 17) & (lStartColumn + Rad))
                    xlsRange.BorderAround( _
                        Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium, _
                        Excel.XlColorIndex.xlColorIndexAutomatic, Type.Missing)

                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideHorizontal).LineStyle = Excel.XlLineStyle.xlContinuous
                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideHorizontal).Weight = Excel.XlBorderWeight.xlHairline

                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideVertical).LineStyle = Excel.XlLineStyle.xlContinuous
                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideVertical).Weight = Excel.XlBorderWeight.xlHairline

                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + 18) & lStartColumn + 1, ConvertToAlpha(lStartRow + 20) & (lStartColumn + Rad))
                    xlsRange.BorderAround( _
                        Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium, _
                        Excel.XlColorIndex.xlColorIndexAutomatic, Type.Missing)

                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideHorizontal).LineStyle = Excel.XlLineStyle.xlContinuous
                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideHorizontal).Weight = Excel.XlBorderWeight.xlHairline

                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideVertical).LineStyle = Excel.XlLineStyle.xlContinuous
                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideVertical).Weight = Excel.XlBorderWeight.xlHairline

                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + 21) & lStartColumn + 1, ConvertToAlpha(lStartRow + 24) & (lStartColumn + Rad))
                    xlsRange.BorderAround( _
                        Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium, _
                        Excel.XlColorIndex.xlColorIndexAutomatic, Type.Missing)

                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideHorizontal).LineStyle = Excel.XlLineStyle.xlContinuous
                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideHorizontal).Weight = Excel.XlBorderWeight.xlHairline

                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideVertical).LineStyle = Excel.XlLineStyle.xlContinuous
                    xlsRange.Borders(Excel.XlBordersIndex.xlInsideVertical).Weight = Excel.XlBorderWeight.xlHairline

                    ' resize the columns' width
                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow) & lStartColumn - 1, ConvertToAlpha(lStartRow + 24) & (lStartColumn + Rad))
                    xlsRange.EntireColumn.AutoFit()


                Catch KOMex As System.Runtime.InteropServices.COMException
                    lKom = KOMex
                    MsgBox(lKom.Message)
                End Try

                Try
                    ' A formula written once into a multi-cell range uses relative references, so
                    ' Excel shifts the row for each cell: row r gets offset 2 minus offset 5 of
                    ' row r. For 1000 and 750 that gives 250.
                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + 3) & lStartColumn + 1, ConvertToAlpha(lStartRow + 3) & (lStartColumn + Rad))
                    xlsRange.Formula = "=" & ConvertToAlpha(lStartRow + 2) & (lStartColumn + 1) & "-" & ConvertToAlpha(lStartRow + 5) & (lStartColumn + 1)

                    ' This range reaches one row past the data, so the total row shows offset 3's
                    ' total over offset 2's total rather than a sum of ratios. ISERROR turns a
                    ' zero divisor into 0. With 250 and 1000 the cell shows 25.00%.
                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + 4) & lStartColumn + 1, ConvertToAlpha(lStartRow + 4) & (lStartColumn + Rad + 1))
                    Dim ostatokDana As String = ConvertToAlpha(lStartRow + 3) & (lStartColumn + 1) & "/" & ConvertToAlpha(lStartRow + 2) & (lStartColumn + 1)
                    xlsRange.NumberFormat = "0.00%"
                    xlsRange.Formula = "=IF(ISERROR(" & ostatokDana & "),0,(" & ostatokDana & "))"

                    ' These formulas are built cell by cell with explicit rows, because the two
                    ' working-day cells must stay fixed; one relative formula over the range would
                    ' shift them as well. Example: 600 at offset 5, PomRabDena 10 and RabDena 20
                    ' give 600 / 10 * 20 = 1200 at offset 6.
                    For lCntrRow As Integer = 1 To Rad
                        xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + 6) & (lStartColumn + lCntrRow), ConvertToAlpha(lStartRow + 6) & (lStartColumn + lCntrRow))
                        xlsRange.Formula = "=" & ConvertToAlpha(lStartRow + 5) & (lStartColumn + lCntrRow) & "/" & ConvertToAlpha(lStartRow + 8) & (lStartColumn - 5) & "*" & ConvertToAlpha(lStartRow + 8) & (lStartColumn - 6)

                        xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + 8) & (lStartColumn + lCntrRow), ConvertToAlpha(lStartRow + 8) & (lStartColumn + lCntrRow))
                        xlsRange.Formula = "=" & ConvertToAlpha(lStartRow + 7) & (lStartColumn + lCntrRow) & "/" & ConvertToAlpha(lStartRow + 8) & (lStartColumn - 5) & "*" & ConvertToAlpha(lStartRow + 8) & (lStartColumn - 6)

                        ' Offsets 11 and 17 are per-day rates: offset 9 and offset 7 divided by
                        ' PomRabDena, with no projection. This loop stops at the last data row, so
                        ' their total-row cells keep the SUM written earlier.
                        xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + 11) & (lStartColumn + lCntrRow), ConvertToAlpha(lStartRow + 11) & (lStartColumn + lCntrRow))
                        xlsRange.Formula = "=" & ConvertToAlpha(lStartRow + 9) & (lStartColumn + lCntrRow) & "/" & ConvertToAlpha(lStartRow + 8) & (lStartColumn - 5)

                        xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + 17) & (lStartColumn + lCntrRow), ConvertToAlpha(lStartRow + 17) & (lStartColumn + lCntrRow))
                        xlsRange.Formula = "=" & ConvertToAlpha(lStartRow + 7) & (lStartColumn + lCntrRow) & "/" & ConvertToAlpha(lStartRow + 8) & (lStartColumn - 5)

                    Next

                    ' Unlike the loop above, this one also reaches the total row, so offset 10's
                    ' total is projected from offset 9's total instead of being summed.
                    For lCntrRow As Integer = 1 To Rad + 1
                        xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + 10) & (lStartColumn + lCntrRow), ConvertToAlpha(lStartRow + 10) & (lStartColumn + lCntrRow))
                        xlsRange.Formula = "=" & ConvertToAlpha(lStartRow + 9) & (lStartColumn + lCntrRow) & "/" & ConvertToAlpha(lStartRow + 8) & (lStartColumn - 5) & "*" & ConvertToAlpha(lStartRow + 8) & (lStartColumn - 6)
                    Next

                    ' The ratio columns from here on share one pattern: a relative formula over
                    ' the data rows plus the total row, with ISERROR giving 0 on a zero divisor.
                    ' Offset 18 is offset 17 over offset 11. Because both divide by PomRabDena, it
                    ' equals offset 7 over offset 9; for 300 and 60 that is 5.
                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + 18) & (lStartColumn + 1), ConvertToAlpha(lStartRow + 18) & (lStartColumn + Rad + 1))
                    Dim prodDOkup As String = ConvertToAlpha(lStartRow + 17) & (lStartColumn + 1) & "/" & ConvertToAlpha(lStartRow + 11) & (lStartColumn + 1)
                    xlsRange.Formula = "=IF(ISERROR(" & prodDOkup & "),0,(" & prodDOkup & "))"

                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + 19) & (lStartColumn + 1), ConvertToAlpha(lStartRow + 19) & (lStartColumn + Rad + 1))
                    ' Offset 19 divides offset 5 by offset 9; 600 over 60 gives 10.
                    Dim prodOkup As String = ConvertToAlpha(lStartRow + 5) & (lStartColumn + 1) & "/" & ConvertToAlpha(lStartRow + 9) & (lStartColumn + 1)
                    xlsRange.Formula = "=IF(ISERROR(" & prodOkup & "),0,(" & prodOkup & "))"

                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + 20) & (lStartColumn + 1), ConvertToAlpha(lStartRow + 20) & (lStartColumn + Rad + 1))
                    Dim prodBrojPF As String = ConvertToAlpha(lStartRow + 9) & (lStartColumn + 1) & "/" & ConvertToAlpha(lStartRow + 14) & (lStartColumn + 1)
                    xlsRange.Formula = "=IF(ISERROR(" & prodBrojPF & "),0,(" & prodBrojPF & "))"

                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + 24) & (lStartColumn + 1), ConvertToAlpha(lStartRow + 24) & (lStartColumn + Rad + 1))
                    Dim prodDug As String = ConvertToAlpha(lStartRow + 23) & (lStartColumn + 1) & "/" & ConvertToAlpha(lStartRow + 6) & (lStartColumn + 1)
                    ' The percent format scales the ratio by 100. For example, 5000 over
                    ' 100000 gives 0.05, which shows as 5.00%.
                    xlsRange.Formula = "=IF(ISERROR(" & prodDug & "),0,(" & prodDug & "))"
                    xlsRange.NumberFormat = "0.00%"

                    ' Offsets 13 and 16 are set to two decimals here. Offset 16 is reformatted by
                    ' the final format list, while offset 13 keeps this format.
                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + 13) & (lStartColumn + 1), ConvertToAlpha(lStartRow + 13) & (lStartColumn + Rad + 1))
                    Dim prodDPoP As String = ConvertToAlpha(lStartRow + 10) & (lStartColumn + 1) & "/" & ConvertToAlpha(lStartRow + 12) & (lStartColumn + 1)
                    xlsRange.Formula = "=IF(ISERROR(" & prodDPoP & "),0,(" & prodDPoP & "))"
                    xlsRange.NumberFormat = "0.00"

                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + 16) & (lStartColumn + 1), ConvertToAlpha(lStartRow + 16) & (lStartColumn + Rad + 1))
                    Dim prodPBrojPFS As String = ConvertToAlpha(lStartRow + 14) & (lStartColumn + 1) & "/" & ConvertToAlpha(lStartRow + 15) & (lStartColumn + 1)
                    xlsRange.Formula = "=IF(ISERROR(" & prodPBrojPFS & "),0,(" & prodPBrojPFS & "))"
                    xlsRange.NumberFormat = "0.00"

                Catch KOMex As System.Runtime.InteropServices.COMException
                    lKom = KOMex
                End Try

                ' The average row is lStartColumn+Rad+2 and averages data rows only, leaving out
                ' the total row above it. With start row 7 and 20 rows, AVERAGE over rows 8 to 27
                ' goes into row 29.
                lArrSummaryColumns = New Integer(11) {2, 3, 5, 7, 8, 9, 11, 14, 17, 21, 22, 23}
                For liInd = 0 To UBound(lArrSummaryColumns)
                    ' Arithmetic binds tighter than &, so lStartColumn + Rad + 2 is added first
                    ' and the result is appended to the column letters.
                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + lArrSummaryColumns(liInd)) & lStartColumn + Rad + 2, ConvertToAlpha(lStartRow + lArrSummaryColumns(liInd)) & lStartColumn + Rad + 2)
                    Try
                        xlsRange.Formula = "=AVERAGE(" & ConvertToAlpha(lStartRow + lArrSummaryColumns(liInd)) & (lStartColumn + 1) & ":" & ConvertToAlpha(lStartRow + lArrSummaryColumns(liInd)) & (lStartColumn + Rad) & ")"
                    Catch KOMex As System.Runtime.InteropServices.COMException
                        lKom = KOMex
                    End Try
                Next

                ' Colours the data cells of the listed offsets with workbook palette index 34. The
                ' next list uses index 37 for offsets 13, 16 and 24.
                lArrSummaryColumns = New Integer(10) {2, 3, 7, 9, 10, 12, 13, 14, 15, 22, 23}
                For liInd = 0 To UBound(lArrSummaryColumns)

                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + lArrSummaryColumns(liInd)) & lStartColumn + 1, ConvertToAlpha(lStartRow + lArrSummaryColumns(liInd)) & lStartColumn + Rad)

                    Try
                        xlsRange.Interior.ColorIndex = 34

                    Catch KOMex As System.Runtime.InteropServices.COMException
                        lKom = KOMex
                    End Try
                Next
                lArrSummaryColumns = New Integer(2) {13, 16, 24}
                For liInd = 0 To UBound(lArrSummaryColumns)

                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + lArrSummaryColumns(liInd)) & lStartColumn + 1, ConvertToAlpha(lStartRow + lArrSummaryColumns(liInd)) & lStartColumn + Rad)

                    Try
                        xlsRange.Interior.ColorIndex = 37

                    Catch KOMex As System.Runtime.InteropServices.COMException
                        lKom = KOMex
                    End Try
                Next

                ' Clear removes both the value and the format of the first two total-row cells,
                ' including the outline drawn earlier. The outline around the total and average
                ' rows is redrawn further down.
                xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow) & lStartColumn + Rad + 1, ConvertToAlpha(lStartRow + 1) & lStartColumn + Rad + 1)
                xlsRange.Clear()
                xlsRange.Merge()
                xlsRange.Value = "Total SR"
                xlsRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                xlsRange.Font.Bold = True

                ' The fill runs across all Kol columns of the total row, while the labels cover
                ' only offsets 0 and 1.
                xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow) & lStartColumn + Rad + 1, ConvertToAlpha(lStartRow + Kol - 1) & lStartColumn + Rad + 1)
                xlsRange.Interior.ColorIndex = 38

                xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow) & lStartColumn + Rad + 2, ConvertToAlpha(lStartRow + 1) & lStartColumn + Rad + 2)
                xlsRange.Clear()
                xlsRange.Merge()
                xlsRange.Value = "Average :"
                xlsRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                xlsRange.Font.Bold = True

                xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow) & lStartColumn + Rad + 2, ConvertToAlpha(lStartRow + Kol - 1) & lStartColumn + Rad + 2)
                xlsRange.Interior.ColorIndex = 35

                ' The tracking row is the third row under the data, directly below the average
                ' row.
                xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow) & lStartColumn + Rad + 3, ConvertToAlpha(lStartRow + 1) & lStartColumn + Rad + 3)
                xlsRange.Clear()
                xlsRange.Merge()
                xlsRange.Value = "Tracking :"
                xlsRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                xlsRange.Font.Bold = True

                xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow) & lStartColumn + Rad + 3, ConvertToAlpha(lStartRow + Kol - 1) & lStartColumn + Rad + 3)
                xlsRange.Interior.ColorIndex = 36
                xlsRange.BorderAround( _
                    Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium, _
                    Excel.XlColorIndex.xlColorIndexAutomatic, Type.Missing)

                xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow) & lStartColumn - 1, ConvertToAlpha(lStartRow + Kol - 1) & lStartColumn)
                xlsRange.Font.Bold = True

                xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow) & lStartColumn + 1, ConvertToAlpha(lStartRow + 1) & lStartColumn + Rad)
                xlsRange.Font.Bold = True

                ' Tracking projects a column total to the full period as total / PomRabDena *
                ' RabDena. A total of 30000 with PomRabDena 10 and RabDena 22 shows 66000. The
                ' formula reads the total row, so it depends on the SUM written earlier for each
                ' listed offset.
                lArrSummaryColumns = New Integer(3) {2, 7, 9, 14}
                For liInd = 0 To UBound(lArrSummaryColumns)

                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + lArrSummaryColumns(liInd)) & lStartColumn + Rad + 3, ConvertToAlpha(lStartRow + lArrSummaryColumns(liInd)) & lStartColumn + Rad + 3)

                    Try
                        xlsRange.Formula = "=" & ConvertToAlpha(lStartRow + lArrSummaryColumns(liInd)) & (lStartColumn + Rad + 1) & "/" & ConvertToAlpha(lStartRow + 8) & (lStartColumn - 5) & "*" & ConvertToAlpha(lStartRow + 8) & (lStartColumn - 6)
                        xlsRange.Font.Bold = True
                    Catch KOMex As System.Runtime.InteropServices.COMException
                        lKom = KOMex
                    End Try

                Next

                ' Outline and hairline grid over the total and average rows across offsets 0–24;
                ' the tracking row keeps its own medium outline from above.
                xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow) & lStartColumn + Rad + 1, ConvertToAlpha(lStartRow + 24) & lStartColumn + Rad + 2)
                xlsRange.BorderAround( _
                    Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium, _
                    Excel.XlColorIndex.xlColorIndexAutomatic, Type.Missing)

                xlsRange.Borders(Excel.XlBordersIndex.xlInsideHorizontal).LineStyle = Excel.XlLineStyle.xlContinuous
                xlsRange.Borders(Excel.XlBordersIndex.xlInsideHorizontal).Weight = Excel.XlBorderWeight.xlHairline

                xlsRange.Borders(Excel.XlBordersIndex.xlInsideVertical).LineStyle = Excel.XlLineStyle.xlContinuous
                xlsRange.Borders(Excel.XlBordersIndex.xlInsideVertical).Weight = Excel.XlBorderWeight.xlHairline

                xlsRange.Font.Bold = True
                ' Autofit runs again now that labels and formulas are in place, since the widths
                ' have changed since the first fit.
                xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow) & lStartColumn - 1, ConvertToAlpha(lStartRow + 24) & (lStartColumn + Rad))
                xlsRange.EntireColumn.AutoFit()

                ' Title three rows above the header, across offsets 1–7. datum.Month is an
                ' integer, so a single-digit month shows as one digit before the dot.
                xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + 1) & lStartColumn - 3, ConvertToAlpha(lStartRow + 7) & lStartColumn - 3)
                xlsRange.Clear()
                xlsRange.Merge()
                xlsRange.Value = "Monthly Report - " & datum.Month & "." & datum.Year
                xlsRange.Font.Bold = True
                xlsRange.Font.Italic = True
                xlsRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter


                ' Report title four rows above the header, merged from offset 0 across Kol + 1
                ' columns.
                xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow) & lStartColumn - 4, ConvertToAlpha(lStartRow + Kol) & lStartColumn - 4)
                xlsRange.Clear()
                xlsRange.Merge()
                xlsRange.Value = "SR KPI Report"
                xlsRange.Font.Bold = True
                xlsRange.Font.Italic = True
                xlsRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter

                ' The final number formats cover the data, total, average and tracking rows. They
                ' run last, so they replace the one-decimal format set when the data was written.
                ' Offsets 4 and 24 are in neither list and keep their percent format.
                lArrSummaryColumns = New Integer(10) {2, 3, 5, 6, 7, 8, 9, 10, 12, 14, 15}
                For liInd = 0 To UBound(lArrSummaryColumns)

                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + lArrSummaryColumns(liInd)) & lStartColumn + 1, ConvertToAlpha(lStartRow + lArrSummaryColumns(liInd)) & lStartColumn + Rad + 3)

                    Try
                        xlsRange.NumberFormat = "#,##0"
                    Catch KOMex As System.Runtime.InteropServices.COMException
                        lKom = KOMex
                    End Try
                Next

                lArrSummaryColumns = New Integer(7) {11, 16, 17, 18, 19, 20, 22, 23}
                For liInd = 0 To UBound(lArrSummaryColumns)

                    xlsRange = xlsWS.Range(ConvertToAlpha(lStartRow + lArrSummaryColumns(liInd)) & lStartColumn + 1, ConvertToAlpha(lStartRow + lArrSummaryColumns(liInd)) & lStartColumn + Rad + 3)

                    Try
                        xlsRange.NumberFormat = "#,##0.00"
                    Catch KOMex As System.Runtime.InteropServices.COMException
                        lKom = KOMex
                    End Try
                Next

                'Display report
                xlsApp.Visible = True

            Next
            ' Clears only the local reference; the visible Excel instance stays open with the
            ' unsaved workbook.
            xlsApp = Nothing

            Finally
            ' The culture is rebuilt from its saved name and then given a new NumberFormatInfo
            ' with "." decimal and "," group separators. A new NumberFormatInfo carries
            ' culture-independent defaults, so the thread does not get back the original culture's
            ' own number and currency settings.
            Dim c As New System.Globalization.CultureInfo(lCur)
            Dim nmfi As New System.Globalization.NumberFormatInfo()
            nmfi.CurrencyDecimalSeparator = "."
            nmfi.CurrencyGroupSeparator = ","
            nmfi.NumberDecimalSeparator = "."
            nmfi.NumberGroupSeparator = ","
            c.NumberFormat = nmfi

            System.Threading.Thread.CurrentThread.CurrentCulture = c
            End Try
        End Sub
    End Class
End Namespace
