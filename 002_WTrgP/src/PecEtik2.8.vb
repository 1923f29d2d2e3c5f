Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports System.Math
Imports System.Drawing.Drawing2D
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class PecEtik2
    Inherits System.Windows.Forms.Form

    '-----НОВО
    Dim pd As New PrintDocument

    ''' <summary>
    ''' Rows 0 to 102 in order, and the first number of each row equals the row index, so a symbol
    ''' value can index the row directly. The start symbols 103 to 105 are kept in separate arrays
    ''' below.
    ''' </summary>
    Dim aSiteCode As Integer()() = New Integer(102)() _
        {New Integer() {0, 1, 2, 4, 2, 8, 2}, _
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
         New Integer() {102, 1, 4, 6, 1, 8, 3}}
    Dim aStartA As Integer() = New Integer(6) {103, 1, 2, 4, 1, 9, 1} 'Code 128 Start Symbol For Code A
    Dim aStartB As Integer() = New Integer(6) {104, 1, 2, 4, 1, 7, 1} 'Code 128 Start Symbol For Code B
    Dim aStartC As Integer() = New Integer(6) {105, 1, 2, 4, 1, 7, 3} 'Code 128 Start Symbol For Code C
    Dim aStop As Integer() = New Integer(6) {0, 1, 2, 6, 3, 10, 1} 'Code 128 Stop Symbol
    Dim aTerm As Integer() = New Integer(6) {0, 1, 2, 0, 0, 0, 0} 'Code 128 Terminator
    ''' <summary>
    ''' Same numbers as row 100 of aSiteCode.
    ''' </summary>
    Dim aShiftB As Integer() = New Integer(6) {100, 1, 1, 3, 4, 8, 3} 'Code 128 Shift B (Change to code set B for one symbol only)
    ''' <summary>
    ''' Same numbers as row 99 of aSiteCode.
    ''' </summary>
    Dim aShiftC As Integer() = New Integer(6) {99, 1, 1, 3, 3, 7, 4} 'Code 128 Shift C (Change to code set C for one symbol only)
    ''' <summary>
    ''' Seven modules per digit, indexed by the digit value. Digit 3 in the odd set is "0111101".
    ''' </summary>
    Dim LeftHand_Odd As String() = New String(9) {"0001101", "0011001", "0010011", "0111101", "0100011", _
        "0110001", "0101111", "0111011", "0110111", "0001011"}
    ''' <summary>
    ''' Each even left-hand pattern is the right-hand pattern for the same digit read backwards. For
    ''' 0, "1110010" reversed is "0100111".
    ''' </summary>
    Dim LeftHand_Even As String() = New String(9) {"0100111", "0110011", "0011011", "0100001", "0011101", _
        "0111001", "0000101", "0010001", "0001001", "0010111"}
    ''' <summary>
    ''' Each right-hand pattern is the bit-inverse of the odd left-hand pattern for the same digit,
    ''' "0001101" against "1110010" for 0. Both tables must be changed together.
    ''' </summary>
    Dim Right_Hand As String() = New String(9) {"1110010", "1100110", "1101100", "1000010", "1011100", _
        "1001110", "1010000", "1000100", "1001000", "1110100"}
    ''' <summary>
    ''' EAN-13 encodes the first digit only through which of the six left-hand digits use the odd
    ''' (O) or even (E) table. First digit 5 gives "OEEOOE", so the second digit uses the odd table
    ''' and the third the even table. First digit 0 uses the odd table for all six, which matches
    ''' EAN-8 and UPC-A style left halves.
    ''' </summary>
    Dim Parity As String() = New String(9) {"OOOOOO", "OOEOEE", "OOEEOE", "OOEEEO", "OEOOEE", _
        "OEEOOE", "OEEEOO", "OEOEOE", "OEOEEO", "OEEOEO"}
    ''' <summary>
    ''' Code 128 bar patterns for values 0 to 105, in value order, eleven modules each, where 1 is a
    ''' bar module and 0 a space. Entries 103, 104 and 105 are the start symbols for sets A, B and
    ''' C, and the stop symbol is not in this table. The patterns are the same in every code set, so
    ''' the index is the symbol value whatever set is active.
    ''' </summary>
    Dim Code_B As String() = New String(105) {"11011001100", "11001101100", "11001100110", "10010011000", "10010001100", "10001001100", "10011001000", "10011000100", "10001100100", _
        "11001001000", "11001000100", "11000100100", "10110011100", "10011011100", "10011001110", "10111001100", "10011101100", "10011100110", "11001110010", "11001011100", _
        "11001001110", "11011100100", "11001110100", "11101101110", "11101001100", "11100101100", "11100100110", "11101100100", "11100110100", "11100110010", "11011011000", "11011000110", _
        "11000110110", "10100011000", "10001011000", "10001000110", "10110001000", "10001101000", "10001100010", "11010001000", "11000101000", "11000100010", "10110111000", "10110001110", _
        "10001101110", "10111011000", "10111000110", "10001110110", "11101110110", "11010001110", "11000101110", "11011101000", "11011100010", "11011101110", "11101011000", "11101000110", _
        "11100010110", "11101101000", "11101100010", "11100011010", "11101111010", "11001000010", "11110001010", "10100110000", "10100001100", "10010110000", "10010000110", "10000101100", _
        "10000100110", "10110010000", "10110000100", "10011010000", "10011000010", "10000110100", "10000110010", "11000010010", "11001010000", "11110111010", "11000010100", "10001111010", _
        "10100111100", "10010111100", "10010011110", "10111100100", "10011110100", "10011110010", "11110100100", "11110010100", "11110010010", "11011011110", "11011110110", "11110110110", _
        "10101111000", "10100011110", "10001011110", "10111101000", "10111100010", "11110101000", "11110100010", "10111011110", "10111101110", "11101011110", "11110101110", "11010000100", _
        "11010010000", "11010011100"}

    ''---------------------------------------------------------------------------
    Dim sPrinter As String = "", sOrientation As String = "P", sPaperSize As String = "" 'Форма
    Dim TopMarg As Single = 0, LeftMarg As Single = 0, BrEtikHor As Integer = 1, BrEtikVert As Integer = 1
    Dim EtikHorOff As Single = 0, EtikVertOff As Single = 0

    '------------ Snimeni vrednosti sto odnesuvaat na etiketestana ----------------------------------------------
    Dim LogoPec As String = "N", LogoFile As String = "N", LogoX As Single = 0, LogoY As Single = 0, LogoSir As Single = 0, LogoVis As Single = 0
    Dim ImePec As String = "D", ImeX As Single = 2, ImeY As Single = 2, ImeRectW As Single = 60, ImeRectH As Single = 10, ImeAlligneH As String = "L", ImeAlligneV As String = "T", ImePecRamka As String = "N", ImeFont As String = "Mac C Swiss", ImeGFont As Integer = 12, ImeSFont As String = "R" 'Ime Na artirul
    Dim CenaPec As String = "D", CenaX As Single = 2, CenaY As Single = 10, CenaRectW As Single = 60, CenaRectH As Single = 20, CenaAlligneH As String = "R", CenaAlligneV As String = "T", CenaPecRamka As String = "N", CenaFont As String = "Tahoma", CenaGFont As Integer = 24, CenaSFont As String = "B", CenaFormat As String = "", CenaValuta As String = "den." 'Maloprodajna cena
    Dim DeklPec As String = "D", DeklX As Single = 2, DeklY As Single = 10, DeklRectW As Single = 60, DeklRectH As Single = 15, DeklAlligneH As String = "L", DeklAlligneV As String = "B", DeklPecRamka As String = "N", DeklFont As String = "Mac C Swiss", DeklGFont As Integer = 7, DeklSFont As String = "R" 'Deklaracija na artikalot
    Dim SlTextPec As String = "N", SlTextX As Single = 0, SlTextY As Single = 0, SlTextRectW As Single = 0, SlTextRectH As Single = 0, SlTextAlligneH As String = "L", SlTextAlligneV As String = "T", SlTextPecRamka As String = "N", SlTextFont As String = "Mac C Swiss", SlTextGFont As Integer = 7, SlTextSFont As String = "R" 'Sliven tekst
    Dim SifArtPec As String = "D", SifArtX As Single = 50, SifArtY As Single = 22, SifArtFont As String = "Tahoma", SifArtGFont As Integer = 7, SifArtSFont As String = "R" 'Sifra na artikal
    Dim BarKodPec As String = "D", BarKodX As Single = 5, BarKodY As Single = 17, PecBarKod1Kar As String = "N", BarKod1KarX As Single = 5, BarKod1KarY As Single = 17, GFontBarKod As Integer = 18, BarKodTip As String = "E13", SirinaBar As Single = 1, VisinaBar As Single = 20, BarKodBroj As String = "D", BarKodZavrti As Integer = 0 'Barkod
    Dim BarKod13Pec As String = "D", BarKod13X As Single = 5, BarKod13Y As Single = 17 'Barkod za 5-13 cifri soodveten na barkodot vo bazata za EAN13 barkod
    Dim Dekl2Pec As String = "D", Dekl2X As Single = 2, Dekl2Y As Single = 10, Dekl2RectW As Single = 60, Dekl2RectH As Single = 15, Dekl2AlligneH As String = "L", Dekl2AlligneV As String = "B", Dekl2PecRamka As String = "N", Dekl2Font As String = "Mac C Swiss", Dekl2GFont As Integer = 7, Dekl2SFont As String = "R"  'Deklaracija na artikalot 2-ri tekst
    '---------------- LOKACII i prav agol
    Dim PecZWOddelno As String = "N", LokacXYX As Single = 0, LokacXYY As Single = 0, LokacZX As Single = 0, LokacZY As Single = 0, LokacWX As Single = 0, LokacWY As Single = 0, PravVisina As Single = 0, PravSirina As Single = 0, GFontLokacXY As Integer = 40, GFontLokacZW As Integer = 18
    '----------------------------------
    '----------------------- Celen tekst na deklaracija. Vo sprotivno se zema od tabelata deklaracii ----------
    Dim GoleminaPec As String = "N", GoleminaX As Single = 2, GoleminaY As Single = 10, GoleminaRectW As Single = 60, GoleminaRectH As Single = 15, GoleminaAlligneH As String = "L", GoleminaAlligneV As String = "B", GoleminaPecRamka As String = "N", GoleminaFont As String = "Mac C Swiss", GoleminaGFont As Integer = 7, GoleminaSFont As String = "R"  'Deklaracija na artikalot, ako sliditekst e prevelik
    '----------------------------------------------------------------------------------------------------------
    ''-------------------------------------------------------------------------------------------------------------------

    Dim iBrEtikHor As Integer = 0, iBrEtikVert As Integer = 0
    Dim bStampacCombo As String = "", bImeFajl As String

    ''' <summary>
    ''' Decodes SpecOzn as a GS1 barcode, loads the article and its group, and builds a single label
    ''' record. It then prints KolkuEtik labels. A negative KolkuEtik builds the record without
    ''' printing.
    ''' </summary>
    Sub New(ByVal VoForma As EkranOpst, ByVal SifArt As String, ByVal SpecOzn As String, ByVal CelTekstDekl As String, ByVal KolkuEtik As Integer, ByVal DzabeParam As DaNe, ByVal LotKolic As String, ByVal ImeFajl As String)

        Dim ZapisGS1 As BarAnalizaGS1.ZapisGS1
        Dim BazaPodg As BazaPodgrupi
        Dim BazaArt As BazaArtikl
        Dim MsgGreska As Greski
        Dim ImeArt As String
        Dim ImePodg As String = ""
        Dim Nom As String
        Dim SifPodg As String

        bVoForm = VoForma
        bKojaEtiketa = "ean128"

        Dim i As Integer

        bImeFajl = ImeFajl
        ZapisGS1 = Nothing
        Dim GreskaG5 As String = ""
        ' When decoding fails the constructor stops here. KojTekstEtiketa then stays unallocated
        ' and nothing is printed, although the form object still exists.
        If BarAnalizaGS1.DekodirajBarKod(SpecOzn, ZapisGS1, GreskaG5) = False Then
            Exit Sub
        End If
        BazaArt = New BazaArtikl
        ' The name and group code are set only when the article exists. Otherwise they keep their
        ' initial values.
        If BazaArt.Podigni(SifArt, PodigniOpcii.Postoecki, MsgGreska) = True Then
            ImeArt = BazaArt.ImeArt.Trim
            Nom = BazaArt.Nom
            SifPodg = BazaArt.Sifra_podg
        End If
        BazaPodg = New BazaPodgrupi
        If BazaPodg.Podigni(SifPodg, PodigniOpcii.Postoecki, MsgGreska) = True Then
            SifPodg = BazaPodg.ImePodGr.Trim
        End If

        ' Only one record, index 0, is built, so all copies printed from this form carry the same
        ' text.
        ReDim KojTekstEtiketa(0)
        i = 0
        KojTekstEtiketa(i).bImeArt = ImeArt
        KojTekstEtiketa(i).bSif_bar = SpecOzn

        If ZapisGS1.Identif_Art <> "" Then
            ' Only a 13-character identifier is used. Its first 12 characters are kept, which is
            ' the EAN-13 length without its check digit. Any other length leaves bSif_bar2 unset.
            If Len(ZapisGS1.Identif_Art) = 13 Then
                KojTekstEtiketa(i).bSif_bar2 = Mid(ZapisGS1.Identif_Art, 1, 12)
            End If
        End If

        KojTekstEtiketa(i).bImePodg = GreskaG5
        KojTekstEtiketa(i).bDeklArt = CelTekstDekl
        ' In this form bImeArt2 carries the lot and quantity text and bCena carries the net
        ' weight, not a name or a price.
        KojTekstEtiketa(i).bImeArt2 = LotKolic
        KojTekstEtiketa(i).bCena = ZapisGS1.NetoTezina
        ' The GS1 date is taken as YYMMDD and rewritten as DD.MM.YY by swapping the first and last
        ' pairs. A value of any other length leaves bDatRok unset.
        If ZapisGS1.RokTraenje.Trim.Length = 6 Then
            KojTekstEtiketa(i).bDatRok = ZapisGS1.RokTraenje.Substring(4, 2) & "." & ZapisGS1.RokTraenje.Substring(2, 2) & "." & ZapisGS1.RokTraenje.Substring(0, 2)
        End If

        ' Zero is passed on to PecatiOpst unchanged. Only negative counts skip printing.
        If KolkuEtik >= 0 Then
            PecatiOpst(KolkuEtik)
        End If
    End Sub
End Class
