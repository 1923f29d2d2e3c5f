' A DataGrid column style that draws each of its cells itself and edits them through one hosted
' text box, MojText, which it shows over the current cell. Edit places, fills and focuses that
' box. Commit writes the box's text back through the currency manager, and Abort restores the
' value saved when editing began. The box's key and click events are raised again as this column's
' events, tagged with the row being edited (MojRowNum) and the field name ImeId. Painting goes
' through PaintText, which reads per-row state on the owning NasDataGrid (GridCel) to skip stable
' rows, highlight the current row and tint rows by their problem code.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports Microsoft.VisualBasic
Public Class DataGridMojColumnStyle
    Inherits DataGridColumnStyle

#Region "Event Handler Impl MojText"
    ''' <summary>
    ''' Created once in the constructor and placed on the grid by SetDataGridInColumn, so the same
    ''' box serves every row of this column.
    ''' </summary>
    Private WithEvents MojText As DataGridMojTextBox
    ''' <summary>
    ''' Reports the row most recently entered through Edit, not a row taken from the click itself.
    ''' </summary>
    Private Sub MojText_StegnaClick() Handles MojText.StegnaClick
        RaiseEvent IzbraNesto(MojRowNum, ImeId)
    End Sub
    ''' <summary>
    ''' When the box was built to move right on Enter, the keystroke becomes a Right arrow sent to
    ''' the focused window, so the grid steps to the next column. Otherwise Enter is reported like a
    ''' click through IzbraNesto.
    ''' </summary>
    Private Sub MojText_StegnaEnter(ByVal DviziDesnoSoEnter As Boolean) Handles MojText.StegnaEnter
        If DviziDesnoSoEnter Then
            SendKeys.Send("{RIGHT}")
        Else
            RaiseEvent IzbraNesto(MojRowNum, ImeId)
        End If
    End Sub

    Private Sub MojText_StegnaFunk(ByVal MojKey As Keys, ByVal EveVrednost As String) Handles MojText.StegnaFunk
        RaiseEvent IzbraFunk(MojRowNum, ImeId, MojKey, EveVrednost)
    End Sub

    Private Sub MojText_StegnaNesto(ByVal MojChar As String) Handles MojText.StegnaNesto
        RaiseEvent StegnaNesto(MojRowNum, ImeId, MojChar)
    End Sub

    Private Sub MojText_BaraBrisenje() Handles MojText.BaraBrisenje
        RaiseEvent BaraBrisenje(MojRowNum)
    End Sub
    ''' <summary>
    ''' After listeners have handled the insert request, a Right arrow and then a Left arrow are
    ''' sent and waited on. This moves the grid's current cell away and back, so editing resumes on
    ''' the same cell.
    ''' </summary>
    Private Sub MojText_BaraInsert() Handles MojText.BaraInsert
        RaiseEvent BaraInsert(MojRowNum)
        SendKeys.SendWait("{Right}")
        SendKeys.SendWait("{Left}")
    End Sub

    Private Sub MojText_EvePoleVrednost(ByVal ImePole As String, ByVal EveVrednost As String) Handles MojText.EvePoleVrednost
        RaiseEvent EvePoleVrednost(MojRowNum, ImePole, EveVrednost)
    End Sub
#End Region

    ''' <summary>
    ''' Edit still shows the box for a non-editable column, but it leaves InEdit False, so Commit
    ''' never writes for such a column.
    ''' </summary>
    Private bDaliEditabilno As Boolean = False
    Private bBojaStr As String
    Private bxProblem As String

    ''' <summary>
    ''' wBojaTekStr picks the normal cell background through DajBackColor. A wxProblem of "D" turns
    ''' on per-row problem tinting in PaintText.
    ''' </summary>
    Public Sub New(ByVal DaliEditabilno As Boolean, ByVal VoGrid As NasDataGrid, ByVal DviziDesnoNaEnter As Boolean, ByVal TugaSifraOpis As String, ByVal wBojaTekStr As String, ByVal wxProblem As String)
        MyBase.New()
        MojText = New DataGridMojTextBox(DaliEditabilno, DviziDesnoNaEnter, TugaSifraOpis)
        MojText.Visible = False
        bDaliEditabilno = DaliEditabilno
        bTugaSifra = TugaSifraOpis
        bBojaStr = wBojaTekStr
        bxProblem = wxProblem
        SetirajBrushes(wBojaTekStr)
        GridCel = VoGrid
    End Sub
    ''' <summary>
    ''' Builds all brushes once per column. Only the normal background depends on the constructor's
    ''' colour name; the highlight and problem brushes use fixed colours.
    ''' </summary>
    Private Sub SetirajBrushes(ByVal wBojaTekStr As String)
        BackBrush = New SolidBrush(DajBackColor(wBojaTekStr))
        ForeBrush = New SolidBrush(Color.Black)
        BackBrushHigh = New SolidBrush(Color.Yellow)
        ForeBrushHigh = New SolidBrush(Color.Black)
        BackBrushProblem = New SolidBrush(DajBackColor("SALMON"))
        BackBrushWarn = New SolidBrush(DajBackColor("CYAN"))
        BackBrushZ = New SolidBrush(DajBackColor("LGREEN"))
    End Sub
    ''' <summary>
    ''' Matches the name exactly and case-sensitively. Any unknown or empty name gives White, and
    ''' PaintText treats White as meaning "no tint for this row".
    ''' </summary>
    Private Function DajBackColor(ByVal wBojaTekStr As String) As Color
        Select Case wBojaTekStr
            Case "GREEN"
                DajBackColor = Color.Green
            Case "LGREEN"
                DajBackColor = Color.LightGreen
            Case "YELLOW"
                DajBackColor = Color.Yellow
            Case "LYELLOW"
                DajBackColor = Color.LightYellow
            Case "PINK"
                DajBackColor = Color.Pink
            Case "LPINK"
                DajBackColor = Color.LightPink
            Case "GYELLOW"
                DajBackColor = Color.GreenYellow
            Case "CORAL"
                DajBackColor = Color.Coral
            Case "LCORAL"
                DajBackColor = Color.LightCoral
            Case "CYAN"
                DajBackColor = Color.Cyan
            Case "LCYAN"
                DajBackColor = Color.LightCyan
            Case "SALMON"
                DajBackColor = Color.Salmon
            Case "LSALMON"
                DajBackColor = Color.LightSalmon
            Case "GOLDENROD"
                DajBackColor = Color.Goldenrod
            Case "LGOLDENROD"
                DajBackColor = Color.LightGoldenrodYellow
            Case "BLUE"
                DajBackColor = Color.Blue
            Case "LBLUE"
                DajBackColor = Color.LightBlue
            Case "SLATEGRAY"
                DajBackColor = Color.SlateGray
            Case "LSLATEGRAY"
                DajBackColor = Color.LightSlateGray
            Case "GOLD"
                DajBackColor = Color.Gold
            Case "DARKORANGE"
                DajBackColor = Color.DarkOrange
            Case "CRIMSON"
                DajBackColor = Color.Crimson
            Case Else
                DajBackColor = Color.White
        End Select
    End Function
    ''' <summary>
    ''' Maps the same colour names to integer codes for callers outside the grid, with 2 as the
    ''' fallback. CORAL and LSALMON share one code, and GOLD, DARKORANGE and CRIMSON are not listed
    ''' here, so they fall to 2.
    ''' </summary>
    Public Shared Function MapBackColorExcel(ByVal wBojaTekStr As String) As Integer
        Select Case wBojaTekStr
            Case "GREEN"
                MapBackColorExcel = 43
            Case "LGREEN"
                MapBackColorExcel = 35
            Case "YELLOW"
                MapBackColorExcel = 6
            Case "LYELLOW"
                MapBackColorExcel = 36
            Case "PINK"
                MapBackColorExcel = 7
            Case "LPINK"
                MapBackColorExcel = 38
            Case "GYELLOW"
                MapBackColorExcel = 10
            Case "CORAL"
                MapBackColorExcel = 22
            Case "LCORAL"
                MapBackColorExcel = 39
            Case "CYAN"
                MapBackColorExcel = 8
            Case "LCYAN"
                MapBackColorExcel = 34
            Case "SALMON"
                MapBackColorExcel = 45
            Case "LSALMON"
                MapBackColorExcel = 22
            Case "GOLDENROD"
                MapBackColorExcel = 44
            Case "LGOLDENROD"
                MapBackColorExcel = 40
            Case "BLUE"
                MapBackColorExcel = 41
            Case "LBLUE"
                MapBackColorExcel = 37
            Case "SLATEGRAY"
                MapBackColorExcel = 16
            Case "LSLATEGRAY"
                MapBackColorExcel = 48
            Case Else
                MapBackColorExcel = 2
        End Select
    End Function
    ''' <summary>
    ''' Follows the single-letter codes PaintText uses: D gives the SALMON code, W the CYAN code and
    ''' Z the LGREEN code. Anything else gives 2, the same as MapBackColorExcel's fallback.
    ''' </summary>
    Public Shared Function MapProblemColorExcel(ByVal wxProblem As String) As Integer
        If wxProblem = "D" Then
            MapProblemColorExcel = MapBackColorExcel("SALMON")
        ElseIf wxProblem = "W" Then
            MapProblemColorExcel = MapBackColorExcel("CYAN")
        ElseIf wxProblem = "Z" Then
            MapProblemColorExcel = MapBackColorExcel("LGREEN")
        Else
            MapProblemColorExcel = 2
        End If
    End Function
    Private BackBrush As System.Drawing.Brush
    Private ForeBrush As System.Drawing.Brush
    Private BackBrushHigh As System.Drawing.Brush
    Private ForeBrushHigh As System.Drawing.Brush
    Private BackBrushProblem As System.Drawing.Brush
    Private BackBrushWarn As System.Drawing.Brush
    Private BackBrushZ As System.Drawing.Brush

    ''' <summary>
    ''' The field name sent with every raised event. It is set by the code that builds the column.
    ''' </summary>
    Public ImeId As String = ""
    Public DaliSuma As String = "N"
    Public VoZbirnaKolona As String = ""
    Public Kod As String = ""
    Public FormulaTek As String = ""
    Public FormulaNaPocSost As String = ""
    Public RTotal As String = ""
    Public OrigPoleZaRTotal As String = ""
    Public PocVr As String = ""
    Public FormulaEdit As String = ""
    Public DaliBrojac As String = ""

    Private bPodredlivo As String = ""
    Private bKojTipPodatoci As String = "S"
    Private bKojTipNumeric As String = "B"
    Private bFont As System.Drawing.Font
    Private bFormatStr As String = ""
    Private bTugaSifra As String
    Private bFontGolemina As Integer
    Private bFontIme As String = ""

    ''' <summary>
    ''' Set by Edit to the row entered there. Every event passed on from MojText reports this row.
    ''' </summary>
    Private MojRowNum As Integer
    Private bKolonaVoGridot As Integer
    Private bFLXGElem As FLXGIfc.FLXGElement

    Private Slika As Image
    Private htSlika As Hashtable
    ''' <summary>
    ''' Writes each row's picture as a JPEG only once: htSlika remembers which 1-based keys were
    ''' already saved, so later calls for the same row do nothing. For example, wRowNum0 = 4 gives
    ''' key 5 and a file named Slika5.jpg. The parameter, not the Slika field, is saved, and it must
    ''' hold a Bitmap for the cast to succeed.
    ''' </summary>
    Public Sub ZacuvajSlikaNaDisk(ByRef Slika As Image, ByVal wRowNum0 As Integer)
        Dim wKey As Integer
        Dim wValue As Object
        If htSlika Is Nothing Then
            htSlika = New Hashtable
        End If
        wKey = wRowNum0 + 1
        wValue = htSlika(wKey)
        If wValue Is Nothing Then
            htSlika(wKey) = wKey
            Dim wImeFajl As String = "c:\ib\SlikiTemp\Slika" & wKey.ToString
            Dim image As System.Drawing.Bitmap = CType(Slika, System.Drawing.Bitmap)
            image.Save(wImeFajl & ".jpg", System.Drawing.Imaging.ImageFormat.Jpeg)
        End If
    End Sub

