''' <summary>
''' Sales-by-month report filter form: it builds a two-panel screen of filter fields, sets defaults
''' when loaded, and passes every filter on to IzvKomerc.ProdPoMeseciPriPiv when the report is run.
''' NacrtajEkran builds the left panel as tabbed pages: base filters with a display-mode radio
''' group, two pages of split codes, and an article page. The right panel holds seller, customer,
''' supplier, customer-type and level fields. DrugoLoad then sets defaults and adjusts controls that
''' NacrtajEkran created, and IzvrsiPrikaz turns the screen state into the report call's arguments.
''' </summary>
Public Class PodgProdPoMeseciPriPiv

    ''' <summary>
    ''' Splits the comma-separated TekParam.TipDokProd setting into one array entry per part, e.g.
    ''' "A,B" gives two entries.
    ''' </summary>
    Private sTipDokProd() As String = Split(TekParam.TipDokProd, ",")

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        InitializeComponent()
    End Sub


    Protected Overrides Function ImeInterno() As String
        ' Prefixing the user name makes the internal name differ per user, e.g. user "X" gives
        ' "XProdSporedba".
        Return modPrv.ImeNaUserot & "ProdSporedba"
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-prom_art", 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)

        NovTabCelAnchorGore(MojTabCel, 405)
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)
        NovBezGroup()

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' Puts txtDo on the same row as txtOd and reuses lblOd, so the from and to dates share one
        ' caption.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("p-po_obj", 5, lblPoObjekti, chPoObjekti)

        ZavrsiNovBezGroup()
        ' The three radio buttons added below share one group, so checking one clears the others;
        ' IzvrsiPrikaz relies on this to choose a single display code.
        NovGroupRadio(grboxOpt, MojTabOsnoven, "p-prik")
        DodPoleRadio("p-kolicina", optKolic)
        DodPoleRadio("sto", optVredn)
        DodPoleRadio("p-HL", optHL)
        ZavrsiGroupRadio(190)

        NovTabEden("podelba", MojTabPrv, MojTabCel)
        NovContainer(MojTabPrv)
        NovGroup(grboxPodKom, MojTabPrv, "p-pod_kom")
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba6"), 4, lblPod6, txtPod6, lblImePod6, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba7"), 4, lblPod7, txtPod7, lblImePod7, 10)

        ZavrsiGroup(390)

        NovTabEden("podelba", MojTabPodelba, MojTabCel)
        NovContainer(MojTabPodelba)
        NovGroup(grboxPodArt, MojTabPodelba, "")

        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art6"), 4, lblDr6, txtDrugo6, lblImeDr6, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art7"), 4, lblDr7, txtDrugo7, lblImeDr7, 15)

        ZavrsiGroup(390)
        NovTabEden("meni-art", MojTabArt, MojTabCel)
        NovContainer(MojTabArt)
        NovGroup(grboxArt, MojTabArt, "meni-art")

        DodPoleOpis("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
        DodPoleOpis("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)
        DodPoleOpis("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrand, txtBrand, lblImeBrand, 10)
        DodPoleOpis("zbbrand", 6, lblZBrand, txtZBrand, lblImeZBrand, 10)

        DodPole("Lokacija", 10, lblLok, txtLok)
        ZavrsiGroup(400)

        NovContainer(pnlDesen)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komerc"), 6, lblPatnik, txtPat, lblImePat, 10)
        DodPoleOpisMe("komint", 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleOpisMe("m-dobavuvac", 6, lblDob, txtDob, lblImeDob, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)
        DodPoleOpisMe("m-nivo", 3, lblNivo, txtNivo, lblImeNivo, 10)
        NadoluTekMe(1.2)
        ZavrsiNovBezGroup()

        DefContainer()


    End Sub

    ''' <summary>
    ''' Sets defaults and repositions groups that NacrtajEkran created, so those controls must
    ''' already exist when this runs.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        ' The decimal count defaults to 1 and is later converted with Konv.ObjVoInt into
        ' IzvrsiPrikaz's BrDec.
        txtBrDec.Text = "1"
        txtOd.Value = DatVre.PrvDatumGod(Today())
        lblOpisIstTek.Text = resTek.GetStrRob("p-ist_tek")
        txtSifZa.Text = "1"
        ' Moves the split-code groups up 20 and 30 pixels, and BringToFront keeps the article
        ' split group on top wherever it overlaps other controls.
        grboxPodKom.Top -= 20
        grboxPodArt.Top -= 30
        grboxPodArt.BringToFront()

        IminjataPostavi()


        btnEkran.Checked = True
        optVredn.Checked = True

    End Sub

    ''' <summary>
    ''' Gives each filter control a fixed short Name that is independent of its field name; keep
    ''' these strings unchanged if anything locates controls by Name.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtKom.Name = "tKom"
        txtGr.Name = "tGr"
        txtPodg.Name = "tPodg"
        txtLok.Name = "tLok"
        txtPod1.Name = "tPod1"
        txtPod2.Name = "tPod2"
        txtPod3.Name = "tPod3"
        txtPod4.Name = "tPod4"
        txtPod5.Name = "tPod5"
        txtPod6.Name = "tPod6"
        txtPod7.Name = "tPod7"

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
        txtBrDec.Name = "tBrDec"
        chDijagram.Name = "cDijagram"
        txtSifZa.Name = "tSifZa"
        txtKom.Name = "tKom"


    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub


    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    ''' <summary>
    ''' Fills fixed values for the series, object and case arguments, derives the display and
    ''' per-object codes from the check states, and passes everything to
    ''' IzvKomerc.ProdPoMeseciPriPiv.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()

        Dim PoSerija As Boolean = True
        Dim BrDec As Integer
        Dim ps, pd As String
        Dim SerOrg As DaNe
        Dim NemaSer As String
        Dim Slucaj As DaNe
        Dim kr As KakovReport
        Dim Objekti, PoObjekti, prik As String
        ' Only the checked document types from lstTipDokProd reach the report.
        Dim TipDokProd As String = lstTipDokProd.DajCekiraniPoNovo

        kr = KakovReport.PoArtikl
        prik = "K"
        NemaSer = "K"
        BrDec = Konv.ObjVoInt(txtBrDec.Text)
        SerOrg = DaNe.Da
        Objekti = "S"
        Slucaj = DaNe.Ne
        PoObjekti = ""
        ' Quantity gives "K", value gives "V", and anything else gives "H" for the HL option. With
        ' the defaults from DrugoLoad (value checked), prik becomes "V". Because PoSerija is
        ' always True, comparing with it is the same as testing Checked.
        If optKolic.Checked Then
            prik = "K"
        Else
            If optVredn.Checked = PoSerija Then
                prik = "V"
            Else
                prik = "H"
            End If
        End If

        ' Both dates are passed as text made by Value.ToString, not as date values.
        ps = txtOd.Value.ToString
        pd = txtDo.Value.ToString
        ' PoObjekti is "D" when the per-object box is checked and stays "" otherwise.
        If chPoObjekti.Checked = PoSerija Then
            PoObjekti = "D"
        End If

        ' All arguments are positional strings, so their order must match the parameter list of
        ' ProdPoMeseciPriPiv exactly. The years-back count is converted with Konv.TxtVoInt, and
        ' the decimal count with Konv.ObjVoInt above.
        IzvKomerc.ProdPoMeseciPriPiv(KadeIzv, txtOrgEd.Text, txtGOrgEd.Text, ps, pd, txtArtOd.Text, txtArtDo.Text, txtKom.Text, txtGr.Text, _
                                     txtPodg.Text, txtLok.Text, TipDokProd, txtBrand.Text, txtZBrand.Text, _
                                     txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, _
                                     txtDrugo6.Text, txtDrugo7.Text, txtPod1.Text, txtPod2.Text, txtPod3.Text, _
                                     txtPod4.Text, txtPod5.Text, txtPod6.Text, txtPod7.Text, _
                                     txtSifraTip.Text, txtTipKup.Text, txtPat.Text, txtIstTek.Text, txtNivo.Text, _
                                     Konv.TxtVoInt(txtKlkGodNazad.Text), NemaSer, prik, BrDec, SerOrg, txtSifZa.Text, Objekti, txtDob.Text, Slucaj, PoObjekti)
    End Sub
    ''' <summary>
    ''' An org unit and a group of org units are mutually exclusive: entering one clears the other,
    ''' while leaving a field empty changes nothing.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If (txtOrgEd.Text <> "") Then txtGOrgEd.Text = ""
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text <> "" Then txtOrgEd.Text = ""
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' An upper bound of 1 creates two elements, both empty strings.
        DefMeniLevo = New String(1) {"", ""}
    End Function

End Class
