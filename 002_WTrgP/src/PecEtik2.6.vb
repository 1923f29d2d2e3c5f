Imports WTrgP.DB
Imports CrystalDecisions.CrystalReports.Engine
Partial Public Class PecEtik2
    Inherits Form
#Region "VARIABLES"

#End Region
#Region "CONSTR."

    Public Sub New(ByVal VoForma As EkranOpst, ByVal OrgEd As String, ByVal SifraNar As String, ByVal BrojNar As String, ByVal LMarg As Integer, ByVal brEtik As Integer, ByVal sKojaEtiketa As String, ByVal PecCeni As DaNe, ByVal PecIme As DaNe, ByVal PecBarKod As DaNe, ByVal KolicPoDok As DaNe, ByVal SifArtKakoBarKod As DaNe)

        SifArt_Barkod = TekParam.ZemiStr("MagStEtik_SifArt_Barkod")
        bStampacCombo = ""
        Dim cmdNarac As SqlClient.SqlCommand
        Dim tekSqlNarac As String = "sp_Pregled_Narac_Art"
        Dim rNarac As SqlClient.SqlDataReader
        ' Stored before the input checks because the label loop reads its SakaPrekin flag.
        bVoForm = VoForma
        ' Each missing input shows a message and returns before any query runs. The form is still
        ' created, but nothing is printed.
        If OrgEd = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        End If
        If SifraNar = "" Then
            Msg.Por("VnTipDok")
            Exit Sub
        End If
        If BrojNar = "" Then
            Msg.Por("VnBrDok")
            Exit Sub
        End If
        cmdNarac = New SqlClient.SqlCommand
        With cmdNarac
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = tekSqlNarac
            .Parameters.Clear()
            ' The order number goes into both the from and the to parameter, so only the one
            ' chosen document is read. The filters not used here are passed as DBNull.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", Konv.ObjVoInt(SifraNar)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
            .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", DBNull.Value))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar_Od", Konv.ObjVoInt(BrojNar)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar_Do", Konv.ObjVoInt(BrojNar)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nar_Od", DBNull.Value))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nar_Do", DBNull.Value))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", DBNull.Value))
            .Parameters.Add(New SqlClient.SqlParameter("@VlIzl", DBNull.Value))
        End With
        ' The shared connection cn must already be open. The reader stays open on it until the
        ' close after l1.
        rNarac = cmdNarac.ExecuteReader
        ' Starts at -1 so the first label lands at index 0. If the document has no rows it stays
        ' -1 and nothing is printed.
        Dim brojac As Integer = -1
        Dim trebamKol As Decimal
        While rNarac.Read()
            ' Abs lets negative quantities still produce labels: -3 gives 3. Anything below 1,
            ' including 0 and 0.5, is raised to 1 so every line gets at least one label.
            trebamKol = Math.Abs(Konv.ObjVoDec(rNarac.Item("Kolic")))
            If trebamKol < 1 Then
                trebamKol = 1
            End If
            ' With quantity-based counting off, each line gives exactly brEtik labels, whatever
            ' its quantity.
            If KolicPoDok = DaNe.Ne Then
                trebamKol = 1
            End If
            ' The count is multiplied by brEtik. With brEtik 0 or less the loop body never runs
            ' for that line.
            trebamKol = trebamKol * brEtik
            ' The loop counter is Decimal, so a fractional total is cut down to whole labels.
            ' Kolic 2.5 with brEtik 1 gives 2 labels; with brEtik 2 the total is 5.0, giving 5
            ' labels.
            For i As Decimal = 1 To trebamKol Step 1
                brojac += 1
                ' The array grows by one slot per label, so its upper bound always equals brojac.
                ' ReDim Preserve copies the whole array each time.
                If KojTekstEtiketa Is Nothing Then
                    ReDim KojTekstEtiketa(brojac)
                Else
                    ReDim Preserve KojTekstEtiketa(brojac)
                End If
                Dim j As Integer = brojac
                KojTekstEtiketa(j).bSif_art = Konv.ObjVoStr(rNarac.Item("Sifra_Art")).Trim
                ' With this option on, the barcode text is the article code itself instead of the
                ' Nomen column.
                If SifArtKakoBarKod = DaNe.Da Then
                    KojTekstEtiketa(j).bSif_bar = KojTekstEtiketa(j).bSif_art
                Else
                    KojTekstEtiketa(j).bSif_bar = Konv.ObjVoStr(rNarac.Item("Nomen")).Trim
                End If
                KojTekstEtiketa(j).bImeart = UCase(Konv.ObjVoStr(rNarac.Item("ImeArt"))).Trim
                KojTekstEtiketa(j).bImeArt2 = UCase(Konv.ObjVoStr(rNarac.Item("ImeArt2"))).Trim
                ' POsn is used as a percentage. 18 becomes a factor of 1.18 in the price
                ' conversions below.
                KojTekstEtiketa(j).bDDVProc = Konv.ObjVoDouble(rNarac.Item("POsn"))
                If PecCeni = DaNe.Da Then
                    KojTekstEtiketa(j).bCena = Konv.ObjVoDouble(rNarac.Item("DokCena"))
                    ' "D" means DokCena already includes VAT. At POsn 18, a DokCena of 118 gives
                    ' 100.00 without VAT and 118.00 with it. Otherwise 100 gives 100.00 without
                    ' VAT and 118.00 with it. Each value is rounded to 2 decimals on its own.
                    If Konv.ObjVoStr(rNarac.Item("DanDokCena")) = "D" Then
                        KojTekstEtiketa(j).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(rNarac.Item("DokCena")) / (1 + KojTekstEtiketa(j).bDDVProc / 100), 2)
                        KojTekstEtiketa(j).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(rNarac.Item("DokCena")), 2)
                    Else
                        KojTekstEtiketa(j).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(rNarac.Item("DokCena")), 2)
                        KojTekstEtiketa(j).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(rNarac.Item("DokCena")) * (1 + KojTekstEtiketa(j).bDDVProc / 100), 2)
                    End If
                    ' The pack price starts from the rounded with-VAT price: 118.00 × 6 = 708.00.
                    ' bImaKomerc is not assigned in this loop.
                    KojTekstEtiketa(j).bCenaPak = Math.Round(KojTekstEtiketa(j).bCenaSoDDV * KojTekstEtiketa(j).bImaKomerc, 2)
                Else
                    KojTekstEtiketa(j).bCena = 0
                End If
                ' Checked after every label so a cancel on the calling form stops at once. The
                ' GoTo leaves both loops, and labels collected so far are still printed because
                ' brojac is already 0 or more.
                If bVoForm.SakaPrekin Then
                    GoTo l1
                End If
            Next
        End While
