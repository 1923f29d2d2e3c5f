Imports System.Drawing.Printing

Partial Public Class PecEtikNov
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills a one-element label list and prints from the constructor itself, so printing has
    ''' finished before the caller gets the instance back. Field initializers in this class have
    ''' already run by this point, so PecatiOpst sees every default below.
    ''' </summary>
    Public Sub New(ByVal VoForma As EkranOpst, ByVal SifArt As String, ByVal ImeArt As String, ByVal Kolic As Decimal, ByVal BarKod As String, ByVal ImeFajl As String)

        bVoForm = VoForma
        bImeFajl = ImeFajl
        ' ReDim with upper bound 0 gives exactly one element. It must come before the element
        ' assignments, because the array field starts out as Nothing.
        ReDim KojTekstEtiketa(0)
        KojTekstEtiketa(0).bSif_art = SifArt
        KojTekstEtiketa(0).bImeart = ImeArt
        ' The quantity argument is stored as the label's weight value.
        KojTekstEtiketa(0).bTezina = Kolic
        KojTekstEtiketa(0).bSif_bar = BarKod

        ' Called only after the caller's data is in place, because everything above must be set
        ' before printing starts.
        PecatiOpst(1)

    End Sub

#Region " Variables and Objects Definition"

    ''' <summary>
    ''' One PrintDocument belongs to each form instance.
    ''' </summary>
    Dim pd As New PrintDocument()

    ''' <summary>
    ''' The first column of every row equals that row's own index, from 0 to 102, so a row can be
    ''' found either by value or by position. Keep this true when adding or reordering rows.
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
    Dim aStartA() As Integer = New Integer() {103, 1, 2, 4, 1, 9, 1}
    Dim aStartB() As Integer = New Integer() {104, 1, 2, 4, 1, 7, 1}
    Dim aStartC() As Integer = New Integer() {105, 1, 2, 4, 1, 7, 3}
    Dim aStop() As Integer = New Integer() {0, 1, 2, 6, 3, 10, 1}
    ''' <summary>
    ''' The last four values are zero, unlike every other row in these tables.
    ''' </summary>
    Dim aTerm() As Integer = New Integer() {0, 1, 2, 0, 0, 0, 0}
    ''' <summary>
    ''' Identical to row 100 of aSiteCode, so a change to one must be made in the other as well.
    ''' </summary>
    Dim aShiftB() As Integer = New Integer() {100, 1, 1, 3, 4, 8, 3}

#Region " Code_A"

#End Region

    ''' <summary>
    ''' Each pattern has seven characters, one per module, and "1" marks a bar. Right_Hand and
    ''' LeftHand_Even are derived from these rows, so edit all three tables together.
    ''' </summary>
    Dim LeftHand_Odd() As String = {"0001101", _
                                    "0011001", _
                                    "0010011", _
                                    "0111101", _
                                    "0100011", _
                                    "0110001", _
                                    "0101111", _
                                    "0111011", _
                                    "0110111", _
                                    "0001011"}

    ''' <summary>
    ''' Each entry is the Right_Hand entry for the same digit read backwards. For digit 0, "1110010"
    ''' reversed gives "0100111".
    ''' </summary>
    Dim LeftHand_Even() As String = {"0100111", _
                                     "0110011", _
                                     "0011011", _
                                     "0100001", _
                                     "0011101", _
                                     "0111001", _
                                     "0000101", _
                                     "0010001", _
                                     "0001001", _
                                     "0010111"}

    ''' <summary>
    ''' Each entry is the character-by-character complement of LeftHand_Odd for the same digit. For
    ''' digit 1, "0011001" becomes "1100110". The index is the digit value, 0 to 9.
    ''' </summary>
    Dim Right_Hand() As String = {"1110010", _
                                  "1100110", _
                                  "1101100", _
                                  "1000010", _
                                  "1011100", _
                                  "1001110", _
                                  "1010000", _
                                  "1000100", _
                                  "1001000", _
                                  "1110100"}

    ''' <summary>
    ''' Indexed by the leading digit of a thirteen-digit code. The six letters pick O (LeftHand_Odd)
    ''' or E (LeftHand_Even) for the six left-half digits, in order. A leading 0 uses odd patterns
    ''' throughout.
    ''' </summary>
    Dim Parity() As String = {"OOOOOO", _
                              "OOEOEE", _
                              "OOEEOE", _
                              "OOEEEO", _
                              "OEOOEE", _
                              "OEEOOE", _
                              "OEEEOO", _
                              "OEOEOE", _
                              "OEOEEO", _
                              "OEEOEO"}

    ''' <summary>
    ''' A character's position in this string is its ASCII code minus 32. For example, "A" (65) sits
    ''' at index 33, and the doubled quote in the literal counts as one character. Only the
    ''' printable characters from space to tilde have a position here.
    ''' </summary>
    Dim sKarakteri As String = " !""#$%&'()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~"

    ''' <summary>
    ''' Holds 106 patterns of 11 characters each. That is the 103 rows of aSiteCode plus the three
    ''' start rows below, so the counts must stay in step.
    ''' </summary>
    Dim Code_B() As String = {"11011001100", _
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

    Dim sPrinter As String = "ETISYS EP-725"
    Dim TopMarg As Single = 0
    Dim BrEtikHor As Integer = 1
    Dim EtikHorOff As Single = 0

    ''' <summary>
    ''' The on/off fields in this region hold the strings "D" or "N" in their defaults. Compare
    ''' against these exact letters.
    ''' </summary>
    Dim EtikRamka As String = "N"

    Dim LogoX As Single = 0

    Dim ImeX As Single = 5
    Dim ImeAlligneH As String = "L"

    Dim DenariX As Single = 5
    Dim DenariAlligneH As String = "R"
    Dim PariPrikDali As String = ""

    Dim PariX As Single = 200
    Dim PariAlligneH As String = "L"

    Dim ValutaX As Single = 200
    Dim ValutaAlligneH As String = "L"

    Dim CenaValuta As String = "den."

    Dim DeklX As Single = 5
    Dim DeklAlligneH As String = "L"

    Dim SifArtX As Single = 210

    Dim BarKodX As Single = 10
    Dim SirinaBar As Single = 1

    Dim StCenaX As Single = 2
    Dim StCenaAlligneH As String = "R"

    Dim FirmaX As Single = 5

    Dim TekstX As Single = 2
    Dim TekstAlligneH As String = "R"

    Dim PodgX As Single = 2
    Dim PodgAlligneH As String = "R"

    Dim Logo2X As Single = 0

    Dim Podelba3X As Single = 2
    Dim Podelba3AlligneH As String = "R"

    Dim Podelba4X As Single = 2
    Dim Podelba4AlligneH As String = "R"

    Dim RokSpecX As Single = 2
    Dim RokSpecAlligneH As String = "R"
    Dim RokSpecTekstPred As String = ""

    Dim SifKupX As Single = 2
    Dim SifKupAlligneH As String = "R"

    Dim BrDokPecX As Single = 10

    Dim LinKup1X As Single = 2
    Dim LinKup1AlligneH As String = "R"

    Dim LinKup2X As Single = 2
    Dim LinKup2AlligneH As String = "R"

    Dim LinKup3X As Single = 2
    Dim LinKup3AlligneH As String = "R"

    Dim LinKup4X As Single = 2
    Dim LinKup4AlligneH As String = "R"

    Dim LinKup5X As Single = 2
    Dim LinKup5AlligneH As String = "R"

    Dim LinFir1X As Single = 2
    Dim LinFir1AlligneH As String = "R"

    Dim LinFir2X As Single = 2
    Dim LinFir2AlligneH As String = "R"

    Dim LinFir3X As Single = 2
    Dim LinFir3AlligneH As String = "R"

    Dim LinFir4X As Single = 2
    Dim LinFir4AlligneH As String = "R"

    Dim LinFir5X As Single = 2
    Dim LinFir5AlligneH As String = "R"

    Dim NetoX As Single = 2
    Dim NetoAlligneH As String = "R"

    Dim BrutoX As Single = 2
    Dim BrutoAlligneH As String = "R"

    Dim BrKutijaX As Single = 2
    Dim BrKutijaAlligneH As String = "R"

    Dim EDenariX As Single = 5
    Dim EDenariAlligneH As String = "R"
    Dim EPariPrikDali As String = ""

    Dim EPariX As Single = 200
    Dim EPariAlligneH As String = "L"

    Dim EValutaX As Single = 200
    Dim EValutaAlligneH As String = "L"

    Dim ECenaValuta As String = "eur"

    Dim TezinaX As Single = 2
    Dim TezinaAlligneH As String = "R"

#End Region

End Class
