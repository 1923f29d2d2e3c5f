' Builds and immediately prints one GS1 meat label from the values passed to the form's
' constructor. The constructor first loads fixed symbol tables and a full set of layout defaults
' into the class's fields. It then checks the GS1 barcode text with BarAnalizaGS1.DekodirajBarKod.
' Only when that check succeeds does it fill a one-row KojTekstEtiketa array with the article,
' lot, date and origin values and pass the requested label count to PecatiOpst. Because PecatiOpst
' is called from inside the constructor, every field assignment here must come before that call so
' the fields already hold their values when it runs.
Imports System.Drawing.Printing
Imports StaticMetodi.IzdelajBarKod
Imports StaticMetodi.TrgProcs

Partial Public Class PecEtikGS1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The steps run in a fixed order: tables and defaults, then bVoForm and bImeFajl, then the
    ''' barcode check, then the label row, then printing. A barcode that fails the check ends
    ''' construction after the defaults are set but before KojTekstEtiketa is rebuilt, so PecatiOpst
    ''' is never reached. RokUpotreba is read as three two-character groups. Kolic is formatted to
    ''' at most three decimals. A negative KolkuEtik fills the row without printing.
    ''' </summary>
    Public Sub New(ByVal VoForma As EkranOpst, ByVal SifArt As String, ByVal ImeArt As String, _
                   ByVal GS1Barkod As String, ByVal Lotbr As String, ByVal RokUpotreba As String, _
                   ByVal KolkuEtik As Integer, ByVal Kolic As Decimal, _
                   ByVal ImeFajl As String, ByVal RodenoVo As String, ByVal OdgledanoVo As String, _
                   ByVal ZaklanoVo As String, ByVal DatKolenje As Date, ByVal DaSeCuvaDo As String, _
                   ByVal RasecenoVo As String, ByVal DatRasekuv As Date, ByVal Uvoznik As String, _
                   ByVal ProizPakuv As String, ByVal DeklArt As String, _
                   ByVal DatRagjanje As Date, ByVal Rasa As String, ByVal BrMark As String, _
                   ByVal BrZdrSert As String)

        ' PaperOrient and sOrientation are separate fields that both start as "P"; setting one
        ' does not change the other.
        PaperOrient = "P"
        ' A new PrintDocument is created every time this constructor runs.
        pd = New PrintDocument
        ProcitajKonfig = New Zemi
        ' bKojaEtiketa starts empty for each new form.
        bKojaEtiketa = ""

        ' Table of 103 rows, indexes 0 to 102, each holding seven integers. The first value of
        ' every row repeats its own index, so aSiteCode(n)(0) equals n for every n. The other six
        ' values of every row lie between 1 and 10.
        aSiteCode = New Integer(102)() { _
         New Integer(6) {0, 1, 2, 4, 2, 8, 2}, _
         New Integer(6) {1, 1, 2, 5, 2, 8, 2}, _
         New Integer(6) {2, 1, 2, 5, 2, 9, 2}, _
         New Integer(6) {3, 1, 1, 4, 1, 7, 2}, _
         New Integer(6) {4, 1, 1, 4, 1, 8, 2}, _
         New Integer(6) {5, 1, 1, 5, 1, 8, 2}, _
         New Integer(6) {6, 1, 1, 4, 2, 8, 1}, _
         New Integer(6) {7, 1, 1, 4, 2, 9, 1}, _
         New Integer(6) {8, 1, 1, 5, 2, 9, 1}, _
         New Integer(6) {9, 1, 2, 5, 1, 8, 1}, _
         New Integer(6) {10, 1, 2, 5, 1, 9, 1}, _
         New Integer(6) {11, 1, 2, 6, 1, 9, 1}, _
         New Integer(6) {12, 1, 1, 3, 2, 7, 3}, _
         New Integer(6) {13, 1, 1, 4, 2, 7, 3}, _
         New Integer(6) {14, 1, 1, 4, 2, 8, 3}, _
         New Integer(6) {15, 1, 1, 3, 3, 8, 2}, _
         New Integer(6) {16, 1, 1, 4, 3, 8, 2}, _
         New Integer(6) {17, 1, 1, 4, 3, 9, 2}, _
         New Integer(6) {18, 1, 2, 5, 3, 10, 1}, _
         New Integer(6) {19, 1, 2, 5, 1, 7, 3}, _
         New Integer(6) {20, 1, 2, 5, 1, 8, 3}, _
         New Integer(6) {21, 1, 2, 4, 3, 9, 1}, _
         New Integer(6) {22, 1, 2, 5, 3, 9, 1}, _
         New Integer(6) {23, 1, 3, 5, 2, 8, 3}, _
         New Integer(6) {24, 1, 3, 5, 1, 8, 2}, _
         New Integer(6) {25, 1, 3, 6, 1, 8, 2}, _
         New Integer(6) {26, 1, 3, 6, 1, 9, 2}, _
         New Integer(6) {27, 1, 3, 5, 2, 9, 1}, _
         New Integer(6) {28, 1, 3, 6, 2, 9, 1}, _
         New Integer(6) {29, 1, 3, 6, 2, 10, 1}, _
         New Integer(6) {30, 1, 2, 4, 2, 7, 2}, _
         New Integer(6) {31, 1, 2, 4, 2, 9, 2}, _
         New Integer(6) {32, 1, 2, 6, 2, 9, 2}, _
         New Integer(6) {33, 1, 1, 3, 1, 7, 2}, _
         New Integer(6) {34, 1, 1, 5, 1, 7, 2}, _
         New Integer(6) {35, 1, 1, 5, 1, 9, 2}, _
         New Integer(6) {36, 1, 1, 3, 2, 8, 1}, _
         New Integer(6) {37, 1, 1, 5, 2, 8, 1}, _
         New Integer(6) {38, 1, 1, 5, 2, 10, 1}, _
         New Integer(6) {39, 1, 2, 4, 1, 8, 1}, _
         New Integer(6) {40, 1, 2, 6, 1, 8, 1}, _
         New Integer(6) {41, 1, 2, 6, 1, 10, 1}, _
         New Integer(6) {42, 1, 1, 3, 2, 6, 3}, _
         New Integer(6) {43, 1, 1, 3, 2, 8, 3}, _
         New Integer(6) {44, 1, 1, 5, 2, 8, 3}, _
         New Integer(6) {45, 1, 1, 3, 3, 7, 2}, _
         New Integer(6) {46, 1, 1, 3, 3, 9, 2}, _
         New Integer(6) {47, 1, 1, 5, 3, 9, 2}, _
         New Integer(6) {48, 1, 3, 5, 3, 9, 2}, _
         New Integer(6) {49, 1, 2, 4, 1, 8, 3}, _
         New Integer(6) {50, 1, 2, 6, 1, 8, 3}, _
         New Integer(6) {51, 1, 2, 4, 3, 8, 1}, _
         New Integer(6) {52, 1, 2, 4, 3, 10, 1}, _
         New Integer(6) {53, 1, 2, 4, 3, 8, 3}, _
         New Integer(6) {54, 1, 3, 5, 1, 7, 2}, _
         New Integer(6) {55, 1, 3, 5, 1, 9, 2}, _
         New Integer(6) {56, 1, 3, 7, 1, 9, 2}, _
         New Integer(6) {57, 1, 3, 5, 2, 8, 1}, _
         New Integer(6) {58, 1, 3, 5, 2, 10, 1}, _
         New Integer(6) {59, 1, 3, 7, 2, 10, 1}, _
         New Integer(6) {60, 1, 3, 5, 4, 10, 1}, _
         New Integer(6) {61, 1, 2, 5, 1, 10, 1}, _
         New Integer(6) {62, 1, 4, 8, 1, 10, 1}, _
         New Integer(6) {63, 1, 1, 3, 1, 6, 2}, _
         New Integer(6) {64, 1, 1, 3, 1, 8, 2}, _
         New Integer(6) {65, 1, 1, 4, 1, 6, 2}, _
         New Integer(6) {66, 1, 1, 4, 1, 9, 2}, _
         New Integer(6) {67, 1, 1, 6, 1, 8, 2}, _
         New Integer(6) {68, 1, 1, 6, 1, 9, 2}, _
         New Integer(6) {69, 1, 1, 3, 2, 7, 1}, _
         New Integer(6) {70, 1, 1, 3, 2, 9, 1}, _
         New Integer(6) {71, 1, 1, 4, 2, 7, 1}, _
         New Integer(6) {72, 1, 1, 4, 2, 10, 1}, _
         New Integer(6) {73, 1, 1, 6, 2, 9, 1}, _
         New Integer(6) {74, 1, 1, 6, 2, 10, 1}, _
         New Integer(6) {75, 1, 2, 7, 1, 10, 1}, _
         New Integer(6) {76, 1, 2, 5, 1, 7, 1}, _
         New Integer(6) {77, 1, 4, 6, 3, 10, 1}, _
         New Integer(6) {78, 1, 2, 7, 1, 9, 1}, _
         New Integer(6) {79, 1, 1, 5, 4, 10, 1}, _
         New Integer(6) {80, 1, 1, 3, 1, 6, 4}, _
         New Integer(6) {81, 1, 1, 4, 1, 6, 4}, _
         New Integer(6) {82, 1, 1, 4, 1, 7, 4}, _
         New Integer(6) {83, 1, 1, 3, 4, 9, 1}, _
         New Integer(6) {84, 1, 1, 4, 4, 9, 1}, _
         New Integer(6) {85, 1, 1, 4, 4, 10, 1}, _
         New Integer(6) {86, 1, 4, 6, 1, 9, 1}, _
         New Integer(6) {87, 1, 4, 7, 1, 9, 1}, _
         New Integer(6) {88, 1, 4, 7, 1, 10, 1}, _
         New Integer(6) {89, 1, 2, 4, 2, 7, 4}, _
         New Integer(6) {90, 1, 2, 4, 4, 9, 2}, _
         New Integer(6) {91, 1, 4, 6, 2, 9, 2}, _
         New Integer(6) {92, 1, 1, 3, 1, 5, 4}, _
         New Integer(6) {93, 1, 1, 3, 1, 7, 4}, _
         New Integer(6) {94, 1, 1, 5, 1, 7, 4}, _
         New Integer(6) {95, 1, 1, 3, 4, 8, 1}, _
         New Integer(6) {96, 1, 1, 3, 4, 10, 1}, _
         New Integer(6) {97, 1, 4, 6, 1, 8, 1}, _
         New Integer(6) {98, 1, 4, 6, 1, 10, 1}, _
         New Integer(6) {99, 1, 1, 3, 3, 7, 4}, _
         New Integer(6) {100, 1, 1, 3, 4, 8, 3}, _
         New Integer(6) {101, 1, 3, 5, 1, 7, 4}, _
         New Integer(6) {102, 1, 4, 6, 1, 8, 3}}

        ' The three start rows continue the numbering of aSiteCode with first values 103, 104 and
        ' 105. They keep the same seven-value layout as the table rows.
        aStartA = New Integer(6) {103, 1, 2, 4, 1, 9, 1}
        aStartB = New Integer(6) {104, 1, 2, 4, 1, 7, 1}
        aStartC = New Integer(6) {105, 1, 2, 4, 1, 7, 3}

        ' aStop and aTerm both begin with 0 instead of an index like the rows above, and aTerm's
        ' last four values are all 0.
        aStop = New Integer(6) {0, 1, 2, 6, 3, 10, 1}
        aTerm = New Integer(6) {0, 1, 2, 0, 0, 0, 0}

        ' aShiftB and aShiftC repeat rows 100 and 99 of aSiteCode value for value, so a change to
        ' either of those table rows has to be matched here.
        aShiftB = New Integer(6) {100, 1, 1, 3, 4, 8, 3}
        aShiftC = New Integer(6) {99, 1, 1, 3, 3, 7, 4}

        ' Three ten-entry tables of seven-character 0/1 strings, indexed by a digit 0 to 9. Each
        ' Right_Hand entry is the bit-by-bit inverse of the matching LeftHand_Odd entry, for
        ' example "0001101" and "1110010". Each LeftHand_Even entry is the matching Right_Hand
        ' entry read backwards, for example "1110010" and "0100111".
        LeftHand_Odd = New String(9) {"0001101", "0011001", "0010011", "0111101", "0100011", "0110001", "0101111", "0111011", "0110111", "0001011"}
        LeftHand_Even = New String(9) {"0100111", "0110011", "0011011", "0100001", "0011101", "0111001", "0000101", "0010001", "0001001", "0010111"}
        Right_Hand = New String(9) {"1110010", "1100110", "1101100", "1000010", "1011100", "1001110", "1010000", "1000100", "1001000", "1110100"}
        ' Parity holds one six-letter string of O and E per digit 0 to 9; every entry starts with
        ' O, and entry 0 is all O.
        Parity = New String(9) {"OOOOOO", "OOEOEE", "OOEEOE", "OOEEEO", "OEOOEE", "OEEOOE", "OEEEOO", "OEOEOE", "OEOEEO", "OEEOEO"}

        ' sKarakteri lists the printable ASCII characters from space through tilde in code order,
        ' 95 in all. A character's position in this string is therefore its ASCII code minus 32:
        ' "A" (code 65) sits at position 33. The doubled quote in the literal stands for a single
        ' quote character.
        sKarakteri _
            = " !""#$%&'()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~"
        ' Code_B has 106 entries, indexes 0 to 105, the same range covered by the first values of
        ' aSiteCode and the three start rows. Each entry is an eleven-character string of 0s and
        ' 1s.
        Code_B = New String(105) {"11011001100", "11001101100", "11001100110", "10010011000", _
                "10010001100", "10001001100", "10011001000", "10011000100", "10001100100", "11001001000", _
                "11001000100", "11000100100", "10110011100", "10011011100", "10011001110", "10111001100", _
                "10011101100", "10011100110", "11001110010", "11001011100", "11001001110", "11011100100", _
                "11001110100", "11101101110", "11101001100", "11100101100", "11100100110", "11101100100", _
                "11100110100", "11100110010", "11011011000", "11011000110", "11000110110", "10100011000", _
                "10001011000", "10001000110", "10110001000", "10001101000", "10001100010", "11010001000", _
                "11000101000", "11000100010", "10110111000", "10110001110", "10001101110", "10111011000", _
                "10111000110", "10001110110", "11101110110", "11010001110", "11000101110", "11011101000", _
                "11011100010", "11011101110", "11101011000", "11101000110", "11100010110", "11101101000", _
                "11101100010", "11100011010", "11101111010", "11001000010", "11110001010", "10100110000", _
                "10100001100", "10010110000", "10010000110", "10000101100", "10000100110", "10110010000", _
                "10110000100", "10011010000", "10011000010", "10000110100", "10000110010", "11000010010", _
                "11001010000", "11110111010", "11000010100", "10001111010", "10100111100", "10010111100", _
                "10010011110", "10111100100", "10011110100", "10011110010", "11110100100", "11110010100", _
                "11110010010", "11011011110", "11011110110", "11110110110", "10101111000", "10100011110", _
                "10001011110", "10111101000", "10111100010", "11110101000", "11110100010", "10111011110", _
                "10111101110", "11101011110", "11110101110", "11010000100", "11010010000", "11010011100"}

        ' sPrinter starts as the name returned by DajImeDefaultPrinter rather than a fixed value.
        sPrinter = DajImeDefaultPrinter()
        sOrientation = "P"
        sPaperSize = ""
        ' Margins and label offsets start at 0, and the sheet grid starts at one label across
        ' (BrEtikHor) by one label down (BrEtikVert).
        TopMarg = 0
        LeftMarg = 0
        BrEtikHor = 1
        BrEtikVert = 1
        EtikHorOff = 0
        EtikVertOff = 0
        ' EtikRamka and LogoPec start as "N" and LogoFile starts empty; the 24 by 24 logo size is
        ' only a starting value.
        EtikRamka = "N"
        LogoPec = "N"
        LogoFile = ""
        LogoX = 0
        LogoY = 0
        LogoSir = 24
        LogoVis = 24
        ' Each label element gets its own block of fields with the same suffix pattern: a Pec
        ' flag, X and Y, RectW and RectH, AlligneH and AlligneV letters, a PecRamka flag, a font
        ' name, a GFont size and an SFont letter. Most blocks also have Tekst and Zamena strings.
        ' Defaults repeat across blocks (5, 2, 250 by 40, "L", "T", "Mac C Swiss", 9, "R"), so
        ' every element block starts with identical position and box values.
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

        ' The barcode block has no box or alignment fields. It starts at position 10, 65 with font
        ' size 7, bar width 1 and bar height 20.
        BarKodPec = "D"
        BarKodX = 10 '(NOMENKLATURA1X.Text)
        BarKodY = 65  '(NOMENKLATURA1Y.Text)
        GFontBarKod = 7
        SirinaBar = 1 '(BARSIRCTRL.Text)
        VisinaBar = 20 '(BARVISCTRL.Text)
        BarKodBroj = "D"

        ItemCodePec = "D"
        ItemCodeX = 5 '(NOMENKLATURA1X.Text)
        ItemCodeY = 2  '(NOMENKLATURA1Y.Text)
        ItemCodeRectW = 250 '(ITEMCODESIRCTRL.Text)
        ItemCodeRectH = 40 '(ITEMCODEVISCTRL.Text)
        ItemCodeAlligneH = "L"
        ItemCodeAlligneV = "T"
        ItemCodePecRamka = "N"
        ItemCodeFont = "Mac C Swiss"
        ItemCodeGFont = 9
        ItemCodeSFont = "R"

        ContentPec = "D"
        ContentX = 5 '(NOMENKLATURA1X.Text)
        ContentY = 2  '(NOMENKLATURA1Y.Text)
        ContentRectW = 250 '(CONTENTSIRCTRL.Text)
        ContentRectH = 40 '(CONTENTVISCTRL.Text)
        ContentAlligneH = "L"
        ContentAlligneV = "T"
        ContentPecRamka = "N"
        ContentFont = "Mac C Swiss"
        ContentGFont = 9
        ContentSFont = "R"

        ' Both ends of the count line start at 5, 2, so the line starts with zero length.
        CountLineX1 = 5
        CountLineX2 = 5
        CountLineY1 = 2
        CountLineY2 = 2

        CountPec = "D"
        CountX = 5 '(NOMENKLATURA1X.Text)
        CountY = 2  '(NOMENKLATURA1Y.Text)
        CountRectW = 250 '(COUNTSIRCTRL.Text)
        CountRectH = 40 '(COUNTVISCTRL.Text)
        CountAlligneH = "L"
        CountAlligneV = "T"
        CountPecRamka = "N"
        CountFont = "Mac C Swiss"
        CountGFont = 9
        CountSFont = "R"
        ' CountTekst, BatchTekst, BBeforeTekst and the other Tekst fields start empty; only
        ' MegOznakaTekst has a non-empty default, "MK".
        CountTekst = ""

        BatchPec = "D"
        BatchX = 5 '(NOMENKLATURA1X.Text)
        BatchY = 2  '(NOMENKLATURA1Y.Text)
        BatchRectW = 250 '(BATCHSIRCTRL.Text)
        BatchRectH = 40 '(BATCHVISCTRL.Text)
        BatchAlligneH = "L"
        BatchAlligneV = "T"
        BatchPecRamka = "N"
        BatchFont = "Mac C Swiss"
        BatchGFont = 9
        BatchSFont = "R"
        BatchTekst = ""

        BBeforePec = "D"
        BBeforeX = 5 '(NOMENKLATURA1X.Text)
        BBeforeY = 2  '(NOMENKLATURA1Y.Text)
        BBeforeRectW = 250 '(BESTBEFORESIRCTRL.Text)
        BBeforeRectH = 40 '(BESTBEFOREVISCTRL.Text)
        BBeforeAlligneH = "L"
        BBeforeAlligneV = "T"
        BBeforePecRamka = "N"
        BBeforeFont = "Mac C Swiss"
        BBeforeGFont = 9
        BBeforeSFont = "R"
        BBeforeTekst = ""

        ' The Firma block has only position and font fields, with no box, alignment, frame or
        ' Tekst fields.
        FirmaPec = "D"
        FirmaX = 5 '(NOMENKLATURA1X.Text)
        FirmaY = 2  '(NOMENKLATURA1Y.Text)
        FirmaFont = "Mac C Swiss"
        FirmaGFont = 9
        FirmaSFont = "R"

        SifraPec = "D"
        SifraX = 5  '(NOMENKLATURA1X.Text)
        SifraY = 2   '(NOMENKLATURA1Y.Text)
        SifraRectW = 250  '(SIFRASIRCTRL.Text)
        SifraRectH = 40  '(SIFRAVISCTRL.Text)
        SifraAlligneH = "L"
        SifraAlligneV = "T"
        SifraPecRamka = "N"
        SifraFont = "Mac C Swiss"
        SifraGFont = 9
        SifraSFont = "R"

        RodenoVoPec = "D"
        RodenoVoX = 5 '(NOMENKLATURA1X.Text)
        RodenoVoY = 2  '(NOMENKLATURA1Y.Text)
        RodenoVoRectW = 250 '(RODENOVOSIRCTRL.Text)
        RodenoVoRectH = 40 '(RODENOVOVISCTRL.Text)
        RodenoVoAlligneH = "L"
        RodenoVoAlligneV = "T"
        RodenoVoPecRamka = "N"
        RodenoVoFont = "Mac C Swiss"
        RodenoVoGFont = 9
        RodenoVoSFont = "R"
        RodenoVoTekst = ""
        RodenoVoZamena = ""

        OdgledanoVoPec = "D"
        OdgledanoVoX = 5 '(NOMENKLATURA1X.Text)
        OdgledanoVoY = 2  '(NOMENKLATURA1Y.Text)
        OdgledanoVoRectW = 250 '(ODGLEDANOVOSIRCTRL.Text)
        OdgledanoVoRectH = 40 '(ODGLEDANOVOVISCTRL.Text)
        OdgledanoVoAlligneH = "L"
        OdgledanoVoAlligneV = "T"
        OdgledanoVoPecRamka = "N"
        OdgledanoVoFont = "Mac C Swiss"
        OdgledanoVoGFont = 9
        OdgledanoVoSFont = "R"
        OdgledanoVoTekst = ""
        OdgledanoVoZamena = ""

        ZaklanoVoPec = "D"
        ZaklanoVoX = 5 '(NOMENKLATURA1X.Text)
        ZaklanoVoY = 2  '(NOMENKLATURA1Y.Text)
        ZaklanoVoRectW = 250 '(ZAKLANOVOSIRCTRL.Text)
        ZaklanoVoRectH = 40 '(ZAKLANOVOVISCTRL.Text)
        ZaklanoVoAlligneH = "L"
        ZaklanoVoAlligneV = "T"
        ZaklanoVoPecRamka = "N"
        ZaklanoVoFont = "Mac C Swiss"
        ZaklanoVoGFont = 9
        ZaklanoVoSFont = "R"
        ZaklanoVoTekst = ""
        ZaklanoVoZamena = ""

        DatKolenjePec = "D"
        DatKolenjeX = 5 '(NOMENKLATURA1X.Text)
        DatKolenjeY = 2  '(NOMENKLATURA1Y.Text)
        DatKolenjeRectW = 250 '(DATKOLENJESIRCTRL.Text)
        DatKolenjeRectH = 40 '(DATKOLENJEVISCTRL.Text)
        DatKolenjeAlligneH = "L"
        DatKolenjeAlligneV = "T"
        DatKolenjePecRamka = "N"
        DatKolenjeFont = "Mac C Swiss"
        DatKolenjeGFont = 9
        DatKolenjeSFont = "R"
        DatKolenjeTekst = ""
        DatKolenjeZamena = ""

        DaSeCuvaDoPec = "D"
        DaSeCuvaDoX = 5
        DaSeCuvaDoY = 2
        DaSeCuvaDoRectW = 250
        DaSeCuvaDoRectH = 40
        DaSeCuvaDoAlligneH = "L"
        DaSeCuvaDoAlligneV = "T"
        DaSeCuvaDoPecRamka = "N"
        DaSeCuvaDoFont = "Mac C Swiss"
        DaSeCuvaDoGFont = 9
        DaSeCuvaDoSFont = "R"
        DaSeCuvaDoTekst = ""
        DaSeCuvaDoZamena = ""

        RasecenoVoPec = "D"
        RasecenoVoX = 5 '(NOMENKLATURA1X.Text)
        RasecenoVoY = 2  '(NOMENKLATURA1Y.Text)
        RasecenoVoRectW = 250
        RasecenoVoRectH = 40
        RasecenoVoAlligneH = "L"
        RasecenoVoAlligneV = "T"
        RasecenoVoPecRamka = "N"
        RasecenoVoFont = "Mac C Swiss"
        RasecenoVoGFont = 9
        RasecenoVoSFont = "R"
        RasecenoVoTekst = ""
        RasecenoVoZamena = ""

        DatRasekuvPec = "D"
        DatRasekuvX = 5 '(NOMENKLATURA1X.Text)
        DatRasekuvY = 2 '(NOMENKLATURA1Y.Text)
        DatRasekuvRectW = 250 '(DATRASEKUVSIRCTRL.Text)
        DatRasekuvRectH = 40 '(DATRASEKUVVISCTRL.Text)
        DatRasekuvAlligneH = "L"
        DatRasekuvAlligneV = "T"
        DatRasekuvPecRamka = "N"
        DatRasekuvFont = "Mac C Swiss"
        DatRasekuvGFont = 9
        DatRasekuvSFont = "R"
        DatRasekuvTekst = ""
        DatRasekuvZamena = ""

        UvoznikPec = "D"
        UvoznikX = 5 '(NOMENKLATURA1X.Text)
        UvoznikY = 2 '(NOMENKLATURA1Y.Text)
        UvoznikRectW = 250 '(UVOZNIKSIRCTRL.Text)
        UvoznikRectH = 40 '(UVOZNIKVISCTRL.Text)
        UvoznikAlligneH = "L"
        UvoznikAlligneV = "T"
        UvoznikPecRamka = "N"
        UvoznikFont = "Mac C Swiss"
        UvoznikGFont = 9
        UvoznikSFont = "R"
        UvoznikTekst = ""
        UvoznikZamena = ""

        ProizPakuvPec = "D"
        ProizPakuvX = 5 '(NOMENKLATURA1X.Text)
        ProizPakuvY = 2 '(NOMENKLATURA1Y.Text)
        ProizPakuvRectW = 250 '(PROIZPAKUVSIRCTRL.Text)
        ProizPakuvRectH = 40 '(PROIZPAKUVVISCTRL.Text)
        ProizPakuvAlligneH = "L"
        ProizPakuvAlligneV = "T"
        ProizPakuvPecRamka = "N"
        ProizPakuvFont = "Mac C Swiss"
        ProizPakuvGFont = 9
        ProizPakuvSFont = "R"
        ProizPakuvTekst = ""
        ProizPakuvZamena = ""

        MegOznakaPec = "D"
        MegOznakaX = 5 '(NOMENKLATURA1X.Text)
        MegOznakaY = 2 '(NOMENKLATURA1Y.Text)
        MegOznakaRectW = 250 '(MEGOZNAKASIRCTRL.Text)
        MegOznakaRectH = 40 '(MEGOZNAKAVISCTRL.Text)
        MegOznakaAlligneH = "L"
        MegOznakaAlligneV = "T"
        MegOznakaPecRamka = "N"
        MegOznakaFont = "Mac C Swiss"
        MegOznakaGFont = 9
        MegOznakaSFont = "R"
        MegOznakaTekst = "MK"
        MegOznakaZamena = ""

        ' DatPecatenje and OrgEd start with their Pec flag set to "N", unlike the "D" blocks
        ' above; Rasa, BrMark, BrZdrSert and Lot below also start with "N".
        DatPecatenjePec = "N"
        DatPecatenjeX = 5 '(NOMENKLATURA1X.Text)
        DatPecatenjeY = 2 '(NOMENKLATURA1Y.Text)
        DatPecatenjeRectW = 250 '(DATPECATENJESIRCTRL.Text)
        DatPecatenjeRectH = 40 '(DATPECATENJEVISCTRL.Text)
        DatPecatenjeAlligneH = "L"
        DatPecatenjeAlligneV = "T"
        DatPecatenjePecRamka = "N"
        DatPecatenjeFont = "Mac C Swiss"
        DatPecatenjeGFont = 9
        DatPecatenjeSFont = "R"
        DatPecatenjeTekst = ""
        DatPecatenjeZamena = ""

        ' OrgEd has a Tekst field but, unlike its neighbours, no Zamena field.
        OrgEdPec = "N"
        OrgEdX = 5 '(NOMENKLATURA1X.Text)
        OrgEdY = 2 '(NOMENKLATURA1Y.Text)
        OrgEdRectW = 250 '(ORGEDSIRCTRL.Text)
        OrgEdRectH = 40 '(ORGEDVISCTRL.Text)
        OrgEdAlligneH = "L"
        OrgEdAlligneV = "T"
        OrgEdPecRamka = "N"
        OrgEdFont = "Mac C Swiss"
        OrgEdGFont = 9
        OrgEdSFont = "R"
        OrgEdTekst = ""

        DatRagjanjePec = "D"
        DatRagjanjeX = 5 '(NOMENKLATURA1X.Text)
        DatRagjanjeY = 2 '(NOMENKLATURA1Y.Text)
        DatRagjanjeRectW = 250 '(DATRAGJANJESIRCTRL.Text)
        DatRagjanjeRectH = 40 '(DATRAGJANJEVISCTRL.Text)
        DatRagjanjeAlligneH = "L"
        DatRagjanjeAlligneV = "T"
        DatRagjanjePecRamka = "N"
        DatRagjanjeFont = "Mac C Swiss"
        DatRagjanjeGFont = 9
        DatRagjanjeSFont = "R"
        DatRagjanjeTekst = ""
        DatRagjanjeZamena = ""

        RasaPec = "N"
        RasaX = 5 '(NOMENKLATURA1X.Text)
        RasaY = 2 '(NOMENKLATURA1Y.Text)
        RasaRectW = 250 '(RASASIRCTRL.Text)
        RasaRectH = 40 '(RASAVISCTRL.Text)
        RasaAlligneH = "L"
        RasaAlligneV = "T"
        RasaPecRamka = "N"
        RasaFont = "Mac C Swiss"
        RasaGFont = 9
        RasaSFont = "R"
        RasaTekst = ""
        RasaZamena = ""

        BrMarkPec = "N"
        BrMarkX = 5 '(NOMENKLATURA1X.Text)
        BrMarkY = 2 '(NOMENKLATURA1Y.Text)
        BrMarkRectW = 250 '(BRMARKSIRCTRL.Text)
        BrMarkRectH = 40 '(BRMARKVISCTRL.Text)
        BrMarkAlligneH = "L"
        BrMarkAlligneV = "T"
        BrMarkPecRamka = "N"
        BrMarkFont = "Mac C Swiss"
        BrMarkGFont = 9
        BrMarkSFont = "R"
        BrMarkTekst = ""
        BrMarkZamena = ""

        BrZdrSertPec = "N"
        BrZdrSertX = 5 '(NOMENKLATURA1X.Text)
        BrZdrSertY = 2 '(NOMENKLATURA1Y.Text)
        BrZdrSertRectW = 250 '(BRZDRSERTSIRCTRL.Text)
        BrZdrSertRectH = 40 '(BRZDRSERTVISCTRL.Text)
        BrZdrSertAlligneH = "L"
        BrZdrSertAlligneV = "T"
        BrZdrSertPecRamka = "N"
        BrZdrSertFont = "Mac C Swiss"
        BrZdrSertGFont = 9
        BrZdrSertSFont = "R"
        BrZdrSertTekst = ""
        BrZdrSertZamena = ""

        LotPec = "N"
        LotX = 5 '(NOMENKLATURA1X.Text)
        LotY = 2 '(NOMENKLATURA1Y.Text)
        LotRectW = 250 '(LOTSIRCTRL.Text)
        LotRectH = 40 '(LOTVISCTRL.Text)
        LotAlligneH = "L"
        LotAlligneV = "T"
        LotPecRamka = "N"
        LotFont = "Mac C Swiss"
        LotGFont = 9
        LotSFont = "R"
        LotTekst = ""
        LotZamena = ""

        '------GS1-------------------------------------
        SSCCOznPec = "D"
        ' The SSCCOzn block differs from the other text blocks only in its box, 500 wide and 20
        ' high.
        SSCCOznX = 5 '(NOMENKLATURA1X.Text)
        SSCCOznY = 2 '(NOMENKLATURA1Y.Text)
        SSCCOznRectW = 500 '(SSCCOZNSIRCTRL.Text)
        SSCCOznRectH = 20 '(SSCCOZNVISCTRL.Text)
        SSCCOznAlligneH = "L"
        SSCCOznAlligneV = "T"
        SSCCOznPecRamka = "N"
        SSCCOznFont = "Mac C Swiss"
        SSCCOznGFont = 9
        SSCCOznSFont = "R"
        SSCCOznTekst = ""

        ' The SSCC block has the same kind of fields as the barcode block. It starts with Pec "N",
        ' position 10, 230, font size 12, bar width 1 and bar height 20.
        SSCCPec = "N"
        SSCCX = 10 '(SSCCLEVAMARGINA.Text)
        SSCCY = 230 '(SSCCGORNAMARGINA.Text)
        GFontSSCC = 12
        SirinaSSCC = 1 '(SSCCSIRCTRL.Text)
        VisinaSSCC = 20 '(SSCCVISCTRL.Text)
        SSCCBroj = "D"

        ' iBrojac, iBrojacDosegaVkupno, iBrEtikHor and iBrEtikVert reset to 0 and bBrojacEtik to 1
        ' before any printing, so this form's counting starts fresh.
        iBrojac = 0
        iBrojacDosegaVkupno = 0
        bBrojacEtik = 1
        iBrEtikHor = 0
        iBrEtikVert = 0
        ' bImePrinter starts empty and is a separate field from sPrinter, which already holds the
        ' default printer name.
        bImePrinter = ""

        ' bVoForm and bImeFajl are stored before the barcode check, so they keep the caller's
        ' values even when construction stops early.
        bVoForm = VoForma
        bImeFajl = ImeFajl
        'provera dali GS1 bar kodot e vo ispravan format
        Dim ZapisGS1 As New BarAnalizaGS1.ZapisGS1
        ' ZapisGS1 and StmpBarKod are handed to DekodirajBarKod, and StmpBarKod's value after that
        ' call is what the label row stores as bBarkodPrik.
        Dim StmpBarKod As String = ""
        ' A False result shows the "gr-format-GS128" message through Msg.Kazi and leaves the
        ' constructor; otherwise execution continues to the label data.
        If BarAnalizaGS1.DekodirajBarKod(GS1Barkod, ZapisGS1, StmpBarKod) = False Then
            Msg.Kazi("gr-format-GS128")
            ' Leaving here skips the ReDim and PecatiOpst, so KojTekstEtiketa is not rebuilt and
            ' nothing is printed. The form object is still returned to the caller, because Exit
            ' Sub in a constructor raises no error.
            Exit Sub
        End If

        ' ReDim with upper bound 0 gives exactly one row, index 0, and discards any earlier
        ' contents.
        ReDim KojTekstEtiketa(0)
        ' StmpRed stays 0, so every assignment below writes to that single row.
        Dim StmpRed As Integer = 0

        KojTekstEtiketa(StmpRed).bSifra = SifArt
        KojTekstEtiketa(StmpRed).bIme = ImeArt
        ' bBarkod keeps the barcode text exactly as passed in, while bBarkodPrik holds the
        ' StmpBarKod value returned alongside the check.
        KojTekstEtiketa(StmpRed).bBarkod = GS1Barkod
        KojTekstEtiketa(StmpRed).bBarkodPrik = StmpBarKod
        ' The "0.###" format writes at most three decimals and drops trailing zeros: 12.50 becomes
        ' "12.5", 3 becomes "3" and 1.2346 becomes "1.235". The decimal separator follows the
        ' current culture.
        KojTekstEtiketa(StmpRed).bCount = Kolic.ToString("0.###")
        KojTekstEtiketa(StmpRed).bBatch = Lotbr
        ' RokUpotreba is trimmed and, only when exactly six characters long, split into three
        ' two-character groups written in reverse order with dots: "ABCDEF" becomes "EF.CD.AB".
        ' Any other length, including empty, leaves bBestBefore unassigned. A Nothing value throws
        ' on Trim.
        If RokUpotreba.Trim.Length = 6 Then KojTekstEtiketa(StmpRed).bBestBefore = _
            RokUpotreba.Trim.Substring(4, 2) & "." & RokUpotreba.Trim.Substring(2, 2) & "." & RokUpotreba.Trim.Substring(0, 2)
        KojTekstEtiketa(StmpRed).bRodenoVo = RodenoVo
        KojTekstEtiketa(StmpRed).bOdgledanoVo = OdgledanoVo
        KojTekstEtiketa(StmpRed).bZaklanoVo = ZaklanoVo
        ' DatKolenje, DatRasekuv and DatRagjanje go in as Date values, and the string parameters
        ' go in exactly as passed, with no trimming or checks.
        KojTekstEtiketa(StmpRed).bDatKolenje = DatKolenje
        KojTekstEtiketa(StmpRed).bDaSeCuvaDo = DaSeCuvaDo
        KojTekstEtiketa(StmpRed).bRasecenoVo = RasecenoVo
        KojTekstEtiketa(StmpRed).bDatRasekuv = DatRasekuv
        KojTekstEtiketa(StmpRed).bUvoznik = Uvoznik
        KojTekstEtiketa(StmpRed).bProizPakuv = ProizPakuv
        ' DeklArt is the only row field written here without the b prefix.
        KojTekstEtiketa(StmpRed).DeklArt = DeklArt
        KojTekstEtiketa(StmpRed).bDatRagjanje = DatRagjanje
        KojTekstEtiketa(StmpRed).bRasa = Rasa
        KojTekstEtiketa(StmpRed).bBrMark = BrMark
        KojTekstEtiketa(StmpRed).bBrZdrSert = BrZdrSert
        ' Lotbr is stored twice, as bBatch above and as bLot here.
        KojTekstEtiketa(StmpRed).bLot = Lotbr

        ' Any KolkuEtik of 0 or more, including 0, reaches PecatiOpst; a negative count fills the
        ' row but prints nothing.
        If KolkuEtik >= 0 Then
            ' Printing happens inside the constructor, so the caller gets the form object only
            ' after PecatiOpst returns.
            PecatiOpst(KolkuEtik)
        End If
    End Sub

End Class
