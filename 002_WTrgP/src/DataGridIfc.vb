' Builds a report grid's column layout from an XML definition file. NajdiGridParam reads every
' element of the file and fills report-wide settings through its ByRef parameters. For each column
' element it adds a DataGridMojColumnStyle to the table style, any helper columns (formula,
' running total, counter, start value, subgroup sum) to the DataTable, and a KoloniOdGridot entry
' to KoloniZaLW. KoloniZaLW and KLW are instance state shared by InicKoloniZaLW, DodajKolonaZaLW
' and RazdeliCrLfZaLW, so InicKoloniZaLW must run before entries are appended. Column elements may
' also carry filter-panel definitions, which are collected into an FLXGIfc.FLXGDefinicija. Shared
' helpers later reorder or prune the finished grid styles and the matching KoloniOdGridot array
' together, matching them by column id.
Imports VB = Microsoft.VisualBasic
Imports System.Data
Imports System.Xml

Public Class DataGridIfc
    ''' <summary>
    ''' Default width in characters for a column element without a Sirina attribute; DodajKolonaGrid
    ''' multiplies it by the average character width.
    ''' </summary>
    Private Const DefSirinaChar As Integer = 10
    ''' <summary>
    ''' Fixed width used when a grid column width is negative, and when a KoloniZaLW width is zero
    ''' or negative.
    ''' </summary>
    Private Const DefSirinaTocki As Integer = 70

    ''' <summary>
    ''' One entry per grid column except the zeroth counter column, in the order the columns were
    ''' added; KLW holds its last index.
    ''' </summary>
    Public KoloniZaLW() As KoloniOdGridot

    ''' <summary>
    ''' Last used index of KoloniZaLW, -1 when empty; each DodajKolonaZaLW call grows the array to
    ''' KLW + 1 entries.
    ''' </summary>
    Public KLW As Integer

    ''' <summary>
    ''' Cross-tab special column mode. The three Procent values come from the CrTabPU attribute of
    ''' the CrTabKlucRed element. OdnosPosledniDveKoloni is set only when a column with id
    ''' ODNOSPOSL2_PU, in any case, is added.
    ''' </summary>
    Public Enum SpecKolonaCTAB
        Nema
        ProcentOdGrandTotal
        ProcentOdZbirRed
        ProcentOdZbirKolona
        OdnosPosledniDveKoloni
    End Enum

    ''' <summary>
    ''' One record per element carrying a RekapKluc attribute; companion attributes that are absent
    ''' are stored as empty strings.
    ''' </summary>
    Public Structure RekapIzv
        Dim RekapKluc As String
        Dim RekapVoPoleKluc As String
        Dim RekapOstatok As String
        Dim RekapVoPoleOstatok As String
        Dim RekapCount As String
    End Structure

    ''' <summary>
    ''' Image settings; DefSlikiParam fills the defaults, and an element with a FontGridCelTocki
    ''' attribute overrides only the attributes it carries.
    ''' </summary>
    Public Structure SlikiParametri
        Dim FontGridCelTocki As Integer
        Dim FolderTemp As String
        Dim VisinaExcel As Integer
        Dim PaddingExcel As Integer
        Dim SirExcelChars As Integer
        Dim Ekstenzija As String
    End Structure


    ''' <summary>
    ''' Scans the file named sImeProc plus .xml under modPrv.PatekaIzv for TrendKluc attributes on
    ''' any element; when several exist, the last one read wins. Returns True if at least one was
    ''' found and otherwise leaves TrendKluc unchanged. Tabelata is not read.
    ''' </summary>
    Public Function NajdiGridTrend(ByVal Tabelata As DataTable, ByVal sImeProc As String, ByRef TrendKluc As String) As Boolean

        Dim Importirano As Boolean = False

        Dim readerXML As Xml.XmlTextReader

        readerXML = New Xml.XmlTextReader(modPrv.PatekaIzv & sImeProc & ".xml")
        Try
        ' Setting XmlResolver to Nothing stops the reader from resolving external resources, such
        ' as DTDs referenced by the file.
        readerXML.XmlResolver = Nothing
        While readerXML.Read
            If readerXML.NodeType = XmlNodeType.Element Then
                If readerXML.HasAttributes Then
                    If readerXML.MoveToAttribute("TrendKluc") Then
                        TrendKluc = readerXML.Value
                        Importirano = True
                    End If
                End If
                ' Returns the reader from the attribute to its element, so Read continues with the
                ' next node.
                readerXML.MoveToElement()
            End If
        End While

        Finally
            ' Closing in Finally releases the file even when a malformed document makes Read
            ' throw.
            readerXML.Close()
        End Try

        NajdiGridTrend = Importirano

    End Function
    ''' <summary>
    ''' Reads the definition sImeProc.xml under modPrv.PatekaKonfig and builds the grid from it.
    ''' Each element is classified by the first attribute matched in the ElseIf chain below, so an
    ''' element carrying both SubGr and PodrediPo is handled as a SubGr element. Column elements
    ''' (ImeId) use SubGrPo, xProblem and wSpecKolonaCR as they stand when the element is read, so
    ''' elements that set those must come earlier in the file. Helper columns are added to Tabelata,
    ''' so a second call on the same table adds names it already has, and DataTable raises an
    ''' exception.
    ''' </summary>
    Public Function NajdiGridParam(ByVal Tabelata As DataTable, ByVal sImeProc As String, ByVal NasRasporedKoloni As DataGridTableStyle, ByVal ProsecnaSirinaChar As Integer, ByVal dgIzvSega As NasDataGrid, ByRef SubGrPo As String, ByRef ForsPrazenRedPoSubGr As String, ByRef KojTipIzv As String, ByRef CrTabKlucRed As String, ByRef CrTabKlucRedTipovi As String, ByRef CrTabKlucKol As String, ByRef CrTabPodatoci As String, ByRef CrTabPodatTipovi As String, ByRef CrTabOstPod As String, ByRef CrTabOstPodTipovi As String, ByRef PodrediPo As String, ByRef DetalniRediciGrupa As String, ByRef CrTabSum As String, ByRef CrTabKlucTip As String, ByRef Skrati1Grp As String, ByRef acRekap() As RekapIzv, ByRef acTekstPosle() As String, ByRef ZgolFontTocki As Integer, ByRef SubSubGr As String, ByRef wSlikiParam As SlikiParametri, ByRef TrendKluc As String, ByRef TrendOpstiPolinja As String, ByVal acOpcKoloni() As String, ByVal acNevidliviKoloni() As String, ByVal wXMLParam As FormatIzv.XMLParamStru, ByRef wFontGrid As NasDataGrid.FontGrid, ByRef CrTabKlucKolNaslov As String, ByRef VisinaHeader As Integer, ByRef crTabRazdeliCRLF As String, ByRef SumarnaRedica As String, ByRef wSpecKolonaCR As SpecKolonaCTAB, ByRef wFilter As String, ByRef SumaPredPodatoci As String, ByRef SpoiSubIsti As String, ByRef wExcelParam As OfficeExcel.ExcelGenerator.ExcelParamStru, ByRef wFLXGIfc As FLXGIfc.FLXGDefinicija, ByRef TitleRepOpc As String) As Boolean
        ' Cleared first, so a definition without an FLXG=D element reports no filter panel.
        wFLXGIfc.FLXG_Ima = False
        Dim Boja As String
        Dim Brojac As String
        Dim Conditional As String
        Dim DaliSuma As String
        Dim Font As String
        Dim FontSize As String
        Dim IdKolona As String
        Dim FormatStr As String
        Dim Formula As String
        Dim FormulaPoc As String
        Dim KojTip As String
        Dim Kod As String
        Dim Naslov As String
        Dim PocVr As String
        Dim Rtotal As String
        Dim RTOrigPole As String
        Dim SirinaK As Integer
        Dim Tuga As String
        Dim VoZbirnaKolona As String
        Dim OpcKol As String
        Dim MojRedica As String
        Dim Importirano As Boolean
        Dim readerXML As Xml.XmlTextReader
        Dim RekapIzv As RekapIzv
        Dim VrNiza As Integer
        Dim IndexKolona As Integer = -1

        Dim FLXGElem As FLXGIfc.FLXGElement
        Dim FLXGElem_Gr As FLXGIfc.FLXGElement
        Dim wPodrId As String
        Dim FLXGElem_Podr As FLXGIfc.FLXGElement
        Dim FLXGElem_Period As FLXGIfc.FLXGElement

        ZgolFontTocki = 0

        wSpecKolonaCR = SpecKolonaCTAB.Nema

        ' Empty arrays rather than Nothing, so the appends below start from UBound = -1.
        acRekap = New RekapIzv() {}

        acTekstPosle = New String() {}

        ' Nothing in this method sets DvaPati to True, so SprovediUsloviOdParam runs before every
        ' ImeId element.
        Dim DvaPati As Boolean = False


        ' Resets KoloniZaLW, so entries from an earlier call on this instance are dropped.
        InicKoloniZaLW()


        ' Both marker columns exist before any column element is read; xxxbrojac is the field the
        ' zeroth grid column maps to.
        DodajFlagKolona(Tabelata)

        DodajBrojacKolona(Tabelata)

        ' IndexKolona goes from -1 to 0, so the counter column takes style position 0.
        ' DodajKolonaGrid reads each new style back at its index, so NasRasporedKoloni must hold
        ' no styles on entry.
        IndexKolona = IndexKolona + 1
        DodajNultaKolonaGrid(Tabelata, NasRasporedKoloni, dgIzvSega, IndexKolona)

        ' Defaults for the grouping settings; a SubGr element sets all of them again, with
        ' Skrati1Grp and SumarnaRedica falling back to D. KojTipIzv, ForsPrazenRedPoSubGr and the
        ' CrTab values are not reset here, so they keep the caller's values unless the file sets
        ' them.
        PodrediPo = ""
        SubGrPo = ""
        DetalniRediciGrupa = ""
        SumarnaRedica = "D"
        Skrati1Grp = "D"
        SubSubGr = ""
        MojRedica = ""
        TrendKluc = ""
        TrendOpstiPolinja = ""
        VisinaHeader = 0
        wFilter = ""
        SumaPredPodatoci = ""
        SpoiSubIsti = ""


        ' Image defaults are set before parsing, so a FontGridCelTocki element only overrides the
        ' attributes it contains.
        DefSlikiParam(wSlikiParam)


        Importirano = False


        ' The definition comes from the modPrv.PatekaKonfig prefix, not the modPrv.PatekaIzv
        ' prefix that NajdiGridTrend reads.
        readerXML = New Xml.XmlTextReader(modPrv.PatekaKonfig & sImeProc & ".xml")
        Try
        readerXML.XmlResolver = Nothing
        While readerXML.Read
            If readerXML.NodeType = XmlNodeType.Element Then
                If readerXML.HasAttributes Then
                    ' MoveToAttribute looks attributes up by name on the current element, so the
                    ' later calls work even though the reader already sits on an earlier
                    ' attribute.
                    If readerXML.MoveToAttribute("RekapKluc") Then
                        RekapIzv.RekapKluc = readerXML.Value

                        If readerXML.MoveToAttribute("RekapVoPoleKluc") Then
                            RekapIzv.RekapVoPoleKluc = readerXML.Value
                        Else
                            RekapIzv.RekapVoPoleKluc = ""
                        End If

                        If readerXML.MoveToAttribute("RekapOstatok") Then
                            RekapIzv.RekapOstatok = readerXML.Value
                        Else
                            RekapIzv.RekapOstatok = ""
                        End If
                        If readerXML.MoveToAttribute("RekapVoPoleOstatok") Then
                            RekapIzv.RekapVoPoleOstatok = readerXML.Value
                        Else
                            RekapIzv.RekapVoPoleOstatok = ""
                        End If

                        If readerXML.MoveToAttribute("RekapCount") Then
                            RekapIzv.RekapCount = readerXML.Value
                        Else
                            RekapIzv.RekapCount = ""
                        End If

                        ' acRekap starts as an empty array, so the Else branch runs. The first
                        ' record gives VrNiza = -1 + 1 = 0, and ReDim Preserve acRekap(0) makes
                        ' one slot.
                        If acRekap Is Nothing Then
                            VrNiza = 0
                        Else
                            VrNiza = UBound(acRekap) + 1
                            ReDim Preserve acRekap(VrNiza)
                        End If
                        acRekap(VrNiza) = RekapIzv

                    ElseIf readerXML.MoveToAttribute("TekstRed") Then
                        Dim wTekstRed As String = readerXML.Value

                        ' Each TekstRed element appends one line, keeping file order; the same
                        ' empty-array start applies.
                        If acTekstPosle Is Nothing Then
                            VrNiza = 0
                        Else
                            VrNiza = UBound(acTekstPosle) + 1
                            ReDim Preserve acTekstPosle(VrNiza)
                        End If
                        acTekstPosle(VrNiza) = wTekstRed

                    ElseIf readerXML.MoveToAttribute("ZgolFontTocki") Then
                        ' The last ZgolFontTocki element read wins; the value goes through
                        ' Konv.TxtVoInt.
                        ZgolFontTocki = Konv.TxtVoInt(readerXML.Value)

                    ElseIf readerXML.MoveToAttribute("TitleRpt") Then
                        ' TitleRepOpc is not reset by this method, so it keeps the caller's value
                        ' when no TitleRpt element exists.
                        TitleRepOpc = readerXML.Value

                    ElseIf readerXML.MoveToAttribute("FontGridIme") Then
                        ' ImaFont marks that a grid font was configured; the size changes only
                        ' when FontGridGolemina is on the same element.
                        wFontGrid.ImaFont = True
                        wFontGrid.ImeFont = readerXML.Value
                        If readerXML.MoveToAttribute("FontGridGolemina") Then
                            wFontGrid.GoleminaFont = Konv.TxtVoSingle(readerXML.Value)
                        End If


                    ElseIf readerXML.MoveToAttribute("FontGridCelTocki") Then
                        ' Each image setting is replaced only when present on this element;
                        ' otherwise the DefSlikiParam default stays.
                        If readerXML.MoveToAttribute("FontGridCelTocki") Then
                            wSlikiParam.FontGridCelTocki = Konv.TxtVoInt(readerXML.Value)
                        End If
                        If readerXML.MoveToAttribute("FolderTemp") Then
                            wSlikiParam.FolderTemp = readerXML.Value
                        End If
                        If readerXML.MoveToAttribute("VisinaExcel") Then
                            wSlikiParam.VisinaExcel = Konv.TxtVoInt(readerXML.Value)
                        End If
                        If readerXML.MoveToAttribute("PaddingExcel") Then
                            wSlikiParam.PaddingExcel = Konv.TxtVoInt(readerXML.Value)
                        End If

                        If readerXML.MoveToAttribute("SirExcelChars") Then
                            wSlikiParam.SirExcelChars = Konv.TxtVoInt(readerXML.Value)
                        End If

                        If readerXML.MoveToAttribute("Ekstenzija") Then
                            wSlikiParam.Ekstenzija = readerXML.Value
                        End If

                    ElseIf readerXML.MoveToAttribute("SubGr") Then
                        ' When the Excel parameters hide groups, SubGrPo is cleared, which also
                        ' keeps later columns from getting sg__ subgroup-sum columns.
                        SubGrPo = readerXML.Value

                        If wExcelParam.SkrijGrupi Then
                            SubGrPo = ""
                        End If

                        ' Each companion attribute falls back to its default when absent, so the
                        ' last SubGr element decides all of these settings until
                        ' SprovediUsloviOdParam overrides them.
                        If readerXML.MoveToAttribute("ForsPrazenRed") Then
                            ForsPrazenRedPoSubGr = readerXML.Value
                        Else
                            ForsPrazenRedPoSubGr = ""
                        End If

                        If readerXML.MoveToAttribute("DetalniRedici") Then
                            DetalniRediciGrupa = readerXML.Value
                        Else
                            DetalniRediciGrupa = ""
                        End If

                        If readerXML.MoveToAttribute("Skrati1Grp") Then
                            Skrati1Grp = readerXML.Value
                        Else
                            Skrati1Grp = "D"
                        End If

                        If readerXML.MoveToAttribute("PodrediPo") Then
                            PodrediPo = readerXML.Value
                        Else
                            PodrediPo = ""
                        End If

                        If readerXML.MoveToAttribute("SubSubGr") Then
                            SubSubGr = readerXML.Value
                        Else
                            SubSubGr = ""
                        End If

                        If readerXML.MoveToAttribute("SumarnaRedica") Then
                            SumarnaRedica = readerXML.Value
                        Else
                            SumarnaRedica = "D"
                        End If

                        If readerXML.MoveToAttribute("SumaPredPodatoci") Then
                            SumaPredPodatoci = readerXML.Value
                        Else
                            SumaPredPodatoci = ""
                        End If
                        If readerXML.MoveToAttribute("SpoiSubIsti") Then
                            SpoiSubIsti = readerXML.Value
                        Else
                            SpoiSubIsti = ""
                        End If

                    ElseIf readerXML.MoveToAttribute("xProblem") Then
                        ' Stored in MojRedica and passed to every column style created after this
                        ' element.
                        MojRedica = readerXML.Value
                    ElseIf readerXML.MoveToAttribute("PodrediPo") Then
                        ' A standalone PodrediPo element, reached only when the element has none
                        ' of the attributes tested earlier in the chain.
                        PodrediPo = readerXML.Value
                    ElseIf readerXML.MoveToAttribute("Filter") Then

                        ' Transf turns the words not-equal and less-than into the operators <> and
                        ' <, which cannot appear unescaped in an XML attribute value.
                        wFilter = Transf(readerXML.Value)

                    ElseIf readerXML.MoveToAttribute("VisinaHeader") Then
                        ' Header height; it stays 0 unless the file sets it.
                        VisinaHeader = Konv.ObjVoInt((readerXML.Value))

                    ElseIf readerXML.MoveToAttribute("KojTipIzv") Then
                        KojTipIzv = readerXML.Value

                    ElseIf readerXML.MoveToAttribute("CrTabKlucRed") Then
                        ' Cross-tab element: companion attributes that are absent reset to empty,
                        ' so a second CrTabKlucRed element replaces all of them.
                        CrTabKlucRed = readerXML.Value

                        If readerXML.MoveToAttribute("CrTabKlucKol") Then
                            CrTabKlucKol = readerXML.Value
                        Else
                            CrTabKlucKol = ""
                        End If

                        If readerXML.MoveToAttribute("CrTabKlucTip") Then
                            CrTabKlucTip = readerXML.Value
                        Else
                            CrTabKlucTip = ""
                        End If

                        If readerXML.MoveToAttribute("CrTabPodatoci") Then
                            CrTabPodatoci = readerXML.Value
                        Else
                            CrTabPodatoci = ""
                        End If

                        If readerXML.MoveToAttribute("CrTabPodatTip") Then
                            CrTabPodatTipovi = readerXML.Value
                        Else
                            CrTabPodatTipovi = ""
                        End If


                        If readerXML.MoveToAttribute("CrTabKlucRedTip") Then
                            CrTabKlucRedTipovi = readerXML.Value
                        Else
                            CrTabKlucRedTipovi = ""
                        End If

                        If readerXML.MoveToAttribute("CrTabOstPod") Then
                            CrTabOstPod = readerXML.Value
                        Else
                            CrTabOstPod = ""
                        End If

                        If readerXML.MoveToAttribute("CrTabOstPodTip") Then
                            CrTabOstPodTipovi = readerXML.Value
                        Else
                            CrTabOstPodTipovi = ""
                        End If

                        If readerXML.MoveToAttribute("CrTabSum") Then
                            CrTabSum = readerXML.Value
                        Else
                            CrTabSum = ""
                        End If

                        If readerXML.MoveToAttribute("CrTabKlucKolNaslov") Then
                            CrTabKlucKolNaslov = readerXML.Value
                        Else
                            CrTabKlucKolNaslov = ""
                        End If

                        If readerXML.MoveToAttribute("CrTabRazdeliCRLF") Then
                            crTabRazdeliCRLF = readerXML.Value
                        Else
                            crTabRazdeliCRLF = ""
                        End If

                        ' Only the three percentage names are recognised, compared
                        ' case-sensitively. Any other CrTabPU value leaves wSpecKolonaCR as it
                        ' was, which is Nema unless set earlier.
                        If readerXML.MoveToAttribute("CrTabPU") Then
                            Dim wPU As String

                            wPU = Konv.ObjVoStr(readerXML.Value)
                            If wPU = "ProcentOdGrandTotal" Then
                                wSpecKolonaCR = SpecKolonaCTAB.ProcentOdGrandTotal
                            ElseIf wPU = "ProcentOdZbirRed" Then
                                wSpecKolonaCR = SpecKolonaCTAB.ProcentOdZbirRed
                            ElseIf wPU = "ProcentOdZbirKolona" Then
                                wSpecKolonaCR = SpecKolonaCTAB.ProcentOdZbirKolona
                            End If
                        End If

                    ElseIf readerXML.MoveToAttribute("TrendKluc") Then
                        ' Trend settings can also sit in this file; TrendOpstiPolinja resets to
                        ' empty when absent.
                        TrendKluc = readerXML.Value

                        If readerXML.MoveToAttribute("TrendOpstiPolinja") Then
                            TrendOpstiPolinja = readerXML.Value
                        Else
                            TrendOpstiPolinja = ""
                        End If

                    ElseIf readerXML.MoveToAttribute("FLXG") Then

                        ' Only the exact value D switches the filter panel on; other values do not
                        ' switch it off again.
                        If readerXML.Value = "D" Then
                            wFLXGIfc.FLXG_Ima = True
                        End If

                    ElseIf readerXML.MoveToAttribute("ImeId") Then
                        ' Before each column is processed, non-empty sort and grouping values from
                        ' wXMLParam override those read from the file so far.
                        If DvaPati = False Then
                            SprovediUsloviOdParam(wXMLParam, Tabelata, SubGrPo, ForsPrazenRedPoSubGr, KojTipIzv, CrTabKlucRed, CrTabKlucRedTipovi, CrTabKlucKol, CrTabPodatoci, CrTabPodatTipovi, CrTabOstPod, CrTabOstPodTipovi, PodrediPo, DetalniRediciGrupa, CrTabSum, CrTabKlucTip, Skrati1Grp, acRekap, acTekstPosle, ZgolFontTocki, SubSubGr, wSlikiParam, TrendKluc, TrendOpstiPolinja, CrTabKlucKolNaslov, SumarnaRedica)
                        End If

                        IdKolona = readerXML.Value
                        Importirano = True
                        If readerXML.MoveToAttribute("Naslov") Then
                            ' Underscores in the title become line feeds, giving multi-line
                            ' headers; Qty_Total shows as Qty above Total.
                            Naslov = readerXML.Value.Replace("_", vbLf)
                        Else
                            Naslov = ""
                        End If

                        If readerXML.MoveToAttribute("Formula") Then
                            ' Passed through Transf because the text becomes a DataColumn
                            ' expression, where <> and < are valid operators.
                            Formula = Transf(readerXML.Value)
                        Else
                            Formula = ""
                        End If

                        If readerXML.MoveToAttribute("FormulaPoc") Then
                            FormulaPoc = readerXML.Value
                        Else
                            FormulaPoc = ""
                        End If

                        If readerXML.MoveToAttribute("PocVr") Then
                            PocVr = readerXML.Value
                        Else
                            PocVr = ""
                        End If

                        ' Width in characters. 0 keeps the column but hides it; a negative value
                        ' gives DefSirinaTocki pixels in the grid.
                        If readerXML.MoveToAttribute("Sirina") Then
                            SirinaK = Konv.ObjVoInt(readerXML.Value)
                        Else
                            SirinaK = DefSirinaChar
                        End If

                        If readerXML.MoveToAttribute("FormatStr") Then
                            FormatStr = readerXML.Value
                        Else
                            FormatStr = ""
                        End If

                        ' Column sums are forced off when the Excel parameters hide sums, and
                        ' default to N when the attribute is absent.
                        If readerXML.MoveToAttribute("DaliSuma") Then
                            If wExcelParam.SkrijSumi Then
                                DaliSuma = "N"
                            Else
                                DaliSuma = readerXML.Value
                            End If
                        Else
                            DaliSuma = "N"
                        End If

                        ' Type code defaults to S. GridVratiTip recognises only S, N and D, and
                        ' any other code turns formula columns into plain mapped columns.
                        If readerXML.MoveToAttribute("KojTip") Then
                            KojTip = readerXML.Value
                        Else
                            KojTip = "S"
                        End If

                        If readerXML.MoveToAttribute("Font") Then
                            Font = readerXML.Value
                        Else
                            Font = ""
                        End If

                        If readerXML.MoveToAttribute("FontSize") Then
                            FontSize = readerXML.Value
                        Else
                            FontSize = ""
                        End If

                        If readerXML.MoveToAttribute("Kod") Then
                            Kod = readerXML.Value
                        Else
                            Kod = ""
                        End If

                        If readerXML.MoveToAttribute("Rtotal") Then
                            Rtotal = readerXML.Value
                        Else
                            Rtotal = "N"
                        End If

                        If readerXML.MoveToAttribute("RTOrigPole") Then
                            RTOrigPole = readerXML.Value
                        Else
                            RTOrigPole = ""
                        End If

                        If readerXML.MoveToAttribute("Gedit") Then
                            Conditional = readerXML.Value
                        Else
                            Conditional = ""
                        End If

                        If readerXML.MoveToAttribute("Tuga") Then
                            Tuga = readerXML.Value
                        Else
                            Tuga = ""
                        End If

                        If readerXML.MoveToAttribute("Brojac") Then
                            Brojac = readerXML.Value
                        Else
                            Brojac = ""
                        End If

                        If readerXML.MoveToAttribute("Boja") Then
                            Boja = readerXML.Value
                        Else
                            Boja = ""
                        End If


                        If readerXML.MoveToAttribute("OpcKol") Then
                            OpcKol = readerXML.Value
                        Else
                            OpcKol = ""
                        End If

                        If readerXML.MoveToAttribute("VoZbirnaKolona") Then
                            VoZbirnaKolona = readerXML.Value
                        Else
                            VoZbirnaKolona = ""
                        End If

                        ' FLXGElem is reused across columns, so its flag is cleared each time. Id,
                        ' title, type and formula are copied only when FLXG_Ima is D, and
                        ' FLXG_Elem_Procitaj then reads the rest.
                        FLXGElem.FLXG_Elem_Ima = False

                        If readerXML.MoveToAttribute("FLXG_Ima") Then
                            If readerXML.Value = "D" Then
                                FLXGElem.FLXG_Elem_Ima = True
                                FLXGElem.Elem_ID = IdKolona
                                FLXGElem.Naslov = Naslov
                                FLXGElem.KojTip = KojTip
                                FLXGElem.FormulaTek = Formula
                            End If
                        End If
                        If FLXGElem.FLXG_Elem_Ima = True Then
                            FLXG_Elem_Procitaj(readerXML, FLXGElem)
                        End If

                        ' MozeKolona may set SirinaK to 0 for columns listed as invisible.
                        ' IndexKolona advances only for columns actually added, so it stays equal
                        ' to the new style's position.
                        If MozeKolona(OpcKol, acOpcKoloni, acNevidliviKoloni, IdKolona, SirinaK) = True Then
                            IndexKolona = IndexKolona + 1
                            DodajKolonaGrid(Tabelata, NasRasporedKoloni, dgIzvSega, ProsecnaSirinaChar, IndexKolona, IdKolona, Naslov, Formula, _
                                FormulaPoc, SirinaK, DaliSuma, KojTip, Font, Kod, Rtotal, RTOrigPole, Conditional, PocVr, FormatStr, _
                                Tuga, SubGrPo, Brojac, Boja, MojRedica, FontSize, wSpecKolonaCR, VoZbirnaKolona, FLXGElem, wFLXGIfc)
                        End If


                    ElseIf readerXML.MoveToAttribute("FLXG_SubGrId") Then
                        ' A FLXG_SubGrId element with an empty value adds nothing; otherwise its
                        ' settings are read and appended to FLXGGrp.
                        FLXGElem_Gr.FLXG_Elem_Ima = False

                        wPodrId = readerXML.Value
                        If wPodrId <> "" Then
                            FLXGElem_Gr.Elem_ID = wPodrId
                            FLXGElem_Gr.FLXG_Elem_Ima = True
                        End If
                        If FLXGElem_Gr.FLXG_Elem_Ima = True Then
                            FLXG_Elem_Procitaj(readerXML, FLXGElem_Gr)

                            FLXG_Dodaj_Grp(FLXGElem_Gr, wFLXGIfc)
                        End If


                    ElseIf readerXML.MoveToAttribute("FLXG_PodrId") Then
                        ' Same handling as the subgroup case, appended to FLXGPodr.
                        FLXGElem_Podr.FLXG_Elem_Ima = False

                        wPodrId = readerXML.Value
                        If wPodrId <> "" Then
                            FLXGElem_Podr.Elem_ID = wPodrId
                            FLXGElem_Podr.FLXG_Elem_Ima = True
                        End If
                        If FLXGElem_Podr.FLXG_Elem_Ima = True Then
                            FLXG_Elem_Procitaj(readerXML, FLXGElem_Podr)

                            FLXG_Dodaj_Podr(FLXGElem_Podr, wFLXGIfc)
                        End If


                    ElseIf readerXML.MoveToAttribute("FLXG_PeriodId") Then
                        ' Only one period element is kept: each non-empty FLXG_PeriodId replaces
                        ' wFLXGIfc.FLXGPeriod.
                        FLXGElem_Period.FLXG_Elem_Ima = False

                        Dim wPeriodIdVr As String = readerXML.Value
                        If wPeriodIdVr <> "" Then
                            FLXGElem_Period.Elem_ID = wPeriodIdVr
                            FLXGElem_Period.FLXG_Elem_Ima = True
                        End If
                        If FLXGElem_Period.FLXG_Elem_Ima = True Then
                            FLXG_Elem_Procitaj(readerXML, FLXGElem_Period)

                            wFLXGIfc.FLXGPeriod = FLXGElem_Period

                        End If

                    End If
                End If
                readerXML.MoveToElement()
            End If


        End While

        Finally
            readerXML.Close()
        End Try

        ' True only if an ImeId element was read; the other outputs are filled even when it is
        ' False.
        NajdiGridParam = Importirano

    End Function

    ''' <summary>
    ''' Adds the string column xxxsum12; DataTable.Columns.Add raises an exception if the table
    ''' already has a column with that name.
    ''' </summary>
    Public Shared Sub DodajFlagKolona(ByVal Tabelata As DataTable)

        Tabelata.Columns.Add("xxxsum12", Type.GetType("System.String"))

    End Sub

    ''' <summary>
    ''' Adds the Int32 column xxxbrojac, which the zeroth grid column created by
    ''' DodajNultaKolonaGrid maps to.
    ''' </summary>
    Public Shared Sub DodajBrojacKolona(ByVal Tabelata As DataTable)
        Tabelata.Columns.Add("xxxbrojac", Type.GetType("System.Int32"))
    End Sub


    ''' <summary>
    ''' Overload for callers that do not need to know whether the type code was recognised.
    ''' </summary>
    Public Shared Function GridVratiTip(ByVal MojKojTip As String) As System.Type
        Return GridVratiTip(MojKojTip, False)
    End Function

    ''' <summary>
    ''' Maps a one-letter type code case-sensitively: S to String, N to Decimal, D to DateTime. Any
    ''' other code, including lowercase or empty, gives String and sets NajdeTocenTip to False.
    ''' DodajKolonaGrid uses that flag to drop formulas of unknown type.
    ''' </summary>
    Public Shared Function GridVratiTip(ByVal MojKojTip As String, ByRef NajdeTocenTip As Boolean) As System.Type

        NajdeTocenTip = True

        Dim MojTip As Type

        If MojKojTip = "S" Then
            MojTip = System.Type.GetType("System.String")
        ElseIf MojKojTip = "N" Then
            MojTip = System.Type.GetType("System.Decimal")
        ElseIf MojKojTip = "D" Then
            MojTip = System.Type.GetType("System.DateTime")
        Else
            NajdeTocenTip = False
            MojTip = System.Type.GetType("System.String")
        End If

        GridVratiTip = MojTip

    End Function


    ''' <summary>
    ''' Adds the counter column at position wIndex, which is 0 from NajdiGridParam. It maps to
    ''' xxxbrojac and is numeric, with no title, a width of 1 × 1 = 1, format 0 and no sums. It gets
    ''' its own empty FLXG definition, so it never touches the caller's filter panel. Because wIndex
    ''' is 0, it is not added to KoloniZaLW.
    ''' </summary>
    Private Sub DodajNultaKolonaGrid(ByVal Tabelata As DataTable, ByVal NasRasporedKoloni As DataGridTableStyle, ByVal dgIzvSega As NasDataGrid, ByVal wIndex As Integer)

        Dim FLXGElem As FLXGIfc.FLXGElement

        FLXGElem.FLXG_Elem_Ima = False
        Dim FLXG_Kol As New FLXGIfc.FLXGDefinicija
        FLXG_Kol.FLXG_Ima = False

        Me.DodajKolonaGrid(Tabelata, NasRasporedKoloni, dgIzvSega, 1, wIndex, "xxxbrojac", "", "", "", 1, "N", "N", "", "", "N", "", "", "", _
                    "0", "", "", "", "", "", "", DataGridIfc.SpecKolonaCTAB.Nema, "", FLXGElem, FLXG_Kol)


    End Sub

    ''' <summary>
    ''' Creates one DataGridMojColumnStyle plus whatever helper table columns the settings need,
    ''' then appends the style to NasRasporedKoloni. The mapping name wEditId starts as MojImeId and
    ''' may become br__ or brg__ (counter) or rt__ (running total). A column with no formula and an
    ''' edit mode other than P gets no table column here, so its name must already exist in
    ''' Tabelata.
    ''' </summary>
    Private Sub DodajKolonaGrid(ByVal Tabelata As DataTable, ByVal NasRasporedKoloni As DataGridTableStyle, ByVal dgIzvSega As NasDataGrid, ByVal ProsecnaSirinaChar As Integer, ByVal wIndex As Integer, ByVal MojImeId As String, ByVal MojNaslov As String, ByVal MojFormula As String, _
                                            ByVal MojFormulaPoc As String, ByVal MojSirina As Integer, ByVal MojDaliSuma As String, ByVal MojKojTip As String, ByVal MojFont As String, ByVal MojKod As String, ByVal MojRTotal As String, ByVal MojRTOrigPole As String, _
                                            ByVal MojDaliEdit As String, ByVal MojPocVr As String, ByVal MojFormatStr As String, _
                                            ByVal MojTugaSifra As String, ByVal wSubGrPo As String, ByVal MojBrojac As String, ByVal MojaBoja As String, ByVal MojxProblem As String, ByVal MojFontSize As String, _
                                            ByRef wSpecKolonaCR As SpecKolonaCTAB, ByVal MojVoZbirnaKolona As String, ByVal wFLXGElem As FLXGIfc.FLXGElement, ByRef wFLXGIfc As FLXGIfc.FLXGDefinicija)

        Dim wEditId As String = MojImeId

        Dim wDaliSuma As String = MojDaliSuma
        Dim wOrigById As String = MojRTOrigPole
        Dim wFormula As String = MojFormula

        Dim VistBrojac As String = ""

        Dim KoloniKolekcija As DataGridColumnStyle

        With NasRasporedKoloni.GridColumnStyles

            Dim EditBox As Boolean = False
            ' D and P both make the cell editable; P also keeps a formula column editable through
            ' a separate plain column, created below.
            If MojDaliEdit = "D" OrElse MojDaliEdit = "P" Then
                EditBox = True
            End If

            Dim DataColStyl As DataGridMojColumnStyle
            DataColStyl = New DataGridMojColumnStyle(EditBox, dgIzvSega, dgIzvSega.DviziDesnoNaEnter, MojTugaSifra, MojaBoja.ToUpper, MojxProblem)

            ' Table columns for the id itself are created only for formula or P columns. An
            ' unknown type code clears both, so such a column falls back to mapping onto an
            ' existing table column.
            If MojFormula <> "" OrElse MojDaliEdit = "P" Then
                Dim MojTip As Type
                Dim NajdeTocenTipMiTestira As Boolean
                MojTip = GridVratiTip(MojKojTip, NajdeTocenTipMiTestira)

                If NajdeTocenTipMiTestira = False Then
                    MojFormula = ""
                    MojDaliEdit = "N"
                End If

                If MojFormula <> "" OrElse MojDaliEdit = "P" Then

                    ' With a formula and mode P, the expression lives in ed__ plus the id, while
                    ' the plain id column holds editable values. Example: id Price gives ed__Price
                    ' with the expression and Price with none. FormulaEdit = D tells the style
                    ' about this pairing.
                    If MojFormula <> "" AndAlso MojDaliEdit = "P" Then
                        Tabelata.Columns.Add("ed__" & MojImeId, MojTip, MojFormula)
                        Tabelata.Columns.Add(MojImeId, MojTip, "")

                        DataColStyl.FormulaEdit = "D"
                    Else
                        ' Computed column: DataTable evaluates MojFormula for each row, and an
                        ' expression it cannot parse raises an exception here.
                        Tabelata.Columns.Add(MojImeId, MojTip, MojFormula)

                    End If


                End If


            End If


            ' Counter modes D and G replace the mapping name through CistoDodajVistinskiBrojac
            ' (br__ or brg__ plus the id) and force an integer display format.
            If MojBrojac = "D" OrElse MojBrojac = "G" Then
                'Vrakjam VistinskiImeId, VistBrojac

                DataGridIfc.CistoDodajVistinskiBrojac(MojImeId, Tabelata, MojBrojac, VistBrojac, wEditId)

                MojFormatStr = "0"
            End If


            ' Running totals apply only to numeric columns. A Decimal rt__ column is added, and
            ' its source is RTOrigPole, or the column itself when it has a formula. Sums and the
            ' formula are switched off for the style.
            If MojRTotal = "D" AndAlso MojKojTip = "N" Then
                wEditId = "rt__" & MojImeId

                If MojFormula = "" Then
                    wOrigById = MojRTOrigPole
                Else
                    wOrigById = MojImeId
                End If

                wDaliSuma = "N"
                wFormula = ""

                Dim MojTip As Type
                Dim NajdeTocenTipMiTestira As Boolean
                MojTip = GridVratiTip("N", NajdeTocenTipMiTestira)
                Tabelata.Columns.Add(wEditId, MojTip)

            Else
                ' Any other combination normalises RTotal to N and clears the source field, so the
                ' style never carries a partial running-total setup.
                MojRTotal = "N"
                wOrigById = ""
            End If

            ' Formula columns with PocVr = D get a pc__ start-value column named after the mapping
            ' name. Running-total columns never get one, because wFormula was cleared above.
            If wFormula <> "" And MojPocVr = "D" Then

                Dim wPocVrId As String

                Dim wMojTip As Type

                wPocVrId = "pc__" & wEditId
                wMojTip = GridVratiTip("N")
                Tabelata.Columns.Add(wPocVrId, wMojTip)

            End If

            ' Numeric formula columns that are summed while subgrouping get an sg__ column; the
            ' test uses the original MojDaliSuma, not wDaliSuma.
            If wFormula <> "" AndAlso wSubGrPo <> "" AndAlso MojKojTip = "N" AndAlso MojDaliSuma = "D" Then
                Dim wEdit As String
                Dim wMojTip As Type

                wEdit = "sg__" & wEditId
                wMojTip = GridVratiTip("N")
                Tabelata.Columns.Add(wEdit, wMojTip)
            End If


            .Add(DataColStyl)

            ' Relies on the style just added sitting at index wIndex.
            KoloniKolekcija = .Item(wIndex)

            With KoloniKolekcija
                .MappingName = wEditId
                .HeaderText = MojNaslov

                ' Width is characters times the average character width; Sirina 12 with
                ' ProsecnaSirinaChar 7 gives 84. Sirina 0 gives width 0 and no header text.
                If MojSirina >= 0 Then
                    .Width = MojSirina * ProsecnaSirinaChar
                    If MojSirina = 0 Then
                        .HeaderText = ""
                    End If
                Else
                    .Width = DefSirinaTocki
                End If

                If MojKojTip = "N" Then
                    .Alignment = HorizontalAlignment.Right
                End If
                ' Empty NullText makes DBNull cells show blank.
                .NullText = ""

            End With

            ' Position 0 is the counter column, which is kept out of KoloniZaLW.
            If wIndex > 0 Then
                Me.DodajKolonaZaLW(wEditId, MojNaslov, MojSirina, MojKojTip, MojFont, MojFormatStr, ProsecnaSirinaChar, MojaBoja)
            End If

            With DataColStyl
                .ImeId = wEditId
                .KojTipPodatoci = MojKojTip
                .KojTipNumeric = "B"
                .DaliSuma = wDaliSuma
                .Kod = MojKod
                .FormulaTek = wFormula
                .FormulaNaPocSost = MojFormulaPoc
                .RTotal = MojRTotal
                .OrigPoleZaRTotal = wOrigById
                .KolonaVoGridot = wIndex
                .PocVr = MojPocVr
                .FormatStr = MojFormatStr
                .DaliBrojac = VistBrojac
                ' FontGolemina comes from the FontSize text through Konv.TxtVoInt; the font name
                ' is set only when non-blank.
                .FontGolemina = Konv.TxtVoInt(MojFontSize)
                If MojFont.Trim() <> "" Then
                    .FontIme = MojFont
                End If

                .VoZbirnaKolona = MojVoZbirnaKolona

                .FLXGElem = wFLXGElem

                ' Columns flagged for the filter panel are appended to wFLXGIfc.FLXGElem in column
                ' order.
                If wFLXGElem.FLXG_Elem_Ima Then
                    DataGridIfc.FLXG_Dodaj_Elem(wFLXGElem, wFLXGIfc)
                End If


            End With

            ' Case-insensitive id check; this column switches the cross-tab mode to
            ' OdnosPosledniDveKoloni, replacing any value set from CrTabPU.
            If wEditId.ToUpper = "ODNOSPOSL2_PU" Then
                wSpecKolonaCR = SpecKolonaCTAB.OdnosPosledniDveKoloni
            End If


        End With


    End Sub

    ''' <summary>
    ''' Empties KoloniZaLW and sets KLW to -1; it must run before DodajKolonaZaLW, which grows the
    ''' array from KLW.
    ''' </summary>
    Public Sub InicKoloniZaLW()
        ReDim KoloniZaLW(-1)
        KLW = -1
    End Sub

    ''' <summary>
    ''' Appends one entry for the grid column mapped to wVistinskiImeId, storing the title, type,
    ''' font, format and colour next to a pixel width and the raw width in characters.
    ''' </summary>
    Public Sub DodajKolonaZaLW(ByVal wVistinskiImeId As String, ByVal wImeKolona As String, ByVal wMojSirinaKolona As Integer, ByVal wMojKojTipKolona As String, ByVal wImeFont As String, ByVal wFormatStr As String, ByVal wProsecnaSirinaChar As Integer, ByVal wBojaOpc As String)
        Dim y As Integer

        KLW = KLW + 1
        ReDim Preserve KoloniZaLW(KLW)
        y = KLW
        KoloniZaLW(y).KolonaID = wVistinskiImeId
        KoloniZaLW(y).ImeKolona = wImeKolona
        ' Positive widths are scaled to 80% of characters times the average width; 12 × 7 × 0.8 =
        ' 67.2 before Konv.ObjVoInt. A hidden column (Sirina 0) therefore gets DefSirinaTocki here
        ' although its grid width is 0, and SirinaOrig = 0 still marks it.
        If wMojSirinaKolona > 0 Then
            KoloniZaLW(y).Sirina = Konv.ObjVoInt(wMojSirinaKolona * wProsecnaSirinaChar * 0.8)
        Else
            KoloniZaLW(y).Sirina = DefSirinaTocki
        End If

        KoloniZaLW(y).SirinaOrig = wMojSirinaKolona
        KoloniZaLW(y).TipNaKolona = wMojKojTipKolona
        ' Only numeric columns are right-aligned; the others keep the structure's default Align.
        If wMojKojTipKolona = "N" Then
            KoloniZaLW(y).Align = HorizontalAlignment.Right
        End If

        If wImeFont <> "" Then
            KoloniZaLW(y).ImeFont = wImeFont
        Else
            ' Without a column font, the entry takes TekProm.fontTek.
            KoloniZaLW(y).ImeFont = TekProm.fontTek
        End If

        KoloniZaLW(y).FormatStr = wFormatStr
        KoloniZaLW(y).Boja = Konv.ObjVoStr(wBojaOpc)
    End Sub

    ''' <summary>
    ''' Turns underscores in every KoloniZaLW title into line feeds; the loop runs 0 to KLW, so
    ''' nothing happens when KLW is -1.
    ''' </summary>
    Public Sub RazdeliCrLfZaLW()
        Dim y As Integer

        For y = 0 To KLW
            KoloniZaLW(y).ImeKolona = KoloniZaLW(y).ImeKolona.Replace("_", vbLf)
        Next

    End Sub


    ''' <summary>
    ''' Default image settings; NajdiGridParam calls this before parsing, so the file only needs to
    ''' state values that differ.
    ''' </summary>
    Public Shared Sub DefSlikiParam(ByRef wSlikiParam As SlikiParametri)

        wSlikiParam.FontGridCelTocki = 0
        wSlikiParam.FolderTemp = "c:\ib\SlikiTemp"
        wSlikiParam.VisinaExcel = 100
        wSlikiParam.PaddingExcel = 4
        wSlikiParam.SirExcelChars = 31
        wSlikiParam.Ekstenzija = "jpg"

    End Sub

    ''' <summary>
    ''' Creates the counter column: mode D gives br__ plus the id, any other mode gives brg__ plus
    ''' the id, both Decimal. The new name comes back in VistinskiImeId and becomes the style's
    ''' mapping name; the mode comes back in VistBrojac and is stored as DaliBrojac.
    ''' </summary>
    Public Shared Sub CistoDodajVistinskiBrojac(ByVal MojImeId As String, ByVal Tabelata As DataTable, ByVal MojBrojac As String, ByRef VistBrojac As String, ByRef VistinskiImeId As String)
        If MojBrojac = "D" Then
            VistinskiImeId = "br__" & MojImeId
        Else
            VistinskiImeId = "brg__" & MojImeId
        End If

        Tabelata.Columns.Add(VistinskiImeId, System.Type.GetType("System.Decimal"))
        VistBrojac = MojBrojac
    End Sub


    ''' <summary>
    ''' Maps words used in XML attributes to DataColumn operators, case-sensitively; Qty not-equal 0
    ''' becomes Qty &lt;&gt; 0, and Qty less-than 5 becomes Qty &lt; 5.
    ''' </summary>
    Private Shared Function Transf(ByVal wStr As String) As String
        Transf = wStr.Replace("not-equal", "<>").Replace("less-than", "<")
    End Function

    ''' <summary>
    ''' Decides whether a column element becomes a grid column. Columns with OpcKol other than D,
    ''' and every column when no optional list is given, are added. Otherwise the id is lowercased
    ''' and looked up in acOpcKoloni (added) or acNevidliviKoloni (added with RealnaSirina forced to
    ''' 0). Ids in neither list are skipped. Lookups are exact, so list entries must be lowercase to
    ''' match.
    ''' </summary>
    Private Shared Function MozeKolona(ByVal OpcKolona As String, ByVal acOpcKoloni() As String, ByVal acNevidliviKoloni() As String, ByVal wImeKolona As String, ByRef RealnaSirina As Integer) As Boolean

        If OpcKolona <> "D" Then
            Return True
        End If
        If acOpcKoloni Is Nothing Then
            Return True
        End If
        If acOpcKoloni.Length <= 0 Then
            Return True
        End If

        wImeKolona = wImeKolona.ToLower
        If Not acOpcKoloni Is Nothing Then
            If Array.IndexOf(acOpcKoloni, wImeKolona) >= 0 Then
                Return True
            End If
        End If
        If Not acNevidliviKoloni Is Nothing Then
            If Array.IndexOf(acNevidliviKoloni, wImeKolona) >= 0 Then
                RealnaSirina = 0
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Applies caller overrides from wXmlParam. A non-empty sort field replaces PodrediPo. A
    ''' non-empty subgroup field replaces SubGrPo together with ForsPrazenRedPoSubGr,
    ''' DetalniRediciGrupa, Skrati1Grp and SubSubGr, whose empty values are copied too. The other
    ''' ByRef parameters are passed in but not changed here.
    ''' </summary>
    Private Shared Sub SprovediUsloviOdParam(ByVal wXmlParam As FormatIzv.XMLParamStru, ByVal Tabelata As DataTable, ByRef SubGrPo As String, ByRef ForsPrazenRedPoSubGr As String, ByRef KojTipIzv As String, ByRef CrTabKlucRed As String, ByRef CrTabKlucRedTipovi As String, ByRef CrTabKlucKol As String, ByRef CrTabPodatoci As String, ByRef CrTabPodatTipovi As String, ByRef CrTabOstPod As String, ByRef CrTabOstPodTipovi As String, ByRef PodrediPo As String, ByRef DetalniRediciGrupa As String, ByRef CrTabSum As String, ByRef CrTabKlucTip As String, ByRef Skrati1Grp As String, ByRef acRekap() As RekapIzv, ByRef acTekstPosle() As String, ByRef ZgolFontTocki As Integer, ByRef SubSubGr As String, ByRef wSlikiParam As SlikiParametri, ByRef TrendKluc As String, ByRef TrendOpstiPolinja As String, ByRef CrTabKlucKolNaslov As String, ByRef SumarnaRedica As String)
        Dim wStr As String

        wStr = Konv.ObjVoStr(wXmlParam.Podreduvanje.PodrediPo)
        If wStr <> "" Then
            PodrediPo = wXmlParam.Podreduvanje.PodrediPo
        End If

        wStr = Konv.ObjVoStr(wXmlParam.Grupiranje.SubGrPo)
        If wStr <> "" Then
            SubGrPo = wXmlParam.Grupiranje.SubGrPo
            ForsPrazenRedPoSubGr = Konv.ObjVoStr(wXmlParam.Grupiranje.ForsPrazenRedPoSubGr)
            DetalniRediciGrupa = Konv.ObjVoStr(wXmlParam.Grupiranje.DetalniRediciGrupa)
            Skrati1Grp = Konv.ObjVoStr(wXmlParam.Grupiranje.Skrati1Grp)
            SubSubGr = Konv.ObjVoStr(wXmlParam.Grupiranje.SubSubGr)
        End If


    End Sub

    ''' <summary>
    ''' Returns the wKojToken-th underscore-separated part of a cross-tab column name, counting from
    ''' 1. For a_b_c, token 2 gives b, token 3 gives c (the remainder once no underscore is left),
    ''' and token 4 gives an empty string. A token of 0 or less also gives an empty string, because
    ''' the loop does not run.
    ''' </summary>
    Public Shared Function IzdvojPoleKolonaCrossTab(ByVal wImeKolona As String, ByVal wKojToken As Integer) As String
        Dim y As Integer
        Dim wPrviI As Integer
        Dim wStr As String


        wStr = wImeKolona

        For y = 1 To wKojToken
            wPrviI = wStr.IndexOf("_"c)
            If wPrviI < 0 Then
                If y = wKojToken Then
                    IzdvojPoleKolonaCrossTab = wStr
                    Exit Function
                Else
                    IzdvojPoleKolonaCrossTab = ""
                    Exit Function
                End If
            End If
            If y = wKojToken Then
                IzdvojPoleKolonaCrossTab = wStr.Substring(0, wPrviI)
                Exit Function
            End If
            ' Drops the part just passed along with its underscore.
            wStr = wStr.Substring(wPrviI + 1)
        Next y
        IzdvojPoleKolonaCrossTab = ""
    End Function

    ''' <summary>
    ''' Appends one element to wFLXGIfc.FLXGElem. It grows a local reference to the array with ReDim
    ''' Preserve and assigns the result back, since ReDim Preserve produces a new array that the
    ''' structure's field would not otherwise see.
    ''' </summary>
    Private Shared Sub FLXG_Dodaj_Elem(ByVal wFLXGElem As FLXGIfc.FLXGElement, ByRef wFLXGIfc As FLXGIfc.FLXGDefinicija)

        Dim wPos As Integer

        Dim MoimaLista() As FLXGIfc.FLXGElement = wFLXGIfc.FLXGElem

        If MoimaLista Is Nothing Then
            wPos = 0
            ReDim wFLXGIfc.FLXGElem(-1)
        Else
            wPos = MoimaLista.Length
        End If


        ReDim Preserve MoimaLista(wPos)
        MoimaLista(wPos) = wFLXGElem

        wFLXGIfc.FLXGElem = MoimaLista

    End Sub

    ''' <summary>
    ''' Appends a subgroup element to wFLXGIfc.FLXGGrp; a Nothing array is first made empty, so the
    ''' new element lands at index 0.
    ''' </summary>
    Private Shared Sub FLXG_Dodaj_Grp(ByVal wFLXGElem_Gr As FLXGIfc.FLXGElement, ByRef wFLXGIfc As FLXGIfc.FLXGDefinicija)

        Dim wPos As Integer

        If wFLXGIfc.FLXGGrp Is Nothing Then
            wPos = 0
            ReDim wFLXGIfc.FLXGGrp(-1)
        Else
            wPos = wFLXGIfc.FLXGGrp.Length
        End If


        ReDim Preserve wFLXGIfc.FLXGGrp(wPos)
        wFLXGIfc.FLXGGrp(wPos) = wFLXGElem_Gr

    End Sub

    ''' <summary>
    ''' Same append as FLXG_Dodaj_Grp, for FLXGPodr.
    ''' </summary>
    Private Shared Sub FLXG_Dodaj_Podr(ByVal wFLXGElem_Podr As FLXGIfc.FLXGElement, ByRef wFLXGIfc As FLXGIfc.FLXGDefinicija)

        Dim wPos As Integer

        If wFLXGIfc.FLXGPodr Is Nothing Then
            wPos = 0
            ReDim wFLXGIfc.FLXGPodr(-1)
        Else
            wPos = wFLXGIfc.FLXGPodr.Length
        End If


        ReDim Preserve wFLXGIfc.FLXGPodr(wPos)
        wFLXGIfc.FLXGPodr(wPos) = wFLXGElem_Podr

    End Sub

    ''' <summary>
    ''' Fills wFLXGElem from the FLXG_ attributes of the reader's current element, giving each
    ''' absent attribute a default. Booleans are True only for D, except Vidliv, which is True
    ''' unless the value is N. Numbers default to 0, UI_Kontrola to CheckListBox and TipDatOpseg to
    ''' None. Always returns True. The reader is left on an attribute, so the caller's MoveToElement
    ''' restores the element position.
    ''' </summary>
    Private Shared Function FLXG_Elem_Procitaj(ByVal XMLCitac As XmlTextReader, ByRef wFLXGElem As FLXGIfc.FLXGElement) As Boolean

        If XMLCitac.MoveToAttribute("FLXG_Filter_Ima") Then
            If XMLCitac.Value = "D" Then
                wFLXGElem.FLXG_Filter_Ima = True
            Else
                wFLXGElem.FLXG_Filter_Ima = False
            End If
        Else
            wFLXGElem.FLXG_Filter_Ima = False
        End If
        If XMLCitac.MoveToAttribute("FLXG_Vidliv") Then
            If XMLCitac.Value = "N" Then
                wFLXGElem.Vidliv = False
            Else
                wFLXGElem.Vidliv = True
            End If
        Else
            wFLXGElem.Vidliv = True
        End If

        If XMLCitac.MoveToAttribute("FLXG_ImeMaska") Then
            wFLXGElem.ImeMaska = XMLCitac.Value
        Else
            wFLXGElem.ImeMaska = ""
        End If

        If XMLCitac.MoveToAttribute("FLXG_RefSifra") Then
            wFLXGElem.RefSifra = XMLCitac.Value
        Else
            wFLXGElem.RefSifra = ""
        End If
        If XMLCitac.MoveToAttribute("FLXG_RefIme") Then
            wFLXGElem.RefIme = XMLCitac.Value
        Else
            wFLXGElem.RefIme = ""
        End If

        If XMLCitac.MoveToAttribute("FLXG_UI_Kontrola") Then
            wFLXGElem.UI_Kontrola = FLXGIfc.VoFLXG_Kontrola(XMLCitac.Value)
        Else
            wFLXGElem.UI_Kontrola = FLXGIfc.FLXG_Kontroli.CheckListBox
        End If

        If XMLCitac.MoveToAttribute("FLXG_DodajOpcSite") Then
            wFLXGElem.DodajOpcSite = XMLCitac.Value
        Else
            wFLXGElem.DodajOpcSite = ""
        End If
        If XMLCitac.MoveToAttribute("FLXG_DodajOpcNema") Then
            wFLXGElem.DodajOpcNema = XMLCitac.Value
        Else
            wFLXGElem.DodajOpcNema = ""
        End If

        If XMLCitac.MoveToAttribute("FLXG_Vrednost_CB") Then
            wFLXGElem.Vrednost_CB = XMLCitac.Value
        Else
            wFLXGElem.Vrednost_CB = ""
        End If

        If XMLCitac.MoveToAttribute("FLXG_KontraFilter") Then
            wFLXGElem.KontraFilter = XMLCitac.Value
        Else
            wFLXGElem.KontraFilter = ""
        End If


        If XMLCitac.MoveToAttribute("FLXG_Redosled") Then
            wFLXGElem.Redosled = XMLCitac.Value
        Else
            wFLXGElem.Redosled = ""
        End If


        If XMLCitac.MoveToAttribute("FLXG_Sirina") Then
            wFLXGElem.Sirina = Konv.ObjVoInt(XMLCitac.Value)
        Else
            wFLXGElem.Sirina = 0
        End If
        If XMLCitac.MoveToAttribute("FLXG_Visina") Then
            wFLXGElem.Visina = Konv.ObjVoInt(XMLCitac.Value)
        Else
            wFLXGElem.Visina = 0
        End If
        If XMLCitac.MoveToAttribute("FLXG_PozX") Then
            wFLXGElem.PozX = Konv.ObjVoInt(XMLCitac.Value)
        Else
            wFLXGElem.PozX = 0
        End If
        If XMLCitac.MoveToAttribute("FLXG_PozY") Then
            wFLXGElem.PozY = Konv.ObjVoInt(XMLCitac.Value)
        Else
            wFLXGElem.PozY = 0
        End If
        If XMLCitac.MoveToAttribute("FLXG_LblSirina") Then
            wFLXGElem.LblSirina = Konv.ObjVoInt(XMLCitac.Value)
        Else
            wFLXGElem.LblSirina = 0
        End If

        If XMLCitac.MoveToAttribute("FLXG_AutoRefresh") Then
            If XMLCitac.Value = "D" Then
                wFLXGElem.AutoRefresh = True
            Else
                wFLXGElem.AutoRefresh = False
            End If
        Else
            wFLXGElem.AutoRefresh = False
        End If

        If XMLCitac.MoveToAttribute("FLXG_ListaImeId") Then
            ' Trimmed, so spaces around the value in the file do not end up in the id list.
            wFLXGElem.ListaImeId = Konv.ObjVoStr(XMLCitac.Value).Trim
        Else
            wFLXGElem.ListaImeId = ""
        End If

        If XMLCitac.MoveToAttribute("FLXG_Pole2Off") Then
            wFLXGElem.Pole2Off = Konv.ObjVoInt(XMLCitac.Value)
        Else
            wFLXGElem.Pole2Off = 0
        End If

        If XMLCitac.MoveToAttribute("FLXG_KolonaDataSet") Then
            wFLXGElem.KolonaDataSet = Konv.ObjVoStr(XMLCitac.Value).Trim
        Else
            wFLXGElem.KolonaDataSet = ""
        End If

        If XMLCitac.MoveToAttribute("FLXG_TipDatOpseg") Then
            ' Text codes EQ, GEQ, LEQ, GT, LT and RANGE are mapped by TipDatOpseg; anything else
            ' gives None.
            wFLXGElem.TipDatOpseg = TipDatOpseg(Konv.ObjVoStr(XMLCitac.Value))
        Else
            wFLXGElem.TipDatOpseg = DatVre.TipDatOpseg.None
        End If

        If XMLCitac.MoveToAttribute("FLXG_DefId") Then
            wFLXGElem.FLXG_DefId = Konv.ObjVoStr(XMLCitac.Value).Trim
        Else
            wFLXGElem.FLXG_DefId = ""
        End If

        If XMLCitac.MoveToAttribute("FLXG_DefZbiren") Then
            If Konv.ObjVoStr(XMLCitac.Value).Trim = "D" Then
                wFLXGElem.FLXG_DefZbiren = True
            Else
                wFLXGElem.FLXG_DefZbiren = False
            End If
        Else
            wFLXGElem.FLXG_DefZbiren = False
        End If


        If XMLCitac.MoveToAttribute("FLXG_DefRastecki") Then
            If Konv.ObjVoStr(XMLCitac.Value).Trim = "D" Then
                wFLXGElem.FLXG_DefRastecki = True
            Else
                wFLXGElem.FLXG_DefRastecki = False
            End If
        Else
            wFLXGElem.FLXG_DefRastecki = False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Moves the columns named in NapredID (space-separated ids, any case) to the front of the grid
    ''' and of wacKoloniZaLW, with the rest after them. Within each part the existing order is kept,
    ''' not the order written in NapredID: NapredID c a with ids a, b, c, d yields a, c, b, d. The
    ''' counter column, when not named, is kept with width 0 and no header.
    ''' </summary>
    Public Shared Sub NapredKolonaGrid(ByRef NasRasporedKoloni As DataGridTableStyle, ByVal NapredID As String, ByRef wacKoloniZaLW() As KoloniOdGridot)
        NapredID = NapredID.Trim
        If NapredID = "" Then Exit Sub

        Dim MojID As String = NapredID.ToLower

        Dim AcMojaKolona() As DataGridMojColumnStyle
        Dim wacNapredKoloni() As String
        Dim wacKolona() As KoloniOdGridot
        Dim ImaGo As Boolean
        Dim MojaKolona As DataGridMojColumnStyle
        Dim wIndexOds, wIndexNapred As Integer
        Dim wImeKolona As String
        Dim wBrKolNapred, widxNapred, wIdxOds As Integer
        Dim wMojaKolona As DataGridMojColumnStyle
        ' Split on single spaces; two spaces in a row produce an empty id, which matches no
        ' column.
        wacNapredKoloni = MojID.Split(" "c)
        wBrKolNapred = wacNapredKoloni.Length
        wIndexOds = -1
        wIndexNapred = wBrKolNapred
        ' Slots 0 to count-1 are reserved for named columns; the others are appended from index
        ' wBrKolNapred upward, one slot at a time.
        ReDim AcMojaKolona(wBrKolNapred - 1)
        ' The loop variable is typed DataGridMojColumnStyle, so every style in the table style
        ' must be of that type.
        For Each MojaKolona In NasRasporedKoloni.GridColumnStyles

            ImaGo = False
            wMojaKolona = MojaKolona
            ' ImaGo is True for columns not named in NapredID, which go to the back part.
            If Array.IndexOf(wacNapredKoloni, wMojaKolona.ImeId.ToLower()) >= 0 Then
                ImaGo = False
            Else
                ImaGo = True
            End If
            wMojaKolona = Nothing


            If ImaGo = True Then

                ReDim Preserve AcMojaKolona(wIndexNapred)
                AcMojaKolona(wIndexNapred) = MojaKolona

                If MojaKolona.ImeId.ToLower = "xxxbrojac" Then
                    AcMojaKolona(wIndexNapred).Width = 0
                    AcMojaKolona(wIndexNapred).HeaderText = ""
                End If

                wIndexNapred += 1
            Else
                wIndexOds += 1
                AcMojaKolona(wIndexOds) = MojaKolona
            End If


        Next MojaKolona

        ' The table style is rebuilt from the array: all styles are removed and then re-added in
        ' the new order.
        NasRasporedKoloni.GridColumnStyles.Clear()

        For widxNapred = 0 To wIndexNapred - 1
            NasRasporedKoloni.GridColumnStyles.Add(AcMojaKolona(widxNapred))
        Next widxNapred


        wIndexOds = -1
        ' Second pass over KoloniZaLW: entries whose id is still a grid style, by exact
        ' case-sensitive match, are split the same way, with named ones to the front.
        wIndexNapred = wacKoloniZaLW.Length

        ReDim wacKolona(wIndexNapred - 1)

        ' Entries that are not named start right after the wBrKolNapred reserved front slots.
        widxNapred = wBrKolNapred - 1
        For wIdxOds = 0 To wIndexNapred - 1
            ImaGo = False
            wImeKolona = wacKoloniZaLW(wIdxOds).KolonaID
            For Each MojaKolona In NasRasporedKoloni.GridColumnStyles
                If MojaKolona.ImeId = wImeKolona Then
                    ImaGo = True
                    Exit For
                End If
            Next MojaKolona

            If ImaGo Then
                If Array.IndexOf(wacNapredKoloni, wacKoloniZaLW(wIdxOds).KolonaID.ToLower) >= 0 Then
                    wIndexOds += 1
                    wacKolona(wIndexOds) = wacKoloniZaLW(wIdxOds)
                Else
                    widxNapred += 1
                    wacKolona(widxNapred) = wacKoloniZaLW(wIdxOds)
                End If
            End If
        Next wIdxOds

        ' Trims the array to the highest back slot written.
        ReDim Preserve wacKolona(widxNapred)

        ' Replaces the caller's array through the ByRef parameter.
        wacKoloniZaLW = wacKolona

    End Sub

    ''' <summary>
    ''' Reduces the grid to the columns a grouped view needs. It keeps styles with DaliSuma D or T,
    ''' ids listed in the space-separated GrupirajPo (any case), ids starting with prazen_0, and
    ''' numeric formula columns. Everything else is dropped, including the counter column unless it
    ''' is listed. wacKoloniZaLW is then cut down to entries whose id is still in the grid, keeping
    ''' their order.
    ''' </summary>
    Public Shared Sub IscistiNeGrupniKoloniGrid(ByRef NasRasporedKoloni As DataGridTableStyle, ByVal GrupirajPo As String, ByRef wacKoloniZaLW() As KoloniOdGridot)
        Dim GP As String
        GP = GrupirajPo.ToLower

        Dim AcMojaKolona() As DataGridMojColumnStyle
        Dim wacGrupPoKoloni() As String
        Dim wacKolona() As KoloniOdGridot
        Dim ImaGo As Boolean
        Dim MojaKolona As DataGridMojColumnStyle
        Dim wIndexNovi As Integer
        Dim wImeKolona As String
        Dim widxNovi, wIdxOds, wBrKolOds As Integer
        Dim wMojaKolona As DataGridMojColumnStyle
        wacGrupPoKoloni = GP.Split(" "c)
        wIndexNovi = 0
        ' Starts empty and grows one slot per kept style.
        ReDim AcMojaKolona(-1)
        For Each MojaKolona In NasRasporedKoloni.GridColumnStyles

            ImaGo = False
            wMojaKolona = MojaKolona
            If wMojaKolona.DaliSuma = "D" OrElse wMojaKolona.DaliSuma = "T" Then
                ImaGo = True
            ElseIf Array.IndexOf(wacGrupPoKoloni, wMojaKolona.ImeId.ToLower()) >= 0 Then
                ImaGo = True
            ElseIf wMojaKolona.ImeId.ToLower().StartsWith("prazen_0") Then
                ImaGo = True
            ElseIf wMojaKolona.KojTipPodatoci = "N" AndAlso wMojaKolona.FormulaTek <> "" Then
                ImaGo = True
            Else
                ImaGo = False
            End If
            wMojaKolona = Nothing

            If ImaGo = True Then
                ReDim Preserve AcMojaKolona(wIndexNovi)
                AcMojaKolona(wIndexNovi) = MojaKolona
                wIndexNovi += 1
            End If

        Next MojaKolona

        NasRasporedKoloni.GridColumnStyles.Clear()

        For widxNovi = 0 To wIndexNovi - 1
            NasRasporedKoloni.GridColumnStyles.Add(AcMojaKolona(widxNovi))
        Next widxNovi


        ' wBrKolOds is the input length; the result is filled from index 0 and trimmed afterwards.
        wBrKolOds = wacKoloniZaLW.Length

        ReDim wacKolona(wBrKolOds - 1)

        widxNovi = -1
        For wIdxOds = 0 To wBrKolOds - 1
            ImaGo = False
            wImeKolona = wacKoloniZaLW(wIdxOds).KolonaID
            For Each MojaKolona In NasRasporedKoloni.GridColumnStyles
                If MojaKolona.ImeId = wImeKolona Then
                    ImaGo = True
                    Exit For
                End If
            Next MojaKolona

            If ImaGo Then
                widxNovi += 1
                wacKolona(widxNovi) = wacKoloniZaLW(wIdxOds)
            End If
        Next wIdxOds
        ' When nothing is kept, widxNovi stays -1 and the array becomes empty.
        ReDim Preserve wacKolona(widxNovi)
        wacKoloniZaLW = wacKolona

    End Sub

    ''' <summary>
    ''' Case-insensitive mapping of a range code from FLXG_TipDatOpseg; geq gives GreaterEqual, and
    ''' unknown text gives None.
    ''' </summary>
    Private Shared Function TipDatOpseg(ByVal wStrOpseg As String) As DatVre.TipDatOpseg

        wStrOpseg = wStrOpseg.ToUpper
        If wStrOpseg = "EQ" Then
            Return DatVre.TipDatOpseg.Equal
        ElseIf wStrOpseg = "GEQ" Then
            Return DatVre.TipDatOpseg.GreaterEqual
        ElseIf wStrOpseg = "LEQ" Then
            Return DatVre.TipDatOpseg.LessEqual
        ElseIf wStrOpseg = "GT" Then
            Return DatVre.TipDatOpseg.GreaterThan
        ElseIf wStrOpseg = "LT" Then
            Return DatVre.TipDatOpseg.LessThan
        ElseIf wStrOpseg = "RANGE" Then
            Return DatVre.TipDatOpseg.Range
        End If
        Return DatVre.TipDatOpseg.None

    End Function

    ''' <summary>
    ''' Sets the title, and optionally the width, of the first KoloniZaLW entry whose id matches
    ''' wIdKolona ignoring case. A negative wOpcSirina leaves widths alone. A value of 0 or more is
    ''' stored in Sirina as given, without the character scaling of DodajKolonaZaLW, and 0 also sets
    ''' SirinaOrig to 0. Returns False for Nothing or when no id matches.
    ''' </summary>
    Public Shared Function StaviNaslovKolonaId_LW(ByVal wIdKolona As String, ByVal wStaviNaslov As String, ByVal wOpcSirina As Integer, ByRef acKoloniZaLW() As KoloniOdGridot) As Boolean
        Dim y As Integer
        If acKoloniZaLW Is Nothing Then Return False
        wIdKolona = wIdKolona.ToLower
        For y = 0 To acKoloniZaLW.Length - 1
            If acKoloniZaLW(y).KolonaID.ToLower = wIdKolona Then
                acKoloniZaLW(y).ImeKolona = wStaviNaslov
                If wOpcSirina >= 0 Then
                    acKoloniZaLW(y).Sirina = wOpcSirina
                    If wOpcSirina = 0 Then
                        acKoloniZaLW(y).SirinaOrig = wOpcSirina
                    End If
                End If
                Return True
            End If
        Next
        Return False
    End Function

End Class
