' A report preview form that shows a stored procedure's result in a grid and lets the user
' refilter, chart, total, print and export it. When the filter panel asks for a new report,
' FLXG_Izvestaj either rebuilds grouping and ordering over a copy of the cached FLXG_dsTek, or
' goes through pFLXG_RefreshOdBaza and OdnovoStartuvaj. That second path closes this form and
' opens a new one that re-runs the same select command with new dates. The last applied filter
' strings (the FLXG_Bese* fields) are kept between requests, so an unchanged request does nothing.
' For sp_stavr_kart_art, ZemiPocetnaSostojbaSqlCmd and ProveriSpremniVrednosti fetch
' opening-balance totals and hand them to the new form as prepared values. DodajNovRow,
' ZalepiEdnoDoDrugoRow and the ResiOdnosPoslDveKoloni pair build prefixed per-period columns and a
' percentage change between the last two of them.
Imports System.Xml
Imports WTrgP.Konv
Imports WTrgP.DajBroj
Imports WTrgP.DajDatum
Imports WTrgP.Ogranicuvac
Imports WTrgP.PodTab
Imports WTrgP.Zaokruzuvac
Imports WTrgP.DatVre
Imports WTrgP.GridTabela
Imports WTrgP.RabotniNazivi
Imports WTrgP.OfficeExcel.ExcelGenerator

Imports CrystalDecisions.CrystalReports.Engine

Imports System.Data.SqlClient

Partial Public Class IzvPreglOpst
    Inherits System.Windows.Forms.Form


#Region "Deklaracija na DataGrid polinja na ekran"


    ''' <summary>
    ''' Stores the caller's array reference and lowercases each entry in place, so the caller's own
    ''' array is changed too; Nothing is stored without error.
    ''' </summary>
    Public WriteOnly Property OpcKoloniSet() As String()
        Set(ByVal Value() As String)
            bacOpcKoloni = Value
            If Not bacOpcKoloni Is Nothing Then
                For i As Int32 = 0 To bacOpcKoloni.Length - 1
                    bacOpcKoloni(i) = bacOpcKoloni(i).ToLower()
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same handling as OpcKoloniSet: the entries are lowercased in place in the caller's array,
    ''' and Nothing is accepted.
    ''' </summary>
    Public WriteOnly Property NevidliviKoloniSet() As String()
        Set(ByVal Value() As String)
            bacNevidliviKoloni = Value
            If Not bacNevidliviKoloni Is Nothing Then
                For i As Int32 = 0 To bacNevidliviKoloni.Length - 1
                    bacNevidliviKoloni(i) = bacNevidliviKoloni(i).ToLower()
                Next
            End If
        End Set
    End Property

#End Region

#Region "Kreiranje .XML dokument/datoteka"

    ''' <summary>
    ''' Write-only; FLXG_Izvestaj fills a fresh XMLParamStru and assigns it here just before calling
    ''' CistoStartuvaj.
    ''' </summary>
    Public WriteOnly Property XMLParam() As FormatIzv.XMLParamStru
        Set(ByVal Value As FormatIzv.XMLParamStru)
            bXMLParam = Value
        End Set
    End Property

#End Region

