Imports WTrgP
Imports System.Data.SqlClient
Imports System.Drawing.Printing

Namespace Global.WTrgP
Partial Public Class PecEtik2
    Inherits System.Windows.Forms.Form

    Dim PaperOrient As String = "P"
    Dim pd As New Printing.PrintDocument
    Dim ProcitajKonfig As Zemi = New Zemi
    Dim bKojaEtiketa As String = ""

#Region "GS1 BarKod-Object"
    ''' <summary>
    ''' The first value in each row equals the row index, 0 to 102, matching the Code_B indices.
    ''' </summary>
    Private aSiteCode()() As Integer = { _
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

    ''' <summary>
    ''' Start values 103, 104 and 105 use the same seven-value layout as aSiteCode and match the
    ''' last three Code_B entries.
    ''' </summary>
    Dim aStartA() As Integer = {103, 1, 2, 4, 1, 9, 1}
    Dim aStartB() As Integer = {104, 1, 2, 4, 1, 7, 1}
    Dim aStartC() As Integer = {105, 1, 2, 4, 1, 7, 3}
    Dim aStop() As Integer = {0, 1, 2, 6, 3, 10, 1}

    Dim aTerm() As Integer = {0, 1, 2, 0, 0, 0, 0}
    ''' <summary>
    ''' Values 100 and 99 are the Code 128 switches to sets B and C. These two rows are identical to
    ''' rows 100 and 99 of aSiteCode.
    ''' </summary>
    Dim aShiftB() As Integer = {100, 1, 1, 3, 4, 8, 3}
    Dim aShiftC() As Integer = {99, 1, 1, 3, 3, 7, 4}

    ''' <summary>
    ''' EAN-13 digit patterns, seven modules per digit, indexed by the digit. Right_Hand is the
    ''' bitwise inverse of LeftHand_Odd, and LeftHand_Even is Right_Hand reversed. For 0, "0001101"
    ''' inverts to "1110010", which reversed is "0100111".
    ''' </summary>
    Public LeftHand_Odd() As String = {"0001101", "0011001", "0010011", "0111101", "0100011", "0110001", "0101111", "0111011", "0110111", "0001011"}
    Public LeftHand_Even() As String = {"0100111", "0110011", "0011011", "0100001", "0011101", "0111001", "0000101", "0010001", "0001001", "0010111"}
    Public Right_Hand() As String = {"1110010", "1100110", "1101100", "1000010", "1011100", "1001110", "1010000", "1000100", "1001000", "1110100"}
    ''' <summary>
    ''' Indexed by the first EAN-13 digit, which has no bars of its own but selects odd (O) or even
    ''' (E) patterns for the next six digits. Digit 0 gives all odd, the same layout as UPC-A.
    ''' </summary>
    Public Parity() As String = {"OOOOOO", "OOEOEE", "OOEEOE", "OOEEEO", "OEOOEE", "OEEOOE", "OEEEOO", "OEOEOE", "OEOEEO", "OEEOEO"}

    ''' <summary>
    ''' A character's position here is its ASCII code minus 32, which is its Code 128 set B value.
    ''' For example "A" (65) is at 33, and Code_B(33) is "10100011000".
    ''' </summary>
    Dim sKarakteri As String = " !" & """" & "#$%&'()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~"

    ''' <summary>
    ''' 106 patterns of 11 modules each, indexed by Code 128 value. Entries 103 to 105 are the start
    ''' patterns for sets A, B and C.
    ''' </summary>
    Private Code_B() As String = _
         {"11011001100", "11001101100", "11001100110", _
          "10010011000", "10010001100", "10001001100", _
          "10011001000", "10011000100", "10001100100", _
          "11001001000", "11001000100", "11000100100", _
          "10110011100", "10011011100", "10011001110", _
          "10111001100", "10011101100", "10011100110", _
          "11001110010", "11001011100", "11001001110", _
          "11011100100", "11001110100", "11101101110", _
          "11101001100", "11100101100", "11100100110", _
          "11101100100", "11100110100", "11100110010", _
          "11011011000", "11011000110", "11000110110", _
          "10100011000", "10001011000", "10001000110", _
          "10110001000", "10001101000", "10001100010", _
          "11010001000", "11000101000", "11000100010", _
          "10110111000", "10110001110", "10001101110", _
          "10111011000", "10111000110", "10001110110", _
          "11101110110", "11010001110", "11000101110", _
          "11011101000", "11011100010", "11011101110", _
          "11101011000", "11101000110", "11100010110", _
          "11101101000", "11101100010", "11100011010", _
          "11101111010", "11001000010", "11110001010", _
          "10100110000", "10100001100", "10010110000", _
          "10010000110", "10000101100", "10000100110", _
          "10110010000", "10110000100", "10011010000", _
          "10011000010", "10000110100", "10000110010", _
          "11000010010", "11001010000", "11110111010", _
          "11000010100", "10001111010", "10100111100", _
          "10010111100", "10010011110", "10111100100", _
          "10011110100", "10011110010", "11110100100", _
          "11110010100", "11110010010", "11011011110", _
          "11011110110", "11110110110", "10101111000", _
          "10100011110", "10001011110", "10111101000", _
          "10111100010", "11110101000", "11110100010", _
          "10111011110", "10111101110", "11101011110", _
          "11110101110", "11010000100", "11010010000", _
          "11010011100"}
#End Region

#Region "Konfigurativen Zapis"

    Public sPrinter As String = ""  'Ime na stampac
    Public sOrientation As String = "P" 'Orientacija - P-Portret, L-Landskape
    Public sPaperSize As String = "" 'Ime na hartija
    Public TopMarg As Single = 0 'Top Margina
    Public LeftMarg As Single = 0 'Left Margina
    Public BrEtikHor As Integer = 1 'Broj na etiketi po Horizontala
    Public BrEtikVert As Integer = 1 'Broj na etiketi po Vertikala
    Public EtikHorOff As Single = 0.0 'Offset na etiketa po Hotizontala
    Public EtikVertOff As Single = 0.0 'Offset na etiketa po Vertikala

    Public LogoPec As String = "N" 'D=Da/N=Ne
    Public LogoFile As String = "N" 'File name za kacuvanje na loga
    Public LogoX As Single = 0.0 'X za Logoto 
    Public LogoY As Single = 0.0 'Y za Logoto
    Public LogoSir As Single = 0.0 ' Sirina na logoto vo px
    Public LogoVis As Single = 0.0 ' Visinata na logoto vo px
    Public ImePec As String = "D" 'D=Da/N=Ne
    Public ImeX As Single = 2  'X za Imeto na artiklot
    Public ImeY As Single = 2 'Y za Imeto na artilot
    Public ImeRectW As Single = 60 'sirina rectangle Ime
    Public ImeRectH As Single = 10 'visina rectangle Ime
    Public ImeAlligneH As String = "L"  'Alligneween-Horizontalen L=left/R=right/C=center
    Public ImeAlligneV As String = "T"  'Alligneween-Vertikalen T=top/B=Bottom/M=Middle
    Public ImePecRamka As String = "N"  'Pecati Ramka D/N
    Public ImeFont As String = "Mac C Swiss"
    Public ImeGFont As Integer = 12
    Public ImeSFont As String = "R"
    Public CenaPec As String = "D"  'D=Da/N=Ne
    Public CenaX As Single = 2 'X za Cenata
    Public CenaY As Single = 10  'Y za Cenata
    Public CenaRectW As Single = 60 'sirina rectangle Cena
    Public CenaRectH As Single = 20 'visina rectangle Cena
    Public CenaAlligneH As String = "R" 'Alligneween-Horizontalen L=left/R=right/C=center
    Public CenaAlligneV As String = "T" 'Alligneween-Vertikalen T=top/B=Bottom/M=Middle
    Public CenaPecRamka As String = "N" 'Pecati Ramka D/N
    Public CenaFont As String = "Tahoma"
    Public CenaGFont As Integer = 24
    Public CenaSFont As String = "B"
    Public CenaFormat As String = ""
    Public CenaValuta As String = "den."
    Public DeklPec As String = "D"    ' Pecati Deklaracija D/N
    Public DeklX As Single = 2  'x za deklaracijata
    Public DeklY As Single = 10 'y za deklaracijat
    Public DeklRectW As Single = 60 'sirina rectangle Dekl
    Public DeklRectH As Single = 15 'visina rectangle Dekl
    Public DeklAlligneH As String = "L" 'Alligneween-Horizontalen L=left/R=right/C=center
    Public DeklAlligneV As String = "B" 'Alligneween-Vertikalen T=top/B=Bottom/M=Middle
    Public DeklPecRamka As String = "N" 'Pecati Ramka D/N
    Public DeklFont As String = "Mac C Swiss"
    Public DeklGFont As Integer = 7
    Public DeklSFont As String = "R"
    Public SlTextPec As String = "N"  ' Pecati podatocen text D/N
    Public SlTextX As Single = 0  'x za slobodniot tekst
    Public SlTextY As Single = 0 'y za slobodniot tekst
    Public SlTextRectW As Single = 0 'sirina rectangle slob Text
    Public SlTextRectH As Single = 0 'visina rectangle slob Text
    Public SlTextAlligneH As String = "L" 'Alligneween-Horizontalen L=left/R=right/C=center
    Public SlTextAlligneV As String = "T" 'Alligneween-Vertikalen T=top/B=Bottom/M=Middle
    Public SlTextPecRamka As String = "N" 'Pecati Ramka D/N
    Public SlTextFont As String = "Mac C Swiss"
    Public SlTextGFont As Integer = 7
    Public SlTextSFont As String = "R"
    Public SifArtPec As String = "D"   'Pecati Sifra artikal D/N
    Public SifArtX As Single = 50  'x za sifart
    Public SifArtY As Single = 22 'y za sifart
    Public SifArtFont As String = "Tahoma"
    Public SifArtGFont As Integer = 7
    Public SifArtSFont As String = "R"
    Public BarKodPec As String = "D"   'Pecati barkod D/N
    Public BarKodX As Single = 5  'x za BarKodot
    Public BarKodY As Single = 17  'y za BarKodot
    Public PecBarKod1Kar As String = "N"   'Pecati Barkod od 1 kar D/N
    Public BarKod1KarX As Single = 5  'x za BarKodot od 1 kar
    Public BarKod1KarY As Single = 17  'y za BarKodot od 1 kar
    Public GFontBarKod As Integer = 18 'goleminata na fontot za barkod
    Public BarKodTip As String = "E13" 'tipot na barkodot
    Public SirinaBar As Single = 1
    Public VisinaBar As Single = 20
    Public BarKodBroj As String = "D" 'pecati BRoj pod BarKod D/N
    Public BarKodZavrti As Integer = 0 'Zavrti Barkod - 0 = Bez Zavrtuvanje, 1= Zavrtanje na 90 stepeni.
    Public BarKod13Pec As String = "D" 'pecati Kodot od 13 kareakteri
    Public BarKod13X As Single = 5
    Public BarKod13Y As Single = 17
    Public Dekl2Pec As String = "D"  ' Pecati Deklaracija D/N
    Public Dekl2X As Single = 2  'x za deklaracijata
    Public Dekl2Y As Single = 10 'y za deklaracijat
    Public Dekl2RectW As Single = 60 'sirina rectangle Dekl
    Public Dekl2RectH As Single = 15 'visina rectangle Dekl
    Public Dekl2AlligneH As String = "L" 'Alligneween-Horizontalen L=left/R=right/C=center
    Public Dekl2AlligneV As String = "B" 'Alligneween-Vertikalen T=top/B=Bottom/M=Middle
    Public Dekl2PecRamka As String = "N" 'Pecati Ramka D/N
    Public Dekl2Font As String = "Mac C Swiss"
    Public Dekl2GFont As Integer = 7
    Public Dekl2SFont As String = "R"
    Public PecZWOddelno As String = "N"   'Printaj Z i W vo oddelen red D/N
    Public LokacXYX As Single = 0   'x za Lokacijata
    Public LokacXYY As Single = 0   'y za Lokacijata
    Public LokacZX As Single = 0    'x za Z lokacija
    Public LokacZY As Single = 0    'y za Z lokacija
    Public LokacWX As Single = 0    'x za W lokacija
    Public LokacWY As Single = 0    'y za W lokacija
    Public PravVisina As Single = 0     'Pravoagolnik visina
    Public PravSirina As Single = 0     'Pravoagolnik sirina
    Public GFontLokacXY As Integer = 40  'GFont Str za Lokacija X Y
    Public GFontLokacZW As Integer = 18  'GFont Str za Lokacija Z W
    Public GoleminaPec As String = "N"    ' Pecati Golemina D/N
    Public GoleminaX As Single = 2  'x za deklaracijata
    Public GoleminaY As Single = 10 'y za deklaracijat
    Public GoleminaRectW As Single = 60 'sirina rectangle Dekl
    Public GoleminaRectH As Single = 15 'visina rectangle Dekl
    Public GoleminaAlligneH As String = "L" 'Alligneween-Horizontalen L=left/R=right/C=center
    Public GoleminaAlligneV As String = "B" 'Alligneween-Vertikalen T=top/B=Bottom/M=Middle
    Public GoleminaPecRamka As String = "N" 'Pecati Ramka D/N
    Public GoleminaFont As String = "Mac C Swiss"
    Public GoleminaGFont As Integer = 7
    Public GoleminaSFont As String = "R"
#End Region

    Dim iBrojac As Integer = 0
    Dim iBrojacDosegaVkupno As Integer = 0
    Dim bBrojacEtik As Integer = 1

    Dim iBrEtikHor As Integer = 0
    Dim iBrEtikVert As Integer = 0

    ''' <summary>
    ''' Field initialisers run before the constructor body, so this parameter is read every time the
    ''' form is created, even when the constructor returns early.
    ''' </summary>
    Dim SifArt_Barkod As String = TekParam.ZemiStr("MagStEtik_SifArt_Barkod")
    Dim bStampacCombo As String = ""
    Dim bImeFajl As String

    ''' <summary>
    ''' One entry per printed copy. The constructor always sets bSif_bar to "", and the EAN digits
    ''' go to bSif_bar2.
    ''' </summary>
    Structure TekstEtiketa
        Dim bImeart As String
        Dim bSif_bar As String
        Dim bSif_bar2 As String
        Dim bDeklArt As String
    End Structure
    Dim KojTekstEtiketa() As TekstEtiketa

    ''' <summary>
    ''' Builds the label texts for one work order and starts printing at once. BrKopii of -1 keeps
    ''' each article's quantity as its copy count. ArtOd and ArtDo limit the article range, and
    ''' Rokot fills the "*ROK" placeholder. With an empty OrgEd or BrDok a message is shown and
    ''' nothing is read.
    ''' </summary>
    Public Sub New(ByVal VoForma As EkranOpst, ByVal OrgEd As String, ByVal BrDok As String, ByVal BrKopii As Integer, ByVal ImeFajl As String, ByVal ArtOd As String, ByVal ArtDo As String, ByVal Rokot As String)
        Dim Sql As String = "sp_StaRabNal_DeklArt"
        Dim Art As String = ""
        Dim Dekl2 As String = ""
        Dim Pozicij As Integer = -1

        bVoForm = VoForma : bImeFajl = ImeFajl
        ' These checks return before any database access, so an incomplete call only shows the
        ' message.
        If OrgEd = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        End If
        If BrDok = "" Then
            Msg.Por("VnBrNal")
            Exit Sub
        End If

        Dim Zapis As SqlCommand = New SqlCommand
        With Zapis
            .Connection = cn : .CommandType = CommandType.StoredProcedure
            .CommandText = Sql : .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OERAb", Konv.ObjVoInt(OrgEd)))
            .Parameters.Add(New SqlParameter("@Broj_RabN", Konv.ObjVoInt(BrDok)))

            ' An empty bound is sent as DBNull rather than as an empty string.
            .Parameters.Add(New SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))

        End With
        Dim Read As SqlDataReader = Zapis.ExecuteReader(), Broj, Kol As Integer
        ' Starts at -1 so the first label lands at index 0. After the loops the array holds Broj +
        ' 1 entries.
        Broj = -1
        While Read.Read()
            Art = Konv.ObjVoStr(Read("Sifra_Art"))
            ' Abs turns a negative quantity into a positive count, so -3 gives three labels. A
            ' zero quantity gives no labels for that article.
            Kol = Math.Abs(Konv.ObjVoInt(Read("Kolic")))
            ' -1 means use the order quantity. Any other value, including 0, replaces the quantity
            ' for every article.
            If BrKopii <> -1 Then Kol = BrKopii

            For i1 As Integer = 1 To Kol
                Broj = Broj + 1
                Pozicij = -1
                ' The array grows by one entry per copy, so it holds one label per printed copy
                ' rather than one per article.
                ReDim Preserve Me.KojTekstEtiketa(Broj)

                ' Uppercased and trimmed, and the same name is repeated on each copy of the
                ' article.
                Me.KojTekstEtiketa(Broj).bImeart = UCase(Konv.ObjVoStr(Read("ImeArt"))).Trim
                Me.KojTekstEtiketa(Broj).bSif_bar = ""
                ' VAZHI I ZA GS128
                Me.KojTekstEtiketa(Broj).bDeklArt = Replace(Konv.ObjVoStr(Read("DeklTekst")).Trim, "*EAN", "")

                ' The marker was already stripped from bDeklArt above, so the untouched text is
                ' read again here to find where the marker stood.
                Dekl2 = Konv.ObjVoStr(Read("DeklTekst")).Trim
                If Dekl2 <> "" Then
                    ' IndexOf is 0-based and Mid is 1-based, so Pozicij + 5 lands on the first
                    ' character after the four-character marker. For "AB *EAN123456789012",
                    ' IndexOf gives 3, Mid starts at 8 and returns "123456789012".
                    Pozicij = Dekl2.IndexOf("*EAN")
                    If Pozicij <> -1 Then
                        ' Exactly 12 characters are taken, or fewer if the text ends sooner.
                        ' Anything after them stays in the declaration.
                        Me.KojTekstEtiketa(Broj).bSif_bar2 = Mid(Dekl2, Pozicij + 5, 12)
                    Else
                        Me.KojTekstEtiketa(Broj).bSif_bar2 = ""

                    End If
                    ' Every occurrence of those characters is removed from the declaration text,
                    ' not only the one that followed the marker.
                    Me.KojTekstEtiketa(Broj).bDeklArt = Replace(Me.KojTekstEtiketa(Broj).bDeklArt, Me.KojTekstEtiketa(Broj).bSif_bar2, "")
                Else
                    Me.KojTekstEtiketa(Broj).bSif_bar2 = ""

                End If
                ' *ROK vo datum float dodadi go ovde
                If Rokot <> "" Then
                    ' Every "*ROK" placeholder gets Rokot exactly as passed, with no date
                    ' formatting here. With no date the placeholders are removed.
                    Me.KojTekstEtiketa(Broj).bDeklArt = Replace(Me.KojTekstEtiketa(Broj).bDeklArt, "*ROK", Rokot)
                Else
                    Me.KojTekstEtiketa(Broj).bDeklArt = Replace(Me.KojTekstEtiketa(Broj).bDeklArt, "*ROK", "")
                End If

                ' Exit While leaves both loops, so the remaining copies and unread rows are
                ' skipped. The labels built so far are still printed below. The check runs once
                ' per copy.
                If bVoForm.SakaPrekin Then Exit While
            Next i1
        End While
        ' Closed before PecatiOpst runs, so the reader is no longer open on cn while printing.
        Read.Close()
        ' No rows, or only zero quantities, leave Broj at -1. The form then returns without
        ' printing and without a message.
        If Broj < 0 Then Exit Sub

        PecatiOpst(1)


    End Sub

End Class

End Namespace
