' Prints one stored document, with its header block, item rows and totals, on a draft printer in a
' fixed layout. Print positions, the printer name, the unit code and the number of rows per page
' come from FaktPec.xml. The header is read through sp_PodigniDokrSite and a footer set through
' NajdiPodZaDok. All item rows are then loaded into an array before anything is printed. Each
' row's prices, amount and tax-band sums are derived as it is printed, and the header block is
' repeated on each new page. Both readers use the shared connection cn, and each reader is closed
' before the next command executes, since one connection carries one open reader at a time.
Imports System.Data.SqlClient

Partial Public Class IzvMater
    ''' <summary>
    ''' Loads and prints the document whose keys are SifOrgEd, SifTipDok and BrDok. Those keys are
    ''' converted to Int16, Int16 and Int32, so non-numeric or out-of-range text throws before any
    ''' printing. KojObrazec selects the issuer and receiver labels and the footer group. A
    ''' non-empty SegaIgraOrgEdPrima limits documents whose Sifra_Za is 3 to that one receiver code.
    ''' </summary>
    Private Shared Sub FaktBull(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal SifTipDok As String, ByVal BrDok As String, ByVal SegaIgraOrgEdPrima As String, _
        ByVal KojObrazec As TipObrazec, _
        ByVal PoOpseg As Boolean, _
        ByVal Smetka As DaNe)
        ' Kept index-aligned with Stavki: both arrays are resized together, once for each row
        ' read.
        Dim ImaKomerc() As Integer = Nothing
        Dim Stavki() As Stavr = Nothing

        Dim KupName As String = Nothing
        Dim KupAdresa As String = Nothing
        Dim KupPosta As String = Nothing
        Dim KupSMesto As String = Nothing
        Dim PrimName As String = Nothing
        Dim PrimAdresa As String = Nothing
        Dim PrimPosta As String = Nothing
        Dim PrimSMesto As String = Nothing
        Dim SifKup As String
        Dim SifObj As String
        Dim SifPrim As String
        Dim SifraZa As String
        Dim SifZa As String
        Dim SifPat As String = ""
        Dim NarSif As String = Nothing
        Dim NarBr As String = Nothing
        Dim NarOed As String = Nothing
        Dim MestoIsp As String = Nothing
        Dim KojaSmetka As String
        Dim TekstPosleStavki As String = ""

        Dim IzdadenoOd As String
        Dim PrimenoVo As String
        Dim IdentifBr As String
        Dim Ispratnica As String
        Dim SifOper As String
        Dim SifOpIz As String

        Dim ImeFirma As String
        Dim CijaFakt As String
        Dim KompFirma As String
        Dim FraKompjFont As String
        Dim FraFrapLab As String
        Dim Draft15 As String
        Dim konst15Naz As String
        Dim TipPod As String

        Dim ImePret As String = Nothing
        Dim PodLab1 As String = Nothing, PodLab2 As String = Nothing, PodLab3 As String = Nothing, PodLab4 As String = Nothing
        Dim PodLab5 As String = Nothing, PodLab6 As String = Nothing, PodLab7 As String = Nothing
        Dim PodZnak1 As String = Nothing, PodZnak2 As String = Nothing, PodZnak3 As String = Nothing, PodZnak4 As String = Nothing
        Dim PodZnak5 As String = Nothing, PodZnak6 As String = Nothing, PodZnak7 As String = Nothing
        Dim KomercFormat As String = Nothing
        Dim PecVreme As String = Nothing
        Dim PodBroj1 As Integer, PodBroj2 As Integer, PodBroj3 As Integer
        Dim Font1 As Font = Nothing, Font2 As Font = Nothing, Font3 As Font = Nothing, Font4 As Font = Nothing
        Dim Font5 As Font = Nothing, Font6 As Font = Nothing, Font7 As Font = Nothing, Font8 As Font = Nothing
        Dim Koord1 As Koordinati, Koord2 As Koordinati, Koord3 As Koordinati, Koord4 As Koordinati
        Dim Koord5 As Koordinati, Koord6 As Koordinati, Koord7 As Koordinati, Koord8 As Koordinati

        Dim cmdStavPoDo As SqlCommand, cmdDokr As SqlCommand, rdrStavPoDo As SqlDataReader, StrQueryStavPoDo As String
        Dim PrnDirNFra As PrnDraft.DraftPrn
        Dim TipDok As BazaTipDok
        Dim BazaOE As BazaOrgEd
        Dim Patnik As BazaPatnici
        Dim Virman As ZemiVirman
        Dim Greska As Greski

        Dim DatumDok As DateTime
        Dim DatumRok As DateTime
        Dim DatumStavka As DateTime
        Dim ImaDok As Boolean

        Dim PosledenIndeks As Integer
        Dim Br As Integer
        Dim BrRed As Integer
        Dim BrRedNaStrana As Integer
        ' Page counter used for the "Strana:" label. That label is printed only in the new-page
        ' block, so the first page shows no number and the second shows 2.
        Dim BrSnim As Integer = 1
        Dim PozY As Single
        Dim VisProred As Single

        Dim EdMera As String
        Dim SifraArt As String
        Dim ImeArt As String
        Dim CenaBezDanok As Decimal, CenaSoDanok As Decimal
        Dim CenaBezDanokStr As String, CenaSoDanokStr As String
        Dim KolNab As Decimal, KolMag As Decimal
        Dim KolNabStr As String, KolMagStr As String
        Dim ProcDanok As Decimal, ProcDanokStr As String
        Dim IznDanok As Decimal, IznDanokStr As String
        Dim Iznos As Decimal, IznosStr As String
        ' These running totals and the two tax-band sums start at zero and only grow inside the
        ' row loop.
        Dim VkIznos As Decimal, VkKolNab As Decimal, VkKolMag As Decimal
        Dim IznDanok5 As Decimal, Osnova5 As Decimal
        Dim IznDanok18 As Decimal, Osnova18 As Decimal

        cmdStavPoDo = New SqlCommand
        cmdDokr = New SqlCommand
        CijaFakt = TekParam.ZemiStr("CijaFakt").Trim
        StrQueryStavPoDo = "sp_StavkiPoDok"
        PrnDirNFra = New PrnDraft.DraftPrn
        TipDok = New BazaTipDok
        BazaOE = New BazaOrgEd

        SifPrim = ""
        SifZa = ""
        Ispratnica = ""
        SifOper = ""
        SifOpIz = ""
        ImeFirma = TekParam.ZemiStr("KojaFirma").Trim
        PozY = 0
        ' Returns without printing if the document type cannot be loaded. TipDok later supplies
        ' PecBrDok and NaslovDok.
        If Not TipDok.Podigni(SifTipDok, PodigniOpcii.Postoecki, Greska) Then Exit Sub

        KompFirma = TekParam.ZemiStr("pakuv_draft")
        FraKompjFont = TekParam.ZemiStr("fra_stil")

        ' The condensed font name depends on the Draft15 setting: "D" selects Cond15, and any
        ' other value selects Condensed.
        Draft15 = Zemi.Draft15
        konst15Naz = "Condensed"
        If Draft15 = "D" Then konst15Naz = "Cond15"

        FraFrapLab = ""
        ' fra_stil is split into its first and second characters. For example, "AC" leaves
        ' FraKompjFont = "A" and FraFrapLab = "C". The next check then turns that "C" into "D" and
        ' sets MaliDefSifra to 11.
        If FraKompjFont.Length > 1 Then
            FraFrapLab = FraKompjFont.Substring(1, 1)
            FraKompjFont = FraKompjFont.Substring(0, 1)
        End If
        Dim MaliDefSifra As Integer = 0
        If FraFrapLab = "C" Then MaliDefSifra = 11 : FraFrapLab = "D"

        Virman = New ZemiVirman
        ' Printer name handed to PostaviPrinter together with the font height and width read
        ' below.
        Dim Stamp As String = Konv.ObjVoStr(ZemiVirman.ZemiXMLOpst(PatekaKonfig, "FaktPec.xml", "Stampac"))
        ' Unit code that decides which quantity column a row uses. A row whose trimmed unit
        ' matches it, case-insensitively, goes to the first column.
        Dim sifraEd As String = Konv.ObjVoStr(ZemiVirman.ZemiXMLOpst(PatekaKonfig, "FaktPec.xml", "Edm"))
        ' Maximum item rows per page. The paging counter in the row loop compares against it.
        Dim BrStavkiPoStr As Short = Konv.TxtVoInt16(ZemiVirman.ZemiXMLOpst(PatekaKonfig, "FaktPec.xml", "BrStavki"))
        Dim SirFont As Short = Konv.TxtVoInt16(ZemiVirman.ZemiXMLOpst(PatekaKonfig, "FaktPec.xml", "SirFakt"))
        Dim VisFont As Short = Konv.TxtVoInt16(ZemiVirman.ZemiXMLOpst(PatekaKonfig, "FaktPec.xml", "VisFakt"))
        ' Every X position below adds LeftMargin and every Y adds TopMargin. For example, LMarg 10
        ' and KomintX 5 give KomIntLevX = 15.
        Dim LeftMargin As Single = Konv.TxtVoInt16(ZemiVirman.ZemiXMLOpst(PatekaKonfig, "FaktPec.xml", "LMarg"))
        Dim TopMargin As Single = Konv.TxtVoInt16(ZemiVirman.ZemiXMLOpst(PatekaKonfig, "FaktPec.xml", "TMarg"))
        Dim KomIntLevX As Single = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(PatekaKonfig, "FaktPec.xml", "KomintX")) + LeftMargin
        Dim KomIntTopY As Single = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(PatekaKonfig, "FaktPec.xml", "KomintY")) + TopMargin
        Dim ImePretX As Single = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(PatekaKonfig, "FaktPec.xml", "ImePretX")) + LeftMargin
        Dim ImePretY As Single = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(PatekaKonfig, "FaktPec.xml", "ImePretY")) + TopMargin
        Dim SerBrCrtA1 As Single = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(PatekaKonfig, "FaktPec.xml", "SerBrX")) + LeftMargin
        Dim SerBrCrtA2 As Single = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(PatekaKonfig, "FaktPec.xml", "SerBrY")) + TopMargin
        Dim Opis1X As Single = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(PatekaKonfig, "FaktPec.xml", "Opis1X")) + LeftMargin
        Dim Opis1Y As Single = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(PatekaKonfig, "FaktPec.xml", "Opis1Y")) + TopMargin
        Dim Opis2X As Single = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(PatekaKonfig, "FaktPec.xml", "Opis2X")) + LeftMargin
        Dim Opis2Y As Single = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(PatekaKonfig, "FaktPec.xml", "Opis2Y")) + TopMargin
        Dim DatumX As Single = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(PatekaKonfig, "FaktPec.xml", "DatumX")) + LeftMargin
        Dim DatumY As Single = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(PatekaKonfig, "FaktPec.xml", "DatumY")) + TopMargin
        Dim NaslovX As Single = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(PatekaKonfig, "FaktPec.xml", "NaslovX")) + LeftMargin
        Dim NaslovY As Single = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(PatekaKonfig, "FaktPec.xml", "NaslovY")) + TopMargin
        Dim StavkiX As Single = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(PatekaKonfig, "FaktPec.xml", "StavkiX")) + LeftMargin
        Dim StavkiY As Single = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(PatekaKonfig, "FaktPec.xml", "StavkiY")) + TopMargin
        ' ZbVkIznV is later added to StavkiY, so it places the quantity-total row relative to the
        ' row area rather than absolutely.
        Dim ZbVkIznK As Single = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(PatekaKonfig, "FaktPec.xml", "VkKolX")) + LeftMargin
        Dim ZbVkIznV As Single = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(PatekaKonfig, "FaktPec.xml", "VkKolY")) + TopMargin
        Dim ZbIznOsnX As Single = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(PatekaKonfig, "FaktPec.xml", "TarifiX")) + LeftMargin
        Dim ZbIznOsnY As Single = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(PatekaKonfig, "FaktPec.xml", "TarifiY")) + TopMargin
        Dim ZaNaplX As Single = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(PatekaKonfig, "FaktPec.xml", "ZaNaplX")) + LeftMargin
        Dim ZaNaplY As Single = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(PatekaKonfig, "FaktPec.xml", "ZaNaplY")) + TopMargin
        Dim StranaX As Single = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(PatekaKonfig, "FaktPec.xml", "StranaX")) + LeftMargin
        Dim StranaY As Single = Konv.TxtVoSingle(ZemiVirman.ZemiXMLOpst(PatekaKonfig, "FaktPec.xml", "StranaY")) + TopMargin

        IzdadenoOd = ""
        PrimenoVo = ""
        IdentifBr = ""
        SifraZa = ""

        ' Header query. The Try opens only after ExecuteReader succeeds, so Finally closes a
        ' reader that really exists.
        With cmdDokr
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniDokrSite"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", Convert.ToInt16(SifTipDok)))
            .Parameters.Add(New SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))
            rdrStavPoDo = .ExecuteReader()
        End With
        Try
        ' Today is only a placeholder. The method exits later if no header row is found, so this
        ' value is never printed.
        DatumRok = DateTime.Today
        ImaDok = False
        If rdrStavPoDo.Read() Then
            SifraZa = Convert.ToString(rdrStavPoDo("Sifra_Za"))
            ' When Sifra_Za is not 3, the organisational unit is the issuer for Trebuvanje and the
            ' receiver for Priemnica. The partner comes from Sifra_Kup. Any other form type leaves
            ' all three label strings empty.
            If SifraZa <> "3" Then
                If KojObrazec = TipObrazec.Trebuvanje OrElse KojObrazec = TipObrazec.Priemnica Then
                    If KojObrazec = TipObrazec.Trebuvanje Then
                        IzdadenoOd = "Izdadeno od: " & Convert.ToString(rdrStavPoDo("Sifra_OE")).Trim & "  " & Convert.ToString(rdrStavPoDo("ImeOrg")).Trim
                    Else
                        IzdadenoOd = "Priem vo: " & Convert.ToString(rdrStavPoDo("Sifra_OE")).Trim & "  " & Convert.ToString(rdrStavPoDo("ImeOrg")).Trim
                    End If
                    PrimenoVo = Convert.ToString(rdrStavPoDo("Sifra_Kup")) & " " & Convert.ToString(rdrStavPoDo("ImeKup")).Trim
                    IdentifBr = Convert.ToString(rdrStavPoDo("Identif_Br")).Trim
                End If
            ElseIf KojObrazec = TipObrazec.Priemnica Then
                IzdadenoOd = "Izdadeno od: " & Convert.ToString(rdrStavPoDo("Sifra_Prim")).Trim & "  " & Convert.ToString(rdrStavPoDo("ImePrim")).Trim
                PrimenoVo = "Priem vo: " & Convert.ToString(rdrStavPoDo("Sifra_OE")).Trim & "  " & Convert.ToString(rdrStavPoDo("ImeOrg")).Trim
                IdentifBr = Convert.ToString(rdrStavPoDo("Identif_Br")).Trim
            ElseIf KojObrazec = TipObrazec.Trebuvanje Then
                IzdadenoOd = "Izdadeno od: " & Convert.ToString(rdrStavPoDo("Sifra_OE")).Trim & "  " & Convert.ToString(rdrStavPoDo("ImeOrg")).Trim
                PrimenoVo = "Priem vo: " & Convert.ToString(rdrStavPoDo("Sifra_Prim")).Trim & "  " & Convert.ToString(rdrStavPoDo("ImePrim")).Trim
                IdentifBr = Convert.ToString(rdrStavPoDo("Identif_Br")).Trim
            End If
            Ispratnica = Konv.ObjVoStr(rdrStavPoDo("ispratnica"))
            SifOper = Konv.ObjVoStr(rdrStavPoDo("Sifra_Oper"))
            SifOpIz = Konv.ObjVoStr(rdrStavPoDo("Sifra_Opiz"))
            SifPat = Konv.ObjVoStr(rdrStavPoDo("Sifra_Pat"))
            NarSif = Konv.ObjVoStr(rdrStavPoDo("Sifra_Nar"))
            NarBr = Konv.ObjVoStr(rdrStavPoDo("Broj_Nar"))
            NarOed = Konv.ObjVoStr(rdrStavPoDo("Sifra_OeNar"))
            ImaDok = True
            ' The due date is the document date plus Rok days. For example, Rok 15 gives a date 15
            ' days after Datum_Dok. A null Rok or Datum_Dok makes Convert throw here.
            DatumRok = DateAdd(DateInterval.Day, Convert.ToDouble(rdrStavPoDo("Rok")), Convert.ToDateTime(rdrStavPoDo("Datum_Dok")))
            SifZa = Convert.ToString(rdrStavPoDo("Sifra_za"))
            DatumDok = Convert.ToDateTime(rdrStavPoDo("Datum_Dok"))
            MestoIsp = Konv.ObjVoStr(rdrStavPoDo("MestoIsporaka")).Trim
            ' Documents with Sifra_Za 3 take only the receiver code. The customer and object name
            ' and address fields stay Nothing, and their printed lines come out empty or as bare
            ' separators.
            If SifZa = "3" Then
                SifPrim = Convert.ToString(rdrStavPoDo("Sifra_Prim"))
                SifObj = ""
            Else
                SifKup = Convert.ToString(rdrStavPoDo("Sifra_Kup"))
                KupName = Convert.ToString(rdrStavPoDo("ImeKup")).Trim
                KupAdresa = Konv.ObjVoStr(rdrStavPoDo("Adresa")).Trim
                KupPosta = Konv.ObjVoStr(rdrStavPoDo("Posta")).Trim
                KupSMesto = Konv.ObjVoStr(rdrStavPoDo("SMesto")).Trim
                SifObj = Konv.ObjVoStr(rdrStavPoDo("Sifra_Obj"))
                PrimName = Konv.ObjVoStr(rdrStavPoDo("ImeObj")).Trim
                PrimAdresa = Konv.ObjVoStr(rdrStavPoDo("OAdresa")).Trim
                PrimPosta = Konv.ObjVoStr(rdrStavPoDo("OPosta")).Trim
                PrimSMesto = Konv.ObjVoStr(rdrStavPoDo("OSMesto")).Trim
            End If
            KojaSmetka = Konv.ObjVoStr(rdrStavPoDo("KojaSmetka"))
            TekstPosleStavki = Konv.ObjVoStr(rdrStavPoDo("TekstPosle"))
        End If
        Finally
            ' Closing in Finally frees the shared connection for the item query even when a column
            ' conversion throws.
            rdrStavPoDo.Close()
        End Try

        ' The place comes from the document's own MestoIsporaka, then the object's city, then the
        ' customer's city. A leading space is always added because the result is appended directly
        ' after the date. For example, an empty MestoIsporaka and an OSMesto of X give " X".
        If MestoIsp = "" AndAlso PrimSMesto <> "" Then
            MestoIsp = " " & PrimSMesto
        ElseIf MestoIsp = "" AndAlso PrimSMesto = "" Then
            MestoIsp = " " & KupSMesto
        Else
            MestoIsp = " " & MestoIsp
        End If

        ' Nothing is printed for a document with no header row.
        If Not ImaDok Then Exit Sub
        ' A plain string comparison, so differently padded or zero-prefixed codes do not match,
        ' and the document is skipped.
        If SifZa = "3" AndAlso SegaIgraOrgEdPrima <> "" AndAlso SifPrim <> SegaIgraOrgEdPrima Then Exit Sub

        ' Sifra_Za 3 selects PR regardless of form type. Both Ispratnica forms select IS, and
        ' every other case selects FA.
        If SifZa = "3" Then
            TipPod = "PR"
        ElseIf KojObrazec = TipObrazec.IspratnicaBezVrednost Or KojObrazec = TipObrazec.IspratnicaSoVrednost Then
            TipPod = "IS"
        Else
            TipPod = "FA"
        End If

        ' Of the many values this call fills, only ImePret, PecVreme and KomercFormat are read
        ' later in this method.
        NajdiPodZaDok(TipPod, Convert.ToInt32(SifOrgEd), Convert.ToInt32(SifTipDok), ImePret, "", "", "", "", "", "", "", _
            PodLab1, PodLab2, PodLab3, PodLab4, PodLab5, PodLab6, _
            Font1, Font2, Font3, Font4, Font5, Font6, Font7, Font8, _
            Koord1, Koord2, Koord3, PodBroj1, PodZnak1, PodZnak2, PodZnak3, PodZnak4, PodZnak5, PodZnak6, PodBroj2, PodBroj3, PodLab7, _
            Koord4, Koord5, Koord6, Koord7, KomercFormat, PodZnak7, 0, 0, PecVreme, Koord8, "", "", "", "", "", "")

        ' KomercFormat "D" appends the name from BazaPatnici, and "S" keeps only the code after
        ' the prefix. Any other format or a failed lookup leaves SifPat as the bare code. For
        ' example, "D" gives "Komercijalist: 12 " followed by the name.
        If SifPat.Trim <> "" Then
            Patnik = New BazaPatnici
            If Patnik.Podigni(SifPat, PodigniOpcii.Postoecki, Greska) Then
                If KomercFormat = "D" Then
                    SifPat = "Komercijalist: " & SifPat & " " & Patnik.Ime
                ElseIf KomercFormat = "S" Then
                    SifPat = "Komercijalist: " & SifPat
                End If
            End If
        End If

        DatumStavka = DateTime.Today
        With cmdStavPoDo
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            ' FraPodr values A and K both choose sp_StavkiPoDokPoIme and add @Podr below. Any
            ' other value uses sp_StavkiPoDok without that parameter. @Sifra_Prim and @Imadodatna
            ' are always passed as DB null.
            If TekParam.FraPodr = "A" Then
                .CommandText = "sp_StavkiPoDokPoIme"
            ElseIf TekParam.FraPodr = "K" Then
                .CommandText = "sp_StavkiPoDokPoIme"
            Else
                .CommandText = "sp_StavkiPoDok"
            End If
            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", Convert.ToInt16(SifTipDok)))
            .Parameters.Add(New SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))
            .Parameters.Add(New SqlParameter("@Sifra_Prim", DBNull.Value))
            .Parameters.Add(New SqlParameter("@Imadodatna", DBNull.Value))
            If TekParam.FraPodr = "A" OrElse TekParam.FraPodr = "K" Then
                .Parameters.Add(New SqlParameter("@Podr", TekParam.FraPodr))
            End If
            rdrStavPoDo = .ExecuteReader()
        End With

        ' -1 marks an empty list. With no rows, Stavki stays Nothing and the print loop from 0 to
        ' -1 runs zero times, so only the header blocks and zero totals print.
        PosledenIndeks = -1
        Try
        While rdrStavPoDo.Read()
            PosledenIndeks = PosledenIndeks + 1
            ' Each row grows both arrays by one element, preserving the earlier rows.
            ReDim Preserve Stavki(PosledenIndeks)
            ReDim Preserve ImaKomerc(PosledenIndeks)
            With Stavki(PosledenIndeks)
                DatumStavka = Convert.ToDateTime(rdrStavPoDo("datum_dok"))
                .STSifra_Art = Convert.ToString(rdrStavPoDo("Sifra_Art"))
                .STImeArt = Convert.ToString(rdrStavPoDo("ImeArt"))
                .STEdMera = Konv.ObjVoStr(rdrStavPoDo("SEdmera"))
                .STDanDokCena = Convert.ToString(rdrStavPoDo("DanDokCena"))
                .STDokCena = Convert.ToDecimal(Format(rdrStavPoDo("DokCena"), ""))
                .STUces = Konv.ObjVoDec(rdrStavPoDo("uces"))
                .STPOsn = Konv.ObjVoDec(rdrStavPoDo("posn"))
                .STKolic = Konv.ObjVoDec(rdrStavPoDo("Kolic"))
                EdMera = .STEdMera
                ' Each row's Kolic lands in exactly one of STNabCena or STMagCena, which later
                ' feed the two quantity columns and their totals. Only the row's unit is trimmed,
                ' not sifraEd.
                If UCase(.STEdMera).Trim = UCase(sifraEd) Then
                    .STNabCena = Konv.ObjVoDec(rdrStavPoDo("Kolic"))
                Else
                    .STMagCena = Konv.ObjVoDec(rdrStavPoDo("Kolic"))
                End If
                .STVlIzl = Konv.ObjVoStr(rdrStavPoDo("VlIzl"))
                .STImeArt2 = Konv.ObjVoStr(rdrStavPoDo("ImeArt2"))
                ImaKomerc(PosledenIndeks) = Konv.ObjVoInt(rdrStavPoDo("ImaKomerc"))
            End With
        End While
        Finally
            rdrStavPoDo.Close()
        End Try

        ' Printing starts only after both readers are closed. Everything up to the row loop is the
        ' first page's header block, repeated in the new-page block.
        PrnDirNFra.PostaviPrinter(Stamp, VisFont, SirFont)
        PrnDirNFra.PostaviNeDraftFont(TekProm.fontTek, 14)
        If ImePret.Trim <> "" Then
            PrnDirNFra.PostaviY(ImePretY)
            PrnDirNFra.PecatiRed(ImePretX, ImePret)
        End If
        PrnDirNFra.PostaviFont(konst15Naz)
        If PecVreme = "D" Then
            PrnDirNFra.PecXY0(0, 0, "Vreme na pe~atewe: " & Format(DateTime.Now, "dd.MM.yyyy HH:mm:ss"))
        End If
        PrnDirNFra.PostaviNeDraftFont(TekProm.fontTek, 12)
        PrnDirNFra.PostaviY(KomIntTopY)
        PrnDirNFra.PecatiRed(KomIntLevX, KupName)
        PrnDirNFra.PecatiRed(KomIntLevX, KupAdresa)
        PrnDirNFra.PecatiRed(KomIntLevX, KupPosta & " " & KupSMesto)
        PrnDirNFra.PostaviFont("Normal")
        ' A PecBrDok of "N" suppresses the document number line. The title line further down still
        ' carries the number.
        If TipDok.PecBrDok <> "N" Then
            PrnDirNFra.PostaviY(SerBrCrtA2)
            PrnDirNFra.PecatiRed(SerBrCrtA1, UnvFormat.OeDokBroj(SifOrgEd, SifTipDok, BrDok))
        End If
        PrnDirNFra.PostaviY(Opis2Y)
        PrnDirNFra.PecatiRed(Opis2X, PrimName)
        PrnDirNFra.PecatiRed(Opis2X, PrimAdresa & ", " & PrimSMesto)
        PrnDirNFra.PecatiRed(Opis2X, PrimPosta & ", " & PrimSMesto)
        PrnDirNFra.PostaviY(Opis1Y)
        PrnDirNFra.PecatiRed(Opis1X, UnvFormat.OeDokBroj(NarOed, NarSif, NarBr))
        PrnDirNFra.PecatiRed(Opis1X, DatumRok.ToShortDateString)
        PrnDirNFra.PostaviNeDraftFont(TekProm.fontTek, 14)
        PrnDirNFra.PostaviY(NaslovY)
        PrnDirNFra.PecatiRed(NaslovX, TipDok.NaslovDok & " " & UnvFormat.OeDokBroj(SifOrgEd, SifTipDok, BrDok))
        PrnDirNFra.PostaviFont("Normal")
        PrnDirNFra.PostaviY(DatumY)
        PrnDirNFra.PecatiRed(DatumX, Format(DatumDok, "dd/MM/yyyy") & MestoIsp)
        PrnDirNFra.PostaviY(StavkiY)
        PrnDirNFra.PostaviFont(konst15Naz)
        VisProred = Konv.TxtVoSingle(Zemi.DraftFaktVisProred)

        BrRed = -1
        For Br = 0 To PosledenIndeks
            BrRed = BrRed + 1
            With Stavki(Br)
                SifraArt = .STSifra_Art
                ImeArt = .STImeArt
                ' A DanDokCena of "D" means DokCena already includes tax. For example, 118 with
                ' 18% tax and a 10% discount gives a net of 118/1.18*0.9 = 90 and a gross of
                ' 118*0.9 = 106.20. Otherwise DokCena is net: 100 gives a net of 90 and a gross of
                ' 100*1.18*0.9 = 106.20.
                If .STDanDokCena = "D" Then
                    CenaBezDanok = .STDokCena / (1 + .STPOsn / 100) * (1 - .STUces / 100)
                    CenaSoDanok = .STDokCena * (1 - .STUces / 100)
                Else
                    CenaBezDanok = .STDokCena * (1 - .STUces / 100)
                    CenaSoDanok = .STDokCena * (1 + .STPOsn / 100) * (1 - .STUces / 100)
                End If
                CenaBezDanokStr = Format(CenaBezDanok, "#,###,###0.00")
                CenaSoDanokStr = Format(CenaSoDanok, "#,###,###0.00")

                ' A zero quantity prints as blank, but it is still added to the total. The first
                ' column shows three decimals.
                KolNab = Konv.ObjVoDec(.STNabCena)
                VkKolNab = VkKolNab + KolNab
                If KolNab <> 0 Then
                    KolNabStr = Format(KolNab, "#,###,###0.000")
                Else
                    KolNabStr = ""
                End If

                KolMag = Konv.ObjVoDec(.STMagCena)
                VkKolMag = VkKolMag + KolMag
                ' The "#0" format rounds the second quantity to a whole number when printed, while
                ' VkKolMag keeps the exact sum.
                If KolMag <> 0 Then
                    KolMagStr = Format(KolMag, "#0")
                Else
                    KolMagStr = ""
                End If

                ProcDanok = .STPOsn
                ProcDanokStr = Format(ProcDanok, "#0")
                ' Tax is quantity times net price times rate, and the amount is gross price times
                ' quantity. With quantity 2, net 90, gross 106.20 and 18%, the tax is 32.40 and
                ' the amount 212.40.
                IznDanok = .STKolic * CenaBezDanok * ProcDanok / 100
                IznDanokStr = Format(IznDanok, "#,###,###0.00")
                Iznos = CenaSoDanok * .STKolic
                IznosStr = Format(Iznos, "#,###,###0.00")
                VkIznos = VkIznos + Iznos

                ' Rates above 0 and below 15 are summed into the band printed as 5, and rates of
                ' 15 or more into the band printed as 18. A 10% row therefore appears under 5, and
                ' rows at 0% or below join neither band.
                If .STPOsn < 15 AndAlso .STPOsn > 0 Then
                    IznDanok5 = IznDanok5 + (CenaSoDanok - CenaBezDanok) * .STKolic
                    Osnova5 = Osnova5 + CenaBezDanok * .STKolic
                ElseIf .STPOsn >= 15 Then
                    IznDanok18 = IznDanok18 + (CenaSoDanok - CenaBezDanok) * .STKolic
                    Osnova18 = Osnova18 + CenaBezDanok * .STKolic
                End If
            End With

            ' The counter starts at 0, so with BrStavkiPoStr = 20 rows 1 to 20 fill page 1,
            ' and row 21 opens page 2 and becomes its row 1. With a value of 0, a new page
            ' starts before every row, including the first.
            BrRedNaStrana = BrRedNaStrana + 1
            If BrRedNaStrana > BrStavkiPoStr Then
                BrRedNaStrana = 1
                ' The new-page block repeats the first page's header, adds the page number and
                ' resets Y to the row start. The row that triggered the break then prints first on
                ' the new page.
                PrnDirNFra.NovaStrana()
                BrSnim = BrSnim + 1
                PrnDirNFra.PostaviNeDraftFont(TekProm.fontTek, 14)
                If ImePret.Trim <> "" Then
                    PrnDirNFra.PostaviY(ImePretY)
                    PrnDirNFra.PecatiRed(ImePretX, ImePret)
                End If
                PrnDirNFra.PostaviFont(konst15Naz)
                If PecVreme = "D" Then
                    PrnDirNFra.PecXY0(0, 0, "Vreme na pe~atewe: " & Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss"))
                End If
                PrnDirNFra.PostaviNeDraftFont(TekProm.fontTek, 12)
                PrnDirNFra.PostaviY(KomIntTopY)
                PrnDirNFra.PecatiRed(KomIntLevX, KupName)
                PrnDirNFra.PecatiRed(KomIntLevX, KupAdresa)
                PrnDirNFra.PecatiRed(KomIntLevX, KupPosta & " " & KupSMesto)
                PrnDirNFra.PostaviFont("Normal")
                If TipDok.PecBrDok <> "N" Then
                    PrnDirNFra.PostaviY(SerBrCrtA2)
                    PrnDirNFra.PecatiRed(SerBrCrtA1, UnvFormat.OeDokBroj(SifOrgEd, SifTipDok, BrDok))
                End If
                PrnDirNFra.PostaviY(Opis2Y)
                PrnDirNFra.PecatiRed(Opis2X, PrimName)
                PrnDirNFra.PecatiRed(Opis2X, PrimAdresa & ", " & PrimSMesto)
                PrnDirNFra.PecatiRed(Opis2X, PrimPosta & ", " & PrimSMesto)
                PrnDirNFra.PostaviY(Opis1Y)
                PrnDirNFra.PecatiRed(Opis1X, UnvFormat.OeDokBroj(NarOed, NarSif, NarBr))
                PrnDirNFra.PecatiRed(Opis1X, DatumRok.ToShortDateString)
                PrnDirNFra.PostaviNeDraftFont(TekProm.fontTek, 14)
                PrnDirNFra.PostaviY(NaslovY)
                PrnDirNFra.PecatiRed(NaslovX, TipDok.NaslovDok & " " & UnvFormat.OeDokBroj(SifOrgEd, SifTipDok, BrDok))
                PrnDirNFra.PostaviFont("Normal")
                PrnDirNFra.PostaviY(DatumY)
                PrnDirNFra.PecatiRed(DatumX, Format(DatumDok, "dd/MM/yyyy") & MestoIsp)
                PrnDirNFra.PostaviFont(konst15Naz)
                PrnDirNFra.PostaviY(StranaY)
                PrnDirNFra.PecatiRed(StranaX, "Strana: " & Konv.ObjVoStr(BrSnim))
                PrnDirNFra.PostaviY(StavkiY)
            End If

            ' Fixed column widths of 54, 11, 8, 12, 5, 11, 12 and 12 characters. PadRight and
            ' PadLeft never truncate, so a code and name longer than 54 characters push every
            ' later column to the right.
            PrnDirNFra.PecatiRed(StavkiX, (SifraArt & "  " & ImeArt).PadRight(54) & KolNabStr.PadLeft(11) & KolMagStr.PadLeft(8) & CenaBezDanokStr.PadLeft(12) & ProcDanokStr.PadLeft(5) & IznDanokStr.PadLeft(11) & CenaSoDanokStr.PadLeft(12) & IznosStr.PadLeft(12))
        Next

        PrnDirNFra.PozicijaPoY(PozY)
        PrnDirNFra.PostaviY(StavkiY + ZbVkIznV)
        ' A padding of 65 is 54 + 11, which right-aligns the first quantity total under its
        ' column. The 8-character field sits under the second column.
        PrnDirNFra.PecatiRed(StavkiX, Format(VkKolNab, "#,###,###0.000").PadLeft(65) & Format(VkKolMag, "#0").PadLeft(8))
        PrnDirNFra.PostaviY(ZbIznOsnY)
        ' A band line appears only when its summed tax is positive. The rate label is fixed text,
        ' not the rows' actual percentage.
        If IznDanok5 > 0 Then
            PrnDirNFra.PecatiRed(ZbIznOsnX, Format(Osnova5, "###,###,###,###0.00").PadLeft(15) & "5".PadLeft(4) & Format(IznDanok5, "###,###,###,###0.00").PadLeft(12))
        End If
        If IznDanok18 > 0 Then
            PrnDirNFra.PecatiRed(ZbIznOsnX, Format(Osnova18, "###,###,###,###0.00").PadLeft(15) & "18".PadLeft(4) & Format(IznDanok18, "###,###,###,###0.00").PadLeft(12))
        End If
        ' Totals of 99999 or more stay in the condensed font set before the rows. Smaller totals
        ' switch to Normal.
        If VkIznos < 99999 Then
            PrnDirNFra.PostaviFont("Normal")
        End If
        PrnDirNFra.PostaviY(ZaNaplY)
        ' Math.Round on a Decimal rounds half to even, so 212.50 prints as 212.00 and 213.50 as
        ' 214.00. The two decimals are always zero.
        PrnDirNFra.PecatiRed(ZaNaplX, Format(Math.Round(VkIznos), "#,###,###0.00"))
        PrnDirNFra.ZavrsiPrinter(0, "")
        ' Lets the UI message loop run once the print job has been handed off.
        Application.DoEvents()
    End Sub
End Class
