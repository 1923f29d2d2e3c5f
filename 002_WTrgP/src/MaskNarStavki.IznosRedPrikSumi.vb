' Recalculates and checks the figures of the order-line editor and the order totals: per-line tax
' and line amount, tax, purchase and sale totals across every row, and the checks run when a field
' is left or the editor moves to another row. The field-exit functions validate one input, derive
' the sale price where needed, then call PresmRazlCena, PresmDanEdIVkupno and FcePresm in that
' order so the labels reflect the new value. PrikSumi walks the stored rows of MojList and calls
' IznosRed once per row, summing the ByRef results. PostaviNumParam must run before these, because
' it fills the rounding digits, tax threshold and sum format they read.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports System.Math
Partial Public Class MaskNarStavki
	Inherits System.Windows.Forms.Form
	
    ''' <summary>
    ''' Recomputes the tax per unit and the line amount of the row being edited, straight from the
    ''' text boxes and the form's tax check boxes.
    ''' </summary>
    Private Sub PresmDanEdIVkupno()
        Dim Osn, Cena As Decimal
        Dim Rab, Kas, IznStavka, Fakt, Kolic As Decimal
        Dim DanEd As Decimal

        ' An empty price, rate or discount counts as zero, but non-numeric text makes CDec throw.
        If txtCena.Text.Trim = "" Then
            Cena = 0
        Else
            Cena = CDec(txtCena.Text)
        End If

        Kolic = Konv.TxtVoDec(txtKolic.Text)
        If lblProcOsn.Text.Trim = "" Then Osn = 0 _
            Else Osn = CDec(lblProcOsn.Text)
        If txtRabat.Text.Trim = "" Then Rab = 0 _
            Else Rab = CDec(txtRabat.Text)
        Kas = bVoForma.MojNar.Kasa

        ' With tax unpaid there is no tax and no factor. When chkSoDanok is checked the price
        ' already includes tax, so the net is taken out first: Cena 118, Osn 18, Rab 10, Kas 0
        ' gives 118/1.18*0.9*0.18 = 16.2. Otherwise tax is added on top of the net price through
        ' Fakt = 1.18.
        If bVoForma.chkPlatenDDV.CheckState = CheckState.Unchecked Then
            DanEd = 0
            Fakt = 1
        ElseIf bVoForma.chkSoDanok.CheckState = CheckState.Checked Then
            DanEd = Round(Cena / (1 + Osn / 100) * (1 - Rab / 100) * _
                (1 - Kas / 100) * Osn / 100, 3)
            Fakt = 1
        Else
            DanEd = Round((Cena * (1 - Rab / 100) * _
                (1 - Kas / 100) * Osn / 100), 3)
            Fakt = 1 + Osn / 100
        End If

        ' Kolic 2 gives 2*118*0.9 = 212.4 when tax is included, or 2*100*0.9*1.18 = 212.4 when
        ' Cena is 100 and tax is added on top.
        IznStavka = Round(Kolic * Cena * (1 - Rab / 100) * _
            (1 - Kas / 100) * Fakt, 2)

        lblDanEd.Text = DanEd.ToString
        ' When PrikTezStavka is "D" the line-amount label is left untouched.
        If bVoForma.PrikTezStavka <> "D" Then _
            lblIznosStavka.Text = IznStavka.ToString
    End Sub
	
    Private Sub PresmRazlCena()
        Dim PCena, Osn, Cena As Decimal
        Dim Rab, Kas As Decimal

        If txtCena.Text.Trim = "" Then
            Cena = 0
        Else
            Cena = CDec(txtCena.Text)
        End If

        If txtRabat.Text.Trim = "" Then
            Rab = 0
        Else
            Rab = CDec(txtRabat.Text)
        End If


        Kas = bVoForma.MojNar.Kasa

        If lblProcOsn.Text.Trim = "" Then Osn = 0 _
            Else Osn = CDec(lblProcOsn.Text)

        If txtPCena.Text.Trim = "" Then
            PCena = 0
        Else
            PCena = CDec(txtPCena.Text)
        End If

    End Sub
	
    ''' <summary>
    ''' True only for a non-empty, non-zero sale price. The callers use it to decide whether a sale
    ''' price still has to be derived.
    ''' </summary>
    Private Function ImaProdCena() As Boolean
        Dim PCena As Decimal

        If txtPCena.Text.Trim = "" Then Return False
        PCena = CDec(txtPCena.Text)

        Return (PCena <> 0)
    End Function
	
    ''' <summary>
    ''' Runs when the price box is left and returns False to reject the value. A negative price
    ''' beeps. A price that ProvPomalaCena flags is refused only when NarZabrNamCena is "D" and an
    ''' article code is present.
    ''' </summary>
    Private Function txtCena_Izlez() As Boolean
        Dim Cena As Decimal

        Cena = Konv.TxtVoDec(txtCena.Text)
        If Cena < 0 Then
            Beep() : Return False
        End If

        If bVoForma.NarZabrNamCena = "D" _
            AndAlso txtSifraArt.Text.Trim <> "" _
            AndAlso ProvPomalaCena(Cena) Then
            Msg.Por("nedozvnamcen")

            Return False
        End If

        ' bStaviNabCenaVoProd copies the purchase price into the sale price every time. Otherwise
        ' a sale price is derived only when none has been entered, so one typed by hand is kept.
        If bStaviNabCenaVoProd Then
            NabCenaVoProdCena()
        ElseIf Not ImaProdCena() Then
            PresmProdCena()
        End If

        If bVoForma.MojNar.DokCenaDevTipD = "D" Then _
            DokCenaVoDevCena()

        ' Sale price and currency conversions come first so the tax and total below use the final
        ' values.
        PresmRazlCena()
        PresmDanEdIVkupno()

        FcePresm()

        Return True
    End Function
	
    ''' <summary>
    ''' Accepts a discount only within 0 to 100. The two location and article rules below reset the
    ''' box to "0" but do not reject the exit.
    ''' </summary>
    Private Function txtRabat_Izlez() As Boolean
        Dim Rab As Decimal

        Rab = Konv.TxtVoDec(txtRabat.Text)
        If Rab < 0 OrElse Rab > 100 Then
            Msg.Por("nedprocrab") : Return False
        End If

        ' Applies only to outgoing rows ("I") when location limits exist and the current location
        ' appears in acRabatNeLokac.
        If Rab <> 0 AndAlso _
            bVoForma.RabatOgrLokacIma AndAlso _
            bVoForma.MojNar.VlIzl = "I" AndAlso _
            Array.IndexOf(bVoForma.acRabatNeLokac, bTekLokac) >= 0 Then
            txtRabat.Text = "0"
            Msg.Por("nedozvrablok", bTekLokac)
        End If

        If Rab <> 0 AndAlso _
                (TekParam.RabatArtDali = "D" OrElse TekParam.RabatArtDali = "A") AndAlso _
                bVoForma.MojNar.VlIzl = "I" AndAlso _
                bTekRabatDali <> "D" Then
            txtRabat.Text = "0" : Msg.Por("nedozvart")
        End If

        ' Rab still holds the typed value even when a rule above has set the box to "0", while the
        ' recalculations below read the box again and so use 0.
        If Rab > 0 Then VidiRabatPodelArt(False)


        ' For incoming rows ("V") with this parameter set, the sale price is derived from the
        ' discounted cost unless one already exists.
        If TekParam.OdzemiRabatPaDodajMarza = "D" _
            AndAlso bVoForma.MojNar.VlIzl = "V" _
            AndAlso Not ImaProdCena() Then
            PresmProdCena()
        End If


        If bStaviNabCenaVoProd Then NabCenaVoProdCena()

        PresmRazlCena()
        PresmDanEdIVkupno()
        FcePresm()

        Return True
    End Function
	
	
    Private Function txtPCena_Izlez() As Boolean
        PresmRazlCena()

        Return True
    End Function
	
    ''' <summary>
    ''' Acts only when the tariff code changed from bBeseSifraTar. Any refusal (tariffs locked, a
    ''' row that is not outgoing, or a code whose rate is not found) beeps and restores the previous
    ''' code.
    ''' </summary>
    Private Sub txtSifraTar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifraTar.Validated
        Dim StrSif As String
        Dim NovaOsn As Decimal

        StrSif = txtSifraTar.Text.Trim

        If bBeseSifraTar <> StrSif Then
            If bVoForma.wZabraniTarifa.Trim = "D" Then
                Beep() : txtSifraTar.Text = bBeseSifraTar : Exit Sub
            End If
            If bVoForma.MojNar.VlIzl <> "I" Then
                Beep() : txtSifraTar.Text = bBeseSifraTar : Exit Sub
            End If

            If Not NajdiProcOsnOdTar(StrSif, NovaOsn) Then
                Beep() : txtSifraTar.Text = bBeseSifraTar : Exit Sub
            End If
            ' The two-argument Stavi writes the new code and rate into the current row before
            ' PrikDodPolinja refreshes the extra fields.
            MojList.Stavi("sifra_tar", txtSifraTar.Text.Trim)
            MojList.Stavi("procosn", CStr(NovaOsn))


            PrikDodPolinja()
        End If


    End Sub
	
    Private Sub txtSifra_KatStatus_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_KatStatus.Validated
        ' The check applies only to order types listed in the comma-separated TipNarStatusVoNar.
        If bVoForma.MojNar.Sifra_Nar = "" Then Exit Sub
        If Array.IndexOf(bVoForma.TipNarStatusVoNar.Split(","c), bVoForma.MojNar.Sifra_Nar) < 0 Then Exit Sub

        ' "2" enforces the status for every direction; any other value enforces it only for the
        ' matching VlIzl. It complains and returns focus only when an article is present and the
        ' status is blank.
        If KojTipNarMoraKatStatus = "2" OrElse bVoForma.MojNar.VlIzl.ToUpper = KojTipNarMoraKatStatus Then
            If txtSifraArt.Text <> "" And txtSifra_KatStatus.Text.Trim = "" Then Msg.Por("mora-status") : txtSifra_KatStatus.Focus()
        End If
    End Sub

    ''' <summary>
    ''' The sale price is recalculated from the margin on every exit, but AzurProcMarza saves the
    ''' margin for the article only when it differs from bBeseProcMarza.
    ''' </summary>
    Private Sub txtMarza_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMarza.Validated
        Dim StrMarza As Decimal

        StrMarza = Konv.TxtVoDec(txtMarza.Text)
        PresmProdCena()
        PresmRazlCena()

        If bBeseProcMarza <> StrMarza Then
            AzurProcMarza(txtSifraArt.Text, StrMarza)
        End If
    End Sub

    Private Sub txtKolic_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKolic.Validated
    End Sub

    ''' <summary>
    ''' Computes one stored row's amounts into the ByRef outputs, which PrikSumi sums. Row amounts
    ''' are rounded to bZaokrStavkaDok digits, while tax parts are left unrounded here.
    ''' </summary>
    Private Sub IznosRed(ByRef NabIznos As Decimal, ByRef MagIznos As Decimal, ByRef MagIznosDan As Decimal, ByVal KojRed As Integer, _
            ByRef Danok1 As Decimal, ByRef Danok2 As Decimal, _
            ByRef PDanok1 As Decimal, ByRef PDanok2 As Decimal, _
            ByVal wProcKasa As Decimal, _
            ByRef wTezina As Decimal, _
            ByVal wRabatiPovekeIma As Boolean, _
            ByRef wTransPak As Decimal, _
            ByVal wSpecBO_Sys As Boolean, _
            ByRef wBO As Decimal)

        Dim Kol, Rab, Osn, Fakt As Decimal
        Dim FaktDan As Decimal
        Dim Cena As Decimal
        Dim PCena, FaktVkamp As Decimal
        Dim FaktMagDan As Decimal

        ' Cleared first so a blank row adds nothing to the transport-package total.
        wTransPak = 0

        ' A row without an article code returns all zeros. wBO is zeroed only on this path and in
        ' the wSpecBO_Sys branch.
        If Konv.ObjVoStr(MojList.Pole("sifra_art", KojRed)).Trim = "" Then
            NabIznos = 0
            MagIznos = 0
            MagIznosDan = 0
            Danok1 = 0
            Danok2 = 0
            PDanok1 = 0
            PDanok2 = 0
            wTezina = 0
            wBO = 0
            Exit Sub
        End If

        Dim StrIz As String

        StrIz = MojList.Pole("rabat", KojRed)
        If StrIz.Trim = "" Then
            Rab = 0
        Else
            Rab = CDec(StrIz)
        End If

        ' Combines the row discount with the "ucesosn" discount by multiplying the kept shares:
        ' 10% and 5% give (1 - 0.9*0.95)*100 = 14.5%.
        If wRabatiPovekeIma AndAlso Not KolicRabatRasprDali() Then
            Dim UcesOsnova As Decimal
            UcesOsnova = Konv.TxtVoDec(MojList.Pole("ucesosn", KojRed))
            Rab = (1 - (1 - Rab / 100) * (1 - UcesOsnova / 100)) * 100
        End If

        StrIz = MojList.Pole("procosn", KojRed)
        If StrIz.Trim = "" Then
            Osn = 0
        Else
            Osn = CDec(StrIz)
        End If

        Dim ProcOsnoca As Decimal

        ProcOsnoca = Osn


        ' Fakt adds tax to a net price and FaktDan removes it from a gross price, mirroring
        ' PresmDanEdIVkupno. ProcOsnoca becomes 0 when tax is unpaid, so Danok is zero while
        ' PDanok still uses Osn.
        If bVoForma.chkPlatenDDV.CheckState = CheckState.Unchecked Then
            Fakt = 1
            FaktDan = 1
            ProcOsnoca = 0
        ElseIf bVoForma.chkSoDanok.CheckState = CheckState.Checked Then
            Fakt = 1
            FaktDan = 1 + Osn / 100
        Else
            Fakt = 1 + Osn / 100
            FaktDan = 1
        End If

        ' The sale-price factors depend on whether sale prices include tax. MagIznos is always net
        ' and MagIznosDan always gross, so with Osn 18 and PCena 118 checked, MagIznos uses
        ' 118/1.18.
        If bVoForma.chkMagSoDanok.CheckState = CheckState.Checked Then
            FaktVkamp = 1 + Osn / 100
            FaktMagDan = 1
        Else
            FaktVkamp = 1
            FaktMagDan = 1 + Osn / 100
        End If

        StrIz = MojList.Pole("kolic", KojRed)
        If StrIz.Trim = "" Then
            Kol = 0
        Else
            Kol = CDec(StrIz)
        End If


        StrIz = MojList.Pole("cena", KojRed)
        If StrIz.Trim = "" Then
            Cena = 0
        Else
            Cena = CDec(StrIz)
        End If

        StrIz = MojList.Pole("pcena", KojRed)
        If StrIz.Trim = "" Then
            PCena = 0
        Else
            PCena = CDec(StrIz)
        End If

        ' Weight per unit times quantity gives the row weight returned in wTezina.
        wTezina = Konv.ObjVoDec(MojList.Pole("tezina", KojRed)) * Kol


        Dim ImaBroevi As Decimal
        ImaBroevi = Konv.TxtVoDec(MojList.Pole("imabroevi", KojRed))
        ' Package count is quantity divided by the per-package count: Kol 24 with ImaBroevi 6
        ' gives 4. A zero or missing count leaves 0 and avoids dividing by zero.
        If ImaBroevi > 0 Then
            wTransPak = Kol / ImaBroevi
        End If


        ' Rates above bGranDanok go to the first tax bucket, all others (including equal) to the
        ' second; the other bucket is zeroed.
        If Osn > bGranDanok Then
            Danok2 = 0
            PDanok2 = 0
            Danok1 = Kol * Cena * _
                (1 - Rab / 100) * _
                (1 - wProcKasa / 100) / FaktDan * _
                ProcOsnoca / 100
            PDanok1 = (Kol * PCena / FaktVkamp) * Osn / 100
        Else
            Danok1 = 0
            PDanok1 = 0
            Danok2 = Kol * Cena * _
                (1 - Rab / 100) * _
                (1 - wProcKasa / 100) / FaktDan * _
                ProcOsnoca / 100
            PDanok2 = (Kol * PCena / FaktVkamp) * Osn / 100
        End If

        NabIznos = Round(Kol * Cena * Fakt * _
            (1 - Rab / 100) * _
            (1 - wProcKasa / 100), bZaokrStavkaDok)


        MagIznos = Round(Kol * PCena / FaktVkamp, bZaokrStavkaDok)
        MagIznosDan = Round(Kol * PCena * FaktMagDan, bZaokrStavkaDok)


        ' The amount for quantity not covered by "zalx": with no cover the whole quantity counts,
        ' Kol 10 with 4 on hand gives 6, and full cover gives 0.
        If wSpecBO_Sys Then
            Dim ZalD As Decimal = Konv.TxtVoDec(MojList.Pole("zalx", KojRed))
            Dim KolBO As Decimal = 0
            If ZalD <= 0 Then
                KolBO = Kol
            ElseIf ZalD < Kol Then
                KolBO = Kol - ZalD
            End If
            wBO = Round(KolBO * Cena * Fakt * _
            (1 - Rab / 100) * _
            (1 - wProcKasa / 100), bZaokrStavkaDok)
        End If
    End Sub

    ''' <summary>
    ''' Sums every row through IznosRed and shows the document totals. Sums are rounded again after
    ''' the loop: values to the document digits, and tax to 2 decimals.
    ''' </summary>
    Private Sub PrikSumi()


        Dim KrajRed, Red As Integer

        Dim NabIznos, MagIznos, MagIznosDan As Decimal
        Dim Danok1, Danok2, PDanok1, PDanok2 As Decimal
        Dim NabVr, MagVr, NabTar1 As Decimal
        Dim NabTar2, DanokPV1, DanokPV2 As Decimal
        Dim MagDenar_SoDan As Decimal
        Dim Kasa As Decimal
        Dim RabatiPoveke As Boolean

        Dim TotTez As Decimal, wTransPak As Decimal

        Dim TotTransPak As Decimal = 0


        Dim Tez As Decimal = 0
        Dim TotBO As Decimal = 0, BO As Decimal
        Dim PakNarSys As Boolean = False


        NabVr = 0 : MagVr = 0 : MagDenar_SoDan = 0 : NabTar1 = 0
        NabTar2 = 0 : DanokPV1 = 0 : DanokPV2 = 0

        KrajRed = MojList.BrojNaRedici
        Kasa = bVoForma.MojNar.Kasa

        RabatiPoveke = RabatiPovekeIma()

        TotTez = 0
        BO = 0

        If TekParam.PakNarSys = "D" AndAlso bVoForma.PodTipNar = "K" Then
            PakNarSys = True
        End If


        ' Rows are numbered from 1 to BrojNaRedici.
        For Red = 1 To KrajRed

            IznosRed(NabIznos, MagIznos, MagIznosDan, Red, _
                Danok1, Danok2, PDanok1, PDanok2, Kasa, TotTez, RabatiPoveke, wTransPak, PakNarSys, BO)

            NabVr = NabVr + NabIznos
            MagVr = MagVr + MagIznos
            MagDenar_SoDan = MagDenar_SoDan + MagIznosDan
            NabTar1 = NabTar1 + Danok1
            NabTar2 = NabTar2 + Danok2
            DanokPV1 = DanokPV1 + PDanok1
            DanokPV2 = DanokPV2 + PDanok2
            Tez = Tez + TotTez
            TotTransPak = TotTransPak + wTransPak
            TotBO = TotBO + BO
        Next

        NabVr = Round(NabVr, bZaokrSumaDok)
        MagVr = Round(MagVr, bZaokrSumaDokInterna)
        NabTar1 = Round(NabTar1, 2)
        NabTar2 = Round(NabTar2, 2)
        DanokPV1 = Round(DanokPV1, 2)
        DanokPV2 = Round(DanokPV2, 2)
        TotBO = Round(TotBO, bZaokrSumaDok)


        ' With PakNarSys the BO amount is shown separately and subtracted from the purchase total.
        If PakNarSys Then
            lblBO.Text = TotBO.ToString(bSumaFormat)
            lblNabVr.Text = (NabVr - TotBO).ToString(bSumaFormat)
        Else
            lblNabVr.Text = NabVr.ToString(bSumaFormat)
        End If

        ' MagDenar_SoDan is shown without being rounded at sum level.
        If bVoForma.chkMagSoDanok.CheckState = CheckState.Checked Then
            lblMagVr.Text = MagDenar_SoDan.ToString(bSumaFormat)
        Else
            lblMagVr.Text = MagVr.ToString(bSumaFormat)
        End If

        lblIznosDanok.Text = (NabTar1 + NabTar2).ToString(bSumaFormat)
        lblIznosTar1.Text = NabTar1.ToString(bSumaFormat)
        lblIznosTar2.Text = NabTar2.ToString(bSumaFormat)

        ' With PrikTezStavka "D" the tax-total label is overwritten by the weight total, and the
        ' package label is cleared when no packages were counted.
        If bVoForma.PrikTezStavka = "D" Then
            lblIznosDanok.Text = BazaArtikl.PresmTezinaZaPrikaz(Tez).ToString("0.00")

            If TotTransPak > 0 Then
                lblTransPak.Text = TotTransPak.ToString(bSumaFormat)
            Else
                lblTransPak.Text = ""
            End If
        End If

    End Sub
	
    ''' <summary>
    ''' Caches formats, rounding digits and the tax threshold from the order and parameters.
    ''' PrikSumi, IznosRed and the edit checks read these fields, so they must be set first.
    ''' </summary>
    Private Sub PostaviNumParam()
        txtCena.PostaviFormat(2, 5, 100000000, bCenaFormat)
        txtPCena.PostaviFormat(2, 5, 100000000, bPCenaFormat)
        txtKolic.PostaviFormat(0, TekParam.KDec, 99999999, bKolicFormat)

        txtPakuv.PostaviFormat(0, 1, 9999999, bPakuvFormat)

        txtAltKolic.PostaviFormat(0, 3, 9999999)
        txtKolicBO.PostaviFormat(0, 3, 9999999)

        bSumaFormat = NumTextBox.NajdiFormat(2, 2)
        bZaokrPCena = TekParam.ZaokrPcena

        bGranDanok = bVoForma.MojNar.GranDanok

        bZaokrSumaDok = bVoForma.MojNar.ZaokrSumaDok
        bZaokrSumaDokInterna = bVoForma.MojNar.ZaokrSumaDokInterna
        bZaokrStavkaDok = bVoForma.MojNar.ZaokrStavkaDok
    End Sub
	
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean


        PresmRazlCena()

        ' The edit fields are stored into row OdRed and ZapisiFceAkoTreba runs before any check,
        ' so a later False return leaves these values in the list.
        MojList.Stavi("sifra_tar", OdRed, txtSifraTar.Text)
        MojList.Stavi("procosn", OdRed, lblProcOsn.Text)

        MojList.Stavi("imemat", OdRed, bVoForma.SlobTekstUsl.Text)
        MojList.Stavi("tezina", OdRed, Math.Round(bTekTezina, 3).ToString)
        MojList.Stavi("imabroevi", OdRed, bTekImaBroevi.ToString)


        Dim StrSi As String
        Dim KolicNar As Decimal, KolicBO As Decimal
        Dim StatusRed As Integer

        StrSi = txtSifraArt.Text.Trim
        StatusRed = 0
        MojList.RStatus("rstatus", StatusRed)

        MojList.PostaviBoja(StatusRed)

        ZapisiFceAkoTreba()

        ' BO quantity may not be negative or exceed the ordered quantity. Those cases reject the
        ' row.
        If StrSi <> "" AndAlso bVoForma.MojNar.DaliBO = "D" Then
            KolicNar = Konv.TxtVoDec(txtKolic.Text()) : KolicBO = Konv.TxtVoDec(txtKolicBO.Text())
            If KolicNar < 0 OrElse KolicBO < 0 Then

                Msg.Por("nedoznegkol") : Return False
            End If
            If KolicBO > KolicNar Then
                Msg.Por("odlkolnar") : Return False
            End If

            ' Compares the delivered part with stock minus reserved, with a 0.000001 tolerance:
            ' stock 10, reserved 3, ordered 9, BO 1 gives 8 > 7. It only beeps, plus a message
            ' when none of the listed flags allow shortage, and never rejects.
            If CDbl(KolicNar - KolicBO) > CDbl(Konv.TxtVoDec(lblTekSost.Text()) - Konv.TxtVoDec(lblTekRez.Text())) + 0.000001 Then
                Beep()
                If bVoForma.MojNar.VlIzl <> "V" AndAlso _
                    TekParam.DM5 <> "D" AndAlso Not TekParam.UpMal AndAlso bVoForma.ZalNegPakSys <> "D" AndAlso _
                    bVoForma.MojNar.DozvNeg <> "D" _
                    Then Msg.Kazi("nedovolna-zaliha")
            End If
        End If


        If ProvDecimKolic() = False Then
            Msg.Por("nedozvdeckol") : Return False
        End If

        ' A negative price, or a zero price under "Z", always rejects. Under "N" a zero price is
        ' kept only when Msg.Norrelor returns True.
        If bVoForma.MozeC0Izlez = "N" OrElse bVoForma.MozeC0Izlez = "Z" Then
            If bVoForma.MojNar.VlIzl = "I" Then
                Dim Cena As Decimal
                Cena = Konv.TxtVoDec(txtCena.Text)
                If Cena <= 0 AndAlso txtSifraArt.Text.Trim <> "" Then
                    If Cena < 0 OrElse bVoForma.MozeC0Izlez = "Z" Then
                        Msg.Kazi("nema-cena")
                        Return False
                    ElseIf Not Msg.Norrelor("nema-cena", DaNe.Ne, True) Then
                        Return False
                    End If
                End If
            End If
        End If
        If bVoForma.MozeC0Vlez = "N" OrElse bVoForma.MozeC0Vlez = "Z" Then
            If bVoForma.MojNar.VlIzl = "V" Then
                Dim Cena As Decimal
                Cena = Konv.TxtVoDec(txtCena.Text)
                If Cena <= 0 AndAlso txtSifraArt.Text.Trim <> "" Then
                    If Cena < 0 OrElse bVoForma.MozeC0Vlez = "Z" Then
                        Msg.Kazi("nema-cena")
                        Return False
                    ElseIf Not Msg.Norrelor("nema-cena", DaNe.Ne, True) Then
                        Return False
                    End If
                End If
            End If
        End If

        Dim Kolic As Decimal = Konv.TxtVoDec(txtKolic.Text)

        ' A negative quantity always fails here, while zero is allowed for Obrazec "P" or when
        ' NarPoAsortSpec is "D". With DM5 or UpMal set, no quantity message is given.
        If StrSi <> "" AndAlso Kolic <= 0 Then

            If Kolic <> 0 OrElse (bVoForma.MojNar.Obrazec <> "P" AndAlso bVoForma.NarPoAsortSpec <> "D") Then

                If TekParam.DM5 <> "D" AndAlso Not TekParam.UpMal Then
                    Msg.Kazi("nema-kolic")
                    If TekParam.DM5 <> "D" AndAlso Not TekParam.UpMal Then Return False
                End If
            End If
        End If

        If StrSi <> "" Then

            ' With DM5 or UpMal set, ProverkiDM5 makes the final decision for rows with an
            ' article.
            If TekParam.DM5 = "D" OrElse TekParam.UpMal Then

                If ProverkiDM5(StrSi, Konv.TxtVoDec(txtKolic.Text)) = False Then
                    Return False
                End If

            End If
        End If


        Return True
    End Function
	
    ''' <summary>
    ''' For one firm code, quantities in "KUT" or "PAR" must be whole: 2.5 rounds to 2, differs, and
    ''' fails. All other cases pass.
    ''' </summary>
    Private Function ProvDecimKolic() As Boolean
        If TekParam.KojaFirma = "CALNOREL" Then
            Dim Enota As String
            Dim Kolic As Decimal

            Enota = txtEdMera.Text.Trim.ToUpper
            If Enota = "KUT" OrElse Enota = "PAR" Then
                Kolic = Konv.TxtVoDec(txtKolic.Text)
                If Round(Kolic, 0) <> Kolic Then Return False
            End If
        End If

        Return True
    End Function
	
    ''' <summary>
    ''' A row counts as empty when past the last row, without an article, or with a quantity within
    ''' 0.0000001 of zero.
    ''' </summary>
    Private Function DaliEPrazenRed(ByVal KojRed As Integer) As Boolean

        If KojRed > MojList.BrojNaRedici Then Return True

        Dim StrS As String

        StrS = MojList.Pole("sifra_art", KojRed)
        If StrS.Trim = "" Then Return True

        Dim Kolic As Decimal

        Kolic = Konv.TxtVoDec(MojList.Pole("kolic", KojRed))

        If Math.Abs(Kolic) < 0.0000001 Then Return True

        Return False
    End Function
    ''' <summary>
    ''' Builds the right-click menu once and shares the same instance across eight edit boxes. The
    ''' two stock items are added only when the privilege check does not return "D".
    ''' </summary>
    Private Sub SrediDesnoMeni()
        Dim MiColl As Menu.MenuItemCollection

        With DesnoMeni
            MiColl = .MenuItems
            MiColl.Add(New MenuItem("Kartica", _
                New EventHandler(AddressOf PrikKartica)))
            MiColl.Add(New MenuItem("Kartica za komintent", _
                New EventHandler(AddressOf PrikSpecKart)))

            If TekKorisnik.ProvPrivKonceptDefNe(Korisnik.PrivKoncept.ZabraniPreglTekZal) <> "D" Then
                MiColl.Add(New MenuItem("Zaliha", _
                    New EventHandler(AddressOf PrikZaliha)))
                MiColl.Add(New MenuItem("Zaliha po org.ed", _
                    New EventHandler(AddressOf PrikSiteOeZaliha)))
            End If

            MiColl.Add(New MenuItem("Prikaz fiksni ceni", _
                New EventHandler(AddressOf PrikFce)))

            MiColl.Add(New MenuItem("Prebaraj po sifra artikl", _
                New EventHandler(AddressOf NajdiArtiklPoSifra)))

            MiColl.Add(New MenuItem("Odi na stavka br.", _
                New EventHandler(AddressOf OdiNaStavka)))

            MiColl.Add(New MenuItem("Sloboden tekst", _
                New EventHandler(AddressOf OdiVoSlobTekst)))
        End With

        MiColl = Nothing

        txtSifraArt.ContextMenu = DesnoMeni
        txtImeArt.ContextMenu = DesnoMeni
        txtEdMera.ContextMenu = DesnoMeni
        txtKolic.ContextMenu = DesnoMeni
        txtCena.ContextMenu = DesnoMeni
        txtRabat.ContextMenu = DesnoMeni
        txtPCena.ContextMenu = DesnoMeni
        txtPakuv.ContextMenu = DesnoMeni
    End Sub

End Class
