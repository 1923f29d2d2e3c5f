Partial Public Class PecEtikNov : Inherits System.Windows.Forms.Form
	Dim PaperOrient As String = "P"
	Dim ProcitajKonfig As New Zemi
	Dim bKojaEtiketa As String = ""
	Dim i As Integer

	''' <summary>
	''' Each row holds seven values and begins with its own index, so aSiteCode(n)(0) = n for n from
	''' 0 to 102. aStartA, aStartB and aStartC continue that numbering with 103, 104 and 105. Keep
	''' rows in this order if any are added.
	''' The first column of every row equals that row's own index, from 0 to 102, so a row can be
	''' found either by value or by position. Keep this true when adding or reordering rows.
	''' Each row holds a symbol value in element 0, followed by three bar offset/width pairs as read
	''' by PecElement.
	''' The bound 102 gives 103 rows, so the initializer must list exactly 103 rows or the
	''' declaration will not compile. The first value of each row equals its row index, from 0 to
	''' 102.
	''' There is one row per Code 128 symbol value, and each row's first entry equals its index (0
	''' to 102), so aSiteCode(n)(0) = n. Lookups by value depend on keeping the rows in this order.
	''' Every row has seven entries, and the start, stop, term and shift rows below keep the same
	''' shape.
	''' Lookup table of 103 rows with seven integers each. The first integer of every row equals the
	''' row's own index, 0 to 102, so a row can be fetched directly by that value. Keep the rows in
	''' order and do not insert or remove any.
	''' Every row has 7 integers, and its first integer equals its index, 0 to 102. The rows must
	''' stay in this order because the first value identifies the row.
	''' Each row starts with its own position, 0 to 102, so aSiteCode(n)(0) = n. Keep the rows in
	''' order; a lookup by value relies on this.
	''' Each row holds seven integers, and its first value equals the row's own index, 0 to 102. The
	''' sequence continues at 103 to 105 in aStartA, aStartB and aStartC below, so keep the rows in
	''' order if any are edited.
	''' Code 128 table with one row per symbol value from 0 to 102. The first number in each row
	''' equals its index, so a lookup by value and a lookup by position agree. The 103 rows cover
	''' every possible modulo-103 check character.
	''' </summary>
	Dim aSiteCode()() As Integer = { _
				New Integer() {0, 1, 2, 4, 2, 8, 2}, _
				New Integer() {1, 1, 2, 5, 2, 8, 2}, _
				New Integer() {2, 1, 2, 5, 2, 9, 2}, _
				New Integer() {3, 1, 1, 4, 1, 7, 2}, _
				New Integer() {4, 1, 1, 4, 1, 8, 2}, _
				New Integer() {5, 1, 1, 5, 1, 8, 2}, _
				New Integer() {6, 1, 1, 4, 2, 8, 1}, _
				New Integer() {7, 1, 1, 4, 2, 9, 1}, _
				New Integer() {8, 1, 1, 5, 2, 9, 1}, _
				New Integer() {9, 1, 2, 5, 1, 8, 1}, _
				New Integer() {10, 1, 2, 5, 1, 9, 1}, _
				New Integer() {11, 1, 2, 6, 1, 9, 1}, _
				New Integer() {12, 1, 1, 3, 2, 7, 3}, _
				New Integer() {13, 1, 1, 4, 2, 7, 3}, _
				New Integer() {14, 1, 1, 4, 2, 8, 3}, _
				New Integer() {15, 1, 1, 3, 3, 8, 2}, _
				New Integer() {16, 1, 1, 4, 3, 8, 2}, _
				New Integer() {17, 1, 1, 4, 3, 9, 2}, _
				New Integer() {18, 1, 2, 5, 3, 10, 1}, _
				New Integer() {19, 1, 2, 5, 1, 7, 3}, _
				New Integer() {20, 1, 2, 5, 1, 8, 3}, _
				New Integer() {21, 1, 2, 4, 3, 9, 1}, _
				New Integer() {22, 1, 2, 5, 3, 9, 1}, _
				New Integer() {23, 1, 3, 5, 2, 8, 3}, _
				New Integer() {24, 1, 3, 5, 1, 8, 2}, _
				New Integer() {25, 1, 3, 6, 1, 8, 2}, _
				New Integer() {26, 1, 3, 6, 1, 9, 2}, _
				New Integer() {27, 1, 3, 5, 2, 9, 1}, _
				New Integer() {28, 1, 3, 6, 2, 9, 1}, _
				New Integer() {29, 1, 3, 6, 2, 10, 1}, _
				New Integer() {30, 1, 2, 4, 2, 7, 2}, _
				New Integer() {31, 1, 2, 4, 2, 9, 2}, _
				New Integer() {32, 1, 2, 6, 2, 9, 2}, _
				New Integer() {33, 1, 1, 3, 1, 7, 2}, _
				New Integer() {34, 1, 1, 5, 1, 7, 2}, _
				New Integer() {35, 1, 1, 5, 1, 9, 2}, _
				New Integer() {36, 1, 1, 3, 2, 8, 1}, _
				New Integer() {37, 1, 1, 5, 2, 8, 1}, _
				New Integer() {38, 1, 1, 5, 2, 10, 1}, _
				New Integer() {39, 1, 2, 4, 1, 8, 1}, _
				New Integer() {40, 1, 2, 6, 1, 8, 1}, _
				New Integer() {41, 1, 2, 6, 1, 10, 1}, _
				New Integer() {42, 1, 1, 3, 2, 6, 3}, _
				New Integer() {43, 1, 1, 3, 2, 8, 3}, _
				New Integer() {44, 1, 1, 5, 2, 8, 3}, _
				New Integer() {45, 1, 1, 3, 3, 7, 2}, _
				New Integer() {46, 1, 1, 3, 3, 9, 2}, _
				New Integer() {47, 1, 1, 5, 3, 9, 2}, _
				New Integer() {48, 1, 3, 5, 3, 9, 2}, _
				New Integer() {49, 1, 2, 4, 1, 8, 3}, _
				New Integer() {50, 1, 2, 6, 1, 8, 3}, _
				New Integer() {51, 1, 2, 4, 3, 8, 1}, _
				New Integer() {52, 1, 2, 4, 3, 10, 1}, _
				New Integer() {53, 1, 2, 4, 3, 8, 3}, _
				New Integer() {54, 1, 3, 5, 1, 7, 2}, _
				New Integer() {55, 1, 3, 5, 1, 9, 2}, _
				New Integer() {56, 1, 3, 7, 1, 9, 2}, _
				New Integer() {57, 1, 3, 5, 2, 8, 1}, _
				New Integer() {58, 1, 3, 5, 2, 10, 1}, _
				New Integer() {59, 1, 3, 7, 2, 10, 1}, _
				New Integer() {60, 1, 3, 5, 4, 10, 1}, _
				New Integer() {61, 1, 2, 5, 1, 10, 1}, _
				New Integer() {62, 1, 4, 8, 1, 10, 1}, _
				New Integer() {63, 1, 1, 3, 1, 6, 2}, _
				New Integer() {64, 1, 1, 3, 1, 8, 2}, _
				New Integer() {65, 1, 1, 4, 1, 6, 2}, _
				New Integer() {66, 1, 1, 4, 1, 9, 2}, _
				New Integer() {67, 1, 1, 6, 1, 8, 2}, _
				New Integer() {68, 1, 1, 6, 1, 9, 2}, _
				New Integer() {69, 1, 1, 3, 2, 7, 1}, _
				New Integer() {70, 1, 1, 3, 2, 9, 1}, _
				New Integer() {71, 1, 1, 4, 2, 7, 1}, _
				New Integer() {72, 1, 1, 4, 2, 10, 1}, _
				New Integer() {73, 1, 1, 6, 2, 9, 1}, _
				New Integer() {74, 1, 1, 6, 2, 10, 1}, _
				New Integer() {75, 1, 2, 7, 1, 10, 1}, _
				New Integer() {76, 1, 2, 5, 1, 7, 1}, _
				New Integer() {77, 1, 4, 6, 3, 10, 1}, _
				New Integer() {78, 1, 2, 7, 1, 9, 1}, _
				New Integer() {79, 1, 1, 5, 4, 10, 1}, _
				New Integer() {80, 1, 1, 3, 1, 6, 4}, _
				New Integer() {81, 1, 1, 4, 1, 6, 4}, _
				New Integer() {82, 1, 1, 4, 1, 7, 4}, _
				New Integer() {83, 1, 1, 3, 4, 9, 1}, _
				New Integer() {84, 1, 1, 4, 4, 9, 1}, _
				New Integer() {85, 1, 1, 4, 4, 10, 1}, _
				New Integer() {86, 1, 4, 6, 1, 9, 1}, _
				New Integer() {87, 1, 4, 7, 1, 9, 1}, _
				New Integer() {88, 1, 4, 7, 1, 10, 1}, _
				New Integer() {89, 1, 2, 4, 2, 7, 4}, _
				New Integer() {90, 1, 2, 4, 4, 9, 2}, _
				New Integer() {91, 1, 4, 6, 2, 9, 2}, _
				New Integer() {92, 1, 1, 3, 1, 5, 4}, _
				New Integer() {93, 1, 1, 3, 1, 7, 4}, _
				New Integer() {94, 1, 1, 5, 1, 7, 4}, _
				New Integer() {95, 1, 1, 3, 4, 8, 1}, _
				New Integer() {96, 1, 1, 3, 4, 10, 1}, _
				New Integer() {97, 1, 4, 6, 1, 8, 1}, _
				New Integer() {98, 1, 4, 6, 1, 10, 1}, _
				New Integer() {99, 1, 1, 3, 3, 7, 4}, _
				New Integer() {100, 1, 1, 3, 4, 8, 3}, _
				New Integer() {101, 1, 3, 5, 1, 7, 4}, _
				New Integer() {102, 1, 4, 6, 1, 8, 3} _
			}

	''' <summary>
	''' The first values 103, 104 and 105 carry on the numbering of aSiteCode past its last row,
	''' 102.
	''' </summary>
	Dim aStartA() As Integer = {103, 1, 2, 4, 1, 9, 1}
	Dim aStartB() As Integer = {104, 1, 2, 4, 1, 7, 1}
	Dim aStartC() As Integer = {105, 1, 2, 4, 1, 7, 3}
	Dim aStop() As Integer = {0, 1, 2, 6, 3, 10, 1}
	''' <summary>
	''' The last four values are zero, unlike every other row in these tables.
	''' </summary>
	Dim aTerm() As Integer = {0, 1, 2, 0, 0, 0, 0}
	''' <summary>
	''' Identical to row 100 of aSiteCode, so a change to one must be made in the other as well.
	''' </summary>
	Dim aShiftB() As Integer = {100, 1, 1, 3, 4, 8, 3}



	''' <summary>
	''' Holds 106 patterns of 11 characters each. That is the 103 rows of aSiteCode plus the three
	''' start rows below, so the counts must stay in step.
	''' There are 106 patterns, indices 0 to 105, matching the 0 to 105 numbering of aSiteCode and
	''' the start rows. Every pattern is 11 characters of 0 and 1, so any added or changed entry
	''' must keep that length.
	''' These are eleven-character module patterns indexed by Code 128 symbol value, 106 entries
	''' covering 0 to 105. The last three (103, 104, 105) are the Start A, Start B and Start C
	''' patterns. There is no entry for the stop value 106, so Code_B(106) throws
	''' IndexOutOfRangeException.
	''' One 11-character bar/space pattern per Code 128 value, indexed in the same order as the
	''' values.
	''' Every entry is 11 characters of "1" and "0". The position in the array is the value the
	''' pattern belongs to, so entries must not be reordered.
	''' There are 106 patterns, at positions 0 to 105, each exactly 11 characters long. This matches
	''' the index range covered by aSiteCode together with aStartA, aStartB and aStartC.
	''' There are 106 patterns, indexes 0 to 105, and each is 11 characters long. Indexes 103 to 105
	''' line up with the numbers in the start rows above.
	''' Eleven-module patterns indexed by Code 128 symbol value, with 106 entries from 0 to 105. The
	''' last three match the start values in aStartA, aStartB and aStartC. The same patterns serve
	''' sets A, B and C, and only the mapping from value to character differs between sets.
	''' </summary>
	Dim Code_B() As String = { _
	 "11011001100", _
	 "11001101100", _
	 "11001100110", _
	 "10010011000", _
	 "10010001100", _
	 "10001001100", _
	 "10011001000", _
	 "10011000100", _
	 "10001100100", _
	 "11001001000", _
	 "11001000100", _
	 "11000100100", _
	 "10110011100", _
	 "10011011100", _
	 "10011001110", _
	 "10111001100", _
	 "10011101100", _
	 "10011100110", _
	 "11001110010", _
	 "11001011100", _
	 "11001001110", _
	 "11011100100", _
	 "11001110100", _
	 "11101101110", _
	 "11101001100", _
	 "11100101100", _
	 "11100100110", _
	 "11101100100", _
	 "11100110100", _
	 "11100110010", _
	 "11011011000", _
	 "11011000110", _
	 "11000110110", _
	 "10100011000", _
	 "10001011000", _
	 "10001000110", _
	 "10110001000", _
	 "10001101000", _
	 "10001100010", _
	 "11010001000", _
	 "11000101000", _
	 "11000100010", _
	 "10110111000", _
	 "10110001110", _
	 "10001101110", _
	 "10111011000", _
	 "10111000110", _
	 "10001110110", _
	 "11101110110", _
	 "11010001110", _
	 "11000101110", _
	 "11011101000", _
	 "11011100010", _
	 "11011101110", _
	 "11101011000", _
	 "11101000110", _
	 "11100010110", _
	 "11101101000", _
	 "11101100010", _
	 "11100011010", _
	 "11101111010", _
	 "11001000010", _
	 "11110001010", _
	 "10100110000", _
	 "10100001100", _
	 "10010110000", _
	 "10010000110", _
	 "10000101100", _
	 "10000100110", _
	 "10110010000", _
	 "10110000100", _
	 "10011010000", _
	 "10011000010", _
	 "10000110100", _
	 "10000110010", _
	 "11000010010", _
	 "11001010000", _
	 "11110111010", _
	 "11000010100", _
	 "10001111010", _
	 "10100111100", _
	 "10010111100", _
	 "10010011110", _
	 "10111100100", _
	 "10011110100", _
	 "10011110010", _
	 "11110100100", _
	 "11110010100", _
	 "11110010010", _
	 "11011011110", _
	 "11011110110", _
	 "11110110110", _
	 "10101111000", _
	 "10100011110", _
	 "10001011110", _
	 "10111101000", _
	 "10111100010", _
	 "11110101000", _
	 "11110100010", _
	 "10111011110", _
	 "10111101110", _
	 "11101011110", _
	 "11110101110", _
	 "11010000100", _
	 "11010010000", _
	 "11010011100"}

#Region "Deklarirani promenlivi"
	Public sOrientation As String = "P"
	Public sPaperSize As String = ""
	Public LeftMarg As Single = 0
	Public BrEtikVert As Integer = 1
	Public EtikVertOff As Single = 0
	'Logo
	Public LogoPec As String = "N"
	Public LogoFile As String = ""
	Public LogoY As Single = 0
	Public LogoSir As Single = 24
	Public LogoVis As Single = 24
	'Ime
	Public ImePec As String = "D"
	Public ImeY As Single = 2
	Public ImeRectW As Single = 250
	Public ImeRectH As Single = 40
	Public ImeAlligneV As String = "T"
	Public ImePecRamka As String = "N"
	Public ImeFont As String = "Mac C Swiss"
	Public ImeGFont As Single = 9
	Public ImeSFont As String = "R"
	'Cena
	Public CenaPec As String = "D"
	Public DenariY As Single = 25
	Public DenariRectW As Single = 200
	Public DenariRectH As Single = 40
	Public DenariAlligneV As String = "T"
	Public DenariFont As String = "Tahoma"
	Public DenariGFont As Integer = 22
	Public DenariSFont As String = "B"
	Public OdvoiPariVal As String = "N"
	Public ValutaPrikDali As String = ""
	Public PariY As Single = 20
	Public PariRectW As Single = 60
	Public PariRectH As Single = 80
	Public PariAlligneV As String = "T"
	Public PariFont As String = "Tahoma"
	Public PariGFont As Integer = 12
	Public PariSFont As String = "B"
	Public ValutaY As Single = 20
	Public ValutaRectW As Single = 60
	Public ValutaRectH As Single = 80
	Public ValutaAlligneV As String = "T"
	Public ValutaFont As String = "Tahoma"
	Public ValutaGFont As Integer = 12
	Public ValutaSFont As String = "B"
	Public CenaDecimali As Integer = 2
	''' <summary>
	''' This format groups thousands and always shows two decimals and at least one integer digit.
	''' For example, 1234.5 becomes "1,234.50" and 0.5 becomes "0.50", with separators following the
	''' current culture.
	''' </summary>
	Public CenaFormat As String = "###,###,###0.00"
	'Deklaracija
	Public DeklPec As String = "N"
	Public DeklY As Single = 40
	Public DeklRectW As Single = 220
	Public DeklRectH As Single = 40
	Public DeklAlligneV As String = "B"
	Public DeklPecRamka As String = "N"
	Public DeklFont As String = "Mac C Swiss"
	Public DeklGFont As Single = 7
	Public DeklSFont As String = "R"
	'Sifra na artikal
	Public SifArtPec As String = "D"
	Public SifArtY As Single = 90
	Public SifArtFont As String = "Tahoma"
	Public SifArtGFont As Integer = 7
	Public SifArtSFont As String = "R"
	'Bar Kod
	Public BarKodPec As String = "D"
	Public BarKodY As Single = 65
	Public GFontBarKod As Integer = 7
	Public BarKodTip As String = ""
	Public VisinaBar As Single = 20
	Public BarKodBroj As String = "D"
	'Nabavna cena
	Public StCenaPec As String = "N"
	Public StCenaY As Single = 10
	Public StCenaRectW As Single = 200
	Public StCenaRectH As Single = 30
	Public StCenaAlligneV As String = "T"
	Public StCenaPecRamka As String = "N"
	Public StCenaFont As String = "Tahoma"
	Public StCenaGFont As Integer = 10
	Public StCenaSFont As String = "S"
	Public StCenaFormat As String = "###,###,###0.00"
	'Podatok za firma
	Public FirmaPec As String = "N"
	Public FirmaY As Single = 2
	Public FirmaFont As String = "Mac C Swiss"
	Public FirmaGFont As Integer = 9
	Public FirmaSFont As String = "B"
	Public TekstPec As String = "N"
	Public TekstY As Single = 10
	Public TekstRectW As Single = 200
	Public TekstRectH As Single = 30
	Public TekstAlligneV As String = "T"
	Public TekstPecRamka As String = "N"
	Public TekstFont As String = "Tahoma"
	Public TekstGFont As Integer = 10
	Public TekstSFont As String = "S"
	Public TekstPred As String = ""
	' Podgrupa
	Public PodgPec As String = "N"
	Public PodgY As Single = 10
	Public PodgRectW As Single = 200
	Public PodgRectH As Single = 30
	Public PodgAlligneV As String = "T"
	Public PodgPecRamka As String = "N"
	Public PodgFont As String = "Tahoma"
	Public PodgGFont As Integer = 10
	Public PodgSFont As String = "S"
	'Logo 2
	Public Logo2Pec As String = "N"
	Public Logo2File As String = ""
	Public Logo2Y As Single = 0
	Public Logo2Sir As Single = 24
	Public Logo2Vis As Single = 24
	Public Podelba3Pec As String = "N"
	Public Podelba3Y As Single = 10
	Public Podelba3RectW As Single = 200
	Public Podelba3RectH As Single = 30
	Public Podelba3AlligneV As String = "T"
	Public Podelba3PecRamka As String = "N"
	Public Podelba3Font As String = "Tahoma"
	Public Podelba3GFont As Integer = 10
	Public Podelba3SFont As String = "S"
	Public TekstPred3 As String = ""
	Public Podelba4Pec As String = "N"
	Public Podelba4Y As Single = 10
	Public Podelba4RectW As Single = 200
	Public Podelba4RectH As Single = 40
	Public Podelba4AlligneV As String = "T"
	Public Podelba4PecRamka As String = "N"
	Public Podelba4Font As String = "Tahoma"
	Public Podelba4GFont As Integer = 10
	Public Podelba4SFont As String = "S"
	Public TekstPred4 As String = ""
	' Rok na trajna sostojba
	Public RokSpecPec As String = "N"
	Public RokSpecY As Single = 10
	Public RokSpecRectW As Single = 200
	Public RokSpecRectH As Single = 40
	Public RokSpecAlligneV As String = "T"
	Public RokSpecPecRamka As String = "N"
	Public RokSpecFont As String = "Tahoma"
	Public RokSpecGFont As Integer = 10
	Public RokSpecSFont As String = "S"
	Public RokSpecTekstPo As String = ""
	Public RokNeogr As String = ""
	'Sifra na kupuvac
	Public SifKupPec As String = "N"
	Public SifKupY As Single = 10
	Public SifKupRectW As Single = 200
	Public SifKupRectH As Single = 40
	Public SifKupAlligneV As String = "T"
	Public SifKupPecRamka As String = "N"
	Public SifKupFont As String = "Tahoma"
	Public SifKupGFont As Integer = 10
	Public SifKupSFont As String = "S"
	Public SifKupTekstPred As String = ""
	'Sifra na dokument
	Public BrDokPec As String = "N"
	Public BrDokPecY As Single = 55
	Public BrDokPecFont As String = "Tahoma"
	Public BrDokPecGFont As Integer = 12
	Public BrDokPecSFont As String = "S"
	Public BrDokPecVrednost As String = ""
	Public iBrojac As Integer = 0
	Public iBrojacDosegaVkupno As Integer = 0
	Public bBrojacEtik As Integer = 1
	Public iBrEtikHor As Integer = 0
	Public iBrEtikVert As Integer = 0
	'Dopolnitelni Linijii na karticki podatoci 
	Public LinKup1Pec As String = "N"
	Public LinKup1Y As Single = 10
	Public LinKup1RectW As Single = 200
	Public LinKup1RectH As Single = 30
	Public LinKup1AlligneV As String = "T"
	Public LinKup1PecRamka As String = "N"
	Public LinKup1Font As String = "Tahoma"
	Public LinKup1GFont As Integer = 10
	Public LinKup1SFont As String = "S"
	Public LinKup2Pec As String = "N"
	Public LinKup2Y As Single = 10
	Public LinKup2RectW As Single = 200
	Public LinKup2RectH As Single = 30
	Public LinKup2AlligneV As String = "T"
	Public LinKup2PecRamka As String = "N"
	Public LinKup2Font As String = "Tahoma"
	Public LinKup2GFont As Integer = 10
	Public LinKup2SFont As String = "S"
	Public LinKup3Pec As String = "N"
	Public LinKup3Y As Single = 10
	Public LinKup3RectW As Single = 200
	Public LinKup3RectH As Single = 30
	Public LinKup3AlligneV As String = "T"
	Public LinKup3PecRamka As String = "N"
	Public LinKup3Font As String = "Tahoma"
	Public LinKup3GFont As Integer = 10
	Public LinKup3SFont As String = "S"
	Public LinKup4Pec As String = "N"
	Public LinKup4Y As Single = 10
	Public LinKup4RectW As Single = 200
	Public LinKup4RectH As Single = 30
	Public LinKup4AlligneV As String = "T"
	Public LinKup4PecRamka As String = "N"
	Public LinKup4Font As String = "Tahoma"
	Public LinKup4GFont As Integer = 10
	Public LinKup4SFont As String = "S"
	Public LinKup5Pec As String = "N"
	Public LinKup5Y As Single = 10
	Public LinKup5RectW As Single = 200
	Public LinKup5RectH As Single = 30
	Public LinKup5AlligneV As String = "T"
	Public LinKup5PecRamka As String = "N"
	Public LinKup5Font As String = "Tahoma"
	Public LinKup5GFont As Integer = 10
	Public LinKup5SFont As String = "S"
	Public LinFir1Pec As String = "N"
	Public LinFir1Y As Single = 10
	Public LinFir1RectW As Single = 200
	Public LinFir1RectH As Single = 30
	Public LinFir1AlligneV As String = "T"
	Public LinFir1PecRamka As String = "N"
	Public LinFir1Font As String = "Tahoma"
	Public LinFir1GFont As Integer = 10
	Public LinFir1SFont As String = "S"
	Public LinFir2Pec As String = "N"
	Public LinFir2Y As Single = 10
	Public LinFir2RectW As Single = 200
	Public LinFir2RectH As Single = 30
	Public LinFir2AlligneV As String = "T"
	Public LinFir2PecRamka As String = "N"
	Public LinFir2Font As String = "Tahoma"
	Public LinFir2GFont As Integer = 10
	Public LinFir2SFont As String = "S"
	Public LinFir3Pec As String = "N"
	Public LinFir3Y As Single = 10
	Public LinFir3RectW As Single = 200
	Public LinFir3RectH As Single = 30
	Public LinFir3AlligneV As String = "T"
	Public LinFir3PecRamka As String = "N"
	Public LinFir3Font As String = "Tahoma"
	Public LinFir3GFont As Integer = 10
	Public LinFir3SFont As String = "S"
	Public LinFir4Pec As String = "N"
	Public LinFir4Y As Single = 10
	Public LinFir4RectW As Single = 200
	Public LinFir4RectH As Single = 30
	Public LinFir4AlligneV As String = "T"
	Public LinFir4PecRamka As String = "N"
	Public LinFir4Font As String = "Tahoma"
	Public LinFir4GFont As Integer = 10
	Public LinFir4SFont As String = "S"
	Public LinFir5Pec As String = "N"
	Public LinFir5Y As Single = 10
	Public LinFir5RectW As Single = 200
	Public LinFir5RectH As Single = 30
	Public LinFir5AlligneV As String = "T"
	Public LinFir5PecRamka As String = "N"
	Public LinFir5Font As String = "Tahoma"
	Public LinFir5GFont As Integer = 10
	Public LinFir5SFont As String = "S"
	'Neto masa

	Public NetoPec As String = "N"
	Public NetoY As Single = 10
	Public NetoRectW As Single = 200
	Public NetoRectH As Single = 30
	Public NetoAlligneV As String = "T"
	Public NetoPecRamka As String = "N"
	Public NetoFont As String = "Tahoma"
	Public NetoGFont As Integer = 10
	Public NetoSFont As String = "S"
	'Bruto masa
	Public BrutoPec As String = "N"
	Public BrutoY As Single = 10
	Public BrutoRectW As Single = 200
	Public BrutoRectH As Single = 30
	Public BrutoAlligneV As String = "T"
	Public BrutoPecRamka As String = "N"
	Public BrutoFont As String = "Tahoma"
	Public BrutoGFont As Integer = 10
	Public BrutoSFont As String = "S"
	'Broj na kutija
	Public BrKutijaPec As String = "N"
	Public BrKutijaY As Single = 10
	Public BrKutijaRectW As Single = 200
	Public BrKutijaRectH As Single = 30
	Public BrKutijaAlligneV As String = "T"
	Public BrKutijaPecRamka As String = "N"
	Public BrKutijaFont As String = "Tahoma"
	Public BrKutijaGFont As Integer = 10
	Public BrKutijaSFont As String = "S"
	'ECena
	Public ECenaPec As String = "N"
	Public EDenariY As Single = 25
	Public EDenariRectW As Single = 200
	Public EDenariRectH As Single = 40
	Public EDenariAlligneV As String = "T"
	Public EDenariFont As String = "Tahoma"
	Public EDenariGFont As Integer = 22
	Public EDenariSFont As String = "B"
	Public EOdvoiPariVal As String = "N"
	Public EValutaPrikDali As String = ""
	Public EPariY As Single = 20
	Public EPariRectW As Single = 60
	Public EPariRectH As Single = 80
	Public EPariAlligneV As String = "T"
	Public EPariFont As String = "Tahoma"
	Public EPariGFont As Integer = 12
	Public EPariSFont As String = "B"
	Public EValutaY As Single = 20
	Public EValutaRectW As Single = 60
	Public EValutaRectH As Single = 80
	Public EValutaAlligneV As String = "T"
	Public EValutaFont As String = "Tahoma"
	Public EValutaGFont As Integer = 12
	Public EValutaSFont As String = "B"
	Public ECenaDecimali As Integer = 2
	Public ECenaFormat As String = "###,###,###0.00"
	'Tezina     
	Public TezinaPec As String = "N"
	Public TezinaY As Single = 10
	Public TezinaRectW As Single = 200
	Public TezinaRectH As Single = 30
	Public TezinaAlligneV As String = "T"
	Public TezinaPecRamka As String = "N"
	Public TezinaFont As String = "Tahoma"
	Public TezinaGFont As Integer = 10
	Public TezinaSFont As String = "S"
	Public TezinaFormat As String = "###,###,###0.000"
	Public Kurs As Decimal = 0
	Public DodajPakDekl As String = ""
	Dim bSifKup As String = ""
	Dim bImePrinter As String = ""
