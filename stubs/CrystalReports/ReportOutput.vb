' Stand-in for the Crystal Reports renderer (CrystalDecisions.CrystalReports.Engine): lays a
' ReportDocument's data out as plain lines (name, title, parameters, formulas, then each table's
' rows) and prints them (System.Drawing.Printing) or exports them to PDF (PDFsharp) or to an
' Excel workbook (ClosedXML).
Imports System.Drawing.Printing
Imports ClosedXML.Excel
Imports PdfSharp.Drawing
Imports PdfSharp.Fonts
Imports PdfSharp.Pdf

Namespace Global.CrystalDecisions.CrystalReports.Engine

    Friend NotInheritable Class ReportOutput

        Private Const MaxSirKolona As Integer = 40

        ''' <summary>The report's header lines: name, title, comments, author, parameters, formulas,
        ''' selection formulas and sort fields, each only when given.</summary>
        Friend Shared Function Zaglavie(ByVal rep As ReportDocument) As List(Of String)
            Dim redovi As New List(Of String)
            Dim si As SummaryInfo = rep.SummaryInfo
            redovi.Add(If(si.ReportTitle <> "", si.ReportTitle, rep.Ime))
            If rep.Ime <> "" Then redovi.Add("Report: " & rep.Ime)
            ' Comments and author may hold several lines.
            If si.ReportComments <> "" Then redovi.AddRange(si.ReportComments.Split({vbCrLf, vbLf}, StringSplitOptions.None))
            If si.ReportAuthor <> "" Then redovi.AddRange(si.ReportAuthor.Split({vbCrLf, vbLf}, StringSplitOptions.None))
            Dim dd As DataDefinition = rep.DataDefinition
            For Each p As ParameterFieldDefinition In dd.ParameterFields.Lista
                redovi.Add("  " & p.Name & " = " & ParamTekst(p))
            Next
            For Each f As FormulaFieldDefinition In dd.FormulaFields.Lista
                If f.Text <> "" Then redovi.Add("  @" & f.Name & " = " & f.Text)
            Next
            If dd.RecordSelectionFormula <> "" Then redovi.Add("  Records: " & dd.RecordSelectionFormula)
            If dd.GroupSelectionFormula <> "" Then redovi.Add("  Groups: " & dd.GroupSelectionFormula)
            For Each s As SortField In dd.SortFields.Lista
                If s.Field IsNot Nothing Then
                    redovi.Add("  Sort: " & s.Field.FormulaName & If(s.SortDirection = CrystalDecisions.Shared.SortDirection.DescendingOrder, " descending", " ascending"))
                End If
            Next
            Return redovi
        End Function

        ' A parameter shows the last value applied: the program adds each value to one shared
        ' collection, so earlier values ride along in front of it.
        Private Shared Function ParamTekst(ByVal p As ParameterFieldDefinition) As String
            If p.Vrednosti.Count = 0 Then Return ""
            Return VoTekst(p.Vrednosti(p.Vrednosti.Count - 1))
        End Function

        Friend Shared Function VoTekst(ByVal v As Object) As String
            If v Is Nothing OrElse IsDBNull(v) Then Return ""
            If TypeOf v Is Date Then
                Dim d As Date = CDate(v)
                If d.TimeOfDay = TimeSpan.Zero Then Return d.ToString("dd.MM.yyyy")
                Return d.ToString("dd.MM.yyyy HH:mm")
            End If
            If TypeOf v Is Byte() Then Return "(" & CType(v, Byte()).Length.ToString & " bytes)"
            Return v.ToString
        End Function

        ''' <summary>The rows of table ind, sorted by the report's sort fields that name its columns.</summary>
        Friend Shared Function Redovi(ByVal rep As ReportDocument, ByVal ind As Integer) As DataView
            Dim tab As DataTable = rep.Podatoci.Tables(ind)
            Dim sort As New List(Of String)
            For Each s As SortField In rep.DataDefinition.SortFields.Lista
                Dim pole As DatabaseFieldDefinition = TryCast(s.Field, DatabaseFieldDefinition)
                If pole IsNot Nothing AndAlso pole.Tabela.Index = ind AndAlso tab.Columns.Contains(pole.Name) Then
                    sort.Add("[" & tab.Columns(pole.Name).ColumnName & "]" & If(s.SortDirection = CrystalDecisions.Shared.SortDirection.DescendingOrder, " DESC", " ASC"))
                End If
            Next
            Dim dv As New DataView(tab)
            dv.Sort = String.Join(", ", sort)
            Return dv
        End Function

        Friend Shared Function BrTabeli(ByVal rep As ReportDocument) As Integer
            If rep.Podatoci Is Nothing Then Return 0
            Return rep.Podatoci.Tables.Count
        End Function

        ''' <summary>The whole report as text lines: the header, then every table as columns.</summary>
        Friend Shared Function Linii(ByVal rep As ReportDocument) As List(Of String)
            Dim lin As List(Of String) = Zaglavie(rep)
            For t As Integer = 0 To BrTabeli(rep) - 1
                Dim dv As DataView = Redovi(rep, t)
                Dim kol As DataColumnCollection = dv.Table.Columns
                Dim sir(kol.Count - 1) As Integer
                For k As Integer = 0 To kol.Count - 1
                    sir(k) = kol(k).ColumnName.Length
                    For Each r As DataRowView In dv
                        sir(k) = Math.Max(sir(k), VoTekst(r(k)).Length)
                    Next
                    sir(k) = Math.Min(sir(k), MaxSirKolona)
                Next
                lin.Add("")
                lin.Add(dv.Table.TableName & " (" & dv.Count.ToString & ")")
                Dim nasl As New List(Of String)
                For k As Integer = 0 To kol.Count - 1
                    nasl.Add(Kolona(kol(k).ColumnName, sir(k), False))
                Next
                lin.Add(String.Join(" ", nasl))
                lin.Add(New String("-"c, Math.Max(1, String.Join(" ", nasl).Length)))
                For Each r As DataRowView In dv
                    Dim red As New List(Of String)
                    For k As Integer = 0 To kol.Count - 1
                        red.Add(Kolona(VoTekst(r(k)), sir(k), IsNumeric(r(k)) AndAlso Not TypeOf r(k) Is String))
                    Next
                    lin.Add(String.Join(" ", red))
                Next
            Next
            Return lin
        End Function

        Private Shared Function Kolona(ByVal s As String, ByVal sir As Integer, ByVal desno As Boolean) As String
            s = s.Replace(vbCr, " ").Replace(vbLf, " ")
            If s.Length > sir Then s = s.Substring(0, sir)
            Return If(desno, s.PadLeft(sir), s.PadRight(sir))
        End Function

        ' Monospaced font size (points) that fits the longest line in the width (points), 5 to 9.
        Private Shared Function GolemFont(ByVal lin As List(Of String), ByVal sirina As Double) As Double
            Dim maxDol As Integer = 1
            For Each l As String In lin
                maxDol = Math.Max(maxDol, l.Length)
            Next
            Return Math.Max(5.0, Math.Min(9.0, sirina / (0.6 * maxDol)))
        End Function

        '---------------------------------------------------------------- printing

        Friend Shared Sub Pecati(ByVal rep As ReportDocument, ByVal nCopies As Integer, ByVal collated As Boolean, ByVal odStr As Integer, ByVal doStr As Integer)
            ' Unlike Crystal Reports' own printing, which lays out the report's designed sections,
            ' this stub prints only the plain text lines built by Linii, in one monospaced font.
            Dim lin As List(Of String) = Linii(rep)
            Dim po As PrintOptions = rep.PrintOptions
            Using pd As New PrintDocument
                pd.DocumentName = rep.Ime
                If po.PrinterName <> "" Then pd.PrinterSettings.PrinterName = po.PrinterName
                pd.PrinterSettings.Copies = CShort(Math.Max(1, nCopies))
                pd.PrinterSettings.Collate = collated
                If po.PaperOrientation <> CrystalDecisions.Shared.PaperOrientation.DefaultPaperOrientation Then
                    pd.DefaultPageSettings.Landscape = (po.PaperOrientation = CrystalDecisions.Shared.PaperOrientation.Landscape)
                End If
                If po.PaperSize <> CrystalDecisions.Shared.PaperSize.DefaultPaperSize Then
                    For Each ps As System.Drawing.Printing.PaperSize In pd.PrinterSettings.PaperSizes
                        If ps.RawKind = CInt(po.PaperSize) Then pd.DefaultPageSettings.PaperSize = ps : Exit For
                    Next
                End If
                ' Twips to hundredths of an inch.
                Dim m As CrystalDecisions.Shared.PageMargins = po.PageMargins
                pd.DefaultPageSettings.Margins = New Margins(CInt(m.leftMargin / 14.4), CInt(m.rightMargin / 14.4), CInt(m.topMargin / 14.4), CInt(m.bottomMargin / 14.4))

                Dim sled As Integer = 0
                Dim strana As Integer = 0
                AddHandler pd.BeginPrint, Sub(s, e)
                                              sled = 0
                                              strana = 0
                                          End Sub
                AddHandler pd.PrintPage,
                    Sub(s As Object, e As PrintPageEventArgs)
                        Dim g As Graphics = e.Graphics
                        ' Drawing in points (Mono places text in points whatever the page unit);
                        ' the bounds come in hundredths of an inch.
                        g.PageUnit = GraphicsUnit.Point
                        Dim mb As New RectangleF(e.MarginBounds.Left * 0.72F, e.MarginBounds.Top * 0.72F, e.MarginBounds.Width * 0.72F, e.MarginBounds.Height * 0.72F)
                        ' The size is corrected by what a measured run of characters takes, since
                        ' Mono's printer graphics draw text a third larger than its point size.
                        Dim golem As Single = CSng(GolemFont(lin, mb.Width))
                        Using f0 As New Font(FontFamily.GenericMonospace, golem, GraphicsUnit.Point)
                            golem *= CSng(0.6 * golem * 100 / g.MeasureString(New String("0"c, 100), f0).Width)
                        End Using
                        Using f As New Font(FontFamily.GenericMonospace, golem, GraphicsUnit.Point)
                            Dim vis As Single = g.MeasureString("0", f).Height
                            Dim poStr As Integer = Math.Max(1, CInt(Math.Floor(mb.Height / vis)))
                            strana += 1
                            ' Pages before the asked first page are passed over unprinted.
                            Do While odStr > 0 AndAlso strana < odStr AndAlso sled < lin.Count
                                sled += poStr
                                strana += 1
                            Loop
                            Dim y As Single = mb.Top
                            For i As Integer = sled To Math.Min(lin.Count, sled + poStr) - 1
                                g.DrawString(lin(i), f, Brushes.Black, mb.Left, y)
                                y += vis
                            Next
                            sled += poStr
                            e.HasMorePages = sled < lin.Count AndAlso Not (doStr > 0 AndAlso strana >= doStr)
                        End Using
                    End Sub
                pd.Print()
            End Using
        End Sub

        '---------------------------------------------------------------- export

        Friend Shared Sub Izvezi(ByVal rep As ReportDocument, ByVal opc As CrystalDecisions.Shared.ExportOptions)
            Dim dest As CrystalDecisions.Shared.DiskFileDestinationOptions = TryCast(opc.DestinationOptions, CrystalDecisions.Shared.DiskFileDestinationOptions)
            ' Crystal Reports also exports to destinations other than a disk file, but this stub
            ' throws for anything except a DiskFile destination with a non-empty DiskFileName.
            If opc.ExportDestinationType <> CrystalDecisions.Shared.ExportDestinationType.DiskFile OrElse dest Is Nothing OrElse dest.DiskFileName = "" Then
                Throw New InvalidOperationException("Export needs a DiskFile destination with a DiskFileName.")
            End If
            Select Case opc.ExportFormatType
                Case CrystalDecisions.Shared.ExportFormatType.PortableDocFormat
                    VoPdf(rep, dest.DiskFileName)
                Case CrystalDecisions.Shared.ExportFormatType.Excel
                    ' Crystal Reports' Excel format writes a binary Excel 97-2003 workbook, while
                    ' this stub writes one header sheet plus one sheet of raw values per table, in
                    ' .xlsx form.
                    VoExcel(rep, dest.DiskFileName, TryCast(opc.FormatOptions, CrystalDecisions.Shared.ExcelFormatOptions))
                Case Else
                    ' Crystal Reports can export to further formats such as Word, RTF and CSV, but
                    ' this stub accepts only PortableDocFormat and Excel and throws
                    ' NotSupportedException for the rest.
                    Throw New NotSupportedException("Export format " & opc.ExportFormatType.ToString & " is not supported.")
            End Select
        End Sub

        Private Shared Sub VoPdf(ByVal rep As ReportDocument, ByVal ime As String)
            If GlobalFontSettings.FontResolver Is Nothing Then GlobalFontSettings.FontResolver = New MonoFontResolver
            Dim lin As List(Of String) = Linii(rep)
            Dim pole As Double = 36
            Using doc As New PdfDocument
                doc.Info.Title = rep.SummaryInfo.ReportTitle
                doc.Info.Author = rep.SummaryInfo.ReportAuthor
                Dim prva As PdfPage = NovaStrana(doc, rep)
                Dim f As New XFont(MonoFontResolver.Familija, GolemFont(lin, prva.Width.Point - 2 * pole))
                Dim vis As Double = f.GetHeight
                Dim str As PdfPage = prva
                Dim i As Integer = 0
                Do
                    Using g As XGraphics = XGraphics.FromPdfPage(str)
                        Dim y As Double = pole
                        Do While i < lin.Count AndAlso y + vis <= str.Height.Point - pole
                            g.DrawString(lin(i), f, XBrushes.Black, pole, y, XStringFormats.TopLeft)
                            y += vis
                            i += 1
                        Loop
                    End Using
                    If i >= lin.Count Then Exit Do
                    str = NovaStrana(doc, rep)
                Loop
                doc.Save(ime)
            End Using
        End Sub

        Private Shared Function NovaStrana(ByVal doc As PdfDocument, ByVal rep As ReportDocument) As PdfPage
            Dim str As PdfPage = doc.AddPage
            ' Each PDF page is A4 whatever paper size the report's print options name, unlike
            ' Crystal Reports, which exports in the report's page setup; only Landscape
            ' orientation is carried over.
            str.Size = PdfSharp.PageSize.A4
            If rep.PrintOptions.PaperOrientation = CrystalDecisions.Shared.PaperOrientation.Landscape Then str.Orientation = PdfSharp.PageOrientation.Landscape
            Return str
        End Function

        ' The workbook is written through a stream, so a DiskFileName ending in .xls (as the
        ' program's dialog gives) still gets the .xlsx content ClosedXML writes.
        Private Shared Sub VoExcel(ByVal rep As ReportDocument, ByVal ime As String, ByVal fo As CrystalDecisions.Shared.ExcelFormatOptions)
            Using wb As New XLWorkbook
                Dim ws As IXLWorksheet = wb.Worksheets.Add(ImeList(wb, If(rep.Ime <> "", rep.Ime, "Report")))
                Dim red As Integer = 1
                For Each l As String In Zaglavie(rep)
                    ws.Cell(red, 1).SetValue(l)
                    red += 1
                Next
                For t As Integer = 0 To BrTabeli(rep) - 1
                    Dim dv As DataView = Redovi(rep, t)
                    Dim wt As IXLWorksheet = wb.Worksheets.Add(ImeList(wb, dv.Table.TableName))
                    Dim kol As DataColumnCollection = dv.Table.Columns
                    For k As Integer = 0 To kol.Count - 1
                        wt.Cell(1, k + 1).SetValue(kol(k).ColumnName)
                        wt.Cell(1, k + 1).Style.Font.Bold = True
                    Next
                    Dim r As Integer = 2
                    For Each dr As DataRowView In dv
                        For k As Integer = 0 To kol.Count - 1
                            Dim v As Object = dr(k)
                            If TypeOf v Is Byte() OrElse TypeOf v Is Guid Then v = VoTekst(v)
                            wt.Cell(r, k + 1).SetValue(XLCellValue.FromObject(If(IsDBNull(v), Nothing, v)))
                            If TypeOf v Is Date Then wt.Cell(r, k + 1).Style.DateFormat.Format = If(CDate(v).TimeOfDay = TimeSpan.Zero, "dd.mm.yyyy", "dd.mm.yyyy hh:mm")
                        Next
                        r += 1
                    Next
                    For k As Integer = 0 To kol.Count - 1
                        If fo IsNot Nothing AndAlso fo.ExcelUseConstantColumnWidth Then
                            ' Twips to Excel character widths (about 105 twips each).
                            wt.Column(k + 1).Width = Math.Max(1, fo.ExcelConstantColumnWidth / 105.0)
                        Else
                            Dim sir As Integer = kol(k).ColumnName.Length
                            For Each dr As DataRowView In dv
                                sir = Math.Max(sir, VoTekst(dr(k)).Length)
                            Next
                            wt.Column(k + 1).Width = Math.Min(MaxSirKolona, sir) + 2
                        End If
                    Next
                Next
                Using fs As New FileStream(ime, FileMode.Create)
                    wb.SaveAs(fs)
                End Using
            End Using
        End Sub

        ' Sheet names: at most 31 characters, none of : \ / ? * [ ], unique in the workbook.
        Private Shared Function ImeList(ByVal wb As XLWorkbook, ByVal ime As String) As String
            For Each c As Char In ":\/?*[]"
                ime = ime.Replace(c, "_"c)
            Next
            If ime.Trim = "" Then ime = "Sheet"
            If ime.Length > 31 Then ime = ime.Substring(0, 31)
            Dim osn As String = ime
            Dim n As Integer = 1
            Do While wb.Worksheets.Contains(ime)
                n += 1
                ime = Left(osn, 31 - n.ToString.Length - 1) & "_" & n.ToString
            Loop
            Return ime
        End Function

    End Class

    ''' <summary>
    ''' Gives PDFsharp one monospaced TrueType file for every face it asks for: Courier New on
    ''' Windows, else DejaVu Sans Mono, Liberation Mono or the first *Mono*.ttf under /usr/share/fonts.
    ''' </summary>
    Friend NotInheritable Class MonoFontResolver
        Implements IFontResolver

        Friend Const Familija As String = "ReportMono"

        Private Shared ReadOnly Kandidati As String() = {
            Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Fonts), "cour.ttf"),
            "/usr/share/fonts/truetype/dejavu/DejaVuSansMono.ttf",
            "/usr/share/fonts/truetype/liberation/LiberationMono-Regular.ttf",
            "/usr/share/fonts/truetype/liberation2/LiberationMono-Regular.ttf"}

        Public Function ResolveTypeface(ByVal familyName As String, ByVal bold As Boolean, ByVal italic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
            Return New FontResolverInfo(Familija)
        End Function

        Public Function GetFont(ByVal faceName As String) As Byte() Implements IFontResolver.GetFont
            For Each k As String In Kandidati
                If k <> "" AndAlso File.Exists(k) Then Return File.ReadAllBytes(k)
            Next
            If Directory.Exists("/usr/share/fonts") Then
                For Each k As String In Directory.GetFiles("/usr/share/fonts", "*Mono*.ttf", SearchOption.AllDirectories)
                    Return File.ReadAllBytes(k)
                Next
            End If
            Throw New FileNotFoundException("No monospaced TrueType font found for the PDF export.")
        End Function
    End Class

End Namespace
