' Builds and launches two stock reports from the filters the user picked: an article card over
' profaktura and order documents, and a stock listing for a group of organizational units. Each
' method first checks its one required filter and returns with a message if it is empty. It then
' turns every optional string filter into a stored-procedure parameter, sending DBNull for an
' empty string, and builds title, subtitle and footer text from looked-up names and resource
' strings. The finished SqlCommand goes to an IzvPreglMater through PostTekRep before Startuvaj
' runs the report, and the form is shown only when the output code is "E" or "G". Both methods use
' the shared connection cn and the long timeout TekOpc.TimeOutGolem.
Partial Public Class IzvMater

    Public Shared Sub KarArtPoFaktNar(ByVal EkranPrinter As String, ByVal OrgEd As String, _
            ByVal KoiOE As String, ByVal Art As String, ByVal DatDokOd As String, ByVal DatDokDo As String, _
            ByVal GrNar As String, ByVal SoDanok As DaNe)

        Dim SoDanokTxt As String
        Dim cm As New SqlClient.SqlCommand
        Dim Izv As IzvPreglMater
        Dim Potpis As String
        Dim GOE As BazaOrgEd
        Dim GA As BazaArtikl
        Dim GG As BazaGrNar
        Dim ImaGreski As Greski
        Dim TekstPodNaslov As String
        Dim ImePostKartKomp As String
        Dim ImeSpKartKomp As String

        ' The procedure name is used twice: as the command text and as an argument to the
        ' IzvPreglMater constructor, so both stay in step.
        ImePostKartKomp = "crKartArtFaktNar"
        ImeSpKartKomp = "sp_KartNaracArt"
        Potpis = "KARTICA NA ARTIKL PO PROFAKTURI, NARA^KI"
        Dim fp As String
        ' fp is the page orientation handed to Izv.Orientacija at the end. fd becomes the @SoDanok
        ' flag and stays "N" unless SoDanok is Da.
        fp = "P"
        Dim fd As String
        fd = "N"

        Dim comTxt As New IzvIfcKom
        Dim PNTxtS As IzvIfc.PolinjaReport


        ' The article is the only required filter. Without it the VnArtikl message is shown and
        ' nothing is queried, so every later Art check always sees a non-empty code.
        If Art = "" Then
            Call Msg.Por("VnArtikl")
            Exit Sub
        End If
        ' A single unit in OrgEd takes precedence over KoiOE. For example, OrgEd "5" with any
        ' KoiOE sends @Sifra_OE 5 and @KoiOE as DBNull.
        If OrgEd <> "" And KoiOE <> "" Then
            KoiOE = ""
        End If

        ' The price-basis label is the configured report field text when NajdiPoleReportIma finds
        ' the key, otherwise a fixed fallback. PNTxtS is reused as the output buffer for every
        ' such lookup in this method.
        If SoDanok = DaNe.Da Then
            fd = "D"
            If comTxt.NajdiPoleReportIma("kkCeniSoDanok", PNTxtS) = True Then
                SoDanokTxt = PNTxtS.Tekst
            Else
                SoDanokTxt = "SO DANOK"
            End If
        Else
            If comTxt.NajdiPoleReportIma("kkCeniSoRabat", PNTxtS) = True Then
                SoDanokTxt = PNTxtS.Tekst
            Else
                SoDanokTxt = "BEZ DANOK"
            End If
        End If

        ' Subtitle lines are appended in a fixed order: article, order group, date range, unit. A
        ' line appears only when Podigni finds the code, so an unknown code silently drops that
        ' line instead of failing.
        If Art <> "" Then
            GA = New BazaArtikl
            If GA.Podigni(Art, PodigniOpcii.Postoecki, ImaGreski) Then
                TekstPodNaslov = Art & " " & GA.ImeArt & vbCrLf
            End If
        End If

        If GrNar <> "" Then
            GG = New BazaGrNar
            If GG.Podigni(GrNar, PodigniOpcii.Postoecki, ImaGreski) Then
                TekstPodNaslov = TekstPodNaslov & GrNar & " " & GG.ImeGrNar & vbCrLf
            End If
        End If

        ' Only DatDokOd decides whether the date line appears. DatDokDo is formatted into the same
        ' line even when it is empty.
        If DatDokOd <> "" Then
            If comTxt.NajdiPoleReportIma("kkDatDokOd", PNTxtS) = True Then
                TekstPodNaslov = TekstPodNaslov & PNTxtS.Tekst & Konv.DateTimeVoDat(DatDokOd) & " to " & Konv.DateTimeVoDat(DatDokDo) & vbCrLf
            Else
                TekstPodNaslov = TekstPodNaslov & "dok. od " & Konv.DateTimeVoDat(DatDokOd) & " do " & Konv.DateTimeVoDat(DatDokDo) & vbCrLf
            End If
        End If

        ' The unit line is appended last and without a trailing line break.
        If OrgEd <> "" Then
            GOE = New BazaOrgEd
            If GOE.Podigni(OrgEd, PodigniOpcii.Postoecki, ImaGreski) Then
                TekstPodNaslov = TekstPodNaslov & OrgEd & " " & GOE.ImeOE
            End If
        End If

        With cm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = ImeSpKartKomp
            If OrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                ' OrgEd must be text that Convert.ToInt16 accepts. Non-numeric text or a value
                ' outside the Int16 range, such as "40000", throws before the report starts.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", System.Convert.ToInt16(OrgEd)))
            End If
            If KoiOE = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", KoiOE))
            End If
            If Art = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art(", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", Art))
            End If
            If DatDokOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DBNull.Value))
            Else
                ' Convert.ToDateTime parses with the current culture and throws on text it cannot
                ' read, so the date strings must already be in a form it accepts.
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", System.Convert.ToDateTime(DatDokOd)))
            End If
            If DatDokDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", System.Convert.ToDateTime(DatDokDo)))
            End If
            If GrNar = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_GrNar", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_GrNar", GrNar))
            End If
            ' @SoDanok is always sent, as either "D" or "N", unlike the optional filters above.
            .Parameters.Add(New SqlClient.SqlParameter("@SoDanok", fd))
        End With
        ' The report is created only after the command is fully built. PostTekRep hands it the
        ' command, so it must run before Startuvaj executes the report.
        Izv = New IzvPreglMater(ImePostKartKomp, ImeSpKartKomp, Potpis, TekstPodNaslov, SoDanokTxt)
        Izv.Text = Potpis
        Izv.OutPutNa = EkranPrinter
        Izv.Orientacija = fp
        Izv.PostTekRep(cm)
        Izv.Startuvaj()

        ' For any other output code the report is still run by Startuvaj, but the form is not
        ' shown.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Izv.Show()
        End If

    End Sub
    ''' <summary>
    ''' Lists stock for the units in KoiOrgEd. Many DaNe options are folded into "D"/"N" flag
    ''' strings, a layout and a procedure are chosen, subtitle and footer text are built, and the
    ''' flags go to Izv.GrOrgEd before Startuvaj runs the report.
    ''' </summary>
    Public Shared Sub GrOrgEd(ByVal EkranPrinter As String, ByVal KoiOrgEd As String,
            ByVal Podred As Podreduvanje, ByVal KoiArt As KojaZaliha, ByVal ArtikalOd As String,
            ByVal ArtikalDo As String, ByVal Konto As String, ByVal Grupa As String,
            ByVal Podgrupa As String, ByVal Lokacija As String, ByVal Stavki As DaNe,
            ByVal KojaCena As KojaCena, ByVal Brand As String, ByVal ZbBrand As String,
            ByVal UL As DaNe, ByVal KFLok As DaNe, ByVal PrikPakuv As DaNe,
            ByVal PrikTezina As DaNe, ByVal Razbij As DaNe, ByVal PrikIskl As DaNe,
            ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String,
            ByVal Drugo4 As String, ByVal Drugo5 As String, ByVal PrikVredn As DaNe,
            ByVal DecVoKolic As Integer, ByVal PocnuvaSo As DaNe, ByVal KolkuMesta As String,
            ByVal RekPoEdMera As DaNe, ByVal SiteArt As DaNe, ByVal PrikLok As DaNe,
            ByVal KolicOd As String, ByVal KolicDo As String, ByVal SoDanok As DaNe,
            ByVal ImeCena As String, ByVal DalieSoDanok As String, ByVal KDrugo1 As String,
            ByVal KDrugo2 As String, ByVal KDrugo3 As String, ByVal KDrugo4 As String,
            ByVal KDrugo5 As String, ByVal VoCrossTab As DaNe, ByVal PrikAltSifra As DaNe,
            ByVal RokTraOd As String, ByVal RokTraDo As String, ByVal SifDiv As String,
            ByVal PrikProd As Boolean, ByVal DatProdOd As String, ByVal DatProdDo As String,
            ByVal TipDokProd As String, ByVal KDrugo6 As String, ByVal KDrugo7 As String)

        Dim cm As New SqlClient.SqlCommand
        Dim Izv As IzvPreglMater
        Dim Potpis As String
        Dim FlaOpisi() As String
        Dim KoiArtikli As String
        Dim IzborCena As String
        Dim Foot, SubTitle As String
        Dim ImeSpCrKomponenta As String
        Dim ImeSpSostav As String
        Dim ImaGreski As Greski
        Dim Firma As String

        ' Both names start out the same. Razbij replaces only ImeSpCrKomponenta, which becomes the
        ' command text, while ImeSpSostav is always the name passed to the report constructor.
        ImeSpCrKomponenta = "sp_lanvenex_zaliha_grupa_oe"
        ImeSpSostav = "sp_lanvenex_zaliha_grupa_oe"
        Potpis = UCase(resOpisi.GetStrRob("rt-gtekzal"))
        SubTitle = ""
        Foot = ""
        ' The _eT strings are flags sent to the procedure or to Izv.GrOrgEd. Each keeps its
        ' default here unless the matching option changes it below.
        Dim PodrTip_eT As String = "S"
        Dim PocnNazivIzv As String
        PocnNazivIzv = "crZalGrOE"
        Dim Razbij_eT As String = "N"
        Dim Stavki_eT As String = "D"
        Dim ExLok_eT As String = "N"
        Dim UL_eT As String = "D"
        ' KFLok_eT starts empty rather than "N", so @KFLokacija receives an empty string when
        ' KFLok is not Da.
        Dim KFLok_eT As String = ""
        Dim Pakuv_eT As String = "N"
        Dim Tezina_eT As String = "N"
        Dim Vredn_eT As String = "N"
        Dim PrikIskl_eT As String = "N"
        Dim EdMera_eT As String = "N"
        Dim PutDost As String = "N"
        Dim SiteArtB As String = "N"
        Dim UseStavDanok As String = "D"
        Dim ZalihaAltSifra As String = "N"
        Firma = TekParam.KojaFirma.Trim
        Dim DatProdKrit As String = ""

        Dim comTxt As New IzvIfcKom

        ' The unit group is required. An empty value shows the VnGOrgEd message and returns before
        ' any query.
        If KoiOrgEd = "" Then
            Call Msg.Por("VnGOrgEd")
            Exit Sub
        End If

        ' PutDost is "D" only for one specific firm code and "N" for every other firm.
        If TekParam.KojaFirma = "MELSALIN" Then
            PutDost = "D"
        End If

        ' PocnuvaSo wins over VoCrossTab when choosing the layout; with both set to Da the result
        ' is crZalGrOEPodg. VoCrossTab still changes the Startuvaj argument at the end.
        If PocnuvaSo = DaNe.Da Then
            PocnNazivIzv = "crZalGrOEPodg"
        ElseIf VoCrossTab = DaNe.Da Then
            PocnNazivIzv = "crZalGrOECross"
        End If

        ' Razbij switches the command to the _sostav procedure. Such a command never receives
        ' @SiteArt or any of the sales parameters, because those are added only when Razbij is Ne.
        If Razbij = DaNe.Da Then
            ImeSpCrKomponenta = "sp_lanvenex_zaliha_grupa_oe_sostav"
            Razbij_eT = "D"
        End If
        If KFLok = DaNe.Da Then
            KFLok_eT = "D"
        End If
        If PrikPakuv = DaNe.Da Then
            Pakuv_eT = "D"
        End If
        If PrikTezina = DaNe.Da Then
            Tezina_eT = "D"
        End If
        If PrikVredn = DaNe.Da Then
            Vredn_eT = "D"
        End If
        If PrikLok = DaNe.Da Then
            ExLok_eT = "D"
        End If
        If PrikIskl = DaNe.Ne Then
            PrikIskl_eT = "D"
        End If
        If Podred = Podreduvanje.PoIme Then
            PodrTip_eT = "A"
        End If
        If RekPoEdMera = DaNe.Da Then
            EdMera_eT = "D"
        End If
        If SiteArt = DaNe.Da Then
            SiteArtB = "D"
        End If
        If SoDanok = DaNe.Ne Then
            UseStavDanok = "N"
        End If
        If UL = DaNe.Ne Then
            UL_eT = "N"
        End If

        ' DatProdKrit is "zbir" when line items are off, and PrikProd overwrites it with "prod".
        ' So Stavki Ne with PrikProd True ends up as "prod", and with neither set it stays empty.
        If Stavki = DaNe.Ne Then
            Stavki_eT = "N"
            DatProdKrit = "zbir"
        End If
        If PrikProd = True Then
            DatProdKrit = "prod"
        End If

        ' The firm-specific "R" mode takes precedence and leaves the ordering alone. Otherwise
        ' PrikAltSifra Da gives "D" and changes the ordering to "A" when sorting by name or "C" in
        ' every other case, replacing the default "S".
        If Firma = "VIOLA" Then
            ZalihaAltSifra = "R"
        ElseIf PrikAltSifra = DaNe.Da Then
            ZalihaAltSifra = "D"
            If Podred = Podreduvanje.PoIme Then
                PodrTip_eT = "A"
            Else
                PodrTip_eT = "C"
            End If
        End If

        ' Each stock filter maps to a one-letter code for @Koi_Artikli. Every filter except Site
        ' also adds a subtitle line from the resource strings.
        If KoiArt = KojaZaliha.Site Then
            KoiArtikli = "S"
        ElseIf KoiArt = KojaZaliha.NeNula Then
            KoiArtikli = "R"
            SubTitle = resOpisi.GetStrRob("n-zal_razl_nula") & vbCrLf
        ElseIf KoiArt = KojaZaliha.Pozitivni Then
            KoiArtikli = "P"
            SubTitle = resOpisi.GetStrRob("n-zal_poz") & vbCrLf
        ElseIf KoiArt = KojaZaliha.Negativni Then
            KoiArtikli = "N"
            SubTitle = resOpisi.GetStrRob("n-zal_neg") & vbCrLf
        ElseIf KoiArt = KojaZaliha.Nula Then
            KoiArtikli = "0"
            SubTitle = resOpisi.GetStrRob("n-zal_edn_nula") & vbCrLf
        End If

        ' Each price choice maps to a one-character code passed to Izv.GrOrgEd. The foreign price
        ' adds its own subtitle line and skips the price-name and tax line below.
        If KojaCena = WTrgP.KojaCena.DeviznaNPS Then
            IzborCena = "4"
            SubTitle = SubTitle & resOpisi.GetStrRob("p-cena_dev") & vbCrLf
        ElseIf KojaCena = WTrgP.KojaCena.NNabCena Then
            IzborCena = "N"
        ElseIf KojaCena = WTrgP.KojaCena.NabCena Then
            IzborCena = "P"
        ElseIf KojaCena = WTrgP.KojaCena.Kataloska Then
            IzborCena = "C"
        ElseIf KojaCena = WTrgP.KojaCena.MalCena Then
            IzborCena = "M"
        ElseIf KojaCena = WTrgP.KojaCena.DogCena Then
            IzborCena = "D"
        ElseIf KojaCena = WTrgP.KojaCena.GotCena Then
            IzborCena = "G"
        ElseIf KojaCena = WTrgP.KojaCena.SpeCena Then
            IzborCena = "S"
        End If

        ' For example, MalCena with SoDanok Da appends ImeCena followed directly by the p-sodanok
        ' text and a line break.
        If KojaCena <> WTrgP.KojaCena.DeviznaNPS Then
            SubTitle = SubTitle & ImeCena
            If SoDanok = DaNe.Da Then
                SubTitle = SubTitle & resOpisi.GetStrRob("p-sodanok") & vbCrLf
            Else
                SubTitle = SubTitle & resOpisi.GetStrRob("p-bezdanok") & vbCrLf
            End If
        End If

        ' The quantity range is shown when either bound is non-blank. Each footer line starts with
        ' vbCrLf, so a non-empty Foot always begins with a line break.
        If KolicOd.Trim <> "" OrElse KolicDo.Trim <> "" Then
            Foot = Foot & vbCrLf & resOpisi.GetStrRob("p-kolic_od") & KolicOd & resOpisi.GetStrRob("p-do") & KolicDo
        End If

        ' The expiry range appears for one firm only, and only when RokTraOd is set. RokTraDo is
        ' converted for the same line, and no line break follows it.
        If Firma = "VIOLA" Then
            If RokTraOd <> "" Then
                SubTitle = SubTitle & resOpisi.GetStrRob("p-rok_od") & CDate(Konv.ObjVoDate(RokTraOd)) & resOpisi.GetStrRob("p-do") & CDate(Konv.ObjVoDate(RokTraDo))
            End If
        End If

        ' The division line is added only when Podigni finds the code. An unknown code still
        ' filters the query through @Sifra_Div.
        If SifDiv <> "" Then
            With New BazaDivizii
                If .Podigni(SifDiv, PodigniOpcii.Postoecki, ImaGreski) Then
                    Foot = Foot & vbCrLf & SifDiv & " " & .Ime
                End If
            End With
        End If

        If PrikProd = True Then
            If DatProdOd <> "" Then
                Foot = Foot & vbCrLf & resOpisi.GetStrRob("p-od") & CDate(Konv.ObjVoDate(DatProdOd)) & resOpisi.GetStrRob("p-do") & CDate(Konv.ObjVoDate(DatProdDo))
            End If
        End If

        With cm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = ImeSpCrKomponenta
            If KoiOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", KoiOrgEd))
            End If
            ' @Tip_Podr carries the ordering after the alternate-code adjustment above, so the
            ' procedure and Izv.GrOrgEd both see the same value.
            .Parameters.Add(New SqlClient.SqlParameter("@Koi_Artikli", KoiArtikli))
            .Parameters.Add(New SqlClient.SqlParameter("@Tip_Podr", PodrTip_eT))
            If ArtikalOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Od", ArtikalOd))
            End If
            If ArtikalDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Do", ArtikalDo))
            End If
            If Konto = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", Konto))
            End If
            If Grupa = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Grupa))
            End If
            If Podgrupa = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podgrupa))
            End If
            If Lokacija = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lokacija))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@KFLokacija", KFLok_eT))
            If Brand = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                ' Brand and ZbBrand must be numeric text, because Convert.ToInt32 throws on
                ' anything else.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", System.Convert.ToInt32(Brand)))
            End If
            If ZbBrand = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_ZBrand", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_ZBrand", System.Convert.ToInt32(ZbBrand)))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@Iskluci", PrikIskl_eT))
            If Drugo1 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", DBNull.Value))
            Else
                ' The Drugo and KDrugo codes are converted with Konv.ObjVoInt rather than Convert.
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", Konv.ObjVoInt(Drugo1)))
            End If
            If Drugo2 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", Konv.ObjVoInt(Drugo2)))
            End If
            If Drugo3 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", Konv.ObjVoInt(Drugo3)))
            End If
            If Drugo4 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", Konv.ObjVoInt(Drugo4)))
            End If
            If Drugo5 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", Konv.ObjVoInt(Drugo5)))
            End If
            ' These three parameters are added only in the "starts with" mode and are left out of
            ' the command in every other case.
            If PocnuvaSo = DaNe.Da Then
                .Parameters.Add(New SqlClient.SqlParameter("@SoPodgrupi", "D"))
                .Parameters.Add(New SqlClient.SqlParameter("@PocnuvaSo", "D"))
                .Parameters.Add(New SqlClient.SqlParameter("@KolkuMesta", KolkuMesta))
            End If
            If KDrugo1 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KDrugo1", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KDrugo1", Konv.ObjVoInt(KDrugo1)))
            End If
            If KDrugo2 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KDrugo2", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KDrugo2", Konv.ObjVoInt(KDrugo2)))
            End If
            If KDrugo3 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KDrugo3", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KDrugo3", Konv.ObjVoInt(KDrugo3)))
            End If
            If KDrugo4 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KDrugo4", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KDrugo4", Konv.ObjVoInt(KDrugo4)))
            End If
            If KDrugo5 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KDrugo5", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KDrugo5", Konv.ObjVoInt(KDrugo5)))
            End If

            If KDrugo6 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KDrugo6", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KDrugo6", Konv.ObjVoInt(KDrugo6)))
            End If
            If KDrugo7 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KDrugo7", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KDrugo7", Konv.ObjVoInt(KDrugo7)))
            End If

            ' IIf evaluates both of its arguments, so Konv.ObjVoDate and Konv.ObjVoInt run even
            ' for empty input. Only the value that is chosen is sent.
            .Parameters.Add(New SqlClient.SqlParameter("@Rok_Tra_Od", IIf(RokTraOd = "", DBNull.Value, Konv.ObjVoDate(RokTraOd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Rok_Tra_Do", IIf(RokTraDo = "", DBNull.Value, Konv.ObjVoDate(RokTraDo))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", IIf(SifDiv = "", DBNull.Value, Konv.ObjVoInt(SifDiv))))

            ' @SiteArt and the sales parameters are added only for the procedure without the
            ' sostav breakdown. The sales date and document-type parameters also require PrikProd.
            If Razbij = DaNe.Ne Then
                .Parameters.Add(New SqlClient.SqlParameter("@SiteArt", SiteArtB))
                If PrikProd = True Then
                    .Parameters.Add(New SqlClient.SqlParameter("@i_prod", "D"))
                    If DatProdOd = "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@i_datProdOd", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@i_datProdOd", System.Convert.ToDateTime(DatProdOd)))
                    End If
                    If DatProdDo = "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@i_datProdDo", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@i_datProddo", System.Convert.ToDateTime(DatProdDo)))
                    End If
                    If TipDokProd = "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@i_TipDokprod", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@i_TipDokprod", TipDokProd))
                    End If
                End If
            End If
        End With
        ' The report receives the chosen layout, ImeSpSostav, the uppercased title, the subtitle
        ' and the footer.
        Izv = New IzvPreglMater(PocnNazivIzv, ImeSpSostav, Potpis, SubTitle, Foot)
        Izv.ImaFlaOpisi = True
        ' PopolniOpisi gets the unit group, article range, account, group, subgroup, brands,
        ' location, Drugo and KDrugo codes, sales document type and Razbij flag. The FlaOpisi
        ' array given to it is then handed to the report as its filter descriptions, after
        ' ImaFlaOpisi has been set.
        With New IzvPreglOpisi
            .PopolniOpisi("", KoiOrgEd, "", "", "", "", "", "", "", "",
                             "", ArtikalOd, ArtikalDo, Konto, DaNe.Ne, "",
                             DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", Grupa, DaNe.Ne, "", Podgrupa, DaNe.Ne, "",
                             "", DaNe.Ne, "", "", "", TipDokProd, "", "", "", Brand, DaNe.Ne, "", KDrugo1, DaNe.Ne, "",
                             KDrugo2, DaNe.Ne, "", KDrugo3, DaNe.Ne, "", KDrugo4, DaNe.Ne, "", KDrugo5, DaNe.Ne, "",
                             ZbBrand, DaNe.Ne, "", "", DaNe.Ne, "", Lokacija, KFLok, "", DaNe.Ne, "", DaNe.Ne, "",
                             "", DaNe.Ne, "", Drugo1, DaNe.Ne, "", Drugo2, DaNe.Ne, "", Drugo3, DaNe.Ne, "", Drugo4,
                             DaNe.Ne, "", Drugo5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", Razbij_eT,
                             "", "", "", "", "", "", "", "", DaNe.Ne, "", FlaOpisi, "", "")
            Izv.FlaOpisi = FlaOpisi
        End With

        Izv.Text = Potpis
        Izv.OutPutNa = EkranPrinter
        Izv.PostTekRep(cm)
        ' The flags go to the report after the command is attached and before Startuvaj, so the
        ' run uses the price, tax, ordering and display options chosen above.
        Izv.GrOrgEd(UseStavDanok, Stavki_eT, IzborCena, UL_eT, PodrTip_eT, Pakuv_eT, Tezina_eT, Vredn_eT, DecVoKolic, EdMera_eT, ExLok_eT, PutDost, KolicOd, KolicDo, DalieSoDanok, VoCrossTab, ZalihaAltSifra)

        ' In crosstab mode DatProdKrit gets the "artkol" prefix; for example, "prod" becomes
        ' "artkolprod".
        If VoCrossTab = DaNe.Da Then
            Izv.Startuvaj("artkol" & DatProdKrit)
        Else
            Izv.Startuvaj(DatProdKrit)
        End If

        ' As in the article card, only output codes "E" and "G" show the form.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Izv.Show()
        End If

    End Sub

End Class
