' Validates the grid rows of a work-order document and turns them into the item arrays that the
' document object keeps. ProveriStavki reads every row through lstOpst.Pole and builds Stavr
' items, plus warehouse-movement lines and, for multi-article SSCC receipts, an article/lot
' summary. Any failed check shows a message and returns False. Only a run that passes every check
' stores Stavki and the movement arrays on MojDokRabNal. The Validated handlers copy control
' values into MojDokRabNal as the user leaves each field, and txtSifOETros_Validated sets the two
' tax checkboxes that ProveriStavki later copies into every item. bTrosIliProiz ("T" or "P") and
' several TekParam switches choose which branches and checks apply.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports WTrgP.Konv

Partial Public Class MaskDokRabNal
	Inherits MaskOpst

    ''' <summary>
    ''' Returns True only when every check passes. In that case it replaces MojDokRabNal.Stavki and,
    ''' depending on the mode, MagStavr or DokrMagStavr. Grid rows are 1-based in Pole, so row i of
    ''' the loops is read as i + 1.
    ''' </summary>
    Private Function ProveriStavki(ByVal lstOpst As NasLstEd) As Boolean

        Dim BrStav, i, j, PrevzemenaSifraKol, z, wPostoiVrskoSm, PrelistaniStavki, BrSSCCPodd, IsNOVSSCC As Integer, IsNOVSSCCP As Boolean
        Dim Stavki(-1) As Stavr
        Dim MoraOznForm() As String
        Dim CekArtArr() As BazaTenokSSCC.SSCCArtikli
        Dim WSosSCC As String = ""
        Dim WmankaLoc As Boolean = False
        Dim IzbmagStavr() As BazaMagStavr.MagStavrStav, WTrgFromPelveLin As String, DokrMagStavr() As BazaMagStavr.MagStavrStav
        Dim wSM, wSO As String, WV As String, WDokCena As Decimal, wLot As String
        Dim WDaliSeProcesira As Boolean, PBrStav As Int32
        Dim Greski As Greski
        Dim i2 As Int32

        ' BrStav is the grid row count and sizes every working array before it is trimmed.
        BrStav = lstOpst.BrojNaRedici

        ' In this branch, rows with the same article are merged into one item whose quantity is
        ' the sum. Each row that has a "boja" or "vel" value also gets its own lot line in
        ' IzbmagStavr.
        If TekParam.DaliPelveLin = "D" Then

            WDaliSeProcesira = False
            If BrStav > 0 Then
                ' ReDim to BrStav gives BrStav + 1 slots (0..BrStav), which covers the worst case
                ' of one entry per row. The arrays are trimmed to the used count after the loop.
                ReDim IzbmagStavr(BrStav), Stavki(BrStav)

                ' Both counters start at -1, so the first increment yields index 0. They end as
                ' the last used index, or -1 when no row qualified.
                PrevzemenaSifraKol = -1
                wPostoiVrskoSm = -1
                For i = 0 To BrStav - 1
                    wSO = lstOpst.Pole("sifart", i + 1).Trim
                    ' WDokCena holds the row quantity from "kolic", not a price. It is the amount
                    ' summed into the item and written to the lot line.
                    WDokCena = Konv.TxtVoDec(lstOpst.Pole("kolic", i + 1))
                    wSM = lstOpst.Pole("boja", i + 1)
                    wLot = lstOpst.Pole("vel", i + 1)
                    ' Rows with a blank article or a zero quantity are skipped entirely in this
                    ' branch.
                    If wSO <> "" AndAlso WDokCena <> 0 Then
                        ' A lot line needs at least one of boja/vel. Without both, WmankaLoc is
                        ' set, and the whole check fails at the end after all rows have been
                        ' built.
                        If wSM <> "" OrElse wLot <> "" Then
                            ' The lot code is produced by BazaMagStavr.GenerirajLot from the
                            ' article and the two row attributes, and is used both as SpecOzn and
                            ' as LotBr.
                            WTrgFromPelveLin = BazaMagStavr.GenerirajLot(wSO, wSM, wLot)

                            wPostoiVrskoSm = wPostoiVrskoSm + 1
                            IzbmagStavr(wPostoiVrskoSm).STRbr = wPostoiVrskoSm + 1
                            IzbmagStavr(wPostoiVrskoSm).STVlIzl = MojDokRabNal.VlIzl

                            IzbmagStavr(wPostoiVrskoSm).Sifra_Art = wSO
                            IzbmagStavr(wPostoiVrskoSm).Kolic = WDokCena
                            IzbmagStavr(wPostoiVrskoSm).Paketi = 1

                            IzbmagStavr(wPostoiVrskoSm).SpecOzn = WTrgFromPelveLin
                            IzbmagStavr(wPostoiVrskoSm).LotBr = WTrgFromPelveLin
                            IzbmagStavr(wPostoiVrskoSm).Lokacija = ""
                            IzbmagStavr(wPostoiVrskoSm).SifraKatPak = "1"
                            IzbmagStavr(wPostoiVrskoSm).SifraKatStatus = "1"

                            IzbmagStavr(wPostoiVrskoSm).RokRed = ""
                            IzbmagStavr(wPostoiVrskoSm).WHMSys = ""

                        Else
                            WmankaLoc = True
                        End If

                        ' An existing item is searched only for rows that have boja/vel. The loop
                        ' covers all BrStav + 1 slots, and unused slots never match because wSO is
                        ' non-blank here.
                        WDaliSeProcesira = False
                        If wSM <> "" OrElse wLot <> "" Then
                            For i2 = 0 To BrStav
                                If Stavki(i2).STSifra_Art = wSO Then
                                    WDaliSeProcesira = True : Exit For
                                End If
                            Next i2
                        End If

                        ' When no item for this article exists yet, a new one is appended. i2 then
                        ' points to it; otherwise i2 is left at the matching index by Exit For.
                        If WDaliSeProcesira = False Then
                            PrevzemenaSifraKol = PrevzemenaSifraKol + 1
                            i2 = PrevzemenaSifraKol

                            Stavki(PrevzemenaSifraKol).STRBr = PrevzemenaSifraKol + 1
                            Stavki(PrevzemenaSifraKol).STVlIzl = MojDokRabNal.VlIzl

                            If chkSoDanokTros.CheckState = CheckState.Checked Then Stavki(PrevzemenaSifraKol).STDanDokCena = "D" Else Stavki(PrevzemenaSifraKol).STDanDokCena = "N"
                            If chkMagSoDanokTros.CheckState = CheckState.Checked Then Stavki(PrevzemenaSifraKol).STDanMagCena = "D" Else Stavki(PrevzemenaSifraKol).STDanMagCena = "N"

                            Stavki(PrevzemenaSifraKol).STSifra_Art = wSO

                            Stavki(PrevzemenaSifraKol).STKaloProc = Konv.TxtVoDec(lstOpst.Pole("kaloproc", i + 1))

                            ' The quantity starts at zero and is accumulated for every merged row
                            ' below.
                            Stavki(PrevzemenaSifraKol).STKolic = 0
                            Stavki(PrevzemenaSifraKol).STDokCena = Konv.TxtVoDec(lstOpst.Pole("cena", i + 1))
                            Stavki(PrevzemenaSifraKol).STMagCena = Konv.TxtVoDec(lstOpst.Pole("pcena", i + 1))

                            WV = lstOpst.Pole("vodecki", i + 1)
                            If WV = "D" Then Stavki(PrevzemenaSifraKol).STKod_Danok = "V" Else Stavki(PrevzemenaSifraKol).STKod_Danok = "D"
                            Stavki(PrevzemenaSifraKol).STTros = ""
                            If Stavki(PrevzemenaSifraKol).STTros <> "" Then
                                Stavki(PrevzemenaSifraKol).STTros = "LT" & Stavki(PrevzemenaSifraKol).STTros
                            End If
                            If bTrosIliProiz = "T" Then
                                Stavki(PrevzemenaSifraKol).STKontrSer = lstOpst.Pole("lot", i + 1)
                            Else
                                Stavki(PrevzemenaSifraKol).STKontrSer = lstOpst.Pole("kontrser", i + 1)
                            End If

                            Stavki(PrevzemenaSifraKol).STUces = 0
                            Stavki(PrevzemenaSifraKol).STCenaIznos = "N"

                            Stavki(PrevzemenaSifraKol).STPTar = lstOpst.Pole("ptar", i + 1)
                            Stavki(PrevzemenaSifraKol).STPOsn = Konv.TxtVoDec(lstOpst.Pole("posn", i + 1))
                            Stavki(PrevzemenaSifraKol).STPOsnPren = Stavki(PrevzemenaSifraKol).STPOsn

                            Stavki(PrevzemenaSifraKol).STDobav = ""

                            ' The net purchase price is derived by PresmNabCenaNeto from the
                            ' document price, the price-with-tax flag just set and the tax base.
                            Stavki(PrevzemenaSifraKol).STNabCena = PresmNabCenaNeto(Stavki(PrevzemenaSifraKol).STDokCena, Stavki(PrevzemenaSifraKol).STDanDokCena, Stavki(PrevzemenaSifraKol).STPOsnPren)
                            Stavki(PrevzemenaSifraKol).STKaloProc = Konv.TxtVoDec(lstOpst.Pole("kaloproc", i + 1))

                            Stavki(PrevzemenaSifraKol).STImeMat = ""
                            Stavki(PrevzemenaSifraKol).STEdMera = ""
                        End If
                        ' Example: row 1 is article A, qty 2, boja "R", and row 2 is article A,
                        ' qty 3, vel "L". Both rows land on the same item, whose STKolic becomes
                        ' 5, while two separate lot lines keep 2 and 3.
                        Stavki(i2).STKolic = Stavki(i2).STKolic + WDokCena

                        If wSM <> "" Or wLot <> "" Then
                            ' The lot line's Lokacija holds the 1-based row number of its item,
                            ' which is the only link between IzbmagStavr and Stavki.
                            IzbmagStavr(wPostoiVrskoSm).Lokacija = Stavki(i2).STRBr.ToString
                        End If

                    End If
                Next i

                ' ReDim Preserve to -1 leaves an empty array when no row qualified.
                ReDim Preserve Stavki(PrevzemenaSifraKol)
                ReDim Preserve IzbmagStavr(wPostoiVrskoSm)

            End If

        Else
            ' WOtkaziProverki is set when the cost org unit code is in the comma-separated list
            ' RabNOELotNeVlezi. For such units a zero price is rejected further down.
            Dim WOtkaziProverki As Boolean = False, WNMojKalo As Decimal
            If RabNOELotNeVlezi <> "" Then
                Dim sporedba() As String = RabNOELotNeVlezi.Split(","c)
                If Array.IndexOf(sporedba, txtSifOETros.Text) >= 0 Then WOtkaziProverki = True
            End If
            ' For receipts ("P") under SSCC handling, no two rows may carry the same non-blank
            ' trimmed SSCC. Every pair of rows is compared and the first duplicate stops the
            ' check.
            If TekParam.DaliSSCC = "D" OrElse TekParam.DaliSSCCEdenArtPriem = "D" Then
                If bTrosIliProiz = "P" Then
                    For i = 1 To BrStav
                        Dim sscc As String = lstOpst.Pole("sscc", i).Trim
                        If sscc <> "" Then
                            For j = i + 1 To BrStav
                                If sscc = lstOpst.Pole("sscc", j).Trim Then
                                    Msg.Por("isti-SSCC", sscc)
                                    Return False
                                End If
                            Next
                        End If
                    Next
                End If
            End If

            ' Stavki and DokrMagStavr share one index per kept row, so both are sized BrStav + 1
            ' and trimmed together after the loop.
            ReDim Stavki(BrStav)
            ReDim DokrMagStavr(BrStav)

            ' For multi-article SSCC receipts, CekArtArr starts empty and grows by one entry per
            ' distinct article/lot/expiry key. Otherwise it gets BrStav + 1 empty slots and is not
            ' filled in this branch.
            If TekParam.DaliSSCCPovekeArtPriem = "D" AndAlso bTrosIliProiz = "P" Then
                PBrStav = -1
                ReDim CekArtArr(PBrStav)
            Else
                ReDim CekArtArr(BrStav)
            End If

            PrevzemenaSifraKol = -1
            For i = 0 To BrStav - 1
                ' Only blank-article rows are skipped here, so a row with zero quantity still
                ' becomes an item.
                If lstOpst.Pole("sifart", i + 1).Trim <> "" Then
                    WSosSCC = lstOpst.Pole("smatusl", i + 1)
                    PrevzemenaSifraKol = PrevzemenaSifraKol + 1
                    Stavki(PrevzemenaSifraKol).STRBr = PrevzemenaSifraKol + 1
                    Stavki(PrevzemenaSifraKol).STVlIzl = MojDokRabNal.VlIzl

                    If chkSoDanokTros.CheckState = CheckState.Checked Then Stavki(PrevzemenaSifraKol).STDanDokCena = "D" Else Stavki(PrevzemenaSifraKol).STDanDokCena = "N"
                    If chkMagSoDanokTros.CheckState = CheckState.Checked Then Stavki(PrevzemenaSifraKol).STDanMagCena = "D" Else Stavki(PrevzemenaSifraKol).STDanMagCena = "N"

                    Stavki(PrevzemenaSifraKol).STSifra_Art = lstOpst.Pole("sifart", i + 1).Trim
                    WNMojKalo = Konv.TxtVoDec(lstOpst.Pole("kaloproc", i + 1))
                    Stavki(PrevzemenaSifraKol).STKaloProc = WNMojKalo

                    ' The quantity is raised by the kalo percentage. For example, kolic 100 with
                    ' kaloproc 2 gives 100 * 1.02 = 102.
                    Stavki(PrevzemenaSifraKol).STKolic = Konv.TxtVoDec(lstOpst.Pole("kolic", i + 1)) * (1 + WNMojKalo / 100)

                    Stavki(PrevzemenaSifraKol).STDokCena = Konv.TxtVoDec(lstOpst.Pole("cena", i + 1))
                    Stavki(PrevzemenaSifraKol).STMagCena = Konv.TxtVoDec(lstOpst.Pole("pcena", i + 1))
                    ' For org units in RabNOELotNeVlezi, every item must have a non-zero document
                    ' price.
                    If WOtkaziProverki = True AndAlso Stavki(PrevzemenaSifraKol).STDokCena = 0 Then
                        Msg.Por("CekArt", Stavki(PrevzemenaSifraKol).STSifra_Art)
                        Return False
                    End If

                    WV = lstOpst.Pole("vodecki", i + 1)

                    If WV = "D" Then Stavki(PrevzemenaSifraKol).STKod_Danok = "V" Else Stavki(PrevzemenaSifraKol).STKod_Danok = "D"

                    ' STTros is the row lot prefixed with "LT", e.g. lot "A12" becomes "LTA12". A
                    ' blank lot stays blank.
                    Stavki(PrevzemenaSifraKol).STTros = lstOpst.Pole("lot", i + 1).Trim
                    If Stavki(PrevzemenaSifraKol).STTros <> "" Then
                        Stavki(PrevzemenaSifraKol).STTros = "LT" & Stavki(PrevzemenaSifraKol).STTros
                    End If
                    ' STKontrSer comes from "lot" for "T" and from "kontrser" otherwise. The block
                    ' below then switches "T" back to "kontrser" when RokKontr is K, R or 2 and
                    ' WHMNov10 is off.
                    If bTrosIliProiz = "T" Then
                        Stavki(PrevzemenaSifraKol).STKontrSer = lstOpst.Pole("lot", i + 1)
                    Else
                        Stavki(PrevzemenaSifraKol).STKontrSer = lstOpst.Pole("kontrser", i + 1)
                    End If
                    If TekParam.RokKontr = "K" OrElse TekParam.RokKontr = "R" OrElse TekParam.RokKontr = "2" Then
                        If TekParam.WHMNov10 = False Then
                            If bTrosIliProiz = "T" Then
                                Stavki(PrevzemenaSifraKol).STKontrSer = lstOpst.Pole("kontrser", i + 1)
                            End If
                        End If
                    End If
                    Stavki(PrevzemenaSifraKol).STUces = 0
                    Stavki(PrevzemenaSifraKol).STCenaIznos = "N"
                    Stavki(PrevzemenaSifraKol).STPTar = lstOpst.Pole("ptar", i + 1)
                    Stavki(PrevzemenaSifraKol).STPOsn = Konv.TxtVoDec(lstOpst.Pole("posn", i + 1))
                    Stavki(PrevzemenaSifraKol).STPOsnPren = Stavki(PrevzemenaSifraKol).STPOsn
                    Stavki(PrevzemenaSifraKol).STDobav = ""
                    Stavki(PrevzemenaSifraKol).STNabCena = PresmNabCenaNeto(Stavki(PrevzemenaSifraKol).STDokCena, Stavki(PrevzemenaSifraKol).STDanDokCena, Stavki(PrevzemenaSifraKol).STPOsnPren)
                    Stavki(PrevzemenaSifraKol).STKaloProc = Konv.TxtVoDec(lstOpst.Pole("kaloproc", i + 1))
                    Stavki(PrevzemenaSifraKol).STImeMat = ""
                    Stavki(PrevzemenaSifraKol).STEdMera = ""

                    Stavki(PrevzemenaSifraKol).STSifra_KatStatus = lstOpst.Pole("sts", i + 1)

                    ' The expiry is taken from the grid only when ProizLotFormatRL is "D";
                    ' otherwise it is blank.
                    If ProizLotFormatRL = "D" Then
                        Stavki(PrevzemenaSifraKol).STRok = lstOpst.Pole("rokred", i + 1)
                    Else
                        Stavki(PrevzemenaSifraKol).STRok = ""
                    End If

                    Stavki(PrevzemenaSifraKol).STAlt_Kolic = Konv.TxtVoDec(lstOpst.Pole("altkolic", i + 1))
                    Stavki(PrevzemenaSifraKol).STSMatUsl = WSosSCC

                    Stavki(PrevzemenaSifraKol).STSSCC = ""

                    ' Warehouse location and SSCC are filled only when all of these hold: smatusl
                    ' is not "U", WHMNov10 is on, PocDatWHM10 is later than DefDatum and lots are
                    ' not marked "X". A fixed WHM_1Lok wins over the grid location.
                    If WSosSCC <> "U" Then
                        If TekParam.WHMNov10 = True Then
                            If TekParam.PocDatWHM10 > DefDatum Then
                                If MojDokRabNal.LotoviEvid <> "X" Then
                                    If MojDokRabNal.WHM_1Lok <> "" Then
                                        Stavki(PrevzemenaSifraKol).STLokacija = MojDokRabNal.WHM_1Lok
                                    Else
                                        Stavki(PrevzemenaSifraKol).STLokacija = lstOpst.Pole("lokac", i + 1)
                                    End If
                                    Stavki(PrevzemenaSifraKol).STOE_WHM = txtSifOETros.Text
                                    Stavki(PrevzemenaSifraKol).STSSCC = lstOpst.Pole("sscc", i + 1)

                                    ' A non-blank location must exist for this org unit, or the
                                    ' check fails with "lokac-nedefin".
                                    If Stavki(PrevzemenaSifraKol).STLokacija <> "" Then
                                        Dim pom As New BazaWhmLokacija
                                        If pom.Podigni(Stavki(PrevzemenaSifraKol).STOE_WHM, Stavki(PrevzemenaSifraKol).STLokacija, PodigniOpcii.Postoecki, Greski) = False Then
                                            Msg.Por("lokac-nedefin")
                                            Return False
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' When MoraOznPriPriemRabN is "D", every receipt item must carry a control
                    ' serial.
                    If MoraOznPriPriemRabN = "D" AndAlso Stavki(PrevzemenaSifraKol).STKontrSer.Trim = "" AndAlso bTrosIliProiz = "P" Then
                        Msg.Por("MoraOzn")
                        Return False
                    End If
                    ' The movement line uses the same index as its item, and its Kolic already
                    ' includes the kalo increase.
                    j = PrevzemenaSifraKol
                    DokrMagStavr(j).STRbr = PrevzemenaSifraKol + 1
                    DokrMagStavr(j).STVlIzl = MojDokRabNal.VlIzl
                    DokrMagStavr(j).Sifra_Art = Stavki(PrevzemenaSifraKol).STSifra_Art
                    DokrMagStavr(j).Kolic = Stavki(PrevzemenaSifraKol).STKolic
                    DokrMagStavr(j).Paketi = 1

                    DokrMagStavr(j).SpecOzn = ""
                    DokrMagStavr(j).LotBr = Stavki(PrevzemenaSifraKol).STKontrSer
                    DokrMagStavr(j).Lokacija = Stavki(PrevzemenaSifraKol).STLokacija
                    DokrMagStavr(j).SifraKatPak = ""
                    DokrMagStavr(j).SifraKatStatus = Stavki(PrevzemenaSifraKol).STSifra_KatStatus

                    DokrMagStavr(j).RokRed = Stavki(PrevzemenaSifraKol).STRok
                    DokrMagStavr(j).LokacPrima = ""

                    DokrMagStavr(j).SMatUsl = WSosSCC

                    ' WHM lines take their org unit from WHM_Def_Org unless that is blank or "S",
                    ' in which case the cost org unit text is used. Lines outside WHM get zero and
                    ' blanks.
                    If TekParam.WHMNov10 = True AndAlso WSosSCC <> "U" Then
                        DokrMagStavr(j).WHMSys = "D"
                        If TekParam.WHM_Def_Org <> "" AndAlso TekParam.WHM_Def_Org <> "S" Then
                            DokrMagStavr(j).Sifra_Oe_WHM = Konv.TxtVoInt(TekParam.WHM_Def_Org)
                        Else
                            DokrMagStavr(j).Sifra_Oe_WHM = Konv.TxtVoInt(txtSifOETros.Text)
                        End If
                        DokrMagStavr(j).SSCC = lstOpst.Pole("sscc", i + 1)
                    Else
                        DokrMagStavr(j).WHMSys = ""
                        DokrMagStavr(j).Sifra_Oe_WHM = 0
                        DokrMagStavr(j).SSCC = ""
                    End If

                    ' Rows are grouped by trimmed article, control serial and expiry. Raw grid
                    ' quantities, without kalo, are summed. For example, two rows with the same
                    ' key and qty 4 and 6 give one entry with Kolic 10.
                    If TekParam.DaliSSCCPovekeArtPriem = "D" AndAlso bTrosIliProiz = "P" Then
                        IsNOVSSCCP = False
                        For IsNOVSSCC = 0 To PBrStav
                            If CekArtArr(IsNOVSSCC).Sifra_Art.Trim = lstOpst.Pole("sifart", i + 1).Trim AndAlso
                               CekArtArr(IsNOVSSCC).LotBr.Trim = lstOpst.Pole("kontrser", i + 1).Trim AndAlso
                               CekArtArr(IsNOVSSCC).RokRed.Trim = lstOpst.Pole("rokred", i + 1).Trim Then
                                IsNOVSSCCP = True
                                Exit For
                            End If
                        Next
                        ' A new key is appended, and IsNOVSSCC is pointed at it so the quantity
                        ' line below adds to either the found entry or the new one.
                        If IsNOVSSCCP = False Then
                            PBrStav = PBrStav + 1
                            ReDim Preserve CekArtArr(PBrStav)
                            CekArtArr(PBrStav).Sifra_Art = lstOpst.Pole("sifart", i + 1).Trim
                            CekArtArr(PBrStav).LotBr = lstOpst.Pole("kontrser", i + 1).Trim
                            CekArtArr(PBrStav).RokRed = lstOpst.Pole("rokred", i + 1).Trim
                            CekArtArr(PBrStav).Kolic = 0
                            CekArtArr(PBrStav).Rbr = PBrStav + 1
                            CekArtArr(PBrStav).GTIN = ""
                            IsNOVSSCC = PBrStav
                        End If
                        CekArtArr(IsNOVSSCC).Kolic = CekArtArr(IsNOVSSCC).Kolic + Konv.TxtVoDec(lstOpst.Pole("kolic", i + 1).Trim)
                    End If
                End If
            Next i

            ReDim Preserve Stavki(PrevzemenaSifraKol)
            ReDim Preserve DokrMagStavr(PrevzemenaSifraKol)

        End If

        ' When a work order may hold only one article, VratiDiv supplies the division and the
        ' article of the order's first item.
        If RabNSamo1Art = "D" Then
            'vo zavisnost od predhodnata naredba proveri dali mozat da se dodadat povekje artikli
            Dim wDi, wArtSif As String
            VratiDiv(wDi, wArtSif)
            ' Issues ("T") only copy the division onto the document. Receipts must have every item
            ' equal to item 0, and item 0 equal to the order's article. An empty item list skips
            ' the test.
            If bTrosIliProiz = "T" Then
                MojDokRabNal.Sifra_Div = wDi
            Else
                If PrevzemenaSifraKol > -1 Then
                    For z = 1 To PrevzemenaSifraKol
                        If Stavki(z).STSifra_Art <> Stavki(0).STSifra_Art Then
                            Msg.Por("rabn-moze-art", wArtSif)
                            Return False
                        End If
                    Next
                    If Stavki(0).STSifra_Art <> wArtSif Then
                        Msg.Por("rabn-moze-art", wArtSif)
                        Return False
                    End If
                End If
            End If
        End If

        ' MoraOznForm is reused here as the list of SSCCs already met in this pass, and it starts
        ' empty.
        BrSSCCPodd = -1
        ReDim MoraOznForm(BrSSCCPodd)

        If TekParam.DaliSSCC = "D" OrElse TekParam.DaliSSCCEdenArtPriem = "D" Then
            If bTrosIliProiz = "P" Then
                For PrelistaniStavki = 0 To UBound(Stavki)
                    If Stavki(PrelistaniStavki).STSSCC <> "" Then
                        Dim stat As String
                        ' When DajSSCC_IArt returns False, STVnesiSSCCMatic is left as it was.
                        ' Otherwise stat "2" on a positive Znak gives "I" and "S" gives "VA". Any
                        ' other status gives "VAS" for the first item with that SSCC and "VA" for
                        ' later ones.
                        If BazaTenokSSCC.DajSSCC_IArt(Stavki(PrelistaniStavki).STSifra_Art.Trim, Stavki(PrelistaniStavki).STSSCC.Trim, stat) Then
                            If stat = "2" AndAlso MojDokRabNal.Znak > 0 Then
                                Stavki(PrelistaniStavki).STVnesiSSCCMatic = "I"
                            ElseIf stat = "S" Then
                                Stavki(PrelistaniStavki).STVnesiSSCCMatic = "VA"
                            Else
                                'dali SSCC e veke vnesen, so mozebne drug artikal
                                Dim SSCCvnesen As Boolean = True
                                For PvclSSCC As Integer = 0 To BrSSCCPodd
                                    If Stavki(PrelistaniStavki).STSSCC = MoraOznForm(PvclSSCC) Then
                                        Stavki(PrelistaniStavki).STVnesiSSCCMatic = "VA"
                                        SSCCvnesen = False
                                    End If
                                Next
                                If SSCCvnesen = True Then
                                    Stavki(PrelistaniStavki).STVnesiSSCCMatic = "VAS"
                                    BrSSCCPodd = BrSSCCPodd + 1
                                    ReDim Preserve MoraOznForm(BrSSCCPodd)
                                    MoraOznForm(BrSSCCPodd) = Stavki(PrelistaniStavki).STSSCC
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        End If

        ' A multi-article receipt uses a single SSCC for the whole document. That is the stored
        ' one for a document loaded from the database, or else one generated and printed after the
        ' user agrees.
        If TekParam.DaliSSCCPovekeArtPriem = "D" AndAlso bTrosIliProiz = "P" Then
            Dim WSSCC, WPecatiEti, WSSCCprefix As String
            WSSCC = ""
            If MojDokRabNal.SostObj = SostDataObj.DefiniranOdBaza Then WSSCC = MojDokRabNal.SSCC_Oznaka
            If WSSCC.Trim = "" Then
                If Msg.Norrelor("generSSCC", DaNe.Da) Then
                    WPecatiEti = ""
                    WSSCCprefix = TekParam.ZemiStr("SSCCPrefix")
                    If ObrSSCCGenerirajPecati.Generiraj_I_Pecati_SSCC(1, WPecatiEti, WSSCC, WSSCCprefix) Then
                        Msg.Por("", WPecatiEti)
                    End If
                End If
            End If
            ' Once known, the SSCC is written onto every summary entry, every movement line, every
            ' item and the document. Without one, the summary is dropped so the document stores
            ' Nothing.
            If WSSCC <> "" Then
                ' CekArtArr and DokrMagStavr are Nothing when the DaliPelveLin branch built the
                ' items, because that branch never allocates them.
                If CekArtArr IsNot Nothing Then
                    For i = 0 To UBound(CekArtArr)
                        CekArtArr(i).SSCC_Oznaka = WSSCC
                    Next
                End If
                If DokrMagStavr IsNot Nothing Then
                    For i = 0 To UBound(DokrMagStavr)
                        DokrMagStavr(i).SSCC = WSSCC
                    Next
                End If
                For i = 0 To UBound(Stavki)
                    Stavki(i).STSSCC = WSSCC
                Next
                MojDokRabNal.SSCC_Oznaka = WSSCC
            Else
                CekArtArr = Nothing
            End If
            MojDokRabNal.SSCCArtikli = CekArtArr
        End If

        ' This check comes after all rows were built. Any row without boja/vel in the DaliPelveLin
        ' mode rejects the whole document.
        If TekParam.DaliPelveLin = "D" AndAlso WmankaLoc = True Then
            Msg.Por("artikli-bezPelveLin")
            Return False
        End If

        ' Items and movement lines are stored only after every check above has passed.
        MojDokRabNal.Stavki = Stavki
        If TekParam.DaliPelveLin = "D" AndAlso BrStav > 0 Then
            MojDokRabNal.MagStavr = IzbmagStavr
            ' AzMagStavr is set to "D" only when at least one lot line was built.
            If wPostoiVrskoSm > -1 Then MojDokRabNal.AzMagStavr = "D"
        End If
        ' Movement lines are kept only in WHM mode with lots not marked "X", matching the
        ' condition under which their location and SSCC were filled.
        If TekParam.WHMNov10 = True AndAlso MojDokRabNal.LotoviEvid <> "X" Then
            MojDokRabNal.DokrMagStavr = DokrMagStavr
        End If

        Return True
	End Function

    ''' <summary>
    ''' Returns blanks for both values when the work order cannot be loaded or has no items. The
    ''' division is looked up only for issues ("T"), from the article of the first order item.
    ''' </summary>
    Private Sub VratiDiv(ByRef wDiv As String, ByRef wSifArt As String)
        wDiv = ""
        wSifArt = ""
        Dim RabN As New BazaRabN, WGreska As Greski
        If RabN.PodigniSoID(MojDokRabNal.RabNalId, PodigniOpcii.Postoecki, WGreska) = True Then
            If RabN.RabNStav IsNot Nothing Then
                If bTrosIliProiz = "T" Then
                    Dim Art As New BazaArtikl
                    If Art.Podigni(RabN.RabNStav(0).StSifra_Art, PodigniOpcii.Postoecki, WGreska) = True Then
                        wDiv = Art.Sifra_div
                    End If
                End If
                wSifArt = RabN.RabNStav(0).StSifra_Art
            End If
        End If
    End Sub

    ''' <summary>
    ''' This and the following Validated handlers copy each control's value into MojDokRabNal as
    ''' focus leaves it.
    ''' </summary>
    Private Sub txtDatDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDok.Validated
		MojDokRabNal.Datum_dok = txtDatDok.Value
    End Sub

    Private Sub txtRabLinija_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRabLinija.Validated
        ' The text is converted with Konv.ObjVoDec before it is stored as a decimal.
        MojDokRabNal.CasRabLinija = Konv.ObjVoDec(txtRabLinija.Text.Trim)
    End Sub

    Private Sub txtSifra_PFaza_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_PFaza.Validated
        MojDokRabNal.Sifra_PFaza = txtSifra_PFaza.Text
    End Sub

    Private Sub txtOpis_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpis.Validated
        MojDokRabNal.Opis = txtOpis.Text
    End Sub

    Private Sub txtPolupr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPolupr.Validated
		MojDokRabNal.PoluprDali = txtPolupr.Text
	End Sub

    Private Sub txtSifSmena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifSmena.Validated
        MojDokRabNal.SifraSmena = txtSifSmena.Text
    End Sub

    Private Sub txtBrRab_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrRab.Validated
        ' The group number is stored as an integer through Konv.TxtVoInt.
        MojDokRabNal.GrupaDokRab = Konv.TxtVoInt(txtBrRab.Text)
    End Sub

	''' <summary>
	''' Escape moves lstStavki2 back to its "sifart" cell and puts focus on the document date field.
	''' </summary>
	Private Sub Pole_KeyDown2(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
		If e.KeyValue = Keys.Escape Then
            lstStavki2.VratiSeVoKelija("sifart")
            Me.ActiveControl = txtDatDok
        End If
	End Sub

    ''' <summary>
    ''' For a new document, the org unit's CeniSoDanok sets both tax checkboxes and the document's
    ''' DanDokCena/DanMagCena. ProveriStavki copies these checkboxes into each item. Existing
    ''' documents keep their settings.
    ''' </summary>
    Private Sub txtSifOETros_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOETros.Validated
        With MojDokRabNal
            .Sifra_oe = txtSifOETros.Text
            If .SostObj = SostDataObj.DefiniranNov Then
                Dim WGreska As Greski
                Dim PodatociTrosZemanje As BazaOrgEd = New BazaOrgEd
                If PodatociTrosZemanje.Podigni(.Sifra_oe, PodigniOpcii.Postoecki, WGreska) = True Then
                    If PodatociTrosZemanje.CeniSoDanok = "D" Then
                        chkSoDanokTros.Checked = True
                        chkMagSoDanokTros.Checked = True
                        .DanDokCena = "D"
                        .DanMagCena = "D"
                    Else
                        chkSoDanokTros.Checked = False
                        chkMagSoDanokTros.Checked = False
                        .DanDokCena = "N"
                        .DanMagCena = "N"
                    End If
                End If
            End If
        End With

        ' When OrgZVKolTopli is set, txtKolicTopli is usable only for org units listed in
        ' acOrgZVKolTopli. For other units it is cleared and disabled.
        If OrgZVKolTopli.Trim <> "" Then
            If Array.IndexOf(acOrgZVKolTopli, txtSifOETros.Text) < 0 Then   ' ako ne e org ed vo koja se koristi
                txtKolicTopli.Text = ""
                txtKolicTopli.Enabled = False
            Else
                txtKolicTopli.Enabled = True
            End If
        End If

        ' wPredlLotBrRN becomes "D" for org units in the comma-separated OrgEdPredlLotBrRN list
        ' and blank for others. It keeps its previous value when the list is empty.
        If OrgEdPredlLotBrRN <> "" Then
            Dim sporedba() As String = OrgEdPredlLotBrRN.Split(","c)
            If Array.IndexOf(sporedba, txtSifOETros.Text) >= 0 Then wPredlLotBrRN = "D" Else wPredlLotBrRN = ""
        End If

    End Sub

    ''' <summary>
    ''' Supplies the fixed, ordered list of 15 left-menu keys for this form in place of the base
    ''' class list.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        DefMeniLevo = {"a-otv-rabnal", _
                       "a-zpand", _
                       "a-treb-proiz", _
                       "a-priem-proiz", _
                       "a-anal_rabnal", _
                       "a-pec_rabnal", _
                       "a-sostav", _
                       "a-pr_sostav", _
                       "a-semi_fix", _
                       "a-proizv_votek", _
                       "h-F12", _
                       "h-MF7", _
                       "h-MF6", _
                       "h-MF4", _
                       "h-PF9"}
    End Function

    ''' <summary>
    ''' The trimmed document number is stored first so that PredvCeniVidi, called next, can see it.
    ''' </summary>
    Private Sub txtBrDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Validated
        MojDokRabNal.Broj_dok = txtBrDok.Text.Trim
        PredvCeniVidi()
    End Sub
End Class
