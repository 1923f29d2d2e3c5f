' Builds a list of label entries for one stored document and then starts printing them, on a form
' whose many fields hold default layout values for each printable element. The constructor checks
' SifOrgEd, SifraDok and BrojDok, runs sp_PodigniMagStavr_Oe_Dok_Broj on the shared connection
' modPrv.cn, and turns each returned row into one or more entries of KojTekstEtiketa. How many
' entries a row yields depends on BrEtik, the row's Kolic and KolicPoDok. After the reader is
' closed, PecatiOpst(1) runs only if at least one entry was built, so printing never starts on an
' empty array.
Imports pecatenje8_B

Partial Public Class PecEtikGS1
    Inherits System.Windows.Forms.Form

#Region " Variables: Pstragi "
    ''' <summary>
    ''' TopMarg, LeftMarg and the two offsets start at 0 and BrEtikHor and BrEtikVert at 1, so by
    ''' default nothing is shifted and both counts are one.
    ''' </summary>
    Dim TopMarg As Single = 0
    Dim LeftMarg As Single = 0
    Dim BrEtikHor As Integer = 1
    Dim BrEtikVert As Integer = 1
    Dim EtikHorOff As Single = 0
    Dim EtikVertOff As Single = 0
    ''' <summary>
    ''' The logo starts switched off ("N") with an empty LogoFile, and its LogoSir and LogoVis both
    ''' default to 24.
    ''' </summary>
    Dim LogoPec As String = "N"
    Dim LogoFile As String = ""
    Dim LogoX As Single = 0 : Dim LogoY As Single = 0
    Dim LogoSir As Single = 24 : Dim LogoVis As Single = 24
    ''' <summary>
    ''' From here each element repeats one block of fields: a Pec flag of "D" or "N", X and Y, RectW
    ''' and RectH, AlligneH and AlligneV ("L" and "T"), PecRamka, Font, GFont and SFont, and for
    ''' many elements also Tekst and Zamena. The defaults are the same in nearly every block: 5 and
    ''' 2, a 250 by 40 box, "Mac C Swiss", 9 and "R".
    ''' </summary>
    Dim ImePec As String = "D"
    Dim ImeX As Single = 5 : Dim ImeY As Single = 2
    Dim ImeRectW As Single = 250 : Dim ImeRectH As Single = 40
    Dim ImeAlligneH As String = "L"
    Dim ImeAlligneV As String = "T"
    Dim ImePecRamka As String = "N"
    Dim ImeFont As String = "Mac C Swiss"
    Dim ImeGFont As Integer = 9
    Dim ImeSFont As String = "R"
    ''' <summary>
    ''' The barcode block has no box, alignment or frame fields; it uses GFontBarKod, SirinaBar,
    ''' VisinaBar and BarKodBroj instead, with a default position of 10, 65.
    ''' </summary>
    Dim BarKodPec As String = "D"
    Dim BarKodX As Single = 10 : Dim BarKodY As Single = 65
    Dim GFontBarKod As Integer = 7
    Dim SirinaBar As Single = 1
    Dim VisinaBar As Single = 20
    Dim BarKodBroj As String = "D"
    Dim ItemCodePec As String = "D"
    Dim ItemCodeX As Single = 5 : Dim ItemCodeY As Single = 2
    Dim ItemCodeRectW As Single = 250 : Dim ItemCodeRectH As Single = 40
    Dim ItemCodeAlligneH As String = "L"
    Dim ItemCodeAlligneV As String = "T"
    Dim ItemCodePecRamka As String = "N"
    Dim ItemCodeFont As String = "Mac C Swiss"
    Dim ItemCodeGFont As Integer = 9
    Dim ItemCodeSFont As String = "R"
    Dim ContentPec As String = "D"
    Dim ContentX As Single = 5 : Dim ContentY As Single = 2
    Dim ContentRectW As Single = 250 : Dim ContentRectH As Single = 40
    Dim ContentAlligneH As String = "L"
    Dim ContentAlligneV As String = "T"
    Dim ContentPecRamka As String = "N"
    Dim ContentFont As String = "Mac C Swiss"
    Dim ContentGFont As Integer = 9
    Dim ContentSFont As String = "R"
    Dim CountPec As String = "D"
    Dim CountX As Single = 5 : Dim CountY As Single = 2
    Dim CountRectW As Single = 250 : Dim CountRectH As Single = 40
    Dim CountAlligneH As String = "L"
    Dim CountAlligneV As String = "T"
    Dim CountPecRamka As String = "N"
    Dim CountFont As String = "Mac C Swiss"
    Dim CountGFont As Integer = 9
    Dim CountSFont As String = "R"
    ''' <summary>
    ''' CountTekst is the first Tekst field in the list; like nearly all of them it starts empty.
    ''' </summary>
    Dim CountTekst As String = ""
    Dim BatchPec As String = "D"
    Dim BatchX As Single = 5 : Dim BatchY As Single = 2
    Dim BatchRectW As Single = 250 : Dim BatchRectH As Single = 40
    Dim BatchAlligneH As String = "L"
    Dim BatchAlligneV As String = "T"
    Dim BatchPecRamka As String = "N"
    Dim BatchFont As String = "Mac C Swiss"
    Dim BatchGFont As Integer = 9
    Dim BatchSFont As String = "R"
    Dim BatchTekst As String = ""
    Dim BBeforePec As String = "D"
    Dim BBeforeX As Single = 5 : Dim BBeforeY As Single = 2
    Dim BBeforeRectW As Single = 250 : Dim BBeforeRectH As Single = 40
    Dim BBeforeAlligneH As String = "L"
    Dim BBeforeAlligneV As String = "T"
    Dim BBeforePecRamka As String = "N"
    Dim BBeforeFont As String = "Mac C Swiss"
    Dim BBeforeGFont As Integer = 9
    Dim BBeforeSFont As String = "R"
    Dim BBeforeTekst As String = ""
    ''' <summary>
    ''' The Firma block carries only a flag, a position and font fields: no box, alignment, frame or
    ''' Tekst.
    ''' </summary>
    Dim FirmaPec As String = "D"
    Dim FirmaX As Single = 5 : Dim FirmaY As Single = 2
    Dim FirmaFont As String = "Mac C Swiss"
    Dim FirmaGFont As Integer = 9
    Dim FirmaSFont As String = "R"
    Dim SifraPec As String = "D"
    Dim SifraX As Single = 5 : Dim SifraY As Single = 2
    Dim SifraRectW As Single = 250 : Dim SifraRectH As Single = 40
    Dim SifraAlligneH As String = "L"
    Dim SifraAlligneV As String = "T"
    Dim SifraPecRamka As String = "N"
    Dim SifraFont As String = "Mac C Swiss"
    Dim SifraGFont As Integer = 9
    Dim SifraSFont As String = "R"
    Dim RodenoVoPec As String = "D"
    Dim RodenoVoX As Single = 5 : Dim RodenoVoY As Single = 2
    Dim RodenoVoRectW As Single = 250 : Dim RodenoVoRectH As Single = 40
    Dim RodenoVoAlligneH As String = "L"
    Dim RodenoVoAlligneV As String = "T"
    Dim RodenoVoPecRamka As String = "N"
    Dim RodenoVoFont As String = "Mac C Swiss"
    Dim RodenoVoGFont As Integer = 9
    Dim RodenoVoSFont As String = "R"
    Dim RodenoVoTekst As String = ""
    ''' <summary>
    ''' From RodenoVo onward, each block pairs its Tekst with a Zamena string, and both start empty.
    ''' </summary>
    Dim RodenoVoZamena As String = ""
    Dim OdgledanoVoPec As String = "D"
    Dim OdgledanoVoX As Single = 5 : Dim OdgledanoVoY As Single = 2
    Dim OdgledanoVoRectW As Single = 250 : Dim OdgledanoVoRectH As Single = 40
    Dim OdgledanoVoAlligneH As String = "L"
    Dim OdgledanoVoAlligneV As String = "T"
    Dim OdgledanoVoPecRamka As String = "N"
    Dim OdgledanoVoFont As String = "Mac C Swiss"
    Dim OdgledanoVoGFont As Integer = 9
    Dim OdgledanoVoSFont As String = "R"
    Dim OdgledanoVoTekst As String = ""
    Dim OdgledanoVoZamena As String = ""
    Dim ZaklanoVoPec As String = "D"
    Dim ZaklanoVoX As Single = 5 : Dim ZaklanoVoY As Single = 2
    Dim ZaklanoVoRectW As Single = 250 : Dim ZaklanoVoRectH As Single = 40
    Dim ZaklanoVoAlligneH As String = "L"
    Dim ZaklanoVoAlligneV As String = "T"
    Dim ZaklanoVoPecRamka As String = "N"
    Dim ZaklanoVoFont As String = "Mac C Swiss"
    Dim ZaklanoVoGFont As Integer = 9
    Dim ZaklanoVoSFont As String = "R"
    Dim ZaklanoVoTekst As String = ""
    Dim ZaklanoVoZamena As String = ""
    Dim DatKolenjePec As String = "D"
    Dim DatKolenjeX As Single = 5 : Dim DatKolenjeY As Single = 2
    Dim DatKolenjeRectW As Single = 250 : Dim DatKolenjeRectH As Single = 40
    Dim DatKolenjeAlligneH As String = "L"
    Dim DatKolenjeAlligneV As String = "T"
    Dim DatKolenjePecRamka As String = "N"
    Dim DatKolenjeFont As String = "Mac C Swiss"
    Dim DatKolenjeGFont As Integer = 9
    Dim DatKolenjeSFont As String = "R"
    Dim DatKolenjeTekst As String = ""
    Dim DatKolenjeZamena As String = ""
    Dim DaSeCuvaDoPec As String = "D"
    Dim DaSeCuvaDoX As Single = 5 : Dim DaSeCuvaDoY As Single = 2
    Dim DaSeCuvaDoRectW As Single = 250 : Dim DaSeCuvaDoRectH As Single = 40
    Dim DaSeCuvaDoAlligneH As String = "L"
    Dim DaSeCuvaDoAlligneV As String = "T"
    Dim DaSeCuvaDoPecRamka As String = "N"
    Dim DaSeCuvaDoFont As String = "Mac C Swiss"
    Dim DaSeCuvaDoGFont As Integer = 9
    Dim DaSeCuvaDoSFont As String = "R"
    Dim DaSeCuvaDoTekst As String = ""
    Dim DaSeCuvaDoZamena As String = ""
    Dim RasecenoVoPec As String = "D"
    Dim RasecenoVoX As Single = 5 : Dim RasecenoVoY As Single = 2
    Dim RasecenoVoRectW As Single = 250 : Dim RasecenoVoRectH As Single = 40
    Dim RasecenoVoAlligneH As String = "L"
    Dim RasecenoVoAlligneV As String = "T"
    Dim RasecenoVoPecRamka As String = "N"
    Dim RasecenoVoFont As String = "Mac C Swiss"
    Dim RasecenoVoGFont As Integer = 9
    Dim RasecenoVoSFont As String = "R"
    Dim RasecenoVoTekst As String = ""
    Dim RasecenoVoZamena As String = ""
    Dim DatRasekuvPec As String = "D"
    Dim DatRasekuvX As Single = 5 : Dim DatRasekuvY As Single = 2
    Dim DatRasekuvRectW As Single = 250 : Dim DatRasekuvRectH As Single = 40
    Dim DatRasekuvAlligneH As String = "L"
    Dim DatRasekuvAlligneV As String = "T"
    Dim DatRasekuvPecRamka As String = "N"
    Dim DatRasekuvFont As String = "Mac C Swiss"
    Dim DatRasekuvGFont As Integer = 9
    Dim DatRasekuvSFont As String = "R"
    Dim DatRasekuvTekst As String = ""
    Dim DatRasekuvZamena As String = ""
    Dim UvoznikPec As String = "D"
    Dim UvoznikX As Single = 5 : Dim UvoznikY As Single = 2
    Dim UvoznikRectW As Single = 250 : Dim UvoznikRectH As Single = 40
    Dim UvoznikAlligneH As String = "L"
    Dim UvoznikAlligneV As String = "T"
    Dim UvoznikPecRamka As String = "N"
    Dim UvoznikFont As String = "Mac C Swiss"
    Dim UvoznikGFont As Integer = 9
    Dim UvoznikSFont As String = "R"
    Dim UvoznikTekst As String = ""
    Dim UvoznikZamena As String = ""
    Dim ProizPakuvPec As String = "D"
    Dim ProizPakuvX As Single = 5 : Dim ProizPakuvY As Single = 2
    Dim ProizPakuvRectW As Single = 250 : Dim ProizPakuvRectH As Single = 40
    Dim ProizPakuvAlligneH As String = "L"
    Dim ProizPakuvAlligneV As String = "T"
    Dim ProizPakuvPecRamka As String = "N"
    Dim ProizPakuvFont As String = "Mac C Swiss"
    Dim ProizPakuvGFont As Integer = 9
    Dim ProizPakuvSFont As String = "R"
    Dim ProizPakuvTekst As String = ""
    Dim ProizPakuvZamena As String = ""
    Dim MegOznakaPec As String = "D"
    Dim MegOznakaX As Single = 5 : Dim MegOznakaY As Single = 2
    Dim MegOznakaRectW As Single = 250 : Dim MegOznakaRectH As Single = 40
    Dim MegOznakaAlligneH As String = "L"
    Dim MegOznakaAlligneV As String = "T"
    Dim MegOznakaPecRamka As String = "N"
    Dim MegOznakaFont As String = "Mac C Swiss"
    Dim MegOznakaGFont As Integer = 9
    Dim MegOznakaSFont As String = "R"
    ''' <summary>
    ''' MegOznakaTekst is the only Tekst field with a non-empty default, "MK".
    ''' </summary>
    Dim MegOznakaTekst As String = "MK"
    Dim MegOznakaZamena As String = ""
    ''' <summary>
    ''' This element and those after it with "N" are off by default, unlike the "D" elements above.
    ''' Printing date, organisational unit, breed, mark number, health certificate and lot are off
    ''' by default; the other text fields are on.
    ''' </summary>
    Dim DatPecatenjePec As String = "N"
    Dim DatPecatenjeX As Single = 5 : Dim DatPecatenjeY As Single = 2
    Dim DatPecatenjeRectW As Single = 250 : Dim DatPecatenjeRectH As Single = 40
    Dim DatPecatenjeAlligneH As String = "L"
    Dim DatPecatenjeAlligneV As String = "T"
    Dim DatPecatenjePecRamka As String = "N"
    Dim DatPecatenjeFont As String = "Mac C Swiss"
    Dim DatPecatenjeGFont As Integer = 9
    Dim DatPecatenjeSFont As String = "R"
    Dim DatPecatenjeTekst As String = ""
    Dim DatPecatenjeZamena As String = ""
    Dim OrgEdPec As String = "N"
    Dim OrgEdX As Single = 5 : Dim OrgEdY As Single = 2
    Dim OrgEdRectW As Single = 250 : Dim OrgEdRectH As Single = 40
    Dim OrgEdAlligneH As String = "L"
    Dim OrgEdAlligneV As String = "T"
    Dim OrgEdPecRamka As String = "N"
    Dim OrgEdFont As String = "Mac C Swiss"
    Dim OrgEdGFont As Integer = 9
    Dim OrgEdSFont As String = "R"
    Dim OrgEdTekst As String = ""
    ''' <summary>
    ''' DatRagjanje breaks the run of "N" defaults in this group: its flag starts as "D".
    ''' </summary>
    Dim DatRagjanjePec As String = "D"
    Dim DatRagjanjeX As Single = 5 : Dim DatRagjanjeY As Single = 2
    Dim DatRagjanjeRectW As Single = 250 : Dim DatRagjanjeRectH As Single = 40
    Dim DatRagjanjeAlligneH As String = "L"
    Dim DatRagjanjeAlligneV As String = "T"
    Dim DatRagjanjePecRamka As String = "N"
    Dim DatRagjanjeFont As String = "Mac C Swiss"
    Dim DatRagjanjeGFont As Integer = 9
    Dim DatRagjanjeSFont As String = "R"
    Dim DatRagjanjeTekst As String = ""
    Dim DatRagjanjeZamena As String = ""
    Dim RasaPec As String = "N"
    Dim RasaX As Single = 5 : Dim RasaY As Single = 2
    Dim RasaRectW As Single = 250 : Dim RasaRectH As Single = 40
    Dim RasaAlligneH As String = "L"
    Dim RasaAlligneV As String = "T"
    Dim RasaPecRamka As String = "N"
    Dim RasaFont As String = "Mac C Swiss"
    Dim RasaGFont As Integer = 9
    Dim RasaSFont As String = "R"
    Dim RasaTekst As String = ""
    Dim RasaZamena As String = ""
    Dim BrMarkPec As String = "N"
    Dim BrMarkX As Single = 5 : Dim BrMarkY As Single = 2
    Dim BrMarkRectW As Single = 250 : Dim BrMarkRectH As Single = 40
    Dim BrMarkAlligneH As String = "L"
    Dim BrMarkAlligneV As String = "T"
    Dim BrMarkPecRamka As String = "N"
    Dim BrMarkFont As String = "Mac C Swiss"
    Dim BrMarkGFont As Integer = 9
    Dim BrMarkSFont As String = "R"
    Dim BrMarkTekst As String = ""
    Dim BrMarkZamena As String = ""
    Dim BrZdrSertPec As String = "N"
    Dim BrZdrSertX As Single = 5 : Dim BrZdrSertY As Single = 2
    Dim BrZdrSertRectW As Single = 250 : Dim BrZdrSertRectH As Single = 40
    Dim BrZdrSertAlligneH As String = "L"
    Dim BrZdrSertAlligneV As String = "T"
    Dim BrZdrSertPecRamka As String = "N"
    Dim BrZdrSertFont As String = "Mac C Swiss"
    Dim BrZdrSertGFont As Integer = 9
    Dim BrZdrSertSFont As String = "R"
    Dim BrZdrSertTekst As String = ""
    Dim BrZdrSertZamena As String = ""
    Dim LotPec As String = "N"
    Dim LotX As Single = 5 : Dim LotY As Single = 2
    Dim LotRectW As Single = 250 : Dim LotRectH As Single = 40
    Dim LotAlligneH As String = "L"
    Dim LotAlligneV As String = "T"
    Dim LotPecRamka As String = "N"
    Dim LotFont As String = "Mac C Swiss"
    Dim LotGFont As Integer = 9
    Dim LotSFont As String = "R"
    Dim LotTekst As String = ""
    Dim LotZamena As String = ""
    Dim SSCCOznPec As String = "D"
    Dim SSCCOznX As Single = 5 : Dim SSCCOznY As Single = 2
    ''' <summary>
    ''' The SSCC text box defaults to 500 by 20, twice as wide and half as tall as the other text
    ''' boxes.
    ''' </summary>
    Dim SSCCOznRectW As Single = 500 : Dim SSCCOznRectH As Single = 20
    Dim SSCCOznAlligneH As String = "L"
    Dim SSCCOznAlligneV As String = "T"
    Dim SSCCOznPecRamka As String = "N"
    Dim SSCCOznFont As String = "Mac C Swiss"
    Dim SSCCOznGFont As Integer = 9
    Dim SSCCOznSFont As String = "R"
    Dim SSCCOznTekst As String = ""
    ''' <summary>
    ''' The second barcode is off by default, while the first one (BarKodPec) is on.
    ''' The SSCC barcode itself is off by default, while its text line (SSCCOznPec) is on.
    ''' </summary>
    Dim SSCCPec As String = "N"
    ''' <summary>
    ''' These fields mirror the BarKod block, but default lower on the label (10, 230) with
    ''' GFontSSCC 12 instead of 7.
    ''' </summary>
    Dim SSCCX As Single = 10 : Dim SSCCY As Single = 230
    Dim GFontSSCC As Integer = 12
    Dim SirinaSSCC As Single = 1
    Dim VisinaSSCC As Single = 20
    Dim SSCCBroj As String = "D"
#End Region

    ''' <summary>
    ''' Declared WithEvents so that handlers can be bound to pg's events with Handles clauses.
    ''' </summary>
    Dim WithEvents pg As prnPageGDI
    Dim bKojaEtiketa As String = ""
    ''' <summary>
    ''' These arrays have no size here and hold Nothing until they are assigned, so they must be
    ''' filled before they are indexed.
    ''' </summary>
    Dim aSiteStarti() As Integer
    Dim aSiteStartB() As Integer
    Dim aSiteStartC() As Integer
    Dim aSiteStop() As Integer
    Dim aSiteTerm() As Integer
    Dim aSiteShiftB() As Integer
    Dim aSiteShiftC() As Integer
    ''' <summary>
    ''' Each of these rows has the same seven columns as the rows of aSiteCode.
    ''' The start rows carry 103 to 105 as their first value, continuing the numbering after the
    ''' last aSiteCode row (102).
    ''' </summary>
    Dim aStartA() As Integer = {103, 1, 2, 4, 1, 9, 1}
    Dim aStartB() As Integer = {104, 1, 2, 4, 1, 7, 1}
    Dim aStartC() As Integer = {105, 1, 2, 4, 1, 7, 3}
    Dim aStop() As Integer = {0, 1, 2, 6, 3, 10, 1}
    Dim aTerm() As Integer = {0, 1, 2, 0, 0, 0, 0}
    Dim aShiftB() As Integer = {100, 1, 1, 3, 4, 8, 3}
    Dim aShiftC() As Integer = {99, 1, 1, 3, 3, 7, 4}

    ''' <summary>
    ''' BrEtik above 1 replaces every row's quantity, and RbrStavka above 0 adds a row filter to the
    ''' query; any empty key shows a message and returns before the database is touched.
    ''' </summary>
    Public Sub New(ByVal VoForma As EkranOpst, ByVal SifOrgEd As String, ByVal SifraDok As String, ByVal BrojDok As String, ByVal KolicPoDok As DaNe, ByVal BrEtik As Integer, ByVal ImeFajl As String, ByVal RbrStavka As Integer)
        Dim iInd As Integer
        Dim dBr As Decimal
        Dim bRok As String
        Dim cmd As SqlClient.SqlCommand
        Dim bSifArt As String
        Dim bProc As String = "sp_PodigniMagStavr_Oe_Dok_Broj"
        Dim rdr As SqlClient.SqlDataReader
        Dim dKolic As Decimal
        Dim bTip As String

        ' Both are stored before the checks, so they are set even when the constructor returns
        ' early.
        bImeFajl = ImeFajl
        bVoForm = VoForma
        ' Each empty key shows its own Msg.Por message and returns, so no query runs,
        ' KojTekstEtiketa is left untouched and nothing is printed.
        If SifOrgEd = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        End If
        If SifraDok = "" Then
            Msg.Por("VnTipDok")
            Exit Sub
        End If
        If BrojDok = "" Then
            Msg.Por("VnBrDok")
            Exit Sub
        End If

        cmd = New SqlClient.SqlCommand
        With cmd
            .Connection = modPrv.cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = bProc
            .Parameters.Clear()
            ' The three keys arrive as text and are sent as integers through Konv.ObjVoInt, while
            ' @PecEtik is always sent as "D".
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", CObj(Konv.ObjVoInt(SifOrgEd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", CObj(Konv.ObjVoInt(SifraDok))))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", CObj(Konv.ObjVoInt(BrojDok))))
            .Parameters.Add(New SqlClient.SqlParameter("@PecEtik", CObj("D")))
            ' With RbrStavka at 0 or below, @Rbr is left out entirely rather than sent as 0.
            If RbrStavka > 0 Then
                .Parameters.Add(New SqlClient.SqlParameter("@Rbr", CObj(RbrStavka)))
            End If
        End With
        rdr = cmd.ExecuteReader
        ' Starting at -1 gives the first entry index 0; after the loops iInd is the last index,
        ' and -1 means no entry was built.
        iInd = -1
        While rdr.Read
            bSifArt = Konv.ObjVoStr(rdr("Sifra_Art"))
            ' Abs turns a negative row quantity into a positive label count: Kolic -3 with BrEtik
            ' 1 and KolicPoDok not Ne gives 3 labels.
            dKolic = Math.Abs(Konv.ObjVoDec(rdr("Kolic")))
            ' BrEtik takes precedence over both the row quantity and KolicPoDok. For example,
            ' BrEtik 5 gives 5 labels for any row; with BrEtik 1, a Kolic of 0.4 or KolicPoDok Ne
            ' gives 1.
            If BrEtik > 1 Then
                dKolic = BrEtik
            ElseIf dKolic < 1 OrElse KolicPoDok = DaNe.Ne Then
                dKolic = 1
            End If
            ' The loop runs on a Decimal, so a fractional quantity is cut down: Kolic 2.5 runs dBr
            ' 1 and 2 and gives 2 labels, while 3 gives 3.
            For dBr = 1 To dKolic
                iInd += 1
                ' The array grows by one element per label. Plain ReDim is used only while it is
                ' still Nothing, and each ReDim Preserve after that copies every existing element.
                If KojTekstEtiketa Is Nothing Then
                    ReDim KojTekstEtiketa(iInd)
                Else
                    ReDim Preserve KojTekstEtiketa(iInd)
                End If
                With KojTekstEtiketa(iInd)
                    .bIme = UCase(Konv.ObjVoStr(rdr("ImeArt"))).Trim
                    .bBarkod = Konv.ObjVoStr(rdr("GS1")).Trim
                    .bBarkodPrik = Konv.ObjVoStr(rdr("GS1zagradi")).Trim
                    ' bCount comes from the raw signed Kolic rather than dKolic, so a -3 row
                    ' prints "-3" on each of its 3 labels. "0.###" drops trailing zeros: 2.500
                    ' gives "2.5" and 4 gives "4".
                    .bCount = Konv.ObjVoDec(rdr("Kolic")).ToString("0.###")
                    .bSifra = bSifArt
                    ' The first six characters are taken as three pairs in reverse order: "240315"
                    ' gives "15" & "." & "03" & "." & "24", that is "15.03.24". A value shorter
                    ' than 6 characters leaves bBestBefore unassigned.
                    bRok = Konv.ObjVoStr(rdr("RokRed"))
                    If bRok.Length >= 6 Then
                        .bBestBefore = bRok.Substring(4, 2) & "." & bRok.Substring(2, 2) & "." & bRok.Substring(0, 2)
                    End If
                    ' bBatch and bLot both come from the LotBr column, one through Konv.ObjVoStr
                    ' and the other through TekParam.ZemiStrOdReader.
                    .bBatch = Konv.ObjVoStr(rdr("LotBr"))
                    ' The remaining columns are read by name through TekParam.ZemiStrOdReader; the
                    ' three date fields are then converted with Konv.ObjVoDate from that string.
                    .bRodenoVo = TekParam.ZemiStrOdReader("RodenoVo", rdr)
                    .bOdgledanoVo = TekParam.ZemiStrOdReader("OdgledanoVo", rdr)
                    .bZaklanoVo = TekParam.ZemiStrOdReader("ZaklanoVo", rdr)
                    .bDatKolenje = Konv.ObjVoDate(TekParam.ZemiStrOdReader("Dat_Kolenje", rdr))
                    .bDaSeCuvaDo = TekParam.ZemiStrOdReader("DaSeCuvaDo", rdr)
                    .bRasecenoVo = TekParam.ZemiStrOdReader("RasecenoVo", rdr)
                    .bUvoznik = TekParam.ZemiStrOdReader("Uvoznik", rdr)
                    .bProizPakuv = TekParam.ZemiStrOdReader("ProizPakuv", rdr)
                    .bDatRasekuv = Konv.ObjVoDate(TekParam.ZemiStrOdReader("Dat_Rasekuv", rdr))
                    .bDatRagjanje = Konv.ObjVoDate(TekParam.ZemiStrOdReader("Dat_Ragjanje", rdr))
                    .bRasa = TekParam.ZemiStrOdReader("Rasa", rdr)
                    .bBrMark = TekParam.ZemiStrOdReader("BrMarkicaMajka", rdr)
                    .bBrZdrSert = TekParam.ZemiStrOdReader("BrSertifZdrav", rdr)
                    .bLot = TekParam.ZemiStrOdReader("LotBr", rdr)
                    ' A non-empty TipEtiketa puts its text before ".xml" in the file name:
                    ' "Etik.xml" with "2" gives "Etik2.xml". String.Replace changes every ".xml"
                    ' in the path, not only the extension. An empty TipEtiketa leaves
                    ' TipEtiketaFile unassigned.
                    bTip = TekParam.ZemiStrOdReader("TipEtiketa", rdr)
                    If bTip <> "" Then
                        .TipEtiketaFile = bImeFajl.Replace(".xml", bTip & ".xml")
                    End If
                    .DeklArt = TekParam.ZemiStrOdReader("DeklArt", rdr)
                End With
                ' The stop request is checked after each entry. Exit While leaves both the For and
                ' the While, and entries already built are kept and still printed below.
                If bVoForm.SakaPrekin() Then
                    Exit While
                End If
            Next
        End While
        ' The reader is closed before printing. On a SqlConnection without multiple active result
        ' sets, an open reader blocks every other command on modPrv.cn.
        rdr.Close()
        ' PecatiOpst(1) is called only when at least one entry exists; with no rows, or with no
        ' entries built at all, nothing is printed.
        If iInd >= 0 Then
            PecatiOpst(1)
        End If
    End Sub

End Class
