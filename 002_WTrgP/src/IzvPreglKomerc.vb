' Feeds a family of commercial sales, stock and order reports. Most public setters run after the
' Crystal report oRpt is loaded and act only when sOutput is "E", "P" or "XLS". They push their
' arguments into named report parameters, or rewrite formula text, sort fields and selection
' formulas. Parameter values pass through the shared pvCollection, which is emptied only where a
' Clear call appears: string values are usually added one after another, and the collection is
' cleared before numeric or date values. Two grid overrides work on the result table gTabelata: a
' picked cell opens a drill-down chosen by the procedure name in sImeStProc and the column, and F7
' shows stock for the row's article. On confirmation for the top-list and min/max-stock
' procedures, VnesiNaracki turns the quantities typed into the nar1 and nar2 columns into up to
' three saved order documents and offers to print them, after which PecListaVrakj may run a
' follow-up list.
Option Explicit On 
Public Class IzvPreglKomerc
	''' <summary>
	''' Filter values the caller sets before the grid is used. gSifraOe and gGrupaOe are passed to
	''' the article-card drill-downs in SprovediOdNestoStoIzbra, and an empty gSifraOe makes the
	''' top-list card calls pass DaNe.Ne as their last argument.
	''' </summary>
	Public gSifraOe As String
	Public gGrupaOe As String
	''' <summary>
	''' gSifraOe1 is the unit used for the price lookup in VnesiNaracki and the unit of the first
	''' and third orders; gSifraOe2 receives the second order except under ELLEBEX, where every
	''' order goes to gSifraOe1.
	''' </summary>
	Public gSifraOe1 As String
	Public gSifraOe2 As String
	''' <summary>
	''' Customer code written on each generated order. VnesiNaracki may overwrite it, and under
	''' GARMERO it must not be Nothing, because .Trim() is called on it there.
	''' </summary>
	Public gSifraKup As String
	''' <summary>
	''' Period in text form used by the card drill-downs for most columns; the vkzal drill-down
	''' converts both ends with Konv.TxtVoDate, so they must be text that conversion accepts.
	''' </summary>
	Public gDatDokOd As String
	Public gDatDokDo As String
	''' <summary>
	''' Passed only to the sp_art_toplista card drill-down.
	''' </summary>
	Public gKomint As String
	''' <summary>
	''' A second period: used by the nom column's card and pre-filled into the date dialog of
	''' PecListaVrakj.
	''' </summary>
	Public lDatDokOd As String
	Public lDatDokDo As String
	''' <summary>
	''' Supplier code handed to IzvKomerc.ABC by PecListaVrakj.
	''' </summary>
	Public lSifraDob As String
	''' <summary>
	''' Read once when the instance is built, so later changes to Zemi.PrikVredn do not affect an
	''' open form; "N" makes PrikaziVrednost blank the Vrednost formula.
	''' </summary>
	Private PrikVredn As String = Zemi.PrikVredn
	''' <summary>
	''' "D" makes confirmation run PecListaVrakj after the orders are entered; any other value,
	''' including empty, skips it.
	''' </summary>
	Private PecListaVrak As String = TekParam.ZemiStr("KomercTop_ListaVrak")

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
	End Sub

	''' <summary>
	''' Forwards the report file name, procedure name, title, comment and author unchanged to the
	''' base constructor.
	''' </summary>
	Public Sub New(ByVal ImeReport As String, ByVal ImeNaStoredProc As String, ByVal ReportNaslov As String, ByVal Komentar As String, ByVal Avtor As String)
		MyBase.New(ImeReport, ImeNaStoredProc, ReportNaslov, Komentar, Avtor)
	End Sub
	''' <summary>
	''' Only F7 does anything here: it opens the stock view for the article in the current row.
	''' TekRedNulaBaziran is a zero-based row index into gTabelata, and the column name is not
	''' consulted.
	''' </summary>
	Protected Overloads Overrides Sub CistoSprovediFunk(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPole As String, ByVal MojKey As System.Windows.Forms.Keys)
		If MojKey = System.Windows.Forms.Keys.F7 Then
			PrikSiteOeZaliha(TekRedNulaBaziran)
		End If
	End Sub
	''' <summary>
	''' Shows stock for one article in a modal PrikZalSiteOe dialog and disposes it once it closes.
	''' A row whose Sifra_Art is empty beeps and opens nothing; a DBNull cell also gives "" from
	''' ToString, so it takes the same path.
	''' </summary>
	Private Sub PrikSiteOeZaliha(ByVal TekRedNulaBaziran As Integer)
		Dim ProzSt As PrikZalSiteOe
		Dim MojaSifra_Art As String
		Dim MojIme_Art As String
		MojaSifra_Art = gTabelata.Rows(TekRedNulaBaziran)("Sifra_Art").ToString()
		If MojaSifra_Art = "" Then
			Beep()
			Exit Sub
		End If
		MojIme_Art = gTabelata.Rows(TekRedNulaBaziran)("ImeArt").ToString()
		ProzSt = New PrikZalSiteOe(MojaSifra_Art, MojIme_Art)
		ProzSt.ShowDialog()
		ProzSt.Dispose()
	End Sub

	''' <summary>
	''' sImeStProc is compared lower-cased and trimmed, so " SP_TopLista_Komerc" matches. For the
	''' two order-capable procedures, orders are created first, and the follow-up list runs
	''' afterwards whether or not any order was saved; any other procedure only shows a message.
	''' </summary>
	Protected Overloads Overrides Sub CistoSprovediPotvrda()
		Select Case sImeStProc.ToLower().Trim()
			Case "sp_toplista_komerc", "sp_naracsporedminmaxoptzaliha"
				VnesiNaracki()
				If PecListaVrak = "D" Then
					PecListaVrakj()
				End If
			Case Else
				MsgBox("Nema sto da se raboti pri potvrda")
		End Select
	End Sub
	''' <summary>
	''' Both the procedure name and the picked column name are lower-cased and trimmed before
	''' matching. UspesnoTek starts True and is cleared only where no report can be opened, which
	''' ends in the single "Nema nareden izvestaj" message after the Select.
	''' </summary>
	Protected Overloads Overrides Sub SprovediOdNestoStoIzbra(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String)
		Dim ImeSprocena As String
		Dim ImeNaPole As String
		ImeSprocena = sImeStProc.ToLower().Trim()
		ImeNaPole = ImeNaPoleto.ToLower().Trim()
		Dim UspesnoTek As Boolean = True
		Select Case ImeSprocena
			' Opens the full article card for the row's article, filtered by gSifraOe and gGrupaOe
			' with RastiOpagja.Opagjacki; the sp_art_toplista_nabavki_soprod case below makes the
			' identical call.
			Case "sp_art_toplista_nabavki"
				Dim SifArtNab As String
				SifArtNab = gTabelata.Rows(TekRedNulaBaziran)("Sifra_Art").ToString()
				IzvMater.KarticaArtikal("G", SifArtNab, gSifraOe, DaNe.Da, DaNe.Ne, "", "", "", "", DaNe.Ne, RastiOpagja.Opagjacki, gGrupaOe, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Da)
			Case "sp_toplista_komerc"
				Dim SifArtKomerc As String
				SifArtKomerc = gTabelata.Rows(TekRedNulaBaziran)("Sifra_Art").ToString()
				' The column chooses the drill-down. sifra_art, prodazba_za1, prodazba_za3,
				' malcena, dogcena and nom open KarticaArt; vkzal opens
				' IzvPopis.ProdIZalPoOEZaArt; any other column, such as a quantity column, opens
				' KarticaArtikalSamoVlez with "V".
				If ImeNaPole = "sifra_art" Or ImeNaPole = "prodazba_za1" Or ImeNaPole = "prodazba_za3" Or ImeNaPole = "malcena" Or ImeNaPole = "dogcena" Or ImeNaPole = "nom" Then
					Dim VoIznos As DaNe
					VoIznos = DaNe.Da
					' VoIznos is DaNe.Da only when a unit filter is set; for example, gSifraOe ""
					' sends DaNe.Ne as the last KarticaArt argument.
					If gSifraOe = "" Then
						VoIznos = DaNe.Ne
					End If
					' The nom column uses the second period lDatDokOd..lDatDokDo; every other
					' column in this group uses gDatDokOd..gDatDokDo.
					If ImeNaPole = "nom" Then
						IzvMater.KarticaArt("G", gSifraOe, SifArtKomerc, "", lDatDokOd, lDatDokDo, RastiOpagja.Opagjacki, gGrupaOe, DaNe.Ne, "", VoIznos)
					Else
						IzvMater.KarticaArt("G", gSifraOe, SifArtKomerc, "", gDatDokOd, gDatDokDo, RastiOpagja.Opagjacki, gGrupaOe, DaNe.Ne, "", VoIznos)
					End If
				ElseIf ImeNaPole = "vkzal" Then
					' The period strings are converted to dates only for this column, so gDatDokOd
					' and gDatDokDo matter in date form only here.
					IzvPopis.ProdIZalPoOEZaArt("G", SifArtKomerc, Konv.TxtVoDate(gDatDokOd), Konv.TxtVoDate(gDatDokDo))
				Else
					IzvMater.KarticaArtikalSamoVlez("G", gSifraOe, SifArtKomerc, "", "", "", RastiOpagja.Opagjacki, gGrupaOe, "V")
				End If
			Case "sp_art_toplista_nabavki_soprod"
				Dim SifArtNab As String
				SifArtNab = gTabelata.Rows(TekRedNulaBaziran)("Sifra_Art").ToString()
				IzvMater.KarticaArtikal("G", SifArtNab, gSifraOe, DaNe.Da, DaNe.Ne, "", "", "", "", DaNe.Ne, RastiOpagja.Opagjacki, gGrupaOe, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Da)
			Case "sp_art_toplista"
				Dim SifArt As String
				SifArt = gTabelata.Rows(TekRedNulaBaziran)("Sifra_Art").ToString()
				' This variant is the only one that passes gKomint, and its last argument is
				' always DaNe.Ne, whatever gSifraOe holds.
				IzvMater.KarticaArt("G", gSifraOe, SifArt, gKomint, gDatDokOd, gDatDokDo, RastiOpagja.Opagjacki, gGrupaOe, DaNe.Ne, "", DaNe.Ne)
			' The order-review procedures read their three keys through Konv.ObjVoStr rather than
			' ToString. An empty Sifra_Oe marks a row that cannot be opened and leads to the
			' shared message.
			Case "sp_preglnarac", "sp_preglnaracpotvrdeni"
				Dim Broj_Nar, Sifra_Nar, Sifra_Oe As String
				Sifra_Oe = Konv.ObjVoStr(gTabelata.Rows(TekRedNulaBaziran)("Sifra_Oe"))
				Sifra_Nar = Konv.ObjVoStr(gTabelata.Rows(TekRedNulaBaziran)("Sifra_Nar"))
				Broj_Nar = Konv.ObjVoStr(gTabelata.Rows(TekRedNulaBaziran)("Broj_Nar"))
				If Sifra_Oe = "" Then
					UspesnoTek = False
				Else
					' Msg.Norrelor offers a choice between "izmena" and "pregled". A True result
					' runs the menu action "a-potv_narac" for Broj_Nar; otherwise the order is
					' opened through Naracka in mode "E" using unit, code and number.
					If Msg.Norrelor("izberi-opcija", "", DaNe.Da, False, "izmena", "pregled") Then
						MeniAktSite.MeniAkt("a-potv_narac", Broj_Nar)
					Else
						IzvMater.Naracka("E", Sifra_Oe, Sifra_Nar, Broj_Nar, False, "", DaNe.Da, DaNe.Ne, DaNe.Ne, TipObrazec.Nisto)
					End If
				End If
			' This procedure has no drill-down. The empty case keeps UspesnoTek True, so a pick
			' does nothing and shows no message.
			Case "sp_naracsporedminmaxoptzaliha"
			Case Else
				UspesnoTek = False
		End Select
		If UspesnoTek = False Then
			MsgBox("Nema nareden izvestaj")
		End If
	End Sub
	''' <summary>
	''' Report-parameter setter, the pattern most public methods below follow: each argument is
	''' wrapped in its own ParameterDiscreteValue and applied to a parameter field by name. The
	''' loaded report must therefore define KojaCena, Pakuvanje, Podvlekuvanje, Dijagram,
	''' StandardKol, NovaStrana, Podr and Stavki.
	''' </summary>
	Public Sub TopListaProdKup(ByVal Cena As String, ByVal Pakuv As String, ByVal Podvleci As String, ByVal DaliDijagram As String, ByVal StandKol As String, ByVal NovaStrana As String, ByVal Podr As String, ByVal sStavki As String)
		' Parameters are set only for sOutput "E", "P" or "XLS"; any other output value turns the
		' call into a no-op.
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue2 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue3 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue4 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue5 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue6 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue7 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue8 As New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue.Value = Cena
			' Each Add appends to the shared pvCollection without clearing it. After the third
			' step it holds three values, and ApplyCurrentValues is given the whole collection
			' every time.
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("KojaCena").ApplyCurrentValues(pvCollection)
			prmValue2.Value = Pakuv
			pvCollection.Add(prmValue2)
			oRpt.DataDefinition.ParameterFields("Pakuvanje").ApplyCurrentValues(pvCollection)
			prmValue3.Value = Podvleci
			pvCollection.Add(prmValue3)
			oRpt.DataDefinition.ParameterFields("Podvlekuvanje").ApplyCurrentValues(pvCollection)
			prmValue4.Value = DaliDijagram
			pvCollection.Add(prmValue4)
			oRpt.DataDefinition.ParameterFields("Dijagram").ApplyCurrentValues(pvCollection)
			prmValue5.Value = StandKol
			pvCollection.Add(prmValue5)
			oRpt.DataDefinition.ParameterFields("StandardKol").ApplyCurrentValues(pvCollection)
			prmValue6.Value = NovaStrana
			pvCollection.Add(prmValue6)
			oRpt.DataDefinition.ParameterFields("NovaStrana").ApplyCurrentValues(pvCollection)
			prmValue7.Value = Podr
			pvCollection.Add(prmValue7)
			oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)
			prmValue8.Value = sStavki
			pvCollection.Add(prmValue8)
			oRpt.DataDefinition.ParameterFields("Stavki").ApplyCurrentValues(pvCollection)

			' Runs after all parameters so that, when PrikVredn is "N", the Vrednost formula text
			' is replaced last.
			PrikaziVrednost()
		End If
	End Sub
	''' <summary>
	''' Sets the brand top-list parameters. When ProcZast is DaNe.Da, it then fills Vrednost and
	''' Kolicina from totals computed over the loaded data set dsTek.
	''' </summary>
	Public Sub BrandTopPoMes(ByVal Cena As String, ByVal Pakuv As String, ByVal Podvleci As String, ByVal DaliDijagram As String, ByVal StandKol As String, ByVal SoProsek As String, ByVal ImeProc As String, ByVal KojaCena As String, ByVal ProcZast As DaNe)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue2 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue3 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue4 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue5 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue7 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue8 As New CrystalDecisions.Shared.ParameterDiscreteValue
			' The XLS parameter is "D" only for spreadsheet output and "N" for "E" and "P".
			Dim DaliXLS As String = "N"
			If sOutput = "XLS" Then DaliXLS = "D"

			prmValue.Value = Cena
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("KojaCena").ApplyCurrentValues(pvCollection)

			prmValue2.Value = Pakuv
			pvCollection.Add(prmValue2)
			oRpt.DataDefinition.ParameterFields("Pakuvanje").ApplyCurrentValues(pvCollection)

			prmValue3.Value = Podvleci
			pvCollection.Add(prmValue3)
			oRpt.DataDefinition.ParameterFields("Podvlekuvanje").ApplyCurrentValues(pvCollection)

			prmValue4.Value = DaliDijagram
			pvCollection.Add(prmValue4)
			oRpt.DataDefinition.ParameterFields("Dijagram").ApplyCurrentValues(pvCollection)

			prmValue5.Value = StandKol
			pvCollection.Add(prmValue5)
			oRpt.DataDefinition.ParameterFields("StandardKol").ApplyCurrentValues(pvCollection)

			prmValue7.Value = SoProsek
			pvCollection.Add(prmValue7)
			oRpt.DataDefinition.ParameterFields("SoProsek").ApplyCurrentValues(pvCollection)

			prmValue8.Value = DaliXLS
			pvCollection.Add(prmValue8)
			oRpt.DataDefinition.ParameterFields("XLS").ApplyCurrentValues(pvCollection)

			Dim Kolona As String
			Dim Vrednost As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim Kols As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim ProcZast2 As New CrystalDecisions.Shared.ParameterDiscreteValue
			' Maps the price choice to the column that VratiSuma totals: "1" gives Vr_Krajna, "2"
			' Vr_SoRabat, "3" Vr_Osnov, and any other value, including empty, Vr_NPS.
			If KojaCena = "1" Then 'Krajna
				Kolona = "Vr_Krajna"
			ElseIf KojaCena = "2" Then 'SoRabat
				Kolona = "Vr_SoRabat"
			ElseIf KojaCena = "3" Then 'Osnovna
				Kolona = "Vr_Osnov"
			Else 'NPS
				Kolona = "Vr_NPS"
			End If
			Dim Oznaka As String = "UL"
			' Clears the accumulated string values before the numeric parameters, and again before
			' each of them, so Vrednost, Kolicina and ProcZast are each applied with exactly one
			' value.
			pvCollection.Clear()

			' UnvDataTable.VratiSuma is called with ImeProc, the chosen column, the marker "UL"
			' and dsTek. Element 0 of its result becomes Vrednost and element 1 becomes Kolicina,
			' so it must return at least two elements. Without ProcZast, both are 0 and the flag
			' is "N".
			If ProcZast = DaNe.Da Then
				Dim ArVrKol() As Decimal
				ArVrKol = UnvDataTable.VratiSuma(ImeProc, Kolona, Oznaka, dsTek)
				Vrednost.Value = ArVrKol(0)
				Kols.Value = ArVrKol(1)
				ProcZast2.Value = "D"
			Else
				Vrednost.Value = 0
				Kols.Value = 0
				ProcZast2.Value = "N"
			End If
			pvCollection.Add(Vrednost)
			oRpt.DataDefinition.ParameterFields("Vrednost").ApplyCurrentValues(pvCollection)

			pvCollection.Clear()
			pvCollection.Add(Kols)
			oRpt.DataDefinition.ParameterFields("Kolicina").ApplyCurrentValues(pvCollection)

			pvCollection.Clear()
			pvCollection.Add(ProcZast2)
			oRpt.DataDefinition.ParameterFields("ProcZast").ApplyCurrentValues(pvCollection)

			PrikaziVrednost()
		End If
	End Sub
	''' <summary>
	''' Same six-parameter pattern as TopListaProdKup, but it ends without calling PrikaziVrednost,
	''' so the Vrednost formula keeps its stored text.
	''' </summary>
	Public Sub TopListaProd(ByVal Cena As String, ByVal Pakuv As String, ByVal Podvleci As String, ByVal DaliDijagram As String, ByVal StandKol As String, ByVal sPrikTezina As String)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue2 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue3 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue4 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue5 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue6 As New CrystalDecisions.Shared.ParameterDiscreteValue

			prmValue.Value = Cena
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("KojaCena").ApplyCurrentValues(pvCollection)

			prmValue2.Value = Pakuv
			pvCollection.Add(prmValue2)
			oRpt.DataDefinition.ParameterFields("Pakuvanje").ApplyCurrentValues(pvCollection)

			prmValue3.Value = Podvleci
			pvCollection.Add(prmValue3)
			oRpt.DataDefinition.ParameterFields("Podvlekuvanje").ApplyCurrentValues(pvCollection)

			prmValue4.Value = DaliDijagram
			pvCollection.Add(prmValue4)
			oRpt.DataDefinition.ParameterFields("Dijagram").ApplyCurrentValues(pvCollection)

			prmValue5.Value = StandKol
			pvCollection.Add(prmValue5)
			oRpt.DataDefinition.ParameterFields("StandardKol").ApplyCurrentValues(pvCollection)

			prmValue6.Value = sPrikTezina
			pvCollection.Add(prmValue6)
			oRpt.DataDefinition.ParameterFields("PrikTezina").ApplyCurrentValues(pvCollection)

		End If
	End Sub
	''' <summary>
	''' The six string parameters accumulate in pvCollection. The collection is then cleared before
	''' the decimal Koef, so Koef is applied on its own.
	''' </summary>
	Public Sub TopOptZal(ByVal Cena As String, ByVal Pakuv As String, ByVal Podvleci As String, ByVal DaliDijagram As String, ByVal StandKol As String, ByVal sPrikTezina As String, ByVal iKoef As Decimal)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue2 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue3 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue4 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue5 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue6 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue7 As New CrystalDecisions.Shared.ParameterDiscreteValue

			prmValue.Value = Cena
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("KojaCena").ApplyCurrentValues(pvCollection)

			prmValue2.Value = Pakuv
			pvCollection.Add(prmValue2)
			oRpt.DataDefinition.ParameterFields("Pakuvanje").ApplyCurrentValues(pvCollection)

			prmValue3.Value = Podvleci
			pvCollection.Add(prmValue3)
			oRpt.DataDefinition.ParameterFields("Podvlekuvanje").ApplyCurrentValues(pvCollection)

			prmValue4.Value = DaliDijagram
			pvCollection.Add(prmValue4)
			oRpt.DataDefinition.ParameterFields("Dijagram").ApplyCurrentValues(pvCollection)

			prmValue5.Value = StandKol
			pvCollection.Add(prmValue5)
			oRpt.DataDefinition.ParameterFields("StandardKol").ApplyCurrentValues(pvCollection)

			prmValue6.Value = sPrikTezina
			pvCollection.Add(prmValue6)
			oRpt.DataDefinition.ParameterFields("PrikTezina").ApplyCurrentValues(pvCollection)


			pvCollection.Clear()
			prmValue7.Value = iKoef
			pvCollection.Add(prmValue7)
			oRpt.DataDefinition.ParameterFields("Koef").ApplyCurrentValues(pvCollection)

		End If
	End Sub
	''' <summary>
	''' Sets the value top-list parameters. Which of the last three are applied depends on Top10Kup.
	''' </summary>
	Public Sub TopListaVredn(ByVal Cena As String, ByVal Pakuv As String, ByVal Podvleci As String, ByVal DaliDijagram As String, ByVal StandKol As String, ByVal sPrikTezina As String, ByVal sPrikRCena As String, ByVal Top10Kup As DaNe, ByVal PrikPoGrArt As String, ByVal sPrikVrednost As String, ByVal sPrikKolic As String)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue2 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue3 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue4 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue5 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue6 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue7 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue8 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue9 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue10 As New CrystalDecisions.Shared.ParameterDiscreteValue


			prmValue.Value = Cena
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("KojaCena").ApplyCurrentValues(pvCollection)

			prmValue2.Value = Pakuv
			pvCollection.Add(prmValue2)
			oRpt.DataDefinition.ParameterFields("Pakuvanje").ApplyCurrentValues(pvCollection)

			prmValue3.Value = Podvleci
			pvCollection.Add(prmValue3)
			oRpt.DataDefinition.ParameterFields("Podvlekuvanje").ApplyCurrentValues(pvCollection)

			prmValue4.Value = DaliDijagram
			pvCollection.Add(prmValue4)
			oRpt.DataDefinition.ParameterFields("Dijagram").ApplyCurrentValues(pvCollection)

			prmValue5.Value = StandKol
			pvCollection.Add(prmValue5)
			oRpt.DataDefinition.ParameterFields("StandardKol").ApplyCurrentValues(pvCollection)

			prmValue6.Value = sPrikTezina
			pvCollection.Add(prmValue6)
			oRpt.DataDefinition.ParameterFields("PrikTezina").ApplyCurrentValues(pvCollection)

			prmValue7.Value = sPrikRCena
			pvCollection.Add(prmValue7)
			oRpt.DataDefinition.ParameterFields("PrikRCena").ApplyCurrentValues(pvCollection)

			' DaNe.Da applies PrikPoGrArt and PrikVrednost, and anything else applies only
			' PrikKolic. The loaded report must define the fields for the branch taken; the
			' arguments of the other branch are ignored.
			If Top10Kup = DaNe.Da Then
				prmValue8.Value = PrikPoGrArt
				pvCollection.Add(prmValue8)
				oRpt.DataDefinition.ParameterFields("PrikPoGrArt").ApplyCurrentValues(pvCollection)

				prmValue9.Value = sPrikVrednost
				pvCollection.Add(prmValue9)
				oRpt.DataDefinition.ParameterFields("PrikVrednost").ApplyCurrentValues(pvCollection)

			Else
				prmValue10.Value = sPrikKolic
				pvCollection.Add(prmValue10)
				oRpt.DataDefinition.ParameterFields("PrikKolic").ApplyCurrentValues(pvCollection)
			End If
		End If
	End Sub
	''' <summary>
	''' Applies only the address flag PrikAdr.
	''' </summary>
	Public Sub KupTopAdr(ByVal PrikAdr As String)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue As New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue.Value = PrikAdr
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("PrikAdr").ApplyCurrentValues(pvCollection)
		End If
	End Sub
	''' <summary>
	''' Applies six string parameters in sequence, then the integer KolkuPrik.
	''' </summary>
	Public Sub VkrPoKomint(ByVal Podr As String, ByVal KojaCena As String, ByVal ImeNeraspr As String, ByVal sSkraten As String, ByVal SvrtiGi As String, ByVal KolkuPrik As Integer, ByVal KoiPrik As String)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue2 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue3 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue4 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue5 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue6 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue7 As New CrystalDecisions.Shared.ParameterDiscreteValue

			prmValue.Value = KojaCena
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("KojaCena").ApplyCurrentValues(pvCollection)

			prmValue2.Value = Podr
			pvCollection.Add(prmValue2)
			oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)

			prmValue3.Value = ImeNeraspr
			pvCollection.Add(prmValue3)
			oRpt.DataDefinition.ParameterFields("ImeNeraspr").ApplyCurrentValues(pvCollection)

			prmValue4.Value = sSkraten
			pvCollection.Add(prmValue4)
			oRpt.DataDefinition.ParameterFields("Skraten").ApplyCurrentValues(pvCollection)

			prmValue5.Value = SvrtiGi
			pvCollection.Add(prmValue5)
			oRpt.DataDefinition.ParameterFields("SvrtiGi").ApplyCurrentValues(pvCollection)

			prmValue6.Value = KoiPrik
			pvCollection.Add(prmValue6)
			oRpt.DataDefinition.ParameterFields("KoiPrik").ApplyCurrentValues(pvCollection)

			' Cleared before the integer KolkuPrik so that value is applied alone.
			pvCollection.Clear()
			prmValue7.Value = KolkuPrik
			pvCollection.Add(prmValue7)
			oRpt.DataDefinition.ParameterFields("KolkuPrik").ApplyCurrentValues(pvCollection)
		End If
	End Sub
	''' <summary>
	''' Applies KojaCena first and then Podr, although Podr comes first in the argument list.
	''' </summary>
	Public Sub ProdGrpBy(ByVal Podr As String, ByVal KojaCena As String, ByVal KoiPrik As String)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue2 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue3 As New CrystalDecisions.Shared.ParameterDiscreteValue

			prmValue.Value = KojaCena
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("KojaCena").ApplyCurrentValues(pvCollection)

			prmValue2.Value = Podr
			pvCollection.Add(prmValue2)
			oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)

			prmValue3.Value = KoiPrik
			pvCollection.Add(prmValue3)
			oRpt.DataDefinition.ParameterFields("KoiPrik").ApplyCurrentValues(pvCollection)
		End If

	End Sub
	''' <summary>
	''' DalieSoDanok is applied to the report parameter named SoDanok, and SoStavki to SoStavki.
	''' </summary>
	Public Sub NabMar(ByVal Podr As String, ByVal DalieSoDanok As String, ByVal SoStavki As String)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue2 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue3 As New CrystalDecisions.Shared.ParameterDiscreteValue

			prmValue.Value = DalieSoDanok
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("SoDanok").ApplyCurrentValues(pvCollection)

			prmValue2.Value = Podr
			pvCollection.Add(prmValue2)
			oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)

			prmValue3.Value = SoStavki
			pvCollection.Add(prmValue3)
			oRpt.DataDefinition.ParameterFields("SoStavki").ApplyCurrentValues(pvCollection)
		End If
	End Sub
	Public Sub TopVrednost(ByVal Cena As String, ByVal Pakuv As String, ByVal Podvleci As String, ByVal DaliDijagram As String, ByVal StandKol As String, ByVal PrikTekZal As String, ByVal IznosOd As String, ByVal IznosDo As String, ByVal sPrikTezina As String, ByVal sPrikDobav As String, ByVal sPrikRCena As String, ByVal PrikPoEdMera As String)
		Dim prmValue, prmValue2, prmValue3, prmValue4, prmValue8, prmValue9, prmValue10, prmValue11, prmValue12, prmValue13, prmValue14 As CrystalDecisions.Shared.ParameterDiscreteValue
		Dim PomStr As String
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			prmValue2 = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue3 = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue4 = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue8 = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue9 = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue10 = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue11 = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue12 = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue13 = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue14 = New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim strrs As String = "N"
			' The filter is built only when at least one bound is given. For example, IznosOd
			' "100" with IznosDo "" gives "{@Vrednost} >=100", and IznosOd "" with IznosDo "500"
			' gives "{@Vrednost} <=500". The bounds are pasted into the formula text unchanged, so
			' they must be numbers in Crystal syntax.
			If Not (IznosOd = "" And IznosDo = "") Then
				If IznosOd = "" And IznosDo <> "" Then
					PomStr = "{@Vrednost} <=" & IznosDo
				ElseIf IznosOd <> "" And IznosDo = "" Then
					PomStr = "{@Vrednost} >=" & IznosOd
				Else
					PomStr = "{@Vrednost} >=" & IznosOd & "and {@Vrednost} <=" & IznosDo
				End If
			End If
			oRpt.DataDefinition.RecordSelectionFormula = PomStr
			' strrs carries the XLS flag: "D" for spreadsheet output and "N" otherwise.
			If sOutput = "XLS" Then strrs = "D"
			prmValue.Value = Cena
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("KojaCena").ApplyCurrentValues(pvCollection)

			prmValue2.Value = Pakuv
			pvCollection.Add(prmValue2)
			oRpt.DataDefinition.ParameterFields("Pakuvanje").ApplyCurrentValues(pvCollection)

			prmValue3.Value = Podvleci
			pvCollection.Add(prmValue3)
			oRpt.DataDefinition.ParameterFields("Podvlekuvanje").ApplyCurrentValues(pvCollection)

			prmValue4.Value = DaliDijagram
			pvCollection.Add(prmValue4)
			oRpt.DataDefinition.ParameterFields("Dijagram").ApplyCurrentValues(pvCollection)

			prmValue11.Value = StandKol
			pvCollection.Add(prmValue11)
			oRpt.DataDefinition.ParameterFields("StandardKol").ApplyCurrentValues(pvCollection)

			prmValue8.Value = PrikTekZal
			pvCollection.Add(prmValue8)
			oRpt.DataDefinition.ParameterFields("PrikTekZal").ApplyCurrentValues(pvCollection)

			prmValue9.Value = sPrikTezina
			pvCollection.Add(prmValue9)
			oRpt.DataDefinition.ParameterFields("PrikTezina").ApplyCurrentValues(pvCollection)

			prmValue12.Value = sPrikDobav
			pvCollection.Add(prmValue12)
			oRpt.DataDefinition.ParameterFields("PrikDobav").ApplyCurrentValues(pvCollection)

			prmValue10.Value = sPrikRCena
			pvCollection.Add(prmValue10)
			oRpt.DataDefinition.ParameterFields("PrikRCena").ApplyCurrentValues(pvCollection)

			prmValue14.Value = PrikPoEdMera
			pvCollection.Add(prmValue14)
			oRpt.DataDefinition.ParameterFields("PrikPoEdMera").ApplyCurrentValues(pvCollection)

			prmValue13.Value = strrs
			pvCollection.Add(prmValue13)
			oRpt.DataDefinition.ParameterFields("XLS").ApplyCurrentValues(pvCollection)

		End If
	End Sub
	Public Sub TopRazlika(ByVal IznosOd As String, ByVal IznosDo As String, ByVal GroupBy As String, ByVal ImeProc As String, ByVal sSoDanok As String, ByVal SoStavki As String, ByVal Podr As String, ByVal sPrikTekZal As String, ByVal PoArtikli As DaNe, ByVal PrikPoEdMera As String, ByVal sKojaRazl As String, ByVal sPrikNabavni As String)
		Dim prmValue, prmValue8, prmValue9, prmValue10, prmValue13, prmValue15, prmValue16 As CrystalDecisions.Shared.ParameterDiscreteValue
		Dim PomStr As String
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			prmValue = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue8 = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue9 = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue10 = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue13 = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue15 = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue16 = New CrystalDecisions.Shared.ParameterDiscreteValue
			If Not (IznosOd = "" And IznosDo = "") Then
				If IznosOd = "" And IznosDo <> "" Then
					PomStr = "{@Vrednost} <=" & IznosDo
				ElseIf IznosOd <> "" And IznosDo = "" Then
					PomStr = "{@Vrednost} >=" & IznosOd
				Else
					PomStr = "{@Vrednost} >=" & IznosOd & "and {@Vrednost} <=" & IznosDo
				End If
			End If
			oRpt.DataDefinition.RecordSelectionFormula = PomStr

			prmValue.Value = GroupBy
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("GroupBy").ApplyCurrentValues(pvCollection)

			prmValue15.Value = sSoDanok
			pvCollection.Add(prmValue15)
			oRpt.DataDefinition.ParameterFields("SoDanok").ApplyCurrentValues(pvCollection)

			prmValue16.Value = SoStavki
			pvCollection.Add(prmValue16)
			oRpt.DataDefinition.ParameterFields("SoStavki").ApplyCurrentValues(pvCollection)

			prmValue8.Value = Podr
			pvCollection.Add(prmValue8)
			oRpt.DataDefinition.ParameterFields("Podred").ApplyCurrentValues(pvCollection)

			prmValue9.Value = PrikPoEdMera
			pvCollection.Add(prmValue9)
			oRpt.DataDefinition.ParameterFields("PrikPoEdMera").ApplyCurrentValues(pvCollection)

			prmValue10.Value = sKojaRazl
			pvCollection.Add(prmValue10)
			oRpt.DataDefinition.ParameterFields("KojaRazl").ApplyCurrentValues(pvCollection)

			prmValue13.Value = sPrikNabavni
			pvCollection.Add(prmValue13)
			oRpt.DataDefinition.ParameterFields("PrikNabavni").ApplyCurrentValues(pvCollection)

		End If
	End Sub
	''' <summary>
	''' Changes only the first sort field of the report. "A" sorts by Ime and keeps the stored
	''' direction, "V" sorts by Vrednost descending, "Z" sorts by ZalVredn descending, and any other
	''' value leaves the report's sort unchanged.
	''' </summary>
	Public Sub ProdIZaliha(ByVal Podr As String)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim SortField As CrystalDecisions.CrystalReports.Engine.FieldDefinition
			If Podr = "A" Then
				SortField = oRpt.Database.Tables(0).Fields("Ime")
				oRpt.DataDefinition.SortFields(0).Field = SortField
			ElseIf Podr = "V" Then
				SortField = oRpt.Database.Tables(0).Fields("Vrednost")
				oRpt.DataDefinition.SortFields(0).Field = SortField
				oRpt.DataDefinition.SortFields(0).SortDirection = CrystalDecisions.[Shared].SortDirection.DescendingOrder
			ElseIf Podr = "Z" Then
				SortField = oRpt.Database.Tables(0).Fields("ZalVredn")
				oRpt.DataDefinition.SortFields(0).Field = SortField
				oRpt.DataDefinition.SortFields(0).SortDirection = CrystalDecisions.[Shared].SortDirection.DescendingOrder
			End If
		End If
	End Sub
	''' <summary>
	''' Applies Podr and PrikArt, and may then raise the Top N group limit.
	''' </summary>
	Public Sub ProdIZaliha2(ByVal Podr As String, ByVal PrikArt As String)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue2 As New CrystalDecisions.Shared.ParameterDiscreteValue

			prmValue.Value = Podr
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)

			prmValue2.Value = PrikArt
			pvCollection.Add(prmValue2)
			oRpt.DataDefinition.ParameterFields("PrikArt").ApplyCurrentValues(pvCollection)

			' For the V and Z orderings, when the first sort field is a Top/Bottom N group sort,
			' its group count is set to 30000, replacing the count saved in the report.
			If Podr = "V" OrElse Podr = "Z" Then
				If TypeOf oRpt.DataDefinition.SortFields(0) Is CrystalDecisions.CrystalReports.Engine.TopBottomNSortField Then
					Dim ss As CrystalDecisions.CrystalReports.Engine.TopBottomNSortField = DirectCast(oRpt.DataDefinition.SortFields(0), CrystalDecisions.CrystalReports.Engine.TopBottomNSortField)
					ss.NumberOfTopOrBottomNGroups = 30000
				End If
			End If
		End If
	End Sub
	''' <summary>
	''' Applies the price choice, the quantity flag and the ordering, the last one to the parameter
	''' named Podred, then lets PrikaziVrednost blank the Vrednost formula if required.
	''' </summary>
	Public Sub ProdObj(ByVal Cena As String, ByVal sPrikKolic As String, ByVal sPodr As String)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue2 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue3 As New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue.Value = Cena
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("KojaCena").ApplyCurrentValues(pvCollection)

			prmValue2.Value = sPrikKolic
			pvCollection.Add(prmValue2)
			oRpt.DataDefinition.ParameterFields("PrikKolic").ApplyCurrentValues(pvCollection)

			prmValue3.Value = sPodr
			pvCollection.Add(prmValue3)
			oRpt.DataDefinition.ParameterFields("Podred").ApplyCurrentValues(pvCollection)

			PrikaziVrednost()
		End If
	End Sub
	''' <summary>
	''' Applies only the price choice KojaCena.
	''' </summary>
	Public Sub KojaCenaIzv(ByVal Cena As String)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue As New CrystalDecisions.Shared.ParameterDiscreteValue

			prmValue.Value = Cena
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("KojaCena").ApplyCurrentValues(pvCollection)
		End If
	End Sub
	''' <summary>
	''' For report outputs, applies the four texts to the parameters of the same names; for grid
	''' output "G", writes them into the grid instead.
	''' </summary>
	Public Sub Opis3456(ByVal Opis3 As String, ByVal Opis4 As String, ByVal Opis5 As String, ByVal Opis6 As String)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue2 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue3 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue4 As New CrystalDecisions.Shared.ParameterDiscreteValue

			prmValue.Value = Opis3
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("Opis3").ApplyCurrentValues(pvCollection)

			prmValue2.Value = Opis4
			pvCollection.Add(prmValue2)
			oRpt.DataDefinition.ParameterFields("Opis4").ApplyCurrentValues(pvCollection)

			prmValue3.Value = Opis5
			pvCollection.Add(prmValue3)
			oRpt.DataDefinition.ParameterFields("Opis5").ApplyCurrentValues(pvCollection)

			prmValue4.Value = Opis6
			pvCollection.Add(prmValue4)
			oRpt.DataDefinition.ParameterFields("Opis6").ApplyCurrentValues(pvCollection)
		ElseIf sOutput = "G" Then
			If Opis3.Trim() <> "" Then DodajOpisVoGrid(Split(Opis3.Trim(), vbNewLine), "K", DaNe.Ne)
			If Opis4.Trim() <> "" Then DodajOpisVoGrid(Split(Opis4.Trim(), vbNewLine), "K", DaNe.Ne)
			If Opis5.Trim() <> "" Then DodajOpisVoGrid(Split(Opis5.Trim(), vbNewLine), "A", DaNe.Ne)
			If Opis6.Trim() <> "" Then DodajOpisVoGrid(Split(Opis6.Trim(), vbNewLine), "A", DaNe.Ne)
		End If
	End Sub
	''' <summary>
	''' Same rules as Opis3456 for the next four texts: report outputs set Opis7 to Opis10, and grid
	''' output adds Opis7 and Opis8 with "K" and Opis9 and Opis10 with "A".
	''' </summary>
	Public Sub Opis78910(ByVal Opis7 As String, ByVal Opis8 As String, ByVal Opis9 As String, ByVal Opis10 As String)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue2 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue3 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue4 As New CrystalDecisions.Shared.ParameterDiscreteValue

			prmValue.Value = Opis7
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("Opis7").ApplyCurrentValues(pvCollection)

			prmValue2.Value = Opis8
			pvCollection.Add(prmValue2)
			oRpt.DataDefinition.ParameterFields("Opis8").ApplyCurrentValues(pvCollection)

			prmValue3.Value = Opis9
			pvCollection.Add(prmValue3)
			oRpt.DataDefinition.ParameterFields("Opis9").ApplyCurrentValues(pvCollection)

			prmValue4.Value = Opis10
			pvCollection.Add(prmValue4)
			oRpt.DataDefinition.ParameterFields("Opis10").ApplyCurrentValues(pvCollection)
		ElseIf sOutput = "G" Then
			If Opis7.Trim() <> "" Then DodajOpisVoGrid(Split(Opis7.Trim(), vbNewLine), "K", DaNe.Ne)
			If Opis8.Trim() <> "" Then DodajOpisVoGrid(Split(Opis8.Trim(), vbNewLine), "K", DaNe.Ne)
			If Opis9.Trim() <> "" Then DodajOpisVoGrid(Split(Opis9.Trim(), vbNewLine), "A", DaNe.Ne)
			If Opis10.Trim() <> "" Then DodajOpisVoGrid(Split(Opis10.Trim(), vbNewLine), "A", DaNe.Ne)
		End If
	End Sub
	''' <summary>
	''' SoStavki is applied to the parameter named PrikStavki.
	''' </summary>
	Public Sub PrPoNabC(ByVal SoStavki As String)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue As New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue.Value = SoStavki
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("PrikStavki").ApplyCurrentValues(pvCollection)
		End If
	End Sub
	''' <summary>
	''' Applies the ordering to the parameter named Podred.
	''' </summary>
	Public Sub SamoPodred(ByVal Podr As String)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue As New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue.Value = Podr
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("Podred").ApplyCurrentValues(pvCollection)
		End If
	End Sub
	''' <summary>
	''' The five string parameters accumulate first.
	''' </summary>
	Public Sub KumProd(ByVal MesDnevno As String, ByVal GrpBy As String, ByVal sPrikArt As String, ByVal sPrikPodg As String, ByVal ImeOdobrenie As String, ByVal DenKrVredn As Decimal, ByVal KumKrVredn As Decimal)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue, prmValue2, prmValue3, prmValue4, prmValue5, prmValue6, prmValue7 As CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue2 = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue3 = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue4 = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue5 = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue6 = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue7 = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue.Value = MesDnevno
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("MesDnevno").ApplyCurrentValues(pvCollection)

			prmValue2.Value = GrpBy
			pvCollection.Add(prmValue2)
			oRpt.DataDefinition.ParameterFields("GrpBy").ApplyCurrentValues(pvCollection)

			prmValue3.Value = sPrikArt
			pvCollection.Add(prmValue3)
			oRpt.DataDefinition.ParameterFields("PrikArt").ApplyCurrentValues(pvCollection)

			prmValue4.Value = sPrikPodg
			pvCollection.Add(prmValue4)
			oRpt.DataDefinition.ParameterFields("PrikPodg").ApplyCurrentValues(pvCollection)

			prmValue5.Value = ImeOdobrenie
			pvCollection.Add(prmValue5)
			oRpt.DataDefinition.ParameterFields("ImeOdobrenie").ApplyCurrentValues(pvCollection)

			' Cleared before the decimal DenKrVredn, so the earlier strings are not passed along
			' with it.
			pvCollection.Clear()
			prmValue6.Value = DenKrVredn
			pvCollection.Add(prmValue6)
			oRpt.DataDefinition.ParameterFields("DenKrVredn").ApplyCurrentValues(pvCollection)

			prmValue7.Value = KumKrVredn
			pvCollection.Add(prmValue7)
			oRpt.DataDefinition.ParameterFields("KumKrVredn").ApplyCurrentValues(pvCollection)
		End If
	End Sub
	''' <summary>
	''' Sets the XLS flag and three text parameters, then rewrites 56 formula fields so that the
	''' report shows the three chosen months.
	''' </summary>
	Public Sub AnalProd(ByVal BrMes As Double, ByVal MesecDo As Integer, ByVal Mes1 As Integer, ByVal Mes2 As Integer, ByVal Opis1 As String, ByVal Opis2 As String, ByVal sPrikAltSif As String)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			'Formula
			Dim j As Integer
			Dim DaliXLS As String
			Dim pprmValue, prmValue, prmValue2, prmValue3 As CrystalDecisions.Shared.ParameterDiscreteValue
			pprmValue = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue2 = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue3 = New CrystalDecisions.Shared.ParameterDiscreteValue

			' The XLS flag is "D" only for spreadsheet output.
			DaliXLS = "N"
			If sOutput = "XLS" Then DaliXLS = "D"
			pprmValue.Value = DaliXLS
			pvCollection.Add(pprmValue)
			oRpt.DataDefinition.ParameterFields("XLS").ApplyCurrentValues(pvCollection)

			prmValue.Value = Opis1
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("Opis1").ApplyCurrentValues(pvCollection)

			prmValue2.Value = Opis2
			pvCollection.Add(prmValue2)
			oRpt.DataDefinition.ParameterFields("Opis2").ApplyCurrentValues(pvCollection)

			prmValue3.Value = sPrikAltSif
			pvCollection.Add(prmValue3)
			oRpt.DataDefinition.ParameterFields("PrikAltSif").ApplyCurrentValues(pvCollection)

			' The generated formulas refer to the data as table sp_ProdPoMes, so the report's data
			' source must carry that name for them to resolve.
			Dim TabelaVo As String = "sp_ProdPoMes"
			Dim Mes2Txt As String
			Dim Mes1Txt As String
			Dim MesecDoTxt As String
			' The month numbers become text spliced into field names, so MesecDo 5 selects
			' KolicProd5 and VrProd5. A month outside 1..12 names a column that is not among those
			' summed in slot 9.
			MesecDoTxt = Konv.ObjVoStr(MesecDo)
			Mes2Txt = Konv.ObjVoStr(Mes2)
			Mes1Txt = Konv.ObjVoStr(Mes1)
			Dim FieldDef As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinitions
			Dim MyFormulas1(), MyFormulas2() As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinition
			FieldDef = oRpt.DataDefinition.FormulaFields


			' Formula fields are taken by position, not by name. ReDim (8) makes nine slots and
			' the loop fills slots 0-7 from FieldDef(0..7); ReDim (48) then fills slots 0-47 from
			' FieldDef(8..55). The report's formula list must keep this order and hold at least 56
			' formulas, and the last slot of each array is never filled.
			ReDim MyFormulas1(8)
			For j = 0 To UBound(MyFormulas1) - 1
				MyFormulas1(j) = FieldDef(j)
			Next

			ReDim MyFormulas2(48)
			For j = 0 To UBound(MyFormulas2) - 1
				MyFormulas2(j) = FieldDef(j + 8)
			Next
			' Column headers are Crystal string literals. With Mes2 3, the text becomes "
			' 3 (kom)", including the surrounding quotes.
			MyFormulas1(0).Text = """          " & Mes2Txt & " (kom)" & """"
			MyFormulas1(1).Text = """          " & Mes2Txt & " (kgr)" & """"

			MyFormulas1(2).Text = """          " & Mes1Txt & " (kom)" & """"
			MyFormulas1(3).Text = """          " & Mes1Txt & " (kgr)" & """"

			MyFormulas1(4).Text = """          " & MesecDoTxt & " (kom)" & """"
			MyFormulas1(5).Text = """          " & MesecDoTxt & " (kgr)" & """"

			MyFormulas1(6).Text = """          " & MesecDoTxt & " Fin. real." & """"

			MyFormulas1(7).Text = """Kumul. do" & MesecDoTxt & " (kgr)" & """"

			' Per-row pieces and weight. With Mes2 3, slot 1 reads
			' {sp_ProdPoMes.KolicProd3}*{sp_ProdPoMes.Tezina}/1000, that is, the quantity times
			' Tezina scaled down by 1000.
			MyFormulas2(0).Text = "{" & TabelaVo & ".KolicProd" & Mes2Txt & "}"
			MyFormulas2(1).Text = "{" & TabelaVo & ".KolicProd" & Mes2Txt & "}*{" & TabelaVo & ".Tezina}/1000"

			MyFormulas2(2).Text = "{" & TabelaVo & ".KolicProd" & Mes1Txt & "}"
			MyFormulas2(3).Text = "{" & TabelaVo & ".KolicProd" & Mes1Txt & "}*{" & TabelaVo & ".Tezina}/1000"

			MyFormulas2(4).Text = "{" & TabelaVo & ".KolicProd" & MesecDoTxt & "}"
			MyFormulas2(5).Text = "{" & TabelaVo & ".KolicProd" & MesecDoTxt & "}*{" & TabelaVo & ".Tezina}/1000"

			MyFormulas2(6).Text = "{" & TabelaVo & ".VrProd" & MesecDoTxt & "}"

			' Slots 7 and 8 copy the texts written just above, so they must be assigned after
			' slots 0-5. They add the pieces and the weights of the three chosen months.
			MyFormulas2(7).Text = MyFormulas2(0).Text.ToString & "+" & MyFormulas2(2).Text.ToString & "+" & MyFormulas2(4).Text.ToString
			MyFormulas2(8).Text = MyFormulas2(1).Text.ToString & "+" & MyFormulas2(3).Text.ToString & "+" & MyFormulas2(5).Text.ToString

			' Slot 9 weights the sum of all twelve monthly quantity columns, whichever three
			' months were chosen.
			MyFormulas2(9).Text = "({" & TabelaVo & ".KolicProd1}+{" & TabelaVo & ".KolicProd2}+{" & TabelaVo & ".KolicProd3}+{" & TabelaVo & ".KolicProd4}+{" & TabelaVo & ".KolicProd5}+{" & TabelaVo & ".KolicProd6}+{" & TabelaVo & ".KolicProd7}+{" & TabelaVo & ".KolicProd8}+{" & TabelaVo & ".KolicProd9}+{" & TabelaVo & ".KolicProd10}+{" & TabelaVo & ".KolicProd11}+{" & TabelaVo & ".KolicProd12})*{" & TabelaVo & ".Tezina}/1000"
			' The averages divide the three-month sums by BrMes, written by Konv.ObjVoStrSoTocka
			' with a dot decimal separator; for example, BrMes 2.5 ends the formula with ")/2.5".
			' BrMes 0 produces a formula that divides by 0.
			MyFormulas2(10).Text = "(" & MyFormulas2(7).Text.ToString & ")/" & Konv.ObjVoStrSoTocka(BrMes)
			MyFormulas2(11).Text = "(" & MyFormulas2(8).Text.ToString & ")/" & Konv.ObjVoStrSoTocka(BrMes)

			'Grupi
			MyFormulas2(12).Text = "Sum ({@PrvKom}, {sp_ProdPoMes.Sifra_Podg})"
			' Slots 12-23 are subtotals per Sifra_Podg group. They refer by name to other report
			' formulas (@PrvKom, @VtorKgr, @Fin, @ProsKgr and so on), which must exist with those
			' names.
			MyFormulas2(13).Text = "Sum ({@PrvKgr}, {sp_ProdPoMes.Sifra_Podg})"

			MyFormulas2(14).Text = "Sum ({@VtorKom}, {sp_ProdPoMes.Sifra_Podg})"
			MyFormulas2(15).Text = "Sum ({@VtorKgr}, {sp_ProdPoMes.Sifra_Podg})"

			MyFormulas2(16).Text = "Sum ({@TretKom}, {sp_ProdPoMes.Sifra_Podg})"
			MyFormulas2(17).Text = "Sum ({@TretKgr}, {sp_ProdPoMes.Sifra_Podg})"

			MyFormulas2(18).Text = "Sum ({@Fin}, {sp_ProdPoMes.Sifra_Podg})"

			MyFormulas2(19).Text = "Sum ({@3KumKom}, {sp_ProdPoMes.Sifra_Podg})"
			MyFormulas2(20).Text = "Sum ({@3KumKgr}, {sp_ProdPoMes.Sifra_Podg})"
			MyFormulas2(21).Text = "Sum ({@VkKgr}, {sp_ProdPoMes.Sifra_Podg})"

			MyFormulas2(22).Text = "Sum ({@ProsKom}, {sp_ProdPoMes.Sifra_Podg})"
			MyFormulas2(23).Text = "Sum ({@ProsKgr}, {sp_ProdPoMes.Sifra_Podg})"


			'Gr
			MyFormulas2(24).Text = "Sum ({@PrvKom}, {sp_ProdPoMes.Sifra_Gr})"
			' Slots 24-35 repeat the same twelve sums per Sifra_Gr group.
			MyFormulas2(25).Text = "Sum ({@PrvKgr}, {sp_ProdPoMes.Sifra_Gr})"

			MyFormulas2(26).Text = "Sum ({@VtorKom}, {sp_ProdPoMes.Sifra_Gr})"
			MyFormulas2(27).Text = "Sum ({@VtorKgr}, {sp_ProdPoMes.Sifra_Gr})"

			MyFormulas2(28).Text = "Sum ({@TretKom}, {sp_ProdPoMes.Sifra_Gr})"
			MyFormulas2(29).Text = "Sum ({@TretKgr}, {sp_ProdPoMes.Sifra_Gr})"

			MyFormulas2(30).Text = "Sum ({@Fin}, {sp_ProdPoMes.Sifra_Gr})"

			MyFormulas2(31).Text = "Sum ({@3KumKom}, {sp_ProdPoMes.Sifra_Gr})"
			MyFormulas2(32).Text = "Sum ({@3KumKgr}, {sp_ProdPoMes.Sifra_Gr})"
			MyFormulas2(33).Text = "Sum ({@VkKgr}, {sp_ProdPoMes.Sifra_Gr})"

			MyFormulas2(34).Text = "Sum ({@ProsKom}, {sp_ProdPoMes.Sifra_Gr})"
			MyFormulas2(35).Text = "Sum ({@ProsKgr}, {sp_ProdPoMes.Sifra_Gr})"


			'ReportF
			MyFormulas2(36).Text = "Sum ({@PrvKom})"
			' Slots 36-47 are the report-wide totals of the same twelve formulas.
			MyFormulas2(37).Text = "Sum ({@PrvKgr})"

			MyFormulas2(38).Text = "Sum ({@VtorKom})"
			MyFormulas2(39).Text = "Sum ({@VtorKgr})"

			MyFormulas2(40).Text = "Sum ({@TretKom})"
			MyFormulas2(41).Text = "Sum ({@TretKgr})"

			MyFormulas2(42).Text = "Sum ({@Fin})"

			MyFormulas2(43).Text = "Sum ({@3KumKom})"
			MyFormulas2(44).Text = "Sum ({@3KumKgr})"
			MyFormulas2(45).Text = "Sum ({@VkKgr})"

			MyFormulas2(46).Text = "Sum ({@ProsKom})"
			MyFormulas2(47).Text = "Sum ({@ProsKgr})"

		End If
	End Sub
	''' <summary>
	''' Sets the XLS flag, two texts and the order state, then rewrites 44 formula fields for six
	''' chosen months from sp_ProdPoMesSoNarac.
	''' </summary>
	Public Sub AnalNab(ByVal BrMes As Double, ByVal MesecDo As Integer, ByVal Mes1 As Integer, ByVal Mes2 As Integer, ByVal Mes3 As Integer, ByVal Mes4 As Integer, ByVal Mes5 As Integer, ByVal Opis1 As String, ByVal Opis2 As String, ByVal sSostojba As String)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			'Formula
			Dim j As Integer
			Dim DaliXLS, TabelaVo As String
			Dim prmValue, pprmValue, prmValue2, prmValue3 As CrystalDecisions.Shared.ParameterDiscreteValue
			pprmValue = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue2 = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue3 = New CrystalDecisions.Shared.ParameterDiscreteValue
			DaliXLS = "N"
			' Formula text below refers to the data as table sp_ProdPoMesSoNarac, so the report's
			' data source must carry that name.
			TabelaVo = "sp_ProdPoMesSoNarac"
			Dim Mes2Txt As String
			Dim Mes1Txt As String
			Dim MesecDoTxt As String
			Dim Mes3Txt As String
			Dim Mes4Txt As String
			Dim Mes5Txt As String
			MesecDoTxt = Konv.ObjVoStr(MesecDo)
			Mes1Txt = Konv.ObjVoStr(Mes1)
			Mes2Txt = Konv.ObjVoStr(Mes2)
			Mes3Txt = Konv.ObjVoStr(Mes3)
			Mes4Txt = Konv.ObjVoStr(Mes4)
			Mes5Txt = Konv.ObjVoStr(Mes5)
			If sOutput = "XLS" Then DaliXLS = "D"
			pprmValue.Value = DaliXLS
			pvCollection.Add(pprmValue)

			oRpt.DataDefinition.ParameterFields("XLS").ApplyCurrentValues(pvCollection)

			prmValue.Value = Opis1
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("Opis1").ApplyCurrentValues(pvCollection)

			prmValue2.Value = Opis2
			pvCollection.Add(prmValue2)
			oRpt.DataDefinition.ParameterFields("Opis2").ApplyCurrentValues(pvCollection)

			' sSostojba is applied to the parameter named KoiNarac.
			prmValue3.Value = sSostojba
			pvCollection.Add(prmValue3)
			oRpt.DataDefinition.ParameterFields("KoiNarac").ApplyCurrentValues(pvCollection)

			'Formula
			Dim FieldDef As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinitions
			Dim MyFormulas() As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinition
			FieldDef = oRpt.DataDefinition.FormulaFields

			' One array of 45 slots; the loop fills 0-43 from FieldDef(0..43). The report's first
			' 44 formulas must therefore be in the order assigned below.
			ReDim MyFormulas(44)

			For j = 0 To UBound(MyFormulas) - 1
				MyFormulas(j) = FieldDef(j)
			Next

			'Vo Vkupno
			MyFormulas(0).Text = "{" & TabelaVo & ".KolicProd" & Mes5Txt & "}"
			MyFormulas(1).Text = "{" & TabelaVo & ".KolicProd" & Mes4Txt & "}"
			MyFormulas(2).Text = "{" & TabelaVo & ".KolicProd" & Mes3Txt & "}"
			MyFormulas(3).Text = "{" & TabelaVo & ".KolicProd" & Mes2Txt & "}"
			MyFormulas(4).Text = "{" & TabelaVo & ".KolicProd" & Mes1Txt & "}"

			MyFormulas(5).Text = "{" & TabelaVo & ".KolicProd" & MesecDoTxt & "}"
			MyFormulas(6).Text = MyFormulas(0).Text.ToString & "+" & MyFormulas(1).Text.ToString & "+" & _
								 MyFormulas(2).Text.ToString & "+" & MyFormulas(3).Text.ToString & "+" & _
								 MyFormulas(4).Text.ToString & "+" & MyFormulas(5).Text.ToString

			' The monthly average divides the six-term sum of slot 6 by a fixed 6.
			MyFormulas(7).Text = "(" & MyFormulas(6).Text.ToString & ")/6"
			' Slots 8-13 read the stock columns KolicZaliha for the same six months, in the same
			' order.
			MyFormulas(8).Text = "{" & TabelaVo & ".KolicZaliha" & Mes5Txt & "}"
			MyFormulas(9).Text = "{" & TabelaVo & ".KolicZaliha" & Mes4Txt & "}"
			MyFormulas(10).Text = "{" & TabelaVo & ".KolicZaliha" & Mes3Txt & "}"
			MyFormulas(11).Text = "{" & TabelaVo & ".KolicZaliha" & Mes2Txt & "}"
			MyFormulas(12).Text = "{" & TabelaVo & ".KolicZaliha" & Mes1Txt & "}"
			MyFormulas(13).Text = "{" & TabelaVo & ".KolicZaliha" & MesecDoTxt & "}"

			'Vo Grupi
			MyFormulas(14).Text = "Sum ({@6}, {sp_ProdPoMesSoNarac.Sifra_Podg})"
			' Slots 14-21 are per-Sifra_Podg subtotals of the formulas named @6 through @1,
			' @TekGodProd and @MesProsek, which must exist under those names.
			MyFormulas(15).Text = "Sum ({@5}, {sp_ProdPoMesSoNarac.Sifra_Podg})"
			MyFormulas(16).Text = "Sum ({@4}, {sp_ProdPoMesSoNarac.Sifra_Podg})"
			MyFormulas(17).Text = "Sum ({@3}, {sp_ProdPoMesSoNarac.Sifra_Podg})"
			MyFormulas(18).Text = "Sum ({@2}, {sp_ProdPoMesSoNarac.Sifra_Podg})"
			MyFormulas(19).Text = "Sum ({@1}, {sp_ProdPoMesSoNarac.Sifra_Podg})"
			MyFormulas(20).Text = "Sum ({@TekGodProd}, {sp_ProdPoMesSoNarac.Sifra_Podg})"
			MyFormulas(21).Text = "Sum ({@MesProsek}, {sp_ProdPoMesSoNarac.Sifra_Podg})"

			'Gr
			MyFormulas(22).Text = "Sum ({@6}, {sp_ProdPoMesSoNarac.Sifra_Gr})"
			' Slots 22-29 are the same sums per Sifra_Gr group.
			MyFormulas(23).Text = "Sum ({@5}, {sp_ProdPoMesSoNarac.Sifra_Gr})"
			MyFormulas(24).Text = "Sum ({@4}, {sp_ProdPoMesSoNarac.Sifra_Gr})"
			MyFormulas(25).Text = "Sum ({@3}, {sp_ProdPoMesSoNarac.Sifra_Gr})"
			MyFormulas(26).Text = "Sum ({@2}, {sp_ProdPoMesSoNarac.Sifra_Gr})"
			MyFormulas(27).Text = "Sum ({@1}, {sp_ProdPoMesSoNarac.Sifra_Gr})"
			MyFormulas(28).Text = "Sum ({@TekGodProd}, {sp_ProdPoMesSoNarac.Sifra_Gr})"
			MyFormulas(29).Text = "Sum ({@MesProsek}, {sp_ProdPoMesSoNarac.Sifra_Gr})"

			'ReportFooter
			MyFormulas(30).Text = "Sum ({@6})"
			' Slots 30-37 are the report-wide totals of the same formulas.
			MyFormulas(31).Text = "Sum ({@5})"
			MyFormulas(32).Text = "Sum ({@4})"
			MyFormulas(33).Text = "Sum ({@3})"
			MyFormulas(34).Text = "Sum ({@2})"
			MyFormulas(35).Text = "Sum ({@1})"
			MyFormulas(36).Text = "Sum ({@TekGodProd})"
			MyFormulas(37).Text = "Sum ({@MesProsek})"

			' Slots 38-43 are header literals; with Mes5 12, slot 38 reads "Prod. vo 12",
			' including the quotes.
			MyFormulas(38).Text = """Prod. vo " & Mes5Txt & """"
			MyFormulas(39).Text = """Prod. vo " & Mes4Txt & """"
			MyFormulas(40).Text = """Prod. vo " & Mes3Txt & """"
			MyFormulas(41).Text = """Prod. vo " & Mes2Txt & """"
			MyFormulas(42).Text = """Prod. vo " & Mes1Txt & """"
			MyFormulas(43).Text = """Prod. vo " & MesecDoTxt & """"

		End If
	End Sub
	''' <summary>
	''' Same headers and 48 sales formulas as AnalProd, plus a third block of formulas whose size
	''' and first three texts depend on ZalPal.
	''' </summary>
	Public Sub RealPoProizv(ByVal BrMes As Double, ByVal MesecDo As Integer, ByVal Mes1 As Integer, ByVal Mes2 As Integer, ByVal Opis1 As String, ByVal Opis2 As String, ByVal ZalPal As DaNe)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim j As Integer
			Dim DaliXLS As String
			Dim TabelaVo As String
			Dim prmValue, pprmValue, prmValue2 As CrystalDecisions.Shared.ParameterDiscreteValue
			Dim Mes2Txt As String
			Dim Mes1Txt As String
			Dim MesecDoTxt As String
			Dim BrFormuli As Integer
			pprmValue = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue2 = New CrystalDecisions.Shared.ParameterDiscreteValue

			DaliXLS = "N"
			If sOutput = "XLS" Then DaliXLS = "D"
			pprmValue.Value = DaliXLS
			pvCollection.Add(pprmValue)
			oRpt.DataDefinition.ParameterFields("XLS").ApplyCurrentValues(pvCollection)

			prmValue.Value = Opis1
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("Opis1").ApplyCurrentValues(pvCollection)

			prmValue2.Value = Opis2
			pvCollection.Add(prmValue2)
			oRpt.DataDefinition.ParameterFields("Opis2").ApplyCurrentValues(pvCollection)


			TabelaVo = "sp_ProdPoMes"
			MesecDoTxt = Konv.ObjVoStr(MesecDo)
			Mes2Txt = Konv.ObjVoStr(Mes2)
			Mes1Txt = Konv.ObjVoStr(Mes1)
			'Formula
			BrFormuli = 16
			' With ZalPal DaNe.Da the third block has 25 entries instead of 16; the extra nine are
			' slots 16-24, assigned at the end.
			If ZalPal = DaNe.Da Then BrFormuli = 25

			Dim FieldDef As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinitions
			Dim MyFormulas1(), MyFormulas2(), MyFormulas3() As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinition
			FieldDef = oRpt.DataDefinition.FormulaFields


			' Positional fill as in AnalProd: FieldDef(0..7) and FieldDef(8..55). The third array
			' then starts at FieldDef(56); with 16 entries it takes FieldDef(56..71), and with 25
			' entries FieldDef(56..80). The report must hold that many formulas in that order.
			ReDim MyFormulas1(8)
			For j = 0 To UBound(MyFormulas1) - 1
				MyFormulas1(j) = FieldDef(j)
			Next

			ReDim MyFormulas2(48)
			For j = 0 To UBound(MyFormulas2) - 1
				MyFormulas2(j) = FieldDef(j + 8)
			Next

			ReDim MyFormulas3(BrFormuli)
			For j = 0 To UBound(MyFormulas3) - 1
				MyFormulas3(j) = FieldDef(j + 56)
			Next


			MyFormulas1(0).Text = """          " & Mes2Txt & " (kom)" & """"
			MyFormulas1(1).Text = """          " & Mes2Txt & " (kgr)" & """"

			MyFormulas1(2).Text = """          " & Mes1Txt & " (kom)" & """"
			MyFormulas1(3).Text = """          " & Mes1Txt & " (kgr)" & """"

			MyFormulas1(4).Text = """          " & MesecDoTxt & " (kom)" & """"
			MyFormulas1(5).Text = """          " & MesecDoTxt & " (kgr)" & """"

			MyFormulas1(6).Text = """          " & MesecDoTxt & " Fin. real." & """"

			MyFormulas1(7).Text = """Kumul. do" & MesecDoTxt & " (kgr)" & """"

			MyFormulas2(0).Text = "{" & TabelaVo & ".KolicProd" & Mes2Txt & "}"
			MyFormulas2(1).Text = "{" & TabelaVo & ".KolicProd" & Mes2Txt & "}*{" & TabelaVo & ".Tezina}/1000"

			MyFormulas2(2).Text = "{" & TabelaVo & ".KolicProd" & Mes1Txt & "}"
			MyFormulas2(3).Text = "{" & TabelaVo & ".KolicProd" & Mes1Txt & "}*{" & TabelaVo & ".Tezina}/1000"

			MyFormulas2(4).Text = "{" & TabelaVo & ".KolicProd" & MesecDoTxt & "}"
			MyFormulas2(5).Text = "{" & TabelaVo & ".KolicProd" & MesecDoTxt & "}*{" & TabelaVo & ".Tezina}/1000"

			MyFormulas2(6).Text = "{" & TabelaVo & ".VrProd" & MesecDoTxt & "}"

			MyFormulas2(7).Text = MyFormulas2(0).Text.ToString & "+" & MyFormulas2(2).Text.ToString & "+" & MyFormulas2(4).Text.ToString
			MyFormulas2(8).Text = MyFormulas2(1).Text.ToString & "+" & MyFormulas2(3).Text.ToString & "+" & MyFormulas2(5).Text.ToString

			MyFormulas2(9).Text = "({" & TabelaVo & ".KolicProd1}+{" & TabelaVo & ".KolicProd2}+{" & TabelaVo & ".KolicProd3}+{" & TabelaVo & ".KolicProd4}+{" & TabelaVo & ".KolicProd5}+{" & TabelaVo & ".KolicProd6}+{" & TabelaVo & ".KolicProd7}+{" & TabelaVo & ".KolicProd8}+{" & TabelaVo & ".KolicProd9}+{" & TabelaVo & ".KolicProd10}+{" & TabelaVo & ".KolicProd11}+{" & TabelaVo & ".KolicProd12})*{" & TabelaVo & ".Tezina}/1000"
			MyFormulas2(10).Text = "(" & MyFormulas2(7).Text.ToString & ")/" & Konv.ObjVoStrSoTocka(BrMes)
			MyFormulas2(11).Text = "(" & MyFormulas2(8).Text.ToString & ")/" & Konv.ObjVoStrSoTocka(BrMes)

			'Grupi
			MyFormulas2(12).Text = "Sum ({@PrvKom}, {sp_ProdPoMes.Sifra_Podg})"
			MyFormulas2(13).Text = "Sum ({@PrvKgr}, {sp_ProdPoMes.Sifra_Podg})"

			MyFormulas2(14).Text = "Sum ({@VtorKom}, {sp_ProdPoMes.Sifra_Podg})"
			MyFormulas2(15).Text = "Sum ({@VtorKgr}, {sp_ProdPoMes.Sifra_Podg})"

			MyFormulas2(16).Text = "Sum ({@TretKom}, {sp_ProdPoMes.Sifra_Podg})"
			MyFormulas2(17).Text = "Sum ({@TretKgr}, {sp_ProdPoMes.Sifra_Podg})"

			MyFormulas2(18).Text = "Sum ({@Fin}, {sp_ProdPoMes.Sifra_Podg})"

			MyFormulas2(19).Text = "Sum ({@3KumKom}, {sp_ProdPoMes.Sifra_Podg})"
			MyFormulas2(20).Text = "Sum ({@3KumKgr}, {sp_ProdPoMes.Sifra_Podg})"
			MyFormulas2(21).Text = "Sum ({@VkKgr}, {sp_ProdPoMes.Sifra_Podg})"

			MyFormulas2(22).Text = "Sum ({@ProsKom}, {sp_ProdPoMes.Sifra_Podg})"
			MyFormulas2(23).Text = "Sum ({@ProsKgr}, {sp_ProdPoMes.Sifra_Podg})"


			'Gr
			MyFormulas2(24).Text = "Sum ({@PrvKom}, {sp_ProdPoMes.Sifra_Gr})"
			MyFormulas2(25).Text = "Sum ({@PrvKgr}, {sp_ProdPoMes.Sifra_Gr})"

			MyFormulas2(26).Text = "Sum ({@VtorKom}, {sp_ProdPoMes.Sifra_Gr})"
			MyFormulas2(27).Text = "Sum ({@VtorKgr}, {sp_ProdPoMes.Sifra_Gr})"

			MyFormulas2(28).Text = "Sum ({@TretKom}, {sp_ProdPoMes.Sifra_Gr})"
			MyFormulas2(29).Text = "Sum ({@TretKgr}, {sp_ProdPoMes.Sifra_Gr})"

			MyFormulas2(30).Text = "Sum ({@Fin}, {sp_ProdPoMes.Sifra_Gr})"

			MyFormulas2(31).Text = "Sum ({@3KumKom}, {sp_ProdPoMes.Sifra_Gr})"
			MyFormulas2(32).Text = "Sum ({@3KumKgr}, {sp_ProdPoMes.Sifra_Gr})"
			MyFormulas2(33).Text = "Sum ({@VkKgr}, {sp_ProdPoMes.Sifra_Gr})"

			MyFormulas2(34).Text = "Sum ({@ProsKom}, {sp_ProdPoMes.Sifra_Gr})"
			MyFormulas2(35).Text = "Sum ({@ProsKgr}, {sp_ProdPoMes.Sifra_Gr})"


			'ReportF
			MyFormulas2(36).Text = "Sum ({@PrvKom})"
			MyFormulas2(37).Text = "Sum ({@PrvKgr})"

			MyFormulas2(38).Text = "Sum ({@VtorKom})"
			MyFormulas2(39).Text = "Sum ({@VtorKgr})"

			MyFormulas2(40).Text = "Sum ({@TretKom})"
			MyFormulas2(41).Text = "Sum ({@TretKgr})"

			MyFormulas2(42).Text = "Sum ({@Fin})"

			MyFormulas2(43).Text = "Sum ({@3KumKom})"
			MyFormulas2(44).Text = "Sum ({@3KumKgr})"
			MyFormulas2(45).Text = "Sum ({@VkKgr})"

			MyFormulas2(46).Text = "Sum ({@ProsKom})"
			MyFormulas2(47).Text = "Sum ({@ProsKgr})"

			' Slots 0-2 depend on ZalPal. Without it they give ImaBroevi over ImaKomerc and the
			' weights of each, returning 0 when the divisor or Tezina is 0. With it they divide
			' KolicZaliha1, KolicZaliha2 and their sum by ImaBroevi, returning 0 when ImaBroevi is
			' 0.
			If ZalPal = DaNe.Ne Then
				MyFormulas3(0).Text = "if {" & TabelaVo & ".ImaKomerc}= 0 then 0 else {" & TabelaVo & ".ImaBroevi}/{" & TabelaVo & ".ImaKomerc}"
				MyFormulas3(1).Text = "if {" & TabelaVo & ".Tezina}= 0 then 0 else {" & TabelaVo & ".ImaKomerc}*{" & TabelaVo & ".Tezina}/1000"
				MyFormulas3(2).Text = "if {" & TabelaVo & ".Tezina}= 0 then 0 else {" & TabelaVo & ".ImaBroevi}*{" & TabelaVo & ".Tezina}/1000"
			Else
				MyFormulas3(0).Text = "if {" & TabelaVo & ".ImaBroevi}= 0 then 0 else {" & TabelaVo & ".KolicZaliha1}/{" & TabelaVo & ".ImaBroevi}"
				MyFormulas3(1).Text = "if {" & TabelaVo & ".ImaBroevi}= 0 then 0 else {" & TabelaVo & ".KolicZaliha2}/{" & TabelaVo & ".ImaBroevi}"
				MyFormulas3(2).Text = "if {" & TabelaVo & ".ImaBroevi}= 0 then 0 else ({" & TabelaVo & ".KolicZaliha1}+{" & TabelaVo & ".KolicZaliha2})/{" & TabelaVo & ".ImaBroevi}"
			End If
			' Slot 3 splices in the texts of MyFormulas2(11) and MyFormulas2(23), so those must
			' already be assigned. It gives the row's average weight as a percentage of its
			' Sifra_Podg subtotal, or 0 when that subtotal is 0.
			MyFormulas3(3).Text = "if Sum ({@ProsKgr}, {sp_ProdPoMes.Sifra_Podg})<>0 then " & MyFormulas2(11).Text & "*100/" & MyFormulas2(23).Text & "else 0"
			' Slot 4 divides the three-month piece average of slot 10 by ImaBroevi, or gives 0
			' when ImaBroevi is 0.
			MyFormulas3(4).Text = "if {" & TabelaVo & ".ImaBroevi}= 0 then 0 else " & MyFormulas2(10).Text & "/{" & TabelaVo & ".ImaBroevi}"
			' Refers to @VkZalKom and @ProsKom by name and returns 0 when @ProsKom is 0 or null.
			MyFormulas3(5).Text = "if {@ProsKom}=0 or isnull({@ProsKom})=true then 0 else {@VkZalKom}/{@ProsKom}"
			MyFormulas3(6).Text = "if {" & TabelaVo & ".ImaBroevi}= 0 then 0 else {" & TabelaVo & ".KolicZaliha1}/{" & TabelaVo & ".ImaBroevi}-{@ProsProdPal}"
			' Slots 7-15 are Sifra_Podg, Sifra_Gr and report-wide sums of @ProsProdPal,
			' @VkZalProsProd and @Rascar; a null sum of @VkZalProsProd shows as 0.
			MyFormulas3(7).Text = "if {" & TabelaVo & ".ImaBroevi}= 0 then 0 else Sum ({@ProsProdPal}, {sp_ProdPoMes.Sifra_Podg})"
			MyFormulas3(8).Text = "if isnull(Sum ({@VkZalProsProd}, {sp_ProdPoMes.Sifra_Podg}))=true then 0 else Sum ({@VkZalProsProd}, {sp_ProdPoMes.Sifra_Podg})"
			MyFormulas3(9).Text = "Sum ({@Rascar}, {sp_ProdPoMes.Sifra_Podg})"
			MyFormulas3(10).Text = "if {" & TabelaVo & ".ImaBroevi}= 0 then 0 else Sum ({@ProsProdPal}, {sp_ProdPoMes.Sifra_Gr})"
			MyFormulas3(11).Text = "if isnull(Sum ({@VkZalProsProd}, {sp_ProdPoMes.Sifra_Gr}))=true then 0 else Sum ({@VkZalProsProd}, {sp_ProdPoMes.Sifra_Gr})"
			MyFormulas3(12).Text = "Sum ({@Rascar}, {sp_ProdPoMes.Sifra_Gr})"
			MyFormulas3(13).Text = "if {" & TabelaVo & ".ImaBroevi}= 0 then 0 else Sum ({@ProsProdPal})"
			MyFormulas3(14).Text = "if isnull(Sum ({@VkZalProsProd}))=true then 0 else Sum ({@VkZalProsProd})"
			MyFormulas3(15).Text = "Sum ({@Rascar})"

			' The nine extra slots exist only in this mode: sums of @ZalPal1, @ZalPal2 and
			' @ZalPalVk per Sifra_Podg, per Sifra_Gr and report-wide.
			If ZalPal = DaNe.Da Then
				MyFormulas3(16).Text = "Sum ({@ZalPal1}, {sp_ProdPoMes.Sifra_Podg})"
				MyFormulas3(17).Text = "Sum ({@ZalPal2}, {sp_ProdPoMes.Sifra_Podg})"
				MyFormulas3(18).Text = "Sum ({@ZalPalVk}, {sp_ProdPoMes.Sifra_Podg})"

				MyFormulas3(19).Text = "Sum ({@ZalPal1}, {sp_ProdPoMes.Sifra_Gr})"
				MyFormulas3(20).Text = "Sum ({@ZalPal2}, {sp_ProdPoMes.Sifra_Gr})"
				MyFormulas3(21).Text = "Sum ({@ZalPalVk}, {sp_ProdPoMes.Sifra_Gr})"

				MyFormulas3(22).Text = "Sum ({@ZalPal1})"
				MyFormulas3(23).Text = "Sum ({@ZalPal2})"
				MyFormulas3(24).Text = "Sum ({@ZalPalVk})"

			End If
		End If
	End Sub
	''' <summary>
	''' The column choice is applied to the parameter KojaKolona. PrikaziVrednost runs last, as in
	''' the other value reports.
	''' </summary>
	Public Sub KDrugo1(ByVal Cena As String, ByVal Kolona As String, ByVal Dijagram As String)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue2 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue3 As New CrystalDecisions.Shared.ParameterDiscreteValue

			prmValue.Value = Cena
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("KojaCena").ApplyCurrentValues(pvCollection)


			prmValue2.Value = Kolona
			pvCollection.Add(prmValue2)
			oRpt.DataDefinition.ParameterFields("KojaKolona").ApplyCurrentValues(pvCollection)

			prmValue3.Value = Dijagram
			pvCollection.Add(prmValue3)
			oRpt.DataDefinition.ParameterFields("Dijagram").ApplyCurrentValues(pvCollection)

			PrikaziVrednost()
		End If
	End Sub
	''' <summary>
	''' Four decimal totals, each applied alone; the collection is cleared before every one.
	''' </summary>
	Public Sub BrandRoute(ByVal NPS As Decimal, ByVal Osnov As Decimal, ByVal SoRabat As Decimal, ByVal Krajna As Decimal)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue2 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue3 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue4 As New CrystalDecisions.Shared.ParameterDiscreteValue
			pvCollection.Clear()
			prmValue.Value = NPS
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("NPS").ApplyCurrentValues(pvCollection)

			pvCollection.Clear()
			prmValue2.Value = Osnov
			pvCollection.Add(prmValue2)
			oRpt.DataDefinition.ParameterFields("Osnov").ApplyCurrentValues(pvCollection)

			pvCollection.Clear()
			prmValue3.Value = SoRabat
			pvCollection.Add(prmValue3)
			oRpt.DataDefinition.ParameterFields("SoRabat").ApplyCurrentValues(pvCollection)

			pvCollection.Clear()
			prmValue4.Value = Krajna
			pvCollection.Add(prmValue4)
			oRpt.DataDefinition.ParameterFields("Krajna").ApplyCurrentValues(pvCollection)
		End If
	End Sub
	''' <summary>
	''' Applies only the chart flag Dijagram.
	''' </summary>
	Public Sub BrandProm(ByVal Dijagram As String)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue As New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue.Value = Dijagram
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("Dijagram").ApplyCurrentValues(pvCollection)
		End If
	End Sub
	''' <summary>
	''' The DaliXLS parameter is set only when sKojReport is "abc"; it is "D" for spreadsheet output
	''' and "N" otherwise.
	''' </summary>
	Public Sub ABC(ByVal DatOd As Date, ByVal DatDo As Date, ByVal sKojReport As String, ByVal DenZal As Decimal, ByVal Zaokr As Decimal)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue2 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue3 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue4 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue5 As New CrystalDecisions.Shared.ParameterDiscreteValue
			If sKojReport = "abc" Then
				If sOutput = "XLS" Then
					prmValue3.Value = "D"
				Else
					prmValue3.Value = "N"
				End If

				pvCollection.Add(prmValue3)
				oRpt.DataDefinition.ParameterFields("DaliXLS").ApplyCurrentValues(pvCollection)
			End If
			' Cleared before each date or decimal parameter, so each is applied alone.
			pvCollection.Clear()
			prmValue.Value = DatOd
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("DatOd").ApplyCurrentValues(pvCollection)

			pvCollection.Clear()
			prmValue2.Value = DatDo
			pvCollection.Add(prmValue2)
			oRpt.DataDefinition.ParameterFields("DatDo").ApplyCurrentValues(pvCollection)

			pvCollection.Clear()
			prmValue4.Value = DenZal
			pvCollection.Add(prmValue4)
			oRpt.DataDefinition.ParameterFields("DenZal").ApplyCurrentValues(pvCollection)

			pvCollection.Clear()
			prmValue5.Value = Zaokr
			pvCollection.Add(prmValue5)
			oRpt.DataDefinition.ParameterFields("Zaokr").ApplyCurrentValues(pvCollection)

			' Left empty on exit, so the next setter starts from an empty collection.
			pvCollection.Clear()
		End If
	End Sub

	''' <summary>
	''' Here the dates arrive as text. The collection is cleared once, so DatDo and then DaliXLS are
	''' added after the values already in it.
	''' </summary>
	Public Sub OptZalOE(ByVal DatOd As String, ByVal DatDo As String, ByVal sKojReport As String)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue2 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue3 As New CrystalDecisions.Shared.ParameterDiscreteValue
			pvCollection.Clear()
			prmValue.Value = DatOd
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("DatOd").ApplyCurrentValues(pvCollection)

			prmValue2.Value = DatDo
			pvCollection.Add(prmValue2)
			oRpt.DataDefinition.ParameterFields("DatDo").ApplyCurrentValues(pvCollection)

			If sKojReport = "abc" Then
				If sOutput = "XLS" Then
					prmValue3.Value = "D"
				Else
					prmValue3.Value = "N"
				End If

				pvCollection.Add(prmValue3)
				oRpt.DataDefinition.ParameterFields("DaliXLS").ApplyCurrentValues(pvCollection)
			End If
		End If
	End Sub
	''' <summary>
	''' Cleared once before six string parameters: three units, the grouping and the two price
	''' names.
	''' </summary>
	Public Sub PodgNarac(ByVal OrgEd1 As String, ByVal OrgEd2 As String, ByVal OrgEd3 As String, ByVal sGrpBy As String, ByVal ImeDogCena As String, ByVal ImeMalCena As String)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue, prmValue2, prmValue3, prmValue4, prmValue5, prmValue6 As CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue2 = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue3 = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue4 = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue5 = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue6 = New CrystalDecisions.Shared.ParameterDiscreteValue
			pvCollection.Clear()
			prmValue.Value = OrgEd1
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("OrgEd1").ApplyCurrentValues(pvCollection)

			prmValue2.Value = OrgEd2
			pvCollection.Add(prmValue2)
			oRpt.DataDefinition.ParameterFields("OrgEd2").ApplyCurrentValues(pvCollection)

			prmValue3.Value = OrgEd3
			pvCollection.Add(prmValue3)
			oRpt.DataDefinition.ParameterFields("OrgEd3").ApplyCurrentValues(pvCollection)

			prmValue4.Value = sGrpBy
			pvCollection.Add(prmValue4)
			oRpt.DataDefinition.ParameterFields("GrpBy").ApplyCurrentValues(pvCollection)

			prmValue5.Value = ImeDogCena
			pvCollection.Add(prmValue5)
			oRpt.DataDefinition.ParameterFields("ImeDogCena").ApplyCurrentValues(pvCollection)

			prmValue6.Value = ImeMalCena
			pvCollection.Add(prmValue6)
			oRpt.DataDefinition.ParameterFields("ImeMalCena").ApplyCurrentValues(pvCollection)
		End If
	End Sub
	''' <summary>
	''' With KRNula DaNe.Da, the report keeps only customer groups whose summed KolVrat is non-zero;
	''' for example, a customer with rows of +5 and -5 sums to 0 and is dropped. DaNe.Ne leaves the
	''' group selection as stored.
	''' </summary>
	Public Sub KolRazlO(ByVal KRNula As DaNe, ByVal Podr As String)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			If KRNula = DaNe.Da Then
				Dim sStr As String = ""
				sStr = "Sum ({sp_Prod_Vrat_PoArt.KolVrat}, {sp_Prod_Vrat_PoArt.Sifra_Kup})<>0"
				oRpt.DataDefinition.GroupSelectionFormula = sStr
			End If
		End If
	End Sub
	''' <summary>
	''' Applies both dates as text parameters DatumOd and DatumDo.
	''' </summary>
	Public Sub DnProizv(ByVal DatumOd As String, ByVal DatumDo As String)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue, prmValue2 As CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue2 = New CrystalDecisions.Shared.ParameterDiscreteValue

			prmValue.Value = DatumOd
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("DatumOd").ApplyCurrentValues(pvCollection)

			prmValue2.Value = DatumDo
			pvCollection.Add(prmValue2)
			oRpt.DataDefinition.ParameterFields("DatumDo").ApplyCurrentValues(pvCollection)

		End If
	End Sub
	''' <summary>
	''' Applies the weight flag first, then the price choice.
	''' </summary>
	Public Sub PrPoObjekti(ByVal PrikTezina As String, ByVal KojaCena As String)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue2 As New CrystalDecisions.Shared.ParameterDiscreteValue

			prmValue.Value = PrikTezina
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("PrikTezina").ApplyCurrentValues(pvCollection)

			prmValue2.Value = KojaCena
			pvCollection.Add(prmValue2)
			oRpt.DataDefinition.ParameterFields("KojaCena").ApplyCurrentValues(pvCollection)

		End If
	End Sub
	''' <summary>
	''' DaNe.Ne makes the first sort field VrNabavna and keeps the stored direction; DaNe.Da leaves
	''' the report's own sort.
	''' </summary>
	Public Sub ProdPoDob(ByVal PodrPoVred As DaNe)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			If PodrPoVred = DaNe.Ne Then
				Dim SortField As CrystalDecisions.CrystalReports.Engine.FieldDefinition
				SortField = oRpt.Database.Tables(0).Fields("VrNabavna")
				oRpt.DataDefinition.SortFields(0).Field = SortField
			End If
		End If
	End Sub
	''' <summary>
	''' Applies only SamoPodg.
	''' </summary>
	Public Sub MProdProsM(ByVal sSamoPodg As String)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue As New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue.Value = sSamoPodg
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("SamoPodg").ApplyCurrentValues(pvCollection)
		End If
	End Sub
	''' <summary>
	''' Applies only the integer TekGodina.
	''' </summary>
	Public Sub KomKKup(ByVal TekGodina As Integer)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue As New CrystalDecisions.Shared.ParameterDiscreteValue

			prmValue.Value = TekGodina
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("TekGodina").ApplyCurrentValues(pvCollection)
		End If
	End Sub
	''' <summary>
	''' The four decimal totals from the previous period go to PVlez, PIzlez, PSaldo and PRazl; the
	''' collection is cleared again before the two texts.
	''' </summary>
	Public Sub RazlGrupaciiArt(ByVal PrethVl As Decimal, ByVal PrethIzl As Decimal, ByVal PrethSaldo As Decimal, ByVal PrethRazl As Decimal, ByVal Podr As String, ByVal Opis3 As String, ByVal Opis4 As String)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue2 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue3 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue4 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue5 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue6 As New CrystalDecisions.Shared.ParameterDiscreteValue
			pvCollection.Clear()
			prmValue.Value = PrethVl
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("PVlez").ApplyCurrentValues(pvCollection)

			prmValue2.Value = PrethIzl
			pvCollection.Add(prmValue2)
			oRpt.DataDefinition.ParameterFields("PIzlez").ApplyCurrentValues(pvCollection)

			prmValue5.Value = PrethSaldo
			pvCollection.Add(prmValue5)
			oRpt.DataDefinition.ParameterFields("PSaldo").ApplyCurrentValues(pvCollection)

			prmValue4.Value = PrethRazl
			pvCollection.Add(prmValue4)
			oRpt.DataDefinition.ParameterFields("PRazl").ApplyCurrentValues(pvCollection)

			pvCollection.Clear()
			prmValue6.Value = Opis3
			pvCollection.Add(prmValue6)
			oRpt.DataDefinition.ParameterFields("Opis3").ApplyCurrentValues(pvCollection)

			prmValue3.Value = Opis4
			pvCollection.Add(prmValue3)
			oRpt.DataDefinition.ParameterFields("Opis4").ApplyCurrentValues(pvCollection)

			' "A" sorts the first sort field by ImeArt; any other value leaves the stored sort.
			If Podr = "A" Then
				Dim SortField As CrystalDecisions.CrystalReports.Engine.FieldDefinition
				SortField = oRpt.Database.Tables(0).Fields("ImeArt")
				oRpt.DataDefinition.SortFields(0).Field = SortField
			End If
		End If
	End Sub
	''' <summary>
	''' Six string parameters in sequence; SoStavki is applied to the parameter named PrikStavki.
	''' </summary>
	Public Sub MDevKalk(ByVal Opis3 As String, ByVal Opis4 As String, ByVal Podr As String, ByVal PrikPodg As String, ByVal DanDogCena As String, ByVal SoStavki As String)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue, prmValue2, prmValue3, prmValue4, prmValue5, prmValue6 As CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue2 = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue3 = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue4 = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue5 = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue6 = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue.Value = Opis3
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("Opis3").ApplyCurrentValues(pvCollection)

			prmValue2.Value = Opis4
			pvCollection.Add(prmValue2)
			oRpt.DataDefinition.ParameterFields("Opis4").ApplyCurrentValues(pvCollection)

			prmValue3.Value = Podr
			pvCollection.Add(prmValue3)
			oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)

			prmValue4.Value = PrikPodg
			pvCollection.Add(prmValue4)
			oRpt.DataDefinition.ParameterFields("PrikPodg").ApplyCurrentValues(pvCollection)

			prmValue5.Value = DanDogCena
			pvCollection.Add(prmValue5)
			oRpt.DataDefinition.ParameterFields("DanDogCena").ApplyCurrentValues(pvCollection)
			prmValue6.Value = SoStavki
			pvCollection.Add(prmValue6)
			oRpt.DataDefinition.ParameterFields("PrikStavki").ApplyCurrentValues(pvCollection)

		End If
	End Sub
	''' <summary>
	''' Cleared before the integer BrMes so it is applied alone.
	''' </summary>
	Public Sub PNKomint(ByVal sPodr As String, ByVal BrMes As Integer)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue2 As New CrystalDecisions.Shared.ParameterDiscreteValue

			prmValue.Value = sPodr
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)

			pvCollection.Clear()
			prmValue2.Value = BrMes
			pvCollection.Add(prmValue2)
			oRpt.DataDefinition.ParameterFields("BrMes").ApplyCurrentValues(pvCollection)
		End If
	End Sub
	''' <summary>
	''' Applies only Prik.
	''' </summary>
	Public Sub Prikazi(ByVal Prik As String)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue As New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue.Value = Prik
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("Prik").ApplyCurrentValues(pvCollection)
		End If
	End Sub
	''' <summary>
	''' Both working-day counts share one cleared collection, and it is cleared again before the
	''' string PrikKolic.
	''' </summary>
	Public Sub SledProd(ByVal RabDenMes As Integer, ByVal RabDenPer As Integer, ByVal PrikKolic As String)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue, prmValue2, prmValue3 As CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue2 = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue3 = New CrystalDecisions.Shared.ParameterDiscreteValue
			pvCollection.Clear()
			prmValue.Value = RabDenMes
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("RabDenMes").ApplyCurrentValues(pvCollection)

			prmValue2.Value = RabDenPer
			pvCollection.Add(prmValue2)
			oRpt.DataDefinition.ParameterFields("RabDenPer").ApplyCurrentValues(pvCollection)

			pvCollection.Clear()
			prmValue3.Value = PrikKolic
			pvCollection.Add(prmValue3)
			oRpt.DataDefinition.ParameterFields("PrikKolic").ApplyCurrentValues(pvCollection)
		End If
	End Sub
	''' <summary>
	''' The four strings accumulate; the collection is then cleared before the integer BrDen.
	''' </summary>
	Public Sub ABCLa(ByVal sStavki As String, ByVal BrDen As Integer, ByVal Opis1 As String, ByVal Opis2 As String, ByVal sPoKolicina As String)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue2 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue3 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue33 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue4 As New CrystalDecisions.Shared.ParameterDiscreteValue

			prmValue.Value = sStavki
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("Stavki").ApplyCurrentValues(pvCollection)

			prmValue2.Value = Opis1
			pvCollection.Add(prmValue2)
			oRpt.DataDefinition.ParameterFields("Opis1").ApplyCurrentValues(pvCollection)

			prmValue3.Value = Opis2
			pvCollection.Add(prmValue3)
			oRpt.DataDefinition.ParameterFields("Opis2").ApplyCurrentValues(pvCollection)


			prmValue33.Value = sPoKolicina
			pvCollection.Add(prmValue33)
			oRpt.DataDefinition.ParameterFields("PoKolicina").ApplyCurrentValues(pvCollection)


			pvCollection.Clear()
			prmValue4.Value = BrDen
			pvCollection.Add(prmValue4)
			oRpt.DataDefinition.ParameterFields("BrDen").ApplyCurrentValues(pvCollection)
		End If
	End Sub
	''' <summary>
	''' Applies only the ordering Podr.
	''' </summary>
	Public Sub TopKomercPoMes(ByVal sPodr As String)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue As New CrystalDecisions.Shared.ParameterDiscreteValue

			prmValue.Value = sPodr
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)

		End If
	End Sub
	''' <summary>
	''' Applies only GrpBy.
	''' </summary>
	Public Sub GrpBy(ByVal sGrpBy As String)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue As New CrystalDecisions.Shared.ParameterDiscreteValue

			prmValue.Value = sGrpBy
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("GrpBy").ApplyCurrentValues(pvCollection)

		End If
	End Sub
	''' <summary>
	''' Applies the three display flags for alternative code, alternative name and bar code.
	''' </summary>
	Public Sub PrikAltSifImeBarKod(ByVal PrikAltSif As String, ByVal PrikAltIme As String, ByVal PrikBarKod As String)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue2 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue3 As New CrystalDecisions.Shared.ParameterDiscreteValue

			prmValue.Value = PrikAltSif
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("PrikAltSif").ApplyCurrentValues(pvCollection)

			prmValue2.Value = PrikAltIme
			pvCollection.Add(prmValue2)
			oRpt.DataDefinition.ParameterFields("PrikAltIme").ApplyCurrentValues(pvCollection)

			prmValue3.Value = PrikBarKod
			pvCollection.Add(prmValue3)
			oRpt.DataDefinition.ParameterFields("PrikBarKod").ApplyCurrentValues(pvCollection)

		End If
	End Sub
	Public Sub ProdGrPodgBrand(ByVal sGrpBy As String, ByVal PrikArt As String)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue2 As New CrystalDecisions.Shared.ParameterDiscreteValue

			prmValue.Value = sGrpBy
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("GrpBy").ApplyCurrentValues(pvCollection)

			prmValue2.Value = PrikArt
			pvCollection.Add(prmValue2)
			oRpt.DataDefinition.ParameterFields("PrikArt").ApplyCurrentValues(pvCollection)
		End If
	End Sub
	''' <summary>
	''' PrikPod is applied before PrikArt, which reverses the argument order.
	''' </summary>
	Public Sub ProdNabPeriod(ByVal PrikArt As String, ByVal PrikPod As String, ByVal PrikSto As String, ByVal ProdNab As String)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue2 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue3 As New CrystalDecisions.Shared.ParameterDiscreteValue
			Dim prmValue4 As New CrystalDecisions.Shared.ParameterDiscreteValue

			prmValue.Value = PrikPod
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("PrikPod").ApplyCurrentValues(pvCollection)

			prmValue2.Value = PrikArt
			pvCollection.Add(prmValue2)
			oRpt.DataDefinition.ParameterFields("PrikArt").ApplyCurrentValues(pvCollection)

			prmValue3.Value = PrikSto
			pvCollection.Add(prmValue3)
			oRpt.DataDefinition.ParameterFields("PrikSto").ApplyCurrentValues(pvCollection)

			prmValue4.Value = ProdNab
			pvCollection.Add(prmValue4)
			oRpt.DataDefinition.ParameterFields("ProdNab").ApplyCurrentValues(pvCollection)

		End If
	End Sub

	''' <summary>
	''' Builds up to three order documents from the grid and saves them. A row with a positive
	''' quantity and a price found by UnvMater.NajdiCeniITar becomes one line in the buffer for each
	''' order it has a quantity for. Saved documents are announced in one message, and the user may
	''' then print them.
	''' </summary>
	Private Sub VnesiNaracki()
		Dim SifraNar1, SifraNar2, SifraNar3 As String
		Dim frmNar As NorrelorZaNar
		Dim i, StPosOd1, StPosOd2, StPosOd3, UsloviA, UsloviB, UsloviC As Integer
		Dim Greski As Greski

		Dim PosebenRed As String

		Dim Oe1, Oe2, Oe3 As BazaNaracki
		Dim GenPosOd1, GenPosOd2, GenPosOd3 As StaNaracki()

		Dim NarPosOd1, NarPosOd2, NarPosOd3 As Decimal

		Dim MKNarac1 As Decimal
		Dim MKNarac2 As Decimal
		Dim MKNarac3 As Decimal

		Dim DatNar As Date
		Dim MagKoi, RNar As String
		Dim MojIme As String

		Dim SifraObj As String = ""
		PosebenRed = ""

		' Default order codes for the three documents. Only SifraNar1 changes below; SifraNar2 and
		' SifraNar3 are used only under ELLEBEX.
		SifraNar1 = "902"
		SifraNar2 = "903"
		SifraNar3 = "904"
		' For GARMERO with no customer, the first order code depends on the unit: "41", "58" or
		' "69" give "41", and any other unit gives "30". The UpdLanveNexDrBaza check below runs
		' afterwards and wins when it matches.
		If TekParam.FirmaRPT = "GARMERO" Then
			If gSifraKup.Trim() = "" Then
				If gSifraOe1 = "41" OrElse gSifraOe1 = "58" OrElse gSifraOe1 = "69" Then SifraNar1 = "41" Else SifraNar1 = "30"
			End If
		End If
		' UpdLanveNexDrBaza is a comma-separated list of unit codes, compared exactly and without
		' trimming each entry. With "41,58" a gSifraOe1 of "58" matches; with "41, 58" it does
		' not. On a match the first order uses code "14" and the unit becomes SifraObj. gSifraKup
		' is overwritten on the form, so the new customer code stays for later calls on this form.
		Dim ZOe As String = TekParam.ZemiStr("UpdLanveNexDrBaza").Trim()
		If ZOe <> "" Then
			Dim EdnoOd As String()
			EdnoOd = ZOe.Split(","c)
			If Array.IndexOf(EdnoOd, gSifraOe1) >= 0 Then
				SifraNar1 = "14"
				gSifraKup = "003744"
				SifraObj = gSifraOe1
			End If
		End If
		' The dialog opens with today's date and an empty description. Whatever txtDatNar and
		' txtOpis hold after it closes becomes the first order's date and Identif_Br.
		DatNar = Date.Today
		MagKoi = ""
		frmNar = New NorrelorZaNar("a-qwe", DatNar, MagKoi)
		frmNar.ShowDialog()
		DatNar = frmNar.txtDatNar.Value
		MagKoi = frmNar.txtOpis.Text

		Oe1 = New BazaNaracki()
		Oe2 = New BazaNaracki()
		Oe3 = New BazaNaracki()
		' Each buffer starts with 101 slots (0 to 100). A counter of -1 means the buffer is empty;
		' otherwise the counter is the index of the last filled slot.
		UsloviA = 100
		UsloviB = 100
		UsloviC = 100
		StPosOd1 = -1
		StPosOd2 = -1
		StPosOd3 = -1
		ReDim GenPosOd1(UsloviA)
		ReDim GenPosOd2(UsloviB)
		ReDim GenPosOd3(UsloviC)

		' The loop stops at Rows.Count - 2, so the last row of gTabelata is not read; with 10
		' rows, i runs from 0 to 8. Rows with blank Sifra_Art are skipped.
		For i = 0 To gTabelata.Rows.Count() - 2
			RNar = gTabelata.Rows(i)("Sifra_Art").ToString().Trim()
			If RNar = "" Then
				Continue For
			End If
			NarPosOd1 = 0
			NarPosOd2 = 0
			NarPosOd3 = 0
			' If Konv.ObjVoDec cannot convert the value in nar1 or nar2, the error is swallowed
			' and the value counts as 0, so that row adds nothing to that order. NarPosOd3 is
			' never read from the grid. It only gets a value through the ELLEBEX routing below, so
			' outside ELLEBEX the third order never receives lines.
			Try
				NarPosOd1 = Konv.ObjVoDec(gTabelata.Rows(i)("nar1"))
			Catch
			End Try
			Try
				NarPosOd2 = Konv.ObjVoDec(gTabelata.Rows(i)("nar2"))
			Catch
			End Try
			' For ELLEBEX the nar1 quantity is moved according to the article's Sifra_div. "1"
			' sends it to the second order and "2" or "3" to the third. In both cases any quantity
			' typed in nar2 for that row is overwritten or cleared. Any other division code, or an
			' article Podigni cannot load, leaves nar1 and nar2 as entered.
			If TekParam.KojaFirma = "ELLEBEX" AndAlso NarPosOd1 > 0 Then
				Dim MojArt As New BazaArtikl()
				If MojArt.Podigni(RNar, PodigniOpcii.Postoecki, Greski) Then
					If MojArt.Sifra_div = "1" Then
						NarPosOd2 = NarPosOd1
						NarPosOd1 = 0
						NarPosOd3 = 0
					ElseIf MojArt.Sifra_div = "2" Or MojArt.Sifra_div = "3" Then
						NarPosOd3 = NarPosOd1
						NarPosOd1 = 0
						NarPosOd2 = 0
					End If
				End If
			End If
			' Nabavna and DogCena are read outside any Try, so a row with a positive quantity must
			' hold values there that Konv.ObjVoDec accepts.
			If NarPosOd1 > 0 OrElse NarPosOd2 > 0 OrElse NarPosOd3 > 0 Then
				MKNarac1 = Konv.ObjVoDec(gTabelata.Rows(i)("Nabavna"))
				MKNarac2 = Konv.ObjVoDec(gTabelata.Rows(i)("DogCena"))

				'Zemanje CENA TARIFA OPIS FIKS
				Dim PTarifa, SEdmera As String
				Dim PoOsn As Decimal
				Dim OpisFiks As String = ""
				' The unit gSifraOe1 and the article go to NajdiCeniITar. The lines below use
				' whatever MKNarac3, PTarifa, PoOsn, MojIme and SEdmera hold after this call. When
				' it returns False, the row adds no line to any order.
				Dim ImaCena As Boolean = UnvMater.NajdiCeniITar(gSifraOe1, RNar, MKNarac3, PTarifa, PoOsn, MojIme, SEdmera, OpisFiks)

				PTarifa = TekProm.SrediSifra(PTarifa, 3)
				If ImaCena Then
					If NarPosOd1 > 0 Then
						StPosOd1 = StPosOd1 + 1
						' Growth step: when the counter passes the last slot, the buffer gains 50
						' slots; for example, the 102nd line raises UsloviA from 100 to 150.
						If StPosOd1 > UsloviA Then
							UsloviA = UsloviA + 50
							ReDim Preserve GenPosOd1(UsloviA)
						End If
						' STRBr is the zero-based counter, so the first line gets 0. MKNarac3 is
						' used as both the document price and the stock price, and both price
						' flags are "D".
						With GenPosOd1(StPosOd1)
							.STSifra_Art = RNar
							.STImeArt = MojIme
							.STSEdmera = SEdmera
							.STRBr = StPosOd1
							.STKolic = NarPosOd1
							.STPTar = PTarifa
							.STPOsn = PoOsn
							.STPOsnPren = .STPOsn
							.STDokCena = MKNarac3
							.STMagCena = MKNarac3
							.STUces = 0
							.STDanDokCena = "D"
							.STDanMagCena = "D"
							.STCenaIznos = "N"
							.STImeMat = ""
							.STEdMera = ""
							.STKontrSer = ""
						End With
					End If
					If NarPosOd2 > 0 Then
						StPosOd2 = StPosOd2 + 1
						If StPosOd2 > UsloviB Then
							UsloviB = UsloviB + 50
							ReDim Preserve GenPosOd2(UsloviB)
						End If
						' Same line layout as the first buffer, numbered by this buffer's own
						' counter.
						With GenPosOd2(StPosOd2)
							.STSifra_Art = RNar
							.STImeArt = MojIme
							.STSEdmera = SEdmera
							.STRBr = StPosOd2
							.STKolic = NarPosOd2
							.STPTar = PTarifa
							.STPOsn = PoOsn
							.STPOsnPren = .STPOsn
							.STDokCena = MKNarac3
							.STMagCena = MKNarac3
							.STUces = 0
							.STDanDokCena = "D"
							.STDanMagCena = "D"
							.STCenaIznos = "N"
							.STImeMat = ""
							.STEdMera = ""
							.STKontrSer = ""
						End With
					End If
					If NarPosOd3 > 0 Then
						StPosOd3 = StPosOd3 + 1
						If StPosOd3 > UsloviC Then
							UsloviC = UsloviC + 50
							ReDim Preserve GenPosOd3(UsloviC)
						End If
						' Same layout again for the third buffer, with its own numbering.
						With GenPosOd3(StPosOd3)
							.STSifra_Art = RNar
							.STImeArt = MojIme
							.STSEdmera = SEdmera
							.STRBr = StPosOd3
							.STKolic = NarPosOd3
							.STPTar = PTarifa
							.STPOsn = PoOsn
							.STPOsnPren = .STPOsn
							.STDokCena = MKNarac3
							.STMagCena = MKNarac3
							.STUces = 0
							.STDanDokCena = "D"
							.STDanMagCena = "D"
							.STCenaIznos = "N"
							.STImeMat = ""
							.STEdMera = ""
							.STKontrSer = ""
						End With
					End If
				End If
			End If
		Next
		' Trims each buffer to its used length; a buffer whose counter is -1 becomes a zero-length
		' array.
		UsloviA = StPosOd1
		UsloviB = StPosOd2
		UsloviC = StPosOd3
		ReDim Preserve GenPosOd1(UsloviA)
		ReDim Preserve GenPosOd2(UsloviB)
		ReDim Preserve GenPosOd3(UsloviC)

		' A document is saved only when its buffer has lines. Only this first order gets
		' Identif_Br from the dialog and Sifra_Obj from the unit-list match.
		If StPosOd1 > -1 Then
			With Oe1
				.Odnovo()
				.ForsNov = True
				.Sifra_oe = gSifraOe1
				.Sifra_Nar = SifraNar1
				Dim sBr1 As String
				' SledenBroj is read after Sifra_oe and Sifra_Nar are assigned, and its value
				' becomes Broj_Nar.
				sBr1 = .SledenBroj
				.Broj_Nar = sBr1
				.Datum_dok = DatNar
				.Identif_Br = MagKoi
				.Sifra_Kup = gSifraKup
				.Sifra_Obj = SifraObj
				.DanDokCena = "D"
				.DanMagCena = "D"
				.CenaIznos = ""
				.Stavki = GenPosOd1
				' Totals are computed from Stavki with the two price flags before Zacuvaj. A
				' failed save adds nothing to PosebenRed, and this method does not display what it
				' put in Greski.
				.NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, "")
				If .Zacuvaj(Greski) Then
					PosebenRed = "Vnesen dokument " & gSifraOe1 & "-" & .Sifra_Nar & "/" & .Broj_Nar & vbCr
				End If
			End With
		End If
		' Outside ELLEBEX, the second order goes to gSifraOe2 with the same order code as the
		' first. For ELLEBEX it goes to gSifraOe1 with SifraNar2. Its date is today, not the date
		' chosen in the dialog.
		If StPosOd2 > -1 Then
			With Oe2
				.Odnovo()
				.ForsNov = True
				.Sifra_oe = gSifraOe2
				If (TekParam.KojaFirma = "ELLEBEX") Then
					.Sifra_oe = gSifraOe1
					.Sifra_Nar = SifraNar2
				Else
					.Sifra_Nar = SifraNar1
				End If
				Dim sBr2 As String
				sBr2 = .SledenBroj
				.Broj_Nar = sBr2
				.Datum_dok = Date.Today
				.Sifra_Kup = gSifraKup
				.DanDokCena = "D"
				.DanMagCena = "D"
				.CenaIznos = ""
				.Stavki = GenPosOd2
				.NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, "")
				If .Zacuvaj(Greski) Then
					PosebenRed = PosebenRed & "Vnesen dokument " & .Sifra_oe & "-" & .Sifra_Nar & "/" & .Broj_Nar & vbCr
				End If
			End With
		End If
		' The third order always goes to gSifraOe1 and is dated today.
		If StPosOd3 > -1 Then
			With Oe3
				.Odnovo()
				.ForsNov = True
				.Sifra_oe = gSifraOe1
				If (TekParam.KojaFirma = "ELLEBEX") Then
					.Sifra_oe = gSifraOe1
					.Sifra_Nar = SifraNar3
				Else
					.Sifra_Nar = SifraNar1
				End If
				Dim sBr3 As String
				sBr3 = .SledenBroj
				.Broj_Nar = sBr3
				.Datum_dok = Date.Today
				.Sifra_Kup = gSifraKup
				.DanDokCena = "D"
				.DanMagCena = "D"
				.CenaIznos = ""
				.Stavki = GenPosOd3
				.NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, "")
				If .Zacuvaj(Greski) Then
					PosebenRed = PosebenRed & "Vnesen dokument " & gSifraOe1 & "-" & .Sifra_Nar & "/" & .Broj_Nar
				End If
			End With
		End If
		' PosebenRed gets one line per saved document; when it is empty, nothing was saved and
		' printing is not offered.
		If PosebenRed = "" Then
			MsgBox("NE E VNESEN NI EDEN DOKUMENT")
		Else
			MsgBox(PosebenRed)
			Dim KolkuPrk As Integer = 1
			Dim KoiPrk As DaNe = DaNe.Ne
			Dim pecati As Integer
			' KoiPrk is passed to each Naracka print call; it is DaNe.Da only when the parameter
			' CijaNarac is "BAD".
			If TekParam.ZemiStr("CijaNarac") = "BAD" Then KoiPrk = DaNe.Da
			' KolkuPrk starts at 1 and is handed to Izbor.Opcii. Printing runs only when that call
			' returns True, using KolkuPrk as it stands afterwards.
			If Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", KolkuPrk) Then
				If (TekParam.KojaFirma = "VANE") Then
					' VANE prints through PodgNaracPecati by customer and today's date as text,
					' passing the copy count instead of looping.
					IzvKomerc.PodgNaracPecati("P", gSifraKup, Date.Today.ToString(), KolkuPrk)
				ElseIf TekParam.KojaFirma = "ELLEBEX" Then
					' ELLEBEX prints each order that had lines, third, then second, then first,
					' with KolkuPrk copies of each; a count of 0 prints nothing.
					If StPosOd3 > -1 AndAlso KolkuPrk > 0 Then
						For pecati = 1 To KolkuPrk
							IzvMater.Naracka("P", gSifraOe1, SifraNar3, Oe3.Broj_Nar, False, "", KoiPrk, DaNe.Ne, DaNe.Ne, TipObrazec.Nisto)
						Next
					End If
					If StPosOd2 > -1 AndAlso KolkuPrk > 0 Then
						For pecati = 1 To KolkuPrk
							IzvMater.Naracka("P", gSifraOe1, SifraNar2, Oe2.Broj_Nar, False, "", KoiPrk, DaNe.Ne, DaNe.Ne, TipObrazec.Nisto)
						Next
					End If
					If StPosOd1 > -1 Then
						If KolkuPrk > 0 Then
							For pecati = 1 To KolkuPrk
								IzvMater.Naracka("P", gSifraOe1, SifraNar1, Oe1.Broj_Nar, False, "", KoiPrk, DaNe.Ne, DaNe.Ne, TipObrazec.Nisto)
							Next
						End If
					End If
				Else
					' For any other firm, only the first order is printed, KolkuPrk times.
					If KolkuPrk > 0 Then
						For pecati = 1 To KolkuPrk
							IzvMater.Naracka("P", gSifraOe1, SifraNar1, Oe1.Broj_Nar, False, "", KoiPrk, DaNe.Ne, DaNe.Ne, TipObrazec.Nisto)
						Next
					End If
				End If
			End If

		End If
	End Sub
	''' <summary>
	''' Returns the result of BazaArtikl.Podigni with PodigniOpcii.Postoecki for the code; the local
	''' Greski is not returned.
	''' </summary>
	Private Function ImaSifraArt(ByVal wSifra_art As String) As Boolean
		Dim SsArt As New BazaArtikl()
		Dim Greski As Greski
		Return SsArt.Podigni(wSifra_art, PodigniOpcii.Postoecki, Greski)
	End Function
	''' <summary>
	''' When PrikVredn is "N", the report formula named Vrednost is given the text "0", so each
	''' place that uses it shows 0. The report must contain a formula with that name, and callers
	''' run this after their parameters.
	''' </summary>
	Private Sub PrikaziVrednost()
		If PrikVredn = "N" Then
			Dim FieldDef As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinitions
			FieldDef = oRpt.DataDefinition.FormulaFields
			Dim FieldreportFormula As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinition
			FieldreportFormula = FieldDef.Item("Vrednost")
			FieldreportFormula.Text = "0"
		End If
	End Sub

	''' <summary>
	''' The two strings accumulate first; the collection is then cleared before the integer BrDec,
	''' and TekGod is added after it.
	''' </summary>
	Public Sub SporedbaGod(ByVal TekGod As Integer, ByVal NaslovKol As String, ByVal BrDec As Integer, ByVal Dijagram As String)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue, prmValue2, prmValue3 As CrystalDecisions.Shared.ParameterDiscreteValue

			prmValue2 = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue2.Value = NaslovKol
			pvCollection.Add(prmValue2)
			oRpt.DataDefinition.ParameterFields("NaslovKol").ApplyCurrentValues(pvCollection)

			prmValue3 = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue3.Value = Dijagram
			pvCollection.Add(prmValue3)
			oRpt.DataDefinition.ParameterFields("Dijagram").ApplyCurrentValues(pvCollection)

			prmValue = New CrystalDecisions.Shared.ParameterDiscreteValue
			pvCollection.Clear()
			prmValue.Value = BrDec
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("BrDec").ApplyCurrentValues(pvCollection)


			Dim prmValue4 As New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue4.Value = TekGod
			pvCollection.Add(prmValue4)
			oRpt.DataDefinition.ParameterFields("TekGod").ApplyCurrentValues(pvCollection)
		End If

	End Sub
	''' <summary>
	''' Applies the same two working-day counts as SledProd, without PrikKolic.
	''' </summary>
	Public Sub MesIzvNestle(ByVal RabDenMes As Integer, ByVal RabDenPer As Integer)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue, prmValue2 As CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue = New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue2 = New CrystalDecisions.Shared.ParameterDiscreteValue
			pvCollection.Clear()
			prmValue.Value = RabDenMes
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("RabDenMes").ApplyCurrentValues(pvCollection)

			prmValue2.Value = RabDenPer
			pvCollection.Add(prmValue2)
			oRpt.DataDefinition.ParameterFields("RabDenPer").ApplyCurrentValues(pvCollection)
		End If

	End Sub
	''' <summary>
	''' Applies only LatRed.
	''' </summary>
	Public Sub LatRed(ByVal LatRed As String)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue As New CrystalDecisions.Shared.ParameterDiscreteValue
			prmValue.Value = LatRed
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("LatRed").ApplyCurrentValues(pvCollection)
		End If
	End Sub

	''' <summary>
	''' Changes only grid behaviour by setting DviziDesnoNaEnter on dgIzv, whatever sOutput is.
	''' </summary>
	Public Sub ZalihaMMO()
		dgIzv.DviziDesnoNaEnter = True
	End Sub
	''' <summary>
	''' Asks for a period in a NorrelorDatOdDo dialog pre-filled with lDatDokOd and lDatDokDo. Only
	''' when Izbra is set after it closes does it run IzvKomerc.ABC for grid output "G" on gSifraOe,
	''' with selection "nulaprod", supplier lSifraDob and the chosen dates as ToString text. The
	''' dialog is disposed in both cases.
	''' </summary>
	Private Sub PecListaVrakj()
		Dim norrelorDat As NorrelorDatOdDo = New NorrelorDatOdDo("lista_vrak")
		norrelorDat.txtDatumOd.Value = Konv.ObjVoDate(lDatDokOd)
		norrelorDat.txtDatumDo.Value = Konv.ObjVoDate(lDatDokDo)
		norrelorDat.ShowDialog()
		If norrelorDat.Izbra Then
			Dim oDatOd As String = norrelorDat.txtDatumOd.Value.ToString()
			Dim oDatDo As String = norrelorDat.txtDatumDo.Value.ToString()
			IzvKomerc.ABC("G", Me.gSifraOe, DaNe.Ne, oDatOd, oDatDo, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, DaNe.Da, DaNe.Da, DaNe.Da, "nulaprod", "", DaNe.Ne, KojaCena.Kataloska, 100000, "", 0, "", lSifraDob, DaNe.Ne, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", "", DaNe.Ne, "", "", "", "", "", "", "", "", "T", "", "", GrupirajPo.PoNisto, "LISTA NA ARTIKLI ZA VRA]AWE", DaNe.Ne, "", 20D, 0D, "", "")
		End If
		norrelorDat.Dispose()
	End Sub

	''' <summary>
	''' Applies only the grouping choice to the parameter Grupiranje.
	''' </summary>
	Public Sub Grupiranje(ByVal Grupiranje As String)
		If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
			Dim prmValue As New CrystalDecisions.Shared.ParameterDiscreteValue

			prmValue.Value = Grupiranje
			pvCollection.Add(prmValue)
			oRpt.DataDefinition.ParameterFields("Grupiranje").ApplyCurrentValues(pvCollection)
		End If
	End Sub

End Class
