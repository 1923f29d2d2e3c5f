Imports System.Data.SqlClient
Imports System.Drawing.Printing
Partial Public Class PecEtik2  'Form
    Inherits System.Windows.Forms.Form
    Private pd As PrintDocument = New PrintDocument
    Private ProcitajKonfig As Zemi = New Zemi
    ''' <summary>
    ''' Each row holds seven integers, and its first item equals its own position, 0 to 102. The
    ''' aStart rows below continue that numbering with 103, 104 and 105.
    ''' </summary>
    Private aSiteCode()() As Integer = New Integer(102)() {New Integer() {0, 1, 2, 4, 2, 8, 2}, New Integer() {1, 1, 2, 5, 2, 8, 2}, New Integer() {2, 1, 2, 5, 2, 9, 2}, New Integer() {3, 1, 1, 4, 1, 7, 2}, New Integer() {4, 1, 1, 4, 1, 8, 2}, New Integer() {5, 1, 1, 5, 1, 8, 2}, New Integer() {6, 1, 1, 4, 2, 8, 1}, New Integer() {7, 1, 1, 4, 2, 9, 1}, New Integer() {8, 1, 1, 5, 2, 9, 1}, New Integer() {9, 1, 2, 5, 1, 8, 1}, New Integer() {10, 1, 2, 5, 1, 9, 1}, New Integer() {11, 1, 2, 6, 1, 9, 1}, New Integer() {12, 1, 1, 3, 2, 7, 3}, New Integer() {13, 1, 1, 4, 2, 7, 3}, New Integer() {14, 1, 1, 4, 2, 8, 3}, New Integer() {15, 1, 1, 3, 3, 8, 2}, New Integer() {16, 1, 1, 4, 3, 8, 2}, New Integer() {17, 1, 1, 4, 3, 9, 2}, New Integer() {18, 1, 2, 5, 3, 10, 1}, New Integer() {19, 1, 2, 5, 1, 7, 3}, New Integer() {20, 1, 2, 5, 1, 8, 3}, New Integer() {21, 1, 2, 4, 3, 9, 1}, New Integer() {22, 1, 2, 5, 3, 9, 1}, New Integer() {23, 1, 3, 5, 2, 8, 3}, New Integer() {24, 1, 3, 5, 1, 8, 2}, New Integer() {25, 1, 3, 6, 1, 8, 2}, New Integer() {26, 1, 3, 6, 1, 9, 2}, New Integer() {27, 1, 3, 5, 2, 9, 1}, New Integer() {28, 1, 3, 6, 2, 9, 1}, New Integer() {29, 1, 3, 6, 2, 10, 1}, New Integer() {30, 1, 2, 4, 2, 7, 2}, New Integer() {31, 1, 2, 4, 2, 9, 2}, New Integer() {32, 1, 2, 6, 2, 9, 2}, New Integer() {33, 1, 1, 3, 1, 7, 2}, New Integer() {34, 1, 1, 5, 1, 7, 2}, New Integer() {35, 1, 1, 5, 1, 9, 2}, New Integer() {36, 1, 1, 3, 2, 8, 1}, New Integer() {37, 1, 1, 5, 2, 8, 1}, New Integer() {38, 1, 1, 5, 2, 10, 1}, New Integer() {39, 1, 2, 4, 1, 8, 1}, New Integer() {40, 1, 2, 6, 1, 8, 1}, New Integer() {41, 1, 2, 6, 1, 10, 1}, New Integer() {42, 1, 1, 3, 2, 6, 3}, New Integer() {43, 1, 1, 3, 2, 8, 3}, New Integer() {44, 1, 1, 5, 2, 8, 3}, New Integer() {45, 1, 1, 3, 3, 7, 2}, New Integer() {46, 1, 1, 3, 3, 9, 2}, New Integer() {47, 1, 1, 5, 3, 9, 2}, New Integer() {48, 1, 3, 5, 3, 9, 2}, New Integer() {49, 1, 2, 4, 1, 8, 3}, New Integer() {50, 1, 2, 6, 1, 8, 3}, New Integer() {51, 1, 2, 4, 3, 8, 1}, New Integer() {52, 1, 2, 4, 3, 10, 1}, New Integer() {53, 1, 2, 4, 3, 8, 3}, New Integer() {54, 1, 3, 5, 1, 7, 2}, New Integer() {55, 1, 3, 5, 1, 9, 2}, New Integer() {56, 1, 3, 7, 1, 9, 2}, New Integer() {57, 1, 3, 5, 2, 8, 1}, New Integer() {58, 1, 3, 5, 2, 10, 1}, New Integer() {59, 1, 3, 7, 2, 10, 1}, New Integer() {60, 1, 3, 5, 4, 10, 1}, New Integer() {61, 1, 2, 5, 1, 10, 1}, New Integer() {62, 1, 4, 8, 1, 10, 1}, New Integer() {63, 1, 1, 3, 1, 6, 2}, New Integer() {64, 1, 1, 3, 1, 8, 2}, New Integer() {65, 1, 1, 4, 1, 6, 2}, New Integer() {66, 1, 1, 4, 1, 9, 2}, New Integer() {67, 1, 1, 6, 1, 8, 2}, New Integer() {68, 1, 1, 6, 1, 9, 2}, New Integer() {69, 1, 1, 3, 2, 7, 1}, New Integer() {70, 1, 1, 3, 2, 9, 1}, New Integer() {71, 1, 1, 4, 2, 7, 1}, New Integer() {72, 1, 1, 4, 2, 10, 1}, New Integer() {73, 1, 1, 6, 2, 9, 1}, New Integer() {74, 1, 1, 6, 2, 10, 1}, New Integer() {75, 1, 2, 7, 1, 10, 1}, New Integer() {76, 1, 2, 5, 1, 7, 1}, New Integer() {77, 1, 4, 6, 3, 10, 1}, New Integer() {78, 1, 2, 7, 1, 9, 1}, New Integer() {79, 1, 1, 5, 4, 10, 1}, New Integer() {80, 1, 1, 3, 1, 6, 4}, New Integer() {81, 1, 1, 4, 1, 6, 4}, New Integer() {82, 1, 1, 4, 1, 7, 4}, New Integer() {83, 1, 1, 3, 4, 9, 1}, New Integer() {84, 1, 1, 4, 4, 9, 1}, New Integer() {85, 1, 1, 4, 4, 10, 1}, New Integer() {86, 1, 4, 6, 1, 9, 1}, New Integer() {87, 1, 4, 7, 1, 9, 1}, New Integer() {88, 1, 4, 7, 1, 10, 1}, New Integer() {89, 1, 2, 4, 2, 7, 4}, New Integer() {90, 1, 2, 4, 4, 9, 2}, New Integer() {91, 1, 4, 6, 2, 9, 2}, New Integer() {92, 1, 1, 3, 1, 5, 4}, New Integer() {93, 1, 1, 3, 1, 7, 4}, New Integer() {94, 1, 1, 5, 1, 7, 4}, New Integer() {95, 1, 1, 3, 4, 8, 1}, New Integer() {96, 1, 1, 3, 4, 10, 1}, New Integer() {97, 1, 4, 6, 1, 8, 1}, New Integer() {98, 1, 4, 6, 1, 10, 1}, New Integer() {99, 1, 1, 3, 3, 7, 4}, New Integer() {100, 1, 1, 3, 4, 8, 3}, New Integer() {101, 1, 3, 5, 1, 7, 4}, New Integer() {102, 1, 4, 6, 1, 8, 3}}
    Private aStartA() As Integer = New Integer() {103, 1, 2, 4, 1, 9, 1}
    Private aStartB() As Integer = New Integer() {104, 1, 2, 4, 1, 7, 1}
    Private aStartC() As Integer = New Integer() {105, 1, 2, 4, 1, 7, 3}
    Private aStop() As Integer = New Integer() {0, 1, 2, 6, 3, 10, 1}
    Private aTerm() As Integer = New Integer() {0, 1, 2, 0, 0, 0, 0}
    Private aShiftB() As Integer = New Integer() {100, 1, 1, 3, 4, 8, 3}
    Private aShiftC() As Integer = New Integer() {99, 1, 1, 3, 3, 7, 4}
    ''' <summary>
    ''' Each of these tables has ten 7-character entries, one per index 0 to 9.
    ''' </summary>
    Dim LeftHand_Odd() As String = New String(9) {"0001101", "0011001", "0010011", "0111101", "0100011", "0110001", "0101111", "0111011", "0110111", "0001011"}
    Dim LeftHand_Even() As String = New String(9) {"0100111", "0110011", "0011011", "0100001", "0011101", "0111001", "0000101", "0010001", "0001001", "0010111"}
    Dim Right_Hand() As String = New String(9) {"1110010", "1100110", "1101100", "1000010", "1011100", "1001110", "1010000", "1000100", "1001000", "1110100"}
    Dim Parity() As String = New String(9) {"OOOOOO", "OOEOEE", "OOEEOE", "OOEEEO", "OEOOEE", "OEEOOE", "OEEEOO", "OEOEOE", "OEOEEO", "OEEOEO"}
    Private sKarakteri As String = " !" & Chr(34) & "#$%&'()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~"
    ''' <summary>
    ''' There are 106 entries, indexed 0 to 105, and each is 11 characters long.
    ''' </summary>
    Dim Code_B() As String = New String(105) {"11011001100", "11001101100", "11001100110", "10010011000", "10010001100", "10001001100", "10011001000", "10011000100", "10001100100", "11001001000", "11001000100", "11000100100", "10110011100", "10011011100", "10011001110", "10111001100", "10011101100", "10011100110", "11001110010", "11001011100", "11001001110", "11011100100", "11001110100", "11101101110", "11101001100", "11100101100", "11100100110", "11101100100", "11100110100", "11100110010", "11011011000", "11011000110", "11000110110", "10100011000", "10001011000", "10001000110", "10110001000", "10001101000", "10001100010", "11010001000", "11000101000", "11000100010", "10110111000", "10110001110", "10001101110", "10111011000", "10111000110", "10001110110", "11101110110", "11010001110", "11000101110", "11011101000", "11011100010", "11011101110", "11101011000", "11101000110", "11100010110", "11101101000", "11101100010", "11100011010", "11101111010", "11001000010", "11110001010", "10100110000", "10100001100", "10010110000", "10010000110", "10000101100", "10000100110", "10110010000", "10110000100", "10011010000", "10011000010", "10000110100", "10000110010", "11000010010", "11001010000", "11110111010", "11000010100", "10001111010", "10100111100", "10010111100", "10010011110", "10111100100", "10011110100", "10011110010", "11110100100", "11110010100", "11110010010", "11011011110", "11011110110", "11110110110", "10101111000", "10100011110", "10001011110", "10111101000", "10111100010", "11110101000", "11110100010", "10111011110", "10111101110", "11101011110", "11110101110", "11010000100", "11010010000", "11010011100"}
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
    Private bStampacCombo As String = ""
