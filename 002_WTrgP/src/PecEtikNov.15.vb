Imports System.Data.SqlClient
Imports System.IO.StreamReader
Imports Microsoft.VisualBasic
Imports System.Drawing.Printing
Imports System.Math
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports ADODB
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Partial Public Class PecEtikNov
    Inherits System.Windows.Forms.Form

#Region " Designer Form Code "


    ''' <summary>
    ''' Callers pass gross weight before net weight (wBrutoTez, then wNetoTez), while the
    ''' assignments below fill bNeto first. Swapping these two positional arguments swaps the two
    ''' weights on the label. All values arrive as strings and are stored unparsed as one label
    ''' record.
    ''' </summary>
    Public Sub New(ByVal VoForma As EkranOpst, ByVal ImeFajl As String, ByVal ImePrinter As String, ByVal wLinKup1 As String, ByVal wLinKup2 As String, ByVal wLinKup3 As String, ByVal wLinKup4 As String, ByVal wLinKup5 As String, ByVal wLinFir1 As String, ByVal wLinFir2 As String, ByVal wLinFir3 As String, ByVal wLinFir4 As String, ByVal wLinFir5 As String, ByVal wBrutoTez As String, ByVal wNetoTez As String, ByVal wBrojKutija As String)
        ' Field initializers in this class run right after this call and before the statements
        ' below. So the Code 128 and EAN tables and every layout default already hold their values
        ' when PecatiOpst(1) is reached at the end.
        MyBase.New()

        ' TekParam.ImePret must not be Nothing here, or Trim throws before anything else is
        ' stored.
        bImePret = TekParam.ImePret.Trim
        bImeFajl = ImeFajl
        bImePrinter = ImePrinter
        bVoForm = VoForma

        ' KojTekstEtiketa is Nothing until here. ReDim (0) creates exactly one element, at index
        ' 0, and X stays 0, so this constructor always yields a set of one label. Without the
        ' ReDim the assignments below would throw NullReferenceException.
        ReDim KojTekstEtiketa(0)
        Dim X As Integer = 0

        KojTekstEtiketa(X).bLinKup1 = wLinKup1
        KojTekstEtiketa(X).bLinKup2 = wLinKup2
        KojTekstEtiketa(X).bLinKup3 = wLinKup3
        KojTekstEtiketa(X).bLinKup4 = wLinKup4
        KojTekstEtiketa(X).bLinKup5 = wLinKup5

        KojTekstEtiketa(X).bLinFir1 = wLinFir1
        KojTekstEtiketa(X).bLinFir2 = wLinFir2
        KojTekstEtiketa(X).bLinFir3 = wLinFir3
        KojTekstEtiketa(X).bLinFir4 = wLinFir4
        KojTekstEtiketa(X).bLinFir5 = wLinFir5

        KojTekstEtiketa(X).bNeto = wNetoTez
        KojTekstEtiketa(X).bBruto = wBrutoTez
        KojTekstEtiketa(X).bBrKutija = wBrojKutija
        ' These are set to "" explicitly so later reads see an empty string rather than Nothing,
        ' since this constructor receives no article or barcode value.
        KojTekstEtiketa(X).bSif_art = ""
        KojTekstEtiketa(X).bSif_bar = ""
        PecatiOpst(1)
    End Sub

