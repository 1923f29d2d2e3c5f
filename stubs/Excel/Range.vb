' Stand-in for Excel's Range, Font, Interior, Borders and Border (Excel interop): a block of cells
' of a worksheet, read and written through ClosedXML as Excel would do it.
'  - Values put in follow Excel: text that reads as a number becomes a number (unless the cell is
'    formatted "@"), a leading "'" keeps the rest as text, a leading "=" makes a formula.
'  - An array put in a range fills it from its top left; cells the array does not reach get #N/A,
'    and a one-dimensional array is one row, repeated on every row.
'  - A formula put in a range of several cells is moved for each cell, as Excel fills it: its
'    relative references follow the cell.
'  - ColorIndex n is Excel's palette colour n (palette index n + 7 in the file).
Imports System.Globalization
Imports ClosedXML.Excel

Namespace Excel

    Public Class Range

        Friend Enum Vid
            Keli
            Redovi
            Koloni
        End Enum

        Friend ReadOnly List As Worksheet
        Friend ReadOnly R1, C1, R2, C2 As Integer
        Private ReadOnly wVid As Vid

        Friend Sub New(ByVal wList As Worksheet, ByVal wR1 As Integer, ByVal wC1 As Integer, ByVal wR2 As Integer, ByVal wC2 As Integer, ByVal Nacin As Vid)
            List = wList
            R1 = wR1 : C1 = wC1 : R2 = wR2 : C2 = wC2
            wVid = Nacin
        End Sub

        Private ReadOnly Property Ws As IXLWorksheet
            Get
                Return List.List
            End Get
        End Property

        Private Function Opseg() As IXLRange
            Return Ws.Range(R1, C1, R2, C2)
        End Function

        Private ReadOnly Property CeliKoloni As Boolean
            Get
                Return R1 = 1 AndAlso R2 = Worksheet.MaksRed
            End Get
        End Property

        Private ReadOnly Property CeliRedovi As Boolean
            Get
                Return C1 = 1 AndAlso C2 = Worksheet.MaksKol
            End Get
        End Property

        ''' <summary>The style of the block: whole columns and whole rows carry their own style.</summary>
        Friend Function Stil() As IXLStyle
            If CeliKoloni AndAlso CeliRedovi Then Return Ws.Style
            If CeliKoloni Then Return Ws.Columns(C1, C2).Style
            If CeliRedovi Then Return Ws.Rows(R1, R2).Style
            Return Opseg().Style
        End Function

        ' ------------------------------------------------------------------ cells

        ''' <summary>
        ''' Cells(row, column) counts from this range's top left cell. With one index: the n-th row
        ''' of Rows, the n-th column of Columns, else the n-th cell row by row. Setting it sets the
        ''' cell's value.
        ''' </summary>
        Default Public Property Item(ByVal RowIndex As Object, Optional ByVal ColumnIndex As Object = Nothing) As Object
            Get
                Dim i As Integer = CInt(RowIndex)
                If ColumnIndex IsNot Nothing Then
                    Dim r As Integer = R1 + i - 1, c As Integer = C1 + CInt(ColumnIndex) - 1
                    Return New Range(List, r, c, r, c, Vid.Keli)
                End If
                Select Case wVid
                    Case Vid.Redovi
                        Return New Range(List, R1 + i - 1, C1, R1 + i - 1, C2, Vid.Redovi)
                    Case Vid.Koloni
                        Return New Range(List, R1, C1 + i - 1, R2, C1 + i - 1, Vid.Koloni)
                    Case Else
                        Dim Sir As Integer = C2 - C1 + 1
                        Dim r As Integer = R1 + (i - 1) \ Sir, c As Integer = C1 + (i - 1) Mod Sir
                        Return New Range(List, r, c, r, c, Vid.Keli)
                End Select
            End Get
            Set(ByVal value As Object)
                CType(Item(RowIndex, ColumnIndex), Range).Value = value
            End Set
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(List, R1, C1, R2, C2, Vid.Redovi)
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(List, R1, C1, R2, C2, Vid.Koloni)
            End Get
        End Property

        Public ReadOnly Property EntireRow As Range
            Get
                Return New Range(List, R1, 1, R2, Worksheet.MaksKol, Vid.Redovi)
            End Get
        End Property

        Public ReadOnly Property EntireColumn As Range
            Get
                Return New Range(List, 1, C1, Worksheet.MaksRed, C2, Vid.Koloni)
            End Get
        End Property

        ''' <summary>Cells, rows or columns in the range, as it was taken.</summary>
        Public ReadOnly Property Count As Integer
            Get
                Select Case wVid
                    Case Vid.Redovi : Return R2 - R1 + 1
                    Case Vid.Koloni : Return C2 - C1 + 1
                    Case Else : Return (R2 - R1 + 1) * (C2 - C1 + 1)
                End Select
            End Get
        End Property

        Public ReadOnly Property Row As Integer
            Get
                Return R1
            End Get
        End Property

        Public ReadOnly Property Column As Integer
            Get
                Return C1
            End Get
        End Property

        ''' <summary>xlCellTypeLastCell: the cell at the last used row and the last used column.</summary>
        Public Function SpecialCells(ByVal Type As XlCellType, Optional ByVal Value As Object = Nothing) As Range
            ' Only the last-cell type is handled; any other XlCellType throws
            ' NotSupportedException in this stub, whereas Excel also finds blanks, constants,
            ' formulas, visible cells and the rest.
            If Type <> XlCellType.xlCellTypeLastCell Then Throw New NotSupportedException("SpecialCells " & Type.ToString)
            Dim Red As IXLRow = Ws.LastRowUsed(XLCellsUsedOptions.All)
            Dim Kol As IXLColumn = Ws.LastColumnUsed(XLCellsUsedOptions.All)
            Dim r As Integer = If(Red Is Nothing, 1, Red.RowNumber())
            Dim c As Integer = If(Kol Is Nothing, 1, Kol.ColumnNumber())
            Return New Range(List, r, c, r, c, Vid.Keli)
        End Function

        ''' <summary>The distance of the range's left edge from the sheet's, in points.</summary>
        Public ReadOnly Property Left As Double
            Get
                Dim Zbir As Double = 0
                For c As Integer = 1 To C1 - 1
                    ' Each column's stored width is turned into points from its character width
                    ' alone, hidden columns included; Excel measures the laid-out columns, and a
                    ' hidden one adds nothing.
                    Zbir += (Ws.Column(c).Width * 7 + 5) * 0.75
                Next
                Return Zbir
            End Get
        End Property

        ''' <summary>The distance of the range's top edge from the sheet's, in points.</summary>
        Public ReadOnly Property Top As Double
            Get
                Dim Zbir As Double = 0
                For r As Integer = 1 To R1 - 1
                    ' Stored heights are summed with hidden rows included, whereas Excel's Top
                    ' counts a hidden row as zero.
                    Zbir += Ws.Row(r).Height
                Next
                Return Zbir
            End Get
        End Property

        ' ------------------------------------------------------------------ values

        Public Property Value As Object
            Get
                Return Procitaj(False)
            End Get
            Set(ByVal v As Object)
                Stavi(v)
            End Set
        End Property

        ''' <summary>As Value, but dates come back as their serial numbers.</summary>
        Public Property Value2 As Object
            Get
                Return Procitaj(True)
            End Get
            Set(ByVal v As Object)
                Stavi(v)
            End Set
        End Property

        Public Property Formula As Object
            Get
                ' Only the top left cell is read; Excel returns a two-dimensional array of
                ' formulas for a range of several cells.
                Dim Kel As IXLCell = Ws.Cell(R1, C1)
                If Kel.HasFormula Then Return "=" & Kel.FormulaA1
                Return Kel.GetString()
            End Get
            Set(ByVal v As Object)
                If TypeOf v Is String AndAlso CStr(v).StartsWith("=") Then
                    Dim Prva As IXLCell = Ws.Cell(R1, C1)
                    Prva.FormulaA1 = CStr(v).Substring(1)
                    If R2 > R1 OrElse C2 > C1 Then
                        Dim RC As String = Prva.FormulaR1C1
                        For r As Integer = R1 To R2
                            For c As Integer = C1 To C2
                                If r <> R1 OrElse c <> C1 Then Ws.Cell(r, c).FormulaR1C1 = RC
                            Next
                        Next
                    End If
                Else
                    Stavi(v)
                End If
            End Set
        End Property

        ''' <summary>The first cell as it is shown.</summary>
        Public ReadOnly Property Text As Object
            Get
                ' Only the top left cell is shown; Excel gives Null when the cells of the range
                ' show different text.
                Return Ws.Cell(R1, C1).GetFormattedString()
            End Get
        End Property

        Private Function Procitaj(ByVal Seriski As Boolean) As Object
            If R1 = R2 AndAlso C1 = C2 Then Return Vrednost(Ws.Cell(R1, C1), Seriski)
            Dim Niza As Array = Array.CreateInstance(GetType(Object), New Integer() {R2 - R1 + 1, C2 - C1 + 1}, New Integer() {1, 1})
            For r As Integer = R1 To R2
                For c As Integer = C1 To C2
                    Niza.SetValue(Vrednost(Ws.Cell(r, c), Seriski), r - R1 + 1, c - C1 + 1)
                Next
            Next
            Return Niza
        End Function

        Private Shared Function Vrednost(ByVal Kel As IXLCell, ByVal Seriski As Boolean) As Object
            Dim V As XLCellValue = Kel.Value
            If V.IsBlank Then Return Nothing
            If V.IsText Then Return V.GetText()
            If V.IsBoolean Then Return V.GetBoolean()
            ' Currency-formatted numbers also come back as Double from Value, whereas Excel's
            ' Value gives them as Decimal and only Value2 as Double.
            If V.IsNumber Then Return V.GetNumber()
            If V.IsDateTime Then
                If Seriski Then Return V.GetDateTime().ToOADate()
                Return V.GetDateTime()
            End If
            If V.IsTimeSpan Then Return V.GetTimeSpan().TotalDays
            ' Error cells come back as text, whereas Excel returns them as Integer error codes.
            Return V.ToString()
        End Function

        Private Sub Stavi(ByVal v As Object)
            If TypeOf v Is Array Then
                Dim Niza As Array = CType(v, Array)
                For r As Integer = R1 To R2
                    For c As Integer = C1 To C2
                        Dim i As Integer = r - R1, j As Integer = c - C1
                        Dim Ima As Boolean
                        Dim Elem As Object = Nothing
                        If Niza.Rank = 2 Then
                            Ima = i < Niza.GetLength(0) AndAlso j < Niza.GetLength(1)
                            If Ima Then Elem = Niza.GetValue(Niza.GetLowerBound(0) + i, Niza.GetLowerBound(1) + j)
                        Else
                            Ima = j < Niza.Length
                            If Ima Then Elem = Niza.GetValue(Niza.GetLowerBound(0) + j)
                        End If
                        If Ima Then
                            StaviVoKelija(Ws.Cell(r, c), Elem)
                        Else
                            Ws.Cell(r, c).Value = XLError.NoValueAvailable
                        End If
                    Next
                Next
            Else
                For r As Integer = R1 To R2
                    For c As Integer = C1 To C2
                        StaviVoKelija(Ws.Cell(r, c), v)
                    Next
                Next
            End If
        End Sub

        Private Shared Sub StaviVoKelija(ByVal Kel As IXLCell, ByVal v As Object)
            If v Is Nothing OrElse IsDBNull(v) Then
                Kel.Value = Blank.Value
            ElseIf TypeOf v Is String Then
                Dim s As String = CStr(v)
                Dim Broj As Double
                If s.StartsWith("=") AndAlso s.Length > 1 Then
                    Kel.FormulaA1 = s.Substring(1)
                ElseIf s.StartsWith("'") Then
                    Kel.Value = s.Substring(1)
                    Kel.Style.IncludeQuotePrefix = True
                ElseIf Kel.Style.NumberFormat.Format = "@" Then
                    Kel.Value = s
                ElseIf s.Trim <> "" AndAlso Double.TryParse(s, NumberStyles.Float, CultureInfo.CurrentCulture, Broj) Then
                    Kel.Value = Broj
                Else
                    Kel.Value = s
                End If
            ElseIf TypeOf v Is Date Then
                Kel.Value = CDate(v)
            ElseIf TypeOf v Is Boolean Then
                Kel.Value = CBool(v)
            ElseIf TypeOf v Is Byte OrElse TypeOf v Is Short OrElse TypeOf v Is Integer OrElse TypeOf v Is Long OrElse _
                   TypeOf v Is Single OrElse TypeOf v Is Double OrElse TypeOf v Is Decimal Then
                Kel.Value = CDbl(v)
            Else
                Kel.Value = v.ToString()
            End If
        End Sub

        Public Sub Clear()
            If CeliKoloni AndAlso CeliRedovi Then
                Ws.Clear()
            ElseIf CeliRedovi Then
                Ws.Rows(R1, R2).Clear()
            ElseIf CeliKoloni Then
                Ws.Columns(C1, C2).Clear()
            Else
                Opseg().Clear()
            End If
        End Sub

        ''' <summary>EntireRow.Delete deletes the rows; other ranges move the cells below up.</summary>
        Public Sub Delete(Optional ByVal Shift As Object = Nothing)
            If CeliRedovi Then
                Ws.Rows(R1, R2).Delete()
            ElseIf CeliKoloni Then
                Ws.Columns(C1, C2).Delete()
            Else
                ' Shift is ignored and cells always move up, whereas Excel moves them left for
                ' xlShiftToLeft.
                Opseg().Delete(XLShiftDeletedCells.ShiftCellsUp)
            End If
        End Sub

        ''' <summary>Nothing is on a screen here, so there is nothing to select.</summary>
        Public Sub [Select]()
        End Sub

        ' ------------------------------------------------------------------ format

        Public Property NumberFormat As Object
            Get
                Return Ws.Cell(R1, C1).Style.NumberFormat.Format
            End Get
            Set(ByVal v As Object)
                Stil().NumberFormat.Format = CStr(v)
            End Set
        End Property

        Public ReadOnly Property Font As Font
            Get
                Return New Font(Me)
            End Get
        End Property

        Public ReadOnly Property Interior As Interior
            Get
                Return New Interior(Me)
            End Get
        End Property

        Public ReadOnly Property Borders As Borders
            Get
                Return New Borders(Me)
            End Get
        End Property

        Public WriteOnly Property HorizontalAlignment As Object
            Set(ByVal v As Object)
                ' Any other value, such as xlGeneral or xlJustify, leaves the alignment unchanged,
                ' where Excel applies it.
                Select Case CInt(v)
                    Case XlHAlign.xlHAlignCenter : Stil().Alignment.Horizontal = XLAlignmentHorizontalValues.Center
                    Case XlHAlign.xlHAlignLeft : Stil().Alignment.Horizontal = XLAlignmentHorizontalValues.Left
                    Case XlHAlign.xlHAlignRight : Stil().Alignment.Horizontal = XLAlignmentHorizontalValues.Right
                End Select
            End Set
        End Property

        Public WriteOnly Property VerticalAlignment As Object
            Set(ByVal v As Object)
                ' Only centring is applied; top, bottom, justify and other values are ignored,
                ' unlike Excel.
                If CInt(v) = XlVAlign.xlVAlignCenter Then Stil().Alignment.Vertical = XLAlignmentVerticalValues.Center
            End Set
        End Property

        Public WriteOnly Property Orientation As Object
            Set(ByVal v As Object)
                ' Only xlUpward is applied; xlDownward, xlHorizontal and angles in degrees are
                ' ignored, so rotated text cannot be turned back through this property.
                If CInt(v) = XlOrientation.xlUpward Then Stil().Alignment.TextRotation = 90
            End Set
        End Property

        Public WriteOnly Property WrapText As Object
            Set(ByVal v As Object)
                Stil().Alignment.WrapText = CBool(v)
            End Set
        End Property

        Public WriteOnly Property ColumnWidth As Object
            Set(ByVal v As Object)
                For c As Integer = C1 To C2
                    Ws.Column(c).Width = CDbl(v)
                Next
            End Set
        End Property

        Public WriteOnly Property RowHeight As Object
            Set(ByVal v As Object)
                For r As Integer = R1 To R2
                    Ws.Row(r).Height = CDbl(v)
                Next
            End Set
        End Property

        ''' <summary>Makes one cell of the range; a single cell stays as it is.</summary>
        Public Sub Merge(Optional ByVal Across As Object = Nothing)
            ' Across is ignored, so the block always becomes one cell; Excel with Across True
            ' merges each row on its own.
            If R2 > R1 OrElse C2 > C1 Then Opseg().Merge()
        End Sub

        ''' <summary>Fits the widths of the columns to their contents.</summary>
        Public Sub AutoFit()
            ' Only column widths are fitted; Excel fits row heights when the range is taken as
            ' rows, as in EntireRow.AutoFit.
            If CeliKoloni AndAlso CeliRedovi Then
                Ws.Columns().AdjustToContents()
            Else
                Ws.Columns(C1, C2).AdjustToContents()
            End If
        End Sub

        Public Sub BorderAround(Optional ByVal LineStyle As Object = Nothing, Optional ByVal Weight As Object = Nothing, _
                                Optional ByVal ColorIndex As Object = Nothing, Optional ByVal Color As Object = Nothing)
            Dim S As IXLBorder = Opseg().Style.Border
            ' LineStyle and Color are ignored, so the outline is always a continuous line; Excel
            ' draws the given style and colour.
            S.OutsideBorder = Border.Debelina(If(TypeOf Weight Is Reflection.Missing OrElse Weight Is Nothing, XlBorderWeight.xlThin, CInt(Weight)))
            If ColorIndex IsNot Nothing AndAlso Not TypeOf ColorIndex Is Reflection.Missing AndAlso CInt(ColorIndex) > 0 Then
                S.OutsideBorderColor = XLColor.FromIndex(CInt(ColorIndex) + 7)
            End If
        End Sub

        Friend Function Vnatre(ByVal Index As XlBordersIndex) As IXLRange
            If Index = XlBordersIndex.xlInsideHorizontal Then
                If R2 = R1 Then Return Nothing
                Return Ws.Range(R1, C1, R2 - 1, C2)
            End If
            ' Any index other than xlInsideHorizontal is taken as xlInsideVertical, so an edge
            ' index such as xlEdgeBottom draws lines between columns, where Excel draws that edge.
            If C2 = C1 Then Return Nothing
            Return Ws.Range(R1, C1, R2, C2 - 1)
        End Function

    End Class

    Public Class Font

        Private ReadOnly wOpseg As Range

        Friend Sub New(ByVal Opseg As Range)
            wOpseg = Opseg
        End Sub

        Public Property Bold As Object
            Get
                Return wOpseg.Stil().Font.Bold
            End Get
            Set(ByVal v As Object)
                wOpseg.Stil().Font.Bold = CBool(v)
            End Set
        End Property

        Public WriteOnly Property Italic As Object
            Set(ByVal v As Object)
                wOpseg.Stil().Font.Italic = CBool(v)
            End Set
        End Property

        Public WriteOnly Property Size As Object
            Set(ByVal v As Object)
                wOpseg.Stil().Font.FontSize = CDbl(v)
            End Set
        End Property

        Public WriteOnly Property Name As Object
            Set(ByVal v As Object)
                wOpseg.Stil().Font.FontName = CStr(v)
            End Set
        End Property

        Public WriteOnly Property ColorIndex As Object
            Set(ByVal v As Object)
                wOpseg.Stil().Font.FontColor = If(CInt(v) > 0, XLColor.FromIndex(CInt(v) + 7), XLColor.Black)
            End Set
        End Property

    End Class

    Public Class Interior

        Private ReadOnly wOpseg As Range

        Friend Sub New(ByVal Opseg As Range)
            wOpseg = Opseg
        End Sub

        ''' <summary>A palette colour fills the cells; none or automatic clears the fill.</summary>
        Public WriteOnly Property ColorIndex As Object
            Set(ByVal v As Object)
                If CInt(v) > 0 Then
                    wOpseg.Stil().Fill.BackgroundColor = XLColor.FromIndex(CInt(v) + 7)
                Else
                    wOpseg.Stil().Fill.PatternType = XLFillPatternValues.None
                End If
            End Set
        End Property

    End Class

    ''' <summary>All the lines of the range: its edges and the lines between its cells.</summary>
    Public Class Borders

        Private ReadOnly wOpseg As Range

        Friend Sub New(ByVal Opseg As Range)
            wOpseg = Opseg
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As XlBordersIndex) As Border
            Get
                Return New Border(wOpseg, Index)
            End Get
        End Property

        Public WriteOnly Property Weight As Object
            Set(ByVal v As Object)
                Stavi(Border.Debelina(CInt(v)))
            End Set
        End Property

        ''' <summary>Continuous lines keep the weight the lines have; lines not yet drawn become thin.</summary>
        Public WriteOnly Property LineStyle As Object
            Set(ByVal v As Object)
                ' The value put in is ignored: xlNone and dashed styles still draw continuous
                ' lines here, where Excel removes the lines or draws dashes.
                Dim Sega As XLBorderStyleValues = wOpseg.List.List.Cell(wOpseg.R1, wOpseg.C1).Style.Border.TopBorder
                Stavi(If(Sega = XLBorderStyleValues.None, XLBorderStyleValues.Thin, Sega))
            End Set
        End Property

        Private Sub Stavi(ByVal S As XLBorderStyleValues)
            With wOpseg.Stil().Border
                .OutsideBorder = S
                .InsideBorder = S
            End With
        End Sub

    End Class

    ''' <summary>The lines between the rows (xlInsideHorizontal) or the columns (xlInsideVertical).</summary>
    Public Class Border

        Private ReadOnly wOpseg As Range
        Private ReadOnly wIndex As XlBordersIndex

        Friend Sub New(ByVal Opseg As Range, ByVal Index As XlBordersIndex)
            wOpseg = Opseg
            wIndex = Index
        End Sub

        Friend Shared Function Debelina(ByVal Weight As Integer) As XLBorderStyleValues
            Select Case Weight
                Case XlBorderWeight.xlHairline : Return XLBorderStyleValues.Hair
                Case XlBorderWeight.xlMedium : Return XLBorderStyleValues.Medium
                Case XlBorderWeight.xlThick : Return XLBorderStyleValues.Thick
                Case Else : Return XLBorderStyleValues.Thin
            End Select
        End Function

        Public WriteOnly Property Weight As Object
            Set(ByVal v As Object)
                Stavi(Debelina(CInt(v)))
            End Set
        End Property

        Public WriteOnly Property LineStyle As Object
            Set(ByVal v As Object)
                ' As in Borders, the value is ignored, so xlNone draws a line rather than removing
                ' it as Excel does.
                Dim Del As IXLRange = wOpseg.Vnatre(wIndex)
                If Del Is Nothing Then Return
                Dim Sega As XLBorderStyleValues = If(wIndex = XlBordersIndex.xlInsideHorizontal, Del.FirstCell.Style.Border.BottomBorder, Del.FirstCell.Style.Border.RightBorder)
                Stavi(If(Sega = XLBorderStyleValues.None, XLBorderStyleValues.Thin, Sega))
            End Set
        End Property

        Private Sub Stavi(ByVal S As XLBorderStyleValues)
            Dim Del As IXLRange = wOpseg.Vnatre(wIndex)
            If Del Is Nothing Then Return
            If wIndex = XlBordersIndex.xlInsideHorizontal Then
                Del.Style.Border.BottomBorder = S
            Else
                Del.Style.Border.RightBorder = S
            End If
        End Sub

    End Class

End Namespace
