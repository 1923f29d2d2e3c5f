Imports System.Drawing.Printing
Imports System.Runtime.InteropServices


Partial Public Class PecEtikNov
    Inherits System.Windows.Forms.Form
#Region " Код генериран со Windows Form Designer "
    ' Code vo Private
    Private pd As New System.Drawing.Printing.PrintDocument()

    ''' <summary>
    ''' The bound 102 gives 103 rows, so the initializer must list exactly 103 rows or the
    ''' declaration will not compile. The first value of each row equals its row index, from 0 to
    ''' 102.
    ''' </summary>
    Private aSiteCode()() As Integer = New Integer(102)() { _
    New Integer() {0, 1, 2, 4, 2, 8, 2}, New Integer() {1, 1, 2, 5, 2, 8, 2}, New Integer() {2, 1, 2, 5, 2, 9, 2}, New Integer() {3, 1, 1, 4, 1, 7, 2}, _
    New Integer() {4, 1, 1, 4, 1, 8, 2}, New Integer() {5, 1, 1, 5, 1, 8, 2}, New Integer() {6, 1, 1, 4, 2, 8, 1}, New Integer() {7, 1, 1, 4, 2, 9, 1}, _
    New Integer() {8, 1, 1, 5, 2, 9, 1}, New Integer() {9, 1, 2, 5, 1, 8, 1}, New Integer() {10, 1, 2, 5, 1, 9, 1}, New Integer() {11, 1, 2, 6, 1, 9, 1}, _
    New Integer() {12, 1, 1, 3, 2, 7, 3}, New Integer() {13, 1, 1, 4, 2, 7, 3}, New Integer() {14, 1, 1, 4, 2, 8, 3}, New Integer() {15, 1, 1, 3, 3, 8, 2}, _
    New Integer() {16, 1, 1, 4, 3, 8, 2}, New Integer() {17, 1, 1, 4, 3, 9, 2}, New Integer() {18, 1, 2, 5, 3, 10, 1}, New Integer() {19, 1, 2, 5, 1, 7, 3}, _
    New Integer() {20, 1, 2, 5, 1, 8, 3}, New Integer() {21, 1, 2, 4, 3, 9, 1}, New Integer() {22, 1, 2, 5, 3, 9, 1}, New Integer() {23, 1, 3, 5, 2, 8, 3}, _
    New Integer() {24, 1, 3, 5, 1, 8, 2}, New Integer() {25, 1, 3, 6, 1, 8, 2}, New Integer() {26, 1, 3, 6, 1, 9, 2}, New Integer() {27, 1, 3, 5, 2, 9, 1}, _
    New Integer() {28, 1, 3, 6, 2, 9, 1}, New Integer() {29, 1, 3, 6, 2, 10, 1}, New Integer() {30, 1, 2, 4, 2, 7, 2}, New Integer() {31, 1, 2, 4, 2, 9, 2}, _
    New Integer() {32, 1, 2, 6, 2, 9, 2}, New Integer() {33, 1, 1, 3, 1, 7, 2}, New Integer() {34, 1, 1, 5, 1, 7, 2}, New Integer() {35, 1, 1, 5, 1, 9, 2}, _
    New Integer() {36, 1, 1, 3, 2, 8, 1}, New Integer() {37, 1, 1, 5, 2, 8, 1}, New Integer() {38, 1, 1, 5, 2, 10, 1}, New Integer() {39, 1, 2, 4, 1, 8, 1}, _
    New Integer() {40, 1, 2, 6, 1, 8, 1}, New Integer() {41, 1, 2, 6, 1, 10, 1}, New Integer() {42, 1, 1, 3, 2, 6, 3}, New Integer() {43, 1, 1, 3, 2, 8, 3}, _
    New Integer() {44, 1, 1, 5, 2, 8, 3}, New Integer() {45, 1, 1, 3, 3, 7, 2}, New Integer() {46, 1, 1, 3, 3, 9, 2}, New Integer() {47, 1, 1, 5, 3, 9, 2}, _
    New Integer() {48, 1, 3, 5, 3, 9, 2}, New Integer() {49, 1, 2, 4, 1, 8, 3}, New Integer() {50, 1, 2, 6, 1, 8, 3}, New Integer() {51, 1, 2, 4, 3, 8, 1}, _
    New Integer() {52, 1, 2, 4, 3, 10, 1}, New Integer() {53, 1, 2, 4, 3, 8, 3}, New Integer() {54, 1, 3, 5, 1, 7, 2}, New Integer() {55, 1, 3, 5, 1, 9, 2}, _
    New Integer() {56, 1, 3, 7, 1, 9, 2}, New Integer() {57, 1, 3, 5, 2, 8, 1}, New Integer() {58, 1, 3, 5, 2, 10, 1}, New Integer() {59, 1, 3, 7, 2, 10, 1}, _
    New Integer() {60, 1, 3, 5, 4, 10, 1}, New Integer() {61, 1, 2, 5, 1, 10, 1}, New Integer() {62, 1, 4, 8, 1, 10, 1}, New Integer() {63, 1, 1, 3, 1, 6, 2}, _
    New Integer() {64, 1, 1, 3, 1, 8, 2}, New Integer() {65, 1, 1, 4, 1, 6, 2}, New Integer() {66, 1, 1, 4, 1, 9, 2}, New Integer() {67, 1, 1, 6, 1, 8, 2}, _
    New Integer() {68, 1, 1, 6, 1, 9, 2}, New Integer() {69, 1, 1, 3, 2, 7, 1}, New Integer() {70, 1, 1, 3, 2, 9, 1}, New Integer() {71, 1, 1, 4, 2, 7, 1}, _
    New Integer() {72, 1, 1, 4, 2, 10, 1}, New Integer() {73, 1, 1, 6, 2, 9, 1}, New Integer() {74, 1, 1, 6, 2, 10, 1}, New Integer() {75, 1, 2, 7, 1, 10, 1}, _
    New Integer() {76, 1, 2, 5, 1, 7, 1}, New Integer() {77, 1, 4, 6, 3, 10, 1}, New Integer() {78, 1, 2, 7, 1, 9, 1}, New Integer() {79, 1, 1, 5, 4, 10, 1}, _
    New Integer() {80, 1, 1, 3, 1, 6, 4}, New Integer() {81, 1, 1, 4, 1, 6, 4}, New Integer() {82, 1, 1, 4, 1, 7, 4}, New Integer() {83, 1, 1, 3, 4, 9, 1}, _
    New Integer() {84, 1, 1, 4, 4, 9, 1}, New Integer() {85, 1, 1, 4, 4, 10, 1}, New Integer() {86, 1, 4, 6, 1, 9, 1}, New Integer() {87, 1, 4, 7, 1, 9, 1}, _
    New Integer() {88, 1, 4, 7, 1, 10, 1}, New Integer() {89, 1, 2, 4, 2, 7, 4}, New Integer() {90, 1, 2, 4, 4, 9, 2}, New Integer() {91, 1, 4, 6, 2, 9, 2}, _
    New Integer() {92, 1, 1, 3, 1, 5, 4}, New Integer() {93, 1, 1, 3, 1, 7, 4}, New Integer() {94, 1, 1, 5, 1, 7, 4}, New Integer() {95, 1, 1, 3, 4, 8, 1}, _
    New Integer() {96, 1, 1, 3, 4, 10, 1}, New Integer() {97, 1, 4, 6, 1, 8, 1}, New Integer() {98, 1, 4, 6, 1, 10, 1}, New Integer() {99, 1, 1, 3, 3, 7, 4}, _
    New Integer() {100, 1, 1, 3, 4, 8, 3}, New Integer() {101, 1, 3, 5, 1, 7, 4}, New Integer() {102, 1, 4, 6, 1, 8, 3}}

    ''' <summary>
    ''' Each of the three digit tables holds ten 7-character patterns, one for each index from 0 to
    ''' 9. The index must stay in the range 0 to 9.
    ''' </summary>
    Dim LeftHand_Odd() As String = {"0001101", "0011001", "0010011", "0111101", "0100011", "0110001", "0101111", "0111011", "0110111", "0001011"}
    Dim LeftHand_Even() As String = {"0100111", "0110011", "0011011", "0100001", "0011101", "0111001", "0000101", "0010001", "0001001", "0010111"}
    Dim Right_Hand() As String = {"1110010", "1100110", "1101100", "1000010", "1011100", "1001110", "1010000", "1000100", "1001000", "1110100"}
    ''' <summary>
    ''' Ten 6-letter strings of O and E, one for each index from 0 to 9.
    ''' </summary>
    Dim Parity() As String = {"OOOOOO", "OOEOEE", "OOEEOE", "OOEEEO", "OEOOEE", "OEEOOE", "OEEEOO", "OEOEOE", "OEOEEO", "OEEOEO"}

    ''' <summary>
    ''' The doubled quote stands for one quote character in a VB string, so the text holds 95
    ''' characters running from the space to the tilde.
    ''' </summary>
    Private sKarakteri As String = " !""#$%&'()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~"

    ''' <summary>
    ''' There are 106 patterns, indices 0 to 105, matching the 0 to 105 numbering of aSiteCode and
    ''' the start rows. Every pattern is 11 characters of 0 and 1, so any added or changed entry
    ''' must keep that length.
    ''' </summary>
    Dim Code_B() As String = { _
    "11011001100", "11001101100", "11001100110", "10010011000", "10010001100", "10001001100", "10011001000", "10011000100", _
    "10001100100", "11001001000", "11001000100", "11000100100", "10110011100", "10011011100", "10011001110", "10111001100", _
    "10011101100", "10011100110", "11001110010", "11001011100", "11001001110", "11011100100", "11001110100", "11101101110", _
    "11101001100", "11100101100", "11100100110", "11101100100", "11100110100", "11100110010", "11011011000", "11011000110", _
    "11000110110", "10100011000", "10001011000", "10001000110", "10110001000", "10001101000", "10001100010", "11010001000", _
    "11000101000", "11000100010", "10110111000", "10110001110", "10001101110", "10111011000", "10111000110", "10001110110", _
    "11101110110", "11010001110", "11000101110", "11011101000", "11011100010", "11011101110", "11101011000", "11101000110", _
    "11100010110", "11101101000", "11101100010", "11100011010", "11101111010", "11001000010", "11110001010", "10100110000", _
    "10100001100", "10010110000", "10010000110", "10000101100", "10000100110", "10110010000", "10110000100", "10011010000", _
    "10011000010", "10000110100", "10000110010", "11000010010", "11001010000", "11110111010", "11000010100", "10001111010", _
    "10100111100", "10010111100", "10010011110", "10111100100", "10011110100", "10011110010", "11110100100", "11110010100", _
    "11110010010", "11011011110", "11011110110", "11110110110", "10101111000", "10100011110", "10001011110", "10111101000", _
    "10111100010", "11110101000", "11110100010", "10111011110", "10111101110", "11101011110", "11110101110", "11010000100", _
    "11010010000", "11010011100"}



    ' Code vo Public
    Public Sub New(ByVal VoForma As EkranOpst, ByVal ImeFajl As String, ByVal ImePrinter As String, ByVal wSifKup As String, ByVal wSifObj As String, ByVal wBrutoTez As Decimal, ByVal wNetoTez As Decimal, ByVal wBrojKutija As String)


        ' In VB the base constructor call must be the first statement of the constructor.
        MyBase.New()

        ' Portrait orientation is set here. sPaperSize is left empty.
        sPrinter = "ETISYS EP-725"
        sOrientation = "P"
        sPaperSize = ""

        '1. Najpred setiraj ги променливите за оваа Etiketa, t.e. Offset,Top,Left,Width,Height
        TopMarg = 0
        LeftMarg = 0

        ' One label across and one down per sheet, so the offsets that follow stay at zero.
        BrEtikHor = 1
        BrEtikVert = 1

        EtikHorOff = 0
        EtikVertOff = 0
        EtikRamka = "N"

        LogoPec = "N"
        LogoFile = ""
        LogoX = 0
        LogoY = 0
        LogoSir = 24
        LogoVis = 24

        ' The name block is printed from the point (5, 2) inside a 250 by 40 rectangle, aligned
        ' left and top.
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


        ' The price block is printed right aligned in a 200 by 40 rectangle, in bold at size 22.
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

        ' Two decimals, matching the ".00" ending of CenaFormat.
        CenaDecimali = 2
        CenaValuta = "den."
        ' This format groups thousands and keeps at least one integer digit with two decimals. For
        ' example, 1234.5 gives "1,234.50" when the culture uses a comma as the group separator,
        ' and 0.5 gives "0.50".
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

        ' The number under the bar code is printed, with bars of width 1 and height 20.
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

        'Numerator
        iBrojac = 0
        iBrojacDosegaVkupno = 0
        bBrojacEtik = 1

        iBrEtikHor = 0
        iBrEtikVert = 0

        ' Slobodni Linii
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


        ' Vo Euro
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
        ' This is the same pattern as CenaFormat, with two decimals to match ECenaDecimali.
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
        ' The weight format keeps three decimals. For example, 1234.5 gives "1,234.500" when the
        ' culture uses a comma as the group separator.
        TezinaFormat = "###,###,###0.000"

        Kurs = 0.0
        DodajPakDekl = ""
        bSifKup = ""
        bImePrinter = ""
        ' bImePret is trimmed here, while the sender line built later reads TekParam.ImePret
        ' directly.
        bImePret = TekParam.ImePret.Trim()

        ' Od Konfig 
        bImeFajl = ImeFajl
        ' The printer name passed in by the caller is kept in bImePrinter, separate from sPrinter
        ' set above.
        bImePrinter = ImePrinter

        ' The calling screen is stored so it can be reached after construction.
        bVoForm = VoForma

        Dim a As Greski
        Dim KP As BazaKomint
        Dim iE As Integer

        ' Only one label text is prepared. ReDim gives exactly one element, index 0, and iE stays
        ' 0 for the rest of the constructor.
        ReDim KojTekstEtiketa(0)
        iE = 0

        KP = New BazaKomint
        ' If the customer cannot be loaded, the name block is left empty. The sender and weight
        ' texts below are still filled in and the label still prints.
        If KP.Podigni(wSifKup, PodigniOpcii.Postoecki, a) = True Then

            ' The customer name is always the first line. Every later part is appended after a CR
            ' LF.
            KojTekstEtiketa(iE).bImeart = (KP.ImeKup) + Chr(13) + Chr(10)
            ' A site code of zero or less means no site is given, so the customer's own address
            ' and town are printed instead.
            If Konv.ObjVoInt(wSifObj) > 0 Then
                Dim wImeObj, wImeArt, wEMB As String
                wImeObj = BazaKObj.ImeDaj(wSifKup, wSifObj)
                ' A site code that yields an empty site name also falls back to the customer's
                ' address and town.
                If wImeObj <> "" Then

                    KojTekstEtiketa(iE).bImeart = KojTekstEtiketa(iE).bImeart + wImeObj + Chr(13) + Chr(10)
                    KojTekstEtiketa(iE).bImeart = KojTekstEtiketa(iE).bImeart + wImeArt + Chr(13) + Chr(10) + wEMB
                Else
                    KojTekstEtiketa(iE).bImeart = KojTekstEtiketa(iE).bImeart + (KP.Adresa) + Chr(13) + Chr(10)
                    ' The town is the last line, so no CR LF follows it.
                    KojTekstEtiketa(iE).bImeart = KojTekstEtiketa(iE).bImeart + (KP.SMesto)
                End If
            Else
                KojTekstEtiketa(iE).bImeart = KojTekstEtiketa(iE).bImeart + (KP.Adresa) + Chr(13) + Chr(10)
                KojTekstEtiketa(iE).bImeart = KojTekstEtiketa(iE).bImeart + (KP.SMesto)
            End If
        Else
            KojTekstEtiketa(iE).bImeart = ""
        End If
        ' The sender block is three lines: name, address and town. It uses TekParam.ImePret as is,
        ' not the trimmed copy kept in bImePret.
        KojTekstEtiketa(iE).bIme_3 = TekParam.ImePret + Chr(13) + Chr(10) + TekParam.AdresaPret + Chr(13) + Chr(10) + (TekParam.MestoPret)
        ' "0.00" always gives two decimals, and the separator comes from the current culture. For
        ' example, 3.5 prints as "Neto Kgr:3.50", with no space after the colon.
        KojTekstEtiketa(iE).bIme_4 = "Neto Kgr:" + wNetoTez.ToString("0.00")
        ' The gross weight uses the same two-decimal format, so 12 prints as "Bruto Kgr:12.00".
        KojTekstEtiketa(iE).bImePodg = "Bruto Kgr:" + wBrutoTez.ToString("0.00")
        ' pecti ja etiketata
        PecatiOpst(1)

    End Sub
#End Region

End Class
