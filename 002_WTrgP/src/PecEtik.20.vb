Imports System.Drawing.Printing
Imports WTrgP.KomponentiOpsti

Partial Public Class PecEtik
    Inherits System.Windows.Forms.Form
#Region "Deklaracii"

    ' osnovni promenlivi, za site etiketi
    Dim pd As New PrintDocument
    Dim ProcitajKonfig As New Zemi
    Dim iSerBroj As Integer
    Dim EtikCrtaLin As String

    '    DebelaEtiketa

    '--tanka

    'friz

    '-- kompjuterska
    'clp
    '-- 128B ..(samo BarKOd)
    ''' <summary>
    ''' This field has no initializer, so it stays 0 until it is assigned.
    ''' </summary>
    Dim iSirTekst128B As Integer
    '--- clp D
    ''' <summary>
    ''' This field is not loaded here, unlike PecBarKodDek above. It stays Nothing until it is
    ''' assigned.
    ''' </summary>
    Dim PecBarKodDekl As String
    '--- LANRAVAN
    'LANRAVAN2

    '---korekcija
    ''finska
    '------ G
    '----sokriceni nazivi, bidejki ima vo rednot duri 8-9 dekl.
    Dim sokrivoDenar As String
    Dim sokrivoDin As String
    Dim sokrivoPari As String
    Dim sokrivo2 As String
    Dim sokrivo21 As String
    Dim bGoleminaFont As Single = 9
    Dim bOffYPredCovecki As Integer = 2
    ''' <summary>
    ''' Each row is a Code 128 symbol value followed by three (start module, width) pairs, one pair
    ''' per bar, with modules counted from 1. Row 0 matches Code_B(0) "11011001100": bars start at
    ''' modules 1, 4 and 8, each 2 wide. If a row here changes, the Code_B entry for the same value
    ''' must change with it.
    ''' </summary>
    Dim aSiteCode()() As Integer = New Integer()() { _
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
    ''' Each start row repeats the aSiteCode layout for its value. For example, 103 matches
    ''' Code_B(103) "11010000100", with bars at modules 1, 4 and 9.
    ''' </summary>
    Dim aStartA() As Integer = New Integer() {103, 1, 2, 4, 1, 9, 1}
    Dim aStartB() As Integer = New Integer() {104, 1, 2, 4, 1, 7, 1}
    Dim aStartC() As Integer = New Integer() {105, 1, 2, 4, 1, 7, 3}
    ''' <summary>
    ''' Together with aTerm, this row gives the 13-module Code 128 stop. Its three bars (1,2), (6,3)
    ''' and (10,1) are the first 11 modules, "11000111010". Element 0 is 0 here, not a symbol value.
    ''' </summary>
    Dim aStop() As Integer = New Integer() {0, 1, 2, 6, 3, 10, 1}
    ''' <summary>
    ''' This is the final 2-module bar that completes the stop ("11"). Its first three elements
    ''' match the start of aStop, so the two rows cannot be told apart by element 0 alone.
    ''' </summary>
    Dim aTerm() As Integer = New Integer() {0, 1, 2, 0, 0, 0, 0}
    ''' <summary>
    ''' This row is identical to aSiteCode(100), and aShiftC is identical to aSiteCode(99). If
    ''' either table changes, both copies must be kept in step.
    ''' </summary>
    Dim aShiftB() As Integer = New Integer() {100, 1, 1, 3, 4, 8, 3}
    Dim aShiftC() As Integer = New Integer() {99, 1, 1, 3, 3, 7, 4}
    ''' <summary>
    ''' This is the EAN-13 left-half odd-parity set, indexed by digit 0 to 9, with 7 modules per
    ''' digit.
    ''' </summary>
    Dim LeftHand_Odd() As String = New String() {"0001101", "0011001", "0010011", "0111101", "0100011", _
                                                 "0110001", "0101111", "0111011", "0110111", "0001011"}
    ''' <summary>
    ''' Each entry is the Right_Hand entry for the same digit written backwards. For digit 0,
    ''' "1110010" reversed is "0100111".
    ''' </summary>
    Dim LeftHand_Even() As String = New String() {"0100111", "0110011", "0011011", "0100001", "0011101", _
                                                  "0111001", "0000101", "0010001", "0001001", "0010111"}
    ''' <summary>
    ''' Each entry is the bitwise inverse of LeftHand_Odd for the same digit. For digit 0, "0001101"
    ''' becomes "1110010". All three digit tables must keep 10 entries of 7 characters each.
    ''' </summary>
    Dim Right_Hand() As String = New String() {"1110010", "1100110", "1101100", "1000010", "1011100", _
                                               "1001110", "1010000", "1000100", "1001000", "1110100"}
    ''' <summary>
    ''' The index is the leading EAN-13 digit, which gets no bars of its own. Character k chooses
    ''' LeftHand_Odd ("O") or LeftHand_Even ("E") for left-half digit k+1. A leading 0 gives all
    ''' "O", and a leading 5 gives "OEEOOE".
    ''' </summary>
    Dim Parity() As String = New String() {"OOOOOO", "OOEOEE", "OOEEOE", "OOEEEO", "OEOOEE", _
                                           "OEEOOE", "OEEEOO", "OEOEOE", "OEOEEO", "OEEOEO"}
    ''' <summary>
    ''' This is the contiguous printable ASCII run from space (32) to "~" (126). Chr(34) supplies
    ''' the double quote. A character's position in the string is its Code 128 set B value, Asc(c) -
    ''' 32, so "A" sits at 33. Accented, Cyrillic and control characters have no position in this
    ''' string.
    ''' </summary>
    Dim sKarakteri As String = " !" & Chr(34) & "#$%&'()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~"

    ''' <summary>
    ''' There are 106 patterns here, and the index is the Code 128 value (0 to 105). Each pattern is
    ''' 11 characters, where "1" is a bar module and "0" is a space module. Entries 103, 104 and 105
    ''' are the Start A, B and C patterns that aStartA, aStartB and aStartC also describe. The stop
    ''' symbol is not in this array; aStop and aTerm hold it.
    ''' </summary>
    Dim Code_B() As String = New String() {"11011001100", "11001101100", "11001100110", "10010011000", "10010001100", _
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
                                           "10111101110", "11101011110", "11110101110", "11010000100", _
                                           "11010010000", "11010011100"}

    ''' <summary>
    ''' The fields from here down to GFontCena2128B have no initializer and are not read from
    ''' configuration. They hold 0 or Nothing until they are assigned.
    ''' </summary>
    Dim iDeklLMargLANRAVAN2 As Integer
    Dim iDeklYMIK2 As Integer

    Dim bBrEtikHor128B2 As Integer
    Dim bBrEtikVert128B2 As Integer
    Dim bEtikHorOff128B2 As Integer
    Dim bEtikVertOff128B2 As Integer
    Dim bRectImeSir128B2 As Integer

    Dim bRectImeVis128B2 As Integer
    Dim iTopMarg128B2 As Integer
    Dim iLeftMarg128B2 As Integer
    Dim iVisBar128B2 As Single
    Dim iSirBar128B2 As Single
    Dim iSirTekst128B2 As Integer
    Dim FontImeArt128B2 As String
    Dim GFontImeArt128B2 As Single
    Dim FontImeAlt128B2 As String
    Dim GFontImeAlt128B2 As Single
    Dim FontCena128B2 As String
    Dim GFontCena128B2 As Single
    Dim iImeArt128BX2 As Integer
    Dim iImeArt128BY2 As Integer
    Dim iImeAlt128BX2 As Integer
    Dim iImeAlt128BY2 As Integer
    Dim iCena128BX2 As Integer
    Dim iCena128BY2 As Integer
    Dim iBarKod128BX2 As Integer
    Dim iBarKOd128BY2 As Integer

    Dim iBrojac128B As Integer

    '-------------- Clp
    Dim FontDekl_23_01_04_2003 As String
    Dim GFontDekl_23_01_04_2003 As Single
    Dim iDeklLMarg_23_01_04_2003 As Integer
    Dim iDeklY_23_01_04_2003 As Integer
    Dim PecDekl_23_01_04_2003 As String

    Dim FontImeArt2128B As String 'eksperiment 2128
    Dim GFontImeArt2128B As Single
    Dim FontCena2128B As String
    Dim GFontCena2128B As Single

#End Region
#Region "Konstruktor"
    ''' <summary>
    ''' This builds the form for a free layout from values given by the caller instead of
    ''' configuration. If sBarKodovi is Nothing, only the fonts are set and nothing is printed.
    ''' </summary>
    Sub New(ByVal VoForma As EkranOpst, ByVal LMarg As Integer, ByVal TMarg As Integer, _
ByVal SirBar As Single, ByVal VisBar As Single, ByVal sBarKodovi() As String, _
ByVal sPrinter As String, ByVal BrEtikHor As Integer, ByVal BrEtikVert As Integer, _
ByVal EtikHorOff As Single, ByVal EtikVertOff As Single)
        ' Every field initializer above runs right after this call and before the next line. So
        ' each ZemiKonfig key is read here, even when the constructor then returns early.
        MyBase.New()

        ' The fonts are created before the Nothing check, so they exist even when no labels are
        ' printed. If "Arial Narrow" is not installed, GDI+ substitutes a default family, which
        ' changes the text widths on the labels.
        fKirGol = New System.Drawing.Font(TekProm.fontTek, 16, FontStyle.Regular)
        fLatMal = New System.Drawing.Font(TekProm.fontTekNum, 8, FontStyle.Regular)
        fLatGol = New System.Drawing.Font("Arial Narrow", 42, FontStyle.Bold)
        fLatMid = New System.Drawing.Font("Arial Narrow", 21, FontStyle.Bold)
        ' Only Nothing stops here. An empty array is not Nothing, so it goes on to PecatiOpst.
        If sBarKodovi Is Nothing Then
            Exit Sub
        End If
        bKojaEtiketa = "slob"
        ' The caller's printer replaces the "Stampac" value read from configuration.
        Stampac = sPrinter
        ' The margins, bar height and offsets are multiplied by 3.936 before conversion. For
        ' example, LMarg 10 gives 39.36 and TMarg 25 gives 98.4.
        iSlTekstX = Konv.ObjVoInt(LMarg * 3.936)
        iSlTekstY = Konv.ObjVoInt(TMarg * 3.936)
        ' The bar width is stored as passed, without the 3.936 scaling applied to the values
        ' around it.
        iSirBar = SirBar
        iVisBar = Konv.ObjVoInt(VisBar * 3.936)
        ' The position counters start at 0 for this run.
        iBrEtikHor = 0
        iBrEtikVert = 0
        ' The caller's grid goes into these two fields, not into bBrEtikHor and bBrEtikVert, so
        ' bBrojacEtik does not reflect it.
        slobBrEtikHor = BrEtikHor
        slobBrEtikVert = BrEtikVert
        ' EtikHorOff and EtikVertOff arrive as Single and are scaled the same way, so 2.5 gives
        ' 9.84.
        iEtikHorOff = Konv.ObjVoInt(EtikHorOff * 3.936)
        iEtikVertOff = Konv.ObjVoInt(EtikVertOff * 3.936)
        ' Arrays are reference types, so this keeps the caller's array rather than a copy. Changes
        ' the caller makes to it before printing are seen here.
        BarKodovi = sBarKodovi
        ' This leaves KojTekstEtiketa with exactly one element, index 0. Because there is no
        ' Preserve, any earlier contents are dropped.
        ReDim KojTekstEtiketa(0)
        PecatiOpst(1)
    End Sub
#End Region
End Class
