' Builds the report filter screen for a family of top-list and sales reports, and chooses almost
' every field, tab and option group by the report kind held in sKojTop. A left panel gets tabs for
' basic selection, divisions, article divisions, document types, other filters, sales staff,
' groups and a parallel database; DodajPanelGrKupArt is then called; a right panel gets display
' options and list filters. Each tab is opened with NovTabEden and NovContainer, and its fields
' sit between a NovBezGroup/ZavrsiNovBezGroup or NovGroup…/ZavrsiGroup… pair. Several controls are
' shared, and the report kind decides which tab they land on. Other settings (PoNetoCeni, PrikNPS,
' PocnuvaSo, ImeParBaza, KomintKontoKolku, TekParam) also switch fields on or off.
Imports System.Drawing.Design


Partial Public Class PodgTopLista
    Inherits WTrgP.PodgOpst

    Protected Overrides Sub NacrtajEkran()
        ' The provider's container is pointed at this form before any field control is built.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        ' The left tab container is 410 wide and 365 + 56 = 421 high. The right one at the end is
        ' 570 wide and 370 + 55 = 425 high.
        NovContainer(pnlLev)
        NovTabCelFixSir(MojTabCel, 410, 365 + 56, 0)
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)
        NovBezGroup()
        ' The chNabavki checkbox is shown for four report kinds only. TopKupuvac also gets the
        ' by-year checkbox and a by-month checkbox to its right. For ProdPoKup, chPoMes is placed
        ' later, on the right panel.
        If sKojTop = "TopVrednost" OrElse sKojTop = "TopKupuvac" OrElse sKojTop = "TopOrgEd" OrElse sKojTop = "ProdPoKup" Then
            DodPoleMe("prazen", 15, lblNabavki, chNabavki)
        End If
        If sKojTop = "TopKupuvac" Then
            DodPoleMe("prazen", 15, lblPoGodini, chPoGodini)
            DodPoleMeDesno("prazen", 15, lblPoMes, chPoMes)
        End If
        ZavrsiNovBezGroup()

        ' The selection group's closing height of 365 + 25 = 390 matches the closing height of the
        ' current-stock group on MojTabPrv.
        NovGroup(grboxSelect, MojTabOsnoven, "prazen")
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPole("m-datdok", 8, lblOd, txtOd)
        DodPoleDesnoTxt(1, 8, lblOd, txtDo)
        DodPole("prazen", 9, lblch, chSite)
        If sKojTop <> "PayVsTurn" Then
            DodPoleDesnoTxt(1, 9, lblch, chDatVnes)
        End If
        ' txtBrandOd appears in one of three places, depending on the kind. Here it goes in the
        ' selection group for the two BrandTop kinds. It goes on the other-filters tab for kinds
        ' other than those, PayVsTurn and TopVrednost. For TopVrednost it goes beside the amount
        ' range. So each kind gets it at most once, and PayVsTurn never gets it.
        If sKojTop = "BrandTopPoMes" Or sKojTop = "BrandTopPod2" Then
            DodPoleOpis(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
        End If
        ' The record-count field is left out for TopOrgEd, ProdPoKup and PayVsTurn.
        If sKojTop <> "TopOrgEd" And sKojTop <> "ProdPoKup" And sKojTop <> "PayVsTurn" Then
            DodPole("p-zapisi", 6, lblZapisi, txtZapisi)
        End If
        DodPole("meni-komint", 6, lblSifra, txtSifraOd)
        DodPoleDesnoTxt(1, 6, lblSifra, txtSifraDo)
        DodPole("prazen", 30, lblImeSifraOd, lblImeSifraOd)
        ' The by-style checkbox exists only when the style parameter is "D".
        If TekParam.DaliStil = "D" Then
            DodPoleCheckBox("p-po_stilovi", chPoStilovi)
        End If
        ZavrsiGroup(365 + 25)

        ' PayVsTurn is the one kind with no customer/object radio group.
        If sKojTop <> "PayVsTurn" Then
            NovGroupRadio(grboxKupObj, MojTabOsnoven, "prazen")
            DodPoleRadio("m-kupuvac", optKup)
            DodPoleRadio("m-obj", optObj)
            ZavrsiGroupRadio(190)
        End If

        ' The price-basis group is skipped for OptimZal and PayVsTurn. The default choice below is
        ' set only inside this branch, so those two kinds have none.
        If sKojTop <> "OptimZal" And sKojTop <> "PayVsTurn" Then
            NovGroupRadio(grboxKoiCeni, MojTabOsnoven, "meni-cena")
            DodPoleRadio("mp-So_danok", optSoDDV)
            DodPoleRadio("p-bez_ddv", optBezDDV)
            DodPoleRadio("p-bez_rab", optBezRab)
            ' The NPS price option is added for one specific firm code, or whenever PrikNPS is
            ' "D".
            If KojaFirma = "WELBEVIO" OrElse PrikNPS = "D" Then
                DodPoleRadio("p-nps", optNPS)
            End If
            If sKojTop = "ProdPoKup" Then
                DodPoleCheckBox("p-samo_devdok", chDevCeni)
            End If
            ZavrsiGroupRadio(190)

            ' With PoNetoCeni = "D" the report starts on prices without VAT; otherwise it starts
            ' on prices with VAT.
            If PoNetoCeni = "D" Then
                optBezDDV.Checked = True
            Else
                optSoDDV.Checked = True
            End If
        End If

        ' The diagram checkbox is added for every report kind. TopVrednost alone also gets the
        ' all-articles checkbox.
        DodPoleMe("prazen", 13, lblDijagram, chDijagram)
        If sKojTop = "TopVrednost" Then
            DodPoleMe("prazen", 18, lblSiteArt, chSiteArt)
        End If

        ' The division tab always offers five division code fields. The matching chKPod checkboxes
        ' are added only for TopVrednost, TopKupuvac and the two BrandTop kinds.
        NovTabEden("p-pod_kom", MojTabPodelba, MojTabCel)
        NovContainer(MojTabPodelba)
        NovBezGroup()

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        If sKojTop = "TopVrednost" OrElse sKojTop = "TopKupuvac" OrElse sKojTop = "BrandTopPoMes" OrElse sKojTop = "BrandTopPod2" Then
            DodPoleMe("prazen", 15, lblChPod1, chKPod1)
        End If
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        If sKojTop = "TopVrednost" OrElse sKojTop = "TopKupuvac" OrElse sKojTop = "BrandTopPoMes" OrElse sKojTop = "BrandTopPod2" Then
            DodPoleMe("prazen", 15, lblChPod2, chKPod2)
        End If
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        If sKojTop = "TopVrednost" OrElse sKojTop = "TopKupuvac" OrElse sKojTop = "BrandTopPoMes" OrElse sKojTop = "BrandTopPod2" Then
            DodPoleMe("prazen", 15, lblChPod3, chKPod3)
        End If
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
        If sKojTop = "TopVrednost" OrElse sKojTop = "TopKupuvac" OrElse sKojTop = "BrandTopPoMes" OrElse sKojTop = "BrandTopPod2" Then
            DodPoleMe("prazen", 15, lblChPod4, chKPod4)
        End If
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
        If sKojTop = "TopVrednost" OrElse sKojTop = "TopKupuvac" OrElse sKojTop = "BrandTopPoMes" OrElse sKojTop = "BrandTopPod2" Then
            DodPoleMe("prazen", 15, lblChPod5, chKPod5)
        End If
        ' Divisions 6 and 7 are added for six kinds. TopOrgEd and ProdPoKup get the code fields
        ' but not their checkboxes. So for TopOrgEd, txtPod6 is present while chKPod6 is not.
        If sKojTop = "BrandTopPoMes" OrElse sKojTop = "BrandTopPod2" OrElse sKojTop = "TopVrednost" OrElse sKojTop = "TopKupuvac" _
            OrElse sKojTop = "TopOrgEd" OrElse sKojTop = "ProdPoKup" Then
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba6"), 4, lblPod6, txtPod6, lblImePod6, 10)
            If sKojTop <> "TopOrgEd" AndAlso sKojTop <> "ProdPoKup" Then
                DodPoleMe("prazen", 15, lblChPod6, chKPod6)
            End If
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba7"), 4, lblPod7, txtPod7, lblImePod7, 10)
            If sKojTop <> "TopOrgEd" AndAlso sKojTop <> "ProdPoKup" Then
                DodPoleMe("prazen", 15, lblChPod7, chKPod7)
            End If


        End If

        ZavrsiNovBezGroup()

        ' The article-division tab always shows five fields. Fields 6 and 7 appear for the same
        ' six kinds that get divisions 6 and 7.
        NovTabEden("p-pod_art", MojTabPodArt, MojTabCel)
        NovContainer(MojTabPodArt)
        NovBezGroup()

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        If sKojTop = "BrandTopPoMes" OrElse sKojTop = "BrandTopPod2" OrElse sKojTop = "TopVrednost" OrElse sKojTop = "TopKupuvac" OrElse sKojTop = "TopOrgEd" OrElse sKojTop = "ProdPoKup" Then
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art6"), 4, lblDr6, txtDrugo6, lblImeDr6, 15)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art7"), 4, lblDr7, txtDrugo7, lblImeDr7, 15)
        End If
        ZavrsiNovBezGroup()

        ' The document-type tab exists for seven kinds. It is absent for PayVsTurn, AnalObrt and
        ' any other kind.
        If sKojTop = "TopVrednost" OrElse sKojTop = "TopKupuvac" OrElse sKojTop = "TopOrgEd" OrElse sKojTop = "OptimZal" OrElse sKojTop = "ProdPoKup" OrElse sKojTop = "BrandTopPoMes" OrElse sKojTop = "BrandTopPod2" Then
            NovTabEden("m-tipdokskr", MojTabTret, MojTabCel)
            NovContainer(MojTabTret)
            NovBezGroup()
            ' The purchase document list is added only for TopVrednost, TopKupuvac and ProdPoKup.
            ' The step down of 5 before the sales list still happens for the other kinds.
            If sKojTop <> "TopOrgEd" AndAlso sKojTop <> "OptimZal" AndAlso sKojTop <> "BrandTopPoMes" AndAlso sKojTop <> "BrandTopPod2" Then
                DodPoleMe("p-vlez", 16, lblTipDokNab, lstTipDokNab)
            End If
            NadoluTekMe(5)
            DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)
            ' TopOrgEd has no purchase list above, so its sales label and list are lifted by 100.
            ' A second list, lstTipDokKalo, is then placed under them.
            If sKojTop = "TopOrgEd" Then
                lblTipDokProd.Top -= 100 : lstTipDokProd.Top -= 100
                NadoluTekMe(1)
                DodPoleMe("p-izlez", 16, lblTipDokKalo, lstTipDokKalo)
            End If
            ' chDajFinOdobr is added for TopVrednost, TopKupuvac and BrandTopPoMes only, not for
            ' BrandTopPod2.
            If sKojTop = "TopVrednost" OrElse sKojTop = "TopKupuvac" OrElse sKojTop = "BrandTopPoMes" Then
                DodPoleMe("prazno", 25, lblDajFinOdobr, chDajFinOdobr)
            End If

            ZavrsiNovBezGroup()
        End If

        NovTabEden("p-dr_filtri", MojTabVtor, MojTabCel)
        NovContainer(MojTabVtor)
        NovBezGroup()
        ' The article range fields are on this tab for every kind except PayVsTurn.
        If sKojTop <> "PayVsTurn" Then
            DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
            DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
        End If

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)
        If sKojTop <> "BrandTopPoMes" And sKojTop <> "BrandTopPod2" And sKojTop <> "PayVsTurn" And sKojTop <> "TopVrednost" Then
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
        End If
        ' The collective brand field is added only for AnalObrt, TopVrednost and TopKupuvac.
        If sKojTop = "AnalObrt" Or sKojTop = "TopVrednost" Or sKojTop = "TopKupuvac" Then
            DodPoleOpisMe("zbbrand", 6, lblSifZbiren, txtSifZbiren, lblImeSifZbiren, 10)
        End If

        If sKojTop <> "PayVsTurn" Then
            ' For TopVrednost, txtGr and txtPodg are skipped here because they are placed on the
            ' separate group/subgroup tab further down. The two conditions never both hold, so
            ' each field is added once.
            If sKojTop <> "TopVrednost" Then
                DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
            End If
            ' The "starts with" checkbox needs both one of three kinds and PocnuvaSo = "D". For
            ' TopVrednost, that same setting instead adds the group-length field further down.
            If sKojTop = "TopVrednost" OrElse sKojTop = "TopKupuvac" OrElse sKojTop = "TopOrgEd" Then
                If PocnuvaSo = "D" Then
                    DodPoleMe("prazen", 10, lblPocnuvaSo, chPocnuvaSo)
                End If
            End If
            If sKojTop <> "TopVrednost" Then
                DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
            End If
            If sKojTop = "TopVrednost" AndAlso PocnuvaSo = "D" Then
                DodPoleOpisMe("p-grp_po", 2, lblKolkuMesta, txtKolkuMesta, lblOpisKolkuMesta, 10)
            End If
            DodPoleMe("Lokacija", 10, lblLok, txtLok)
        End If

        ' The type code field is on this tab for every kind, PayVsTurn included.
        DodPoleOpisMe("prazen", 4, lblSifraTip, txtSifraTip, lblImeSifraTip, 10)

        ' Only TopVrednost gets the amount range, the brand pick list and its own brand field.
        ' MojTabBrand is hidden in this same branch.
        If sKojTop = "TopVrednost" Then
            DodPoleMe("m-iznos", 8, lblIznos, txtIznosOd)
            DodPoleMeDesnoTxt(1, 8, lblIznos, txtIznosDo)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
            DodPoleMe("p-po_izbor", 16, lblBrand, lstBrand)
            MojTabBrand.Visible = False

        End If

        ' Level, which-price and division fields are added for five kinds, including BrandTopLista
        ' and RabatTopLista.
        If sKojTop = "TopVrednost" OrElse sKojTop = "BrandTopLista" OrElse sKojTop = "RabatTopLista" _
            OrElse sKojTop = "TopKupuvac" OrElse sKojTop = "TopOrgEd" Then
            DodPoleOpisMe("mp-nivo", 3, lblNivo, txtNivo, lblImeNivo, 15)
            DodPoleMe("mp-KojaCena", 2, lblKojaCena, txtKojaCena)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)
        End If
        ZavrsiNovBezGroup()

        ' This tab reuses the same caption key as the other filter tabs. For TopVrednost it starts
        ' with a current-stock group that has its own org-unit and org-unit-group fields.
        NovTabEden("p-dr_filtri", MojTabPrv, MojTabCel)
        NovContainer(MojTabPrv)

        If sKojTop = "TopVrednost" Then
            NovGroup(grboxTekZal, MojTabPrv, "prazen")
            DodPole("prazen", 16, lblTekZal, chTekZal)
            DodPoleOpis("p-OE", 6, lblTZOrgEd, txtTZOrgEd, lblTZImeOrgEd, 10)
            DodPoleOpis("p-gr_orged", 6, lblTZGOrgEd, txtTZGOrgEd, lblTZGImeOrgEd, 10)
            ZavrsiGroup(390)
        End If

        NovBezGroup()
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-prodmst"), 4, lblSifMst, txtSifMest, lblImeMst, 10)
        ' The by-point-of-sale checkbox is added only for TopVrednost and TopKupuvac.
        If sKojTop = "TopVrednost" OrElse sKojTop = "TopKupuvac" Then
            DodPoleMe(AltIm.NajdiOpcImeMaska("p-po_prodmst"), 14, lblPoProdMst, chPoProdMst)
        End If
        ' For BrandTopPoMes, the salesperson-group field sits on this tab. For TopOrgEd,
        ' TopVrednost and TopKupuvac it sits on the salesperson tab below.
        If sKojTop = "BrandTopPoMes" Then
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-gr_pat"), 5, lblGrPat, txtGrPat, lblImeGrPat, 10)
        End If
        ' txtPat and txtIstTek go on this tab for these four kinds. TopOrgEd, TopVrednost and
        ' TopKupuvac get them on the salesperson tab instead. No kind is in both lists.
        If sKojTop = "BrandTopPoMes" OrElse sKojTop = "BrandTopPod2" OrElse sKojTop = "PayVsTurn" OrElse sKojTop = "ProdPoKup" Then
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komerc"), 6, lblPatnik, txtPat, lblImePat, 10)
        End If
        If sKojTop = "BrandTopPoMes" Then
            DodPoleMe("prazen", 20, lblKomKomerc, chKomKomerc)
        End If

        If sKojTop = "BrandTopPoMes" OrElse sKojTop = "BrandTopPod2" OrElse sKojTop = "PayVsTurn" OrElse sKojTop = "ProdPoKup" Then
            DodPoleOpisMe("prazen", 2, lblIstTek, txtIstTek, lblOpisIstTek, 10)
        End If
        If sKojTop = "TopVrednost" OrElse sKojTop = "TopKupuvac" Then
            DodPoleOpisMe("p-posr", 6, lblPosr, txtPosr, lblImePosr, 15)
        End If
        ' The region list is added for every kind except PayVsTurn.
        If sKojTop <> "PayVsTurn" Then
            DodPoleMe("m-region", 12, lblReg, lstReg)
        End If

        ' TopVrednost alone gets a step down of 2.5 and then chVklOProd.
        If sKojTop = "TopVrednost" Then
            NadoluTekMe(2.5)
            DodPoleMe("prazen", 15, lblVklOProd, chVklOProd)
        End If
        ZavrsiNovBezGroup()
        ' The salesperson tab is built only for TopOrgEd, TopVrednost and TopKupuvac. It holds the
        ' salesperson-group field, a salesperson pick list, the single salesperson field and
        ' txtIstTek.
        If sKojTop = "TopOrgEd" OrElse sKojTop = "TopVrednost" OrElse sKojTop = "TopKupuvac" Then
            NovTabEden(AltIm.NajdiOpcImeMaska("p-trgpat_k"), MojTabPatnik, MojTabCel)
            NovContainer(MojTabPatnik)
            NovBezGroup()
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-gr_pat"), 5, lblGrPat, txtGrPat, lblImeGrPat, 10)
            DodPoleMe(AltIm.NajdiOpcImeMaska("p-komerc"), 16, lblPat, lstPat)
            NadoluTekMe(2.5)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komerc"), 6, lblPatnik, txtPat, lblImePat, 10)
            DodPoleOpisMe("prazen", 2, lblIstTek, txtIstTek, lblOpisIstTek, 10)
            If sKojTop = "TopKupuvac" Then
                DodPoleMe("prazen", 12, lblBezPromet, chkBezPromet)
            End If
            ' chkBezPromet is hidden for every kind, even TopKupuvac, where it was just added to
            ' the tab.
            chkBezPromet.Visible = False
            ZavrsiNovBezGroup()

            ' The group/subgroup tab exists only for TopVrednost. Each code field here is paired
            ' with a pick list.
            If sKojTop = "TopVrednost" Then
                NovTabEden(AltIm.NajdiOpcImeMaska("p-gr_podg"), MojTabGrPodg, MojTabCel)
                NovContainer(MojTabGrPodg)
                NovBezGroup()
                DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
                DodPoleMe("prazen", 17, lblGrupa, lstGrupa)
                NadoluTekMe(2.5)
                DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
                DodPoleMe("prazen", 17, lblPodg1, lstPodg)
                NadoluTekMe(2.5)
                ZavrsiNovBezGroup()
            End If

        End If
        ' The parallel-database tab is built for four kinds. The previous-database checkbox
        ' appears only when ImeParBaza is not empty, while the firm list is always added on this
        ' tab.
        If sKojTop = "TopVrednost" OrElse sKojTop = "TopKupuvac" OrElse sKojTop = "ProdPoKup" OrElse sKojTop = "BrandTopPoMes" Then
            NovTabEden("p-par_baza", MojTabParalBaza, MojTabCel)
            NovContainer(MojTabParalBaza)
            NovBezGroup()
            If ImeParBaza <> "" Then
                DodPoleMe("prazen", 15, lblchPrethBaza, chPrethBaza)
            End If
            DodPoleMe("p-par_baza", 15, lblFirParal, lstFirParal)
            ZavrsiNovBezGroup()
        End If

        ' This is called once all left-panel tabs are closed and before the right panel is opened.
        DodajPanelGrKupArt()

        NovContainer(pnlDesen)
        NovTabCelFixSir(MojTabCelD, 570, 370 + 55, 0)

        NovTabEden("p-dr_filtri", MojTabPrvDesno, MojTabCelD)
        NovContainer(MojTabPrvDesno)
        ' TopVrednost and TopKupuvac get a checkbox group: TopVrednost fills it with seven display
        ' options, and TopKupuvac gets only the top-10 checkbox. OptimZal instead gets a
        ' quantity-basis radio group that starts on quantity.
        If sKojTop = "TopVrednost" OrElse sKojTop = "TopKupuvac" Then
            NovGroupCheckBox(grboxRabat, MojTabPrvDesno, "prazen")
            If sKojTop = "TopVrednost" Then
                DodPoleCheckBox("p-brand", chPoBrand)
                DodPoleCheckBox("p-prik_rabat", chPrikRabat)
                DodPoleCheckBox("p-skraten", chSkraten)
                DodPoleCheckBox("p-prik_altsif", chPrikAltSif)
                DodPoleCheckBox("p-prik_altime", chPrikAltIme)
                DodPoleCheckBox("p-prik_barkod", chPrikBarKod)
                DodPoleCheckBox("prik-nereal-narac", chNerealNarac)
            Else
                DodPoleCheckBox("p-top10", chTop10)
            End If
            ZavrsiGroupCheckBox(190)
        ElseIf sKojTop = "OptimZal" Then
            NovGroupRadio(grboxKolVredn, MojTabPrvDesno, "p-prikaz_po")
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-kolicina"), optPoKolic)
            DodPoleRadio("tezina", optPoTezina)
            DodPoleRadio("komercijalno", optPoKomPak)
            DodPoleRadio("transportno", optPoTransPak)
            DodPoleCheckBox("p-grupi_podgrupi", chPrikGrPodg)
            optPoKolic.Checked = True
            ZavrsiGroupRadio(190)
        End If
        ' For TopOrgEd, chkPatLok is checked and hidden before it is added, so it keeps its
        ' checked state while out of sight. The radio group starts on org unit.
        If sKojTop = "TopOrgEd" Then
            NovGroupRadio(grboxTopOrgEd, MojTabPrvDesno, "p-prikaz_po")
            DodPoleRadio("p-OE", optPoOrgEd)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("g-patnici"), optPoGrPat)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-komerc"), optPoPat)
            chkPatLok.Checked = True : chkPatLok.Visible = False
            DodPoleCheckBox("pat-lok", chkPatLok)
            DodPoleRadio("komint", optPoKomint)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("prevoznik"), optPoPrevoz)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-prodmst"), optPoProdM)
            DodPoleRadio("Lokacija", optPoLok)
            optPoOrgEd.Checked = True
            ZavrsiGroupCheckBox(190)
        ElseIf sKojTop = "TopKupuvac" Then
            NovGroupRadio(grboxTopOrgEd, MojTabPrvDesno, "p-prikaz_po")
            DodPoleRadio("meni-gr", optPoGr)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("meni-podgr"), optPoPodg)
            optPoGr.Checked = True
            ZavrsiGroupRadio(190)
            grboxTopOrgEd.Visible = False


            NovGroupRadio(grboxKolVredn, MojTabPrvDesno, "p-prik")
            DodPoleRadio("sto", optVrednost)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-kolicina"), optKolicina)
            optVrednost.Checked = True
            ZavrsiGroupRadio(190)
            grboxKolVredn.Visible = False
        End If
        NovBezGroup()
        ' Every kind moves down 4 here. ProdPoKup later moves by -4, which gives a net shift of 0
        ' before its first checkbox.
        NadoluTekMe(4)
        ' chPrikTezina, chPrikRazlCena and chPrikLitri are loose fields for TopOrgEd. For
        ' TopVrednost and TopKupuvac the same controls go inside the display group further down.
        ' TopOrgEd is not in that group's kind list, so each control is placed once.
        If sKojTop = "TopOrgEd" Then
            DodPoleMe("prazen", 18, lblPrikTezina, chPrikTezina)
            DodPoleMe("prazen", 18, lblPrikRCena, chPrikRazlCena)
            DodPoleMe("prazen", 18, lblPrikLitri, chPrikLitri)
        End If
        ' OptimZal gets stock-date, articles-without-sales and active-only checkboxes, plus day
        ' interval and coefficient fields.
        If sKojTop = "OptimZal" Then
            DodPoleMe("prazen", 15, lblZalDat, chZalDat)
            DodPoleMe("prazen", 15, lblArtBezProd, chArtBezProd)
            DodPoleMe("prazen", 20, lblSamoAkt, chSamoAkt)
            DodPoleOpisMe("p-interval", 5, lblDenovi, txtDenovi, lblOpisDenovi, 10)
            DodPoleMe("p-koef", 5, lblKoef, txtKoef)
        End If

        If sKojTop = "BrandTopPod2" Or sKojTop = "TopVrednost" Or sKojTop = "TopOrgEd" Or sKojTop = "ProdPoOE" Then
            DodPoleMe("prazen", 15, lblSubBrand, chSubBrand)
        End If
        ' BrandTopPoMes gets a view-by radio group that starts on brand, then a quantity-type
        ' group that starts on the first option. After that it steps down 5.2.
        If sKojTop = "BrandTopPoMes" Then
            NovGroupRadio(grboxPoMes, MojTabPrvDesno, "p-prik")
            DodPoleRadio(AltIm.NajdiOpcImeMaska("brand"), optBrand)
            DodPoleRadio("zbbrand", optZBrand)
            DodPoleRadio("Grupa", optGrupa)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("Podgrupa"), optPodg)
            DodPoleRadio("p-art", optArt)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-grad"), optGrad)
            DodPoleRadio("komint", optKomint)
            DodPoleRadio("m-obj", optObjekt)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod_art4"), optADrugo4)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-kateg_art"), optKArtikli)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod4_pat_brand_art"), optPod4PatBrArt)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod4_datum"), optPod4Datum)
            DodPoleCheckBox(AltIm.NajdiOpcImeMaska("p-komerc"), chPoPatGrPat)
            DodPoleCheckBox(AltIm.NajdiOpcImeMaska("p-brand"), chPoBrendRov)
            DodPoleCheckBox(AltIm.NajdiOpcImeMaska("p-po_komerc"), chPoPatRov)
            optBrand.Checked = True
            ZavrsiGroupRadio(190)

            NovGroupRadio(grboxKojaKolic, MojTabPrvDesno, "prazen")
            DodPoleRadio("p-prik_ul", optULT)
            DodPoleRadio("p-prik_tez", optTez)
            DodPoleRadio("p-prik_kolic", optKolic)
            optULT.Checked = True
            ZavrsiGroupRadio(190)

            NadoluTekMe(5.2)

        End If
        ' ProdPoKup places chPoMes and chPrikKolic here. For TopKupuvac those two controls are on
        ' the selection tab and in the display group.
        If sKojTop = "ProdPoKup" Then
            NadoluTekMe(-4)
            DodPoleMe("prazen", 17, lblchPoOrgEd, chPoOrgEd)
            DodPoleMe("prazen", 13, lblPoMes, chPoMes)
            DodPoleMe("prazen", 17, lblPrikKolic, chPrikKolic)
            DodPoleMe("prazen", 17, lblPrikKolic, chPrikBKolic)
            DodPoleMe("prazen", 13, lblNovaStrana, chNovaStrana)
            DodPoleMe("prazen", 17, lblStavki, chStavki)

        End If

        If sKojTop = "TopVrednost" Then
            DodPoleMe("prazen", 17, lblPoEdMera, chPoEdMera)
        End If

        ' Before chRazbij, BrandTopPoMes steps down 3 and the other six kinds step down 0.5.
        If sKojTop = "TopVrednost" Or sKojTop = "BrandTopLista" Or sKojTop = "BrandTopPoMes" Or sKojTop = "BrandTopPod2" _
            Or sKojTop = "TopKupuvac" Or sKojTop = "ProdPoKup" Or sKojTop = "TopOrgEd" Then
            If sKojTop = "BrandTopPoMes" Then
                NadoluTekMe(3)
            Else
                NadoluTekMe(0.5)
            End If
            DodPoleMe("prazen", 15, lblRazbij, chRazbij)
        End If

        DodPoleMe("p-podr", 11, lblPodr, lstPodr)
        ' The article status field needs OptimZal and the Whm parameter to be "D".
        If sKojTop = "OptimZal" AndAlso TekParam.Whm = "D" Then
            DodPoleOpisMe("m-status_art", 2, lblSifra_KatStatus, txtSifra_KatStatus, lblImeSifra_KatStatus, 10)
        End If
        If sKojTop = "TopVrednost" Or sKojTop = "BrandTopPoMes" Then
            DodPoleMe("m-obj", 19, lblSifra_Obj, lstObj)
        End If

        ZavrsiNovBezGroup()


        ' BrandTopPoMes also gets an average/share checkbox group and a month/week/day period
        ' group that starts on month.
        If sKojTop = "BrandTopPoMes" Then
            NovGroupCheckBox(grboxTopPoMes, MojTabPrvDesno, "prazen")
            DodPoleCheckBox("p-so_prosek", chSoProsek)
            DodPoleCheckBox("p-proc_zast", chProcZast)
            ZavrsiGroupCheckBox(190)

            NovGroupRadio(grboxKojPeriod, MojTabPrvDesno, "p-prikaz_po")
            DodPoleRadio("p-mesec", optPoMes)
            DodPoleRadio("m-nedela", optPoNed)
            DodPoleRadio("p-denovi", optPoDen)
            optPoMes.Checked = True
            ZavrsiGroupRadio(190)

        End If

        ' The display group is built for TopVrednost, AnalObrt and TopKupuvac. Only the weight
        ' checkbox is shared by all three. The purchase/sale percentage radios are added inside
        ' this checkbox group for TopVrednost and TopKupuvac.
        If sKojTop = "TopVrednost" OrElse sKojTop = "AnalObrt" OrElse sKojTop = "TopKupuvac" Then
            NovGroupCheckBox(grboxPrikazi, MojTabPrvDesno, "p-prik")
            If sKojTop = "TopVrednost" Then
                DodPoleCheckBox("p-prik_prod", chPrikProd)
            End If
            If sKojTop = "TopVrednost" Then
                DodPoleCheckBox("p-prik_vredn", chSoVred)
            End If
            If sKojTop = "TopVrednost" Then
                DodPoleCheckBox(AltIm.NajdiOpcImeMaska("kolkubrand"), chStandKol)
            End If
            If sKojTop = "TopVrednost" Then
                DodPoleCheckBox("p-pakuv", chPakuv)
            End If
            DodPoleCheckBox("tezina", chPrikTezina)
            If sKojTop = "TopVrednost" OrElse sKojTop = "TopKupuvac" Then
                DodPoleCheckBox("m-litri", chPrikLitri)
            End If
            If sKojTop = "TopKupuvac" Then
                DodPoleCheckBox("p-kolicina", chPrikKolic)
                DodPoleCheckBox("m-adresa", chPrikAdr)
            End If
            If sKojTop = "TopVrednost" Then
                DodPoleCheckBox("p-prik_dobav", chPrikDobav)
            End If
            If sKojTop = "TopVrednost" Then
                DodPoleCheckBox("p-so_podg", chSoPodgr)
                DodPoleCheckBox("p-so_brendovi", chSoBrendovi)
                DodPoleCheckBox(AltIm.NajdiOpcImeMaska("p-so_apod4"), chSoAPod4)
            End If
            If sKojTop = "TopVrednost" OrElse sKojTop = "TopKupuvac" Then
                DodPoleCheckBox("m-razlceni", chPrikRazlCena)
                DodPoleRadio("p-proc_ponab", optNabavna)
                DodPoleRadio("p-proc_poprod", optProdazna)
            End If

            ZavrsiGroupCheckBox(190)
        End If
        ' The second right-hand tab always starts with the org-unit list. It steps down 1.2
        ' between fields, and that step happens even when the field in between is skipped.
        NovTabEden("p-dr_filtri", MojTabVtorDesno, MojTabCelD)
        NovContainer(MojTabVtorDesno)

        NovBezGroup()

        NadoluTekMe(1)
        DodPoleMe("p-OE", 10, lblLstOE, lstOrgEd)
        NadoluTekMe(1.2)
        If sKojTop = "TopVrednost" OrElse sKojTop = "TopKupuvac" Then
            DodPoleMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 10, lblTipKup1, lstTipKup)
        End If
        NadoluTekMe(1.2)
        If sKojTop = "TopVrednost" Or sKojTop = "BrandTopLista" Or sKojTop = "TopKupuvac" Or sKojTop = "BrandTopPoMes" Or sKojTop = "BrandTopPod2" Or sKojTop = "AnalObrt" _
            Or sKojTop = "OptimZal" Or sKojTop = "TopOrgEd" Or sKojTop = "ProdPoKup" Then
            DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)
        End If

        NadoluTekMe(1.2)
        If sKojTop <> "PayVsTurn" Then
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_kto"), 6, lblKom, txtKom, lblImeKom, 10)
            ' KomintKontoKolku sets how many account fields appear, up to four. For example, 3
            ' gives txtKom, txtKom2 and txtKom3, while 0 or 1 gives only txtKom. PayVsTurn gets
            ' none.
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
        If sKojTop = "TopVrednost" Then
            DodPoleOpisMe("m-tippercen", 4, lblTipPerCen, txtTipPerCen, lblImeTipPerCen, 20)
        End If
        ZavrsiNovBezGroup()

        ' This is the last call. It runs after both panels and every tab have been closed.
        DefContainer()

    End Sub


End Class
