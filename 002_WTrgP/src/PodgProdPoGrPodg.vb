' Collects the filters for a report of sales by article group and subgroup and passes them to
' IzvKomerc.ProdPoGrPodg. The constructor creates every control, NacrtajEkran places them,
' DrugoLoad fills the lists and sets defaults, and IzvrsiPrikaz turns the control values into
' strings and DaNe flags. The organisational unit can come from three inputs: a single code, a
' group code or a ticked list. The Validated handlers clear the other inputs when one is used. In
' the same way, a single subgroup code and the subgroup list exclude each other.
Option Strict Off
Option Explicit On 
Imports CrystalDecisions.CrystalReports.Engine
Partial Public Class PodgProdPoGrPodg
	Inherits WTrgP.PodgOpst
#Region "deklaracii"
	' declaracija na deklarativni promenlivi
	Private GreskaProv As New System.Windows.Forms.ErrorProvider ' kontrola za prikazuvanje na errors
	''' <summary>
	''' The comma-separated TekParam.TipDokProd is split once, for example "A,B" into {"A","B"}, and
	''' DrugoLoad uses these values to pre-tick the document type list.
	''' </summary>
	Private sTipDokProd() As String = Split(TekParam.TipDokProd, ",")
	Private KirLatGrPodg As String = TekParam.P_KirLatGrupi
	''' <summary>
	''' Only the value "D" makes NacrtajEkran place the starts-with controls. Those controls are
	''' still created in every case, and IzvrsiPrikaz still reads them.
	''' </summary>
	Private PocnuvaSo As String = TekParam.ZemiStr("PodgPocnuvaSo")
