' Builds a filter form for an order-preparation report and turns its entries into one call to
' IzvKomerc.PodgNarac. NacrtajEkran lays out tabs, groups and fields through base-form helpers,
' then DrugoLoad fills the lists, sets defaults and captions, and renames controls. IzvrsiPrikaz
' reads every control into local values, replacing defaults only where a control says so, and
' passes them on positionally. The Validated handlers keep competing inputs apart: a single
' org-unit code, a group code and the org-unit list, and typed versus listed customer types. The
' same country-and-parallel-database test gates the optional group in layout, load and run.
Imports WTrgP.DatVre
Imports WTrgP.UnvFunkcii
Partial Class PodgKomercijalisti

    ''' <summary>
    ''' Read once when the form is built; DrugoLoad compares it with one fixed firm value to
    ''' pre-check chRazbij.
    ''' </summary>
    Private KojaFirma As String = TekParam.KojaFirma
    ''' <summary>
    ''' Combined with TekParam.Drzava = "BH", a non-blank value decides in three places whether
    ''' txtParalBaza and chkProdZal are placed, filled and read, so the three tests must stay
    ''' identical.
    ''' </summary>
    Private ParalBaza As String = TekParam.ZemiStr("Paralelna_Baza")

    ''' <summary>
    ''' Hands AktMoznost to the base form; InitializeComponent runs after MyBase.New, as the
    ''' designer requires.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return "PODGOTOVKA NA NARA^KI"
    End Function

    Protected Overrides Function ImeInterno() As String
        ' Prefixed with ImeNaUserot, so the returned name differs per user value.
        Return ImeNaUserot & "PodgNaracki"
    End Function

    Protected Overrides Function PregledKadeDef() As String
        Return "G"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        ' Passes the menu key, sizes and the numeric font used again for lstPodr in PopolniListi.
        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        ' Fixed tab height of 385 for every tab created below.
        NovTabCelAnchorGore(MojTabCel, 385)
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)

        NovGroup(grboxSelect, MojTabOsnoven, "prazen")
        ' Single org-unit code; when filled it outranks both the group code and the org-unit list
        ' in IzvrsiPrikaz.
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

        ' Date pair on one row: txtDo is placed to the right of lblOd, and its value travels as
        ' Ceni.
        DodPole("m-datdok", 8, lblOd, txtOd)
        DodPoleDesnoTxt(1, 8, lblOd, txtDo)

        ' When checked, IzvrsiPrikaz sends both dates as empty strings; editing either date
        ' unchecks it again.
        DodPole("prazen", 10, lblch, chSite)

        ' Second period, shown and sent only while optStandard is checked.
        DodPole("p-tek_period", 8, lblProdOd, txtProdOd)
        DodPoleDesnoTxt(1, 8, lblProdOd, txtProdDo)

        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-komint_kto"), 6, lblKom, txtKom, lblImeKom, 10)

        ' Code range; leaving txtSifraOd with a value copies it into txtSifraDo, so one code gives
        ' a one-code range.
        DodPole("meni-komint", 6, lblSifra, txtSifraOd)
        DodPoleDesnoTxt(1, 6, lblSifra, txtSifraDo)
        ' The label is passed as both caption and field; DrugoLoad later aligns it under lblSifra.
        DodPole("prazen", 30, lblImeSifraOd, lblImeSifraOd)

        ZavrsiGroup(390)

        ' optKup is the default; checking optObj switches KomintKtoObj to Objekt at run time.
        NovGroupRadio(grboxKupObj, MojTabOsnoven, "prazen")
        DodPoleRadio("qwe", optKup)
        DodPoleRadio("qwe", optObj)
        ZavrsiGroupRadio(190)
        optKup.Checked = True

        ' Four report kinds; IzvrsiPrikaz maps them to KakovReport, with optStandard as the
        ' fallback.
        NovGroupRadio(grboxOpt2, MojTabOsnoven, "prazen")
        DodPoleRadio("p-standard", optStandard)
        DodPoleRadio("p-skraten", optKratok)
        DodPoleRadio("p-odj", optOdjava)
        DodPoleRadio("p-prik_dobav", optPrikDobav)
        ZavrsiGroupRadio(190)

        NovTabEden("meni-zal_po_oe", MojTabPrv, MojTabCel)
        NovContainer(MojTabPrv)

        NovGroup(grboxTekZal, MojTabPrv, "meni-OE")
        DodPoleOpis("prazen", 6, lblOrgEd1, txtOrgEd1, lblImeOrgEd1, 10)
        DodPoleOpis("prazen", 6, lblOrgEd2, txtOrgEd2, lblImeOrgEd2, 10)
        DodPoleOpis("prazen", 6, lblOrgEd3, txtOrgEd3, lblImeOrgEd3, 10)
        ZavrsiGroup(390)

        ' Optional group exists only in this case, so any code touching txtParalBaza or chkProdZal
        ' must repeat this test.
        If TekParam.Drzava = "BH" AndAlso ParalBaza.Trim <> "" Then
            NovGroup(grboxBaza2, MojTabPrv, "p-par_baza")
            DodPole("p-par_baza", 10, lblParalBaza, txtParalBaza)
            NadoluTekMe(0.5F)
            DodPoleCheckBox("p-prod-i-zal", chkProdZal)
            NadoluTekMe(1.5F)
            ZavrsiGroup(390)
        End If

        NovTabEden("p-dr_filtri", MojTabVtor, MojTabCel)
        NovContainer(MojTabVtor)
        NovBezGroup()

        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
        DodPoleOpisMe("zbbrand", 6, lblSifZbiren, txtSifZbiren, lblImeSifZbiren, 10)

        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleOpisMe("prazen", 4, lblSifraTip, txtSifraTip, lblImeSifraTip, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)

        DodPoleMe("Lokacija", 10, lblLok, txtLok)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)

        ZavrsiNovBezGroup()

        ' Five division fields, passed as txtPod1 to txtPod5; only the first two are trimmed
        ' before the call.
        NovTabEden("podelba", MojTabPodelba, MojTabCel)
        NovContainer(MojTabPodelba)
        NovBezGroup()

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)

        ZavrsiNovBezGroup()


        ' Seven article-division fields, passed untrimmed as txtDrugo1 to txtDrugo7.
        NovTabEden("p-pod_art", MojTabPodelbaArt, MojTabCel)
        NovContainer(MojTabPodelbaArt)
        NovBezGroup()

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art6"), 4, lblDr6, txtDrugo6, lblImeDr6, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art7"), 4, lblDr7, txtDrugo7, lblImeDr7, 15)

        ZavrsiNovBezGroup()


        NovContainer(pnlDesen)
        ' Grouping choice; IzvrsiPrikaz maps the checked option to GrupirajPo and falls back to
        ' PoNisto.
        NovGroupRadio(grboxOpt, pnlDesen, "p-group_by")
        DodPoleRadio("p-ne", optPoNisto)
        DodPoleRadio(AltIm.NajdiOpcImeMaska("p-komint_kto"), optPoKomint)
        DodPoleRadio(AltIm.NajdiOpcImeMaska("brand"), optPoBrand)
        DodPoleRadio("Grupa", optPoGrupa)
        DodPoleRadio("Podgrupa", optPoPodgrupa)
        ZavrsiGroupRadio(190)

        NovBezGroup()
        NadoluTekMe(0.01F)
        ' Checked org units are used only when both txtOrgEd and txtGOrgEd are blank.
        DodPoleMe("p-OE", 10, lblLstOE, lstOrgEd)

        NadoluTekMe(2)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 10, lblTipKup1, lstTipKup)

        NadoluTekMe(2)
        DodPoleMe("m-region", 12, lblReg, lstReg)

        NadoluTekMe(2)
        ' Sort-order list, filled by PopolniListi during DrugoLoad.
        DodPoleMe("p-podr", 12, lblPodr, lstPodr)

        DodPoleMe("prazen", 15, lblRazbij, chRazbij)
        DodPoleMe("prazen", 15, lblPrikIskl, chPrikIskl)
        DodPoleMe("prazen", 17, lblArtSoProm, chArtSoProm)
        DodPoleMe("prazen", 18, lblPrikOptZal, chPrikOptZal)
        DodPoleMe("prazen", 18, lblSiteArt, chSiteArt)

        ZavrsiNovBezGroup()

        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        optKup.Text = resTek.GetStrRob("m-kupuvac")
        optObj.Text = resTek.GetStrRob("m-obj")
        chSite.Text = resTek.GetStrRob("p-check")

        ' If the current year is Y, txtOd becomes the first day of year Y−1.
        txtOd.Value = PrvDatumGod(DateAdd(DateInterval.Year, -1, Now))

        ' PopolniListi must run first: until its DataSource is set, lstPodr has no row 5 to
        ' select. Row 5 is the stock entry, the sixth of seven.
        PopolniListi()
        lstPodr.SetSelected(5, True)
        With lstPodr
            .Height += 5
        End With

        ' The org-unit, customer-type and region lists are sized the same way and then filled from
        ' their own sources.
        lstOrgEd.Height = 80
        lstOrgEd.Width = 200
        lstOrgEd.PopolniLista("OrgEd")

        lstTipKup.Height = 80
        lstTipKup.Width = 200
        lstTipKup.PopolniLista("Gtipkup")

        If KojaFirma = "WELBEVIO" Then chRazbij.Checked = True
        chRazbij.Text = resTek.GetStrRob("p-razbij")
        chPrikIskl.Text = resTek.GetStrRob("p-prikiskl")

        grboxTekZal.Text = UCase(grboxTekZal.Text)

        ' grboxKoiCeni is placed to the right of grboxKupObj and top-aligned with it.
        grboxKoiCeni.Top = grboxKupObj.Top
        grboxKoiCeni.Left = grboxKupObj.Left + grboxKupObj.Width + 10

        lblImeSifraOd.Left = lblSifra.Left

        lstReg.Height = 80
        lstReg.Width = 200
        lstReg.PopolniLista("Gregion")
        PostaviDefSifBrand(txtBrandOd)

        optPoNisto.Checked = True
        ' Moves txtProdOd back to the first day of its own month.
        txtProdOd.Value = PrvDatumMesec(txtProdOd.Value)
        optStandard.Checked = True

        ' grboxOpt2 takes the same slot beside grboxKupObj.
        grboxOpt2.Left = grboxKupObj.Left + grboxKupObj.Width + 10
        grboxOpt2.Top = grboxKupObj.Top

        chArtSoProm.Text = resTek.GetStrRob("p-art_sopromet")
        chPrikOptZal.Text = resTek.GetStrRob("p-prik_optzal")
        chSiteArt.Text = resTek.GetStrRob("p-site_art")

        ' The parallel-database name is shown read-only, so the value sent is always the
        ' configured one.
        If TekParam.Drzava = "BH" AndAlso ParalBaza.Trim <> "" Then
            txtParalBaza.Text = ParalBaza
            txtParalBaza.Enabled = False
            Me.chkProdZal.Left += 165
        End If

        ' Runs last, after every control has been created and captioned.
        IminjataPostavi()

    End Sub

    ''' <summary>
    ''' Sets each control's Name to a short fixed string. Handles clauses bind to the fields, not to
    ''' Name, so event wiring is unaffected.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtOrgEd1.Name = "tOrgEd1"
        txtOrgEd2.Name = "tOrgEd2"
        txtOrgEd3.Name = "tOrgEd3"
        txtGOrgEd.Name = "tGOrgEd"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtPodg.Name = "tPodg"
        txtGr.Name = "tGr"
        txtKom.Name = "tKom"
        txtLok.Name = "tLok"
        txtSifZbiren.Name = "tSifZbiren"
        chRazbij.Name = "cRazbij"
        lstPodr.Name = "olbPodr"
        txtTipKup.Name = "tTipKup"
        optKup.Name = "oKup"
        optObj.Name = "oObjekt"
        txtSifraOd.Name = "tSifraOd"
        txtSifraDo.Name = "tSifraDo"
        txtPod1.Name = "tPod1"
        txtPod2.Name = "tPod2"
        txtPod3.Name = "tPod3"
        txtPod4.Name = "tPod4"
        txtPod5.Name = "tPod5"
        txtSifraTip.Name = "tSifraTip"
        optPoNisto.Name = "oPoNisto"
        optPoKomint.Name = "oPoKomint"
        optPoBrand.Name = "opoBrand"
        optPoGrupa.Name = "oGrupa"
        optPoPodgrupa.Name = "oPodgrupa"
        optStandard.Name = "oStandard"
        optKratok.Name = "oKratok"
        optPrikDobav.Name = "oPrikDobav"
        chPrikIskl.Name = "cPrikIskl"
        chArtSoProm.Name = "cArtSoProm"
        chPrikOptZal.Name = "cPrikOptZal"
        txtDivizija.Name = "tDivizija"
        txtDrugo1.Name = "tDrugo1"
        txtDrugo2.Name = "tDrugo2"
        txtDrugo3.Name = "tDrugo3"
        txtDrugo4.Name = "tDrugo4"
        txtDrugo5.Name = "tDrugo5"
        txtDrugo6.Name = "tDrugo6"
        txtDrugo7.Name = "tDrugo7"

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' Form height comes from the base helper with factor 2.8.
        Return ZgolemenaVisina(2.8F)
    End Function

    Protected Overrides Sub NaknPoPotv()
        ' After confirmation, focus returns to the first filter field.
        Me.ActiveControl = Me.txtOrgEd
    End Sub

    ''' <summary>
    ''' The seven entries all carry an empty value code, so each sort order is known only by its
    ''' position. IzvrsiPrikaz maps positions 0 to 6 in this same order to PodreduvanjeKomerc, so
    ''' reordering the Adds changes which sort is sent.
    ''' </summary>
    Private Sub PopolniListi()
        Dim ArrList As New ArrayList()

        lstPodr.Font = New System.Drawing.Font(TekProm.fontTekNum, 9)
        With ArrList
            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-azbucen"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-br_izl"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-kolicina"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("sto"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-zaliha"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-brojnost"), ""))
        End With

        With lstPodr
            .DataSource = ArrList
            ' Both names must match properties of ArrListBox for the binding to show text.
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    ''' <summary>
    ''' Starts from defaults and overrides each value only when its control differs, then makes a
    ''' single call.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()

        Dim Od As String = ""
        Dim Ceni As String = ""
        Dim BrandOd As String
        Dim BrandDo As String
        Dim SifGOrgEd As String
        Dim Grupo As GrupirajPo
        Dim SoOstatok As DaNe
        Dim TekzRegion As String
        Dim detSt As KakovReport
        Dim PrikPorackiSoDobav As DaNe
        Dim ArtSoProm As DaNe
        Dim PrikSoBrand As DaNe
        Dim PrikOptZal As DaNe
        Dim PrikProdZal As DaNe
        Dim RazniSifri As DaNe
        Dim ProdOd As String = ""
        Dim ProdDo As String
        Dim SlikiNavodnici As String
        Dim proccKomint As PodreduvanjeKomerc
        Dim ImeParalBaza As String
        Dim ImePodBaza As String
        Dim NivoOE As String
        Dim GOrgEd As String
        Dim TIsOrgEd As String
        Dim KomintKtoObj As KomintObjekt
        Dim Greski As Greski

        ProdDo = ""
        KomintKtoObj = KomintObjekt.Komintent
        BrandOd = ""
        BrandDo = ""
        RazniSifri = DaNe.Da
        ' Region list is read before any other control is inspected.
        TekzRegion = lstReg.DajCekiraniPoNovo

        Grupo = GrupirajPo.PoNisto
        SoOstatok = DaNe.Ne
        detSt = KakovReport.Standarden
        PrikPorackiSoDobav = DaNe.Da
        ArtSoProm = DaNe.Ne
        PrikOptZal = DaNe.Da
        PrikProdZal = DaNe.Ne
        ImeParalBaza = ""
        ImePodBaza = ""


        ' Precedence for the org-unit filter: typed code, then group code, then the checked list.
        If txtOrgEd.Text.Trim <> "" Then
            NivoOE = txtOrgEd.Text.Trim
            GOrgEd = ""
        ElseIf txtGOrgEd.Text.Trim <> "" And txtOrgEd.Text.Trim = "" Then
            Dim GrOEd As BazaGrOrg = New BazaGrOrg
            ' The group is loaded as an existing record; only on success does GOrgEd get the
            ' group's org-unit list, otherwise it stays Nothing.
            If GrOEd.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, Greski) = True Then GOrgEd = GrOEd.DajNizaOrgEd
            ' Caption sent with the group, for example code "05" and name "North" give "05 North".
            TIsOrgEd = txtGOrgEd.Text.Trim & " " & lblGImeOrgEd.Text.Trim
            NivoOE = ""
        Else
            NivoOE = ""
            GOrgEd = lstOrgEd.DajCekirani
        End If

        If txtGOrgEd.Text.Trim <> "" Then
            SifGOrgEd = txtGOrgEd.Text.Trim
        End If

        If txtTipKup.Text.Trim <> "" Then
            ' Wraps the typed type in quotes and doubles any inner quote, so O'K becomes 'O''K',
            ' matching the list's DajCekiraniSoNavodnici form.
            SlikiNavodnici = "'" & txtTipKup.Text.Trim.Replace("'", "''") & "'"
        Else
            SlikiNavodnici = lstTipKup.DajCekiraniSoNavodnici
        End If

        ' The sort order is derived from TopIndex, the first visible row, not from SelectedIndex.
        ' The index is re-selected before the mapping.
        Dim TekIndex As Integer = lstPodr.TopIndex

        lstPodr.SetSelected(TekIndex, True)

        ' Indices 0–6 follow the Add order in PopolniListi; any other index leaves proccKomint
        ' unassigned.
        If lstPodr.TopIndex = 0 Then
            proccKomint = PodreduvanjeKomerc.PoSifra
        ElseIf lstPodr.TopIndex = 1 Then
            proccKomint = PodreduvanjeKomerc.PoIme
        ElseIf lstPodr.TopIndex = 2 Then
            proccKomint = PodreduvanjeKomerc.PoBrIzlezi
        ElseIf lstPodr.TopIndex = 3 Then
            proccKomint = PodreduvanjeKomerc.PoKolic
        ElseIf lstPodr.TopIndex = 4 Then
            proccKomint = PodreduvanjeKomerc.PoVrednost
        ElseIf lstPodr.TopIndex = 5 Then
            proccKomint = PodreduvanjeKomerc.PoZaliha
        ElseIf lstPodr.TopIndex = 6 Then
            proccKomint = PodreduvanjeKomerc.PoBrKomint
        End If

        If optObj.Checked = True Then
            KomintKtoObj = KomintObjekt.Objekt
        End If

        ' Dates are converted to strings only when chSite is off; otherwise both stay "".
        If chSite.Checked = False Then
            Od = Convert.ToString(txtOd.Value)
            Ceni = Convert.ToString(txtDo.Value)
        End If

        ' The period is passed only for the standard report; for the other kinds both values stay
        ' "".
        If optStandard.Checked = True Then
            ProdOd = Convert.ToString(txtProdOd.Value)
            ProdDo = Convert.ToString(txtProdDo.Value)
        End If

        ' A single brand sets both bounds, so "B1" sends BrandOd = BrandDo = "B1".
        If txtBrandOd.Text.Trim <> "" Then
            BrandOd = txtBrandOd.Text.Trim
            BrandDo = txtBrandOd.Text.Trim
        End If

        If optPoKomint.Checked = True Then
            Grupo = GrupirajPo.PoKomint
        ElseIf optPoBrand.Checked = True Then
            Grupo = GrupirajPo.PoBrand
        ElseIf optPoGrupa.Checked = True Then
            Grupo = GrupirajPo.PoGrupa
        ElseIf optPoPodgrupa.Checked = True Then
            Grupo = GrupirajPo.PoPodgrupa
        End If

        If chRazbij.Checked = False Then
            RazniSifri = DaNe.Ne
        End If

        ' btnEkran belongs to the base form; when it is checked, SoOstatok becomes Da.
        If btnEkran.Checked = True Then
            SoOstatok = DaNe.Da
        End If

        If optKratok.Checked = True Then
            detSt = KakovReport.Skraten
        ElseIf optOdjava.Checked = True Then
            detSt = KakovReport.Detalen
        ElseIf optPrikDobav.Checked = True Then
            detSt = KakovReport.PoKomintent
        End If

        ' This checkbox is inverted: checking it turns PrikPorackiSoDobav from Da to Ne.
        If chPrikIskl.Checked = True Then
            PrikPorackiSoDobav = DaNe.Ne
        End If


        If chArtSoProm.Checked = True Then
            ArtSoProm = DaNe.Da
        End If

        If chPrikOptZal.Checked = False Then
            PrikOptZal = DaNe.Ne
        End If

        ' PrikProdZal can become Da only when the optional group exists; elsewhere it stays Ne and
        ' no parallel database name is sent.
        If TekParam.Drzava = "BH" AndAlso ParalBaza.Trim <> "" Then
            ImeParalBaza = Me.ParalBaza
            If chkProdZal.Checked = True Then
                PrikProdZal = DaNe.Da
            Else
                PrikProdZal = DaNe.Ne
            End If
        End If

        ' Checking chSiteArt sends "D" in ImePodBaza; otherwise an empty string is sent.
        If chSiteArt.Checked = True Then
            ImePodBaza = "D"
        End If

        ' The arguments are positional, so their order must match the PodgNarac parameter list
        ' exactly. Some text fields are trimmed here and others are passed as typed.
        IzvKomerc.PodgNarac(KadeIzv, NivoOE, GOrgEd, txtOrgEd1.Text.Trim, _
        txtOrgEd2.Text.Trim, txtOrgEd3.Text.Trim, Od, Ceni, txtArtOd.Text.Trim, _
        txtArtDo.Text.Trim, txtSifraOd.Text.Trim, txtSifraDo.Text.Trim, proccKomint, txtKom.Text.Trim, _
        txtGr.Text.Trim, txtPodg.Text.Trim, txtLok.Text.Trim, SlikiNavodnici, _
        KomintKtoObj, BrandOd, PrikSoBrand, TIsOrgEd, txtPod1.Text.Trim, txtPod2.Text.Trim, _
        RazniSifri, txtSifZbiren.Text.Trim, SifGOrgEd, txtPod3.Text, _
        txtPod4.Text, txtPod5.Text, txtSifraTip.Text, TekzRegion, Grupo, SoOstatok, _
        ProdOd, ProdDo, detSt, PrikPorackiSoDobav, ArtSoProm, PrikOptZal, _
        txtDivizija.Text, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, _
        txtDrugo5.Text, txtDrugo6.Text, txtDrugo7.Text, ImeParalBaza, PrikProdZal, ImePodBaza)
    End Sub

    ''' <summary>
    ''' A typed customer type and a checked list entry exclude each other: a non-blank text clears
    ''' the list, and a checked list clears the text.
    ''' </summary>
    Private Sub txtTipKup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipKup.Validated
        If txtTipKup.Text.Trim <> "" Then lstTipKup.Decekiraj()
    End Sub

    Private Sub lstTipKup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTipKup.Validated
        If lstTipKup.DaliECekirano = True Then txtTipKup.Text = ""
    End Sub

    Private Sub txtSifraOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifraOd.Validated
        If txtSifraOd.Text.Trim <> "" Then txtSifraDo.Text = txtSifraOd.Text.Trim
    End Sub

    ''' <summary>
    ''' A typed org unit clears both the group code and the list, matching the precedence in
    ''' IzvrsiPrikaz.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub

    ''' <summary>
    ''' Checking any list entry clears both typed codes, so the list is the value used at run time.
    ''' </summary>
    Private Sub lstOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOrgEd.Validated
        If lstOrgEd.DaliECekirano = True Then
            txtOrgEd.Text = ""
            txtGOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' One handler serves both date pickers, so any date edit means the chosen range applies
    ''' instead of chSite.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtDo.ValueChanged, txtOd.ValueChanged
        chSite.Checked = False
    End Sub

    ''' <summary>
    ''' Shows or hides the period inputs, so they are visible exactly when IzvrsiPrikaz sends them.
    ''' </summary>
    Private Sub optStandard_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optStandard.CheckedChanged
        If optStandard.Checked = True Then
            lblProdOd.Visible = True
            txtProdOd.Visible = True
            txtProdDo.Visible = True
        Else
            lblProdOd.Visible = False
            txtProdOd.Visible = False
            txtProdDo.Visible = False
        End If
    End Sub

End Class
