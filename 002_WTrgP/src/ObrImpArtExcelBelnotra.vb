' Reads article rows from the first worksheet of an Excel file and writes each one to the database
' through a stored procedure. Choosing a file with the browse button builds an empty table. It
' then reads the sheet through Excel automation into both the module array and that table, and
' binds the table to the grid. Running the processing step walks the table's rows, calling the
' procedure once per row inside its own transaction and writing the outcome into that row's Status
' column. The column checkboxes decide which fields are sent, and the INSERT checkbox forces all
' of them on and is passed to the procedure as D or N. A file must be read before processing,
' because processing checks the array only for emptiness and takes its data from the table.
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports System.Runtime.InteropServices

'Import na Artikli vo TMD 
Public Class ObrImpArtExcelBelnotra
    ''' <summary>
    ''' Bound to this form in NacrtajEkran through its ContainerControl.
    ''' </summary>
    Private GreskaProv As ErrorProvider = New ErrorProvider

    ''' <summary>
    ''' Starting folder text shown in the path box until a file is chosen.
    ''' </summary>
    Private PatekaZaFajlovi As String
    Private lblArt As New System.Windows.Forms.Label
    ''' <summary>
    ''' Holds the rows read from the sheet plus a Status column. It is bound to the grid and
    ''' replaced on every browse, then read and annotated by ZapisiVoGrid.
    ''' </summary>
    Private wTabela As New DataTable
    Private dirBrowser As New OpenFileDialog
    ''' <summary>
    ''' Placed on the form by NacrtajEkran but kept hidden, so it takes no part in the import.
    ''' </summary>
    Private WithEvents cmdImportNew As New System.Windows.Forms.Button

    Private grboxOpc As New GroupBox
    Private lblNestoGledaj As New Label, lbltxtNestoGledaj As New Label, lblBrojac As New Label, lbltxtBrojac As New Label
    Private lblPateka As New Label, lblDaliInsert As New Label
    Private Pateka As String = ""

    '----- za red -----------------
    Private WithEvents txtPatekaExcel As New OpstTextBox
    Private WithEvents cmdBrowFile As New Button
    Private WithEvents grd_Data As New System.Windows.Forms.DataGrid
    ''' <summary>
    ''' Checked means the procedure receives D; unchecked sends N. Every change runs CheckALL.
    ''' </summary>
    Private WithEvents chkDaliInsert As New OpstCheckBox
    ''' <summary>
    ''' Each column checkbox decides whether UPSERTArtikal sends the matching field. Each of the
    ''' three dimension boxes controls a group of three values.
    ''' </summary>
    Private WithEvents chkImeArt As New OpstCheckBox
    Private WithEvents chkEdMera As New OpstCheckBox
    Private WithEvents chkProizvoditel As New OpstCheckBox
    Private WithEvents chkTarifa As New OpstCheckBox
    Private WithEvents chkAmbalaza As New OpstCheckBox
    Private WithEvents chkKomPak As New OpstCheckBox
    Private WithEvents chkTranPak As New OpstCheckBox
    Private WithEvents chkTransPal As New OpstCheckBox
    Private WithEvents chkDimArt As New OpstCheckBox
    Private WithEvents chkDimKomPak As New OpstCheckBox
    Private WithEvents chkDimPaleta As New OpstCheckBox
    '------------------------------
    Private wImport() As StructExcel
    '------------------

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

#Region "Najosnovno"

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function    'ImaDodOpc

    Protected Overrides Function DaliMozePak() As Boolean
        Return True
    End Function    'DaliMozePak

#End Region

