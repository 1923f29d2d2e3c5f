' Lays out the report form's controls and loads the report data, then shows the data either in a
' grid or in a Crystal report viewer. NacrtajEkran sets positions and styles and fills the two
' title list boxes from gKoment and gAvtor. PostTekRep fills dsTek, adds descriptions from Opisi,
' and then branches on sOutput. For "G" it attaches the grid and top panel; for "E", "P" or "XLS"
' it loads the .rpt file, picks the printer, paper and orientation, and adds the viewer.
' PolniRptSoPodat binds data to oRpt, so the report must be loaded first. DajPrinter and the
' Startuvaj overloads read and write shared form and module state such as sImeStProc, sOutput and
' sPaperFormat.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports WTrgP.Konv

Partial Public Class IzvPreglOpst
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' Only sets fixed pixel positions, fonts and colours; PostTekRep later decides which of these
  ''' controls are actually added to pnlGore. Buttons tied to one stored procedure are laid out only
  ''' when sImeStProc matches, compared in lower case.
  ''' </summary>
  Private Sub NacrtajEkran()
    With Me.crViewer
      .Location = New Point(0, 0)
    End With
    crViewer.DisplayGroupTree = False
    crViewer.AutoScroll = True

    With dgIzv
      .Location = New Point(0, 80)
    End With
    ' Fill docking sizes the grid to the client area left over by the top-docked pnlGore set
    ' further down.
    dgIzv.Dock = DockStyle.Fill

    'Dugmetata
    Dim dugPega As Button

    '###############################################################################
    ' Pregled Rtp opsto
    '###############################################################################
    '-----------------------------------------------------------------------------

    With btnPecati
      .Location = New Point(900, 26)
      .Size = New Size(100, 25)
      .Text = resTek.GetStrRob("p-pecati")
      ' The icon name is appended directly to PatekaExe, so that path must already end with a
      ' separator; Image.FromFile throws if the file is absent.
      .Image = Image.FromFile(PatekaExe + "print.ico")
      .ImageAlign = ContentAlignment.BottomLeft
      .FlatStyle = FlatStyle.Popup
      .BackColor = Color.FromArgb(&HF7, &HD6, &HD6)
    End With
    dugPega = Nothing
    '-----------------------------------------------------------------------------

    With btnPreview
      .Location = New Point(900, 0)
      .Size = New Size(100, 25)
      .Font = New Font(fontTekNum, 10)
      .Text = "Preview"
      .FlatStyle = FlatStyle.Popup
      .BackColor = Color.FromArgb(&HD6, &HD6, &HE7)
    End With
    '-----------------------------------------------------------------------------
    With btnInfo
      .Location = New Point(1020, 0)
      .Size = New Size(45, 25)
      .Font = btnPreview.Font
      .Text = "..."
      .FlatStyle = FlatStyle.Popup
      .BackColor = Color.FromArgb(&HD6, &HD6, &HE7)
    End With
    '-----------------------------------------------------------------------------
    With btnTxt
      ' Placed relative to btnInfo: 1020 + 45 + 10 gives x = 1075, and btnDiagram then lands at
      ' 1075 + 30 + 10 = 1115.
      .Location = New Point(btnInfo.Left + btnInfo.Width + 10, 0)
      .Size = New Size(30, 26)
      .Text = "txt"
      ' Keeps the button's current font size and switches only the family to fontTekNum.
      .Font = New Font(fontTekNum, btnTxt.Font.Size)
      .FlatStyle = FlatStyle.Popup
      .BackColor = Color.FromArgb(&HF7, &HD6, &HD6)
    End With
    '-----------------------------------------------------------------------------
    With btnDiagram
      .Location = New Point(btnTxt.Left + btnTxt.Width + 10, 0)
      .Size = New Size(100, 25)
      .Font = New Font(fontTekNum, 10)
      .Text = "F6: " + resTek.GetStrRob("dijagram")
      .FlatStyle = FlatStyle.Popup
      .BackColor = Color.FromArgb(&HD6, &HD6, &HE7)
      .BringToFront()
    End With
    '-----------------------------------------------------------------------------
    With btnExcel
      .Location = New Point(900, 52)
      ' When OOCalc is "D", the Excel button shrinks to 50 px so btnOOCalc fits beside it at x =
      ' 950 within the same 100 px slot; otherwise btnOOCalc is hidden and Excel takes the full
      ' width.
      If TekParam.OOCalc = "D" Then
        .Size = New Size(50, 25)
      Else
        .Size = New Size(100, 25)
      End If
      .Text = "Excel"
      .Font = New Font(fontTekNum, 10)
      .FlatStyle = FlatStyle.Popup
      .BackColor = Color.FromArgb(&HCC, &HE8, &HD6)
    End With
    '-----------------------------------------------------------------------------
    With btnOOCalc
      .Location = New Point(950, 52)
      .Size = New Size(50, 25)

      .Text = "oCalc"
      .Font = New Font(fontTekNum, 10)
      .FlatStyle = FlatStyle.Popup
      .BackColor = Color.FromArgb(&HCC, &HE8, &HD6)

      If TekParam.OOCalc <> "D" Then
        .Visible = False
      End If

    End With
    '-----------------------------------------------------------------------------
    With btnSearch
      .Location = New Point(1020, 52)
      .Size = New Size(110, 25)
      .Text = "F10: " + resTek.GetStrRob("p-baraj")
      .Font = New Font(fontTekNum, 10)
      .FlatStyle = FlatStyle.Popup
      .BackColor = Color.FromArgb(&HCC, &HE8, &HD6)
    End With
    '-----------------------------------------------------------------------------
    With txtSearch
      .Location = New Point(1020, 26)
      .Size = New Size(110, 25)
      .Text = ""
      .Font = New Font(fontTekNum, 10)
    End With
    '-----------------------------------------------------------------------------
    With lblSpecInfo
      .Location = New Point(1000, 35)
      .Size = New Size(200, 10)
      .Font = New Font(fontTekNum, 12, Drawing.FontStyle.Regular)
    End With
    '###############################################################################
    ' Pregled vo Zbir
    '###############################################################################
    If sImeStProc.ToLower = "sp_speciosvirman" Then
      '-----------------------------------------------------------------------------
      With btnZbir
        .Location = New Point(800, 26)
        .Size = New Size(100, 25)
        .Text = "Total"
        .FlatStyle = FlatStyle.Popup
        .BackColor = Color.FromArgb(&HF7, &HD6, &HD6)
      End With
      '-----------------------------------------------------------------------------
      With lblZbir
        .Location = New Point(765, 52)
        .Size = New Size(130, 25)
        .BackColor = Color.AliceBlue
        .TextAlign = ContentAlignment.TopRight
      End With
    End If
    ' For sp_specpob the Total button follows btnDiagram: 1115 + 100 + 5 gives x = 1220, and the
    ' label sits at x = 1215, y = 30.
    If sImeStProc.ToLower = "sp_specpob" Then
      With btnZbir
        .Location = New Point(btnDiagram.Left + btnDiagram.Width + 5, 0)
        .Size = New Size(100, 25)
        .Text = "Total"
        .FlatStyle = FlatStyle.Popup
        .BackColor = Color.FromArgb(&HF7, &HD6, &HD6)
      End With
      '-----------------------------------------------------------------------------
      With lblZbir
        .Location = New Point(btnDiagram.Left + btnDiagram.Width, 30)
        .Size = New Size(130, 25)
        .BackColor = Color.AliceBlue
        .TextAlign = ContentAlignment.TopRight
      End With
    End If
    '###############################################################################
    ' P re b a r u v a n j e    t o c k a
    '    z a    v l e z     v o       W M S
    '###############################################################################
    If sImeStProc.ToLower = "sp_anal_wms_dok" Then
      With btnPecDok
        ' Placed just right of the search button: 1020 + 110 + 5 gives x = 1135.
        .Location = New Point(btnSearch.Left + btnSearch.Width + 5, 50)
        .Size = New Size(100, 23)
        .Font = New Font(fontTek, 10)
        .Text = "Pe~ati dok."
        .FlatStyle = FlatStyle.Popup
        .BackColor = Color.FromArgb(&HCC, &HE8, &HD6)
      End With
    End If
    '###############################################################################

    With lblNaslovGrid1
      .Location = New Point(15, 5)
      .Size = New Size(425, 68)
    End With

    With lblNaslovGrid2
      .Location = New Point(450, 5)
      .Size = New Size(425, 68)
    End With

    lblNaslovGrid1.BorderStyle = BorderStyle.FixedSingle
    lblNaslovGrid2.BorderStyle = BorderStyle.FixedSingle

    ' Both title boxes take the panel colour so they blend into the top strip.
    lblNaslovGrid1.BackColor = pnlGore.BackColor
    lblNaslovGrid2.BackColor = pnlGore.BackColor

    Dim opisite() As String
    ' Lines are split on CRLF, and DaNe.Da makes DodajOpisVoGrid only display them; with DaNe.Ne
    ' they would be appended back onto gKoment and gAvtor a second time.
    opisite = Split(gKoment, vbCrLf)
    DodajOpisVoGrid(opisite, "K", DaNe.Da)
    opisite = Split(gAvtor, vbCrLf)
    DodajOpisVoGrid(opisite, "A", DaNe.Da)

    ' The panel is docked to the top at 75 px, and the Fill-docked grid takes the rest of the
    ' form.
    pnlGore.Height = 75
    pnlGore.Dock = DockStyle.Top

    Me.WindowState = FormWindowState.Maximized

    ' When bPecatiRptKopce is "D" (ignoring case and spaces), the viewer's own print button is
    ' hidden and crKopcePecati is placed on the viewer at (300, 0) with the localized text and
    ' icon.
    If bPecatiRptKopce.Trim.ToUpper = "D" Then
      With crViewer
        .ShowPrintButton = False
        .Controls.Add(crKopcePecati)
      End With

      dugPega = crKopcePecati
      With dugPega
        .BringToFront()
        .Text = resTek.GetStrRob("p-pecati")
        .Image = Image.FromFile(PatekaExe + "Print.ico")
        .ImageAlign = ContentAlignment.BottomLeft
        .Size = New Size(100, 23)
        .Location = New Point(300, 0)
      End With
      dugPega = Nothing
    End If

  End Sub
  ''' <summary>
  ''' Runs the command through the shared iAdapt into a fresh DataSet handed back by reference, with
  ''' the table named after sImeStProc; dsTek is left untouched. SetTrend separately stores a
  ''' DataSet into dsTrend.
  ''' </summary>
  Public Sub PostTrend(ByVal KomandaSql As SqlCommand, ByRef wdsTrend As DataSet)
    wdsTrend = New System.Data.DataSet
    iAdapt.SelectCommand = KomandaSql
    iAdapt.Fill(wdsTrend, sImeStProc)
  End Sub
  Public Sub SetTrend(ByVal wdsTrend As DataSet)
    dsTrend = wdsTrend
  End Sub
  ''' <summary>
  ''' Adds each non-blank trimmed line to lblNaslovGrid1 when KojKoment is "K", and to
  ''' lblNaslovGrid2 for any other value. With DaNe.Ne each line is also appended after a CRLF, so
  ''' gKoment "X" plus line "Y" becomes "X", CRLF, "Y".
  ''' </summary>
  Public Sub DodajOpisVoGrid(ByVal Opisite() As String, ByVal KojKoment As String, ByVal OsnovenOpis As DaNe)
    'KojKoment   - "K" ili "A"
    'OsnovenOpis = Da - inicijalno se dodeluvaat vo gKoment i vo gAvtor
    Dim i, j As Integer
    Dim tekOpis As String = ""

    'Ako postoi barem eden opis
    If Opisite Is Nothing = False Then
      ' UBound of an empty array is -1, so the loop then runs zero times.
      j = UBound(Opisite)
      For i = 0 To j
        tekOpis = Opisite(i).Trim
        If tekOpis <> "" Then
          If KojKoment = "K" Then
            lblNaslovGrid1.Items.Add(tekOpis)
            If OsnovenOpis = DaNe.Ne Then
              gKoment = gKoment + vbCrLf + tekOpis
            End If
          Else
            lblNaslovGrid2.Items.Add(tekOpis)
            If OsnovenOpis = DaNe.Ne Then
              gAvtor = gAvtor + vbCrLf + tekOpis
            End If
          End If
        End If
      Next
    End If
  End Sub

  ''' <summary>
  ''' The shorter overloads forward here, using "" for SamoVoExcel and Nothing for the prepared
  ''' DataSet.
  ''' </summary>
  Public Sub PostTekRep(ByVal KomandaSql As SqlCommand)
    PostTekRep(KomandaSql, "", Nothing)
  End Sub
  Public Sub PostTekRep(ByVal dsSpremen As DataSet)
    PostTekRep(Nothing, "", dsSpremen)
  End Sub
  Public Sub PostTekRep(ByVal KomandaSql As SqlCommand, ByVal SamoVoExcel As String)
    PostTekRep(KomandaSql, SamoVoExcel, Nothing)
  End Sub

  Public Sub PostTekRep(ByVal KomandaSql As SqlCommand, ByVal SamoVoExcel As String, ByVal dsSpremen As DataSet)
    Dim i, j As Integer
    Dim txtSpec As String = ""
    Dim sOpis As String = ""


    ' A prepared DataSet replaces dsTek and skips the query. Otherwise the command runs only when
    ' sImeStProc is set, filling a table of that name into dsTek.
    If dsSpremen Is Nothing = False Then
      dsTek = dsSpremen
    Else
      If sImeStProc <> "" Then
        iAdapt.SelectCommand = KomandaSql
        iAdapt.Fill(dsTek, sImeStProc)
      End If
    End If

    If Opisi Is Nothing = False Then
      ' The For bound is evaluated once, so j being reassigned inside the loop does not change the
      ' count. The loop stops at UBound - 1: with four entries, i is 0, 1 and 2; i = 0 and 2 go to
      ' the left box, and i = 1 goes to the right.
      j = UBound(Opisi)
      Dim Redovi() As String
      For i = 0 To j - 1
        txtSpec = ""
        sOpis = Opisi(i).ToString.Trim
        sOpis = Replace(sOpis, "'", "")

        ' The separator is the literal text "+Chr(13)+", not a carriage return; single quotes were
        ' removed first.
        Redovi = Split(sOpis, "+Chr(13)+")
        j = UBound(Redovi)
        If i Mod 2 = 0 Then
          'prv opis za levo
          DodajOpisVoGrid(Redovi, "K", DaNe.Ne)
        Else
          'vtor za desno
          DodajOpisVoGrid(Redovi, "A", DaNe.Ne)
        End If
      Next
    End If

    ' With bIzlezPriPrazen set, an empty result sets PrzTabela and leaves before anything is
    ' shown. The empty Catch swallows errors such as a missing table, and processing then
    ' continues.
    Try
      If bIzlezPriPrazen = True Then
        If dsTek.Tables(sImeStProc).Rows.Count < 1 Then
          PrzTabela = True
          Exit Sub
        End If
      End If
    Catch
    End Try

    dsTekOrig = dsTek

    ' Print output in draft mode stops here, before any report file is loaded.
    If sOutput = "P" Then
      If sDraft = True Then
        Exit Sub

      End If
    End If

    If sOutput = "G" Then
      ' SamoVoExcel "D" keeps the grid hidden while the panel and its export buttons still appear.
      If SamoVoExcel = "D" Then
        dgIzv.Visible = False
      End If

      Me.Controls.AddRange( _
          New System.Windows.Forms.Control() {dgIzv, pnlGore})

      dgIzv.PerformLayout()
      pnlGore.Controls.AddRange( _
          New System.Windows.Forms.Control() {btnTxt, btnPecati, _
              btnExcel, btnOOCalc, btnSearch, txtSearch, btnPreview, _
              btnInfo, btnTxt, lblSpecInfo, _
              lblNaslovGrid1, lblNaslovGrid2})

      ' The diagram button is added only when Grid2Dijagram is "D". Total and document-print
      ' controls are added only for the procedures whose layout NacrtajEkran prepared.
      If TekParam.Grid2Dijagram = "D" Then
        pnlGore.Controls.Add(btnDiagram)
      End If

      'Izvestaj SPEC_IOSVIRMAN ima posebno dugme Zbir
      If sImeStProc.ToLower = "sp_speciosvirman" OrElse sImeStProc.ToLower = "sp_specpob" Then
        pnlGore.Controls.AddRange( _
           New System.Windows.Forms.Control() {btnZbir, lblZbir})

      End If

      If sImeStProc.ToLower = "sp_anal_wms_dok" Then
        pnlGore.Controls.AddRange( _
             New System.Windows.Forms.Control() {btnPecDok})
      End If

      dgIzv.CaptionVisible = False
      Me.ActiveControl = dgIzv
    ElseIf sOutput = "E" OrElse sOutput = "P" OrElse sOutput = "XLS" Then
      ' The report path is PatekaRep plus sImeRep, passed through ProbajDrugoImeFirma_RPT with
      ' TekParam.FirmaRPT, and then suffixed with ".rpt".
      oRpt.Load(ProbajDrugoImeFirma_RPT(PatekaRep + sImeRep, TekParam.FirmaRPT) + ".rpt")

      'Najprvo parametrite
      Dim inIza As IzvIfc
      ' Report parameters go through a new IzvIfc before any printer or paper option is set.
      inIza = New IzvIfc
      AnlzaParam(inIza)
      PostParam(inIza)

      ' A "*L" marker forces landscape and is stripped out, so "A4*L" becomes orientation "L" with
      ' format "A4".
      If InStr(sPaperFormat, "*L") > 0 Then
        sOrientation = "L"
        sPaperFormat = Replace(sPaperFormat, "*L", "")
      End If

      Dim DefPrn As String

      ' DajPrinter runs before the branches below and may itself overwrite sPaperFormat from the
      ' paper list, so the checks that follow see that value. The precedence is sLokalPrn, then
      ' sCustomPrn, then the returned default.
      DefPrn = DajPrinter()

      If sLokalPrn.Trim <> "" Then
        oRpt.PrintOptions.PrinterName = sLokalPrn
      Else

        If sCustomPrn <> "" Then
          oRpt.PrintOptions.PrinterName = sCustomPrn

          If sPaperFormat <> "" Then
            Dim iPaperID As Integer = 0
            iPaperID = DajPaperID(sCustomPrn, sPaperFormat)
            ' The numeric paper ID is cast straight to the PaperSize enum.
            oRpt.PrintOptions.PaperSize = CType(iPaperID, PaperSize)

          End If

        Else
          If DefPrn <> "" Then
            oRpt.PrintOptions.PrinterName = DefPrn
          End If

          ' On the default printer, A5 maps directly to an enum value and other formats go through
          ' DajPaperID. With no format, Zemi.DefPaperSize "FanFold" or "A4" applies; any other
          ' value leaves the report's own size.
          If sPaperFormat = "A5" Then
            oRpt.PrintOptions.PaperSize = PaperSize.PaperA5
          Else
            If sPaperFormat <> "" Then
              Dim iPaperID As Integer = 0
              iPaperID = DajPaperID(DefPrn, sPaperFormat)
              oRpt.PrintOptions.PaperSize = CType(iPaperID, PaperSize)

            Else
              If Zemi.DefPaperSize = "" Then
              Else
                If Zemi.DefPaperSize = "FanFold" Then
                  oRpt.PrintOptions.PaperSize = PaperSize.PaperFanfoldStdGerman
                ElseIf Zemi.DefPaperSize = "A4" Then
                  oRpt.PrintOptions.PaperSize = PaperSize.PaperA4
                End If
              End If
            End If
          End If
        End If
      End If

      Dim ar As Integer 'AbsRight
      Dim ab As Integer 'AbsBottom
      Dim ag As Integer 'AbsGore
      Dim al As Integer 'AbsLevo
      ' Orientation and the left margin of 5 are applied only for "P" and "E", not "XLS". The
      ' overlay label coordinates differ only in bottom y: 780 for landscape and 1120 for
      ' portrait.
      If sOrientation = "L" Then
        If sOutput = "P" Or sOutput = "E" Then
          oRpt.PrintOptions.PaperOrientation = PaperOrientation.Landscape

          Dim marg As PageMargins
          marg = oRpt.PrintOptions.PageMargins
          marg.leftMargin = 5
          oRpt.PrintOptions.ApplyPageMargins(marg)
        End If

        ar = 30
        al = 30
        ab = 780
        ag = 10
      Else
        If sOutput = "P" Or sOutput = "E" Then
          oRpt.PrintOptions.PaperOrientation = PaperOrientation.Portrait
        End If
        ar = 30
        al = 30
        ab = 1120
        ag = 10
      End If

      Dim opDol As Label
      Dim opGore As Label

      ' Blank labels are placed on the viewer at the chosen corners and brought to front, and the
      ' viewer is then docked to fill the form.
      opDol = lblDolu
      opDol.Location = New Point(al, ab)

      opDol.BringToFront()
      opDol.Text = " "

      opGore = lblGore
      opGore.Location = New Point(ar, ag)

      opGore.BringToFront()
      opGore.Text = " "


      Me.crViewer.Controls.Add(lblDolu)
      Me.crViewer.Controls.Add(lblGore)

      Me.crViewer.Dock = DockStyle.Fill
      Me.Controls.Add(crViewer)
    End If

  End Sub
  Private Sub PolniRptSoPodat(ByVal dsPoinakovOpc As DataSet)

    'Pred ova mora da e dadeno oCrystalReportViewer.ReportSource = oRpt.
    If sImeStProc <> "" Then
      ' Binds the alternative DataSet when one is given, else dsTek. Nothing is bound when
      ' sImeStProc is empty.
      If dsPoinakovOpc Is Nothing = False Then
        oRpt.SetDataSource(dsPoinakovOpc)
      Else
        oRpt.SetDataSource(dsTek)
      End If
    End If

  End Sub

#Region "Startuvaj"

  ''' <summary>
  ''' Each overload forwards to the four-argument Startuvaj, passing Nothing or "" for the values it
  ''' lacks: prepared values, XML suffix, filter table and the last argument.
  ''' </summary>
  Public Sub Startuvaj(ByVal FiltTab As FilterTabela)
    Startuvaj(Nothing, "", FiltTab, Nothing)
  End Sub
  Public Sub Startuvaj(ByVal FiltTab As FilterTabela, ByVal SufiksXml As String)
    Startuvaj(Nothing, SufiksXml, FiltTab, Nothing)
  End Sub

  Public Sub Startuvaj()

    ' The parameterless form also clears the report title box on the main form first.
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

#End Region


  ''' <summary>
  ''' Precedence: trimmed sLokalPrn first. Without an alternative printer, a non-empty printer list
  ''' returns its selected text, or "" even when DrugDefPrn is set; an empty list falls back to
  ''' DrugDefPrn. With bImaAltPrn, Zemi.AltPrn is returned.
  ''' </summary>
  Private Shared Function DajPrinter() As String
    Dim DefPrn As String

    DefPrn = Konv.ObjVoStr(Zemi.DrugDefPrn)

    If sLokalPrn.Trim <> "" Then
      Return sLokalPrn.Trim

    Else

      If bImaAltPrn = False Then

        If modPrv.oForm.lstPrinteri.Items.Count > 0 Then

          If modPrv.oForm.lstPapers.Text.Trim <> "" Then
            ' Side effect on shared state: a non-blank paper selection overwrites sPaperFormat,
            ' which PostTekRep reads right after calling this.
            sPaperFormat = DajPaperSize()
          End If


          If modPrv.oForm.lstPrinteri.Text.Trim <> "" Then
            Return modPrv.oForm.lstPrinteri.Text.Trim
          Else
            Return ""
          End If

        Else
          If DefPrn <> "" Then
            Return DefPrn
          End If

        End If
      Else

        Return Zemi.AltPrn
      End If

    End If

    ' Reached only when the printer list is empty and DrugDefPrn is blank.
    Return ""

  End Function

End Class
