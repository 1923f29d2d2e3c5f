' Draws Code 128 barcodes onto a Graphics surface for label printing. Kreiraj128B turns each
' character into its Code_B bar pattern via its position in sKarakteri, adds a mod-103 check
' symbol and start and stop patterns, then passes the string of 1s and 0s to Pecati128B, which
' fills one rectangle per "1" through PecLentaSing. KreirajEAN128 instead builds a character
' string for a "Code 128" font with its own checksum and prints a caption under it.
Partial Public Class PecEtik2
	Inherits System.Windows.Forms.Form


	Private Structure TekstEtiketa
		Public bSif_art As String
		Public bImeart As String
		Public bImeArt2 As String
		Public bSif_bar As String
		Public bSif_bar2 As String
		Public bImeObj As String
		Public bCena As Double
		Public bCenaBezDDV As Double
		Public bCenaSoDDV As Double
		Public bCenaPak As Double
		Public bImaKomerc As Double
		Public bImaBroevi As Double
		Public bDDVProc As Double
		Public bDogCena As Double
		Public bMalCena As Double
		Public bGotCena As Double
		Public bSpeCena As Double
		Public bStaraCena As Double
		Public bDeklArt As String
		Public bImePodg As String
		Public bDatRok As String
		Public bEdMera As String
		Public bOrgEd As Integer
		Public bDekl2 As String
		Public bGolemina As String 'pakuvanje
	End Structure


	Private Sub Kreiraj128B(ByVal gr As Graphics, ByVal xstr As String, ByVal x As Single, ByVal y As Single, ByVal Sirina As Single, ByVal Visina As Single)
		Dim i As Integer
		Dim Param As Integer
		Dim KontrolKod As String
		Dim Code128C As String
		Dim PrivLent As String
		Dim SumKod As Integer

		If Microsoft.VisualBasic.Len(xstr) = 0 Then Exit Sub
		' 104 is the Start B value that seeds the weighted sum; each character adds its position
		' times its value, e.g. one character of value 33 gives (104+33) Mod 103 = 34, so
		' Code_B(34) becomes the check symbol.
		SumKod = 104
		For i = 1 To Len(xstr)
			PrivLent = Mid(xstr, i, 1)
			Param = InStr(sKarakteri, PrivLent)
			Code128C = Code128C & Code_B(Param - 1)
			SumKod = SumKod + (i * (Param - 1))
		Next i

		SumKod = SumKod Mod 103

		KontrolKod = Code_B(SumKod)

		Dim strBarKod As String

		' Start B pattern, data patterns, check pattern, then the stop pattern with its closing
		' bar.
		strBarKod = "11010010000" & Code128C & KontrolKod & "1100011101011"
		Pecati128B(strBarKod, gr, x, y, Sirina, Visina, xstr)
	End Sub


	Private Sub Pecati128B(ByVal strBarKod As String, ByVal gr As Graphics, ByVal x As Single, ByVal y As Single, ByVal Sirina As Single, ByVal Visina As Single, ByVal BarKodot As String)
		Dim i As Integer
		Dim PokX As Single

		' x is advanced for every module, so the left edge is kept here to start the caption under
		' the first bar.
		PokX = x
		If strBarKod.Trim = "" Then Exit Sub
		'nacrtano e za vo eden cikl!!!
		For i = 1 To Len(strBarKod)
			' Each character is one module of width Sirina; a "0" only advances x, leaving a gap.
			If Mid(strBarKod, i, 1) = "1" Then PecLentaSing(gr, x, y, Sirina, Visina)
			x = x + Sirina
		Next i

		' The human-readable text is printed below the bars only when BarKodBroj is "d", in either
		' case.
		If BarKodBroj.ToLower = "d" Then
			Using fntBroj As New Font(SifArtFont, GFontBarKod, FontStyle.Bold)
				gr.DrawString(BarKodot, fntBroj, Brushes.Black, PokX, y + Visina)
			End Using
		End If

	End Sub

	Private Sub PecLentaSing(ByVal gr As Graphics, ByVal x As Single, ByVal y As Single, ByVal Sirina As Single, ByVal Visina As Single)

		If Sirina > 0 Then gr.FillRectangle(Brushes.Black, x, y, Sirina, Visina)
	End Sub

	Private Sub KreirajEAN128(ByVal gr As Graphics, ByVal xstr As String, ByVal x As Single, ByVal y As Single, ByVal xstrZagr As String)
		Dim ean128 As String
		Dim BarKod As Integer
		Dim PreStrana As String		'Ascii(202)
		Dim SumKod As Integer
		Dim i As Integer
		Dim sTagr As String
		Dim ff As Font

		PreStrana = Chr(202)
		ean128 = ""
		If xstr.Trim = "" Then Exit Sub
		ff = New Font("Code 128", GFontBarKod, FontStyle.Regular)
		' Spaces are removed before the checksum so the weights match the characters actually
		' drawn.
		xstr = Replace(xstr, " ", "")
		SumKod = 206
		sTagr = " !" & Chr(34) & "#$%&'()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~" & Chr(0) & Chr(1) & Chr(2) & Chr(3) & Chr(4) & Chr(5) & Chr(6) & Chr(7) & Chr(8) & Chr(9) & Chr(10) & Chr(255)
		If Len(xstr) > 0 Then
			xstr = Replace(xstr, Chr(29), Chr(202))
			For i = 1 To Len(xstr)
				If (Mid(xstr, i, 1) = Chr(202)) Then
					' Group separators become Chr(202) and count as value 102; weights start at
					' i+1 because Chr(202) also leads the output string.
					SumKod = SumKod + ((i + 1) * 102)
				Else
					SumKod = SumKod + ((i + 1) * (InStr(1, sTagr, Mid(xstr, i, 1)) - 1))
				End If
			Next i
			SumKod = SumKod Mod 103
			' Check values below 95 map to character code value+32, others to value+100, e.g. 10
			' gives Chr(42) and 100 gives Chr(200).
			BarKod = Konv.ObjVoInt(IIf(SumKod < 95, SumKod + 32, SumKod + 100))
			ean128 = Chr(204) & Chr(202) & xstr & Chr(BarKod) & Chr(206)
			gr.DrawString(ean128, ff, Brushes.Black, x, y)

			Dim sizef As SizeF
			Dim height As Single

			' The measured height places the caption one unit below the drawn barcode.
			sizef = gr.MeasureString(ean128, ff)

			height = sizef.Height

			Using fntZagr As New Font("Tahoma", 7, FontStyle.Bold)
				gr.DrawString(xstrZagr, fntZagr, Brushes.Black, x + 10, y + height + 1)
			End Using

		End If
		ff.Dispose()

	End Sub
End Class
