Imports System.Runtime.InteropServices
Imports System.Globalization.CultureInfo
Imports System.Data.SqlClient
Imports System.Drawing.Printing


Partial Public Class PecEtikNov
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' Printable characters from space through tilde, in ascending character-code order, so a
  ''' character's position here is its code minus 32. For example, "0" is at index 16 and "A" is at
  ''' index 33.
  ''' A character's position in this string is its ASCII code minus 32. For example, "A" (65) sits
  ''' at index 33, and the doubled quote in the literal counts as one character. Only the
  ''' printable characters from space to tilde have a position here.
  ''' The doubled quote stands for one quote character in a VB string, so the text holds 95
  ''' characters running from the space to the tilde.
  ''' This is printable ASCII from space (32) to tilde (126) in order, 95 characters. A
  ''' character's zero-based position therefore equals its ASCII code minus 32, which is its Code
  ''' 128 set B value; for example "A" (65) sits at 33. Chr(34) supplies the double quote without
  ''' doubling it inside a literal. Accented, Cyrillic and control characters are not in the
  ''' string.
  ''' The position of a character in this string equals its character code minus 32. For example,
  ''' space is at index 0 and "A" (65) is at index 33. The string must stay complete and in this
  ''' order for that to hold.
  ''' Characters appear in ascending code order from space to tilde, so a character's position
  ''' here (space = 0) equals its character code minus 32.
  ''' This is every printable ASCII character from space to tilde, in code order. The doubled
  ''' quote is a single character in a VB literal, so the string has 95 characters. A character's
  ''' position equals its ASCII code minus 32; for example, "A" (65) sits at 33.
  ''' This string runs from space to tilde without gaps, so a character's position equals its
  ''' character code minus 32. For example, "A" is at 33 and "0" is at 16. The doubled quote is a
  ''' single character.
  ''' Printable ASCII from space to tilde, 95 characters, since the doubled quote in the literal
  ''' is one " character. A character's position here equals its Code 128 set B value, so space is
  ''' 0, "0" is 16 and "A" is 33. A character that is not in this string has no position here.
  ''' </summary>
  Dim sKarakteri As String = " !""#$%&'()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~"

  ''' <summary>
  ''' Printer name used unless another one is configured.
  ''' This is only a default. The constructor stores the printer name it receives in bImePrinter.
  ''' </summary>
  Dim sPrinter As String = "ETISYS EP-725"
  Dim TopMarg As Single = 0
  ''' <summary>
  ''' By default the page holds a single label, one across and one down.
  ''' The default grid is one label across by one label down.
  ''' </summary>
  Dim BrEtikHor As Integer = 1
  Dim EtikHorOff As Single = 0
  ''' <summary>
  ''' The on/off fields in this region hold the strings "D" or "N" in their defaults. Compare
  ''' against these exact letters.
  ''' </summary>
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

      .Parameters.Add(New SqlParameter("@PocnuvaSo", If(PocnuvaSo = DaNe.Da, "D", "N")))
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


    Try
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


    Finally
    ' Closing the reader frees the shared connection before printing starts.
    myReader2.Close()
    End Try


    ' Printing starts only when at least one entry was filled.
    If Indeks >= 0 Then
      PecatiOpst(1)

    End If


  End Sub
End Class
