Imports System.Data.SqlClient

Partial Public Class PecEtik2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds one label entry per unit (or per line) of the document and prints them. If any
    ''' document key is empty, a message is shown and the form is left without labels.
    ''' </summary>
    Public Sub New(ByVal VoForma As EkranOpst, ByVal OrgEdMag As String, ByVal SifDokMag As String, ByVal BrDokMag As String, ByVal KolicPoDok As DaNe, ByVal ImeFajl As String, ByVal Podr As Podreduvanje, ByVal RbrOd As String, ByVal RbrDo As String)
        Dim i, m, n As Integer
        Dim LotBr, DeklArt As String
        Dim cmd As SqlCommand
        Dim Sifra_Art, Sifra_PodSif_Art As String
        Dim sp As String
        Dim dr As SqlDataReader
        Dim Sifra_Boja As String
        Dim Kolic As Integer

        sp = "sp_StavkiPoDok_Mag"

        Sifra_Art = ""
        Sifra_PodSif_Art = ""
        LotBr = ""
        DeklArt = ""
        Sifra_Boja = ""

        ' Kept before the checks below because the loop reads bVoForm.SakaPrekin to stop part way.
        bVoForm = VoForma
        bImeFajl = ImeFajl

        If OrgEdMag = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        End If

        If SifDokMag = "" Then
            Msg.Por("VnTipDok")
            Exit Sub
        End If

        If BrDokMag = "" Then
            Msg.Por("VnBrDok")
            Exit Sub
        End If

        cmd = New SqlCommand
        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = sp
            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEdMag)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", Konv.ObjVoInt(SifDokMag)))
            .Parameters.Add(New SqlParameter("@Broj_Dok", Konv.ObjVoInt(BrDokMag)))
            .Parameters.Add(New SqlParameter("@Sifra_Prim", DBNull.Value))
            .Parameters.Add(New SqlParameter("@ImaDodatna", DBNull.Value))
            ' An empty bound is sent as DBNull, so that end of the range is open. IIf evaluates
            ' both branches, so Konv.ObjVoInt also runs on the empty string and its result is
            ' thrown away.
            .Parameters.Add(New SqlParameter("@RbrOd", IIf(RbrOd = "", DBNull.Value, Konv.ObjVoInt(RbrOd))))
            .Parameters.Add(New SqlParameter("@RbrDo", IIf(RbrDo = "", DBNull.Value, Konv.ObjVoInt(RbrDo))))
        End With
        dr = cmd.ExecuteReader()

        ' Starting at -1 makes the first label land at index 0. If it is still -1 after the loop,
        ' nothing was read and nothing is printed.
        i = -1

        While dr.Read()

            Sifra_Art = Konv.ObjVoStr(dr("Sifra_Art"))
            Sifra_PodSif_Art = Konv.ObjVoStr(dr("Sifra_PodSif_Art"))
            ' Abs lets lines with negative quantities still give a label count, for example -3
            ' gives 3 labels.
            Kolic = Math.Abs(Konv.ObjVoInt(dr("Kolic")))
            LotBr = Konv.ObjVoStr(dr("LotBr")).Trim

            ' A zero quantity, or a request not to use document quantities, still gives exactly
            ' one label for the line.
            If Kolic < 1 OrElse KolicPoDok = DaNe.Ne Then
                Kolic = 1
            End If

            DeklArt = Konv.ObjVoStr(dr("DeklArt")).Trim
            ' "#0" makes a colour code of 0 come out as "0", which the next check treats as no
            ' colour.
            Sifra_Boja = Format(Konv.ObjVoInt(dr("Sifra_Boja")), "#0")

            If Sifra_Boja = "0" Then
                Sifra_Boja = ""
            Else
                ' Two spaces separate the colour name from its code, for example 7 becomes "  7"
                ' after the name.
                Sifra_Boja = "  " + Sifra_Boja
            End If

            ' Every copy of a line gets its own array entry, so a line with quantity 5 adds 5
            ' entries.
            For m = 1 To Kolic
                i = i + 1

                ' The first ReDim creates the array. Later ones grow it by one and keep the
                ' entries already filled.
                If KojTekstEtiketa Is Nothing Then
                    ReDim KojTekstEtiketa(i)
                Else
                    ReDim Preserve KojTekstEtiketa(i)
                End If
                n = i


                KojTekstEtiketa(n).bImeart = UCase(Konv.ObjVoStr(dr("ImeArt"))).Trim

                ' "A" always uses the article code, and "P" uses it only when the lot is empty.
                ' "PS" uses the sub-code. Any other setting uses the lot number, even when it is
                ' empty.
                If (SifArt_Barkod = "A") OrElse (SifArt_Barkod = "P" AndAlso LotBr = "") Then
                    KojTekstEtiketa(n).bSif_bar = Sifra_Art
                ElseIf SifArt_Barkod = "PS" Then
                    KojTekstEtiketa(n).bSif_bar = Sifra_PodSif_Art
                Else
                    KojTekstEtiketa(n).bSif_bar = Konv.ObjVoStr(dr("LotBr")).Trim
                End If

                ' The layout is the article code, eight spaces, then the colour name and its code.
                KojTekstEtiketa(n).bDeklArt = Sifra_Art + "        " + Konv.ObjVoStr(dr("ImeBoja")).Trim + Sifra_Boja
                ' Trim also strips CR and LF, so when DeklArt is empty the trailing line break is
                ' removed and only one line remains.
                KojTekstEtiketa(n).bDeklArt = (KojTekstEtiketa(n).bDeklArt + Chr(13) + Chr(10) + DeklArt).Trim

                KojTekstEtiketa(n).bGolemina = Konv.ObjVoStr(dr("ImeVelic")).Trim
                KojTekstEtiketa(n).bDekl2 = Konv.ObjVoStr(dr("DeklArt")).Trim
                KojTekstEtiketa(n).bSif_bar2 = ""
                ' Checked after each label, so a stop request leaves both loops at once. The
                ' labels built so far are still printed, and the reader is still closed below.
                If bVoForm.SakaPrekin = True Then Exit While
            Next

        End While
        dr.Close()

        ' PecatiOpst is called only when at least one label was built.
        If i >= 0 Then
            PecatiOpst(1)
        End If

    End Sub