#Region "Kreiranje .XLS/.XLSX dokument/datoteka"

    ''' <summary>
    ''' Write-only store of the Excel export parameters into bExcelParam.
    ''' </summary>
    Public WriteOnly Property ExcelParamOpc() As ExcelParamStru
        Set(ByVal Value As ExcelParamStru)
            bExcelParam = Value
        End Set
    End Property

#End Region


    ''' <summary>
    ''' Appends one new row to NoviRows, using wKolkuNoviRows as the running count. Key columns are
    ''' copied by ordinal, general fields by name, and normal columns into names with wPrefix in
    ''' front. For example, with prefix "P1_" and normal column "Kol", the source's "Kol" lands in
    ''' "P1_Kol".
    ''' </summary>
    Private Sub DodajNovRow(ByVal NovaTab As DataTable, ByVal iTekOd As Int32, ByVal OdRows() As DataRow, ByRef wKolkuNoviRows As Int32, ByRef NoviRows() As DataRow, ByVal wacTrendKlucInt() As Int32, ByVal wTrendKlucKolku As Int32, ByVal wPrefix As String, ByVal wKolkuKoloni As Int32, ByVal wacNormalColumns() As String, ByVal wKolkuNormalColumns As Int32, ByVal wacTrendOpstiPolinja() As String, ByVal wTrendOpstiPolinjaKolku As Int32)
        ' With count 3, the array is redimensioned to indices 0..3 and the count becomes 4, so the
        ' new row goes into index 3.
        ReDim Preserve NoviRows(wKolkuNoviRows)  'vo NoviRows go ima wKolkuNoviRows    'rows
        wKolkuNoviRows += 1

        Dim iArtikl As Int32
        Dim iKol As Int32
        ' NewRow returns a detached row with NovaTab's schema; here it is only referenced from
        ' NoviRows and is not added to NovaTab.Rows.
        Dim NovRow As DataRow = NovaTab.NewRow()
        NoviRows(wKolkuNoviRows - 1) = NovRow

        ' The same ordinal is used on both the source and the new row, so key columns must sit at
        ' matching positions in both tables.
        For iArtikl = 0 To wTrendKlucKolku - 1
            NovRow(wacTrendKlucInt(iArtikl)) = OdRows(iTekOd)(wacTrendKlucInt(iArtikl))
        Next
        For iArtikl = 0 To wTrendOpstiPolinjaKolku - 1
            NovRow(wacTrendOpstiPolinja(iArtikl)) = OdRows(iTekOd)(wacTrendOpstiPolinja(iArtikl))
        Next
        ' Source name is the bare column name, target name is prefixed; both must exist or the
        ' indexer throws.
        For iKol = 0 To wKolkuNormalColumns - 1
            NovRow(wPrefix & wacNormalColumns(iKol)) = OdRows(iTekOd)(wacNormalColumns(iKol))
        Next
    End Sub

    ''' <summary>
    ''' Fills only the prefixed normal columns of an existing row VoRows(iTekVo) from
    ''' OdRows(iTekOd); unlike DodajNovRow, it creates no row and leaves key and general fields
    ''' alone.
    ''' </summary>
    Private Sub ZalepiEdnoDoDrugoRow(ByVal iTekVo As Int32, ByVal iTekOd As Int32, ByVal VoRows() As DataRow, ByVal OdRows() As DataRow, ByVal wPrefix As String, ByVal wacNormalColumns() As String, ByVal wKolkuNormalColumns As Int32)
        Dim iKol As Int32
        For iKol = 0 To wKolkuNormalColumns - 1
            VoRows(iTekVo)(wPrefix & wacNormalColumns(iKol)) = OdRows(iTekOd)(wacNormalColumns(iKol))
        Next
    End Sub


