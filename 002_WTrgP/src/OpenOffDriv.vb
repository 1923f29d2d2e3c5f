' Exports a DataTable to a spreadsheet XML file in the temp folder and opens it in an office suite
' located through the Windows uninstall registry. ExportVoOpenOff drives an OpenOffGen writer in a
' fixed order: workbook, styles, sheet, table, sheet options, then file close. FormirajGiStilovite
' builds five fixed styles, then one style per distinct column look, and writes each column's
' style indexes into the table's column ExtendedProperties. DodajPodatocniRedovi then reads those
' indexes back while writing the title rows, the header row and the data rows. The style pass
' therefore has to run before the data pass on the same DataTable.
Imports System.Text

Public Class OpenOffDriv

	''' <summary>
	''' Per-column settings read once from a column's ExtendedProperties, so the row loop does not
	''' look them up again for every cell.
	''' </summary>
	Private Structure KoloniKarakteristiki
		Dim TipNaKolona As String
		Dim cBoja As String
		Dim iBoja As Integer
		Dim FormatStr As String
		Dim Sirina As Decimal
		Dim ImeFont As String
		Dim IndexStyle As Integer
		Dim IdStyleDolu As String
	End Structure

	''' <summary>
	''' Key for one distinct cell look. Two columns share a generated style when every field except
	''' IdStyle is equal, as compared in GoImaStilo.
	''' </summary>
	Private Structure KoloniStyle
		Dim ImeFont As String
		Dim NumerikE As Boolean
		Dim BackBoja As Integer
		Dim IdStyle As String
		Dim TopDebel As String
		Dim BottomDebel As String
		Dim LeftDebel As String
		Dim RightDebel As String
	End Structure

	Public Shared Function ExportVoOpenOff(ByRef Tabelata As DataTable, ByRef ArrNaslovi As ArrayList, ByVal LevoGore As String, _
			ByVal LevoDolu As String, ByVal Naslov As String, ByVal DesnoDolu As String, ByVal wSlikiParam As DataGridIfc.SlikiParametri, _
			ByVal ImaXProblem As Boolean, ByVal ExcelParam As WTrgP.OfficeExcel.ExcelGenerator.ExcelParamStru, _
			Optional ByVal lsStartCell As String = "A5", Optional ByVal lsStartCellData As String = "A6") As Boolean

		Dim acStyles() As OpenOffGen.StyleCell
		Dim wFile As String = ""
		Dim dbLen As Integer
		Dim wProgFolder As String = ""
		Dim wProgFile As String = ""
		Dim wDebelOkvir As String = "2.25"
		Dim lbNajdeno As Boolean = False
		Dim cTekst As String

		' The file name is fixed, so each export overwrites the previous temp file.
		wFile = IO.Path.GetTempPath() & "OOCalcTemp.xml"

		' An install counts as found only when its registry entry also gives a non-empty
		' InstallLocation. The executable path is built by plain concatenation, so it relies on
		' that location ending in a path separator.
		If (DaliImaOpenOfficeNaPC(wProgFolder) = True) Then
			If (wProgFolder.Trim() <> "") Then
				wProgFile = wProgFolder & "program\soffice"
				lbNajdeno = True
			Else
				lbNajdeno = False
			End If
		Else
			lbNajdeno = False
		End If

		dbLen = Naslov.Trim().Length
		Dim cNastavi As String

		' Sheet name order: ExcelParam.ImeSheet trimmed and capped at 31 characters, else the
		' title, else "Rep1" when the trimmed title is empty. For example, a 40-character title
		' gives its first 31 characters.
		If (Konv.ObjVoStr(ExcelParam.ImeSheet).Trim() <> "") Then
			cTekst = Konv.ObjVoStr(ExcelParam.ImeSheet).Trim()
			If (cTekst.Length() > 31) Then cTekst = cTekst.Substring(0, 31)
			cNastavi = cTekst
		Else
			If (dbLen > 31) Then
				cNastavi = Naslov.Substring(0, 31)
			Else
				If (dbLen = 0) Then
					cNastavi = "Rep1"
				Else
					cNastavi = Naslov.Trim()
				End If
			End If
		End If

		Dim cOpenOffGen As New OpenOffGen()

		' This path and a failed ZavrsiFile return False. All other outcomes return True.
		If (cOpenOffGen.PocniPostapka(wFile) = False) Then
			MsgBox("Ne uspea")
			Return False
		End If

		cOpenOffGen.DocProperties("Northwind")
		cOpenOffGen.DefWorkbook()
		' Must run before DodajPodatocniRedovi. It fills acStyles and stores the "stilindex" and
		' "stilinddolu" values that the data pass reads from the columns.
		FormirajGiStilovite(acStyles, Tabelata, wDebelOkvir)

		cOpenOffGen.DodajStilovi(acStyles)
		cOpenOffGen.NovTekSheet(cNastavi)


		' Writes the whole table, including the title and header rows, into the sheet opened just
		' above.
		DodajPodatocniRedovi(cOpenOffGen, Tabelata, ArrNaslovi, LevoGore, LevoDolu, Naslov, DesnoDolu)

		' The option, page, selection, pane and protection sections follow the table and close
		' before the sheet itself closes.
		cOpenOffGen.NovWorkSheetOpcii()
		cOpenOffGen.PageSetupDef()
		cOpenOffGen.DodajDefSelected()
		cOpenOffGen.PaneSetupDef()
		cOpenOffGen.DodajDefProtectObject()
		cOpenOffGen.DodajDefProtectScenarios()
		cOpenOffGen.ZatvoriTekWorkSheetOpcii()
		cOpenOffGen.ZatvoriTekSheet()

		cOpenOffGen.ZavrsiFormiranje()
		' The viewer is started without waiting, so the function returns True as soon as the
		' process launches. When no install was found, the user is told where the file was written
		' instead.
		If (cOpenOffGen.ZavrsiFile() = True) Then
			If (lbNajdeno = True) Then
				Dim cProcess As New System.Diagnostics.Process
				cProcess.StartInfo.FileName = wProgFile
				cProcess.StartInfo.WorkingDirectory = wProgFolder
				' The temp path is quoted so that folders with spaces stay one argument.
				cProcess.StartInfo.Arguments = " -quickstart -nologo -view """ & wFile & """"
				cProcess.Start()
			Else
				Msg.Por("ne-OpenOffice", wFile)
			End If
		Else
			Return False
		End If

		Return True

	End Function


	Private Shared Sub FormirajGiStilovite(ByRef acStyles() As OpenOffGen.StyleCell, ByVal wTabelata As DataTable, ByVal wDebelOkvir As String)

		Dim acRazlicniStilovi() As KoloniStyle
		Dim wNumRazlicniStilovi As Integer
		Dim i As Integer
		' The number of fixed styles filled in below (default, s90, s91, s80, s81). Generated
		' column styles start at this index, so it must change whenever a fixed block is added or
		' removed.
		Dim wBase As Integer = 5

		OdrediRazlicniStilovi(wBase, acStyles, wTabelata, acRazlicniStilovi, wDebelOkvir)

		If (acRazlicniStilovi Is Nothing) Then
			wNumRazlicniStilovi = 0
		Else
			wNumRazlicniStilovi = acRazlicniStilovi.Length()
		End If

		' Five fixed slots plus one per distinct style. For example, 4 distinct styles give upper
		' bound 8, that is, 9 entries.
		ReDim acStyles(wBase + wNumRazlicniStilovi - 1)
		Dim idxItem As Integer = -1

		' def fonts
		' ---------
		idxItem += 1
		' The first entry has an empty sub-style ID and acts as the workbook default style.
		acStyles(idxItem).IdSubStyle = ""
		acStyles(idxItem).FontName = "Calibri"
		acStyles(idxItem).CharSet = "204"
		acStyles(idxItem).Family = "Swiss"
		acStyles(idxItem).Size = "11"
		acStyles(idxItem).Color = OpenOffGen.Boi.Def
		acStyles(idxItem).InteriorColor = OpenOffGen.Boi.Def
		acStyles(idxItem).InteriorPattern = ""
		acStyles(idxItem).NumberFormat = ""
		acStyles(idxItem).TopDebel = ""
		acStyles(idxItem).LeftDebel = ""
		acStyles(idxItem).RightDebel = ""
		acStyles(idxItem).BottomDebel = ""


		idxItem += 1
		acStyles(idxItem).IdSubStyle = "s90"
		acStyles(idxItem).FontName = TekProm.fontTek
		acStyles(idxItem).CharSet = "204"
		acStyles(idxItem).Family = "Swiss"
		acStyles(idxItem).Size = "11"
		acStyles(idxItem).Color = OpenOffGen.Boi.Def
		acStyles(idxItem).InteriorColor = OpenOffGen.Boi.GrayNaslov
		acStyles(idxItem).InteriorPattern = "Solid"
		acStyles(idxItem).NumberFormat = ""
		acStyles(idxItem).HorAlign = "Left"
		acStyles(idxItem).TopDebel = wDebelOkvir
		acStyles(idxItem).LeftDebel = wDebelOkvir
		acStyles(idxItem).RightDebel = wDebelOkvir
		acStyles(idxItem).BottomDebel = wDebelOkvir

		idxItem += 1
		acStyles(idxItem).IdSubStyle = "s91"
		acStyles(idxItem).FontName = TekProm.fontTek
		acStyles(idxItem).CharSet = "204"
		acStyles(idxItem).Family = "Swiss"
		acStyles(idxItem).Size = "11"
		acStyles(idxItem).Color = OpenOffGen.Boi.Def
		acStyles(idxItem).InteriorColor = OpenOffGen.Boi.GrayNaslov
		acStyles(idxItem).InteriorPattern = "Solid"
		acStyles(idxItem).NumberFormat = ""
		acStyles(idxItem).HorAlign = "Right"
		acStyles(idxItem).TopDebel = wDebelOkvir
		acStyles(idxItem).LeftDebel = wDebelOkvir
		acStyles(idxItem).RightDebel = wDebelOkvir
		acStyles(idxItem).BottomDebel = wDebelOkvir

		' An empty thickness gives the title styles s80 and s81 no borders.
		Dim ldDebelOkvir As String = ""

		idxItem += 1
		acStyles(idxItem).IdSubStyle = "s80"
		acStyles(idxItem).FontName = TekProm.fontTek
		acStyles(idxItem).CharSet = "204"
		acStyles(idxItem).Family = "Swiss"
		acStyles(idxItem).Size = "12"
		acStyles(idxItem).Color = OpenOffGen.Boi.Def
		acStyles(idxItem).InteriorColor = OpenOffGen.Boi.Def
		acStyles(idxItem).InteriorPattern = ""
		acStyles(idxItem).NumberFormat = ""
		acStyles(idxItem).TopDebel = ldDebelOkvir
		acStyles(idxItem).LeftDebel = ldDebelOkvir
		acStyles(idxItem).RightDebel = ldDebelOkvir
		acStyles(idxItem).BottomDebel = ldDebelOkvir

		idxItem += 1
		acStyles(idxItem).IdSubStyle = "s81"
		acStyles(idxItem).FontName = TekProm.fontTek
		acStyles(idxItem).CharSet = "204"
		acStyles(idxItem).Family = "Swiss"
		acStyles(idxItem).Size = "18"
		acStyles(idxItem).Color = OpenOffGen.Boi.Def
		acStyles(idxItem).InteriorColor = OpenOffGen.Boi.Def
		acStyles(idxItem).InteriorPattern = ""
		acStyles(idxItem).NumberFormat = ""
		acStyles(idxItem).HorAlign = "Center"
		acStyles(idxItem).TopDebel = ldDebelOkvir
		acStyles(idxItem).LeftDebel = ldDebelOkvir
		acStyles(idxItem).RightDebel = ldDebelOkvir
		acStyles(idxItem).BottomDebel = ldDebelOkvir

		' Generated style i goes to slot wBase + i, which is the same index that
		' OdrediRazlicniStilovi stored in the column properties.
		For i = 0 To wNumRazlicniStilovi - 1 Step 1
			MapirajVoStandardenStil(acRazlicniStilovi(i), acStyles(wBase + i))
		Next

	End Sub

	Private Shared Sub MapirajVoStandardenStil(ByVal cRazlicenStil As KoloniStyle, ByRef cStyle As OpenOffGen.StyleCell)
		cStyle.IdSubStyle = cRazlicenStil.IdStyle
		If (cRazlicenStil.ImeFont <> "") Then
			cStyle.FontName = cRazlicenStil.ImeFont
		Else
			cStyle.FontName = "Calibri"
		End If

		cStyle.CharSet = "204"
		cStyle.Family = "Swiss"
		cStyle.Size = "11"
		cStyle.Color = OpenOffGen.Boi.Def

		' A colour of 0 means no fill. Any other value is converted with MapBoiExcelVoOO and drawn
		' as a solid background.
		If (cRazlicenStil.BackBoja <> 0) Then
			cStyle.InteriorColor = OpenOffGen.MapBoiExcelVoOO(cRazlicenStil.BackBoja)
			cStyle.InteriorPattern = "Solid"
		Else
			cStyle.InteriorColor = OpenOffGen.Boi.Def
			cStyle.InteriorPattern = ""
		End If

		If (cRazlicenStil.NumerikE = True) Then
			cStyle.HorAlign = "Right"
		Else
			cStyle.HorAlign = "Left"
		End If

		cStyle.TopDebel = cRazlicenStil.TopDebel
		cStyle.LeftDebel = cRazlicenStil.LeftDebel
		cStyle.RightDebel = cRazlicenStil.RightDebel
		cStyle.BottomDebel = cRazlicenStil.BottomDebel

	End Sub

	Private Shared Sub OdrediRazlicniStilovi(ByVal wBase As Integer, ByVal acStilovi() As OpenOffGen.StyleCell, _
			ByVal wTabelata As DataTable, ByRef acRazlicniStilovi() As KoloniStyle, ByVal wDebelOkvir As String)
		' --------------------------------------------------------------------
		' generira unikatni stilovi od stilovi za sekoja kolona
		' --------------------------------------------------------------------
		Dim wUpperBound_RazlicniStili As Integer
		Dim cKolonaStil As KoloniStyle
		Dim i As Integer

		wUpperBound_RazlicniStili = -1
		ReDim acRazlicniStilovi(wUpperBound_RazlicniStili)

		Dim dbNumColumns As Integer = wTabelata.Columns.Count
		Dim dbNumRows As Integer = wTabelata.Rows.Count
		Dim wStyleID As String
		Dim wTipKolona As String

		Dim iNumTipNeden As Integer
		Dim iNumTipDolu As Integer
		Dim dbIndexStyle As Integer

		' Each column yields two lookups: a body style, and a bottom variant that adds the thick
		' bottom border for the last data row. Matching looks reuse an existing entry, so the list
		' only grows with new combinations.
		For i = 0 To dbNumColumns - 1 Step 1
			With wTabelata.Columns(i).ExtendedProperties
				cKolonaStil.BackBoja = Konv.ObjVoInt(wTabelata.Columns(i).ExtendedProperties("boja"))
				cKolonaStil.ImeFont = Konv.ObjVoStr(wTabelata.Columns(i).ExtendedProperties("fontime"))

				wTipKolona = Konv.ObjVoStr(wTabelata.Columns(i).ExtendedProperties("tip"))
				' Only "N" is right-aligned. "D" and "DT" take the numeric font but stay
				' left-aligned. Any other type keeps the "fontime" font.
				If (wTipKolona = "N") Then
					cKolonaStil.NumerikE = True
					cKolonaStil.ImeFont = TekProm.fontTekNum
				ElseIf (wTipKolona = "D") Then
					cKolonaStil.NumerikE = False
					cKolonaStil.ImeFont = TekProm.fontTekNum
				ElseIf (wTipKolona = "DT") Then
					cKolonaStil.NumerikE = False
					cKolonaStil.ImeFont = TekProm.fontTekNum
				Else
					cKolonaStil.NumerikE = False
				End If

				' In the body style, only the last column gets a border (a thick right one). The
				' first and middle columns have none.
				If (i = 0) Then ' prva kolona
					cKolonaStil.TopDebel = ""
					cKolonaStil.LeftDebel = ""
					cKolonaStil.BottomDebel = ""
					cKolonaStil.RightDebel = ""
				ElseIf (i = dbNumColumns - 1) Then
					cKolonaStil.TopDebel = ""
					cKolonaStil.LeftDebel = ""
					cKolonaStil.BottomDebel = ""
					cKolonaStil.RightDebel = wDebelOkvir
				Else
					cKolonaStil.TopDebel = ""
					cKolonaStil.LeftDebel = ""
					cKolonaStil.BottomDebel = ""
					cKolonaStil.RightDebel = ""
				End If

			End With

			' obezbedi unikaten stil
			' ************************
			If (GoImaStilo(cKolonaStil, acRazlicniStilovi, wUpperBound_RazlicniStili, iNumTipNeden) = False) Then
				' Appends a new look with ID "s" plus 100 plus its position, so the first is
				' "s100" and the third "s102".
				wUpperBound_RazlicniStili = wUpperBound_RazlicniStili + 1
				ReDim Preserve acRazlicniStilovi(wUpperBound_RazlicniStili)
				wStyleID = "s" & (100 + wUpperBound_RazlicniStili).ToString()
				cKolonaStil.IdStyle = wStyleID
				acRazlicniStilovi(wUpperBound_RazlicniStili) = cKolonaStil
				iNumTipNeden = wUpperBound_RazlicniStili
			Else
				wStyleID = acRazlicniStilovi(iNumTipNeden).IdStyle
			End If

			' Example for three same-looking columns: column 0 gets s100 (index 5) and bottom s101
			' (index 6), column 1 reuses 5 and 6, and the last column adds s102 and s103 (indexes
			' 7 and 8) for its right border.
			dbIndexStyle = wBase + iNumTipNeden
			' Assigning by key replaces any value left by an earlier export of the same
			' DataTable.
			wTabelata.Columns(i).ExtendedProperties("stilindex") = dbIndexStyle
			' ***********************************

			' obezbedi unikaten stil - dolu
			cKolonaStil.BottomDebel = wDebelOkvir
			' The bottom variant is the body look plus the bottom border. It is searched and added
			' exactly like the body style.
			iNumTipDolu = 0
			If (GoImaStilo(cKolonaStil, acRazlicniStilovi, wUpperBound_RazlicniStili, iNumTipDolu) = False) Then
				wUpperBound_RazlicniStili = wUpperBound_RazlicniStili + 1
				ReDim Preserve acRazlicniStilovi(wUpperBound_RazlicniStili)
				wStyleID = "s" & (100 + wUpperBound_RazlicniStili).ToString()
				cKolonaStil.IdStyle = wStyleID
				acRazlicniStilovi(wUpperBound_RazlicniStili) = cKolonaStil
				iNumTipDolu = wUpperBound_RazlicniStili
			Else
				wStyleID = acRazlicniStilovi(iNumTipDolu).IdStyle
			End If

			dbIndexStyle = wBase + iNumTipDolu
			wTabelata.Columns(i).ExtendedProperties("stilinddolu") = dbIndexStyle
			' ***********************************

		Next

	End Sub

	Private Shared Function GoImaStilo(ByVal cRazlicenStil As KoloniStyle, ByVal acRazlicniStilovi() As KoloniStyle, ByVal wUB_Stil As Integer, _
			ByRef wKadeE As Integer) As Boolean
		Dim i As Integer
		Dim idxTO As Integer

		' Linear search over entries 0 to wUB_Stil. With an upper bound of -1 the loop does not
		' run and the result is False.
		For i = 0 To wUB_Stil Step 1
			idxTO = i
			If (acRazlicniStilovi(idxTO).NumerikE <> cRazlicenStil.NumerikE) Then
				Continue For
			End If
			If (acRazlicniStilovi(idxTO).ImeFont <> cRazlicenStil.ImeFont) Then
				Continue For
			End If
			If (acRazlicniStilovi(idxTO).BackBoja <> cRazlicenStil.BackBoja) Then
				Continue For
			End If
			If (acRazlicniStilovi(idxTO).TopDebel <> cRazlicenStil.TopDebel) Then
				Continue For
			End If
			If (acRazlicniStilovi(idxTO).LeftDebel <> cRazlicenStil.LeftDebel) Then
				Continue For
			End If
			If (acRazlicniStilovi(idxTO).BottomDebel <> cRazlicenStil.BottomDebel) Then
				Continue For
			End If
			If (acRazlicniStilovi(idxTO).RightDebel <> cRazlicenStil.RightDebel) Then
				Continue For
			End If

			' Returns the first match. wKadeE is left unchanged when nothing matches.
			wKadeE = i
			Return True
		Next

		Return False
	End Function

	Private Shared Sub DodajPodatocniRedovi(ByVal wOOG As OpenOffGen, ByVal wTabelata As DataTable, ByRef ArrNaslovi As ArrayList, _
			ByVal LevoGore As String, ByVal LevoDolu As String, ByVal Naslov As String, ByVal DesnoDolu As String)

		Dim dbNumColumns As Integer = wTabelata.Columns.Count
		Dim dbNumRows As Integer = wTabelata.Rows.Count
		Dim wOpis As String
		Dim i As Integer
		Dim j As Integer

		' The table is declared with the full column and row counts of the DataTable.
		wOOG.NovTable(dbNumColumns.ToString(), dbNumRows.ToString(), "15")
		Dim lnKoefIskor As Decimal = 1
		Dim aKoloniKarakteristiki() As KoloniKarakteristiki

		' One entry per column, indexed like the DataTable columns and like ArrNaslovi.
		ReDim aKoloniKarakteristiki(dbNumColumns - 1)
		For i = 0 To dbNumColumns - 1
			j = i
			aKoloniKarakteristiki(j).Sirina = Konv.ObjVoDec(wTabelata.Columns(i).ExtendedProperties("sirina"))
			aKoloniKarakteristiki(j).cBoja = Konv.ObjVoStr(wTabelata.Columns(i).ExtendedProperties("cboja"))
			aKoloniKarakteristiki(j).iBoja = Konv.ObjVoInt(wTabelata.Columns(i).ExtendedProperties("boja"))
			aKoloniKarakteristiki(j).FormatStr = Konv.ObjVoStr(wTabelata.Columns(i).ExtendedProperties("formatstr"))
			' Numeric columns with no "formatstr" fall back to two decimals.
			If (aKoloniKarakteristiki(j).FormatStr = "") Then
				aKoloniKarakteristiki(j).FormatStr = "0.00"
			End If
			aKoloniKarakteristiki(j).ImeFont = Konv.ObjVoStr(wTabelata.Columns(i).ExtendedProperties("fontime"))
			aKoloniKarakteristiki(j).TipNaKolona = Konv.ObjVoStr(wTabelata.Columns(i).ExtendedProperties("tip"))

			' The width is scaled by lnKoefIskor (1 here), rounded to 2 decimals and written with
			' a dot whatever the culture. For example, 12.3456 gives "12.35" and 10 gives "10".
			Dim wIsK As Decimal = Math.Round(lnKoefIskor * aKoloniKarakteristiki(j).Sirina, 2)
			wOpis = wIsK.ToString("0.##", System.Globalization.CultureInfo.InvariantCulture)

			aKoloniKarakteristiki(j).IndexStyle = Konv.ObjVoInt(wTabelata.Columns(i).ExtendedProperties("stilindex"))
			wOOG.DodajKolona(wOpis, aKoloniKarakteristiki(j).IndexStyle)
			Dim idxDolu As Integer = Konv.ObjVoInt(wTabelata.Columns(i).ExtendedProperties("stilinddolu"))
			' Resolves the bottom-row style index stored by OdrediRazlicniStilovi into the style
			' ID that the last data row uses.
			aKoloniKarakteristiki(j).IdStyleDolu = wOOG.IdStyleZaIndex(idxDolu)
		Next

		Dim wNKolLGore As Integer
		Dim wNKolLDolu As Integer
		Dim j1 As Integer

		' The left texts span the first half of the columns and the right text spans the rest. For
		' example, 5 columns give 2 on the left and 3 on the right. The merge argument is the span
		' minus one. A single column goes to the left texts only.
		wNKolLGore = Math.Max(1, dbNumColumns \ 2)
		wNKolLDolu = dbNumColumns - wNKolLGore

		' Three title rows of heights 17, 30 and 50. The middle row holds the title merged across
		' all columns in the large centred s81 style.
		wOOG.DodajNovRed_Visina("17")
		wOOG.DodajCell_Text_Merge(LevoGore, (wNKolLGore - 1).ToString(), "s80")
		wOOG.ZatvoriTekRed()

		wOOG.DodajNovRed_Visina("30")
		wOOG.DodajCell_Text_Merge(Naslov, (dbNumColumns - 1).ToString(), "s81")
		wOOG.ZatvoriTekRed()

		wOOG.DodajNovRed_Visina("50")
		wOOG.DodajCell_Text_Merge(LevoDolu, (wNKolLGore - 1).ToString(), "s80")
		' Skipped when no columns remain for the right text, for example in a one-column table.
		If (wNKolLDolu > 0) Then
			wOOG.DodajCell_Text_Merge(DesnoDolu, (wNKolLDolu - 1).ToString(), "s80")
		End If
		wOOG.ZatvoriTekRed()

		' -------------------------------------------
		' slog gi naslovite
		' -------------------------------------------

		wOOG.DodajNovRed()
		' ArrNaslovi must hold at least one caption per column. Numeric columns get the
		' right-aligned header s91, and all others get s90.
		For j1 = 0 To dbNumColumns - 1
			If (aKoloniKarakteristiki(j1).TipNaKolona = "N") Then
				wOOG.DodajCell_Text(Konv.ObjVoStr(ArrNaslovi(j1)), "s91")
			Else
				wOOG.DodajCell_Text(Konv.ObjVoStr(ArrNaslovi(j1)), "s90")
			End If
		Next
		wOOG.ZatvoriTekRed()

		' -------------------------------------------
		' slog gi podatocnite redovi 
		' -------------------------------------------
		Dim wIdStyle As String
		Dim lcTipKolona As String
		Dim lnNum As Decimal
		Dim ldDat As Date
		Dim dlDef As Date = Konv.DefDatum
		Dim llNija As Boolean
		Dim lcBlanko As String = ""
		Dim wRow As DataRow

		For i = 0 To dbNumRows - 1 Step 1
			wOOG.DodajNovRed()
			wRow = wTabelata.Rows(i)
			For j = 0 To dbNumColumns - 1 Step 1
				wIdStyle = ""
				' Only the last data row passes an explicit style, the bottom-border variant.
				' Every other row passes an empty ID.
				If (i = dbNumRows - 1) Then
					wIdStyle = aKoloniKarakteristiki(j).IdStyleDolu
				End If

				lcTipKolona = aKoloniKarakteristiki(j).TipNaKolona
				If (lcTipKolona = "N") Then
					lnNum = Konv.ObjVoDec(wRow(j))
					' A numeric value of 0 is written as an empty text cell rather than a number.
					If (lnNum = 0) Then
						wOOG.DodajCell_Text(lcBlanko, wIdStyle)
					Else
						wOOG.DodajCell_Number(lnNum, aKoloniKarakteristiki(j).FormatStr, wIdStyle)
					End If
				ElseIf (lcTipKolona = "D") Then
					ldDat = Konv.ObjVoDate(wRow(j))
					' A date equal to Konv.DefDatum marks a missing value and is written as an
					' empty text cell.
					llNija = (ldDat = dlDef)
					If (llNija = True) Then
						wOOG.DodajCell_Text(lcBlanko, wIdStyle)
					Else
						wOOG.DodajCell_Date(ldDat, "dd.MM.yyyy", wIdStyle)
					End If
				ElseIf (lcTipKolona = "DT") Then
					ldDat = Konv.ObjVoDate(wRow(j))
					llNija = (ldDat = dlDef)
					If (llNija = True) Then
						wOOG.DodajCell_Text(lcBlanko, wIdStyle)
					Else
						wOOG.DodajCell_Date(ldDat, "dd.MM.yyyy HH:mm:ss", wIdStyle)
					End If
				Else
					' Columns of any other type are written as text using their string conversion.
					wOOG.DodajCell_Text(Konv.ObjVoStr(wRow(j)), wIdStyle)
				End If
			Next
			wRow = Nothing
			wOOG.ZatvoriTekRed()
		Next

		wOOG.ZatvoriTekTable()

	End Sub

	Public Shared Function DaliImaOpenOfficeNaPC(ByRef wPatekata As String) As Boolean

		Dim EsteInstalirano As Boolean = False
		Dim VlezenReg As Microsoft.Win32.RegistryKey
		Dim izraz As RegularExpressions.Regex
		Dim ime As String
		Dim site As Microsoft.Win32.RegistryKey = Nothing
		Dim PatekaKade As String

		PatekaKade = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall"
		VlezenReg = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(PatekaKade, False)

		' OpenOffice.org  3.1.1
		izraz = New System.Text.RegularExpressions.Regex("OpenOffice.org", RegularExpressions.RegexOptions.IgnoreCase)
		wPatekata = ""

		'Get the key under Uninstall
		ime = ""
		' Checks every subkey of the Uninstall key and stops at the first whose DisplayName
		' matches the pattern, case-insensitively. The unescaped dot in the pattern matches any
		' character.
		For Each ime In VlezenReg.GetSubKeyNames()
			Try
				site = VlezenReg.OpenSubKey(ime)

				If (izraz.IsMatch(Konv.ObjVoStr(site.GetValue("DisplayName")))) Then
					' Returns True even when InstallLocation is missing. In that case the path
					' stays empty, and ExportVoOpenOff treats that as not found.
					wPatekata = "" & Konv.ObjVoStr(site.GetValue("InstallLocation"))
					EsteInstalirano = True
					Exit For
				End If

			Catch e As Exception
				'Ignore & continue

			Finally
				' Runs after a match, a skipped subkey or an ignored error alike, so every opened
				' subkey is closed and a stale handle is not closed twice.
				If (site IsNot Nothing) Then site.Close()
				site = Nothing
			End Try
		Next

		VlezenReg.Close()

		Return EsteInstalirano

	End Function

End Class
