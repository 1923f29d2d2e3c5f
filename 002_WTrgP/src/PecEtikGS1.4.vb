Imports pecatenje8_B

Partial Public Class PecEtikGS1
    Inherits System.Windows.Forms.Form

#Region " Variables: Pstragi "
    Dim TopMarg As Single = 0
    Dim LeftMarg As Single = 0
    Dim BrEtikHor As Integer = 1
    Dim BrEtikVert As Integer = 1
    Dim EtikHorOff As Single = 0
    Dim EtikVertOff As Single = 0
    Dim LogoPec As String = "N"
    Dim LogoFile As String = ""
    Dim LogoX As Single = 0 : Dim LogoY As Single = 0
    Dim LogoSir As Single = 24 : Dim LogoVis As Single = 24
    Dim ImePec As String = "D"
    Dim ImeX As Single = 5 : Dim ImeY As Single = 2
    Dim ImeRectW As Single = 250 : Dim ImeRectH As Single = 40
    Dim ImeAlligneH As String = "L"
    Dim ImeAlligneV As String = "T"
    Dim ImePecRamka As String = "N"
    Dim ImeFont As String = "Mac C Swiss"
    Dim ImeGFont As Integer = 9
    Dim ImeSFont As String = "R"
    Dim BarKodPec As String = "D"
    Dim BarKodX As Single = 10 : Dim BarKodY As Single = 65
    Dim GFontBarKod As Integer = 7
    Dim SirinaBar As Single = 1
    Dim VisinaBar As Single = 20
    Dim BarKodBroj As String = "D"
    Dim ItemCodePec As String = "D"
    Dim ItemCodeX As Single = 5 : Dim ItemCodeY As Single = 2
    Dim ItemCodeRectW As Single = 250 : Dim ItemCodeRectH As Single = 40
    Dim ItemCodeAlligneH As String = "L"
    Dim ItemCodeAlligneV As String = "T"
    Dim ItemCodePecRamka As String = "N"
    Dim ItemCodeFont As String = "Mac C Swiss"
    Dim ItemCodeGFont As Integer = 9
    Dim ItemCodeSFont As String = "R"
    Dim ContentPec As String = "D"
    Dim ContentX As Single = 5 : Dim ContentY As Single = 2
    Dim ContentRectW As Single = 250 : Dim ContentRectH As Single = 40
    Dim ContentAlligneH As String = "L"
    Dim ContentAlligneV As String = "T"
    Dim ContentPecRamka As String = "N"
    Dim ContentFont As String = "Mac C Swiss"
    Dim ContentGFont As Integer = 9
    Dim ContentSFont As String = "R"
    Dim CountLineX1 As Single = 5 : Dim CountLineX2 As Single = 5
    Dim CountLineY1 As Single = 2 : Dim CountLineY2 As Single = 2
    Dim CountPec As String = "D"
    Dim CountX As Single = 5 : Dim CountY As Single = 2
    Dim CountRectW As Single = 250 : Dim CountRectH As Single = 40
    Dim CountAlligneH As String = "L"
    Dim CountAlligneV As String = "T"
    Dim CountPecRamka As String = "N"
    Dim CountFont As String = "Mac C Swiss"
    Dim CountGFont As Integer = 9
    Dim CountSFont As String = "R"
    Dim CountTekst As String = ""
    Dim BatchPec As String = "D"
    Dim BatchX As Single = 5 : Dim BatchY As Single = 2
    Dim BatchRectW As Single = 250 : Dim BatchRectH As Single = 40
    Dim BatchAlligneH As String = "L"
    Dim BatchAlligneV As String = "T"
    Dim BatchPecRamka As String = "N"
    Dim BatchFont As String = "Mac C Swiss"
    Dim BatchGFont As Integer = 9
    Dim BatchSFont As String = "R"
    Dim BatchTekst As String = ""
    Dim BBeforePec As String = "D"
    Dim BBeforeX As Single = 5 : Dim BBeforeY As Single = 2
    Dim BBeforeRectW As Single = 250 : Dim BBeforeRectH As Single = 40
    Dim BBeforeAlligneH As String = "L"
    Dim BBeforeAlligneV As String = "T"
    Dim BBeforePecRamka As String = "N"
    Dim BBeforeFont As String = "Mac C Swiss"
    Dim BBeforeGFont As Integer = 9
    Dim BBeforeSFont As String = "R"
    Dim BBeforeTekst As String = ""
    Dim FirmaPec As String = "D"
    Dim FirmaX As Single = 5 : Dim FirmaY As Single = 2
    Dim FirmaFont As String = "Mac C Swiss"
    Dim FirmaGFont As Integer = 9
    Dim FirmaSFont As String = "R"
    Dim SifraPec As String = "D"
    Dim SifraX As Single = 5 : Dim SifraY As Single = 2
    Dim SifraRectW As Single = 250 : Dim SifraRectH As Single = 40
    Dim SifraAlligneH As String = "L"
    Dim SifraAlligneV As String = "T"
    Dim SifraPecRamka As String = "N"
    Dim SifraFont As String = "Mac C Swiss"
    Dim SifraGFont As Integer = 9
    Dim SifraSFont As String = "R"
    Dim RodenoVoPec As String = "D"
    Dim RodenoVoX As Single = 5 : Dim RodenoVoY As Single = 2
    Dim RodenoVoRectW As Single = 250 : Dim RodenoVoRectH As Single = 40
    Dim RodenoVoAlligneH As String = "L"
    Dim RodenoVoAlligneV As String = "T"
    Dim RodenoVoPecRamka As String = "N"
    Dim RodenoVoFont As String = "Mac C Swiss"
    Dim RodenoVoGFont As Integer = 9
    Dim RodenoVoSFont As String = "R"
    Dim RodenoVoTekst As String = ""
    Dim RodenoVoZamena As String = ""
    Dim OdgledanoVoPec As String = "D"
    Dim OdgledanoVoX As Single = 5 : Dim OdgledanoVoY As Single = 2
    Dim OdgledanoVoRectW As Single = 250 : Dim OdgledanoVoRectH As Single = 40
    Dim OdgledanoVoAlligneH As String = "L"
    Dim OdgledanoVoAlligneV As String = "T"
    Dim OdgledanoVoPecRamka As String = "N"
    Dim OdgledanoVoFont As String = "Mac C Swiss"
    Dim OdgledanoVoGFont As Integer = 9
    Dim OdgledanoVoSFont As String = "R"
    Dim OdgledanoVoTekst As String = ""
    Dim OdgledanoVoZamena As String = ""
    Dim ZaklanoVoPec As String = "D"
    Dim ZaklanoVoX As Single = 5 : Dim ZaklanoVoY As Single = 2
    Dim ZaklanoVoRectW As Single = 250 : Dim ZaklanoVoRectH As Single = 40
    Dim ZaklanoVoAlligneH As String = "L"
    Dim ZaklanoVoAlligneV As String = "T"
    Dim ZaklanoVoPecRamka As String = "N"
    Dim ZaklanoVoFont As String = "Mac C Swiss"
    Dim ZaklanoVoGFont As Integer = 9
    Dim ZaklanoVoSFont As String = "R"
    Dim ZaklanoVoTekst As String = ""
    Dim ZaklanoVoZamena As String = ""
    Dim DatKolenjePec As String = "D"
    Dim DatKolenjeX As Single = 5 : Dim DatKolenjeY As Single = 2
    Dim DatKolenjeRectW As Single = 250 : Dim DatKolenjeRectH As Single = 40
    Dim DatKolenjeAlligneH As String = "L"
    Dim DatKolenjeAlligneV As String = "T"
    Dim DatKolenjePecRamka As String = "N"
    Dim DatKolenjeFont As String = "Mac C Swiss"
    Dim DatKolenjeGFont As Integer = 9
    Dim DatKolenjeSFont As String = "R"
    Dim DatKolenjeTekst As String = ""
    Dim DatKolenjeZamena As String = ""
    Dim DaSeCuvaDoPec As String = "D"
    Dim DaSeCuvaDoX As Single = 5 : Dim DaSeCuvaDoY As Single = 2
    Dim DaSeCuvaDoRectW As Single = 250 : Dim DaSeCuvaDoRectH As Single = 40
    Dim DaSeCuvaDoAlligneH As String = "L"
    Dim DaSeCuvaDoAlligneV As String = "T"
    Dim DaSeCuvaDoPecRamka As String = "N"
    Dim DaSeCuvaDoFont As String = "Mac C Swiss"
    Dim DaSeCuvaDoGFont As Integer = 9
    Dim DaSeCuvaDoSFont As String = "R"
    Dim DaSeCuvaDoTekst As String = ""
    Dim DaSeCuvaDoZamena As String = ""
    Dim RasecenoVoPec As String = "D"
    Dim RasecenoVoX As Single = 5 : Dim RasecenoVoY As Single = 2
    Dim RasecenoVoRectW As Single = 250 : Dim RasecenoVoRectH As Single = 40
    Dim RasecenoVoAlligneH As String = "L"
    Dim RasecenoVoAlligneV As String = "T"
    Dim RasecenoVoPecRamka As String = "N"
    Dim RasecenoVoFont As String = "Mac C Swiss"
    Dim RasecenoVoGFont As Integer = 9
    Dim RasecenoVoSFont As String = "R"
    Dim RasecenoVoTekst As String = ""
    Dim RasecenoVoZamena As String = ""
    Dim DatRasekuvPec As String = "D"
    Dim DatRasekuvX As Single = 5 : Dim DatRasekuvY As Single = 2
    Dim DatRasekuvRectW As Single = 250 : Dim DatRasekuvRectH As Single = 40
    Dim DatRasekuvAlligneH As String = "L"
    Dim DatRasekuvAlligneV As String = "T"
    Dim DatRasekuvPecRamka As String = "N"
    Dim DatRasekuvFont As String = "Mac C Swiss"
    Dim DatRasekuvGFont As Integer = 9
    Dim DatRasekuvSFont As String = "R"
    Dim DatRasekuvTekst As String = ""
    Dim DatRasekuvZamena As String = ""
    Dim UvoznikPec As String = "D"
    Dim UvoznikX As Single = 5 : Dim UvoznikY As Single = 2
    Dim UvoznikRectW As Single = 250 : Dim UvoznikRectH As Single = 40
    Dim UvoznikAlligneH As String = "L"
    Dim UvoznikAlligneV As String = "T"
    Dim UvoznikPecRamka As String = "N"
    Dim UvoznikFont As String = "Mac C Swiss"
    Dim UvoznikGFont As Integer = 9
    Dim UvoznikSFont As String = "R"
    Dim UvoznikTekst As String = ""
    Dim UvoznikZamena As String = ""
    Dim ProizPakuvPec As String = "D"
    Dim ProizPakuvX As Single = 5 : Dim ProizPakuvY As Single = 2
    Dim ProizPakuvRectW As Single = 250 : Dim ProizPakuvRectH As Single = 40
    Dim ProizPakuvAlligneH As String = "L"
    Dim ProizPakuvAlligneV As String = "T"
    Dim ProizPakuvPecRamka As String = "N"
    Dim ProizPakuvFont As String = "Mac C Swiss"
    Dim ProizPakuvGFont As Integer = 9
    Dim ProizPakuvSFont As String = "R"
    Dim ProizPakuvTekst As String = ""
    Dim ProizPakuvZamena As String = ""
    Dim MegOznakaPec As String = "D"
    Dim MegOznakaX As Single = 5 : Dim MegOznakaY As Single = 2
    Dim MegOznakaRectW As Single = 250 : Dim MegOznakaRectH As Single = 40
    Dim MegOznakaAlligneH As String = "L"
    Dim MegOznakaAlligneV As String = "T"
    Dim MegOznakaPecRamka As String = "N"
    Dim MegOznakaFont As String = "Mac C Swiss"
    Dim MegOznakaGFont As Integer = 9
    Dim MegOznakaSFont As String = "R"
    Dim MegOznakaTekst As String = "MK"
    Dim MegOznakaZamena As String = ""
    ''' <summary>
    ''' This element and those after it with "N" are off by default, unlike the "D" elements above.
    ''' </summary>
    Dim DatPecatenjePec As String = "N"
    Dim DatPecatenjeX As Single = 5 : Dim DatPecatenjeY As Single = 2
    Dim DatPecatenjeRectW As Single = 250 : Dim DatPecatenjeRectH As Single = 40
    Dim DatPecatenjeAlligneH As String = "L"
    Dim DatPecatenjeAlligneV As String = "T"
    Dim DatPecatenjePecRamka As String = "N"
    Dim DatPecatenjeFont As String = "Mac C Swiss"
    Dim DatPecatenjeGFont As Integer = 9
    Dim DatPecatenjeSFont As String = "R"
    Dim DatPecatenjeTekst As String = ""
    Dim DatPecatenjeZamena As String = ""
    Dim OrgEdPec As String = "N"
    Dim OrgEdX As Single = 5 : Dim OrgEdY As Single = 2
    Dim OrgEdRectW As Single = 250 : Dim OrgEdRectH As Single = 40
    Dim OrgEdAlligneH As String = "L"
    Dim OrgEdAlligneV As String = "T"
    Dim OrgEdPecRamka As String = "N"
    Dim OrgEdFont As String = "Mac C Swiss"
    Dim OrgEdGFont As Integer = 9
    Dim OrgEdSFont As String = "R"
    Dim OrgEdTekst As String = ""
    Dim DatRagjanjePec As String = "D"
    Dim DatRagjanjeX As Single = 5 : Dim DatRagjanjeY As Single = 2
    Dim DatRagjanjeRectW As Single = 250 : Dim DatRagjanjeRectH As Single = 40
    Dim DatRagjanjeAlligneH As String = "L"
    Dim DatRagjanjeAlligneV As String = "T"
    Dim DatRagjanjePecRamka As String = "N"
    Dim DatRagjanjeFont As String = "Mac C Swiss"
    Dim DatRagjanjeGFont As Integer = 9
    Dim DatRagjanjeSFont As String = "R"
    Dim DatRagjanjeTekst As String = ""
    Dim DatRagjanjeZamena As String = ""
    Dim RasaPec As String = "N"
    Dim RasaX As Single = 5 : Dim RasaY As Single = 2
    Dim RasaRectW As Single = 250 : Dim RasaRectH As Single = 40
    Dim RasaAlligneH As String = "L"
    Dim RasaAlligneV As String = "T"
    Dim RasaPecRamka As String = "N"
    Dim RasaFont As String = "Mac C Swiss"
    Dim RasaGFont As Integer = 9
    Dim RasaSFont As String = "R"
    Dim RasaTekst As String = ""
    Dim RasaZamena As String = ""
    Dim BrMarkPec As String = "N"
    Dim BrMarkX As Single = 5 : Dim BrMarkY As Single = 2
    Dim BrMarkRectW As Single = 250 : Dim BrMarkRectH As Single = 40
    Dim BrMarkAlligneH As String = "L"
    Dim BrMarkAlligneV As String = "T"
    Dim BrMarkPecRamka As String = "N"
    Dim BrMarkFont As String = "Mac C Swiss"
    Dim BrMarkGFont As Integer = 9
    Dim BrMarkSFont As String = "R"
    Dim BrMarkTekst As String = ""
    Dim BrMarkZamena As String = ""
    Dim BrZdrSertPec As String = "N"
    Dim BrZdrSertX As Single = 5 : Dim BrZdrSertY As Single = 2
    Dim BrZdrSertRectW As Single = 250 : Dim BrZdrSertRectH As Single = 40
    Dim BrZdrSertAlligneH As String = "L"
    Dim BrZdrSertAlligneV As String = "T"
    Dim BrZdrSertPecRamka As String = "N"
    Dim BrZdrSertFont As String = "Mac C Swiss"
    Dim BrZdrSertGFont As Integer = 9
    Dim BrZdrSertSFont As String = "R"
    Dim BrZdrSertTekst As String = ""
    Dim BrZdrSertZamena As String = ""
    Dim LotPec As String = "N"
    Dim LotX As Single = 5 : Dim LotY As Single = 2
    Dim LotRectW As Single = 250 : Dim LotRectH As Single = 40
    Dim LotAlligneH As String = "L"
    Dim LotAlligneV As String = "T"
    Dim LotPecRamka As String = "N"
    Dim LotFont As String = "Mac C Swiss"
    Dim LotGFont As Integer = 9
    Dim LotSFont As String = "R"
    Dim LotTekst As String = ""
    Dim LotZamena As String = ""
    Dim SSCCOznPec As String = "D"
    Dim SSCCOznX As Single = 5 : Dim SSCCOznY As Single = 2
    ''' <summary>
    ''' The box here is wider and lower than the 250 by 40 default of the other elements.
    ''' </summary>
    Dim SSCCOznRectW As Single = 500 : Dim SSCCOznRectH As Single = 20
    Dim SSCCOznAlligneH As String = "L"
    Dim SSCCOznAlligneV As String = "T"
    Dim SSCCOznPecRamka As String = "N"
    Dim SSCCOznFont As String = "Mac C Swiss"
    Dim SSCCOznGFont As Integer = 9
    Dim SSCCOznSFont As String = "R"
    Dim SSCCOznTekst As String = ""
    ''' <summary>
    ''' The second barcode is off by default, while the first one (BarKodPec) is on.
    ''' </summary>
    Dim SSCCPec As String = "N"
    Dim SSCCX As Single = 10 : Dim SSCCY As Single = 230
    Dim GFontSSCC As Integer = 12
    Dim SirinaSSCC As Single = 1
    Dim VisinaSSCC As Single = 20
    Dim SSCCBroj As String = "D"
#End Region

    Private Structure TekstGS1
        Dim bIme As String
        Dim bBarkod As String
        Dim bBarkodPrik As String
        Dim bCount As String
        Dim bSifra As String
        Dim bBestBefore As String
        Dim bBatch As String
        Dim bRodenoVo As String
        Dim bOdgledanoVo As String
        Dim bZaklanoVo As String
        Dim bDatKolenje As String
        Dim bDaSeCuvaDo As String
        Dim bRasecenoVo As String
        Dim bUvoznik As String
        Dim bProizPakuv As String
        Dim bDatRasekuv As String
        Dim bDatRagjanje As String
        Dim bRasa As String
        Dim bBrMark As String
        Dim bBrZdrSert As String
        Dim bLot As String
        Dim TipEtiketaFile As String
        Dim DeklArt As String
    End Structure
    Dim pd As New Printing.PrintDocument
    Dim WithEvents pg As prnPageGDI
    Dim bKojaEtiketa As String = ""
    Dim aSiteStarti() As Integer
    Dim aSiteStartB() As Integer
    Dim aSiteStartC() As Integer
    Dim aSiteStop() As Integer
    Dim aSiteTerm() As Integer
    Dim aSiteShiftB() As Integer
    Dim aSiteShiftC() As Integer
    ''' <summary>
    ''' There are ten seven-character patterns indexed by digit 0 to 9. The same holds for
    ''' LeftHand_Even and Right_Hand.
    ''' </summary>
    Dim LeftHand_Odd() As String = {"0001101", "0011001", "0010011", "0111101", "0100011", _
        "0110001", "0101111", "0111011", "0110111", "0001011"}
    Dim LeftHand_Even() As String = {"0100111", "0110011", "0011011", "0100001", "0011101", _
        "0111001", "0000101", "0010001", "0001001", "0010111"}
    Dim Right_Hand() As String = {"1110010", "1100110", "1101100", "1000010", "1011100", _
        "1001110", "1010000", "1000100", "1001000", "1110100"}
    ''' <summary>
    ''' There are ten six-letter strings of O and E indexed by digit, and each one begins with O.
    ''' </summary>
    Dim Parity() As String = {"OOOOOO", "OOEOEE", "OOEEOE", "OOEEEO", _
        "OEOOEE", "OEEOOE", _
        "OEEEOO", "OEOEOE", "OEOEEO", "OEEOEO"}
    ''' <summary>
    ''' There are 106 eleven-character patterns, indices 0 to 105. Indices 103 to 105 are the values
    ''' that head aStartA, aStartB and aStartC.
    ''' </summary>
    Dim Code_B() As String = {"11011001100", "11001101100", "11001100110", "10010011000", _
        "10010001100", "10001001100", "10011001000", "10011000100", "10001100100", _
        "11001001000", "11001000100", "11000100100", "10110011100", "10011011100", _
        "10011001110", "10111001100", "10011101100", "10011100110", "11001110010", _
        "11001011100", "11001001110", "11011100100", "11001110100", "11101101110", _
        "11101001100", "11100101100", "11100100110", "11101100100", "11100110100", _
        "11100110010", "11011011000", "11011000110", "11000110110", "10100011000", _
        "10001011000", "10001000110", "10110001000", "10001101000", "10001100010", _
        "11010001000", "11000101000", "11000100010", "10110111000", "10110001110", _
        "10001101110", "10111011000", "10111000110", "10001110110", "11101110110", _
        "11010001110", "11000101110", "11011101000", "11011100010", "11011101110", _
        "11101011000", "11101000110", "11100010110", "11101101000", "11101100010", _
        "11100011010", "11101111010", "11001000010", "11110001010", "10100110000", _
        "10100001100", "10010110000", "10010000110", "10000101100", "10000100110", _
        "10110010000", "10110000100", "10011010000", "10011000010", "10000110100", _
        "10000110010", "11000010010", "11001010000", "11110111010", "11000010100", _
        "10001111010", "10100111100", "10010111100", "10010011110", "10111100100", _
        "10011110100", "10011110010", "11110100100", "11110010100", "11110010010", _
        "11011011110", "11011110110", "11110110110", "10101111000", "10100011110", _
        "10001011110", "10111101000", "10111100010", "11110101000", "11110100010", _
        "10111011110", "10111101110", "11101011110", "11110101110", _
        "11010000100", "11010010000", "11010011100"}
    ''' <summary>
    ''' Each of these rows has the same seven columns as the rows of aSiteCode.
    ''' </summary>
    Dim aStartA() As Integer = {103, 1, 2, 4, 1, 9, 1}
    Dim aStartB() As Integer = {104, 1, 2, 4, 1, 7, 1}
    Dim aStartC() As Integer = {105, 1, 2, 4, 1, 7, 3}
    Dim aStop() As Integer = {0, 1, 2, 6, 3, 10, 1}
    Dim aTerm() As Integer = {0, 1, 2, 0, 0, 0, 0}
    Dim aShiftB() As Integer = {100, 1, 1, 3, 4, 8, 3}
    Dim aShiftC() As Integer = {99, 1, 1, 3, 3, 7, 4}
    ''' <summary>
    ''' There are 103 rows, and the first column of each row equals its row index, from 0 to 102.
    ''' </summary>
    Dim aSiteCode(,) As Integer = {{0, 1, 2, 4, 2, 8, 2}, _
        {1, 1, 2, 5, 2, 8, 2}, {2, 1, 2, 5, 2, 9, 2}, _
        {3, 1, 1, 4, 1, 7, 2}, {4, 1, 1, 4, 1, 8, 2}, _
        {5, 1, 1, 5, 1, 8, 2}, {6, 1, 1, 4, 2, 8, 1}, _
        {7, 1, 1, 4, 2, 9, 1}, {8, 1, 1, 5, 2, 9, 1}, _
        {9, 1, 2, 5, 1, 8, 1}, {10, 1, 2, 5, 1, 9, 1}, _
        {11, 1, 2, 6, 1, 9, 1}, {12, 1, 1, 3, 2, 7, 3}, _
        {13, 1, 1, 4, 2, 7, 3}, {14, 1, 1, 4, 2, 8, 3}, _
        {15, 1, 1, 3, 3, 8, 2}, {16, 1, 1, 4, 3, 8, 2}, _
        {17, 1, 1, 4, 3, 9, 2}, {18, 1, 2, 5, 3, 10, 1}, _
        {19, 1, 2, 5, 1, 7, 3}, {20, 1, 2, 5, 1, 8, 3}, _
        {21, 1, 2, 4, 3, 9, 1}, {22, 1, 2, 5, 3, 9, 1}, _
        {23, 1, 3, 5, 2, 8, 3}, {24, 1, 3, 5, 1, 8, 2}, _
        {25, 1, 3, 6, 1, 8, 2}, {26, 1, 3, 6, 1, 9, 2}, _
        {27, 1, 3, 5, 2, 9, 1}, {28, 1, 3, 6, 2, 9, 1}, _
        {29, 1, 3, 6, 2, 10, 1}, {30, 1, 2, 4, 2, 7, 2}, _
        {31, 1, 2, 4, 2, 9, 2}, {32, 1, 2, 6, 2, 9, 2}, _
        {33, 1, 1, 3, 1, 7, 2}, {34, 1, 1, 5, 1, 7, 2}, _
        {35, 1, 1, 5, 1, 9, 2}, {36, 1, 1, 3, 2, 8, 1}, _
        {37, 1, 1, 5, 2, 8, 1}, {38, 1, 1, 5, 2, 10, 1}, _
        {39, 1, 2, 4, 1, 8, 1}, {40, 1, 2, 6, 1, 8, 1}, _
        {41, 1, 2, 6, 1, 10, 1}, {42, 1, 1, 3, 2, 6, 3}, _
        {43, 1, 1, 3, 2, 8, 3}, {44, 1, 1, 5, 2, 8, 3}, _
        {45, 1, 1, 3, 3, 7, 2}, {46, 1, 1, 3, 3, 9, 2}, _
        {47, 1, 1, 5, 3, 9, 2}, {48, 1, 3, 5, 3, 9, 2}, _
        {49, 1, 2, 4, 1, 8, 3}, {50, 1, 2, 6, 1, 8, 3}, _
        {51, 1, 2, 4, 3, 8, 1}, {52, 1, 2, 4, 3, 10, 1}, _
        {53, 1, 2, 4, 3, 8, 3}, {54, 1, 3, 5, 1, 7, 2}, _
        {55, 1, 3, 5, 1, 9, 2}, {56, 1, 3, 7, 1, 9, 2}, _
        {57, 1, 3, 5, 2, 8, 1}, {58, 1, 3, 5, 2, 10, 1}, _
        {59, 1, 3, 7, 2, 10, 1}, {60, 1, 3, 5, 4, 10, 1}, _
        {61, 1, 2, 5, 1, 10, 1}, {62, 1, 4, 8, 1, 10, 1}, _
        {63, 1, 1, 3, 1, 6, 2}, {64, 1, 1, 3, 1, 8, 2}, _
        {65, 1, 1, 4, 1, 6, 2}, {66, 1, 1, 4, 1, 9, 2}, _
        {67, 1, 1, 6, 1, 8, 2}, {68, 1, 1, 6, 1, 9, 2}, _
        {69, 1, 1, 3, 2, 7, 1}, {70, 1, 1, 3, 2, 9, 1}, _
        {71, 1, 1, 4, 2, 7, 1}, {72, 1, 1, 4, 2, 10, 1}, _
        {73, 1, 1, 6, 2, 9, 1}, {74, 1, 1, 6, 2, 10, 1}, _
        {75, 1, 2, 7, 1, 10, 1}, {76, 1, 2, 5, 1, 7, 1}, _
        {77, 1, 4, 6, 3, 10, 1}, {78, 1, 2, 7, 1, 9, 1}, _
        {79, 1, 1, 5, 4, 10, 1}, {80, 1, 1, 3, 1, 6, 4}, _
        {81, 1, 1, 4, 1, 6, 4}, {82, 1, 1, 4, 1, 7, 4}, _
        {83, 1, 1, 3, 4, 9, 1}, {84, 1, 1, 4, 4, 9, 1}, _
        {85, 1, 1, 4, 4, 10, 1}, {86, 1, 4, 6, 1, 9, 1}, _
        {87, 1, 4, 7, 1, 9, 1}, {88, 1, 4, 7, 1, 10, 1}, _
        {89, 1, 2, 4, 2, 7, 4}, {90, 1, 2, 4, 4, 9, 2}, _
        {91, 1, 4, 6, 2, 9, 2}, {92, 1, 1, 3, 1, 5, 4}, _
        {93, 1, 1, 3, 1, 7, 4}, {94, 1, 1, 5, 1, 7, 4}, _
        {95, 1, 1, 3, 4, 8, 1}, {96, 1, 1, 3, 4, 10, 1}, _
        {97, 1, 4, 6, 1, 8, 1}, {98, 1, 4, 6, 1, 10, 1}, _
        {99, 1, 1, 3, 3, 7, 4}, {100, 1, 1, 3, 4, 8, 3}, _
        {101, 1, 3, 5, 1, 7, 4}, {102, 1, 4, 6, 1, 8, 3}}

    ''' <summary>
    ''' Loads the items of one document and builds one KojTekstEtiketa entry per label to print,
    ''' then starts printing from the constructor. RbrStavka above 0 limits the load to one document
    ''' line.
    ''' </summary>
    Public Sub New(ByVal VoForma As EkranOpst, ByVal SifOrgEd As String, ByVal SifraDok As String, ByVal BrojDok As String, ByVal KolicPoDok As DaNe, ByVal BrEtik As Integer, ByVal ImeFajl As String, ByVal RbrStavka As Integer)
        Dim iInd As Integer
        Dim dBr As Decimal
        Dim bRok As String
        Dim cmd As SqlClient.SqlCommand
        Dim bSifArt As String
        Dim bProc As String = "sp_PodigniMagStavr_Oe_Dok_Broj"
        Dim rdr As SqlClient.SqlDataReader
        Dim dKolic As Decimal
        Dim bTip As String

        ' This must be set before the loop, because it is the base name for each label's
        ' TipEtiketaFile.
        bImeFajl = ImeFajl
        bVoForm = VoForma
        ' Returning early from the constructor still yields a form, but with no labels loaded and
        ' nothing printed.
        If SifOrgEd = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        End If
        If SifraDok = "" Then
            Msg.Por("VnTipDok")
            Exit Sub
        End If
        If BrojDok = "" Then
            Msg.Por("VnBrDok")
            Exit Sub
        End If

        cmd = New SqlClient.SqlCommand
        With cmd
            .Connection = modPrv.cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = bProc
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", CObj(Konv.ObjVoInt(SifOrgEd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", CObj(Konv.ObjVoInt(SifraDok))))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", CObj(Konv.ObjVoInt(BrojDok))))
            .Parameters.Add(New SqlClient.SqlParameter("@PecEtik", CObj("D")))
            ' When RbrStavka is zero or negative, the parameter is left out entirely, so the
            ' procedure is called without an item number.
            If RbrStavka > 0 Then
                .Parameters.Add(New SqlClient.SqlParameter("@Rbr", CObj(RbrStavka)))
            End If
        End With
        ' The reader occupies the shared connection until it is closed below. Nothing else may run
        ' a command on modPrv.cn in between.
        rdr = cmd.ExecuteReader
        iInd = -1
        While rdr.Read
            bSifArt = Konv.ObjVoStr(rdr("Sifra_Art"))
            ' Negative document quantities count the same as positive ones.
            dKolic = Math.Abs(Konv.ObjVoDec(rdr("Kolic")))
            ' BrEtik above 1 replaces the document quantity, so every item gets exactly BrEtik
            ' labels. Otherwise a quantity below 1, or KolicPoDok = Ne, gives one label. For
            ' example, Kolic -3 gives 3 labels, 0.4 gives 1, and with BrEtik 5 every item gets 5.
            If BrEtik > 1 Then
                dKolic = BrEtik
            ElseIf dKolic < 1 OrElse KolicPoDok = DaNe.Ne Then
                dKolic = 1
            End If
            ' The loop variable is Decimal, so a fractional quantity drops its fraction: 2.5 runs
            ' dBr = 1 and 2, giving 2 labels.
            For dBr = 1 To dKolic
                iInd += 1
                ' The array grows by one entry per label, so its length is always iInd + 1.
                If KojTekstEtiketa Is Nothing Then
                    ReDim KojTekstEtiketa(iInd)
                Else
                    ReDim Preserve KojTekstEtiketa(iInd)
                End If
                With KojTekstEtiketa(iInd)
                    .bIme = UCase(Konv.ObjVoStr(rdr("ImeArt"))).Trim
                    .bBarkod = Konv.ObjVoStr(rdr("GS1")).Trim
                    .bBarkodPrik = Konv.ObjVoStr(rdr("GS1zagradi")).Trim
                    ' This is the signed quantity from the row, not the label count or its
                    ' absolute value, so a document line of -3 prints "-3". Up to three decimals
                    ' are kept: 12.5 gives "12.5" and 3 gives "3".
                    .bCount = Konv.ObjVoDec(rdr("Kolic")).ToString("0.###")
                    .bSifra = bSifArt
                    bRok = Konv.ObjVoStr(rdr("RokRed"))
                    ' The first six characters are reordered in pairs as 5-6, 3-4, 1-2 with dots
                    ' between, so "250314" becomes "14.03.25". A shorter value leaves bBestBefore
                    ' as Nothing for this label.
                    If bRok.Length >= 6 Then
                        .bBestBefore = bRok.Substring(4, 2) & "." & bRok.Substring(2, 2) & "." & bRok.Substring(0, 2)
                    End If
                    ' bBatch and bLot both come from the LotBr column, read through different
                    ' helpers.
                    .bBatch = Konv.ObjVoStr(rdr("LotBr"))
                    .bRodenoVo = TekParam.ZemiStrOdReader("RodenoVo", rdr)
                    .bOdgledanoVo = TekParam.ZemiStrOdReader("OdgledanoVo", rdr)
                    .bZaklanoVo = TekParam.ZemiStrOdReader("ZaklanoVo", rdr)
                    ' The converted value is stored in a String field, so its text form follows
                    ' the conversion rules of the current culture.
                    .bDatKolenje = Konv.ObjVoDate(TekParam.ZemiStrOdReader("Dat_Kolenje", rdr))
                    .bDaSeCuvaDo = TekParam.ZemiStrOdReader("DaSeCuvaDo", rdr)
                    .bRasecenoVo = TekParam.ZemiStrOdReader("RasecenoVo", rdr)
                    .bUvoznik = TekParam.ZemiStrOdReader("Uvoznik", rdr)
                    .bProizPakuv = TekParam.ZemiStrOdReader("ProizPakuv", rdr)
                    .bDatRasekuv = Konv.ObjVoDate(TekParam.ZemiStrOdReader("Dat_Rasekuv", rdr))
                    .bDatRagjanje = Konv.ObjVoDate(TekParam.ZemiStrOdReader("Dat_Ragjanje", rdr))
                    .bRasa = TekParam.ZemiStrOdReader("Rasa", rdr)
                    .bBrMark = TekParam.ZemiStrOdReader("BrMarkicaMajka", rdr)
                    .bBrZdrSert = TekParam.ZemiStrOdReader("BrSertifZdrav", rdr)
                    .bLot = TekParam.ZemiStrOdReader("LotBr", rdr)
                    bTip = TekParam.ZemiStrOdReader("TipEtiketa", rdr)
                    If bTip <> "" Then
                        ' The type is inserted before ".xml" in the base file name, so "Etik.xml"
                        ' with type "2" becomes "Etik2.xml". String.Replace is case-sensitive and
                        ' replaces every occurrence, so a name ending in ".XML" stays unchanged.
                        ' An empty type leaves TipEtiketaFile as Nothing.
                        .TipEtiketaFile = bImeFajl.Replace(".xml", bTip & ".xml")
                    End If
                    .DeklArt = TekParam.ZemiStrOdReader("DeklArt", rdr)
                End With
                ' Cancellation is checked after each label. Exit While leaves both loops, and the
                ' labels built so far are still printed below.
                If bVoForm.SakaPrekin() Then
                    Exit While
                End If
            Next
        End While
        rdr.Close()
        ' An empty result builds no labels, so nothing is printed and no message is shown.
        If iInd >= 0 Then
            PecatiOpst(1)
        End If
    End Sub

End Class
