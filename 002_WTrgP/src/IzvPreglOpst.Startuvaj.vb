' Output for a Crystal report form, chosen by the shared sOutput code: "P" prints, "E" shows the
' report in crViewer, "G" builds the on-screen grid, "XLS"/"StXLS" export to Excel, and "T"/"X"
' save text or XML. Startuvaj is the entry point and runs once the report's data is in dsTek.
' ZacuvajExcel and ZacuvajPDF each reload the .rpt file and rebind dsTek before exporting.
' PostSubReport adds each subreport's table to dsTek and rebinds oRpt for the outputs that use it.
' PostParam fills the header parameters, summary info and formula texts from company settings and
' the field list that AnalizaPolinjaReport collects.
Imports System.IO
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports WTrgP.Zemi
Imports System.Data.SqlClient

Partial Public Class IzvPreglOpst : Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' Reads the paper name selected in the shared form's lstPapers list, trimmed, and returns ""
    ''' when the list has no items.
    ''' </summary>
    Private Shared Function DajPaperSize() As String
        If modPrv.oForm.lstPapers.Items.Count > 0 Then
            Return modPrv.oForm.lstPapers.Text.Trim
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Returns the trimmed report title typed on the shared form, or "" when the box is blank or
    ''' holds only spaces.
    ''' </summary>
    Private Shared Function DajNaslovIzv() As String
        If modPrv.oForm.txtNaslovIzv.Text.Trim <> "" Then
            Return modPrv.oForm.txtNaslovIzv.Text.Trim
        End If
        Return ""
    End Function
    ''' <summary>
    ''' FiltTab, when given, runs against the dsTek table named sImeStProc before any output is
    ''' made. dsPoinakovOpc is an alternative data set; it goes to the fill routine and to the draft
    ''' printer instead of dsTek. Each branch reads the shared fields sOutput, sDraft and
    ''' sPaperFormat, so they must be set before this call.
    ''' </summary>
    Public Sub Startuvaj(ByVal acSpremniVrednosti As Object(), ByVal SufiksXml As String, _
    ByVal FiltTab As FilterTabela, ByVal dsPoinakovOpc As DataSet)
        Dim IdSumi() As String
        If Not FiltTab Is Nothing Then
            gTabelata = dsTek.Tables(sImeStProc)
            FiltTab(gTabelata)
        End If
        Me.FLXG_acSpremniVrednosti = acSpremniVrednosti
        Me.FLXG_SufiksXml = SufiksXml

        ' Removes the "*L" marker before the format is used as a paper name. For example, "A5*L"
        ' becomes "A5".
        If InStr(sPaperFormat, "*L") > 0 Then
            sPaperFormat = Replace(sPaperFormat, "*L", "")
        End If
        ' Draft printing goes entirely to the bRutinaPecatiDraft delegate and skips the Crystal
        ' print path below. It runs only when that delegate has been assigned.
        If sOutput = "P" AndAlso sDraft = True AndAlso Not bRutinaPecatiDraft Is Nothing Then
            If dsPoinakovOpc Is Nothing Then
                bRutinaPecatiDraft(Me, dsTek)
            Else
                bRutinaPecatiDraft(Me, dsPoinakovOpc)
            End If
        Else
            If sOutput = "P" Then
                ' If filling raises an ArithmeticException, the fill is attempted exactly once
                ' more. A second exception of that kind is not caught here.
                Try
                    PolniRptSoPodat(dsPoinakovOpc)
                Catch ex2 As ArithmeticException
                    PolniRptSoPodat(dsPoinakovOpc)
                End Try
                Dim i As Integer
                Try
                    Dim PaperId As Integer

                    ' Printer choice: DajPrinter's result wins. If it is blank, sCustomPrn is
                    ' used. If both are blank, the report keeps its own printer setting and sPrn
                    ' stays blank for the paper lookup.
                    sPrn = DajPrinter()
                    If sPrn.Trim <> "" Then
                        oRpt.PrintOptions.PrinterName = sPrn
                    Else
                        If sCustomPrn <> "" Then
                            oRpt.PrintOptions.PrinterName = sCustomPrn
                            sPrn = sCustomPrn
                        End If
                    End If


                    ' Paper size is set only when no local printer is named. An explicit format is
                    ' resolved to an ID for the chosen printer. Otherwise the company default maps
                    ' "FanFold" to PaperSize 40 and "A4" to PaperSize 9, and any other default
                    ' leaves the report's size unchanged.
                    If sLokalPrn.Trim = "" Then
                        If sPaperFormat <> "" Then
                            PaperId = 0
                            PaperId = DajPaperID(sPrn, sPaperFormat)
                            oRpt.PrintOptions.PaperSize = CType(PaperId, PaperSize)
                        ElseIf Zemi.DefPaperSize <> "" Then
                            If Zemi.DefPaperSize = "FanFold" Then
                                oRpt.PrintOptions.PaperSize = CType(40, PaperSize)
                            ElseIf Zemi.DefPaperSize = "A4" Then
                                oRpt.PrintOptions.PaperSize = CType(9, PaperSize)
                            End If
                        End If
                    End If

                    ' Each pass prints one collated copy. With bKolkuKopii = 3, i runs 0 to 2,
                    ' giving three print jobs; with 0, nothing is printed.
                    For i = 0 To bKolkuKopii - 1
                        oRpt.PrintToPrinter(1, True, 0, 0)
                    Next
                Catch ex As Exception
                    MessageBox.Show(ex.Message, "GRESKA VO PECATENJE")
                End Try

                ' The alternate-printer flag is reset after every print attempt, including one
                ' that failed and showed the error box.
                bImaAltPrn = False

            ElseIf sOutput = "E" Then
                Try
                    PolniRptSoPodat(dsPoinakovOpc)
                    crViewer.ReportSource = oRpt
                Catch ex2 As ArithmeticException
                    PolniRptSoPodat(dsPoinakovOpc)
                    crViewer.ReportSource = oRpt
                End Try

                ' The viewer is zoomed only after ReportSource is set; zooming needs a loaded
                ' report.
                crViewer.Zoom(2)
            ElseIf sOutput = "G" Then
                ' Grid output passes empty filter, sort and grouping values, so the grid opens
                ' without any master filtering.
                CistoStartuvaj(acSpremniVrednosti, SufiksXml, "", "", "", "", "")
            ElseIf sOutput = "XLS" Then
                Dim SDExcel As New SaveFileDialog
                Dim sKadeExcel As String = ""
                ' The last Excel folder comes from KadeSaveExcel. When it is blank, the dialog
                ' starts at C:\.
                Dim sKojExcel As String = ObjVoStr(KadeSaveExcel)
                If sKojExcel.Trim = "" Then
                    sKojExcel = "C:\"
                End If

                With SDExcel
                    .InitialDirectory = sKojExcel
                    ' Colons are stripped because they are not allowed in Windows file names. For
                    ' example, "Sales: North" is suggested as "Sales North".
                    .FileName = Replace(sNslRep, ":", "")
                    .Filter = "Microsoft Excel|*.xls"
                    .FilterIndex = 1
                    If .ShowDialog = DialogResult.OK Then
                        sKadeExcel = .FileName
                    Else
                        ' Cancelling the dialog ends Startuvaj here, after sPaperFormat is
                        ' cleared.
                        sPaperFormat = ""
                        Return
                    End If
                End With
                ZacuvajExcel(sKadeExcel)
            ElseIf sOutput = "StXLS" Then
                ' Saves straight to a fixed folder under the report's internal name, with no
                ' dialog. An existing file of that name is overwritten by the export.
                Dim sKadeExcel As String = "C:\trgstori\" & sImeRep & ".xls"
                ZacuvajExcel(sKadeExcel)
            ElseIf sOutput = "T" OrElse sOutput = "X" Then
                If Not bRutinaSpecTxtIzv Is Nothing Then
                    ' The grid is built only when a special text routine exists. Its call here
                    ' differs from the "G" path by passing False and the IdSumi array.
                    GridSredi(dsTek, dgIzv, sImeStProc, acSpremniVrednosti, SufiksXml, False, IdSumi, "", "", "", "", "")
                End If
                ' The answer to the format question picks the writer: a true result saves
                ' tab-delimited text, anything else saves XML.
                If Msg.Norrelor("odberi-format", "", DaNe.Ne, False, "txt", "xml") Then
                    PecVoTxtSoSaveDialog(sNslRep, dsTek, bRutinaSpecTxtIzv, IdSumi)
                Else
                    PecVoXmlSoSaveDialog(sNslRep, dsTek, bRutinaSpecTxtIzv, IdSumi)
                End If
            End If
        End If
        ' Clears the Shared paper format so the next report does not inherit it. The early Return
        ' on a cancelled Excel dialog clears it before leaving.
        sPaperFormat = ""
    End Sub
    ''' <summary>
    ''' Builds the on-screen grid through GridSredi and reports failure with a message box. An
    ''' ArithmeticException during grid setup is swallowed, so the timers below are still created.
    ''' </summary>
    Private Sub CistoStartuvaj(ByVal acSpremniVrednosti As Object(), ByVal SufiksXml As String, _
                               Optional ByVal wMasterFilter As String = "", _
                               Optional ByVal wMasterSort As String = "", _
                               Optional ByVal wMasterDetalniRediciGrupa As String = "", _
                               Optional ByVal wMasterSortPoGrupa As String = "", _
                               Optional ByVal wNapredKoloniID As String = "")
        Try
            If Not GridSredi(dsTek, dgIzv, sImeStProc, acSpremniVrednosti, SufiksXml, True, Nothing, _
             wMasterFilter, wMasterSort, wMasterDetalniRediciGrupa, wMasterSortPoGrupa, wNapredKoloniID) Then
                MsgBox("Greska vo kreiranje na EKRANSKI izvestaj.  Probaj so Print-Preview")
            End If
        Catch ex2 As ArithmeticException
            'grid e komliciran, treba i toa da prodebaguvam
            ' za sega..ova sto najdobro moze da bide...
        End Try
        ' New timers are created on every call. The resize timer starts disabled. bTimer is one of the
        ' window's components, so a window closed before it ticks leaves no tick (with its SendWait's
        ' DoEvents) to run later inside another window.
        bTimer = New Timer(components)
        bTimer.Interval = 300
        bTimer.Enabled = True
        bTimerResize = New Timer
        bTimerResize.Interval = 50
        bTimerResize.Enabled = False
    End Sub

    ''' <summary>
    ''' Asks for a .txt path starting in SrvTxt.DefFolder and returns silently on cancel. Without a
    ''' special routine the whole data set is written by SrvTxt.StaviVoTxt; otherwise the routine
    ''' receives the data set, the path and the IdSumi values.
    ''' </summary>
    Private Sub PecVoTxtSoSaveDialog(ByVal NslRep As String, ByVal dsNekoj As DataSet, _
          ByVal RutinaSpecTxtIzv As SrvTxt.SpecStaviVoTxt, ByVal acIdSumi() As String)

        Dim SDTxt As New SaveFileDialog
        Dim sKadeTxt As String = ""
        With SDTxt
            .InitialDirectory = SrvTxt.DefFolder
            ' With ValidateNames off, the dialog accepts the report title as typed, even if it
            ' contains characters a validated name would reject.
            .ValidateNames = False
            .FileName = NslRep.Trim
            .Filter = "Txt File Tab Delimited|*.txt"
            .FilterIndex = 1
            If .ShowDialog = DialogResult.OK Then
                sKadeTxt = .FileName
            Else : Return
            End If
        End With
        If RutinaSpecTxtIzv Is Nothing Then
            SrvTxt.StaviVoTxt(dsNekoj, sKadeTxt)
        Else
            RutinaSpecTxtIzv(dsNekoj, sKadeTxt, "", acIdSumi)
        End If
    End Sub
    ''' <summary>
    ''' Writes the data set with its schema so column types survive a later reload. The file is
    ''' replaced if it already exists.
    ''' </summary>
    Private Sub PecVoXmlSoSaveDialog(ByVal NslRep As String, ByVal dsNekoj As DataSet, _
             ByVal RutinaSpecTxtIzv As SrvTxt.SpecStaviVoTxt, ByVal acIdSumi() As String)
        Dim SDXml As New SaveFileDialog
        Dim sKadeXml As String = ""
        With SDXml
            .InitialDirectory = SrvTxt.DefFolder
            .DefaultExt = "xml"
            .ValidateNames = False
            .FileName = NslRep.Trim
            .Filter = "XML Dokumenti|*.xml"
            .FilterIndex = 1
            If .ShowDialog = DialogResult.OK Then
                sKadeXml = .FileName
            Else : Return
            End If
        End With
        dsNekoj.WriteXml(sKadeXml, XmlWriteMode.WriteSchema)
    End Sub
    ''' <summary>
    ''' Loads a fresh copy of the report definition, binds dsTek and exports to the given path in
    ''' Excel format. Any formatting set on oRpt before this call is replaced by the reload.
    ''' </summary>
    Private Sub ZacuvajExcel(ByVal KojExcel As String)
        Dim sKadeExcel As String = KojExcel
        Dim definExcel As ExcelFormatOptions
        definExcel = New ExcelFormatOptions
        ' Fixed-width mode puts column headings on the sheet and gives every column the same
        ' width. A bFixSirKolExcel of 0 or 1 falls back to 4000; for example, 2500 is used as is.
        If FixniColXLS = True Then 'pocitaj east mesta iliiiiiiiiii...
            definExcel.ExcelTabHasColumnHeadings = True
            definExcel.ExcelUseConstantColumnWidth = True
            If bFixSirKolExcel > 1 Then
                definExcel.ExcelConstantColumnWidth = bFixSirKolExcel
            Else
                definExcel.ExcelConstantColumnWidth = 4000
            End If
        End If
        ' The file name comes from ProbajDrugoImeFirma_RPT given the base path and the company
        ' report setting, with ".rpt" appended. The load must come before SetDataSource because
        ' loading replaces the bound data.
        oRpt.Load(ProbajDrugoImeFirma_RPT(PatekaRep & sImeRep, TekParam.FirmaRPT) & ".rpt")
        oRpt.SetDataSource(dsTek)
        Dim oDisk As DiskFileDestinationOptions = New DiskFileDestinationOptions
        oDisk.DiskFileName = sKadeExcel
        Dim oExc As ExportOptions
        oExc = oRpt.ExportOptions
        With oExc
            .DestinationOptions = oDisk
            .ExportDestinationType = ExportDestinationType.DiskFile
            .ExportFormatType = ExportFormatType.Excel
            .FormatOptions = definExcel
        End With
        oRpt.Export()
    End Sub
    ''' <summary>
    ''' Same load, bind and export sequence as the Excel export, but in PDF format with default PDF
    ''' options.
    ''' </summary>
    Private Sub ZacuvajPDF(ByVal KojPDF As String)
        Dim sKadePDF As String = KojPDF
        Dim definPDF As PdfRtfWordFormatOptions
        definPDF = New PdfRtfWordFormatOptions

        oRpt.Load(ProbajDrugoImeFirma_RPT(PatekaRep & sImeRep, TekParam.FirmaRPT) & ".rpt")
        oRpt.SetDataSource(dsTek)
        Dim oDisk As DiskFileDestinationOptions = New DiskFileDestinationOptions
        oDisk.DiskFileName = sKadePDF
        Dim oExc As ExportOptions
        oExc = oRpt.ExportOptions
        With oExc
            .DestinationOptions = oDisk
            .ExportDestinationType = ExportDestinationType.DiskFile
            .ExportFormatType = ExportFormatType.PortableDocFormat
            .FormatOptions = definPDF
        End With
        oRpt.Export()
    End Sub

    ''' <summary>
    ''' Fills a dsTek table named after the subreport's stored procedure, then appends that name, on
    ''' a new line, to SiteSubRepProc. Each call adds a table and a line, so calling it twice with
    ''' one name adds the rows again to the same table.
    ''' </summary>
    Public Sub PostSubReport(ByVal KomandaSql As SqlCommand, ByVal ImeStoredProcSub As String)
        iAdapt.SelectCommand = KomandaSql
        iAdapt.Fill(dsTek, ImeStoredProcSub)
        SiteSubRepProc = SiteSubRepProc & vbCrLf & ImeStoredProcSub
        ' Draft printing uses its own routine, so the empty check and rebinding below are skipped.
        If sOutput = "P" AndAlso sDraft Then
            Exit Sub
        End If
        Try
            ' When bIzlezPriPrazen is set and the subreport returned no rows, PrzTabela signals
            ' the empty result and the report is not rebound. An exception while reading the table
            ' is ignored and rebinding goes ahead.
            If bIzlezPriPrazen AndAlso dsTek.Tables(ImeStoredProcSub).Rows.Count < 1 Then
                PrzTabela = True
                Exit Sub
            End If
        Catch ex As Exception
        End Try
        ' Rebinding lets oRpt see the newly added table. The grid and text outputs read dsTek
        ' directly and do not need it.
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            oRpt.SetDataSource(dsTek)
        End If
    End Sub
    Private Sub AnlzaParam(ByVal MoiPolinja As IzvIfc)
    End Sub
    ''' <summary>
    ''' Walks every section and records the trimmed names of field and text objects in MoiPolinja.
    ''' Each subreport is opened by name and walked recursively, so its names join the same list.
    ''' </summary>
    Private Sub AnalizaPolinjaReport(ByVal crSections As Sections, ByVal MoiPolinja As IzvIfc)
        Dim crCrossTabObject As CrossTabObject
        Dim crFieldObject As FieldObject
        Dim crReportObject As ReportObject
        Dim crReportObjects As ReportObjects
        Dim crSection As Section
        Dim crSubreportDocument As ReportDocument
        Dim crSubreportObject As SubreportObject
        Dim crTextObject As TextObject
        For Each crSection In crSections
            crReportObjects = crSection.ReportObjects
            For Each crReportObject In crReportObjects
                Select Case crReportObject.Kind
                    Case ReportObjectKind.FieldObject
                        crFieldObject = CType(crReportObject, FieldObject)
                        MoiPolinja.DodajPole(crFieldObject.Name.ToString.Trim)
                    Case ReportObjectKind.TextObject
                        crTextObject = CType(crReportObject, TextObject)
                        MoiPolinja.DodajPole(crTextObject.Name.ToString.Trim)
                    Case ReportObjectKind.SubreportObject
                        crSubreportObject = CType(crReportObject, SubreportObject)
                        crSubreportDocument = crSubreportObject.OpenSubreport(crSubreportObject.SubreportName)
                        AnalizaPolinjaReport(crSubreportDocument.ReportDefinition.Sections, MoiPolinja)
                    Case ReportObjectKind.CrossTabObject
                        crCrossTabObject = CType(crReportObject, CrossTabObject)
                        Select Case crCrossTabObject.Kind
                            Case ReportObjectKind.FieldObject
                                crFieldObject = CType(crReportObject, FieldObject)
                                MoiPolinja.DodajPole(crFieldObject.Name.ToString.Trim)
                            Case ReportObjectKind.TextObject
                                crTextObject = CType(crReportObject, TextObject)
                                MoiPolinja.DodajPole(crTextObject.Name.ToString.Trim)
                        End Select
                End Select
            Next
        Next
    End Sub
    ''' <summary>
    ''' Sets the company header parameters, alternate row colour, summary info and formula texts on
    ''' oRpt. This applies only to the print, screen, grid and Excel outputs. The parameters
    ''' IMEPRET, ADRESA, SMESTO and Altboja must exist in the loaded report.
    ''' </summary>
    Private Sub PostParam(ByVal MoiPolinja As IzvIfc)
        Dim crBrStr, crStrDatum As FormulaFieldDefinition
        Dim crFormuli As FormulaFieldDefinitions
        Dim crVkupnoStavki As FormulaFieldDefinition
        Dim PoleRep As IzvIfc.PolinjaReport
        Dim sAdresaOE, sImeOE, sJazik, sMestoOE As String
        Dim Gr As Greski
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            sImeOE = ""
            sAdresaOE = ""
            sMestoOE = ""
            Dim OrgEd As BazaOrgEd
            Dim iRgb1, iRgb2, iRgb3 As Integer
            If OrgEdMestoNaslov <> "" Then
                OrgEd = New BazaOrgEd
                With OrgEd
                    ' Only the unit's name is taken from the loaded unit. The address and place
                    ' stay empty, so they always come from TekParam or Zemi.
                    If .Podigni(OrgEdMestoNaslov, PodigniOpcii.Postoecki, Gr) Then
                        sImeOE = .ImeOE
                    End If
                End With
            End If
            ' Precedence for each header value: organisational unit, then TekParam, then the Zemi
            ' default.
            If sImeOE <> "" Then
                pdvImePret.Value = sImeOE
            ElseIf TekParam.ImePret <> "" Then
                pdvImePret.Value = TekParam.ImePret
            Else
                pdvImePret.Value = Zemi.ImePret
            End If
            ' pvCollection is reused for every parameter, so it is cleared first; otherwise the
            ' previous parameter's value would be applied as well.
            pvCollection.Clear()
            pvCollection.Add(pdvImePret)
            oRpt.DataDefinition.ParameterFields("IMEPRET").ApplyCurrentValues(pvCollection)
            If sAdresaOE <> "" Then
                pdvAdresa.Value = sAdresaOE
            ElseIf TekParam.AdresaPret <> "" Then
                pdvAdresa.Value = TekParam.AdresaPret
            Else
                pdvAdresa.Value = Zemi.AdresaPret
            End If
            pvCollection.Clear()
            pvCollection.Add(pdvAdresa)
            oRpt.DataDefinition.ParameterFields("ADRESA").ApplyCurrentValues(pvCollection)
            ' A report language other than "MK" is appended to the place as a marker. For example,
            ' with "EN" the place "Town" becomes "Town(*EN*)".
            sJazik = Zemi.JazikIzv
            If sJazik = "MK" Then
                sJazik = ""
            Else
                sJazik = "(*" & sJazik & "*)"
            End If
            If sMestoOE <> "" Then
                pdvSMesto.Value = sMestoOE & sJazik
            ElseIf TekParam.MestoPret <> "" Then
                pdvSMesto.Value = TekParam.MestoPret & sJazik
            Else
                pdvSMesto.Value = Zemi.MestoPret & sJazik
            End If
            pvCollection.Clear()
            pvCollection.Add(pdvSMesto)
            oRpt.DataDefinition.ParameterFields("SMESTO").ApplyCurrentValues(pvCollection)
            ' The colour is rebuilt from the Zemi RGB parts only for screen output or when shading
            ' is "D". Otherwise AltBoja keeps whatever value it already holds.
            If sOutput = "E" OrElse RepShading = "D" Then
                iRgb1 = Zemi.AltRgb1
                iRgb2 = Zemi.AltRgb2
                iRgb3 = Zemi.AltRgb3
                AltBoja = RGB(iRgb1, iRgb2, iRgb3)
            End If
            pvCollection.Clear()
            pdvAltBoja.Value = AltBoja
            pvCollection.Add(pdvAltBoja)
            oRpt.DataDefinition.ParameterFields("Altboja").ApplyCurrentValues(pvCollection)
            ' sNslRep sets the title first. A field-list entry named "ii" plus the report name
            ' then overrides it.
            If sNslRep <> "" Then
                oRpt.SummaryInfo.ReportTitle = sNslRep
            End If
            If MoiPolinja.NajdiPoleReportIma("ii" & sImeRep, PoleRep) Then
                oRpt.SummaryInfo.ReportTitle = PoleRep.Tekst
            End If
            If sKomentar <> "" Then
                oRpt.SummaryInfo.ReportComments = sKomentar
            End If
            If sAvtor <> "" Then
                oRpt.SummaryInfo.ReportAuthor = sAvtor
            End If
            crFormuli = oRpt.DataDefinition.FormulaFields
            ' The date, page and item-count formulas take their text from the matching "ii"
            ' entries. Each entry is optional, but when present, the named formula must exist in
            ' the report.
            If MoiPolinja.NajdiPoleReportIma("iiDatum", PoleRep) Then
                crStrDatum = crFormuli("StrDatum")
                crStrDatum.Text = PoleRep.Tekst
            End If
            If MoiPolinja.NajdiPoleReportIma("iiStrana", PoleRep) Then
                crBrStr = crFormuli("BrStr")
                crBrStr.Text = PoleRep.Tekst
            End If
            If MoiPolinja.NajdiPoleReportIma("iiVkstavki", PoleRep) Then
                crVkupnoStavki = crFormuli("VkupnoStavki")
                crVkupnoStavki.Text = PoleRep.Tekst
            End If
            ' Latin formatting runs when any of these company settings asks for Latin or Unicode
            ' names, or when the special-mask setting equals Telnevex.
            If TekParam.P_KirLatImeArt = "L" OrElse TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex OrElse TekParam.P_KirLatGrupi = "L" OrElse TekParam.P_KirLatImeKup = "L" OrElse TekParam.UnicodeFors = "D" Then
                FormatImeLatinica(oRpt, TekParam.P_KirLatGrupi, TekParam.P_KirLatImeKup, Zemi.JazikIzv)
            End If
            If ImaOpisi = True Then
                PopolFlaOpisi()
            End If
            If TekParam.PrikUserVoRep = "D" Then
                PrikUser(oRpt)
            End If
            If TekParam.PrikVremeVoRep = "D" Then
                PrikVreme(oRpt)
            End If
            ' FormatProred runs for every covered output. PrikaziVredn runs only when PrikVredn is
            ' "N".
            FormatProred()
            If PrikVredn = "N" Then
                PrikaziVredn()
            End If
            If Zemi.JazikIzv = "MK" Then
                Exit Sub
            End If
        End If
    End Sub


End Class
