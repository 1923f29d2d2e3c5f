''' <summary>
''' Hosts an editable report grid inside a container on a form. It binds one table of a data set to
''' dgIzv and lays the grid out from per-table parameters, optionally pivoting the table into a
''' cross-tab. It adds opening-balance, running-total, group-subtotal and grand-total rows, and
''' forwards cell events to callbacks the caller supplies. Callers construct it with the owning
''' form, the container and the table name, then call PostTekRep to hand over the data set and
''' callbacks, then one of the Startuvaj overloads. Startuvaj drives GridSredi, which reads layout
''' parameters, wires column events, may swap gTabelata for a cross-tab built by CrTabRazvij, runs
''' IzvrsiPresmetki and finally binds the grid. The handlers that pass a DataRow find it by indexing
''' gTabelata with the zero-based grid row, so grid rows and that table's rows must stay in the same
''' order.
''' </summary>
Public Class NasEditGrid

    ''' <summary>
    ''' The grid this control shows. It is only put on the control by PostTekRep, and GridSredi adds
    ''' the table style built for it.
    ''' </summary>
    Public WithEvents dgIzv As New NasDataGrid(True)
    ''' <summary>
    ''' The owning form. Its Resize and Paint events trigger Refreshiraj, and its StabilenE flag
    ''' gates the refresh in dgIzv_Paint. It is passed to every JaviPor notice, and its font is the
    ''' one measured for the average character width.
    ''' </summary>
    Private WithEvents bVoForma As EkranOpst
    ''' <summary>
    ''' The table currently shown. GridSredi sets it from dsTek by name and replaces it with the
    ''' cross-tab table when one is built, so the row-indexed handlers read from whichever table is
    ''' actually bound.
    ''' </summary>
    Protected WithEvents gTabelata As DataTable

    ''' <summary>
    ''' Name of the table inside dsTek to show. It is also the table-style mapping name and the base
    ''' name under which GridSredi looks up the layout parameters.
    ''' </summary>
    Protected sImeStProc As String
    Private bDataGridIfc As DataGridIfc
    ''' <summary>
    ''' Callback for leaving a field. TojNapustivPole invokes it directly, so PostTekRep must have
    ''' supplied it before the user edits the grid.
    ''' </summary>
    Private bKalBackNaSekoePole As KalBackNaSekoePole
    Private bKalBackCistoSprovediFunk As KalBackCistoSprovediFunk
    ''' <summary>
    ''' Optional key-press callback. Only the four-argument PostTekRep sets it, and TojStegnaNesto
    ''' skips it while it is Nothing.
    ''' </summary>
    Private bKalBackNaSekoePress As KalBackCistoSprovediNesto

    ''' <summary>
    ''' Data set handed in by PostTekRep. Startuvaj reads its sImeStProc table and may rewrite that
    ''' table's rows and column expressions.
    ''' </summary>
    Public dsTek As DataSet
    Public dsTekOrig As DataSet
    ''' <summary>
    ''' Point sizes for the text and numeric column fonts. GridSredi reads them when it runs, so
    ''' change them before calling Startuvaj.
    ''' </summary>
    Public GoleminaFontGrid As Integer = 11
    Public GoleminaFontGridNum As Integer = 11

    ''' <summary>
    ''' Container that receives this control in NacrtajEkran.
    ''' </summary>
    Private bContainer As ScrollableControl

    ''' <summary>
    ''' Designer constructor. It skips NacrtajEkran, so the control is not placed in any container
    ''' and bVoForma stays Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Stores the form, container and table name before NacrtajEkran runs, because that method adds
    ''' this control to the container straight away.
    ''' </summary>
    Sub New(ByVal VoForma As EkranOpst, ByVal MojContainer As ScrollableControl, ByVal ImeNaStoredProc As String)
        MyBase.New()

        Me.bVoForma = VoForma
        Me.bContainer = MojContainer
        sImeStProc = ImeNaStoredProc
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        NacrtajEkran()
    End Sub

    ''' <summary>
    ''' Adds this control to the container at the top-left corner with a starting size. dgIzv is
    ''' docked to fill, so docking overrides its Location once PostTekRep puts the grid on the
    ''' control.
    ''' </summary>
    Private Sub NacrtajEkran()
        Me.bContainer.Controls.Add(Me)
        Me.Location = New Point(0, 0)
        Me.Size = New Size(200, 200)

        dgIzv.Location = New Point(0, 80)
        dgIzv.Dock = DockStyle.Fill
    End Sub

    ''' <summary>
    ''' Takes the data set and callbacks and puts the grid on the control. It must run before
    ''' Startuvaj, which reads dsTek. This overload does not touch the key-press callback, so a
    ''' value set by an earlier four-argument call stays in place.
    ''' </summary>
    Public Sub PostTekRep(ByVal dsDobien As DataSet, _
                           ByVal wKalBackNaSekoePole As KalBackNaSekoePole, _
                           ByVal wKalBackCistoSprovediFunk As KalBackCistoSprovediFunk)
        'Inicializiranje na edit Glavniot Grid

        dsTek = dsDobien
        Me.Controls.Add(dgIzv)
        dgIzv.PerformLayout()
        dgIzv.CaptionVisible = False

        bKalBackNaSekoePole = wKalBackNaSekoePole
        bKalBackCistoSprovediFunk = wKalBackCistoSprovediFunk

    End Sub

    ''' <summary>
    ''' Same as the three-argument form, and also sets the key-press callback used by
    ''' TojStegnaNesto.
    ''' </summary>
    Public Sub PostTekRep(ByVal dsDobien As DataSet, _
                           ByVal wKalBackNaSekoePole As KalBackNaSekoePole, _
                           ByVal wKalBackCistoSprovediFunk As KalBackCistoSprovediFunk, _
                           ByVal wKalBackCistoSprovediPress As KalBackCistoSprovediNesto)
        'Inicializiranje na edit Glavniot Grid

        dsTek = dsDobien
        Me.Controls.Add(dgIzv)
        dgIzv.PerformLayout()
        dgIzv.CaptionVisible = False


        bKalBackNaSekoePole = wKalBackNaSekoePole
        bKalBackCistoSprovediFunk = wKalBackCistoSprovediFunk
        bKalBackNaSekoePress = wKalBackCistoSprovediPress

    End Sub

    ''' <summary>
    ''' The shorter overloads all end in the four-argument Startuvaj, passing Nothing or an empty
    ''' suffix for the omitted arguments.
    ''' </summary>
    Public Overloads Sub Startuvaj()
        Startuvaj(Nothing, "", Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Receives the live table before layout, so the caller can change its rows or columns in
    ''' place.
    ''' </summary>
    Public Delegate Sub FilterTabela(ByVal Tabela As DataTable)

    Public Overloads Sub Startuvaj(ByVal FiltTab As FilterTabela)
        Startuvaj(Nothing, "", FiltTab, Nothing)
    End Sub

    Public Overloads Sub Startuvaj(ByVal SufiksXml As String)
        Startuvaj(Nothing, SufiksXml, Nothing, Nothing)
    End Sub

    Overloads Sub Startuvaj(ByVal acSpremniVrednosti() As Object)
        Startuvaj(acSpremniVrednosti, "", Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Lays out and fills the grid. The filter runs on the live table before the snapshot is taken,
    ''' so a retry starts from the filtered state. A False result from GridSredi only produces a
    ''' message box.
    ''' </summary>
    Public Overloads Sub Startuvaj(ByVal acSpremniVrednosti() As Object, _
                                    ByVal SufiksXml As String, _
                                    ByVal FiltTab As FilterTabela, _
                                    ByVal dsPoinakovOpc As DataSet)
        If Not FiltTab Is Nothing Then
            gTabelata = dsTek.Tables.Item(sImeStProc)
            FiltTab.Invoke(gTabelata)
        End If
        ' Snapshot of the column expressions and rows, taken before IzvrsiPresmetki rewrites
        ' expressions and inserts its computed rows.
        Dim wTabPredPresmetki As DataTable = dsTek.Tables.Item(sImeStProc).Copy()
        Try
            If Not GridSredi(dsTek, dgIzv, sImeStProc, acSpremniVrednosti, SufiksXml, FiltTab) Then
                MsgBox("Try with Print-Preview")
            End If
        Catch vAE As ArithmeticException
            ' On an ArithmeticException the table is put back as it was before the first attempt and
            ' the whole layout is tried once more, without rerunning the filter. A second
            ' ArithmeticException is not caught.
            Dim wTabVrati As DataTable = dsTek.Tables.Item(sImeStProc)
            Dim wKolVrati As DataColumn
            For Each wKolVrati In wTabVrati.Columns
                ' Columns are matched by name, and this undoes the iif wrapping that
                ' IzvrsiPresmetki may already have applied to computed columns.
                wKolVrati.Expression = wTabPredPresmetki.Columns.Item(wKolVrati.ColumnName).Expression
            Next
            ' Drops the opening, subtotal, blank and total rows inserted by the failed attempt,
            ' then reloads the snapshot rows in their original order.
            wTabVrati.Rows.Clear()
            Dim wRedVrati As DataRow
            For Each wRedVrati In wTabPredPresmetki.Rows
                wTabVrati.ImportRow(wRedVrati)
            Next
            If Not GridSredi(dsTek, dgIzv, sImeStProc, acSpremniVrednosti, SufiksXml, FiltTab) Then
                MsgBox("Try with Print-Preview")
            End If
        End Try
    End Sub

    Sub DodajPrazenRed()
        dgIzv.DodajPrazenRed()
    End Sub

    Sub Izbrisi()
        dgIzv.BrisiTabela()
    End Sub

    ''' <summary>
    ''' Needs a completed Startuvaj, because it looks the column up by name in the first table style
    ''' and uses it as a DataGridMojColumnStyle.
    ''' </summary>
    Sub PostaviFontKolona(ByVal ImeKolona As String, ByVal ImeFont As String)
        Dim wKolonaGrid As DataGridMojColumnStyle = _
            dgIzv.TableStyles.Item(0).GridColumnStyles.Item(ImeKolona)

        wKolonaGrid.FontTekIme = ImeFont
    End Sub

    ''' <summary>
    ''' A Nothing format or a width of zero or less leaves that setting unchanged. For example, a
    ''' Sirina of 0 changes only the format.
    ''' </summary>
    Sub PostaviFormatSirKolona(ByVal ImeKolona As String, ByVal FormatStr As String, ByVal Sirina As Integer)
        Dim wKolonaGrid As DataGridMojColumnStyle = _
            dgIzv.TableStyles.Item(0).GridColumnStyles.Item(ImeKolona)
        If Not FormatStr Is Nothing Then
            wKolonaGrid.FormatStr = FormatStr
        End If
        If Sirina > 0 Then
            wKolonaGrid.Width = Sirina
        End If
    End Sub

    ''' <summary>
    ''' Forwards a zero-based row index to the grid's row-stability setup.
    ''' </summary>
    Sub PostaviNestabilno(ByVal wRedNulaBaziran As Integer)
        dgIzv.InicirajKolkuRediciStabilno(wRedNulaBaziran)
    End Sub

    ''' <summary>
    ''' Builds the table style and binds the grid. It returns False when the parameters are not
    ''' found or reading them throws, and True once the style is added. Exceptions raised later, for
    ''' example inside IzvrsiPresmetki, are not caught here and reach Startuvaj.
    ''' </summary>
    Private Function GridSredi(ByVal dsSega As DataSet, _
                               ByVal dgIzvSega As NasDataGrid, _
                               ByVal sImeProc As String, _
                               ByVal acSpremniVrednosti() As Object, _
                               ByVal SufiksXml As String, _
                               ByVal FiltSredi As FilterTabela) As Boolean
        Dim TekStil As New DataGridTableStyle()
        bDataGridIfc = New DataGridIfc()

        gTabelata = dsSega.Tables.Item(sImeProc)

        Dim RedoviIzvestuvajII() As DataGridIfc.RekapIzv
        Dim sImeKodGrupa, sPodrediPo, sImeSubKodGrupa, sImeKoloni, sImeKoloniOpis As String
        Dim sGrupirajPo, sPoleZaSubReport, sVidVrzPodrediBrGrupa As String
        Dim sGrupiZaSumi, sPrazenRedPoGrupa, sPodrediPoRed, sStampajKolonenNaslov As String
        Dim sImeReporta, DaliFormalniCrtici, sImeFakMax, sImeFakMin, wFilterKol, wDefaultMask As String
        Dim nBrGrupirajPo As Integer
        Dim wXMLParamStruct As FormatIzv.XMLParamStru

        Dim CrTabSirSpojSoPodatoci As WTrgP.OfficeExcel.ExcelGenerator.ExcelParamStru
        Dim wFLXGDef As FLXGIfc.FLXGDefinicija
        Dim wFontGridPar As NasDataGrid.FontGrid

        Dim gtfTabFonts As DataGridIfc.SlikiParametri

        dgIzv.PostaviTabela(gTabelata)
        dgIzv.RowHeadersVisible = False

        Me.Font = New Font(TekProm.fontTek, GoleminaFontGrid)
        Dim wFontNum As New Font(TekProm.fontTekNum, GoleminaFontGridNum)
        ' Average character width of the form font. It is passed to NajdiGridParam together with
        ' the style that call fills.
        Dim ProsSirChar As Int32 = NajdiProsSirChar(bVoForma)

        ' A style applies only when its mapping name equals the bound table's name. The cross-tab
        ' table is also named sImeProc, so the same rule holds for it.
        TekStil.MappingName = sImeProc

        Dim sImeStProcXml As String

        Try
            ' For table T and suffix X the parameters are looked up under T_X; an empty suffix
            ' uses the table name alone.
            If SufiksXml = "" Then
                sImeStProcXml = sImeProc
            Else
                sImeStProcXml = sImeProc & "_" & SufiksXml
            End If

            ' Fills TekStil with column styles and returns the settings below through its
            ' arguments. This method then uses the sum grouping, blank-row mode, header mode, the
            ' cross-tab name and type lists, and the grid font.
            If Not bDataGridIfc.NajdiGridParam(gTabelata, sImeStProcXml, _
                                                TekStil, ProsSirChar, dgIzvSega, _
                                                sGrupiZaSumi, sPrazenRedPoGrupa, sStampajKolonenNaslov, _
                                                sImeKodGrupa, sPodrediPo, sImeSubKodGrupa, _
                                                sImeKoloni, sImeKoloniOpis, _
                                                sGrupirajPo, sPoleZaSubReport, sPodrediPoRed, _
                                                sImeReporta, DaliFormalniCrtici, sImeFakMax, sImeFakMin, _
                                                RedoviIzvestuvajII, Nothing, 0, wFilterKol, _
                                                gtfTabFonts, "", "", _
                                                Nothing, Nothing, wXMLParamStruct, _
                                                wFontGridPar, sVidVrzPodrediBrGrupa, _
                                                nBrGrupirajPo, wDefaultMask, _
                                                "", DataGridIfc.SpecKolonaCTAB.Nema, "", "", "", _
                                                CrTabSirSpojSoPodatoci, wFLXGDef, "") Then
                Return False
            End If
            dgIzvSega.FontPostavi(wFontGridPar)
        Catch vE As Exception
            System.Windows.Forms.MessageBox.Show(vE.Message, "GRESKA VO PARAMETRITE NA REPORTOT")
            Return False
        End Try


        ' ! Namesti razni properties za sekoja kolona
        Dim KolG1 As DataGridMojColumnStyle
        ' Every column event goes to this control's handlers. Columns of type S get the text font,
        ' and all other columns get the numeric font.
        For Each KolG1 In TekStil.GridColumnStyles
            AddHandler KolG1.IzbraNesto, AddressOf TojNestoIzbra
            AddHandler KolG1.ResizeKolona, AddressOf TojResizeKolona
            AddHandler KolG1.IzbraFunk, AddressOf TojIzbraFunk
            AddHandler KolG1.BaraBrisenje, AddressOf TojBaraBrisenje
            AddHandler KolG1.BaraInsert, AddressOf TojBaraInsert
            AddHandler KolG1.EvePoleVrednost, AddressOf TojEvePoleVrednost
            AddHandler KolG1.NapustivPole, AddressOf TojNapustivPole
            AddHandler KolG1.StegnaNesto, AddressOf TojStegnaNesto

            If KolG1.KojTipPodatoci = "S" Then
                KolG1.FontTek = Me.Font
            Else
                KolG1.FontTek = wFontNum
            End If
        Next KolG1

        Dim CrTabela As DataTable
        Dim CrRasporedKoloni As DataGridTableStyle

        ' Header mode C asks for a cross-tab. If CrTabRazvij cannot build it, the mode falls back
        ' to S and the original table and style are kept.
        If sStampajKolonenNaslov = "C" Then
            CrTabela = New DataTable(sImeProc)
            CrRasporedKoloni = New DataGridTableStyle()
            If Not CrTabRazvij(dgIzvSega, gTabelata, CrTabela, TekStil, CrRasporedKoloni, _
                               sImeKodGrupa, sPodrediPo, _
                               sImeSubKodGrupa, sImeKoloni, _
                               sImeKoloniOpis, sGrupirajPo, _
                               sPoleZaSubReport, sVidVrzPodrediBrGrupa) Then
                sStampajKolonenNaslov = "S"
            Else
                ' IzvrsiPresmetki tags each row it inserts in xxxsum12, so the cross-tab table
                ' needs that column. On the flat path the source table must already have it.
                CrTabela.Columns.Add("xxxsum12", GetType(String))
                ' Matches the cross-tab table's name, so the style binds to it.
                CrRasporedKoloni.MappingName = sImeProc
                gTabelata = CrTabela
                TekStil = CrRasporedKoloni
            End If
        End If

        IzvrsiPresmetki(gTabelata, TekStil, _
                        sGrupiZaSumi, sPrazenRedPoGrupa, _
                        acSpremniVrednosti, sPodrediPoRed)

        ' Runs after IzvrsiPresmetki, so the row count is read after the calculation
        ' rows have been inserted.
        With dgIzvSega
            ' The cross-tab table is not part of dsSega, so it is bound directly. Otherwise the
            ' grid binds through the data set and the member name.
            If sStampajKolonenNaslov = "C" Then
                .InicirajKolkuRediciStabilno(gTabelata.Rows.Count, gTabelata)
                .SetDataBinding(gTabelata, "")
            Else
                ' Here the row-count setup reads the data set's first table, which need not be the
                ' sImeProc table.
                .InicirajKolkuRediciStabilno(dsSega.Tables.Item(0).Rows.Count, dsSega.Tables.Item(0))
                .DataSource = dsSega
                .DataMember = sImeProc
            End If
            .TableStyles.Add(TekStil)
        End With

        Return True
    End Function

#Region " Handlers za fatenite Izvestuvanja do MiniForma "

    ''' <summary>
    ''' Blocks grid navigation while the overridable action runs. It shows a notice centred on this
    ''' control and pumps messages so the notice paints, then removes it. Afterwards it marks the
    ''' current row unstable so that row redraws. For an 800 by 600 control and a 300 by 100 notice,
    ''' the notice goes to (250, 250).
    ''' </summary>
    Private Sub TojNestoIzbra(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String)
        dgIzv.DozvoliNavigacija = False
        Dim wJaviPor As New JaviPor(JaviPor.OpasNivo.Pregled, bVoForma, JaviPor.JaviDodOpc.Nisto)
        wJaviPor.Location = New Point(CInt(Me.Width / 2) - CInt(wJaviPor.Width / 2), CInt(Me.Height / 2) - CInt(wJaviPor.Height / 2))
        wJaviPor.Javi()
        Application.DoEvents()
        SprovediOdNestoStoIzbra(TekRedNulaBaziran, ImeNaPoleto)
        wJaviPor.Brisi()
        Application.DoEvents()

        If dgIzv.CurrentRowIndex >= 0 Then
            dgIzv.StabilniRedovi(dgIzv.CurrentRowIndex) = NasDataGrid.GridStabilnosti.Nestabilen
        End If
        dgIzv.DozvoliNavigacija = True

    End Sub

    ''' <summary>
    ''' The default action only shows a message; subclasses override it to react when the user picks
    ''' something in a cell.
    ''' </summary>
    Protected Overridable Sub SprovediOdNestoStoIzbra(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String)
        Msg.Kazi("nema-nar-izv")
    End Sub

    ''' <summary>
    ''' Deletion and insertion are left entirely to the grid, and gTabelata is not touched here.
    ''' </summary>
    Private Sub TojBaraBrisenje(ByVal TekRedNulaBaziran As Integer)
        dgIzv.BrisiRed(TekRedNulaBaziran)
    End Sub

    Private Sub TojBaraInsert(ByVal TekRedNulaBaziran As Integer)
        dgIzv.InsertRed(TekRedNulaBaziran)
    End Sub

    ''' <summary>
    ''' Writes the edited text into the same row of gTabelata. An index at or past the row count is
    ''' ignored, and a value the column rejects is dropped silently. AcceptChanges runs either way,
    ''' so the table keeps no pending edits.
    ''' </summary>
    Private Sub TojEvePoleVrednost(ByVal TekRedNulaBaziran As Integer, ByVal ImePole As String, ByVal EveVrednost As String)
        If TekRedNulaBaziran < gTabelata.Rows.Count Then
            Try
                gTabelata.Rows.Item(TekRedNulaBaziran).Item(ImePole) = EveVrednost
            Catch vAE As System.Exception

            End Try
            gTabelata.AcceptChanges()
        End If
    End Sub

    ''' <summary>
    ''' Passes the DataRow at the grid index, so that index must be within gTabelata.
    ''' </summary>
    Private Sub TojNapustivPole(ByVal TekRedNulaBaziran As Integer, ByVal ImePole As String, ByVal VrednostNaPoleto As String)
        bKalBackNaSekoePole.Invoke(gTabelata.Rows.Item(TekRedNulaBaziran), ImePole, VrednostNaPoleto)

    End Sub

    ''' <summary>
    ''' Gives the callback both the row index and the DataRow, along with the field name and its
    ''' text.
    ''' </summary>
    Private Sub TojStegnaNesto(ByVal TekRedNulaBaziran As Integer, ByVal ImePole As String, ByVal VrednostNaPoleto As String)
        If Not (bKalBackNaSekoePress Is Nothing) Then
            bKalBackNaSekoePress.Invoke(TekRedNulaBaziran, ImePole, VrednostNaPoleto, gTabelata.Rows.Item(TekRedNulaBaziran))
        End If
    End Sub

    ''' <summary>
    ''' Uses the same notice pattern as TojNestoIzbra, at a different level and without blocking
    ''' navigation, around the caller's function-key callback. Afterwards it marks the grid unstable
    ''' and invalidates it, so values the callback changed are repainted.
    ''' </summary>
    Private Sub TojIzbraFunk(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String, ByVal MojKey As Keys, ByVal VrednostNaPole As String)
        Dim wJaviPor As New JaviPor(JaviPor.OpasNivo.Opasno, bVoForma, JaviPor.JaviDodOpc.Nisto)
        wJaviPor.Location = New Point(CInt(Me.Width / 2) - CInt(wJaviPor.Width / 2), CInt(Me.Height / 2) - CInt(wJaviPor.Height / 2))
        wJaviPor.Javi()
        Application.DoEvents()
        CistoSprovediFunk(TekRedNulaBaziran, ImeNaPoleto, MojKey, VrednostNaPole, gTabelata.Rows.Item(TekRedNulaBaziran))
        wJaviPor.Brisi()
        Application.DoEvents()
        Refreshiraj()
        dgIzv.Invalidate()
        Application.DoEvents()
    End Sub

#End Region

    ''' <summary>
    ''' Does nothing when PostTekRep passed Nothing for this callback.
    ''' </summary>
    Private Sub CistoSprovediFunk(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String, ByVal MojKey As Keys, ByVal VrednostNaPole As String, ByVal EveRedica As DataRow)
        If Not (bKalBackCistoSprovediFunk Is Nothing) Then
            bKalBackCistoSprovediFunk.Invoke(TekRedNulaBaziran, ImeNaPoleto, MojKey, VrednostNaPole, EveRedica)
        End If


    End Sub

    ''' <summary>
    ''' Uses the same notice pattern around the overridable confirmation step.
    ''' </summary>
    Private Sub SprovediPotvrda()
        Dim wJaviPor As New JaviPor(JaviPor.OpasNivo.Opasno, bVoForma, JaviPor.JaviDodOpc.Nisto)
        wJaviPor.Location = New Point(CInt(Me.Width / 2) - CInt(wJaviPor.Width / 2), CInt(Me.Height / 2) - CInt(wJaviPor.Height / 2))
        wJaviPor.Javi()
        Application.DoEvents()

        CistoSprovediPotvrda()

        wJaviPor.Brisi()
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' The default confirmation only shows a message; subclasses override it.
    ''' </summary>
    Protected Overridable Sub CistoSprovediPotvrda()
        MsgBox("Nema sto da se raboti pri potvrda")
    End Sub

    ''' <summary>
    ''' Measures the 26 capital letters in the form's font and divides by 26. The Single result is
    ''' rounded to Int32 on return, so a measured width of 190 gives 7.3 and returns 7. The Graphics
    ''' object is disposed before the value is returned.
    ''' </summary>
    Protected Function NajdiProsSirChar(ByVal TekForma As Form) As Int32
        Dim g As Graphics = Graphics.FromHwnd(TekForma.Handle)
        Dim pSizeObic As SizeF = g.MeasureString("ABCDEFGHIJKLMNOPQRSTUVWXYZ", TekForma.Font)
        g.Dispose()

        Return (pSizeObic.Width / 26)
    End Function

    ''' <summary>
    ''' Pivots gTabelata into CrTabela and builds CrRasporedKoloni. Each column-key combination
    ''' becomes a group of columns, each row-key value set becomes one row, data columns are spread
    ''' across the groups, and the remaining columns are copied. It returns False, leaving the
    ''' caller on the flat layout, when the row or column keys are blank or when a name list and its
    ''' type list differ in count.
    ''' </summary>
    Private Function CrTabRazvij(ByVal dgIzvSega As NasDataGrid, _
                                 ByVal gTabelata As DataTable, _
                                 ByVal CrTabela As DataTable, _
                                 ByVal NasRasporedKoloni As DataGridTableStyle, _
                                 ByVal CrRasporedKoloni As DataGridTableStyle, _
                                 ByVal CrTabKlucRed As String, _
                                 ByVal CrTabKlucRedTipovi As String, _
                                 ByVal CrTabKlucKol As String, _
                                 ByVal CrTabPodatoci As String, _
                                 ByVal CrTabPodatTipovi As String, _
                                 ByVal CrTabOstPod As String, _
                                 ByVal CrTabOstPodTipovi As String, _
                                 ByVal CrTabKlucKolNaslov As String) As Boolean
        ' ja kreira tabelata CrTabela i nov raspored na kolonite CrRasporedKoloni

        If CrTabKlucRed.Trim = "" OrElse CrTabKlucKol.Trim = "" Then Return False

        ' All name and type arguments are space-separated lists; the column-key names go into
        ' wKlucKoloni.
        Dim wKlucKoloni() As String = CrTabKlucKol.Trim.Split(" ")
        Dim kUBKlucKoloni As Int32 = UBound(wKlucKoloni)
        Dim CrKlucRedovi() As String
        Dim CrPodatoci() As String
        Dim CrPodatTipovi() As String
        Dim CrKlucRediciTipovi() As String
        Dim CrOstanatiPodatoci() As String
        Dim CrOstPodTipovi() As String

        ' Pregled i kreiranje na klucnite vrednosti za kolonite
        Dim i, j, CrKlucKolUB As Integer
        Dim CrTabKlucKolUB As Integer = -1
        ' Distinct column-key combinations in first-seen order. The array starts with 21 slots and
        ' grows by 20 each time it fills, so 21 becomes 41.
        Dim CrTabKlucKolVr(20)() As String
        Dim NoviKlucVr() As String
        Dim BrRedici As Int32

        Dim StaviPodato, DaliValidenRed As Boolean
        Dim TekKlucKol As String
        Dim TekKlucKolKol As String
        Dim RazvijKolKol As DataGridMojColumnStyle

        BrRedici = gTabelata.Rows.Count
        ' Linear scan over the rows. A row adds its trimmed key combination only if no stored
        ' combination matches it in every key column, so key values x, y, x store only x and y.
        For i = 0 To BrRedici - 1
            DaliValidenRed = False

            Dim TekRed As DataRow = gTabelata.Rows(i)

            DaliValidenRed = True
            For CrKlucKolUB = 0 To CrTabKlucKolUB
                StaviPodato = True

                For j = 0 To kUBKlucKoloni
                    If TekRed.Item(wKlucKoloni(j)).ToString.Trim <> CrTabKlucKolVr(CrKlucKolUB)(j) Then
                        StaviPodato = False
                        Exit For
                    End If
                Next
                If StaviPodato Then
                    DaliValidenRed = False
                    Exit For
                End If
            Next

            If DaliValidenRed Then
                ReDim NoviKlucVr(kUBKlucKoloni)
                For j = 0 To kUBKlucKoloni
                    NoviKlucVr(j) = TekRed.Item(wKlucKoloni(j)).ToString.Trim
                Next

                If CrTabKlucKolUB = UBound(CrTabKlucKolVr) Then
                    ReDim Preserve CrTabKlucKolVr(CrTabKlucKolUB + 20)
                End If
                CrTabKlucKolUB = CrTabKlucKolUB + 1
                CrTabKlucKolVr(CrTabKlucKolUB) = NoviKlucVr
            End If

            TekRed = Nothing
        Next

        ' Poimeno kolonite
        CrPodatoci = CrTabPodatoci.Trim.Split(" ")
        CrPodatTipovi = CrTabPodatTipovi.Trim.Split(" ")
        If UBound(CrPodatoci) <> UBound(CrPodatTipovi) Then Return False

        Dim CrPPodUB As Int32 = UBound(CrPodatoci)

        Dim TekNaslovSuf As String
        ' Adds one column per data column per combination, named after the data column plus an
        ' underscore and each key value. With data columns Q V and combinations x and y, this adds
        ' Q_x, V_x, Q_y and V_y.
        For i = 0 To CrTabKlucKolUB
            TekNaslovSuf = ""
            For j = 0 To kUBKlucKoloni
                TekNaslovSuf = TekNaslovSuf & "_" & CrTabKlucKolVr(i)(j)
            Next
            For j = 0 To CrPPodUB
                CrTabela.Columns.Add(CrPodatoci(j) & TekNaslovSuf, DataGridIfc.GridVratiTip(CrPodatTipovi(j)))
            Next
        Next

        CrKlucRedovi = CrTabKlucRed.Trim.Split(" ")
        CrKlucRediciTipovi = CrTabKlucRedTipovi.Trim.Split(" ")
        ' Row keys and their types must pair one to one; otherwise the pivot is abandoned.
        If UBound(CrKlucRedovi) <> UBound(CrKlucRediciTipovi) Then Return False

        Dim CrKlucRedUB As Int32 = UBound(CrKlucRedovi)

        For i = 0 To CrKlucRedUB
            CrTabela.Columns.Add(CrKlucRedovi(i), DataGridIfc.GridVratiTip(CrKlucRediciTipovi(i)))
        Next


        CrOstanatiPodatoci = CrTabOstPod.Trim.Split(" ")
        CrOstPodTipovi = CrTabOstPodTipovi.Trim.Split(" ")
        ' Splitting an empty string yields one empty element. An empty list is therefore reset to
        ' a zero-length array, which also lets it match an empty type list.
        If CrTabOstPod.Trim = "" Then ReDim CrOstanatiPodatoci(-1)
        If CrTabOstPodTipovi.Trim = "" Then ReDim CrOstPodTipovi(-1)
        If UBound(CrOstanatiPodatoci) <> UBound(CrOstPodTipovi) Then Return False

        Dim CrOstPodUB As Int32 = UBound(CrOstanatiPodatoci)

        For i = 0 To CrOstPodUB
            CrTabela.Columns.Add(CrOstanatiPodatoci(i), DataGridIfc.GridVratiTip(CrOstPodTipovi(i)))
        Next

        Dim PlusRedici As Int32 = 0 ' kolku novi redici se dodadeni vo CrTabela
        Dim TekRedica, NovRedica As DataRow

        BrRedici = gTabelata.Rows.Count
        ' Each source row lands in the cross-tab row with equal row-key values, which is created
        ' the first time those values are seen. The remaining columns are overwritten by every
        ' matching row, so the last one wins. Data values go into the columns for the row's own
        ' column-key combination, so two source rows with the same row and column keys leave the
        ' later value.
        For i = 0 To BrRedici - 1
            TekRedica = gTabelata.Rows(i)
            NovRedica = NajdiRedZaKlucot(TekRedica, CrTabela, CrKlucRedovi, CrKlucRedUB, PlusRedici)
            With TekRedica
                If NovRedica Is Nothing Then
                    NovRedica = CrTabela.NewRow
                    For j = 0 To CrKlucRedUB
                        TekKlucKol = CrKlucRedovi(j)
                        NovRedica.Item(TekKlucKol) = .Item(TekKlucKol)
                    Next
                    CrTabela.Rows.Add(NovRedica)
                    PlusRedici = PlusRedici + 1
                End If

                For j = 0 To CrOstPodUB
                    TekKlucKol = CrOstanatiPodatoci(j)
                    NovRedica.Item(TekKlucKol) = .Item(TekKlucKol)
                Next

                TekNaslovSuf = ""
                For j = 0 To kUBKlucKoloni
                    TekNaslovSuf = TekNaslovSuf & "_" & .Item(wKlucKoloni(j)).ToString.Trim
                Next

                For j = 0 To CrPPodUB
                    TekKlucKol = CrPodatoci(j)
                    NovRedica.Item(TekKlucKol & TekNaslovSuf) = .Item(TekKlucKol)
                Next
            End With
        Next

        ' Procesiranje na pocetnite kolona
        Dim dgIndexNovaKolona As Int32 = -1
        Dim gJ As Int32
        ' Builds the new style in the original column order. A data column becomes one style per
        ' combination, headed by its suffix such as _x and copying width, alignment, type and
        ' total settings. Any other style object is moved over unchanged. KolonaVoGridot is
        ' renumbered from 0 across both kinds.
        For Each RazvijKolKol In NasRasporedKoloni.GridColumnStyles
            gJ = System.Array.IndexOf(CrPodatoci, RazvijKolKol.ImeId)
            If (gJ >= 0) Then
                For i = 0 To CrTabKlucKolUB
                    TekNaslovSuf = ""
                    For j = 0 To kUBKlucKoloni
                        TekNaslovSuf = TekNaslovSuf & "_" & CrTabKlucKolVr(i)(j)
                    Next

                    TekKlucKolKol = RazvijKolKol.ImeId & TekNaslovSuf
                    ' These styles are new objects, so they carry none of the event handlers or
                    ' fonts that GridSredi attached earlier; the moved styles keep theirs.
                    Dim RedKol1 As New DataGridMojColumnStyle(False, dgIzvSega, dgIzvSega.DviziDesnoNaEnter, "", "", "")
                    dgIndexNovaKolona = dgIndexNovaKolona + 1
                    With RedKol1
                        .MappingName = TekKlucKolKol
                        .HeaderText = TekNaslovSuf
                        .Width = RazvijKolKol.Width
                        .Alignment = RazvijKolKol.Alignment
                        .NullText = ""
                        .ImeId = TekKlucKolKol
                        .KojTipPodatoci = RazvijKolKol.KojTipPodatoci
                        .KojTipNumeric = "B"
                        .DaliSuma = RazvijKolKol.DaliSuma
                        .Kod = RazvijKolKol.Kod
                        .FormulaTek = RazvijKolKol.FormulaTek
                        .FormulaNaPocSost = RazvijKolKol.FormulaNaPocSost
                        .RTotal = RazvijKolKol.RTotal
                        .OrigPoleZaRTotal = RazvijKolKol.OrigPoleZaRTotal
                        .KolonaVoGridot = dgIndexNovaKolona
                        .PocVr = RazvijKolKol.PocVr
                    End With
                    CrRasporedKoloni.GridColumnStyles.Add(RedKol1)
                Next

            Else
                CrRasporedKoloni.GridColumnStyles.Add(RazvijKolKol)
                dgIndexNovaKolona = dgIndexNovaKolona + 1
                RazvijKolKol.KolonaVoGridot = dgIndexNovaKolona
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Returns the first of the first wKolkuNoviRedici cross-tab rows whose row-key values equal
    ''' TekRed's as strings, or Nothing if none match. These values are compared untrimmed, unlike
    ''' the column keys.
    ''' </summary>
    Private Function NajdiRedZaKlucot(ByVal TekRed As DataRow, _
                                      ByVal CrTabela As DataTable, _
                                      ByVal acKlucRedovi() As String, _
                                      ByVal iUBKlucRedovi As Int32, _
                                      ByVal wKolkuNoviRedici As Int32) As DataRow

        Dim wIAktiven As Int32
        Dim nAktVal As Int32
        Dim vTekIme As String
        Dim NasRed As DataRow = Nothing
        Dim TekRed1 As DataRow

        For wIAktiven = 0 To wKolkuNoviRedici - 1
            Dim DaliPaEJanti As Boolean = True
            TekRed1 = CrTabela.Rows(wIAktiven)
            For nAktVal = 0 To iUBKlucRedovi
                vTekIme = acKlucRedovi(nAktVal)
                If TekRed.Item(vTekIme).ToString <> TekRed1.Item(vTekIme).ToString Then
                    DaliPaEJanti = False
                    Exit For
                End If
            Next
            TekRed1 = Nothing

            If DaliPaEJanti Then
                NasRed = CrTabela.Rows(wIAktiven)
                Exit For
            End If
        Next

        Return NasRed
    End Function


    Private Sub IzvrsiPresmetki(ByVal Tabela As DataTable, _
                                ByVal NasRasporedKoloni As DataGridTableStyle, _
                                ByVal GrupiranjePo As String, _
                                ByVal ForsPrazenRedPoSubGr As String, _
                                ByVal acSpremniVrednosti() As Object, _
                                ByVal PodrediPo As String)

        Dim IdMorESoID() As Boolean
        Dim TekKolProgram As DataGridMojColumnStyle
        Dim nIdSuma(), IdMorDif() As String
        Dim IdMorM(), xxSub() As Decimal
        Dim j As Int32 = -1
        Dim i As Int32

        Dim NMat As Decimal
        Dim ImeKolona As String

        Dim wNewRow, NovNulRed As DataRow


        ' Zemi gi site kolonite- sumi
        For Each TekKolProgram In NasRasporedKoloni.GridColumnStyles
            ' Parallel arrays indexed 0 to j hold the column name, grand accumulator, group
            ' accumulator, running-total flag and source field. With no total columns, j stays -1,
            ' the arrays stay Nothing, and the loops over them do nothing.
            If TekKolProgram.DaliSuma = "D" _
                OrElse TekKolProgram.RTotal = "D" Then
                j = j + 1
                ReDim Preserve nIdSuma(0 To j)
                ReDim Preserve IdMorM(0 To j)
                ReDim Preserve xxSub(0 To j)
                ReDim Preserve IdMorESoID(0 To j)
                ReDim Preserve IdMorDif(0 To j)

                nIdSuma(j) = TekKolProgram.ImeId

                IdMorM(j) = 0
                If TekKolProgram.RTotal = "D" Then
                    IdMorESoID(j) = True
                    IdMorDif(j) = TekKolProgram.OrigPoleZaRTotal
                Else
                    IdMorESoID(j) = False
                End If
            End If
        Next

        ' Builds the opening row. Columns marked PocVr D take their value from acSpremniVrednosti.
        ' A plain column takes the value directly. A computed column, unless FormulaNaPocSost is
        ' D, has its expression wrapped as iif(xxxsum12='I', pc__Name, expression), and the value
        ' goes into column pc__Name, which the table must have. With FormulaNaPocSost D, the
        ' formula also computes that row.
        If Not acSpremniVrednosti Is Nothing Then
            wNewRow = Tabela.NewRow
            wNewRow.Item("xxxsum12") = "I"

            For Each TekKolProgram In NasRasporedKoloni.GridColumnStyles
                ImeKolona = TekKolProgram.ImeId
                If TekKolProgram.PocVr = "D" Then
                    If TekKolProgram.FormulaTek = "" Then
                        StaviPocSost(ImeKolona, acSpremniVrednosti, wNewRow, ImeKolona)
                    ElseIf TekKolProgram.FormulaNaPocSost <> "D" Then
                        Dim ExpNesto As String = Tabela.Columns.Item(ImeKolona).Expression
                        Dim TekNovoIme As String = "pc__" & ImeKolona
                        Tabela.Columns.Item(ImeKolona).Expression = "iif (xxxsum12='I'," & TekNovoIme & "," & ExpNesto & ")"
                        StaviPocSost(ImeKolona, acSpremniVrednosti, wNewRow, TekNovoIme)
                    End If
                End If
            Next

            ' Inserted at index 0 before the totals pass, so the opening values also count toward
            ' the running and grand totals.
            Tabela.Rows.InsertAt(wNewRow, 0)
        End If


        Dim IRed, mIRep As Int32

        Dim TekRedReal As DataRow
        Dim nGrupi, PromBrGrupa As Int32
        Dim TekGrupa() As String


        mIRep = Tabela.Rows.Count
        ' Running-total columns add their source field and write the running value back, so source
        ' values 10, 5 and 7 make the column 10, 15 and 22. Summed columns are only accumulated.
        For IRed = 0 To mIRep - 1
            TekRedReal = Tabela.Rows(IRed)

            For i = 0 To j
                If IdMorESoID(i) Then
                    NMat = Konv.ObjVoDec(TekRedReal.Item(IdMorDif(i)))
                    IdMorM(i) = IdMorM(i) + NMat
                    TekRedReal.Item(nIdSuma(i)) = IdMorM(i)
                Else
                    NMat = Konv.ObjVoDec(TekRedReal.Item(nIdSuma(i)))
                    IdMorM(i) = IdMorM(i) + NMat
                End If
            Next
            TekRedReal = Nothing
        Next

        ' The remembered group starts as all empty strings, so the first row normally counts as a
        ' change. A change closes the previous group with a subtotal when it had more than one
        ' row. Otherwise it adds a blank row only when ForsPrazenRedPoSubGr is D, which also
        ' places a blank row before the first group.
        If GrupiranjePo <> "" Then
            Dim GrupiraPoNiza() As String = GrupiranjePo.Split(" ")
            NulSum(xxSub)
            PromBrGrupa = 0
            nGrupi = UBound(GrupiraPoNiza)
            ReDim TekGrupa(0 To nGrupi)
            InicGrupa(nGrupi, TekGrupa)

            IRed = 0
            Do While IRed <= mIRep - 1
                If Not IstaEGrupata(nGrupi, TekGrupa, GrupiraPoNiza, Tabela.Rows(IRed)) Then
                    If PromBrGrupa > 1 Then
                        Dim VovlekiPrazen As Boolean = True
                        If ForsPrazenRedPoSubGr = "N" Then VovlekiPrazen = False
                        ' Inserted at IRed, before the new group's first row, and IRed and mIRep
                        ' advance by reference. For group values A, A, B, the subtotal goes to
                        ' index 2 and a blank row to 3, and IRed moves to 4, still on the B row.
                        DodajSubTotal(nGrupi, Tabela, TekGrupa, GrupiraPoNiza, NasRasporedKoloni, _
                                      nIdSuma, xxSub, IRed, mIRep, VovlekiPrazen)
                    Else
                        If ForsPrazenRedPoSubGr = "D" Then
                            DodajSubPrazenRed(Tabela, IRed, mIRep)
                        End If
                    End If

                    NulSum(xxSub)
                    PromBrGrupa = 0
                    ' Read at IRed after the insertions, which by then is the first row of the new
                    ' group.
                    PamtiNovaGrupa(nGrupi, TekGrupa, GrupiraPoNiza, Tabela.Rows(IRed))
                End If

                PromBrGrupa = PromBrGrupa + 1
                TekRedReal = Tabela.Rows(IRed)
                For i = 0 To j
                    ' Running-total columns are not added to the group accumulator, so their entry
                    ' stays 0, and that 0 is what subtotal rows show in them.
                    If Not IdMorESoID(i) Then
                        NMat = Konv.ObjVoDec(TekRedReal.Item(nIdSuma(i)))
                        xxSub(i) = xxSub(i) + NMat
                    End If
                Next
                TekRedReal = Nothing
                IRed = IRed + 1
            Loop

            ' Closes the last group at the end of the table, without a blank row.
            If PromBrGrupa > 1 Then
                DodajSubTotal(nGrupi, Tabela, TekGrupa, GrupiraPoNiza, NasRasporedKoloni, nIdSuma, _
                              xxSub, IRed, mIRep, False)
            End If

        End If

        '- ovde treba da se dodade posl red
        NovNulRed = Tabela.NewRow
        NovNulRed.Item("xxxsum12") = "S"

        For Each TekKolProgram In NasRasporedKoloni.GridColumnStyles
            ImeKolona = TekKolProgram.ImeId

            If TekKolProgram.DaliSuma = "D" _
                OrElse TekKolProgram.RTotal = "D" Then
                For i = 0 To j
                    If nIdSuma(i) = ImeKolona Then
                        ' A plain column gets the total directly. Values cannot be assigned to an
                        ' expression column, so a computed column is instead wrapped as
                        ' iif(xxxsum12='S', total, expression). The total is written in invariant
                        ' culture because expressions need a '.' decimal point: 1234,5 in a comma
                        ' culture is written as 1234.5.
                        If TekKolProgram.FormulaTek = "" Then
                            NovNulRed.Item(ImeKolona) = IdMorM(i)
                        Else
                            Dim ExpNesto As String = Tabela.Columns.Item(ImeKolona).Expression
                            Dim nPRstr As String = IdMorM(i).ToString(System.Globalization.CultureInfo.InvariantCulture)

                            Tabela.Columns.Item(ImeKolona).Expression = "iif (xxxsum12='S'," & nPRstr & "," & ExpNesto & ")"
                        End If

                        Exit For
                    End If
                Next
            End If
        Next

        Tabela.Rows.Add(NovNulRed)
    End Sub

    ''' <summary>
    ''' Resets the remembered group to empty strings before the grouping pass.
    ''' </summary>
    Private Shared Sub InicGrupa(ByVal nGrupi As Int32, ByVal acBeseGroup() As String)
        Dim ITo As Int32

        For ITo = 0 To nGrupi
            acBeseGroup(ITo) = ""
        Next

    End Sub

    ''' <summary>
    ''' Remembers the trimmed group values of the row that starts a new group.
    ''' </summary>
    Private Shared Sub PamtiNovaGrupa(ByVal nGrupi As Int32, _
                                      ByVal acBeseGroup() As String, _
                                      ByVal acGrupi() As String, _
                                      ByVal TekRedica As DataRow)
        Dim ITo As Int32

        For ITo = 0 To nGrupi
            acBeseGroup(ITo) = TekRedica.Item(acGrupi(ITo)).ToString.Trim
        Next

    End Sub

    ''' <summary>
    ''' Copies the remembered group values into a subtotal row, so the row shows which group it
    ''' closes.
    ''' </summary>
    Private Shared Sub PrikaziGrupa(ByVal nGrupi As Int32, _
                                    ByVal acBeseGroup() As String, _
                                    ByVal acGrupi() As String, _
                                    ByVal TekRedica As DataRow)
        Dim ITo As Int32

        For ITo = 0 To nGrupi
            TekRedica.Item(acGrupi(ITo)) = acBeseGroup(ITo)
        Next

    End Sub

    ''' <summary>
    ''' Compares trimmed strings, so "A " and "A" count as the same group, and a DBNull value
    ''' matches an empty string.
    ''' </summary>
    Private Shared Function IstaEGrupata(ByVal nGrupi As Int32, _
                                         ByVal acBeseGroup() As String, _
                                         ByVal acGrupi() As String, _
                                         ByVal TekRedica As DataRow) As Boolean
        Dim ITo As Int32

        For ITo = 0 To nGrupi
            If TekRedica.Item(acGrupi(ITo)).ToString.Trim <> acBeseGroup(ITo) Then Return False
        Next

        Return True
    End Function

    ''' <summary>
    ''' acSpremniVrednosti holds name/value pairs at even/odd positions. Names match
    ''' case-insensitively, and the first match is converted to Decimal. For {"a", 100, "b", 5} and
    ''' column B, the value 5 is stored. A trailing name without a value is never read, and no match
    ''' leaves the row unchanged.
    ''' </summary>
    Private Shared Sub StaviPocSost(ByVal wImePole As String, _
                                    ByVal acSpremniVrednosti() As Object, _
                                    ByVal NovRed As DataRow, _
                                    ByVal wVoImeStavi As String)
        Dim wIEdna As Int32 = 0
        Dim wIMax As Int32

        wIMax = UBound(acSpremniVrednosti)
        wImePole = wImePole.ToLower
        Do While wIEdna + 1 <= wIMax
            If acSpremniVrednosti(wIEdna).ToString.ToLower = wImePole Then
                NovRed.Item(wVoImeStavi) = Konv.ObjVoDec(acSpremniVrednosti(wIEdna + 1))
                Exit Do
            End If
            wIEdna = wIEdna + 2
        Loop
    End Sub

    ''' <summary>
    ''' Inserts a P row at wIndex carrying the group values and the group sums for columns without a
    ''' formula; computed columns are left to their expression. Both by-reference counters move past
    ''' the new row, and a blank P row follows when DaliPrazenRed is set.
    ''' </summary>
    Private Shared Sub DodajSubTotal(ByVal nGrupi As Int32, _
                                     ByVal Tabela As DataTable, _
                                     ByVal acBeseGroup() As String, _
                                     ByVal acGrupi() As String, _
                                     ByVal NasRasporedKoloni As DataGridTableStyle, _
                                     ByVal IdSumi() As String, _
                                     ByVal TekSumaSub() As Decimal, _
                                     ByRef wIndex As Int32, _
                                     ByRef wKolku As Int32, _
                                     ByVal DaliPrazenRed As Boolean)
        Dim NovRedicaSumaSub As DataRow
        Dim ImeKolona As String
        Dim uBIdSumi, i As Int32
        Dim TekKolProgram As DataGridMojColumnStyle

        NovRedicaSumaSub = Tabela.NewRow
        NovRedicaSumaSub.Item("xxxsum12") = "P"
        PrikaziGrupa(nGrupi, acBeseGroup, acGrupi, NovRedicaSumaSub)

        If IdSumi Is Nothing Then
            uBIdSumi = -1
        Else
            uBIdSumi = UBound(IdSumi)
        End If

        ' Zemi gi site kolonite- sumi
        For Each TekKolProgram In NasRasporedKoloni.GridColumnStyles
            ImeKolona = TekKolProgram.ImeId
            If TekKolProgram.DaliSuma = "D" _
                OrElse TekKolProgram.RTotal = "D" Then

                For i = 0 To uBIdSumi
                    If IdSumi(i) = ImeKolona Then
                        If TekKolProgram.FormulaTek <> "" Then Exit For
                        NovRedicaSumaSub.Item(ImeKolona) = TekSumaSub(i)
                        Exit For
                    End If
                Next
            End If

        Next

        Tabela.Rows.InsertAt(NovRedicaSumaSub, wIndex)
        wKolku = wKolku + 1
        wIndex = wIndex + 1

        If DaliPrazenRed Then
            DodajSubPrazenRed(Tabela, wIndex, wKolku)
        End If

    End Sub

    ''' <summary>
    ''' Inserts an empty row tagged P and advances both counters, so the caller's loop skips it.
    ''' </summary>
    Private Shared Sub DodajSubPrazenRed(ByVal Tabela As DataTable, ByRef wIndex As Int32, ByRef wKolku As Int32)
        Dim NovRedicaSumaSub As DataRow

        NovRedicaSumaSub = Tabela.NewRow
        NovRedicaSumaSub.Item("xxxsum12") = "P"


        Tabela.Rows.InsertAt(NovRedicaSumaSub, wIndex)
        wKolku = wKolku + 1
        wIndex = wIndex + 1

    End Sub

    ''' <summary>
    ''' Zeros the group accumulators. Nothing is accepted, which is the case when there are no total
    ''' columns.
    ''' </summary>
    Private Shared Sub NulSum(ByVal acSuma() As Decimal)
        Dim wIEdna As Int32
        Dim wIMax As Int32

        If acSuma Is Nothing Then
            wIMax = -1
        Else
            wIMax = UBound(acSuma)
        End If
        For wIEdna = 0 To wIMax
            acSuma(wIEdna) = 0
        Next
    End Sub


    ''' <summary>
    ''' Scroll, visibility, size, click, column resize, and form resize or paint all just mark the
    ''' grid unstable so that it redraws its rows.
    ''' </summary>
    Private Sub dgIzv_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgIzv.Scroll
        Refreshiraj()
    End Sub

    Private Sub dgIzv_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgIzv.VisibleChanged
        Refreshiraj()
    End Sub

    Private Sub dgIzv_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgIzv.Resize
        Refreshiraj()
    End Sub

    Private Sub TojResizeKolona(ByVal KojaKolona As Integer)
        Refreshiraj()
    End Sub


    Private Sub dgIzv_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgIzv.Click
        Refreshiraj()
    End Sub

    Private Sub dgIzvForma_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles bVoForma.Resize
        Refreshiraj()
    End Sub

    Private Sub bVoForma_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles bVoForma.Paint
        Refreshiraj()
    End Sub

    Sub Refreshiraj()
        dgIzv.StabilnoPostavi(NasDataGrid.GridStabilnosti.Nestabilen)
    End Sub

    ''' <summary>
    ''' Refreshes once each time the form's StabilenE flag is cleared, then sets the flag so later
    ''' paints skip the refresh.
    ''' </summary>
    Private Sub dgIzv_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles dgIzv.Paint
        If Not bVoForma.StabilenE Then
            Refreshiraj()
            bVoForma.StabilenE = True
        End If
    End Sub

    ''' <summary>
    ''' GridSredi adds a style mapped to the table name, and a DataGrid rejects a second style with
    ''' the same mapping name. Clear the styles before laying the grid out again; errors from
    ''' clearing are ignored.
    ''' </summary>
    Public Sub ResetGrid()
        Try
            dgIzv.TableStyles.Clear()
        Catch vE As Exception

        End Try
    End Sub


    ''' <summary>
    ''' TojNapustivPole calls this with the edited row, the field name and the field's text.
    ''' </summary>
    Public Delegate Sub KalBackNaSekoePole(ByVal DataRedica As DataRow, ByVal ImePole As String, ByVal VrednostNaPole As String)
    ''' <summary>
    ''' CistoSprovediFunk calls this with the grid row index, the field, the key pressed, the field
    ''' text and the row.
    ''' </summary>
    Public Delegate Sub KalBackCistoSprovediFunk(ByVal TekRedNulaBaziran As Integer, _
                                                 ByVal ImeNaPoleto As String, _
                                                 ByVal MojKey As Keys, _
                                                 ByVal VrednostNaPole As String, _
                                                 ByVal EveRedica As DataRow)

    ''' <summary>
    ''' TojStegnaNesto calls this with the grid row index, the field, the pressed character, and the
    ''' row.
    ''' </summary>
    Public Delegate Sub KalBackCistoSprovediNesto(ByVal TekRedNulaBaziran As Integer, _
                                                  ByVal ImeNaPoleto As String, _
                                                  ByVal MojChar As String, _
                                                  ByVal EveRedica As DataRow)

    Private Sub dgIzv_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles dgIzv.KeyPress
        If e.KeyChar = "+" Then
            MsgBox("QWE")
        End If

    End Sub
End Class
