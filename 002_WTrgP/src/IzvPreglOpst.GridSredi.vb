' Builds and binds the report grid for this form, then handles the column-style events that the
' grid raises later. GridSredi works out the report definition name and reads the grid parameters
' through DataGridIfc.NajdiGridParam into many local settings. It then applies overrides from the
' caller, optionally builds the FLXG filter panel (which can end the setup early), and optionally
' swaps in a crosstab table. After that it assigns column fonts and handlers, runs
' IzvrsiPresmetki, pre-fills columns for some procedures and binds the resulting table. It shares
' form-level state such as gTabelata, bDataGridIfc, dsTek and FLXG_dsTek with the rest of the
' class, and the click handlers call overridable hooks that derived forms fill in.
Imports WTrgP.DataGridIfc
Imports System.Drawing.Color

Partial Public Class IzvPreglOpst
    Inherits System.Windows.Forms.Form

#Region "Zednicko and Declarations"

#End Region

#Region "ZnamePole baritelske procedure za Klik do Dgrid"

#End Region

#Region "FLXG Promenlivi"
#End Region

    ''' <summary>
    ''' Returns False when the parameters cannot be read or an exception occurs while they are
    ''' applied. Returns True either after full binding or early, once the FLXG panel has requested
    ''' the report. acIdSumi is passed by reference straight through to IzvrsiPresmetki. The
    ''' w-prefixed Master arguments, when not empty, replace the matching values read from the
    ''' definition.
    ''' </summary>
    Private Function GridSredi(ByVal dsSega As DataSet, ByVal dgIzvSega As NasDataGrid, ByVal sImeProc As String, ByVal acSpremniVrednosti() As Object, ByVal SufiksXml As String, ByVal xSkrati1Grupi As Boolean, ByRef acIdSumi() As String, ByVal wMasterFilter As String, ByVal wMasterSort As String, ByVal wMasterDetalniRediciGrupa As String, ByVal wMasterSortPoGrupa As String, ByVal wNapredKoloniID As String) As Boolean
        'Sredi na grid-ot

        Dim bRekapIzv() As DataGridIfc.RekapIzv
        Dim bFontKoloni As String
        Dim bIdKol As String
        Dim bDodRed As String
        Dim bSirinaKol As String
        Dim bRotacija As String
        Dim bBordoVoRed As String
        Dim MacSredina As String
        Dim bTemplateNaprasno As String
        Dim bSpecKolona As String
        Dim bKolonaZbir As String
        Dim bFormatSpecial As String
        Dim bDetalniRediciGrupa As String
        Dim bZbirDole As String
        Dim bGrupirana As String  'Dali da zema od Grupirana tabelata
        Dim bFormatOptimal As String
        Dim bCustomSort As String
        Dim bTotalPosle As String
        Dim bFitTo1Str As String
        Dim bJaZemiGridStates As String
        Dim bVisinaZaglavje As Integer
        Dim bFilterData As String
        Dim bFilterDodaj As String
        Dim bFilter2VoRed As String
        Dim bTrendGroup As String
        Dim bDenovi As String
        Dim bFontGrid As NasDataGrid.FontGrid
        Dim dgTableStylesCTab As DataGridTableStyle
        Dim Ctab As DataTable
        Dim bImetDef As String
        Dim bFLXG_KopirajProvereniVred As Boolean
        Dim dgTableStyles As New DataGridTableStyle
        Dim DefaultBukvata As Integer = 11
        Dim sFontIme As String
        Dim _Linija As String = ""
        ' gTabelataOrig keeps a reference to the procedure's own table, because gTabelata may
        ' later be replaced by the crosstab table CTab.
        gTabelata = dsSega.Tables(sImeProc)
        gTabelataOrig = gTabelata

        'Pr pocetok bez navigacija za da ne trepka
        dgIzv.RowHeadersVisible = False

        ' The form font must be set before NajdiProsSirChar(Me) runs, since that method measures
        ' text with the form's current font. The resulting average character width is then handed
        ' to NajdiGridParam for column sizing.
        Me.Font = New Font(TekProm.fontTek, DefaultBukvata)
        Dim fontBrojki As New Font(TekProm.fontTekNum, DefaultBukvata)
        Dim ProsSir As Integer = NajdiProsSirChar(Me)
        bProsecnaSirinaChar = ProsSir

        bDataGridIfc = New DataGridIfc
        Dim kN As Integer = gTabelata.Columns.Count

        Try
            ' Resolves the definition name. The InStr test is case-sensitive. For SufiksXml
            ' "udf_Abc" the name becomes "Abc", because Replace strips every "udf_" occurrence. An
            ' empty suffix gives sImeProc, and suffix "X" gives sImeProc & "_X".
            If InStr(SufiksXml, "udf_", CompareMethod.Binary) > 0 Then
                bImetDef = Replace(SufiksXml, "udf_", "")
            Else
                If SufiksXml = "" Then
                    bImetDef = sImeProc
                Else
                    bImetDef = sImeProc & "_" & SufiksXml
                End If
            End If

            ' The language-specific name is tried first and the firm-specific name second, so the
            ' firm lookup works on a name that the language step may already have changed.
            If Zemi.JazikIzv <> "MK" Then
                ProbajDrugoImeJAZIK(Zemi.JazikIzv, bImetDef)
            End If

            ProbajDrugoImeFirma(TekParam.FirmaXML, bImetDef)

            bImeXml = bImetDef

            ' The trend lookup only runs when a trend dataset exists. bTrendGroup is cleared first
            ' so that a group left over from earlier does not trigger SrediTabelaTrend.
            If Not dsTrend Is Nothing Then
                bTrendGroup = ""
                'Sredi Trend
                bDataGridIfc.NajdiGridTrend(gTabelata, bImetDef, bTrendGroup)
                If bTrendGroup <> "" Then
                    Me.SrediTabelaTrend(bTrendGroup.Trim, kN)
                End If
            End If

            ' The flag is set only when FLXG is active and no FLXG copy of dsTek exists yet. It
            ' later controls whether the column list is copied and whether the FLXG panel is
            ' built.
            bFLXG_KopirajProvereniVred = False
            If TekParam.FLXGAkt Then
                If FLXG_dsTek Is Nothing Then
                    bFLXG_KopirajProvereniVred = True
                    FLXG_dsTek = dsTek.Copy
                End If
            End If

            ' A single call fills nearly every b-prefixed setting used below, plus several
            ' form-level fields. If it returns False, setup stops before any data processing or
            ' binding.
            If Not bDataGridIfc.NajdiGridParam(gTabelata, bImetDef, dgTableStyles, ProsSir, _
            dgIzvSega, bGrupirana, bZbirDole, bFormatOptimal, bSirinaKol, bRotacija, bFontKoloni, bSpecKolona, bIdKol, MacSredina, bTemplateNaprasno, _
            bCustomSort, bDetalniRediciGrupa, bFormatSpecial, bBordoVoRed, bTotalPosle, bRekapIzv, macTekstPosle, ZgolFontTocki, bFitTo1Str, bSlikiParam, bTrendGroup, bDenovi, bacOpcKoloni, bacNevidliviKoloni, bXMLParam, bFontGrid, bDodRed, bVisinaZaglavje, bKolonaZbir, bJaZemiGridStates, bSpecKolonaCR, bFilterData, bFilter2VoRed, bFilterDodaj, bExcelParam, FLXGDef, _Linija) Then
                Return False
            Else
                Me.DodatnaObrabVoDataSet(dsTek, sImeStProc)
                ' A non-empty _Linija from the definition becomes the window caption and both
                ' report titles.
                If _Linija <> "" Then
                    Me.Text = _Linija
                    sNslRep = _Linija
                    NslRepLW = _Linija
                End If
            End If

            ' Master values from the caller take precedence over the filter, sort and detail-row
            ' settings read from the definition.
            If wMasterFilter <> "" Then
                bFilterData = wMasterFilter
            End If
            If wMasterSort <> "" Then
                bCustomSort = wMasterSort
            End If
            If wMasterDetalniRediciGrupa <> "" Then
                bDetalniRediciGrupa = wMasterDetalniRediciGrupa
            End If

            If FLXGDef.FLXG_Ima Then
                If bFLXG_KopirajProvereniVred = True Then
                    ' The column list is copied before NapredKolonaGrid and
                    ' IscistiNeGrupniKoloniGrid receive bDataGridIfc.KoloniZaLW below.
                    ReDim FLXG_KoloniZaLW(bDataGridIfc.KoloniZaLW.Length - 1)
                    Array.Copy(bDataGridIfc.KoloniZaLW, FLXG_KoloniZaLW, bDataGridIfc.KoloniZaLW.Length)
                End If
            End If

            If wNapredKoloniID <> "" Then
                DataGridIfc.NapredKolonaGrid(dgTableStyles, wNapredKoloniID, bDataGridIfc.KoloniZaLW)
            End If

            ' For a grouped view without detail rows, when XmlRep_ZbirnoInteli is "D", bottom
            ' totals are switched off and the non-group columns are cleared from the style.
            If bGrupirana <> "" AndAlso bDetalniRediciGrupa = "N" Then
                If TekParam.XmlRep_ZbirnoInteli = "D" Then
                    bZbirDole = "N"
                    DataGridIfc.IscistiNeGrupniKoloniGrid(dgTableStyles, bGrupirana, bDataGridIfc.KoloniZaLW)
                End If
            End If


            Me.AnalizaSpecKolonaCR(bSpecKolona)

            If FLXGDef.FLXG_Ima Then
                If bFLXG_KopirajProvereniVred = True Then
                    dgIzv.FabrickaPaintLogikaOdGrid = True
                    Me.Sredi_FLXG_KontrVredn()
                    ' The panel is placed 2 pixels below btnExcel, and the top panel grows by the
                    ' FLXG panel height to make room for it.
                    pFLXG.NacrtajPanel(pnlFLXG, FLXGDef, 2, btnExcel.Top + btnExcel.Height + 2, 0, 0, dsTek, bFLXG_KontrVredn)
                    pnlGore.Height += pFLXG.FLXG_VisinaPanel
                    pnlGore.Controls.Add(pnlFLXG)

                    pFLXG_StaviParam()
                    ' When control values exist, the report is requested from the panel and
                    ' GridSredi returns True here. Font, crosstab, calculation and binding steps
                    ' below are then skipped.
                    If Not bFLXG_KontrVredn Is Nothing Then
                        pFLXG_BaraIzvestaj()
                        Return True
                    End If
                End If
            End If

            ' A positive whole-grid point size from bSlikiParam overrides the font description in
            ' bFontGrid.
            If bSlikiParam.FontGridCelTocki > 0 Then
                dgIzvSega.Font = New Font(TekProm.fontTek, bSlikiParam.FontGridCelTocki)
            Else
                dgIzvSega.FontPostavi(bFontGrid)
            End If

        Catch ex As Exception
            ' Any exception during the parameter stage is shown to the user, and the setup reports
            ' failure.
            MessageBox.Show(ex.Message, "GRESKA VO PARAMETRITE NA REPORTOT")
            Return False
        End Try

        ' The trend merge runs outside the Try block, after the parameters and trend group are
        ' known.
        If bTrendGroup.Trim <> "" AndAlso Not dsTrend Is Nothing Then
            TrendMerge(bTrendGroup.Trim, bDenovi.Trim, kN)
        End If

        ' Format "C" builds a crosstab into a new table named CTab inside dsTek. If CrTabRazvij
        ' fails, the format falls back to "S" and the original table is kept. On success,
        ' gTabelata and the table style are swapped, so IzvrsiPresmetki and the binding below work
        ' on CTab.
        If bFormatOptimal = "C" Then
            Ctab = New DataTable
            dgTableStylesCTab = New DataGridTableStyle
            Ctab.TableName = "CTab"
            dsTek.Tables.Add(Ctab)

            If Not CrTabRazvij(dgIzvSega, gTabelata, Ctab, dgTableStyles, dgTableStylesCTab, bSirinaKol, bRotacija, bFontKoloni, bSpecKolona, bIdKol, MacSredina, bTemplateNaprasno, bFormatSpecial, bBordoVoRed, ProsSir, bDodRed, bKolonaZbir) Then
                bFormatOptimal = "S"
            Else
                gTabelata = Ctab
                dgTableStyles = dgTableStylesCTab

                Me.DodatnaObrabVoDataSetCTAB(gTabelata, sImeStProc, dgTableStyles, bDataGridIfc.KoloniZaLW)
            End If
        End If

        'Namesti ja golemina na slovata
        '------------------------------------------------------
        Dim dgTb As DataGridMojColumnStyle
        ' Every column style must be a DataGridMojColumnStyle, or this loop throws an invalid
        ' cast. Each style gets the three event handlers. When no font name is set, the font is
        ' fontTek for "S" columns and fontTekNum for all others. The size is FontGolemina when it
        ' is positive, otherwise 11.
        For Each dgTb In dgTableStyles.GridColumnStyles
            AddHandler dgTb.IzbraNesto, AddressOf Me.TojNestoIzbra
            AddHandler dgTb.ResizeKolona, AddressOf Me.TojResizeKolona
            AddHandler dgTb.IzbraFunk, AddressOf Me.TojIzbraFunk
            sFontIme = dgTb.FontIme
            If sFontIme.Trim = "" Then
                If dgTb.KojTipPodatoci = "S" Then
                    sFontIme = TekProm.fontTek
                Else
                    sFontIme = TekProm.fontTekNum
                End If
            End If
            If dgTb.FontGolemina > 0 Then
                dgTb.FontTek = New Font(sFontIme, dgTb.FontGolemina)
            Else
                dgTb.FontTek = New Font(sFontIme, DefaultBukvata)
            End If
        Next

        ' Calculations run after the fonts are set and after any crosstab swap, so they see the
        ' final table and column styles.
        IzvrsiPresmetki(gTabelata, dgTableStyles, bGrupirana, bZbirDole, acSpremniVrednosti, bTotalPosle, acIdSumi, bCustomSort, bDetalniRediciGrupa, bRekapIzv, bFitTo1Str, bJaZemiGridStates, bFilterData, bFilter2VoRed, bFilterDodaj, wMasterSortPoGrupa)

        ' This name comparison is case-sensitive, unlike the later branches, which compare
        ' lowercased names.
        If sImeProc = "sp_TopLista_Komerc" Then

            Dim ii As Integer
            Dim dgRowP As DataRow
            Dim Vred As Decimal
            Dim bOpt As Decimal
            For ii = 0 To gTabelata.Rows.Count - 1
                dgRowP = gTabelata.Rows(ii)
                ' When TekParam.ImePret matches this value, nar1 is copied from Prodazba_Za1.
                ' Otherwise nar1 becomes the shortfall against OptZal.
                If TekParam.ImePret = "TORVEREL" Then
                    Vred = Konv.ObjVoDec(dgRowP.Item("Prodazba_Za1"))
                    dgRowP.Item("nar1") = Vred
                Else

                    ' A failed conversion of OptZal counts as 0, so that row is left unchanged.
                    Try
                        bOpt = Konv.ObjVoInt(dgRowP.Item("OptZal"))
                    Catch
                        bOpt = 0
                    End Try
                    If bOpt > 0 Then
                        'Vredosta da bide kolicina na dopolnuvanje
                        Vred = bOpt - Konv.ObjVoDec(dgRowP.Item("Zaliha1"))
                        If Vred > 0 Then
                            dgRowP.Item("nar1") = Vred
                        End If
                    End If
                End If
            Next

        ElseIf sImeProc.ToLower = "sp_speciosvirman" Then
            Dim bPobarPlak As Decimal
            Dim sMarkDokZaVn As String
            Dim ii As Integer
            Dim dgRowP As DataRow

            bPobarPlak = 0
            sMarkDokZaVn = TekParam.ZemiStr("MarkDokZaAvtVnIzvod")
            ' Only when the MarkDokZaAvtVnIzvod parameter is "D" are rows with a positive CPobar
            ' and a non-blank Sifra_Kup pre-marked. Such a row gets iznplak set to CPobar and ok
            ' set to "+".
            If sMarkDokZaVn = "D" Then
                For ii = 0 To gTabelata.Rows.Count - 1
                    dgRowP = gTabelata.Rows(ii)
                    bPobarPlak = Konv.ObjVoDec(dgRowP.Item("CPobar"))
                    If bPobarPlak > 0 AndAlso Konv.ObjVoStr(dgRowP.Item("Sifra_Kup")).Trim <> "" Then
                        dgRowP.Item("iznplak") = bPobarPlak
                        dgRowP.Item("ok") = "+"
                    End If
                Next
            End If

        ElseIf sImeProc.ToLower = "sp_rabnal_suroviniposostav" Then
            Dim ii As Integer
            Dim dgRowP As DataRow
            Dim Vred As Decimal
            ' Copies VkKolic into nar1 on every row.
            For ii = 0 To gTabelata.Rows.Count - 1
                dgRowP = gTabelata.Rows(ii)
                Vred = Konv.ObjVoDec(dgRowP.Item("VkKolic"))
                dgRowP.Item("nar1") = Vred
            Next
        ElseIf sImeProc.ToLower = "sp_stavr_prom_art_n" Then
            Dim ii As Integer
            Dim dgRowP As DataRow
            Dim TekIzl, Vred As Decimal
            Dim UgaName As Integer
            Dim bPolnaZaMnogu As Boolean = False

            ' Reading nar1 from row 0 serves as a probe. If there are no rows or the conversion
            ' fails, the exception leaves bPolnaZaMnogu False and the loop is skipped.
            Try
                dgRowP = gTabelata.Rows(0)
                TekIzl = Konv.ObjVoDec(dgRowP.Item("nar1"))
                bPolnaZaMnogu = True
            Catch ex As Exception

            End Try

            If bPolnaZaMnogu Then
                For ii = 0 To gTabelata.Rows.Count - 1
                    dgRowP = gTabelata.Rows(ii)
                    Vred = Konv.ObjVoDec(dgRowP.Item("Tek_Izlez"))

                    UgaName = Konv.ObjVoInt(dgRowP.Item("ImaKomerc"))
                    ' Rounds Tek_Izlez to a multiple of ImaKomerc using Math.Round's default
                    ' banker's rounding. For example, 17 with ImaKomerc 6 gives 2.83, which rounds
                    ' to 3, so the result is 18. 15 with ImaKomerc 6 gives 2.5, which rounds to 2,
                    ' so the result is 12.
                    If UgaName > 0 Then
                        Vred = Math.Round(Vred / UgaName, 0) * UgaName
                    End If


                    If Vred > 0 Then
                        dgRowP.Item("nar1") = Vred
                    End If
                Next
            End If
        ElseIf sImeProc.ToLower = "sp_specpob" Then
            Dim ii As Integer
            Dim dgRowP As DataRow
            Dim PromIz As Decimal
            ' Sums Pobaruva minus Dolzi over the ten bucket columns. Each bucket has its own Try,
            ' so a missing or unconvertible bucket only drops that term. For example, 100 - 40 in
            ' bucket 10 plus 0 - 25 in bucket 30, with the others missing, gives iznplak = 35.
            For ii = 0 To gTabelata.Rows.Count - 1
                dgRowP = gTabelata.Rows(ii)
                PromIz = 0
                Try
                    PromIz += Konv.ObjVoDec(dgRowP.Item("Pobaruva_-2")) - Konv.ObjVoDec(dgRowP.Item("Dolzi_-2"))
                Catch ex As Exception
                End Try
                Try
                    PromIz += Konv.ObjVoDec(dgRowP.Item("Pobaruva_10")) - Konv.ObjVoDec(dgRowP.Item("Dolzi_10"))
                Catch ex As Exception
                End Try
                Try
                    PromIz += Konv.ObjVoDec(dgRowP.Item("Pobaruva_20")) - Konv.ObjVoDec(dgRowP.Item("Dolzi_20"))
                Catch ex As Exception
                End Try
                Try
                    PromIz += Konv.ObjVoDec(dgRowP.Item("Pobaruva_30")) - Konv.ObjVoDec(dgRowP.Item("Dolzi_30"))
                Catch ex As Exception
                End Try
                Try
                    PromIz += Konv.ObjVoDec(dgRowP.Item("Pobaruva_45")) - Konv.ObjVoDec(dgRowP.Item("Dolzi_45"))
                Catch ex As Exception
                End Try
                Try
                    PromIz += Konv.ObjVoDec(dgRowP.Item("Pobaruva_60")) - Konv.ObjVoDec(dgRowP.Item("Dolzi_60"))
                Catch ex As Exception
                End Try
                Try
                    PromIz += Konv.ObjVoDec(dgRowP.Item("Pobaruva_70")) - Konv.ObjVoDec(dgRowP.Item("Dolzi_70"))
                Catch ex As Exception
                End Try
                Try
                    PromIz += Konv.ObjVoDec(dgRowP.Item("Pobaruva_80")) - Konv.ObjVoDec(dgRowP.Item("Dolzi_80"))
                Catch ex As Exception
                End Try
                Try
                    PromIz += Konv.ObjVoDec(dgRowP.Item("Pobaruva_90")) - Konv.ObjVoDec(dgRowP.Item("Dolzi_90"))
                Catch ex As Exception
                End Try
                Try
                    PromIz += Konv.ObjVoDec(dgRowP.Item("Pobaruva_120")) - Konv.ObjVoDec(dgRowP.Item("Dolzi_120"))
                Catch ex As Exception
                End Try
                Try
                    dgRowP.Item("iznplak") = PromIz
                Catch ex As Exception

                End Try
            Next
        ElseIf sImeProc = "sp_ZemiFaktZaPrijava" Then
            Dim ii As Integer
            Dim dgRowP As DataRow
            Dim PromIz As Decimal
            ' Copies Iznos into cIznos on every row, converted through Konv.ObjVoDec.
            For ii = 0 To gTabelata.Rows.Count - 1
                dgRowP = gTabelata.Rows(ii)
                PromIz = Konv.ObjVoDec(dgRowP.Item("Iznos"))
                dgRowP.Item("cIznos") = PromIz
            Next
        End If
        ' Chooses the bound table. Without a custom sort it is "Grupirana" for a grouped view
        ' without detail rows, "CTab" for a crosstab, and otherwise sImeProc. With a custom sort
        ' it is "Grupirana" or "Podredena". Each chosen name must exist as a table in dsSega, and
        ' the table style's MappingName is set to match it.
        With dgIzvSega
            .DataSource = dsSega

            If bVisinaZaglavje > 0 Then
                .ColumnHeaderHeight = bVisinaZaglavje
            End If

            If bCustomSort = "" Then
                If bGrupirana <> "" AndAlso bDetalniRediciGrupa = "N" Then
                    .DataMember = "Grupirana"
                    .InicirajKolkuRediciStabilno(dsSega.Tables(.DataMember).Rows.Count, dsSega.Tables(.DataMember))
                    dgTableStyles.MappingName = .DataMember
                ElseIf bFormatOptimal = "C" Then
                    .DataMember = "CTab"
                    .InicirajKolkuRediciStabilno(dsSega.Tables(.DataMember).Rows.Count, dsSega.Tables(.DataMember))
                    dgTableStyles.MappingName = .DataMember
                Else
                    ' In this branch the row-count initialisation reads the first table of dsSega
                    ' by position, not by the name bound on the next line.
                    .InicirajKolkuRediciStabilno(dsSega.Tables(0).Rows.Count, dsSega.Tables(0))
                    .DataMember = sImeProc
                    dgTableStyles.MappingName = sImeProc
                End If
            Else
                If bGrupirana <> "" AndAlso bDetalniRediciGrupa = "N" Then
                    .DataMember = "Grupirana"
                    .InicirajKolkuRediciStabilno(dsSega.Tables(.DataMember).Rows.Count, dsSega.Tables(.DataMember))
                    dgTableStyles.MappingName = .DataMember
                Else
                    .DataMember = "Podredena"
                    .InicirajKolkuRediciStabilno(dsSega.Tables(.DataMember).Rows.Count, dsSega.Tables(.DataMember))
                    dgTableStyles.MappingName = .DataMember
                End If
            End If

            .TableStyles.Add(dgTableStyles)
            ' TabelaZaLW records the table that is actually bound, which may be the grouped,
            ' sorted or crosstab table rather than the procedure's own table.
            TabelaZaLW = dsSega.Tables(.DataMember)

        End With

        Try
            ' Title labels with no items are hidden. Any error while checking them is ignored, so
            ' binding still counts as successful.
            If lblNaslovGrid1.Items.Count = 0 Then
                lblNaslovGrid1.Visible = False
            End If
            If lblNaslovGrid2.Items.Count = 0 Then
                lblNaslovGrid2.Visible = False
            End If
        Catch exx As Exception

        End Try

        Return True
    End Function

    ''' <summary>
    ''' Handles a selection raised by a column style. Navigation is blocked and a centred notice is
    ''' shown while the overridable action runs. The grid is then refreshed, and the form closes if
    ''' the close flag was set.
    ''' </summary>
    Private Sub TojNestoIzbra(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String)
        dgIzv.DozvoliNavigacija = False

        Dim f4 As New JaviPor(JaviPor.OpasNivo.Pregled, Me, JaviPor.JaviDodOpc.Nisto)
        Dim p4 As System.Drawing.Point
        ' Centres the notice on the form. For example, a form 800 wide and a notice 300 wide give
        ' x = 400 - 150 = 250.
        p4 = New System.Drawing.Point(CInt(Me.Width / 2) - CInt(f4.Width / 2), CInt(Me.Height / 2) - CInt(f4.Height / 2))
        f4.Location = p4
        f4.Javi()
        Application.DoEvents()
        Dim ID_DOK As Integer
        ' The value in column 0 of the chosen row is converted to an integer ID. That ID is passed
        ' as the first argument of SprovediOdNestoStoIzbra, so the parameter named
        ' TekRedNulaBaziran receives the ID, not the row index.
        ID_DOK = Konv.ObjVoInt(dgIzv.Item(TekRedNulaBaziran, 0))
        SprovediOdNestoStoIzbra(ID_DOK, ImeNaPoleto)
        f4.Brisi()
        Application.DoEvents()

        dgIzv.DozvoliNavigacija = True

        Me.Refreshiraj()
        dgIzv.Invalidate()
        Application.DoEvents()

        If bZatvGridKogaIzbraNesto Then
            Me.Close()
        End If

		' The close flag is cleared after each selection, so a later selection closes the form
		' only if the flag is set again.
		IzvPreglOpst.bZatvGridKogaIzbraNesto = False
    End Sub

    ''' <summary>
    ''' The default only reports through Msg.Por. Derived forms override it to act on the chosen ID
    ''' and field name.
    ''' </summary>
    Protected Overridable Sub SprovediOdNestoStoIzbra(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String)
        Msg.Por("NemaNarIzv")
    End Sub

    ''' <summary>
    ''' Same pattern as TojNestoIzbra but with the Opasno notice level, and the pressed key is
    ''' passed on. It neither toggles navigation nor closes the form.
    ''' </summary>
    Private Sub TojIzbraFunk(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String, ByVal MojKey As Keys, ByVal VrednostNaPoleto As String)
        Dim f44 As New JaviPor(JaviPor.OpasNivo.Opasno, Me, JaviPor.JaviDodOpc.Nisto)
        Dim p44 As System.Drawing.Point
        p44 = New System.Drawing.Point(CInt(Me.Width / 2) - CInt(f44.Width / 2), CInt(Me.Height / 2) - CInt(f44.Height / 2))
        f44.Location = p44
        f44.Javi()
        Application.DoEvents()
        CistoSprovediFunk(TekRedNulaBaziran, ImeNaPoleto, MojKey)
        f44.Brisi()
        Application.DoEvents()

        Me.Refreshiraj()
        dgIzv.Invalidate()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Empty by default, so key-driven functions do nothing unless a derived form overrides this.
    ''' </summary>
    Protected Overridable Sub CistoSprovediFunk(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String, ByVal MojKey As Keys)
    End Sub

    ''' <summary>
    ''' Shows the notice around CistoSprovediPotvrda. Unlike the other handlers, it does not refresh
    ''' the grid afterwards.
    ''' </summary>
    Private Sub SprovediPotvrda()
        Dim f4 As New JaviPor(JaviPor.OpasNivo.Opasno, Me, JaviPor.JaviDodOpc.Nisto)
        Dim p4 As System.Drawing.Point
        p4 = New System.Drawing.Point(CInt(Me.Width / 2) - CInt(f4.Width / 2), CInt(Me.Height / 2) - CInt(f4.Height / 2))
        f4.Location = p4
        f4.Javi()
        Application.DoEvents()
        CistoSprovediPotvrda()
        f4.Brisi()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The default only tells the user there is nothing to confirm.
    ''' </summary>
    Protected Overridable Sub CistoSprovediPotvrda()
        MsgBox("Nema sto da se raboti pri potvrda")
    End Sub

    ''' <summary>
    ''' Returns the average width of one uppercase letter in the form's current font. It measures
    ''' the 26 letters together and divides the width by 26, so a measured width of 260 gives 10.
    ''' CInt rounds the result to a whole number.
    ''' </summary>
    Protected Function NajdiProsSirChar(ByVal TekForma As Form) As Integer
        Dim abc As String
        abc = "ABCDEFGHIJKLMNOPQRSTUVWXYZ"

        ' The Graphics object comes from the window handle and is disposed right after the single
        ' measurement, before the division.
        Dim grGraf As Graphics = System.Drawing.Graphics.FromHwnd(TekForma.Handle)
        Dim stLowercase As SizeF = grGraf.MeasureString(abc, TekForma.Font)
        grGraf.Dispose()

        NajdiProsSirChar = CInt(stLowercase.Width / abc.Length)

    End Function

End Class
