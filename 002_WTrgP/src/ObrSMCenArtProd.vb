' Maintains the price-list entries of one article: header records with a validity range, an
' "A"/"R" type letter, a "D"/"N" active letter, a sales price and a group id. Validating an
' article code loads its records into the lstCenDob grid through
' BazaTenokSMCenArtProd.PodigniCenGlava. PrikaziVoVert then loads the chosen row in full through
' PodigniCenGlava_1 into the header fields below. The new, edit and browse buttons switch
' bTekOperac, and SetDaliMozeEditOperac turns that mode into read-only state, colours and a mode
' label. Saving goes IzvrsiObrabotka, then CistaObrab, then ProverkiPredAz, then one SQL
' transaction that updates or inserts. Most steps end in BlanPolinja, which returns the form to
' the article field.
Imports System.Data.SqlClient

Public Class ObrSMCenArtProd
	Inherits ObrOpst

	''' <summary>
	''' Nedef means no article is active, as set by AktivirajArt; Browse keeps the header read-only;
	''' Nov and Izmena make it editable and allow saving.
	''' </summary>
	Private Enum TekOperac
		Nedef
		Nov
		Izmena
		Browse
	End Enum

	''' <summary>
	''' Read by saving, by grid row changes and by the confirm prompts, so every mode switch must go
	''' through SetDaliMozeEditOperac to keep the read-only state in step.
	''' </summary>
	Private bTekOperac As TekOperac
	Private bImaPromena As Boolean
	''' <summary>
	''' Code of the article whose list is loaded; txtArt_Validated skips reloading when the code is
	''' unchanged, and AktivirajArt empties it so the next validation always reloads.
	''' </summary>
	Private sVcitanArt As String = ""
	Private WithEvents bTimer As Timer
	''' <summary>
	''' Last record loaded from the database; its OdBaza flag is set only after PrikaziVoVert loads
	''' successfully and is cleared by OdnovoGlava.
	''' </summary>
	Private bBeseGlava As BazaTenokSMCenArtProd.SMCenArtProdGlava

	''' <summary>
	''' Set by the mode switch and overridden by VidiDaliMozeEdit after a row loads; CistaObrab and
	''' PrasajPriIzm refuse to proceed while it is False.
	''' </summary>
	Private bDaliMozeEdit As Boolean
	Private bDaliImaPromena As Boolean
	Private BojaEdit As System.Drawing.Color = System.Drawing.Color.FromArgb(224, 224, 224)

	''' <summary>
	''' True while focus is in one of the grid's cell editors, which makes MozePreviewNavig return
	''' False.
	''' </summary>
	Private bGridAktivenCenDob As Boolean = False


	''' <summary>
	''' A non-empty wSifraOdnadvor is kept in bSifraOdnadvor and starts a one-shot timer, so the
	''' article is filled in only after the form has finished loading.
	''' </summary>
	Public Sub New(ByVal AktMoznost As String, ByVal wSifraOdnadvor As String)
		MyBase.New("", AktMoznost)

		' This call is required by the Windows Form Designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call

		If wSifraOdnadvor <> "" Then
			bSifraOdnadvor = wSifraOdnadvor
			bTimer = New Timer
			bTimer.Interval = 300
			bTimer.Enabled = True
		End If

	End Sub

	Private Sub bTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles bTimer.Tick
		' Disabled first so the tick runs only once; any exception while filling the field is
		' swallowed.
		bTimer.Enabled = False

		Try
			txtArt.Text = bSifraOdnadvor
			' Sends an Enter keystroke, so the code is processed as if the user had typed it and
			' pressed Enter.
			SendKeys.Send(Chr(13))
		Catch ex As Exception

		End Try
	End Sub


	' ***********************************************************************************
	' Sekcija za redefinirana svojstva/funkcii na baznata klasa ObrOpst 
	' Namenski e napraveno ova da bide spregnato
	' ***********************************************************************************

	Protected Overrides Function ImeObrabotka() As String
		Return ""
	End Function

	Protected Overrides Function ImaDodOpc() As Boolean
		Return False
	End Function

	Protected Overrides Function ImaPonisti() As Boolean
		Return True
	End Function

	Protected Overrides Function ImaPecati() As Boolean
		Return True
	End Function

	''' <summary>
	''' Builds the layout top to bottom: article group, grid, current-record group, price group.
	''' Each later block takes its Top from the bottom of the block built before it, so the build
	''' order matters.
	''' </summary>
	Protected Overrides Sub NacrtajEkran()
		Dim FNum As System.Drawing.Font = New System.Drawing.Font(TekProm.fontTekNum, 10)
		Dim FNumBae As System.Drawing.Font = New System.Drawing.Font(TekProm.fontTekNum, 10)
		Dim FTekst As System.Drawing.Font = New System.Drawing.Font(TekProm.fontTek, 10)


		GreskaProv.ContainerControl = Me
		OpstiPodatociForma("meni-otvkniz", TocnaVisina, TekProm.fontTekNum, 9, 1280)
		SetirajParamForma(TekProm.TipoviMaski.Gusta)

		KonfPrvGoreY = 2
		NovContainer(pnlLev)

		NovGroup(grboxOsn)
		DodPoleOpis("p-art", 6, lblArt, txtArt, lblImeArt, 30)
		ZavrsiGroup(950)

		NovBezGroup()
		' The grid sits 4 pixels below the article group; its nine columns below must stay in the
		' same order as the row array built in ProbajPopolniCen.
		lstCenDob = New NasLstEd("cendob", 3, grboxOsn.Top + grboxOsn.Height + 4, 600, 140, Nothing, False, FNumBae, FTekst)
		txtId1.Font = FNumBae
		txtIme1.Font = FNumBae
		txtVaziOd1.Font = FNumBae
		txtVaziDo1.Font = FNumBae
		txtRedAkc1.Font = FNumBae
		txtAktiven1.Font = FNumBae
		txtCenaProd1.Font = FNumBae
		txtCenId1.Font = FNumBae

		With lstCenDob
			.PocniCrtanje()
			.SpecFontKoloni = True
			.DodajKolona("prazen", "", txtPrazen1, 100, False, Nothing)
			' The "cendobid" column holds the record id that PrikaziVoVert reads to fetch the full
			' record.
			.DodajKolona("cendobid", resTek.GetStrRob("m-sifra"), txtId1, 60, False, Nothing)
			.DodajKolona("ime", resTek.GetStrRob("Ime"), txtIme1, 200, False, Nothing)
			.DodajKolona("CenaProd", resTek.GetStrRob("m-cena"), txtCenaProd1, 90, False, Nothing)
			.DodajKolona("vaziod", resTek.GetStrRob("vazi-od"), txtVaziOd1, 100, False, Nothing)
			.DodajKolona("vazido", resTek.GetStrRob("vazi-do"), txtVaziDo1, 100, False, Nothing)
			.DodajKolona("redakc", resTek.GetStrRob("krt-redakc"), txtRedAkc1, 50, False, Nothing)
			.DodajKolona("aktiven", resTek.GetStrRob("m-aktiven"), txtAktiven1, 80, False, Nothing)
			.DodajKolona("mojid", "ID", txtCenId1, 50, False, Nothing)
			.DodajRedica()
			.ZavrsiCrtanje()
			.PostaviCallBackRutini(AddressOf Me.OdiVoNovRedCenDob)
		End With

		' Handlers are attached after the cell textboxes have become grid columns and before the
		' grid starts.
		DodajHandleri()

		With lstCenDob
			.MozeBrisenjeRed = False
			.MozePodreduvanjeKoloni = False
			.Pocni()
		End With

		Me.Controls.AddRange(New System.Windows.Forms.Control() {lstCenDob, txtPrazen1, txtId1, txtIme1, txtCenaProd1, txtVaziOd1, txtVaziDo1, txtRedAkc1, txtAktiven1, txtCenId1})


		NovGroup(grboxTek)

		grboxTek.Top = lstCenDob.Top + lstCenDob.Height + 4

		' ----------------------------------------------------
		' GRUPA ====> Tekovni matichen
		DodPole("p-sif_naziv", 5, lblIDCen, txtIDCen)
		txtIDCen.BorderStyle = BorderStyle.FixedSingle
		txtIDCen.Font = New System.Drawing.Font(TekProm.fontTekLat, txtIDCen.Font.Size, FontStyle.Regular)

		DodPoleDesnoBezLbl(20, txtImeCen, lblIDCen, 22)

		DodPole("vazi-od", 8, lblVaziOd, txtVaziOd)
		DodPoleDesnoTxt(1, 10, lblVaziOd, optRedoven)
		optRedoven.Text = resTek.GetStrRob("redoven")

		DodPole("vazi-do", 8, lblVaziDo, txtVaziDo)
		DodPoleDesnoTxt(1, 10, lblAkciski, optAkciski)
		optAkciski.Text = resTek.GetStrRob("akciski")

		DodPoleDesnoBezLbl(20, cmdNovCen, lblVaziDo, 45)
		With cmdNovCen
			.Top = txtImeCen.Top
			.Font = New System.Drawing.Font(.Font.Name, Me.Font.Size + 3)
			.Height += 10
			.Text = resTek.GetStrRob("nov-cenovnik")
			.TabStop = False
		End With

		DodPoleDesnoBezLbl(20, cmdEditCen, lblVaziDo, 45)
		With cmdEditCen
			' The three buttons are stacked vertically, each starting at the bottom of the one
			' above.
			.Top = cmdNovCen.Top + cmdNovCen.Height
			.Height += 10
			.Font = New System.Drawing.Font(.Font.Name, Me.Font.Size + 3)
			.Text = resTek.GetStrRob("izmena-cenovnik")
			.TabStop = False
		End With

		DodPoleDesnoBezLbl(20, cmdBrowse, lblVaziDo, 45)
		With cmdBrowse
			.Top = cmdEditCen.Top + cmdEditCen.Height
			.Height += 10
			.Font = New System.Drawing.Font(.Font.Name, Me.Font.Size + 3)
			.Text = resTek.GetStrRob("listaj-cenovnik")
			.TabStop = False
		End With

		DodPoleDesnoBezLbl(8, lblTekOperac, lblVaziDo, 68)
		With lblTekOperac
			.Height = .Height * 2
			.Top = cmdEditCen.Top
			.Font = New System.Drawing.Font(.Font.Name, Me.Font.Size + 3)
			.Text = ""
		End With

		DodPole("m-aktiven", 2, lblAktiven, chkAktiven)

		' Fills the header defaults while the group is still open.
		OdnovoGlava()

		ZavrsiGroup(950)

		NovGroup(grboxUslovi)
		DodPole("p-prod_cena", 10, lblCenaProd, txtCenaProd)
		DodPoleDesno(EkranOpst.PrefixNeKod + "ID", 5, lblCenID, txtCenID)
		lblCenID.Width = 100
		txtCenID.Left = lblCenID.Left + lblCenID.Width + 3

		ZavrsiGroup(950)

		grboxUslovi.Top = grboxTek.Top + grboxTek.Height + 3
		DefContainer()

	End Sub


	Protected Overrides Sub DrugoLoad()
		' The form is sized to the grid plus 20 pixels, and all groups are aligned to the grid's
		' left edge.
		Me.Width = lstCenDob.Width + 20
		grboxOsn.Left = lstCenDob.Left
		grboxTek.Left = lstCenDob.Left
		grboxUslovi.Left = lstCenDob.Left

		TekstPoraki.Visible = False

		' Starts in Nedef mode with focus on the article field.
		AktivirajArt()
	End Sub

	Protected Overrides Function TocnaVisina() As Integer
		Return 600
	End Function

	Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
		bGridAktivenCenDob = False
	End Sub


	Private Sub Pole_EnterCenDob(ByVal sender As Object, ByVal e As System.EventArgs)
		bGridAktivenCenDob = True
	End Sub

	Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
		Return True
	End Function

	Private Function OdiVoNovRedCenDob(ByVal OdRed As Integer) As Boolean
		Return True
	End Function

	Protected Overrides Function MozePreviewNavig() As Boolean
		If bGridAktivenCenDob = True Then Return False
		Return True
	End Function


	Private Sub DodajHandleri()
		AddHandler txtArt.Enter, AddressOf Me.Pole_Enter
		AddHandler txtImeCen.Enter, AddressOf Me.Pole_Enter
		AddHandler txtVaziOd.Enter, AddressOf Me.Pole_Enter
		AddHandler txtVaziDo.Enter, AddressOf Me.Pole_Enter
		AddHandler chkAktiven.Enter, AddressOf Me.Pole_Enter
		AddHandler optRedoven.Enter, AddressOf Me.Pole_Enter
		AddHandler optAkciski.Enter, AddressOf Me.Pole_Enter
		AddHandler txtCenaProd.Enter, AddressOf Me.Pole_Enter
		AddHandler txtCenID.Enter, AddressOf Me.Pole_Enter

		AddHandler txtId1.Enter, AddressOf Pole_EnterCenDob
		AddHandler txtIme1.Enter, AddressOf Pole_EnterCenDob
		AddHandler txtCenaProd1.Enter, AddressOf Pole_EnterCenDob
		AddHandler txtVaziOd1.Enter, AddressOf Pole_EnterCenDob
		AddHandler txtVaziDo1.Enter, AddressOf Pole_EnterCenDob
		AddHandler txtCenId1.Enter, AddressOf Pole_EnterCenDob
		AddHandler txtRedAkc1.Enter, AddressOf Pole_EnterCenDob
		AddHandler txtAktiven1.Enter, AddressOf Pole_EnterCenDob
	End Sub

	''' <summary>
	''' Does nothing without an article; in Browse or Nedef there is nothing to save, so the form is
	''' just reset. Whatever CistaObrab does, the form is reset afterwards and returns to the
	''' article field.
	''' </summary>
	Protected Overrides Sub IzvrsiObrabotka()
		If txtArt.Text.Trim = "" Then Exit Sub

		If bTekOperac = TekOperac.Browse Or bTekOperac = TekOperac.Nedef Then
			MsgBox("Nema promeni")
			BlanPolinja()
			Exit Sub
		End If

		' The button stays disabled while the save runs, so a second click can't start a parallel
		' save.
		cmdObrabotka.Enabled = False

		CistaObrab()
		cmdObrabotka.Enabled = True
		BlanPolinja()
	End Sub

	Private Sub CistaObrab()
		If bDaliMozeEdit = False Then
			Msg.Kazi("vnes-pod-nedozvolen")
			Exit Sub
		End If

		Dim cGlavaCen As BazaTenokSMCenArtProd.SMCenArtProdGlava
		Dim cTransakcija As SqlTransaction
		Dim wUspeh As Boolean

		wUspeh = False

		' txtIDCen is empty in Nov mode because OdnovoGlava cleared it, and it is filled by
		' PrikaziVoVert when editing; its converted value chooses between update and insert below.
		cGlavaCen.SmCenArtProdId = Konv.TxtVoInt(txtIDCen.Text)
		cGlavaCen.Sifra_Art = txtArt.Text.Trim
		cGlavaCen.SmCenArtProd_Ime = txtImeCen.Text.Trim
		cGlavaCen.Vazi_Od = txtVaziOd.Value
		cGlavaCen.Vazi_Do = txtVaziDo.Value

		' Stores the same letters that PrikaziVoVert reads back: "A" only when optAkciski is
		' checked, otherwise "R"; "D" for active, otherwise "N".
		If optAkciski.Checked Then
			cGlavaCen.TipRedAkc = "A"
		Else
			cGlavaCen.TipRedAkc = "R"
		End If
		If chkAktiven.Checked Then
			cGlavaCen.Aktiven = "D"
		Else
			cGlavaCen.Aktiven = "N"
		End If

		cGlavaCen.CenaProd = Konv.TxtVoDec(txtCenaProd.Text)
		cGlavaCen.SMCenArtProdGrupenId = Konv.TxtVoInt(txtCenID.Text)
		DodeliRabati(cGlavaCen)
		' Validation runs before any transaction is opened, so a rejected record never touches the
		' database.
		If ProverkiPredAz(cGlavaCen) = False Then Exit Sub

		Dim wPorakaVoZapis As String
		wPorakaVoZapis = ""
		Try
			cTransakcija = cn.BeginTransaction

			' An id above zero updates the existing record; zero or below saves a new one.
			If cGlavaCen.SmCenArtProdId > 0 Then
				wUspeh = BazaTenokSMCenArtProd.IzmeniCenGlava(cGlavaCen, cTransakcija, wPorakaVoZapis)
			Else
				wUspeh = BazaTenokSMCenArtProd.ZacuvajCenGlava(cGlavaCen, cTransakcija, wPorakaVoZapis)
			End If

			' A False result rolls back and shows wPorakaVoZapis.
			If wUspeh = False Then
				cTransakcija.Rollback()
				MsgBox(wPorakaVoZapis)
				Exit Sub
			End If

			cTransakcija.Commit()

		Catch ex As Exception
			' Rollback has its own Try, so a failing rollback can't hide the original error; the
			' data layer's message, if any, is shown before the exception text.
			Try
				cTransakcija.Rollback()
			Catch ex2 As Exception
			End Try

			If wPorakaVoZapis <> "" Then MsgBox(wPorakaVoZapis)
			MsgBox(ex.Message)
		End Try
	End Sub


	Protected Overrides Sub IzvrsiPonistuvanje()
		BlanPolinja()
	End Sub

	''' <summary>
	''' Empties the grid down to one blank row, restores header defaults and goes back to Nedef with
	''' the article field editable and focused.
	''' </summary>
	Private Sub BlanPolinja()
		ListiOdnovo()
		OdnovoGlava()
		AktivirajArt()
	End Sub

	''' <summary>
	''' Resets only the header: regular type, active, valid from today to MaxDatCen, empty price and
	''' group id. It leaves bTekOperac unchanged.
	''' </summary>
	Private Sub OdnovoGlava()
		Me.txtIDCen.Text = ""
		Me.txtImeCen.Text = ""

		Me.optRedoven.Checked = True
		Me.chkAktiven.Checked = True

		Me.txtVaziOd.Value = Date.Today
		Me.txtVaziDo.Value = MaxDatCen()

		txtCenaProd.Text = ""
		txtCenID.Text = ""
		bImaPromena = False

		bBeseGlava.OdBaza = False
	End Sub

	''' <summary>
	''' Leaves one empty row, so the grid still has a row to focus.
	''' </summary>
	Private Sub ListiOdnovo()
		With lstCenDob
			.PocniCrtanje()
			.BrisiLista()
			.DodajRedica()
			.ZavrsiCrtanjeBezFokus()
			.PocniBezFokus()
		End With
	End Sub

	Protected Overrides Sub NaknPoPotv()
		AktivirajArt()
	End Sub


	''' <summary>
	''' Fixed far-off end date used as the default Vazi_Do of a new entry.
	''' </summary>
	Private Function MaxDatCen() As DateTime
		Return DatVre.NapraviDatumVreme("31/12/2050", "00:00:00")
	End Function

	Private Sub txtArt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtArt.Validated

		Dim wSifArt As String

		wSifArt = txtArt.Text.Trim

		If wSifArt = "" Then Exit Sub
		If wSifArt = sVcitanArt Then Exit Sub

		txtArt.ReadOnly = False
		sVcitanArt = wSifArt
		' Lists are loaded and the first row shown in browse mode when a non-empty article code
		' other than the loaded one is validated; leaving the field unchanged keeps the entries.
		ProbajPopolniCen(wSifArt)
		bTekOperac = TekOperac.Browse
		SetDaliMozeEditOperac()

		' Rows are numbered from 1, so this shows the first loaded record; if the article has
		' none, the blank row leaves the header at its defaults.
		PrikaziVoVert(1)
	End Sub


	''' <summary>
	''' Rebuilds the grid from the article's records. On a data-layer failure the message is shown
	''' and only the trailing blank row remains. A blank row is appended in every case.
	''' </summary>
	Private Sub ProbajPopolniCen(ByVal wSifArt As String)

		Dim wListaCen() As BazaTenokSMCenArtProd.SMCenArtProdGlava
		Dim wRedici, wRedProm As Integer
		Dim wSporedba As Boolean
		Dim wPorakaGreska As String

		' -------------------------------------------------------------

		With lstCenDob
			.PocniCrtanje()
			.BrisiLista()

			' -------------------------------------------------------------

			wPorakaGreska = ""
			wSporedba = False

			If BazaTenokSMCenArtProd.PodigniCenGlava(wSifArt, wListaCen, wPorakaGreska) Then
				If Not wListaCen Is Nothing Then
					wRedici = wListaCen.Length - 1

					For wRedProm = 0 To wRedici
						' Values go in column order: blank, id, name, price, from, to, type
						' letter, active letter, group id. The price format keeps 2 to 4 decimals,
						' for example 12.5 becomes "12.50" and 3.14159 becomes "3.1416".
						Dim wRed() As String = {"", wListaCen(wRedProm).SmCenArtProdId.ToString("0"), wListaCen(wRedProm).SmCenArtProd_Ime, wListaCen(wRedProm).CenaProd.ToString("0.00##"), wListaCen(wRedProm).Vazi_Od.ToShortDateString, wListaCen(wRedProm).Vazi_Do.ToShortDateString, wListaCen(wRedProm).TipRedAkc, wListaCen(wRedProm).Aktiven, wListaCen(wRedProm).SMCenArtProdGrupenId.ToString("0")}

						lstCenDob.DodajRedica(wRed)
					Next wRedProm
				End If
			Else
				MsgBox(wPorakaGreska)
			End If

			' -------------------------------------------------------------

			.DodajRedica()
			.ZavrsiCrtanjeBezFokus()
			.PocniBezFokus()
		End With
	End Sub

	''' <summary>
	''' Takes a one-based row number and ignores row numbers outside the grid.
	''' </summary>
	Private Sub PrikaziVoVert(ByVal wRedica As Integer)

		If wRedica <= 0 Then Exit Sub
		If wRedica > lstCenDob.BrojNaRedici Then Exit Sub

		Dim wDohCen As BazaTenokSMCenArtProd.SMCenArtProdGlava
		Dim wSiroknaIdGridCen As Integer
		Dim wPorakaGreska As String

		bImaPromena = False
		bBeseGlava.OdBaza = False
		wSiroknaIdGridCen = Konv.TxtVoInt(lstCenDob.Pole("cendobid", wRedica))

		' The header is cleared before the lookup, so a blank row (id of zero or below), an
		' article code that doesn't convert above zero, or a failed lookup all leave the default
		' header.
		OdnovoGlava()

		If wSiroknaIdGridCen <= 0 Then Exit Sub
		If Konv.TxtVoInt(txtArt.Text) <= 0 Then Exit Sub

		wPorakaGreska = ""
		If Not BazaTenokSMCenArtProd.PodigniCenGlava_1(txtArt.Text.Trim, wSiroknaIdGridCen, wDohCen, wPorakaGreska) Then
			Exit Sub
		End If

		txtIDCen.Text = wDohCen.SmCenArtProdId.ToString
		txtImeCen.Text = wDohCen.SmCenArtProd_Ime
		If wDohCen.TipRedAkc = "A" Then
			optAkciski.Checked = True
		Else
			optRedoven.Checked = True
		End If
		If wDohCen.Aktiven = "D" Then
			chkAktiven.Checked = True
		Else
			chkAktiven.Checked = False
		End If
		txtVaziOd.Value = wDohCen.Vazi_Od
		txtVaziDo.Value = wDohCen.Vazi_Do

		txtCenaProd.Text = wDohCen.CenaProd.ToString("0.00##")
		txtCenID.Text = wDohCen.SMCenArtProdGrupenId.ToString("0")

		PrikaziRabati(wDohCen)

		' Editing is allowed only while the loaded Vazi_Do is not before the server date, so
		' records that have expired load read-only for saving.
		bBeseGlava = wDohCen
		bBeseGlava.OdBaza = True
		VidiDaliMozeEdit()
	End Sub

	Private Sub lstCenDob_VoNovaRedica(ByVal Kojaredica As Integer) Handles lstCenDob.VoNovaRedica
		' The grid reports zero-based rows, hence the +1. Rows are followed only in Browse, so
		' moving in the grid can't overwrite a header being edited.
		If bTekOperac = TekOperac.Browse Then
			PrikaziVoVert(Kojaredica + 1)
		End If
	End Sub

	Private Sub cmdNovCen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNovCen.Click
		' A pending new or edited record is offered for saving before the header is cleared.
		PrasajSrediPotvrda()

		OdnovoGlava()

		If txtArt.Text.Trim <> "" Then
			txtImeCen.Focus()
			bTekOperac = TekOperac.Nov
			SetDaliMozeEditOperac()
		Else
			OdnovoArt()
		End If
	End Sub

	Private Sub cmdEditCen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEditCen.Click
		PrasajSrediPotvrda()

		If txtArt.Text.Trim <> "" Then
			' Reloading the current row also refreshes bDaliMozeEdit through VidiDaliMozeEdit, and
			' the check below depends on that.
			PrikaziVoVert(lstCenDob.TekovnaRedica)
			If Konv.TxtVoInt(txtIDCen.Text) > 0 Then
				If bDaliMozeEdit = False Then
					Msg.Kazi("vnes-pod-nedozvolen")
					CistoBrowse()
				Else
					txtImeCen.Focus()
					bTekOperac = TekOperac.Izmena
					SetDaliMozeEditOperac()
				End If
			Else
				' No saved record on the current row, so it falls back to browsing.
				CistoBrowse()
			End If
		Else
			OdnovoArt()
		End If
	End Sub
	Private Sub cmdBrowse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
		PrasajSrediPotvrda()
		CistoBrowse()
	End Sub

	''' <summary>
	''' Tries the current row first, then the first row; if neither has a record, the whole form is
	''' reset to the article field.
	''' </summary>
	Private Sub CistoBrowse()
		OdnovoGlava()
		If txtArt.Text.Trim <> "" Then
			PrikaziVoVert(lstCenDob.TekovnaRedica)
			If Konv.TxtVoInt(txtIDCen.Text) > 0 Then
				txtImeCen.Focus()
				bTekOperac = TekOperac.Browse
				SetDaliMozeEditOperac()
			Else
				PrikaziVoVert(1)
				If Konv.TxtVoInt(txtIDCen.Text) > 0 Then
					txtImeCen.Focus()
					bTekOperac = TekOperac.Browse
					SetDaliMozeEditOperac()
				Else
					OdnovoArt()
				End If
			End If
		Else
			OdnovoArt()
		End If
	End Sub

	Private Sub OdnovoArt()
		BlanPolinja()
	End Sub

	''' <summary>
	''' bTekOperac is set before SetDaliMozeEditOperac, which reads it to make the header read-only.
	''' </summary>
	Private Sub AktivirajArt()
		bTekOperac = TekOperac.Nedef
		SetDaliMozeEditOperac()

		Me.txtArt.ReadOnly = False
		sVcitanArt = ""
		txtArt.Focus()
	End Sub

	''' <summary>
	''' wSto picks the report: 0 cancels when the choice dialog returns True, 3 prints the index of
	''' all price lists, 2 prints every record of this article, and any other value prints the shown
	''' record, which needs a non-empty id.
	''' </summary>
	Protected Overrides Sub IzvrsiPrikazOdKlasa()
		Dim wOpcii() As String = {resTek.GetStrRob("izbran-cen"), resTek.GetStrRob("site-cen-art"), resTek.GetStrRob("cen-site-art")}
		Dim wSto As Integer = 1
		Dim wSifraCen As String

		If Izbor.OpciiGrp("p-pecati", wOpcii, wSto) = True Then
			If wSto = 0 Then Exit Sub
		End If
		If wSto = 3 Then
			IzvSMR.SMCenArtProdIndex("G", "")
		ElseIf wSto = 2 Then
			IzvSMR.SMCenArtProd("G", txtArt.Text.Trim, 0)
		Else
			wSifraCen = txtIDCen.Text.Trim
			If wSifraCen <> "" Then
				IzvSMR.SMCenArtProd("G", txtArt.Text.Trim, Konv.TxtVoInt(txtIDCen.Text))
			Else
				Msg.Kazi("nedef-param-izv")
			End If
		End If
	End Sub


	''' <summary>
	''' Checks run in order and stop at the first failure: end date before start date; for new
	''' entries only, a start or end date before the server date; then an overlap with other
	''' records. For example, from today to yesterday fails the first check.
	''' </summary>
	Private Function ProverkiPredAz(ByVal cGlavaDok As BazaTenokSMCenArtProd.SMCenArtProdGlava) As Boolean
		If cGlavaDok.Vazi_Do < cGlavaDok.Vazi_Od Then
			Msg.Kazi("vaznost-od-do-opseg")
			Return False
		End If

		Dim TodayDate As Date = DatVre.DatumNaServerot(True)
		If bTekOperac = TekOperac.Nov Then
			If (cGlavaDok.Vazi_Do < TodayDate) Or (cGlavaDok.Vazi_Od < TodayDate) Then
				Msg.Kazi("nema-vns-star-datum")
				Return False
			End If
		End If

		Dim niza1 As Integer = 0, vo1 As Integer
		vo1 = 0
		' Rejects when the overlap call fails or reports a count above zero; that count is
		' appended to the message.
		If BazaTenokSMCenArtProd.ImaPreklopuvanje(cGlavaDok, niza1, vo1) = False OrElse niza1 > 0 Then
			Msg.Kazi("preklop-so-cenovnik", " " & niza1.ToString)
			Return False
		End If
		Return True
	End Function

	Private Sub VidiDaliMozeEdit()

		bDaliMozeEdit = True

		' Compares the on-screen end date, so it must run after PrikaziVoVert has filled
		' txtVaziDo.
		If txtVaziDo.Value < DatVre.DatumNaServerot(True) Then bDaliMozeEdit = False

	End Sub

	''' <summary>
	''' Izmena and Nov enable editing, Browse and Nedef disable it; each mode also gets its own
	''' label text, and Nedef gets none.
	''' </summary>
	Private Sub SetDaliMozeEditOperac()
		If bTekOperac = TekOperac.Izmena Then
			SetDaliMozeEdit(True)
			lblTekOperac.Text = resTek.GetStrRob("akc-odbaza")
		ElseIf bTekOperac = TekOperac.Nov Then
			SetDaliMozeEdit(True)
			lblTekOperac.Text = resTek.GetStrRob("akc-nov")
		ElseIf bTekOperac = TekOperac.Browse Then
			SetDaliMozeEdit(False)
			lblTekOperac.Text = resTek.GetStrRob("akc-listanje")
		Else
			SetDaliMozeEdit(False)
			lblTekOperac.Text = ""
		End If
	End Sub

	Private Sub SetDaliMozeEdit(ByVal wMozeEdit As Boolean)

		bDaliMozeEdit = wMozeEdit
		PostaviReadOnlyGlava(Not bDaliMozeEdit)
	End Sub

	''' <summary>
	''' Editable headers get BojaEdit and read-only ones BojaPozadina; the price group copies the
	''' header group's colour so both read as one state.
	''' </summary>
	Private Sub PostaviReadOnlyGlava(ByVal wReadOnly As Boolean)
		Dim wReadOnlyGrid As Boolean

		txtImeCen.ReadOnly = wReadOnly
		optRedoven.Enabled = Not wReadOnly
		optAkciski.Enabled = Not wReadOnly
		chkAktiven.Enabled = Not wReadOnly
		txtVaziOd.Enabled = Not wReadOnly
		txtVaziDo.Enabled = Not wReadOnly

		wReadOnlyGrid = wReadOnly

		If wReadOnly = True Then
			grboxTek.BackColor = BojaPozadina
		Else
			grboxTek.BackColor = BojaEdit
		End If
		GeneralnoOboiLbl(grboxTek, grboxTek.BackColor)


		txtCenaProd.ReadOnly = wReadOnly

		txtCenID.ReadOnly = wReadOnly

		grboxUslovi.BackColor = grboxTek.BackColor
		GeneralnoOboiLbl(grboxUslovi, grboxTek.BackColor)

	End Sub

	''' <summary>
	''' Prompts only in Nov or Izmena; in other modes nothing is pending, so it does nothing.
	''' </summary>
	Private Sub PrasajSrediPotvrda()
		If bTekOperac = TekOperac.Izmena Then
			PrasajPriIzm()
		ElseIf bTekOperac = TekOperac.Nov Then
			PrasajPriNov()
		End If
	End Sub

	Private Sub PrasajPriNov()
		' A new entry with no name counts as untouched, so the prompt is skipped; the prompt
		' defaults to DaNe.Ne.
		If txtImeCen.Text.Trim = "" Then Exit Sub

		If Msg.Norrelor("dali-vnesi-nov-podatok", DaNe.Ne, True) = True Then
			IzvrsiObrabotka()
		End If
	End Sub

	Private Sub PrasajPriIzm()
		If bDaliMozeEdit = False Then Exit Sub
		If Msg.Norrelor("dali-vnesi-izmenet-podatok", DaNe.Ne, True) = True Then
			IzvrsiObrabotka()
		End If
	End Sub

	' Redefinirana bidejki vo ovaa forma imame 3 moznosti za boja. Dve za read-only i edna za read-write
	Protected Overrides Function BojaPozadinaAktuelna() As System.Drawing.Color
		If bTekOperac = TekOperac.Izmena OrElse bTekOperac = TekOperac.Nov Then
			Return BojaEdit
		Else
			Return BojaPozadinaObr
		End If
	End Function

	''' <summary>
	''' Matches the exact type name, so subclasses of Label or Button keep their colour. It recurses
	''' into nested GroupBox controls.
	''' </summary>
	Private Sub GeneralnoOboiLbl(ByVal MojContainer As System.Windows.Forms.Control, ByVal wBoja As System.Drawing.Color)
		Dim cKontrola As System.Windows.Forms.Control
		Dim wImeTip As String

		For Each cKontrola In MojContainer.Controls
			wImeTip = cKontrola.GetType.Name
			If wImeTip = "GroupBox" Then
				GeneralnoOboiLbl(cKontrola, wBoja)
			ElseIf wImeTip = "Label" OrElse wImeTip = "Button" Then
				cKontrola.BackColor = wBoja
			End If
		Next
	End Sub


	Private Sub PrikaziRabati(ByVal cGlavaCen As BazaTenokSMCenArtProd.SMCenArtProdGlava)
	End Sub

	Private Sub DodeliRabati(ByRef cGlavaDok As BazaTenokSMCenArtProd.SMCenArtProdGlava)
	End Sub

	Protected Overrides Function DaliMozePak() As Boolean
		' Reports False whenever the form was opened with an outside article code.
		If bSifraOdnadvor <> "" Then Return False
		Return True
	End Function

End Class
