' Turns the rows of the MojList grid into the document's Stavr line array and stores it in
' MojDokr.Stavki. ZacuvajStavkiVoObj picks one of two paths by TekParam.DaliPelveLin. In the
' variant path, color/size rows of one article merge into a single line, and each variant is
' recorded in DokrMagStavr under a generated lot. In the plain path, each filled row becomes one
' line. Both paths fill prices, discounts, tax flags, purchase price, cost, supplier and order
' link the same way, reading switches from TekParam and the form bVoForma. After the lines are
' built, ProvPresmUsl may redistribute costs and then the container-deposit step runs; NajdiIdNar
' resolves order links and StaviDepozAmbKakoTros adds deposit amounts as per-unit cost.
Partial Public Class MaskDokrStavki

    ''' <summary>
    ''' wKod_Danok decides the transfer tax rate: "C" sets STPOsnPren to 0 on every line, and any
    ''' other value copies STPOsn into it. Grid rows are addressed 1-based in both paths.
    ''' </summary>
    Public Sub ZacuvajStavkiVoObj(ByVal MojDokr As BazaDokr, ByVal wKod_Danok As String)

        Dim i As Integer, wcount As Integer, pp As Integer, PoslPoz As Integer = 0
        Dim wStavki() As Stavr
        Dim wDobav As String, wCrr As String, wAltSerBr As Boolean
        Dim wCenaIznos As Boolean, wImaKoloni As Boolean
        Dim wNabCenaZad As String
        Dim p_Kasa As Decimal
        Dim presNeto As Boolean
        Dim WSifNar As Integer
        ' Stays -1 unless both the document's org unit and document type appear in the configured
        ' GIG lists. A value of 0 or more makes every line take its cost from NajdiFixcSporedBaza
        ' instead of the grid.
        Dim wSifraKatMagStavrno As Integer = -1
        ' Read from the form's own document, not the MojDokr argument. It is passed to
        ' PresmNabCenaNeto when the purchase price is derived from the document price.
        p_Kasa = bVoForma.MojDokr.Kasa
        presNeto = False
        ' presNeto turns on the order-link lookup through NajdiIdNar further down.
        If TekParam.PosebniMaski = PosebniMaskiMozni.MZT Then
            presNeto = True
        End If
        If TekParam.GigOrgCenaTros.IndexOf(MojDokr.Sifra_oe.ToString) >= 0 AndAlso TekParam.GigTipdCenaTros.IndexOf(MojDokr.Sifra_dok.ToString) >= 0 Then
            wSifraKatMagStavrno = TekParam.GigFixcTros
        End If
        wAltSerBr = False
        ' For Sifra_Za "2" the purchase price is always computed by PresmNabCenaNeto. Other values
        ' fall back to the OstaviNabc rule or the nabcena column.
        If MojDokr.Sifra_Za = "2" Then
            wAltSerBr = True
        End If
        wNabCenaZad = bVoForma.MojDokr.OstaviNabc
        wCenaIznos = False
        wImaKoloni = False
        wImaArtikalBezBojaVel = False
        ' Variant path: rows carrying a color or size are merged per article into one Stavr line,
        ' and each such row also becomes a MagStavrStav entry with its own lot.
        If TekParam.DaliPelveLin = "D" Then
            Dim wStavkiMio() As BazaMagStavr.MagStavrStav
            Dim wLotBr As String
            Dim wSkipLotGen As Boolean
            Dim WarS As String, WboB As String
            wcount = MojList.BrojNaRedici
            wSkipLotGen = False
            ' Both arrays get one slot more than the row count. That is enough because each row
            ' adds at most one entry to each array, and both are trimmed to the used size after
            ' the loop.
            ReDim wStavkiMio(wcount)
            ReDim wStavki(wcount)
            Dim wArt1 As String
            Dim aa As Integer
            Dim wkolicx As Decimal
            Dim wVkkol As Decimal
            '
            PoslPoz = -1
            ' pp indexes wStavkiMio and PoslPoz indexes wStavki. Both start at -1 so the first
            ' added entry lands at index 0.
            pp = -1
            For i = 0 To wcount - 1
                wArt1 = MojList.Pole("sifra_art", i + 1).Trim
                wkolicx = Konv.TxtVoDec(MojList.Pole("kolic", i + 1))
                WboB = MojList.Pole("boja", i + 1)
                WarS = MojList.Pole("vel", i + 1)
                ' Rows with no article code or with zero quantity are skipped, so they produce
                ' neither a line nor a variant entry.
                If wArt1 = "" Then
                    Continue For
                End If
                'bez boja, bez vel, ama kolic <> 0
                If wkolicx = 0 Then
                    Continue For
                End If
                'ova e napraveno zatoa sto gi podrzuvame bez bez vel, bez boja 
                'te i lot-vite i Sekvi da gi vidimo lot,vel,boja aztoa vo sekvite i e vo belesko i ima crtici
                If WboB <> "" OrElse WarS <> "" Then
                    ' Each variant row gets its own lot from article, color and size, stored as
                    ' both SpecOzn and LotBr. STRbr numbers the variants 1, 2, 3 in order of
                    ' appearance.
                    wLotBr = BazaMagStavr.GenerirajLot(wArt1, WboB, WarS)
                    pp = pp + 1
                    wStavkiMio(pp).STRbr = pp + 1
                    wStavkiMio(pp).STVlIzl = bVoForma.MojDokr.VlIzl
                    wStavkiMio(pp).Sifra_Art = wArt1
                    wStavkiMio(pp).Kolic = wkolicx
                    wStavkiMio(pp).Paketi = 1
                    wStavkiMio(pp).SpecOzn = wLotBr
                    wStavkiMio(pp).LotBr = wLotBr
                    wStavkiMio(pp).Lokacija = ""
                    wStavkiMio(pp).SifraKatPak = "1"
                    wStavkiMio(pp).SifraKatStatus = "1"
                    wStavkiMio(pp).RokRed = ""
                    If TekParam.TrosFaktKolic = "D" Then
                        ' When cost is given per quantity, the raw tros text of the row is kept as
                        ' the variant's AltSerBr.
                        wStavkiMio(pp).AltSerBr = MojList.Pole("tros", i + 1)
                    End If
                    wStavkiMio(pp).WHMSys = ""
                Else
                    ' A row without color and size still becomes a line below; the flag only
                    ' records that such a row was present.
                    wImaArtikalBezBojaVel = True
                End If
                '
                wSkipLotGen = False
                ' Only variant rows search for an existing line of the same article, so a plain
                ' row never merges and always starts a new line. The search runs over the whole
                ' array and relies on unfilled slots not matching the code.
                If WboB <> "" OrElse WarS <> "" Then
                    For aa = 0 To wcount
                        If wStavki(aa).STSifra_Art = wArt1 Then
                            ' Exit For keeps aa at the found index, which the quantity step below
                            ' uses to add to that line.
                            wSkipLotGen = True
                            Exit For
                        End If
                    Next
                End If
                If Not wSkipLotGen Then
                    PoslPoz = PoslPoz + 1
                    ' aa now points at the new line, so the quantity step below, shared with
                    ' merged rows, adds this row's quantity.
                    aa = PoslPoz
                    wStavki(PoslPoz).STRBr = PoslPoz + 1
                    wStavki(PoslPoz).STVlIzl = MojDokr.VlIzl
                    wStavki(PoslPoz).STSifra_Art = wArt1
                    ' Quantity starts at 0 and is added below, so a newly created line and later
                    ' merged rows are summed the same way.
                    wStavki(PoslPoz).STKolic = 0
                    wStavki(PoslPoz).STDokCena = Konv.TxtVoDec(MojList.Pole("cena", i + 1))
                    wStavki(PoslPoz).STMagCena = Konv.TxtVoDec(MojList.Pole("pcena", i + 1))
                    wStavki(PoslPoz).STPOsn = Konv.TxtVoDec(MojList.Pole("procosn", i + 1))
                    If wKod_Danok = "C" Then
                        wStavki(PoslPoz).STPOsnPren = 0
                        If MojDokr.Sifra_Za = "1" Then
                            wStavki(PoslPoz).STPOsn = 0
                        End If
                    Else
                        wStavki(PoslPoz).STPOsnPren = wStavki(PoslPoz).STPOsn
                    End If
                    wStavki(PoslPoz).STPTar = MojList.Pole("sifra_tar", i + 1)
                    '##24.05.2005
                    If RabatiPovekeIma() AndAlso KolicRabatRasprDali() Then
                        wStavki(PoslPoz).STUcesOsn = Konv.TxtVoDec(MojList.Pole("rabat", i + 1))
                        wStavki(PoslPoz).STUcesKol = Konv.TxtVoDec(MojList.Pole("uceskol", i + 1))
                        wStavki(PoslPoz).STUcesDod = 0
                        wStavki(PoslPoz).STUces = 100 * (1 - (1 - wStavki(PoslPoz).STUcesOsn / 100) * (1 - wStavki(PoslPoz).STUcesKol / 100) * (1 - wStavki(PoslPoz).STUcesDod / 100))
                    ElseIf RabatiPovekeIma() Then
                        wStavki(PoslPoz).STUcesOsn = Konv.TxtVoDec(MojList.Pole("ucesosn", i + 1))
                        wStavki(PoslPoz).STUcesKol = Konv.TxtVoDec(MojList.Pole("uceskol", i + 1))
                        wStavki(PoslPoz).STUcesDod = Konv.TxtVoDec(MojList.Pole("rabat", i + 1))
                        wStavki(PoslPoz).STUces = 100 * (1 - (1 - wStavki(PoslPoz).STUcesOsn / 100) * (1 - wStavki(PoslPoz).STUcesKol / 100) * (1 - wStavki(PoslPoz).STUcesDod / 100))
                    Else
                        wStavki(PoslPoz).STUces = Konv.TxtVoDec(MojList.Pole("rabat", i + 1))
                        wStavki(PoslPoz).STUcesOsn = 0
                        wStavki(PoslPoz).STUcesKol = 0
                        wStavki(PoslPoz).STUcesDod = 0
                    End If
                    '##24.05.2005
                    If bVoForma.chkSoDanok.CheckState = CheckState.Checked Then
                        wStavki(PoslPoz).STDanDokCena = "D"
                    Else
                        wStavki(PoslPoz).STDanDokCena = "N"
                    End If
                    If bVoForma.chkMagSoDanok.CheckState = CheckState.Checked Then
                        wStavki(PoslPoz).STDanMagCena = "D"
                    Else
                        wStavki(PoslPoz).STDanMagCena = "N"
                    End If
                    ' Passes the tax flag and transfer rate set above, so those steps must stay
                    ' before this one.
                    If wAltSerBr = True Then
                        wStavki(PoslPoz).STNabCena = PresmNabCenaNeto(wStavki(PoslPoz).STDokCena, wStavki(PoslPoz).STUces, wStavki(PoslPoz).STDanDokCena, wStavki(PoslPoz).STPOsnPren, p_Kasa)
                    Else
                        If wNabCenaZad = "D" Then
                            wStavki(PoslPoz).STNabCena = wStavki(PoslPoz).STMagCena
                            If wStavki(PoslPoz).STDanMagCena = "D" Then
                                ' Strips tax from a tax-inclusive warehouse price: 118 at STPOsn
                                ' 18 becomes 118/1.18 = 100.
                                wStavki(PoslPoz).STNabCena = wStavki(PoslPoz).STNabCena / (1 + wStavki(PoslPoz).STPOsn / 100)
                            End If
                        Else
                            wStavki(PoslPoz).STNabCena = Konv.TxtVoDec(MojList.Pole("nabcena", i + 1))
                        End If
                    End If
                    wStavki(PoslPoz).STTrsCena = 0
                    wStavki(PoslPoz).STCenaIznos = "N"
                    wStavki(PoslPoz).STKod_Danok = "D"
                    wStavki(PoslPoz).STKontrSer = MojList.Pole("kontrser", i + 1)
                    wStavki(PoslPoz).STTros = ""
                    ' Cost is taken from the first source that applies: fixed cost from the
                    ' database, then packing rounded to 3 decimals, then nothing here. With
                    ' TrosFaktKolic the value is built up later by summing the tros column.
                    If wSifraKatMagStavrno >= 0 Then
                        wStavki(PoslPoz).STTros = NajdiFixcSporedBaza(MojDokr.Sifra_oe, wStavki(PoslPoz).STSifra_Art, wSifraKatMagStavrno, 0).ToString(bPCenaFormat)
                    ElseIf bVoForma.TrosPakuv = "D" Then
                        wStavki(PoslPoz).STTros = Math.Round(Konv.TxtVoDec(MojList.Pole("pakuv", i + 1)), 3).ToString
                    Else
                        If TekParam.TrosFaktKolic = "D" Then
                            wStavki(PoslPoz).STTros = ""
                        End If
                    End If
                    wStavki(PoslPoz).STAlt_Kolic = 0
                    ' With SamoNivel "D" the quantity belongs in STAlt_Kolic. Here STKolic is
                    ' still 0, so nothing moves, and the real amount is added below.
                    If bVoForma.MojDokr.SamoNivel = "D" Then
                        wStavki(PoslPoz).STAlt_Kolic = wStavki(PoslPoz).STKolic
                        wStavki(PoslPoz).STKolic = 0
                    End If
                    wStavki(PoslPoz).STDobav = ""
                    wDobav = MojList.Pole("dobav", i + 1)
                    ' The supplier column is kept only when it converts to a positive number. On
                    ' receipts with StaviDobavVoPriem it is replaced by the document's Sifra_Kup.
                    If Konv.TxtVoInt(wDobav) > 0 Then
                        wStavki(PoslPoz).STDobav = wDobav
                    End If
                    If bVoForma.StaviDobavVoPriem = "D" AndAlso MojDokr.VlIzl = "V" AndAlso MojDokr.Sifra_Za = "2" Then
                        wStavki(PoslPoz).STDobav = MojDokr.Sifra_Kup
                    End If
                    'Set Dobav za MK za prijem - no ne i za rac
                    If wStavki(PoslPoz).STKontrSer <> "" AndAlso bVoForma.SirSekvSerBr > 10 Then
                        If wDobav = "S" Then wStavki(PoslPoz).STDobav = wDobav
                    End If
                    wStavki(PoslPoz).STCrr = ""
                    wCrr = MojList.Pole("crr", i + 1)
                    If Konv.TxtVoInt(wCrr) > 0 Then
                        wStavki(PoslPoz).STCrr = wCrr
                    End If
                    wStavki(PoslPoz).STSifra_Art_Paket = MojList.Pole("artpaket", i + 1)
                    wStavki(PoslPoz).STKolku_Akcii = Konv.ObjVoInt(MojList.Pole("akciikolku", i + 1))
                    wStavki(PoslPoz).STImeMat = MojList.Pole("imemat", i + 1)
                    wStavki(PoslPoz).STEdMera = MojList.Pole("opisedm", i + 1)
                    wStavki(PoslPoz).STSMatUsl = MojList.Pole("smatusl", i + 1)
                    'Nov KonvZelezo 02.09.2014
                    If TekParam.KonvZelezo <> "D" Then
                        ' For document types listed in acTipDokTokenOtkup, a nonzero per-kg price
                        ' replaces the item name with the description that the PakKolic call
                        ' builds from that price and the row quantity.
                        If bVoForma.TipDokTokenOtkup <> "" AndAlso Array.IndexOf(bVoForma.acTipDokTokenOtkup, bVoForma.MojDokr.Sifra_dok) >= 0 Then
                            Dim OpisMat As String
                            OpisMat = ""
                            Dim wCenaKgr As Decimal
                            wCenaKgr = Konv.TxtVoDec(MojList.Pole("cenakgr", i + 1))
                            If wCenaKgr <> 0 Then
                                Call MaskOtkup.PakKolic(OpisMat, 0, wCenaKgr, Konv.TxtVoDec(MojList.Pole("kolic", i + 1)), 0)
                                wStavki(PoslPoz).STImeMat = OpisMat
                            End If
                        End If
                    End If

                    wStavki(PoslPoz).STNarVrska = MojList.Pole("narv", i + 1)
                    ' The order link is resolved only under the MZT masks. A link that cannot be
                    ' resolved becomes an empty STNarVrska and leaves STNarSifra_Nar untouched.
                    If presNeto = True AndAlso wStavki(PoslPoz).STNarVrska.Trim <> "" Then
                        wStavki(PoslPoz).STNarVrska = NajdiIdNar(wStavki(PoslPoz).STNarVrska, WSifNar)
                        If wStavki(PoslPoz).STNarVrska <> "" Then
                            wStavki(PoslPoz).STNarSifra_Nar = WSifNar
                        End If
                    End If
                    ' Once set by a service row, this flag stays set for the rest of the loop.
                    If wImaKoloni OrElse wStavki(PoslPoz).STSMatUsl = "U" Then
                        wImaKoloni = True
                    Else
                        wImaKoloni = False
                    End If
                    ' Marks each line with whether its purchase price came from the OstaviNabc
                    ' rule.
                    If wNabCenaZad = "D" Then
                        wStavki(PoslPoz).STNabCenaZadad = "D"
                    Else
                        wStavki(PoslPoz).STNabCenaZadad = ""
                    End If
                End If

                ' Runs for every row that was not skipped, new or merged, so a variant row adds to
                ' the line found for its article; two rows of 3 and 2 give STKolic 5. Under
                ' SamoNivel the amount goes to STAlt_Kolic instead.
                If MojDokr.SamoNivel <> "D" Then
                    wStavki(aa).STAlt_Kolic = wStavki(aa).STAlt_Kolic + Konv.TxtVoDec(MojList.Pole("altkolic", i + 1))
                    wStavki(aa).STKolic = wStavki(aa).STKolic + wkolicx
                Else
                    wStavki(aa).STAlt_Kolic = wStavki(aa).STAlt_Kolic + wkolicx
                End If
                ' Links the variant entry to its line by storing the line's STRBr in Lokacija.
                If WboB <> "" Or WarS <> "" Then
                    wStavkiMio(pp).Lokacija = wStavki(aa).STRBr.ToString
                End If
                'sega stav.pak na istiot ovoj artikal
                If TekParam.TrosFaktKolic = "D" AndAlso wSifraKatMagStavrno < 0 AndAlso bVoForma.TrosPakuv <> "D" Then
                    wVkkol = Konv.TxtVoDec(MojList.Pole("tros", i + 1))
                    If wVkkol <> 0 Then
                        ' The "tros" column is summed as text across all variants of the article.
                        wStavki(aa).STTros = (Konv.TxtVoDec(wStavki(aa).STTros) + wVkkol).ToString
                    End If
                End If
            Next
            ' Trims both arrays to the used entries; when nothing was added, an upper bound of -1
            ' yields an empty array.
            ReDim Preserve wStavki(PoslPoz)
            ReDim Preserve wStavkiMio(pp)
            ' DokrAzMagStavr is only ever set to "D" here, and only when at least one variant
            ' entry exists.
            bVoForma.MojDokr.DokrMagStavr = wStavkiMio
            If pp > -1 Then
                bVoForma.MojDokr.DokrAzMagStavr = "D"
            End If
        Else
            'Od Obican obrazec
            Dim wArt1 As String
            Dim wStav As Integer
            Dim po As Integer
            Dim wkolicx As Decimal
            '
            wStav = 0
            ' Plain path: one line per row with an article code. The array grows one slot at a
            ' time, and STRBr numbers only the kept rows 1, 2, 3.
            For i = 1 To MojList.BrojNaRedici
                wArt1 = MojList.Pole("sifra_art", i).Trim
                If wArt1 = "" Then
                    Continue For
                Else
                    wkolicx = Konv.TxtVoDec(MojList.Pole("kolic", i))
                    ' Zero-quantity rows are dropped only on output documents ("I") when
                    ' MozeK0Izlez is "N"; otherwise they become lines with quantity 0.
                    If wkolicx = 0 AndAlso bVoForma.MozeK0Izlez = "N" AndAlso MojDokr.VlIzl = "I" Then
                        Continue For
                    End If
                    wStav = wStav + 1
                    po = wStav - 1
                    ReDim Preserve wStavki(wStav - 1)
                    wStavki(po).STRBr = wStav
                    wStavki(po).STVlIzl = MojDokr.VlIzl
                    wStavki(po).STSifra_Art = wArt1
                    wStavki(po).STKolic = wkolicx
                    wStavki(po).STDokCena = Konv.TxtVoDec(MojList.Pole("cena", i))
                    wStavki(po).STMagCena = Konv.TxtVoDec(MojList.Pole("pcena", i))
                    wStavki(po).STPOsn = Konv.TxtVoDec(MojList.Pole("procosn", i))
                    If wKod_Danok = "C" Then
                        wStavki(po).STPOsnPren = 0
                        If MojDokr.Sifra_Za = "1" Then
                            wStavki(po).STPOsn = 0
                        End If
                    Else
                        wStavki(po).STPOsnPren = wStavki(po).STPOsn
                    End If
                    wStavki(po).STPTar = MojList.Pole("sifra_tar", i)
                    '##24.05.2005
                    If RabatiPovekeIma() AndAlso KolicRabatRasprDali() Then
                        wStavki(po).STUcesOsn = Konv.TxtVoDec(MojList.Pole("rabat", i))
                        wStavki(po).STUcesKol = Konv.TxtVoDec(MojList.Pole("uceskol", i))
                        wStavki(po).STUcesDod = 0
                        wStavki(po).STUces = 100 * (1 - (1 - wStavki(po).STUcesOsn / 100) * (1 - wStavki(po).STUcesKol / 100) * (1 - wStavki(po).STUcesDod / 100))
                    ElseIf RabatiPovekeIma() Then
                        wStavki(po).STUcesOsn = Konv.TxtVoDec(MojList.Pole("ucesosn", i))
                        wStavki(po).STUcesKol = Konv.TxtVoDec(MojList.Pole("uceskol", i))
                        wStavki(po).STUcesDod = Konv.TxtVoDec(MojList.Pole("rabat", i))
                        wStavki(po).STUces = 100 * (1 - (1 - wStavki(po).STUcesOsn / 100) * (1 - wStavki(po).STUcesKol / 100) * (1 - wStavki(po).STUcesDod / 100))
                    Else
                        wStavki(po).STUces = Konv.TxtVoDec(MojList.Pole("rabat", i))
                        wStavki(po).STUcesOsn = 0
                        wStavki(po).STUcesKol = 0
                        wStavki(po).STUcesDod = 0
                    End If
                    '##24.05.2005
                    If bVoForma.chkSoDanok.CheckState = CheckState.Checked Then
                        wStavki(po).STDanDokCena = "D"
                    Else
                        wStavki(po).STDanDokCena = "N"
                    End If
                    If bVoForma.chkMagSoDanok.CheckState = CheckState.Checked Then
                        wStavki(po).STDanMagCena = "D"
                    Else
                        wStavki(po).STDanMagCena = "N"
                    End If
                    If wAltSerBr = True Then
                        wStavki(po).STNabCena = PresmNabCenaNeto(wStavki(po).STDokCena, wStavki(po).STUces, wStavki(po).STDanDokCena, wStavki(po).STPOsnPren, p_Kasa)
                    Else
                        If wNabCenaZad = "D" Then
                            wStavki(po).STNabCena = wStavki(po).STMagCena
                            If wStavki(po).STDanMagCena = "D" Then
                                wStavki(po).STNabCena = wStavki(po).STNabCena / (1 + wStavki(po).STPOsn / 100)
                            End If
                        Else
                            wStavki(po).STNabCena = Konv.TxtVoDec(MojList.Pole("nabcena", i))
                        End If
                    End If
                    wStavki(po).STTrsCena = 0
                    wStavki(po).STCenaIznos = "N"
                    wStavki(po).STKod_Danok = "D"
                    wStavki(po).STKontrSer = MojList.Pole("kontrser", i)
                    wStavki(po).STTros = ""
                    If wSifraKatMagStavrno >= 0 Then
                        wStavki(po).STTros = NajdiFixcSporedBaza(MojDokr.Sifra_oe, wStavki(po).STSifra_Art, wSifraKatMagStavrno, 0).ToString(bPCenaFormat)
                    ElseIf bVoForma.TrosPakuv = "D" Then
                        wStavki(po).STTros = Math.Round(Konv.TxtVoDec(MojList.Pole("pakuv", i)), 3).ToString
                    Else
                        If TekParam.TrosFaktKolic = "D" Then
                            ' Unlike the variant path, the tros text is taken directly, since each
                            ' row is its own line.
                            wStavki(po).STTros = MojList.Pole("tros", i).Trim
                        End If
                    End If
                    ' STAlt_Kolic comes from the altkolic column, but SamoNivel overwrites it with
                    ' the row quantity and zeroes STKolic.
                    wStavki(po).STAlt_Kolic = Konv.TxtVoDec(MojList.Pole("altkolic", i))
                    If bVoForma.MojDokr.SamoNivel = "D" Then
                        wStavki(po).STAlt_Kolic = wStavki(po).STKolic
                        wStavki(po).STKolic = 0
                    End If
                    wStavki(po).STDobav = ""
                    wDobav = MojList.Pole("dobav", i)
                    If Konv.TxtVoInt(wDobav) > 0 Then
                        wStavki(po).STDobav = wDobav
                    End If
                    If bVoForma.StaviDobavVoPriem = "D" AndAlso MojDokr.VlIzl = "V" AndAlso MojDokr.Sifra_Za = "2" Then
                        wStavki(po).STDobav = MojDokr.Sifra_Kup
                    End If
                    'Set Dobav za MK za prijem - no ne i za rac
                    If wStavki(po).STKontrSer <> "" AndAlso bVoForma.SirSekvSerBr > 10 Then
                        If wDobav = "S" Then wStavki(po).STDobav = wDobav
                    End If
                    wStavki(po).STCrr = ""
                    wCrr = MojList.Pole("crr", i)
                    If Konv.TxtVoInt(wCrr) > 0 Then
                        wStavki(po).STCrr = wCrr
                    End If
                    wStavki(po).STSifra_Art_Paket = MojList.Pole("artpaket", i)
                    wStavki(po).STKolku_Akcii = Konv.ObjVoInt(MojList.Pole("akciikolku", i))
                    wStavki(po).STImeMat = MojList.Pole("imemat", i)
                    wStavki(po).STEdMera = MojList.Pole("opisedm", i)
                    wStavki(po).STSMatUsl = MojList.Pole("smatusl", i)
                    'Nov KonvZelezo 02.09.2014
                    If TekParam.KonvZelezo <> "D" Then
                        If bVoForma.TipDokTokenOtkup <> "" AndAlso Array.IndexOf(bVoForma.acTipDokTokenOtkup, bVoForma.MojDokr.Sifra_dok) >= 0 Then
                            Dim OpisMat As String
                            OpisMat = ""
                            Dim wCenaKgr As Decimal
                            wCenaKgr = Konv.TxtVoDec(MojList.Pole("cenakgr", i))
                            If wCenaKgr <> 0 Then
                                Call MaskOtkup.PakKolic(OpisMat, 0, wCenaKgr, Konv.TxtVoDec(MojList.Pole("kolic", i)), 0)
                                wStavki(po).STImeMat = OpisMat
                            End If
                        End If
                    End If
                    wStavki(po).STNarVrska = MojList.Pole("narv", i)
                    If presNeto = True AndAlso wStavki(po).STNarVrska.Trim <> "" Then
                        wStavki(po).STNarVrska = NajdiIdNar(wStavki(po).STNarVrska, WSifNar)
                        If wStavki(po).STNarVrska <> "" Then
                            wStavki(po).STNarSifra_Nar = WSifNar
                        End If
                    End If
                    ' The flag is sticky across rows: one service row ("U") anywhere makes the
                    ' cost step after the loop eligible.
                    If wImaKoloni OrElse wStavki(po).STSMatUsl = "U" Then
                        wImaKoloni = True
                    Else
                        wImaKoloni = False
                    End If
                    If wNabCenaZad = "D" Then
                        wStavki(po).STNabCenaZadad = "D"
                    Else
                        wStavki(po).STNabCenaZadad = ""
                    End If
                End If
            Next
        End If

        ' ProvPresmUsl redistributes costs over the lines only on Sifra_Za "2" documents with
        ' TrosVoNabCena on. It also needs a service row or a nonzero document cost.
        If (wImaKoloni = True OrElse bVoForma.MojDokr.PTrosok <> 0) Then
            'Da gi razmetam - znaci zadaden e presmetka
            If TekParam.TrosVoNabCena = "D" AndAlso bVoForma.MojDokr.Sifra_Za = "2" Then
                'ova mora da ima v sledniot slucaj sepak ("(bVoForma.MojDokr.PTrosok = 0" or ..)
                'sef vnesuva node od e.d.i. (so nabavna kolona) da se preraznosli akciska ama da se zapise stav.zavisni tros
                Call ProvPresmUsl(wStavki, bVoForma.MojDokr.PTrosok)
            End If
        End If

        ' Deposit handling runs after cost distribution. The "T" mode replaces PTrosok on
        ' receipts, so any earlier cost total is overwritten there.
        If bVoForma.DepozAmbDali = "D" Then
            Call PresmDodajDepozAmb(MojDokr, wKod_Danok, wAltSerBr, wStavki)
        ElseIf bVoForma.DepozAmbDali = "T" Then
            Call StaviDepozAmbKakoTros(wStavki)
        End If
        ' The lines reach the document only here, after every adjustment above has been applied to
        ' the array.
        MojDokr.Stavki = wStavki
    End Sub

    ''' <summary>
    ''' Splits an order link of the form number/rest or number-rest, returns the number through
    ''' wSifNarVrska, and looks up the order id for the form document's org unit. Returns "" when
    ''' the link cannot be parsed or no order is found.
    ''' </summary>
    Private Function NajdiIdNar(ByVal wVrska As String, ByRef wSifNarVrska As Integer) As String
        Dim wBroj As String
        Dim poz As Integer, wSifDob As Integer
        '07.03.07
        If wVrska = "" Then Return ""
        Try
            poz = wVrska.IndexOf("/")
            ' "/" is tried first; if it is missing or at the very start, "-" is tried instead. A
            ' separator at position 0 fails, since the number part would be empty.
            If poz <= 0 Then
                poz = wVrska.IndexOf("-")
                If poz <= 0 Then
                    Return ""
                End If
            End If
            ' For "123/ABC", wBroj is "123", wSifNarVrska becomes 123 and the rest is "ABC".
            ' wSifNarVrska is set even when the lookup below fails.
            wBroj = wVrska.Substring(0, poz)
            wSifNarVrska = Konv.TxtVoInt(wBroj)
            wVrska = wVrska.Substring(poz + 1)
            '07.03.07
            If wVrska = "" Then Return ""
            ' Only a found key with an id above 0 gives a result. Any exception during parsing or
            ' lookup is swallowed and also yields "".
            If UnvNarVoDokr.DajNarIdZaSlozenKluc(bVoForma.MojDokr.Sifra_oe, wBroj, wVrska, wSifDob) Then
                If wSifDob > 0 Then
                    Return wSifDob.ToString
                End If
            End If
        Catch Exc As Exception
            'Ne e mozeno da se prebara
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Adds each line's container deposit amount as per-unit cost and, on receipts, folds it into
    ''' the purchase price and the document cost total. The array is passed by value but is a
    ''' reference, so changes to its elements reach the caller's lines. Returns False only when the
    ''' deposit table cannot be loaded.
    ''' </summary>
    Private Function StaviDepozAmbKakoTros(ByVal SiteStavki() As Stavr) As Boolean
        Dim uu As Integer
        Dim brst As Integer
        Dim wlst As Integer
        If SiteStavki Is Nothing Then Return True
        brst = SiteStavki.Length
        Dim wArt As New BazaArtikl
        Dim wSifDep As String, WCijaSuma As Decimal
        Dim wDepozArt() As StavkiFakt
        Dim CenaMag As String
        If UnvDepozAmb.DajTabelaDepozAmb(wDepozArt) = False Then Return False
        If wDepozArt Is Nothing Then Return True
        WCijaSuma = 0
        CenaMag = bVoForma.MojDokr.Nabavni
        ' uu is first the line index for the article lookup, then reused as the counter of the
        ' inner table search.
        For wlst = 0 To brst - 1
            uu = wlst
            wSifDep = UnvMater.DepozAmbArt(SiteStavki(uu).STSifra_Art).Trim
            ' Lines whose article has no deposit article are left unchanged.
            If wSifDep = "" Then Continue For
            For uu = 0 To wDepozArt.Length - 1
                If wDepozArt(uu).Sifra.Trim = wSifDep Then
                    ' The first table entry whose trimmed code matches wins.
                    SiteStavki(wlst).STTrsCena = Math.Round(wDepozArt(uu).Iznos, 6)
                    If bVoForma.MojDokr.VlIzl = "V" Then
                        SiteStavki(wlst).STNabCena = SiteStavki(wlst).STNabCena + SiteStavki(wlst).STTrsCena
                        ' The total counts the deposit with transfer tax, times quantity: 0.5 at
                        ' 18% for 10 pieces adds 0.5*1.18*10 = 5.9.
                        WCijaSuma = WCijaSuma + SiteStavki(wlst).STTrsCena * (1 + SiteStavki(wlst).STPOsnPren / 100) * SiteStavki(wlst).STKolic
                        ' With Nabavni "D" the warehouse price follows the new purchase price,
                        ' grossed up again by STPOsn when it is kept tax-inclusive.
                        If CenaMag = "D" Then
                            SiteStavki(wlst).STMagCena = SiteStavki(wlst).STNabCena
                            If SiteStavki(wlst).STDanMagCena = "D" Then
                                SiteStavki(wlst).STMagCena = SiteStavki(wlst).STMagCena * (1 + SiteStavki(wlst).STPOsn / 100)
                            End If
                        End If
                    End If
                    Exit For
                End If
            Next
        Next
        ' On receipts PTrosok is replaced by the deposit total, which is 0 if no line matched.
        If bVoForma.MojDokr.VlIzl = "V" Then
            bVoForma.MojDokr.PTrosok = WCijaSuma
        End If
        Return True
    End Function

End Class
