#Region "   Imports"
Imports System
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports Microsoft.VisualBasic

#End Region

Public Class ListViewPrint
    Inherits PrintDocument

#Region "   Variables"
    Private cDefTopMargin As Integer = 20        'default top margin
    Private cDefBottomMargin As Integer = 40     'default bottom margin
    Private cDefLeftMargin As Integer = 10       'default left margin
    Private cDefRightMargin As Integer = 10      'default right margin

    Private mPageCount As Integer = 0
    Private mPagesHigh As Int16 = 1
    Private mPagesWide As Int16 = 1
    Private mRowHeight As Double
    Private mColumnRange(,) As Int16
    Private mRowsFirstPage, mRowsPerPage As Integer
    Private mColumnFrom, mColumnTo, mRowFrom, mRowTo As Int16

    Private mListView As ListView
    Private mPrintGridLines As Boolean = True
    Private mReportTitle As String
    Private mGridFont As Font = New Font(TekProm.fontTek, 8)
    ''' <summary>
    ''' Declared as Object, so .height is late-bound and draw calls need CType to Font.
    ''' </summary>
    Private mTitleFont As Object = New Font(TekProm.fontTek, 9, FontStyle.Bold)
    Private mNslKoloniFont As Font = New Font(TekProm.fontTek, 8)
    Private mRepeatColumnHeadings As Boolean = True
    Private mRepeatTitle As Boolean = True
    Private mPrintDate As Boolean = True
    Private mPrintPageNumber As Boolean = True
    Private mCompressToPage As Boolean = False
    Private mShowPrintDialogue As Boolean = True
    Private mNewPageOn As Int16 = -1
    Private sOrient As String = "P"
    Private sImePret As String
    Private mReportOpis As String
    Private mReportOpisD As String
    Private mOpisFont As Object = New Font(TekProm.fontTek, 8)
    Private mEnOpisFont As Font
    Private mRepeatOpis As Boolean = True
    Private iiEnter As Integer = 0
    ''' <summary>
    ''' Starts as an empty array, so Length is 0 when there is no trailing text.
    ''' </summary>
    Private macTekstPosle() As String = New String() {}

    Private xScale, yScale As Double
    Private ColCount As Integer
    Private ColHeadings() As String
    Private ColWidths() As Integer
    Private TitleHeight As Double = 0
    Private OpisHeight As Double = 0
    Private ImePretHeight As Double = 0
    Private StranaBrHeight As Double = 0
    Private HorizAlign() As HorizontalAlignment
    Private SaveGridFont As Font
    Private PageWidth, PageHeight As Double

    Public JazikZaPec As String = String.Empty
    Private PostavenPrekuPrintDialog As Boolean = False
#End Region