l1:
        rNarac.Close()
        ' Printing runs only when at least one label was collected.
        If brojac >= 0 Then
            PecatiOpst(1)
        End If
    End Sub
#End Region
#Region "INIT PARAMETRI & DEFAULTS"

    ''' <summary>
    ''' The first value of every row equals the row's position, 0 to 102. Keep it so if rows are
    ''' added or moved.
    ''' </summary>
    Dim aSiteCode()() As Integer = {New Integer() {0, 1, 2, 4, 2, 8, 2}, _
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
    ''' LeftHand_Odd, LeftHand_Even and Right_Hand each hold ten seven-character patterns. Parity
    ''' holds ten six-letter strings, so all four must keep ten entries.
    ''' </summary>
    Public LeftHand_Odd() As String = {"0001101", _
  "0011001", _
  "0010011", _
  "0111101", _
  "0100011", _
  "0110001", _
  "0101111", _
  "0111011", _
  "0110111", _
  "0001011"}
    Public LeftHand_Even() As String = {"0100111", _
  "0110011", _
  "0011011", _
  "0100001", _
  "0011101", _
  "0111001", _
  "0000101", _
  "0010001", _
  "0001001", _
  "0010111"}
    Public Right_Hand() As String = {"1110010", _
  "1100110", _
  "1101100", _
  "1000010", _
  "1011100", _
  "1001110", _
  "1010000", _
  "1000100", _
  "1001000", _
  "1110100"}
    Public Parity() As String = {"OOOOOO", _
"OOEOEE", _
"OOEEOE", _
"OOEEEO", _
"OEOOEE", _
"OEEOOE", _
"OEEEOO", _
"OEOEOE", _
"OEOEEO", _
"OEEOEO"}
    Public Code_B() As String = {"11011001100", _
"11001101100", _
"11001100110", _
"10010011000", _
"10010001100", _
"10001001100", _
"10011001000", _
"10011000100", _
"10001100100", _
"11001001000", _
"11001000100", _
"11000100100", _
"10110011100", _
"10011011100", _
"10011001110", _
"10111001100", _
"10011101100", _
"10011100110", _
"11001110010", _
"11001011100", _
"11001001110", _
"11011100100", _
"11001110100", _
"11101101110", _
"11101001100", _
"11100101100", _
"11100100110", _
"11101100100", _
"11100110100", _
"11100110010", _
"11011011000", _
"11011000110", _
"11000110110", _
"10100011000", _
"10001011000", _
"10001000110", _
"10110001000", _
"10001101000", _
"10001100010", _
"11010001000", _
"11000101000", _
"11000100010", _
"10110111000", _
"10110001110", _
"10001101110", _
"10111011000", _
"10111000110", _
"10001110110", _
"11101110110", _
"11010001110", _
"11000101110", _
"11011101000", _
"11011100010", _
"11011101110", _
"11101011000", _
"11101000110", _
"11100010110", _
"11101101000", _
"11101100010", _
"11100011010", _
"11101111010", _
"11001000010", _
"11110001010", _
"10100110000", _
"10100001100", _
"10010110000", _
"10010000110", _
"10000101100", _
"10000100110", _
"10110010000", _
"10110000100", _
"10011010000", _
"10011000010", _
"10000110100", _
"10000110010", _
"11000010010", _
"11001010000", _
"11110111010", _
"11000010100", _
"10001111010", _
"10100111100", _
"10010111100", _
"10010011110", _
"10111100100", _
"10011110100", _
"10011110010", _
"11110100100", _
"11110010100", _
"11110010010", _
"11011011110", _
"11011110110", _
"11110110110", _
"10101111000", _
"10100011110", _
"10001011110", _
"10111101000", _
"10111100010", _
"11110101000", _
"11110100010", _
"10111011110", _
"10111101110", _
"11101011110", _
"11110101110", _
"11010000100", _
"11010010000", _
"11010011100"}
#End Region
#Region "VBCode Generated Parameters"

    Dim sPrinter As String = "", sOrientation As String = "P"
    Dim TopMarg As Single = 0, LeftMarg As Single = 0

    ''' <summary>
    ''' Defaults to one label across and one down.
    ''' </summary>
    Dim BrEtikHor As Integer = 1, BrEtikVert As Integer = 1
    Dim EtikHorOff As Single = 0, EtikVertOff As Single = 0
    ''' <summary>
    ''' The Pec and Ramka fields hold "D" or "N", the same letters the constructor tests for
    ''' DanDokCena.
    ''' </summary>
    Dim LogoPec As String = "N"
    Dim LogoX As Single = 0, LogoY As Single = 0, LogoSir As Single = 0, LogoVis As Single = 0
    Dim ImePec As String = "D"
    Dim ImeX As Single = 2, ImeY As Single = 2, ImeRectW As Single = 60, ImeRectH As Single = 10
    Dim ImeAlligneH As String = "L", ImeAlligneV As String = "T", ImePecRamka As String = "N", ImeFont As String = "Mac C Swiss", ImeSFont As String = "R"
    Dim CenaPec As String = "D"
    Dim CenaX As Single = 2, CenaY As Single = 10, CenaRectW As Single = 60, CenaRectH As Single = 20
    Dim CenaAlligneH As String = "R", CenaAlligneV As String = "T", CenaPecRamka As String = "N", CenaFont As String = "Tahoma", CenaSFont As String = "B"
    Dim CenaFormat As String = "", CenaValuta As String = "den."
    Dim DeklPec As String = "D"
    Dim DeklX As Single = 2, DeklY As Single = 10, DeklRectW As Single = 60, DeklRectH As Single = 15
    Dim DeklAlligneH As String = "L", DeklAlligneV As String = "B", DeklPecRamka As String = "N", DeklFont As String = "Mac C Swiss", DeklSFont As String = "R"
    Dim SlTextPec As String = "N"
    Dim SlTextX As Single = 0, SlTextY As Single = 0, SlTextRectW As Single = 0, SlTextRectH As Single = 0
    Dim SlTextAlligneH As String = "L", SlTextAlligneV As String = "T", SlTextPecRamka As String = "N", SlTextFont As String = "Mac C Swiss", SlTextSFont As String = "R"
    Dim SifArtPec As String = "D"
    Dim SifArtX As Single = 50, SifArtY As Single = 22
    Dim SifArtFont As String = "Tahoma", SifArtSFont As String = "R"
    Dim BarKodPec As String = "D"
    Dim BarKodX As Single = 5, BarKodY As Single = 17
    Dim BarKod1KarX As Single = 5, BarKod1KarY As Single = 17
    Dim SirinaBar As Single = 1, VisinaBar As Single = 20
    Dim BarKod13Pec As String = "D"
    Dim BarKod13X As Single = 5, BarKod13Y As Single = 17
    Dim Dekl2Pec As String = "D"
    Dim Dekl2X As Single = 2, Dekl2Y As Single = 10, Dekl2RectW As Single = 60, Dekl2RectH As Single = 15
    Dim Dekl2AlligneH As String = "L", Dekl2AlligneV As String = "B", Dekl2PecRamka As String = "N", Dekl2Font As String = "Mac C Swiss", Dekl2SFont As String = "R"
    Dim PecZWOddelno As String = "N"
    Dim LokacXYX As Single = 0, LokacXYY As Single = 0, LokacZX As Single = 0, LokacZY As Single = 0, LokacWX As Single = 0, LokacWY As Single = 0
    Dim PravVisina As Single = 0, PravSirina As Single = 0
    Dim GFontLokacXY As Integer = 40, GFontLokacZW As Integer = 18
    Dim GoleminaPec As String = "N"
    Dim GoleminaX As Single = 2, GoleminaY As Single = 10, GoleminaRectW As Single = 60, GoleminaRectH As Single = 15
    Dim GoleminaAlligneH As String = "L", GoleminaAlligneV As String = "B", GoleminaPecRamka As String = "N", GoleminaFont As String = "Mac C Swiss", GoleminaSFont As String = "R"


    Dim iBrEtikHor As Integer = 0
#End Region
End Class
