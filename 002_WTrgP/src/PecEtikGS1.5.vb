Imports System.Web.UI.Page
Imports WTrgP.BarCode.Barcode

Partial Public Class PecEtikGS1
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Builds a single label record from the arguments once GS1Barkod has decoded, then passes
    ''' KolkuEtik to PecatiOpst.
    ''' </summary>
    Public Sub New( _
    ByVal VoForma As EkranOpst, _
    ByVal SifArt As String, ByVal ImeArt As String, ByVal GS1Barkod As String, ByVal Lotbr As String, ByVal RokUpotreba As String, _
    ByVal KolkuEtik As Integer, ByVal Kolic As Decimal, ByVal ImeFajl As String)
        MyBase.New()
        bVoForm = VoForma
        bImeFajl = ImeFajl
        Dim Ana As BarAnalizaGS1.ZapisGS1
        Dim IsprZpt As String = ""
        ' On a decoding failure only the message is shown: KojTekstEtiketa is not rebuilt and
        ' nothing is printed. bVoForm and bImeFajl have already been set above, so they keep the
        ' passed values either way.
        If BarAnalizaGS1.DekodirajBarKod(GS1Barkod, Ana, IsprZpt) = False Then
            Msg.Kazi("gr-format-GS128")
        Else
            ' ReDim without Preserve discards any earlier content and leaves exactly one record at
            ' index 0, the only one this constructor fills.
            ReDim KojTekstEtiketa(0)
            ' This local hides the field iBrojac of the same name, so the field keeps its value.
            Dim iBrojac As Integer = 0
            KojTekstEtiketa(iBrojac).bSifra = SifArt
            KojTekstEtiketa(iBrojac).bIme = ImeArt
            KojTekstEtiketa(iBrojac).bBarkod = GS1Barkod
            ' IsprZpt starts empty, and whatever it holds after the decoding call is what gets
            ' kept as the display text.
            KojTekstEtiketa(iBrojac).bBarkodPrik = IsprZpt
            ' The "0.###" format drops trailing zeros and rounds to three decimals, using the
            ' current culture's decimal separator. For example, 12.50 becomes "12.5", 3 becomes
            ' "3" and 1.23456 becomes "1.235".
            KojTekstEtiketa(iBrojac).bCount = Kolic.ToString("0.###")
            KojTekstEtiketa(iBrojac).bBatch = Lotbr
            If RokUpotreba.Trim.Length = 6 Then
                ' The six characters are read as three two-digit pairs and printed in reverse pair
                ' order, joined with dots. For example, "250131" becomes "31.01.25". Any other
                ' trimmed length leaves bBestBefore unset.
                KojTekstEtiketa(iBrojac).bBestBefore = RokUpotreba.Substring(4, 2) & "." & RokUpotreba.Substring(2, 2) & "." & RokUpotreba.Substring(0, 2)
            End If
            ' A negative count builds the record without printing, while zero is still passed on
            ' to PecatiOpst.
            If KolkuEtik >= 0 Then
                PecatiOpst(KolkuEtik)
            End If
        End If
    End Sub

