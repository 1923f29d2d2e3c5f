' Builds and runs one parameter form that serves several related sales and stock reports, with the
' report chosen by the key in KojIzv ("abc", "razlceni", "nulaprod", "ProdPoDob" or
' "OptZalOrgEd"). The key has to be set before the base form calls its hooks, because NacrtajEkran
' uses it to decide which fields, tabs and option groups are drawn. DrugoLoad then fills lists,
' sets defaults, renames controls and applies privilege filters, and the Validated, ValueChanged
' and CheckedChanged handlers keep each filter's companion "p-kontra" checkbox and dependent
' options in step with what the user enters. IzvrsiPredPrikaz hands the chosen organisational
' units to the base class, and IzvrsiPrikaz turns all control states into DaNe flags and codes and
' passes them positionally to IzvKomerc.ABC or IzvKomerc.OptZalOrgEd.
Partial Public Class PodgProd
    Inherits PodgOpst
    ''' <summary>
    ''' Created and given the form in PostaviPrivFilt, after every text box has its PrivFiltIme.
    ''' </summary>
    Private cPrivFilt As PrivFilt

    ''' <summary>
    ''' Split on commas, so a setting such as "X,Y" gives a two-element array; DrugoLoad uses it to
    ''' pre-check the matching entries in lstTipDokProd.
    ''' </summary>
    Private sTipDokProd() As String = Split(TekParam.TipDokProd, ",")
    Private KirLatGrPodg As String = TekParam.P_KirLatGrupi
    ''' <summary>
    ''' Any value other than "S" makes DrugoLoad check and hide chDobOdKatart, so IzvrsiPrikaz then
    ''' always sends DobOdKatartSamoimeParam = Da.
    ''' </summary>
    Private Dob_Kat_Stavr As String = TekParam.ZemiStr("Dobav_Katart_Stavr")
    ''' <summary>
    ''' Trimmed so a setting of only spaces counts as empty; when it is non-empty the chPrethBaza
    ''' option is drawn for the "abc" and "ProdPoDob" reports, and its value is sent only when that
    ''' box is ticked.
    ''' </summary>
    Private PrethBaza As String = TekParam.ZemiStr("PrethBaza").Trim

    ''' <summary>
    ''' AktMoznost goes to the base form, and PostaviPrivFilt later passes Me.AktMoznost to
    ''' RazresiPrivil.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Joins the user name, the report key and a fixed suffix, so for "abc" the result is
    ''' ImeNaUserot &amp; "abcPodgProd" and each report kind gets its own name for the same user.
    ''' </summary>
    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & sKojIzv & "PodgProd"
    End Function

    ''' <summary>
    ''' Maps the report key to a title; "nulaprod" gives an empty title, and any key not listed
    ''' reaches End Function and yields Nothing, the default for a String function.
    ''' </summary>
    Protected Overrides Function ImeIzvestaj() As String
        If sKojIzv = "abc" Then
            Return "ABC ANALIZA I LAGER"
        ElseIf sKojIzv = "razlceni" Then
            Return "OSTVARENA RAZLIKA VO CENI"
        ElseIf sKojIzv = "nulaprod" Then
            Return ""
        ElseIf sKojIzv = "ProdPoDob" Then
            Return "PREGLED NA PRODA@BA PO DOBAVUVA^I"
        ElseIf sKojIzv = "OptZalOrgEd" Then
            Return "OPTIMALNA ZALIHA PO ORGANIZACIONI EDINICI"
        End If

    End Function

    Protected Overrides Sub NacrtajEkran()
        ' GreskaProv is tied to this form before any field is created.
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)

        ' Creates the tab control that holds every left-hand tab; each following
        ' NovTabEden/NovContainer/NovBezGroup ... ZavrsiNovBezGroup block fills one tab, and
        ' fields appear in the order the DodPole calls run.
        NovTabCelAnchorGore(MojTabCel, 385)
        NovTabEden("tab_osn", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)
        NovBezGroup()


        ' A unit can be given either by ticking entries in lstOrgEd or by a group code in
        ' txtGOrgEd; the Validated handlers below keep the two mutually exclusive.
        DodPoleMe("p-OE", 17, lblOrged, lstOrgEd)
        NadoluTekMe(2.5)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        ' chOrged is placed here but starts hidden (DrugoLoad) and is shown only once a unit or
        ' group is chosen.
        DodPoleMe("prazen", 15, lblChOrgEd, chOrged)

        DodPoleMe("m-datdok", 8, lblDatOd, txtDatOd)
        DodPoleMeDesnoTxt(1, 8, lblDatOd, txtDatDo)
        ' The "all dates" box is not offered for "abc", so DrugoLoad leaves it unchecked there and
        ' that report always sends txtDatOd and txtDatDo.
        If sKojIzv <> "abc" Then
            DodPoleMe("prazen", 10, lblch, chSite)
        End If
        If sKojIzv = "abc" Then
            DodPoleMe("p-kolku_art", 5, lblKolku, txtKolku)
            DodPoleMe("prazen", 15, lblVklOProd, chVklOProd)
            DodPoleMe("m-denovizaliha", 4, lblDenZal, txtDenZal)
            DodPoleOpisMe("m-zaokr", 4, lblZaokr, txtZaokr, lblZaokOpis, 20)
            ' These two values match the only ones IzvrsiPrikaz accepts in txtZaokr.
            lblZaokOpis.Text = "0-decimali; 10-desetki"
            If PrethBaza <> "" Then
                DodPoleMe("prazen", 15, lblPrethBaza, chPrethBaza)
            End If
        ElseIf KojIzv = "nulaprod" Then
            DodPoleOpisMe("komint", 6, lblKomint, txtKomint, lblImeKomint, 10)
            DodPoleMe("m-obj", 18, lblSifra_Obj, lstObj)
            DodPoleMe("p-datnab", 8, lblDatNabOd, txtDatNabOd)
            DodPoleMeDesnoTxt(1, 8, lblDatNabOd, txtDatNabDo)
            DodPoleMe("prazen", 10, lblchNab, chSiteNab)
            ' The description label next to this field is filled in DrugoLoad and refreshed in
            ' txtDatDo_ValueChanged with the current end date.
            DodPoleOpisMe("p-zaliha", 3, lblDenaNazadZal, txtDenaNazadZal, lblOpisDenaNazadZal, 15)

        ElseIf KojIzv = "razlceni" Then
            DodPoleOpisMe("komint", 6, lblKomint, txtKomint, lblImeKomint, 10)
            DodPoleMe("m-obj", 18, lblSifra_Obj, lstObj)
            DodPoleMe("prazen", 10, lblChSoDanok, chSoDanok)
            DodPoleMe("prazen", 18, lblVklFinRazl, chVklFinRazl)
        ElseIf KojIzv = "ProdPoDob" Then
            ' The previous-database option and its two dependent boxes are drawn only when that
            ' setting is non-empty; chPrikRazl and chGrupirajPodg start hidden and are revealed in
            ' a chain by the CheckedChanged handlers.
            If PrethBaza <> "" Then
                DodPoleMe("prazen", 15, lblPrethBaza, chPrethBaza)
                DodPoleMe("prazen", 15, lblPrikRazl, chPrikRazl)
                DodPoleMe("prazen", 15, lblGrupirajPodg, chGrupirajPodg)
            End If
            DodPoleMe("prazen", 18, lblVklFinRazl, chVklFinRazl)

        End If
        ZavrsiNovBezGroup()

        NovTabEden("Grupa", MojTabProba, MojTabCel)
        NovContainer(MojTabProba)
        NovBezGroup()


        DodPoleMe("Grupa", 17, lblGrupa, lstGrupa)
        NadoluTekMe(2.3)
        DodPoleMe("prazen", 15, lblChGrupa, chGrupa)
        DodPoleMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 17, lblPGrupa, lstPGrupa)
        NadoluTekMe(2.3)
        DodPoleMe("prazen", 15, lblChPGrupa, chPGrupa)

        ZavrsiNovBezGroup()

        NovTabEden("m-dobavuvac", MojTabVtor, MojTabCel)
        NovContainer(MojTabVtor)
        NovBezGroup()

        ' The "supplier from article card" box is offered only to the two reports whose calls pass
        ' DobOdKatartSamoimeParam; the others send DaNe.Nisto.
        If sKojIzv = "abc" OrElse KojIzv = "ProdPoDob" Then
            DodPoleMe("prazen", 15, lblDobOdKatart, chDobOdKatart)
        End If
        DodPoleOpisMe("m-dobavuvac", 6, lblDob, txtDob, lblImeDob, 10)
        DodPoleMe("prazen", 15, lblChKto, chKto)
        ' Only "nulaprod" has a second supplier field, whose value goes to IzvKomerc.ABC as
        ' txtDobArt.Text together with DaliKtoArt.
        If sKojIzv = "nulaprod" Then
            DodPoleOpisMe("m-dobavuvac", 6, lblDobArt, txtDobArt, lblImeDobArt, 10)
            DodPoleMe("prazen", 15, lblChKtoArt, chKtoArt)

        End If
        DodPoleMe("Lokacija", 10, lblLok, txtLok)
        ' "razlceni" gets no chLok, which is why txtLok_Validated skips that report.
        If sKojIzv <> "razlceni" Then
            DodPoleMe("prazen", 15, lblChLok, chLok)

        End If
        DodPoleMe(AltIm.NajdiOpcImeMaska("brand"), 17, lblBrand, lstBrand)
        NadoluTekMe(2)
        DodPoleMe("prazen", 15, lblChBrand, chBrand)

        ZavrsiNovBezGroup()

        ' Extra tabs depend on the report: "razlceni" and "ProdPoDob" get document types and
        ' article ranges (in opposite tab order), "nulaprod" gets customer divisions, and the rest
        ' get only document types.
        If KojIzv = "razlceni" Then

            NovTabEden("meni-TD", MojTabTipDokProd, MojTabCel)
            NovContainer(MojTabTipDokProd)
            NovBezGroup()

            DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)

            ZavrsiNovBezGroup()


            NovTabEden("meni-art", MojTabPodelba, MojTabCel)
            NovContainer(MojTabPodelba)
            NovBezGroup()

            DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
            DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
            ZavrsiNovBezGroup()

        ElseIf KojIzv = "nulaprod" Then

            NovTabEden("p-pod_kom", MojTabKPodelba, MojTabCel)
            NovContainer(MojTabKPodelba)
            NovBezGroup()
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba6"), 4, lblPod6, txtPod6, lblImePod6, 10)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba7"), 4, lblPod7, txtPod7, lblImePod7, 10)
            ZavrsiNovBezGroup()

        ElseIf KojIzv = "ProdPoDob" Then

            NovTabEden("meni-art", MojTabPodelba, MojTabCel)
            NovContainer(MojTabPodelba)
            NovBezGroup()

            DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
            DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
            ZavrsiNovBezGroup()

            NovTabEden("meni-TD", MojTabTipDokProd, MojTabCel)
            NovContainer(MojTabTipDokProd)
            NovBezGroup()

            DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)

            ZavrsiNovBezGroup()
        Else
            NovTabEden("meni-TD", MojTabTipDokProd, MojTabCel)
            NovContainer(MojTabTipDokProd)
            NovBezGroup()

            DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)

            ZavrsiNovBezGroup()

        End If
        ' The right-hand panel holds the option groups; chSoDanok is placed differently per
        ' report: in a plain block for "abc" and "ProdPoDob", inside the price group for
        ' "nulaprod", and on the main tab for "razlceni".
        NovContainer(pnlDesen)
        If KojIzv = "abc" Then
            NovGroupRadio(grboxKakov, pnlDesen, "opcii")
            DodPoleRadio("p-kratok", optKratok)
            DodPoleRadio("p-so_analiza", optSoAnaliza)
            DodPoleRadio("obrt_den_komint", optObrtDenKomint)
            DodPoleRadio("obrt_den_market", optObrtDenMarket)
            ZavrsiGroupRadio(190)
            NovGroupRadio(grboxZaliha, pnlDesen, "prazen")
            DodPoleRadio("tekzal", optTekZal)
            DodPoleRadio("zalnadat", optDatZal)
            ZavrsiGroupRadio(190)
            NovBezGroup()
            DodPoleMe("p-fix_sir_kol", 5, lblFixSir, txtFixSir)
            DodPoleMe("prazen", 20, lblChNegativna, chNegativna)

            DodPoleMe("prazen", 10, lblChSoDanok, chSoDanok)
            ZavrsiNovBezGroup()
        ElseIf KojIzv = "ProdPoDob" Then
            NovGroupRadio(grboxKakov, pnlDesen, "p-podr")
            DodPoleRadio("p-po_prod", optProd)
            DodPoleRadio("p-po_nab", optNab)
            ZavrsiGroupRadio(190)
            ' AktKratok in IzvrsiPrikaz follows optProd, and only this branch checks it, so every
            ' other report sends AktKratok = Ne.
            optProd.Checked = True
            NovBezGroup()
            DodPoleMe("prazen", 10, lblChSoDanok, chSoDanok)

            ZavrsiNovBezGroup()
        ElseIf KojIzv = "nulaprod" Then
            NovGroupRadio(grboxKojaCena, pnlDesen, "meni-cena")
            DodPoleRadio("p-katal_cena", optKatal)
            DodPoleRadio("prazen", optCenaNab)
            ' A price option is added only when its caption setting is non-empty; the control
            ' still exists otherwise, so IzvrsiPrikaz can test it either way.
            If TekParam.CenaNaslov1.ToString.Trim <> "" Then
                DodPoleRadio("prazen", optCenaNsl1)
            End If
            If TekParam.CenaNaslov2.ToString.Trim <> "" Then
                DodPoleRadio("prazen", optCenaNsl2)
            End If
            If TekParam.CenaNaslov3.ToString.Trim <> "" Then
                DodPoleRadio("prazen", optCenaNsl3)
            End If
            If TekParam.CenaNaslovSpe.ToString.Trim <> "" Then
                DodPoleRadio("prazen", optCenaSpe)
            End If


            DodPoleCheckBox("prazen", chSoDanok)

            ZavrsiGroupRadio(190)
            NovGroupRadio(grboxPrikaz, pnlDesen, "p-prikaz_po")
            DodPoleRadio("p-art", optArtikli)
            DodPoleRadio("Grupa", optGrupi)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("Podgrupa"), optPodg)
            DodPoleRadio("p-dob_od_katart", optDobKatart)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("brand"), optBrend)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("zbbrand"), optZBrend)
            ZavrsiGroupRadio(190)
            ' "p-art" is the default grouping, which IzvrsiPrikaz maps to GrupirajPo.PoNisto.
            optArtikli.Checked = True
            NovBezGroup()
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)
            DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
            DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komerc"), 6, lblPatnik, txtPat, lblImePat, 10)
            DodPoleOpisMe("zbbrand", 6, lblSifZbiren, txtSifZbiren, lblImeSifZbiren, 10)
            DodPoleOpisMe("prazen", 2, lblIstTek, txtIstTek, lblOpisIstTek, 10)
            ZavrsiNovBezGroup()
        ElseIf KojIzv = "razlceni" Then
            NovGroupRadio(grboxPrikaz, pnlDesen, "p-prikaz_po")
            DodPoleRadio("p-art", optArtikli)
            DodPoleRadio("Grupa", optGrupi)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("Podgrupa"), optPodg)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("p-komint_kto"), optDob)
            DodPoleRadio("p-dob_od_katart", optDobKatart)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("brand"), optBrend)
            ZavrsiGroupRadio(190)
            optArtikli.Checked = True

        ElseIf sKojIzv = "OptZalOrgEd" Then

            NovBezGroup()
            ' "OptZalOrgEd" gets an almost empty block on the right panel and no option groups.
            NadoluTekMe(0.01)
            ZavrsiNovBezGroup()

        End If
        ' Closes the current container after the last block.
        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        ' "10" is one of the two values IzvrsiPrikaz accepts, so the rounding check passes for
        ' every report unless the user changes the field.
        txtZaokr.Text = "10"
        txtDenZal.Text = "20"
        Me.ActiveControl = lstOrgEd
        chSite.Text = resTek.GetStrRob("p-check")
        lblch.Top = chSite.Top
        ' Setting the date fires txtDatOd_ValueChanged when the value changes, which unchecks
        ' chSite; checking chSite must therefore come after this line or the handler would undo
        ' it.
        txtDatOd.Value = PrvDatumGod(Now)
        If sKojIzv <> "abc" Then
            chSite.Checked = True
        End If
        chVklOProd.Text = resTek.GetStrRob("p-vkl_nulaprod")
        chVklOProd.Checked = True
        ' Same order as above for the purchase dates: this assignment can fire
        ' txtNabOd_ValueChanged, so chSiteNab is checked only afterwards.
        txtDatNabOd.Value = PrvDatumGod(Now)
        chSiteNab.Text = resTek.GetStrRob("p-check")
        chSiteNab.Checked = True

        lstOrgEd.PopolniLista("OrgEd")
        ' A "G" anywhere in PodrComboPoIme fills the group list in the ImePaSifra form, and a "P"
        ' does the same for subgroups; without the letter the list is filled the default way.
        If TekParam.PodrComboPoIme.IndexOf("G") >= 0 Then
            lstGrupa.PopolniLista("Grupi", OpstSifrovnik.KakovSifrovnikString.ImePaSifra)
        Else
            lstGrupa.PopolniLista("Grupi")
        End If
        If TekParam.PodrComboPoIme.IndexOf("P") >= 0 Then
            lstPGrupa.PopolniLista("Podgrupi", OpstSifrovnik.KakovSifrovnikString.ImePaSifra)
        Else
            lstPGrupa.PopolniLista("Podgrupi")
        End If
        lstBrand.PopolniLista("DrgPodel")

        lstOrgEd.Height = 100
        lstGrupa.Height = 100
        lstPGrupa.Height = 100
        lstBrand.Height = 100

        ' Each "p-kontra" box starts hidden and is revealed by its field's Validated handler only
        ' once that filter has a value.
        chOrged.Text = resTek.GetStrRob("p-kontra")
        chOrged.Visible = False
        optSoAnaliza.Checked = True
        optTekZal.Checked = True
        chNegativna.CheckState = CheckState.Checked
        chSoDanok.CheckState = CheckState.Checked
        chNegativna.Text = resTek.GetStrRob("p-neg_zaliha")
        chSoDanok.Text = resTek.GetStrRob("p-cena_so_danok")
        chGrupa.Text = resTek.GetStrRob("p-kontra")
        chPGrupa.Text = resTek.GetStrRob("p-kontra")
        chGrupa.Visible = False
        chPGrupa.Visible = False
        chBrand.Visible = False
        chKto.Visible = False
        chKto.Text = resTek.GetStrRob("p-kontra")
        chKtoArt.Visible = False
        chKtoArt.Text = resTek.GetStrRob("p-kontra")
        ' Appends to the caption already set, so the label reads its original text, a slash and
        ' the "p-art" text.
        lblDobArt.Text &= "/" & resTek.GetStrRob("p-art")
        chBrand.Text = resTek.GetStrRob("p-kontra")

        chLok.Visible = False
        chLok.Text = resTek.GetStrRob("p-kontra")

        lstTipDokProd.Height = 150
        lstTipDokProd.Width = 200
        ' Fills the document-type list through the named stored procedure with the values "1" and
        ' "3", then ticks the types listed in the TipDokProd setting.
        lstTipDokProd.PopLst1Od2Uslovi("sp_PodigniMatTipDok", "sifra_za", "1", "3")
        lstTipDokProd.CekirajOdLista(sTipDokProd)

        lblOpisDenaNazadZal.Text = resTek.GetStrRob("p-zalpred")
        ' Gives the label its first text here, because txtDatDo_ValueChanged only fires when the
        ' end date changes later.
        lblOpisDenaNazadZal.Text &= "  " & Format(txtDatDo.Value, "dd.MM.yyyy")
        ' The catalogue price is the default choice; when the user lacks the purchase-price
        ' privilege (ProvPrivKoncept returns "N") the first named price is chosen instead and both
        ' catalogue and purchase options are hidden.
        optKatal.Checked = True
        optCenaNsl1.Font = New Font(TekProm.fontTek, 10)
        optCenaNsl1.Text = TekParam.CenaNaslov1
        optCenaNsl2.Font = New Font(TekProm.fontTek, 10)
        optCenaNsl2.Text = TekParam.CenaNaslov2
        optCenaNsl3.Font = New Font(TekProm.fontTek, 10)
        optCenaNsl3.Text = TekParam.CenaNaslov3
        optCenaSpe.Font = New Font(TekProm.fontTek, 10)
        optCenaSpe.Text = TekParam.CenaNaslovSpe
        optCenaNab.Font = New Font(TekProm.fontTek, 10)
        optCenaNab.Text = resTek.GetStrRob("m-nabcena")

        If TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) = "N" Then
            optCenaNsl1.Checked = True
            optKatal.Visible = False
            optCenaNab.Visible = False
        End If

        lstObj.Height = 400
        ' Financial differences are included by default, except for "ProdPoDob" where the box is
        ' unchecked further down.
        chVklFinRazl.Checked = True
        chVklFinRazl.Text = resTek.GetStrRob("p-vkl_finrazl")
        chPrethBaza.Text = resTek.GetStrRob("p-preth_baza")
        chPrikRazl.Text = resTek.GetStrRob("m-razlika")
        chPrikRazl.Visible = False
        chGrupirajPodg.Text = resTek.GetStrRob("grupiraj_podgrupi")
        chGrupirajPodg.Visible = False

        ' Large default count, converted with Konv.ObjVoInt in IzvrsiPrikaz and passed to
        ' IzvKomerc.ABC as Kolku.
        txtKolku.Text = "100000"

        ' For "nulaprod" the shared date range is relabelled, because that report also has a
        ' separate purchase-date range.
        If sKojIzv = "nulaprod" Then
            lblDatOd.Text = resTek.GetStrRob("p-dat_prod")
        End If
        If KirLatGrPodg = "L" Then
            lstPGrupa.Font = New Font(TekProm.fontTekNum, 9, FontStyle.Regular)
            lstGrupa.Font = New Font(TekProm.fontTekNum, 9, FontStyle.Regular)
        End If

        txtIstTek.Text = "I"
        lblOpisIstTek.Text = resTek.GetStrRob("p-ist_tek")


        chDobOdKatart.Text = resTek.GetStrRob("p-dob_od_katart")
        ' Unless the setting is "S", the supplier-from-card option is forced on and hidden, so the
        ' user cannot switch it off.
        If Dob_Kat_Stavr <> "S" Then
            chDobOdKatart.Checked = True
            chDobOdKatart.Visible = False
        End If
        If sKojIzv = "ProdPoDob" Then
            chVklFinRazl.Checked = False
        End If

        ' Controls are renamed first and privilege filters set up last, after all defaults and
        ' visibility above are in place.
        IminjataPostavi()
        PostaviPrivFilt()

    End Sub

    ''' <summary>
    ''' Gives the listed controls fixed short Name values that stay the same whichever report kind
    ''' built the form.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtGOrgEd.Name = "tGOrgEd"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtLok.Name = "tLok"
        txtDatOd.Name = "dtDatOd"
        txtDatDo.Name = "dtDatDo"
        chOrged.Name = "cOrgEd"
        chVklOProd.Name = "cVklOProd"
        chPrethBaza.Name = "cPrethBaza"
        chSite.Name = "cSite"
        txtDatNabOd.Name = "dtDatNabOd"
        txtDatNabDo.Name = "dtDatNabDo"
        chSiteNab.Name = "cSiteNab"
        txtDenaNazadZal.Name = "tDenaNazadZal"
        txtKomint.Name = "tKomint"
        chSoDanok.Name = "cSoDanok"
        chVklFinRazl.Name = "cVklFinRazl"
        txtDob.Name = "tDob"
        txtDobArt.Name = "tDobArt"
        txtDrugo1.Name = "tDrugo1"
        txtDrugo2.Name = "tDrugo2"
        txtDrugo3.Name = "tDrugo3"
        txtDrugo4.Name = "tDrugo4"
        txtDrugo5.Name = "tDrugo5"
        optKratok.Name = "oKratok"
        optSoAnaliza.Name = "oSoAnaliza"
        optTekZal.Name = "oTekZal"
        optDatZal.Name = "oDatZal"
        optObrtDenKomint.Name = "oObrtDenKomint"
        optObrtDenMarket.Name = "oObrtDenMarket"
        txtFixSir.Name = "tFixSir"
        chNegativna.Name = "cNegativna"
        optProd.Name = "oProd"
        optNab.Name = "oNab"
        optArtikli.Name = "oArtikli"
        optGrupi.Name = "oGrupi"
        optPodg.Name = "oPodg"
        optDob.Name = "oDob"
        optDobKatart.Name = "oDobKatart"
        optZBrend.Name = "oZBrend"
        optBrend.Name = "oBrend"
        optKatal.Name = "oKatal"
        optCenaNab.Name = "oCenaNab"
        optCenaNsl1.Name = "oCenaNsl1"
        optCenaNsl2.Name = "oCenaNsl2"
        optCenaNsl3.Name = "oCenaNsl3"
        txtPod1.Name = "tPod1"
        txtPod2.Name = "tPod2"
        txtPod3.Name = "tPod3"
        txtPod4.Name = "tPod4"
        txtPod5.Name = "tPod5"
        txtPod6.Name = "tPod6"
        txtPod7.Name = "tPod7"
        txtPat.Name = "tPat"

        txtIstTek.Name = "tIstTek"

        lstTipDokProd.Name = "chlTipDokProd"
        lstOrgEd.Name = "chlOrgEd"
        txtDivizija.Name = "tDivizija"

    End Sub
    Protected Overrides Sub NaknPoPotv()
        ' Focus returns to the start date after confirmation.
        Me.ActiveControl = txtDatOd
    End Sub

    ''' <summary>
    ''' Form height comes from the base class's ZgolemenaVisina with a factor of 2.9.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function
    ''' <summary>
    ''' Niza is handed to DajOrgEdPrivil with the group code and the checked units, then stored in
    ''' SakamIzvZaOrgEd with IzvestajotESoOrgEd set; the method always returns True, so it never
    ''' stops the report.
    ''' </summary>
    Protected Overrides Function IzvrsiPredPrikaz() As Boolean

        Dim Niza() As String

        DajOrgEdPrivil(Niza, "", txtGOrgEd.Text, lstOrgEd.DajCekiraniPoNovo(), "", "", "")
        IzvestajotESoOrgEd = True
        SakamIzvZaOrgEd = Niza
        Return True

    End Function


    Protected Overrides Sub IzvrsiPrikaz()

        ' rez is always True, so each "x.Checked = rez" test below is the same as testing
        ' x.Checked.
        Dim rez As Boolean = True


        Dim OrgEd, DatOd, DatDo As String
        Dim DaliOrgEd As DaNe = DaNe.Ne
        Dim DaliBrand As DaNe = DaNe.Ne
        Dim DaliGrupa As DaNe = DaNe.Ne
        Dim DaliPGrupa As DaNe = DaNe.Ne
        Dim DaliKto As DaNe = DaNe.Ne
        Dim DaliKtoArt As DaNe = DaNe.Ne
        Dim DaliLok As DaNe = DaNe.Ne

        Dim Brand, Grupa, Podgrupa, Dob, KlAna As String
        ' DeviznaNPS is kept only if none of the price options tested later is checked.
        Dim KojaCena As KojaCena

        Dim SoDanokVoAnaliza As DaNe = DaNe.Da
        Dim PrethBaza As String = ""
        Dim TipDokProd As String = lstTipDokProd.DajCekiraniPoNovo()
        Dim NegVoDanocna As DaNe = DaNe.Da
        Dim FinRazl As DaNe = DaNe.Da
        Dim VklOProd As DaNe = DaNe.Ne
        Dim TekZal As DaNe = DaNe.Da
        Dim AktKratok As DaNe = DaNe.Da
        Dim Kolku As Integer
        Dim PrikRazl As DaNe = DaNe.Ne
        Dim DobOdKatartSamoimeParam As DaNe = DaNe.Ne
        Dim GrupirajPo As GrupirajPo
        Dim SakamPOdg As String = ""
        Dim GrupPod As String = ""

        KojaCena = KojaCena.DeviznaNPS
        GrupirajPo = GrupirajPo.PoNisto

        ' An empty selection or "0" means no particular object, so SakamPOdg stays empty; a
        ' selected code such as "12" is passed as is.
        If lstObj.SelektiranaSifra <> "" AndAlso lstObj.SelektiranaSifra <> "0" Then
            SakamPOdg = lstObj.SelektiranaSifra
        End If

        ' Only "0" or "10" (after trimming) are allowed; for example "5" shows the NeDozVrednost
        ' message and the report is not run.
        If txtZaokr.Text.Trim <> "0" AndAlso txtZaokr.Text.Trim <> "10" Then
            Msg.Por("NeDozVrednost", "vo pole zaokruzuvanje")
            Exit Sub
        End If

        ' KlAna selects the layout: for "abc" the first checked of the three special options wins
        ' and "crAbcILager" is the fallback; for "razlceni" three options share "crRazlCenaGrp"
        ' and differ only by GrupirajPo.
        If sKojIzv = "abc" Then
            If optKratok.Checked = rez Then
                KlAna = "crAbc"
            ElseIf optObrtDenKomint.Checked = rez Then
                KlAna = "crAbcObrDenKomint"
            ElseIf optObrtDenMarket.Checked = rez Then
                KlAna = "crAbcObrDenMarket"
            Else
                KlAna = "crAbcILager"
            End If

        ElseIf sKojIzv = "razlceni" Then
            If optArtikli.Checked = rez Then
                KlAna = "crRazlCena"
            ElseIf optGrupi.Checked = rez Then
                KlAna = "crGRazlCena"
            ElseIf optDobKatart.Checked = rez Then
                KlAna = "crRazlCenaGrp"
                GrupirajPo = GrupirajPo.PoKomint
            ElseIf optDob.Checked = rez Then
                KlAna = "crRazlCenaGrp"
                GrupirajPo = GrupirajPo.PoKomintStavr
            ElseIf optBrend.Checked = rez Then
                KlAna = "crRazlCenaGrp"
                GrupirajPo = GrupirajPo.PoBrand
            Else
                KlAna = "crPGRazlCena"
            End If
        ElseIf sKojIzv = "nulaprod" Then
            ' "nulaprod" sets no layout name here (its call passes "") and picks only the
            ' grouping; with "p-art" selected it stays PoNisto.
            If optGrupi.Checked = rez Then
                GrupirajPo = GrupirajPo.PoGrupa
            ElseIf optPodg.Checked = rez Then
                GrupirajPo = GrupirajPo.PoPodgrupa
            ElseIf optBrend.Checked = rez Then
                GrupirajPo = GrupirajPo.PoBrand
            ElseIf optZBrend.Checked = rez Then
                GrupirajPo = GrupirajPo.PoZBrend
            ElseIf optDobKatart.Checked = rez Then
                GrupirajPo = GrupirajPo.PoKomint
            Else
                GrupirajPo = GrupirajPo.PoNisto
            End If

        End If

        ' When the "all dates" box is ticked, DatOd and DatDo are never assigned and go to the
        ' report as Nothing; the same holds for the purchase dates with chSiteNab.
        If chSite.Checked = False Then
            DatOd = Convert.ToString(txtDatOd.Value)
            DatDo = Convert.ToString(txtDatDo.Value)
        End If
        Dim DatDoNab, DatOdNab As String
        If chSiteNab.Checked = False Then
            DatOdNab = Convert.ToString(txtDatNabOd.Value)
            DatDoNab = Convert.ToString(txtDatNabDo.Value)
        End If

        ' A non-empty group code takes precedence over the unit list; the group's units are used
        ' only when Podigni loads an existing group, otherwise OrgEd keeps no value.
        If txtGOrgEd.Text.Trim <> "" Then
            Dim Org As New BazaGrOrg
            Dim Gr As BazaGrOrg = Org
            Dim Greski As Greski
            If Gr.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, Greski) = rez Then
                OrgEd = Gr.DajNizaOrgEd
            End If
        Else
            OrgEd = lstOrgEd.DajCekirani()
        End If

        If chOrged.CheckState = CheckState.Checked Then
            DaliOrgEd = DaNe.Da
        End If

        ' Groups and subgroups are read in quoted form, while brands and document types are read
        ' with DajCekiraniPoNovo; each flag is Da only when its "p-kontra" box is ticked.
        Grupa = lstGrupa.DajCekiraniSoNavodnici
        If chGrupa.Checked = rez Then
            DaliGrupa = DaNe.Da
        End If
        Podgrupa = lstPGrupa.DajCekiraniSoNavodnici
        If chPGrupa.Checked = rez Then
            DaliPGrupa = DaNe.Da
        End If
        Dob = txtDob.Text.Trim
        If chKto.Checked = rez Then
            DaliKto = DaNe.Da
        End If
        If chKtoArt.Checked = rez Then
            DaliKtoArt = DaNe.Da
        End If
        Brand = lstBrand.DajCekiraniPoNovo()
        If chBrand.Checked = rez Then
            DaliBrand = DaNe.Da
        End If
        If chLok.Checked = rez Then
            DaliLok = DaNe.Da
        End If

        ' These flags start as Da and are turned to Ne when the box is clear, the opposite of the
        ' Ne-by-default flags above.
        If chSoDanok.Checked = False Then
            SoDanokVoAnaliza = DaNe.Ne
        End If

        If chNegativna.Checked = False Then
            NegVoDanocna = DaNe.Ne
        End If
        If chVklOProd.Checked = rez Then
            VklOProd = DaNe.Da
        End If
        ' TekZal is Ne whenever the current-stock option is not the one chosen, i.e. when the
        ' dated-stock option is selected.
        If optTekZal.Checked = False Then
            TekZal = DaNe.Ne
        End If
        If optProd.Checked = False Then
            AktKratok = DaNe.Ne
        End If
        If chVklFinRazl.Checked = False Then
            FinRazl = DaNe.Ne
        End If
        ' The local PrethBaza hides the field of the same name, so Me.PrethBaza is needed to read
        ' the configured value.
        If chPrethBaza.Checked = rez Then
            PrethBaza = Me.PrethBaza
        End If
        If chPrikRazl.Checked = rez Then
            PrikRazl = DaNe.Da
        End If

        Kolku = Konv.ObjVoInt(txtKolku.Text)

        If chDobOdKatart.Checked = rez Then
            DobOdKatartSamoimeParam = DaNe.Da
        End If
        ' The first checked price option in this order decides KojaCena; each maps to its own
        ' KojaCena member.
        If optCenaNab.Checked = rez Then
            KojaCena = KojaCena.NabCena
        ElseIf optKatal.Checked = rez Then
            KojaCena = KojaCena.Kataloska
        ElseIf optCenaNsl1.Checked = rez Then
            KojaCena = KojaCena.DogCena
        ElseIf optCenaNsl2.Checked = rez Then
            KojaCena = KojaCena.MalCena
        ElseIf optCenaNsl3.Checked = rez Then
            KojaCena = KojaCena.GotCena
        ElseIf optCenaSpe.Checked = rez Then
            KojaCena = KojaCena.SpeCena
        End If


        ' "P" is sent only when the last box in the chain chPrethBaza → chPrikRazl →
        ' chGrupirajPodg is ticked, which the CheckedChanged handlers allow only when both earlier
        ' ones are.
        If chGrupirajPodg.Checked Then
            GrupPod = "P"
        End If

        ' Each report kind calls IzvKomerc.ABC with the same long positional list but fills
        ' different slots; blanks and DaNe.Ne stand where that report has no field, so keeping
        ' argument order is essential when editing.
        If sKojIzv = "abc" Then

            IzvKomerc.ABC(KadeIzv, OrgEd, DaliOrgEd, DatOd, DatDo, Podgrupa, DaliPGrupa, Grupa, DaliGrupa, Dob, DaliKto, Brand, DaliBrand, txtLok.Text.Trim(), DaliLok, SoDanokVoAnaliza, NegVoDanocna, TekZal, sKojIzv, KlAna, AktKratok, KojaCena, Kolku, txtFixSir.Text, 0, TipDokProd, "", DaliKtoArt, VklOProd, "", "", DaNe.Ne, "", "", "", "", "", "", "", PrethBaza, DaNe.Ne, "", "", "", "", "", "", "", "", "", "", "", GrupirajPo, "", DobOdKatartSamoimeParam, "", Konv.ObjVoDec(txtDenZal.Text), Konv.ObjVoDec(txtZaokr.Text), "", "")
        ElseIf sKojIzv = "razlceni" Then

            ' In the slots where the "abc" call passes txtDenZal and txtZaokr, this call and the
            ' next two pass the fixed values 20 and 0.
            IzvKomerc.ABC(KadeIzv, OrgEd, DaliOrgEd, DatOd, DatDo, Podgrupa, DaliPGrupa, Grupa, DaliGrupa, Dob, DaliKto, Brand, DaliBrand, txtLok.Text.Trim(), DaliLok, SoDanokVoAnaliza, NegVoDanocna, TekZal, sKojIzv, KlAna, AktKratok, KojaCena, Kolku, txtFixSir.Text, 0, TipDokProd, "", DaliKtoArt, DaNe.Ne, txtKomint.Text, SakamPOdg, FinRazl, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, "", "", "", PrikRazl, "", "", "", "", "", "", "", "", "", txtArtOd.Text, txtArtDo.Text, GrupirajPo, "", DaNe.Nisto, "", 20, 0, "", "")

        ElseIf sKojIzv = "nulaprod" Then

            ' The only call that passes the days-back value, the second supplier, the
            ' purchase-date range, the customer divisions, the divisional and summary-brand codes.
            IzvKomerc.ABC(KadeIzv, OrgEd, DaliOrgEd, DatOd, DatDo, Podgrupa, DaliPGrupa, Grupa, DaliGrupa, Dob, DaliKto, Brand, DaliBrand, txtLok.Text.Trim, DaliLok, SoDanokVoAnaliza, NegVoDanocna, TekZal, sKojIzv, "", AktKratok, KojaCena, Kolku, txtFixSir.Text, Konv.ObjVoInt(txtDenaNazadZal.Text), TipDokProd, txtDobArt.Text, DaliKtoArt, DaNe.Ne, txtKomint.Text, SakamPOdg, DaNe.Ne, "", "", "", "", "", DatOdNab, DatDoNab, "", PrikRazl, txtPod1.Text, txtPod2.Text, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtPod6.Text, txtPod7.Text, txtPat.Text, txtIstTek.Text, txtArtOd.Text, txtArtDo.Text, GrupirajPo, "", DaNe.Nisto, txtDivizija.Text, 20, 0, "", txtSifZbiren.Text.Trim)

        ElseIf sKojIzv = "ProdPoDob" Then

            IzvKomerc.ABC(KadeIzv, OrgEd, DaliOrgEd, DatOd, DatDo, Podgrupa, DaliPGrupa, Grupa, DaliGrupa, Dob, DaliKto, Brand, DaliBrand, txtLok.Text.Trim(), DaliLok, SoDanokVoAnaliza, NegVoDanocna, TekZal, sKojIzv, "", AktKratok, KojaCena, Kolku, txtFixSir.Text, 0, TipDokProd, "", DaliKtoArt, DaNe.Ne, "", "", FinRazl, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, "", "", PrethBaza, PrikRazl, "", "", "", "", "", "", "", "", "", txtArtOd.Text, txtArtDo.Text, GrupirajPo, "", DobOdKatartSamoimeParam, "", 20, 0, GrupPod, "")

        ElseIf sKojIzv = "OptZalOrgEd" Then

            ' This report uses a separate routine that takes only the shared filters and the
            ' document types.
            IzvKomerc.OptZalOrgEd(KadeIzv, OrgEd, DaliOrgEd, DatOd, DatDo, Podgrupa, DaliPGrupa, Grupa, DaliGrupa, Dob, DaliKto, Brand, DaliBrand, txtLok.Text.Trim(), DaliLok, SoDanokVoAnaliza, TipDokProd)
        End If

    End Sub

    Private Sub lstOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOrgEd.Validated
        ' Shows chOrged, unchecked, when any unit is ticked and hides it otherwise; ticking a unit
        ' also clears the group code so only one source of units remains.
        Proveri(lstOrgEd, chOrged)
        If lstOrgEd.DaliECekirano = True Then
            txtGOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        ' A group code clears all ticked units and shows chOrged unchecked; with the code empty
        ' the box is shown only if units are still ticked.
        If txtGOrgEd.Text.Trim <> "" Then
            lstOrgEd.Decekiraj()
            chOrged.Checked = False
            chOrged.Visible = True
        Else
            chOrged.Visible = lstOrgEd.DaliECekirano
        End If
    End Sub


    Private Sub lstGrupa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstGrupa.Validated
        Proveri(lstGrupa, chGrupa)
    End Sub
    Private Sub lstPGrupa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstPGrupa.Validated
        Proveri(lstPGrupa, chPGrupa)
    End Sub
    Private Sub lstBrand_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstBrand.Validated
        Proveri(lstBrand, chBrand)
    End Sub

    ''' <summary>
    ''' Shared rule for the list filters: when the list has any checked entry the companion box is
    ''' reset to unchecked and shown, otherwise hidden; returns whether the list had a checked
    ''' entry.
    ''' </summary>
    Private Function Proveri(ByVal lst As OpstChkListBox, ByVal ch As OpstCheckBox) As Boolean
        Dim rez As Boolean = True
        If lst.DaliECekirano = rez Then
            ch.Checked = False
            ch.Visible = True
            Return True
        Else
            ch.Visible = False
            Return False
        End If
    End Function

    Private Sub txtLok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLok.Validated
        ' Skipped for "razlceni" because that report never draws chLok.
        If sKojIzv <> "razlceni" Then
            If txtLok.Text.Trim <> "" Then
                chLok.CheckState = CheckState.Unchecked
                chLok.Visible = True
            Else
                chLok.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Any new supplier code resets chKto to unchecked, so a previous inversion does not silently
    ''' carry over to the new value.
    ''' </summary>
    Private Sub txtDob_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDob.Validated
        If txtDob.Text.Trim <> "" Then
            chKto.CheckState = CheckState.Unchecked
            chKto.Visible = True
        Else
            chKto.Visible = False
        End If
    End Sub
    Private Sub txtDobart_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDobArt.Validated
        If txtDobArt.Text.Trim <> "" Then
            chKtoArt.CheckState = CheckState.Unchecked
            chKtoArt.Visible = True
        Else
            chKtoArt.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Choosing a start date means the user wants a range, so the "all dates" box is cleared.
    ''' </summary>
    Private Sub txtDatOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatOd.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub
    Private Sub txtDatDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
        ' Keeps the days-back description showing the current end date in dd.MM.yyyy form.
        lblOpisDenaNazadZal.Text = resTek.GetStrRob("p-zalpred")
        lblOpisDenaNazadZal.Text &= "  " & Format(txtDatDo.Value, "dd.MM.yyyy")
    End Sub
    Private Sub txtNabOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNabDo.ValueChanged, txtDatNabOd.ValueChanged
        ' Handles both purchase dates: changing either clears the "all purchase dates" box.
        chSiteNab.Checked = False
    End Sub

    Private Sub txtKomint_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKomint.Validated

        Dim Sifra As String
        Sifra = txtKomint.Text.Trim
        ' The object list is always cleared first, so an empty or changed customer code never
        ' leaves objects of the previous customer selectable.
        lstObj.BrisiCelaLista()
        If Sifra <> "" Then
            UnvKomObj.KomObjZemi(Sifra, lstObj)
        End If
    End Sub
    ''' <summary>
    ''' Choosing any of the named prices unchecks and hides the tax box, so SoDanokVoAnaliza becomes
    ''' Ne for those prices.
    ''' </summary>
    Private Sub optCenaNsl1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optCenaNsl1.CheckedChanged
        Dim rez As Boolean = True
        If optCenaNsl1.Checked = rez Then
            chSoDanok.Checked = False
            chSoDanok.Visible = False
        End If
    End Sub

    Private Sub optCenaNsl2_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optCenaNsl2.CheckedChanged
        Dim rez As Boolean = True
        If optCenaNsl2.Checked = rez Then
            chSoDanok.Checked = False
            chSoDanok.Visible = False
        End If
    End Sub

    Private Sub optCenaNsl3_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optCenaNsl3.CheckedChanged
        Dim rez As Boolean = True
        If optCenaNsl3.Checked = rez Then
            chSoDanok.Checked = False
            chSoDanok.Visible = False
        End If
    End Sub

    Private Sub optCenaSpe_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optCenaSpe.CheckedChanged
        Dim rez As Boolean = True
        If optCenaSpe.Checked = rez Then
            chSoDanok.Checked = False
            chSoDanok.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' The purchase and catalogue prices show the tax box again but do not re-check it; after
    ''' switching from a named price it stays unchecked until the user ticks it.
    ''' </summary>
    Private Sub optCenaNab_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optCenaNab.CheckedChanged
        Dim rez As Boolean = True
        If optCenaNab.Checked = rez Then
            chSoDanok.Visible = True
        End If
    End Sub

    Private Sub optKatal_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optKatal.CheckedChanged
        Dim rez As Boolean = True
        If optKatal.Checked = rez Then
            chSoDanok.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' Clearing the previous-database box also clears and hides chPrikRazl, which in turn hides and
    ''' clears chGrupirajPodg through its own handler.
    ''' </summary>
    Private Sub chPrethBaza_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPrethBaza.CheckedChanged
        If chPrethBaza.Checked Then
            chPrikRazl.Visible = True
        Else
            chPrikRazl.Checked = False
            chPrikRazl.Visible = False
        End If
    End Sub
    Private Sub chPrikRazl_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPrikRazl.CheckedChanged
        If chPrikRazl.Checked Then
            chGrupirajPodg.Visible = True
        Else
            chGrupirajPodg.Checked = False
            chGrupirajPodg.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' The turnover-days options hide the stock group and clear and hide the negative-stock box, so
    ''' NegVoDanocna becomes Ne; deselecting shows the box again without re-checking it.
    ''' </summary>
    Private Sub optObrtDenKomint_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optObrtDenKomint.CheckedChanged
        Dim rez As Boolean = True
        grboxZaliha.Visible = Not optObrtDenKomint.Checked
        If optObrtDenKomint.Checked = rez Then
            chNegativna.Checked = False
        End If
        chNegativna.Visible = Not optObrtDenKomint.Checked
    End Sub

    Private Sub optObrtDenMarket_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optObrtDenMarket.CheckedChanged
        Dim rez As Boolean = True
        grboxZaliha.Visible = Not optObrtDenMarket.Checked
        If optObrtDenMarket.Checked = rez Then
            chNegativna.Checked = False
        End If
        chNegativna.Visible = Not optObrtDenMarket.Checked
    End Sub


#Region "Privilegii"

    ''' <summary>
    ''' Links the article and customer division fields and the supplier field to their privilege
    ''' names before the form is handed to RazresiPrivil with the current AktMoznost.
    ''' </summary>
    Private Sub PostaviPrivFilt()
        Me.txtDrugo1.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt1
        Me.txtDrugo2.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt2
        Me.txtDrugo3.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt3
        Me.txtDrugo4.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt4
        Me.txtDrugo5.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt5


        Me.txtPod1.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup1
        Me.txtPod2.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup2
        Me.txtPod3.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup3
        Me.txtPod4.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup4
        Me.txtPod5.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup5
        Me.txtPod6.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup6
        Me.txtPod7.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup7


        Me.txtDob.PrivFiltIme = PrivFilt.IminjaPrivil.Kto

        cPrivFilt = New PrivFilt
        cPrivFilt.RazresiPrivil(Me, Me.AktMoznost)

    End Sub
#End Region

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Re-ticks the remembered units on every repaint, before the base painting runs.
        lstOrgEd.CekirajPoZapameteno()
        MyBase.OnPaint(e)
    End Sub


    ''' <summary>
    ''' Holds the report key that every layout, default and dispatch decision in this form branches
    ''' on.
    ''' </summary>
    Private sKojIzv As String
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

End Class
