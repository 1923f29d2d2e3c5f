' Shows a stored-procedure result as a report grid with print, preview and Excel export, and
' builds its summary rows in memory. A caller constructs the form with the procedure name, calls
' PostTekRep to fill or supply dsTek, then calls one of the Startuvaj overloads, which runs
' GridSredi. GridSredi loads the layout parameters for the procedure and can pivot the rows into a
' cross-tab with CrTabRazvij. IzvrsiPresmetki then adds a seed row, running totals, counters,
' group subtotals and a closing total row, and the result is bound to dgIzv. The table finally
' shown is kept in TabelaZaLW, and the print and Excel paths each rebuild a typed copy of it from
' the column list in bDataGridIfc. Selection, function-key, confirmation and document actions go
' to Overridable hooks that do little or nothing here, so derived forms supply that behaviour.
Imports System.Drawing.Printing


Public Class IzvPreglOpstBrz

    ''' <summary>
    ''' Recreated on every GridSredi call. Its KoloniZaLW column list is what print and Excel export
    ''' walk, so those buttons only have columns to work with after Startuvaj has run.
    ''' </summary>
    Private bDataGridIfc As DataGridIfc

    Public sKomentar As String            ' Za vreme na startuvanje mora se preneso
    Public sAvtor As String               ' Za vreme na startuvanje mora se preneso
    ''' <summary>
    ''' Name of the stored procedure. It is also the name of the dsTek table that receives the
    ''' results and the base of the layout-parameter name. When it is empty, the SqlCommand overload
    ''' of PostTekRep fetches nothing.
    ''' </summary>
    Protected sImeStProc As String

    ''' <summary>
    ''' Set through ZatvGridKogaIzbraNesto. When True, the form closes as soon as a row selection
    ''' has been handled.
    ''' </summary>
    Private bZatvGridKogaIzbraNesto As Boolean = False

    Private macTekstPosle() As String
    ''' <summary>
    ''' Filled by NajdiGridParam and passed on unchanged to the Excel generator.
    ''' </summary>
    Private bSlikiParam As DataGridIfc.SlikiParametri
    ''' <summary>
    ''' Used only by the SqlCommand overload of PostTekRep to fill dsTek.
    ''' </summary>
    Protected iAdapt As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter
    Public dsTek As DataSet = New DataSet
    ''' <summary>
    ''' Assignment copies only the reference, so this is the same DataSet as dsTek. Tables added to
    ''' dsTek later (CTab, Podredena, Grupirana) therefore appear here too.
    ''' </summary>
    Public dsTekOrig As DataSet

    ''' <summary>
    ''' The table the grid is finally bound to: raw, sorted, grouped or cross-tab. Print and Excel
    ''' export read their rows from it.
    ''' </summary>
    Private TabelaZaLW As DataTable = New DataTable
    ''' <summary>
    ''' Report title, set by the parameterised constructors and used as the heading in print and in
    ''' Excel.
    ''' </summary>
    Private NslRepLW As String

    ''' <summary>
    ''' Extra font points read from the layout parameters. Print fonts use 8 plus this value, so a
    ''' value of 2 gives 10-point rows and an 11-point bold title.
    ''' </summary>
    Private ZgolFontTocki As Integer = 0

    Private bExcelParam As OfficeExcel.ExcelGenerator.ExcelParamStru

    Private bXMLParam As FormatIzv.XMLParamStru

    Private bSpecKolonaCR As DataGridIfc.SpecKolonaCTAB
    Private bSpecKolonaImeCR As String

    Private bacOpcKoloni() As String = Nothing
    Private bacNevidliviKoloni() As String = Nothing

    ''' <summary>
    ''' Becomes True on the first tick of bTimer, 300 ms after Startuvaj. Until then, resize ticks
    ''' skip the refresh.
    ''' </summary>
    Private bStabiliziran As Boolean = False

    ''' <summary>
    ''' Debounce timer for grid resizes: each Resize event re-arms it, and its 50 ms tick does a
    ''' single refresh.
    ''' </summary>
    Private WithEvents bTimerResize As System.Windows.Forms.Timer
    Private WithEvents bTimer As System.Windows.Forms.Timer

    ''' <summary>
    ''' Current working table. GridSredi and IzvrsiPresmetki repoint it to the cross-tab, sorted or
    ''' grouped table as each one is built.
    ''' </summary>
    Protected WithEvents gTabelata As System.Data.DataTable

#Region " Constructors "

    ''' <summary>
    ''' Callback that Startuvaj runs on the raw procedure table before any layout or summary work,
    ''' so it may remove or change rows.
    ''' </summary>
    Public Delegate Sub FilterTabela(ByVal Tabela As DataTable)

    Public Delegate Sub DraftPecati(ByVal VoIzv As IzvPreglOpst, ByVal dsTekoven As DataSet)

    ''' <summary>
    ''' Only initialises the designer controls. NacrtajEkran is not run, so the button layout and
    ''' title label keep their designer values.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Me.InitializeComponent()

    End Sub

    Public Sub New(ByVal ImeNaStoredProc As String, ByVal ReportNaslov As String, ByVal Komentar As String, ByVal Avtor As String, ByVal Sirina As Integer)
        MyBase.New()

        Me.CistoNov(ImeNaStoredProc, ReportNaslov, Komentar, Avtor, Sirina)

    End Sub

    ''' <summary>
    ''' Same as the five-argument constructor, with a form width of 600.
    ''' </summary>
    Public Sub New(ByVal ImeNaStoredProc As String, ByVal ReportNaslov As String, ByVal Komentar As String, ByVal Avtor As String)

        MyBase.New()

        Me.CistoNov(ImeNaStoredProc, ReportNaslov, Komentar, Avtor, 600)

    End Sub

    ''' <summary>
    ''' The names are stored before InitializeComponent and NacrtajEkran run. NacrtajEkran puts
    ''' sKomentar into the title label and calls ImaBtnPreglDok, which reads sImeStProc.
    ''' </summary>
    Private Sub CistoNov(ByVal ImeNaStoredProc As String, ByVal ReportNaslov As String, ByVal Komentar As String, ByVal Avtor As String, ByVal wSirina As Integer)

        Me.sImeStProc = ImeNaStoredProc
        Me.NslRepLW = ReportNaslov

        Me.sKomentar = Komentar
        Me.sAvtor = Avtor

        Me.InitializeComponent()

        Me.NacrtajEkran(wSirina)

    End Sub

    Private Sub NacrtajEkran(ByVal wSirina As Integer)

        Dim wVisinaElem As Integer = 25

        ' Forms wider than 900 start at the left screen edge; narrower ones are shifted 100 pixels
        ' to the right.
        If wSirina > 900 Then
            Me.Location = New System.Drawing.Point(0, 0)
        Else
            Me.Location = New System.Drawing.Point(100, 0)
        End If
        Me.Size = New System.Drawing.Size(wSirina, 500)

        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual

        Dim wVisinaPanel As Integer = 40
        Me.dgIzv.Location = New System.Drawing.Point(0, wVisinaPanel)
        Me.dgIzv.Dock = DockStyle.Fill

        Dim wDolziElemZaPayment As Integer = 55

        ' Buttons are laid out left to right from wPosX. It reserves room for seven 55-pixel slots
        ' from the right edge and is capped at 600: a 600-wide form gives 600 - 385 = 215, and a
        ' 1200-wide form gives 815, which is capped to 600.
        Dim wPosX As Integer = Me.Width - wDolziElemZaPayment * 7
        If wPosX > 600 Then
            wPosX = 600
        End If

        ' The title label fills the space left of the first button. Its width is wShirPanel minus
        ' its 10-pixel left offset and a 2-pixel gap, so at width 600 it is 203 pixels.
        Dim wShirPanel As Integer = wPosX
        ' The document button takes the first slot only when ImaBtnPreglDok allows it. Otherwise
        ' it is hidden and the next button starts at the original wPosX.
        If Me.ImaBtnPreglDok() Then
            With Me.btnPreglDok
                .Location = New System.Drawing.Point(wPosX, 0)
                .Size = New System.Drawing.Size(wDolziElemZaPayment, wVisinaElem)
                .Text = resTek.GetStrRob("po-artikli")
                .ImageAlign = System.Drawing.ContentAlignment.BottomLeft
                .FlatStyle = FlatStyle.Popup
                .BackColor = System.Drawing.Color.FromArgb(CType(204, Byte), CType(232, Byte), CType(214, Byte))
                wPosX = wPosX + wDolziElemZaPayment
            End With
        Else
            Me.btnPreglDok.Visible = False
        End If

        With Me.btnIzlez
            .Location = New System.Drawing.Point(wPosX, 0)
            ' The exit button is 10 pixels wider than the others, so wPosX advances by 65 here
            ' instead of 55.
            .Size = New System.Drawing.Size(wDolziElemZaPayment + 10, wVisinaElem)
            .Text = resTek.GetStrRob("prodolzi")
            .ImageAlign = System.Drawing.ContentAlignment.BottomLeft
            .FlatStyle = FlatStyle.Popup
            .BackColor = System.Drawing.Color.FromArgb(CType(204, Byte), CType(232, Byte), CType(214, Byte))
            wPosX = wPosX + (wDolziElemZaPayment + 10)
        End With

        With Me.btnPecati
            .Location = New System.Drawing.Point(wPosX, 0)
            .Size = New System.Drawing.Size(wDolziElemZaPayment, wVisinaElem)
            .Text = resTek.GetStrRob("p-pecati")
            .ImageAlign = System.Drawing.ContentAlignment.BottomLeft
            .FlatStyle = FlatStyle.Popup
            .BackColor = System.Drawing.Color.FromArgb(CType(247, Byte), CType(214, Byte), CType(214, Byte))
            wPosX = wPosX + wDolziElemZaPayment
        End With

        With Me.btnPreview
            .Location = New System.Drawing.Point(wPosX, 0)
            .Size = New System.Drawing.Size(wDolziElemZaPayment, wVisinaElem)
            .Font = New System.Drawing.Font(TekProm.fontTekNum, 10)
            .Text = "Preview"
            .FlatStyle = FlatStyle.Popup
            .BackColor = System.Drawing.Color.FromArgb(CType(214, Byte), CType(214, Byte), CType(231, Byte))
            wPosX = wPosX + wDolziElemZaPayment
        End With

        With Me.btnExcel
            .Location = New System.Drawing.Point(wPosX, 0)
            .Size = New System.Drawing.Size(wDolziElemZaPayment, wVisinaElem)
            .Text = "Excel"
            .Font = New System.Drawing.Font(TekProm.fontTekNum, 10)
            .FlatStyle = FlatStyle.Popup
            .BackColor = System.Drawing.Color.FromArgb(CType(204, Byte), CType(232, Byte), CType(214, Byte))
        End With

        Me.lblNaslovGrid1.Location = New System.Drawing.Point(10, 2)
        Me.lblNaslovGrid1.Size = New System.Drawing.Size(wShirPanel - 2 - 10, 29)
        Me.lblNaslovGrid1.Text = Me.sKomentar
        Me.lblNaslovGrid1.Font = New System.Drawing.Font(TekProm.fontTek, 12, Drawing.FontStyle.Bold)

        Me.pnlGore.Height = wVisinaPanel

        Me.pnlGore.Dock = DockStyle.Top

    End Sub

    ''' <summary>
    ''' Fills dsTek from the command into a table named after the stored procedure, then adds the
    ''' grid and top panel. It must run before Startuvaj, which reads that table. With an empty
    ''' procedure name nothing is fetched, but the controls are still added.
    ''' </summary>
    Public Sub PostTekRep(ByVal KomandaSql As SqlClient.SqlCommand)

        If Me.sImeStProc <> "" Then
            Me.iAdapt.SelectCommand = KomandaSql
            Me.iAdapt.Fill(Me.dsTek, Me.sImeStProc)
        End If

        Me.dsTekOrig = Me.dsTek

        ' Keep this order. WinForms docks the later control in the collection first, so pnlGore
        ' takes the top strip and dgIzv fills what remains.
        Me.Controls.AddRange(New System.Windows.Forms.Control() {dgIzv, pnlGore})
        Me.dgIzv.PerformLayout()

        Me.pnlGore.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnPreglDok, Me.btnIzlez, Me.btnPecati, Me.btnExcel, Me.btnPreview, Me.lblNaslovGrid1})
        Me.dgIzv.CaptionVisible = False
        Me.ActiveControl = Me.dgIzv

    End Sub

    ''' <summary>
    ''' Takes a ready DataSet instead of running a query. The caller must supply a table named
    ''' sImeStProc for Startuvaj to find. In this path the document button is never added to the
    ''' panel.
    ''' </summary>
    Public Sub PostTekRep(ByVal dsSpremen As DataSet)

        Me.dsTek = dsSpremen
        Me.dsTekOrig = Me.dsTek

        Me.Controls.AddRange(New System.Windows.Forms.Control() {dgIzv, pnlGore})
        Me.dgIzv.PerformLayout()

        Me.pnlGore.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnIzlez, Me.btnPecati, Me.btnExcel, Me.btnPreview, Me.lblNaslovGrid1})
        Me.dgIzv.CaptionVisible = False
        Me.ActiveControl = Me.dgIzv

    End Sub

    Public Sub Startuvaj(ByVal FiltTab As FilterTabela)
        Me.Startuvaj(Nothing, "", FiltTab, Nothing)
    End Sub

    Public Sub Startuvaj()
        ' Clears the report-title text box on oForm before the default start.
        If oForm.txtNaslovIzv.Text.Trim <> "" Then
            oForm.txtNaslovIzv.Text = ""
        End If
        Me.Startuvaj(Nothing, "", Nothing, Nothing)
    End Sub

    Public Sub Startuvaj(ByVal SufiksXml As String)
        Me.Startuvaj(Nothing, SufiksXml, Nothing, Nothing)
    End Sub

    Public Sub Startuvaj(ByVal acSpremniVrednosti() As Object)
        Me.Startuvaj(acSpremniVrednosti, "", Nothing, Nothing)
    End Sub

    Public Sub Startuvaj(ByVal acSpremniVrednosti() As Object, ByVal SufiksXml As String)
        Me.Startuvaj(acSpremniVrednosti, SufiksXml, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Runs the optional filter on the raw table, then builds the grid with GridSredi. An
    ''' ArithmeticException on the first build triggers one more identical attempt. Any other
    ''' failure, or a second failure, is only shown in a message box, and a False result asks the
    ''' user to try the preview instead. The timers are created in every case.
    ''' </summary>
    Public Sub Startuvaj(ByVal acSpremniVrednosti() As Object, ByVal SufiksXml As String, ByVal FiltTab As FilterTabela, ByVal dsPoinakovOpc As DataSet)
        ' Parametrite 'acSpremniVrednosti' se zemeni od kontrolite od nekoja forma, i treba da se dodadat kako prv red vo tabelata

        If Not FiltTab Is Nothing Then
            ' gTabelata is set here so that the filter sees the same table that GridSredi reads
            ' next.
            Me.gTabelata = Me.dsTek.Tables(Me.sImeStProc)
            FiltTab.Invoke(Me.gTabelata)
        End If

        Try
            If Not Me.GridSredi(Me.dsTek, Me.dgIzv, Me.sImeStProc, acSpremniVrednosti, SufiksXml, FiltTab, True, Nothing) Then
                Msg.Kazi("probaj-preview")
            End If
        Catch ex As ArithmeticException
            Try
                If Not Me.GridSredi(Me.dsTek, Me.dgIzv, Me.sImeStProc, acSpremniVrednosti, SufiksXml, FiltTab, True, Nothing) Then
                    Msg.Kazi("probaj-preview")
                End If
            Catch ex2 As Exception
                MsgBox(ex2.Message)
            End Try
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        ' bTimer fires once after 300 ms and marks the form as settled. The resize timer starts
        ' disabled and is armed only by grid Resize events.
        Me.bTimer = New Timer
        Me.bTimer.Interval = 300
        Me.bTimer.Enabled = True

        Me.bTimerResize = New Timer
        Me.bTimerResize.Interval = 50
        Me.bTimerResize.Enabled = False
    End Sub

#End Region ' Constructors

#Region " book methods "

#Region " Events Gui "

    Private Sub Me_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Lets the form see key presses before the grid does, so Escape, F3 and F8 work while the
        ' grid has focus.
        Me.KeyPreview = True
    End Sub

    Private Sub Me_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp

        Dim ex As Exception

        Try
            If e.KeyCode = Keys.Escape Then
                e.Handled = True
                Me.CistIzlez()
            ElseIf e.KeyCode = Keys.F8 OrElse e.KeyCode = Keys.F3 Then
                Me.SprovediPotvrda()
                Me.Refreshiraj()
                Me.dgIzv.Invalidate()
                Application.DoEvents()
            End If
        Catch ex
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
        End Try
    End Sub


    Private Sub btnIzlez_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnIzlez.Click
        Me.CistIzlez()
    End Sub

    Private Sub CistIzlez()
        Me.Close()
    End Sub

    Private Sub btnPecati_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPecati.Click
        Try
            Me.CistoPecatiOdGrid(DaNe.Da)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        Me.Refreshiraj()
        Me.dgIzv.Invalidate()
        Application.DoEvents()
    End Sub

    Private Sub btnPreview_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPreview.Click
        Try
            Me.CistoPecatiOdGrid(DaNe.Ne)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        Me.Refreshiraj()
        Me.dgIzv.Invalidate()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Builds a ListView from TabelaZaLW, limited to the columns registered in KoloniZaLW, and
    ''' hands it to ListViewPrint. Pecati = Da prints at once. Ne first shows the page-setup dialog
    ''' and opens the preview only if that returns True.
    ''' </summary>
    Private Sub CistoPecatiOdGrid(ByVal Pecati As DaNe)

        Dim wPrefrliTabela As Boolean = True

        'Fontovite za redovite
        Const DefaultFontSize As Integer = 8
        Dim acRedFont() As Drawing.Font

        'Brojki za ciklusot (For...)
        Dim dcTekKoloni As DataColumn
        Dim dcTekKoloni2 As DataColumn
        Dim drTekRed As DataRow
        Dim iBrojKoloni As Integer
        Dim iBrojRedici As Integer
        Dim iTekRedica As Integer
        Dim iTekKoloni As Integer
        Dim iZgolFontTocki As Integer

        'Listview
        Dim lvTekListView As System.Windows.Forms.ListView = New System.Windows.Forms.ListView
        Dim tabNovaZaPrinter As DataTable
        Dim drNovRedZaPrinter As DataRow


        'Za Listview printing
        Dim lvpPrintProgram As ListViewPrint

        Dim type As Type = GetType(System.String)
        tabNovaZaPrinter = New DataTable("Petko")

        Dim iBrojKoloniSoWhere As Integer = Me.TabelaZaLW.Columns.Count

        With Me.bDataGridIfc

            Dim iBrojRedi As Integer

            iBrojKoloni = 0

            ' Generiraj ja tabelata za pecatenje i dodadi gi naslovite na kolonite vo LW
            For iBrojKoloni = 0 To UBound(.KoloniZaLW)
                ' Print width is 70% of the matching grid column's current width, read one style
                ' position ahead: KoloniZaLW entry i uses grid style i + 1. A 100-pixel grid
                ' column prints 70 wide.
                .KoloniZaLW(iBrojKoloni).Sirina = Konv.ObjVoInt(Me.dgIzv.TableStyles(0).GridColumnStyles(iBrojKoloni + 1).Width * 0.7)
                ' A KoloniZaLW entry with no same-named column in TabelaZaLW (compared ignoring
                ' case) gets no printable column and no header.
                For iTekKoloni = 0 To iBrojKoloniSoWhere - 1
                    dcTekKoloni = Me.TabelaZaLW.Columns(iTekKoloni)
                    If .KoloniZaLW(iBrojKoloni).KolonaID.ToLower = dcTekKoloni.ColumnName.ToLower Then

                        ' Type codes: N becomes Decimal, D and DT become DateTime, and anything
                        ' else becomes String. This type drives the text formatting further down.
                        If .KoloniZaLW(iBrojKoloni).TipNaKolona = "N" Then
                            type = GetType(System.Decimal)
                        ElseIf .KoloniZaLW(iBrojKoloni).TipNaKolona = "D" Then
                            type = GetType(System.DateTime)
                        ElseIf .KoloniZaLW(iBrojKoloni).TipNaKolona = "DT" Then
                            type = GetType(System.DateTime)
                        Else : type = GetType(System.String)
                        End If
                        Dim dcColTlp As DataColumn = tabNovaZaPrinter.Columns.Add(dcTekKoloni.ColumnName, type)

                        Dim chTekHead As ColumnHeader = New ColumnHeader
                        chTekHead.Text = .KoloniZaLW(iBrojKoloni).ImeKolona
                        chTekHead.Width = .KoloniZaLW(iBrojKoloni).Sirina
                        If .KoloniZaLW(iBrojKoloni).Align = HorizontalAlignment.Right Then
                            chTekHead.TextAlign = HorizontalAlignment.Right
                        End If
                        lvTekListView.Columns.Add(chTekHead)

                        Exit For
                    End If
                Next
            Next

            iBrojRedi = Me.TabelaZaLW.Rows.Count
            For iTekRedica = 0 To iBrojRedi - 1
                ' Za sekoj red go zemi soodvetniot i prefrli go ovde

                drTekRed = Me.TabelaZaLW.Rows(iTekRedica)

                drNovRedZaPrinter = tabNovaZaPrinter.NewRow

                ' Copies only the columns present in both tables, matched ignoring case. Helper
                ' columns of TabelaZaLW that are not registered are dropped.
                For Each dcTekKoloni In Me.TabelaZaLW.Columns
                    For Each dcTekKoloni2 In tabNovaZaPrinter.Columns
                        If dcTekKoloni2.ColumnName.ToLower = dcTekKoloni.ColumnName.ToLower Then
                            drNovRedZaPrinter(dcTekKoloni.ColumnName) = drTekRed(dcTekKoloni.ColumnName)
                        End If
                    Next
                Next
                tabNovaZaPrinter.Rows.Add(drNovRedZaPrinter)
            Next
        End With

        ' Stavi gi fontovite na sekoja kolona
        iBrojKoloni = tabNovaZaPrinter.Columns.Count
        iZgolFontTocki = Me.ZgolFontTocki
        ReDim acRedFont(iBrojKoloni)
        ' Each column's font is taken from the KoloniZaLW entry at the same position as the
        ' printable column, at 8 points plus ZgolFontTocki.
        For iTekKoloni = 0 To iBrojKoloni - 1
            acRedFont(iTekKoloni) = New Drawing.Font(Me.bDataGridIfc.KoloniZaLW(iTekKoloni).ImeFont, DefaultFontSize + iZgolFontTocki)
        Next

        ' A bazirano na LW tabelata, dodaj gi redovite
        Dim acListViewItemText(iBrojKoloni) As String
        Dim iKonvKoloni As String


        iBrojRedici = tabNovaZaPrinter.Rows.Count
        For iTekRedica = 0 To iBrojRedici - 1
            drTekRed = tabNovaZaPrinter.Rows(iTekRedica)
            For iTekKoloni = 0 To iBrojKoloni - 1
                iKonvKoloni = tabNovaZaPrinter.Columns(iTekKoloni).DataType.FullName.ToString
                type = tabNovaZaPrinter.Columns(iTekKoloni).DataType

                ' DBNull prints as empty text. Decimals use the column's FormatStr, or else two
                ' decimals with no grouping (1234.5 becomes 1234.50). Dates print as
                ' day.month.year, and all other values use ToString.
                If drTekRed(iTekKoloni) Is DBNull.Value Then
                    acListViewItemText(iTekKoloni) = ""

                ElseIf type Is GetType(System.Decimal) Then
                    If Me.bDataGridIfc.KoloniZaLW(iTekKoloni).FormatStr <> "" Then
                        acListViewItemText(iTekKoloni) = Format(Konv.ObjVoDec(drTekRed(iTekKoloni)), Me.bDataGridIfc.KoloniZaLW(iTekKoloni).FormatStr)
                    Else
                        acListViewItemText(iTekKoloni) = Format(Konv.ObjVoDec(drTekRed(iTekKoloni)), "############0.00")
                    End If
                ElseIf type Is GetType(System.DateTime) Then
                    If IsDate(drTekRed(iTekKoloni)) = True Then
                        acListViewItemText(iTekKoloni) = Format(Konv.ObjVoDate(drTekRed(iTekKoloni)), "dd.MM.yyyy")
                    End If
                Else
                    acListViewItemText(iTekKoloni) = drTekRed(iTekKoloni).ToString
                End If
            Next
            Dim lvTekItem As New ListViewItem(acListViewItemText)
            lvTekListView.Items.Add(lvTekItem)
            ' Applies the per-column font to each cell of the item just added.
            For iTekKoloni = 0 To iBrojKoloni - 1
                lvTekItem.SubItems(iTekKoloni).Font = acRedFont(iTekKoloni)
            Next
        Next

        lvpPrintProgram = New ListViewPrint(lvTekListView)

        lvpPrintProgram.TitleFont = New Drawing.Font(TekProm.fontTek, DefaultFontSize + iZgolFontTocki + 1, Drawing.FontStyle.Bold)
        lvpPrintProgram.NslKoloniFont = New Drawing.Font(TekProm.fontTek, DefaultFontSize + iZgolFontTocki)
        lvpPrintProgram.OpisFont = New Drawing.Font(TekProm.fontTek, DefaultFontSize + iZgolFontTocki)
        lvpPrintProgram.GridFont = New Drawing.Font(TekProm.fontTek, DefaultFontSize + iZgolFontTocki)
        ' The printed header line joins the ImePret, AdresaPret and MestoPret values from TekParam
        ' with commas.
        lvpPrintProgram.ImePret = TekParam.ImePret.Trim & ", " & TekParam.AdresaPret.Trim & ", " & TekParam.MestoPret
        lvpPrintProgram.ReportTitle = Me.NslRepLW
        lvpPrintProgram.ReportOpis = Me.lblNaslovGrid1.Text.Trim
        lvpPrintProgram.ReportOpisD = ""
        If Pecati = DaNe.Ne Then
            Dim PageSetupInfo As Boolean = lvpPrintProgram.PageSetUp
            Dim PrintProp As Boolean = PageSetupInfo
            If PrintProp = True Then
                lvpPrintProgram.PrintPreview()
            End If
        Else
            lvpPrintProgram.PrintGrid()
        End If

    End Sub

    ''' <summary>
    ''' Grid navigation is switched off during the export and back on afterwards even if the export
    ''' throws, because the Try only shows the error. The grid is then marked unstable, repainted
    ''' and refocused.
    ''' </summary>
    Private Sub btnExcel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExcel.Click

        Me.dgIzv.DozvoliNavigacija = False

        Try
            Me.CistoExportExcelOdGrid()

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        Me.dgIzv.DozvoliNavigacija = True

        Me.PocetnoRefreshiraj()

        Me.ForsPaint(True)
        Me.BringToFront()
        Me.dgIzv.Focus()

    End Sub

    ''' <summary>
    ''' Uses the same column selection and row copy as the print path, and adds Excel metadata to
    ''' each column's ExtendedProperties. 'boja' holds the colour value from MapBackColorExcel, or 0
    ''' when Boja is blank, and 'formatstr' holds the format string. Nothing is generated when
    ''' TabelaZaLW has no rows.
    ''' </summary>
    Private Sub CistoExportExcelOdGrid()

        'Kolona od grid-ot (.Tables(0))
        Dim drTekRed As DataRow
        Dim dcTekKoloni, dcTekKoloni2 As DataColumn

        Dim iCols As Integer
        Dim iRows As Integer
        Dim i As Integer

        Dim tabNovaZaPrinter As DataTable

        Dim cIliceZaRedovi As String
        Dim bImaProblemSaRegistriDefiner As Boolean

        Dim wIntBoi As Integer

        Dim type As Type = GetType(System.String)
        Dim wSiriniKoloni As ArrayList

        wSiriniKoloni = New ArrayList

        tabNovaZaPrinter = New DataTable("Petko")

        Dim iBrojKoloniSoWhere As Integer = Me.TabelaZaLW.Columns.Count

        bImaProblemSaRegistriDefiner = False
        With Me.bDataGridIfc

            Dim iBrojRedi As Integer

            iCols = 0

            ' Generiraj ja tabelata za Excel i postavi gi kolonite
            For i = 0 To UBound(.KoloniZaLW)
                For iCols = 0 To iBrojKoloniSoWhere - 1
                    dcTekKoloni = Me.TabelaZaLW.Columns(iCols)
                    If .KoloniZaLW(i).KolonaID.ToLower = dcTekKoloni.ColumnName.ToLower Then

                        If .KoloniZaLW(i).TipNaKolona = "N" Then
                            type = GetType(System.Decimal)
                        ElseIf .KoloniZaLW(i).TipNaKolona = "D" Then
                            type = GetType(System.DateTime)
                        ElseIf .KoloniZaLW(i).TipNaKolona = "DT" Then
                            type = GetType(System.DateTime)
                        Else : type = GetType(System.String)
                        End If
                        ' 20.01.2005
                        wSiriniKoloni.Add(.KoloniZaLW(i).ImeKolona)
                        ' A column whose id is xproblem, in any letter case, sets the flag passed
                        ' to the generator.
                        If .KoloniZaLW(i).KolonaID.ToLower = "xproblem" Then
                            bImaProblemSaRegistriDefiner = True
                        End If

                        Dim dcColTlp As DataColumn = tabNovaZaPrinter.Columns.Add(dcTekKoloni.ColumnName, type)

                        ' 21.01.2005 
                        cIliceZaRedovi = .KoloniZaLW(i).Boja.Trim.ToUpper
                        If cIliceZaRedovi = "" Then
                            wIntBoi = 0
                        Else
                            wIntBoi = DataGridMojColumnStyle.MapBackColorExcel(cIliceZaRedovi)
                        End If
                        CType(tabNovaZaPrinter.Columns(dcTekKoloni.ColumnName), DataColumn).ExtendedProperties.Add("boja", wIntBoi)

                        CType(tabNovaZaPrinter.Columns(dcTekKoloni.ColumnName), DataColumn).ExtendedProperties.Add("formatstr", .KoloniZaLW(i).FormatStr)
                        Exit For


                    End If
                Next
            Next


            iRows = Me.TabelaZaLW.Rows.Count
            For iBrojRedi = 0 To iRows - 1
                ' Za sekoj red go zemi soodvetniot i prefrli go ovde

                drTekRed = Me.TabelaZaLW.Rows(iBrojRedi)

                Dim drNovRedZaPrinter As DataRow = tabNovaZaPrinter.NewRow

                ' Sega go prefrlame od Me.TabelaZaLW vo tabNovaZaPrinter kolona po kolona
                For Each dcTekKoloni In Me.TabelaZaLW.Columns
                    For Each dcTekKoloni2 In tabNovaZaPrinter.Columns
                        If dcTekKoloni2.ColumnName.ToLower = dcTekKoloni.ColumnName.ToLower Then
                            drNovRedZaPrinter(dcTekKoloni.ColumnName) = drTekRed(dcTekKoloni.ColumnName)
                        End If
                    Next
                Next
                tabNovaZaPrinter.Rows.Add(drNovRedZaPrinter)
            Next
        End With
        If tabNovaZaPrinter.Rows.Count > 0 Then
            Dim ds As DataSet = New DataSet
            ds.Tables.Add(tabNovaZaPrinter)
            Dim oEx As OfficeExcel.ExcelGenerator = New OfficeExcel.ExcelGenerator
            oEx.CreateExcePregl(ds, wSiriniKoloni, _
            TekParam.ImePret.Trim & ", " & TekParam.AdresaPret.Trim & ", " & TekParam.MestoPret, _
            Me.lblNaslovGrid1.Text.Trim, Me.NslRepLW, "", Me.bSlikiParam, bImaProblemSaRegistriDefiner, _
            Me.bExcelParam, "A5", "A6")
        End If

    End Sub

    ''' <summary>
    ''' Loads the layout parameters, optionally builds the cross-tab, styles the columns, runs
    ''' IzvrsiPresmetki and binds dgIzvSega. It returns False when the parameters are not found or
    ''' the lookup throws. Its only caller passes Me.dsTek and Me.dgIzv, and some steps (adding
    ''' CTab, RowHeadersVisible) address those fields directly.
    ''' </summary>
    Private Function GridSredi(ByVal dsSega As DataSet, ByVal dgIzvSega As NasDataGrid, ByVal sImeProc As String, ByVal acSpremniVrednosti() As Object, ByVal SufiksXml As String, ByVal FiltSredi As FilterTabela, ByVal Skrati1Grupi As Boolean, ByRef acIdSumi() As String) As Boolean
        ' Parametrite 'acSpremniVrednosti' se zemeni od kontrolite od nekoja forma, i treba da se dodadat kako prv red vo tabelata

        Dim acRasp As DataGridIfc.RekapIzv()

        Dim wGrupiranjePo As String
        Dim wForsPrazenRedPoSubGr As String
        Dim wTipBrojac As String
        Dim wCrKlucRed As String
        Dim wCrKlucRedTipovi As String
        Dim wCrKlucKol As String
        Dim wCrPodatoci As String
        Dim wCrPodatTipovi As String
        Dim wCrOstPod As String
        Dim wCrOstPodTipovi As String
        Dim wCrSum As String
        Dim wCrKlucTip As String
        Dim wSkrati1Grp As String
        Dim wPodrediPo As String
        Dim wDetRedGr As String
        Dim wHighLighted As String
        Dim wOpis As String
        Dim wTipOpis As String
        Dim wBoja As String
        Dim wVisinaHeader As Integer
        Dim wFontGolemina As String
        Dim wFontBoja As String
        Dim wPrazenFont As String
        Dim wImeFileAfterPreview As String
        Dim wImeFileBeforePreview As String
        Dim wColumnType As FLXGIfc.FLXGDefinicija
        Dim wFont As String

        Dim wKoloni As Integer

        Dim wKonverzija As Integer

        Dim wTekCursor As NasDataGrid.FontGrid

        ' wKoloni is used as a font size: 11 points for the form font, and for any column font
        ' that has no size of its own.
        wKoloni = 11

        Dim dgTableStyle As DataGridTableStyle = New DataGridTableStyle
        Dim dgStyleColumn As DataGridMojColumnStyle

        Me.gTabelata = dsSega.Tables(sImeProc)
        Me.dgIzv.RowHeadersVisible = False

        Me.Font = New Drawing.Font(TekProm.fontTek, wKoloni)
        Dim FontNumZaPreview As Drawing.Font = New Drawing.Font(TekProm.fontTekNum, wKoloni)

        ' Average character width in pixels of the form font, passed on to NajdiGridParam and
        ' CrTabRazvij. Example: if the 26 capitals measure 182 pixels, the result is 7.
        wKonverzija = NajdiProsSirChar(Me)

        Me.bDataGridIfc = New DataGridIfc

        Try

            Dim wImeXmlPoln As String

            ' Parameters are looked up under the procedure name, or under name_suffix when a
            ' suffix is given, so one procedure can have several layouts. For example, sp_x with
            ' suffix A reads sp_x_A.
            If SufiksXml = "" Then ' 07.10.2008
                wImeXmlPoln = sImeProc
            Else : wImeXmlPoln = sImeProc & "_" & SufiksXml
            End If

            With Me.bDataGridIfc
                ' NajdiGridParam fills dgTableStyle and every ByRef output listed, including
                ' several fields of this form. A False result stops the build without any message
                ' at this level.
                If Not .NajdiGridParam( _
                Me.gTabelata, wImeXmlPoln, dgTableStyle, wKonverzija, dgIzvSega, _
                wGrupiranjePo, wForsPrazenRedPoSubGr, wTipBrojac, wCrKlucRed, wCrKlucRedTipovi, _
                wCrKlucKol, wCrPodatoci, wCrPodatTipovi, wCrOstPod, wCrOstPodTipovi, _
                wPodrediPo, wDetRedGr, wCrSum, wCrKlucTip, wSkrati1Grp, acRasp, _
                macTekstPosle, Me.ZgolFontTocki, wHighLighted, Me.bSlikiParam, wOpis, wTipOpis, _
                bacOpcKoloni, bacNevidliviKoloni, Me.bXMLParam, wTekCursor, wBoja, wVisinaHeader, _
                wFontGolemina, wFontBoja, Me.bSpecKolonaCR, wPrazenFont, wImeFileAfterPreview, wImeFileBeforePreview, _
                Me.bExcelParam, wColumnType, "") Then Return False
            End With


        Catch ex As System.Exception
            MessageBox.Show(ex.Message, "GRESKA VO PARAMETRITE NA REPORTOT")
            Msg.Kazi("greska-param-rpt")
            Return False
        End Try

        ' Counter type C asks for a cross-tab, and the CTab table is added to dsTek before the
        ' attempt. If CrTabRazvij fails, the report falls back to type S and keeps the original
        ' table and style. Otherwise both are replaced by the cross-tab versions.
        If wTipBrojac = "C" Then
            Dim dtTabelStyle2 As DataTable = New DataTable
            Dim dgStyle2 As DataGridTableStyle = New DataGridTableStyle

            dtTabelStyle2.TableName = "CTab"
            dsTek.Tables.Add(dtTabelStyle2)
            If Not Me.CrTabRazvij(dgIzvSega, gTabelata, dtTabelStyle2, dgTableStyle, dgStyle2, wCrKlucRed, _
            wCrKlucRedTipovi, wCrKlucKol, wCrPodatoci, wCrPodatTipovi, wCrOstPod, wCrOstPodTipovi, _
            wCrSum, wCrKlucTip, wKonverzija) Then
                wTipBrojac = "S"
            Else
                Me.gTabelata = dtTabelStyle2
                dgTableStyle = dgStyle2
            End If
        End If

        ' Every column style gets the selection, resize and function-key handlers. Its font name
        ' is its own, or the default text or numeric font chosen by data type; its size is its
        ' own, or 11 points.
        For Each dgStyleColumn In dgTableStyle.GridColumnStyles
            With dgStyleColumn

                AddHandler .IzbraNesto, AddressOf Me.TojNestoIzbra
                AddHandler .ResizeKolona, AddressOf Me.TojResizeKolona
                AddHandler .IzbraFunk, AddressOf Me.TojIzbraFunk

                wFont = .FontIme

                If wFont.Trim = "" Then
                    If .KojTipPodatoci = "S" Then
                        wFont = TekProm.fontTek
                    Else : wFont = TekProm.fontTekNum
                    End If
                End If

                If .FontGolemina > 0 Then
                    .FontTek = New Font(wFont, .FontGolemina)
                Else : .FontTek = New Font(wFont, wKoloni)
                End If

            End With

        Next

        ' Runs after the column styles are final because the summary pass reads their flags.
        ' gTabelata is passed ByRef, so it comes back as the sorted or grouped table whenever one
        ' is made.
        Me.IzvrsiPresmetki(Me.gTabelata, dgTableStyle, wGrupiranjePo, wForsPrazenRedPoSubGr, acSpremniVrednosti, wSkrati1Grp, acIdSumi, wPodrediPo, wDetRedGr)

        With dgIzvSega
            .DataSource = dsSega

            If wVisinaHeader > 0 Then
                .ColumnHeaderHeight = wVisinaHeader
            End If

            ' Grouped summaries with detail rows hidden take precedence, then a non-empty
            ' PodrediPo ("Podredena"), then the cross-tab.
            If wPodrediPo = "" OrElse (wGrupiranjePo <> "" AndAlso wDetRedGr = "N") Then
                If wGrupiranjePo <> "" AndAlso wDetRedGr = "N" Then
                    .DataMember = "Grupirana"
                    .InicirajKolkuRediciStabilno(dsSega.Tables(.DataMember).Rows.Count, dsSega.Tables(.DataMember))

                    dgTableStyle.MappingName = .DataMember

                ElseIf wTipBrojac = "C" Then
                    .DataMember = "CTab"
                    .InicirajKolkuRediciStabilno(dsSega.Tables(.DataMember).Rows.Count, dsSega.Tables(.DataMember))

                    dgTableStyle.MappingName = .DataMember

                Else
                    .InicirajKolkuRediciStabilno(dsSega.Tables(0).Rows.Count, dsSega.Tables(0))
                    .DataMember = sImeProc

                    dgTableStyle.MappingName = sImeProc
                End If
            Else
                .DataMember = "Podredena"
                .InicirajKolkuRediciStabilno(dsSega.Tables(.DataMember).Rows.Count, dsSega.Tables(.DataMember))

                dgTableStyle.MappingName = .DataMember
            End If

            .TableStyles.Add(dgTableStyle)

            ' 10.01.2005
            Me.TabelaZaLW = dsSega.Tables(.DataMember)

        End With

        Return True

    End Function

    ''' <summary>
    ''' Handles a selection in any column. Navigation is blocked and a busy notice is shown while
    ''' the hook runs, and the hook receives the integer found in column 0 of the chosen row, not
    ''' the row number. Afterwards the grid is repainted, and the form closes if
    ''' ZatvGridKogaIzbraNesto was set.
    ''' </summary>
    Private Sub TojNestoIzbra(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String)

        Dim frmSpremeno As JaviPor

        Me.dgIzv.DozvoliNavigacija = False
        frmSpremeno = New JaviPor(JaviPor.OpasNivo.Pregled, Me, JaviPor.JaviDodOpc.Nisto)
        ' Centres the notice on this form. With a 600×500 form and a 200×100 notice, it lands at
        ' (200, 200).
        frmSpremeno.Location = New System.Drawing.Point(CInt(Me.Width / 2) - CInt(frmSpremeno.Width / 2), CInt(Me.Height / 2) - CInt(frmSpremeno.Height / 2))
        frmSpremeno.Javi()
        Application.DoEvents()

        Dim iTekRed As Integer
        iTekRed = Konv.ObjVoInt(Me.dgIzv(TekRedNulaBaziran, 0))

        Me.SprovediOdNestoStoIzbra(iTekRed, ImeNaPoleto)

        frmSpremeno.Brisi()
        Application.DoEvents()

        Me.dgIzv.DozvoliNavigacija = True

        Me.Refreshiraj()
        Me.dgIzv.Invalidate()
        Application.DoEvents()

        If Me.bZatvGridKogaIzbraNesto Then
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' The base version only shows a message. Derived reports override it to act on the selected
    ''' value.
    ''' </summary>
    Protected Overridable Sub SprovediOdNestoStoIzbra(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String)
        Msg.Kazi("nema-nar-izv")

    End Sub

    ''' <summary>
    ''' Function-key variant of selection: it passes the row index and key straight to
    ''' CistoSprovediFunk and leaves grid navigation enabled.
    ''' </summary>
    Private Sub TojIzbraFunk(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String, ByVal MojKey As System.Windows.Forms.Keys, ByVal VrednostNaPoleto As String)
        Dim frmSpremeno As JaviPor

        frmSpremeno = New JaviPor(JaviPor.OpasNivo.Opasno, Me, JaviPor.JaviDodOpc.Nisto)
        frmSpremeno.Location = New System.Drawing.Point(CInt(Me.Width / 2) - CInt(frmSpremeno.Width / 2), CInt(Me.Height / 2) - CInt(frmSpremeno.Height / 2))
        frmSpremeno.Javi()
        Application.DoEvents()

        Me.CistoSprovediFunk(TekRedNulaBaziran, ImeNaPoleto, MojKey)

        frmSpremeno.Brisi()
        Application.DoEvents()

        Me.Refreshiraj()
        Me.dgIzv.Invalidate()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The document button is shown only for one stored-procedure name, compared ignoring case, and
    ''' derived forms can override this. NacrtajEkran calls it during construction, so an override
    ''' must not rely on state set later.
    ''' </summary>
    Protected Overridable Function ImaBtnPreglDok() As Boolean
        If Me.sImeStProc.ToLower = "sp_nar501_vo_koi_se_artikli" Then
            Return True
        End If
        Return False
    End Function

    Protected Overridable Sub CistoSprovediFunk(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String, ByVal MojKey As System.Windows.Forms.Keys)

    End Sub

    ''' <summary>
    ''' Runs CistoSprovediPotvrda between showing and removing the busy notice. The base hook only
    ''' reports that there is nothing to confirm.
    ''' </summary>
    Private Sub SprovediPotvrda()
        Dim frmSpremeno As JaviPor

        frmSpremeno = New JaviPor(JaviPor.OpasNivo.Opasno, Me, JaviPor.JaviDodOpc.Nisto)
        frmSpremeno.Location = New System.Drawing.Point(CInt(Me.Width / 2) - CInt(frmSpremeno.Width / 2), CInt(Me.Height / 2) - CInt(frmSpremeno.Height / 2))
        frmSpremeno.Javi()
        Application.DoEvents()

        Me.CistoSprovediPotvrda()

        frmSpremeno.Brisi()
        Application.DoEvents()

    End Sub

    Protected Overridable Sub CistoSprovediPotvrda()
        MsgBox("Nema sto da se raboti pri potvrda")
    End Sub

