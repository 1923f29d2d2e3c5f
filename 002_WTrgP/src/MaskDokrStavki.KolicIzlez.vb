' Handles entry into and exit from the quantity, package and margin fields of a document line
' grid, and recalculates line and document totals. Each "_Vlez" function stores the field's value
' on entry in a bBese* field, and the matching "_Izlez" function compares against it to tell
' whether the user changed it. Leaving the quantity recomputes packages, weight and the
' alternative quantity, then runs serial/control number handling, stock, minimum-stock and
' contract-quantity checks before amounts are shown. IznosRed prices a single grid row and
' PrikSumi adds those results over all rows into the summary labels. PostaviNumParam fills the
' format strings and rounding digits that these calculations read.
Imports System.Math

Partial Public Class MaskDokrStavki

#Region "Definicii"

    ''' <summary>
    ''' Prices are recalculated when the margin column option is off or the margin differs from the
    ''' value remembered in bBeseProcMarza. The new margin is saved for the article through
    ''' AzurProcMarza only when it really differs.
    ''' </summary>
    Private Sub ObrabProcMarza()
        Dim wTekMarza As Decimal
        wTekMarza = Konv.TxtVoDec(txtMarza.Text)
        If bVoForma.SysKolonaMarza <> "D" OrElse bBeseProcMarza <> wTekMarza Then 'mozebi ne e vistinski promenet, no nemoze se proveri dali mozebi vo mag.karticata ima cel bes.artik., pa kje pocisti
            PresmProdCena()
            PresmRazlCena()
        End If
        If bBeseProcMarza <> wTekMarza Then
            AzurProcMarza(txtSifraArt.Text, wTekMarza)
        End If
    End Sub

    ''' <summary>
    ''' Remembers the alternative quantity at entry in bBeseAltKolic.
    ''' </summary>
    Private Function txtAltKolic_Vlez() As Boolean
        bBeseAltKolic = Konv.TxtVoDec(txtAltKolic.Text)
        Return True
    End Function

    Private Function txtSifraBoja_Izlez() As Boolean
        Return True
    End Function

    Private Function txtSifraVelic_Izlez() As Boolean
        Return True
    End Function


    ''' <summary>
    ''' bBeseKolic keeps the quantity at entry so that txtKolic_Izlez can tell whether it changed.
    ''' For service lines ("U"), with free service pricing on and VleziCena "N", the price column is
    ''' unlocked once an article code is present.
    ''' </summary>
    Private Function txtKolic_Vlez() As Boolean
        bBeseKolic = Konv.TxtVoDec(txtKolic.Text)
        If VleziCena = "N" AndAlso bVoForma.UslSlobCena = "D" AndAlso bTekSmatUsl = "U" AndAlso txtSifraArt.Text.Trim <> "" Then
            MojList.PoleSetReadOnly("cena", False)
        End If

        'ova e start za load od barkod
        If bBeseKolic > 0 AndAlso txtSifraArt.OdBarKodDali AndAlso bVoForma.BarKodNovRed = "D" Then
            ' When a barcode-loaded article already has a positive quantity, focus jumps to the
            ' article column of the next row so scanning can continue on a new line.
            MojList.OdiNaRedicaKolona(MojList.TekovnaRedica + 1, "sifra_art", True)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns False when packaging validation fails or the user rejects a warning. An empty
    ''' article code only refreshes the line values and returns True.
    ''' </summary>
    Private Function txtKolic_Izlez() As Boolean
        Dim TekstArt As String
        Dim wTekKolic, wTekCena, wTekCenaKgr As Decimal


        TekstArt = txtSifraArt.Text.Trim

        Dim wTekKolicAlt As Decimal

        If TekstArt <> "" Then
            'rutinata ja prenaglasi da zema od artiklot i zatoa prvo ja presmetuva tezinata
            If Not PresmPakuv(True) Then
                Return False
            End If
            PresmTez()

            ' Mode "D" proposes an alternative quantity in kilograms. It is set only when it is
            ' still zero or the quantity changed since entry, so a value the user typed over an
            ' unchanged quantity is kept.
            If TekParam.Kgr_AltKolic = "D" AndAlso bVoForma.MojDokr.AltKolicDali = "D" Then
                '.....ovaa procedurata vo sebe ima korekcija na alt kolicina
                wTekKolicAlt = Konv.TxtVoDec(txtAltKolic.Text)
                wTekKolic = Konv.TxtVoDec(txtKolic.Text)
                wTekCena = Konv.TxtVoDec(txtCena.Text)
                wTekCenaKgr = Konv.TxtVoDec(txtCenaKgr.Text)

                If wTekKolicAlt = 0 OrElse wTekKolic <> bBeseKolic Then
                    txtAltKolic.Text = rtnZelez.Predlozi_Kgr(txtSifraArt.Text, wTekKolic, bTekZelPellelor).ToString

                    ' For output documents that already have a positive per-kg price, the piece
                    ' price and kg price are reconciled together. Otherwise the kg price is
                    ' derived from the piece price, tax rate and the tax-included flag.
                    If bVoForma.MojDokr.VlIzl = "I" AndAlso Konv.TxtVoDec(txtCenaKgr.Text) > 0 Then
                        KgrPresmSporedCenaParce_i_CenaKg(wTekCena, wTekCenaKgr, _
                                                         wTekKolic, _
                                                         Konv.TxtVoDec(MojList.Pole("procosn")), _
                                                         bVoForma.chkSoDanok.Checked)
                    Else
                        CenaKgrPresm(Konv.TxtVoDec(txtCena.Text), Konv.TxtVoDec(MojList.Pole("procosn")), _
                                     bVoForma.chkSoDanok.Checked)
                    End If

                End If

            ElseIf TekParam.Kgr_AltKolic = "P" Then
                ' Mode "P" re-proposes the alternative quantity only after a quantity change and
                ' only when the exact factor is nonzero. It is formatted to at most three
                ' decimals, e.g. 2.5 shows as "2.5".
                wTekKolicAlt = Konv.TxtVoDec(txtAltKolic.Text)
                wTekKolic = Konv.TxtVoDec(txtKolic.Text)
                If wTekKolic <> bBeseKolic AndAlso bTekKoefArt.FaktorEgzakten <> 0 Then
                    txtAltKolic.Text = rtnZelez.Predlozi_AltKolic(txtSifraArt.Text, wTekKolic, bTekKoefArt).ToString("0.###")
                End If
            End If
        End If

        ' Runs before the empty-article return, so clearing the article still refreshes the
        ' per-unit values and totals.
        PresmDanEdIVkupno()

        If TekstArt = "" Then
            Return True
        End If

        'izlezna funkcija

        '.....rok na kontinuitet - vo slucaj da ima rok trajanje ima smisla i da oformi kontrolen broj
        Dim KontrBrojevi As BazaDokr.KakviKontrolniBroevi

        ' Chooses the kind of serial or control numbering this article needs on this document.
        ' Sequential serials are always resolved, while random serials are resolved only when the
        ' article's expiry control flag is "D".
        KontrBrojevi = UnvRokKontr.TrebaKontrSer(TekstArt, bTekRokKontrDali, bVoForma.MojDokr.DaliRokKontr)

        If KontrBrojevi = BazaDokr.KakviKontrolniBroevi.SeriskiBroeviSekvencijalni Then
            ResiKontrSer(TekstArt, Konv.TxtVoDec(txtKolic.Text))

        ElseIf KontrBrojevi = BazaDokr.KakviKontrolniBroevi.SeriskiBroeviRandom Then
            If bTekRokKontrDali = "D" Then
                ResiKontrSer(TekstArt, Konv.TxtVoDec(txtKolic.Text))
            End If

        ElseIf KontrBrojevi = BazaDokr.KakviKontrolniBroevi.KontrolniBroevi Then
            Dim wKonBr As String
            Dim wKolic As Decimal
            wKonBr = txtPloviKontrSer.Text
            wKolic = Konv.TxtVoDec(txtKolic.Text)
            ' The control number is passed in from txtPloviKontrSer, and whatever wKonBr holds
            ' after the call is written back to that field.
            UnvRokKontr.ResiKontrolenBroj(TekstArt, bVoForma.MojDokr.Sifra_oe, bVoForma.MojDokr.VlIzl, wKonBr, _
                                         bVoForma.MojDokr.Znak, bVoForma.MojDokr.SostObj, wKolic, _
                                         bVoForma.MojDokr.PreduprNeg, _
                                         bVoForma.ZemiSamoPrvKontr)
            txtPloviKontrSer.Text = wKonBr
        End If


        ' Stock checks apply only to outgoing documents with a non-negative sign and when negative
        ' stock is not allowed. Every early exit still shows the amounts.
        If bVoForma.MojDokr.VlIzl = "V" Then
            PrikIznos()
            Return True
        End If

        If bVoForma.MojDokr.Znak < 0 Then
            PrikIznos()
            Return True
        End If

        If TekParam.IzlezDozvNegZal = "D" Then
            PrikIznos()
            Return True
        End If

        If bVoForma.MojDokr.Rabati3 = "3" AndAlso bVoForma.MojDokr.KolicUslRabat = "A" And bVoForma.MojDokr.Sifra_Za = "1" Then
            Dim PloviUcesRabKolic As Decimal

            PloviUcesRabKolic = 0
            ' PloviUcesRabKolic starts at 0, and the participating-quantity field is updated only
            ' when the discount lookup returns True.
            If UnvRabat.ZemiKolicRabatSoPodelArt(Konv.TxtVoDec(txtKolic.Text), PloviUcesRabKolic, txtSifraArt.Text, "") Then
                txtPloviUcesKol.Text = PloviUcesRabKolic.ToString
            End If
        End If

        Dim TekstKol As Decimal

        TekstKol = Konv.TxtVoDec(txtKolic.Text)

        If TekParam.ZabrMinusFors = "D" Then
            If Not ProvNegZal(TekstArt, False) Then
            End If
        Else
            ' The tolerance of 0.000001 lets a quantity equal to stock pass despite rounding. With
            ' stock 10, a quantity of 10 passes and 10.01 beeps. Organisational unit "401" is
            ' never checked.
            If TekstKol > Konv.TxtVoDec(lblTekSost.Text) + 0.000001 AndAlso bVoForma.MojDokr.Sifra_oe <> "401" Then
                Beep()
                ' The message appears only for non-service lines. With setting "Z" on a newly
                ' defined document the exit is refused, while "D" only warns.
                If bVoForma.MojDokr.PreduprNeg = "D" OrElse bVoForma.MojDokr.PreduprNeg = "Z" Then
                    If bTekSmatUsl <> "U" Then
                        Msg.Kazi("nedovolna-zaliha")
                        If bVoForma.MojDokr.PreduprNeg = "Z" AndAlso _
                           bVoForma.MojDokr.SostObj = SostDataObj.DefiniranNov Then
                            Return False
                        End If
                    End If
                End If
            End If
        End If

        If bVoForma.OpomPodMinZalGrOE <> "" Then
            ProvPodMinZal(TekstArt, TekstKol)
        End If

        ' Remaining contract quantity is contracted minus realised minus this line. For example,
        ' 100 - 95 - 10 = -5 is below zero, so the user is asked with "No" as the default, and
        ' declining returns False.
        If bVoForma.CenDogIma() AndAlso TekstKol > 0 AndAlso bVoForma.CenDogProvKolic = "D" Then
            Dim wDogKolic, wRealKolic As Decimal
            wDogKolic = Konv.TxtVoDec(lblDogKolic.Text)
            wRealKolic = Konv.TxtVoDec(lblRealKolic.Text)

            If wDogKolic > 0 AndAlso wDogKolic - wRealKolic - TekstKol < 0 Then
                If Not Msg.Norrelor("nadmina-dog-kolic", DaNe.Ne, True) Then
                    Return False
                End If
            End If
        End If

        PrikIznos()

        Return True

    End Function

    ''' <summary>
    ''' Weight is shown only when the weight mask is on. For a commercial article it is quantity
    ''' times unit weight divided by 1000, e.g. 20 × 250 / 1000 = 5. Otherwise it is quantity
    ''' divided by 1000.
    ''' </summary>
    Private Sub PresmTez()
        Dim wKolic As Decimal
        If bVoForma.TezMaska <> "D" Then
            Exit Sub
        End If
        wKolic = Konv.TxtVoDec(txtKolic.Text)

        If bTekKomerc > 0 Then
            lblTez.Text = (wKolic * bTekTezina / 1000).ToString(bTezFormat)
        Else
            lblTez.Text = (wKolic / 1000).ToString(bTezFormat)
        End If

    End Sub

    ''' <summary>
    ''' Package count is quantity divided by bTekFaktor, e.g. 25 / 12 ≈ 2.083. A non-whole count
    ''' triggers the "necel-pakuv" question when the warning is on. With a factor of zero or less
    ''' nothing is computed and True is returned.
    ''' </summary>
    Private Function PresmPakuv(ByVal DaliOpomenaDec As Boolean) As Boolean
        Dim wKolic, wPakuv As Decimal

        If bVoForma.PakuvMaska = "D" OrElse (DaliOpomenaDec AndAlso bVoForma.PakuvOpomDec = "D") Then
            If bTekFaktor > 0 Then
                wKolic = Konv.TxtVoDec(txtKolic.Text)
                wPakuv = wKolic / bTekFaktor
                txtPakuv.Text = wPakuv.ToString(bPakuvFormat)

                If DaliOpomenaDec AndAlso bVoForma.PakuvOpomDec = "D" AndAlso wPakuv <> Floor(wPakuv) Then
                    If Not Msg.Norrelor("necel-pakuv", DaNe.Ne, True) Then
                        Return False
                    End If
                End If
            End If
        End If
        Return True
    End Function


    ''' <summary>
    ''' On focus entry a fractional package count is cleared and navigation may follow.
    ''' txtPakuv_Vlez runs the same clearing without the navigation.
    ''' </summary>
    Private Sub txtPakuv_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPakuv.Enter
        CistoPakuvVlez(True)
    End Sub

    Private Function txtPakuv_Vlez() As Boolean
        CistoPakuvVlez(False)
    End Function

    Private Sub CistoPakuvVlez(ByVal wSiteOperacii As Boolean)
        Dim wPakuv As Decimal
        wPakuv = Konv.TxtVoDec(txtPakuv.Text)
        ' A non-whole count such as 2.083 is blanked so the user types a whole number, while 3 is
        ' kept. Zero or negative values are left as they are.
        If wPakuv > 0 AndAlso Truncate(wPakuv) <> wPakuv Then
            txtPakuv.Text = ""
        End If

        If wSiteOperacii Then
            If bSkokPakFlex Then
                MojList.OdiNaKolonaTekRedicaNasoka("kolic", "sifra_art", True)
            End If
            VidiOdisNaLin()
        End If
    End Sub

    ''' <summary>
    ''' Converts packages back to quantity as packages times factor, e.g. 3 × 12 = 36. It exits
    ''' without change when there is no article or the factor is not positive. A zero or negative
    ''' count only refreshes the line values.
    ''' </summary>
    Private Function txtPakuv_Izlez() As Boolean
        Dim wPakuv, wKolic As Decimal
        If txtSifraArt.Text.Trim = "" Then
            Return True
        End If
        If Not bTekFaktor > 0 Then
            Return True
        End If
        wPakuv = Konv.TxtVoDec(txtPakuv.Text)
        If wPakuv <= 0 Then  ' mu sozvoluvam sekoj vid na izlezna funk.
            PresmDanEdIVkupno()
            Return True
        End If
        wKolic = wPakuv * bTekFaktor
        ' AndAlso binds tighter than OrElse, so the value is accepted when both package count and
        ' quantity are whole, or when decimal packages are allowed. For example, 1.5 × 12 = 18 is
        ' rejected unless PakuvDec is "D".
        If Not (Truncate(wPakuv) = wPakuv AndAlso Truncate(wKolic) = wKolic OrElse bVoForma.PakuvDec = "D") Then
            txtPakuv.Text = ""
            PresmDanEdIVkupno()
            Return True
        End If
        ' Quantity is written before weight and amounts are recalculated, because those read
        ' txtKolic.
        txtKolic.Text = wKolic.ToString(bKolicFormat)
        PresmTez()
        PrikIznos()
        PresmDanEdIVkupno()

        Return True

    End Function

    ''' <summary>
    ''' Prices one grid row from its text fields and returns, through ByRef, the purchase amount,
    ''' the stock amount with and without tax, tax split into two tariffs, and the row weight. A row
    ''' without an article code sets all of these to zero.
    ''' </summary>
    Private Sub IznosRed(ByRef NabIznos As Decimal, ByRef MagIznos As Decimal, _
                         ByRef MagIznosDan As Decimal, ByVal KojRed As Integer, _
                         ByRef Danok1 As Decimal, ByRef Danok2 As Decimal, _
                         ByRef PDanok1 As Decimal, ByRef PDanok2 As Decimal, _
                         ByVal wProcKasa As Decimal, ByVal wRabatiPovekeIma As Boolean, _
                         ByRef wTezina As Decimal)
        Dim wMagCena As Decimal
        Dim DanMnozitel, MagMnozitel, NabMnozitel As Decimal

        If Konv.ObjVoStr(MojList.Pole("sifra_art", KojRed)).Trim = "" Then
            NabIznos = 0
            MagIznos = 0
            MagIznosDan = 0
            Danok1 = 0
            Danok2 = 0
            PDanok1 = 0
            PDanok2 = 0
            wTezina = 0
            Exit Sub
        End If

        Dim TekOtstapka As String

        TekOtstapka = MojList.Pole("rabat", KojRed)
        Dim wRabat As Decimal, wKolic As Decimal
        If TekOtstapka.Trim = "" Then
            wRabat = 0
        Else
            wRabat = Convert.ToDecimal(TekOtstapka)
        End If

        ' With several discounts and an undistributed quantity discount, the two percentages are
        ' combined multiplicatively. For example, 10% and 5% give (1 - 0.9 × 0.95) × 100 = 14.5%.
        If wRabatiPovekeIma Then
            If Not KolicRabatRasprDali() Then
                wKolic = Konv.TxtVoDec(MojList.Pole("ucesosn", KojRed))
                wRabat = (1 - (1 - (wRabat / 100)) * (1 - (wKolic / 100))) * 100
            End If
        End If


        TekOtstapka = MojList.Pole("procosn", KojRed)

        Dim TekProcent, TekProcentZemi As Decimal

        If TekOtstapka.Trim = "" Then
            TekProcent = 0
        Else
            TekProcent = Convert.ToDecimal(TekOtstapka)
        End If
        TekProcentZemi = TekProcent
        ' If VAT is not marked paid, tax is computed at 0%. If prices include tax, DanMnozitel
        ' divides them down to the tax base. Otherwise NabMnozitel grosses the purchase amount up.
        If bVoForma.chkPlatenDDV.CheckState = CheckState.Unchecked Then
            NabMnozitel = 1
            DanMnozitel = 1
            TekProcentZemi = 0
        ElseIf bVoForma.chkSoDanok.CheckState = CheckState.Checked Then
            NabMnozitel = 1
            DanMnozitel = 1 + (TekProcent / 100)
        Else
            NabMnozitel = 1 + (TekProcent / 100)
            DanMnozitel = 1
        End If
        ' wMagCena divides a tax-inclusive stock price down to net, while MagMnozitel grosses a
        ' net stock price up. Exactly one of the two is 1.
        If bVoForma.chkMagSoDanok.CheckState = CheckState.Checked Then
            wMagCena = 1 + (TekProcent / 100)
            MagMnozitel = 1
        Else
            wMagCena = 1
            MagMnozitel = 1 + (TekProcent / 100)
        End If

        TekOtstapka = MojList.Pole("kolic", KojRed)
        Dim TekKolic As Decimal
        If TekOtstapka.Trim = "" Then
            TekKolic = 0
        Else
            TekKolic = Convert.ToDecimal(TekOtstapka)
        End If

        TekOtstapka = MojList.Pole("cena", KojRed)

        Dim TekCena As Decimal
        If TekOtstapka.Trim = "" Then
            TekCena = 0
        Else
            TekCena = Convert.ToDecimal(TekOtstapka)
        End If

        TekOtstapka = MojList.Pole("pcena", KojRed)

        Dim TekPCena As Decimal
        If TekOtstapka.Trim = "" Then
            TekPCena = 0
        Else
            TekPCena = Convert.ToDecimal(TekOtstapka)
        End If


        wTezina = Konv.ObjVoDec(MojList.Pole("tezina", KojRed)) * TekKolic



        ' Rates above bGranDanok go to tariff 1 and the rest to tariff 2. For example, 2 × 118
        ' with tax included at 18% and no discounts gives 236 / 1.18 × 0.18 = 36 in the matching
        ' tariff.
        If TekProcent > bGranDanok Then
            Danok2 = 0
            PDanok2 = 0
            Danok1 = TekKolic * TekCena * (1 - (wRabat / 100)) _
                        * (1 - (wProcKasa / 100)) / DanMnozitel * TekProcentZemi / 100
            PDanok1 = TekKolic * TekPCena / wMagCena * TekProcent / 100
        Else
            Danok1 = 0
            PDanok1 = 0
            Danok2 = TekKolic * TekCena * (1 - (wRabat / 100)) _
                        * (1 - (wProcKasa / 100)) / DanMnozitel * TekProcentZemi / 100
            PDanok2 = TekKolic * TekPCena / wMagCena * TekProcent / 100
        End If
        ' Continuing the example, NabMnozitel is 1, so NabIznos is 236. With net prices of 100 it
        ' would be 2 × 100 × 1.18 = 236.
        NabIznos = Round(TekKolic * TekCena * NabMnozitel * (1 - (wRabat / 100)) * (1 - (wProcKasa / 100)), bZaokrStavkaDok)
        MagIznos = Round(TekKolic * TekPCena / wMagCena, bZaokrStavkaDok)
        MagIznosDan = Round(TekKolic * TekPCena * MagMnozitel, bZaokrStavkaDok)

    End Sub

    ''' <summary>
    ''' Adds up IznosRed results over rows 1 to BrojNaRedici into the purchase, stock, tax and
    ''' weight labels. Whether several discounts apply is checked once before the loop and passed to
    ''' every row.
    ''' </summary>
    Private Sub PrikSumi()
        Dim j As Integer

        Dim NabIznos, MagIznos, MagIznosDan, Danok1, Danok2, PDanok1, PDanok2, NabVr, MagVrDDV, MagVr, KasaProc, wTezina As Decimal

        NabVr = 0
        MagVr = 0
        MagVrDDV = 0

        Danok1 = 0
        Danok2 = 0

        Dim DanokVkupno1 As Decimal
        Dim DanokVkupno2 As Decimal
        Dim PDanokiVkupno1 As Decimal
        Dim PDanokiVkupno2 As Decimal
        Dim Tezina As Decimal

        DanokVkupno1 = 0
        DanokVkupno2 = 0
        PDanokiVkupno1 = 0
        PDanokiVkupno2 = 0
        Tezina = 0
        KasaProc = bVoForma.MojDokr.Kasa

        Dim wMetodRapati As Boolean

        wMetodRapati = RabatiPovekeIma()

        For j = 1 To MojList.BrojNaRedici
            IznosRed(NabIznos, MagIznos, MagIznosDan, j, Danok1, Danok2, PDanok1, PDanok2, KasaProc, wMetodRapati, wTezina)
            NabVr += NabIznos
            MagVr += MagIznos
            MagVrDDV += MagIznosDan
            DanokVkupno1 += Danok1
            DanokVkupno2 += Danok2
            PDanokiVkupno1 += PDanok1
            PDanokiVkupno2 += PDanok2
            Tezina += wTezina
        Next

        Dim OpomBrDec As Decimal
        Dim IznosDepozAmb As Decimal
        OpomBrDec = 0
        IznosDepozAmb = 0
        ' The deposit packaging base is taken from the grid's article codes and quantities. That
        ' base times the fixed factor 1.18, rounded to 2 decimals, is added to the gross purchase
        ' value, while the base itself is added to the net value.
        If bVoForma.DepozAmbDali = "D" Then
            OpomBrDec = UnvDepozAmb.PresmDepozAmbOdGrid(MojList, "sifra_art", "kolic")
            IznosDepozAmb = Math.Round(CDec(CDbl(OpomBrDec) * 1.18), 2)
            OpomBrDec = Math.Round(OpomBrDec, 2)
        End If

        ' Only the net stock value gets the internal document rounding here. The tax-included
        ' stock value keeps the sum of the per-row rounded amounts.
        MagVr = Round(MagVr, bZaokrSumaDokInterna)

        DanokVkupno1 = Round(DanokVkupno1, 2)
        DanokVkupno2 = Round(DanokVkupno2, 2)
        PDanokiVkupno1 = Round(PDanokiVkupno1, 2)
        PDanokiVkupno2 = Round(PDanokiVkupno2, 2)

        lblNabVr.Text = Round(NabVr + IznosDepozAmb, bVoForma.MojDokr.ZaokrSumaDok).ToString(bSumaFormat)
        If bVoForma.chkMagSoDanok.CheckState = CheckState.Checked Then
            lblMagVr.Text = MagVrDDV.ToString(bSumaFormat)
        Else
            lblMagVr.Text = MagVr.ToString(bSumaFormat)
        End If
        ' The combined tax label is filled only when no order-stock group is set, while the two
        ' tariff labels are always filled.
        If bVoForma.wZalihaGrNarVoDokr = "" Then
            lblIznosDanok.Text = (DanokVkupno1 + DanokVkupno2).ToString(bSumaFormat)
        End If
        lblIznosTar1.Text = DanokVkupno1.ToString(bSumaFormat)
        lblIznosTar2.Text = DanokVkupno2.ToString(bSumaFormat)
        ' Net purchase value is gross minus both tariffs plus the rounded deposit base, computed
        ' from the unrounded gross sum.
        lblNabVrNeto.Text = (NabVr - DanokVkupno1 - DanokVkupno2 + OpomBrDec).ToString(bSumaFormat)

        If bVoForma.PrikTezStavka = "D" Then
            lblDanEd.Text = BazaArtikl.PresmTezinaZaPrikaz(Tezina).ToString("0.00")
        End If

    End Sub

