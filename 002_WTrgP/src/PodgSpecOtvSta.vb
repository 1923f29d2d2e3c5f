''' <summary>
''' Collects filter, grouping and display options for a report and hands them all to
''' IzvFin.SpecOtvSta. NacrtajEkran creates and places the controls, and DrugoLoad then fills lists
''' and captions and sets defaults. The Validated and CheckedChanged handlers keep dependent
''' controls consistent while the user edits: they show, hide, uncheck or clear boxes that only make
''' sense together. IzvrsiPrikaz turns the control state into DaNe flags, strings and dates and
''' passes them by position. The KupDob property must be set before the form loads, because sKupDob
''' drives captions, the internal name and the KupuvacDobavuvac choice.
''' </summary>
Public Class PodgSpecOtvSta
    Inherits PodgOpst

#Region " Sobiranje i Prikaz na Podatocite "
    ''' <summary>
    ''' Created in PostaviPrivFilt at the end of DrugoLoad and kept for the rest of the form's
    ''' lifetime.
    ''' </summary>
    Dim cPrivFilt As PrivFilt
    Dim StoricMaxSifArt As String = TekParam.StoricMaxSifArt.Trim

    ''' <summary>
    ''' Both values are read once when the form is constructed. IzvrsiPrikaz blanks ImeParBaza when
    ''' chParBaza is unchecked and reloads it after the report call, so every run starts from the
    ''' configured value. SiteOdobr equal to "N" starts chSiteOdobr unchecked; any other value
    ''' starts it checked.
    ''' </summary>
    Dim ImeParBaza As String = TekParam.ZemiStr("Paralelna_Baza"), SiteOdobr As String = TekParam.ZemiStr("SpecOtvSta_SiteOdobr")
    ''' <summary>
    ''' Only the value "E" adds chEOS to the display group in NacrtajEkran.
    ''' </summary>
    Dim IzvAgencija As String = TekParam.ZemiStr("IzvAgencija")

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    ''' <summary>
    ''' Expected to be "1" or "2" and set through KupDob before loading. "1" selects the first set
    ''' of captions in DrugoLoad, and any other value selects the second. "2" switches KupDobView to
    ''' Dobavuvac. The raw value is also passed to the report.
    ''' </summary>
    Dim sKupDob As String

    ''' <summary>
    ''' Gives a distinct name per user and per sKupDob value. For example, the user name followed by
    ''' "1SpecOtvSta" differs from the same user's "2SpecOtvSta".
    ''' </summary>
    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot + sKupDob + "SpecOtvSta"
    End Function


    ''' <summary>
    ''' The base constructor receives an empty first argument plus AktMoznost, which PostaviPrivFilt
    ''' later uses. The designer controls are created afterwards.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Controls are placed in the order they are added. Each NovContainer/NovGroup/NovBezGroup call
    ''' is closed by its matching Zavrsi call before the next one opens, and the NadoluTek calls add
    ''' extra vertical space between fields. Moving a DodPole line therefore moves the control on
    ''' screen.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)

        NovBezGroup()
        DodPoleMe("prazen", 17, lblDevSpec, chDevSpec)
        DodPoleMe("prazen", 13, lblKupDob, chKupDob)
        NadoluTekMe(0.5)
        DodPoleOpisMe("podr", 2, lblPodr, txtPodr, lblPodrOpis, 15)
        DodPoleOpisMe("m-kto_anal", 8, lblKto, txtKto, lblImeKto, 10)
        DodPoleOpisMe("m-kto_anal", 8, lblKtoKontra, txtKtoKontra, lblImeKtoKontra, 10)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("m-nivo", 3, lblNivo, txtNivo, lblImeNivo, 10)
        DodPoleMe("prazen", 15, lblchNivo, chNivo)
        DodPoleDesnoOpisMe("prazen", 2, lblNivoIstTek, txtNivoIstTek, lblNivoOpisIstTek, 20)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komerc"), 3, lblKomerc, txtKomerc, lblImeKomerc, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("g-patnici"), 6, lblGPat, txtGPat, lblImeGPat, 10)
        DodPoleOpisMe("prazen", 2, lblIstTek, txtIstTek, lblOpisIstTek, 10)
        DodPoleMe("p-group_by", 15, lblGroup, lstGroup)
        DodPoleMe("prazen", 15, lblStavki, chStavki)
        DodPoleMe("prazen", 15, lblSamoGrupi, chSamoGrupi)
        DodPoleMe("prazen", 5, lblTopN, txtTopN)

        ZavrsiNovBezGroup()
        '-------------------
        NovGroupRadio(grboxPoSto, pnlLev, "p-sortiraj")
        DodPoleRadio("p-po_datdok", optPoDatDok)
        DodPoleRadio("p-po_datdosp", optPoDatDosp)

        optPoDatDok.Checked = True
        ZavrsiGroupRadio(190)

        NovContainer(pnlDesen)

        NovTabCelAnchorGore(MojTabCel, 570)

        NovTabEden("tab_osn", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)
        NovGroup(grboxKomint, "p-kup_dob")
        DodPoleOpis("od", 6, lblSifra, txtSifraOd, lblImeSifra, 15)
        DodPole("prazen", 15, lblChKomint, chKomint)
        NadoluTek(0.1)
        DodPoleOpis("do", 6, lblSifraDo, txtSifraDo, lblImeSifraDo, 15)
        DodPole("Ime", 6, lblImeKomint, txtImeOd)
        DodPoleDesnoTxt(1, 6, lblImeKomint, txtImeDo)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)
        ZavrsiGroup(400)
        NovGroup(grboxSelect, "prazen")

        DodPole("mp-Datum_dok", 8, lblFraOd, txtFraOd)
        DodPoleDesnoTxt(1, 8, lblFraOd, txtFraDo)
        DodPole("prazen", 10, lblch, chSite)
        DodPole("p-dat_upl", 8, lblDatUplOd, txtDatUplOd)
        DodPoleDesnoTxt(1, 8, lblDatUplOd, txtDatUplDo)
        DodPole("prazen", 10, lblch1, chSite1)
        DodPole("p-datdosp", 8, lblDatFaktOd, txtDatFaktOd)
        DodPoleDesnoTxt(1, 8, lblDatFaktOd, txtDatFaktDo)
        DodPole("prazen", 10, lblch2, chSite2)

        DodPole("m-datnal", 8, lblDatNalOd, txtDatNalOd)
        DodPoleDesnoTxt(1, 8, lblDatNalOd, txtDatNalDo)
        DodPole("prazen", 10, lblch3, chSite3)

        ZavrsiGroup(400)
        'nov check box
        '---
        NovGroupCheckBox(grboxPrik, MojTabOsnoven, "p-prik")
        DodPoleCheckBox("prazen", chSiteOdobr)
        DodPoleCheckBox("prazen", chIKupIDob)
        DodPoleCheckBox("prazen", chISiteKupDob)
        DodPoleCheckBox("prazen", chKupDobCel)
        DodPoleCheckBox("p-nezatv_upl", chPrikNezatvUpl)
        ' chEOS is added only when the agency parameter equals "E"; otherwise it is not placed in
        ' this group.
        If IzvAgencija = "E" Then
            DodPoleCheckBox("p-izveos", chEOS)
        End If
        DodPoleCheckBox("izv-za-zatv", chZaZatv)
        ZavrsiGroupCheckBox(190)

        ' This group is built only when the Paralelna_Baza parameter is non-blank.
        If ImeParBaza.Trim <> "" Then
            NovGroupCheckBox(grboxBaza2, MojTabOsnoven, "p-par_baza")
            DodPoleCheckBox("p-da_ne", chParBaza)
            DodPoleCheckBox("p-prik_zaedno", chGrupiran)
            ZavrsiGroupCheckBox(190)
        End If
        '-------------------
        NovTabEden("p-dr_filtri", MojTabPrv, MojTabCel)
        NovContainer(MojTabPrv)
        NovGroup(grboxOrgEd, MojTabPrv, "p-OE")
        DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPole("p-po_izbor", 10, lblLstOE, lstOrgEd)
        NadoluTekMe(2)
        ZavrsiGroup(400)
        NovBezGroup()
        DodPoleMe("p-saldo", 6, lblSaldo, txtSaldoOd)
        DodPoleMeDesnoTxt(1, 6, lblSaldo, txtSaldoDo)
        DodPoleOpisMe("m-val", 6, lblVal, txtVal, lblImeVal, 10)
        DodPoleOpisMe("prazen", 4, lblSifraTip, txtSifraTip, lblImeSifraTip, 10)

        DodPoleMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, lstTipKup)
        NadoluTekMe(1.8)
        DodPoleMe("prazen", 15, lblChTipKup, chTipKup)

        DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)
        NadoluTekMe(1.8)

        DodPoleMe("m-region", 12, lblReg, lstReg)
        NadoluTekMe(1.8)

        DodPoleMe("m-kto_anal", 18, lblKonta, lstKonta)

        ZavrsiNovBezGroup()
        '------------
        NovTabEden("p-TD", MojTabVtor, MojTabCel)
        NovContainer(MojTabVtor)
        NovBezGroup()
        DodPoleMe("p-TD", 16, lblTipDokLst, lstTipDok)
        NadoluTekMe(5)
        DodPoleMe("p-brdok_pocso", 6, lblBrPocSo, txtBrPocSo)
        DodPoleMe("saldo-dok-od-do", 6, lblSaldoFakt, txtSaldoFaktOd)
        DodPoleMeDesnoTxt(1, 6, lblSaldoFakt, txtSaldoFaktDo)
        ZavrsiNovBezGroup()
        '------------
        NovTabEden("podelba", MojTabPodelba, MojTabCel)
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

        DefContainer()

    End Sub

    ''' <summary>
    ''' Runs after NacrtajEkran, so every control already exists. It sets captions from resources,
    ''' fills the lists, adjusts positions and sets defaults. PostaviPrivFilt is called near the
    ''' end, once all controls are in place.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtPodr
        lblPodrOpis.Text = resTek.GetStrRob("p-opispodr")

        chSite.Text = resTek.GetStrRob("p-check")
        lblch.Top = chSite.Top
        chSite1.Text = resTek.GetStrRob("p-check")
        lblch1.Top = chSite1.Top
        ' Assigning a date Value can raise the ValueChanged handlers, which uncheck chSite and
        ' chSite1. The "all" boxes are therefore checked only after the dates are set. Reversing
        ' the order would leave them cleared and turn the date filter on.
        txtDatUplOd.Value = DatVre.PrvDatumGod(Now)
        txtFraOd.Value = DatVre.PrvDatumGod(Now)
        chSite.CheckState = CheckState.Checked
        chSite1.CheckState = CheckState.Checked

        chSite2.Text = resTek.GetStrRob("p-check")
        chSite3.Text = resTek.GetStrRob("p-check")
        ' The same ordering applies here. The txtDatFaktOd default is based on a fixed date
        ' string, while txtDatNalOd starts from the current year.
        txtDatFaktOd.Value = DatVre.PrvDatumGod("01.01.2000")
        txtDatNalOd.Value = DatVre.PrvDatumGod(Now)
        chSite2.CheckState = CheckState.Checked
        chSite3.CheckState = CheckState.Checked

        lstTipKup.Height = 70
        lstTipKup.Width = 200
        lstTipKup.PopolniLista("Gtipkup")

        chKomint.Text = resTek.GetStrRob("p-kontra")
        chTipKup.Text = resTek.GetStrRob("p-kontra")
        ' chKomint stays hidden until txtSifraOd is validated with text (see Proveri).
        chKomint.Visible = False

        chKPod1.Text = resTek.GetStrRob("p-kontra")
        chKPod2.Text = resTek.GetStrRob("p-kontra")
        chKPod3.Text = resTek.GetStrRob("p-kontra")
        chKPod4.Text = resTek.GetStrRob("p-kontra")
        chKPod5.Text = resTek.GetStrRob("p-kontra")
        chKPod6.Text = resTek.GetStrRob("p-kontra")
        chKPod7.Text = resTek.GetStrRob("p-kontra")
        ' Each chKPod box becomes visible only after its matching txtPod field is validated with
        ' text.
        chKPod1.Visible = False
        chKPod2.Visible = False
        chKPod3.Visible = False
        chKPod4.Visible = False
        chKPod5.Visible = False
        chKPod6.Visible = False
        chKPod7.Visible = False
        chTipKup.Visible = False

        chSiteOdobr.Text = resTek.GetStrRob("p-site_odobr")
        If SiteOdobr = "N" Then
            chSiteOdobr.Checked = False
        Else
            chSiteOdobr.Checked = True
        End If

        ' Captions for the three customer/supplier boxes depend on sKupDob. "1" takes one resource
        ' set, and anything else takes the other.
        If sKupDob = "1" Then
            chKupDob.Text = resTek.GetStrRob("p-i_kako_dob")
            chISiteKupDob.Text = resTek.GetStrRob("p-isite_dob")
            chKupDobCel.Text = resTek.GetStrRob("p-dob_cela_kart")
        Else
            chKupDob.Text = resTek.GetStrRob("p-i_kako_kup")
            chISiteKupDob.Text = resTek.GetStrRob("p-isite_kup")
            chKupDobCel.Text = resTek.GetStrRob("p-kup_cela_kart")
        End If
        chKupDob.Font = New Font(TekProm.fontTekNum, 9, FontStyle.Bold)
        chZbirno.Text = resTek.GetStrRob("p-zb_pokomint")

        lstTipDok.PopolLstOdProcedura("sp_Matic_Pregled", "AnalKupDob", "D")
        lstTipDok.Height = 150
        lstTipDok.Width = 200

        chStavki.CheckState = CheckState.Checked
        chStavki.Text = resTek.GetStrRob("p-stavki")

        ' The default "I" matters: the txtKomerc and txtGPat handlers offer chPrikNezatvUpl only
        ' while txtIstTek is exactly "I".
        txtIstTek.Text = "I"
        lblOpisIstTek.Text = resTek.GetStrRob("p-ist_tek")
        lblNivoOpisIstTek.Text = resTek.GetStrRob("p-ist_tek")

        ' Moves chNivo and its label 160 pixels left and narrows them. Then txtNivoIstTek is
        ' aligned under txtNivo, with its description and label placed to its right.
        chNivo.Left = chNivo.Left - 160
        chNivo.Width = chNivo.Width - 15
        lblchNivo.Left = lblchNivo.Left - 160
        lblchNivo.Width = lblchNivo.Width - 10


        txtNivoIstTek.Text = "I"
        txtNivoIstTek.Left = txtNivo.Left
        lblNivoOpisIstTek.Left = txtNivoIstTek.Left + 30
        lblNivoOpisIstTek.Width = lblNivoOpisIstTek.Width + 50
        lblNivoIstTek.Left = lblNivoOpisIstTek.Left + 200


        lstGradovi.Height = 70
        lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")
        lstReg.Height = 70
        lstReg.Width = 200
        lstReg.PopolniLista("Gregion")

        ' The caption of the second account field is extended with chKupDob's text. The field
        ' stays hidden until chKupDob is checked.
        lblKtoKontra.Text = lblKtoKontra.Text & chKupDob.Text
        lblKtoKontra.Visible = False
        txtKtoKontra.Visible = False
        lblImeKtoKontra.Visible = False
        lstGroup.Height += 5
        ' Must run before the lblTopN caption below, which reads lstGroup.SelectedItem.
        PopolniGroup()

        lstKonta.PopolLstOdProcedura("sp_ListBoxKta", "", "-1")
        lstKonta.Height += 47

        ' Places the sort group to the right of grpKadePrikazi, 10 pixels apart, at the same
        ' height.
        grboxPoSto.Top = grpKadePrikazi.Top
        grboxPoSto.Left = grpKadePrikazi.Left + grpKadePrikazi.Width + 10

        '---> IKupIDob <<<------
        chIKupIDob.Text = resTek.GetStrRob("p-ikup_idob")

        lstOrgEd.Height = 80
        lstOrgEd.Width = 200
        lstOrgEd.PopolniLista("OrgEd")

        IminjataPostavi()

        chSamoGrupi.Text = resTek.GetStrRob("p-prik_samo_grp")
        chDevSpec.Text = resTek.GetStrRob("p-dev_spec")
        ' The currency fields appear only when chDevSpec is checked or txtTopN is emptied.
        lblVal.Visible = False
        txtVal.Visible = False
        ' This needs PopolniGroup to have run first, because the caption includes the selected
        ' grouping.
        ' Mono's GetItemText throws on Nothing where .NET gives "".
        lblTopN.Text = resTek.GetStrRob("p-top") + " " + txtTopN.Text + " " + If(lstGroup.SelectedItem Is Nothing, "", lstGroup.GetItemText(lstGroup.SelectedItem))

        ' Hidden until the txtKomerc or txtGPat handler finds the conditions for showing them.
        lblPrikNeplUpl.Visible = False
        chPrikNezatvUpl.Visible = False
        grboxKomint.Top -= 20
        grboxSelect.Top -= 30
        grboxPrik.Top -= 37

        ' The second-database group is lined up beside the display group, using the position it
        ' has after the upward shift above.
        grboxBaza2.Top = grboxPrik.Top
        grboxBaza2.Left = grboxPrik.Left + grboxPrik.Width + 10

        ' The txtPod PrivFiltIme values are set inside PostaviPrivFilt before RazresiPrivil runs,
        ' so it sees them.
        PostaviPrivFilt()

        ' chNivo stays hidden until txtNivo is validated with text.
        chNivo.Text = resTek.GetStrRob("p-kontra")
        chNivo.Visible = False
    End Sub
    ''' <summary>
    ''' Replaces the designer names of selected controls with short fixed names. Only the controls
    ''' listed here are renamed; for example, txtPod6 and txtPod7 keep theirs.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtPod1.Name = "tPod1"
        txtPod2.Name = "tPod2"
        txtPod3.Name = "tPod3"
        txtPod4.Name = "tPod4"
        txtPod5.Name = "tPod5"
        chStavki.Name = "cStavki"
        chParBaza.Name = "cParBaza"
        txtPodr.Name = "tPodr"
        txtKto.Name = "tKto"
        txtKtoKontra.Name = "tKtoKontra"
        txtSifraOd.Name = "tSifraOd"
        txtSifraDo.Name = "tSifraDo"
        txtNivo.Name = "tNivo"
        txtSifraTip.Name = "tSifraTip"
        txtKomerc.Name = "tKomerc"
        txtGPat.Name = "tGPat"
        txtIstTek.Name = "tIstTek"
        chTipKup.Name = "cTipKup"
        chKomint.Name = "cKomint"
        chZbirno.Name = "cZbirno"
        chSiteOdobr.Name = "cSiteOdobr"
        txtImeOd.Name = "tImeOd"
        txtImeDo.Name = "tImeDo"
        optPoDatDok.Name = "oPoDatDok"
        optPoDatDosp.Name = "oPoDatDosp"
        lstGroup.Name = "lGroup"
        chIKupIDob.Name = "cIKupIDob"
        chISiteKupDob.Name = "cISiteKupDob"
        chKupDob.Name = "cKupDob"
        chKupDobCel.Name = "cKupDobCel"
        grboxPoSto.Name = "gPoSto"
        txtDivizija.Name = "tDivizija"
        chSamoGrupi.Name = "cSamoGrupi"
        txtTopN.Name = "tTopN"
        lstTipDok.Name = "lcTipDok"
        chDevSpec.Name = "cDevSpec"
        txtVal.Name = "tVal"
        txtBrPocSo.Name = "tBrPocSo"
    End Sub


    ''' <summary>
    ''' Returns focus to txtPodr, the same control that gets focus when the form loads.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtPodr
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    ''' <summary>
    ''' Adds six grouping entries, each with an empty code. Because the codes are all the same,
    ''' IzvrsiPrikaz and lstGroup_Validated tell the entries apart only by index (0 to 5).
    ''' Reordering or inserting an Add changes which report grouping each entry triggers.
    ''' </summary>
    Private Sub PopolniGroup()
        'Popolnuvanje na group.
        Dim ListaGroupBy As New ArrayList
        lstGroup.Font = New Font(TekProm.fontTekNum, 9)
        With ListaGroupBy
            .Add(New ArrListBox(resTek.GetStrRob("komint"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("m-region"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-grad"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("meni-OE"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-komerc"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("podelba6"), ""))
        End With
        With lstGroup
            .DataSource = ListaGroupBy
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    ''' <summary>
    ''' Reads every control, converts check boxes into DaNe flags, and builds account, name and date
    ''' strings. It rejects an out-of-range TopN, then calls IzvFin.SpecOtvSta with all of them as
    ''' positional arguments.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Const True1 As Boolean = True

        Dim KupDobView As KupuvacDobavuvac = KupuvacDobavuvac.Kupuvac
        Dim NepotrebniAnaliticki As DaNe = DaNe.Ne, IzvDin As DaNe = DaNe.Ne
        Dim Pod1 As DaNe = DaNe.Ne, Pod2 As DaNe = DaNe.Ne, Pod3 As DaNe = DaNe.Ne, Pod4 As DaNe = DaNe.Ne
        Dim Pod5 As DaNe = DaNe.Ne, Pod6 As DaNe = DaNe.Ne, Pod7 As DaNe = DaNe.Ne
        ' Each date pair stays Nothing unless its "all" box is unchecked, and is passed to the
        ' report that way.
        Dim Dat1 As String, Dat2 As String, Dat3 As String, Dat4 As String
        Dim Dat7 As String, Dat8 As String, Dat9 As String, Dat10 As String
        ' Starts as "crSpecOtvSta". Grouping index 3 replaces it, and a checked chDevSpec replaces
        ' it again later, so the currency variant wins when both apply.
        Dim J1 As Integer, StrSQLnaTip As String = "crSpecOtvSta"
        Dim TekstIms As String = "", PoTipKupine As DaNe = DaNe.Ne
        Dim TekstOdstrel As String, TekstDo As String
        Dim J As Integer, SamoZbirni As DaNe = DaNe.Ne
        ' bPoDatDok defaults to Da and becomes Ne only when optPoDatDosp is selected.
        Dim bPoDatDok As DaNe = DaNe.Da, TipDoks As String = lstTipDok.DajCekirani
        Dim FaktPoVal As DaNe = DaNe.Ne, PoStavki As DaNe = DaNe.Da, PrikSiteOdobr As DaNe = DaNe.Da
        Dim Gradovi As String = lstGradovi.DajCekirani, Regioni As String = lstReg.DajCekirani
        ' Grupacii keeps "K" for index 0 and for any index that no branch below handles.
        Dim Grupacii As String = "K", KontoList As String = lstKonta.DajCekiraniSoNavodnici
        Dim IKupIDob As DaNe = DaNe.Ne, ISiteKupDob As DaNe = DaNe.Ne
        Dim PoKupCel As DaNe = DaNe.Ne, SamoGrupi As DaNe = DaNe.Ne
        Dim PodOsnovni As Integer = 0, PrikDeviz As DaNe = DaNe.Ne
        ' Both values are replaced with wide bounds further down when their text box is empty.
        Dim SaldoOdDin As Decimal = Konv.ObjVoDec(txtSaldoOd.Text), SaldoDoDin As Decimal = Konv.ObjVoDec(txtSaldoDo.Text)
        Dim IzvDoEOS As DaNe = DaNe.Ne, ZaZatv As DaNe = DaNe.Ne, PoNivo As DaNe = DaNe.Ne
        Dim OrgEd As String, GOrgEd As String, TopNPoredok As Integer

        If chNivo.CheckState = CheckState.Checked Then
            PoNivo = DaNe.Da
        End If

        ' Any value outside 0..30000 shows the message and stops. For example, 30001 aborts before
        ' anything is sent to the report.
        TopNPoredok = Konv.ObjVoInt(txtTopN.Text)
        If TopNPoredok < 0 OrElse TopNPoredok > 30000 Then
            Msg.Por("Vn1do30000")
            Exit Sub
        End If

        ' Only one org-unit source is used, in this order: txtOrgEd text, then the txtGOrgEd group
        ' expanded through BazaGrOrg into a list, then the items checked in lstOrgEd. If Podigni
        ' does not return True, GOrgEd remains Nothing.
        If txtOrgEd.Text.Trim <> "" Then
            OrgEd = txtOrgEd.Text.Trim : GOrgEd = ""
        ElseIf txtGOrgEd.Text.Trim <> "" And txtOrgEd.Text.Trim = "" Then
            With New BazaGrOrg
                If .Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, Nothing) = True1 Then GOrgEd = .DajNizaOrgEd
            End With
            OrgEd = ""
        Else
            OrgEd = "" : GOrgEd = lstOrgEd.DajCekirani
        End If

        ' The grouping is taken from TopIndex, the first visible item of lstGroup, which is also
        ' selected. Index 0 sets PodOsnovni to 1, 1 gives "R", 2 gives "G", 3 switches
        ' StrSQLnaTip, 4 gives "P" and 5 gives "6".
        J1 = lstGroup.TopIndex
        lstGroup.SetSelected(J1, True)
        If lstGroup.TopIndex = 0 Then
            PodOsnovni = 1
        ElseIf lstGroup.TopIndex = 1 Then
            Grupacii = "R"
        ElseIf lstGroup.TopIndex = 2 Then
            Grupacii = "G"
        ElseIf lstGroup.TopIndex = 3 Then
            StrSQLnaTip = "crSpecOtvStaOrgEd"
        ElseIf lstGroup.TopIndex = 4 Then
            Grupacii = "P"
        ElseIf lstGroup.TopIndex = 5 Then
            Grupacii = "6"
        End If

        If sKupDob = "2" Then
            KupDobView = KupuvacDobavuvac.Dobavuvac
        End If

        If chSite.Checked = False Then Dat3 = Convert.ToString(txtFraOd.Value) : Dat4 = Convert.ToString(txtFraDo.Value)
        If chSite1.Checked = False Then Dat9 = Convert.ToString(txtDatUplOd.Value) : Dat10 = Convert.ToString(txtDatUplDo.Value)


        ' Unchecked: the view follows sKupDob and TekstIms becomes "1" or "2". Checked: the view
        ' becomes IKupIDob with an empty TekstIms. This replaces the choice made just above.
        If chKupDob.CheckState = CheckState.Unchecked Then
            If sKupDob = "1" Then
                KupDobView = KupuvacDobavuvac.Kupuvac
                TekstIms = "1"
            Else
                KupDobView = KupuvacDobavuvac.Dobavuvac
                TekstIms = "2"
            End If
        Else
            KupDobView = KupuvacDobavuvac.IKupIDob
            TekstIms = ""
        End If
        Dim AktPristap As PodreduvanjeArtikli
        ' Only "A" selects ordering by name; any other text, including empty, selects ordering by
        ' code. txtPodr_Validated upper-cases the entry, so a lowercase "a" also works once
        ' validated.
        If Trim(txtPodr.Text) = "A" Then
            AktPristap = PodreduvanjeArtikli.PoIme
        Else
            AktPristap = PodreduvanjeArtikli.PoSifra
        End If

        If chSite2.Checked = False Then Dat1 = Convert.ToString(txtDatFaktOd.Value) : Dat2 = Convert.ToString(txtDatFaktDo.Value)
        If chSite3.Checked = False Then Dat7 = Convert.ToString(txtDatNalOd.Value) : Dat8 = Convert.ToString(txtDatNalDo.Value)

        ' Pads the upper name bound with "z" up to 25 characters. For example, "Mar" (3
        ' characters) gets 22 "z" appended to form TekstDo. A name of 25 or more characters gets
        ' no padding.
        If txtImeDo.Text.Trim <> "" Then
            For J = 1 To 25 - Len(txtImeDo.Text.Trim)
                TekstOdstrel += "z"
            Next
        End If

        If txtImeDo.Text.Trim <> "" Then
            TekstDo = txtImeDo.Text.Trim + TekstOdstrel
        ElseIf txtImeOd.Text.Trim <> "" Then
            For J = 1 To 25 - Len(txtImeOd.Text.Trim)
                TekstOdstrel += "z"
            Next
            TekstDo = txtImeOd.Text.Trim + TekstOdstrel
        Else
            TekstDo = ""
        End If

        'Prave listata so tipovi....
        Dim TI As String
        ' Builds the quoted list of checked lstTipKup items; chTipKup then sets IzvDin.
        TI = lstTipKup.DajCekiraniSoNavodnici
        If chKomint.CheckState = CheckState.Checked Then NepotrebniAnaliticki = DaNe.Da
        If chTipKup.CheckState = CheckState.Checked Then IzvDin = DaNe.Da


        ' A chKPod box can be checked only while visible. Proveri unchecks it whenever its field
        ' is emptied, so a hidden box cannot set its flag.
        If chKPod1.Checked = True1 Then Pod1 = DaNe.Da
        If chKPod2.Checked = True1 Then Pod2 = DaNe.Da
        If chKPod3.Checked = True1 Then Pod3 = DaNe.Da
        If chKPod4.Checked = True1 Then Pod4 = DaNe.Da
        If chKPod5.Checked = True1 Then Pod5 = DaNe.Da
        If chKPod6.Checked = True1 Then Pod6 = DaNe.Da
        If chKPod7.Checked = True1 Then Pod7 = DaNe.Da


        ' TekParam.DaliAvic equal to "D" selects the item-level procedure; any other value selects
        ' the summary currency procedure.
        If chDevSpec.Checked = True1 Then
            If TekParam.DaliAvic = "D" Then
                StrSQLnaTip = "crDevSpecOtvStavki"
            Else
                StrSQLnaTip = "crSpecOtvStaDev"
            End If
        End If

        If chZbirno.CheckState = CheckState.Checked Then SamoZbirni = DaNe.Da
        If optPoDatDosp.Checked = True1 Then bPoDatDok = DaNe.Ne
        ' Blanking the field tells the report not to use the second database. It is restored right
        ' after the call.
        If chParBaza.Checked = False Then ImeParBaza = ""
        If chGrupiran.Checked = True1 Then FaktPoVal = DaNe.Da
        If chStavki.Checked = False Then PoStavki = DaNe.Ne
        If chSiteOdobr.Checked = False Then PrikSiteOdobr = DaNe.Ne

        If chIKupIDob.Checked = True1 Then IKupIDob = DaNe.Da
        If chISiteKupDob.Checked = True1 Then ISiteKupDob = DaNe.Da
        If chKupDobCel.Checked = True1 Then PoKupCel = DaNe.Da
        If chSamoGrupi.Checked = True1 Then SamoGrupi = DaNe.Da
        If chPrikNezatvUpl.Checked = True1 Then PrikDeviz = DaNe.Da
        If chEOS.Checked Then IzvDoEOS = DaNe.Da
        If chZaZatv.Checked = True1 Then ZaZatv = DaNe.Da

        'lista konta

        If txtKto.Text <> "" Then
            If (KontoList.Trim <> "") Then
                KontoList = KontoList & ",'" & txtKto.Text & "'"
            Else
                KontoList = KontoList & "'" & txtKto.Text & "'"
            End If
        End If
        If txtKtoKontra.Text <> "" Then
            If (KontoList.Trim <> "") Then
                KontoList = KontoList & ",'" & txtKtoKontra.Text & "'"
            Else
                KontoList = KontoList & "'" & txtKtoKontra.Text & "'"
            End If
        End If


        ' An empty bound is widened to ±99999999999999, so a missing value does not limit the
        ' balance.
        If txtSaldoOd.Text = "" Then SaldoOdDin = -99999999999999D
        If txtSaldoDo.Text = "" Then SaldoDoDin = 99999999999999D


        ' Arguments are matched by position, so adding or reordering one here must follow the
        ' parameter order of IzvFin.SpecOtvSta exactly. txtTopN is converted again here, and its
        ' value has already passed the range check.
        IzvFin.SpecOtvSta(KadeIzv, AktPristap, KontoList, txtSifraOd.Text, NepotrebniAnaliticki, txtSifraDo.Text, OrgEd, GOrgEd, Dat3, Dat4, Dat9, Dat10, KupDobView, Dat1, Dat2, txtPod1.Text, Pod1, txtPod2.Text, Pod2, TI, IzvDin, txtImeOd.Text, TekstDo, StrSQLnaTip, TekstIms, PoTipKupine, txtNivo.Text, txtKomerc.Text, SamoZbirni, bPoDatDok, TipDoks, ImeParBaza, FaktPoVal, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtSifraTip.Text, PoStavki, txtIstTek.Text, PrikSiteOdobr, Gradovi, Regioni, Grupacii, IKupIDob, ISiteKupDob, sKupDob, txtDivizija.Text, PoKupCel, SamoGrupi, Konv.ObjVoInt(txtTopN.Text), PodOsnovni, txtPod6.Text, txtPod7.Text, Pod3, Pod4, Pod5, Pod6, Pod7, txtVal.Text, PrikDeviz, txtGPat.Text, txtBrPocSo.Text, SaldoOdDin, SaldoDoDin, txtSaldoFaktOd.Text, txtSaldoFaktDo.Text, IzvDoEOS, ZaZatv, PoNivo, txtNivoIstTek.Text, Dat7, Dat8)
        ' Reloads the configured value that may have been blanked above, so the next run sees it
        ' again.
        ImeParBaza = TekParam.ZemiStr("Paralelna_Baza")
    End Sub

    ''' <summary>
    ''' Normalises the entry so the "A" comparison in IzvrsiPrikaz matches regardless of case or
    ''' spaces.
    ''' </summary>
    Private Sub txtPodr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPodr.Validated
        txtPodr.Text = UCase(txtPodr.Text.Trim)
    End Sub

    ''' <summary>
    ''' Editing either date of a range unchecks its "all" box, which turns that date filter on. The
    ''' same pattern applies to the next three handlers.
    ''' </summary>
    Private Sub txtFraOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFraOd.ValueChanged, txtFraDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    Private Sub txtDatUplOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatUplOd.ValueChanged, txtDatUplDo.ValueChanged
        chSite1.CheckState = CheckState.Unchecked
    End Sub

    Private Sub txtDatFaktOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatFaktOd.ValueChanged, txtDatFaktDo.ValueChanged
        chSite2.CheckState = CheckState.Unchecked
    End Sub
    Private Sub txtDatNalOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalOd.ValueChanged, txtDatNalDo.ValueChanged
        chSite3.CheckState = CheckState.Unchecked
    End Sub

    ''' <summary>
    ''' If any item is checked, chTipKup is shown unchecked and the loop exits at the first checked
    ''' item. If none is checked, it is hidden. With an empty list the loop body never runs, so
    ''' visibility is left as it was.
    ''' </summary>
    Private Sub lstTipKup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTipKup.Validated
        Const Cekiran As Boolean = True

        Dim J As Integer
        For J = 0 To lstTipKup.Items.Count - 1
            If lstTipKup.GetItemChecked(J) = Cekiran Then
                chTipKup.CheckState = CheckState.Unchecked
                chTipKup.Visible = True
                Exit Sub
            Else
                chTipKup.Visible = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Non-blank txtNivo shows chNivo, resetting it to unchecked; blank hides it.
    ''' </summary>
    Private Sub txtNivo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNivo.Validated
        If txtNivo.Text.Trim <> "" Then
            chNivo.Checked = False
            chNivo.Visible = True
        Else
            chNivo.Visible = False
        End If
    End Sub
    Private Sub txtSifraOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifraOd.Validated
        Proveri(txtSifraOd, chKomint)
    End Sub
    Private Sub txtPod1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod1.Validated
        Proveri(txtPod1, chKPod1)
    End Sub
    Private Sub txtPod2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod2.Validated
        Proveri(txtPod2, chKPod2)
    End Sub
    Private Sub txtPod3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod3.Validated
        Proveri(txtPod3, chKPod3)
    End Sub
    Private Sub txtPod4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod4.Validated
        Proveri(txtPod4, chKPod4)
    End Sub
    Private Sub txtPod5_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod5.Validated
        Proveri(txtPod5, chKPod5)
    End Sub
    Private Sub txtPod6_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod6.Validated
        Proveri(txtPod6, chKPod6)
    End Sub
    Private Sub txtPod7_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod7.Validated
        Proveri(txtPod7, chKPod7)
    End Sub

    ''' <summary>
    ''' Shows the box when the field has text. Otherwise it unchecks and hides the box, so a hidden
    ''' box never carries a Da flag into IzvrsiPrikaz.
    ''' </summary>
    Private Function Proveri(ByVal txt As System.Windows.Forms.TextBox, ByVal ch As OpstCheckBox) As String
        If txt.Text.Trim <> "" Then
            ch.Visible = True
        Else
            ch.CheckState = CheckState.Unchecked
            ch.Visible = False
        End If
    End Function
    ''' <summary>
    ''' Unchecking clears txtKtoKontra, so no second account is appended to KontoList. It also
    ''' checks chISiteKupDob, whose handler then unchecks chIKupIDob.
    ''' </summary>
    Private Sub chKupDob_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chKupDob.CheckedChanged
        If chKupDob.Checked = False Then
            lblKtoKontra.Visible = False
            txtKtoKontra.Text = ""
            txtKtoKontra.Visible = False
            lblImeKtoKontra.Visible = False
            chISiteKupDob.Checked = True
        Else
            lblKtoKontra.Visible = True
            txtKtoKontra.Visible = True
            lblImeKtoKontra.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' Index 3 is the entry that switches IzvrsiPrikaz to a different procedure. For it, the sort
    ''' group, TopN and the currency option are hidden and chDevSpec is unchecked.
    ''' </summary>
    Private Sub lstGroup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstGroup.Validated
        If lstGroup.TopIndex = 3 Then
            grboxPoSto.Visible = False
            lblTopN.Visible = False
            txtTopN.Visible = False
            chDevSpec.Checked = False
            chDevSpec.Visible = False
        Else
            grboxPoSto.Visible = True
            lblTopN.Visible = True
            txtTopN.Visible = True
            lblTopN.Text = resTek.GetStrRob("p-top") + " " + txtTopN.Text + " " + If(lstGroup.SelectedItem Is Nothing, "", lstGroup.GetItemText(lstGroup.SelectedItem))
            chDevSpec.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' Together with the next handler, this keeps chIKupIDob and chISiteKupDob from both being
    ''' checked. Setting the other box to False does not trigger a further change, because each
    ''' handler acts only on True.
    ''' </summary>
    Private Sub chIKupIDob_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chIKupIDob.CheckedChanged
        If chIKupIDob.Checked = True Then
            chISiteKupDob.Checked = False
        End If
    End Sub
    Private Sub chISiteKupDob_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chISiteKupDob.CheckedChanged
        If chISiteKupDob.Checked = True Then
            chIKupIDob.Checked = False
        End If
    End Sub
    ''' <summary>
    ''' The three org-unit inputs are kept exclusive, matching the single source IzvrsiPrikaz picks.
    ''' Entering a group clears the single unit and the list.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = "" : lstOrgEd.Decekiraj()
        End If
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = "" : lstOrgEd.Decekiraj()
        End If
    End Sub
    Private Sub lstOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOrgEd.Validated
        ' Checking any list item clears both text fields.
        If lstOrgEd.DaliECekirano Then txtOrgEd.Text = "" : txtGOrgEd.Text = ""
    End Sub
    ''' <summary>
    ''' chStavki and chSamoGrupi exclude each other in the same way as the chIKupIDob pair.
    ''' </summary>
    Private Sub chStavki_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chStavki.CheckedChanged
        If chStavki.Checked = True Then
            chSamoGrupi.Checked = False
        End If
    End Sub
    Private Sub chSamoGrupi_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chSamoGrupi.CheckedChanged
        If chSamoGrupi.Checked = True Then
            chStavki.Checked = False
        End If

    End Sub
    ''' <summary>
    ''' The caption always repeats the TopN text and the selected grouping. A non-empty TopN
    ''' unchecks and hides chDevSpec; an empty one shows it along with the currency fields.
    ''' </summary>
    Private Sub txtTopN_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtTopN.TextChanged
        lblTopN.Text = resTek.GetStrRob("p-top") + " " + txtTopN.Text + " " + If(lstGroup.SelectedItem Is Nothing, "", lstGroup.GetItemText(lstGroup.SelectedItem))
        If txtTopN.Text = "" Then
            chDevSpec.Visible = True
            lblVal.Visible = True
            txtVal.Visible = True
        Else
            chDevSpec.Checked = False
            chDevSpec.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Unchecking clears txtVal, so a hidden currency code is not sent to the report.
    ''' </summary>
    Private Sub chDevSpec_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chDevSpec.CheckedChanged
        If chDevSpec.Checked = True Then
            lblVal.Visible = True
            txtVal.Visible = True
        Else
            lblVal.Visible = False
            txtVal.Text = ""
            txtVal.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Shared by three events, so a change to any of these controls rechecks the rule.
    ''' chPrikNezatvUpl is offered only when txtKomerc is empty, txtGPat is filled, txtIstTek is "I"
    ''' and chKupDobCel is unchecked. Otherwise it is unchecked and hidden, so PrikDeviz stays Ne.
    ''' </summary>
    Private Sub txtKomerc_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtKomerc.Validated, txtIstTek.Validated, chKupDobCel.CheckedChanged
        If txtKomerc.Text <> "" Then
            txtGPat.Text = ""
        End If
        If txtKomerc.Text = "" AndAlso txtGPat.Text <> "" AndAlso txtIstTek.Text = "I" AndAlso chKupDobCel.Checked = False Then
            lblPrikNeplUpl.Visible = True
            chPrikNezatvUpl.Visible = True
        Else
            chPrikNezatvUpl.Checked = False
            lblPrikNeplUpl.Visible = False
            chPrikNezatvUpl.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' txtKomerc and txtGPat exclude each other: filling one clears the other. The visibility rule
    ''' is then the same as in the handler above.
    ''' </summary>
    Private Sub txtGPat_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtGPat.Validated
        If txtGPat.Text <> "" Then
            txtKomerc.Text = ""
        End If
        If txtGPat.Text <> "" AndAlso txtIstTek.Text = "I" AndAlso chKupDobCel.Checked = False Then

            lblPrikNeplUpl.Visible = True
            chPrikNezatvUpl.Visible = True
        Else
            chPrikNezatvUpl.Checked = False
            lblPrikNeplUpl.Visible = False
            chPrikNezatvUpl.Visible = False

        End If
    End Sub
    ''' <summary>
    ''' Using the second database unchecks and hides chZaZatv, so ZaZatv is Ne for such runs.
    ''' </summary>
    Private Sub chParBaza_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chParBaza.CheckedChanged
        If chParBaza.Checked = True Then
            chZaZatv.Checked = False
            chZaZatv.Visible = False
        Else
            chZaZatv.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' chEOS also switches the output destination: checked selects btnEkran, and unchecked selects
    ''' btnPreview.
    ''' </summary>
    Private Sub Cheos_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chEOS.CheckedChanged
        If chEOS.Checked Then
            btnEkran.Checked = True
        Else
            btnPreview.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' The PrivFiltIme values must be assigned before RazresiPrivil receives the form together with
    ''' AktMoznost.
    ''' </summary>
    Private Sub PostaviPrivFilt()
        txtPod1.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup1
        txtPod2.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup2
        txtPod3.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup3
        txtPod4.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup4
        txtPod5.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup5
        txtPod6.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup6
        txtPod7.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup7
        cPrivFilt = New PrivFilt
        cPrivFilt.RazresiPrivil(Me, AktMoznost)
    End Sub

    ''' <summary>
    ''' Must be assigned before the form loads. DrugoLoad and ImeInterno read the value, and
    ''' IzvrsiPrikaz passes it on.
    ''' </summary>
    Public Property KupDob() As String
        Get
            Return sKupDob
        End Get
        Set(ByVal Value As String)
            sKupDob = Value
        End Set
    End Property


    ''' <summary>
    ''' Returns the eight left-menu entries; the first one is an empty string.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim MeniArr() As String = {"", "a-kartdob", "a-kartkup", "a-pregkomint", "a-analfindok", "h-F8p", "h-F11", "h-F12"}
        Return MeniArr
    End Function

#End Region
End Class