#Region "   Properties"

    Public Property NewPageOn() As Int16
        Get
            Return mNewPageOn
        End Get
        Set(ByVal Value As Int16)
            mNewPageOn = Value
        End Set
    End Property

    Public Property ShowPrintDialogue() As Boolean
        Get
            Return mShowPrintDialogue
        End Get
        Set(ByVal Value As Boolean)
            mShowPrintDialogue = Value
        End Set
    End Property

    Public Property ListView() As ListView
        Get
            Return mListView
        End Get
        Set(ByVal Value As ListView)
            mListView = Value
            ' Assigning a new list turns the print dialogue flag back on.
            mShowPrintDialogue = True
        End Set
    End Property

    Public Property PrintPageNumber() As Boolean
        Get
            Return mPrintPageNumber
        End Get
        Set(ByVal Value As Boolean)
            mPrintPageNumber = Value
        End Set
    End Property

    Public Property PrintDate() As Boolean
        Get
            Return mPrintDate
        End Get
        Set(ByVal Value As Boolean)
            mPrintDate = Value
        End Set
    End Property

    Public Property RepeatTitle() As Boolean
        Get
            Return mRepeatTitle
        End Get
        Set(ByVal Value As Boolean)
            mRepeatTitle = Value
        End Set
    End Property

    Public Property RepeatOpis() As Boolean
        Get
            Return mRepeatOpis
        End Get
        Set(ByVal Value As Boolean)
            mRepeatOpis = Value
        End Set
    End Property

    Public Property CompressToPage() As Boolean
        Get
            Return mCompressToPage
        End Get
        Set(ByVal Value As Boolean)
            mCompressToPage = Value
        End Set
    End Property

    Public Property RepeatColumnHeadings() As Boolean
        Get
            Return mRepeatColumnHeadings
        End Get
        Set(ByVal Value As Boolean)
            mRepeatColumnHeadings = Value
        End Set
    End Property

    Public Property PrintGridLines() As Boolean
        Get
            Return mPrintGridLines
        End Get
        Set(ByVal Value As Boolean)
            mPrintGridLines = Value
        End Set
    End Property

    Public Property ReportTitle() As String
        Get
            Return mReportTitle
        End Get
        Set(ByVal Value As String)
            mReportTitle = Value
        End Set
    End Property

    Public Property ReportOpis() As String
        Get
            Return mReportOpis
        End Get
        Set(ByVal Value As String)
            mReportOpis = Value
        End Set
    End Property

    Public Property ReportOpisD() As String
        Get
            Return mReportOpisD
        End Get
        Set(ByVal Value As String)
            mReportOpisD = Value
        End Set
    End Property

    Public Property Orient() As String
        Get
            Return sOrient
        End Get
        Set(ByVal Value As String)
            sOrient = Value
        End Set
    End Property

    Public Property ImePret() As String
        Get
            Return sImePret
        End Get
        Set(ByVal Value As String)
            sImePret = Value
        End Set
    End Property

    Public Property GridFont() As Font
        Get
            Return mGridFont
        End Get
        Set(ByVal Value As Font)
            mGridFont = Value
        End Set
    End Property

    Public Property TitleFont() As Font
        Get
            Return mTitleFont
        End Get
        Set(ByVal Value As Font)
            mTitleFont = Value
        End Set
    End Property

    Public Property OpisFont() As Font
        Get
            Return mOpisFont
        End Get
        Set(ByVal Value As Font)
            mOpisFont = Value
        End Set
    End Property

    Public Property NslKoloniFont() As Font
        Get
            Return mNslKoloniFont
        End Get
        Set(ByVal Value As Font)
            mNslKoloniFont = Value
        End Set
    End Property

    Public Property acTekstPosle() As String()
        Get
            Return macTekstPosle
        End Get
        Set(ByVal Value() As String)
            macTekstPosle = Value
        End Set
    End Property

#End Region

#Region "   Methods"
    Public Sub New(ByVal ListViewToPrint As ListView)
        MyBase.New()
        mListView = ListViewToPrint
    End Sub

    ' Function: PageSetUp
    ' Display the standard print dialogue
    Public Function PageSetUp() As Boolean

        ' False means the dialog was cancelled and no settings were copied back.
        Dim ReturnValue As Boolean = True       ' default return value
        ' Define print dialogue
        Dim PrintPageSetupDialog As New PageSetupDialog
        ' Associate with current print document
        PrintPageSetupDialog.Document = Me
        ' Initialise parameters
        PrintPageSetupDialog.PageSettings = Me.DefaultPageSettings
        PrintPageSetupDialog.PrinterSettings = Me.PrinterSettings

        ' The dialog always opens with the default margins rather than the last ones chosen.
        PrintPageSetupDialog.PageSettings.Margins.Top = cDefTopMargin
        PrintPageSetupDialog.PageSettings.Margins.Bottom = cDefBottomMargin
        PrintPageSetupDialog.PageSettings.Margins.Left = cDefLeftMargin
        PrintPageSetupDialog.PageSettings.Margins.Right = cDefRightMargin
        ' Execute dialogue
        If PrintPageSetupDialog.ShowDialog() = DialogResult.OK Then
            ' Copy back settings
            PrinterSettings = PrintPageSetupDialog.PrinterSettings
            PrinterSettings.DefaultPageSettings.Margins = PrintPageSetupDialog.PageSettings.Margins
            Me.DefaultPageSettings = PrintPageSetupDialog.PageSettings
            ' Copy back the paper size as well
            PrinterSettings.DefaultPageSettings.PaperSize = PrintPageSetupDialog.PageSettings.PaperSize
            PrinterSettings.PrinterName = PrintPageSetupDialog.PrinterSettings.PrinterName
            PrinterSettings.DefaultPageSettings.Margins.Top = PrintPageSetupDialog.PageSettings.Margins.Top
            PrinterSettings.DefaultPageSettings.Margins.Bottom = PrintPageSetupDialog.PageSettings.Margins.Bottom
            PrinterSettings.DefaultPageSettings.Margins.Left = PrintPageSetupDialog.PageSettings.Margins.Left
            PrinterSettings.DefaultPageSettings.Margins.Right = PrintPageSetupDialog.PageSettings.Margins.Right

            ' Set Flag to indicate that the PageSetupDialog has been displayed
            PostavenPrekuPrintDialog = True

        Else
            ReturnValue = False
        End If          ' end of: if PrintPageSetupDialog.ShowDialog() = DialogResult.OK then
        ' clean up
        PrintPageSetupDialog.Dispose()
        Return ReturnValue
    End Function

    ' Sub: PrintPreview
    ' Print to the screen in Preview mode
    Public Sub PrintPreview()

        ' Define print dialogue
        Dim PrintPreviewDialogue As New PrintPreviewDialog

        ' Associate with Current print Document
        PrintPreviewDialogue.Document = Me

        ' Initialise parameters
        PrintPreviewDialogue.WindowState = FormWindowState.Maximized
        ' 1.0 is 100 percent zoom.
        PrintPreviewDialogue.PrintPreviewControl.Zoom = 1.0

        ' Execute preview
        PrintPreviewDialogue.ShowDialog()

        ' Clean up
        PrintPreviewDialogue.Dispose()
    End Sub

    ' Sub: PrintGrid
    ' Print the contents of the view
    Public Sub PrintGrid()

        ' Clear the flag so that the default margins are used
        PostavenPrekuPrintDialog = False

        ' The flag is cleared, so the printed run uses the default margins even after PageSetUp.
        ' PrintPreview keeps the dialog margins.
        Print()
    End Sub
