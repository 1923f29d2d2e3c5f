''' <summary>
''' Shows a report's rows in a grid form, lets the user jump to a row by typing and hands the chosen
''' row to overridable methods. A constructor stores the procedure name and titles. PostTekRep then
''' loads dsTek, either by running a SqlCommand or by taking a supplied DataSet. Startuvaj must
''' follow: GridSredi reads the column layout through DataGridIfc.NajdiGridParam, may pivot the data
''' into a cross-tab, and IzvrsiPresmetki adds running totals, counters, group subtotals and a grand
''' total. GridSredi then binds whichever derived table applies. Printable keys grow a search prefix
''' that moves the current row, and Enter or a column event passes a row on before the form closes.
''' </summary>
Public Class IzvPreglOpstPick

    ''' <summary>
    ''' Table the layout and totals work on. GridSredi reassigns it to the cross-tab, and
    ''' IzvrsiPresmetki, which takes it ByRef, may replace it with the sorted or subtotal-only copy.
    ''' </summary>
    Protected WithEvents gTabelata As DataTable
    ''' <summary>
    ''' One-shot timer created by Startuvaj. Its first tick sets bStabiliziran, and only after that
    ''' can resize refreshes run.
    ''' </summary>
    Private WithEvents bTimer As System.Windows.Forms.Timer
    ''' <summary>
    ''' Debounce for grid resizes. dgIzv_Resize enables it, and the tick refreshes once, 50 ms after
    ''' the last resize.
    ''' </summary>
    Private WithEvents bTimerResize As System.Windows.Forms.Timer

    ''' <summary>
    ''' Callback set only by the DataSet overload of PostTekRep.
    ''' </summary>
    Private bKalBackNaSekoePole As KalBackNaSekoePole
    Private bKalBackCistoSprovediFunk As KalBackCistoSprovediFunk
    Private bKalBackNaSekoePress As KalBackCistoSprovediNesto

    ''' <summary>
    ''' Created again on every GridSredi call. CrTabRazvij uses the same instance afterwards, so the
    ''' cross-tab must be built after NajdiGridParam in the same call.
    ''' </summary>
    Private bDataGridIfc As DataGridIfc

    Public sKomentar As String
    Public sAvtor As String
    ''' <summary>
    ''' Names both the stored procedure and the table inside dsTek that GridSredi reads. When it is
    ''' empty, the SQL overload of PostTekRep fills nothing.
    ''' </summary>
    Protected sImeStProc As String
    ''' <summary>
    ''' True by default, so TojNestoIzbra closes the form after a choice. The write-only property
    ''' ZatvGridKogaIzbraNesto changes it.
    ''' </summary>
    Private bZatvGridKogaIzbraNesto As Boolean = True

    ''' <summary>
    ''' This field and the parameter fields below it are filled ByRef by NajdiGridParam during
    ''' GridSredi.
    ''' </summary>
    Private macTekstPosle() As String
    Private bSlikiParam As DataGridIfc.SlikiParametri
    ''' <summary>
    ''' Adapter whose SelectCommand is set to the caller's command in PostTekRep.
    ''' </summary>
    Protected iAdapt As New SqlClient.SqlDataAdapter
    Public dsTek As New DataSet
    ''' <summary>
    ''' Assigned from dsTek by reference, so both names point at the same DataSet and not at a copy.
    ''' </summary>
    Public dsTekOrig As DataSet
    ''' <summary>
    ''' Set at the end of GridSredi to the table the grid finally shows.
    ''' </summary>
    Private TabelaZaLW As New DataTable
    Private NslRepLW As String
    Private ZgolFontTocki As Integer = 0
    Private bExcelParam As OfficeExcel.ExcelGenerator.ExcelParamStru
    Private bXMLParam As FormatIzv.XMLParamStru

    Private bSpecKolonaCR As DataGridIfc.SpecKolonaCTAB
    Private bSpecKolonaImeCR As String

    Private bacOpcKoloni() As String = Nothing
    Private bacNevidliviKoloni() As String = Nothing

    ''' <summary>
    ''' Stays False until bTimer's first tick. bTimerResize_Tick ignores resizes while it is False.
    ''' </summary>
    Private bStabiliziran As Boolean = False
    Private TekTabela As DataTable
    ''' <summary>
    ''' Sort expression remembered from the last GridSredi. An empty value means the rows were not
    ''' reordered.
    ''' </summary>
    Private bPodrediPo As String

    Public OdbranaVrednost As String = ""

    Public Delegate Sub DraftPecati(ByVal VoIzv As IzvPreglOpst, ByVal dsTekoven As DataSet)
    ''' <summary>
    ''' Invoked by Startuvaj on the procedure's table before any layout or totals, so rows it
    ''' removes or changes are left out of every sum.
    ''' </summary>
    Public Delegate Sub FilterTabela(ByVal Tabela As DataTable)
    ''' <summary>
    ''' Signatures of the callbacks for a field's function key, a character typed in a field and a
    ''' field's value.
    ''' </summary>
    Public Delegate Sub KalBackCistoSprovediFunk(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String, ByVal MojKey As Keys, ByVal VrednostNaPole As String, ByVal EveRedica As DataRow)
    Public Delegate Sub KalBackCistoSprovediNesto(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String, ByVal MojChar As String, ByVal EveRedica As DataRow)
    Public Delegate Sub KalBackNaSekoePole(ByVal DataRedica As DataRow, ByVal ImePole As String, ByVal VrednostNaPole As String)

    ''' <summary>
    ''' Only builds the designer controls. NacrtajEkran is not called, so size, position and the
    ''' title label are left unset.
    ''' </summary>
    Public Sub New()

        InitializeComponent()

    End Sub

    Public Sub New(ByVal ImeNaStoredProc As String, ByVal ReportNaslov As String, ByVal Komentar As String, ByVal Avtor As String, ByVal Sirina As Integer, ByVal Visina As Integer)
        CistoNov(ImeNaStoredProc, ReportNaslov, Komentar, Avtor, Sirina, Visina)
    End Sub
    ''' <summary>
    ''' Same as the six-argument constructor with a 600 by 400 window.
    ''' </summary>
    Public Sub New(ByVal ImeNaStoredProc As String, ByVal ReportNaslov As String, ByVal Komentar As String, ByVal Avtor As String)
        CistoNov(ImeNaStoredProc, ReportNaslov, Komentar, Avtor, 600, 400)
    End Sub
    ''' <summary>
    ''' The fields are stored before NacrtajEkran runs, because NacrtajEkran reads sKomentar for the
    ''' title label.
    ''' </summary>
    Private Sub CistoNov(ByVal ImeNaStoredProc As String, ByVal ReportNaslov As String, ByVal Komentar As String, ByVal Avtor As String, ByVal wSirina As Integer, ByVal wVisina As Integer)

        sImeStProc = ImeNaStoredProc
        Me.NslRepLW = ReportNaslov
        sKomentar = Komentar
        sAvtor = Avtor

        InitializeComponent()
        NacrtajEkran(wSirina, wVisina)

    End Sub

    ''' <summary>
    ''' Lays out the form at the screen origin, places the grid below a 60-pixel header strip and
    ''' adds the title label only when there is a comment to show.
    ''' </summary>
    Private Sub NacrtajEkran(ByVal wSirina As Integer, ByVal wVisina As Integer)
        Dim Vis As Integer
        Dim Dolz As Integer
        Dim LBtn As Integer
        Dim HBtn As Integer
        Dim y3 As Integer


        Location = New System.Drawing.Point(0, 0)
        Size = New System.Drawing.Size(wSirina, wVisina)
        ' A Manual start position makes Windows keep the (0,0) location set above instead of
        ' placing the form itself.
        Me.StartPosition = FormStartPosition.Manual

        y3 = 60

        dgIzv.Location = New System.Drawing.Point(0, y3)
        dgIzv.FabrickaPaintLogikaOdGrid = True
        ' The grid is 10 pixels narrower and loses the header strip plus 40 pixels of height; a
        ' 600 by 400 form gives a 590 by 300 grid.
        dgIzv.Size = New System.Drawing.Size(wSirina - 10, wVisina - y3 - 40)

        LBtn = 50
        HBtn = 25

        Vis = Width - LBtn * 7
        Dolz = Vis

        lblNaslovGrid1.Location = New System.Drawing.Point(10, 2)
        lblNaslovGrid1.AutoSize = True


        lblNaslovGrid1.Text = sKomentar
        lblNaslovGrid1.Font = New Font(fontTek, 12, FontStyle.Bold)
        ' When the comment is blank the label is never added to Controls, so no empty bold strip
        ' shows above the grid.
        If Konv.ObjVoStr(lblNaslovGrid1.Text).Trim = "" Then
        Else
            Me.Controls.Add(lblNaslovGrid1)
        End If

    End Sub

    ''' <summary>
    ''' Runs the command and fills dsTek under a table named after the procedure, then adds the grid
    ''' and search box and makes the grid read-only. Startuvaj must be called afterwards to build
    ''' the layout.
    ''' </summary>
    Public Sub PostTekRep(ByVal KomandaSql As SqlClient.SqlCommand)

        If sImeStProc = "" Then
        Else
            iAdapt.SelectCommand = KomandaSql
            iAdapt.Fill(dsTek, Me.sImeStProc)
        End If
        dsTekOrig = dsTek

        ' The grid and search box join the form here and not in the constructor, so they appear
        ' only once data has been loaded.
        Me.Controls.AddRange(New Control() {dgIzv, txtSearch})

        dgIzv.ReadOnly = True
        dgIzv.PerformLayout()


        dgIzv.CaptionVisible = False
        ' Focus goes to the grid. KeyPreview, set in Me_Load, still routes keys to the form's
        ' handlers first.
        Me.ActiveControl = dgIzv

    End Sub


    ''' <summary>
    ''' Uses the caller's DataSet as is, with no query. GridSredi looks up the table named by the
    ''' constructor's procedure name, so the set must contain a table with that name.
    ''' </summary>
    Public Sub PostTekRep(ByVal dsSpremen As DataSet, _
                          ByVal wKalBackNaSekoePole As KalBackNaSekoePole, _
                          ByVal wKalBackCistoSprovediPress As KalBackCistoSprovediNesto)
        dsTek = dsSpremen
        dsTekOrig = dsTek


        Me.Controls.AddRange(New Control() {dgIzv, txtSearch})


        dgIzv.ReadOnly = True
        dgIzv.PerformLayout()

        ' Only this overload positions and sizes the search box and gives it the numeric font.
        With txtSearch
            .Location = New Point(5, 20)
            .Size = New Size(300, 25)
            .Font = New Font(fontTekNum, 11, FontStyle.Regular)
        End With
        dgIzv.CaptionVisible = False
        bKalBackNaSekoePole = wKalBackNaSekoePole
        bKalBackNaSekoePress = wKalBackCistoSprovediPress
        Me.ActiveControl = dgIzv


    End Sub

    ''' <summary>
    ''' Every Startuvaj overload ends in the four-argument form, supplying Nothing or an empty
    ''' suffix for what it does not take.
    ''' </summary>
    Public Sub Startuvaj(ByVal FiltTab As FilterTabela)
        Startuvaj(Nothing, "", FiltTab, Nothing)
    End Sub
    Public Sub Startuvaj()

        ' The parameterless form first clears the title text box on oForm when it holds anything.
        If oForm.txtNaslovIzv.Text.Trim <> "" Then
            oForm.txtNaslovIzv.Text = ""
        End If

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
    ''' Builds the grid through GridSredi and then starts the timers. sCrTabela receives the ids of
    ''' the summed columns through GridSredi's ByRef argument.
    ''' </summary>
    Public Sub Startuvaj(ByVal acSpremniVrednosti() As Object, ByVal SufiksXml As String, ByVal FiltTab As FilterTabela, ByVal dsPoinakovOpc As DataSet)
        Dim sCrTabela() As String

        ' The filter runs only when one is given. gTabelata is set here for the delegate and is
        ' set again inside GridSredi.
        If FiltTab Is Nothing Then
        Else
            gTabelata = dsTek.Tables(sImeStProc)
            FiltTab.Invoke(gTabelata)
        End If

        Try
            ' A False result means the layout parameters were not found or could not be read, and
            ' a message key is shown instead of a grid.
            If GridSredi(dsTek, dgIzv, sImeStProc, acSpremniVrednosti, SufiksXml, FiltTab, True, sCrTabela) = False Then
                Msg.Kazi("probaj-preview")
            End If

        Catch ex As ArithmeticException
            Try
                If GridSredi(dsTek, dgIzv, sImeStProc, acSpremniVrednosti, SufiksXml, FiltTab, True, sCrTabela) = False Then
                    Msg.Kazi("probaj-preview")
                End If
            Catch ex2 As Exception
                MsgBox(ex2.Message)
            End Try

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try


        ' The timers are created after the grid is built. Until bTimer ticks 300 ms later, the
        ' resize timer's tick returns without refreshing.
        bTimer = New Timer
        bTimer.Interval = 300
        bTimer.Enabled = True

        bTimerResize = New Timer
        bTimerResize.Interval = 50
        bTimerResize.Enabled = False

    End Sub


    ''' <summary>
    ''' KeyPreview lets the form's KeyPress and KeyUp handlers see keys before the focused grid
    ''' does.
    ''' </summary>
    Private Sub Me_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.KeyPreview = True
    End Sub

    ''' <summary>
    ''' Characters from space through Chr(127) are swallowed and appended to the search text, and
    ''' the grid then jumps to the first row whose search field starts with the whole text. Typing
    ''' "A" and then "B" searches for the prefix "AB".
    ''' </summary>
    Private Sub Me_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If e.KeyChar >= " " And e.KeyChar <= Chr(127) Then


            e.Handled = True
            DodajVoSearch(e.KeyChar)

            ' A non-empty ImeNaPoleZaPrebarPrior takes precedence; otherwise the default field
            ' from ImeNaPoleZaPrebar is searched.
            If ImeNaPoleZaPrebarPrior <> "" Then
                Pronajdi_Vo_Grid(ImeNaPoleZaPrebarPrior, txtSearch.Text)
            Else
                Pronajdi_Vo_Grid(ImeNaPoleZaPrebar, txtSearch.Text)
            End If

        End If

    End Sub


    ''' <summary>
    ''' Escape closes the form, Backspace drops the last search character, Delete drops the first
    ''' one, and Enter chooses the current row and closes.
    ''' </summary>
    Private Sub Me_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Dim sStr As String
        Dim n As Integer
        Dim TekRedica As Integer
        Try

            If e.KeyCode = Keys.Escape Then
                e.Handled = True
                CistIzlez()
            ElseIf e.KeyCode = Keys.Back Then

                e.Handled = True
                sStr = txtSearch.Text
                n = sStr.Length
                If n > 0 Then
                    txtSearch.Text = sStr.Substring(0, n - 1)
                End If
            ElseIf e.KeyCode = Keys.Delete Then
                e.Handled = True
                sStr = txtSearch.Text
                n = sStr.Length
                If n > 0 Then
                    ' Removes the leading character, so "abc" becomes "bc".
                    txtSearch.Text = sStr.Substring(1, n - 1)
                End If

            ElseIf e.KeyCode = Keys.Enter Then
                e.Handled = True
                ' Enter passes the grid's current row index itself. TojNestoIzbra instead passes
                ' the value found in column 0 of the chosen row.
                TekRedica = dgIzv.CurrentRowIndex

                SprovediOdNestoStoIzbra(TekRedica, "")
                Me.Close()

            End If

        Catch ex As Exception
            ' Any failure, including one raised by an overridden SprovediOdNestoStoIzbra, is shown
            ' with the base exception text, and the form stays open.
            MessageBox.Show(ex.GetBaseException.ToString + " " + ex.Message)
        End Try

    End Sub


    Private Sub btnIzlez_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnIzlez.Click
        CistIzlez()

    End Sub
    Private Sub CistIzlez()
        Me.Close()

    End Sub

    ''' <summary>
    ''' Reads the layout for the procedure (plus optional suffix) and may pivot the data into
    ''' "CTab". It wires events and fonts on every column style, runs IzvrsiPresmetki, then binds
    ''' the grid to the right table with a style mapped to it. It returns False when the parameters
    ''' are missing or throw.
    ''' </summary>
    Private Function GridSredi(ByVal dsSega As DataSet, _
                               ByVal dgIzvSega As NasDataGrid, _
                               ByVal sImeProc As String, _
                               ByVal acSpremniVrednosti() As Object, _
                               ByVal SufiksXml As String, _
                               ByVal FiltSredi As FilterTabela, _
                               ByVal Skrati1Grupi As Boolean, _
                               ByRef acIdSumi() As String) As Boolean
        Dim tName As String
        Dim NasRasporedKoloni As New DataGridTableStyle
        Dim GrupiranjePo As String
        Dim ForsPrazenRedPoSubGr As String
        Dim PodatociTekoviCR As String
        Dim CrTabKlucRed As String
        Dim CrTabKlucRedTipov As String
        Dim CrTabKlucKol As String
        Dim CrTabPodatoci As String
        Dim CrTabPodatTipov As String
        Dim CrTabOstPod As String
        Dim CrTabOstPodTipov As String
        Dim PodrediPo As String
        Dim DetalniRediciGrupa As String
        Dim CrTabSumPole As String
        Dim CrTabKlucKolTip As String
        Dim Skrati1Grp As String
        Dim acRekapIzv() As DataGridIfc.RekapIzv
        Dim RedicanaTekstVrednsot As String
        Dim RedrIzm As String
        Dim RedsIzmTipov As String
        Dim FontGridPar As NasDataGrid.FontGrid
        Dim ColOSub As String
        Dim HeadVisina As Integer
        Dim RowOSub As String
        Dim RowOGrupi As String
        Dim FontCCS As String
        Dim CCSLektor As String
        Dim CCSEleveracija As String
        Dim KablZArExc As FLXGIfc.FLXGDefinicija
        Dim CrTabela As DataTable
        Dim CrTabKOlKol As DataGridTableStyle
        Dim dgc As DataGridMojColumnStyle
        Dim FontIme As String
        Dim MNG As NasDataGrid

        Dim NasNac As Int32
        ' Base font size in points, used for the form and for columns that give no size of their
        ' own.
        NasNac = 11

        gTabelata = dsSega.Tables(sImeProc)
        dgIzv.RowHeadersVisible = False
        Me.Font = New Font(fontTek, NasNac)
        Dim FontKol As Font
        Dim MaxProsecnaSirina As Integer
        FontKol = New Font(fontTekNum, NasNac)
        ' The average character width is measured after the form font is set to 11 points, so it
        ' depends on that order.
        MaxProsecnaSirina = NajdiProsSirChar(Me)
        bDataGridIfc = New DataGridIfc
        Try

            ' With a suffix the layout name is the procedure name, an underscore and the suffix;
            ' "proc1" with "v2" looks up "proc1_v2".
            If SufiksXml = "" Then
                tName = sImeProc
            Else
                tName = sImeProc & "_" & SufiksXml
            End If

            If bDataGridIfc.NajdiGridParam(gTabelata, tName, NasRasporedKoloni, MaxProsecnaSirina, dgIzvSega, _
                    GrupiranjePo, ForsPrazenRedPoSubGr, PodatociTekoviCR, _
                    CrTabKlucRed, CrTabKlucRedTipov, CrTabKlucKol, CrTabPodatoci, CrTabPodatTipov, _
                    CrTabOstPod, CrTabOstPodTipov, _
                    PodrediPo, DetalniRediciGrupa, CrTabSumPole, CrTabKlucKolTip, Skrati1Grp, acRekapIzv, _
                    macTekstPosle, ZgolFontTocki, RedicanaTekstVrednsot, bSlikiParam, RedrIzm, RedsIzmTipov, _
                    bacOpcKoloni, bacNevidliviKoloni, bXMLParam, _
                    FontGridPar, ColOSub, HeadVisina, RowOSub, RowOGrupi, _
                    bSpecKolonaCR, FontCCS, CCSLektor, CCSEleveracija, _
                    bExcelParam, KablZArExc, "") = False Then
                Return False
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "GRESKA VO PARAMETRITE NA REPORTOT")
            Msg.Kazi("greska-param-rpt")
            Return False
        End Try


        ' "C" asks for a cross-tab. Its table is named "CTab" and is added to dsTek before it is
        ' filled.
        If PodatociTekoviCR = "C" Then
            CrTabela = New DataTable
            CrTabKOlKol = New DataGridTableStyle
            CrTabela.TableName = "CTab"
            dsTek.Tables.Add(CrTabela)
            If CrTabRazvij(dgIzvSega, gTabelata, CrTabela, NasRasporedKoloni, CrTabKOlKol, _
                           CrTabKlucRed, CrTabKlucRedTipov, _
                           CrTabKlucKol, _
                           CrTabPodatoci, CrTabPodatTipov, _
                           CrTabOstPod, CrTabOstPodTipov, _
                           CrTabSumPole, CrTabKlucKolTip, _
                           MaxProsecnaSirina) = False Then

                ' When the pivot cannot be built, the mode becomes "S" so the binding below falls
                ' back to the procedure's table. The empty "CTab" stays in the DataSet.
                PodatociTekoviCR = "S"
            Else
                gTabelata = CrTabela
                NasRasporedKoloni = CrTabKOlKol
            End If
        End If

        ' Every column style gets the five event handlers. The font name falls back to the text
        ' font for "S" columns and the numeric font for others, and the size falls back to 11 when
        ' FontGolemina is not positive.
        For Each dgc In NasRasporedKoloni.GridColumnStyles

            AddHandler dgc.IzbraNesto, AddressOf Me.TojNestoIzbra
            AddHandler dgc.ResizeKolona, AddressOf Me.TojResizeKolona
            AddHandler dgc.IzbraFunk, AddressOf Me.TojIzbraFunk
            AddHandler dgc.StegnaNesto, AddressOf Me.TojStegnaNesto
            AddHandler dgc.NapustivPole, AddressOf Me.TojNapustivPole

            FontIme = dgc.FontIme
            If FontIme.Trim = "" Then
                If dgc.KojTipPodatoci = "S" Then
                    FontIme = fontTek
                Else
                    FontIme = fontTekNum
                End If
            End If

            If dgc.FontGolemina > 0 Then
                dgc.FontTek = New Font(FontIme, dgc.FontGolemina)

            Else
                dgc.FontTek = New Font(FontIme, NasNac)
            End If
        Next


        ' Tabela is ByRef there, so after this call gTabelata may point at the "Podredena" or
        ' "Grupirana" copy rather than the table used above.
        IzvrsiPresmetki(gTabelata, NasRasporedKoloni, GrupiranjePo, ForsPrazenRedPoSubGr, _
                        acSpremniVrednosti, Skrati1Grp, acIdSumi, _
                        PodrediPo, DetalniRediciGrupa)
        bPodrediPo = PodrediPo

        MNG = dgIzvSega
        MNG.DataSource = dsSega

        ' The header height is overridden only by a positive parameter.
        If HeadVisina > 0 Then
            MNG.ColumnHeaderHeight = HeadVisina
        End If

        ' A subtotal-only table takes priority, then a sorted copy, then the cross-tab, else the
        ' procedure's own table.
        If PodrediPo = "" OrElse (GrupiranjePo <> "" AndAlso DetalniRediciGrupa = "N") Then
            ' "Grupirana" exists only when IzvrsiPresmetki ran with grouping and
            ' DetalniRediciGrupa "N". A sort combined with a cross-tab binds "Podredena", which is
            ' then a sorted copy of "CTab".
            If GrupiranjePo <> "" AndAlso DetalniRediciGrupa = "N" Then
                MNG.DataMember = "Grupirana"
                MNG.InicirajKolkuRediciStabilno(dsSega.Tables(MNG.DataMember).Rows.Count, dsSega.Tables(MNG.DataMember))
                NasRasporedKoloni.MappingName = MNG.DataMember

            ElseIf PodatociTekoviCR = "C" Then
                MNG.DataMember = "CTab"
                MNG.InicirajKolkuRediciStabilno(dsSega.Tables(MNG.DataMember).Rows.Count, dsSega.Tables(MNG.DataMember))
                NasRasporedKoloni.MappingName = MNG.DataMember

            Else
                ' Here the row count is read from the first table in the set, while the member
                ' bound is the procedure's table.
                MNG.InicirajKolkuRediciStabilno(dsSega.Tables(0).Rows.Count, dsSega.Tables(0))
                MNG.DataMember = sImeProc
                NasRasporedKoloni.MappingName = sImeProc
            End If
        Else
            MNG.DataMember = "Podredena"
            MNG.InicirajKolkuRediciStabilno(dsSega.Tables(MNG.DataMember).Rows.Count, dsSega.Tables(MNG.DataMember))
            NasRasporedKoloni.MappingName = MNG.DataMember
        End If


        ' The style's MappingName was set to the same name as DataMember above, which the grid
        ' needs in order to apply it to that table.
        MNG.TableStyles.Add(NasRasporedKoloni)

        Me.TabelaZaLW = dsSega.Tables(MNG.DataMember)
        MNG = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Handler for a column's IzbraNesto event. It blocks grid navigation, shows a centred JaviPor
    ''' while SprovediOdNestoStoIzbra runs, restores navigation, repaints, and closes the form when
    ''' bZatvGridKogaIzbraNesto is set.
    ''' </summary>
    Private Sub TojNestoIzbra(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String)

        dgIzv.DozvoliNavigacija = False
        Dim jvp As New JaviPor(JaviPor.OpasNivo.Pregled, Me, JaviPor.JaviDodOpc.Nisto)

        With jvp
            ' Centres the popup on the form; a 600 by 400 form and a 200 by 100 popup give
            ' (200,150).
            .Location = New System.Drawing.Point(System.Convert.ToInt32(Me.Width / 2) - System.Convert.ToInt32(.Width / 2), System.Convert.ToInt32(Me.Height / 2) - System.Convert.ToInt32(.Height / 2))
        End With
        jvp.Javi()
        Application.DoEvents()

        Dim KoeBrRed As Integer
        ' Column 0 of the clicked row supplies the number passed on. If row 3's first cell holds
        ' 17, SprovediOdNestoStoIzbra receives 17, not 3.
        KoeBrRed = Konv.ObjVoInt(dgIzv.Item(TekRedNulaBaziran, 0))
        SprovediOdNestoStoIzbra(KoeBrRed, ImeNaPoleto)
        jvp.Brisi()
        Application.DoEvents()
        dgIzv.DozvoliNavigacija = True

        Refreshiraj()

        dgIzv.Invalidate()
        Application.DoEvents()

        If bZatvGridKogaIzbraNesto Then
            Me.Close()
        End If


    End Sub
    ''' <summary>
    ''' Default for a form that has no handling of its own: it only shows a message key. Derived
    ''' forms override it to act on the chosen row.
    ''' </summary>
    Protected Overridable Sub SprovediOdNestoStoIzbra(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String)
        Msg.Kazi("nema-nar-izv")

    End Sub

    ''' <summary>
    ''' Handler for a column's function-key event. It wraps CistoSprovediFunk in the same popup,
    ''' repaint sequence as TojNestoIzbra but never closes the form. The field value is not passed
    ''' on.
    ''' </summary>
    Private Sub TojIzbraFunk(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String, ByVal MojKey As Keys, ByVal VrednostNaPoleto As String)


        Dim jvp As New JaviPor(JaviPor.OpasNivo.Opasno, Me, JaviPor.JaviDodOpc.Nisto)

        With jvp
            .Location = New System.Drawing.Point(System.Convert.ToInt32(Me.Width / 2) - System.Convert.ToInt32(.Width / 2), System.Convert.ToInt32(Me.Height / 2) - System.Convert.ToInt32(.Height / 2))
        End With
        jvp.Javi()
        Application.DoEvents()

        CistoSprovediFunk(TekRedNulaBaziran, ImeNaPoleto, MojKey)
        jvp.Brisi()
        Application.DoEvents()

        Refreshiraj()
        dgIzv.Invalidate()
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' True only when the procedure name, compared case-insensitively, equals the one fixed name in
    ''' the code.
    ''' </summary>
    Protected Overridable Function ImaBtnPreglDok() As Boolean
        If sImeStProc.ToLower = "sp_nar501_vo_koi_se_artikli" Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Default does nothing; derived forms override it to react to a function key on a field.
    ''' </summary>
    Protected Overridable Sub CistoSprovediFunk(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String, ByVal MojKey As Keys)

        'nema da sprovedes nesto

    End Sub

    ''' <summary>
    ''' Runs CistoSprovediPotvrda while a centred JaviPor is shown.
    ''' </summary>
    Private Sub SprovediPotvrda()
        Dim jvp As New JaviPor(JaviPor.OpasNivo.Opasno, Me, JaviPor.JaviDodOpc.Nisto)

        With jvp
            .Location = New System.Drawing.Point(System.Convert.ToInt32(Me.Width / 2) - System.Convert.ToInt32(.Width / 2), System.Convert.ToInt32(Me.Height / 2) - System.Convert.ToInt32(.Height / 2))
        End With
        jvp.Javi()
        Application.DoEvents()

        CistoSprovediPotvrda()
        jvp.Brisi()
        Application.DoEvents()

    End Sub
    Protected Overridable Sub CistoSprovediPotvrda()

        MsgBox("Nema sto da se raboti pri potvrda")

    End Sub

    ''' <summary>
    ''' Average width of one character in the form's font: the width of the 26 capital letters
    ''' divided by 26. A measured 182 pixels gives 7. The Single result is converted to Integer on
    ''' return.
    ''' </summary>
    Protected Function NajdiProsSirChar(ByVal TekForma As Form) As Integer
        Dim wG As System.Drawing.Graphics
        Dim Prosek As Single
        wG = System.Drawing.Graphics.FromHwnd(TekForma.Handle)
        Prosek = wG.MeasureString("ABCDEFGHIJKLMNOPQRSTUVWXYZ", TekForma.Font).Width / 26
        wG.Dispose()
        Return Prosek

    End Function

    ''' <summary>
    ''' Pivots gTabelata into CrTabela. Each distinct combination of the column-key fields becomes a
    ''' suffix, and each data field gets one column per suffix, plus optional CrSum_ totals. One
    ''' output row is made per distinct row key. The original column styles are then rebuilt into
    ''' CrRasporedKoloni in sorted suffix order. It returns False on missing keys or on a count
    ''' mismatch between names and types.
    ''' </summary>
    Private Function CrTabRazvij(ByVal dgIzvSega As NasDataGrid, _
                                 ByVal gTabelata As DataTable, _
                                 ByRef CrTabela As DataTable, _
                                 ByVal NasRasporedKoloni As DataGridTableStyle, _
                                 ByRef CrRasporedKoloni As DataGridTableStyle, _
                                 ByVal CrTabKlucRed As String, _
                                 ByVal CrTabKlucRedTipovi As String, _
                                 ByVal CrTabKlucKol As String, _
                                 ByVal CrTabPodatoci As String, _
                                 ByVal CrTabPodatTipovi As String, _
                                 ByVal CrTabOstPod As String, _
                                 ByVal CrTabOstPodTipovi As String, _
                                 ByVal CrTabSum As String, _
                                 ByVal CrTabKlucTip As String, _
                                 ByVal ProsecnaSirinaChar As Integer) As Boolean

        ' Without both row keys and column keys there is nothing to pivot, and GridSredi falls
        ' back to the plain table.
        If CrTabKlucRed.Trim = "" Or CrTabKlucKol.Trim = "" Then
            Return False
        End If

        Dim sKlucKol As String = CrTabKlucKol.Trim
        Dim AcKlucKol() As String
        Dim CrTabPodatAcUnsnt() As String
        Dim CrTabPodatTipAcUnsnt() As String
        Dim AcKlucKo() As String
        Dim AcKlucTip() As String
        Dim AcKlucKolTip() As String
        Dim GrupiKluc()() As String
        Dim AcOstPod() As String
        Dim CrTabOstPodTipAcUnsnt() As String
        Dim OrdTabela()() As Object
        Dim AcSumi() As String
        Dim NasKol1 As DataGridMojColumnStyle
        Dim UBKol As Integer
        Dim UBOstPod As Integer
        Dim UBPodat As Integer
        Dim UBKluc As Integer
        Dim UBSumi As Integer
        Dim KolkuGrupi As Integer
        Dim i As Integer
        Dim j As Integer
        Dim IndGrupa As Integer
        Dim ComB As PodrediMultiPole
        Dim NovaKolona As DataGridMojColumnStyle
        Dim TekRedPodat As DataRow
        Dim Si As Integer
        Dim NovRed As DataRow
        Dim kk As Integer
        Dim VoImeStavi As String
        Dim DodajGrupa As Boolean
        Dim KolkuDodadeno As Integer
        Dim IstiOd As Boolean
        Dim ImeKol As String
        Dim IndKol As Integer
        Dim KolkuRedici As Integer
        Dim KolkuNoviRedici As Integer
        Dim KolTip As String
        Dim TipKol As String
        Dim NovKluc() As String
        Dim RedOrd() As Object
        Dim IndNovaKol As Integer

        ' Key field names are separated by spaces; "f1 f2" gives a two-field column key with UBKol
        ' = 1.
        AcKlucKol = sKlucKol.Split(" "c)
        UBKol = UBound(AcKlucKol)
        KolkuGrupi = -1
        ' Distinct combinations are kept in GrupiKluc, which grows 20 slots at a time. KolkuGrupi
        ' is the index of the last one used and starts at -1 for none.
        ReDim GrupiKluc(20)
        KolkuRedici = gTabelata.Rows.Count

        'razlicni kombinacii na klucot za kolonite
        For i = 0 To KolkuRedici - 1
            DodajGrupa = False
            With gTabelata.Rows(i)
                DodajGrupa = True

                ' Linear scan over the combinations found so far, comparing trimmed text field by
                ' field. A row adds a new combination only if none matches.
                For Si = 0 To KolkuGrupi
                    IstiOd = True
                    For j = 0 To UBKol
                        If .Item(AcKlucKol(j)).ToString.Trim = GrupiKluc(Si)(j) Then
                        Else
                            IstiOd = False
                            Exit For
                        End If
                    Next

                    If IstiOd Then
                        DodajGrupa = False
                        Exit For
                    End If

                Next

                If DodajGrupa Then
                    ReDim NovKluc(UBKol)
                    For j = 0 To UBKol
                        NovKluc(j) = .Item(AcKlucKol(j)).ToString.Trim
                    Next
                    If KolkuGrupi = UBound(GrupiKluc) Then
                        ReDim Preserve GrupiKluc(KolkuGrupi + 20)
                    End If
                    KolkuGrupi = KolkuGrupi + 1
                    GrupiKluc(KolkuGrupi) = NovKluc
                End If

            End With

        Next
        ' Trims the array to the combinations actually found. With no source rows it becomes empty
        ' and no pivot columns are added.
        ReDim Preserve GrupiKluc(KolkuGrupi)

        CrTabPodatAcUnsnt = CrTabPodatoci.Trim.Split(" "c)
        CrTabPodatTipAcUnsnt = CrTabPodatTipovi.Trim.Split(" "c)
        ' Data field names and their type codes are paired by position, so differing counts abort
        ' the pivot.
        If UBound(CrTabPodatAcUnsnt) <> UBound(CrTabPodatTipAcUnsnt) Then
            Return False
        End If
        UBPodat = UBound(CrTabPodatAcUnsnt)

        For i = 0 To KolkuGrupi
            KolTip = ""
            For j = 0 To UBKol
                ' The suffix joins the key values with leading underscores. The combination
                ' ("A","7") gives "_A_7", and a data field "kol" then gets the column "kol_A_7".
                KolTip = KolTip & "_" & GrupiKluc(i)(j)
            Next
            For j = 0 To UBPodat
                CrTabela.Columns.Add(CrTabPodatAcUnsnt(j) & KolTip, DataGridIfc.GridVratiTip(CrTabPodatTipAcUnsnt(j)))
            Next
        Next

        ' An empty array, not Nothing, so Array.IndexOf below simply returns -1 when no totals
        ' were requested.
        ReDim AcSumi(-1)
        UBSumi = -1
        If CrTabSum.Trim <> "" Then
            AcSumi = CrTabSum.Trim.Split(" "c)
            UBSumi = UBound(AcSumi)
            For j = 0 To UBSumi
                ' Each summed data field gets one "CrSum_" column of type "N", holding the total
                ' across all of its pivot columns in a row.
                CrTabela.Columns.Add("CrSum_" & AcSumi(j), DataGridIfc.GridVratiTip("N"))
            Next
        End If

        AcKlucKo = CrTabKlucRed.Trim.Split(" "c)
        AcKlucTip = CrTabKlucRedTipovi.Trim.Split(" "c)
        If UBound(AcKlucKo) <> UBound(AcKlucTip) Then
            Return False
        End If
        UBKluc = UBound(AcKlucKo)

        For i = 0 To UBKluc
            CrTabela.Columns.Add(AcKlucKo(i), DataGridIfc.GridVratiTip(AcKlucTip(i)))
        Next

        AcOstPod = CrTabOstPod.Trim.Split(" "c)
        CrTabOstPodTipAcUnsnt = CrTabOstPodTipovi.Trim.Split(" "c)
        If UBound(AcOstPod) <> UBound(CrTabOstPodTipAcUnsnt) Then
            Return False
        End If
        ' Splitting a blank string still yields one element, so the no-other-fields case is forced
        ' to -1 here. The count check above still requires the type list to be blank as well.
        If CrTabOstPod.Trim = "" Then
            UBOstPod = -1
        Else
            UBOstPod = UBound(AcOstPod)
        End If

        For i = 0 To UBOstPod
            CrTabela.Columns.Add(AcOstPod(i), DataGridIfc.GridVratiTip(CrTabOstPodTipAcUnsnt(i)))
        Next


        ' Helper columns are added through DataGridIfc after all data columns exist.
        DataGridIfc.DodajFlagKolona(CrTabela)
        DataGridIfc.DodajBrojacKolona(CrTabela)

        'polnenje na redicite
        KolkuNoviRedici = 0
        KolkuRedici = gTabelata.Rows.Count
        ' Each source row is routed to the output row with the same row key, or starts a new one.
        ' Row-key and other fields are copied only when the row is created, so the other fields
        ' come from the first source row of each key.
        For i = 0 To KolkuRedici - 1
            TekRedPodat = gTabelata.Rows(i)
            ' Only the rows added so far are searched, which is why KolkuNoviRedici is passed and
            ' increased after each Rows.Add.
            NovRed = NajdiRedZaKlucot(TekRedPodat, CrTabela, AcKlucKo, UBKluc, KolkuNoviRedici)
            With TekRedPodat
                If NovRed Is Nothing Then
                    NovRed = CrTabela.NewRow
                    For j = 0 To UBKluc
                        ImeKol = AcKlucKo(j)
                        NovRed.Item(ImeKol) = .Item(ImeKol)
                    Next
                    CrTabela.Rows.Add(NovRed)
                    KolkuNoviRedici = KolkuNoviRedici + 1
                    For j = 0 To UBOstPod
                        ImeKol = AcOstPod(j)
                        NovRed.Item(ImeKol) = .Item(ImeKol)
                    Next
                End If

                KolTip = ""
                For j = 0 To UBKol
                    KolTip = KolTip & "_" & .Item(AcKlucKol(j)).ToString.Trim
                Next

                For j = 0 To UBPodat
                    ImeKol = CrTabPodatAcUnsnt(j)
                    ' The value goes into the pivot column for this row's own combination; source
                    ' column "kol" with key values "A","7" lands in "kol_A_7".
                    NovRed.Item(ImeKol & KolTip) = .Item(ImeKol)
                    If Array.IndexOf(AcSumi, ImeKol) >= 0 Then
                        ' Running total per output row: two source rows with the same row key and
                        ' values 5 and 3 in different combinations leave 8 in CrSum_kol.
                        NovRed.Item("CrSum_" & ImeKol) = Konv.ObjVoDec(NovRed.Item(ImeKol & KolTip)) + Konv.ObjVoDec(NovRed.Item("CrSum_" & ImeKol))
                    End If
                Next
            End With
        Next

        KolkuDodadeno = -1
        AcKlucKolTip = CrTabKlucTip.Trim.Split(" "c)
        ' Aligns the column-key type codes with the key fields. Missing codes become Nothing and
        ' are treated as "S" below, and extra codes are dropped.
        ReDim Preserve AcKlucKolTip(UBKol)

        'podreduvanje na kombinaciite
        ReDim OrdTabela(KolkuGrupi)
        For IndGrupa = 0 To KolkuGrupi
            ReDim RedOrd(2 * UBKol + 1)
            For kk = 0 To UBKol
                TipKol = Konv.ObjVoStr(AcKlucKolTip(kk))
                If TipKol = "" Then
                    TipKol = "S"
                End If
                RedOrd(kk * 2) = TipKol
                RedOrd(kk * 2 + 1) = GrupiKluc(IndGrupa)(kk)
            Next
            OrdTabela(IndGrupa) = RedOrd
        Next

        ComB = New PodrediMultiPole
        Array.Sort(OrdTabela, ComB)

        bDataGridIfc.InicKoloniZaLW()

        ' Styles whose ImeId is a pivoted data field are replaced by one copy per sorted
        ' combination. All other styles move across unchanged. KolonaVoGridot numbers every
        ' resulting column by position, starting at 0.
        For Each NasKol1 In NasRasporedKoloni.GridColumnStyles
            IndKol = Array.IndexOf(CrTabPodatAcUnsnt, NasKol1.ImeId)
            If IndKol >= 0 Then
                For IndNovaKol = 0 To KolkuGrupi
                    KolTip = ""
                    For j = 0 To UBKol
                        KolTip = KolTip & "_" & Konv.ObjVoStr(OrdTabela(IndNovaKol)(j * 2 + 1))
                    Next

                    VoImeStavi = NasKol1.ImeId & KolTip

                    NovaKolona = New DataGridMojColumnStyle(False, dgIzvSega, dgIzvSega.DviziDesnoNaEnter, "", "", "")
                    KolkuDodadeno = KolkuDodadeno + 1
                    CrRasporedKoloni.GridColumnStyles.Add(NovaKolona)

                    With NovaKolona
                        .MappingName = VoImeStavi
                        ' The header drops the leading underscore of the suffix, so "_A_7" shows
                        ' as "A_7".
                        .HeaderText = KolTip.Substring(1)
                        .Width = NasKol1.Width
                        .Alignment = NasKol1.Alignment
                        .NullText = ""
                        .ImeId = VoImeStavi
                        .KojTipPodatoci = NasKol1.KojTipPodatoci
                        .KojTipNumeric = "B"
                        .DaliSuma = NasKol1.DaliSuma
                        .Kod = NasKol1.Kod
                        .FormulaTek = NasKol1.FormulaTek
                        .FormulaNaPocSost = NasKol1.FormulaNaPocSost
                        .RTotal = NasKol1.RTotal
                        .OrigPoleZaRTotal = NasKol1.OrigPoleZaRTotal
                        .KolonaVoGridot = KolkuDodadeno
                        .PocVr = NasKol1.PocVr
                        .FormatStr = NasKol1.FormatStr
                    End With
                Next

            Else
                CrRasporedKoloni.GridColumnStyles.Add(NasKol1)
                KolkuDodadeno = KolkuDodadeno + 1
                NasKol1.KolonaVoGridot = KolkuDodadeno

            End If

        Next

        Return True


    End Function

    ''' <summary>
    ''' Linear search of the first wKolkuNoviRedici rows of CrTabela for one whose row-key fields
    ''' equal TekRed's as untrimmed text. It returns Nothing when none matches.
    ''' </summary>
    Private Function NajdiRedZaKlucot(ByVal TekRed As DataRow, _
                                      ByVal CrTabela As DataTable, _
                                      ByVal acKlucRedovi() As String, _
                                      ByVal iUBKlucRedovi As Integer, _
                                      ByVal wKolkuNoviRedici As Integer) As DataRow
        Dim i As Integer
        Dim scKluc As String
        Dim IstiRed As Boolean
        Dim Rez As DataRow = Nothing
        Dim j As Integer

        For i = 0 To wKolkuNoviRedici - 1
            IstiRed = True

            With CrTabela.Rows(i)
                For j = 0 To iUBKlucRedovi
                    scKluc = acKlucRedovi(j)
                    If TekRed.Item(scKluc).ToString = .Item(scKluc).ToString Then
                    Else
                        IstiRed = False
                        Exit For
                    End If

                Next
            End With

            If IstiRed Then
                Rez = CrTabela.Rows(i)
                Exit For
            End If

        Next

        Return Rez

    End Function

    ''' <summary>
    ''' Adds the computed rows to Tabela. Steps run in order: optional sort into "Podredena",
    ''' optional opening row "I", running totals and counters, group subtotal rows "P" (optionally
    ''' reduced to "Grupirana"), a grand total row "S", and finally xxxbrojac renumbering. Tabela is
    ''' ByRef, so the caller sees the table finally used.
    ''' </summary>
    Private Sub IzvrsiPresmetki(ByRef Tabela As DataTable, _
                                ByVal NasRasporedKoloni As DataGridTableStyle, _
                                ByVal GrupiranjePo As String, _
                                ByVal ForsPrazenRedPoSubGr As String, _
                                ByVal acSpremniVrednosti() As Object, _
                                ByVal Skrati1Grp As String, _
                                ByRef acIdSumi() As String, _
                                ByVal PodrediPo As String, _
                                ByVal DetalniRediciGrupa As String)

        Dim DaliSumaTot() As Boolean
        Dim dgc As DataGridMojColumnStyle
        Dim idsBroj() As String
        Dim idsSum() As String
        Dim idx As Integer
        Dim KolkuBroj As Integer
        Dim KolkuGrupi As Integer = -1
        KolkuBroj = -1

        ' Three blank text columns are added before any Clone below, so the sorted and grouped
        ' copies carry them too.
        Tabela.Columns.Add("prazen_00", DataGridIfc.GridVratiTip("S"))
        Tabela.Columns.Add("prazen_01", DataGridIfc.GridVratiTip("S"))
        Tabela.Columns.Add("prazen_02", DataGridIfc.GridVratiTip("S"))

        Dim SumRed As DataRow
        Dim OrigPoleRT() As String
        Dim idxKol As Integer
        Dim ValVredBroj() As Decimal
        Dim ValVred() As Decimal
        Dim ValVredGrupa() As Decimal
        Dim TipBroj() As String
        Dim RedZarBrBr As Integer
        Dim ImePole As String
        Dim VrednTot As Decimal
        Dim KolkuRedici As Integer
        Dim BrRedici As Integer
        Dim ValVred1 As Decimal
        Dim TekRed As DataRow
        Dim PodredeniRedovi() As DataRow
        Dim BagTabVredNovi As DataTable
        Dim tSet As DataSet
        Dim TekPrReco As DataRow
        Dim FormNov As String
        Dim ImePocSost As String
        Dim AcUnsi() As String
        Dim ACIdTutaGrupi() As String
        Dim UbAcGrupi As Integer
        Dim brRed As Integer
        Dim OrigIzraz As String
        Dim ImeSubGr As String
        Dim PrazenRedPoSubGr As Boolean
        Dim TekRedGr As DataRow
        Dim ArrGrupirana() As DataRow
        Dim BagTab As DataTable
        Dim tSetGr As DataSet
        Dim idxSum As Integer
        Dim FormatSuma As String
        Dim MNassochenTextPole As String
        Dim OrigNasueED As String

        If PodrediPo <> "" Then

            BagTabVredNovi = Tabela.Clone
            tSet = Tabela.DataSet

            ' A filter of "1=1" selects every current row, returned in PodrediPo order. The rows
            ' are imported into a clone named "Podredena" and added to the same DataSet, while the
            ' unsorted table stays there as well.
            PodredeniRedovi = Tabela.Select("1=1", PodrediPo, DataViewRowState.CurrentRows)
            For Each TekRed In PodredeniRedovi
                BagTabVredNovi.ImportRow(TekRed)
            Next

            Tabela = BagTabVredNovi
            Tabela.TableName = "Podredena"

            tSet.Tables.Add(Tabela)
        End If

        ' Columns are sorted into two lists. Sum columns are DaliSuma "D", average columns "P" and
        ' running totals RTotal "D". Counter columns are DaliBrojac "D" for the whole table and
        ' "G" for within a group. With no sum columns, idsSum stays Nothing and KolkuGrupi stays
        ' -1.
        For Each dgc In NasRasporedKoloni.GridColumnStyles
            If dgc.DaliSuma = "D" OrElse dgc.DaliSuma = "P" OrElse dgc.RTotal = "D" Then
                KolkuGrupi = KolkuGrupi + 1
                ReDim Preserve idsSum(KolkuGrupi)
                ReDim Preserve ValVred(KolkuGrupi)
                ReDim Preserve ValVredGrupa(KolkuGrupi)
                ReDim Preserve DaliSumaTot(KolkuGrupi)
                ReDim Preserve OrigPoleRT(KolkuGrupi)

                idsSum(KolkuGrupi) = dgc.ImeId
                ValVred(KolkuGrupi) = 0.0D

                If dgc.RTotal = "D" Then
                    DaliSumaTot(KolkuGrupi) = True
                    OrigPoleRT(KolkuGrupi) = dgc.OrigPoleZaRTotal
                Else
                    DaliSumaTot(KolkuGrupi) = False
                End If

            ElseIf dgc.DaliBrojac = "D" OrElse dgc.DaliBrojac = "G" Then
                KolkuBroj = KolkuBroj + 1
                ReDim Preserve idsBroj(KolkuBroj)
                ReDim Preserve ValVredBroj(KolkuBroj)
                ReDim Preserve TipBroj(KolkuBroj)

                idsBroj(KolkuBroj) = dgc.ImeId
                ValVredBroj(KolkuBroj) = 0.0D
                TipBroj(KolkuBroj) = dgc.DaliBrojac
            End If

        Next

        ' Hands the summed column ids back to GridSredi's caller; Nothing when none were found.
        acIdSumi = idsSum

        ' With opening values, a row flagged "I" is inserted at the top and filled from the
        ' name/value pairs. It takes part in all totals and counters that follow.
        If acSpremniVrednosti Is Nothing = False Then
            TekPrReco = Tabela.NewRow

            TekPrReco.Item("xxxsum12") = "I"

            For Each dgc In NasRasporedKoloni.GridColumnStyles
                ImePole = dgc.ImeId
                If dgc.PocVr = "D" Then

                    If dgc.FormulaTek = "" Then

                        StaviPocSost(ImePole, acSpremniVrednosti, TekPrReco, ImePole)

                    ElseIf dgc.FormulaNaPocSost = "D" Then
                    Else
                        FormNov = Tabela.Columns(ImePole).Expression
                        ImePocSost = "pc__" & ImePole
                        ' The formula is wrapped so the "I" row shows its pc__ column and every
                        ' other row keeps the original result. The table must therefore already
                        ' have a pc__ column for each such field.
                        Tabela.Columns(ImePole).Expression = "iif (xxxsum12='I'," & ImePocSost & "," & FormNov & ")"
                        StaviPocSost(ImePole, acSpremniVrednosti, TekPrReco, ImePocSost)

                    End If

                End If

            Next

            Tabela.Rows.InsertAt(TekPrReco, 0)

        End If

        ' Running totals add the source field's value and store the cumulative sum, so source
        ' values 5, 3, 2 show 5, 8, 10. Plain sums only accumulate for the grand total. "D"
        ' counters number rows 1, 2, 3 over the whole table.
        BrRedici = Tabela.Rows.Count

        For idx = 0 To BrRedici - 1
            With Tabela.Rows(idx)

                For idxKol = 0 To KolkuGrupi
                    If DaliSumaTot(idxKol) Then
                        VrednTot = Konv.ObjVoDec(.Item(OrigPoleRT(idxKol)))
                        ValVred(idxKol) = ValVred(idxKol) + VrednTot

                        .Item(idsSum(idxKol)) = ValVred(idxKol)
                    Else
                        VrednTot = Konv.ObjVoDec(.Item(idsSum(idxKol)))
                        ValVred(idxKol) = ValVred(idxKol) + VrednTot
                    End If
                Next

                For idxKol = 0 To KolkuBroj
                    ValVredBroj(idxKol) = ValVredBroj(idxKol) + 1.0D
                    If TipBroj(idxKol) = "D" Then
                        .Item(idsBroj(idxKol)) = ValVredBroj(idxKol)
                    End If
                Next

            End With
        Next

        KolkuRedici = BrRedici

        ' Grouping walks the rows and inserts a subtotal before the first row of each new group
        ' value.
        If GrupiranjePo = "" Then
        Else

            For Each dgc In NasRasporedKoloni.GridColumnStyles
                ImePole = dgc.ImeId
                If dgc.KojTipPodatoci = "N" AndAlso dgc.DaliSuma = "D" AndAlso dgc.FormulaTek <> "" Then
                    OrigIzraz = Tabela.Columns(ImePole).Expression
                    ImeSubGr = "sg__" & ImePole
                    ' Summed numeric columns that have a formula are wrapped so subtotal rows show
                    ' the sg__ column that DodajSubTotal fills.
                    Tabela.Columns(ImePole).Expression = "iif (xxxsum12='P'," & ImeSubGr & "," & OrigIzraz & ")"
                End If
            Next

            ACIdTutaGrupi = GrupiranjePo.Split(" "c)
            NulSum(ValVredGrupa)
            brRed = 0
            UbAcGrupi = UBound(ACIdTutaGrupi)
            ReDim AcUnsi(UbAcGrupi)
            InicGrupa(UbAcGrupi, AcUnsi)
            If KolkuRedici > 0 Then
                ' Remembers the first row's group values; with no rows the loop below does not
                ' run.
                PamtiNovaGrupa(UbAcGrupi, AcUnsi, ACIdTutaGrupi, Tabela.Rows(0))
            End If

            idx = 0
            Do While idx <= KolkuRedici - 1
                If IstaEGrupata(UbAcGrupi, AcUnsi, ACIdTutaGrupi, Tabela.Rows(idx)) Then
                Else
                    ' With group values A, A, B, Skrati1Grp not "N" and DetalniRediciGrupa not
                    ' "N": at the B row two rows were counted, so the A subtotal is inserted
                    ' there. A single-row group gets only an optional blank row when
                    ' ForsPrazenRedPoSubGr is "D".
                    If brRed > 1 OrElse Skrati1Grp = "N" OrElse DetalniRediciGrupa = "N" Then
                        PrazenRedPoSubGr = True
                        If ForsPrazenRedPoSubGr = "N" Then
                            PrazenRedPoSubGr = False
                        End If
                        ' DodajSubTotal inserts at idx and advances idx and KolkuRedici ByRef, so
                        ' Tabela.Rows(idx) below is again the row that started the new group.
                        DodajSubTotal(UbAcGrupi, Tabela, AcUnsi, ACIdTutaGrupi, NasRasporedKoloni, _
                                      idsSum, ValVredGrupa, idx, KolkuRedici, PrazenRedPoSubGr, brRed)
                    ElseIf ForsPrazenRedPoSubGr = "D" Then
                        DodajSubPrazenRed(Tabela, idx, KolkuRedici)
                    End If

                    NulSum(ValVredGrupa)
                    brRed = 0
                    PamtiNovaGrupa(UbAcGrupi, AcUnsi, ACIdTutaGrupi, Tabela.Rows(idx))
                End If
                brRed = brRed + 1

                With Tabela.Rows(idx)
                    For idxKol = 0 To KolkuGrupi
                        If DaliSumaTot(idxKol) Then
                        Else
                            VrednTot = Konv.ObjVoDec(.Item(idsSum(idxKol)))
                            ValVredGrupa(idxKol) = ValVredGrupa(idxKol) + VrednTot
                        End If
                    Next

                    For idxKol = 0 To KolkuBroj
                        ' "G" counters restart in every group, numbering its rows 1, 2, and so on.
                        If TipBroj(idxKol) = "G" Then
                            .Item(idsBroj(idxKol)) = brRed
                        End If
                    Next
                End With

                idx = idx + 1
            Loop

            ' The last group is closed after the loop with the same size rule as above, never
            ' followed by a blank row.
            If brRed > 1 OrElse Skrati1Grp = "N" OrElse DetalniRediciGrupa = "N" Then
                DodajSubTotal(UbAcGrupi, Tabela, AcUnsi, ACIdTutaGrupi, NasRasporedKoloni, _
                               idsSum, ValVredGrupa, idx, KolkuRedici, False, brRed)
            End If


            If DetalniRediciGrupa = "N" Then

                BagTab = Tabela.Clone
                tSetGr = Tabela.DataSet

                ' The copy keeps only rows flagged "P". These are the subtotals and the blank
                ' spacer rows, which also carry "P", while the detail rows and the opening "I" row
                ' drop out.
                ArrGrupirana = Tabela.Select("xxxsum12 = 'P'")
                For Each TekRedGr In ArrGrupirana
                    BagTab.ImportRow(TekRedGr)
                Next

                Tabela = BagTab
                Tabela.TableName = "Grupirana"

                tSetGr.Tables.Add(Tabela)
            End If

        End If

        ' The grand total row is flagged "S". An average column divides by BrRedici, the row count
        ' before grouping that includes any opening row; a total of 10 over 4 rows shows 2.5.
        SumRed = Tabela.NewRow
        SumRed.Item("xxxsum12") = "S"
        For Each dgc In NasRasporedKoloni.GridColumnStyles
            ImePole = dgc.ImeId

            If dgc.DaliSuma = "D" OrElse dgc.DaliSuma = "P" OrElse dgc.RTotal = "D" Then

                For idxSum = 0 To KolkuGrupi
                    If idsSum(idxSum) = ImePole Then
                        ValVred1 = ValVred(idxSum)

                        If dgc.DaliSuma = "P" AndAlso BrRedici > 0 Then
                            ValVred1 = ValVred1 / BrRedici
                        End If

                        If dgc.FormulaTek = "" Then
                            SumRed.Item(ImePole) = ValVred1
                            Exit For
                        End If

                        OrigNasueED = Tabela.Columns(ImePole).Expression
                        FormatSuma = NumTextBox.NajdiFormat(3, 3)
                        MNassochenTextPole = "'" & ValVred1.ToString(FormatSuma) & "'"

                        ' Computed columns cannot hold a stored value, so their formula is wrapped
                        ' to show the formatted total as a text literal on the "S" row.
                        Tabela.Columns(ImePole).Expression = "iif (xxxsum12='S'," & MNassochenTextPole & "," & OrigNasueED & ")"
                        Exit For
                    End If
                Next
            End If


        Next

        ' Appended last to whichever table is current, which may be the sorted or subtotal-only
        ' copy.
        Tabela.Rows.Add(SumRed)

        BrRedici = Tabela.Rows.Count
        RedZarBrBr = 0

        ' xxxbrojac numbers every row from 0, including opening, subtotal, spacer and total rows.
        For idx = 0 To BrRedici - 1
            With Tabela.Rows(idx)
                .Item("xxxbrojac") = RedZarBrBr
                RedZarBrBr = RedZarBrBr + 1
            End With
        Next


    End Sub

    Public Shared Sub InicGrupa(ByVal nGrupi As Integer, ByVal acBeseGroup() As String)
        Dim i As Integer

        For i = 0 To nGrupi
            acBeseGroup(i) = ""
        Next

    End Sub
    ''' <summary>
    ''' Stores the trimmed group-field values of the row that opens a new group.
    ''' </summary>
    Private Shared Sub PamtiNovaGrupa(ByVal nGrupi As Integer, ByVal acBeseGroup() As String, ByVal acGrupi() As String, ByVal TekRedica As DataRow)
        Dim i As Integer

        For i = 0 To nGrupi
            acBeseGroup(i) = TekRedica.Item(acGrupi(i)).ToString.Trim
        Next

    End Sub
    ''' <summary>
    ''' Copies the remembered group values into a subtotal row so it shows which group it closes.
    ''' </summary>
    Private Shared Sub PrikaziGrupa(ByVal nGrupi As Integer, ByVal acBeseGroup() As String, ByVal acGrupi() As String, ByVal TekRedica As DataRow)
        Dim i As Integer

        For i = 0 To nGrupi
            TekRedica.Item(acGrupi(i)) = acBeseGroup(i)
        Next

    End Sub
    ''' <summary>
    ''' True when every group field of the row, trimmed, equals the remembered value. With nGrupi of
    ''' -1 it is always True.
    ''' </summary>
    Public Shared Function IstaEGrupata(ByVal nGrupi As Integer, ByVal acBeseGroup() As String, ByVal acGrupi() As String, ByVal TekRedica As DataRow) As Boolean
        Dim i As Integer

        For i = 0 To nGrupi
            If TekRedica.Item(acGrupi(i)).ToString.Trim = acBeseGroup(i) Then
            Else
                Return False
            End If
        Next
        Return True
    End Function


    ''' <summary>
    ''' acSpremniVrednosti holds alternating name and value entries. The first name equal to
    ''' wImePole, ignoring case, writes the following value into wVoImeStavi. For {"iznos", 100,
    ''' "kol", 5} and field "KOL" the value 5 is written; a trailing unpaired name is ignored.
    ''' </summary>
    Private Shared Sub StaviPocSost(ByVal wImePole As String, ByVal acSpremniVrednosti() As Object, ByVal NovRed As DataRow, ByVal wVoImeStavi As String)
        Dim i As Integer
        Dim SS As Integer
        Dim lImePole As String

        i = 0

        SS = UBound(acSpremniVrednosti)
        lImePole = wImePole.ToLower
        Do While i + 1 <= SS
            If acSpremniVrednosti(i).ToString.ToLower = lImePole Then
                NovRed.Item(wVoImeStavi) = Konv.ObjVoDec(acSpremniVrednosti(i + 1))
                Exit Do
            Else

            End If
            i = i + 2
        Loop

    End Sub
    ''' <summary>
    ''' Builds a "P" row carrying the group's values and its sums. Average columns are divided by
    ''' KolkuVoGrupata, plain columns get the value directly, computed "D" columns get it in their
    ''' sg__ column, and numeric or date non-sum columns are set to DBNull. The row is inserted at
    ''' wIndex, and both ByRef counters are advanced past it.
    ''' </summary>
    Private Shared Sub DodajSubTotal(ByVal nGrupi As Integer, _
                                     ByVal Tabela As DataTable, _
                                     ByVal acBeseGroup() As String, _
                                     ByVal acGrupi() As String, _
                                     ByVal NasRasporedKoloni As DataGridTableStyle, _
                                     ByVal IdSumi() As String, _
                                     ByVal TekSumaSub() As Decimal, _
                                     ByRef wIndex As Integer, _
                                     ByRef wKolku As Integer, _
                                     ByVal DaliPrazenRed As Boolean, _
                                     ByVal KolkuVoGrupata As Integer)
        Dim Rw As DataRow = Tabela.NewRow
        Dim V As Decimal
        Dim ImePole As String
        Dim k As Integer
        Dim UBSum As Integer
        Dim dgc As DataGridMojColumnStyle

        Rw.Item("xxxsum12") = "P"

        PrikaziGrupa(nGrupi, acBeseGroup, acGrupi, Rw)

        If IdSumi Is Nothing Then
            UBSum = -1
        Else
            UBSum = UBound(IdSumi)
        End If

        For Each dgc In NasRasporedKoloni.GridColumnStyles

            ImePole = dgc.ImeId

            If dgc.DaliSuma = "D" OrElse dgc.DaliSuma = "P" OrElse dgc.RTotal = "D" Then

                For k = 0 To UBSum
                    If IdSumi(k) = ImePole Then
                        V = TekSumaSub(k)

                        If dgc.DaliSuma = "P" AndAlso KolkuVoGrupata > 0 Then
                            V = V / KolkuVoGrupata
                        End If

                        If dgc.FormulaTek = "" Then
                            Rw.Item(ImePole) = V
                        ElseIf dgc.DaliSuma = "D" Then
                            Rw.Item("sg__" & ImePole) = V
                        Else
                        End If
                        Exit For
                    End If

                Next
            ElseIf dgc.KojTipPodatoci = "N" Then

                Rw.Item(ImePole) = DBNull.Value
            ElseIf dgc.KojTipPodatoci = "D" Then
                Rw.Item(ImePole) = DBNull.Value

            End If

        Next


        Tabela.Rows.InsertAt(Rw, wIndex)

        wKolku = wKolku + 1
        wIndex = wIndex + 1


        If DaliPrazenRed Then
            DodajSubPrazenRed(Tabela, wIndex, wKolku)
        End If

    End Sub
    ''' <summary>
    ''' Inserts an empty spacer row flagged "P" at wIndex and advances both counters past it, as
    ''' DodajSubTotal does.
    ''' </summary>
    Private Shared Sub DodajSubPrazenRed(ByVal Tabela As DataTable, ByRef wIndex As Integer, ByRef wKolku As Integer)
        Dim Rw As DataRow = Tabela.NewRow
        Rw.Item("xxxsum12") = "P"
        Tabela.Rows.InsertAt(Rw, wIndex)
        wKolku = wKolku + 1
        wIndex = wIndex + 1

    End Sub
    ''' <summary>
    ''' Sets each slot to zero. A Nothing array, as when no column is summed, is left alone.
    ''' </summary>
    Public Shared Sub NulSum(ByVal acSuma() As Decimal)
        Dim i As Integer

        Dim UBSuma As Integer

        If acSuma Is Nothing Then
            UBSuma = -1
        Else
            UBSuma = UBound(acSuma)
        End If


        For i = 0 To UBSuma
            acSuma(i) = 0.0D
        Next

    End Sub

    ''' <summary>
    ''' Scrolling marks the grid for a new layout, repaints it and clears ForsPaint.
    ''' </summary>
    Private Sub dgIzv_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgIzv.Scroll
        Refreshiraj()
        ForsPaint(False)
    End Sub

    Private Sub dgIzv_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgIzv.VisibleChanged
        Refreshiraj()
    End Sub

    ''' <summary>
    ''' The debounce timer is enabled only once Startuvaj has created it. Earlier resizes only get
    ''' the immediate refresh.
    ''' </summary>
    Private Sub dgIzv_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgIzv.Resize
        Refreshiraj()
        If bTimerResize Is Nothing = False Then
            bTimerResize.Enabled = True
        End If

    End Sub
    Private Sub TojResizeKolona(ByVal KojaKolona As Integer)
        Refreshiraj()

    End Sub
    Private Sub dgIzv_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgIzv.Click
        PocetnoRefreshiraj()
        ForsPaint(False)

    End Sub
    Private Sub IzvPreglOpst_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Refreshiraj()

    End Sub
    ''' <summary>
    ''' Any exception from setting the grid's ForsPaint is ignored.
    ''' </summary>
    Private Sub ForsPaint(ByVal wFors As Boolean)
        Try
            dgIzv.ForsPaint = wFors
        Catch exx As Exception
        End Try
    End Sub

    Private Sub PocetnoRefreshiraj()
        dgIzv.StabilnoPostavi(NasDataGrid.GridStabilnosti.Nestabilen)

    End Sub
    ''' <summary>
    ''' Marks the grid as not yet stable, invalidates it and lets pending messages run, so the
    ''' repaint happens before the caller continues.
    ''' </summary>
    Protected Sub Refreshiraj()

        PocetnoRefreshiraj()

        dgIzv.Invalidate()
        Application.DoEvents()

    End Sub


    Public WriteOnly Property ZatvGridKogaIzbraNesto() As Boolean
        Set(ByVal Value As Boolean)
            bZatvGridKogaIzbraNesto = Value
        End Set
    End Property

    ''' <summary>
    ''' Runs once: it disables itself and allows resize-driven refreshes from then on.
    ''' </summary>
    Private Sub bTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles bTimer.Tick

        bTimer.Enabled = False
        bStabiliziran = True
    End Sub

    ''' <summary>
    ''' Skips the refresh when the grid is gone or the first 300 ms after Startuvaj have not yet
    ''' passed.
    ''' </summary>
    Private Sub bTimerResize_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles bTimerResize.Tick
        bTimerResize.Enabled = False

        If dgIzv Is Nothing Then
            Exit Sub
        End If

        If bStabiliziran = False Then
            Exit Sub
        End If

        Refreshiraj()


    End Sub

    Private Sub btnPreglDok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPreglDok.Click
        SprovediPreglDok()
    End Sub
    ''' <summary>
    ''' Empty handler, attached to every column style in GridSredi like TojStegnaNesto below.
    ''' </summary>
    Private Sub TojNapustivPole(ByVal TekRedNulaBaziran As Integer, ByVal ImePole As String, ByVal VrednostNaPoleto As String)

    End Sub

    Private Sub TojStegnaNesto(ByVal TekRedNulaBaziran As Integer, ByVal ImePole As String, ByVal VrednostNaPoleto As String)
    End Sub

    ''' <summary>
    ''' Does nothing by default; the btnPreglDok button reaches it.
    ''' </summary>
    Protected Overridable Sub SprovediPreglDok()

    End Sub



    Public Sub DodajVoSearch(ByVal wStr As String)
        txtSearch.Text = txtSearch.Text + wStr

    End Sub
    Public Sub IscistiSearch()
        txtSearch.Text = ""

    End Sub

    Private Sub dgIzv_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgIzv.CurrentCellChanged

    End Sub

    ''' <summary>
    ''' Searches the bound table's default view for the first row whose field starts with the text,
    ''' ignoring case: "ab" matches "ABC1". The first match becomes the current row, and without a
    ''' match the current row stays where it was.
    ''' </summary>
    Private Sub Pronajdi_Vo_Grid(ByVal ImeNaPoleto As String, ByVal SodrzinaNaPoleto As String)
        Dim i As Integer
        Dim UB1 As Integer
        SodrzinaNaPoleto = SodrzinaNaPoleto.ToUpper

        Dim DT As DataTable
        Dim ndv As DataView
        DT = dsTek.Tables(dgIzv.DataMember)
        UB1 = DT.Rows.Count

        ndv = DT.DefaultView
        For i = 0 To UB1 - 1
            If Konv.ObjVoStr(ndv(i).Item(ImeNaPoleto)).ToUpper.StartsWith(SodrzinaNaPoleto) Then
                dgIzv.CurrentRowIndex = i
                Exit For
            End If

        Next

    End Sub

    ''' <summary>
    ''' Field searched while typing unless ImeNaPoleZaPrebarPrior returns a name; derived forms may
    ''' override it.
    ''' </summary>
    Protected Overridable ReadOnly Property ImeNaPoleZaPrebar() As String
        Get
            Return "sifra_art"
        End Get

    End Property

    Protected Overridable ReadOnly Property ImeNaPoleZaPrebarPrior() As String
        Get
            Return ""
        End Get

    End Property

End Class