#Region " Variables "
    Dim pd As New Drawing.Printing.PrintDocument
#End Region


#Region " Variables That Come From Design-Time  "
#Region " Variables That Come From Form Setup  "

#End Region


#Region " Variables That Come From Print Setup "

    ''' <summary>
    ''' Each row's first element equals its index, 0 to 102. The start and stop rows are held in the
    ''' separate arrays below, so a data value can never select them.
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
        New Integer() {102, 1, 4, 6, 1, 8, 3}
    }


    ''' <summary>
    ''' These are EAN-13 digit patterns, indexed by digit 0 to 9 and seven modules each. Right_Hand
    ''' is the bit complement of LeftHand_Odd, and LeftHand_Even is Right_Hand reversed.
    ''' </summary>
    Dim LeftHand_Odd() As String = {"0001101", "0011001", "0010011", "0111101", "0100011", "0110001", "0101111", "0111011", "0110111", "0001011"}
    Dim LeftHand_Even() As String = {"0100111", "0110011", "0011011", "0100001", "0011101", "0111001", "0000101", "0010001", "0001001", "0010111"}
    Dim Right_Hand() As String = {"1110010", "1100110", "1101100", "1000010", "1011100", "1001110", "1010000", "1000100", "1001000", "1110100"}
    ''' <summary>
    ''' Under EAN-13, the row picked by the first digit tells which of the six left-hand digits use
    ''' the odd (O) or even (E) table.
    ''' </summary>
    Dim Parity() As String = {"OOOOOO", "OOEOEE", "OOEEOE", "OOEEEO", "OEOOEE", "OEEOOE", "OEEEOO", "OEOEOE", "OEOEEO", "OEEOEO"}

    ''' <summary>
    ''' There are 106 patterns of 11 modules, one per symbol value 0 to 105, in the same order as
    ''' aSiteCode and the start arrays.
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
        "11010011100"
    }


    Private sPrinter As String = ""

    Private TopMarg As Single = 0
    Private BrEtikHor As Integer = 1
    Private EtikHorOff As Single = 0

    Private LogoPec As String = "N"
    Private LogoX As Single = 0

    Private ImePec As String = "D"
    Private ImeX As Single = 2
    Private ImeAlligneH As String = "L"

    Private CenaPec As String = "D"
    Private CenaX As Single = 2
    Private CenaAlligneH As String = "R"


    Private CenaFormat As String = ""

    Private DeklPec As String = "D"
    Private DeklX As Single = 2
    Private DeklAlligneH As String = "L"


    Private SlTextPec As String = "N"
    Private SlTextX As Single = 0
    Private SlTextAlligneH As String = "L"


    Private SifArtPec As String = "D"
    Private SifArtX As Single = 50
    Private SifArtFont As String = "Tahoma"


    Private BarKodPec As String = "D"
    Private BarKodX As Single = 5
    Private BarKod1KarX As Single = 5
    Private SirinaBar As Single = 1

    Private BarKod13Pec As String = "D"
    Private BarKod13X As Single = 5

    Private Dekl2Pec As String = "D"
    Private Dekl2X As Single = 2
    Private Dekl2AlligneH As String = "L"

    Private PecZWOddelno As String = "N"
    Private LokacXYX As Single = 0
    Private PravVisina As Single = 0
    Private GFontLokacXY As Integer = 40

    Private GoleminaPec As String = "N"
    Private GoleminaX As Single = 2
    Private GoleminaAlligneH As String = "L"


    Private iBrEtikHor As Integer = 0

#End Region


#Region " Variables That Do NOT Come From Design-Time "

    Private bStampacCombo As String = ""

    Private bImeart As String
    Private bSif_bar As String
    Private bDeklArt As String
    Private bGolemina As String
    Private bDekl2 As String
    Private bSif_bar2 As String

#End Region


#Region " Temp variables "
    Private Count As Integer

#End Region

#End Region

End Class
