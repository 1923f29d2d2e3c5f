''' <summary>
''' Prodazba po kategorizacija na kupuvaci: istite filtri kako PodgProdPoDileriPer, izvestajot e
''' IzvKomerc.ProdKategKup (sp_ProdazbaKategorizacijaKup).
''' </summary>
Partial Public Class PodgProdKategKup

    ''' <summary>
    ''' Both arguments go straight to the base form, with an empty first argument and the menu
    ''' option as given.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImeInterno() As String

        ' Prefixing ImeNaUserot gives each user a separate internal name for this screen.
        Return ImeNaUserot & "ProdKategKup"
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        ' The @ and ^ are letters of the 7-bit code page that UnvMakKodnaStr.CistoKonv turns into
        ' Cyrillic.
        Return "PRODA@BA PO KATEGORIZACIJA NA KUPUVA^I"
    End Function
    ''' <summary>
    ''' The left panel holds a tab control with four tabs: basic filters, document types, customer
    ''' divisions and article divisions. The right panel holds the article group and the customer
    ''' filters, and DefContainer finishes the layout after both panels are built.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-prom_art", 730, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)

        NovTabCelAnchorGore(MojTabCel, 385)


        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)
        NovBezGroup()
        NadoluTekMe(0.01)

        ' Only one of the organisational unit and the unit group is kept, because the Validated
        ' handlers at the end of the class clear the other field.
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

        ' The from and to dates share one row and one label, with txtDo placed to the right of
        ' txtOd.
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        ' While chSite is checked, IzvrsiPrikaz sends no dates at all, and changing either date
        ' unchecks it.
        DodPoleMe("prazen", 10, lblch, chSite)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrand, txtBrand, lblImeBrand, 10)
        DodPoleMe(AltIm.NajdiOpcImeMaska("Grupa"), 17, lblGrupa1, lstGrupa)
        ' The extra step down after each list box leaves room for its height, which DrugoLoad
        ' later sets to 80.
        NadoluTekMe(2)
        DodPoleMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 17, lblPodg1, lstPodg)
        NadoluTekMe(2)


        ZavrsiNovBezGroup()


        NovTabEden("meni-TD", MojTabPrv, MojTabCel)
        NovContainer(MojTabPrv)
        NovBezGroup()
        DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)
        ZavrsiNovBezGroup()


        NovTabEden("p-pod_kom", MojTabPodelba, MojTabCel)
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

        NovTabEden("p-pod_art", MojTabPodArt, MojTabCel)
        NovContainer(MojTabPodArt)
        NovGroup(grboxPodArt, MojTabPodArt, "prazen")

        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art6"), 4, lblDr6, txtDrugo6, lblImeDr6, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art7"), 4, lblDr7, txtDrugo7, lblImeDr7, 15)

        ZavrsiGroup(390)


        NovContainer(pnlDesen)
        NovGroup(grboxArt, pnlDesen, "meni-art")

        DodPoleOpis("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
        DodPoleOpis("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)
        DodPoleOpis("zbbrand", 6, lblZBrand, txtZBrand, lblImeZBrand, 10)

        ' Lokacija is the only text field that IzvrsiPrikaz trims before passing it on.
        DodPole("Lokacija", 10, lblLok, txtLok)

        ZavrsiGroup(400)


        NovBezGroup()
        DodPoleOpisMe("komint", 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komerc"), 6, lblPatnik, txtPat, lblImePat, 10)
        DodPoleOpisMe("prazen", 2, lblIstTek, txtIstTek, lblOpisIstTek, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)

        DodPoleOpisMe("prazen", 4, lblSifraTip, txtSifraTip, lblImeSifraTip, 10)
        DodPoleOpisMe("m-nivo", 3, lblNivo, txtNivo, lblImeNivo, 10)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)
        NadoluTekMe(1.2)
        DodPoleMe("m-region", 12, lblReg, lstReg)
        ZavrsiNovBezGroup()

        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        chSite.Text = resTek.GetStrRob("p-check")
        ' The document types come from sp_PodigniMatTipDok, with "sifra_za" and "1" passed through
        ' as given.
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
        lstTipDokProd.Height = 340
        lstTipDokProd.Width = 200
        ' The period starts at whatever PrvDatumGod returns for today, and the end date keeps its
        ' own default.
        txtOd.Value = PrvDatumGod(Now)
        lstGradovi.Height = 60
        lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")
        lstReg.Height = 60
        lstReg.Width = 200
        lstReg.PopolniLista("Gregion")
        ' "T" is the default in the field that IzvrsiPrikaz sends as the ist/tek argument.
        txtIstTek.Text = "T"
        lblOpisIstTek.Text = resTek.GetStrRob("p-ist_tek")
        ' A "G" anywhere in TekParam.PodrComboPoIme lists the groups as ImePaSifra, and a "P" does
        ' the same for the subgroups. For example, with "GP" both lists use ImePaSifra, and with
        ' "" both fall back to the plain call.
        If TekParam.PodrComboPoIme.IndexOf("G") >= 0 Then
            lstGrupa.PopolniLista("Grupi", OpstSifrovnik.KakovSifrovnikString.ImePaSifra)
        Else
            lstGrupa.PopolniLista("Grupi")
        End If
        If TekParam.PodrComboPoIme.IndexOf("P") >= 0 Then
            lstPodg.PopolniLista("Podgrupi", OpstSifrovnik.KakovSifrovnikString.ImePaSifra)
        Else
            lstPodg.PopolniLista("Podgrupi")
        End If
        lstGrupa.Height = 80
        lstPodg.Height = 80
        ' The controls are renamed only after all the lists have been filled.
        IminjataPostavi()

    End Sub
    ''' <summary>
    ''' Only the listed text fields and the two group lists get new names. txtOd, txtDo,
    ''' txtSifraTip, lstTipDokProd, lstGradovi and lstReg keep theirs.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtKom.Name = "tKom"
        txtLok.Name = "tLok"
        txtDrugo1.Name = "tDrugo1"
        txtDrugo2.Name = "tDrugo2"
        txtDrugo3.Name = "tDrugo3"
        txtDrugo4.Name = "tDrugo4"
        txtDrugo5.Name = "tDrugo5"
        txtDrugo6.Name = "tDrugo6"
        txtDrugo7.Name = "tDrugo7"

        txtBrand.Name = "tBrand"
        txtZBrand.Name = "tZBrand"
        txtPat.Name = "tPat"
        txtTipKup.Name = "tTipKup"
        txtIstTek.Name = "tIstTek"
        txtNivo.Name = "tNivo"
        lstGrupa.Name = "chkGrupa"
        lstPodg.Name = "chkPodg"

        txtPod1.Name = "tPod1"
        txtPod2.Name = "tPod2"
        txtPod3.Name = "tPod3"
        txtPod4.Name = "tPod4"
        txtPod5.Name = "tPod5"
        txtPod6.Name = "tPod6"
        txtPod7.Name = "tPod7"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        ' After a confirmation, focus returns to the same first field that DrugoLoad picks.
        Me.ActiveControl = txtOrgEd
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.7)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim SoDat As String
        Dim DoDat As String
        ' Each checked list is read into one string with DajCekiraniPoNovo before the call, and an
        ' empty selection is passed on just as it comes back.
        Dim pTipDokProd As String = lstTipDokProd.DajCekiraniPoNovo
        Dim pReg As String = lstReg.DajCekiraniPoNovo
        Dim pGrad As String = lstGradovi.DajCekiraniPoNovo
        Dim pGr As String = lstGrupa.DajCekiraniPoNovo
        Dim pPg As String = lstPodg.DajCekiraniPoNovo
        ' SoDat and DoDat are assigned only here, so with chSite checked both reach ProdKategKup
        ' as Nothing.
        If chSite.CheckState = CheckState.Unchecked Then
            SoDat = Convert.ToString(txtOd.Value)
            DoDat = Convert.ToString(txtDo.Value)
        End If
        ' Argumentite odat po pozicija, po redot na IzvKomerc.ProdKategKup: Drugo1-5 (APod), KDrugo1-7
        ' (KPod), gradovi, regioni, tip, tip kup, patnik, ist/tek, nivo, pa Drugo6 i Drugo7.
        IzvKomerc.ProdKategKup(KadeIzv, txtOrgEd.Text, txtGOrgEd.Text, SoDat, DoDat, txtArtOd.Text, txtArtDo.Text,
                txtKom.Text, pGr, pPg, txtLok.Text.Trim, pTipDokProd, txtBrand.Text, txtZBrand.Text, txtDrugo1.Text,
                txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, txtPod1.Text, txtPod2.Text, txtPod3.Text, txtPod4.Text,
                txtPod5.Text, txtPod6.Text, txtPod7.Text, pGrad, pReg, txtSifraTip.Text, txtTipKup.Text, txtPat.Text,
                txtIstTek.Text, txtNivo.Text, txtDrugo6.Text, txtDrugo7.Text)
    End Sub

    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, _
        txtDo.ValueChanged
        ' One handler serves both date pickers, so touching either date turns the no-dates option
        ' off.
        chSite.CheckState = CheckState.Unchecked
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        ' A non-empty unit clears the unit group. For example, validating "01" here empties
        ' txtGOrgEd, while leaving the field empty changes nothing.
        If txtOrgEd.Text <> "" Then
            txtGOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        ' This is the mirror of txtOrgEd_Validated, so whichever of the two fields was validated
        ' last with a value wins.
        If txtGOrgEd.Text <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub
End Class
