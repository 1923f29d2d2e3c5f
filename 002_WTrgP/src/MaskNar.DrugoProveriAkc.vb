' Keeps the order header in step with the form. Each Validated handler copies its control into
' MojNar and triggers follow-up work: a customer change reloads objects, prices, weekly sales and
' the balance label, and an object change pulls the commercialist and price-list customer. The
' Enter handlers store the previous value in the bBese fields, and the Validated handlers later
' compare against it to detect a change or undo an edit. DrugoProveriAkc is an ordered chain of
' checks run before the order is accepted. It applies discounts, saves the items into MojNar and
' computes totals, then tests required fields, item rules and the customer's credit limit.
Option Strict Off
Option Explicit On 
Imports VB = Microsoft.VisualBasic
Imports ADODB
Partial Public Class MaskNar
	Inherits WTrgP.MaskOpst
#Region "Izvorni nastani presmetani od staro"

	Private Sub txtSifra_kup_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSifra_kup.Validated
		Dim KakovKup As String
		Dim b As Boolean
		Dim TCeniKupac As String = ""
		Dim DopInfo As String = ""
        Dim prethCena, prethRab As Decimal
		' A non-blank default customer code overrides whatever was typed, so the field always ends
		' up holding the default.
		If Zemi.DefSifKup.Trim <> "" Then
			txtSifra_kup.Text = Zemi.DefSifKup
		End If
		With MojNar
			.Sifra_Kup = txtSifra_kup.Text
			' A blank customer on a record that is already defined triggers a warning, unless
			' OdiVo_Sifra_Dok_Sifra_Za is "3". NeVnesenKom(True) asks a question, and focus
			' returns to the field only when the user answers no.
			If .Sifra_Kup.Trim = "" AndAlso .SostObj <> SostDataObj.Nedefiniran AndAlso .OdiVo_Sifra_Dok_Sifra_Za <> "3" Then
				If Not NeVnesenKom(True) Then
					txtSifra_kup.Focus()
				End If
			End If
			KakovKup = .Sifra_Kup.Trim
			If KakovKup <> "" Then
				b = True
				' b is False when the code equals bBeseSifraKup, meaning the customer did not
				' change. It is passed to ZemiListaObj and also decides whether weekly sales are
				' refilled further down.
				If KakovKup = bBeseSifraKup Then
					b = False
				End If
				' With a default customer, the object list is built around Zemi.MojaOrgEd and that
				' record is then selected. Otherwise the order's current Sifra_Obj is used.
				If Zemi.DefSifKup.Trim <> "" Then
					ZemiListaObj(.Sifra_Kup, Zemi.MojaOrgEd, b, TCeniKupac, DopInfo)
	                lstObj.OdberiZapis(Zemi.MojaOrgEd, False)
				Else
					ZemiListaObj(.Sifra_Kup, .Sifra_Obj, b, TCeniKupac, DopInfo)
				End If
	            lbltxtGarancija.Text = PresmGaranc(.Sifra_Kup).ToString
				' A TCeniKupac of N or B on an issuing (VlIzl "I") document either only warns,
				' when SifAvtoDel is "D", or rejects the customer by clearing both the record code
				' and the text box.
				If TCeniKupac = "N" OrElse TCeniKupac = "B" Then
					If .VlIzl = "I" Then
						If TekParam.SifAvtoDel = "D" Then
							Msg.Por("nedozvlkom")
						Else
							Msg.Por("nedozisp")
							.Sifra_Kup = "" ' ne!! So "" se cisti zapis
							txtSifra_kup.Text = ""
						End If
					End If
				End If
	            NapolniOsnUslProd()
				' The text box is checked again because the rejection above may have cleared it.
				' In that case the weekly sales refill is skipped.
				If b AndAlso txtSifra_kup.Text.Trim <> "" Then
	                MatStavki.NapolniNedelnaProd(txtSifra_kup.Text.Trim, MojNar.Sifra_oe, MojNar.Sifra_Nar, txtFloatingWait, txtSifra_kup)
				End If
			End If
		End With
		' Modes D, G and O show the balance as soon as the customer is entered. Any other mode
		' leaves the label untouched.
		If bPrikSaldoVednas = "D" OrElse bPrikSaldoVednas = "G" OrElse bPrikSaldoVednas = "O" Then
			If MojNar.Sifra_Kup <> "" Then
				' AndAlso binds tighter than OrElse, so the test reads ((mode<>G OrElse
				' per-division) AndAlso mode<>O) OrElse limit<>0. D therefore always shows the
				' balance, G needs a per-division limit or a non-zero limit, and O needs a
				' non-zero limit.
				If (bPrikSaldoVednas <> "G" OrElse SegaImaLimitPoDiv) AndAlso bPrikSaldoVednas <> "O" OrElse SegaKomintLimit <> 0 Then
					If SegaImaLimitPoDiv Then
						' With per-division limits, SaldoKup also receives TolerDenaSaldoDosp.
						Call UnvFin.SaldoKup(txtSifra_kup.Text.Trim, False, prethCena, prethRab, TolerDenaSaldoDosp)
					Else
						Call UnvFin.SaldoKup(txtSifra_kup.Text.Trim, False, prethCena, prethRab)
					End If
					' In G mode with per-division limits, the label shows prethRab after "Dosp:".
					' Without them it shows prethCena followed by the limit.
					If bPrikSaldoVednas = "G" Then
						If SegaImaLimitPoDiv Then
							lbltxtSaldo.Text = "Dosp:" & prethRab.ToString
							lbltxtSaldo.BackColor = System.Drawing.Color.HotPink
						Else
							lbltxtSaldo.Text = prethCena.ToString & " (L:" & SegaKomintLimit.ToString & ")"
							lbltxtSaldo.BackColor = System.Drawing.Color.HotPink
						End If
					ElseIf bPrikSaldoVednas = "O" Then
						lbltxtSaldo.Text = prethRab.ToString & " (L:" & SegaKomintLimit.ToString & ")"
						lbltxtSaldo.BackColor = System.Drawing.Color.HotPink
					Else
						' In D mode, prethCena 1000 and prethRab 200 give "1000 (200)" in pink.
						' prethRab 0 with prethCena 500 gives yellow. Otherwise the label takes
						' lblSaldo's color.
						lbltxtSaldo.Text = prethCena.ToString & " (" & prethRab.ToString & ")"
						If prethRab > 0 Then
							lbltxtSaldo.BackColor = System.Drawing.Color.HotPink
						ElseIf prethCena > 0 Then
							lbltxtSaldo.BackColor = System.Drawing.Color.Yellow
						Else
							lbltxtSaldo.BackColor = lblSaldo.BackColor
						End If
					End If
				Else
					lbltxtSaldo.Text = ""
					lbltxtSaldo.BackColor = lblSaldo.BackColor
				End If
			Else
				lbltxtSaldo.Text = ""
				lbltxtSaldo.BackColor = lblSaldo.BackColor
			End If
		End If
		' For PodTipNar "V" with customer tender prices, the tender prices are reapplied to
		' existing items. The items are then rewound and reloaded through MojNar, and focus moves
		' to txtIdentif_br.
		If PodTipNar = "V" AndAlso SegaCeniKomintTend Then
			If MatStavki.ImaBaremEdenArtiklPriblizno Then
				MatStavki.StaviTendCeni()
				MatStavki.StavkiOdPocetok()
				MojNar_DodeliOdObj()
				MatStavki.ZemiStavkiOdObj(MojNar)
				Me.ActiveControl = txtIdentif_br
			End If
		End If
	End Sub
	
	''' <summary>
	''' Stores the object code so lstObj_Validated can tell whether the selection changed.
	''' </summary>
	Private Sub lstObj_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstObj.Enter
		bBeseSifraObj = MojNar.Sifra_Obj
	End Sub
	
	Protected Sub lstObj_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstObj.Validated
		Dim checkIfNotEmpty As Boolean = True
		Dim greska As Greski
		Dim kObj As BazaKObj
		Dim szPat As String
		Dim kKoment As BazaKomint
		If Zemi.DefSifKup.Trim <> "" Then
            lstObj.OdberiZapis(Zemi.MojaOrgEd, False)
		End If
		' Comparing Visible to checkIfNotEmpty amounts to Visible = True. With ZabrObjNula "D", a
		' selection of "0" converts to 0, so the selection is reset and focus returns before
		' anything is stored into MojNar.
		If txtSifra_kup.Text.Trim <> "" AndAlso lstObj.Visible = checkIfNotEmpty Then
			If ZabrObjNula = "D" AndAlso Konv.TxtVoInt(lstObj.SelektiranaSifra) = 0 Then
				Msg.Por("ZabrObjektNula")
                lstObj.OdberiZapis("", False)
				lstObj.Focus()
				Exit Sub
			End If
		End If
		MojNar.Sifra_Obj = lstObj.SelektiranaSifra
		' The object record is read only when the commercialist comes from the customer on an
		' issuing document, or when KObjZemiOdDrCen is "D". With KObjZemiOdDrCen "D" it is reread
		' on every validation, not just on a new record or a changed object.
		If (KomercOdKom = "D" AndAlso MojNar.VlIzl = "I") OrElse KObjZemiOdDrCen = "D" Then
			If MojNar.SostObj = SostDataObj.DefiniranNov OrElse MojNar.Sifra_Obj <> bBeseSifraObj OrElse KObjZemiOdDrCen = "D" Then
				kObj = New BazaKObj
				If kObj.Podigni(MojNar.Sifra_Kup, MojNar.Sifra_Obj, PodigniOpcii.Postoecki, greska) Then
					If KomercOdKom = "D" AndAlso MojNar.VlIzl = "I" Then
						' The commercialist is taken from the object, falling back to the
						' customer's when blank. Calling txtSifra_pat_Validated with a Nothing
						' sender stores the value without moving focus.
						szPat = kObj.Sifra_Pat.Trim
						If szPat = "" Then
							kKoment = New BazaKomint
							If kKoment.Podigni(MojNar.Sifra_Kup, PodigniOpcii.Postoecki, greska) Then
								szPat = kKoment.Sifra_pat.Trim
							End If
						End If
						txtSifra_Pat.Text = szPat
						txtSifra_pat_Validated(Nothing, Nothing)
					End If
					If KObjZemiOdDrCen = "D" Then
						' Keeps the object's price-list customer code in KObjSifraKupCen.
						KObjSifraKupCen = kObj.Sifra_Kup_Cenov
					End If
				End If
			End If
		End If
	End Sub
	
	Private Sub txtSifra_pat_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSifra_Pat.Validated
		MojNar.Sifra_Pat = txtSifra_Pat.Text
		' The Nothing test separates a direct code call from a real UI validation. Only the latter
		' moves focus to the item article field.
		If PodTipNar = "S" And Not sender Is Nothing Then
			Me.ActiveControl = MatStavki.txtSifraArt
		End If
	End Sub
	
	Private Sub txtKojaSmetka_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtKojaSmetka.Validated
		MojNar.KojaSmetka = txtKojaSmetka.Text
	End Sub
	
	Private Sub txtIdentif_br_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtIdentif_br.Validated
		MojNar.Identif_Br = txtIdentif_br.Text
		' NorrelorFix "N" or "Z" only sets whether the fixed-price buttons are enabled. Any other
		' value enables them and asks for a price column. ProcitavFiksniSega then suppresses
		' repeated asking when ForsBTekC is "D".
		If PrasajFiksni Then
			If MojNar.NorrelorFix = "N" Then
				MatStavki.DozvBtnFix(True)
			ElseIf MojNar.NorrelorFix = "Z" Then
				MatStavki.DozvBtnFix(False)
			Else
				MatStavki.DozvBtnFix(True)
				If ProcitavFiksniSega Then Exit Sub
				PrasajFiksniCeni()
				If TekParam.ForsBTekC = "D" Then
					ProcitavFiksniSega = True
				End If
			End If
		End If
	End Sub
	
	Private Sub txtSmena_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSmena.Validated
		If bNarSamoDat = "D" Then
			MojNar.Smena = txtSmena.Text
			Me.ActiveControl = MatStavki.txtSifraArt
		End If
	End Sub

    ''' <summary>
    ''' Asks the user which price column the order items use. It exits at once when no fixed columns
    ''' are configured (CeniFixKolku &lt;= 0) or the document is not issuing.
    ''' </summary>
    Public Sub PrasajFiksniCeni()
        If TekParam.CeniFixKolku <= 0 OrElse MojNar.VlIzl <> "I" Then Exit Sub
        Dim OpcGrupa() As String
        Dim PovratenKod As Integer
        ' The code follows the checked button. Fixed columns are numbered 1..n, the base price
        ' n+1, the invoice price n+2 and the special price n+3, where n is CeniFixKolku. If no
        ' button is checked, the code stays 0.
        If MatStavki.btnCena1.Checked Then
            PovratenKod = 1
        ElseIf MatStavki.btnCena2.Checked Then
            PovratenKod = 2
        ElseIf MatStavki.btnCena3.Checked Then
            PovratenKod = 3
        ElseIf MatStavki.btnCena0.Checked Then
            PovratenKod = TekParam.CeniFixKolku + 1
        ElseIf MatStavki.btnFakturna.Checked Then
            PovratenKod = TekParam.CeniFixKolku + 2
        ElseIf MatStavki.btnSpeCena.Checked Then
            PovratenKod = TekParam.CeniFixKolku + 3
        End If
        ' Lists for PodTipNar "K" leave out the base price (CenaNaslov0) when n is 1 to 3. A count
        ' above 3 falls through to the Else branch, which offers only CenaNaslov0.
        If PodTipNar = "K" Then
            If TekParam.CeniFixKolku = 3 Then
                OpcGrupa = New String() {TekParam.CenaNaslov1, TekParam.CenaNaslov2, TekParam.CenaNaslov3}
            ElseIf TekParam.CeniFixKolku = 2 Then
                OpcGrupa = New String() {TekParam.CenaNaslov1, TekParam.CenaNaslov2}
            ElseIf TekParam.CeniFixKolku = 1 Then
                OpcGrupa = New String() {TekParam.CenaNaslov1}
            Else
                OpcGrupa = New String() {TekParam.CenaNaslov0}
            End If
        Else
            If TekParam.CeniFixKolku = 3 Then
                OpcGrupa = New String() {TekParam.CenaNaslov1, TekParam.CenaNaslov2, TekParam.CenaNaslov3, TekParam.CenaNaslov0}
            ElseIf TekParam.CeniFixKolku = 2 Then
                OpcGrupa = New String() {TekParam.CenaNaslov1, TekParam.CenaNaslov2, TekParam.CenaNaslov0}
            ElseIf TekParam.CeniFixKolku = 1 Then
                OpcGrupa = New String() {TekParam.CenaNaslov1, TekParam.CenaNaslov0}
            Else
                OpcGrupa = New String() {TekParam.CenaNaslov0}
            End If
        End If
        ' The invoice entry lands at position n+2 of the list and the special entry after it.
        ' Without the invoice entry, "---" fills that slot so the special price still sits at n+3.
        ' For example, n=2 gives {1, 2, 0, "---", "Spec."}.
        If TekParam.FakturnaSifrovnik = "D" Then
            ReDim Preserve OpcGrupa(UBound(OpcGrupa) + 1)
            OpcGrupa(UBound(OpcGrupa)) = ImeCenaFakturna
            If TekParam.SpeCenaSifrovnik = "D" Then
                ReDim Preserve OpcGrupa(UBound(OpcGrupa) + 1)
                If TekParam.CenaNaslovSpe.Trim = "" Then
                    OpcGrupa(UBound(OpcGrupa)) = "Spec."
                Else
                    OpcGrupa(UBound(OpcGrupa)) = TekParam.CenaNaslovSpe
                End If
            End If
        Else
            If TekParam.SpeCenaSifrovnik = "D" Then
                ReDim Preserve OpcGrupa(UBound(OpcGrupa) + 1)
                OpcGrupa(UBound(OpcGrupa)) = "---"
                ReDim Preserve OpcGrupa(UBound(OpcGrupa) + 1)
                If TekParam.CenaNaslovSpe.Trim = "" Then
                    OpcGrupa(UBound(OpcGrupa)) = "Spec."
                Else
                    OpcGrupa(UBound(OpcGrupa)) = TekParam.CenaNaslovSpe
                End If
            End If
        End If
        If Izbor.OpciiGrp("koi-fix-ceni", OpcGrupa, PovratenKod) Then
            ' Because "K" lists have no base-price entry, any pick past the fixed columns is
            ' shifted up by one. With n=2 and an invoice entry, pick 3 becomes 4 = n+2, which
            ' selects btnFakturna.
            If PodTipNar = "K" AndAlso TekParam.CeniFixKolku > 0 AndAlso _
                    PovratenKod > TekParam.CeniFixKolku Then
                PovratenKod += 1
            End If
            If PovratenKod = TekParam.CeniFixKolku + 1 Then
                MatStavki.btnCena0.Checked = True
            ElseIf PovratenKod = 1 Then
                MatStavki.btnCena1.Checked = True
            ElseIf PovratenKod = 2 Then
                MatStavki.btnCena2.Checked = True
            ElseIf PovratenKod = 3 Then
                MatStavki.btnCena3.Checked = True
            ElseIf PovratenKod = TekParam.CeniFixKolku + 2 Then
                MatStavki.btnFakturna.Checked = True
            ElseIf PovratenKod = TekParam.CeniFixKolku + 3 Then
                MatStavki.btnSpeCena.Checked = True
            End If
        End If
        ' FiksniCeniResi receives the final code. If the dialog returned False, that is still the
        ' code taken from the checked button.
        If FixniCeniNar = "D" Then FiksniCeniResi(PovratenKod)

    End Sub

	
	''' <summary>
	''' PresmDospevanje is passed True for edits to the document date or the term and False for an
	''' edited due date. Rok is read from txtRok after the recalculation.
	''' </summary>
	Private Sub txtDatum_dok_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDatum_dok.Validated
		PresmDospevanje(True)
		MojNar.Datum_dok = txtDatum_dok.Value
	End Sub

	Private Sub txtRok_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtRok.Validated
		PresmDospevanje(True)
		MojNar.Rok = Konv.TxtVoInt(txtRok.Text)
	End Sub

	Private Sub txtDatum_dosp_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDatum_dosp.Validated
		PresmDospevanje(False)
		MojNar.Rok = Konv.TxtVoInt(txtRok.Text)
	End Sub
	
	Private Sub txtUces_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtUces.Validated
		MojNar.Uces = Konv.TxtVoDec(txtUces.Text)
		' Discounts are pushed to items only when there are no customer-article conditions, the
		' value differs from the one stored on Enter, and at least one item exists. When items
		' have several discounts and PovRabatiVoGrid is not "2", the new discount is applied
		' without asking.
		If Not MojPodelArtKomUsl.ImaUslovi AndAlso MojNar.Uces <> bBeseUces AndAlso MatStavki.ImaBaremEdenArtiklPriblizno Then
			If MatStavki.RabatiPovekeIma Then
				If PovRabatiVoGrid = "2" Then
					If Msg.Norrelor("rabat-na-site", DaNe.Da) Then
						MatStavki.PostaviRabat(MojNar.Uces)
					End If
				Else
					MatStavki.PostaviRabat(MojNar.Uces)
				End If
			Else
				If Msg.Norrelor("rabat-na-site", DaNe.Da) Then
					MatStavki.PostaviRabat(MojNar.Uces)
				End If
			End If
		End If
	End Sub
	
	Private Sub txtKasa_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtKasa.Validated
		MojNar.Kasa = Konv.TxtVoDec(txtKasa.Text)
	End Sub
	
	Private Sub chkMagSoDanok_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMagSoDanok.Validated
		' When MagCenaDozvDanOpc is "N" the checkbox is locked: any change beeps and reverts to
		' the state stored on Enter. Otherwise the state is stored as "D" or "N".
		If TekParam.MagCenaDozvDanOpc = "N" Then
			If bBeseMagSoDanok <> chkMagSoDanok.Checked Then
				Beep()
				chkMagSoDanok.Checked = bBeseMagSoDanok
				Msg.Por("OpcNeMoze")
			End If
		Else
			If chkMagSoDanok.Checked Then
				MojNar.DanMagCena = "D"
			Else
				MojNar.DanMagCena = "N"
			End If
		End If
		Me.ActiveControl = MatStavki.txtSifraArt
	End Sub
	Private Sub chkPlatenDDV_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkPlatenDDV.Validated
		' Checked gives a blank Kod_Danok and unchecked gives "C". DrugoProveriAkc applies the
		' same mapping for OfertaKlauzula.
		If chkPlatenDDV.Checked Then
			MojNar.Kod_Danok = ""
		Else
			MojNar.Kod_Danok = "C"
		End If
		Me.ActiveControl = MatStavki.txtSifraArt
	End Sub
	Private Sub chkSoDanok_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSoDanok.Validated
		' Same lock-and-revert rule as the warehouse-price checkbox, here controlled by
		' DokCenaDozvDanOpc and bBeseDokSoDanok.
		If DokCenaDozvDanOpc = "N" Then
			If bBeseDokSoDanok <> chkSoDanok.Checked Then
				Beep()
				chkSoDanok.Checked = bBeseDokSoDanok
				Msg.Por("OpcNeMoze")
			End If
		Else
			If chkSoDanok.Checked Then
				MojNar.DanDokCena = "D"
			Else
				MojNar.DanDokCena = "N"
			End If
		End If
		Me.ActiveControl = MatStavki.txtSifraArt
    End Sub
    Private Sub ChkSoDanok_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSoDanok.Enter
        bBeseDokSoDanok = chkSoDanok.Checked
    End Sub
    Private Sub ChkMagSoDanok_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMagSoDanok.Enter
        bBeseMagSoDanok = chkMagSoDanok.Checked
    End Sub
    Private Sub txtUces_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtUces.Enter
        bBeseUces = Konv.TxtVoDec(txtUces.Text)
    End Sub
    ''' <summary>
    ''' Hooks Pole_Enter onto text boxes in the two group boxes. Calling it again would attach the
    ''' handler a second time.
    ''' </summary>
    Private Sub DodajHandleri()
        DodajHandleriBlok(grboxOsn)
        DodajHandleriBlok(grboxEkst)
    End Sub
    Protected Sub DodajHandleriBlok(ByVal MojBlok As Control)
        Dim Temp As Control
        ' Only direct children are scanned, so an OpstTextBox nested inside another container
        ' inside the block gets no handler.
        For Each Temp In MojBlok.Controls
            If TypeOf Temp Is OpstTextBox Then
                AddHandler Temp.Enter, New System.EventHandler(AddressOf Pole_Enter)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Entering any hooked header field asks MatStavki to step back from item entry.
    ''' </summary>
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        MatStavki.ProbajNazadStavki()
    End Sub

