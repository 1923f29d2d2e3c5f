' Collects report filters from a parameter form and passes them, as strings and DaNe flags, to
' IzvKomerc.ProdVratSite. The constructor creates the controls, NacrtajEkran places them on a left
' tab control and a right panel, and DrugoLoad fills the lists, sets defaults and applies PrivFilt
' to chosen code fields. IzvrsiPrikaz then reads the controls, decides which of the three OrgEd
' sources and which sort apply, and makes a single call. Event handlers keep paired fields
' exclusive, clear the all-dates box when a date changes, and show the object list only when one
' code is chosen and SP_PregledKObjekti returns rows.
Option Strict Off
Option Explicit On
Imports IzvKomerc
Imports WTrgP.KakovReport

Public Class PodgProdSoVrat

	''' <summary>
	''' Given to the Drugo, GrPat, TipKomint and Grad code fields in the constructor; NacrtajEkran
	''' sets its ContainerControl to this form.
	''' </summary>
	Private GreskaProv As New ErrorProvider
	Private cPrivFilt As PrivFilt
	''' <summary>
	''' Split on commas when the form instance is created; DrugoLoad ticks these entries in
	''' lstTipDokProd after filling it, so they form the default selection. For example "A,B" gives
	''' the array {"A","B"}.
	''' </summary>
	Private sTipDokProd As String() = Split(TekParam.TipDokProd, ",")

	Private bBeseKom As String

	''' <summary>
	''' Each lblIme label is created before the TugaSifra that receives it, because the label is
	''' passed in at construction; all controls exist before InitializeComponent and the layout run.
	''' </summary>
	Public Sub New(ByVal AktMoznost As String)
		MyBase.New("", AktMoznost, True)
		Me.MojTabOsnoven = New OpstEdenTabPage("", TipoviEkrani.Podg)
		Me.MojTabPrv = New OpstEdenTabPage("", TipoviEkrani.Podg)
		Me.MojTabVtor = New OpstEdenTabPage("", TipoviEkrani.Podg)
		Me.MojTabTret = New OpstEdenTabPage("", TipoviEkrani.Podg)
		Me.MojTabPatnik = New OpstEdenTabPage("", TipoviEkrani.Podg)
		Me.MojTabBrand = New OpstEdenTabPage("", TipoviEkrani.Podg)
		Me.MojTabPodelba = New OpstEdenTabPage("", TipoviEkrani.Podg)
		Me.optPoKomint = New OpstRadioButton
		Me.optPoArt = New OpstRadioButton
		Me.optPoBrend = New OpstRadioButton
		Me.optPoZbirenBrend = New OpstRadioButton
		Me.optPoGrupi = New OpstRadioButton
		Me.optPoPodgr = New OpstRadioButton
		Me.optPoPodelba4Art = New OpstRadioButton
		Me.lblOrgEd = New Label
		Me.lblImeOrgEd = New Label
		Me.txtOrgEd = New TugaSifra("OrgEd", 6, Me.lblImeOrgEd, Nothing)
		Me.lblGOrgEd = New Label
		Me.lblGImeOrgEd = New Label
		Me.txtGOrgEd = New TugaSifra("GrOrg", 6, Me.lblGImeOrgEd, True, Nothing)
		Me.lblLstOE = New Label
		Me.lstOrgEd = New OpstChkListBox
		Me.lblLstPatnici = New Label
		Me.lstPatnici = New OpstChkListBox
		Me.lblTipDokProd = New Label
		Me.lstTipDokProd = New OpstChkListBox
		Me.lblOd = New Label
		Me.lblDo = New Label
		Me.txtOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
		Me.txtDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
		Me.chSite = New OpstCheckBox
		Me.chSiteObj = New OpstCheckBox
		Me.lblch = New Label
		Me.grpRadio = New GroupBox
		Me.lblPodr = New Label
		Me.lstPodr = New OpstListBox
		Me.txtZapisi = New NumTextBox
		Me.lblDijagram = New Label
		Me.chDijagram = New OpstCheckBox
		Me.lblArt = New Label
		Me.lblImeArt = New Label
		Me.txtArtOd = New TugaSifra("KatArt", 6, Me.lblImeArt, Nothing)
		Me.lblArtDo = New Label
		Me.lblImeArtDo = New Label
		Me.txtArtDo = New TugaSifra("KatArt", 6, Me.lblImeArtDo, Nothing)
		Me.lblchObj = New Label
		Me.lblKom = New Label
		Me.lblImeKom = New Label
		Me.txtKom = New TugaSifra("Komint", 6, Me.lblImeKom, Nothing)
		Me.lblGr = New Label
		Me.lblImeGr = New Label
		Me.txtGr = New TugaSifra("Grupi", 3, Me.lblImeGr, Nothing)
		Me.lblPodg = New Label
		Me.lblImePodg = New Label
		Me.txtPodg = New TugaSifra("Podgrupi", 6, Me.lblImePodg, Nothing)
		Me.lblLok = New Label
		Me.txtLok = New OpstTextBox
		Me.lblSifra = New Label
		Me.lblImeSifra = New Label
		Me.lblImeSifraOd = New Label
		Me.txtSifraOd = New TugaSifra("Komint", 6, Me.lblImeSifraOd, Nothing)
		Me.txtSifraDo = New TugaSifra("Komint", 6, Me.lblImeSifra, Nothing)
		Me.lblBrands = New Label
		Me.lblImeBrand = New Label
		Me.txtBrandOd = New TugaSifra("DrgPodel", 4, Me.lblImeBrand, Nothing, True)
		Me.lblPrikTezina = New Label
		Me.lblSifZbiren = New Label
		Me.lblImeSifZbiren = New Label
		Me.txtSifZbiren = New TugaSifra("DrgPodel1", 4, Me.lblImeSifZbiren, Nothing, True)
		Me.chPoObj = New OpstCheckBox
		Me.lblPoObj = New Label
		Me.lblImeDr1 = New Label
		Me.lblImeDr2 = New Label
		Me.lblImeDr3 = New Label
		Me.lblImeDr4 = New Label
		Me.lblImeDr5 = New Label
		Me.lblDr1 = New Label
		Me.lblDr2 = New Label
		Me.lblDr3 = New Label
		Me.lblDr4 = New Label
		Me.lblDr5 = New Label
		' These five code fields get GreskaProv and a trailing True; PostaviPrivFilt later ties
		' each one to a PodelArt privilege name.
		Me.txtDrugo1 = New TugaSifra("Drugo1", 4, Me.lblImeDr1, Me.GreskaProv, True)
		Me.txtDrugo2 = New TugaSifra("Drugo2", 4, Me.lblImeDr2, Me.GreskaProv, True)
		Me.txtDrugo3 = New TugaSifra("Drugo3", 4, Me.lblImeDr3, Me.GreskaProv, True)
		Me.txtDrugo4 = New TugaSifra("Drugo4", 4, Me.lblImeDr4, Me.GreskaProv, True)
		Me.txtDrugo5 = New TugaSifra("Drugo5", 4, Me.lblImeDr5, Me.GreskaProv, True)
		Me.optSoDDV = New OpstRadioButton
		Me.optBezDDV = New OpstRadioButton
		Me.lblCeni = New Label
		Me.grboxSelect = New GroupBox
		Me.grboxKoiCeni = New GroupBox
		Me.grboxPodArt = New GroupBox
		Me.grboxArt = New GroupBox
		Me.lblPat = New Label
		Me.lblImePat = New Label
		Me.txtPat = New TugaSifra("Patnici", 6, Me.lblImePat, Nothing)
		Me.chPatnikOdDokr = New OpstCheckBox
		Me.lblPatnikOd = New Label
		Me.chPoArt = New OpstCheckBox
		Me.lblPoArt = New Label
		Me.lblGrPat = New Label
		Me.lblImeGrPat = New Label
		Me.txtGrPat = New TugaSifra("GrPat", 6, Me.lblImeGrPat, Me.GreskaProv)
		Me.lblLstGr = New Label
		Me.lstGr = New OpstChkListBox
		Me.lblLstPodgr = New Label
		Me.lstPodgr = New OpstChkListBox
		Me.lblTipKomint = New Label
		Me.lblImeTimKomint = New Label
		Me.txtTipKomint = New TugaSifra("TipKomint", 6, Me.lblImeTimKomint, Me.GreskaProv)
		Me.lblGrad = New Label
		Me.lblImeGrad = New Label
		Me.txtGrad = New TugaSifra("Grad", 6, Me.lblImeGrad, Me.GreskaProv)
		Me.lblKgNad = New Label
		Me.lblProcKgNad = New Label
		Me.txtKgNad = New NumTextBox
		Me.txtProcKgNad = New NumTextBox
		Me.lblSifra_Obj = New Label
		' lstObj is created here but stays hidden until a code-field validation finds objects.
		Me.lstObj = New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.ImePaSifra)
		InitializeComponent()
	End Sub


	Protected Overrides Function ImeIzvestaj() As String
		Return ""
	End Function

	Protected Overrides Function PregledKadeFors() As String
		Return "G"
	End Function


	Protected Overrides Function ImeInterno() As String
		Return ImeNaUserot & "ProdadenoSoVrateno"
	End Function

	''' <summary>
	''' Tabs are added in the order MojTabOsnoven, MojTabPodelba, MojTabTret, MojTabVtor inside
	''' MojTabCel on pnlLev; pnlDesen is filled after the tabs, and DefContainer closes the layout.
	''' </summary>
	Protected Overrides Sub NacrtajEkran()
		Me.GreskaProv.ContainerControl = Me
		OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
		Me.SetirajParamForma(TekProm.TipoviMaski.Gusta)
		NovContainer(pnlLev)

		NovTabCelAnchorGore(Me.MojTabCel, 410)
		NovTabEden("prazen", Me.MojTabOsnoven, Me.MojTabCel)


		NovContainer(Me.MojTabOsnoven)
		NovGroup(Me.grboxSelect, Me.MojTabOsnoven, "prazen")

		DodPoleOpis("p-OE", 6, Me.lblOrgEd, Me.txtOrgEd, Me.lblImeOrgEd, 10)

		DodPoleOpis("p-gr_orged", 6, Me.lblGOrgEd, txtGOrgEd, Me.lblGImeOrgEd, 10)


		DodPole("m-datdok", 8, Me.lblOd, Me.txtOd)
		DodPoleDesnoTxt(1, 8, Me.lblOd, Me.txtDo)
		DodPole("prazen", 9, Me.lblch, Me.chSite)


		DodPole("meni-komint", 6, Me.lblSifra, Me.txtSifraOd)
		DodPoleDesnoTxt(1, 6, Me.lblSifra, Me.txtSifraDo)
		DodPole("prazen", 30, Me.lblImeSifraOd, Me.lblImeSifraOd)
		DodPole("m-obj", 30, Me.lblSifra_Obj, Me.lstObj)
		DodPole("site-obj", 9, Me.lblchObj, Me.chSiteObj)

		DodPoleCheckBox("p-po_obj", Me.chPoObj)
		DodPoleCheckBox("p-zb_poart", Me.chPoArt)
		DodPoleCheckBox("p-patnik_od", Me.chPatnikOdDokr)
		ZavrsiGroup(390)

		NovGroupRadio(Me.grboxKoiCeni, Me.MojTabOsnoven, "meni-cena")
		DodPoleRadio("mp-So_danok", Me.optSoDDV)
		DodPoleRadio("p-bez_ddv", Me.optBezDDV)
		ZavrsiGroupRadio(160)
		' Checked once its group is built, so PodrCeni in IzvrsiPrikaz starts as DaNe.Da.
		Me.optSoDDV.Checked = True
		NovBezGroup()
		DodPoleMe("p-podr", 11, Me.lblPodr, Me.lstPodr)
		DodPoleMe("prazen", 13, Me.lblDijagram, Me.chDijagram)
		ZavrsiNovBezGroup()


		NovTabEden("podelba", Me.MojTabPodelba, Me.MojTabCel)
		NovContainer(Me.MojTabPodelba)
		NovGroup(Me.grboxPodArt, Me.MojTabPodelba, "p-pod_art")
		' Captions for the five Drugo fields come from AltIm.NajdiOpcImeMaska rather than fixed
		' keys.
		DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, Me.lblDr1, Me.txtDrugo1, Me.lblImeDr1, 15)
		DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, Me.lblDr2, Me.txtDrugo2, Me.lblImeDr2, 15)
		DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, Me.lblDr3, Me.txtDrugo3, Me.lblImeDr3, 15)
		DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, Me.lblDr4, Me.txtDrugo4, Me.lblImeDr4, 15)
		DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, Me.lblDr5, Me.txtDrugo5, Me.lblImeDr5, 15)
		ZavrsiGroup(390)


		NovTabEden("meni-TD", Me.MojTabTret, Me.MojTabCel)
		NovContainer(Me.MojTabTret)
		NovBezGroup()
		DodPoleMe("p-izlez", 16, Me.lblTipDokProd, Me.lstTipDokProd)
		ZavrsiNovBezGroup()


		NovTabEden("p-dr_filtri", Me.MojTabVtor, Me.MojTabCel)
		NovContainer(Me.MojTabVtor)
		NovGroup(Me.grboxArt, "prazen")
		DodPole("p-art_od", 6, Me.lblArt, Me.txtArtOd, Me.lblImeArt, "")
		DodPole("p-art_do", 6, Me.lblArtDo, Me.txtArtDo, Me.lblImeArtDo, "")

		DodPole(AltIm.NajdiOpcImeMaska("brand"), 4, Me.lblBrands, Me.txtBrandOd, Me.lblImeBrand, "")
		DodPole("zbbrand", 6, Me.lblSifZbiren, Me.txtSifZbiren, Me.lblImeSifZbiren, "")
		DodPole("Grupa", 10, Me.lblGr, Me.lstGr)
		NadoluTek(2)
		DodPole(AltIm.NajdiOpcImeMaska("Podgrupa"), 10, Me.lblPodg, Me.lstPodgr)

		NadoluTek(2)
		DodPole("Lokacija", 10, Me.lblLok, Me.txtLok)
		ZavrsiGroup(400)

		' From here controls go to the right panel: the OrgEd list, single codes, kg fields and
		' the grouping radios.
		NovContainer(pnlDesen)

		NadoluTekMe(0.5)

		NovBezGroup()
		DodPoleMe("p-OE", 10, Me.lblLstOE, Me.lstOrgEd)
		NadoluTekMe(1.2)


		DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_kto"), 6, Me.lblKom, Me.txtKom, Me.lblImeKom, 10)
		DodPoleOpisMe("m-patnik", 6, Me.lblPat, Me.txtPat, Me.lblImePat, 10)
		DodPoleOpisMe("p-grpat", 6, Me.lblGrPat, Me.txtGrPat, Me.lblImeGrPat, 10)
		DodPoleMe("m-patnici", 10, Me.lblLstPatnici, Me.lstPatnici)
		NadoluTekMe(1.2)

		NadoluTekMe(0.5)
		DodPoleMe("p-kg-nad", 10, Me.lblKgNad, Me.txtKgNad)
		DodPoleMe("p-proc-kg-nad", 10, Me.lblProcKgNad, Me.txtProcKgNad)

		NadoluTekMe(0.5)
		DodPoleOpisMe("p-tip-komint", 6, Me.lblTipKomint, Me.txtTipKomint, lblImeTimKomint, 10)
		DodPoleOpisMe("p-grad1", 6, Me.lblGrad, Me.txtGrad, lblImeGrad, 10)
		ZavrsiNovBezGroup()
		NadoluTekMe(0.5)

		' The seven radios share grpRadio, so only one KakvReport letter holds in IzvrsiPrikaz;
		' DrugoLoad checks optPoArt by default.
		NovGroupRadio(Me.grpRadio, Me.pnlDesen, "p-gr-po")
		DodPoleRadio("p-art", Me.optPoArt)
		DodPoleRadio("m-komint", Me.optPoKomint)
		DodPoleRadio("brend", Me.optPoBrend)
		DodPoleRadio("m-drgz", Me.optPoZbirenBrend)
		DodPoleRadio("Grupa", Me.optPoGrupi)
		DodPoleRadio("Podgrupa", Me.optPoPodgr)
		DodPoleRadio("p-podel-4-art", Me.optPoPodelba4Art)

		ZavrsiGroupRadio(200)


		DefContainer()

	End Sub


	Protected Overrides Sub DrugoLoad()

		Me.ActiveControl = Me.txtOrgEd
		' PopolniListi must run before SetSelected(1, True) below: lstPodr has no items until its
		' DataSource is set, and selecting index 1 of an empty list throws
		' ArgumentOutOfRangeException.
		PopolniListi()
		' The object controls start hidden; only the txtSifraOd and txtSifraDo Validated handlers
		' show them.
		Me.lstObj.Visible = False
		Me.lblSifra_Obj.Visible = False
		Me.chSiteObj.Visible = False
		Me.optPoArt.Checked = True
		Me.lstOrgEd.Height = 60
		Me.lstOrgEd.Width = 200
		Me.lstOrgEd.PopolniLista("OrgEd")
		Me.lstPodr.SetSelected(1, True)
		Me.lstPatnici.Height = 60
		Me.lstPatnici.Width = 200
		Me.lstPatnici.PopolniLista("Patnici")

		Me.lstGr.Height = 80
		Me.lstGr.Width = 200
		Me.lstGr.PopolniLista("Grupi")
		Me.lstPodgr.Height = 80
		Me.lstPodgr.Width = 200
		Me.lstPodgr.PopolniLista("Podgrupi")

		' If this changes the value, txtOd_ValueChanged fires and leaves chSite unchecked, so the
		' form opens with a real date range.
		Me.txtOd.Value = DatVre.PrvDatumGod(Now)
		Me.chDijagram.Text = resTek.GetStrRob("p-dijagram")
		' Image.FromFile throws if the file at PatekaExe + "99.ico" is missing, which stops the
		' rest of DrugoLoad.
		Me.chDijagram.Image = Image.FromFile(PatekaExe + "99.ico")
		Me.chDijagram.ImageAlign = ContentAlignment.BottomLeft
		Me.chDijagram.TextAlign = ContentAlignment.BottomRight
		' These fixed positions are set after layout, so they override where NacrtajEkran put
		' chDijagram and lstPodr.
		Me.chDijagram.Top = 350
		Me.chDijagram.Left = 20
		Me.chDijagram.BringToFront()
		Me.lstPodr.Top = 320
		Me.lblPodr.Top = 320
		Me.lstTipDokProd.Height = 150
		Me.lstTipDokProd.Width = 200
		' The list is filled from sp_PodigniMatTipDok before CekirajOdLista, so the entries from
		' sTipDokProd are present when ticked.
		Me.lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
		Me.lstTipDokProd.CekirajOdLista(Me.sTipDokProd)
		Me.chSite.Text = resTek.GetStrRob("p-check")
		Me.chPoObj.Text = resTek.GetStrRob("p-po_obj")
		Me.chPoArt.Text = resTek.GetStrRob("p-zb_poart")
		' Setting Checked raises chPoArt_CheckedChanged, which clears chPoObj, so the form opens
		' with chPoArt on and chPoObj off.
		Me.chPoArt.Checked = True
		Me.chPatnikOdDokr.Text = resTek.GetStrRob("p-patnik_od")
		Me.chPoArt.Text = resTek.GetStrRob("p-prik-pat")


		Me.lstObj.Width = 200
		Me.lstObj.Height = 60

		Me.lblImeSifraOd.Left = Me.lblSifra.Left

		' PostaviPrivFilt runs last, after every control has been created, filled and named.
		IminjataPostavi()
		PostaviPrivFilt()
	End Sub

	''' <summary>
	''' Gives fixed Name values to selected controls; the other controls keep the names they already
	''' have.
	''' </summary>
	Private Sub IminjataPostavi()

		Me.txtOrgEd.Name = "tOrgEd"
		Me.txtGOrgEd.Name = "tGOrgEd"
		Me.txtArtDo.Name = "tArtDo"
		Me.txtPodg.Name = "tPodg"
		Me.txtGr.Name = "tGr"
		Me.txtKom.Name = "tKom"
		Me.txtLok.Name = "tLok"
		Me.txtBrandOd.Name = "tBrandOd"
		Me.txtSifraDo.Name = "tSifraDo"
		Me.txtDrugo1.Name = "tDrugo1"
		Me.txtDrugo2.Name = "tDrugo2"
		Me.txtDrugo3.Name = "tDrugo3"
		Me.txtDrugo4.Name = "tDrugo4"
		Me.txtDrugo5.Name = "tDrugo5"
		Me.optSoDDV.Name = "oSoDDV"
		Me.optBezDDV.Name = "oBezDDV"
		Me.chDijagram.Name = "cDijagram"
		Me.btnEkran.Name = "bEkran"
		Me.btnPreview.Name = "bPreview"
		Me.btnPrint.Name = "bPrint"
		Me.txtOd.Name = "dtOd"
		Me.txtDo.Name = "dtDo"
		Me.chSite.Name = "cSite"
		Me.chPatnikOdDokr.Name = "cPatnikOdDokr"
		Me.chPoArt.Name = "cPoArt"
		Me.chPoObj.Name = "cPoObj"
	End Sub

	Protected Overrides Function TocnaVisina() As Integer
		Return ZgolemenaVisina(2.9)
	End Function


	''' <summary>
	''' Focus returns to txtOrgEd, as after DrugoLoad.
	''' </summary>
	Protected Overrides Sub NaknPoPotv()
		Me.ActiveControl = Me.txtOrgEd
	End Sub


	''' <summary>
	''' Builds four ArrListBox entries with empty codes; their order fixes the index mapping
	''' IzvrsiPrikaz uses for sorting: 0 Sifra, 1 p-azbucen, 2 p-kolicina, 3 sto.
	''' </summary>
	Private Sub PopolniListi()
		Dim Izvori As New ArrayList
		Me.lstPodr.Font = New Font(TekProm.fontTekNum, 9)
		With Izvori
			.Add(New ArrListBox(resTek.GetStrRob("Sifra"), ""))
			.Add(New ArrListBox(resTek.GetStrRob("p-azbucen"), ""))
			.Add(New ArrListBox(resTek.GetStrRob("p-kolicina"), ""))
			.Add(New ArrListBox(resTek.GetStrRob("sto"), ""))
		End With
		With Me.lstPodr
			' DisplayMember and ValueMember name the ArrListBox members getIme and getKod.
			.DataSource = Izvori
			.DisplayMember = "getIme"
			.ValueMember = "getKod"
		End With
	End Sub
	''' <summary>
	''' Reads all filters, turns check boxes into DaNe or "D"/"N", and makes one positional call to
	''' ProdVratSite, so the argument order there must match that method's parameter list exactly.
	''' </summary>
	Protected Overrides Sub IzvrsiPrikaz()

		' Every Checked test below compares against this True value.
		Dim VrakjajBroj As Boolean = True

		Dim iPodr As Integer

		Dim sNizaOrgEd, sImeOE, sGrOrgEd, sOdForma, sDoForma, sBrandOdForma As String


		Dim PodrCeni As DaNe
		Dim KakovaPodr As PodreduvanjeKomerc

		Dim sSifBeseOd As String
		Dim eDaNe, ePoObj As DaNe

		Dim sBP As String

		Dim TipDokProd As String


		Dim KakovReport As KakovReport = KakovReport.Standarden

		Dim ePoPatnik As DaNe = DaNe.Ne
		TipDokProd = Me.lstTipDokProd.DajCekiraniPoNovo()
		Dim ePoArt As DaNe = DaNe.Ne
		Dim sKakoPoArt As String
		sKakoPoArt = String.Empty

		' chPoArt is passed twice: as "D"/"N" in sKakoPoArt and as DaNe in ePoArt.
		If Me.chPoArt.Checked = VrakjajBroj Then
			sKakoPoArt = "D"
		Else
			sKakoPoArt = "N"
		End If

		Dim SifraGrPat, sGrupi, sPodgrupi As String
		Dim sTipKomint, sSifraGrad As String

		SifraGrPat = Me.txtGrPat.Text.Trim
		sGrupi = Me.lstGr.DajCekiraniPoNovo
		sPodgrupi = Me.lstPodgr.DajCekiraniPoNovo
		sTipKomint = Me.txtTipKomint.Text.Trim
		sSifraGrad = Me.txtGrad.Text.Trim

		' The chosen object code is dropped when lstObj is hidden or chSiteObj is checked, so a
		' selection left from an earlier code does not reach the report.
		sSifBeseOd = Me.lstObj.SelektiranaSifra

		If Not Me.lstObj.Visible Or Me.chSiteObj.Checked Then
			sSifBeseOd = String.Empty
		End If

		' Each radio sets its own letter, for example optPoGrupi gives "G"; with no radio checked
		' KakvReport stays empty.
		Dim KakvReport As String = String.Empty

		If Me.optPoKomint.Checked = VrakjajBroj Then
			KakvReport = "K"
		End If
		If Me.optPoArt.Checked = VrakjajBroj Then
			KakvReport = "A"
		End If
		If Me.optPoBrend.Checked = VrakjajBroj Then
			KakvReport = "B"
		End If
		If Me.optPoZbirenBrend.Checked = VrakjajBroj Then
			KakvReport = "Z"
		End If
		If Me.optPoGrupi.Checked = VrakjajBroj Then
			KakvReport = "G"
		End If
		If Me.optPoPodgr.Checked = VrakjajBroj Then
			KakvReport = "P"
		End If
		If Me.optPoPodelba4Art.Checked = VrakjajBroj Then
			KakvReport = "4"
		End If

		Dim sKgNad As String = Me.txtKgNad.Text.Trim

		Dim sPredKgNad As String = Me.txtProcKgNad.Text.Trim

		' A typed txtOrgEd wins and goes in sNizaOrgEd; otherwise a txtGOrgEd code is expanded
		' through BazaGrOrg into sImeOE; otherwise the ticked lstOrgEd entries go in sImeOE. The
		' Validated handlers below keep only one of the two text boxes filled.
		If Me.txtOrgEd.Text <> "" Then
			sNizaOrgEd = Me.txtOrgEd.Text
			sImeOE = ""
		ElseIf Me.txtGOrgEd.Text <> "" And Me.txtOrgEd.Text = "" Then
			Dim Gr As New BazaGrOrg
			Dim g As Greski

			With Gr
				' sImeOE is set from DajNizaOrgEd only when Podigni returns True for an existing
				' record.
				If .Podigni(Me.txtGOrgEd.Text, PodigniOpcii.Postoecki, g) = VrakjajBroj Then
					sImeOE = .DajNizaOrgEd
				End If
			End With
			sGrOrgEd = Me.txtGOrgEd.Text & " " & Me.lblGOrgEd.Text
			sNizaOrgEd = ""
		Else
			sNizaOrgEd = ""
			sImeOE = Me.lstOrgEd.DajCekiraniPoNovo()
		End If

		' The sort comes from TopIndex, mapped 1 PoIme, 2 PoKolic, 3 PoVrednost and anything else
		' PoSifra; for example TopIndex 2 gives PoKolic.
		iPodr = Me.lstPodr.TopIndex
		Me.lstPodr.SetSelected(iPodr, True)
		If Me.lstPodr.TopIndex = 2 Then
			KakovaPodr = PodreduvanjeKomerc.PoKolic
		ElseIf Me.lstPodr.TopIndex = 1 Then
			KakovaPodr = PodreduvanjeKomerc.PoIme
		ElseIf Me.lstPodr.TopIndex = 3 Then
			KakovaPodr = PodreduvanjeKomerc.PoVrednost
		Else
			KakovaPodr = PodreduvanjeKomerc.PoSifra
		End If

		If Me.optSoDDV.Checked = VrakjajBroj Then
			PodrCeni = DaNe.Da
		ElseIf Me.optBezDDV.Checked = VrakjajBroj Then
			PodrCeni = DaNe.Ne
		End If

		If Me.chDijagram.CheckState = CheckState.Checked Then
			eDaNe = DaNe.Da
		Else
			eDaNe = DaNe.Ne
		End If

		' With chSite checked both dates go as empty strings; otherwise each DatumTextBox.Value is
		' converted with Convert.ToString.
		If chSite.Checked = False Then
			sOdForma = Convert.ToString(Me.txtOd.Value)
			sDoForma = Convert.ToString(Me.txtDo.Value)
		Else
			sOdForma = ""
			sDoForma = ""
		End If


		' sBP carries the entered brand code, or an empty string when none is entered.
		If Me.txtBrandOd.Text <> "" Then
			sBrandOdForma = Me.txtBrandOd.Text
			sBP = Me.txtBrandOd.Text
		Else
			sBrandOdForma = ""
			sBP = ""
		End If

		ePoObj = DaNe.Ne

		' The chPoObj and chPoArt handlers switch each other off, so at most one of ePoObj and
		' ePoArt ends up Da.
		If Me.chPoObj.Checked = True Then
			ePoObj = DaNe.Da
		End If

		If Me.chPoArt.Checked = VrakjajBroj Then
			ePoArt = DaNe.Da
		End If

		If Me.chPatnikOdDokr.Checked = VrakjajBroj Then
			ePoPatnik = DaNe.Da
		End If


		' The record count goes in as Konv.TxtVoInt(txtZapisi.Text), and the ticked lstPatnici
		' entries form the last argument.
		IzvKomerc.ProdVratSite(Me.KadeIzv, sNizaOrgEd, sImeOE, sOdForma, sDoForma, _
		Me.txtArtOd.Text, Me.txtArtDo.Text, Me.txtSifraOd.Text, Me.txtSifraDo.Text, _
		KakovaPodr, Konv.TxtVoInt(Me.txtZapisi.Text), Me.txtKom.Text, _
		Me.txtGr.Text, Me.txtPodg.Text, Me.txtLok.Text, _
		sBP, Me.txtSifZbiren.Text, TipDokProd, PodrCeni, Me.txtDrugo1.Text, _
		Me.txtDrugo2.Text, Me.txtDrugo3.Text, Me.txtDrugo4.Text, Me.txtDrugo5.Text, _
		ePoObj, Me.txtPat.Text, ePoPatnik, ePoArt, sKakoPoArt, SifraGrPat, sGrupi, sPodgrupi, sTipKomint, KakvReport, sKgNad, sPredKgNad, sSifraGrad, sSifBeseOd, Me.lstPatnici.DajCekiraniPoNovo())

	End Sub

	''' <summary>
	''' Entering an OrgEd code clears the group code, and the next handler does the reverse, so
	''' after validation IzvrsiPrikaz never sees both filled.
	''' </summary>
	Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
		If Me.txtOrgEd.Text <> "" Then
			Me.txtGOrgEd.Text = ""

		End If
	End Sub

	Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
		If Me.txtGOrgEd.Text <> "" Then
			Me.txtOrgEd.Text = ""

		End If
	End Sub

	''' <summary>
	''' One handler serves both dates: editing either leaves chSite unchecked, so the entered range
	''' is used.
	''' </summary>
	Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged, txtOd.ValueChanged
		Me.chSite.Checked = False
	End Sub
	''' <summary>
	''' chPoObj and chPoArt switch each other off; unchecking either changes nothing else, so both
	''' may be off.
	''' </summary>
	Private Sub chPoObj_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chPoObj.CheckedChanged
		Dim fTru As Boolean = True
		If Me.chPoObj.Checked = fTru Then
			Me.chPoArt.Checked = False
		End If
	End Sub

	Private Sub chPoArt_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chPoArt.CheckedChanged
		Dim fTru As Boolean = True
		If Me.chPoArt.Checked = fTru Then
			Me.chPoObj.Checked = False
		End If
	End Sub
	''' <summary>
	''' Privilege names are assigned to the five Drugo fields and txtKom before RazresiPrivil is
	''' called with the form and AktMoznost.
	''' </summary>
	Private Sub PostaviPrivFilt()
		Me.txtDrugo1.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt1
		Me.txtDrugo2.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt2
		Me.txtDrugo3.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt3
		Me.txtDrugo4.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt4
		Me.txtDrugo5.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt5
		Me.txtKom.PrivFiltIme = PrivFilt.IminjaPrivil.Kto
		Me.cPrivFilt = New PrivFilt
		Me.cPrivFilt.RazresiPrivil(Me, AktMoznost)

	End Sub


	''' <summary>
	''' Objects are offered only for a single code: txtSifraOd filled with txtSifraDo empty, or
	''' txtSifraDo filled and equal to txtSifraOd. For example "100"/"" and "100"/"100" query
	''' objects, while "100"/"200" hides them. The equality test compares untrimmed text.
	''' </summary>
	Private Sub txtSifraOd_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSifraOd.Validated
		Dim VrakjajBroj As Boolean = True
		If (Me.txtSifraOd.Text.Trim <> String.Empty And Me.txtSifraDo.Text.Trim = String.Empty) Or _
			(Me.txtSifraDo.Text.Trim <> String.Empty And Me.txtSifraOd.Text = Me.txtSifraDo.Text) Then

			' The object controls are shown only when the procedure returned at least one row.
			If Me.IspolniObjSporedKomint(Me.txtSifraOd.Text.Trim) = VrakjajBroj Then
				Me.lstObj.Visible = True
				Me.lblSifra_Obj.Visible = True
				Me.chSiteObj.Visible = True
			Else
				Me.lstObj.Visible = False
				Me.lblSifra_Obj.Visible = False
				Me.chSiteObj.Visible = False
			End If
		Else
			Me.lstObj.Visible = False
			Me.lblSifra_Obj.Visible = False
			Me.chSiteObj.Visible = False
		End If
	End Sub
	''' <summary>
	''' Checking chSiteObj disables the list; IzvrsiPrikaz then also sends an empty object code.
	''' </summary>
	Private Sub chSiteObj_Checked(ByVal sender As Object, ByVal e As System.EventArgs) Handles chSiteObj.CheckedChanged
		If Me.chSiteObj.Checked Then
			Me.lstObj.Enabled = False
		Else
			Me.lstObj.Enabled = True
		End If
	End Sub
	''' <summary>
	''' Same rule as txtSifraOd_Validated, so the result does not depend on which of the two fields
	''' was left last.
	''' </summary>
	Private Sub txtSifraDo_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSifraDo.Validated
		Dim VrakjajBroj As Boolean = True
		If (Me.txtSifraOd.Text.Trim <> String.Empty And Me.txtSifraDo.Text.Trim = String.Empty) Or _
		            (Me.txtSifraDo.Text.Trim <> String.Empty And Me.txtSifraOd.Text = Me.txtSifraDo.Text) Then

			If Me.IspolniObjSporedKomint(Me.txtSifraOd.Text.Trim) = VrakjajBroj Then
				Me.lstObj.Visible = True
				Me.lblSifra_Obj.Visible = True
				Me.chSiteObj.Visible = True
			Else
				Me.lstObj.Visible = False
				Me.lblSifra_Obj.Visible = False
				Me.chSiteObj.Visible = False
			End If
		Else
			Me.lstObj.Visible = False
			Me.lblSifra_Obj.Visible = False
			Me.chSiteObj.Visible = False
		End If
	End Sub

	Private Function IspolniObjSporedKomint(ByVal komint As String) As Boolean
		' Clearing first keeps objects from a previous code out of the list, including when the
		' query returns nothing.
		Me.lstObj.BrisiCelaLista()
		Dim adp As SqlClient.SqlDataAdapter
		Dim cmd As New SqlClient.SqlCommand
		adp = New SqlClient.SqlDataAdapter
		Dim dr As DataRow

		Dim tbl As New DataTable
		With cmd
			.Connection = cn
			.CommandType = CommandType.StoredProcedure
			.CommandText = "SP_PregledKObjekti"

			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", komint))
		End With
		adp.SelectCommand = cmd
		adp.Fill(tbl)
		If tbl.Rows.Count = 0 Then
			Return False
		End If
		Dim sSifObj, sNazObj As String
		For Each dr In tbl.Rows
			sSifObj = Konv.ObjVoStr(dr("Sifra_Obj"))
			sNazObj = Konv.ObjVoStr(dr("ImeObj"))
			Me.lstObj.Dodaj(sSifObj, sNazObj)
			lstObj.SelectedIndex = 0
		Next

		Return True
	End Function

End Class
