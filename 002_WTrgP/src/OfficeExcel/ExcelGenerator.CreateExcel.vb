' Builds a one-sheet Excel summary report through COM automation from a DataSet whose tables come
' in pairs. Each even table and the odd table after it sit side by side, and the pairs are stacked
' downward. For every table the method writes the column values, a bold header row and a totals
' row. It then adds pair-specific header bands, group subtotals, growth percentages or shares; the
' last two refer back to cells of earlier blocks by row arithmetic, so tables must be processed in
' index order and with equal row counts. Class state (KojIzvestaj, PoSto, wDaliTrade, ArrGrSum and
' the two summary-column arrays) chooses titles, formats and formulas, and the thread culture is
' held at en-US for the run and restored in the Finally block.
Imports System.Globalization
Imports System.Threading
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Core
Imports Excel
Imports Microsoft.Win32

Namespace OfficeExcel

    Partial Public Class ExcelGenerator

        ''' <summary>
        ''' PrvDataSet supplies the tables in fixed order: 0 and 1, 2 and 3, 4 and 5, 6 and 7 form
        ''' the pairs that the Select Case below handles. lsStartCell gives the header cell of table
        ''' 0. Only its first character is read as the column and its last character as the row, so
        ''' "C7" gives column C and row 7, while "A12" is read as row 2. datum supplies the month,
        ''' day and years used in titles and bands.
        ''' </summary>
        Public Sub CreateExcel(ByRef PrvDataSet As DataSet, ByVal KojIzv As String, ByVal datum As Date, Optional ByVal lsStartCell As String = "A1")
            ' dz only serves as the True value that wDaliTrade is compared with before the
            ' row-wise formulas are written.
            Dim dz As Boolean = True
            ' liNumek is the header row of the current pair. It moves down by the row count of the
            ' table just written plus 9 each time a new pair starts.
            Dim liNumek As Integer
            Dim lbt As Excel.Application = Nothing
            Dim lbk As Excel.Workbook
            Dim lbs As Excel.Worksheet
            Dim lvs As String
            Dim lvssrz As String
            Dim ljsr As Excel.Range
            Dim liColloop As Integer
            ' liRedovi and liColumns keep the counts of the previous table until they are
            ' overwritten. The position of the next table is computed from them before that
            ' happens.
            Dim liRedovi As Integer
            Dim liColumns As Integer
            Dim saveculture As String
            Dim lsRedica As Integer
            Dim lsTabela As Integer
            ' liArrSum is the running row offset of the current subtotal row below the header.
            Dim liArrSum As Integer
            Dim liArrSumLoop As Integer
            ' Each lvsTotalTab string collects "+Address" terms for the subtotal cells of one
            ' table (0 to 3). They start as Nothing and are only appended to.
            Dim lvsTotalTab0 As String
            Dim lvsTotalTab1 As String
            Dim lvsTotalTab2 As String
            Dim lvsTotalTab3 As String
            ' LeftCol, LeftCol2 and RightCol hold A1 addresses inside earlier blocks, read by the
            ' percentage formulas of tables 4 to 7.
            Dim LeftCol As String
            Dim LeftCol2 As String
            Dim RightCol As String
            Dim StartCell As String
            Dim EndCell As String

            'promenlivi za smestuvanje bukvalen broj na prvata kolona
            Dim lsFirstNum As String
            'promenliva za smestuvanje broj na prviot red
            Dim liFirstRow As Integer
            'prvata kolona smestena vo broj
            Dim liCOLF As Integer


            ' The culture name is saved first so that the Finally block can restore it by name.
            saveculture = System.Threading.Thread.CurrentThread.CurrentCulture.ToString
            ' The culture is compared by LCID, so it is only replaced when it differs from en-US.
            ' Excel automation calls and the joining of numbers into formula strings then run
            ' under en-US rules.
            If System.Threading.Thread.CurrentThread.CurrentCulture.LCID <> New System.Globalization.CultureInfo("en-US").LCID Then
                System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
            End If


            ' All the work after the culture switch sits in this Try so that the Finally block
            ' runs on any exception. There is no Catch at this level, so errors still reach the
            ' caller after cleanup.
            Try
            ' Starts a new Excel instance, which stays hidden until the check at the bottom of the
            ' loop sets Visible.
            lbt = New Excel.ApplicationClass

            ' With one sheet per new workbook, Sheets(1) is the only sheet, and every table lands
            ' on it.
            lbt.SheetsInNewWorkbook = 1
            lbk = lbt.Workbooks.Add
            lbs = CType(lbk.Sheets(1), Excel.Worksheet)
            With lbs
                .Name = "SUMMARY REPORT"
            End With


            ' Right takes only the last character, so the start row is always read as a single
            ' digit.
            lvssrz = Right(lsStartCell, 1) 'dodadeno da go vcita brojot na redicata

            ' lvs keeps the original start cell, because lsStartCell is rewritten for each table
            ' and every even table takes its column letter from lvs.
            lvs = lsStartCell
            liNumek = Konv.ObjVoInt(lvssrz)

            'PrvDataSet ja sodrzi celata tabela so podatoci
            For lsTabela = 0 To PrvDataSet.Tables.Count - 1

                ' For table 0 these three lines give the final position. For later tables they are
                ' recomputed from the lsStartCell of the previous iteration and then adjusted by
                ' the branch below.
                liFirstRow = Konv.ObjVoInt(Right(lsStartCell, 1)) 'gi zema brojovi pred okreganje
                lsFirstNum = Left(lsStartCell, 1)
                liCOLF = ConvertToInteger(lsFirstNum)
                ' Tables use the ArrSumNeKumul columns by default; only odd tables switch to
                ' ArrSumKumul.
                lArrSummaryColumns = ArrSumNeKumul
                ' An even table after table 0 starts a new pair below the previous one. liRedovi
                ' still holds the row count of the table just written, so with a header at row 5
                ' and 10 rows per table the next header lands at 5 + 10 + 9 = 24. That leaves room
                ' for the totals row and for the bands written above each header.
                If ((lsTabela Mod 2) = 0) AndAlso (lsTabela <> 0) Then
                    lArrSummaryColumns = ArrSumNeKumul
                    liNumek = liNumek + (liRedovi + 9)
                    lsStartCell = Left(lvs, 1) & liNumek
                    ' Any exception from ConvertToInteger is swallowed, and liFirstRow has already
                    ' been set by then.
                    Try
                        liFirstRow = liNumek
                        liCOLF = ConvertToInteger(Left(lvs, 1))
                    Catch ex As Exception

                    End Try
                ElseIf ((lsTabela Mod 2) <> 0) AndAlso (lsTabela <> 0) Then
                    ' An odd table sits to the right of its even partner on the same header row.
                    ' liCOLF was just reset to the partner's first column from lsStartCell, and
                    ' adding the partner's column count puts this table right after the partner's
                    ' last column.
                    lArrSummaryColumns = ArrSumKumul
                    liCOLF = liCOLF + liColumns
                    liFirstRow = liNumek
                    ' ConvertToAlpha's result is joined with the row to form an A1 start cell,
                    ' which the header and border ranges below use.
                    lsStartCell = ConvertToAlpha(liCOLF) & liFirstRow
                End If
                Dim lsMyDt As DataTable = PrvDataSet.Tables.Item(lsTabela)


                ' The counts are read only after the position is fixed, because the offsets above
                ' still need the previous table's counts.
                liRedovi = PrvDataSet.Tables.Item(lsTabela).Rows.Count
                liColumns = PrvDataSet.Tables.Item(lsTabela).Columns.Count


                ' Each column is written as one block, from the row under the header down to the
                ' last data row.
                For liColloop = 0 To liColumns - 1
                    ljsr = lbs.get_Range(lbs.Cells(liFirstRow + 1, liCOLF + liColloop), lbs.Cells(liFirstRow + liRedovi, liCOLF + liColloop))

                    ' Skipped for an empty table, whose range would otherwise run from below the
                    ' header back up to the header row.
                    If liRedovi > 0 Then ljsr.Value = CreateArray(lsMyDt.Rows(0).Item(liColloop), lsMyDt, liColloop)

                    'sega da obideme del od Formatiranje
                    If liColloop > 1 Then
                        ljsr.NumberFormat = "0.0"
                    Else
                        ljsr.NumberFormat = "General"
                    End If

                Next liColloop
                '--------------------------------------Podatocite od Tabelata Kopirani-------------------------------------
                Dim lsArre(1, liColumns) As String
                ' lsArre is declared as 2 by liColumns + 1, but only row 0 is filled. The header
                ' range below is one row of liColumns cells, so Excel takes just the matching
                ' top-left part of the array.
                For liColloop = 0 To liColumns - 1
                    lsArre(0, liColloop) = lsMyDt.Columns.Item(liColloop).ColumnName.ToString
                Next liColloop
                ljsr = lbs.get_Range(lsStartCell, lbs.Cells(liFirstRow, liCOLF + liColumns - 1))
                ' Styling errors here and in the later COMException blocks are ignored, so a table
                ' is never abandoned over formatting.
                Try
                    ljsr.Value2 = lsArre
                    ljsr.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlThick)
                    ljsr.Font.Bold = True
                    ljsr.Interior.ColorIndex = 48
                Catch ex As COMException
                End Try


                ' One SUM per summary column goes into the totals row right below the data. With
                ' header row 5, 10 data rows and summary offset 3, the cell in column liCOLF + 3,
                ' row 16 sums rows 6 to 15 of that column.
                For liColloop = 0 To lArrSummaryColumns.Length - 1
                    ljsr = lbs.get_Range(lbs.Cells(liFirstRow + liRedovi + 1, liCOLF + lArrSummaryColumns(liColloop)), lbs.Cells(liFirstRow + liRedovi + 1, liCOLF + lArrSummaryColumns(liColloop)))

                    Try
                        ljsr.Formula = "=SUM(" & ConvertToAlpha(liCOLF + lArrSummaryColumns(liColloop)) & liFirstRow + 1 & ":" & ConvertToAlpha(liCOLF + lArrSummaryColumns(liColloop)) & liFirstRow + liRedovi & ")"

                        ljsr.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlThick)
                        ljsr.Font.Bold = True
                    Catch ex As COMException
                    End Try

                Next liColloop
                ' After the loop, liColloop equals lArrSummaryColumns.Length, so liColloop - 1
                ' below names the last summary column. The range is the first summary column over
                ' all data rows. The formula is written for its first row and Excel shifts the
                ' relative row in each following cell, which gives one row-wise sum per data row.
                ljsr = lbs.get_Range(ConvertToAlpha(liCOLF + lArrSummaryColumns(0)) & liFirstRow + 1 & ":" & ConvertToAlpha(liCOLF + lArrSummaryColumns(0)) & liFirstRow + liRedovi)
                Try
                    ' When wDaliTrade is True, the first summary column gets the sum from offset 4
                    ' to offset 1, and the offset 4 column then gets the sum from the last summary
                    ' column to offset 5. Any exception, including an index past the end of
                    ' lArrSummaryColumns, is swallowed by the Catch, and the rest of this step is
                    ' skipped.
                    If wDaliTrade = dz Then
                        ljsr.Formula = "=SUM(" & ConvertToAlpha(liCOLF + lArrSummaryColumns(4)) & liFirstRow + 1 & " : " & ConvertToAlpha(liCOLF + lArrSummaryColumns(1)) & liFirstRow + 1 & ")"
                        ljsr.Interior.ColorIndex = 40
                        ljsr = lbs.get_Range(ConvertToAlpha(liCOLF + lArrSummaryColumns(4)) & liFirstRow + 1 & ":" & ConvertToAlpha(liCOLF + lArrSummaryColumns(4)) & liFirstRow + liRedovi)
                        ljsr.Formula = "=SUM(" & ConvertToAlpha(liCOLF + lArrSummaryColumns(liColloop - 1)) & liFirstRow + 1 & " : " & ConvertToAlpha(liCOLF + lArrSummaryColumns(5)) & liFirstRow + 1 & ")"

                    Else
                        ' Otherwise the first summary column becomes the row-wise sum from the
                        ' last summary column back to offset 1.
                        ljsr.Formula = "=SUM(" & ConvertToAlpha(liCOLF + lArrSummaryColumns(liColloop - 1)) & liFirstRow + 1 & " : " & ConvertToAlpha(liCOLF + lArrSummaryColumns(1)) & liFirstRow + 1 & ")"
                        ljsr.Interior.ColorIndex = 40
                    End If

                Catch ex As Exception
                End Try


                ' The totals row gets its own thick outline across all columns of the table.
                ljsr = lbs.get_Range(lbs.Cells(liFirstRow + liRedovi + 1, liCOLF), lbs.Cells(liFirstRow + liRedovi + 1, liCOLF + liColumns - 1))
                Try
                    ljsr.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlThick)
                Catch ex As COMException
                End Try

                ' The block from the header to the last data row gets thin inner lines, a thick
                ' outline and columns sized to fit. The totals row lies outside this range and
                ' keeps the outline set just above.
                ljsr = lbs.get_Range(lsStartCell, lbs.Cells(liFirstRow + liRedovi, liCOLF + liColumns - 1))

                Try
                    ljsr.Borders.Weight = Excel.XlBorderWeight.xlThin
                    ljsr.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlThick)
                    ljsr.EntireColumn.AutoFit()
                Catch ex As COMException
                End Try


                ' The first column, from header to totals row, shows codes padded with zeros: four
                ' digits for R and K reports, two otherwise. In even tables the subtotal loops
                ' later set two digits again on their own rows.
                ljsr = lbs.get_Range(ConvertToAlpha(liCOLF) & liFirstRow, ConvertToAlpha(liCOLF) & liFirstRow + liRedovi + 1)
                If KojIzvestaj = "R" OrElse KojIzvestaj = "K" Then
                    ljsr.NumberFormat = "0000"
                Else
                    ljsr.NumberFormat = "00"
                End If

                '-----------------------------------Podatocite na tabelata sumirani--------------------------------
                Select Case lsTabela
                    ' Both tables of a pair share one Case. The odd table gets a single header
                    ' band over its columns, the even table gets a merged Category cell plus a
                    ' band, and for R and K reports group subtotals are added.
                    Case 0, 1
                        ' Report titles are written only for table 0, on the rows 4 and 3 above
                        ' its header. They are merged across both tables of the first pair, from
                        ' liCOLF to liCOLF + lArrSummaryColumns(0) + liColumns - 1, so these cells
                        ' exist only when the start row is at least 5.
                        If KojIzvestaj = "K" AndAlso lsTabela = 0 Then
                            ljsr = lbs.get_Range(ConvertToAlpha(liCOLF) & liFirstRow - 4, ConvertToAlpha(liCOLF + lArrSummaryColumns(0) + liColumns - 1) & liFirstRow - 4)
                            ljsr.Font.Bold = True
                            ljsr.Merge()
                            ljsr.HorizontalAlignment = XlHAlign.xlHAlignCenter
                            ljsr.Value = "CHANNEL SUMMARY REPORT"


                            ljsr = lbs.get_Range(ConvertToAlpha(liCOLF) & liFirstRow - 3, ConvertToAlpha(liCOLF + lArrSummaryColumns(0) + liColumns - 1) & liFirstRow - 3)
                            ljsr.Font.Bold = True
                            ljsr.Merge()
                            ljsr.HorizontalAlignment = XlHAlign.xlHAlignCenter
                            ' The period runs from the first of datum's month to datum's day, so
                            ' day D of month M gives "Period : 1.M.Y. - D.M.Y." with Y the year.
                            ljsr.Value = "Period : 1." & datum.Month & "." & datum.Year & ". - " & datum.Day & "." & datum.Month & "." & datum.Year & "."

                        ElseIf KojIzvestaj = "R" AndAlso lsTabela = 0 Then
                            ' Same two title rows for the R report; only the title text differs.
                            ljsr = lbs.get_Range(ConvertToAlpha(liCOLF) & liFirstRow - 4, ConvertToAlpha(liCOLF + lArrSummaryColumns(0) + liColumns - 1) & liFirstRow - 4)
                            ljsr.Font.Bold = True
                            ljsr.Merge()
                            ljsr.HorizontalAlignment = XlHAlign.xlHAlignCenter
                            ljsr.Value = "AREA SUMMARY REPORT"

                            ljsr = lbs.get_Range(ConvertToAlpha(liCOLF) & liFirstRow - 3, ConvertToAlpha(liCOLF + lArrSummaryColumns(0) + liColumns - 1) & liFirstRow - 3)
                            ljsr.Font.Bold = True
                            ljsr.Merge()
                            ljsr.HorizontalAlignment = XlHAlign.xlHAlignCenter
                            ljsr.Value = "Period : 1." & datum.Month & "." & datum.Year & ". - " & datum.Day & "." & datum.Month & "." & datum.Year & "."

                        ElseIf KojIzvestaj = "T" AndAlso lsTabela = 0 Then
                            ' Same two title rows for the T report, which gets no subtotals
                            ' further down.
                            ljsr = lbs.get_Range(ConvertToAlpha(liCOLF) & liFirstRow - 4, ConvertToAlpha(liCOLF + lArrSummaryColumns(0) + liColumns - 1) & liFirstRow - 4)
                            ljsr.Font.Bold = True
                            ljsr.Merge()
                            ljsr.HorizontalAlignment = XlHAlign.xlHAlignCenter
                            ljsr.Value = "TRADE SUMMARY REPORT"

                            ljsr = lbs.get_Range(ConvertToAlpha(liCOLF) & liFirstRow - 3, ConvertToAlpha(liCOLF + lArrSummaryColumns(0) + liColumns - 1) & liFirstRow - 3)
                            ljsr.Font.Bold = True
                            ljsr.Merge()
                            ljsr.HorizontalAlignment = XlHAlign.xlHAlignCenter
                            ljsr.Value = "Period : 1." & datum.Month & "." & datum.Year & ". - " & datum.Day & "." & datum.Month & "." & datum.Year & "."



                        End If

                        If lsTabela = 1 Then 'Prva tabela ja iscrtuvame bezuslovno odr prasha dali postoi ustvari tabelata
                            'lsTabela = 1 zosto Otrkivanjeto zapochnuva od 0 a ne od 1
                            '-----Prv Top Header-----

                            ljsr = lbs.get_Range(ConvertToAlpha(liCOLF) & liFirstRow - 1, ConvertToAlpha(liCOLF + lArrSummaryColumns(0)) & liFirstRow - 1)
                            ' The band on the row above the header spans from the first column to
                            ' the first summary column. It labels the odd table's figures with the
                            ' year before datum.
                            ljsr.Interior.ColorIndex = 48
                            ljsr.Merge()
                            ljsr.Font.Bold = True
                            ljsr.HorizontalAlignment = XlHAlign.xlHAlignCenter
                            ljsr.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlThick)
                            ljsr.Value2 = "Sales 1.1." & datum.Year - 1

                            ' ArrGrSum holds group sizes, and each subtotal row sits one past the
                            ' end of its group. For sizes {3, 2}, liArrSum becomes 4 and then 7,
                            ' so rows liFirstRow + 4 and + 7 become subtotals of data rows +1 to
                            ' +3 and +5 to +6.
                            If KojIzvestaj = "R" Or KojIzvestaj = "K" Then
                                liArrSum = 0
                                For liArrSumLoop = 0 To ArrGrSum.Count - 1
                                    liArrSum = liArrSum + 1 + Konv.ObjVoInt(ArrGrSum(liArrSumLoop))
                                    ' The subtotal row is shaded from the first column up to the
                                    ' second-to-last column.
                                    ljsr = lbs.get_Range(ConvertToAlpha(liCOLF) & liFirstRow + liArrSum, ConvertToAlpha(liCOLF + liColumns - 2) & liFirstRow + liArrSum)
                                    ljsr.Interior.ColorIndex = 15
                                    ' In odd tables the sums start at the second column. The
                                    ' formula is written for the first cell, and its relative
                                    ' column shifts across the range.
                                    ljsr = lbs.get_Range(ConvertToAlpha(liCOLF + 1) & liFirstRow + liArrSum, ConvertToAlpha(liCOLF + liColumns - 2) & liFirstRow + liArrSum)
                                    ljsr.Formula = "=SUM(" & ConvertToAlpha(liCOLF + 1) & liFirstRow + liArrSum - Konv.ObjVoInt(ArrGrSum(liArrSumLoop)) & ":" & ConvertToAlpha(liCOLF + 1) & liFirstRow + liArrSum - 1 & ")"
                                    ' Each subtotal address is collected with a leading "+", for
                                    ' example "+B9+B12", for the totals formula after the loop.
                                    lvsTotalTab1 = lvsTotalTab1 & "+" & ConvertToAlpha(liCOLF + 1) & liFirstRow + liArrSum

                                Next liArrSumLoop
                                ' The totals row, from the second column to the last, is set to
                                ' the sum of the subtotal cells, which overwrites the column SUMs
                                ' written earlier. With an empty ArrGrSum, lvsTotalTab1 is still
                                ' Nothing, Substring throws, and the Catch keeps the earlier SUMs.
                                ljsr = lbs.get_Range(ConvertToAlpha(liCOLF + 1) & liFirstRow + liRedovi + 1, ConvertToAlpha(liCOLF + liColumns - 1) & liFirstRow + liRedovi + 1)
                                Try
                                    ljsr.Formula = "=" & lvsTotalTab1.Substring(1)
                                Catch ex As Exception
                                End Try
                            End If
                        Else
                            ' Clear empties the two column names in the header row before the
                            ' two-row merge over the first two columns, so the merged cell holds
                            ' only the Category text.
                            ljsr = lbs.get_Range(ConvertToAlpha(liCOLF) & liFirstRow - 1, ConvertToAlpha(liCOLF + 1) & liFirstRow)
                            ljsr.Clear()
                            ljsr.Merge()
                            ljsr.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlThick)
                            ljsr.Font.Bold = True
                            ljsr.HorizontalAlignment = XlHAlign.xlHAlignCenter
                            ljsr.Interior.ColorIndex = 48
                            ljsr.Value = "Category"

                            ' The even table's band starts at the third column, past the merged
                            ' Category cell, and carries datum's month and the year before.
                            ljsr = lbs.get_Range(ConvertToAlpha(liCOLF + 2) & liFirstRow - 1, ConvertToAlpha(liCOLF + lArrSummaryColumns(0)) & liFirstRow - 1)
                            ljsr.Interior.ColorIndex = 48
                            ljsr.Merge()
                            ljsr.Font.Bold = True
                            ljsr.HorizontalAlignment = XlHAlign.xlHAlignCenter
                            ljsr.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlThick)
                            ljsr.Value2 = "Sales " & datum.Month & " " & datum.Year - 1

                            If KojIzvestaj = "R" Or KojIzvestaj = "K" Then

                                liArrSum = 0
                                For liArrSumLoop = 0 To ArrGrSum.Count - 1
                                    ' Same subtotal layout as the odd table, but the sums start at
                                    ' the third column. The code cell of each subtotal row is set
                                    ' back to two-digit format.
                                    liArrSum = liArrSum + 1 + Konv.ObjVoInt(ArrGrSum(liArrSumLoop))
                                    ljsr = lbs.get_Range(ConvertToAlpha(liCOLF) & liFirstRow + liArrSum, ConvertToAlpha(liCOLF + liColumns - 2) & liFirstRow + liArrSum)
                                    ljsr.Interior.ColorIndex = 15
                                    ljsr = lbs.get_Range(ConvertToAlpha(liCOLF + 2) & liFirstRow + liArrSum, ConvertToAlpha(liCOLF + liColumns - 2) & liFirstRow + liArrSum)
                                    ljsr.Formula = "=SUM(" & ConvertToAlpha(liCOLF + 2) & liFirstRow + liArrSum - Konv.ObjVoInt(ArrGrSum(liArrSumLoop)) & ":" & ConvertToAlpha(liCOLF + 2) & liFirstRow + liArrSum - 1 & ")"
                                    lvsTotalTab0 = lvsTotalTab0 & "+" & ConvertToAlpha(liCOLF + 2) & liFirstRow + liArrSum

                                    ljsr = lbs.get_Range(ConvertToAlpha(liCOLF) & liFirstRow + liArrSum, ConvertToAlpha(liCOLF) & liFirstRow + liArrSum)
                                    ljsr.NumberFormat = "00"

                                Next liArrSumLoop
                                ' Totals for the even table start at the third column. An empty
                                ' ArrGrSum again ends in the Catch, which leaves the plain SUMs.
                                ljsr = lbs.get_Range(ConvertToAlpha(liCOLF + 2) & liFirstRow + liRedovi + 1, ConvertToAlpha(liCOLF + liColumns - 1) & liFirstRow + liRedovi + 1)
                                Try
                                    ljsr.Formula = "=" & lvsTotalTab0.Substring(1)
                                Catch ex As Exception
                                End Try
                            End If
                        End If
                        ' Runs for both tables of the first pair. The measure name goes into
                        ' merged cells two rows above the header, over each table's first two
                        ' columns. It is chosen by PoSto, with Tezina for any other value.
                        ljsr = lbs.get_Range(ConvertToAlpha(liCOLF) & liFirstRow - 2, ConvertToAlpha(liCOLF + 1) & liFirstRow - 2)
                        ljsr.Clear()
                        ljsr.Merge()
                        If PoSto = "K" Then
                            ljsr.Value = "Kolicina"
                        ElseIf PoSto = "V" Then
                            ljsr.Value = "Vrednost so DDV"
                        ElseIf PoSto = "P" Then
                            ljsr.Value = "Pakuvanja"
                        ElseIf PoSto = "L" Then
                            ljsr.Value = "Litri"
                        Else
                            ljsr.Value = "Tezina"
                        End If

                    Case 2, 3
                        ' The second pair repeats the first pair's headers and subtotals with
                        ' datum's own year. Tables 2 and 3 keep their own total strings,
                        ' lvsTotalTab2 and lvsTotalTab3.
                        If lsTabela = 3 Then
                            ljsr = lbs.get_Range(ConvertToAlpha(liCOLF) & liFirstRow - 1, ConvertToAlpha(liCOLF + lArrSummaryColumns(0)) & liFirstRow - 1)
                            ljsr.Interior.ColorIndex = 48
                            ljsr.Merge()
                            ljsr.Font.Bold = True
                            ljsr.HorizontalAlignment = XlHAlign.xlHAlignCenter
                            ljsr.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlThick)
                            ljsr.Value2 = "Sales 1.1." & datum.Year

                            If KojIzvestaj = "R" Or KojIzvestaj = "K" Then
                                liArrSum = 0
                                For liArrSumLoop = 0 To ArrGrSum.Count - 1
                                    liArrSum = liArrSum + 1 + Konv.ObjVoInt(ArrGrSum(liArrSumLoop))
                                    ljsr = lbs.get_Range(ConvertToAlpha(liCOLF) & liFirstRow + liArrSum, ConvertToAlpha(liCOLF + liColumns - 2) & liFirstRow + liArrSum)
                                    ljsr.Interior.ColorIndex = 15
                                    ljsr = lbs.get_Range(ConvertToAlpha(liCOLF + 1) & liFirstRow + liArrSum, ConvertToAlpha(liCOLF + liColumns - 2) & liFirstRow + liArrSum)
                                    ljsr.Formula = "=SUM(" & ConvertToAlpha(liCOLF + 1) & liFirstRow + liArrSum - Konv.ObjVoInt(ArrGrSum(liArrSumLoop)) & ":" & ConvertToAlpha(liCOLF + 1) & liFirstRow + liArrSum - 1 & ")"
                                    lvsTotalTab3 = lvsTotalTab3 & "+" & ConvertToAlpha(liCOLF + 1) & liFirstRow + liArrSum

                                Next liArrSumLoop
                                ljsr = lbs.get_Range(ConvertToAlpha(liCOLF + 1) & liFirstRow + liRedovi + 1, ConvertToAlpha(liCOLF + liColumns - 1) & liFirstRow + liRedovi + 1)
                                Try
                                    ljsr.Formula = "=" & lvsTotalTab3.Substring(1)
                                Catch ex As Exception
                                End Try
                            End If
                        Else
                            ljsr = lbs.get_Range(ConvertToAlpha(liCOLF) & liFirstRow - 1, ConvertToAlpha(liCOLF + 1) & liFirstRow)
                            ljsr.Clear()
                            ljsr.Merge()
                            ljsr.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlThick)
                            ljsr.Font.Bold = True
                            ljsr.HorizontalAlignment = XlHAlign.xlHAlignCenter
                            ljsr.Interior.ColorIndex = 48
                            ljsr.Value = "Category"

                            ljsr = lbs.get_Range(ConvertToAlpha(liCOLF + 2) & liFirstRow - 1, ConvertToAlpha(liCOLF + lArrSummaryColumns(0)) & liFirstRow - 1)
                            ljsr.Interior.ColorIndex = 48
                            ljsr.Merge()
                            ljsr.Font.Bold = True
                            ljsr.HorizontalAlignment = XlHAlign.xlHAlignCenter
                            ljsr.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlThick)
                            ljsr.Value2 = "Sales " & datum.Month & " " & datum.Year

                            If KojIzvestaj = "R" Or KojIzvestaj = "K" Then
                                liArrSum = 0
                                For liArrSumLoop = 0 To ArrGrSum.Count - 1
                                    liArrSum = liArrSum + 1 + Konv.ObjVoInt(ArrGrSum(liArrSumLoop))
                                    ljsr = lbs.get_Range(ConvertToAlpha(liCOLF) & liFirstRow + liArrSum, ConvertToAlpha(liCOLF + liColumns - 2) & liFirstRow + liArrSum)
                                    ljsr.Interior.ColorIndex = 15
                                    ljsr = lbs.get_Range(ConvertToAlpha(liCOLF + 2) & liFirstRow + liArrSum, ConvertToAlpha(liCOLF + liColumns - 2) & liFirstRow + liArrSum)
                                    ljsr.Formula = "=SUM(" & ConvertToAlpha(liCOLF + 2) & liFirstRow + liArrSum - Konv.ObjVoInt(ArrGrSum(liArrSumLoop)) & ":" & ConvertToAlpha(liCOLF + 2) & liFirstRow + liArrSum - 1 & ")"
                                    lvsTotalTab2 = lvsTotalTab2 & "+" & ConvertToAlpha(liCOLF + 2) & liFirstRow + liArrSum

                                    ljsr = lbs.get_Range(ConvertToAlpha(liCOLF) & liFirstRow + liArrSum, ConvertToAlpha(liCOLF) & liFirstRow + liArrSum)
                                    ljsr.NumberFormat = "00"

                                Next liArrSumLoop
                                ljsr = lbs.get_Range(ConvertToAlpha(liCOLF + 2) & liFirstRow + liRedovi + 1, ConvertToAlpha(liCOLF + liColumns - 1) & liFirstRow + liRedovi + 1)
                                Try
                                    ljsr.Formula = "=" & lvsTotalTab2.Substring(1)
                                Catch ex As Exception
                                End Try
                            End If

                        End If
                    Case 4, 5
                        ' Tables 4 and 5 get headers and shaded subtotal rows but no subtotal
                        ' sums, because every summary column is overwritten below by a percentage
                        ' formula.
                        If lsTabela = 5 Then
                            ljsr = lbs.get_Range(ConvertToAlpha(liCOLF) & liFirstRow - 1, ConvertToAlpha(liCOLF + lArrSummaryColumns(0)) & liFirstRow - 1)
                            ljsr.Interior.ColorIndex = 48
                            ljsr.Merge()
                            ljsr.Font.Bold = True
                            ljsr.HorizontalAlignment = XlHAlign.xlHAlignCenter
                            ljsr.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlThick)
                            ljsr.Value2 = "Sales Development 1.1." & datum.Year & " VS " & datum.Year - 1

                            If KojIzvestaj = "R" Or KojIzvestaj = "K" Then
                                liArrSum = 0
                                For liArrSumLoop = 0 To ArrGrSum.Count - 1
                                    liArrSum = liArrSum + 1 + Konv.ObjVoInt(ArrGrSum(liArrSumLoop))
                                    ljsr = lbs.get_Range(ConvertToAlpha(liCOLF) & liFirstRow + liArrSum, ConvertToAlpha(liCOLF + liColumns - 2) & liFirstRow + liArrSum)
                                    ljsr.Interior.ColorIndex = 15
                                Next liArrSumLoop
                            End If
                        Else
                            ljsr = lbs.get_Range(ConvertToAlpha(liCOLF) & liFirstRow - 1, ConvertToAlpha(liCOLF + 1) & liFirstRow)
                            ljsr.Clear()
                            ljsr.Merge()
                            ljsr.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlThick)
                            ljsr.Font.Bold = True
                            ljsr.HorizontalAlignment = XlHAlign.xlHAlignCenter
                            ljsr.Interior.ColorIndex = 48
                            ljsr.Value = "Category"

                            ljsr = lbs.get_Range(ConvertToAlpha(liCOLF + 2) & liFirstRow - 1, ConvertToAlpha(liCOLF + lArrSummaryColumns(0)) & liFirstRow - 1)
                            ljsr.Interior.ColorIndex = 48
                            ljsr.Merge()
                            ljsr.Font.Bold = True
                            ljsr.HorizontalAlignment = XlHAlign.xlHAlignCenter
                            ljsr.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlThick)
                            ljsr.Value2 = "Sales Development " & datum.Month & " " & datum.Year & " VS " & datum.Year - 1

                            If KojIzvestaj = "R" Or KojIzvestaj = "K" Then
                                liArrSum = 0
                                For liArrSumLoop = 0 To ArrGrSum.Count - 1
                                    liArrSum = liArrSum + 1 + Konv.ObjVoInt(ArrGrSum(liArrSumLoop))
                                    ljsr = lbs.get_Range(ConvertToAlpha(liCOLF) & liFirstRow + liArrSum, ConvertToAlpha(liCOLF + liColumns - 2) & liFirstRow + liArrSum)
                                    ljsr.Interior.ColorIndex = 15

                                    ljsr = lbs.get_Range(ConvertToAlpha(liCOLF) & liFirstRow + liArrSum, ConvertToAlpha(liCOLF) & liFirstRow + liArrSum)
                                    ljsr.NumberFormat = "00"

                                Next liArrSumLoop
                            End If
                        End If
                        ' For each summary column, the range from the first data row through the
                        ' totals row gets (RightCol - LeftCol) / LeftCol, or 0 when the division
                        ' errors. With table 0's header at 5 and 10 rows per table, this pair's
                        ' header is at 43. LeftCol then points at row 43 - 37 = 6, the first data
                        ' row of tables 0 and 1, and RightCol at 43 - 18 = 25, the first data row
                        ' of tables 2 and 3.
                        For lsRedica = 0 To lArrSummaryColumns.Length - 1
                            'ovaa podredenost e sporna i moze da ima greschka zosto bea stava slovo od razlika
                            LeftCol = ConvertToAlpha(liCOLF + lArrSummaryColumns(lsRedica)) & liFirstRow - 2 * (8.5 + liRedovi)
                            ' The row arithmetic runs before the join because & binds looser than
                            ' - and *. The factor 8.5 makes the row a Double, which joins as a
                            ' whole number such as 6.
                            RightCol = ConvertToAlpha(liCOLF + lArrSummaryColumns(lsRedica)) & liFirstRow - 1 * (8 + liRedovi)
                            StartCell = ConvertToAlpha(liCOLF + lArrSummaryColumns(lsRedica)) & liFirstRow + 1
                            ' EndCell includes the totals row, so the totals row also gets a
                            ' growth figure, computed from the totals rows of the earlier blocks.
                            EndCell = ConvertToAlpha(liCOLF + lArrSummaryColumns(lsRedica)) & liFirstRow + liRedovi + 1

                            Try
                                ljsr = lbs.get_Range(StartCell, EndCell)
                                ' The addresses are relative, so Excel moves both references down
                                ' one row for each cell of the range.
                                ljsr.Formula = "=IF(ISERROR(" & RightCol & "/" & LeftCol & "),0,((" & RightCol & "-" & LeftCol & ")/" & LeftCol & "))"
                                lbs.get_Range(StartCell, EndCell).NumberFormat = "0.0%"
                                lbs.get_Range(StartCell, EndCell).EntireColumn.AutoFit()
                            Catch ex As COMException

                            End Try
                        Next lsRedica

                    Case 6, 7
                        ' Tables 6 and 7 get the same headers and shading as 4 and 5, but end with
                        ' share formulas instead of growth formulas.
                        If lsTabela = 7 Then
                            ljsr = lbs.get_Range(ConvertToAlpha(liCOLF) & liFirstRow - 1, ConvertToAlpha(liCOLF + lArrSummaryColumns(0)) & liFirstRow - 1)
                            ljsr.Interior.ColorIndex = 48
                            ljsr.Merge()
                            ljsr.Font.Bold = True
                            ljsr.HorizontalAlignment = XlHAlign.xlHAlignCenter
                            ljsr.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlThick)
                            ljsr.Value2 = "Channel contribution 1.1." & datum.Year

                            If KojIzvestaj = "R" Or KojIzvestaj = "K" Then
                                liArrSum = 0
                                For liArrSumLoop = 0 To ArrGrSum.Count - 1
                                    liArrSum = liArrSum + 1 + Konv.ObjVoInt(ArrGrSum(liArrSumLoop))
                                    ljsr = lbs.get_Range(ConvertToAlpha(liCOLF) & liFirstRow + liArrSum, ConvertToAlpha(liCOLF + liColumns - 2) & liFirstRow + liArrSum)
                                    ljsr.Interior.ColorIndex = 15
                                Next liArrSumLoop
                            End If
                        Else
                            ljsr = lbs.get_Range(ConvertToAlpha(liCOLF) & liFirstRow - 1, ConvertToAlpha(liCOLF + 1) & liFirstRow)
                            ljsr.Clear()
                            ljsr.Merge()
                            ljsr.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlThick)
                            ljsr.Font.Bold = True
                            ljsr.HorizontalAlignment = XlHAlign.xlHAlignCenter
                            ljsr.Interior.ColorIndex = 48
                            ljsr.Value = "Category"

                            ljsr = lbs.get_Range(ConvertToAlpha(liCOLF + 2) & liFirstRow - 1, ConvertToAlpha(liCOLF + lArrSummaryColumns(0)) & liFirstRow - 1)
                            ljsr.Interior.ColorIndex = 48
                            ljsr.Merge()
                            ljsr.Font.Bold = True
                            ljsr.HorizontalAlignment = XlHAlign.xlHAlignCenter
                            ljsr.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlThick)
                            ljsr.Value2 = "Chanal contribution " & datum.Month & " " & datum.Year

                            If KojIzvestaj = "R" Or KojIzvestaj = "K" Then
                                liArrSum = 0
                                For liArrSumLoop = 0 To ArrGrSum.Count - 1
                                    liArrSum = liArrSum + 1 + Konv.ObjVoInt(ArrGrSum(liArrSumLoop))
                                    ljsr = lbs.get_Range(ConvertToAlpha(liCOLF) & liFirstRow + liArrSum, ConvertToAlpha(liCOLF + liColumns - 2) & liFirstRow + liArrSum)
                                    ljsr.Interior.ColorIndex = 15

                                    ljsr = lbs.get_Range(ConvertToAlpha(liCOLF) & liFirstRow + liArrSum, ConvertToAlpha(liCOLF) & liFirstRow + liArrSum)
                                    ljsr.NumberFormat = "00"
                                Next liArrSumLoop
                            End If
                        End If

                        ' Each summary column gets a share: the value in an earlier block divided
                        ' by the value in the same row of that block's first summary column, or 0
                        ' on error. This pair's header is three pair-steps below table 0, so with
                        ' header 5 and 10 rows it sits at 62, and LeftCol points at row 62 - 37 =
                        ' 25, the first data row of tables 2 and 3.
                        For lsRedica = 0 To lArrSummaryColumns.Length - 1
                            'ovaa podredenost e sporna i moze da ima greschka zosto bea stava slovo od razlika
                            LeftCol = ConvertToAlpha(liCOLF + lArrSummaryColumns(lsRedica)) & liFirstRow - 2 * (8.5 + liRedovi)
                            ' LeftCol2 always stays on the first summary column of that earlier
                            ' row, so every column is divided by the same row value.
                            LeftCol2 = ConvertToAlpha(liCOLF + lArrSummaryColumns(0)) & liFirstRow - 2 * (8.5 + liRedovi)
                            StartCell = ConvertToAlpha(liCOLF + lArrSummaryColumns(lsRedica)) & liFirstRow + 1
                            EndCell = ConvertToAlpha(liCOLF + lArrSummaryColumns(lsRedica)) & liFirstRow + liRedovi + 1

                            Try

                                ljsr = lbs.get_Range(StartCell, EndCell)
                                ljsr.Formula = "=IF(ISERROR(" & LeftCol & "/" & LeftCol2 & "),0,(" & LeftCol & "/" & LeftCol2 & "))"
                                lbs.get_Range(StartCell, EndCell).NumberFormat = "0.0%"
                                lbs.get_Range(StartCell, EndCell).EntireColumn.AutoFit()
                            Catch ex As COMException

                            End Try

                        Next lsRedica

                End Select

                ' Excel is made visible after table 7 for K reports and after table 5 for R and T
                ' reports. For any other report, or for a DataSet that stops before that table,
                ' Excel stays hidden and the Finally block closes it.
                If KojIzvestaj = "K" AndAlso lsTabela = 7 Then
                    lbt.Visible = True
                ElseIf KojIzvestaj = "R" OrElse KojIzvestaj = "T" Then
                    If lsTabela = 5 Then
                        lbt.Visible = True
                    End If
                End If

            Next lsTabela

            Finally
            ' An Excel instance that was never shown is closed and released.
            If lbt IsNot Nothing AndAlso Not lbt.Visible Then
                ' Alerts are turned off so that Quit does not stop on a save prompt for the
                ' unsaved workbook.
                lbt.DisplayAlerts = False
                lbt.Quit()
                Try
                    ' A failed release is ignored, so the culture restore below still runs.
                    Marshal.ReleaseComObject(lbt)
                Catch
                End Try
            End If

            ' Only this method's reference is dropped. A shown Excel keeps running and stays open for the
            ' user.
            lbt = Nothing

            ' The culture is restored by name, also when an exception escaped the loop above.
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo(saveculture)
            End Try
        End Sub

    End Class

End Namespace
