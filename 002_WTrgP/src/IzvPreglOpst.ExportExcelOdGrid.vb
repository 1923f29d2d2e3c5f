' Exports the form's grid data to a spreadsheet, either through OpenOffDriv.ExportVoOpenOff or
' through ExcelGenerator.CreateExcePregl. First it builds rZLst, a typed copy of TabelaZaLW that
' keeps only the columns listed in bDataGridIfc.KoloniZaLW with a nonzero SirinaOrig, and tags
' each column with formatting metadata in ExtendedProperties. When an xProblem column is
' configured, its values travel in the separate table TabelaXProblem, row for row with rZLst. The
' file also handles the text-export button, and runs Startuvaj with printer output set
' temporarily.
Imports System
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports WTrgP.OfficeExcel
Imports System.Windows.Forms

Imports WTrgP.DataGridIfc

Partial Public Class IzvPreglOpst
    Inherits System.Windows.Forms.Form

#Region "Glav Promen"

#End Region

#Region "Vo Excel"

    ''' <summary>
    ''' Returns False when the column limit is exceeded, when the user declines the row warning, or
    ''' when there are no rows. The Excel path returns True after generation, and the OOCalc path
    ''' returns the driver's result.
    ''' </summary>
    Private Function CistoExportExcelOdGrid(ByVal OOCalc As Boolean) As Boolean
        Dim vStlb As DataColumn
        Dim Drom, drmXX As DataRow
        Dim vTo As Integer
        Dim i As Integer
        Dim ColLWSTisijaVoExcel As ArrayList
        Dim redx As Integer
        Dim rZLst As DataTable
        Dim drTmp As DataRow

        Dim TipAsfvo As System.Type = GetType(String)

        ColLWSTisijaVoExcel = New System.Collections.ArrayList
        Dim TabelaXProblem As DataTable
        Dim CBoja As String
        Dim IBoja As Integer
        Dim o_RPp As Boolean = False

        rZLst = New DataTable("ExpExcel")
        TabelaXProblem = New DataTable("TupleXProbl")

        Dim PromLWTabele As Integer = TabelaZaLW.Columns.Count
        Dim PromLWKoloni As Integer = bDataGridIfc.KoloniZaLW.Length

        '21 feb 2008
        For vTo = 0 To PromLWKoloni - 1
            ' A column with SirinaOrig 0 is left out of the export, but if it is xproblem it still
            ' sets o_RPp, so the flag is raised whether or not that column is visible.
            If bDataGridIfc.KoloniZaLW(vTo).SirinaOrig = 0 Then
                If bDataGridIfc.KoloniZaLW(vTo).KolonaID.ToLower = "xproblem" Then
                    o_RPp = True
                End If
            Else
                ' Matches KolonaID to a table column name ignoring case and stops at the first
                ' hit, so exported columns follow KoloniZaLW order. An entry with no matching
                ' table column is skipped.
                For i = 0 To PromLWTabele - 1
                    vStlb = CType(TabelaZaLW.Columns(i), DataColumn)

                    If bDataGridIfc.KoloniZaLW(vTo).KolonaID.ToLower = vStlb.ColumnName.ToLower Then
                        Dim poslExl As String = bDataGridIfc.KoloniZaLW(vTo).TipNaKolona

                        ' Maps the type code: "N" becomes Decimal, "D" and "DT" become DateTime,
                        ' "P" becomes Byte(), and any other code becomes String.
                        If poslExl = "N" Then
                            TipAsfvo = GetType(Decimal)
                        ElseIf poslExl = "D" Then
                            TipAsfvo = GetType(DateTime)
                        ElseIf poslExl = "DT" Then
                            TipAsfvo = GetType(DateTime)
                        ElseIf poslExl = "P" Then
                            TipAsfvo = GetType(Byte())
                        Else
                            TipAsfvo = GetType(String)
                        End If
                        ' Captions are added in the same branch as the rZLst columns, so
                        ' ColLWSTisijaVoExcel(n) is the header for rZLst.Columns(n).
                        ColLWSTisijaVoExcel.Add(bDataGridIfc.KoloniZaLW(vTo).ImeKolona)

                        If bDataGridIfc.KoloniZaLW(vTo).KolonaID.ToLower = "xproblem" Then
                            o_RPp = True
                        End If

                        With rZLst.Columns.Add(vStlb.ColumnName, TipAsfvo)
                            'namesti klucna karakteristika
                            '2006.02.14
                            CBoja = bDataGridIfc.KoloniZaLW(vTo).Boja.Trim.ToUpper
                            ' A blank Boja stores color 0; otherwise the uppercased name goes
                            ' through MapBackColorExcel.
                            If CBoja = "" Then
                                IBoja = 0
                            Else
                                IBoja = DataGridMojColumnStyle.MapBackColorExcel(CBoja)
                            End If

                            ' The generators read these keys back from each column: tip, cboja,
                            ' boja, formatstr, fontime and sirina.
                            .ExtendedProperties.Add("tip", poslExl)
                            .ExtendedProperties.Add("cboja", CBoja)
                            .ExtendedProperties.Add("boja", IBoja)
                            .ExtendedProperties.Add("formatstr", bDataGridIfc.KoloniZaLW(vTo).FormatStr)
                            .ExtendedProperties.Add("fontime", bDataGridIfc.KoloniZaLW(vTo).ImeFont)
                            .ExtendedProperties.Add("sirina", bDataGridIfc.KoloniZaLW(vTo).Sirina)

                        End With
                        Exit For
                    End If

                Next i
            End If
        Next vTo

        redx = ColLWSTisijaVoExcel.Count
        ' With more than 253 exported columns, for example 260, the user is shown the count
        ' "(260)" and nothing is exported.
        If redx > 253 Then
            'raise new msg
            Msg.Kazi("mnogu-kol-excel", " (" & redx.ToString & ")")
            Return False
        End If


        Dim rR As Integer = TabelaZaLW.Rows.Count
        ' Above 65500 rows the user is asked to confirm, unless the Excel_Warn parameter is "N";
        ' answering no aborts the export.
        If rR > 65500 Then
            If TekParam.ZemiStr("Excel_Warn").Trim <> "N" Then

                'rasprasi go tuka
                If Msg.Norrelor("mnogu-red-excel", " (" & rR.ToString & ")", DaNe.Da) = False Then
                    Return False
                End If
            End If

        End If

        If o_RPp Then
            TabelaXProblem.Columns.Add("xProblem", DataGridIfc.GridVratiTip("S"))
        End If

        ' Values are copied by column name, so each rZLst column must exist in TabelaZaLW, which
        ' the matching loop ensures.
        For Each Drom In TabelaZaLW.Rows
            drTmp = rZLst.NewRow
            For Each vStlb In rZLst.Columns
                drTmp(vStlb.ColumnName) = Drom(vStlb.ColumnName)
            Next
            rZLst.Rows.Add(drTmp)

            '08 Feb 2008
            'TabelaXProblem
            If o_RPp Then
                drmXX = TabelaXProblem.NewRow

                ' This line requires TabelaZaLW to have an xProblem column whenever o_RPp is set.
                drmXX("xProblem") = Drom("xProblem")

                TabelaXProblem.Rows.Add(drmXX)
            End If
        Next

        If rZLst.Rows.Count > 0 Then

            ' Both targets receive the same header line, built as company name, address and place
            ' joined by commas, plus the comment, cleaned report title, author and cell anchors
            ' "A5" and "A6".
            If OOCalc Then

                Return OpenOffDriv.ExportVoOpenOff( _
                            rZLst, _
                            ColLWSTisijaVoExcel, _
                            TekParam.ImePret.Trim & ", " & TekParam.AdresaPret.Trim & ", " & TekParam.MestoPret, _
                            (Konv.ObjVoStr(gKoment)).Trim, _
                            (IscistiCharExcelStoNeGiSaka(Konv.ObjVoStr(NslRepLW))), _
                            (Konv.ObjVoStr(gAvtor).Trim), _
                            bSlikiParam, _
                            o_RPp, bExcelParam, "A5", "A6")
            Else

                'dodadeno 3.7.2007.

                Dim dsEXL As New DataSet
                ' rZLst is table 0 and the xProblem table, when present, is table 1.
                dsEXL.Tables.Add(rZLst)

                If o_RPp Then
                    dsEXL.Tables.Add(TabelaXProblem)
                End If

                Dim bExcelObject As New ExcelGenerator
                With bExcelObject
                    .CreateExcePregl(dsEXL, _
                                    ColLWSTisijaVoExcel, _
                                    TekParam.ImePret.Trim & ", " & TekParam.AdresaPret.Trim & ", " & TekParam.MestoPret, _
                                    (Konv.ObjVoStr(gKoment)).Trim, _
                                    (IscistiCharExcelStoNeGiSaka(Konv.ObjVoStr(NslRepLW))), _
                                     (Konv.ObjVoStr(gAvtor).Trim), _
                                     bSlikiParam, _
                                     o_RPp, bExcelParam, "A5", "A6")

                End With

                Return True

            End If
        Else

            ' An empty grid returns False without any message.
            Return False
        End If

    End Function

#End Region


#Region "Pecati na kraj"


    Private Sub btnTxt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTxt.Click
        Dim dtBL As DataTable
        dtBL = Me.dsTek.Tables(0)
        ' Writes dsTek through a save dialog, named after its first table.
        PecVoTxtSoSaveDialog(dtBL.TableName, Me.dsTek, Nothing, Nothing)
    End Sub
#End Region

    Private Sub PecatiCistoNaPrn(ByVal wBeseOutput As String)

        ' Output mode is "P" only for the duration of Startuvaj, then set to the value passed in
        ' by the caller.
        sOutput = "P"
        Startuvaj()
        sOutput = wBeseOutput

    End Sub
End Class
