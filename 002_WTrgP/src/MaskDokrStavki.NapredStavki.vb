' Switches the document-item area into its enlarged editing mode. It shows or hides the side
' panels, sizes pnlStavki, and sets the width and read-only state of each grid column from the
' document kind (Sifra_Za), the form's settings and TekParam. The blocks run in a fixed order and
' later ones overwrite column widths set by earlier ones, so moving a block changes the result.
' PrikSkrijMagCena and PrikSkrijDokCena narrow or widen pcena and cena by the user's NabavniCeni
' privilege and read the read-only state set just before them. NazadStavki returns to the compact
' layout, and the grid event handler toggles editing of price and discount cells unless document
' settings forbid it.
Option Strict Off
Option Explicit On

Partial Public Class MaskDokrStavki

	Public Sub NapredStavki()

		' The fixed-price panel logic runs only when one of these three values is positive;
		' otherwise the panel is hidden and bFceAnaliza is cleared in the Else branch.
		If TekParam.CeniFixKolku > 0 OrElse PredvidenaCena > 0 OrElse PredvidenaCenaM > 0 Then

			bFceAnaliza = True
			' A predicted price shows pnlKoiCeni for any Sifra_Za; ZabrFixniCeni "D" leaves the
			' panel visible but disabled.
			If bVoForma.MojDokr.Sifra_Za = "1" OrElse bVoForma.MojDokr.Sifra_Za = "3" OrElse PredvidenaCena > 0 OrElse PredvidenaCenaM > 0 Then
				pnlKoiCeni.Visible = True
				If bVoForma.ZabrFixniCeni = "D" Then
					pnlKoiCeni.Enabled = False
				End If
			Else
				pnlKoiCeni.Visible = False
			End If

			' bFceForsiran wins over FixCeProzor. Otherwise "D" shows the panel for every document
			' kind, "V" only for Sifra_Za "2" and "I" only for the others.
			If bFceForsiran Then
				bFcePrikazan = True
			ElseIf bVoForma.MojDokr.Sifra_Za = "2" Then
				If TekParam.FixCeProzor = "D" OrElse TekParam.FixCeProzor = "V" Then
					bFcePrikazan = True
				Else
					bFcePrikazan = False
				End If
			Else
				If TekParam.FixCeProzor = "D" OrElse TekParam.FixCeProzor = "I" Then
					bFcePrikazan = True
				Else
					bFcePrikazan = False
				End If
			End If

			' "N" stops the analysis without touching bFcePrikazan, so with bFceForsiran set and
			' FixCeProzor "N" the panel is shown while bFceAnaliza is False.
			If TekParam.FixCeProzor = "N" Then bFceAnaliza = False

			pnlFce.Visible = bFcePrikazan

			If bFcePrikazan Then PrikFceSite()
		Else
			pnlFce.Visible = False
			bFceAnaliza = False
		End If

		' The pnlSkol panel depends only on whether OrgSpecZal1 is non-empty.
		If TekParam.OrgSpecZal1 <> "" Then
			bSkolPrikazan = True
		Else
			bSkolPrikazan = False
		End If

		pnlSkol.Visible = bSkolPrikazan

		If bSkolPrikazan Then PrikSKolSite()

		Dim wSir As Int32
		' The width is built up from a base. For example, KonvZelezo, DaliPelveLin and the margin
		' column all set gives 990 + 220 + 70 = 1280, and the maximum is 1400.
		wSir = 890
		If TekParam.KonvZelezo = "D" Then wSir = 990
		If TekParam.DaliPelveLin = "D" Then wSir = wSir + 220
		If bVoForma.PrikKolonaMarza = "D" Then wSir = wSir + 70

		If TekParam.PrikVrMatDokMaska = "D" AndAlso TekParam.KatalBrSys = "D" Then wSir = wSir + 120

		' OffVisoka moves the top up and adds the same amount to the height, so the bottom edge
		' stays at 206 + 325 = 531; for example, OffVisoka 20 gives top 186 and height 345.
		pnlStavki.Location = New Point(0, 206 - OffVisoka)
		pnlStavki.Size = New Size(wSir, 325 + OffVisoka)
		pnlStavki.BringToFront()

		' Marks enlarged mode; NazadStavki clears it again.
		bAktiven = True

		PrikSumi()

		' Reset on every call and set again only in the Sifra_Za "2", OeGM "G" branch below.
		bStaviNabCenaVoProd = False
		If bVoForma.MojDokr.Sifra_Za = "2" Then
			If bVoForma.MojDokr.OeGM = "G" Then
				' And binds tighter than OrElse, so this reads (ProdCenaVlez "N" and
				' ProdCenaVlezOrg not "D") or ProdCenaVlezOrg "N": the document's "N" always locks
				' pcena, and its "D" overrides a global "N".
				If TekParam.ProdCenaVlez = "N" AndAlso bVoForma.MojDokr.ProdCenaVlezOrg <> "D" OrElse bVoForma.MojDokr.ProdCenaVlezOrg = "N" Then
					MojList.PoleSetReadOnly("pcena", True)
					bStaviNabCenaVoProd = True
					' Jumps past the VleziCenaM check so that pcena stays locked.
					GoTo PostaviDaliSeVnesuva
				End If
			End If

			If VleziCenaM = "N" Then
				MojList.PoleSetReadOnly("pcena", True)
			Else
				MojList.PoleSetReadOnly("pcena", False)
			End If

		ElseIf bVoForma.MojDokr.OstaviNabc = "D" Then

			' This branch is reached only for Sifra_Za other than "2".
			MojList.PoleSetReadOnly("pcena", False)

		ElseIf bVoForma.MojDokr.Sifra_Za = "3" AndAlso bVoForma.MojDokr.PosCenaPriPren = "D" Then

			If VleziCenaM = "N" Then
				MojList.PoleSetReadOnly("pcena", True)
			Else
				MojList.PoleSetReadOnly("pcena", False)
			End If

		Else
			' Every remaining combination of document kind and settings locks pcena.
			MojList.PoleSetReadOnly("pcena", True)
		End If
