' Handles the report preview window, which shows a report either as an editable grid (sOutput "G")
' or in a Crystal Reports viewer (sOutput "E"). The KeyUp handler sends each key to grid search,
' diagram display, payment-row marking, printing, page navigation, zoom, PDF-and-mail or an info
' box, depending on that mode. The properties set the values the print paths read: the output
' mode, draft flag, draft routine, paper format and fallback printer. The print and preview
' buttons rebuild the visible grid columns into a ListView and hand it to ListViewPrint. The
' export buttons block grid navigation while the grid goes to Excel or Calc.
Imports Microsoft.VisualBasic
Imports System
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Text
Imports System.Xml
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices

Imports CrystalDecisions
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class IzvPreglOpst
  Inherits System.Windows.Forms.Form

#Region " Members "

  'Za pecatenje na draft

#End Region

#Region " Shared Members "
#End Region

#Region " KeyUp "
  ''' <summary>
  ''' In grid mode the first block runs before the shared Try chain and can end the handler early;
  ''' keys it does not consume fall through to the If/ElseIf chain, where only one branch is taken
  ''' per key.
  ''' </summary>
  Private Sub Preview_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp

    ' The Alt+F3 branch compares e.Alt to this flag, so that branch fires only while Alt is held.
    Dim ctrl As Boolean
    ctrl = True

    If sOutput = "G" Then
      ForsPaint(False) 'ne ni treba paintanje na grid-dgIzv za vreme na prebaruvanje (Insert)
      If e.KeyCode = Keys.F10 Then
        ' With an empty search box, F10 only moves focus to it; a search runs only when there is
        ' text.
        If txtSearch.Text.Trim() = "" Then
          txtSearch.Focus()
        Else
          CistoPrebaraj()
        End If
        e.Handled = True
        Exit Sub
      End If
      'Ako treba da vika custom dijagramot, namesto grid-ot
      If e.KeyCode = Keys.F6 Then
        ' F6 is consumed only when the parameter Grid2Dijagram is "D"; otherwise the key continues
        ' through the handler.
        If TekParam.Grid2Dijagram = "D" Then
          CistoDijagram()
          e.Handled = True
          Exit Sub
        End If
      End If
      ' For this procedure, grid column 13 acts as a pay toggle: 1 or numpad + copies CPobar into
      ' iznplak and sets ok to "+" when CPobar is positive. For example, CPobar 150.00 gives
      ' iznplak 150.00 and ok "+", while CPobar 0 gives 0 and "". The keys 0 or numpad - clear
      ' both fields. Any error, such as having no current cell, is ignored.
      If sImeStProc.ToLower() = "sp_speciosvirman" Then
        Try
          If dgIzv.CurrentCell.ColumnNumber = 13 Then
            Dim dr As DataRow
            ' The row is looked up in gTabelata by the grid's current row index, so this relies on
            ' the grid showing rows in the table's own order.
            dr = gTabelata.Rows(dgIzv.CurrentRowIndex)
            Dim iznPobar As Decimal
            iznPobar = Konv.ObjVoDec(dr("CPobar"))
            If e.KeyCode = Keys.D1 Or e.KeyCode = Keys.Add Then
              If iznPobar > 0 Then
                dr("iznplak") = iznPobar
                dr("ok") = "+"
              Else
                dr("iznplak") = 0
                dr("ok") = ""
              End If
            ElseIf e.KeyCode = Keys.D0 Or e.KeyCode = Keys.Subtract Then
              dr("iznplak") = 0
              dr("ok") = ""
            End If
          End If
        Catch ex As Exception
        End Try
      End If

    End If

    Try
      'ESC
      If e.KeyCode = Keys.Escape Or (sOutput = "E" And e.KeyCode = Keys.NumPad0) Then

        If (sImeStProc.ToLower().Trim() <> "sp_toplista_komerc" And sImeStProc.ToLower().Trim() <> "sp_speciosvirman") Then
          e.Handled = True
          Me.Close()
          Exit Sub
        End If

      ElseIf sOutput = "E" And (e.KeyCode = Keys.P Or e.KeyCode = Keys.Multiply) Then
        bImaAltPrn = False
        If DraftDali Then
          If Not bRutinaPecatiDraft Is Nothing Then
            PecatiCistoNaPrn(sOutput)
            Exit Sub
          End If
        End If

        ' Removes the "*L" marker from the stored field itself, so later reads see the stripped
        ' value. For example, "A5*L" becomes "A5".
        If InStr(sPaperFormat, "*L") > 0 Then sPaperFormat = Replace(sPaperFormat, "*L", "")
        ' Printer precedence: the printer DajPrinter returns, then sCustomPrn if it is set. If
        ' both are blank, the report keeps whatever printer it already had.
        sPrn = DajPrinter()
        If sPrn.Trim() <> "" Then
          oRpt.PrintOptions.PrinterName = sPrn
        Else
          If sCustomPrn <> "" Then
            oRpt.PrintOptions.PrinterName = sCustomPrn
            sPrn = sCustomPrn
          End If
        End If
        ' Paper size is set only when no local printer is configured. An explicit format is turned
        ' into a size ID by DajPaperID for the chosen printer; otherwise DefPaperSize "FanFold" or
        ' "A4" maps to a fixed code, and any other value leaves the size unchanged.
        If sLokalPrn.Trim() = "" Then
          If sPaperFormat <> "" Then
            Dim paperformatID As Integer
            paperformatID = 0
            paperformatID = DajPaperID(sPrn, sPaperFormat)
            oRpt.PrintOptions.PaperSize = paperformatID
          Else
            If Zemi.DefPaperSize <> "" Then
              If Zemi.DefPaperSize = "FanFold" Then
                oRpt.PrintOptions.PaperSize = 40
              ElseIf Zemi.DefPaperSize = "A4" Then
                oRpt.PrintOptions.PaperSize = 9
              End If
            End If
          End If
        End If
        ' Sends bKolkuKopii separate jobs of one collated copy of all pages (0, 0 means every
        ' page). A count of zero or less prints nothing.
        For i As Integer = 0 To (bKolkuKopii - 1)
          oRpt.PrintToPrinter(1, True, 0, 0)
        Next
        Exit Sub
      ElseIf sOutput = "E" And e.KeyCode = Keys.F3 And e.Alt = ctrl Then
        bImaAltPrn = True
        If DraftDali AndAlso Not bRutinaPecatiDraft Is Nothing Then
          PecatiCistoNaPrn(sOutput)
        Else
          sPrn = DajPrinter()
          If sPrn.Trim() <> "" Then
            oRpt.PrintOptions.PrinterName = sPrn
          Else
            If sCustomPrn <> "" Then
              oRpt.PrintOptions.PrinterName = sCustomPrn
              sPrn = sCustomPrn
            End If
          End If
          If sLokalPrn.Trim() = "" Then
            If sPaperFormat <> "" Then
              Dim paperformatID As Integer
              paperformatID = 0
              paperformatID = DajPaperID(sPrn, sPaperFormat)
              oRpt.PrintOptions.PaperSize = paperformatID
            Else
              If Zemi.DefPaperSize <> "" Then
                If Zemi.DefPaperSize = "FanFold" Then
                  oRpt.PrintOptions.PaperSize = 40
                ElseIf Zemi.DefPaperSize = "A4" Then
                  oRpt.PrintOptions.PaperSize = 9
                End If
              End If
            End If
          End If
          For i As Integer = 0 To (bKolkuKopii - 1)
            oRpt.PrintToPrinter(1, True, 0, 0)
          Next
        End If
        bImaAltPrn = False
        Exit Sub
      ElseIf sOutput = "E" And e.KeyCode = Keys.PageDown Then
        Dim PgNo As Integer
        ' Moves one page forward, with bounds left to the viewer. Scrolling to lblGore then
        ' returns the view to the top of the page.
        PgNo = crViewer.GetCurrentPageNumber() + 1
        crViewer.ShowNthPage(PgNo)
        Me.crViewer.ScrollControlIntoView(Me.lblGore)
        Exit Sub
      ElseIf sOutput = "E" And e.KeyCode = Keys.PageUp Then
        Dim PgNo As Integer
        PgNo = crViewer.GetCurrentPageNumber() - 1
        crViewer.ShowNthPage(PgNo)
        Me.crViewer.ScrollControlIntoView(Me.lblGore)
        Exit Sub
      ElseIf sOutput = "E" And e.KeyCode = Keys.End Then
        crViewer.ShowLastPage()
        Me.crViewer.ScrollControlIntoView(Me.lblGore)
        Exit Sub
      ElseIf sOutput = "E" And e.KeyCode = Keys.Home Then
        crViewer.ShowFirstPage()
        Me.crViewer.ScrollControlIntoView(Me.lblGore)
        Exit Sub
      ElseIf sOutput = "E" And e.KeyCode = Keys.Add Then
        ' Zoom moves in steps of 10 with no limit here; for example, 100 becomes 110 on +, and -
        ' lowers it the same way.
        ZoomProc = ZoomProc + 10
        crViewer.Zoom(ZoomProc)
        Exit Sub
      ElseIf sOutput = "E" And e.KeyCode = Keys.Subtract Then
        ZoomProc = ZoomProc - 10
        crViewer.Zoom(ZoomProc)
        Exit Sub
      ElseIf sOutput = "E" And e.KeyCode = Keys.Down Then
        ' lblDolu and lblGore act as bottom and top markers, so Down and Up jump to the end or
        ' start of the current page.
        Me.crViewer.ScrollControlIntoView(Me.lblDolu)
        Exit Sub
      ElseIf sOutput = "E" And e.KeyCode = Keys.Up Then
        Me.crViewer.ScrollControlIntoView(Me.lblGore)
        Exit Sub
      ElseIf sOutput = "G" Then
        If e.KeyCode = Keys.F8 Or e.KeyCode = Keys.F3 Then
          SprovediPotvrda()
          Refreshiraj()
          dgIzv.Invalidate()
          Application.DoEvents()
          Exit Sub
        End If
      ElseIf sOutput = "E" And e.KeyCode = Keys.E Then
        ' Mail is offered only when Izv2Mail is "D". The report is first saved as sNslRep.pdf in
        ' DirZaAttach, creating the folder if needed. The attachment path and subject are set on
        ' the shared members of PodgEMail before the modal dialog opens.
        If TekParam.Izv2Mail = "D" Then
          If Not Directory.Exists(DirZaAttach) Then
            Directory.CreateDirectory(DirZaAttach)
          End If
          ZacuvajPDF(DirZaAttach & "\" & sNslRep & ".pdf")

          Dim frmMail As PodgEMail
          frmMail = New PodgEMail("")
          frmMail.KojEMail = "Izv"
          PodgEMail.AttIzvestaj = DirZaAttach & "\" & sNslRep & ".pdf"
          PodgEMail.SubjIzvestaj = sNslRep.Trim()

          frmMail.ShowDialog()  'MODAL
          crViewer.BringToFront()
          Exit Sub
        End If
      ElseIf sOutput = "E" And e.KeyCode = Keys.I Then
        ' Shows the report file (name possibly adjusted for the firm) with ".rpt", then the stored
        ' procedure and the subreport procedures, each on its own line.
        Dim poraka() As String
        ReDim poraka(5)
        poraka(0) = ProbajDrugoImeFirma_RPT(modPrv.PatekaRep & sImeRep, TekParam.FirmaRPT)
        poraka(1) = ".rpt"
        poraka(2) = vbCrLf
        poraka(3) = Konv.ObjVoStr(sImeStProc)
        poraka(4) = vbCrLf
        poraka(5) = SiteSubRepProc.Trim()
        MsgBox(String.Concat(poraka))
      End If
    Catch ex As Exception
      ' Any error in the chain is shown with its innermost exception and its message, and the
      ' window stays open.
      MessageBox.Show(ex.GetBaseException().ToString() & " " & ex.Message)
    End Try
  End Sub
#End Region

#Region " Properties "
  ''' <summary>
  ''' "G" selects the grid and "E" selects the Crystal viewer; KeyUp checks this value on almost
  ''' every branch.
  ''' </summary>
  Public Property OutPutNa() As String
    Get
      Return sOutput
    End Get
    Set(ByVal Output As String)
      sOutput = Output
    End Set
  End Property

  ''' <summary>
  ''' When True, and a routine has been set through RutinaPecatiDraft, both keyboard print paths use
  ''' PecatiCistoNaPrn instead of printing oRpt.
  ''' </summary>
  Public Property DraftDali() As Boolean
    Get
      Return sDraft
    End Get
    Set(ByVal NovoDraft As Boolean)
      sDraft = NovoDraft
    End Set
  End Property

  Public WriteOnly Property RutinaPecatiDraft() As IzvPreglOpst.DraftPecati
    Set(ByVal Rp As IzvPreglOpst.DraftPecati)
      bRutinaPecatiDraft = Rp
    End Set
  End Property

  Public WriteOnly Property RutinaSpecTxtIzv() As SrvTxt.SpecStaviVoTxt
    Set(ByVal SpecStaviVoTxt As SrvTxt.SpecStaviVoTxt)
      bRutinaSpecTxtIzv = SpecStaviVoTxt
    End Set
  End Property

  Public Property Orientacija() As String
    Get
      Return sOrientation
    End Get
    Set(ByVal Orijent As String)
      sOrientation = Orijent
    End Set
  End Property

  ''' <summary>
  ''' May carry a "*L" suffix, which the P print path removes before the paper lookup.
  ''' </summary>
  Public Property PaperFormat() As String
    Get
      Return sPaperFormat
    End Get
    Set(ByVal PaperFmt As String)
      sPaperFormat = PaperFmt
    End Set
  End Property

  ''' <summary>
  ''' Fallback printer, used only when DajPrinter returns a blank name.
  ''' </summary>
  Public Property CustomPrn() As String
    Get
      Return sCustomPrn
    End Get
    Set(ByVal CustomFormat As String)
      sCustomPrn = CustomFormat
    End Set
  End Property

  Public Property Prored() As String
    Get
      Return sProred
    End Get
    Set(ByVal TekProred As String)
      sProred = TekProred
    End Set
  End Property

  Public Property AltBojaRed() As Integer
    Get
      Return AltBoja
    End Get
    Set(ByVal Boja As Integer)
      AltBoja = Boja
    End Set
  End Property
#End Region


  ''' <summary>
  ''' The refresh and focus steps run even when printing fails, so the grid is always redrawn and
  ''' active again.
  ''' </summary>
  Private Sub btnPecati_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPecati.Click
    Try
      CistoPecatiOdGrid(DaNe.Da)
    Catch ex As Exception
      MessageBox.Show(ex.Message)
    End Try

    Refreshiraj()
    dgIzv.Invalidate()
    Application.DoEvents()
    Me.BringToFront()
    dgIzv.Focus()
  End Sub

  Private Sub btnPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPreview.Click
    Try
      CistoPecatiOdGrid(DaNe.Ne)
    Catch ex As Exception
      MessageBox.Show(ex.Message)
    End Try

    Refreshiraj()
    dgIzv.Invalidate()
    Application.DoEvents()
    Me.BringToFront()
    dgIzv.Focus()
  End Sub

  Private Sub btnInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInfo.Click
    MsgBox(Konv.ObjVoStr(sImeStProc) & ".sql" & vbCrLf & Konv.ObjVoStr(bImeXml) & ".xml")
  End Sub

  ''' <summary>
  ''' Builds a print table holding only the columns listed in KoloniZaLW that also exist in
  ''' TabelaZaLW, in KoloniZaLW order. It copies every row, formats each cell as text into a
  ''' ListView and sends that to ListViewPrint. Pecati chooses between printing directly and a page
  ''' setup followed by preview.
  ''' </summary>
  Private Sub CistoPecatiOdGrid(ByVal Pecati As DaNe)

    Dim elemStr As String
    Dim LvP As New ListView
    Dim lviP As ListViewItem

    Const bTocno As Boolean = True
    Dim drP As DataRow
    Dim tipKolona As Type = GetType(String)

    Dim ImeCol As DataColumn
    Dim ukupSerTocki As Integer = 0
    Dim LVParam As ListViewPrint

    Dim tblZaPrint As New DataTable("ZaPrint")
    Dim drPrv As DataRow
    Dim brKoloni As Integer

    Dim brKolonia, iKol, iZ, brRedovi As Integer
    Dim ZgolTocki As Integer
    Dim FontovZaKorist() As Font      'Vo ovoj memo go zadrzas tipot Drawing.Font za sekoj ColumnName
    Dim DefaultZgolemen As Integer

    brKolonia = TabelaZaLW.Columns.Count
    brKoloni = bDataGridIfc.KoloniZaLW.Length

    For iZ = 0 To brKoloni - 1
      Dim dgi As Integer = iZ
      ' A leading "xxxbrojac" counter column in the grid shifts the style index by one, so
      ' KoloniZaLW(iZ) lines up with grid column iZ + 1.
      If (dgIzv.TableStyles(0).GridColumnStyles(0).MappingName = "xxxbrojac") Then
        dgi = iZ + 1
      End If
      ' Print width is 70% of the on-screen column width; for example, 100 gives 70. The running
      ' total later decides the page orientation.
      bDataGridIfc.KoloniZaLW(iZ).Sirina = Konv.ObjVoInt(dgIzv.TableStyles(0).GridColumnStyles(dgi).Width * 0.7)
      ukupSerTocki = ukupSerTocki + Konv.ObjVoInt(dgIzv.TableStyles(0).GridColumnStyles(dgi).Width * 0.7)

      For iKol = 0 To brKolonia - 1
        ImeCol = TabelaZaLW.Columns(iKol)
        If bDataGridIfc.KoloniZaLW(iZ).KolonaID.ToLower = ImeCol.ColumnName.ToLower() Then
          ' Type codes: "N" becomes Decimal, "D" and "DT" become DateTime, and anything else
          ' becomes String. This type decides the cell formatting below.
          If bDataGridIfc.KoloniZaLW(iZ).TipNaKolona = "N" Then
            tipKolona = GetType(Decimal)
          ElseIf bDataGridIfc.KoloniZaLW(iZ).TipNaKolona = "D" Then
            tipKolona = GetType(DateTime)
          ElseIf bDataGridIfc.KoloniZaLW(iZ).TipNaKolona = "DT" Then
            tipKolona = GetType(DateTime)
          Else
            tipKolona = GetType(String)
          End If

          tblZaPrint.Columns.Add(ImeCol.ColumnName, tipKolona)

          Dim colHdr As New ColumnHeader
          colHdr.Text = bDataGridIfc.KoloniZaLW(iZ).ImeKolona
          colHdr.Width = bDataGridIfc.KoloniZaLW(iZ).Sirina
          If bDataGridIfc.KoloniZaLW(iZ).Align = HorizontalAlignment.Right Then
            colHdr.TextAlign = HorizontalAlignment.Right
          End If

          LvP.Columns.Add(colHdr)
          ' Names match without regard to case, and only the first match is used.
          Exit For
        End If
      Next
    Next

    brRedovi = TabelaZaLW.Rows.Count
    ' brKolonia is reused here as the row index.
    For brKolonia = 0 To brRedovi - 1
      drPrv = TabelaZaLW.Rows(brKolonia)
      Dim dr As DataRow = tblZaPrint.NewRow

      For Each col As DataColumn In tblZaPrint.Columns
        dr(col.ColumnName) = drPrv(col.ColumnName)
      Next

      tblZaPrint.Rows.Add(dr)
    Next

    Dim brRed As Integer = tblZaPrint.Rows.Count
    brKoloni = tblZaPrint.Columns.Count
    Dim elemArray() As String
    ReDim elemArray(brKoloni)

    ZgolTocki = 8
    DefaultZgolemen = ZgolFontTocki

    ReDim FontovZaKorist(brKoloni)
    For iZ = 0 To brKoloni - 1
      ' Fonts are indexed by print-table position, which assumes every KoloniZaLW entry found its
      ' column. Size is 8 plus ZgolFontTocki, so 2 gives 10 points.
      FontovZaKorist(iZ) = New Drawing.Font(bDataGridIfc.KoloniZaLW(iZ).ImeFont, ZgolTocki + DefaultZgolemen)
    Next

    For brRedovi = 0 To brRed - 1
      drP = tblZaPrint.Rows(brRedovi)
      For brKolonia = 0 To brKoloni - 1
        Dim tip As Type
        tip = tblZaPrint.Columns(brKolonia).DataType
        ' A null cell becomes blank. A Decimal of zero is also blank; otherwise it uses the
        ' column's FormatStr, or "############0.00" (1234.5 becomes "1234.50"). Dates print as
        ' day.month.year, and other types use ToString.
        If drP(brKolonia) Is System.DBNull.Value Then
          elemArray(brKolonia) = ""

        ElseIf tip Is GetType(Decimal) Then
          If Konv.ObjVoDec(drP(brKolonia)) = 0 Then
            elemArray(brKolonia) = ""
          Else
            If bDataGridIfc.KoloniZaLW(brKolonia).FormatStr <> "" Then
              elemArray(brKolonia) = Format(Konv.ObjVoDec(drP(brKolonia)), bDataGridIfc.KoloniZaLW(brKolonia).FormatStr)
            Else
              elemArray(brKolonia) = Format(Konv.ObjVoDec(drP(brKolonia)), "############0.00")
            End If
          End If

        ElseIf tip Is GetType(DateTime) Then
          If IsDate(drP(brKolonia)) = bTocno Then
            elemArray(brKolonia) = Format(Konv.ObjVoDate(drP(brKolonia)), "dd.MM.yyyy")
          End If

        Else
          elemArray(brKolonia) = drP(brKolonia).ToString()

        End If

      Next

      lviP = New ListViewItem(elemArray)

      LvP.Items.Add(lviP)
      For iZ = 0 To brKoloni - 1
        lviP.SubItems(iZ).Font = FontovZaKorist(iZ)
      Next
    Next

    elemStr = TekProm.fontTek
    ' English output forces Tahoma for the title, header, description and grid fonts.
    If JazikZaPec = "EN" Then elemStr = "Tahoma"
    LVParam = New ListViewPrint(LvP)

    LVParam.TitleFont = New Drawing.Font(elemStr, ZgolTocki + DefaultZgolemen + 1, FontStyle.Bold)
    LVParam.NslKoloniFont = New Drawing.Font(elemStr, ZgolTocki + DefaultZgolemen)
    LVParam.OpisFont = New Drawing.Font(elemStr, ZgolTocki + DefaultZgolemen)
    LVParam.GridFont = New Drawing.Font(elemStr, ZgolTocki + DefaultZgolemen)

    ' When the scaled widths add up to more than 770, the page switches to landscape.
    If ukupSerTocki > 770 Then LVParam.DefaultPageSettings.Landscape = True

    LVParam.ImePret = TekParam.ImePret.Trim() & ", " & TekParam.AdresaPret.Trim() & ", " & TekParam.MestoPret
    LVParam.ReportTitle = NslRepLW
    LVParam.ReportOpis = Konv.ObjVoStr(gKoment).Trim()
    LVParam.ReportOpisD = Konv.ObjVoStr(gAvtor).Trim()

    LVParam.JazikZaPec = JazikZaPec
    LVParam.acTekstPosle = macTekstPosle

    ' Preview first shows page setup, and cancelling it skips the preview. Printing goes straight
    ' to the printer.
    If Pecati = DaNe.Ne Then
      Dim bPotvrda As Boolean = LVParam.PageSetUp()
      If bPotvrda = True Then
        LVParam.PrintPreview()
      End If
    Else
      LVParam.PrintGrid()
    End If

  End Sub

  ''' <summary>
  ''' Any error while setting the grid's paint flag is ignored.
  ''' </summary>
  Private Sub ForsPaint(ByVal wFors As Boolean)
    Try
      dgIzv.ForsPaint = wFors
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Shows any export error and returns False, so the button handlers never see an exception.
  ''' </summary>
  Private Function BezbedenExportExcelOdGrid(ByVal OOCalc As Boolean) As Boolean
    Try
      Return CistoExportExcelOdGrid(OOCalc)
    Catch ex As Exception
      MessageBox.Show(ex.Message)
    End Try
    Return False
  End Function

  ''' <summary>
  ''' Grid navigation is off during the export and turned back on afterwards. The grid is then
  ''' reloaded and repainted whatever the export result.
  ''' </summary>
  Private Sub btnExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcel.Click
    dgIzv.DozvoliNavigacija = False
    Dim bExp As Boolean = BezbedenExportExcelOdGrid(False)
    dgIzv.DozvoliNavigacija = True
    PocetnoRefreshiraj()
    ForsPaint(True)
    Application.DoEvents()
    Me.BringToFront()
    dgIzv.Focus()
  End Sub

  ''' <summary>
  ''' Same steps as the Excel button, with True passed to select Calc.
  ''' </summary>
  Private Sub btnOOCalc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOOCalc.Click
    dgIzv.DozvoliNavigacija = False
    Dim bExp As Boolean = BezbedenExportExcelOdGrid(True)
    dgIzv.DozvoliNavigacija = True
    PocetnoRefreshiraj()
    ForsPaint(True)
    Application.DoEvents()
    Me.BringToFront()
    dgIzv.Focus()
  End Sub

End Class
