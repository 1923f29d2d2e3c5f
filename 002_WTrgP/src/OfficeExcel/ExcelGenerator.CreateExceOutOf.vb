' Builds a stock report in Excel with two sections, out-of-stock and critical stock.
' SmestiVoTabelaOutOf splits the rows of the first table of a source DataSet on DenoviZal into two
' tables with fixed report columns. CreateExceOutOf writes each table of a DataSet onto one
' worksheet through Excel COM interop, placing the second table below the first and adding
' headers, borders, number formats and title labels. While the sheet is built, the thread culture
' is switched to en-US, and it is restored afterwards in the Finally block.
Imports System.Math
Imports WTrgP.Konverzija
Imports WTrgP.BazaPodataka.BazaNaPodatoci
Imports WTrgP.Dtp.Datum
Imports WTrgP.Dtp
Imports WTrgP.Grid
Imports WTrgP.BazaPodataka
Imports WTrgP.BazaPodataka.Porakja
Imports WTrgP.BazaPodataka.ModelNaPodatoci
Imports WTrgP.Zem

Namespace OfficeExcel
Partial Public Class ExcelGenerator

    ''' <summary>
    ''' Opens a new Excel instance with a single sheet and writes every table of PrvDataSet into it,
    ''' starting at lsStartCell. The datum parameter is not read. The layout for table 0 places
    ''' labels up to five rows above its header row, so those addresses are only valid when the
    ''' start row is 6 or higher. Otherwise Excel raises a COMException, which the handler at the
    ''' end of the formatting block shows in a message box.
    ''' </summary>
    Sub CreateExceOutOf(ByRef PrvDataSet As DataSet, ByVal datum As Date, ByVal PrikOrgEd As String, _
                                                   ByVal PrikKom As String, Optional ByVal lsStartCell As String = "A1")

        Dim ls_RedStart As Int32, lMsStart As Int32, RowsCount As Integer, lsKol As String
        Dim j As Int32, i As Int32

        ' The culture name is saved so that the Finally block can rebuild the culture from it.
        Dim lsCurrentCulture As String = System.Threading.Thread.CurrentThread.CurrentCulture.ToString
        ' LCIDs are compared, so any culture other than en-US is replaced.
        If System.Threading.Thread.CurrentThread.CurrentCulture.LCID <> New System.Globalization.CultureInfo("en-US").LCID Then
            Dim lCulture As New System.Globalization.CultureInfo("en-US")
            System.Threading.Thread.CurrentThread.CurrentCulture = lCulture
        End If
        Try

        'Pokazi Excel
        Dim oXlApp As Excel.Application = New Excel.ApplicationClass()
        ' This must be set before Workbooks.Add, so the new workbook is created with only one
        ' sheet.
        oXlApp.SheetsInNewWorkbook = 1
        Dim oXlBook As Excel.Workbook = oXlApp.Workbooks.Add

        Dim oXlSheet As Excel.Worksheet = oXlBook.Sheets(1)
        oXlSheet.Name = "TELNEVEX REPORT"

        lsKol = Right(lsStartCell, 1)
        Dim lXlRange As Excel.Range
        Dim lsRedStart As String = lsStartCell
        ' j0 is the base row that positions the second table. RowsCount from the previous table
        ' and a gap of 9 rows are added to it.
        Dim j0 As Int32 = 6

        i = 0
        For i = 0 To PrvDataSet.Tables.Count - 1
            ' The start cell is read one character at a time: the last character is the header row
            ' and the first is the column. This only works for a single-letter column and a
            ' single-digit row, such as "A6".
            lMsStart = ObjVoInt(Right(lsStartCell, 1))
            ls_RedStart = ConvertToInteger(Left(lsStartCell, 1))

            lArrSummaryColumns = ArrSumNeKumul

            If i = 1 Then
                lArrSummaryColumns = ArrSumNeKumul
                ' RowsCount still holds the row count of table 0 here. For example, with 20 rows
                ' j0 becomes 6 + 20 + 9 = 35, so table 1 starts at the same column in row 35. Its
                ' title row 33 then sits well below table 0, which ends at row 26.
                j0 = j0 + (RowsCount + 9)
                lsStartCell = Strings.Left(lsRedStart, 1) & j0
                Try
                    lMsStart = j0
                    ls_RedStart = ConvertToInteger(Strings.Left(lsRedStart, 1))
                Catch ex As Exception

                End Try


            End If
            Dim ods As DataTable = PrvDataSet.Tables(i)
            ' SmestiVoTabelaOutOf always adds at least one row, so ods.Rows(0) below exists for
            ' its output.
            RowsCount = PrvDataSet.Tables(i).Rows.Count
            Dim ColumnsCount As Integer = PrvDataSet.Tables(i).Columns.Count

            For j = 0 To ColumnsCount - 1

                ' Each column's data is written as one vertical block under the header row, with
                ' one Excel call per column rather than one per cell.
                lXlRange = oXlSheet.Range(oXlSheet.Cells(lMsStart + 1, ls_RedStart + j), _
                                                oXlSheet.Cells(lMsStart + RowsCount, ls_RedStart + j))


                lXlRange.Value = CreateArray(ods.Rows(0)(j), ods, j)


                ' The first two columns (code and name) stay General, and every later column gets
                ' one decimal place.
                If j > 1 Then
                    lXlRange.NumberFormat = "0.0"
                Else
                    lXlRange.NumberFormat = "General"
                End If

            Next


            ' The array has two rows, but only row 0 is filled. Because the target range is a
            ' single row, only that row reaches the sheet.
            Dim arrHeader(1, ColumnsCount) As String
            For j = 0 To ColumnsCount - 1
                arrHeader(0, j) = ods.Columns(j).ColumnName.ToString
            Next


            ' This is the header row, from the start cell to the last column in row lMsStart.
            lXlRange = oXlSheet.Range(lsStartCell, oXlSheet.Cells(lMsStart, ls_RedStart + ColumnsCount - 1))
            Try
                lXlRange.Value2 = arrHeader
                lXlRange.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlThick, Excel.XlColorIndex.xlColorIndexAutomatic)
                lXlRange.Font.Bold = True

                ' The header fill uses palette index 3 for the first table and 6 for the second.
                ' Any later table keeps the default fill.
                If i = 0 Then
                    lXlRange.Interior.ColorIndex = 3
                Else
                    If i = 1 Then
                        lXlRange.Interior.ColorIndex = 6
                    End If
                End If

            Catch ex As Runtime.InteropServices.COMException

            End Try


            ' This covers the header and all data rows, so the thin inner grid and thick outline
            ' frame the whole table. AutoFit here also widens columns to fit the data.
            lXlRange = oXlSheet.Range(lsStartCell, oXlSheet.Cells(lMsStart + RowsCount, ls_RedStart + ColumnsCount - 1))
            Try
                lXlRange.Borders.Weight = Excel.XlBorderWeight.xlThin
                lXlRange.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlThick, Excel.XlColorIndex.xlColorIndexAutomatic)
                lXlRange.EntireColumn.AutoFit()
            Catch ex As Runtime.InteropServices.COMException

            End Try


            lXlRange = oXlSheet.Range(lsStartCell, oXlSheet.Cells(lMsStart, ls_RedStart + ColumnsCount - 1))
            Try
                ' The range is rebuilt from column letters so that the data body, without the
                ' header, gets palette fill 15 and font index 11.
                lXlRange = oXlSheet.Range(ConvertToAlpha(ls_RedStart) & lMsStart + 1, ConvertToAlpha(ls_RedStart + ColumnsCount - 1) & lMsStart + RowsCount)
                lXlRange.Interior.ColorIndex = 15
                lXlRange.Font.ColorIndex = 11


                'Matrix

                If i = 0 Then ' red od out of stock
                    'Datum
                    lXlRange = oXlSheet.Range(ConvertToAlpha(ls_RedStart + 2) & lMsStart + 1, ConvertToAlpha(ls_RedStart + 2) & lMsStart + RowsCount)
                    ' In the out-of-stock table the third column holds the "out of stock since"
                    ' text.
                    lXlRange.NumberFormat = "dd.mm.yyy"
                    lXlRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter

                    '//////////////////////////////////////////////////////////////////////////////////////////
                    'Prazni merged celijainscipcija
                    '///////////////////////////////////////////////////////////////////////////////////////////////
                    lXlRange = oXlSheet.Range(ConvertToAlpha(ls_RedStart) & lMsStart - 2, ConvertToAlpha(ls_RedStart + ColumnsCount - 1) & lMsStart - 2)
                    ' The title row is two rows above the header and is merged across every column
                    ' of the table.
                    lXlRange.Clear()
                    lXlRange.Merge()
                    lXlRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
                    lXlRange.Font.Size = 16
                    lXlRange.Font.Bold = True
                    lXlRange.Value = "OUT OF STOCKLIST - TELNEVEX PRODUCTS"

                    'Direkcija
                    lXlRange = oXlSheet.Range(ConvertToAlpha(ls_RedStart) & lMsStart - 4, ConvertToAlpha(ls_RedStart + 1) & lMsStart - 4)
                    ' These three labels are merged over the first two columns: date five rows
                    ' above the header, PrikOrgEd four rows above and PrikKom three rows above.
                    lXlRange.Clear()
                    lXlRange.Merge()
                    lXlRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
                    lXlRange.Font.Size = 10
                    lXlRange.Font.Bold = True
                    lXlRange.Value = PrikOrgEd


                    'Komerciala
                    lXlRange = oXlSheet.Range(ConvertToAlpha(ls_RedStart) & lMsStart - 3, ConvertToAlpha(ls_RedStart + 1) & lMsStart - 3)
                    lXlRange.Clear()
                    lXlRange.Merge()
                    lXlRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
                    lXlRange.Font.Size = 10
                    lXlRange.Font.Bold = True
                    lXlRange.Value = PrikKom

                    'Datuum
                    lXlRange = oXlSheet.Range(ConvertToAlpha(ls_RedStart) & lMsStart - 5, ConvertToAlpha(ls_RedStart + 1) & lMsStart - 5)
                    lXlRange.Clear()
                    lXlRange.Merge()
                    lXlRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
                    lXlRange.Font.Size = 10
                    lXlRange.Font.Bold = True
                    ' The date is turned into text through the thread culture, which is en-US at
                    ' this point.
                    lXlRange.Value = "Date : " & Date.Today.Date


                Else
                    If i = 1 Then
                        'Datum
                        lXlRange = oXlSheet.Range(ConvertToAlpha(ls_RedStart + 3) & lMsStart + 1, ConvertToAlpha(ls_RedStart + 3) & lMsStart + RowsCount)
                        ' In the critical-stock table the date is the fourth column, "Potential
                        ' out of stock date".
                        lXlRange.NumberFormat = "dd.mm.yyy"
                        lXlRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter

                        'CRITICAL STOCKLIST label
                        lXlRange = oXlSheet.Range(ConvertToAlpha(ls_RedStart) & lMsStart - 2, ConvertToAlpha(ls_RedStart + ColumnsCount - 1) & lMsStart - 2)
                        lXlRange.Clear()
                        lXlRange.Merge()
                        lXlRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
                        lXlRange.Font.Size = 16
                        lXlRange.Font.Bold = True
                        lXlRange.Value = "CRITICAL STOCK - less then 10 days"

                    End If
                End If

            Catch ex As Runtime.InteropServices.COMException

                ' Only errors from the formatting and label block are reported. Errors in the
                ' earlier header and border blocks are swallowed silently.
                MsgBox(ex.Message)

            End Try


            Try
            Catch ex As System.Runtime.InteropServices.COMException
            End Try

            ' This is set on every pass, so Excel is shown as soon as the first table is done.
            oXlApp.Visible = True

        Next i

        ' Only the reference is dropped. The visible Excel instance and workbook stay open for the
        ' user.
        oXlApp = Nothing

        Finally
        ' The culture is rebuilt from its name, but a new NumberFormatInfo replaces its number
        ' settings. The thread ends with "." as the decimal and "," as the group separator,
        ' whatever it had before. This also runs when an exception is thrown earlier.
        Dim CultureInfo1 As System.Globalization.CultureInfo = New System.Globalization.CultureInfo(lsCurrentCulture)
        Dim nfi As System.Globalization.NumberFormatInfo = New System.Globalization.NumberFormatInfo
        nfi.CurrencyDecimalSeparator = "."
        nfi.CurrencyGroupSeparator = ","
        nfi.NumberDecimalSeparator = "."
        nfi.NumberGroupSeparator = ","
        CultureInfo1.NumberFormat = nfi
        System.Threading.Thread.CurrentThread.CurrentCulture = CultureInfo1
        End Try
    End Sub

    ''' <summary>
    ''' Returns a new DataSet whose table order matches the layout CreateExceOutOf applies for i = 0
    ''' (out of stock) and i = 1 (critical stock). Only the first table of NeSredDs is read.
    ''' </summary>
    Function SmestiVoTabelaOutOf(ByVal NeSredDs As DataSet) As DataSet
        Dim i As Integer
        Dim PaletniTransakcii As New DataSet
        Dim datum As String
        ' All columns are untyped, so dates and day counts are stored as text.
        PaletniTransakcii.Tables.Add("OuOfStock")
        PaletniTransakcii.Tables.Add("CriticalStock")

        PaletniTransakcii.Tables("OuOfStock").Columns.Add("Article Code")
        PaletniTransakcii.Tables("OuOfStock").Columns.Add("Article")
        PaletniTransakcii.Tables("OuOfStock").Columns.Add("""Out Of Stock"" Since")
        PaletniTransakcii.Tables("OuOfStock").Columns.Add("Expected ""Back In Stock""")
        PaletniTransakcii.Tables("OuOfStock").Columns.Add("No.Of OOS days")
        PaletniTransakcii.Tables("OuOfStock").Columns.Add("Remarks")
        PaletniTransakcii.Tables("OuOfStock").Columns.Add("Reason Code")

        PaletniTransakcii.Tables("CriticalStock").Columns.Add("Article Code")
        PaletniTransakcii.Tables("CriticalStock").Columns.Add("Article")
        PaletniTransakcii.Tables("CriticalStock").Columns.Add("Remaining stock in days")
        PaletniTransakcii.Tables("CriticalStock").Columns.Add("Potential out of stock date")
        PaletniTransakcii.Tables("CriticalStock").Columns.Add("Expected replenishment date")
        PaletniTransakcii.Tables("CriticalStock").Columns.Add("Expected OOS days")
        PaletniTransakcii.Tables("CriticalStock").Columns.Add("Remarks")
        PaletniTransakcii.Tables("CriticalStock").Columns.Add("Reason Code")
        For i = 0 To NeSredDs.Tables(0).Rows.Count - 1
            ' A DenoviZal value of 0 sends the row to the out-of-stock table. Any other value
            ' sends it to the critical-stock table.
            If ObjVoInt(NeSredDs.Tables(0).Rows(i)("DenoviZal")) = 0 Then

                datum = ObjVoStr(NeSredDs.Tables(0).Rows(i)("BezZalOd"))
                ' Longer date text keeps only its first 10 characters. For example, a 19-character
                ' date with a time part is cut down to its date part.
                If datum.Length > 10 Then
                    Try
                        datum = datum.Substring(0, 10)
                    Catch ex As Exception
                    End Try
                End If
                ' Only three of the seven columns are filled. The expected date, day count,
                ' remarks and reason code stay empty.
                PaletniTransakcii.Tables("OuOfStock").Rows.Add(New Object() {NeSredDs.Tables(0).Rows(i)("Sifra_Art"), NeSredDs.Tables(0).Rows(i)("ImeArt"), datum})
            Else
                datum = ObjVoStr(NeSredDs.Tables(0).Rows(i)("ZalihaDo"))
                If datum.Length > 10 Then
                    Try
                        datum = datum.Substring(0, 10)
                    Catch ex As Exception

                    End Try
                End If
                ' The day count is copied as text into "Remaining stock in days", followed by
                ' ZalihaDo as the potential out-of-stock date.
                PaletniTransakcii.Tables("CriticalStock").Rows.Add(New Object() {NeSredDs.Tables(0).Rows(i)("Sifra_Art"), NeSredDs.Tables(0).Rows(i)("ImeArt"), ObjVoStr(NeSredDs.Tables(0).Rows(i)("DenoviZal")), datum})
            End If
        Next
        ' An empty table gets a placeholder row of blanks, so the Excel writer still has a first
        ' row and draws a one-row body.
        If PaletniTransakcii.Tables("OuOfStock").Rows.Count < 1 Then
            PaletniTransakcii.Tables("OuOfStock").Rows.Add(New Object() {" ", " "})
        End If

        If PaletniTransakcii.Tables("CriticalStock").Rows.Count < 1 Then
            PaletniTransakcii.Tables("CriticalStock").Rows.Add(New Object() {" ", " "})
        End If

        Return PaletniTransakcii
    End Function

End Class
End Namespace
