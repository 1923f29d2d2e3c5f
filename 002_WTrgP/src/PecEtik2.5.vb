Imports System.Drawing.Printing


Partial Public Class PecEtik2
  Inherits System.Windows.Forms.Form

  Dim pd As New PrintDocument

  ''' <summary>
  ''' Rows are in value order, 0 to 102, and each row's first number equals its position, so
  ''' indexing by value and reading element 0 agree. Values 103 to 105 are kept outside the table in
  ''' aStartA, aStartB and aStartC, so don't append rows for them.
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
  ''' Each set has ten seven-module patterns indexed by digit 0 to 9. The left odd, left even and
  ''' right-hand sets are the three EAN-13 digit encodings.
  ''' </summary>
  Dim LeftHand_Odd() As String = {"0001101", "0011001", "0010011", "0111101", "0100011", "0110001", "0101111", "0111011", "0110111", "0001011"}
  Dim LeftHand_Even() As String = {"0100111", "0110011", "0011011", "0100001", "0011101", "0111001", "0000101", "0010001", "0001001", "0010111"}
  Dim Right_Hand() As String = {"1110010", "1100110", "1101100", "1000010", "1011100", "1001110", "1010000", "1000100", "1001000", "1110100"}
  ''' <summary>
  ''' Indexed by the first of the thirteen EAN-13 digits, which gets no bars of its own. Each letter
  ''' says whether the matching one of the six left-hand digits uses LeftHand_Odd (O) or
  ''' LeftHand_Even (E). For example, first digit 1 gives OOEOEE, so the third, fifth and sixth left
  ''' digits use the even set.
  ''' </summary>
  Dim Parity() As String = {"OOOOOO", "OOEOEE", "OOEEOE", "OOEEEO", "OEOOEE", "OEEOOE", "OEEEOO", "OEOEOE", "OEOEEO", "OEEOEO"}

  Dim sPrinter As String = ""
  Dim TopMarg As Single = 0
  Dim BrEtikHor As Integer = 1
  Dim EtikHorOff As Single = 0

  Dim LogoPec As String = "N"
  Dim LogoX As Single = 0

  Dim ImePec As String = "D"
  Dim ImeX As Single = 2
  Dim ImeAlligneH As String = "L"

  Dim CenaPec As String = "D"
  Dim CenaX As Single = 2
  Dim CenaAlligneH As String = "R"
  Dim CenaFormat As String = ""

  Dim DeklPec As String = "D"
  Dim DeklX As Single = 2
  Dim DeklAlligneH As String = "L"

  Dim SlTextPec As String = "N"
  Dim SlTextX As Single = 0
  Dim SlTextAlligneH As String = "L"

  Dim SifArtPec As String = "D"
  Dim SifArtX As Single = 50
  Dim SifArtFont As String = "Tahoma"

  Dim BarKodPec As String = "D"
  Dim BarKodX As Single = 5
  Dim BarKod1KarX As Single = 5
  Dim SirinaBar As Single = 1

  Dim BarKod13Pec As String = "D"
  Dim BarKod13X As Single = 5

  Dim Dekl2Pec As String = "D"
  Dim Dekl2X As Single = 2
  Dim Dekl2AlligneH As String = "L"

  Dim PecZWOddelno As String = "N"
  Dim LokacXYX As Single = 0
  Dim PravVisina As Single = 0
  Dim GFontLokacXY As Integer = 40

  Dim GoleminaPec As String = "N"
  Dim GoleminaX As Single = 2
  Dim GoleminaAlligneH As String = "L"

  Dim iBrEtikHor As Integer = 0
  Dim bStampacCombo As String = ""

  ''' <summary>
  ''' Loads one label record per row returned by the stored procedure, then prints only if at least
  ''' one row was read.
  ''' </summary>
  Public Sub New(ByVal VoForma As WTrgP.EkranOpst, ByVal ArtikalOd As String, ByVal ArtikalDo As String, ByVal ImeArtDel As String, ByVal SifArtKakoBarKod As DaNe, ByVal PecCena As DaNe, ByVal wPocDatum As Date, ByVal wKrDatum As Date)
    Dim rdArt As SqlClient.SqlDataReader
    Dim cmdArt As SqlClient.SqlCommand

    Dim komanda As String
    Dim i, j As Integer

    komanda = "sp_Etiketi_PromSifri"

    ' A blank upper bound narrows the range to the single article ArtikalOd. If both bounds are
    ' blank, both go as NULL.
    If ArtikalDo.Trim = "" Then ArtikalDo = ArtikalOd

    bVoForm = VoForma
    cmdArt = New SqlClient.SqlCommand
    With cmdArt
      .Connection = modPrv.cn
      .CommandType = CommandType.StoredProcedure
      .CommandText = komanda
      .Parameters.Clear()
      .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", Konv.ObjVoInt(TekParam.DefOeMat)))
      .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", wPocDatum))
      .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", wKrDatum))
      ' Empty filters are sent as NULL rather than as empty strings. This comparison is not
      ' trimmed, unlike the ArtikalDo check above.
      If ArtikalOd = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", ArtikalOd))
      End If
      If ArtikalDo = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", ArtikalDo))
      End If
      If ImeArtDel = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@ImeArtDel", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@ImeArtDel", ImeArtDel))
      End If
    End With
    rdArt = cmdArt.ExecuteReader
    ' Starting at -1 keeps i equal to the last filled index. It stays -1 when the reader returns
    ' no rows.
    i = -1
    Do While rdArt.Read = True

      i = i + 1
      ' The array grows by one element per row and the existing labels are preserved, so every row
      ' read lands at index i.
      If KojTekstEtiketa Is Nothing Then
        ReDim KojTekstEtiketa(i)
      Else
        ReDim Preserve KojTekstEtiketa(i)
      End If

      j = i
      KojTekstEtiketa(j).bSif_art = Konv.ObjVoStr(rdArt("Sifra_Art_Nov")).Trim

      ' The barcode holds either the new article code or the separate Nom column, depending on
      ' SifArtKakoBarKod.
      If SifArtKakoBarKod = DaNe.Da Then
        KojTekstEtiketa(j).bSif_bar = KojTekstEtiketa(j).bSif_art
      Else
        KojTekstEtiketa(j).bSif_bar = Konv.ObjVoStr(rdArt("Nom")).Trim
      End If

      ' The name is stored in upper case.
      KojTekstEtiketa(j).bImeart = UCase(Konv.ObjVoStr(rdArt("ImeArt"))).Trim
      ' When prices are not printed, the price is stored as 0 instead of being read from the row.
      If PecCena = DaNe.Da Then
        KojTekstEtiketa(j).bCena = Konv.ObjVoDec(rdArt("Cena"))
      Else
        KojTekstEtiketa(j).bCena = 0
      End If

      ' The cancel flag is checked after the current row is stored, so the row read just before
      ' cancelling is still kept. Rows gathered up to that point still go to printing.
      If bVoForm.SakaPrekin = True Then Exit Do
    Loop
    ' The reader is closed before printing, which uses the same shared connection.
    rdArt.Close()

    ' With no rows, nothing is printed.
    If i >= 0 Then
      PecatiOpst(1)
    End If

  End Sub

End Class