#Region "Kreiranje na ekran"

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("a-impartexcelweld", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        'pocetok - pole vo koe e patekata za import
        NovContainer(pnlLev)
        NovBezGroup()
        KonfPrvGoreY = 5
        NovGroup(grboxOpc)

        DodPole(EkranOpst.PrefixNeKod & "File", 22, lblPateka, txtPatekaExcel)
        lblPateka.AutoSize = True

        PatekaZaFajlovi = "c:\"
        txtPatekaExcel.Font = New Font(TekProm.fontTekNum, 9)
        txtPatekaExcel.Text = PatekaZaFajlovi
        txtPatekaExcel.Location = New Point(txtPatekaExcel.Location.X - 100, txtPatekaExcel.Location.Y)
        txtPatekaExcel.Height += 15

        DodPoleDesnoBezLbl(6, cmdBrowFile, lblPateka, 30)
        With cmdBrowFile
            .Text = "..."
            .BackColor = Color.LightGray
            .TabStop = False
        End With

        'end
        NadoluTek(0.1)
        ' The INSERT checkbox sits inside the option group; DrugoLoad later sets its text, width
        ' and left edge.
        DodPole("", 2, lblDaliInsert, chkDaliInsert)
        ZavrsiGroup(430)

        DodButtonMe("prazen", 15, cmdImportNew)
        With cmdImportNew
            .Height += 20
            .Top += 3
            .TabStop = False
            .Visible = False
        End With

        ' The grid is added straight to the form; its size and position are set in DrugoLoad, once
        ' the group box has its final bounds.
        Me.Controls.Add(grd_Data)

        ' These calls create the column checkboxes on the form; PostaviCheckBox later overwrites
        ' their position and width.
        DodPoleMe("", 2, lblDaliInsert, chkImeArt)
        DodPoleMe("", 2, lblDaliInsert, chkEdMera)
        DodPoleMe("", 2, lblDaliInsert, chkProizvoditel)
        DodPoleMe("", 2, lblDaliInsert, chkTarifa)
        DodPoleMe("", 2, lblDaliInsert, chkAmbalaza)
        DodPoleMe("", 2, lblDaliInsert, chkKomPak)
        DodPoleMe("", 2, lblDaliInsert, chkTranPak)
        DodPoleMe("", 2, lblDaliInsert, chkTransPal)
        DodPoleMe("", 2, lblDaliInsert, chkDimArt)
        DodPoleMe("", 2, lblDaliInsert, chkDimKomPak)
        DodPoleMe("", 2, lblDaliInsert, chkDimPaleta)

        DodPoleMe(EkranOpst.PrefixNeKod & "#", 15, lblBrojac, lbltxtBrojac)
        NadoluTekMe(0.3)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 10)
        TekstPoraki.Height -= 50
        TekstPoraki.Top += 20

        ' The grid spans 980 of the 1024 pixel form width and sits 20 pixels under the option
        ' group.
        Me.Width = 1024
        grd_Data.Width = 980
        grd_Data.Height = 300
        grd_Data.ReadOnly = True
        grd_Data.Top = grboxOpc.Bottom + 20
        grd_Data.Left = grboxOpc.Left

        ' The counter labels follow the grid; the later assignment of +10 is the one that stays.
        lblBrojac.Top = grd_Data.Bottom + 15
        lbltxtBrojac.Top = grd_Data.Bottom + 15

        chkDaliInsert.Text = "INSERT"
        chkDaliInsert.Width = 150
        chkDaliInsert.Font = New Font(TekProm.fontTekNum, 9, FontStyle.Bold)
        chkDaliInsert.Left = grboxOpc.Left + 30
        chkDaliInsert.BringToFront()

        lblBrojac.Top = grd_Data.Bottom + 10
        lbltxtBrojac.Top = grd_Data.Bottom + 10
        ' Must run after the group box has its bounds, because the checkboxes are placed from its
        ' right edge and top.
        PostaviCheckBox()

        DefKontrola()
    End Sub
    ''' <summary>
    ''' Sets the labels, checks every column box and places the boxes in three rows to the right of
    ''' the option group, each 114 pixels wide. With the group's right edge at R, the first row
    ''' starts at R + 10 and steps by 114, so its fifth box begins at R + 466. The second row is 20
    ''' pixels lower, and the third row, 40 pixels lower, holds only chkKomPak.
    ''' </summary>
    Private Sub PostaviCheckBox()
        chkImeArt.Text = "Ime Art."
        chkEdMera.Text = "Ed.Mera"
        chkProizvoditel.Text = "Proizvoditel"
        chkTarifa.Text = "Tarifa"
        chkAmbalaza.Text = "Ambala`a"
        chkKomPak.Text = "Komerc.Pak."
        chkTranPak.Text = "Trans.Pak."
        chkTransPal.Text = "Trans.Pal."
        chkDimArt.Text = "Dimenz.Art."
        chkDimKomPak.Text = "Dimenz.Pak."
        chkDimPaleta.Text = "Dimenz.Pal."
        chkImeArt.Checked = True
        chkEdMera.Checked = True
        chkProizvoditel.Checked = True
        chkTarifa.Checked = True
        chkAmbalaza.Checked = True
        chkKomPak.Checked = True
        chkTranPak.Checked = True
        chkTransPal.Checked = True
        chkDimArt.Checked = True
        chkDimKomPak.Checked = True
        chkDimPaleta.Checked = True

        Dim wPocY, wPocX, wWidth As Integer
        wPocX = grboxOpc.Right + 10
        '-------------
        wWidth = 114

        chkImeArt.Top = grboxOpc.Top
        chkImeArt.Left = wPocX
        chkImeArt.Width = wWidth

        wPocX += wWidth

        chkEdMera.Top = grboxOpc.Top
        chkEdMera.Left = wPocX
        chkEdMera.Width = wWidth

        wPocX += wWidth

        chkProizvoditel.Top = grboxOpc.Top
        chkProizvoditel.Left = wPocX
        chkProizvoditel.Width = wWidth

        wPocX += wWidth

        chkTarifa.Top = grboxOpc.Top
        chkTarifa.Left = wPocX
        chkTarifa.Width = wWidth

        wPocX += wWidth

        chkAmbalaza.Top = grboxOpc.Top
        chkAmbalaza.Left = wPocX
        chkAmbalaza.Width = wWidth

        '********************************************
        wPocY = grboxOpc.Top + 20
        wPocX = grboxOpc.Right + 10

        chkTranPak.Top = wPocY
        chkTranPak.Left = wPocX
        chkTranPak.Width = wWidth

        wPocX += wWidth

        chkTransPal.Top = wPocY
        chkTransPal.Left = wPocX
        chkTransPal.Width = wWidth

        wPocX += wWidth

        chkDimArt.Top = wPocY
        chkDimArt.Left = wPocX
        chkDimArt.Width = wWidth

        wPocX += wWidth

        chkDimKomPak.Top = wPocY
        chkDimKomPak.Left = wPocX
        chkDimKomPak.Width = wWidth

        wPocX += wWidth

        chkDimPaleta.Top = wPocY
        chkDimPaleta.Left = wPocX
        chkDimPaleta.Width = wWidth

        wPocY = grboxOpc.Top + 40
        wPocX = grboxOpc.Right + 10

        chkKomPak.Top = wPocY
        chkKomPak.Left = wPocX
        chkKomPak.Width = wWidth

    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 620
    End Function

