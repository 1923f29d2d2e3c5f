' Works out and displays the unit price and discount for one order line, and handles the other
' per-line price, currency, serial-number and quantity helpers of the form. VidiTendCena is the
' main path: it looks prices up through CenaTendNajdi by customer code, by a derived price-list
' code or by codes chosen from the customer type. It passes each hit through AdjCenaTend1 to match
' the document's tax mode, and falls back to ProbajCenaGrupaIliOsnCen. Every branch reads its
' settings from the shared bVoForma and reports through ByRef arguments and the colour and text of
' lblTenderska.
Option Strict Off
Option Explicit On 


Imports WTrgP.UnvMater

Partial Public Class MaskNarStavki

	''' <summary>
	''' Cena is overwritten only when a price is accepted, wNajdeTend and wNajdeTendRabat tell the
	''' caller what was found, and wTendRabat carries the discount returned by the lookups.
	''' </summary>
	Private Sub VidiTendCena(ByRef Cena As Decimal, ByVal wSifArt As String,  _
	                  ByVal wPOsn As Decimal, ByRef wNajdeTend As Boolean,  _
	                  ByRef wNajdeTendRabat As Boolean, ByRef wTendRabat As Decimal)
		
		Dim wSpecIzvad As Boolean
		Dim wTendOpis As String
		
		' wPromIzvoz is set when the CeniKomintTend mode covers this order's direction ("D" for
		' VlIzl "I", "V" for VlIzl "V", "2" for both) and Sifra_Nar is listed in acTendCeniTipd;
		' the jump then skips the SegaCeniKomintTend check, so the lookup runs even with that flag
		' off.
		Dim wPromIzvoz As Boolean = False
		If bVoForma.CeniKomintTend = "D" OrElse bVoForma.CeniKomintTend = "2" Then
			If bVoForma.TendCeniTipd <> "" AndAlso bVoForma.MojNar.VlIzl = "I" Then
				If Array.IndexOf(bVoForma.acTendCeniTipd, bVoForma.MojNar.Sifra_Nar) >= 0 Then wPromIzvoz = True : GoTo NaProvIzvoz
			End If
		End If
		If bVoForma.CeniKomintTend = "V" OrElse bVoForma.CeniKomintTend = "2" Then
			If bVoForma.TendCeniTipd <> "" AndAlso bVoForma.MojNar.VlIzl = "V" Then
				If Array.IndexOf(bVoForma.acTendCeniTipd, bVoForma.MojNar.Sifra_Nar) >= 0 Then wPromIzvoz = True : GoTo NaProvIzvoz
			End If
		End If
		' Without such a match and with the flag off, the label is cleared and Cena stays as
		' passed in; wNajdeTendRabat keeps the caller's value on this path.
		If Not bVoForma.SegaCeniKomintTend Then
			lblTenderska.Text = ""
			lblTenderska.BackColor = System.Drawing.Color.WhiteSmoke
			wNajdeTend = False
			Exit Sub
		End If
NaProvIzvoz: 
		
		Dim wAltCena As Decimal = 0
		
		' The first lookup is by the order's customer code; if it yields 0 and OsnCenKomBazen is
		' set, a second code is built from that value and the head's price choice.
		wAltCena = CenaTendNajdi(wSifArt, bVoForma.MojNar.Sifra_Kup, bVoForma.MojNar.Datum_dok, wTendRabat, wSpecIzvad, wTendOpis, "")
		If wAltCena = 0 AndAlso bVoForma.OsnCenKomBazen <> "" Then
			Dim wSifCen1 As String = NapraviSifKupCenovnik(bVoForma.OsnCenKomBazen, bVoForma.SegaKojaCenKom)
			If wSifCen1 <> "" Then
				wAltCena = CenaTendNajdi(wSifArt, wSifCen1, bVoForma.MojNar.Datum_dok, wTendRabat, wSpecIzvad, wTendOpis, "")
			End If
		End If
		
		' When KObjZemiOdDrCen is "D", this lookup's result replaces whatever the earlier lookups
		' returned, even a nonzero price.
		If bVoForma.KObjZemiOdDrCen = "D" AndAlso bVoForma.KObjSifraKupCen <> "" Then
			wAltCena = CenaTendNajdi(wSifArt, bVoForma.KObjSifraKupCen, bVoForma.MojNar.Datum_dok, wTendRabat, wSpecIzvad, wTendOpis, "")
		End If
		' Both flags are reset here so that each branch below starts from False.
		wNajdeTend = False
		wNajdeTendRabat = False
		
		
		' This branch can be entered with wAltCena still 0: either through a wPromIzvoz match or
		' in mode "2" with only a positive discount.
		If wAltCena > 0 OrElse wPromIzvoz OrElse (bVoForma.SpecGrpCenKom = "2" AndAlso wTendRabat > 0) Then 
			AdjCenaTend1(wPOsn, wAltCena)
			' In mode "2" a discount without a price sends the line to the group or basic price
			' list for the price itself.
			If wAltCena <= 0 AndAlso bVoForma.SpecGrpCenKom = "2" AndAlso wTendRabat > 0 Then
				ProbajCenaGrupaIliOsnCen(wPOsn, wSifArt, wAltCena, 0)
			End If

			' For incoming orders that propose a typed price, a zero result leaves Cena, both
			' flags and the label untouched.
			If bVoForma.PredlCenaVlezNar = "D" AndAlso bVoForma.MojNar.VlIzl = "V" AndAlso bVoForma.MojNar.KojaCenaTipNar <> "" Then
				If wAltCena <= 0 Then Exit Sub
			End If
			' Otherwise Cena may be set to 0 here, for example on a wPromIzvoz match with no list
			' price, and wNajdeTend is still reported as True.
			Cena = wAltCena
			wNajdeTend = True
			
			If wAltCena > 0 Then
				lblTenderska.Text = "tend"
				lblTenderska.BackColor = System.Drawing.Color.Pink
			Else
				lblTenderska.Text = ""
				lblTenderska.BackColor = System.Drawing.Color.WhiteSmoke
			End If
			
			' The discount is accepted when it is positive with CenKomRabatTend "D", when it is
			' zero on a wSpecIzvad entry with CenKomRabat0Spec "D", or always when CenKomRabatTend
			' is "2".
			If wTendRabat > 0 AndAlso bVoForma.CenKomRabatTend = "D" Then
				wNajdeTendRabat = True
			ElseIf wSpecIzvad AndAlso wTendRabat = 0 AndAlso bVoForma.CenKomRabat0Spec = "D" Then 
				wNajdeTendRabat = True
			ElseIf bVoForma.CenKomRabatTend = "2" Then 
				wNajdeTendRabat = True
			End If
		Else
			' With no price found, a positive discount alone marks the line but leaves Cena
			' unchanged.
			If wTendRabat > 0 AndAlso bVoForma.CenKomRabatTend = "D" Then
				wNajdeTendRabat = True
				lblTenderska.Text = "tend"
				lblTenderska.BackColor = System.Drawing.Color.Pink
			ElseIf bVoForma.SpecGrpCenKom = "B" OrElse bVoForma.SpecGrpCenKom = "R" Then
				Dim wKakvTend As String = ""
				If bVoForma.KomintTipKup = "MAGACIN" Then
					wKakvTend = "900002"
				ElseIf bVoForma.KomintTipKup = "PRODAVNICI"  Then 
					wKakvTend = "900003"
				End If
				If wKakvTend <> "" Then
					wAltCena = CenaTendNajdi(wSifArt, wKakvTend, bVoForma.MojNar.Datum_dok, wTendRabat, wSpecIzvad, wTendOpis, "")
				End If
				If wAltCena <= 0 Then
					wKakvTend = "900001"
					wAltCena = CenaTendNajdi(wSifArt, wKakvTend, bVoForma.MojNar.Datum_dok, wTendRabat, wSpecIzvad, wTendOpis, "")
				End If
				' Only a positive price from these fixed codes is taken; a zero leaves Cena and
				' wNajdeTend as they were.
				If wAltCena > 0 Then
					AdjCenaTend1(wPOsn, wAltCena)
					Cena = wAltCena
					wNajdeTend = True

					lblTenderska.Text = "tend"
					lblTenderska.BackColor = System.Drawing.Color.Pink

					If wSpecIzvad AndAlso wTendRabat = 0 AndAlso bVoForma.CenKomRabat0Spec = "D" Then
						wNajdeTendRabat = True
					End If
				End If
			ElseIf bVoForma.SpecGrpCenKom = "2" OrElse bVoForma.SpecGrpCenKom = "5" Then
				' In modes "2" and "5" Cena is assigned even when the group and basic lookups both
				' give 0, and wNajdeTend is always True; only SpecGrpCenRabat "N" drops the
				' discount flag.
				ProbajCenaGrupaIliOsnCen(wPOsn, wSifArt, wAltCena, wTendRabat)
				If wAltCena > 0 Then
                    lblTenderska.Text = "tend"
                    lblTenderska.BackColor = System.Drawing.Color.Pink
                Else
                    lblTenderska.Text = ""
                    lblTenderska.BackColor = System.Drawing.Color.WhiteSmoke
                End If
				Cena = wAltCena
				wNajdeTend = True
                If bVoForma.SpecGrpCenRabat = "N" Then
                    wNajdeTendRabat = False
                Else
                    wNajdeTendRabat = True
                End If
            ElseIf bVoForma.SpecGrpCenKom = "P" Then
                ' Mode "P" takes the customer's last sale price, passing the tax mode as "D" or
                ' "N"; NajdiPoslProdCenaZaKup writes Cena directly, so AdjCenaTend1 is not applied
                ' here.
                Dim wSoDanok As String
                If bVoForma.chkSoDanok.Checked Then
                    wSoDanok = "D"
                Else
                    wSoDanok = "N"
                End If
                NajdiPoslProdCenaZaKup(bVoForma.txtSifra_kup.Text, "", wSifArt, Cena, wSoDanok, "I", wTendRabat)
                lblTenderska.Text = "posl"
				lblTenderska.BackColor = System.Drawing.Color.Beige
				wNajdeTend = True
                If wTendRabat > 0 Then wNajdeTendRabat = True
            End If
        End If
        ' When nothing was found the label is cleared, so no colour from an earlier article stays
        ' on screen.
        If Not wNajdeTend AndAlso Not wNajdeTendRabat Then
            lblTenderska.Text = ""
            lblTenderska.BackColor = System.Drawing.Color.WhiteSmoke
            wNajdeTend = False
        End If
    End Sub

	''' <summary>
	''' Returns a basic price-list code only in modes "2" and "5": OsnCenKom trimmed, or "000001"
	''' when that is blank; any other mode gives "", which makes ProbajCenaGrupaIliOsnCen skip its
	''' second stage.
	''' </summary>
	Private Function OdrSpcKom() As String
        OdrSpcKom = ""
        If bVoForma.SpecGrpCenKom = "2" OrElse bVoForma.SpecGrpCenKom = "5" Then
            If bVoForma.OsnCenKom.Trim <> "" Then 'Osnovna cena
                OdrSpcKom = bVoForma.OsnCenKom.Trim
            Else
                OdrSpcKom = "000001" 'osnovna cena
            End If
        End If
    End Function
	
	''' <summary>
	''' Two stages: a group code (in mode "5" SegaKomintKDrugo1 formatted to six characters,
	''' otherwise KomintTipKup) and then the basic list from OdrSpcKom; a positive price from the
	''' first stage ends the search. If both codes are empty, Cena1 keeps the caller's value.
	''' </summary>
	Private Sub ProbajCenaGrupaIliOsnCen(ByVal wPOsn As Decimal, ByVal wSifArt As String, ByRef Cena1 As Decimal, ByRef wTendRabat As Decimal)
		Dim wSpecIzvad As Boolean
		Dim wTendOpis As String
		Dim wKakvNar As String
		Dim Rabat1 As Decimal
		If bVoForma.SpecGrpCenKom = "5" Then
			If bVoForma.SegaKomintKDrugo1.Trim = "" Then
				wKakvNar = ""
			Else
				wKakvNar = TekProm.SrediSifra(bVoForma.SegaKomintKDrugo1, 6)
			End If
		Else
			wKakvNar = bVoForma.KomintTipKup
		End If
		If wKakvNar <> "" Then
			Cena1 = CenaTendNajdi(wSifArt, wKakvNar, bVoForma.MojNar.Datum_dok, wTendRabat, wSpecIzvad, wTendOpis, "")
			AdjCenaTend1(wPOsn, Cena1)
			If Cena1 > 0 Then Exit Sub
		End If
		wKakvNar = OdrSpcKom
		If wKakvNar <> "" Then
			' The second stage reads into Rabat1, so a discount found by the group lookup
			' survives; Rabat1 is taken only when wTendRabat is not positive.
			Cena1 = CenaTendNajdi(wSifArt, wKakvNar, bVoForma.MojNar.Datum_dok, Rabat1, wSpecIzvad, wTendOpis, "")
			AdjCenaTend1(wPOsn, Cena1)
			If wTendRabat <= 0 Then
				wTendRabat = Rabat1
			End If
		End If
	End Sub
	
	''' <summary>
	''' Converts a list price to the document's tax mode using the rate wPOsn: with net lists
	''' (CeniTendNeto "D") and a tax-inclusive document, 100 at rate 18 becomes 118; with gross
	''' lists and a net document, 118 becomes 100. Zero and negative prices are left alone.
	''' </summary>
	Private Sub AdjCenaTend1(ByVal wPOsn As Decimal, ByRef Cena1 As Decimal)
		
		If Cena1 > 0 Then
			If bVoForma.CeniTendNeto = "D" Then
				If bVoForma.chkSoDanok.Checked Then ' Shto ja kako neto od dosega bila s DDV
					Cena1 = Cena1 * (1+(wPOsn / 100))
				End If
			Else
				If Not bVoForma.chkSoDanok.Checked Then ' se ostava so DDV (povtorno)
					Cena1 = Cena1 / (1+(wPOsn / 100))
				End If
			End If
		End If
	End Sub
	
	''' <summary>
	''' Checks the radio button for the option code (7 is btnFakturna, 8 btnKatNabCena, 9
	''' btnSpeCena); other values check none, but bAbsIzborCeni is stored in every case.
	''' </summary>
	Public Sub PostaviVoMatstavki(ByVal wTekOpcija As Integer, ByVal MozeINula As Boolean)
		
		If wTekOpcija = 1 Then 
			btnCena1.Checked = True
		ElseIf wTekOpcija = 2 Then 
			btnCena2.Checked = True
		ElseIf wTekOpcija = 3 Then 
			btnCena3.Checked = True
		ElseIf wTekOpcija = 4 Then 
			btnCena4.Checked = True
		ElseIf wTekOpcija = 5 Then 
			btnCena5.Checked = True
		ElseIf wTekOpcija = 6 Then 
			btnCena6.Checked = True
		ElseIf wTekOpcija = 7 Then 
			btnFakturna.Checked = True
		ElseIf wTekOpcija = 9 Then 
			btnSpeCena.Checked = True
		ElseIf wTekOpcija = 0 Then 
			btnCena0.Checked = True
		ElseIf wTekOpcija = 8 Then
			btnKatNabCena.Checked = True
		End If
		bAbsIzborCeni = wTekOpcija
	End Sub
	
	''' <summary>
	''' Fetches every price of the article for the unit in txtSifra_oe at once and copies the one
	''' asked for into txtCena; note that wCena9 precedes wCena4 in the call, and code 19 selects
	''' wCena9.
	''' </summary>
	Private Sub OdrCenaF(ByVal wKojaCena As Integer)
		Dim wSifOrgEe As String = bVoForma.txtSifra_oe.Text
		Dim wSifArt As String = txtSifraArt.Text

        Dim wCena1 As Decimal
        Dim wCena2 As Decimal
        Dim wCena3 As Decimal
        Dim wCena4 As Decimal
        Dim wCena5 As Decimal
        Dim wCena6 As Decimal
        Dim wCena9 As Decimal
        Dim wCena18 As Decimal

        Dim wDopTekst1 As String = ""
        Dim wDopBroj1 As Decimal = 0
        Dim wDopTekst2 As String = ""
        Dim wDopTekst3 As String = ""
        Dim wDopTekst4 As String = ""
        Dim wDopBroj2 As Decimal = 0
        Dim returnValue As Boolean

        returnValue = NajdiCeniITar(wSifOrgEe, wSifArt, 0, wDopTekst1, wDopBroj1, wDopTekst2, wDopTekst3, wDopTekst4, wDopBroj2, wCena1, wCena2, wCena3, wCena9, wCena4, wCena5, wCena6, wCena18)

        ' If the lookup fails, or the code matches no branch, txtCena keeps its text.
        If Not returnValue Then Exit Sub

		If wKojaCena = 1 Then 
			txtCena.Text = wCena1.ToString 
		ElseIf wKojaCena = 2 Then 
			txtCena.Text = wCena2.ToString 
		ElseIf wKojaCena = 3 Then 
			txtCena.Text = wCena3.ToString 
		ElseIf wKojaCena = 14 Then 
			txtCena.Text = wCena4.ToString 
		ElseIf wKojaCena = 15 Then 
			txtCena.Text = wCena5.ToString 
		ElseIf wKojaCena = 16 Then 
			txtCena.Text = wCena6.ToString 
		ElseIf wKojaCena = 18 Then 
			txtCena.Text = wCena18.ToString 
		ElseIf wKojaCena = 19 Then 
			txtCena.Text = wCena9.ToString 
		End If
	End Sub
	
	Private Sub btnCena1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnCena1.Click
		OdrCenaF(1)
	End Sub
	
	Private Sub btnCena2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnCena2.Click
		OdrCenaF(2)
	End Sub
	
	Private Sub btnCena3_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnCena3.Click
		OdrCenaF(3)
	End Sub
	
	''' <summary>
	''' Buttons 4 to 6 pass 14 to 16, the codes OdrCenaF expects for wCena4 to wCena6.
	''' </summary>
	Private Sub btnCena4_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnCena4.Click
		OdrCenaF(14)
	End Sub
	
	Private Sub btnCena5_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnCena5.Click
		OdrCenaF(15)
	End Sub
	
	Private Sub btnCena6_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnCena6.Click
		OdrCenaF(16)
	End Sub
	
	Private Sub btnFakturna_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnFakturna.Click
		OdrCenaF(18)
	End Sub
	
	Private Sub btnSpeCena_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnSpeCena.Click
		OdrCenaF(19)
	End Sub
	
	''' <summary>
	''' Checks only the first row, so a list whose first row has no article code returns False even
	''' when later rows have one.
	''' </summary>
	Public Function ImaBaremEdenArtiklPriblizno() As Boolean
		If MojList.BrojNaRedici > 0 Then
			If MojList.Pole("sifra_art", 1).Trim <> "" Then Return True 
		End If
		Return False
	End Function
	
	''' <summary>
	''' Scans every row; an empty list or one with no article code falls through and returns the
	''' default False.
	''' </summary>
	Public Function ImaBaremEdenArtiklPrecizno() As Boolean
		Dim i As Integer
		For i = 1 To MojList.BrojNaRedici
			If MojList.Pole("sifra_art", i).Trim <> "" Then ImaBaremEdenArtiklPrecizno = True : Exit Function
		Next i
	End Function
	
	Public Sub SlobTekstSmesti()
		' The free text goes into the imemat column of the current row only when a row is
		' selected.
		If MojList.TekRed >= 0 Then
			MojList.Stavi("imemat", bVoForma.SlobTekstUsl.Text.Trim) 
		End If
	End Sub
	
	''' <summary>
	''' Shows the serial-range dialog until the user accepts or cancels; the field width is 10, or
	''' SirSekvSerBr when larger.
	''' </summary>
	Private Sub ResiKontrSer(ByVal wArt As String)
		Dim wDolzSerBr As Integer = 10
		Dim wKolkuDolz As Integer = wDolzSerBr
		If bVoForma.SirSekvSerBr > 10 Then wKolkuDolz = bVoForma.SirSekvSerBr
		
		Dim wSekvSerbrOd As String
		Dim wSekvSerbrDo As String
		Dim wTekstSerBrOd As String
		Dim wOtkaziRed As Boolean = True
		Do While wOtkaziRed
			wTekstSerBrOd = txtPloviKontrSer.Text
			' The stored text is prefix, from, "-", to: with width 10 "from" starts at 3 and "to"
			' at 14; with width 12 "to" starts at 14+12-10 = 16.
			If wTekstSerBrOd.StartsWith(BazaDokr.OznSerBrStav) Then
				wSekvSerbrOd = wTekstSerBrOd.Substring(3, wKolkuDolz)
				wSekvSerbrDo = wTekstSerBrOd.Substring(14 + wKolkuDolz - wDolzSerBr, wKolkuDolz)
			Else
				wSekvSerbrOd = ""
				wSekvSerbrDo = ""
			End If
			
			Dim wOdDo As New NorrelorKodOdDo("qwe", wKolkuDolz, 0, bTekLokac)
			' The loop repeats only when the user rejects a warning below; closing the dialog
			' without choosing leaves txtPloviKontrSer as it was.
			wOtkaziRed = False
			With wOdDo
				.txtOd.Text = wSekvSerbrOd
				.txtDo.Text = wSekvSerbrDo
				.ShowDialog()
				If .Izbra Then
					If .txtOd.Text.Trim <> "" Then
						' An empty "to" copies "from", giving a range of a single serial.
						If .txtDo.Text.Trim = "" Then .txtDo.Text = .txtOd.Text
						txtPloviKontrSer.Text = BazaDokr.OznSerBrStav & UnvStr.LevoPopolni(.txtOd.Text, wKolkuDolz, "0"c) & "-" & UnvStr.LevoPopolni(.txtDo.Text, wKolkuDolz, "0"c)
						' The range is inclusive, so 5 to 9 counts 5 pieces, which is compared
						' with the line quantity.
						Dim wRKonstr As Decimal = 1 + Konv.TxtVoDec(.txtDo.Text) - Konv.TxtVoDec(.txtOd.Text)
						If wRKonstr <> Konv.TxtVoDec(txtKolic.Text) Then
							If Not Msg.Norrelor("kolic-ser-br", wRKonstr.ToString, DaNe.Ne, True) Then wOtkaziRed = True
						End If
					Else
						If Not Msg.Norrelor("nevnes-ser-br", DaNe.Ne, True) Then 
							wOtkaziRed = True
						Else
							txtPloviKontrSer.Text = ""
						End If
					End If
				End If
			End With
			wOdDo.Dispose()
		Loop 
	End Sub
	
	Private Sub cmdAktRabat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAktRabat.Click
		MojList_BaraAktiviranjePole("rabat")
	End Sub
	
	''' <summary>
	''' Reads the discount and its validity dates from the output parameters of an already executed
	''' command; a zero discount is ignored unless Moze0Rabat is set.
	''' </summary>
	Private Sub OdrSpecRabat(ByVal selCmd As System.Data.SqlClient.SqlCommand, ByVal wSpecMod As String, ByRef wNajdeSpecRabat As Boolean, ByVal Moze0Rabat As Boolean)
		Dim wDatDok As Date
		Dim wSpecRabatDo As Date
		Dim wSpecRabatOd As Date
		Dim wSpecRabat As Decimal = Konv.ObjVoDec(selCmd.Parameters("@SpecRabat").Value)
		wNajdeSpecRabat = False
		If wSpecRabat = 0 AndAlso Not Moze0Rabat Then Exit Sub
		wSpecRabatOd = Konv.ObjVoDate(selCmd.Parameters("@SpecRabatOd").Value)
		wSpecRabatDo = Konv.ObjVoDate(selCmd.Parameters("@SpecRabatDo").Value)
		' txtRabat is reset to 0 first and set to the discount only when the document date lies
		' inside the inclusive Od to Do window.
		txtRabat.Text = "0"
		wDatDok = bVoForma.MojNar.Datum_dok
		If wDatDok >= wSpecRabatOd AndAlso wDatDok <= wSpecRabatDo Then
			txtRabat.Text = wSpecRabat.ToString
			wNajdeSpecRabat = True
		End If
	End Sub
	
	Private Sub PrikTezStavkaEdna()
		' Shows the current weight through PresmTezinaZaPrikaz with two decimals.
		lblIznosStavka.Text = BazaArtikl.PresmTezinaZaPrikaz(bTekTezina).ToString("0.00")
	End Sub
	
	''' <summary>
	''' True only for outgoing ("I") orders whose Rabati3 is "3".
	''' </summary>
	Public Function RabatiPovekeIma() As Boolean
		With bVoForma.MojNar
			If .Rabati3 = "3" AndAlso .VlIzl = "I" Then Return True
		End With
		Return False
	End Function
	
	''' <summary>
	''' Recomputes each row's cena from its altkolic value times the order rate; rows with no
	''' article code, or with a non-positive result, keep their price, and the display is refreshed
	''' once after the loop.
	''' </summary>
	Public Sub SrediSiteCeniSporedKurs()
		' Izvrsuvase sredistavanje
		Dim Kolk As Integer
		Dim wKurs As Decimal = bVoForma.MojNar.Kurs
		Dim wSifArt As String
		Dim wEurCena As Decimal
		Dim wDevCena As Decimal
		With MojList
			For Kolk = 1 To .BrojNaRedici
				wSifArt = .Pole("sifra_art", Kolk).Trim
				If wSifArt <> "" Then
					
					wEurCena = Konv.TxtVoDec(.Pole("altkolic", Kolk))
					wDevCena = DevCenaVoDokCenaVrati(wEurCena, wKurs)
					If wDevCena > 0 Then
						.Stavi("cena", Kolk, wDevCena.ToString)
					End If
					
				End If
			Next Kolk
		End With
		MojList.OsveziOdLista()
	End Sub
	
	''' <summary>
	''' Returns 0 when either input is not positive, which callers treat as no change; 12.5 at rate
	''' 61.5 gives 768.75.
	''' </summary>
	Private Function DevCenaVoDokCenaVrati(ByVal wEur As Decimal, ByVal wKurs As Decimal) As Decimal
		If wKurs > 0 AndAlso wEur > 0 Then
			Return Math.Round(wEur * wKurs, 3) ' 28.11.2013, zgolemi na 3 DEC
		End If 
        Return 0
    End Function
	
	Private Sub DevCenaVoDokCena()
		Dim wKurs As Decimal = bVoForma.MojNar.Kurs
		If wKurs > 0 Then
			Dim wEur As Decimal = Konv.TxtVoDec(txtAltKolic.Text)
			If wEur > 0 Then
				Dim wDev As Decimal = Math.Round(wEur * wKurs, 3)
				txtCena.Text = wDev.ToString(bCenaFormat)
			End If
		End If
	End Sub
	
	''' <summary>
	''' Reverse of DevCenaVoDokCena, rounded to four decimals; txtAltKolic is rewritten only when it
	''' differs by more than 0.001, so 10 at rate 61.5 (615.000) converts back to 10.0000 and the
	''' typed value stays.
	''' </summary>
	Private Sub DokCenaVoDevCena()
		Dim wKurs As Decimal = bVoForma.MojNar.Kurs
		If wKurs > 0 Then
			Dim wDev As Decimal = Konv.TxtVoDec(txtCena.Text)
			If wDev > 0 Then
				Dim wEur As Decimal = Math.Round(wDev / wKurs, 4)
				If System.Convert.ToDouble(Math.Abs(wEur - Konv.TxtVoDec(txtAltKolic.Text))) > 0.001 Then
					txtAltKolic.Text = wEur.ToString
				End If
			End If
		End If
	End Sub
	
	''' <summary>
	''' Always returns True; the conversion runs only for documents with DokCenaDevTipD "D".
	''' </summary>
	Private Function txtAltKolic_Izlez() As Boolean
		If bVoForma.MojNar.DokCenaDevTipD = "D" Then
			' Tipska cena vo valuta - Go pravi konverzijata vo domasna valuta
			DevCenaVoDokCena()
		End If
		Return True
	End Function
	
	Public Function DajPrvArt() As String
		' Returns the trimmed article code of row 1.
		Return MojList.Pole("sifra_art", 1).Trim
	End Function
	
	''' <summary>
	''' Adds the two codes as integers and formats the sum to six characters with SrediSifra; an
	''' empty head choice returns "", so VidiTendCena skips that lookup.
	''' </summary>
	Private Shared Function NapraviSifKupCenovnik(ByVal wOsnCenKomBazen As String, ByVal wKojaCenaGlava As String) As String
		If wKojaCenaGlava.Trim = "" Then Return ""
		Return TekProm.SrediSifra((Konv.TxtVoInt(wOsnCenKomBazen) + Konv.TxtVoInt(wKojaCenaGlava)).ToString, 6)	
	End Function
	
	''' <summary>
	''' Returns False either when the article check reports an error code, after showing its message
	''' and clearing the article fields, or when the quantity had to be corrected. An article that
	''' is not found passes.
	''' </summary>
	Private Function ProverkiDM5(ByVal wSifArt As String, ByVal wKolic As Decimal) As Boolean
		Dim wKodGr As Integer
		Dim wIzlKol As Decimal
		Dim wMinKol As Decimal
		If UnvSM.NajdiArtiklUnv(Konv.ObjVoInt(bVoForma.MojNar.Sifra_Nar), bVoForma.MojNar.Sifra_oe, "", wSifArt, "N", wKodGr, wIzlKol, wMinKol) Then
			If wKodGr > 0 Then
				Dim wPoraka As String = UnvSM.NajdiKodGreska(wKodGr)
				Msg.Kazi(wPoraka, "(kod:" & wKodGr.ToString & ")")
				txtSifraArt.Text = ""
				txtImeArt.Text = ""
				Return False
			End If
			If wKolic = 0 Then Return True
			Dim wKolOrg As Decimal = wKolic
			' The quantity is raised to the minimum and then rounded to the nearest multiple of
			' the pack size; Decimal rounding goes to even, so with pack 6 a quantity of 9 becomes
			' 12 and 3 becomes 0, then 6.
			If wMinKol > wKolic Then wKolic = wMinKol
			If wIzlKol > 1 AndAlso wKolic / wIzlKol <> Math.Round(wKolic / wIzlKol) Then
				wKolic = Math.Round(wKolic / wIzlKol) * wIzlKol
				If wKolic = 0 Then wKolic = wIzlKol
				If wMinKol > wKolic Then wKolic = wMinKol
			End If
			' A corrected quantity is written back and the check fails, so the user sees the new
			' value before the line is accepted.
			If wKolic <> wKolOrg Then
				txtKolic.Text = wKolic.ToString("0.###")
				Return False
			End If
		End If
		Return True
	End Function
End Class
