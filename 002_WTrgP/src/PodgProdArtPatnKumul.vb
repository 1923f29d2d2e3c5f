''' <summary>
''' Builds a filter form for a cumulative report and hands every filter to
''' IzvKomerc.ProdPoArtPatKumul when the report is run. NacrtajEkran lays out the tabs and panels,
''' DrugoLoad fills the lists and sets defaults and privilege filters, and IzvrsiPrikaz turns the
''' control states into call arguments. The Validated handlers keep the three ways of choosing org
''' units (txtOrgEd, txtGOrgEd, lstOrgEd) mutually exclusive, and do the same for the three ways of
''' choosing txtPat, txtGrPat and lstPat. Selections from the two pop-up panels arrive through
''' VratiPodatoci events and are kept in fields until the report runs.
''' </summary>
Public Class PodgProdArtPatnKumul
    Inherits PodgOpst

    Private cPrivFilt As PrivFilt
    ''' <summary>
    ''' Comma-separated parameter split into an array once, at construction; DrugoLoad pre-checks
    ''' these codes in lstTipDokProd, so "A,B" becomes {"A","B"} and checks those two entries.
    ''' </summary>
    Private sTipDokProd() As String = Split(TekParam.TipDokProd, ",")
    Private MeniPC As String = Zemi.MeniOznPC
    ''' <summary>
    ''' Trimmed so that a stored " D" still matches; only "D" makes NacrtajEkran place chPocnuvaSo
    ''' and txtKolkuMesta on the form.
    ''' </summary>
    Private PocnuvaSo As String = TekParam.ZemiStr("PodgPocnuvaSo").Trim
    Private ZapamtiCek() As String
    ''' <summary>
    ''' Only "D" makes DodajPanelGrKupArt add the panel that holds the btnGrKup and btnGrArt pop-up
    ''' buttons.
    ''' </summary>
    Private PrikGrKup As String = TekParam.ZemiStr("PrikgrKup").Trim
    ''' <summary>
    ''' Set only by the wPopUpKomint event; it stays Nothing until a selection comes back and is
    ''' passed unchanged to the report call.
    ''' </summary>
    Private GrKupObj As String
    ''' <summary>
    ''' Set only by the wPopUpArt event, with the same Nothing-until-chosen behaviour as GrKupObj.
    ''' </summary>
    Private GrArt As String

