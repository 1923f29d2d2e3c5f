' A form that collects filters, grouping and display choices for a cumulative sales report and
' hands them to IzvKomerc.KumulProd. NacrtajEkran lays out four tabs of filters on the left panel
' and the grouping and display options on the right. DrugoLoad then fills the lists, sets
' defaults, renames controls and applies privilege filters, in that order. IzvrsiPrikaz reads
' every control, works out which org units apply, and passes the values positionally to KumulProd.
' The Validated handlers keep the single org unit, the org-unit group and the org-unit list
' mutually exclusive, and keep the customer range and object list in step.
Partial Public Class PodgKumulProd
	Inherits PodgOpst

	#Region "Promenlivi/linkovi"


	''' <summary>
	''' Created in PostaviPrivFilt, and only after every PrivFiltIme has been assigned.
	''' </summary>
	Dim cPrivFilt As PrivFilt

	Dim sTipDokNab() As String = Split(TekParam.ZemiStr("tipdoknabavka"), ",")
	Dim sTipDokProd() As String = Split(TekParam.TipDokProd, ",")

	''' <summary>
	''' Read and trimmed when the form is constructed; when it is not empty, DrugoLoad writes it
	''' into txtArtDo as the default upper article code.
	''' </summary>
	Dim StoricMaxSifArt As String = TekParam.StoricMaxSifArt.Trim
	''' <summary>
	''' Compared in DrugoLoad to choose defaults for a particular firm: whether txtOd is preset, and
	''' whether chRazbij starts checked.
	''' </summary>
	Dim KojaFirma As String = TekParam.KojaFirma.Trim
	''' <summary>
	''' When this is "D", NacrtajEkran adds chPocnuvaSo and txtKolkuMesta, and txtPodg_Validated may
	''' tick chPocnuvaSo on its own.
	''' </summary>
	Dim PocnuvaSo As String = TekParam.ZemiStr("PodgPocnuvaSo")

	Dim sKojTop As String

	#End Region

	Public Sub New(ByVal AktMoznost As String)
		MyBase.New("", AktMoznost, True)

		InitializeComponent()


	End Sub

	#Region "Forma"
	Protected Overrides Function ImeIzvestaj() As String
		Return "KUMULATIVEN IZVE[TAJ ZA PRODA@BA"
	End Function

	Protected Overrides Function ImeInterno() As String
		' Prefixed with ImeNaUserot, so each user gets a different internal name for the same
		' report.
		Return ImeNaUserot & "KumulProd"
	End Function

	#Region "NacrtajEkran"

	''' <summary>
	''' The calls depend on their order: each field is added between the NovGroup or NovBezGroup
	''' that opens its block and the matching Zavrsi call.
	''' </summary>
	Protected Overrides Sub NacrtajEkran()
		'**** Setiranje forma ***********
		GreskaProv.ContainerControl = Me

		OpstiPodatociForma("meni-toplist", 550, fontTekNum, 9, 880)

		SetirajParamForma(TipoviMaski.Gusta)


		NovContainer(pnlLev)

		NovTabCelAnchorGore(MojTabCel, 385)

		'**** tab Osnoven ***********
		NovTabEden("prazen", MojTabOsnoven, MojTabCel)
		NovContainer(MojTabOsnoven)
		NovGroup(grboxSelect, MojTabOsnoven)

		DodPoleOpis("p-mes_dnevno", 2, lblMesDnevno, txtMesDnevno, lblOpisMesDnevno)

		DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd)
		DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd)

		DodPole("m-datdok", 8, lblOd, txtOd)
		' Reuses lblOd as its label, so txtDo acts as the upper bound of the same date field.
		DodPoleDesnoTxt(1, 8, lblOd, txtDo)
		' If chSite is checked, IzvrsiPrikaz sends empty start and end dates.
		DodPole("prazen", 9, lblch, chSite)
		DodPoleDesnoTxt(1, 9, lblch, chDatVnes)

		DodPole("meni-komint", 6, lblSifra, txtSifraOd)
		DodPoleDesnoTxt(1, 6, lblSifra, txtSifraDo)
		DodPole("prazen", 30, lblImeSifraOd, lblImeSifraOd)

		DodPoleOpis("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
		DodPoleOpis("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)

		DodPoleOpis(NajdiOpcImeMaska("p-komerc"), 6, lblPatnik, txtPat, lblImePat)

		DodPoleOpis("prazen", 2, lblIstTek, txtIstTek, lblOpisIstTek)

		ZavrsiGroup(390)
		'***************************

		'**** tab Podelba ***********
		NovTabEden("podelba", MojTabPodelba, MojTabCel)
		NovContainer(MojTabPodelba)

		NovGroup(grboxPodKom, MojTabPodelba, "p-pod_kom")
		DodPoleOpis(NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1)
		DodPoleOpis(NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2)
		DodPoleOpis(NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3)
		DodPoleOpis(NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4)
		DodPoleOpis(NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5)
		ZavrsiGroup(390)

		NovGroup(grboxPodArt, MojTabPodelba, "p-pod_art")
		DodPoleOpis(NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
		DodPoleOpis(NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
		DodPoleOpis(NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
		DodPoleOpis(NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
		DodPoleOpis(NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
		ZavrsiGroup(390)
		'***************************

		'**** tab Treto ***********
		NovTabEden("meni-TD", MojTabTret, MojTabCel)
		NovContainer(MojTabTret)

		NovBezGroup()
		DodPoleOpisMe("p-TD", 6, lblTipDok, txtTipDok, lblImeTipDok)
		NadoluTekMe(0.1)
		DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)
		ZavrsiNovBezGroup()
		'***************************


		'**** tab DrugiFiltri ***********
		NovTabEden("p-dr_filtri", MojTabVtor, MojTabCel)
		NovContainer(MojTabVtor)

		NovBezGroup()
		DodPoleOpisMe(NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup)
		DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr)
		' Added only when PocnuvaSo is "D", like the digit-count field below.
		If PocnuvaSo = "D" Then DodPoleMe("prazen", 10, lblPocnuvaSo, chPocnuvaSo)
		DodPoleOpisMe(NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg)
		If PocnuvaSo = "D" Then _
		DodPoleOpisMe("p-grp_po", 2, lblKolkuMesta, txtKolkuMesta, lblOpisKolkuMesta)
		DodPoleMe("Lokacija", 10, lblLok, txtLok)
		DodPoleOpisMe("prazen", 4, lblSifraTip, txtSifraTip, lblImeSifraTip)
		DodPoleOpisMe(NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand)
		ZavrsiNovBezGroup()

		NovBezGroup()
		DodPoleOpisMe(NajdiOpcImeMaska("p-prodmst"), 4, lblSifMst, txtSifMest, lblImeMst)
		DodPoleMe("m-region", 12, lblReg, lstReg)

		ZavrsiNovBezGroup()
		'***************************


		NovContainer(pnlDesen)

		'*Prava Kolona za mejni***************
		NovGroupRadio(grboxGroupBy, pnlDesen, "p-group_by")

		DodPoleRadio(NajdiOpcImeMaska("Podgrupa"), optPoPodg)
		DodPoleRadio(NajdiOpcImeMaska("p-komerc"), optPoPat)
		DodPoleRadio("komint", optPoKomint)

		ZavrsiGroupRadio(190)


		' Matches the default Podredi value of PoPodgr in IzvrsiPrikaz.
		optPoPodg.Checked = True

		NovBezGroup()

		DodPoleMe("prazen", 15, lblPrikArt, chPrikArt)
		DodPoleMe("prazen", 15, lblPrikPodg, chPrikPodg)
		' Checked, it sets JaveniArt to Da for the report.
		DodPoleMe("prazen", 15, lblRazbij, chRazbij)

		DodPoleMe("p-OE", 10, lblLstOE, lstOrgEd)
		NadoluTekMe(1.2)

		NadoluTekMe(1.2)
		DodPoleMe(NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)

		NadoluTekMe(1.2)
		DodPoleMe("m-obj", 20, lblSifra_Obj, lstObj)

		ZavrsiNovBezGroup()


		DefContainer()

	End Sub
	#End Region


	Protected Overrides Sub DrugoLoad()





		' Focus starts on the single org unit; NaknPoPotv brings it back there after confirmation.
		Me.ActiveControl = Me.txtOrgEd

		Me.chSite.Text = resTek.GetStrRob("p-check")
		' For every firm but the one excluded here, txtOd is preset from PrvDatumGod(Now).
		If KojaFirma <> "CALNOREL" Then
			Me.txtOd.Value = PrvDatumGod(Now)
		End If
		lblImeArt.Left = lblArt.Left
		lstOrgEd.Height = 60 : lstOrgEd.Width = 200 : lstOrgEd.PopolniLista("OrgEd")

		If KojaFirma = "WELBEVIO" Then chRazbij.CheckState = CheckState.Checked
		chRazbij.Text = resTek.GetStrRob("p-razbij")

		grboxTekZal.Text = UCase(grboxTekZal.Text)

		lstTipDokProd.Height = 150 : lstTipDokProd.Width = 200
		lstGradovi.Height = 60 : lstGradovi.Width = 200 : lstGradovi.PopolniLista("Grad")

		' The list must be filled from the procedure first, because CekirajOdLista can only tick
		' items that already exist.
		lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")

		lstTipDokProd.CekirajOdLista(sTipDokProd)

		lblImeSifraOd.Left = lblSifra.Left


		lstObj.Height = 400
		lstObj.Visible = True

		grboxPrikazi.Top = 20
		grboxPrikazi.Left = 220

		If StoricMaxSifArt <> "" Then txtArtDo.Text = StoricMaxSifArt

		lstReg.Height = 100 : lstReg.Width = 200 : lstReg.PopolniLista("Gregion")

		chDatVnes.Left = Me.txtDo.Left
		chDatVnes.Text = resTek.GetStrRob("p-po_datvnes")
		chPocnuvaSo.Text = resTek.GetStrRob("p-pocnuva_so")
		' Same value as the default BrojNaMesta in IzvrsiPrikaz, which is used when chPocnuvaSo is
		' not checked.
		txtKolkuMesta.Text = "6"
		lblOpisKolkuMesta.Text = resTek.GetStrRob("p-kolku_mesta")
		lblOpisMesDnevno.Text = resTek.GetStrRob("p-opis_mesdn")
		' Both "I" here and "D" for txtMesDnevno are sent to KumulProd as the raw text of the
		' field.
		txtIstTek.Text = "I"
		lblOpisIstTek.Text = resTek.GetStrRob("p-ist_tek")
		txtMesDnevno.Text = "D"
		chPrikArt.Text = resTek.GetStrRob("p-prik_art")
		chPrikArt.Checked = True

		chPrikPodg.Text = resTek.GetStrRob("p-prik_podg")
		chPrikPodg.Checked = True
		' Hidden until the patnik grouping is chosen, as handled in optPoPat_CheckedChanged.
		chPrikPodg.Visible = False

		lblTipDok.Text &= "(" & LCase(resTek.GetStrRob("p-odobrenie")) & ")"

		' Controls are renamed before PostaviPrivFilt passes the whole form to RazresiPrivil.
		IminjataPostavi()

		PostaviPrivFilt()

	End Sub

		Protected Overrides Sub DrugoLoadPoUserPref()
			' Runs after user preferences are loaded and puts the default brand code into
			' txtBrandOd.
			PostaviDefSifBrand(Me.txtBrandOd)
		End Sub

#Region "Individual Prop"

	''' <summary>
	''' Renaming a control here changes the Name that any code looking it up by name will see, so
	''' these values must stay in step with that code.
	''' </summary>
	Private Sub IminjataPostavi()

		Me.txtOrgEd.Name = "tOrgEd"
		Me.txtGOrgEd.Name = "tGOrgEd"
		Me.txtArtOd.Name = "tArtOd"
		Me.txtArtDo.Name = "tArtDo"
		Me.txtPodg.Name = "tPodg"
		Me.txtGr.Name = "tGr"
		Me.txtLok.Name = "tLok"
		Me.txtBrandOd.Name = "tBrandOd"

		Me.txtDrugo1.Name = "tDrugo1"
		Me.txtDrugo2.Name = "tDrugo2"
		Me.txtDrugo3.Name = "tDrugo3"
		Me.txtDrugo4.Name = "tDrugo4"
		Me.txtDrugo5.Name = "tDrugo5"
		Me.txtKolkuMesta.Name = "tKolkuMesta"

		Me.txtPod1.Name = "tPod1"
		Me.txtPod2.Name = "tPod2"
		Me.txtPod3.Name = "tPod3"
		Me.txtPod4.Name = "tPod4"
		Me.txtPod5.Name = "tPod5"

		Me.txtIstTek.Name = "tIstTek"
		Me.txtSifMest.Name = "tSifMest"
		Me.txtTipKup.Name = "tTipKup"
		Me.txtPat.Name = "tPat"

		Me.chRazbij.Name = "cRazbij"
		Me.chPocnuvaSo.Name = "cPocnuvaSo"
		Me.chPrikArt.Name = "cPrikArt"
		Me.chPrikPodg.Name = "cPrikPodg"

		Me.optPoPat.Name = "oPoPat"
		Me.optPoPodg.Name = "oPoPodg"
		Me.optPoKomint.Name = "oPoKomint"

	End Sub
#End Region

#End Region

#Region "Izvestai"

	Protected Overrides Function TocnaVisina() As Integer
		Return ZgolemenaVisina(2.9)
	End Function

	Protected Overrides Sub NaknPoPotv()
		Me.ActiveControl = txtOrgEd
	End Sub


	''' <summary>
	''' Builds every argument from the current control state; optional filters are left empty or
	''' Nothing when unused.
	''' </summary>
	Protected Overrides Sub IzvrsiPrikaz()
		Dim pocDat, zavDat, BrandOd As String

		pocDat = "" : zavDat = ""


		Dim JaveniArt As DaNe = DaNe.Ne

		' DajCekiraniPoNovo returns the checked entries of a list as a single string.
		Dim Grad As String = lstGradovi.DajCekiraniPoNovo
		Dim TipDokProd As String = lstTipDokProd.DajCekiraniPoNovo
		Dim OrderPoImeIliSifra As String = "O"
		Dim Reg As String

		Reg = lstReg.DajCekiraniPoNovo
		Dim PrikKolMesta As String = "D"
		Dim PocnaSo As DaNe = DaNe.Ne
		Dim BrojNaMesta As String = "6"
		Dim Podredi As Podreduvanje = Podreduvanje.PoPodgr

		Dim PrikazArt As DaNe = DaNe.Ne
		Dim PrikazPodg As DaNe = DaNe.Ne

		Dim ObjOd As String = ""
		' An empty or "0" object selection means no object filter, so ObjOd stays "".
		If lstObj.SelektiranaSifra <> "" AndAlso lstObj.SelektiranaSifra <> "0" Then ObjOd = lstObj.SelektiranaSifra
		Dim Oe As String : Dim NizOe As String : Dim ImeGrOrg As String
		' Precedence is single org unit first, then org-unit group, then the checked list.
		' Example: txtOrgEd "12" with txtGOrgEd "3" gives Oe "12" and NizOe "".
		If txtOrgEd.Text.Trim <> "" Then
			Oe = txtOrgEd.Text.Trim : NizOe = ""
		ElseIf txtGOrgEd.Text.Trim <> "" And txtOrgEd.Text.Trim = "" Then
			Dim BazaGO As New BazaGrOrg
			Dim GreskaGO As Greski
			' NizOe is set from the group's org units only when Podigni returns True.
			If BazaGO.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, GreskaGO) = True Then
				NizOe = BazaGO.DajNizaOrgEd
			End If

			ImeGrOrg = txtGOrgEd.Text.Trim & " " & lblGOrgEd.Text.Trim
			Oe = ""
		Else
			' With no org unit and no group, the org units ticked in lstOrgEd are used.
			Oe = "" : NizOe = lstOrgEd.DajCekiraniPoNovo
		End If

		Dim GrOrg As String
		If txtGOrgEd.Text.Trim <> "" Then GrOrg = txtGOrgEd.Text.Trim
		Dim TipKup As String = (txtTipKup.Text.Trim)
		Dim TipPodred As PodreduvanjeKomerc = PodreduvanjeKomerc.PoSifra

		' Dates are passed as strings only when chSite is unchecked.
		If chSite.Checked = False Then
			pocDat = Convert.ToString(txtOd.Value) : zavDat = Convert.ToString(txtDo.Value)
		End If
		If txtBrandOd.Text.Trim <> "" Then BrandOd = txtBrandOd.Text.Trim
		If chRazbij.CheckState = CheckState.Checked Then JaveniArt = DaNe.Da
		'==============================================
		If optPoPat.Checked = True Then
			Podredi = Podreduvanje.PoPatnik
		ElseIf optPoKomint.Checked = True Then
			Podredi = Podreduvanje.PoKomintent
		End If
		If chPrikArt.Checked = True Then PrikazArt = DaNe.Da
		If chPrikPodg.Checked = True Then PrikazPodg = DaNe.Da

		'==============================================
		If chPocnuvaSo.Checked = True Then
			PocnaSo = DaNe.Da
			BrojNaMesta = txtKolkuMesta.Text
		End If

		' Arguments are positional and must follow the order of KumulProd's parameters.
		' PrikKolMesta is always "D", TipPodred is always PoSifra, and the argument before the
		' document type is PrikazPodg.
		IzvKomerc.KumulProd(KadeIzv, Oe, NizOe, pocDat, zavDat, txtArtOd.Text.Trim, txtArtDo.Text.Trim, txtSifraOd.Text.Trim, _
			txtSifraDo.Text.Trim, TipPodred, txtGr.Text.Trim, txtPodg.Text.Trim, txtLok.Text.Trim, TipKup, BrandOd, _
			txtPod1.Text.Trim, txtPod2.Text.Trim, JaveniArt, Grad, txtPat.Text.Trim, ObjOd, TipDokProd, _
			txtPod3.Text, txtPod4.Text, txtPod5.Text, txtSifraTip.Text, txtSifMest.Text, _
			Reg, PrikKolMesta, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, _
			txtDrugo4.Text, txtDrugo5.Text, _
			PocnaSo, BrojNaMesta, txtMesDnevno.Text, txtIstTek.Text, Podredi, PrikazArt, PrikazPodg, txtTipDok.Text)

	End Sub

#End Region

#Region "Procedure"

	Dim bBeseKom As String
	Private Sub txtSifraOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifraOd.Validated
		Dim txtNovSifra As String = Me.txtSifraOd.Text.Trim
		' bBeseKom holds the last customer code validated, empty once cleared. Validating the same
		' code again returns here, so the object list and the upper customer code are kept.
		If bBeseKom = txtNovSifra Then Exit Sub
		' The list is cleared before it is refilled so that objects of the previous customer do
		' not remain; for an empty code it stays empty.
		lstObj.BrisiCelaLista()
		bBeseKom = txtNovSifra
		If txtNovSifra <> "" Then
			' Copies the lower customer code into the upper one, so a single customer becomes the
			' default range.
			Me.txtSifraDo.Text = txtNovSifra
			UnvKomObj.KomObjZemi(txtNovSifra, lstObj)
			bBeseKom = Me.txtSifraOd.Text.Trim
		End If
	End Sub

	Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
		If txtOrgEd.Text.Trim <> "" Then
			' A single org unit overrides the group and the list, so both are cleared;
			' IzvrsiPrikaz relies on the same precedence.
			txtGOrgEd.Text = ""
			lstOrgEd.Decekiraj()
		End If
	End Sub

	Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
		If txtGOrgEd.Text.Trim <> "" Then
			' Entering a group clears the single org unit and the list ticks, so the group is what
			' IzvrsiPrikaz uses.
			txtOrgEd.Text = ""
			lstOrgEd.Decekiraj()
		End If
	End Sub

	Private Sub txtPodg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPodg.Validated
		If txtPodg.Text.Trim <> "" Then
			' A code shorter than 6 characters is treated as a prefix. Example: "12" has length 2,
			' so chPocnuvaSo is ticked when PocnuvaSo is "D"; a 6-character code leaves it
			' unchanged.
			If Len(txtPodg.Text.Trim) < 6 Then
				If PocnuvaSo = "D" Then chPocnuvaSo.Checked = True
			End If
		End If
	End Sub

	Private Sub optPoPat_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
	Handles optPoPat.CheckedChanged
		' chPrikPodg is shown and checked only under patnik grouping; any other grouping hides it
		' and unchecks it, and PrikazPodg follows that state.
		If optPoPat.Checked = True Then
			chPrikPodg.Checked = True
			chPrikPodg.Visible = True

		Else
			chPrikPodg.Checked = False

			chPrikPodg.Visible = False
		End If

	End Sub

	Private Sub PostaviPrivFilt()
		txtDrugo1.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt1
		txtDrugo2.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt2
		txtDrugo3.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt3
		txtDrugo4.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt4
		txtDrugo5.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt5

		txtPod1.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup1
		txtPod2.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup2
		txtPod3.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup3
		txtPod4.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup4
		txtPod5.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup5

		cPrivFilt = New PrivFilt
		' Runs after every PrivFiltIme above is set, so RazresiPrivil sees the privilege name on
		' each division field.
		cPrivFilt.RazresiPrivil(Me, AktMoznost)
	End Sub


#End Region
End Class
