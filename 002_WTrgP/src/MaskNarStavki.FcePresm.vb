' Handles the price-analysis panel and the quantity checks of an order-line form. FcePresm works
' out a net purchase value from the line's price, discount and tax settings, then FcePresmEdenRed
' turns each fixed sale price into a margin percent; FcePresmEdenRed_Prod goes the other way when
' a margin is edited. The Validated handlers wire each price box and margin box to the matching
' direction, and ZapisiFceAkoTreba saves changed prices through sp_PostaviCeni. Leaving the
' quantity or package field resolves serial or control numbers, keeps quantity and packages in
' step and warns about stock. The Prov* functions scan every row of MojList and return False when
' a row breaks their rule.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Convert

Partial Public Class MaskNarStavki
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Saves the four fixed prices for the current article, but only when the panel is active and
    ''' shown, an article is entered and at least one price differs from the bBese* values it is
    ''' compared against.
    ''' </summary>
    Private Sub ZapisiFceAkoTreba()
        If Not bFceAnaliza Then Exit Sub
        If Not bFcePrikazan Then Exit Sub

        Dim wNova As Decimal
        Dim wPrepi As Decimal
        Dim wNovaF As Decimal
        Dim wNovaM As Decimal
        wNova = TxtVoDec(txtFceCena1.Text)
        wPrepi = TxtVoDec(txtFceCena2.Text)
        wNovaM = TxtVoDec(txtFceCena3.Text)
        wNovaF = TxtVoDec(txtFceCenaFak.Text)
        Dim wSifArtCen As String = txtSifraArt.Text.Trim

        If wSifArtCen = "" Then Exit Sub
        If wNova = bBeseDogCena AndAlso wPrepi = bBeseMalCena AndAlso wNovaM = bBeseGotCena AndAlso wNovaF = bBeseFakturna Then Exit Sub

        ' Zero prices are normally not saved. The one exception is when the invoice price is kept
        ' in the item list (FakturnaSifrovnik = "D") and is positive; then it can be saved even if
        ' the other three prices are zero.
        Dim wDozvoliNuli As Boolean
        wDozvoliNuli = True
        If TekParam.FakturnaSifrovnik = "D" AndAlso wNovaF > 0 Then wDozvoliNuli = False
        If wNova = 0 AndAlso wPrepi = 0 AndAlso wNovaM = 0 Then
            If wDozvoliNuli Then Exit Sub
        End If

        ' A price cleared to zero keeps its earlier value instead of being written as zero. For
        ' example, if the earlier price was 120 and the field now shows 0, 120 is sent.
        If wNova <> bBeseDogCena AndAlso wNova = 0 Then wNova = bBeseDogCena
        If wPrepi <> bBeseMalCena AndAlso wPrepi = 0 Then wPrepi = bBeseMalCena
        If wNovaM <> bBeseGotCena AndAlso wNovaM = 0 Then wNovaM = bBeseGotCena
        If wNovaF <> bBeseFakturna AndAlso wNovaF = 0 Then wNovaF = bBeseFakturna

        Dim wCm As SqlCommand = New SqlCommand
        Dim WCmdText As String

        WCmdText = "sp_PostaviCeni"

        With wCm
            .CommandType = CommandType.StoredProcedure
            .CommandText = WCmdText
            .Connection = cn
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@sifra_art", wSifArtCen))
            .Parameters.Add(New SqlParameter("@dogcena", wNova))
            .Parameters("@dogcena").Scale = 4
            .Parameters.Add(New SqlParameter("@malcena", wPrepi))
            .Parameters("@malcena").Scale = 4
            .Parameters.Add(New SqlParameter("@gotcena", wNovaM))
            .Parameters("@gotcena").Scale = 4
            .Parameters.Add(New SqlParameter("@fakturna", wNovaF))
            .Parameters("@fakturna").Scale = 4
            ' The procedure reports failure through its return value. Any nonzero code is shown to
            ' the user, and nothing else is done.
            .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

            .ExecuteNonQuery()
            Dim wGreskaExec As Integer = ToInt32(.Parameters("@Greska").Value)
            If wGreskaExec <> 0 Then
                MsgBox("Cenite za artiklot " & wSifArtCen & " ne se zapisani (greska " & wGreskaExec.ToString & ")")
                Exit Sub
            End If
        End With
    End Sub

    ''' <summary>
    ''' Recomputes the purchase value shown on the panel and the margin of each active price row. It
    ''' is skipped for documents whose VlIzl is "I".
    ''' </summary>
    Private Sub FcePresm()
        If Not bFceAnaliza Then Exit Sub
        If Not bFcePrikazan Then Exit Sub
        If bVoForma.MojNar.VlIzl = "I" Then Exit Sub

        ' The net price is price less the discount percent. For example, 100 with 10 discount
        ' gives 90.
        Dim wTotalX As Decimal = TxtVoDec(txtCena.Text) * (1 - TxtVoDec(txtRabat.Text) / 100)

        Dim wProcOsn As Decimal

        wProcOsn = TxtVoDec(lblProcOsn.Text)
        ' Puts the net price on the same tax basis as bFceSoDan. With 18 tax, 90 without tax
        ' becomes 106.2, and 106.2 with tax becomes 90 when the flag is "N".
        If bFceSoDan = "D" AndAlso bVoForma.chkSoDanok.CheckState = CheckState.Unchecked Then
            wTotalX = wTotalX * (1 + wProcOsn / 100)
        ElseIf bFceSoDan = "N" AndAlso bVoForma.chkSoDanok.CheckState = CheckState.Checked Then
            wTotalX = wTotalX / (1 + wProcOsn / 100)
        End If
        ' Only the label is rounded. The margin rows below get the unrounded wTotalX, whereas the
        ' Validated handlers later read the rounded label text.
        lblFceCenaNabVredn.Text = Math.Round(wTotalX, 2).ToString("0.00")

        ' CeniFixKolku sets how many of the three price rows are recalculated (1 to 3). The
        ' invoice row reuses the tax flag of price 1.
        If TekParam.CeniFixKolku > 0 Then
            FcePresmEdenRed(TekParam.Cena1SoDanok, txtFceCena1, txtFceMarza1, bFceSoDan, wTotalX, wProcOsn)
        End If
        If TekParam.CeniFixKolku > 1 Then
            FcePresmEdenRed(TekParam.Cena2SoDanok, txtFceCena2, txtFceMarza2, bFceSoDan, wTotalX, wProcOsn)
        End If
        If TekParam.CeniFixKolku > 2 Then
            FcePresmEdenRed(TekParam.Cena3SoDanok, txtFceCena3, txtFceMarza3, bFceSoDan, wTotalX, wProcOsn)
        End If
        If TekParam.FakturnaSifrovnik = "D" Then
            FcePresmEdenRed(TekParam.Cena1SoDanok, txtFceCenaFak, txtFceMarzaFak, bFceSoDan, wTotalX, wProcOsn)
        End If

    End Sub

    ''' <summary>
    ''' Derives the margin percent from a sale price and a purchase price. With a zero purchase
    ''' price, the margin box is cleared so that no division by zero can happen.
    ''' </summary>
    Private Sub FcePresmEdenRed(ByVal wDanProdCena As String, ByVal txtProdCenaFix As NumTextBox, ByVal txtProcMarzaFix As NumTextBox, ByVal wDanNab As String, ByVal wNabCena As Decimal, ByVal wPosn As Decimal)
        Dim wProcMarza As Decimal
        Dim wProdCenaFix As Decimal
        If wNabCena = 0 Then
            txtProcMarzaFix.Text = ""
            Exit Sub
        End If

        wProdCenaFix = TxtVoDec(txtProdCenaFix.Text)

        ' The sale price is first moved to the purchase price's tax basis. For example, 127.44
        ' with 18 tax becomes 108 when the purchase price has no tax, and 108 against 90 gives a
        ' margin of 20.00.
        If wDanProdCena = "D" AndAlso wDanNab = "N" Then
            wProdCenaFix = TxtVoDec(txtProdCenaFix.Text) / (1 + wPosn / 100)
        ElseIf wDanProdCena = "N" AndAlso wDanNab = "D" Then
            wProdCenaFix = TxtVoDec(txtProdCenaFix.Text) * (1 + wPosn / 100)
        End If

        wProcMarza = Math.Round((wProdCenaFix / wNabCena - 1) * 100, 2)
        txtProcMarzaFix.Text = wProcMarza.ToString("0.00")

    End Sub
    ''' <summary>
    ''' Inverse of FcePresmEdenRed: builds the sale price from the purchase price and the typed
    ''' margin. A zero purchase price leaves the price box unchanged.
    ''' </summary>
    Private Sub FcePresmEdenRed_Prod(ByVal wDanProdCena As String, ByVal txtProdCenaFix As NumTextBox, ByVal txtProcMarzaFix As NumTextBox, ByVal wDanNab As String, ByVal wNabCena As Decimal, ByVal wPosn As Decimal, ByVal wZaokr As Integer)
        If wNabCena = 0 Then
            Exit Sub
        End If

        Dim wProdCenaFix As Decimal
        Dim wProcMarza As Decimal
        wProdCenaFix = wNabCena
        wProcMarza = TxtVoDec(txtProcMarzaFix.Text)

        ' The purchase price is moved to the sale price's tax basis before the margin is applied.
        ' For example, 90 becomes 106.2 with 18 tax, and a 20 margin then gives 127.44.
        If wDanProdCena = "D" AndAlso wDanNab = "N" Then
            wProdCenaFix = wProdCenaFix * (1 + wPosn / 100)
        ElseIf wDanProdCena = "N" AndAlso wDanNab = "D" Then
            wProdCenaFix = wProdCenaFix / (1 + wPosn / 100)
        End If
        ' The number of decimals comes from wZaokr, the rounding setting of that price row, but
        ' the text is always formatted with two decimals.
        wProdCenaFix = Math.Round(wProdCenaFix * (1 + wProcMarza / 100), wZaokr)
        txtProdCenaFix.Text = wProdCenaFix.ToString("0.00")

    End Sub

    ''' <summary>
    ''' Editing a price recalculates its margin, and editing a margin recalculates its price. Each
    ''' pair passes its own tax flag and rounding setting, and the invoice pair uses those of price
    ''' 1.
    ''' </summary>
    Private Sub txtFceCena1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFceCena1.Validated
        FcePresmEdenRed(TekParam.Cena1SoDanok, txtFceCena1, txtFceMarza1, bFceSoDan, TxtVoDec(lblFceCenaNabVredn.Text), TxtVoDec(lblProcOsn.Text))
    End Sub
    Private Sub txtFceMarza1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFceMarza1.Validated
        FcePresmEdenRed_Prod(TekParam.Cena1SoDanok, txtFceCena1, txtFceMarza1, bFceSoDan, TxtVoDec(lblFceCenaNabVredn.Text), TxtVoDec(lblProcOsn.Text), TekParam.Cena1Zaokr)
    End Sub
    Private Sub txtFceCena2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFceCena2.Validated
        FcePresmEdenRed(TekParam.Cena2SoDanok, txtFceCena2, txtFceMarza2, bFceSoDan, TxtVoDec(lblFceCenaNabVredn.Text), TxtVoDec(lblProcOsn.Text))
    End Sub
    Private Sub txtFceMarza2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFceMarza2.Validated
        FcePresmEdenRed_Prod(TekParam.Cena2SoDanok, txtFceCena2, txtFceMarza2, bFceSoDan, TxtVoDec(lblFceCenaNabVredn.Text), TxtVoDec(lblProcOsn.Text), TekParam.Cena2Zaokr)
    End Sub
    Private Sub txtFceCena3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFceCena3.Validated
        FcePresmEdenRed(TekParam.Cena3SoDanok, txtFceCena3, txtFceMarza3, bFceSoDan, TxtVoDec(lblFceCenaNabVredn.Text), TxtVoDec(lblProcOsn.Text))
    End Sub
    Private Sub txtFceMarza3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFceMarza3.Validated
        FcePresmEdenRed_Prod(TekParam.Cena3SoDanok, txtFceCena3, txtFceMarza3, bFceSoDan, TxtVoDec(lblFceCenaNabVredn.Text), TxtVoDec(lblProcOsn.Text), TekParam.Cena3Zaokr)
    End Sub

    Private Sub txtFceCenaFak_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFceCenaFak.Validated
        FcePresmEdenRed(TekParam.Cena1SoDanok, txtFceCenaFak, txtFceMarzaFak, bFceSoDan, TxtVoDec(lblFceCenaNabVredn.Text), TxtVoDec(lblProcOsn.Text))
    End Sub
    Private Sub txtFceMarzaFak_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFceMarzaFak.Validated
        FcePresmEdenRed_Prod(TekParam.Cena1SoDanok, txtFceCenaFak, txtFceMarzaFak, bFceSoDan, TxtVoDec(lblFceCenaNabVredn.Text), TxtVoDec(lblProcOsn.Text), TekParam.Cena1Zaokr)
    End Sub

    ''' <summary>
    ''' Entering the panel without an article code beeps and sends focus back to the normal line
    ''' fields.
    ''' </summary>
    Private Sub Fce_Enter(ByVal sender As Object, ByVal e As System.EventArgs)

        bAktiven = False

        If txtSifraArt.Text.Trim = "" Then
            Beep()
            VratiSeVoRedovnoPole()
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Leaving the panel always sends focus back to the line's normal fields.
    ''' </summary>
    Private Sub pnlFce_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles pnlFce.Validating
        VratiSeVoRedovnoPole()
    End Sub
    ''' <summary>
    ''' Focus goes back to the text box stored in bBeseVoTxt, or to the price box when none is
    ''' stored.
    ''' </summary>
    Private Sub VratiSeVoRedovnoPole()
        If bBeseVoTxt Is Nothing Then
            bVoForma.ActiveControl = txtCena
        Else
            bVoForma.ActiveControl = bBeseVoTxt
        End If

    End Sub

    ''' <summary>
    ''' Runs when the quantity field is left. It returns True on every path, so a stock shortage
    ''' only beeps or warns and never keeps the user in the field.
    ''' </summary>
    Private Function txtKolic_Izlez() As Boolean

        Dim wSifArt As String
        wSifArt = txtSifraArt.Text.Trim
        If wSifArt <> "" Then
            PresmPakuv()

            ' The kind of control numbering decides the step. Sequential serial numbers are always
            ' resolved, random ones only when bTekRokKontrDali is "D", and plain control numbers
            ' through ResiKontrolenBroj, whose wPloviKontrSer is copied back into the field after
            ' the call.
            Dim wTrebaKontrSerTipDok As BazaDokr.KakviKontrolniBroevi
            wTrebaKontrSerTipDok = UnvRokKontr.TrebaKontrSerTipDokNar(wSifArt, bTekRokKontrDali, bVoForma.MojNar.DaliRokKontr, bVoForma.MojNar.Kontr_Boi_Dali)
            If wTrebaKontrSerTipDok = BazaDokr.KakviKontrolniBroevi.SeriskiBroeviSekvencijalni Then
                ResiKontrSer(wSifArt)
            ElseIf wTrebaKontrSerTipDok = BazaDokr.KakviKontrolniBroevi.SeriskiBroeviRandom Then
                If bTekRokKontrDali = "D" Then
                    ResiKontrSer(wSifArt)
                End If
            ElseIf wTrebaKontrSerTipDok = BazaDokr.KakviKontrolniBroevi.KontrolniBroevi Then
                Dim wPloviKontrSer As String
                Dim wKolicVl As Decimal
                wPloviKontrSer = txtPloviKontrSer.Text
                wKolicVl = TxtVoDec(txtKolic.Text)
                UnvRokKontr.ResiKontrolenBroj(wSifArt, bVoForma.MojNar.Sifra_oe, bVoForma.MojNar.VlIzl, wPloviKontrSer, bVoForma.MojNar.Znak, bVoForma.MojNar.SostObj, wKolicVl, "N", "")
                txtPloviKontrSer.Text = wPloviKontrSer
            End If
        End If

        PresmDanEdIVkupno()

        ' The stock check is skipped in these cases: no article, an entry document or a negative
        ' sign, negative stock allowed globally, or an "S" subtype that holds data only.
        If txtSifraArt.Text.Trim = "" Then Return True
        If bVoForma.MojNar.VlIzl = "V" OrElse bVoForma.MojNar.Znak < 0 Then Return True
        ' ako ovozmozhuva negativni zalihi
        If TekParam.IzlezDozvNegZal = "D" Then Return True
        If bVoForma.PodTipNar = "S" AndAlso bVoForma.bNarSamoDat = "D" Then Return True
        Dim wRabMatKol As Integer
        If bVoForma.MojNar.Rabati3 = "3" AndAlso bVoForma.MojNar.KolicUslRabat = "A" Then
            wRabMatKol = 1
        Else
            wRabMatKol = 0
        End If
        Dim wRes As Decimal
        ' With Option Strict Off, the integer flag is combined bitwise with the Boolean. True acts
        ' as -1, so 1 And -1 = 1 (true) and 0 And -1 = 0 (false).
        If wRabMatKol And bVoForma.MojNar.VlIzl = "I" Then
            wRes = 0
            ' The quantity discount is written only when the lookup reports success. wRes starts
            ' at 0 before the call.
            If UnvRabat.ZemiKolicRabatSoPodelArt(TxtVoDec(txtKolic.Text), wRes, txtSifraArt.Text, "") Then
                txtPloviUcesKol.Text = wRes.ToString
            End If
        End If
        ' The warning is skipped for back orders and for orders that allow negative stock.
        If bVoForma.MojNar.DaliBO <> "D" AndAlso bVoForma.MojNar.DozvNeg <> "D" Then
            Dim wKolicNar As Decimal
            wKolicNar = TxtVoDec(txtKolic.Text)

            ' Available stock is stock minus reserved, with a small tolerance for rounding. For
            ' example, stock 10 and reserved 3 accept 7 but beep at 7.5.
            If CType(wKolicNar, Double) > CType(TxtVoDec(lblTekSost.Text) - TxtVoDec(lblTekRez.Text), Double) + 0.000001 Then
                Beep()
                If TekParam.DM5 <> "D" AndAlso TekParam.UpMal = False AndAlso bVoForma.ZalNegPakSys <> "D" Then
                    Msg.Kazi("nedovolna-zaliha")
                End If
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Shows the quantity as a number of packages. For example, 24 pieces with factor 6 gives 4.
    ''' Nothing happens unless the package mask is on and the factor is positive.
    ''' </summary>
    Private Sub PresmPakuv()
        If bVoForma.PakuvMaska <> "D" Then Exit Sub
        If bTekFaktor <= 0 Then Exit Sub
        Dim wKolic As Decimal
        wKolic = TxtVoDec(txtKolic.Text)
        txtPakuv.Text = (wKolic / bTekFaktor).ToString(bPakuvFormat)
    End Sub

    ''' <summary>
    ''' Turns the typed packages into pieces. For example, 3 packages with factor 4 gives 12.
    ''' </summary>
    Private Function txtPakuv_Izlez() As Boolean

        If txtSifraArt.Text.Trim = "" Then Return True

        If bTekFaktor <= 0 Then Return True

        Dim wKolicPak As Decimal
        Dim wKolicBesPak As Decimal
        wKolicPak = TxtVoDec(txtPakuv.Text)

        If wKolicPak > 0 Then
            wKolicBesPak = wKolicPak * bTekFaktor
            ' Unless fractional packages are allowed (PakuvDec), a fractional package count or
            ' piece count clears the package box, and the quantity keeps its old value. For
            ' example, 2.5 packages is rejected.
            If (Decimal.Truncate(wKolicPak) <> wKolicPak OrElse Decimal.Truncate(wKolicBesPak) <> wKolicBesPak) AndAlso bVoForma.PakuvDec <> "D" Then
                txtPakuv.Text = ""
            Else
                txtKolic.Text = (wKolicBesPak).ToString(bKolicFormat)
            End If
        End If
        ' Totals are recalculated even when no conversion happened, for example with zero
        ' packages.
        PresmDanEdIVkupno()

        Return True

    End Function

    ''' <summary>
    ''' Stores two price strings in form fields that are read elsewhere.
    ''' </summary>
    Public Sub PredvideniCeniStavi(ByVal wVleziCena As String, ByVal wVleziCenaM As String)
        VleziCena = wVleziCena
        VleziCenaM = wVleziCenaM
    End Sub

    ''' <summary>
    ''' Used only in DM5 or UpMal mode. It fills bar code, extra data and reservation from the item
    ''' lookup and then shows weekly sales, but only when the lookup succeeds.
    ''' </summary>
    Private Sub NapolniParamNaracAkoTreba(ByVal wSifArt As String, ByVal Zalihata As Decimal)
        If TekParam.DM5 = "D" OrElse TekParam.UpMal = True Then
            Dim wBarKod As String
            Dim wNekojPodat As String
            Dim wRezX As Decimal
            If UnvMater.NarStavDodParam(bVoForma.MojNar.Sifra_oe, wSifArt, wBarKod, wNekojPodat, wRezX) Then
                txtBarKod.Text = wBarKod.Trim
                txtNekojPodat.Text = wNekojPodat.Trim
                lblTekRez.Text = wRezX.ToString(bKolicFormat)
                ' Here the remaining stock adds the reservation, and the label turns pink when the
                ' reservation is positive. NapolniRezerv uses the opposite sign.
                lblOstat.Text = (Zalihata + wRezX).ToString(bKolicFormat)
                If wRezX <= 0 Then
                    lblOstat.BackColor = System.Drawing.Color.FromArgb(214, 214, 231)
                Else
                    lblOstat.BackColor = System.Drawing.Color.Pink
                End If
                PrikaziNedelnaProd(wSifArt)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Asks the database how much of an article is reserved and returns the remaining stock through
    ''' wZalX. When VoTekPole is set, it also updates the reservation and remaining-stock labels.
    ''' </summary>
    Private Sub NapolniRezerv(ByVal wSifArt As String, ByVal wZalihata As Decimal, ByVal VoTekPole As Boolean, ByRef wZalX As Decimal, ByVal wRezX As Decimal)
        Dim wCmRez As New SqlCommand
        Dim WCmdRezText As String
        Dim WbOrg As Boolean
        WbOrg = False

        ' Stock spread over two organisational units uses a separate procedure. The order-group
        ' check below can end the method before any query is made.
        If bVoForma.GrpZalNar1 <> "" Then
            WCmdRezText = "SP_sonar2org"
            WbOrg = True
        Else
            WCmdRezText = "SP_sonar"
        End If
        If bVoForma.RezZalSporedTipNar = "D" AndAlso bVoForma.MojNar.Sifra_GrNar = "" Then Exit Sub


        With wCmRez
            .CommandType = CommandType.StoredProcedure
            .CommandText = WCmdRezText
            .Connection = cn
            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
            ' Which unit is queried: the two configured units, an organisational group with a null
            ' unit, or the unit typed on the form.
            If WbOrg Then
                .Parameters.Add(New SqlParameter("@sifra_oe", TxtVoInt16(bVoForma.GrpZalNar1)))
                .Parameters.Add(New SqlParameter("@sifra_oe2", TxtVoInt16(bVoForma.GrpZalNar2)))
            ElseIf bVoForma.SifGrOrgZaRezZal <> String.Empty Then
                .Parameters.Add(New SqlParameter("@Sif_GrOrg", bVoForma.SifGrOrgZaRezZal))
                .Parameters.Add(New SqlParameter("@sifra_oe", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@sifra_oe", TxtVoInt16(bVoForma.txtSifra_oe.Text)))
            End If
            ' The order group is either the order's own group or a fixed code: 1 for subtypes S
            ' and K, 2 for D, and 3 for everything else.
            If bVoForma.RezZalSporedTipNar = "D" Then
                .Parameters.Add(New SqlParameter("@Sifra_GrNar", bVoForma.MojNar.Sifra_GrNar))
            ElseIf bVoForma.PodTipNar = "S" OrElse bVoForma.PodTipNar = "K" Then
                .Parameters.Add(New SqlParameter("@sifra_grnar", 1))
            ElseIf bVoForma.PodTipNar = "D" Then
                .Parameters.Add(New SqlParameter("@sifra_grnar", 2))
            Else
                .Parameters.Add(New SqlParameter("@sifra_grnar", 3))
            End If


            .Parameters.Add(New SqlParameter("@vlez", SqlDbType.Decimal))
            .Parameters("@vlez").Direction = ParameterDirection.Output
            .Parameters("@vlez").Scale = 4
            .Parameters.Add(New SqlParameter("@izlez", SqlDbType.Decimal))
            .Parameters("@izlez").Direction = ParameterDirection.Output
            .Parameters("@izlez").Scale = 4
            .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
            ' The status parameter is sent only for order types listed in the comma-separated
            ' TipNarStatusVoNar. An empty status field sends a null value.
            If bVoForma.MojNar.Sifra_Nar <> "" AndAlso Array.IndexOf(bVoForma.TipNarStatusVoNar.Split(","), bVoForma.MojNar.Sifra_Nar) >= 0 Then
                .Parameters.Add(New SqlParameter("@Sifra_KatSts", IIf(txtSifra_KatStatus.Text <> "", TxtVoInt(txtSifra_KatStatus.Text), DBNull.Value)))
            End If
            .ExecuteNonQuery()
            Dim wGreskaExec As Integer = ToInt32(.Parameters("@Greska").Value)
            ' On a nonzero return code, wZalX and the labels are left as they were.
            If wGreskaExec = 0 Then
                Dim wRez As Decimal

                ' The reservation is outgoing minus incoming. For example, in 5 and out 12 give 7,
                ' so a stock of 20 shows 13 remaining, in pink once it drops below zero.
                wRez = ObjVoDec(wCmRez.Parameters("@vlez").Value) - ObjVoDec(wCmRez.Parameters("@izlez").Value)
                wRez = -wRez
                If VoTekPole Then
                    lblTekRez.Text = wRez.ToString(bKolicFormat)
                    lblOstat.Text = (wZalihata - wRez).ToString(bKolicFormat)
                    If wZalihata - wRez >= 0 Then
                        lblOstat.BackColor = System.Drawing.Color.FromArgb(214, 214, 231)
                    Else
                        lblOstat.BackColor = System.Drawing.Color.Pink
                    End If
                    If TekParam.PakNarSys = "D" Then
                        txtZalX.Text = lblOstat.Text
                        txtRezX.Text = lblTekRez.Text
                    End If
                End If
                wZalX = wZalihata - wRez
                wRezX = wRez

            End If
        End With

    End Sub

    ''' <summary>
    ''' Counts the rows whose article has no storage location and shows the count with the first
    ''' such article. Returns False if there is any such row. Rows without an article are skipped.
    ''' </summary>
    Public Function ProvPrazniLokac() As Boolean
        Dim wIm As Integer = 0
        Dim wPrvPraz As String = ""
        With MojList
            Dim wRedic As Integer
            Dim wSif As String
            For wRedic = 1 To .BrojNaRedici
                wSif = .Pole("sifra_art", wRedic).Trim
                If wSif <> "" Then
                    If UnvMater.NajdiLokacZaArt(wSif, True) = "" Then
                        wIm += 1
                        If wPrvPraz = "" Then wPrvPraz = wSif
                    End If
                End If
            Next
        End With
        If wIm > 0 Then
            MsgBox("Ima " & wIm.ToString & " prazni lokacii (npr." & wPrvPraz & ")")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Does not allow articles from the special subgroups to be mixed with ordinary articles on one
    ''' order of the configured types. KolkuSpecijalni is reset to 0 and returns the number of
    ''' special rows.
    ''' </summary>
    Public Function ProvPosFraGrupa(ByRef KolkuSpecijalni As Integer) As Boolean
        Dim wPosFraGrupa As String
        Dim wPosFraTipNar As String
        Dim wSpecijalniPodgrupi() As String
        Dim wSpecijalniPodgrupiLen As Integer
        Dim wSpecijalniTipoviNar() As String
        Dim wSpecijalniTipoviNarLen As Integer
        Dim wI As Integer

        KolkuSpecijalni = 0
        ' If nothing is configured, or the order type is not in the comma-separated list, the
        ' check passes with a count of 0.
        If bVoForma.PosFraGrupa = "" OrElse bVoForma.PosFraTipNar = "" Then Return True
        wPosFraTipNar = bVoForma.PosFraTipNar
        wSpecijalniTipoviNar = wPosFraTipNar.Split(",")
        wSpecijalniTipoviNarLen = wSpecijalniTipoviNar.Length
        If Array.IndexOf(wSpecijalniTipoviNar, bVoForma.txtSifra_nar.Text.Trim) < 0 Then Return True


        wPosFraGrupa = bVoForma.PosFraGrupa
        wSpecijalniPodgrupi = wPosFraGrupa.Split(",")
        wSpecijalniPodgrupiLen = wSpecijalniPodgrupi.Length

        Dim wSifArt As String
        Dim wKolic As Decimal
        Dim wPodgr As String
        Dim wPostoiArt As Boolean
        Dim wBrojIObicni As Integer
        wBrojIObicni = 0
        For wI = 1 To MojList.BrojNaRedici
            wSifArt = MojList.Pole("sifra_art", wI).Trim
            wKolic = TxtVoDec(MojList.Pole("kolic", wI))
            ' Rows with no article or zero quantity are not counted, and neither are articles the
            ' lookup cannot find.
            If wSifArt <> "" AndAlso wKolic <> 0 Then

                wPodgr = UnvMater.NajdiPodgrZaArt(wSifArt, wPostoiArt)
                If wPostoiArt Then
                    If VoSpecijalnite(wPodgr, wSpecijalniPodgrupi, wSpecijalniPodgrupiLen) Then
                        KolkuSpecijalni += 1
                    Else
                        wBrojIObicni += 1
                    End If
                End If
            End If
        Next
        If KolkuSpecijalni > 0 AndAlso wBrojIObicni > 0 Then
            Msg.Por("dokartzasdok")
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Matches by substring: the entry "12" matches subgroup "0123". The empty-entry test matters
    ''' because IndexOf("") returns 0, so an empty entry, for example from a trailing comma, would
    ''' otherwise match every subgroup.
    ''' </summary>
    Private Function VoSpecijalnite(ByVal wPodgr As String, ByVal acPodgr() As String, ByVal wLen As Integer) As Boolean
        Dim wI2 As Integer
        For wI2 = 0 To wLen - 1
            If wPodgr.IndexOf(acPodgr(wI2)) >= 0 AndAlso acPodgr(wI2) <> "" Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Rejects rows whose article has a quantity of zero or less. The whole check is skipped in
    ''' DM5, UpMal or assortment-spec mode.
    ''' </summary>
    Public Function ProvNulaKolic() As Boolean
        If TekParam.DM5 = "D" OrElse TekParam.UpMal = True OrElse bVoForma.NarPoAsortSpec = "D" Then Return True
        Dim wI As Integer
        With MojList
            Dim wSif As String
            Dim wKol As Decimal
            For wI = 1 To .BrojNaRedici
                wSif = .Pole("sifra_art", wI).Trim
                If wSif <> "" Then
                    wKol = TxtVoDec(.Pole("kolic", wI))
                    If wKol <= 0 Then
                        ' A zero quantity is allowed on "P" forms, but a negative one still fails.
                        If wKol = 0 AndAlso bVoForma.MojNar.Obrazec = "P" Then Continue For
                        ' The first check has already excluded DM5 and UpMal, so here the message
                        ' is always shown and False is returned at the first bad row.
                        If TekParam.DM5 <> "D" AndAlso TekParam.UpMal = False Then
                            Msg.Kazi("nema-kolic", " (Artikl: " & wSif & " Lin: " & wI.ToString & ")")
                        End If
                        Return (TekParam.DM5 = "D" OrElse TekParam.UpMal = True)
                    End If
                End If
            Next
        End With
        Return True
    End Function

End Class
