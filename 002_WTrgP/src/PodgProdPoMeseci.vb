' Builds a parameter screen, fills it with defaults, and hands the chosen filters to
' IzvKomerc.ProdPoMeseci. NacrtajEkran creates the left panel with its tab pages and the right
' panel with two lists. DrugoLoad then sets starting values, fills the lists and moves some
' controls. IzvrsiPrikaz reads the controls, rejects a decimal count outside 0 to 3, and passes
' the text and list values on together with several fixed settings. Two Validated handlers keep
' txtOrgEd and txtGOrgEd from both holding a value.
Option Strict Off

Public Class PodgProdPoMeseci

    ''' <summary>
    ''' Comma-separated codes from TekParam.TipDokProd, split once when the form is created.
    ''' DrugoLoad uses them to pre-check lstTipDokProd, so "A,B" checks the items matching "A" and
    ''' "B".
    ''' </summary>
    Dim sTipDokProd() As String = Split(TekParam.TipDokProd, ",")

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
    End Sub

    Protected Overrides Function ImeInterno() As String
        ' The result is ImeNaUserot followed by "ProdSporedba", so each value of ImeNaUserot gives
        ' a different name.
        ImeInterno = ImeNaUserot & "ProdSporedba"
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        ImeIzvestaj = ""
    End Function

    Protected Overrides Sub NacrtajEkran()
        ' Points GreskaProv at this form before any field is added.
        GreskaProv.ContainerControl = Me

        ' The layout calls that follow are order-dependent. Each NovContainer sets where the next
        ' fields go, NovGroup/ZavrsiGroup and NovBezGroup/ZavrsiNovBezGroup come in pairs, and
        ' DefContainer runs last.
        OpstiPodatociForma("meni-prom_art", 550, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)

        NovContainer(pnlLev)


        NovTabCelAnchorGore(MojTabCel, 405)
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)

        NovBezGroup()

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' Puts txtDo beside txtOd on the row of lblOd, so both date boxes share one label.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleOpisMe(NajdiOpcImeMaska("p-komerc"), 6, lblPatnik, txtPat, lblImePat, 10)
        DodPoleOpisMe(NajdiOpcImeMaska("p-gr_pat"), 5, lblGrPat, txtGrPat, lblImeGrPat, 10)
        DodPoleOpisMe("komint", 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleOpisMe("m-dobavuvac", 6, lblDob, txtDob, lblImeDob, 10)
        DodPoleOpisMe(NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)
        DodPoleOpisMe("m-nivo", 3, lblNivo, txtNivo, lblImeNivo, 10)


        ZavrsiNovBezGroup()

        NovTabEden("podelba", MojTabPrv, MojTabCel)
        NovContainer(MojTabPrv)


        NovGroup(grboxPodKom, MojTabPrv, "p-pod_kom")
        DodPoleOpis(NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleOpis(NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleOpis(NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleOpis(NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleOpis(NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
        DodPoleOpis(NajdiOpcImeMaska("podelba6"), 4, lblPod6, txtPod6, lblImePod6, 10)
        DodPoleOpis(NajdiOpcImeMaska("podelba7"), 4, lblPod7, txtPod7, lblImePod7, 10)

        ZavrsiGroup(390)

        ' This page uses the same "podelba" caption as the page above; the two pages differ only
        ' in their fields.
        NovTabEden("podelba", MojTabPodelba, MojTabCel)
        NovContainer(MojTabPodelba)

        NovGroup(grboxPodArt, MojTabPodelba, "")
        DodPoleOpis(NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpis(NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpis(NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpis(NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpis(NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        DodPoleOpis(NajdiOpcImeMaska("p-pod_art6"), 4, lblDr6, txtDrugo6, lblImeDr6, 15)
        DodPoleOpis(NajdiOpcImeMaska("p-pod_art7"), 4, lblDr7, txtDrugo7, lblImeDr7, 15)

        ZavrsiGroup(390)

        NovTabEden("meni-art", MojTabArt, MojTabCel)
        NovContainer(MojTabArt)

        NovGroup(grboxArt, MojTabArt, "meni-art")
        DodPoleOpis("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
        DodPoleOpis("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)
        DodPoleOpis("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpis(NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleOpis(NajdiOpcImeMaska("brand"), 4, lblBrand, txtBrand, lblImeBrand, 10)
        DodPoleOpis("zbbrand", 6, lblZBrand, txtZBrand, lblImeZBrand, 10)
        DodPole("Lokacija", 10, lblLok, txtLok)
        ZavrsiGroup(400)

        ' Everything from here to DefContainer goes into pnlDesen rather than pnlLev.
        NovContainer(pnlDesen)

        NovBezGroup()

        NadoluTekMe(0.01)
        DodPoleMe("m-region", 12, lblReg, lstReg)
        ' lstTipDokProd is only created here. DrugoLoad fills it, checks items and resizes it.
        DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)

        NadoluTekMe(1.2)

        ZavrsiNovBezGroup()

        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd

        chKontraKomint.Text = resTek.GetStrRob("p-kontra")

        txtKlkGodNazad.Text = "1"
        txtBrDec.Text = "1"
        ' PrvDatumGod is applied to today, giving the default start date. txtBrDec is set to "1"
        ' just above, which lies inside the 0 to 3 range that IzvrsiPrikaz accepts.
        txtOd.Value = PrvDatumGod(Date.Today)
        optKolic.Checked = True
        ' The list must be filled from sp_PodigniMatTipDok before CekirajOdLista can check items
        ' taken from sTipDokProd.
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
        lstTipDokProd.CekirajOdLista(sTipDokProd)
        lstTipDokProd.Height = 120
        lstTipDokProd.Width = 200
        ' The list moves 50 down first and the label then takes the new Top, so the two stay
        ' aligned; swapping these lines would leave the label 50 too high.
        lstTipDokProd.Top = lstTipDokProd.Top + 50
        lblTipDokProd.Top = lstTipDokProd.Top
        lstGradovi.Height = 60
        lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")
        lstReg.Height = 60
        lstReg.Width = 200
        lstReg.PopolniLista("Gregion")
        txtIstTek.Text = "T"
        lblOpisIstTek.Text = resTek.GetStrRob("p-ist_tek")

        optZArt.Checked = True
        ' Places grboxGrpBy 10 to the right of grboxOpt, on the same top. For example, Left 10 and
        ' Width 200 give Left 220.
        grboxGrpBy.Left = grboxOpt.Left + grboxOpt.Width + 10
        grboxGrpBy.Top = grboxOpt.Top
        chDijagram.Image = Image.FromFile(PatekaExe + "99.ico")
        chDijagram.ImageAlign = ContentAlignment.BottomLeft
        chDijagram.TextAlign = ContentAlignment.BottomRight
        optSpored.Checked = True
        optMesecen.Text = resTek.GetStrRob("p-mesecen")
        optPoPod5.Text = resTek.GetStrRob("p-pod_art5")
        optSpored.Text = resTek.GetStrRob("p-pregl_sporedba")
        optPoGrad.Text = resTek.GetStrRob("p-po_grad")
        lblImeSifZa.Text = resTek.GetStrRob("p-kupdob")
        txtSifZa.Text = "1"

        grboxPodKom.Top = grboxPodKom.Top - 20
        grboxPodArt.Top = grboxPodArt.Top - 30
        grboxPodArt.BringToFront()
        optSporGrupi.Text = resTek.GetStrRob("pregl-sost-pogrupi")
        ' Runs after the captions and defaults above, so only the Name properties change here.
        IminjataPostavi()
        btnEkran.Checked = True
    End Sub

    ''' <summary>
    ''' Gives the controls short fixed Name values. Any lookup by Name must use these strings, and
    ''' editing one changes what that lookup finds.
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
        optPakuv.Name = "oPakuv"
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
        optKolic.Name = "oKolic"
        optBrendKol.Name = "oBrendKol"
        optTezina.Name = "oTezina"
        optPakuv.Name = "oPakuv"
        optZPodg.Name = "oZPodg"
        optZBrend.Name = "oZBrend"
        optAPod1.Name = "oZGodina"
        optZMesec.Name = "oZMesec"
        optAPod45.Name = "oAPod45"
        optZDen.Name = "oZDen"
        txtBrDec.Name = "tBrDec"
        chDijagram.Name = "cDijagram"
        optSpored.Name = "oSpored"
        optMesecen.Name = "oMesecen"
        optPoPod5.Name = "oPoPod5"
        optPoGrad.Name = "oPoGrad"
        optSporGrupi.Name = "oSporGrupi"
        txtSifZa.Name = "tSifZa"
        txtKom.Name = "tKom"
        chKontraKomint.Name = "cKontraKomint"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        ' Puts focus back on txtOrgEd, the same starting field DrugoLoad chooses.
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        TocnaVisina = ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Const que As Boolean = True
        Dim TipDokProd As String, StrOd As String, StrDo As String, _
            sBrDec As Integer, prikazserija As DaNe, sAnSpor As String, _
            TipReport As KakovReport, SRegioni As String, _
            NaOd As String, NaDo As String, _
            SMesecom As DaNe, sPoGradovi As String


        ' The checked items of each list are collected as returned by DajCekiraniPoNovo and passed
        ' on as one string per list.
        TipDokProd = lstTipDokProd.DajCekiraniPoNovo()
        TipReport = KakovReport.PoArtikl
        SRegioni = lstReg.DajCekiraniPoNovo()
        sPoGradovi = lstGradovi.DajCekiraniPoNovo()
        ' "K" is the default for both NaOd and NaDo; checking optBrendKol changes both to "B"
        ' further down.
        NaOd = "K"
        NaDo = "K"
        ' Konv.ObjVoInt turns the text into a number. For example, "4" fails the check below and
        ' the method returns before IzvKomerc.ProdPoMeseci is called, while "2" passes.
        sBrDec = Konv.ObjVoInt(txtBrDec.Text)
        prikazserija = DaNe.Da
        sAnSpor = "S"
        SMesecom = DaNe.Ne

        If sBrDec > 3 OrElse sBrDec < 0 Then
            Msg.Por("BrDec0i3")
            Return
        End If


        ' The dates are passed as the text produced by Value.ToString, so their format follows
        ' that conversion.
        StrOd = txtOd.Value.ToString
        StrDo = txtDo.Value.ToString

        If optBrendKol.Checked = que Then
            NaOd = "B"
            NaDo = "B"
        End If

        ' NaDo comes before NaOd in this argument list. Both currently hold the same value, but
        ' setting them apart would need this order respected. prikazserija, sAnSpor and SMesecom
        ' are always the fixed values set above.
        IzvKomerc.ProdPoMeseci(KadeIzv, txtOrgEd.Text, txtGOrgEd.Text, StrOd, StrDo, _
        txtArtOd.Text, txtArtDo.Text, txtKom.Text, txtGr.Text, txtPodg.Text, txtLok.Text, TipDokProd, _
        txtBrand.Text, txtZBrand.Text, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, _
        txtDrugo5.Text, txtDrugo6.Text, txtDrugo7.Text, txtPod1.Text, txtPod2.Text, txtPod3.Text, txtPod4.Text, _
        txtPod5.Text, txtPod6.Text, txtPod7.Text, sPoGradovi, SRegioni, txtSifraTip.Text, txtTipKup.Text, txtPat.Text, _
        txtIstTek.Text, txtNivo.Text, Konv.TxtVoInt(txtKlkGodNazad.Text), NaDo, NaOd, sBrDec, prikazserija, txtSifZa.Text, sAnSpor, txtDob.Text, SMesecom)
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        ' txtOrgEd and txtGOrgEd exclude each other. A non-empty txtOrgEd clears txtGOrgEd, and
        ' the handler below does the reverse, so at most one of them is sent.
        If txtOrgEd.Text <> "" Then txtGOrgEd.Text = ""
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text <> "" Then txtOrgEd.Text = ""
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' Returns two empty strings.
        Dim temp() As String = {"", ""}
        DefMeniLevo = temp
    End Function

End Class
