' A parameter form for a stock report: it builds its controls, fills in defaults, keeps related
' choices consistent while the user edits, and turns every choice into flags and short codes
' passed to ZalMMO. The constructor stores the layout switch bDefSet, and NacrtajEkran uses it to
' pick between a reduced layout ("D") and the full one. DrugoLoad then sets defaults, moves groups
' relative to where NacrtajEkran placed them, and renames controls last. The Validated and
' CheckedChanged handlers keep the three organisational-unit inputs mutually exclusive and show or
' hide options, with PrikaziStatus deciding the status group. IzvrsiPrikaz reads the finished
' state, stops if no unit was chosen, and makes one positional call to ZalMMO.
Option Strict Off
Option Explicit On
Partial Public Class PodgZalMMO
	''' <summary>
	''' These three settings are read from TekParam and trimmed once, when the form is created, so a
	''' change to the parameters after that does not reach this form.
	''' </summary>
	Dim StoricMaxSifArt As String = TekParam.StoricMaxSifArt.Trim
	Dim KojaFirma As String = TekParam.KojaFirma.Trim
	''' <summary>
	''' "D" here adds the prefix-match check box and the digit-count field to the article filters in
	''' NacrtajEkran, and lets txtPodg_Validated tick that check box on its own.
	''' </summary>
	Dim PocnuvaSo As String = TekParam.ZemiStr("PodgPocnuvaSo").Trim
	
	''' <summary>
	''' Layout switch taken from the constructor; "D" gives the reduced layout with the analytic
	''' option preselected, and any other value, empty included, gives the full layout.
	''' </summary>
	Dim bDefSet As String
	
	''' <summary>
	''' bDefSet is assigned before InitializeComponent, so it is already set for the drawing and
	''' load steps that read it.
	''' </summary>
	Public Sub New(ByVal AktMoznost As String, ByVal wDefSet As String)
		MyBase.New("", AktMoznost, True)
		bDefSet = wDefSet
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	
	Protected Overloads Overrides Function ImeInterno() As String
		' The internal name is the user name with "ZalMMO" appended, so a user name "u1" gives
		' "u1ZalMMO".
		ImeInterno = ImeNaUserot & "ZalMMO"
	End Function
	
	''' <summary>
	''' Draws the left panel as stacked groups and the right panel as three tabs. Each
	''' NovGroup/NovGroupRadio call opens a group that later Dod* calls fill and a Zavrsi* call
	''' closes, so the calls must stay in that order.
	''' </summary>
	Protected Overloads Overrides Sub NacrtajEkran()
		GreskaProv.ContainerControl = Me
		OpstiPodatociForma("meni-zal_po_oe", 750, TekProm.fontTekNum, 9, 880)
		SetirajParamForma(TekProm.TipoviMaski.Gusta)
		NovContainer(pnlLev)
		
		NovGroupRadio(grboxKoeTreb, pnlLev, "p-prik_izv")
		' The reduced layout offers only the analytic option and checks it; the full layout offers
		' three options and starts on optNe.
		If bDefSet = "D" Then
			DodPoleRadio("p-treb", optAnalTreb)
			optAnalTreb.Checked = True
		Else
			DodPoleRadio("p-standard", optNe)
			DodPoleRadio("p-anal_treb", optAnalTreb)
			DodPoleRadio("p-treb", optTreb)
			optNe.Checked = True
		End If
		
		ZavrsiGroupRadio(190)
		
		NovGroupRadio(grboxOpt, pnlLev, "p-zaliha")
		DodPoleCheckBox("p-pod", chPod)
		DodPoleCheckBox("p-nad", chNad)
		DodPoleCheckBox("p-ednakva", chEdnakvo)
		DodPoleRadio("p-min", optMin)
		DodPoleRadio("p-max", optMax)
		DodPoleRadio("p-opt", optOpt)
		ZavrsiGroupRadio(190)
		
		NovGroupRadio(grboxKojaZal, pnlLev, "p-prikaz_po")
		' The reduced layout shows only the optimal-per-unit choice; the full layout also offers
		' the catalogue choice and starts on it.
		If bDefSet = "D" Then
			DodPoleRadio("p-optzaloe", optOptZalOe)
			optOptZalOe.Checked = True
		Else
			DodPoleRadio("p-katart", optKatArt)
			DodPoleRadio("p-optzaloe", optOptZalOe)
			optKatArt.Checked = True
		End If
		ZavrsiGroupRadio(190)
		
		NovGroup(grboxOrgEd, pnlLev, "prazen")
		DodPoleOpis("p-OE", 4, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
		' The reduced layout leaves out the group-code field and the checked list, so the group
		' moves down 40 and the single unit code is prefilled with MojaOrgEd.
		If bDefSet = "D" Then
			grboxOrgEd.Top = grboxOrgEd.Top + 40
			txtOrgEd.Text = MojaOrgEd
		Else
			DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
			DodPole("p-OE", 15, lblLstOE, lstOrgEd)
			NadoluTek(1.2)
		End If
		DodPoleOpis("m-dobavuvac", 6, lblKom, txtKom, lblImeKom, 10)
		ZavrsiGroup(390)
		
		' The turnover date range exists only in the reduced layout; DrugoLoad hides its date
		' fields until chPrikaziPromet is ticked.
		If bDefSet = "D" Then
			NovGroup(grboxPromet, pnlLev, "promet")
			DodPole("prazen", 18, lblPrikaziPromet, chPrikaziPromet)
			DodPole("p-datum", 8, lblOd, txtOd)
			DodPoleDesnoTxt(1, 8, lblOd, txtDo)
			ZavrsiGroup(390)
		End If
		
		' The status-code group is added only when Whm is "D"; PrikaziStatus later decides whether
		' it is visible.
		If Whm = "D" Then
			NovGroup(grboxStatus, pnlLev, "prazen")
			DodPoleOpis("m-status_art", 2, lblSifra_KatStatus, txtSifra_KatStatus, lblImeSifra_KatStatus, 10)
			ZavrsiGroup(390)
		End If
		
		NovGroupRadio(grboxKoiArt, pnlLev, "prazen")
		DodPoleRadio("m-za_site", optSite)
		DodPoleRadio("p-nenula", optNeNula)
		DodPoleRadio("p-poz", optPoz)
		DodPoleRadio("p-neg", optNeg)
		ZavrsiGroupRadio(190)
		
		NovContainer(pnlDesen)
		
		NovTabCelAnchorGore(MojTabCel, 570)
		NovTabEden("prazen", MojTabTreb, MojTabCel)
		NovContainer(MojTabTreb)
		NovGroupRadio(grboxOptT, MojTabTreb, "p-nar_do")
		DodPoleRadio("p-min", optMinT)
		DodPoleRadio("p-max", optMaxT)
		DodPoleRadio("p-opt", optOptT)
		' The default target for ordering differs by layout: maximum for "D", minimum otherwise.
		If bDefSet = "D" Then
			optMaxT.Checked = True
		Else
			optMinT.Checked = True
		End If
		ZavrsiGroupRadio(190)
		
		NovBezGroup()
		DodPoleMe("prazen", 25, lblArtPromTekGod, chArtPromTekGod)
		ZavrsiNovBezGroup()
		
		NovTabEden("meni-art", MojTabPrv, MojTabCel)
		NovContainer(MojTabPrv)
		NovGroup(grboxSelect, "prazen")
		
		DodPoleOpis("p-art_od", 10, lblArtOd, txtArtOd, lblImeArtOd, 10)
		DodPoleOpis("p-art_do", 10, lblArtDo, txtArtDo, lblImeArtdo, 10)
		
		
		' The captions of the five extra article fields come from NajdiOpcImeMaska rather than
		' fixed keys.
		DodPoleOpis(NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
		DodPoleOpis(NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
		DodPoleOpis(NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
		DodPoleOpis(NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
		DodPoleOpis(NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
		
		DodPoleOpis("zbbrand", 6, lblSifZbiren, txtSifZbiren, lblImeSifZbiren, 10)
		ZavrsiGroup(390)
		
		NovTabEden("p-dr_filtri", MojTabOsnoven, MojTabCel)
		NovContainer(MojTabOsnoven)
		NovGroupCheckBox(grboxPrikazi, MojTabOsnoven, "p-prik")
		DodPoleCheckBox("sto", chPrikVredn)
		DodPoleCheckBox("p-pak", chPrikPakuv)
		DodPoleCheckBox("tezina", chPrikTezina)
		DodPoleCheckBox(NajdiOpcImeMaska("kolkubrand"), chUL)
		DodPoleCheckBox("Lokacija", chPrikLok)
		DodPoleCheckBox("p-prikiskl", chPrikIskl)
		ZavrsiGroupCheckBox(190)
		NovBezGroup()
		
		DodPoleOpisMe(NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
		DodPoleMe("Lokacija", 10, lblLok, txtLok)
		DodPoleMe("prazen", 15, lblChLok, chLok)
		DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
		' Both prefix-match controls are created only under PocnuvaSo "D", yet DrugoLoad sets
		' their captions and the default "6" in either case.
		If PocnuvaSo = "D" Then
			DodPoleMe("prazen", 10, lblPocnuvaSo, chPocnuvaSo)
		End If
		DodPoleOpisMe(NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
		If PocnuvaSo = "D" Then
			DodPoleOpisMe("broj", 2, lblKolkuMesta, txtKolkuMesta, lblOpisKolkuMesta, 10)
		End If
		DodPoleOpisMe("tarifa", 3, lblTar, txtTar, lblImeTar, 10)
		DodPoleMe("p-podr", 10, lblPodr, lstPodr)
		DodPoleMe("prazen", 18, lblSiteArt, chSiteArt)
		DodPoleMe("prazen", 17, lblPoEdMera, chPoEdMera)
		ZavrsiNovBezGroup()
		NovGroupRadio(grboxKoiCeni, MojTabOsnoven, "meni-cena")
		DodPoleRadio("mp-So_danok", optSoDDV)
		DodPoleRadio("p-bez_ddv", optBezDDV)
		DodPoleRadio("p-nps", optNPS)
		ZavrsiGroupRadio(190)
		DefContainer()
	End Sub
	
	''' <summary>
	''' Sets the starting values after the controls exist. Several steps move groups by relative
	''' offsets from the positions NacrtajEkran gave them, so this must run once, after drawing.
	''' </summary>
	Protected Overloads Overrides Sub DrugoLoad()
		If bDefSet = "D" Then
			Me.ActiveControl = optAnalTreb
		Else
			Me.ActiveControl = optNe
		End If
		optSite.Checked = True
		PopolniListi()
		' chLok stays hidden until a location is typed; txtLok_Validated shows it.
		chLok.Text = resTek.GetStrRob("p-kontra")
		chLok.Visible = False
		optSoDDV.Checked = True
		' When the parameter holds a maximum article code, it becomes the default upper bound of
		' the article range.
		If StoricMaxSifArt <> "" Then
			txtArtDo.Text = StoricMaxSifArt
		End If
		If KojaFirma = "CALNOREL" Then
			chPrikTezina.Checked = True
			chPoEdMera.Checked = True
		End If
		chPrikIskl.Checked = True
		chPocnuvaSo.Text = resTek.GetStrRob("p-pocnuva_so")
		' "6" matches the default digit count that IzvrsiPrikaz uses when prefix matching is off.
		txtKolkuMesta.Text = "6"
		lblOpisKolkuMesta.Text = resTek.GetStrRob("p-kolku_mesta")
		chPrikVredn.Checked = True
		lstOrgEd.PopolniLista("OrgEd")
		lstOrgEd.Height = 60
		
		chPoEdMera.Text = resTek.GetStrRob("p-rekap_poedmera")
		chSiteArt.Text = resTek.GetStrRob("p-site_art")
		chArtPromTekGod.Text = resTek.GetStrRob("art-prom-tek-god")
		chArtPromTekGod.Checked = True
		optMin.Checked = True
		
		' The two left groups move up 150, and the quantity and article groups are set beside
		' their neighbours with a 10-pixel gap.
		grboxKojaZal.Top = grboxKojaZal.Top - 150
		grboxOrgEd.Top = grboxOrgEd.Top - 150
		
		grboxKoiArt.Top = grpKadePrikazi.Top
		grboxKoiArt.Left = grpKadePrikazi.Left + grpKadePrikazi.Width + 10
		
		grboxOpt.Top = grboxKoeTreb.Top
		grboxOpt.Left = grboxOpt.Left + grboxKoeTreb.Width + 10
		
		grboxKoiCeni.Top = grboxKoiCeni.Top - 180
		chPod.Checked = True
		If bDefSet = "D" Then
			chEdnakvo.Checked = True
		End If
		' Only "> 0" is checked by default, so IzvrsiPrikaz encodes the zero comparison as "N"
		' unless the user changes it.
		chPogNula.Checked = True
		chPogNula.Text = " > 0"
		chPomNula.Text = " < 0"
		chEdnNula.Text = " = 0"
		' The resource text for "p-zaliha" is appended in lower case to each of the three
		' order-target captions.
		optMinT.Text = optMinT.Text & " " & resTek.GetStrRob("p-zaliha").ToLower
		optMaxT.Text = optMaxT.Text & " " & resTek.GetStrRob("p-zaliha").ToLower
		optOptT.Text = optOptT.Text & " " & resTek.GetStrRob("p-zaliha").ToLower
		
		lstPodr.Height = lstPodr.Height + 5
		If Whm = "D" Then
			' The status group sits 5 pixels below the unit group and starts hidden; PrikaziStatus
			' is the only thing that shows it.
			grboxStatus.Top = grboxOrgEd.Top + grboxOrgEd.Height + 5
			grboxStatus.Visible = False
		End If
		
		If bDefSet = "D" Then
			btnEkran.Checked = True
		End If
		
		chArtPromTekGod.Left = grboxOptT.Left
		lblArtPromTekGod.Visible = False
		
		grboxPromet.Top = grboxOrgEd.Top + grboxOrgEd.Height + 5
		chPrikaziPromet.Text = resTek.GetStrRob("prik-promet")
		' The turnover range starts on the first day of the current month; its fields stay hidden
		' until chPrikaziPromet_CheckedChanged shows them.
		txtOd.Value = PrvDatumMesec(Today)
		
		lblOd.Visible = False
		lblDo.Visible = False
		txtOd.Visible = False
		txtDo.Visible = False
		
		' Controls are renamed last, after every default has been set.
		IminjataPostavi()
		
	End Sub
	
	Protected Overloads Overrides Sub DrugoLoadPoUserPref()
		' Puts the default brand code into the brand field once the user preferences load.
		PostaviDefSifBrand(txtBrandOd)
	End Sub
	
	''' <summary>
	''' Gives each input control a short fixed name: "t" for text boxes, "o" for option buttons, "c"
	''' for check boxes, "olb" for the ordering list.
	''' </summary>
	Private Sub IminjataPostavi()
		txtOrgEd.Name = "tOrgEd"
		txtGOrgEd.Name = "tGOrgEd"
		optSite.Name = "oSite"
		optNeNula.Name = "oNeNula"
		optPoz.Name = "oPoz"
		optNeg.Name = "oNeg"
		
		txtArtOd.Name = "tArtOd"
		txtArtDo.Name = "tArtDo"
		txtPodg.Name = "tPodg"
		txtGr.Name = "tGr"
		txtKom.Name = "tKom"
		txtLok.Name = "tLok"
		txtTar.Name = "tTar"
		txtBrandOd.Name = "tBrandOd"
		txtSifZbiren.Name = "tSifZbiren"
		txtDrugo1.Name = "tDrugo1"
		txtDrugo2.Name = "tDrugo2"
		txtDrugo3.Name = "tDrugo3"
		txtDrugo4.Name = "tDrugo4"
		txtDrugo5.Name = "tDrugo5"
		chPrikIskl.Name = "cPrikIskl"
		chPrikVredn.Name = "cPrikVredn"
		chPoEdMera.Name = "cPoEdMera"
		chPrikPakuv.Name = "cPrikPakuv"
		chPrikTezina.Name = "cPrikTezina"
		chPrikLok.Name = "cPrikLok"
		chUL.Name = "cUL"
		txtKolkuMesta.Name = "tKolkuMesta"
		optSoDDV.Name = "oSoDDV"
		optBezDDV.Name = "oBezDDV"
		optNPS.Name = "oNPS"
		optMin.Name = "oMin"
		optMax.Name = "oMax"
		optOpt.Name = "oOpt"
		optKatArt.Name = "oKatArt"
		optOptZalOe.Name = "oOptZalOe"
		lstPodr.Name = "olbPodr"
		chSiteArt.Name = "cSiteArt"
		
		chPod.Name = "cPod"
		chNad.Name = "cNad"
		chEdnakvo.Name = "cEdnakvo"
		
		optTreb.Name = "oTreb"
		optNe.Name = "oNe"
		optAnalTreb.Name = "oAnalTreb"
		
		chPogNula.Name = "cPogNula"
		chPomNula.Name = "cPomNula"
		chEdnNula.Name = "cEdnNula"
		
		optMinT.Name = "oMinT"
		optMaxT.Name = "oMaxT"
		optOptT.Name = "oOptT"
		
		txtSifra_KatStatus.Name = "tSifra_KatStatus"
		chPrikaziPromet.Name = "cPrikaziPromet"
		txtOd.Name = "tOd"
		txtDo.Name = "tDo"
	End Sub
	
	Protected Overloads Overrides Sub NaknPoPotv()
		' After confirmation, focus goes to the first of the below/above/equal check boxes.
		Me.ActiveControl = chPod
	End Sub
	
	Protected Overloads Overrides Function TocnaVisina() As Integer
		' The form height is ZgolemenaVisina applied to a factor of 2.9.
		TocnaVisina = ZgolemenaVisina(2.9)
	End Function
	
	''' <summary>
	''' Fills the ordering list with two entries whose display text comes from resources and whose
	''' values are "artikli" and "ime". Their order, 0 for code and 1 for name, is the index that
	''' IzvrsiPrikaz maps to Podreduvanje.
	''' </summary>
	Private Sub PopolniListi()
		
		Dim ListEl As New ArrayList
		lstPodr.Font = New System.Drawing.Font(TekProm.fontTekNum, 9)
		With ListEl
			.Add(New ArrListBox(resTek.GetStrRob("Sifra"), "artikli"))
			.Add(New ArrListBox(resTek.GetStrRob("Ime"), "ime"))
		End With
		With lstPodr
			.DataSource = ListEl
			.DisplayMember = "getIme"
			.ValueMember = "getKod"
		End With
	End Sub
	
	''' <summary>
	''' Sets every report argument to its default, overrides each one from the controls, and makes
	''' one call to ZalMMO. The only early exit is when no organisational unit was given.
	''' </summary>
	Protected Overloads Overrides Sub IzvrsiPrikaz()
		Dim memOrgEd, KodOrgEd As String
		
		Dim oKoiArt As KojaZaliha
		Dim oSoDDV As KojaCena
		Dim oPrikSlika As DaNe
		
		oPrikSlika = DaNe.Da
		Dim oLokac, oLokZaKont, oMnoguLokac As DaNe
		Dim oPrikPakuv, oPrikTezina, oPrikIskl, oPrikVredn As DaNe
		Dim oKoiZal, oKoiZalT As String
		Dim oPodel As Podreduvanje
		Dim oBrojGrupa As Integer
		Dim PocnuvanjeSo As DaNe
		Dim oKolkuMesta As String
		Dim oRekap, oSite As DaNe
		Dim oPoEdMera As DaNe
		Dim DaliIzvestuvam As DaNe
		Dim Tren As String
		Dim oDoDatum, oOdDatum As String
		Dim oPodCekirani As String
		Dim DaliCekirano As Boolean
		Dim oTargID As String
		Dim oVelOrgEd As DaNe
		
		oSite = DaNe.Ne
		oLokac = DaNe.Ne
		oPrikPakuv = DaNe.Ne
		oPrikTezina = DaNe.Ne
		oPrikIskl = DaNe.Da
		oMnoguLokac = DaNe.Da
		oPrikVredn = DaNe.Da
		PocnuvanjeSo = DaNe.Ne
		oKolkuMesta = "6"
		DaliCekirano = lstOrgEd.DaliECekirano
		oBrojGrupa = 3
		oRekap = DaNe.Ne
		oPoEdMera = DaNe.Ne
		oKoiZal = "O"
		oKoiZalT = "O"
		oVelOrgEd = DaNe.Da
		KodOrgEd = ""
		memOrgEd = ""
		oLokZaKont = DaNe.Ne
		oPodCekirani = ""
		oTargID = ""
		Dim oVkupnoPrometMinus, oAnalTreb As DaNe
		oVkupnoPrometMinus = DaNe.Ne
		oAnalTreb = DaNe.Ne
		Tren = ""
		Dim oOpisTipoNarKoe As String
		oOpisTipoNarKoe = ""
		
		Dim ArtPromTekGod As DaNe
		ArtPromTekGod = DaNe.Ne
		If chArtPromTekGod.Checked Then
			ArtPromTekGod = DaNe.Da
		End If
		
		' Order-type text: if both settings are non-empty they are joined as "A, B"; if only the
		' second is set it is used alone; if neither is set the result is empty.
		If ZemiStr("tipnarzanartreb") <> "" Then
			oOpisTipoNarKoe = System.Convert.ToString(ZemiStr("tipnarzanartreb"))
			If ZemiStr("tipnarzaavtnar") <> "" Then
				oOpisTipoNarKoe = oOpisTipoNarKoe & ", " & System.Convert.ToString(ZemiStr("tipnarzaavtnar"))
			End If
		Else
			oOpisTipoNarKoe = System.Convert.ToString(ZemiStr("tipnarzaavtnar"))
		End If
		
		Dim tErr As Greski
		' The unit source has a fixed precedence: group code first, then the single code, then the
		' checked list. A group code that fails to load leaves memOrgEd empty and reaches the
		' message below.
		If txtGOrgEd.Text.Trim <> "" Then
			Dim oBazaGrOrg As New BazaGrOrg
			With oBazaGrOrg
				If .Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, tErr) = True Then
					memOrgEd = .DajNizaOrgEd
				End If
			End With
		ElseIf txtOrgEd.Text <> "" Then 
			KodOrgEd = txtOrgEd.Text.Trim
		Else
			memOrgEd = lstOrgEd.DajCekirani
		End If
		If memOrgEd = "" AndAlso KodOrgEd = "" Then
			Msg.Por("VnOrgEd")
			Exit Sub
		End If
		' This firm gets 2 for oBrojGrupa; every other firm keeps the default 3.
		If KojaFirma = "CALNOREL" Then
			oBrojGrupa = 2
		End If
		
		' chSiteArt drives oPoEdMera, while chPoEdMera drives oRekap.
		If chSiteArt.Checked = True Then
			oPoEdMera = DaNe.Da
		End If
		If chPoEdMera.Checked = True Then
			oRekap = DaNe.Da
		End If
		If chPrikPakuv.CheckState = System.Windows.Forms.CheckState.Checked Then
			oPrikPakuv = DaNe.Da
		End If
		If chPrikTezina.CheckState = System.Windows.Forms.CheckState.Checked Then
			oPrikTezina = DaNe.Da
		End If
		If chPrikIskl.Checked = False Then
			oPrikIskl = DaNe.Ne
		End If
		If chPrikVredn.Checked = False Then
			oPrikVredn = DaNe.Ne
		End If
		If chPrikLok.Checked = True Then
			oLokZaKont = DaNe.Da
		End If
		' oMnoguLokac defaults to Da and turns Ne only when chUL is unchecked.
		If chUL.Checked = False Then
			oMnoguLokac = DaNe.Ne
		End If
		' Both the analytic and the plain requirement options set oVkupnoPrometMinus; only the
		' analytic one also sets oAnalTreb; optNe leaves both Ne.
		If optAnalTreb.Checked = True OrElse optTreb.Checked = True Then
			oVkupnoPrometMinus = DaNe.Da
		End If
		If optAnalTreb.Checked = True Then
			oAnalTreb = DaNe.Da
		End If

		' The digit count is taken from the text box as typed only when prefix matching is
		' checked; otherwise "6" is passed.
		If chPocnuvaSo.Checked = True Then
			PocnuvanjeSo = DaNe.Da
			oKolkuMesta = txtKolkuMesta.Text
		End If
		
		If chLok.Checked = True Then
			oLokac = DaNe.Da
		End If
		
		If optOptZalOe.Checked = True Then
			oVelOrgEd = DaNe.Ne
		End If
		' Each quantity basis gets one letter: "M" for the minimum option, "X" for the maximum,
		' and the default "O" when the third option is chosen or none is.
		If optMin.Checked = True Then
			oKoiZal = "M"
		ElseIf optMax.Checked = True Then 
			oKoiZal = "X"
		End If
		
		If optMinT.Checked = True Then
			oKoiZalT = "M"
		ElseIf optMaxT.Checked = True Then 
			oKoiZalT = "X"
		End If
		
		' Any state other than the first three options, none checked included, falls through to
		' Negativni.
		If optSite.Checked = True Then
			oKoiArt = KojaZaliha.Site
		ElseIf optNeNula.Checked = True Then 
			oKoiArt = KojaZaliha.NeNula
		ElseIf optPoz.Checked = True Then 
			oKoiArt = KojaZaliha.Pozitivni
		Else
			oKoiArt = KojaZaliha.Negativni
		End If
		
		' The ordering is taken from the list's TopIndex: 0 gives code order and 1 gives name
		' order, matching the entry order from PopolniListi.
		If lstPodr.TopIndex = 0 Then
			oPodel = Podreduvanje.PoSifra
		ElseIf lstPodr.TopIndex = 1 Then 
			oPodel = Podreduvanje.PoIme
		End If
		
		If optSoDDV.Checked = True Then
			oSoDDV = KojaCena.Krajna
		ElseIf optBezDDV.Checked = True Then 
			oSoDDV = KojaCena.Osnovna
		ElseIf optNPS.Checked = True Then 
			oSoDDV = KojaCena.DeviznaNPS
		End If
		
		
		' The three check boxes become a code: Pod alone "P", Pod+Nad "PN", Pod+Ednakvo "PE", Nad
		' alone "N", Nad+Ednakvo "NE", Ednakvo alone "E". All three checked, or none, leaves "".
		If chPod.Checked = True AndAlso chNad.Checked = False AndAlso chEdnakvo.Checked = False Then
			oPodCekirani = "P" '"Pod"
		ElseIf chPod.Checked = True AndAlso chNad.Checked = True AndAlso chEdnakvo.Checked = False Then 
			oPodCekirani = "PN" '"PodNad"
		ElseIf chPod.Checked = True AndAlso chNad.Checked = False AndAlso chEdnakvo.Checked = True Then 
			oPodCekirani = "PE" '"PodEdna"
		ElseIf chPod.Checked = False AndAlso chNad.Checked = True AndAlso chEdnakvo.Checked = False Then 
			oPodCekirani = "N" '"Nad"
		ElseIf chPod.Checked = False AndAlso chNad.Checked = True AndAlso chEdnakvo.Checked = True Then 
			oPodCekirani = "NE" '"NadEdna"
		ElseIf chPod.Checked = False AndAlso chNad.Checked = False AndAlso chEdnakvo.Checked = True Then 
			oPodCekirani = "E" '"Edna"
		End If
		
		' The same letter scheme is used for the zero comparison: "< 0" counts as P, "> 0" as N,
		' "= 0" as E. Ticking "< 0" and "= 0" therefore gives "PE".
		If chPomNula.Checked = True AndAlso chPogNula.Checked = False AndAlso chEdnNula.Checked = False Then
			oTargID = "P" '"Pod"
		ElseIf chPomNula.Checked = True AndAlso chPogNula.Checked = True AndAlso chEdnNula.Checked = False Then 
			oTargID = "PN" '"PodNad"
		ElseIf chPomNula.Checked = True AndAlso chPogNula.Checked = False AndAlso chEdnNula.Checked = True Then 
			oTargID = "PE" '"PodEdna"
		ElseIf chPomNula.Checked = False AndAlso chPogNula.Checked = True AndAlso chEdnNula.Checked = False Then 
			oTargID = "N" '"Nad"
		ElseIf chPomNula.Checked = False AndAlso chPogNula.Checked = True AndAlso chEdnNula.Checked = True Then 
			oTargID = "NE" '"NadEdna"
		ElseIf chPomNula.Checked = False AndAlso chPogNula.Checked = False AndAlso chEdnNula.Checked = True Then 
			oTargID = "E" '"Edna"
		End If
		
		' The dates are passed as strings only when turnover is shown; otherwise both are empty
		' strings.
		If chPrikaziPromet.Checked Then
			oOdDatum = System.Convert.ToString(txtOd.Value)
			oDoDatum = System.Convert.ToString(txtDo.Value)
		Else
			oOdDatum = ""
			oDoDatum = ""
		End If
		If Whm = "D" Then
			Tren = txtSifra_KatStatus.Text.Trim
		End If
		
		DaliIzvestuvam = DaNe.Ne
		' DaliIzvestuvam is Da only when DaliPelveLin is exactly "D".
		If DaliPelveLin = "D" Then
			DaliIzvestuvam = DaNe.Da
		End If
		
		' ZalMMO takes its arguments by position, so any added or reordered parameter must match
		' this sequence exactly. Free-text filters are passed untrimmed, except txtSifZbiren.
		ZalMMO(KadeIzv, memOrgEd, oPodel, oKoiArt, txtArtOd.Text, txtArtDo.Text, txtKom.Text, txtGr.Text, txtPodg.Text, txtLok.Text, oPrikSlika, oSoDDV, txtBrandOd.Text, txtSifZbiren.Text.Trim, oMnoguLokac, oLokac, oPrikPakuv, oPrikTezina, oPrikIskl, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, oPrikVredn, oBrojGrupa, PocnuvanjeSo, oKolkuMesta, oRekap, oPoEdMera, oKoiZal, oVelOrgEd, KodOrgEd, oLokZaKont, oPodCekirani, oVkupnoPrometMinus, oKoiZalT, oTargID, oAnalTreb, Tren, DaliIzvestuvam, oOpisTipoNarKoe, ArtPromTekGod, oOdDatum, oDoDatum)
		
	End Sub
	
	''' <summary>
	''' The three unit inputs exclude one another: a non-empty code here clears the checked list and
	''' the group code. In analytic mode chSiteArt is offered only while some unit is chosen, and it
	''' is unchecked when hidden so a hidden box cannot set oPoEdMera.
	''' </summary>
	Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
		If txtOrgEd.Text.Trim <> "" Then
			lstOrgEd.Decekiraj()
			txtGOrgEd.Text = ""
			If optAnalTreb.Checked = True Then
				chSiteArt.Visible = True
			End If
		Else
			If optAnalTreb.Checked = True Then
				chSiteArt.Checked = False
				chSiteArt.Visible = False
			End If
		End If
	End Sub
	
	''' <summary>
	''' Mirror of txtOrgEd_Validated for the group code: a non-empty group clears the list and the
	''' single code.
	''' </summary>
	Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
		If txtGOrgEd.Text.Trim <> "" Then
			lstOrgEd.Decekiraj()
			txtOrgEd.Text = ""
			If optAnalTreb.Checked = True Then
				chSiteArt.Visible = True
			End If
		Else
			If optAnalTreb.Checked = True Then
				chSiteArt.Checked = False
				chSiteArt.Visible = False
			End If
		End If
	End Sub
	
	''' <summary>
	''' Checking any list entry clears both code fields; with nothing checked, analytic mode hides
	''' and unchecks chSiteArt.
	''' </summary>
	Private Sub lstOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOrgEd.Validated
		If lstOrgEd.DaliECekirano = True Then
			txtGOrgEd.Text = ""
			txtOrgEd.Text = ""
			If optAnalTreb.Checked = True Then
				chSiteArt.Visible = True
			End If
		Else
			If optAnalTreb.Checked = True Then
				chSiteArt.Checked = False
				chSiteArt.Visible = False
			End If
		End If
	End Sub
	
	''' <summary>
	''' chLok is shown only while a location is entered; clearing the location also unchecks it, so
	''' oLokac cannot be Da without a location.
	''' </summary>
	Private Sub txtLok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLok.Validated
		If txtLok.Text.Trim <> "" Then
			chLok.Visible = True
		Else
			chLok.Visible = False
			chLok.Checked = False
		End If
	End Sub
	
	''' <summary>
	''' A subgroup code shorter than 6 characters, for example "12", turns on prefix matching when
	''' PocnuvaSo is "D"; this handler only checks the box and never clears it.
	''' </summary>
	Private Sub txtPodg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPodg.Validated
		If txtPodg.Text.Trim <> "" Then
			If Len(txtPodg.Text.Trim) < 6 Then
				If PocnuvaSo = "D" Then
					chPocnuvaSo.Checked = True
				End If
			End If
		End If
	End Sub
	
	Private Sub optKatArt_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optKatArt.CheckedChanged
	End Sub
	
	''' <summary>
	''' Selecting the standard option shows the display, basis and price groups. Leaving it forces
	''' the catalogue choice and hides them.
	''' </summary>
	Private Sub optNe_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optNe.CheckedChanged
		If optNe.Checked = True Then
			grboxPrikazi.Visible = True
			grboxKojaZal.Visible = True
			chPoEdMera.Visible = True
			chSiteArt.Visible = True
			grboxKoiCeni.Visible = True
		Else
			optKatArt.Checked = True
			grboxPrikazi.Visible = False
			grboxKojaZal.Visible = False
			chPoEdMera.Visible = False
			chSiteArt.Visible = False
			grboxKoiCeni.Visible = False
		End If
	End Sub
	
	''' <summary>
	''' In analytic mode the display group stays visible, but only package display (forced on) and
	''' weight remain usable. chSiteArt reappears only if a unit is already chosen by list, group or
	''' code.
	''' </summary>
	Private Sub optAnalTreb_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optAnalTreb.CheckedChanged
		If optAnalTreb.Checked = True Then
			optKatArt.Checked = True
			grboxPrikazi.Visible = True
			chPrikPakuv.Checked = True
			chPrikVredn.Visible = False
			chUL.Visible = False
			chPrikLok.Visible = False
			chPrikIskl.Visible = False
			grboxKojaZal.Visible = False
			chPoEdMera.Visible = False
			chSiteArt.Visible = False
			grboxKoiCeni.Visible = False
			' txtOrgEd.Text > "" is an ordinal string test that is true for any non-empty text.
			If lstOrgEd.DaliECekirano = True OrElse txtGOrgEd.Text <> "" OrElse txtOrgEd.Text > "" Then
				chSiteArt.Visible = True
			Else
				chSiteArt.Checked = False
				chSiteArt.Visible = False
			End If
		Else
			optKatArt.Checked = True
			grboxPrikazi.Visible = False
			chPrikPakuv.Checked = False
			grboxKojaZal.Visible = False
			chPoEdMera.Visible = False
			chSiteArt.Checked = False
			chSiteArt.Visible = False
			grboxKoiCeni.Visible = False
		End If
		PrikaziStatus()
	End Sub
	
	''' <summary>
	''' One handler serves optMin, optSite and optMinT, because each can change whether the status
	''' group qualifies.
	''' </summary>
	Private Sub optMin_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optMin.CheckedChanged, optSite.CheckedChanged, optMinT.CheckedChanged
		PrikaziStatus()
	End Sub
	
	Private Sub chPodNadEdnakvo_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chPod.CheckedChanged, chNad.CheckedChanged, chEdnakvo.CheckedChanged
		PrikaziStatus()
	End Sub
	
	Private Sub chPrikaziPromet_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chPrikaziPromet.CheckedChanged
		If chPrikaziPromet.Checked Then
			lblOd.Visible = True
			lblDo.Visible = True
			txtOd.Visible = True
			txtDo.Visible = True
		Else
			lblOd.Visible = False
			lblDo.Visible = False
			txtOd.Visible = False
			txtDo.Visible = False
		End If
		
	End Sub
	
	''' <summary>
	''' The status group shows only under Whm "D" and one exact combination: analytic, Pod and
	''' Ednakvo checked with Nad unchecked, minimum basis, all articles, and minimum order target.
	''' The "D" layout defaults meet every condition except the target, which starts on maximum, so
	''' the group appears only after optMinT is chosen.
	''' </summary>
	Private Sub PrikaziStatus()
		If Whm = "D" Then
			If optAnalTreb.Checked = True AndAlso chPod.Checked = True AndAlso chEdnakvo.Checked = True AndAlso optMin.Checked = True AndAlso optSite.Checked = True AndAlso optMinT.Checked = True AndAlso chNad.Checked = False Then
				grboxStatus.Visible = True
			Else
				grboxStatus.Visible = False
			End If
		End If
	End Sub
	
	Protected Overloads Overrides Function DefMeniLevo() As String()
		
		' Nine resource keys for the left menu, indices 0 to 8, with the first entry left empty.
		Dim Str(8) As String
		
		Str(0) = ""
		Str(1) = "a-optzal_oe"
		Str(2) = "a-pregoptzal_oe"
		Str(3) = "a-katart"
		Str(4) = "a-pregart"
		Str(5) = "a-orged"
		Str(6) = "h-F8p"
		Str(7) = "h-F11"
		Str(8) = "h-F12"
		DefMeniLevo = Str
	End Function
End Class
