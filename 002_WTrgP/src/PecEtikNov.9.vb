Imports System.Drawing.Printing
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.Data.OleDb

Partial Public Class PecEtikNov
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Builds the form for a single SSCC label. KojTekstEtiketa ends up with exactly one entry, and
    ''' only its bSif_bar is filled in here.
    ''' </summary>
    Public Sub New(ByVal VoForma As WTrgP.EkranOpst, ByVal SSCC_Oznaka As String, ByVal ImeFajl As String)
        ' Field initializers run after MyBase.New and before the lines below, so every default
        ' declared on this form, such as printer, margins and fonts, is already in place when
        ' PecatiOpst is called.
        MyBase.New()
        ' Both values are stored before PecatiOpst(1), so they are already set when it runs.
        bVoForm = VoForma
        bImeFajl = ImeFajl
        ' ReDim with 0 gives one element at index 0 and drops any earlier contents.
        ReDim KojTekstEtiketa(0)
        ' "00" is the GS1 application identifier for an SSCC, so an 18-digit code becomes a
        ' 20-digit string. The length and digits of SSCC_Oznaka are not checked here, so whatever
        ' is passed goes through unchanged.
        KojTekstEtiketa(0).bSif_bar = "00" + SSCC_Oznaka
        PecatiOpst(1)
    End Sub