PostaviDaliSeVnesuva:

		' The discount opens when RabatAktSekogas is "S" for both kinds, "V" only for Sifra_Za "2"
		' and "I" only for "1"; any other case falls through to the lock below.
		If bVoForma.MojDokr.Sifra_Za = "2" Then
			If bVoForma.RabatAktSekogas = "S" OrElse bVoForma.RabatAktSekogas = "V" Then
				MojList.PoleSetReadOnly("rabat", False)
				GoTo PostaviDaliSeVnesuvaRabat
			End If

		ElseIf bVoForma.MojDokr.Sifra_Za = "1" Then
			If bVoForma.RabatAktSekogas = "S" OrElse bVoForma.RabatAktSekogas = "I" Then
				MojList.PoleSetReadOnly("rabat", False)
				GoTo PostaviDaliSeVnesuvaRabat
			End If
		End If

		MojList.PoleSetReadOnly("rabat", True)
PostaviDaliSeVnesuvaRabat:

		' When price entry is allowed, order-only invoicing still locks cena for document codes 1,
		' 3, 71 and 73, the same set used for sifra_art below and in MojList_BaraAktiviranjePole.
		If VleziCena = "N" Then
			MojList.PoleSetReadOnly("cena", True)
			If TekParam.KonvZelezo = "D" Then MojList.PoleSetReadOnly("cenakgr", True)

		Else
			If bVoForma.FaktSamoPoNar = "D" Then
				If bVoForma.MojDokr.Sifra_dok = "1" OrElse bVoForma.MojDokr.Sifra_dok = "3" OrElse bVoForma.MojDokr.Sifra_dok = "71" OrElse bVoForma.MojDokr.Sifra_dok = "73" Then
					MojList.PoleSetReadOnly("cena", True)
					GoTo PostaviCena
				End If
			End If
			MojList.PoleSetReadOnly("cena", False)
		End If
PostaviCena:

		If bVoForma.FaktSamoPoNar = "D" Then
			If bVoForma.MojDokr.Sifra_dok = "1" OrElse bVoForma.MojDokr.Sifra_dok = "3" OrElse bVoForma.MojDokr.Sifra_dok = "71" OrElse bVoForma.MojDokr.Sifra_dok = "73" Then
				MojList.PoleSetReadOnly("sifra_art", True)
				GoTo PostaviSifaraArt
			End If
		End If
		MojList.PoleSetReadOnly("sifra_art", False)