#Region "Metodi override Maska "

    ''' <summary>
    ''' The base constructor runs first with an empty first argument and the form's permission
    ''' option, then the designer controls are created.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String

    End Function

    ''' <summary>
    ''' Builds a per-user internal name by appending a fixed suffix to the current user name, so
    ''' user "U1" yields "U1VkrstProd".
    ''' </summary>
    Protected Overrides Function ImeInterno() As String
        ImeInterno = modPrv.ImeNaUserot & "VkrstProd"
    End Function

    ''' <summary>
    ''' The layout calls are order-dependent: Dod* calls take no container argument and place fields
    ''' into whichever container or group was opened last, so moving a call moves its field to
    ''' another tab or panel.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        ' One tab control of fixed size holds the four tabs created below; each NovTabEden adds a
        ' tab page to MojTabCel.
        NovTabCelFixSir(MojTabCel, 408, 421, 0)
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)

        NovBezGroup()
        DodPoleMe("prazen", 12, lblMesec, optMesec)
        DodPoleMe("prazen", 12, lblGod, optGod)
        ZavrsiNovBezGroup()

        NovGroup(grboxSelect, MojTabOsnoven, "prazen")
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

        DodPole("m-datdok", 8, lblDo, txtDo)

        ZavrsiGroup(390)

        NovGroup(grboxPat, MojTabOsnoven, "prazen")
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-gr_pat"), 5, lblGrPat, txtGrPat, lblImeGrPat, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-komerc"), 5, lblPat, txtPat, lblImePat, 10)

        DodPoleOpis("prazen", 2, lblIstTek, txtIstTek, lblOpisIstTek, 10)

        DodPole("prazen", 20, lblKomKomerc, chKomKomerc)

        DodPole("p-po_izbor", 10, lblLstPat, lstPat)

        NadoluTekMe(3)
        ZavrsiGroup(390)

        ' Second tab holds the seven customer breakdown codes, each followed by its contra
        ' checkbox, which DrugoLoad hides at first.
        NovTabEden("p-pod_kom", MojTabPodelba, MojTabCel)
        NovContainer(MojTabPodelba)
        NovBezGroup()

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleMe("prazen", 15, lblChPod1, chKPod1)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleMe("prazen", 15, lblChPod2, chKPod2)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleMe("prazen", 15, lblChPod3, chKPod3)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleMe("prazen", 15, lblChPod4, chKPod4)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
        DodPoleMe("prazen", 15, lblChPod5, chKPod5)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba6"), 4, lblPod6, txtPod6, lblImePod6, 10)
        DodPoleMe("prazen", 15, lblChPod6, chKPod6)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba7"), 4, lblPod7, txtPod7, lblImePod7, 10)
        DodPoleMe("prazen", 15, lblChPod7, chKPod7)

        ZavrsiNovBezGroup()


        ' Third tab holds the seven article breakdown filters, which PostaviPrivFilt later ties to
        ' privileges.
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

        NovTabEden("p-dr_filtri", MojTabVtor, MojTabCel)

        NovContainer(MojTabVtor)
        NovBezGroup()

        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
        DodPoleOpisMe("m-nivo", 6, lblNivo, txtNivo, lblImeNivo, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_kto"), 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        ' When the parameter is not "D" the controls still exist but are not placed, so
        ' chPocnuvaSo stays unchecked and IzvrsiPrikaz keeps PocVo = Ne and KolPo = "6".
        If PocnuvaSo = "D" Then
            DodPoleMe("prazen", 10, lblPocnuvaSo, chPocnuvaSo)
        End If
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        If PocnuvaSo = "D" Then
            DodPoleOpisMe("p-grp_po", 2, lblKolkuMesta, txtKolkuMesta, lblOpisKolkuMesta, 10)
        End If
        DodPoleMe("Lokacija", 10, lblLok, txtLok)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 10, lblTipKup, lstTipKup)
        ZavrsiNovBezGroup()

        ' Added between the tabs and the right panel; it does nothing unless PrikGrKup is "D".
        DodajPanelGrKupArt()

        ' The right-hand panel holds the list-based filters, spaced with NadoluTekMe so the taller
        ' lists do not overlap.
        NovContainer(pnlDesen)
        NovBezGroup()

        NadoluTekMe(0.1)
        DodPoleMe("p-OE", 10, lblLstOE, lstOrgEd)

        NadoluTekMe(1.3)
        DodPoleMe("meni-komint", 6, lblSifra, txtSifraOd)
        DodPoleMeDesnoTxt(1, 6, lblSifra, txtSifraDo)
        DodPoleMe("prazen", 30, lblImeSifraOd, lblImeSifraOd)

        DodPoleMe("meni-TD", 16, lblTipDokProd, lstTipDokProd)

        NadoluTekMe(4.6)

        DodPoleMe("m-region", 12, lblReg, lstReg)

        NadoluTekMe(1.2)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)

        NadoluTekMe(1.2)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-TipKom"), 18, lblSifTip, lstSifTip)
        DodPoleMe(AltIm.NajdiOpcImeMaska("m-vidprodobj"), 18, lblVidProdObj, lstVidProdObj)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)
        ZavrsiNovBezGroup()

        DefContainer()

    End Sub

    ''' <summary>
    ''' Positions the two pop-up buttons in a small panel at a fixed pixel spot on the form itself,
    ''' outside the tab layout; without the "D" parameter this method adds nothing, and GrKupObj and
    ''' GrArt then keep whatever the pop-up events set, which is Nothing if no event fires.
    ''' </summary>
    Private Sub DodajPanelGrKupArt()
        If PrikGrKup = "D" Then
            btnGrArt.Size = New Size(80, 35)
            btnGrArt.Location = New Point(4, 40)
            btnGrArt.Text = resTek.GetStrRob("m-grart")
            btnGrKup.Size = New Size(80, 33)
            btnGrKup.Location = New Point(3, 5)
            btnGrKup.Text = resTek.GetStrRob("p-gr_Diviz")
            With pnlGrArtKup
                .Size = New Size(130, 73)
                .Location = New Point(10, 440)
                .Controls.AddRange(New Control() {btnGrArt, btnGrKup})
                ' DrugoLoad later sets pnlGrArtKup.BackColor unconditionally, so this colour is
                ' replaced once the form loads.
                .BackColor = Color.FromArgb(214, 214, 231)
                .BringToFront()
            End With
            Me.Controls.AddRange(New Control() {pnlGrArtKup})
        End If
    End Sub

    ''' <summary>
    ''' Runs after the layout exists: it fills and sizes the lists, sets text defaults and captions,
    ''' hides the contra checkboxes, and finally wires the privilege filters.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        chSite.Text = resTek.GetStrRob("p-check")

        lstOrgEd.Height = 60
        lstOrgEd.Width = 200
        lstOrgEd.PopolniLista("OrgEd")

        lstPat.Height = 120
        lstPat.Width = 200
        lstPat.PopolniLista("Patnici")

        lstGradovi.Height = 60
        lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")

        lblImeSifraOd.Left = lblSifra.Left

        lstReg.Height = 60
        lstReg.Width = 200
        lstReg.PopolniLista("Gregion")

        IminjataPostavi()

        '**********  Desno   ************************

        grboxDesno.Top = grboxLevo.Top
        grboxDesno.Left = grboxDesno.Left + (grboxLevo.Width + 10)

        ' The list is filled from a stored procedure first, because CekirajOdLista can only check
        ' entries that are already loaded.
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
        lstTipDokProd.CekirajOdLista(sTipDokProd)
        lstTipDokProd.Height = 150
        lstTipDokProd.Width = 200

        '*****************************************************************************

        txtIstTek.Text = "I"
        lblOpisIstTek.Text = resTek.GetStrRob("p-ist_tek")
        chKPod1.Text = resTek.GetStrRob("p-kontra")
        chKPod2.Text = resTek.GetStrRob("p-kontra")
        chKPod3.Text = resTek.GetStrRob("p-kontra")
        chKPod4.Text = resTek.GetStrRob("p-kontra")
        chKPod5.Text = resTek.GetStrRob("p-kontra")
        chKPod6.Text = resTek.GetStrRob("p-kontra")
        chKPod7.Text = resTek.GetStrRob("p-kontra")

        ' Hidden until the matching txtPodN gets a value; Proveri shows or hides each box on
        ' validation.
        chKPod1.Visible = False
        chKPod2.Visible = False
        chKPod3.Visible = False
        chKPod4.Visible = False
        chKPod5.Visible = False
        chKPod6.Visible = False
        chKPod7.Visible = False

        chPocnuvaSo.Text = resTek.GetStrRob("p-pocnuva_so")
        ' Same default as KolPo in IzvrsiPrikaz, so checking chPocnuvaSo without editing the field
        ' changes nothing about the digit count.
        txtKolkuMesta.Text = "6"
        lblOpisKolkuMesta.Text = resTek.GetStrRob("p-kolku_mesta")

        lstTipKup.Height = 100
        lstTipKup.Width = 200
        lstTipKup.PopolniLista("Gtipkup")

        optMesec.Text = resTek.GetStrRob("p-mesec")
        ' Month mode is the default; IzvrsiPrikaz sends "M" unless optGod is checked.
        optMesec.Checked = True
        optGod.Text = resTek.GetStrRob("m-godina")

        chKomKomerc.Text = resTek.GetStrRob("p-komkomerc")

        grboxSelect.Top -= 10
        grboxPat.Top -= 15

        grpKadePrikazi.Visible = False

        ' Called last so that every field it tags has already been created and placed.
        PostaviPrivFilt()

        pnlGrArtKup.BackColor = Color.FromArgb(204, 232, 214)

    End Sub

    Protected Overrides Sub DrugoLoadPoUserPref()      'sekogash vo metodata DrugoLoadPoUserPref()
        UnvFunkcii.PostaviDefSifBrand(txtBrandOd)
    End Sub

    ''' <summary>
    ''' Gives controls fixed short Name values; changing a string here changes the Name that any
    ''' name-based code sees for that control.
    ''' </summary>
    Private Sub IminjataPostavi()
        chKomKomerc.Name = "cKomKomerc"
        optGod.Name = "oGod"
        optMesec.Name = "oMesec"
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtPodg.Name = "tPodg"
        txtGr.Name = "tGr"
        txtKom.Name = "tKom"
        txtLok.Name = "tLok"
        txtBrandOd.Name = "tBrandOd"
        txtSifraOd.Name = "tSifraOd"
        txtSifraDo.Name = "tSifraDo"
        txtPod1.Name = "tPod1"
        txtPod2.Name = "tPod2"
        txtPod3.Name = "tPod3"
        txtPod4.Name = "tPod4"
        txtPod5.Name = "tPod5"
        txtPod6.Name = "tPod6"
        txtPod7.Name = "tPod7"
        txtNivo.Name = "tNivo"
        txtPat.Name = "tPat"
        txtGrPat.Name = "tGrPat"
        txtIstTek.Name = "tIstTek"
        txtDrugo1.Name = "tDrugo1"
        txtDrugo2.Name = "tDrugo2"
        txtDrugo3.Name = "tDrugo3"
        txtDrugo4.Name = "tDrugo4"
        txtDrugo5.Name = "tDrugo5"
        txtDrugo6.Name = "tDrugo6"
        txtDrugo7.Name = "tDrugo7"
        txtDivizija.Name = "tDivizija"
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        TocnaVisina = ZgolemenaVisina(2.9)
    End Function

    ''' <summary>
    ''' After confirmation, focus returns to the first filter field, matching the focus DrugoLoad
    ''' sets.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