#Region "Paint Slika"
    ''' <summary>
    ''' Disposes the previously decoded picture before decoding the new one, so the column holds
    ''' only the last picture it painted. It fills the background and then stretches the picture
    ''' over the whole cell. It always returns True, so Paint returns right after it.
    ''' </summary>
    Private Function PecSlika(ByVal g As System.Drawing.Graphics, ByVal Bounds As System.Drawing.Rectangle, ByVal ByteArrZaSlika() As Byte, ByVal BackBrush As System.Drawing.Brush, ByVal ForeBrush As System.Drawing.Brush, ByVal AlignToRight As Boolean, ByVal RowNum As Integer) As Boolean
        If Slika IsNot Nothing Then
            Slika.Dispose()
        End If
        Slika = ByteArrayToImage(ByteArrZaSlika)
        Dim wLoc As System.Drawing.Point = Bounds.Location
        Dim wSize As New Size(Bounds.Width, Bounds.Height)
        Dim wRectSlika As System.Drawing.Rectangle = New System.Drawing.Rectangle(wLoc, wSize)
        g.FillRectangle(BackBrush, Bounds)
        g.DrawImage(Slika, wRectSlika)
        Return True
    End Function

    ''' <summary>
    ''' Encodes the image as BMP into a memory stream and returns that stream's bytes.
    ''' </summary>
    Public Shared Function ImageToByteArray(ByVal Input As Image) As Byte()
        Dim ms As New System.IO.MemoryStream
        Input.Save(ms, Drawing.Imaging.ImageFormat.Bmp)
        Return ms.ToArray()
    End Function
    ''' <summary>
    ''' The stream is left open on purpose: GDI+ needs the source stream of an Image from FromStream
    ''' to stay open for as long as the image is in use.
    ''' </summary>
    Public Shared Function ByteArrayToImage(ByVal Input() As Byte) As System.Drawing.Image
        Dim ms As New System.IO.MemoryStream(Input)
        Return System.Drawing.Image.FromStream(ms)
    End Function
    ''' <summary>
    ''' Returns Nothing for DBNull, for Nothing, and for any value that is not a byte array, because
    ''' the cast failure is swallowed. Paint then falls back to drawing a blank cell.
    ''' </summary>
    Public Shared Function GetSlika(ByVal Value As Object) As Byte()
        If Value Is DBNull.Value Then
            Return Nothing
        End If
        If Value Is Nothing Then
            Return Nothing
        End If
        Try
            Return CType(Value, Byte())
        Catch ex As Exception
            'ne pravi nisto
        End Try
        Return Nothing
    End Function

