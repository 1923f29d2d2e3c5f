Imports System.Data.SqlClient

Partial Public Class PecEtik2
    Inherits System.Windows.Forms.Form

    Public Sub New(ByVal VoForma As EkranOpst, _
                   ByVal SifOrgEd As String, ByVal DatOd As String, ByVal DatDo As String, _
                   ByVal ArtikalOd As String, ByVal ArtikalDo As String, ByVal Komintent As String, _
                   ByVal Podreduv As Podreduvanje, _
                   ByVal Grupa As String, ByVal Podgrupa As String, ByVal Lokacija As String, _
                   ByVal KojaPromena As String, ByVal ZgNam As ZgolemNamal, ByVal Danok As DaNe, _
                   ByVal LMarg As Integer, ByVal brEtik As Integer, _
                   ByVal KolicRazlOdO As DaNe, ByVal sKojaEtiketa As String, ByVal PecCeni As DaNe, _
                   ByVal PecIme As DaNe, ByVal PecBarKod As DaNe, _
                   ByVal OrigDok As String, ByVal OrigBrOd As String, ByVal OrigBrDo As String, _
                   ByVal SifArtKakoBarKod As DaNe)

        Dim bPostoj As Boolean
        Dim i, brojac As Integer
        Dim KolicDec As Double
        Dim bPodreduv As String
        Dim cmdRazlSpec As SqlCommand
        Dim sRazlSpec, sProcitajPodr As String
        Dim rdrRazlSpec As SqlDataReader
        Dim bZgolNam As String

        sRazlSpec = "sp_IzvRazlCeni"

        bPodreduv = "S"
        bZgolNam = "Z"
        sProcitajPodr = "D"

        bVoForm = VoForma
        bImeFajl = sKojaEtiketa

        ' Without an organisational unit, or without a difference code, the constructor returns
        ' before any query. The form is then created but prints nothing.
        If SifOrgEd = "" Then Msg.Por("VnOrgEd") : Exit Sub
        If KojaPromena.Trim = "" Then
            MessageBox.Show("Odberete sifra na razlika!") : Exit Sub
        End If
        ' A blank upper bound copies the lower one, so a single article code selects just that
        ' article. If both are blank, both are sent as DBNull.
        If ArtikalDo.Trim = "" Then
            ArtikalDo = ArtikalOd
        End If

        bPodreduv = "S"

        ' The direction choice is mapped to "N", "Z" or "" (both directions).
        If ZgNam = ZgolemNamal.Namaluvanje Then
            bZgolNam = "N"
        ElseIf ZgNam = ZgolemNamal.Zgolemuvanje Then
            bZgolNam = "Z"
        ElseIf ZgNam = ZgolemNamal.ZgolNamal Then
            bZgolNam = ""
        End If

        ' The tax choice is mapped to "D" or "N" and sent as @SoDanok. Any other DaNe value keeps
        ' the initial "D".
        If Danok = DaNe.Da Then
            sProcitajPodr = "D"
        ElseIf Danok = DaNe.Ne Then
            sProcitajPodr = "N"
        End If

        cmdRazlSpec = New SqlCommand
        With cmdRazlSpec
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = sRazlSpec
            .Parameters.Clear()
            ' Every parameter is always added. An empty filter is sent as DBNull instead of an
            ' empty string.
            .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.TxtVoInt16(SifOrgEd)))
            .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))

            If DatOd <> "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(If(DatDo <> "", DatDo, DatOd))))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            End If

            If ArtikalOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtikalOd))
            End If

            If ArtikalDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtikalDo))
            End If

            If Komintent = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup", Komintent))
            End If

            .Parameters.Add(New SqlParameter("@Podred", bPodreduv))

            If Grupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
            End If

            If Podgrupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgrupa))
            End If

            If Lokacija = "" Then
                .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Lokacija", Lokacija))
            End If

            .Parameters.Add(New SqlParameter("@Sifra_Razl", KojaPromena))
            If bZgolNam = "" Then
                .Parameters.Add(New SqlParameter("@ZgolNam", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@ZgolNam", bZgolNam))
            End If
            .Parameters.Add(New SqlParameter("@SoDanok", sProcitajPodr))
            .Parameters.Add(New SqlParameter("@SoStavki", "D"))
            If OrigDok = "" Then
                .Parameters.Add(New SqlParameter("@Orig_Dok", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Orig_Dok", Konv.ObjVoInt(OrigDok)))
            End If
            If OrigBrOd = "" Then
                .Parameters.Add(New SqlParameter("@Orig_Broj_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Orig_Broj_Od", Konv.ObjVoInt(OrigBrOd)))
            End If
            If OrigBrDo = "" Then
                .Parameters.Add(New SqlParameter("@Orig_Broj_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Orig_Broj_Do", Konv.ObjVoInt(OrigBrDo)))
            End If
        End With

        ' The command runs on the shared connection cn, which must already be open. The reader
        ' holds that connection until it is closed after the loop.
        rdrRazlSpec = cmdRazlSpec.ExecuteReader()

        ' i starts at -1 so that the first label lands at index 0.
        i = -1
        bPostoj = True

        Dim j As Integer
        j = 0

        brojac = 0
        While rdrRazlSpec.Read
            bPostoj = True

            ' The absolute value lets a negative quantity still give a label count. For example,
            ' Kolic -3 gives 3 labels.
            KolicDec = Math.Abs(Konv.ObjVoDec(rdrRazlSpec("Kolic")))
            brojac = Konv.ObjVoInt(KolicDec)

            ' A zero-quantity row is dropped only when KolicRazlOdO is Da. Otherwise brojac stays
            ' 0 and the loop below runs zero times, unless brEtik forces one label.
            If KolicDec = 0 And KolicRazlOdO = DaNe.Da Then
                bPostoj = False
            End If

            If bPostoj = True Then

                ' A positive brEtik means one label per article whatever the quantity. The fixed
                ' count itself is passed on to PecatiOpst.
                If brEtik > 0 Then brojac = 1

                For j = 0 To brojac - 1

                    i = i + 1

                    ' The label array grows by one entry per label. The first label allocates it,
                    ' and later labels keep earlier entries with Preserve.
                    If KojTekstEtiketa Is Nothing Then
                        ReDim KojTekstEtiketa(i)
                    Else
                        ReDim Preserve KojTekstEtiketa(i)
                    End If

                    With KojTekstEtiketa(i)
                        .bSif_art = Konv.ObjVoStr(rdrRazlSpec("Sifra_Art")).Trim
                        ' With SifArtKakoBarKod set to Da, the barcode carries the article code
                        ' instead of the Nomen column.
                        If SifArtKakoBarKod = DaNe.Da Then
                            .bSif_bar = .bSif_art
                        Else
                            .bSif_bar = Konv.ObjVoStr(rdrRazlSpec("Nomen")).Trim
                        End If
                        ' Names are upper-cased and trimmed before they are stored.
                        .bImeart = UCase(Konv.ObjVoStr(rdrRazlSpec("ImeArt"))).Trim()
                        .bImeArt2 = UCase(Konv.ObjVoStr(rdrRazlSpec("ImeArt2"))).Trim()
                        ' When prices are not printed, the price is stored as 0 rather than left
                        ' unset.
                        If PecCeni = DaNe.Da Then
                            .bCena = Konv.ObjVoDouble(rdrRazlSpec("KrajnaCena"))
                        Else
                            .bCena = 0
                        End If
                    End With

                    KolicDec = Konv.ObjVoDouble(rdrRazlSpec("Kolic"))

                Next j
                ' Cancel is checked only after all labels of a row are added. Labels gathered so
                ' far are still printed below.
                If bVoForm.SakaPrekin = True Then Exit While
            End If
        End While
        rdrRazlSpec.Close()

        ' i is the index of the last label entry and stays -1 when no row produced a label. In
        ' that case nothing is sent to the printer.
        If i >= 0 Then PecatiOpst(brEtik)

    End Sub

#Region "   Global variables decl  "

    Dim PaperOrient As String = "P"
    Dim ProcitajKonfig As New Zemi
    Dim bKojaEtiketa As String = ""

    ''' <summary>
    ''' The first number in each row equals the row's own index (0 to 102), so a row can be found by
    ''' position.
    ''' Each row's first element equals its index, 0 to 102. The start and stop rows are held in the
    ''' separate arrays below, so a data value can never select them.
    ''' 103 rows, indexed 0 to 102, and the first value of each row equals its own index, so keep a
    ''' row's position and its first value in step when editing. aStartA, aStartB and aStartC carry
    ''' on the same numbering with 103, 104 and 105.
    ''' Each row holds seven integers, and its first item equals its own position, 0 to 102. The
    ''' aStart rows below continue that numbering with 103, 104 and 105.
    ''' Rows are in value order, 0 to 102, and each row's first number equals its position, so
    ''' indexing by value and reading element 0 agree. Values 103 to 105 are kept outside the table in
    ''' aStartA, aStartB and aStartC, so don't append rows for them.
    ''' The first value of every row equals the row's position, 0 to 102. Keep it so if rows are
    ''' added or moved.
    ''' Rows 0 to 102 in order, and the first number of each row equals the row index, so a symbol
    ''' value can index the row directly. The start symbols 103 to 105 are kept in separate arrays
    ''' below.
    ''' Code 128 symbol table for values 0 to 102, where each row's first entry is the symbol value
    ''' and equals its row index. Other code can index rows by value, so rows must stay in order
    ''' with none missing.
    ''' The first value in each row equals the row index, 0 to 102, matching the Code_B indices.
    ''' </summary>
    Dim aSiteCode As Integer()() = { _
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
    ''' The start rows carry 103, 104 and 105. These are the same positions as the last three
    ''' entries of Code_B.
    ''' Start symbols for code sets A, B and C use the Code 128 values 103, 104 and 105. They are
    ''' kept out of aSiteCode, so that table stops at value 102.
    ''' Start values 103, 104 and 105 use the same seven-value layout as aSiteCode and match the
    ''' last three Code_B entries.
    ''' </summary>
    Dim aStartA As Integer() = {103, 1, 2, 4, 1, 9, 1}
    Dim aStartB As Integer() = {104, 1, 2, 4, 1, 7, 1}
    Dim aStartC As Integer() = {105, 1, 2, 4, 1, 7, 3}
    Dim aStop As Integer() = {0, 1, 2, 6, 3, 10, 1}
    Dim aTerm As Integer() = {0, 1, 2, 0, 0, 0, 0}
    ''' <summary>
    ''' aShiftB repeats row 100 of aSiteCode and aShiftC repeats row 99.
    ''' Same numbers as row 100 of aSiteCode.
    ''' Code-set switch symbols. Value 100 selects set B and value 99 selects set C, so these rows
    ''' must stay identical to rows 100 and 99 of aSiteCode.
    ''' Values 100 and 99 are the Code 128 switches to sets B and C. These two rows are identical to
    ''' rows 100 and 99 of aSiteCode.
    ''' </summary>
    Dim aShiftB As Integer() = {100, 1, 1, 3, 4, 8, 3}
    ''' <summary>
    ''' Same numbers as row 99 of aSiteCode.
    ''' </summary>
    Dim aShiftC As Integer() = {99, 1, 1, 3, 3, 7, 4}

    ''' <summary>
    ''' Printable ASCII from space to tilde in order. A character's position here equals its Code
    ''' 128 set B value, so space is 0 and "A" is 33.
    ''' Holds every character from code 32 (space) to 126 (~) in order, so a character's position
    ''' here is its code minus 32. Any character outside that range is not found.
    ''' Printable ASCII from space to "~". A character's position here equals its Code 128 set B
    ''' value, so the space is 0 and "A" is 33. Order and length must not change.
    ''' A character's position here is its ASCII code minus 32, which is its Code 128 set B value.
    ''' For example "A" (65) is at 33, and Code_B(33) is "10100011000".
    ''' </summary>
    Dim sKarakteri As String = " !""#$%&'()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~"

    ''' <summary>
    ''' Code 128 bar patterns of 11 modules, indexed by symbol value 0 to 105. The last three
    ''' entries are the start codes for sets A, B and C.
    ''' There are 106 patterns of 11 modules, one per symbol value 0 to 105, in the same order as
    ''' aSiteCode and the start arrays.
    ''' 106 patterns, each exactly 11 characters of 0 and 1; the printing code relies on that fixed
    ''' width.
    ''' There are 106 entries, indexed 0 to 105, and each is 11 characters long.
    ''' Code 128 bar patterns for values 0 to 105, in value order, eleven modules each, where 1 is a
    ''' bar module and 0 a space. Entries 103, 104 and 105 are the start symbols for sets A, B and
    ''' C, and the stop symbol is not in this table. The patterns are the same in every code set, so
    ''' the index is the symbol value whatever set is active.
    ''' Code 128 bar patterns of 11 modules each, indexed by symbol value 0 to 105, including the
    ''' three start symbols.
    ''' 106 patterns of 11 modules each, indexed by Code 128 value. Entries 103 to 105 are the start
    ''' patterns for sets A, B and C.
    ''' </summary>
    Dim Code_B As String() = { _
        "11011001100", "11001101100", "11001100110", "10010011000", "10010001100", _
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
        "10111101110", "11101011110", "11110101110", "11010000100", "11010010000", _
        "11010011100"}

    ''' <summary>
    ''' Layout defaults. Flags use "D" for yes and "N" for no, as in the DaNe mapping in the
    ''' constructor.
    ''' </summary>
    Dim sPrinter As String = ""
    Dim sOrientation As String = "P"
    Dim sPaperSize As String = ""
    Dim TopMarg As Single = 0
    Dim LeftMarg As Single = 0
    ''' <summary>
    ''' Defaults to one label across and one down.
    ''' </summary>
    Dim BrEtikHor As Integer = 1
    Dim BrEtikVert As Integer = 1
    Dim EtikHorOff As Single = 0
    Dim EtikVertOff As Single = 0

    ''' <summary>
    ''' The Pec and Ramka fields hold "D" or "N", the same letters the constructor tests for
    ''' DanDokCena.
    ''' </summary>
    Dim LogoPec As String = "N"
    Dim LogoFile As String = "N"
    Dim LogoX As Single = 0
    Dim LogoY As Single = 0
    Dim LogoSir As Single = 0
    Dim LogoVis As Single = 0

    Dim ImePec As String = "D"
    Dim ImeX As Single = 2
    Dim ImeY As Single = 2
    Dim ImeRectW As Single = 60
    Dim ImeRectH As Single = 10
    Dim ImeAlligneH As String = "L"
    Dim ImeAlligneV As String = "T"
    Dim ImePecRamka As String = "N"
    Dim ImeFont As String = "Mac C Swiss"
    Dim ImeGFont As Integer = 12
    Dim ImeSFont As String = "R"

    Dim CenaPec As String = "D"
    Dim CenaX As Single = 2
    Dim CenaY As Single = 10
    Dim CenaRectW As Single = 60
    Dim CenaRectH As Single = 20
    Dim CenaAlligneH As String = "R"
    Dim CenaAlligneV As String = "T"
    Dim CenaPecRamka As String = "N"
    Dim CenaFont As String = "Tahoma"
    Dim CenaGFont As Integer = 24
    Dim CenaSFont As String = "B"
    Dim CenaFormat As String = ""
    Dim CenaValuta As String = "den."

    Dim DeklPec As String = "D"
    Dim DeklX As Single = 2
    Dim DeklY As Single = 10
    Dim DeklRectW As Single = 60
    Dim DeklRectH As Single = 15
    Dim DeklAlligneH As String = "L"
    Dim DeklAlligneV As String = "B"
    Dim DeklPecRamka As String = "N"
    Dim DeklFont As String = "Mac C Swiss"
    Dim DeklGFont As Integer = 7
    Dim DeklSFont As String = "R"

    Dim SlTextPec As String = "N"
    Dim SlTextX As Single = 0
    Dim SlTextY As Single = 0
    Dim SlTextRectW As Single = 0
    Dim SlTextRectH As Single = 0
    Dim SlTextAlligneH As String = "L"
    Dim SlTextAlligneV As String = "T"
    Dim SlTextPecRamka As String = "N"
    Dim SlTextFont As String = "Mac C Swiss"
    Dim SlTextGFont As Integer = 7
    Dim SlTextSFont As String = "R"

    Dim SifArtPec As String = "D"
    Dim SifArtX As Single = 50
    Dim SifArtY As Single = 22
    Dim SifArtFont As String = "Tahoma"
    Dim SifArtGFont As Integer = 7
    Dim SifArtSFont As String = "R"

    Dim BarKodPec As String = "D"
    Dim BarKodX As Single = 5
    Dim BarKodY As Single = 17
    Dim PecBarKod1Kar As String = "N"
    Dim BarKod1KarX As Single = 5
    Dim BarKod1KarY As Single = 17
    Dim GFontBarKod As Integer = 18
    ''' <summary>
    ''' "E13" selects EAN-13 by default.
    ''' </summary>
    Dim BarKodTip As String = "E13"
    Dim SirinaBar As Single = 1
    Dim VisinaBar As Single = 20
    Dim BarKodBroj As String = "D"
    Dim BarKodZavrti As Integer = 0
    Dim BarKod13Pec As String = "D"
    Dim BarKod13X As Single = 5
    Dim BarKod13Y As Single = 17

    Dim Dekl2Pec As String = "D"
    Dim Dekl2X As Single = 2
    Dim Dekl2Y As Single = 10
    Dim Dekl2RectW As Single = 60
    Dim Dekl2RectH As Single = 15
    Dim Dekl2AlligneH As String = "L"
    Dim Dekl2AlligneV As String = "B"
    Dim Dekl2PecRamka As String = "N"
    Dim Dekl2Font As String = "Mac C Swiss"
    Dim Dekl2GFont As Integer = 7
    Dim Dekl2SFont As String = "R"

    Dim PecZWOddelno As String = "N"
    Dim LokacXYX As Single = 0
    Dim LokacXYY As Single = 0
    Dim LokacZX As Single = 0
    Dim LokacZY As Single = 0
    Dim LokacWX As Single = 0
    Dim LokacWY As Single = 0
    Dim PravVisina As Single = 0
    Dim PravSirina As Single = 0
    Dim GFontLokacXY As Integer = 40
    Dim GFontLokacZW As Integer = 18

    Dim GoleminaPec As String = "N"
    Dim GoleminaX As Single = 2
    Dim GoleminaY As Single = 10
    Dim GoleminaRectW As Single = 60
    Dim GoleminaRectH As Single = 15
    Dim GoleminaAlligneH As String = "L"
    Dim GoleminaAlligneV As String = "B"
    Dim GoleminaPecRamka As String = "N"
    Dim GoleminaFont As String = "Mac C Swiss"
    Dim GoleminaGFont As Integer = 7
    Dim GoleminaSFont As String = "R"

    ''' <summary>
    ''' Counters for labels already placed on the page grid of BrEtikHor by BrEtikVert labels.
    ''' </summary>
    Dim iBrojac As Integer = 0
    Dim iBrojacDosegaVkupno As Integer = 0
    Dim bBrojacEtik As Integer = 1
    Dim iBrEtikHor As Integer = 0
    Dim iBrEtikVert As Integer = 0

    ''' <summary>
    ''' This field initializer reads the parameter before the constructor body runs, once per form
    ''' instance.
    ''' Field initialisers run before the constructor body, so this parameter is read every time the
    ''' form is created, even when the constructor returns early.
    ''' </summary>
    Dim SifArt_Barkod As String = TekParam.ZemiStr("MagStEtik_SifArt_Barkod")

    Dim bStampacCombo As String = ""

#End Region

End Class