#End Region

    ''' <summary>
    ''' Reads the form state at the moment the report is run; nothing is cached between runs except
    ''' GrKupObj and GrArt.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()

        ' The date is passed on as a string converted from txtDo.Value.
        Dim Datum As String = Convert.ToString(txtDo.Value)

        Dim VkZbir As KojaCena = KojaCena.Krajna
        Dim Vid As String = ""
        Dim OrgEd As String = ""
        Dim Patnik As String = ""
        Dim lGrup1 As String = lstGradovi.DajCekiraniPoNovo
        Dim lRegion As String = lstReg.DajCekiraniPoNovo
        Dim lTip As String = lstTipDokProd.DajCekiraniPoNovo
        Dim Pod1 As DaNe = DaNe.Ne
        Dim Pod2 As DaNe = DaNe.Ne
        Dim Pod3 As DaNe = DaNe.Ne
        Dim Pod4 As DaNe = DaNe.Ne
        Dim Pod5 As DaNe = DaNe.Ne
        Dim Pod6 As DaNe = DaNe.Ne
        Dim Pod7 As DaNe = DaNe.Ne
        Dim PocVo As DaNe = DaNe.Ne
        Dim KolPo As String = "6"
        Dim TipKup As String = lstTipKup.DajCekiraniSoNavodnici
        Dim KomKomerc As String = "N"
        ' "M" by default and "G" when optGod is checked; optMesec itself is never read here.
        Dim KojaOpr As String = "M"
        Dim nasVidProd As String = lstVidProdObj.SelektiranaSifra.Trim

        Dim NasTipKomint As String

        NasTipKomint = lstSifTip.SelektiranaSifra.Trim

        ' Each PodN is Da only when its checkbox is checked; because Proveri unchecks a box when
        ' its text is cleared, a hidden box cannot send Da.
        If chKPod1.Checked Then
            Pod1 = DaNe.Da
        End If

        If chKPod2.Checked Then
            Pod2 = DaNe.Da
        End If

        If chKPod3.Checked Then
            Pod3 = DaNe.Da
        End If

        If chKPod4.Checked Then
            Pod4 = DaNe.Da
        End If

        If chKPod5.Checked Then
            Pod5 = DaNe.Da
        End If

        If chKPod6.Checked Then
            Pod6 = DaNe.Da
        End If

        If chKPod7.Checked Then
            Pod7 = DaNe.Da
        End If

        If chKomKomerc.Checked Then
            KomKomerc = "D"
        End If

        If optGod.Checked Then
            KojaOpr = "G"
        End If

        ' The typed digit count is passed as raw text and only when chPocnuvaSo is checked;
        ' otherwise "6" is sent.
        If chPocnuvaSo.Checked Then
            PocVo = DaNe.Da
            KolPo = txtKolkuMesta.Text
        End If

        ' Priority is single code, then group, then checked list. A single code goes into Vid and
        ' leaves OrgEd empty, while the other two sources fill OrgEd. For example, with txtOrgEd
        ' empty and txtGOrgEd = "5", group 5 is loaded and its org unit string becomes OrgEd; if
        ' the load fails, OrgEd stays "" and no message is shown here.
        If txtOrgEd.Text.Trim <> "" Then
            Vid = txtOrgEd.Text.Trim
        ElseIf txtGOrgEd.Text.Trim <> "" And txtOrgEd.Text.Trim = "" Then
            Dim cGrOrg As New BazaGrOrg
            Dim GreskaGrOrg As Greski
            If cGrOrg.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, GreskaGrOrg) Then
                OrgEd = cGrOrg.DajNizaOrgEd
            End If
        Else
            OrgEd = lstOrgEd.DajCekiraniPoNovo
        End If

        ' Same priority as the org-unit branch, but the text is not trimmed, so a field holding
        ' only spaces counts as a value and wins over the group and the list.
        If txtPat.Text <> "" Then
            Patnik = txtPat.Text
        ElseIf txtGrPat.Text <> "" And txtPat.Text = "" Then
            Dim cGrPat As New BazaGrPat
            Dim GreskaGrPat As Greski
            If cGrPat.Podigni(txtGrPat.Text, PodigniOpcii.Postoecki, GreskaGrPat) Then
                Patnik = cGrPat.DajNizaPatnici
            End If
        Else
            Patnik = lstPat.DajCekiraniPoNovo
        End If

        ' The first argument is the fixed "G". GrKupObj and GrArt go through as Nothing when their
        ' pop-ups never returned data.
        IzvKomerc.ProdPoArtPatKumul("G", Vid, OrgEd, Datum, txtArtOd.Text,
                                    txtArtDo.Text, txtSifraOd.Text, txtSifraDo.Text, txtKom.Text, txtGr.Text,
                                    txtPodg.Text, txtLok.Text.Trim, TipKup, txtBrandOd.Text, txtNivo.Text,
                                    txtPod1.Text, txtPod2.Text, txtPod3.Text, txtPod4.Text, txtPod5.Text,
                                    txtPod6.Text, txtPod7.Text, lRegion, lGrup1, KojaOpr, lTip, Patnik,
                                    txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text,
                                    txtDrugo6.Text, txtDrugo7.Text, nasVidProd, txtIstTek.Text, Pod1,
                                    Pod2, Pod3, Pod4, Pod5, Pod6, Pod7, PocVo, KolPo, txtDivizija.Text, GrKupObj, GrArt, KomKomerc, NasTipKomint)
    End Sub

    ''' <summary>
    ''' Typing a single org unit clears the group field and unchecks the list, so IzvrsiPrikaz does
    ''' not silently ignore a visible choice.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub

    ''' <summary>
    ''' The reverse case: a group code clears the single code and the list checks.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub

    ''' <summary>
    ''' Checking any list entry clears both text fields, because IzvrsiPrikaz would otherwise prefer
    ''' them over the list.
    ''' </summary>
    Private Sub lstOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOrgEd.Validated
        If lstOrgEd.DaliECekirano = True Then
            txtOrgEd.Text = ""
            txtGOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the org-unit rule for txtPat; the group field and the list are cleared.
    ''' </summary>
    Private Sub txtPat_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPat.Validated
        If txtPat.Text <> "" Then
            lstPat.Decekiraj()
            txtGrPat.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' A checked lstPat entry clears both text fields for the same priority reason as lstOrgEd.
    ''' </summary>
    Private Sub lstPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstPat.Validated
        If lstPat.DaliECekirano = True Then
            txtPat.Text = ""
            txtGrPat.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' A group code clears the single code and the list checks.
    ''' </summary>
    Private Sub txtGrPat_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtGrPat.Validated
        If txtGrPat.Text <> "" Then
            lstPat.Decekiraj()
            txtPat.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Each of the seven breakdown fields shows or hides its own contra checkbox through Proveri.
    ''' </summary>
    Private Sub txtPod1_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPod1.Validated
        Proveri(txtPod1, chKPod1)
    End Sub

    Private Sub txtPod2_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPod2.Validated
        Proveri(txtPod2, chKPod2)
    End Sub

    Private Sub txtPod3_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPod3.Validated
        Proveri(txtPod3, chKPod3)
    End Sub

    Private Sub txtPod4_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPod4.Validated
        Proveri(txtPod4, chKPod4)
    End Sub

    Private Sub txtPod5_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPod5.Validated
        Proveri(txtPod5, chKPod5)
    End Sub

    Private Sub txtPod6_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPod6.Validated
        Proveri(txtPod6, chKPod6)
    End Sub

    Private Sub txtPod7_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPod7.Validated
        Proveri(txtPod7, chKPod7)
    End Sub

    ''' <summary>
    ''' A non-blank field shows the checkbox. Blank or whitespace-only text first unchecks it and
    ''' then hides it, so an earlier check does not survive after the code is removed.
    ''' </summary>
    Private Function Proveri(ByVal txt As TextBox, ByVal ch As OpstCheckBox) As String
        If txt.Text.Trim <> "" Then
            ch.Visible = True
        Else
            ch.CheckState = CheckState.Unchecked
            ch.Visible = False
        End If
    End Function

    ''' <summary>
    ''' Tags each filtered text field with its privilege name before RazresiPrivil receives the
    ''' whole form, since the resolver sees only the tags that are already set.
    ''' </summary>
    Private Sub PostaviPrivFilt()

        txtDrugo1.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt1
        txtDrugo2.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt2
        txtDrugo3.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt3
        txtDrugo4.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt4
        txtDrugo5.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt5
        txtDrugo6.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt6
        txtDrugo7.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt7

        txtPod1.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup1
        txtPod2.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup2
        txtPod3.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup3
        txtPod4.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup4
        txtPod5.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup5
        txtPod6.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup6
        txtPod7.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup7

        txtKom.PrivFiltIme = PrivFilt.IminjaPrivil.Kto

        ' A new PrivFilt instance applies the current permission option AktMoznost to the tagged
        ' fields on this form.
        cPrivFilt = New PrivFilt
        cPrivFilt.RazresiPrivil(Me, AktMoznost)

    End Sub

    ''' <summary>
    ''' The chosen value comes back later through wPopUpKomint's VratiPodatoci event, not from this
    ''' call.
    ''' </summary>
    Private Sub btnGrKup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrKup.Click  'primer za pop-up panel
        wPopUpKomint.Aktiviraj()
    End Sub

    ''' <summary>
    ''' Reads the pop-up's GrKup property instead of the event argument; each return overwrites the
    ''' earlier choice, which then persists across report runs.
    ''' </summary>
    Private Sub wPopUpKomint_VratiPodatoci(ByVal Grkup As String) Handles wPopUpKomint.VratiPodatoci                     'primer za pop-up panel
        GrKupObj = wPopUpKomint.GrKup
    End Sub

    Private Sub btnGrArt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrArt.Click
        wPopUpArt.Aktiviraj()
    End Sub

    ''' <summary>
    ''' Reads GrArt from the pop-up and ignores the event argument; the latest return replaces any
    ''' earlier value.
    ''' </summary>
    Private Sub wPopUpArt_VratiPodatoci(ByVal Grkup As String) Handles wPopUpArt.VratiPodatoci
        GrArt = wPopUpArt.GrArt
    End Sub

    ''' <summary>
    ''' Re-applies the remembered document-type checks on every repaint, before the base class
    ''' paints.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        lstTipDokProd.CekirajPoZapameteno()
        MyBase.OnPaint(e)
    End Sub

End Class
