' Builds and runs a parameter form for order reports: it lays out filter controls, fills them with
' defaults, keeps related fields consistent, and finally turns the control values into arguments
' for a report call. NacrtajEkran creates the controls, adding most of them only when sKojIzv is
' "AN", so KojIzv must be set before the screen is drawn. DrugoLoad then applies captions, list
' contents, positions and defaults, and ends by renaming controls. The event handlers keep paired
' fields mutually exclusive and show or hide groups as options change. IzvrsiPrikaz collects
' everything into enum flags and strings and passes them to IzvMater.AnalNaracki in "AN" mode, or
' to IzvMater.PreglIspecNarac otherwise.
Partial Public Class PodgAnalNaracki

#Region " Windows Form Designer generated code "

    Public Sub New(ByVal AktMoznost As String)
        ' Passes an empty first argument and True to the base form; AktMoznost is forwarded
        ' unchanged as the second argument.
        MyBase.New("", AktMoznost, True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    ''' <summary>
    ''' Trimmed customer code for which lstObj was last filled, compared in txtKomint_Validated so
    ''' the list is reloaded only when the code actually changes.
    ''' </summary>
    Private bBeseKom As String
    Private DaliVlez As String
    Private Koment() As String
    Private sKade As String
    Private sKoment As String
    Private sImeRep As String
    Private sNsl As String
    ''' <summary>
    ''' Default order type from an integer parameter, held as text. "0" means there is no default,
    ''' and that is how DrugoLoad and NaknPoPotv test it.
    ''' </summary>
    Private DefTipNar As String = Konv.ObjVoStr(TekParam.ZemiInt("DefSifNar"))
    Private CijaAnalitika As String = TekParam.ZemiStr("CijaFakt")
    ''' <summary>
    ''' "D" enables the limit group: it is only created in NacrtajEkran and only reshown by the
    ''' handlers when this equals "D".
    ''' </summary>
    Private LimitPoDiv As String = TekParam.ZemiStr("AN_LimitPoDiv")
    ''' <summary>
    ''' Report mode, set through KojIzv. "AN" turns on the full layout and the AnalNaracki call, and
    ''' any other value gives the short form and PreglIspecNarac.
    ''' </summary>
    Private sKojIzv As String

    Protected Overrides Function ImeIzvestaj() As String
    End Function
    Protected Overrides Function ImeInterno() As String
        ' Joins user name, mode and a fixed suffix. For example, user "U1" in mode "AN" gives
        ' "U1ANAnalNaracki", so each user and mode gets its own internal name.
        Return ImeNaUserot & sKojIzv & "AnalNaracki"
    End Function

    Protected Overrides Sub NacrtajEkran()

        ' Points the error provider at this form so the validation icons of the controls created
        ' below attach to it.
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-anal_mat_dok", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        'levo ===================================================================
        NovContainer(pnlLev)

        NovGroup(grboxOrgEd, pnlLev, "prazen")
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        ' The group org-unit field exists only in "AN" mode. In the short mode only the single
        ' org-unit field is built.
        If sKojIzv = "AN" Then DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        ZavrsiGroup(390)

        NovGroup(grboxNaracka, pnlLev, "m-naracki")
        DodPoleOpis("Sifra", 6, lblTipNar, txtTipNar, lblImeTipNar, 10)
        DodPole("datum", 8, lblOd, txtOd)
        DodPoleDesnoTxt(1, 8, lblOd, txtDo)
        DodPole("prazen", 12, lblch, chSite)
        DodPole("p-datdosp", 8, lblDatDospOd, txtDatDospOd)
        DodPoleDesnoTxt(1, 8, lblDatDospOd, txtDatDospDo)
        DodPole("prazen", 10, lblch1, chSite2)
        ' Delivery date range and its "all" checkbox are "AN"-only. chSiteIsp is read
        ' unconditionally in IzvrsiPrikaz.
        If sKojIzv = "AN" Then
            DodPole("p-datispor", 8, lblIspOd, txtIspOd)
            DodPoleDesnoTxt(1, 8, lblIspOd, txtIspDo)
            DodPole("prazen", 10, lblch, chSiteIsp)
        End If
        DodPole("broj", 8, lblBrNarOd, txtBrNarOd)
        DodPoleDesnoTxt(1, 8, lblBrNarOd, txtBrNarDo)
        DodPoleOpis("komint", 6, lblKomint, txtKomint, lblImeKomint, 10)
        ZavrsiGroup(390)

        ' Option groups for article detail, realization state and report layout are "AN"-only. The
        ' first radio in each group is preselected, so IzvrsiPrikaz always finds a defined choice.
        If sKojIzv = "AN" Then
            NovGroupRadio(grboxCh, pnlLev, "prazen")
            DodPoleCheckBox("p-po_art", chArtikli)
            DodPoleCheckBox("mp-So_danok", chSoDanok)
            ZavrsiGroupRadio(190)

            NovGroupRadio(grboxOPT, pnlLev, "p-prik")
            DodPoleRadio("site", optSite)
            DodPoleRadio("p-realiz", optRealiz)
            DodPoleRadio("p-ne_realiz", optNeRealiz)
            DodPoleRadio("celo-nerealiz", optCelaNeRealiz)
            optSite.Checked = True
            ZavrsiGroupRadio(190)

            NovGroupRadio(grboxPoSto, pnlLev, "prazen")
            DodPoleRadio("p-samo_podok", optPoDok)
            DodPoleRadio("p-samo_poart", optPoArt)
            DodPoleRadio("p-ipodok_ipoart", optPoDokPoArt)
            DodPoleCheckBox("p-rekap_poedmera", chPoEdMera)
            optPoDok.Checked = True
            ZavrsiGroupRadio(190)
        End If

        'desno ===================================================================
        NovContainer(pnlDesen)


        If sKojIzv = "AN" Then
            ' In "AN" mode the right panel becomes a tab control with four tabs: base filters,
            ' articles, other filters and delivery.
            NovTabCelAnchorGore(MojTabCel, 570)

            NovTabEden("prazen", MojTabOsnoven, MojTabCel)

            NovContainer(MojTabOsnoven)

            NovBezGroup()
            DodPoleOpisMe("p-VlIz", 2, lblVlIz, txtVlIz, lblOpisVlIz, 15)

            ' The caption keys for the two salesperson-style fields depend on a configured
            ' parameter value. Both branches fill the same txtGPat and txtPat controls, so the
            ' rest of the code is unaffected.
            If TekParam.ZemiStr("CijaFakt").Trim = "OBBEVIA" Then
                DodPoleOpisMe(AltIm.NajdiOpcImeMaska("m-grkomerc"), 6, lblGPat, txtGPat, lblImeGPat, 10)
                DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komerc"), 6, lblPatnik, txtPat, lblImePat, 10)

            Else
                DodPoleOpisMe(AltIm.NajdiOpcImeMaska("g-patnici"), 6, lblGPat, txtGPat, lblImeGPat, 10)
                DodPoleOpisMe(AltIm.NajdiOpcImeMaska("m-patnik"), 6, lblPatnik, txtPat, lblImePat, 10)

            End If

            DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)
            NadoluTekMe(2.5)
            DodPoleMe("m-region", 12, lblReg, lstReg)
            NadoluTekMe(2.5)
            DodPoleMe("m-obj", 20, lblSifra_Obj, lstObj)
            DodPoleMe("p-podr", 16, lblPodr1, lstPodr1)
            ZavrsiNovBezGroup()

            NovGroup(grboxVnes, MojTabOsnoven, "prazen")
            DodPole("prazen", 12, lblPoLok, chPoLok)
            DodPole("p-dat_vnes", 12, lblDatVnesOd, txtDatVnesOd)
            DodPoleDesnoTxt(1, 12, lblDatVnesOd, txtDatVnesDo)
            DodPole("prazen", 10, lblch2, chSite3)
            ZavrsiGroup(480)

            ' The limit group is created only when LimitPoDiv is "D". The handlers that show
            ' grboxLimit check the same flag.
            If LimitPoDiv = "D" Then

                NovGroup(grboxLimit, MojTabOsnoven, "prazen")
                DodPole("prazen", 12, lblLimitPoDiv, chLimitPoDiv)
                DodPoleOpis("prazen", 2, lblKojLimit, txtKojLimit, lblOpisKojLimit, 15)
                ZavrsiGroup(400)

            End If


            NovTabEden("meni-art", MojTabPrv, MojTabCel)
            NovContainer(MojTabPrv)


            NovGroup(grboxArtikl, MojTabPrv, "p-art")


            DodPoleOpis("m-dobavuvac", 6, lblDob, txtDob, lblImeDob, 10)
            DodPoleOpis("p-art_od", 6, lblArtOd, txtArtOd, lblImeArtOd, 15)
            DodPoleOpis("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
            DodPoleOpis("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
            DodPole("Lokacija", 10, lblLok, txtLok)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art6"), 4, lblDr6, txtDrugo6, lblImeDr6, 15)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art7"), 4, lblDr7, txtDrugo7, lblImeDr7, 15)

            DodPole("prazen", 10, lblChArt, chArt)
            DodPole("prazen", 10, lblUsl, chUsl)
            DodPole("p-grp_po", 12, lblPoReg, chPoReg)
            DodPole("p-podr", 10, lblPodr, lstPodr)


            ZavrsiGroup(390)


            NovTabEden("dr-filtri", MojTabDrFiltri, MojTabCel)
            NovContainer(MojTabDrFiltri)

            NovBezGroup()
            NadoluTekMe(0.01)
            DodPoleMe("p-tipnar", 10, lblLstTipNar, lstTipNar)
            NadoluTekMe(3)
            ZavrsiNovBezGroup()

            NovGroup(grboxZaliha, MojTabDrFiltri, "tekzal")
            DodPoleCheckBox("m-prik_tek_zaliha", chPrikTekZal)
            DodPoleOpis("m-gr_org_zaliha", 6, lblGrOrgEdTekZal, txtGrOrgTekZal, lblImeGrOrgTekZal, 15)

            ZavrsiGroup(390)
            NovGroupCheckBox(grboxGrupiraj, MojTabDrFiltri, "p-group_by")
            DodPoleCheckBox("p-po_grad", chPoGradovi)
            ZavrsiGroupCheckBox(390)

            NovTabEden("m-isporaka", MojTabIspor, MojTabCel)
            NovContainer(MojTabIspor)

            NovGroupRadio(grboxIspor, MojTabIspor, "prazen")

            DodPoleRadio("site", optSiteI)
            DodPoleRadio("isporacani", optIspor)
            DodPoleRadio("neisporacani", optNeIspor)
            ZavrsiGroupRadio(390)

        End If
        ' Closes the container stack that the NovContainer and NovGroup calls above opened.
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        ' Puts focus on the org-unit field first; NaknPoPotv restores the same focus after each
        ' run.
        Me.ActiveControl = txtOrgEd
        Me.Width = Me.Width + 70
        chSite.Text = resTek.GetStrRob("p-check")
        chSite2.Text = resTek.GetStrRob("p-check")
        ' Due-date filtering starts disabled. Changing either due-date picker unchecks this box
        ' through txtDatDospOd_ValueChanged.
        chSite2.Checked = True
        lblOpisVlIz.Text = resTek.GetStrRob("p-lblvliz")
        txtVlIz.Text = "S"

        ' Org-unit default priority: a forced restriction (which also locks both fields), then the
        ' default org unit, then the default group, else "1". Only one of the two fields is
        ' filled, matching the exclusivity the Validated handlers enforce.
        If Zemi.OgraniciSamoNaOrgedIzv <> "" Then
            txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedIzv
            txtOrgEd.ReadOnly = True
            txtGOrgEd.ReadOnly = True
        ElseIf TekParam.DefOrg <> "" Then
            txtOrgEd.Text = TekParam.DefOrg
        ElseIf TekParam.DefGrOrg <> "" Then
            txtGOrgEd.Text = TekParam.DefGrOrg
        Else
            txtOrgEd.Text = "1"
        End If

        ' Shifts the checkbox group up by 30 and places the realization options to its right at
        ' the same height, with a 10-pixel gap.
        grboxCh.Top = grboxCh.Top - 30

        grboxOPT.Top = grboxCh.Top
        grboxOPT.Left = grboxCh.Left + grboxCh.Width + 10

        ' The tax checkbox starts checked and hidden. chArtikli_CheckStateChanged shows it and
        ' rechecks it when article detail is turned on.
        chSoDanok.CheckState = CheckState.Checked
        chSoDanok.Visible = False
        lblSoDanok.Visible = False

        chArt.CheckState = CheckState.Checked
        chUsl.CheckState = CheckState.Checked
        chArt.Text = resTek.GetStrRob("meni-art")
        chUsl.Text = resTek.GetStrRob("p-usl")

        ' Article filters stay hidden until chArtikli is checked, which makes the handler show
        ' this group.
        grboxArtikl.Visible = False
        If DefTipNar <> "0" AndAlso sKojIzv = "AN" Then txtTipNar.Text = DefTipNar

        ' The layout options sit 10 pixels right of the output-destination group and stay hidden
        ' until article detail is on.
        grboxPoSto.Top = grpKadePrikazi.Top + 10
        grboxPoSto.Left = grpKadePrikazi.Left + grpKadePrikazi.Width + 10
        grboxPoSto.Visible = False

        ' For one configured value, article detail starts checked. This fires
        ' chArtikli_CheckStateChanged, which shows the article-related groups at load.
        If CijaAnalitika.Trim = "CALNOREL" Then chArtikli.Checked = True

        lstReg.Height = 100
        lstReg.Width = 200
        lstReg.PopolniLista("Gregion")

        lstGradovi.Height = 100
        lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")

        chPoReg.Text = resTek.GetStrRob("p-po_reg")

        PopolniListi()
        ' Makes the list 5 pixels taller than its bound size.
        With lstPodr
            .Height = .Height + 5
        End With

        PopolniListi1()
        With lstPodr1
            .Height = .Height + 5
        End With

        ' Entry-date range uses minute precision. The "to" end defaults to now, and chSite3
        ' checked below keeps the range off until a picker changes.
        txtDatVnesDo.Value = Date.Now
        txtDatVnesOd.Format = DateTimePickerFormat.Custom
        txtDatVnesOd.CustomFormat = "dd.MM.yyyy HH:mm"
        txtDatVnesDo.Format = DateTimePickerFormat.Custom
        txtDatVnesDo.CustomFormat = "dd.MM.yyyy HH:mm"

        chPoLok.Text = resTek.GetStrRob("p-po_lok")
        chSite3.Text = resTek.GetStrRob("p-check")
        chSite3.Checked = True

        chLimitPoDiv.Text = resTek.GetStrRob("limitpodiv")
        lblOpisKojLimit.Text = resTek.GetStrRob("opis-podnad-limit")

        lstTipNar.Height = 120
        lstTipNar.Width = 200

        lstTipNar.PopolniLista("TipNarac")

        optSiteI.Checked = True
        chSiteIsp.Text = resTek.GetStrRob("p-check")
        chSiteIsp.Checked = True

        ' Nudges the two left groups up by 20 and 25 to tighten the layout.
        grboxOrgEd.Top = grboxOrgEd.Top - 20
        grboxNaracka.Top = grboxNaracka.Top - 25

        ' The stock group starts hidden; it appears only when article detail and per-article
        ' layout are both on.
        grboxZaliha.Visible = False
        grboxGrupiraj.Visible = True

        ' When the parameter is "D", screen output is preselected.
        If TekParam.ItiDali = "D" Then btnEkran.Checked = True

        ' Renaming happens after every control has been created and filled, and only changes Name,
        ' so the captions already set stay as they are.
        IminjataPostavi()

        Dim ImeNaFirma As String = TekParam.ZemiStr("FirmaRPT")
        If ImeNaFirma.Trim = "LANRAVAN" Then
            ' Firm-specific defaults are applied last, so they override the general defaults set
            ' above.
            PostaviDefaultiZaLANRAVAN()
        End If


    End Sub


    ''' <summary>
    ''' Sets up a per-article, not-realized view with current stock, filtered to two order types.
    ''' chArtikli is checked before optPoArt so that the handlers show the article groups and then
    ''' the stock group. With txtGrOrgTekZal filled, the stock check in IzvrsiPrikaz passes.
    ''' </summary>
    Private Sub PostaviDefaultiZaLANRAVAN()
        Dim sTipNar() As String = {"11", "12"}

        chArtikli.Checked = True
        optNeRealiz.Checked = True
        chPrikTekZal.Checked = True
        txtGrOrgTekZal.Text = "MAG"
        lstTipNar.CekirajOdLista(sTipNar)
        optPoArt.Checked = True
        btnEkran.Checked = True
    End Sub


    ''' <summary>
    ''' Binds a two-entry list, with articles first and subgroups second. IzvrsiPrikaz reads this
    ''' list's TopIndex when article detail is on and maps index 1 to subgroup ordering.
    ''' </summary>
    Private Sub PopolniListi()
        Dim ArrZaLista1 As New ArrayList
        lstPodr.Font = New Font(TekProm.fontTekNum, 9)

        With ArrZaLista1

            .Add(New ArrListBox(resTek.GetStrRob("p-art"), "artikli"))
            .Add(New ArrListBox(resTek.GetStrRob("Podgrupa"), "podgrupi"))

        End With
        With lstPodr
            .DataSource = ArrZaLista1
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    ''' <summary>
    ''' Binds the non-article counterpart list: org units first and entry date second. Index 1 maps
    ''' to date ordering in IzvrsiPrikaz.
    ''' </summary>
    Private Sub PopolniListi1()
        Dim ArrZaLista1 As New ArrayList
        lstPodr1.Font = New Font(TekProm.fontTekNum, 9)

        With ArrZaLista1
            .Add(New ArrListBox(resTek.GetStrRob("meni-OE"), "orged"))
            .Add(New ArrListBox(resTek.GetStrRob("p-dat_vnes"), "datvnes"))

        End With
        With lstPodr1
            .DataSource = ArrZaLista1
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    ''' <summary>
    ''' Gives controls fixed short Name values with a type prefix (t, o, c, olb, chk).
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        optSite.Name = "oSite"
        optRealiz.Name = "oRealiz"
        optNeRealiz.Name = "oNeRealiz"
        optCelaNeRealiz.Name = "oCenaneRealiz"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtPodg.Name = "tPodg"
        txtGr.Name = "tGr"
        txtGPat.Name = "tGPAt"
        txtPat.Name = "tPat"
        txtLok.Name = "tLok"
        lstPodr.Name = "olbPodr"
        txtVlIz.Name = "tVlIz"
        chPoEdMera.Name = "cEdMerai"
        chSoDanok.Name = "cSoDanok"
        chArtikli.Name = "cArtikli"
        txtBrNarDo.Name = "tBrNarDo"
        txtBrNarOd.Name = "tBrNarOd"
        txtOd.Name = "tOd"
        txtDo.Name = "tDo"
        chSite.Name = "cSite"
        chSite2.Name = "cSite2"
        txtDatDospDo.Name = "tDatDospOd"
        txtDatDospOd.Name = "tDatDospDo"
        chArt.Name = "cArt"
        chUsl.Name = "cUsl"
        optPoArt.Name = "oPoArt"
        optPoDok.Name = "oOptPoDok"
        chPoReg.Name = "cPoReg"

        txtDrugo1.Name = "tDrugo1"
        txtDrugo2.Name = "tDrugo2"
        txtDrugo3.Name = "tDrugo3"
        txtDrugo4.Name = "tDrugo4"
        txtDrugo5.Name = "tDrugo5"
        txtDrugo6.Name = "tDrugo6"
        txtDrugo7.Name = "tDrugo7"
        lstGradovi.Name = "olbgradovi"
        lstReg.Name = "olbReg"
        lstObj.Name = "olbObj"
        lstPodr1.Name = "olbPodr1"
        txtDob.Name = "tDob"
        txtGr.Name = "tGr"
        txtPodg.Name = "tPodg"
        chPoLok.Name = "cPoLok"
        lstTipNar.Name = "chkTipNar"
        optSiteI.Name = "oSiteI"
        optIspor.Name = "oIspor"
        optNeIspor.Name = "oNeIspor"
        txtIspDo.Name = "tIspDo"
        txtIspOd.Name = "tIspOd"
        chPrikTekZal.Name = "cPrikTekZal"
        txtGrOrgTekZal.Name = "tGrOrgTekZal"
        chPoGradovi.Name = "cPoGradovi"


    End Sub

    ''' <summary>
    ''' Runs after a confirmed run. It returns focus and resets the order-type filter: the default
    ''' type goes back into the text field in "AN" mode, and the type list is cleared there.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
        If DefTipNar <> "0" AndAlso sKojIzv = "AN" Then txtTipNar.Text = DefTipNar
        If sKojIzv = "AN" Then lstTipNar.Decekiraj()


    End Sub

    Protected Overrides Function TocnaVisina() As Integer

        ' Asks the base for its height adjusted by a factor of 2.9.
        Return ZgolemenaVisina(2.9)
    End Function

    ''' <summary>
    ''' Gathers all filter values. Defaults are set first, so any option left untouched sends a
    ''' neutral value. Range strings stay unassigned (Nothing) while their "all" box is checked.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()

        Dim datDospDo, datDospOd, DatumDoIspor, DatumOdIspor, datumdo, datumod, DatumDoVnes, DatumOdVnes, GrZalOrgED As String
        Dim KakoGrupiraj As GrupirajPo
        Dim bPoGr, TipNarac, GrOrgKrajEd, GrOrgKrajT As String
        Dim SamoCh As KakovReport = KakovReport.Standarden
        Dim KojReport As KakovReport
        Dim LimN As DaNe
        Dim MU As MaterUsl
        Dim ImeOrgED As String
        Dim GrupirajPrv As Podreduvanje
        Dim PoReg, GrupirajLok, PoEdMera, PrikTekZaliha As DaNe
        Dim bReg As String
        Dim SoDanok As DaNe
        Dim kojRealiz As VlezIzlez
        Dim ObjTip As String
        Dim IsporSostojba As Sostojba
        Dim IzborSostojba As Sostojba = Sostojba.Site

        ' Baseline values: per-document report, no region, unit or location grouping, no limit,
        ' all delivery states, no stock, and no grouping.
        KojReport = KakovReport.PoDokument
        ' The region and city filters come from the checked items of their lists.
        bReg = lstReg.DajCekirani
        bPoGr = lstGradovi.DajCekirani
        PoReg = DaNe.Ne
        PoEdMera = DaNe.Ne
        GrupirajPrv = Podreduvanje.PoSifra
        GrupirajLok = DaNe.Ne
        LimN = DaNe.Ne
        TipNarac = ""
        IsporSostojba = Sostojba.Site
        PrikTekZaliha = DaNe.Ne
        GrZalOrgED = ""
        KakoGrupiraj = GrupirajPo.PoNisto

        ' The ordering source depends on the mode. With article detail on it comes from lstPodr,
        ' otherwise from lstPodr1; a TopIndex of 1 picks subgroup or date ordering, and any other
        ' value keeps code ordering.
        If chArtikli.Checked = True Then
            If lstPodr.TopIndex = 1 Then GrupirajPrv = Podreduvanje.PoPodgr
        Else
            If lstPodr1.TopIndex = 1 Then GrupirajPrv = Podreduvanje.PoDatum
        End If
        If chPoGradovi.Checked = True Then KakoGrupiraj = GrupirajPo.PoGradovi
        ObjTip = ""
        ' Both an empty selection and "0" mean no object filter.
        If lstObj.SelektiranaSifra <> "" AndAlso lstObj.SelektiranaSifra <> "0" Then
            ObjTip = lstObj.SelektiranaSifra
        End If
        ' optPoDok, the preselected option, leaves the per-document value from above. The other
        ' two options switch to per-article or detailed.
        If optPoArt.Checked = True Then
            KojReport = KakovReport.PoArtikl
        ElseIf optPoDokPoArt.Checked = True Then
            KojReport = KakovReport.Detalen
        End If
        ' Maps "V", "I" and "S" to the three direction values. Any other text leaves kojRealiz at
        ' its zero default.
        If txtVlIz.Text = "V" Then
            kojRealiz = VlezIzlez.Vlez
        ElseIf txtVlIz.Text = "I" Then
            kojRealiz = VlezIzlez.Izlez
        ElseIf txtVlIz.Text = "S" Then
            kojRealiz = VlezIzlez.Site
        End If
        If chSoDanok.CheckState = CheckState.Checked Then SoDanok = DaNe.Da Else SoDanok = DaNe.Ne
        ' Each date range is passed only when its "all" box is cleared. Convert.ToString formats
        ' the picker's Date with the current culture.
        If chSite.CheckState = CheckState.Unchecked Then datumod = Convert.ToString(txtOd.Value) : datumdo = Convert.ToString(txtDo.Value)
        If chSite2.Checked = False Then datDospOd = Convert.ToString(txtDatDospOd.Value) : datDospDo = Convert.ToString(txtDatDospDo.Value)
        If chSite3.Checked = False Then DatumOdVnes = Convert.ToString(txtDatVnesOd.Value) : DatumDoVnes = Convert.ToString(txtDatVnesDo.Value)
        If chSiteIsp.Checked = False Then DatumOdIspor = Convert.ToString(txtIspOd.Value) : DatumDoIspor = Convert.ToString(txtIspDo.Value)

        Dim TocenGrOrgED As BazaGrOrg
        Dim Greska As Greski
        ' The single org unit wins when it is filled. Otherwise the group is loaded and expanded
        ' to its unit list in GrOrgKrajEd, and GrOrgKrajT gets a "code name" caption. If loading
        ' fails, GrOrgKrajEd stays unassigned while the caption is still built.
        If txtOrgEd.Text.Trim <> "" Then
            ImeOrgED = txtOrgEd.Text.Trim
            GrOrgKrajEd = ""
            GrOrgKrajT = ""
        ElseIf txtGOrgEd.Text.Trim <> "" And txtOrgEd.Text.Trim = "" Then

            TocenGrOrgED = New BazaGrOrg
            With TocenGrOrgED
                If .Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, Greska) = True Then GrOrgKrajEd = .DajNizaOrgEd
            End With
            GrOrgKrajT = txtGOrgEd.Text.Trim & " " & lblGImeOrgEd.Text.Trim
            ImeOrgED = ""
        End If

        ' Article detail raises the SamoCh flag to per-article, independent of the layout option
        ' chosen in KojReport.
        If chArtikli.CheckState = CheckState.Checked Then SamoCh = KakovReport.PoArtikl
        If chPoReg.Checked = True Then PoReg = DaNe.Da
        If chPoEdMera.Checked = True Then PoEdMera = DaNe.Da

        If optRealiz.Checked = True Then
            IzborSostojba = Sostojba.Realizirani
        ElseIf optNeRealiz.Checked = True Then
            IzborSostojba = Sostojba.Nerealizirani
        ElseIf optCelaNeRealiz.Checked = True Then
            IzborSostojba = Sostojba.CelosnoNerealizirani
        End If

        ' Materials only when just chArt is checked, services only when just chUsl is checked.
        ' Both checked, or both cleared, give all.
        If chArt.CheckState = CheckState.Checked And chUsl.CheckState = CheckState.Unchecked Then
            MU = MaterUsl.Materijali
        ElseIf chArt.CheckState = CheckState.Unchecked And chUsl.CheckState = CheckState.Checked Then
            MU = MaterUsl.Uslugi
        Else
            MU = MaterUsl.Site
        End If

        If chPoLok.Checked = True Then GrupirajLok = DaNe.Da
        If chLimitPoDiv.Checked = True Then LimN = DaNe.Da

        ' The typed order type takes precedence. The checked list is used only when the text box
        ' is empty, and the Validated handlers keep the two from both being set.
        If txtTipNar.Text = "" Then
            TipNarac = lstTipNar.DajCekiraniPoNovo
        Else
            TipNarac = txtTipNar.Text
        End If

        If optIspor.Checked = True Then
            IsporSostojba = Sostojba.Isporacani
        ElseIf optNeIspor.Checked = True Then
            IsporSostojba = Sostojba.NeIsporacani
        End If

        ' Stock is shown only with article detail, per-article layout and the stock box all on,
        ' and then a stock org group is required. Without one, a message box is shown and the
        ' method exits without running the report. In every other case the stock flag is off and
        ' the field is cleared.
        If chArtikli.Checked = True AndAlso optPoArt.Checked = True AndAlso chPrikTekZal.Checked = True Then
            If txtGrOrgTekZal.Text.Trim = "" Then
                MsgBox("Vnesete Gr.Org. za zaliha")
                txtGrOrgTekZal.Focus()
                Exit Sub
            End If
            PrikTekZaliha = DaNe.Da
            GrZalOrgED = txtGrOrgTekZal.Text
        Else
            PrikTekZaliha = DaNe.Ne
            txtGrOrgTekZal.Text = ""
        End If

        ' "AN" mode passes the full filter set. The other mode passes only the type, org unit,
        ' number range, order dates, customer, direction and location.
        If sKojIzv = "AN" Then
            IzvMater.AnalNaracki(KadeIzv, TipNarac, ImeOrgED, txtBrNarOd.Text.Trim, txtBrNarDo.Text.Trim, _
               datumod, datumdo, txtKomint.Text, kojRealiz, GrOrgKrajEd, GrOrgKrajT, SamoCh, SoDanok, txtPat.Text, txtLok.Text.Trim, IzborSostojba, txtArtOd.Text, txtArtDo.Text, txtGr.Text, txtPodg.Text, MU, _
               KojReport, bReg, bPoGr, PoReg, ObjTip, PoEdMera, GrupirajPrv, datDospOd, datDospDo, _
               txtGPat.Text, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, txtDrugo6.Text, _
               txtDrugo7.Text, txtDob.Text, DatumOdVnes, DatumDoVnes, GrupirajLok, LimN, txtKojLimit.Text, IsporSostojba, DatumOdIspor, DatumDoIspor, PrikTekZaliha, GrZalOrgED, KakoGrupiraj)
        Else
            IzvMater.PreglIspecNarac(KadeIzv, txtTipNar.Text.Trim, txtOrgEd.Text, txtBrNarOd.Text, txtBrNarDo.Text, _
                                     datumod, datumdo, txtKomint.Text, kojRealiz, txtLok.Text.Trim)
        End If


    End Sub

    ''' <summary>
    ''' Touching either order-date picker turns the date filter on by clearing the "all" box.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    Private Sub txtDatDospOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDospOd.ValueChanged, txtDatDospDo.ValueChanged
        chSite2.CheckState = CheckState.Unchecked
    End Sub
    ''' <summary>
    ''' The org group and the single org unit exclude each other: filling one clears the other when
    ''' focus leaves it.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then txtOrgEd.Text = ""
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then txtGOrgEd.Text = ""
    End Sub

    ''' <summary>
    ''' Switches the form between article mode and non-article mode. Article mode shows the article,
    ''' layout and tax controls, and hides the entry-date and limit groups and the city grouping
    ''' while clearing their checkboxes. Turning it off reverses this, and the limit group reappears
    ''' only when LimitPoDiv is "D". The stock group follows optPoArt in article mode.
    ''' </summary>
    Private Sub chArtikli_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chArtikli.CheckStateChanged

        If chArtikli.CheckState = CheckState.Checked Then
            chSoDanok.CheckState = CheckState.Checked
            chSoDanok.Visible = True
            grboxArtikl.Visible = True
            grboxPoSto.Visible = True
            lblPodr1.Visible = False
            lstPodr1.Visible = False
            chPoLok.Checked = False
            grboxVnes.Visible = False
            chLimitPoDiv.Checked = False
            grboxLimit.Visible = False
            If optPoArt.Checked = True Then grboxZaliha.Visible = True

            grboxGrupiraj.Visible = False

        Else
            chSoDanok.Visible = False
            grboxArtikl.Visible = False
            grboxPoSto.Visible = False
            lblPodr1.Visible = True
            lstPodr1.Visible = True
            grboxVnes.Visible = True
            If LimitPoDiv = "D" Then grboxLimit.Visible = True
            grboxZaliha.Visible = False
            grboxGrupiraj.Visible = True

        End If
    End Sub
    ''' <summary>
    ''' Reloads the customer's objects into lstObj only when the trimmed code differs from the last
    ''' one loaded. The list is cleared first, so an empty code leaves it empty.
    ''' </summary>
    Private Sub txtKomint_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKomint.Validated
        Dim t As String
        t = txtKomint.Text.Trim
        If bBeseKom <> t Then
            lstObj.BrisiCelaLista()
            bBeseKom = t
            If t <> "" Then
                UnvKomObj.KomObjZemi(t, lstObj)
                bBeseKom = txtKomint.Text.Trim
            End If
        End If
    End Sub
    ''' <summary>
    ''' Salesperson and salesperson group exclude each other, as with the org fields.
    ''' </summary>
    Private Sub txtPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPat.Validated
        If txtPat.Text <> "" Then txtGPat.Text = ""
    End Sub
    Private Sub txtGPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGPat.Validated
        If txtGPat.Text <> "" Then txtPat.Text = ""
    End Sub

    Private Sub txtDatVnesOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatVnesOd.ValueChanged, txtDatVnesDo.ValueChanged
        chSite3.Checked = False
    End Sub

    ''' <summary>
    ''' Location grouping and the limit option exclude each other. Checking location grouping clears
    ''' and hides the limit group, and unchecking it restores the group when limits are enabled.
    ''' </summary>
    Private Sub chPoLok_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPoLok.CheckedChanged
        If chPoLok.Checked = True Then
            chLimitPoDiv.Checked = False
            grboxLimit.Visible = False
        Else
            If LimitPoDiv = "D" Then grboxLimit.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' The limit option forces screen output and hides the destination choice. Unchecking it
    ''' selects preview and shows the choice again.
    ''' </summary>
    Private Sub chLimitPoDiv_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chLimitPoDiv.CheckedChanged
        If chLimitPoDiv.Checked = True Then
            chPoLok.Checked = False
            btnEkran.Checked = True
            grpKadePrikazi.Visible = False
        Else
            btnPreview.Checked = True
            grpKadePrikazi.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' The typed order type and the checked type list exclude each other, so IzvrsiPrikaz sees at
    ''' most one source.
    ''' </summary>
    Private Sub txtTipNar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipNar.Validated
        If txtTipNar.Text <> "" Then lstTipNar.Decekiraj()
    End Sub

    Private Sub lstTipNar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTipNar.Validated
        If lstTipNar.DaliECekirano = True Then txtTipNar.Text = ""

    End Sub

    Private Sub txtIspOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIspOd.ValueChanged, txtIspDo.ValueChanged
        chSiteIsp.Checked = False
    End Sub

    ''' <summary>
    ''' The stock group is visible exactly while per-article layout is selected. It is still
    ''' submitted only when article detail is also on.
    ''' </summary>
    Private Sub optPoArt_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPoArt.CheckedChanged
        If optPoArt.Checked = True Then
            grboxZaliha.Visible = True
        Else
            grboxZaliha.Visible = False
        End If
    End Sub

    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns four left-menu keys, the first an empty string.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim dmeni() As String = {"", "a-naracka_scan", "a-pec_devprofakt", _
          "a-ispfakt"}
        Return dmeni
    End Function


End Class