#End Region

#Region "Postavuvanje param"

    ''' <summary>
    ''' Applies field formats and copies rounding digits, the tax-rate boundary and the number
    ''' formats into the fields used by PresmTez, IznosRed and PrikSumi.
    ''' </summary>
    Private Sub PostaviNumParam()

        txtCena.PostaviFormat(2, 5, 999999999, bCenaFormat)
        txtCenaKgr.PostaviFormat(2, 5, 999999999, bCenaFormat)
        txtPCena.PostaviFormat(2, 5, 999999999, bPCenaFormat)
        txtKolic.PostaviFormat(0, TekParam.KDec, 99999999, bKolicFormat)
        txtPakuv.PostaviFormat(0, 1, 99999999, bPakuvFormat)
        txtAltKolic.PostaviFormat(0, 3, 9999999, Nothing)
        bSumaFormat = NumTextBox.NajdiFormat(2, 2)
        bZaokrPCena = TekParam.ZaokrPcena
        bTezFormat = NumTextBox.NajdiFormat(3, 3)
        bGranDanok = bVoForma.MojDokr.GranDanok
        bZaokrSumaDokInterna = bVoForma.MojDokr.ZaokrSumaDokInterna
        bZaokrStavkaDok = bVoForma.MojDokr.ZaokrStavkaDok

    End Sub

#End Region

#Region "Label"

#End Region

#Region "Globalni variabli"


#End Region

#Region "Vlez vo site, sredni kontroli"

#End Region

End Class
