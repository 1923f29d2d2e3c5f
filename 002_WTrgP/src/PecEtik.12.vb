Imports System.Data.Sql
Imports System.Data.SqlClient

Partial Public Class PecEtik
    Inherits System.Windows.Forms.Form

    Dim pd As New System.Drawing.Printing.PrintDocument
    Dim ProcitajKonfig As New Zemi
    Dim bGoleminaFont As Integer = 9
    Dim bOffYPredCovecki As Integer = 2

    ''' <summary>
    ''' There are 103 rows, indexed 0 to 102. The first item of each row equals its index, so a row
    ''' can be checked against the value it is looked up by. The start, stop and shift rows are
    ''' declared separately below.
    ''' </summary>
    Dim aSiteCode()() As Integer = {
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
    ''' These are EAN-13 digit patterns indexed by digit, seven modules each, with 1 for a bar and 0
    ''' for a space. Each Right_Hand entry is the bitwise complement of the LeftHand_Odd entry for
    ''' the same digit. Each LeftHand_Even entry is that Right_Hand entry reversed. An edit should
    ''' keep both relations.
    ''' </summary>
    Dim LeftHand_Odd() As String = {"0001101", "0011001", "0010011", "0111101", "0100011",
                                    "0110001", "0101111", "0111011", "0110111", "0001011"}
    Dim LeftHand_Even() As String = {"0100111", "0110011", "0011011", "0100001", "0011101",
                                     "0111001", "0000101", "0010001", "0001001", "0010111"}
    Dim Right_Hand() As String = {"1110010", "1100110", "1101100", "1000010", "1011100",
                                  "1001110", "1010000", "1000100", "1001000", "1110100"}
    ''' <summary>
    ''' There is one string per leading digit. Each letter picks LeftHand_Odd (O) or LeftHand_Even
    ''' (E) for the six left-side digits, in order. Leading digit 0 uses odd parity throughout.
    ''' </summary>
    Dim Parity() As String = {"OOOOOO", "OOEOEE", "OOEEOE", "OOEEEO", "OEOOEE",
                              "OEEOOE", "OEEEOO", "OEOEOE", "OEOEEO", "OEEOEO"}
    ''' <summary>
    ''' There are 106 patterns of 11 modules each, indexed by Code 128 value 0 to 105. Indexes 0 to
    ''' 94 line up with sKarakteri, and indexes 103 to 105 line up with the start rows above.
    ''' </summary>
    Dim Code_B() As String = {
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

    ''' <summary>
    ''' These fonts are created once per form and held for its whole lifetime.
    ''' </summary>
    Dim fKirGol As New Font(TekProm.fontTek, 16.0F, FontStyle.Regular)
    Dim fLatMal As New Font(TekProm.fontTekNum, 8.0F, FontStyle.Regular)
    Dim fLatGol As New Font("Arial Narrow", 42.0F, FontStyle.Bold)
    Dim fLatMid As New Font("Arial Narrow", 21.0F, FontStyle.Bold)


    ''' <summary>
    ''' The whole job happens during construction. It checks the document key, reads the document's
    ''' articles, builds one KojTekstEtiketa entry per label and then prints. brEtik multiplies the
    ''' label count for each article, and PecCeni decides whether prices are filled in at all.
    ''' </summary>
    Public Sub New(ByVal VoForma As EkranOpst,
                   ByVal OrgEd As String, ByVal SifraNar As String, ByVal BrojNar As String, ByVal LMarg As Integer,
                   ByVal brEtik As Integer, ByVal sKojaEtiketa As String, ByVal PecCeni As DaNe, ByVal PecIme As DaNe,
                   ByVal PecBarKod As DaNe, ByVal KolicPoDok As DaNe, ByVal KojaCena As KojaCena)
        ' Field initializers, including every configuration read above, run right after this call
        ' and before the checks below.
        MyBase.New()

        bVoForm = VoForma
        ' The checks run in this order, so only the first missing value is reported. On any of
        ' them the constructor returns before the query and nothing is printed. The form object
        ' still exists, with all of its configuration already loaded.
        If OrgEd = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        ElseIf SifraNar = "" Then
            Msg.Por("VnTipDok")
            Exit Sub
        ElseIf BrojNar = "" Then
            Msg.Por("VnBrDok")
            Exit Sub
        End If
        bKojaEtiketa = sKojaEtiketa
        bPecIme = PecIme
        bPecBarKod = PecBarKod

        iiiBrEtik = brEtik

        ' This local hides the field iBrojac declared with the other counters. It starts at -1 so
        ' the first label lands at index 0 after the increment. It stays -1 when the reader
        ' returns no rows, and the final check depends on that.
        Dim iBrojac As Integer = -1
        Dim cmK As New SqlCommand
        Dim Q As String = "sp_Pregled_Narac_Art"
        With cmK
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = Q
            .Parameters.Clear()

            ' The codes arrive as text and are converted here. The empty checks above keep blank
            ' values from reaching this point.
            .Parameters.Add(New SqlParameter("@Sifra_Nar", Konv.ObjVoInt(SifraNar)))
            .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
            ' DBNull is passed for the remaining filters so they do not narrow the result.
            .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            ' The from and to numbers are the same, so the query covers exactly one document of
            ' the given type and unit.
            .Parameters.Add(New SqlParameter("@Broj_Nar_Od", Konv.ObjVoInt(BrojNar)))
            .Parameters.Add(New SqlParameter("@Broj_Nar_Do", Konv.ObjVoInt(BrojNar)))
            .Parameters.Add(New SqlParameter("@Datum_Nar_Od", DBNull.Value))
            .Parameters.Add(New SqlParameter("@Datum_Nar_Do", DBNull.Value))
            .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
            .Parameters.Add(New SqlParameter("@VlIzl", DBNull.Value))
            .Parameters.Add(New SqlParameter("@Podred", "R"))

            ' @DajTekCena is sent only for final prices, and only that branch below reads
            ' CenaTekovna and DanCenatek. Other calls leave this parameter to the procedure's
            ' default.
            If KojaCena = KojaCena.Krajna Then
                .Parameters.Add(New SqlParameter("@DajTekCena", "D"))
            End If
        End With

        Dim BrKol As Decimal
        Dim vuln As Decimal
        Dim q_dr As SqlDataReader = Nothing
        ' cn must already be open, because ExecuteReader does not open the connection itself.
        q_dr = cmK.ExecuteReader

        bLMarg = LMarg
        Do While q_dr.Read
            ' Abs makes a negative quantity print as many labels as the same positive one. Any
            ' amount under 1, including 0, still yields one label before the multiplier is
            ' applied. When KolicPoDok is Ne the document quantity is ignored and each article
            ' gets exactly brEtik labels.
            BrKol = Math.Abs(Konv.ObjVoDec(q_dr("Kolic")))
            If BrKol < 1 OrElse KolicPoDok = DaNe.Ne Then BrKol = 1 'broj na etiketi
            'Za slucaj da se pecati razlicen broj na etiketi
            BrKol = BrKol * brEtik
            ' A Decimal loop from 1 stops once vuln passes BrKol, so a fractional count is cut
            ' down. For example, 3.7 units with brEtik = 1 give 3 labels, and 2.5 units with
            ' brEtik = 2 give 5. A brEtik of 0 makes BrKol 0, and that article gets no label.
            For vuln = 1 To BrKol
                iBrojac = iBrojac + 1                'broj etiketi
                ' The array grows by one element per label, so its upper bound always equals
                ' iBrojac. Entries filled on earlier passes keep their contents.
                If KojTekstEtiketa Is Nothing Then
                    ReDim KojTekstEtiketa(iBrojac)
                Else
                    ReDim Preserve KojTekstEtiketa(iBrojac)
                End If
                ' Each entry describes one physical label. An article printed five times therefore
                ' appears five times with identical values.
                With KojTekstEtiketa(iBrojac)
                    .bSif_art = Konv.ObjVoStr(q_dr("Sifra_Art")).Trim
                    ' KojaFirma picks the barcode source. TAC always uses the article code. BIL
                    ' uses Nomen and falls back to the article code when Nomen is blank. Any other
                    ' value uses Nomen even when it is blank.
                    If KojaFirma = "TAC" Then
                        .bSif_bar = .bSif_art
                    ElseIf KojaFirma = "BIL" Then
                        .bSif_bar = Konv.ObjVoStr(q_dr("Nomen")).Trim
                        If .bSif_bar = "" Then .bSif_bar = .bSif_art
                    Else
                        .bSif_bar = Konv.ObjVoStr(q_dr("Nomen")).Trim
                    End If
                    .bImeart = UCase(Konv.ObjVoStr(q_dr("ImeArt"))).Trim
                    .bImeArt2 = UCase(Konv.ObjVoStr(q_dr("ImeArt2"))).Trim
                    ' POsn is read as the VAT percentage and used in both directions below. A rate
                    ' of 0 leaves the prices with and without VAT equal.
                    .bDDVProc = Konv.ObjVoDouble(q_dr("POsn"))
                    If PecCeni = DaNe.Da Then
                        If KojaCena = KojaCena.Krajna Then
                            .bCena = Konv.ObjVoDouble(q_dr("CenaTekovna"))
                            If Konv.ObjVoStr(q_dr!DanCenatek) = "D" Then 'podredi se spored toa dali e vneseno ddv
                                ' DanCenatek "D" means the stored price already includes VAT, so
                                ' VAT is taken out. For example, 118 at 18% gives 118 / 1.18 =
                                ' 100.00 without VAT and 118.00 with it. Math.Round without a mode
                                ' rounds a midpoint to the even digit, so 0.125 becomes 0.12.
                                .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(q_dr("CenaTekovna")) / (1 + .bDDVProc / 100), 2)
                                .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(q_dr("CenaTekovna")), 2)
                            Else
                                ' Otherwise the price is taken as without VAT and VAT is added, so
                                ' 100 at 18% gives 118.00. The two figures are rounded separately,
                                ' so the price without VAT times (1 + rate) need not equal the
                                ' price with VAT to the cent.
                                .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(q_dr("CenaTekovna")), 2)
                                .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(q_dr("CenaTekovna")) * (1 + .bDDVProc / 100), 2)
                            End If
                        Else
                            .bCena = Konv.ObjVoDouble(q_dr("DokCena"))
                            If Konv.ObjVoStr(q_dr!DanDokCena) = "D" Then 'podredi se spored toa dali e vneseno ddv
                                ' Same rule as for the current price, applied to the document
                                ' price DokCena when a price kind other than the final one is
                                ' chosen.
                                .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(q_dr("DokCena")) / (1 + .bDDVProc / 100), 2)
                                .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(q_dr("DokCena")), 2)
                            Else
                                .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(q_dr("DokCena")), 2)
                                .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(q_dr("DokCena")) * (1 + .bDDVProc / 100), 2)
                            End If
                        End If
                        ' This is computed from the VAT-inclusive price after that price has been
                        ' rounded, so it must stay after both branches. For example, 118.00 × 12 =
                        ' 1416.00.
                        .bCenaPak = Math.Round(.bCenaSoDDV * .bImaKomerc, 2)
                    Else
                        ' With prices switched off, only bCena is written here, as 0.
                        .bCena = 0
                    End If
                    ' This is checked once per label, so a cancel takes effect in the middle of an
                    ' article. The jump leaves both loops but still reaches the reader close.
                    ' Labels already collected are still printed, because iBrojac is then 0 or
                    ' more.
                    If bVoForm.SakaPrekin Then GoTo pecIzlokanje
                End With
            Next
        Loop

pecIzlokanje:
        ' The reader is closed before printing so the connection has no open reader while
        ' PecatiOpst runs. ADO.NET allows only one open reader per connection unless multiple
        ' active result sets are enabled.
        q_dr.Close()
        ' An empty document, or a cancel before the first label, prints nothing.
        If iBrojac >= 0 Then PecatiOpst(1)
    End Sub
End Class
