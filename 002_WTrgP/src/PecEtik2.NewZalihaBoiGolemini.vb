' Builds a list of print entries from stock data, then hands them to PecatiOpst. The constructor
' first fills the fixed encoding tables and character list, and resets every layout, font and
' counter field to a default. It then runs the sp_Zaliha_Datum_BoiGolemini stored procedure with
' the caller's filters and turns each result row into one or more KojTekstEtiketa entries. The
' fields set here are shared with the rest of the partial class. PecatiOpst(1) runs last, after
' the reader is closed, and only when at least one entry was built.
Imports System.Drawing.Printing
Partial Public Class PecEtik2
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "



    ''' <summary>
    ''' VoForma is kept in bVoForm and its SakaPrekin flag is polled during reading. ImeFajl is only
    ''' stored in bImeFajl. The text filters Datum, OrgEd, KoiOe, ArtikalOd, ArtikalDo, Podgrupa,
    ''' SifBoja and SifVel each become a DBNull parameter when they are empty strings. BrEtik and
    ''' KolicPoZal decide how many entries each row produces.
    ''' </summary>
    Public Sub New(ByVal VoForma As EkranOpst, ByVal KolicPoZal As DaNe, ByVal ImeFajl As String, _
            ByVal OrgEd As String, ByVal KoiOe As String, ByVal Datum As String, ByVal ArtikalOd As String, _
            ByVal ArtikalDo As String, ByVal Podgrupa As String, ByVal KojaZaliha As WTrgP.KojaZaliha, _
            ByVal SifBoja As String, ByVal SifVel As String, ByVal BrEtik As Integer)


        Dim KoiArt As String
        ' Zalih holds the number of entries to create for the current row, not necessarily the
        ' stock value itself.
        Dim Cmd As SqlClient.SqlCommand, SifArt As String, SifPodArt As String, Zalih As Integer
        ' i mirrors bIndex as the slot being filled, and j only counts the repeats for one row.
        Dim dr As SqlClient.SqlDataReader, i As Integer, j As Integer

        ' Integer(102)() allocates a jagged array with rows 0 through 102, so there are 103 rows
        ' in all. Each row filled below has seven integers, and its first value equals its row
        ' index.
        aSiteCode = New Integer(102)() {}
        aSiteCode(0) = New Integer() _
        {0, 1, 2, 4, 2, 8, 2} ' A
        aSiteCode(1) = New Integer() _
        {1, 1, 2, 5, 2, 8, 2} ' B
        aSiteCode(2) = New Integer() _
        {2, 1, 2, 5, 2, 9, 2} ' C
        aSiteCode(3) = New Integer() _
        {3, 1, 1, 4, 1, 7, 2} ' D
        aSiteCode(4) = New Integer() _
        {4, 1, 1, 4, 1, 8, 2} ' E
        aSiteCode(5) = New Integer() _
        {5, 1, 1, 5, 1, 8, 2} ' F
        aSiteCode(6) = New Integer() _
        {6, 1, 1, 4, 2, 8, 1} ' G		Венчик кирилица
        aSiteCode(7) = New Integer() _
        {7, 1, 1, 4, 2, 9, 1} ' H
        aSiteCode(8) = New Integer() _
        {8, 1, 1, 5, 2, 9, 1} ' I
        aSiteCode(9) = New Integer() _
        {9, 1, 2, 5, 1, 8, 1} ' J
        aSiteCode(10) = New Integer() _
        {10, 1, 2, 5, 1, 9, 1} ' K
        aSiteCode(11) = New Integer() _
        {11, 1, 2, 6, 1, 9, 1} ' L
        aSiteCode(12) = New Integer() _
        {12, 1, 1, 3, 2, 7, 3} ' M		Венчик латиница
        aSiteCode(13) = New Integer() _
        {13, 1, 1, 4, 2, 7, 3} ' N
        aSiteCode(14) = New Integer() _
        {14, 1, 1, 4, 2, 8, 3} ' O
        aSiteCode(15) = New Integer() _
        {15, 1, 1, 3, 3, 8, 2} ' P
        aSiteCode(16) = New Integer() _
        {16, 1, 1, 4, 3, 8, 2} ' Q
        aSiteCode(17) = New Integer() _
        {17, 1, 1, 4, 3, 9, 2} ' R
        aSiteCode(18) = New Integer() _
        {18, 1, 2, 5, 3, 10, 1} ' S	
        aSiteCode(19) = New Integer() _
        {19, 1, 2, 5, 1, 7, 3} ' T
        aSiteCode(20) = New Integer() _
        {20, 1, 2, 5, 1, 8, 3} ' U
        aSiteCode(21) = New Integer() _
        {21, 1, 2, 4, 3, 9, 1} ' V
        aSiteCode(22) = New Integer() _
        {22, 1, 2, 5, 3, 9, 1} ' W
        aSiteCode(23) = New Integer() _
        {23, 1, 3, 5, 2, 8, 3} ' X
        aSiteCode(24) = New Integer() _
        {24, 1, 3, 5, 1, 8, 2} ' Y
        aSiteCode(25) = New Integer() _
        {25, 1, 3, 6, 1, 8, 2} ' Z
        aSiteCode(26) = New Integer() _
        {26, 1, 3, 6, 1, 9, 2} ' [
        aSiteCode(27) = New Integer() _
        {27, 1, 3, 5, 2, 9, 1} ' \
        aSiteCode(28) = New Integer() _
        {28, 1, 3, 6, 2, 9, 1} ' ]
        aSiteCode(29) = New Integer() _
        {29, 1, 3, 6, 2, 10, 1} ' ^
        aSiteCode(30) = New Integer() _
        {30, 1, 2, 4, 2, 7, 2} ' _
        aSiteCode(31) = New Integer() _
        {31, 1, 2, 4, 2, 9, 2} ' `
        aSiteCode(32) = New Integer() _
        {32, 1, 2, 6, 2, 9, 2} ' a		Латиница мала
        aSiteCode(33) = New Integer() _
        {33, 1, 1, 3, 1, 7, 2} ' b
        aSiteCode(34) = New Integer() _
        {34, 1, 1, 5, 1, 7, 2} ' c
        aSiteCode(35) = New Integer() _
        {35, 1, 1, 5, 1, 9, 2} ' d
        aSiteCode(36) = New Integer() _
        {36, 1, 1, 3, 2, 8, 1} ' e
        aSiteCode(37) = New Integer() _
        {37, 1, 1, 5, 2, 8, 1} ' f
        aSiteCode(38) = New Integer() _
        {38, 1, 1, 5, 2, 10, 1} ' g
        aSiteCode(39) = New Integer() _
        {39, 1, 2, 4, 1, 8, 1} ' h
        aSiteCode(40) = New Integer() _
        {40, 1, 2, 6, 1, 8, 1} ' i
        aSiteCode(41) = New Integer() _
        {41, 1, 2, 6, 1, 10, 1} ' j
        aSiteCode(42) = New Integer() _
        {42, 1, 1, 3, 2, 6, 3} ' k
        aSiteCode(43) = New Integer() _
        {43, 1, 1, 3, 2, 8, 3} ' l
        aSiteCode(44) = New Integer() _
        {44, 1, 1, 5, 2, 8, 3} ' m
        aSiteCode(45) = New Integer() _
        {45, 1, 1, 3, 3, 7, 2} ' n
        aSiteCode(46) = New Integer() _
        {46, 1, 1, 3, 3, 9, 2} ' o
        aSiteCode(47) = New Integer() _
        {47, 1, 1, 5, 3, 9, 2} ' p
        aSiteCode(48) = New Integer() _
        {48, 1, 3, 5, 3, 9, 2} ' q
        aSiteCode(49) = New Integer() _
        {49, 1, 2, 4, 1, 8, 3} ' r
        aSiteCode(50) = New Integer() _
        {50, 1, 2, 6, 1, 8, 3} ' s
        aSiteCode(51) = New Integer() _
        {51, 1, 2, 4, 3, 8, 1} ' t
        aSiteCode(52) = New Integer() _
        {52, 1, 2, 4, 3, 10, 1} ' u
        aSiteCode(53) = New Integer() _
        {53, 1, 2, 4, 3, 8, 3} ' v
        aSiteCode(54) = New Integer() _
        {54, 1, 3, 5, 1, 7, 2} ' w
        aSiteCode(55) = New Integer() _
        {55, 1, 3, 5, 1, 9, 2} ' x
        aSiteCode(56) = New Integer() _
        {56, 1, 3, 7, 1, 9, 2} ' y
        aSiteCode(57) = New Integer() _
        {57, 1, 3, 5, 2, 8, 1} ' z
        aSiteCode(58) = New Integer() _
        {58, 1, 3, 5, 2, 10, 1} ' {
        aSiteCode(59) = New Integer() _
        {59, 1, 3, 7, 2, 10, 1} ' |
        aSiteCode(60) = New Integer() _
        {60, 1, 3, 5, 4, 10, 1} ' }
        aSiteCode(61) = New Integer() _
        {61, 1, 2, 5, 1, 10, 1} ' ~
        aSiteCode(62) = New Integer() _
        {62, 1, 4, 8, 1, 10, 1} ' DEL

        aSiteCode(63) = New Integer() _
        {63, 1, 1, 3, 1, 6, 2} ' FNC 3
        aSiteCode(64) = New Integer() _
        {64, 1, 1, 3, 1, 8, 2} ' FNC 2
        aSiteCode(65) = New Integer() _
        {65, 1, 1, 4, 1, 6, 2} ' SHIFT
        aSiteCode(66) = New Integer() _
        {66, 1, 1, 4, 1, 9, 2} ' Code C
        aSiteCode(67) = New Integer() _
        {67, 1, 1, 6, 1, 8, 2} ' FNC 4
        aSiteCode(68) = New Integer() _
        {68, 1, 1, 6, 1, 9, 2} ' FNC 4
        aSiteCode(69) = New Integer() _
        {69, 1, 1, 3, 2, 7, 1} ' FNC1
        aSiteCode(70) = New Integer() _
        {70, 1, 1, 3, 2, 9, 1} ' Startt A
        aSiteCode(71) = New Integer() _
        {71, 1, 1, 4, 2, 7, 1} ' Startt B
        aSiteCode(72) = New Integer() _
        {72, 1, 1, 4, 2, 10, 1} ' Startt C
        aSiteCode(73) = New Integer() _
        {73, 1, 1, 6, 2, 9, 1} ' Stop
        aSiteCode(74) = New Integer() _
        {74, 1, 1, 6, 2, 10, 1} ' Stop
        aSiteCode(75) = New Integer() _
        {75, 1, 2, 7, 1, 10, 1} ' Term

        aSiteCode(76) = New Integer() _
        {76, 1, 2, 5, 1, 7, 1} ' Extra A
        aSiteCode(77) = New Integer() _
        {77, 1, 4, 6, 3, 10, 1} ' Extra B

        aSiteCode(78) = New Integer() _
        {78, 1, 2, 7, 1, 9, 1} ' Extra C
        aSiteCode(79) = New Integer() _
        {79, 1, 1, 5, 4, 10, 1} ' Extra D
        aSiteCode(80) = New Integer() _
        {80, 1, 1, 3, 1, 6, 4} ' Extra E
        aSiteCode(81) = New Integer() _
        {81, 1, 1, 4, 1, 6, 4} ' Extra F
        aSiteCode(82) = New Integer() _
        {82, 1, 1, 4, 1, 7, 4} ' Extra G
        aSiteCode(83) = New Integer() _
        {83, 1, 1, 3, 4, 9, 1} ' Extra H
        aSiteCode(84) = New Integer() _
        {84, 1, 1, 4, 4, 9, 1} ' Extra I
        aSiteCode(85) = New Integer() _
        {85, 1, 1, 4, 4, 10, 1} ' Extra J
        aSiteCode(86) = New Integer() _
        {86, 1, 4, 6, 1, 9, 1} ' Extra K
        aSiteCode(87) = New Integer() _
        {87, 1, 4, 7, 1, 9, 1} ' Extra L
        aSiteCode(88) = New Integer() _
        {88, 1, 4, 7, 1, 10, 1} ' Extra M
        aSiteCode(89) = New Integer() _
        {89, 1, 2, 4, 2, 7, 4} ' Extra N
        aSiteCode(90) = New Integer() _
        {90, 1, 2, 4, 4, 9, 2} ' Extra O
        aSiteCode(91) = New Integer() _
        {91, 1, 4, 6, 2, 9, 2} ' Extra P
        aSiteCode(92) = New Integer() _
        {92, 1, 1, 3, 1, 5, 4} ' Extra Q
        aSiteCode(93) = New Integer() _
        {93, 1, 1, 3, 1, 7, 4} ' Extra R
        aSiteCode(94) = New Integer() _
        {94, 1, 1, 5, 1, 7, 4} ' Extra S
        aSiteCode(95) = New Integer() _
        {95, 1, 1, 3, 4, 8, 1} ' Extra T
        aSiteCode(96) = New Integer() _
        {96, 1, 1, 3, 4, 10, 1} ' Extra U
        aSiteCode(97) = New Integer() _
        {97, 1, 4, 6, 1, 8, 1} ' Extra V
        aSiteCode(98) = New Integer() _
        {98, 1, 4, 6, 1, 10, 1} ' Extra W
        aSiteCode(99) = New Integer() _
        {99, 1, 1, 3, 3, 7, 4} ' Extra X
        aSiteCode(100) = New Integer() _
        {100, 1, 1, 3, 4, 8, 3} ' Extra Y
        aSiteCode(101) = New Integer() _
        {101, 1, 3, 5, 1, 7, 4} ' Extra Z
        aSiteCode(102) = New Integer() _
        {102, 1, 4, 6, 1, 8, 3} ' Extra AA
        ' The start rows continue that numbering with first values 103, 104 and 105, while aStop
        ' and aTerm begin with 0.
        aStartA = New Integer() _
        {103, 1, 2, 4, 1, 9, 1} ' Start106A
        aStartB = New Integer() _
        {104, 1, 2, 4, 1, 7, 1} ' Start106B
        aStartC = New Integer() _
        {105, 1, 2, 4, 1, 7, 3} ' Start106C
        aStop = New Integer() _
        {0, 1, 2, 6, 3, 10, 1} ' New Stop (Includes T.Bar)
        aTerm = New Integer() _
        {0, 1, 2, 0, 0, 0, 0}  ' T.Bar
        ' aShiftB holds exactly the values of aSiteCode(100), and aShiftC holds those of
        ' aSiteCode(99). Change them together with those rows or they will disagree.
        aShiftB = New Integer() _
        {100, 1, 1, 3, 4, 8, 3}
        aShiftC = New Integer() _
        {99, 1, 1, 3, 3, 7, 4}

        ' Each of the three digit tables has ten seven-character strings, one per digit 0 to 9.
        ' Every Right_Hand entry is the bit-for-bit complement of the LeftHand_Odd entry for the
        ' same digit. Every LeftHand_Even entry is that Right_Hand entry reversed, so 0 gives
        ' 0001101, 1110010 and 0100111.
        LeftHand_Odd = New String() _
         {"0001101", "0011001", "0010011", "0111101", "0100011", _
        "0110001", "0101111", "0111011", "0110111", "0001011"}
        LeftHand_Even = New String() _
         {"0100111", "0110011", "0011011", "0100001", "0011101", _
        "0111001", "0000101", "0010001", "0001001", "0010111"}
        Right_Hand = New String() _
         {"1110010", "1100110", "1101100", "1000010", "1011100", _
        "1001110", "1010000", "1000100", "1001000", "1110100"}
        ' There are ten six-letter patterns of O and E, one per digit. For example, Parity(5) is
        ' OEEOOE, and Parity(0) is all O.
        Parity = New String() _
         {"OOOOOO", "OOEOEE", "OOEEOE", "OOEEEO", "OEOOEE", "OEEOOE", "OEEEOO", "OEOEOE", "OEOEEO", "OEEOEO"}

        ' Initialize the parity strings and character list since
        ' they never change. 

        sKarakteri = " !""#$%&'()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~"

        ' Each entry is an eleven-character string of 0s and 1s.
        Code_B = New String() _
        {"11011001100", "11001101100", "11001100110", "10010011000", _
        "10010001100", "10001001100", "10011001000", "10011000100", _
        "10001100100", "11001001000", "11001000100", "11000100100", _
        "10110011100", "10011011100", "10011001110", "10111001100", _
        "10011101100", "10011100110", "11001110010", "11001011100", _
        "11001001110", "11011100100", "11001110100", "11101101110", _
        "11101001100", "11100101100", "11100100110", "11101100100", _
        "11100110100", "11100110010", "11011011000", "11011000110", _
        "11000110110", "10100011000", "10001011000", "10001000110", _
        "10110001000", "10001101000", "10001100010", "11010001000", _
        "11000101000", "11000100010", "10110111000", "10110001110", _
        "10001101110", "10111011000", "10111000110", "10001110110", _
        "11101110110", "11010001110", "11000101110", "11011101000", _
        "11011100010", "11011101110", "11101011000", "11101000110", _
        "11100010110", "11101101000", "11101100010", "11100011010", _
        "11101111010", "11001000010", "11110001010", "10100110000", _
        "10100001100", "10010110000", "10010000110", "10000101100", _
        "10000100110", "10110010000", "10110000100", "10011010000", _
        "10011000010", "10000110100", "10000110010", "11000010010", _
        "11001010000", "11110111010", "11000010100", "10001111010", _
        "10100111100", "10010111100", "10010011110", "10111100100", _
        "10011110100", "10011110010", "11110100100", "11110010100", _
        "11110010010", "11011011110", "11011110110", "11110110110", _
        "10101111000", "10100011110", "10001011110", "10111101000", _
        "10111100010", "11110101000", "11110100010", "10111011110", _
        "10111101110", "11101011110", "11110101110", "11010000100", _
        "11010010000", "11010011100"}

        ' Empty printer and paper size strings, with orientation P, are the starting values before
        ' any other code in the class replaces them.
        sPrinter = ""
        sOrientation = "P"
        sPaperSize = ""
        ' Default Values
        TopMarg = 0
        LeftMarg = 0
        ' One label across and one down, with zero offsets, is the starting grid.
        BrEtikHor = 1
        BrEtikVert = 1
        EtikHorOff = 0
        EtikVertOff = 0
        ' The image element starts switched off, with zero position and size.
        LogoPec = "N"
        LogoFile = "N"
        LogoX = 0
        LogoY = 0
        LogoSir = 0
        LogoVis = 0
        ' Each text element follows the same scheme: a D or N print flag, an X/Y position, a
        ' rectangle width and height, horizontal and vertical alignment letters, a frame flag, a
        ' font name, a size and a style letter. The name element starts at 2,2 in a 60 by 10
        ' rectangle.
        ImePec = "D"
        ImeX = 2
        ImeY = 2
        ImeRectW = 60
        ImeRectH = 10
        ImeAlligneH = "L"
        ImeAlligneV = "T"
        ImePecRamka = "N"
        ImeFont = "Mac C Swiss"
        ImeGFont = 12
        ImeSFont = "R"
        ' The price starts right-aligned in a larger 24-point bold font. CenaValuta is the
        ' currency text, and the empty CenaFormat leaves no explicit number format.
        CenaPec = "D"
        CenaX = 2
        CenaY = 10
        CenaRectW = 60
        CenaRectH = 20
        CenaAlligneH = "R"
        CenaAlligneV = "T"
        CenaPecRamka = "N"
        CenaFont = "Tahoma"
        CenaGFont = 24
        CenaSFont = "B"
        CenaFormat = "" ' ### 93
        CenaValuta = "den."
        DeklPec = "D"
        DeklX = 2
        DeklY = 10
        DeklRectW = 60
        DeklRectH = 15
        DeklAlligneH = "L"
        DeklAlligneV = "B"
        DeklPecRamka = "N"
        DeklFont = "Mac C Swiss"
        DeklGFont = 7
        DeklSFont = "R"
        ' The extra text element starts off and has a zero-size rectangle, so it needs real sizes
        ' before it is switched on.
        SlTextPec = "N"
        SlTextX = 0
        SlTextY = 0
        SlTextRectW = 0
        SlTextRectH = 0
        SlTextAlligneH = "L"
        SlTextAlligneV = "T"
        SlTextPecRamka = "N"
        SlTextFont = "Mac C Swiss"
        SlTextGFont = 7
        SlTextSFont = "R"
        ' The article code element has only a position and a font, with no rectangle or alignment.
        SifArtPec = "D"
        SifArtX = 50
        SifArtY = 22
        SifArtFont = "Tahoma"
        SifArtGFont = 7
        SifArtSFont = "R"
        ' Barcode defaults are type E13, bar width 1, height 20, no rotation, with the number
        ' printed under it. The single-character variant starts off.
        BarKodPec = "D"
        BarKodX = 5
        BarKodY = 17
        PecBarKod1Kar = "N" '### 75
        BarKod1KarX = 5
        BarKod1KarY = 17
        GFontBarKod = 18
        BarKodTip = "E13" '### 75
        SirinaBar = 1
        VisinaBar = 20
        BarKodBroj = "D"
        BarKodZavrti = 0
        BarKod13Pec = "D"
        BarKod13X = 5
        BarKod13Y = 17
        Dekl2Pec = "D"
        Dekl2X = 2
        Dekl2Y = 10
        Dekl2RectW = 60
        Dekl2RectH = 15
        Dekl2AlligneH = "L"
        Dekl2AlligneV = "B"
        Dekl2PecRamka = "N"
        Dekl2Font = "Mac C Swiss"
        Dekl2GFont = 7
        Dekl2SFont = "R"
        ' The location fields all start at zero, with the separate Z/W printing switched off.
        PecZWOddelno = "N" '### 30
        LokacXYX = 0
        LokacXYY = 0
        LokacZX = 0
        LokacZY = 0
        LokacWX = 0
        LokacWY = 0
        PravVisina = 0
        PravSirina = 0
        GFontLokacXY = 40
        GFontLokacZW = 18
        ' The size element starts off, with the same layout defaults as the declaration fields.
        GoleminaPec = "N"
        GoleminaX = 2
        GoleminaY = 10
        GoleminaRectW = 60
        GoleminaRectH = 15
        GoleminaAlligneH = "L"
        GoleminaAlligneV = "B"
        GoleminaPecRamka = "N"
        GoleminaFont = "Mac C Swiss"
        GoleminaGFont = 7
        GoleminaSFont = "R"
        ' Counters start from zero, except bBrojacEtik, which starts at 1.
        iBrojac = 0
        iBrojacDosegaVkupno = 0
        bBrojacEtik = 1
        iBrEtikHor = 0
        iBrEtikVert = 0


        ' SifArt_Barkod decides below which code goes into bSif_bar: A or P give the article code,
        ' PS gives the sub-code, and anything else gives an empty string.
        SifArt_Barkod = TekParam.ZemiStr("MagStEtik_SifArt_Barkod") ' ### 37

        bStampacCombo = "" ' ### 12.V


        ' The stored procedure must return the columns Sifra_Art, Sifra_PodSif_Art, Zaliha,
        ' ImeArt, ImeVelic, ImeBoja and DeklArt. Reading a column name that is missing throws from
        ' the SqlDataReader indexer.
        Dim bCommand As String = "sp_Zaliha_Datum_BoiGolemini"

        ' szPom is never reassigned in this constructor, so the P setting of SifArt_Barkod behaves
        ' exactly like A.
        SifArt = ""
        SifPodArt = ""
        Dim szPom As String = ""
        ' S stays the stock filter whenever KojaZaliha matches none of the four cases below.
        KoiArt = "S"

        bVoForm = VoForma
        bImeFajl = ImeFajl

        ' The enum is mapped to a one-letter code for the @KoiArt parameter: NeNula becomes R,
        ' Negativni N, Pozitivni P and Nula E.
        If KojaZaliha = WTrgP.KojaZaliha.NeNula Then ' NeNula
            KoiArt = "R"
        ElseIf KojaZaliha = WTrgP.KojaZaliha.Negativni Then ' Negativni
            KoiArt = "N"
        ElseIf KojaZaliha = WTrgP.KojaZaliha.Pozitivni Then ' Pozitivni
            KoiArt = "P"
        ElseIf KojaZaliha = WTrgP.KojaZaliha.Nula Then ' Nema
            KoiArt = "E"
        End If
        ' cn must already be open, because ExecuteReader is called on it below. It must also have
        ' no other open reader.
        Cmd = New SqlClient.SqlCommand ' ### 34
        With Cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = bCommand
            .Parameters.Clear()
            ' Every filter follows one rule: an empty string sends DBNull. Otherwise
            ' Convert.ToDateTime throws on text that is not a date.
            If Datum = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum", Convert.ToDateTime(Datum)))
            End If
            If OrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                ' Convert.ToInt16 throws if OrgEd is not numeric or lies outside -32768 to 32767.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(OrgEd)))
            End If

            If KoiOe = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", KoiOe))
            End If

            If KoiArt = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiArt", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiArt", KoiArt))
            End If
            If ArtikalOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", ArtikalOd))
            End If
            If ArtikalDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", ArtikalDo))
            End If
            If Podgrupa = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podgrupa))
            End If
            If SifBoja = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Boja", DBNull.Value))
            Else
                ' Colour and size codes are sent as the integer returned by Konv.ObjVoInt, boxed
                ' with CObj.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Boja", CObj(Konv.ObjVoInt(SifBoja))))
            End If
            If SifVel = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Velic", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Velic", CObj(Konv.ObjVoInt(SifVel))))
            End If
        End With

        dr = Cmd.ExecuteReader ' ### 34

        ' Starting at -1 means the first increment gives slot 0. It also means bIndex >= 0 at the
        ' end exactly when at least one entry was added.
        Dim bIndex As Integer = -1 ' ### 34



        While dr.Read = True

            SifArt = Konv.ObjVoStr(dr("Sifra_Art"))
            SifPodArt = Konv.ObjVoStr(dr("Sifra_PodSif_Art"))
            ' Math.Abs makes negative stock count as positive quantity, so a Zaliha of -3 yields
            ' 3.
            Zalih = Math.Abs(Konv.ObjVoInt(dr("Zaliha")))


            ' BrEtik above 1 overrides the stock, so 5 gives five entries per row. Otherwise zero
            ' stock, or KolicPoZal = Ne, gives a single entry. For example, with BrEtik 0 and
            ' Zaliha 4, Da gives 4 entries and Ne gives 1. BrEtik = 1 acts like 0.
            If BrEtik > 1 Then
                Zalih = BrEtik
            ElseIf Zalih < 1 OrElse KolicPoZal = DaNe.Ne Then '### 81
                Zalih = 1
            End If

            For j = 1 To Zalih
                ' The Do block runs exactly once per pass, because Exit Do is always reached.
                Do
                    bIndex = bIndex + 1 ' ### 34
                    ' The array grows by one slot per entry. ReDim Preserve keeps the entries
                    ' already filled, and the first allocation handles the Nothing case.
                    If KojTekstEtiketa Is Nothing Then
                        ReDim KojTekstEtiketa(bIndex)
                    Else
                        ReDim Preserve KojTekstEtiketa(bIndex)
                    End If
                    i = bIndex


                    ' The name is trimmed and upper-cased.
                    KojTekstEtiketa(i).bImeart = UCase(Konv.ObjVoStr(dr("ImeArt"))).Trim

                    If SifArt_Barkod = "A" OrElse _
                        (SifArt_Barkod = "P" AndAlso szPom = "") _
                    Then
                        KojTekstEtiketa(i).bSif_bar = SifArt
                    ElseIf SifArt_Barkod = "PS" Then
                        KojTekstEtiketa(i).bSif_bar = SifPodArt
                    Else
                        KojTekstEtiketa(i).bSif_bar = "" ' ### 12.V
                    End If

                    ' Article code, size name and colour name are joined with single spaces. For
                    ' example, 1001, XL and Red give "1001 XL Red". An empty size leaves two
                    ' spaces in a row.
                    KojTekstEtiketa(i).bDeklArt = SifArt + " " + Konv.ObjVoStr(dr("ImeVelic")).Trim + " " + _
                                            Konv.ObjVoStr(dr("ImeBoja")).Trim

                    KojTekstEtiketa(i).bDekl2 = Konv.ObjVoStr(dr("DeklArt")).Trim
                    ' bSif_bar2 is always left empty here.
                    KojTekstEtiketa(i).bSif_bar2 = ""

                    ' This check follows the entry just filled, so an interruption keeps every
                    ' entry built so far. Exit While leaves the For, the Do and the While at once,
                    ' and jumps to dr.Close.
                    If bVoForm.SakaPrekin Then Exit While ' ### 34
                Exit Do ' ### 34
                Loop  ' ### 34
            Next
        End While
        ' The reader is closed on both the normal end and the interrupted path, before PecatiOpst
        ' runs.
        dr.Close()
        ' With no rows, or rows that produced no entries, nothing is passed on.
        If bIndex >= 0 Then PecatiOpst(1)

    End Sub


#End Region


    ''' <summary>
    ''' WithEvents lets methods of the class handle this PrintDocument's events through Handles
    ''' clauses.
    ''' </summary>
    Friend WithEvents pd As New System.Drawing.Printing.PrintDocument

End Class
