' Loads a source record by org unit, type and number, checks it against a series of parameter
' flags, and exits with a message at the first check that fails. If every check passes, it copies
' the record into MojDokr through KopirajOdDrugNar, then adjusts prices, rates, locations, dates
' and form fields through MatStavki and the form's controls. The order of the steps matters: the
' copy comes first, price steps follow, StavkiOdPocetok runs before location filtering, and
' CistoMojDokrDodeli runs before rates and the Real* link fields are set. The local ImaPromMagCC
' records whether any price step ran, and VidiCheckSoDanokNar runs only when none did.
Option Strict Off
Option Explicit On
Partial Public Class MaskDokr
	Inherits WTrgP.MaskOpst
	
	''' <summary>
	''' acStavkiStari and acNerealStari are only passed on to QualerexLokacija when wImaSpecLok is
	''' set, and wSpecLokac is also used for the location take-over check. Any exit before the
	''' KopirajOdDrugNar call leaves MojDokr's items unchanged.
	''' </summary>
	Private Sub CistoPrevOdProfra(ByVal OdOrgEd As String, ByVal OdTipNar As String, ByVal OdBrojDok As String, ByVal wImaSpecLok As Boolean, ByVal wSpecLokac As String, ByVal acStavkiStari() As Stavr, ByVal acNerealStari() As BazaDokr.NemaStavr)
		Dim ImaPromMagCC As Boolean
		Dim G As Greski
		Dim Grs As Greski
		Dim BazaNar As BazaNaracki
		Dim BazaKmnt As BazaKomint
		Dim DaliPakuvKr As Boolean
		Dim MatNarTipsv() As String
		Dim TipNarSoSamoStav As String
		Dim bDaliTipNarSoSamoStav As Boolean
		Dim arrTipNSoSamoStav() As String
		Dim RabatNar As Boolean
		Dim KakviKontr As BazaDokr.KakviKontrolniBroevi
		Dim POper As String
		Dim Arr() As String
		
		' This check applies only when DM5 is "D" or UpMal is set, and only for Sifra_dok "4",
		' Sifra_oe "101" and OdTipNar "26". Sifra_prim must be between 1 and 99 and equal OdOrgEd.
		' For example, Sifra_prim "0" shows the first message, while "15" against OdOrgEd "12"
		' shows the second.
		If TekParam.DM5 = "D" OrElse TekParam.UpMal Then
			If MojDokr.Sifra_dok.Trim = "4" AndAlso MojDokr.Sifra_oe.Trim = "101" AndAlso OdTipNar = "26" Then
				If Konv.ObjVoInt(MojDokr.Sifra_prim) <= 0 OrElse Konv.ObjVoInt(MojDokr.Sifra_prim) >= 100 Then
					Msg.Kazi("prvo-vnesi-org-prima", ".(1-99)")
					Exit Sub
				ElseIf MojDokr.Sifra_prim <> OdOrgEd Then
					Msg.Kazi("ne-odg-org-prima-nar")
					Exit Sub
				End If
			End If
		End If
		
		BazaNar = New BazaNaracki
		' The trimmed values are used for the load and are later stored in RealOe, RealDok and
		' RealBroj.
		OdOrgEd = OdOrgEd.Trim
		OdTipNar = OdTipNar.Trim
		OdBrojDok = OdBrojDok.Trim
		
		' If the load fails, the formatted key is shown and nothing on the form or in MojDokr has
		' been touched yet.
		If Not (BazaNar.Podigni(OdOrgEd, OdTipNar, OdBrojDok, PodigniOpcii.Postoecki, Grs)) Then
			Msg.Por("profaktnarnepostoi", UnvFormat.OeDokBroj(OdOrgEd, OdTipNar, OdBrojDok))
			Exit Sub
		End If
		
		' The user may confirm going on even if this location already took the record, since the
		' default answer is Ne. The take is recorded only when the record has items; a Nothing or
		' empty Stavki array records nothing.
		If NarPoLokac = "D" AndAlso MojDokr.Sifra_Za = "3" Then
			If UnvMater.VekeEPrevzemenaNarLok(BazaNar.NarID, wSpecLokac) Then
				If Not Msg.Norrelor("nar-lok-veke-prevz", DaNe.Ne) Then Exit Sub
			End If
			
			If BazaNar.Stavki Is Nothing OrElse UBound(BazaNar.Stavki) < 0 Then
				'U narackata nema stavki
				
			Else
				UnvMater.ZacuvajPrevzemenaNarLok(BazaNar.NarID, wSpecLokac)
			End If
		End If
		
		' A non-empty FraTipdSamo restricts the current Sifra_dok to the values in that list.
		If BazaNar.FraTipdSamo <> "" Then
			If Not UnvPole.ElementLiEVoLista(MojDokr.Sifra_dok, BazaNar.FraTipdSamo) Then
				Msg.Kazi("moze-nar-samo-vo-tipdok", BazaNar.FraTipdSamo)
				Exit Sub
			End If
		End If
		
		If TekParam.StatDokFors = "D" Then
			' When StatDokFors is "D", only records whose StatDokNar is "N" pass this check.
			If BazaNar.StatDokNar <> "N" Then
				Msg.Por("narnal")
				Exit Sub
			End If
		End If
		
		POper = BazaNar.NacinZatv
		
		' NacinZatv, kept in POper, is passed both here and to KopirajOdDrugNar, so the
		' realization check and the copy use the same mode.
		If UnvMater.NarCelaRealDali(BazaNar.Realiziran, POper) Then
			Msg.Por("profaktnarreal", UnvFormat.OeDokBroj(OdOrgEd, OdTipNar, OdBrojDok))
			Exit Sub
		End If
		
		If (TekParam.SifAvtoDel = "D" AndAlso MojDokr.Sifra_dok = "1") Then
			If BlokiranKom(BazaNar.Sifra_Kup) Then
				Msg.Por("dozvlispkom")
				Exit Sub
			End If
		ElseIf MojDokr.VlIzl = "I" AndAlso MojDokr.Znak >= 0 AndAlso TekParam.SifAvtoDel <> "D" Then
			If BlokiranKom(BazaNar.Sifra_Kup) Then
				Msg.Por("nnedozvispkom")
				Me.txtSifra_kup.Text = ""
				MojDokr.Sifra_Kup = ""
				Exit Sub
			End If
		End If
		
		If PakuvOpc = "K" Then DaliPakuvKr = True
		
		' There are two copy paths. The IzlFriFix mask, or NarPrevzRokUces "D", passes fixed True
		' flags where the other path passes RabatPov, RabatNar and ZapDvizSoNac.
		If bTipMaska = MaskDokr.TipoviMaskaDokr.IzlFriFix OrElse NarPrevzRokUces = "D" Then
			Dim RabatIsto, LisNajl As Boolean
			
			RabatIsto = False
			If TekParam.SistemNarNalozuv = "D" Then RabatIsto = True
			
			LisNajl = True
			TipNarSoSamoStav = ""
			bDaliTipNarSoSamoStav = False
			' TipNarPrevzUsl is a comma list that is matched exactly after Split. For example,
			' "5,7" with Sifra_Nar "7" gives True, but "5, 7" does not, because the element is "
			' 7".
			If TipNarPrevzUsl <> "" Then
				TipNarSoSamoStav = TipNarPrevzUsl
				arrTipNSoSamoStav = TipNarSoSamoStav.Split(",")
				If Array.IndexOf(arrTipNSoSamoStav, BazaNar.Sifra_Nar) >= 0 Then bDaliTipNarSoSamoStav = True
			End If
			
			' Here LisNajl, which is always True, sits in the position that the other path fills
			' with RabatNar.
			MojDokr.KopirajOdDrugNar(BazaNar, True, True, True, False, False, bDaliTipNarSoSamoStav, False, True, LisNajl, POper, DaliPakuvKr, True, TipNarBO, wTipNPrevzKolTrans)
			' Rok is zeroed after the copy, so the value the copy set is overwritten for these
			' Sifra_dok values.
			If ImaTipDRok0(MojDokr.Sifra_dok) Then MojDokr.Rok = 0
			NapolniKasaAkoTreba(MojDokr.Sifra_Kup)
			
			If OstaviCenRabOdNar <> "D" Then
				' In this path, predicted prices are rearranged only for types listed in
				' acTipNarSoPrevzRokZemiKonfceni.
				If Array.IndexOf(acTipNarSoPrevzRokZemiKonfceni, BazaNar.Sifra_Nar) >= 0 Then
					If MatStavki.PredvidenaCena > 0 OrElse MatStavki.PredvidenaCenaM > 0 Then
						MatStavki.SrediPredvCeni()
						ImaPromMagCC = True
						' StaviCeniVoMagCeni needs PredvidenaCena to equal exactly CeniFixKolku +
						' 1 (for example 4 when CeniFixKolku is 3), PredvidenaCenaM to be 0, and
						' the parameter to be "D".
						If MatStavki.PredvidenaCena = TekParam.CeniFixKolku + 1 AndAlso MatStavki.PredvidenaCenaM = 0 AndAlso TekParam.ZemiStr("nar_prevz_pren_magc") = "D" Then
							MatStavki.StaviCeniVoMagCeni()
						End If
					End If
				End If
			End If
		Else
			If RabatOdPodgr = "D" Then
				RabatNar = True
			End If
			
			Dim ZapDvizSoNac As Boolean
			ZapDvizSoNac = False
			If (FaktSamoPoNar = "D") Then ZapDvizSoNac = True
			If TekParam.SistemNarNalozuv = "D" Then ZapDvizSoNac = True
			
			Dim RabatPov As Boolean
			RabatPov = False
			' Rabati3 "3" turns on both RabatPov and RabatNar. RabatOdPodgr "D" turns on RabatNar
			' alone.
			If MojDokr.Rabati3 = "3" Then
				RabatPov = True
				RabatNar = True
			End If
			
			TipNarSoSamoStav = ""
			bDaliTipNarSoSamoStav = False
			If TipNarPrevzUsl <> "" Then
				TipNarSoSamoStav = TipNarPrevzUsl
				Arr = TipNarSoSamoStav.Split(",")
				If Array.IndexOf(Arr, BazaNar.Sifra_Nar) >= 0 Then bDaliTipNarSoSamoStav = True
			End If
			
			MojDokr.KopirajOdDrugNar(BazaNar, True, True, RabatPov, False, False, bDaliTipNarSoSamoStav, False, True, RabatNar, POper, DaliPakuvKr, ZapDvizSoNac, TipNarBO, wTipNPrevzKolTrans)
			If ImaTipDRok0(MojDokr.Sifra_dok) Then MojDokr.Rok = 0
			
			' The source date is kept under the same condition that later skips DenesenDatumStavi,
			' so the two steps agree. Types "94" and "940" are excluded.
			If RokDatPrevzNar = "K" AndAlso Not NarOdProdQualerex(OdTipNar) Then MojDokr.Datum_dok = BazaNar.Datum_dok
			
			If OstaviCenRabOdNar <> "D" Then
				' Applying cost prices also checks both tax checkboxes, and StaviPlanskiCeni later
				' reads those checkboxes.
				If MatStavki.TrebaPredlNab(MojDokr) Then
					MatStavki.StaviNabCenOdKata()
					Me.chkSoDanok.Checked = True
					Me.chkMagSoDanok.Checked = True
				End If
			End If
			
			If OstaviCenRabOdNar <> "D" Then
				' Only the first matching branch of this ElseIf chain runs. Every branch except
				' the first after PredvidenaCena sets ImaPromMagCC.
				If MatStavki.PredvidenaCena > 0 OrElse MatStavki.PredvidenaCenaM > 0 Then
					MatStavki.SrediPredvCeni()
					ImaPromMagCC = True
					If MatStavki.PredvidenaCena = TekParam.CeniFixKolku + 1 AndAlso MatStavki.PredvidenaCenaM = 0 AndAlso TekParam.ZemiStr("nar_prevz_pren_magc") = "D" Then
						MatStavki.StaviCeniVoMagCeni()
					End If
					If MatStavki.PredvidenaCenaM = 0 AndAlso CenaGrupaPredl = "D" Then
						If MojDokr.Sifra_Za = "3" Then
							MatStavki.SrediFixCeniTX(MojDokr.Sifra_prim, True)
						Else
							MatStavki.SrediFixCeniTX(MojDokr.Sifra_oe, True)
						End If
						ImaPromMagCC = True
					End If
				ElseIf MatStavki.TrebaPredlNab(MojDokr) AndAlso MatStavki.TrebaPredlCistoPoGrupaOe(MojDokr) Then
					MatStavki.SrediFixCeniTX(MojDokr.Sifra_oe, False)
					ImaPromMagCC = True
				ElseIf MojDokr.Sifra_Za = "3" AndAlso MaskDokrStavki.TrebaPredlSpecDok(MojDokr) OrElse (MatStavki.TrebaPredlNab(MojDokr) AndAlso TekParam.TxOrgOsnProdC <> "") Then
					MatStavki.SrediFixCeniTX("", False)
					ImaPromMagCC = True
				ElseIf MojDokr.Sifra_Za = "3" AndAlso TekParam.PrevzFixcMal > 0 Then
					MatStavki.StaviFixCenOdKata(TekParam.PrevzFixcMal)
					Me.chkSoDanok.Checked = True
					Me.chkMagSoDanok.Checked = True
					ImaPromMagCC = True
				ElseIf CenaGrupaPredl = "D" AndAlso Not wImaSpecLok Then
					If MojDokr.Sifra_Za = "3" Then
						MatStavki.SrediFixCeniTX(MojDokr.Sifra_prim, True)
					Else
						MatStavki.SrediFixCeniTX(MojDokr.Sifra_oe, True)
					End If
					ImaPromMagCC = True
				End If
			End If
			
			If PrevzNarDajTendCeni = "D" Then
				If TendCeniMat = "I" OrElse TendCeniMat = "2" Then
					If MojDokr.VlIzl = "I" AndAlso MojDokr.Sifra_Za = "1" Then
						' The client code is taken from the source record, and the validation
						' handler is called directly with Nothing arguments before StaviTendCeni
						' runs.
						Me.txtSifra_kup.Text = BazaNar.Sifra_Kup
						Me.txtSifra_kup_Validated(Nothing, Nothing)
						MatStavki.StaviTendCeni()
					End If
				End If
			End If
		End If
		
		' This step runs after either copy path, but never when Sifra_Za is "3".
		If TipDPrikMagCPrevzNar.Trim <> "" AndAlso MojDokr.Sifra_Za <> "3" Then
			MatNarTipsv = (TipDPrikMagCPrevzNar.Split(","))
			If Array.IndexOf(MatNarTipsv, BazaNar.Sifra_Nar) >= 0 Then
				MatStavki.PostaviKatCenaM()
			End If
		End If
		
		Dim TmpSo As String
		
		If KomercOdKom = "P" AndAlso MojDokr.Sifra_Za = "1" Then
			TmpSo = BazaNar.Sifra_Obj
			' A Sifra_Obj of "0" is treated the same as an empty one and falls back to the client
			' record.
			If TmpSo = "0" Then TmpSo = ""
			If TmpSo <> "" Then
				Dim BazaKO As BazaKObj
				
				BazaKO = New BazaKObj
				If BazaKO.Podigni(BazaNar.Sifra_Kup, TmpSo, PodigniOpcii.Postoecki, Grs) Then
					' Def_PatnikOE "2" selects the second field. If the load fails, the textbox
					' keeps its old text, but the handler below still runs.
					If MojDokr.Def_PatnikOE = "2" Then
						Me.txtSifra_Pat.Text = BazaKO.Sifra_Pat2.Trim
					Else
						Me.txtSifra_Pat.Text = BazaKO.Sifra_Pat.Trim
					End If
				End If
			Else
				BazaKmnt = New BazaKomint
				If BazaKmnt.Podigni(BazaNar.Sifra_Kup, PodigniOpcii.Postoecki, Grs) Then
					If MojDokr.Def_PatnikOE = "2" Then
						Me.txtSifra_Pat.Text = BazaKmnt.Sifra_pat2.Trim
					Else
						Me.txtSifra_Pat.Text = BazaKmnt.Sifra_pat.Trim
					End If
				End If
			End If
			Me.txtSifra_pat_Validated(Nothing, Nothing)
		End If
		
		If OstaviCenRabOdNar <> "D" Then
			If MojDokr.DokCenaDevTipD = "D" Then
				'Kaj ima dev tip, doagja da se primi devizej, ali da ostane domasna cena
				If AltKolicEDevCena = "D" AndAlso BazaNar.DaliDev = "D" Then
					' Alternate quantities are filled with foreign-currency prices only when the
					' source record is marked DaliDev "D".
					ProvStaviDevCeniOdDevNar(BazaNar)
				End If
			End If
		End If
		
		If OstaviCenRabOdNar <> "D" Then
			If bGledajVoCenPrevzNar = "D" Then
				StaviProdCeniOdCenovnik(BazaNar)
			End If
		End If
		
		If OstaviCenRabOdNar <> "D" Then
			If MojDokr.VleciPlanskaC = "D" Then
				Dim SodS As String
				Dim MagS As String
				
				SodS = "D"
				MagS = "D"
				' The flags reflect the checkboxes as earlier price steps left them, which is why
				' this step comes after those steps.
				If Not Me.chkSoDanok.Checked Then SodS = "N"
				If Not Me.chkMagSoDanok.Checked Then MagS = "N"
				MatStavki.StaviPlanskiCeni(SodS, MagS)
			End If
		End If
		
		If TekParam.DM5 = "D" OrElse TekParam.UpMal Then
			If MojDokr.VlIzl = "I" OrElse MojDokr.Sifra_Za = "3" Then
				MatStavki.StaviCeniDM()
			End If
		End If
		
		' The items are positioned at the start before the location filters below work through
		' them.
		MatStavki.StavkiOdPocetok()
		
		If OstaviCenRabOdNar <> "D" Then
			' Only the first matching branch runs. The special-location path takes priority over
			' the parameter and type-list paths.
			If wImaSpecLok Then
				MatStavki.QualerexLokacija(Me.txtSifra_oe.Text, wSpecLokac, BazaNar.NarID, acStavkiStari, acNerealStari, acArtKolic)
			ElseIf TekParam.ZemiStr("pecnaracpolok") = "D" Then
				' Types "96" and "97", and "89" when Sifra_Za is "2", get catalogue cost prices
				' instead of location filtering.
				If OdTipNar = "96" OrElse OdTipNar = "97" OrElse (OdTipNar = "89" AndAlso MojDokr.Sifra_Za = "2") Then
					MatStavki.StaviKatNabCeniVoDokCena()
				Else
					Dim TekOe As String
					TekOe = Me.txtSifra_oe.Text
					' A non-empty LokacijaOE overrides the org unit textbox, and the value "X"
					' turns filtering off entirely.
					If MojDokr.LokacijaOE <> "" Then TekOe = MojDokr.LokacijaOE
					If MojDokr.LokacijaOE <> "X" Then
						MatStavki.SamoOdLokacija(TekOe)
					End If
				End If
			ElseIf wTipNPrevzPoLokac <> "" Then
				MatNarTipsv = (wTipNPrevzPoLokac.Split(","))
				If Array.IndexOf(MatNarTipsv, BazaNar.Sifra_Nar) >= 0 Then
					MatStavki.SamoOdNarLokacija(MojDokr.LokacijaTipD)
				End If
			ElseIf PozListaLok = "D" Then
				' Sifra_dok "224" keeps only location "P", "4" keeps everything except "P", and
				' any other Sifra_dok is left as is.
				If MojDokr.Sifra_dok = "224" Then
					MatStavki.SamoOdLokacija("P")
				ElseIf MojDokr.Sifra_dok = "4" Then
					MatStavki.SamoOdOsvenLokacija("P")
				End If
			End If
		End If
		
		If PredlKontrBrPrevzNar = "D" AndAlso MojDokr.DaliRokKontr = "D" AndAlso MojDokr.VlIzl = "I" Then
			'Predlagame kontrolni broevi
			KakviKontr = UnvRokKontr.TrebaKontrSer("", "D", MojDokr.DaliRokKontr)
			' Control numbers are proposed only when TrebaKontrSer reports the KontrolniBroevi
			' kind.
			If KakviKontr = BazaDokr.KakviKontrolniBroevi.KontrolniBroevi Then
				MatStavki.PredloziKontrBr()
			End If
		End If
		
		' The empty branch keeps the source date set earlier. Every other case resets the date to
		' today.
		If RokDatPrevzNar = "K" AndAlso Not NarOdProdQualerex(OdTipNar) Then
			
		Else
			MojDokr.DenesenDatumStavi()
		End If
		
		' NarPrevzRokUces "D" passes "N", and every other value passes "D".
		If NarPrevzRokUces = "D" Then
			CistoMojDokrDodeli("N")
		Else
			CistoMojDokrDodeli("D")
		End If
		
		If Not MojDokr.Stavki Is Nothing AndAlso MojDokr.Stavki.Length > 0 Then
			If PreduprDobPriPriem = "D" AndAlso MojDokr.VlIzl = "V" AndAlso MojDokr.Sifra_Kup <> "" AndAlso MojDokr.Sifra_Kup <> KomintPrenSmetka Then
				Dim i2 As Integer
				Dim BNarArt As BazaArtikl
				Dim GrN As Greski
				Dim Kupuvac As String
				
				' One BazaArtikl is loaded for each item, and a message is shown for each item
				' whose Kto differs from the client. For example, three such items give three
				' messages.
				For i2 = 0 To MojDokr.Stavki.Length - 1
					BNarArt = New BazaArtikl
					Kupuvac = ""
					If BNarArt.Podigni(MojDokr.Stavki(i2).STSifra_Art, PodigniOpcii.Postoecki, GrN) Then
						Kupuvac = BNarArt.Kto.Trim
					End If
					If Kupuvac <> "" AndAlso MojDokr.Sifra_Kup <> Kupuvac Then
						Msg.Kazi("ArtOdDob", " " & Kupuvac)
					End If
				Next
			End If
		End If
		
		If MojDokr.OsnUslProd = "D" Then
			' The client, discount and due period are captured after the copy, and the related
			' fields are then locked against editing.
			With MonitKomint
				.Sifra_Kup = MojDokr.Sifra_Kup
				.UcesOsn = MojDokr.Uces
				.RokDosp = MojDokr.Rok
			End With
			lstOsnUslProd.Enabled = False
			Me.txtRok.ReadOnly = True
			Me.txtUces.ReadOnly = True
			
		End If
		
		' The tax checkboxes are derived from the source record only when no price step above
		' already set them.
		If Not ImaPromMagCC Then
			VidiCheckSoDanokNar(BazaNar, MojDokr)
		End If
		
		If NarZabrCenaPrevz = "D" Then
			' FaktSamoPoNar is a form field, so this change also decides the focus below and stays
			' in effect for later calls.
			FaktSamoPoNar = "D"
		End If
		
		If MojDokr.SostObj = SostDataObj.DefiniranNov Then
			MatStavki.ZemiStavkiOdObj(MojDokr)
		End If
		
		If TekParam.ForsBTekC = "D" AndAlso TekOpcijaFixCena > 0 Then
			FiksniCeniResi(TekOpcijaFixCena)
		End If
		
		BazaKmnt = New BazaKomint
		
		' This reloads the client now held in MojDokr, which may differ from the source record's
		' client, using its own error holder G.
		If BazaKmnt.Podigni(MojDokr.Sifra_Kup, PodigniOpcii.Postoecki, G) Then
			bForsUcesKom = BazaKmnt.ForsUces
			If RokDatPrevzNar = "K" AndAlso Not NarOdProdQualerex(OdTipNar) Then
				' Sifra_Za "2" takes Rok_Dobav and every other value takes Rok_Dosp. The Rok
				' validation handler is then called directly.
				If MojDokr.Sifra_Za = "2" Then
					Me.txtRok.Text = BazaKmnt.Rok_Dobav.ToString
				Else
					Me.txtRok.Text = BazaKmnt.Rok_Dosp.ToString
				End If
				Me.txtRok_Validated(Nothing, Nothing)
			End If
		End If
		
		If OstaviCenRabOdNar <> "D" Then
			If NarPrevzRokUces = "D" Then
				' Excluded document types get a zero rate. Otherwise, the discount is spread over
				' the items only when PovRabatiVoGrid is "2" and OstaviCenRabOdNar2 is not "D".
				If Me.IsklRabatTipDok(MojDokr.Sifra_dok) Then
					MatStavki.PostaviRabat(0)
				Else
					If OstaviCenRabOdNar2 <> "D" Then
						If PovRabatiVoGrid = "2" Then
							MatStavki.PostaviRabat(MojDokr.Uces)
							If SpecRabatMod = "D" OrElse SpecRabatMod = "F" OrElse SpecRabatMod = "2" Then MatStavki.SiteOdrSpecRabat(SpecRabatMod)
						End If
					End If
				End If
			ElseIf bTipMaska = MaskDokr.TipoviMaskaDokr.Standarden Then
				' The client discount is applied only when Sifra_Za is "1" and subgroup rates are
				' off. The special-rate modes D, F and 2 apply for Sifra_Za "1" regardless of
				' that.
				If RabatOdKom = "D" OrElse PredlOdNivo.IndexOf("R") >= 0 Then
					If MojDokr.Sifra_Za = "1" AndAlso RabatOdPodgr <> "D" Then
						If Me.IsklRabatTipDok(MojDokr.Sifra_dok) Then
							MatStavki.PostaviRabat(0)
						Else
							MatStavki.PostaviRabat(MojDokr.Uces)
						End If
					End If
				End If
				If MojDokr.Sifra_Za = "1" Then
					If SpecRabatMod = "D" OrElse SpecRabatMod = "F" OrElse SpecRabatMod = "2" Then MatStavki.SiteOdrSpecRabat(SpecRabatMod)
				End If
			End If
		End If
		
		If OstaviCenRabOdNar <> "D" Then
			If RabatOgrPodgrIma Then
				MatStavki.PostaviRabatPaziPodgr()
			End If
		End If
		
		' The link to the source is written last, after every exit point, so an aborted take never
		' sets these fields.
		MojDokr.RealOe = OdOrgEd
		MojDokr.RealDok = OdTipNar
		MojDokr.RealBroj = OdBrojDok
		MojDokr.RealOper = BazaNar.SifraOper
		MojDokr.RealNacinZatv = BazaNar.NacinZatv
		
		' The parameter is read only while the field is empty. Any value other than "D" or "N" is
		' stored as "N", so it is not read again.
		If bForsZabrNegPrevz = "" Then
			bForsZabrNegPrevz = TekParam.ZemiStr("fors_zabr_neg_prevz")
			If bForsZabrNegPrevz <> "D" AndAlso bForsZabrNegPrevz <> "N" Then
				bForsZabrNegPrevz = "N"
			End If
		End If
		
		NapolniOsnUslProd()
		
		Dim ParArt As Integer
		Dim BazaDivizAr As BazaDivizii
		
		If DaliDivizii = "D" AndAlso TekParam.PovekeSmetki = "D" AndAlso Not MojDokr.Stavki Is Nothing AndAlso MojDokr.Stavki.Length > 0 Then
			' Only the first item's article decides the division and therefore the account
			' (KojaSmetka). A ParArt of zero or less skips the lookup.
			ParArt = UnvMater.DivizArt(MojDokr.Stavki(0).STSifra_Art)
			If ParArt > 0 Then
				BazaDivizAr = New BazaDivizii
				If BazaDivizAr.Podigni(ParArt.ToString, PodigniOpcii.Postoecki, Grs) Then
					MojDokr.KojaSmetka = BazaDivizAr.KojaSmetka
					Me.txtKojaSmetka.Text = BazaDivizAr.KojaSmetka
				End If
			End If
		End If
		
		' With FaktSamoPoNar "D", SifAvtoDel "D" moves focus to txtSpremil and any other value
		' moves to the quantity grid. Otherwise, the mask type decides between the two header
		' fields.
		If FaktSamoPoNar = "D" Then
			If TekParam.SifAvtoDel = "D" Then
				Me.ActiveControl = txtSpremil
			Else
				MatStavki.NapredKolic()
			End If
		Else
			If bTipMaska = TipoviMaskaDokr.Standarden OrElse bTipMaska = TipoviMaskaDokr.IzlFriFix OrElse bTipMaska = TipoviMaskaDokr.FixDrgFri OrElse bTipMaska = TipoviMaskaDokr.VlzFri OrElse bTipMaska = TipoviMaskaDokr.Prodavnica Then
				Me.ActiveControl = txtIdentif_br
			Else
				Me.ActiveControl = txtDatum_dok
			End If
		End If
		
	End Sub
	
	''' <summary>
	''' Returns True only for type "94" or "940". Three steps use it to exempt these types from the
	''' RokDatPrevzNar "K" handling.
	''' </summary>
	Private Function NarOdProdQualerex(ByVal OdTipNar As String) As Boolean
		If OdTipNar = "94" OrElse OdTipNar = "940" Then Return True
		Return False
	End Function
	
	''' <summary>
	''' Loads the foreign-currency counterpart by the given record's org unit, type and number. For
	''' each item in MojDokr, it copies StDevCena from the first item with the same article code
	''' into STAlt_Kolic. Unmatched items keep their value, and a duplicate article code always
	''' takes the first match.
	''' </summary>
	Private Sub ProvStaviDevCeniOdDevNar(ByVal DenarNar As BazaNaracki)
		Dim i As Integer
		Dim j As Integer
		Dim GDn As Greski
		Dim MatStNar As String
		Dim BazaDNar As BazaDevNar
		Dim DevStkiPon As Integer
		Dim MatNarStNar() As DevFraStavki
		Dim BrStkiPon As Integer
		
		If MojDokr.Stavki Is Nothing Then Exit Sub
		
		BrStkiPon = MojDokr.Stavki.Length
		
		BazaDNar = New BazaDevNar
		If BazaDNar.Podigni(DenarNar.Sifra_oe, DenarNar.Sifra_Nar, DenarNar.Broj_Nar, PodigniOpcii.Postoecki, GDn) Then
			MatNarStNar = BazaDNar.MatDevNarStavki
			
			' A Nothing item array on the counterpart leaves every alternate quantity unchanged.
			If MatNarStNar Is Nothing Then Exit Sub
			
			DevStkiPon = MatNarStNar.Length
			For i = 0 To BrStkiPon - 1
				MatStNar = MojDokr.Stavki(i).STSifra_Art
				
				For j = 0 To DevStkiPon - 1
					If MatNarStNar(j).StSifra_Art = MatStNar Then
						MojDokr.Stavki(i).STAlt_Kolic = MatNarStNar(j).StDevCena
						Exit For
					End If
				Next
			Next
		End If
		
	End Sub
	
End Class
