' Builds and runs a sales comparison report form. NacrtajEkran lays out the tabs and fields,
' DrugoLoad fills lists and defaults, and IzvrsiPrikaz turns the user's choices into one call to
' IzvKomerc.Sporedba_Prod. The choices that matter most become short codes: the report mode, the
' grouping and the measure. Several event handlers keep the screen consistent. They hide options
' that a mode does not use, clear one of each pair of alternative filters, and show extra check
' boxes only where they apply. The customer-group and article-group selections come back from
' pop-ups into two fields that IzvrsiPrikaz passes on as they are.
Option Strict Off
Option Explicit On
Imports WBaza.BazaInterface
Imports WBaza.IzvestajKomercFinans
Imports WTrgP.MeniIzvestaj
Imports WBaza.BazaPodatoci
Imports WBaza.TipMaska
Public Class PodgProdSporedba
	
#Region "PROM METODI"
	
	''' <summary>
	''' The internal name is the current user name plus a fixed suffix, so each user gets a separate
	''' name for this form.
	''' </summary>
	Protected Overrides Function ImeInterno() As String
		ImeInterno = ImeNaUserot & "ProdSporedba"
	End Function
	
	Protected Overrides Function ImeIzvestaj() As String
		ImeIzvestaj = ""
	End Function
	
	Public Sub New(ByVal AktMoznost As String)
		MyBase.New("", AktMoznost, True)
		InitializeComponent()
	End Sub
	
	''' <summary>
	''' Controls are placed in the order of the calls, so each DodPole call puts its field below or
	''' beside the previous one in the current container. Moving a call therefore moves the field on
	''' screen.
	''' </summary>
	Protected Overrides Sub NacrtajEkran()

		GreskaProv.ContainerControl = Me
		' Sets the form's title key, size and font for the whole layout below.
		OpstiPodatociForma("meni-prom_art", 550, TekProm.fontTekNum, 9, 880)
		
		SetirajParamForma(TipoviMaski.Gusta)
		
		NovContainer(pnlLev)
		NovTabCelAnchorGore(MojTabCel, 405)
		
		NovTabEden("tab_osn", MojTabOsnoven, MojTabCel)
		NovContainer(MojTabOsnoven)
		
		' The five unlabelled options at the top pick the report mode: comparison, monthly, by the
		' fifth article division, by town, or comparison by groups. IzvrsiPrikaz reads them as
		' SporZaKlk.
		NovBezGroup()
		DodPoleMe("prazen", 16, lblSpored, optSpored)
		DodPoleMe("prazen", 16, lblMesecen, optMesecen)
		DodPoleMe("prazen", 16, lblPoPod5, optPoPod5)
		DodPoleMe("prazen", 16, lblPoGrad, optPoGrad)
		DodPoleMe("prazen", 16, lblSporGrupi, optSporGrupi)
		
		DodPoleOpisMe("p-kup_dob", 2, lblSifZa, txtSifZa, lblImeSifZa, 15)
		DodPoleMe("m-datdok", 8, lblOd, txtOd)
		' The "to" date sits to the right of the "from" date on the same row, so together they
		' form one date range.
		DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
		
		ZavrsiNovBezGroup()
		
		' The measure group. IzvrsiPrikaz maps the checked option to the ProdKup_Rab code, and
		' quantity is the default.
		NovGroupRadio(grboxOpt, MojTabOsnoven, "p-prik")
		DodPoleRadio("p-vrednosti", optVredn)
		DodPoleRadio("p-kolicina", optKolic)
		DodPoleRadio("kolkubrand", optBrendKol)
		DodPoleRadio("tezina", optTezina)
		DodPoleRadio("p-pak", optPakuv)
		DodPoleRadio("p-HL", optHL)
		DodPoleCheckBox("p-dijagram", chDijagram)
		ZavrsiGroupRadio(185)
		
		' For two particular company settings the grouping options get a tab of their own with a
		' wider three-column grid. Every other setting gets a short list on the main tab, which
		' DrugoLoad then moves beside the measure group.
		If TekParam.KojaFirma.Trim = "ELBELIA" OrElse TekParam.FirmaRPT.Trim = "SOLLALOR" Then
			NovTabEden("p-gr-po", MojTabGrp, MojTabCel)
			NovContainer(MojTabGrp)
			NovGroupRadio(grboxGrpBy, MojTabGrp, "p-group_by")
			DodPoleRadio("p-art", optZArt, 90)
			DodPoleRadioDesno("Podgrupa", optZPodg, 90, 95)
			DodPoleRadioDesno("meni-kdr1", optKPod1, 180, 200)
			DodPoleRadio("brand", optZBrend, 90)
			' Under one of the two settings this option uses a fixed short label, and under the
			' other the label comes from the option name.
			If TekParam.KojaFirma.Trim = "ELBELIA" Then
				DodPoleRadioDesno("m-pod_art_1_skr", optAPod1, 90, 95)
			Else
				DodPoleRadioDesno(NajdiOpcImeMaska("p-pod_art1"), optAPod1, 90, 95)
			End If
			DodPoleRadioDesno("meni-kdr2", optKPod2, 180, 200)
			DodPoleRadio("p-mesec", optZMesec, 90)
			DodPoleRadioDesno("p-po_den", optZDen, 90, 95)
			DodPoleRadioDesno("meni-kdr3", optKPod3, 180, 200)
			DodPoleRadio("m-oe", optZOrged, 90)
			DodPoleRadioDesno("m-pod_art_4_skr", optAPod45, 90, 95)
			DodPoleRadioDesno("podelba4", optKPod4, 180, 200)
			DodPoleRadio("m-kupuvac", optKupuvac, 90)
			DodPoleRadioDesno("m-obj", optObjekt, 90, 95)
			DodPoleRadioDesno("podelba5", optKPod5, 180, 200)
			DodPoleRadio("m-region", optRegion, 90)
			DodPoleRadioDesno("m-dobavuvac", optDobavuvac, 90, 95)
			DodPoleRadioDesno("podelba6", optKPod6, 180, 200)
			DodPoleRadio("m-patnik", optPatnik, 90)
			DodPoleRadioDesno("m-pod_art_3_skr", optAPod3, 90, 95)
			DodPoleRadioDesno("podelba7", optKPod7, 180, 200)
			DodPoleRadio("objekti_po_patnik", optObjPatnik, 190)
			DodPoleRadioDesno("p-TipKom", optTipKup, 180, 200)
			DodPoleRadio("m-pod_art_2_skr", optAPod2, 90)
			DodPoleRadioDesno("m-pod_art_5_skr", optAPod5, 90, 95)
			DodPoleRadioDesno("m-kanalprod", optTipKomint, 180, 200)
			DodPoleRadio("m-pod_art_6_skr", optAPod6, 90)
			DodPoleRadioDesno("m-pod_art_7_skr", optAPod7, 90, 95)
			DodPoleRadioDesno("m-vidprodobj", optVPO, 180, 200)
			ZavrsiGroupRadio(400)	
		Else
			NovGroupRadio(grboxGrpBy, MojTabOsnoven, "p-group_by")
			DodPoleRadio("p-art", optZArt, 90)
			DodPoleRadioDesno("m-kupuvac", optKupuvac, 70, 95)
			DodPoleRadio("Podgrupa", optZPodg, 90)
			DodPoleRadioDesno("m-obj", optObjekt, 70, 95)
			DodPoleRadio("brand", optZBrend, 90)
			DodPoleRadio(NajdiOpcImeMaska("p-pod_art1"), optAPod1)
			DodPoleRadio("p-mesec", optZMesec)
			DodPoleRadio("p-po_den", optZDen)			
			DodPoleRadio("m-oe", optZOrged)
			DodPoleRadio(NajdiOpcImeMaska("p-pod_art4"), optAPod45)
			ZavrsiGroupRadio(190)
		End If
				
		' The document-type tab holds the checked list of sales document types. It is filled in
		' DrugoLoad and read as a comma-joined code list in IzvrsiPrikaz.
		NovTabEden("meni-TD", MojTabPrv, MojTabCel)
		NovContainer(MojTabPrv)
		
		NovBezGroup()
		DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)
		ZavrsiNovBezGroup()
		
		' The group buttons panel is added only when the PrikgrKup parameter is "D".
		DodajPanelGrKupArt()
		
		' Customer divisions 1 to 7 and article divisions 1 to 7 are free-text filters. Their
		' labels come from the configured option names, and each is passed unchanged to the
		' report.
		NovTabEden("podelba", MojTabPodelba, MojTabCel)
		NovContainer(MojTabPodelba)
		NovGroup(grboxPodKom, MojTabPodelba, "p-pod_kom")

		DodPoleOpis(NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
		DodPoleOpis(NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
		DodPoleOpis(NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
		DodPoleOpis(NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
		DodPoleOpis(NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
		DodPoleOpis(NajdiOpcImeMaska("podelba6"), 4, lblPod6, txtPod6, lblImePod6, 10)
		DodPoleOpis(NajdiOpcImeMaska("podelba7"), 4, lblPod7, txtPod7, lblImePod7, 10)
		
		ZavrsiGroup(390)		
		
		NovGroup(grboxPodArt, MojTabPodelba, "p-pod_art")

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
		
		' The description label is used as a hint of allowed values, here 1 or 2 years back.
		' IzvrsiPrikaz does not check this value.
		DodPoleOpis("m-klkgodnazad", 2, lblKlkGodNazad, txtKlkGodNazad, lblKlkGodNOpis, 10)
		lblKlkGodNOpis.Text = "1,2"
		' The hint shows 1 to 3 decimals, but IzvrsiPrikaz accepts 0 to 3.
		DodPoleOpis("p-br_dec", 2, lblBrDec, txtBrDec, lblBrDecOpis, 10)
		lblBrDecOpis.Text = "1,2,3"
		
		ZavrsiGroup(400)
		
		' The right panel holds the organisational, salesman, customer, supplier and location
		' filters, plus the town and region check lists.
		NovContainer(pnlDesen)
		NovBezGroup()
		NadoluTekMe(0.01)
		DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
		DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
		DodPoleOpisMe(NajdiOpcImeMaska("p-gr_pat"), 5, lblGrPat, txtGrPat, lblImeGrPat, 10)
		DodPoleOpisMe(NajdiOpcImeMaska("p-komerc"), 6, lblPatnik, txtPat, lblImePat, 10)
		DodPoleOpisMe("prazen", 2, lblIstTek, txtIstTek, lblOpisIstTek, 10)
		DodPoleOpisMe("komint", 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleMe("prazen", 16, lblKontraKomint, chKontraKomint)
		DodPoleOpisMe("m-dobavuvac", 6, lblDob, txtDob, lblImeDob, 10)
		DodPoleOpisMe(NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)
		DodPoleOpisMe("prazen", 4, lblSifraTip, txtSifraTip, lblImeSifraTip, 10)
		DodPoleOpisMe("m-nivo", 3, lblNivo, txtNivo, lblImeNivo, 10)
		DodPoleMe(NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)
		NadoluTekMe(1.2)
		DodPoleMe("m-region", 12, lblReg, lstReg)
		NadoluTekMe(1.2)
		ZavrsiNovBezGroup()
		
        ' This group holds only the top-150 check box. It stays hidden until customer or object
        ' grouping is chosen (see optKO_CheckedChanged).
        NovGroupCheckBox(grboxChk, pnlDesen, "")
        DodPoleCheckBox("dat_top_150", chTop150)
		ZavrsiGroupCheckBox(210)
		
		DefContainer()
		
		
	End Sub
	
	
	
	''' <summary>
	''' Adds a panel with the customer-group and article-group buttons only when PrikGrKup is "D".
	''' Otherwise the buttons are never added to the form, and GrKupObj and GrArt keep their initial
	''' value. DrugoLoad later resizes these buttons to 110 by 40 and recolours the panel, so those
	''' later values are what the user sees.
	''' </summary>
	Private Sub DodajPanelGrKupArt()
		If PrikGrKup = "D" Then
			btnGrArt.Size = New Size(35, 20)
			btnGrArt.Location = New Point(5, 48)
			btnGrKup.Size = New Size(35, 20)
            btnGrKup.Location = New Point(4, 5)

			With pnlGrArtKup
				.Size = New Size(130, 90)
				.Location = New Point(210, 440)
				.Controls.AddRange(New Control() {btnGrArt, btnGrKup})
				.BackColor = Color.FromArgb(214, 214, 231)
			End With
			
			Me.Controls.AddRange(New Control() {pnlGrArtKup})
		End If
	End Sub
	
	''' <summary>
	''' Sets defaults after layout. The quantity measure, grouping by article and comparison mode
	''' are checked here. Setting optSpored also runs optSpored_CheckedChanged, which shows the
	''' value option.
	''' </summary>
	Protected Overrides Sub DrugoLoad()
		
		Me.ActiveControl = txtOrgEd
        chKontraKomint.Text = resTek.GetStrRob("p-kontra")
        txtKlkGodNazad.Text = "1"
        txtBrDec.Text = "1"
        ' The period starts on the first day of the current year.
        txtOd.Value = PrvDatumGod(Date.Today)
        optKolic.Checked = True
		
		' Document types come from a stored procedure. Those listed in the comma-separated
		' TipDokProd parameter are pre-checked.
		lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
		lstTipDokProd.CekirajOdLista(sTipDokProd)
		lstTipDokProd.Height = 120
		lstTipDokProd.Width = 200
		
		lstGradovi.Height = 60
		lstGradovi.Width = 200
		lstGradovi.PopolniLista("Grad")
		
		lstReg.Height = 60
		lstReg.Width = 200
		lstReg.PopolniLista("Gregion")
				
		' "T" is the default for the txtIstTek field, and its description comes from the
		' resources.
		txtIstTek.Text = "T"
		lblOpisIstTek.Text = resTek.GetStrRob("p-ist_tek")
		optZArt.Checked = True
		
		' In the short layout the grouping box was created on the main tab under the other fields,
		' so it is moved to the right of the measure group and top-aligned with it.
		If TekParam.KojaFirma.Trim <> "ELBELIA" AndAlso TekParam.FirmaRPT.Trim <> "SOLLALOR" Then
			grboxGrpBy.Left = grboxOpt.Left + grboxOpt.Width + 5
			grboxGrpBy.Top = grboxOpt.Top
		End If
		
		chDijagram.Image = Image.FromFile(PatekaExe & "99.ico")
		chDijagram.ImageAlign = ContentAlignment.BottomLeft
		chDijagram.TextAlign = ContentAlignment.BottomRight
		optSpored.Checked = True
        optMesecen.Text = resTek.GetStrRob("p-mesecen")
        optPoPod5.Text = resTek.GetStrRob("p-pod_art5")
        optSpored.Text = resTek.GetStrRob("p-pregl_sporedba")
        optPoGrad.Text = resTek.GetStrRob("p-po_grad")
        lblImeSifZa.Text = resTek.GetStrRob("p-kupdob")
		' The partner-type code defaults to "1".
		txtSifZa.Text = "1"
		
		' The two division groups are shifted up, and the article one is brought to front because
		' it can overlap the customer one after the shift.
		grboxPodKom.Top = grboxPodKom.Top - 20
		grboxPodArt.Top = grboxPodArt.Top - 30
		grboxPodArt.BringToFront()
        optSporGrupi.Text = resTek.GetStrRob("pregl-sost-pogrupi")
		
		' Control names are reassigned before PostaviPrivFilt passes the form to RazresiPrivil, so
		' that pass sees the new names.
		IminjataPostavi()		
		PostaviPrivFilt()
		
        btnGrKup.Text = resTek.GetStrRob("p-gr_Diviz")
        btnGrKup.Height = 40
		btnGrKup.Width = 110

        btnGrArt.Text = resTek.GetStrRob("m-grart")
        btnGrArt.Height = 40
		btnGrArt.Width = 110
		pnlGrArtKup.BackColor = Color.FromArgb(204, 232, 214)
		
		' Hidden until customer or object grouping is chosen.
		grboxChk.Visible = False
		
	End Sub	
	
	''' <summary>
	''' Gives controls short fixed names. Note that optAPod1 gets "oZGodina", not a name built from
	''' its own.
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
		
		txtGrPat.Name = "tGrPat"
		optKupuvac.Name = "oKupuvac"
		optObjekt.Name = "oObjekt"
		optRegion.Name = "oRegion"
		optDobavuvac.Name = "oDobavuvac"
		
	End Sub
	
	''' <summary>
	''' After confirmation, focus returns to the organisational-unit field, as at load.
	''' </summary>
	Protected Overrides Sub NaknPoPotv()
		
		Me.ActiveControl = txtOrgEd
		
	End Sub
	
	Protected Overrides Function TocnaVisina() As Integer
		TocnaVisina = ZgolemenaVisina(2.9)
	End Function
	
	''' <summary>
	''' Collects the filters and builds three codes from the checked options. OpcOrEd is the
	''' grouping and defaults to "A" (by article). ProdKup_Rab is the measure and defaults to "K"
	''' (quantity). SporZaKlk is the mode and defaults to "S" (comparison). It then calls
	''' Sporedba_Prod once. The checks run in order and a later match overwrites an earlier one. For
	''' example, with grouping by region and "by fifth division" mode both checked, OpcOrEd ends as
	''' "5".
	''' </summary>
	Protected Overrides Sub IzvrsiPrikaz()
		Dim Od, Do_Renamed As String
		Dim DijProm As DaNe
		Dim sifrTD As String
		Dim OpcOrEd As String
		Dim KontraKomint As DaNe
		Dim DecBroj As Integer
		Dim rap As KakovReport
		Dim ProdKup_Rab As String
        Dim NizaGrPat, reg, grad As String
        Dim SporZaKlk As String
		
		sifrTD = lstTipDokProd.DajCekiraniPoNovo
		rap = KakovReport.PoArtikl
		reg = lstReg.DajCekiraniPoNovo
        grad = lstGradovi.DajCekiraniPoNovo
		ProdKup_Rab = "K"
		OpcOrEd = "A"
		' The number of decimals must be 0 to 3. Outside that range a message is shown and no
		' report runs.
		DecBroj = Konv.ObjVoInt(txtBrDec.Text)
		DijProm = DaNe.Da
		SporZaKlk = "S"
		KontraKomint = DaNe.Ne
		NizaGrPat = ""
		
		If DecBroj > 3 OrElse DecBroj < 0 Then
			Msg.Por("BrDec0i3")
			Exit Sub
		End If
		
		' Dates are passed as strings, in the format of the current culture's Date.ToString.
		Od = txtOd.Value.ToString
		Do_Renamed = txtDo.Value.ToString
		
		If optTezina.Checked Then
			ProdKup_Rab = "T"
		End If
		If optBrendKol.Checked Then
			ProdKup_Rab = "B"
		End If
		If optPakuv.Checked Then
			ProdKup_Rab = "P"
		End If
		If optHL.Checked Then
			ProdKup_Rab = "H"
		End If
		' The value measure counts only in comparison mode. In other modes optVredn is hidden and
		' the default "K" stays.
		If optSpored.Checked AndAlso optVredn.Checked Then
			ProdKup_Rab = "V"
		End If
		
		If Not chDijagram.Checked Then
			DijProm = DaNe.Ne
		End If
		
		If optZDen.Checked Then
			OpcOrEd = "D"
		End If
		If optZMesec.Checked Then
			OpcOrEd = "M"
		End If
		If optAPod1.Checked Then
			OpcOrEd = "G"
		End If
		If optZPodg.Checked Then
			OpcOrEd = "P"
		End If
		If optZBrend.Checked Then
			OpcOrEd = "B"
		End If
		If optZOrged.Checked Then
			OpcOrEd = "O"
		End If
		If optAPod45.Checked Then
			OpcOrEd = "4"
		End If
		If optKupuvac.Checked Then
			OpcOrEd = "K"
		End If
		If optObjekt.Checked Then
			OpcOrEd = "J"
		End If
		If optRegion.Checked Then
			OpcOrEd = "R"
		End If
		If optDobavuvac.Checked Then
			OpcOrEd = "C"
		End If
		If optPatnik.Checked Then
			OpcOrEd = "T"
		End If
		If optAPod3.Checked Then
			OpcOrEd = "3"
		End If
		
		If optObjPatnik.Checked Then
			OpcOrEd = "Q"
		End If
		If optKPod1.Checked Then
			OpcOrEd = "1"
		End If
		
		If optAPod2.Checked Then
			OpcOrEd = "A2"
		End If
		If optAPod5.Checked Then
			OpcOrEd = "A5"
		End If
		If optAPod6.Checked Then
			OpcOrEd = "A6"
		End If
		If optAPod7.Checked Then
			OpcOrEd = "A7"
		End If
		If optKPod2.Checked Then
			OpcOrEd = "K2"
		End If
		If optKPod3.Checked Then
			OpcOrEd = "K3"
		End If
		If optKPod4.Checked Then
			OpcOrEd = "K4"
		End If
		If optKPod5.Checked Then
			OpcOrEd = "K5"
		End If
		If optKPod6.Checked Then
			OpcOrEd = "K6"
		End If
		If optKPod7.Checked Then
			OpcOrEd = "K7"
		End If
		If optTipKup.Checked Then
			OpcOrEd = "TK"
		End If
		If optTipKomint.Checked Then
			OpcOrEd = "KP"
		End If
		' This option uses the same code, "V", that the measure variable uses for value, but in
		' the separate grouping variable.
		If optVPO.Checked Then
			OpcOrEd = "V"
		End If
		
		' Some modes force their own grouping over the user's choice: by fifth division gives "5",
		' monthly gives "4" and by town gives "G". Comparison by groups keeps the chosen grouping,
		' which its handler sets to article.
		If optPoPod5.Checked Then
			SporZaKlk = "P5"
			OpcOrEd = "5"
		ElseIf optMesecen.Checked Then
			Dim mesec As Long
			
			' DateDiff by month counts calendar-month boundaries. For example, 1 March to 31 March
			' gives 0 and is accepted, while 31 January to 1 February gives 1 and is refused.
			mesec = DateDiff(DateInterval.Month, txtOd.Value, txtDo.Value, FirstDayOfWeek.Sunday)
			If mesec <> 0 Then
				Msg.Por("IstMesec")
				Exit Sub
			End If
			
			SporZaKlk = "M"
			OpcOrEd = "4"
			
		ElseIf optPoGrad.Checked Then
			OpcOrEd = "G"
			SporZaKlk = "GR"
		ElseIf optSporGrupi.Checked Then
			Dim Godina As Long
			
			' Likewise by year: both dates must fall in the same calendar year. For example, 1
			' December to 5 January gives 1 and is refused.
			Godina = DateDiff(DateInterval.Year, txtOd.Value, txtDo.Value, FirstDayOfWeek.Sunday)
			If Godina <> 0 Then
				Msg.Por("IstaGodina")
				Exit Sub
			End If
			
			SporZaKlk = "GRUPI"
		End If
		
		If chKontraKomint.Checked Then
			KontraKomint = DaNe.Da
		End If
		
		' A salesman group code is expanded into its list of salesmen. If loading the group fails,
		' NizaGrPat stays empty and the report runs without that list.
		If txtGrPat.Text <> "" Then
			Dim GreskiPod As Greski
			Dim bb As New BazaGrPat
			If bb.Podigni(txtGrPat.Text, PodigniOpcii.Postoecki, GreskiPod) Then
				NizaGrPat = bb.DajNizaPatnici
			End If
			bb = Nothing
		End If
        Dim Top150 As String = ""
		' "D" asks for the top 150 only. The box is only visible, and only left checked, for
		' customer or object grouping.
		If chTop150.Checked Then
			Top150 = "D"
		End If

        ' KadeIzv, GrKupObj and GrArt are passed as they are. The two group values are only set
        ' when a pop-up returns data. The years-back value is converted from text here, while the
        ' decimals were converted earlier.
        IzvKomerc.Sporedba_Prod(KadeIzv, txtOrgEd.Text, txtGOrgEd.Text, Od, Do_Renamed, txtArtOd.Text, txtArtDo.Text, txtKom.Text, txtGr.Text, txtPodg.Text, txtLok.Text, sifrTD, txtBrand.Text, txtZBrand.Text, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, txtDrugo6.Text, txtDrugo7.Text, txtPod1.Text, txtPod2.Text, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtPod6.Text, txtPod7.Text, grad, reg, txtSifraTip.Text, txtTipKup.Text, txtPat.Text, txtIstTek.Text, txtNivo.Text, Konv.TxtVoInt(txtKlkGodNazad.Text), OpcOrEd, ProdKup_Rab, DecBroj, DijProm, txtSifZa.Text, SporZaKlk, txtDob.Text, KontraKomint, GrKupObj, GrArt, NizaGrPat, Top150)
	End Sub
	
	''' <summary>
	''' The organisational unit and the group of units are alternatives. Filling one clears the
	''' other when the field is left.
	''' </summary>
	Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text <> "" Then
            txtGOrgEd.Text = ""
        End If
	End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub

	''' <summary>
	''' The monthly, by-fifth-division and by-town modes do not use the years-back count, the
	''' grouping box or the diagram, so they are hidden. Any other state shows them again.
	''' </summary>
	Private Sub optMesecen_Checked(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPoPod5.CheckedChanged, optPoGrad.CheckedChanged, optMesecen.CheckedChanged
		If optMesecen.Checked OrElse optPoPod5.Checked OrElse optPoGrad.Checked Then
			txtKlkGodNazad.Visible = False
			lblKlkGodNOpis.Visible = False
			grboxGrpBy.Visible = False
			chDijagram.Visible = False
		Else
			txtKlkGodNazad.Visible = True
			lblKlkGodNOpis.Visible = True
			grboxGrpBy.Visible = True
			chDijagram.Visible = True
		End If
	End Sub
	
	''' <summary>
	''' Comparison by groups forces grouping by article and one year back before hiding those
	''' controls, so hidden values cannot carry into the report.
	''' </summary>
	Private Sub optSporGrupi_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optSporGrupi.CheckedChanged
		If optSporGrupi.Checked = True Then
			optZArt.Checked = True
			grboxGrpBy.Visible = False
			chDijagram.Visible = False
			txtKlkGodNazad.Text = "1"
			txtKlkGodNazad.Visible = False
			lblKlkGodNOpis.Visible = False
		Else
			grboxGrpBy.Visible = True
			chDijagram.Visible = True
			txtKlkGodNazad.Visible = True
			lblKlkGodNOpis.Visible = True
		End If
	End Sub
	
	''' <summary>
	''' The contra-partner option only makes sense with a partner filter. Clearing the partner also
	''' unchecks it, so a hidden check is never sent.
	''' </summary>
	Private Sub txtKom_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKom.Validated
		If txtKom.Text <> "" Then
			chKontraKomint.Visible = True
		Else
            chKontraKomint.Checked = False
			chKontraKomint.Visible = False
		End If
	End Sub
	
	''' <summary>
	''' Links each division and account filter field to its privilege name, then lets PrivFilt apply
	''' the user's rights for this form option to the whole form. This is called after
	''' IminjataPostavi in DrugoLoad.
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
		
		cPrivFilt = New PrivFilt
		cPrivFilt.RazresiPrivil(Me, AktMoznost)
	End Sub
	
	''' <summary>
	''' Value is offered only in comparison mode. Leaving that mode while value is checked switches
	''' to quantity, so a hidden option is never the checked one.
	''' </summary>
	Private Sub optSpored_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optSpored.CheckedChanged
		optVredn.Visible = optSpored.Checked
		If Not optSpored.Checked AndAlso optVredn.Checked = True Then
			optKolic.Checked = True
		End If
	End Sub
	
	''' <summary>
	''' The left menu definition has two entries, both empty.
	''' </summary>
	Protected Overrides Function DefMeniLevo() As String()
		
		Dim asDefMeniLevo(1) As String
		
		asDefMeniLevo(0) = ""
		asDefMeniLevo(1) = ""
		
		Return asDefMeniLevo
		
	End Function
	
	Private Sub btnGrKup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrKup.Click
		wPopUpKomint.Aktiviraj()
	End Sub

    ''' <summary>
    ''' The pop-up's GrKup property, not the event argument, is stored for the next report run.
    ''' </summary>
    Private Sub wPopUpKomint_VratiPodatoci(ByVal Grkup As String) Handles wPopUpKomint.VratiPodatoci
		GrKupObj = wPopUpKomint.GrKup
	End Sub
	
	Private Sub btnGrArt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrArt.Click
		wPopUpArt.Aktiviraj()
	End Sub

    ''' <summary>
    ''' The article-group pop-up returns its selection through the GrArt property, which is stored
    ''' for IzvrsiPrikaz.
    ''' </summary>
    Private Sub wPopUpArt_VratiPodatoci(ByVal Grkup As String) Handles wPopUpArt.VratiPodatoci
		GrArt = wPopUpArt.GrArt
	End Sub
	
	''' <summary>
	''' A single salesman and a salesman group are alternatives. Filling either one clears the
	''' other.
	''' </summary>
	Private Sub txtPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPat.Validated
        If txtPat.Text <> "" Then
            txtGrPat.Text = ""
        End If
	End Sub
	
	Private Sub txtGrPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrPat.Validated
        If txtGrPat.Text <> "" Then
            txtPat.Text = ""
        End If
	End Sub
	
	''' <summary>
	''' The top-150 option applies only to grouping by customer or by object. Any other grouping
	''' hides it and unchecks it.
	''' </summary>
	Private Sub optKO_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optKupuvac.CheckedChanged, optObjekt.CheckedChanged
        If optKupuvac.Checked OrElse optObjekt.Checked Then
            grboxChk.Visible = True
        Else
            grboxChk.Visible = False
            chTop150.Checked = False
        End If
	End Sub
	
#End Region
	
#Region "PROM VARIJABLI"
	
    ''' <summary>
    ''' Document-type codes to pre-check, split on commas from the TipDokProd parameter when the
    ''' form is created.
    ''' </summary>
    Private sTipDokProd() As String = Split(TekParam.TipDokProd, ",")
    Private cPrivFilt As PrivFilt
    ''' <summary>
    ''' "D" enables the group buttons panel. The value is read and trimmed when the form is created.
    ''' </summary>
    Private PrikGrKup As String = TekParam.ZemiStr("PrikgrKup").Trim
    ''' <summary>
    ''' Set only by the pop-up events, and stays Nothing until a pop-up returns data.
    ''' </summary>
    Private GrKupObj As String
    Private GrArt As String
#End Region
	
End Class