#End Region
	''' <summary>
	''' Each control is created here, before InitializeComponent, because NacrtajEkran only arranges
	''' controls that already exist. The base constructor receives an empty string and AktMoznost.
	''' </summary>
	Public Sub New(ByVal AktMoznost As String)
		MyBase.New("", AktMoznost)
		lblOrgEd = New System.Windows.Forms.Label
		lblImeOrgEd = New System.Windows.Forms.Label
		txtOrgEd = New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing, True)
		lblGOrgEd = New System.Windows.Forms.Label
		lblGImeOrgEd = New System.Windows.Forms.Label
		txtGOrgEd = New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing, True)
		lblLstOE = New System.Windows.Forms.Label
		lstOrgEd = New OpstChkListBox
		lblArt = New System.Windows.Forms.Label
		lblImeArt = New System.Windows.Forms.Label
		txtArtOd = New TugaSifra("KatArt", 6, lblImeArt, Nothing)
		lblArtDo = New System.Windows.Forms.Label
		lblImeArtDo = New System.Windows.Forms.Label
		txtArtDo = New TugaSifra("KatArt", 20, lblImeArtDo, Nothing)
		lblSifra = New System.Windows.Forms.Label
		lblImeSifra = New System.Windows.Forms.Label
		txtSifraOd = New TugaSifra("Komint", 6, lblImeSifra, Nothing)
		lblOd = New System.Windows.Forms.Label
		lblDo = New System.Windows.Forms.Label
		txtOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
		txtDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
		chSite = New OpstCheckBox
		lblch = New System.Windows.Forms.Label
		lblBrand = New System.Windows.Forms.Label
		lstBrand = New OpstChkListBox
		lblGrupa = New System.Windows.Forms.Label
		lstGrupa = New OpstChkListBox
		lblPodg = New System.Windows.Forms.Label
		lstPodg = New OpstChkListBox
		lblPodg1 = New System.Windows.Forms.Label
		lblImePodg = New System.Windows.Forms.Label
		txtPodg = New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
		lblKolkuMesta = New System.Windows.Forms.Label
		' GreskaProv is passed to this box, and NacrtajEkran binds GreskaProv to this form through
		' ContainerControl.
		txtKolkuMesta = New StrTextBox(1, "23456", False, GreskaProv)
		lblOpisKolkuMesta = New System.Windows.Forms.Label
		lblPocnuvaSo = New System.Windows.Forms.Label
		chPocnuvaSo = New OpstCheckBox
		lblLok = New System.Windows.Forms.Label
		txtLok = New OpstTextBox
		lblDanok = New System.Windows.Forms.Label
		chDanok = New OpstCheckBox
		lblPrikArt = New System.Windows.Forms.Label
		chPrikArt = New OpstCheckBox
		lblPrikBrand = New System.Windows.Forms.Label
		chPrikBrand = New OpstCheckBox
		lblSkraten = New System.Windows.Forms.Label
		chSkraten = New OpstCheckBox
		lblTipDokProd = New System.Windows.Forms.Label
		lstTipDokProd = New OpstChkListBox
		grboxArtikl = New System.Windows.Forms.GroupBox
		grboxOrgEd = New System.Windows.Forms.GroupBox
		InitializeComponent()
	End Sub
	
	Protected Overrides Function ImeIzvestaj() As String
		ImeIzvestaj = "PRODA@BA PO GRUPI I PODGRUPI NA ARTIKLI"
	End Function
	
	Protected Overrides Sub NacrtajEkran()
		
		' GreskaProv is bound to the form before any control is laid out.
		GreskaProv.ContainerControl = Me
		OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
		SetirajParamForma(TekProm.TipoviMaski.Gusta) ' vo Formmaster
		
		NovContainer(pnlLev)
		
		' The left panel holds a tab control with two tabs. The first tab has the display
		' checkboxes, the organisational unit group, the dates, the partner and the tax option.
		' The second tab has only the document type list.
		NovTabCelAnchorGore(MojTabCel, 385)
		NovTabEden("prazen", MojTabOsnoven, MojTabCel)
		NovContainer(MojTabOsnoven)
		NovBezGroup()
		DodPoleMe("prazen", 15, lblSkraten, chSkraten)
		DodPoleMe("prazen", 15, lblPrikBrand, chPrikBrand)
		DodPoleMe("prazen", 15, lblPrikArt, chPrikArt)
		ZavrsiNovBezGroup()
		NovGroup(grboxOrgEd, MojTabOsnoven, "prazen")
		DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
		DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
		DodPole("p-po_izbor", 10, lblLstOE, lstOrgEd)
		NadoluTekMe(1.2)
		ZavrsiGroup(390)
		
		NovBezGroup()
		DodPoleMe("datum", 8, lblOd, txtOd)
		' txtDo sits on the same row as txtOd, to its right, and shares the lblOd label.
		DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
		DodPoleMe("prazen", 9, lblch, chSite)
		DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_dob"), 6, lblSifra, txtSifraOd, lblImeSifra, 15)
		DodPoleMe("prazen", 10, lblDanok, chDanok)
		ZavrsiNovBezGroup()
		
		NovTabEden("meni-TD", MojTabVtor, MojTabCel)
		NovContainer(MojTabVtor)
		NovBezGroup()
		NadoluTekMe(0.01)
		DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)
		ZavrsiNovBezGroup()
		

		' The right panel holds the article range and the group, subgroup, brand and location
		' filters.
		NovContainer(pnlDesen)			
		NovGroup(grboxArtikl, pnlDesen, "p-art")
		DodPoleOpis("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
		DodPoleOpis("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)
		
		' Dodavanje na pocnuvanje so podgrupa
		If PocnuvaSo = "D" Then
			DodPole("prazen", 10, lblPocnuvaSo, chPocnuvaSo)
			DodPoleOpis(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg1, txtPodg, lblImePodg, 10)
			DodPoleOpis("p-grp_po", 2, lblKolkuMesta, txtKolkuMesta, lblOpisKolkuMesta, 10)
		End If
		
		DodPole("Grupa", 17, lblGrupa, lstGrupa)
		NadoluTekMe(2.5)
		DodPole(AltIm.NajdiOpcImeMaska("Podgrupa"), 17, lblPodg, lstPodg)
		NadoluTekMe(2.5)
		DodPole(AltIm.NajdiOpcImeMaska("brand"), 17, lblBrand, lstBrand)
		NadoluTekMe(2.5)
		DodPole("Lokacija", 10, lblLok, txtLok)
		ZavrsiGroup(390)
		DefContainer()
		
	End Sub
	
	Protected Overrides Sub DrugoLoad()
		
		
		Me.ActiveControl = txtOrgEd
		
		chSite.Text = ResTek.GetStrRob("p-check")
		' The period starts at PrvDatumGod of the current date. txtDo gets no default here.
		txtOd.Value = DatVre.PrvDatumGod(Now)
		'* posto nema iskochna forma morame nie da zacituvame
		'* vo lista
		lstOrgEd.Height = 60
		lstOrgEd.Width = 200
		' The list is filled here because no popup form fills it.
		lstOrgEd.PopolniLista("OrgEd")
		chDanok.Checked = True
		chDanok.Text = ResTek.GetStrRob("mp-So_danok")
		
	' If PodrComboPoIme contains "G", the group list is filled in the ImePaSifra form. Otherwise
	' the plain form is used. The "P" check below does the same for subgroups, so "GP" switches
	' both lists.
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
	
		lstBrand.PopolniLista("DrgPodel")
		lstGrupa.Height = 100
		lstPodg.Height = 100
		lstBrand.Height = 100
		lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
		' Only the entries found in sTipDokProd are ticked at load.
		lstTipDokProd.CekirajOdLista(sTipDokProd)
		lstTipDokProd.Height = 150
		lstTipDokProd.Width = 200
		chPrikArt.Text = ResTek.GetStrRob("p-prik_art")
		chPrikBrand.Text = ResTek.GetStrRob("p-prik_brand")
		chSkraten.Text = ResTek.GetStrRob("p-skraten")
		
		' The font is changed only when KirLatGrPodg is "L".
		If KirLatGrPodg = "L" Then
			lstPodg.Font = New System.Drawing.Font(TekProm.fontTekNum, 9, FontStyle.Regular)
			lstGrupa.Font = New System.Drawing.Font(TekProm.fontTekNum, 9, FontStyle.Regular)
		End If
		
		chPocnuvaSo.Text = ResTek.GetStrRob("p-pocnuva_so")
		' The value "6" matches the sMesta default in IzvrsiPrikaz and the reset in
		' lstPodg_Validated.
		txtKolkuMesta.Text = "6"
		lblOpisKolkuMesta.Text = ResTek.GetStrRob("p-kolku_mesta")
	End Sub
	
	Protected Overrides Sub NaknPoPotv()
		
		
		' After confirmation, focus returns to the first filter, as it does at load.
		Me.ActiveControl = txtOrgEd
	End Sub
	
	Protected Overrides Function TocnaVisina() As Integer
		TocnaVisina = ZgolemenaVisina(2.8)
	End Function
	
	Protected Overrides Sub IzvrsiPrikaz()
		
		Dim fIzvrsiPrikaz As Boolean = True
		Dim sDatumDo, sDatumOd As String
		Dim eDaNe As DaNe = DaNe.Da
		Dim sOE, sGrupi, sPodgrupi, sOpisOE, sBrand, sOpa, sMesta As String
		sOE = ""
		sOpa = ""
		sOpisOE = ""
		Dim ePrikArt As DaNe
		Dim ePrikBrand As DaNe
		Dim eSkraten As DaNe
		Dim ePocnuvaSo As DaNe
		' Groups and subgroups are read with quotes. Brands and document types use
		' DajCekiraniPoNovo.
		sGrupi = lstGrupa.DajCekiraniSoNavodnici
		sPodgrupi = lstPodg.DajCekiraniSoNavodnici
		sBrand = lstBrand.DajCekiraniPoNovo
		Dim sIzlez As String = lstTipDokProd.DajCekiraniPoNovo
		ePrikArt = DaNe.Ne
		ePrikBrand = DaNe.Ne
		eSkraten = DaNe.Ne
		ePocnuvaSo = DaNe.Ne
		sMesta = "6"
		
		' Dodavanje za org ed.
		If txtOrgEd.Text.Trim <> "" Then
			sOE = txtOrgEd.Text.Trim
			sOpa = ""
		ElseIf txtGOrgEd.Text.Trim <> "" And txtOrgEd.Text.Trim = "" Then
			Dim prGrOrg As New BazaGrOrg
			Dim Greska As Greski
			' If Podigni returns False, sOpa stays "".
			If prGrOrg.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, Greska) Then
				sOpa = prGrOrg.DajNizaOrgEd
			End If
			
			sOpisOE = txtGOrgEd.Text.Trim & " " & lblGImeOrgEd.Text.Trim
			sOE = ""
			
		Else
			sOE = ""
			sOpa = lstOrgEd.DajCekirani
		End If
		
		' When chSite is ticked, both date strings stay unassigned and no range is passed on.
		If chSite.Checked = False Then
			sDatumOd = Konv.ObjVoStr(txtOd.Value)
			sDatumDo = Konv.ObjVoStr(txtDo.Value)
		End If
		
		' chDanok starts ticked in DrugoLoad, so eDaNe is Da unless the user unticks it.
		If chDanok.Checked = False Then
			eDaNe = DaNe.Ne
		End If
		
		If chPrikArt.Checked = True Then
			ePrikArt = DaNe.Da
		End If
		
		If chPrikBrand.Checked = True Then
			ePrikBrand = DaNe.Da
		End If
		
		If chSkraten.Checked = True Then
			eSkraten = DaNe.Da
		End If
		
		' Dodavanje za pocnuvanje so podgrupa
		If chPocnuvaSo.Checked = True Then
			ePocnuvaSo = DaNe.Da
			sMesta = txtKolkuMesta.Text
			If txtPodg.Text <> "" Then
				sPodgrupi = txtPodg.Text
			End If
		Else
			If txtPodg.Text <> "" Then
				sPodgrupi = "'" & txtPodg.Text & "'"
			End If
		End If
		
		' Every collected value goes to the report call together with KadeIzv. The call receives
		' the list or group expansion in sOpa and the single code in sOE.
		IzvKomerc.ProdPoGrPodg(KadeIzv, sOE, sOpa, sDatumOd, sDatumDo, txtArtOd.Text, txtArtDo.Text, sBrand, txtSifraOd.Text, sGrupi, sPodgrupi, txtLok.Text, eDaNe, sIzlez, ePrikArt, ePrikBrand, eSkraten, ePocnuvaSo, sMesta)
		
	End Sub
	
	''' <summary>
	''' Entering a single code clears the group code and unticks the list.
	''' </summary>
	Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
		If txtOrgEd.Text <> "" Then
			txtGOrgEd.Text = ""
			lstOrgEd.Decekiraj()
		End If
	End Sub
	
	''' <summary>
	''' Entering a group code unticks the list and clears the single code.
	''' </summary>
	Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
		If txtGOrgEd.Text <> "" Then
			lstOrgEd.Decekiraj()
			txtOrgEd.Text = ""
		End If
		
	End Sub
	
	''' <summary>
	''' Choosing from the list clears both text boxes when units are ticked or a group was entered.
	''' </summary>
	Private Sub lstOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOrgEd.Validated
		
		If txtGOrgEd.Text <> "" Or lstOrgEd.DaliECekirano = True Then
			txtGOrgEd.Text = ""
			txtOrgEd.Text = ""
		End If
		
	End Sub
	
	''' <summary>
	''' Ticking any subgroup clears the single subgroup code, unticks starts-with and restores the
	''' default of 6 places.
	''' </summary>
	Private Sub lstPodg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstPodg.Validated
		If lstPodg.DaliECekirano = True Then
			txtPodg.Text = ""
			chPocnuvaSo.Checked = False
			txtKolkuMesta.Text = "6"
		End If
	End Sub
	
	''' <summary>
	''' A typed subgroup code replaces any ticked subgroups.
	''' </summary>
	Private Sub txtPodg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPodg.Validated
		If txtPodg.Text <> "" Then
			lstPodg.Decekiraj()
		End If
	End Sub
End Class
