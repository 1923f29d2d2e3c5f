' Builds the parameter screen for a stock report. One layout serves three cases, chosen by
' sKojIzv: "TekZal", "Cenovnik" or any other value. The layout is further shaped by the mode flags
' bSM_SM, bSM_NAB and bSmIti and by several "D" parameter switches. NacrtajEkran works top-down:
' first the left panel with general fields and the price, article-filter and grouping groups, then
' the right panel, whose tab control gets its basic, article, parallel-base, partner-split and
' sales tabs filled in turn. Blocks are opened with NovContainer, NovGroup*, NovTabEden or
' NovBezGroup and closed with a Zavrsi* call. Some controls, such as txtDrugo1 to txtDrugo5 and
' txtKolicOd, have two possible positions, and bSmIti picks exactly one of them.
Partial Public Class PodgZalPoOE
    Inherits WTrgP.PodgOpst

    Protected Overrides Sub NacrtajEkran()
        ' GreskaProv is pointed at this form before any control is created or placed.
        GreskaProv.ContainerControl = Me


        OpstiPodatociForma("meni-zal_po_oe", 750, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        '==============================================================
        NovContainer(pnlLev)

        '==============================================================
        NovBezGroup()
        ' chNaDatum, like txtDatum further down, is offered only for the TekZal report.
        If sKojIzv = "TekZal" Then
            DodPoleMe("prazen", 17, lblNaDatum, chNaDatum)
        End If
        ' The delivery-note checkbox needs both the TekZal report and TekZalTovList = "D".
        If TekZalTovList = "D" Then
            If sKojIzv = "TekZal" Then
                DodPoleMe("prazen", 17, lblTovList, chTovList)
            End If
        End If

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        ' The group org-unit field appears only when none of the three mode flags is set. The same
        ' three-flag test later gates the item, article-group and unit-of-measure checkboxes.
        If (Not bSM_SM) And (Not bSM_NAB) And (Not bSmIti) Then
            DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        End If
        If sKojIzv = "TekZal" Then
            DodPoleMe("datum", 10, lblDatum, txtDatum)
        End If
        ' chDanok is added in every case. The SM block below only locks or clears it, which is why
        ' that block has to come after this call.
        DodPoleMe("prazen", 10, lblDanok, chDanok)
        ' The by-style checkbox needs both the price list and the company parameter DaliStil =
        ' "D".
        If sKojIzv = "Cenovnik" Then
            If TekParam.DaliStil = "D" Then
                DodPoleMe("prazen", 10, lblPoStilovi, chPoStilovi)
            End If
        End If
        ' Both SM modes lock the tax checkbox. SM_NAB also forces it off, while SM_SM leaves
        ' whatever state it already had.
        If bSM_SM Or bSM_NAB Then
            chDanok.Enabled = False
            If bSM_NAB Then
                chDanok.Checked = False
            End If
        End If
        ' Besides needing no mode flag, these three checkboxes are skipped for the price list, so
        ' they appear for TekZal and for any other report.
        If (Not bSM_SM) And (Not bSM_NAB) And (Not bSmIti) Then
            If sKojIzv <> "Cenovnik" Then
                DodPoleMe("prazen", 17, lblStavki, chStavki)
                DodPoleMe("prazen", 15, lblGroupArt, chGroupArt)
                DodPoleMe("prazen", 17, lblPoEdMera, chPoEdMera)
            End If
        End If

        ZavrsiNovBezGroup()

        '==============================================================
        If sKojIzv = "Cenovnik" Then
            ' Each option here has its own switch, so the group can hold anywhere from zero to
            ' seven checkboxes. For example, with DaliAvto = "D", only CenaNaslov1 set and both
            ' purchase switches off, it holds just optCenaNsl1.
            NovGroupCheckBox(grboxKojaCena, pnlLev, "meni-cena")
            ' The catalogue price is not offered when DaliAvto is "D".
            If DaliAvto <> "D" Then
                DodPoleCheckBox("p-katal_cena", optKatal)
            End If
            ' A title made only of spaces trims to empty, so it hides its option just as a missing
            ' title does.
            If TekParam.CenaNaslov1.ToString.Trim <> "" Then
                DodPoleCheckBox("prazen", optCenaNsl1)
            End If
            If TekParam.CenaNaslov2.ToString.Trim <> "" Then
                DodPoleCheckBox("prazen", optCenaNsl2)
            End If
            If TekParam.CenaNaslov3.ToString.Trim <> "" Then
                DodPoleCheckBox("prazen", optCenaNsl3)
            End If
            If TekParam.CenaNaslovSpe.ToString.Trim <> "" Then
                DodPoleCheckBox("prazen", optCenaSpe)
            End If
            ' Because of the trim, a padded " D " still enables the purchase-price option.
            If TekParam.CenaNabSifrovnik.ToString.Trim = "D" Then
                DodPoleCheckBox("prazen", optCenaNab)
            End If
            If TekZalPoslNabC = "D" Then
                DodPoleCheckBox("p-pros_nabc", optPoslNab)
            End If
            ZavrsiGroupCheckBox(190)
        Else
            ' Outside the price list only one price can be chosen, so radios are used here. The
            ' price list uses checkboxes so several prices can be printed. SM_NAB drops the
            ' catalogue price, and SM_SM keeps only the catalogue price.
            NovGroupRadio(grboxKojaCena, pnlLev, "meni-cena")
            ' With only bSM_NAB set, the group ends up holding the single rbNabCena radio. With
            ' only bSM_SM set, it holds the single rbKatal radio. With neither flag, it starts
            ' with rbKatal and rbNabCena and then adds the optional entries.
            If Not bSM_NAB Then
                DodPoleRadio("p-katal_cena", rbKatal)
            End If
            If Not bSM_SM Then
                If bSM_NAB Then
                    DodPoleRadio("p-pros_nabc", rbNabCena)
                Else
                    DodPoleRadio("p-pros_nabc", rbNabCena)
                    ' chNaBaranDatum is a checkbox inside the radio group. It is added only in the
                    ' plain mode, right after the average purchase price.
                    DodPoleCheckBox("p-nadatum", chNaBaranDatum)
                    If TekZalPoslNabC = "D" Then
                        DodPoleRadio("p-posl_nab", rbPoslNab)
                    End If
                    ' The titled prices are offered only when UCeniFix is empty and the title is
                    ' not blank. Each title adds one option, so the group grows from zero to four
                    ' extra entries.
                    If UCeniFix = "" Then
                        If TekParam.CenaNaslov1.ToString.Trim <> "" Then
                            DodPoleRadio("prazen", rbCenaNsl1)
                        End If
                        If TekParam.CenaNaslov2.ToString.Trim <> "" Then
                            DodPoleRadio("prazen", rbCenaNsl2)
                        End If
                        If TekParam.CenaNaslov3.ToString.Trim <> "" Then
                            DodPoleRadio("prazen", rbCenaNsl3)
                        End If
                        If TekParam.CenaNaslovSpe.ToString.Trim <> "" Then
                            DodPoleRadio("prazen", rbCenaSpe)
                        End If
                        If TekParam.ItiDali = "D" Then
                            ' Unlike the other options, this caption is built from a parameter
                            ' string prefixed with EkranOpst.PrefixNeKod rather than from a fixed
                            ' key. It also needs ItiDali = "D" on top of an empty UCeniFix.
                            DodPoleRadio(EkranOpst.PrefixNeKod & TekParam.ZemiStr("cena_naslov_fakt"), rbFakturna)
                        End If
                    End If
                End If
            End If
            ZavrsiGroupRadio(190)

            ' This second price group follows the same mode rules as the first. It has no on-date
            ' checkbox and no invoice price, and it adds optNPS for one KojaFirma value only.
            NovGroupRadio(grboxKoiCeni, pnlLev, "meni-cena")
            ' Because it is added first, optNPS heads this group whenever it is present.
            If KojaFirma = "MIA" Then
                DodPoleRadio("p-nps", optNPS)
            End If
            If Not bSM_NAB Then
                DodPoleRadio("p-katal_cena", optgKatal)
            End If
            If Not bSM_SM Then
                If bSM_NAB Then
                    DodPoleRadio("p-pros_nabc", optgNabCena)
                Else
                    DodPoleRadio("p-pros_nabc", optgNabCena)
                    If TekZalPoslNabC = "D" Then
                        DodPoleRadio("p-posl_nab", optPNabC)
                    End If
                    If UCeniFix = "" Then
                        If TekParam.CenaNaslov1.ToString.Trim <> "" Then
                            DodPoleRadio("prazen", optgCenaNsl1)
                        End If
                        If TekParam.CenaNaslov2.ToString.Trim <> "" Then
                            DodPoleRadio("prazen", optgCenaNsl2)
                        End If
                        If TekParam.CenaNaslov3.ToString.Trim <> "" Then
                            DodPoleRadio("prazen", optgCenaNsl3)
                        End If
                        If TekParam.CenaNaslovSpe.ToString.Trim <> "" Then
                            DodPoleRadio("prazen", optgCenaSpe)
                        End If
                    End If
                End If
            End If
            ZavrsiGroupRadio(190)

            ' The alternate-name and alternate-code checkboxes belong only to the bSmIti mode and
            ' only outside the price list, since this block sits in the non-price-list branch.
            If bSmIti Then
                NovBezGroup()
                NadoluTekMe(-7)
                DodPoleMe("p-alt_ime", 2, lblchkAltIme, chkAltIme)
                DodPoleMe("p-alt_ime", 2, lblchkAltIme2, chkAltIme2)
                ' Both alternate-name checkboxes get the same caption key, so the suffix is what
                ' tells them apart on screen.
                lblchkAltIme2.Text = lblchkAltIme2.Text + " 2"
                DodPoleMe("altsifra", 2, lblchkAltSifra, chkAltSifra)
            End If

        End If

        ' The article-filter radio group is built in every case, always with the same five
        ' options.
        NovGroupRadio(grboxKoiArt, pnlLev, "prazen")
        DodPoleRadio("m-za_site", optSite)
        DodPoleRadio("p-nenula", optNeNula)
        DodPoleRadio("p-basnula", optNula)
        DodPoleRadio("p-poz", optPoz)
        DodPoleRadio("p-neg", optNeg)
        ZavrsiGroupRadio(190)

        ' For any report other than TekZal, the group-by radios sit on the left panel. For TekZal
        ' without bSmIti they are built later in the basic tab, and TekZal with bSmIti gets
        ' neither.
        If sKojIzv <> "TekZal" Then
            NovGroupRadio(grboxOpt, pnlLev, "p-group_by")
            DodPoleRadio("p-ne", optPoNisto)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-komint_dob"), optPoKomint)
            DodPoleRadio("tarifa", optPoTarifa)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("brand"), optPoBrand)
            DodPoleRadio("Grupa", optPoGrupa)
            DodPoleRadio("Podgrupa", optPoPodgrupa)
            ZavrsiGroupRadio(190)
        End If
        ' The language group needs both the price list and CenovnikDomasen = "D". The cover-print
        ' checkbox and txtTekstGore are added to it only when TekstKorCen is not empty.
        If sKojIzv = "Cenovnik" Then
            If TekParam.CenovnikDomasen = "D" Then
                NovGroupRadio(grBoxJazik, pnlLev, "")
                DodPoleRadio("p-standard", optStand)
                DodPoleRadio("p-makedonski", optMak)
                DodPoleRadio("p-eng", optEng)
                If TekstKorCen <> "" Then
                    DodPoleCheckBox("p-pec_korica", chPecKorica)
                    ' txtTekstGore goes straight into the group's Controls instead of through a
                    ' DodPole helper, so no label control is passed for it.
                    grBoxJazik.Controls.Add(txtTekstGore)
                End If
                ZavrsiGroupRadio(190)
            End If
        End If

        '== Desen 
        NovContainer(pnlDesen)
        Dim OffsetStavki As Integer = 400
        If bSmIti Then
            OffsetStavki += 20
        End If
        ' The tab area is 577 (600 - 23) wide and starts 400 down. bSmIti moves it to 420 to make
        ' room for the extra alternate-name rows added on the left.
        NovTabCelFixSir(MojTabCel, 600 - 23, OffsetStavki, 0)

        ' The basic tab is the first tab added to MojTabCel in every mode and report.
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)
        ' txtBrandOd has three possible places: the top of this tab for bSmIti, after the org-unit
        ' list for TekZal, or the article tab for the price list. Any other report without bSmIti
        ' does not place it at all.
        If bSmIti Then
            NovBezGroup()
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
        Else
            If sKojIzv = "TekZal" Then
                NovGroupCheckBox(grboxPrikazi, MojTabOsnoven, "p-prik")
                DodPoleCheckBox("sto", chPrikVredn)
                DodPoleCheckBox("p-pak", chPrikPakuv)
                DodPoleCheckBox("tezina", chPrikTezina)
                DodPoleCheckBox(AltIm.NajdiOpcImeMaska("kolkubrand"), chUL)
                DodPoleCheckBox("Lokacija", chPrikLok)
                DodPoleCheckBox("p-prikiskl", chPrikIskl)
                ZavrsiGroupCheckBox(190)
                ' The checkbox group is pulled up 20 pixels, which closes the gap left above it in
                ' the basic tab.
                grboxPrikazi.Top -= 20

                NovBezGroup()
                DodPoleMe("p-OE", 15, lblLstOE, lstOrgEd)
                NadoluTekMe(1.6)
                DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
            Else
                NovBezGroup()
            End If
        End If

        ' The partner field is placed in every case. Only the extra partner-account fields depend
        ' on the report.
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_dob"), 6, lblKom, txtKom, lblImeKom, 10)
        If sKojIzv <> "Cenovnik" Then
            ' KomintKontoKolku = n adds n - 1 extra partner fields, capped at three. For example,
            ' 3 adds txtKom2 and txtKom3. Values of 1 or less add none.
            If KomintKontoKolku > 1 Then
                DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_kto"), 6, lblKom2, txtKom2, lblImeKom2, 10)
            End If
            If KomintKontoKolku > 2 Then
                DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_kto"), 6, lblKom3, txtKom3, lblImeKom3, 10)
            End If
            If KomintKontoKolku > 3 Then
                DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_kto"), 6, lblKom4, txtKom4, lblImeKom4, 10)
            End If
        End If


        ' The location text box is left out in bSmIti mode. Its chLok checkbox is still added
        ' whenever the report is not the price list.
        If Not bSmIti Then
            DodPoleMe("Lokacija", 8, lblLok, txtLok)
        End If
        If sKojIzv <> "Cenovnik" Then
            DodPoleMeDesnoTxt(1, 15, lblChLok, chLok)
        End If
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        ' PocnuvaSo = "D" adds a pair of fields: chPocnuvaSo after the group field and
        ' txtKolkuMesta after the subgroup field.
        If PocnuvaSo = "D" Then
            DodPoleMe("prazen", 10, lblPocnuvaSo, chPocnuvaSo)
        End If
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        If PocnuvaSo = "D" Then
            DodPoleOpisMe("broj", 2, lblKolkuMesta, txtKolkuMesta, lblOpisKolkuMesta, 10)
        End If

        ' In bSmIti mode the five extra article attributes and the quantity range are placed here
        ' in the basic tab. Otherwise the same controls go on the article tab, so each control is
        ' added only once.
        If bSmIti Then
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)

            NadoluTekMe(0.7)
            DodPoleMe("p-kolicina", 5, lblKolic, txtKolicOd)
            DodPoleMeDesnoTxt(1, 5, lblKolic, txtKolicDo)


            NadoluTekMe(0.7)
            ZavrsiNovBezGroup()
            NovGroup(grboxIzlistan)
            DodPole("neizlistan", 2, lblchkNeIzlistan, chkNeIzlistan)
            DodPole("izlistan", 2, lblchkIzlistan, chkIzlistan)
            DodPoleDesnoTxt(1, 8, lblchkIzlistan, txtIzlistanOd)
            Dim izlDatO As Date
            ' The listed-from date starts at the fixed YMD value. The listed-to date is set 1100
            ' days after today, about three years ahead, so by default the range covers every
            ' article.
            DatVre.NapraviDatumYMD("100101", izlDatO)
            With txtIzlistanOd
                .Value = izlDatO
                ' Left is set after DodPoleDesnoTxt so the date boxes sit in a chain, each 2
                ' pixels right of the previous control.
                .Left = chkIzlistan.Left + chkIzlistan.Width + 2
            End With
            DodPoleDesnoTxt(2, 8, lblchkIzlistan, txtIzlistanDo)
            With txtIzlistanDo
                .Value = Date.Today.AddDays(1100)
                ' This must come after txtIzlistanOd is positioned, because it depends on that
                ' box's Left and Width.
                .Left = txtIzlistanOd.Left + txtIzlistanOd.Width + 2
            End With
            ZavrsiGroup(400)

            NovBezGroup()
            ' Each of the two rows pairs a flag checkbox with a second checkbox that uses the
            ' shared "p-drugi" caption key.
            DodPoleMe("regularen", 2, lblchkSezonski, chkSezonski)
            DodPoleMe("p-drugi", 2, lblchkASezonski, chkASezonski)
            NadoluTekMe(1)
            DodPoleMe("oneshot", 2, lblchkPromotiven, chkPromotiven)
            DodPoleMe("p-drugi", 2, lblchkAPromotiven, chkAPromotiven)
            ZavrsiNovBezGroup()
        End If


        ' Outside bSmIti, TekZal gets the split, all-articles, cross-tab and alternate-code
        ' checkboxes. The other reports get all-articles, show-stock and the rate field, so
        ' chSiteArt is the one control common to both.
        If Not bSmIti Then
            DodPoleMe("p-podr", 10, lblPodr, lstPodr)
            If sKojIzv = "TekZal" Then
                DodPoleMe("prazen", 15, lblRazbij, chRazbij)
                DodPoleMe("prazen", 18, lblSiteArt, chSiteArt)
                DodPoleMe("prazen", 18, lblCrossTab, chCrossTab)
                DodPoleMe("prazen", 18, lblAltSifra, chAltSifra)
            Else
                DodPoleMe("prazen", 18, lblSiteArt, chSiteArt)
                DodPoleMe("prazen", 18, lblPrikZaliha, chPrikZaliha)
                DodPoleMe("m-kurs", 6, lblKurs, txtKurs)
            End If
        End If
        ZavrsiNovBezGroup()

        ' Only for TekZal outside bSmIti, the group-by radios and the cross-tab display choices
        ' are built in the basic tab, below the fields already placed there.
        If (Not bSmIti) And (sKojIzv = "TekZal") Then
            NovGroupRadio(grboxOpt, MojTabOsnoven, "p-group_by")
            DodPoleRadio("p-ne", optPoNisto)
            DodPoleRadio("komint", optPoKomint)
            DodPoleRadio("tarifa", optPoTarifa)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("brand"), optPoBrand)
            DodPoleRadio("Grupa", optPoGrupa)
            DodPoleRadio("Podgrupa", optPoPodgrupa)
            ZavrsiGroupRadio(190)

            NovGroupRadio(grboxPrikVoCross, MojTabOsnoven, "p-prik")
            DodPoleRadio("p-kolicina", optPrikKolic)
            DodPoleRadio("sto", optPrikVredn)
            DodPoleRadio("p-pak", optPrikPakuv)
            DodPoleRadio("tezina", optPrikTezina)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("kolkubrand"), optUL)
            DodPoleCheckBox("p-prikiskl", chPrikIsklCross)
            ZavrsiGroupCheckBox(190)
        End If

        '== Art
        If Not bSmIti Then
            ' With bSmIti, MojTabPrv is not added as a tab, yet it is still filled below. The
            ' partner-split tab follows the same pattern.
            NovTabEden("meni-art", MojTabPrv, MojTabCel)
        End If
        NovContainer(MojTabPrv)
        NovGroup(grboxSelect, "prazen")
        ' The active-days field and the name-prefix field appear around the article range only for
        ' the price list.
        If sKojIzv = "Cenovnik" Then
            DodPole("m-aktiven", 2, lblAktArt, txtAktArt, lblDodAktArt, "m-dod-dane")
        End If
        DodPoleOpis("p-art_od", 10, lblArtOd, txtArtOd, lblImeArtOd, 10)
        DodPoleOpis("p-art_do", 10, lblArtDo, txtArtDo, lblImeArtdo, 10)
        If sKojIzv = "Cenovnik" Then
            DodPole("p-pocnuva_so", 8, lblImeArtDel, txtImeArtDel)
        End If
        If Not bSmIti Then
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        End If

        ' The report decides the extra filters. TekZal adds collective brand, tariff and account;
        ' the price list adds collective brand, brand and a brand list; any other report adds none
        ' of these.
        If sKojIzv = "TekZal" Then
            DodPoleOpis("zbbrand", 6, lblSifZbiren, txtSifZbiren, lblImeSifZbiren, 10)
            DodPoleOpis("tarifa", 3, lblTar, txtTar, lblImeTar, 10)
            DodPoleOpis("m-kto_anal", 8, lblKto, txtKto, lblImeKto, 15)

        ElseIf sKojIzv = "Cenovnik" Then
            DodPoleOpis("zbbrand", 6, lblSifZbiren, txtSifZbiren, lblImeSifZbiren, 10)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
            DodPole("p-po_izbor", 16, lblBrand, lstBrand)
            NadoluTekMe(5)
        End If
        ' The division filter is placed for every report and mode.
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)
        If Not bSmIti Then
            DodPole("p-kolicina", 5, lblKolic, txtKolicOd)
            DodPoleDesnoTxt(1, 5, lblKolic, txtKolicDo)
        End If
        If sKojIzv = "TekZal" Then
            ' The serial-number fields appear when either the company parameter or SerBrIzv is
            ' "D".
            If TekParam.SerBrDali = "D" OrElse SerBrIzv = "D" Then
                DodPole("prazen", 18, lblKarticki, chKarticki)
                DodPole("p-serbr", 13, lblSerBr, txtSerBrOd)
                DodPole("prazen", 13, lblSerBrDo, txtSerBrDo)
            End If
            ' The expiry-date range and its checkbox appear only for TekZal combined with one
            ' specific KojaFirma value.
            If KojaFirma = "VIOLA" Then
                DodPole("p-rok_tra", 8, lblTraOd, txtTraOd)
                DodPoleDesnoTxt(1, 8, lblTraOd, txtTraDo)
                DodPole("prazen", 10, lblCh, chSite)
            End If
        End If
        ZavrsiGroup(400)

        '== Paralelna baza
        NovTabEden("p-par_baza", MojTabParalBaza, MojTabCel)
        NovContainer(MojTabParalBaza)
        NovBezGroup()
        DodPoleMe("p-par_baza", 15, lblFirParal, lstFirParal)
        NadoluTekMe(2)
        DodPoleMe("prazen", 15, lblPrikZaedno, chPrikZaedno)
        DodPoleMe("prazen", 15, lblSkraten, chSkraten)
        ZavrsiNovBezGroup()

        '== Podelba po komitent  
        If Not bSmIti Then
            NovTabEden("p-pod_kom", MojTabPodelba, MojTabCel)
        End If
        NovContainer(MojTabPodelba)
        NovGroup(grboxPodKom, MojTabPodelba, "prazen")
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba6"), 4, lblPod6, txtPod6, lblImePod6, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba7"), 4, lblPod7, txtPod7, lblImePod7, 10)
        ZavrsiGroup(390)

        '== Prodazba

        If TekZalPrikProd = "D" Then
            NovTabEden("p-prodazba", MojTabProd, MojTabCel)
            NovContainer(MojTabProd)
            NovGroup(grboxProd, MojTabProd, "prazen")
            DodPole("prazen", 15, lblPrikProd, chPrikProd)
            DodPole("m-datprod", 8, lblProdOd, txtProdOd)
            DodPoleDesnoTxt(1, 8, lblProdOd, txtProdDo)
            DodPole("prazen", 10, lblCh, chSiteProd)
            DodPole("p-izlez", 16, lblTipDokProd, lstTipDokProd)
            NadoluTekMe(5)
            ZavrsiGroup(390)

        End If


        DefContainer()
        ' For SM_SM and SM_NAB the whole tab control is hidden after DefContainer. The tabs are
        ' still built, so code reading their controls keeps working.
        If bSM_SM Or bSM_NAB Then
            MojTabCel.Visible = False
        End If
    End Sub

End Class
