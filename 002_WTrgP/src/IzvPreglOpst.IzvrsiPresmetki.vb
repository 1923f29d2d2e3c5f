' Computes a report grid's totals, running totals, counters and group subtotals in a DataTable,
' and passes the table back through Tabela, which may be a replacement. Each added marker row is
' identified by its xxxsum12 value. IzvrsiPresmetki can filter and re-sort the table and insert an
' opening-balance row. It then makes one pass for grand totals and counters. When grouping is set,
' a second pass closes each group through DodajSubTotal and the nested sub-levels through
' Dodaj_SubSub and Dodaj_PodSumiSubSub, which reset a level's slots in the shared per-level sum,
' count and start-row arrays right after using them. Grand-total rows, recapitulations and a new
' 0-based xxxbrojac numbering come last.
Imports WTrgP.OfficeExcel.ExcelGenerator

Partial Public Class IzvPreglOpst
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Tabela is ByRef because filtering, or grouping without detail rows, replaces it with a new
    ''' table added to the same DataSet. PodrediPo is also written back: it becomes "xxxbrojac" when
    ''' only a filter is given. acIdSumi receives the sum column ids and stays Nothing when there
    ''' are none. Flags are compared with literal "D" or "N", so any other value takes the branch
    ''' for "not D" or "not N".
    ''' </summary>
    Private Sub IzvrsiPresmetki(ByRef Tabela As DataTable, _
    ByVal NasRasporedKoloni As DataGridTableStyle, ByVal GrupiranjePo As String, _
    ByVal ForsPrazenRedPoSubGr As String, _
    ByVal acSpremniVrednosti() As Object, _
    ByVal Skrati1Grp As String, _
    ByRef acIdSumi() As String, ByRef PodrediPo As String, _
    ByVal DetalniRediciGrupa As String, _
    ByVal acRekap() As DataGridIfc.RekapIzv, _
    ByVal SubSubGr As String, _
    ByVal SumarnaRedicaDali As String, _
    ByVal wFilterExpr As String, _
    ByVal wSumaPredPodatoci As String, _
    ByVal wSpoiSubIsti As String, _
    ByVal wMasterSortPoGrupa As String)

        Dim NovaRedica As DataRow
        Dim CurrColSt As DataGridMojColumnStyle
        Dim CurrInner As DataRow
        Dim aImiSumi(), aImiBrojaci() As String
        Dim aImiFormulaEdit() As String
        Dim KoloniBr, BrSumi, BrBrojaci, BrFormulaEdit As Integer
        Dim IdVremen, IdPoleRTotal() As String
        Dim rSuma(), rVoGrupata() As Decimal
        Dim rRTotalSuma(), rSumaVoGrupata() As Decimal
        Dim bDaliRTotal() As Boolean
        Dim BrGurpi, BeseGroup, PrvPat As Integer
        Dim acBeseGroup() As String
        Dim acBrojaciSubtot() As String
        Dim ai As Integer
        Dim DodadeniPrazniRediciZaSub As Boolean
        Dim rSumaBezTreciPlusRed, rSumaBezTreciMinusRed As Decimal

        Dim acSubSub() As Integer
        Dim iSubSub, SubSubKolona, PoslNivoDodadeno As Integer
        Dim acSubSubGr() As String
        Dim SubSubTekSuma()() As Decimal
        Dim SubSubSubKolku(), SubSubTekKolku() As Integer

        Dim KoloniIndex, RedIndex As Integer

        ' -1 means "no entry": each counter is the upper bound of its parallel arrays, so every
        ' loop up to BrSumi, BrBrojaci or BrFormulaEdit runs zero times when no column qualified.
        BrSumi = -1
        BrBrojaci = -1
        BrFormulaEdit = -1
        ' These columns are added before any Clone below, so a copied schema includes them.
        Tabela.Columns.Add("prazen_00", DataGridIfc.GridVratiTip("S"))
        Tabela.Columns.Add("prazen_01", DataGridIfc.GridVratiTip("S"))
        Tabela.Columns.Add("prazen_02", DataGridIfc.GridVratiTip("S"))

        If PodrediPo <> "" Or wFilterExpr <> "" Then
            'presortiranje vo data table-ot 
            Dim NewTab As DataTable = Tabela.Clone   'kreiraj prazen data table identicen na Tabela
            Dim NewDS As DataSet = Tabela.DataSet
            ' "1=1" matches every row, so a sort without a filter still goes through Select.
            Dim wExpr As String = "1=1"
            If wFilterExpr.Trim <> "" Then
                wExpr = wFilterExpr

            End If
            Dim Redici() As DataRow
            Dim A As DataRow
            If PodrediPo <> "" Then
                ' Select with CurrentRows leaves out deleted rows and returns the rows in the
                ' requested sort order.
                Redici = Tabela.Select(wExpr, PodrediPo, DataViewRowState.CurrentRows)
            Else
                ' With only a filter, rows keep their xxxbrojac order, and the caller sees this
                ' name in PodrediPo because it is ByRef.
                PodrediPo = "xxxbrojac"
                Redici = Tabela.Select(wExpr, PodrediPo, DataViewRowState.CurrentRows)
            End If
            'redovite od Redici vo sortiranata tabela
            For Each A In Redici
                ' ImportRow copies each row's values into the clone, which has the same columns
                ' and expressions.
                NewTab.ImportRow(A)
            Next
            Tabela = NewTab
            Tabela.TableName = "Podredena" 'ime na dt
            ' The new table joins the original's DataSet as "Podredena" alongside the original
            ' table.
            NewDS.Tables.Add(Tabela)

        End If

        ' A sum column (DaliSuma D total, P average, T total with a change row, or RTotal running
        ' total) gets one slot in six parallel arrays. Any other column may be a counter: D
        ' numbers every row and G numbers rows inside their group. FormulaEdit is checked
        ' separately, so a sum column can also be a formula-edit column.
        For Each CurrColSt In NasRasporedKoloni.GridColumnStyles
            If CurrColSt.DaliSuma = "D" Or CurrColSt.DaliSuma = "P" _
            Or CurrColSt.DaliSuma = "T" Or CurrColSt.RTotal = "D" Then

                BrSumi += 1
                ReDim Preserve aImiSumi(BrSumi)
                ReDim Preserve rSuma(BrSumi)
                ReDim Preserve rRTotalSuma(BrSumi)
                ReDim Preserve rSumaVoGrupata(BrSumi)
                ReDim Preserve bDaliRTotal(BrSumi)
                ReDim Preserve IdPoleRTotal(BrSumi)
                aImiSumi(BrSumi) = CurrColSt.ImeId

                rSuma(BrSumi) = 0
                rRTotalSuma(BrSumi) = 0

                'RTotal na sumata
                If CurrColSt.RTotal = "D" Then
                    bDaliRTotal(BrSumi) = True
                    ' For a running total, values are read from OrigPoleZaRTotal and the column
                    ' itself is overwritten with the cumulative sum.
                    IdPoleRTotal(BrSumi) = CurrColSt.OrigPoleZaRTotal
                Else
                    bDaliRTotal(BrSumi) = False
                End If
            Else 'ako ne e sumarna kolona
                If CurrColSt.DaliBrojac = "D" Or CurrColSt.DaliBrojac = "G" Then
                    BrBrojaci += 1
                    ReDim Preserve aImiBrojaci(BrBrojaci)
                    ReDim Preserve rVoGrupata(BrBrojaci)
                    ReDim Preserve acBrojaciSubtot(BrBrojaci)
                    aImiBrojaci(BrBrojaci) = CurrColSt.ImeId
                    rVoGrupata(BrBrojaci) = 0
                    acBrojaciSubtot(BrBrojaci) = CurrColSt.DaliBrojac
                End If
            End If
            If CurrColSt.FormulaEdit = "D" Then
                BrFormulaEdit += 1
                ReDim Preserve aImiFormulaEdit(BrFormulaEdit)
                aImiFormulaEdit(BrFormulaEdit) = CurrColSt.ImeId
            End If
        Next

        ' With no sum column aImiSumi was never dimensioned, so the caller gets Nothing.
        acIdSumi = aImiSumi

        Dim KalkulVrednRedica As DataRow
        Dim DodadenPoc As Boolean = False

        ' The opening-balance row is marked "I" and inserted first, so the first pass adds it into
        ' every total, running total and counter.
        If Not acSpremniVrednosti Is Nothing Then
            KalkulVrednRedica = Tabela.NewRow
            KalkulVrednRedica("xxxsum12") = "I"


            For Each CurrColSt In NasRasporedKoloni.GridColumnStyles
                IdVremen = CurrColSt.ImeId
                'kolona so pocetna sostojba
                If CurrColSt.PocVr = "D" Then
                    If CurrColSt.FormulaTek = "" Then
                        ' With no formula, the opening value goes straight into the column itself.
                        IzvPreglXML.StaviPocSost(IdVremen, acSpremniVrednosti, KalkulVrednRedica, IdVremen)
                        If CurrColSt.DaliSuma = "T" Then
                            ' DodadenPoc records that a T column received an opening value; later
                            ' this triggers the change row "T" and rRTotalSuma.
                            DodadenPoc = True
                        End If
                    Else
                        ' The formula is wrapped so only the "I" row reads the pc__ column that
                        ' StaviPocSost fills, while every other row keeps the old formula. When
                        ' FormulaNaPocSost is "D", nothing is wrapped or filled here.
                        If CurrColSt.FormulaNaPocSost <> "D" Then
                            'update-ot na formula kaj kolona chija pocsost ima formula
                            Dim StaraFormPodat As String = Tabela.Columns(IdVremen).Expression
                            Dim PocSostNag As String = "pc__" & IdVremen
                            Tabela.Columns(IdVremen).Expression = _
                            "iif (xxxsum12='I'," & PocSostNag & "," & StaraFormPodat & ")"
                            IzvPreglXML.StaviPocSost(IdVremen, acSpremniVrednosti, KalkulVrednRedica, PocSostNag)
                            If CurrColSt.DaliSuma = "T" Then
                                DodadenPoc = True
                            End If
                        End If
                    End If
                End If
            Next
            ' Position 0 puts the opening row before all data rows, so running totals start from
            ' the opening balance.
            Tabela.Rows.InsertAt(KalkulVrednRedica, 0)
        End If
        'Sumi, brojaci i formuli po redovi
        KoloniBr = Tabela.Rows.Count

        ' KoloniBr is the row count, opening row included, and later divides the P averages. A
        ' running-total column whose source holds 10, 20, 30 is written as 10, 30, 60.
        For RedIndex = 0 To KoloniBr - 1
            CurrInner = Tabela.Rows(RedIndex)

            For KoloniIndex = 0 To BrSumi
                If bDaliRTotal(KoloniIndex) Then
                    rSumaBezTreciPlusRed = Konv.ObjVoDec(CurrInner.Item(IdPoleRTotal(KoloniIndex)))
                    rSuma(KoloniIndex) += rSumaBezTreciPlusRed
                    CurrInner.Item(aImiSumi(KoloniIndex)) = rSuma(KoloniIndex)
                Else
                    rSumaBezTreciPlusRed = Konv.ObjVoDec(CurrInner.Item(aImiSumi(KoloniIndex)))
                    rSuma(KoloniIndex) += rSumaBezTreciPlusRed
                End If

            Next

            For KoloniIndex = 0 To BrBrojaci
                ' rVoGrupata counts over the whole table, not per group: D counters show 1, 2, 3…
                ' and the final count is reused in the total row for G counters.
                rVoGrupata(KoloniIndex) += 1
                If acBrojaciSubtot(KoloniIndex) = "D" Then
                    CurrInner.Item(aImiBrojaci(KoloniIndex)) = rVoGrupata(KoloniIndex)
                End If
            Next

            For KoloniIndex = 0 To BrFormulaEdit
                ' The visible column receives the ed__ column's value as text through
                ' Konv.ObjVoStr.
                CurrInner.Item(aImiFormulaEdit(KoloniIndex)) = Konv.ObjVoStr(CurrInner.Item("ed__" & aImiFormulaEdit(KoloniIndex)))
            Next
            CurrInner = Nothing
        Next

        ' The change without the opening balance is the full total minus the "I" row's value.
        ' Opening 100 with rows 20 and 30 gives rSuma 150 and rRTotalSuma 50; running-total slots
        ' keep 0.
        If BrSumi >= 0 Then
            If DodadenPoc Then
                For KoloniIndex = 0 To BrSumi
                    If Not bDaliRTotal(KoloniIndex) Then
                        rSumaBezTreciMinusRed = Konv.ObjVoDec(KalkulVrednRedica.Item(aImiSumi(KoloniIndex)))
                        rRTotalSuma(KoloniIndex) = rSuma(KoloniIndex) - rSumaBezTreciMinusRed
                    End If
                Next
            End If
        End If

        ' BrGurpi starts as the data row count before any subtotal row exists; it and RedIndex are
        ' handed to the row-inserting helpers below.
        BrGurpi = KoloniBr

        If GrupiranjePo <> "" Then
            For Each CurrColSt In NasRasporedKoloni.GridColumnStyles
                IdVremen = CurrColSt.ImeId
                ' For numeric D columns with a formula, the expression is wrapped so subtotal rows
                ' marked "P" read the sg__ column, as the "I" row reads pc__.
                If CurrColSt.KojTipPodatoci = "N" Then
                    If CurrColSt.DaliSuma = "D" Then
                        If CurrColSt.FormulaTek <> "" Then
                            'update-ot na formula za podtotal redovite
                            Dim StaraFormPodat As String = Tabela.Columns(IdVremen).Expression
                            Dim SubTotNag As String = "sg__" & IdVremen
                            Tabela.Columns(IdVremen).Expression = _
                            "iif (xxxsum12='P'," & SubTotNag & "," & StaraFormPodat & ")"
                        End If
                    End If
                End If
            Next


            ' Grouping fields are space-separated and ai is the last index; a sub-level n below
            ' compares only fields 0 to n-1.
            Dim acGrupiranje() As String = GrupiranjePo.Split(" "c)

            NulSum(rSumaVoGrupata) 'resetirana sostojba za nov grupen red

            PrvPat = 0
            BeseGroup = 0
            ai = UBound(acGrupiranje, 1)
            ReDim acBeseGroup(ai)

            ' acBeseGroup holds the key values of the group currently open and is compared against
            ' each row.
            IzvPreglXML.InicGrupa(ai, acBeseGroup)
            SubSubKolona = 0

            If SubSubGr <> "" Then
                If ai >= 0 Then
                    acSubSubGr = SubSubGr.Split(" "c)
                    Dim SubSubBroj, iSubSubG, KolkuOdSubSub As Integer
                    KolkuOdSubSub = acSubSubGr.Length
                    Dim SubSubVrednost() As Integer
                    ReDim SubSubVrednost(-1)
                    For iSubSubG = 0 To KolkuOdSubSub - 1
                        'se zemaat samo grupite sto postojat vo grupiranjeto
                        SubSubBroj = Konv.TxtVoInt(acSubSubGr(iSubSubG))
                        ' Only levels 1 to ai are kept, i.e. coarser than the full grouping.
                        ' Entries converting to 0 or above ai are dropped, and duplicates are
                        ' kept.
                        If SubSubBroj <= ai AndAlso SubSubBroj > 0 Then
                            SubSubKolona += 1
                            ReDim Preserve SubSubVrednost(SubSubKolona - 1)
                            SubSubVrednost(SubSubKolona - 1) = SubSubBroj
                        End If
                    Next

                    If SubSubKolona > 0 Then
                        ' Sorting ascending and copying in reverse puts the deepest level first.
                        ' With grouping "a b c" (ai 2) and SubSubGr "1 5 2", 5 is dropped and
                        ' acSubSub becomes {2, 1}.
                        Array.Sort(SubSubVrednost)
                        ReDim acSubSub(SubSubKolona - 1)
                        For iSubSubG = 0 To SubSubKolona - 1
                            acSubSub(iSubSubG) = SubSubVrednost(SubSubKolona - 1 - iSubSubG)
                        Next
                    End If
                End If
            End If
            ' With no sub-levels this is an empty array and every sub-level loop below is skipped.
            ReDim SubSubTekSuma(SubSubKolona - 1)

            If SubSubKolona > 0 Then
                ReDim SubSubSubKolku(SubSubKolona - 1)
                ReDim SubSubTekKolku(SubSubKolona - 1)

                For iSubSub = 0 To SubSubKolona - 1
                    ' Each level gets its own zeroed array of BrSumi+1 sums, plus a row count and
                    ' a start-row index.
                    Smesti2Pole(SubSubTekSuma, iSubSub, BrSumi)
                    SubSubSubKolku(iSubSub) = 0
                    SubSubTekKolku(iSubSub) = 0
                Next
                'nuli za podgrupite
                For iSubSub = 0 To SubSubKolona - 1
                    SubSubNulSum(SubSubTekSuma, iSubSub)
                Next
            End If

            RedIndex = 0
            ' Do While evaluates BrGurpi - 1 on every pass, unlike a For bound, which is fixed on
            ' entry.
            Do While RedIndex <= BrGurpi - 1
                ' A key change closes the previous group; on the first row BeseGroup is still 0,
                ' so nothing is emitted for it.
                If Not IzvPreglXML.IstaEGrupata(ai, acBeseGroup, acGrupiranje, Tabela.Rows(RedIndex)) Then
                    'podtotal za prethodnata grupa
                    If BeseGroup > 1 OrElse (BeseGroup > 0 AndAlso (Skrati1Grp = "N" OrElse DetalniRediciGrupa = "N")) Then
                        ' The blank-row flag stays True only when ForsPrazenRedPoSubGr is not "N"
                        ' and there are no sub-levels; with sub-levels the blank row is decided
                        ' after them.
                        DodadeniPrazniRediciZaSub = True

                        If ForsPrazenRedPoSubGr = "N" OrElse SubSubKolona > 0 Then
                            DodadeniPrazniRediciZaSub = False
                        End If
                        DodajSubTotal(ai, Tabela, acBeseGroup, acGrupiranje, _
                        NasRasporedKoloni, acIdSumi, rSumaVoGrupata, RedIndex, BrGurpi, _
                        DodadeniPrazniRediciZaSub, BeseGroup, DetalniRediciGrupa, PrvPat, wSumaPredPodatoci)
                    Else
                        ' A group without a subtotal still gets a separating blank row when one is
                        ' forced and no sub-levels exist.
                        If ForsPrazenRedPoSubGr = "D" AndAlso SubSubKolona <= 0 AndAlso BeseGroup > 0 Then
                            'prazen red za grupa bez podtotal
                            DodajSubPrazenRed(Tabela, RedIndex, BrGurpi)
                        End If
                    End If

                    'a tuka ja presmetuvam subsubgrupata
                    If SubSubKolona > 0 Then
                        ' Dodaj_SubSub returns True when at least one sub-level closed at this
                        ' row, whether or not its subtotal was written.
                        If Dodaj_SubSub(SubSubKolona, acSubSub, acBeseGroup, acGrupiranje, Tabela, _
                        RedIndex, ForsPrazenRedPoSubGr, BrGurpi, DetalniRediciGrupa, NasRasporedKoloni,
                        acIdSumi, SubSubTekSuma, SubSubSubKolku, SubSubTekKolku, PoslNivoDodadeno, _
                        wSumaPredPodatoci, BeseGroup, wSpoiSubIsti) Then
                            If DetalniRediciGrupa = "N" OrElse ForsPrazenRedPoSubGr = "D" Then
                                DodajSubPrazenRed(Tabela, RedIndex, BrGurpi)
                            End If
                        Else
                            ' When no sub-level closed, a group that got a subtotal is followed by
                            ' a blank row unless ForsPrazenRedPoSubGr is "N". A group without one
                            ' gets a blank row only when it is "D".
                            If BeseGroup > 1 OrElse (BeseGroup > 0 AndAlso (Skrati1Grp = "N" OrElse DetalniRediciGrupa = "N")) Then
                                If ForsPrazenRedPoSubGr <> "N" Then
                                    DodajSubPrazenRed(Tabela, RedIndex, BrGurpi)
                                End If
                            Else
                                If ForsPrazenRedPoSubGr = "D" Then
                                    DodajSubPrazenRed(Tabela, RedIndex, BrGurpi)
                                End If
                            End If
                        End If
                        ' The closed levels are 0 to PoslNivoDodadeno, so their next group starts
                        ' at RedIndex. With none closed the value is -1 and nothing changes.
                        For iSubSub = 0 To PoslNivoDodadeno
                            SubSubTekKolku(iSubSub) = RedIndex
                        Next
                    End If

                    'a sega gi izjednacuvam na 0
                    NulSum(rSumaVoGrupata)
                    BeseGroup = 0
                    ' PrvPat keeps the first row of the new group and is later passed to
                    ' DodajSubTotal; RedIndex is read after the insertion calls above.
                    PrvPat = RedIndex
                    IzvPreglXML.PamtiNovaGrupa(ai, acBeseGroup, acGrupiranje, Tabela.Rows(RedIndex))
                End If

                ' Each data row adds to the current group and to every open sub-level.
                ' Running-total columns stay out of group sums. G counters get the row's 1-based
                ' position in its group, e.g. 1, 2, 3 for three rows.
                BeseGroup += 1
                CurrInner = Tabela.Rows(RedIndex)
                For KoloniIndex = 0 To BrSumi
                    If Not bDaliRTotal(KoloniIndex) Then
                        rSumaBezTreciPlusRed = Konv.ObjVoDec(CurrInner.Item(aImiSumi(KoloniIndex)))
                        rSumaVoGrupata(KoloniIndex) += rSumaBezTreciPlusRed
                        If SubSubKolona > 0 Then
                            For iSubSub = 0 To SubSubKolona - 1
                                SubSubTekSuma(iSubSub)(KoloniIndex) += rSumaBezTreciPlusRed
                            Next

                        End If
                    End If
                Next
                ' These per-level row counts feed the wSpoiSubIsti comparisons and the count
                ' passed to DodajSubTotal.
                If SubSubKolona > 0 Then
                    For iSubSub = 0 To SubSubKolona - 1
                        SubSubSubKolku(iSubSub) += 1
                    Next
                End If
                For KoloniIndex = 0 To BrBrojaci
                    If acBrojaciSubtot(KoloniIndex) = "G" Then
                        CurrInner.Item(aImiBrojaci(KoloniIndex)) = BeseGroup
                    End If
                Next
                CurrInner = Nothing

                RedIndex += 1
            Loop 'for redovi

            'podtotal za poslednata grupa
            If BeseGroup > 1 OrElse (BeseGroup > 0 AndAlso (Skrati1Grp = "N" OrElse DetalniRediciGrupa = "N")) Then
                DodajSubTotal(ai, Tabela, acBeseGroup, acGrupiranje, _
                NasRasporedKoloni, acIdSumi, rSumaVoGrupata, RedIndex, BrGurpi, _
                False, BeseGroup, DetalniRediciGrupa, PrvPat, wSumaPredPodatoci)
            End If
            If SubSubKolona > 0 Then
                ' Every sub-level is still open at the end of data, so all of them are closed
                ' without a key comparison.
                Dodaj_PodSumiSubSub(SubSubKolona, acSubSub, acBeseGroup, acGrupiranje, _
                Tabela, RedIndex, ForsPrazenRedPoSubGr, BrGurpi, DetalniRediciGrupa, NasRasporedKoloni,
                acIdSumi, SubSubTekSuma, SubSubSubKolku, SubSubTekKolku, wSumaPredPodatoci, BeseGroup, wSpoiSubIsti)
            End If

            ' Only the "P" rows are kept; the grand totals and the P average divisor still come
            ' from the detail rows counted earlier.
            If DetalniRediciGrupa = "N" Then
                'samo podtotal redovite vo nov dt
                Dim NewTab As DataTable = Tabela.Clone   'kreiraj prazen data table identicen na Tabela
                Dim NewDS As DataSet = Tabela.DataSet
                Dim Redici() As DataRow
                Dim A As DataRow

                If wMasterSortPoGrupa <> "" Then
                    Redici = Tabela.Select("xxxsum12 = 'P'", wMasterSortPoGrupa)
                Else
                    Redici = Tabela.Select("xxxsum12 = 'P'")
                End If
                For Each A In Redici
                    NewTab.ImportRow(A)
                Next
                Tabela = NewTab
                Tabela.TableName = "Grupirana" 'ime na dt
                ' The grouped table joins the DataSet as "Grupirana".
                NewDS.Tables.Add(Tabela)

            End If

        End If

        ' Row "E" is an empty separator before the totals, added only when blank lines are not
        ' hidden and a summary row is wanted.
        NovaRedica = Tabela.NewRow
        NovaRedica("xxxsum12") = "E"

        If Not bExcelParam.SkrijPrazniLinii AndAlso SumarnaRedicaDali = "D" Then
            Tabela.Rows.Add(NovaRedica)
        End If

        ' Row "S" holds the grand totals and row "T" the change without the opening balance.
        NovaRedica = Tabela.NewRow
        NovaRedica("xxxsum12") = "S"

        Dim SPromena As DataRow
        SPromena = Tabela.NewRow
        SPromena("xxxsum12") = "T"

        For Each CurrColSt In NasRasporedKoloni.GridColumnStyles
            IdVremen = CurrColSt.ImeId
            If CurrColSt.DaliSuma = "D" Or CurrColSt.DaliSuma = "P" OrElse _
            CurrColSt.DaliSuma = "T" OrElse _
            CurrColSt.RTotal = "D" Then

                For KoloniIndex = 0 To BrSumi
                    ' A linear search finds the slot for this column id; Exit For stops at the
                    ' first match.
                    If aImiSumi(KoloniIndex) = IdVremen Then
                        Dim rSumaDef As Decimal = rSuma(KoloniIndex)
                        Dim rSumaPromen As Decimal = rRTotalSuma(KoloniIndex)

                        'prosek za kolonite so "P"
                        If CurrColSt.DaliSuma = "P" AndAlso KoloniBr > 0 Then
                            rSumaDef = rSumaDef / KoloniBr
                        End If
                        If CurrColSt.FormulaTek = "" Then
                            ' Without a formula the values are set directly; the T row gets a
                            ' value only for T columns.
                            NovaRedica.Item(IdVremen) = rSumaDef
                            If CurrColSt.DaliSuma = "T" Then
                                SPromena.Item(IdVremen) = rSumaPromen
                            End If
                        Else
                            ' A column with an Expression is read-only in ADO.NET, so its formula
                            ' is wrapped. For row "S" it returns the total as a quoted constant
                            ' formatted with NajdiFormat(3, 3); with an opening balance on a T
                            ' column, row "T" returns the change the same way.
                            If DodadenPoc AndAlso CurrColSt.DaliSuma = "T" Then
                                Dim StaraFormPodat As String = Tabela.Columns(IdVremen).Expression
                                Dim aStrFormatovana As String = NumTextBox.NajdiFormat(3, 3)
                                Dim strFormConst As String = "'" & _
                                rSumaDef.ToString(aStrFormatovana) & "'"
                                Dim strFormConstPromena As String = "'" & _
                                    rSumaPromen.ToString(aStrFormatovana) & "'"
                                Tabela.Columns(IdVremen).Expression = _
                                    "iif (xxxsum12='S'," & strFormConst & _
                                    ", iif (xxxsum12='T'," & strFormConstPromena & "," & StaraFormPodat & "))"

                            Else
                                Dim StaraFormPodat As String = Tabela.Columns(IdVremen).Expression
                                Dim aStrFormatovana As String = NumTextBox.NajdiFormat(3, 3)
                                Dim strFormConst As String = "'" & _
                                rSumaDef.ToString(aStrFormatovana) & "'"
                                Tabela.Columns(IdVremen).Expression = _
                                    "iif (xxxsum12='S'," & strFormConst & "," & StaraFormPodat & ")"
                            End If
                        End If
                        Exit For
                    End If
                Next
            Else
                ' A G counter shows the overall row count from the first pass in the S row; D
                ' counters stay empty there.
                If CurrColSt.DaliBrojac = "G" Then
                    For AktBrBr As Integer = 0 To BrBrojaci
                        If aImiBrojaci(AktBrBr) = IdVremen Then
                            NovaRedica.Item(IdVremen) = rVoGrupata(AktBrBr)
                            Exit For
                        End If
                    Next
                End If
            End If
        Next
        ' Row "T" is added before "S", and only when an opening balance was added.
        If Not bExcelParam.SkrijSumi AndAlso SumarnaRedicaDali = "D" Then
            If DodadenPoc Then
                Tabela.Rows.Add(SPromena)
            End If
            Tabela.Rows.Add(NovaRedica)
        End If
        ' ResiOdnosPoslDveKoloni receives NovaRedica even when that row was not added to the
        ' table.
        If bSpecKolonaCR = DataGridIfc.SpecKolonaCTAB.OdnosPosledniDveKoloni Then
            'Odnos na poslednite dve koloni
            ResiOdnosPoslDveKoloni(Tabela, NovaRedica)
        End If
        'Rekapitulacija
        ai = Tabela.Rows.Count
        ' ai now holds the row count before any recapitulation is appended and is passed to each
        ' Dodaj_1_Rekap call.
        If Not acRekap Is Nothing Then
            For KoloniIndex = 0 To UBound(acRekap)
                Dodaj_1_Rekap(Tabela, acRekap(KoloniIndex), ai, DetalniRediciGrupa)

            Next
        End If
        KoloniBr = Tabela.Rows.Count
        'prenumeriranje na redovite
        Dim BroiNa As Integer = 0
        ' xxxbrojac is renumbered 0, 1, 2… in final row order, so inserted subtotal, blank, total
        ' and recap rows are numbered too.
        For RedIndex = 0 To KoloniBr - 1
            CurrInner = Tabela.Rows(RedIndex)
            CurrInner.Item("xxxbrojac") = BroiNa
            BroiNa += 1
            CurrInner = Nothing
        Next


    End Sub

    ''' <summary>
    ''' Gives slot wKojPoRed a fresh zeroed array with upper bound UB. With UB = -1 (no sum columns)
    ''' the array is empty, and the summing loops over it do nothing.
    ''' </summary>
    Private Sub Smesti2Pole(ByRef SubSubTekSuma()() As Decimal, _
    ByVal wKojPoRed As Integer, ByVal UB As Integer)
        Dim IzvrSubTekSuma(UB) As Decimal
        SubSubTekSuma(wKojPoRed) = IzvrSubTekSuma
    End Sub

    ''' <summary>
    ''' Closes every sub-level whose key changed at row iwRedTabela, deepest first. Each closed
    ''' level gets a subtotal from its own sums, row count and start row, then its count and sums
    ''' are zeroed in the caller's arrays. Returns True when any level closed; wPoslNivoDodadeno
    ''' gets the last closed index, or -1.
    ''' </summary>
    Private Function Dodaj_SubSub(ByVal SubSubKolku As Integer, _
    ByVal acSubSubKolku() As Integer, _
    ByVal acBeseGroup() As String, ByVal acGrupi() As String, _
     ByVal Tabela As DataTable, ByRef iwRedTabela As Integer, _
    ByVal ForsPrazenRedPoSubGr As String, _
    ByRef wKolku As Integer, ByVal DetalniRediciGrupa As String, _
    ByVal NasRasporedKoloni As DataGridTableStyle,
     ByVal IdSumi() As String, _
    ByVal SubSubTekSuma()() As Decimal, _
    ByVal acKolkuVoGrupata() As Integer, _
    ByVal acPocIndexGrupa() As Integer, ByRef wPoslNivoDodadeno As Integer, _
    ByVal wSumaPredPodatoci As String, ByVal wKolkuVoGrupataDetalna As Integer, _
    ByVal wSpoiSubIsti As String) As Boolean
        Dim bPodtZbir As Boolean = False
        wPoslNivoDodadeno = -1
        Dim iSubSub As Integer
        Dim SubSubGrBroj, SubPom As Integer
        Dim PrethKolku As Integer = 0

        SubPom = 0
        For iSubSub = 0 To SubSubKolku - 1
            SubSubGrBroj = acSubSubKolku(iSubSub)
            ' The loop stops at the first unchanged level, so the closed levels are always a
            ' leading run of acSubSubKolku; level n compares grouping fields 0 to n-1.
            If IzvPreglXML.IstaEGrupata(SubSubGrBroj - 1, acBeseGroup, acGrupi, Tabela.Rows(iwRedTabela)) Then
                Exit For
            Else
                bPodtZbir = True
                wPoslNivoDodadeno = iSubSub  'pamti do koe nivo e dodadeno
                SubPom += 1
                ' With wSpoiSubIsti = "D", a subtotal that would only repeat another is skipped.
                ' For the first closed level, that is when its count equals the enclosing detail
                ' group. For deeper closed levels, it is when the count equals the previous level.
                ' PrethKolku keeps the previous level's count from before its reset below.
                If wSpoiSubIsti <> "D" OrElse SubPom <> 1 OrElse _
                acKolkuVoGrupata(iSubSub) <> wKolkuVoGrupataDetalna Then
                    If wSpoiSubIsti <> "D" OrElse SubPom <= 1 OrElse _
                    acKolkuVoGrupata(iSubSub) <> PrethKolku Then
                        ' With wSpoiSubIsti "D" and a detail group of 3 rows, level counts 3 then
                        ' 5 skip the first subtotal and write the second. Counts 5 then 5 write
                        ' the first and skip the second.
                        DodajSubTotal(SubSubGrBroj - 1, Tabela, acBeseGroup, acGrupi, _
                        NasRasporedKoloni, IdSumi, SubSubTekSuma(iSubSub), _
                        iwRedTabela, wKolku, False, acKolkuVoGrupata(iSubSub), _
                        DetalniRediciGrupa, acPocIndexGrupa(iSubSub), wSumaPredPodatoci)
                    End If
                End If

                PrethKolku = acKolkuVoGrupata(iSubSub)
                ' The zeroing acts on the caller's arrays, starting this level's next group; the
                ' caller then records its start row.
                acKolkuVoGrupata(iSubSub) = 0
                SubSubNulSum(SubSubTekSuma, iSubSub)
            End If
        Next
        Return bPodtZbir
    End Function

    ''' <summary>
    ''' Called at the end of data instead of Dodaj_SubSub: every level is closed without checking
    ''' keys. The same wSpoiSubIsti skipping applies against the final detail group count and the
    ''' previous level. Returns True whenever at least one level exists.
    ''' </summary>
    Private Function Dodaj_PodSumiSubSub(ByVal SubSubKolku As Integer, _
    ByVal acSubSubKolku() As Integer, _
    ByVal acBeseGroup() As String, ByVal acGrupi() As String, _
     ByVal Tabela As DataTable, ByRef iwRedTabela As Integer, _
    ByVal ForsPrazenRedPoSubGr As String, _
    ByRef wKolku As Integer, _
    ByVal DetalniRediciGrupa As String, _
    ByVal NasRasporedKoloni As DataGridTableStyle,
     ByVal IdSumi() As String, _
    ByVal SubSubTekSuma()() As Decimal, _
    ByVal acKolkuVoGrupata() As Integer, _
    ByVal acPocIndexGrupa() As Integer, _
    ByVal wSumaPredPodatoci As String, ByVal wKolkuVoGrupataDetalna As Integer, _
    ByVal wSpoiSubIsti As String) As Boolean
        Dim bPodtZbir As Boolean = False

        Dim iSubSub As Integer
        Dim SubSubGrBroj, SubPom As Integer
        Dim PrethKolku As Integer = 0

        SubPom = 0
        For iSubSub = 0 To SubSubKolku - 1
            SubSubGrBroj = acSubSubKolku(iSubSub)
            bPodtZbir = True
            SubPom += 1
            ' With wSpoiSubIsti "D" and a last detail group of 2 rows, a deepest level that also
            ' counts 2 rows gets no subtotal.
            If wSpoiSubIsti <> "D" OrElse SubPom <> 1 OrElse _
            acKolkuVoGrupata(iSubSub) <> wKolkuVoGrupataDetalna Then
                If wSpoiSubIsti <> "D" OrElse SubPom <= 1 OrElse _
                    acKolkuVoGrupata(iSubSub) <> PrethKolku Then
                    DodajSubTotal(SubSubGrBroj - 1, Tabela, acBeseGroup, acGrupi, _
                    NasRasporedKoloni, IdSumi, SubSubTekSuma(iSubSub), _
                    iwRedTabela, wKolku, False, acKolkuVoGrupata(iSubSub), _
                    DetalniRediciGrupa, acPocIndexGrupa(iSubSub), wSumaPredPodatoci)
                End If
            End If
            PrethKolku = acKolkuVoGrupata(iSubSub)
            acKolkuVoGrupata(iSubSub) = 0
            ' The count and sums are zeroed as in Dodaj_SubSub, although no data rows follow.
            SubSubNulSum(SubSubTekSuma, iSubSub)
        Next
        Return bPodtZbir
    End Function

End Class
