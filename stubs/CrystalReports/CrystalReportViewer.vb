' Stand-in for CrystalDecisions.Windows.Forms.CrystalReportViewer, the Crystal Reports WinForms
' viewer. It shows the ReportDocument's name, title and parameters above a grid with the rows of
' its tables; each table of the report's DataSet is one page. Toolbar buttons print the report and
' export it to a PDF or Excel file, as the viewer's own toolbar does.

Namespace Global.CrystalDecisions.Windows.Forms

    Public Class CrystalReportViewer
        Inherits UserControl

        Private ReadOnly pnlAlatki As New Panel
        Private WithEvents btnPecati As New Button
        Private WithEvents btnIzvezi As New Button
        Private ReadOnly lblStrana As New Label
        Private ReadOnly lblZaglavie As New Label
        Private WithEvents dgRedovi As New DataGridView
        Private bIzvor As Object
        Private bStrana As Integer = 1

        Public Sub New()
            With pnlAlatki
                .Dock = DockStyle.Top
                .Height = 28
            End With
            With btnPecati
                .Text = "Print"
                .Location = New Point(4, 2)
                .Size = New Size(75, 23)
            End With
            With btnIzvezi
                .Text = "Export"
                .Location = New Point(84, 2)
                .Size = New Size(75, 23)
            End With
            With lblStrana
                .AutoSize = True
                .Location = New Point(170, 6)
            End With
            pnlAlatki.Controls.Add(btnPecati)
            pnlAlatki.Controls.Add(btnIzvezi)
            pnlAlatki.Controls.Add(lblStrana)
            With lblZaglavie
                .Dock = DockStyle.Top
                .AutoSize = True
                .Padding = New Padding(4)
                .BackColor = Color.White
            End With
            With dgRedovi
                .Dock = DockStyle.Fill
                .ReadOnly = True
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .RowHeadersVisible = False
                .BackgroundColor = Color.White
                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
            End With
            ' Fill first, then the docked tops: the last added docks first.
            Controls.Add(dgRedovi)
            Controls.Add(lblZaglavie)
            Controls.Add(pnlAlatki)
        End Sub

        ''' <summary>
        ''' Only stored in this stub: there is no group tree, while the real viewer shows or hides
        ''' its group tree panel with this setting.
        ''' </summary>
        Public Property DisplayGroupTree As Boolean

        ''' <summary>Kept only: the grid scrolls its rows itself, and scrolling the viewer would
        ''' move the toolbar and the header out of sight.</summary>
        Public Shadows Property AutoScroll As Boolean

        Public Property ShowPrintButton As Boolean
            Get
                Return btnPecati.Visible
            End Get
            Set(ByVal value As Boolean)
                btnPecati.Visible = value
            End Set
        End Property

        ''' <summary>A ReportDocument, or the path of a report file.</summary>
        Public Property ReportSource As Object
            Get
                Return bIzvor
            End Get
            Set(ByVal value As Object)
                If TypeOf value Is String Then
                    Dim rd As New CrystalDecisions.CrystalReports.Engine.ReportDocument
                    rd.Load(CStr(value))
                    value = rd
                End If
                bIzvor = value
                bStrana = 1
                Prikazi()
            End Set
        End Property

        Private ReadOnly Property Izvestaj As CrystalDecisions.CrystalReports.Engine.ReportDocument
            Get
                Return TryCast(bIzvor, CrystalDecisions.CrystalReports.Engine.ReportDocument)
            End Get
        End Property

        Private Function BrStrani() As Integer
            If Izvestaj Is Nothing Then Return 1
            Return Math.Max(1, CrystalDecisions.CrystalReports.Engine.ReportOutput.BrTabeli(Izvestaj))
        End Function

        ''' <summary>1 = page width, 2 = whole page, other values are percent (25 to 400).</summary>
        Public Sub Zoom(ByVal ZoomLevel As Integer)
            ' The real viewer scales the rendered page. Here only the grid's font is scaled, and
            ' any value of 2 or less gives 100 percent, with the columns filling the width when
            ' there are fewer than eight.
            Dim proc As Integer = If(ZoomLevel <= 2, 100, Math.Max(25, Math.Min(400, ZoomLevel)))
            dgRedovi.Font = New Font(Font.FontFamily, Font.Size * proc / 100.0F)
            dgRedovi.AutoSizeColumnsMode = If(ZoomLevel <= 2 AndAlso dgRedovi.ColumnCount < 8, DataGridViewAutoSizeColumnsMode.Fill, DataGridViewAutoSizeColumnsMode.AllCells)
        End Sub

        Public Sub ShowNthPage(ByVal PageNumber As Integer)
            bStrana = Math.Max(1, Math.Min(BrStrani(), PageNumber))
            Prikazi()
        End Sub

        Public Sub ShowFirstPage()
            ShowNthPage(1)
        End Sub

        Public Sub ShowLastPage()
            ShowNthPage(BrStrani())
        End Sub

        Public Function GetCurrentPageNumber() As Integer
            Return bStrana
        End Function

        Private Sub Prikazi()
            Dim rep As CrystalDecisions.CrystalReports.Engine.ReportDocument = Izvestaj
            If rep Is Nothing Then
                lblZaglavie.Text = ""
                dgRedovi.DataSource = Nothing
                lblStrana.Text = ""
                Return
            End If
            lblZaglavie.Text = String.Join(vbCrLf, CrystalDecisions.CrystalReports.Engine.ReportOutput.Zaglavie(rep))
            If CrystalDecisions.CrystalReports.Engine.ReportOutput.BrTabeli(rep) = 0 Then
                dgRedovi.DataSource = Nothing
                lblStrana.Text = ""
            Else
                Dim dv As DataView = CrystalDecisions.CrystalReports.Engine.ReportOutput.Redovi(rep, bStrana - 1)
                dgRedovi.DataSource = dv
                lblStrana.Text = bStrana.ToString & " / " & BrStrani().ToString & "   " & dv.Table.TableName & " (" & dv.Count.ToString & ")"
            End If
        End Sub

        Private Sub btnPecati_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPecati.Click
            If Izvestaj Is Nothing Then Return
            Try
                ' Prints one copy of all pages at once, with none of the print dialog that the
                ' real viewer's Print button opens first.
                Izvestaj.PrintToPrinter(1, True, 0, 0)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Print")
            End Try
        End Sub

        Private Sub btnIzvezi_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnIzvezi.Click
            If Izvestaj Is Nothing Then Return
            Using sfd As New SaveFileDialog
                ' Only PDF and Excel are offered, while the real viewer's export lists more
                ' formats, such as Word and rich text.
                sfd.Filter = "PDF (*.pdf)|*.pdf|Microsoft Excel (*.xls)|*.xls"
                sfd.FileName = Izvestaj.Ime
                If sfd.ShowDialog(Me) <> DialogResult.OK Then Return
                Dim opc As CrystalDecisions.Shared.ExportOptions = Izvestaj.ExportOptions
                opc.ExportDestinationType = CrystalDecisions.Shared.ExportDestinationType.DiskFile
                opc.DestinationOptions = New CrystalDecisions.Shared.DiskFileDestinationOptions With {.DiskFileName = sfd.FileName}
                Dim ext As String = Path.GetExtension(sfd.FileName).ToLowerInvariant
                opc.ExportFormatType = If(ext = ".xls" OrElse ext = ".xlsx", CrystalDecisions.Shared.ExportFormatType.Excel, CrystalDecisions.Shared.ExportFormatType.PortableDocFormat)
                Try
                    Izvestaj.Export()
                Catch ex As Exception
                    MessageBox.Show(ex.Message, "Export")
                End Try
            End Using
        End Sub

        ' Picture and other cells the grid cannot show stay empty instead of raising a dialog.
        Private Sub dgRedovi_DataError(ByVal sender As Object, ByVal e As DataGridViewDataErrorEventArgs) Handles dgRedovi.DataError
            e.ThrowException = False
        End Sub
    End Class

End Namespace
