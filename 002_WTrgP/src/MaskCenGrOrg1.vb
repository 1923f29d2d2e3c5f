''' <summary>
''' Edits the price list of one organisational group: a group code, a grid of article code, article
''' name and price rows, and a bulk percentage change with rounding. Loaded data arrives through the
''' DodeliOdObj event of the BazaCenGrOrg1 object. It is copied into the local Stavki array and
''' shown in the grid. On acceptance, ProveriStavki rebuilds Stavki from the filled grid rows and
''' assigns it back to that object. bGridAktiven tracks whether focus is in a grid editor, and
''' MozePreviewNavig reads it; grid rows are addressed from 1 while Stavki starts at 0.
''' </summary>
Public Class MaskCenGrOrg1
	Inherits MaskOpst

	''' <summary>
	''' Set to True by Pole_Enter1 when the article or price editor gains focus, and to False by
	''' Pole_Enter when a header field gains focus.
	''' </summary>
	Private bGridAktiven As Boolean = False
	Private RestoranPaziVidArt As String = TekParam.ZemiStr("restoranpazividart")

	Private grboxOsn As GroupBox = New GroupBox				 'value-osnovno
	Private GreskaProv As New ErrorProvider    'napomena za greska
	Private lblSifGrOrg As Label = New Label
	Private lblImeGrOrg As Label = New Label
	Private WithEvents lstCenGrOrg As NasLstEd
	Private WithEvents txtSifGrOrg As TugaSifra = New TugaSifra("GrOrg", 6, lblImeGrOrg, True, Nothing)

	Private lblImeArt As OpstTextBox = New OpstTextBox
	Private WithEvents txtSifArt As TugaSifra = New TugaSifra("KatArt", 6, lblImeArt, GreskaProv)
	Private WithEvents txtCena As NumTextBox = New NumTextBox(HorizontalAlignment.Right, "0+")
	''' <summary>
	''' A local copy of the price rows: filled from MojCenGrOrg1 on load and rebuilt from the grid
	''' in ProveriStavki.
	''' </summary>
	Private Stavki() As StavkiCeni

	Private sPoraka As String = ""

	Private bTip_DozvOrgArt As String = TekParam.Tip_DozvOrgArt

	Private WithEvents cmdPocNalog As Button = New Button
	Private WithEvents cmdKrNalog As Button = New Button

	Private lblOdiNaRed As Label = New Label
	Private WithEvents txtOdiNaRed As NumTextBox = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, "+")
	Private lblZgolemiNamali As Label = New Label
	Private WithEvents txtZgolemiNamali As NumTextBox = New NumTextBox
	Private lblBrDec As Label = New Label
	Private lblZaokOpis As Label = New Label
	Private WithEvents txtBrDec As NumTextBox = New NumTextBox(True)
	Private lblPromCeni As Label = New Label
	Private WithEvents cmdPromCeni As Button = New Button

	''' <summary>
	''' Declared WithEvents so that MojCenGrOrg1_DodeliOdObj runs when the object raises
	''' DodeliOdObj.
	''' </summary>
	Private WithEvents MojCenGrOrg1 As BazaCenGrOrg1

	Public Sub New(ByVal LokObj As BazaCenGrOrg1, ByVal AktMoznost As String)
		MyBase.New(LokObj, False, AktMoznost, False)

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call.
		MojCenGrOrg1 = LokObj
	End Sub

	Protected Overrides Sub NacrtajEkran()
		Dim FontZ As Font = New Font(TekProm.fontTek, 12)
		Dim FontTabFix As Font = New Font(TekProm.fontTekNum, 12)
		Dim FontBrojki As Font = New Font(TekProm.fontTekNum, 12)
		GreskaProv.ContainerControl = Me


		OpstiPodatociForma("meni-CenGrOrg", 610, TekProm.fontTekNum, 9)
		SetirajParamForma(TekProm.TipoviMaski.Gusta)

		NovGroup(grboxOsn)
		DodPoleOpis("p-gr_orged", 6, lblSifGrOrg, txtSifGrOrg, lblImeGrOrg, 30)
		NadoluTek(1)
		' lblZaokOpis beside the rounding field lists the accepted rounding choices for
		' cmdPromCeni_Click.
		DodPoleOpis("m-zaokr", 3, lblBrDec, txtBrDec, lblZaokOpis, 20)
		lblZaokOpis.Text = "0.5,0,1,2,3"
		DodPole("m-proczgol", 4, lblZgolemiNamali, txtZgolemiNamali)
		DodPoleDesno("prazen", 10, lblPromCeni, cmdPromCeni)
		ZavrsiGroup(624)


		txtSifArt.Font = FontTabFix
		lblImeArt.Font = FontZ
		txtCena.Font = FontTabFix

		If TekParam.P_KirLatImeArt = "L" Then lblImeArt.Font = New Font(TekProm.fontTekNum, lblImeArt.Font.Size)

		NovBezGroup()
		lstCenGrOrg = New NasLstEd("cengr", 30, 150, 610, 350, Nothing, True, FontBrojki, FontZ)
		With lstCenGrOrg
			.PocniCrtanje()
			.SpecFontKoloni = True
			.MozeBrisenjeRed = True
			' txtSifArt_Izlez is the exit check for the article column; when it returns False, the
			' entered code is rejected.
			.DodajKolona("art", resTek.GetStrRob("p-art"), txtSifArt, 90, False, AddressOf txtSifArt_Izlez)
			.DodajKolona("imeart", resTek.GetStrRob("Ime"), lblImeArt, 330, True, Nothing)
			.DodajKolona("cena", resTek.GetStrRob("m-cena"), txtCena, 130, False, Nothing)
			.DodajRedica()
			.ZavrsiCrtanje()
			' OdiVoNovRed always returns True, so moving to another row is never blocked.
			.PostaviCallBackRutini(AddressOf OdiVoNovRed)
			DodajHandleri()
			.Pocni()
		End With

		Controls.AddRange(New Control() {lstCenGrOrg, txtSifArt, lblImeArt, txtCena})
		ZavrsiNovBezGroup()

		NacrtajKopcinja()


		txtSifGrOrg.DelOdKluc = True
	End Sub

	Private Sub DodajHandleri()
		AddHandler txtSifGrOrg.Enter, AddressOf Pole_Enter
		AddHandler txtOdiNaRed.Enter, AddressOf Pole_Enter
		AddHandler txtZgolemiNamali.Enter, AddressOf Pole_Enter
		AddHandler txtBrDec.Enter, AddressOf Pole_Enter
		AddHandler txtSifArt.Enter, AddressOf Pole_Enter1
		AddHandler txtCena.Enter, AddressOf Pole_Enter1
	End Sub

	Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
		bGridAktiven = False
	End Sub
	Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
		bGridAktiven = True
	End Sub

	Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
		Return True
	End Function

	Protected Overrides Sub DrugoLoad()
		Me.ActiveControl = txtSifGrOrg

		Me.Width += 90
		txtSifArt.MozePageUpDown = False
		' In the standard restaurant setup the group code is prefilled with "CENI".
		If TekParam.RestoranStd = "D" Then
			txtSifGrOrg.Text = "CENI"

		End If
		cmdPromCeni.Text = resTek.GetStrRob("p-promena")
		cmdPromCeni.TabStop = False

		txtZgolemiNamali.Text = "0"
		txtBrDec.Text = "0"

	End Sub

	Protected Overrides Sub OdPocetok()
		' Resets the data object, then calls the load handler directly so that the grid and the
		' group field show the reset state.
		MojCenGrOrg1.Odnovo()
		MojCenGrOrg1_DodeliOdObj()
		txtZgolemiNamali.Text = "0"
		txtBrDec.Text = "0"
		If txtSifGrOrg.Visible And txtSifGrOrg.Enabled Then Me.ActiveControl = txtSifGrOrg
	End Sub
	''' <summary>
	''' When StavkiCeni is Nothing, LoUb stays -1, the copy loop does not run, and the grid gets
	''' only the blank row. With three items, UBound is 2, so three elements are copied into grid
	''' rows 1 to 3 and a blank row 4 is added.
	''' </summary>
	Private Sub MojCenGrOrg1_DodeliOdObj() Handles MojCenGrOrg1.DodeliOdObj
		Dim LoI As Integer

		txtSifGrOrg.Text = MojCenGrOrg1.Sif_GrOrg

		Dim LoUb As Integer = -1
		With MojCenGrOrg1
			If .StavkiCeni Is Nothing Then
				Stavki = Nothing
			Else
				LoUb = UBound(.StavkiCeni)
				ReDim Stavki(LoUb)
				Array.Copy(.StavkiCeni, Stavki, LoUb + 1)
			End If
		End With

		lstCenGrOrg.PocniCrtanje()
		lstCenGrOrg.BrisiLista()
		For LoI = 0 To LoUb
			Dim LL() As String = {Stavki(LoI).Sifra, Stavki(LoI).Ime, Convert.ToString(Stavki(LoI).Iznos)}
			lstCenGrOrg.DodajRedica(LL)
		Next
		' This trailing empty row is where new articles are entered.
		lstCenGrOrg.DodajRedica()
		lstCenGrOrg.ZavrsiCrtanjeBezFokus()
		lstCenGrOrg.PocniBezFokus()

		' In the three-item example, the last filled row is 3, which is not the row count of 4, so
		' no row is added and focus goes to row 4.
		OdiNaPrvaPraznaStavka()

	End Sub

	Protected Overrides Function DrugoProveriAkc() As Boolean
		Dim LoRez As Boolean
		LoRez = ProveriStavki()
		Return LoRez
	End Function

	''' <summary>
	''' Stavki is sized one larger than the row count, and filled rows are packed to the front.
	''' Example: with 5 rows where rows 2 and 4 are blank, LoStavki ends at 2 and ReDim Preserve
	''' trims the array to 3 elements. If every row is blank, it ends at -1 and the array becomes
	''' empty. Ime is not filled here. Any flag other than "N" is stored as "D". When the grid has
	''' no rows, StavkiCeni is not assigned. The function always returns True and clears the percent
	''' and rounding fields.
	''' </summary>
	Private Function ProveriStavki() As Boolean
		Dim LoI As Integer
		Dim LoRedovi As Integer = lstCenGrOrg.BrojNaRedici
		GreskaProv.SetError(lstCenGrOrg, "")
		oForm.staPrv.Panels(0).Text = ""
		ReDim Stavki(LoRedovi)
		'provera za redovi
		If LoRedovi > 0 Then
			Dim LoStavki As Integer = -1
			' LoI counts from 0 for Stavki, while the grid is addressed from 1, hence LoI + 1.
			For LoI = 0 To LoRedovi - 1
				If lstCenGrOrg.Pole("art", LoI + 1).Trim <> "" Then
					LoStavki += 1
					Dim LoFleg As String = lstCenGrOrg.Pole("dozv", LoI + 1).Trim
					If LoFleg <> "N" Then LoFleg = "D"
					Stavki(LoStavki).Sifra = lstCenGrOrg.Pole("art", LoI + 1).Trim
					Stavki(LoStavki).Iznos = Konv.TxtVoDec(lstCenGrOrg.Pole("cena", LoI + 1))
					Stavki(LoStavki).Fleg = LoFleg
				End If
			Next
			ReDim Preserve Stavki(LoStavki)
			MojCenGrOrg1.StavkiCeni = Stavki
		End If
		txtZgolemiNamali.Text = ""
		txtBrDec.Text = ""
		Return True
	End Function
	Protected Overrides Function MozeKopceNavig() As Boolean
		Return False
	End Function
	Protected Overrides Function MozeKopcePregled() As Boolean
		Return False
	End Function

	''' <summary>
	''' Preview navigation is refused while a grid editor has focus.
	''' </summary>
	Protected Overrides Function MozePreviewNavig() As Boolean
		If bGridAktiven Then
			Return False
		End If
		Return True
	End Function

	Protected Overrides Function DefMeniLevo() As String()
		Return New String() {"a-katart", "a-pregart", "", "a-sostav", "a-pr_sostav", "", "a-gsostav", "a-pregl_norm_gorged"}
	End Function

	''' <summary>
	''' A group that exists but is not marked Edinstvena = "D" is refused: the code is cleared and
	''' focus is returned. Sif_GrOrg is then assigned the field text either way, which may be empty.
	''' </summary>
	Private Sub txtSifGrOrg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifGrOrg.Validated

		If Not ProvEdinstvena() Then
			txtSifGrOrg.Text = ""
			Me.ActiveControl = txtSifGrOrg
		End If

		MojCenGrOrg1.Sif_GrOrg = txtSifGrOrg.Text

	End Sub

	Private Function ProvEdinstvena() As Boolean
		Dim LoGreski As Greski

		Dim LoGrOrg As New BazaGrOrg

		With LoGrOrg
			' Because of AndAlso, a code that Podigni cannot load is not refused here.
			If .Podigni(txtSifGrOrg.Text, PodigniOpcii.Postoecki, LoGreski) AndAlso .Edinstvena <> "D" Then
				Msg.Por("GrOrgZaedCeni")
				Return False
			End If
		End With
		Return True
	End Function


	''' <summary>
	''' The article must first pass MaskSostav.ProvVidArtCenovnik with the restoranpazividart
	''' parameter, and must then not appear on another row.
	''' </summary>
	Private Function txtSifArt_Izlez() As Boolean
		Dim LoSifArt As String = txtSifArt.Text.Trim
		If Not MaskSostav.ProvVidArtCenovnik(LoSifArt, RestoranPaziVidArt) Then
			Return False
		End If
		Dim LoRedDupla As Integer
		If ProvIstiArt(LoSifArt, lstCenGrOrg.TekovnaRedica, LoRedDupla) Then
			MsgBox("Artiklot go ima na poveke stavki: " & LoSifArt & ": Linija " & LoRedDupla.ToString)
			Return False
		End If
		Return True

	End Function

	''' <summary>
	''' A linear scan of all rows that skips NaKojaRedica. The first other row with the same trimmed
	''' code is returned through KadeDupla. An empty code never counts as a duplicate.
	''' </summary>
	Private Function ProvIstiArt(ByVal wSifArt As String, ByVal NaKojaRedica As Integer, ByRef KadeDupla As Integer) As Boolean
		'proveri vo grid dali postoi
		If wSifArt = "" Then Return False

		Dim LoSifArt As String
		With lstCenGrOrg
			For L0 As Integer = 1 To lstCenGrOrg.BrojNaRedici
				LoSifArt = .Pole("art", L0).Trim
				If LoSifArt = wSifArt AndAlso L0 <> NaKojaRedica Then
					KadeDupla = L0
					Return True
				End If
			Next
		End With
		Return False

	End Function

	Private Sub NacrtajKopcinja()
		Dim LoPocX As Integer = 36

		With lstCenGrOrg

			With cmdPocNalog
				.Location = New Point(LoPocX, lstCenGrOrg.Top + lstCenGrOrg.Height + 7)
				.Size = New Size(120, 22)
				.Text = resTek.GetStrRob("cmd-od-poc")
				.TabStop = False
				.BackColor = Color.FromArgb(189, 189, 214)
				.FlatStyle = FlatStyle.Popup
				.TextAlign = ContentAlignment.MiddleCenter
				Me.Controls.Add(cmdPocNalog)
			End With

			With cmdKrNalog
				.Location = New Point(LoPocX + 120, lstCenGrOrg.Top + lstCenGrOrg.Height + 7)
				.Size = New Size(120, 22)
				.Text = resTek.GetStrRob("cmd-na-kraj")
				.TabStop = False
				.BackColor = Color.FromArgb(189, 189, 214)
				.FlatStyle = FlatStyle.Popup
				.TextAlign = ContentAlignment.MiddleCenter
				Me.Controls.Add(cmdKrNalog)
			End With

			With lblOdiNaRed
				.Location = New Point(LoPocX + 240, lstCenGrOrg.Top + lstCenGrOrg.Height + 7)
				.Size = New Size(120, 22)
				.Text = resTek.GetStrRob("odi-na-stavka")
				.BorderStyle = BorderStyle.FixedSingle
				.TextAlign = ContentAlignment.MiddleRight
				.BackColor = Color.FromArgb(189, 189, 214)
				.FlatStyle = FlatStyle.Popup
				Me.Controls.Add(lblOdiNaRed)
			End With

			With txtOdiNaRed
				.Location = New Point(LoPocX + 240 + 120, lstCenGrOrg.Top + lstCenGrOrg.Height + 7)
				.Size = New Size(60, 22)
				.BorderStyle = BorderStyle.FixedSingle

				Me.Controls.Add(txtOdiNaRed)
			End With

		End With
	End Sub

	Private Sub cmdPocNalog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPocNalog.Click
		lstCenGrOrg.OdiNaRedicaKolona(1, "art")
	End Sub

	Private Sub cmdKrNalog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKrNalog.Click
		OdiNaPrvaPraznaStavka()
	End Sub
	''' <summary>
	''' Finds the last filled row, not the first gap. If that row is the final grid row, a row is
	''' appended first; then focus moves to the row after it. If no row is filled, the index stays
	''' -1 and nothing moves.
	''' </summary>
	Private Sub OdiNaPrvaPraznaStavka()
		Dim LoMaxRed As Integer = lstCenGrOrg.BrojNaRedici
		Dim LoIskPraznaRedica As Integer = -1
		For LoI As Integer = 1 To LoMaxRed
			If lstCenGrOrg.Pole("art", LoI).Trim <> "" Then LoIskPraznaRedica = LoI
		Next
		If LoIskPraznaRedica > 0 Then
			If LoIskPraznaRedica = lstCenGrOrg.BrojNaRedici Then
				lstCenGrOrg.DodajRedica()
			End If
			lstCenGrOrg.OdiNaRedicaKolona(LoIskPraznaRedica + 1, "art")
		End If
	End Sub

	Private Sub txtOdiNaRed_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOdiNaRed.Validated
		Dim LoRed As Integer = Konv.TxtVoInt(txtOdiNaRed.Text)
		' Only rows 1 to BrojNaRedici are accepted; other numbers are ignored. The field
		' is then cleared.
		If LoRed > 0 AndAlso LoRed <= lstCenGrOrg.BrojNaRedici Then lstCenGrOrg.OdiNaRedicaKolona(LoRed, "art")
		txtOdiNaRed.Text = ""
		' After any jump, focus is returned to the article editor.
		Me.ActiveControl = txtSifArt
	End Sub

	''' <summary>
	''' Applies the percentage from txtZgolemiNamali to every filled row's price. Zero exits without
	''' change. The trimmed rounding text must be one of 0, 1, 2, 3, 4 or 0.5.
	''' </summary>
	Private Sub cmdPromCeni_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPromCeni.Click
		Dim LoI, LoBrDec As Integer
		Dim LoZgolemiNamali As Decimal = 0
		LoBrDec = 0
		LoZgolemiNamali = Konv.ObjVoDec(txtZgolemiNamali.Text)
		LoBrDec = Konv.ObjVoInt(txtBrDec.Text)
		If LoZgolemiNamali = 0 Then Exit Sub

		If txtBrDec.Text.Trim <> "0" AndAlso txtBrDec.Text.Trim <> "1" AndAlso txtBrDec.Text.Trim <> "2" AndAlso txtBrDec.Text.Trim <> "3" AndAlso txtBrDec.Text.Trim <> "4" AndAlso txtBrDec.Text.Trim <> "0.5" Then
			Msg.Por("NeDozVrednost", "vo pole zaokruzuvanje")
			Exit Sub
		End If

		For LoI = 1 To lstCenGrOrg.BrojNaRedici
			Dim LoCena As Decimal
			Dim LoSifArt As String = lstCenGrOrg.Pole("art", LoI).Trim
			If LoSifArt <> "" Then
				' Rounding to a half: the new price is doubled, converted to an integer by
				' Konv.ObjVoInt, and halved. Example: 10.30 at +10% gives 11.33, doubled to 22.66,
				' so the result is 11 or 11.5, depending on how that conversion rounds.
				If txtBrDec.Text = "0.5" Then
					LoCena = Konv.ObjVoDec(Konv.ObjVoInt(Konv.ObjVoDec(lstCenGrOrg.Pole("cena", LoI)) * (1 + LoZgolemiNamali / 100) * 2) / 2)
				Else
					' Otherwise the price is rounded to LoBrDec digits by UnvZaokr.Zaokr. Example:
					' 12.40 at -5% gives 11.78, which becomes 11.8 with one digit.
					LoCena = UnvZaokr.Zaokr(Konv.TxtVoDec(lstCenGrOrg.Pole("cena", LoI)) * (1 + LoZgolemiNamali / 100), LoBrDec)
				End If
				lstCenGrOrg.Stavi("cena", LoI, LoCena.ToString)
				' The open editor of the current row is updated too, so that it shows the new
				' price.
				If LoI = lstCenGrOrg.TekovnaRedica Then
					txtCena.Text = LoCena.ToString
				End If
			End If
		Next
		' The percentage is cleared once it has been applied.
		txtZgolemiNamali.Text = ""
	End Sub
End Class
