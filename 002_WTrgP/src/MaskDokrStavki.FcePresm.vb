' Handles a per-item panel of three fixed prices plus an invoice price on a document line.
' FceNapolni stores the loaded prices in the bBese* fields as a baseline. The Validated handlers
' turn a typed price into a margin with FcePresmEdenRed, or a typed margin into a price with
' FcePresmEdenRed_Prod. ZapisiFceAkoTreba later compares the panel against that baseline, so
' FceNapolni must run before it. The rest of the class finds rows by item code and fills line
' discounts from special-discount periods and commercial conditions.
Imports System.Data.SqlClient

Partial Public Class MaskDokrStavki

#Region "Fakturna ceni - analiza"
    '**************************************************
    '
    ' Fakturna ceni - analiza
    '
    '**************************************************


    Private Sub FceNapolni(ByVal selCmd As SqlClient.SqlCommand)
        ' od baza ja zema nabavnata cena (analizata)
        If bFceAnaliza = False Then Exit Sub

        ' Takes the output values of a command the caller has already executed; these four fields
        ' are the baseline that ZapisiFceAkoTreba compares against, so they must be filled before
        ' any save is attempted.
        bBeseDogCena = Konv.ObjVoDec(selCmd.Parameters("@dogcena").Value)
        bBeseMalCena = Konv.ObjVoDec(selCmd.Parameters("@malcena").Value)
        bBeseGotCena = Konv.ObjVoDec(selCmd.Parameters("@gotcena").Value)
        bBeseFakturna = Konv.ObjVoDec(selCmd.Parameters("@fakturna").Value)

        ' Shown with two decimals; the boxes are parsed back on save, so a stored value with more
        ' decimals reappears rounded and then differs from its baseline.
        txtFceCena1.Text = (bBeseDogCena).ToString("0.00")
        txtFceCena2.Text = (bBeseMalCena).ToString("0.00")
        txtFceCena3.Text = (bBeseGotCena).ToString("0.00")
        txtFceCenaFak.Text = (bBeseFakturna).ToString("0.00")

    End Sub
    ''' <summary>
    ''' Saves the panel's prices to the item when at least one differs from the loaded baseline,
    ''' then optionally pushes one of them to a price group and logs every changed price.
    ''' </summary>
    Private Sub ZapisiFceAkoTreba()
        ' vo magacin na prenos
        ' zapisuva dokolku ima nekoja izmena na fiskni ceni na artikli koi ne se od prenos napred

        If bFceAnaliza = False Then Exit Sub

        Dim selCmd As SqlClient.SqlCommand
        Dim mSqlProc As String
        Dim wCena1 As Decimal = Konv.TxtVoDec(txtFceCena1.Text)
        Dim wCena2 As Decimal = Konv.TxtVoDec(txtFceCena2.Text)
        Dim wCena3 As Decimal = Konv.TxtVoDec(txtFceCena3.Text)
        Dim wCenaFak As Decimal = Konv.TxtVoDec(txtFceCenaFak.Text)
        Dim wSifArt As String = txtSifraArt.Text.Trim

        ' Without an item code there is nothing to attach the prices to.
        If wSifArt = "" Then Exit Sub

        ' All four equal to their loaded values means no edit, so no database call is made.
        If wCena1 = bBeseDogCena AndAlso _
            wCena2 = bBeseMalCena AndAlso _
            wCena3 = bBeseGotCena AndAlso _
            wCenaFak = bBeseFakturna Then Exit Sub
        ' wImaVredFak becomes False only when the invoice price is kept in the catalog ("D") and
        ' is positive; with all three fixed prices at zero the save goes on only in that case,
        ' e.g. 0/0/0 and invoice 12.50 saves, 0/0/0 and invoice 0 exits.
        Dim wImaVredFak As Boolean = True
        If TekParam.FakturnaSifrovnik = "D" AndAlso wCenaFak > 0 Then wImaVredFak = False
        If wCena1 = 0 AndAlso wCena2 = 0 AndAlso wCena3 = 0 Then
            If wImaVredFak Then
                Exit Sub
            End If
        End If

        ' adapciia: ako ja vnese samo dogovorna (ili uquste nema nishto), za ostanatite da vo baza prati ili nema yasno poteklo ili ima istiq vrednost
        If wCena1 <> bBeseDogCena AndAlso wCena1 = 0 Then wCena1 = bBeseDogCena
        ' As for the first price on the line above, a price cleared to zero falls back to its
        ' loaded value, e.g. loaded 80.00 and field emptied sends 80.00, so zero never overwrites
        ' a stored price here.
        If wCena2 <> bBeseMalCena AndAlso wCena2 = 0 Then wCena2 = bBeseMalCena
        If wCena3 <> bBeseGotCena AndAlso wCena3 = 0 Then wCena3 = bBeseGotCena
        If wCenaFak <> bBeseFakturna AndAlso wCenaFak = 0 Then wCenaFak = bBeseFakturna

        ' With the confirm setting "D", declining stops before anything is written.
        If TekParam.FceNorrelorZapisi = "D" Then
            If Msg.Norrelor("smeni-cena-sifr", DaNe.Da) = False Then Exit Sub
        End If

        ' Runs on the form's shared connection cn.
        selCmd = New SqlClient.SqlCommand
        mSqlProc = "sp_PostaviCeni"

        With selCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = mSqlProc
            .Connection = cn

            ' argumenti
            .Parameters.Clear()

            ' Rounding to cents makes the sent values, and the later comparisons for group
            ' propagation and logging, work on the same two-decimal numbers that Scale 2 declares.
            wCena1 = Math.Round(wCena1, 2)
            wCena2 = Math.Round(wCena2, 2)
            wCena3 = Math.Round(wCena3, 2)
            wCenaFak = Math.Round(wCenaFak, 2)

            .Parameters.Add(New SqlClient.SqlParameter("@sifra_art", wSifArt))
            .Parameters.Add(New SqlClient.SqlParameter("@dogcena", wCena1))
            .Parameters("@dogcena").Scale = CType(2, Byte)
            .Parameters.Add(New SqlClient.SqlParameter("@malcena", wCena2))
            .Parameters("@malcena").Scale = CType(2, Byte)
            .Parameters.Add(New SqlClient.SqlParameter("@gotcena", wCena3))
            .Parameters("@gotcena").Scale = CType(2, Byte)
            .Parameters.Add(New SqlClient.SqlParameter("@fakturna", wCenaFak))
            .Parameters("@fakturna").Scale = CType(2, Byte)

            ' The procedure's return value is read back; any nonzero result stops the method, so
            ' neither the group price nor the difference log is touched.
            .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
            ' izvrsi

            .ExecuteNonQuery()
            If Convert.ToInt32(.Parameters("@Greska").Value) <> 0 Then
                Exit Sub
            End If
        End With

        ' Group propagation needs a price selector above zero and a document with a positive sign.
        If TekParam.VrziNekojaCGrupaKojaCena > 0 Then
            If bVoForma.MojDokr.Znak > 0 Then
                Dim wPromExt As Boolean = True
                Dim wSoDan As String
                Dim wCenaProm As Decimal

                ' ako vo opcii ima navedeno (poveke od 0 tuka) deka treba da se poddrzi promena i na odredena prodazna cena,
                ' va so novata oformena nabavna cena (prema nekoja od fiks cenite)
                If TekParam.VrziNekojaCGrupaKojaCena = 1 AndAlso wCena1 <> bBeseDogCena Then
                    wCenaProm = wCena1
                    wSoDan = TekParam.Cena1SoDanok
                ElseIf TekParam.VrziNekojaCGrupaKojaCena = 2 AndAlso wCena2 <> bBeseMalCena Then
                    wCenaProm = wCena2
                    wSoDan = TekParam.Cena2SoDanok
                ElseIf TekParam.VrziNekojaCGrupaKojaCena = 3 AndAlso wCena3 <> bBeseGotCena Then
                    wCenaProm = wCena3
                    wSoDan = TekParam.Cena3SoDanok
                Else
                    wPromExt = False
                End If
                If wPromExt Then
                    ' The new group price takes effect from today's date, together with the
                    ' matching with-VAT flag.
                    UnvMater.SmeniCenaVoSoaGrOrg(TekParam.VrziNekojaCGrupa, wSifArt, wCenaProm, wSoDan, Date.Today)
                End If
            End If
        End If


        ' da ako treba, se zapishuva vo Zapis Razliki fiks Ceni
        If TekParam.PratiPromFixCeni = "D" Then
            If wCena1 <> bBeseDogCena Then
                BazaArtikl.ZapisiRazlFix("1", wSifArt, bBeseDogCena, wCena1)
            End If
            If wCena2 <> bBeseMalCena Then
                BazaArtikl.ZapisiRazlFix("2", wSifArt, bBeseMalCena, wCena2)
            End If
            If wCena3 <> bBeseGotCena Then
                BazaArtikl.ZapisiRazlFix("3", wSifArt, bBeseGotCena, wCena3)
            End If
            If wCenaFak <> bBeseFakturna Then
                BazaArtikl.ZapisiRazlFix("F", wSifArt, bBeseFakturna, wCenaFak)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Derives the net purchase price of the line, shows it, and recomputes the margin of every
    ''' configured fixed price from it.
    ''' </summary>
    Private Sub FcePresm()
        Dim wCenaNab As Decimal
        Dim wPosn As Decimal

        ' presmetka Facena vrednost po rabat (i podtoa vo nabavni ceni)

        If bFceAnaliza = False Then Exit Sub

        ' Nothing is computed while the panel is hidden, even with the analysis switched on.
        If bFcePrikazan = False Then Exit Sub

        ' presmetuvanje samo vo prodazba
        If bVoForma.MojDokr.Sifra_Za <> "2" Then Exit Sub

        ' Example: price 100, line discount 10, cash discount 2 gives 100 × 0.90 × 0.98 = 88.20;
        ' setting "N" keeps the raw price.
        wCenaNab = Konv.TxtVoDec(txtCena.Text)
        ' korekcija so (cena vo val - rabat) i kasa eskont
        If TekParam.OdzemiRabatPaDodajMarzaFixc <> "N" Then wCenaNab = wCenaNab * ((1 - Konv.TxtVoDec(txtRabat.Text) / 100) * (1 - bVoForma.MojDokr.Kasa / 100))

        ' VAT rate in percent, also used to align VAT in the per-row margin calculation.
        wPosn = Konv.TxtVoDec(lblProcOsn.Text)
        ' pravi se razlika od DDV sodanok i bezdanok
        If bFceSoDan = "D" AndAlso _
            bVoForma.chkSoDanok.CheckState = CheckState.Unchecked Then
            ' pri sodanok vo faktura izlez, trba so poraniot da se dodade DDV za da vide cisto kolku vistinski pari ima da zeme
            wCenaNab = wCenaNab * (1 + (wPosn / 100))
        ElseIf bFceSoDan = "N" AndAlso _
            bVoForma.chkSoDanok.CheckState = CheckState.Checked Then
            ' ako e bez danok vo faktura izlez, priemot ke bilo vo bezdanok - za da vidi spored sodanok cenite treba da dodade DDV
            wCenaNab = wCenaNab / (1 + (wPosn / 100))
        End If

        ' Example: 88.20 with the first VAT case at 18% becomes 104.076, shown as 104.08; the
        ' unrounded value goes to the margins here, while the Validated handlers read this rounded
        ' label, so their margins can differ in the last digit.
        lblFceCenaNabVredn.Text = Math.Round(wCenaNab, 2).ToString("0.00")

        ' CeniFixKolku limits how many of the three fixed prices are recalculated; the invoice
        ' price follows its own setting and uses the first price's VAT flag.
        If TekParam.CeniFixKolku > 0 Then
            FcePresmEdenRed(TekParam.Cena1SoDanok, txtFceCena1, txtFceMarza1, bFceSoDan, wCenaNab, wPosn)
        End If
        If TekParam.CeniFixKolku > 1 Then
            FcePresmEdenRed(TekParam.Cena2SoDanok, txtFceCena2, txtFceMarza2, bFceSoDan, wCenaNab, wPosn)
        End If
        If TekParam.CeniFixKolku > 2 Then
            FcePresmEdenRed(TekParam.Cena3SoDanok, txtFceCena3, txtFceMarza3, bFceSoDan, wCenaNab, wPosn)
        End If
        If TekParam.FakturnaSifrovnik = "D" Then
            FcePresmEdenRed(TekParam.Cena1SoDanok, txtFceCenaFak, txtFceMarzaFak, bFceSoDan, wCenaNab, wPosn)
        End If
    End Sub
    ''' <summary>
    ''' Computes the margin percent of one fixed price over the net purchase price, after bringing
    ''' both to the same VAT basis.
    ''' </summary>
    Private Sub FcePresmEdenRed(ByVal wDanProdCena As String, ByVal txtProdCenaFix As NumTextBox, ByVal txtProcMarzaFix As NumTextBox, _
                                ByVal wDanNab As String, ByVal wNabCena As Decimal, ByVal wPosn As Decimal)
        ' vo forma zadava nabavni ceni, mu prikazuva marza, moze da menuva i marza, i vo forma da pogodeni koristi.
        ' ovde se zapisuvaat izmeneti ceni vo forma, kalkulativno ja FIRSIRA do prodazna i ja prevrtuva procentualna marza
        Dim wProdCena As Decimal
        Dim wProcMarza As Decimal

        ' A zero purchase price would divide by zero, so the margin is blanked instead.
        If wNabCena = 0 Then
            txtProcMarzaFix.Text = ""
            Exit Sub
        End If

        wProdCena = Konv.TxtVoDec(txtProdCenaFix.Text)

        ' Adapcija DDV-a StoIliStoiNadbiti
        ' adapiraj ja prodazbenata cena na DDV na nabavnata cena
        ' ako ima nesoodvetnost (eden bez a dr.sodanok)
        If wDanProdCena = "D" AndAlso wDanNab = "N" Then
            ' odzemi
            wProdCena = wProdCena / (1 + (wPosn / 100))
        ElseIf wDanProdCena = "N" AndAlso wDanNab = "D" Then
            ' dodadi
            wProdCena = wProdCena * (1 + (wPosn / 100))
        End If

        ' Example: selling price 120 with VAT, purchase without VAT, rate 18: 120 / 1.18 = 101.69;
        ' over 88.20 gives (1.1530 − 1) × 100 = 15.30.
        wProcMarza = Math.Round((wProdCena / wNabCena - 1) * 100, 2)
        txtProcMarzaFix.Text = wProcMarza.ToString("0.00")

    End Sub
    ''' <summary>
    ''' Reverse of FcePresmEdenRed: builds the selling price from the purchase price and the typed
    ''' margin, then may copy it to the line's selling price.
    ''' </summary>
    Private Sub FcePresmEdenRed_Prod(ByVal wDanProdCena As String, ByVal txtProdCenaFix As NumTextBox, ByVal txtProcMarzaFix As NumTextBox, _
                                     ByVal wDanNab As String, ByVal wNabCena As Decimal, ByVal wPosn As Decimal, ByVal wZaokr As Integer, _
                                     ByVal OdKojaCena As Integer)
        ' vo forma zadava nabavni ceni, mu prikazuva marza, moze da menuva i marza, i vo forma da pogodeni koristi.
        ' ovde se zapisuvaat izmeneti ceni vo forma, kalkulativno ja FIRSIRA od nabavna
        Dim wProdCena As Decimal
        Dim wNabProdCena As Decimal
        Dim wProcMarza As Decimal

        ' With no purchase price both fields stay as they are.
        If wNabCena = 0 Then Exit Sub
        wNabProdCena = wNabCena
        wProcMarza = Konv.TxtVoDec(txtProcMarzaFix.Text)
        ' Adapcija DDV-a StoIliStoiNadbiti
        ' adapiraj ja nabavnata cena na DDV na prodajnata cena
        ' ako ima nesoodvetnost (eden bez a dr.sodanok)


        If wDanProdCena = "D" AndAlso wDanNab = "N" Then
            ' The VAT alignment runs the other way than in FcePresmEdenRed: here the purchase
            ' price is moved to the selling price's basis.
            wNabProdCena = wNabProdCena * (1 + (wPosn / 100))
        ElseIf wDanProdCena = "N" AndAlso wDanNab = "D" Then
            wNabProdCena = wNabProdCena / (1 + (wPosn / 100))
        End If
        ' napravena nova kalk. prodcena nova-
        wNabProdCena = Math.Round(wNabProdCena * (1 + (wProcMarza / 100)), wZaokr)

        wProdCena = Konv.TxtVoDec(txtProdCenaFix.Text)
        ' Example: purchase 88.20 without VAT, selling with VAT at 18%, margin 15: 88.20 × 1.18 ×
        ' 1.15 = 119.687, which is 119.69 with wZaokr 2 or 120 with wZaokr 0; the box always shows
        ' two decimals.
        txtProdCenaFix.Text = wNabProdCena.ToString("0.00")

        Dim wNovaCena As Decimal
        wNovaCena = Konv.TxtVoDec(txtProdCenaFix.Text)

        ' ako vo koriseniot prim so promena na cena se promeni i prodajnata (se napravi prenos na prodajna proizk.)
        If TekParam.VrziMagcPriem = "D" AndAlso bVoForma.MojDokr.Znak > 0 Then
            ' The copy happens only when the linked group price is the one edited;
            ' StaviOdFixVoProdCena acts only on 1, 2 or 3, so the 90 passed for the invoice price
            ' never copies anything.
            If VrziFixCNekoja() AndAlso TekParam.VrziNekojaCGrupaKojaCena = OdKojaCena Then
                StaviOdFixVoProdCena(OdKojaCena)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Copies the chosen fixed price into the line's selling price; any other number leaves it
    ''' unchanged.
    ''' </summary>
    Private Sub StaviOdFixVoProdCena(ByVal OdKojaCena As Integer)
        If OdKojaCena = 1 Then
            txtPCena.Text = txtFceCena1.Text
        ElseIf OdKojaCena = 2 Then
            txtPCena.Text = txtFceCena2.Text
        ElseIf OdKojaCena = 3 Then
            txtPCena.Text = txtFceCena3.Text
        End If
    End Sub

    ''' <summary>
    ''' A typed price recomputes its margin from the shown net value; the first price can also be
    ''' copied to the selling price through VrziDogC.
    ''' </summary>
    Private Sub txtFceCena1_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFceCena1.Validated
        FcePresmEdenRed(TekParam.Cena1SoDanok, txtFceCena1, txtFceMarza1, bFceSoDan, Konv.TxtVoDec(lblFceCenaNabVredn.Text), Konv.TxtVoDec(lblProcOsn.Text))
        If VrziDogC() Then txtPCena.Text = txtFceCena1.Text
        If TekParam.VrziMagcPriem = "D" AndAlso TekParam.VrziNekojaCGrupaKojaCena = 1 AndAlso bVoForma.MojDokr.Znak > 0 Then
            If VrziFixCNekoja() Then StaviOdFixVoProdCena(1)
        End If
    End Sub
    ''' <summary>
    ''' A typed margin recomputes the price, rounded to the first price's configured decimals.
    ''' </summary>
    Private Sub txtFceMarza1_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFceMarza1.Validated
        FcePresmEdenRed_Prod(TekParam.Cena1SoDanok, txtFceCena1, txtFceMarza1, bFceSoDan, Konv.TxtVoDec(lblFceCenaNabVredn.Text), Konv.TxtVoDec(lblProcOsn.Text), TekParam.Cena1Zaokr, 1)
    End Sub

    ''' <summary>
    ''' Same as the first price but without the VrziDogC copy.
    ''' </summary>
    Private Sub txtFceCena2_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFceCena2.Validated
        FcePresmEdenRed(TekParam.Cena2SoDanok, txtFceCena2, txtFceMarza2, bFceSoDan, Konv.TxtVoDec(lblFceCenaNabVredn.Text), Konv.TxtVoDec(lblProcOsn.Text))
        If TekParam.VrziMagcPriem = "D" AndAlso TekParam.VrziNekojaCGrupaKojaCena = 2 AndAlso bVoForma.MojDokr.Znak > 0 Then
            If VrziFixCNekoja() Then StaviOdFixVoProdCena(2)
        End If
    End Sub
    ''' <summary>
    ''' Rounded to the second price's decimals.
    ''' </summary>
    Private Sub txtFceMarza2_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFceMarza2.Validated
        FcePresmEdenRed_Prod(TekParam.Cena2SoDanok, txtFceCena2, txtFceMarza2, bFceSoDan, Konv.TxtVoDec(lblFceCenaNabVredn.Text), Konv.TxtVoDec(lblProcOsn.Text), TekParam.Cena2Zaokr, 2)
    End Sub

    ''' <summary>
    ''' Same as the second price, for the third.
    ''' </summary>
    Private Sub txtFceCena3_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFceCena3.Validated
        FcePresmEdenRed(TekParam.Cena3SoDanok, txtFceCena3, txtFceMarza3, bFceSoDan, Konv.TxtVoDec(lblFceCenaNabVredn.Text), Konv.TxtVoDec(lblProcOsn.Text))
        If TekParam.VrziMagcPriem = "D" AndAlso TekParam.VrziNekojaCGrupaKojaCena = 3 AndAlso bVoForma.MojDokr.Znak > 0 Then
            If VrziFixCNekoja() Then StaviOdFixVoProdCena(3)
        End If
    End Sub
    ''' <summary>
    ''' Rounded to the third price's decimals.
    ''' </summary>
    Private Sub txtFceMarza3_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFceMarza3.Validated
        FcePresmEdenRed_Prod(TekParam.Cena3SoDanok, txtFceCena3, txtFceMarza3, bFceSoDan, Konv.TxtVoDec(lblFceCenaNabVredn.Text), Konv.TxtVoDec(lblProcOsn.Text), TekParam.Cena3Zaokr, 3)
    End Sub

    ''' <summary>
    ''' The invoice price reuses the first price's VAT flag and is never copied to the selling
    ''' price.
    ''' </summary>
    Private Sub txtFceCenaFak_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFceCenaFak.Validated
        FcePresmEdenRed(TekParam.Cena1SoDanok, txtFceCenaFak, txtFceMarzaFak, bFceSoDan, Konv.TxtVoDec(lblFceCenaNabVredn.Text), Konv.TxtVoDec(lblProcOsn.Text))
    End Sub
    Private Sub txtFceMarzaFak_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFceMarzaFak.Validated
        ' 90 marks the invoice price, so the selling-price copy cannot fire.
        FcePresmEdenRed_Prod(TekParam.Cena1SoDanok, txtFceCenaFak, txtFceMarzaFak, bFceSoDan, Konv.TxtVoDec(lblFceCenaNabVredn.Text), Konv.TxtVoDec(lblProcOsn.Text), TekParam.Cena1Zaokr, 90)
    End Sub
    ''' <summary>
    ''' Not bound with Handles here; it clears bAktiven, and with no item code it beeps and moves
    ''' focus out of the panel.
    ''' </summary>
    Private Sub Fce_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bAktiven = False

        If txtSifraArt.Text.Trim = "" Then
            Beep()
            VratiSeVoRedovnoPole()
        End If


    End Sub
    ''' <summary>
    ''' Leaving the panel always puts focus back on a regular line field.
    ''' </summary>
    Private Sub pnlFce_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles pnlFce.Validating
        VratiSeVoRedovnoPole()
    End Sub
    ''' <summary>
    ''' Returns to the remembered control bBeseVoTxt, or to the price box if none is remembered.
    ''' </summary>
    Private Sub VratiSeVoRedovnoPole()
        If bBeseVoTxt Is Nothing Then
            bVoForma.ActiveControl = txtCena
        Else
            bVoForma.ActiveControl = bBeseVoTxt
        End If
    End Sub
#End Region

    ''' <summary>
    ''' True with KadeDupla set to the first other row holding the same item code; an empty code or
    ''' no match returns False and leaves KadeDupla unchanged; codes are compared exactly, without
    ''' trimming.
    ''' </summary>
    Private Function ProvIstiArt(ByVal wSifArt As String, ByVal NaKojaRedica As Integer, ByRef KadeDupla As Integer) As Boolean
        Dim mRed As Integer
        Dim TekSifArt As String
        If wSifArt = "" Then Exit Function
        With MojList
            For mRed = 1 To MojList.BrojNaRedici
                TekSifArt = .Pole("sifra_art", mRed)
                If TekSifArt = wSifArt Then
                    If mRed <> NaKojaRedica Then
                        KadeDupla = mRed
                        Return True
                    End If
                End If
            Next
        End With
    End Function
    ''' <summary>
    ''' Asks for a row number, optionally inserts an empty row there, and moves to its item column.
    ''' </summary>
    Private Sub OdiNaStavka(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim MaxBrRed As Integer = MojList.BrojNaRedici
        Dim MinBrRed As Integer = 1
        Dim TekBrRed As Integer

        ' Scans upward to find the last filled row for the prompt's range; if every row is empty
        ' the loop ends with TekBrRed at 0.
        For TekBrRed = MaxBrRed To MinBrRed Step -1
            If MojList.Pole("sifra_art", TekBrRed).Trim <> "" Then
                Exit For
            End If
        Next
        MaxBrRed = TekBrRed

        Dim mRed As Integer
        Dim vmetniPraz As String = "N"
        If Not Izbor.Opcii("prebaraj", "odi-na-stavka", mRed, "(1 - " & MaxBrRed.ToString & ")", "cmd-vmetni-red", vmetniPraz) Then Exit Sub

        ' The check uses the full row count, so a row below the last filled one is still accepted.
        If mRed >= 1 AndAlso mRed <= MojList.BrojNaRedici Then
            If vmetniPraz.ToUpper = "D" Then
                MojList.InsertRedica(mRed)
                MojList.OsveziOdLista()
            End If
            MojList.OdiNaRedicaKolona(mRed, "sifra_art")
        Else
            Msg.Por("nerbr")
        End If
    End Sub
    ''' <summary>
    ''' Inserts an empty row at the current position and puts focus on the item code.
    ''' </summary>
    Private Sub VmetniRed()
        MojList.InsertRedica(MojList.TekovnaRedica)
        MojList.OsveziOdLista()
        bVoForma.ActiveControl = txtSifraArt
    End Sub
    ''' <summary>
    ''' Lets the user pick an item, then jumps to the quantity of the first row with that code or
    ''' reports it missing.
    ''' </summary>
    Private Sub NajdiArtiklPoSifra(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim mRed As Integer
        Dim TekSifArt As String
        Dim SifArt As String
        If Not Izbor.Opcii("prebaraj", "artikl", SifArt, "KatArt", 10, -70, 200) Then Exit Sub
        With MojList
            For mRed = 1 To MojList.BrojNaRedici
                TekSifArt = .Pole("sifra_art", mRed)
                If TekSifArt = SifArt Then
                    Msg.Por("red", mRed.ToString)
                    MojList.OdiNaRedicaKolona(mRed, "kolic")
                    Exit Sub
                End If
            Next
            Msg.Por("artnedok")
        End With
    End Sub
    ''' <summary>
    ''' True for a sale (Sifra_Za "2") whose document type is the configured one or in the type
    ''' group, and whose unit passes any of three checks, tried in order.
    ''' </summary>
    Public Function TrebaPredlNab(ByVal NekojDokr As BazaDokr) As Boolean
        With NekojDokr
            If .Sifra_Za = "2" Then
                If .Sifra_dok = TekParam.TxTipdPredlNabC OrElse Array.IndexOf(bVoForma.acTxTipdPredlNabcGrupa, .Sifra_dok) >= 0 Then
                    If .Sifra_oe = TekParam.TxOrgPredlNabc Then Return True
                    If OrgDaliPredlNabc(.Sifra_oe) Then Return True
                    If OrgDaliGrupaPredlC(.Sifra_oe, bVoForma.acTxGrOrgPredlNabc) Then Return True
                End If
            End If
        End With
        Return False
    End Function
    ''' <summary>
    ''' Like TrebaPredlNab, but only the unit-group check decides.
    ''' </summary>
    Public Function TrebaPredlCistoPoGrupaOe(ByVal NekojDokr As BazaDokr) As Boolean
        With NekojDokr
            If .Sifra_Za = "2" Then
                If .Sifra_dok = TekParam.TxTipdPredlNabC OrElse Array.IndexOf(bVoForma.acTxTipdPredlNabcGrupa, .Sifra_dok) >= 0 Then
                    If OrgDaliGrupaPredlC(.Sifra_oe, bVoForma.acTxGrOrgPredlNabc) Then Return True
                End If
            End If
        End With
        Return False
    End Function
    ''' <summary>
    ''' Unit-group check alone, without any document conditions.
    ''' </summary>
    Public Function TrebaPredlEptCistoPoGrupaOe(ByVal wOe As String) As Boolean
        If OrgDaliGrupaPredlC(wOe, bVoForma.acTxGrOrgPredlNabc) Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Shared, so it reads only the given document and settings. For Sifra_Za "3" or "1" it needs
    ''' the configured type and unit. For "3" the recipient is rejected if found in the inactive
    ''' list; the search pads the code with spaces, so " 12 34 " matches "12" but not "1".
    ''' </summary>
    Public Shared Function TrebaPredlSpecDok(ByVal NekojDokr As BazaDokr) As Boolean
        With NekojDokr
            If .Sifra_Za = "3" OrElse .Sifra_Za = "1" Then
                If .Sifra_dok = TekParam.TxTipdPredlFixC AndAlso .Sifra_oe = TekParam.TxOrgPredlFixC Then
                    ' proverka dali vo lista na neaktivni org za fix ceni
                    If .Sifra_Za = "3" Then
                        If TekParam.TxOrgNeaktFixC.IndexOf(" " & .Sifra_prim & " ") >= 0 Then Return False
                    End If
                    Return True
                End If

            End If
        End With
        Return False
    End Function
    ''' <summary>
    ''' Takes a special discount from the executed command's outputs and applies it when the
    ''' document date lies inside its inclusive period.
    ''' </summary>
    Private Sub OdrSpecRabat(ByVal selCmd As SqlClient.SqlCommand, ByVal wSpecMod As String)
        'proverka dali specija na dadeniot datum, i dali ima doverliv rabat
        Dim wDatum As Date
        Dim wSpecRabatOd As Date
        Dim wSpecRabatDo As Date
        Dim wSpecRabat As Decimal = Konv.ObjVoDec(selCmd.Parameters("@SpecRabat").Value)
        ' A zero discount leaves the line's discount as it is, whatever the dates.
        If wSpecRabat = 0 Then Exit Sub

        wSpecRabatOd = Konv.ObjVoDate(selCmd.Parameters("@SpecRabatOd").Value)
        wSpecRabatDo = Konv.ObjVoDate(selCmd.Parameters("@SpecRabatDo").Value)

        ' proverka dali datumot od dokumentot e vo intervalot
        wDatum = bVoForma.MojDokr.Datum_dok
        ' In mode "D" the document's general discount is added, e.g. special 5 plus 3 gives 8.
        If wDatum >= wSpecRabatOd AndAlso wDatum <= wSpecRabatDo Then
            If wSpecMod = "D" Then
                wSpecRabat = wSpecRabat + bVoForma.MojDokr.Uces
            End If

            Me.txtRabat.Text = wSpecRabat.ToString
        End If

    End Sub
    ''' <summary>
    ''' Same rule as OdrSpecRabat over every filled row, with each item looked up for the form's
    ''' unit; the current row's text box is updated too, so the list and the box agree.
    ''' </summary>
    Public Sub SiteOdrSpecRabat(ByVal wSpecMod As String)
        Dim mRed As Integer
        Dim TekSifArt As String
        Dim wSifOe As String = bVoForma.txtSifra_oe.Text.Trim
        Dim wDatum As Date
        Dim wSpecRabatOd As Date
        Dim wSpecRabatDo As Date
        Dim wSpecRabat As Decimal
        wDatum = bVoForma.MojDokr.Datum_dok

        With MojList
            For mRed = 1 To .BrojNaRedici
                TekSifArt = .Pole("sifra_art", mRed).Trim
                If TekSifArt = "" Then Continue For
                If UnvMater.NajdiCeniITar(wSifOe, TekSifArt, wSpecRabat, wSpecRabatOd, wSpecRabatDo) Then
                    If wSpecRabat = 0 Then Continue For
                    ' proverka dali datumot od dokumentot e vo intervalot
                    If wDatum >= wSpecRabatOd AndAlso wDatum <= wSpecRabatDo Then
                        If wSpecMod = "D" Then
                            wSpecRabat = wSpecRabat + bVoForma.MojDokr.Uces
                        End If

                        .Stavi("rabat", mRed, wSpecRabat.ToString)
                        If mRed = .TekovnaRedica Then Me.txtRabat.Text = wSpecRabat.ToString

                    End If

                End If

            Next
        End With
    End Sub
    ''' <summary>
    ''' Fills the line discount from commercial conditions: purchase documents use the condition
    ''' tables, otherwise the sixth character of UslCeniFixMap selects a subgroup discount.
    ''' </summary>
    Private Sub UslKomercVidiRabat(ByVal wSifArt As String)
        Dim wUslovenRabat As Decimal
        Dim wTipCenRab As Decimal
        Dim wCenRab As Decimal
        Dim wCenRabZ As Decimal
        Dim wCenRabU As Decimal
        If TekParam.TipCen <> "" AndAlso bVoForma.MojDokr.Sifra_Za = "1" AndAlso UnvUslKomerc.RabatTreba Then
            ' ako za nabavka ima uslovi za dogovorna cena, proverka vo taa vrska
            If TekParam.TipCenRab = "D" Then
                wCenRab = 0
                UnvUslKomerc.ZemiStatickiUsloviOdCenPoPodgr(wSifArt, bVoForma.MojDokr.Sifra_Kup, wCenRab)
                If wCenRab > 0 Then
                    If UnvUslKomerc.ImaTocniUsloviKomintArt(wSifArt, bVoForma.MojDokr.Sifra_Kup, wTipCenRab) Then
                        wCenRab = wTipCenRab
                    End If
                    txtRabat.Text = wCenRab.ToString
                    Exit Sub
                End If
            End If

            ' With no subgroup discount, the dated conditional price lookup supplies it; with a
            ' zero result and CenUslRab0Def "D", the document's general discount text is used.
            UnvUslKomerc.NajdiUslCena(False, 0, wSifArt, bVoForma.MojDokr.Sifra_Kup, 0, bVoForma.MojDokr.Datum_dok, "", wUslovenRabat)
            If wUslovenRabat = 0 AndAlso bVoForma.CenUslRab0Def = "D" Then
                txtRabat.Text = bVoForma.txtUces.Text
            Else
                txtRabat.Text = wUslovenRabat.ToString
            End If


        ElseIf bVoForma.UslCeniFixMap.Length >= 6 AndAlso bVoForma.UslCeniFixMap.Substring(5, 1) = "R" Then
            ' "R" and "U" differ only in the last flag passed, "N" or "D"; a result of zero or
            ' less leaves the current discount.
            wCenRabZ = 0
            UnvUslKomerc.ZemiRabatOdCenPoPodgr(wSifArt, bVoForma.MojDokr.Sifra_Kup, wCenRabZ, "N")
            If wCenRabZ > 0 Then
                txtRabat.Text = wCenRabZ.ToString
            End If

        ElseIf bVoForma.UslCeniFixMap.Length >= 6 AndAlso bVoForma.UslCeniFixMap.Substring(5, 1) = "U" Then

            wCenRabU = 0
            UnvUslKomerc.ZemiRabatOdCenPoPodgr(wSifArt, bVoForma.MojDokr.Sifra_Kup, wCenRabU, "D")
            If wCenRabU > 0 Then
                txtRabat.Text = wCenRabU.ToString
            End If

        End If

    End Sub
    ''' <summary>
    ''' Writes the conditional value for each filled item straight into the document's items
    ''' (STUces) rather than into the list rows.
    ''' </summary>
    Public Sub SrediUslKomercVidiRabat()
        Dim mRed As Integer
        Dim wCena As Decimal
        Dim TekSifArt As String
        If TekParam.TipCen <> "" AndAlso bVoForma.MojDokr.Sifra_Za = "1" Then
            If UnvUslKomerc.RabatTreba Then
                ' A document without items is skipped, since UBound on Nothing would fail.
                If bVoForma.MojDokr.Stavki Is Nothing Then Exit Sub

                For mRed = 0 To UBound(bVoForma.MojDokr.Stavki)
                    With bVoForma.MojDokr.Stavki(mRed)
                        TekSifArt = .STSifra_Art

                        If TekSifArt.Trim = "" Then Continue For

                        UnvUslKomerc.NajdiUslCena(False, 0, TekSifArt, bVoForma.MojDokr.Sifra_Kup, 0, bVoForma.MojDokr.Datum_dok, "", wCena)
                        .STUces = wCena
                    End With
                Next
            End If
        End If
    End Sub

End Class
