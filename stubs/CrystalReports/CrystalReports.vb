' Stand-in for SAP Crystal Reports for .NET (CrystalDecisions.CrystalReports.Engine and
' CrystalDecisions.Shared), the Windows report renderer behind the report screens. Only the
' types and members the program calls are here. The .rpt layouts are not needed: the report
' keeps what the program gives it (its name, the DataSet, parameter values, formula texts, sort
' fields, selection formulas, title) and shows, prints and exports that data as plain tables
' (see ReportOutput.vb and CrystalReportViewer.vb). Without a layout it has no sections, so the
' loops over ReportDefinition.Sections find no report objects.

Namespace Global.CrystalDecisions.[Shared]

    Public Class ParameterDiscreteValue
        Public Property Value As Object
    End Class

    Public Class ParameterValues
        Inherits System.Collections.ObjectModel.Collection(Of ParameterDiscreteValue)
    End Class

    Public Class ExportOptions
        Public Property DestinationOptions As Object
        Public Property ExportDestinationType As ExportDestinationType
        Public Property ExportFormatType As ExportFormatType
        Public Property FormatOptions As Object
    End Class

    Public Class DiskFileDestinationOptions
        Public Property DiskFileName As String
    End Class

    ''' <summary>
    ''' The stand-in always writes the column headings, since its layout is the table itself;
    ''' ExcelUseConstantColumnWidth with ExcelConstantColumnWidth (twips) sets every column's width.
    ''' </summary>
    Public Class ExcelFormatOptions
        Public Property ExcelTabHasColumnHeadings As Boolean
        Public Property ExcelUseConstantColumnWidth As Boolean
        Public Property ExcelConstantColumnWidth As Integer
    End Class

    ''' <summary>
    ''' Empty here, while the real class holds a page range (UsePageRange, FirstPageNumber,
    ''' LastPageNumber).
    ''' </summary>
    Public Class PdfRtfWordFormatOptions
    End Class

    ''' <summary>Margins in twips, as in Crystal Reports.</summary>
    Public Structure PageMargins
        Public Property leftMargin As Integer
        Public Property topMargin As Integer
        Public Property rightMargin As Integer
        Public Property bottomMargin As Integer
    End Structure

    ''' <summary>
    ''' Only disk files here; the real enum has other destinations as well.
    ''' </summary>
    Public Enum ExportDestinationType
        DiskFile = 1
    End Enum

    ''' <summary>
    ''' Only Excel and PDF exist here; the real enum also has Word, rich text, HTML and other
    ''' formats.
    ''' </summary>
    Public Enum ExportFormatType
        Excel = 4
        PortableDocFormat = 5
    End Enum

    ''' <summary>Values are the Windows paper numbers (DEVMODE dmPaperSize), as in Crystal Reports.</summary>
    Public Enum PaperSize
        ''' <summary>
        ''' Four sizes only, where the real enum lists many more paper sizes, such as letter and
        ''' legal.
        ''' </summary>
        DefaultPaperSize = 0
        PaperA4 = 9
        PaperA5 = 11
        PaperFanfoldStdGerman = 40
    End Enum

    Public Enum PaperOrientation
        DefaultPaperOrientation = 0
        Portrait = 1
        Landscape = 2
    End Enum

    ''' <summary>
    ''' The real enum also has orders such as top N, bottom N and original order.
    ''' </summary>
    Public Enum SortDirection
        AscendingOrder = 0
        DescendingOrder = 1
    End Enum

    ''' <summary>
    ''' The real enum also has kinds such as line, box and picture objects.
    ''' </summary>
    Public Enum ReportObjectKind
        FieldObject = 1
        TextObject = 2
        SubreportObject = 3
        CrossTabObject = 4
        BlobFieldObject = 5
        ChartObject = 6
    End Enum

    Public Enum Alignment
        DefaultAlign = 0
        LeftAlign = 1
        HorizontalCenterAlign = 2
        RightAlign = 3
    End Enum

End Namespace

Namespace Global.CrystalDecisions.CrystalReports.Engine

    Public Class ReportDocument
        Private bImeDat As String = ""
        Private bPodatoci As DataSet
        Private ReadOnly bDataDef As New DataDefinition
        Private ReadOnly bBaza As Database
        Private ReadOnly bPecati As New PrintOptions
        Private ReadOnly bSumInfo As New SummaryInfo
        Private ReadOnly bRepDef As New ReportDefinition
        Private ReadOnly bIzvoz As New CrystalDecisions.Shared.ExportOptions

        Public Sub New()
            bBaza = New Database(Me)
        End Sub

        ''' <summary>
        ''' Keeps the file name; the layout itself is not read, so a missing file is no error.
        ''' Loading again (as the export routines do before SetDataSource) keeps the parameter
        ''' values, formulas and sort fields the program already gave.
        ''' </summary>
        Public Sub Load(ByVal filename As String)
            bImeDat = filename
        End Sub

        Public Sub SetDataSource(ByVal dataSet As DataSet)
            bPodatoci = dataSet
        End Sub

        Public ReadOnly Property DataDefinition As DataDefinition
            Get
                Return bDataDef
            End Get
        End Property

        Public ReadOnly Property Database As Database
            Get
                Return bBaza
            End Get
        End Property

        Public ReadOnly Property PrintOptions As PrintOptions
            Get
                Return bPecati
            End Get
        End Property

        Public ReadOnly Property SummaryInfo As SummaryInfo
            Get
                Return bSumInfo
            End Get
        End Property

        Public ReadOnly Property ReportDefinition As ReportDefinition
            Get
                Return bRepDef
            End Get
        End Property

        Public ReadOnly Property ExportOptions As CrystalDecisions.Shared.ExportOptions
            Get
                Return bIzvoz
            End Get
        End Property

        ''' <summary>Prints the report's data through System.Drawing.Printing on PrintOptions.PrinterName
        ''' (the default printer when empty). Pages startPageN..endPageN, all when both are 0.</summary>
        Public Sub PrintToPrinter(ByVal nCopies As Integer, ByVal collated As Boolean, ByVal startPageN As Integer, ByVal endPageN As Integer)
            ReportOutput.Pecati(Me, nCopies, collated, startPageN, endPageN)
        End Sub

        ''' <summary>Writes ExportOptions' DiskFileName: PDF (PDFsharp) or Excel .xlsx content (ClosedXML).</summary>
        Public Sub Export()
            ReportOutput.Izvezi(Me, bIzvoz)
        End Sub

        ' The report's name: the loaded file's name without folder and .rpt.
        Friend ReadOnly Property Ime As String
            Get
                Return Path.GetFileNameWithoutExtension(bImeDat.Replace("\", "/"))
            End Get
        End Property

        Friend ReadOnly Property Podatoci As DataSet
            Get
                Return bPodatoci
            End Get
        End Property
    End Class

    Public Class DataDefinition
        Private ReadOnly bParam As New ParameterFieldDefinitions
        Private ReadOnly bFormuli As New FormulaFieldDefinitions
        Private ReadOnly bSort As New SortFields

        Public Property RecordSelectionFormula As String = ""
        Public Property GroupSelectionFormula As String = ""

        Public ReadOnly Property ParameterFields As ParameterFieldDefinitions
            Get
                Return bParam
            End Get
        End Property

        Public ReadOnly Property FormulaFields As FormulaFieldDefinitions
            Get
                Return bFormuli
            End Get
        End Property

        Public ReadOnly Property SortFields As SortFields
            Get
                Return bSort
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Parameters by name (any case). Without a layout, the first use of a name defines it.
    ''' </summary>
    Public Class ParameterFieldDefinitions
        Friend ReadOnly Lista As New List(Of ParameterFieldDefinition)

        Default Public ReadOnly Property Item(ByVal fieldName As String) As ParameterFieldDefinition
            Get
                For Each p As ParameterFieldDefinition In Lista
                    If String.Equals(p.Name, fieldName, StringComparison.OrdinalIgnoreCase) Then Return p
                Next
                Dim nov As New ParameterFieldDefinition(fieldName)
                Lista.Add(nov)
                Return nov
            End Get
        End Property
    End Class

    Public Class ParameterFieldDefinition
        Friend ReadOnly Vrednosti As New List(Of Object)

        Friend Sub New(ByVal ime As String)
            Name = ime
        End Sub

        Public ReadOnly Property Name As String

        ''' <summary>Takes a copy of the values in the collection, as Crystal Reports does.</summary>
        Public Sub ApplyCurrentValues(ByVal currentValues As CrystalDecisions.Shared.ParameterValues)
            Vrednosti.Clear()
            For Each v As CrystalDecisions.Shared.ParameterDiscreteValue In currentValues
                Vrednosti.Add(v.Value)
            Next
        End Sub
    End Class

    Public MustInherit Class FieldDefinition
        Public Property Name As String

        ''' <summary>The field as a Crystal formula names it, e.g. {Tabela.Pole} or {@Formula}.</summary>
        Public MustOverride ReadOnly Property FormulaName As String
    End Class

    Public Class FormulaFieldDefinition
        Inherits FieldDefinition

        Public Property Text As String = ""

        Public Overrides ReadOnly Property FormulaName As String
            Get
                Return "{@" & Name & "}"
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Formula fields by name (any case) or by position. Without a layout, the first use of a name
    ''' or of a position past the end defines it.
    ''' </summary>
    Public Class FormulaFieldDefinitions
        Friend ReadOnly Lista As New List(Of FormulaFieldDefinition)

        Default Public ReadOnly Property Item(ByVal fieldName As String) As FormulaFieldDefinition
            Get
                For Each f As FormulaFieldDefinition In Lista
                    If String.Equals(f.Name, fieldName, StringComparison.OrdinalIgnoreCase) Then Return f
                Next
                Dim nov As New FormulaFieldDefinition With {.Name = fieldName}
                Lista.Add(nov)
                Return nov
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As FormulaFieldDefinition
            Get
                Do While Lista.Count <= index
                    Lista.Add(New FormulaFieldDefinition With {.Name = "Formula" & (Lista.Count + 1).ToString})
                Loop
                Return Lista(index)
            End Get
        End Property
    End Class

    ''' <summary>Sort fields by position; a position past the end defines it.</summary>
    Public Class SortFields
        Friend ReadOnly Lista As New List(Of SortField)

        Default Public ReadOnly Property Item(ByVal index As Integer) As SortField
            Get
                Do While Lista.Count <= index
                    Lista.Add(New SortField)
                Loop
                Return Lista(index)
            End Get
        End Property
    End Class

    Public Class SortField
        Public Property Field As FieldDefinition
        Public Property SortDirection As CrystalDecisions.Shared.SortDirection = CrystalDecisions.Shared.SortDirection.AscendingOrder
    End Class

    Public Class TopBottomNSortField
        Inherits SortField

        Public Property NumberOfTopOrBottomNGroups As Integer
        Public Property EnableDiscardOtherGroups As Boolean
        Public Property NotInTopBottomNName As String
    End Class

    Public Class Database
        Private ReadOnly bTabeli As Tables

        Friend Sub New(ByVal rep As ReportDocument)
            bTabeli = New Tables(rep)
        End Sub

        Public ReadOnly Property Tables As Tables
            Get
                Return bTabeli
            End Get
        End Property
    End Class

    ''' <summary>The report's tables are the tables of the DataSet given to SetDataSource, by position.</summary>
    Public Class Tables
        Private ReadOnly bRep As ReportDocument

        Friend Sub New(ByVal rep As ReportDocument)
            bRep = rep
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As Table
            Get
                Return New Table(bRep, index)
            End Get
        End Property
    End Class

    Public Class Table
        Friend ReadOnly Rep As ReportDocument
        Friend ReadOnly Index As Integer

        Friend Sub New(ByVal rep As ReportDocument, ByVal ind As Integer)
            Me.Rep = rep
            Index = ind
        End Sub

        ''' <summary>The DataSet table's name at this position (looked up when asked).</summary>
        Public ReadOnly Property Name As String
            Get
                If Rep.Podatoci IsNot Nothing AndAlso Index < Rep.Podatoci.Tables.Count Then Return Rep.Podatoci.Tables(Index).TableName
                Return "Table" & Index.ToString
            End Get
        End Property

        Public ReadOnly Property Fields As DatabaseFieldDefinitions
            Get
                Return New DatabaseFieldDefinitions(Me)
            End Get
        End Property
    End Class

    Public Class DatabaseFieldDefinitions
        Private ReadOnly bTabela As Table

        Friend Sub New(ByVal tabela As Table)
            bTabela = tabela
        End Sub

        Default Public ReadOnly Property Item(ByVal fieldName As String) As DatabaseFieldDefinition
            Get
                Return New DatabaseFieldDefinition(bTabela, fieldName)
            End Get
        End Property
    End Class

    Public Class DatabaseFieldDefinition
        Inherits FieldDefinition

        Friend ReadOnly Tabela As Table

        Friend Sub New(ByVal tab As Table, ByVal ime As String)
            Tabela = tab
            Name = ime
        End Sub

        Public Overrides ReadOnly Property FormulaName As String
            Get
                Return "{" & Tabela.Name & "." & Name & "}"
            End Get
        End Property
    End Class

    Public Class PrintOptions
        Private bMargini As CrystalDecisions.Shared.PageMargins

        Public Property PrinterName As String = ""
        Public Property PaperSize As CrystalDecisions.Shared.PaperSize = CrystalDecisions.Shared.PaperSize.DefaultPaperSize
        Public Property PaperOrientation As CrystalDecisions.Shared.PaperOrientation = CrystalDecisions.Shared.PaperOrientation.DefaultPaperOrientation

        Public Sub New()
            ' 0.5 inch on every side until the program applies its own.
            bMargini = New CrystalDecisions.Shared.PageMargins With {.leftMargin = 720, .topMargin = 720, .rightMargin = 720, .bottomMargin = 720}
        End Sub

        Public ReadOnly Property PageMargins As CrystalDecisions.Shared.PageMargins
            Get
                Return bMargini
            End Get
        End Property

        Public Sub ApplyPageMargins(ByVal margins As CrystalDecisions.Shared.PageMargins)
            bMargini = margins
        End Sub
    End Class

    Public Class SummaryInfo
        Public Property ReportTitle As String = ""
        Public Property ReportComments As String = ""
        Public Property ReportAuthor As String = ""
    End Class

    Public Class ReportDefinition
        Private ReadOnly bSekcii As New Sections(New List(Of Section))

        ''' <summary>Always empty: the sections come from the .rpt layout, which is not read.</summary>
        Public ReadOnly Property Sections As Sections
            Get
                Return bSekcii
            End Get
        End Property
    End Class

    Public Class Sections
        Inherits System.Collections.ObjectModel.ReadOnlyCollection(Of Section)

        Friend Sub New(ByVal lista As IList(Of Section))
            MyBase.New(lista)
        End Sub
    End Class

    Public Class Section
        Public Property Name As String
        Public Property Height As Integer
        Public ReadOnly Property SectionFormat As New SectionFormat
        Public ReadOnly Property ReportObjects As New ReportObjects(New List(Of ReportObject))
    End Class

    Public Class SectionFormat
        Public Property EnableSuppress As Boolean
    End Class

    Public Class ReportObjects
        Inherits System.Collections.ObjectModel.ReadOnlyCollection(Of ReportObject)

        Friend Sub New(ByVal lista As IList(Of ReportObject))
            MyBase.New(lista)
        End Sub
    End Class

    Public MustInherit Class ReportObject
        Public Property Name As String
        Public Property Left As Integer
        Public Property Top As Integer
        Public Property Width As Integer
        Public Property Height As Integer
        Public ReadOnly Property ObjectFormat As New ObjectFormat
        Public MustOverride ReadOnly Property Kind As CrystalDecisions.Shared.ReportObjectKind
    End Class

    Public Class ObjectFormat
        Public Property EnableSuppress As Boolean
        Public Property HorizontalAlignment As CrystalDecisions.Shared.Alignment
    End Class

    Public Class FieldObject
        Inherits ReportObject

        Public Property DataSource As FieldDefinition
        Friend Pismo As Font

        Public Overrides ReadOnly Property Kind As CrystalDecisions.Shared.ReportObjectKind
            Get
                Return CrystalDecisions.Shared.ReportObjectKind.FieldObject
            End Get
        End Property

        Public Sub ApplyFont(ByVal font As Font)
            ' The font is only kept, while in Crystal it changes how the object is drawn; with no
            ' layout, no such object is made here.
            Pismo = font
        End Sub
    End Class

    Public Class TextObject
        Inherits ReportObject

        Public Property Text As String
        Friend Pismo As Font

        Public Overrides ReadOnly Property Kind As CrystalDecisions.Shared.ReportObjectKind
            Get
                Return CrystalDecisions.Shared.ReportObjectKind.TextObject
            End Get
        End Property

        Public Sub ApplyFont(ByVal font As Font)
            Pismo = font
        End Sub
    End Class

    Public Class BlobFieldObject
        Inherits ReportObject

        Public Property DataSource As FieldDefinition

        Public Overrides ReadOnly Property Kind As CrystalDecisions.Shared.ReportObjectKind
            Get
                Return CrystalDecisions.Shared.ReportObjectKind.BlobFieldObject
            End Get
        End Property
    End Class

    Public Class SubreportObject
        Inherits ReportObject

        Private ReadOnly bPodizv As New ReportDocument

        Public Property SubreportName As String

        Public Overrides ReadOnly Property Kind As CrystalDecisions.Shared.ReportObjectKind
            Get
                Return CrystalDecisions.Shared.ReportObjectKind.SubreportObject
            End Get
        End Property

        ''' <summary>
        ''' The name is ignored: every call returns the same empty ReportDocument held by this
        ''' object, while Crystal opens the subreport of that name with its own layout and data.
        ''' </summary>
        Public Function OpenSubreport(ByVal subreportName As String) As ReportDocument
            Return bPodizv
        End Function
    End Class

    Public Class CrossTabObject
        Inherits ReportObject

        Public Overrides ReadOnly Property Kind As CrystalDecisions.Shared.ReportObjectKind
            Get
                Return CrystalDecisions.Shared.ReportObjectKind.CrossTabObject
            End Get
        End Property
    End Class

    Public Class ChartObject
        Inherits ReportObject

        Public Overrides ReadOnly Property Kind As CrystalDecisions.Shared.ReportObjectKind
            Get
                Return CrystalDecisions.Shared.ReportObjectKind.ChartObject
            End Get
        End Property
    End Class

End Namespace
