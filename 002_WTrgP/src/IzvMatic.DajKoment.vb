' Report launchers that each build a stored-procedure SqlCommand on the shared connection cn and
' hand it to a new IzvPreglMatic, which runs the report and shows it on screen for some output
' modes. Empty filter strings become DBNull parameters, so leaving a filter blank means it is not
' applied. Every launcher follows the same order: construct the viewer, set Text and OutPutNa,
' pass the command with PostTekRep, apply any extra viewer settings, call Startuvaj, then call
' Show for output "E" or "G". DajKoment and PolniKoment work apart from the launchers: DajKoment
' fills the shared Koment array with filter captions, and PolniKoment packs a caption array into
' the shared sInfo array, four lines per entry.
Imports WTrgP.Cen

Partial Public Class IzvMatic

	''' <summary>
	''' Runs the customer-blocking history report. Every filter parameter is always added, with
	''' blank ones sent as DBNull. Numeric codes are converted with Konv.ObjVoInt and dates with
	''' Konv.ObjVoDate; customer codes, TipKup, SifNivo and the two flags are sent as text.
	''' </summary>
	Public Shared Sub AnalBlokKom(ByVal EkranPrinter As String, ByVal KupOd As String, ByVal KupDo As String,
	  ByVal Pod1 As String, ByVal Pod2 As String, ByVal Podr As Podreduvanje, ByVal SifPat As String, ByVal TipKup As String,
	  ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, ByVal SifTip As String, ByVal SifReg As String,
	  ByVal SifNivo As String, ByVal AktKom As String, ByVal MozeIspor As String, ByVal SifGrad As String,
	  ByVal DatOd As String, ByVal DatDo As String)

		Dim Krit As String
		Dim cmd1 As New SqlClient.SqlCommand
		Dim CR As IzvPreglMatic
		Dim Opisi As IzvPreglOpisi
		Dim KomentAkt As String
		Dim KomentMoze As String
		Dim CRname As String
		Dim CRsp As String
		Dim NaslovIzvestaj As String
		Dim FlaGrupa As String
		Dim Podred As String
		Dim FlaOpisi() As String

		CRname = "crAnalBlokKom"
		CRsp = "sp_Pregled_IstorijaBlokKom"
		NaslovIzvestaj = "PREGLED NA BLOKIRAWE NA KOMINTENTI"
		' @Podred defaults to "S". It becomes "A" for Podreduvanje.PoIme and "D" for PoDatum, and
		' any other ordering keeps "S". It is the only parameter that is never null.
		FlaGrupa = "S"

		KomentAkt = ""
		KomentMoze = ""

		If Podr = Podreduvanje.PoIme Then
			FlaGrupa = "A"
		ElseIf Podr = Podreduvanje.PoDatum Then
			FlaGrupa = "D"
		End If

		' These captions are filled only when the flag is exactly "D" and go to the IzvPreglMatic
		' constructor. The stored procedure still receives the raw flag text, so any other
		' non-empty value is sent even though no caption is shown.
		If AktKom = "D" Then KomentAkt = "Aktivni komintenti"
		If MozeIspor = "D" Then KomentMoze = "Mo`na isporaka"

		With cmd1
			.Connection = cn
			.CommandTimeout = TekOpc.TimeOutGolem()
			.CommandType = CommandType.StoredProcedure
			.CommandText = CRsp
			' IIf is an ordinary function that evaluates both arguments, so the Konv conversion
			' runs even when the string is empty. Only the chosen result becomes the parameter
			' value. The same applies to every IIf below.
			.Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
			.Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", IIf(KupOd = "", DBNull.Value, KupOd)))
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", IIf(KupDo = "", DBNull.Value, KupDo)))
			.Parameters.Add(New SqlClient.SqlParameter("@KDrugo1", IIf(Pod1 = "", DBNull.Value, Konv.ObjVoInt(Pod1))))
			.Parameters.Add(New SqlClient.SqlParameter("@KDrugo2", IIf(Pod2 = "", DBNull.Value, Konv.ObjVoInt(Pod2))))
			.Parameters.Add(New SqlClient.SqlParameter("@KDrugo3", IIf(Pod3 = "", DBNull.Value, Konv.ObjVoInt(Pod3))))
			.Parameters.Add(New SqlClient.SqlParameter("@KDrugo4", IIf(Pod4 = "", DBNull.Value, Konv.ObjVoInt(Pod4))))
			.Parameters.Add(New SqlClient.SqlParameter("@KDrugo5", IIf(Pod5 = "", DBNull.Value, Konv.ObjVoInt(Pod5))))
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Grad", IIf(SifGrad = "", DBNull.Value, Konv.ObjVoInt(SifGrad))))
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Reg", IIf(SifReg = "", DBNull.Value, Konv.ObjVoInt(SifReg))))
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tip", IIf(SifTip = "", DBNull.Value, Konv.ObjVoInt(SifTip))))
			.Parameters.Add(New SqlClient.SqlParameter("@TipKup", IIf(TipKup = "", DBNull.Value, TipKup)))
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nivo", IIf(SifNivo = "", DBNull.Value, SifNivo)))
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", IIf(SifPat = "", DBNull.Value, Konv.ObjVoInt(SifPat))))
			.Parameters.Add(New SqlClient.SqlParameter("@Aktiven", IIf(AktKom = "", DBNull.Value, AktKom)))
			.Parameters.Add(New SqlClient.SqlParameter("@MozeIsporaka", IIf(MozeIspor = "", DBNull.Value, MozeIspor)))
			.Parameters.Add(New SqlClient.SqlParameter("@Podred", FlaGrupa))
		End With

		' ImaFlaOpisi is switched on before the filter descriptions are built and attached through
		' FlaOpisi.
		CR = New IzvPreglMatic(CRname, CRsp, NaslovIzvestaj, KomentAkt, KomentMoze)
		CR.ImaFlaOpisi = True
		Opisi = New IzvPreglOpisi()

		' The argument list is positional, with DaNe.Ne for every flag. Only the dates, customer
		' range, TipKup, Pod1 to Pod5, SifPat, SifNivo, SifGrad and SifReg carry values. Moving
		' any argument shifts its meaning.
		IzvPreglOpisi.PopolniOpisi("", "", "", DatOd, DatDo, "", "", "", "", "", "", "", "", "", DaNe.Ne, KupOd, DaNe.Ne,
				KupDo, DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", TipKup, DaNe.Ne, "", "", "", "", "", "",
				"", "", DaNe.Ne, "", Pod1, DaNe.Ne, "", Pod2, DaNe.Ne, "", Pod3, DaNe.Ne, "", Pod4, DaNe.Ne, "", Pod5, DaNe.Ne,
				"", "", DaNe.Ne, "", SifPat, DaNe.Ne, "", "", DaNe.Ne, SifNivo, DaNe.Ne, SifGrad, DaNe.Ne, "", SifReg, DaNe.Ne,
				"", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "",
				DaNe.Ne, "", "", "", "", "", "", "", "", "", "", "", "", "", DaNe.Ne, "", FlaOpisi, "", "")
		CR.FlaOpisi = FlaOpisi

		CR.Text = NaslovIzvestaj
		CR.OutPutNa = EkranPrinter
		' The command must reach the viewer through PostTekRep before Startuvaj runs the report.
		CR.PostTekRep(cmd1)
		CR.Startuvaj()

		' Only "E" and "G" open the viewer window. Any other output value runs the report without
		' showing a form.
		If EkranPrinter = "E" Or EkranPrinter = "G" Then
			CR.Show()
		End If
	End Sub

	''' <summary>
	''' Fills the shared Koment array with one caption per slot. The slots are 0 org unit, 1 dates,
	''' 2 article range, 3 and 4 Pod1 and Pod2, 5 TipKup, 6 customer range, 7 brand, 8 account, 9
	''' group, 10 subgroup, 11 class, 12 price kind, 13 summary brand and 14 group customer-type
	''' range. Codes are resolved through each Baza class's Podigni with PodigniOpcii.Postoecki.
	''' When a lookup fails, its slot simply stays empty.
	''' </summary>
	Public Shared Sub DajKoment(ByVal SifOrgEd As String, ByVal KoiOrgEd As String, ByVal KojaGOrgEd As String,
			ByVal DatOd As String, ByVal DatDo As String, ByVal ArtOd As String, ByVal ArtDo As String,
			ByVal KupOd As String, ByVal KupDo As String, ByVal Konto As String, ByVal Grupa As String,
			ByVal Podgr As String, ByVal TipKup As String, ByVal Brand As String, ByVal Pod1 As String,
			ByVal Pod2 As String, ByVal KojaCena As String, ByVal SifZbiren As String, ByVal KlasaKto As String,
			ByVal GtipKupOd As String, ByVal GTipKupDo As String)

		' ReDim without Preserve clears all 16 slots, so captions from an earlier call never carry
		' over.
		ReDim Koment(15)

		Dim Gr As Greski
		Dim OrgEd As BazaOrgEd
		Dim VrazPodat As Boolean
		Dim Tab1 As BazaKDrugo1
		Dim Tab2 As BazaKDrugo2
		Dim TabKomint As BazaKomint
		Dim KupOd1 As BazaKomint
		Dim KupDo1 As BazaKomint
		Dim TabBrand As BazaBrand
		Dim Anal As BazaAnal
		Dim TabGrupi As BazaGrupi
		Dim TabPodgr As BazaPodgrupi
		Dim Klas As BazaKlas
		Dim ZbirenBrand As BazaZbBrand
		Dim TabGTipKupOd As BazaGTipKup
		Dim TabGTipKupDo As BazaGTipKup

		' An org unit code takes precedence over the org-unit group name. When both are given,
		' only the code is looked up.
		If SifOrgEd <> "" Then
			OrgEd = New BazaOrgEd
			VrazPodat = OrgEd.Podigni(SifOrgEd.Trim(), PodigniOpcii.Postoecki, Gr)
			If Not VrazPodat Then
				' An unknown org unit shows a message and leaves the method. Because of the ReDim,
				' the whole array is then empty.
				Msg.Por("NepozOrgEd")
				Exit Sub
			End If
			Koment(0) = OrgEd.Sifra_OE & " " & OrgEd.ImeOE
		ElseIf KojaGOrgEd <> "" Then
			Koment(0) = "Gr.org.ed.: " + KojaGOrgEd.Trim()
		End If
		' With only DatDo given, Koment(1) starts as Nothing, which & treats as empty, so the
		' caption reads " do " followed by the date.
		If DatOd <> "" Or DatDo <> "" Then
			If DatOd <> "" Then Koment(1) = Konv.DateTimeVoDat(DatOd)
			If DatDo <> "" Then Koment(1) = Koment(1) & " do " & Konv.DateTimeVoDat(DatDo)
		End If
		' Article codes are shown raw without a lookup. A lone ArtDo gives " do X".
		If ArtOd <> "" Then Koment(2) = "artikl od " & ArtOd
		If ArtDo <> "" Then Koment(2) = Koment(2) & " do " & ArtDo
		If Pod1 <> "" Then
			Tab1 = New BazaKDrugo1()
			If Tab1.Podigni(Pod1, PodigniOpcii.Postoecki, Gr) Then
				Koment(3) = Pod1 & " " & Tab1.Ime
			End If
		End If
		If Pod2 <> "" Then
			Tab2 = New BazaKDrugo2()
			If Tab2.Podigni(Pod2, PodigniOpcii.Postoecki, Gr) Then
				Koment(4) = Pod2 & " " & Tab2.Ime
			End If
		End If
		If TipKup <> "" Then
			TabKomint = New BazaKomint()
			If TabKomint.Podigni(TipKup, PodigniOpcii.Postoecki, Gr) Then
				Koment(5) = TipKup & " " & TabKomint.ImeKup
			End If
		End If
		' The range caption holds the start code and name, then only the end name. For example,
		' "K1 Name1 do Name2". If the start is blank or its lookup fails, the caption begins with
		' " do ".
		If KupOd <> "" Then
			KupOd1 = New BazaKomint()
			If KupOd1.Podigni(KupOd, PodigniOpcii.Postoecki, Gr) Then
				Koment(6) = KupOd & " " & KupOd1.ImeKup
			End If
		End If
		If KupDo <> "" Then
			KupDo1 = New BazaKomint()
			If KupDo1.Podigni(KupDo, PodigniOpcii.Postoecki, Gr) Then
				Koment(6) = Koment(6) & " do " & KupDo1.ImeKup
			End If
		End If
		If Brand <> "" Then
			TabBrand = New BazaBrand()
			If TabBrand.Podigni(Brand, PodigniOpcii.Postoecki, Gr) Then
				Koment(7) = Brand & " " & TabBrand.ImeBrend
			End If
		End If
		If Konto <> "" Then
			Anal = New BazaAnal()
			If Anal.Podigni(Konto, PodigniOpcii.Postoecki, Gr) Then
				Koment(8) = Konto & " " & Anal.ImeAnal
			End If
		End If
		If Grupa <> "" Then
			TabGrupi = New BazaGrupi()
			If TabGrupi.Podigni(Grupa, PodigniOpcii.Postoecki, Gr) Then
				Koment(9) = Grupa & " " & TabGrupi.ImeGrupa
			End If
		End If
		If Podgr <> "" Then
			TabPodgr = New BazaPodgrupi()
			If TabPodgr.Podigni(Podgr, PodigniOpcii.Postoecki, Gr) Then
				Koment(10) = Podgr & " " & TabPodgr.ImePodGr
			End If
		End If
		If KlasaKto <> "" Then
			Klas = New BazaKlas()
			If Klas.Podigni(KlasaKto, PodigniOpcii.Postoecki, Gr) Then
				Koment(11) = KlasaKto & " " & Klas.ImeKlas
			End If
		End If
		' Only "1" to "4" produce a price caption. Any other KojaCena leaves slot 12 empty.
		If KojaCena = "1" Then
			Koment(12) = "CENA SO DANOK"
		ElseIf KojaCena = "3" Then
			Koment(12) = "CENA BEZ DANOK"
		ElseIf KojaCena = "2" Then
			Koment(12) = "CENA SO RABAT"
		ElseIf KojaCena = "4" Then
			Koment(12) = "DEVIZNA CENA"
		End If
		If SifZbiren <> "" Then
			ZbirenBrand = New BazaZbBrand()
			If ZbirenBrand.Podigni(SifZbiren, PodigniOpcii.Postoecki, Gr) Then
				Koment(13) = SifZbiren & " " & ZbirenBrand.ImeBrend
			End If
		End If
		If GtipKupOd <> "" Then
			TabGTipKupOd = New BazaGTipKup()
			If TabGTipKupOd.Podigni(GtipKupOd, PodigniOpcii.Postoecki, Gr) Then
				Koment(14) = GtipKupOd & " " & TabGTipKupOd.ImeTipKup
			End If
		End If
		' The end of the range appends only its name to slot 14, as with the customer range.
		If GTipKupDo <> "" Then
			TabGTipKupDo = New BazaGTipKup()
			If TabGTipKupDo.Podigni(GTipKupDo, PodigniOpcii.Postoecki, Gr) Then
				Koment(14) = Koment(14) & " do " & TabGTipKupDo.ImeTipKup
			End If
		End If

	End Sub
	''' <summary>
	''' Walks the array in order and skips empty entries. Each run of four non-empty entries goes
	''' into one sInfo slot, joined by vbCrLf. For example, nine entries give sInfo(0) entries 1 to
	''' 4, sInfo(1) entries 5 to 8 and sInfo(2) entry 9. sInfo has five slots, so at most 20
	''' non-empty entries fit.
	''' </summary>
	Public Shared Sub PolniKoment(ByVal Koment() As String)

		Dim i As Integer
		Dim Brojac As Integer = 0
		Dim BrojacStr As Integer = 0
		Dim vrati As String

		' ReDim clears sInfo, so slots not reached in this call end up Nothing.
		ReDim sInfo(4)

		For i = 0 To UBound(Koment)

			If Koment(i) <> "" Then

				' A text over 60 characters is cut to 57 characters plus " **", which gives
				' exactly 60. The array's elements are shared with the caller, so the caller's
				' entry is shortened too.
				If Koment(i).Length > 60 Then
					Koment(i) = Microsoft.VisualBasic.Left(Koment(i), 57) + " **"
				End If

				' Brojac is an integer used as a condition. Zero starts a new slot, and any
				' non-zero value appends to the current one.
				If Brojac Then
					sInfo(BrojacStr) += vbCrLf & Koment(i)
				Else
					sInfo(BrojacStr) = Koment(i)
				End If
				vrati = sInfo(BrojacStr)

				Brojac += 1
				If Brojac = 4 Then
					Brojac = 0
					BrojacStr += 1
				End If

			End If

		Next

	End Sub
	''' <summary>
	''' Runs the article priority-list report. Blank strings and a div of 0 become DBNull, so those
	''' filters are not applied.
	''' </summary>
	Public Shared Sub PregKatPrior(ByVal EkranPrinter As String, ByVal Sifra_VPJ As String, ByVal div As Integer, ByVal ArtOd As String, ByVal ArtDo As String)

		Dim Krit As String
		Dim cmd1 As New SqlClient.SqlCommand
		Dim CR As IzvPreglMatic
		Dim KomentAkt As String
		Dim KomentMoze As String
		Dim CRname As String
		Dim CRsp As String
		Dim NaslovIzvestaj As String

		CRname = "crPrKatPriorVpj"
		CRsp = "sp_PregledKatPrior_VidObj"
		NaslovIzvestaj = "PREGLED NA PRIORITETNI LISTI NA ARTIKLI"
		KomentAkt = ""
		KomentMoze = ""

		With cmd1
			.Connection = cn
			.CommandTimeout = TekOpc.TimeOutGolem()
			.CommandType = CommandType.StoredProcedure
			.CommandText = CRsp
			' The emptiness test trims the code, but a non-blank code is sent untrimmed.
			If Sifra_VPJ.Trim() <> "" Then
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_VPJ", Sifra_VPJ))
			Else
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_VPJ", DBNull.Value))
			End If
			If div <> 0 Then
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", div))
			Else
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", DBNull.Value))
			End If

			If ArtOd <> "" Then
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", ArtOd))
			Else
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", DBNull.Value))
			End If
			If ArtDo <> "" Then
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", ArtDo))
			Else
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", DBNull.Value))
			End If

		End With

		CR = New IzvPreglMatic(CRname, CRsp, NaslovIzvestaj, KomentAkt, KomentMoze)
		CR.Text = NaslovIzvestaj
		CR.OutPutNa = EkranPrinter
		CR.PostTekRep(cmd1)
		CR.Startuvaj()

		If EkranPrinter = "E" Or EkranPrinter = "G" Then
			CR.Show()
		End If

	End Sub
	''' <summary>
	''' Runs the article-by-category report through sp_Pregl_Artikli. Blank range, group, tariff,
	''' location, division and hierarchy filters become DBNull.
	''' </summary>
	Public Shared Sub SifArtHier(ByVal EkranPrinter As String, ByVal ArtOd As String, ByVal ArtDo As String, ByVal Podr As PodreduvanjeArtikli,
				ByVal Komint As String, ByVal Gr As String, ByVal Podg As String, ByVal Brand As String, ByVal Tarifa As String,
				ByVal CelString As String, ByVal DaliStandarden As KakovReport, ByVal BrTxt As Integer, ByVal BrDB As Integer,
				ByVal sGroupBy As String, ByVal DaliAvto As DaNe, ByVal KojAvto As PodreduvanjeArtikli, ByVal PrikCena As DaNe,
				ByVal DatDodOd As String, ByVal DatDodDo As String, ByVal DatIzmOd As String, ByVal DatIzmDo As String,
				ByVal PrikBarKod As DaNe, PrikSiteBarKod As DaNe, PocnuvaSo As DaNe, KolkuMesta As String, Lok As String,
				SifDiv As String, Sif_KHier As String, PrikHier As DaNe, PrikStrIme As DaNe, VoPDA As String)

		Dim Krit As String
		Dim cmd1 As New SqlClient.SqlCommand
		Dim CR As IzvPreglMatic
		Dim KomentAkt As String
		Dim KomentMoze As String
		Dim CRname As String
		Dim CRsp As String
		Dim NaslovIzvestaj As String
		Dim PrStrIme As String

		CRname = "crPrKatArtHier"
		CRsp = "sp_Pregl_Artikli"
		NaslovIzvestaj = "PREGLED NA ARTIKLI PO KATEGORII"

		KomentAkt = ""
		KomentMoze = ""
		PrStrIme = "N"
		If PrikStrIme = DaNe.Da Then PrStrIme = "D"

		With cmd1
			.Connection = cn
			.CommandTimeout = TekOpc.TimeOutGolem()
			.CommandType = CommandType.StoredProcedure
			.CommandText = CRsp

			If ArtOd <> "" Then
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", ArtOd))
			Else
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", DBNull.Value))
			End If
			If ArtDo <> "" Then
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", ArtDo))
			Else
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", DBNull.Value))
			End If

			If Gr <> "" Then
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Gr))
			Else
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value))
			End If
			If Podg <> "" Then
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podg))
			Else
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))
			End If
			If Tarifa <> "" Then
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tar", Tarifa))
			Else
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tar", DBNull.Value))
			End If
			If Lok <> "" Then
				.Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lok))
			Else
				.Parameters.Add(New SqlClient.SqlParameter("@Lokacija", DBNull.Value))
			End If

			' System.Convert.ToDateTime throws a FormatException on text it cannot parse, which
			' stops the report before it starts.
			If DatDodOd <> "" Then
				.Parameters.Add(New SqlClient.SqlParameter("@DatDodOd", System.Convert.ToDateTime(DatDodOd)))
			Else
				.Parameters.Add(New SqlClient.SqlParameter("@DatDodOd", DBNull.Value))
			End If
			If DatDodDo <> "" Then
				.Parameters.Add(New SqlClient.SqlParameter("@DatDodDo", System.Convert.ToDateTime(DatDodDo)))
			Else
				.Parameters.Add(New SqlClient.SqlParameter("@DatDodDo", DBNull.Value))
			End If
			If DatIzmOd <> "" Then
				.Parameters.Add(New SqlClient.SqlParameter("@DatIzmOd", System.Convert.ToDateTime(DatIzmOd)))
			Else
				.Parameters.Add(New SqlClient.SqlParameter("@DatIzmOd", DBNull.Value))
			End If
			If DatIzmDo <> "" Then
				.Parameters.Add(New SqlClient.SqlParameter("@DatIzmDo", System.Convert.ToDateTime(DatIzmDo)))
			Else
				.Parameters.Add(New SqlClient.SqlParameter("@DatIzmDo", DBNull.Value))
			End If

			' @PocnuvaSo, @PrikHierarhii and @VoPDA are added only when set. Otherwise they are
			' left out of the call rather than sent as null.
			If PocnuvaSo = DaNe.Da Then .Parameters.Add(New SqlClient.SqlParameter("@PocnuvaSo", "D"))

			If SifDiv <> "" Then
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", Konv.ObjVoInt(SifDiv)))
			Else
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", DBNull.Value))
			End If
			If Sif_KHier <> "" Then
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_KHier", Sif_KHier))
			Else
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_KHier", DBNull.Value))
			End If
			If PrikHier = DaNe.Da Then
				.Parameters.Add(New SqlClient.SqlParameter("@PrikHierarhii", "D"))
			End If
			If VoPDA <> "" Then
				.Parameters.Add(New SqlClient.SqlParameter("@VoPDA", VoPDA))
			End If

		End With

		CR = New IzvPreglMatic(CRname, CRsp, NaslovIzvestaj, KomentAkt, KomentMoze)
		CR.Text = NaslovIzvestaj
		CR.OutPutNa = EkranPrinter
		CR.PostTekRep(cmd1)
		' The "D"/"N" switch for PrikStrIme goes to the viewer after the command is attached and
		' before Startuvaj.
		CR.PrKatartStrIme(PrStrIme)
		CR.Startuvaj()

		If EkranPrinter = "E" Or EkranPrinter = "G" Then
			CR.Show()
		End If

	End Sub
	''' <summary>
	''' Runs the assortment-list report for one list ID. A blank ID becomes DBNull.
	''' </summary>
	Public Shared Sub PreglKatAsortListi(ByVal EkranPrinter As String, ByVal ID As String)

		Dim cmd1 As New SqlClient.SqlCommand
		Dim CR As IzvPreglMatic
		Dim CRname As String
		Dim CRsp As String
		Dim NaslovIzvestaj As String

		CRname = "crPreglKatAsortListi"
		CRsp = "sp_PreglKatAsortListi"
		NaslovIzvestaj = "PREGLED NA ASORTIMANSKI LISTI"

		With cmd1
			.Connection = cn
			' Uses the standard timeout, where the other launchers use TimeOutGolem.
			.CommandTimeout = TekOpc.TimeOutStd()
			.CommandType = CommandType.StoredProcedure
			.CommandText = CRsp

			If ID <> "" Then
				.Parameters.Add(New SqlClient.SqlParameter("@KatAsortPoSto", ID.Trim()))
			Else
				.Parameters.Add(New SqlClient.SqlParameter("@KatAsortPoSto", DBNull.Value))
			End If
		End With

		CR = New IzvPreglMatic(CRname, CRsp, NaslovIzvestaj, "", "")
		CR.Text = NaslovIzvestaj
		CR.OutPutNa = EkranPrinter
		CR.PostTekRep(cmd1)
		' The viewer receives the same trimmed ID that was sent to the procedure, so the caption
		' matches the filter.
		CR.PrikPoSo(ID.Trim())
		CR.Startuvaj()

		If EkranPrinter = "E" Or EkranPrinter = "G" Then
			CR.Show()
		End If

	End Sub

End Class
