''' <summary>
''' Builds a sales-with-stock report filter screen on top of PodgOpst, and on IzvrsiPrikaz turns its
''' inputs into one call to IzvKomerc.ProdSoTekZal. NacrtajEkran lays out the tabs and panels,
''' DrugoLoad then fills the lists and sets defaults, and DrugoLoadPoUserPref presets a brand code.
''' Validated and change handlers keep paired inputs consistent while the user edits: entering one
''' org-unit code clears the other and unchecks the org-unit list, a typed buyer type clears the
''' buyer-type list, and changing a date unchecks the all-dates box. IzvrsiPrikaz depends on those
''' rules, since it reads each pair in a fixed priority order and passes Nothing dates when the
''' all-dates box is checked.
''' </summary>
Public Class PodgProdSoZaliha
    Inherits WTrgP.PodgOpst
#Region "DefProStrukturi"
    ''' <summary>
    ''' Shared by the Drugo code boxes, txtDivizija and txtIstTek, which receive it when they are
    ''' constructed; NacrtajEkran binds it to this form through ContainerControl before any layout
    ''' runs.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    Private sTipDokNab() As String = Split(TekParam.ZemiStr("tipdoknabavka"), ",", , CompareMethod.Binary)
    ''' <summary>
    ''' Default production document types, taken from a comma-separated parameter (for example "A,B"
    ''' gives {"A","B"}); DrugoLoad checks these codes in lstTipDokProd.
    ''' </summary>
    Private sTipDokProd() As String = Split(TekParam.TipDokProd, ",", , CompareMethod.Binary)
    ''' <summary>
    ''' Default transfer document types, checked in lstTipDokPren at load and checked again each
    ''' time chVklPren is switched on.
    ''' </summary>
    Private sTipDokPren() As String = Split(TekParam.TipDokPren, ",", , CompareMethod.Binary)
    Private StoricMaxSifArt As String = TekParam.StoricMaxSifArt.Trim()
    Private PocnuvaSo As String = TekParam.ZemiStr("PodgPocnuvaSo").Trim()
#End Region
#Region "Taboj"
    Private WithEvents MojTabOsnoven As New WTrgP.OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabVtor As New WTrgP.OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabTret As New WTrgP.OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPodelba As New WTrgP.OpstEdenTabPage("", TipoviEkrani.Podg)
#End Region
#Region "Sifri"
    ''' <summary>
    ''' Lists the objects of the customer typed in txtSifraOd; txtSifraOd_Validated refills it, and
    ''' IzvrsiPrikaz sends the selected code unless it is "" or "0".
    ''' </summary>
    Private WithEvents lstObj As New WTrgP.OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Private lblSifra_Obj As New Label()
    Private lblOrgEd, lblImeOrgEd As New Label()
    Private WithEvents txtOrgEd As New WTrgP.TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblGOrgEd, lblGImeOrgEd As New Label()
    Private WithEvents txtGOrgEd As New WTrgP.TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblLstOE As New Label()
    Private lstOrgEd As New OpstChkListBox
    Private lblGradovi As New Label()
    Private lstGradovi As New OpstChkListBox
    Private lblTipDokProd As New Label()
    Private lstTipDokProd As New OpstChkListBox

    Private lblOd, lblDo As New Label()
    Private WithEvents txtOd As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblch As New Label()
    Private chDatVnes As New OpstCheckBox
    Private lblTipKup, lblImeKup As New Label
    Private WithEvents txtTipKup As New WTrgP.TugaSifra("Gtipkup", 11, lblImeKup, True, Nothing)
    Private lblTipKup1 As New Label
    Private WithEvents lstTipKup As New WTrgP.OpstChkListBox
    Private lblSifraTip, lblImeSifraTip As New Label
    Private WithEvents txtSifraTip As New WTrgP.TugaSifra("TipKomint", 3, lblImeSifraTip, True, Nothing)
    Private lblPodr As New Label
    Private WithEvents lstPodr As New WTrgP.OpstListBox
    Private lblArt, lblImeArt As New Label
    Private WithEvents txtArtOd As New WTrgP.TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblArtDo, lblImeArtDo As New Label
    Private WithEvents txtArtDo As New WTrgP.TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private lblKom, lblImeKom As New Label
    Private WithEvents txtKom As New WTrgP.TugaSifra("Komint", 6, lblImeKom, Nothing)
    Private lblPosr, lblImePosr As New Label
    Private WithEvents txtPosr As New WTrgP.TugaSifra("Komint", 6, lblImePosr, Nothing)
    Private lblGr, lblImeGr As New Label
    Private WithEvents txtGr As New WTrgP.TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg, lblImePodg As New Label
    Private WithEvents txtPodg As New WTrgP.TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private lblLok As New Label
    Private WithEvents txtLok As New WTrgP.OpstTextBox
    Private lblSifra, lblImeSifra, lblImeSifraOd As New Label
    Private WithEvents txtSifraOd As New WTrgP.TugaSifra("Komint", 6, lblImeSifraOd, Nothing)
    Private WithEvents txtSifraDo As New WTrgP.TugaSifra("Komint", 6, lblImeSifra, Nothing)
    ''' <summary>
    ''' Last customer code handled by txtSifraOd_Validated, so the object list is reloaded only when
    ''' the code changes; it starts as Nothing, which VB compares as equal to "", so a first
    ''' validation with an empty box does nothing.
    ''' </summary>
    Private bBeseKom As String
    Private lblBrands, lblImeBrand As New Label
    Private WithEvents txtBrandOd As New WTrgP.TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)
    Private lblSifZbiren, lblImeSifZbiren As New Label
    Private WithEvents txtSifZbiren As New WTrgP.TugaSifra("DrgPodel1", 4, lblImeSifZbiren, Nothing, True)
    Private lblPod1, lblImePod1 As New Label
    Private WithEvents txtPod1 As New WTrgP.TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
    Private lblPod2, lblImePod2 As New Label
    Private WithEvents txtPod2 As New WTrgP.TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)
    Private lblPod3, lblImePod3 As New Label
    Private WithEvents txtPod3 As New WTrgP.TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)
    Private lblPod4, lblImePod4 As New Label
    Private WithEvents txtPod4 As New WTrgP.TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)
    Private lblPod5, lblImePod5 As New Label
    Private WithEvents txtPod5 As New WTrgP.TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)
    Private lblPatnik, lblImePat As New Label
    Private WithEvents txtPat As New WTrgP.TugaSifra("Patnici", 4, lblImePat, Nothing, True)
    Private lblImeDr1, lblImeDr2, lblImeDr3, lblImeDr4, lblImeDr5 As New Label
#End Region
#Region "Drugo"
    Private lblDr1, lblDr2, lblDr3, lblDr4, lblDr5 As New Label
    Private WithEvents txtDrugo1 As New WTrgP.TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Private WithEvents txtDrugo2 As New WTrgP.TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Private WithEvents txtDrugo3 As New WTrgP.TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Private WithEvents txtDrugo4 As New WTrgP.TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Private WithEvents txtDrugo5 As New WTrgP.TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
    Private lblReg As New Label()
    Private lstReg As New OpstChkListBox
    Private optSoDDV, optBezDDV, optBezRab, optNPS, optUl As New OpstRadioButton
    Private WithEvents optBrand As New WTrgP.OpstRadioButton
    Private WithEvents optDobav As New WTrgP.OpstRadioButton
    Private WithEvents optArt As New WTrgP.OpstRadioButton
    Private WithEvents optGrupa As New WTrgP.OpstRadioButton
    Private WithEvents optPodg As New WTrgP.OpstRadioButton
    Private WithEvents chPrikArt As New WTrgP.OpstCheckBox
    Private grboxpoSto As New GroupBox
    Private lblIstTek As New Label
    Private WithEvents txtIstTek As New WTrgP.StrTextBox(1, "TI", False, GreskaProv)
    Private lblOpisIstTek As New Label
    Private lblPocnuvaSo As New Label
    Private WithEvents chPocnuvaSo As New WTrgP.OpstCheckBox
    Private lblVklPren As New Label
    Private WithEvents chVklPren As New WTrgP.OpstCheckBox
    Private lblTipDokPren As New Label
    Private lstTipDokPren As New OpstChkListBox
    Private lblDivizija As New Label
    Private lblImeDivizija As New Label
    Private WithEvents txtDivizija As New WTrgP.TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)
    Private grboxSelect, grboxKupObj, grboxKoiCeni As New GroupBox
    Private grboxPodKom, grboxPodArt As New GroupBox
#End Region

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Appends a fixed suffix to ImeNaUserot, so the result differs for each ImeNaUserot value; for
    ''' example "u1" gives "u1ProdSoZal".
    ''' </summary>
    Protected Overrides Function ImeInterno() As String
        ImeInterno = ImeNaUserot & "ProdSoZal"
    End Function

    Protected Overrides Sub NacrtajEkran()
        ' Bound first so that the ErrorProvider icons can appear on this form while the controls
        ' are being added.
        GreskaProv.ContainerControl = Me
        '════════════════════════════════════════════════════════
        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
        '════════════════════════════════════════════════════════
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        '════════════════════════════════════════════════════════
        NovContainer(pnlLev)
        ' Tab host with a height of 380; the four NovTabEden calls below add the basic, podelba,
        ' document-type and other-filter tabs in that order, which is not the order the tab fields
        ' are declared in.
        NovTabCelAnchorGore(MojTabCel, 380)
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)
        ' Each NovGroup or NovBezGroup opens a block that the matching ZavrsiGroup,
        ' ZavrsiGroupRadio or ZavrsiNovBezGroup closes; the Dod calls between them place fields
        ' into that open block, so they must stay between the pair.
        NovGroup(grboxSelect, MojTabOsnoven, "prazen")
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPole("m-datdok", 8, lblOd, txtOd)
        ' Places txtDo on the same row as txtOd and shares lblOd with it, so the two dates appear
        ' as one range.
        DodPoleDesnoTxt(1, 8, lblOd, txtDo)
        DodPole("prazen", 9, lblch, chSite)
        ' chDatVnes shares the chSite row; DrugoLoad later aligns its Left with txtDo.
        DodPoleDesnoTxt(1, 9, lblch, chDatVnes)
        DodPole("meni-komint", 6, lblSifra, txtSifraOd)
        DodPoleDesnoTxt(1, 6, lblSifra, txtSifraDo)
        ' lblImeSifraOd is passed as both label and field so that the customer name gets its own
        ' row; DrugoLoad then moves it to lblSifra.Left.
        DodPole("prazen", 30, lblImeSifraOd, lblImeSifraOd)
        ZavrsiGroup(390)

        ' Four price choices; IzvrsiPrikaz maps the checked one to a KojaCena value.
        NovGroupRadio(grboxKoiCeni, MojTabOsnoven, "meni-cena")
        DodPoleRadio("mp-So_danok", optSoDDV)
        DodPoleRadio("p-bez_ddv", optBezDDV)
        DodPoleRadio("p-bez_rab", optBezRab)
        DodPoleRadio("p-nps", optNPS)
        ZavrsiGroupRadio(190)

        NovTabEden("podelba", MojTabPodelba, MojTabCel)
        NovContainer(MojTabPodelba)

        NovGroup(grboxPodKom, MojTabPodelba, "p-pod_kom")
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
        ZavrsiGroup(390)

        NovGroup(grboxPodArt, MojTabPodelba, "p-pod_art")
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        ZavrsiGroup(390)

        NovTabEden("meni-TD", MojTabTret, MojTabCel)
        NovContainer(MojTabTret)
        NovBezGroup()
        DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)
        NadoluTekMe(5)
        ' chVklPren sits between the two document lists; its handler shows or hides lstTipDokPren
        ' and its label.
        DodPoleMe("prazen", 16, lblVklPren, chVklPren)
        DodPoleMe("m-prenosnica", 16, lblTipDokPren, lstTipDokPren)
        ZavrsiNovBezGroup()
        NovTabEden("p-dr_filtri", MojTabVtor, MojTabCel)

        NovContainer(MojTabVtor)
        NovBezGroup()
        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
        DodPoleOpisMe("zbbrand", 6, lblSifZbiren, txtSifZbiren, lblImeSifZbiren, 10)
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleMe("Lokacija", 10, lblLok, txtLok)
        DodPoleMe("prazen", 16, lblPocnuvaSo, chPocnuvaSo)
        DodPoleOpisMe("prazen", 4, lblSifraTip, txtSifraTip, lblImeSifraTip, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komerc"), 6, lblPatnik, txtPat, lblImePat, 10)
        DodPoleOpisMe("prazen", 2, lblIstTek, txtIstTek, lblOpisIstTek, 10)
        DodPoleOpisMe("p-posr", 6, lblPosr, txtPosr, lblImePosr, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        ' Right panel: grouping radios with the article-detail check box, then the check lists.
        NovGroupRadio(grboxpoSto, pnlDesen, "p-prikaz_po")
        DodPoleRadio("p-art", optArt)
        DodPoleRadio("Podgrupa", optPodg)
        DodPoleRadio("Grupa", optGrupa)
        DodPoleRadio(AltIm.NajdiOpcImeMaska("brand"), optBrand)
        DodPoleRadio(AltIm.NajdiOpcImeMaska("m-dobavuvac"), optDobav)
        ' chPrikArt is hidden while optArt is checked, and IzvrsiPrikaz ignores it when grouping
        ' is by article.
        DodPoleCheckBox("p-prik_art", chPrikArt)
        ZavrsiGroupRadio(190)
        NovBezGroup()
        NadoluTekMe(1)
        ' lstOrgEd is read only when both org-unit code boxes are empty.
        DodPoleMe("p-OE", 10, lblLstOE, lstOrgEd)
        NadoluTekMe(1.2)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 10, lblTipKup1, lstTipKup)
        NadoluTekMe(1.2)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)
        NadoluTekMe(1.2)
        DodPoleMe("m-region", 12, lblReg, lstReg)
        NadoluTekMe(1.2)
        ' lstObj stays empty until txtSifraOd_Validated fills it for a customer.
        DodPoleMe("m-obj", 20, lblSifra_Obj, lstObj)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_kto"), 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleMe("p-podr", 14, lblPodr, lstPodr)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        ' Focus starts on the org-unit code, the first filter in IzvrsiPrikaz's priority order.
        Me.ActiveControl = txtOrgEd
        btnEkran.Checked = True
        chSite.Text = resTek.GetStrRob("p-check")
        ' Default price is optBezDDV, which IzvrsiPrikaz sends as KojaCena.SoRabat.
        optBezDDV.Checked = True
        ' Checking optArt raises optArt_CheckedChanged, which already hides chPrikArt; the next
        ' line sets the same state explicitly.
        optArt.Checked = True
        chPrikArt.Visible = False
        PopolniListi()
        lstOrgEd.Height = 60
        lstOrgEd.Width = 200
        lstOrgEd.PopolniLista("OrgEd")

        lstTipKup.Height = 60
        lstTipKup.Width = 200
        lstTipKup.PopolniLista("Gtipkup")

        ' Start date defaults to the value DatVre.PrvDatumGod gives for Now; a change of txtOd's
        ' value also unchecks chSite through txtOd_ValueChanged.
        txtOd.Value = DatVre.PrvDatumGod(Now)

        lstGradovi.Height = 60
        lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")

        ' Production document types come from sp_PodigniMatTipDok with sifra_za "1", and the
        ' parameter defaults are then checked; the same procedure with "3" feeds the transfer list
        ' further down.
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
        lstTipDokProd.CekirajOdLista(sTipDokProd)
        lstTipDokProd.Height = 150
        lstTipDokProd.Width = 200
        lblImeSifraOd.Left = lblSifra.Left

        lstObj.Height = 400
        lstObj.Visible = True

        lstReg.Height = 60
        lstReg.Width = 200
        lstReg.PopolniLista("Gregion")
        ' Default for the one-character txtIstTek field.
        txtIstTek.Text = "I"
        lblOpisIstTek.Text = resTek.GetStrRob("p-ist_tek")
        chPocnuvaSo.Text = resTek.GetStrRob("p-pocnuva_so")
        chDatVnes.Left = txtDo.Left
        chDatVnes.Text = resTek.GetStrRob("p-po_datvnes")
        chVklPren.Text = resTek.GetStrRob("p-vkl_pren")
        lstTipDokPren.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "3")
        lstTipDokPren.CekirajOdLista(sTipDokPren)
        lstTipDokPren.Height = 150
        lstTipDokPren.Width = 200
        ' Hidden because chVklPren starts unchecked; chVklPren_CheckedChanged toggles the list and
        ' its label together.
        lstTipDokPren.Visible = False
        lblTipDokPren.Visible = False
        ' Runs last in DrugoLoad, after all controls have been placed and filled.
        IminjataPostavi()
    End Sub

    ''' <summary>
    ''' Gives selected filter controls fixed Name strings with a one-letter prefix per kind (t text,
    ''' o option, c check box); controls not listed here keep the names they already had.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtPodg.Name = "tPodg"
        txtGr.Name = "tGr"
        txtKom.Name = "tKom"
        txtLok.Name = "tLok"
        txtBrandOd.Name = "tBrandOd"
        txtTipKup.Name = "tTipKup"
        txtSifraTip.Name = "tSifraTip"
        txtSifraOd.Name = "tSifraOd"
        txtSifraDo.Name = "tSifraDo"
        txtPod1.Name = "tPod1"
        txtPod2.Name = "tPod2"
        txtPod3.Name = "tPod3"
        txtPod4.Name = "tPod4"
        txtPod5.Name = "tPod5"
        txtDrugo1.Name = "tDrugo1"
        txtDrugo2.Name = "tDrugo2"
        txtDrugo3.Name = "tDrugo3"
        txtDrugo4.Name = "tDrugo4"
        txtDrugo5.Name = "tDrugo5"
        optSoDDV.Name = "oSoDDV"
        optBezDDV.Name = "oBezDDV"
        optBezRab.Name = "oBezRab"
        optNPS.Name = "oNPS"
        chPrikArt.Name = "cPrikArt"
        optArt.Name = "oArt"
        optGrupa.Name = "oGrupa"
        optPodg.Name = "oPodg"
        optBrand.Name = "oBrand"
        optDobav.Name = "oDobav"
        txtDivizija.Name = "tDivizija"
    End Sub
    ''' <summary>
    ''' Presets txtBrandOd through UnvFunkcii.PostaviDefSifBrand, the only user-preference step this
    ''' form adds.
    ''' </summary>
    Protected Overrides Sub DrugoLoadPoUserPref()
        UnvFunkcii.PostaviDefSifBrand(txtBrandOd)
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    ''' <summary>
    ''' Returns focus to txtOrgEd, the same start field that DrugoLoad sets.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub
    ''' <summary>
    ''' Ordering choices; every entry has an empty value, so IzvrsiPrikaz tells them apart only by
    ''' SelectedIndex 0 to 3 (code, name, sales value, stock value), and reordering these Add calls
    ''' changes the sort that is sent.
    ''' </summary>
    Private Sub PopolniListi()
        Dim instlPodr As New ArrayList
        lstPodr.Font = New Font(TekProm.fontTekNum, 9)

        With instlPodr
            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-azbucen"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("m-vredprod"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-vred_zaliha"), ""))
        End With
        With lstPodr
            .DataSource = instlPodr
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    ''' <summary>
    ''' Reads every filter into locals and makes a single ProdSoTekZal call; a value that no branch
    ''' sets keeps its starting default: entry-date flag "D", article grouping, no article detail,
    ''' transfers included.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim DatumOd, DatumDo As String
        Dim optGr As GrupirajPo
        Dim KakovaPodred As PodreduvanjeKomerc = PodreduvanjeKomerc.PoSifra
        ' cReg holds the checked cities and Regija the checked regions, each read with
        ' DajCekiraniPoNovo.
        Dim cReg As String = lstGradovi.DajCekiraniPoNovo()
        Dim DatVnes As String
        Dim PrikArt As DaNe
        Dim TipDok As String = lstTipDokProd.DajCekiraniPoNovo()
        Dim Regija As String = lstReg.DajCekiraniPoNovo()
        Dim PocnuvaSo As DaNe = DaNe.Ne
        Dim ovaCena As KojaCena
        Dim ovaOrgEd, ovaGOrgEd As String
        Dim VklDokPren As DaNe = DaNe.Da
        Dim TipDokPren As String
        Dim TipKup As String
        Dim Divizija As String
        Dim cSif As String
        Dim GreskaGO As Greski
        cSif = ""
        Divizija = txtDivizija.Text
        DatVnes = "D"
        optGr = GrupirajPo.PoArtkl
        PrikArt = DaNe.Ne
        TipDokPren = lstTipDokPren.DajCekiraniPoNovo()
        ' The object code is sent only when a real object is selected; both "" and "0" leave cSif
        ' empty.
        If lstObj.SelektiranaSifra <> "" Then
            If lstObj.SelektiranaSifra <> "0" Then
                cSif = lstObj.SelektiranaSifra
            End If
        End If


        ' Org-unit source in priority order: a single code in txtOrgEd, else the org units of the
        ' group in txtGOrgEd as loaded by BazaGrOrg, else the checked lstOrgEd entries; at most
        ' one of ovaOrgEd and ovaGOrgEd carries a value.
        If txtOrgEd.Text <> "" Then
            ovaOrgEd = txtOrgEd.Text
            ovaGOrgEd = ""
        Else
            If txtGOrgEd.Text <> "" And txtOrgEd.Text = "" Then
                Dim NovGO As New BazaGrOrg
                ' ovaGOrgEd is set only when Podigni with PodigniOpcii.Postoecki returns True;
                ' GreskaGO receives its error value.
                If NovGO.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, GreskaGO) = True Then
                    ovaGOrgEd = NovGO.DajNizaOrgEd
                End If
                NovGO = Nothing
                ovaOrgEd = ""
            Else
                ovaOrgEd = ""
                ovaGOrgEd = lstOrgEd.DajCekiraniPoNovo()
            End If


        End If
        ' A typed buyer type wins over the list and is wrapped in single quotes to match the
        ' quoted list form; for example 05 becomes '05'.
        If txtTipKup.Text <> "" Then
            TipKup = "'" & txtTipKup.Text & "'"
        Else
            TipKup = lstTipKup.DajCekiraniSoNavodnici()
        End If
        ' Maps the price radio to KojaCena: SoDDV to Krajna, BezDDV to SoRabat, BezRab to Osnovna,
        ' NPS to DeviznaNPS.
        If optSoDDV.Checked = True Then
            ovaCena = KojaCena.Krajna
        ElseIf optBezDDV.Checked = True Then
            ovaCena = KojaCena.SoRabat
        ElseIf optBezRab.Checked = True Then
            ovaCena = KojaCena.Osnovna
        ElseIf optNPS.Checked = True Then
            ovaCena = KojaCena.DeviznaNPS
        End If
        ' With chSite checked, both dates stay Nothing, which is how all dates are requested; the
        ' date handlers clear chSite whenever a date is changed.
        If chSite.Checked = False Then
            DatumOd = Convert.ToString(txtOd.Value)
            DatumDo = Convert.ToString(txtDo.Value)
        End If
        ' "V" selects filtering by entry date instead of the default "D".
        If chDatVnes.Checked = True Then DatVnes = "V"
        If chPocnuvaSo.Checked = True Then PocnuvaSo = DaNe.Da
        ' SelectedIndex 0, or -1 when nothing is selected, keeps PoSifra.
        If lstPodr.SelectedIndex = 1 Then
            KakovaPodred = PodreduvanjeKomerc.PoIme
        ElseIf lstPodr.SelectedIndex = 2 Then
            KakovaPodred = PodreduvanjeKomerc.PoVrednost
        ElseIf lstPodr.SelectedIndex = 3 Then
            KakovaPodred = PodreduvanjeKomerc.PoZaliha
        End If
        If chPrikArt.Checked = True Then PrikArt = DaNe.Da
        ' Any grouping radio other than optArt sets the matching GrupirajPo; with optArt the
        ' detail flag is forced back to Ne even if chPrikArt was left checked while hidden.
        If optBrand.Checked = True Then
            optGr = GrupirajPo.PoBrand
        ElseIf optDobav.Checked = True Then
            optGr = GrupirajPo.PoKomint
        ElseIf optGrupa.Checked = True Then
            optGr = GrupirajPo.PoGrupa
        ElseIf optPodg.Checked = True Then
            optGr = GrupirajPo.PoPodgrupa
        Else
            PrikArt = DaNe.Ne
        End If
        ' Unchecked chVklPren sends Ne and an empty type string, whatever lstTipDokPren still
        ' holds.
        If chVklPren.Checked = False Then
            VklDokPren = DaNe.Ne
            TipDokPren = ""
        End If
        ' KadeIzv comes from the base form; the arguments are positional, so their order must
        ' match ProdSoTekZal's parameter list exactly.
        IzvKomerc.ProdSoTekZal( _
                  KadeIzv, ovaOrgEd, ovaGOrgEd, DatumOd, DatumDo, _
                  txtArtOd.Text, txtArtDo.Text, txtSifraOd.Text, txtSifraDo.Text, _
                  KakovaPodred, txtKom.Text, txtGr.Text, txtPodg.Text, txtLok.Text, TipKup,
                  txtBrandOd.Text, txtPod1.Text, _
                  txtPod2.Text, txtSifZbiren.Text, cReg, txtPat.Text, cSif, TipDok, txtPod3.Text, _
                  txtPod4.Text, txtPod5.Text, txtSifraTip.Text, Regija, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text,
                  txtDrugo4.Text, txtDrugo5.Text,
                  PocnuvaSo, txtPosr.Text, DatVnes, ovaCena, txtIstTek.Text, optGr, PrikArt, VklDokPren, TipDokPren, Divizija)
    End Sub

#Region "SpecifikiForma"
    ''' <summary>
    ''' A typed buyer type unchecks the list, matching IzvrsiPrikaz, which would ignore the list
    ''' anyway.
    ''' </summary>
    Private Sub txtTipKup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipKup.Validated
        If txtTipKup.Text <> "" Then lstTipKup.Decekiraj()
    End Sub


    ''' <summary>
    ''' Acts only when the code differs from bBeseKom: it clears the object list and, for a
    ''' non-empty code, reloads that customer's objects; clearing the box leaves the list empty.
    ''' </summary>
    Private Sub txtSifraOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifraOd.Validated
        Dim sifraPoOd As String = txtSifraOd.Text
        If bBeseKom <> sifraPoOd Then
            lstObj.BrisiCelaLista()
            bBeseKom = sifraPoOd
            If sifraPoOd <> "" Then
                ' Copies the code into txtSifraDo so that the customer range becomes that single
                ' code, for example 100 to 100.
                txtSifraDo.Text = sifraPoOd
                UnvKomObj.KomObjZemi(sifraPoOd, lstObj)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A single org-unit code clears the group code and the list, so IzvrsiPrikaz never sees a
    ''' leftover selection behind it.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text <> "" Then
            txtGOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub


    ''' <summary>
    ''' A group code clears the single code and the list, the mirror of txtOrgEd_Validated.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text <> "" Then
            txtOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub


#End Region


    ''' <summary>
    ''' Changing a date means a range is wanted, so the all-dates box is cleared.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged
        chSite.Checked = False
    End Sub


    Private Sub txtDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged
        chSite.Checked = False
    End Sub


    ''' <summary>
    ''' chPrikArt is shown only when grouping is by something other than the article.
    ''' </summary>
    Private Sub optArt_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optArt.CheckedChanged
        chPrikArt.Visible = Not optArt.Checked
    End Sub


    ''' <summary>
    ''' Each time it is checked, the list is reset to the sTipDokPren defaults, discarding earlier
    ''' picks; unchecking clears all checks before hiding.
    ''' </summary>
    Private Sub chVklPren_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chVklPren.CheckedChanged
        If chVklPren.Checked = True Then
            lstTipDokPren.Visible = True
            lblTipDokPren.Visible = True
            lstTipDokPren.Decekiraj()
            lstTipDokPren.CekirajOdLista(sTipDokPren)
        Else
            lstTipDokPren.Decekiraj()
            lstTipDokPren.Visible = False
            lblTipDokPren.Visible = False
        End If
    End Sub

End Class
