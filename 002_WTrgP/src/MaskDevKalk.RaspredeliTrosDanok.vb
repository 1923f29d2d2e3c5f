' Spreads the costs, customs, prelevman and taxes of a foreign-currency invoice over its item
' lines, and writes per-unit shares and purchase prices back into the DevStavki array. The main
' routine checks the totals and may rescale them to an amount the user typed in. It then fills the
' line fields in a fixed order: pre-customs cost, customs, forwarding and bank commission,
' remaining costs, prelevman, shrinkage, purchase and selling price, and paid tax. Each step reads
' fields set by the steps before it, so the passes cannot be reordered. Every pass recomputes the
' unit price from currency price, line discount, the cash discount in txtKasa and MojDevKalk.Kurs,
' the same formula OdrediSumaDeviznaVoDenari uses.
Imports System.Math
Imports WTrgP.Konstanti
Imports WTrgP.MaskDevCitac
Imports WTrgP.GlobalEntities
Imports WTrgP.Konv
Imports WTrgP.Msg
Imports WTrgP.Klasatehnika
Imports WTrgP.PodgotviTekstBaza
Partial Public Class MaskDevKalk
    Inherits MaskOpstSoTab
    ''' <summary>
    ''' Returns False when a check fails or the user declines to continue, and True once every line
    ''' is filled. MatDevStav is an array, so the element updates reach the caller even though it is
    ''' passed ByVal. wKONTR_CarEgzaktno receives the customs computed from line rates, before any
    ''' adjustment to the declared total.
    ''' </summary>
    Private Function RaspredeliTrosDanok(ByVal wOdProbno As Boolean, ByVal wVkupenIznosPoMatstavki As Decimal, ByVal wVkPrelevman As Decimal,
                            ByVal wSumTros As Decimal, ByVal wSumDanok1 As Decimal,
                            ByVal wSumDanok2 As Decimal, ByVal MatDevStav() As DevStavki,
                            ByVal wSumPoMatFak As Decimal, ByVal wSumCarina As Decimal, ByVal wOpcSumPrelevman As Decimal,
                            ByVal wTrosPredCar As Decimal, ByVal wOpcSpedicija As Decimal,
                            ByVal wOpcBProvizija As Decimal, ByVal wOpcDrugiTros As Decimal,
                            ByVal wDevIzn As Decimal, ByVal wDevIznPoMatStav As Decimal,
                            ByVal wProbajRasprPoKolicina As String, ByVal DaliZemiServiranaSuma As Boolean,
                            ByRef wKONTR_CarEgzaktno As Decimal, ByVal wSamoKontrolno As Boolean) As Boolean
        Dim i As Integer
        Dim m As BazaArtikl
        Dim wMatBr As Integer
        Dim w As Greski
        Dim wKolic As Decimal
        Dim wKMin, wPom As Decimal
        Dim wDaliImaCar, wImaCarEgzak As Boolean
        Dim wCarEgz As Decimal
        Dim wKMinKas, wKMinCenaVD, wKMinCenaBD, wKMinKolic As Decimal
        Dim wOstSuma As Decimal
        Dim RazlikaCar, wKMinCar As Decimal
        Dim wDaliIzbrArtiklNemaUslovi As Boolean = False
        Dim wSumNa_Prevoz As Decimal
        Dim wKMinPrevoz, wKMinKalo, wEdKalo, wKMinProdCena, wKMinNabCena As Decimal
        Dim wPrevozPoteznasok As String
        Dim wDodDanok, wDKMinSoDanok As Decimal

        ' The prelevman check runs only when an optional total was entered; amounts within 0.01 of
        ' zero count as not entered.
        If Math.Abs(wOpcSumPrelevman) > 0.01 Then
            If Abs(wVkPrelevman - wOpcSumPrelevman) > GranicaPrelevman Then
                Por("zbirprev")
                Return False
            End If
        End If

        ' When the served amount is used, the currency mismatch is not checked. Otherwise a gap of
        ' more than 1 asks the user, with Yes as the default answer.
        If Not DaliZemiServiranaSuma Then
            If wDevIzn > 0 AndAlso Abs(wDevIzn - wDevIznPoMatStav) > 1 Then
                If Not Norrelor("izn-devfra", "Da se prodolzi", DaNe.Da) Then
                    Return False
                End If
            End If
        End If

        ' With no invoice total, or when the served amount drives the calculation, the line total
        ' becomes the invoice total, so the extra cost below is zero.
        If wSumPoMatFak = 0 OrElse DaliZemiServiranaSuma Then wSumPoMatFak = wVkupenIznosPoMatstavki

        ' Invoice-level extra cost is the invoice total minus the line total, rounded to whole
        ' units. For example, 10250.6 against 10000 gives 251.
        wDodDanok = Round(wSumPoMatFak - wVkupenIznosPoMatstavki) 'DIN - DODADENI TROSOCI NA NIVO NA FAKTURA
        MojDevKalk.TrosVoMatFak = wDodDanok

        ' Every cost and tax is scaled by the line total divided by the served amount in denars.
        ' For example, a line total of 1000 against 10 × 50 = 500 gives a factor of 2, so every
        ' cost doubles.
        If DaliZemiServiranaSuma AndAlso TxtVoDec(txtMojaSuma.Text) <> 0 Then
            If wSumPoMatFak <> 0 Then
                wPom = wSumPoMatFak / Round(TxtVoDec(txtMojaSuma.Text) * TxtVoDec(txtKurs.Text), 2)
                wVkPrelevman = Round(wVkPrelevman * wPom, 2)
                wSumTros = Round(wSumTros * wPom, 2)
                wSumDanok1 = Round(wSumDanok1 * wPom, 2)
                wSumDanok2 = Round(wSumDanok2 * wPom, 2)
                wSumCarina = Round(wSumCarina * wPom, 2)
                wOpcSumPrelevman = Round(wOpcSumPrelevman * wPom, 2)
                wTrosPredCar = Round(wTrosPredCar * wPom, 2)
                wOpcSpedicija = Round(wOpcSpedicija * wPom, 2)
                wOpcBProvizija = Round(wOpcBProvizija * wPom, 2)
                wOpcDrugiTros = Round(wOpcDrugiTros * wPom, 2)
            End If
            ' From here the served amount in denars stands as the invoice total, and there is no
            ' separate invoice-level cost.
            wSumPoMatFak = Round(TxtVoDec(txtMojaSuma.Text) * TxtVoDec(txtKurs.Text), 2)
            wDodDanok = 0
            MojDevKalk.TrosVoMatFak = 0
        End If

        ' Lines with customs rates but no declared customs are rejected, unless the run is only a
        ' control calculation.
        wDaliImaCar = DaliImaCarStapki(MatDevStav)
        If Not wSamoKontrolno Then
            If wDaliImaCar And wSumCarina = 0 Then
                Por("nedokcar")
                Return (False)
            End If
        End If

        m = New BazaArtikl

        wPrevozPoteznasok = MojDevKalk.PrevozPoTez

        If wProbajRasprPoKolicina = "D" Then
            If wPrevozPoteznasok <> "D" Then
                wPrevozPoteznasok = "K"
            End If
        End If
        wSumNa_Prevoz = 0
        wKolic = 0
        ' Collects the weight basis per line in StTezina and the total in wSumNa_Prevoz. Any
        ' article that cannot be loaded or lacks the needed value sets the mode to "N" and ends
        ' the loop, which falls back to value-based spreading.
        If wPrevozPoteznasok = "D" Then
            For wMatBr = 0 To UBound(MatDevStav)
                If m.Podigni(MatDevStav(wMatBr).StSifra_Art, PodigniOpcii.Postoecki, w) Then
                    If DKRaspTrosNeto = "D" Then
                        If m.Tezina <= 0 Then
                            Por("artnetez", MatDevStav(wMatBr).StSifra_Art)
                            wPrevozPoteznasok = "N"
                            Exit For
                        End If
                        wSumNa_Prevoz = wSumNa_Prevoz + MatDevStav(wMatBr).StKolic * ObjVoDec(m.Tezina)
                        MatDevStav(wMatBr).StTezina = ObjVoDec(m.Tezina)
                    ElseIf DKRaspTrosNeto = "P" Then
                        If m.Imabroevi <= 0 Then
                            Por("artnetransp", MatDevStav(wMatBr).StSifra_Art)
                            wPrevozPoteznasok = "N"
                            Exit For
                        End If
                        wSumNa_Prevoz = wSumNa_Prevoz + (MatDevStav(wMatBr).StKolic) / m.Imabroevi
                        MatDevStav(wMatBr).StTezina = (MatDevStav(wMatBr).StKolic) / m.Imabroevi
                    Else
                        If m.BrutoTezina <= 0 Then
                            Por("artbrtez", MatDevStav(wMatBr).StSifra_Art)
                            wPrevozPoteznasok = "N"
                            Exit For
                        End If
                        wSumNa_Prevoz = wSumNa_Prevoz + MatDevStav(wMatBr).StKolic * m.BrutoTezina
                        MatDevStav(wMatBr).StTezina = m.BrutoTezina
                    End If
                Else
                    Por("grtez")
                    wPrevozPoteznasok = "N"
                    Exit For
                End If
            Next
        End If
        If wProbajRasprPoKolicina = "D" Then
            For wMatBr = 0 To UBound(MatDevStav)
                wKolic = wKolic + MatDevStav(wMatBr).StKolic
            Next
        End If
        ' wKMinKas is the cash discount percent applied to every unit price below.
        wKMinKas = TxtVoDec(txtKasa.Text)
        If wProbajRasprPoKolicina = "D" Then
            wKMin = 0
        Else
            ' The value-based ratio of pre-customs cost to line total. A line total of zero makes
            ' the Decimal division throw.
            wKMin = wTrosPredCar / wVkupenIznosPoMatstavki
        End If
        For i = 0 To UBound(MatDevStav)
            wKMinKolic = MatDevStav(i).StKolic
            ' The unit price in currency after line discount and cash discount. For example, 20
            ' with 10% and 2% gives 20 × 0.9 × 0.98 = 17.64.
            wKMinCenaVD = MatDevStav(i).StDevCena * (1 - MatDevStav(i).StUces / 100) * (1 - wKMinKas / 100)
            wKMinCenaBD = wKMinCenaVD * MojDevKalk.Kurs

            If wProbajRasprPoKolicina = "D" Then
                ' By quantity, every unit carries the same share. A quantity total of zero makes
                ' this division throw.
                MatDevStav(i).StTrosPredCar = wTrosPredCar / wKolic
            Else
                If wPrevozPoteznasok = "D" Then
                    If MatDevStav(i).StKolic <> 0 Then
                        If DKRaspTrosNeto = "P" Then
                            ' The line's weight share of the total, times the pre-customs cost,
                            ' divided by quantity, gives a per-unit amount. For example, a weight
                            ' of 30 out of 100 with a cost of 200 and a quantity of 6 gives 10 per
                            ' unit.
                            MatDevStav(i).StTrosPredCar = (((MatDevStav(i).StTezina) / wSumNa_Prevoz) * wTrosPredCar) / MatDevStav(i).StKolic
                        Else
                            MatDevStav(i).StTrosPredCar = (((MatDevStav(i).StTezina * MatDevStav(i).StKolic) / wSumNa_Prevoz) * wTrosPredCar) / MatDevStav(i).StKolic
                        End If
                    Else : MatDevStav(i).StTrosPredCar = 0
                    End If
                Else
                    ' Value-based: a cost of 100 on a line total of 1000 with a unit price of 20
                    ' gives 2 per unit.
                    MatDevStav(i).StTrosPredCar = wKMinCenaBD * wKMin
                End If
            End If
        Next
        wImaCarEgzak = False
        RazlikaCar = 0
        wCarEgz = 0
        For i = 0 To UBound(MatDevStav)
            wKMinKolic = MatDevStav(i).StKolic
            wKMinCenaVD = MatDevStav(i).StDevCena * (1 - MatDevStav(i).StUces / 100) * (1 - wKMinKas / 100)
            ' Customs is charged on the denar price plus the pre-customs cost.
            wKMinCenaBD = wKMinCenaVD * MojDevKalk.Kurs + MatDevStav(i).StTrosPredCar
            wKMinCar = wKMinCenaBD * MatDevStav(i).StCarProc / 100
            MatDevStav(i).StCarina = wKMinCar
            RazlikaCar = RazlikaCar + wKMinCar * wKMinKolic
            ' Customs counts as coming from exact rates when at least one line has a rate, a price
            ' and a quantity.
            If MatDevStav(i).StCarProc <> 0 AndAlso wKMinCenaBD <> 0 AndAlso wKMinKolic <> 0 Then
                wCarEgz = wCarEgz + wKMinCenaBD * wKMinKolic
                wImaCarEgzak = True
            End If
        Next

        wKONTR_CarEgzaktno = RazlikaCar
        ' wKMin is reused as the gap between the declared customs and the customs computed from
        ' rates.
        wKMin = wSumCarina - RazlikaCar  'OVDE Zname kolkava razlika da se rasporedi

        ' With no exact rate, quantity mode and no pre-customs cost, the gap is added evenly per
        ' unit. wKolic is nonzero here only because quantity mode summed it.
        If Not wImaCarEgzak AndAlso wKMin <> 0 AndAlso wProbajRasprPoKolicina = "D" AndAlso wTrosPredCar = 0 Then
            'nema egzaktna stapka - razlikata se rasporeduva po kolicina
            For i = 0 To UBound(MatDevStav)
                wPom = wKMin / wKolic
                MatDevStav(i).StCarina = MatDevStav(i).StCarina + wPom
                RazlikaCar = RazlikaCar + wPom * MatDevStav(i).StKolic
            Next
        ElseIf wKMin <> 0 Then
            If wImaCarEgzak Then                  'ako vo primena e egzaktnata stapka
                ' The coefficient is computed once, before the loop changes RazlikaCar. Each
                ' line's customs grows in proportion to itself, so the total reaches the declared
                ' amount. For example, computed 80 against declared 100 gives 0.25, and a line at
                ' 8 becomes 10.
                wKMinCar = wKMin / RazlikaCar       ' KOEFICIENT ZA RAZLIKATA DO POLN IZNOS
            Else
                ' Without exact rates, the gap is spread by value plus pre-customs cost, and only
                ' lines with a nonzero rate take a share.
                wKMinCar = wKMin / (wVkupenIznosPoMatstavki + wTrosPredCar)
            End If
            For i = 0 To UBound(MatDevStav)
                wKMinCenaVD = MatDevStav(i).StDevCena * (1 - MatDevStav(i).StUces / 100) * (1 - wKMinKas / 100)
                wKMinCenaBD = wKMinCenaVD * MojDevKalk.Kurs
                If wImaCarEgzak Then
                    wPom = MatDevStav(i).StCarina * wKMinCar
                    MatDevStav(i).StCarina = MatDevStav(i).StCarina + wPom
                    RazlikaCar = RazlikaCar + wPom * MatDevStav(i).StKolic
                ElseIf (MatDevStav(i).StCarProc <> 0) Then
                    wPom = (wKMinCenaBD + MatDevStav(i).StTrosPredCar) * wKMinCar
                    MatDevStav(i).StCarina = MatDevStav(i).StCarina + wPom
                    RazlikaCar = RazlikaCar + wPom * MatDevStav(i).StKolic
                End If
            Next
        End If
        ' Forwarding is spread in proportion to each unit's price plus pre-customs cost plus
        ' customs. RazlikaCar now holds the final customs total.
        wKMinCar = wOpcSpedicija / (wVkupenIznosPoMatstavki + RazlikaCar + wTrosPredCar)
        For i = 0 To UBound(MatDevStav)
            wKMinCenaVD = MatDevStav(i).StDevCena * (1 - MatDevStav(i).StUces / 100) * (1 - wKMinKas / 100)
            wKMinCenaBD = wKMinCenaVD * MojDevKalk.Kurs
            MatDevStav(i).StEdSpedicija = (wKMinCenaBD + MatDevStav(i).StTrosPredCar + MatDevStav(i).StCarina) * wKMinCar
        Next
        ' Bank commission uses the same base as forwarding.
        wKMinCar = wOpcBProvizija / (wVkupenIznosPoMatstavki + RazlikaCar + wTrosPredCar)
        For i = 0 To UBound(MatDevStav)
            wKMinCenaVD = MatDevStav(i).StDevCena * (1 - MatDevStav(i).StUces / 100) * (1 - wKMinKas / 100)
            wKMinCenaBD = wKMinCenaVD * MojDevKalk.Kurs

            MatDevStav(i).StEdBankProviz = (wKMinCenaBD + MatDevStav(i).StTrosPredCar + MatDevStav(i).StCarina) * wKMinCar
        Next

        ' The remaining costs are the total costs plus invoice-level and unbilled costs, less
        ' every item already spread above. This remainder is spread on the same base.
        wOstSuma = wSumTros + wDodDanok + MojDevKalk.NeFaktTros - wVkPrelevman - RazlikaCar - wTrosPredCar - wOpcSpedicija - wOpcBProvizija
        wKMinCar = wOstSuma / (wVkupenIznosPoMatstavki + RazlikaCar + wTrosPredCar)
        For i = 0 To UBound(MatDevStav)
            wKMinCenaVD = MatDevStav(i).StDevCena * (1 - MatDevStav(i).StUces / 100) * (1 - wKMinKas / 100)
            wKMinCenaBD = wKMinCenaVD * MojDevKalk.Kurs
            MatDevStav(i).StDrugiTros = (wKMinCenaBD + MatDevStav(i).StTrosPredCar + MatDevStav(i).StCarina) * wKMinCar
        Next

        ' Prelevman is given per line, so it is divided by quantity; a zero quantity gives zero
        ' instead of a division.
        For i = 0 To UBound(MatDevStav)
            wKMinKolic = MatDevStav(i).StKolic
            If wKMinKolic = 0 Then
                wKMinCar = 0
            Else
                wKMinCar = MatDevStav(i).StPrelev / wKMinKolic
            End If
            MatDevStav(i).StEdPrelevman = wKMinCar
        Next

        wKMinKalo = 0
        For i = 0 To UBound(MatDevStav)
            wKMinKolic = MatDevStav(i).StKolic
            wKMinCenaVD = MatDevStav(i).StDevCena * (1 - MatDevStav(i).StUces / 100) * (1 - wKMinKas / 100)
            ' Shrinkage is a percent of the full unit cost, including every share assigned above.
            ' The line totals are summed into MojDevKalk.Kalo.
            wKMinCenaBD = wKMinCenaVD * MojDevKalk.Kurs + MatDevStav(i).StTrosPredCar + MatDevStav(i).StCarina + MatDevStav(i).StDrugiTros + MatDevStav(i).StEdPrelevman + MatDevStav(i).StEdSpedicija + MatDevStav(i).StEdBankProviz
            wEdKalo = wKMinCenaBD * (MatDevStav(i).StKaloProc) / 100
            MatDevStav(i).StEdKalo = wEdKalo
            wKMinKalo = wKMinKalo + wEdKalo * wKMinKolic
        Next
        MojDevKalk.Kalo = wKMinKalo
        ' The variable is reused here to hold the purchase-price flag from MojDevKalk.Nabavni.
        wPrevozPoteznasok = MojDevKalk.Nabavni
        wKMinProdCena = 0
        For i = 0 To UBound(MatDevStav)
            wKMinKolic = MatDevStav(i).StKolic
            wKMinCenaVD = MatDevStav(i).StDevCena * (1 - MatDevStav(i).StUces / 100) * (1 - wKMinKas / 100)
            wKMinCenaBD = wKMinCenaVD * MojDevKalk.Kurs
            ' The purchase price is the unit price plus all per-unit costs, rounded to 4 decimals.
            ' wKMinProdCena sums these prices times quantity and serves as a fallback tax base
            ' below.
            wKMinNabCena = Round(wKMinCenaBD + MatDevStav(i).StTrosPredCar + MatDevStav(i).StCarina + MatDevStav(i).StDrugiTros + MatDevStav(i).StEdPrelevman + MatDevStav(i).StEdSpedicija + MatDevStav(i).StEdBankProviz + MatDevStav(i).StEdKalo, 4)
            MatDevStav(i).StTrPredCar = wKMinKolic * (MatDevStav(i).StTrosPredCar)                          'TROS.PRED.CARINA
            ' StTrPredCar and StTrPoCar are line totals split at customs, while StEdTrosok is
            ' their per-unit sum.
            MatDevStav(i).StTrPoCar = wKMinKolic * (MatDevStav(i).StCarina + MatDevStav(i).StDrugiTros + MatDevStav(i).StEdPrelevman + MatDevStav(i).StEdSpedicija + MatDevStav(i).StEdBankProviz + MatDevStav(i).StEdKalo)
            MatDevStav(i).StEdTrosok = MatDevStav(i).StTrosPredCar + MatDevStav(i).StCarina + MatDevStav(i).StDrugiTros + MatDevStav(i).StEdPrelevman + MatDevStav(i).StEdSpedicija + MatDevStav(i).StEdBankProviz + MatDevStav(i).StEdKalo
            MatDevStav(i).StNabCena = wKMinNabCena
            wKMinProdCena = wKMinProdCena + wKMinNabCena * wKMinKolic
            If wPrevozPoteznasok = "D" Then 'ako nabavni/prodajni cenik e na meg.cena
                ' With the tax box checked, the selling price includes the line's tax rate. For
                ' example, 100 at 18% gives 118.
                If chkMagSoDanok.Checked Then 'staviti vo proda cena ili vo nabavna cena
                    MatDevStav(i).StProdCena = Round(wKMinNabCena * (1 + MatDevStav(i).StPOsn / 100), 4)
                Else : MatDevStav(i).StProdCena = wKMinNabCena
                End If
            End If
        Next
        ' The variable is reused as the tax computed from purchase prices and nominal rates,
        ' summed over the lines.
        wKMinPrevoz = 0 'vkupna suma na pdv
        For i = 0 To UBound(MatDevStav) Step 1
            wKMinKolic = MatDevStav(i).StKolic
            MatDevStav(i).StEdPlatDan = MatDevStav(i).StNabCena * MatDevStav(i).StPOsn / 100
            wKMinPrevoz = wKMinPrevoz + wKMinKolic * MatDevStav(i).StEdPlatDan
        Next i
        ' A negative sign on the document turns the computed tax total negative, so it can be
        ' compared with the actual tax amounts.
        If MojDevKalk.Znak < 0 Then
            wKMinPrevoz = wKMinPrevoz * -1
        End If
        ' The actual tax comes from the optional amounts on MojDevKalk in a trial run, and from
        ' the passed sums otherwise. Unbilled taxes are added in both cases.
        If wOdProbno Then
            wDKMinSoDanok = MojDevKalk.Danok1Opc + MojDevKalk.NeFaktDanok1 + MojDevKalk.Danok2Opc + MojDevKalk.NeFaktDanok2
        Else
            wDKMinSoDanok = wSumDanok1 + MojDevKalk.NeFaktDanok1 + wSumDanok2 + MojDevKalk.NeFaktDanok2
        End If
        If wDKMinSoDanok <> 0 Then
            wPom = wDKMinSoDanok - wKMinPrevoz
            ' Per-unit taxes are scaled so their total matches the actual tax. For example,
            ' computed 180 against actual 198 gives 1.1, so 18 becomes 19.8.
            If wKMinPrevoz <> 0 Then
                wKMin = wDKMinSoDanok / wKMinPrevoz
                wDaliIzbrArtiklNemaUslovi = True
            Else
                ' With no computed tax, the actual tax is spread by purchase value instead.
                wKMin = wDKMinSoDanok / wKMinProdCena
                wDaliIzbrArtiklNemaUslovi = False
            End If
            For i = 0 To UBound(MatDevStav)
                If wDaliIzbrArtiklNemaUslovi Then
                    MatDevStav(i).StEdPlatDan = MatDevStav(i).StEdPlatDan * wKMin
                Else : MatDevStav(i).StEdPlatDan = MatDevStav(i).StNabCena * wKMin
                End If
            Next
        Else
            ' Without actual tax, no line carries paid tax.
            For i = 0 To UBound(MatDevStav)
                MatDevStav(i).StEdPlatDan = 0
            Next i
        End If

        ' The effective rate is the paid tax over the purchase price. For example, 19.8 on 100
        ' gives 19.8. A zero purchase price keeps the nominal rate.
        For i = 0 To UBound(MatDevStav)
            If MatDevStav(i).StNabCena = 0 Then
                MatDevStav(i).StPosnPren = MatDevStav(i).StPOsn
            Else
                MatDevStav(i).StPosnPren = MatDevStav(i).StEdPlatDan / MatDevStav(i).StNabCena * 100
            End If
        Next i

        Return True

    End Function
    ''' <summary>
    ''' True as soon as any line has a positive customs rate; an array with no positive rate gives
    ''' False.
    ''' </summary>
    Private Function DaliImaCarStapki(ByVal MatDevStav() As DevStavki) As Boolean
        For i As Integer = 0 To UBound(MatDevStav)
            If MatDevStav(i).StCarProc > 0 Then Return (True)
        Next
        Return (False)
    End Function
    ''' <summary>
    ''' Returns the line total in denars and resets wVkPrelevman to the sum of line prelevman.
    ''' wVkDevIznosPoMatStav is not reset here, so the currency total is added onto the value the
    ''' caller passes. Both totals take the document sign, but prelevman does not.
    ''' </summary>
    Private Function OdrediSumaDeviznaVoDenari(ByVal MatDevStav() As DevStavki, ByRef wVkPrelevman As Decimal, ByRef wVkDevIznosPoMatStav As Decimal) As Decimal
        Dim wSuma As Decimal = 0
        wVkPrelevman = 0
        Dim imat As Integer
        Dim wKolic, wKMinCenaVD, wKMinCenaBD, wKMinKas As Decimal
        wKMinKas = TxtVoDec(txtKasa.Text)
        For imat = 0 To UBound(MatDevStav)
            wKolic = MatDevStav(imat).StKolic
            wKMinCenaVD = MatDevStav(imat).StDevCena * (1 - MatDevStav(imat).StUces / 100) * (1 - wKMinKas / 100)
            wKMinCenaBD = wKMinCenaVD * MojDevKalk.Kurs
            wSuma = wSuma + wKolic * wKMinCenaBD
            wVkPrelevman = wVkPrelevman + MatDevStav(imat).StPrelev
            wVkDevIznosPoMatStav = wVkDevIznosPoMatStav + wKolic * wKMinCenaVD
        Next
        wSuma = wSuma * MojDevKalk.Znak        'ako e fakt ustupnica
        wVkDevIznosPoMatStav = wVkDevIznosPoMatStav * MojDevKalk.Znak
        Return (wSuma)
    End Function
    ''' <summary>
    ''' Forwards to the four-argument overload with zeros and False for the extra arguments.
    ''' </summary>
    Private Function ProveriStavki(ByVal DaliZemiServiranaSuma As Boolean) As Boolean
        Return Me.ProveriStavki(DaliZemiServiranaSuma, 0, 0, False)
    End Function

End Class
