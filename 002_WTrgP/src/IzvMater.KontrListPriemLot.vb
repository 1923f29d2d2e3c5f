' Builds and launches three reports from stored procedures: a control list or material
' identification card for one received document, stock on a date with lot numbers, and an article
' card with lot numbers. Each routine collects header text and options, fills a SqlCommand on the
' shared connection cn, and builds an IzvPreglMater document from the report name, procedure name,
' title and two header texts. The routine then hands the command over with PostTekRep, applies its
' report-specific settings, and calls Startuvaj. The window is shown only when EkranPrinter is "E"
' or "G". KartArtLot runs its procedure itself first, to read two output totals before the
' document gets the command.
Imports System.Data.SqlClient

Partial Public Class IzvMater


    ''' <summary>
    ''' Prints the control list or identification card for the document keyed by org unit, document
    ''' type and number. Control passes through these steps: parameter defaults, the priced-type
    ''' flag, validation and loading of the org unit and document type, choice of report name, the
    ''' procedure command, and the invoice layout when KojObrazec is Faktura.
    ''' </summary>
    Public Shared Sub KontrListPriem(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal SifTipDok As String, _
            ByVal BrDok As String, ByVal KojObrazec As TipObrazec, ByVal PoOpseg As Boolean, _
    ByVal BrKopii As Integer, ByVal ImaDodatnaOdDok As String, ByVal IdentifKart As DaNe)
        ' Zero copies prints nothing. The check is only for zero, so any other count, negative
        ' included, goes on.
        If BrKopii = 0 Then Return
        Dim sqa As New SqlCommand, sqa1 As New SqlCommand, sqa6 As New SqlCommand
        Dim CR1 As String = "crKontrList", QueryLogo As String, Orientacija As String = "P"
        Dim BrojDok As String, Opis As String, OpisKaz As String, StapiSE As String, PrefiksFri As String, SufiksFri As String
        Dim kurs As Decimal, PrevKolic As Decimal, PrevCena As Decimal
        Dim NazivTip As String, Podatok As String, Ekstra As String, RePrintVF As String, KojZapFak As String
        Dim Sifra As String, ORG As String, CPL As String, Soznaka As String, OznakaObr As String, Nabav As String
        Dim ZBK As String, WhmOzn As String, KojKontrList As String, TipDokKListCeni As String, Strings1() As String
        Dim BT As Integer, i As Integer
        Dim KojLogo As String, FacLogo As String, AltNazivMagTE7 As String, PrikKasa As String, NarKnig As String, NazivKasa As String
        Dim SoKomPneumatici As String, PodgrupiPoC1 As String, SeVidiARE As String, MagacinTekst As String, DodRekl As String, PrikPakuv As String
        Dim PrevZaliha As String, TrgovachDem As String, MestoPozDem As String, VkDolgFakt As String, NemaSubvPoTarifi As String
        Dim IznosSoBukvi As String, SeTroskovi As String
        Dim BrRegSe As String, BrojPodredBr As String, PoizDatum As String, TrgovecSifra As String, Brprev As String, LogoKorisnik As String
        Dim OznakaOE As String, VkZabelski As String, VkPopust As String, VkSoPopust As String, NajavaDatum As String, KontNas As String
        Dim CenaDolaricki As String, VkAvans As String, TekstPog As String, MesRab As String, MesRabLat As String, Pm As String, PmLat As String
        Dim AuditPek As String, SeNabPon As String, ZakBr As String, KojIDKart As String, Magacin As String
        Dim LogoID As Integer, BrRedovi As Integer, BrRedoviPrva As Integer, PomestX As Integer, PomestY As Integer
        Dim FontNaslov As Font, FontKomint As Font, FontStavki As Font, FontVkupno As Font
        Dim FontPodnozje As Font, FontZaglavje As Font, FontMal As Font, FontGolem As Font
        Dim KoordLogo As Koordinati, KoordKomint As Koordinati, KoordDok As Koordinati, KoordDatum As Koordinati
        Dim KoordVkupno As Koordinati, KoordTekst1 As Koordinati, KoordTekst2 As Koordinati, KoordTekst3 As Koordinati
        Dim Greska As Greski
        Dim zm As Zemi
        Dim boe As New BazaOrgEd
        Dim bdOe As New BazaTipDok
        Dim Document As IzvPreglMater


        QueryLogo = "sp_KontrolenList_Priem"
        Podatok = ""
        Ekstra = ""
        OpisKaz = ""
        BrojDok = ""
        Opis = ""
        kurs = 0
        StapiSE = "S"
        PrefiksFri = ""
        PrevKolic = 0
        PrevCena = 0
        PrevZaliha = "N"
        TrgovachDem = ""
        MestoPozDem = ""
        VkDolgFakt = ""
        KojLogo = "L"
        FacLogo = "N"
        AltNazivMagTE7 = ""
        PrikKasa = "N"
        NarKnig = ""
        ' CijKontrList is read before InicParamFaktOdKonfig runs. When it is non-empty it replaces
        ' the NarKnig value after that call, and NarKnig then becomes the report-name suffix for
        ' invoices.
        KojKontrList = TekParam.ZemiStr("CijKontrList").Trim
        NazivKasa = ""
        SoKomPneumatici = "N"
        PodgrupiPoC1 = "N"
        zm = New Zemi
        SeVidiARE = ""
        MagacinTekst = ""
        SeTroskovi = "N"
        Soznaka = ""
        DodRekl = ""
        PrikPakuv = ""

        ' ZBK is held until after NajdiPodZaDok, where a non-empty value replaces the KojIDKart
        ' that the lookup returned. Under the GS1_128 special mask it is forced to "G".
        ZBK = TekParam.ZemiStr("IDKart_Barkod").Trim
        WhmOzn = Konv.ObjVoStr(IIf(TekParam.Whm = "D", "WHM", ""))
        If TekParam.ZemiStr("posebnimaskifirma") = "GS1_128" Then
            ZBK = "G"
        End If

        ' TipDok_KList_Ceni is a comma-separated list of document types that should show prices.
        ' The variable is reused as the D/N flag later passed to PrikCena.
        TipDokKListCeni = TekParam.ZemiStr("TipDok_KList_Ceni").Trim
        Strings1 = Split(TipDokKListCeni, ",")
        If Not Strings1 Is Nothing Then
            BT = UBound(Strings1)
            ' Each mismatch sets "N" and an exact match sets "D" and exits. For example, with
            ' "10,20" and type "20", index 0 sets N and index 1 sets D. Entries are not trimmed,
            ' and SifTipDok is compared before its own trim further down, so "10, 20" would not
            ' match "20".
            For i = 0 To BT
                If SifTipDok = Strings1(i) Then
                    TipDokKListCeni = "D"
                    Exit For
                End If
                TipDokKListCeni = "N"
            Next
        End If

        InicParamFaktOdKonfig(KojLogo, FacLogo, AltNazivMagTE7, PrikKasa, NarKnig, NazivKasa, SoKomPneumatici, PodgrupiPoC1, SeVidiARE, _
                                    MagacinTekst, DodRekl, PrikPakuv, "", "", "")
        If KojKontrList <> "" Then NarKnig = KojKontrList

        NemaSubvPoTarifi = ""
        IznosSoBukvi = ""
        Nabav = "N"
        OznakaObr = ""
        SifOrgEd = SifOrgEd.Trim
        SifTipDok = SifTipDok.Trim
        BrDok = BrDok.Trim
        ' If any key part is blank, a non-range call shows MoraOrgSifBrDok and returns. A range
        ' call (PoOpseg true) skips the whole Else branch and also ends without a report.
        If SifOrgEd = "" Or SifTipDok = "" Or BrDok = "" Then
            If PoOpseg = False Then
                Msg.Por("MoraOrgSifBrDok")
                Return
            End If
        Else
            ' Nabav keeps its default "N" when the org unit cannot be loaded.
            If boe.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska) Then
                Nabav = boe.Nabavni
            End If

            ' An unknown document type stops here without a message of its own.
            If Not bdOe.Podigni(SifTipDok, PodigniOpcii.Postoecki, Greska) Then Return
            NazivTip = bdOe.NaslovKlist
            OznakaObr = bdOe.Oznaka_Obrazec
            ORG = bdOe.Vl_Izl
            ' Identification cards are refused for document types whose Vl_Izl is "I".
            If IdentifKart = DaNe.Da Then
                If ORG = "I" Then Return

            End If
            CPL = bdOe.Sifra_Za
            Soznaka = ImaDodatnaOdDok.Trim


            ' When no extra code is given, Sifra stays Nothing. In VB, Nothing = "" is True, so
            ' @ImaDodatna is sent as DBNull.
            If ImaDodatnaOdDok.Trim <> "" Then
                Sifra = ImaDodatnaOdDok
            End If

            ' Only Faktura sets RePrintVF. That flag later decides whether NajdiPodZaDok loads
            ' fonts, coordinates and LogoID.
            If KojObrazec = TipObrazec.Faktura Then
                RePrintVF = "F"
                CR1 = "crKontrList" & NarKnig.Trim
                StapiSE = Konv.ObjVoStr(TekParam.FraPodr)
                PrefiksFri = TekParam.PrefixFri
                SufiksFri = TekParam.SufixFri
            End If
            ' This check comes after the Faktura branch, so an identification card always
            ' overrides the crKontrList name chosen there. It also replaces the title.
            If IdentifKart = DaNe.Da Then
                If TekParam.PosebniMaski = PosebniMaskiMozni.GS1_128 Then
                    CR1 = "crIdentifKart_GS1"
                Else
                    CR1 = "crIdentifKart"
                End If
                NazivTip = "IDENTIFIKACIONA KARTICA ZA MATERIJAL"
            End If

            ' Outside Faktura, both prefix and suffix stay empty or Nothing, and VB concatenates
            ' Nothing as empty text. For example, org 5, type 12 and number 345 give "BR.
            ' 5-12/345".
            BrojDok = "BR. " & PrefiksFri & SifOrgEd.Trim & "-" & SifTipDok.Trim & "/" & BrDok & SufiksFri

            With sqa
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutGolem
                .CommandType = CommandType.StoredProcedure
                .CommandText = QueryLogo
                .Parameters.Clear()
                ' Convert.ToInt16 and Convert.ToInt32 throw on non-numeric keys. ToInt16 also
                ' throws on values outside -32768 to 32767, so org and type codes must fit that
                ' range.
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", Convert.ToInt16(SifTipDok)))
                .Parameters.Add(New SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))
                .Parameters.Add(New SqlParameter("@ImaDodatna", IIf(Sifra = "", DBNull.Value, Sifra)))

                ' For document types whose Sifra_Za is "3", the extra code must agree with the
                ' form. Outgoing forms (invoice, dispatch notes, requisition) refuse "P", and
                ' incoming forms (calculation, PList, PLT, receipt) refuse "D". Each refusal shows
                ' a message and returns before any document is created.
                If CPL = "3" Then
                    If KojObrazec = TipObrazec.Faktura Or KojObrazec = TipObrazec.IspratnicaBezVrednost Or _
                   KojObrazec = TipObrazec.IspratnicaSoVrednost Or KojObrazec = TipObrazec.Trebuvanje Then
                        If Soznaka = "P" Then
                            Msg.Por("SamoPriemKalk")
                            Return
                        End If
                    ElseIf KojObrazec = TipObrazec.Kalkulacija Or KojObrazec = TipObrazec.PList Or _
                            KojObrazec = TipObrazec.PLT Or KojObrazec = TipObrazec.Priemnica Then
                        If Soznaka = "D" Then
                            Msg.Por("SamoIspFakt")
                            Return
                        End If
                    End If
                End If

            End With

            If RePrintVF = "F" Then
                KojZapFak = "KL"
                ' NajdiPodZaDok is called with "KL" and the numeric keys, and all the outputs it
                ' fills are used by Fakt and FormatFaktLogo below. Its LogoID also selects the
                ' Logo row for the subreport.
                NajdiPodZaDok(KojZapFak, Convert.ToInt32(SifOrgEd), Convert.ToInt32(SifTipDok), BrRegSe, BrojPodredBr, PoizDatum, _
                TrgovecSifra, Brprev, LogoKorisnik, OznakaOE, VkZabelski, VkPopust, VkSoPopust, NajavaDatum, KontNas, CenaDolaricki, VkAvans, _
                FontNaslov, FontKomint, FontStavki, FontVkupno, FontPodnozje, FontZaglavje, FontMal, FontGolem, _
                KoordTekst1, KoordTekst2, KoordTekst3, LogoID, TekstPog, MesRab, MesRabLat, Pm, PmLat, AuditPek, _
                BrRedovi, BrRedoviPrva, SeNabPon, KoordLogo, KoordKomint, KoordDok, KoordDatum, ZakBr, KojIDKart, _
                PomestX, PomestY, Magacin, KoordVkupno, "", "", "", "", "", "")
                If ZBK <> "" Then KojIDKart = ZBK
            End If

            ' Podatok and Ekstra are still empty here, so this report gets no extra header text
            ' from this routine.
            Document = New IzvPreglMater(CR1, QueryLogo, NazivTip, Podatok, Ekstra)
            Document.Text = NazivTip
            Document.OutPutNa = EkranPrinter
            Document.Orientacija = Orientacija
            ' With custom paper sizes enabled, CustomPaperPrinter receives the org unit, type and
            ' copy count and supplies the printer and paper format that are set on the document.
            If TekParam.PecCustomPaperSize = True Then
                Dim CustomPrinter As String = ""
                Dim PaperF As String = ""
                UnvFunkcii.CustomPaperPrinter(SifOrgEd, SifTipDok, PaperF, CustomPrinter, BrKopii)
                Document.CustomPrn = CustomPrinter
                Document.PaperFormat = PaperF
            End If
            If BrKopii <> 0 Then Document.KolkuKopii = BrKopii
            Document.PostTekRep(sqa)

            ' The invoice and both dispatch-note forms get the Logo subreport, the Fakt settings
            ' and the layout. LogoID is concatenated into the SQL text as an integer. It comes
            ' only from NajdiPodZaDok, which runs only for Faktura, so the other two forms use the
            ' Integer default 0.
            If KojObrazec = TipObrazec.Faktura Or KojObrazec = TipObrazec.IspratnicaBezVrednost Or KojObrazec = TipObrazec.IspratnicaSoVrednost Then
                With sqa6
                    .Connection = cn
                    .CommandTimeout = 50
                    .CommandText = "Select Picture, PrikPakuv, PrikKomint, AltSifArt, AltImeArt, DecKolic, DecCena, Kasa, IznSoBukvi, " & _
                    "PrikSubPoTarifi, MemoGore, MemoDolu, PresmPak, PrikNeispArt, PrikKontrBr, PrikVremePec, PrikTezina from Logo where LogoID=" & LogoID
                End With
                Document.PostSubReport(sqa6, "Logo")
                Document.Fakt(BrojDok.Trim, Opis.Trim, kurs, OpisKaz.Trim, StapiSE, PrevKolic, PrevZaliha, _
                    KojObrazec, BrRegSe, BrojPodredBr, PoizDatum, TrgovecSifra, Brprev, LogoKorisnik, OznakaOE, VkZabelski, TrgovachDem, _
                    VkSoPopust, NajavaDatum, KontNas, CenaDolaricki, VkAvans, PrevCena, NemaSubvPoTarifi, VkDolgFakt, SeNabPon, _
                    WhmOzn, IznosSoBukvi, FacLogo, MestoPozDem, SeTroskovi, KojIDKart, "")
                Document.FormatFaktLogo(FontNaslov, FontKomint, FontStavki, FontVkupno, FontPodnozje, FontZaglavje, FontMal, FontGolem, _
                KoordTekst1, KoordTekst2, KoordTekst3, TekstPog, KoordLogo, KoordKomint, KoordDok, KoordDatum, FacLogo, PomestX, PomestY, KoordVkupno)

                ' PrikCena receives "D" or "N" from the TipDok_KList_Ceni match, or the raw
                ' parameter text when that list had no entries to loop over.
                Document.PrikCena(TipDokKListCeni)
                ' The form code from the document type is passed only for identification cards.
                If IdentifKart = DaNe.Da Then Document.OznObr(OznakaObr)
            End If

            ' Under the GS1_128 mask, both the plain procedure name and its _GS1 variant are
            ' passed to DodajRokOdGS1.
            If TekParam.PosebniMaski = PosebniMaskiMozni.GS1_128 Then
                Document.DodajRokOdGS1("sp_KontrolenList_Priem", "sp_KontrolenList_Priem_GS1")
            End If

            Document.Startuvaj()
            If EkranPrinter = "E" Or EkranPrinter = "G" Then
                Document.Show()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Prints stock on date DatOd with lot numbers, optionally limited by org unit or group,
    ''' article range, subgroup and lot. KoiArt selects which stock lines to include, and Stavki
    ''' chooses detail or summary output.
    ''' </summary>
    Public Shared Sub ZalihaDatumLot(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal KoiOE As String, _
        ByVal DatOd As String, ByVal ArtOd As String, ByVal ArtDo As String, ByVal Podgr As String, ByVal LotBr As String, ByVal KoiArt As KojaZaliha, ByVal Stavki As DaNe)
        Dim sqa As New SqlCommand
        Dim cmdText As String, QueryLogo As String, NazivTip As String, stavki1 As String, izlaz As String
        Dim Document As IzvPreglMater
        Dim Greska As Greski, Ekstra As String

        cmdText = "crZalDatLot"
        QueryLogo = "sp_Zaliha_Datum_SoLotBroj"
        NazivTip = "ZALIHA NA DATUM NA ARTIKLI SO LOT BROEVI"
        Ekstra = ""
        stavki1 = "S"
        ' izlaz is "D" for itemised output and becomes "N" only when Stavki is Ne. It is passed to
        ' Document.Stavki.
        izlaz = "D"

        If Stavki = DaNe.Ne Then
            izlaz = "N"
        End If

        Dim Podatok As String

        ' A single org unit takes precedence over an org-unit group. The Ekstra line is added only
        ' when the record loads. For example, unit 3 with name X gives "Proda`ba od org.ed. 3 X"
        ' followed by a line break.
        If OrgEd <> "" Then
            Dim boe As New BazaOrgEd
            If boe.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska) Then
                Ekstra = "Proda`ba od org.ed. " & OrgEd & " " & boe.ImeOE & vbCrLf
            End If
        ElseIf KoiOE <> "" Then
            Dim boe As New BazaGrOrg
            If boe.Podigni(KoiOE, PodigniOpcii.Postoecki, Greska) Then
                Ekstra = "Proda`ba od org.ed. " & KoiOE & " " & boe.ImeGrOrg & vbCrLf
            End If
        End If
        ' The article range is appended to the org-unit line as "from name do to name", and a
        ' subgroup goes on its own line. A code that fails to load adds nothing.
        If ArtOd <> "" Then
            Dim boe As New BazaArtikl
            If boe.Podigni(ArtOd, PodigniOpcii.Postoecki, Greska) Then
                Ekstra = Ekstra & ArtOd & " " & boe.ImeArt
            End If
        End If
        If ArtDo <> "" Then
            Dim boe As New BazaArtikl
            If boe.Podigni(ArtDo, PodigniOpcii.Postoecki, Greska) Then
                Ekstra = Ekstra & " do " & ArtDo & " " & boe.ImeArt
            End If
        End If
        If Podgr <> "" Then
            Dim boe As New BazaPodgrupi
            If boe.Podigni(Podgr, PodigniOpcii.Postoecki, Greska) Then
                Ekstra = Ekstra & vbCrLf & Podgr & " " & boe.ImePodGr & vbCrLf
            End If
        End If

        ' The date is formatted here, even though the parameter below sends DBNull for an empty
        ' DatOd.
        Podatok = "zaliha na datum: " & Konv.DateTimeVoDat(DatOd)

        If LotBr.Trim <> "" Then
            Podatok = Podatok & vbCrLf & "Lot broj: " & LotBr
        End If

        ' The stock filter maps Pozitivni to P, Negativni to N, Nula to E and NeNula to R, with
        ' any other value keeping "S". Because stavki1 is never empty, @KoiArt is always sent as a
        ' letter.
        If KoiArt = KojaZaliha.Pozitivni Then
            stavki1 = "P"
        ElseIf KoiArt = KojaZaliha.Negativni Then
            stavki1 = "N"
        ElseIf KoiArt = KojaZaliha.Nula Then
            stavki1 = "E"
        ElseIf KoiArt = KojaZaliha.NeNula Then
            stavki1 = "R"
        End If

        With sqa
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = QueryLogo
            ' Each blank filter is sent as DBNull. OrgEd and DatOd are converted through Konv only
            ' when non-empty.
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@KoiOE", IIf(KoiOE = "", DBNull.Value, KoiOE)))
            .Parameters.Add(New SqlParameter("@Datum", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))
            .Parameters.Add(New SqlParameter("@Sifra_Podg", IIf(Podgr = "", DBNull.Value, Podgr)))
            .Parameters.Add(New SqlParameter("@LotBroj", IIf(LotBr = "", DBNull.Value, LotBr)))
            .Parameters.Add(New SqlParameter("@KoiArt", IIf(stavki1 = "", DBNull.Value, stavki1)))
        End With

        Document = New IzvPreglMater(cmdText, QueryLogo, NazivTip, Podatok, Ekstra)
        Document.Text = NazivTip
        Document.OutPutNa = EkranPrinter
        Document.PostTekRep(sqa)
        Document.Stavki(izlaz)
        Document.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Document.Show()
        End If

    End Sub

    ''' <summary>
    ''' Prints the movement card of one article with lot numbers over a document-date range. It
    ''' optionally filters by org unit or group, lot and partner, and Podr sets the ordering. The
    ''' procedure is executed here to obtain the prior receipt and issue totals, and then the same
    ''' command is handed to the document.
    ''' </summary>
    Public Shared Sub KartArtLot(ByVal EkranPrinter As String, ByVal SifArtikal As String, ByVal OrgEd As String, ByVal KoiOE As String, _
        ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal LotBr As String, ByVal Podr As Podreduvanje, ByVal Komint As String)
        Dim sqa As New SqlCommand, sqa1 As New SqlCommand
        Dim cmdText As String, QueryLogo As String, NazivTip As String, Ekstra As String, Podatok As String
        Dim Document As IzvPreglMater
        Dim Greska As Greski, PrethVlez As Decimal, PrethIzlez As Decimal, stavki1 As String

        cmdText = "crKartArtLot"
        QueryLogo = "sp_Kartica_Artikal_SoLotBroj"
        NazivTip = "KARTICA NA ARTIKAL SO LOT BROEVI"
        Podatok = ""
        Ekstra = ""
        PrethIzlez = 0
        PrethVlez = 0
        stavki1 = "S"

        ' The ordering maps PoDatDok to D and PoLokacija to O. Any other value keeps "S", and the
        ' result is passed to KarticaArtLot with the prior totals.
        If Podr = Podreduvanje.PoDatDok Then
            stavki1 = "D"
        ElseIf Podr = Podreduvanje.PoLokacija Then
            stavki1 = "O"
        End If

        ' As in ZalihaDatumLot, the single org unit wins over the group, but here Ekstra holds
        ' just code and name without a leading label.
        If OrgEd <> "" Then
            Dim boe As New BazaOrgEd
            If boe.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska) Then
                Ekstra = OrgEd & " " & boe.ImeOE & vbCrLf
            End If
        ElseIf KoiOE <> "" Then
            Dim boe As New BazaGrOrg
            If boe.Podigni(KoiOE, PodigniOpcii.Postoecki, Greska) Then
                Ekstra = KoiOE & " " & boe.ImeGrOrg & vbCrLf
            End If
        End If

        ' The range text is added only when the start date is given. The end date is formatted
        ' whatever its value.
        If DatDokOd <> "" Then
            Ekstra = Ekstra & "dok. od " & Konv.DateTimeVoDat(DatDokOd) & " do " & Konv.DateTimeVoDat(DatDokDo)
        End If

        ' Podatok holds the article line, and the partner line follows after a line break. If the
        ' article does not load, Podatok starts with that break.
        If SifArtikal <> "" Then
            Dim boe As New BazaArtikl
            If boe.Podigni(SifArtikal, PodigniOpcii.Postoecki, Greska) Then
                Podatok = SifArtikal & " " & boe.ImeArt
            End If
        End If

        If Komint <> "" Then
            Dim boe As New BazaKomint
            If boe.Podigni(Komint, PodigniOpcii.Postoecki, Greska) Then
                Podatok = Podatok & vbCrLf & Komint & " " & boe.ImeKup
            End If
        End If

        With sqa
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = QueryLogo
            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
            End If

            If KoiOE = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
            End If

            ' The article code is always sent as given, unlike the other filters, which become
            ' DBNull when blank.
            .Parameters.Add(New SqlParameter("@Sifra_Art", SifArtikal))

            If DatDokOd <> "" Then
                ' Convert.ToDateTime parses the date text using the current culture.
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatDokOd)))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            End If

            If DatDokDo <> "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDokDo)))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            End If

            .Parameters.Add(New SqlParameter("@LotBroj", IIf(LotBr = "", DBNull.Value, LotBr)))

            If Komint = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup", Komint))
            End If

            ' Both prior totals are decimal output parameters with scale 4. They are read back
            ' after ExecuteNonQuery and converted with Konv.ObjVoDec, which supplies the opening
            ' balance figures for the card.
            .Parameters.Add(New SqlParameter("@PrethVlez", SqlDbType.Decimal))
            .Parameters("@PrethVlez").Value = DBNull.Value
            .Parameters("@PrethVlez").Scale = 4
            .Parameters("@PrethVlez").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@PrethIzlez", SqlDbType.Decimal))
            .Parameters("@PrethIzlez").Value = DBNull.Value
            .Parameters("@PrethIzlez").Scale = 4
            .Parameters("@PrethIzlez").Direction = ParameterDirection.Output
            ' This execution happens before the document exists and uses the standard timeout. The
            ' document later receives the same command with its parameters still attached.
            .ExecuteNonQuery()
            PrethVlez = Konv.ObjVoDec(.Parameters("@PrethVlez").Value)
            PrethIzlez = Konv.ObjVoDec(.Parameters("@PrethIzlez").Value)
        End With


        Document = New IzvPreglMater(cmdText, QueryLogo, NazivTip, Podatok, Ekstra)
        Document.Text = NazivTip
        Document.OutPutNa = EkranPrinter
        Document.PostTekRep(sqa)
        Document.KarticaArtLot(PrethVlez, PrethIzlez, stavki1)
        Document.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Document.Show()
        End If

    End Sub

End Class