#End Region ' Gui Event Handler

#Region " Gui funkcionalnost "

    Protected Function NajdiProsSirChar(ByVal TekForma As System.Windows.Forms.Form) As Integer
        ' Graphics.FromHwnd uses the form's Handle, which creates the window handle if it does not
        ' exist yet.
        Using gMeri As Drawing.Graphics = Drawing.Graphics.FromHwnd(TekForma.Handle)
            Return Convert.ToInt32((gMeri.MeasureString("ABCDEFGHIJKLMNOPQRSTUVWXYZ", TekForma.Font).Width / 26))
        End Using
    End Function

    ''' <summary>
    ''' Pivots gTabelata into CrTabela: one output row per distinct row-key combination
    ''' (CrTabKlucRed), and one column per data field per distinct column-key combination
    ''' (CrTabKlucKol). All lists are space-separated, and each name list must be as long as its
    ''' type list. It returns False on a length mismatch or when either key list is blank. It also
    ''' builds the matching styles in CrRasporedKoloni and registers the print columns.
    ''' </summary>
    Private Function CrTabRazvij(ByVal dgIzvSega As NasDataGrid, ByVal gTabelata As DataTable, ByRef CrTabela As DataTable, ByVal NasRasporedKoloni As DataGridTableStyle, ByRef CrRasporedKoloni As DataGridTableStyle, ByVal CrTabKlucRed As String, ByVal CrTabKlucRedTipovi As String, ByVal CrTabKlucKol As String, ByVal CrTabPodatoci As String, ByVal CrTabPodatTipovi As String, ByVal CrTabOstPod As String, ByVal CrTabOstPodTipovi As String, ByVal CrTabSum As String, ByVal CrTabKlucTip As String, ByVal ProsecnaSirinaChar As Integer) As Boolean

        If CrTabKlucRed.Trim = "" Or CrTabKlucKol.Trim = "" Then Return False

        Dim CrKlucF As String = CrTabKlucKol.Trim
        Dim acKlucKolF() As String = CrKlucF.Split(" "c)
        Dim wUBKlucKolF As Integer = UBound(acKlucKolF)

        Dim acKlucRedF() As String
        Dim acKlucRedFT() As String
        Dim acPodatociF() As String
        Dim acPodatociFT() As String
        Dim acOPodatociF() As String
        Dim acOPodatociFT() As String
        Dim acSumF() As String
        Dim acKlucTipF() As String
        Dim acKlucRedFormat()() As String
        Dim acKlucRedTransFormat()() As Object
        Dim acKlucRedTransFormatF() As Object

        Dim dgStyleColumn As DataGridMojColumnStyle

        Dim iFa As Integer
        Dim iFb As Integer
        Dim iFc As Integer
        Dim iFd As Integer
        Dim iFe As Integer
        Dim iFf As Integer
        Dim iFg As Integer
        Dim iFi As Integer

        Dim wSufiks As String

        ' iFa is the upper index of the distinct column-key combinations found so far; -1 means
        ' none have been found yet.
        iFa = -1

        ' 10.01.2005
        ReDim acKlucRedFormat(20)
        ' First pass: collects distinct column-key value tuples in first-seen order, comparing
        ' trimmed text. The array grows 20 slots at a time and is trimmed afterwards. With one key
        ' column and row values 1, 2, 1, the result is [1], [2].
        For iFb = 0 To gTabelata.Rows.Count - 1
            Dim KjonacujARed As System.Data.DataRow
            Dim KjonacujAJedenKlucRed As Boolean
            Dim KjonacujATransPol As Boolean

            KjonacujARed = gTabelata.Rows(iFb)
            KjonacujAJedenKlucRed = True
            For iFc = 0 To iFa
                KjonacujATransPol = True
                For iFd = 0 To wUBKlucKolF
                    If KjonacujARed(acKlucKolF(iFd)).ToString.Trim <> acKlucRedFormat(iFc)(iFd) Then
                        KjonacujATransPol = False
                        Exit For
                    End If
                Next
                If KjonacujATransPol = True Then
                    KjonacujAJedenKlucRed = False
                    Exit For
                End If
            Next

            If KjonacujAJedenKlucRed = True Then
                Dim KjonacujATransRed(wUBKlucKolF) As String
                For iFd = 0 To wUBKlucKolF
                    KjonacujATransRed(iFd) = KjonacujARed(acKlucKolF(iFd)).ToString.Trim
                Next
                If iFa = UBound(acKlucRedFormat) Then
                    ReDim Preserve acKlucRedFormat(iFa + 20)
                End If
                iFa = iFa + 1
                acKlucRedFormat(iFa) = KjonacujATransRed
            End If
        Next
        ReDim Preserve acKlucRedFormat(iFa)

        Dim CrPodatoci As String = CrTabPodatoci.Trim
        acPodatociF = CrPodatoci.Split(" "c)

        Dim CrPodatociFT As String = CrTabPodatTipovi.Trim
        acPodatociFT = CrPodatociFT.Split(" "c)
        If UBound(acPodatociF) <> UBound(acPodatociFT) Then Return False

        ' Adds one column per data field and combination, named as the field plus _value for each
        ' key. Field Iznos with key values 1 and 2 yields Iznos_1 and Iznos_2; with two keys
        ' valued 1 and A, it yields Iznos_1_A.
        iFf = UBound(acPodatociF)
        For iFc = 0 To iFa
            wSufiks = ""
            For iFd = 0 To wUBKlucKolF
                wSufiks = wSufiks + "_" + acKlucRedFormat(iFc)(iFd)
            Next
            For iFe = 0 To iFf
                CrTabela.Columns.Add((acPodatociF(iFe) + wSufiks), DataGridIfc.GridVratiTip(acPodatociFT(iFe)))
            Next
        Next

        Dim wUBSumF As Integer

        acSumF = New String() {}
        wUBSumF = -1
        ' Each field listed in CrTabSum gets a numeric CrSum_ column that totals that field across
        ' all combinations in the output row.
        If CrTabSum.Trim <> "" Then
            Dim CrF As String = CrTabSum.Trim
            acSumF = CrF.Split(" "c)
            wUBSumF = UBound(acSumF)
            For iFe = 0 To wUBSumF
                CrTabela.Columns.Add(("CrSum_" + acSumF(iFe)), DataGridIfc.GridVratiTip("N"))
            Next
        End If

        Dim CrOPodatoci As String = CrTabKlucRed.Trim
        acKlucRedF = CrOPodatoci.Split(" "c)

        Dim CrOPodatociFT As String = CrTabKlucRedTipovi.Trim
        acKlucRedFT = CrOPodatociFT.Split(" "c)
        If UBound(acKlucRedF) <> UBound(acKlucRedFT) Then Return False
        iFg = UBound(acKlucRedF)
        For iFb = 0 To iFg
            CrTabela.Columns.Add(acKlucRedF(iFb), DataGridIfc.GridVratiTip(acKlucRedFT(iFb)))
        Next

        Dim CrDrgiPod As String = CrTabOstPod.Trim
        acOPodatociF = CrDrgiPod.Split(" "c)

        Dim CrDrgiPodT As String = CrTabOstPodTipovi.Trim
        acOPodatociFT = CrDrgiPodT.Split(" "c)
        If UBound(acOPodatociF) <> UBound(acOPodatociFT) Then Return False

        iFi = UBound(acOPodatociF)
        For iFe = 0 To iFi
            CrTabela.Columns.Add(acOPodatociF(iFe), DataGridIfc.GridVratiTip(acOPodatociFT(iFe)))
        Next

        DataGridIfc.DodajFlagKolona(CrTabela)
        DataGridIfc.DodajBrojacKolona(CrTabela)

        Dim wVrednostKlucTabZI As String
        Dim NovRedCrTab As DataRow
        Dim TekRed As System.Data.DataRow
        Dim wPos As Integer = 0

        ' Second pass: each source row finds or creates its output row by its row-key values. A
        ' newly created row also takes its key and other-field values from this first matching
        ' source row.
        For iFb = 0 To gTabelata.Rows.Count - 1

            Dim TekRedZaCrTab As DataRow
            TekRedZaCrTab = gTabelata.Rows(iFb)

            ' NajdiRedZaKlucot scans only the wPos rows created so far, and wPos grows by one for
            ' each new row.
            NovRedCrTab = NajdiRedZaKlucot(TekRedZaCrTab, CrTabela, acKlucRedF, iFg, wPos)
            TekRed = TekRedZaCrTab

            If NovRedCrTab Is Nothing Then
                NovRedCrTab = CrTabela.NewRow
                For iFe = 0 To iFg
                    wVrednostKlucTabZI = acKlucRedF(iFe)
                    NovRedCrTab(wVrednostKlucTabZI) = TekRed(wVrednostKlucTabZI)
                Next
                CrTabela.Rows.Add(NovRedCrTab)


                wPos = wPos + 1

                For iFe = 0 To iFi
                    wVrednostKlucTabZI = acOPodatociF(iFe)
                    NovRedCrTab(wVrednostKlucTabZI) = TekRed(wVrednostKlucTabZI)

                Next
            End If

            ' Ova treba da se napravi za site podatoci, i za nov i za postoecki red
            wSufiks = ""
            ' The suffix is rebuilt from this source row's trimmed column-key values, so it names
            ' one of the columns created above.
            For iFd = 0 To wUBKlucKolF
                wSufiks = wSufiks + "_" + TekRed(acKlucKolF(iFd)).ToString.Trim
            Next
            For iFe = 0 To iFf
                wVrednostKlucTabZI = acPodatociF(iFe)

                ' A second source row with the same row and column keys overwrites this cell,
                ' while the CrSum_ total keeps adding. CrSum_ columns of fields that are not
                ' listed as data fields stay empty.
                NovRedCrTab(wVrednostKlucTabZI + wSufiks) = TekRed(wVrednostKlucTabZI)
                If Array.IndexOf(acSumF, wVrednostKlucTabZI) >= 0 Then
                    NovRedCrTab("CrSum_" + wVrednostKlucTabZI) = Konv.ObjVoDec(NovRedCrTab(wVrednostKlucTabZI + wSufiks)) + Konv.ObjVoDec(NovRedCrTab("CrSum_" + wVrednostKlucTabZI))
                End If
            Next
        Next

        Dim iFz As Integer = -1
        Dim MojSplit As String
        MojSplit = CrTabKlucTip.Trim

        ' Key types are padded or cut to the number of column keys. A type that comes back empty
        ' is treated as S.
        acKlucTipF = MojSplit.Split(" "c)
        ReDim Preserve acKlucTipF(UBound(acKlucKolF))

        ReDim acKlucRedTransFormat(iFa)
        Dim wPomFormat As String
        For iFb = 0 To iFa
            ' Each combination becomes a flat array of type, value, type, value... so that the
            ' PodrediMultiPole comparer can sort the combinations. This sorted order, not the
            ' order of creation, sets the left-to-right order of the pivot columns.
            ReDim acKlucRedTransFormatF(UBound(acKlucKolF) * 2 + 1)
            For iFc = 0 To UBound(acKlucKolF)
                wPomFormat = Konv.ObjVoStr(acKlucTipF(iFc))
                If wPomFormat = "" Then wPomFormat = "S"

                acKlucRedTransFormatF(iFc * 2) = wPomFormat
                acKlucRedTransFormatF(iFc * 2 + 1) = acKlucRedFormat(iFb)(iFc)

            Next
            acKlucRedTransFormat(iFb) = acKlucRedTransFormatF
        Next

        Dim JedenSorterT As PodrediMultiPole
        JedenSorterT = New PodrediMultiPole

        Array.Sort(acKlucRedTransFormat, JedenSorterT)

        ' The print and export column list is rebuilt here to match the pivoted layout.
        Me.bDataGridIfc.InicKoloniZaLW()

        For Each dgStyleColumn In NasRasporedKoloni.GridColumnStyles

            Dim jaNajdoDaliPostoi As Integer
            Dim dgColStyleI As DataGridMojColumnStyle
            Dim wImiExp As String

            ' A style whose ImeId is a data field is replaced by one copied style per sorted
            ' combination. Each copy is mapped to the suffixed column and headed by the suffix
            ' without its first underscore, so _1_A shows as 1_A. All other styles are moved
            ' across unchanged.
            jaNajdoDaliPostoi = Array.IndexOf(acPodatociF, dgStyleColumn.ImeId)
            If jaNajdoDaliPostoi >= 0 Then
                For iFb = 0 To iFa
                    wSufiks = ""
                    For iFc = 0 To UBound(acKlucKolF)
                        wSufiks = wSufiks + "_" + Konv.ObjVoStr(acKlucRedTransFormat(iFb)(iFc * 2 + 1))
                    Next
                    wImiExp = dgStyleColumn.ImeId + wSufiks

                    dgColStyleI = New DataGridMojColumnStyle(False, dgIzvSega, _
                        dgIzvSega.DviziDesnoNaEnter, "", "", "")

                    iFz = iFz + 1

                    CrRasporedKoloni.GridColumnStyles.Add(dgColStyleI)

                    With dgColStyleI

                        .MappingName = wImiExp
                        .HeaderText = wSufiks.Substring(1)
                        .Width = dgStyleColumn.Width
                        .Alignment = dgStyleColumn.Alignment
                        .NullText = ""

                        .ImeId = wImiExp
                        .KojTipPodatoci = dgStyleColumn.KojTipPodatoci
                        .KojTipNumeric = "B" ' 03.06.2004


                        .DaliSuma = dgStyleColumn.DaliSuma

                        .Kod = dgStyleColumn.Kod
                        .FormulaTek = dgStyleColumn.FormulaTek
                        .FormulaNaPocSost = dgStyleColumn.FormulaNaPocSost
                        .RTotal = dgStyleColumn.RTotal
                        .OrigPoleZaRTotal = dgStyleColumn.OrigPoleZaRTotal

                        ' KolonaVoGridot numbers the output columns consecutively from 0, across
                        ' both pivot and moved columns.
                        .KolonaVoGridot = iFz

                        .PocVr = dgStyleColumn.PocVr

                        ' Dodadeno 08.03.2005
                        .FormatStr = dgStyleColumn.FormatStr
                        Me.bDataGridIfc.DodajKolonaZaLW(.ImeId, .HeaderText, .Width, .KojTipPodatoci, "", .FormatStr, ProsecnaSirinaChar, dgStyleColumn.BojaStr)

                    End With
                Next
            Else
                CrRasporedKoloni.GridColumnStyles.Add(dgStyleColumn)
                iFz = iFz + 1

                dgStyleColumn.KolonaVoGridot = iFz
                ' The column placed at position 0 is not added to the print list.
                If iFz <> 0 Then
                    Dim dgStyleColumn2 As DataGridMojColumnStyle
                    dgStyleColumn2 = dgStyleColumn
                    Me.bDataGridIfc.DodajKolonaZaLW(dgStyleColumn2.ImeId, dgStyleColumn2.HeaderText, dgStyleColumn2.Width, dgStyleColumn2.KojTipPodatoci, "", dgStyleColumn2.FormatStr, ProsecnaSirinaChar, dgStyleColumn2.BojaStr)
                End If

            End If

        Next

        Return True
    End Function

    ''' <summary>
    ''' Linear search of the first wKolkuNoviRedici rows of CrTabela for a row whose row-key columns
    ''' equal TekRed's, compared as untrimmed text. Returns Nothing if no row matches.
    ''' </summary>
    Private Function NajdiRedZaKlucot(ByVal TekRed As DataRow, ByVal CrTabela As DataTable, ByVal acKlucRedovi() As String, ByVal iUBKlucRedovi As Integer, ByVal wKolkuNoviRedici As Integer) As DataRow
        Dim iFd As Integer
        Dim iFf As Integer
        Dim JeLiJednoKluc As Boolean
        Dim dsdArs1 As DataRow
        Dim dsdArs2 As DataRow
        Dim wPole As String
        Dim RedZaKlucot As DataRow = Nothing

        For iFd = 0 To wKolkuNoviRedici - 1
            JeLiJednoKluc = True
            dsdArs2 = CrTabela.Rows(iFd)
            For iFf = 0 To iUBKlucRedovi
                wPole = acKlucRedovi(iFf)

                dsdArs1 = TekRed
                If dsdArs1(wPole).ToString <> dsdArs2(wPole).ToString Then
                    JeLiJednoKluc = False
                    Exit For
                End If
            Next
            If JeLiJednoKluc = True Then
                RedZaKlucot = CrTabela.Rows(iFd)
                Exit For
            End If
        Next
        Return RedZaKlucot

    End Function

    ''' <summary>
    ''' Steps run in this order: optional sort into a new table, sorting columns into sums and
    ''' counters, seed row, grand totals and counters over all rows, group subtotals, optionally
    ''' keeping only subtotal rows, the total row, and finally numbering every row in xxxbrojac.
    ''' acIdSumi returns the ids of the summed columns.
    ''' </summary>
    Private Sub IzvrsiPresmetki(ByRef Tabela As DataTable, ByVal NasRasporedKoloni As DataGridTableStyle, ByVal GrupiranjePo As String, ByVal ForsPrazenRedPoSubGr As String, ByVal acSpremniVrednosti() As Object, ByVal Skrati1Grp As String, ByRef acIdSumi() As String, ByVal PodrediPo As String, ByVal DetalniRediciGrupa As String)
        ' Parametrite 'acSpremniVrednosti' se zemeni od kontrolite od nekoja forma, i treba da se dodadat kako prv red

        Dim wBoolNekoDetP() As Boolean
        Dim dgStyleColumn As DataGridMojColumnStyle
        Dim wKolkuDetali As Integer
        Dim wKolkuBrojac As Integer

        Dim acIdBrojaci() As String
        Dim acIdSumiTek() As String
        Dim wSumiPoGrupi() As Decimal
        Dim wSumiTotal() As Decimal
        Dim wOrigFieldRT() As String
        Dim wSumaPoGrupiBrojac() As Decimal
        Dim wBrojacGrupa() As String

        Dim iRows As Integer
        Dim iCols As Integer
        Dim wBrojac As Integer
        Dim wImeP As String
        Dim wFormulaS, wFormulaSp As String

        Dim acBeseGrupi() As String
        Dim iBroj As Integer
        Dim iBrojNew As Integer
        Dim wKolkuNoviRedici As Integer

        Dim wPom As Decimal
        Dim dr As DataRow

        Const ss As Char = " "c

        wKolkuDetali = -1
        wKolkuBrojac = -1

        Tabela.Columns.Add("prazen_00", DataGridIfc.GridVratiTip("S"))
        Tabela.Columns.Add("prazen_01", DataGridIfc.GridVratiTip("S"))
        Tabela.Columns.Add("prazen_02", DataGridIfc.GridVratiTip("S"))

        'Dodadeno 13.04.2005 
        If PodrediPo <> "" Then
            Dim dta As DataTable = Tabela.Clone
            Dim ds As DataSet = Tabela.DataSet
            Dim ars As DataRow
            Dim kolij As DataRow()
            kolij = Tabela.Select("1=1", PodrediPo, DataViewRowState.CurrentRows)
            For Each ars In kolij  ' Podredeno
                dta.ImportRow(ars)
            Next
            Tabela = dta
            Tabela.TableName = "Podredena"
            ds.Tables.Add(Tabela)
        End If

        For Each dgStyleColumn In NasRasporedKoloni.GridColumnStyles
            ' Columns with DaliSuma D (sum), DaliSuma P (average) or RTotal D are tracked in
            ' parallel arrays by index; RTotal columns accumulate a different source field.
            ' Counter columns have DaliBrojac D, which runs over all rows, or G, which restarts
            ' per group.
            If dgStyleColumn.DaliSuma = "D" OrElse dgStyleColumn.DaliSuma = "P" OrElse dgStyleColumn.RTotal = "D" Then
                wKolkuDetali = wKolkuDetali + 1

                ReDim Preserve acIdSumiTek(wKolkuDetali)
                ReDim Preserve wSumiTotal(wKolkuDetali)
                ReDim Preserve wSumiPoGrupi(wKolkuDetali)
                ReDim Preserve wBoolNekoDetP(wKolkuDetali)
                ReDim Preserve wOrigFieldRT(wKolkuDetali)

                acIdSumiTek(wKolkuDetali) = dgStyleColumn.ImeId
                wSumiTotal(wKolkuDetali) = 0

                If dgStyleColumn.RTotal = "D" Then
                    wBoolNekoDetP(wKolkuDetali) = True
                    wOrigFieldRT(wKolkuDetali) = dgStyleColumn.OrigPoleZaRTotal
                Else : wBoolNekoDetP(wKolkuDetali) = False
                End If
            ElseIf dgStyleColumn.DaliBrojac = "D" OrElse dgStyleColumn.DaliBrojac = "G" Then
                wKolkuBrojac = wKolkuBrojac + 1
                ReDim Preserve acIdBrojaci(wKolkuBrojac)
                ReDim Preserve wSumaPoGrupiBrojac(wKolkuBrojac)
                ReDim Preserve wBrojacGrupa(wKolkuBrojac)

                acIdBrojaci(wKolkuBrojac) = dgStyleColumn.ImeId
                wSumaPoGrupiBrojac(wKolkuBrojac) = 0

                wBrojacGrupa(wKolkuBrojac) = dgStyleColumn.DaliBrojac
            End If
        Next
        acIdSumi = acIdSumiTek

        If Not acSpremniVrednosti Is Nothing Then
            Dim NovRed As DataRow = Tabela.NewRow ' pocetni vrednosti od vleznite parametri od forma
            NovRed("xxxsum12") = "I"

            For Each dgStyleColumn In NasRasporedKoloni.GridColumnStyles
                wImeP = dgStyleColumn.ImeId
                If dgStyleColumn.PocVr = "D" Then
                    If dgStyleColumn.FormulaTek = "" Then
                        StaviPocSost(wImeP, acSpremniVrednosti, NovRed, wImeP)
                    ElseIf dgStyleColumn.FormulaNaPocSost <> "D" Then
                        wFormulaS = Tabela.Columns(wImeP).Expression
                        wFormulaSp = "pc__" + wImeP
                        Tabela.Columns(wImeP).Expression = "iif (xxxsum12='I'," + wFormulaSp + "," + wFormulaS + ")"
                        StaviPocSost(wImeP, acSpremniVrednosti, NovRed, wFormulaSp)
                    End If
                End If
            Next

            Tabela.Rows.InsertAt(NovRed, 0)
        End If

        iRows = Tabela.Rows.Count

        ' Grand totals: normal sum columns add each row's own value. Running-total columns add
        ' OrigPoleZaRTotal and write the running sum back, so source values 5, 3, 2 become 5, 8,
        ' 10. The seed row is included.
        For iBroj = 0 To iRows - 1
            Dim dr1 As DataRow

            dr1 = Tabela.Rows(iBroj)

            ' Total
            For iCols = 0 To wKolkuDetali
                If wBoolNekoDetP(iCols) = True Then
                    wPom = Konv.ObjVoDec(dr1(wOrigFieldRT(iCols)))
                    wSumiTotal(iCols) += wPom
                    dr1(acIdSumiTek(iCols)) = wSumiTotal(iCols)
                Else
                    wPom = Konv.ObjVoDec(dr1(acIdSumiTek(iCols)))
                    wSumiTotal(iCols) += wPom
                End If
            Next
            ' Brojaci
            For iCols = 0 To wKolkuBrojac
                wSumaPoGrupiBrojac(iCols) += Decimal.One
                If wBrojacGrupa(iCols) = "D" Then
                    dr1(acIdBrojaci(iCols)) = wSumaPoGrupiBrojac(iCols)
                End If
            Next
            dr1 = Nothing
        Next

        ' wKolkuNoviRedici is the live row bound of the grouping loop. DodajSubTotal and
        ' DodajSubPrazenRed raise it as they insert rows.
        wKolkuNoviRedici = iRows ' @@@ 07.01.2005

        If GrupiranjePo <> "" Then

            ' Numeric summed formula columns get an expression that shows the sg__ helper value on
            ' P rows. The sg__ column must already exist in the table.
            For Each dgStyleColumn In NasRasporedKoloni.GridColumnStyles
                wImeP = dgStyleColumn.ImeId
                If dgStyleColumn.KojTipPodatoci = "N" Then ' Dodadeno na 03.06.2004
                    If dgStyleColumn.DaliSuma = "D" Then
                        If dgStyleColumn.FormulaTek <> "" Then

                            wFormulaS = Tabela.Columns(wImeP).Expression
                            wFormulaSp = "sg__" + wImeP
                            Tabela.Columns(wImeP).Expression = "iif (xxxsum12='P'," + wFormulaSp + "," + wFormulaS + ")"
                        End If
                    End If
                End If
            Next


            ' Dodadeno 11.01.2006
            Dim wGrupiAray() As String
            ' GrupiranjePo is a space-separated list of grouping columns. A group changes when any
            ' of their trimmed values changes.
            wGrupiAray = (GrupiranjePo.Split(ss))

            Dim wKolkuRediciVoGrupata As Integer

            Dim wPrvRedA As Boolean ' True ako po subtotalot treba da se dodade prazen red

            Me.NulSum(wSumiPoGrupi)
            wKolkuRediciVoGrupata = 0

            iBrojNew = UBound(wGrupiAray)
            ReDim acBeseGrupi(iBrojNew)
            InicGrupa(iBrojNew, acBeseGrupi)
            ' 11.01.2006

            iBroj = 0
            ' On each group change, a subtotal for the group just ended is inserted before the
            ' current row. This moves iBroj and the bound forward, so the current row is still
            ' processed next. A one-row group gets no subtotal when Skrati1Grp and
            ' DetalniRediciGrupa are both something other than N; in that case only an optional
            ' blank row is inserted.
            While iBroj <= wKolkuNoviRedici - 1

                If IstaEGrupata(iBrojNew, acBeseGrupi, wGrupiAray, Tabela.Rows(iBroj)) = False Then

                    ' 18.01.2006
                    If wKolkuRediciVoGrupata = 0 Then
                        ' No group has ended yet, so nothing is inserted.
                    ElseIf wKolkuRediciVoGrupata > 1 OrElse Skrati1Grp = "N" OrElse DetalniRediciGrupa = "N" Then
                        ' The blank row after a subtotal is added unless ForsPrazenRedPoSubGr is
                        ' N.
                        wPrvRedA = True
                        If ForsPrazenRedPoSubGr = "N" Then
                            wPrvRedA = False
                        End If
                        DodajSubTotal(iBrojNew, Tabela, acBeseGrupi, wGrupiAray, NasRasporedKoloni, acIdSumiTek, wSumiPoGrupi, iBroj, wKolkuNoviRedici, wPrvRedA, wKolkuRediciVoGrupata)
                    ElseIf ForsPrazenRedPoSubGr = "D" Then
                        DodajSubPrazenRed(Tabela, iBroj, wKolkuNoviRedici)
                    End If


                    Me.NulSum(wSumiPoGrupi)

                    wKolkuRediciVoGrupata = 0

                    PamtiNovaGrupa(iBrojNew, acBeseGrupi, wGrupiAray, Tabela.Rows(iBroj))
                End If

                ' Group sums skip running-total columns. G counters record the row's position
                ' within its group, starting at 1.
                wKolkuRediciVoGrupata = wKolkuRediciVoGrupata + 1
                dr = Tabela.Rows(iBroj)

                ' Total
                For iCols = 0 To wKolkuDetali
                    If wBoolNekoDetP(iCols) = False Then
                        wPom = Konv.ObjVoDec(dr(acIdSumiTek(iCols)))
                        wSumiPoGrupi(iCols) += wPom
                    End If
                Next

                ' Sredi go brojacot po grupa
                For iCols = 0 To wKolkuBrojac
                    If wBrojacGrupa(iCols) = "G" Then
                        dr(acIdBrojaci(iCols)) = wKolkuRediciVoGrupata
                    End If
                Next

                dr = Nothing
                iBroj = iBroj + 1
            End While

            ' Subtotal za poslednata grupa
            If wKolkuRediciVoGrupata > 1 OrElse Skrati1Grp = "N" OrElse DetalniRediciGrupa = "N" Then
                DodajSubTotal(iBrojNew, Tabela, acBeseGrupi, wGrupiAray, NasRasporedKoloni, acIdSumiTek, wSumiPoGrupi, iBroj, wKolkuNoviRedici, False, wKolkuRediciVoGrupata)

            End If

            ' With detail rows turned off, only rows marked P are kept, in order, in a clone named
            ' Grupirana added to the DataSet. Blank separator rows are also marked P, so they are
            ' kept too.
            If DetalniRediciGrupa = "N" Then
                Dim wTabPomosna As DataTable
                Dim dsg As DataSet

                wTabPomosna = Tabela.Clone
                dsg = Tabela.DataSet
                Dim drw As DataRow
                Dim kolijc As DataRow()
                kolijc = Tabela.Select("xxxsum12 = 'P'")
                For Each drw In kolijc
                    wTabPomosna.ImportRow(drw)
                Next
                Tabela = wTabPomosna
                Tabela.TableName = "Grupirana"
                dsg.Tables.Add(Tabela)
            End If

        End If ' If GrupiranjePo <> "" Then

        ' A sega napravi go redot za total
        Dim NovRedDole As DataRow
        ' The total row is marked S. Averages divide the grand total by the row count taken before
        ' grouping, which includes the seed row, so a total of 30 over 3 rows gives 10. Formula
        ' columns show the total as a quoted text constant through an iif on S, formatted with
        ' NumTextBox.NajdiFormat(3, 3).
        NovRedDole = Tabela.NewRow
        NovRedDole("xxxsum12") = "S"


        ' 02.10.2003 
        For Each dgStyleColumn In NasRasporedKoloni.GridColumnStyles
            wImeP = dgStyleColumn.ImeId
            If dgStyleColumn.DaliSuma = "D" OrElse dgStyleColumn.DaliSuma = "P" OrElse dgStyleColumn.RTotal = "D" Then
                For iCols = 0 To wKolkuDetali
                    If acIdSumiTek(iCols) = wImeP Then
                        wPom = wSumiTotal(iCols)
                        If dgStyleColumn.DaliSuma = "P" Then
                            If iRows > 0 Then wPom = wPom / iRows
                        End If
                        If dgStyleColumn.FormulaTek = "" Then
                            NovRedDole(wImeP) = wPom
                        Else
                            wFormulaS = Tabela.Columns(wImeP).Expression

                            ' Formatiraj
                            Dim FormatNumeric As String
                            Dim wcVre As String

                            FormatNumeric = NumTextBox.NajdiFormat(3, 3)
                            wcVre = wPom.ToString(FormatNumeric)
                            wFormulaSp = "'" + wcVre + "'"
                            Tabela.Columns(wImeP).Expression = "iif (xxxsum12='S'," + wFormulaSp + "," + wFormulaS + ")"
                        End If


                        Exit For
                    End If
                Next iCols
            End If
        Next
        ' 02.10.2003

        Tabela.Rows.Add(NovRedDole)

        ' Dodeli go brojacot na sekoj red
        iRows = Tabela.Rows.Count
        ' xxxbrojac numbers every row from 0, including the seed, subtotal, blank and total rows,
        ' so it follows the final on-screen order.
        wBrojac = 0

        For iBroj = 0 To iRows - 1
            dr = Tabela.Rows(iBroj)

            dr("xxxbrojac") = wBrojac
            wBrojac = wBrojac + 1
            dr = Nothing
        Next

    End Sub

#Region " Za Grupa "

#Region " Procedure: InicGrupa "

    ''' <summary>
    ''' nGrupi is the upper index, so nGrupi + 1 entries are cleared. Because the memory starts
    ''' empty, the first row counts as a group change unless all its group values are empty.
    ''' </summary>
    Public Shared Sub InicGrupa(ByVal nGrupi As Integer, ByVal acBeseGroup() As String)
        For iBroj As Integer = 0 To nGrupi
            acBeseGroup(iBroj) = ""
        Next

    End Sub

#End Region ' InicGrupa

#Region " Procedure: PamtiNovaGrupa "


    ''' <summary>
    ''' Stores the trimmed group values of the row that starts a new group.
    ''' </summary>
    Private Shared Sub PamtiNovaGrupa(ByVal nGrupi As Integer, ByVal acBeseGroup() As String, ByVal acGrupi() As String, ByVal TekRedica As DataRow)

        For iBroj As Integer = 0 To nGrupi
            acBeseGroup(iBroj) = TekRedica(acGrupi(iBroj)).ToString.Trim

        Next

    End Sub

