' Builds and launches a "top list" report that ranks articles, customers, suppliers or brands by
' sales or purchase figures. The single shared method first turns its many DaNe flags into the
' one-letter codes ("D"/"N", "L", "P" and so on) that the stored procedures and report layouts
' expect. It then picks a report layout name (StoreN), a stored procedure (StoreSP) and a title
' (OrientacijaS) from KojReport and the flags. Next it builds header and footer text through
' DajKoment, PolniKoment and the sInfo slots, and fills a SqlCommand with exactly the parameters
' that the chosen procedure takes. Everything is then handed to an IzvPreglKomerc object, which
' formats, starts and optionally shows the report. The order matters: StoreSP and the overridden
' Grupa and Podgr filters must be settled before the parameter block, because several parameter
' groups are chosen by StoreSP.
Partial Public Class IzvKomerc
    Public Shared Sub TopListi(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal KoiOrgEd As String, _
        ByVal DatOd As String, ByVal DatDo As String, _
        ByVal ArtOd As String, ByVal ArtDo As String, _
        ByVal KupOd As String, ByVal KupDo As String, _
        ByVal Podred As PodreduvanjeKomerc, ByVal KolkuZapisi As String, _
        ByVal Konto As String, ByVal Grupa As String, ByVal Podgr As String, _
        ByVal Lokac As String, ByVal TipKup As String, ByVal KomObj As KomintObjekt, _
        ByVal PodgCena As KojaCena, ByVal Pakuvanje As DaNe, _
        ByVal Podvleci As Podvleci, ByVal Dijagram As DaNe, ByVal KojReport As String, _
        ByVal StandKol As DaNe, ByVal Brand As String, ByVal ZbBrand As DaNe, ByVal KojaGOrgEd As String, _
        ByVal Pod1 As String, ByVal Pod2 As String, ByVal Razbij As DaNe, _
        ByVal ZBrand As String, ByVal Nabavki As DaNe, _
        ByVal PrikTekZal As DaNe, ByVal ZalOdOE As String, _
        ByVal IznosOd As String, ByVal IznosDo As String, _
        ByVal PrikProd As DaNe, ByVal GridGrOrgEd As String, ByVal KoiGradovi As String, _
        ByVal sTipReport As KakovReport, ByVal dPrikTezina As DaNe, ByVal PrikDobav As DaNe, ByVal SoPodgr As DaNe, ByVal Pat As String, _
        ByVal Objekti As String, ByVal TipDokNab As String, ByVal TipDokProd As String, ByVal dPrikRCena As DaNe, ByVal Top10Kup As DaNe, _
        ByVal Top10KupPoGr As DaNe, ByVal PrikVrednost As DaNe, ByVal KoiBrandovi As String, ByVal Pod3 As String, _
        ByVal Pod4 As String, ByVal Pod5 As String, ByVal SifTip As String, ByVal SifMst As String, _
        ByVal PoProdMest As DaNe, ByVal Regioni As String, ByVal KomercKako As String, _
        ByVal PocnuvaSo As DaNe, ByVal KolkuMesta As String, ByVal PoKojDatum As String, _
        ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, _
        ByVal Drugo5 As String, ByVal Posr As String, _
        ByVal RekPoEdMera As DaNe, ByVal SiteArt As DaNe, ByVal Skraten As DaNe, ByVal PrikKolic As DaNe, ByVal RazlCPoNabavna As DaNe, _
        ByVal SoBrendovi As DaNe, ByVal SoAPod4 As DaNe, ByVal PrikPoGodini As DaNe, ByVal VklNulaProd As DaNe, ByVal PrikPoMeseci As DaNe, _
        ByVal KomKojaCena As String, ByVal Nivo As String, ByVal KoiGr As String, ByVal KoiPodg As String, ByVal ParalBaza As DaNe, _
        ByVal Pod6 As String, ByVal Pod7 As String, ByVal Drugo6 As String, ByVal Drugo7 As String, ByVal KontraPod1 As DaNe, _
        ByVal KontraPod2 As DaNe, ByVal KontraPod3 As DaNe, ByVal KontraPod4 As DaNe, ByVal KontraPod5 As DaNe, ByVal KontraPod6 As DaNe, _
        ByVal KontraPod7 As DaNe, ByVal PrikAltSif As DaNe, ByVal PrikAltIme As DaNe, ByVal KojXML As String, ByVal ParalelniBazi As String, _
        ByVal PrikBarKod As DaNe, ByVal Div As String, ByVal GrKup As String, ByVal GrArt As String, ByVal PrikLitri As DaNe, _
        ByVal PrikNerealNarac As DaNe, ByVal KojCen As String, Optional ByVal BezPromet As DaNe = DaNe.Ne, _
       Optional ByVal DajFinOdobr As DaNe = DaNe.Ne, Optional ByVal PoStilovi As DaNe = DaNe.Ne)

        ' Passed to DajUDFParam together with KojXML and the final title; if it is still Nothing
        ' afterwards, no extra UDF parameters are appended to the command.
        Dim UDFParametri() As DodParamIzv
        Dim PodgVredn, SoRabat As String
        Dim Greska As Greski
        Dim NaslovP As String
        Dim Cmd As New SqlClient.SqlCommand
        Dim DijagramS, KonPrevF As String
        Dim Baranje As IzvPreglKomerc
        Dim KontPod1, KontPod2, KontPod3, KontPod4, KontPod5, KontPod6, KontPod7 As String
        Dim FirmaTrg, KomercP, KomintKobj, OrientacijaS, KakoNdv, SoOrgEd, RekEdM, PoGrupi, Razbivanje, MasivenPediz, StoreSP As String

        ' StoreN is the report layout name and StoreSP the stored procedure; these are the values
        ' used when no KojReport branch below replaces them.
        Dim StoreN As String = "crTopLista"
        StoreSP = "sp_Art_TopLista"
        ' OrientacijaS holds the report title, read from the "rt-toplista" resource and
        ' upper-cased; purchase, customer, supplier and brand variants overwrite it with fixed
        ' titles.
        OrientacijaS = UCase(modPrv.resOpisi.GetStrRob("rt-toplista"))
        ' KakoNdv is the sort code sent as @Podred; "S" stays in effect when Podred matches none
        ' of the mapped values further down.
        KakoNdv = "S"

        Dim BarKod, AdresiP, TelefoniF, FaxF, EMailF, TipRepCR, Opis8, IzvestajS As String
        Dim KakoPecati, ParBaza, ObjDesno, SoDrA, Mesec, PorMesto, Litri As String
        Dim PrikSAltI, PrikAltS, PrikBarK, PrDobav, PokNab, NerealNarac, PrikRCena As String
        Dim PokTezA, PrikVredn, SoPodgruppi, NulaProd, PokaziVlf, ProcenLr As String
        Dim StoreS As String = ""

        ' Every text slot starts as an empty string so that the later concatenations onto TipRepCR
        ' and BarKod, and the Trim calls before Opis3456 and Opis78910, never work on Nothing.
        KomercP = ""
        NaslovP = ""
        AdresiP = ""
        TelefoniF = ""
        FaxF = ""
        EMailF = ""
        TipRepCR = ""
        Opis8 = ""
        IzvestajS = ""
        BarKod = ""

        ' KakoPecati is the page orientation given to Baranje.Orientacija: "P" by default,
        ' switched to "L" further down whenever extra columns are requested.
        KakoPecati = "P"
        PokTezA = "N"
        PrDobav = "N"
        PokNab = "N"
        SoPodgruppi = "N"
        PrikRCena = "N"
        ' PoGrupi and PrikVredn start as "D" and are cleared only by an explicit DaNe.Ne, unlike
        ' the other flags, which start as "N".
        PoGrupi = "D"
        PrikVredn = "D"
        PorMesto = "N"
        PokaziVlf = "N"
        KonPrevF = "N"
        KomintKobj = "K"
        RekEdM = "N"

        ' The trimmed firm code is compared below against two fixed codes to add firm-specific
        ' procedure parameters and to choose the Startuvaj variant.
        FirmaTrg = TekParam.KojaFirma.Trim

        SoDrA = "N"
        Mesec = "N"
        SoOrgEd = "N"
        ' ObjDesno is the grouping key given to GrpBy for brand layouts: "B" by default and "A4"
        ' when grouping by the fourth category (SoAPod4).
        ObjDesno = "B"
        ' ParBaza becomes "K" only when ParalBaza is set; @PrethBazaOd is added to the command
        ' only in that case.
        ParBaza = "X"

        ' An empty KontPodN is sent as DBNull; each becomes "D" when its matching KontraPodN flag
        ' is set.
        KontPod1 = ""
        KontPod2 = ""
        KontPod3 = ""
        KontPod4 = ""
        KontPod5 = ""
        KontPod6 = ""
        KontPod7 = ""

        PrikAltS = "N"
        PrikSAltI = "N"
        PrikBarK = "N"

        ' A firm setting whose value is appended to the layout name for the full standard article
        ' list, so the setting chooses between layout variants without any code change.
        ProcenLr = TekParam.ZemiStr("TopL_ProcUdel")

        Litri = "N"
        NerealNarac = "N"
        MasivenPediz = "N"

        ' "K" selects customers (komintenti) and "O" selects objects; the value goes to DajKoment
        ' and to @Komint_Kobj.
        If KomObj = KomintObjekt.Objekt Then KomintKobj = "O"

        ' Maps each DaNe flag to the code letter used downstream. Litri uses "L" rather than "D",
        ' which is why later tests check Litri <> "N" or Litri = "L".
        If dPrikTezina = DaNe.Da Then PokTezA = "D"
        If dPrikRCena = DaNe.Da Then PrikRCena = "D"
        If PrikDobav = DaNe.Da Then PrDobav = "D"
        If SoPodgr = DaNe.Da Then SoPodgruppi = "D"
        If Top10KupPoGr = DaNe.Ne Then PoGrupi = "N"
        If PrikVrednost = DaNe.Ne Then PrikVredn = "N"
        If PoProdMest = DaNe.Da Then PorMesto = "D"
        If PrikTekZal = DaNe.Da Then PokaziVlf = "D"
        If Pakuvanje = DaNe.Da Then KonPrevF = "D"
        If RekPoEdMera = DaNe.Da Then RekEdM = "D"
        If PrikPoGodini = DaNe.Da Then SoDrA = "D"
        If PrikPoMeseci = DaNe.Da Then Mesec = "D"
        If ParalBaza = DaNe.Da Then ParBaza = "K"
        If KontraPod1 = DaNe.Da Then KontPod1 = "D"
        If KontraPod2 = DaNe.Da Then KontPod2 = "D"
        If KontraPod3 = DaNe.Da Then KontPod3 = "D"
        If KontraPod4 = DaNe.Da Then KontPod4 = "D"
        If KontraPod5 = DaNe.Da Then KontPod5 = "D"
        If KontraPod6 = DaNe.Da Then KontPod6 = "D"
        If KontraPod7 = DaNe.Da Then KontPod7 = "D"
        If PrikAltSif = DaNe.Da Then PrikAltS = "D"
        If PrikAltIme = DaNe.Da Then PrikSAltI = "D"
        If PrikBarKod = DaNe.Da Then PrikBarK = "D"
        If PrikLitri = DaNe.Da Then Litri = "L"
        If PrikNerealNarac = DaNe.Da Then NerealNarac = "D"
        ' MasivenPediz adds a footer line, and it adds @DajFinOdobr only for TopVrednost and
        ' TopKupuvac.
        If DajFinOdobr = DaNe.Da Then MasivenPediz = "D"

        ' The article top list chooses its layout from four things: sales or purchases (Nabavki),
        ' standard or reduced report type (the non-standard type uses the "BezVred" layouts,
        ' without value columns), grouping by subgroup (SoPodgr), and grouping by brand or by the
        ' fourth category.
        If KojReport = "TopVrednost" Then
            If Nabavki = DaNe.Ne Then
                If sTipReport = KakovReport.Standarden Then
                    If SoPodgr = DaNe.Ne Then
                        ' In this single-line If the Else clause holds both statements, so Skraten
                        ' selects crTopListaS and resets portrait. The brand tests that follow can
                        ' still replace StoreN, for example Skraten=Da with SoBrendovi=Da ends
                        ' with crTopListaPoBrend.
                        If Skraten = DaNe.Ne Then StoreN = "crTopLista" & ProcenLr Else StoreN = "crTopListaS" : KakoPecati = "P"

                        If SoBrendovi = DaNe.Da Then
                            StoreN = "crTopListaPoBrend"
                            ' Weight, price or litre columns do not fit in portrait, so the brand
                            ' layout switches to landscape.
                            If PokTezA = "D" OrElse PrikRCena = "D" OrElse Litri <> "N" Then KakoPecati = "L"
                        ElseIf SoAPod4 = DaNe.Da Then
                            StoreN = "crTopListaPoBrend"
                            If PokTezA = "D" OrElse PrikRCena = "D" OrElse Litri <> "N" Then KakoPecati = "L"
                            ' SoAPod4 reuses the brand layout; only the GrpBy key changes, to
                            ' "A4".
                            ObjDesno = "A4"
                        Else
                            ' The plain list also switches to landscape for the stock and
                            ' packaging columns, which the brand and subgroup layouts do not test.
                            If PokTezA = "D" OrElse PrikRCena = "D" OrElse PokaziVlf = "D" OrElse KonPrevF = "D" OrElse Litri <> "N" Then KakoPecati = "L"
                        End If
                    Else
                        StoreN = "crTopListaPoPodg"
                        If PokTezA = "D" OrElse PrikRCena = "D" OrElse Litri <> "N" Then KakoPecati = "L"
                    End If
                Else
                    If SoPodgr = DaNe.Ne Then
                        If SoBrendovi = DaNe.Da Then
                            StoreN = "crTopListaBezVredPoBrend"
                        ElseIf SoAPod4 = DaNe.Da Then
                            StoreN = "crTopListaBezVredPoBrend"
                            ObjDesno = "A4"
                        Else
                            StoreN = "crTopListaBezVred"
                        End If
                    Else
                        StoreN = "crTopListaBezVredPoPodg"
                    End If
                End If
                ' Sales lists always end on sp_Art_TopLista and the resource title, even if
                ' nothing above changed them.
                StoreSP = "sp_Art_TopLista"
                OrientacijaS = UCase(modPrv.resOpisi.GetStrRob("rt-toplista"))
            Else
                ' Purchase lists use sp_Art_TopLista_Nabavki. When PrikProd is set they use a
                ' variant procedure that also returns sales, and that variant always prints in
                ' landscape.
                If sTipReport = KakovReport.Standarden Then
                    If PrikProd = DaNe.Ne Then
                        If SoPodgr = DaNe.Ne Then
                            If SoBrendovi = DaNe.Da Then
                                StoreN = "crTopListaNabavkiPoBrand"
                            ElseIf SoAPod4 = DaNe.Da Then
                                StoreN = "crTopListaNabavkiPoBrand"
                                ObjDesno = "A4"
                            Else
                                StoreN = "crTopListaNabavki"
                            End If
                        Else
                            StoreN = "crTopListaNabavkiPoPodg"
                        End If
                        If PokTezA = "D" OrElse PrikRCena = "D" OrElse PokaziVlf = "D" OrElse Litri <> "N" Then KakoPecati = "L"
                        StoreSP = "sp_Art_TopLista_Nabavki"
                        OrientacijaS = "TOP LISTA NA NABAVKI"
                    Else
                        If SoPodgr = DaNe.Ne Then
                            If SoBrendovi = DaNe.Da Then
                                StoreN = "crTopListaNabSoProdPoBrand"
                            ElseIf SoAPod4 = DaNe.Da Then
                                StoreN = "crTopListaNabSoProdPoBrand"
                                ObjDesno = "A4"
                            Else
                                StoreN = "crTopListaNabSoProd"
                            End If
                        Else
                            StoreN = "crTopListaNabSoProdPoPodg"
                        End If
                        StoreSP = "sp_Art_TopLista_Nabavki_SoProd"
                        OrientacijaS = "TOP LISTA NA NABAVKI"
                        KakoPecati = "L"
                    End If
                Else
                    If SoPodgr = DaNe.Ne Then
                        If SoBrendovi = DaNe.Da Then
                            StoreN = "crTopListaNabBezVredPoBrand"
                        ElseIf SoAPod4 = DaNe.Da Then
                            StoreN = "crTopListaNabBezVredPoBrand"
                            ObjDesno = "A4"
                        Else
                            StoreN = "crTopListaNabBezVred"
                        End If
                    Else
                        StoreN = "crTopListaNabBezVredPoPodg"
                    End If
                    StoreSP = "sp_Art_TopLista_Nabavki"
                    OrientacijaS = "TOP LISTA NA NABAVKI"
                End If
            End If
            ' Runs after the layout choice, so the landscape tests above still saw "D". A
            ' requested price column becomes "P" unless the price difference should be measured
            ' against the purchase price.
            If PrikRCena = "D" AndAlso RazlCPoNabavna = DaNe.Ne Then PrikRCena = "P"
        ElseIf KojReport = "RabatTopLista" Then
            ' The discount list is always landscape; only the subgroup flag changes its layout,
            ' and it always runs on the article procedure.
            KakoPecati = "L"
            If SoPodgr = DaNe.Ne Then
                StoreN = "crTopListaArtRabat"
            Else
                StoreN = "crTopListaArtRabatPoPodg"
            End If
            StoreSP = "sp_Art_TopLista"
            OrientacijaS = "IZVE[TAJ ZA PRODA@BA I DADEN RABAT"
        ElseIf KojReport = "TopKupuvac" Then
            ' PokNab carries the quantity flag into TopListaVredn for the customer list.
            If PrikKolic = DaNe.Da Then PokNab = "D"
            ' Tested before the next line turns "D" into "P", so a price column forces landscape
            ' except in top-10 mode.
            If PrikRCena = "D" AndAlso Top10Kup = DaNe.Ne Then KakoPecati = "L"
            If PrikRCena = "D" AndAlso RazlCPoNabavna = DaNe.Ne Then PrikRCena = "P"
            ' SoOrgEd, derived from the brand flag, is used only by KupTopAdr for the customer and
            ' supplier layouts.
            If SoBrendovi = DaNe.Da Then SoOrgEd = "D"
            If Nabavki = DaNe.Ne Then
                If Top10Kup = DaNe.Ne Then
                    StoreSP = "sp_Kup_TopLista"
                    If KomObj = KomintObjekt.Komintent Then OrientacijaS = "TOP LISTA NA PRODA@BA PO KUPUVA^I" Else OrientacijaS = "TOP LISTA NA PRODA@BA PO KUPUVA^I I OBJEKTI"
                    If PrikPoGodini = DaNe.Da Then
                        ' The months flag matters only when the years flag is set. With years and
                        ' months the layout is crTopListaKupPoMes in landscape; with years alone
                        ' it is crTopListaKupPoGod.
                        If PrikPoMeseci = DaNe.Ne Then StoreN = "crTopListaKupPoGod" Else KakoPecati = "L" : StoreN = "crTopListaKupPoMes"
                    Else
                        StoreN = "crTopListaKup"
                    End If
                Else
                    ' The top-10 mode always uses crTop10Kup; PoGrupi (from Top10KupPoGr) only
                    ' changes the title between groups and subgroups.
                    StoreN = "crTop10Kup"
                    StoreSP = "sp_Kup_Top10Lista"
                    If PoGrupi = "D" Then
                        OrientacijaS = "TOP 10 KUPUVA^I PO GRUPI NA ARTIKLI"
                    Else
                        OrientacijaS = "TOP 10 KUPUVA^I PO PODGRUPI NA ARTIKLI"
                    End If
                End If
                ' Weight, quantity or litre columns force landscape on every customer sales
                ' variant, including top-10.
                If dPrikTezina = DaNe.Da OrElse PrikKolic = DaNe.Da OrElse Litri = "L" Then KakoPecati = "L"
            Else
                ' The supplier list keeps the orientation set above, which is landscape only when
                ' a price column was requested outside top-10 mode.
                StoreN = "crTopListaDob"
                StoreSP = "sp_Dob_TopLista"
                If KomObj = KomintObjekt.Komintent Then OrientacijaS = "TOP LISTA NA NABAVKI PO DOBAVUVA^I" Else OrientacijaS = "TOP LISTA NA NABAVKI PO DOBAVUVA^I I OBJEKTI"
            End If
        ElseIf KojReport = "BrandTopLista" Then
            ' The brand list has one layout and one procedure; ZbBrand only changes the title here
            ' and the @PoZbirenBrand parameter later.
            StoreN = "crBrandTopLista"
            StoreSP = "sp_Brand_TopLista"
            If PrikRCena = "D" AndAlso RazlCPoNabavna = DaNe.Ne Then PrikRCena = "P"
            If ZbBrand = DaNe.Ne Then
                OrientacijaS = "TOP LISTA NA PRODA@BA PO BRENDOVI"
            Else
                OrientacijaS = "TOP LISTA NA PRODA@BA PO ZBIRNI BRENDOVI"
            End If
        End If

        ' Called only after every branch has settled OrientacijaS, so the UDF parameter set gets
        ' the final title.
        DajUDFParam(KojXML, UDFParametri, OrientacijaS)
        ' Translates the sort choice into @Podred. For example, PoVrednost sends "3" and PoIme
        ' sends "A"; an unmapped value keeps "S".
        If Podred = PodreduvanjeKomerc.PoSifra Then
            KakoNdv = "S"
        ElseIf Podred = PodreduvanjeKomerc.PoIme Then
            KakoNdv = "A"
        ElseIf Podred = PodreduvanjeKomerc.PoBrIzlezi Then
            KakoNdv = "1"
        ElseIf Podred = PodreduvanjeKomerc.PoKolic Then
            KakoNdv = "2"
        ElseIf Podred = PodreduvanjeKomerc.PoVrednost Then
            KakoNdv = "3"
        ElseIf Podred = PodreduvanjeKomerc.PoBrand Then
            KakoNdv = "B"
        ElseIf Podred = PodreduvanjeKomerc.PoZaliha Then
            KakoNdv = "5"
        ElseIf Podred = PodreduvanjeKomerc.PoTezina Then
            KakoNdv = "N"
        End If

        ' These defaults are overwritten straight away by the flag tests below.
        NulaProd = "D"
        DijagramS = "N"
        Razbivanje = "D"

        If Dijagram = DaNe.Da Then DijagramS = "D" Else DijagramS = "N"
        If StandKol = DaNe.Da Then NulaProd = "D" Else NulaProd = "N"
        ' PodgVredn gets "1", "2" or "3" for the three underline modes; any other Podvleci value
        ' leaves it unassigned when it is passed to TopVrednost or TopListaVredn.
        If Podvleci = WTrgP.Podvleci.PodvlKrajna Then PodgVredn = "1" Else If Podvleci = WTrgP.Podvleci.PodvlSoRabat Then PodgVredn = "2" Else If Podvleci = WTrgP.Podvleci.PodvlOsnovna Then PodgVredn = "3"

        ' StoreS is non-empty only for summed brands and is used only in the BrandTopLista
        ' parameter block.
        If ZbBrand = DaNe.Da Then StoreS = "D" Else StoreS = ""

        ' SoRabat codes the price basis ("1" final, "2" with discount, "3" base, "4"
        ' foreign-currency) for DajKoment and the report formatting calls.
        If PodgCena = KojaCena.Krajna Then SoRabat = "1"
        If PodgCena = KojaCena.Osnovna Then SoRabat = "3"
        If PodgCena = KojaCena.SoRabat Then SoRabat = "2"
        If PodgCena = KojaCena.DeviznaNPS Then SoRabat = "4"
        If Razbij = DaNe.Da Then Razbivanje = "D" Else Razbivanje = "N"

        ' For the four known report kinds Pat and KomercKako are passed empty, because the agent
        ' filter is described separately in IzvestajS below. Other kinds let DajKoment describe
        ' it.
        If KojReport = "TopVrednost" OrElse KojReport = "RabatTopLista" OrElse KojReport = "TopKupuvac" OrElse KojReport = "BrandTopLista" Then
            DajKoment(SifOrgEd, KoiOrgEd, KojaGOrgEd, DatOd, DatDo, ArtOd, ArtDo, KupOd, KupDo, _
                Konto, Grupa, Podgr, TipKup, Brand, Pod1, Pod2, Pod3, Pod4, Pod5, SoRabat, ZBrand, "", _
                Objekti, Lokac, KoiGradovi, Regioni, Drugo1, Drugo2, Drugo3, Drugo4, Drugo5, KomintKobj, _
                TipDokProd, TipDokNab, Razbivanje, PoKojDatum, "", SifMst, Posr)
        Else
            DajKoment(SifOrgEd, KoiOrgEd, KojaGOrgEd, DatOd, DatDo, ArtOd, ArtDo, KupOd, KupDo, _
             Konto, Grupa, Podgr, TipKup, Brand, Pod1, Pod2, Pod3, Pod4, Pod5, SoRabat, ZBrand, Pat, _
             Objekti, Lokac, KoiGradovi, Regioni, Drugo1, Drugo2, Drugo3, Drugo4, Drugo5, KomintKobj, _
             TipDokProd, TipDokNab, Razbivanje, PoKojDatum, KomercKako, SifMst, Posr)
        End If
        ' PolniKoment fills sInfo from the text that DajKoment built, and slots 0 to 7 are copied
        ' into the header pieces. They must be read only after both calls.
        PolniKoment(Koment)
        KomercP = sInfo(0)
        NaslovP = sInfo(1)
        AdresiP = sInfo(2)
        TelefoniF = sInfo(3)
        FaxF = sInfo(4)
        EMailF = sInfo(5)
        TipRepCR = sInfo(6)
        Opis8 = sInfo(7)

        ' Each lookup object is created only when its code was supplied; a failed Podigni just
        ' leaves the footer text unchanged, and Greska is not examined.
        Dim BazaKDrugo6 As BazaKDrugo6
        Dim BazaKDrugo7 As BazaKDrugo7
        Dim BazaDrugoX As BazaDrugoX, BazaDrugoX2 As BazaDrugoX
        Dim BazaDiv As BazaDivizii

        If KojReport = "TopVrednost" OrElse KojReport = "RabatTopLista" OrElse KojReport = "TopKupuvac" OrElse KojReport = "BrandTopLista" Then
            ' When an agent filter is set, this line replaces the generic sInfo(8) text. For
            ' example, Pat "12" with KomercKako "X" gives "Komercijalisti: 12 (X)".
            If Pat <> "" Then IzvestajS = "Komercijalisti: " & Pat & " (" & KomercKako & ")" Else IzvestajS = sInfo(8)
        Else
            IzvestajS = sInfo(8)
        End If

        ' Pod6, Pod7, Drugo6 and Drugo7 are described only for TopVrednost and TopKupuvac,
        ' matching the parameter block that sends them only for those two kinds.
        If KojReport = "TopVrednost" OrElse KojReport = "TopKupuvac" Then
            If Pod6 <> "" Then
                BazaKDrugo6 = New BazaKDrugo6
                If BazaKDrugo6.Podigni(Pod6, PodigniOpcii.Postoecki, Greska) Then
                    ' With the contra flag set, the footer line gets the "bez " prefix before the
                    ' code and name, mirroring the @KFPod6 flag sent to the procedure.
                    If KontraPod6 = DaNe.Da Then
                        TipRepCR = TipRepCR & vbCrLf & "bez " & Pod6 & "  " & BazaKDrugo6.Ime
                    Else
                        TipRepCR = TipRepCR & vbCrLf & Pod6 & "  " & BazaKDrugo6.Ime
                    End If
                End If
            End If
            If Pod7 <> "" Then
                BazaKDrugo7 = New BazaKDrugo7
                If BazaKDrugo7.Podigni(Pod7, PodigniOpcii.Postoecki, Greska) Then
                    If KontraPod7 = DaNe.Da Then
                        TipRepCR = TipRepCR & vbCrLf & "bez " & Pod7 & "  " & BazaKDrugo7.Ime
                    Else
                        TipRepCR = TipRepCR & vbCrLf & Pod7 & "  " & BazaKDrugo7.Ime
                    End If
                End If
            End If

            If Drugo6 <> "" Then
                BazaDrugoX = New BazaDrugoX
                ' BazaDrugoX serves both Drugo6 and Drugo7, so KoeDrugo must be set before
                ' Podigni; two separate instances keep the two lookups apart.
                BazaDrugoX.KoeDrugo = "6"
                If BazaDrugoX.Podigni(Drugo6, PodigniOpcii.Postoecki, Greska) Then TipRepCR = TipRepCR & vbCrLf & Drugo6 & " " & BazaDrugoX.Ime
            End If
            If Drugo7 <> "" Then
                BazaDrugoX2 = New BazaDrugoX
                BazaDrugoX2.KoeDrugo = "7"
                If BazaDrugoX2.Podigni(Drugo7, PodigniOpcii.Postoecki, Greska) Then TipRepCR = TipRepCR & vbCrLf & Drugo7 & " " & BazaDrugoX2.Ime
            End If
        End If

        ' For the two article procedures, the multi-select lists KoiPodg and KoiGr replace the
        ' single Podgr and Grupa filters. This must happen before the command is built. BarKod is
        ' reused here as a free footer-text slot.
        If StoreSP = "sp_Art_TopLista" OrElse StoreSP = "sp_Art_TopLista_Nabavki" Then
            If KoiPodg <> "" Then Podgr = KoiPodg : BarKod = "Podgrupi: " & KoiPodg
            ' If only KoiGr is given, BarKod begins with a line break; the Trim before Opis78910
            ' removes that leading CR/LF.
            If KoiGr <> "" Then Grupa = KoiGr : BarKod = BarKod & vbCrLf & "Grupi: " & KoiGr
        End If

        ' Single quotes are stripped only from the displayed text; the unchanged list is sent to
        ' the procedure.
        If ParalelniBazi <> "" Then BarKod = BarKod & vbCrLf & "Paralaleni bazi: " & Replace(ParalelniBazi, "'", "")

        If Div <> "" Then
            BazaDiv = New BazaDivizii
            If BazaDiv.Podigni(Div, PodigniOpcii.Postoecki, Greska) Then BarKod = BarKod & vbCrLf & Div & " " & BazaDiv.Ime
        End If
        If GrKup <> "" Then BarKod = BarKod & vbCrLf & "Grupi na Komintenti-Objekti: " & GrKup
        If GrArt <> "" Then BarKod = BarKod & vbCrLf & "Grupi na Artikli: " & GrArt
        If MasivenPediz = "D" Then BarKod = BarKod & vbCrLf & "So finansiski odobrenija"

        With Cmd
            .Connection = cn
            ' Three times the configured largest timeout, since top lists aggregate whole date
            ' ranges.
            .CommandTimeout = 3 * TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = StoreSP
            ' A unit code that converts to 0 is sent as DBNull, so 0 and empty both mean "no unit
            ' filter".
            If Konv.TxtVoInt(SifOrgEd) = 0 Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.ObjVoInt(SifOrgEd)))
            If KoiOrgEd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", KoiOrgEd))
            ' With CommandType.StoredProcedure, SqlClient binds parameters by name, so their order
            ' here does not matter. SQL Server does reject a name that the procedure does not
            ' declare, which is why each block below is tied to KojReport or StoreSP.
            If Pod1 = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Pod1", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Pod1", Konv.ObjVoInt(Pod1)))
            If Pod2 = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Pod2", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Pod2", Konv.ObjVoInt(Pod2)))
            If Pod3 = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Pod3", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Pod3", Konv.ObjVoInt(Pod3)))
            If Pod4 = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Pod4", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Pod4", Konv.ObjVoInt(Pod4)))
            If Pod5 = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Pod5", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Pod5", Konv.ObjVoInt(Pod5)))
            If Drugo1 = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", Konv.ObjVoInt(Drugo1)))
            If Drugo2 = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", Konv.ObjVoInt(Drugo2)))
            If Drugo3 = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", Konv.ObjVoInt(Drugo3)))
            If Drugo4 = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", Konv.ObjVoInt(Drugo4)))
            If Drugo5 = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", Konv.ObjVoInt(Drugo5)))

            ' These parameters exist only for the article and customer top lists; Pod6 and Pod7
            ' are converted to 16-bit integers, unlike Pod1 to Pod5.
            If KojReport = "TopVrednost" OrElse KojReport = "TopKupuvac" Then
                If Pod6 = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Pod6", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Pod6", Konv.TxtVoInt16(Pod6)))
                If Pod7 = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Pod7", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Pod7", Konv.TxtVoInt16(Pod7)))

                If KontPod1 = "" Then .Parameters.Add(New SqlClient.SqlParameter("@KFPod1", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@KFPod1", KontPod1))
                If KontPod2 = "" Then .Parameters.Add(New SqlClient.SqlParameter("@KFPod2", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@KFPod2", KontPod2))
                If KontPod3 = "" Then .Parameters.Add(New SqlClient.SqlParameter("@KFPod3", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@KFPod3", KontPod3))
                If KontPod4 = "" Then .Parameters.Add(New SqlClient.SqlParameter("@KFPod4", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@KFPod4", KontPod4))
                If KontPod5 = "" Then .Parameters.Add(New SqlClient.SqlParameter("@KFPod5", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@KFPod5", KontPod5))
                If KontPod6 = "" Then .Parameters.Add(New SqlClient.SqlParameter("@KFPod6", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@KFPod6", KontPod6))
                If KontPod7 = "" Then .Parameters.Add(New SqlClient.SqlParameter("@KFPod7", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@KFPod7", KontPod7))

                .Parameters.Add(New SqlClient.SqlParameter("@Drugo6", IIf(Drugo6 = "", DBNull.Value, Konv.ObjVoInt(Drugo6))))
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo7", IIf(Drugo7 = "", DBNull.Value, Konv.ObjVoInt(Drugo7))))
            End If

            If SifTip = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tip", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tip", Konv.ObjVoInt(SifTip)))
            ' Convert.ToDateTime parses with the current culture and throws on non-empty text it
            ' cannot read.
            If DatOd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            If DatDo = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))

            .Parameters.Add(New SqlClient.SqlParameter("@PoKojDatum", PoKojDatum))

            If ArtOd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", ArtOd))
            If ArtDo = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", ArtDo))
            If KupOd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", KupOd))
            If KupDo = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", KupDo))
            If KakoNdv = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Podred", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Podred", KakoNdv))
            ' A record count that converts to 0 is sent as DBNull, meaning no limit on the number
            ' of rows.
            If Konv.TxtVoInt(KolkuZapisi) = 0 Then .Parameters.Add(New SqlClient.SqlParameter("@Kolku", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Kolku", Konv.ObjVoInt(KolkuZapisi)))
            If Konto = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Kto", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Kto", Konto))
            If Grupa = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Grupa))
            If Podgr = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podgr))
            If Lokac = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lokac))
            If TipKup = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Tipkup", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Tipkup", TipKup))

            If KomintKobj = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Komint_Kobj", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Komint_Kobj", KomintKobj))
            ' @Koi_Regioni is added only outside top-10 mode.
            If Top10Kup = DaNe.Ne Then
                If Regioni = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", Regioni))
            End If
            If KojReport = "TopVrednost" OrElse KojReport = "BrandTopLista" OrElse KojReport = "TopKupuvac" OrElse KojReport = "RabatTopLista" Then
                If Brand = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", Konv.ObjVoInt(Brand)))
            End If

            ' Brand-list parameters: the summed-brand switch, the brand list and the document,
            ' agent and object filters, which the other kinds receive in their own blocks.
            If KojReport = "BrandTopLista" Then
                If StoreS = "" Then .Parameters.Add(New SqlClient.SqlParameter("@PoZbirenBrand", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@PoZbirenBrand", Konv.ObjVoInt(StoreS)))
                If KoiBrandovi = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Koi_Brandovi", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Koi_Brandovi", KoiBrandovi))

                If TipDokProd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", TipDokProd))
                If Pat = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", Pat))
                If Objekti = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", Objekti))
            End If

            ' Shared by the article, customer and discount lists; @Posrednik goes only to sales
            ' queries outside top-10 mode.
            If KojReport = "TopVrednost" OrElse KojReport = "TopKupuvac" OrElse KojReport = "RabatTopLista" Then
                If ZBrand = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_ZBrand", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_ZBrand", Konv.ObjVoInt(ZBrand)))
                If Pat = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", Pat))

                If Nabavki = DaNe.Ne AndAlso Top10Kup = DaNe.Ne Then
                    If Posr = "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Posrednik", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Posrednik", Posr))
                    End If
                End If

                ' Sales-point parameters go only to the article list and the non-top-10 customer
                ' procedure.
                If KojReport = "TopVrednost" OrElse StoreSP = "sp_Kup_TopLista" Then
                    If SifMst = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Mest", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Mest", SifMst))
                    .Parameters.Add(New SqlClient.SqlParameter("@PoProdMesta", PorMesto))
                End If
            End If

            ' The discount list gets its own subgroup, object and document-type parameters here,
            ' since the TopVrednost block below does not apply to it.
            If KojReport = "RabatTopLista" Then
                .Parameters.Add(New SqlClient.SqlParameter("@SoPodgrupi", SoPodgruppi))
                If Objekti = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", Objekti))
                End If
                If TipDokProd = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", TipDokProd))
                End If
            End If

            ' Sent on every call, as "D" or "N" from Razbij.
            .Parameters.Add(New SqlClient.SqlParameter("@RazbijSostav", Razbivanje))

            ' The stock organisational-unit filter exists only on the three article procedures.
            If StoreSP = "sp_Art_TopLista_Nabavki" OrElse StoreSP = "sp_Art_TopLista" OrElse StoreSP = "sp_Art_TopLista_Nabavki_SoProd" Then
                If ZalOdOE = "" Then .Parameters.Add(New SqlClient.SqlParameter("@ZalihaODOE", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@ZalihaOdOE", ZalOdOE))
            End If

            If KojReport = "TopVrednost" OrElse KojReport = "BrandTopLista" OrElse KojReport = "RabatTopLista" Then
                If KoiGradovi = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", KoiGradovi))
            ElseIf KojReport = "TopKupuvac" Then
                If KoiGradovi = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", KoiGradovi))
                ' @BezPromet is added only when requested; otherwise the procedure's own default
                ' applies.
                If BezPromet = DaNe.Da Then .Parameters.Add(New SqlClient.SqlParameter("@BezPromet", "D"))
                If Nabavki = DaNe.Ne Then
                    If TipDokProd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", TipDokProd))
                    If Top10Kup = DaNe.Ne Then
                        ' Year, month and previous-base options apply only to the full customer
                        ' sales list, not to top-10.
                        .Parameters.Add(New SqlClient.SqlParameter("@PoGodini", SoDrA))
                        .Parameters.Add(New SqlClient.SqlParameter("@PoMeseci", Mesec))
                        If ParBaza = "K" Then .Parameters.Add(New SqlClient.SqlParameter("@PrethBazaOd", ParBaza))
                    End If
                Else
                    If TipDokNab = "" Then .Parameters.Add(New SqlClient.SqlParameter("@TipDokNab", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@TipDokNab", TipDokNab))
                End If
            End If

            ' For the article list @Asortiman is "Z" when zero-sales articles are included,
            ' otherwise "D" or "N" from SiteArt. For example, VklNulaProd=Da and SiteArt=Da gives
            ' "Z".
            If KojReport = "TopVrednost" Then
                .Parameters.Add(New SqlClient.SqlParameter("@SoPodgrupi", SoPodgruppi))
                If SoBrendovi = DaNe.Da Then .Parameters.Add(New SqlClient.SqlParameter("@SoBrand", "D"))
                If SoAPod4 = DaNe.Da Then .Parameters.Add(New SqlClient.SqlParameter("@SoPod4", "D"))
                If Objekti = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", Objekti))

                ' Document-type filters follow the procedure: sales send @TipDokProd, purchases
                ' alone send @TipDokNab, and purchases with sales send both.
                If Nabavki = DaNe.Ne Then
                    If VklNulaProd = DaNe.Ne Then
                        If SiteArt = DaNe.Da Then
                            .Parameters.Add(New SqlClient.SqlParameter("@Asortiman", "D"))
                        Else
                            .Parameters.Add(New SqlClient.SqlParameter("@Asortiman", "N"))
                        End If
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Asortiman", "Z"))
                    End If
                    If TipDokProd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", TipDokProd))
                    If ParBaza = "K" Then .Parameters.Add(New SqlClient.SqlParameter("@PrethBazaOd", ParBaza))
                ElseIf PrikProd = DaNe.Ne Then
                    If TipDokNab = "" Then .Parameters.Add(New SqlClient.SqlParameter("@TipDokNab", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@TipDokNab", TipDokNab))
                Else
                    If TipDokProd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", TipDokProd))
                    If TipDokNab = "" Then .Parameters.Add(New SqlClient.SqlParameter("@TipDokNab", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@TipDokNab", TipDokNab))
                End If
            End If
            ' Customer-group, agent-mode, price, level, division and article-group filters are
            ' sent on every call whatever the report kind.
            If GrKup = "" Then .Parameters.Add(New SqlClient.SqlParameter("@GrKup", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@GrKup", GrKup))
            .Parameters.Add(New SqlClient.SqlParameter("@KomercKako", KomercKako))
            ' Only the article sales procedure takes the starts-with, place-count and
            ' unrealised-order options; two specific firm codes add one extra flag each.
            If StoreSP = "sp_Art_TopLista" Then
                If PocnuvaSo = DaNe.Da Then .Parameters.Add(New SqlClient.SqlParameter("@PocnuvaSo", "D"))
                .Parameters.Add(New SqlClient.SqlParameter("@KolkuMesta", Konv.ObjVoInt(KolkuMesta)))
                If FirmaTrg = "SELDELOR" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@DaliNabavna", "D"))
                ElseIf FirmaTrg = "WELREFEN" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@DajNabavki", "D"))
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@PrikNeralizNarac", NerealNarac))
            ElseIf StoreSP = "sp_Kup_TopLista" OrElse StoreSP = "sp_Dob_TopLista" Then
                If PocnuvaSo = DaNe.Da Then .Parameters.Add(New SqlClient.SqlParameter("@PocnuvaSo", "D"))
            End If

            If KomKojaCena = "" Then .Parameters.Add(New SqlClient.SqlParameter("@KojaCena", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@KojaCena", KomKojaCena))
            If Nivo = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nivo", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nivo", Nivo))
            If StoreSP = "sp_Art_TopLista" OrElse StoreSP = "sp_Kup_TopLista" Then
                If ParalelniBazi = "" Then .Parameters.Add(New SqlClient.SqlParameter("@ParalenliBazi", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@ParalenliBazi", ParalelniBazi))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", IIf(Div = "", DBNull.Value, Konv.ObjVoInt(Div))))
            If GrArt = "" Then .Parameters.Add(New SqlClient.SqlParameter("@GrArt", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@GrArt", GrArt))

            ' Cost-split breakdown is requested only when the "dodpodelbi" setting is "D" and the
            ' customer procedure runs.
            If TekParam.ZemiStr("dodpodelbi") = "D" And StoreSP = "sp_Kup_TopLista" Then .Parameters.Add(New SqlClient.SqlParameter("@PoPodelbi", "D"))

            If MasivenPediz = "D" Then
                If KojReport = "TopVrednost" OrElse KojReport = "TopKupuvac" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@DajFinOdobr", MasivenPediz))
                End If
            End If
            If PoStilovi = DaNe.Da Then .Parameters.Add(New SqlClient.SqlParameter("@PoStilovi", "D"))
            If StoreSP = "sp_Art_TopLista" Then
                If KojCen = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TipC", DBNull.Value)) Else .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TipC", Konv.ObjVoInt(KojCen)))
            End If
            ' UDF parameters are appended last, after all fixed parameters.
            If UDFParametri Is Nothing = False Then DodParamUDF(Cmd, UDFParametri)
        End With

        ' The report object receives the trimmed layout name, the procedure, the title and the
        ' trimmed header strings.
        Baranje = New IzvPreglKomerc(StoreN.Trim, StoreSP, OrientacijaS, KomercP.Trim, NaslovP.Trim)
        If KojReport = "TopVrednost" And Nabavki = DaNe.Da And PrikProd = DaNe.Ne Then Baranje.gSifraOe = SifOrgEd
        ' Unit, unit group and date range are stored on the report object; gKomint is always
        ' cleared.
        Baranje.gSifraOe = SifOrgEd
        Baranje.gGrupaOe = GridGrOrgEd
        Baranje.gKomint = ""
        Baranje.gDatDokOd = DatOd
        Baranje.gDatDokDo = DatDo

        Baranje.Text = OrientacijaS
        Baranje.OutPutNa = EkranPrinter
        Baranje.Orientacija = KakoPecati
        ' The finished command is handed over first; the formatting calls below configure the
        ' report, and Startuvaj comes last.
        Baranje.PostTekRep(Cmd)

        ' Article and discount lists are formatted by TopVrednost; the others use TopListaVredn,
        ' and only the plain customer and supplier layouts also get address columns through
        ' KupTopAdr.
        If KojReport = "TopVrednost" Or KojReport = "RabatTopLista" Then
            Baranje.TopVrednost(SoRabat, KonPrevF, PodgVredn, DijagramS, NulaProd, PokaziVlf, IznosOd, IznosDo, PokTezA, PrDobav, PrikRCena, RekEdM)
        Else
            Baranje.TopListaVredn(SoRabat, KonPrevF, PodgVredn, DijagramS, NulaProd, PokTezA, PrikRCena, Top10Kup, PoGrupi, PrikVredn, PokNab)
            If StoreN = "crTopListaKup" OrElse StoreN = "crTopListaDob" Then
                Baranje.KupTopAdr(SoOrgEd)
            End If
        End If
        ' Brand and fourth-category layouts are grouped by the key chosen earlier, "B" or "A4".
        If KojReport = "TopVrednost" Then If SoBrendovi = DaNe.Da OrElse SoAPod4 = DaNe.Da Then Baranje.GrpBy(ObjDesno)
        If KojReport = "TopVrednost" Then
            ' Alternative code, alternative name and barcode columns are offered only on the
            ' article list.
            Baranje.PrikAltSifImeBarKod(PrikAltS, PrikSAltI, PrikBarK)
            Baranje.Prikazi(Litri)
        End If
        If KojReport = "TopVrednost" OrElse KojReport = "TopKupuvac" Then
            If Nabavki = DaNe.Ne Then Baranje.Prikazi(Litri)
        End If

        ' Company address and contact lines come from sInfo slots 2 to 5; the footer gets the type
        ' text, description, agent line and accumulated extra text.
        Baranje.Opis3456(AdresiP.Trim, TelefoniF.Trim, FaxF.Trim, EMailF.Trim)

        Baranje.Opis78910(TipRepCR.Trim, Opis8.Trim, IzvestajS.Trim, BarKod.Trim)

        ' The Startuvaj key chooses the layout variant: a fixed key for one firm code on the
        ' article sales procedure, "podgr" for subgroup grouping, otherwise the XML name.
        If FirmaTrg = "SELDELOR" AndAlso StoreSP = "sp_Art_TopLista" Then
            Baranje.Startuvaj("SoNabC")
        Else
            If SoPodgruppi = "D" Then
                Baranje.Startuvaj("podgr")
            Else
                Baranje.Startuvaj(KojXML)
            End If
        End If
        ' Only the "E" and "G" output modes call Show; other EkranPrinter values end after
        ' Startuvaj.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Baranje.Show()

    End Sub

End Class
