Partial Public Class PecEtik
    Inherits System.Windows.Forms.Form

    Dim pd As New Printing.PrintDocument

    Dim ProcitajKonfig As New Zemi

    '------- Celosen pecat na FIRMA + ADRESA + MESTO --- 02 05 2008 --------
    '----------------------------------------------------------------------------

    '----- Pecatenje na bar kod i tekst na etiketite pomesten 02 05 2008 --------
    '----------------------------------------------------------------------------

    '----------------------------------------------------------------------------
    '----------------------------------------------------------------------------

    '----- Pecatenje na cena dinari i pari 04 09 2008 ---------------------------
    '----------------------------------------------------------------------------

    '----------------------------------------------------------------------------
    '----------------------------------------------------------------------------

    '----- Pecatenje na Deklaracija 30 03 2008 ----------------------------------
    '----------------------------------------------------------------------------

    '----- visinski pecatenje na deklaracija EAN13 ----------
    '----------------------------------------------------------------------------

    '----- pecati moze i alternativen naziv na artikal ------

    '----- pecatenje na vtora cena --------------------------------------------
    '----------------------------------------------------------------------------

    '----- prosirenost na etikete-denovi ----------------------------------
    '----------------------------------------------------------------------------

    '-------- Second print --------

    '----------------------------------------------------------------------------
    '----- Pecati slobodno mesto za slobodna polinja ----------------------------
    '----------------------------------------------------------------------------

    '----------------------------------------------------------------------------
    '----- Standard za podesuvanje na etiketite ---------------------------------
    '----------------------------------------------------------------------------

    '----- Etiketi za kozmetika 27 04 2008 --------------------------------------
    '----------------------------------------------------------------------------

    '----- Deklaracii suva roba 30 03 2008 --------------------------------------
    '----------------------------------------------------------------------------

    '----- Pecatenje na naslovuvanje 03 07 2008 ---------------------------------
    '----------------------------------------------------------------------------

    '----------------------------------------------------------------------------

    '----- Pecatenje na slobodni teksti 12 04 2008 ------------------------------
    '----------------------------------------------------------------------------

    '----- Pecatenje vo kolveta po 04 02 2008 -----------------------------------
    '----------------------------------------------------------------------------

    '----- Font i golemina za site tipovi na etiketi ----------------------------
    '----------------------------------------------------------------------------

    '----------------------------------------------------------------------------

    '----- Pecatenje za brkod 128B 7 4 2008 -------------------------------------
    '----------------------------------------------------------------------------

    '----- Pecatenje vo kolveta po barkodovi 7 4 2008 ---------------------------
    '----------------------------------------------------------------------------

    '----------------------------------------------------------------------------

    '----- Pecatenje vo kolveta po 12 04 2008 -----------------------------------
    '----------------------------------------------------------------------------

    '----- Pecatenje vo kolveta po 12 04 2008 -----------------------------------
    '----------------------------------------------------------------------------

    '----------------------------------------------------------------------------

    '----- Pecatenje vo kolveta LANRAVAN 24 11 2008 ----------------------------------
    '----------------------------------------------------------------------------

    '----- standard za etiketi Kozmetika 28 04 2008 -----------------------------
    '----------------------------------------------------------------------------

    Dim bGoleminaFont As Integer = 9
    Dim bOffYPredCovecki As Integer = 2

    ''' <summary>
    ''' The bound 102 gives 103 rows, and VB requires the initializer to supply exactly that many.
    ''' The first number in each row equals the row's index (0 to 102), so the same number can serve
    ''' as a position and as a value. Inserting or removing a row shifts every row after it.
    ''' </summary>
    Dim aSiteCode As Integer()() = New Integer(102)() { _
      New Integer() {0, 1, 2, 4, 2, 8, 2}, New Integer() {1, 1, 2, 5, 2, 8, 2}, _
      New Integer() {2, 1, 2, 5, 2, 9, 2}, New Integer() {3, 1, 1, 4, 1, 7, 2}, _
      New Integer() {4, 1, 1, 4, 1, 8, 2}, New Integer() {5, 1, 1, 5, 1, 8, 2}, _
      New Integer() {6, 1, 1, 4, 2, 8, 1}, New Integer() {7, 1, 1, 4, 2, 9, 1}, _
      New Integer() {8, 1, 1, 5, 2, 9, 1}, New Integer() {9, 1, 2, 5, 1, 8, 1}, _
      New Integer() {10, 1, 2, 5, 1, 9, 1}, New Integer() {11, 1, 2, 6, 1, 9, 1}, _
      New Integer() {12, 1, 1, 3, 2, 7, 3}, New Integer() {13, 1, 1, 4, 2, 7, 3}, _
      New Integer() {14, 1, 1, 4, 2, 8, 3}, New Integer() {15, 1, 1, 3, 3, 8, 2}, _
      New Integer() {16, 1, 1, 4, 3, 8, 2}, New Integer() {17, 1, 1, 4, 3, 9, 2}, _
      New Integer() {18, 1, 2, 5, 3, 10, 1}, New Integer() {19, 1, 2, 5, 1, 7, 3}, _
      New Integer() {20, 1, 2, 5, 1, 8, 3}, New Integer() {21, 1, 2, 4, 3, 9, 1}, _
      New Integer() {22, 1, 2, 5, 3, 9, 1}, New Integer() {23, 1, 3, 5, 2, 8, 3}, _
      New Integer() {24, 1, 3, 5, 1, 8, 2}, New Integer() {25, 1, 3, 6, 1, 8, 2}, _
      New Integer() {26, 1, 3, 6, 1, 9, 2}, New Integer() {27, 1, 3, 5, 2, 9, 1}, _
      New Integer() {28, 1, 3, 6, 2, 9, 1}, New Integer() {29, 1, 3, 6, 2, 10, 1}, _
      New Integer() {30, 1, 2, 4, 2, 7, 2}, New Integer() {31, 1, 2, 4, 2, 9, 2}, _
      New Integer() {32, 1, 2, 6, 2, 9, 2}, New Integer() {33, 1, 1, 3, 1, 7, 2}, _
      New Integer() {34, 1, 1, 5, 1, 7, 2}, New Integer() {35, 1, 1, 5, 1, 9, 2}, _
      New Integer() {36, 1, 1, 3, 2, 8, 1}, New Integer() {37, 1, 1, 5, 2, 8, 1}, _
      New Integer() {38, 1, 1, 5, 2, 10, 1}, New Integer() {39, 1, 2, 4, 1, 8, 1}, _
      New Integer() {40, 1, 2, 6, 1, 8, 1}, New Integer() {41, 1, 2, 6, 1, 10, 1}, _
      New Integer() {42, 1, 1, 3, 2, 6, 3}, New Integer() {43, 1, 1, 3, 2, 8, 3}, _
      New Integer() {44, 1, 1, 5, 2, 8, 3}, New Integer() {45, 1, 1, 3, 3, 7, 2}, _
      New Integer() {46, 1, 1, 3, 3, 9, 2}, New Integer() {47, 1, 1, 5, 3, 9, 2}, _
      New Integer() {48, 1, 3, 5, 3, 9, 2}, New Integer() {49, 1, 2, 4, 1, 8, 3}, _
      New Integer() {50, 1, 2, 6, 1, 8, 3}, New Integer() {51, 1, 2, 4, 3, 8, 1}, _
      New Integer() {52, 1, 2, 4, 3, 10, 1}, New Integer() {53, 1, 2, 4, 3, 8, 3}, _
      New Integer() {54, 1, 3, 5, 1, 7, 2}, New Integer() {55, 1, 3, 5, 1, 9, 2}, _
      New Integer() {56, 1, 3, 7, 1, 9, 2}, New Integer() {57, 1, 3, 5, 2, 8, 1}, _
      New Integer() {58, 1, 3, 5, 2, 10, 1}, New Integer() {59, 1, 3, 7, 2, 10, 1}, _
      New Integer() {60, 1, 3, 5, 4, 10, 1}, New Integer() {61, 1, 2, 5, 1, 10, 1}, _
      New Integer() {62, 1, 4, 8, 1, 10, 1}, New Integer() {63, 1, 1, 3, 1, 6, 2}, _
      New Integer() {64, 1, 1, 3, 1, 8, 2}, New Integer() {65, 1, 1, 4, 1, 6, 2}, _
      New Integer() {66, 1, 1, 4, 1, 9, 2}, New Integer() {67, 1, 1, 6, 1, 8, 2}, _
      New Integer() {68, 1, 1, 6, 1, 9, 2}, New Integer() {69, 1, 1, 3, 2, 7, 1}, _
      New Integer() {70, 1, 1, 3, 2, 9, 1}, New Integer() {71, 1, 1, 4, 2, 7, 1}, _
      New Integer() {72, 1, 1, 4, 2, 10, 1}, New Integer() {73, 1, 1, 6, 2, 9, 1}, _
      New Integer() {74, 1, 1, 6, 2, 10, 1}, New Integer() {75, 1, 2, 7, 1, 10, 1}, _
      New Integer() {76, 1, 2, 5, 1, 7, 1}, New Integer() {77, 1, 4, 6, 3, 10, 1}, _
      New Integer() {78, 1, 2, 7, 1, 9, 1}, New Integer() {79, 1, 1, 5, 4, 10, 1}, _
      New Integer() {80, 1, 1, 3, 1, 6, 4}, New Integer() {81, 1, 1, 4, 1, 6, 4}, _
      New Integer() {82, 1, 1, 4, 1, 7, 4}, New Integer() {83, 1, 1, 3, 4, 9, 1}, _
      New Integer() {84, 1, 1, 4, 4, 9, 1}, New Integer() {85, 1, 1, 4, 4, 10, 1}, _
      New Integer() {86, 1, 4, 6, 1, 9, 1}, New Integer() {87, 1, 4, 7, 1, 9, 1}, _
      New Integer() {88, 1, 4, 7, 1, 10, 1}, New Integer() {89, 1, 2, 4, 2, 7, 4}, _
      New Integer() {90, 1, 2, 4, 4, 9, 2}, New Integer() {91, 1, 4, 6, 2, 9, 2}, _
      New Integer() {92, 1, 1, 3, 1, 5, 4}, New Integer() {93, 1, 1, 3, 1, 7, 4}, _
      New Integer() {94, 1, 1, 5, 1, 7, 4}, New Integer() {95, 1, 1, 3, 4, 8, 1}, _
      New Integer() {96, 1, 1, 3, 4, 10, 1}, New Integer() {97, 1, 4, 6, 1, 8, 1}, _
      New Integer() {98, 1, 4, 6, 1, 10, 1}, New Integer() {99, 1, 1, 3, 3, 7, 4}, _
      New Integer() {100, 1, 1, 3, 4, 8, 3}, New Integer() {101, 1, 3, 5, 1, 7, 4}, _
      New Integer() {102, 1, 4, 6, 1, 8, 3}}
    ''' <summary>
    ''' Each entry has seven modules and is indexed by the digit itself, 0 to 9. The three tables
    ''' depend on each other: Right_Hand(d) is LeftHand_Odd(d) with every module flipped.
    ''' </summary>
    Dim LeftHand_Odd As String() = {"0001101", "0011001", "0010011", "0111101", "0100011", "0110001", "0101111", "0111011", "0110111", "0001011"}
    ''' <summary>
    ''' LeftHand_Even(d) is Right_Hand(d) read backwards. Example for digit 1: odd "0011001",
    ''' flipped "1100110", reversed "0110011".
    ''' </summary>
    Dim LeftHand_Even As String() = {"0100111", "0110011", "0011011", "0100001", "0011101", "0111001", "0000101", "0010001", "0001001", "0010111"}
    ''' <summary>
    ''' This is the set used for the six right-hand digits. Per the relation above, it must stay the
    ''' bitwise complement of LeftHand_Odd.
    ''' </summary>
    Dim Right_Hand As String() = {"1110010", "1100110", "1101100", "1000010", "1011100", "1001110", "1010000", "1000100", "1001000", "1110100"}
    ''' <summary>
    ''' This table is indexed by the leading digit of an EAN-13 number, which is not drawn as bars
    ''' of its own. Its six letters choose, for each of the next six digits, LeftHand_Odd (O) or
    ''' LeftHand_Even (E). Example: a leading 0 gives "OOOOOO", so all six are odd.
    ''' </summary>
    Dim Parity As String() = {"OOOOOO", "OOEOEE", "OOEEOE", "OOEEEO", "OEOOEE", "OEEOOE", "OEEEOO", "OEOEOE", "OEOEEO", "OEEOEO"}
    ''' <summary>
    ''' Chr(34) is spliced in because a bare double quote would end the VB string literal. The
    ''' string has 95 characters, running from space to "~" in ASCII order, so a character's
    ''' position is its code minus 32. Example: "A" (65) sits at position 33, which is also its Code
    ''' 128 set B value.
    ''' </summary>
    Dim sKarakteri As String = " !" + Chr(34) + "#$%&'()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~"
    ''' <summary>
    ''' 106 patterns of 11 modules each, indexed by Code 128 value 0 to 105. The last three (103 to
    ''' 105) are the start codes, so a set B value taken from sKarakteri indexes this array
    ''' directly.
    ''' </summary>
    Dim Code_B As String() = {"11011001100", "11001101100", "11001100110", "10010011000", _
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

    ''' <summary>
    ''' These four fonts have fixed faces and sizes and do not come from configuration, unlike every
    ''' other font on the label. Changing their look means editing these lines.
    ''' </summary>
    Dim fKirGol As Font = New Font(TekProm.fontTek, 16.0F, FontStyle.Regular)
    Dim fLatMal As Font = New Font(TekProm.fontTekNum, 8.0F, FontStyle.Regular)
    Dim fLatGol As Font = New Font("Arial Narrow", 42.0F, FontStyle.Bold)
    Dim fLatMid As Font = New Font("Arial Narrow", 21.0F, FontStyle.Bold)

    ''' <summary>
    ''' Builds the label list from ArtEtiketi and then starts printing from inside the constructor.
    ''' Creating this form is therefore what prints. LMarg arrives as text and is converted to an
    ''' integer here. SlTxt is kept as bSpecOpis.
    ''' </summary>
    Public Sub New(ByVal VoForma As EkranOpst, ByVal sKojaEtiketa As String, ByVal LMarg As String, ByVal ArtEtiketi() As PodgPecLabeli.TxtEtik, ByVal PecIme As DaNe, ByVal PecBarKod As DaNe, ByVal SlTxt As String)
        Dim iPoz, iArt As Integer

        bVoForm = VoForma
        bKojaEtiketa = sKojaEtiketa
        bPecIme = PecIme
        bPecBarKod = PecBarKod
        bSpecOpis = SlTxt
        ' The declaration flag is always switched off here, whatever the field default says.
        ' Declaration printing is left to the per-layout settings read above.
        bPecDekl = DaNe.Ne
        bLMarg = Konv.ObjVoInt(LMarg)

        ' iPoz starts below zero so that it still reads -1 if no article is copied. The check
        ' after the loop relies on that.
        iPoz = -1
        ' With an empty ArtEtiketi (upper bound -1) the loop body never runs. iPoz then stays -1
        ' and nothing is printed.
        For iArt = 0 To UBound(ArtEtiketi)
            iPoz = iPoz + 1
            ' The array grows by one for each article. If the loop stops early, KojTekstEtiketa
            ' holds exactly the articles copied so far, with no empty slots after them.
            ReDim Preserve KojTekstEtiketa(iPoz)
            With KojTekstEtiketa(iPoz)
                ' Reading ArtEtiketi(iPoz) is the same as reading ArtEtiketi(iArt), because iPoz
                ' is incremented once per pass starting from -1. If either counter changes, both
                ' must keep stepping together.
                .bSif_art = ArtEtiketi(iPoz).bSif_art
                ' The barcode source depends on the firm. For "TAC" the article code is always
                ' used and the supplied barcode is ignored. KojaFirma was trimmed when read, so
                ' trailing spaces in the stored value do not stop these comparisons from matching.
                If KojaFirma = "TAC" Then
                    .bSif_bar = .bSif_art
                ElseIf KojaFirma = "BIL" Then
                    .bSif_bar = ArtEtiketi(iPoz).bSif_bar
                    ' For "BIL" only, an empty barcode falls back to the article code, so no label
                    ' of that firm is left without something to encode.
                    If .bSif_bar = "" Then
                        .bSif_bar = .bSif_art
                    End If
                Else
                    ' Every other firm takes the barcode as supplied, including an empty one.
                    .bSif_bar = ArtEtiketi(iPoz).bSif_bar
                End If
                ' Names are upper-cased and trimmed before layout. Every later width calculation
                ' therefore sees the upper-case, trimmed text.
                .bImeart = UCase(ArtEtiketi(iPoz).bImeart).Trim
                .bImeArt2 = UCase(ArtEtiketi(iPoz).bImeart2).Trim
                .bImaKomerc = ArtEtiketi(iPoz).bImaKomerc
                .bDDVProc = ArtEtiketi(iPoz).bDDVProc
                .bCena = ArtEtiketi(iPoz).bCena
                .bCenaBezDDV = ArtEtiketi(iPoz).bCenaBezDDV
                .bCenaSoDDV = ArtEtiketi(iPoz).bCenaSoDDV
                .bCenaPak = ArtEtiketi(iPoz).bCenaPak
                .bMalCena = ArtEtiketi(iPoz).bMalCena
                .bDogCena = ArtEtiketi(iPoz).bDogCena
            End With
            ' The cancel request is checked after the current article has been copied. That
            ' article stays in the list, and anything already copied is still printed below.
            If bVoForm.SakaPrekin() Then
                Exit For
            End If
        Next

        ' Printing runs whenever at least one article was copied. This includes the case where the
        ' user cancelled after the first one.
        If iPoz >= 0 Then
            PecatiOpst(1)
        End If
    End Sub
End Class