#End Region
	''' <summary>
	''' The field initializer reads TekParam.ImePret once, when the form is created and before the
	''' constructor body runs. Later changes to TekParam are not seen by this form.
	''' </summary>
	Dim bImePret As String = TekParam.ImePret.Trim
	''' <summary>
	''' Runs sp_IzvRazlCeni with the given filters and builds one KojTekstEtiketa entry per label to
	''' print. It then calls PecatiOpst(brEtik) when at least one entry exists. The organisational
	''' unit and the difference code are required, and all other filters may be empty.
	''' </summary>
	Public Sub New(ByVal VoForma As EkranOpst, ByVal SifOrgEd As String, ByVal DatOd As String, ByVal DatDo As String, ByVal ArtikalOd As String, ByVal ArtikalDo As String, _
	ByVal Komintent As String, ByVal Podreduv As Podreduvanje, ByVal Grupa As String, ByVal Podgrupa As String, _
	ByVal Lokacija As String, ByVal KojaPromena As String, ByVal ZgNam As ZgolemNamal, ByVal Danok As DaNe, _
	ByVal brEtik As Integer, ByVal KolicRazlOdO As DaNe, ByVal ImeFajl As String, ByVal OrigDok As String, ByVal OrigBrOd As String, _
	ByVal OrigBrDo As String, ByVal SamoAkcProd As DaNe, ByVal ImePrinter As String, ByVal wKurs As Decimal)

		Dim nazKomanda As String = "sp_IzvRazlCeni"
		Dim sPodreduv As String = "S"
		Dim sZGG As String = "Z"
		Dim sDanok As String = "D"
		Dim sSamoAkcProd As String = "N"
		Const SoStavki As String = "D"
		Dim bNov As Boolean
		Dim bPomBrojac As Integer
		Dim bBrojac, bKol As Integer
		Dim bKol1 As Double
		Dim ZemiAltI As String


		bVoForm = VoForma
		ZemiAltI = TekParam.ZemiStr("PecAltIme")
		Kurs = wKurs
		' Validation runs before any query. An early Exit Sub still returns a constructed form
		' with no labels collected. Kurs, bVoForm and ZemiAltI are already set by then.
		If SifOrgEd = "" Then
			Msg.Por("VnOrgEd") : Exit Sub
		End If

		' The difference code is checked trimmed because it is always sent as @Sifra_Razl, while
		' every other filter may be empty. It is sent untrimmed.
		If KojaPromena.Trim = "" Then
			MessageBox.Show("Odberete sifra na razlika!")
			Exit Sub
		End If

		bImeFajl = ImeFajl
		bImePrinter = ImePrinter
		' A blank upper bound takes the lower bound, so giving only a start code selects that
		' single item. When both are empty, both are sent as NULL.
		If ArtikalDo.Trim = "" Then ArtikalDo = ArtikalOd

		If SamoAkcProd = DaNe.Da Then sSamoAkcProd = "D"
		sPodreduv = "S"

		' Namaluvanje maps to "N" and Zgolemuvanje to "Z". ZgolNamal maps to "", which is sent as
		' NULL for @ZgolNam. Any other value keeps the default "Z".
		If ZgNam = ZgolemNamal.Namaluvanje Then
			sZGG = "N"
		ElseIf ZgNam = ZgolemNamal.Zgolemuvanje Then
			sZGG = "Z"
		ElseIf ZgNam = ZgolemNamal.ZgolNamal Then
			sZGG = ""
		End If

		' Values other than Da or Ne keep the default "D".
		If Danok = DaNe.Da Then
			sDanok = "D"
		ElseIf Danok = DaNe.Ne Then
			sDanok = "N"
		End If

		Dim RazCeni As New System.Data.SqlClient.SqlCommand
		With RazCeni
			.Connection = cn
			.CommandType = CommandType.StoredProcedure
			.CommandText = nazKomanda
			.Parameters.Clear()
			.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_OE", Konv.TxtVoInt16(SifOrgEd)))
			.Parameters.Add(New System.Data.SqlClient.SqlParameter("@KoiOE", DBNull.Value))
			If DatOd <> "" Then
				' Convert.ToDateTime parses with the current culture and throws FormatException
				' for text it cannot read. Only an empty string is sent as NULL.
				.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
				.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Do", Convert.ToDateTime(DatOd)))
			Else
				.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Od", DBNull.Value))
				.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Do", DBNull.Value))
			End If
			' Each optional filter from here on goes to the procedure as DBNull when its text is
			' empty. The check is on the untrimmed text, so a value made only of blanks is sent as
			' it is, not as NULL.
			If ArtikalOd = "" Then
				.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Art_Od", DBNull.Value))
			Else
				.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Art_Od", ArtikalOd))
			End If
			If ArtikalDo = "" Then
				.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Art_Do", DBNull.Value))
			Else
				.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Art_Do", ArtikalDo))
			End If
			If Komintent = "" Then
				.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Kup", DBNull.Value))
			Else
				.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Kup", Komintent))
			End If
			.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Podred", sPodreduv))
			If Grupa = "" Then
				.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value))
			Else
				.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Gr", Grupa))
			End If
			If Podgrupa = "" Then
				.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))
			Else
				.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Podg", Podgrupa))
			End If
			If Lokacija = "" Then
				.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Lokacija", DBNull.Value))
			Else
				.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Lokacija", Lokacija))
			End If

			.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Razl", KojaPromena))

			If sZGG <> "" Then
				.Parameters.Add(New System.Data.SqlClient.SqlParameter("@ZgolNam", sZGG))
			Else
				.Parameters.Add(New System.Data.SqlClient.SqlParameter("@ZgolNam", DBNull.Value))
			End If
			.Parameters.Add(New System.Data.SqlClient.SqlParameter("@SoDanok", sDanok))
			.Parameters.Add(New System.Data.SqlClient.SqlParameter("@SoStavki", SoStavki))
			If OrigDok = "" Then
				.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Orig_Dok", DBNull.Value))
			Else
				.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Orig_Dok", Konv.ObjVoInt(OrigDok)))
			End If
			If OrigBrOd = "" Then
				.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Orig_Broj_Od", DBNull.Value))
			Else
				.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Orig_Broj_Od", Konv.ObjVoInt(OrigBrOd)))
			End If
			If OrigBrDo = "" Then
				.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Orig_Broj_Do", DBNull.Value))
			Else
				.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Orig_Broj_Do", Konv.ObjVoInt(OrigBrDo)))
			End If
			.Parameters.Add(New System.Data.SqlClient.SqlParameter("@SamoAkcProd", sSamoAkcProd))
		End With

		Dim Razlika As System.Data.SqlClient.SqlDataReader = RazCeni.ExecuteReader

		bBrojac = -1 : bNov = True
		' bBrojac stays at -1 until the first label is added, and the print call after the loop
		' relies on that to detect an empty result.
		bPomBrojac = 0 : bKol = 0
		While Razlika.Read
			bNov = True
			' Abs makes a negative quantity count the same as a positive one when deciding how
			' many labels a row gets.
			bKol1 = CDbl(Math.Abs(Konv.ObjVoDec(Razlika("Kolic")))) : bKol = Konv.ObjVoInt(bKol1)
			' With KolicRazlOdO = Da, a row whose quantity is zero is skipped entirely, even
			' though brEtik above zero would otherwise have given it one label.
			If bKol1 = 0 And KolicRazlOdO = DaNe.Da Then bNov = False
			If bNov Then
				If brEtik > 0 Then
					bKol = 1
				End If

				' One entry is added per label. When brEtik is above zero, every accepted row
				' gives exactly one entry. Otherwise the count is the absolute quantity, so a row
				' with Kolic -3 gives three identical entries. When that count is 0 the loop body
				' does not run and the row adds nothing.
				For bPomBrojac = 0 To bKol - 1
					bBrojac = bBrojac + 1
					If KojTekstEtiketa Is Nothing Then
						' KojTekstEtiketa grows by one slot per label, so its upper bound always
						' equals bBrojac. If the array is left over from an earlier fill, ReDim
						' Preserve to one slot keeps only slot 0, which is overwritten at once.
						' Each Preserve copies the whole array, so the cost grows with the square
						' of the label count.
						ReDim KojTekstEtiketa(bBrojac)
					Else
						ReDim Preserve KojTekstEtiketa(bBrojac)
					End If
					With KojTekstEtiketa(bBrojac)
						.bSif_art = Konv.ObjVoStr(Razlika("Sifra_Art")).Trim
						' The barcode source depends on TekParam.KojaFirma. "TAC" always uses the
						' item code. "BIL" uses Nomen and falls back to the item code when Nomen
						' is blank. Any other value uses Nomen as it is, so the barcode can be
						' empty.
						If TekParam.KojaFirma = "TAC" Then
							.bSif_bar = .bSif_art
						ElseIf TekParam.KojaFirma = "BIL" Then
							.bSif_bar = Konv.ObjVoStr(Razlika("Nomen")).Trim
							If .bSif_bar = "" Then .bSif_bar = .bSif_art
						Else
							.bSif_bar = Konv.ObjVoStr(Razlika("Nomen")).Trim
						End If
						' UCase follows the current culture, and Trim runs after it, so
						' surrounding blanks never reach the label names.
						.bImeart = UCase(Konv.ObjVoStr(Razlika("ImeArt"))).Trim
						.bImeArt2 = UCase(Konv.ObjVoStr(Razlika("ImeArt2"))).Trim
						.bCena = Konv.ObjVoDouble(Razlika("KrajnaCena"))
						.bStaraCena = Konv.ObjVoDouble(Razlika("PocetnaCena"))
						bKol1 = Konv.ObjVoDouble(Razlika("Kolic"))
						.bDeklArt = Konv.ObjVoStr(Razlika("DeklArt")).Trim
						.bImaKomerc = Konv.ObjVoDouble(Razlika("ImaKomerc"))
						.bAltImeArt = Konv.ObjVoStr(Razlika("Alt_Ime")).Trim
						.bImePodg = Konv.ObjVoStr(Razlika("Ime_Podg")).Trim
						.bAltIme2 = Konv.ObjVoStr(Razlika("Alt_ime2")).Trim
						.bIme_3 = Konv.ObjVoStr(Razlika("Ime_3")).Trim
						.bIme_4 = Konv.ObjVoStr(Razlika("Ime_4")).Trim
						.bTekst = ""
						' BrDokPecVrednost is a single form field, not part of the label entry, so
						' every row overwrites it. After the loop it holds only the value from the
						' last row read, and that one value is what remains for printing.
						BrDokPecVrednost = Konv.ObjVoStr((Razlika("Broj_TrgKniga")))
						If TekParam.MestoPret.Trim.ToUpper = "BRCKO" Then
							BrDokPecVrednost = Konv.ObjVoStr(Razlika("Broj_Razl"))
						End If
						' ZemiAltI picks the extra text. "3" or "4" uses one name. "34" and "43"
						' join both names in that order with two spaces, so "X" and "Y" give "X
						' Y" for "34". "3/4" upper-cases both names in place and leaves bTekst
						' empty. Any other value leaves bTekst empty.
						If ZemiAltI = "3" Then
							.bTekst = UCase(.bIme_3)
						ElseIf ZemiAltI = "4" Then
							.bTekst = UCase(.bIme_4)
						ElseIf ZemiAltI = "3/4" Then
							.bIme_3 = UCase(.bIme_3)
							.bIme_4 = UCase(.bIme_4)
						ElseIf ZemiAltI = "34" Then
							.bTekst = UCase(.bIme_3 + "  " + .bIme_4)
						ElseIf ZemiAltI = "43" Then
							.bTekst = UCase(.bIme_4 + "  " + .bIme_3)
						End If

					End With
				Next
				' The cancel check runs once per row, after all of that row's entries have been
				' added. Exit While still reaches Razlika.Close, and the entries collected up to
				' that point are still printed.
				If bVoForm.SakaPrekin() Then Exit While
			End If
		End While
		' The reader holds cn while open, so without multiple active result sets no other command
		' can run on that connection. It is closed here so cn is free again before printing
		' starts.
		Razlika.Close()

		' When no row produced a label, nothing is printed and no message is shown.
		If bBrojac >= 0 Then PecatiOpst(brEtik)

	End Sub

End Class
