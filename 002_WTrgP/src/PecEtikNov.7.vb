Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports System.Drawing.Printing.PrintDocument
Imports System.Drawing.Printing.PaperSource
Imports System.Drawing.Printing.PaperSize
Partial Public Class PecEtikNov
    Inherits System.Windows.Forms.Form

    Dim pd As New System.Drawing.Printing.PrintDocument

    ''' <summary>
    ''' Each row holds seven integers, and its first value equals the row's own index, 0 to 102. The
    ''' sequence continues at 103 to 105 in aStartA, aStartB and aStartC below, so keep the rows in
    ''' order if any are edited.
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
    ''' Each of these three tables holds ten 7-character patterns of 0 and 1, indexed by digit 0 to
    ''' 9. Parity holds ten 6-letter strings, and by the names their O and E letters pick between
    ''' the odd and even left-hand tables.
    ''' </summary>
    Dim LeftHand_Odd() As String = {"0001101", "0011001", "0010011", "0111101", "0100011", "0110001", "0101111", "0111011", "0110111", "0001011"}
    Dim LeftHand_Even() As String = {"0100111", "0110011", "0011011", "0100001", "0011101", "0111001", "0000101", "0010001", "0001001", "0010111"}
    Dim Right_Hand() As String = {"1110010", "1100110", "1101100", "1000010", "1011100", "1001110", "1010000", "1000100", "1001000", "1110100"}
    Dim Parity() As String = {"OOOOOO", "OOEOEE", "OOEEOE", "OOEEEO", "OEOOEE", "OEEOOE", "OEEEOO", "OEOEOE", "OEOEEO", "OEEOEO"}

    ''' <summary>
    ''' This string runs from space to tilde without gaps, so a character's position equals its
    ''' character code minus 32. For example, "A" is at 33 and "0" is at 16. The doubled quote is a
    ''' single character.
    ''' </summary>
    Dim sKarakteri As String = " !""#$%&'()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~"

    ''' <summary>
    ''' There are 106 patterns, indexes 0 to 105, and each is 11 characters long. Indexes 103 to 105
    ''' line up with the numbers in the start rows above.
    ''' </summary>
    Dim Code_B() As String = { _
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
    ''' This is only a default. The constructor stores the printer name it receives in bImePrinter.
    ''' </summary>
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
    Dim CenaValuta As String = "den."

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

    Dim LinKup1X As Single = 2
    Dim LinKup1AlligneH As String = "R"

    Dim LinKup2X As Single = 2
    Dim LinKup2AlligneH As String = "R"

    Dim LinKup3X As Single = 2
    Dim LinKup3AlligneH As String = "R"

    Dim LinKup4X As Single = 2
    Dim LinKup4AlligneH As String = "R"

    Dim LinKup5X As Single = 2
    Dim LinKup5AlligneH As String = "R"

    Dim LinFir1X As Single = 2
    Dim LinFir1AlligneH As String = "R"

    Dim LinFir2X As Single = 2
    Dim LinFir2AlligneH As String = "R"

    Dim LinFir3X As Single = 2
    Dim LinFir3AlligneH As String = "R"

    Dim LinFir4X As Single = 2
    Dim LinFir4AlligneH As String = "R"

    Dim LinFir5X As Single = 2
    Dim LinFir5AlligneH As String = "R"

    Dim NetoX As Single = 2
    Dim NetoAlligneH As String = "R"

    Dim BrutoX As Single = 2
    Dim BrutoAlligneH As String = "R"

    Dim BrKutijaX As Single = 2
    Dim BrKutijaAlligneH As String = "R"

    Dim EDenariX As Single = 5
    Dim EDenariAlligneH As String = "R"
    Dim EPariPrikDali As String = ""
    Dim EPariX As Single = 200
    Dim EPariAlligneH As String = "L"
    Dim EValutaX As Single = 200
    Dim EValutaAlligneH As String = "L"
    Dim ECenaValuta As String = "eur"

    Dim TezinaX As Single = 2
    Dim TezinaAlligneH As String = "R"

    ''' <summary>
    ''' Reads the filtered articles and adds brEtik label entries per article to KojTekstEtiketa. It
    ''' then prints only if at least one entry was made. The connection cn must already be open, or
    ''' ExecuteReader throws.
    ''' </summary>
    Public Sub New(ByVal VoForma As EkranOpst, ByVal brEtik As Integer, ByVal ArtOd As String, ByVal ArtDo As String, ByVal Komint As String, ByVal Gr As String, ByVal Podg As String, ByVal Brand As String, ByVal Tarifa As String, ByVal DatDodOd As String, ByVal DatDodDo As String, ByVal DatIzmOd As String, ByVal DatIzmDo As String, ByVal dKojaCena As KojaCena, ByVal ImeFajl As String, ByVal ImePrinter As String, ByVal SlobTekstKup1 As String, ByVal SlobTekstArt As String)

        Dim bDanokPoc As String
        Dim bDanokDog As String
        Dim bKoja As String

        bImePret = TekParam.ImePret.Trim
        Dim sSql As String = "sp_Katart_Pregled"
        ' A "D" flag means the stored price already includes VAT. Cena2 is the flag for MalCena
        ' and Cena1 is the flag for DogCena, which matches the mapping in the If chain below.
        bDanokPoc = TekParam.Cena2SoDanok.ToString.Trim
        bDanokDog = TekParam.Cena1SoDanok.ToString.Trim
        ' The date is taken once for the whole run, so every label gets the same "*dp" date even
        ' if printing runs past midnight.
        Dim sDatum As String = Format(Today, "dd.MM.yyyy")

        ' bKoja ends up "D" only when the chosen price column is stored with VAT. Any other value,
        ' including the "N" set for an unmatched KojaCena, treats that price as net.
        If dKojaCena = KojaCena.DogCena Then
            bKoja = TekParam.Cena1SoDanok.ToString.Trim
        ElseIf dKojaCena = KojaCena.MalCena Then
            bKoja = TekParam.Cena2SoDanok.ToString.Trim
        ElseIf dKojaCena = KojaCena.GotCena Then
            bKoja = TekParam.Cena3SoDanok.ToString.Trim
        ElseIf dKojaCena = KojaCena.SpeCena Then
            bKoja = TekParam.CenaSpeSoDanok.ToString.Trim
        Else
            bKoja = "N"
        End If


        bImeFajl = ImeFajl
        bImePrinter = ImePrinter
        bVoForm = VoForma

        Dim cmd As New SqlClient.SqlCommand
        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = sSql

            .Parameters.Clear()

            ' Each filter is always added. Empty text is sent as DBNull instead of an empty
            ' string, so the procedure always receives the full parameter set.
            If ArtOd <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Od", ArtOd))
            If ArtOd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Od", DBNull.Value))
            If ArtDo <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Do", ArtDo))
            If ArtDo = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Do", DBNull.Value))

            If Podg <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podg))
            If Podg = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))

            If Gr <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Gr))
            If Gr = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value))

            If Tarifa <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tar", Tarifa))
            If Tarifa = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tar", DBNull.Value))

            ' Convert.ToDateTime parses with the current culture. Text it cannot parse throws
            ' FormatException here, before the query runs.
            If DatDodOd <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@DatDodOd", Convert.ToDateTime(DatDodOd)))
            If DatDodOd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@DatDodOd", DBNull.Value))
            If DatDodDo <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@DatDodDo", Convert.ToDateTime(DatDodDo)))
            If DatDodDo = "" Then .Parameters.Add(New SqlClient.SqlParameter("@DatDodDo", DBNull.Value))

            If DatIzmOd <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@DatIzmOd", Convert.ToDateTime(DatIzmOd)))
            If DatIzmOd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@DatIzmOd", DBNull.Value))
            If DatIzmDo <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@DatIzmDo", Convert.ToDateTime(DatIzmDo)))
            If DatIzmDo = "" Then .Parameters.Add(New SqlClient.SqlParameter("@DatIzmDo", DBNull.Value))

            If Komint <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Kto", Komint))
            If Komint = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Kto", DBNull.Value))

            If Brand <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Drg", Konv.TxtVoInt16(Brand)))
            If Brand = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Drg", DBNull.Value))


            ' Labels are built in reader order, so the order the procedure returns for this value
            ' becomes the print order.
            .Parameters.Add(New SqlClient.SqlParameter("@Podred", "SIFRA"))

        End With

        Dim rdr As System.Data.SqlClient.SqlDataReader = cmd.ExecuteReader()

        ' Starting at -1 makes the first increment land on index 0. If no rows come back, or
        ' brEtik is below 1, aBr stays -1 and nothing is printed.
        Dim aBr As Integer = -1

        Dim i As Integer


        While rdr.Read
            'SE ODI BROJ PATI KOLKU SE ETIKETI
            For i = 1 To brEtik

                aBr += 1
                ' The array grows by one element per label. If it survives from an earlier run,
                ' Preserve keeps the old contents of the elements it retains, so only the members
                ' assigned below are refreshed.
                If KojTekstEtiketa Is Nothing Then
                    ReDim KojTekstEtiketa(aBr)
                Else
                    ReDim Preserve KojTekstEtiketa(aBr)
                End If

                With KojTekstEtiketa(aBr)
                    .bSif_art = Konv.ObjVoStr(rdr.Item("Sifra_Art")).Trim
                    .bSif_bar = Konv.ObjVoStr(rdr.Item("Nom")).Trim
                    .bImeart = UCase(Konv.ObjVoStr(rdr.Item("ImeArt"))).Trim
                    .bImeArt2 = UCase(Konv.ObjVoStr(rdr.Item("ImeArt2"))).Trim
                    ' ImaKomerc is the multiplier for the pack price further down.
                    .bImaKomerc = Konv.ObjVoDouble(rdr.Item("ImaKomerc"))
                    .bImaBroevi = Konv.ObjVoDouble(rdr.Item("ImaBroevi"))

                    .bDDVProc = Konv.ObjVoDouble(rdr.Item("ProcOsn"))

                    '*dp #neto #bruto

                    Dim bNeto As String
                    Dim bBruto As String

                    ' The "#0" format rounds weight to a whole number. For example, 250.4 becomes
                    ' "250" and 1.6 becomes "2".
                    bNeto = Format(Konv.ObjVoDouble(rdr.Item("Tezina")), "#0")
                    bBruto = Format(Konv.ObjVoDouble(rdr.Item("BTezina")), "#0")

                    ' The placeholders are matched case-sensitively. None of the inserted values
                    ' contain "*", so the order of the three replacements does not change the
                    ' result.
                    .bDeklArt = Replace(Konv.ObjVoStr(rdr.Item("DeklArt")).Trim, "*dp", sDatum)

                    .bDeklArt = Replace(.bDeklArt, "*neto", bNeto)
                    .bDeklArt = Replace(.bDeklArt, "*bruto", bBruto)

                    .bSlobTekstArt = SlobTekstArt
                    .bLinKup1 = SlobTekstKup1

                    ' If no branch matches, bCena, bCenaBezDDV and bCenaSoDDV are not assigned in
                    ' this pass. bCena keeps the raw unrounded value.
                    If dKojaCena = KojaCena.DogCena Then
                        .bCena = Konv.ObjVoDouble(rdr.Item("DogCena"))
                        ' Stored with VAT: 118.00 at 18% gives a net price of Round(118 / 1.18, 2)
                        ' = 100.00 and a gross price of 118.00. Stored net: 100.00 gives 118.00
                        ' with VAT. A rate of 0 makes both prices equal.
                        If bKoja = "D" Then
                            ' Math.Round rounds half to even by default, so an exact midpoint such
                            ' as 0.125 becomes 0.12.
                            .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(rdr.Item("DogCena")) / (1 + (.bDDVProc / 100)), 2)
                            .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(rdr.Item("DogCena")), 2)
                        Else
                            .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(rdr.Item("DogCena")), 2)
                            .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(rdr.Item("DogCena")) * (1 + (.bDDVProc / 100)), 2)
                        End If
                    ElseIf dKojaCena = KojaCena.MalCena Then
                        .bCena = Konv.ObjVoDouble(rdr.Item("MalCena"))
                        If bKoja = "D" Then
                            .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(rdr.Item("MalCena")) / (1 + (.bDDVProc / 100)), 2)
                            .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(rdr.Item("MalCena")), 2)
                        Else
                            .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(rdr.Item("MalCena")), 2)
                            .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(rdr.Item("MalCena")) * (1 + (.bDDVProc / 100)), 2)
                        End If
                    ElseIf dKojaCena = KojaCena.GotCena Then
                        .bCena = Konv.ObjVoDouble(rdr.Item("GotCena"))
                        If bKoja = "D" Then
                            .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(rdr.Item("GotCena")) / (1 + (.bDDVProc / 100)), 2)
                            .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(rdr.Item("GotCena")), 2)
                        Else
                            .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(rdr.Item("GotCena")), 2)
                            .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(rdr.Item("GotCena")) * (1 + (.bDDVProc / 100)), 2)
                        End If
                    ElseIf dKojaCena = KojaCena.SpeCena Then
                        .bCena = Konv.ObjVoDouble(rdr.Item("SpeCena"))
                        If bKoja = "D" Then
                            .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(rdr.Item("SpeCena")) / (1 + (.bDDVProc / 100)), 2)
                            .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(rdr.Item("SpeCena")), 2)
                        Else
                            .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(rdr.Item("SpeCena")), 2)
                            .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(rdr.Item("SpeCena")) * (1 + (.bDDVProc / 100)), 2)
                        End If

                    End If

                    ' The pack price multiplies the already rounded price with VAT. For example,
                    ' 50.00 × 12 = 600.00.
                    .bCenaPak = Math.Round(.bCenaSoDDV * .bImaKomerc, 2)

                    ' bMalCena and bDogCena are always stored with VAT, whichever price was
                    ' chosen. Each one uses its own column's flag, not bKoja.
                    If bDanokPoc = "D" Then
                        .bMalCena = Math.Round(Konv.ObjVoDouble(rdr.Item("MalCena")), 2)
                    Else
                        .bMalCena = Math.Round(Konv.ObjVoDouble(rdr.Item("MalCena")) * (1 + (.bDDVProc / 100)), 2)
                    End If

                    If bDanokDog = "D" Then
                        .bDogCena = Math.Round(Konv.ObjVoDouble(rdr.Item("DogCena")), 2)
                    Else
                        .bDogCena = Math.Round(Konv.ObjVoDouble(rdr.Item("DogCena")) * (1 + (.bDDVProc / 100)), 2)
                    End If

                    ' The check comes after the current copy is filled, so that copy is kept. Exit
                    ' For leaves only the copy loop. The While loop goes on to the next row, which
                    ' again gets its first copy before this check.
                    If bVoForm.SakaPrekin Then
                        Exit For
                    End If
                End With
            Next
        End While
        ' The reader must be closed before cn can run another command, unless the connection
        ' allows multiple active result sets.
        rdr.Close()


        ' Printing is started only when at least one label entry exists.
        If aBr >= 0 Then PecatiOpst(1)
    End Sub

End Class