PostaviSifaraArt:

		' A width of 0 hides the column, and it is also made read-only. A visible column is 80 or
		' 55 wide depending on Kgr_AltKolic.
		If bVoForma.MojDokr.AltKolicDali = "D" OrElse bVoForma.MojDokr.AltKolicDali = "A" OrElse bVoForma.MojDokr.DokCenaDevTipD = "D" Then
			If TekParam.Kgr_AltKolic = "D" Then
				MojList.PoleSetSirina("altkolic", 80)
			Else
				MojList.PoleSetSirina("altkolic", 55)
			End If
			MojList.PoleSetReadOnly("altkolic", False)
		Else
			MojList.PoleSetSirina("altkolic", 0)
			MojList.PoleSetReadOnly("altkolic", True)
		End If

		' Supplier columns appear only for non-"2" documents. pcena stays visible only for a
		' transfer with PosCenaPriPren "D", and there rabat is hidden instead.
		If bVoForma.MojDokr.DobavStavrKoga = "I" AndAlso bVoForma.MojDokr.Sifra_Za <> "2" Then
			MojList.PoleSetSirina("dobav", 70)
			MojList.PoleSetReadOnly("dobav", False)
			MojList.PoleSetSirina("dobavime", 150)
			If bVoForma.MojDokr.Sifra_Za = "3" AndAlso bVoForma.MojDokr.PosCenaPriPren = "D" Then
				MojList.PoleSetSirina("pcena", 70)
				MojList.PoleSetSirina("rabat", KonfSirinaSkriena)
			Else
				MojList.PoleSetSirina("pcena", KonfSirinaSkriena)
			End If
			MojList.PoleSetSirina("imeart", 250)
		Else
			MojList.PoleSetSirina("dobav", 0)
			MojList.PoleSetReadOnly("dobav", True)
			MojList.PoleSetSirina("dobavime", 0)
		End If

		' With KonvZelezo "D" this block leaves cenakgr as set above. Otherwise cenakgr is
		' editable only when the document code is listed in acTipDokTokenOtkup.
		If TekParam.KonvZelezo <> "D" Then

			If TekParam.KonvZelezo <> "D" AndAlso bVoForma.TipDokTokenOtkup <> "" _
				AndAlso Array.IndexOf(bVoForma.acTipDokTokenOtkup, bVoForma.MojDokr.Sifra_dok) >= 0 Then

				MojList.PoleSetSirina("imeart", 200)
				MojList.PoleSetSirina("cenakgr", 60)
				MojList.PoleSetReadOnly("cenakgr", False)

			Else

				MojList.PoleSetSirina("cenakgr", 0)
				MojList.PoleSetReadOnly("cenakgr", True)

			End If

		End If

		If bVoForma.MojDokr.CRRStavrKoga = "D" Then
			MojList.PoleSetSirina("crr", 40)
			MojList.PoleSetReadOnly("crr", False)
			MojList.PoleSetSirina("crrime", 150)
			' Longer article codes (ArtSir above 6) get a wider sifra_art column, paid for by a
			' narrower imeart.
			If TekParam.ArtSir > 6 Then
				MojList.PoleSetSirina("sifra_art", 90)
				MojList.PoleSetSirina("imeart", 200)
			Else
				MojList.PoleSetSirina("imeart", 250)
			End If
		Else
			MojList.PoleSetSirina("crr", 0)
			MojList.PoleSetReadOnly("crr", True)
			MojList.PoleSetSirina("crrime", 0)

		End If

		' Showing the order-link column hides rabat, which overrides the rabat width set for
		' transfers above.
		If TrebaNarVrska() Then
			MojList.PoleSetSirina("narv", 90)
			MojList.PoleSetReadOnly("narv", False)
			MojList.PoleSetSirina("rabat", 0)
		Else
			MojList.PoleSetSirina("narv", 0)
			MojList.PoleSetReadOnly("narv", True)
		End If

		' The privilege-based hiding runs after the column setup above, so it overrides the
		' earlier pcena widths. It also relies on the pcena read-only state already being set.
		PrikSkrijMagCena()
		PrikSkrijDokCena()

		' The ucesosn column trades imeart width (290 against 320) and the rstatus column, and the
		' form grows by 100 every time this branch runs.
		If bVoForma.PovRabatiVoGrid = "2" Then
			If bVoForma.MojDokr.Sifra_Za = "1" AndAlso bVoForma.MojDokr.Rabati3 = "3" Then
				MojList.PoleSetSirina("ucesosn", 55)
				MojList.PoleSetReadOnly("ucesosn", False)
				MojList.PoleSetSirina("imeart", 290)
				MojList.PoleSetSirina("rstatus", 0)
				bVoForma.Width = bVoForma.Width + 100
			Else
				MojList.PoleSetSirina("ucesosn", 0)
				MojList.PoleSetReadOnly("ucesosn", True)
				MojList.PoleSetSirina("imeart", 320)
				MojList.PoleSetSirina("rstatus", 35)
			End If
		End If

		' The flag only decides the uceskol width here; the column's read-only state is left as it
		' was.
		Dim nTrosokKolic As Integer = 0
		If bVoForma.MojDokr.Rabati3 = "3" AndAlso bVoForma.MojDokr.KolicUslRabat = "A" Then
			nTrosokKolic = 1
		End If

		If nTrosokKolic = 1 And bVoForma.MojDokr.Sifra_Za = "1" Then

			MojList.PoleSetSirina("uceskol", 55)

		Else

			MojList.PoleSetSirina("uceskol", 0)

		End If
		' The list is split on commas without trimming, so each entry must match Sifra_oe exactly.
		' This block runs after the two above and overrides their ucesosn and uceskol settings.
		If bVoForma.PrikRabati3BezKU <> "" Then
			Dim biLista As String() = bVoForma.PrikRabati3BezKU.Split(","c)
			If bVoForma.MojDokr.Sifra_Za = "1" AndAlso bVoForma.MojDokr.Rabati3 = "3" AndAlso Array.IndexOf(biLista, bVoForma.MojDokr.Sifra_oe) >= 0 Then
				MojList.PoleSetSirina("ucesosn", 55)
				MojList.PoleSetReadOnly("ucesosn", False)
				MojList.PoleSetSirina("uceskol", 55)
				MojList.PoleSetReadOnly("uceskol", False)
				MojList.PoleSetSirina("imeart", 290)
				MojList.PoleSetSirina("rstatus", 0)
				MojList.PoleSetSirina("pcena", KonfSirinaSkriena)
				bVoForma.Width = bVoForma.Width + 100
			Else
				MojList.PoleSetSirina("ucesosn", 0)
				MojList.PoleSetReadOnly("ucesosn", True)
				MojList.PoleSetSirina("uceskol", 0)
				MojList.PoleSetReadOnly("uceskol", True)
				MojList.PoleSetSirina("imeart", 320)
				MojList.PoleSetSirina("rstatus", 35)
				' The hiding rules run again after this reset, so rights and settings still decide
				' the pcena width.
				MojList.PoleSetSirina("pcena", KonfSirinaPCena)
				PrikSkrijMagCena()
				PrikSkrijDokCena()
			End If
		End If
		' The tros column is shown only for incoming (VlIzl "V") documents of organisations listed
		' in acOrgSoFaktKolic.
		If TekParam.TrosFaktKolic = "D" Then
			If bVoForma.OrgSoFaktKolic <> "" AndAlso bVoForma.MojDokr.VlIzl = "V" AndAlso Array.IndexOf(bVoForma.acOrgSoFaktKolic, bVoForma.MojDokr.Sifra_oe) >= 0 Then
				MojList.PoleSetSirina("tros", 60)
				MojList.PoleSetReadOnly("tros", False)
				MojList.PoleSetSirina("imeart", 250)
				MojList.PoleSetSirina("rstatus", 0)
			Else
				MojList.PoleSetSirina("tros", 0)
				MojList.PoleSetReadOnly("tros", True)
				MojList.PoleSetSirina("imeart", 320)
				MojList.PoleSetSirina("rstatus", 35)
			End If
		End If

		' This matches the extra 70 added to wSir. When PrikKolonaMarza is not "D", the marza
		' column is left untouched.
		If bVoForma.PrikKolonaMarza = "D" Then

			If bVoForma.MojDokr.Sifra_Za = "2" Then
				MojList.PoleSetSirina("marza", wSirMarza)
				MojList.PoleSetReadOnly("marza", False)

			ElseIf bVoForma.SysKolonaMarza = "D" AndAlso bVoForma.MojDokr.Sifra_Za = "3" Then
				MojList.PoleSetSirina("marza", wSirMarza)
				MojList.PoleSetReadOnly("marza", False)
			Else
				MojList.PoleSetSirina("marza", 0)
				MojList.PoleSetReadOnly("marza", True)
			End If

		End If
	End Sub

	''' <summary>
	''' Hides pcena and the four price labels for Sifra_Za "1" without OstaviNabc when outgoing
	''' purchase prices are hidden or the user lacks the NabavniCeni privilege. Later checks in this
	''' method can widen or narrow pcena again.
	''' </summary>
	Private Sub PrikSkrijMagCena()
		If TekParam.MagCeSkrijIzlez = "D" OrElse modPrv.TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) = "N" Then
			If bVoForma.MojDokr.Sifra_Za = "1" AndAlso bVoForma.MojDokr.OstaviNabc <> "D" Then
				MojList.PoleSetSirina("pcena", KonfSirinaSkriena)
				lblTekCena.Visible = False
				lblMagVr.Visible = False
				lblpRazlCena.Visible = False
				lblRazlCena.Visible = False
			Else
				MojList.PoleSetSirina("pcena", KonfSirinaPCena)
				lblTekCena.Visible = True
				lblMagVr.Visible = True
				lblpRazlCena.Visible = True
				lblRazlCena.Visible = True

			End If
		End If

		' A read-only pcena is replaced by the row-value column at the same width. An editable
		' pcena is shown for the same document kinds as in PrikSkrijDokCena, and vrednred is then
		' hidden.
		If TekParam.PrikVrMatDokMaska = "D" Then
			If MojList.PoleGetReadOnly("pcena") Then
				MojList.PoleSetSirina("pcena", KonfSirinaSkriena)
				MojList.PoleSetSirina("vrednred", KonfSirinaPCena)
			Else
				If modPrv.TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) = "N" Then
					If bVoForma.MojDokr.Sifra_Za = "3" AndAlso bVoForma.MojDokr.PosCenaPriPren = "D" Then
						MojList.PoleSetSirina("pcena", KonfSirinaPCena)
					ElseIf bVoForma.MojDokr.Sifra_Za = "2" Then
						MojList.PoleSetSirina("pcena", KonfSirinaPCena)
					ElseIf bVoForma.MojDokr.OstaviNabc = "D" Then
						MojList.PoleSetSirina("pcena", KonfSirinaPCena)
					Else
						MojList.PoleSetSirina("pcena", KonfSirinaSkriena)
					End If
				Else
					MojList.PoleSetSirina("pcena", KonfSirinaPCena)
				End If
				MojList.PoleSetSirina("vrednred", 0)
			End If
		End If

		' Applied after the rules above, so this setting always wins for pcena within this method.
		If bVoForma.MagCSkrijKolona = "D" Then
			MojList.PoleSetSirina("pcena", KonfSirinaSkriena)
		End If

		If TekParam.PrikRazlMatDokMaska Then
			If bVoForma.MojDokr.Sifra_Za = "2" Then
				MojList.PoleSetSirina("razlc", KonfSirinaRazlC)
			Else
				MojList.PoleSetSirina("razlc", 0)
			End If
		End If
	End Sub

	Private Sub PrikSkrijDokCena()

		' Users who hold the NabavniCeni privilege are left unchanged by this method.
		If modPrv.TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) = "N" Then
			If bVoForma.MojDokr.Sifra_Za = "2" OrElse (bVoForma.MojDokr.Sifra_Za = "3" AndAlso bVoForma.MojDokr.Nabavni = "D") Then
				' For incoming documents, or purchase-price transfers without OstaviNabc, the
				' document price and labels are hidden and the method exits. pcena is hidden too,
				' unless it is a transfer with PosCenaPriPren other than "N".
				If bVoForma.MojDokr.OstaviNabc <> "D" Then
					MojList.PoleSetSirina("cena", KonfSirinaSkriena)
					lblTekCena.Visible = False
					lblMagVr.Visible = False
					lblpRazlCena.Visible = False
					lblRazlCena.Visible = False
					If (bVoForma.MojDokr.Sifra_Za = "2" AndAlso bVoForma.MojDokr.Nabavni = "D") OrElse (bVoForma.MojDokr.Sifra_Za = "3" AndAlso bVoForma.MojDokr.Nabavni = "D" AndAlso bVoForma.MojDokr.PosCenaPriPren = "N") Then
						MojList.PoleSetSirina("pcena", KonfSirinaSkriena)
					End If
					Exit Sub
				End If
			End If

			' In every other case cena gets a fixed width of 95 and the labels reappear. pcena
			' stays visible only for price-keeping transfers, incoming documents or OstaviNabc.
			MojList.PoleSetSirina("cena", 95)
			lblpRazlCena.Visible = True
			lblRazlCena.Visible = True
			lblTekCena.Visible = True
			lblMagVr.Visible = True
			If bVoForma.MojDokr.Sifra_Za = "3" AndAlso bVoForma.MojDokr.PosCenaPriPren = "D" Then
				MojList.PoleSetSirina("pcena", KonfSirinaPCena)
			ElseIf bVoForma.MojDokr.Sifra_Za = "2" Then
				MojList.PoleSetSirina("pcena", KonfSirinaPCena)
			ElseIf bVoForma.MojDokr.OstaviNabc = "D" Then
				MojList.PoleSetSirina("pcena", KonfSirinaPCena)
			Else
				MojList.PoleSetSirina("pcena", KonfSirinaSkriena)
				lblTekCena.Visible = False
				lblMagVr.Visible = False
			End If
		End If
	End Sub

	''' <summary>
	''' Restores the compact panel layout and hides both side panels. The column widths and
	''' read-only states set by NapredStavki are left as they are.
	''' </summary>
	Private Sub NazadStavki()
		pnlStavki.Location = New Point(0, 392)
		pnlStavki.Size = New Size(890, 140)
		pnlStavki.BringToFront()

		pnlFce.Visible = False
		pnlSkol.Visible = False

		bAktiven = False

	End Sub

	Private Sub MojList_BaraAktiviranjePole(ByVal KlucRedica As String) Handles MojList.BaraAktiviranjePole

		' Only these three columns react. Order-only invoicing with document codes 1, 3, 71 or 73
		' blocks any toggle.
		If KlucRedica = "rabat" OrElse KlucRedica = "pcena" OrElse KlucRedica = "cena" Then
			With bVoForma
				If .FaktSamoPoNar = "D" Then
					If (.MojDokr.Sifra_dok = "1") OrElse (.MojDokr.Sifra_dok = "3") OrElse (.MojDokr.Sifra_dok = "71") OrElse (.MojDokr.Sifra_dok = "73") Then
						Exit Sub
					End If
				End If

				' A character "N" in the setting strings blocks a toggle: position 1 blocks cena,
				' 2 blocks rabat and, for Sifra_Za "2", 3 blocks pcena. Sifra_Za "3" uses the
				' outgoing string only when its third character is "P". Strings shorter than
				' required skip these checks, so the toggle goes ahead.
				If bVoForma.DokVleziCenaRabIzl.Length >= 2 AndAlso .MojDokr.Sifra_Za = "1" Then

					If KlucRedica = "cena" AndAlso bVoForma.DokVleziCenaRabIzl.Substring(0, 1) = "N" Then
						' * PRV KARAKTER
						Exit Sub
					End If
					If KlucRedica = "rabat" AndAlso bVoForma.DokVleziCenaRabIzl.Substring(1, 1) = "N" Then
						' * VTOR KARAKTER
						Exit Sub
					End If

				ElseIf bVoForma.DokVleziCenaRabIzl.Length >= 3 AndAlso .MojDokr.Sifra_Za = "3" AndAlso bVoForma.DokVleziCenaRabIzl.Substring(2, 1) = "P" Then
					' * TRET KARAKTER SAMO KAJ PRENOS

					If KlucRedica = "cena" AndAlso bVoForma.DokVleziCenaRabIzl.Substring(0, 1) = "N" Then
						' * PRV KARAKTER
						Exit Sub
					End If
					If KlucRedica = "rabat" AndAlso bVoForma.DokVleziCenaRabIzl.Substring(1, 1) = "N" Then
						' * VTOR KARAKTER
						Exit Sub
					End If

				ElseIf bVoForma.DokVleziCenaRabVl.Length >= 3 AndAlso .MojDokr.Sifra_Za = "2" Then

					' For example, DokVleziCenaRabVl "DNN" on an incoming document lets cena
					' toggle but blocks rabat and pcena.
					If KlucRedica = "cena" AndAlso bVoForma.DokVleziCenaRabVl.Substring(0, 1) = "N" Then
						' * PRV KARAKTER
						Exit Sub
					End If
					If KlucRedica = "rabat" AndAlso bVoForma.DokVleziCenaRabVl.Substring(1, 1) = "N" Then
						' * VTOR KARAKTER
						Exit Sub
					End If
					If KlucRedica = "pcena" AndAlso bVoForma.DokVleziCenaRabVl.Substring(2, 1) = "N" Then
						' * TRET KARAKTER
						Exit Sub
					End If

				End If

			End With

			' Each allowed request flips the current state, so two requests in a row restore the
			' original setting.
			MojList.PoleSetReadOnly(KlucRedica, Not MojList.PoleGetReadOnly(KlucRedica))

		End If
	End Sub

End Class