#End Region

    Dim pd As New PrintDocument
    Dim iey As Integer, mblnInitialized As Boolean
    Private bBrLin As Long
    Private bVo As String, bIzlez As String

    Private sPrinter As String = "ETISYS EP-725", sOrientation As String = "P", sPaperSize As String = ""
    Private TopMarg As Single = 0, LeftMarg As Single = 0
    ''' <summary>
    ''' The default grid is one label across by one label down.
    ''' </summary>
    Private BrEtikHor As Integer = 1, BrEtikVert As Integer = 1
    Private EtikHorOff As Single = 0, EtikVertOff As Single = 0
    Private EtikRamka As String = "N", LogoPec As String = "N"
    Private LogoX As Single = 0, LogoY As Single = 0, LogoSir As Single = 24, LogoVis As Single = 24
    Private ImeX As Single = 5, ImeY As Single = 2, ImeRectW As Single = 250, ImeRectH As Single = 40
    Private ImeAlligneH As String = "L", ImeAlligneV As String = "T", ImePecRamka As String = "N", ImeFont As String = "Mac C Swiss"
    Private DenariX As Single = 5, DenariY As Single = 25, DenariRectW As Single = 200, DenariRectH As Single = 40
    Private DenariAlligneH As String = "R", DenariAlligneV As String = "T", DenariFont As String = "Tahoma"
    Private PariPrikDali As String = "", ValutaPrikDali As String = ""
    Private PariX As Single = 200, PariY As Single = 20, PariRectW As Single = 60, PariRectH As Single = 80
    Private PariAlligneH As String = "L", PariAlligneV As String = "T", PariFont As String = "Tahoma"
    Private ValutaX As Single = 200, ValutaY As Single = 20, ValutaRectW As Single = 60, ValutaRectH As Single = 80
    ''' <summary>
    ''' ValutaValuta has no initializer, so it starts as Nothing rather than "" like the strings
    ''' around it.
    ''' </summary>
    Private ValutaAlligneH As String = "L", ValutaAlligneV As String = "T", ValutaValuta As String, ValutaFont As String = "Tahoma"
    ''' <summary>
    ''' This format groups thousands and always shows two decimals and at least one integer digit.
    ''' For example, 1234.5 becomes "1,234.50" and 0.5 becomes "0.50", with separators following the
    ''' current culture.
    ''' </summary>
    Private CenaValuta As String = "den.", CenaFormat As String = "###,###,###0.00"
    Private DeklX As Single = 5, DeklY As Single = 40, DeklRectW As Single = 220, DeklRectH As Single = 40
    Private DeklAlligneH As String = "L", DeklAlligneV As String = "B", DeklPecRamka As String = "N", DeklFont As String = "Mac C Swiss"
    Private SifArtX As Single = 210, SifArtY As Single = 90
    Private BarKodX As Single = 10, BarKodY As Single = 65
    Private SirinaBar As Single = 1, VisinaBar As Single = 20
    Private StCenaX As Single = 2, StCenaY As Single = 10, StCenaRectW As Single = 200, StCenaRectH As Single = 30
    Private StCenaAlligneH As String = "R", StCenaAlligneV As String = "T", StCenaPecRamka As String = "N", StCenaFont As String = "Tahoma"
    Private FirmaX As Single = 5, FirmaY As Single = 2
    Private TekstX As Single = 2, TekstY As Single = 10, TekstRectW As Single = 200, TekstRectH As Single = 30
    Private TekstAlligneH As String = "R", TekstAlligneV As String = "T", TekstPecRamka As String = "N", TekstFont As String = "Tahoma"
    Private PodgX As Single = 2, PodgY As Single = 10, PodgRectW As Single = 200, PodgRectH As Single = 30
    Private PodgAlligneH As String = "R", PodgAlligneV As String = "T", PodgPecRamka As String = "N", PodgFont As String = "Tahoma"
    Private Logo2X As Single = 0, Logo2Y As Single = 0, Logo2Sir As Single = 24, Logo2Vis As Single = 24
    Private Podelba3X As Single = 2, Podelba3Y As Single = 10, Podelba3RectW As Single = 200, Podelba3RectH As Single = 30
    Private Podelba3AlligneH As String = "R", Podelba3AlligneV As String = "T", Podelba3PecRamka As String = "N", Podelba3Font As String = "Tahoma"
    Private Podelba4X As Single = 2, Podelba4Y As Single = 10, Podelba4RectW As Single = 200, Podelba4RectH As Single = 40
    Private Podelba4AlligneH As String = "R", Podelba4AlligneV As String = "T", Podelba4PecRamka As String = "N", Podelba4Font As String = "Tahoma"
    'od 19.09.2006
    Private RokSpecX As Single = 2, RokSpecY As Single = 10, RokSpecRectW As Single = 200, RokSpecRectH As Single = 40
    Private RokSpecAlligneH As String = "R", RokSpecAlligneV As String = "T", RokSpecPecRamka As String = "N", RokSpecFont As String = "Tahoma"
    Private RokSpecTekstPred As String = "", RokSpecTekstPo As String = ""
    Private SifKupX As Single = 2, SifKupY As Single = 10, SifKupRectW As Single = 200, SifKupRectH As Single = 40
    Private SifKupAlligneH As String = "R", SifKupAlligneV As String = "T", SifKupPecRamka As String = "N", SifKupFont As String = "Tahoma"
    'do ovie -  19.09.2006
    'od 05.10.2006
    Private BrDokPecX As Single = 10, BrDokPecY As Single = 55
    'do tuka 05.10.2006
    Private LinKup1X As Single = 2, LinKup1Y As Single = 10, LinKup1RectW As Single = 200, LinKup1RectH As Single = 30
    Private LinKup1AlligneH As String = "R", LinKup1AlligneV As String = "T", LinKup1PecRamka As String = "N", LinKup1Font As String = "Tahoma"
    Private LinKup2X As Single = 2, LinKup2Y As Single = 10, LinKup2RectW As Single = 200, LinKup2RectH As Single = 30
    Private LinKup2AlligneH As String = "R", LinKup2AlligneV As String = "T", LinKup2PecRamka As String = "N", LinKup2Font As String = "Tahoma"
    Private LinKup3X As Single = 2, LinKup3Y As Single = 10, LinKup3RectW As Single = 200, LinKup3RectH As Single = 30
    Private LinKup3AlligneH As String = "R", LinKup3AlligneV As String = "T", LinKup3PecRamka As String = "N", LinKup3Font As String = "Tahoma"
    Private LinKup4X As Single = 2, LinKup4Y As Single = 10, LinKup4RectW As Single = 200, LinKup4RectH As Single = 30
    Private LinKup4AlligneH As String = "R", LinKup4AlligneV As String = "T", LinKup4PecRamka As String = "N", LinKup4Font As String = "Tahoma"
    Private LinKup5X As Single = 2, LinKup5Y As Single = 10, LinKup5RectW As Single = 200, LinKup5RectH As Single = 30
    Private LinKup5AlligneH As String = "R", LinKup5AlligneV As String = "T", LinKup5PecRamka As String = "N", LinKup5Font As String = "Tahoma"
    Private LinFir1X As Single = 2, LinFir1Y As Single = 10, LinFir1RectW As Single = 200, LinFir1RectH As Single = 30
    Private LinFir1AlligneH As String = "R", LinFir1AlligneV As String = "T", LinFir1PecRamka As String = "N", LinFir1Font As String = "Tahoma"
    Private LinFir2X As Single = 2, LinFir2Y As Single = 10, LinFir2RectW As Single = 200, LinFir2RectH As Single = 30
    Private LinFir2AlligneH As String = "R", LinFir2AlligneV As String = "T", LinFir2PecRamka As String = "N", LinFir2Font As String = "Tahoma"
    Private LinFir3X As Single = 2, LinFir3Y As Single = 10, LinFir3RectW As Single = 200, LinFir3RectH As Single = 30
    Private LinFir3AlligneH As String = "R", LinFir3AlligneV As String = "T", LinFir3PecRamka As String = "N", LinFir3Font As String = "Tahoma"
    Private LinFir4X As Single = 2, LinFir4Y As Single = 10, LinFir4RectW As Single = 200, LinFir4RectH As Single = 30
    Private LinFir4AlligneH As String = "R", LinFir4AlligneV As String = "T", LinFir4PecRamka As String = "N", LinFir4Font As String = "Tahoma"
    Private LinFir5X As Single = 2, LinFir5Y As Single = 10, LinFir5RectW As Single = 200, LinFir5RectH As Single = 30
    Private LinFir5AlligneH As String = "R", LinFir5AlligneV As String = "T", LinFir5PecRamka As String = "N", LinFir5Font As String = "Tahoma"
    'od 22.06.2010
    Private NetoX As Single = 2, NetoY As Single = 10, NetoRectW As Single = 200, NetoRectH As Single = 30
    Private NetoAlligneH As String = "R", NetoAlligneV As String = "T", NetoPecRamka As String = "N", NetoFont As String = "Tahoma"
    Private BrutoX As Single = 2, BrutoY As Single = 10, BrutoRectW As Single = 200, BrutoRectH As Single = 30
    Private BrutoAlligneH As String = "R", BrutoAlligneV As String = "T", BrutoPecRamka As String = "N", BrutoFont As String = "Tahoma"
    Private BrKutijaX As Single = 2, BrKutijaY As Single = 10, BrKutijaRectW As Single = 200, BrKutijaRectH As Single = 30
    Private BrKutijaAlligneH As String = "R", BrKutijaAlligneV As String = "T", BrKutijaPecRamka As String = "N", BrKutijaFont As String = "Tahoma"
    'do tuka 22.06.2010
    '              27.04.2012 - DODADENA KATEGORIJA ZA EUR - PARIEUR, DENAREUR      PARIEUR  DENAREUR
    Private EDenariX As Single = 5, EDenariY As Single = 25, EDenariRectW As Single = 200, EDenariRectH As Single = 40
    Private EDenariAlligneH As String = "R", EDenariAlligneV As String = "T", EDenariFont As String = "Tahoma"
    Private EPariPrikDali As String = "", EValutaPrikDali As String = ""
    Private EPariX As Single = 200, EPariY As Single = 20, EPariRectW As Single = 60, EPariRectH As Single = 80
    Private EPariAlligneH As String = "L", EPariAlligneV As String = "T", EPariFont As String = "Tahoma"
    Private EValutaX As Single = 200, EValutaY As Single = 20, EValutaRectW As Single = 60, EValutaRectH As Single = 80
    ''' <summary>
    ''' Like ValutaValuta, EValutaValuta starts as Nothing, not "".
    ''' </summary>
    Private EValutaAlligneH As String = "L", EValutaAlligneV As String = "T", EValutaValuta As String, EValutaFont As String = "Tahoma"
    Private ECenaValuta As String = "eur", ECenaFormat As String = "###,###,###0.00"

    'od 05.01.2010
    'od 07.10.2010
    Private TezinaX As Single = 2, TezinaY As Single = 10, TezinaRectW As Single = 200, TezinaRectH As Single = 30
    Private TezinaAlligneH As String = "R", TezinaAlligneV As String = "T", TezinaPecRamka As String = "N", TezinaFont As String = "Tahoma"


    'Site cinjenici vo vrska so ovaa etiketa

    Private Structure TekstEtiketa
        ''' <summary>
        ''' One label's data. A new entry has 0 in every Decimal field and Nothing in every String
        ''' field until assigned, and the SSCC constructor fills only bSif_bar.
        ''' </summary>
        Dim bCenaPariEtik As Decimal 'Cena zapisana na ovaa etiketa
        Dim bCenaStaraEtik As Decimal   'STAROTO ILI POGRESNO VCITANATA CENA 
        Dim bCenaValutaEtik As Decimal
        Dim bTezinaEtik As Decimal                      'DODADENO NA 20.10.2010
        Dim bImeEtik As String 'Ime na artikl etiketa
        Dim bImeEtik1 As String
        Dim bTekstPush As String                    'Podgotveno site cinjenici ima ili nema "Celi ili Polovina puska" itn
        Dim bTekPrn As String                      'Konkretnata fraza sto se pecati-za BrojPush se koristi tekstot
        Dim bSif_bar As String                      'ova sifra za artikal i barkod e od glava na rec primka
        Dim bSifArt As String                      'ova sifra za artikal i barkod e od glava na rec primka
        Dim bPodSifArt As String                   'dodadeno na 10.12.2007
        Dim bRokTraenje As String
        Dim bRokTraenjeDat As String                  'NA 10.10.2011 zatoa sto od varijabilno stana na lice mesto - so to mora da se presmeta so rokot
        Dim bLTSys_trgovija As String                   'NA 10.10.2011 za proverka - da ne se etiketira ispravkata
        Dim bAdrKup As String
        Dim bBarKod As String                   'Barkodot za artikl etiketa
        Dim bKategorija As String
    End Structure

    ''' <summary>
    ''' Code 128 table with one row per symbol value from 0 to 102. The first number in each row
    ''' equals its index, so a lookup by value and a lookup by position agree. The 103 rows cover
    ''' every possible modulo-103 check character.
    ''' </summary>
    Private aSiteCode()() As Integer = New Integer(102)() {
        New Integer() {0, 1, 2, 4, 2, 8, 2},
        New Integer() {1, 1, 2, 5, 2, 8, 2},
        New Integer() {2, 1, 2, 5, 2, 9, 2},
        New Integer() {3, 1, 1, 4, 1, 7, 2},
        New Integer() {4, 1, 1, 4, 1, 8, 2},
        New Integer() {5, 1, 1, 5, 1, 8, 2},
        New Integer() {6, 1, 1, 4, 2, 8, 1},
        New Integer() {7, 1, 1, 4, 2, 9, 1},
        New Integer() {8, 1, 1, 5, 2, 9, 1},
        New Integer() {9, 1, 2, 5, 1, 8, 1},
        New Integer() {10, 1, 2, 5, 1, 9, 1},
        New Integer() {11, 1, 2, 6, 1, 9, 1},
        New Integer() {12, 1, 1, 3, 2, 7, 3},
        New Integer() {13, 1, 1, 4, 2, 7, 3},
        New Integer() {14, 1, 1, 4, 2, 8, 3},
        New Integer() {15, 1, 1, 3, 3, 8, 2},
        New Integer() {16, 1, 1, 4, 3, 8, 2},
        New Integer() {17, 1, 1, 4, 3, 9, 2},
        New Integer() {18, 1, 2, 5, 3, 10, 1},
        New Integer() {19, 1, 2, 5, 1, 7, 3},
        New Integer() {20, 1, 2, 5, 1, 8, 3},
        New Integer() {21, 1, 2, 4, 3, 9, 1},
        New Integer() {22, 1, 2, 5, 3, 9, 1},
        New Integer() {23, 1, 3, 5, 2, 8, 3},
        New Integer() {24, 1, 3, 5, 1, 8, 2},
        New Integer() {25, 1, 3, 6, 1, 8, 2},
        New Integer() {26, 1, 3, 6, 1, 9, 2},
        New Integer() {27, 1, 3, 5, 2, 9, 1},
        New Integer() {28, 1, 3, 6, 2, 9, 1},
        New Integer() {29, 1, 3, 6, 2, 10, 1},
        New Integer() {30, 1, 2, 4, 2, 7, 2},
        New Integer() {31, 1, 2, 4, 2, 9, 2},
        New Integer() {32, 1, 2, 6, 2, 9, 2},
        New Integer() {33, 1, 1, 3, 1, 7, 2},
        New Integer() {34, 1, 1, 5, 1, 7, 2},
        New Integer() {35, 1, 1, 5, 1, 9, 2},
        New Integer() {36, 1, 1, 3, 2, 8, 1},
        New Integer() {37, 1, 1, 5, 2, 8, 1},
        New Integer() {38, 1, 1, 5, 2, 10, 1},
        New Integer() {39, 1, 2, 4, 1, 8, 1},
        New Integer() {40, 1, 2, 6, 1, 8, 1},
        New Integer() {41, 1, 2, 6, 1, 10, 1},
        New Integer() {42, 1, 1, 3, 2, 6, 3},
        New Integer() {43, 1, 1, 3, 2, 8, 3},
        New Integer() {44, 1, 1, 5, 2, 8, 3},
        New Integer() {45, 1, 1, 3, 3, 7, 2},
        New Integer() {46, 1, 1, 3, 3, 9, 2},
        New Integer() {47, 1, 1, 5, 3, 9, 2},
        New Integer() {48, 1, 3, 5, 3, 9, 2},
        New Integer() {49, 1, 2, 4, 1, 8, 3},
        New Integer() {50, 1, 2, 6, 1, 8, 3},
        New Integer() {51, 1, 2, 4, 3, 8, 1},
        New Integer() {52, 1, 2, 4, 3, 10, 1},
        New Integer() {53, 1, 2, 4, 3, 8, 3},
        New Integer() {54, 1, 3, 5, 1, 7, 2},
        New Integer() {55, 1, 3, 5, 1, 9, 2},
        New Integer() {56, 1, 3, 7, 1, 9, 2},
        New Integer() {57, 1, 3, 5, 2, 8, 1},
        New Integer() {58, 1, 3, 5, 2, 10, 1},
        New Integer() {59, 1, 3, 7, 2, 10, 1},
        New Integer() {60, 1, 3, 5, 4, 10, 1},
        New Integer() {61, 1, 2, 5, 1, 10, 1},
        New Integer() {62, 1, 4, 8, 1, 10, 1},
        New Integer() {63, 1, 1, 3, 1, 6, 2},
        New Integer() {64, 1, 1, 3, 1, 8, 2},
        New Integer() {65, 1, 1, 4, 1, 6, 2},
        New Integer() {66, 1, 1, 4, 1, 9, 2},
        New Integer() {67, 1, 1, 6, 1, 8, 2},
        New Integer() {68, 1, 1, 6, 1, 9, 2},
        New Integer() {69, 1, 1, 3, 2, 7, 1},
        New Integer() {70, 1, 1, 3, 2, 9, 1},
        New Integer() {71, 1, 1, 4, 2, 7, 1},
        New Integer() {72, 1, 1, 4, 2, 10, 1},
        New Integer() {73, 1, 1, 6, 2, 9, 1},
        New Integer() {74, 1, 1, 6, 2, 10, 1},
        New Integer() {75, 1, 2, 7, 1, 10, 1},
        New Integer() {76, 1, 2, 5, 1, 7, 1},
        New Integer() {77, 1, 4, 6, 3, 10, 1},
        New Integer() {78, 1, 2, 7, 1, 9, 1},
        New Integer() {79, 1, 1, 5, 4, 10, 1},
        New Integer() {80, 1, 1, 3, 1, 6, 4},
        New Integer() {81, 1, 1, 4, 1, 6, 4},
        New Integer() {82, 1, 1, 4, 1, 7, 4},
        New Integer() {83, 1, 1, 3, 4, 9, 1},
        New Integer() {84, 1, 1, 4, 4, 9, 1},
        New Integer() {85, 1, 1, 4, 4, 10, 1},
        New Integer() {86, 1, 4, 6, 1, 9, 1},
        New Integer() {87, 1, 4, 7, 1, 9, 1},
        New Integer() {88, 1, 4, 7, 1, 10, 1},
        New Integer() {89, 1, 2, 4, 2, 7, 4},
        New Integer() {90, 1, 2, 4, 4, 9, 2},
        New Integer() {91, 1, 4, 6, 2, 9, 2},
        New Integer() {92, 1, 1, 3, 1, 5, 4},
        New Integer() {93, 1, 1, 3, 1, 7, 4},
        New Integer() {94, 1, 1, 5, 1, 7, 4},
        New Integer() {95, 1, 1, 3, 4, 8, 1},
        New Integer() {96, 1, 1, 3, 4, 10, 1},
        New Integer() {97, 1, 4, 6, 1, 8, 1},
        New Integer() {98, 1, 4, 6, 1, 10, 1},
        New Integer() {99, 1, 1, 3, 3, 7, 4},
        New Integer() {100, 1, 1, 3, 4, 8, 3},
        New Integer() {101, 1, 3, 5, 1, 7, 4},
        New Integer() {102, 1, 4, 6, 1, 8, 3}}
    ''' <summary>
    ''' Printable ASCII from space to tilde, 95 characters, since the doubled quote in the literal
    ''' is one " character. A character's position here equals its Code 128 set B value, so space is
    ''' 0, "0" is 16 and "A" is 33. A character that is not in this string has no position here.
    ''' </summary>
    Public sKarakteri As String = " !""#$%&'()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~"
    ''' <summary>
    ''' EAN digit patterns of seven modules each, indexed by digit 0 to 9.
    ''' </summary>
    Private LeftHand_Odd() As String = {"0001101", "0011001", "0010011", "0111101", "0100011", "0110001", "0101111", "0111011", "0110111", "0001011"}
    ''' <summary>
    ''' Each pattern is the matching Right_Hand pattern read backwards. For digit 0, "1110010"
    ''' reversed gives "0100111".
    ''' </summary>
    Private LeftHand_Even() As String = {"0100111", "0110011", "0011011", "0100001", "0011101", "0111001", "0000101", "0010001", "0001001", "0010111"}
    ''' <summary>
    ''' Each pattern is the matching LeftHand_Odd pattern with every module inverted. For digit 0,
    ''' "0001101" becomes "1110010".
    ''' </summary>
    Private Right_Hand() As String = {"1110010", "1100110", "1101100", "1000010", "1011100", "1001110", "1010000", "1000100", "1001000", "1110100"}
    ''' <summary>
    ''' Indexed by the leading digit of an EAN-13 code. The k-th letter says whether the k-th
    ''' left-half digit is taken from LeftHand_Odd (O) or LeftHand_Even (E). The leading digit gets
    ''' no bars of its own and shows only through this choice, so a leading 5 gives "OEEOOE" and a
    ''' leading 0 gives all O.
    ''' </summary>
    Private Parity() As String = {"OOOOOO", "OOEOEE", "OOEEOE", "OOEEEO", "OEOOEE", "OEEOOE", "OEEEOO", "OEOEOE", "OEOEEO", "OEEOEO"}
    ''' <summary>
    ''' Eleven-module patterns indexed by Code 128 symbol value, with 106 entries from 0 to 105. The
    ''' last three match the start values in aStartA, aStartB and aStartC. The same patterns serve
    ''' sets A, B and C, and only the mapping from value to character differs between sets.
    ''' </summary>
    Private Code_B() As String = {
        "11011001100", "11001101100", "11001100110", "10010011000", "10010001100",
        "10001001100", "10011001000", "10011000100", "10001100100", "11001001000",
        "11001000100", "11000100100", "10110011100", "10011011100", "10011001110",
        "10111001100", "10011101100", "10011100110", "11001110010", "11001011100",
        "11001001110", "11011100100", "11001110100", "11101101110", "11101001100",
        "11100101100", "11100100110", "11101100100", "11100110100", "11100110010",
        "11011011000", "11011000110", "11000110110", "10100011000", "10001011000",
        "10001000110", "10110001000", "10001101000", "10001100010", "11010001000",
        "11000101000", "11000100010", "10110111000", "10110001110", "10001101110",
        "10111011000", "10111000110", "10001110110", "11101110110", "11010001110",
        "11000101110", "11011101000", "11011100010", "11011101110", "11101011000",
        "11101000110", "11100010110", "11101101000", "11101100010", "11100011010",
        "11101111010", "11001000010", "11110001010", "10100110000", "10100001100",
        "10010110000", "10010000110", "10000101100", "10000100110", "10110010000",
        "10110000100", "10011010000", "10011000010", "10000110100", "10000110010",
        "11000010010", "11001010000", "11110111010", "11000010100", "10001111010",
        "10100111100", "10010111100", "10010011110", "10111100100", "10011110100",
        "10011110010", "11110100100", "11110010100", "11110010010", "11011011110",
        "11011110110", "11110110110", "10101111000", "10100011110", "10001011110",
        "10111101000", "10111100010", "11110101000", "11110100010", "10111011110",
        "10111101110", "11101011110", "11110101110", "11010000100", "11010010000",
        "11010011100"}

End Class