#End Region

#Region "Events & Handlers"
    Public Event EvePoleVrednost(ByVal KojRed As Integer, ByVal ImePole As String, ByVal EveVrednost As String)
    Public Event StegnaNesto(ByVal KojRed As Integer, ByVal ImePole As String, ByVal KojaTipka As String)
    ''' <summary>
    ''' Raised by Commit after a successful write, with the box's text as the value.
    ''' </summary>
    Public Event NapustivPole(ByVal KojRed As Integer, ByVal ImePole As String, ByVal VrednostNaPoleto As String)

#End Region

#Region "Overridden Methods"

    ''' <summary>
    ''' Gi kriva promenite vo Cell.
    ''' </summary>
    ''' <param name="RowNum">Broj na Red</param>
    ''' <remarks></remarks>
    Protected Overrides Sub Abort(ByVal RowNum As Integer)
        ' RollBack must come before EndEdit, because it restores the text only while InEdit is
        ' still True, and EndEdit clears that flag.
        RollBack()
        HideMojTextBox()
        EndEdit()
    End Sub

    ''' <summary>
    ''' Go upisuva poleto vo Cell
    ''' </summary>
    ''' <param name="DataSource">Row Manager</param>
    ''' <param name="RowNum">Vo koj Red e</param>
    ''' <returns>false ako ima greska pri upis</returns>
    ''' <remarks></remarks>
    Protected Overrides Function Commit(ByVal DataSource As System.Windows.Forms.CurrencyManager, ByVal RowNum As Integer) As Boolean

        ' The box is hidden first, so it disappears even on the early return. Edit sets Gnasen to
        ' False on entry, so a value is written only after the text box has set Gnasen again
        ' during editing.
        HideMojTextBox()

        If Not InEdit OrElse Not MojText.Gnasen Then
            Return True
        End If

        Dim Comitted As Boolean = False
        Try

            Dim NewValue As Object = MojText.Text
            ' A blank numeric entry is stored as "0", not as an empty string. This matches Edit,
            ' which shows a zero as blank for numeric kind "B".
            If Me.KojTipPodatoci = "N" Then
                If Konv.ObjVoStr(NewValue).Trim = "" Then
                    NewValue = "0"
                End If
            End If
            MyBase.SetColumnValueAtRow(DataSource, RowNum, NewValue)
            Comitted = True
        Catch ex As Exception
            ' On failure the text is restored and False is returned without calling EndEdit, so
            ' InEdit stays set.
            RollBack()
            Return False
        End Try

        EndEdit()
        ' Raised only after the value is stored and editing has ended.
        RaiseEvent NapustivPole(RowNum, ImeId, MojText.Text)
        Return True

    End Function

    'handles lost focus (i.e. when scrolled out of view)
    Protected Overrides Sub ConcedeFocus()
        MojText.Visible = False
    End Sub

    'invoked when we enter edit mode upon click or keypress
    Protected Overrides Sub Edit(ByVal Source As System.Windows.Forms.CurrencyManager, ByVal Rownum As Integer, ByVal Bounds As System.Drawing.Rectangle, ByVal [ReadOnly] As Boolean, ByVal InstantText As String, ByVal CellIsVisible As Boolean)

        Application.DoEvents()
        ' The messages let through above may have closed the grid's window (Escape's release).
        If MojText.IsDisposed Then Return

        ' Edit returns without showing the box when navigation is off, or when the grid's current
        ' row or column is not the cell being asked for. So only the grid's current cell in this
        ' column is ever edited.
        If Not GridCel.DozvoliNavigacija Then
            Return
        End If

        Dim xGrid As DataGrid = MyBase.DataGridTableStyle.DataGrid
        If xGrid.CurrentRowIndex <> Rownum Then
            Return
        End If
        If xGrid.CurrentCell.ColumnNumber <> Me.KolonaVoGridot Then
            Return
        End If

        ' Marks both the previously edited row and this row as unstable, so PaintText repaints
        ' them instead of skipping them as already drawn.
        If GridCel.BeseRowNum >= 0 Then
            GridCel.StabilniRedovi(GridCel.BeseRowNum) = NasDataGrid.GridStabilnosti.Nestabilen
        End If
        GridCel.StabilniRedovi(Rownum) = NasDataGrid.GridStabilnosti.Nestabilen

        MojText.Text = String.Empty

        'da go pratam indeksot nagore do buttons click events - Abort, Commit, UpdateUI
        MojRowNum = Rownum
        ' Editing the row whose index equals GridCel.Redici first adds an empty row through
        ' DodajPrazenRed. Right and Left arrows then move the current cell off and back onto it.
        If MojRowNum = GridCel.Redici Then
            GridCel.DodajPrazenRed()
            SendKeys.SendWait("{Right}")
            SendKeys.SendWait("{Left}")
        End If

        Dim OrigBounds As System.Drawing.Rectangle = Bounds

        ' Insets the box by xMargin on the left and right and by yMargin at the top. For example,
        ' a 100-pixel-wide cell gives a box at x + 2 that is 96 pixels wide.
        If CellIsVisible Then
            If Me.KojTipPodatoci = "N" Then
                Bounds.Offset(xMargin, yMargin)
            Else
                Bounds.Offset(xMargin, yMargin)
            End If
            Bounds.Width -= xMargin * 2
            Bounds.Height -= yMargin
            MojText.Bounds = Bounds
            MojText.Visible = True
        Else
            MojText.Bounds = OrigBounds
            MojText.Visible = False
        End If

        Dim wTxt1 As String = Me.GetText(MyBase.GetColumnValueAtRow(Source, Rownum)).Trim
        Me.MojText.Text = wTxt1
        ' Numeric text is parsed to a decimal. For kind "B", zero is shown empty; otherwise the
        ' value is formatted with "0.00" (no group separators) or with FormatStr. For example,
        ' 1234.5 edits as "1234.50" but paints as "1,234.50".
        If Me.KojTipPodatoci = "N" Then
            Dim wDecVr As Decimal = Konv.TxtVoDec(Me.MojText.Text)
            If Me.KojTipNumeric = "B" AndAlso wDecVr = CDec(0) Then
                Me.MojText.Text = ""
            Else
                If Me.FormatStr = "" Then
                    Me.MojText.Text = wDecVr.ToString("0.00")
                Else
                    Me.MojText.Text = wDecVr.ToString(Me.FormatStr)
                End If
            End If
        End If

        ' For date columns, the " 00:00" suffix and everything after it is cut off, so a value at
        ' midnight shows only its date part.
        If Me.KojTipPodatoci = "D" Then
            Dim i As Integer = Me.MojText.Text.IndexOf(" 00:00")
            If i >= 0 Then
                Me.MojText.Text = Me.MojText.Text.Substring(0, i)
            End If
        End If
        ' OldVal is captured after formatting but before any typed character is inserted, so
        ' RollBack restores the formatted value from the start of the edit.
        OldVal = MojText.Text

        ' The key that started the edit is inserted at the caret in place of any selection.
        If InstantText IsNot Nothing Then
            Me.MojText.SelectedText = InstantText.Trim
        End If


        Me.MojText.RightToLeft = MyBase.DataGridTableStyle.DataGrid.RightToLeft
        If Me.KojTipPodatoci = "N" Then
            Me.MojText.TextAlign = HorizontalAlignment.Right
        Else
            Me.MojText.TextAlign = HorizontalAlignment.Left
        End If

        MojText.Focus()

        ' An edit started on an editable column without a typed key selects all the text for
        ' overwriting. Otherwise the caret goes to the end, so a typed first character is kept.
        If InstantText Is Nothing AndAlso Me.bDaliEditabilno Then
            MojText.SelectAll()
        Else
            Dim wDolzina As Integer = MojText.Text.Length
            MojText.Select(wDolzina, 0)
        End If

        If MojText.Visible Then
            MojText.Font = FontTek
        End If

        ' InEdit is set only for editable columns, and Commit and RollBack act only while it is
        ' set.
        If bDaliEditabilno Then
            InEdit = True
            MojText.Gnasen = False
        Else
            InEdit = False
        End If


        ' Remembered so the next Edit can mark this row unstable again. Invalidate then makes the
        ' grid repaint both rows.
        GridCel.BeseRowNum = Rownum
        GridCel.Invalidate()

    End Sub
    Protected Overrides Function GetMinimumHeight() As Integer
        Return MojText.PreferredHeight + yMargin
    End Function
    ''' <summary>
    ''' Counts CRLF line breaks, searching from one past the previous match (starting at index 1),
    ''' and adds one. For example, "a" + CRLF + "b" gives 2 lines, so the height is 2 * FontHeight +
    ''' yMargin.
    ''' </summary>
    Protected Overrides Function GetPreferredHeight(ByVal g As Graphics, ByVal Value As Object) As Integer
        Dim i As Integer = 0
        Dim LineCount As Integer = 0

        Dim wText As String = GetText(Value)
        While i <> -1
            i = wText.IndexOf(vbCrLf, i + 1)
            LineCount += 1
        End While
        Return LineCount * FontHeight + yMargin
    End Function
    ''' <summary>
    ''' Measures with the grid's font, not FontTek. The width adds both horizontal margins plus 1
    ''' pixel when grid lines are solid.
    ''' </summary>
    Protected Overrides Function GetPreferredSize(ByVal g As Graphics, ByVal Value As Object) As Size
        Dim sz As System.Drawing.Size
        sz = System.Drawing.Size.Ceiling(g.MeasureString(GetText(Value), MyBase.DataGridTableStyle.DataGrid.Font))
        sz.Width += xMargin * 2 + Me.DataGridTableGridLineWidth
        sz.Height += yMargin
        Return sz
    End Function
    Protected Overloads Overrides Sub Paint(ByVal g As Graphics, ByVal Bounds As System.Drawing.Rectangle, ByVal Source As CurrencyManager, ByVal RowNum As Integer)
        Paint(g, Bounds, Source, RowNum, False)
    End Sub

    ''' <summary>
    ''' A picture column sets FabrickaPaintLogikaOdGrid, which makes PaintText treat every row as
    ''' unstable. If the bytes decode and draw, painting stops here; otherwise a single space is
    ''' painted so the background is still filled.
    ''' </summary>
    Protected Overloads Overrides Sub Paint(ByVal g As Graphics, ByVal Bounds As System.Drawing.Rectangle, ByVal Source As CurrencyManager, ByVal RowNum As Integer, ByVal AlignToRight As Boolean)
        ' Put the text in the cell.
        Dim sMesto As String
        If Me.KojTipPodatoci = "P" Then
            GridCel.FabrickaPaintLogikaOdGrid = True
            Dim wArrByteZaSlika() As Byte = GetSlika(MyBase.GetColumnValueAtRow(Source, RowNum))
            If Not wArrByteZaSlika Is Nothing Then
                If PecSlika(g, Bounds, wArrByteZaSlika, BackBrush, ForeBrush, AlignToRight, RowNum) Then
                    Exit Sub
                End If
            End If
            sMesto = " "
        Else
            sMesto = Me.GetText(MyBase.GetColumnValueAtRow(Source, RowNum))
        End If

        PaintText(g, Bounds, sMesto, AlignToRight, RowNum)
    End Sub

    ' The grid paints each cell through this overload. .NET's base hands it to Paint above; Mono's
    ' draws nothing, so it is handed on here as .NET does.
    Protected Overloads Overrides Sub Paint(ByVal g As Graphics, ByVal Bounds As System.Drawing.Rectangle, ByVal Source As CurrencyManager, ByVal RowNum As Integer, ByVal BackBrush As System.Drawing.Brush, ByVal ForeBrush As System.Drawing.Brush, ByVal AlignToRight As Boolean)
        ' The brushes passed in are not used. PaintText applies this column's own brushes instead.
        Paint(g, Bounds, Source, RowNum, AlignToRight)
    End Sub

    'editing startup
    Dim OldVal As String = String.Empty
    ''' <summary>
    ''' True only between an Edit on an editable column and the following Commit or Abort.
    ''' </summary>
    Dim InEdit As Boolean = False

    'used to roll back the old value after doing an ESC
    Private Sub RollBack()
        ' Puts back the text saved in Edit, but only while an edit is in progress.
        If InEdit Then
            MojText.Text = OldVal
        End If
    End Sub