#End Region 'Izvorni

#Region "Usni nastani"

    ''' <summary>
    ''' Runs the checks in a fixed order and returns False at the first failure. Split or realized
    ''' orders also cancel the action through Ponisti_Akc(True).
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim checkTrue As Boolean = True
        If UnvNarForm.DaliPodelenaNaracka(MojNar.NarID) = checkTrue Then
            Msg.Por("nar-izmPodel-ne")
            Ponisti_Akc(True)
            Return False
        End If
        If UnvNarForm.DaliRealiziranaNaracka(MojNar.NarID) = checkTrue Then
            Msg.Por("nar-izmReal-ne")
            Ponisti_Akc(True)
            Return False
        End If

        Dim i As Integer
        Dim SoDanok As String
        Dim MagCena As String
        Dim OfertaKlauzula As String
        Dim MojRez As String
        ' Refuses the order when it differs from the articles scanned for it. MojRez supplies the
        ' detail text for the message.
        If UnvNarForm.ProveriRazlikiSoSkeniraniArtikalPoNaracka(MojNar.NarID, MojNar.Stavki, MojRez) = checkTrue Then
            Msg.Por("m-izbrisanskenart", MojRez)
            Return False
        End If

        If chkSoDanok.CheckState = CheckState.Checked Then SoDanok = "D" Else SoDanok = "N"
        If chkMagSoDanok.CheckState = CheckState.Checked Then MagCena = "D" Else MagCena = "N"
        If chkPlatenDDV.CheckState = CheckState.Checked Then OfertaKlauzula = "" Else OfertaKlauzula = "C"
        ' Discounts are applied and the items saved into MojNar before the status check, the
        ' perfume split and the totals, since those work from MojNar's items.
        MatStavki.PrimeniUsnUslRabatAkoTreba(MojNar)
        MatStavki.PrimeniKolicRabatAkoTreba(MojNar)
        'TUKA OVA E ZA RABATOT PO SPECIFIC. GRUPA
        MatStavki.RabatSpecGrupa()
        MatStavki.ZacuvajStavkiVoObj(MojNar, OfertaKlauzula)
        ' TipNarStatusVoNar is a comma list of order codes matched exactly. For example, "A,B"
        ' checks item status only when Sifra_Nar is "A" or "B".
        If System.Array.IndexOf(TipNarStatusVoNar.Split(","c), MojNar.Sifra_Nar) >= 0 Then
            If Not MatStavki.ProveriStatusVoStavki(MojNar.Stavki) Then
                Return False
            End If
        End If
        If SpecParfim = "D" AndAlso PodTipNar = "K" AndAlso Not MatStavki.SpecParfimPodeli(MojNar, bacSpecNar1, bacSpecNar2, bacSpecNar3) Then Return False
        ' Totals are computed here because the credit-limit check below reads MojNar.Toc200.
        MojNar.NajdiSmestiZbirovi(SoDanok, MagCena, OfertaKlauzula)
        ' A missing customer only shows a message through NeVnesenKom(False), and the order is
        ' refused.
        If MojNar.Sifra_Kup.Trim = "" AndAlso MojNar.OdiVo_Sifra_Dok_Sifra_Za <> "3" Then
            Call NeVnesenKom(False)
            Return False
        End If
        If bForsKomerc = "D" AndAlso MojNar.Sifra_Pat.Trim = "" Then
            Msg.Por("nevnkom")
            Return False
        End If
        If PecNaracPoLok = "D" AndAlso ForsLokPraznaPecNar <> "D" AndAlso Not MatStavki.ProvPrazniLokac() Then Return False
        If Not MatStavki.ProvPosFraGrupa(i) Then Return False
        If Not MatStavki.ProvNulaKolic() Then Return False
        ' UsteDrugoProveriAkc lets derived forms add checks that run after all built-in ones and
        ' before the limit test.
        If Not UsteDrugoProveriAkc() Then Return False
        Dim prethCena, prethRab, PonderLimit As Decimal
        ' The limit test applies to issuing documents with positive Znak, ProvLimit not "N", a
        ' customer, and either a positive limit or per-division limits.
        If bVednasLimit = "D" OrElse bVednasLimit = "Z" OrElse bVednasLimit = "O" OrElse bVednasLimit = "S" Then
            If MojNar.VlIzl = "I" AndAlso MojNar.Znak > 0 AndAlso MojNar.ProvLimit <> "N" AndAlso MojNar.Sifra_Kup <> "" _
                    AndAlso (SegaKomintLimit > 0 OrElse SegaImaLimitPoDiv) Then
                Dim SegaArt As String
                Dim SegaDivizija As Integer
                Dim divSaldoDosp As Decimal
                If SegaImaLimitPoDiv Then
                    Call UnvFin.SaldoKup(MojNar.Sifra_Kup, False, prethCena, prethRab, TolerDenaSaldoDosp)
                    ' Any overdue balance above 0.9 asks for confirmation with No as the default,
                    ' and refuses the order on No.
                    If prethRab > 0.9 AndAlso Not Msg.Norrelor("imadospdol", DaNe.Ne, True) Then
                        Return False
                    End If
                    SegaArt = MatStavki.DajPrvArt
                    If SegaArt <> "" Then
                        SegaDivizija = UnvMater.DivizArt(SegaArt)
                        If SegaDivizija > 0 Then
                            divSaldoDosp = 0
                            UnvFin.DajLimitZaDivizija(MojNar.Sifra_Kup, SegaDivizija, divSaldoDosp, prethCena)
                            ' The division is taken from the first article. For example, prethCena
                            ' 800 plus Toc200 300 minus divSaldoDosp 1000 gives 100, which exceeds
                            ' 1 and asks for confirmation.
                            If prethCena + MojNar.Toc200 - divSaldoDosp > 1 Then
                                If Not Msg.Norrelor("nadminat-limit", "(limit=" & divSaldoDosp.ToString & ") za " & (prethCena + MojNar.Toc200 - divSaldoDosp).ToString, DaNe.Ne, True) Then
                                    Return False
                                End If
                            End If
                        End If
                    End If
                Else
                    Call UnvFin.SaldoKup(MojNar.Sifra_Kup, False, prethCena, prethRab)
                    ' Mode O measures against prethRab; the other modes measure against prethCena.
                    ' For example, 4500 + 700 - 5000 = 200 > 0.9: mode S refuses outright, while
                    ' D, Z and O ask for confirmation.
                    If bVednasLimit = "O" Then
                        PonderLimit = prethRab + MojNar.Toc200 - SegaKomintLimit
                    Else
                        PonderLimit = prethCena + MojNar.Toc200 - SegaKomintLimit
                    End If
                    If PonderLimit > 0.9 Then
                        If bVednasLimit = "S" Then
                            Msg.Por("nadminat-limit", "(limit=" & SegaKomintLimit.ToString & ") za " & PonderLimit.ToString & " den")
                            Return False
                        Else
                            If Not Msg.Norrelor("nadminat-limit", "(limit=" & SegaKomintLimit.ToString & ") za " & PonderLimit.ToString & " den", DaNe.Ne, True) Then
                                Return False
                            End If
                        End If
                    End If
                End If
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Picks the message key by document direction, with "V" meaning a supplier is missing. With
    ''' MozeNatamu set it returns the user's yes/no answer. Otherwise it only shows the message and
    ''' returns True.
    ''' </summary>
    Private Function NeVnesenKom(ByVal MozeNatamu As Boolean) As Boolean
        Dim NorrelorMsg As String
        If MojNar.VlIzl = "V" Then
            NorrelorMsg = "ne-vnesen-dob"
        Else
            NorrelorMsg = "ne-vnesen-kup"
        End If

        If MozeNatamu Then
            Return Msg.Norrelor(NorrelorMsg, DaNe.Ne, True)
        End If
        Call Msg.Kazi(NorrelorMsg)
        Return True
    End Function
    ''' <summary>
    ''' Default hook that passes. Derived forms override it to add their own acceptance checks.
    ''' </summary>
    Protected Overridable Function UsteDrugoProveriAkc() As Boolean
        Return True
    End Function

#End Region 'Usni

End Class 'MaskNar