#End Region

    Private pd As New Printing.PrintDocument()

    '-----------------------------------------------------------------------------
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
    New Integer() {102, 1, 4, 6, 1, 8, 3}}

    '-----------------------------------------------------------------------------
    'The data characters

    ReadOnly sKarakteri As String = " !" & Chr(34) & "#$%&'()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~"
    '---------------------------------------------------------------------------------
    '  StartA, StartB and StartC are special characters
    '  (start of data for different code sets). Their bar
    '  code coding is defined in the arrays below.
    '  Stop and Term are special (stop code and termination
    '  bar at the end), and their bar code representation
    '  is defined here.
    '------------------------------------------------------
    Dim aStartA() As Integer = {103, 1, 2, 4, 1, 9, 1}
    ''' <summary>
    ''' As in aStartA, the first element is the symbol value, and it matches the index of the same
    ''' start pattern in Code_B.
    ''' </summary>
    Dim aStartB() As Integer = {104, 1, 2, 4, 1, 7, 1}
    Dim aStartC() As Integer = {105, 1, 2, 4, 1, 7, 3}
    ''' <summary>
    ''' The first element here is 0 rather than a symbol value, unlike the start rows, which carry
    ''' 103 to 105.
    ''' </summary>
    Dim aStop() As Integer = {0, 1, 2, 6, 3, 10, 1}
    Dim aTerm() As Integer = {0, 1, 2, 0, 0, 0, 0}
    ''' <summary>
    ''' These two rows repeat aSiteCode rows 100 and 99 exactly, so a change to one must be made in
    ''' the other as well.
    ''' </summary>
    Dim aShiftB() As Integer = {100, 1, 1, 3, 4, 8, 3}
    Dim aShiftC() As Integer = {99, 1, 1, 3, 3, 7, 4}
    ''' <summary>
    ''' Each entry is a 7-module pattern indexed by digit 0 to 9. Right_Hand is the bitwise
    ''' complement of LeftHand_Odd, and LeftHand_Even is Right_Hand reversed. For digit 0 that gives
    ''' "0001101", "1110010" and "0100111", so the three arrays must be edited together.
    ''' </summary>
    ReadOnly LeftHand_Odd() As String = {"0001101", "0011001", "0010011", "0111101", "0100011", "0110001", "0101111", "0111011", "0110111", "0001011"}
    ReadOnly LeftHand_Even() As String = {"0100111", "0110011", "0011011", "0100001", "0011101", "0111001", "0000101", "0010001", "0001001", "0010111"}
    ReadOnly Right_Hand() As String = {"1110010", "1100110", "1101100", "1000010", "1011100", "1001110", "1010000", "1000100", "1001000", "1110100"}
    ''' <summary>
    ''' Indexed by a leading digit. Each of the six letters picks LeftHand_Odd (O) or LeftHand_Even
    ''' (E) for one of the six left-hand digits; for example, leading digit 1 gives "OOEOEE".
    ''' </summary>
    ReadOnly Parity() As String = {"OOOOOO", "OOEOEE", "OOEEOE", "OOEEEO", "OEOOEE", "OEEOOE", "OEEEOO", "OEOEOE", "OEOEEO", "OEEOEO"}
    ''' <summary>
    ''' Code_B holds 106 patterns of 11 modules each, indexed by symbol value 0 to 105. Entries 103,
    ''' 104 and 105 are the start patterns whose values aStartA, aStartB and aStartC carry in their
    ''' first element. The stop pattern is not in this array.
    ''' </summary>
    ReadOnly Code_B() As String = {"11011001100", "11001101100", "11001100110", "10010011000", "10010001100", _
"10001001100", "10011001000", "10011000100", "10001100100", "11001001000", _
"11001000100", "11000100100", "10110011100", "10011011100", "10011001110", _
"10111001100", "10011101100", "10011100110", "11001110010", "11001011100", _
"11001001110", "11011100100", "11001110100", "11101101110", "11101001100", _
"11100101100", "11100100110", "11101100100", "11100110100", "11100110010", _
"11011011000", "11011000110", "11000110110", "10100011000", "10001011000", _
"10001000110", "10110001000", "10001101000", "10001100010", "11010001000", _
"11000101000", "11000100010", "10110111000", "10110001110", "10001101110", _
"10111011000", "10111000110", "10001110110", "11101110110", "11010001110", _
"11000101110", "11011101000", "11011100010", "11011101110", "11101011000", _
"11101000110", "11100010110", "11101101000", "11101100010", "11100011010", _
"11101111010", "11001000010", "11110001010", "10100110000", "10100001100", _
"10010110000", "10010000110", "10000101100", "10000100110", "10110010000", _
"10110000100", "10011010000", "10011000010", "10000110100", "10000110010", _
"11000010010", "11001010000", "11110111010", "11000010100", "10001111010", _
"10100111100", "10010111100", "10010011110", "10111100100", "10011110100", _
"10011110010", "11110100100", "11110010100", "11110010010", "11011011110", _
"11011110110", "11110110110", "10101111000", "10100011110", "10001011110", _
"10111101000", "10111100010", "11110101000", "11110100010", "10111011110", _
"10111101110", "11101011110", "11110101110", "11010000100", "11010010000", _
"11010011100"}

    Dim TopMarg As Single = 0
    Dim LogoPec As String = "N"
    Dim LogoX As Single = 0
    Dim LogoY As Single = 0
    Dim LogoSir As Single = 24
    Dim LogoVis As Single = 24
    Dim ImePec As String = "D"
    Dim ImeX As Single = 5
    Dim ImeY As Single = 2
    Dim ImeRectW As Single = 250
    Dim ImeRectH As Single = 40
    Dim BarKodPec As String = "D"
    Dim BarKodX As Single = 10
    Dim BarKodY As Single = 65
    Dim ItemCodePec As String = "D"
    Dim ItemCodeX As Single = 5
    Dim ItemCodeY As Single = 2
    Dim ItemCodeRectW As Single = 250
    Dim ItemCodeRectH As Single = 40
    Dim ContentPec As String = "D"
    Dim ContentX As Single = 5
    Dim ContentY As Single = 2
    Dim ContentRectW As Single = 250
    Dim ContentRectH As Single = 40
    Dim CountLineX1 As Single = 5
    Dim CountLineX2 As Single = 5
    Dim CountLineY1 As Single = 2
    Dim CountLineY2 As Single = 2
    Dim CountPec As String = "D"
    Dim CountX As Single = 5
    Dim CountY As Single = 2
    Dim CountRectW As Single = 250
    Dim CountRectH As Single = 40

    Dim BatchPec As String = "D"
    Dim BatchX As Single = 5
    Dim BatchY As Single = 2
    Dim BatchRectW As Single = 250
    Dim BatchRectH As Single = 40

    Dim BBeforePec As String = "D"
    Dim BBeforeX As Single = 5
    Dim BBeforeY As Single = 2
    Dim BBeforeRectW As Single = 250
    Dim BBeforeRectH As Single = 40

    Dim FirmaPec As String = "D"
    Dim FirmaX As Single = 5
    Dim FirmaY As Single = 2

    Dim SifraPec As String = "D"
    Dim SifraX As Single = 5
    Dim SifraY As Single = 2
    Dim SifraRectW As Single = 250
    Dim SifraRectH As Single = 40

    Dim RodenoVoPec As String = "D"
    Dim RodenoVoX As Single = 5
    Dim RodenoVoY As Single = 2
    Dim RodenoVoRectW As Single = 250
    Dim RodenoVoRectH As Single = 40

    Dim OdgledanoVoPec As String = "D"
    Dim OdgledanoVoX As Single = 5
    Dim OdgledanoVoY As Single = 2
    Dim OdgledanoVoRectW As Single = 250
    Dim OdgledanoVoRectH As Single = 40

    Dim ZaklanoVoPec As String = "D"
    Dim ZaklanoVoX As Single = 5
    Dim ZaklanoVoY As Single = 2
    Dim ZaklanoVoRectW As Single = 250
    Dim ZaklanoVoRectH As Single = 40

    Dim DatKolenjePec As String = "D"
    Dim DatKolenjeX As Single = 5
    Dim DatKolenjeY As Single = 2
    Dim DatKolenjeRectW As Single = 250
    Dim DatKolenjeRectH As Single = 40

    Dim DaSeCuvaDoPec As String = "D"
    Dim DaSeCuvaDoX As Single = 5
    Dim DaSeCuvaDoY As Single = 2
    Dim DaSeCuvaDoRectW As Single = 250
    Dim DaSeCuvaDoRectH As Single = 40

    Dim RasecenoVoPec As String = "D"
    Dim RasecenoVoX As Single = 5
    Dim RasecenoVoY As Single = 2
    Dim RasecenoVoRectW As Single = 250
    Dim RasecenoVoRectH As Single = 40

    Dim DatRasekuvPec As String = "D"
    Dim DatRasekuvX As Single = 5
    Dim DatRasekuvY As Single = 2
    Dim DatRasekuvRectW As Single = 250
    Dim DatRasekuvRectH As Single = 40

    Dim UvoznikPec As String = "D"
    Dim UvoznikX As Single = 5
    Dim UvoznikY As Single = 2
    Dim UvoznikRectW As Single = 250
    Dim UvoznikRectH As Single = 40

    Dim ProizPakuvPec As String = "D"
    Dim ProizPakuvX As Single = 5
    Dim ProizPakuvY As Single = 2
    Dim ProizPakuvRectW As Single = 250
    Dim ProizPakuvRectH As Single = 40

    Dim MegOznakaPec As String = "D"
    Dim MegOznakaX As Single = 5
    Dim MegOznakaY As Single = 2
    Dim MegOznakaRectW As Single = 250
    Dim MegOznakaRectH As Single = 40

    Dim DatPecatenjePec As String = "N"
    Dim DatPecatenjeX As Single = 5
    Dim DatPecatenjeY As Single = 2
    Dim DatPecatenjeRectW As Single = 250
    Dim DatPecatenjeRectH As Single = 40

    Dim OrgEdPec As String = "N"
    Dim OrgEdX As Single = 5
    Dim OrgEdY As Single = 2
    Dim OrgEdRectW As Single = 250
    Dim OrgEdRectH As Single = 40

    Dim DatRagjanjePec As String = "D"
    Dim DatRagjanjeX As Single = 5
    Dim DatRagjanjeY As Single = 2
    Dim DatRagjanjeRectW As Single = 250
    Dim DatRagjanjeRectH As Single = 40

    Dim RasaPec As String = "N"
    Dim RasaX As Single = 5
    Dim RasaY As Single = 2
    Dim RasaRectW As Single = 250
    Dim RasaRectH As Single = 40

    Dim BrMarkPec As String = "N"
    Dim BrMarkX As Single = 5
    Dim BrMarkY As Single = 2
    Dim BrMarkRectW As Single = 250
    Dim BrMarkRectH As Single = 40

    Dim BrZdrSertPec As String = "N"
    Dim BrZdrSertX As Single = 5
    Dim BrZdrSertY As Single = 2
    Dim BrZdrSertRectW As Single = 250
    Dim BrZdrSertRectH As Single = 40

    Dim LotPec As String = "N"
    Dim LotX As Single = 5
    Dim LotY As Single = 2
    Dim LotRectW As Single = 250
    Dim LotRectH As Single = 40

    Dim SSCCOznPec As String = "D"
    Dim SSCCOznX As Single = 5
    Dim SSCCOznY As Single = 2
    Dim SSCCOznRectW As Single = 500
    Dim SSCCOznRectH As Single = 20

    Dim SSCCPec As String = "N"
    Dim SSCCX As Single = 10
    Dim SSCCY As Single = 230

End Class
