Option Strict Off

Imports System.Data.OleDb
Partial Public Class PecEtik
    Inherits System.Windows.Forms.Form

    'zemanje od konfig
    'Etiketa MALOPR

    'Etiketa MALOPR2


    Dim bBrojacEtik2 As Integer

    'BrEtik za frizidere

    'etiketa so ime na firma

    'etiketa kavadarci

    'Deklarativen tekst za coveckata hrana
    Dim bBrojacEtikDek As Integer

    'BrEtik za etiketa 128B
    Dim bBrojacEtik128B As Integer

    Dim bBrojacEtikD As Integer
    'VEZDA PRIMENI ORIENTACIJA AUTO
    Dim bBrojacEtikA As Integer
    'KRAJ NA AUTO
    Dim bBrojacEtikBA As Integer


    Dim bBrojacEtikB As Integer

    Dim bGoleminaFont As Integer = 9
    Dim bBrojacEtikS As Integer

    Dim ACode(,) As Integer
    ''' <summary>
    ''' EAN-13 left-half codes with odd parity, 7 modules each, indexed by the digit 0 to 9.
    ''' These are EAN-13 digit patterns indexed by digit, seven modules each, with 1 for a bar and 0
    ''' for a space. Each Right_Hand entry is the bitwise complement of the LeftHand_Odd entry for
    ''' the same digit. Each LeftHand_Even entry is that Right_Hand entry reversed. An edit should
    ''' keep both relations.
    ''' Each entry has seven modules and is indexed by the digit itself, 0 to 9. The three tables
    ''' depend on each other: Right_Hand(d) is LeftHand_Odd(d) with every module flipped.
    ''' Three tables of ten entries each, indexed by a digit from 0 to 9. Every entry is exactly
    ''' seven characters of "0" and "1".
    ''' Ten seven-character patterns, one per digit 0 to 9 by position; every pattern in Right_Hand
    ''' is this one with each 0 and 1 swapped.
    ''' This is the EAN-13 left-half odd-parity set, indexed by digit 0 to 9, with 7 modules per
    ''' digit.
    ''' EAN-13 L-code patterns for digits 0–9, 7 modules each, "1" for bar. These are used for
    ''' left-half digits whose Parity letter is "O".
    ''' </summary>
    Dim LeftHand_Odd() As String = {"0001101", "0011001", "0010011", "0111101", "0100011", "0110001", "0101111", "0111011", "0110111", "0001011"}
    ''' <summary>
    ''' Even-parity left-half codes. Each one is the Right_Hand code for the same digit read
    ''' backwards. For digit 0, "1110010" reversed gives "0100111".
    ''' LeftHand_Even(d) is Right_Hand(d) read backwards. Example for digit 1: odd "0011001",
    ''' flipped "1100110", reversed "0110011".
    ''' Each entry is the matching Right_Hand entry read backwards, for example "1110010" becomes
    ''' "0100111", so the three digit tables must be edited together.
    ''' Each entry is the Right_Hand entry for the same digit written backwards. For digit 0,
    ''' "1110010" reversed is "0100111".
    ''' EAN-13 G-code patterns for left-half digits whose Parity letter is "E". Each entry is the
    ''' mirror image of the Right_Hand entry for the same digit; for example, 0 gives "1110010"
    ''' reversed, "0100111".
    ''' Like the odd set above, this is indexed by digit value 0 to 9. Each entry is seven modules,
    ''' with 1 as a bar. Parity picks which set a left-half digit uses.
    ''' </summary>
    Dim LeftHand_Even() As String = {"0100111", "0110011", "0011011", "0100001", "0011101", "0111001", "0000101", "0010001", "0001001", "0010111"}
    ''' <summary>
    ''' Right-half codes. Each one is the bitwise inverse of the LeftHand_Odd code for the same
    ''' digit. For digit 0, "0001101" becomes "1110010".
    ''' This is the set used for the six right-hand digits. Per the relation above, it must stay the
    ''' bitwise complement of LeftHand_Odd.
    ''' Each entry is the bitwise inverse of LeftHand_Odd for the same digit. For digit 0, "0001101"
    ''' becomes "1110010". All three digit tables must keep 10 entries of 7 characters each.
    ''' EAN-13 R-code patterns for the six right-half digits. Each is the bitwise inverse of the
    ''' LeftHand_Odd entry for the same digit; for example, "0001101" becomes "1110010".
    ''' This is the right-half set, indexed by digit value 0 to 9 and seven modules per digit.
    ''' </summary>
    Dim Right_Hand() As String = {"1110010", "1100110", "1101100", "1000010", "1011100", "1001110", "1010000", "1000100", "1001000", "1110100"}
    ''' <summary>
    ''' Indexed by the first EAN-13 digit, which is not drawn as bars itself. Each letter chooses
    ''' the odd table or the even table for one of the six left-half digits. A code starting with 0
    ''' uses the odd table for all six. A code starting with 5 uses odd, even, even, odd, odd, even.
    ''' There is one string per leading digit. Each letter picks LeftHand_Odd (O) or LeftHand_Even
    ''' (E) for the six left-side digits, in order. Leading digit 0 uses odd parity throughout.
    ''' This table is indexed by the leading digit of an EAN-13 number, which is not drawn as bars
    ''' of its own. Its six letters choose, for each of the next six digits, LeftHand_Odd (O) or
    ''' LeftHand_Even (E). Example: a leading 0 gives "OOOOOO", so all six are odd.
    ''' Ten entries, indexed by a digit from 0 to 9. Each entry is six characters, each either "O"
    ''' or "E".
    ''' Indexed by the leading EAN-13 digit. Each of its six letters chooses LeftHand_Odd ('O') or
    ''' LeftHand_Even ('E') for the six left-hand digits in order, and the first letter is always
    ''' 'O'.
    ''' Ten six-letter O/E choices, one per digit by position; every one starts with O.
    ''' The index is the leading EAN-13 digit, which gets no bars of its own. Character k chooses
    ''' LeftHand_Odd ("O") or LeftHand_Even ("E") for left-half digit k+1. A leading 0 gives all
    ''' "O", and a leading 5 gives "OEEOOE".
    ''' Indexed by the first EAN-13 digit, which is not drawn as bars. The six letters choose L
    ''' ("O") or G ("E") for digits 2 to 7. For example, a leading 5 gives "OEEOOE": digit 2 uses L,
    ''' digits 3 and 4 use G, digits 5 and 6 use L, and digit 7 uses G. A leading 0 uses L
    ''' throughout.
    ''' Indexed by the first EAN-13 digit. Each letter, O for odd or E for even, picks the set for
    ''' one of the six left-half digits, in order.
    ''' </summary>
    Dim Parity() As String = {"OOOOOO", "OOEOEE", "OOEEOE", "OOEEEO", "OEOOEE", "OEEOOE", "OEEEOO", "OEOEOE", "OEOEEO", "OEEOEO"}

    Dim iBrojksiEtLANRAVAN As String

    Dim bSlobEtiketi As Short
    Dim iBrojac As Integer = 0
    Dim iBrojacDosegaVkupno As Integer = 0
    ''' <summary>
    ''' Current position across and down for each layout. All of them start at 0 on every new form,
    ''' so one form instance never continues a sheet left by another.
    ''' </summary>
    Dim iBrEtikHor As Integer = 0
    Dim iBrEtikVert As Integer = 0
    Dim iBrEtikHorFriz As Integer = 0
    Dim iBrEtikVertFriz As Integer = 0
    Dim iBrEtikHorK As Integer = 0
    Dim iBrEtikVertK As Integer = 0
    Dim iBrEtikHorDe As Integer = 0
    Dim iBrEtikVertDe As Integer = 0
    Dim iBrEtikHor128B As Integer = 0
    Dim iBrEtikVert128B As Integer = 0
    Dim iBrEtikHorLANRAVAN As Integer = 0
    Dim iBrEtikVertLANRAVAN As Integer = 0
    Dim iBrEtikHorLANRAVAN2 As Integer = 0
    Dim iBrEtikVertLANRAVAN2 As Integer = 0
    Dim iBrEtikHorKor As Integer = 0
    Dim iBrEtikVertKor As Integer = 0
    Dim iBrEtikHorD As Integer = 0
    Dim iBrEtikVertD As Integer = 0
    Dim iBrEtikHorA As Integer = 0
    Dim iBrEtikVertA As Integer = 0
    Dim iBrEtikHorBA As Integer = 0
    Dim iBrEtikVertBA As Integer = 0
    Dim iBrEtikHorB As Integer = 0
    Dim iBrEtikVertB As Integer = 0
    Dim iBrEtikHorS As Integer = 0
    Dim iBrEtikVertS As Integer = 0
    Dim iBrEtikHorG As Integer = 0
    Dim iBrEtikVertG As Integer = 0
    ''' <summary>
    ''' Field initializers run top to bottom, so this product only works because bBrEtikHor and
    ''' bBrEtikVert are declared and read from the configuration above it. Moved higher, it would
    ''' multiply two zeros. With 3 labels across and 8 down it gives 24, the number of labels on one
    ''' sheet of this layout.
    ''' </summary>
    Dim bBrojacEtik As Integer = bBrEtikHor * bBrEtikVert
    ''' <summary>
    ''' The same ordering rule applies: the fridge grid fields must stay above this line. This total
    ''' and the ones beside it are the only sheet totals worked out when the form is created. The
    ''' other bBrojacEtik counters start at 0.
    ''' </summary>
    Dim bBrojacEtikFriz As Integer = bBrEtikHorFriz * bBrEtikVertFriz
    ''' <summary>
    ''' Labels per sheet for the K layout, for example 2 across by 5 down gives 10. BrEtikHorK and
    ''' BrEtikVertK must stay declared above this line.
    ''' </summary>
    Dim bBrojacEtikK As Integer = bBrEtikHorK * bBrEtikVertK
    Dim aArtiklNiza(,) As String

    Dim bDaliPecDekl As Short
    Dim bBrojacEtikDe As Integer
    Dim bBrojacEtikLANRAVAN As Integer
    Dim bBrojacEtikLANRAVAN2 As Integer
    Dim bBrojacEtikKor As Integer
    Dim iOdEtikBr As Integer = 0
    Dim bMagBarKod() As String


    Dim bBrojacEtikBr128B As Integer
    Dim bBrojacEtikBrA As Integer
    Dim bBrojacEtikBrD As Integer
    Dim bBrojacEtikBrS As Integer
    Dim bBrojacEtikBrB As Integer
    Dim bBrojacEtikBrBA As Integer
    Dim bBrojacEtikBrF As Integer

    'Port pecatenje podaruvanje na promenliv za pecatenje odnosno za UCommDlgPrint.Port= ...
    Dim bPortKonstanta As String
    Dim iBrojacDo32 As Integer


    'Kavadarci

    'Damping
    Dim bBrEtikHorDamp As Integer
    Dim bBrEtikVertDamp As Integer
    Dim bEtikHorOffDamp As Integer
    Dim bEtikVertOffDamp As Integer
    Dim TMargDamp As Integer
    Dim LMargDamp As Integer
    Dim bRectImeSirDamp As Integer
    Dim bRectImeVisDamp As Integer
    Dim FontDamp As String
    Dim GFontDamp As Single
    Dim iDampX As Integer
    Dim iDampY As Integer

    'etiketa za frizider

    'etiketa G

    ''' <summary>
    ''' The first number in each row equals that row's position, from 0 to 102. Rows must keep this
    ''' order so the two stay equal.
    ''' There are 103 rows, indexed 0 to 102. The first item of each row equals its index, so a row
    ''' can be checked against the value it is looked up by. The start, stop and shift rows are
    ''' declared separately below.
    ''' The bound 102 gives 103 rows, and VB requires the initializer to supply exactly that many.
    ''' The first number in each row equals the row's index (0 to 102), so the same number can serve
    ''' as a position and as a value. Inserting or removing a row shifts every row after it.
    ''' A jagged table with 103 rows of seven integers each. The first integer in every row equals
    ''' the row index, so aSiteCode(n)(0) is n for every row. Keep that true if rows are added or
    ''' reordered.
    ''' Each row is a Code 128 symbol value followed by three (start module, width) pairs, one pair
    ''' per bar, with modules counted from 1. Row 0 matches Code_B(0) "11011001100": bars start at
    ''' modules 1, 4 and 8, each 2 wide. If a row here changes, the Code_B entry for the same value
    ''' must change with it.
    ''' The first element of each row equals its row index, 0 to 102, so rows must not be reordered
    ''' or removed.
    ''' Jagged array: each row is allocated on its own and may have its own length. Both the outer
    ''' array and every row are Nothing until created.
    ''' </summary>
    Dim aSiteCode()() As Integer = {
        New Integer() {0, 1, 2, 4, 2, 8, 2}, New Integer() {1, 1, 2, 5, 2, 8, 2}, New Integer() {2, 1, 2, 5, 2, 9, 2},
        New Integer() {3, 1, 1, 4, 1, 7, 2}, New Integer() {4, 1, 1, 4, 1, 8, 2}, New Integer() {5, 1, 1, 5, 1, 8, 2},
        New Integer() {6, 1, 1, 4, 2, 8, 1}, New Integer() {7, 1, 1, 4, 2, 9, 1}, New Integer() {8, 1, 1, 5, 2, 9, 1},
        New Integer() {9, 1, 2, 5, 1, 8, 1}, New Integer() {10, 1, 2, 5, 1, 9, 1}, New Integer() {11, 1, 2, 6, 1, 9, 1},
        New Integer() {12, 1, 1, 3, 2, 7, 3}, New Integer() {13, 1, 1, 4, 2, 7, 3}, New Integer() {14, 1, 1, 4, 2, 8, 3},
        New Integer() {15, 1, 1, 3, 3, 8, 2}, New Integer() {16, 1, 1, 4, 3, 8, 2}, New Integer() {17, 1, 1, 4, 3, 9, 2},
        New Integer() {18, 1, 2, 5, 3, 10, 1}, New Integer() {19, 1, 2, 5, 1, 7, 3}, New Integer() {20, 1, 2, 5, 1, 8, 3},
        New Integer() {21, 1, 2, 4, 3, 9, 1}, New Integer() {22, 1, 2, 5, 3, 9, 1}, New Integer() {23, 1, 3, 5, 2, 8, 3},
        New Integer() {24, 1, 3, 5, 1, 8, 2}, New Integer() {25, 1, 3, 6, 1, 8, 2}, New Integer() {26, 1, 3, 6, 1, 9, 2},
        New Integer() {27, 1, 3, 5, 2, 9, 1}, New Integer() {28, 1, 3, 6, 2, 9, 1}, New Integer() {29, 1, 3, 6, 2, 10, 1},
        New Integer() {30, 1, 2, 4, 2, 7, 2}, New Integer() {31, 1, 2, 4, 2, 9, 2}, New Integer() {32, 1, 2, 6, 2, 9, 2},
        New Integer() {33, 1, 1, 3, 1, 7, 2}, New Integer() {34, 1, 1, 5, 1, 7, 2}, New Integer() {35, 1, 1, 5, 1, 9, 2},
        New Integer() {36, 1, 1, 3, 2, 8, 1}, New Integer() {37, 1, 1, 5, 2, 8, 1}, New Integer() {38, 1, 1, 5, 2, 10, 1},
        New Integer() {39, 1, 2, 4, 1, 8, 1}, New Integer() {40, 1, 2, 6, 1, 8, 1}, New Integer() {41, 1, 2, 6, 1, 10, 1},
        New Integer() {42, 1, 1, 3, 2, 6, 3}, New Integer() {43, 1, 1, 3, 2, 8, 3}, New Integer() {44, 1, 1, 5, 2, 8, 3},
        New Integer() {45, 1, 1, 3, 3, 7, 2}, New Integer() {46, 1, 1, 3, 3, 9, 2}, New Integer() {47, 1, 1, 5, 3, 9, 2},
        New Integer() {48, 1, 3, 5, 3, 9, 2}, New Integer() {49, 1, 2, 4, 1, 8, 3}, New Integer() {50, 1, 2, 6, 1, 8, 3},
        New Integer() {51, 1, 2, 4, 3, 8, 1}, New Integer() {52, 1, 2, 4, 3, 10, 1}, New Integer() {53, 1, 2, 4, 3, 8, 3},
        New Integer() {54, 1, 3, 5, 1, 7, 2}, New Integer() {55, 1, 3, 5, 1, 9, 2}, New Integer() {56, 1, 3, 7, 1, 9, 2},
        New Integer() {57, 1, 3, 5, 2, 8, 1}, New Integer() {58, 1, 3, 5, 2, 10, 1}, New Integer() {59, 1, 3, 7, 2, 10, 1},
        New Integer() {60, 1, 3, 5, 4, 10, 1}, New Integer() {61, 1, 2, 5, 1, 10, 1}, New Integer() {62, 1, 4, 8, 1, 10, 1},
        New Integer() {63, 1, 1, 3, 1, 6, 2}, New Integer() {64, 1, 1, 3, 1, 8, 2}, New Integer() {65, 1, 1, 4, 1, 6, 2},
        New Integer() {66, 1, 1, 4, 1, 9, 2}, New Integer() {67, 1, 1, 6, 1, 8, 2}, New Integer() {68, 1, 1, 6, 1, 9, 2},
        New Integer() {69, 1, 1, 3, 2, 7, 1}, New Integer() {70, 1, 1, 3, 2, 9, 1}, New Integer() {71, 1, 1, 4, 2, 7, 1},
        New Integer() {72, 1, 1, 4, 2, 10, 1}, New Integer() {73, 1, 1, 6, 2, 9, 1}, New Integer() {74, 1, 1, 6, 2, 10, 1},
        New Integer() {75, 1, 2, 7, 1, 10, 1}, New Integer() {76, 1, 2, 5, 1, 7, 1}, New Integer() {77, 1, 4, 6, 3, 10, 1},
        New Integer() {78, 1, 2, 7, 1, 9, 1}, New Integer() {79, 1, 1, 5, 4, 10, 1}, New Integer() {80, 1, 1, 3, 1, 6, 4},
        New Integer() {81, 1, 1, 4, 1, 6, 4}, New Integer() {82, 1, 1, 4, 1, 7, 4}, New Integer() {83, 1, 1, 3, 4, 9, 1},
        New Integer() {84, 1, 1, 4, 4, 9, 1}, New Integer() {85, 1, 1, 4, 4, 10, 1}, New Integer() {86, 1, 4, 6, 1, 9, 1},
        New Integer() {87, 1, 4, 7, 1, 9, 1}, New Integer() {88, 1, 4, 7, 1, 10, 1}, New Integer() {89, 1, 2, 4, 2, 7, 4},
        New Integer() {90, 1, 2, 4, 4, 9, 2}, New Integer() {91, 1, 4, 6, 2, 9, 2}, New Integer() {92, 1, 1, 3, 1, 5, 4},
        New Integer() {93, 1, 1, 3, 1, 7, 4}, New Integer() {94, 1, 1, 5, 1, 7, 4}, New Integer() {95, 1, 1, 3, 4, 8, 1},
        New Integer() {96, 1, 1, 3, 4, 10, 1}, New Integer() {97, 1, 4, 6, 1, 8, 1}, New Integer() {98, 1, 4, 6, 1, 10, 1},
        New Integer() {99, 1, 1, 3, 3, 7, 4}, New Integer() {100, 1, 1, 3, 4, 8, 3}, New Integer() {101, 1, 3, 5, 1, 7, 4},
        New Integer() {102, 1, 4, 6, 1, 8, 3}}

    Dim bBrojacEtikBr2 As Integer
    Dim ImePret As String
    Dim Adresa As String
    Dim Mesto As String

    ''' <summary>
    ''' Loads the article name for each barcode into KojTekstEtiketa and, unless KolkuEtik is
    ''' negative, prints straight away. Every configured field above has already been read by the
    ''' time this body runs, because field initializers run before the constructor code.
    ''' </summary>
    Public Sub New(ByVal VoForma As EkranOpst, ByVal MagBarKod() As String, ByVal KolkuEtik As Integer)
        MyBase.New()

        Dim BR_MK As Integer
        Dim oSt As Greski
        Dim MKSt As BazaArtikl

        Dim BRR As Integer
        Dim BrojEtik As Integer

        ' UBound returns the highest index. A one-element array gives 0, and an empty array gives
        ' -1, so the loop does not run. A Nothing array makes UBound throw.
        BR_MK = UBound(MagBarKod, 1)

        bVoForm = VoForma

        bKojaEtiketa = "lanravan" 'tekstualen naziv za vidot na etiketata lanravan/obr/sum/int

        For BRR = 0 To BR_MK
            ' A new BazaArtikl is made for each barcode, so every lookup starts from a fresh
            ' object.
            MKSt = New BazaArtikl
            If MKSt.Podigni(MagBarKod(BRR), PodigniOpcii.Postoecki, oSt) Then
                ' ReDim Preserve up to BRR keeps each array index equal to the barcode's position
                ' in MagBarKod. A barcode that is not found still gets a slot, with default
                ' fields, if a later barcode is found. Misses at the end leave no slot at all. If
                ' no barcode is found, the array stays Nothing.
                ReDim Preserve KojTekstEtiketa(BRR)
                BrojEtik = BRR
                ' The fields are written straight into the array slot, which needs TekstEtiketa to
                ' be a structure. If it were a class, this element would still be Nothing.
                KojTekstEtiketa(BrojEtik).bImeart = MKSt.ImeArt.Trim
                ' Both the bar code and the article code take the barcode string that was passed
                ' in. The article name is the only thing used from MKSt.
                KojTekstEtiketa(BrojEtik).bSif_bar = MagBarKod(BRR)
                KojTekstEtiketa(BrojEtik).bSif_art = MagBarKod(BRR)
                ' The second name, the expiry date and the declaration text are set to empty
                ' strings. Every found entry therefore has "" in these fields rather than Nothing.
                KojTekstEtiketa(BrojEtik).bImeArt2 = ""
                KojTekstEtiketa(BrojEtik).bDatRok = ""
                KojTekstEtiketa(BrojEtik).bDeklArt = ""
            End If
        Next

        ' A negative KolkuEtik only loads the label texts and prints nothing. Zero and above go to
        ' PecatiOpst. bVoForm, bKojaEtiketa and KojTekstEtiketa are all set before this call.
        If KolkuEtik >= 0 Then PecatiOpst(KolkuEtik)
    End Sub

End Class