#End Region ' PamtiNovaGrupa                         

#Region " Procedure: PrikaziGrupa "

    ''' <summary>
    ''' Writes the remembered values into a subtotal row so that it is labelled with the group it
    ''' closes.
    ''' </summary>
    Private Shared Sub PrikaziGrupa(ByVal nGrupi As Integer, ByVal acBeseGroup() As String, ByVal acGrupi() As String, ByVal TekRedica As DataRow)

        Dim iBroj As Integer

        For iBroj = 0 To nGrupi

            TekRedica(acGrupi(iBroj)) = acBeseGroup(iBroj)

        Next

    End Sub

#End Region ' PrikaziGrupa                      

#Region " Function: IstaEGrupata "

    ''' <summary>
    ''' True only when every grouping column's trimmed text equals the remembered value.
    ''' </summary>
    Public Shared Function IstaEGrupata(ByVal nGrupi As Integer, ByVal acBeseGroup() As String, ByVal acGrupi() As String, ByVal TekRedica As DataRow) As Boolean

        For iBroj As Integer = 0 To nGrupi

            If TekRedica(acGrupi(iBroj)).ToString.Trim <> acBeseGroup(iBroj) Then
                Return False

            End If

        Next

        Return True

    End Function

#End Region ' IstaEGrupata                          

#End Region ' Za Grupa                               

#Region " Stavanje na 'PocSostojbi'"

    ''' <summary>
    ''' acSpremniVrednosti holds name/value pairs at even and odd positions. The first name equal to
    ''' wImePole, ignoring case, puts its value as a Decimal into column wVoImeStavi. For {"a", 1,
    ''' "b", 2} the upper bound is 3, so names are checked at 0 and 2; if none matches, the cell is
    ''' left untouched.
    ''' </summary>
    Private Shared Sub StaviPocSost(ByVal wImePole As String, ByVal acSpremniVrednosti() As Object, ByVal NovRed As DataRow, ByVal wVoImeStavi As String)
        Dim iZgolemi As Integer = 0

        Dim UBSpremniVrednosti As Integer

        UBSpremniVrednosti = UBound(acSpremniVrednosti)
        ' Parametrite 'acSpremniVrednosti' se parovi ime / vrednost
        For iZgolemi = 0 To UBSpremniVrednosti - 1 Step 2
            If acSpremniVrednosti(iZgolemi).ToString.ToLower = wImePole.ToLower Then
                NovRed(wVoImeStavi) = Konv.ObjVoDec(acSpremniVrednosti(iZgolemi + 1))
                Exit For
            End If
        Next


    End Sub

#End Region ' Stavanje na 'PocVr'

#Region " Podtotali "

    ''' <summary>
    ''' Builds a P row for the group just ended. Summed columns get the group sum, and averages get
    ''' it divided by the group's row count (12 over 4 rows gives 3). Summed formula columns with
    ''' DaliSuma D put the value in their sg__ helper instead, and other numeric and date columns
    ''' are nulled.
    ''' </summary>
    Private Shared Sub DodajSubTotal(ByVal nGrupi As Integer, ByVal Tabela As DataTable, ByVal acBeseGroup() As String, ByVal acGrupi() As String, ByVal NasRasporedKoloni As DataGridTableStyle, ByVal IdSumi() As String, ByVal TekSumaSub() As Decimal, ByRef wIndex As Integer, ByRef wKolku As Integer, ByVal DaliPrazenRed As Boolean, ByVal KolkuVoGrupata As Integer)

        Dim dgStyleColumn As DataGridMojColumnStyle

        Dim UbIdSumi As Integer
        Dim iTekSumVrednost As Decimal
        Dim wImeKolona As String

        Dim NovRedMziGrupa As DataRow = Tabela.NewRow
        NovRedMziGrupa("xxxsum12") = "P"

        PrikaziGrupa(nGrupi, acBeseGroup, acGrupi, NovRedMziGrupa)

        If IdSumi Is Nothing Then
            UbIdSumi = -1
        Else : UbIdSumi = UBound(IdSumi)
        End If

        For Each dgStyleColumn In NasRasporedKoloni.GridColumnStyles
            wImeKolona = dgStyleColumn.ImeId
            If dgStyleColumn.DaliSuma = "D" OrElse dgStyleColumn.DaliSuma = "P" OrElse dgStyleColumn.RTotal = "D" Then
                For jBroj As Integer = 0 To UbIdSumi
                    If IdSumi(jBroj) = wImeKolona Then
                        iTekSumVrednost = TekSumaSub(jBroj)
                        If dgStyleColumn.DaliSuma = "P" Then
                            If KolkuVoGrupata > 0 Then iTekSumVrednost = iTekSumVrednost / KolkuVoGrupata
                        End If
                        If dgStyleColumn.FormulaTek = "" Then
                            NovRedMziGrupa(wImeKolona) = iTekSumVrednost
                        Else
                            If dgStyleColumn.DaliSuma = "D" Then
                                NovRedMziGrupa("sg__" + wImeKolona) = iTekSumVrednost
                            End If
                        End If


                        Exit For
                    End If
                Next jBroj
            ElseIf dgStyleColumn.KojTipPodatoci = "N" Then
                NovRedMziGrupa(wImeKolona) = DBNull.Value
            ElseIf dgStyleColumn.KojTipPodatoci = "D" Then
                NovRedMziGrupa(wImeKolona) = DBNull.Value
            End If
        Next
        ' Inserting at wIndex and then raising wIndex and wKolku through ByRef keeps the caller's
        ' loop on its current row and extends its bound.
        Tabela.Rows.InsertAt(NovRedMziGrupa, wIndex)

        wKolku = wKolku + 1

        wIndex = wIndex + 1

        If DaliPrazenRed Then
            DodajSubPrazenRed(Tabela, wIndex, wKolku)
        End If
    End Sub

    ''' <summary>
    ''' Inserts an empty P row at wIndex and advances wIndex and wKolku in the same way as a
    ''' subtotal.
    ''' </summary>
    Private Shared Sub DodajSubPrazenRed(ByVal Tabela As DataTable, ByRef wIndex As Integer, ByRef wKolku As Integer)
        Dim NovBrRed As DataRow = Tabela.NewRow

        NovBrRed("xxxsum12") = "P"

        Tabela.Rows.InsertAt(NovBrRed, wIndex)

        wKolku = wKolku + 1

        wIndex = wIndex + 1

    End Sub

#End Region ' Podtotali

#Region " Procedure  : NulSum "

    Public Shared Sub NulSum(ByVal acSuma() As Decimal)
        ' Gi postavuva site elementi na nizata na nula

        Dim iUB As Integer
        Dim I1 As Integer

        ' A Nothing array is accepted and left alone.
        If acSuma Is Nothing Then
            iUB = -1
        Else : iUB = UBound(acSuma)
        End If

        For I1 = 0 To iUB
            acSuma(I1) = Decimal.Zero
        Next

    End Sub

#End Region ' Procedure: NulSum

    ''' <summary>
    ''' Scrolling, visibility changes, resizes, column resizes and activation all mark the grid as
    ''' unstable and repaint it.
    ''' </summary>
    Private Sub dgIzv_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgIzv.Scroll
        Me.Refreshiraj()
        Me.ForsPaint(False)
    End Sub

    Private Sub dgIzv_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgIzv.VisibleChanged
        Me.Refreshiraj()
    End Sub

    Private Sub dgIzv_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgIzv.Resize
        Me.Refreshiraj()
        If Not Me.bTimerResize Is Nothing Then
            Me.bTimerResize.Enabled = True
        End If
    End Sub

    Private Sub TojResizeKolona(ByVal KojaKolona As Integer)
        Me.Refreshiraj()
    End Sub

    Private Sub dgIzv_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgIzv.Click
        Me.PocetnoRefreshiraj()
        Me.ForsPaint(False)
    End Sub

    Private Sub IzvPreglOpst_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Me.Refreshiraj()
    End Sub

    ''' <summary>
    ''' Any failure while setting ForsPaint is ignored.
    ''' </summary>
    Private Sub ForsPaint(ByVal wFors As Boolean)
        Try
            Me.dgIzv.ForsPaint = wFors
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Marks the grid as needing a stable redraw. Refreshiraj adds an invalidate and a message pump
    ''' on top of this.
    ''' </summary>
    Private Sub PocetnoRefreshiraj()

        Me.dgIzv.StabilnoPostavi(NasDataGrid.GridStabilnosti.Nestabilen)

    End Sub

    Protected Sub Refreshiraj()

        Me.PocetnoRefreshiraj()

        Me.dgIzv.Invalidate()
        Application.DoEvents()
    End Sub

#End Region ' Gui funkcionalnost

#End Region ' book methods

    Public WriteOnly Property ZatvGridKogaIzbraNesto() As Boolean
        Set(ByVal Value As Boolean)
            Me.bZatvGridKogaIzbraNesto = Value
        End Set
    End Property

    Private Sub bTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles bTimer.Tick

        ' One-shot: the timer disables itself on its first tick.
        Me.bTimer.Enabled = False
        Me.bStabiliziran = True

    End Sub

    Private Sub bTimerResize_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles bTimerResize.Tick
        ' Runs 50 ms after the last grid resize, and is skipped until the form has settled after
        ' Startuvaj.
        Me.bTimerResize.Enabled = False

        If Me.dgIzv Is Nothing Then Return
        If Me.bStabiliziran = False Then Return

        Me.Refreshiraj()

    End Sub

    Private Sub btnPreglDok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPreglDok.Click
        SprovediPreglDok()
    End Sub
    ''' <summary>
    ''' The base version does nothing. The document button that calls it exists only when
    ''' ImaBtnPreglDok returns True.
    ''' </summary>
    Protected Overridable Sub SprovediPreglDok()

    End Sub
End Class
