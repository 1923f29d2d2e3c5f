' Exports the tables of a DataSet to an Excel worksheet through COM automation: it formats each
' column by type, writes the values, the header and title rows, and borders, and then saves the
' file, shows it or closes it. CreateExcePregl does all of the work for one DataSet and
' temporarily switches the thread culture to en-US for the call. It uses KreirajFolderZaFile to
' prepare the temporary image path and releaseObject to free the COM references once a saved file
' is handed to the shell. PrikSlikaVoExcel is a separate entry point that only opens an empty
' visible workbook with a sheet named after a title.
Imports VB = Microsoft.VisualBasic
Imports stdole
Imports Microsoft.Office.Core
Imports System.IO
Imports WTrgP.Konverzija
Imports WTrgP.Utilities
Imports System.Drawing.Printing
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports WTrgP.UnvMakKodnaStr
Imports System.Drawing.Imaging
Imports WTrgP.DBIfc
Imports CrystalDecisions.ReportSource
Imports WTrgP.TekstPoraki
Imports System.Globalization
Imports System.Data.SqlClient
Imports WTrgP.PechatiBukvSoPoraka
Imports WTrgP.DataGridMojColumnStyle
Imports System.Threading
Imports System.Runtime.InteropServices

Namespace OfficeExcel
    Partial Public Class ExcelGenerator

        ''' <summary>
        ''' Layout depends on the start cells: by default the column headers go on row 5 and the
        ''' data starts on row 6, and the title block fills rows 1 to 3 above them. ExcelParam
        ''' chooses whether a new workbook is created or an existing file is edited, and whether the
        ''' result is saved, shown or closed. Errors inside are reported with MsgBox and are not
        ''' rethrown.
        ''' </summary>
        Public Sub CreateExcePregl(ByRef PrvDataSet As DataSet, ByRef ArrNaslovi As ArrayList, _
            ByVal LevoGore As String, ByVal LevoDolu As String, ByVal Naslov As String, ByVal DesnoDolu As String, _
            ByVal wSlikiParam As DataGridIfc.SlikiParametri, _
            ByVal ImaXProblem As Boolean, ByVal ExcelParam As ExcelParamStru, Optional ByVal lsStartCell As String = "A5", Optional ByVal lsStartCellData As String = "A6")

            Dim lbDaliKonvPodatociVoMk As Boolean = True
            Dim lObjAppx As Excel.Application
            Dim lObjBookx As Excel.Workbook
            Dim lObjSheet As Excel.Worksheet
            Dim lIntSheet As Integer
            Dim lObjRange As Excel.Range
            Dim KulturaEN As String
            Dim SmeniRegionalna_PrevediBrojKulturaEN As Boolean = False
            Dim ExcelCult As CultureInfo

            ' The switch only happens when the thread is not already en-US. The flag is set only
            ' in that case, so the Finally block restores the culture only when this method
            ' changed it.
            If TekParam.ZemiStr("excel_kako_us") <> "N" Then
                KulturaEN = Thread.CurrentThread.CurrentCulture.ToString

                If Not Thread.CurrentThread.CurrentCulture.LCID = New CultureInfo("en-US").LCID Then
                    ExcelCult = New System.Globalization.CultureInfo("en-US")
                    Thread.CurrentThread.CurrentCulture = ExcelCult
                    SmeniRegionalna_PrevediBrojKulturaEN = True
                End If
            End If

            ' lbDaliKonvPodatociVoMk is always True, so the DataSet and the title are converted
            ' exactly when KonvPodatociVoMk is True. The conversion changes the caller's DataSet,
            ' because it is passed ByRef.
            If ExcelParam.KonvPodatociVoMk = lbDaliKonvPodatociVoMk Then
                KonvDataSetVoMk(PrvDataSet)
                Naslov = CistoKonv(Naslov)
            End If

            ' With the report captions turned off, all four caption texts are blanked and the
            ' layout moves to the top: headers on row 1 and data from row 2.
            If Zemi.OpisiVoXML = "N" OrElse ExcelParam.SkrijNslRepDali Then
                LevoGore = "" : LevoDolu = "" : Naslov = "" : DesnoDolu = ""
                lsStartCell = "A1"
                lsStartCellData = "A2"
            End If

            lObjAppx = New Excel.ApplicationClass
            lObjAppx.SheetsInNewWorkbook = 1
            lIntSheet = 1

            Try
                Try
                Dim i, j, lIntRedStart, RowLen, ColLen As Integer
                Dim lsStartCellVoShema As String
                Dim lsPrefiksRed As String
                Dim lIntSetStartCellData As Integer
                Dim lIntSetStartCellDataRed As Integer

                ' Editing an existing file takes effect only when a file name is given. The sheet
                ' index and the start cells from ExcelParam replace the defaults only when they
                ' are set (index above zero, or a non-blank cell).
                If ExcelParam.SakamIzmena AndAlso ExcelParam.FajlIzmena.Trim <> "" Then
                    lObjBookx = lObjAppx.Workbooks.Open(ExcelParam.FajlIzmena)
                    If ExcelParam.SheetZaIzmena > 0 Then
                        lIntSheet = ExcelParam.SheetZaIzmena
                    End If
                    If ExcelParam.StartCell.Trim <> "" Then
                        lsStartCell = ExcelParam.StartCell.Trim
                    End If
                    If ExcelParam.StartCellData.Trim <> "" Then
                        lsStartCellData = ExcelParam.StartCellData.Trim
                    End If
                Else
                    lObjBookx = lObjAppx.Workbooks.Add
                End If

                Dim lIntLenNaslov As Integer = Len(Naslov.Trim)
                lObjSheet = lObjBookx.Sheets(lIntSheet)

                ' An edited sheet keeps its name, and its contents are cleared from KelijaBrisiOd
                ' (or from A1) onward before anything is written. A new sheet takes ImeSheet, or
                ' else the trimmed title cut to 31 characters, or "Rep1" when the title is empty.
                If ExcelParam.SakamIzmena Then
                    If ExcelParam.KelijaBrisiOd.Trim <> "" Then
                        BrisiOdKelijaDoKraj(lObjSheet, ExcelParam.KelijaBrisiOd.Trim)
                    Else
                        BrisiOdKelijaDoKraj(lObjSheet, "A1")
                    End If
                Else
                    If Konv.ObjVoStr(ExcelParam.ImeSheet).Trim <> "" Then
                        lObjSheet.Name = Konv.ObjVoStr(ExcelParam.ImeSheet).Trim
                    Else
                        If lIntLenNaslov > 31 Then 'imeto na sheet-tot ne smee da bide pogolemo od 31 
                            lObjSheet.Name = VB.Mid(Naslov.Trim, 1, 31)
                        Else
                            If lIntLenNaslov = 0 Then
                                lObjSheet.Name = "Rep1"
                            Else
                                lObjSheet.Name = Naslov.Trim
                            End If
                        End If
                    End If
                End If

                lsPrefiksRed = VB.Right(lsStartCell, 1)
                lsStartCellVoShema = lsStartCell 'cuvame start vo presmetkata za sheme

                ' ColLen starts as the number of tables and serves as the bound of the table loop.
                ' VB evaluates a For bound only once, so setting ColLen to a column count inside
                ' the loop does not change how many tables are visited. With ImaXProblem only
                ' table 0 is written, and table 1 supplies the row colours.
                lIntRedStart = 6 : i = 0 : ColLen = PrvDataSet.Tables.Count
                If ImaXProblem Then  'mora samo so eden parameter dataset
                    ColLen = 1
                End If

                For i = 0 To ColLen - 1
                    ' The header row is read from the last character of the start cell, and the
                    ' column from its first letter. The cell must therefore be one letter and one
                    ' digit: "A5" gives row 5, while "A12" would be read as row 2.
                    lIntSetStartCellDataRed = Konv.ObjVoInt(VB.Right(lsStartCell, 1))

                    ' When both the column headers and the report captions are hidden, the row
                    ' moves up by one so that the data begins at the start cell itself. For
                    ' example, "A1" gives 0, and the data is then written from row 1.
                    If ExcelParam.SkrijNslKolDali AndAlso ExcelParam.SkrijNslRepDali Then
                        lIntSetStartCellDataRed -= 1
                    End If
                    lIntSetStartCellData = ConvertToInteger(VB.Left(lsStartCell, 1))

                    lArrSummaryColumns = ArrSumNeKumul

                    ' The second table is placed below the first one. With the first table's
                    ' RowLen of 20 (after any two-row trim), lIntRedStart becomes 6 + 20 + 9 = 35,
                    ' so its headers go on row 35 of the start column. This row is used directly,
                    ' not read from the last digit of the cell.
                    If i = 1 Then 'Potoa dupliraj go Naslov .... rednata kolona za Opis
                        lArrSummaryColumns = ArrSumNeKumul
                        lIntRedStart = lIntRedStart + (RowLen + 9)
                        lsStartCell = VB.Left(lsStartCellVoShema, 1) & lIntRedStart
                        Try
                            lIntSetStartCellDataRed = lIntRedStart
                            lIntSetStartCellData = ConvertToInteger(VB.Left(lsStartCellVoShema, 1))
                        Catch ex As Exception

                        End Try
                    End If

                    Dim lData As DataTable = PrvDataSet.Tables(i)
                    RowLen = PrvDataSet.Tables(i).Rows.Count
                    ColLen = PrvDataSet.Tables(i).Columns.Count

                    ' lbDaliKonvPodatociVoMk is True, so the last two rows of the table are left
                    ' out of the export when SKRATIPosledniDvaReda is True.
                    If ExcelParam.SKRATIPosledniDvaReda = lbDaliKonvPodatociVoMk Then
                        RowLen = RowLen - 2
                    End If

                    Dim ColWithImage, CurrColWithImage As Integer
                    ColWithImage = -1  'da vidime dali imame kolona so slika
                    CurrColWithImage = -1
                    ' Rows that hold images are set to this height, in the same unit as Excel's
                    ' RowHeight.
                    Dim IzminatZbirKolVis As Integer = wSlikiParam.VisinaExcel


                    ' Each column's number format is set on its data range before the values are
                    ' written, so Excel keeps strings as text (leading zeros stay) and does not
                    ' reinterpret them as numbers or dates. Columns whose names start with "br__"
                    ' or "brg__" are formatted as whole numbers whatever their type.
                    For j = 0 To ColLen - 1
                        Dim lbNaprai_Set_Format As Boolean
                        Dim lsColNaziv, lsTipKolona, lsFormatStr As String

                        lbNaprai_Set_Format = True
                        lsColNaziv = lData.Columns(j).ColumnName.ToLower
                        lsTipKolona = lData.Columns(j).DataType.ToString

                        If lsColNaziv.StartsWith("br__") OrElse lsColNaziv.StartsWith("brg__") Then
                            lObjRange = lObjSheet.Range(ConvertToAlpha(lIntSetStartCellData + j) & (lIntSetStartCellDataRed + 1), ConvertToAlpha(lIntSetStartCellData + j) & (lIntSetStartCellDataRed + RowLen))
                            lObjRange.NumberFormat = "0"
                        ElseIf lsTipKolona = "System.String" Then
                            lObjRange = lObjSheet.Range(ConvertToAlpha(lIntSetStartCellData + j) & (lIntSetStartCellDataRed + 1), ConvertToAlpha(lIntSetStartCellData + j) & (lIntSetStartCellDataRed + RowLen))
                            lObjRange.NumberFormat = "@"
                        ElseIf lsTipKolona = "System.Decimal" OrElse lsTipKolona = "System.Single" OrElse lsTipKolona = "System.Double" Then
                            ' A decimal column can carry its own Excel format in the "formatstr"
                            ' extended property. Without one, two decimals are used.
                            lsFormatStr = Konv.ObjVoStr(lData.Columns(j).ExtendedProperties("formatstr"))
                            If lsFormatStr = "" Then lsFormatStr = "0.00"
                            lObjRange = lObjSheet.Range(ConvertToAlpha(lIntSetStartCellData + j) & (lIntSetStartCellDataRed + 1), ConvertToAlpha(lIntSetStartCellData + j) & (lIntSetStartCellDataRed + RowLen))
                            lObjRange.NumberFormat = lsFormatStr
                        ElseIf lsTipKolona = "System.DateTime" Then
                            lObjRange = lObjSheet.Range(ConvertToAlpha(lIntSetStartCellData + j) & (lIntSetStartCellDataRed + 1), ConvertToAlpha(lIntSetStartCellData + j) & (lIntSetStartCellDataRed + RowLen))
                            lObjRange.NumberFormat = "dd.mm.yyyy"
                        ElseIf lsTipKolona = "System.Byte[]" Then
                            lObjRange = lObjSheet.Range(ConvertToAlpha(lIntSetStartCellData + j) & (lIntSetStartCellDataRed + 1), ConvertToAlpha(lIntSetStartCellData + j) & (lIntSetStartCellDataRed + RowLen))
                            lbNaprai_Set_Format = False
                            ColWithImage = lIntSetStartCellData + j
                            CurrColWithImage = j
                        End If

                        If lbNaprai_Set_Format = True Then
                            lObjRange = lObjSheet.Range(lObjSheet.Cells(lIntSetStartCellDataRed + 1, lIntSetStartCellData + j), lObjSheet.Cells(lIntSetStartCellDataRed + RowLen, lIntSetStartCellData + j))
                            ' The whole column is written in one COM call from the array built by
                            ' CreateArray, instead of cell by cell. An empty table writes nothing.
                            If lData.Rows.Count > 0 Then lObjRange.Value = CreateArray(lData.Rows(0).Item(j), lData, j)

                            ' A positive "boja" extended property is applied as an Excel palette
                            ' ColorIndex to the column's data cells. The font from "fontime" is
                            ' applied only when TekParam.XmlExcelFont is "D".
                            Dim liBoja As Integer = Konv.ObjVoInt(lData.Columns(j).ExtendedProperties("boja"))
                            If liBoja > 0 Then lObjRange.Interior.ColorIndex = liBoja

                            If TekParam.XmlExcelFont = "D" Then 'ako ima upotreba Font
                                Dim lsFontIme As String = Konv.ObjVoStr(lData.Columns(j).ExtendedProperties("fontime")).Trim
                                If lsFontIme <> "" Then lObjRange.Font.Name = lsFontIme
                            End If
                        Else
                            lObjRange = lObjSheet.Range(lObjSheet.Cells(lIntSetStartCellDataRed + 1, lIntSetStartCellData + j), lObjSheet.Cells(lIntSetStartCellDataRed + RowLen, lIntSetStartCellData + j))
                            ' Every element holds the same run of SirExcelChars spaces, so each
                            ' cell gets the same padding whichever way Excel maps the
                            ' one-dimensional array onto the vertical range. The later AutoFit
                            ' then widens the image column to roughly that many characters.
                            Dim lsArray(RowLen - 1) As String

                            For K As Integer = 0 To RowLen - 1
                                lsArray(K) = "".PadLeft(wSlikiParam.SirExcelChars)
                            Next
                            lObjRange.Value = lsArray
                            lObjRange.RowHeight = IzminatZbirKolVis
                        End If
                    Next

                    'Simnat Redot samo za problemi
                    If ImaXProblem AndAlso PrvDataSet.Tables.Count > 1 Then
                        ' Row j of table 1 gives the problem colour for data row j of table 0, so
                        ' table 1 needs at least RowLen rows. Colour 0 (no match) and colour 2 are
                        ' not painted. A painted colour covers all ColLen columns of that sheet
                        ' row.
                        Dim lDataProblem As DataTable = PrvDataSet.Tables(1)
                        For j = 0 To RowLen - 1
                            Dim lsXProblem As String = Konv.ObjVoStr(lDataProblem.Rows(j)("xProblem"))
                            Dim liBoja As Integer = DataGridMojColumnStyle.MapProblemColorExcel(lsXProblem)
                            If liBoja > 0 AndAlso liBoja <> 2 Then
                                lObjRange = lObjSheet.Range(lObjSheet.Cells(lIntSetStartCellDataRed + j + 1, lIntSetStartCellData), lObjSheet.Cells(lIntSetStartCellDataRed + j + 1, lIntSetStartCellData + ColLen - 1))
                                lObjRange.Interior.ColorIndex = liBoja
                            End If
                        Next
                    End If

                    ' The array has two rows, but only row 0 is filled with the column names. The
                    ' header range is a single row, so Excel takes only that first row and ignores
                    ' the extra elements.
                    Dim lsFieldsWC(1, ColLen) As String

                    For j = 0 To ColLen - 1
                        lsFieldsWC(0, j) = lData.Columns(j).ColumnName.ToString
                    Next

                    If ExcelParam.SkrijNslKolDali = False Then
                        ' The header range runs from the start cell to the last column on the
                        ' header row. COM errors while writing or styling it are ignored, so a
                        ' failure here does not stop the export.
                        lObjRange = lObjSheet.Range(lsStartCell, lObjSheet.Cells(lIntSetStartCellDataRed, lIntSetStartCellData + ColLen - 1))
                        Try
                            lObjRange.Value2 = lsFieldsWC
                            If Not ExcelParam.SkrijRamki Then
                                lObjRange.BorderAround(LineStyle:=Excel.XlLineStyle.xlContinuous, _
                                       Weight:=Excel.XlBorderWeight.xlThick, ColorIndex:=Excel.XlColorIndex.xlColorIndexAutomatic)
                                lObjRange.Font.Bold = True
                            End If
                        Catch ex As COMException
                        End Try

                        ' This range covers the headers plus all data rows. It gets thin inner
                        ' borders and a thick outline unless SkrijRamki is set, and its columns
                        ' are auto-fitted in either case.
                        lObjRange = lObjSheet.Range(lsStartCell, lObjSheet.Cells(lIntSetStartCellDataRed + RowLen, lIntSetStartCellData + ColLen - 1))
                        Try
                            If Not ExcelParam.SkrijRamki Then
                                lObjRange.Borders.Weight = Excel.XlBorderWeight.xlThin
                                lObjRange.BorderAround(LineStyle:=Excel.XlLineStyle.xlContinuous, _
                                        Weight:=Excel.XlBorderWeight.xlThick, ColorIndex:=Excel.XlColorIndex.xlColorIndexAutomatic)
                            End If

                            lObjRange.EntireColumn.AutoFit()
                        Catch ex As COMException
                        End Try
                    End If

                    'Ako ima Kolona so slika zacuvaj gi slikite nekade...
                    If ColWithImage >= 0 Then
                        lObjRange = lObjSheet.Range(ConvertToAlpha(ColWithImage) & (lIntSetStartCellDataRed + 1))
                        Dim lPadding As Integer = wSlikiParam.PaddingExcel
                        Dim lIntCellLeft As Integer = Konv.ObjVoInt(lObjRange.Left) + lPadding
                        ' The image height leaves padding on both sides. For example, a row height
                        ' of 60 with padding 5 gives 50.
                        Dim liVisina As Integer = IzminatZbirKolVis - (lPadding + lPadding)
                        Dim lIntCellTop As Single
                        Dim liCellHeight As Integer = liVisina

                        ' Images are written to the file "slika" in FolderTemp, with the
                        ' configured extension, in the format that NajdiImageFormat picks for that
                        ' extension. Every row uses this same path, so each saved image replaces
                        ' the one before it.
                        Dim lsSliciFolder As String = wSlikiParam.FolderTemp & "\slika"
                        Dim lsSliciEkstenzija As String = wSlikiParam.Ekstenzija
                        Dim lsEncoderImage As ImageFormat = NajdiImageFormat(lsSliciEkstenzija)
                        Dim lsFileName As String = lsSliciFolder & "." & lsSliciEkstenzija

                        ' Nothing is saved if the folder cannot be created; KreirajFolderZaFile
                        ' has already shown the error. Rows whose image bytes come back as Nothing
                        ' are skipped.
                        If KreirajFolderZaFile(lsFileName) Then
                            For R As Integer = 0 To RowLen - 1 'za sekoj Row
                                lObjRange = lObjSheet.Range(ConvertToAlpha(ColWithImage) & (lIntSetStartCellDataRed + R + 1))
                                lIntCellTop = Konv.ObjVoInt(lObjRange.Top) + lPadding

                                Dim bytearray() As Byte = DataGridMojColumnStyle.GetSlika(lData.Rows(R).Item(CurrColWithImage))
                                If Not bytearray Is Nothing Then
                                    Dim ima As Image = DataGridMojColumnStyle.ByteArrayToImage(bytearray)
                                    Dim bmap As Bitmap = ima : bmap.Save(lsFileName, lsEncoderImage)
                                End If
                            Next
                        End If
                    End If

                    Try  'za Fietot samo sheetot go staveme da vo slucaj da ima poviekj Dataset-ovi

                        ' Captions, code formats and caption headers are applied only for the
                        ' first table.
                        If i = 0 Then
                            If Zemi.OpisiVoXML <> "N" AndAlso ExcelParam.SkrijNslRepDali = False Then
                                ' The caption block sits above the header row: LevoGore is four
                                ' rows up (left half, height 30), the title is three rows up (full
                                ' width, centred), and LevoDolu and DesnoDolu share the row two
                                ' rows up (left and right halves, height 50). The header row must
                                ' be 5 or more so that these rows exist. For ColLen = 7, (ColLen -
                                ' 1) / 2 = 3: the left halves span the first 3 columns and the
                                ' right half spans columns 4 to 7.
                                lObjRange = lObjSheet.Range(ConvertToAlpha(lIntSetStartCellData) & (lIntSetStartCellDataRed - 4), ConvertToAlpha(lIntSetStartCellData + Konv.ObjVoInt((ColLen - 1) / 2) - 1) & (lIntSetStartCellDataRed - 4))
                                lObjRange.Clear()
                                lObjRange.Merge()
                                lObjRange.Value = LevoGore
                                lObjRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                                lObjRange.RowHeight = 30

                                lObjRange = lObjSheet.Range(ConvertToAlpha(lIntSetStartCellData) & (lIntSetStartCellDataRed - 3), ConvertToAlpha(lIntSetStartCellData + ColLen - 1) & (lIntSetStartCellDataRed - 3))
                                lObjRange.Clear()
                                lObjRange.Merge()
                                lObjRange.Value = Naslov
                                lObjRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter

                                lObjRange = lObjSheet.Range(ConvertToAlpha(lIntSetStartCellData) & (lIntSetStartCellDataRed - 2), ConvertToAlpha(lIntSetStartCellData + Konv.ObjVoInt((ColLen - 1) / 2) - 1) & (lIntSetStartCellDataRed - 2))
                                lObjRange.Clear()
                                lObjRange.Merge()
                                lObjRange.Value = LevoDolu
                                lObjRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                                lObjRange = lObjSheet.Range(ConvertToAlpha(lIntSetStartCellData + Konv.ObjVoInt((ColLen - 1) / 2)) & (lIntSetStartCellDataRed - 2), ConvertToAlpha(lIntSetStartCellData + ColLen - 1) & (lIntSetStartCellDataRed - 2))
                                lObjRange.Clear()
                                lObjRange.Merge()
                                lObjRange.Value = DesnoDolu
                                lObjRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignRight
                                lObjRange.RowHeight = 50
                            End If

                            For j = 0 To ColLen - 1
                                Dim lsTipKol As String
                                lsTipKol = PrvDataSet.Tables(i).Columns(j).ColumnName.ToString.ToUpper
                                ' Article, customer and supplier codes are padded to six digits,
                                ' so 42 is shown as 000042. In these range strings, + binds
                                ' tighter than &, so the row number is added up before it is
                                ' appended to the column letters.
                                If lsTipKol = "SIFRA_ART" Then
                                    lObjRange = lObjSheet.Range(ConvertToAlpha(lIntSetStartCellData + j) & lIntSetStartCellDataRed + 1, ConvertToAlpha(lIntSetStartCellData + j) & lIntSetStartCellDataRed + RowLen)
                                    lObjRange.NumberFormat = "000000"
                                ElseIf lsTipKol = "SIFRA_KUP" Then
                                    lObjRange = lObjSheet.Range(ConvertToAlpha(lIntSetStartCellData + j) & lIntSetStartCellDataRed + 1, ConvertToAlpha(lIntSetStartCellData + j) & lIntSetStartCellDataRed + RowLen)
                                    lObjRange.NumberFormat = "000000"
                                ElseIf lsTipKol = "SIFRA_SUR" Then
                                    lObjRange = lObjSheet.Range(ConvertToAlpha(lIntSetStartCellData + j) & lIntSetStartCellDataRed + 1, ConvertToAlpha(lIntSetStartCellData + j) & lIntSetStartCellDataRed + RowLen)
                                    lObjRange.NumberFormat = "000000"
                                End If
                            Next
                            ' The column names written earlier on the header row are replaced here
                            ' by the captions in ArrNaslovi, for the first table only.
                            If ExcelParam.SkrijNslKolDali = False Then
                                lObjRange = lObjSheet.Range(ConvertToAlpha(lIntSetStartCellData) & (lIntSetStartCellDataRed), ConvertToAlpha(lIntSetStartCellData + ColLen - 1) & (lIntSetStartCellDataRed))
                                lObjRange.Value2 = ArrNaslovi.ToArray
                            End If
                        End If
                    Catch exc As COMException
                        MsgBox(exc.Message)
                    End Try

                    ' An existing file at this path is deleted first so that SaveAs does not stop
                    ' on an overwrite. The save runs once for each table loop pass, each time to
                    ' the same file name.
                    If Konv.ObjVoStr(ExcelParam.AutoSaveAsFileName) <> "" Then
                        BrisiFile(ExcelParam.AutoSaveAsFileName)
                        lObjSheet.SaveAs(ExcelParam.AutoSaveAsFileName)
                        If ExcelParam.ZacuvajVoTisina = False Then MsgBox("Zacuvano vo " & ExcelParam.AutoSaveAsFileName)
                    End If

                Next

                ' In edit mode with an output file, any existing file is deleted (errors are
                ' ignored), the workbook is closed with its changes saved under that name, and
                ' Excel is shut down and released. The saved file is then started through the
                ' shell, which opens it in the program associated with its type.
                If ExcelParam.SakamIzmena AndAlso ExcelParam.FajlSave.Trim <> "" Then
                    If System.IO.File.Exists(ExcelParam.FajlSave.Trim) Then
                        Try
                            System.IO.File.Delete(ExcelParam.FajlSave.Trim)
                        Catch
                        End Try
                    End If

                    lObjBookx.Close(True, ExcelParam.FajlSave.Trim, Nothing)

                    lObjAppx.Quit()
                    releaseObject(lObjRange)
                    releaseObject(lObjSheet)
                    releaseObject(lObjBookx)
                    releaseObject(lObjAppx)
                    lObjSheet = Nothing
                    lObjBookx = Nothing
                    lObjAppx = Nothing
                    Dim p As New System.Diagnostics.Process()
                    p.StartInfo.FileName = ExcelParam.FajlSave.Trim
                    p.Start()
                Else
                    ' In every other case Excel is left running. It is shown unless SkrijRepDali
                    ' is set; when it is hidden, the workbook is closed instead. Only the local
                    ' references are cleared, without calling ReleaseComObject.
                    lObjAppx.Visible = Not ExcelParam.SkrijRepDali
                    If lObjAppx.Visible = False Then
                        lObjBookx.Close()
                    End If
                    lObjSheet = Nothing
                    lObjBookx = Nothing
                    lObjAppx = Nothing
                End If

                Finally
                ' The culture is rebuilt from its saved name, also when the export fails. Unless
                ' DM5 is "D", its separators are set to "." for decimals and "," for grouping, so
                ' the restored culture is not the same as the one in place before.
                If SmeniRegionalna_PrevediBrojKulturaEN = True Then

                    Dim KultReg As CultureInfo = New CultureInfo(KulturaEN)

                    If TekParam.DM5 <> "D" Then

                        Dim sramno As New NumberFormatInfo
                        With sramno
                            .CurrencyDecimalSeparator = "."
                            .CurrencyGroupSeparator = ","
                            .NumberDecimalSeparator = "."
                            .NumberGroupSeparator = ","
                        End With

                        KultReg.NumberFormat = sramno
                    End If

                    Thread.CurrentThread.CurrentCulture = KultReg
                End If
                End Try

            Catch ex As Exception
                ' Any failure is reported, and then the method tries to close and release the
                ' Excel objects. Errors from that cleanup, such as objects that were never
                ' created, are ignored.
                MsgBox(ex.Message)
                Try
                    lObjBookx.Close()
                    lObjAppx.Quit()
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(lObjRange)
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(lObjSheet)
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(lObjBookx)
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(lObjAppx)
                    lObjSheet = Nothing
                    lObjBookx = Nothing
                    lObjAppx = Nothing

                Catch exf As Exception

                End Try

            End Try

        End Sub


        ''' <summary>
        ''' Starts a new Excel instance with one workbook, names its sheet after the trimmed title
        ''' (at most 31 characters) and makes Excel visible. The workbook is not saved, closed or
        ''' released here.
        ''' </summary>
        Public Shared Sub PrikSlikaVoExcel(ByVal Naslov As String)
            Dim lIntLenNaslov As Integer
            Dim lObjAppx As Excel.Application = New Excel.ApplicationClass
            lObjAppx.SheetsInNewWorkbook = 1

            Dim lObjBookx As Excel.Workbook = lObjAppx.Workbooks.Add
            lIntLenNaslov = Len(Naslov.Trim)
            Dim lObjSheet As Excel.Worksheet = lObjBookx.Sheets(1)

            If lIntLenNaslov > 31 Then 'imeto na sheet-tot ne smee da bide pogolemo od 31 
                lObjSheet.Name = VB.Mid(Naslov.Trim, 1, 31)
            Else
                lObjSheet.Name = Naslov.Trim
            End If

            Dim lWidth, lHeight As Integer
            Dim lHMargin As Integer = 50
            Dim lTop As Integer
            Dim lVMargin As Integer = 50
            lWidth = 100
            lHeight = 70

            lTop = 40

            ' lTop ends at 40 + 3 × 70 = 250.
            lTop = lTop + lHeight : lTop = lTop + lHeight : lTop = lTop + lHeight

            lObjAppx.Visible = True

        End Sub

        ''' <summary>
        ''' ReleaseComObject lowers the COM reference count of the runtime wrapper. Setting obj to
        ''' Nothing only clears this ByVal copy and leaves the caller's variable unchanged.
        ''' GC.Collect runs in Finally, so it happens even when the release throws.
        ''' </summary>
        Private Sub releaseObject(ByVal obj As Object)
            Try
                System.Runtime.InteropServices.Marshal.ReleaseComObject(obj)
                obj = Nothing
            Catch ex As Exception
                obj = Nothing
            Finally
                GC.Collect()
            End Try
        End Sub

        ''' <summary>
        ''' Makes sure the folder of the given file path exists; CreateDirectory also creates any
        ''' missing parent folders. It returns True when the folder exists or was created. On any
        ''' error, for example a path that has no folder part, it shows a message and returns False.
        ''' </summary>
        Public Shared Function KreirajFolderZaFile(ByVal KojFile As String) As Boolean
            Try
                Dim myInfo As FileInfo = New FileInfo(KojFile)
                Dim myDirInfo As DirectoryInfo = New DirectoryInfo(myInfo.DirectoryName)

                If myDirInfo.Exists = False Then
                    Directory.CreateDirectory(myInfo.DirectoryName)
                End If

                Return True

            Catch ex As Exception
                MsgBox("Greska pri kreiranje na folderot " & KojFile & " " & ex.Message)
            End Try

            Return False
        End Function

    End Class
End Namespace
