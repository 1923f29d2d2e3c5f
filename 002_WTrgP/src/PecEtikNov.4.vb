Imports System.Runtime.InteropServices
Imports System.Globalization.CultureInfo
Imports System.Data.SqlClient
Imports System.Drawing.Printing


Partial Public Class PecEtikNov
  Inherits System.Windows.Forms.Form

  Dim pd As New System.Drawing.Printing.PrintDocument

  ''' <summary>
  ''' Lookup table of 103 rows with seven integers each. The first integer of every row equals the
  ''' row's own index, 0 to 102, so a row can be fetched directly by that value. Keep the rows in
  ''' order and do not insert or remove any.
  ''' </summary>
  Dim aSiteCode As Integer()() = {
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
  ''' The four tables below are EAN-13 digit patterns. Each of the first three holds ten 7-character
  ''' bar/space strings, one per digit 0 to 9. Parity holds ten 6-letter O/E strings that choose
  ''' between the odd and even left-hand sets.
  ''' </summary>
  Dim LeftHand_Odd As String() = {"0001101", "0011001", "0010011", "0111101", "0100011", "0110001", "0101111", "0111011", "0110111", "0001011"}
  Dim LeftHand_Even As String() = {"0100111", "0110011", "0011011", "0100001", "0011101", "0111001", "0000101", "0010001", "0001001", "0010111"}
  Dim Right_Hand As String() = {"1110010", "1100110", "1101100", "1000010", "1011100", "1001110", "1010000", "1000100", "1001000", "1110100"}
  Dim Parity As String() = {"OOOOOO", "OOEOEE", "OOEEOE", "OOEEEO", "OEOOEE", "OEEOOE", "OEEEOO", "OEOEOE", "OEOEEO", "OEEOEO"}

  ''' <summary>
  ''' Printable characters from space through tilde, in ascending character-code order, so a
  ''' character's position here is its code minus 32. For example, "0" is at index 16 and "A" is at
  ''' index 33.
  ''' </summary>
  Dim sKarakteri As String = " !""#$%&'()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~"

  ''' <summary>
  ''' One 11-character bar/space pattern per Code 128 value, indexed in the same order as the
  ''' values.
  ''' </summary>
  Dim Code_B As String() = {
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
  ''' Printer name used unless another one is configured.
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
  ''' Loads one label entry per article row and copy from sp_lanvenex_zaliha_oe for the given unit and
  ''' filters, then starts printing. Nothing prints when the unit code is empty or when no rows come
  ''' back. The shared connection cn must already be open.
  ''' </summary>
  Public Sub New(ByVal VoForma As EkranOpst, ByVal SifOrgEd As String, ByVal KoiArtikli As KojaZaliha, ByVal ArtikalOd As String, ByVal ArtikalDo As String, ByVal Komintent As String,
                ByVal Podreduv As Podreduvanje, ByVal Grupa As String, ByVal Podgrupa As String, ByVal Lokacija As String, ByVal brEtik As Integer, ByVal ImeFajl As String,
                 ByVal PocnuvaSo As DaNe, ByVal KolkuMesta As String, ByVal dKojaCena As KojaCena, ByVal BrEtikPoZaliha As DaNe, ByVal CeniOdKasa As DaNe, ByVal dKojaCenaSt As KojaCena, ByVal StariCeniOdKasa As DaNe,
          ByVal ImePrinter As String, ByVal wSifKup As String, ByVal wSifObj As String, ByVal wKurs As Decimal)

    Dim Vlez As Integer
    Dim Izlez As Integer
    Dim KolMes As Integer

    Dim CmCena1Wr As String
    Dim CmCena1WrSt As String
    Dim CmCena2WrSt As String
    Dim CmCena3WrSt As String

    Dim myCommand2 As System.Data.SqlClient.SqlCommand
    Dim myReader2 As System.Data.SqlClient.SqlDataReader

    Dim ImeProc As String = "sp_lanvenex_zaliha_oe"
    Dim Podreduvanje As String = "S"
    Dim CmCena2Wr As String = TekParam.Cena2SoDanok.ToString.Trim
    Dim CmCena3Wr As String = TekParam.Cena1SoDanok.ToString.Trim
    Dim CmCena1So As String = TekParam.ZemiStr("PecAltIme")

    ' Stored before the unit check, so the rate is kept even when the constructor returns early.
    Kurs = wKurs

    ' Returns before any query runs, so no label entries are built and PecatiOpst is not called.
    If SifOrgEd = "" Then
      Msg.Por("VnOrgEd")
      Exit Sub
    End If

    ' The partner code and the object code are joined with a hyphen. An empty object code still
    ' leaves the trailing "-".
    bSifKup = wSifKup & "-" & Konv.ObjVoStr(wSifObj)

    ' An empty upper bound turns the range into a single article, the lower bound. If both bounds
    ' are empty, both are sent as NULL.
    If ArtikalDo.Trim = "" Then
      ArtikalDo = ArtikalOd
    End If

    ' bVoForm must be set before the read loop, because the loop calls SakaPrekin on it for every
    ' copy.
    bImeFajl = ImeFajl
    bImePrinter = ImePrinter
    bVoForm = VoForma

    Podreduvanje = "S"

    ' KoiArt stays Nothing when KoiArtikli is none of the three listed values.
    Dim KoiArt As String
    If KoiArtikli = KojaZaliha.NeNula Then
      KoiArt = "S"
    ElseIf KoiArtikli = KojaZaliha.Negativni Then
      KoiArt = "N"
    ElseIf KoiArtikli = KojaZaliha.Pozitivni Then
      KoiArt = "P"
    End If

    ' "N" is the fallback when the chosen price has no tax-included flag of its own. Osnovna is
    ' not mapped here, because that price takes its flag from each row's DanCena column instead.
    CmCena1Wr = "N"
    If dKojaCena = KojaCena.DogCena Then
      CmCena1Wr = TekParam.Cena1SoDanok.ToString.Trim
    ElseIf dKojaCena = KojaCena.MalCena Then
      CmCena1Wr = TekParam.Cena2SoDanok.ToString.Trim
    ElseIf dKojaCena = KojaCena.GotCena Then
      CmCena1Wr = TekParam.Cena3SoDanok.ToString.Trim
    ElseIf dKojaCena = KojaCena.SpeCena Then
      CmCena1Wr = TekParam.CenaSpeSoDanok.ToString.Trim
    End If

    ' Old retail and old contract prices use the same tax-included flags as the current ones.
    CmCena2WrSt = TekParam.Cena2SoDanok.ToString.Trim
    CmCena3WrSt = TekParam.Cena1SoDanok.ToString.Trim

    CmCena1WrSt = "N"
    If dKojaCenaSt = KojaCena.DogCena Then
      CmCena1WrSt = TekParam.Cena1SoDanok.ToString.Trim
    ElseIf dKojaCenaSt = KojaCena.MalCena Then
      CmCena1WrSt = TekParam.Cena2SoDanok.ToString.Trim
    ElseIf dKojaCenaSt = KojaCena.GotCena Then
      CmCena1WrSt = TekParam.Cena3SoDanok.ToString.Trim
    ElseIf dKojaCenaSt = KojaCena.SpeCena Then
      CmCena1WrSt = TekParam.CenaSpeSoDanok.ToString.Trim
    End If

    myCommand2 = New System.Data.SqlClient.SqlCommand
    With myCommand2
      .Connection = cn
      .CommandType = CommandType.StoredProcedure
      .CommandText = ImeProc
      .Parameters.Clear()
      .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(SifOrgEd)))
      ' In VB, comparing a Nothing string with "" gives True, so an unset KoiArt is sent as NULL.
      If KoiArt = "" Then
        .Parameters.Add(New SqlParameter("@Koi_Artikli", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Koi_Artikli", KoiArt))
      End If


      .Parameters.Add(New SqlParameter("@Tip_Podr", Podreduvanje))
      If ArtikalOd = "" Then
        .Parameters.Add(New SqlParameter("@Sifra_Od", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Sifra_Od", ArtikalOd))
      End If

      If ArtikalDo = "" Then
        .Parameters.Add(New SqlParameter("@Sifra_Do", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Sifra_Do", ArtikalDo))
      End If

      If Komintent = "" Then
        .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Kto", Komintent))
      End If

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

      ' Subgroups are always included, whatever the caller passed.
      .Parameters.Add(New SqlParameter("@SoPodgrupi", "D"))

      .Parameters.Add(New SqlParameter("@PocnuvaSo", "D"))
      .Parameters.Add(New SqlParameter("@KolkuMesta", KolkuMesta))

      If Lokacija = "" Then
        .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Lokacija", Lokacija))
      End If


    End With
    ' The reader keeps the connection busy until the Close call after the loop.
    myReader2 = myCommand2.ExecuteReader()

    Dim Indeks As Integer
    Indeks = -1
    ' _110x29 counts the copies of the current article. _110x301 holds the index of the entry
    ' being filled.
    Dim _110x29 As Integer
    Dim _110x301 As Integer


    Do While myReader2.Read()
      If BrEtikPoZaliha = DaNe.Da Then
        Vlez = Konv.ObjVoInt(myReader2("Vlez"))
        Izlez = Konv.ObjVoInt(myReader2("Izlez"))
        KolMes = Vlez - Izlez
        If KolMes > 0 AndAlso KolMes < 32000 Then
        End If
      End If


      ' Each article row gets brEtik identical entries. When brEtik is zero or negative, the row
      ' adds none.
      For _110x29 = 1 To brEtik

        Indeks = Indeks + 1
        If KojTekstEtiketa Is Nothing Then
          ' Indeks starts at -1, so the first copy writes index 0. If an array is left over from
          ' an earlier call, this resize cuts it to the new count rather than appending to it.
          ReDim KojTekstEtiketa(Indeks)
        Else
          ReDim Preserve KojTekstEtiketa(Indeks)
        End If
        _110x301 = Indeks
        KojTekstEtiketa(_110x301).bSif_art = Konv.ObjVoStr(myReader2("Sifra_Art")).Trim
        ' Barcode source: firm TAC always uses the article code, and BIL uses Nomen with a
        ' fallback to the article code. Every other firm uses Nomen even when it is empty.
        If TekParam.KojaFirma = "TAC" Then
          KojTekstEtiketa(_110x301).bSif_bar = KojTekstEtiketa(_110x301).bSif_art
        ElseIf TekParam.KojaFirma = "BIL" Then
          KojTekstEtiketa(_110x301).bSif_bar = Konv.ObjVoStr(myReader2("Nomen")).Trim
          If KojTekstEtiketa(_110x301).bSif_bar = "" Then
            KojTekstEtiketa(_110x301).bSif_bar = KojTekstEtiketa(_110x301).bSif_art
          End If
        Else
          KojTekstEtiketa(_110x301).bSif_bar = Konv.ObjVoStr(myReader2("Nomen")).Trim
        End If

        KojTekstEtiketa(_110x301).bImeart = UCase(Konv.ObjVoStr(myReader2("ImeArt"))).Trim
        KojTekstEtiketa(_110x301).bImeArt2 = UCase(Konv.ObjVoStr(myReader2("ImeArt2"))).Trim
        KojTekstEtiketa(_110x301).bImaKomerc = Konv.ObjVoDouble(myReader2("ImaKomerc"))
        KojTekstEtiketa(_110x301).bImaBroevi = Konv.ObjVoDouble(myReader2("ImaBroevi"))
        KojTekstEtiketa(_110x301).bDDVProc = Konv.ObjVoDouble(myReader2("ProcOsn"))
        KojTekstEtiketa(_110x301).bDeklArt = Konv.ObjVoStr(myReader2("DeklArt")).Trim
        KojTekstEtiketa(_110x301).bAltImeArt = Konv.ObjVoStr(myReader2("Alt_ime")).Trim
        KojTekstEtiketa(_110x301).bImePodg = Konv.ObjVoStr(myReader2("Ime_Podg")).Trim
        KojTekstEtiketa(_110x301).bAltIme2 = Konv.ObjVoStr(myReader2("Alt_ime2")).Trim
        KojTekstEtiketa(_110x301).bIme_3 = Konv.ObjVoStr(myReader2("Ime_3")).Trim
        KojTekstEtiketa(_110x301).bIme_4 = Konv.ObjVoStr(myReader2("Ime_4")).Trim
        KojTekstEtiketa(_110x301).bTekst = ""
        KojTekstEtiketa(_110x301).bRokTraDen = Konv.ObjVoInt(myReader2("RokTraDen"))
        KojTekstEtiketa(_110x301).bVoPDA = Konv.ObjVoStr(myReader2("VoPDA")).Trim

        ' The PecAltIme setting picks the extra text. "3" or "4" uses one name, and "34" or "43"
        ' joins both with two spaces in the order given. "3/4" only uppercases both names and
        ' leaves bTekst empty. Any other value also leaves bTekst empty.
        If CmCena1So = "3" Then
          KojTekstEtiketa(_110x301).bTekst = UCase(KojTekstEtiketa(_110x301).bIme_3)
        ElseIf CmCena1So = "4" Then
          KojTekstEtiketa(_110x301).bTekst = UCase(KojTekstEtiketa(_110x301).bIme_4)
        ElseIf CmCena1So = "3/4" Then
          KojTekstEtiketa(_110x301).bIme_3 = UCase(KojTekstEtiketa(_110x301).bIme_3)
          KojTekstEtiketa(_110x301).bIme_4 = UCase(KojTekstEtiketa(_110x301).bIme_4)
        ElseIf CmCena1So = "34" Then
          KojTekstEtiketa(_110x301).bTekst = UCase(KojTekstEtiketa(_110x301).bIme_3 & "  " & KojTekstEtiketa(_110x301).bIme_4)
        ElseIf CmCena1So = "43" Then
          KojTekstEtiketa(_110x301).bTekst = UCase(KojTekstEtiketa(_110x301).bIme_4 & "  " & KojTekstEtiketa(_110x301).bIme_3)
        End If

        ' bCena keeps the unrounded source price. When the flag is "D", the source already
        ' includes VAT and is divided to get the net figure. Otherwise VAT is added. For example,
        ' at 18%, a price of 118 that includes VAT gives a net of 100.00, and a net 100 gives
        ' 118.00.
        If dKojaCena = KojaCena.Osnovna Then
          KojTekstEtiketa(_110x301).bCena = Konv.ObjVoDouble(myReader2("Cena"))
          If Konv.ObjVoStr(myReader2("DanCena")) = "D" Then
            ' Both figures are rounded to two decimals separately, so they need not agree exactly.
            ' At 18%, 10.00 including VAT gives a net of 8.47, and 8.47 × 1.18 is 9.99, not 10.00.
            KojTekstEtiketa(_110x301).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(myReader2("Cena")) / (1 + KojTekstEtiketa(_110x301).bDDVProc / 100), 2)
            ' Math.Round with no mode rounds midpoints to even, so 2.125 becomes 2.12.
            KojTekstEtiketa(_110x301).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(myReader2("Cena")), 2)
          Else
            KojTekstEtiketa(_110x301).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(myReader2("Cena")), 2)
            KojTekstEtiketa(_110x301).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(myReader2("Cena")) * (1 + KojTekstEtiketa(_110x301).bDDVProc / 100), 2)
          End If
        ElseIf dKojaCena = KojaCena.DogCena Then
          KojTekstEtiketa(_110x301).bCena = Konv.ObjVoDouble(myReader2("DogCena"))
          If CmCena1Wr = "D" Then
            KojTekstEtiketa(_110x301).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(myReader2("DogCena")) / (1 + KojTekstEtiketa(_110x301).bDDVProc / 100), 2)
            KojTekstEtiketa(_110x301).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(myReader2("DogCena")), 2)
          Else
            KojTekstEtiketa(_110x301).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(myReader2("DogCena")), 2)
            KojTekstEtiketa(_110x301).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(myReader2("DogCena")) * (1 + KojTekstEtiketa(_110x301).bDDVProc / 100), 2)
          End If
        ElseIf dKojaCena = KojaCena.MalCena Then
          KojTekstEtiketa(_110x301).bCena = Konv.ObjVoDouble(myReader2("MalCena"))
          If CmCena1Wr = "D" Then
            KojTekstEtiketa(_110x301).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(myReader2("MalCena")) / (1 + KojTekstEtiketa(_110x301).bDDVProc / 100), 2)
            KojTekstEtiketa(_110x301).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(myReader2("MalCena")), 2)
          Else
            KojTekstEtiketa(_110x301).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(myReader2("MalCena")), 2)
            KojTekstEtiketa(_110x301).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(myReader2("MalCena")) * (1 + KojTekstEtiketa(_110x301).bDDVProc / 100), 2)
          End If
        ElseIf dKojaCena = KojaCena.GotCena Then
          KojTekstEtiketa(_110x301).bCena = Konv.ObjVoDouble(myReader2("GotCena"))
          If CmCena1Wr = "D" Then
            KojTekstEtiketa(_110x301).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(myReader2("GotCena")) / (1 + KojTekstEtiketa(_110x301).bDDVProc / 100), 2)
            KojTekstEtiketa(_110x301).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(myReader2("GotCena")), 2)
          Else
            KojTekstEtiketa(_110x301).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(myReader2("GotCena")), 2)
            KojTekstEtiketa(_110x301).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(myReader2("GotCena")) * (1 + KojTekstEtiketa(_110x301).bDDVProc / 100), 2)
          End If
        ElseIf dKojaCena = KojaCena.SpeCena Then
          KojTekstEtiketa(_110x301).bCena = Konv.ObjVoDouble(myReader2("SpeCena"))
          If CmCena1Wr = "D" Then
            KojTekstEtiketa(_110x301).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(myReader2("SpeCena")) / (1 + KojTekstEtiketa(_110x301).bDDVProc / 100), 2)
            KojTekstEtiketa(_110x301).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(myReader2("SpeCena")), 2)
          Else
            KojTekstEtiketa(_110x301).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(myReader2("SpeCena")), 2)
            KojTekstEtiketa(_110x301).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(myReader2("SpeCena")) * (1 + KojTekstEtiketa(_110x301).bDDVProc / 100), 2)
          End If
        End If

        ' Package price is the rounded gross unit price times the ImaKomerc quantity. For example,
        ' 118.00 × 6 gives 708.00.
        KojTekstEtiketa(_110x301).bCenaPak = Math.Round(KojTekstEtiketa(_110x301).bCenaSoDDV * KojTekstEtiketa(_110x301).bImaKomerc, 2)

        ' The retail and contract prices are always stored including VAT, whatever price was
        ' chosen above.
        If CmCena2Wr = "D" Then
          KojTekstEtiketa(_110x301).bMalCena = Math.Round(Konv.ObjVoDouble(myReader2("MalCena")), 2)
        Else
          KojTekstEtiketa(_110x301).bMalCena = Math.Round(Konv.ObjVoDouble(myReader2("MalCena")) * (1 + KojTekstEtiketa(_110x301).bDDVProc / 100), 2)
        End If

        If CmCena3Wr = "D" Then
          KojTekstEtiketa(_110x301).bDogCena = Math.Round(Konv.ObjVoDouble(myReader2("DogCena")), 2)
        Else
          KojTekstEtiketa(_110x301).bDogCena = Math.Round(Konv.ObjVoDouble(myReader2("DogCena")) * (1 + KojTekstEtiketa(_110x301).bDDVProc / 100), 2)
        End If

        ' Old price, worked out the same way as the current price but with dKojaCenaSt and its
        ' flag.
        If dKojaCenaSt = KojaCena.Osnovna Then

          KojTekstEtiketa(_110x301).bStaraCena = Konv.ObjVoDouble(myReader2("Cena"))
          If Konv.ObjVoStr(myReader2("DanCena")) = "D" Then
            KojTekstEtiketa(_110x301).bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(myReader2("Cena")) / (1 + KojTekstEtiketa(_110x301).bDDVProc / 100), 2)
            KojTekstEtiketa(_110x301).bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(myReader2("Cena")), 2)
          Else
            KojTekstEtiketa(_110x301).bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(myReader2("Cena")), 2)
            KojTekstEtiketa(_110x301).bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(myReader2("Cena")) * (1 + KojTekstEtiketa(_110x301).bDDVProc / 100), 2)
          End If
        ElseIf dKojaCenaSt = KojaCena.DogCena Then

          KojTekstEtiketa(_110x301).bStaraCena = Konv.ObjVoDouble(myReader2("DogCena"))
          If CmCena1WrSt = "D" Then
            KojTekstEtiketa(_110x301).bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(myReader2("DogCena")) / (1 + KojTekstEtiketa(_110x301).bDDVProc / 100), 2)
            KojTekstEtiketa(_110x301).bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(myReader2("DogCena")), 2)
          Else
            KojTekstEtiketa(_110x301).bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(myReader2("DogCena")), 2)
            KojTekstEtiketa(_110x301).bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(myReader2("DogCena")) * (1 + KojTekstEtiketa(_110x301).bDDVProc / 100), 2)
          End If
        ElseIf dKojaCenaSt = KojaCena.MalCena Then

          KojTekstEtiketa(_110x301).bStaraCena = Konv.ObjVoDouble(myReader2("MalCena"))
          If CmCena1WrSt = "D" Then
            KojTekstEtiketa(_110x301).bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(myReader2("MalCena")) / (1 + KojTekstEtiketa(_110x301).bDDVProc / 100), 2)
            KojTekstEtiketa(_110x301).bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(myReader2("MalCena")), 2)
          Else
            KojTekstEtiketa(_110x301).bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(myReader2("MalCena")), 2)
            KojTekstEtiketa(_110x301).bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(myReader2("MalCena")) * (1 + KojTekstEtiketa(_110x301).bDDVProc / 100), 2)
          End If
        ElseIf dKojaCenaSt = KojaCena.GotCena Then

          KojTekstEtiketa(_110x301).bStaraCena = Konv.ObjVoDouble(myReader2("GotCena"))
          If CmCena1WrSt = "D" Then
            KojTekstEtiketa(_110x301).bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(myReader2("GotCena")) / (1 + KojTekstEtiketa(_110x301).bDDVProc / 100), 2)
            KojTekstEtiketa(_110x301).bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(myReader2("GotCena")), 2)
          Else
            KojTekstEtiketa(_110x301).bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(myReader2("GotCena")), 2)
            KojTekstEtiketa(_110x301).bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(myReader2("GotCena")) * (1 + KojTekstEtiketa(_110x301).bDDVProc / 100), 2)
          End If
        ElseIf dKojaCenaSt = KojaCena.SpeCena Then

          KojTekstEtiketa(_110x301).bStaraCena = Konv.ObjVoDouble(myReader2("SpeCena"))
          If CmCena1WrSt = "D" Then
            KojTekstEtiketa(_110x301).bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(myReader2("SpeCena")) / (1 + KojTekstEtiketa(_110x301).bDDVProc / 100), 2)
            KojTekstEtiketa(_110x301).bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(myReader2("SpeCena")), 2)
          Else
            KojTekstEtiketa(_110x301).bStaraCenaBezDDV = Math.Round(Konv.ObjVoDouble(myReader2("SpeCena")), 2)
            KojTekstEtiketa(_110x301).bStaraCenaSoDDV = Math.Round(Konv.ObjVoDouble(myReader2("SpeCena")) * (1 + KojTekstEtiketa(_110x301).bDDVProc / 100), 2)
          End If
        End If

        ' Old package price, built from the rounded old gross price in the same way as bCenaPak.
        KojTekstEtiketa(_110x301).bStaraCenaPak = Math.Round(KojTekstEtiketa(_110x301).bStaraCenaSoDDV * KojTekstEtiketa(_110x301).bImaKomerc, 2)

        If CmCena2WrSt = "D" Then
          KojTekstEtiketa(_110x301).bStaraMalCena = Math.Round(Konv.ObjVoDouble(myReader2("MalCena")), 2)
        Else
          KojTekstEtiketa(_110x301).bStaraMalCena = Math.Round(Konv.ObjVoDouble(myReader2("MalCena")) * (1 + KojTekstEtiketa(_110x301).bDDVProc / 100), 2)
        End If

        If CmCena3WrSt = "D" Then
          KojTekstEtiketa(_110x301).bStaraDogCena = Math.Round(Konv.ObjVoDouble(myReader2("DogCena")), 2)
        Else
          KojTekstEtiketa(_110x301).bStaraDogCena = Math.Round(Konv.ObjVoDouble(myReader2("DogCena")) * (1 + KojTekstEtiketa(_110x301).bDDVProc / 100), 2)
        End If

        ' Only bCena is replaced by the cash register price. BezDDV, SoDDV and the package price
        ' keep the database figures.
        If CeniOdKasa = DaNe.Da Then
          KojTekstEtiketa(_110x301).bCena = Math.Round(Konv.ObjVoDouble(DosIfc.ZemiCenaOdKasa(KojTekstEtiketa(_110x301).bSif_art)), 2)
        End If

        ' The old price comes from the same cash register call as the current price, so with both
        ' options on, the two values are equal.
        If StariCeniOdKasa = DaNe.Da Then
          KojTekstEtiketa(_110x301).bStaraCena = Math.Round(Konv.ObjVoDouble(DosIfc.ZemiCenaOdKasa(KojTekstEtiketa(_110x301).bSif_art)), 2)
        End If

        ' Exit Do leaves both the copy loop and the row loop. Entries collected before the stop
        ' still print.
        If bVoForm.SakaPrekin() Then
          Exit Do
        End If

      Next _110x29

    Loop


    ' Closing the reader frees the shared connection before printing starts.
    myReader2.Close()


    ' Printing starts only when at least one entry was filled.
    If Indeks >= 0 Then
      PecatiOpst(1)

    End If


  End Sub
End Class