#End Region


#Region "Obrabotki"
    ''' <summary>
    ''' Writes whatever the last browse read. If nothing has been read yet, the array is Nothing,
    ''' UBound raises inside ZapisiVoGrid, and its catch shows the exception text.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()

        lbltxtBrojac.Text = ""
        lbltxtNestoGledaj.Text = ""
        ZapisiVoGrid(wImport)

        DefKontrola()
    End Sub
    Private Sub DefKontrola()
    End Sub

    ''' <summary>
    ''' Runs the whole read: choose a file, build a fresh table, fill it from the sheet, then bind
    ''' it to the grid. Cancelling the dialog leaves the previous table and array untouched.
    ''' </summary>
    Private Sub cmdBrowFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdBrowFile.Click
        With dirBrowser
            .RestoreDirectory = True
            .FileName = ""
            ' The wildcard patterns also match other extensions that begin with .xls, such as
            ' .xlsm.
            .Filter = "Excel files (*.xls;*.xlsx)|*.xls*;*.xlsx*"
            If .ShowDialog() = DialogResult.OK Then
                txtPatekaExcel.Text = .FileName
                Dim ds As DataSet
                ' Fills ds ByRef with a new one-table DataSet; ProtrcajZapameti then adopts that
                ' table as wTabela.
                FormirajSporedbenaTabela("ImpArt", ds)
                grd_Data.CaptionText = .FileName

                Dim jp As New JaviPor(JaviPor.OpasNivo.ProcesiranjeVoTek, Me, JaviPor.JaviDodOpc.Nisto)
                jp.Javi()
                ProtrcajZapameti(txtPatekaExcel.Text.Trim, ds, wImport)

                jp.Brisi()

                ' Rebinding is needed because ProtrcajZapameti replaced the wTabela reference, and
                ' the grid would otherwise keep showing the old table.
                grd_Data.DataSource = wTabela
                grd_Data.Refresh()
            End If
        End With
    End Sub

    Private Function PostoiSlika(ByVal Dir As String, ByVal Files() As String, ByVal Sifra As String, ByRef File As String) As Boolean
        For j As Integer = 0 To Files.Length - 1
            If Sifra.Trim = System.IO.Path.GetFileNameWithoutExtension(Files(j).Trim) Then
                File = Files(j).Trim
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Writes each table row to the database, one transaction per row, so a failing row is rolled
    ''' back alone and earlier rows stay committed. The array argument is only checked for
    ''' emptiness: after a read with no data rows its upper bound is -1 and nothing is written.
    ''' Successes are counted and errors are appended to TekstPoraki. Each row's Status gets
    ''' INSERT-&gt; plus the returned code, UPDATE, or the error text.
    ''' </summary>
    Private Sub ZapisiVoGrid(ByVal wImport() As StructExcel)
        Dim cmd As New SqlClient.SqlCommand
        Dim Transakcija As SqlClient.SqlTransaction
        Dim dir As String
        Dim Files() As String
        Dim wNestoPoraka As String
        Dim Sifra_Art As String

        Try
            Dim i As Integer
            Dim brojVneseni As Integer = 0
            i = UBound(wImport)
            If i < 0 Then Return

            dir = System.IO.Path.GetDirectoryName(txtPatekaExcel.Text.Trim) & "\"
            Files = System.IO.Directory.GetFiles(dir, "*.*")
            wNestoPoraka = ""
            Dim daliInesrtUpdate As Boolean = False
            Sifra_Art = ""
            Dim InsertUpdate As Integer = 0
            ' D when the INSERT box is checked, otherwise N; passed through as @DaliMozeInsert.
            Dim bssOpcija As String = "N"

            TekstPoraki.Text = ""
            If chkDaliInsert.Checked = True Then bssOpcija = "D"

            ' The same SqlCommand serves every row; UPSERTArtikal clears its parameters on each
            ' call.
            For Each Red As DataRow In wTabela.Rows
                Transakcija = cn.BeginTransaction
                ' DataTable falls back to a case-insensitive column lookup when there is no exact
                ' match, so Barkod finds the BarKod column.
                daliInesrtUpdate = UPSERTArtikal(Konv.ObjVoStr(Red("Barkod")), Konv.ObjVoStr(Red("ImeArt")), Konv.ObjVoStr(Red("EdMera")),
                                                Konv.ObjVoStr(Red("Proizvoditel")), Konv.ObjVoStr(Red("Tarifa")), Konv.ObjVoStr(Red("Ambalaza")),
                                                Konv.ObjVoStr(Red("KomercPak")), Konv.ObjVoStr(Red("TransPak")), Konv.ObjVoStr(Red("TransPakPaleta")),
                                                Konv.ObjVoDec(Red("VisinaArt")), Konv.ObjVoDec(Red("SirinaArt")), Konv.ObjVoDec(Red("DolzinaArt")),
                                                Konv.ObjVoDec(Red("VisinaPak")), Konv.ObjVoDec(Red("SirinaPak")), Konv.ObjVoDec(Red("DolzinaPak")),
                                                Konv.ObjVoDec(Red("VisinaPal")), Konv.ObjVoDec(Red("SirinaPal")), Konv.ObjVoDec(Red("DolzinaPal")),
                                                cmd, wNestoPoraka, Transakcija, Sifra_Art, InsertUpdate, bssOpcija)
                If daliInesrtUpdate = True Then
                    Transakcija.Commit()

                    brojVneseni += 1
                    ' 1 and 2 are the codes the procedure returns in @UpdateInsert. Any other
                    ' value still counts as a success but leaves Status unchanged.
                    If InsertUpdate = 1 Then
                        Red("status") = "INSERT-> " & Konv.ObjVoStr(Sifra_Art)
                    ElseIf InsertUpdate = 2 Then
                        Red("status") = "UPDATE"
                    End If
                Else
                    ' On failure the message goes both into the message text and into the row's
                    ' Status, so the grid shows which barcode failed.
                    Transakcija.Rollback()
                    TekstPoraki.Text &= wNestoPoraka & vbNewLine
                    Red("status") = wNestoPoraka
                End If
                ' Lets the grid repaint the new Status values while the loop runs.
                Application.DoEvents()
            Next
            ' The success text appears only when no row added an error message.
            If TekstPoraki.Text = "" Then TekstPoraki.Text = resTek.GetStrRob("uspesno")
            lbltxtBrojac.Text = resTek.GetStrRob("vneseni-stavki") & ": " & Konv.ObjVoStr(brojVneseni)
        Catch ex As Exception
            ' A completed SqlTransaction reports no Connection, so this rolls back only a
            ' transaction that was still open when the exception hit.
            If Transakcija IsNot Nothing AndAlso Transakcija.Connection IsNot Nothing Then Transakcija.Rollback()
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the file in a new Excel instance through automation and reads the first worksheet from
    ''' row 2. For each data row it fills one StructExcel from columns 1 to 18 and adds a matching
    ''' row to the table. A row counts as data only when column 1 starts with a digit; every other
    ''' row counts as blank. The blank counter starts at 3, so three blank rows at the very top end
    ''' the read, while after any data row six in a row are needed. Results come back through acImp
    ''' and wTabela, not through a return value.
    ''' </summary>
    Private Function ProtrcajZapameti(ByVal wImeFile As String, ByVal dsTabela As DataSet, ByRef acImp() As StructExcel) As Boolean
        Dim AZC As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        Dim xlApp As Excel.Application = New Excel.ApplicationClass
        Dim xlWorkBook As Excel.Workbook
        Dim xlWorkSheet As Excel.Worksheet
        Dim r As Excel.Range
        Dim a As StructExcel()
        Dim wSifra As String
        Dim red As Integer
        ' Capacity step for acImp. It starts with indexes 0 to 1000 and grows by 1000 whenever the
        ' next index passes the bound; for example, index 1001 grows it to 0 to 2001.
        Dim rasiri = 1000
        Dim b As Integer = -1
        ReDim acImp(rasiri)
        Dim wBrojPrazniRedici As Integer = 3

        ' Clears the rows of the previously bound table, then switches wTabela to the freshly
        ' built one.
        wTabela.Clear()
        wTabela = dsTabela.Tables(0)

        Dim fMyFormatProviderNumber As System.Threading.Thread = System.Threading.Thread.CurrentThread
        ' Reading runs under en-US, so culture-dependent conversion of cell values uses that
        ' culture's formats. The caller's culture is saved in AZC and restored in Finally.
        fMyFormatProviderNumber.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        Try
            xlWorkBook = xlApp.Workbooks.Open(wImeFile)
            xlWorkSheet = CType(xlWorkBook.Worksheets(1), Excel.Worksheet)

            ' Rows.Count is the full height of the sheet, not the used range, so the loop ends
            ' through the blank-row rule.
            Dim dimensionRows As Integer = xlWorkSheet.Rows.Count
            Dim dimensionColumns As Integer = xlWorkSheet.Columns.Count
            ' Number of columns read per row, matching the 18 cases in DodajPoleVoAc_Tip2.
            Dim zacuvajRed As Integer = 18
            Dim zacuvajTipArtSiroverial As String = ""
            Dim zacuvajTipNapTeksCel As String = ""
            Dim wPrvTekst As Integer = 1
            Dim MinLen As Integer = 50
            ReDim a(MinLen)
            For red = 2 To dimensionRows
                r = CType(xlWorkSheet.Cells(red, 1), Excel.Range)
                wSifra = Konv.ObjVoStr(r.Value()).Trim
                ' Empty cells, header text and codes starting with a letter all count as blank;
                ' only the first character is tested.
                If wSifra = "" OrElse Char.IsDigit(Convert.ToChar(wSifra.Substring(0, 1))) = False Then
                    wBrojPrazniRedici += 1
                    If wBrojPrazniRedici > 5 Then Exit For
                    GoTo SledenRed
                Else
                    wBrojPrazniRedici = 0
                End If

                b += 1
                If b > rasiri Then
                    rasiri += 1000
                    ReDim Preserve acImp(rasiri)
                End If

                For kolona As Integer = 1 To zacuvajRed
                    r = CType(xlWorkSheet.Cells(red, kolona), Excel.Range)
                    ' Passes the raw cell value; DodajPoleVoAc_Tip2 converts it to a string or a
                    ' decimal through Konv.
                    DodajPoleVoAc_Tip2(acImp(b), kolona, r.Value())
                Next
                Dim Nov As DataRow = wTabela.NewRow()
                With Nov
                    ' These column names must match those created in FormirajSporedbenaTabela.
                    .Item("BarKod") = acImp(b).BarKod.Trim
                    .Item("ImeArt") = acImp(b).ImeArt.Trim
                    .Item("EdMera") = acImp(b).EdMera.Trim
                    .Item("Proizvoditel") = acImp(b).Proizvoditel.Trim
                    .Item("Tarifa") = acImp(b).Tarifa.Trim
                    .Item("Ambalaza") = acImp(b).Ambalaza.Trim
                    .Item("KomercPak") = acImp(b).KomercPak.Trim
                    .Item("TransPak") = acImp(b).TransPak.Trim
                    .Item("TransPakPaleta") = acImp(b).TransPakPaleta.Trim
                    .Item("VisinaArt") = Konv.ObjVoDec(acImp(b).VisinaArt)
                    .Item("SirinaArt") = Konv.ObjVoDec(acImp(b).SirinaArt)
                    .Item("DolzinaArt") = Konv.ObjVoDec(acImp(b).DolzinaArt)
                    .Item("VisinaPak") = Konv.ObjVoDec(acImp(b).VisinaPak)
                    .Item("SirinaPak") = Konv.ObjVoDec(acImp(b).SirinaPak)
                    .Item("DolzinaPak") = Konv.ObjVoDec(acImp(b).DolzinaPak)
                    .Item("VisinaPal") = Konv.ObjVoDec(acImp(b).VisinaPal)
                    .Item("SirinaPal") = Konv.ObjVoDec(acImp(b).SirinaPal)
                    .Item("DolzinaPal") = Konv.ObjVoDec(acImp(b).DolzinaPal)
                End With
                wTabela.Rows.Add(Nov)
                Application.DoEvents()
