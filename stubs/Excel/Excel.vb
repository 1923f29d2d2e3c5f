' Stand-in for Microsoft Excel driven through its COM object model (the Excel interop types
' Excel.Application / ApplicationClass, Workbooks, Workbook, Sheets, Worksheet, Range and the Xl*
' enums) that 002_WTrgP uses for its Excel exports and imports. No Excel runs here: the workbooks
' are real .xlsx files read and written with ClosedXML; an old binary .xls (BIFF) is read through
' ExcelDataReader (values only). Whatever name a workbook is saved under, its content is .xlsx.
' What Excel would show on the screen is written to a file instead: setting Application.Visible to
' True saves each open workbook as <name>.xlsx in the output folder. Settings, read from
' environment variables:
'  - EXCEL_FOLDER: the output folder for shown workbooks; default <temp>/Excel.
'  - EXCEL_LOG: a log of the opened, saved and shown files; default Excel.log in the folder of
'    Excel.dll.
' The objects are plain .NET objects, not COM objects: Marshal.ReleaseComObject refuses them.
Imports System.Globalization
Imports System.IO
Imports ClosedXML.Excel

Namespace Excel

    Public Class Application

        Private wVisible As Boolean
        Private ReadOnly wKnigi As Workbooks

        Public Sub New()
            wKnigi = New Workbooks(Me)
        End Sub

        ''' <summary>How many sheets Workbooks.Add puts in a new workbook.</summary>
        Public Property SheetsInNewWorkbook As Integer = 1

        ''' <summary>Kept for the callers; no dialog is ever shown here.</summary>
        Public Property DisplayAlerts As Boolean = True

        Public ReadOnly Property Workbooks As Workbooks
            Get
                Return wKnigi
            End Get
        End Property

        ''' <summary>Becoming visible shows every open workbook: each is saved to the output folder.</summary>
        Public Property Visible As Boolean
            Get
                Return wVisible
            End Get
            Set(ByVal value As Boolean)
                If value AndAlso Not wVisible Then
                    For Each K As Workbook In wKnigi.Lista
                        K.Pokazi()
                    Next
                End If
                wVisible = value
            End Set
        End Property

        ''' <summary>Closes every workbook without saving.</summary>
        Public Sub Quit()
            Dnevnik.Zapis("Quit (" & wKnigi.Lista.Count & " workbooks closed)")
            wKnigi.Lista.Clear()
        End Sub

    End Class

    ''' <summary>The creatable class behind Application (New Excel.ApplicationClass).</summary>
    Public Class ApplicationClass
        Inherits Application
    End Class

    Public Class Workbooks
        Implements IEnumerable

        Private ReadOnly wApp As Application
        Private wBrojac As Integer
        Friend ReadOnly Lista As New List(Of Workbook)

        Friend Sub New(ByVal App As Application)
            wApp = App
        End Sub

        ''' <summary>A new workbook "BookN" with SheetsInNewWorkbook empty sheets "Sheet1", "Sheet2", ...</summary>
        Public Function Add(Optional ByVal Template As Object = Nothing) As Workbook
            wBrojac += 1
            Dim Kniga As New XLWorkbook
            For i As Integer = 1 To Math.Max(1, wApp.SheetsInNewWorkbook)
                Kniga.Worksheets.Add("Sheet" & i)
            Next
            Dim K As New Workbook(Me, Kniga, "Book" & wBrojac, "")
            Lista.Add(K)
            Return K
        End Function

        Public Function Open(ByVal Filename As String) As Workbook
            Dim Kniga As XLWorkbook
            ' ClosedXML reads the file again when the workbook is saved, so its stream stays open.
            Dim B As Byte() = File.ReadAllBytes(Filename)
            Dim Tok As New MemoryStream(B)
            If B.Length > 4 AndAlso B(0) = &HD0 AndAlso B(1) = &HCF AndAlso B(2) = &H11 AndAlso B(3) = &HE0 Then
                Kniga = StaraKniga(Tok)
            Else
                Kniga = New XLWorkbook(Tok)
            End If
            Dim K As New Workbook(Me, Kniga, Path.GetFileNameWithoutExtension(Filename), Filename)
            Lista.Add(K)
            Dnevnik.Zapis("Open " & Filename & " (" & Kniga.Worksheets.Count & " sheets)")
            Return K
        End Function

        ' A binary .xls (Excel 97-2003): its cell values are copied into a new workbook.
        Private Shared Function StaraKniga(ByVal Tok As Stream) As XLWorkbook
            Dim Kniga As New XLWorkbook
            Using Citac As ExcelDataReader.IExcelDataReader = ExcelDataReader.ExcelReaderFactory.CreateBinaryReader(Tok)
                Do
                    Dim Ws As IXLWorksheet = Kniga.Worksheets.Add(Citac.Name)
                    Dim Red As Integer = 0
                    While Citac.Read()
                        Red += 1
                        For k As Integer = 0 To Citac.FieldCount - 1
                            Dim V As Object = Citac.GetValue(k)
                            If V IsNot Nothing Then Ws.Cell(Red, k + 1).Value = XLCellValue.FromObject(V)
                        Next
                    End While
                Loop While Citac.NextResult()
            End Using
            Return Kniga
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return Lista.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Lista.GetEnumerator()
        End Function

    End Class

    Public Class Workbook

        Private ReadOnly wKnigi As Workbooks
        Private ReadOnly wListovi As Sheets
        Friend ReadOnly Kniga As XLWorkbook
        Friend Ime As String
        Friend Pateka As String

        Friend Sub New(ByVal Knigi As Workbooks, ByVal XKniga As XLWorkbook, ByVal wIme As String, ByVal wPateka As String)
            wKnigi = Knigi
            Kniga = XKniga
            Ime = wIme
            Pateka = wPateka
            wListovi = New Sheets(Me)
        End Sub

        Public ReadOnly Property Sheets As Sheets
            Get
                Return wListovi
            End Get
        End Property

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return wListovi
            End Get
        End Property

        ''' <summary>
        ''' Closes the workbook; with SaveChanges True it is saved first, under Filename when given.
        ''' </summary>
        Public Sub Close(Optional ByVal SaveChanges As Object = Nothing, Optional ByVal Filename As Object = Nothing, Optional ByVal RouteWorkbook As Object = Nothing)
            If SaveChanges IsNot Nothing AndAlso CBool(SaveChanges) Then
                If Filename IsNot Nothing AndAlso CStr(Filename) <> "" Then
                    Zacuvaj(CStr(Filename))
                ElseIf Pateka <> "" Then
                    Zacuvaj(Pateka)
                Else
                    Pokazi()
                End If
            End If
            wKnigi.Lista.Remove(Me)
            Dnevnik.Zapis("Close " & Ime)
        End Sub

        ''' <summary>Saves as .xlsx under the given name; a name without extension gets ".xlsx" (as Excel does).</summary>
        Friend Sub Zacuvaj(ByVal Filename As String)
            If Path.GetExtension(Filename) = "" Then Filename &= ".xlsx"
            Snimi(Filename)
            Pateka = Filename
            Ime = Path.GetFileNameWithoutExtension(Filename)
            Dnevnik.Zapis("SaveAs " & Filename)
        End Sub

        ''' <summary>What Excel shows on the screen goes to a file: the output folder, named after the workbook.</summary>
        Friend Sub Pokazi()
            Dim Papka As String = Environment.GetEnvironmentVariable("EXCEL_FOLDER")
            If Papka = "" Then Papka = Path.Combine(Path.GetTempPath(), "Excel")
            Directory.CreateDirectory(Papka)
            Dim Fajl As String = Path.Combine(Papka, Ime & ".xlsx")
            Dim n As Integer = 1
            While File.Exists(Fajl)
                n += 1
                Fajl = Path.Combine(Papka, Ime & " (" & n & ").xlsx")
            End While
            Snimi(Fajl)
            Dnevnik.Zapis("Shown " & Ime & " as " & Fajl)
        End Sub

        ' ClosedXML reads the stream it last saved to when it saves again, so that stays open.
        Private Sub Snimi(ByVal Fajl As String)
            Dim Tok As New MemoryStream
            Kniga.SaveAs(Tok)
            File.WriteAllBytes(Fajl, Tok.ToArray())
        End Sub

    End Class

    Public Class Sheets
        Implements IEnumerable

        Private ReadOnly wKniga As Workbook

        Friend Sub New(ByVal Kniga As Workbook)
            wKniga = Kniga
        End Sub

        ''' <summary>A sheet by its number (from 1) or its name.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As Worksheet
            Get
                If TypeOf Index Is String Then Return New Worksheet(wKniga, wKniga.Kniga.Worksheet(CStr(Index)))
                Return New Worksheet(wKniga, wKniga.Kniga.Worksheet(CInt(Index)))
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return wKniga.Kniga.Worksheets.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim Lista As New List(Of Worksheet)
            For Each Ws As IXLWorksheet In wKniga.Kniga.Worksheets
                Lista.Add(New Worksheet(wKniga, Ws))
            Next
            Return Lista.GetEnumerator()
        End Function

    End Class

    Public Class Worksheet

        Friend Const MaksRed As Integer = 1048576
        Friend Const MaksKol As Integer = 16384

        Friend ReadOnly Kniga As Workbook
        Friend ReadOnly List As IXLWorksheet

        Friend Sub New(ByVal wKniga As Workbook, ByVal wList As IXLWorksheet)
            Kniga = wKniga
            List = wList
        End Sub

        Public Property Name As String
            Get
                Return List.Name
            End Get
            Set(ByVal value As String)
                List.Name = value
            End Set
        End Property

        Public ReadOnly Property Index As Integer
            Get
                Return List.Position
            End Get
        End Property

        Public ReadOnly Property Cells As Global.Excel.Range
            Get
                Return New Global.Excel.Range(Me, 1, 1, MaksRed, MaksKol, Global.Excel.Range.Vid.Keli)
            End Get
        End Property

        Public ReadOnly Property Rows As Global.Excel.Range
            Get
                Return New Global.Excel.Range(Me, 1, 1, MaksRed, MaksKol, Global.Excel.Range.Vid.Redovi)
            End Get
        End Property

        Public ReadOnly Property Columns As Global.Excel.Range
            Get
                Return New Global.Excel.Range(Me, 1, 1, MaksRed, MaksKol, Global.Excel.Range.Vid.Koloni)
            End Get
        End Property

        ''' <summary>
        ''' A range by an address ("A1", "B2:D9") or by its two corners (addresses or cells).
        ''' </summary>
        Public Function Range(ByVal Cell1 As Object, Optional ByVal Cell2 As Object = Nothing) As Global.Excel.Range
            Dim P As Global.Excel.Range = Adresa(Cell1)
            If Cell2 Is Nothing Then Return P
            Dim K As Global.Excel.Range = Adresa(Cell2)
            Return New Global.Excel.Range(Me, Math.Min(P.R1, K.R1), Math.Min(P.C1, K.C1), Math.Max(P.R2, K.R2), Math.Max(P.C2, K.C2), Global.Excel.Range.Vid.Keli)
        End Function

        ''' <summary>The same as Range (the accessor name C# code uses).</summary>
        Public Function get_Range(ByVal Cell1 As Object, Optional ByVal Cell2 As Object = Nothing) As Global.Excel.Range
            Return Range(Cell1, Cell2)
        End Function

        Private Function Adresa(ByVal Cell As Object) As Global.Excel.Range
            If TypeOf Cell Is Global.Excel.Range Then Return CType(Cell, Global.Excel.Range)
            Dim Opseg As IXLRange = List.Range(CStr(Cell).Replace("$", ""))
            Return New Global.Excel.Range(Me, Opseg.FirstCell.Address.RowNumber, Opseg.FirstCell.Address.ColumnNumber, _
                                          Opseg.LastCell.Address.RowNumber, Opseg.LastCell.Address.ColumnNumber, Global.Excel.Range.Vid.Keli)
        End Function

        ''' <summary>Saves the whole workbook.</summary>
        Public Sub SaveAs(ByVal Filename As String)
            Kniga.Zacuvaj(Filename)
        End Sub

    End Class

    Friend NotInheritable Class Dnevnik
        Friend Shared Sub Zapis(ByVal Tekst As String)
            Dim Pateka As String = Environment.GetEnvironmentVariable("EXCEL_LOG")
            If Pateka = "" Then Pateka = Path.Combine(Path.GetDirectoryName(GetType(Dnevnik).Assembly.Location), "Excel.log")
            File.AppendAllText(Pateka, Date.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & " " & Tekst & Environment.NewLine)
        End Sub
    End Class

    Public Enum XlBorderWeight
        xlHairline = 1
        xlThin = 2
        xlMedium = -4138
        xlThick = 4
    End Enum

    Public Enum XlLineStyle
        xlContinuous = 1
    End Enum

    Public Enum XlBordersIndex
        xlInsideVertical = 11
        xlInsideHorizontal = 12
    End Enum

    Public Enum XlColorIndex
        xlColorIndexAutomatic = -4105
    End Enum

    Public Enum XlHAlign
        xlHAlignCenter = -4108
        xlHAlignLeft = -4131
        xlHAlignRight = -4152
    End Enum

    Public Enum XlVAlign
        xlVAlignCenter = -4108
    End Enum

    Public Enum XlOrientation
        xlUpward = -4171
    End Enum

    Public Enum XlCellType
        xlCellTypeLastCell = 11
    End Enum

End Namespace
