''' <summary>
''' Builds, saves and queries orders and their sub-orders in a SQL Server database through the
''' shared connection cn. FormNar and FormNarStavki turn table rows into StaNaracki item arrays.
''' FormNar then hands its items to CistoFormNar, which fills a BazaNaracki header, saves it and
''' offers printing. The other methods wrap stored procedures: they link sub-orders to their
''' original order, mark orders as being split or realized, compare scanned articles with an order
''' and run automatic splitting, mostly reporting failure through a Boolean result and a message
''' box. Several methods accept an optional SqlTransaction so a caller can include them in a wider
''' unit of work, while DopolnaNarSoPodnar and AvtPodelNarSporedTip open and finish their own
''' transaction on cn.
''' </summary>
Public Class UnvNarForm
	''' <summary>
	''' Turns rows of wTabelata into StaNaracki items and saves them as one new order through
	''' CistoFormNar, returning its result. A row becomes an item only when Sifra_Art is not blank,
	''' cNaracka converts to a number above zero, and both article lookups succeed. Size and colour
	''' codes are read only when TekParam.DaliPelveLin is "D".
	''' </summary>
	Public Shared Function FormNar(ByVal SifOeNar As String, ByVal wTabelata As DataTable) As Boolean
		Dim wBrStav As Decimal
		Dim wKolic, wCena As Decimal
		Dim wSifs As String
		Dim wBoja As String
		Dim wVelic As String
		Dim wcPo, wStavki, I, wBrK, R As Integer
		Dim NabavnaCena, MarketCena As Decimal
		Dim wTip, ImeMerka As String

		wcPo = wTabelata.Rows.Count - 2
		wStavki = 100
		wBrK = -1
		' Holds indices 0 to 100 at first. Item R is written at index R, and the array grows by 50
		' slots each time wBrK passes its upper bound, so the 102nd item lifts the bound from 100
		' to 150.
		Dim noviStaR As StaNaracki() = New StaNaracki(wStavki) {}
		Dim TExt, wCto As String
		Dim ImeMaterija As String = Nothing
		Dim UkupnoRab As Integer
		For I = 0 To wcPo
			wSifs = wTabelata.Rows(I).Item("Sifra_Art").ToString.Trim
			If wSifs <> "" Then
				' Overwritten on every row that has an article code, even a row that is later
				' dropped, so only the last such row decides the customer code passed to
				' CistoFormNar.
				wCto = wTabelata.Rows(I).Item("Kto").ToString.Trim
				If TekParam.DaliPelveLin = "D" Then
					wVelic = wTabelata.Rows(I).Item("Sifra_Velic").ToString.Trim
					wBoja = wTabelata.Rows(I).Item("Sifra_Boja").ToString.Trim
				Else
					wVelic = ""
					wBoja = ""
				End If
				' A value that fails conversion leaves the quantity at 0, and the test below then
				' skips the row.
				wKolic = 0
				Try
					wKolic = Konv.ObjVoDec(wTabelata.Rows(I).Item("cNaracka"))
				Catch
				End Try
				If wKolic > 0 Then
					' A pack size of zero or less leaves the quantity as entered.
					UkupnoRab = Konv.ObjVoInt(wTabelata.Rows(I).Item("cImaKomerc"))
					If UkupnoRab > 0 Then
						' Rounds the quantity to a whole number of packs of cImaKomerc, using
						' banker's rounding: 13 with a pack of 5 gives 2.6, so 3 packs and 15;
						' 12.5 with a pack of 5 gives 2.5, so 2 packs and 10. A quantity under
						' half a pack rounds to 0, and the item is then left out.
						wKolic = Math.Round(wKolic / UkupnoRab, 0) * UkupnoRab
					End If
					' Fills the price later stored as STMagCena, the tariff text, the percentage
					' wBrStav, the article name, the unit of measure and the type. When this
					' lookup fails, the catalogue lookup below is not made and the row is dropped.
					Dim DaliGiNajdov As Boolean = UnvMater.NajdiCeniITar(SifOeNar, wSifs, wCena, TExt, wBrStav, ImeMaterija, ImeMerka, wTip)
					If DaliGiNajdov = True Then
						' Reads NabavnaCena, which becomes STDokCena. Its result replaces the
						' first lookup's, so both lookups must succeed for the row to be kept.
						DaliGiNajdov = UnvMater.DajNabCenaOdKatArt(wSifs, NabavnaCena, MarketCena)
					End If
					' Passes the tariff text through SrediSifra with argument 3 before it is
					' stored in STPTar.
					TExt = TekProm.SrediSifra(TExt, 3)
					' For type "N" the price is raised by wBrStav percent and rounded to a whole
					' number: 99.5 with 5 gives 104.475, stored as 104. Other types keep the price
					' as found.
					If wTip = "N" Then
						wCena = Math.Round(wCena * (1 + (wBrStav / 100)), 0)
					End If
					' Only rows where both the price lookup and the catalogue lookup succeed and
					' the quantity is above zero become items. Other rows are dropped without any message.
					If DaliGiNajdov = True AndAlso wKolic > 0 Then
						wBrK = wBrK + 1
						If wBrK > wStavki Then
							wStavki = wStavki + 50
							ReDim Preserve noviStaR(wStavki)
						End If
						R = wBrK
						noviStaR(R).STSifra_Art = wSifs
						noviStaR(R).STImeArt = ImeMaterija
						noviStaR(R).STSEdmera = ImeMerka
						' Item numbers (STRBr) start at 0 here, while FormNarStavki numbers from
						' 1.
						noviStaR(R).STRBr = wBrK
						noviStaR(R).STKolic = wKolic
						noviStaR(R).STPTar = TExt
						noviStaR(R).STPOsn = wBrStav
						noviStaR(R).STPOsnPren = noviStaR(R).STPOsn
						noviStaR(R).STDokCena = NabavnaCena
						noviStaR(R).STMagCena = wCena
						noviStaR(R).STUces = 0
						' Both price flags are "D" on every item from this method, and
						' CistoFormNar copies the first item's flags onto the order header.
						noviStaR(R).STDanDokCena = "D"
						noviStaR(R).STDanMagCena = "D"
						noviStaR(R).STCenaIznos = "N"
						noviStaR(R).STImeMat = ""
						noviStaR(R).STEdMera = ""
						noviStaR(R).STKontrSer = ""
						noviStaR(R).STSifBoja = wBoja
						noviStaR(R).STSifVelic = wVelic
					End If
				End If
			End If
		Next
		' Cuts the array down to the items actually written. With none, wBrK is -1, the array
		' becomes empty, and CistoFormNar returns False without saving.
		wStavki = wBrK
		ReDim Preserve noviStaR(wStavki)
		Return CistoFormNar(SifOeNar, wCto, noviStaR)
	End Function
	''' <summary>
	''' Saves acStanar as one new order for SifOeNar with customer wSifra_Kup, shows the outcome,
	''' and prints the order if the user asks for at least one copy. Returns False only for a
	''' missing or empty item array. Once items exist it returns True whether or not Zacuvaj
	''' succeeded; the outcome is shown only in message boxes.
	''' </summary>
	Public Shared Function CistoFormNar(ByVal SifOeNar As String, ByVal wSifra_Kup As String, ByVal acStanar() As StaNaracki) As Boolean
		Dim MojaBazaNar As BazaNaracki
		Dim Greska As Greski
		Dim SoobPor As String
		Dim wBrNar, Por As String
		Dim wTexModNar As Boolean = True
		Dim wDefNarBroj As Integer
		Dim vrStaNar() As Stavr

		SoobPor = ""

		If acStanar Is Nothing OrElse acStanar.Length <= 0 Then
			Return False
		End If

		' The order type is "942" unless the TipNarZaNarTreb parameter holds a non-blank value,
		' which then takes its place.
		wBrNar = "942"
		If TekParam.ZemiStr("TipNarZaNarTreb").Trim <> "" Then
			wBrNar = TekParam.ZemiStr("TipNarZaNarTreb").Trim
		End If

		MojaBazaNar = New BazaNaracki

		' A def_nar_broj of 0 means the next number is taken from SledenBroj. Any other value is
		' used as the order number as it stands, so 5 gives number "5".
		wDefNarBroj = TekParam.ZemiInt("def_nar_broj")

		With MojaBazaNar
			' Odnovo runs before any field is set, so the header starts from its reset state.
			' Sifra_oe and Sifra_Nar are assigned before SledenBroj is called.
			.Odnovo()
			.Sifra_oe = SifOeNar
			.Sifra_Nar = wBrNar

			Dim DefSledenNarBroj As String
			If wDefNarBroj = 0 Then
				DefSledenNarBroj = .SledenBroj()
			Else
				DefSledenNarBroj = wDefNarBroj.ToString
			End If

			.Broj_Nar = DefSledenNarBroj
			.Datum_dok = Date.Today
			.Identif_Br = ""
			.Sifra_Kup = wSifra_Kup

			' Header price flags come from the first item only, so the items are expected to share
			' the same flags, as FormNar produces them.
			.DanDokCena = acStanar(0).STDanDokCena
			.DanMagCena = acStanar(0).STDanMagCena

			.CenaIznos = "" 'Cena

			.Stavki = acStanar

			' Totals are computed from the item array after it is assigned and before saving, so
			' the saved header matches its items.
			.NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, "")
			If .Zacuvaj(Greska) Then
				' The message shows unit-type/number: unit 1, type 942 and number 17 give "Zacuvan
				' dokument 1-942/17".
				SoobPor = "Zacuvan dokument " & SifOeNar & "-" & wBrNar & "/" & .Broj_Nar & vbCr
			Else
				MsgBox(Greska.Poraka)
			End If
		End With

		' SoobPor stays empty when saving failed, which leads to this message after the error text
		' has already been shown.
		If SoobPor = "" Then
			MsgBox("NE E VNESEN NI EDEN DOKUMENT")
		Else
			MsgBox(SoobPor)
			Dim PovikajNar As Integer = 0
			' Printing happens only when the options dialog is confirmed and the requested count
			' is above zero; the count itself is not passed to the print call.
			If Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", PovikajNar) Then
				If PovikajNar > 0 Then
					Call IzvMater.Naracka("P", SifOeNar, wBrNar, MojaBazaNar.Broj_Nar, False, "", DaNe.Ne, DaNe.Ne, DaNe.Ne, TipObrazec.Nisto)
				End If
			End If
		End If
		Return True
	End Function

	''' <summary>
	''' Loads the order NovaNarID and saves it again inside one transaction. It then passes header
	''' fields from an existing order to ObrZbMarkPrevNalog.PostaviNalog and records the new order
	''' as a Dopolna sub-order of the original order behind StNarID. Each order is loaded into a
	''' BazaDevNar or a BazaNaracki according to the DaliDev flag ("D" or not) that NajdiNarPoNarID
	''' reports for it. Returns True only when all three steps succeeded and were committed.
	''' </summary>
	Public Shared Function DopolnaNarSoPodnar(ByVal StNarID As Integer, ByVal NovaNarID As Integer) As Boolean
		Dim MojStarNar As New BazaNaracki
		Dim MojaBazaNarPod As New BazaNaracki
		Dim MojODevNarPod As New BazaDevNar
		Dim MojaBazaDevNarPod As New BazaDevNar

		Dim Greska As Greski
		Dim wNovaBrNar, wNovaSifOe, wSifOePod, wBrNarPod, wNovaSifNar, wSifNarPod As String
		Dim wNarID_Glavna As Integer
		Dim wOrig_SifraNarOtkaz, wNarID_Org, wOrig_DokrID As Integer
		Dim overenoPresmetan As Boolean = True
		Dim wVoTran As System.Data.SqlClient.SqlTransaction
		Dim wDaliDevGlav As String = ""
		Dim wDaliDevPod As String = ""

		' A lookup or load failure here returns False before any transaction is opened, so nothing
		' is written.
		If NajdiNarPoNarID(StNarID, wSifOePod, wSifNarPod, wBrNarPod, wDaliDevPod) = False Then
			Return False
		End If

		' wDaliDevPod decides which of the two source objects holds this order. The same flag
		' later chooses which object PostaviNalog reads its fields from.
		If wDaliDevPod = "D" Then
			If MojODevNarPod.Podigni(wSifOePod, wSifNarPod, wBrNarPod, PodigniOpcii.Postoecki, Greska) = False Then
				Return False
			End If
		Else
			If MojStarNar.Podigni(wSifOePod, wSifNarPod, wBrNarPod, PodigniOpcii.Postoecki, Greska) = False Then
				Return False
			End If
		End If

		If NajdiNarPoNarID(NovaNarID, wNovaSifOe, wNovaSifNar, wNovaBrNar, wDaliDevGlav) = False Then
			Return False
		End If

		If wDaliDevGlav = "D" Then
			If MojaBazaDevNarPod.Podigni(wNovaSifOe, wNovaSifNar, wNovaBrNar, PodigniOpcii.Postoecki, Greska) = False Then
				Return False
			End If
		Else
			If MojaBazaNarPod.Podigni(wNovaSifOe, wNovaSifNar, wNovaBrNar, PodigniOpcii.Postoecki, Greska) = False Then
				Return False
			End If
		End If

		Dim wOrig_Sifra_Oe As String = ""
		Dim wOrig_Sifra_Nar As String = ""
		Dim wOrig_Broj_Nar As String = ""
		Dim Pod_NarID As String
		Pod_NarID = Konv.ObjVoStr(StNarID)
		Dim pomInt As Integer = 0
		' The first three arguments are empty, so the main order is searched by Pod_NarID alone.
		' The block runs only when a row is found, since overenoPresmetan is True.
		If NajdiParametriGlavnaNarOdPodNar(wOrig_Sifra_Oe, wOrig_Sifra_Nar, wOrig_Broj_Nar, Pod_NarID, wNarID_Org, wOrig_SifraNarOtkaz, pomInt) = overenoPresmetan Then
			' When StNarID is a sub-order, the original order replaces it in the source object, so
			' PostaviNalog below takes its fields from the original. When StNarID is itself the
			' original, it stays loaded.
			If wNarID_Org <> StNarID Then
				If NajdiNarPoNarID(wNarID_Org, wSifOePod, wSifNarPod, wBrNarPod, wDaliDevPod) = False Then
					Return False
				End If

				If wDaliDevPod = "D" Then
					If MojODevNarPod.Podigni(wSifOePod, wSifNarPod, wBrNarPod, PodigniOpcii.Postoecki, Greska) = False Then
						Return False
					End If
				Else
					If MojStarNar.Podigni(wSifOePod, wSifNarPod, wBrNarPod, PodigniOpcii.Postoecki, Greska) = False Then
						Return False
					End If
				End If
			Else
				wNarID_Org = StNarID
			End If
		End If

		Dim SoRezultat As Boolean
		Dim Rez As Boolean = False
		Try
			' SoRezultat turns True as soon as any step fails. Later steps still run, but the
			' whole transaction is then rolled back.
			SoRezultat = False
			If wDaliDevGlav = "D" Then
				wVoTran = cn.BeginTransaction
				If MojaBazaDevNarPod.Zacuvaj(Greska, wVoTran) = False Then
					SoRezultat = True
				End If
				' Unit, type and number come from the new order, while the other fields come from
				' the source order chosen by wDaliDevPod.
				If ObrZbMarkPrevNalog.PostaviNalog(MojaBazaDevNarPod.Sifra_oe.ToString, _
												MojaBazaDevNarPod.Sifra_Nar.ToString, _
												MojaBazaDevNarPod.MojaBazaNarac.Broj_Nar.ToString, _
												If(wDaliDevPod = "D", MojODevNarPod.MojaBazaNarac.Sifra_Za_Dok, MojStarNar.Sifra_Za_Dok), _
												If(wDaliDevPod = "D", MojODevNarPod.MojaBazaNarac.Sifra_Za_Org, MojStarNar.Sifra_Za_Org), _
												If(wDaliDevPod = "D", MojODevNarPod.MojaBazaNarac.Dat_Isporaka, MojStarNar.Dat_Isporaka), _
												"", _
												If(wDaliDevPod = "D", MojODevNarPod.MojaBazaNarac.Sifra_Za_Prim, MojStarNar.Sifra_Za_Prim), _
												"", _
												"", _
												wVoTran, _
												Nothing) = False Then
					SoRezultat = True
				End If
				' Links the new order as a Dopolna sub-order of wNarID_Org, also passing StNarID,
				' inside the same transaction.
				If ObrPodelNar.ZacuvajNarPodelnar(TipPodNaracka.Dopolna, "N", wNarID_Org, MojaBazaDevNarPod.MojaBazaNarac.NarID, StNarID, wVoTran) = False Then
					SoRezultat = True
				End If
				If SoRezultat = False Then
					wVoTran.Commit()
				Else
					wVoTran.Rollback()
				End If
			Else
				' Same three steps as the branch above, for a new order held in a BazaNaracki
				' instead of a BazaDevNar.
				wVoTran = cn.BeginTransaction
				If MojaBazaNarPod.Zacuvaj(Greska, wVoTran) = False Then
					SoRezultat = True
				End If
				If ObrZbMarkPrevNalog.PostaviNalog(MojaBazaNarPod.Sifra_oe.ToString, _
												MojaBazaNarPod.Sifra_Nar.ToString, _
												MojaBazaNarPod.Broj_Nar.ToString, _
												If(wDaliDevPod = "D", MojODevNarPod.MojaBazaNarac.Sifra_Za_Dok, MojStarNar.Sifra_Za_Dok), _
												If(wDaliDevPod = "D", MojODevNarPod.MojaBazaNarac.Sifra_Za_Org, MojStarNar.Sifra_Za_Org), _
												If(wDaliDevPod = "D", MojODevNarPod.MojaBazaNarac.Dat_Isporaka, MojStarNar.Dat_Isporaka), _
												"", _
												If(wDaliDevPod = "D", MojODevNarPod.MojaBazaNarac.Sifra_Za_Prim, MojStarNar.Sifra_Za_Prim), _
												"", _
												"", _
												wVoTran, _
												Nothing) = False Then
					SoRezultat = True
				End If
				If ObrPodelNar.ZacuvajNarPodelnar(TipPodNaracka.Dopolna, "N", wNarID_Org, MojaBazaNarPod.NarID, StNarID, wVoTran) = False Then
					SoRezultat = True
				End If
				If SoRezultat = False Then
					wVoTran.Commit()
				Else
					wVoTran.Rollback()
				End If
			End If
		Catch ex As Exception
			' Any exception shows its message and tries a rollback. An error from the rollback
			' itself is swallowed, for example when no transaction was started.
			MessageBox.Show(ex.Message)
			Try
				wVoTran.Rollback()
			Catch ex1 As Exception
			End Try
			Return False
		End Try
		' Inverted so that True means all three steps succeeded and the transaction was committed.
		Return Not SoRezultat
	End Function

	''' <summary>
	''' Looks up an order by its NarID and returns its unit, type, number and DaliDev flag through
	''' the ByRef arguments. When no row comes back, the arguments keep their incoming values and
	''' the result is still True. False comes only from an exception, after its message is shown.
	''' </summary>
	Public Shared Function NajdiNarPoNarID(ByVal wNarID As Integer, _
																	ByRef wSifOE As String, _
																	ByRef wSifNar As String, _
																	ByRef wBrNar As String, _
																	ByRef wDaliDev As String) As Boolean
		Dim reader As SqlClient.SqlDataReader
		Dim cmd As New SqlClient.SqlCommand
		Try
			With cmd
				.Connection = cn
				.CommandType = CommandType.StoredProcedure
				.CommandText = "sp_PodigniNarSoNarID"
				.Parameters.Clear()
				.Parameters.Add(New SqlClient.SqlParameter("@NarID", wNarID))
				reader = .ExecuteReader
			End With
			With reader
				If reader.Read Then
					wSifOE = Konv.ObjVoStr(reader.Item("Sifra_OE"))
					wSifNar = Konv.ObjVoStr(reader.Item("Sifra_Nar"))
					wBrNar = Konv.ObjVoStr(reader.Item("Broj_Nar"))
					wDaliDev = Konv.ObjVoStr(reader.Item("DaliDev"))
				End If
				reader.Close()
			End With
		Catch ex As Exception
			Try
				reader.Close()
			Catch ex1 As Exception
			End Try
			MessageBox.Show(ex.Message)
			Return False
		End Try
		Return True
	End Function

	''' <summary>
	''' Resets MojNovNar and copies onto it the header fields and items of MojStarNar under order
	''' type wSifNar, with a fresh number and ForsNov set to True, then recomputes totals. Nothing
	''' is saved here; the caller must call Zacuvaj. Returns False after showing a message if any
	''' step throws.
	''' </summary>
	Shared Function KlonirajNaracka(ByRef MojNovNar As BazaNaracki, _
																MojStarNar As BazaNaracki, _
																ByVal wSifNar As String) As Boolean

		Try
			MojNovNar.Odnovo()
			MojNovNar.Sifra_oe = MojStarNar.Sifra_oe
			MojNovNar.Sifra_Nar = wSifNar
			' Called after Odnovo and after the unit and type are assigned on the new object, so
			' the number is requested with those fields already set.
			MojNovNar.Broj_Nar = MojNovNar.SledenBroj
			MojNovNar.ForsNov = True
			MojNovNar.Sifra_Kup = MojStarNar.Sifra_Kup
			MojNovNar.Sifra_Obj = MojStarNar.Sifra_Obj

			MojNovNar.Datum_dok = MojStarNar.Datum_dok
			MojNovNar.Rok = MojStarNar.Rok
			MojNovNar.Identif_Br = MojStarNar.Identif_Br
			MojNovNar.Opis = MojStarNar.Opis
			MojNovNar.TekstPosle = MojStarNar.TekstPosle
			MojNovNar.TekstPred = MojStarNar.TekstPred
			MojNovNar.VlIzl = MojStarNar.VlIzl

			MojNovNar.DanDokCena = MojStarNar.DanDokCena
			MojNovNar.DanMagCena = MojStarNar.DanMagCena
			MojNovNar.CenaIznos = MojStarNar.CenaIznos

			MojNovNar.Kasa = MojStarNar.Kasa
			MojNovNar.KojaVal = MojStarNar.KojaVal
			MojNovNar.Kurs = MojStarNar.Kurs
			MojNovNar.Prevoz = MojStarNar.Prevoz
			MojNovNar.Dat_Isporaka = MojStarNar.Dat_Isporaka

			MojNovNar.Stavki = MojStarNar.Stavki

			' Totals are recomputed from the copied items using the copied price flags.
			MojNovNar.NajdiSmestiZbirovi(MojNovNar.DanDokCena, MojNovNar.DanMagCena, "")
		Catch ex As Exception
			MessageBox.Show(ex.Message)
			Return False
		End Try
		Return True

	End Function

	''' <summary>
	''' Same cloning for a BazaDevNar: resets the target, copies the header fields, the delivery
	''' date of its inner MojaBazaNarac and the MatDevNarStavki items, and takes a number from
	''' SledenBroj on cn. Unlike KlonirajNaracka it does not recompute totals, and it saves nothing.
	''' </summary>
	Shared Function KlonirajDevNar(ByRef MojNovNar As BazaDevNar, _
																MojStarNar As BazaDevNar, _
																ByVal wSifNar As String) As Boolean

		Try
			MojNovNar.Odnovo()
			MojNovNar.Sifra_oe = MojStarNar.Sifra_oe
			MojNovNar.Sifra_Nar = wSifNar
			MojNovNar.Broj_DevN = MojNovNar.SledenBroj(cn)
			MojNovNar.ForsNov = True
			MojNovNar.Sifra_Kup = MojStarNar.Sifra_Kup

			MojNovNar.Datum_Nar = MojStarNar.Datum_Nar
			MojNovNar.Rok_Dosp = MojStarNar.Rok_Dosp
			MojNovNar.Identif_Br = MojStarNar.Identif_Br
			MojNovNar.Opis = MojStarNar.Opis
			MojNovNar.TekstPosle = MojStarNar.TekstPosle
			MojNovNar.TekstPred = MojStarNar.TekstPred
			MojNovNar.VlIzl = MojStarNar.VlIzl

			MojNovNar.KojaVal = MojStarNar.KojaVal
			MojNovNar.Kurs = MojStarNar.Kurs
			MojNovNar.ECD = MojStarNar.ECD
			MojNovNar.Vozilo = MojStarNar.Vozilo
			MojNovNar.Paritet = MojStarNar.Paritet
			MojNovNar.Swift = MojStarNar.Swift
			MojNovNar.MojaBazaNarac.Dat_Isporaka = MojStarNar.MojaBazaNarac.Dat_Isporaka
			MojNovNar.MatDevNarStavki = MojStarNar.MatDevNarStavki

		Catch ex As Exception
			MessageBox.Show(ex.Message)
			Return False
		End Try
		Return True
	End Function

	''' <summary>
	''' Finds the original order behind a sub-order and returns its NarId, Sifra_Nar_Otkaz and
	''' DokrID. A non-blank Pod_NarID selects by ID; otherwise the unit, type and number are sent.
	''' Returns True only when a row is read. No row, or any exception, gives False without a
	''' message, and when no row is read the ByRef values are left as they were.
	''' </summary>
	Public Shared Function NajdiParametriGlavnaNarOdPodNar(ByVal Pod_Sifra_oe As String, _
																												 ByVal Pod_Sifra_Nar As String, _
																												 ByVal Pod_Broj_Nar As String, _
																												 ByVal Pod_NarID As String, _
																												 ByRef Orig_NarID As Integer, _
																												 ByRef Orig_Sifra_Otkaz As Integer, _
																													Optional ByRef Orig_DokrID As Integer = 0) As Boolean
		Dim reader As SqlClient.SqlDataReader
		Dim cmd As New SqlClient.SqlCommand
		Dim PorRez As Boolean = True
		Try
			With cmd
				.Connection = cn
				.CommandType = CommandType.StoredProcedure
				.CommandText = "sp_NajdiOrginalnaNarID"
				.Parameters.Clear()
				If Pod_NarID.Trim <> "" Then
					.Parameters.Add(New SqlClient.SqlParameter("@Pod_NarID", Pod_NarID))
				Else
					.Parameters.Add(New SqlClient.SqlParameter("@Pod_Sifra_Oe", Pod_Sifra_oe))
					.Parameters.Add(New SqlClient.SqlParameter("@Pod_Sifra_Nar", Pod_Sifra_Nar))
					.Parameters.Add(New SqlClient.SqlParameter("@Pod_Broj_Nar", Pod_Broj_Nar))
				End If

				reader = .ExecuteReader
			End With
			With reader
				If reader.Read Then
					Orig_NarID = Konv.ObjVoInt(reader.Item("NarId"))
					Orig_Sifra_Otkaz = Konv.ObjVoInt(reader.Item("Sifra_Nar_Otkaz"))
					Orig_DokrID = Konv.ObjVoInt(reader.Item("DokrID"))
					PorRez = True
				Else
					PorRez = False
				End If
				reader.Close()
			End With
		Catch ex As Exception
			Try
				reader.Close()
			Catch ex1 As Exception
			End Try
			Return False
		End Try
		Return PorRez
	End Function

	''' <summary>
	''' Runs sp_WMS_StaviNarReal for document wDokrId and order wNarId on cn, inside cnTrans when
	''' one is given. Returns True once the procedure has run. An SqlException is shown and gives
	''' False; other exceptions are not caught here and reach the caller.
	''' </summary>
	Public Shared Function ZatvNaracka(ByVal wDokrId As Integer, _
																		 ByVal wNarId As Integer, _
																		 ByRef wPorakaGreska As String, _
																		 ByVal cnTrans As SqlClient.SqlTransaction) As Boolean

		Dim sqlcmd As New SqlClient.SqlCommand
		Dim PorRez As Boolean = False
		Try
			With sqlcmd
				.CommandType = CommandType.StoredProcedure
				.CommandText = "sp_WMS_StaviNarReal"
				.Connection = cn

				If Not (cnTrans Is Nothing) Then
					.Transaction = cnTrans
				End If

				.Parameters.Clear()
				.Parameters.Add(New SqlClient.SqlParameter("@DokrID", wDokrId))
				.Parameters.Add(New SqlClient.SqlParameter("@NarID", wNarId))
				.ExecuteNonQuery()
				PorRez = True
			End With
		Catch SqlEx As SqlClient.SqlException
			MsgBox("Greska -- sp_WMS_StaviNarReal " & SqlEx.Message)
		End Try

		Return PorRez
	End Function

	''' <summary>
	''' Returns True when sp_DaliPodelenaNar returns at least one row with a non-empty NarID for
	''' wNarID. No rows, or an exception after its message box, give False.
	''' </summary>
	Shared Function DaliPodelenaNaracka(ByVal wNarID As Integer) As Boolean
		Dim Readerchek As SqlClient.SqlDataReader
		Dim Cmdchek As New SqlClient.SqlCommand
		Dim Pomstringcek As String
		Dim rez As Boolean = False
		Try
			With Cmdchek
				.Connection = cn
				.CommandType = CommandType.StoredProcedure
				.CommandText = "sp_DaliPodelenaNar"
				.Parameters.Clear()
				.Parameters.Add(New SqlClient.SqlParameter("@NarID", wNarID))
				Readerchek = .ExecuteReader
			End With
			Do While Readerchek.Read
				Pomstringcek = Konv.ObjVoStr(Readerchek.Item("NarID"))
				If Pomstringcek <> "" Then
					rez = True
				End If
			Loop
			Readerchek.Close()
		Catch ex As Exception
			Try
				Readerchek.Close()
			Catch
			End Try
			MessageBox.Show(ex.Message)
			rez = False
		End Try
		Return rez
	End Function
	''' <summary>
	''' Same pattern with sp_DaliRealiziranaNar: True when any returned row carries a non-empty
	''' NarID, False for no rows or an exception.
	''' </summary>
	Shared Function DaliRealiziranaNaracka(ByVal wNarID As Integer) As Boolean
		Dim Readerchek As SqlClient.SqlDataReader
		Dim Cmdchek As New SqlClient.SqlCommand
		Dim Pomstringcek As String
		Dim rez As Boolean = False
		Try
			With Cmdchek
				.Connection = cn
				.CommandType = CommandType.StoredProcedure
				.CommandText = "sp_DaliRealiziranaNar"
				.Parameters.Clear()
				.Parameters.Add(New SqlClient.SqlParameter("@NarID", wNarID))
				Readerchek = .ExecuteReader
			End With
			Do While Readerchek.Read
				Pomstringcek = Konv.ObjVoStr(Readerchek.Item("NarID"))
				If Pomstringcek <> "" Then
					rez = True '' Vekje e izdadena realizacija
				End If
			Loop
			Readerchek.Close()
		Catch ex As Exception
			Try
				Readerchek.Close()
			Catch
			End Try
			MessageBox.Show(ex.Message)
			rez = False
		End Try
		Return rez
	End Function
	''' <summary>
	''' Loads the order by unit, type and number, as a BazaDevNar when DaliDev is Da or a
	''' BazaNaracki otherwise, and passes its NarID to the integer overload. If loading fails the ID
	''' becomes -1. Any ID not above zero gives False without a database query.
	''' </summary>
	Public Shared Function DaliEOriginalnaNaracka(ByVal Sifra_Oe As String, _
																								 ByVal Sifra_Nar As String, _
																								 ByVal Broj_Nar As String, _
																								 ByVal DaliDev As DaNe) As Boolean

		Dim MojaBaza As New BazaNaracki
		Dim MojaBazaDevNar As New BazaDevNar
		Dim MasterNarID As Integer = 0
		If DaliDev = DaNe.Da Then
			If MojaBazaDevNar.Podigni(Sifra_Oe, Sifra_Nar, Broj_Nar, PodigniOpcii.Postoecki) = True Then
				MasterNarID = MojaBazaDevNar.MojaBazaNarac.NarID
			Else
				MasterNarID = -1
			End If
		Else
			If MojaBaza.Podigni(Sifra_Oe, Sifra_Nar, Broj_Nar, PodigniOpcii.Postoecki) = True Then
				MasterNarID = MojaBaza.NarID
			Else
				MasterNarID = -1
			End If
		End If

		If MasterNarID > 0 Then
			Return DaliEOriginalnaNaracka(MasterNarID)
		Else
			Return False
		End If

	End Function
	''' <summary>
	''' The result is inverted: a row with a non-empty NarID from sp_DaliEOrginalnaNar gives False,
	''' and no such row gives True. For example, one returned row with NarID 12 sets rez and returns
	''' False. An exception shows its message and returns False directly, bypassing the inversion.
	''' </summary>
	Shared Function DaliEOriginalnaNaracka(ByVal wNarID As Integer) As Boolean
		Dim Readerchek As SqlClient.SqlDataReader
		Dim Cmdchek As New SqlClient.SqlCommand
		Dim Pomstringcek As String
		Dim rez As Boolean = False
		Try
			With Cmdchek
				.Connection = cn
				.CommandType = CommandType.StoredProcedure
				.CommandText = "sp_DaliEOrginalnaNar"
				.Parameters.Clear()
				.Parameters.Add(New SqlClient.SqlParameter("@NarID", wNarID))
				Readerchek = .ExecuteReader
			End With
			Do While Readerchek.Read
				Pomstringcek = Konv.ObjVoStr(Readerchek.Item("NarID"))
				If Pomstringcek <> "" Then
					rez = True
				End If
			Loop
			Readerchek.Close()
		Catch ex As Exception
			Try
				Readerchek.Close()
			Catch
			End Try
			MessageBox.Show(ex.Message)
			rez = False
			Return False
		End Try
		Return Not rez
	End Function

	Public Shared Function StaviVoProcesPodelbaNaracka(ByVal wNarID As Integer) As Boolean

		Dim cmd As New SqlClient.SqlCommand
		Dim wRez As String
		Dim PorRez As Boolean = False
		wRez = ""
		Try
			With cmd
				.Connection = cn
				.CommandType = CommandType.StoredProcedure
				.CommandText = "sp_StaviVoProcesPodelbaNar"
				.Parameters.Clear()
				.Parameters.Add(New SqlClient.SqlParameter("@NarID", wNarID))
				.Parameters.Add(New SqlClient.SqlParameter("@Rezultat", SqlDbType.Char))
				.Parameters("@Rezultat").Direction = System.Data.ParameterDirection.Output
				.Parameters("@Rezultat").Value = " "c
				.ExecuteNonQuery()
				wRez = Konv.ObjVoStr(.Parameters("@Rezultat").Value)
				If wRez.Trim = "D" Then
					PorRez = False
				Else
					PorRez = True
				End If
			End With
		Catch ex As Exception
			PorRez = False
		End Try
		Return PorRez
	End Function

	Public Shared Function OslobodiProcesPodelbaNaracka(ByVal wNarID As Integer) As Boolean

		Dim cmd As New SqlClient.SqlCommand
		Dim wRez As String
		Dim PorRez As Boolean = False
		wRez = ""
		Try
			With cmd
				.Connection = cn
				.CommandType = CommandType.StoredProcedure
				.CommandText = "sp_OslobodiProcesPodelbaNar"
				.Parameters.Clear()
				.Parameters.Add(New SqlClient.SqlParameter("@NarID", wNarID))
				.Parameters.Add(New SqlClient.SqlParameter("@Rezultat", SqlDbType.Char))
				.Parameters("@Rezultat").Direction = System.Data.ParameterDirection.Output
				.Parameters("@Rezultat").Value = " "c
				.ExecuteNonQuery()
				wRez = Konv.ObjVoStr(.Parameters("@Rezultat").Value)
				If wRez.Trim = "D" Then
					PorRez = False
				Else
					PorRez = True
				End If
			End With
		Catch ex As Exception
			PorRez = False
		End Try
		Return PorRez
	End Function

	''' <summary>
	''' Runs sp_IzmeniSkeniranoMagStavr with source order wNarID_OD_Koja and target order
	''' wNarID_VO_Koja, inside GolTrans when given. Returns True once the procedure runs. Any
	''' exception gives False without a message, leaving any rollback of GolTrans to the caller.
	''' </summary>
	Public Shared Function PrefliSkeniranoVoNaracka(ByVal wNarID_OD_Koja As Integer, ByVal wNarID_VO_Koja As Integer, ByVal GolTrans As SqlClient.SqlTransaction) As Boolean

		Dim cmd As New SqlClient.SqlCommand
		Dim wRez As String
		Dim PorRez As Boolean = False
		wRez = ""
		Try
			With cmd
				.Connection = cn
				.CommandType = CommandType.StoredProcedure
				.CommandText = "sp_IzmeniSkeniranoMagStavr"
				If Not (GolTrans Is Nothing) Then
					.Transaction = GolTrans
				End If
				.Parameters.Clear()
				.Parameters.Add(New SqlClient.SqlParameter("@NarID_OD_Koja", wNarID_OD_Koja))
				.Parameters.Add(New SqlClient.SqlParameter("@NarID_VO_Koja", wNarID_VO_Koja))

				.ExecuteNonQuery()
				PorRez = True
			End With
		Catch ex As Exception
			PorRez = False
		End Try
		Return PorRez
	End Function

	Public Shared Function ProveriSkeniranoPoNaracka(ByVal wNarID As Integer, ByRef wBrojStavkiSkenirani As Integer) As Boolean
		Dim cmd As New SqlClient.SqlCommand
		Dim PorRez As Boolean = False
		Try
			With cmd
				.Connection = cn
				.CommandType = CommandType.StoredProcedure
				.CommandText = "sp_Proveri_Sken_Po_Naracka"
				.Parameters.Clear()
				.Parameters.Add(New SqlClient.SqlParameter("@NarID", wNarID))
				.Parameters.Add(New SqlClient.SqlParameter("@Rezultat", SqlDbType.Int))
				.Parameters("@Rezultat").Direction = System.Data.ParameterDirection.Output
				.Parameters("@Rezultat").Value = 0
				.ExecuteNonQuery()

				wBrojStavkiSkenirani = Konv.ObjVoInt(.Parameters("@Rezultat").Value)
				If wBrojStavkiSkenirani <= 0 Then
					Return False
				End If
				PorRez = True
			End With
		Catch ex As Exception
			PorRez = False
		End Try
		Return PorRez
	End Function
	''' <summary>
	''' Returns True when sp_DaliRealiziranDokr returns a row with a non-empty NarID for wDokrID,
	''' and puts that NarID in wRezlizSoNarID. With several rows, the last non-empty one wins; with
	''' none, wRezlizSoNarID is not touched.
	''' </summary>
	Shared Function DaliRealiziranDokr(ByVal wDokrID As Integer, ByRef wRezlizSoNarID As Integer) As Boolean
		Dim Readerchek As SqlClient.SqlDataReader
		Dim Cmdchek As New SqlClient.SqlCommand
		Dim Pomstringcek As String
		Dim rez As Boolean = False

		Try
			With Cmdchek
				.Connection = cn
				.CommandType = CommandType.StoredProcedure
				.CommandText = "sp_DaliRealiziranDokr"
				.Parameters.Clear()
				.Parameters.Add(New SqlClient.SqlParameter("@DokrID", wDokrID))
				Readerchek = .ExecuteReader
			End With
			Do While Readerchek.Read
				Pomstringcek = Konv.ObjVoStr(Readerchek.Item("NarID"))
				If Pomstringcek <> "" Then
					rez = True '' Zatvorena narackata
					wRezlizSoNarID = Konv.ObjVoInt(Pomstringcek)

				End If
			Loop
			Readerchek.Close()
		Catch ex As Exception
			Try
				Readerchek.Close()
			Catch
			End Try
			MessageBox.Show(ex.Message)
			rez = False
		End Try
		Return rez
	End Function
	''' <summary>
	''' For one order, returns through wZapocnatDokrID the DokrID from sp_DajDokrIDRealizacija.
	''' Through wZapocnatDokument it returns that document's unit, type and number, formatted by
	''' UnvFormat.OeDokBroj. The last row with a non-empty DokrID wins, and True means at least one
	''' was found.
	''' </summary>
	Shared Function DaliRealiziranNarID(ByVal wNarID As Integer, ByRef wZapocnatDokrID As Integer, ByRef wZapocnatDokument As String) As Boolean
		Dim Readerchek As SqlClient.SqlDataReader
		Dim Cmdchek As New SqlClient.SqlCommand
		Dim wOe As String
		Dim wTipDok As String
		Dim wBrDok As String
		Dim pomID As String
		Dim rez As Boolean = False

		Try
			With Cmdchek
				.Connection = cn
				.CommandType = CommandType.StoredProcedure
				.CommandText = "sp_DajDokrIDRealizacija"
				.Parameters.Clear()
				.Parameters.Add(New SqlClient.SqlParameter("@NarID", wNarID))
				Readerchek = .ExecuteReader
			End With
			Do While Readerchek.Read
				pomID = Konv.ObjVoStr(Readerchek.Item("DokrID"))
				If pomID <> "" Then
					rez = True '' Zatvorena narackata
					wZapocnatDokrID = Konv.ObjVoInt(pomID)
					wOe = TekParam.ZemiStrOdReader("Sifra_Oe", Readerchek).Trim
					wTipDok = TekParam.ZemiStrOdReader("Sifra_Dok", Readerchek).Trim
					wBrDok = TekParam.ZemiStrOdReader("Broj_Dok", Readerchek).Trim
					wZapocnatDokument = UnvFormat.OeDokBroj(wOe, wTipDok, wBrDok)
				End If
			Loop
			Readerchek.Close()
		Catch ex As Exception
			Try
				Readerchek.Close()
			Catch

			End Try
			MessageBox.Show(ex.Message)
			rez = False
		End Try
		Return rez
	End Function
	''' <summary>
	''' Fills podNaracki with the sub-order rows of sp_DajPodNarZaNar. Each filter is sent only when
	''' given: blank strings and a NarID of 0 or less are left out, and unit, type and number are
	''' converted to integers through Konv.ObjVoInt. Returns True only when at least one row was
	''' read.
	''' </summary>
	Public Shared Function DajPodNaracki(ByVal Sifra_oe As String, _
																			ByVal Sifra_nar As String, _
																			ByVal Broj_nar As String, _
																			ByVal NarID As Integer, _
																			ByVal daliDev As String, _
																			ByVal VkluciOrig As Boolean, _
																			ByVal DaliRealiziran As String, _
																			ByVal KojTipPodNar As String, _
																			ByRef podNaracki() As NarPodNar _
																			) As Boolean
		Dim wRbr As Integer = -1
		Dim cmd As New SqlClient.SqlCommand
		Dim reader As SqlClient.SqlDataReader
		Dim vratiTrue As Boolean
		Dim PorZn As Boolean = False
		vratiTrue = False
		' The output starts as an empty array, so a caller finds no leftover rows when nothing is
		' found.
		ReDim podNaracki(-1)
		Dim TipPodn As String
		Try
			With cmd
				.Connection = cn
				.CommandType = CommandType.StoredProcedure
				.CommandText = "sp_DajPodNarZaNar"
				.Parameters.Clear()
				If Sifra_oe.Trim <> "" Then
					.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", Konv.ObjVoInt(Sifra_oe)))
				End If
				If Sifra_nar.Trim <> "" Then
					.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", Konv.ObjVoInt(Sifra_nar)))
				End If
				If Broj_nar.Trim <> "" Then
					.Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar", Konv.ObjVoInt(Broj_nar)))
				End If
				If daliDev.Trim <> "" Then
					.Parameters.Add(New SqlClient.SqlParameter("@DaliDev", daliDev))
				End If
				If NarID > 0 Then
					.Parameters.Add(New SqlClient.SqlParameter("@NarID", NarID))
				End If
				If KojTipPodNar.Trim <> "" Then
					.Parameters.Add(New SqlClient.SqlParameter("@TipPodNar", KojTipPodNar.Trim))
				End If
				If DaliRealiziran.Trim <> "" Then
					.Parameters.Add(New SqlClient.SqlParameter("@Realiziran", DaliRealiziran.Trim))
				End If
				' When VkluciOrig is False the @VkluciOrignal parameter is left out entirely
				' rather than sent as another value.
				If VkluciOrig = True Then
					.Parameters.Add(New SqlClient.SqlParameter("@VkluciOrignal", "D"))
				End If
				reader = .ExecuteReader()
			End With
			Do While reader.Read
				wRbr = wRbr + 1
				' Grows the array by one element per row, so its upper bound always equals the
				' last index written.
				ReDim Preserve podNaracki(wRbr)
				podNaracki(wRbr).NarID_Orig = TekParam.ZemiIntOdReader("NarID_Orig", reader)
				podNaracki(wRbr).NarID_PodNar = TekParam.ZemiIntOdReader("NarID", reader)
				podNaracki(wRbr).Realiziran = TekParam.ZemiStrOdReader("Realiziran", reader)
				TipPodn = TekParam.ZemiStrOdReader("TipPodNar", reader)
				' Letters map to the enum: "D" is Dopolna, "P" is Podelba, "F" is Povratnica, and
				' any other value is Neznam.
				If TipPodn = "D" Then
					podNaracki(wRbr).TipPodnar = TipPodNaracka.Dopolna
				ElseIf TipPodn = "P" Then
					podNaracki(wRbr).TipPodnar = TipPodNaracka.Podelba
				ElseIf TipPodn = "F" Then
					podNaracki(wRbr).TipPodnar = TipPodNaracka.Povratnica
				Else
					podNaracki(wRbr).TipPodnar = TipPodNaracka.Neznam
				End If
				podNaracki(wRbr).DokrID_PodNar = TekParam.ZemiIntOdReader("DokrID", reader)
				podNaracki(wRbr).DaliMat = TekParam.ZemiStrOdReader("DaliMat", reader)
				vratiTrue = True
			Loop
			reader.Close()
			PorZn = vratiTrue
		Catch ex As Exception
			PorZn = False
			Try
				reader.Close()
			Catch
			End Try
			MsgBox(ex.Message)
		End Try
		Return PorZn
	End Function

	''' <summary>
	''' Joins the document IDs into one comma-separated string and passes it with wNarId to
	''' sp_PopolniRealKolVoStanarOdStavr, inside sqlTrans when given. An exception gives False and
	''' appends the procedure name and message to wPorakaGreska rather than replacing its text.
	''' </summary>
	Public Shared Function PostaviRealKolicOdStavrVoNar(ByVal wDokrID() As String, ByVal wNarId As Integer, ByRef wPorakaGreska As String, Optional ByVal sqlTrans As System.Data.SqlClient.SqlTransaction = Nothing) As Boolean
		Dim sqlcmd As New SqlClient.SqlCommand
		Dim I, reK As Integer
		Dim KomasDokr As String
		Dim PorRez As Boolean = False
		reK = UBound(wDokrID)
		For I = 0 To reK
			' KomasDokr starts as Nothing, which the & operator treats as an empty string. The
			' comma is left off after the last element, so {"12", "15", "20"} gives "12,15,20" and
			' a single element gives just that element.
			If I = reK Then
				KomasDokr = KomasDokr & wDokrID(I)
			Else
				KomasDokr = KomasDokr & wDokrID(I) & ","
			End If
		Next
		Try
			With sqlcmd
				.CommandType = CommandType.StoredProcedure
				.CommandText = "sp_PopolniRealKolVoStanarOdStavr"
				.Connection = cn
				If Not (sqlTrans Is Nothing) Then
					.Transaction = sqlTrans
				End If
				.Parameters.Clear()
				.Parameters.Add(New SqlClient.SqlParameter("@DokrID", KomasDokr))
				.Parameters.Add(New SqlClient.SqlParameter("@NarID", wNarId))

				.ExecuteNonQuery()
				PorRez = True
			End With
		Catch ex As Exception
			PorRez = False
			wPorakaGreska &= "sp_PopolniRealKolVoStanarOdStavr " & ex.Message
		End Try
		Return PorRez
	End Function
	''' <summary>
	''' Checks whether any article that sp_ProvRazlSkenArtPoNar lists as scanned for wNarID is
	''' missing from wNoviStaNarac. Returns True and puts the first such code in wPor. Returns False
	''' when all scanned articles are among the items, when nothing is scanned, when the procedure's
	''' return code is not 0, or on any exception. Example: items A and B with scanned A and C give
	''' True and wPor "C".
	''' </summary>
	Public Shared Function ProveriRazlikiSoSkeniraniArtikalPoNaracka(ByVal wNarID As Integer, ByVal wNoviStaNarac() As StaNaracki, ByRef wPor As String) As Boolean ''Skeniranite artikli ne se vo narackata a se skenirani
		Dim Arts() As String
		Dim StaNorSkr() As StaNaracSkr
		Dim cmd As New SqlClient.SqlCommand
		Dim reader As SqlClient.SqlDataReader
		Dim PorRez As Boolean = False
		Dim DaliNarStOK As Boolean = False
		Dim wReZart As String
		Dim wBrR, I, wLenSkenirami As Integer
		wLenSkenirami = -1
		wPor = ""

		If wNoviStaNarac Is Nothing Then
			Return False
		End If
		Arts = Nothing
		' Copies the item codes into a plain string array for Array.IndexOf. An empty item array
		' leaves Arts as Nothing; the search below, if reached, then throws and the function
		' returns False.
		For I = 0 To UBound(wNoviStaNarac)
			ReDim Preserve Arts(I)
			Arts(I) = wNoviStaNarac(I).STSifra_Art
		Next
		Try
			With cmd
				.Connection = cn
				.CommandType = CommandType.StoredProcedure
				.CommandText = "sp_ProvRazlSkenArtPoNar"
				.Parameters.Clear()
				.Parameters.Add(New SqlClient.SqlParameter("@NarID", wNarID))
				.Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
				' Declared as the return value, so it carries the procedure's RETURN code rather
				' than a selected column.
				.Parameters("@Greska").Direction = ParameterDirection.ReturnValue
				reader = .ExecuteReader
				Do While reader.Read
					wLenSkenirami = wLenSkenirami + 1
					ReDim Preserve StaNorSkr(wLenSkenirami)
					wBrR = wLenSkenirami
					StaNorSkr(wBrR).STSifra_Art = Konv.ObjVoStr(reader.Item("Sifra_Art"))
				Loop
				reader.Close()
				' The return value is set only after the reader is closed.
				If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
					DaliNarStOK = True
				Else
					DaliNarStOK = False
					' A non-zero return code discards the scanned list, and the test below then
					' turns that into False.
					StaNorSkr = Nothing
				End If
			End With

			If StaNorSkr Is Nothing Then
				Return False
			End If

			For I = 0 To UBound(StaNorSkr)
				wReZart = StaNorSkr(I).STSifra_Art
				' Array.IndexOf compares with ordinary String equality, so the match is
				' case-sensitive and exact.
				If Array.IndexOf(Arts, wReZart) < 0 Then
					wPor = wReZart
					Return True '' nor go skenira vo narackata
				End If
			Next
		Catch ex As Exception
			Try
				reader.Close()
			Catch

			End Try
			Return False
		End Try
		Return False ''Sve ke se skenira
	End Function
	''' <summary>
	''' Shows the sub-order picker for one original order through PrikPodNaracki, including the
	''' original itself and with no other filter. The user's selection is not passed back to the
	''' caller.
	''' </summary>
	Shared Function PrikaziPodNaracki(ByVal NarID_Orig As Integer, ByVal DaliDev As String) As Boolean
		Dim wSifra_Oe As String = ""
		Dim wSifra_Nar As String = ""
		Dim wBroj_Nar As String = ""
		Dim wNarID As Integer = NarID_Orig
		Dim wDaliDev As String = DaliDev.Trim
		Dim wVkuciOriginal As Boolean = True
		Dim wDaliRealiz As String = ""
		Dim wKojTipPodNar As String = ""
		Dim wSakamIzbrano As Boolean = False
		Dim wIzbraniNar() As Integer = Nothing
		Return PrikPodNaracki(wSifra_Oe, wSifra_Nar, wBroj_Nar, wNarID, wDaliDev, wVkuciOriginal, wDaliRealiz, wKojTipPodNar, wSakamIzbrano, wIzbraniNar)
	End Function
	''' <summary>
	''' Builds the same sp_DajPodNarZaNar command as DajPodNaracki but does not run it;
	''' frmSelektNarPodNar receives the command and shows the rows for picking. Returns whether the
	''' user made a choice. The chosen NarIDs go back in izbraniNar only when sakamIzbrano is True
	''' and at least one was chosen.
	''' </summary>
	Public Shared Function PrikPodNaracki(ByVal Sifra_oe As String, _
																			ByVal Sifra_nar As String, _
																			ByVal Broj_nar As String, _
																			ByVal NarID As Integer, _
																			ByVal daliDev As String, _
																			ByVal VkluciOrig As Boolean, _
																			ByVal DaliRealiziran As String, _
																			ByVal KojTipPodNar As String, _
																			ByVal sakamIzbrano As Boolean, _
																			Optional ByRef izbraniNar() As Integer = Nothing) As Boolean
		Dim cmd As New SqlClient.SqlCommand
		Dim wBrRez As Integer = 0
		Try
			With cmd
				.Connection = cn
				.CommandType = CommandType.StoredProcedure
				.CommandText = "sp_DajPodNarZaNar"
				.Parameters.Clear()
				If Sifra_oe.Trim <> "" Then
					.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", Konv.ObjVoInt(Sifra_oe)))
				End If
				If Sifra_nar.Trim <> "" Then
					.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", Konv.ObjVoInt(Sifra_nar)))
				End If
				If Broj_nar.Trim <> "" Then
					.Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar", Konv.ObjVoInt(Broj_nar)))
				End If

				If NarID > 0 Then
					.Parameters.Add(New SqlClient.SqlParameter("@NarID", NarID))
				End If
				' Unlike in DajPodNaracki, @DaliDev is always sent, even when blank.
				.Parameters.Add(New SqlClient.SqlParameter("@DaliDev", daliDev))
				If KojTipPodNar.Trim <> "" Then
					.Parameters.Add(New SqlClient.SqlParameter("@TipPodNar", KojTipPodNar.Trim))
				End If

				If DaliRealiziran.Trim <> "" Then
					.Parameters.Add(New SqlClient.SqlParameter("@Realiziran", DaliRealiziran.Trim))
				End If

				If VkluciOrig Then
					.Parameters.Add(New SqlClient.SqlParameter("@VkluciOrignal", "D"))
				End If
			End With

			Dim MojLook As New frmSelektNarPodNar(cmd)
			MojLook.ShowDialog()
			Dim PD As Boolean = MojLook.DaliIzbral
			Dim OdbraniNaracki() As Integer
			If PD = True Then
				OdbraniNaracki = MojLook.OdbraniNaracki
			End If
			' The form is closed only after DaliIzbral and OdbraniNaracki have been read from it.
			MojLook.Close()
			If PD = True Then
				If UBound(OdbraniNaracki) >= 0 Then
					If sakamIzbrano = True Then
						izbraniNar = OdbraniNaracki
					End If
				End If
			End If
			Return PD
		Catch ex As Exception
			' After an exception the function ends without a Return, so Visual Basic returns the
			' Boolean default, False.
			MessageBox.Show(ex.Message)

		End Try
	End Function
	''' <summary>
	''' Asks ObrFaktOdNar.OtovoriRealizanaNaracka to reopen each order in vrateniNarID and carries
	''' on past failures. The success message appears only when every call succeeded; otherwise the
	''' collected failure texts are shown together, one per line. DaliOtvoreniRacki is set when a
	''' call fails, not when one succeeds.
	''' </summary>
	Public Shared Sub OvotriNaracki(ByVal vrateniNarID() As Integer)
		Dim Pri As String = ""
		Dim I, WBrRam As Integer
		Dim DaliOtvoreniRacki As Boolean = False
		Dim PorGreskaOtv As String = ""
		WBrRam = 0
		DaliOtvoreniRacki = False
		For I = 0 To UBound(vrateniNarID)
			If ObrFaktOdNar.OtovoriRealizanaNaracka(vrateniNarID(I), Pri, Nothing) = False Then
				DaliOtvoreniRacki = True
				PorGreskaOtv &= vbCrLf & " " & Pri
			End If
		Next
		If DaliOtvoreniRacki = False Then
			Msg.Por("p-usp-otvNar")
		Else
			MsgBox(PorGreskaOtv)
		End If
	End Sub

	''' <summary>
	''' Runs sp_Vrzi_Nar_Dokr for the document and order on the connection cnTemp passed in, not on
	''' cn, and always assigns cnTrans. When cnTrans is given, ADO.NET requires it to belong to
	''' cnTemp. Only an SqlException is caught; it is shown and gives False.
	''' </summary>
	Public Shared Function DodajNarRealDok(ByVal wDokrId As Integer, _
																		ByVal wNarId As Integer, _
																		ByRef wPorakaGreska As String, _
																		ByVal cnTrans As SqlClient.SqlTransaction, _
																		ByVal cnTemp As SqlClient.SqlConnection) As Boolean

		Dim sqlcmd As New SqlClient.SqlCommand
		Dim PorRez As Boolean = False
		Try
			With sqlcmd
				.CommandType = CommandType.StoredProcedure
				.CommandText = "sp_Vrzi_Nar_Dokr"
				.Connection = cnTemp
				.Transaction = cnTrans
				.Parameters.Clear()
				.Parameters.Add(New SqlClient.SqlParameter("@DokrID", wDokrId))
				.Parameters.Add(New SqlClient.SqlParameter("@NarID", wNarId))
				.ExecuteNonQuery()
				PorRez = True
			End With
		Catch SqlEx As SqlClient.SqlException
			MsgBox("Greska -- SP_Vrzi_Nar_Dokr " & SqlEx.Message)
		End Try

		Return PorRez
	End Function
	''' <summary>
	''' For each row of gtabelata with a NarID above 0 and "1" in prazen_01, runs automatic
	''' splitting by realized quantity for the order in Sifra_Oe, Sifra_Nar and Broj_Nar, with
	''' DaliDev set to Ne and no WHM unit. Each row has its own Try, so one row's error is shown and
	''' the loop goes on. The result is always False; outcomes reach the user only through per-row
	''' messages.
	''' </summary>
	Public Shared Function NapraviPrepis(ByVal gtabelata As DataTable) As Boolean
		Dim I, wNarId As Integer
		Dim wImaNovOrig, wImapreZ As String
		Dim wImaPrekin As Boolean = False
		Dim PorImaSekVr As String = ""

		Dim wBrNar, wSifOeNar, wSifNar As Integer
		For I = 0 To gtabelata.Rows.Count - 1
			Try
				wNarId = Konv.ObjVoInt(gtabelata.Rows(I).Item("NarID"))
				If wNarId > 0 Then
					wImaNovOrig = ""
					wImaNovOrig = Konv.ObjVoStr(gtabelata.Rows(I).Item("prazen_01"))

					If wImaNovOrig.Trim.ToUpper = "1" Then
						wSifOeNar = Konv.ObjVoInt(gtabelata.Rows(I).Item("Sifra_Oe"))
						wSifNar = Konv.ObjVoInt(gtabelata.Rows(I).Item("Sifra_Nar"))
						wBrNar = Konv.ObjVoInt(gtabelata.Rows(I).Item("Broj_Nar"))

						If AvtPodelNarSporedTip(wSifOeNar, wSifNar, wBrNar, DaNe.Ne, WHM_AvtPodelNar.RealiziranaKolicina, PorImaSekVr, "") = True Then
							Msg.Por("AvtPodelNarUspeh")
						Else
							MsgBox(PorImaSekVr)
						End If

					End If
				End If
			Catch ex As Exception
				MsgBox(ex.Message)
			End Try
		Next
		Return wImaPrekin
	End Function
	Public Shared Function AvtPodelNarSporedTip(ByVal Sifra_Oe As Integer, _
																							ByVal Sifra_Nar As Integer, _
																							ByVal Broj_Nar As Integer, _
																							ByVal DaliDev As DaNe, _
																							ByVal PodelPoSto As WHM_AvtPodelNar, _
																							ByRef wPoraka As String, _
																							ByVal Sifra_Oe_WHM As String) As Boolean
		Dim sqlcmd As New SqlClient.SqlCommand
		Dim CnTran As SqlClient.SqlTransaction
		Dim SifOe, SifNar, wDevNar, Dp As String
		Dim PorRez As Boolean = False
		Dim Rez As ResN
		wDevNar = "N"
		If DaliDev = DaNe.Da Then wDevNar = "D"
		Dp = "" : SifNar = ""
		Rez = ResNasi.ResPorDaj
		' SifOe here is not a unit code but the order's display text built by UnvFormat.OeDokBroj,
		' used only as the suffix of wPoraka.
		SifOe = UnvFormat.OeDokBroj(Konv.ObjVoStr(Sifra_Oe), Konv.ObjVoStr(Sifra_Nar), Konv.ObjVoStr(Broj_Nar))
		' Enum to code: Lokacija is "L", ZalihaPickingZona is "P", Drugo1 to Drugo7 are "D1" to
		' "D7", and RealiziranaKolicina is "REAL". Any other value leaves the code empty.
		' DajAvtPodelNarPoSto maps the other way but has no "REAL" case.
		If PodelPoSto = WHM_AvtPodelNar.Lokacija Then
			SifNar = "L"
		ElseIf PodelPoSto = WHM_AvtPodelNar.ZalihaPickingZona Then
			SifNar = "P"
		ElseIf PodelPoSto = WHM_AvtPodelNar.Drugo1 Then
			SifNar = "D1"
		ElseIf PodelPoSto = WHM_AvtPodelNar.Drugo2 Then
			SifNar = "D2"
		ElseIf PodelPoSto = WHM_AvtPodelNar.Drugo3 Then
			SifNar = "D3"
		ElseIf PodelPoSto = WHM_AvtPodelNar.Drugo4 Then
			SifNar = "D4"
		ElseIf PodelPoSto = WHM_AvtPodelNar.Drugo5 Then
			SifNar = "D5"
		ElseIf PodelPoSto = WHM_AvtPodelNar.Drugo6 Then
			SifNar = "D6"
		ElseIf PodelPoSto = WHM_AvtPodelNar.Drugo7 Then
			SifNar = "D7"
		ElseIf PodelPoSto = WHM_AvtPodelNar.RealiziranaKolicina Then
			SifNar = "REAL"
		End If
		Try
			CnTran = cn.BeginTransaction
			With sqlcmd
				.CommandType = CommandType.StoredProcedure
				.CommandText = "sp_AvtPodelNarSporedTip"
				.Connection = cn
				.Transaction = CnTran
				.Parameters.Clear()
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", Sifra_Oe))
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", Sifra_Nar))
				.Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar", Broj_Nar))
				.Parameters.Add(New SqlClient.SqlParameter("@DaliDev", wDevNar))
				.Parameters.Add(New SqlClient.SqlParameter("@PodelPoSto", SifNar))
				' @Sifra_Oe_WHM is sent only when the value is neither Nothing nor blank after
				' trimming.
				If Not Sifra_Oe_WHM Is Nothing Then
					If Sifra_Oe_WHM.Trim <> "" Then
						.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe_WHM", Sifra_Oe_WHM.Trim))
					End If
				End If
				.Parameters.Add(New SqlClient.SqlParameter("@Rezultat", SqlDbType.Char))
				.Parameters("@Rezultat").Direction = System.Data.ParameterDirection.Output
				.Parameters("@Rezultat").Value = " "c
				.ExecuteNonQuery()
				Dp = Konv.ObjVoStr(.Parameters("@Rezultat").Value)
				If Dp.Trim = "U" Then
					PorRez = True '' Zapishan podnalogot
				ElseIf Dp.Trim = "N" Then
					wPoraka = Rez.GetStrRob("AvtPodelNar-NemaNar") ''Realizirana / Ne postoi
					wPoraka &= " " & SifOe
				ElseIf Dp.Trim = "O" Then
					wPoraka = Rez.GetStrRob("AvtPodelNar-Neorig")
					wPoraka &= " " & SifOe
				ElseIf Dp.Trim = "P" Then
					wPoraka = Rez.GetStrRob("AvtPodelNar-NeProcPodel")
					wPoraka &= " " & SifOe
				ElseIf Dp.Trim = "F" Then
					wPoraka = Rez.GetStrRob("AvtPodelNar-NeTipPodel")
					wPoraka &= " " & SifOe
				ElseIf Dp.Trim = "E" Then
					wPoraka = Rez.GetStrRob("AvtPodelNar-NemaPodel")
					wPoraka &= " " & SifOe
				ElseIf Dp.Trim = "S" Then
					wPoraka = Rez.GetStrRob("AvtPodelNar-NemaZaSite")
					wPoraka &= " " & SifOe
				ElseIf Dp.Trim = "W" Then
					wPoraka = Rez.GetStrRob("AvtPodelNar-NemaOEWHM")
					wPoraka &= " " & SifOe
				ElseIf Dp.Trim = "M" Then
					wPoraka = Rez.GetStrRob("AvtPodelNar-Ne-Zapoc")
					wPoraka &= " " & SifOe
				End If

				If PorRez = True Then
					CnTran.Commit()
				Else
					CnTran.Rollback()
				End If
			End With
		Catch SqlEx As SqlClient.SqlException
			' Only an SqlException is caught here. The rollback attempt swallows its own error,
			' for example when BeginTransaction itself failed and CnTran is Nothing.
			MsgBox("Greska -- sp_AvtPodelNarSporedTip " & SqlEx.Message)
			PorRez = False
			Try
				CnTran.Rollback()
			Catch ex As Exception
			End Try
		End Try
		Return PorRez
	End Function
	''' <summary>
	''' Maps a code to WHM_AvtPodelNar after trimming and uppercasing it, so " d3 " gives Drugo3.
	''' "REAL" and any unknown code fall through to the uninitialised local, which holds the enum
	''' member whose value is 0.
	''' </summary>
	Public Shared Function DajAvtPodelNarPoSto(ByVal bAvtPodelNarPoSto As String) As WHM_AvtPodelNar
		Dim wAvtPodPoStoVr As WHM_AvtPodelNar
		bAvtPodelNarPoSto = bAvtPodelNarPoSto.Trim.ToUpper

		If bAvtPodelNarPoSto = "L" Then
			wAvtPodPoStoVr = WHM_AvtPodelNar.Lokacija
		ElseIf bAvtPodelNarPoSto = "P" Then
			wAvtPodPoStoVr = WHM_AvtPodelNar.ZalihaPickingZona
		ElseIf bAvtPodelNarPoSto = "D1" Then
			wAvtPodPoStoVr = WHM_AvtPodelNar.Drugo1
		ElseIf bAvtPodelNarPoSto = "D2" Then
			wAvtPodPoStoVr = WHM_AvtPodelNar.Drugo2
		ElseIf bAvtPodelNarPoSto = "D3" Then
			wAvtPodPoStoVr = WHM_AvtPodelNar.Drugo3
		ElseIf bAvtPodelNarPoSto = "D4" Then
			wAvtPodPoStoVr = WHM_AvtPodelNar.Drugo4
		ElseIf bAvtPodelNarPoSto = "D5" Then
			wAvtPodPoStoVr = WHM_AvtPodelNar.Drugo5
		ElseIf bAvtPodelNarPoSto = "D6" Then
			wAvtPodPoStoVr = WHM_AvtPodelNar.Drugo6
		ElseIf bAvtPodelNarPoSto = "D7" Then
			wAvtPodPoStoVr = WHM_AvtPodelNar.Drugo7
		End If
		Return wAvtPodPoStoVr
	End Function
	''' <summary>
	''' Builds order items from an import table without saving them. Article codes come from
	''' Sifra_Art, or from BarKod through BarKod.NajdiSifraOdBar when parameter imp_nar_po_nom is
	''' "D". Unknown articles are listed in one message at the end. Rows with a quantity of 0 or
	''' less, or a failed NajdiCeniITar, are dropped without a message. Repeated codes are merged by
	''' adding quantities, and the function always returns True with the items in StavkiNar.
	''' </summary>
	Public Shared Function FormNarStavki(ByVal SifOeNar As String, _
																			 ByVal wTabelata As DataTable, _
																			 ByVal wDanDokCena As String, _
																			 ByVal wDanMagCena As String, _
																			 ByVal wDaliMatDok As Boolean, _
																			 ByRef StavkiNar() As StaNaracki, _
																			 ByRef StavkiDok() As Stavr) As Boolean
		Dim wBrStav As Decimal
		Dim wKolic, wCena, wRabatProc As Decimal
		Dim wSifs As String
		Dim NabavnaCena As Decimal
		Dim wTip, ImeMerka As String

		Dim wcPo, wStavki, I, wBrK, R As Integer

		' Called before the loop because each kept row reads the RabatProc column.
		UnvDataTable.DodajKolona_Dec(wTabelata, "RabatProc")
		wcPo = wTabelata.Rows.Count - 1
		' StavkiNar starts with indices 0 to 1000 and grows by 500 each time wBrK passes the
		' bound.
		wStavki = 1000
		wBrK = -1
		ReDim StavkiNar(wStavki)
		Dim TExt, wCto As String
		Dim ImeMaterija As String = Nothing
		Dim DaliTekstMatZapis, DaliNajdovArtikl As Boolean
		Dim wImpNarPoNom, wBarKod As String
		' Here wCto collects unknown article codes and barcodes, one per line, for the closing
		' message.
		wCto = ""
		wImpNarPoNom = TekParam.ZemiStr("imp_nar_po_nom").Trim
		wBarKod = ""
		For I = 0 To wcPo
			DaliNajdovArtikl = False
			If wImpNarPoNom = "D" Then
				wBarKod = Konv.ObjVoStr(wTabelata.Rows(I).Item("BarKod")).Trim
				wSifs = BarKod.NajdiSifraOdBar(wBarKod, "", "")
			Else
				wSifs = Konv.ObjVoStr(wTabelata.Rows(I).Item("Sifra_Art")).Trim
			End If
			If wSifs <> "" Then
				DaliNajdovArtikl = UnvMater.ImaLiArtikl(wSifs)
				If DaliNajdovArtikl = False Then
					If wCto <> "" Then
						wCto &= vbCrLf
					End If
					wCto &= wSifs
				End If
			Else
				' When wSifs is blank, the barcode is listed if there is one. When imp_nar_po_nom
				' is not "D", wBarKod stays blank, so such rows are skipped without being listed.
				If wBarKod <> "" Then
					If wCto <> "" Then
						wCto &= vbCrLf
					End If
					wCto &= wBarKod
				End If
			End If

			If DaliNajdovArtikl = True Then
				wKolic = Konv.ObjVoDec(wTabelata.Rows(I).Item("Kolic"))
				wCena = Konv.ObjVoDec(wTabelata.Rows(I).Item("Cena"))
				' A quantity of zero or less drops the row without a message, even though the
				' price and discount are still read.
				If wKolic <= 0 Then DaliNajdovArtikl = False
				wRabatProc = Konv.ObjVoDec(wTabelata.Rows(I).Item("RabatProc"))
			End If

			If DaliNajdovArtikl = True Then
				TExt = ""
				ImeMaterija = ""
				ImeMerka = ""
				wTip = ""
				NabavnaCena = 0
				' The item's prices come from the Cena column, not from this lookup. This lookup
				' supplies tariff, rate, name and unit, and its result decides whether the row is
				' kept.
				DaliNajdovArtikl = UnvMater.NajdiCeniITar(SifOeNar, wSifs, NabavnaCena, TExt, wBrStav, ImeMaterija, ImeMerka, wTip)
				TExt = TekProm.SrediSifra(TExt, 3)
			End If

			DaliTekstMatZapis = True
			If DaliNajdovArtikl = True Then
				' Adds the quantity to an earlier item with the same code instead of creating a
				' second one: rows A 3, B 2, A 5 give items A 8 and B 2. The earlier item keeps
				' its first price and discount.
				For K As Integer = 0 To wBrK
					If StavkiNar(K).STSifra_Art = wSifs Then
						StavkiNar(K).STKolic = StavkiNar(K).STKolic + wKolic
						DaliTekstMatZapis = False
					End If
				Next
				If DaliTekstMatZapis = True Then
					wBrK = wBrK + 1
					If wBrK > wStavki Then
						wStavki = wStavki + 500
						ReDim Preserve StavkiNar(wStavki)
					End If
					R = wBrK
					StavkiNar(R).STSifra_Art = wSifs
					StavkiNar(R).STImeArt = ImeMaterija
					StavkiNar(R).STSEdmera = ImeMerka
					' Item numbers (STRBr) start at 1 here.
					StavkiNar(R).STRBr = wBrK + 1
					StavkiNar(R).STKolic = wKolic
					StavkiNar(R).STPTar = TExt
					StavkiNar(R).STPOsn = wBrStav
					StavkiNar(R).STPOsnPren = StavkiNar(R).STPOsn
					StavkiNar(R).STDokCena = wCena
					StavkiNar(R).STMagCena = wCena
					StavkiNar(R).STUces = wRabatProc
					StavkiNar(R).STDanDokCena = wDanDokCena
					StavkiNar(R).STDanMagCena = wDanMagCena
					StavkiNar(R).STCenaIznos = "N"
					StavkiNar(R).STImeMat = ""
					StavkiNar(R).STEdMera = ""
					StavkiNar(R).STKontrSer = ""
					StavkiNar(R).STSifBoja = ""
					StavkiNar(R).STImeBoja = ""
					StavkiNar(R).STSifVelic = ""
					StavkiNar(R).StImeVelic = ""
					StavkiNar(R).STCrr = ""
					StavkiNar(R).STSifra_KatStatus = ""
					StavkiNar(R).STOzn_Dekl = ""
					StavkiNar(R).STLokacija = ""
					StavkiNar(R).STKutijaBr = ""
				End If
			End If
		Next
		' Trims the array to the items kept. With none, wBrK is -1 and StavkiNar becomes an empty
		' array.
		ReDim Preserve StavkiNar(wBrK)
		If wCto <> "" Then
			MessageBox.Show("Nepoznati artikli:" & vbCrLf & wCto)
		End If

		Return True
	End Function
	''' <summary>
	''' Fills and returns a DataTable from sp_art_bez_barkod_nar for one order. On error the message
	''' is shown and the table is still returned, holding whatever rows Fill loaded before the
	''' error.
	''' </summary>
	Public Shared Function ArtBezBarKod(ByVal wSifOe As String, ByVal wSifNar As String, ByVal wBrNar As String) As DataTable
		Dim adapter1 As System.Data.SqlClient.SqlDataAdapter
		Dim cmd1 As System.Data.SqlClient.SqlCommand
		Dim tabela1 As New DataTable

		cmd1 = New SqlClient.SqlCommand
		adapter1 = New System.Data.SqlClient.SqlDataAdapter
		Try
			With cmd1
				.Connection = cn
				.CommandType = CommandType.StoredProcedure
				.CommandText = "sp_art_bez_barkod_nar"
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", wSifOe))
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", wSifNar))
				.Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar", wBrNar))
			End With
			adapter1.SelectCommand = cmd1
			adapter1.Fill(tabela1)

		Catch ex As Exception
			MsgBox(ex.Message)
		End Try
		Return tabela1
	End Function

	''' <summary>
	''' Same pattern as ArtBezBarKod for sp_stavki_nar_vo_tek, with wOznOpc as an extra parameter.
	''' </summary>
	Public Shared Function StavkiNarVoTek(ByVal wSifOe As String, ByVal wSifNar As String, ByVal wBrNar As String, ByVal wOznOpc As String) As DataTable
		Dim adapter1 As System.Data.SqlClient.SqlDataAdapter
		Dim cmd1 As System.Data.SqlClient.SqlCommand
		Dim tabela1 As New DataTable

		cmd1 = New SqlClient.SqlCommand
		adapter1 = New System.Data.SqlClient.SqlDataAdapter
		Try
			With cmd1
				.Connection = cn
				.CommandType = CommandType.StoredProcedure
				.CommandText = "sp_stavki_nar_vo_tek"
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", wSifOe))
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", wSifNar))
				.Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar", wBrNar))
				.Parameters.Add(New SqlClient.SqlParameter("@OznOpc", wOznOpc))

			End With
			adapter1.SelectCommand = cmd1
			adapter1.Fill(tabela1)

		Catch ex As Exception
			MsgBox(ex.Message)
		End Try
		Return tabela1
	End Function

	''' <summary>
	''' Merges the items of the order wOeOrig/wDokOrig/wBrDokOrig into another order chosen in a
	''' dialog, then saves the chosen order. Items with the same article code have their quantities
	''' added; others are appended. The order passed in is only read here, not changed or deleted.
	''' </summary>
	Public Shared Sub SpoiVoNar(ByVal wOeOrig As String, ByVal wDokOrig As String, ByVal wBrDokOrig As String)

		Dim bSifOE, bSif, wBroj As String
		Dim PordGr1, PordGr2, PordGr3 As Greski
		Dim m, n, x, y As Integer
		Dim NarPrvata, NarVtorata As BazaNaracki

		bSifOE = wOeOrig : bSif = wDokOrig : wBroj = ""
		' The dialog opens with the passed unit and type filled in and the number blank.
		' Cancelling, or leaving the unit blank, ends without a message, and a blank type or
		' number also ends silently.
		If Not Izbor.Opcii("x-spoi-vo-nar", _
												"OrgEd", bSifOE, "OrgEd", 3, _
											"tipdok", bSif, "TipNarac", 3, _
											"broj-dok", wBroj, 8) Then
			Exit Sub
		End If
		If bSifOE.Trim <> "" Then
			If bSif.Trim = "" Then
				Exit Sub
			End If
			If wBroj.Trim = "" Then
				Exit Sub
			End If
			' Choosing the same unit, type and number as the source would merge an order into
			' itself, so it is refused.
			If bSifOE.Trim = wOeOrig.Trim AndAlso bSif.Trim = wDokOrig.Trim AndAlso wBroj.Trim = wBrDokOrig.Trim Then
				MsgBox("NE moze da se prevzema vo istiot dokument")
				Exit Sub
			End If

			NarPrvata = New BazaNaracki
			' NarPrvata is the target chosen in the dialog; NarVtorata is the order passed in,
			' whose items are added to it.
			If NarPrvata.Podigni(bSifOE, bSif, wBroj, PodigniOpcii.Postoecki, PordGr1) = False Then
				Msg.Por("nar-nepostoi", "1")
				Exit Sub
			End If
			NarVtorata = New BazaNaracki
			If NarVtorata.Podigni(wOeOrig, wDokOrig, wBrDokOrig, PodigniOpcii.Postoecki, PordGr2) = False Then
				Msg.Por("nar-nepostoi", "2")
				Exit Sub
			End If
			If NarPrvata.Stavki Is Nothing OrElse NarPrvata.Stavki.Length <= 0 Then
				MsgBox("Narackata 1 e prazna")
				Exit Sub
			End If
			If NarVtorata.Stavki Is Nothing OrElse NarVtorata.Stavki.Length <= 0 Then
				MsgBox("Narackata 2 e prazna")
				Exit Sub
			End If
			Dim stdNar1 As StaNaracki()
			stdNar1 = NarPrvata.Stavki
			n = stdNar1.Length
			Dim stdNar2() As StaNaracki
			stdNar2 = NarVtorata.Stavki
			m = stdNar2.Length

			Dim wSifraArtikl As String
			Dim najden As Boolean
			' For each source item, only the first target item with the same code is increased:
			' target A 2, B 1 with source A 3, C 4 gives A 5, B 1, C 4. Appended items keep their
			' own prices and flags.
			For x = 0 To m - 1
				wSifraArtikl = stdNar2(x).STSifra_Art
				najden = False
				For y = 0 To n - 1
					If stdNar1(y).STSifra_Art = wSifraArtikl Then
						stdNar1(y).STKolic = stdNar1(y).STKolic + stdNar2(x).STKolic
						najden = True
						Exit For
					End If
				Next
				If najden = False Then
					n = n + 1
					' Grows by one each time, so n stays equal to the length of stdNar1, and later
					' source items can also match items appended earlier.
					ReDim Preserve stdNar1(n - 1)
					stdNar1(n - 1) = stdNar2(x)
				End If
			Next

			With NarPrvata
				.Stavki = stdNar1
				' Totals are recomputed with the target's own price flags before saving.
				.NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, "")

				If .Zacuvaj(PordGr3) Then
					MsgBox("Uspesno spoeno")
				Else
					MsgBox("Ne e spoeno")
				End If
			End With

		End If

	End Sub
	''' <summary>
	''' One row of the sub-order listing as DajPodNaracki fills it: the original order's NarID, this
	''' sub-order's NarID and DokrID, its Realiziran text, its kind mapped from a letter, and
	''' DaliMat.
	''' </summary>
	Public Structure NarPodNar
		Public NarID_Orig As Integer
		Public NarID_PodNar As Integer
		Public Realiziran As String
		Public TipPodnar As TipPodNaracka
		Public DokrID_PodNar As Integer
		Public DaliMat As String ''( 0 = Neodredeno 1 = Materijal 2 = Finansiski )
	End Structure
End Class
