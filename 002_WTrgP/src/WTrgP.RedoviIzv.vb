' Turns a flat DataTable into a cross-tab. Rows are grouped by row-key columns, and each distinct
' combination of column-key values becomes its own set of data columns; matching grid column
' styles and list-view columns are then built. CrTabRazvij does the whole job in order: it
' collects the column keys, creates the output columns, folds source rows into one output row per
' row key, optionally rewrites percentage or ratio columns as chosen by the form field
' bSpecKolonaCR, and then sorts the keys and lays out the grid. TransNsl builds headers from
' chosen key pieces, and NajdiRedZaKlucot looks up an output row by its row-key values.
Imports System.Data.Odbc
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports WTrgP.DataGridIfc
Imports System.ServiceProcess
Imports System.Web

Partial Public Class IzvPreglOpst
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Builds the cross-tab into CrTabela and CrRasporedKoloni, which are filled in place. The
    ''' column lists are space-separated names, each paired with an equal-length list of type codes.
    ''' CrTabKlucRed holds the row keys, CrTabKlucKol the column keys, CrTabPodatoci the values to
    ''' spread, CrTabOstPod columns copied once per row, and CrTabSum the values that also get a
    ''' per-row total. Returns False when the keys are empty or a name list and its type list differ
    ''' in length; in the latter case some columns may already have been added.
    ''' </summary>
    Private Function CrTabRazvij(ByVal dgIzvSega As NasDataGrid, ByVal gTabelata As System.Data.DataTable _
                    , ByRef CrTabela As System.Data.DataTable, ByVal NasRasporedKoloni As System.Windows.Forms.DataGridTableStyle _
                    , ByRef CrRasporedKoloni As System.Windows.Forms.DataGridTableStyle _
                    , ByVal CrTabKlucRed As String, ByVal CrTabKlucRedTipovi As String, ByVal CrTabKlucKol As String _
                    , ByVal CrTabPodatoci As String, ByVal CrTabPodatTipovi As String, ByVal CrTabOstPod As String _
                    , ByVal CrTabOstPodTipovi As String, ByVal CrTabSum As String, ByVal CrTabKlucTip As String _
                    , ByVal ProsecnaSirinaChar As Integer, ByVal CrTabKlucKolNaslov As String _
                    , ByRef CrTabRazdeliCrLf As String) As Boolean


        ' Both row and column keys are required, since a cross-tab needs each axis.
        If CrTabKlucRed.Trim = "" OrElse CrTabKlucKol.Trim = "" Then
            Return False 'zatoa sto ne mozi da bide
        End If


        Dim acKlucKoloni As String()
        Dim acKlucKoloniNaslov As String()
        Dim acKlucPodatoci As String()
        Dim acKlucPodatTip As String()
        Dim acKlucRedovi As String()
        Dim acKlucRediTip As String()
        Dim acKlucOstPod As String()
        Dim acKlucOstPodTip As String()
        Dim acKlucTip As String()
        Dim acKlucSum As String()

        Dim aaIzgDistKl As String()()
        Dim iUBKlucKoloni As Integer
        Dim iUBKlucKoloniNaslov As Integer
        Dim iUBIzgDistKl As Integer ' za toa kolku koloni za naslovi ima vo aaIzgDistKl
        Dim iUBKlucPodatoci As Integer
        Dim iUBKlucRedovi As Integer
        Dim iUBKlucOstPod As Integer
        Dim iUBKlucSum As Integer
        Dim i, j As Integer
        Dim DistKljuv As String
        Dim aOneKljuc As String()
        Dim RazlicenRed As Boolean
        Dim hshIndexDistKljuc As Collections.Hashtable
        Dim iUBCrTabKlucRedovi As Integer ' ova e za da ja pravime CrTAbela

        Dim hshDistinctVrsKljuc As Collections.Hashtable
        Dim oPodredMP As PodrediMultiPole
        Dim wNasKolona As DataGridMojColumnStyle
        Dim wNewCrossC As DataGridMojColumnStyle
        Dim ReciNoviKljuc As Object()()
        Dim ColZaRasporedNas As DataGridMojColumnStyle()
        Dim IndKljuc As Integer
        Dim Ind As Integer
        Dim SPL As Boolean
        Dim RCRC As Integer
        Dim Mojkey As String
        Dim ckr As Integer
        Dim ImeKolPrefix As String
        Dim SumaCeliot, SumaRedovi As Decimal
        Dim BrojSlogovi, BrojNovi As Integer
        Dim LenPrefixProc As Integer
        Dim oneRowLoc As DataRow
        Dim iCol As DataColumn
        Dim NovaVrednost As Decimal
        Dim AdrKolpku As String
        Dim AdrKolZbirDrKol As String
        Dim VrednostZbirDrKol As Decimal

        Dim sumCR As Decimal
        Dim KolZbirRed As String

        Dim ImeKol1 As String
        Dim PodredTek As PodrediCol
        Dim iCRonzbirraz, UBiKRCRon As Integer

        Dim iCR As Integer
        Dim iNasDr As Integer

        Dim MaksGolemina As Integer

        Dim NasKolonaCRBr As DataGridMojColumnStyle

        Dim KodKolonaTip As String
        Dim ObjRed As Object()

        Dim OldNewColSchema As Boolean

        Dim brkol As Integer


        SPL = False
        ' All four special modes post-process columns after aggregation, so SPL records that the
        ' pass at the end is needed.
        If bSpecKolonaCR = SpecKolonaCTAB.ProcentOdGrandTotal _
                OrElse bSpecKolonaCR = SpecKolonaCTAB.ProcentOdZbirKolona _
                OrElse bSpecKolonaCR = SpecKolonaCTAB.ProcentOdZbirRed _
                OrElse bSpecKolonaCR = SpecKolonaCTAB.OdnosPosledniDveKoloni _
                Then
            SPL = True

            ' The count is taken before the loop, so the columns added inside it are not scanned
            ' again.
            iCRonzbirraz = gTabelata.Columns.Count
            For iCR = 0 To iCRonzbirraz - 1
                ImeKol1 = gTabelata.Columns(iCR).ColumnName.ToUpper

                ' Column names are upper-cased before comparing, so this only matches when
                ' bSpecKolonaImeCR is itself in upper case.
                If ImeKol1 = bSpecKolonaImeCR AndAlso bSpecKolonaCR <> SpecKolonaCTAB.OdnosPosledniDveKoloni Then
                    ' Empty NAME_PU source columns are added so that, if listed in CrTabPodatoci,
                    ' they get cross-tab copies that the percentage pass later overwrites.
                    gTabelata.Columns.Add(ImeKol1 & "_PU", GridVratiTip("N"))
                End If
            Next
            If bSpecKolonaCR = SpecKolonaCTAB.OdnosPosledniDveKoloni Then
                gTabelata.Columns.Add("OdnosPosl2_PU", GridVratiTip("N"))
            End If
        End If

        acKlucKoloni = CrTabKlucKol.Trim.Split(" "c)
        iUBKlucKoloni = UBound(acKlucKoloni)

        ' Column-header selection is optional; -1 later means headers show the raw key values.
        If Konv.ObjVoStr(CrTabKlucKolNaslov).Trim <> "" Then
            acKlucKoloniNaslov = CrTabKlucKolNaslov.Trim.Split(" "c)
            iUBKlucKoloniNaslov = UBound(acKlucKoloniNaslov)
        Else
            iUBKlucKoloniNaslov = -1
        End If

        iUBIzgDistKl = -1
        ' The array of distinct column keys grows in steps of 20 and is trimmed after the scan.
        ReDim aaIzgDistKl(20)

        iUBCrTabKlucRedovi = gTabelata.Rows.Count

        hshIndexDistKljuc = New Collections.Hashtable

        ' First pass: collect each distinct combination of column-key values, in the order it
        ' first appears. Values are trimmed so they match the column names built below.
        For i = 0 To iUBCrTabKlucRedovi - 1

            RazlicenRed = False
            With gTabelata.Rows(i)

                RazlicenRed = True
                DistKljuv = ""
                For j = 0 To iUBKlucKoloni
                    ' The "##" separator keeps combinations such as "A"+"BC" and "AB"+"C" apart.
                    DistKljuv &= .Item(acKlucKoloni(j)).ToString.Trim & "##"
                Next

                If hshIndexDistKljuc.Item(DistKljuv) IsNot Nothing Then
                    RazlicenRed = False
                End If

                If RazlicenRed Then

                    ReDim aOneKljuc(iUBKlucKoloni)

                    For j = 0 To iUBKlucKoloni
                        aOneKljuc(j) = .Item(acKlucKoloni(j)).ToString.Trim
                    Next

                    If iUBIzgDistKl = UBound(aaIzgDistKl) Then
                        ReDim Preserve aaIzgDistKl(iUBIzgDistKl + 20)
                    End If

                    iUBIzgDistKl += 1
                    aaIzgDistKl(iUBIzgDistKl) = aOneKljuc
                    hshIndexDistKljuc.Item(DistKljuv) = iUBIzgDistKl
                End If
            End With

        Next ' i

        ' Trims the array to the real count; with no rows it becomes empty.
        ReDim Preserve aaIzgDistKl(iUBIzgDistKl)


        acKlucPodatoci = CrTabPodatoci.Trim.Split(" "c)
        acKlucPodatTip = CrTabPodatTipovi.Trim.Split(" "c)
        If UBound(acKlucPodatoci) <> UBound(acKlucPodatTip) Then
            Return False
        End If

        iUBKlucPodatoci = UBound(acKlucPodatoci)
        ' One output column per data column for each distinct key, named data name plus "_"-joined
        ' key values. For example, IZNOS with keys A and B gives IZNOS_A_B.
        For i = 0 To iUBIzgDistKl
            Mojkey = ""
            For j = 0 To iUBKlucKoloni
                Mojkey &= "_" & aaIzgDistKl(i)(j)
            Next
            For j = 0 To iUBKlucPodatoci
                CrTabela.Columns.Add(acKlucPodatoci(j) & Mojkey, GridVratiTip(acKlucPodatTip(j)))
            Next
        Next

        ' Starts as an empty array, so Array.IndexOf below still works when no sum columns are
        ' given.
        ReDim acKlucSum(-1) 'za sigurnost
        iUBKlucSum = -1

        If CrTabSum.Trim <> "" Then
            acKlucSum = CrTabSum.Trim.Split(" "c)
            iUBKlucSum = UBound(acKlucSum)
            For j = 0 To iUBKlucSum
                ' Sum columns are always created as numeric, whatever the source type.
                CrTabela.Columns.Add("CrSum_" & acKlucSum(j), GridVratiTip("N")) 'zatoa sto treba da si go prezeme Tipot od original i slicno
            Next
        End If

        acKlucRedovi = CrTabKlucRed.Trim.Split(" "c)
        acKlucRediTip = CrTabKlucRedTipovi.Trim.Split(" "c)
        If UBound(acKlucRedovi) <> UBound(acKlucRediTip) Then
            Return False
        End If

        iUBKlucRedovi = UBound(acKlucRedovi)
        For i = 0 To iUBKlucRedovi
            CrTabela.Columns.Add(acKlucRedovi(i), GridVratiTip(acKlucRediTip(i)))
        Next

        acKlucOstPod = CrTabOstPod.Trim.Split(" "c)
        acKlucOstPodTip = CrTabOstPodTipovi.Trim.Split(" "c)
        If UBound(acKlucOstPod) <> UBound(acKlucOstPodTip) Then
            Return False
        End If

        iUBKlucOstPod = UBound(acKlucOstPod)
        For i = 0 To iUBKlucOstPod
            CrTabela.Columns.Add(acKlucOstPod(i), GridVratiTip(acKlucOstPodTip(i)))
        Next

        ' These helpers run after all key, data and sum columns exist and before any row is added.
        DodajFlagKolona(CrTabela)
        DodajBrojacKolona(CrTabela)
        CistoDodajVistinskiBrojac("BrojRed", CrTabela, "D", Nothing, Nothing)

        'Toa sto ima vo hashtabelata hshDistinctVrsKljuc ja odreduva karakteristikata
        '  i govori dali vo krajna smetka treba da dodadi istov (zavrsen) zapisnik ili
        '  aritmetiki e dodaden na nekoj postoen zapisnik
        hshDistinctVrsKljuc = New Collections.Hashtable

        Dim indKlucZaKrajniRedovi As Integer '--- Toa sto treba da go stavi vo koja redica od krajniot izvestaj

        Dim BrIzvRed As Integer = 0 'ova e broj na izvestuvanja
        Dim bDodadiFlag As Boolean
        Dim NewRedOrig As DataRow
        Dim CrNewRow As DataRow
        Dim IndColKR As String
        Dim KrColVal As Object

        Dim _IndexScroll As Int32

        _IndexScroll = 0
        sumCR = 0
        ' Second pass: each source row is added into the output row for its row key. A new output
        ' row is created the first time a key is seen.
        For i = 0 To iUBCrTabKlucRedovi - 1

            ' Application.DoEvents runs every 100 rows so the form stays responsive during long
            ' loops.
            If (_IndexScroll = 100) Then
                _IndexScroll = 0
                Application.DoEvents()
            End If
            _IndexScroll += 1

            NewRedOrig = gTabelata.Rows(i)

            With NewRedOrig
                DistKljuv = ""
                For j = 0 To iUBKlucRedovi
                    ' Unlike the column key, row-key values are not trimmed, so "A" and "A " give
                    ' separate output rows.
                    DistKljuv &= .Item(acKlucRedovi(j)).ToString & "##"
                Next j
            End With

            KrColVal = hshDistinctVrsKljuc.Item(DistKljuv)

            If KrColVal Is Nothing Then

                '/ ne go nema DistinctKluč-от
                bDodadiFlag = True
            Else
                '/ Vekje postoi
                bDodadiFlag = False
                indKlucZaKrajniRedovi = KrColVal

            End If

            With NewRedOrig
                If bDodadiFlag Then

                    CrNewRow = CrTabela.NewRow()
                    For j = 0 To iUBKlucRedovi ' KlucRedovi
                        IndColKR = acKlucRedovi(j)
                        CrNewRow(IndColKR) = .Item(IndColKR)
                    Next j

                    CrTabela.Rows.Add(CrNewRow)
                    hshDistinctVrsKljuc.Item(DistKljuv) = BrIzvRed
                    BrIzvRed = BrIzvRed + 1

                    ' Other columns are filled only when the output row is created, so they come
                    ' from the first source row of each group.
                    For j = 0 To iUBKlucOstPod
                        IndColKR = acKlucOstPod(j)
                        CrNewRow(IndColKR) = .Item(IndColKR)
                    Next j
                Else
                    CrNewRow = CrTabela.Rows(indKlucZaKrajniRedovi)
                End If

                ' Rebuilds the same trimmed suffix used when the columns were named, so each value
                ' lands in the column for its column key.
                Mojkey = ""
                For j = 0 To iUBKlucKoloni
                    Mojkey &= "_" & .Item(acKlucKoloni(j)).ToString.Trim
                Next

                For j = 0 To iUBKlucPodatoci
                    IndColKR = acKlucPodatoci(j)
                    ' Numeric values add up per cell. Example: rows (R1,A,10), (R1,B,5) and
                    ' (R1,A,3) give IZNOS_A=13 and IZNOS_B=5 on row R1, and with IZNOS in
                    ' CrTabSum, CrSum_IZNOS=18.
                    If acKlucPodatTip(j) = "N" Then
                        NovaVrednost = Konv.ObjVoDec(.Item(IndColKR))

                        CrNewRow.Item(IndColKR & Mojkey) = Konv.ObjVoDec(CrNewRow.Item(IndColKR & Mojkey)) + NovaVrednost
                        ' sumCR is the grand total of every numeric data value, across all numeric
                        ' data columns.
                        sumCR += NovaVrednost

                        If Array.IndexOf(acKlucSum, IndColKR) >= 0 Then
                            CrNewRow.Item("CrSum_" & IndColKR) = Konv.ObjVoDec(CrNewRow.Item("CrSum_" & IndColKR)) + NovaVrednost
                        End If
                    Else
                        ' Non-numeric values are overwritten, so the last source row of the group
                        ' wins.
                        CrNewRow.Item(IndColKR & Mojkey) = .Item(IndColKR)
                    End If
                Next
            End With

        Next i

        'Stavanje na vistinski procent vo SPECSlucaj
        If SPL Then

            ' Percentage columns are found by this upper-case prefix. The text after it (for
            ' example "_A") is appended to bSpecKolonaImeCR to find the base value in the same
            ' row. Each branch also writes CrSum_ plus this prefix, so that column must exist
            ' through CrTabSum.
            ImeKolPrefix = (bSpecKolonaImeCR & "_PU").ToUpper
            BrojSlogovi = CrTabela.Rows.Count
            LenPrefixProc = ImeKolPrefix.Length
            SumaRedovi = 0

            If bSpecKolonaCR = SpecKolonaCTAB.ProcentOdGrandTotal Then

                ' With a zero grand total no percentages are written, which avoids dividing by
                ' zero.
                If sumCR <> 0 Then
                    For BrojNovi = 0 To BrojSlogovi - 1 ' mora da ja prebaruvam celata distabela Oldrow 
                        oneRowLoc = CrTabela.Rows.Item(BrojNovi)
                        SumaRedovi = 0
                        For Each iCol In CrTabela.Columns
                            If iCol.ColumnName.ToUpper.StartsWith(ImeKolPrefix) Then
                                ' Example: with sumCR=200 and X_A=50, X_PU_A becomes 25. Each cell
                                ' is rounded to 4 places, while the row total adds up the
                                ' unrounded values.
                                NovaVrednost = Konv.ObjVoDec(oneRowLoc.Item(bSpecKolonaImeCR & iCol.ColumnName.Substring(LenPrefixProc))) / sumCR * 100 'zts ni treba za sega vo procenti
                                oneRowLoc.Item(iCol) = Math.Round(NovaVrednost, 4)

                                SumaRedovi += NovaVrednost
                            End If
                        Next
                        oneRowLoc.Item("CrSum_" & ImeKolPrefix) = Math.Round(SumaRedovi, 4)
                    Next
                End If

            ElseIf bSpecKolonaCR = SpecKolonaCTAB.ProcentOdZbirRed Then

                ' Percent of the row: each base value is divided by the sum of that row's base
                ' values. Rows with a zero sum are left untouched. Example: X_A=30 and X_B=10 give
                ' 75 and 25, with a total of 100.
                For BrojNovi = 0 To BrojSlogovi - 1 ' mora da ja prebaruvam celata distabela Oldrow 

                    'Pminuvam nadvor za da smetam Suma i posle ja konvertiram
                    oneRowLoc = CrTabela.Rows.Item(BrojNovi)
                    SumaCeliot = 0
                    For Each iCol In CrTabela.Columns
                        If iCol.ColumnName.ToUpper.StartsWith(ImeKolPrefix) Then
                            SumaCeliot += Konv.ObjVoDec(oneRowLoc.Item(bSpecKolonaImeCR & iCol.ColumnName.Substring(LenPrefixProc)))
                        End If
                    Next
                    SumaRedovi = 0
                    If SumaCeliot <> 0 Then
                        For Each iCol In CrTabela.Columns
                            If iCol.ColumnName.ToUpper.StartsWith(ImeKolPrefix) Then
                                NovaVrednost = Konv.ObjVoDec(oneRowLoc.Item(bSpecKolonaImeCR & iCol.ColumnName.Substring(LenPrefixProc))) / SumaCeliot * 100
                                oneRowLoc.Item(iCol) = Math.Round(NovaVrednost, 4)

                                SumaRedovi += NovaVrednost
                            End If
                        Next
                        oneRowLoc.Item("CrSum_" & ImeKolPrefix) = Math.Round(SumaRedovi, 4)
                    End If
                Next

            ElseIf bSpecKolonaCR = SpecKolonaCTAB.ProcentOdZbirKolona Then

                Dim NovRedZbKoloni As DataRow
                ' A detached row, never added to the table, is used only to add up each base
                ' column over all rows.
                NovRedZbKoloni = CrTabela.NewRow
                For BrojNovi = 0 To BrojSlogovi - 1
                    oneRowLoc = CrTabela.Rows.Item(BrojNovi)
                    For Each iCol In CrTabela.Columns
                        If iCol.ColumnName.ToUpper.StartsWith(ImeKolPrefix) Then
                            AdrKolZbirDrKol = bSpecKolonaImeCR & iCol.ColumnName.Substring(LenPrefixProc)
                            NovRedZbKoloni.Item(AdrKolZbirDrKol) = Konv.ObjVoDec(NovRedZbKoloni.Item(AdrKolZbirDrKol)) + Konv.ObjVoDec(oneRowLoc.Item(AdrKolZbirDrKol))
                        End If
                    Next
                Next

                'Pminuvam nadvor za da smetam Suma i posle ja konvertiram
                For BrojNovi = 0 To BrojSlogovi - 1 ' mora da ja prebaruvam celata distabela Oldrow 
                    oneRowLoc = CrTabela.Rows.Item(BrojNovi) ' od originalniot
                    SumaRedovi = 0
                    For Each iCol In CrTabela.Columns
                        If iCol.ColumnName.ToUpper.StartsWith(ImeKolPrefix) Then
                            AdrKolpku = bSpecKolonaImeCR & iCol.ColumnName.Substring(LenPrefixProc)
                            VrednostZbirDrKol = Konv.ObjVoDec(NovRedZbKoloni.Item(AdrKolpku))
                            ' Columns whose total is zero keep their value and add nothing to the
                            ' row total.
                            If VrednostZbirDrKol <> 0 Then
                                NovaVrednost = Konv.ObjVoDec(oneRowLoc.Item(AdrKolpku)) / VrednostZbirDrKol * 100
                                oneRowLoc.Item(iCol) = Math.Round(NovaVrednost, 4)

                                SumaRedovi += NovaVrednost
                            End If
                        End If
                    Next
                    oneRowLoc.Item("CrSum_" & ImeKolPrefix) = Math.Round(SumaRedovi, 4)
                Next

            ElseIf bSpecKolonaCR = SpecKolonaCTAB.OdnosPosledniDveKoloni Then
                Dim StrPK1, StrPK2 As String

                ' StrPK1 and StrPK2 are filled by reference; the ratio is only applied when both
                ' names are non-empty.
                OdrediIminjaPosledniDveKoloni(CrTabela, StrPK1, StrPK2)

                If StrPK1 <> "" AndAlso StrPK2 <> "" Then
                    For BrojNovi = 0 To BrojSlogovi - 1 ' mora da ja prebaruvam celata distabela Oldrow 
                        oneRowLoc = CrTabela.Rows.Item(BrojNovi) ' od originalniot
                        ResiOdnosPoslDveKoloni(oneRowLoc, StrPK1, StrPK2)
                    Next
                End If

            End If

        End If


        RCRC = -1

        acKlucTip = CrTabKlucTip.Trim.Split(" "c)

        ' Fits the sort-type codes to the number of column keys. Missing codes are Nothing and
        ' fall back to "S" below.
        ReDim Preserve acKlucTip(iUBKlucKoloni)
        ReDim ReciNoviKljuc(iUBIzgDistKl)

        'za sortiranje
        For IndKljuc = 0 To iUBIzgDistKl
            ' Each key becomes a list of type and value pairs. Two key columns give {type0,
            ' value0, type1, value1}, which PodrediMultiPole uses to order the keys.
            ReDim ObjRed(2 * iUBKlucKoloni + 1)

            For brkol = 0 To iUBKlucKoloni
                KodKolonaTip = Konv.ObjVoStr(acKlucTip(brkol))
                If KodKolonaTip = "" Then
                    KodKolonaTip = "S"
                End If

                ObjRed(brkol * 2) = KodKolonaTip
                ObjRed(brkol * 2 + 1) = aaIzgDistKl(IndKljuc)(brkol)
            Next

            ReciNoviKljuc(IndKljuc) = ObjRed
        Next


        oPodredMP = New PodrediMultiPole
        ' Only the order of grid columns follows this sort; CrTabela keeps its columns in
        ' first-seen order.
        Array.Sort(ReciNoviKljuc, oPodredMP)

        ' Resets the list-view column list before the DodajKolonaZaLW calls below add to it.
        bDataGridIfc.InicKoloniZaLW()

        MaksGolemina = 50
        ' Holds the generated columns when they must be sorted; it starts with 51 slots and grows
        ' by 100.
        ReDim ColZaRasporedNas(MaksGolemina)

        ckr = -1

        OldNewColSchema = False

        iNasDr = 0

        For Each wNasKolona In NasRasporedKoloni.GridColumnStyles
            Dim iCRCC As Integer
            iCRCC = Array.IndexOf(acKlucPodatoci, wNasKolona.ImeId)
            If iCRCC >= 0 Then
                iNasDr = iNasDr + 1
            End If
        Next 'wNasKolona

        ' With more than one data column in the layout, the generated columns are gathered and
        ' sorted as one block after the other columns. With one, they take the place of the data
        ' column.
        If iNasDr > 1 Then
            OldNewColSchema = True
        End If


        '/ ovde vo slucaj na OldNewColSchema mora da se pogleda
        For Each wNasKolona In NasRasporedKoloni.GridColumnStyles
            Dim iCRCC As Integer
            iCRCC = Array.IndexOf(acKlucPodatoci, wNasKolona.ImeId)
            If iCRCC >= 0 Then

                For Ind = 0 To iUBIzgDistKl
                    Mojkey = ""
                    For j = 0 To iUBKlucKoloni

                        Mojkey = Mojkey & "_" & Konv.ObjVoStr(ReciNoviKljuc(Ind)(j * 2 + 1))
                    Next j

                    KolZbirRed = wNasKolona.ImeId & Mojkey
                    wNewCrossC = New DataGridMojColumnStyle(wNasKolona.Editabilno, dgIzvSega, dgIzvSega.DviziDesnoNaEnter _
                                                            , "", wNasKolona.BojaStr, wNasKolona.xProblem)

                    ' The key values plus the data name, such as A_B_IZNOS. This is the sort key
                    ' for PodrediCol and the header text in the sorted-block mode.
                    wNewCrossC.Podredlivo = Mojkey.Substring(1) & "_" & wNasKolona.ImeId

                    If Not OldNewColSchema Then
                        CrRasporedKoloni.GridColumnStyles.Add(wNewCrossC)
                        RCRC = RCRC + 1 'ova mislam vo OldNewColSchema treba da nema uslov
                    End If

                    'ovde e kodot za dodavanje na kolona
                    With wNewCrossC
                        ' The mapping name equals the CrTabela column name built earlier, which
                        ' binds the style to its data.
                        .MappingName = KolZbirRed
                        If iUBKlucKoloniNaslov >= 0 Then
                            .HeaderText = TransNsl(Mojkey.Substring(1), iUBKlucKoloniNaslov, acKlucKoloniNaslov)
                        Else
                            .HeaderText = Mojkey.Substring(1)
                        End If

                        .Width = wNasKolona.Width

                        .Alignment = wNasKolona.Alignment
                        .NullText = ""

                        .ImeId = KolZbirRed

                        .KojTipPodatoci = wNasKolona.KojTipPodatoci
                        .KojTipNumeric = "B"

                        .DaliSuma = wNasKolona.DaliSuma

                        .Kod = wNasKolona.Kod
                        .FormulaTek = wNasKolona.FormulaTek
                        .FormulaNaPocSost = wNasKolona.FormulaNaPocSost
                        .RTotal = wNasKolona.RTotal
                        .OrigPoleZaRTotal = wNasKolona.OrigPoleZaRTotal

                        ' In the sorted-block mode this position is replaced once the block is
                        ' sorted.
                        .KolonaVoGridot = RCRC

                        .PocVr = wNasKolona.PocVr

                        .FormatStr = wNasKolona.FormatStr

                        .FontGolemina = wNasKolona.FontGolemina

                        If wNasKolona.FontIme <> "" Then
                            .FontIme = wNasKolona.FontIme
                        End If


                        If Not OldNewColSchema Then
                            bDataGridIfc.DodajKolonaZaLW(.ImeId, .HeaderText _
                                                 , .Width, .KojTipPodatoci, "" _
                                                 , .FormatStr, ProsecnaSirinaChar _
                                                 , wNasKolona.BojaStr)
                        End If

                    End With


                    ckr = ckr + 1
                    If ckr > MaksGolemina Then
                        MaksGolemina = MaksGolemina + 100
                        ReDim Preserve ColZaRasporedNas(MaksGolemina)
                    End If
                    ColZaRasporedNas(ckr) = wNewCrossC

                Next 'ind vnatresen for

            Else '    If iCRCC >= 0 Then
                ' The same style object from the source layout is added to the new layout.
                CrRasporedKoloni.GridColumnStyles.Add(wNasKolona)
                RCRC = RCRC + 1
                wNasKolona.KolonaVoGridot = RCRC

                ' A non-data column that ends up first in the layout is not registered with
                ' DodajKolonaZaLW.
                If RCRC <> 0 Then
                    With wNasKolona
                        bDataGridIfc.DodajKolonaZaLW(.ImeId, .HeaderText _
                                        , .Width, .KojTipPodatoci, "" _
                                        , .FormatStr, ProsecnaSirinaChar _
                                        , .BojaStr)
                    End With
                End If

            End If

        Next 'wNasKolona


        If OldNewColSchema Then

            ' Trims the buffer to the columns actually made, so the sort sees no empty slots.
            ReDim Preserve ColZaRasporedNas(ckr)

            PodredTek = New PodrediCol
            Array.Sort(ColZaRasporedNas, PodredTek)

            UBiKRCRon = ColZaRasporedNas.Length

            For iCRonzbirraz = 0 To UBiKRCRon - 1
                wNewCrossC = ColZaRasporedNas(iCRonzbirraz)

                NasKolonaCRBr = wNewCrossC

                RCRC = RCRC + 1
                NasKolonaCRBr.KolonaVoGridot = RCRC

                If iUBKlucKoloniNaslov >= 0 Then
                    ' Headers are rebuilt from Podredlivo, so the selection indices can also pick
                    ' the data name, which is its last piece.
                    NasKolonaCRBr.HeaderText = TransNsl(NasKolonaCRBr.Podredlivo, iUBKlucKoloniNaslov, acKlucKoloniNaslov)
                Else
                    NasKolonaCRBr.HeaderText = NasKolonaCRBr.Podredlivo
                End If

                CrRasporedKoloni.GridColumnStyles.Add(wNewCrossC)

                With NasKolonaCRBr
                    bDataGridIfc.DodajKolonaZaLW(.ImeId, .HeaderText _
                                    , .Width, .KojTipPodatoci, "" _
                                    , .FormatStr, ProsecnaSirinaChar _
                                    , wNewCrossC.BojaStr)
                End With

            Next
        End If

        ' With "D", each underscore in a header becomes a line break, so key parts stack on
        ' separate lines.
        If CrTabRazdeliCrLf = "D" Then
            For Each NasKolonaCRBr In CrRasporedKoloni.GridColumnStyles
                NasKolonaCRBr.HeaderText = NasKolonaCRBr.HeaderText.Replace("_", vbLf)
                ' Hidden columns (width 0) get an empty header in both branches.
                If NasKolonaCRBr.Width = 0 Then
                    NasKolonaCRBr.HeaderText = ""
                End If
            Next

            bDataGridIfc.RazdeliCrLfZaLW()
        Else
            For Each NasKolonaCRBr In CrRasporedKoloni.GridColumnStyles
                If NasKolonaCRBr.Width = 0 Then
                    NasKolonaCRBr.HeaderText = ""
                End If
            Next

        End If

        Return True

    End Function

    ''' <summary>
    ''' Splits an underscore-joined key and joins the pieces named by the 1-based indices in
    ''' acKlucKoloniNaslov, in that order. Example: "A_B" with indices "2 1" gives "B_A". Indices
    ''' out of range are skipped, and an empty string comes back if none fit. Key values that
    ''' contain "_" split into extra pieces.
    ''' </summary>
    Private Function TransNsl(ByVal wPodredlivo As String, ByVal iUBKlucKoloniNaslov As Integer _
                    , ByVal acKlucKoloniNaslov As String()) As String

        Dim acKratenka() As String
        Dim iUBKr As Integer
        Dim ime As String
        Dim ind As Integer
        Dim iak2 As Integer

        If Konv.ObjVoStr(wPodredlivo).Trim = "" OrElse iUBKlucKoloniNaslov < 0 Then
            Return wPodredlivo
        End If

        acKratenka = wPodredlivo.Trim.Split("_"c)
        iUBKr = UBound(acKratenka)
        If iUBKr < 0 Then
            Return wPodredlivo
        End If

        ime = ""
        For iak2 = 0 To iUBKlucKoloniNaslov
            ' The list is 1-based, so 1 selects the first piece.
            ind = Konv.TxtVoInt(acKlucKoloniNaslov(iak2)) - 1
            If ind >= 0 AndAlso ind <= iUBKr Then
                If ime <> "" Then
                    ime = ime & "_"
                End If
                ime = ime & acKratenka(ind)
            End If
        Next

        Return ime
    End Function


    ''' <summary>
    ''' Linear search of the first wKolkuNoviRedici rows of CrTabela for a row whose row-key values
    ''' equal those of TekRed, compared as untrimmed strings. Returns Nothing if no row matches.
    ''' wKolkuNoviRedici must not exceed the row count.
    ''' </summary>
    Private Function NajdiRedZaKlucot(ByVal htKoloni As Collections.Hashtable _
                        , ByVal TekRed As DataRow _
                        , ByVal CrTabela As System.Data.DataTable _
                        , ByVal acKlucRedovi As String() _
                        , ByVal iUBKlucRedovi As Integer _
                        , ByVal wKolkuNoviRedici As Integer) As System.Data.DataRow

        Dim oRedKrajniIzvestaj As DataRow
        Dim MatchRed As Boolean
        Dim ImeKol As String
        Dim Ind As Integer
        Dim iak2 As Integer

        Dim DistKljuv As String

        With TekRed
            DistKljuv = ""
            For iak2 = 0 To iUBKlucRedovi
                DistKljuv &= .Item(acKlucRedovi(iak2)).ToString & "##"
            Next iak2
        End With


        oRedKrajniIzvestaj = Nothing
        For Ind = 0 To wKolkuNoviRedici - 1
            MatchRed = True

            With CrTabela.Rows(Ind)
                For iak2 = 0 To iUBKlucRedovi
                    ImeKol = acKlucRedovi(iak2)
                    ' Stops at the first differing key column and moves on to the next candidate
                    ' row.
                    If TekRed.Item(ImeKol).ToString <> .Item(ImeKol).ToString Then
                        MatchRed = False
                        Exit For
                    End If
                Next iak2
            End With

            If MatchRed Then
                oRedKrajniIzvestaj = CrTabela.Rows(Ind)
                Exit For
            End If

        Next Ind

        Return oRedKrajniIzvestaj
    End Function
End Class
