' Exports, for a chosen date range, the result sets of a stored procedure to a two-sheet Excel
' workbook in a folder the user picks. The overridden base hooks draw the form and set defaults,
' and IzvrsiObrabotka runs Eksportiraj. Eksportiraj checks the path, creates the folder if needed,
' fills a DataSet from the database and hands it to ZacuvajExcel1. ZacuvajExcel1 needs at least
' two tables: it writes the first to "Customer Master Data" and the second to "Invoice Data" one
' column at a time through CreateArray, saves, then closes Excel and releases its COM objects
' through Osl_COM_Obj. ZacuvajExcel writes the same two sheets cell by cell, and all status and
' error text goes to TekstPoraki.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Runtime.InteropServices

Public Class ObrExportCALNORELCydelix

    ''' <summary>
    ''' Default export folder. NacrtajEkran sets it and copies it into the path box; the browse
    ''' button changes only the box, not this field.
    ''' </summary>
    Private PatekaZaFajlovi As String
    ''' <summary>
    ''' Fixed workbook name. Eksportiraj joins it to the chosen folder, so each export replaces the
    ''' earlier file of that name in that folder.
    ''' </summary>
    Private bImeFajl As String = "Cydelix.xls"

    Public Sub New(ByVal AktMoznost As String)
        ' AktMoznost is passed to the base constructor unchanged, and the form controls are
        ' created only after the base part is built.
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Lays out two date fields in a group, then the path box with a "..." browse button to its
    ''' right. The box is moved 100 pixels left and made 15 pixels taller after DodPole has placed
    ''' it.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("", 380, tekProm.fontTekNum, 9, 960)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)
        NovContainer(pnlLev)

        NadoluTekMe(0.01)
        NovGroup(grpBox)

        DodPole("m-datod", 8, lblDatumOd, txtDatumOd)
        DodPole("m-datdo", 8, lblDatumDo, txtDatumDo)

        NadoluTekMe(0.1)
        DodPole("izbor-folder", 22, lblPateka, txtPatekaExport)
        lblPateka.AutoSize = True

        PatekaZaFajlovi = "C:\Cydelix\"
        txtPatekaExport.Font = New System.Drawing.Font(tekProm.fontTekNum, 9)
        txtPatekaExport.Text = PatekaZaFajlovi
        txtPatekaExport.Location = New Point(txtPatekaExport.Location.X - 100, txtPatekaExport.Location.Y)
        txtPatekaExport.Height += 15

        DodPoleDesnoBezLbl(3, cmdBrowFile, lblPateka, 30)
        With cmdBrowFile
            .Text = "..."
            .BackColor = System.Drawing.Color.LightGray
            .TabStop = False
        End With

        ZavrsiGroup(400)

        NovContainer(pnlDesen)

        DefContainer()

    End Sub

    ''' <summary>
    ''' Puts focus on the start date and fills it from DatVre.PrvDatumGod for today's date.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtDatumOd
        txtDatumOd.Value = DatVre.PrvDatumGod(Today)
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function

    ''' <summary>
    ''' After confirmation, focus goes back to the start date so a new range can be entered.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtDatumOd
    End Sub

    Protected Overrides Sub IzvrsiObrabotka()
        Eksportiraj()
    End Sub

    Private Sub Eksportiraj()

        Dim Cmd As New SqlCommand
        Dim sdaEksportira As New SqlDataAdapter
        Dim dsEksportira As New DataSet
        Dim bPateka As String = txtPatekaExport.Text

        TekstPoraki.Text = ""

        ' An empty path stops the export before any database call. The default folder is put back
        ' in the box so the next run has a path.
        If bPateka = "" Then
            TekstPoraki.Text = "MORA DA VNESETE PATEKA ZA EKSPORTOT!!!"
            txtPatekaExport.Text = "C:\Cydelix\"
            Exit Sub
        End If

        ' CreateDirectory also builds any missing parent folders, so a path like "C:\A\B\" works
        ' when only "C:\" exists.
        If (Not System.IO.Directory.Exists(txtPatekaExport.Text)) Then
            System.IO.Directory.CreateDirectory(txtPatekaExport.Text)
        End If

        Try
            With Cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodatociEksport_Cydelix"
                .Parameters.Clear()
                ' Both dates are sent to the stored procedure. Its result sets become Tables(0)
                ' and Tables(1) of the DataSet, in the order it returns them.
                .Parameters.Add(New SqlParameter("@Datum_Od", txtDatumOd.Value))
                .Parameters.Add(New SqlParameter("@Datum_Do", txtDatumDo.Value))
            End With

            sdaEksportira.SelectCommand = Cmd
            sdaEksportira.Fill(dsEksportira)

        Catch exEksporit As Exception
            ' A failed query reports failure and ends the export before any file is deleted or
            ' written.
            TekstPoraki.Text = "Neuspe{no eksportirani podatoci"
            Exit Sub
        End Try

        Try
            ' The file name is always "Cydelix.xls" inside the chosen folder.
            ZacuvajExcel1(dsEksportira, Path.Combine(bPateka, bImeFajl))
        Catch exEksporit As Exception
            ' ZacuvajExcel1 handles errors inside its own Try. This catch covers the steps before
            ' that Try, such as File.Delete failing on a file that is open elsewhere.
            TekstPoraki.Text = "Neuspe{no eksportirani podatoci"
        End Try

    End Sub

    Public Sub ZacuvajExcel(ByVal dsEksport As DataSet, ByVal pateka As String)

        ' Needs two or more tables and at least one row in the first. An empty second table is
        ' allowed.
        If (dsEksport Is Nothing) OrElse (dsEksport.Tables.Count < 2) OrElse (dsEksport.Tables.Item(0).Rows.Count < 1) Then
            TekstPoraki.Text = "Nema podatoci za odbraniot period"
            Exit Sub
        End If

        ' The old file is deleted first, so SaveAs does not find an existing file at that path.
        If File.Exists(pateka) Then
            File.Delete(pateka)
        End If

        Dim i As Integer
        Dim objDataTable As DataTable
        Dim objColumn As DataColumn
        Dim objDataRow As DataRow
        Dim lngRowCount As Long
        Dim objWorkBook As Excel.Workbook
        Dim objWorkSheet As Excel.Worksheet
        Dim objExcelApp As Excel.Application
        Dim objRange As Excel.Range
        Dim j As Integer

        Try

            objExcelApp = New Excel.Application
            objExcelApp.SheetsInNewWorkbook = 2
            objWorkBook = objExcelApp.Workbooks.Add
            objWorkSheet = objWorkBook.Sheets(1)

            'First take the populated datatable from the Dataset.
            objDataTable = dsEksport.Tables(0)

            objWorkSheet.Name = "Customer Master Data"

            For i = 0 To objDataTable.Columns.Count - 1
                ' Headers go in row 1 and data starts in row 2, so DataTable row r (counting from
                ' 0) lands in sheet row r + 2.
                objWorkSheet.Cells(1, i + 1) = objDataTable.Columns(i).ColumnName
            Next

            objRange = objWorkSheet.Range(objWorkSheet.Cells(1, 1), objWorkSheet.Cells(1, objDataTable.Columns.Count))

            objRange.Font.Bold = True

            'Get the row count so as to manipulate it later
            lngRowCount = 1
            'Add the rows one by one to the empty workbook

            For Each objDataRow In objDataTable.Rows

                lngRowCount = lngRowCount + 1
                j = 0
                For Each objColumn In objDataTable.Columns
                    j = j + 1
                    ' Each value is trimmed and every "=" is removed, so " =A1 " is written as
                    ' "A1".
                    objWorkSheet.Cells.Item(lngRowCount, j) = Trim(ObjVoStr(objDataRow(objColumn.ColumnName))).Replace("=", "")
                Next
            Next

            'Check for AutoFit
            j = 0
            For Each objColumn In objDataTable.Columns
                j = j + 1
                objRange = objWorkSheet.Range(objWorkSheet.Cells.Item(1, j), objWorkSheet.Cells.Item(1, j))
                objRange.EntireColumn.AutoFit()
                ' Only the first column gets the six-digit format, so the value 42 shows as
                ' 000042.
                If j = 1 Then objRange.EntireColumn.NumberFormat = "000000"
            Next

            objWorkSheet = objWorkBook.Sheets(2)

            objWorkSheet.Name = "Invoice Data"

            'First take the populated datatable from the Dataset.
            objDataTable = dsEksport.Tables(1)

            For i = 0 To objDataTable.Columns.Count - 1
                objWorkSheet.Cells(1, i + 1) = objDataTable.Columns(i).ColumnName
            Next

            objRange = objWorkSheet.Range(objWorkSheet.Cells(1, 1), objWorkSheet.Cells(1, objDataTable.Columns.Count))

            objRange.Font.Bold = True

            'Get the row count so as to manipulate it later
            lngRowCount = 1
            'Add the rows one by one to the empty workbook

            For Each objDataRow In objDataTable.Rows

                lngRowCount = lngRowCount + 1
                j = 0
                For Each objColumn In objDataTable.Columns
                    j = j + 1

                    objRange = objWorkSheet.Range(objWorkSheet.Cells.Item(lngRowCount, j), objWorkSheet.Cells.Item(lngRowCount, j))

                    If j = 1 Then
                        objRange.NumberFormat = "General"
                        ' The leading apostrophe makes Excel keep the first column as text.
                        objWorkSheet.Cells.Item(lngRowCount, j) = "'" & ObjVoStr(objDataRow(objColumn.ColumnName))

                    ElseIf j = 6 OrElse j = 7 Then
                        objRange.NumberFormat = "General"
                        objWorkSheet.Cells.Item(lngRowCount, j) = Trim(ObjVoStr(objDataRow(objColumn.ColumnName))).Replace("=", "")
                    ElseIf j = 4 OrElse j = 5 Then
                        objRange.NumberFormat = "000000"
                        ' Columns 4 and 5 go through ObjVoDec and are shown with the six-digit
                        ' format.
                        objWorkSheet.Cells.Item(lngRowCount, j) = ObjVoDec(objDataRow(objColumn.ColumnName))
                    Else
                        ' All other columns pass the raw field value to Excel.
                        objWorkSheet.Cells.Item(lngRowCount, j) = objDataRow(objColumn.ColumnName)
                    End If

                Next
            Next

            'Check for AutoFit
            j = 0
            For Each objColumn In objDataTable.Columns
                j = j + 1
                objRange = objWorkSheet.Range(objWorkSheet.Cells.Item(1, j), objWorkSheet.Cells.Item(1, j))
                objRange.EntireColumn.AutoFit()
            Next

            objWorkSheet.SaveAs(pateka)

            Try
                ' Excel quits before its objects are released. Errors in this cleanup are ignored,
                ' so the success message below is still shown.
                objExcelApp.Quit()

                'Release Com Objcts
                Marshal.ReleaseComObject(objRange)
                Marshal.ReleaseComObject(objWorkSheet)
                Marshal.ReleaseComObject(objWorkBook)
                Marshal.ReleaseComObject(objExcelApp)
                objWorkSheet = Nothing
                objWorkBook = Nothing
                objExcelApp = Nothing

                'Call Garbage collector to release memory
                GC.Collect()

            Catch ex As Exception
            End Try
            TekstPoraki.Text = "Uspe{no izvr{en eksport!!!"

        Catch exEksport0 As Exception


        End Try

    End Sub


    ''' <summary>
    ''' Uses the file dialog as a folder picker. The dummy file name and the disabled existence
    ''' checks let the user accept any folder, and the file name is cut off below.
    ''' </summary>
    Private Sub cmdBrowFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowFile.Click

        With dirBrowser
            'Set Properties
            .RestoreDirectory = True
            .InitialDirectory = txtPatekaExport.Text
            .FileName = "default"
            .Filter = "folders|*.folder"
            .CheckFileExists = False
            .CheckPathExists = False
            'Show the dialog.
            Dim result As DialogResult = .ShowDialog()
            If result = DialogResult.OK Then

                ' The dialog only picks a folder. The dummy file name is cut at the last
                ' backslash, and the backslash is re-added below. For example, "C:\Cydelix\default"
                ' becomes "C:\Cydelix\".
                txtPatekaExport.Text = .FileName.Remove(.FileName.LastIndexOf("\"), .FileName.Length - .FileName.LastIndexOf("\"))
                txtPatekaExport.Text &= "\"
            End If
        End With

    End Sub
    ''' <summary>
    ''' Eksportiraj uses this writer. It fills each column with one range assignment from
    ''' CreateArray, so it makes one COM call per column instead of one per cell.
    ''' </summary>
    Public Sub ZacuvajExcel1(ByVal dsEksport As DataSet, ByVal pateka As String)

        If (dsEksport Is Nothing) OrElse (dsEksport.Tables.Count < 2) OrElse (dsEksport.Tables.Item(0).Rows.Count < 1) Then
            TekstPoraki.Text = "Nema podatoci za odbraniot period"
            Exit Sub
        End If

        If File.Exists(pateka) Then
            File.Delete(pateka)
        End If

        Dim i As Integer
        Dim tblTable As DataTable
        Dim colColumn As DataColumn
        Dim objWorkBook As Excel.Workbook
        Dim objWorkSheet As Excel.Worksheet
        Dim objExcelApp As Excel.Application
        Dim objRange As Excel.Range
        Dim co As Integer

        Try

            objExcelApp = New Excel.Application
            objExcelApp.SheetsInNewWorkbook = 2
            objWorkBook = objExcelApp.Workbooks.Add
            objWorkSheet = objWorkBook.Sheets(1)

            'First take the populated datatable from the Dataset.
            tblTable = dsEksport.Tables(0)

            objWorkSheet.Name = "Customer Master Data"

            For i = 0 To tblTable.Columns.Count - 1
                objWorkSheet.Cells(1, i + 1) = tblTable.Columns(i).ColumnName
            Next

            objRange = objWorkSheet.Range(objWorkSheet.Cells(1, 1), objWorkSheet.Cells(1, tblTable.Columns.Count))

            objRange.Font.Bold = True

            co = 0
            For Each colColumn In tblTable.Columns
                co = co + 1
                ' The range covers rows 2 to Rows.Count + 1 of column co. With 3 rows, that is
                ' rows 2 to 4.
                objRange = objWorkSheet.Range(objWorkSheet.Cells(2, co), objWorkSheet.Cells(tblTable.Rows.Count + 1, co))
                If co = 1 Then
                    ' Formats are set before the values are written. "000000" pads numbers to six
                    ' digits, and "@" stores column 8 as text so leading zeros are kept.
                    objRange.NumberFormat = "000000"
                ElseIf co = 8 Then
                    objRange.NumberFormat = "@"
                End If
                ' CreateArray gets co - 1 because DataTable columns count from 0 while sheet
                ' columns count from 1.
                objRange.Value = CreateArray(tblTable.Rows(0)(co - 1), tblTable, co - 1)

            Next

            ' AutoFit runs after all values are written, so the widths match the data.
            objWorkSheet.Columns.AutoFit()

            objWorkSheet = objWorkBook.Sheets(2)

            objWorkSheet.Name = "Invoice Data"

            'First take the populated datatable from the Dataset.
            tblTable = dsEksport.Tables(1)

            For i = 0 To tblTable.Columns.Count - 1
                objWorkSheet.Cells(1, i + 1) = tblTable.Columns(i).ColumnName
            Next

            objRange = objWorkSheet.Range(objWorkSheet.Cells(1, 1), objWorkSheet.Cells(1, tblTable.Columns.Count))

            objRange.Font.Bold = True

            co = 0
            For Each colColumn In tblTable.Columns
                co = co + 1
                objRange = objWorkSheet.Range(objWorkSheet.Cells(2, co), objWorkSheet.Cells(tblTable.Rows.Count + 1, co))

                If co = 1 Then
                    ' On the invoice sheet, column 1 is text, columns 4 and 5 use six digits, and
                    ' columns 6 and 7 are General. Any other column keeps the default format.
                    objRange.NumberFormat = "@"
                ElseIf co = 6 OrElse co = 7 Then
                    objRange.NumberFormat = "General"
                ElseIf co = 4 OrElse co = 5 Then
                    objRange.NumberFormat = "000000"
                End If
                ' An empty Tables(1) writes no values, so the second sheet keeps only its header row.
                If tblTable.Rows.Count > 0 Then objRange.Value = CreateArray(tblTable.Rows(0)(co - 1), tblTable, co - 1)
            Next

            objWorkSheet.Columns.AutoFit()

            ' SaveAs on the worksheet saves the whole workbook with both sheets. No file format is
            ' passed.
            objWorkSheet.SaveAs(pateka)

            ' DoEvents lets the form process pending messages before the status text is set and
            ' cleanup starts.
            Application.DoEvents()

            TekstPoraki.Text = "Uspe{no eksportirani podatoci"

            Try
                Try
                    ' Close(False) closes without saving again or prompting, because the file was
                    ' already written above.
                    objWorkBook.Close(False)
                    Osl_COM_Obj(objWorkBook)
                Catch
                End Try
                Try
                    objExcelApp.Quit()
                    Osl_COM_Obj(objExcelApp)
                Catch
                End Try
                ' Collect and WaitForPendingFinalizers let any remaining COM wrappers be
                ' finalized, so the Excel process can exit.
                GC.Collect()
                GC.WaitForPendingFinalizers()

            Catch ex As Exception
            End Try

        Catch exEks As Exception

            Try
                ' The failure may have happened before the workbook or application was created, so
                ' each one is closed only when it is set.
                If objWorkBook IsNot Nothing Then
                    objWorkBook.Close(False)
                    Osl_COM_Obj(objWorkBook)
                End If
            Catch
            End Try
            Try
                If objExcelApp IsNot Nothing Then
                    objExcelApp.Quit()
                    Osl_COM_Obj(objExcelApp)
                End If
            Catch
            End Try
            GC.Collect()
            GC.WaitForPendingFinalizers()

            Application.DoEvents()
            ' The failure message is set only after the cleanup has run.
            TekstPoraki.Text = "Neuspe{no eksportirani podatoci"

        End Try

    End Sub

    ''' <summary>
    ''' Builds a (Rows.Count + 1) by 2 array, because VB upper bounds are inclusive, and fills only
    ''' column 0 with column liColumnIndex in row order. With 3 rows, the array is 4×2 and indices 0
    ''' to 2 of column 0 are set. The target range is 3×1, so Excel writes only the matching
    ''' top-left part.
    ''' </summary>
    Private Function CreateArray(ByVal CusDataSample As Object, ByRef lObjDataTable As DataTable, ByVal liColumnIndex As Integer) As Object(,)

        Dim lObjValues(lObjDataTable.Rows.Count, 1) As Object
        Dim liCounter As Integer = 0
        Dim rwCustomer As DataRow

        For Each rwCustomer In lObjDataTable.Rows

            lObjValues(liCounter, 0) = rwCustomer(liColumnIndex)
            liCounter = liCounter + 1

        Next

        Return lObjValues

    End Function

    ''' <summary>
    ''' Calls ReleaseComObject until the returned count reaches 0, so every reference counted on the
    ''' wrapper is dropped. Exceptions, such as those for a non-COM object, are swallowed.
    ''' </summary>
    Private Sub Osl_COM_Obj(ByVal o As Object)
        Try
            While (System.Runtime.InteropServices.Marshal.ReleaseComObject(o) > 0)
            End While
        Catch
        Finally
            o = Nothing
        End Try
    End Sub

End Class
