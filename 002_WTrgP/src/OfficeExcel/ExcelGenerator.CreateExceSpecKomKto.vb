' Builds a customer and supplier account report in Excel from the tables of a DataSet, switching
' the thread culture to en-US while Excel is driven and restoring it afterwards. The fixed
' workbook is opened and its first sheet is cleared. The first table is written below a three-row
' title block, and the second is written further down the same sheet. Row-offset lists mark
' subtotal rows, which are coloured and summed into a total row, and a final row adds both totals.
' On failure Excel is closed and the error rethrown; on success Excel is left visible with the
' unsaved workbook open.
Option Explicit On

Imports System.Reflection.Emit

Namespace OfficeExcel
Partial Public Class ExcelGenerator

    ''' <summary>
    ''' Sum1 and Sum2 lay out the first table, and Sum3 and Sum4 the second. lsStartCell is read as
    ''' one column letter followed by one row digit, so "A1" works but a start like "B12" is read as
    ''' row 2.
    ''' </summary>
    Public Sub CreateExceSpecKomKto(ByRef PrvDataSet As DataSet, ByVal Sum1 As ArrayList, ByVal Sum2 As ArrayList, _
                                  ByVal Sum3 As ArrayList, ByVal Sum4 As ArrayList, _
                                  ByVal datumOd As Date, ByVal datumDo As Date, _
                                  Optional ByVal lsStartCell As String = "A1")

        ' The culture name is kept so that both the failure path and the normal end can rebuild
        ' the caller's culture after the en-US switch.
        Dim currentCulture As String = System.Threading.Thread.CurrentThread.CurrentCulture.ToString()
        Dim enUs As New System.Globalization.CultureInfo("en-US")
        If System.Threading.Thread.CurrentThread.CurrentCulture.LCID <> enUs.LCID Then

            enUs = New System.Globalization.CultureInfo("en-US")
            System.Threading.Thread.CurrentThread.CurrentCulture = enUs
        End If

        Dim cell As String = Right(lsStartCell, 1)

        Dim ExcelApp As Excel.Application
        Dim ExcelBookk As Excel.Workbook
        Dim ExcelSheet As Excel.Worksheet
        Dim rng As Excel.Range

        Dim RedStart As Integer = 6
        Dim i As Integer = 0
        Dim orgRedStart As String = lsStartCell
        ' vkBrojKolona carries the first table's row count forward. The second table's position
        ' and the grand total formula both depend on it.
        Dim k, rowCount, rstart, cstart, columnCount, columnCount2, vkBrojKolona As Integer

        Try
        ExcelApp = New Excel.ApplicationClass

        ' Columns and rows are cleared straight after opening, so nothing in the sheet survives
        ' apart from workbook-level settings such as the sheet order.
        ExcelBookk = ExcelApp.Workbooks.Open("C:\IB\ZVL.xls")
        ExcelSheet = ExcelBookk.Sheets(1)
        ExcelSheet.Columns.Clear()
        ExcelSheet.Rows.Clear()

        ExcelSheet.Name = " REPORT"

        Dim currentTable As DataTable
        For i = 0 To PrvDataSet.Tables.Count - 1
            If i = 0 Then
                ' Only the last character gives the row, so rstart is a single digit. The first
                ' character goes to ConvertToInteger to get the column number.
                rstart = Konv.ObjVoInt(Right(lsStartCell, 1))
                cstart = ConvertToInteger(Left(lsStartCell, 1))

                lArrSummaryColumns = ArrSumNeKumul
                If i = 1 Then
                    lArrSummaryColumns = ArrSumNeKumul
                    RedStart = RedStart + (rowCount + 9)
                    lsStartCell = Left(orgRedStart, 1) & RedStart
                    Try
                        rstart = RedStart
                        cstart = ConvertToInteger(Left(orgRedStart, 1))
                    Catch ex As Exception

                    End Try

                End If

                currentTable = PrvDataSet.Tables(i)
                rowCount = PrvDataSet.Tables(i).Rows.Count
                columnCount = PrvDataSet.Tables(i).Columns.Count

                For j As Integer = 0 To If(rowCount > 0, columnCount, 0) - 1

                    ' Data fills rows rstart + 1 to rstart + rowCount, below the header at rstart.
                    ' Rows(0) is read on the next line, so columns are filled only when the table has rows.
                    rng = ExcelSheet.Range(ExcelSheet.Cells(rstart + 1, cstart + j), ExcelSheet.Cells(rstart + rowCount, cstart + j))

                    'Put the values from the new data column into the new range in the Excel Sheet.
                    rng.Value = CreateArray(currentTable.Rows(0)(j), currentTable, j)

                    'Format the values.
                    If j > 5 Then
                        ' Columns 0 to 5 are stored as text ("@"), so codes with leading zeros
                        ' keep them. Columns from index 6 on show one decimal.
                        rng.NumberFormat = "0.0"
                    Else
                        rng.NumberFormat = "@"
                    End If

                Next

                ' The array spans 2 by (columnCount + 1), but only row 0 is filled. The target
                ' range is one row of columnCount cells, so Excel takes just the matching top-left
                ' part.
                Dim HeadText(1, columnCount) As String
                For k = 0 To columnCount - 1
                    HeadText(0, k) = currentTable.Columns(k).ColumnName.ToString
                Next

                'Top Float Head

                rng = ExcelSheet.Range(lsStartCell, ExcelSheet.Cells(rstart, cstart + columnCount - 1))

                ' COM failures in header or border formatting are swallowed, so a styling problem
                ' never stops the data from being written.
                Try

                    rng.Value2 = HeadText

                    rng.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium, Excel.XlColorIndex.xlColorIndexAutomatic)
                Catch ex As System.Runtime.InteropServices.COMException

                End Try

                'borders
                rng = ExcelSheet.Range(lsStartCell, ExcelSheet.Cells(rstart + rowCount + 1, cstart + columnCount - 1))
                ' The border block runs from the header row to rstart + rowCount + 1, which takes
                ' in the total row written further down.
                Try
                    rng.Borders.Weight = Excel.XlBorderWeight.xlThin
                    rng.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlThick, Excel.XlColorIndex.xlColorIndexAutomatic)
                    rng.EntireColumn.AutoFit()
                Catch ex As System.Runtime.InteropServices.COMException
                End Try

                'header area
                rng = ExcelSheet.Range(lsStartCell, ExcelSheet.Cells(rstart, cstart + columnCount - 1))
                Try

                    ' The three title rows sit directly above the header, at rstart - 3 to rstart
                    ' - 1, and are merged across six columns. They need a start row of at least 4
                    ' to lie on the sheet.
                    rng = ExcelSheet.Range(ConvertToAlpha(cstart) & CInt(rstart - 3), ConvertToAlpha(cstart + 5) & CInt(rstart - 3))
                    rng.Clear()
                    rng.Merge()
                    rng.Value = "SPECIFIKACIJA NA KUPUVACI PO KONTA  "

                    rng = ExcelSheet.Range(ConvertToAlpha(cstart) & CInt(rstart - 2), ConvertToAlpha(cstart + 5) & CInt(rstart - 2))
                    rng.Clear()
                    rng.Merge()
                    ' Day, month and year are joined without zero padding, so single-digit days
                    ' and months appear as one digit.
                    rng.Value = "PERIOD : " & datumOd.Day & "." & datumOd.Month & "." & datumOd.Year & " - " & datumDo.Day & "." & datumDo.Month & "." & datumDo.Year

                    rng = ExcelSheet.Range(ConvertToAlpha(cstart) & CInt(rstart - 1), ConvertToAlpha(cstart + 5) & CInt(rstart - 1))
                    rng.Clear()
                    rng.Merge()
                    rng.Value = "DATUM: " & Date.Now.Day & "." & Date.Now.Month & "." & Date.Now.Year

                    ' Autofit reaches ten rows past the data, so the total rows below also count
                    ' toward the column widths.
                    rng = ExcelSheet.Range(ConvertToAlpha(cstart) & CInt(rstart), ConvertToAlpha(cstart + columnCount - 1) & CInt(rstart + rowCount + 10))
                    rng.EntireColumn.AutoFit()

                    'fix header
                    rng = ExcelSheet.Range(ConvertToAlpha(cstart) & CInt(rstart), ConvertToAlpha(cstart + columnCount - 1) & CInt(rstart))
                    rng.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium, Excel.XlColorIndex.xlColorIndexAutomatic)
                    rng.WrapText = True
                    rng.Font.Bold = True
                    rng.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter

                    Dim iAlp, iRow As Integer

                    Dim str1 As String
                    iAlp = 0
                    iRow = 0
                    ' Each Sum1 entry is a row gap, added up as a running offset; entries after
                    ' the first add one more row. For example, Sum1 = {3, 2} marks data rows
                    ' rstart+4 and rstart+7.
                    For iAlp = 0 To Sum1.Count - 1
                        If iAlp = 0 Then
                            iRow = iRow + Konv.ObjVoInt(Sum1(iAlp))
                        Else
                            iRow = iRow + 1 + Konv.ObjVoInt(Sum1(iAlp))
                        End If
                        ' These rows are coloured from the second column on, leaving the first
                        ' column plain. The Sum2 rows below are coloured across the full width.
                        rng = ExcelSheet.Range(ConvertToAlpha(cstart + 1) & CInt(rstart + 1 + iRow), ConvertToAlpha(cstart + columnCount - 1) & CInt(rstart + 1 + iRow))
                        rng.Interior.ColorIndex = 35
                        rng.Font.Bold = True
                    Next

                    iRow = 0
                    str1 = ""
                    'for konto

                    For iAlp = 0 To Sum2.Count - 1
                        If iAlp = 0 Then
                            iRow = iRow + Konv.ObjVoInt(Sum2(iAlp))
                        Else
                            iRow = iRow + 1 + Konv.ObjVoInt(Sum2(iAlp))
                        End If
                        ' The Sum2 offsets add up the same way as Sum1. Each marked row becomes an
                        ' account subtotal row.
                        rng = ExcelSheet.Range(ConvertToAlpha(cstart) & CInt(rstart + 1 + iRow), ConvertToAlpha(cstart + columnCount - 1) & CInt(rstart + 1 + iRow))
                        rng.Interior.ColorIndex = 36
                        rng.Font.Bold = True


                        ' The row under each subtotal gets colour 22, and the subtotal's cell in
                        ' column cstart + 7 is added to the formula text. For example, rstart = 5
                        ' with Sum2 = {3, 2} collects rows 9 and 12.
                        rng = ExcelSheet.Range(ConvertToAlpha(cstart) & CInt(rstart + 2 + iRow), ConvertToAlpha(cstart + columnCount - 1) & CInt(rstart + 2 + iRow))
                        rng.Interior.ColorIndex = 22
                        str1 = str1 & ConvertToAlpha(cstart + 7) & Konv.ObjVoStr(rstart + 1 + iRow) & "+"
                    Next

                    rng = ExcelSheet.Range(ConvertToAlpha(cstart + 7) & CInt(rstart + rowCount + 1), ConvertToAlpha(cstart + columnCount - 1) & CInt(rstart + rowCount + 1))
                    ' One relative formula is written across the range from column cstart + 7 to
                    ' the last column. Excel shifts the column of each reference per cell, so
                    ' every column sums its own subtotal rows.
                    rng.Formula = "=" & str1.TrimEnd("+"c)
                    rng.Font.Bold = True

                    rng = ExcelSheet.Range(ConvertToAlpha(cstart) & CInt(rstart + rowCount + 1), ConvertToAlpha(cstart) & CInt(rstart + rowCount + 1))
                    rng.Value = "Vkupno za KUPUVACI :"

                    ' The first data row, rstart + 1, also gets colour 22, matching the rows that
                    ' follow each subtotal.
                    rng = ExcelSheet.Range(ConvertToAlpha(cstart) & CInt(rstart + 1), ConvertToAlpha(cstart + columnCount - 1) & CInt(rstart + 1))
                    rng.Interior.ColorIndex = 22

                Catch Excs As System.Runtime.InteropServices.COMException
                    ' A COM error in the title or summary block shows a message and skips the rest
                    ' of that block. Later tables are still written.
                    MsgBox(Excs.Message)
                End Try

                ' The row count is saved before rowCount is reused for the next table. This lets
                ' the grand total find the customer total row.
                vkBrojKolona = rowCount
            Else
                rstart = Konv.ObjVoInt(Right(lsStartCell, 1))
                cstart = ConvertToInteger(Left(lsStartCell, 1))

                lArrSummaryColumns = ArrSumNeKumul
                If i = 1 Then


                    Try
                        ' The second table's header goes 20 rows below the row equal to the first
                        ' table's row count. For example, with 30 customer rows the supplier
                        ' header lands on row 50, and it has no title rows.
                        rstart = vkBrojKolona + 20
                        cstart = ConvertToInteger(Left(orgRedStart, 1))
                    Catch ex As Exception

                    End Try


                End If

                currentTable = PrvDataSet.Tables(i)

                rowCount = PrvDataSet.Tables(i).Rows.Count
                columnCount2 = PrvDataSet.Tables(i).Columns.Count

                ' This is the same row guard as the first table, using columnCount2. columnCount
                ' stays free for nothing else here, but the two tables may have different widths.
                For j As Integer = 0 To If(rowCount > 0, columnCount2, 0) - 1

                    rng = ExcelSheet.Range(ExcelSheet.Cells(rstart + 1, cstart + j), ExcelSheet.Cells(rstart + rowCount, cstart + j))

                    'Put the values from the new data column into the new range in the Excel Sheet.
                    rng.Value = CreateArray(currentTable.Rows(0)(j), currentTable, j)

                    'Format the values.
                    If j > 5 Then
                        rng.NumberFormat = "0.0"
                    Else
                        rng.NumberFormat = "@"
                    End If

                Next

                Dim HeadText(1, columnCount2) As String

                For k = 0 To columnCount2 - 1
                    HeadText(0, k) = currentTable.Columns(k).ColumnName.ToString
                Next

                'header area
                rng = ExcelSheet.Range(lsStartCell, ExcelSheet.Cells(rstart, cstart + columnCount2 - 1))

                ' The header range is rebuilt from rstart and cstart, because lsStartCell still
                ' points at the first table's start.
                rng = ExcelSheet.Range(ConvertToAlpha(cstart) & CInt(rstart), ConvertToAlpha(cstart + columnCount2 - 1) & CInt(rstart))

                Try
                    rng.Value2 = HeadText

                    rng.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium, Excel.XlColorIndex.xlColorIndexAutomatic)
                Catch ex As System.Runtime.InteropServices.COMException

                End Try

                'borders
                rng = ExcelSheet.Range(ExcelSheet.Cells(rstart, cstart), ExcelSheet.Cells(rstart + rowCount + 1, cstart + columnCount2 - 1))
                Try
                    rng.Borders.Weight = Excel.XlBorderWeight.xlThin
                    rng.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlThick, Excel.XlColorIndex.xlColorIndexAutomatic)
                    rng.EntireColumn.AutoFit()
                Catch ex As System.Runtime.InteropServices.COMException
                End Try


                rng = ExcelSheet.Range(lsStartCell, ExcelSheet.Cells(rstart, cstart + columnCount2 - 1))
                Try
                    'fix header
                    rng = ExcelSheet.Range(ConvertToAlpha(cstart) & CInt(rstart), ConvertToAlpha(cstart + columnCount2 - 1) & CInt(rstart + rowCount + 10))
                    rng.EntireColumn.AutoFit()


                    rng = ExcelSheet.Range(ConvertToAlpha(cstart) & CInt(rstart), ConvertToAlpha(cstart + columnCount2 - 1) & CInt(rstart))
                    rng.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium, Excel.XlColorIndex.xlColorIndexAutomatic)
                    rng.WrapText = True
                    rng.Font.Bold = True
                    rng.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter

                    Dim str1 As String
                    Dim iAlp, iRow As Integer
                    iAlp = 0
                    iRow = 0
                    ' Sum3 marks rows in the second table by the same running-offset rule as Sum1.
                    For iAlp = 0 To Sum3.Count - 1
                        If iAlp = 0 Then
                            iRow = iRow + Konv.ObjVoInt(Sum3(iAlp))
                        Else
                            iRow = iRow + 1 + Konv.ObjVoInt(Sum3(iAlp))
                        End If
                        rng = ExcelSheet.Range(ConvertToAlpha(cstart + 1) & CInt(rstart + 1 + iRow), ConvertToAlpha(cstart + columnCount2 - 1) & CInt(rstart + 1 + iRow))
                        rng.Interior.ColorIndex = 35
                        rng.Font.Bold = True

                    Next

                    iRow = 0
                    str1 = ""
                    'for konto
                    For iAlp = 0 To Sum4.Count - 1
                        If iAlp = 0 Then
                            iRow = iRow + Konv.ObjVoInt(Sum4(iAlp))
                        Else
                            iRow = iRow + 1 + Konv.ObjVoInt(Sum4(iAlp))
                        End If
                        rng = ExcelSheet.Range(ConvertToAlpha(cstart) & CInt(rstart + 1 + iRow), ConvertToAlpha(cstart + columnCount2 - 1) & CInt(rstart + 1 + iRow))
                        rng.Interior.ColorIndex = 36
                        rng.Font.Bold = True


                        rng = ExcelSheet.Range(ConvertToAlpha(cstart) & CInt(rstart + 2 + iRow), ConvertToAlpha(cstart + columnCount2 - 1) & CInt(rstart + 2 + iRow))
                        rng.Interior.ColorIndex = 22
                        str1 = str1 & ConvertToAlpha(cstart + 7) & Konv.ObjVoStr(rstart + 1 + iRow) & "+"

                    Next

                    rng = ExcelSheet.Range(ConvertToAlpha(cstart + 7) & CInt(rstart + rowCount + 1), ConvertToAlpha(cstart + columnCount2 - 1) & CInt(rstart + rowCount + 1))
                    rng.Formula = "=" & str1.TrimEnd("+"c)

                    rng.Font.Bold = True


                    rng = ExcelSheet.Range(ConvertToAlpha(cstart) & CInt(rstart + rowCount + 1), ConvertToAlpha(cstart) & CInt(rstart + rowCount + 1))
                    rng.Value = "Vkupno za DOBAVUVACI :"
                    rng.Font.Bold = True

                    ' The grand total goes two rows under the supplier total, leaving one blank
                    ' row between them.
                    rng = ExcelSheet.Range(ConvertToAlpha(cstart + 7) & CInt(rstart + rowCount + 3), ConvertToAlpha(cstart + columnCount2 - 1) & CInt(rstart + rowCount + 3))
                    ' The grand total adds the supplier total row to the customer total row of the
                    ' same column, which sits at the first table's start row + n + 1.
                    rng.Formula = "=" & ConvertToAlpha(cstart + 7) & CInt(Konv.ObjVoInt(Right(lsStartCell, 1)) + vkBrojKolona + 1) & "+" & ConvertToAlpha(cstart + 7) & CInt(rstart + rowCount + 1)
                    rng.Font.Bold = True

                    ' The medium border and bold font set the grand total row apart from the table
                    ' above it.
                    rng = ExcelSheet.Range(ConvertToAlpha(cstart) & CInt(rstart + rowCount + 3), ConvertToAlpha(cstart + columnCount2 - 1) & CInt(rstart + rowCount + 3))
                    rng.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium, Excel.XlColorIndex.xlColorIndexAutomatic)
                    rng.Font.Bold = True

                    rng = ExcelSheet.Range(ConvertToAlpha(cstart) & CInt(rstart + 1), ConvertToAlpha(cstart + columnCount2 - 1) & CInt(rstart + 1))
                    rng.Interior.ColorIndex = 22

                    rng = ExcelSheet.Range(ConvertToAlpha(cstart) & CInt(rstart + rowCount + 3), ConvertToAlpha(cstart) & CInt(rstart + rowCount + 3))
                    rng.Value = "Vkupno :"

                Catch Excs As System.Runtime.InteropServices.COMException
                    MsgBox(Excs.Message)
                End Try

            End If
        Next
        Catch
            ' ExcelApp is Nothing if the failure came before Excel started. Otherwise alerts are
            ' turned off, so Quit discards the unsaved workbook without prompting.
            If ExcelApp IsNot Nothing Then
                ExcelApp.DisplayAlerts = False
                ExcelApp.Quit()
            End If
            ' The failure path restores the plain original culture, without the separator override
            ' applied on the normal path.
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo(currentCulture)
            Throw
        End Try


        ' The workbook is never saved. It is handed to the user in a visible Excel window, and
        ' only this method's reference is dropped.
        ExcelApp.Visible = True
        ExcelApp = Nothing

        ' The original culture is rebuilt, but its whole number format is replaced by a fresh
        ' NumberFormatInfo with "." decimal and "," group separators. Later number formatting on
        ' this thread differs from the caller's culture wherever those differ.
        Dim Orig11 As New System.Globalization.CultureInfo(currentCulture)
        Dim numFormat As New System.Globalization.NumberFormatInfo
        numFormat.CurrencyDecimalSeparator = "."
        numFormat.CurrencyGroupSeparator = ","
        numFormat.NumberDecimalSeparator = "."
        numFormat.NumberGroupSeparator = ","
        Orig11.NumberFormat = numFormat

        System.Threading.Thread.CurrentThread.CurrentCulture = Orig11

    End Sub

End Class

End Namespace