' Skipped rows also jump here, so the counter shows the sheet row just visited, whether or not it
' held data.
SledenRed:
                lbltxtBrojac.Text = Konv.ObjVoStr(red)
                Application.DoEvents()
            Next

            ' Trims the array to the rows actually read. With no data rows b is -1, the array
            ' becomes empty, and ZapisiVoGrid treats that as nothing to do.
            ReDim Preserve acImp(b)

        Catch ex As Exception
            ' A failure stops the read but keeps the rows already added to wTabela. acImp keeps
            ' its padded size, because the trim above is skipped.
            MessageBox.Show(ex.Message)
        Finally
            ' The workbook is closed without saving and released before Excel quits. The forced
            ' collection lets the runtime finalize any remaining COM wrappers so the Excel process
            ' can end.
            If xlWorkBook IsNot Nothing Then
                xlWorkBook.Close(False)
                NAR(xlWorkBook)
            End If
            xlApp.Quit()
            NAR(xlApp)                          ' release the Application object
            System.GC.Collect()
            System.GC.WaitForPendingFinalizers()
            System.Threading.Thread.CurrentThread.CurrentCulture = AZC
        End Try
    End Function
    ''' <summary>
    ''' Releases a COM wrapper repeatedly until its reference count reaches zero; any exception from
    ''' the release is ignored.
    ''' </summary>
    Private Sub NAR(ByVal o As Object)
        Try
            While (System.Runtime.InteropServices.Marshal.ReleaseComObject(o) > 0)
            End While
        Catch
        Finally
            o = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Builds a new DataSet with one table named wImeTabela. Status comes first, then nine text
    ''' columns and nine decimal columns in the sheet's column order. These names are the keys used
    ''' later by ProtrcajZapameti and ZapisiVoGrid.
    ''' </summary>
    Private Sub FormirajSporedbenaTabela(ByVal wImeTabela As String, ByRef dsTekTabela As DataSet)
        dsTekTabela = New DataSet
        Dim wPomColumn As DataColumn
        '-------------------- TEK tab --------------------
        Dim tTek As New DataTable(wImeTabela)
        dsTekTabela.Tables.Add(tTek)

        wPomColumn = New DataColumn("Status", GetType(String))
        tTek.Columns.Add(wPomColumn)

        wPomColumn = New DataColumn("BarKod", GetType(String))
        tTek.Columns.Add(wPomColumn)

        wPomColumn = New DataColumn("ImeArt", GetType(String))
        tTek.Columns.Add(wPomColumn)

        wPomColumn = New DataColumn("EdMera", GetType(String))
        tTek.Columns.Add(wPomColumn)

        wPomColumn = New DataColumn("Proizvoditel", GetType(String))
        tTek.Columns.Add(wPomColumn)

        wPomColumn = New DataColumn("Tarifa", GetType(String))
        tTek.Columns.Add(wPomColumn)

        wPomColumn = New DataColumn("Ambalaza", GetType(String))
        tTek.Columns.Add(wPomColumn)

        wPomColumn = New DataColumn("KomercPak", GetType(String))
        tTek.Columns.Add(wPomColumn)

        wPomColumn = New DataColumn("TransPak", GetType(String))
        tTek.Columns.Add(wPomColumn)

        wPomColumn = New DataColumn("TransPakPaleta", GetType(String))
        tTek.Columns.Add(wPomColumn)

        wPomColumn = New DataColumn("VisinaArt", GetType(Decimal))
        tTek.Columns.Add(wPomColumn)

        wPomColumn = New DataColumn("SirinaArt", GetType(Decimal))
        tTek.Columns.Add(wPomColumn)

        wPomColumn = New DataColumn("DolzinaArt", GetType(Decimal))
        tTek.Columns.Add(wPomColumn)

        wPomColumn = New DataColumn("VisinaPak", GetType(Decimal))
        tTek.Columns.Add(wPomColumn)

        wPomColumn = New DataColumn("SirinaPak", GetType(Decimal))
        tTek.Columns.Add(wPomColumn)

        wPomColumn = New DataColumn("DolzinaPak", GetType(Decimal))
        tTek.Columns.Add(wPomColumn)

        wPomColumn = New DataColumn("VisinaPal", GetType(Decimal))
        tTek.Columns.Add(wPomColumn)

        wPomColumn = New DataColumn("SirinaPal", GetType(Decimal))
        tTek.Columns.Add(wPomColumn)

        wPomColumn = New DataColumn("DolzinaPal", GetType(Decimal))
        tTek.Columns.Add(wPomColumn)

    End Sub
    ''' <summary>
    ''' Stores one cell value into the field for its 1-based sheet column. Columns 1 to 9 become
    ''' strings and columns 10 to 18 become decimals; any other column number changes nothing.
    ''' </summary>
    Private Function DodajPoleVoAc_Tip2(ByRef wImpArt As StructExcel, ByVal wKoePole As Integer, ByVal wVredn As Object) As Boolean
        If wKoePole = 1 Then
            wImpArt.BarKod = Konv.ObjVoStr(wVredn)
        ElseIf wKoePole = 2 Then
            wImpArt.ImeArt = Konv.ObjVoStr(wVredn)
        ElseIf wKoePole = 3 Then
            wImpArt.EdMera = Konv.ObjVoStr(wVredn)
        ElseIf wKoePole = 4 Then
            wImpArt.Proizvoditel = Konv.ObjVoStr(wVredn)
        ElseIf wKoePole = 5 Then
            wImpArt.Tarifa = Konv.ObjVoStr(wVredn)
        ElseIf wKoePole = 6 Then
            wImpArt.Ambalaza = Konv.ObjVoStr(wVredn)
        ElseIf wKoePole = 7 Then
            wImpArt.KomercPak = Konv.ObjVoStr(wVredn)
        ElseIf wKoePole = 8 Then
            wImpArt.TransPak = Konv.ObjVoStr(wVredn)
        ElseIf wKoePole = 9 Then
            wImpArt.TransPakPaleta = Konv.ObjVoStr(wVredn)
        ElseIf wKoePole = 10 Then
            wImpArt.VisinaArt = Konv.ObjVoDec(wVredn)
        ElseIf wKoePole = 11 Then
            wImpArt.SirinaArt = Konv.ObjVoDec(wVredn)
        ElseIf wKoePole = 12 Then
            wImpArt.DolzinaArt = Konv.ObjVoDec(wVredn)
        ElseIf wKoePole = 13 Then
            wImpArt.VisinaPak = Konv.ObjVoDec(wVredn)
        ElseIf wKoePole = 14 Then
            wImpArt.SirinaPak = Konv.ObjVoDec(wVredn)
        ElseIf wKoePole = 15 Then
            wImpArt.DolzinaPak = Konv.ObjVoDec(wVredn)
        ElseIf wKoePole = 16 Then
            wImpArt.VisinaPal = Konv.ObjVoDec(wVredn)
        ElseIf wKoePole = 17 Then
            wImpArt.SirinaPal = Konv.ObjVoDec(wVredn)
        ElseIf wKoePole = 18 Then
            wImpArt.DolzinaPal = Konv.ObjVoDec(wVredn)
        End If
    End Function

    Private Function UPSERTArtikal(ByVal BarKod As String, ByVal ImeArt As String, ByVal EdMera As String, ByVal Proizvoditel As String,
                                   ByVal Tarifa As String, ByVal Ambalaza As String, ByVal KomercPak As String, ByVal TransPak As String,
                                   ByVal TransPakPaleta As String, ByVal VisinaArt As Decimal, ByVal SirinaArt As Decimal, ByVal DolzinaArt As Decimal,
                                   ByVal VisinaPak As Decimal, ByVal SirinaPak As Decimal, ByVal DolzinaPak As Decimal,
                                   ByVal VisinaPal As Decimal, ByVal SirinaPal As Decimal, ByVal DolzinaPal As Decimal,
                                   ByRef cmd As SqlClient.SqlCommand, ByRef Poraka As String, ByVal Transakcija As SqlClient.SqlTransaction,
                                   ByRef Sifra_Art As String, ByRef InsertUpdate As Integer, ByVal DaliInsert As String) As Boolean

        UPSERTArtikal = False
        Try
            With cmd
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutOgromen()
                .CommandType = CommandType.StoredProcedure
                .Transaction = Transakcija
                .CommandText = "sp_UPSERTImportArt"

                ' The command object is shared across rows, so the previous row's parameters must
                ' be removed before this row's are added.
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Nom", BarKod))

                ' The blank checks use Trim, so a cell holding only spaces counts as blank.
                If chkImeArt.Checked = True AndAlso ImeArt.Trim <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@ImeArt", ImeArt))
                If chkEdMera.Checked = True AndAlso EdMera.Trim <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@EdMera", EdMera))
                If chkProizvoditel.Checked = True AndAlso Proizvoditel.Trim <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Proizvoditel", Proizvoditel))
                If chkTarifa.Checked = True AndAlso Tarifa.Trim <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tar", Tarifa))
                If chkAmbalaza.Checked = True AndAlso Ambalaza.Trim <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Ambalaza", Ambalaza))
                ' These three text columns are converted to integers before they are sent.
                If chkKomPak.Checked = True AndAlso KomercPak.Trim <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@ImaKomerc", Konv.ObjVoInt(KomercPak)))
                If chkTranPak.Checked = True AndAlso TransPak.Trim <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@ImaBroevi", Konv.ObjVoInt(TransPak)))
                If chkTransPal.Checked = True AndAlso TransPakPaleta.Trim <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@ImaPaleta", Konv.ObjVoInt(TransPakPaleta)))

                If chkDimArt.Checked = True Then
                    ' Article dimensions are multiplied by 10 and sent as integers, so 12.5
                    ' becomes 125. Package and pallet values below are sent as decimals unchanged.
                    If VisinaArt <> 0 Then .Parameters.Add(New SqlClient.SqlParameter("@Visina", Konv.ObjVoInt(VisinaArt * 10)))
                    If SirinaArt <> 0 Then .Parameters.Add(New SqlClient.SqlParameter("@Sirina", Konv.ObjVoInt(SirinaArt * 10)))
                    If DolzinaArt <> 0 Then .Parameters.Add(New SqlClient.SqlParameter("@Dolzina", Konv.ObjVoInt(DolzinaArt * 10)))
                End If
                If chkDimKomPak.Checked = True Then
                    If VisinaPak <> 0 Then .Parameters.Add(New SqlClient.SqlParameter("@Paket_Visina", Konv.ObjVoDec(VisinaPak)))
                    If SirinaPak <> 0 Then .Parameters.Add(New SqlClient.SqlParameter("@Paket_Sirina", Konv.ObjVoDec(SirinaPak)))
                    If DolzinaPak <> 0 Then .Parameters.Add(New SqlClient.SqlParameter("@Paket_Dolzina", Konv.ObjVoDec(DolzinaPak)))
                End If
                If chkDimPaleta.Checked = True Then
                    If VisinaPal <> 0 Then .Parameters.Add(New SqlClient.SqlParameter("@Paleta_Visina", Konv.ObjVoDec(VisinaPal)))
                    If SirinaPal <> 0 Then .Parameters.Add(New SqlClient.SqlParameter("@Paleta_Sirina", Konv.ObjVoDec(SirinaPal)))
                    If DolzinaPal <> 0 Then .Parameters.Add(New SqlClient.SqlParameter("@Paleta_Dolzina", Konv.ObjVoDec(DolzinaPal)))
                End If

                .Parameters.Add(New SqlClient.SqlParameter("@DaliMozeInsert", DaliInsert))
                ' Output parameters: a code of up to 20 characters and the insert or update
                ' indicator, both read after execution.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", SqlDbType.VarChar, 20))
                .Parameters("@Sifra_Art").Direction = ParameterDirection.Output
                .Parameters("@Sifra_Art").Value = ""

                .Parameters.Add(New SqlClient.SqlParameter("@UpdateInsert", SqlDbType.Int))
                .Parameters("@UpdateInsert").Direction = ParameterDirection.Output

                ' The output values are read only after a successful execution. If it throws,
                ' Sifra_Art and InsertUpdate keep whatever values the caller passed in.
                .ExecuteNonQuery()
                Sifra_Art = Konv.ObjVoStr(.Parameters("@Sifra_Art").Value)
                InsertUpdate = Konv.ObjVoInt(.Parameters("@UpdateInsert").Value)
                UPSERTArtikal = True
            End With
        Catch ex As Exception
            UPSERTArtikal = False
            Poraka = BarKod & "->  " & ex.ToString
        End Try

    End Function
    ''' <summary>
    ''' With True, checks and locks every column checkbox, so every field that has a value is sent.
    ''' With False, it only unlocks them and leaves their checked state as it is.
    ''' </summary>
    Private Sub CheckALL(ByVal DaliInsert As Boolean)
        If DaliInsert = True Then
            chkImeArt.Checked = True
            chkEdMera.Checked = True
            chkProizvoditel.Checked = True
            chkTarifa.Checked = True
            chkAmbalaza.Checked = True
            chkKomPak.Checked = True
            chkTranPak.Checked = True
            chkTransPal.Checked = True
            chkDimArt.Checked = True
            chkDimKomPak.Checked = True
            chkDimPaleta.Checked = True

            chkImeArt.Enabled = False
            chkEdMera.Enabled = False
            chkProizvoditel.Enabled = False
            chkTarifa.Enabled = False
            chkAmbalaza.Enabled = False
            chkKomPak.Enabled = False
            chkTranPak.Enabled = False
            chkTransPal.Enabled = False
            chkDimArt.Enabled = False
            chkDimKomPak.Enabled = False
            chkDimPaleta.Enabled = False
        Else
            chkImeArt.Enabled = True
            chkEdMera.Enabled = True
            chkProizvoditel.Enabled = True
            chkTarifa.Enabled = True
            chkAmbalaza.Enabled = True
            chkKomPak.Enabled = True
            chkTranPak.Enabled = True
            chkTransPal.Enabled = True
            chkDimArt.Enabled = True
            chkDimKomPak.Enabled = True
            chkDimPaleta.Enabled = True

        End If
    End Sub

    ''' <summary>
    ''' Fires on every change of the INSERT box, including changes made in code.
    ''' </summary>
    Private Sub chkDaliInsert_CheckedChanged(sender As Object, e As EventArgs) Handles chkDaliInsert.CheckedChanged
        If chkDaliInsert.Checked = True Then
            CheckALL(True)
        Else
            CheckALL(False)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' One sheet row. The fields follow sheet columns 1 to 18 in declaration order, as mapped by
    ''' DodajPoleVoAc_Tip2.
    ''' </summary>
    Public Structure StructExcel
        Public BarKod As String
        Public ImeArt As String
        Public EdMera As String
        Public Proizvoditel As String
        Public Tarifa As String
        Public Ambalaza As String
        Public KomercPak As String
        Public TransPak As String
        Public TransPakPaleta As String
        Public VisinaArt As Decimal
        Public SirinaArt As Decimal
        Public DolzinaArt As Decimal
        Public VisinaPak As Decimal
        Public SirinaPak As Decimal
        Public DolzinaPak As Decimal
        Public VisinaPal As Decimal
        Public SirinaPal As Decimal
        Public DolzinaPal As Decimal
    End Structure

End Class