#End Region

    ''' <summary>
    ''' WithEvents attaches methods declared with Handles pd.… to this instance. Assigning a new
    ''' PrintDocument to pd moves those handlers to the new object.
    ''' </summary>
    Dim WithEvents pd As New Drawing.Printing.PrintDocument

    ''' <summary>
    ''' There is one row per Code 128 symbol value, and each row's first entry equals its index (0
    ''' to 102), so aSiteCode(n)(0) = n. Lookups by value depend on keeping the rows in this order.
    ''' Every row has seven entries, and the start, stop, term and shift rows below keep the same
    ''' shape.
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
                    New Integer() {102, 1, 4, 6, 1, 8, 3}}





    ''' <summary>
    ''' These are EAN-13 digit patterns, seven modules each, indexed by digit 0 to 9. LeftHand_Odd
    ''' entries have an odd count of 1s (digit 0 is "0001101", three of them). LeftHand_Even entries
    ''' have an even count (digit 0 is "0100111", four). Each Right_Hand entry is the bitwise
    ''' complement of LeftHand_Odd for the same digit, and each LeftHand_Even entry is the matching
    ''' Right_Hand entry reversed; editing one table breaks these relations.
    ''' </summary>
    Dim LeftHand_Odd() As String = {"0001101", "0011001", "0010011", "0111101", "0100011", "0110001", "0101111", "0111011", "0110111", "0001011"}
    Dim LeftHand_Even() As String = {"0100111", "0110011", "0011011", "0100001", "0011101", "0111001", "0000101", "0010001", "0001001", "0010111"}
    Dim Right_Hand() As String = {"1110010", "1100110", "1101100", "1000010", "1011100", "1001110", "1010000", "1000100", "1001000", "1110100"}

    ''' <summary>
    ''' This is indexed by the first EAN-13 digit, which has no bars of its own. The six letters
    ''' choose, in order for the six left-hand digits, LeftHand_Odd ("O") or LeftHand_Even ("E").
    ''' For a code starting with 5 the pattern is "OEEOOE": the code's second digit uses
    ''' LeftHand_Odd, and its third and fourth use LeftHand_Even.
    ''' </summary>
    Dim Parity() As String = {"OOOOOO", "OOEOEE", "OOEEOE", "OOEEEO", "OEOOEE", "OEEOOE", "OEEEOO", "OEOEOE", "OEOEEO", "OEEOEO"}


    ''' <summary>
    ''' This is printable ASCII from space (32) to tilde (126) in order, 95 characters. A
    ''' character's zero-based position therefore equals its ASCII code minus 32, which is its Code
    ''' 128 set B value; for example "A" (65) sits at 33. Chr(34) supplies the double quote without
    ''' doubling it inside a literal. Accented, Cyrillic and control characters are not in the
    ''' string.
    ''' </summary>
    Dim sKarakteri As String = " !" & Chr(34) & "#$%&'()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~" ' pravata linija

    ''' <summary>
    ''' These are eleven-character module patterns indexed by Code 128 symbol value, 106 entries
    ''' covering 0 to 105. The last three (103, 104, 105) are the Start A, Start B and Start C
    ''' patterns. There is no entry for the stop value 106, so Code_B(106) throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Dim Code_B() As String = {"11011001100", "11001101100", "11001100110", "10010011000", "10010001100", "10001001100", _
                               "10011001000", "10011000100", "10001100100", "11001001000", "11001000100", "11000100100", _
                            "10110011100", "10011011100", "10011001110", "10111001100", "10011101100", "10011100110", _
                            "11001110010", "11001011100", "11001001110", "11011100100", "11001110100", "11101101110", _
                            "11101001100", "11100101100", "11100100110", "11101100100", "11100110100", "11100110010", _
                            "11011011000", "11011000110", "11000110110", "10100011000", "10001011000", "10001000110", _
                            "10110001000", "10001101000", "10001100010", "11010001000", "11000101000", "11000100010", _
                            "10110111000", "10110001110", "10001101110", "10111011000", "10111000110", "10001110110", _
                            "11101110110", "11010001110", "11000101110", "11011101000", "11011100010", "11011101110", _
                            "11101011000", "11101000110", "11100010110", "11101101000", "11101100010", "11100011010", _
                            "11101111010", "11001000010", "11110001010", "10100110000", "10100001100", "10010110000", _
                           "10010000110", "10000101100", "10000100110", "10110010000", "10110000100", "10011010000", _
                           "10011000010", "10000110100", "10000110010", "11000010010", "11001010000", "11110111010", _
                           "11000010100", "10001111010", "10100111100", "10010111100", "10010011110", "10111100100", _
                           "10011110100", "10011110010", "11110100100", "11110010100", "11110010010", "11011011110", _
                           "11011110110", "11110110110", "10101111000", "10100011110", "10001011110", "10111101000", _
                           "10111100010", "11110101000", "11110100010", "10111011110", "10111101110", "11101011110", _
                           "11110101110", "11010000100", "11010010000", "11010011100"}

#Region "Sredi na forma"

    Dim sPrinter As String = "ETISYS EP-725"


    Dim TopMarg As Single = 0
    Dim BrEtikHor As Integer = 1
    Dim EtikHorOff As Single = 0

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


    Dim CenaValuta As String = "den." ' ne se konfigurira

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

#End Region

#Region "Linii 1.5 cm"

    Dim LinKup1X As Single = 2
    Dim LinKup1AlligneH As String = "R"

#End Region

#Region "Linii 1.9 cm"

    Dim LinKup2X As Single = 2
    Dim LinKup2AlligneH As String = "R"

#End Region

#Region "Linii 2.3 cm"

    Dim LinKup3X As Single = 2
    Dim LinKup3AlligneH As String = "R"

#End Region

#Region "Linii 2.7 cm"

    Dim LinKup4X As Single = 2
    Dim LinKup4AlligneH As String = "R"

#End Region

#Region "Linii 3.1 cm"

    Dim LinKup5X As Single = 2
    Dim LinKup5AlligneH As String = "R"

#End Region

#Region "Firma 1.5 cm"

    Dim LinFir1X As Single = 2
    Dim LinFir1AlligneH As String = "R"

#End Region


#Region "Firma 1.9 cm"

    Dim LinFir2X As Single = 2
    Dim LinFir2AlligneH As String = "R"


#End Region


#Region "Firma 2.3 cm"

    Dim LinFir3X As Single = 2
    Dim LinFir3AlligneH As String = "R"

#End Region

#Region "Firma 2.7 cm"

    Dim LinFir4X As Single = 2
    Dim LinFir4AlligneH As String = "R"

#End Region


#Region "Firma 3.1 cm"

    Dim LinFir5X As Single = 2
    Dim LinFir5AlligneH As String = "R"


#End Region


#Region "Neto Etiket"

    Dim NetoX As Single = 2
    Dim NetoAlligneH As String = "R"

#End Region

#Region "Bruto Etiket"

    Dim BrutoX As Single = 2
    Dim BrutoAlligneH As String = "R"

#End Region

#Region "BrKutija Etiket"

    Dim BrKutijaX As Single = 2
    Dim BrKutijaAlligneH As String = "R"

#End Region


#Region "Evrovalutni Etiket"

    Dim EDenariX As Single = 5
    Dim EDenariAlligneH As String = "R"

    Dim EPariPrikDali As String = ""
    Dim EPariX As Single = 200
    Dim EPariAlligneH As String = "L"

    Dim EValutaX As Single = 200
    Dim EValutaAlligneH As String = "L"


    Dim ECenaValuta As String = "eur" ' ne se konfigurira


#End Region

#Region "Tezina Etiket"

    Dim TezinaX As Single = 2
    Dim TezinaAlligneH As String = "R"


    ''' <summary>
    ''' This is a value type. KojTekstEtiketa(X).bLinKup1 = ... writes into the array element
    ''' itself, but copying an element into a local and changing the local leaves the array
    ''' untouched. String members stay Nothing, not "", until assigned.
    ''' </summary>
    Structure TekstEtiketa 'dodadeno za Slobodni tekstovi na etiketa
        Dim bLinKup1 As String
        Dim bLinKup2 As String
        Dim bLinKup3 As String
        Dim bLinKup4 As String
        Dim bLinKup5 As String
        Dim bLinFir1 As String
        Dim bLinFir2 As String
        Dim bLinFir3 As String
        Dim bLinFir4 As String
        Dim bLinFir5 As String
        Dim bNeto As String
        Dim bBruto As String
        Dim bBrKutija As String
        Dim bSif_art As String
        Dim bSif_bar As String
    End Structure

#End Region

End Class