#End Region

#Region "Util Methods"
    ''' <summary>
    ''' Ends the edit and repaints the column so the cell shows its value without the box.
    ''' </summary>
    Private Sub EndEdit()
        InEdit = False
        Invalidate()
    End Sub

    Private Sub HideMojTextBox()
        ' Move the focus away from the text box before hiding it.
        If MojText.Focused Then
            MyBase.DataGridTableStyle.DataGrid.Focus()
        End If
        Me.MojText.Visible = False
    End Sub

    ''' <summary>
    ''' DBNull shows as the column's NullText, and Nothing shows as an empty string.
    ''' </summary>
    Private Function GetText(ByVal Value As Object) As String
        If Value Is DBNull.Value Then
            Return Me.NullText
        End If
        If Value Is Nothing Then
            Return String.Empty
        End If
        Return Value.ToString()
    End Function

#End Region

    ''' <summary>
    ''' Paints with the column's own normal background and text brushes.
    ''' </summary>
    Private Overloads Sub PaintText(ByVal g As Graphics, ByVal Bounds As System.Drawing.Rectangle, ByVal Text As String, ByVal AlignToRight As Boolean, ByVal RowNum As Integer)
        PaintText(g, Bounds, Text, Me.BackBrush, Me.ForeBrush, AlignToRight, RowNum)
    End Sub

    Private Overloads Sub PaintText(ByVal g As Graphics, ByVal TextBounds As System.Drawing.Rectangle, ByVal Text As String, ByVal BackBrush As System.Drawing.Brush, ByVal ForeBrush As System.Drawing.Brush, ByVal AlignToRight As Boolean, ByVal RowNum As Integer)
        ' A row is skipped when it is stable, is neither the highlighted row nor the previously
        ' highlighted row, and no forced paint is pending. FabrickaPaintLogikaOdGrid overrides
        ' stability so that every row paints.
        Dim wStabilen As NasDataGrid.GridStabilnosti = GridCel.StabilniRedovi(RowNum)

        If GridCel.FabrickaPaintLogikaOdGrid Then
            wStabilen = NasDataGrid.GridStabilnosti.Nestabilen
        End If

        If wStabilen = NasDataGrid.GridStabilnosti.Stabilen AndAlso RowNum <> GridCel.NaglasenRed _
        AndAlso RowNum <> GridCel.DrugNaglasenRed AndAlso Not GridCel.ForsPaint Then
            Exit Sub
        End If
        If GridCel.DozvoliNavigacija = False Then
            Exit Sub
        End If

        Dim ZadnaVidlivaCelJaSO As Integer
        With GridCel
            ' Index of the last visible column. For example, a first visible column of 3 with 5
            ' visible columns gives 7. An unstable row becomes stable once this column has painted
            ' it, so later paint passes skip the row until something marks it unstable again.
            ZadnaVidlivaCelJaSO = .FirstVisibleColumn + .VisibleColumnCount - 1
        End With
        If wStabilen = NasDataGrid.GridStabilnosti.Nestabilen AndAlso Me.KolonaVoGridot = ZadnaVidlivaCelJaSO Then
            GridCel.StabilniRedovi(RowNum) = NasDataGrid.GridStabilnosti.Stabilen
        End If

        Dim BackBounds As Rectangle = TextBounds
        Dim PaintBounds As RectangleF = BackBounds
        Dim DrawFormat As StringFormat = New StringFormat()
        Dim wCurRowIndex As Integer = DataGridTableStyle.DataGrid.CurrentRowIndex

        If (AlignToRight) Then
            DrawFormat.FormatFlags = StringFormatFlags.DirectionRightToLeft
        End If

        Select Case (Alignment)
            Case HorizontalAlignment.Left
                DrawFormat.Alignment = StringAlignment.Near
            Case HorizontalAlignment.Right
                DrawFormat.Alignment = StringAlignment.Far
            Case HorizontalAlignment.Center
                DrawFormat.Alignment = StringAlignment.Center
        End Select
        DrawFormat.FormatFlags = DrawFormat.FormatFlags Or StringFormatFlags.NoWrap
        ' The current row gets the yellow highlight in every column, whatever its problem code.
        If RowNum = wCurRowIndex Then
            g.FillRectangle(BackBrushHigh, BackBounds)  'Brushes.Yellow
            ' When the current row first paints, the previous NaglasenRed
            ' moves into DrugNaglasenRed. Both rows then stay exempt from the skip above, so the
            ' old row can repaint over its yellow.
            If GridCel.NaglasenRed <> RowNum Then
                Dim DN As Integer = GridCel.NaglasenRed
                GridCel.DrugNaglasenRed = DN

                GridCel.NaglasenRed = RowNum
            End If
        Else
            ' With tinting on, a problem code longer than one character is treated as a colour
            ' name. If it maps to a colour other than White, a temporary brush fills the cell and
            ' the single-letter checks are skipped. For example, "LBLUE" paints LightBlue, while
            ' an unknown "XX" maps to White and falls through to the normal background.
            If Me.bxProblem = "D" AndAlso GridCel.KakovProbl(RowNum).Length > 1 Then
                If Not DajBackColor(GridCel.KakovProbl(RowNum)).Equals(Color.White) Then
                    Using wProblBrush As New SolidBrush(DajBackColor(GridCel.KakovProbl(RowNum)))
                        g.FillRectangle(wProblBrush, BackBounds)
                    End Using
                    GoTo Nasoka
                End If
            End If
            ' Single-letter codes D, W and Z use the salmon, cyan and light-green brushes,
            ' matching MapProblemColorExcel.
            If Me.bxProblem = "D" AndAlso GridCel.KakovProbl(RowNum) = "D" Then
                g.FillRectangle(BackBrushProblem, BackBounds)
            ElseIf Me.bxProblem = "D" AndAlso GridCel.KakovProbl(RowNum) = "W" Then
                g.FillRectangle(BackBrushWarn, BackBounds)
            ElseIf Me.bxProblem = "D" AndAlso GridCel.KakovProbl(RowNum) = "Z" Then
                g.FillRectangle(BackBrushZ, BackBounds)
            Else
                g.FillRectangle(BackBrush, BackBounds)
            End If
        End If
Nasoka:

        ' PaintBounds was copied before this shift, so the text rectangle is not moved by it.
        BackBounds.Offset(0, yMargin)
        BackBounds.Height -= yMargin

        ' Painted numbers use group separators. For example, 1234.5 shows as "1,234.50" and 0.5 as
        ' "0.50". Kind "B" again hides zero.
        If Me.KojTipPodatoci = "N" Then
            Dim wVrDec As Decimal = Konv.TxtVoDec(Text)
            If Me.KojTipNumeric = "B" AndAlso wVrDec = CDec(0) Then
                Text = ""
            Else
                If Me.FormatStr = "" Then
                    Text = wVrDec.ToString("###,##0.00")
                Else
                    Text = wVrDec.ToString(Me.FormatStr)
                End If
            End If
        End If
        ' The current row draws with the highlight text brush and records itself as NaglasenRed.
        If RowNum = wCurRowIndex Then
            g.DrawString(Text, Me.FontTek, ForeBrushHigh, PaintBounds, DrawFormat)  'Brushes.Black
            GridCel.NaglasenRed = RowNum
        Else
            g.DrawString(Text, Me.FontTek, ForeBrush, PaintBounds, DrawFormat)
        End If

        DrawFormat.Dispose()

    End Sub
    ''' <summary>
    ''' Adds one pixel of width when the table style draws solid grid lines.
    ''' </summary>
    Private ReadOnly Property DataGridTableGridLineWidth() As Integer
        Get
            If (MyBase.DataGridTableStyle.GridLineStyle = DataGridLineStyle.Solid) Then
                Return 1
            End If
            Return 0
        End Get
    End Property

