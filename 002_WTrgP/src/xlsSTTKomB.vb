' Builds an Excel report on a new one-sheet workbook from a DataSet, placing each table below a
' start cell and turning its numeric columns into live worksheet formulas. The ZaPrik setter first
' reshapes raw rows into one table of type blocks and records where each block and the SUBTOTAL
' row land (arrBrRed, SubTotal). Nacrtaj then relies on those positions to write values, headings,
' colours and the total, ratio and share formulas. The title setters write straight to the sheet
' relative to STARTROWINDEX, including the two day-count cells that the tracking and daily
' formulas reference. The thread culture is switched to en-US when the object is created and is
' restored at the end of Nacrtaj.
Imports System.Runtime.InteropServices
Imports System.Globalization

Public Class xlsSTTKomB
    ''' <summary>
    ''' Set by SetSumArr to the data column indexes, listed from the last column down to 2.
    ''' </summary>
    Private ArrSum() As Integer
    Private wDatumOd As Date
    Private wDatumDo As Date
    Private wDatum As String
    Private tNaslov As String
    Private tPatnik As String
    Private tRabDenMes As String
    Private tRabDenTek As String
    Private wKojIzv As String
    Private Podreduvanjw As String
    Private NaslovRpt As String
    Private dsZaPrik As DataSet
    Private pPeriod As String
    Private sPrik As String
    ''' <summary>
    ''' One entry per type block, holding the 1-based position of its header row in the reshaped
    ''' table. That position is also the row offset from STARTROWINDEX, because data row n is
    ''' written to sheet row STARTROWINDEX + n.
    ''' </summary>
    Private arrBrRed As New ArrayList
    ''' <summary>
    ''' Field initialisers run before the constructor body, so this holds the caller's culture name
    ''' from before AngliskaPoddrska switches to en-US.
    ''' </summary>
    Private reg As String = System.Threading.Thread.CurrentThread.CurrentCulture.ToString

    Dim Range As Excel.Range
    Dim lObjExcelApp As Excel.Application
    Dim lObjWorkBook As Excel.Workbook
    Dim lObjWorkSheet As Excel.Worksheet
    Dim STARTROWINDEX As Integer
    Dim STARTCOLUMNINDEX As Integer
    Dim RECORDCOUNT As Integer
    Dim COLUMNCOUNT As Integer
    Dim liTableCount As Integer = 0
    Dim colIndex As Integer
    Dim lsStartCell As String
    ''' <summary>
    ''' The 1-based position of the SUBTOTAL row, set by SrediZaPrik. It stays 0 when the data holds
    ''' no types of its own.
    ''' </summary>
    Dim SubTotal As Integer
    Private pPrikaziSto As String

    ''' <summary>
    ''' The start cell (PocetnaKelija) is the heading row of the first table. The title properties
    ''' write up to 4 rows above it, so it needs a row of at least 5 for those cells to exist.
    ''' </summary>
    Public Sub New(ByVal WorkSheetName As String, ByVal PocetnaKelija As String, ByVal PrikaziSto As String)

        pPrikaziSto = PrikaziSto
        AngliskaPoddrska()

        lObjExcelApp = New Excel.ApplicationClass
        lObjExcelApp.SheetsInNewWorkbook = 1
        lObjWorkBook = lObjExcelApp.Workbooks.Add
        lObjWorkSheet = CType(lObjWorkBook.Sheets(1), Excel.Worksheet)
        lObjWorkSheet.Name = WorkSheetName

        lsStartCell = PocetnaKelija
        ' Reads only the last character as the row and the first character as the column. For
        ' example "B7" gives row 7 and column 2.
        STARTROWINDEX = ObjVoInt(Microsoft.VisualBasic.Right(PocetnaKelija, 1))
        STARTCOLUMNINDEX = ConvertToInteger(CChar(Microsoft.VisualBasic.Left(PocetnaKelija, 1)))

    End Sub

    ''' <summary>
    ''' Example: with 10 columns the array has 8 slots (upper bound 7) and receives 9, 8, … 2, so
    ''' the Tip and Ime columns are left out.
    ''' </summary>
    Public Sub SetSumArr(ByVal dt As DataTable, ByVal kumul As Boolean)
        Dim i As Integer
        Dim j As Integer
        Dim arr(dt.Columns.Count - 3) As Integer

        i = 0
        j = 0
        i = dt.Columns.Count - 1

        While i >= 2
            arr(j) = i
            j = j + 1
            i = i - 1
        End While

        ArrSum = arr
    End Sub

    Private Function CreateArray(ByVal CusDataSample As Object, ByRef lObjDataTable As DataTable, ByVal liColumnIndex As Integer) As Object(,)
        'can be used generically for any datatype
        Dim lObjDataRow As DataRow
        ' VB array bounds are upper bounds, so this is (Rows.Count + 1) × 2. Only column 0 of the
        ' first Rows.Count rows is filled. The extra row and column stay empty.
        Dim lObjData(lObjDataTable.Rows.Count, 1) As Object
        Dim liRowCounter As Integer

        liRowCounter = 0
        For Each lObjDataRow In lObjDataTable.Rows
            lObjData(liRowCounter, 0) = lObjDataRow(liColumnIndex)
            liRowCounter = liRowCounter + 1
        Next
        Return lObjData
    End Function
    ''' <summary>
    ''' Works only for upper-case letters: "A" gives 1 and "E" gives 5.
    ''' </summary>
    Private Function ConvertToInteger(ByVal lcAlpha As Char) As Integer
        'Convert Alphabet Sequence in Numerical Order
        Return Asc(lcAlpha) - 64
    End Function
    ''' <summary>
    ''' Turns a 1-based column number into its letter name. For example 5 gives "E" and 28 gives
    ''' "AB".
    ''' </summary>
    Private Function ConvertToAlpha(ByVal liInt As Integer) As String
        'Convert numerical order to Alphapets
        If liInt >= 1 And liInt <= 26 Then
            Return Chr(liInt + 64)
        End If
        If liInt > 26 And liInt <= 52 Then
            Return "A" & Chr(liInt - 26 + 64)
        End If
        If liInt > 26 And liInt <= 52 Then
            Return "B" & Chr(liInt - 52 + 64)
        End If

        ' Finds the smallest group n with n×26 ≥ liInt−26. For example 60 gives n = 2, and 60−52 =
        ' 8 gives "H", so the result is "BH". For 79 it gives n = 3 and the result is "CA".
        Dim liLoopCounter As Integer = 0
        Do Until liLoopCounter * 26 >= (liInt - 26)
            liLoopCounter = liLoopCounter + 1
        Loop
        Dim lcGroupAlpha As String = Chr(liLoopCounter + 64)
        Dim lcFirstAlpha As String = Chr(liInt - (liLoopCounter * 26) + 64)
        Return Chr(liLoopCounter + 64) & Chr(liInt - (liLoopCounter * 26) + 64)
    End Function

    ''' <summary>
    ''' Switches the thread culture to en-US while the workbook is built. Numbers concatenated into
    ''' formula strings, such as the Decimal in DelRangeFix, then use "." as the decimal point.
    ''' </summary>
    Private Sub AngliskaPoddrska()
        If System.Threading.Thread.CurrentThread.CurrentCulture.LCID <> New CultureInfo("en-US").LCID Then
            Dim newCult As New CultureInfo("en-US")
            System.Threading.Thread.CurrentThread.CurrentCulture = newCult
        End If
    End Sub

    ''' <summary>
    ''' Expects ZaPrik or ZaPrikPravo to have been set. Group formulas appear only when ZaPrik
    ''' filled arrBrRed and SubTotal. At the end Excel is made visible and the culture is restored,
    ''' so the object cannot draw a second time.
    ''' </summary>
    Public Sub Nacrtaj()
        With dsZaPrik

            For liTableCount = 0 To .Tables.Count - 1
                Dim lObjTabela As DataTable = .Tables(liTableCount)

                ' Later tables are pushed down below the earlier ones. For table 2, RECORDCOUNT
                ' still holds table 1's row count when this line runs.
                If liTableCount = 1 Then
                    STARTROWINDEX = RECORDCOUNT + 10
                ElseIf liTableCount = 2 Then
                    STARTROWINDEX = RECORDCOUNT * 2 + 15
                End If
                RECORDCOUNT = .Tables(liTableCount).Rows.Count
                COLUMNCOUNT = .Tables(liTableCount).Columns.Count

                'fill table column values
                For colIndex = 0 To COLUMNCOUNT - 1
                    ' One column of data rows, from STARTROWINDEX+1 to STARTROWINDEX+RECORDCOUNT.
                    ' The heading row itself is STARTROWINDEX.
                    Range = lObjWorkSheet.Range(lObjWorkSheet.Cells(STARTROWINDEX + 1, STARTCOLUMNINDEX + colIndex), lObjWorkSheet.Cells(STARTROWINDEX + RECORDCOUNT, STARTCOLUMNINDEX + colIndex))

                    If (colIndex < 2) Then
                        Range.NumberFormat = "@"
                    Else
                        Range.NumberFormat = "#,##0.0"
                    End If

                    ' Writing the whole array at once fills the column in one call instead of cell
                    ' by cell.
                    Range.Value = CreateArray(lObjTabela.Rows(0)(colIndex), lObjTabela, colIndex)
                Next colIndex

                Dim lsKolonaString() As String
                ReDim lsKolonaString(COLUMNCOUNT)

                For colIndex = 0 To COLUMNCOUNT - 1
                    lsKolonaString(colIndex) = lObjTabela.Columns(colIndex).ColumnName.ToString
                Next

                Dim X As Integer = 0

                For X = 0 To COLUMNCOUNT - 1
                    ' Offsets (X,0) put each column name in the heading row at STARTROWINDEX.
                    ImeKol(Range, X, 0, X, 0, lsKolonaString(X))
                Next

                'set table heading
                Try
                    ' Only headings from column offset 2 onward get the dark style. The Tip and
                    ' Ime headings are blanked just below.
                    ZemiCistRange(Range, 2, 0, COLUMNCOUNT - 1, 0)
                    Range.Borders.Weight = Excel.XlBorderWeight.xlHairline
                    Range.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlThin, Excel.XlColorIndex.xlColorIndexAutomatic, System.Reflection.Missing.Value)
                    Range.Interior.ColorIndex = 56
                    Range.Font.ColorIndex = 19
                    Range.Font.Bold = True
                    Range.Font.Name = "Calibri"
                    Range.WrapText = True

                    Range.RowHeight = 25

                    Range.ColumnWidth = 10

                    ZemiCistRange(Range, 0, 0, COLUMNCOUNT - 1, 0)
                    Range.ColumnWidth = 10
                    ZemiCistRange(Range, 0, 0, 0, 0)
                    Range.ColumnWidth = 10
                    Range.Value = ""

                    ZemiCistRange(Range, 1, 0, 1, 0)
                    Range.ColumnWidth = 40
                    Range.Value = ""
                    ' Adds grid borders to the data rows 1..RECORDCOUNT. The next block then
                    ' outlines the Tip and Ime pair on its own.
                    ZemiCistRange(Range, 0, 1, COLUMNCOUNT - 1, RECORDCOUNT)
                    Range.Borders.Weight = Excel.XlBorderWeight.xlHairline
                    Range.Borders.LineStyle = Excel.XlLineStyle.xlContinuous
                    Range.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlThin, Excel.XlColorIndex.xlColorIndexAutomatic, System.Reflection.Missing.Value)

                    ZemiCistRange(Range, 0, 1, 1, RECORDCOUNT)
                    Range.Borders.Weight = Excel.XlBorderWeight.xlHairline
                    Range.Borders.LineStyle = Excel.XlLineStyle.xlContinuous
                    Range.BorderAround(Excel.XlLineStyle.xlContinuous, Excel.XlBorderWeight.xlThin, Excel.XlColorIndex.xlColorIndexAutomatic, System.Reflection.Missing.Value)

                    Dim piRed As Integer
                    Dim Red As Integer
                    Dim k As Integer
                    Dim Formula As String
                    Dim formulaTargetPom As String
                    ' Each pass closes the previous type block (piRed up to Red). Example: with
                    ' types A and B and 3 subdivisions, arrBrRed = {1,6,13}. The SUBTOTAL row is
                    ' 11, the final block runs 13–17 and RECORDCOUNT = 17.
                    For k = 0 To arrBrRed.Count - 1
                        Red = ObjVoInt(arrBrRed(k))
                        ZemiCistRange(Range, 0, Red, COLUMNCOUNT - 1, Red)
                        Range.Interior.ColorIndex = 38
                        If k < arrBrRed.Count - 1 Then
                            ' Collects the first subdivision cell of each real type, e.g.
                            ' C(S+2)+C(S+7). The loop skips the last entry, "Total Solrozo-m".
                            formulaTargetPom = formulaTargetPom & ConvertToAlpha(STARTCOLUMNINDEX + 2) & STARTROWINDEX + Red + 1 & "+"
                            ' Collects each real type's header cell, e.g. C(S+1)+C(S+6). This
                            ' later becomes the SUBTOTAL formula.
                            Formula = Formula & ConvertToAlpha(STARTCOLUMNINDEX + 2) & STARTROWINDEX + Red & "+"
                        End If
                        If k > 0 AndAlso k < arrBrRed.Count - 1 Then

                            ZemiCistRange(Range, 2, piRed, 3, piRed)
                            ' Red−1 is the previous block's TOTAL row, so the block header repeats
                            ' its total. The reference is relative, so column 3 points at column
                            ' 3.
                            Range.Formula = "=" & ConvertToAlpha(STARTCOLUMNINDEX + 2) & STARTROWINDEX + Red - 1
                            ' Fills the TOTAL row with the sum of the subdivision rows
                            ' piRed+1..Red−2.
                            SumaKol(Range, 2, Red - 1, 3, Red - 1, 2, piRed + 1, 2, Red - 2)

                            ' Column 5 = Result/Target and column 6 = Tracking/Target. ISERROR
                            ' returns 0 when Target is empty or 0.
                            DelRange(Range, 5, piRed, 5, Red - 2, 2, piRed, 3, piRed)
                            DelRange(Range, 6, piRed, 6, Red - 2, 2, piRed, 4, piRed)

                            ' Share of each row against the SUBTOTAL row. The "$" keeps that row
                            ' fixed while the formula fills down.
                            ProcKol(Range, 8, piRed, 8, Red - 2, 2, piRed, 2, SubTotal)
                            ProcKol(Range, 9, piRed, 9, Red - 2, 3, piRed, 3, SubTotal)
                            ZemiCistRange(Range, 4, piRed, 4, Red - 2)
                            ' In VB "+" and "−" bind tighter than "&", so row numbers are added
                            ' before being joined. Column 4 = Target ÷ the day cell written by
                            ' RabDenTek × the day cell written by RabDenMes.
                            Range.Formula = "=" & ConvertToAlpha(STARTCOLUMNINDEX + 2) & STARTROWINDEX + piRed & "/" & ConvertToAlpha(STARTCOLUMNINDEX + 3) & "$" & STARTROWINDEX - 2 & "*" & ConvertToAlpha(STARTCOLUMNINDEX + 3) & "$" & STARTROWINDEX - 1

                            ZemiCistRange(Range, 7, piRed, 7, Red - 2)
                            ' Column 7 = (Target − Result) ÷ (RabDenMes days − RabDenTek days),
                            ' giving the amount needed per remaining day.
                            Range.Formula = "=(" & ConvertToAlpha(STARTCOLUMNINDEX + 2) & STARTROWINDEX + piRed & "-" & ConvertToAlpha(STARTCOLUMNINDEX + 3) & STARTROWINDEX + piRed & ")/(" & ConvertToAlpha(STARTCOLUMNINDEX + 3) & "$" & STARTROWINDEX - 1 & "-" & ConvertToAlpha(STARTCOLUMNINDEX + 3) & "$" & STARTROWINDEX - 2 & ")"

                        ElseIf k > 0 AndAlso k = arrBrRed.Count - 1 Then

                            ' The last type is "Total Solrozo-m", so the group handled here is
                            ' the one before it, whose TOTAL row sits right above the SUBTOTAL
                            ' row.
                            ZemiCistRange(Range, 2, piRed, 3, piRed)
                            Range.Formula = "=" & ConvertToAlpha(STARTCOLUMNINDEX + 2) & STARTROWINDEX + SubTotal - 1
                            SumaKol(Range, 2, SubTotal - 1, 3, SubTotal - 1, 2, piRed + 1, 2, SubTotal - 2)

                            DelRange(Range, 5, piRed, 5, SubTotal - 2, 2, piRed, 3, piRed)
                            DelRange(Range, 6, piRed, 6, SubTotal - 2, 2, piRed, 4, piRed)

                            ProcKol(Range, 8, piRed, 8, SubTotal - 2, 2, piRed, 2, SubTotal)
                            ProcKol(Range, 9, piRed, 9, SubTotal - 2, 3, piRed, 3, SubTotal)
                            ZemiCistRange(Range, 4, piRed, 4, SubTotal - 2)
                            Range.Formula = "=" & ConvertToAlpha(STARTCOLUMNINDEX + 2) & STARTROWINDEX + piRed & "/" & ConvertToAlpha(STARTCOLUMNINDEX + 3) & "$" & STARTROWINDEX - 2 & "*" & ConvertToAlpha(STARTCOLUMNINDEX + 3) & "$" & STARTROWINDEX - 1

                            ZemiCistRange(Range, 7, piRed, 7, SubTotal - 2)
                            Range.Formula = "=(" & ConvertToAlpha(STARTCOLUMNINDEX + 2) & STARTROWINDEX + piRed & "-" & ConvertToAlpha(STARTCOLUMNINDEX + 3) & STARTROWINDEX + piRed & ")/(" & ConvertToAlpha(STARTCOLUMNINDEX + 3) & "$" & STARTROWINDEX - 1 & "-" & ConvertToAlpha(STARTCOLUMNINDEX + 3) & "$" & STARTROWINDEX - 2 & ")"
                        End If
                        piRed = Red
                    Next k

                    ' With no data types there is no SUBTOTAL row, and offset 0 is the header row.
                    If SubTotal > 0 Then
                        ' Fills the ratio, daily and share cells of the SUBTOTAL row. Its own
                        ' shares come out as itself divided by itself.
                        DelRange(Range, 5, SubTotal, 5, SubTotal, 2, SubTotal, 3, SubTotal)
                        DelRange(Range, 6, SubTotal, 6, SubTotal, 2, SubTotal, 4, SubTotal)

                        ZemiCistRange(Range, 7, SubTotal, 7, SubTotal)
                        Range.Formula = "=(" & ConvertToAlpha(STARTCOLUMNINDEX + 2) & STARTROWINDEX + SubTotal & "-" & ConvertToAlpha(STARTCOLUMNINDEX + 3) & STARTROWINDEX + SubTotal & ")/(" & ConvertToAlpha(STARTCOLUMNINDEX + 3) & "$" & STARTROWINDEX - 1 & "-" & ConvertToAlpha(STARTCOLUMNINDEX + 3) & "$" & STARTROWINDEX - 2 & ")"

                        ProcKol(Range, 8, SubTotal, 8, SubTotal, 2, SubTotal, 2, SubTotal)
                        ProcKol(Range, 9, SubTotal, 9, SubTotal, 3, SubTotal, 3, SubTotal)
                        ZemiCistRange(Range, 2, SubTotal, 4, SubTotal)
                        If Formula IsNot Nothing Then
                            ' Filled across columns 2..4, the relative references shift, so each
                            ' column sums the same column of every real type header.
                            Range.Formula = "=" & Formula.TrimEnd("+"c)
                        End If

                        'Suma za redovi i lesiti i desni 
                        ZemiCistRange(Range, 0, SubTotal, COLUMNCOUNT - 1, SubTotal)
                        Range.Interior.ColorIndex = 38
                    End If

                    ' RECORDCOUNT is the last row: the TOTAL row of the "Total Solrozo-m" block.
                    ZemiCistRange(Range, 0, RECORDCOUNT, COLUMNCOUNT - 1, RECORDCOUNT)
                    Range.Interior.ColorIndex = 38


                    ' Filling the first-subdivision sum down the final block shifts every
                    ' reference by the same amount. Each row therefore adds the matching
                    ' subdivision of each type, and the last row adds their TOTAL rows. This holds
                    ' because every block lists the same subdivisions in the same order.
                    ZemiCistRange(Range, 2, piRed + 1, 3, RECORDCOUNT)
                    If formulaTargetPom IsNot Nothing Then
                        Range.Formula = "=" & formulaTargetPom.TrimEnd("+"c)
                    End If

                    ZemiCistRange(Range, 2, piRed, 3, piRed)
                    ' piRed now points at the "Total Solrozo-m" header, which repeats the final
                    ' TOTAL row.
                    Range.Formula = "=" & ConvertToAlpha(STARTCOLUMNINDEX + 2) & STARTROWINDEX + RECORDCOUNT
                    ' Stops at RECORDCOUNT−1, so the final TOTAL row keeps its summed Tracking
                    ' value and gets no Tracking formula.
                    ZemiCistRange(Range, 4, piRed, 4, RECORDCOUNT - 1)
                    Range.Formula = "=" & ConvertToAlpha(STARTCOLUMNINDEX + 2) & STARTROWINDEX + piRed & "/" & ConvertToAlpha(STARTCOLUMNINDEX + 3) & "$" & STARTROWINDEX - 2 & "*" & ConvertToAlpha(STARTCOLUMNINDEX + 3) & "$" & STARTROWINDEX - 1

                    DelRange(Range, 5, piRed, 5, RECORDCOUNT - 1, 2, piRed, 3, piRed)
                    DelRange(Range, 6, piRed, 6, RECORDCOUNT - 1, 2, piRed, 4, piRed)

                    ZemiCistRange(Range, 7, piRed, 7, RECORDCOUNT - 1)
                    Range.Formula = "=(" & ConvertToAlpha(STARTCOLUMNINDEX + 2) & STARTROWINDEX + piRed & "-" & ConvertToAlpha(STARTCOLUMNINDEX + 3) & STARTROWINDEX + piRed & ")/(" & ConvertToAlpha(STARTCOLUMNINDEX + 3) & "$" & STARTROWINDEX - 1 & "-" & ConvertToAlpha(STARTCOLUMNINDEX + 3) & "$" & STARTROWINDEX - 2 & ")"
                    ' Shares in the final block are measured against its own TOTAL row, not
                    ' against SUBTOTAL.
                    ProcKol(Range, 8, piRed, 8, RECORDCOUNT - 1, 2, piRed, 2, RECORDCOUNT)
                    ProcKol(Range, 9, piRed, 9, RECORDCOUNT - 1, 3, piRed, 3, RECORDCOUNT)


                Catch ex As COMException
                    ' Only Excel COM failures are reported. Any other exception ends the loop and
                    ' leaves the culture switched.
                    MsgBox(ex.Message)
                End Try

                Try
                Catch ex As COMException
                End Try

            Next
            ' Excel is handed to the user rather than saved or closed.
            lObjExcelApp.Visible = True
            VratiPoddrska()
            lObjExcelApp = Nothing
        End With
    End Sub


    ''' <summary>
    ''' Turns column and row offsets from the start cell into an A1 range and stores it in the
    ''' shared Range. Row offset 0 is the heading row and negative offsets reach the title rows
    ''' above it.
    ''' </summary>
    Private Sub ZemiCistRange(ByRef Range As Excel.Range, ByVal Kol1 As Integer, ByVal Red1 As Integer, ByVal Kol2 As Integer, ByVal Red2 As Integer)
        Range = lObjWorkSheet.Range(ConvertToAlpha(STARTCOLUMNINDEX + Kol1) & (STARTROWINDEX + Red1), ConvertToAlpha(STARTCOLUMNINDEX + Kol2) & (STARTROWINDEX + Red2))
    End Sub

    Private Sub MakFontRange(ByRef Range As Excel.Range, ByVal Kol1 As Integer, ByVal Red1 As Integer, ByVal Kol2 As Integer, ByVal Red2 As Integer)
        Try
            Range = lObjWorkSheet.Range(ConvertToAlpha(STARTCOLUMNINDEX + Kol1) & (STARTROWINDEX + Red1), ConvertToAlpha(STARTCOLUMNINDEX + Kol2) & (STARTROWINDEX + Red2))
            Range.Font.Name = "MAC C Swiss"
        Catch ex As COMException
        End Try
    End Sub

    ''' <summary>
    ''' Like ZemiCistRange, but also colours the range. Excel errors are ignored.
    ''' </summary>
    Private Sub BojaRange(ByRef Range As Excel.Range, ByVal Kol1 As Integer, ByVal Red1 As Integer, ByVal Kol2 As Integer, ByVal Red2 As Integer, ByVal ColorIndex As Integer)
        Try
            Range = lObjWorkSheet.Range(ConvertToAlpha(STARTCOLUMNINDEX + Kol1) & (STARTROWINDEX + Red1), ConvertToAlpha(STARTCOLUMNINDEX + Kol2) & (STARTROWINDEX + Red2))
            Range.Interior.ColorIndex = ColorIndex
        Catch ex As COMException
        End Try
    End Sub

    ''' <summary>
    ''' Covers the data rows of one column, based on the current RECORDCOUNT.
    ''' </summary>
    Private Sub FormatKolona(ByRef Range As Excel.Range, ByVal Kol As Integer, ByVal Form As String)
        Try
            Range = lObjWorkSheet.Range(ConvertToAlpha(STARTCOLUMNINDEX + Kol) & (STARTROWINDEX + 1), ConvertToAlpha(STARTCOLUMNINDEX + Kol) & (STARTROWINDEX + RECORDCOUNT))
            Range.NumberFormat = Form
        Catch ex As COMException
        End Try
    End Sub

    ''' <summary>
    ''' Clears and merges the target before writing a bold, wrapped caption.
    ''' </summary>
    Private Sub ImeKol(ByRef Range As Excel.Range, ByVal Kol1 As Integer, ByVal Red1 As Integer, ByVal Kol2 As Integer, ByVal Red2 As Integer, ByVal Ime As String)
        Try
            Range = lObjWorkSheet.Range(ConvertToAlpha(STARTCOLUMNINDEX + Kol1) & (STARTROWINDEX + Red1), ConvertToAlpha(STARTCOLUMNINDEX + Kol2) & (STARTROWINDEX + Red2))
            Range.Clear()
            Range.Merge()
            Range.Value = Ime
            Range.Font.Bold = True
            Range.WrapText = True
        Catch ex As COMException
        End Try
    End Sub

    ''' <summary>
    ''' Like ImeKol but without bold or wrap, and the text is trimmed. Null text throws
    ''' NullReferenceException, which the COMException catch does not handle.
    ''' </summary>
    Private Sub TextRange(ByRef Range As Excel.Range, ByVal Kol1 As Integer, ByVal Red1 As Integer, ByVal Kol2 As Integer, ByVal Red2 As Integer, ByVal Text As String)
        Try
            Range = lObjWorkSheet.Range(ConvertToAlpha(STARTCOLUMNINDEX + Kol1) & (STARTROWINDEX + Red1), ConvertToAlpha(STARTCOLUMNINDEX + Kol2) & (STARTROWINDEX + Red2))
            Range.Clear()
            Range.Merge()
            Range.Value = Text.Trim
        Catch ex As COMException
        End Try
    End Sub

    ''' <summary>
    ''' Writes a SUM over the source block. When the target spans several cells, Excel shifts the
    ''' relative references for each cell.
    ''' </summary>
    Private Sub SumaKol(ByRef Range As Excel.Range, ByVal Kol1 As Integer, ByVal Red1 As Integer, ByVal Kol2 As Integer, ByVal Red2 As Integer, ByVal SKol1 As Integer, ByVal SRed1 As Integer, ByVal SKol2 As Integer, ByVal SRed2 As Integer)
        Try
            Range = lObjWorkSheet.Range(ConvertToAlpha(STARTCOLUMNINDEX + Kol1) & (STARTROWINDEX + Red1), ConvertToAlpha(STARTCOLUMNINDEX + Kol2) & (STARTROWINDEX + Red2))
            Range.Formula = "=SUM(" & ConvertToAlpha(STARTCOLUMNINDEX + SKol1) & (STARTROWINDEX + SRed1) & ":" & ConvertToAlpha(STARTCOLUMNINDEX + SKol2) & (STARTROWINDEX + SRed2) & ")"
        Catch ex As COMException
        End Try
    End Sub

    ''' <summary>
    ''' The range is written end:start. Excel accepts either corner order. An error (for example, no
    ''' numbers) becomes 0.
    ''' </summary>
    Private Sub AverKol(ByRef Range As Excel.Range, ByVal Kol1 As Integer, ByVal Red1 As Integer, ByVal Kol2 As Integer, ByVal Red2 As Integer, ByVal SKol1 As Integer, ByVal SRed1 As Integer, ByVal SKol2 As Integer, ByVal SRed2 As Integer)
        Try
            Range = lObjWorkSheet.Range(ConvertToAlpha(STARTCOLUMNINDEX + Kol1) & (STARTROWINDEX + Red1), ConvertToAlpha(STARTCOLUMNINDEX + Kol2) & (STARTROWINDEX + Red2))

            Dim startRed As String = ConvertToAlpha(STARTCOLUMNINDEX + SKol1) & (STARTROWINDEX + SRed1)
            Dim endRed As String = ConvertToAlpha(STARTCOLUMNINDEX + SKol2) & (STARTROWINDEX + SRed2)
            Range.Formula = "=IF(ISERROR(AVERAGE(" & endRed & ":" & startRed & ")),0,(AVERAGE(" & endRed & ":" & startRed & ")))"
        Catch ex As COMException
        End Try
    End Sub

    ''' <summary>
    ''' Writes SKol2/SKol1 rows, returning 0 when the division fails (empty or zero divisor).
    ''' </summary>
    Private Sub DelRange(ByRef Range As Excel.Range, ByVal Kol1 As Integer, ByVal Red1 As Integer, ByVal Kol2 As Integer, ByVal Red2 As Integer, ByVal SKol1 As Integer, ByVal SRed1 As Integer, ByVal SKol2 As Integer, ByVal SRed2 As Integer)
        Try
            Range = lObjWorkSheet.Range(ConvertToAlpha(STARTCOLUMNINDEX + Kol1) & (STARTROWINDEX + Red1), ConvertToAlpha(STARTCOLUMNINDEX + Kol2) & (STARTROWINDEX + Red2))

            Dim startRed As String = ConvertToAlpha(STARTCOLUMNINDEX + SKol1) & (STARTROWINDEX + SRed1)
            Dim endRed As String = ConvertToAlpha(STARTCOLUMNINDEX + SKol2) & (STARTROWINDEX + SRed2)
            Range.Formula = "=IF(ISERROR(" & endRed & "/" & startRed & "),0,(" & endRed & "/" & startRed & "))"
        Catch ex As COMException
        End Try
    End Sub

    ''' <summary>
    ''' Divides one cell by a constant. The constant is joined as text using the current culture,
    ''' here en-US.
    ''' </summary>
    Private Sub DelRangeFix(ByRef Range As Excel.Range, ByVal Kol1 As Integer, ByVal Red1 As Integer, ByVal Kol2 As Integer, ByVal Red2 As Integer, ByVal SKol1 As Integer, ByVal SRed1 As Integer, ByVal fix As Decimal)
        Try
            Range = lObjWorkSheet.Range(ConvertToAlpha(STARTCOLUMNINDEX + Kol1) & (STARTROWINDEX + Red1), ConvertToAlpha(STARTCOLUMNINDEX + Kol2) & (STARTROWINDEX + Red2))

            Dim startRed As String = ConvertToAlpha(STARTCOLUMNINDEX + SKol1) & (STARTROWINDEX + SRed1)
            Range.Formula = "=IF(ISERROR(" & startRed & "/" & fix & "),0,(" & startRed & "/" & fix & "))"
        Catch ex As COMException
        End Try
    End Sub

    ''' <summary>
    ''' The divisor row carries "$", so a multi-row target keeps dividing by that one totals row.
    ''' </summary>
    Private Sub ProcKol(ByRef Range As Excel.Range, ByVal Kol1 As Integer, ByVal Red1 As Integer, ByVal Kol2 As Integer, ByVal Red2 As Integer, ByVal SKol1 As Integer, ByVal SRed1 As Integer, ByVal SKol2 As Integer, ByVal SRed2 As Integer)
        Try
            Range = lObjWorkSheet.Range(ConvertToAlpha(STARTCOLUMNINDEX + Kol1) & (STARTROWINDEX + Red1), ConvertToAlpha(STARTCOLUMNINDEX + Kol2) & (STARTROWINDEX + Red2))
            Range.NumberFormat = "0.00%"

            Range.Formula = "=(" & ConvertToAlpha(STARTCOLUMNINDEX + SKol1) & (STARTROWINDEX + SRed1) & "/" & ConvertToAlpha(STARTCOLUMNINDEX + SKol2) & "$" & (STARTROWINDEX + SRed2) & ")"

        Catch ex As COMException
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the saved culture but forces "." as decimal and "," as group separator for both
    ''' numbers and currency.
    ''' </summary>
    Private Sub VratiPoddrska()
        Dim vratiTekovna As New CultureInfo(reg)
        Dim NumberDecimalSeparator As New NumberFormatInfo
        NumberDecimalSeparator.CurrencyDecimalSeparator = "."
        NumberDecimalSeparator.CurrencyGroupSeparator = ","
        NumberDecimalSeparator.NumberDecimalSeparator = "."
        NumberDecimalSeparator.NumberGroupSeparator = ","

        vratiTekovna.NumberFormat = NumberDecimalSeparator
        System.Threading.Thread.CurrentThread.CurrentCulture = vratiTekovna
    End Sub


    ''' <summary>
    ''' Output layout per type: a header row, one row per subdivision and a TOTAL row. SUBTOTAL and
    ''' a blank row follow the last real type, and the synthetic "Total Solrozo-m" block comes last.
    ''' Target is left empty for Nacrtaj's formulas to fill.
    ''' </summary>
    Private Function SrediZaPrik(ByVal NeSredenDS As DataSet) As DataSet

        Dim dsNov As New DataSet
        Dim colTip As New Hashtable()
        Dim arrTip As New ArrayList()
        Dim colImePodel As New Hashtable()
        Dim arrImePodel As New ArrayList()

        Dim lNasloviDr As DataRow
        For Each lNasloviDr In NeSredenDS.Tables(0).Rows
            Try
                If (ObjVoStr(lNasloviDr("Tip")).Trim) <> "" Then
                    ' Hashtable.Add throws on a duplicate key, and the catch then skips
                    ' arrTip.Add. As a result each Tip is listed once, with the Ime of its first
                    ' row.
                    colTip.Add(lNasloviDr("Tip"), lNasloviDr("Ime"))
                    arrTip.Add(lNasloviDr("Tip"))
                End If
            Catch ex As Exception
            End Try


            Try
                If (ObjVoStr(lNasloviDr("SifraPodel")).Trim <> "") Then
                    colImePodel.Add(lNasloviDr("SifraPodel"), lNasloviDr("ImePodel"))
                    arrImePodel.Add(lNasloviDr("SifraPodel"))
                End If
            Catch ex As Exception
            End Try

        Next

        ' Always added after the real types, so it is the last block and its values become
        ' cross-type sums in Nacrtaj.
        colTip.Add("Total Solrozo-m", "Total Solrozo-m")
        arrTip.Add("Total Solrozo-m")

        dsNov.Tables.Add("sr")
        With dsNov.Tables(0).Columns
            .Add("Tip")
            .Add("Ime")
            .Add("Target Kg")
            .Add("Result")
            .Add("Tracking")
            .Add("% od Target")
            .Add("% od Tracking")
            .Add("Dnevno do celta")
            .Add("% ucestvo VS target")
            .Add("% Ucestvo VS result")
        End With

        Dim tekstTip As String
        Dim sifraPodel As String
        For i As Integer = 0 To arrTip.Count - 1
            tekstTip = ObjVoStr(arrTip(i)).Trim
            dsNov.Tables(0).Rows.Add(New Object() {tekstTip, colTip(tekstTip)})
            ' Rows.Count right after the add is the header's 1-based position. For example, the
            ' first type gives 1.
            arrBrRed.Add(dsNov.Tables(0).Rows.Count)
            For j As Integer = 0 To arrImePodel.Count - 1
                Dim reset As Boolean = True
                sifraPodel = ObjVoStr(arrImePodel(j)).Trim
                Dim dr As DataRow
                For Each dr In NeSredenDS.Tables(0).Rows
                    If ObjVoStr(dr("Tip")).Trim = tekstTip AndAlso ObjVoStr(dr("SifraPodel")).Trim = sifraPodel Then
                        ' "V" takes Vr_Krajna and "T" takes BrutoTezina ÷ 1000 (2500 becomes 2.5).
                        ' Any other value takes Kolicina. Only the first matching raw row is used.
                        If (pPrikaziSto = "V") Then
                            dsNov.Tables(0).Rows.Add(New Object() {sifraPodel, colImePodel(sifraPodel), "", dr("Vr_Krajna")})
                        ElseIf (pPrikaziSto = "T") Then
                            dsNov.Tables(0).Rows.Add(New Object() {sifraPodel, colImePodel(sifraPodel), "", Decimal.Divide(ObjVoDec(dr("BrutoTezina")), 1000)})
                        Else
                            dsNov.Tables(0).Rows.Add(New Object() {sifraPodel, colImePodel(sifraPodel), "", dr("Kolicina")})
                        End If
                        reset = False
                        Exit For
                    End If
                Next
                ' A subdivision with no row for this type still gets a "0" row, so every block has
                ' the same number of rows, in arrImePodel order.
                If (reset = True) Then
                    dsNov.Tables(0).Rows.Add(New Object() {sifraPodel, colImePodel(sifraPodel), "", "0"})
                End If

            Next

            dsNov.Tables(0).Rows.Add(New Object() {"", "TOTAL"})
            ' Count - 2 is the last type read from the data, because "Total Solrozo-m" is always
            ' appended last.
            If (i = arrTip.Count - 2) Then
                ' Rows.Count after this add is the SUBTOTAL row's position. The blank row after it
                ' puts two rows between that TOTAL and the next header.
                dsNov.Tables(0).Rows.Add(New Object() {"SUBTOTAL", "Solrozo-M"})
                SubTotal = dsNov.Tables(0).Rows.Count
                dsNov.Tables(0).Rows.Add(New Object() {"", ""})
            End If

        Next

        If (dsNov.Tables(0).Rows.Count < 1) Then
            dsNov.Tables(0).Rows.Add(New Object() {"", ""})
        End If

        Return dsNov
    End Function



    ''' <summary>
    ''' Writes the merged title across column offsets 4..10, four rows above the heading row,
    ''' relative to the current STARTROWINDEX.
    ''' </summary>
    Public Property Naslov() As String
        Get
            Return tNaslov
        End Get
        Set(ByVal Value As String)
            TextRange(Range, 4, -4, 10, -4, Value)
            MakFontRange(Range, 4, -4, 10, -4)
        End Set
    End Property

    Public Property Patnik() As String
        Get
            Return tPatnik
        End Get
        Set(ByVal Value As String)
            TextRange(Range, 4, -2, 10, -2, Value)
            MakFontRange(Range, 4, -2, 10, -2)
        End Set
    End Property

    ''' <summary>
    ''' Column 3 of the row just above the heading is the day count that Nacrtaj's Tracking and
    ''' daily formulas reference as STARTROWINDEX−1.
    ''' </summary>
    Public Property RabDenMes() As String
        Get
            Return tRabDenMes
        End Get
        Set(ByVal Value As String)
            TextRange(Range, 2, -1, 2, -1, "Vkupno denovi")
            tRabDenMes = Value
            TextRange(Range, 3, -1, 3, -1, Value)
        End Set
    End Property

    ''' <summary>
    ''' Column 3 two rows above the heading is the day count referenced as STARTROWINDEX−2 in the
    ''' Tracking and daily formulas.
    ''' </summary>
    Public Property RabDenTek() As String
        Get
            Return tRabDenTek
        End Get
        Set(ByVal Value As String)
            TextRange(Range, 2, -2, 2, -2, "Denovi")
            tRabDenTek = Value
            TextRange(Range, 3, -2, 3, -2, Value)
        End Set
    End Property

    ''' <summary>
    ''' Writes "Period : " and the value, merged over column offsets 0..3, four rows above the
    ''' heading.
    ''' </summary>
    Public Property Period() As String
        Get
            Return pPeriod
        End Get
        Set(ByVal Value As String)
            TextRange(Range, 0, -4, 3, -4, "Period : " & Value)
            MakFontRange(Range, 0, -4, 3, -4)
        End Set
    End Property

    ''' <summary>
    ''' Reshapes the raw data and fills arrBrRed and SubTotal, which Nacrtaj's group formulas depend
    ''' on.
    ''' </summary>
    Public Property ZaPrik() As DataSet
        Get
            Return dsZaPrik
        End Get
        Set(ByVal Value As DataSet)
            dsZaPrik = SrediZaPrik(Value)
        End Set
    End Property

    ''' <summary>
    ''' Stores the DataSet unchanged. arrBrRed and SubTotal are not filled, so Nacrtaj writes values
    ''' and styling but none of the block totals or ratios.
    ''' </summary>
    Public Property ZaPrikPravo() As DataSet
        Get
            Return dsZaPrik
        End Get
        Set(ByVal Value As DataSet)
            dsZaPrik = Value
        End Set
    End Property

    Public Property DatumOd() As Date
        Get
            Return wDatumOd
        End Get
        Set(ByVal Value As Date)
            wDatumOd = Value
        End Set
    End Property

    Public Property DatumDo() As Date
        Get
            Return wDatumDo
        End Get
        Set(ByVal Value As Date)
            wDatumDo = Value
        End Set
    End Property

    ''' <summary>
    ''' Writes "Datum : " and the value three rows above the heading. The value is not stored in
    ''' wDatum.
    ''' </summary>
    Public Property Datum() As String
        Get
            Return wDatum
        End Get
        Set(ByVal Value As String)
            TextRange(Range, 0, -3, 3, -3, "Datum : " & Value)
            MakFontRange(Range, 0, -3, 3, -3)
        End Set
    End Property

    Public Property KojIzv() As String
        Get
            Return wKojIzv
        End Get
        Set(ByVal Value As String)
            wKojIzv = Value
        End Set
    End Property

End Class
