' Shows, prints or exports a report built from a `.rpt` file and a DataSet on a form that hosts a
' report viewer. The caller constructs the form, sets options through the properties, and calls
' `PostTekRep` with the data. `PostTekRep` loads the report and places the viewer. A `Startuvaj`
' overload then binds the data, fills parameters and formulas, and acts according to the output
' mode. Before binding, the result table can be handed to a `FilterTabela` callback. Field and
' text object names are collected into an `IzvIfc` instance, which then supplies titles, texts,
' fonts and alignment back to the matching objects, including those in subreports. Printer choice
' and some print settings live in Shared fields, so they carry over between instances.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Public Class shPreglDijagram

    ''' <summary>
    ''' Shared across every instance, so a printer set through `Pecatar` stays in force for later
    ''' reports until changed. `DajPrinter` consults it right after `sLokalPrn`.
    ''' </summary>
    Shared bPecatar As String = ""
    ''' <summary>
    ''' When non-blank, this printer wins everywhere: `PostTekRep` and `DajPrinter` use it first.
    ''' Paper-size defaults from `PaperFormat` or `Zemi.DefPaperSize` are skipped while it is set.
    ''' </summary>
    Public Shared sLokalPrn As String = ""
    ''' <summary>
    ''' Makes `DajPrinter` return `Zemi.AltPrn` when neither a local nor a `Pecatar` printer is set.
    ''' The print paths reset it to False after printing.
    ''' </summary>
    Public Shared bImaAltPrn As Boolean = False

    Protected WithEvents gTabelata As DataTable
    ''' <summary>
    ''' One report document serves every output path. It must be loaded, by `PostTekRep` or by
    ''' `ZacuvajExcel` for StXLS, before data, parameters or print options are applied to it.
    ''' </summary>
    Public oRpt As New CrystalDecisions.CrystalReports.Engine.ReportDocument
    Private bKolkuKopii As Int32 = 1
    ''' <summary>
    ''' Constant column width for Excel export when `FixniColVoExcel` is on. A value of 1 or less
    ''' falls back to 4000.
    ''' </summary>
    Private bFixSirKolExcel As Int32 = 4000
    Private WithEvents crViewer As New CrystalDecisions.Windows.Forms.CrystalReportViewer
    ''' <summary>
    ''' Callback that receives the result table from `Startuvaj` before the report is bound, so a
    ''' caller can remove or edit rows in place.
    ''' </summary>
    Public Delegate Sub FilterTabela(ByVal Tabela As DataTable)
    ''' <summary>
    ''' `sImeRep` is the `.rpt` file name without its extension. `sImeStProc` names the DataSet
    ''' table that is bound, filtered and checked for emptiness.
    ''' </summary>
    Protected sImeRep, sImeStProc As String
    ''' <summary>
    ''' Output mode: "E" shows the report in the viewer, "P" prints at once, "XLS" asks where to
    ''' save an Excel export, and "StXLS" exports to a fixed path. "G" only receives parameters and
    ''' key handling.
    ''' </summary>
    Protected sOutput As String = "E"
    Public sNslRep, sKomentar, sAvtor As String
    ''' <summary>
    ''' "L" selects landscape in `PostTekRep`; any other value is treated as portrait.
    ''' </summary>
    Private sOrientation As String = "P"
    ''' <summary>
    ''' Only "A5" has an effect, and only when no local printer is set.
    ''' </summary>
    Private sPaperFormat As String = "D"
    Private sProred As String = "N"
    Private LevaMarg As Int32 = 0
    Private DesnaMarg As Int32 = 0
    ''' <summary>
    ''' Zoom percentage stepped by 10 with the keypad + and - keys. It starts at 100 whatever
    ''' `Zoom(3)` did on display, so the first + gives 110.
    ''' </summary>
    Private ZoomProc As Int32 = 100
    ''' <summary>
    ''' Invisible markers whose text is a single space. They are placed inside the viewer near the
    ''' top and bottom of the page and serve as scroll targets for the arrow and page keys.
    ''' </summary>
    Private lblGore As New System.Windows.Forms.Label
    Private lblDolu As New System.Windows.Forms.Label
    ''' <summary>
    ''' Row shading colour sent as the Altboja parameter. It starts as white, RGB(255,255,255) =
    ''' 16777215. It can be set through `AltBojaRed` or replaced from `Zemi.AltRgb1..3` in
    ''' `PostParam`.
    ''' </summary>
    Private AltBoja As Int32 = RGB(255, 255, 255)

    ''' <summary>
    ''' Designer constructor: it sets no report name, table name or title and does not run
    ''' `NacrtajEkran`.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' The title comes from `modPrv.oForm.txtNaslovIzv` when that box holds non-blank text,
    ''' otherwise from `ReportNaslov`. A comment or author longer than 127 characters is cut to 125
    ''' plus "**", so a 130-character comment becomes 127 characters; exactly 127 is kept, and
    ''' Nothing stays Nothing.
    ''' </summary>
    Public Sub New(ByVal ImeReport As String, ByVal ImeNaStoredProc As String, ByVal ReportNaslov As String, ByVal Komentar As String, ByVal Avtor As String)
        MyBase.New()
        sImeRep = ImeReport
        sImeStProc = ImeNaStoredProc
        Dim TstNsl As String = DajNaslovIzv()
        If TstNsl <> "" Then
            sNslRep = TstNsl
        Else
            sNslRep = ReportNaslov
        End If
        If Komentar Is Nothing = False Then
            If Komentar.Length > 127 Then
                sKomentar = Mid(Komentar, 1, 125) & "**"
            Else
                sKomentar = Komentar
            End If
        End If
        If Avtor Is Nothing = False Then
            If Avtor.Length > 127 Then
                sAvtor = Mid(Avtor, 1, 125) & "**"
            Else
                sAvtor = Avtor
            End If
        End If
        InitializeComponent()
        ' The viewer is configured here but is only docked and added to the form by `PostTekRep`.
        Me.NacrtajEkran()
    End Sub
    ''' <summary>
    ''' Hides the viewer's group tree, enables scrolling and maximises the form. Placement inside
    ''' the form is left to `PostTekRep`.
    ''' </summary>
    Private Sub NacrtajEkran()
        crViewer.Location = New System.Drawing.Point(0, 0)
        crViewer.DisplayGroupTree = False
        Me.crViewer.AutoScroll = True
        WindowState = FormWindowState.Maximized
    End Sub


    ''' <summary>
    ''' Must run before `Startuvaj`. It stores the DataSet that `Startuvaj`, the filter callback and
    ''' Excel export all read. For E, P and XLS it loads the `.rpt` from `modPrv.PatekaRep` and
    ''' mounts the viewer.
    ''' </summary>
    Public Sub PostTekRep(ByVal dsDij As DataSet)
        dsTek = dsDij
        ' Any error in this check, such as no table named `sImeStProc`, is swallowed, and loading
        ' continues as usual.
        Try
            ' With `IzlezPriPrazen` on, an empty table sets `PraznaTabela` and returns before the
            ' report is loaded, so the caller should test `PraznaTabela` before calling
            ' `Startuvaj`.
            If bIzlezPriPrazen = True Then
                If dsTek.Tables(sImeStProc).Rows.Count < 1 Then
                    PrzTabela = True
                    Exit Sub
                End If
            End If
        Catch 'Ignoriraj-Mozebi Report ne sodrzi StoredProc
        End Try
        ' Other modes, StXLS and G, leave `oRpt` unloaded here and add no viewer.
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            oRpt.Load(modPrv.PatekaRep & sImeRep & ".rpt")

            ' A local printer takes precedence, and A5 paper is forced only when none is set.
            If sLokalPrn.Trim <> "" Then
                oRpt.PrintOptions.PrinterName = sLokalPrn
            Else
                If sPaperFormat = "A5" Then
                    oRpt.PrintOptions.PaperSize = PaperSize.PaperA5
                End If
            End If

            Dim Lmg, Dmg, dwGor, dwDol As Int32
            ' Orientation and the left margin of 5 are set only for printing and preview; XLS
            ' keeps the report's own. The bottom marker sits at y=780 in landscape and y=1120 in
            ' portrait.
            If sOrientation = "L" Then
                If sOutput = "P" Or sOutput = "E" Then
                    oRpt.PrintOptions.PaperOrientation = PaperOrientation.Landscape
                    Dim myPageMargins As PageMargins
                    ' The margins are read, changed and re-applied, so the top, right and bottom
                    ' margins keep the report's values.
                    myPageMargins = oRpt.PrintOptions.PageMargins
                    myPageMargins.leftMargin = 5
                    oRpt.PrintOptions.ApplyPageMargins(myPageMargins)
                End If
                Lmg = 30 : Dmg = 30 : dwDol = 780 : dwGor = 10
            Else
                If sOutput = "P" Or sOutput = "E" Then
                    oRpt.PrintOptions.PaperOrientation = PaperOrientation.Portrait
                End If
                Lmg = 30 : Dmg = 30 : dwDol = 1120 : dwGor = 10
            End If
            With Me.lblDolu
                .Location = New System.Drawing.Point(Lmg, dwDol)
                .BringToFront()
                .Text = " "
            End With
            With Me.lblGore
                .Location = New System.Drawing.Point(Dmg, dwGor)
                .BringToFront()
                .Text = " "
            End With

            ' The markers are children of the viewer so its `ScrollControlIntoView` can bring them
            ' into view.
            Me.crViewer.Controls.Add(Me.lblDolu)
            Me.crViewer.Controls.Add(Me.lblGore)
            crViewer.Dock = DockStyle.Fill
            Me.Controls.Add(crViewer)

        End If



    End Sub

    
    ''' <summary>
    ''' Binds data only when a table name was given. A DataSet passed to `Startuvaj` wins over the
    ''' one stored by `PostTekRep`; with no table name, nothing is bound here.
    ''' </summary>
    Private Sub PolniRptSoPodat(ByVal dsPoinakovOpc As DataSet)
        If sImeStProc <> "" Then
            If Not dsPoinakovOpc Is Nothing Then
                oRpt.SetDataSource(dsPoinakovOpc)
            Else
                oRpt.SetDataSource(dsTek)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Every `Startuvaj` overload funnels into the four-argument version.
    ''' </summary>
    Public Sub Startuvaj(ByVal FiltTab As FilterTabela)
        Startuvaj(Nothing, "", FiltTab, Nothing)
    End Sub

    ''' <summary>
    ''' Unlike the other overloads, this one first clears the title box on `modPrv.oForm`, so the
    ''' next report constructed takes its title from its own `ReportNaslov`.
    ''' </summary>
    Public Sub Startuvaj()
        If modPrv.oForm.txtNaslovIzv.Text.Trim <> "" Then modPrv.oForm.txtNaslovIzv.Text = ""
        Startuvaj(Nothing, "", Nothing, Nothing)
    End Sub
    Public Sub Startuvaj(ByVal SufiksXml As String)
        Startuvaj(Nothing, SufiksXml, Nothing, Nothing)
    End Sub
    Public Sub Startuvaj(ByVal acSpremniVrednosti() As Object)
        Startuvaj(acSpremniVrednosti, "", Nothing, Nothing)
    End Sub
    Public Sub Startuvaj(ByVal acSpremniVrednosti() As Object, ByVal SufiksXml As String)
        Startuvaj(acSpremniVrednosti, SufiksXml, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Picks a printer in this order: the local printer, then the Shared `Pecatar` value, then
    ''' `Zemi.AltPrn` when `bImaAltPrn` is set. Otherwise it uses the selected text of
    ''' `modPrv.oForm.lstPrinteri` if the list has items, else `Zemi.DrugDefPrn`. An empty result
    ''' lets callers fall back to `CustomPrn`.
    ''' </summary>
    Private Shared Function DajPrinter() As String
        Dim DrugDefAlt As String = Konv.ObjVoStr(Zemi.DrugDefPrn)
        If sLokalPrn.Trim <> "" Then
            Return sLokalPrn.Trim
        ElseIf bPecatar.Trim <> "" Then
            Return bPecatar
        Else
            If bImaAltPrn = False Then
                If modPrv.oForm.lstPrinteri.Items.Count > 0 Then
                    Return modPrv.oForm.lstPrinteri.Text.Trim
                ElseIf DrugDefAlt <> "" Then
                    Return DrugDefAlt
                Else : Return ""
                End If
            Else
                Return Zemi.AltPrn
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Returns the trimmed title box text, or "" when the box is blank.
    ''' </summary>
    Private Shared Function DajNaslovIzv() As String
        If modPrv.oForm.txtNaslovIzv.Text.Trim <> "" Then
            Return modPrv.oForm.txtNaslovIzv.Text.Trim
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Needs `PostTekRep` first: the filter callback reads `dsTek`, and the P and E paths use the
    ''' report it loaded.
    ''' </summary>
    Public Sub Startuvaj(ByVal acSpremniVrednosti() As Object, ByVal SufiksXml As String, ByVal FiltTab As FilterTabela, ByVal dsPoinakovOpc As DataSet)
        ' The callback gets the live table from `dsTek`, so its edits are what the report and any
        ' Excel export will show.
        If FiltTab Is Nothing = False Then
            gTabelata = dsTek.Tables(sImeStProc)
            FiltTab(gTabelata)
        End If
        If sOutput = "P" Then
            ' An `ArithmeticException` on the first bind triggers exactly one more attempt; a
            ' second failure propagates to the caller.
            Try
                PolniRptSoPodat(dsPoinakovOpc)
            Catch ear As ArithmeticException
                PolniRptSoPodat(dsPoinakovOpc)
            End Try
            ' Object names are collected first so that `PostParam` can look up titles, texts and
            ' fonts by name.
            Dim MoiPolinja As New IzvIfc
            AnlzaParam(MoiPolinja)
            PostParam(MoiPolinja)
            Try
                ' An empty printer name falls back to `CustomPrn`. With both empty, the printer
                ' stored in the report or set by `PostTekRep` stays.
                sPrn = DajPrinter()
                If sPrn.Trim <> "" Then
                    oRpt.PrintOptions.PrinterName = sPrn
                ElseIf sCustomPrn <> "" Then
                    oRpt.PrintOptions.PrinterName = sCustomPrn
                End If
                ' Paper size from `Zemi.DefPaperSize` applies only without a local printer; values
                ' other than "FanFold" and "A4" change nothing.
                If sLokalPrn.Trim = "" Then
                    If Zemi.DefPaperSize <> "" Then
                        If Zemi.DefPaperSize = "FanFold" Then
                            oRpt.PrintOptions.PaperSize = PaperSize.PaperFanfoldStdGerman
                        ElseIf Zemi.DefPaperSize = "A4" Then
                            oRpt.PrintOptions.PaperSize = PaperSize.PaperA4
                        End If
                    End If
                End If
                ' Prints `KolkuKopii` collated copies; the 0, 0 page range asks for all pages. Any
                ' print error is shown in a message box instead of being raised.
                oRpt.PrintToPrinter(bKolkuKopii, True, 0, 0)
            Catch exc As Exception
                MessageBox.Show(exc.Message, "GRESKA VO PECATENJE")
            End Try
            ' Reset so that a later Alt+F3 choice does not leak into the next print.
            bImaAltPrn = False
        ElseIf sOutput = "E" Then
            Try
                PolniRptSoPodat(dsPoinakovOpc)
                crViewer.ReportSource = oRpt
            Catch ear As ArithmeticException
                PolniRptSoPodat(dsPoinakovOpc)
                crViewer.ReportSource = oRpt
            End Try
            Dim MoiPolinja As New IzvIfc
            AnlzaParam(MoiPolinja)
            PostParam(MoiPolinja)
            ' Sets the initial view. Later + and - presses start from `ZoomProc`, not from this
            ' value.
            crViewer.Zoom(3)
        ElseIf sOutput = "XLS" Then
            Dim OwSave As New SaveFileDialog
            Dim KadeSaveXls, KojXLS As String : KojXLS = ""
            ' The folder comes from `Zemi.KadeSaveExcel`, defaulting to the root of C when that is
            ' blank.
            KadeSaveXls = Konv.ObjVoStr(Zemi.KadeSaveExcel)
            If KadeSaveXls.Trim = "" Then KadeSaveXls = "C:\"
            With OwSave
                .InitialDirectory = KadeSaveXls
                ' Colons are removed because Windows file names cannot contain them: a title
                ' "Report: A" becomes "Report A".
                .FileName = Replace(sNslRep, ":", "")
                .Filter = "Microsoft Excel|*.xls"
                .FilterIndex = 1
            End With
            ' Cancelling the dialog exports nothing.
            If OwSave.ShowDialog() = DialogResult.OK Then
                KojXLS = OwSave.FileName
                ZacuvajExcel(KojXLS)
            End If
        ElseIf sOutput = "StXLS" Then
            ' Exports without asking, under a fixed folder, with the report name as the file name.
            ZacuvajExcel("C:\trgstori\" & sImeRep & ".xls")
        End If
    End Sub
    ''' <summary>
    ''' When True, Excel export uses headed, constant-width columns.
    ''' </summary>
    Private FixniColXLS As Boolean = False
    ''' <summary>
    ''' Set by `PostTekRep` when the table is empty and `IzlezPriPrazen` is on.
    ''' </summary>
    Private PrzTabela As Boolean = False
    Private bIzlezPriPrazen As Boolean = False
    ''' <summary>
    ''' Last printer name returned by `DajPrinter`, shared by the print path and the print keys.
    ''' </summary>
    Private sPrn As String = ""
    ''' <summary>
    ''' Nothing until `CustomPrn` is set. The VB `&lt;&gt;` "" test treats Nothing as equal to "",
    ''' so an unset value never becomes the printer.
    ''' </summary>
    Private sCustomPrn As String
    ''' <summary>
    ''' Writes the report to the given path as an Excel file through a disk-file destination.
    ''' </summary>
    Private Sub ZacuvajExcel(ByVal KojExcel As String)
        Dim KojXLS As String
        KojXLS = KojExcel
        Dim oExp As ExportOptions
        Dim oDestOpts As New DiskFileDestinationOptions
        Dim oExcFmtOpts As New ExcelFormatOptions
        ' Without fixed columns, the default `ExcelFormatOptions` are used unchanged.
        If FixniColXLS = True Then
            oExcFmtOpts.ExcelTabHasColumnHeadings = True
            oExcFmtOpts.ExcelUseConstantColumnWidth = True
            If bFixSirKolExcel > 1 Then
                oExcFmtOpts.ExcelConstantColumnWidth = bFixSirKolExcel
            Else
                oExcFmtOpts.ExcelConstantColumnWidth = 4000
            End If
        End If
        ' For "StXLS" the report is loaded here; "XLS" keeps the one loaded by PostTekRep. It is
        ' filled from dsTek only.
        If sOutput <> "XLS" Then oRpt.Load(modPrv.PatekaRep & sImeRep & ".rpt")
        oRpt.SetDataSource(dsTek)
        oDestOpts.DiskFileName = KojXLS
        ' The report's own `ExportOptions` object is filled in, so the settings travel with `oRpt`
        ' into `Export`.
        oExp = oRpt.ExportOptions
        With oExp
            .DestinationOptions = oDestOpts
            .ExportDestinationType = ExportDestinationType.DiskFile
            .ExportFormatType = ExportFormatType.Excel
            .FormatOptions = oExcFmtOpts
        End With
        oRpt.Export()
    End Sub
    ''' <summary>
    ''' Fills `MoiPolinja` with the object names of the report between `PocniPolnenje` and
    ''' `ZavrsiPolnenje`. When `Zemi.JazikIzv` is "MK", nothing is collected.
    ''' </summary>
    Private Sub AnlzaParam(ByVal MoiPolinja As IzvIfc)
        If Zemi.JazikIzv = "MK" Then Exit Sub
        MoiPolinja.PocniPolnenje()
        AnalizaPolinjaReport(oRpt.ReportDefinition.Sections, MoiPolinja)
        MoiPolinja.ZavrsiPolnenje()
    End Sub

    ''' <summary>
    ''' Walks every section and adds the trimmed names of field and text objects. For each subreport
    ''' it opens the subreport and recurses, so nested subreports are covered at any depth.
    ''' </summary>
    Private Sub AnalizaPolinjaReport(ByVal crSections As Sections, ByVal MoiPolinja As IzvIfc)
        Dim crCross As CrossTabObject
        Dim crDbField As FieldObject
        Dim ptrReportObject As ReportObject
        Dim ptrReportObjects As ReportObjects
        Dim ptrSubRep As ReportDocument
        Dim ptrSRptObj As SubreportObject
        Dim ptrTextObject As TextObject

        Dim crSection As Section
        For Each crSection In crSections
            ptrReportObjects = crSection.ReportObjects
            For Each ptrReportObject In ptrReportObjects
                Select Case ptrReportObject.Kind
                    Case ReportObjectKind.FieldObject
                        crDbField = CType(ptrReportObject, FieldObject)
                        MoiPolinja.DodajPole(CType(crDbField, ReportObject).Name.ToString.Trim)
                    Case ReportObjectKind.TextObject
                        ptrTextObject = CType(ptrReportObject, TextObject)
                        MoiPolinja.DodajPole(CType(ptrTextObject, ReportObject).Name.ToString.Trim)
                    Case ReportObjectKind.SubreportObject
                        ptrSRptObj = CType(ptrReportObject, SubreportObject)
                        ptrSubRep = ptrSRptObj.OpenSubreport(ptrSRptObj.SubreportName)
                        Call AnalizaPolinjaReport(ptrSubRep.ReportDefinition.Sections, MoiPolinja)
                    Case ReportObjectKind.CrossTabObject
                        crCross = CType(ptrReportObject, CrossTabObject)
                        Select Case crCross.Kind
                            Case ReportObjectKind.FieldObject
                                crDbField = CType(ptrReportObject, FieldObject)
                                MoiPolinja.DodajPole(CType(crDbField, ReportObject).Name.ToString.Trim)
                            Case ReportObjectKind.TextObject
                                ptrTextObject = CType(ptrReportObject, TextObject)
                                MoiPolinja.DodajPole(CType(ptrTextObject, ReportObject).Name.ToString.Trim)
                            Case Else
                        End Select
                    Case Else
                End Select
            Next
        Next
    End Sub

    ''' <summary>
    ''' Runs for E, P, G and XLS. It applies the company parameters, the shading colour, summary
    ''' info, special formulas, the user and time fields, value hiding, and finally the per-field
    ''' formatting.
    ''' </summary>
    Private Sub PostParam(ByVal MoiPolinja As IzvIfc)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "G" Or sOutput = "XLS" Then
            ' Each value uses `TekParam` when non-blank and falls back to the matching `Zemi`
            ' value.
            If TekParam.ImePret <> "" Then
                pdvImePret.Value = TekParam.ImePret
            Else
                pdvImePret.Value = Zemi.ImePret
            End If
            ' The single `pvCollection` is cleared before each parameter so each one receives
            ' exactly one value.
            pvCollection.Clear()
            pvCollection.Add(pdvImePret)
            ' IMEPRET, ADRESA, SMESTO and Altboja are looked up by exact name in the loaded
            ' report.
            oRpt.DataDefinition.ParameterFields("IMEPRET").ApplyCurrentValues(pvCollection)
            If TekParam.AdresaPret <> "" Then
                pdvAdresa.Value = TekParam.AdresaPret
            Else
                pdvAdresa.Value = Zemi.AdresaPret
            End If
            pvCollection.Clear()
            pvCollection.Add(pdvAdresa)
            oRpt.DataDefinition.ParameterFields("ADRESA").ApplyCurrentValues(pvCollection)
            If TekParam.MestoPret <> "" Then
                pdvSMesto.Value = TekParam.MestoPret
            Else
                pdvSMesto.Value = Zemi.MestoPret
            End If
            pvCollection.Clear()
            pvCollection.Add(pdvSMesto)
            oRpt.DataDefinition.ParameterFields("SMESTO").ApplyCurrentValues(pvCollection)


            ' In preview, or when the RepShading setting is "D", the colour comes from config. For
            ' example, RGB(240,240,240) = 240 + 240*256 + 240*65536 = 15790320; otherwise
            ' `AltBojaRed` or white is kept.
            If sOutput = "E" Or RepShading = "D" Then
                Dim sS1, sS2, sS3 As Int32
                sS1 = Zemi.AltRgb1 : sS2 = Zemi.AltRgb2 : sS3 = Zemi.AltRgb3
                AltBoja = RGB(sS1, sS2, sS3)
            End If
            pvCollection.Clear()
            pdvAltBoja.Value = AltBoja
            pvCollection.Add(pdvAltBoja)
            oRpt.DataDefinition.ParameterFields("Altboja").ApplyCurrentValues(pvCollection)

            ' The title is set from `sNslRep` first and is overridden when `MoiPolinja` has an
            ' entry keyed "ii" plus the report name; for report "Abc" the key is "iiAbc".
            If sNslRep <> "" Then oRpt.SummaryInfo.ReportTitle = sNslRep
            Dim KojPolinja As IzvIfc.PolinjaReport
            If MoiPolinja.NajdiPoleReportIma("ii" & sImeRep, KojPolinja) = True Then
                oRpt.SummaryInfo.ReportTitle = KojPolinja.Tekst
            End If
            If sKomentar <> "" Then oRpt.SummaryInfo.ReportComments = sKomentar
            If sAvtor <> "" Then oRpt.SummaryInfo.ReportAuthor = sAvtor
            Dim FormulaFieldDocument As FormulaFieldDefinitions
            Dim FormulaField As FormulaFieldDefinition
            FormulaFieldDocument = oRpt.DataDefinition.FormulaFields
            ' An "iiVkstavki" entry replaces the text of the report's VkupnoStavki formula.
            If MoiPolinja.NajdiPoleReportIma("iiVkstavki", KojPolinja) = True Then
                FormulaField = FormulaFieldDocument.Item("VkupnoStavki")
                FormulaField.Text = KojPolinja.Tekst
            End If
            If TekParam.PrikUserVoRep = "D" Then PrikUser(oRpt)
            PrikVreme(oRpt)
            If PrikVredn = "N" Then PrikaziVredn()
            ' When `Zemi.JazikIzv` is "MK`, formatting is skipped, but the lookups above have
            ' still run against an unfilled `MoiPolinja`.
            If Zemi.JazikIzv = "MK" Then Exit Sub
            FormatPolinjaReport(oRpt.ReportDefinition.Sections, MoiPolinja)
        End If
    End Sub

    ''' <summary>
    ''' Works on `oRpt` in the section named "Section2". Fields whose formula name contains "strdat"
    ''' are moved to `Left` 9300. The first field containing "brstr" gets its BrStr formula
    ''' rewritten, is moved the same way, and ends the search.
    ''' </summary>
    Private Sub PrikUser(ByVal KojRep As ReportDocument)
        Dim sProvNaziv As String
        Dim ptrSection As Section
        Dim ptrSections As Sections
        Dim ptrReportObject As ReportObject
        Dim ptrReportObjects As ReportObjects
        Dim crDbField As FieldObject
        sProvNaziv = sImeRep.ToLower
        ptrSections = oRpt.ReportDefinition.Sections
        For Each ptrSection In ptrSections
            If ptrSection.Name = "Section2" Then
                ptrReportObjects = ptrSection.ReportObjects
                For Each ptrReportObject In ptrReportObjects
                    Select Case ptrReportObject.Kind
                        Case ReportObjectKind.FieldObject

                            crDbField = CType(ptrReportObject, FieldObject)
                            If crDbField.DataSource.FormulaName.ToLower Like "*brstr*" Then
                                Dim FormulaField As FormulaFieldDefinition
                                Dim FormulaFieldDocument As FormulaFieldDefinitions
                                FormulaFieldDocument = oRpt.DataDefinition.FormulaFields

                                FormulaField = FormulaFieldDocument.Item("BrStr")
                                With FormulaField
                                    .Text &= ""
                                End With
                                ' The page text is translated and the user name added on a new
                                ' line: "Page 3 of 7" becomes "Strana 3 od 7" with
                                ' `modPrv.ImeNaUserot` below it.
                                FormulaField.Text = "Replace(Replace(PageNofM,'Page' ,'Strana'),'of', 'od')" _
                                & "+Chr(13)+'" & modPrv.ImeNaUserot & "'"
                                CType(crDbField, ReportObject).Left = 9300
                                Exit Sub
                            ElseIf crDbField.DataSource.FormulaName.ToLower Like "*strdat*" Then
                                CType(crDbField, ReportObject).Left = 9300
                            End If
                        Case Else
                    End Select
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' In "Section2", the first field whose formula name contains "strdat" has its StrDatum formula
    ''' set to the print date as day.month.year followed by the print time as hours:minutes, and
    ''' then the search stops.
    ''' </summary>
    Private Sub PrikVreme(ByVal KojRep As ReportDocument)
        Dim sProvNaziv As String
        Dim ptrSection As Section
        Dim ptrSections As Sections
        Dim ptrReportObject As ReportObject
        Dim ptrReportObjects As ReportObjects
        Dim crDbField As FieldObject
        sProvNaziv = sImeRep.ToLower
        ptrSections = oRpt.ReportDefinition.Sections
        For Each ptrSection In ptrSections
            If ptrSection.Name = "Section2" Then
                ptrReportObjects = ptrSection.ReportObjects
                For Each ptrReportObject In ptrReportObjects
                    Select Case ptrReportObject.Kind
                        Case ReportObjectKind.FieldObject
                            crDbField = CType(ptrReportObject, FieldObject)
                            If crDbField.DataSource.FormulaName.ToLower Like "*strdat*" Then
                                Dim FormulaField As FormulaFieldDefinition
                                Dim FormulaFieldDocument As FormulaFieldDefinitions
                                FormulaFieldDocument = oRpt.DataDefinition.FormulaFields

                                FormulaField = FormulaFieldDocument.Item("StrDatum")
                                With FormulaField
                                    .Text &= ""
                                End With
                                FormulaField.Text = "ToText(PrintDate,'dd.MM.yyyy')&' '&ToText(PrintTime,'HH:mm')"
                                Exit Sub
                            End If
                        Case Else
                    End Select
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' For each field or text object with an entry in `MoiPolinja`, it applies that entry's font
    ''' and alignment. Text objects also receive the entry's text. Subreports are opened and handled
    ''' recursively.
    ''' </summary>
    Private Sub FormatPolinjaReport(ByVal crSections As Sections, ByVal MoiPolinja As IzvIfc)
        Dim crCross As CrossTabObject
        Dim crChart As ChartObject
        Dim crDbField As FieldObject
        Dim ptrReportObject As ReportObject
        Dim ptrReportObjects As ReportObjects
        Dim ptrSubRep As ReportDocument
        Dim ptrSRptObj As SubreportObject
        Dim ptrTextObject As TextObject
        Dim KojPolinja As IzvIfc.PolinjaReport

        Dim crSection As Section
        For Each crSection In crSections
            ptrReportObjects = crSection.ReportObjects
            For Each ptrReportObject In ptrReportObjects
                Select Case ptrReportObject.Kind
                    Case ReportObjectKind.FieldObject
                        crDbField = CType(ptrReportObject, FieldObject)
                        ' The lookup uses the untrimmed object name, while `AnalizaPolinjaReport`
                        ' stored the trimmed one.
                        If MoiPolinja.NajdiPoleReportIma(CType(crDbField, ReportObject).Name.ToString, KojPolinja) = True Then
                            Call NajdiFont(KojPolinja)
                            crDbField.ApplyFont(crTekFont)
                            CType(crDbField, ReportObject).ObjectFormat.HorizontalAlignment = Align
                        End If
                    Case ReportObjectKind.TextObject
                        ptrTextObject = CType(ptrReportObject, TextObject)
                        If MoiPolinja.NajdiPoleReportIma(CType(ptrTextObject, ReportObject).Name.ToString, KojPolinja) = True Then
                            ptrTextObject.Text = KojPolinja.Tekst
                            Call NajdiFont(KojPolinja)
                            ptrTextObject.ApplyFont(crTekFont)
                            CType(ptrTextObject, ReportObject).ObjectFormat.HorizontalAlignment = Align
                        End If
                    Case ReportObjectKind.SubreportObject
                        ptrSRptObj = CType(ptrReportObject, SubreportObject)
                        ptrSubRep = ptrSRptObj.OpenSubreport(ptrSRptObj.SubreportName)
                        Call FormatPolinjaReport(ptrSubRep.ReportDefinition.Sections, MoiPolinja)
                    Case ReportObjectKind.CrossTabObject
                        crCross = CType(ptrReportObject, CrossTabObject)
                    Case ReportObjectKind.ChartObject
                        crChart = CType(ptrReportObject, ChartObject)
                    Case Else
                End Select
            Next
        Next
    End Sub

    ''' <summary>
    ''' Working font and alignment written by `NajdiFont` and read right after by
    ''' `FormatPolinjaReport`. An entry with an empty Font leaves the previous values, initially
    ''' Arial Black 9 underlined, in place.
    ''' </summary>
    Dim crTekFont As New System.Drawing.Font("Arial Black", 9, System.Drawing.FontStyle.Underline)
    Dim Align As New CrystalDecisions.Shared.Alignment
    Private Sub NajdiFont(ByVal TekPole As IzvIfc.PolinjaReport)
        Dim sStr As String
        Dim lFontZbor As String() = New String(10) {}

        If TekPole.Font <> "" Then
            sStr = TekPole.Font
            lFontZbor = Split(sStr, ",")
            Dim NewFontStyle As System.Drawing.FontStyle
            If lFontZbor(2) = "B" Then
                NewFontStyle = FontStyle.Bold
            ElseIf lFontZbor(2) = "I" Then
                NewFontStyle = FontStyle.Italic
            ElseIf lFontZbor(2) = "U" Then
                NewFontStyle = FontStyle.Underline
            Else
                NewFontStyle = FontStyle.Regular
            End If

            If lFontZbor(3) = "R" Then
                Align = CrystalDecisions.Shared.Alignment.RightAlign
            ElseIf lFontZbor(3) = "L" Then
                Align = CrystalDecisions.Shared.Alignment.LeftAlign
            Else
                Align = CrystalDecisions.Shared.Alignment.HorizontalCenterAlign
            End If
            ' The size goes through `Convert.ToSingle` with the current culture, so "10.5" depends
            ' on the decimal separator.
            crTekFont = New System.Drawing.Font(lFontZbor(0), System.Convert.ToSingle(lFontZbor(1)), NewFontStyle)
        End If
    End Sub

    ''' <summary>
    ''' Hides amounts: a field is suppressed when its lower-cased formula name contains vred, cen,
    ''' razl, vr_, vrnab, vrprod or vk_. Subreports directly under the main report get the same
    ''' check.
    ''' </summary>
    Private Sub PrikaziVredn()
        Dim crSections As Sections = oRpt.ReportDefinition.Sections
        Dim crRep As ReportDocument
        Dim crSection As Section
        Dim crDbField As FieldObject
        Dim crReportObjects As ReportObjects
        Dim crReportObject As ReportObject
        Dim crSRptObj As SubreportObject
        For Each crSection In crSections
            crReportObjects = crSection.ReportObjects
            For Each crReportObject In crReportObjects
                Select Case crReportObject.Kind
                    Case ReportObjectKind.FieldObject
                        crDbField = CType(crReportObject, FieldObject)
                        ' In VB `Like`, "_" is a literal character, so "vk_iznos" matches "*vk_*"
                        ' but "vkiznos" does not.
                        If crDbField.DataSource.FormulaName.ToLower Like "*vred*" _
                        Or crDbField.DataSource.FormulaName.ToLower Like "*cen*" _
                        Or crDbField.DataSource.FormulaName.ToLower Like "*razl*" _
                        Or crDbField.DataSource.FormulaName.ToLower Like "*vr_*" _
                        Or crDbField.DataSource.FormulaName.ToLower Like "*vrnab*" _
                        Or crDbField.DataSource.FormulaName.ToLower Like "*vrprod*" _
                        Or crDbField.DataSource.FormulaName.ToLower Like "*vk_*" Then
                            CType(crDbField, ReportObject).ObjectFormat.EnableSuppress = True
                        End If
                    Case ReportObjectKind.CrossTabObject
                    Case ReportObjectKind.SubreportObject
                        crSRptObj = CType(crReportObject, SubreportObject)
                        crRep = crSRptObj.OpenSubreport(crSRptObj.SubreportName)
                        PrikaziVrednSekcii(crRep.ReportDefinition.Sections)
                    Case Else
                End Select
            Next
        Next
    End Sub
    ''' <summary>
    ''' Applies the same suppression to subreport sections. Subreports nested further down are not
    ''' opened.
    ''' </summary>
    Private Sub PrikaziVrednSekcii(ByVal crSections As Sections)
        Dim crSection As Section
        Dim crReportObject As ReportObject
        Dim crDbField As FieldObject
        Dim sIme As String
        For Each crSection In crSections
            For Each crReportObject In crSection.ReportObjects
                If crReportObject.Kind = ReportObjectKind.FieldObject Then
                    crDbField = CType(crReportObject, FieldObject)
                    sIme = crDbField.DataSource.FormulaName.ToLower
                    If sIme Like "*vred*" Or sIme Like "*cen*" Or sIme Like "*razl*" _
                    Or sIme Like "*vr_*" Or sIme Like "*vrnab*" Or sIme Like "*vrprod*" _
                    Or sIme Like "*vk_*" Then
                        CType(crDbField, ReportObject).ObjectFormat.EnableSuppress = True
                    End If
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' These settings are read from config once, when the instance is created.
    ''' </summary>
    Private PrikVredn As String = Zemi.PrikVredn
    Private ProcitajKonfig As New Zemi
    Private RepShading As String = Konv.ObjVoStr(Zemi.ZemiKonfig("RepShading"))
    Private RepLinii As String = Konv.ObjVoStr(Zemi.ZemiKonfig("RepLinii"))

    ''' <summary>
    ''' `KeyPreview` lets the form see keys before the viewer does, which the shortcuts below rely
    ''' on.
    ''' </summary>
    Private Sub IzvPreglOpst_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.KeyPreview = True

    End Sub

    ''' <summary>
    ''' Keyboard shortcuts, acted on at key release. Any exception is shown in a message box rather
    ''' than raised.
    ''' </summary>
    Private Sub Preview_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Try
            ' Escape always closes the form; in preview, keypad 0 closes it too.
            If e.KeyCode = Keys.Escape _
            Or (sOutput = "E" And e.KeyCode = Keys.NumPad0) Then
                e.Handled = True : Me.Close() : Exit Sub
            End If
            If sOutput = "E" Then
                ' P or keypad * prints with the normal printer choice, forcing `bImaAltPrn` False
                ' first.
                If e.KeyCode = Keys.P Or e.KeyCode = Keys.Multiply Then
                    bImaAltPrn = False : sPrn = DajPrinter()
                    If sPrn.Trim <> "" Then
                        oRpt.PrintOptions.PrinterName = sPrn
                    ElseIf sCustomPrn <> "" Then
                        oRpt.PrintOptions.PrinterName = sCustomPrn
                    End If
                    If sLokalPrn.Trim = "" Then
                        If Zemi.DefPaperSize <> "" Then
                            If Zemi.DefPaperSize = "FanFold" Then
                                oRpt.PrintOptions.PaperSize = PaperSize.PaperFanfoldStdGerman
                            ElseIf Zemi.DefPaperSize = "A4" Then
                                oRpt.PrintOptions.PaperSize = PaperSize.PaperA4
                            End If
                        End If
                    End If
                    oRpt.PrintToPrinter(bKolkuKopii, True, 0, 0) : Exit Sub
                End If
            End If
            ' Alt+F3 prints once through `Zemi.AltPrn`, unless a local or `Pecatar` printer is
            ' set, then resets the flag.
            If sOutput = "E" And e.KeyCode = Keys.F3 And e.Alt = True Then
                bImaAltPrn = True : sPrn = DajPrinter()
                If sPrn.Trim <> "" Then
                    oRpt.PrintOptions.PrinterName = sPrn
                ElseIf sCustomPrn <> "" Then
                    oRpt.PrintOptions.PrinterName = sCustomPrn
                End If
                If sLokalPrn.Trim = "" Then
                    If Zemi.DefPaperSize <> "" Then
                        If Zemi.DefPaperSize = "FanFold" Then
                            oRpt.PrintOptions.PaperSize = PaperSize.PaperFanfoldStdGerman
                        ElseIf Zemi.DefPaperSize = "A4" Then
                            oRpt.PrintOptions.PaperSize = PaperSize.PaperA4
                        End If
                    End If
                End If
                oRpt.PrintToPrinter(bKolkuKopii, True, 0, 0) : bImaAltPrn = False
            ElseIf sOutput = "E" And e.KeyCode = Keys.PageDown Then
                ' Page moves go through the viewer's page number and then scroll the top marker
                ' into view, so each new page is shown from its top.
                Dim lTekStr As Integer = Me.crViewer.GetCurrentPageNumber + 1
                Me.crViewer.ShowNthPage(lTekStr)
                Me.crViewer.ScrollControlIntoView(lblGore)
            ElseIf sOutput = "E" And e.KeyCode = Keys.PageUp Then
                Dim lTekStr As Integer = Me.crViewer.GetCurrentPageNumber - 1
                Me.crViewer.ShowNthPage(lTekStr)
                Me.crViewer.ScrollControlIntoView(lblGore)
            ElseIf sOutput = "E" And e.KeyCode = Keys.End Then
                Me.crViewer.ShowLastPage()
                Me.crViewer.ScrollControlIntoView(lblGore)
            ElseIf sOutput = "E" And e.KeyCode = Keys.Home Then
                Me.crViewer.ShowFirstPage()
                Me.crViewer.ScrollControlIntoView(lblGore)
            ElseIf sOutput = "E" And e.KeyCode = Keys.Add Then
                ' Each press steps the zoom by 10 percent, for example 100, 110, 120.
                ZoomProc = ZoomProc + 10
                Me.crViewer.Zoom(ZoomProc)
            ElseIf sOutput = "E" And e.KeyCode = Keys.Subtract Then
                ZoomProc = ZoomProc - 10
                Me.crViewer.Zoom(ZoomProc)
            ElseIf sOutput = "E" And e.KeyCode = Keys.Down Then
                Me.crViewer.ScrollControlIntoView(lblDolu)
            ElseIf sOutput = "E" And e.KeyCode = Keys.Up Then
                Me.crViewer.ScrollControlIntoView(lblGore)
            ElseIf sOutput = "G" Then
                If e.KeyCode = Keys.F8 Then

                ElseIf e.KeyCode = Keys.F3 Then
                End If
            End If
        Catch exc As Exception
            MessageBox.Show(exc.GetBaseException.ToString & " " & exc.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Must be set before `PostTekRep`, which loads the report only for "E", "P" and "XLS".
    ''' </summary>
    Public Property OutPutNa() As String
        Get
            Return sOutput
        End Get
        Set(ByVal Value As String)
            sOutput = Value
        End Set
    End Property

    Public Property Orientacija() As String
        Get
            Return sOrientation
        End Get
        Set(ByVal Value As String)
            sOrientation = Value
        End Set
    End Property

    Public Property PaperFormat() As String
        Get
            Return sPaperFormat
        End Get
        Set(ByVal Value As String)
            sPaperFormat = Value
        End Set
    End Property
    ''' <summary>
    ''' Printer used only when `DajPrinter` returns an empty name.
    ''' </summary>
    Public Property CustomPrn() As String
        Get
            Return sCustomPrn
        End Get
        Set(ByVal Value As String)
            sCustomPrn = Value
        End Set
    End Property
    Public Property Prored() As String
        Get
            Return sProred
        End Get
        Set(ByVal Value As String)
            sProred = Value
        End Set
    End Property

    ''' <summary>
    ''' Overridden in `PostParam` for preview or when the RepShading setting is "D".
    ''' </summary>
    Public Property AltBojaRed() As Int32
        Get
            Return AltBoja
        End Get
        Set(ByVal Value As Int32)
            AltBoja = Value
        End Set
    End Property
    ''' <summary>
    ''' Switches to direct printing for one run of the parameterless `Startuvaj`, which also clears
    ''' the title box, then restores the given mode.
    ''' </summary>
    Private Sub PecatiCistoNaPrn(ByVal wBeseOutput As String)
        sOutput = "P" : Call Startuvaj() : sOutput = wBeseOutput
    End Sub

    ''' <summary>
    ''' Copy count passed to every `PrintToPrinter` call.
    ''' </summary>
    Public Property KolkuKopii() As Int32
        Get
            Return bKolkuKopii
        End Get
        Set(ByVal Value As Int32)
            bKolkuKopii = Value
        End Set
    End Property
    ''' <summary>
    ''' Writes the Shared `bPecatar`, so the value applies to all instances.
    ''' </summary>
    Public Property Pecatar() As String
        Get
            Return bPecatar
        End Get
        Set(ByVal Value As String)
            bPecatar = Value
        End Set
    End Property
    Public Property FixniColVoExcel() As Boolean
        Get
            Return FixniColXLS
        End Get
        Set(ByVal Value As Boolean)
            FixniColXLS = Value
        End Set
    End Property

    Public Property PraznaTabela() As Boolean
        Get
            Return PrzTabela
        End Get
        Set(ByVal Value As Boolean)
            PrzTabela = Value
        End Set
    End Property
    ''' <summary>
    ''' When True, `PostTekRep` stops early on an empty table and sets `PraznaTabela`.
    ''' </summary>
    Public Property IzlezPriPrazen() As Boolean
        Get
            Return bIzlezPriPrazen
        End Get
        Set(ByVal Value As Boolean)
            bIzlezPriPrazen = Value
        End Set
    End Property
    ''' <summary>
    ''' Values of 1 or less make the export use 4000.
    ''' </summary>
    Public Property FixSirKolExcel() As Int32
        Get
            Return bFixSirKolExcel
        End Get
        Set(ByVal Value As Int32)
            bFixSirKolExcel = Value
        End Set
    End Property
    Public WriteOnly Property ZatvGridKogaIzbraNesto() As Boolean
        Set(ByVal Value As Boolean)
            bZatvGridKogaIzbraNesto = Value
        End Set
    End Property
    Public bZatvGridKogaIzbraNesto As Boolean = False

    Dim Opisi() As String
    Dim ImaOpisi As Boolean = False

    ''' <summary>
    ''' Strips a trailing "+Chr(13)+" and also trims the caller's variable, since it is ByRef. For
    ''' "abc+Chr(13)+", length 12, `InStrRev` gives 4, and 4 + 8 = 12, so the last 9 characters go
    ''' and "abc" remains.
    ''' </summary>
    Private Shared Function ProveriOpis(ByRef Opis As String) As String
        Dim sStrBrZn, sStrDuz As Int32
        Opis = Opis.Trim
        sStrBrZn = InStrRev(Opis, "+Chr(13)+")
        sStrDuz = Len(Opis)
        If Opis <> "" Then
            If sStrBrZn + 8 = sStrDuz Then
                Opis = Mid(Opis, 1, Len(Opis) - 9)
            End If
        End If
        Return Opis
    End Function
    Dim dsTek As DataSet
    ''' <summary>
    ''' Shared scratch collection: every parameter write clears it, adds one value and applies it.
    ''' </summary>
    Protected pvCollection As New ParameterValues
    ''' <summary>
    ''' Overridable hook with no body in this class.
    ''' </summary>
    Protected Overridable Sub PostaviSetParam(ByVal wParam As String)
    End Sub
    ''' <summary>
    ''' One discrete value object per fixed parameter, reused on each `PostParam` call.
    ''' </summary>
    Private pdvImePret, pdvAdresa, pdvSMesto, pdvAltBoja As New ParameterDiscreteValue
    ''' <summary>
    ''' Sets the VidDij report parameter to the given value. It needs `oRpt` loaded, so it belongs
    ''' after `PostTekRep` in E, P or XLS mode.
    ''' </summary>
    Public Sub VidDijagram(ByVal Dijagram As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pdvGrafik As New ParameterDiscreteValue
            pvCollection.Clear() : pdvGrafik.Value = Dijagram
            pvCollection.Add(pdvGrafik)
            oRpt.DataDefinition.ParameterFields("VidDij").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    Private iPecDokFakt, iPecDokOrgEd, iPecDokTipDok, iPecDokBrDok As Int32
    Private iiMozeFakt As Int32 = 0


End Class
