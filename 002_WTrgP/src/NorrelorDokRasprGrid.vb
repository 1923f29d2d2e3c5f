' Grid form that splits one given amount across rows, each naming a division and a cost centre
' with a percentage and an amount. The constructor takes the existing rows and the total.
' DrugoLoad shows the total and fills the grid, and PresmSumite keeps the distributed and
' remaining totals current as amounts and rows change. The percentage and amount fields convert
' into each other against the total, and the '*' key fills the current row with what is left.
' Confirming checks the remainder and duplicate pairs, then PotvrdiStavki rebuilds the row array
' that acDokRaspr returns, and the form closes.
Imports WTrgP.BazaDokr
Imports WTrgP.AltIm
Imports WTrgP.Konv
Imports WTrgP.UnvFunkcii
Imports WTrgP.TekProm
Imports WTrgP.modPrv


Public Class NorrelorDokRasprGrid

	''' <summary>
	''' Set True when any grid editor field gets focus. MozePreviewNavig reads it to stop the base
	''' form's navigation while the grid is being edited.
	''' </summary>
	Private bGridAktiven As Boolean = False

	Private bIznosFormat As String

	' Labels for extra information on form
	Private lblZbir As New Label
	Public lbltxtZbir As New NumTextBox
	Private lblZadadeno As New Label
	Public lbltxtZadadeno As New NumTextBox
	Private lblOstatok As New Label
	Public lbltxtOstatok As New NumTextBox
	Private lblHelp As New Label

	' Grid Controls
	Private txtImeDiv As New OpstTextBox
	Private WithEvents txtSifDiv As New TugaSifra("Divizii", txtImeDiv, Nothing, False)
	Private WithEvents txtIznos As New NumTextBox
	Private WithEvents txtProcDiv As New NumTextBox
	Private txtImeTrosM As New OpstTextBox
	Private WithEvents txtSifTrosM As New TugaSifra("TrosokMesto", txtImeTrosM, Nothing, False)
	Private WithEvents lstStavki As NasLstEd
	''' <summary>
	''' bBeseIznos and bBeseProcDiv hold a field's value from when it got focus, so the exit
	''' handlers recalculate only when the user changed it. bZadadenIznos is the total to
	''' distribute.
	''' </summary>
	Private bBeseIznos, bBeseProcDiv, bZadadenIznos As Decimal

	' after capture
	Private bMozePotvrda As Boolean = True
	Private bImaRezultat As Boolean = False

	Private bSifra_OE As String = ""
	Private bDaliStocar As Boolean = False
	''' <summary>
	''' Holds the caller's rows until confirmation. PotvrdiStavki then replaces it with a new array,
	''' so the array the caller passed in is not rewritten.
	''' </summary>
	Private bacDokRaspr() As DokRasprStav
	Private txtBrMarkica As New OpstTextBox

	Public Sub New(ByVal AktMoznost As String, ByVal acDokRaspr() As DokRasprStav, ByVal wIznosStavka As Decimal, ByVal wSifra_OE As String)
		MyBase.New("", AktMoznost)
		InitializeComponent()
		bacDokRaspr = acDokRaspr
		bZadadenIznos = wIznosStavka
		bSifra_OE = wSifra_OE
	End Sub

	Protected Overrides Function ImeIzvestaj() As String
		Return ""
	End Function

	Protected Overrides Sub NacrtajEkran()
		Dim wBrojGolemina As Integer = 11
		Dim wFontTekLab As New Font(fontTek, CSng(wBrojGolemina))
		Dim wFontTekom As New Font(fontTek, CSng(wBrojGolemina))
		Dim wFontTekNum As New Font(fontTekNum, CSng(wBrojGolemina))

		bDaliStocar = DaliStocar()

		OpstiPodatociForma("", 350, fontTekNum, 9, 880)
		SetirajParamForma(TekProm.TipoviMaski.Gusta)
		Me.Text = ""

		NovContainer(pnlLev)
		NovBezGroup()

		DodPoleMe("m-vkupno", 8, lblZadadeno, lbltxtZadadeno)
		DodPoleMe("raspredeleno", 8, lblZbir, lbltxtZbir)
		DodPoleMeDesno("neraspredeleno", 8, lblOstatok, lbltxtOstatok)
		DodLabelaMe("prazen", lblHelp)
		With lblHelp
			.BorderStyle = BorderStyle.FixedSingle
			.Font = New Font(fontTek, 11, FontStyle.Regular)
			.Text = "so * (zvezda) izramni preku tekovna linija"
		End With

		DodPoleMeDesno("neraspredeleno", 8, lblOstatok, lbltxtOstatok)

		txtSifDiv.Font = wFontTekNum
		txtImeDiv.Font = wFontTekom
		txtIznos.Font = wFontTekNum
		txtProcDiv.Font = wFontTekNum
		txtSifTrosM.Font = wFontTekNum
		txtImeTrosM.Font = wFontTekom
		txtBrMarkica.Font = wFontTekNum

		lstStavki = New NasLstEd("qwe", 5, 90, 540, 345, Nothing, True, wFontTekNum, wFontTekNum)
		lstStavki.MozeBrisenjeRed = True


		With lstStavki
			.PocniCrtanje()
			.SpecFontKoloni = True

			Dim wDefWidthBrMarkica As Integer = 0
			' The brmarkica column has zero width unless the org unit qualifies in DaliStocar. Its
			' fifth argument, Not bDaliStocar, gets the same True value that the name-only columns
			' use.
			If bDaliStocar Then
				wDefWidthBrMarkica = 160
			End If
			' Column order must match the value array built in PopolniSoVlezniPodatoci: brmarkica,
			' sifdiv, imediv, siftm, imetm, proc, kolic.
			.DodajKolona("brmarkica", resTek.GetStrRob("brmark"), txtBrMarkica, wDefWidthBrMarkica, Not bDaliStocar, Nothing)
			.DodajKolona("sifdiv", AltIm.NajdiOpcImeMaskaCist("skr-diviz"), txtSifDiv, 85, False, AddressOf txtSifDiv_Izlez)
			.DodajKolona("imediv", resTek.GetStrRob("Ime"), txtImeDiv, 240, True, Nothing)
			.DodajKolona("siftm", resTek.GetStrRob("m-imetrosm"), txtSifTrosM, 85, False, Nothing)
			.DodajKolona("imetm", resTek.GetStrRob("m-imetrosm"), txtImeTrosM, 160, True, Nothing)

			' The last two arguments are the exit and entry handlers. Entry records the old value,
			' and exit converts between percentage and amount.
			.DodajKolona("proc", "%", txtProcDiv, 70, False, AddressOf Me.txtProcDiv_Izlez, AddressOf txtProcDiv_Vlez)
			.DodajKolona("kolic", resTek.GetStrRob("p-kolicina"), txtIznos, 110, False, AddressOf txtIznos_Izlez, AddressOf txtIznos_Vlez)
			.DodajRedica()
			.ZavrsiCrtanje()

			' OdiVoNovRed is registered as the row-change check.
			.PostaviCallBackRutini(AddressOf OdiVoNovRed)
			DodajHandleriGlavni()
			.Pocni()
		End With

		Me.Controls.AddRange(New System.Windows.Forms.Control() _
		 {lstStavki, txtBrMarkica, txtSifDiv, txtImeDiv, txtIznos, txtProcDiv, txtSifTrosM, txtImeTrosM})

		ZavrsiNovBezGroup()

		NovContainer(pnlDesen)
		DefContainer()

		Me.ActiveControl = txtSifDiv

	End Sub

	Private Sub DodajHandleriGlavni()
		AddHandler txtBrMarkica.Enter, AddressOf Pole_Enter1
		AddHandler txtSifDiv.Enter, AddressOf Pole_Enter1
		AddHandler txtIznos.Enter, AddressOf Pole_Enter1
		AddHandler txtProcDiv.Enter, AddressOf Pole_Enter1
		AddHandler txtSifTrosM.Enter, AddressOf Pole_Enter1
	End Sub


	Private Sub Pole_Enter(ByVal sender As Object, ByVal e As EventArgs)
		bGridAktiven = False
	End Sub

	Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As EventArgs)
		bGridAktiven = True
	End Sub

	''' <summary>
	''' Returns False once a grid editor field has been entered.
	''' </summary>
	Protected Overrides Function MozePreviewNavig() As Boolean
		If bGridAktiven Then
			Return False
		Else
			Return True
		End If
	End Function

	''' <summary>
	''' Returns False with a message when the division code is filled but the amount is zero or
	''' negative. A row with no division code passes unchecked.
	''' </summary>
	Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
		If txtSifDiv.Text.Trim() <> "" Then
			If TxtVoDec(txtIznos.Text) <= 0 Then
				Msg.Kazi("mora_vnes_poz_kolic")
				Return False
			End If
		End If

		Return True
	End Function

	Protected Overrides Sub DrugoLoad()
		lbltxtZbir.PostaviFormat(0, 2, 1000000000, bIznosFormat)
		ForsirajNajlevoNajgore()

		Dim wFontTekLab As New Font(fontTek, 10)
		Dim wFontTekNum As New Font(fontTekNum, 10)

		With lbltxtZadadeno
			.ReadOnly = True
			.TabStop = False
		End With
		lblZadadeno.Font = wFontTekLab

		With lbltxtZbir
			.ReadOnly = True
			.TabStop = False
		End With
		lblZbir.Font = wFontTekLab

		With lbltxtOstatok
			.ReadOnly = True
			.TabStop = False
		End With
		lblOstatok.Font = wFontTekLab

		lbltxtZadadeno.Text = bZadadenIznos.ToString(bIznosFormat)


		' Runs before the grid is filled. PopolniSoVlezniPodatoci recomputes after loading the
		' rows.
		PresmSumite()

		PopolniSoVlezniPodatoci()

		Me.Width = 1000

	End Sub

	''' <summary>
	''' Turns each input row into grid cell values and looks up the division and cost centre names.
	''' A zero quantity leaves both the amount and the percentage cells blank. Any exception is
	''' shown in a message box, and the grid is left as it was drawn so far.
	''' </summary>
	Private Sub PopolniSoVlezniPodatoci()
		Dim wBrStavki, i As Integer

		Try
			If bacDokRaspr Is Nothing Then
				Return
			End If

			lstStavki.PocniCrtanje()
			lstStavki.BrisiLista()

			' UBound of an empty array such as one from ReDim(-1) is -1, so the loop does not run.
			wBrStavki = UBound(bacDokRaspr)

			Dim wVrednostiPoRedica() As String
			Dim wKolicVr As Decimal
			Dim wKolic, wProc, wSifDiv, wSifTrosM, wBrMark, wImeD, wImeTM As String

			For i = 0 To wBrStavki
				wKolic = ""
				wKolicVr = 0
				If bacDokRaspr(i).Kolicina <> 0 Then
					wKolicVr = bacDokRaspr(i).Kolicina
					wKolic = wKolicVr.ToString()
				End If

				wProc = ""
				' The percentage is computed only when the total is non-zero, because NajdiProcDiv
				' divides by it.
				If wKolicVr <> 0 AndAlso bZadadenIznos <> 0 Then
					wProc = NajdiProcDiv(wKolicVr).ToString()
				End If

				wSifDiv = bacDokRaspr(i).Sifra_Div
				wImeD = BazaDivizii.DajIme(wSifDiv)

				wSifTrosM = bacDokRaspr(i).Sifra_TrosM
				wImeTM = BazaTrosokMesto.DajIme(wSifTrosM)

				wBrMark = bacDokRaspr(i).BrMarkica

				wVrednostiPoRedica = New String() {ObjVoStr(wBrMark), wSifDiv, wImeD, wSifTrosM, wImeTM, wProc, _
														  wKolic}

				lstStavki.DodajRedica(wVrednostiPoRedica)
			Next

			' Appends an empty row after the loaded ones for new input.
			lstStavki.DodajRedica()
			lstStavki.ZavrsiCrtanje()
			lstStavki.Pocni()
			PresmSumite()

		Catch ex As Exception
			MessageBox.Show(ex.Message)
		End Try

	End Sub


	''' <summary>
	''' Sums the amounts of grid rows (1-based) that have a division code and shows the sum and the
	''' remainder. Example: a total of 1000 with rows of 600 and 300 gives 900 distributed and 100
	''' remaining, shown on pink. The background turns green-yellow only at exactly zero.
	''' </summary>
	Private Sub PresmSumite()
		Dim i As Integer
		Dim wStavIznos, wOstatokIznos, wSumIznos As Decimal

		wSumIznos = 0

		For i = 1 To lstStavki.BrojNaRedici

			If lstStavki.Pole("sifdiv", i).Trim() <> "" Then

				wStavIznos = TxtVoDec(lstStavki.Pole("kolic", i))
				wSumIznos += wStavIznos

			End If
		Next

		lbltxtZbir.Text = wSumIznos.ToString()

		wOstatokIznos = bZadadenIznos - wSumIznos

		Dim wPom As NumTextBox
		wPom = lbltxtOstatok
		wPom.Text = wOstatokIznos.ToString(bIznosFormat)

		If wOstatokIznos = 0 Then
			wPom.BackColor = System.Drawing.Color.GreenYellow
		Else
			wPom.BackColor = System.Drawing.Color.Pink
		End If

	End Sub

	Protected Overrides Function TocnaVisina() As Integer
		Return 560
	End Function


	''' <summary>
	''' Confirmation path. It recomputes the totals and asks when the remainder is non-zero; a False
	''' answer returns focus to the division field and saves nothing.
	''' </summary>
	Protected Overrides Sub IzvrsiPrikaz()
		Dim i, j As Integer
		Dim wSifDiv As String

		Dim wTekRed As Integer = lstStavki.TekRed

		Dim wStavka As String = lstStavki.Pole("sifnac").Trim()
		Dim wOstatokIznos As Decimal
		PresmSumite()

		wOstatokIznos = TxtVoDec(lbltxtOstatok.Text)

		If wOstatokIznos <> 0 Then

			If Msg.Norrelor("ima-neraspr-iznos", DaNe.Ne, True) = False Then
				PocFocus()
				Return
			End If

		End If

		Dim wSifTM As String

		' Compares every pair of rows with a division code. Two rows with the same division and
		' cost centre stop confirmation and move to the first of the pair.
		For i = 1 To lstStavki.BrojNaRedici
			wSifDiv = lstStavki.Pole("sifdiv", i)

			wSifTM = lstStavki.Pole("siftm", i)

			If wSifDiv = "" Then
				Continue For
			End If
			For j = i + 1 To lstStavki.BrojNaRedici
				If wSifDiv = lstStavki.Pole("sifdiv", j) AndAlso wSifTM = lstStavki.Pole("siftm", j) Then
					Msg.Por("ima2istist", i.ToString + " i " + j.ToString)

					lstStavki.OdiNaRedicaKolona(i, "sifdiv")
					Return
				End If

			Next
		Next

		' The array is rebuilt before the form closes, so acDokRaspr holds the confirmed rows
		' afterwards.
		PotvrdiStavki()
		ProbajPotvrda()

	End Sub

	Private Sub ProbajPotvrda()
		Me.Close()
	End Sub

	Private Function txtSifDiv_Izlez() As Boolean
		Return True
	End Function


	''' <summary>
	''' Fills the amount only when the percentage changed since entry and is positive. Example:
	''' total 1000 and 25 % gives 250.00, rounded to two decimals.
	''' </summary>
	Private Function txtProcDiv_Izlez() As Boolean
		Dim ProcVal As Decimal

		ProcVal = TxtVoDec(txtProcDiv.Text)

		If ProcVal <> bBeseProcDiv Then
			If ProcVal > 0 AndAlso bZadadenIznos <> 0 Then
				txtIznos.Text = (System.Math.Round(bZadadenIznos * ProcVal / 100, 2)).ToString
			End If
		End If

		Return True
	End Function

	Private Function txtIznos_Izlez() As Boolean
		CistoPresmProcDiv(False)
		Return True

	End Function

	''' <summary>
	''' wForsPresm skips the changed-value test. PredloziOstatok uses it after setting bBeseIznos
	''' itself.
	''' </summary>
	Private Sub CistoPresmProcDiv(ByVal wForsPresm As Boolean)
		Dim IzVal As Decimal

		IzVal = TxtVoDec(txtIznos.Text)

		If wForsPresm OrElse IzVal <> bBeseIznos Then
			If bZadadenIznos <> 0 Then
				txtProcDiv.Text = NajdiProcDiv(IzVal).ToString
			End If
		End If

	End Sub

	''' <summary>
	''' Percentage of the total, rounded to two decimals. Example: 333.33 of 1000 gives 33.33.
	''' Callers must ensure bZadadenIznos is non-zero.
	''' </summary>
	Private Function NajdiProcDiv(ByVal wIznos As Decimal) As Decimal
		Return System.Math.Round(wIznos / bZadadenIznos * 100, 2)
	End Function

	Private Function txtProcDiv_Vlez() As Boolean

		' -- Vo Txt Focus

		bBeseProcDiv = TxtVoDec(txtProcDiv.Text)

		Return False

	End Function

	Private Function txtIznos_Vlez() As Boolean

		' -- Vo Txt Focus

		bBeseIznos = TxtVoDec(txtIznos.Text)

		Return False

	End Function

	Private Sub PocFocus()
		txtSifDiv.Focus()
	End Sub

	''' <summary>
	''' Keeps only rows with a division code and a non-zero amount and packs them from index 0.
	''' ReDim first sizes the array to BrojNaRedici+1 slots, and ReDim Preserve trims it to the last
	''' filled index. Example: with 5 grid rows of which 2 are valid, ii ends at 1 and two elements
	''' remain. With none valid, ii stays -1 and the array is empty.
	''' </summary>
	Private Function PotvrdiStavki() As Boolean
		Dim wBrSt, j As Integer
		Dim wSifraDiv, wSifraTrosM, wBrMarkica, wSifraAnalit As String
		Dim wKolic As Decimal

		wBrSt = lstStavki.BrojNaRedici
		' Ensures an empty array results when the grid has no rows.
		ReDim bacDokRaspr(-1)
		If wBrSt > 0 Then
			ReDim bacDokRaspr(wBrSt)
			Dim ii As Integer = -1
			For j = 0 To wBrSt - 1
				wSifraDiv = lstStavki.Pole("sifdiv", j + 1).Trim
				wKolic = TxtVoDec(lstStavki.Pole("kolic", j + 1))

				If wSifraDiv <> "" AndAlso wKolic <> 0 Then

					ii += 1

					wSifraTrosM = lstStavki.Pole("siftm", j + 1).Trim

					bacDokRaspr(ii).Sifra_Div = wSifraDiv
					bacDokRaspr(ii).Sifra_TrosM = wSifraTrosM

					bacDokRaspr(ii).Kolicina = wKolic

					wBrMarkica = lstStavki.Pole("brmarkica", j + 1).Trim

					bacDokRaspr(ii).BrMarkica = wBrMarkica
				End If
			Next
			ReDim Preserve bacDokRaspr(ii)
		End If

		Return True
	End Function

	Private Sub ProceduraNaPotvrda()
	End Sub

	Private Sub Preview_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
		' '*' anywhere on the form proposes the remainder for the current row, and the key is not
		' passed on.
		If e.KeyChar = "*" Then
			PredloziOstatok()
			e.Handled = True
		End If
	End Sub

	''' <summary>
	''' Fills the current row's amount with the total minus the amounts of all other rows that have
	''' a division code. Example: a total of 1000 with other rows summing 600 proposes 400.
	''' Exceptions here are silently ignored.
	''' </summary>
	Private Sub PredloziOstatok()
		Try
			Dim i, wTekRed As Integer
			Dim wSifraAnaliti As String
			Dim wStavIznos As Decimal
			Dim wSifraDiv As String

			Dim wOstatokIznos, wSumIznos As Decimal

			wSifraDiv = txtSifDiv.Text.Trim


			If wSifraDiv = "" Then
				Msg.Kazi("odberi-red-so-diviz")
				Return
			End If

			wTekRed = lstStavki.TekovnaRedica
			wSumIznos = 0
			With lstStavki
				For i = 1 To lstStavki.BrojNaRedici
					wSifraAnaliti = .Pole("sifdiv", i).Trim
					If i = wTekRed Then
						Continue For
					End If

					If wSifraAnaliti <> "" Then
						wStavIznos = TxtVoDec(lstStavki.Pole("kolic", i))
						wSumIznos += wStavIznos
					End If
				Next
			End With

			wOstatokIznos = bZadadenIznos - wSumIznos

			' The proposal is refused with a message when IstZnak returns False for the remainder
			' and the total.
			If IstZnak(wOstatokIznos, bZadadenIznos) = False Then
				Msg.Kazi("ist-znak-so-dok")
				Return
			End If
			txtIznos.Text = wOstatokIznos.ToString()
			' Records the new amount as the entry value so the amount field's exit handler does
			' not recalculate it again. The forced call below still updates the percentage.
			bBeseIznos = TxtVoDec(txtIznos.Text)

			CistoPresmProcDiv(True)

			' Moves to the division column of the next row after the proposal.
			lstStavki.OdiNaRedicaKolona(lstStavki.TekovnaRedica + 1, "sifdiv", True)


		Catch ex As Exception

		End Try

	End Sub

	Private Sub lstStavki_VoNovaRedica(ByVal KojaRedica As Integer) Handles lstStavki.VoNovaRedica

		PresmSumite()

	End Sub

	''' <summary>
	''' F2 and Escape both leave without confirming.
	''' </summary>
	Private Sub Preview_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
		If e.KeyCode = Windows.Forms.Keys.F2 OrElse e.KeyCode = Windows.Forms.Keys.Escape Then
			e.Handled = True
			IzleziBezPotvrda()
		ElseIf e.KeyCode = Windows.Forms.Keys.F3 Then
			ProceduraNaPotvrda()

		End If

	End Sub

	''' <summary>
	''' The flag is exposed through MozePotvrda for the caller.
	''' </summary>
	Protected Overrides Sub DodatnoBezPotvrda()
		bMozePotvrda = False
	End Sub


	''' <summary>
	''' Recomputes the totals after every validated amount edit, as it also does on each row change.
	''' </summary>
	Private Sub txtIznos_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIznos.Validated

		PresmSumite()

	End Sub

	''' <summary>
	''' True only when the org unit bSifra_OE loads and its TipMag, trimmed, is "V". It decides
	''' whether the brmarkica column is shown.
	''' </summary>
	Private Function DaliStocar() As Boolean
		Dim wOE As New BazaOrgEd

		If wOE.Podigni(bSifra_OE, PodigniOpcii.OVEcn) Then
			If wOE.TipMag.Trim = "V" Then
				Return True

			Else
				Return False

			End If
		End If

		Return False
	End Function

#Region "Propertiesi"

	Public ReadOnly Property ImaRezultat() As Boolean
		Get
			Return bImaRezultat
		End Get
	End Property

	Public ReadOnly Property MozePotvrda() As Boolean
		Get
			Return bMozePotvrda

		End Get
	End Property

	''' <summary>
	''' After confirmation this returns the array rebuilt by PotvrdiStavki; before that, the array
	''' given to the constructor.
	''' </summary>
	Public ReadOnly Property acDokRaspr() As BazaDokr.DokRasprStav()
		Get
			Return bacDokRaspr
		End Get
	End Property

#End Region


End Class		'  class NorrelorDokRasprGrid
