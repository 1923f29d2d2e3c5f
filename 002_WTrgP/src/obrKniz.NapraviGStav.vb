' Turns one stored document, or each member of a collective voucher, into voucher lines. Amounts
' are read through stored procedures on the shared connection cn and matched against the posting
' templates in MAvtKont for the same document type and unit. Amounts are first gathered per tax
' rate, per article account and per article row, and for import-calculation vouchers also per
' grouped calculation account and currency. Each template then picks one amount and hands it to
' DodajGstavkiOdDok, which also receives the running debit and credit totals of the whole call.
' Division splits go into bZaGstAnDiv at the index of the line just added. At the end a small
' debit/credit gap is moved onto one existing line or onto one new balancing line, and the UPDATE
' texts for linked tables are left in the ByRef strings.
Imports System.Data.SqlClient

Partial Public Class obrKniz
    Inherits ObrOpst

    ''' <summary>
    ''' Builds the voucher lines for one document, or for every member of a collective voucher, into
    ''' GstavkiOdDok. It also fills bZaGstAnDiv with the per-division split of those lines.
    ''' sCmdAzurZb, sCmdAzurDr and sCmdAzurFin receive UPDATE statement text that is only started
    ''' while they are empty; sCmdAzurKas is passed on to NajdiIznosPoArt. Returns False when a
    ''' template cannot be resolved or a line cannot be added; most of those paths also set
    ''' GstavkiOdDok to Nothing.
    ''' </summary>
    Private Shared Function NapraviGStav(ByRef GstavkiOdDok() As GStavki, ByRef MAvtKont() As AvtKontOE, ByVal TekMatDok As MatDokumenti, ByRef TekNalog As Knizi, _
    ByVal SiteTipDok() As Knizi, ByRef sCmdAzurZb As String, ByRef sCmdAzurDr As String, ByRef sCmdAzurKas As String, ByVal StaviOpis_DK As String, _
    ByVal bAzurIParal As Boolean, ByVal ZapisiVrski As String, ByRef sCmdAzurFin As String, ByVal bAvtKontArtMap() As BazaAvtKontArtMap.StrArtKontMap, _
    ByVal OpcZaDivizii As String, ByRef bZaGstAnDiv(,) As ZaGstAnDiv, ByVal Zaokr As String, ByVal TipDRaspr As String, ByVal MozeBezArtMap As String) As Boolean

        ' One reader variable serves every query in turn, and each reader is closed before cmd
        ' gets its next command text.
        Dim TekRegD As SqlDataReader
        ' cmd is created once and reused for every stored-procedure call. Each use sets Connection
        ' and CommandType again and clears Parameters first, so no parameter from one procedure
        ' reaches the next.
        Dim cmd As SqlCommand
        ' A separate text command, created anew for the invoice-value query of each
        ' import-calculation document.
        Dim cmd2 As SqlCommand
        ' Cost amounts from the first sp_PodigniDevKalk row. They are read by the
        ' import-calculation templates whose codes end in the "dk-" suffixes, "osig-devkalk",
        ' "neto-fak-vr" and "dk-akciza".
        Dim dAkciza As Decimal
        Dim dBProvizija As Decimal
        Dim dCarinaBezPrel As Decimal
        ' Per-row Danok1 and Danok2 from sp_IznPoTarZaDevKalk, added into the "car-" or "dom-" tax
        ' sums depending on TipDevKalk.
        Dim dIzn1Poz As Decimal
        Dim dIzn2Poz As Decimal
        Dim dKalo As Decimal
        Dim dFakturnaVrednost As Decimal
        Dim dOsiguruv As Decimal
        Dim dDrugo As Decimal
        Dim dPrelevman As Decimal
        Dim dPrevoz As Decimal
        Dim dSpedicija As Decimal
        ' Description per grouped calculation line. A row's text is stored only when StaviOpis_DK
        ' is "D"; otherwise every slot gets an empty string.
        Dim cOpisStavDK() As String
        ' Member documents of a collective voucher, with sTag as capacity while loading and as
        ' upper bound afterwards. It is an empty array for a single document.
        Dim DokZb() As GlavaDok
        ' Running debit and credit totals for every line added in this call. They are handed to
        ' each DodajGstavkiOdDok call and change nowhere else in this function. They are compared
        ' at the end to decide on the balancing step.
        Dim dVkDolzi As Decimal
        Dim dVkPobaruva As Decimal
        ' Index of the current collective member. While the members are read it counts rows, and
        ' stays -1 when none are returned. Afterwards it is the loop variable of the per-document
        ' pass.
        Dim SekundenBroj As Integer
        ' Ind1 is reused several times: as the outer index while the division table is reset, as
        ' the current rate slot in VrStavki while rows are read, and as the result of the rate
        ' lookup for each template.
        Dim Ind1 As Integer
        Dim Ind2 As Integer
        ' RednoPovr is the last used index of the grouped calculation arrays, and TekPovr is the
        ' slot the current row goes into. RedPovrzPartSt is their shared capacity until reading
        ' ends, and their upper bound after the trim.
        Dim RednoPovr As Integer
        Dim TekPovr As Integer
        Dim RedPovrzPartSt As Integer
        ' Last used index in StRedDR. Starting at -1 makes ReDim StRedDR(-1) an empty array, which
        ' is what the split helpers receive when no distribution is loaded.
        Dim TekStDR_i As Integer
        ' Last used index of VrednostPoArtStav. UkDodCitotRC is its capacity while reading and its
        ' upper bound after the trim.
        Dim SekundenBrojRC As Integer
        Dim RednoPovrzPartSt As Integer
        ' Capacity of VrStavki while reading. RedKtoPovrsen is its last used index, and RedPrelom
        ' is set equal to it after the trim.
        Dim RedPrelom As Integer
        Dim UkDodCitotRC As Integer
        ' Capacity of VrStavki1 while reading. RedDoAKtoPovrsen is its last used index.
        Dim RedPrelomKto As Integer
        Dim RedKtoPovrsen As Integer
        Dim RedDoAKtoPovrsen As Integer
        ' Capacity of DokZb while loading, then the last member index. It is 0 for a single
        ' document, so the per-document loop runs exactly once.
        Dim sTag As Integer
        ' Signed amount of the current template line. It is reset to 0 before each template, so a
        ' template whose code yields nothing posts nothing.
        Dim dIzn As Decimal
        Dim realIznosi() As Decimal
        Dim realIznosiDev() As Decimal
        ' Second amount handed to DodajGstavkiOdDok next to dIzn. Calculation lines fill it from
        ' realIznosiDev, and material lines take whatever NajdiIznosPoArt leaves in it.
        Dim dToc200 As Decimal
        Dim realKtoPov() As String
        Dim realKtoAn() As String
        ' Accounts allowed to absorb the final rounding gap. It starts empty and is handed to each
        ' DodajGstavkiOdDok call. The balancing step reads it in list order.
        Dim KtoZaRazlika() As String
        Dim RedDiv() As Integer
        Dim cAnal As String
        Dim cOpisKniz As String
        ' Per-article-account aggregates, one slot per distinct trimmed Kto_Anal. Templates with
        ' Po_Art_Kto "D" and a POsn that is not positive post once per slot.
        Dim VrStavki1() As VredOdDok
        ' Trimmed ECD from the calculation header. It is appended to descriptions of
        ' non-cumulative postings to accounts starting with 130.
        Dim cECD As String
        Dim OznVal As String
        Dim cOpis As String
        Dim cTipDevKalk As String
        ' True only when TipDRaspr lists this voucher's type. The stored distribution then decides
        ' every division split, and OpcZaDivizii is ignored for the split.
        Dim bImaDistribucija As Boolean
        ' Tax sums taken from the calculation rows. They are reset at the start of each document
        ' pass, so the taxes of one member do not flow into the next.
        Dim dIznDenBrDev As Decimal
        Dim dIznDenDomDev As Decimal
        Dim dIznDPBrDev As Decimal
        Dim dIznDPDomDev As Decimal
        Dim dToc200Vk As Decimal
        Dim dToc200VkDev As Decimal
        ' Sum of the distributed quantities. OdrediIznPoDivOdRaspr receives it together with
        ' StRedDR for each split.
        Dim TotaVoDokPoOE As Decimal
        ' Totals over all rate slots of the current document, rebuilt for each document. Templates
        ' with POsn 0 or below use them, as do documents with no rate rows.
        Dim VrStavkaPom As VredOdDok
        ' Distribution rows (division, cost centre, quantity) of the voucher. They are loaded once
        ' and used for every member of a collective voucher.
        Dim StRedDR() As BazaDokr.DokRasprStav
        ' Division tables of the current document from NajdiDivPoArt. They are built only when
        ' BrRazlDiv is above 1.
        Dim DivKto() As VredOdDok
        ' Per-account division tables from NajdiDivPoArtPoKto, needed only when posting per
        ' article.
        Dim DivKtoPoKto() As VredOdDok
        ' Division tables of the collective voucher header. They are used only for the header
        ' templates.
        Dim ZbDivKto() As VredOdDok
        ' One entry per per-article row, holding that row's own values without merging.
        Dim VrednostPoArtStav() As VredOdDok
        Dim VrStavki() As VredOdDok
        Dim DivIzn() As VredOdDok
        Dim DivIznPoKto() As VredOdDok
        Dim ZbDivIzn() As VredOdDok
        ' Per-account tables narrowed by DajArraySamoZa1Konto to the account of the current
        ' article slot. They are rebuilt before each split that uses them.
        Dim DivKto1() As VredOdDok
        Dim DivIzn1() As VredOdDok
        ' Codes from TipDRaspr after splitting at commas.
        Dim tStrNDok() As String
        Dim cKonto As String
        Dim bBrojacPartneri As Boolean
        ' Working copies for the current document. For collective members the id, unit, number and
        ' posting setup are replaced. After each processed document, TekRbr is copied back to
        ' TekNalog.
        Dim TekMatDokMPom As MatDokumenti
        Dim TekNalogMPom As Knizi
        ' True when DaliImaKnizPoKontaOdArt finds per-article posting for this document. It
        ' selects the per-article procedures and the three-buffer reading below.
        Dim bKnizPoArt As Boolean
        Dim bFoundKA As Boolean
        Dim bFoundPosn As Boolean
        Dim cKtoAnalPom As String
        ' Set to False when a calculation row joins an existing grouped line instead of opening a
        ' new one.
        Dim bNovaStavka As Boolean
        Dim cKtoAnal As String
        Dim cKojaVal As String
        Dim UceInd As Integer
        ' Set once a voucher line has absorbed the rounding gap. If it stays False, a new
        ' balancing line is added instead.
        Dim RazlStavena As Boolean
        Dim i As Integer
        Dim nk As Integer
        Dim ib As Integer
        ' Document id attached to the balancing line. It is 0 for a single document.
        Dim drDokrID As Integer

        cECD = ""
        cAnal = ""
        cmd = New SqlCommand
        dVkDolzi = 0
        dVkPobaruva = 0
        ReDim KtoZaRazlika(-1)
        ' Starts as Nothing, so a call that adds no line returns True with GstavkiOdDok still
        ' Nothing, and the balancing step is skipped.
        GstavkiOdDok = Nothing
        ReDim RedDiv(240)
        ReDim bZaGstAnDiv(240, 20)

        ' An empty Sifra_Div marks a division slot as unused; the balancing step at the end relies
        ' on this.
        For Ind1 = 0 To 240
            RedDiv(Ind1) = -1
            For Ind2 = 0 To 20
                bZaGstAnDiv(Ind1, Ind2).Sifra_Div = ""
            Next
        Next

        ' Distribution is off unless the voucher type is listed in TipDRaspr. With an empty
        ' TipDRaspr, StRedDR stays empty and TotaVoDokPoOE stays 0.
        bImaDistribucija = False
        TekStDR_i = -1
        TotaVoDokPoOE = 0
        ReDim StRedDR(TekStDR_i)

        ' TipDRaspr is a comma-separated list of document type codes, matched exactly. With
        ' "12,15", type 12 uses distribution and type 1 does not; spaces around a code prevent a
        ' match.
        If TipDRaspr <> "" Then
            tStrNDok = TipDRaspr.Split(","c)
            ' A match anywhere in the list is enough. Duplicate codes in TipDRaspr change nothing.
            If Array.IndexOf(tStrNDok, TekNalog.iTipDok.ToString) >= 0 Then bImaDistribucija = True

            If bImaDistribucija Then
                With cmd
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    ' The procedure is keyed on TekMatDok.DokrID. For a collective voucher that is
                    ' the voucher's own id, so one distribution covers every member.
                    .CommandText = "SP_PodigniDokRaspr"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@DokrID", TekMatDok.DokrID))
                    TekRegD = .ExecuteReader()
                End With

                With TekRegD
                    Do While .Read
                        TekStDR_i = TekStDR_i + 1
                        ' StRedDR grows by one slot per row read, so its upper bound always equals
                        ' TekStDR_i.
                        ReDim Preserve StRedDR(TekStDR_i)

                        StRedDR(TekStDR_i).Sifra_Div = ObjVoStr(.Item("Sifra_Div"))
                        StRedDR(TekStDR_i).Sifra_TrosM = ObjVoStr(.Item("Sifra_TrosM"))
                        StRedDR(TekStDR_i).Kolicina = ObjVoDec(.Item("Kolicina"))
                        ' Sum of the distributed quantities, passed to OdrediIznPoDivOdRaspr
                        ' together with the rows.
                        TotaVoDokPoOE = TotaVoDokPoOE + StRedDR(TekStDR_i).Kolicina
                    Loop
                    .Close()
                End With
            End If
        End If

        ' A collective voucher loads its member documents into DokZb. A single document runs the
        ' main loop once, with index 0, on TekMatDok itself.
        If TekNalog.DaliZbiren = "D" Then
            ' SekundenBroj counts members from -1, and DokZb starts with capacity for eleven
            ' members (0 to 10).
            SekundenBroj = -1
            sTag = 10
            ReDim DokZb(sTag)
        Else
            sTag = 0
            ReDim DokZb(-1)
        End If

        If TekNalog.DaliZbiren = "D" Then
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                ' Returns the member documents of the collective voucher whose id is
                ' TekMatDok.DokrID.
                .CommandText = "sp_PodigniDokrZbStaZaAzur"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@DokrZbID", TekMatDok.DokrID))
                TekRegD = .ExecuteReader
            End With

            With TekRegD
                Do While .Read
                    SekundenBroj = SekundenBroj + 1

                    ' DokZb grows ten slots at a time and is trimmed to the rows actually read
                    ' once reading is done.
                    If SekundenBroj > sTag Then
                        sTag = sTag + 10
                        ReDim Preserve DokZb(sTag)
                    End If

                    ' Convert.ToInt32 raises an exception for a DBNull column, so each of these
                    ' four columns must hold a value for every member row.
                    DokZb(SekundenBroj).DokrID = Convert.ToInt32(.Item("DokrID"))
                    DokZb(SekundenBroj).Sifra_OE = Convert.ToInt32(.Item("Sifra_OE"))
                    DokZb(SekundenBroj).Sifra_Dok = Convert.ToInt32(.Item("Sifra_Dok"))
                    DokZb(SekundenBroj).Broj_Dok = Convert.ToInt32(.Item("Broj_Dok"))
                Loop
                .Close()
            End With

            ' With no member rows, sTag becomes -1 and the per-document loop below does not run.
            sTag = SekundenBroj
            ReDim Preserve DokZb(sTag)

            ' The header division tables are built with the third argument True and are read only
            ' by the header templates in the next loop.
            If TekMatDok.BrRazlDiv > 1 Then
                If Not NajdiDivPoArt(TekMatDok, TekNalog.ImaDanok, True, ZbDivIzn, ZbDivKto) Then
                    NapraviGStav = False
                    GstavkiOdDok = Nothing
                    Exit Function
                End If
            End If

            ' Collective header postings come from the voucher's own totals. Only the "dok-ddv"
            ' and "fin-iznos" codes produce an amount; any other code gives 0.
            For Ind As Integer = 0 To UBound(MAvtKont)
                ' Only templates for the collective voucher's own type and unit produce header
                ' postings. Member templates are matched separately inside the per-document loop.
                If MAvtKont(Ind).Sifra_Dok = TekNalog.iTipDok.ToString And MAvtKont(Ind).Sifra_OE = TekMatDok.sOEDok Then

                    dIzn = 0
                    ' POsn 0 takes both taxes, 15 or more takes dDanok1, and anything else takes
                    ' dDanok2. For example, POsn 18 posts dDanok1 only.
                    If MAvtKont(Ind).KojIznos.EndsWith("dok-ddv") Then
                        If MAvtKont(Ind).POsn = 0 Then
                            dIzn = ZaokrStavKniz(TekMatDok.dDanok1 + TekMatDok.dDanok2, Zaokr)
                        ElseIf MAvtKont(Ind).POsn >= 15 Then
                            dIzn = ZaokrStavKniz(TekMatDok.dDanok1, Zaokr)
                        Else
                            dIzn = ZaokrStavKniz(TekMatDok.dDanok2, Zaokr)
                        End If
                    ElseIf MAvtKont(Ind).KojIznos.EndsWith("fin-iznos") Then
                        dIzn = TekMatDok.dToc200
                    End If

                    If MAvtKont(Ind).PlusMinus = "-" Then
                        dIzn = dIzn * -1
                    End If

                    cKonto = ""
                    ' cKonto stays empty unless the template asks for the document's own account
                    ' through Kto_OdDok "D".
                    If MAvtKont(Ind).Kto_OdDok = "D" Then cKonto = TekMatDok.sKonto

                    ' This changes Kumul on the template inside the shared MAvtKont array. It
                    ' stays "N" for every later use of that template, in this call and after it.
                    If ZapisiVrski = "N" Then
                        MAvtKont(Ind).Kumul = "N"
                        ' cOpisKniz is assigned here only for non-"D", non-"K" DaliKupuv
                        ' templates, and only when ZapisiVrski is "N".
                        If Not (MAvtKont(Ind).DaliKupuv = "D") And Not (MAvtKont(Ind).DaliKupuv = "K") Then
                            cOpisKniz = UnvFormat.OeDokBroj(TekMatDok.sOEDok, TekNalog.iTipDok.ToString, TekMatDok.sBrDok)
                        End If
                    End If

                    ' Header postings carry the document id; the line postings further down pass
                    ' 0.
                    If Not DodajGstavkiOdDok(GstavkiOdDok, MAvtKont(Ind), TekMatDok, TekNalog, dIzn, dToc200, OznVal, cOpisKniz, cKonto, bAzurIParal, dVkDolzi, dVkPobaruva, KtoZaRazlika, TekMatDok.DokrID, OpcZaDivizii) Then
                        NapraviGStav = False
                        GstavkiOdDok = Nothing
                        Exit Function
                    End If
                    ' For header lines, a split from the stored distribution takes precedence.
                    ' Without it, a split is made only for OpcZaDivizii "T", while material lines
                    ' further down also accept "D".
                    If bImaDistribucija Then
                        If MAvtKont(Ind).DetalDiv = "D" Then
                            ' The split is stored under the index of the last voucher line, which
                            ' is that line's row in bZaGstAnDiv.
                            If Not OdrediIznPoDivOdRaspr(bZaGstAnDiv, UBound(GstavkiOdDok), MAvtKont(Ind), StRedDR, dIzn, TotaVoDokPoOE) Then
                                NapraviGStav = False
                                GstavkiOdDok = Nothing
                                Exit Function
                            End If
                        End If
                    ElseIf OpcZaDivizii = "T" Then
                        If MAvtKont(Ind).DetalDiv = "D" Then
                            If TekMatDok.BrRazlDiv > 1 Then
                                Dim StInd As Integer
                                ' StInd is the index of the header line just added. It is both the
                                ' line handed to OdrediIznPoDivizii and the row it fills in
                                ' bZaGstAnDiv.
                                StInd = UBound(GstavkiOdDok)

                                If Not OdrediIznPoDivizii(bZaGstAnDiv, GstavkiOdDok(StInd), StInd, MAvtKont(Ind), TekMatDok, TekNalog, ZbDivIzn, ZbDivKto, Zaokr) Then
                                    NapraviGStav = False
                                    GstavkiOdDok = Nothing
                                    Exit Function
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        End If

        ' Per-document pass: only index 0 for a single document, otherwise each member in DokZb.
        For SekundenBroj = 0 To sTag

            ' A member is processed only after its type is found in SiteTipDok. A single document
            ' needs no lookup.
            bBrojacPartneri = False
            TekNalogMPom = TekNalog
            TekMatDokMPom = TekMatDok

            If TekNalog.DaliZbiren = "D" Then
                ' The member's unit and number are stored as text in the working copy, because the
                ' document fields used below are strings.
                TekMatDokMPom.DokrID = DokZb(SekundenBroj).DokrID
                TekMatDokMPom.sOEDok = DokZb(SekundenBroj).Sifra_OE.ToString
                TekMatDokMPom.sBrDok = DokZb(SekundenBroj).Broj_Dok.ToString

                ' A member whose document type is missing from SiteTipDok is skipped entirely. A
                ' found member uses its own posting setup, but takes the voucher code, number,
                ' date, running row number, BrojRek and VoRed from the collective voucher.
                For i1 As Integer = 0 To UBound(SiteTipDok)
                    If SiteTipDok(i1).iTipDok = DokZb(SekundenBroj).Sifra_Dok Then
                        ' Copying the whole SiteTipDok entry brings in the member type's own
                        ' flags, such as ImaDanok, Dali_DK, Dev and VlIzl. Only the fields set
                        ' right after this come from the collective voucher.
                        TekNalogMPom = SiteTipDok(i1)
                        TekNalogMPom.iSifNal = TekNalog.iSifNal
                        TekNalogMPom.iBrNal = TekNalog.iBrNal
                        TekNalogMPom.DatNal = TekNalog.DatNal
                        TekNalogMPom.TekRbr = TekNalog.TekRbr
                        TekNalogMPom.BrojRek = TekNalog.BrojRek
                        TekNalogMPom.VoRed = TekNalog.VoRed
                        bBrojacPartneri = True
                        Exit For
                    End If
                Next
            Else
                bBrojacPartneri = True
            End If

            If bBrojacPartneri Then

                ' Decided per document, since collective members can differ in type and setup.
                bKnizPoArt = DaliImaKnizPoKontaOdArt(TekMatDokMPom, TekNalogMPom, MAvtKont)

                ' Each buffer below has a last-used-index counter that starts at -1, plus a
                ' capacity. When the counter passes the capacity the buffer grows by ten, and
                ' after reading it is trimmed to the used length.
                Ind1 = -1
                ' Initial capacities: VrStavki has four slots (0 to 3), VrednostPoArtStav and
                ' VrStavki1 have 21, and the grouped calculation arrays have seven.
                RedPrelom = 3
                RednoPovr = -1
                RedPovrzPartSt = 6
                SekundenBrojRC = -1
                UkDodCitotRC = 20
                RednoPovrzPartSt = -1
                RedPrelomKto = 20
                RedDoAKtoPovrsen = -1
                RedKtoPovrsen = -1

                ' VrStavkaPom accumulates over rate slots, so it is zeroed for each document
                ' before the totals loop adds into it.
                VrStavkaPom.POsn = 0
                VrStavkaPom.Dok_NetoBezDDV = 0
                VrStavkaPom.Dok_DDV = 0
                VrStavkaPom.Mag_DDV = 0
                VrStavkaPom.Mag_Neto = 0
                VrStavkaPom.Mag_NetoRazl = 0
                VrStavkaPom.Mag_SoDDV = 0
                VrStavkaPom.Mag_Nab = 0
                VrStavkaPom.Mag_NetoRazlNab = 0
                VrStavkaPom.Dok_Rabat = 0
                VrStavkaPom.DokNeto_PredRabat = 0
                VrStavkaPom.Mag_RazlDokMag = 0
                VrStavkaPom.DokDDV_Malo = 0
                VrStavkaPom.Mag_Minus_Nab = 0

                dIznDenBrDev = 0
                dIznDenDomDev = 0
                dIznDPBrDev = 0
                dIznDPDomDev = 0
                dToc200Vk = 0
                dToc200VkDev = 0

                ' ReDim without Preserve clears the previous member's buffers. Every document
                ' therefore starts with zeroed slots, which the additive code below relies on.
                ReDim VrStavki(RedPrelom)
                ReDim VrednostPoArtStav(UkDodCitotRC)
                ReDim VrStavki1(RedPrelomKto)
                ReDim realKtoAn(RedPovrzPartSt)
                ReDim realIznosi(RedPovrzPartSt)
                ReDim realIznosiDev(RedPovrzPartSt)
                ReDim realKtoPov(RedPovrzPartSt)
                ReDim cOpisStavDK(RedPovrzPartSt)
                VrStavki1(0).KtoOdArt = ""

                '######################### ZA ZBIRNI NALOZI ########################
                If TekNalog.DaliZbiren = "D" Then
                    ' Builds one UPDATE that links every member to this voucher. A comma is
                    ' written before every member after the first one written, and the closing
                    ' parenthesis is added once after the loop.
                    If sCmdAzurZb = "" Then
                        ' The voucher code and number come from TekNalogMPom. For members, these
                        ' are the collective voucher's iSifNal and iBrNal.
                        sCmdAzurZb = "UPDATE Dokr SET Sifra_Nal=" & TekNalogMPom.iSifNal & ", Broj_Nal=" & TekNalogMPom.iBrNal & " WHERE DokrID IN ("
                    End If
                    ' Example: after members with ids 501 and 502, the text ends in "IN (501,
                    ' 502", and the closing parenthesis is added after all members are done.
                    If Not sCmdAzurZb.EndsWith("(") Then
                        sCmdAzurZb += ", "
                    End If
                    sCmdAzurZb = sCmdAzurZb & TekMatDokMPom.DokrID.ToString
                End If
                '###################################################################
                With cmd
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    ' Procedure choice order: non-material vouchers first, then the group-posting
                    ' account setting, then KtoTrosKup. Only the per-article procedures are read
                    ' for Kto_Anal below.
                    If bKnizPoArt Then
                        If TekNalog.DaliMater = "N" Then
                            .CommandText = "sp_IznPoTarPoNematerDokPoArt"
                        ElseIf TekParam.KtoOdGrpKnizGrDok <> "" AndAlso GrpKnizGrDok(TekNalog.SifGrDok) Then
                            .CommandText = "sp_IznPoTarPoDokPoArtKtoGrp"
                        ElseIf TekParam.KtoTrosKup = "D" Then
                            .CommandText = "sp_IznPoTarPoDokPoArtKtoTros"
                        Else
                            .CommandText = "sp_IznPoTarPoDokPoArt"
                        End If
                    Else
                        If TekNalog.DaliMater = "N" Then
                            .CommandText = "sp_IznPoTarPoNematerDok"
                        Else
                            .CommandText = "sp_IznPoTarPoDok"
                        End If
                    End If
                    .Parameters.Clear()
                    ' Every one of the six procedures receives the same two parameters: the
                    ' document id and the voucher's ImaDanok flag.
                    .Parameters.Add(New SqlParameter("@DokrID", TekMatDokMPom.DokrID))
                    .Parameters.Add(New SqlParameter("@ImaDanok", TekNalogMPom.ImaDanok))
                    TekRegD = .ExecuteReader
                End With

                With TekRegD
                    Do While .Read

                        ' Per-article rows feed three buffers: VrStavki merged by tax rate,
                        ' VrStavki1 merged by article account, and VrednostPoArtStav with one
                        ' entry per row.
                        If bKnizPoArt Then
                            ' Each per-article row gets its own entry in VrednostPoArtStav,
                            ' whatever its rate or account.
                            SekundenBrojRC = SekundenBrojRC + 1

                            If SekundenBrojRC > UkDodCitotRC Then
                                UkDodCitotRC = UkDodCitotRC + 10
                                ReDim Preserve VrednostPoArtStav(UkDodCitotRC)
                            End If

                            bFoundPosn = False

                            ' The search covers only the used slots 0 to RedKtoPovrsen, so rows
                            ' with the same POsn add up in one slot.
                            For IndP As Integer = 0 To RedKtoPovrsen
                                If VrStavki(IndP).POsn = ObjVoDec(.Item("POsn")) Then
                                    Ind1 = IndP
                                    bFoundPosn = True
                                    Exit For
                                End If
                            Next

                            ' A slot is opened when the row's rate is not yet present. Slots not
                            ' yet used hold POsn 0 after ReDim. For documents with Dev "D" and
                            ' VlIzl "I", the first row always opens slot 0 explicitly.
                            If Not bFoundPosn OrElse (TekNalogMPom.Dev = "D" AndAlso TekNalogMPom.VlIzl = "I" AndAlso RedKtoPovrsen = -1) Then
                                ' Ind1 becomes the new slot. VrStavki grows by ten when the new
                                ' slot passes the capacity.
                                RedKtoPovrsen = RedKtoPovrsen + 1
                                Ind1 = RedKtoPovrsen
                                If Ind1 > RedPrelom Then
                                    RedPrelom = RedPrelom + 10
                                    ReDim Preserve VrStavki(RedPrelom)
                                End If
                            End If

                            bFoundKA = False

                            ' The trimmed account is the merge key for VrStavki1. Accounts that
                            ' differ only in surrounding spaces therefore share a slot.
                            cKtoAnalPom = ObjVoStr(.Item("Kto_Anal")).Trim
                            ' An article without an account stops the posting unless MozeBezArtMap
                            ' is "D". The reader is closed before leaving, because an open reader
                            ' blocks other commands on the same connection.
                            If cKtoAnalPom = "" AndAlso MozeBezArtMap <> "D" Then
                                Msg.Por("art-bez-kto", UnvFormat.OeDokBroj(TekMatDokMPom.sOEDok, TekNalog.iTipDok.ToString, TekMatDokMPom.sBrDok))
                                .Close()
                                NapraviGStav = False
                                Exit Function
                            End If

                            For IndK As Integer = 0 To UBound(VrStavki1)
                                If ObjVoStr(VrStavki1(IndK).KtoOdArt).Trim = cKtoAnalPom Then
                                    bFoundKA = True
                                    RednoPovrzPartSt = IndK
                                    Exit For
                                End If
                            Next

                            ' A new account takes the next free slot, and VrStavki1 grows by ten
                            ' once the capacity is passed.
                            If Not bFoundKA Then
                                RedDoAKtoPovrsen = RedDoAKtoPovrsen + 1
                                RednoPovrzPartSt = RedDoAKtoPovrsen
                                If RednoPovrzPartSt > RedPrelomKto Then
                                    RedPrelomKto = RedPrelomKto + 10
                                    ReDim Preserve VrStavki1(RedPrelomKto)
                                End If
                            End If

                            ' The account slot keeps the rate of the last row seen for that
                            ' account.
                            VrStavki1(RednoPovrzPartSt).KtoOdArt = cKtoAnalPom
                            VrStavki1(RednoPovrzPartSt).POsn = ObjVoDec(.Item("POsn"))
                            ' The raw amounts are running sums over every row with this account.
                            VrStavki1(RednoPovrzPartSt).Dok_NetoBezDDV = VrStavki1(RednoPovrzPartSt).Dok_NetoBezDDV + ObjVoDec(.Item("Dok_NetoBezDDV"))
                            VrStavki1(RednoPovrzPartSt).Dok_DDV = VrStavki1(RednoPovrzPartSt).Dok_DDV + ObjVoDec(.Item("Dok_DDV"))
                            VrStavki1(RednoPovrzPartSt).Mag_Nab = VrStavki1(RednoPovrzPartSt).Mag_Nab + ObjVoDec(.Item("Mag_Nab"))
                            VrStavki1(RednoPovrzPartSt).Mag_DDV = VrStavki1(RednoPovrzPartSt).Mag_DDV + ObjVoDec(.Item("Mag_DDV"))
                            VrStavki1(RednoPovrzPartSt).Mag_Neto = VrStavki1(RednoPovrzPartSt).Mag_Neto + ObjVoDec(.Item("Mag_Neto"))
                            VrStavki1(RednoPovrzPartSt).Mag_SoDDV = VrStavki1(RednoPovrzPartSt).Mag_SoDDV + ObjVoDec(.Item("Mag_SoDDV"))
                            VrStavki1(RednoPovrzPartSt).Dok_Rabat = VrStavki1(RednoPovrzPartSt).Dok_Rabat + ObjVoDec(.Item("Dok_Rabat"))
                            VrStavki1(RednoPovrzPartSt).DokNeto_PredRabat = VrStavki1(RednoPovrzPartSt).DokNeto_PredRabat + ObjVoDec(.Item("DokNeto_PredRabat"))
                            ' The difference fields are recomputed from the running sums after
                            ' each row instead of being added, so they always equal the difference
                            ' of the current totals.
                            If TekMatDokMPom.sVlIzl = "V" Then
                                VrStavki1(RednoPovrzPartSt).Mag_NetoRazl = VrStavki1(RednoPovrzPartSt).Mag_Neto - VrStavki1(RednoPovrzPartSt).Dok_NetoBezDDV
                                VrStavki1(RednoPovrzPartSt).Mag_NetoRazlNab = VrStavki1(RednoPovrzPartSt).Mag_Neto - VrStavki1(RednoPovrzPartSt).Mag_Nab
                            Else
                                VrStavki1(RednoPovrzPartSt).Mag_NetoRazl = VrStavki1(RednoPovrzPartSt).Mag_Neto - VrStavki1(RednoPovrzPartSt).Mag_Nab
                                VrStavki1(RednoPovrzPartSt).Mag_NetoRazlNab = VrStavki1(RednoPovrzPartSt).Dok_NetoBezDDV - VrStavki1(RednoPovrzPartSt).Mag_Nab

                                ' DokDDV_Malo is collected only for vouchers with ImaDanok "N",
                                ' and only when sVlIzl is not "V".
                                If TekNalogMPom.ImaDanok = "N" Then
                                    ' The retail tax is added only in this branch, so for sVlIzl
                                    ' "V" it stays 0 in the account slot.
                                    VrStavki1(RednoPovrzPartSt).DokDDV_Malo = VrStavki1(RednoPovrzPartSt).DokDDV_Malo + ObjVoDec(.Item("DokDDV_Malo"))
                                End If
                            End If

                            VrStavki1(RednoPovrzPartSt).Mag_RazlDokMag = VrStavki1(RednoPovrzPartSt).Dok_NetoBezDDV - VrStavki1(RednoPovrzPartSt).Mag_Neto
                            VrStavki1(RednoPovrzPartSt).Mag_Minus_Nab = VrStavki1(RednoPovrzPartSt).Mag_Neto - VrStavki1(RednoPovrzPartSt).Mag_Nab

                            ' The stored values are this row's own, with nothing accumulated.
                            ' Positive-POsn per-article templates post from these entries one by
                            ' one, and NajdiIznosPoArt also receives the whole list.
                            VrednostPoArtStav(SekundenBrojRC).KtoOdArt = ObjVoStr(.Item("Kto_Anal")).Trim
                            VrednostPoArtStav(SekundenBrojRC).POsn = ObjVoDec(.Item("POsn"))
                            VrednostPoArtStav(SekundenBrojRC).Dok_NetoBezDDV = ObjVoDec(.Item("Dok_NetoBezDDV"))
                            VrednostPoArtStav(SekundenBrojRC).Dok_DDV = ObjVoDec(.Item("Dok_DDV"))
                            VrednostPoArtStav(SekundenBrojRC).Mag_Nab = ObjVoDec(.Item("Mag_Nab"))
                            VrednostPoArtStav(SekundenBrojRC).Mag_DDV = ObjVoDec(.Item("Mag_DDV"))
                            VrednostPoArtStav(SekundenBrojRC).Mag_Neto = ObjVoDec(.Item("Mag_Neto"))
                            VrednostPoArtStav(SekundenBrojRC).Mag_SoDDV = ObjVoDec(.Item("Mag_SoDDV"))
                            VrednostPoArtStav(SekundenBrojRC).Dok_Rabat = ObjVoDec(.Item("Dok_Rabat"))
                            VrednostPoArtStav(SekundenBrojRC).DokNeto_PredRabat = ObjVoDec(.Item("DokNeto_PredRabat"))
                            If TekMatDokMPom.sVlIzl = "V" Then
                                VrednostPoArtStav(SekundenBrojRC).Mag_NetoRazl = VrednostPoArtStav(SekundenBrojRC).Mag_Neto - VrednostPoArtStav(SekundenBrojRC).Dok_NetoBezDDV
                                VrednostPoArtStav(SekundenBrojRC).Mag_NetoRazlNab = VrednostPoArtStav(SekundenBrojRC).Mag_Neto - VrednostPoArtStav(SekundenBrojRC).Mag_Nab
                            Else
                                VrednostPoArtStav(SekundenBrojRC).Mag_NetoRazl = VrednostPoArtStav(SekundenBrojRC).Mag_Neto - VrednostPoArtStav(SekundenBrojRC).Mag_Nab
                                VrednostPoArtStav(SekundenBrojRC).Mag_NetoRazlNab = VrednostPoArtStav(SekundenBrojRC).Dok_NetoBezDDV - VrednostPoArtStav(SekundenBrojRC).Mag_Nab
                                If TekNalogMPom.ImaDanok = "N" Then
                                    ' Assigned rather than added, since each entry belongs to a
                                    ' single row.
                                    VrednostPoArtStav(SekundenBrojRC).DokDDV_Malo = ObjVoDec(.Item("DokDDV_Malo"))
                                End If
                            End If
                            VrednostPoArtStav(SekundenBrojRC).Mag_RazlDokMag = VrednostPoArtStav(SekundenBrojRC).Dok_NetoBezDDV - VrednostPoArtStav(SekundenBrojRC).Mag_Neto
                            VrednostPoArtStav(SekundenBrojRC).Mag_Minus_Nab = VrednostPoArtStav(SekundenBrojRC).Mag_Neto - VrednostPoArtStav(SekundenBrojRC).Mag_Nab
                        Else
                            ' Without per-article posting, each returned row gets its own slot;
                            ' rows are not merged by rate.
                            Ind1 = Ind1 + 1
                            RedKtoPovrsen = RedKtoPovrsen + 1
                            If Ind1 > RedPrelom Then
                                RedPrelom = RedPrelom + 10
                                ReDim Preserve VrStavki(RedPrelom)
                            End If
                        End If

                        ' The POsn and amount updates are shared by both paths. Because slots
                        ' start at zero, amounts added into a fresh slot equal the row's own
                        ' values. Amounts added into a merged slot sum every row with that rate.
                        VrStavki(Ind1).POsn = ObjVoDec(.Item("POsn"))
                        VrStavki(Ind1).Dok_NetoBezDDV = VrStavki(Ind1).Dok_NetoBezDDV + ObjVoDec(.Item("Dok_NetoBezDDV"))
                        VrStavki(Ind1).Dok_DDV = VrStavki(Ind1).Dok_DDV + ObjVoDec(.Item("Dok_DDV"))
                        VrStavki(Ind1).Mag_Nab = VrStavki(Ind1).Mag_Nab + ObjVoDec(.Item("Mag_Nab"))
                        VrStavki(Ind1).Mag_DDV = VrStavki(Ind1).Mag_DDV + ObjVoDec(.Item("Mag_DDV"))
                        VrStavki(Ind1).Mag_Neto = VrStavki(Ind1).Mag_Neto + ObjVoDec(.Item("Mag_Neto"))
                        VrStavki(Ind1).Mag_SoDDV = VrStavki(Ind1).Mag_SoDDV + ObjVoDec(.Item("Mag_SoDDV"))
                        VrStavki(Ind1).Dok_Rabat = VrStavki(Ind1).Dok_Rabat + ObjVoDec(.Item("Dok_Rabat"))
                        VrStavki(Ind1).DokNeto_PredRabat = VrStavki(Ind1).DokNeto_PredRabat + ObjVoDec(.Item("DokNeto_PredRabat"))
                        ' Worked example with Mag_Neto 120, Dok_NetoBezDDV 100 and Mag_Nab 90. For
                        ' sVlIzl "V", Mag_NetoRazl is 20 and Mag_NetoRazlNab is 30; otherwise they
                        ' are 30 and 10. In both cases Mag_RazlDokMag is -20 and Mag_Minus_Nab is
                        ' 30.
                        If TekMatDokMPom.sVlIzl = "V" Then
                            VrStavki(Ind1).Mag_NetoRazl = VrStavki(Ind1).Mag_Neto - VrStavki(Ind1).Dok_NetoBezDDV
                            VrStavki(Ind1).Mag_NetoRazlNab = VrStavki(Ind1).Mag_Neto - VrStavki(Ind1).Mag_Nab
                        Else
                            VrStavki(Ind1).Mag_NetoRazl = VrStavki(Ind1).Mag_Neto - VrStavki(Ind1).Mag_Nab
                            VrStavki(Ind1).Mag_NetoRazlNab = VrStavki(Ind1).Dok_NetoBezDDV - VrStavki(Ind1).Mag_Nab
                            If TekNalogMPom.ImaDanok = "N" Then
                                VrStavki(Ind1).DokDDV_Malo = VrStavki(Ind1).DokDDV_Malo + ObjVoDec(.Item("DokDDV_Malo"))
                            End If
                        End If
                        VrStavki(Ind1).Mag_RazlDokMag = VrStavki(Ind1).Dok_NetoBezDDV - VrStavki(Ind1).Mag_Neto
                        VrStavki(Ind1).Mag_Minus_Nab = VrStavki(Ind1).Mag_Neto - VrStavki(Ind1).Mag_Nab

                    Loop
                    .Close()
                End With

                ' VrStavkaPom holds the totals over all rates. Templates with POsn 0, and
                ' documents with no rate rows, post from these totals.
                For IndS As Integer = 0 To RedKtoPovrsen
                    VrStavkaPom.Dok_NetoBezDDV = VrStavkaPom.Dok_NetoBezDDV + VrStavki(IndS).Dok_NetoBezDDV
                    VrStavkaPom.Dok_DDV = VrStavkaPom.Dok_DDV + VrStavki(IndS).Dok_DDV
                    VrStavkaPom.Mag_DDV = VrStavkaPom.Mag_DDV + VrStavki(IndS).Mag_DDV
                    VrStavkaPom.Mag_Neto = VrStavkaPom.Mag_Neto + VrStavki(IndS).Mag_Neto
                    VrStavkaPom.Mag_NetoRazl = VrStavkaPom.Mag_NetoRazl + VrStavki(IndS).Mag_NetoRazl
                    VrStavkaPom.Mag_NetoRazlNab = VrStavkaPom.Mag_NetoRazlNab + VrStavki(IndS).Mag_NetoRazlNab
                    VrStavkaPom.Mag_SoDDV = VrStavkaPom.Mag_SoDDV + VrStavki(IndS).Mag_SoDDV
                    VrStavkaPom.Mag_Nab = VrStavkaPom.Mag_Nab + VrStavki(IndS).Mag_Nab
                    VrStavkaPom.Dok_Rabat = VrStavkaPom.Dok_Rabat + VrStavki(IndS).Dok_Rabat
                    VrStavkaPom.DokNeto_PredRabat = VrStavkaPom.DokNeto_PredRabat + VrStavki(IndS).DokNeto_PredRabat
                    VrStavkaPom.Mag_RazlDokMag = VrStavkaPom.Mag_RazlDokMag + VrStavki(IndS).Mag_RazlDokMag
                    VrStavkaPom.DokDDV_Malo = VrStavkaPom.DokDDV_Malo + VrStavki(IndS).DokDDV_Malo
                    VrStavkaPom.Mag_Minus_Nab = VrStavkaPom.Mag_Minus_Nab + VrStavki(IndS).Mag_Minus_Nab
                Next
                ' With no rows returned these become empty arrays (UBound -1), which the rate
                ' lookup further down allows for.
                ReDim Preserve VrStavki(RedKtoPovrsen)
                ' After the trims, each capacity variable equals the upper bound of its array.
                RedPrelom = RedKtoPovrsen

                ReDim Preserve VrednostPoArtStav(SekundenBrojRC)
                UkDodCitotRC = SekundenBrojRC

                ReDim Preserve VrStavki1(RedDoAKtoPovrsen)
                RedPrelomKto = RedDoAKtoPovrsen

                ' Import calculation lines are grouped by account and currency marker by default,
                ' so two rows for the same account and currency become one posting. With
                ' StaviOpis_DK "D", every row keeps its own line and description.
                If TekNalogMPom.Dali_DK = "D" Then

                    With cmd
                        .Connection = cn
                        .CommandType = CommandType.StoredProcedure
                        .CommandText = "sp_IznPoTarZaDevKalk"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlParameter("@Sifra_OE", TekMatDokMPom.sOEDok))
                        .Parameters.Add(New SqlParameter("@Sifra_DokDK", TekNalogMPom.iTipDok))
                        .Parameters.Add(New SqlParameter("@Broj_Dok", TekMatDokMPom.sBrDok))
                        ' @So_Opis tells the procedure whether to return descriptions. The code
                        ' reads the Opis column only when it asked for it.
                        If StaviOpis_DK = "D" Then
                            .Parameters.Add(New SqlParameter("@So_Opis", CType("D", String)))
                        Else
                            .Parameters.Add(New SqlParameter("@So_Opis", CType("N", String)))
                        End If
                        TekRegD = .ExecuteReader
                    End With

                    With TekRegD
                        Do While .Read
                            bNovaStavka = True
                            ' The account is trimmed, but the currency marker is kept as read.
                            ' Grouping therefore needs an exact currency match.
                            cKtoAnal = ObjVoStr(.Item("Kto")).Trim
                            cKojaVal = ObjVoStr(.Item("KojaVal"))
                            cOpis = ""
                            If StaviOpis_DK = "D" Then
                                cOpis = ObjVoStr(.Item("Opis"))
                            End If

                            For Ind2 = 0 To RednoPovr
                                ' Grouping is switched off entirely by StaviOpis_DK "D", so each
                                ' row then opens its own slot.
                                If StaviOpis_DK <> "D" AndAlso realKtoAn(Ind2).Trim = cKtoAnal AndAlso realKtoPov(Ind2) = cKojaVal Then
                                    bNovaStavka = False
                                    TekPovr = Ind2
                                    Exit For
                                End If
                            Next

                            If bNovaStavka Then
                                RednoPovr = RednoPovr + 1
                                ' All five parallel arrays grow together, so they keep the same
                                ' bounds and a slot index means the same line in each.
                                If RednoPovr > RedPovrzPartSt Then
                                    RedPovrzPartSt = RedPovrzPartSt + 10
                                    ReDim Preserve realKtoAn(RedPovrzPartSt)
                                    ReDim Preserve realIznosi(RedPovrzPartSt)
                                    ReDim Preserve realIznosiDev(RedPovrzPartSt)
                                    ReDim Preserve realKtoPov(RedPovrzPartSt)
                                    ReDim Preserve cOpisStavDK(RedPovrzPartSt)
                                End If
                                TekPovr = RednoPovr
                            End If

                            dIzn1Poz = ObjVoDec(.Item("Danok1"))
                            dIzn2Poz = ObjVoDec(.Item("Danok2"))
                            cTipDevKalk = ObjVoStr(.Item("TipDevKalk"))

                            realKtoAn(TekPovr) = cKtoAnal
                            realKtoPov(TekPovr) = cKojaVal
                            ' Example: two rows for account A in the same currency with IznDen 100
                            ' and 50 end in one slot holding 150. The same addition happens for
                            ' the foreign amount.
                            realIznosi(TekPovr) = realIznosi(TekPovr) + ObjVoDec(.Item("IznDen"))
                            realIznosiDev(TekPovr) = realIznosiDev(TekPovr) + ObjVoDec(.Item("IznDev"))
                            ' Overwritten on each row that lands in the slot. Slots merge only
                            ' when StaviOpis_DK is not "D", and then the description is empty
                            ' anyway.
                            cOpisStavDK(TekPovr) = cOpis

                            ' Rows with TipDevKalk "C" feed the "car-" tax and base amounts; all
                            ' other rows feed the "dom-" ones. Danok1 pairs with ProcDDV1 and
                            ' Danok2 with ProcDDV2.
                            If cTipDevKalk = "C" Then
                                dIznDenBrDev = dIznDenBrDev + dIzn1Poz
                                dIznDenDomDev = dIznDenDomDev + dIzn2Poz
                            Else
                                dIznDPBrDev = dIznDPBrDev + dIzn1Poz
                                dIznDPDomDev = dIznDPDomDev + dIzn2Poz
                            End If
                            dToc200Vk = dToc200Vk + realIznosi(TekPovr)
                            dToc200VkDev = dToc200VkDev + realIznosiDev(TekPovr)
                        Loop
                        .Close()
                    End With

                    RedPovrzPartSt = RednoPovr
                    ' The grouped arrays are trimmed to the used slots, and the posting loop
                    ' iterates up to RedPovrzPartSt.
                    ReDim Preserve realKtoAn(RedPovrzPartSt)
                    ReDim Preserve realIznosi(RedPovrzPartSt)
                    ReDim Preserve realIznosiDev(RedPovrzPartSt)
                    ReDim Preserve realKtoPov(RedPovrzPartSt)
                    ReDim Preserve cOpisStavDK(RedPovrzPartSt)

                    With cmd
                        .Connection = cn
                        .CommandType = CommandType.StoredProcedure
                        ' sp_PodigniDevKalk returns the calculation header for this unit, document
                        ' type and number. It uses Broj_Kalk where the previous procedure used
                        ' Broj_Dok.
                        .CommandText = "sp_PodigniDevKalk"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlParameter("@Sifra_OE", TekMatDokMPom.sOEDok))
                        .Parameters.Add(New SqlParameter("@Sifra_Dok", TekNalogMPom.iTipDok))
                        .Parameters.Add(New SqlParameter("@Broj_Kalk", TekMatDokMPom.sBrDok))
                        TekRegD = .ExecuteReader
                    End With

                    With TekRegD
                        ' Only the first row of the calculation header is used.
                        If .Read Then
                            dPrevoz = ObjVoDec(.Item("Prevoz"))
                            dOsiguruv = ObjVoDec(.Item("Osiguruv"))
                            dSpedicija = ObjVoDec(.Item("Spedicija"))
                            dBProvizija = ObjVoDec(.Item("BProvizija"))
                            ' NeFaktTros is posted together with Drugo under "dk-ost".
                            dDrugo = ObjVoDec(.Item("Drugo")) + ObjVoDec(.Item("NeFaktTros"))
                            dPrelevman = ObjVoDec(.Item("Prelevman"))
                            dKalo = ObjVoDec(.Item("Kalo"))
                            dCarinaBezPrel = ObjVoDec(.Item("carina"))
                            cECD = ObjVoStr(.Item("ECD")).Trim
                            dAkciza = ObjVoDec(.Item("Akciza"))
                        End If
                        .Close()
                    End With

                    ' Invoice value in local currency: the sum of quantity × foreign price × (1 −
                    ' discount/100), times the calculation's rate. Example: 10 × 5.00 × 0.80 = 40,
                    ' and at rate 61.5 this gives 2460.
                    cmd2 = New SqlCommand("select sum(s.kolic * s.devcena * (1-s.uces/100))* k.kurs from devstavk s inner join devkalk k on s.sifra_oe=k.sifra_oe and s.broj_kalk=k.broj_kalk and s.sifra_dok=k.sifra_Dok where k.sifra_oe=@Sifra_OE and k.broj_kalk=@Broj_Kalk AND k.Sifra_Dok=@Sifra_Dok group by k.sifra_oe, k.broj_kalk, k.kurs", cn)
                    cmd2.Parameters.Add(New SqlParameter("@Sifra_OE", TekMatDokMPom.sOEDok))
                    cmd2.Parameters.Add(New SqlParameter("@Broj_Kalk", TekMatDokMPom.sBrDok))
                    cmd2.Parameters.Add(New SqlParameter("@Sifra_Dok", TekNalogMPom.iTipDok))
                    ' When no calculation line matches, the query returns no row and ExecuteScalar
                    ' gives Nothing. That is the value ObjVoDec then receives.
                    dFakturnaVrednost = ObjVoDec(cmd2.ExecuteScalar)
                End If

                ' Division tables are built only when the document spans more than one division.
                ' The per-account tables are needed only for per-article posting.
                If TekMatDokMPom.BrRazlDiv > 1 Then
                    ' The document-wide tables use the third argument False, in contrast to the
                    ' collective-header call.
                    If Not NajdiDivPoArt(TekMatDokMPom, TekNalogMPom.ImaDanok, False, DivIzn, DivKto) Then
                        NapraviGStav = False
                        GstavkiOdDok = Nothing
                        Exit Function
                    End If

                    If bKnizPoArt Then
                        If Not NajdiDivPoArtPoKto(TekMatDokMPom, TekNalogMPom.ImaDanok, False, DivIznPoKto, DivKtoPoKto) Then
                            NapraviGStav = False
                            GstavkiOdDok = Nothing
                            Exit Function
                        End If
                    End If
                End If

                For Ind As Integer = 0 To UBound(MAvtKont)
                    ' Member templates are matched on the member's own document type and unit, not
                    ' on those of the collective voucher.
                    If MAvtKont(Ind).Sifra_Dok = TekNalogMPom.iTipDok.ToString And MAvtKont(Ind).Sifra_OE = TekMatDokMPom.sOEDok Then

                        cAnal = ""

                        ' When sSifZa is "3", only templates whose Sifra_Prim equals the receiving
                        ' unit sOEPrim apply.
                        If TekMatDokMPom.sSifZa <> "3" OrElse TekMatDokMPom.sOEPrim = MAvtKont(Ind).Sifra_Prim Then

                            ' These values are cleared for each template, so amounts and currency
                            ' markers never carry over from the previous template.
                            dIzn = 0
                            dToc200 = 0
                            OznVal = ""
                            cOpis = ""

                            If TekNalogMPom.Dali_DK = "D" Then
                                ' Templates whose code starts with one of these letters post
                                ' import-calculation amounts and then skip the material posting
                                ' through Continue For. Other codes on the same voucher fall
                                ' through to the material posting below.
                                If MAvtKont(Ind).KojIznos.StartsWith("B") _
                                      OrElse MAvtKont(Ind).KojIznos.StartsWith("C") _
                                      OrElse MAvtKont(Ind).KojIznos.StartsWith("D") _
                                      OrElse MAvtKont(Ind).KojIznos.StartsWith("E") _
                                      OrElse MAvtKont(Ind).KojIznos.StartsWith("F") _
                                      OrElse MAvtKont(Ind).KojIznos.StartsWith("G") _
                                       OrElse MAvtKont(Ind).KojIznos.StartsWith("H") _
                                       OrElse MAvtKont(Ind).KojIznos.StartsWith("I") _
                                       OrElse MAvtKont(Ind).KojIznos.StartsWith("J") _
                                       OrElse MAvtKont(Ind).KojIznos.StartsWith("L") _
                                       OrElse MAvtKont(Ind).KojIznos.StartsWith("K") _
                                       OrElse MAvtKont(Ind).KojIznos.StartsWith("M") _
                                       OrElse MAvtKont(Ind).KojIznos.StartsWith("R") _
                                       OrElse MAvtKont(Ind).KojIznos.StartsWith("U") _
                                       OrElse MAvtKont(Ind).KojIznos.StartsWith("O") Then

                                    ' One posting per grouped calculation line whose account
                                    ' equals the template account. The local amount is rounded to
                                    ' 2 places, the foreign amount is not, and the description is
                                    ' cut to 40 characters.
                                    If MAvtKont(Ind).KojIznos.EndsWith("fin-devkalk") Then
                                        ' RednoPovr is reused as the loop index. It is set back to
                                        ' -1 at the start of the next document, before that
                                        ' document's calculation rows are read.
                                        For RednoPovr = 0 To RedPovrzPartSt
                                            ' One template can post several lines when its account
                                            ' appears in grouped lines for different currency
                                            ' markers.
                                            If MAvtKont(Ind).Kto_Anal.Trim = realKtoAn(RednoPovr).Trim Then
                                                dIzn = Math.Round(realIznosi(RednoPovr), 2)
                                                dToc200 = realIznosiDev(RednoPovr)
                                                OznVal = realKtoPov(RednoPovr).Trim
                                                cOpis = cOpisStavDK(RednoPovr)
                                                If cOpis.Length > 40 Then cOpis = cOpis.Substring(0, 40)
                                                ' Calculation lines with both amounts at zero are
                                                ' not posted.
                                                If dIzn <> 0 OrElse dToc200 <> 0 Then
                                                    If Not DodajGstavkiOdDok(GstavkiOdDok, MAvtKont(Ind), TekMatDokMPom, TekNalogMPom, dIzn, dToc200, OznVal, cOpis, "", bAzurIParal, dVkDolzi, dVkPobaruva, KtoZaRazlika, 0, OpcZaDivizii) Then
                                                        NapraviGStav = False
                                                        GstavkiOdDok = Nothing
                                                        Exit Function
                                                    End If
                                                End If
                                                ' Cleared after each matching grouped line so that
                                                ' the next match starts from zero.
                                                dIzn = 0
                                                dToc200 = 0
                                                OznVal = ""
                                                cOpis = ""
                                            End If
                                        Next
                                    Else
                                        ' The codes are tested by suffix in this order. A code
                                        ' that matches none leaves dIzn at 0, and nothing is
                                        ' posted for it. For the tax codes, a POsn equal to
                                        ' neither 0 nor ProcDDV1 nor ProcDDV2 also leaves 0.
                                        If MAvtKont(Ind).KojIznos.EndsWith("car-ddv") Then
                                            If MAvtKont(Ind).POsn = 0 Then
                                                dIzn = Math.Round(dIznDenBrDev + dIznDenDomDev, 2)
                                            ElseIf MAvtKont(Ind).POsn = ProcDDV1 Then
                                                dIzn = Math.Round(dIznDenBrDev, 2)
                                            ElseIf MAvtKont(Ind).POsn = ProcDDV2 Then
                                                dIzn = Math.Round(dIznDenDomDev, 2)
                                            End If
                                        ElseIf MAvtKont(Ind).KojIznos.EndsWith("dom-ddv") Then
                                            If MAvtKont(Ind).POsn = 0 Then
                                                dIzn = Math.Round(dIznDPBrDev + dIznDPDomDev, 2)
                                            ElseIf MAvtKont(Ind).POsn = ProcDDV1 Then
                                                dIzn = Math.Round(dIznDPBrDev, 2)
                                            ElseIf MAvtKont(Ind).POsn = ProcDDV2 Then
                                                dIzn = Math.Round(dIznDPDomDev, 2)
                                            End If
                                        ElseIf MAvtKont(Ind).KojIznos.EndsWith("car-osn") Then
                                            If MAvtKont(Ind).POsn = 0 Then
                                                ' The base is worked back from the tax and rounded
                                                ' to whole units. Example: tax 180 at ProcDDV1 18
                                                ' gives 180 / 0.18 = 1000. ProcDDV1 and ProcDDV2
                                                ' must be nonzero here. A POsn that matches neither
                                                ' rate nor 0 leaves the amount at 0, so no line is
                                                ' posted.
                                                dIzn = Math.Round(dIznDenBrDev / (ProcDDV1 / 100), 0) + Math.Round(dIznDenDomDev / (ProcDDV2 / 100), 0)
                                            ElseIf MAvtKont(Ind).POsn = ProcDDV1 Then
                                                dIzn = Math.Round(dIznDenBrDev / (ProcDDV1 / 100), 0)
                                            ElseIf MAvtKont(Ind).POsn = ProcDDV2 Then
                                                dIzn = Math.Round(dIznDenDomDev / (ProcDDV2 / 100), 0)
                                            End If
                                        ElseIf MAvtKont(Ind).KojIznos.EndsWith("dom-osn") Then
                                            If MAvtKont(Ind).POsn = 0 Then
                                                dIzn = Math.Round(dIznDPBrDev / (ProcDDV1 / 100), 0) + Math.Round(dIznDPDomDev / (ProcDDV2 / 100), 0)
                                            ElseIf MAvtKont(Ind).POsn = ProcDDV1 Then
                                                dIzn = Math.Round(dIznDPBrDev / (ProcDDV1 / 100), 0)
                                            ElseIf MAvtKont(Ind).POsn = ProcDDV2 Then
                                                dIzn = Math.Round(dIznDPDomDev / (ProcDDV2 / 100), 0)
                                            End If
                                        ElseIf MAvtKont(Ind).KojIznos.EndsWith("dk-prevoz") Then
                                            ' Header cost amounts are rounded to two places here.
                                            ' ZaokrStavKniz then rounds the signed result again
                                            ' according to Zaokr.
                                            dIzn = Math.Round(dPrevoz, 2)
                                        ElseIf MAvtKont(Ind).KojIznos.EndsWith("osig-devkalk") Then
                                            dIzn = Math.Round(dOsiguruv, 2)
                                        ElseIf MAvtKont(Ind).KojIznos.EndsWith("dk-sped") Then
                                            dIzn = Math.Round(dSpedicija, 2)
                                        ElseIf MAvtKont(Ind).KojIznos.EndsWith("dk-bproviz") Then
                                            dIzn = Math.Round(dBProvizija, 2)
                                        ElseIf MAvtKont(Ind).KojIznos.EndsWith("dk-ost") Then
                                            dIzn = Math.Round(dDrugo, 2)
                                        ElseIf MAvtKont(Ind).KojIznos.EndsWith("dk-prelev") Then
                                            dIzn = Math.Round(dPrelevman, 2)
                                        ElseIf MAvtKont(Ind).KojIznos.EndsWith("dk-kalo") Then
                                            dIzn = Math.Round(dKalo, 2)
                                        ElseIf MAvtKont(Ind).KojIznos.EndsWith("dk-carbezprel") Then
                                            dIzn = Math.Round(dCarinaBezPrel, 2)
                                        ElseIf MAvtKont(Ind).KojIznos.EndsWith("neto-fak-vr") Then
                                            ' Invoice value from the quantity-times-price query,
                                            ' in local currency.
                                            dIzn = Math.Round(dFakturnaVrednost, 2)
                                        ElseIf MAvtKont(Ind).KojIznos.EndsWith("dk-akciza") Then
                                            dIzn = Math.Round(dAkciza, 2)
                                        End If

                                        If MAvtKont(Ind).PlusMinus = "-" Then
                                            dIzn = dIzn * -1
                                        End If

                                        ' The sign is applied before ZaokrStavKniz, so rounding
                                        ' works on the signed amount.
                                        dIzn = ZaokrStavKniz(dIzn, Zaokr)

                                        ' Cumulative templates keep this empty description, since
                                        ' only non-cumulative ones take the ECD text.
                                        cOpisKniz = ""

                                        ' Zero amounts produce no voucher line. dToc200 is reset
                                        ' above, so only dIzn decides here.
                                        If dIzn <> 0 OrElse dToc200 <> 0 Then
                                            If MAvtKont(Ind).Kumul <> "D" Then
                                                ' Non-cumulative postings to accounts starting with
                                                ' 130 get the ECD reference appended to their
                                                ' description.
                                                If MAvtKont(Ind).Kto_Anal.StartsWith("130") And cECD <> "" Then
                                                    cOpisKniz = cOpisKniz & " ecd " & cECD
                                                End If
                                                If cOpisKniz.Length > 40 Then cOpisKniz = cOpisKniz.Substring(0, 40)
                                            End If

                                            ' Calculation postings pass an empty account argument
                                            ' and document id 0, like the other line postings.
                                            If Not DodajGstavkiOdDok(GstavkiOdDok, MAvtKont(Ind), TekMatDokMPom, TekNalogMPom, dIzn, dToc200, OznVal, cOpisKniz, "", bAzurIParal, dVkDolzi, dVkPobaruva, KtoZaRazlika, 0, OpcZaDivizii) Then
                                                NapraviGStav = False
                                                GstavkiOdDok = Nothing
                                                Exit Function
                                            End If
                                        End If
                                    End If

                                    ' These statements are built once per call, from the first
                                    ' import-calculation document that reaches this point.
                                    If sCmdAzurFin = "" Then
                                        sCmdAzurFin = "UPDATE AnFinDok SET Broj_nal = " & TekNalogMPom.iBrNal.ToString & ", Sifra_Nal = " & TekNalogMPom.iSifNal.ToString & " WHERE Sifra_OE = " & TekMatDokMPom.sOEDok & " AND Broj_Kalk = " & TekMatDokMPom.sBrDok & " AND Sifra_DokDK=" & TekNalogMPom.iTipDok
                                    End If

                                    If sCmdAzurDr = "" Then
                                        sCmdAzurDr = "UPDATE DevKalk SET Broj_nal = " & TekNalogMPom.iBrNal.ToString & ", Sifra_Nal = " & TekNalogMPom.iSifNal.ToString & ", VoGlk = 'D' WHERE Sifra_OE = " & TekMatDokMPom.sOEDok & " AND Broj_Kalk = " & TekMatDokMPom.sBrDok & " AND Sifra_Dok=" & TekNalogMPom.iTipDok.ToString
                                    End If

                                    ' This is also reached when the template produced no line, so
                                    ' the UPDATE texts are started as soon as any calculation
                                    ' template matches a document.
                                    Continue For
                                End If
                            End If

                            'materijalno knizenje
                            cOpisKniz = ""
                            ' Ind1 is set to 0 so that a POsn-0 template, which skips the rate
                            ' lookup, uses slot 0 where a slot index is read.
                            Ind1 = 0
                            cAnal = ""

                            ' Per-article posting for templates with Po_Art_Kto "D". A positive
                            ' POsn posts once per article row with that rate, with 99 also
                            ' matching zero-rate rows; any other POsn posts once per article
                            ' account.
                            If bKnizPoArt AndAlso MAvtKont(Ind).Po_Art_Kto = "D" Then
                                UceInd = 0
                                ' Example: a template with POsn 18 and article rows at rates 18, 5
                                ' and 18 gives two candidate lines. A template with POsn 99 and
                                ' rows at 0 and 0 also gives two.
                                If MAvtKont(Ind).POsn > 0 Then
                                    For UceInd = 0 To UBound(VrednostPoArtStav)
                                        If MAvtKont(Ind).POsn = VrednostPoArtStav(UceInd).POsn OrElse (VrednostPoArtStav(UceInd).POsn = 0 AndAlso MAvtKont(Ind).POsn = 99) Then

                                            cAnal = ""
                                            ' The article's own account is used directly under the
                                            ' group-posting setting or KtoTrosKup. Otherwise
                                            ' DajTocnoKontoSporedArtikal maps it to the posting
                                            ' account, and a failed mapping aborts the whole
                                            ' voucher.
                                            If TekParam.KtoOdGrpKnizGrDok <> "" AndAlso GrpKnizGrDok(TekNalog.SifGrDok) Then
                                                cAnal = VrednostPoArtStav(UceInd).KtoOdArt
                                            ElseIf TekParam.KtoTrosKup = "D" Then
                                                cAnal = VrednostPoArtStav(UceInd).KtoOdArt
                                            ElseIf Not DajTocnoKontoSporedArtikal(bAvtKontArtMap, cAnal, MAvtKont(Ind).Kto_Anal, VrednostPoArtStav(UceInd).KtoOdArt, TekMatDokMPom, TekNalogMPom.iTipDok.ToString, MozeBezArtMap) Then
                                                NapraviGStav = False
                                                GstavkiOdDok = Nothing
                                                Exit Function
                                            End If

                                            ' The amount, foreign amount and currency marker used
                                            ' next are those left in dIzn, dToc200 and OznVal
                                            ' after this call for the single article row.
                                            NajdiIznosPoArt(dIzn, sCmdAzurKas, dToc200, OznVal, MAvtKont(Ind), VrednostPoArtStav(UceInd), VrednostPoArtStav, TekMatDokMPom, TekNalogMPom, Zaokr)

                                            ' A False result from VnesiVoGlk skips this line
                                            ' without failing the voucher.
                                            If VnesiVoGlk(dIzn, dToc200, MAvtKont(Ind), TekMatDokMPom, TekNalogMPom, ZapisiVrski, cOpisKniz, cAnal) Then
                                                If Not DodajGstavkiOdDok(GstavkiOdDok, MAvtKont(Ind), TekMatDokMPom, TekNalogMPom, dIzn, dToc200, OznVal, cOpisKniz, cAnal, bAzurIParal, dVkDolzi, dVkPobaruva, KtoZaRazlika, 0, OpcZaDivizii) Then
                                                    NapraviGStav = False
                                                    GstavkiOdDok = Nothing
                                                    Exit Function
                                                End If
                                                ' For material lines the split comes from the
                                                ' distribution when one is loaded. Otherwise it
                                                ' comes from the division tables for OpcZaDivizii
                                                ' "T" or "D", and only when the document spans more
                                                ' than one division.
                                                If bImaDistribucija Then
                                                    If MAvtKont(Ind).DetalDiv = "D" Then
                                                        If Not OdrediIznPoDivOdRaspr(bZaGstAnDiv, UBound(GstavkiOdDok), MAvtKont(Ind), StRedDR, dIzn, TotaVoDokPoOE) Then
                                                            NapraviGStav = False
                                                            GstavkiOdDok = Nothing
                                                            Exit Function
                                                        End If
                                                    End If
                                                ElseIf OpcZaDivizii = "T" OrElse OpcZaDivizii = "D" Then
                                                    If MAvtKont(Ind).DetalDiv = "D" Then
                                                        If TekMatDokMPom.BrRazlDiv > 1 Then
                                                            Dim StInd As Integer
                                                            ' The line just added is the last one, and its index
                                                            ' is also its row in bZaGstAnDiv.
                                                            StInd = UBound(GstavkiOdDok)

                                                            ' Narrows the per-account division tables to this
                                                            ' article's account before the line is split across
                                                            ' divisions.
                                                            DajArraySamoZa1Konto(DivIznPoKto, DivKtoPoKto, DivIzn1, DivKto1, VrednostPoArtStav(UceInd).KtoOdArt)

                                                            If Not OdrediIznPoDivizii(bZaGstAnDiv, GstavkiOdDok(StInd), StInd, MAvtKont(Ind), TekMatDokMPom, TekNalogMPom, DivIzn1, DivKto1, Zaokr) Then
                                                                NapraviGStav = False
                                                                GstavkiOdDok = Nothing
                                                                Exit Function
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next
                                Else
                                    ' Templates with POsn 0 or below post once per article account
                                    ' from the merged VrStavki1 slots. Example: rows on accounts
                                    ' A, B and A give two lines, one for A and one for B.
                                    For UceInd = 0 To UBound(VrStavki1)

                                        cAnal = ""

                                        If TekParam.KtoOdGrpKnizGrDok <> "" AndAlso GrpKnizGrDok(TekNalog.SifGrDok) Then
                                            cAnal = VrStavki1(UceInd).KtoOdArt
                                        ElseIf TekParam.KtoTrosKup = "D" Then
                                            cAnal = VrStavki1(UceInd).KtoOdArt
                                        ElseIf Not DajTocnoKontoSporedArtikal(bAvtKontArtMap, cAnal, MAvtKont(Ind).Kto_Anal, VrStavki1(UceInd).KtoOdArt, TekMatDokMPom, TekNalogMPom.iTipDok.ToString, MozeBezArtMap) Then
                                            NapraviGStav = False
                                            GstavkiOdDok = Nothing
                                            Exit Function
                                        End If

                                        ' The account slot is handed in as the current value,
                                        ' together with the full per-row list.
                                        NajdiIznosPoArt(dIzn, sCmdAzurKas, dToc200, OznVal, MAvtKont(Ind), VrStavki1(UceInd), VrednostPoArtStav, TekMatDokMPom, TekNalogMPom, Zaokr)

                                        If VnesiVoGlk(dIzn, dToc200, MAvtKont(Ind), TekMatDokMPom, TekNalogMPom, ZapisiVrski, cOpisKniz, cAnal) Then
                                            If Not DodajGstavkiOdDok(GstavkiOdDok, MAvtKont(Ind), TekMatDokMPom, TekNalogMPom, dIzn, dToc200, OznVal, cOpisKniz, cAnal, bAzurIParal, dVkDolzi, dVkPobaruva, KtoZaRazlika, 0, OpcZaDivizii) Then
                                                NapraviGStav = False
                                                GstavkiOdDok = Nothing
                                                Exit Function
                                            End If
                                            If bImaDistribucija Then
                                                If MAvtKont(Ind).DetalDiv = "D" Then
                                                    If Not OdrediIznPoDivOdRaspr(bZaGstAnDiv, UBound(GstavkiOdDok), MAvtKont(Ind), StRedDR, dIzn, TotaVoDokPoOE) Then
                                                        NapraviGStav = False
                                                        GstavkiOdDok = Nothing
                                                        Exit Function
                                                    End If
                                                End If
                                            ElseIf OpcZaDivizii = "T" OrElse OpcZaDivizii = "D" Then
                                                If MAvtKont(Ind).DetalDiv = "D" Then
                                                    If TekMatDokMPom.BrRazlDiv > 1 Then
                                                        Dim StInd As Integer
                                                        StInd = UBound(GstavkiOdDok)

                                                        ' The per-account tables are narrowed to this slot's
                                                        ' account, so the split covers only that account's
                                                        ' divisions.
                                                        DajArraySamoZa1Konto(DivIznPoKto, DivKtoPoKto, DivIzn1, DivKto1, VrStavki1(UceInd).KtoOdArt)

                                                        If Not OdrediIznPoDivizii(bZaGstAnDiv, GstavkiOdDok(StInd), StInd, MAvtKont(Ind), TekMatDokMPom, TekNalogMPom, DivIzn1, DivKto1, Zaokr) Then
                                                            NapraviGStav = False
                                                            GstavkiOdDok = Nothing
                                                            Exit Function
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next
                                End If
                            Else

                                ' Rate lookup. Ind1 stops at the first slot with the template's
                                ' rate, and 99 also matches rate 0. If nothing matches, Ind1 ends
                                ' one past the last slot and the template is skipped. With POsn 0
                                ' no lookup happens and Ind1 stays 0.
                                If MAvtKont(Ind).POsn <> 0 Then
                                    ' The loop covers the trimmed VrStavki, so only rates actually
                                    ' present in the document can match.
                                    For Ind1 = 0 To UBound(VrStavki)
                                        If MAvtKont(Ind).POsn = VrStavki(Ind1).POsn OrElse (VrStavki(Ind1).POsn = 0 AndAlso MAvtKont(Ind).POsn = 99) Then
                                            Exit For
                                        End If
                                    Next
                                End If

                                ' Goes ahead when a rate slot was found, or when the document has
                                ' no rate rows at all. In the second case the totals in
                                ' VrStavkaPom are used.
                                If Ind1 <= UBound(VrStavki) OrElse UBound(VrStavki) < 0 Then

                                    ' A positive POsn posts the matched rate slot, or the totals
                                    ' when there are no slots. POsn 0 or below always posts the
                                    ' totals.
                                    If MAvtKont(Ind).POsn > 0 Then
                                        If UBound(VrStavki) < 0 Then
                                            NajdiIznosPoArt(dIzn, sCmdAzurKas, dToc200, OznVal, MAvtKont(Ind), VrStavkaPom, VrStavki, TekMatDokMPom, TekNalogMPom, Zaokr)
                                        Else
                                            NajdiIznosPoArt(dIzn, sCmdAzurKas, dToc200, OznVal, MAvtKont(Ind), VrStavki(Ind1), VrStavki, TekMatDokMPom, TekNalogMPom, Zaokr)
                                        End If
                                    Else
                                        NajdiIznosPoArt(dIzn, sCmdAzurKas, dToc200, OznVal, MAvtKont(Ind), VrStavkaPom, VrStavki, TekMatDokMPom, TekNalogMPom, Zaokr)
                                    End If
                                    ' Non-cumulative postings to accounts starting with 130 carry
                                    ' the net base in their description.
                                    If MAvtKont(Ind).Kumul <> "D" AndAlso MAvtKont(Ind).Kto_Anal.StartsWith("130") Then
                                        ' Ind1 lies beyond the last slot here only when the
                                        ' document has no rate slots, and the totals then give the
                                        ' base.
                                        If Ind1 <= UBound(VrStavki) Then
                                            ' Example: a base of 1234.567 gives " osn:1234.57",
                                            ' written with the current culture's decimal
                                            ' separator.
                                            cOpisKniz = " osn:" & Math.Round(VrStavki(Ind1).Dok_NetoBezDDV, 2).ToString
                                        Else
                                            cOpisKniz = " osn:" & Math.Round(VrStavkaPom.Dok_NetoBezDDV, 2).ToString
                                        End If
                                    End If

                                    If VnesiVoGlk(dIzn, dToc200, MAvtKont(Ind), TekMatDokMPom, TekNalogMPom, ZapisiVrski, cOpisKniz, cAnal) Then
                                        If Not DodajGstavkiOdDok(GstavkiOdDok, MAvtKont(Ind), TekMatDokMPom, TekNalogMPom, dIzn, dToc200, OznVal, cOpisKniz, cAnal, bAzurIParal, dVkDolzi, dVkPobaruva, KtoZaRazlika, 0, OpcZaDivizii) Then
                                            NapraviGStav = False
                                            GstavkiOdDok = Nothing
                                            Exit Function
                                        End If
                                        If bImaDistribucija Then
                                            If MAvtKont(Ind).DetalDiv = "D" Then
                                                If Not OdrediIznPoDivOdRaspr(bZaGstAnDiv, UBound(GstavkiOdDok), MAvtKont(Ind), StRedDR, dIzn, TotaVoDokPoOE) Then
                                                    NapraviGStav = False
                                                    GstavkiOdDok = Nothing
                                                    Exit Function
                                                End If
                                            End If
                                        ElseIf OpcZaDivizii = "T" OrElse OpcZaDivizii = "D" Then
                                            If MAvtKont(Ind).DetalDiv = "D" Then
                                                If TekMatDokMPom.BrRazlDiv > 1 Then
                                                    Dim StInd As Integer
                                                    StInd = UBound(GstavkiOdDok)

                                                    ' Rate-level lines are split with the document-wide
                                                    ' tables DivIzn and DivKto, not the per-account
                                                    ' ones.
                                                    If Not OdrediIznPoDivizii(bZaGstAnDiv, GstavkiOdDok(StInd), StInd, MAvtKont(Ind), TekMatDokMPom, TekNalogMPom, DivIzn, DivKto, Zaokr) Then
                                                        NapraviGStav = False
                                                        GstavkiOdDok = Nothing
                                                        Exit Function
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next

                ' Carries the running row number back, so the next document continues the
                ' numbering.
                TekNalog.TekRbr = TekNalogMPom.TekRbr
            End If
        Next

        ' Closes small rounding gaps. When total debit and credit differ by less than 5 in
        ' absolute value, the difference is moved onto one posting. Example: debit total 1000.03
        ' and credit total 1000.00 give 0.03. A matching line with Dolzi 500.00 becomes 499.97; a
        ' line mostly on the credit side gets Pobaruva raised by 0.03 instead. Gaps of 5 or more
        ' are left as they are.
        If dVkDolzi <> dVkPobaruva AndAlso Math.Abs(dVkDolzi - dVkPobaruva) < 5 AndAlso Not (GstavkiOdDok Is Nothing) Then
            RazlStavena = False
            ' With no listed accounts the search is skipped, and the gap goes straight to a new
            ' balancing line.
            If UBound(KtoZaRazlika) > -1 Then
                ' Accounts are tried in list order. The first listed account found on any line
                ' wins, even when a line with a later-listed account comes earlier in
                ' GstavkiOdDok.
                For nk = 0 To UBound(KtoZaRazlika)
                    For i = 0 To UBound(GstavkiOdDok)
                        ' Both sides are trimmed before comparing, so padding differences do not
                        ' prevent a match.
                        If GstavkiOdDok(i).Kto.Trim = KtoZaRazlika(nk).Trim Then

                            ' The side with the larger absolute value takes the difference, so the
                            ' adjusted line keeps its direction. Only the first voucher line whose
                            ' account appears in KtoZaRazlika is changed.
                            If Math.Abs(GstavkiOdDok(i).Dolzi) > Math.Abs(GstavkiOdDok(i).Pobaruva) Then
                                GstavkiOdDok(i).Dolzi = GstavkiOdDok(i).Dolzi - (dVkDolzi - dVkPobaruva)
                            Else
                                GstavkiOdDok(i).Pobaruva = GstavkiOdDok(i).Pobaruva + (dVkDolzi - dVkPobaruva)
                            End If
                            RazlStavena = True
                            ' Without division detail the search stops here. With detail, the
                            ' division slot is adjusted first and the same exit follows.
                            If Not (OpcZaDivizii = "T" Or OpcZaDivizii = "D") Then
                                Exit For
                            Else
                                ' The division split of that line follows the change only in its
                                ' first division slot (index 0), and only when that slot holds a
                                ' division code.
                                If Not bZaGstAnDiv(i, 0).Sifra_Div Is System.DBNull.Value AndAlso bZaGstAnDiv(i, 0).Sifra_Div <> "" Then
                                    ' The same rule as for the line applies: the larger side of
                                    ' the division slot takes the difference.
                                    If Math.Abs(bZaGstAnDiv(i, 0).Dolzi) > Math.Abs(bZaGstAnDiv(i, 0).Pobaruva) Then
                                        bZaGstAnDiv(i, 0).Dolzi = bZaGstAnDiv(i, 0).Dolzi - (dVkDolzi - dVkPobaruva)
                                    Else
                                        bZaGstAnDiv(i, 0).Pobaruva = bZaGstAnDiv(i, 0).Pobaruva + (dVkDolzi - dVkPobaruva)
                                    End If
                                End If
                            End If
                            Exit For
                        End If
                    Next
                    ' Stops the outer search once one line has taken the gap, so only one line is
                    ' ever changed.
                    If RazlStavena Then
                        Exit For
                    End If
                Next
            End If
            ' No voucher line carries a listed account, so a new balancing line is added from the
            ' first template of this document type and unit with FillRazl "D". The same
            ' receiving-unit filter as in the main loop applies.
            If RazlStavena = False Then
                For ib = 0 To UBound(MAvtKont)
                    ' The template is looked up on the collective voucher's or single document's
                    ' own type and unit, not on a member's.
                    If MAvtKont(ib).Sifra_Dok = TekNalog.iTipDok.ToString AndAlso MAvtKont(ib).Sifra_OE = TekMatDok.sOEDok AndAlso MAvtKont(ib).FillRazl = "D" Then
                        If TekMatDok.sSifZa = "3" AndAlso Not TekMatDok.sOEPrim = MAvtKont(ib).Sifra_Prim Then
                            Continue For
                        End If
                        ' The document id is attached to the balancing line only for collective
                        ' vouchers.
                        drDokrID = 0
                        If TekNalog.DaliZbiren = "D" Then
                            drDokrID = TekMatDok.DokrID
                        End If
                        ' The signed gap is passed as the amount: with debit 1000.03 and credit
                        ' 1000.00 it is 0.03. The line is built from TekMatDok and TekNalog, not
                        ' from a member's working copy.
                        If Not DodajGstavkiOdDok(GstavkiOdDok, MAvtKont(ib), TekMatDok, TekNalog, dVkDolzi - dVkPobaruva, 0, OznVal, cOpisKniz, "", bAzurIParal, dVkDolzi, dVkPobaruva, KtoZaRazlika, drDokrID, OpcZaDivizii) Then
                            NapraviGStav = False
                            GstavkiOdDok = Nothing
                            Exit Function
                        End If
                        ' Only the first qualifying template adds a balancing line. If none
                        ' qualifies, the gap stays and the call still succeeds.
                        Exit For
                    End If
                Next
            End If
        End If

        ' If no member was processed, sCmdAzurZb keeps what the caller passed in. An empty string
        ' then gets no closing parenthesis.
        If TekNalog.DaliZbiren = "D" AndAlso sCmdAzurZb <> "" Then
            ' Closes the IN list opened for the first member.
            sCmdAzurZb = sCmdAzurZb & ")"
        End If

        ' Success also covers documents skipped for an unknown member type and templates that
        ' produced no line.
        NapraviGStav = True

    End Function

End Class
