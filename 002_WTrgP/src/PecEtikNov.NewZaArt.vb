' Builds a label-printing form for one article and, as part of construction, may already print.
' The constructor first fills the barcode tables (Code 128 module patterns and the EAN-13 digit
' and parity tables). It then resets every layout setting and label counter to a default, and
' records the default printer, the XML path and the calling form. Next it runs a stored procedure
' for the article code, storing one label entry per returned row in KojTekstEtiketa. Finally it
' calls PecatiOpst(1), only after all tables, defaults and entries are in place and only if at
' least one row was read.
Imports System.Data.SqlClient
Imports System.Drawing.Printing

Partial Public Class PecEtikNov
    Inherits System.Windows.Forms.Form

    Dim aTip()() As Integer


    Dim DosegaPecateni As Integer

    Dim VratiRokUpot As String
    Dim VratiRokProiz As String
    Dim VratiRokEgzSpec As String

    ''' <summary>
    ''' PrinterName and Paper are separate from sPrinter and bImePrinter, which the constructor
    ''' sets; Paper is a PaperKind, so until assigned it holds 0, which is PaperKind.Custom.
    ''' </summary>
    Dim PrinterName As String
    Dim Paper As PaperKind

    ''' <summary>
    ''' Besides building the form, the constructor queries the database and can start printing.
    ''' VoForma is kept in bVoForm and polled for cancellation, wSifra_Art is both the procedure
    ''' argument and the article code of every entry, wCena is copied unchanged into every entry,
    ''' and wPatekaXML is kept in bImeFajl.
    ''' </summary>
    Public Sub New(ByVal VoForma As EkranOpst, ByVal wSifra_Art As String, ByVal wCena As Double, ByVal wPatekaXML As String)
        MyBase.New()
        Dim sql As String
        Dim cmd As SqlCommand
        Dim dr As SqlDataReader

        Dim QrSpecPath As String


        ' ReDim takes upper bounds, so aSiteCode gets 103 slots (0 to 102), each start/stop/shift
        ' array gets 7, the EAN-13 tables get 10 and Code_B gets 106; ReDim also drops earlier
        ' content, so every construction rebuilds the tables from scratch.
        ReDim aSiteCode(102)
        ReDim aStartA(6)
        ReDim aStartB(6)
        ReDim aStartC(6)
        ReDim aStop(6)
        ReDim aTerm(6)
        ReDim aShiftB(6)

        ReDim LeftHand_Odd(9)
        ReDim LeftHand_Even(9)
        ReDim Right_Hand(9)
        ReDim Parity(9)

        ReDim Code_B(105)


        ' Each row is a separate seven-element array whose element 0 repeats the row index and
        ' whose element 1 is 1 in every row; the other five values are kept exactly as listed.
        aSiteCode(0) = New Integer() {0, 1, 2, 4, 2, 8, 2}
        aSiteCode(1) = New Integer() {1, 1, 2, 5, 2, 8, 2}
        aSiteCode(2) = New Integer() {2, 1, 2, 5, 2, 9, 2}
        aSiteCode(3) = New Integer() {3, 1, 1, 4, 1, 7, 2}
        aSiteCode(4) = New Integer() {4, 1, 1, 4, 1, 8, 2}
        aSiteCode(5) = New Integer() {5, 1, 1, 5, 1, 8, 2}
        aSiteCode(6) = New Integer() {6, 1, 1, 4, 2, 8, 1}
        aSiteCode(7) = New Integer() {7, 1, 1, 4, 2, 9, 1}
        aSiteCode(8) = New Integer() {8, 1, 1, 5, 2, 9, 1}
        aSiteCode(9) = New Integer() {9, 1, 2, 5, 1, 8, 1}
        aSiteCode(10) = New Integer() {10, 1, 2, 5, 1, 9, 1}
        aSiteCode(11) = New Integer() {11, 1, 2, 6, 1, 9, 1}
        aSiteCode(12) = New Integer() {12, 1, 1, 3, 2, 7, 3}
        aSiteCode(13) = New Integer() {13, 1, 1, 4, 2, 7, 3}
        aSiteCode(14) = New Integer() {14, 1, 1, 4, 2, 8, 3}
        aSiteCode(15) = New Integer() {15, 1, 1, 3, 3, 8, 2}
        aSiteCode(16) = New Integer() {16, 1, 1, 4, 3, 8, 2}
        aSiteCode(17) = New Integer() {17, 1, 1, 4, 3, 9, 2}
        aSiteCode(18) = New Integer() {18, 1, 2, 5, 3, 10, 1}
        aSiteCode(19) = New Integer() {19, 1, 2, 5, 1, 7, 3}
        aSiteCode(20) = New Integer() {20, 1, 2, 5, 1, 8, 3}
        aSiteCode(21) = New Integer() {21, 1, 2, 4, 3, 9, 1}
        aSiteCode(22) = New Integer() {22, 1, 2, 5, 3, 9, 1}
        aSiteCode(23) = New Integer() {23, 1, 3, 5, 2, 8, 3}
        aSiteCode(24) = New Integer() {24, 1, 3, 5, 1, 8, 2}
        aSiteCode(25) = New Integer() {25, 1, 3, 6, 1, 8, 2}
        aSiteCode(26) = New Integer() {26, 1, 3, 6, 1, 9, 2}
        aSiteCode(27) = New Integer() {27, 1, 3, 5, 2, 9, 1}
        aSiteCode(28) = New Integer() {28, 1, 3, 6, 2, 9, 1}
        aSiteCode(29) = New Integer() {29, 1, 3, 6, 2, 10, 1}
        aSiteCode(30) = New Integer() {30, 1, 2, 4, 2, 7, 2}
        aSiteCode(31) = New Integer() {31, 1, 2, 4, 2, 9, 2}
        aSiteCode(32) = New Integer() {32, 1, 2, 6, 2, 9, 2}
        aSiteCode(33) = New Integer() {33, 1, 1, 3, 1, 7, 2}
        aSiteCode(34) = New Integer() {34, 1, 1, 5, 1, 7, 2}
        aSiteCode(35) = New Integer() {35, 1, 1, 5, 1, 9, 2}
        aSiteCode(36) = New Integer() {36, 1, 1, 3, 2, 8, 1}
        aSiteCode(37) = New Integer() {37, 1, 1, 5, 2, 8, 1}
        aSiteCode(38) = New Integer() {38, 1, 1, 5, 2, 10, 1}
        aSiteCode(39) = New Integer() {39, 1, 2, 4, 1, 8, 1}
        aSiteCode(40) = New Integer() {40, 1, 2, 6, 1, 8, 1}
        aSiteCode(41) = New Integer() {41, 1, 2, 6, 1, 10, 1}
        aSiteCode(42) = New Integer() {42, 1, 1, 3, 2, 6, 3}
        aSiteCode(43) = New Integer() {43, 1, 1, 3, 2, 8, 3}
        aSiteCode(44) = New Integer() {44, 1, 1, 5, 2, 8, 3}
        aSiteCode(45) = New Integer() {45, 1, 1, 3, 3, 7, 2}
        aSiteCode(46) = New Integer() {46, 1, 1, 3, 3, 9, 2}
        aSiteCode(47) = New Integer() {47, 1, 1, 5, 3, 9, 2}
        aSiteCode(48) = New Integer() {48, 1, 3, 5, 3, 9, 2}
        aSiteCode(49) = New Integer() {49, 1, 2, 4, 1, 8, 3}
        aSiteCode(50) = New Integer() {50, 1, 2, 6, 1, 8, 3}
        aSiteCode(51) = New Integer() {51, 1, 2, 4, 3, 8, 1}
        aSiteCode(52) = New Integer() {52, 1, 2, 4, 3, 10, 1}
        aSiteCode(53) = New Integer() {53, 1, 2, 4, 3, 8, 3}
        aSiteCode(54) = New Integer() {54, 1, 3, 5, 1, 7, 2}
        aSiteCode(55) = New Integer() {55, 1, 3, 5, 1, 9, 2}
        aSiteCode(56) = New Integer() {56, 1, 3, 7, 1, 9, 2}
        aSiteCode(57) = New Integer() {57, 1, 3, 5, 2, 8, 1}
        aSiteCode(58) = New Integer() {58, 1, 3, 5, 2, 10, 1}
        aSiteCode(59) = New Integer() {59, 1, 3, 7, 2, 10, 1}
        aSiteCode(60) = New Integer() {60, 1, 3, 5, 4, 10, 1}
        aSiteCode(61) = New Integer() {61, 1, 2, 5, 1, 10, 1}
        aSiteCode(62) = New Integer() {62, 1, 4, 8, 1, 10, 1}
        aSiteCode(63) = New Integer() {63, 1, 1, 3, 1, 6, 2}
        aSiteCode(64) = New Integer() {64, 1, 1, 3, 1, 8, 2}
        aSiteCode(65) = New Integer() {65, 1, 1, 4, 1, 6, 2}
        aSiteCode(66) = New Integer() {66, 1, 1, 4, 1, 9, 2}
        aSiteCode(67) = New Integer() {67, 1, 1, 6, 1, 8, 2}
        aSiteCode(68) = New Integer() {68, 1, 1, 6, 1, 9, 2}
        aSiteCode(69) = New Integer() {69, 1, 1, 3, 2, 7, 1}
        aSiteCode(70) = New Integer() {70, 1, 1, 3, 2, 9, 1}
        aSiteCode(71) = New Integer() {71, 1, 1, 4, 2, 7, 1}
        aSiteCode(72) = New Integer() {72, 1, 1, 4, 2, 10, 1}
        aSiteCode(73) = New Integer() {73, 1, 1, 6, 2, 9, 1}
        aSiteCode(74) = New Integer() {74, 1, 1, 6, 2, 10, 1}
        aSiteCode(75) = New Integer() {75, 1, 2, 7, 1, 10, 1}
        aSiteCode(76) = New Integer() {76, 1, 2, 5, 1, 7, 1}
        aSiteCode(77) = New Integer() {77, 1, 4, 6, 3, 10, 1}
        aSiteCode(78) = New Integer() {78, 1, 2, 7, 1, 9, 1}
        aSiteCode(79) = New Integer() {79, 1, 1, 5, 4, 10, 1}
        aSiteCode(80) = New Integer() {80, 1, 1, 3, 1, 6, 4}
        aSiteCode(81) = New Integer() {81, 1, 1, 4, 1, 6, 4}
        aSiteCode(82) = New Integer() {82, 1, 1, 4, 1, 7, 4}
        aSiteCode(83) = New Integer() {83, 1, 1, 3, 4, 9, 1}
        aSiteCode(84) = New Integer() {84, 1, 1, 4, 4, 9, 1}
        aSiteCode(85) = New Integer() {85, 1, 1, 4, 4, 10, 1}
        aSiteCode(86) = New Integer() {86, 1, 4, 6, 1, 9, 1}
        aSiteCode(87) = New Integer() {87, 1, 4, 7, 1, 9, 1}
        aSiteCode(88) = New Integer() {88, 1, 4, 7, 1, 10, 1}
        aSiteCode(89) = New Integer() {89, 1, 2, 4, 2, 7, 4}
        aSiteCode(90) = New Integer() {90, 1, 2, 4, 4, 9, 2}
        aSiteCode(91) = New Integer() {91, 1, 4, 6, 2, 9, 2}
        aSiteCode(92) = New Integer() {92, 1, 1, 3, 1, 5, 4}
        aSiteCode(93) = New Integer() {93, 1, 1, 3, 1, 7, 4}
        aSiteCode(94) = New Integer() {94, 1, 1, 5, 1, 7, 4}
        aSiteCode(95) = New Integer() {95, 1, 1, 3, 4, 8, 1}
        aSiteCode(96) = New Integer() {96, 1, 1, 3, 4, 10, 1}
        aSiteCode(97) = New Integer() {97, 1, 4, 6, 1, 8, 1}
        aSiteCode(98) = New Integer() {98, 1, 4, 6, 1, 10, 1}
        aSiteCode(99) = New Integer() {99, 1, 1, 3, 3, 7, 4}
        aSiteCode(100) = New Integer() {100, 1, 1, 3, 4, 8, 3}
        aSiteCode(101) = New Integer() {101, 1, 3, 5, 1, 7, 4}
        aSiteCode(102) = New Integer() {102, 1, 4, 6, 1, 8, 3}

        ' Element 0 of aStartA, aStartB and aStartC is 103, 104 and 105, the Code_B indexes that
        ' hold the Code 128 Start A, B and C patterns; the remaining six slots follow the same
        ' seven-slot shape as an aSiteCode row.
        aStartA(0) = 103
        aStartA(1) = 1
        aStartA(2) = 2
        aStartA(3) = 4
        aStartA(4) = 1
        aStartA(5) = 9
        aStartA(6) = 1

        aStartB(0) = 104
        aStartB(1) = 1
        aStartB(2) = 2
        aStartB(3) = 4
        aStartB(4) = 1
        aStartB(5) = 7
        aStartB(6) = 1

        aStartC(0) = 105
        aStartC(1) = 1
        aStartC(2) = 2
        aStartC(3) = 4
        aStartC(4) = 1
        aStartC(5) = 7
        aStartC(6) = 3

        ' aStop and aTerm use the same seven-slot shape, with 0 in element 0 of both.
        aStop(0) = 0
        aStop(1) = 1
        aStop(2) = 2
        aStop(3) = 6
        aStop(4) = 3
        aStop(5) = 10
        aStop(6) = 1

        aTerm(0) = 0
        aTerm(1) = 1
        aTerm(2) = 2
        aTerm(3) = 0
        aTerm(4) = 0
        aTerm(5) = 0
        aTerm(6) = 0

        ' aShiftB has the same seven-slot shape, with 100 in element 0.
        aShiftB(0) = 100
        aShiftB(1) = 1
        aShiftB(2) = 1
        aShiftB(3) = 3
        aShiftB(4) = 4
        aShiftB(5) = 8
        aShiftB(6) = 3

        ' EAN-13 left-half odd-parity patterns by digit, seven modules each, where "1" is a dark
        ' module.
        LeftHand_Odd(0) = "0001101"
        LeftHand_Odd(1) = "0011001"
        LeftHand_Odd(2) = "0010011"
        LeftHand_Odd(3) = "0111101"
        LeftHand_Odd(4) = "0100011"
        LeftHand_Odd(5) = "0110001"
        LeftHand_Odd(6) = "0101111"
        LeftHand_Odd(7) = "0111011"
        LeftHand_Odd(8) = "0110111"
        LeftHand_Odd(9) = "0001011"

        ' Each even-parity pattern is the Right_Hand pattern of the same digit read backwards,
        ' e.g. digit 0: "1110010" reversed gives "0100111".
        LeftHand_Even(0) = "0100111"
        LeftHand_Even(1) = "0110011"
        LeftHand_Even(2) = "0011011"
        LeftHand_Even(3) = "0100001"
        LeftHand_Even(4) = "0011101"
        LeftHand_Even(5) = "0111001"
        LeftHand_Even(6) = "0000101"
        LeftHand_Even(7) = "0010001"
        LeftHand_Even(8) = "0001001"
        LeftHand_Even(9) = "0010111"

        ' Each right-half pattern is the bitwise inverse of the LeftHand_Odd pattern for the same
        ' digit, e.g. digit 3: "0111101" inverted gives "1000010".
        Right_Hand(0) = "1110010"
        Right_Hand(1) = "1100110"
        Right_Hand(2) = "1101100"
        Right_Hand(3) = "1000010"
        Right_Hand(4) = "1011100"
        Right_Hand(5) = "1001110"
        Right_Hand(6) = "1010000"
        Right_Hand(7) = "1000100"
        Right_Hand(8) = "1001000"
        Right_Hand(9) = "1110100"

        ' Indexed by the first of the 13 digits, which is not drawn itself; each letter chooses
        ' the table for one of digits 2 to 7, O for LeftHand_Odd and E for LeftHand_Even. Example:
        ' a leading 5 gives "OEEOOE", so digits 2 and 5 and 6 use the odd table and digits 3, 4
        ' and 7 the even one; a leading 0 keeps all six odd.
        Parity(0) = "OOOOOO"
        Parity(1) = "OOEOEE"
        Parity(2) = "OOEEOE"
        Parity(3) = "OOEEEO"
        Parity(4) = "OEOOEE"
        Parity(5) = "OEEOOE"
        Parity(6) = "OEEEOO"
        Parity(7) = "OEOEOE"
        Parity(8) = "OEOEEO"
        Parity(9) = "OEEOEO"

        ' The 95 printable ASCII characters from code 32 to 126 in code order, with Chr(34)
        ' supplying the double quote a VB literal cannot hold directly. A character's zero-based
        ' position is its code minus 32, the same number as its Code 128 set B value, e.g. "A"
        ' (65) sits at 33 and Code_B(33) is its pattern.
        sKarakteri = " !" & Chr(34) & "#$%&'()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~"

        ' Code 128 bar patterns indexed by symbol value 0 to 105, each eleven modules long,
        ' starting with a bar ("1") and ending with a space ("0"); entries 103 to 105 are the
        ' three start patterns.
        Code_B(0) = "11011001100"
        Code_B(1) = "11001101100"
        Code_B(2) = "11001100110"
        Code_B(3) = "10010011000"
        Code_B(4) = "10010001100"
        Code_B(5) = "10001001100"
        Code_B(6) = "10011001000"
        Code_B(7) = "10011000100"
        Code_B(8) = "10001100100"
        Code_B(9) = "11001001000"
        Code_B(10) = "11001000100"
        Code_B(11) = "11000100100"
        Code_B(12) = "10110011100"
        Code_B(13) = "10011011100"
        Code_B(14) = "10011001110"
        Code_B(15) = "10111001100"
        Code_B(16) = "10011101100"
        Code_B(17) = "10011100110"
        Code_B(18) = "11001110010"
        Code_B(19) = "11001011100"
        Code_B(20) = "11001001110"
        Code_B(21) = "11011100100"
        Code_B(22) = "11001110100"
        Code_B(23) = "11101101110"
        Code_B(24) = "11101001100"
        Code_B(25) = "11100101100"
        Code_B(26) = "11100100110"
        Code_B(27) = "11101100100"
        Code_B(28) = "11100110100"
        Code_B(29) = "11100110010"
        Code_B(30) = "11011011000"
        Code_B(31) = "11011000110"
        Code_B(32) = "11000110110"
        Code_B(33) = "10100011000"
        Code_B(34) = "10001011000"
        Code_B(35) = "10001000110"
        Code_B(36) = "10110001000"
        Code_B(37) = "10001101000"
        Code_B(38) = "10001100010"
        Code_B(39) = "11010001000"
        Code_B(40) = "11000101000"
        Code_B(41) = "11000100010"
        Code_B(42) = "10110111000"
        Code_B(43) = "10110001110"
        Code_B(44) = "10001101110"
        Code_B(45) = "10111011000"
        Code_B(46) = "10111000110"
        Code_B(47) = "10001110110"
        Code_B(48) = "11101110110"
        Code_B(49) = "11010001110"
        Code_B(50) = "11000101110"
        Code_B(51) = "11011101000"
        Code_B(52) = "11011100010"
        Code_B(53) = "11011101110"
        Code_B(54) = "11101011000"
        Code_B(55) = "11101000110"
        Code_B(56) = "11100010110"
        Code_B(57) = "11101101000"
        Code_B(58) = "11101100010"
        Code_B(59) = "11100011010"
        Code_B(60) = "11101111010"
        Code_B(61) = "11001000010"
        Code_B(62) = "11110001010"
        Code_B(63) = "10100110000"
        Code_B(64) = "10100001100"
        Code_B(65) = "10010110000"
        Code_B(66) = "10010000110"
        Code_B(67) = "10000101100"
        Code_B(68) = "10000100110"
        Code_B(69) = "10110010000"
        Code_B(70) = "10110000100"
        Code_B(71) = "10011010000"
        Code_B(72) = "10011000010"
        Code_B(73) = "10000110100"
        Code_B(74) = "10000110010"
        Code_B(75) = "11000010010"
        Code_B(76) = "11001010000"
        Code_B(77) = "11110111010"
        Code_B(78) = "11000010100"
        Code_B(79) = "10001111010"
        Code_B(80) = "10100111100"
        Code_B(81) = "10010111100"
        Code_B(82) = "10010011110"
        Code_B(83) = "10111100100"
        Code_B(84) = "10011110100"
        Code_B(85) = "10011110010"
        Code_B(86) = "11110100100"
        Code_B(87) = "11110010100"
        Code_B(88) = "11110010010"
        Code_B(89) = "11011011110"
        Code_B(90) = "11011110110"
        Code_B(91) = "11110110110"
        Code_B(92) = "10101111000"
        Code_B(93) = "10100011110"
        Code_B(94) = "10001011110"
        Code_B(95) = "10111101000"
        Code_B(96) = "10111100010"
        Code_B(97) = "11110101000"
        Code_B(98) = "11110100010"
        Code_B(99) = "10111011110"
        Code_B(100) = "10111101110"
        Code_B(101) = "11101011110"
        Code_B(102) = "11110101110"
        Code_B(103) = "11010000100"
        Code_B(104) = "11010010000"
        Code_B(105) = "11010011100"

        ' sPrinter holds a fixed printer name and is separate from bImePrinter, which is filled
        ' below from the system default printer; orientation defaults to "P".
        sPrinter = "ETISYS EP-725"
        sOrientation = "P"

        ' Page defaults: no paper size, zero margins, a grid of one label across and one down, and
        ' no offset between labels.
        sPaperSize = ""
        TopMarg = 0
        LeftMarg = 0
        BrEtikHor = 1
        BrEtikVert = 1
        EtikHorOff = 0
        EtikVertOff = 0

        ' Label frame and logo start off; the logo box defaults to 24 by 24.
        EtikRamka = "N"
        LogoPec = "N"
        LogoFile = ""
        LogoX = 0
        LogoY = 0
        LogoSir = 24
        LogoVis = 24

        ' Every printable element below follows the same pattern: a "D"/"N" print flag, an X/Y
        ' position, a box width and height, one-letter horizontal and vertical alignment codes, a
        ' frame flag, and font name, size and style letter. Of the print flags, only ImePec,
        ' CenaPec, SifArtPec and BarKodPec start as "D".
        ImePec = "D"
        ImeX = 5
        ImeY = 2
        ImeRectW = 250
        ImeRectH = 40
        ImeAlligneH = "L"
        ImeAlligneV = "T"
        ImePecRamka = "N"
        ImeFont = "Mac C Swiss"
        ImeGFont = 9
        ImeSFont = "R"

        ' CenaDecimali is 2, matching the two decimal places in CenaFormat; OdvoiPariVal starts as
        ' "N", and the Pari and Valuta boxes start with identical position, size and font.
        CenaPec = "D"
        DenariX = 5
        DenariY = 25
        DenariRectW = 200
        DenariRectH = 40
        DenariAlligneH = "R"
        DenariAlligneV = "T"
        DenariFont = "Tahoma"
        DenariGFont = 22
        DenariSFont = "B"
        OdvoiPariVal = "N"
        PariPrikDali = ""
        ValutaPrikDali = ""
        PariX = 200
        PariY = 20
        PariRectW = 60
        PariRectH = 80
        PariAlligneH = "L"
        PariAlligneV = "T"
        PariFont = "Tahoma"
        PariGFont = 12
        PariSFont = "B"
        ValutaX = 200
        ValutaY = 20
        ValutaRectW = 60
        ValutaRectH = 80
        ValutaAlligneH = "L"
        ValutaAlligneV = "T"
        ValutaFont = "Tahoma"
        ValutaGFont = 12
        ValutaSFont = "B"
        CenaDecimali = 2
        CenaValuta = "den."
        ' A .NET custom numeric format with group separators, at least one integer digit and
        ' exactly two decimals: 1234.5 becomes "1,234.50" and 0.5 becomes "0.50" under the
        ' invariant culture; the separators follow the current culture at format time.
        CenaFormat = "###,###,###0.00"


        DeklPec = "N"
        DeklX = 5
        DeklY = 40
        DeklRectW = 220
        DeklRectH = 40
        DeklAlligneH = "L"
        DeklAlligneV = "B"
        DeklPecRamka = "N"
        DeklFont = "Mac C Swiss"
        DeklGFont = 7
        DeklSFont = "R"

        SifArtPec = "D"
        SifArtX = 210
        SifArtY = 90
        SifArtFont = "Tahoma"
        SifArtGFont = 7
        SifArtSFont = "R"

        ' Barcode defaults: empty BarKodTip, module width 1, height 20, font size 7, and
        ' BarKodBroj set to "D".
        BarKodPec = "D"
        BarKodX = 10
        BarKodY = 65
        GFontBarKod = 7
        BarKodTip = ""
        SirinaBar = 1
        VisinaBar = 20
        BarKodBroj = "D"

        StCenaPec = "N"
        StCenaX = 2
        StCenaY = 10
        StCenaRectW = 200
        StCenaRectH = 30
        StCenaAlligneH = "R"
        StCenaAlligneV = "T"
        StCenaPecRamka = "N"
        StCenaFont = "Tahoma"
        StCenaGFont = 10
        StCenaSFont = "S"
        ' StCenaFormat uses the same two-decimal pattern as CenaFormat.
        StCenaFormat = "###,###,###0.00"

        FirmaPec = "N"
        FirmaX = 5
        FirmaY = 2
        FirmaFont = "Mac C Swiss"
        FirmaGFont = 9
        FirmaSFont = "B"

        TekstPec = "N"
        TekstX = 2
        TekstY = 10
        TekstRectW = 200
        TekstRectH = 30
        TekstAlligneH = "R"
        TekstAlligneV = "T"
        TekstPecRamka = "N"
        TekstFont = "Tahoma"
        TekstGFont = 10
        TekstSFont = "S"
        TekstPred = ""

        PodgPec = "N"
        PodgX = 2
        PodgY = 10
        PodgRectW = 200
        PodgRectH = 30
        PodgAlligneH = "R"
        PodgAlligneV = "T"
        PodgPecRamka = "N"
        PodgFont = "Tahoma"
        PodgGFont = 10
        PodgSFont = "S"

        Logo2Pec = "N"
        Logo2File = ""
        Logo2X = 0
        Logo2Y = 0
        Logo2Sir = 24
        Logo2Vis = 24

        Podelba3Pec = "N"
        Podelba3X = 2
        Podelba3Y = 10
        Podelba3RectW = 200
        Podelba3RectH = 30
        Podelba3AlligneH = "R"
        Podelba3AlligneV = "T"
        Podelba3PecRamka = "N"
        Podelba3Font = "Tahoma"
        Podelba3GFont = 10
        Podelba3SFont = "S"
        TekstPred3 = ""

        Podelba4Pec = "N"
        Podelba4X = 2
        Podelba4Y = 10
        Podelba4RectW = 200
        Podelba4RectH = 40
        Podelba4AlligneH = "R"
        Podelba4AlligneV = "T"
        Podelba4PecRamka = "N"
        Podelba4Font = "Tahoma"
        Podelba4GFont = 10
        Podelba4SFont = "S"
        TekstPred4 = ""

        RokSpecPec = "N"
        RokSpecX = 2
        RokSpecY = 10
        RokSpecRectW = 200
        RokSpecRectH = 40
        RokSpecAlligneH = "R"
        RokSpecAlligneV = "T"
        RokSpecPecRamka = "N"
        RokSpecFont = "Tahoma"
        RokSpecGFont = 10
        RokSpecSFont = "S"
        RokSpecTekstPred = ""
        RokSpecTekstPo = ""
        RokNeogr = ""

        SifKupPec = "N"
        SifKupX = 2
        SifKupY = 10
        SifKupRectW = 200
        SifKupRectH = 40
        SifKupAlligneH = "R"
        SifKupAlligneV = "T"
        SifKupPecRamka = "N"
        SifKupFont = "Tahoma"
        SifKupGFont = 10
        SifKupSFont = "S"
        SifKupTekstPred = ""

        BrDokPec = "N"
        BrDokPecX = 10
        BrDokPecY = 55
        BrDokPecFont = "Tahoma"
        BrDokPecGFont = 12
        BrDokPecSFont = "S"
        BrDokPecVrednost = ""

        ' Label counters restart here: iBrojac and iBrojacDosegaVkupno at 0, bBrojacEtik at 1, and
        ' the horizontal and vertical grid positions at 0.
        iBrojac = 0
        iBrojacDosegaVkupno = 0
        bBrojacEtik = 1
        iBrEtikHor = 0
        iBrEtikVert = 0

        ' The five LinKup groups and the five LinFir groups below get identical defaults, but each
        ' group has its own variables, so changing one does not change another.
        LinKup1Pec = "N"
        LinKup1X = 2
        LinKup1Y = 10
        LinKup1RectW = 200
        LinKup1RectH = 30
        LinKup1AlligneH = "R"
        LinKup1AlligneV = "T"
        LinKup1PecRamka = "N"
        LinKup1Font = "Tahoma"
        LinKup1GFont = 10
        LinKup1SFont = "S"

        LinKup2Pec = "N"
        LinKup2X = 2
        LinKup2Y = 10
        LinKup2RectW = 200
        LinKup2RectH = 30
        LinKup2AlligneH = "R"
        LinKup2AlligneV = "T"
        LinKup2PecRamka = "N"
        LinKup2Font = "Tahoma"
        LinKup2GFont = 10
        LinKup2SFont = "S"

        LinKup3Pec = "N"
        LinKup3X = 2
        LinKup3Y = 10
        LinKup3RectW = 200
        LinKup3RectH = 30
        LinKup3AlligneH = "R"
        LinKup3AlligneV = "T"
        LinKup3PecRamka = "N"
        LinKup3Font = "Tahoma"
        LinKup3GFont = 10
        LinKup3SFont = "S"

        LinKup4Pec = "N"
        LinKup4X = 2
        LinKup4Y = 10
        LinKup4RectW = 200
        LinKup4RectH = 30
        LinKup4AlligneH = "R"
        LinKup4AlligneV = "T"
        LinKup4PecRamka = "N"
        LinKup4Font = "Tahoma"
        LinKup4GFont = 10
        LinKup4SFont = "S"

        LinKup5Pec = "N"
        LinKup5X = 2
        LinKup5Y = 10
        LinKup5RectW = 200
        LinKup5RectH = 30
        LinKup5AlligneH = "R"
        LinKup5AlligneV = "T"
        LinKup5PecRamka = "N"
        LinKup5Font = "Tahoma"
        LinKup5GFont = 10
        LinKup5SFont = "S"

        LinFir1Pec = "N"
        LinFir1X = 2
        LinFir1Y = 10
        LinFir1RectW = 200
        LinFir1RectH = 30
        LinFir1AlligneH = "R"
        LinFir1AlligneV = "T"
        LinFir1PecRamka = "N"
        LinFir1Font = "Tahoma"
        LinFir1GFont = 10
        LinFir1SFont = "S"

        LinFir2Pec = "N"
        LinFir2X = 2
        LinFir2Y = 10
        LinFir2RectW = 200
        LinFir2RectH = 30
        LinFir2AlligneH = "R"
        LinFir2AlligneV = "T"
        LinFir2PecRamka = "N"
        LinFir2Font = "Tahoma"
        LinFir2GFont = 10
        LinFir2SFont = "S"

        LinFir3Pec = "N"
        LinFir3X = 2
        LinFir3Y = 10
        LinFir3RectW = 200
        LinFir3RectH = 30
        LinFir3AlligneH = "R"
        LinFir3AlligneV = "T"
        LinFir3PecRamka = "N"
        LinFir3Font = "Tahoma"
        LinFir3GFont = 10
        LinFir3SFont = "S"

        LinFir4Pec = "N"
        LinFir4X = 2
        LinFir4Y = 10
        LinFir4RectW = 200
        LinFir4RectH = 30
        LinFir4AlligneH = "R"
        LinFir4AlligneV = "T"
        LinFir4PecRamka = "N"
        LinFir4Font = "Tahoma"
        LinFir4GFont = 10
        LinFir4SFont = "S"

        LinFir5Pec = "N"
        LinFir5X = 2
        LinFir5Y = 10
        LinFir5RectW = 200
        LinFir5RectH = 30
        LinFir5AlligneH = "R"
        LinFir5AlligneV = "T"
        LinFir5PecRamka = "N"
        LinFir5Font = "Tahoma"
        LinFir5GFont = 10
        LinFir5SFont = "S"

        NetoPec = "N"
        NetoX = 2
        NetoY = 10
        NetoRectW = 200
        NetoRectH = 30
        NetoAlligneH = "R"
        NetoAlligneV = "T"
        NetoPecRamka = "N"
        NetoFont = "Tahoma"
        NetoGFont = 10
        NetoSFont = "S"

        BrutoPec = "N"
        BrutoX = 2
        BrutoY = 10
        BrutoRectW = 200
        BrutoRectH = 30
        BrutoAlligneH = "R"
        BrutoAlligneV = "T"
        BrutoPecRamka = "N"
        BrutoFont = "Tahoma"
        BrutoGFont = 10
        BrutoSFont = "S"

        BrKutijaPec = "N"
        BrKutijaX = 2
        BrKutijaY = 10
        BrKutijaRectW = 200
        BrKutijaRectH = 30
        BrKutijaAlligneH = "R"
        BrKutijaAlligneV = "T"
        BrKutijaPecRamka = "N"
        BrKutijaFont = "Tahoma"
        BrKutijaGFont = 10
        BrKutijaSFont = "S"

        ' The E-price group repeats the price defaults, except that ECenaPec starts as "N" and the
        ' currency text is "eur".
        ECenaPec = "N"
        EDenariX = 5
        EDenariY = 25
        EDenariRectW = 200
        EDenariRectH = 40
        EDenariAlligneH = "R"
        EDenariAlligneV = "T"
        EDenariFont = "Tahoma"
        EDenariGFont = 22
        EDenariSFont = "B"
        EOdvoiPariVal = "N"
        EPariPrikDali = ""
        EValutaPrikDali = ""
        EPariX = 200
        EPariY = 20
        EPariRectW = 60
        EPariRectH = 80
        EPariAlligneH = "L"
        EPariAlligneV = "T"
        EPariFont = "Tahoma"
        EPariGFont = 12
        EPariSFont = "B"
        EValutaX = 200
        EValutaY = 20
        EValutaRectW = 60
        EValutaRectH = 80
        EValutaAlligneH = "L"
        EValutaAlligneV = "T"
        EValutaFont = "Tahoma"
        EValutaGFont = 12
        EValutaSFont = "B"
        ECenaDecimali = 2
        ECenaValuta = "eur"
        ECenaFormat = "###,###,###0.00"

        TezinaPec = "N"
        TezinaX = 2
        TezinaY = 10
        TezinaRectW = 200
        TezinaRectH = 30
        TezinaAlligneH = "R"
        TezinaAlligneV = "T"
        TezinaPecRamka = "N"
        TezinaFont = "Tahoma"
        TezinaGFont = 10
        TezinaSFont = "S"
        ' Three decimals instead of two: 2.5 formats as "2.500" and 1234 as "1,234.000" under the
        ' invariant culture.
        TezinaFormat = "###,###,###0.000"

        ' Kurs, DodajPakDekl, bSifKup and bImePrinter are reset explicitly, so their starting
        ' values do not depend on where these fields are declared.
        Kurs = 0

        DodajPakDekl = ""

        bSifKup = ""

        bImePrinter = ""

        ' bImePret is read from TekParam, with surrounding spaces trimmed.
        bImePret = TekParam.ImePret.Trim

        ' The text is the name of a stored procedure, not a SQL statement; the command type set
        ' below is what makes SqlClient treat it that way.
        sql = "sp_pecEtik_zaArt"

        QrSpecPath = "S"

        ' A new PrinterSettings reports the system default printer at this moment, which replaces
        ' the empty bImePrinter set above.
        Dim PP As New Printing.PrinterSettings
        bImePrinter = PP.PrinterName

        ' bImeFajl and bVoForm are kept on the instance; bVoForm is needed again inside the read
        ' loop for the cancel check.
        bImeFajl = wPatekaXML

        bVoForm = VoForma

        ' The command runs on the shared connection cn, which must already be open, or
        ' ExecuteReader throws InvalidOperationException. Clearing the parameters of a fresh
        ' command has no effect. The single @Sifra_Art parameter takes its SQL type from the
        ' String value.
        cmd = New SqlCommand
        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = sql
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Art", wSifra_Art))
        End With

        dr = cmd.ExecuteReader
        ' iMaxRec is the index of the last stored entry, so -1 means nothing has been read yet.
        Dim iMaxRec As Integer = -1
        Dim j As Integer

        Do While dr.Read
            ' A loop from 1 to 1 runs its body exactly once per row, and the Exit Do inside it
            ' leaves both this loop and the row loop.
            For j = 1 To 1
                iMaxRec += 1
                ' The first entry either creates the array or shrinks it to one element, and each
                ' later row grows it by one. Because iMaxRec restarts at -1, any earlier entries
                ' are overwritten from index 0 and the array ends with exactly as many elements as
                ' rows read, e.g. three rows give upper bound 2.
                If KojTekstEtiketa Is Nothing Then ReDim KojTekstEtiketa(iMaxRec) Else ReDim Preserve KojTekstEtiketa(iMaxRec)
                With KojTekstEtiketa(iMaxRec)
                    ' Every entry gets the same article code and price from the constructor
                    ' arguments; only Nom and ImeArt come from the row, and the name is
                    ' upper-cased and then trimmed.
                    .bSif_art = wSifra_Art
                    .bCena = wCena
                    .bSif_bar = Konv.ObjVoStr(dr.Item("Nom")).Trim
                    .bImeart = UCase(Konv.ObjVoStr(dr.Item("ImeArt"))).Trim
                End With
                ' Cancellation is checked after the current row is stored, so that row is kept; a
                ' cancel during the first row still leaves one entry and still leads to printing.
                If bVoForm.SakaPrekin Then Exit Do
            Next
        Loop
        ' The reader is closed before PecatiOpst runs, because SqlClient allows only one open
        ' reader per connection unless multiple active result sets are enabled, and later commands
        ' on cn would fail otherwise.
        dr.Close()

        ' Printing starts only when at least one entry was stored; with zero rows the form is
        ' still built but nothing is printed.
        If iMaxRec >= 0 Then
            PecatiOpst(1)
        End If

    End Sub

End Class