#Region "Problem so DinamickiDrilldown izveshtai se se vo nekoja Static?"

    ''' <summary>
    ''' Shared, so it can be called without a form instance; it always returns the same fixed name.
    ''' </summary>
    Public Shared Function ImeRptKojStoGoNema() As String
        Return "crNemaTakov"
    End Function

#End Region


    ''' <summary>
    ''' Walks the columns in table order, keeping the last two whose upper-cased name starts with
    ''' bSpecKolonaImeCR. For columns A, SPEC1, B, SPEC2, SPEC3 and prefix SPEC, the result is SPEC2
    ''' and SPEC3. With only one match, wPretposledna stays "".
    ''' </summary>
    Private Sub OdrediIminjaPosledniDveKoloni(ByVal wTabela As DataTable, ByRef wPretposledna As String, ByRef wPosledna As String)
        wPretposledna = ""
        wPosledna = ""

        Dim wDC As DataColumn
        For Each wDC In wTabela.Columns
            ' bSpecKolonaImeCR is upper-cased in AnalizaSpecKolonaCR, so the prefix test is
            ' case-insensitive.
            If wDC.ColumnName.ToUpper().StartsWith(bSpecKolonaImeCR) Then
                wPretposledna = wPosledna
                wPosledna = wDC.ColumnName
            End If
        Next
    End Sub

    Private Sub ResiOdnosPoslDveKoloni(ByVal wTabela As DataTable, ByVal wSpecRow As DataRow)
        Dim PrePost As String
        Dim Posled As String

        ' Column names are found from the table schema first, then the percentage is computed on
        ' the given row.
        OdrediIminjaPosledniDveKoloni(wTabela, PrePost, Posled)

        ResiOdnosPoslDveKoloni(wSpecRow, PrePost, Posled)
    End Sub
    ''' <summary>
    ''' Writes the percentage change from the second-to-last to the last special column into
    ''' OdnosPosl2_PU. For example, 200 then 250 gives dRazl 50 and (50 / 200) * 100 = 25, rounded
    ''' to 4 decimals.
    ''' </summary>
    Private Sub ResiOdnosPoslDveKoloni(ByVal wSpecRow As DataRow, ByVal wPretposledna As String, ByVal wPosledna As String)
        Dim dPosledna As Decimal
        Dim dPretPosldn As Decimal
        Dim dRazl As Decimal
        Dim dProcRazl As Decimal

        ' Fewer than two matching columns: nothing is written.
        If wPretposledna = "" Then
            Exit Sub
        End If
        dPretPosldn = Konv.ObjVoDec(wSpecRow(wPretposledna))
        dPosledna = Konv.ObjVoDec(wSpecRow(wPosledna))

        dRazl = dPosledna - dPretPosldn
        ' A zero base would divide by zero, so OdnosPosl2_PU keeps whatever value it already had.
        If dPretPosldn <> System.Decimal.Zero Then
            dProcRazl = (dRazl / dPretPosldn) * 100D
            wSpecRow("OdnosPosl2_PU") = Math.Round(dProcRazl, 4)
        End If
    End Sub

    ''' <summary>
    ''' Takes the first space-separated token of cPodatoci, upper-cased, as the special-column
    ''' prefix; for "Iznos x y" the prefix becomes "IZNOS".
    ''' </summary>
    Private Sub AnalizaSpecKolonaCR(ByVal cPodatoci As String)
        ' Without a special column the previous prefix is left untouched.
        If bSpecKolonaCR = DataGridIfc.SpecKolonaCTAB.Nema Then
            Exit Sub
        End If

        Dim cPod As String = Konv.ObjVoStr(cPodatoci).Trim()
        Dim acPod() As String = cPod.Split(" "c)

        If acPod Is Nothing Then
            Exit Sub
        End If
        bSpecKolonaImeCR = acPod(0).ToUpper()
    End Sub

    '''''''''''''''''''''''''''''
    Public Function ProveriPraznaTabela(ByVal sImeStProc As String) As Boolean
        ' True when the named table in dsTek has no rows; the table must exist in dsTek or the
        ' lookup throws.
        If dsTek.Tables(sImeStProc).Rows.Count < 1 Then
            Return True
        End If
        Return False
    End Function

    Public Function BrStavkiTabela(ByVal sImeStProc As String) As Int32
        Return dsTek.Tables(sImeStProc).Rows.Count
    End Function

    '******************************* OPERACIJA btnDiagram ***************************************
    Private Sub btnDiagram_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDiagram.Click
        CistoDijagram()
    End Sub

    ''' <summary>
    ''' Charts the column under the grid's current cell. Its mapping name comes from the first table
    ''' style, so at least one style must exist.
    ''' </summary>
    Private Sub CistoDijagram()
        Dim iSelKol As Int32
        Dim OznakaNaKolona As String

        iSelKol = dgIzv.CurrentCell.ColumnNumber
        OznakaNaKolona = dgIzv.TableStyles(0).GridColumnStyles(iSelKol).MappingName

        shDijagram.PrikaziDij(gTabelata, OznakaNaKolona, dgIzv.TableStyles(0), bProsecnaSirinaChar)
        Refreshiraj()
        dgIzv.Invalidate()
        ' Pumps pending window messages so the chart and grid repaint before the handler returns.
        System.Windows.Forms.Application.DoEvents()
    End Sub

    '*********************** OPERACIJA Zbirna kako se zema i prikazuva na ekran!!? **********************
    Private Sub btnZbir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnZbir.Click
        ' Totals only for these two procedures: it sums iznplak over every row of gTabelata. With
        ' the custom format, 1234.5 shows as "1,234.50" and zero shows as ".00". Any exception
        ' leaves lblZbir unchanged.
        If sImeStProc.ToLower = "sp_speciosvirman" OrElse sImeStProc.ToLower = "sp_specpob" Then
            Dim i As Int32
            Dim dbResult As Decimal
            Dim wRow As DataRow

            Try
                dbResult = System.Decimal.Zero
                For i = 0 To gTabelata.Rows.Count - 1
                    Dim row As DataRow = gTabelata.Rows(i)
                    Dim Vrednost As Decimal
                    wRow = gTabelata.Rows(i)
                    Vrednost = Konv.ObjVoDec(wRow("iznplak"))
                    dbResult += Vrednost
                Next

                lblZbir.Text = dbResult.ToString("###,###,###,###.00")
            Catch ex As Exception
            End Try
        End If
    End Sub
    '******************************* //OPERACIJA Zbirna kako se zema i prikazuva na ekran!!? **********************

    Private Sub btnPecDok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPecDok.Click
        ' For sp_anal_wms_dok only: every row with a non-empty Neso gets its Dokument split as
        ' TYPE-NUMBER/YEAR and passed to IzvMater.FakturaKalkulacija. The Try wraps the whole
        ' loop, so one failure stops the remaining rows.
        If sImeStProc.ToLower = "sp_anal_wms_dok" Then
            Dim i As Int32
            Dim wRow As DataRow

            Dim cNeso As String
            Dim cDok As String
            Dim cCelDok As String
            Dim cTipDok As String
            Dim cGod As String

            Try
                For i = 0 To gTabelata.Rows.Count - 1
                    wRow = gTabelata.Rows(i)

                    cNeso = wRow("Neso").ToString.Trim
                    If cNeso <> "" Then
                        cDok = wRow("Dokument").ToString.Trim
                        ' Rows are skipped when there is no "-", or when "/" comes before "-". A
                        ' missing "/" also qualifies, since IndexOf returns -1 and is less than
                        ' the dash position.
                        If cDok.IndexOf("-") < 0 OrElse cDok.IndexOf("/") < cDok.IndexOf("-") Then
                            Continue For
                        End If
                        cTipDok = cDok.Substring(0, cDok.IndexOf("-"))
                        ' The length is the count of characters between the dash and the slash:
                        ' for "PR-123/24" the dash is at 2 and the slash at 6, so Substring(3, 3)
                        ' gives "123", the type is "PR" and the year "24".
                        cCelDok = cDok.Substring(cDok.IndexOf("-") + 1, cDok.IndexOf("/") - cDok.IndexOf("-") - 1)
                        cGod = cDok.Substring(cDok.IndexOf("/") + 1)
                        IzvMater.FakturaKalkulacija("P", cTipDok, cCelDok, cGod, "", TipObrazec.Priemnica, False, DaNe.Ne, 1, KojaCena.DogCena, KojaCena.DogCena, "N", DaNe.Ne, DaNe.Da, DaNe.Ne)
                    End If
                Next
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Prints the Crystal report oRpt to the printer chosen in the dialog, honouring the requested
    ''' copies, collation and page range.
    ''' </summary>
    Private Sub crKopcePecati_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles crKopcePecati.Click
        '____________________________________
        pd.Document = New System.Drawing.Printing.PrintDocument()
        pd.Document.PrinterSettings.Copies = 1
        pd.AllowPrintToFile = True
        pd.AllowSelection = True
        pd.AllowSomePages = True

        Dim i As Int32
        If pd.ShowDialog() = DialogResult.OK Then
            oRpt.PrintOptions.PrinterName = pd.PrinterSettings.PrinterName

            Dim bColl As Boolean = pd.PrinterSettings.Collate
            ' Copies are clamped to at least 1. Each loop pass below prints one copy, so N copies
            ' means N PrintToPrinter calls.
            Dim iVoCopies As Int32 = pd.Document.PrinterSettings.Copies
            If iVoCopies < 1 Then
                iVoCopies = 1
            End If

            Dim iVoFromPage As Int32 = pd.PrinterSettings.FromPage
            Dim iVoToPage As Int32 = pd.PrinterSettings.ToPage
            ' An inverted range falls back to 0 for both bounds, which PrintToPrinter treats as
            ' all pages.
            If iVoFromPage > iVoToPage Then
                iVoFromPage = 0
                iVoToPage = 0
            End If
            '____________________________________

            Try
                For i = 0 To iVoCopies - 1
                    oRpt.PrintToPrinter(1, bColl, iVoFromPage, iVoToPage)
                Next
            Catch ex As Exception
                ' The first failure is shown and the remaining copies are not printed.
                MsgBox(ex.Message)
            End Try
        End If
    End Sub

    '********************************************************
    Private Sub pFLXG_RefreshOdBaza()
        ' The panel is disabled while control values are collected; then this form is closed and
        ' OdnovoStartuvaj builds the replacement from this instance's fields.
        pFLXG.Panelot.Enabled = False

        ' Starts empty and is filled by DajKontrVredn from the panel, then handed to the new form
        ' as FLXG_KontrVredn.
        Dim acKontrVredn() As FLXGIfc.KontrVredn = {}

        pFLXG.DajKontrVredn(pFLXG.Panelot, acKontrVredn, 0)
        Me.Close()

        pFLXG.Panelot.Enabled = True
        OdnovoStartuvaj(acKontrVredn)
    End Sub

    Private Sub pFLXG_StaviParam()
        ' Loads the panel's date range from the range this form's data was fetched for.
        pFLXG.DatumOd = ObjVoDate(bFLXG_DatOd)
        pFLXG.DatumDo = ObjVoDate(bFLXG_DatDo)
    End Sub

    Private Sub pFLXG_BaraIzvestaj() Handles pFLXG.BaraIzvestaj
        FLXG_Izvestaj()
    End Sub

    ''' <summary>
    ''' Handles a report request from the panel. If the date range requires fresh data, it reloads
    ''' through pFLXG_RefreshOdBaza. Otherwise it rebuilds grouping and ordering over a copy of
    ''' FLXG_dsTek, unless nothing changed since the last request.
    ''' </summary>
    Private Sub FLXG_Izvestaj()
        pFLXG.Panelot.Enabled = False

        Dim sWhere As String = ""
        Dim sGrupiranje As String
        Dim sForsFilter As String = ""
        Dim sPodreduvanje As String
        Dim sDetalniRediciGrupi As String

        Dim TipDat As DatVre.TipDatOpseg = FLXGDef.FLXGPeriod.TipDatOpseg
        ' With period type None there is no date comparison; otherwise a reload happens when
        ' FLXG_Mora_RefreshOdBaza trims to "D", or when both IstOpseg and then VleguvaVoOpseg
        ' reject the new range, or when the period has no dataset date column.
        Select Case TipDat
            Case DatVre.TipDatOpseg.None
            Case Else
                If TekParam.FLXG_Mora_RefreshOdBaza.Trim() = "D" OrElse DatVre.IstOpseg(
                   pFLXG.DatumOd, pFLXG.DatumDo,
                   bFLXG_DatOd, bFLXG_DatDo,
                   TipDat) = False Then

                    If TekParam.FLXG_Mora_RefreshOdBaza.Trim() = "D" OrElse FLXGDef.FLXGPeriod.KolonaDataSet = "" OrElse DatVre.VleguvaVoOpseg(
                       pFLXG.DatumOd, pFLXG.DatumDo,
                       bFLXG_DatOd, bFLXG_DatDo,
                       TipDat) = False Then
                        pFLXG_RefreshOdBaza()
                        Exit Sub
                    End If
                End If
        End Select

        sGrupiranje = ""
        sPodreduvanje = ""
        sDetalniRediciGrupi = ""
        ' Produces the filter, grouping, forced filter, ordering and detail-group strings; the
        ' dataset date column is passed so the period can be filtered locally.
        pFLXG.DajFilter_i_Grp(True, pFLXG.Panelot, sWhere, sGrupiranje, sForsFilter, sPodreduvanje, sDetalniRediciGrupi, TipDat, FLXGDef.FLXGPeriod.KolonaDataSet)

        ' All five strings equal the last applied set, so the grid is left as is and only the
        ' panel is re-enabled.
        If sWhere = FLXG_BeseFilter AndAlso sForsFilter = FLXG_BeseMasterFilter AndAlso sGrupiranje = FLXG_BeseGrupiranje AndAlso
           sPodreduvanje = FLXG_BesePodreduvanje AndAlso sDetalniRediciGrupi = FLXG_BeseDetalniRediciGrupa Then
            pFLXG.Panelot.Enabled = True
            Exit Sub
        End If

        FLXG_BeseFilter = sWhere
        FLXG_BeseMasterFilter = sForsFilter
        FLXG_BeseGrupiranje = sGrupiranje
        FLXG_BesePodreduvanje = sPodreduvanje
        FLXG_BeseDetalniRediciGrupa = sDetalniRediciGrupi

        dgIzv.TableStyles.Clear()
        dgIzv.DataSource = Nothing
        Application.DoEvents()

        ' Works on a copy so the cached FLXG_dsTek stays intact for later refiltering.
        dsTek = FLXG_dsTek.Copy

        ' KoloniZaLW is resized to the cached array's length before copying, so both hold the same
        ' number of entries.
        ReDim bDataGridIfc.KoloniZaLW(FLXG_KoloniZaLW.Length() - 1)
        Array.Copy(FLXG_KoloniZaLW, bDataGridIfc.KoloniZaLW, FLXG_KoloniZaLW.Length)

        '#PretPodreduvanje

        Dim FormatDod As String = ""

        Dim XMLPar As New FormatIzv.XMLParamStru
        Dim bPodred As String = sGrupiranje
        ' SubGrPo uses spaces as separators: grouping "A,B" becomes "A B".
        XMLPar.Grupiranje.SubGrPo = bPodred.Replace(","c, " "c)
        XMLPar.Grupiranje.DetalniRediciGrupa = sDetalniRediciGrupi
        XMLPar.Grupiranje.ForsPrazenRedPoSubGr = "D"
        XMLPar.Grupiranje.Skrati1Grp = "D"
        '#PredPodreduvanje

        XMLPar.Podreduvanje.PodrediPo = bPodred.Trim()
        If sPodreduvanje <> "" Then
            If XMLPar.Podreduvanje.PodrediPo <> "" Then
                XMLPar.Podreduvanje.PodrediPo = XMLPar.Podreduvanje.PodrediPo & ","
            End If
            XMLPar.Podreduvanje.PodrediPo = XMLPar.Podreduvanje.PodrediPo & sPodreduvanje
            FormatDod = sPodreduvanje
        End If

        Dim OpcKolona() As String = {"Sifra_Art", "ImeArt", "cCena", "cKolicina"}
        ' The fixed list goes through the setter, so the stored names are lowercased.
        OpcKoloniSet = OpcKolona
        dgIzv.FabrickaPaintLogikaOdGrid = True

        bFLXG_KontrVredn = Nothing

        '___________________________________________
        Dim bMaxGrupiranje As String = XMLPar.Grupiranje.SubGrPo.Trim()
        ' Stored in bXMLParam before the rebuild call below.
        XMLParam = XMLPar
        CistoStartuvaj(FLXG_acSpremniVrednosti, FLXG_SufiksXml, sForsFilter, XMLPar.Podreduvanje.PodrediPo, XMLPar.Grupiranje.DetalniRediciGrupa, FormatDod, bMaxGrupiranje)

        pFLXG.Panelot.Enabled = True
    End Sub
    '********************************************************

    Private Sub OdnovoStartuvaj(ByVal acKontrVredn() As FLXGIfc.KontrVredn)
        ' Builds the replacement form from this form's report, procedure and title, carrying over
        ' the new dates and panel values. It re-runs this form's select command with the date
        ' parameters replaced, then starts and shows the new form.
        Application.DoEvents()

        Dim sDatumReplace As String

        sDatumReplace = ReplaceDatum(pFLXG.DatumOd, pFLXG.DatumDo)
        ' The date text in the report title is swapped for the new range when ZameniDatumAkoMozes
        ' can do so.
        ZameniDatumAkoMozes(bFLXG_DatReplace, sDatumReplace)

        Dim ExcLsn As IzvPreglOpst
        ' One FirmaRPT value combined with report crKartArtNabCeni opens IzvPreglMater, with
        ' comment and author trimmed; all other cases open IzvPreglOpst.
        If TekParam.FirmaRPT = "OBBEVIA" AndAlso sImeRep = "crKartArtNabCeni" Then
            ExcLsn = New IzvPreglMater(sImeRep, sImeStProc, sNslRep, gKoment.Trim(), gAvtor.Trim())
        Else
            ExcLsn = New IzvPreglOpst(sImeRep, sImeStProc, sNslRep, gKoment, gAvtor)
        End If

        ExcLsn.Text = sNslRep
        ExcLsn.OutPutNa = "G"       'EkranPregledSeg = "G"
        ExcLsn.ptrPodg = bptrPodg

        ExcLsn.FLXG_DatOd = pFLXG.DatumOd
        ExcLsn.FLXG_DatDo = pFLXG.DatumDo
        ExcLsn.FLXG_ImeDatOd = bFLXG_ImeDatOd
        ExcLsn.FLXG_ImeDatDo = bFLXG_ImeDatDo
        ExcLsn.FLXG_KontrVredn = acKontrVredn

        If sDatumReplace <> "" Then
            ExcLsn.FLXG_DatReplace = sDatumReplace
        End If

        Dim WC As SqlCommand

        Dim Por As JaviPor
        If Not bptrPodg Is Nothing Then
            Por = New JaviPor(JaviPor.OpasNivo.Pregled, bptrPodg, JaviPor.JaviDodOpc.Nisto)
            ' Centres the progress box in bptrPodg: an 800x600 parent and a 200x100 box give the
            ' location (400 - 100, 300 - 50) = (300, 250).
            Por.Location = New Point(Convert.ToInt32(bptrPodg.Width / 2.0) - Convert.ToInt32(Por.Width / 2.0), Convert.ToInt32(bptrPodg.Height / 2.0) - Convert.ToInt32(Por.Height / 2.0))
            Por.Javi()
            Application.DoEvents()
        End If

        ' The same SqlCommand object from this form's adapter is reused. Only the date parameters
        ' whose names are set are overwritten; every other parameter keeps its previous value.
        WC = iAdapt.SelectCommand

        With WC
            If Konv.ObjVoStr(bFLXG_ImeDatOd) <> "" Then
                .Parameters(bFLXG_ImeDatOd).Value = pFLXG.DatumOd
            End If
            If Konv.ObjVoStr(bFLXG_ImeDatDo) <> "" Then
                .Parameters(bFLXG_ImeDatDo).Value = pFLXG.DatumDo
            End If
        End With

        ' Drops this form's cached dataset before the new form fetches its own.
        FLXG_dsTek = Nothing
        ExcLsn.PostTekRep(WC)

        If Not bptrPodg Is Nothing Then
            Por.Brisi()
            Application.DoEvents()
        End If

        ' With FLXG_FORS_POC_SOSTOJBA_KatArt set to "D", the opening balances are tried first. The
        ' array passed to Startuvaj is this form's FLXG_acSpremniVrednosti, which
        ' ProveriSpremniVrednosti has just filled.
        If TekParam.ZemiStr("FLXG_FORS_POC_SOSTOJBA_KatArt") = "D" Then
            Dim acSpremniVr() As Object = ProveriSpremniVrednosti(ExcLsn)

            If acSpremniVr IsNot Nothing Then
                ExcLsn.Startuvaj(FLXG_acSpremniVrednosti, FLXG_SufiksXml)
            Else
                ExcLsn.Startuvaj(FLXG_SufiksXml)
            End If
        Else
            ExcLsn.Startuvaj(FLXG_SufiksXml)
        End If
        ExcLsn.Show()
    End Sub

    ''' <summary>
    ''' Returns the opening-balance pairs only when frm runs sp_stavr_kart_art and all four output
    ''' parameters can be read; every other path, including any exception, returns Nothing. The
    ''' command comes from this form's adapter, not from frm.
    ''' </summary>
    Private Function ProveriSpremniVrednosti(ByVal frm As IzvPreglOpst) As Object()
        Try
            If frm.sImeStProc = "sp_stavr_kart_art" Then
                Dim WC As SqlCommand

                WC = Me.ZemiPocetnaSostojbaSqlCmd(pFLXG.DatumOd.ToString)
                If Not WC Is Nothing Then
                    ' A closed connection gets one open attempt; if it stays closed, nothing is
                    ' executed and Nothing is returned.
                    If WC.Connection.State = ConnectionState.Closed Then
                        Try
                            WC.Connection.Open()
                        Catch ex As Exception
                        End Try
                    End If

                    If WC.Connection.State = ConnectionState.Open Then
                        Try
                            Dim dlznik_Izl As Decimal = System.Decimal.Zero
                            Dim Vrednost As Decimal = System.Decimal.Zero
                            Dim dlznik_Vln As Decimal = System.Decimal.Zero
                            Dim Vredn_Vlez_Napred As Decimal = System.Decimal.Zero
                            WC.ExecuteNonQuery()
                            ' Convert.ToDecimal throws on a DBNull output; the catch turns that
                            ' into Nothing.
                            If WC.Parameters("@Vlez") IsNot Nothing AndAlso WC.Parameters("@Vr_Vlez") IsNot Nothing AndAlso WC.Parameters("@Izlez") IsNot Nothing AndAlso WC.Parameters("@Vr_Izlez") IsNot Nothing Then
                                dlznik_Vln = Convert.ToDecimal(WC.Parameters("@Vlez").Value)
                                Vredn_Vlez_Napred = Convert.ToDecimal(WC.Parameters("@Vr_Vlez").Value)
                                dlznik_Izl = Convert.ToDecimal(WC.Parameters("@Izlez").Value)
                                Vrednost = Convert.ToDecimal(WC.Parameters("@Vr_Izlez").Value)
                                ' Flat name/value pairs, for example {"cKolicV", 10, "cKolicI", 4,
                                ' "cVrednV", 500, "cVrednI", 200}: incoming and outgoing
                                ' quantities and values.
                                Me.FLXG_acSpremniVrednosti = {"cKolicV", dlznik_Vln, "cKolicI", dlznik_Izl, "cVrednV", Vredn_Vlez_Napred, "cVrednI", Vrednost}
                                Return FLXG_acSpremniVrednosti
                            End If
                        Catch ex As Exception
                            Return Nothing
                        End Try
                    End If
                End If
            End If

            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds an sp_stavr_prom_art_nab call only when this form's select command is
    ''' sp_stavr_kart_art. It copies that command's filter values and sets both end dates to the day
    ''' before the given dates. Four decimal outputs are added; any other command or any exception
    ''' yields Nothing.
    ''' </summary>
    Public Function ZemiPocetnaSostojbaSqlCmd(ByVal datDokOd As String) As SqlCommand
        Dim sWC As SqlCommand

        Try
            Dim cmd As New SqlCommand
            Dim wOpraciska As SqlCommand = iAdapt.SelectCommand

            '#Tek.Filter.Iznosi
            Dim cOE As String
            Dim cOperOE As String
            Dim cDatumNal As String
            Dim cPartner As String
            Dim cArtikl As String
            Dim cObjekt As String
            ' A parameter that is absent leaves its string as Nothing, and in VB Nothing = "" is
            ' True, so such filters take the DBNull branches below.
            If wOpraciska.Parameters.Contains("@Sifra_Oe") Then
                cOE = Konv.ObjVoStr(wOpraciska.Parameters("@Sifra_Oe").Value)
            End If
            If wOpraciska.Parameters.Contains("@KoiOE") Then
                cOperOE = Konv.ObjVoStr(wOpraciska.Parameters("@KoiOE").Value)
            End If
            If wOpraciska.Parameters.Contains("@Sifra_Art") Then
                cArtikl = Konv.ObjVoStr(wOpraciska.Parameters("@Sifra_Art").Value)
            End If
            If wOpraciska.Parameters.Contains("@Datum_Nal_Do") Then
                cDatumNal = Konv.ObjVoStr(wOpraciska.Parameters("@Datum_Nal_Do").Value)
            End If
            If wOpraciska.Parameters.Contains("@Sifra_Kup") Then
                cPartner = Konv.ObjVoStr(wOpraciska.Parameters("@Sifra_Kup").Value)
            End If
            If wOpraciska.Parameters.Contains("@Sifra_Obj") Then
                cObjekt = Konv.ObjVoStr(wOpraciska.Parameters("@Sifra_Obj").Value)
            End If
            Dim cSoDDV As String
            If wOpraciska.Parameters.Contains("@SoDDV") Then
                cSoDDV = Konv.ObjVoStr(wOpraciska.Parameters("@SoDDV").Value)
            End If
            Dim cSoPrenosnici As String
            If wOpraciska.Parameters.Contains("@SoPrenosnici") Then
                cSoPrenosnici = Konv.ObjVoStr(wOpraciska.Parameters("@SoPrenosnici").Value)
            End If
            '#/Tek.Filter.Iznosi

            If wOpraciska.CommandText = "sp_stavr_kart_art" Then
                With cmd
                    .Connection = cn
                    .CommandTimeout = TekOpc.TimeOutStd()
                    .CommandType = CommandType.StoredProcedure

                    .CommandText = "sp_stavr_prom_art_nab"
                    .Parameters.Clear()

                    If cOE = "" Then
                        .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
                    Else
                        ' A non-numeric OE value makes Convert.ToInt32 throw, and the function
                        ' then returns Nothing.
                        .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt32(cOE)))
                    End If

                    If cOperOE = "" Then
                        .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@KoiOE", cOperOE))
                    End If

                    .Parameters.Add(New SqlParameter("@Sifra_Art", cArtikl))

                    .Parameters.Add(New SqlParameter("@Datum_Nal_Od", DBNull.Value))

                    If cDatumNal <> "" Then
                        ' Parsed with Convert.ToDateTime under the current culture, then moved
                        ' back one day.
                        .Parameters.Add(New SqlParameter("@Datum_Nal_Do", DateAdd(DateInterval.Day, -1, Convert.ToDateTime(cDatumNal))))
                    Else
                        .Parameters.Add(New SqlParameter("@Datum_Nal_Do", DBNull.Value))
                    End If

                    .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DBNull.Value))

                    If cPartner = "" Then
                        .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Sifra_Kup", cPartner))
                    End If

                    If cObjekt <> "" Then
                        .Parameters.Add(New SqlParameter("@Sifra_Obj", ObjVoInt(cObjekt)))
                    Else
                        .Parameters.Add(New SqlParameter("@Sifra_Obj", DBNull.Value))
                    End If

                    If datDokOd <> "" Then
                        ' The document end date is the day before datDokOd, so a start date D
                        ' gives D minus one day.
                        .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DateAdd(DateInterval.Day, -1, Convert.ToDateTime(datDokOd))))
                    Else
                        .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value))
                    End If

                    .Parameters.Add(New SqlParameter("@SoDDV", "N"))
                    .Parameters.Add(New SqlParameter("@SoPrenosnici", cSoPrenosnici))

                    ' Each output is a Decimal with scale 4 and a DBNull initial value, read back
                    ' by name in ProveriSpremniVrednosti after execution.
                    .Parameters.Add(New SqlParameter("@Vlez", SqlDbType.Decimal))
                    .Parameters("@Vlez").Value = DBNull.Value
                    .Parameters("@Vlez").Scale = 4
                    .Parameters("@Vlez").Direction = ParameterDirection.Output

                    .Parameters.Add(New SqlParameter("@Izlez", SqlDbType.Decimal))
                    .Parameters("@Izlez").Value = DBNull.Value
                    .Parameters("@Izlez").Scale = 4
                    .Parameters("@Izlez").Direction = ParameterDirection.Output

                    .Parameters.Add(New SqlParameter("@Vr_Vlez", SqlDbType.Decimal))
                    .Parameters("@Vr_Vlez").Value = DBNull.Value
                    .Parameters("@Vr_Vlez").Scale = 4
                    .Parameters("@Vr_Vlez").Direction = ParameterDirection.Output

                    .Parameters.Add(New SqlParameter("@Vr_Izlez", SqlDbType.Decimal))
                    .Parameters("@Vr_Izlez").Value = DBNull.Value
                    .Parameters("@Vr_Izlez").Scale = 4
                    .Parameters("@Vr_Izlez").Direction = ParameterDirection.Output
                End With
                sWC = cmd
            Else
                Return Nothing
            End If

            Return sWC
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

End Class
