' Sets discount percentages on order rows, applies a special price reduction to document items,
' and recomputes per-unit tax, row amounts and document totals whenever the user leaves a field or
' moves to another grid row. Exit and validation handlers check the typed value and then chain
' PresmProdCena, PresmRazlCena and PresmDanEdIVkupno, which read the current text boxes together
' with the tax and direction flags on bVoForma. PrikSumi runs every grid row through IznosRed and
' sums the results into the summary labels. The rounding precisions and tax-bracket threshold
' those calculations use are fields that PostaviNumParam fills from TekParam and MojNar.
Option Strict Off
Option Explicit On
Partial Public Class MaskNarStavBO
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Puts NovUces into txtRabat, then writes it into the "rabat" cell of every grid row that has
	''' an article code. On outgoing orders (VlIzl "I") the value becomes "0" where discount is
	''' blocked: for the edit box, by the current location bTekLokac or the current article flag
	''' bTekRabatDali; for each row, by that row's article loaded through BazaArtikl. Example:
	''' NovUces 5 with a row whose article location is listed in acRabatNeLokac gives that row "0",
	''' while other rows get "5".
	''' </summary>
	Public Sub PostaviRabat(ByVal NovUces As Decimal)
		Dim i As Integer
		Dim Pom, NovaVred, SifArtTrim As String
		Dim Greska As Greski
		
		Dim txtPom As NumTextBox
		
		NovaVred = NovUces.ToString()
		
		txtPom = txtRabat
		
		txtPom.Text = NovaVred
		
		' Location rule: a discount is refused when the current location appears in
		' acRabatNeLokac.
		If (bVoForma.RabatOgrLokacIma) Then
			If (bVoForma.MojNar.VlIzl = "I") Then
				If (Array.IndexOf(bVoForma.acRabatNeLokac, bTekLokac) >= 0) Then
					txtPom.Text = "0"
				End If
			End If
		End If
		
		' Article rule: with RabatArtDali "D" or "A", only articles flagged "D" may take a
		' discount.
		If (TekParam.RabatArtDali = "D" Or TekParam.RabatArtDali = "A") Then
			If (bVoForma.MojNar.VlIzl = "I") Then
				If (bTekRabatDali <> "D") Then
					txtPom.Text = "0"
				End If
			End If
		End If
		
		With MojList
			' Grid rows are numbered from 1 to BrojNaRedici; rows with a blank article code are
			' left untouched.
			For i = 1 To .BrojNaRedici
				
				SifArtTrim = .Pole("sifra_art", i).Trim()
				If (SifArtTrim <> "") Then
					Pom = NovaVred
					
					' A zero discount needs no article lookups, because it is already the most
					' restrictive value.
					If (NovUces = 0) Then
						Pom = "0"
					Else
						'ако делува признакот RabatOgrLokacIma
						'i преносот врз лок. се прави само
						'за излезни накнади
						
						If (bVoForma.RabatOgrLokacIma) Then
							If (bVoForma.MojNar.VlIzl = "I") Then
								Dim Arti As New BazaArtikl
								
								' If the article cannot be loaded, the row keeps the new
								' percentage.
								If (Arti.Podigni(SifArtTrim, PodigniOpcii.Postoecki, Greska)) Then
									If (Array.IndexOf(bVoForma.acRabatNeLokac, Arti.Lokacija.Trim()) >= 0) Then
										Pom = "0"
									End If
								End If
							End If
						End If
						
						'ако TekParam.RabatArtDali e "D" или "A"
						'тогаш рабат не се внесува ако артиклот
						'не дозволува рабат
						'Ова се однесува само за излезни нарачки
						
						If (TekParam.RabatArtDali = "D" Or TekParam.RabatArtDali = "A") Then
							If (bVoForma.MojNar.VlIzl = "I") Then
								Dim Arti As New BazaArtikl
								
								If (Arti.Podigni(SifArtTrim, PodigniOpcii.Postoecki, Greska)) Then
									If (Arti.RabatDali <> "D") Then
										Pom = "0"
									End If
								End If
							End If
						End If
						
					End If
					
					.Stavi("rabat", i, Pom)
				End If
			Next i
		End With
	End Sub
	
	''' <summary>
	''' Reduces Cena in place by ProcPopust percent, rounded to whole units with Math.Round's
	''' default banker's rounding. Modifier "N" exempts the article. A modifier that sorts between
	''' "2" and "9" as text is converted to a number and divides the percent; any other modifier
	''' applies the full percent. Example: Cena 1000, ProcPopust 10, modifier "4" gives 10/4 = 2.5%
	''' and 975; modifier "D" gives 900.
	''' </summary>
	Private Sub PresmSpecCena(ByRef Cena As Decimal, ByVal ProcPopust As Decimal, ByVal Modifikator As String)
		Dim ProcNeg As Decimal
		
		If (ProcPopust = 0) Then Exit Sub
		If (Modifikator = "N") Then Exit Sub
		
		
		ProcNeg = 1
		If (Modifikator >= "2" And Modifikator <= "9") Then
			ProcNeg = System.Convert.ToDecimal(Modifikator)
		End If
		
		Cena = System.Math.Round(Cena * (1 - CDec(ProcPopust / ProcNeg) / 100), 0)
		
	End Sub
	
	
	''' <summary>
	''' Applies the special reduction to every item in MojNar.Stavki (indexes 0 to UBound), using
	''' each article's PopusMar as the modifier. The reduced price is written to both the document
	''' price and the warehouse price, so the two end up equal.
	''' </summary>
	Public Sub SrediSpecCeni(ByVal SpecPopust As Decimal)
		Dim i As Integer
		
		Dim BazaArti As BazaArtikl
		BazaArti = New BazaArtikl
		
		Dim IID As String
		Dim IICena As Decimal
		Dim MArt As String
		
		Dim Greska As Greski
		
		With bVoForma.MojNar
			For i = 0 To UBound(.Stavki)
				
				With .Stavki(i)
					IID = .STSifra_Art
					IICena = .STDokCena
					' Default "D" means an article that cannot be loaded gets the full percentage.
					MArt = "D"
					If (BazaArti.Podigni(IID, PodigniOpcii.Postoecki, Greska)) Then
						MArt = BazaArti.PopusMar
					End If
					
					PresmSpecCena(IICena, SpecPopust, MArt)
					.STDokCena = IICena
					.STMagCena = IICena
				End With
				
			Next i
		End With
	End Sub
	
	''' <summary>
	''' On moving to a grid row, reloads the extra fields for that row's article, recomputes the
	''' edit-area values and the document totals, and then sets whether the discount cell is
	''' editable.
	''' </summary>
	Private Sub MojList_VoNovaRedica(ByVal Kojaredica As Integer) Handles MojList.VoNovaRedica
		'позиционирање на нова редица
		NajdiDodPolinja(MojList.Pole("sifra_art"), False, False)
		PrikDodPolinja()
		PresmRazlCena()
		PresmPakuv()
		PresmDanEdIVkupno()
		PrikSumi()
		
		FlexVlezVoRabat()
		
	End Sub
	
	''' <summary>
	''' Opens or locks the grid's discount cell. This happens only for sub-type "S" orders with
	''' NarRabatVleziFlex "D" on outgoing documents, and only when article-level discount control
	''' (RabatArtDali "D", "A" or "W") is on. In every other case the cell's read-only state stays
	''' as it was.
	''' </summary>
	Private Sub FlexVlezVoRabat()
		
		If (bVoForma.PodTipNar <> "S") Then
			Exit Sub
		End If
		
		If (bVoForma.NarRabatVleziFlex <> "D") Then
			Exit Sub
		End If
		
		If (bVoForma.MojNar.VlIzl <> "I") Then
			Exit Sub
		End If
		
		If (TekParam.RabatArtDali = "D" Or TekParam.RabatArtDali = "A" Or TekParam.RabatArtDali = "W") Then
			If (bTekRabatDali = "D") Then
				'рабатот за артиклот (услугата) е дозволен и се
				'напушта полето отворено за влез
				
				MojList.PoleSetReadOnly("rabat", False)
			Else
				MojList.PoleSetReadOnly("rabat", True)
			End If
		End If
		
	End Sub
	
	
	''' <summary>
	''' Fires while the article code is still being typed and refreshes the extra fields without
	''' looking for a special discount.
	''' </summary>
	Private Sub txtSifraArt_ImamVrednost() Handles txtSifraArt.ImamPrivrVrednost
		NajdiDodPolinja(txtSifraArt.Text, txtSifraArt.ImaPromena, False)
		PrikDodPolinja()
		
	End Sub
	
	''' <summary>
	''' Returning False keeps the user in the article field. The article is rejected when
	''' ProvIstiArt reports it on another row (pom receives that row number), or, with ZabrNeaktArt
	''' "P" or "D", when it loads with Aktiven "N". An article that cannot be loaded passes the
	''' active check.
	''' </summary>
	Private Function txtSifraArt_Izlez() As Boolean
		Dim pom As Integer
		Dim NoviArtFSifra As String
		Dim NajdeSpecRabat As Boolean
		Dim Greska As Greski
		
		txtSifraArt_Izlez = True
		
		NajdeSpecRabat = False
		NajdiDodPolinja(txtSifraArt.Text, txtSifraArt.ImaPromena, NajdeSpecRabat)
		NajdiRabat(NajdeSpecRabat)
		PrikDodPolinja()
		
		NoviArtFSifra = txtSifraArt.Text.Trim()
		' The current row number is passed so the article's own row is not counted as a duplicate.
		If (ProvIstiArt(NoviArtFSifra, MojList.TekovnaRedica, pom)) Then
			MsgBox("Artiklot go ima na poveke stavki: " & NoviArtFSifra & ": Linija " & pom.ToString)
			txtSifraArt_Izlez = False
			Exit Function
		End If
		
		If (bVoForma.ZabrNeaktArt = "P" Or bVoForma.ZabrNeaktArt = "D") Then
			Dim Arti As BazaArtikl
			
			Arti = New BazaArtikl
			
			If (Arti.Podigni(NoviArtFSifra, PodigniOpcii.Postoecki, Greska)) Then
				If (Arti.Aktiven = "N") Then
					MsgBox("Artiklot ne e aktiven")
					txtSifraArt_Izlez = False
					Exit Function
				End If
			End If
		End If
		
		FlexVlezVoRabat()
		
	End Function
	
	
	''' <summary>
	''' Its only effect is to clear txtRabat when the article code is blank.
	''' </summary>
	Private Sub NajdiRabat(ByVal wNajdeSpecificenRabat As Boolean)
		Dim Izlez As Boolean
		
		Izlez = False
		
		If (txtSifraArt.Text.Trim() = "") Then
			txtRabat.Text = ""
			Izlez = True
		End If
		
	End Sub
	
	''' <summary>
	''' Converts the price into txtPCena. Faktor is 1 when the document and the warehouse share the
	''' same tax-inclusion state. It strips tax when only the document includes tax and adds tax
	''' otherwise. Example: Cena 118, ProcOsn 18, document with tax and warehouse without gives
	''' Faktor 1/1.18 and PCena 100; with OdzemiRabatPaDodajMarza "D" and discount 10, the result is
	''' 90.
	''' </summary>
	Private Sub PresmProdCena()
		Dim Faktor, Cena, PCena, ProcOsn As Decimal
		
		If (lblProcOsn.Text.Trim() = "") Then
			ProcOsn = 0
		Else
			ProcOsn = System.Convert.ToDecimal(lblProcOsn.Text)
		End If
		
		If (bVoForma.chkSoDanok.CheckState = bVoForma.chkMagSoDanok.CheckState) Then
			Faktor = 1
		ElseIf (bVoForma.chkSoDanok.CheckState = CheckState.Checked) Then
			Faktor = 1 / (1 + (ProcOsn / 100))
		Else
			Faktor = 1 + (ProcOsn / 100)
		End If
		
		If (TekParam.OdzemiRabatPaDodajMarza = "D") Then
			Faktor = Faktor * (1 - (Konv.TxtVoDec(txtRabat.Text) / 100))
		End If
		
		If (txtCena.Text.Trim() = "") Then
			Cena = 0
		Else
			Cena = System.Convert.ToDecimal(txtCena.Text)
		End If
		
		' A blank or zero price leaves txtPCena as it was. Documents with a negative sign copy the
		' price unchanged and unrounded.
		If (Cena > 0) Then
			If (bVoForma.MojNar.Znak < 0) Then
				PCena = Cena
			Else
				PCena = System.Math.Round(Cena * Faktor, bZaokrPCena)
			End If
			
			txtPCena.Text = PCena.ToString(bPCenaFormat)
		End If
		
	End Sub

	''' <summary>
	''' Uses the same factor as PresmProdCena but always subtracts the discount, never rounds, and
	''' writes even a zero result. Example: Cena 100, discount 10, Faktor 1.18 gives 106.2.
	''' </summary>
	Private Sub NabCenaVoProdCena()
		Dim Faktor, Cena, PCena, ProcOsn, ProcRab As Decimal
		
		If (lblProcOsn.Text.Trim() = "") Then
			ProcOsn = 0
		Else
			ProcOsn = System.Convert.ToDecimal(lblProcOsn.Text)
		End If
		
		If (bVoForma.chkSoDanok.CheckState = bVoForma.chkMagSoDanok.CheckState) Then
			Faktor = 1
		ElseIf (bVoForma.chkSoDanok.CheckState = CheckState.Checked) Then
			Faktor = 1 / (1 + (ProcOsn / 100))
		Else
			Faktor = 1 + (ProcOsn / 100)
		End If
		
		If (txtCena.Text.Trim() = "") Then
			Cena = 0
		Else
			Cena = System.Convert.ToDecimal(txtCena.Text)
		End If
		
		ProcRab = Konv.TxtVoDec(txtRabat.Text)
		
		PCena = Cena * (1 - (ProcRab / 100)) * Faktor
		
		txtPCena.Text = PCena.ToString(bPCenaFormat)
		
	End Sub
	
	''' <summary>
	''' Uses the same factor as PresmProdCena without a discount or rounding, and always overwrites
	''' txtPCena.
	''' </summary>
	Private Sub CenaVoProdCena()
		Dim Faktor, Cena, PCena, ProcOsn As Decimal
		
		If (lblProcOsn.Text.Trim() = "") Then
			ProcOsn = 0
		Else
			ProcOsn = System.Convert.ToDecimal(lblProcOsn.Text)
		End If
		
		If (bVoForma.chkSoDanok.CheckState = bVoForma.chkMagSoDanok.CheckState) Then
			Faktor = 1
		ElseIf (bVoForma.chkSoDanok.CheckState = CheckState.Checked) Then
			Faktor = 1 / (1 + (ProcOsn / 100))
		Else
			Faktor = 1 + (ProcOsn / 100)
		End If
		
		If (txtCena.Text.Trim() = "") Then
			Cena = 0
		Else
			Cena = System.Convert.ToDecimal(txtCena.Text)
		End If
		
		PCena = Cena * Faktor
		
		txtPCena.Text = PCena.ToString(bPCenaFormat)
		
	End Sub
	
	''' <summary>
	''' Computes tax per unit (lblDanEd, 3 decimals) and the row amount (lblIznosStavka, 2 decimals)
	''' after the discount and the document's cash percent Kasa. When the price includes tax, tax is
	''' taken out of the price; otherwise it is added. Example: qty 2, discount 10, rate 18, price
	''' 118 with tax gives 118/1.18 × 0.9 × 0.18 = 16.2 and 2 × 118 × 0.9 = 212.4; price 100 without
	''' tax gives 16.2 and 2 × 100 × 0.9 × 1.18 = 212.4.
	''' </summary>
	Private Sub PresmDanEdIVkupno()
		Dim Cena As Decimal
		
		If (txtCena.Text.Trim() = "") Then
			Cena = 0
		Else
			Cena = System.Convert.ToDecimal(txtCena.Text)
		End If
		
		Dim IznDDV1, FaktorNab As Decimal
		Dim OsnOdbVo As Decimal
		Dim ProcOsn As Decimal
		Dim ProcRab As Decimal
		Dim ProcKasa As Decimal
		
		Dim wKol As Decimal
		
		wKol = Konv.TxtVoDec(txtKolic.Text)
		If (lblProcOsn.Text.Trim() = "") Then
			ProcOsn = 0
		Else
			ProcOsn = System.Convert.ToDecimal(lblProcOsn.Text)
		End If
		
		If (txtRabat.Text.Trim() = "") Then
			ProcRab = 0
		Else
			ProcRab = System.Convert.ToDecimal(txtRabat.Text)
		End If
		
		ProcKasa = bVoForma.MojNar.Kasa
		
		' When tax is not paid, tax is zero and no tax is added to the amount.
		If (bVoForma.chkPlatenDDV.CheckState = CheckState.Unchecked) Then
			IznDDV1 = 0
			FaktorNab = 1
		Else
			If (bVoForma.chkSoDanok.CheckState = CheckState.Checked) Then
				IznDDV1 = System.Math.Round((Cena / (1 + (ProcOsn / 100)) * (1 - (ProcRab / 100)) * (1 - (ProcKasa / 100)) * ProcOsn) / 100, 3)
				FaktorNab = 1
			Else
				IznDDV1 = System.Math.Round((Cena * (1 - (ProcRab / 100)) * (1 - (ProcKasa / 100)) * ProcOsn) / 100, 3)
				FaktorNab = 1 + ProcOsn / 100
			End If
		End If
		
		OsnOdbVo = System.Math.Round(wKol * Cena * (1 - (ProcRab / 100)) * (1 - (ProcKasa / 100)) * FaktorNab, 2)
		
		lblDanEd.Text = IznDDV1.ToString()
		' With PrikTezStavka "D", the row amount label is left unchanged.
		If (bVoForma.PrikTezStavka <> "D") Then
			lblIznosStavka.Text = OsnOdbVo.ToString()
		End If
		
	End Sub
	
	''' <summary>
	''' Blank fields count as zero; non-blank text goes through Convert.ToDecimal, which throws on
	''' text that is not numeric.
	''' </summary>
	Private Sub PresmRazlCena()
		Dim Cena As Decimal
		Dim PCena As Decimal
		Dim ProcOsn As Decimal
		Dim ProcRab As Decimal
		
		
		If (txtCena.Text.Trim() = "") Then
			Cena = 0
		Else
			Cena = System.Convert.ToDecimal(txtCena.Text)
		End If
		
		Dim ProcKasa As Decimal
		
		If (txtRabat.Text.Trim() = "") Then
			ProcRab = 0
		Else
			ProcRab = System.Convert.ToDecimal(txtRabat.Text)
		End If
		ProcKasa = bVoForma.MojNar.Kasa
		
		If (lblProcOsn.Text.Trim() = "") Then
			ProcOsn = 0
		Else
			ProcOsn = System.Convert.ToDecimal(lblProcOsn.Text)
		End If
		
		If (txtPCena.Text.Trim() = "") Then
			PCena = 0
		Else
			PCena = System.Convert.ToDecimal(txtPCena.Text)
		End If
		
		
	End Sub
	
	''' <summary>
	''' True only when txtPCena holds a nonzero number; blank or zero both give False.
	''' </summary>
	Private Function ImaProdCena() As Boolean
		Dim PCena As Decimal
		
		If (txtPCena.Text.Trim() = "") Then
			ImaProdCena = False
		Else
			PCena = System.Convert.ToDecimal(txtPCena.Text)
			If (PCena <> 0) Then
				ImaProdCena = True
			Else
				ImaProdCena = False
			End If
		End If
	End Function
	
	
	''' <summary>
	''' Only a negative price is rejected; zero is accepted and triggers the recalculations.
	''' </summary>
	Private Function txtCena_Izlez() As Boolean
		Dim Cena As Decimal
		
		Cena = Konv.TxtVoDec(txtCena.Text)
		
		If (Cena < 0) Then
			Beep()
			txtCena_Izlez = False
			Exit Function
		End If
		
		PresmProdCena()
		PresmRazlCena()
		PresmDanEdIVkupno()
		
		txtCena_Izlez = True
		
	End Function
	
	''' <summary>
	''' Accepts 0 through 100 inclusive; outside that range the field is rejected. After that, the
	''' location and article rules from PostaviRabat reset the text to "0" with a message, but the
	''' field is still accepted.
	''' </summary>
	Private Function txtRabat_Izlez() As Boolean
		Dim Rabat As Decimal
		
		Rabat = Konv.TxtVoDec(txtRabat.Text)
		
		If (Rabat < 0 Or Rabat > 100) Then
			MsgBox("Nedozvolen procent na rabat")
			txtRabat_Izlez = False
			Exit Function
		End If
		
		If (Rabat <> 0) Then
			If (bVoForma.RabatOgrLokacIma) Then
				If (bVoForma.MojNar.VlIzl = "I") Then
					If (Array.IndexOf(bVoForma.acRabatNeLokac, bTekLokac) >= 0) Then
						txtRabat.Text = "0"
						MsgBox("Ne e dozvolen rabat za lokacija " & bTekLokac)
					End If
				End If
			End If
		End If
		
		If (Rabat <> 0) Then
			If (TekParam.RabatArtDali = "D" Or TekParam.RabatArtDali = "A") Then
				If (bVoForma.MojNar.VlIzl = "I") Then
					If (bTekRabatDali <> "D") Then
						txtRabat.Text = "0"
						MsgBox("Ne e dozvolen rabat za artiklot")
					End If
				End If
			End If
		End If
		
		If (Rabat > 0) Then
			VidiRabatPodelArt(False)
		End If
		
		' For incoming documents, a sale price is derived from the discounted cost only when none
		' is present yet, so a price the user typed is kept.
		If (TekParam.OdzemiRabatPaDodajMarza = "D") Then
			If (bVoForma.MojNar.VlIzl = "V") Then
				If (Not ImaProdCena()) Then
					PresmProdCena()
				End If
			End If
		End If
		
		PresmRazlCena()
		PresmDanEdIVkupno()
		
		txtRabat_Izlez = True
	End Function
	
	Private Function txtPCena_Izlez() As Boolean
		
		PresmRazlCena()
		txtPCena_Izlez = True
		
	End Function
	
	''' <summary>
	''' Acts only when the tariff code differs from bBeseSifraTar. On documents that are not
	''' outgoing, or when the code gives no rate, the field reverts to the old code. On success the
	''' code and its rate are written to the current grid row.
	''' </summary>
	Private Sub txtSifraTar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifraTar.Validated
		Dim pProcOsn As Decimal
		Dim NovaSifraTar As String
		NovaSifraTar = txtSifraTar.Text.Trim()
		If (bBeseSifraTar <> NovaSifraTar) Then
			If (bVoForma.MojNar.VlIzl <> "I") Then
				'тарифа на влезни документи не се чита
				Beep()
				txtSifraTar.Text = bBeseSifraTar
				Exit Sub
			Else
				If (Not NajdiProcOsnOdTar(NovaSifraTar, pProcOsn)) Then
					Beep()
					txtSifraTar.Text = bBeseSifraTar
					Exit Sub
				Else
					MojList.Stavi("sifra_tar", txtSifraTar.Text.Trim())
					MojList.Stavi("procosn", System.Convert.ToString(pProcOsn))
					PrikDodPolinja()
					
				End If
			End If
		End If
	End Sub
	
	''' <summary>
	''' Recomputes the row values and then warns about insufficient stock. The warning is skipped
	''' for a blank article, incoming or negative-sign documents, when negative stock is globally
	''' allowed, for "S" orders with bNarSamoDat "D", and for BO or negative-allowed orders. It only
	''' warns and never rejects the quantity.
	''' </summary>
	Private Sub txtKolic_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKolic.Validated
		
		PresmDanEdIVkupno()
		
		'контрола за негативна вредност и залиха
		
		If (txtSifraArt.Text.Trim() = "") Then
			Exit Sub
		End If
		
		If (bVoForma.MojNar.VlIzl = "V") Then
			Exit Sub
		End If
		
		If (bVoForma.MojNar.Znak < 0) Then
			Exit Sub
		End If
		
		If (TekParam.IzlezDozvNegZal = "D") Then
			Exit Sub
		End If
		
		If (bVoForma.PodTipNar = "S") Then
			If (bVoForma.bNarSamoDat = "D") Then
				Exit Sub
			End If
		End If
		
		Dim NovaKol As Decimal
		Dim Razlika As Decimal
		
		If (bVoForma.MojNar.DaliBO <> "D") Then
			If (bVoForma.MojNar.DozvNeg <> "D") Then
				NovaKol = Konv.TxtVoDec(txtKolic.Text)
				Razlika = Konv.TxtVoDec(lblTekSost.Text) - Konv.TxtVoDec(lblTekRez.Text)
				
				' Available quantity is stock minus reserved, with a 0.000001 tolerance. Example:
				' stock 10 and reserved 3 let 7.0000005 pass, while 7.01 warns.
				If (CDbl(NovaKol) > CDbl(Razlika) + 0.000001) Then
					Beep()
					Msg.Kazi("nedovolna-zaliha")
				End If
			End If
		End If
		
	End Sub
	
	''' <summary>
	''' Returns one grid row's purchase amount, warehouse amounts without and with tax, tax split
	''' into two rate brackets, and weight. A row with a blank article gives zeros for every output.
	''' Example: qty 2, price 118 with tax, rate 18, no discount or cash percent gives Danok1 = 2 ×
	''' 118 / 1.18 × 18 / 100 = 36 (for a rate above bGranDanok) and NabIznos 236.
	''' </summary>
	Private Sub IznosRed(ByRef NabIznos As Decimal, ByRef MagIznos As Decimal, ByRef MagIznosDan As Decimal, ByVal KojRed As Integer, ByRef Danok1 As Decimal, ByRef Danok2 As Decimal, ByRef PDanok1 As Decimal, ByRef PDanok2 As Decimal, ByVal wProcKasa As Decimal, ByRef wTezina As Decimal)
		Dim ProcRab As Decimal
		Dim Kol, Cena, MagCena As Decimal
		Dim FaktorNab, FaktorCena, FaktorMag, FaktorMagSoD As Decimal
		
		If (Konv.ObjVoStr(MojList.Pole("sifra_art", KojRed)).Trim() = "") Then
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
		
		Dim pom As String
		
		pom = MojList.Pole("rabat", KojRed)
		If (pom.Trim() = "") Then
			ProcRab = 0
		Else
			ProcRab = System.Convert.ToDecimal(pom)
		End If
		
		pom = MojList.Pole("procosn", KojRed)
		Dim pProcOsn As Decimal
		Dim ProcDDV As Decimal
		If (pom.Trim() = "") Then
			pProcOsn = 0
		Else
			pProcOsn = System.Convert.ToDecimal(pom)
		End If
		ProcDDV = pProcOsn
		
		' When tax is not paid, ProcDDV is 0, which zeroes purchase tax; warehouse tax still uses
		' the full rate.
		If (bVoForma.chkPlatenDDV.CheckState = CheckState.Unchecked) Then
			FaktorNab = 1
			FaktorCena = 1
			ProcDDV = 0
		Else
			If (bVoForma.chkSoDanok.CheckState = CheckState.Checked) Then
				FaktorNab = 1
				FaktorCena = 1 + pProcOsn / 100
			Else
				FaktorNab = 1 + pProcOsn / 100
				FaktorCena = 1
			End If
		End If
		
		' FaktorMag strips tax from a tax-inclusive warehouse price, and FaktorMagSoD adds tax to
		' a tax-exclusive one. Example: MagCena 100 without tax at 18% gives MagIznos Kol × 100
		' and MagIznosDan Kol × 118.
		If (bVoForma.chkMagSoDanok.CheckState = CheckState.Checked) Then
			FaktorMag = 1 + pProcOsn / 100
			FaktorMagSoD = 1
		Else
			FaktorMag = 1
			FaktorMagSoD = 1 + pProcOsn / 100
		End If
		
		pom = MojList.Pole("kolic", KojRed)
		If (pom.Trim() = "") Then
			Kol = 0
		Else
			Kol = System.Convert.ToDecimal(pom)
		End If
		
		pom = MojList.Pole("cena", KojRed)
		If (pom.Trim() = "") Then
			Cena = 0
		Else
			Cena = System.Convert.ToDecimal(pom)
		End If
		pom = MojList.Pole("pcena", KojRed)
		If (pom.Trim() = "") Then
			MagCena = 0
		Else
			MagCena = System.Convert.ToDecimal(pom)
		End If
		
		wTezina = Konv.ObjVoDec(MojList.Pole("tezina", KojRed)) * Kol
		
		' A rate strictly above the threshold goes to bracket 1; a rate equal to the threshold
		' goes to bracket 2.
		If (pProcOsn > bGranDanok) Then
			Danok2 = 0
			PDanok2 = 0
			
			Danok1 = (Kol * Cena * (1 - (ProcRab / 100)) * (1 - (wProcKasa / 100)) / FaktorCena * ProcDDV) / 100
			
			PDanok1 = (Kol * MagCena / FaktorMag * pProcOsn) / 100
		Else
			Danok1 = 0
			PDanok1 = 0
			
			Danok2 = (Kol * Cena * (1 - (ProcRab / 100)) * (1 - (wProcKasa / 100)) / FaktorCena * ProcDDV) / 100
			
			PDanok2 = (Kol * MagCena / FaktorMag * pProcOsn) / 100
		End If
		
		NabIznos = System.Math.Round(Kol * Cena * FaktorNab * (1 - (ProcRab / 100)) * (1 - (wProcKasa / 100)), bZaokrStavkaDok)
		
		MagIznos = System.Math.Round(Kol * MagCena / FaktorMag, bZaokrStavkaDok)
		MagIznosDan = System.Math.Round(Kol * MagCena * FaktorMagSoD, bZaokrStavkaDok)
		
	End Sub
	
	''' <summary>
	''' Sums IznosRed over rows 1 to BrojNaRedici. Row amounts are rounded to bZaokrStavkaDok inside
	''' IznosRed; totals are then rounded again, and taxes to 2 decimals. ZMagDan keeps only the
	''' per-row rounding.
	''' </summary>
	Private Sub PrikSumi()
		Dim NabIznos, MagIznos, MagIznosDan As Decimal
		Dim Danok1, Danok2, PDanok1, PDanok2 As Decimal
		Dim ZNab, ZMag, ZMagDan, ZDanok1, ZDanok2 As Decimal
		Dim ZWTezina As Decimal
		Dim ZPDanok1, ZPDanok2 As Decimal
		Dim i As Integer
		Dim ProcKasa As Decimal
		Dim NajGolemaRedica As Integer
		
		NajGolemaRedica = MojList.BrojNaRedici
		
		ZNab = 0
		ZMag = 0
		ZMagDan = 0
		ZDanok1 = 0
		ZDanok2 = 0
		ZPDanok1 = 0
		ZPDanok2 = 0
		ZWTezina = 0
		
		ProcKasa = bVoForma.MojNar.Kasa
		
		Dim ITezLokal As Decimal
		
		For i = 1 To NajGolemaRedica
			Call IznosRed(NabIznos, MagIznos, MagIznosDan, i, Danok1, Danok2, PDanok1, PDanok2, ProcKasa, ITezLokal)
			ZNab = ZNab + NabIznos
			ZMag = ZMag + MagIznos
			ZMagDan = ZMagDan + MagIznosDan
			ZDanok1 = ZDanok1 + Danok1
			ZDanok2 = ZDanok2 + Danok2
			ZPDanok1 = ZPDanok1 + PDanok1
			ZPDanok2 = ZPDanok2 + PDanok2
			ZWTezina = ZWTezina + ITezLokal
		Next 
		
		ZNab = System.Math.Round(ZNab, bZaokrSumaDok)
		ZMag = System.Math.Round(ZMag, bZaokrSumaDokInterna)
		
		ZDanok1 = System.Math.Round(ZDanok1, 2)
		ZDanok2 = System.Math.Round(ZDanok2, 2)
		ZPDanok1 = System.Math.Round(ZPDanok1, 2)
		ZPDanok2 = System.Math.Round(ZPDanok2, 2)
		
		lblNabVr.Text = ZNab.ToString(bSumaFormat)
		' The warehouse total shown is the one that matches the warehouse tax-inclusion state.
		If (bVoForma.chkMagSoDanok.CheckState = CheckState.Checked) Then
			lblMagVr.Text = ZMagDan.ToString(bSumaFormat)
		Else
			lblMagVr.Text = ZMag.ToString(bSumaFormat)
		End If
		
		lblIznosDanok.Text = (ZDanok1 + ZDanok2).ToString(bSumaFormat)
		lblIznosTar1.Text = ZDanok1.ToString(bSumaFormat)
		lblIznosTar2.Text = ZDanok2.ToString(bSumaFormat)
		
		' With PrikTezStavka "D", the tax total label is overwritten by the summed weight.
		If (bVoForma.PrikTezStavka = "D") Then
			lblIznosDanok.Text = (BazaArtikl.PresmTezinaZaPrikaz(ZWTezina)).ToString("0.00")
		End If
		
	End Sub
	
	''' <summary>
	''' Sets the display formats of the numeric edit boxes and copies the rounding precisions and
	''' tax-bracket threshold into the fields read by PresmProdCena, IznosRed and PrikSumi.
	''' </summary>
	Private Sub PostaviNumParam()
		
		txtCena.PostaviFormat(2, 5, 100000000, bCenaFormat)
		txtPCena.PostaviFormat(2, 5, 100000000, bPCenaFormat)
		
		txtKolic.PostaviFormat(0, 3, 9999999, bKolicFormat)
		txtPakuv.PostaviFormat(0, 1, 9999999, bPakuvFormat)
		
		txtRezerKolic.PostaviFormat(0, 3, 9999999, Nothing)
		txtKolicBO.PostaviFormat(0, 3, 9999999, Nothing)
		
		bSumaFormat = NumTextBox.NajdiFormat(2, 2)
		
		bZaokrPCena = TekParam.ZaokrPcena
		
		bGranDanok = bVoForma.MojNar.GranDanok
		bZaokrSumaDok = bVoForma.MojNar.ZaokrSumaDok
		bZaokrSumaDokInterna = bVoForma.MojNar.ZaokrSumaDokInterna
		bZaokrStavkaDok = bVoForma.MojNar.ZaokrStavkaDok
		
	End Sub
End Class
