' Two shared subs each run one report through the same sequence. First they turn the screen
' options into one-letter "D"/"N" (or code) flags. Then they fill a SqlCommand for a stored
' procedure on the shared connection cn, build an IzvPreglMater with a layout name, title and
' heading text, and hand it the command. Any extra flags are passed next, then Startuvaj runs and
' Show opens the window only for output "E" or "G". TekZalKontrBr also collects filter
' descriptions through IzvPreglOpisi.PopolniOpisi and attaches them to the report; NeazurDok
' builds its heading from lookups of the entered codes.
Imports System.Data.SqlClient
Imports WTrgP.IzvPreglMater
Imports WTrgP.IzvIfc

Partial Public Class IzvMater

#Region "Tekovna zaliha kontrolna serija"

    ''' <summary>
    ''' Most "D"/"N" flags below start as "D" and become "N" when their DaNe option is Ne. The local
    ''' names often do not match the option they carry (PrikVredn drives NegativniZaliha, SoDDV
    ''' drives PorZal), so go by the assignments. Empty string arguments mean "no filter" and become
    ''' NULL parameters.
    ''' </summary>
    Public Shared Sub TekZalKontrBr(ByVal EkranPrinter As String, _
                               ByVal KoiOrgEd As String, _
                               ByVal Podred As Podreduvanje, _
                               ByVal KoiArt As KojaZaliha, _
                               ByVal ArtikalOd As String, _
                               ByVal ArtikalDo As String, _
                               ByVal Konto As String, _
                               ByVal Grupa As String, _
                               ByVal Podgrupa As String, _
                               ByVal Lokacija As String, _
                               ByVal Stavki As DaNe, _
                               ByVal dKojaCena As KojaCena, _
                               ByVal Brand As String, _
                               ByVal ZbBrand As String, _
                               ByVal UL As DaNe, _
                               ByVal KFLok As DaNe, _
                               ByVal PrikPakuv As DaNe, _
                               ByVal PrikTezina As DaNe, _
                               ByVal PrikIskl As DaNe, _
                               ByVal Drugo1 As String, _
                               ByVal Drugo2 As String, _
                               ByVal Drugo3 As String, _
                               ByVal Drugo4 As String, _
                               ByVal Drugo5 As String, _
                               ByVal PrikVredn As DaNe, _
                               ByVal PocnuvaSo As DaNe, _
                               ByVal KolkuMesta As String, _
                               ByVal SiteArt As DaNe, _
                               ByVal PrikLok As DaNe, _
                               ByVal Datum As String, _
                               ByVal SoDDV As DaNe, _
                               ByVal ZalOdIzmRok As DaNe)

        Dim ImaKakov As String
        ' CistKontrBr, PocetokZal and PorZal feed parameters of the procedure; most other flags go
        ' only to ZalKontrSer.
        Dim GodMein, Oznaka, KakovString, CistKontrBr As String
        Dim Naredba As New SqlClient.SqlCommand
        Dim StoredProc As String
        Dim TipCena, CenaSoDanok, CenaNaslov As String
        Dim Rep As IzvPreglMater
        Dim OpisReport, Podnaslov, Kako As String
        Dim FlaOpisi() As String
        Dim Ima1, Ima2, NegativniZaliha, NegProseni As String
        Dim PorN, ImaPart, PorDDV, PorKarKol, PorZal, PocetokZal As String
        Dim IspratiNegati As String


        'Deklaracii
        StoredProc = "sp_Zaliha_SoKontrSer"
        OpisReport = "TEKOVNA ZALIHA NA ARTIKLI SO KONTROLNA SERIJA"
        ' GodMein names the report layout; it is replaced below when ZalOdIzmRok is set.
        GodMein = "crZalPoKontrBr"
        'Deklaracii End

        Podnaslov = ""

        KakovString = ""
        ' Oznaka stays "S" unless Podred is PoIme ("A") or PoDatum ("D"); it goes both to
        ' @Tip_Podr and to ZalKontrSer.
        Oznaka = "S"
        PorZal = "D"
        Ima2 = "D"
        ImaKakov = "D"
        PorDDV = "D"
        ImaPart = ""
        PorKarKol = "D"
        NegProseni = "D"
        NegativniZaliha = "D"
        Ima1 = "D"
        PorN = "D"
        TipCena = "D"
        CenaSoDanok = "N"
        CenaNaslov = ""
        IspratiNegati = "N"
        PocetokZal = "N"

        ' Mora is used only to look up optional captions for the KoiArt heading line.
        Dim Mora As New IzvIfcKom

        CistKontrBr = "N"
        ' @CistKontrBr is added further down only when this becomes "D", so for any other RokKontr
        ' value the parameter is not sent at all.
        If TekParam.RokKontr = "K" Then
            CistKontrBr = "D"
        End If

        'provera za chek box "Zaliha od izmineta rokot
        If ZalOdIzmRok = DaNe.Da Then
            ' The procedure name stays the same here; only the layout and the @Porokovi flag
            ' (PocetokZal) change for this option.
            StoredProc = "sp_Zaliha_SoKontrSer"
            GodMein = "crZalPoKontrBrPodr"
            PocetokZal = "D"
        End If

        ' chekBox za kontrolna serija lokacija
        If KFLok = DaNe.Ne Then
            ImaPart = "N"
        End If

        'Chek box za prikazi pakuvanje
        If PrikPakuv = DaNe.Ne Then
            PorKarKol = "N"
        End If

        ' Chek box za celosna tezina
        If PrikTezina = DaNe.Ne Then
            NegProseni = "N"
        End If

        'Chek box za prikazi vrednost
        If PrikVredn = DaNe.Ne Then
            NegativniZaliha = "N"
        End If

        ' ChekBox za lokacii
        If PrikLok = DaNe.Ne Then
            ImaKakov = "N"
        End If

        ' Chek Box za iskluci nulta zaliha

        If PrikIskl = DaNe.Da Then
            ' Unlike the others, this flag is inverted: choosing PrikIskl (Da) turns Ima1 to "N",
            ' which is sent as @Iskluci.
            Ima1 = "N"
        End If

        'PoName vs. PoDate 
        If Podred = Podreduvanje.PoIme Then
            Oznaka = "A"
        ElseIf Podred = Podreduvanje.PoDatum Then
            Oznaka = "D"
        End If

        'RadioButoni Site Artikli
        If SiteArt = DaNe.Ne Then
            PorN = "N"
        End If

        'Chek box za prikaz na stavki
        If Stavki = DaNe.Ne Then
            Ima2 = "N"
        End If


        'Chek box za UnitLink
        If UL = DaNe.Ne Then
            PorDDV = "N"
        End If

        'Chek box za so DDV
        If SoDDV = DaNe.Ne Then
            PorZal = "N"
        End If

        ' PocnuvaSo does two things: it sets IspratiNegati for ZalKontrSer and, further down, adds
        ' the @SoPodgrupi, @PocnuvaSo and @KolkuMesta parameters.
        If PocnuvaSo = DaNe.Da Then

            IspratiNegati = "D"

        End If


        'Cursori prefersiraj
        Dim pkoiart As IzvIfc.PolinjaReport
        ' Kako is the one-letter code for @Koi_Artikli. Every choice except Site also produces a
        ' heading line in KakovString.
        If KoiArt = KojaZaliha.Site Then
            Kako = "S"
        ElseIf KoiArt = KojaZaliha.NeNula Then
            Kako = "R"
            ' NajdiPoleReportIma fills pkoiart when the key is found, and its Tekst is used.
            ' Otherwise the fixed text is used. For example, NeNula with no "kkZalRaz" entry gives
            ' "Zaliha razli~na od 0" plus CRLF. The CRLF keeps the line separate in the heading.
            If Mora.NajdiPoleReportIma("kkZalRaz", pkoiart) = True Then
                KakovString = pkoiart.Tekst + Chr(13) + Chr(10)
            Else
                KakovString = "Zaliha razli~na od 0" + Chr(13) + Chr(10)
            End If

        ElseIf KoiArt = KojaZaliha.Pozitivni Then
            Kako = "P"

            If Mora.NajdiPoleReportIma("kkZalPoz", pkoiart) = True Then
                KakovString = pkoiart.Tekst + Chr(13) + Chr(10)
            Else
                KakovString = "Pozitivna zaliha" + Chr(13) + Chr(10)
            End If

        ElseIf KoiArt = KojaZaliha.Negativni Then
            Kako = "N"

            If Mora.NajdiPoleReportIma("kkZalNeg", pkoiart) = True Then
                KakovString = pkoiart.Tekst + Chr(13) + Chr(10)
            Else
                KakovString = "Negativna zaliha" + Chr(13) + Chr(10)
            End If

        ElseIf KoiArt = KojaZaliha.Nula Then
            Kako = "0"
            If Mora.NajdiPoleReportIma("kkZalNula", pkoiart) = True Then
                KakovString = pkoiart.Tekst + Chr(13) + Chr(10)
            Else
                KakovString = "Zaliha = 0" + Chr(13) + Chr(10)
            End If
        End If

        'Popolnuvanje na promenlivite
        If dKojaCena = KojaCena.NNabCena Then
            TipCena = "P"
            CenaSoDanok = "N"
            CenaNaslov = "Nabavna"
            ' Only this price choice also replaces the report title.
            OpisReport = "TEKOVNA ZALIHA NA ARTIKLI SO KONTROLNA SERIJA PO PROSE^NI NABAVNI CENI"
        ElseIf dKojaCena = KojaCena.NabCena Then
            TipCena = "N"
            CenaNaslov = "Posledna nabavna"
            CenaSoDanok = "D"
        ElseIf dKojaCena = KojaCena.DogCena Then
            TipCena = "K"
            CenaNaslov = TekParam.CenaNaslov1.ToString.Trim
            CenaSoDanok = TekParam.Cena1SoDanok.ToString.Trim
        ElseIf dKojaCena = KojaCena.MalCena Then
            TipCena = "M"
            CenaNaslov = TekParam.CenaNaslov2.ToString.Trim
            CenaSoDanok = TekParam.Cena2SoDanok.ToString.Trim
        ElseIf dKojaCena = KojaCena.GotCena Then
            TipCena = "G"
            CenaNaslov = TekParam.CenaNaslov3.ToString.Trim
            CenaSoDanok = TekParam.Cena3SoDanok.ToString.Trim
        ElseIf dKojaCena = KojaCena.SpeCena Then
            TipCena = "S"
            CenaNaslov = TekParam.CenaNaslovSpe.ToString.Trim
            CenaSoDanok = TekParam.CenaSpeSoDanok.ToString.Trim
        End If

        ' The subtitle has an optional date line followed by the price caption. For example, a
        ' Datum plus DogCena gives the converted date, CRLF, then "Cena: " and CenaNaslov1
        ' trimmed. Without a date only the "Cena: ..." line remains.
        If Datum <> "" Then
            Podnaslov = CStr(Konv.TxtVoDate(Datum)) + Chr(13) + Chr(10)
        End If

        Podnaslov = Podnaslov + "Cena: " + CenaNaslov

        'parametri
        With Naredba
            ' The command uses the shared connection and the large timeout from TekOpc, and calls
            ' the procedure by name as a stored procedure.
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = StoredProc

            ' These eight parameters are always sent, whatever the filters. The flag values they
            ' carry come from the option checks above.
            .Parameters.Add(New SqlParameter("@KojaCena", TipCena))
            .Parameters.Add(New SqlParameter("@SoDDV", PorZal))
            .Parameters.Add(New SqlParameter("@DanCena", CenaSoDanok))
            .Parameters.Add(New SqlParameter("@SiteArt", PorN))
            .Parameters.Add(New SqlParameter("@Koi_Artikli", Kako))
            .Parameters.Add(New SqlParameter("@Tip_Podr", Oznaka))
            .Parameters.Add(New SqlParameter("@Iskluci", Ima1))
            .Parameters.Add(New SqlParameter("@Porokovi", PocetokZal))

            If KoiOrgEd = "" Then
                ' Here the org unit is passed as text, while NeazurDok converts its org unit code
                ' with Konv.TxtVoInt16.
                .Parameters.Add(New SqlParameter("@Koi_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_OE", KoiOrgEd))
            End If

            If Datum = "" Then
                .Parameters.Add(New SqlParameter("@Datum", DBNull.Value))
            Else
                ' Convert.ToDateTime parses with the current culture and throws a FormatException
                ' when Datum cannot be parsed, so the command is never run.
                .Parameters.Add(New SqlParameter("@Datum", Convert.ToDateTime(Datum)))
            End If

            If ArtikalOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtikalOd))
            End If

            If ArtikalDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtikalDo))
            End If

            If Konto = "" Then
                .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kto", Konto))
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

            If Lokacija = "" Then
                .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Lokacija", Lokacija))
            End If

            ' @KFLokacija is sent as "N" when KFLok is Ne. Otherwise it is sent as the empty
            ' string set at the start, not "D".
            .Parameters.Add(New SqlParameter("@KFLokacija", ImaPart))

            If Brand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                ' Convert.ToInt32 throws on non-numeric text, so Brand and ZbBrand must hold whole
                ' numbers when given.
                .Parameters.Add(New SqlParameter("@Sifra_Brand", Convert.ToInt32(Brand)))
            End If

            If ZbBrand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_ZBrand", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_ZBrand", Convert.ToInt32(ZbBrand)))
            End If

            If Drugo1 = "" Then
                .Parameters.Add(New SqlParameter("@ADrugo1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@ADrugo1", Konv.ObjVoInt(Drugo1)))
            End If

            If Drugo2 = "" Then
                .Parameters.Add(New SqlParameter("@ADrugo2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@ADrugo2", Konv.ObjVoInt(Drugo2)))
            End If

            If Drugo3 = "" Then
                .Parameters.Add(New SqlParameter("@ADrugo3", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@ADrugo3", Konv.ObjVoInt(Drugo3)))
            End If

            If Drugo4 = "" Then
                .Parameters.Add(New SqlParameter("@ADrugo4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@ADrugo4", Konv.ObjVoInt(Drugo4)))
            End If

            If Drugo5 = "" Then
                .Parameters.Add(New SqlParameter("@ADrugo5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@ADrugo5", Konv.ObjVoInt(Drugo5)))
            End If

            ' These three parameters exist only when PocnuvaSo is Da. @SoPodgrupi and @PocnuvaSo
            ' are always "D" then, and KolkuMesta is passed unchanged as text.
            If PocnuvaSo = DaNe.Da Then
                .Parameters.Add(New SqlParameter("@SoPodgrupi", "D"))
                .Parameters.Add(New SqlParameter("@PocnuvaSo", "D"))
                .Parameters.Add(New SqlParameter("@KolkuMesta", KolkuMesta))

            End If

            If CistKontrBr = "D" Then
                .Parameters.Add(New SqlParameter("@CistKontrBr", CistKontrBr))
            End If

        End With

        'set na flagot

        '--- Dodadeno zatoa sto inace ne gi zema opisite
        'Kombinacija e od PreglMat dole. Ko i formirawe na opisite.
        Rep = New IzvPreglMater(GodMein, StoredProc, OpisReport, Podnaslov, KakovString)
        ' The flag is set before FlaOpisi is filled so the report knows it carries its own filter
        ' descriptions.
        Rep.ImaFlaOpisi = True
        Dim Opisi As New IzvPreglOpisi
        ' The call is positional, and only a few slots carry real filters (org unit, article
        ' range, account, groups, brand, location, KFLok, Drugo1, Drugo2, PorZal); the rest are
        ' empty or DaNe.Ne. FlaOpisi is declared without a value and is handed to the report right
        ' after this call, so it is meant to come back filled from here. Drugo3 to Drugo5 filter
        ' the data but do not appear in these descriptions.
        IzvPreglOpisi.PopolniOpisi("", KoiOrgEd, _
                                    "", "", "", "", _
                                    "", "", _
                                    "", "", "", _
                                    ArtikalOd, ArtikalDo, _
                                    Konto, DaNe.Ne, "", _
                                    DaNe.Ne, "", DaNe.Ne, "", _
                                    DaNe.Ne, "", _
                                    Grupa, DaNe.Ne, "", _
                                    Podgrupa, DaNe.Ne, "", _
                                    "", DaNe.Ne, "", "", "", "", "", "", "", Brand, DaNe.Ne, "", "", DaNe.Ne, "", _
                                    "", DaNe.Ne, "", "", DaNe.Ne, "", _
                                    "", DaNe.Ne, "", "", DaNe.Ne, "", ZbBrand, DaNe.Ne, "", _
                                    "", DaNe.Ne, "", Lokacija, KFLok, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", _
                                    Drugo1, DaNe.Ne, "", Drugo2, DaNe.Ne, "", "", DaNe.Ne, "", _
                                    "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", _
                                    "", "", "", "", "", "", "", "", "", "", _
                                    PorZal, "", DaNe.Ne, "", FlaOpisi, "", "")

        Rep.FlaOpisi = FlaOpisi

        ' The window text repeats the title, including the replaced title for NNabCena.
        Rep.Text = OpisReport

        Rep.OutPutNa = EkranPrinter

        ' The report receives the fully built command here; the procedure runs inside the report.
        Rep.PostTekRep(Naredba)

        ' The flags are positional, so their order must match ZalKontrSer. Oznaka is passed here
        ' as well as sent as @Tip_Podr, so both use the same sort code.
        Rep.ZalKontrSer(Ima2, PorKarKol, NegProseni, CenaNaslov, Oznaka, PorDDV, NegativniZaliha, ImaKakov, IspratiNegati)


        ' Startuvaj comes after the command and all flags are set. Show is only called for output
        ' codes "E" and "G"; any other code relies on Startuvaj alone.
        Rep.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If
    End Sub

#End Region

#Region "Neazurirani dokumenti"

    ''' <summary>
    ''' Same sequence as above for a second procedure. The heading text is built from database
    ''' lookups of the entered codes, not from fixed strings.
    ''' </summary>
    Public Shared Sub NeazurDok(ByVal EkranPrinter As String, _
                                ByVal SifOrgEd As String, _
                                ByVal SifGrOrg As String, _
                                ByVal SifDok As String, _
                                ByVal SifNal As String, _
                                ByVal DatOd As String, _
                                ByVal DatDo As String, _
                                ByVal Stavki As DaNe, _
                                ByVal Komint As String, _
                                ByVal Podr As Podreduvanje, _
                                ByVal IznRazlO As DaNe)


        Dim Opis1, Opis2, GodMeinOrcBarKod As String
        Dim Naredba As New SqlClient.SqlCommand
        Dim StoredProc, OpisReport As String
        Dim Rep As IzvPreglMater
        Dim Greska As Greski
        Dim OrderPoDok, PorK, PodrTip As String


        'Deklaracii
        StoredProc = "sp_PreglNeazurDok"
        OpisReport = "PREGLED NA NEA@URIRANI DOKUMENTI"
        Opis1 = "" 'Podnaslov
        Opis2 = "" 'Levo Poleto
        GodMeinOrcBarKod = "crNeazurDok"
        ' Each flag starts as "D"; "N" or "B" replaces it below when the matching option is off or
        ' Podr is Nema.
        OrderPoDok = "D"
        PodrTip = "D"
        PorK = "D"
        'Deklaracii End

        'Proverki
        If Stavki = DaNe.Ne Then
            OrderPoDok = "N"
        End If
        If Podr = Podreduvanje.Nema Then
            PodrTip = "B"
        End If
        If IznRazlO = DaNe.Ne Then
            PorK = "N"
        End If
        'Proverki End

        Dim OrgE As BazaOrgEd
        ' Each code is looked up with PodigniOpcii.Postoecki. Only when Podigni returns True are
        ' the code and name appended. A failed lookup adds nothing, and Greska is not checked, so
        ' the report still runs with the raw code as filter.
        If SifOrgEd <> "" Then
            OrgE = New BazaOrgEd
            If OrgE.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska) = True Then
                Opis1 = SifOrgEd & " " & OrgE.ImeOE & Chr(13) & Chr(10)
            End If
        End If

        Dim GrOE As BazaGrOrg
        If SifGrOrg <> "" Then
            GrOE = New BazaGrOrg
            If GrOE.Podigni(SifGrOrg, PodigniOpcii.Postoecki, Greska) = True Then
                Opis1 = Opis1 & SifGrOrg & " " & GrOE.ImeGrOrg & Chr(13) & Chr(10)
            End If
        End If

        Dim TDok As BazaTipDok
        Dim TNal As BazaTipNal
        Dim Proverka As BazaKomint

        If SifDok <> "" Then
            TDok = New BazaTipDok
            If TDok.Podigni(SifDok, PodigniOpcii.Postoecki, Greska) = True Then
                ' Unlike the first two lines, the third and fourth ("[if. na dok.:" and "Tip
                ' dok.:") both go into Opis1, and the last one gets no CRLF. The Trim at report
                ' creation removes any trailing CRLF left when some lookups are skipped.
                Opis1 = Opis1 & "[if. na dok.: " + SifDok + " " + TDok.ImeDok + Chr(13) + Chr(10)
            End If
        End If

        If SifNal <> "" Then
            TNal = New BazaTipNal
            If TNal.Podigni(SifNal, PodigniOpcii.Postoecki, Greska) = True Then
                Opis1 = Opis1 & "Tip dok.: " + SifNal + " " + TNal.ImeNal
            End If
        End If

        If Komint <> "" Then
            Proverka = New BazaKomint
            If Proverka.Podigni(Komint, PodigniOpcii.Postoecki, Greska) = True Then
                Opis2 = Komint + " " + Proverka.ImeKup
            End If
        End If

        If DatOd <> "" Then
            ' The date line is added only when DatOd is given, but it always prints DatDo too.
            ' With no Komint, Opis2 starts with CRLF, which the Trim below removes.
            Opis2 = Opis2 + Chr(13) + Chr(10) + "dok. od " + Konv.DateTimeVoDat(DatOd) + " do " + Konv.DateTimeVoDat(DatDo)
        End If

        'Cursori prefersiraj
        If TekParam.Drzava = "BH" Then
            OpisReport = "PREGLED NA NEA@URIRANIH DOKUMENTI"
            GodMeinOrcBarKod = "crNeazurDokBH"
        End If

        'Popolnuvanje na promenlivite

        With Naredba
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = StoredProc

            If SifOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                ' Org unit, document and order codes are converted to 16-bit integers with
                ' Konv.TxtVoInt16; the group code and customer code are passed as text.
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.TxtVoInt16(SifOrgEd)))
            End If

            If SifGrOrg = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", SifGrOrg))
            End If

            If SifDok = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Dok", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Dok", Konv.TxtVoInt16(SifDok)))
            End If

            If SifNal = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Nal", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Nal", Konv.TxtVoInt16(SifNal)))
            End If

            If DatOd <> "" Then
                ' The two dates are checked separately, so either end of the range can be sent
                ' alone with the other as NULL. The heading line above, however, depends only on
                ' DatOd.
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            End If

            If DatDo <> "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            End If

            If Komint = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup", Komint))
            End If
            ' Always sent: "D" unless IznRazlO is Ne.
            .Parameters.Add(New SqlParameter("@Toc200RazlNula", PorK))

        End With

        ' Opis1 and Opis2 are trimmed so leading or trailing CRLFs from skipped lookups do not
        ' leave blank heading lines.
        Rep = New IzvPreglMater(GodMeinOrcBarKod, StoredProc, OpisReport, Opis1.Trim, Opis2.Trim)
        Rep.Text = OpisReport
        Rep.OutPutNa = EkranPrinter
        Rep.PostTekRep(Naredba)
        ' OrcPoDok and Podreduvanje get their flags after the command and before Startuvaj, the
        ' same order used for ZalKontrSer above.
        Rep.OrcPoDok(OrderPoDok)
        Rep.Podreduvanje(PodrTip)
        Rep.Startuvaj()

        ' As in TekZalKontrBr, the window is shown only for output codes "E" and "G".
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If


    End Sub

#End Region

End Class
