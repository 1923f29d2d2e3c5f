' Builds and opens a current-stock report for one organizational unit, from a long list of filter
' and display options taken from the caller. ZalihaTek turns each option into a one-letter flag or
' a nullable value. It then picks a stored procedure, a report layout and a title, depending on
' whether per-article lines are wanted (Stavki) and on Razbij, GrpBy and the price choice. It
' fills a SqlCommand with the matching parameter set but does not execute it. The command and
' flags go to an IzvPreglMater instance, and PopolniOpisi supplies the filter-description lines
' for the header.
Imports System.Data.SqlClient

Partial Public Class IzvMater


#Region " ÇËÅÇ "
    ' Tekovna zaliha na artikli za zadena organizaciona edinica i drugi kriteriumi
    '  Stavki - dali da ima prikaz na artikalsko nivo
    Public Shared Sub ZalihaTek(ByVal EkranPrinter As String, _
                                ByVal SifOrgEd As String, _
                                ByVal ArtikalOd As String, _
                                ByVal ArtikalDo As String, _
                                ByVal Grupa As String, _
                                ByVal Podgrupa As String, _
                                ByVal Lokacija As String, _
                                ByVal Komintent As String, _
                                ByVal Podreduv As Podreduvanje, _
                                ByVal KojaZaliha As KojaZaliha, _
                                ByVal Stavki As DaNe, _
                                ByVal Danok As DaNe, _
                                ByVal Tarifa As String, _
                                ByVal Brand As String, _
                                ByVal ZbBrand As String, _
                                ByVal KFLok As DaNe, _
                                ByVal PrikPakuv As DaNe, _
                                ByVal PrikTezina As DaNe, _
                                ByVal dKojaCena As KojaCena, _
                                ByVal Razbij As DaNe, _
                                ByVal PrikIskl As DaNe, _
                                ByVal PocnuvaSo As DaNe, _
                                ByVal KolkuMesta As String, _
                                ByVal PrikVredn As DaNe, _
                                ByVal Drugo1 As String, _
                                ByVal Drugo2 As String, _
                                ByVal Drugo3 As String, _
                                ByVal Drugo4 As String, _
                                ByVal Drugo5 As String, _
                                ByVal RekPoEdMera As DaNe, _
                                ByVal SiteArt As DaNe, _
                                ByVal PrikUL As DaNe, _
                                ByVal PrikLok As DaNe, _
                                ByVal GrpBy As GrupirajPo, _
                                ByVal KolicOd As String, _
                                ByVal KolicDo As String, _
                                ByVal KDrugo1 As String, _
                                ByVal KDrugo2 As String, _
                                ByVal KDrugo3 As String, _
                                ByVal KDrugo4 As String, _
                                ByVal KDrugo5 As String, _
                                ByVal PrikAltSifra As DaNe, _
                                ByVal RokTraOd As String, _
                                ByVal RokTraDo As String, _
                                ByVal SifDiv As String, _
                                ByVal DaliSezonski As String, _
                                ByVal DaliPromotiven As String, _
                                ByVal acOpcKoloni() As String, _
                                ByVal wIzlistan As String, _
                                ByVal wIzlistanOd As Date, _
                                ByVal wIzlistanDo As Date, _
                                ByVal KDrugo6 As String, _
                                ByVal KDrugo7 As String)

        ' The p-prefixed strings are one-letter flags ("D"/"N" or a type letter) later sent as
        ' procedure parameters or passed to TekZal; their defaults are set below, before any
        ' option is read.
        Dim PogRabat As String
        Dim cmd As New SqlCommand
        Dim pInclVAT As String
        Dim IzvZal As IzvPreglMater
        Dim oPopOd As IzvPreglOpisi
        Dim pIskluci As String, pKFLok As String, DrugoImeFirma As String, pKolicZal As String, OpisZalPoArt As String
        Dim oIzvIfc As IzvIfcKom
        Dim Naslov As String, VredVlez As String, Alt As String, pKDrugo6 As String, pKDrugo7 As String
        Dim acFlaOpisi() As String = Nothing
        Dim li As Greski = Nothing
        Dim pTipPodred As String, pPoseben As String, pRekepsija As String, pGrupirajPo As String
        Dim MagCenaNaslov As String, IzvenSQL As String, PrefSQL As String
        ' RekepsijaSQL is the layout name given to IzvPreglMater, IzvenSQL is the procedure the
        ' command runs, and PrefSQL is the second constructor argument; only summary mode changes
        ' PrefSQL away from its starting value.
        Dim RekepsijaSQL As String = "crZalPoOE"
        IzvenSQL = "sp_lanvenex_zaliha_oe" : PrefSQL = "sp_lanvenex_zaliha_oe"
        ' Default title from the resource key, upper-cased; only the NNabCena price choice
        ' replaces it later.
        Naslov = UCase(modPrv.resOpisi.GetStrRob("rt-tekzal"))
        Dim pECena As String, pDanok As String
        Dim pReped As String = "P"
        OpisZalPoArt = "" : PogRabat = "" : pTipPodred = "V" : pKolicZal = ""
        Dim SoStavki As String = "D"
        Dim pAltS As String, pPrikLok As String, pPrikPakuv As String, pPrikTezina As String, pPrikUL As String
        Dim pPrikVredn As String, pPocnuvaSo As String, pSiteArt As String, wSoPodgrupa As String
        Dim SifraKont As String = "N"
        ' Defaults: tax "D", price type "C" with VAT "N", and every display flag "N"; they stay
        ' this way unless an option below changes them.
        pDanok = "D" : pKFLok = "" : pPrikPakuv = "N" : pPrikTezina = "N" : pPrikVredn = "N"
        pPrikLok = "N" : pECena = "C" : pInclVAT = "N" : MagCenaNaslov = "" : pIskluci = "N"
        pRekepsija = "N" : pSiteArt = "N" : pPrikUL = "N" : pPoseben = "N"
        VredVlez = "" : Alt = "" : pKDrugo6 = "" : pKDrugo7 = ""
        pGrupirajPo = "K" : wSoPodgrupa = "N" : pPocnuvaSo = "D" : pAltS = "N"

        ' DrugoImeFirma is the trimmed firm code, used for two firm-specific switches below; the
        ' check on the next line compares the untrimmed value.
        DrugoImeFirma = TekParam.KojaFirma.Trim
        oIzvIfc = New IzvIfcKom
        ' pPoseben is passed to TekZal and becomes "D" only for the firm code tested here.
        If TekParam.KojaFirma = "TAC" Then pPoseben = "D"

        ' An empty organizational unit shows the VnOrgEd message and ends the method, so no
        ' command is built and no report is created.
        If SifOrgEd = "" Then Msg.Por("VnOrgEd") : Exit Sub

        ' Each DaNe option becomes a letter. Some mappings are inverted: PrikIskl = Ne gives
        ' pIskluci "D", Danok = Ne gives "N", and Razbij = Ne sets pPocnuvaSo to "N", so
        ' pPocnuvaSo follows Razbij, not the PocnuvaSo argument.
        If KFLok = DaNe.Da Then pKFLok = "D"
        If PrikPakuv = DaNe.Da Then pPrikPakuv = "D"
        If PrikTezina = DaNe.Da Then pPrikTezina = "D"
        If PrikVredn = DaNe.Da Then pPrikVredn = "D"
        If PrikLok = DaNe.Da Then pPrikLok = "D"
        If PrikIskl = DaNe.Ne Then pIskluci = "D"
        If PrikUL = DaNe.Da Then pPrikUL = "D"
        If RekPoEdMera = DaNe.Da Then pRekepsija = "D"
        If SiteArt = DaNe.Da Then pSiteArt = "D"
        If Danok = DaNe.Ne Then pDanok = "N"
        If Razbij = DaNe.Ne Then pPocnuvaSo = "N"
        If PrikAltSifra = DaNe.Da Then pAltS = "D"
        ' This runs after the PrikAltSifra check, so for this firm code pAltS is "R" whatever
        ' PrikAltSifra says.
        If DrugoImeFirma = "VIOLA" Then pAltS = "R"

        ' Ordering maps to one letter for @Tip_Podr. PoSifra depends on PrikAltSifra: with Da it
        ' gives "C", otherwise "S". Any value not listed keeps the default "V", the same letter as
        ' PoKasa.
        If Podreduv = Podreduvanje.PoGrupa Then
            pTipPodred = "G"
        ElseIf Podreduv = Podreduvanje.PoIme Then
            pTipPodred = "A"
        ElseIf Podreduv = Podreduvanje.PoSifra Then
            If PrikAltSifra = DaNe.Da Then
                pTipPodred = "C"
            Else
                pTipPodred = "S"
            End If
        ElseIf Podreduv = Podreduvanje.PoPodgr Then
            pTipPodred = "P"
        ElseIf Podreduv = Podreduvanje.PoLokacija Then
            pTipPodred = "L"
        ElseIf Podreduv = Podreduvanje.PoKomintent Then
            pTipPodred = "K"
        ElseIf Podreduv = Podreduvanje.PoKasa Then
            pTipPodred = "V"
        End If

        ' Grouping letter for TekZal; PoNisto and any unlisted value keep the default "K".
        If GrpBy = GrupirajPo.PoTarifa Then
            pGrupirajPo = "T"
        ElseIf GrpBy = GrupirajPo.PoGrupa Then
            pGrupirajPo = "G"
        ElseIf GrpBy = GrupirajPo.PoPodgrupa Then
            pGrupirajPo = "P"
        ElseIf GrpBy = GrupirajPo.PoBrand Then
            pGrupirajPo = "B"
        End If

        ' The stock filter gives both the @Koi_Artikli letter and the first description line,
        ' which ends with CrLf. Any other KojaZaliha value leaves pKolicZal empty, so @Koi_Artikli
        ' is sent as DBNull and the description starts with no line.
        If KojaZaliha = WTrgP.KojaZaliha.NeNula Then
            pKolicZal = "S"
            OpisZalPoArt = modPrv.resOpisi.GetStrRob("n-zal_razl_nula") & vbCrLf
        ElseIf KojaZaliha = WTrgP.KojaZaliha.Negativni Then
            pKolicZal = "N"
            OpisZalPoArt = modPrv.resOpisi.GetStrRob("n-zal_neg") & vbCrLf
        ElseIf KojaZaliha = WTrgP.KojaZaliha.Pozitivni Then
            pKolicZal = "P"
            OpisZalPoArt = modPrv.resOpisi.GetStrRob("n-zal_poz") & vbCrLf
        ElseIf KojaZaliha = WTrgP.KojaZaliha.Nula Then
            pKolicZal = "0"
            OpisZalPoArt = modPrv.resOpisi.GetStrRob("n-zal_edn_nula") & vbCrLf
        End If

        ' SoStavki "D" is per-article mode with two command branches below; "N" is the summary
        ' procedure with a smaller parameter set.
        If Stavki = DaNe.Ne Then SoStavki = "N"
        If SoStavki = "D" Then
            ' Razbij picks the composition variant of the per-article procedure; that variant
            ' never gets @SiteArt (see the command block).
            If Razbij = DaNe.Ne Then
                IzvenSQL = "sp_lanvenex_zaliha_oe"
            Else
                IzvenSQL = "sp_lanvenex_zaliha_oe_sostav"
            End If

            ' Example: GrpBy PoNisto, PocnuvaSo Ne, and PrikVredn, PrikPakuv and PrikTezina all Ne
            ' gives layout crZalBezVredn with wSoPodgrupa "N". Turning any one of those three on
            ' gives crZalPoOE. PocnuvaSo Da or any real grouping sets wSoPodgrupa "D" and picks a
            ' subgroup or group layout.
            If GrpBy = GrupirajPo.PoNisto Then
                If PocnuvaSo = DaNe.Ne Then
                    If PrikVredn = DaNe.Ne AndAlso PrikPakuv = DaNe.Ne AndAlso PrikTezina = DaNe.Ne Then
                        RekepsijaSQL = "crZalBezVredn"
                    Else
                        RekepsijaSQL = "crZalPoOE"
                    End If
                Else
                    wSoPodgrupa = "D"
                    RekepsijaSQL = "crZalPoOEPodg"
                End If
            Else
                wSoPodgrupa = "D"
                RekepsijaSQL = "crZalPoOEGroup"
            End If

            ' The price choice sets the @-less price letter pECena, whether prices include VAT,
            ' and the price heading. The two purchase prices always use VAT "D". The four
            ' configured prices take both heading and VAT flag from TekParam. An unlisted value
            ' keeps "C", "N" and an empty heading.
            If dKojaCena = KojaCena.NNabCena Then
                pECena = "N"
                pInclVAT = "D"
                MagCenaNaslov = modPrv.resOpisi.GetStrRob("n-nab_cena")
                ' This is the only price choice that also replaces the report title.
                Naslov = UCase(modPrv.resOpisi.GetStrRob("rt-tekzal_pros_nabc"))
            ElseIf dKojaCena = KojaCena.NabCena Then
                pECena = "P"
                MagCenaNaslov = modPrv.resOpisi.GetStrRob("n-posl_nab_cena")
                pInclVAT = "D"
            ElseIf dKojaCena = KojaCena.DogCena Then
                pECena = "D"
                MagCenaNaslov = TekParam.CenaNaslov1.ToString.Trim
                pInclVAT = TekParam.Cena1SoDanok.ToString.Trim
            ElseIf dKojaCena = KojaCena.MalCena Then
                pECena = "M"
                MagCenaNaslov = TekParam.CenaNaslov2.ToString.Trim
                pInclVAT = TekParam.Cena2SoDanok.ToString.Trim
            ElseIf dKojaCena = KojaCena.GotCena Then
                pECena = "G"
                MagCenaNaslov = TekParam.CenaNaslov3.ToString.Trim
                pInclVAT = TekParam.Cena3SoDanok.ToString.Trim
            ElseIf dKojaCena = KojaCena.SpeCena Then
                pECena = "S"
                MagCenaNaslov = TekParam.CenaNaslovSpe.ToString.Trim
                pInclVAT = TekParam.CenaSpeSoDanok.ToString.Trim
            End If

        Else

            ' Summary mode skips the price block, so pECena, pInclVAT and MagCenaNaslov keep their
            ' defaults. KolicOd and KolicDo are overwritten with "ne", so the caller's quantity
            ' range is ignored. The quantity line below is always built, and TekZal receives "ne"
            ' for both.
            IzvenSQL = "sp_zaliha_oe_Sum"
            PrefSQL = "sp_zaliha_oe_Sum"

            RekepsijaSQL = "crZalPoOEbezSt"
            KolicOd = "ne"
            KolicDo = "ne"

        End If
        ' The description is the stock-filter line followed by the price heading; in summary mode
        ' the heading is empty.
        OpisZalPoArt = OpisZalPoArt & MagCenaNaslov

        Dim dw As BazaDivizii

        ' Example: KolicOd "5" and KolicDo "" give the "p-kolic_od" text, then "5", then the
        ' "p-do" text with nothing after it, then CrLf.
        If KolicOd.Trim <> "" OrElse KolicDo.Trim <> "" Then
            PogRabat = modPrv.resOpisi.GetStrRob("p-kolic_od") & KolicOd & _
                            modPrv.resOpisi.GetStrRob("p-do") & KolicDo & vbCrLf
        End If

        ' The shelf-life line depends only on RokTraOd being set and has no trailing CrLf; the
        ' division line below adds its own leading CrLf.
        If DrugoImeFirma = "VIOLA" AndAlso RokTraOd <> "" Then
            PogRabat = PogRabat & _
                       modPrv.resOpisi.GetStrRob("p-rok_od") & Konv.ObjVoDate(RokTraOd) & _
                       modPrv.resOpisi.GetStrRob("p-do") & Konv.ObjVoDate(RokTraDo)
        End If


        ' The division name is added only when Podigni returns True for the code; if the lookup
        ' fails, no line appears, but @Sifra_Div is still sent with the code.
        If SifDiv <> "" Then
            dw = New BazaDivizii
            If dw.Podigni(SifDiv, PodigniOpcii.Postoecki, li) Then
                PogRabat = PogRabat & vbCrLf & SifDiv & " " & dw.Ime
            End If
        End If

        If SoStavki = "D" Then

            ' Names and presence of parameters must match sp_lanvenex_zaliha_oe and
            ' sp_lanvenex_zaliha_oe_sostav. Any parameter left out must have a default in the
            ' procedure, or SQL Server rejects the call.
            With cmd
                ' The shared connection modPrv.cn and the long timeout are set, but the command is
                ' only built here; executing it is left to IzvZal after PostTekRep.
                .Connection = modPrv.cn
                .CommandTimeout = TekOpc.TimeOutGolem
                .CommandType = CommandType.StoredProcedure
                .CommandText = IzvenSQL
                ' Convert.ToInt16 throws FormatException for non-numeric text and
                ' OverflowException outside -32768..32767; the empty case is already stopped at
                ' the guard above.
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
                ' Each empty filter is sent as an explicit DBNull, unlike the optional parameters
                ' further down, which are left out entirely when empty.
                If pKolicZal = "" Then
                    .Parameters.Add(New SqlParameter("@Koi_Artikli", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Koi_Artikli", pKolicZal))
                End If
                If pTipPodred = "" Then
                    .Parameters.Add(New SqlParameter("@Tip_Podr", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Tip_Podr", pTipPodred))
                End If
                If ArtikalOd = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Od", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Od", ArtikalOd))
                End If
                If ArtikalDo = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Do", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Do", ArtikalDo))
                End If
                If Komintent = "" Then
                    .Parameters.Add(New SqlParameter("@Kto", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Kto", Komintent))
                End If
                If Grupa = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Gr", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
                End If
                If Podgrupa = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Podg", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgrupa))
                End If
                If Lokacija = "" Then
                    .Parameters.Add(New SqlParameter("@Lokacija", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Lokacija", Lokacija))
                End If
                If Tarifa = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Tar", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Tar", Tarifa))
                End If
                If Brand = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Brand", System.DBNull.Value))
                Else
                    ' Brand and ZbBrand use Convert.ToInt32, which throws on non-numeric text,
                    ' while the Drugo and KDrugo values go through Konv.ObjVoInt.
                    .Parameters.Add(New SqlParameter("@Sifra_Brand", Convert.ToInt32(Brand)))
                End If
                If ZbBrand = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_ZBrand", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_ZBrand", Convert.ToInt32(ZbBrand)))
                End If
                If pKFLok = "" Then
                    .Parameters.Add(New SqlParameter("@KFLokacija", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KFLokacija", pKFLok))
                End If
                ' @Iskluci and @SoPodgrupi are always sent. @SoPodgrupi is "D" exactly when a
                ' subgroup or group layout was chosen above.
                .Parameters.Add(New SqlParameter("@Iskluci", pIskluci))
                .Parameters.Add(New SqlParameter("@SoPodgrupi", wSoPodgrupa))
                ' @PocnuvaSo and @KolkuMesta are sent only together and only when PocnuvaSo is Da;
                ' KolkuMesta goes through as the caller's string.
                If PocnuvaSo = DaNe.Da Then
                    .Parameters.Add(New SqlParameter("@PocnuvaSo", "D"))
                    .Parameters.Add(New SqlParameter("@KolkuMesta", KolkuMesta))
                End If

                If Drugo1 = "" Then
                    .Parameters.Add(New SqlParameter("@Drugo1", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Drugo1", Konv.ObjVoInt(Drugo1)))
                End If
                If Drugo2 = "" Then
                    .Parameters.Add(New SqlParameter("@Drugo2", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Drugo2", Konv.ObjVoInt(Drugo2)))
                End If
                If Drugo3 = "" Then
                    .Parameters.Add(New SqlParameter("@Drugo3", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Drugo3", Konv.ObjVoInt(Drugo3)))
                End If
                If Drugo4 = "" Then
                    .Parameters.Add(New SqlParameter("@Drugo4", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Drugo4", Konv.ObjVoInt(Drugo4)))
                End If
                If Drugo5 = "" Then
                    .Parameters.Add(New SqlParameter("@Drugo5", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Drugo5", Konv.ObjVoInt(Drugo5)))
                End If

                If KDrugo1 = "" Then
                    .Parameters.Add(New SqlParameter("@KDrugo1", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KDrugo1", Konv.ObjVoInt(KDrugo1)))
                End If
                If KDrugo2 = "" Then
                    .Parameters.Add(New SqlParameter("@KDrugo2", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KDrugo2", Konv.ObjVoInt(KDrugo2)))
                End If
                If KDrugo3 = "" Then
                    .Parameters.Add(New SqlParameter("@KDrugo3", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KDrugo3", Konv.ObjVoInt(KDrugo3)))
                End If
                If KDrugo4 = "" Then
                    .Parameters.Add(New SqlParameter("@KDrugo4", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KDrugo4", Konv.ObjVoInt(KDrugo4)))
                End If
                If KDrugo5 = "" Then
                    .Parameters.Add(New SqlParameter("@KDrugo5", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KDrugo5", Konv.ObjVoInt(KDrugo5)))
                End If

                ' KDrugo6 and KDrugo7 are left out when empty instead of sent as DBNull, so the
                ' procedure's own default applies.
                If KDrugo6 <> "" Then
                    .Parameters.Add(New SqlParameter("@KDrugo6", Konv.ObjVoInt(KDrugo6)))
                End If

                If KDrugo7 <> "" Then
                    .Parameters.Add(New SqlParameter("@KDrugo7", Konv.ObjVoInt(KDrugo7)))
                End If

                ' @SiteArt goes only to sp_lanvenex_zaliha_oe; the composition procedure never
                ' receives it.
                If Razbij = DaNe.Ne Then
                    .Parameters.Add(New SqlParameter("@SiteArt", pSiteArt))
                End If

                ' IIf evaluates both branches, so Konv.ObjVoDate runs even for an empty string,
                ' and its result is then discarded.
                .Parameters.Add(New SqlParameter("@Rok_Tra_Od", IIf(RokTraOd = "", _
                                                           System.DBNull.Value, Konv.ObjVoDate(RokTraOd))))
                .Parameters.Add(New SqlParameter("@Rok_Tra_Do", IIf(RokTraDo = "", _
                                                           System.DBNull.Value, Konv.ObjVoDate(RokTraDo))))

                .Parameters.Add(New SqlParameter("@Sifra_Div", IIf(SifDiv = "", _
                                         System.DBNull.Value, Konv.ObjVoInt(SifDiv))))
                ' The seasonal and promotional flags are passed through as given and left out when
                ' empty.
                If DaliSezonski <> "" Then .Parameters.Add(New SqlParameter("@Sezonski", DaliSezonski))
                If DaliPromotiven <> "" Then .Parameters.Add(New SqlParameter("@Promotiven", DaliPromotiven))

                ' @Izlistan is sent whenever wIzlistan is set, but the date range only when it
                ' equals "D"; the Date arguments are ignored otherwise.
                If wIzlistan <> "" Then
                    .Parameters.Add(New SqlParameter("@Izlistan", wIzlistan))
                    If wIzlistan = "D" Then
                        .Parameters.Add(New SqlParameter("@Datum_Izlistan_Od", wIzlistanOd))
                        .Parameters.Add(New SqlParameter("@Datum_Izlistan_Do", wIzlistanDo))
                    End If
                End If
            End With

        Else
            ' The summary command adds @SoDanok and leaves out @Tip_Podr, tariff, brand,
            ' @SoPodgrupi, @SiteArt, @KolkuMesta, shelf-life dates and the seasonal, promotional
            ' and listing parameters, so the summary procedure is called with a different
            ' signature.
            With cmd
                .Connection = modPrv.cn
                .CommandTimeout = TekOpc.TimeOutGolem
                .CommandType = CommandType.StoredProcedure
                .CommandText = IzvenSQL
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
                If pKolicZal = "" Then
                    .Parameters.Add(New SqlParameter("@Koi_Artikli", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Koi_Artikli", pKolicZal))
                End If
                If ArtikalOd = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Od", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Od", ArtikalOd))
                End If
                If ArtikalDo = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Do", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Do", ArtikalDo))
                End If
                If Komintent = "" Then
                    .Parameters.Add(New SqlParameter("@Kto", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Kto", Komintent))
                End If
                If Grupa = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Gr", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
                End If
                If Podgrupa = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Podg", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgrupa))
                End If
                If Lokacija = "" Then
                    .Parameters.Add(New SqlParameter("@Lokacija", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Lokacija", Lokacija))
                End If
                ' @SoDanok takes pDanok now, before the ItiDali check below may clear it, so
                ' clearing pDanok later does not change this parameter.
                .Parameters.Add(New SqlParameter("@SoDanok", pDanok))
                If pKFLok = "" Then
                    .Parameters.Add(New SqlParameter("@KFLokacija", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KFLokacija", pKFLok))
                End If
                .Parameters.Add(New SqlParameter("@Iskluci", pIskluci))
                ' Only @PocnuvaSo is sent here; the summary procedure never receives @KolkuMesta.
                If PocnuvaSo = DaNe.Da Then
                    .Parameters.Add(New SqlParameter("@PocnuvaSo", "D"))
                End If

                If Drugo1 = "" Then
                    .Parameters.Add(New SqlParameter("@Drugo1", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Drugo1", Konv.ObjVoInt(Drugo1)))
                End If
                If Drugo2 = "" Then
                    .Parameters.Add(New SqlParameter("@Drugo2", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Drugo2", Konv.ObjVoInt(Drugo2)))
                End If
                If Drugo3 = "" Then
                    .Parameters.Add(New SqlParameter("@Drugo3", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Drugo3", Konv.ObjVoInt(Drugo3)))
                End If
                If Drugo4 = "" Then
                    .Parameters.Add(New SqlParameter("@Drugo4", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Drugo4", Konv.ObjVoInt(Drugo4)))
                End If
                If Drugo5 = "" Then
                    .Parameters.Add(New SqlParameter("@Drugo5", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Drugo5", Konv.ObjVoInt(Drugo5)))
                End If

                If KDrugo1 = "" Then
                    .Parameters.Add(New SqlParameter("@KDrugo1", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KDrugo1", Konv.ObjVoInt(KDrugo1)))
                End If
                If KDrugo2 = "" Then
                    .Parameters.Add(New SqlParameter("@KDrugo2", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KDrugo2", Konv.ObjVoInt(KDrugo2)))
                End If
                If KDrugo3 = "" Then
                    .Parameters.Add(New SqlParameter("@KDrugo3", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KDrugo3", Konv.ObjVoInt(KDrugo3)))
                End If
                If KDrugo4 = "" Then
                    .Parameters.Add(New SqlParameter("@KDrugo4", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KDrugo4", Konv.ObjVoInt(KDrugo4)))
                End If
                If KDrugo5 = "" Then
                    .Parameters.Add(New SqlParameter("@KDrugo5", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KDrugo5", Konv.ObjVoInt(KDrugo5)))
                End If

                If KDrugo6 <> "" Then
                    .Parameters.Add(New SqlParameter("@KDrugo6", Konv.ObjVoInt(KDrugo6)))
                End If

                If KDrugo7 <> "" Then
                    .Parameters.Add(New SqlParameter("@KDrugo7", Konv.ObjVoInt(KDrugo7)))
                End If

                ' Division is sent the same way as in the per-article branch: DBNull when empty,
                ' otherwise converted with Konv.ObjVoInt.
                .Parameters.Add(New SqlParameter("@Sifra_Div", IIf(SifDiv = "", _
                                      System.DBNull.Value, Konv.ObjVoInt(SifDiv))))
            End With
        End If

        ' The report object gets the layout, the PrefSQL value, the title, the description (stock
        ' filter plus price heading) and the conditions text built above.
        IzvZal = New IzvPreglMater(RekepsijaSQL, PrefSQL, Naslov, OpisZalPoArt, PogRabat)
        ' Optional columns are set only when the caller passed an array, so a Nothing array leaves
        ' the report's own setting unchanged.
        If acOpcKoloni IsNot Nothing Then IzvZal.OpcKoloniSet = acOpcKoloni

        ' The account code sent through SZalKto defaults to "N" unless TekParam supplies one.
        If TekParam.KontoVoKata <> "" Then
            SifraKont = TekParam.KontoVoKata
        End If

        IzvZal.ImaFlaOpisi = True
        oPopOd = New IzvPreglOpisi
        ' For ItiDali "D", pDanok becomes empty before it reaches PopolniOpisi and TekZal; the
        ' command already holds the earlier value.
        If TekParam.ItiDali = "D" Then pDanok = ""
        ' The arguments are positional, so their order must match PopolniOpisi exactly. Only the
        ' filters used by this report are filled in, and every other slot gets "" or DaNe.Ne.
        ' pPocnuvaSo here reflects Razbij, and acFlaOpisi is the array whose contents are assigned
        ' to FlaOpisi next.
        IzvPreglOpisi.PopolniOpisi(SifOrgEd, "", "", "", "", "", "", "", "", "", "", ArtikalOd, ArtikalDo, _
                             Komintent, DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", Grupa, DaNe.Ne, "", _
                             Podgrupa, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", Brand, DaNe.Ne, "", _
                             KDrugo1, DaNe.Ne, "", _
                             KDrugo2, DaNe.Ne, "", _
                             KDrugo3, DaNe.Ne, "", _
                             KDrugo4, DaNe.Ne, "", _
                             KDrugo5, DaNe.Ne, "", ZbBrand, _
                             DaNe.Ne, "", "", DaNe.Ne, "", Lokacija, KFLok, "", DaNe.Ne, "", _
                             DaNe.Ne, "", "", _
                             DaNe.Ne, "", Drugo1, DaNe.Ne, "", Drugo2, DaNe.Ne, "", "", DaNe.Ne, "", _
                             "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", _
                             "", DaNe.Ne, "", "", "", "", pPocnuvaSo, _
                             "", "", "", "", "", "", pDanok, Tarifa, DaNe.Ne, "", acFlaOpisi, "", _
                             "")
        ' FlaOpisi gets whatever acFlaOpisi holds after PopolniOpisi; it started as Nothing.
        IzvZal.FlaOpisi = acFlaOpisi

        ' The orientation letter comes from pReped, which is always "P" in this method.
        IzvZal.gSifraOe = SifOrgEd
        IzvZal.Text = Naslov
        IzvZal.OutPutNa = EkranPrinter
        IzvZal.Orientacija = pReped
        ' The built but unexecuted command is handed to the report here; the flag setup and
        ' Startuvaj follow it.
        IzvZal.PostTekRep(cmd)

        ' TekZal gets the letter flags. KolicOd and KolicDo are passed as raw strings, which are
        ' "ne" in summary mode.
        IzvZal.TekZal(SoStavki, pDanok, pPrikPakuv, pPrikTezina, pECena, _
                        pInclVAT, pPrikVredn, pRekepsija, pPrikUL, pPrikLok, _
                        pPoseben, pGrupirajPo, KolicOd, KolicDo, pAltS)
        IzvZal.SZalKto(SifraKont)

        ' Startuvaj runs after every setting above has been applied. The form is shown only when
        ' EkranPrinter is "E" or "G"; for other values this method does not call Show.
        IzvZal.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then IzvZal.Show()

    End Sub


#End Region


End Class
