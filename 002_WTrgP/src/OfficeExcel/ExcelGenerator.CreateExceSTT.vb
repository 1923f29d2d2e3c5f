' Builds an Excel report from every table of a DataSet through COM automation, stacking the tables
' down one worksheet and leaving the workbook open and visible. For each table it writes the
' values column by column, then a header row of column names, borders, two title rows and a
' working-days block. It then fills fixed column offsets from the table's first column with SUM,
' AVERAGE and ratio formulas. The delArt list marks data rows by letter, and these marks decide
' which rows get subtotal and share formulas, so its order must match the table's row order. The
' thread culture is switched to en-US when needed for the run and rebuilt in a Finally block.
#Region " Imports "
Imports System.Globalization
Imports System.Threading
Imports System.Runtime.InteropServices
#End Region
Namespace OfficeExcel
Partial Public Class ExcelGenerator

#Region " Public Methods "

    ''' <summary>
    ''' PrikRabDena and PrikPomRabDena are written as given into the working-days cells and then
    ''' divided one by the other in formulas. lsStartCell is read as one column letter and one
    ''' trailing digit. The default A7 puts the header row at row 7 and the two title rows at rows 4
    ''' and 5. The month of datumDo picks the month columns used by the formulas.
    ''' </summary>
    Public Sub CreateExceSTT(ByRef PrvDataSet As DataSet, ByVal AltIme As DaNe, ByVal datumOd As System.DateTime, ByVal datumDo As System.DateTime, ByVal PrikRabDena As String, ByVal PrikPomRabDena As String, ByVal delArt As System.Collections.ArrayList, Optional ByVal lsStartCell As String = "A7")

        '''izmeneto na 1.2.2005
        Dim lsFont As String
        ' The font chosen here is applied further down, and only to the first six columns of the
        ' data and total rows.
        If AltIme = DaNe.Ne Then
            lsFont = TekProm.fontTekLatYU
        Else
            lsFont = "Arial"
        End If
        '''do tuka (dodadeno na 1.2.2005)

        Dim oExcel As Excel.Application
        Dim oBooks As Excel.Workbook
        Dim oSheet As Excel.Worksheet
        Dim oCultureInfo As CultureInfo
        Dim oNumberInfo As NumberFormatInfo
        ' The culture name is kept as a string so that the Finally block can rebuild a culture of
        ' the same name.
        Dim CurrentThreadCultureString As String = Thread.CurrentThread.CurrentCulture.ToString()

        Dim EnglishCulture As CultureInfo
        Dim InitialLCID As Integer = Thread.CurrentThread.CurrentCulture.LCID
        Dim EnglishLCID As Integer = New CultureInfo("en-US").LCID


        ' The switch happens only when the current culture differs from en-US, but the Finally
        ' block replaces the thread culture in either case.
        If InitialLCID <> EnglishLCID Then
            EnglishCulture = New CultureInfo("en-US")
            Thread.CurrentThread.CurrentCulture = EnglishCulture
        End If
        Try

        ' A new Excel instance is started on each call, and the workbook is never saved or closed
        ' here.
        oExcel = New Excel.ApplicationClass()
        'open a new workbook
        oExcel.SheetsInNewWorkbook = 1
        oBooks = oExcel.Workbooks.Add
        'end
        oSheet = oBooks.Sheets(1)
        ' All tables go to this single sheet, one below another.
        oSheet.Name = " REPORT"
        'Next Table Start Position
        Dim lCellLetter As String
        lCellLetter = Microsoft.VisualBasic.Right(lsStartCell, 1)
        Dim lsPomStarCell As String
        ' The original start cell is kept because lsStartCell is overwritten for each later table,
        ' while later tables reuse its column letter.
        lsPomStarCell = lsStartCell
        ' The first table uses the start cell as it is; this counter only feeds the start row of
        ' later tables.
        Dim lNextRowPosition As Integer = 6
        'End 
        Dim rowIndex As Integer
        Dim Xk As Integer
        For Xk = 0 To PrvDataSet.Tables.Count - 1
            Dim colIndex As Integer
            ' The header row comes from the last character of the start cell, so the default A7
            ' gives row 7, and the column number comes from converting its first letter. lBrPrv is
            ' the header row and lBrKol the first column, and every address below is an offset
            ' from these two.
            Dim lBrPrv As Integer = Konv.ObjVoInt(Microsoft.VisualBasic.Right(lsStartCell, 1))
            Dim lBrKol As Integer = ConvertToInteger(CType(Microsoft.VisualBasic.Left(lsStartCell, 1), Char))


            lArrSummaryColumns = ArrSumNeKumul


            'Next Table Start Position
            If Xk >= 1 Then
                'Kumulativ
                lArrSummaryColumns = ArrSumNeKumul
                ' rowIndex still holds the previous table's row count at this point, because it is
                ' reassigned only after this block. With 20 rows in the first table the counter
                ' becomes 6 + 20 + 9 = 35. The second header row is then 35 and its title rows
                ' fall on 32 and 33, below the first table's total row at 28.
                lNextRowPosition = lNextRowPosition + (rowIndex + 9)
                lsStartCell = Microsoft.VisualBasic.Left(lsPomStarCell, 1) & CType(lNextRowPosition, String)
                Try
                    ' If the conversion throws, the exception is dropped and lBrKol keeps the
                    ' value computed at the top of this pass.
                    lBrPrv = lNextRowPosition
                    lBrKol = ConvertToInteger(CType(Microsoft.VisualBasic.Left(lsPomStarCell, 1), Char))
                Catch ex As Exception
                End Try
            End If
            'End

            Dim PdvSheme As DataTable
            PdvSheme = PrvDataSet.Tables(Xk)
            ' Data rows run from header + 1 to header + rowIndex, and header + rowIndex + 1 is the
            ' total row that the formulas below fill.
            rowIndex = PrvDataSet.Tables(Xk).Rows.Count
            Dim ColWidth As Integer
            ColWidth = PrvDataSet.Tables(Xk).Columns.Count
            For colIndex = 0 To ColWidth - 1
                Dim mybounds As Excel.Range
                mybounds = oSheet.Range(oSheet.Cells(lBrPrv + 1, lBrKol + colIndex), oSheet.Cells(lBrPrv + rowIndex, lBrKol + colIndex))

                ' Rows(0) is read before anything is written, so an empty table writes no values.
                ' Data rows start one below the header row.
                If rowIndex > 0 Then mybounds.Value = CreateArray(PdvSheme.Rows(0).Item(colIndex), PdvSheme, colIndex)
                ' Columns 0 to 5 are stored as text and every later column gets a one-decimal
                ' number format.
                If colIndex > 5 Then
                    mybounds.NumberFormat = "0.0"
                Else
                    mybounds.NumberFormat = "@"
                End If
            Next colIndex
            ' The array has two rows and ColWidth + 1 columns, but only row 0 is filled. The
            ' target range is a single row of ColWidth cells, so only the column names from row 0
            ' land in the sheet.
            Dim myarray(1, ColWidth) As String
            'Zemanje na naslovi za kolonite
            For colIndex = 0 To ColWidth - 1
                myarray(0, colIndex) = PdvSheme.Columns.Item(colIndex).ColumnName.ToString()
            Next colIndex
            Dim mybounds1 As Excel.Range
            ' The header range runs from the start cell across ColWidth columns on row lBrPrv.
            mybounds1 = oSheet.Range(lsStartCell, oSheet.Cells(lBrPrv, lBrKol + (ColWidth - 1)))
            Try
                ' COM errors while writing or bordering the header are ignored so that the rest of
                ' the table is still built.
                mybounds1.Value2 = myarray
                mybounds1.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium, Excel.XlColorIndex.xlColorIndexAutomatic)
            Catch e As COMException
            End Try
            'Kraj na kolonite
            'zatrupaj ja tabelata
            Dim mybounds11 As Excel.Range
            ' This range spans the header, the data rows and the total row, so the thin inner
            ' borders and the thick outline also cover the row that the formulas fill later.
            mybounds11 = oSheet.Range(lsStartCell, oSheet.Cells(lBrPrv + rowIndex + 1, lBrKol + (ColWidth - 1)))
            Try
                mybounds11.Borders.Weight = Excel.XlBorderWeight.xlThin
                mybounds11.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlThick, Excel.XlColorIndex.xlColorIndexAutomatic)
                mybounds11.EntireColumn.AutoFit()
            Catch ex As COMException
            End Try
            Dim mybounds111 As Excel.Range
            mybounds111 = oSheet.Range(lsStartCell, oSheet.Cells(lBrPrv, lBrKol + (ColWidth - 1)))
            Try
                ' The first title row sits three rows above the header and spans the first six
                ' columns. The date is joined from unpadded parts, so day 5 of month 3 shows as
                ' 5.3 followed by the year.
                mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol) & lBrPrv - 3, ConvertToAlpha(lBrKol + 5) & lBrPrv - 3)
                mybounds111.Clear()
                mybounds111.Merge()
                mybounds111.Value = "STT New distributor - Channel : " & System.DateTime.Now.Day & "." & System.DateTime.Now.Month & "." & System.DateTime.Now.Year
                mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol) & lBrPrv - 2, ConvertToAlpha(lBrKol + 5) & lBrPrv - 2)
                mybounds111.Clear()
                mybounds111.Merge()
                ' The second title row, two rows above the header, shows the period from datumOd
                ' to datumDo in the same unpadded form.
                mybounds111.Value = "Period od : " & datumOd.Day & "." & datumOd.Month & "." & datumOd.Year & " - " & datumDo.Day & "." & datumDo.Month & "." & datumDo.Year
                ' Offsets +37 to +39 hold labels and offset +40 holds values on the two title
                ' rows. The two values at +40 are later divided one by the other for every data
                ' row.
                mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol + 37) & lBrPrv - 3, ConvertToAlpha(lBrKol + 39) & lBrPrv - 3)
                mybounds111.Clear()
                mybounds111.Merge()
                mybounds111.Value = "TOTAL WORKING DAYS :"
                mybounds111.Font.Bold = True
                mybounds111.Font.ColorIndex = 5
                mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol + 40) & lBrPrv - 3, ConvertToAlpha(lBrKol + 40) & lBrPrv - 3)
                mybounds111.Value = PrikRabDena
                mybounds111.Font.Bold = True
                mybounds111.Font.ColorIndex = 5
                mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol + 37) & lBrPrv - 2, ConvertToAlpha(lBrKol + 39) & lBrPrv - 2)
                mybounds111.Clear()
                mybounds111.Merge()
                mybounds111.Value = "WORKING DAYS PASSED:"
                mybounds111.Font.Bold = True
                mybounds111.Font.ColorIndex = 5
                mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol + 40) & lBrPrv - 2, ConvertToAlpha(lBrKol + 40) & lBrPrv - 2)
                mybounds111.Value = PrikPomRabDena
                mybounds111.Font.Bold = True
                mybounds111.Font.ColorIndex = 5
                mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol) & lBrPrv + 1, ConvertToAlpha(lBrKol + 5) & lBrPrv + rowIndex + 1)
                mybounds111.Font.Name = lsFont
                '''dodadeno na 1.2.2005
                mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol + 3) & lBrPrv - 2, ConvertToAlpha(lBrKol + 3) & lBrPrv - 2)
                mybounds111.Value = "Vkupno Denovi :"
                mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol + 4) & lBrPrv - 2, ConvertToAlpha(lBrKol + 4) & lBrPrv - 2)
                ' PrikRabDena is written a second time here, next to its own label.
                mybounds111.Value = PrikRabDena
                Dim hashRows As New Hashtable
                ' brOpsVoArt counts the E rows seen since the last C row.
                Dim brOpsVoArt As Integer = 0
                ' strC and listnaziv collect C rows, strB and listnazivC collect B rows, and strE
                ' and listnazivB collect A rows. The strings join cell addresses at offset +9 with
                ' '+', and the lists keep the row numbers used for share formulas.
                Dim strE As String = ""
                Dim strB As String = ""
                Dim strC As String = ""

                Dim listnaziv As New Collections.ArrayList
                Dim listnazivB As New Collections.ArrayList
                Dim listnazivC As New Collections.ArrayList

                Dim index As Integer
                ' Each delArt entry matches the data row at the same index, which is sheet row
                ' lBrPrv + index + 1. A C row closes the E rows above it, a B row closes the C
                ' rows, and an A row closes the B rows, so a closing row must come after the rows
                ' it sums. Entries with any other letter get no formatting or formulas.
                For index = 0 To delArt.Count - 1
                    If Konv.ObjVoStr(delArt(index)) = "A" Then
                        ' An A row is filled across the whole table width and totals the B rows
                        ' gathered since the previous A row.
                        mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol) & lBrPrv + index + 1, ConvertToAlpha(lBrKol + ColWidth - 1) & lBrPrv + index + 1)
                        mybounds111.Interior.ColorIndex = 34
                        mybounds111.Font.Bold = True
                        mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol + 9) & lBrPrv + index + 1, ConvertToAlpha(lBrKol + 37) & lBrPrv + index + 1)
                        ' One formula set on the range from +9 to +37 lets Excel shift the
                        ' relative column references in each cell, so every column sums its own
                        ' cells of the collected rows. With B rows at 12 and 20, the first cell
                        ' gets =X12+X20, where X is the letter at offset +9.
                        mybounds111.Formula = "=" & strB.TrimEnd("+"c)
                        Dim m As Integer
                        ' Each B row in the group gets, in +35 to +39, its +34 value divided by
                        ' the A row's. ISERROR turns a failed division, such as one by zero, into
                        ' 0.
                        For m = 0 To listnazivC.Count - 1
                            mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol + 35) & listnazivC(m).ToString, ConvertToAlpha(lBrKol + 39) & listnazivC(m).ToString)
                            Dim strRange As String = ConvertToAlpha(lBrKol + 34) & listnazivC(m).ToString & "/" & ConvertToAlpha(lBrKol + 34) & lBrPrv + index + 1
                            mybounds111.Formula = "=IF(ISERROR(" & strRange & "),0,(" & strRange & "))"
                            mybounds111.NumberFormat = "0.0%"
                        Next
                        ' The A row is recorded for the grand total and for the share formulas
                        ' after the loop, and the B-level collectors are reset for the next group.
                        listnazivB.Add(lBrPrv + index + 1)
                        strE = strE & ConvertToAlpha(lBrKol + 9) & lBrPrv + index + 1 & "+"

                        listnazivC.Clear()
                        strB = ""
                    ElseIf Konv.ObjVoStr(delArt(index)) = "B" Then
                        ' A B row is filled from one column in and totals the C rows collected
                        ' since the previous B row. It then becomes a member of the next A group.
                        mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol + 1) & lBrPrv + index + 1, ConvertToAlpha(lBrKol + ColWidth - 1) & lBrPrv + index + 1)
                        mybounds111.Interior.ColorIndex = 35
                        mybounds111.Font.Bold = True
                        mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol + 9) & lBrPrv + index + 1, ConvertToAlpha(lBrKol + 37) & lBrPrv + index + 1)
                        mybounds111.Formula = "=" & strC.TrimEnd("+"c)
                        Dim m As Integer
                        For m = 0 To listnaziv.Count - 1
                            mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol + 35) & listnaziv(m).ToString, ConvertToAlpha(lBrKol + 39) & listnaziv(m).ToString)
                            Dim strRange As String = ConvertToAlpha(lBrKol + 34) & listnaziv(m).ToString & "/" & ConvertToAlpha(lBrKol + 34) & lBrPrv + index + 1
                            mybounds111.Formula = "=IF(ISERROR(" & strRange & "),0,(" & strRange & "))"
                            mybounds111.NumberFormat = "0.0%"
                        Next
                        mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol + 37) & lBrPrv + index + 1, ConvertToAlpha(lBrKol + 37) & lBrPrv + index + 1)

                        listnazivC.Add(lBrPrv + index + 1)
                        listnaziv.Clear()
                        strC = ""
                        strB = strB & ConvertToAlpha(lBrKol + 9) & lBrPrv + index + 1 & "+"
                    ElseIf Konv.ObjVoStr(delArt(index)) = "C" Then
                        ' A C row is filled from two columns in and sums the brOpsVoArt rows
                        ' directly above it. With lBrPrv at 7, E rows at indices 2, 3 and 4 and a
                        ' C row at index 5, the C row is 13 and the sum covers rows 10 to 12.
                        mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol + 2) & lBrPrv + index + 1, ConvertToAlpha(lBrKol + ColWidth - 1) & lBrPrv + index + 1)
                        mybounds111.Interior.ColorIndex = 36
                        mybounds111.Font.Bold = True
                        mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol + 9) & lBrPrv + index + 1, ConvertToAlpha(lBrKol + 37) & lBrPrv + index + 1)
                        mybounds111.Formula = "=SUM(" & ConvertToAlpha(lBrKol + 9) & lBrPrv + index + 1 - brOpsVoArt & ":" & ConvertToAlpha(lBrKol + 9) & lBrPrv + index & ")"
                        Dim l As Integer
                        ' Each of those E rows then gets its +34 value as a share of the C row's
                        ' value, in +35 to +39.
                        For l = 1 To brOpsVoArt
                            mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol + 35) & lBrPrv + index + 1 - l, ConvertToAlpha(lBrKol + 39) & lBrPrv + index + 1 - l)
                            Dim strRange As String = ConvertToAlpha(lBrKol + 34) & lBrPrv + index + 1 - l & "/" & ConvertToAlpha(lBrKol + 34) & lBrPrv + index + 1
                            mybounds111.Formula = "=IF(ISERROR(" & strRange & "),0,(" & strRange & "))"
                            mybounds111.NumberFormat = "0.0%"
                        Next l
                        listnaziv.Add(lBrPrv + index + 1)
                        ' The counter is reset so that the next C row sums only the E rows after
                        ' this one.
                        brOpsVoArt = 0
                        strC = strC & ConvertToAlpha(lBrKol + 9) & lBrPrv + index + 1 & "+"
                    ElseIf Konv.ObjVoStr(delArt(index)) = "E" Then
                        ' E rows get no formula of their own; they are only counted.
                        brOpsVoArt = brOpsVoArt + 1
                    End If
                Next
                ' The total row below the data sums every A row across +9 to +34.
                mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol + 9) & lBrPrv + rowIndex + 1, ConvertToAlpha(lBrKol + 34) & lBrPrv + rowIndex + 1)
                mybounds111.Formula = "=" & strE.TrimEnd("+"c)
                ' Each A row's +34 value is divided by the total row's, once across +35 to +39 and
                ' again in +36 alone.
                For index = 0 To listnazivB.Count - 1
                    mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol + 35) & listnazivB(index).ToString, ConvertToAlpha(lBrKol + 39) & listnazivB(index).ToString)
                    Dim strRange1 As String = ConvertToAlpha(lBrKol + 34) & listnazivB(index).ToString & "/" & ConvertToAlpha(lBrKol + 34) & lBrPrv + rowIndex + 1
                    mybounds111.Formula = "=IF(ISERROR(" & strRange1 & "),0,(" & strRange1 & "))"
                    mybounds111.NumberFormat = "0.0%"
                    mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol + 36) & listnazivB(index).ToString, ConvertToAlpha(lBrKol + 36) & listnazivB(index).ToString)
                    strRange1 = ConvertToAlpha(lBrKol + 34) & listnazivB(index).ToString & "/" & ConvertToAlpha(lBrKol + 34) & lBrPrv + rowIndex + 1
                    mybounds111.Formula = "=IF(ISERROR(" & strRange1 & "),0,(" & strRange1 & "))"
                    mybounds111.NumberFormat = "0.0%"
                Next index
                Dim inddx As Integer
                ' For each group, +36 shows a row's +34 value over that of the A row closing the
                ' group. The first group starts at the first data row, and each later group starts
                ' at the previous A row itself.
                For inddx = 0 To listnazivB.Count - 1
                    If inddx = 0 Then
                        Dim PrvRedNaSubTotal As Integer = lBrPrv + 1
                        Dim vtoriRedNaSubTotal As Integer = Konv.ObjVoInt(listnazivB(inddx))
                        For index = PrvRedNaSubTotal To vtoriRedNaSubTotal
                            mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol + 36) & index.ToString, ConvertToAlpha(lBrKol + 36) & index.ToString)
                            Dim strRange1 As String = ConvertToAlpha(lBrKol + 34) & index.ToString & "/" & ConvertToAlpha(lBrKol + 34) & Konv.ObjVoStr(listnazivB(inddx))
                            mybounds111.Formula = "=IF(ISERROR(" & strRange1 & "),0,(" & strRange1 & "))"
                            mybounds111.NumberFormat = "0.0%"
                        Next index
                    Else
                        Dim PrvRedNaSubTotal As Integer = Konv.ObjVoInt(listnazivB(inddx - 1))
                        Dim vtoriRedNaSubTotal As Integer = Konv.ObjVoInt(listnazivB(inddx))
                        For index = PrvRedNaSubTotal To vtoriRedNaSubTotal
                            mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol + 36) & index.ToString, ConvertToAlpha(lBrKol + 36) & index.ToString)
                            Dim strRange1 As String = ConvertToAlpha(lBrKol + 34) & index.ToString & "/" & ConvertToAlpha(lBrKol + 34) & Konv.ObjVoStr(listnazivB(inddx))
                            mybounds111.Formula = "=IF(ISERROR(" & strRange1 & "),0,(" & strRange1 & "))"
                            mybounds111.NumberFormat = "0.0%"
                        Next index
                    End If
                Next

                ' Offset +21 sums the twelve columns from +9 to +20, and +34 sums the twelve
                ' columns from +22 to +33. The formulas are relative and set over the data rows
                ' and the total row, so each row sums its own cells.
                mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol + 21) & lBrPrv + 1, ConvertToAlpha(lBrKol + 21) & lBrPrv + rowIndex + 1)
                mybounds111.Formula = "=SUM(" & ConvertToAlpha(lBrKol + 9) & lBrPrv + 1 & ":" & ConvertToAlpha(lBrKol + 20) & lBrPrv + 1 & ")"
                mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol + 34) & lBrPrv + 1, ConvertToAlpha(lBrKol + 34) & lBrPrv + rowIndex + 1)
                mybounds111.Formula = "=SUM(" & ConvertToAlpha(lBrKol + 22) & lBrPrv + 1 & ":" & ConvertToAlpha(lBrKol + 33) & lBrPrv + 1 & ")"
                mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol + 38) & lBrPrv + 1, ConvertToAlpha(lBrKol + 38) & lBrPrv + rowIndex + 1)
                ' Offset +38 copies the column at +21 plus the month of datumDo, so months 1 to 12
                ' map to +22 through +33. For month 5 it reads +26.
                mybounds111.Formula = "=" & ConvertToAlpha(lBrKol + 21 + Konv.ObjVoInt(datumDo.Month)) & lBrPrv + 1
                mybounds111.NumberFormat = "0.0"
                mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol + 37) & lBrPrv + 1, ConvertToAlpha(lBrKol + 37) & lBrPrv + rowIndex + 1)
                ' Offset +37 averages the three columns before the month column and steps over
                ' +21, which holds the sum of the block from +9 to +20. Month 5 averages +25, +24
                ' and +23, month 3 averages +23, +22 and +20, month 2 averages +22, +20 and +19,
                ' and month 1 averages +20, +19 and +18.
                If Konv.ObjVoInt(datumDo.Month) - 1 = 0 Then
                    mybounds111.Formula = "=AVERAGE(" & ConvertToAlpha(lBrKol + 21 + Konv.ObjVoInt(datumDo.Month) - 2) & lBrPrv + 1 & "," & ConvertToAlpha(lBrKol + 21 + Konv.ObjVoInt(datumDo.Month) - 3) & lBrPrv + 1 & "," & ConvertToAlpha(lBrKol + 21 + Konv.ObjVoInt(datumDo.Month) - 4) & lBrPrv + 1 & ")"
                ElseIf Konv.ObjVoInt(datumDo.Month) - 1 = 1 Then
                    mybounds111.Formula = "=AVERAGE(" & ConvertToAlpha(lBrKol + 21 + Konv.ObjVoInt(datumDo.Month) - 1) & lBrPrv + 1 & "," & ConvertToAlpha(lBrKol + 21 + Konv.ObjVoInt(datumDo.Month) - 3) & lBrPrv + 1 & "," & ConvertToAlpha(lBrKol + 21 + Konv.ObjVoInt(datumDo.Month) - 4) & lBrPrv + 1 & ")"
                ElseIf Konv.ObjVoInt(datumDo.Month) - 1 = 2 Then
                    mybounds111.Formula = "=AVERAGE(" & ConvertToAlpha(lBrKol + 21 + Konv.ObjVoInt(datumDo.Month) - 1) & lBrPrv + 1 & "," & ConvertToAlpha(lBrKol + 21 + Konv.ObjVoInt(datumDo.Month) - 2) & lBrPrv + 1 & "," & ConvertToAlpha(lBrKol + 21 + Konv.ObjVoInt(datumDo.Month) - 4) & lBrPrv + 1 & ")"
                Else
                    mybounds111.Formula = "=AVERAGE(" & ConvertToAlpha(lBrKol + 21 + Konv.ObjVoInt(datumDo.Month) - 1) & lBrPrv + 1 & "," & ConvertToAlpha(lBrKol + 21 + Konv.ObjVoInt(datumDo.Month) - 2) & lBrPrv + 1 & "," & ConvertToAlpha(lBrKol + 21 + Konv.ObjVoInt(datumDo.Month) - 3) & lBrPrv + 1 & ")"
                End If

                ''''''boja
                Dim padding As Integer() = {21, 34, 38}


                ' The two block sums and the current-month copy are coloured from the header row
                ' down to the total row.
                For index = 0 To padding.Length - 1
                    mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol + padding(index)) & lBrPrv, ConvertToAlpha(lBrKol + padding(index)) & lBrPrv + rowIndex + 1)
                    mybounds111.Font.ColorIndex = 3
                Next
                mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol + 37) & lBrPrv, ConvertToAlpha(lBrKol + 37) & lBrPrv + rowIndex + 1)
                mybounds111.Font.ColorIndex = 5
                mybounds111.NumberFormat = "0.0"
                ' The month column picked by datumDo is coloured in the same way.
                mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol + 21 + Konv.ObjVoInt(datumDo.Month)) & lBrPrv, ConvertToAlpha(lBrKol + 21 + Konv.ObjVoInt(datumDo.Month)) & lBrPrv + rowIndex + 1)
                mybounds111.Font.ColorIndex = 3

                Dim prevWBD As String
                Dim currentWBD As String

                Dim Xu As Integer
                ' Every data row and the total row get the same ratio in +40: days passed over
                ' total working days, read from the two title-row cells, or 0 if that division
                ' fails. With 20 total days and 12 passed, it shows 60.0%.
                For Xu = 1 To (rowIndex + 1)
                    mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol + 40) & lBrPrv + Xu)
                    prevWBD = ConvertToAlpha(lBrKol + 40) & lBrPrv - 3
                    currentWBD = ConvertToAlpha(lBrKol + 40) & lBrPrv - 2
                    mybounds111.Formula = "=IF(ISERROR(" & currentWBD & "/" & prevWBD & "),0,(" & currentWBD & "/" & prevWBD & "))"
                    mybounds111.NumberFormat = "0.0%"
                Next

                ' Offset +41 divides the current month in +38 by that ratio. A value of 300 after
                ' 60% gives 500.
                mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol + 41) & lBrPrv + 1, ConvertToAlpha(lBrKol + 41) & lBrPrv + rowIndex + 1)
                prevWBD = ConvertToAlpha(lBrKol + 40) & lBrPrv + 1
                currentWBD = ConvertToAlpha(lBrKol + 38) & lBrPrv + 1
                mybounds111.Formula = "=IF(ISERROR(" & currentWBD & "/" & prevWBD & "),0,(" & currentWBD & "/" & prevWBD & "))"

                mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol + 41) & lBrPrv + 1, ConvertToAlpha(lBrKol + 41) & lBrPrv + rowIndex + 1)
                prevWBD = ConvertToAlpha(lBrKol + 40) & lBrPrv + 1
                currentWBD = ConvertToAlpha(lBrKol + 38) & lBrPrv + 1
                mybounds111.Formula = "=IF(ISERROR(" & currentWBD & "/" & prevWBD & "),0,(" & currentWBD & "/" & prevWBD & "))"

                ' Offset +42 compares that scaled value with the three-month average in +37.
                mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol + 42) & lBrPrv + 1, ConvertToAlpha(lBrKol + 42) & lBrPrv + rowIndex + 1)
                prevWBD = ConvertToAlpha(lBrKol + 37) & lBrPrv + 1
                currentWBD = ConvertToAlpha(lBrKol + 41) & lBrPrv + 1
                mybounds111.Formula = "=IF(ISERROR(" & currentWBD & "/" & prevWBD & "),0,(" & currentWBD & "/" & prevWBD & "))"
                mybounds111.NumberFormat = "0.0%"

                ' Offset +43 compares the scaled value with the previous month's column at +20
                ' plus the month, which is +25 for month 5. For month 1 it reads +20, the last
                ' column of the block from +9 to +20.
                mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol + 43) & lBrPrv + 1, ConvertToAlpha(lBrKol + 43) & lBrPrv + rowIndex + 1)
                If Konv.ObjVoInt(datumDo.Month) = 1 Then
                    prevWBD = ConvertToAlpha(lBrKol + 19 + Konv.ObjVoInt(datumDo.Month)) & lBrPrv + 1
                Else
                    prevWBD = ConvertToAlpha(lBrKol + 20 + Konv.ObjVoInt(datumDo.Month)) & lBrPrv + 1
                End If


                currentWBD = ConvertToAlpha(lBrKol + 41) & lBrPrv + 1

                mybounds111.Formula = "=IF(ISERROR(" & currentWBD & "/" & prevWBD & "),0,(" & currentWBD & "/" & prevWBD & "))"
                mybounds111.NumberFormat = "0.0%"

                ' Offsets +44 and +45 repeat the last two comparisons using the unscaled current
                ' month in +38.
                mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol + 44) & lBrPrv + 1, ConvertToAlpha(lBrKol + 44) & lBrPrv + rowIndex + 1)
                prevWBD = ConvertToAlpha(lBrKol + 37) & lBrPrv + 1
                currentWBD = ConvertToAlpha(lBrKol + 38) & lBrPrv + 1
                mybounds111.Formula = "=IF(ISERROR(" & currentWBD & "/" & prevWBD & "),0,(" & currentWBD & "/" & prevWBD & "))"
                mybounds111.NumberFormat = "0.0%"

                mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol + 45) & lBrPrv + 1, ConvertToAlpha(lBrKol + 45) & lBrPrv + rowIndex + 1)

                If Konv.ObjVoInt(datumDo.Month) = 1 Then
                    prevWBD = ConvertToAlpha(lBrKol + 19 + Konv.ObjVoInt(datumDo.Month)) & lBrPrv + 1
                Else
                    prevWBD = ConvertToAlpha(lBrKol + 20 + Konv.ObjVoInt(datumDo.Month)) & lBrPrv + 1
                End If

                currentWBD = ConvertToAlpha(lBrKol + 38) & lBrPrv + 1

                mybounds111.Formula = "=IF(ISERROR(" & currentWBD & "/" & prevWBD & "),0,(" & currentWBD & "/" & prevWBD & "))"
                mybounds111.NumberFormat = "0.0%"

                ''' Tabellllaaa
                mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol + ColWidth - 2) & lBrPrv, ConvertToAlpha(lBrKol + ColWidth - 1) & lBrPrv + rowIndex + 1)
                mybounds111.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium, Excel.XlColorIndex.xlColorIndexAutomatic)
                'Column Settings
                mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol) & lBrPrv, ConvertToAlpha(lBrKol + ColWidth - 1) & (lBrPrv + rowIndex + 10))
                ' Autofit considers rows up to nine past the total row.
                mybounds111.EntireColumn.AutoFit()
                mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol) & lBrPrv, ConvertToAlpha(lBrKol + ColWidth - 1) & lBrPrv)
                mybounds111.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlMedium, Excel.XlColorIndex.xlColorIndexAutomatic)
                mybounds111.WrapText = True
                mybounds111.Font.Bold = True
                mybounds111.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
                ' These sizes are set after autofit, so the last 13 columns end up 15 wide and the
                ' header row 40 high.
                mybounds111 = oSheet.Range(ConvertToAlpha(lBrKol + ColWidth - 13) & lBrPrv, ConvertToAlpha(lBrKol + ColWidth - 1) & lBrPrv)
                mybounds111.ColumnWidth = 15
                mybounds111.RowHeight = 40
            Catch ex As COMException
                ' A COM error anywhere in the formula block shows its message and stops formatting
                ' for this table. The loop then continues with the next table.
                MsgBox(ex.Message, MsgBoxStyle.OkOnly)
            End Try

            ' The instance becomes visible after the first table is built and stays visible.
            oExcel.Visible = True
        Next Xk
        oExcel = Nothing
        Finally

        ' The culture is rebuilt from the saved name, but with '.' as the decimal separator and
        ' ',' as the group separator for both numbers and currency. This runs even when an
        ' exception leaves the Try block.
        oCultureInfo = New CultureInfo(CurrentThreadCultureString)
        oNumberInfo = New NumberFormatInfo()
        oNumberInfo.CurrencyDecimalSeparator = "."
        oNumberInfo.CurrencyGroupSeparator = ","
        oNumberInfo.NumberDecimalSeparator = "."
        oNumberInfo.NumberGroupSeparator = ","
        oCultureInfo.NumberFormat = oNumberInfo
        Thread.CurrentThread.CurrentCulture = oCultureInfo
        End Try
    End Sub

#End Region
End Class
End Namespace
