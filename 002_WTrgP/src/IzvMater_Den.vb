' Prints a draft-style document (invoice, dispatch note, requisition or receipt) for one
' organisational unit, document type and document number, through a PrnDraft printer object.
' DraftPList first loads the document header with sp_PodigniDokrSite and then the company data
' from NajdiPodZaDok. For invoices it can swap in a bank account, and it then reads all item rows
' into an array before printing anything. Printing follows a fixed order: company block, title,
' parties, date, item table with page breaks, total, closing text, footer texts and signatures.
' The printer must be set up with PostaviPrinter before any line is printed, and ZavrsiPrinter
' ends the job.
Imports WTrgP.KonverzijaPodataka
Imports WTrgP.TipUtvrduvanje

Partial Public Class IzvMater
    ''' <summary>
    ''' Returns without printing if the document type cannot be loaded, if no header row exists, or
    ''' if the document is for a receiving unit (Sifra_Za "3") that differs from SegaIgraOrgEdPrima
    ''' when that filter is non-empty. SifOrgEd, SifTipDok and BrDok must be numeric text, because
    ''' they are converted to Int16, Int16 and Int32 for the queries.
    ''' </summary>
    Private Shared Sub DraftPList(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal SifTipDok As String, ByVal BrDok As String, ByVal SegaIgraOrgEdPrima As String, ByVal KojObrazec As TipObrazec, ByVal PoOpseg As Boolean, ByVal Smetka As DaNe)
        Dim ImaKomerc() As Integer
        Dim Adresa As String
        Dim AdresaFirma As String
        Dim PodStr5 As String
        Dim PodStr4 As String
        Dim BankaFirm As String
        Dim PotpisGore As String
        Dim PotpisDolu As String
        Dim ZadArt As String
        Dim cm As SqlClient.SqlCommand
        Dim cm2 As SqlClient.SqlCommand
        Dim FraStilPismo As String
        Dim DanBrFirm As String
        Dim PodInt3 As Integer
        Dim PodInt2 As Integer
        Dim prn As PrnDraft.DraftPrn
        Dim TelefaxFirm As String
        Dim fntArial14B, fntArial14BI, fntArial10, fntArial10B, fntArial10BI, fntArial11B, fntArial12B, fntArial12 As Font
        Dim fra_stil As String
        Dim Identif_Br As String
        Dim PodInt1 As Integer
        Dim ImaDok As Boolean
        Dim ImeKup As String
        Dim ImeObj As String
        Dim NazivFirma As String
        Dim Ispratnica As String
        Dim IzdavaRed As String
        Dim SifraOpiz As String
        Dim SifraOper As String
        Dim i As Integer
        Dim PodStr6 As String
        Dim ImeFirm As String
        Dim KojaSmetka As String
        Dim Koord1, Koord2, Koord3, Koord4, Koord5, Koord6, Koord7, Koord8 As Koordinati
        Dim MestoFirma As String
        Dim Poz1, Poz2, Poz3, Poz4 As Integer
        Dim BOE As BazaOrgEd
        Dim m() As Stavr
        Dim bd As BazaTipDok
        Dim BrRedRab As Integer = 0
        Dim Gr As Greski
        Dim OznForm As String
        Dim PodStr7 As String
        Dim Posta As String
        Dim SifraZa As String
        Dim PrimaRed As String
        Dim PodStr8 As String
        Dim PodStr3 As String
        Dim PodStr2 As String
        Dim PodStr9 As String
        Dim RedNaStrana As Integer
        Dim EdMera As String
        Dim PartSifOE As String
        Dim SifraPrim As String
        Dim SifraZaDok As String
        Dim SifraKup As String
        Dim SifraObj As String
        Dim ImeArt As String
        Dim ImeArt2 As String
        Dim ImeTab As String
        Dim Kolic As String
        Dim PodStr1 As String
        Dim Mesto As String
        Dim SmetkaFirm As String
        Dim Zaglavie As String
        Dim DokCena As String
        Dim Iznos As String
        Dim Vkupno As String = ""
        Dim SmetkaPrn As String
        Dim SifraArt As String
        Dim rst As SqlClient.SqlDataReader
        Dim PodTekst1, PodTekst2, PodTekst3 As String
        Dim Potpis1, Potpis2, Potpis3, Potpis4 As String
        Dim TekstPosle As String = ""
        Dim BrojStrana As Integer = 1

        cm = New SqlClient.SqlCommand
        cm2 = New SqlClient.SqlCommand

        ZadArt = TekParam.ZemiStr("CijaFakt").Trim
        ImeTab = "sp_StavkiPoDok"

        prn = New PrnDraft.DraftPrnClass

        bd = New BazaTipDok
        BOE = New BazaOrgEd

        PartSifOE = ""
        SifraPrim = ""
        SifraZaDok = ""
        Ispratnica = ""
        SifraOper = ""
        SifraOpiz = ""

        ImeFirm = TekParam.ZemiStr("KojaFirma").Trim

        If bd.Podigni(SifTipDok, PodigniOpcii.Postoecki, Gr) = False Then
            Exit Sub
        End If

        OznForm = TekParam.ZemiStr("pakuv_draft")

        fra_stil = TekParam.ZemiStr("fra_stil")
        FraStilPismo = ""

        ' Splits a two-character style setting: for "AC", fra_stil becomes "A" and FraStilPismo
        ' becomes "C", which then sets FaktKol to 11 and turns FraStilPismo into "D".
        If fra_stil.Length > 1 Then
            FraStilPismo = fra_stil.Substring(1, 1)
            fra_stil = fra_stil.Substring(0, 1)
        End If

        Dim RegBrFirm As String
        Dim VidDok As String
        Dim PrazniRedovi As Integer
        Dim DatumDok As Date
        Dim KolicTxt As String
        Dim BrStavki As Integer
        Dim Cena, IznosStavka, VkupnoIznos As Decimal
        Dim SirPrn As Short

        Dim FaktKol As Integer = 0

        If FraStilPismo = "C" Then
            FaktKol = 11
            FraStilPismo = "D"
        End If

        IzdavaRed = ""
        PrimaRed = ""
        Identif_Br = ""
        SifraZa = ""

        Dim DataVaziDo As Date
        Dim VisPrn As Short
        Dim Zbir As Decimal
        Dim YOff As Short
        Dim Drzava As String
        Dim Redovi() As String
        Dim j As Integer

        With cm2
            .Connection = modPrv.cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniDokrSite"
            .Parameters.Clear()
            ' The same three keys are sent again to the item query below, so header and items
            ' always refer to the same document.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Convert.ToInt16(SifTipDok)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))
            rst = .ExecuteReader
        End With

        ' The Finally block closes the header reader even if a column read throws, so the shared
        ' connection is free for the later queries.
        Try
        DataVaziDo = Date.Today
        ImaDok = False

        If rst.Read Then
            SifraZa = Convert.ToString(rst("Sifra_Za"))
            ' Sifra_Za "3" marks a document whose counterpart is another unit (Sifra_Prim/ImePrim)
            ' rather than a customer. For other documents, the issue and receive lines are filled
            ' only for requisitions and receipts, with the unit in the first line and the customer
            ' in the second.
            If SifraZa <> "3" Then
                If KojObrazec = TipObrazec.Trebuvanje OrElse KojObrazec = TipObrazec.Priemnica Then
                    If KojObrazec = TipObrazec.Trebuvanje Then
                        IzdavaRed = "Izdadeno od: " & Convert.ToString(rst("Sifra_OE")).Trim & "  " & Convert.ToString(rst("ImeOrg")).Trim
                    Else
                        IzdavaRed = "Priem vo: " & Convert.ToString(rst("Sifra_OE")).Trim & "  " & Convert.ToString(rst("ImeOrg")).Trim
                    End If
                    PrimaRed = Convert.ToString(rst("Sifra_Kup")) & " " & Convert.ToString(rst("ImeKup")).Trim
                    Identif_Br = Convert.ToString(rst("Identif_Br")).Trim
                End If
            ElseIf KojObrazec = TipObrazec.Priemnica Then
                IzdavaRed = "Izdadeno od: " & Convert.ToString(rst("Sifra_Prim")).Trim & "  " & Convert.ToString(rst("ImePrim")).Trim
                PrimaRed = "Priem vo: " & Convert.ToString(rst("Sifra_OE")).Trim & "  " & Convert.ToString(rst("ImeOrg")).Trim
                Identif_Br = Convert.ToString(rst("Identif_Br")).Trim
            ElseIf KojObrazec = TipObrazec.Trebuvanje Then
                IzdavaRed = "Izdadeno od: " & Convert.ToString(rst("Sifra_OE")).Trim & "  " & Convert.ToString(rst("ImeOrg")).Trim
                PrimaRed = "Priem vo: " & Convert.ToString(rst("Sifra_Prim")).Trim & "  " & Convert.ToString(rst("ImePrim")).Trim
                Identif_Br = Convert.ToString(rst("Identif_Br")).Trim
            End If

            Ispratnica = Konv.ObjVoStr(rst("ispratnica"))
            SifraOper = Konv.ObjVoStr(rst("Sifra_Oper"))
            SifraOpiz = Konv.ObjVoStr(rst("Sifra_Opiz"))
            ImaDok = True
            ' The due date is the document date plus Rok days, e.g. 10.03 plus 15 gives 25.03. If
            ' no header row is found it stays today.
            DataVaziDo = DateAdd(DateInterval.Day, Convert.ToDouble(rst("Rok")), Convert.ToDateTime(rst("Datum_Dok")))

            SifraZaDok = Convert.ToString(rst("Sifra_za"))
            If SifraZaDok = "3" Then
                SifraPrim = Convert.ToString(rst("Sifra_Prim"))
                SifraObj = ""
            Else
                SifraKup = Convert.ToString(rst("Sifra_Kup"))
                ImeKup = Convert.ToString(rst("ImeKup"))
                Adresa = Convert.ToString(rst("Adresa"))
                Mesto = Convert.ToString(rst("SMesto"))
                Posta = Convert.ToString(rst("Posta"))
                Drzava = Convert.ToString(rst("Zemja"))
                SifraObj = Konv.ObjVoStr(rst("Sifra_Obj"))
                ImeObj = Konv.ObjVoStr(rst("ImeObj"))
            End If

            KojaSmetka = Konv.ObjVoStr(rst("KojaSmetka"))
            TekstPosle = Konv.ObjVoStr(rst("TekstPosle"))
        End If
        Finally
        rst.Close()
        End Try

        If Not ImaDok Then Exit Sub

        ' Applies the optional receiving-unit filter only to unit-to-unit documents, so customer
        ' documents are never filtered out here.
        If SifraZaDok = "3" AndAlso SegaIgraOrgEdPrima <> "" AndAlso SifraPrim <> SegaIgraOrgEdPrima Then
            Exit Sub
        End If

        If SifraZaDok = "3" Then
            ' For unit transfers the party name comes from the receiving unit record and is left
            ' empty if that unit cannot be loaded.
            With BOE
                If .Podigni(SifraPrim, PodigniOpcii.Postoecki, Gr) Then
                    ImeKup = .Sifra_OE & " " & .ImeOE
                Else
                    ImeKup = ""
                End If
            End With
        End If

        ' The document kind code chosen here ("PR", "IS" or "FA") is what NajdiPodZaDok receives.
        ' The company name, address, account, signatures and footer texts printed later are
        ' assigned nowhere else in this method.
        If SifraZaDok = "3" Then
            VidDok = "PR"
        ElseIf KojObrazec = TipObrazec.IspratnicaBezVrednost Or KojObrazec = TipObrazec.IspratnicaSoVrednost Then
            VidDok = "IS"
        Else
            VidDok = "FA"
        End If

        NajdiPodZaDok(VidDok, Convert.ToInt32(SifOrgEd), Convert.ToInt32(SifTipDok), NazivFirma, AdresaFirma, MestoFirma, SmetkaFirm, BankaFirm, DanBrFirm, RegBrFirm, TelefaxFirm, PodTekst1, PodTekst2, PodTekst3, Potpis1, Potpis2, Potpis3, fntArial10BI, fntArial12B, fntArial10B, fntArial12, fntArial11B, fntArial10, fntArial14B, fntArial14BI, Koord7, Koord6, Koord8, PodInt1, PodStr1, PodStr2, PodStr3, PodStr4, PodStr5, PodStr6, PodInt2, PodInt3, Potpis4, Koord1, Koord2, Koord3, Koord4, PodStr7, PodStr8, 0, 0, PodStr9, Koord5, "", "", "", "", "", "")

        ' Only invoices with an account code in the header override the default bank and account.
        ' The account gets a trailing ", " before it is printed.
        If KojObrazec = TipObrazec.Faktura AndAlso KojaSmetka.Trim <> "" Then
            With cm
                .Connection = modPrv.cn
                .CommandTimeout = TekOpc.TimeOutStd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniMatic"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra", KojaSmetka))
                .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "BankSmetki"))
                rst = .ExecuteReader
                If rst.Read Then
                    SmetkaFirm = Convert.ToString(rst("Smetka")).Trim & ", "
                    BankaFirm = Convert.ToString(rst("Banka")).Trim
                End If
            End With
            rst.Close()
        End If

        DatumDok = Date.Today

        With cm
            .Connection = modPrv.cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            ' Setting "A" and setting "K" both use the name-sorted item procedure with @Podr, and
            ' any other value uses the plain procedure. Parameters are bound by name, so the
            ' position where @Podr is added makes no difference.
            If TekParam.FraPodr = "A" Then
                .CommandText = "sp_StavkiPoDokPoIme"
            ElseIf TekParam.FraPodr = "K" Then
                .CommandText = "sp_StavkiPoDokPoIme"
                .Parameters.Add(New SqlClient.SqlParameter("@Podr", TekParam.FraPodr))
            Else
                .CommandText = "sp_StavkiPoDok"
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Convert.ToInt16(SifTipDok)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", DBNull.Value))
            .Parameters.Add(New SqlClient.SqlParameter("@Imadodatna", DBNull.Value))
            If TekParam.FraPodr = "A" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Podr", TekParam.FraPodr))
            End If
            rst = .ExecuteReader
        End With

        ' Starting at -1 lets the first row land at index 0. With no rows BrStavki stays -1, the
        ' item loop runs zero times and the total prints empty.
        BrStavki = -1
        While rst.Read
            BrStavki = BrStavki + 1
            ' Both arrays grow by one element per row and keep the same index, so ImaKomerc(i)
            ' belongs to m(i).
            ReDim Preserve m(BrStavki)
            ReDim Preserve ImaKomerc(BrStavki)
            With m(BrStavki)
                ' DatumDok is overwritten by each row, so the printed date is the last item row's
                ' date, or today if there are no rows.
                DatumDok = Convert.ToDateTime(rst("datum_dok"))
                .STSifra_Art = Convert.ToString(rst("Sifra_Art"))
                .STImeArt = Convert.ToString(rst("ImeArt"))
                .STEdMera = Konv.ObjVoStr(rst("SEdmera"))
                .STDanDokCena = Convert.ToString(rst("DanDokCena"))
                .STDokCena = Convert.ToDecimal(Format(rst("DokCena"), ""))
                .STUces = Konv.ObjVoDec(rst("uces"))
                .STPOsn = Konv.ObjVoDec(rst("posn"))
                .STKolic = Konv.ObjVoDec(rst("Kolic"))
                .STMagCena = Konv.ObjVoDec(rst("MagCena"))
                .STVlIzl = Konv.ObjVoStr(rst("VlIzl"))
                .STImeArt2 = Konv.ObjVoStr(rst("ImeArt2"))
                ImaKomerc(BrStavki) = Konv.ObjVoInt(rst("ImaKomerc"))
            End With
        End While
        rst.Close()

        SmetkaPrn = Zemi.SmetkaPrn
        SirPrn = Konv.TxtVoInt16(Zemi.DraftFaktSir)

        ' For form "S" the paper height scales with the item count: 3 items with a YOff of 100
        ' give 3*226+100 = 778. Convert.ToInt16 throws an OverflowException once the height passes
        ' 32767, which is from 145 items with a zero offset. Other forms use a fixed height from
        ' settings.
        If bd.Obrazec = "S" Then
            YOff = Konv.TxtVoInt16(Zemi.DraftSmaYOff)
            VisPrn = Convert.ToInt16((BrStavki + 1) * 226 + YOff)
        Else
            VisPrn = Konv.TxtVoInt16(Zemi.DraftFaktVis)
        End If

        ' Page size and font must be set before any PecatiRed call, because every later line
        ' depends on this setup.
        prn.PostaviPrinter(SmetkaPrn, VisPrn, SirPrn)
        prn.PostaviNeDraftFont(TekProm.fontTek, 16)

        If NazivFirma.Trim <> "" Then
            prn.PecatiRed(4, NazivFirma)
        End If

        prn.PostaviFont("Zdebeleni")
        prn.SkokniRed()

        If AdresaFirma.Trim <> "" Then
            prn.PecatiRed(4, AdresaFirma)
        End If
        If MestoFirma.Trim <> "" Then
            prn.PecatiRed(4, MestoFirma)
        End If

        ' Bank, account and tax lines are printed at column 140 and skipped for requisitions and
        ' receipts.
        If Not (KojObrazec = TipObrazec.Trebuvanje) And Not (KojObrazec = TipObrazec.Priemnica) Then
            If BankaFirm.Trim <> "" Then
                prn.PecatiRed(140, BankaFirm)
            End If
            If SmetkaFirm.Trim <> "" Then
                prn.PecatiRed(140, SmetkaFirm)
            End If
            If DanBrFirm.Trim <> "" Then
                prn.PecatiRed(140, DanBrFirm)
            End If
        End If

        prn.PostaviFont("Condensed")
        prn.PecatiRed(0, "-".PadLeft(136, "-"c))
        prn.SkokniRed()
        prn.SkokniRed()

        ' The title with the formatted document number is printed unless the type's PecBrDok flag
        ' is "N". Continuation pages use NaslovDok instead of NaslovObicPr.
        If bd.PecBrDok <> "N" Then
            prn.PostaviNeDraftFont(TekProm.fontTek, 14)
            prn.PecatiRed(30, bd.NaslovObicPr & " " & UnvFormat.OeDokBroj(SifOrgEd, SifTipDok, BrDok))
        End If

        prn.SkokniRed()
        prn.SkokniRed()
        prn.PostaviFont("Normal")

        If KojObrazec = TipObrazec.Trebuvanje Or KojObrazec = TipObrazec.Priemnica Then
            If IzdavaRed.Trim <> "" Then
                prn.PecatiRed(4, IzdavaRed)
            End If
            If PrimaRed.Trim <> "" Then
                prn.PecatiRed(4, PrimaRed)
            End If
            If Identif_Br.Trim <> "" Then
                prn.PecatiRed(4, Identif_Br)
            End If
        End If

        prn.SkokniRed()
        prn.SkokniRed()
        prn.PecatiRed(0, "Datum: " & Format(DatumDok, "dd.MM.yyyy"))

        prn.PostaviFont("Condensed")
        ' The header widths match the item line built below: 5 for the number and space, 14+1 for
        ' the code, 31 for the name, 8 for the colour, 5 for the unit, then 10, 10 and 12
        ' right-aligned for quantity, price and amount.
        Zaglavie = "Rbr  " & "Sifra".PadRight(14) & " " & "Opis".PadRight(31) & "Boja".PadRight(8) & "E.M  " & "Kolicina".PadLeft(10) & "Cena".PadLeft(10) & "Iznos".PadLeft(12)
        prn.PecatiRed(0, "-".PadLeft(136, "-"c))
        prn.PostaviFont("Elt")
        prn.PecatiRed(0, Zaglavie)
        prn.PostaviFont("Condensed")
        prn.PecatiRed(0, "-".PadLeft(136, "-"c))

        Zbir = 0

        For i = 0 To BrStavki
            With m(i)
                SifraArt = .STSifra_Art
                ImeArt = .STImeArt
                ImeArt2 = Left(.STImeArt2, 7).Trim
                EdMera = .STEdMera
                Cena = .STDokCena
                DokCena = Format(Cena, "###,###0.00")
                ' The line amount is price times quantity, e.g. 40.00 * 2.5 = 100.00, and it is
                ' added to the running total. The "###,###0.00" format always shows two decimals
                ' with group separators.
                IznosStavka = .STDokCena * .STKolic
                Iznos = Format(IznosStavka, "###,###0.00")
                VkupnoIznos = VkupnoIznos + IznosStavka
                Vkupno = Format(VkupnoIznos, "###,###0.00")
                Kolic = Format(.STKolic, "###,###0.00")
            End With

            ' RedNaStrana starts at 0. The 43rd item line closes the page with a rule, starts a
            ' new page with the title and column header, and restarts the count at 1, so each page
            ' holds at most 42 item lines.
            RedNaStrana = RedNaStrana + 1
            If RedNaStrana > 42 Then
                RedNaStrana = 1
                prn.PecatiRed(0, "-".PadLeft(136, "-"c))
                prn.NovaStrana()
                BrojStrana = BrojStrana + 1
                prn.PecatiRed(30, bd.NaslovDok & " " & UnvFormat.OeDokBroj(SifOrgEd, SifTipDok, BrDok))
                prn.SkokniRed()
                prn.SkokniRed()
                prn.SkokniRed()
                prn.PecatiRed(0, "-".PadLeft(136, "-"c))
                prn.PecatiRed(0, Zaglavie)
                prn.PecatiRed(0, "-".PadLeft(136, "-"c))
            End If

            KolicTxt = Kolic.PadLeft(10)
            prn.PostaviFont("Elt")
            ' The name is cut to 30 characters and ImeArt2 to 7, so each field keeps its fixed
            ' width and the columns stay aligned across rows.
            prn.PecatiRed(0, (i + 1).ToString.PadLeft(4) & " " & SifraArt.PadRight(14) & " " & Left(ImeArt, 30).PadRight(31) & ImeArt2.PadRight(8) & EdMera.PadRight(5) & KolicTxt & DokCena.PadLeft(10) & Iznos.PadLeft(12))
        Next

        prn.PostaviFont("Condensed")
        prn.PecatiRed(0, "-".PadLeft(136, "-"c))
        prn.PostaviFont("Elt")
        ' 51 spaces plus a 30-wide label put the total, right-aligned in 15, under the amount
        ' columns.
        prn.PecatiRed(0, Space(51) & "VKUPNO:".PadRight(30) & Vkupno.PadLeft(15))
        prn.PostaviFont("Elt")

        ' The blank lines fill the rest of the last page before the footer: 10 item lines on the
        ' page give 35-10-0 = 25. After a page break no more than 3 are used. A zero or negative
        ' result makes the loop below skip.
        PrazniRedovi = 35 - RedNaStrana - BrRedRab
        If BrojStrana > 1 AndAlso PrazniRedovi > 3 Then
            PrazniRedovi = 3
        End If

        If TekstPosle <> "" Then
            prn.SkokniRed()
            prn.PecatiRed(0, TekstPosle)
            ' The closing text is printed in one call, and the blank-line budget is cut by one
            ' separator line plus one line per carriage-return segment. Text with one vbCr has 2
            ' segments, so 3 lines are taken off.
            Redovi = TekstPosle.Split(CChar(vbCr))
            If Redovi Is Nothing Then
                PrazniRedovi = PrazniRedovi - 2
            Else
                PrazniRedovi = PrazniRedovi - (1 + UBound(Redovi) + 1)
            End If
        End If

        ' Form "S" is already sized to its content, so it gets two fixed blank lines instead of
        ' filling to the footer position.
        If bd.Obrazec = "S" Then
            prn.SkokniRed()
            prn.SkokniRed()
        Else
            For j = 1 To PrazniRedovi
                prn.SkokniRed()
            Next
        End If

        prn.SkokniRed()
        prn.PecatiRed(0, PodTekst2)

        ' Footer text longer than 95 characters is printed as two lines, so a 120-character text
        ' becomes 95 and 25 characters.
        If Len(PodTekst3) > 95 Then
            prn.PecatiRed(0, Left(PodTekst3, 95))
            prn.PecatiRed(0, Mid(PodTekst3, 96))
        Else
            prn.PecatiRed(0, PodTekst3)
        End If

        prn.SkokniRed()
        prn.SkokniRed()

        Poz1 = 0
        Poz2 = 0
        Poz3 = 0
        Poz4 = 0
        PotpisGore = ""
        PotpisDolu = ""

        ' Each signature is split at its first space into a top and a bottom line: "Primil Ime"
        ' gives "Primil" above and "Ime" below. Without a space, Poz is 0 and Mid starts at 1, so
        ' the whole text appears on both lines. The signatures that are present are joined with 10
        ' spaces.
        If Potpis1.Trim <> "" Then
            Poz1 = InStr(Potpis1, " ", CompareMethod.Binary)
            PotpisGore = Left(Potpis1, If(Poz1 > 0, Poz1 - 1, Len(Potpis1)))
            PotpisDolu = Mid(Potpis1, Poz1 + 1)
        End If
        If Potpis2.Trim <> "" Then
            Poz2 = InStr(Potpis2, " ", CompareMethod.Binary)
            PotpisGore = PotpisGore & "          " & Left(Potpis2, If(Poz2 > 0, Poz2 - 1, Len(Potpis2)))
            PotpisDolu = PotpisDolu & "          " & Mid(Potpis2, Poz2 + 1)
        End If
        If Potpis3.Trim <> "" Then
            Poz3 = InStr(Potpis3, " ", CompareMethod.Binary)
            PotpisGore = PotpisGore & "          " & Left(Potpis3, If(Poz3 > 0, Poz3 - 1, Len(Potpis3)))
            PotpisDolu = PotpisDolu & "          " & Mid(Potpis3, Poz3 + 1)
        End If
        If Potpis4.Trim <> "" Then
            Poz4 = InStr(Potpis4, " ", CompareMethod.Binary)
            PotpisGore = PotpisGore & "          " & Left(Potpis4, If(Poz4 > 0, Poz4 - 1, Len(Potpis4)))
            PotpisDolu = PotpisDolu & "          " & Mid(Potpis4, Poz4 + 1)
        End If

        prn.PostaviFont("Normal")
        prn.PecatiRed(10, PotpisGore)
        prn.PecatiRed(10, PotpisDolu)

        ' Ends the print job. DoEvents then lets the user interface process pending messages
        ' before control returns.
        prn.ZavrsiPrinter(0, "")
        Application.DoEvents()
    End Sub

End Class