#Region "Colateral Changes"

    Public Property KolonaVoGridot() As Integer
        Get
            Return bKolonaVoGridot
        End Get
        Set(ByVal Value As Integer)
            bKolonaVoGridot = Value
        End Set
    End Property
    Public Property KojTipPodatoci() As String
        Get
            Return bKojTipPodatoci
        End Get
        Set(ByVal Value As String)
            bKojTipPodatoci = Value
        End Set
    End Property
    Public Property KojTipNumeric() As String
        Get
            Return bKojTipNumeric
        End Get
        Set(ByVal Value As String)
            bKojTipNumeric = Value
        End Set
    End Property
    Public Property FontGolemina() As Integer
        Get
            Return bFontGolemina
        End Get
        Set(ByVal Value As Integer)
            bFontGolemina = Value
        End Set
    End Property

#Region "Format & Podredlivost"

    Public Property FormatStr() As String
        Get
            Return bFormatStr
        End Get
        Set(ByVal Value As String)
            bFormatStr = Value
        End Set
    End Property
    Public Property Podredlivo() As String
        Get
            Return bPodredlivo
        End Get
        Set(ByVal Value As String)
            bPodredlivo = Value
        End Set
    End Property

    Public Property FontIme() As String
        Get
            Return bFontIme
        End Get
        Set(ByVal Value As String)
            bFontIme = Value
        End Set
    End Property

    ''' <summary>
    ''' Must be set before the column paints or edits, because DrawString throws when given a null
    ''' font.
    ''' </summary>
    Public Property FontTek() As Font
        Get
            Return bFont
        End Get
        Set(ByVal Value As Font)
            bFont = Value
        End Set
    End Property
    ''' <summary>
    ''' Keeps the current point size and changes only the family, so FontTek must already hold a
    ''' font.
    ''' </summary>
    Public WriteOnly Property FontTekIme() As String
        Set(ByVal Value As String)
            Dim wStr As String = Value
            bFont = New Font(wStr, bFont.SizeInPoints)
        End Set
    End Property

    Public ReadOnly Property Editabilno() As Boolean
        Get
            Return bDaliEditabilno
        End Get
    End Property

    ReadOnly Property BojaStr() As String
        Get
            Return bBojaStr
        End Get
    End Property

    ReadOnly Property xProblem() As String
        Get
            Return bxProblem
        End Get
    End Property

    Public Property FLXGElem() As FLXGIfc.FLXGElement
        Get
            Return bFLXGElem
        End Get
        Set(ByVal Value As FLXGIfc.FLXGElement)
            bFLXGElem = Value
        End Set
    End Property

    Private WithEvents GridCel As NasDataGrid