Public Sub New(ByVal VoForma As EkranOpst, ByVal SifOrgEd As String, ByVal SifraDok As String, ByVal BrojDok As String, _
               ByVal SifraPrim As String, ByVal LMarg As Integer, _
               ByVal brEtik As Integer, ByVal sKojaEtiketa As String, ByVal KolicPoDok As DaNe, ByVal PecCeni As DaNe, ByVal PecIme As DaNe, ByVal PecBarKod As DaNe, ByVal SlTxt As String, ByVal dKojaCena As KojaCena, ByVal RbrOd As String, ByVal RbrDo As String, ByVal SifArtKakoBarKod As DaNe)
    MyBase.New()

    Dim ImeProc As String = "sp_StavkiPoDok"
    ' Each check leaves the constructor early. The form still exists, but no data is read and
    ' nothing is printed. When this first check fails, bVoForm has not been set yet.
    If SifOrgEd = "" Then Call Msg.Por("VnOrgEd") : Exit Sub
    bVoForm = VoForma
    If SifraDok = "" Then Call Msg.Por("VnTipDok") : Exit Sub
    If BrojDok = "" Then Call Msg.Por("VnBrDok") : Exit Sub
    Dim oldCommand As SqlCommand

    Dim CenaSoDDV As String
    Dim DogCenaSoDDV As String
    Dim DaliSePresmetuva As String = "N"
    CenaSoDDV = TekParam.Cena2SoDanok.ToString.Trim
    DogCenaSoDDV = TekParam.Cena1SoDanok.ToString.Trim
    ' For the chosen price type, "D" means the stored price already includes VAT, so VAT is
    ' divided out of it. Otherwise VAT is added on top. Osnovna is not handled here and leaves
    ' this at "N". The Osnovna branch below uses the per-row DanMagCena flag instead.
    If KojaCena.DogCena = dKojaCena Then

        DaliSePresmetuva = TekParam.Cena1SoDanok.ToString.Trim

    ElseIf KojaCena.MalCena = dKojaCena Then

        DaliSePresmetuva = TekParam.Cena2SoDanok.ToString.Trim

    ElseIf KojaCena.GotCena = dKojaCena Then

        DaliSePresmetuva = TekParam.Cena3SoDanok.ToString.Trim

    ElseIf KojaCena.SpeCena = dKojaCena Then

        DaliSePresmetuva = TekParam.CenaSpeSoDanok.ToString.Trim

    End If

    ' The range is inclusive at both ends, and every row is still read from the procedure and
    ' filtered here. A zero upper bound becomes a very large number, so the range then has no
    ' upper limit.
    Dim RbrOdNum As Long = Konv.ObjVoInt64(RbrOd)
    Dim RbrDoNum As Long = Konv.ObjVoInt64(RbrDo)
    If RbrDoNum = 0 Then RbrDoNum = 999999999999999


    oldCommand = New SqlCommand
    With oldCommand
        .Connection = cn
        .CommandType = CommandType.StoredProcedure
        .CommandText = ImeProc
        .Parameters.Clear()
        .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.TxtVoInt16(SifOrgEd)))
        .Parameters.Add(New SqlParameter("@Sifra_Dok", Konv.TxtVoInt16(SifraDok)))
        .Parameters.Add(New SqlParameter("@Broj_Dok", Konv.TxtVoInt(BrojDok)))
        ' An empty recipient code is sent as SQL NULL rather than converted.
        If SifraPrim = "" Then
            .Parameters.Add(New SqlParameter("@Sifra_Prim", System.DBNull.Value))
        Else
            .Parameters.Add(New SqlParameter("@Sifra_Prim", Konv.TxtVoInt16(SifraPrim)))
        End If
        ' @Imadodatna is always sent as NULL.
        .Parameters.Add(New SqlParameter("@Imadodatna", System.DBNull.Value))
    End With
    ' The reader uses the shared connection cn, which must already be open here.
    Dim dr As SqlDataReader = oldCommand.ExecuteReader

    Dim iReadCount As Integer = -1
    Dim CurrRbr As Long
    While dr.Read
        CurrRbr = Konv.ObjVoInt64(dr.Item("Rbr"))
        If CurrRbr >= RbrOdNum AndAlso CurrRbr <= RbrDoNum Then
            ' Abs makes a negative quantity print the same number of labels as a positive one, so
            ' -5.00 gives 5. Any quantity below 1, including 0.3, is raised to 1.
            Dim Kolic As Decimal = Math.Abs(Konv.ObjVoDec(dr.Item("Kolic")))

            'KojaKolic zema vo predvid dal kolicinata vo DDS e predmet na pecatenje na etiketi
            If Kolic < 1 OrElse KolicPoDok = DaNe.Ne Then Kolic = 1
            '!!! vo zavisnost kolku etiketi za sekoja stavka treba da se staapat
            'zemi ja vistinskata vrednost na kolicinata vo DDS pr -5.00 ; 5,00
            Kolic = Kolic * brEtik

            ' Kolic is Decimal, so a fractional count is cut down by the loop. For example,
            ' quantity 2.5 with brEtik 3 gives 7.5, and the loop prints 7 labels. A brEtik of 0
            ' gives no labels for the line at all.
            For i123 As Decimal = 1 To Kolic
                ' The array grows by one element per label, so element m is always the newest
                ' label. The array ends sized to exactly the number of labels built.
                iReadCount += 1
                If KojTekstEtiketa Is Nothing Then
                    ' The first label allocates the array. Later labels keep earlier entries
                    ' through Preserve.
                    ReDim KojTekstEtiketa(iReadCount)
                Else
                    ReDim Preserve KojTekstEtiketa(iReadCount)
                End If

                Dim m As Integer = iReadCount
                KojTekstEtiketa(m).bSif_art = (Konv.ObjVoStr(dr.Item("Sifra_Art")).Trim)
                KojTekstEtiketa(m).bSif_bar = (Konv.ObjVoStr(dr.Item("Nomen")).Trim)

                If KojTekstEtiketa(m).bSif_bar = "" Then KojTekstEtiketa(m).bSif_bar = KojTekstEtiketa(m).bSif_art
                ' This overrides the fallback above. The article code becomes the barcode only
                ' when SifArtKakoBarKod is Da; otherwise Nomen is taken as is.
                If SifArtKakoBarKod = DaNe.Da Then
                    'ne zema nomen tuku svojata SifArt - od clean, za slucaj kaj nas sekoja stavka
                    'ima ista barkod-sifra (sifart) kako sto bese od najavata dadena i od clean
                    KojTekstEtiketa(m).bSif_bar = KojTekstEtiketa(m).bSif_art
                Else
                    KojTekstEtiketa(m).bSif_bar = (Konv.ObjVoStr(dr.Item("Nomen")).Trim)
                End If
                ' Names are upper-cased and trimmed before printing, so the label text never
                ' depends on the stored case.
                KojTekstEtiketa(m).bImeart = UCase(Konv.ObjVoStr(dr.Item("ImeArt"))).Trim
                KojTekstEtiketa(m).bImeArt2 = UCase(Konv.ObjVoStr(dr.Item("ImeArt2"))).Trim
                KojTekstEtiketa(m).bImaKomerc = (Konv.ObjVoDouble(dr.Item("ImaKomerc")))
                KojTekstEtiketa(m).bDDVProc = (Konv.ObjVoDouble(dr.Item("ProcOsn")))

                If PecCeni = DaNe.Da Then
                    If KojaCena.Osnovna = dKojaCena Then
                        KojTekstEtiketa(m).bCena = (Konv.ObjVoDouble(dr.Item("MagCena")))

                        If Konv.ObjVoStr(dr.Item("DanMagCena")) = "D" Then

                            ' The stored price includes VAT, so the net price is derived from it.
                            ' For example, 118.00 at 18 % gives 118 / 1.18 = 100.00.
                            KojTekstEtiketa(m).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(dr.Item("MagCena")) / (1 + KojTekstEtiketa(m).bDDVProc / 100), 2)
                            KojTekstEtiketa(m).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(dr.Item("MagCena")), 2)
                        Else
                            KojTekstEtiketa(m).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(dr.Item("MagCena")), 2)
                            ' The stored price is net, so VAT is added. For example, 100.00 at 18
                            ' % gives 118.00.
                            KojTekstEtiketa(m).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(dr.Item("MagCena")) * (1 + KojTekstEtiketa(m).bDDVProc / 100), 2)
                        End If

                    ElseIf KojaCena.DogCena = dKojaCena Then
                        KojTekstEtiketa(m).bCena = (Konv.ObjVoDouble(dr.Item("DogCena")))
                        If DaliSePresmetuva = "D" Then

                            KojTekstEtiketa(m).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(dr.Item("DogCena")) / (1 + KojTekstEtiketa(m).bDDVProc / 100), 2)
                            KojTekstEtiketa(m).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(dr.Item("DogCena")), 2)
                        Else
                            KojTekstEtiketa(m).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(dr.Item("DogCena")), 2)
                            KojTekstEtiketa(m).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(dr.Item("DogCena")) * (1 + KojTekstEtiketa(m).bDDVProc / 100), 2)
                        End If

                    ElseIf KojaCena.MalCena = dKojaCena Then
                        KojTekstEtiketa(m).bCena = (Konv.ObjVoDouble(dr.Item("MalCena")))
                        If DaliSePresmetuva = "D" Then
                            KojTekstEtiketa(m).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(dr.Item("MalCena")) / (1 + KojTekstEtiketa(m).bDDVProc / 100), 2)
                            KojTekstEtiketa(m).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(dr.Item("MalCena")), 2)
                        Else
                            KojTekstEtiketa(m).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(dr.Item("MalCena")), 2)
                            KojTekstEtiketa(m).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(dr.Item("MalCena")) * (1 + KojTekstEtiketa(m).bDDVProc / 100), 2)
                        End If

                    ElseIf KojaCena.GotCena = dKojaCena Then
                        KojTekstEtiketa(m).bCena = (Konv.ObjVoDouble(dr.Item("GotCena")))
                        If DaliSePresmetuva = "D" Then
                            KojTekstEtiketa(m).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(dr.Item("GotCena")) / (1 + KojTekstEtiketa(m).bDDVProc / 100), 2)
                            KojTekstEtiketa(m).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(dr.Item("GotCena")), 2)
                        Else
                            KojTekstEtiketa(m).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(dr.Item("GotCena")), 2)
                            KojTekstEtiketa(m).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(dr.Item("GotCena")) * (1 + KojTekstEtiketa(m).bDDVProc / 100), 2)
                        End If

                    ElseIf KojaCena.SpeCena = dKojaCena Then
                        KojTekstEtiketa(m).bCena = (Konv.ObjVoDouble(dr.Item("SpeCena")))
                        If DaliSePresmetuva = "D" Then
                            KojTekstEtiketa(m).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(dr.Item("SpeCena")) / (1 + KojTekstEtiketa(m).bDDVProc / 100), 2)
                            KojTekstEtiketa(m).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(dr.Item("SpeCena")), 2)
                        Else
                            KojTekstEtiketa(m).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(dr.Item("SpeCena")), 2)
                            KojTekstEtiketa(m).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(dr.Item("SpeCena")) * (1 + KojTekstEtiketa(m).bDDVProc / 100), 2)
                        End If

                    End If
                    ' This is the pack price: the VAT-inclusive price times ImaKomerc. For
                    ' example, 118.00 × 6 = 708.00. It always follows bCenaSoDDV of the price type
                    ' that was chosen.
                    KojTekstEtiketa(m).bCenaPak = Math.Round(KojTekstEtiketa(m).bCenaSoDDV * KojTekstEtiketa(m).bImaKomerc, 2)
                    ' bMalCena and bDogCena are always filled with VAT included, whichever price
                    ' type was chosen. They use the Cena2 and Cena1 flags read at the start.
                    If CenaSoDDV = "D" Then
                        KojTekstEtiketa(m).bMalCena = Math.Round(Konv.ObjVoDouble(dr.Item("MalCena")), 2)
                    Else
                        KojTekstEtiketa(m).bMalCena = Math.Round(Konv.ObjVoDouble(dr.Item("MalCena")) * (1 + KojTekstEtiketa(m).bDDVProc / 100), 2)
                    End If
                    If DogCenaSoDDV = "D" Then
                        KojTekstEtiketa(m).bDogCena = Math.Round(Konv.ObjVoDouble(dr.Item("DogCena")), 2)
                    Else
                        KojTekstEtiketa(m).bDogCena = Math.Round(Konv.ObjVoDouble(dr.Item("DogCena")) * (1 + KojTekstEtiketa(m).bDDVProc / 100), 2)
                    End If

                Else
                    ' When prices are not printed, only bCena is set here. The other price fields
                    ' are not assigned for this label.
                    KojTekstEtiketa(m).bCena = 0
                End If
                If bVoForm.SakaPrekin Then
                    ' Exit While leaves both this label loop and the reader loop, so a cancel
                    ' stops reading at once. The labels built so far are still printed below,
                    ' because iReadCount is already 0 or more.
                    Exit While
                End If
            Next
        End If

    End While
    ' The reader is closed before printing starts. Without MARS, a connection cannot run another
    ' command while a reader is open on it.
    dr.Close()
    ' Printing starts only if at least one label was built. An empty document, or a range with no
    ' rows, prints nothing.
    If iReadCount >= 0 Then
        PecatiOpst(1)
    End If
End Sub


End Class
