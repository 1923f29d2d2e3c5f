' Helpers for ExcelGenerator: an option structure, an extension-to-image-format lookup, deletion
' of earlier output files, worksheet clearing and row deletion, and in-place text conversion of a
' DataSet. The worksheet helpers change the sheet passed in, and KonvDataSetVoMk rewrites the
' DataSet's own cells.
Imports System.Data.SqlClient
Imports Excel

Namespace OfficeExcel
Partial Public Class ExcelGenerator

    ''' <summary>
    ''' Being a Structure, assigning or passing it by value copies every field.
    ''' </summary>
    Public Structure ExcelParamStru
        Public SkrijNslKolDali As Boolean
        Public SkrijNslRepDali As Boolean
        Public AutoSaveAsFileName As String
        Public SkrijRepDali As Boolean
        Public ZacuvajVoTisina As Boolean
        Public SamoVoExcel As String
        Public ImeSheet As String
        Public SkrijRamki As Boolean
        Public SakamIzmena As Boolean
        Public FajlIzmena As String
        Public FajlSave As String
        Public SheetZaIzmena As Integer
        Public StartCell As String
        Public StartCellData As String
        Public KelijaBrisiOd As String
        Public SkrijGrupi As Boolean
        Public SkrijSumi As Boolean
        Public SkrijPrazniLinii As Boolean
        Public SKRATIPosledniDvaReda As Boolean
        Public KonvPodatociVoMk As Boolean
    End Structure

    Private Shared Function NajdiImageFormat(ByVal wEkstenzija As String) As System.Drawing.Imaging.ImageFormat
        ' The match ignores case but expects no leading dot: "GIF" gives Gif, while ".gif", "png"
        ' or "jpg" all fall to Jpeg. A Nothing argument throws here.
        Dim wE As String = wEkstenzija.ToLower
        '.bmp , .gif ,  .tiff , .jpeg , .icon
        Select Case wE
            Case "bmp"
                Return System.Drawing.Imaging.ImageFormat.Bmp
            Case "gif"
                Return System.Drawing.Imaging.ImageFormat.Gif
            Case "icon"
                Return System.Drawing.Imaging.ImageFormat.Icon
            Case "tiff"
                Return System.Drawing.Imaging.ImageFormat.Tiff
            Case Else
                Return System.Drawing.Imaging.ImageFormat.Jpeg
        End Select
    End Function


    Private Sub BrisiFile(ByVal wImeFile As String)
        'brisiFile, AKO POSTOI
        Try
            ' Both extensions are tried; if the first delete throws, the second is skipped and
            ' only the message box shows.
            System.IO.File.Delete(wImeFile & ".xls")
            System.IO.File.Delete(wImeFile & ".xlsx")
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub BrisiOdKelijaDoKraj(ByRef kojSheet As Excel.Worksheet, ByVal kelijaBrisiOd As String)
        ' The sheet's last used cell bounds the clearing range.
        Dim posledenRed As Integer = kojSheet.Cells.SpecialCells(XlCellType.xlCellTypeLastCell).Row
        Dim posledenCol As Integer = kojSheet.Cells.SpecialCells(XlCellType.xlCellTypeLastCell).Column

        Dim rngBrisiOd As Excel.Range = kojSheet.Range(kelijaBrisiOd, _
            ConvertToAlpha(posledenCol) & Convert.ToString(posledenRed))
        ' Clear empties contents and formats without removing rows, so nothing below shifts.
        rngBrisiOd.Rows.Clear()
        Try
            ' A failed selection, for example on an inactive sheet, is ignored.
            kojSheet.Range("A1:A1").Select()
        Catch ex As Exception
        End Try

    End Sub

    Private Sub BrisiSeOsvenPrv(ByRef kojSheet As Excel.Worksheet, ByVal posledenRed As Long)

        ' Deleting bottom-up keeps the pending row numbers valid; row 1 always stays, and
        ' posledenRed below 2 deletes nothing.
        For i As Long = posledenRed To 2 Step -1
            kojSheet.Rows(i).EntireRow.Delete()
        Next

    End Sub

    Private Sub KonvDataSetVoMk(ByRef ds As DataSet)
        For i As Integer = 0 To ds.Tables.Count - 1
            For j As Integer = 0 To ds.Tables(i).Rows.Count - 1
                For k As Integer = 0 To ds.Tables(i).Columns.Count - 1
                    ' Numbers and DBNull stay as they are; a value whose conversion or assignment
                    ' throws is left unchanged.
                    If Not (IsNumeric(ds.Tables(i).Rows(j).Item(k)) Or _
                            IsDBNull(ds.Tables(i).Rows(j).Item(k))) Then
                        Try
                            ds.Tables(i).Rows(j).Item(k) = UnvMakKodnaStr.CistoKonv(CStr(ds.Tables(i).Rows(j).Item(k)))
                        Catch ex As Exception
                        End Try
                    End If
                Next
            Next
        Next

    End Sub

End Class
End Namespace
