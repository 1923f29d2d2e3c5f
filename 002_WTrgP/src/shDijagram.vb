' Builds a chart from the rows shown in a grid. PrikaziDij collects visible columns from the
' grid's table style and lets the user pick, in NasPanelPopUpDijagram, a label column, a numeric
' value column, how many top entries to keep, the label length and the chart type. It then groups
' the table by label summing the values, sorts the groups by total, trims them into a two-column
' table and hands that table to shPreglDijagram. Column choices travel as comma-separated lists of
' names and headers built side by side, so one index picks the same column from both.
Option Explicit On 

Imports System.Windows.Forms
Imports CrystalDecisions.CrystalReports.Engine
Imports Microsoft.VisualBasic

Public Class shDijagram
    ''' <summary>
    ''' Chart types offered by the dialog; PrikaziDij maps each one to the short code passed to
    ''' shPreglDijagram.VidDijagram.
    ''' </summary>
    Enum VidDijagram
        PieChart
        DoughnutChart
        LineChart
        HorBarChart
        VertBarChart
    End Enum

    ''' <summary>
    ''' Column names of the chart table: ImeDD holds the label text and VrDD the summed decimal
    ''' value.
    ''' </summary>
    Private Const ImeDD As String = "ImeDD"
    Private Const VrDD As String = "VrDD"

    Public Shared Function PrikaziDij(ByVal gTabelata As DataTable, _
                                      ByVal wColNameVrednosti As String, _
                                      ByVal wRasporedKoloni As DataGridTableStyle, _
                                      ByVal wProsecnaSirinaChar As Integer) As Boolean
        Dim NazivProgramaR As String = ""
        Dim Naslov2 As String = ""
        Dim wVidDijagram As VidDijagram = VidDijagram.PieChart
        Dim Ds As DataSet
        Dim prepDBdijagram As shPreglDijagram
        Dim OrigiTabela As DataTable = gTabelata
        Dim GrupiranaTabela As DataTable
        Dim wTopX As Integer
        Dim wPrikOstatok As Boolean
        Dim Ri As Integer
        Dim Ki As Integer
        If OrigiTabela Is Nothing Then Return False
        Ri = OrigiTabela.Rows.Count
        Ki = OrigiTabela.Columns.Count
        Ds = FormDataSet()
        Dim wCoeckiIminjaColumns As String = ""
        Dim wColumnNameIminjaColumns As String = ""
        Dim wVrednNameIminja As String = ""
        Dim wVrednCoeckiIminja As String = ""
        ' Fills the ByRef lists with the visible label columns and the numeric value columns, each
        ' entry followed by a comma.
        Call NajdiFlexNasloviKoloni(wRasporedKoloni, wColumnNameIminjaColumns, wProsecnaSirinaChar, wCoeckiIminjaColumns, wVrednNameIminja, wVrednCoeckiIminja)
        Dim wiVredCol As Integer
        ' Preselects the value column named by the caller; if it is not among the numeric columns,
        ' IndexOf gives -1 and the first one is used.
        wiVredCol = Array.IndexOf(wVrednNameIminja.Split(CChar(",")), wColNameVrednosti)
        If wiVredCol < 0 Then wiVredCol = 0

        wTopX = 100
        wPrikOstatok = True
        Dim gOdbranaKolona, gOdbranaVredn As Integer
        Dim gDolzNaslov As Integer
        gOdbranaKolona = 0
        gOdbranaVredn = 0
        gDolzNaslov = 12

        Dim NejziPanel As NasPanelPopUpDijagram = New NasPanelPopUpDijagram(5, 100, wCoeckiIminjaColumns, wVrednCoeckiIminja, wiVredCol)
        NejziPanel.Aktiviraj()
        NejziPanel.ShowDialog()
        ' If the dialog closes without a result, nothing is drawn and False is returned.
        If NejziPanel.ImaRezultat = False Then NejziPanel.Dispose() : Return False
        wTopX = NejziPanel.TopX
        wPrikOstatok = NejziPanel.PrikOst
        gOdbranaKolona = NejziPanel.OdbranNaslov
        gOdbranaVredn = NejziPanel.OdbranaVredn
        gDolzNaslov = NejziPanel.DolzNaslov
        wVidDijagram = NejziPanel.KojDijagram
        NejziPanel.Dispose()
        Dim wNiza() As String
        ' The name list and the header list are indexed with the same choice, so the name drives
        ' grouping and the header of that column becomes the title NazivProgramaR.
        wNiza = Split(wColumnNameIminjaColumns, ",")
        wColumnNameIminjaColumns = wNiza(gOdbranaKolona)
        wNiza = Split(wCoeckiIminjaColumns, ",")
        NazivProgramaR = wNiza(gOdbranaKolona)

        Dim wNiza1() As String
        ' The value column is picked the same way, and its header becomes the second title,
        ' Naslov2.
        wNiza1 = Split(wVrednNameIminja, ",")
        wVrednNameIminja = wNiza1(gOdbranaVredn)
        wNiza1 = Split(wVrednCoeckiIminja, ",")
        Naslov2 = wNiza1(gOdbranaVredn)

        If GrupirajProcistiTabela(GrupiranaTabela, OrigiTabela, wColumnNameIminjaColumns, wVrednNameIminja) = False Then Return False
        ' Sorting by total, descending, puts the largest groups first, so the top-X cut in
        ' NapolniTabela keeps them; with TopX 0 the groups stay in label order.
        If wTopX > 0 Then Call Sortiraj(GrupiranaTabela, VrDD, True)
        If NapolniTabela(Ds.Tables(0), GrupiranaTabela, wTopX, wPrikOstatok, gDolzNaslov) = False Then Return False
        ' An empty chart table counts as success but opens no preview.
        If Ds.Tables(0).Rows.Count = 0 Then Return True
        Dim WNazivNaTab As String
        Dim NazivNaProgr As String
        Dim KojDijagram As String
        WNazivNaTab = "Dijagram"
        NazivNaProgr = "Dijagram"
        ' Pie is the default code; each other type overrides it with D, HB, L or VB.
        KojDijagram = "P"
        If wVidDijagram = VidDijagram.DoughnutChart Then KojDijagram = "D"
        If wVidDijagram = VidDijagram.HorBarChart Then KojDijagram = "HB"
        If wVidDijagram = VidDijagram.LineChart Then KojDijagram = "L"
        If wVidDijagram = VidDijagram.VertBarChart Then KojDijagram = "VB"
        Ds.Tables(0).TableName = WNazivNaTab
        prepDBdijagram = New shPreglDijagram("Dijagram", "Dijagram", "", NazivProgramaR, Naslov2)
        prepDBdijagram.Text = NazivNaProgr
        prepDBdijagram.OutPutNa = "E"
        prepDBdijagram.PostTekRep(Ds)
        prepDBdijagram.Startuvaj()
        prepDBdijagram.VidDijagram(KojDijagram)
        prepDBdijagram.Show()
        Return True
    End Function
    ''' <summary>
    ''' Each call returns a new DataSet with one empty table of an ImeDD string column and a VrDD
    ''' decimal column, used both for grouping and for the final chart data.
    ''' </summary>
    Private Shared Function FormDataSet() As DataSet
        Dim DsNapolni As DataSet = New DataSet()
        Dim tblDij As DataTable = New DataTable("Dijag")
        DsNapolni.Tables.Add(tblDij)
        tblDij.Columns.Add(ImeDD, System.Type.GetType("System.String"))
        tblDij.Columns.Add(VrDD, System.Type.GetType("System.Decimal"))
        Return DsNapolni
    End Function

    ''' <summary>
    ''' Groups runs of equal labels in the label-sorted table and returns them in tblGrup. Example:
    ''' labels A, A, B with values 2, 3, 4 give A = 5 and B = 4.
    ''' </summary>
    Private Shared Function GrupirajProcistiTabela(ByRef tblGrup As DataTable, _
                        ByVal OrigTabela As DataTable, _
                        ByVal wColNameIminja As String, _
                        ByVal wColNameVrednosti As String) As Boolean

        Dim Iter As Integer
        Dim kolkuRedovi As Integer = OrigTabela.Rows.Count
        Dim Drow As DataRow, DrowOrig As DataRow
        Dim OdbTekucaIminja As String
        Dim VrednTek As Decimal
        Dim wNovaVrednost As String
        Dim DsNapolni As DataSet
        Dim Vistinito As Boolean = True
        Dim i As Integer = 0
        Dim TotalPoGrupa As Decimal
        OdbTekucaIminja = ""
        TotalPoGrupa = 0
        DsNapolni = FormDataSet()
        tblGrup = DsNapolni.Tables(0)
        ' Sortiraj replaces only this ByVal parameter with a sorted copy, so the caller's table
        ' keeps its row order.
        Call Sortiraj(OrigTabela, wColNameIminja, False)
        kolkuRedovi = OrigTabela.Rows.Count
        Try
            For Iter = 0 To kolkuRedovi - 1
                DrowOrig = OrigTabela.Rows(Iter)
                ' Rows with any non-blank text in xxxsum12 are left out of the totals; the column
                ' must exist, because a missing one throws into the Catch.
                If Konv.ObjVoStr(DrowOrig("xxxsum12")).Trim = "" Then
                    wNovaVrednost = Konv.ObjVoStr(DrowOrig(wColNameIminja))
                    VrednTek = Konv.ObjVoDec(DrowOrig(wColNameVrednosti))
                    ' i counts the rows in the current group; testing i <= 0 forces the first row
                    ' to open a group even when its label equals the initial empty
                    ' OdbTekucaIminja.
                    If wNovaVrednost <> OdbTekucaIminja OrElse i <= 0 Then
                        If i > 0 Then
                            Drow = tblGrup.NewRow
                            Drow(ImeDD) = OdbTekucaIminja
                            Drow(VrDD) = TotalPoGrupa
                            tblGrup.Rows.Add(Drow)
                        End If
                        OdbTekucaIminja = wNovaVrednost
                        i = 0
                        TotalPoGrupa = 0
                    End If
                    TotalPoGrupa = TotalPoGrupa + VrednTek
                    i = i + 1
                End If
            Next
            ' The last open group is written here, because the loop only writes a group when the
            ' next label differs.
            If i > 0 Then
                Drow = tblGrup.NewRow
                Drow(ImeDD) = OdbTekucaIminja
                Drow(VrDD) = TotalPoGrupa
                tblGrup.Rows.Add(Drow)
            End If
        Catch ex As Exception
            ' Any exception shows its message and makes PrikaziDij stop without a chart.
            MsgBox(ex.Message)
            MsgBox("Column must contain NUMERIC values")
            Return False
        End Try
        Return Vistinito
    End Function
    ''' <summary>
    ''' Copies the first wKolkuPrvi_X groups and, if wPrikOstatok is set, sums the rest into one
    ''' Other row; a limit of 0 or less copies every row. Example: totals 9, 5, 3, 1 with a limit of
    ''' 2 give 9, 5 and Other 4.
    ''' </summary>
    Private Shared Function NapolniTabela(ByVal tblDij As DataTable, _
                        ByVal OrigTabela As DataTable, _
                        ByVal wKolkuPrvi_X As Integer, _
                        ByVal wPrikOstatok As Boolean, _
                          ByVal iDolzNaslov As Integer) As Boolean
        Dim Iter As Integer
        Dim kolkuRedovi As Integer = OrigTabela.Rows.Count
        Dim Drow As DataRow, DrowOrig As DataRow
        Dim Vistinito As Boolean = True
        Dim i As Integer = 0
        Dim TotalPoOstanato As Decimal
        TotalPoOstanato = 0
        Try
            For Iter = 0 To kolkuRedovi - 1
                DrowOrig = OrigTabela.Rows(Iter)
                i = i + 1
                If wKolkuPrvi_X > 0 AndAlso i > wKolkuPrvi_X Then
                    ' Without the remainder there is nothing more to copy, so the loop stops
                    ' early.
                    If wPrikOstatok = False Then Exit For
                    TotalPoOstanato = TotalPoOstanato + Konv.ObjVoDec(DrowOrig(VrDD))
                Else
                    Drow = tblDij.NewRow
                    Drow(ImeDD) = DrowOrig(ImeDD)
                    ' Labels are cut to iDolzNaslov characters and trimmed; with a length of 3,
                    ' Apples becomes App.
                    Drow(ImeDD) = Mid(Drow(ImeDD).ToString.PadRight(100), 1, iDolzNaslov).Trim
                    Drow(VrDD) = DrowOrig(VrDD)
                    tblDij.Rows.Add(Drow)
                End If
            Next
            ' Other is added only for a positive remainder, so a remainder of zero or less is left
            ' out of the chart.
            If TotalPoOstanato > 0 Then
                Drow = tblDij.NewRow
                Drow(ImeDD) = "Other"
                Drow(VrDD) = TotalPoOstanato
                tblDij.Rows.Add(Drow)
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            MsgBox("Column must contain NUMERIC values")
            Return False
        End Try
        Return Vistinito
    End Function

    ''' <summary>
    ''' Rebuilds the table in sorted order. Select with the always-true filter 1=1 returns every
    ''' current row ordered by the column, and those rows are imported into an empty clone that
    ''' replaces the ByRef argument under the same table name.
    ''' </summary>
    Private Shared Sub Sortiraj(ByRef Tabela As DataTable, ByVal wColNameVrednosti As String, ByVal wDescending As Boolean)
        Dim tblRez As DataTable = Tabela.Clone()
        Dim DrRed As DataRow
        Dim wSortSel As String
        Dim Drs() As DataRow
        Dim ImeTabela As String = Tabela.TableName
        wSortSel = wColNameVrednosti
        If wDescending Then wSortSel = wSortSel & " DESC"
        Drs = Tabela.Select("1=1", wSortSel, DataViewRowState.CurrentRows)
        For Each DrRed In Drs
            tblRez.ImportRow(DrRed)
        Next
        Tabela = tblRez
        Tabela.TableName = ImeTabela
    End Sub

    ''' <summary>
    ''' Runs the seven-argument search, then through OrElse repeats it with 1 in place of 10 only if
    ''' the first pass returns False. Both passes append to the same ByRef lists.
    ''' </summary>
    Private Shared Function NajdiFlexNasloviKoloni(ByVal wRasporedKoloni As DataGridTableStyle, _
                                                    ByRef wColNameIminja As String, _
                               ByVal wProsecnaSirinaChar As Integer, _
                               ByRef wCoeckiIminja As String, _
                               ByRef wVrednNameIminja As String, _
                               ByRef wVrednCoeckiIminja As String) As Boolean
        Return NajdiFlexNasloviKoloni(wRasporedKoloni, wColNameIminja, wProsecnaSirinaChar, 10, wCoeckiIminja, wVrednNameIminja, _
                                        wVrednCoeckiIminja) OrElse NajdiFlexNasloviKoloni(wRasporedKoloni, _
                                             wColNameIminja, wProsecnaSirinaChar, 1, wCoeckiIminja, _
                                        wVrednNameIminja, wVrednCoeckiIminja)
    End Function
    Private Shared Function NajdiFlexNasloviKoloni(ByVal wRasporedKoloni As DataGridTableStyle, _
                                               ByRef wColNameIminja As String, _
                              ByVal wMinChars As Integer, _
                              ByVal wProsecnaSirinaChar As Integer, _
                              ByRef wCoeckiIminja As String, _
                              ByRef wVrednNameIminja As String, _
                              ByRef wVrednCoeckiIminja As String) As Boolean
        Dim ObjKol As DataGridMojColumnStyle
        Dim wMinSirinaKol As Integer
        wMinSirinaKol = wMinChars * 10
        ' A column counts as a label column when it is visible (Width > 0), its ImeId does not
        ' start with prazen or xxx, and DaliBrojac is not D. A value column must also have
        ' KojTipPodatoci N, so every value column also appears in the label lists.
        For Each ObjKol In wRasporedKoloni.GridColumnStyles
            If ObjKol.Width > 0 AndAlso _
                ((Not ObjKol.ImeId.StartsWith("prazen")) AndAlso (Not ObjKol.ImeId.StartsWith("xxx"))) AndAlso _
               ObjKol.DaliBrojac <> "D" Then
                wColNameIminja = wColNameIminja & ObjKol.ImeId & ","
                wCoeckiIminja = wCoeckiIminja & ObjKol.HeaderText & ","
            End If
            If ObjKol.Width > 0 AndAlso _
                ObjKol.KojTipPodatoci = "N" AndAlso _
                ((Not ObjKol.ImeId.StartsWith("prazen")) AndAlso (Not ObjKol.ImeId.StartsWith("xxx"))) AndAlso _
                ObjKol.DaliBrojac <> "D" Then
                wVrednNameIminja = wVrednNameIminja & ObjKol.ImeId & ","
                wVrednCoeckiIminja = wVrednCoeckiIminja & ObjKol.HeaderText & ","
            End If
        Next
        ' True means at least one label column was found; the lists keep their trailing comma.
        wColNameIminja = wColNameIminja.Trim()
        If wColNameIminja <> "" Then Return True
        Return False
    End Function

End Class