#End Region

#End Region

#Region "Custom Events Area"
    ''' <summary>
    ''' Reports this column's grid index whenever the user or code resizes it.
    ''' </summary>
    Private Sub DataGridMojColumnStyle_WidthChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.WidthChanged
        RaiseEvent ResizeKolona(Me.bKolonaVoGridot)
    End Sub

    Public Event BaraInsert(ByVal KojRed As Integer)
    Public Event BaraBrisenje(ByVal KojRed As Integer)
    Public Event IzbraNesto(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String)
    Public Event ResizeKolona(ByVal KojaKolona As Integer)
    Public Event IzbraFunk(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String, ByVal MojKey As Keys, ByVal EveVrednost As String)

#End Region

    ''' <summary>
    ''' Moves the text box onto the new grid's controls, removing it from any other parent first, so
    ''' it never sits on two grids at once.
    ''' </summary>
    Protected Overrides Sub SetDataGridInColumn(ByVal Value As System.Windows.Forms.DataGrid)
        MyBase.SetDataGridInColumn(Value)
        If MojText.Parent IsNot Value AndAlso MojText.Parent IsNot Nothing Then
            MojText.Parent.Controls.Remove(MojText)
        End If
        If Value IsNot Nothing Then
            Value.Controls.Add(MojText)
        End If
    End Sub

    ''' <summary>
    ''' Shows the raw cell text without numeric formatting. Text typed to start the edit replaces it
    ''' completely.
    ''' </summary>
    Protected Overrides Sub UpdateUI(ByVal Source As System.Windows.Forms.CurrencyManager, ByVal RowNum As Integer, ByVal InstantText As String)
        MojText.Text = Me.GetText(MyBase.GetColumnValueAtRow(Source, RowNum))

        If Not (InstantText Is Nothing) Then
            MojText.Text = InstantText
        End If
    End Sub

    ''' <summary>
    ''' Horizontal and vertical insets used for the edit box, the text painting and the size
    ''' calculations.
    ''' </summary>
    Private xMargin As Integer = 2
    Private yMargin As Integer = 0
    Private arHeights As ArrayList

End Class