#End Region

    '=============================================================================
    ' Event: PrintPage
    ' Adds a page to a document to be printed or previewed
    Private Sub PrintDocPage(ByVal Sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles Me.PrintPage
        ' Declare local variables
        Dim CurPt As Double
        Dim PrintPoint As Double
        Dim CurItem As ListViewItem
        Dim CurCol As Integer
        Dim CurRow As Integer
        Dim CurY As Double
        Dim redfe As Drawing.Rectangle
        Dim LeftMargin As Double
        Dim frm As Windows.Forms.Form
        Dim gra As Graphics
        Dim MOBottom As Int32
        Dim PageCols() As Int16
        Dim PageData() As Int16

        ' #######Code to handle unexpected errors#########
        On Error GoTo PrintDocPage_Err
        e.Graphics.PageUnit = GraphicsUnit.Pixel

        ' Check if PrinterSettings Margins were set by PageSetupDialog
        If PostavenPrekuPrintDialog = False Then
            ' Set the default Margin sizes
            PrinterSettings.DefaultPageSettings.Margins.Top = cDefTopMargin
            PrinterSettings.DefaultPageSettings.Margins.Bottom = cDefBottomMargin
            PrinterSettings.DefaultPageSettings.Margins.Left = cDefLeftMargin
            PrinterSettings.DefaultPageSettings.Margins.Right = cDefRightMargin
        End If

        ' Calculate values that will be needed for every page,
        ' this execution only occurs at the start of every document
        If mPageCount = 0 Then
            ' mPageCount is 0 only on the first page, because BeginPrint resets it. All layout is
            ' therefore computed once per print or preview run.
            ColCount = GetColCount()

            ' The hidden form exists only to get a screen Graphics for its dpi. Both are disposed
            ' right after the scales are computed.
            frm = New Form()
            gra = frm.CreateGraphics

            ' Calculate scaling for different systems
            'e.g. A graphic drawn to Screen or Printer graphic will have the correct size on a 
            ' 96 DPI screen or 600 DPI printer, but not on a 600dpi screen or 96 dpi printer.
            If e.Graphics.DpiX <> gra.DpiX Or e.Graphics.DpiY <> gra.DpiY Then
                If DefaultPageSettings.Landscape = True Then
                    'Landscape mode - need to flip X & Y scales
                    xScale = e.Graphics.DpiY / gra.DpiX
                    yScale = e.Graphics.DpiX / gra.DpiY
                Else
                    'Not Landscape mode
                    xScale = e.Graphics.DpiX / gra.DpiX
                    yScale = e.Graphics.DpiY / gra.DpiY
                End If
            Else
                'The dpi values are the same for the screen and the printer - no scaling needed
                xScale = 1
                yScale = 1
            End If
            gra.Dispose()
            frm.Dispose()


            ' Calculate the range of columns required for each page of output.

            ' Define two temporary dynamic arrays to hold the range of columns
            ' for each page of output, each is initially sized with upper bound 1
            ReDim PageCols(1)
            ReDim PageData(1)
            ' Initialise the number of pages required for the width of the form output
            mPagesWide = 1

            ' Start off with zero page width
            Dim PageWidthSoFar As Double = 0
            ' Determine width available for print on the page
            Dim cps As System.Drawing.Printing.PageSettings
            cps = PrinterSettings.DefaultPageSettings()

            Dim ii As Integer
            Dim TopMargin, BottomMargin As Integer

            mPagesHigh = 1
            ' Determine how many pages will be long and also how many are wide
            TopMargin = cps.Margins.Top
            BottomMargin = cps.Margins.Bottom

            ' In landscape the paper's height becomes the printable width after the swap below, so
            ' the left and right margins are subtracted from it.
            If DefaultPageSettings.Landscape = True Then
                PageHeight = ((cps.PaperSize.Height - (cps.Margins.Left + cps.Margins.Right)))
            Else
                PageHeight = ((cps.PaperSize.Height - (cps.Margins.Top + cps.Margins.Bottom)))
            End If

            If DefaultPageSettings.Landscape = True Then
                PageWidth = ((cps.PaperSize.Width - (cps.Margins.Top + cps.Margins.Bottom)))
            Else
                PageWidth = ((cps.PaperSize.Width - (cps.Margins.Left + cps.Margins.Right)))
            End If

            ' Paper size and margins are in hundredths of an inch. PageUnit is Pixel, so /100*Dpi
            ' gives device pixels: 807 at 600 dpi gives 4842.
            PageHeight = PageHeight / 100 * e.Graphics.DpiY
            PageWidth = PageWidth / 100 * e.Graphics.DpiX
            cps = Nothing

            If DefaultPageSettings.Landscape = True Then
                'swap width and height
                Dim temp As Double
                temp = PageHeight
                PageHeight = PageWidth
                PageWidth = temp
            End If

            ' Shrink factor is PageWidth over total width. Total width 1500 on a 1000-pixel page
            ' with an 8 pt font gives fs=Int(5.33)=5, and both scales are multiplied by 0.667. If
            ' fs ends below 1, nothing changes and the table is split across pages instead.
            If mCompressToPage Then
                ' Sum the page width for all columns
                PageWidthSoFar = 0
                For CurCol = 0 To ColCount
                    PageWidthSoFar = PageWidthSoFar + (ColWidths(CurCol) * xScale)
                Next
                PageWidthSoFar = PageWidthSoFar + 5
                ' The original font is kept so it can be restored after the last page. Otherwise
                ' the next print would shrink an already shrunk font.
                SaveGridFont = mGridFont

                ' Scale the font to make sure the table fits the page
                Dim fs As Single = SaveGridFont.Size
                ' Adjust the fontsize if it prints off the page
                fs = fs * (PageWidth / PageWidthSoFar)
                ' Get rid of fractional point size change
                fs = Int(fs)

                If (fs >= 1) Then
                    mGridFont = New Font(SaveGridFont.FontFamily, fs, SaveGridFont.Style)

                    ' Scale spacing and width by the same factor
                    xScale *= PageWidth / PageWidthSoFar
                    yScale *= PageWidth / PageWidthSoFar
                End If

                PageWidthSoFar = 0
            End If

            PageData(1) = 0

            ' Each slice i covers columns mColumnRange(i,0) to mColumnRange(i,1). Zero-width
            ' columns are skipped. A column that does not fit starts a new slice and becomes its
            ' first column. PageData(1)=0 makes the first slice start at column 0.
            For CurCol = 0 To ColCount
                If ColWidths(CurCol) > 0 Then

                    ' get the next column width
                    PrintPoint = ColWidths(CurCol) * xScale

                    ' if the whole column will fit on the page
                    If PageWidthSoFar + PrintPoint < PageWidth Then
                        ' add the width to the running total
                        PageWidthSoFar = PageWidthSoFar + PrintPoint
                        PageCols(CInt(mPagesWide)) = CurCol
                    Else
                        ' the column will not fit
                        ' increase the page count
                        mPagesWide = mPagesWide + 1
                        ' reset the page width so far to the current column
                        PageWidthSoFar = PrintPoint
                        ' increase both arrays by 1
                        ReDim Preserve PageData(mPagesWide)
                        ReDim Preserve PageCols(mPagesWide)
                        PageData(CInt(mPagesWide)) = CurCol
                        PageCols(CInt(mPagesWide)) = CurCol
                    End If
                End If
            Next

            ' Now define the array holding the page column ranges
            ReDim mColumnRange(mPagesWide, 1)
            For ii = 1 To mPagesWide
                mColumnRange(ii, 0) = PageData(ii)
                mColumnRange(ii, 1) = PageCols(ii)
            Next ii

            ' Now determine the number of pages needed for length

            mRowHeight = (mGridFont.Height * yScale) * 1.2
            If mReportTitle > "" Then
                TitleHeight = ((mTitleFont.height) * yScale * 1.5)
            Else
                TitleHeight = 0
            End If

            If Trim$(sImePret) <> "" Then
                ImePretHeight = ((mOpisFont.height) * yScale * 1.2)
            Else
                ImePretHeight = 0
            End If

            StranaBrHeight = ((mOpisFont.height) * yScale * 1.2)

            If mReportOpis <> "" OrElse mReportOpisD <> "" Then
                Dim POp, POpD As Integer
                POp = UBound(Split(mReportOpis, vbCrLf))
                POpD = UBound(Split(mReportOpisD, vbCrLf))
                If POp > POpD Then
                    iiEnter = POp + 1
                Else
                    iiEnter = POpD + 1
                End If

                OpisHeight = ((mOpisFont.height) * yScale * iiEnter)
            Else
                iiEnter = 0
                OpisHeight = 0
            End If

            ' Integer division (\) rounds its operands to Long first. PageHeight 1000, heights
            ' 30+0+15+15 and row 20 give (1000-80)\20-2 = 44 rows on the first page.
            mRowsFirstPage = ((PageHeight - (TitleHeight + OpisHeight + ImePretHeight + StranaBrHeight + mRowHeight))) \ mRowHeight - 2

            CurY = PageHeight
            If mRepeatTitle Then
                CurY = CurY - TitleHeight - ImePretHeight
            End If

            If mRepeatOpis Then
                CurY = CurY - OpisHeight - StranaBrHeight
            End If

            ' Da go zeme predvid i podnaslov kako red pri padanje i site potrebni relacii
            If mRepeatColumnHeadings Then
                ' Two rows are reserved for the heading band, which is drawn 2.5 row heights tall.
                CurY = CurY - mRowHeight * 2
            End If

            ' so takvo margini napravi da se pecati traeno, za orient, a za normal e citav
            'SO SITE RELACII
            If DefaultPageSettings.Landscape = True Then
                ' Landscape keeps two spare rows per continuation page and portrait keeps one.
                mRowsPerPage = ((CurY) \ mRowHeight - 2)
            Else
                mRowsPerPage = ((CurY) \ mRowHeight - 1)
            End If

            ' Determine the number of pages high (rows)
            MOBottom = mListView.Items.Count
            mPagesHigh = 1
            ' With no items the loop never runs and one page high is still printed. 100 items, 44
            ' first and 45 later: 100-44=56, 56-45=11, 11-45<0, so 3 pages high.
            Do While MOBottom > 0
                If mPagesHigh = 1 Then
                    MOBottom = MOBottom - mRowsFirstPage
                Else
                    MOBottom = MOBottom - mRowsPerPage
                End If
                If MOBottom > 0 Then mPagesHigh = mPagesHigh + 1
            Loop
        End If

        ' Print new page

        ' Increment the current page
        mPageCount = mPageCount + 1

        ' Move to the correct starting point
        ' Calculate the start of the columns for this page
        ' this action occurs for every page
        CalcPageCols()
        If DefaultPageSettings.Landscape = True Then
            CurY = PrinterSettings.DefaultPageSettings.Margins.Top / 100 * e.Graphics.DpiX
        Else
            CurY = PrinterSettings.DefaultPageSettings.Margins.Top / 100 * e.Graphics.DpiY
        End If
        If DefaultPageSettings.Landscape = True Then
            LeftMargin = PrinterSettings.DefaultPageSettings.Margins.Left / 100 * e.Graphics.DpiY
        Else
            LeftMargin = PrinterSettings.DefaultPageSettings.Margins.Left / 100 * e.Graphics.DpiX
        End If

        ' Print the report header line
        CurPt = LeftMargin
        ' The header line is drawn whenever sImePret is non-blank, matching the height reserved
        ' for it.
        If Trim$(sImePret) <> "" And (mRowFrom = 0 Or mRepeatTitle) Then
            e.Graphics.DrawString(sImePret, CType(mOpisFont, Font), Brushes.Black, CSng(CurPt), CSng(CurY))
            CurY = CurY + ((mOpisFont.height) * yScale * 1.2)
        End If

        If mReportTitle > "" Then
            Dim strBroj, mStart As Integer
            Dim StrBr As String
            ' Page label: with 2 slices wide, page 3 shows band Ceiling(1.5)=2 and slice (1). Page
            ' 4 has a remainder of 0 and shows slice (2).
            mStart = mPageCount Mod mPagesWide
            strBroj = Math.Ceiling(mPageCount / mPagesWide)

            StrBr = modPrv.resTek.GetStrRob("p-str") & ": "

            ' This replaces mOpisFont for this page and every later page and run, not just the
            ' page label.
            If JazikZaPec = "EN" Then
                StrBr = modPrv.resTek.GetStrRob("p-strEN") & ": "
                If mEnOpisFont Is Nothing Then mEnOpisFont = New Font("Tahoma", 8)
                mOpisFont = mEnOpisFont
            End If

            If mPagesWide > 1 Then
                If mStart = 0 Then
                    StrBr = StrBr & strBroj.ToString & "/" & mPagesHigh.ToString & " (" & mPagesWide.ToString & ")"
                Else
                    StrBr = StrBr & strBroj.ToString & "/" & mPagesHigh.ToString & "  (" & mStart.ToString & ")"
                End If
            Else
                StrBr = StrBr & mPageCount.ToString & "/" & mPagesHigh.ToString
            End If

            If mPrintPageNumber Then
                e.Graphics.DrawString(Format(Date.Now, "dd.MM.yy HH:mm"), mNslKoloniFont, Brushes.Black, CSng(LeftMargin), CSng(CurY))

                If DefaultPageSettings.Landscape = True Then
                    ' The page number sits a fixed 1030 or 630 device pixels left of the printable
                    ' width. Its position on paper therefore depends on printer dpi.
                    e.Graphics.DrawString(StrBr, CType(mOpisFont, Font), Brushes.Black, CSng(PageWidth - 1030), CSng(CurY))
                Else
                    e.Graphics.DrawString(StrBr, CType(mOpisFont, Font), Brushes.Black, CSng(PageWidth - 630), CSng(CurY))
                End If
            End If

            CurY = CurY + ((mOpisFont.height) * yScale * 1.2)

            Dim SizeObject As SizeF
            SizeObject = e.Graphics.MeasureString(mReportTitle, CType(mTitleFont, Font))
            Dim TitleSize As Integer = CInt(SizeObject.Width)

            ' Centres the title. On a 4800-pixel page a 1200-pixel title starts at 1800. A title
            ' wider than the page starts at the left margin.
            PrintPoint = CLng(PageWidth - TitleSize) \ 2
            If PrintPoint < 0 Then PrintPoint = 0
            If mRowFrom = 0 Or mRepeatTitle Then
                e.Graphics.DrawString(mReportTitle, CType(mTitleFont, Font), Brushes.Black, CSng(LeftMargin + PrintPoint), CSng(CurY))
                CurY = CurY + ((mTitleFont.height) * yScale * 1.5)
            End If
        End If

        If mReportOpis <> "" OrElse mReportOpisD <> "" Then
            Dim Osh As Integer
            Dim SizeObject As SizeF
            SizeObject = e.Graphics.MeasureString(mReportOpis, CType(mOpisFont, Font))
            Osh = CInt(SizeObject.Width)

            e.Graphics.DrawString(mReportOpis, CType(mOpisFont, Font), Brushes.Black, CSng(LeftMargin), CSng(CurY))
            ' The second description starts 50 pixels after the measured width of the first.
            e.Graphics.DrawString(mReportOpisD, CType(mOpisFont, Font), Brushes.Black, CSng(LeftMargin + Osh + 50), CSng(CurY))

            ' iiEnter is the line count of the longer description. A 3-line text beside a 1-line
            ' text advances 3 lines.
            CurY = CurY + ((mOpisFont.height) * yScale * iiEnter)
        End If

        ' Headings always appear above the first row band. On later bands they appear only when
        ' repeating is on.
        If mRowFrom = 0 Or mRepeatColumnHeadings Then
            Dim red As Integer = Konv.ObjVoInt(System.Math.Round(mRowHeight * 2.5, 0))
            Dim r As Rectangle
            Dim objRegion As Region
            CurPt = LeftMargin
            For CurCol = mColumnFrom To mColumnTo
                ' **** Print column header
                If ColWidths(CurCol) > 0 Then
                    'Create rectangle for printing.
                    r = New Rectangle(CInt(CurPt), CInt(CurY), CInt(ColWidths(CurCol) * xScale), red)
                    ' Set clipping region to the rectangle.
                    redfe = r
                    objRegion = New Region(redfe)
                    ' Clipping to the cell keeps long text from running into the next column. The
                    ' clip stays in force until ResetClip after the last page.
                    e.Graphics.Clip = objRegion
                    ' DrawRectangle draws the right edge at x+Width, which is outside the clip.
                    ' Shrinking the last column by one pixel keeps that border visible.
                    If CurCol = mColumnTo Then r.Width = r.Width - 1
                    ' fill the background shading, then draw the border
                    e.Graphics.FillRectangle(Brushes.LightGray, r)
                    If mPrintGridLines Then e.Graphics.DrawRectangle(Pens.DarkGray, r)
                End If
                PrintPoint = AdjustAlignment(ColHeadings(CurCol), r.Width, e.Graphics, HorizAlign(CurCol), mNslKoloniFont)
                e.Graphics.DrawString(ColHeadings(CurCol), mNslKoloniFont, Brushes.Black, CSng(CurPt + PrintPoint), CSng(CurY))
                CurPt = CurPt + (ColWidths(CurCol) * xScale)
            Next
            CurY = CurY + red
        End If

        For CurRow = mRowFrom To mRowTo
            CurPt = LeftMargin

            CurItem = mListView.Items(CurRow)
            For CurCol = mColumnFrom To mColumnTo
                ' **** Print Rows
                ' Make sure that there is Item for each column
                If ColWidths(CurCol) > 0 And CurItem.SubItems.Count > CurCol Then
                    'Create rectangle for printing.
                    Dim r As Rectangle
                    Dim objRegion As Region
                    r = New Rectangle(CInt(CurPt), CInt(CurY), CInt(ColWidths(CurCol) * xScale), CInt(mRowHeight))
                    ' Set clipping region to the rectangle.
                    redfe = r
                    objRegion = New Region(redfe)
                    e.Graphics.Clip = objRegion
                    If CurCol = mColumnTo Then r.Width = r.Width - 1
                    ' The bottom row is shrunk by one pixel for the same reason, so its lower
                    ' border is not clipped.
                    If CurRow = mRowTo Then r.Height = r.Height - 1
                    If mPrintGridLines Then e.Graphics.DrawRectangle(Pens.LightGray, r)
                    PrintPoint = AdjustAlignment(CurItem.SubItems(CurCol).Text, r.Width, e.Graphics, HorizAlign(CurCol), mGridFont)
                    Dim CellText As String = CurItem.SubItems(CurCol).Text
                    ' Cell text uses the subitem's own font. mGridFont sets only row height and
                    ' the alignment measurement.
                    e.Graphics.DrawString(CurItem.SubItems(CurCol).Text, CurItem.SubItems(CurCol).Font, Brushes.Black, CSng(CurPt + PrintPoint), CSng(CurY))
                    CurPt = CurPt + (ColWidths(CurCol) * xScale)
                End If
            Next
            CurY = CurY + mRowHeight
        Next

        ' Total pages are high times wide. The last page restores the font that was saved before
        ' shrinking.
        If mPageCount >= (mPagesHigh * mPagesWide) Then
            e.HasMorePages = False
            If mCompressToPage Then mGridFont = SaveGridFont
        Else
            e.HasMorePages = True
        End If

        ' po zavrshen pecat site strani nadolu prikazhuvaj go ova
        If e.HasMorePages = False Then
            ' Trailing text lines go below the last row of the last page only. The clip is reset
            ' so they are not cut to the last cell.
            Dim msni As Integer
            msni = macTekstPosle.Length
            If msni > 0 Then
                CurY = CurY + (mOpisFont.Height * yScale)
                e.Graphics.ResetClip()
            End If

            For msni = 0 To macTekstPosle.Length - 1
                e.Graphics.DrawString(macTekstPosle(msni), CType(mOpisFont, Font), Brushes.Black, CSng(LeftMargin), CSng(CurY))
                CurY = CurY + ((mOpisFont.Height) * yScale * 1.2)
            Next
        End If

        Exit Sub
' Retry re-runs the failing statement and Ignore continues with the next one. Abort leaves
' HasMorePages as it stands.
PrintDocPage_Err:
        Dim ErrString As String
        ErrString = "Unexpected Error Occured." & vbLf & "Please note details." & vbLf
        ErrString = ErrString & "Error Code " & CStr(Err.Number) & " " & Err.Description & vbLf
        Dim Response As MsgBoxResult
        Response = MsgBox(ErrString, MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Exclamation, "Unexpected Error")
        Select Case Response
            Case MsgBoxResult.Abort
                Exit Sub
            Case MsgBoxResult.Retry
                Resume
            Case MsgBoxResult.Ignore
                Resume Next
            Case Else
                Exit Sub
        End Select
    End Sub

    ' Function: AdjustAlignment
    ' Calculate the alignment adjustment for text to place it
    ' correctly before printing
    ' returns the offset to be added to the start of the text
    Private Function AdjustAlignment(ByVal PrintString As String, ByVal PrintWidth As Integer, ByVal GraphicObject As Graphics, ByVal HorizAlignment As HorizontalAlignment, ByVal PrintFont As Font) As Double
        Dim Adjustment As Double = 0
        Select Case HorizAlignment
            Case HorizontalAlignment.Left
                ' default, no alignment adjustment required
            Case Else
                ' for centering or right alignment
                Dim sizeObject As System.Drawing.SizeF
                sizeObject = GraphicObject.MeasureString(PrintString, PrintFont)
                Adjustment = sizeObject.Width
                Adjustment = PrintWidth - Adjustment

                If Adjustment < 0 Then Adjustment = 0

                ' Centring uses half the slack. A 100-pixel cell with 40-pixel text gives 30. Text
                ' wider than the cell gets no offset.
                If HorizAlignment = HorizontalAlignment.Center Then Adjustment = CLng(Adjustment) \ 2
        End Select
        Return Adjustment
    End Function

    '-------------------------------------------------------------------------
    ' Sub: CalcPageCols
    ' Determine the range of columns and rows to be printed on a specific
    ' page number. Store the start column, column count, start row and row count
    ' in module-level variables.
    Private Sub CalcPageCols()

        Dim mPageDeep, mOnThisPage As Int16

        ' Determine how many pages deep the output will be
        ' for a given page number
        mPageDeep = Int(mPageCount / mPagesWide)

        ' Now determine column range for this page
        ' Find out which page wide this page is
        mOnThisPage = mPageCount Mod mPagesWide

        If mOnThisPage = 0 Then
            ' it is a multiple
            mOnThisPage = mPagesWide
        Else
            mPageDeep = mPageDeep + 1
        End If
        ' set up module variables for column range
        mColumnFrom = mColumnRange(mOnThisPage, 0)
        mColumnTo = mColumnRange(mOnThisPage, 1)

        ' Now work out the range of rows for the current page
        If mPageDeep = 1 Then
            ' It is the simplest case, the first page deep
            mRowFrom = 0
            mRowTo = mRowsFirstPage - 1
        Else
            ' printing rows over number of pages 
            mRowFrom = ((mPageDeep - 2) * mRowsPerPage) + mRowsFirstPage
            mRowTo = mRowFrom + mRowsPerPage - 1
        End If

        ' Is the page bigger than the number of rows in the listview 
        If mRowTo > mListView.Items.Count - 1 Then mRowTo = mListView.Items.Count - 1
    End Sub

    ' Function: GetColCount
    ' Return the number of columns in the listview
    ' Also populate an array of heading, width and alignment
    Private Function GetColCount() As Integer
        Dim Count As Integer
        ' This returns the last column index, not the count, so the loops run 0 To ColCount. No
        ' columns gives -1, and those loops do not run.
        GetColCount = mListView.Columns.Count - 1
        ReDim ColHeadings(GetColCount)
        ReDim ColWidths(GetColCount)
        ' we will store the alignment property of each header as well
        ReDim HorizAlign(GetColCount)
        ' Zero-width columns keep a Nothing heading and the default Left alignment.
        Try
            For Count = 0 To GetColCount
                ColWidths(Count) = mListView.Columns(Count).Width
                If ColWidths(Count) > 0 Then
                    ' get alignments
                    HorizAlign(Count) = mListView.Columns(Count).TextAlign
                    ColHeadings(Count) = mListView.Columns(Count).Text
                End If
            Next Count
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Resetting here makes each print or preview recompute layout on its first page.
    ''' </summary>
    Private Sub BeginDocPrint(ByVal Sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles Me.BeginPrint
        ' Initialise Page Count
        mPageCount = 0
    End Sub

End Class
