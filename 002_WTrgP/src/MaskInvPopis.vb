' Edits one record held in a BazaInvPopis object: a header with unit code, number and date, and an
' editable grid whose rows each carry a sales point, a customer, an object and a quantity. Header
' fields write their values into the object as each one validates. The grid goes the other way
' only at fixed points. The object's DodeliOdObj event rebuilds the grid from StavkiInvPopis, and
' the acceptance check (DrugoProveriAkc → ProveriStavki) reads the grid back into that array. Both
' directions use the shared Stavki buffer and depend on the grid's column order. Focus handlers
' keep bGridAktiven current so preview navigation is allowed only outside the grid.
Partial Public Class MaskInvPopis
	Inherits MaskOpst


	Private WithEvents lstLPopis As NasLstEd
	Private WithEvents MojInvPopis As BazaInvPopis
	''' <summary>
	''' True while a grid editor has focus (Pole_Enter1) and false in the header fields (Pole_Enter,
	''' Pole_Leave); MozePreviewNavig reads it.
	''' </summary>
	Private bGridAktiven As Boolean = False
	Private GreskaProv As New ErrorProvider
	Private lblSifOE As New Label
	Private lblImeOE As New Label
	Private lblDatum As New Label
	Private lblBrInvP As New Label
	Private WithEvents txtSifOE As New TugaSifra("OrgEd", 3, lblImeOE, GreskaProv)
	Private WithEvents txtDatum As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
	Private WithEvents txtBrInvP As New NumTextBox(True)
	Private txtImeKup As New OpstTextBox
	Private WithEvents txtSifKup As New TugaSifra("Komint", 6, txtImeKup, Nothing)
	Private txtImeObj As New OpstTextBox
	Private WithEvents txtSifObj As New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)
	Private txtImeMesto As New OpstTextBox
	Private WithEvents txtSifMesto As New TugaSifra("ProdMest", 6, txtImeMesto, Nothing, True)
	Private WithEvents txtPopis As New OpstTextBox
	Private grboxOsn As New GroupBox

	''' <summary>
	''' Scratch buffer shared by ProveriStavki (grid to object) and MojInvPopis_DodeliOdObj (object
	''' to grid).
	''' </summary>
	Dim Stavki() As BazaInvPopis.InvPopis
	Dim sPoraka As String = ""
	Dim brojInvP As Integer
	Dim bImaDaOdisNaLin As Integer = 0

	Public Sub New(ByVal LokObj As BazaInvPopis, ByVal AktMoznost As String)
		MyBase.New(LokObj, True, AktMoznost)
		InitializeComponent()
		' The typed WithEvents reference is what connects MojInvPopis_DodeliOdObj to the object's
		' event.
		MojInvPopis = LokObj
	End Sub

	''' <summary>
	''' The grid columns are declared in the same order that MojInvPopis_DodeliOdObj fills sRed(0)
	''' to sRed(6), so reordering one requires reordering the other.
	''' </summary>
	Protected Overrides Sub NacrtajEkran()
		Dim FontTekNum As New Drawing.Font(TekProm.fontTekNum, 10)
		Dim FontTekst As New Drawing.Font(TekProm.fontTek, 10)
		GreskaProv.ContainerControl = CType(Me, ContainerControl)


		OpstiPodatociForma("meni-lpopis", 570, TekProm.fontTekNum, 9)
		SetirajParamForma(TekProm.TipoviMaski.Gusta)

		NovGroup(grboxOsn)
		DodPoleOpis("p-OE", 3, lblSifOE, txtSifOE, lblImeOE, 30)
		DodPole("br-invP", 5, lblBrInvP, txtBrInvP)
		DodPole("m-datpopis", 8, lblDatum, txtDatum)
		ZavrsiGroup(624)


		NovBezGroup()
		lstLPopis = New NasLstEd("lpop", 12, 120, 900, 370, Nothing, True, FontTekNum, FontTekst)
		lstLPopis.MozeBrisenjeRed = True
		With lstLPopis
			.PocniCrtanje()
			' Leaving this column runs txtSifMestoObj_Izlez, which can prefill the customer and
			' object columns of the same row.
			.DodajKolona("sifMesto", modPrv.resTek.GetStrRob("sif-mesto"), txtSifMesto, 80, False, AddressOf Me.txtSifMestoObj_Izlez)
			.DodajKolona("imeMesto", modPrv.resTek.GetStrRob("m-mesto"), txtImeMesto, 170, True, Nothing)
			.DodajKolona("sifKup", modPrv.resTek.GetStrRob("m-sifkup"), txtSifKup, 90, False, Nothing)
			.DodajKolona("imeKup", modPrv.resTek.GetStrRob("m-imekup"), txtImeKup, 180, True, Nothing)
			' Leaving this column runs txtSifObj_Izlez; a False result from it rejects the entered
			' code.
			.DodajKolona("sifObj", modPrv.resTek.GetStrRob("sif-obj"), txtSifObj, 80, False, AddressOf Me.txtSifObj_Izlez)
			.DodajKolona("imeObj", modPrv.resTek.GetStrRob("m-obj"), txtImeObj, 180, True, Nothing)
			.DodajKolona("popis", modPrv.resTek.GetStrRob("p-kolicina"), txtPopis, 80, False, Nothing)
			' Starts the grid with one empty row for entry.
			.DodajRedica()
			.ZavrsiCrtanje()
			.PostaviCallBackRutini(AddressOf Me.OdiVoNovRed)

			DodajHandleri()

			.Pocni()
		End With

		' The column editors are added to the form alongside the grid itself.
		Me.Controls.AddRange(New System.Windows.Forms.Control() {lstLPopis, txtSifMesto, txtImeMesto, txtSifKup, txtImeKup, txtSifObj, txtImeObj, txtPopis})
		txtSifOE.DelOdKluc = True
		txtBrInvP.DelOdKluc = True
	End Sub

	Private Sub DodajHandleri()
		AddHandler txtSifOE.Enter, AddressOf Pole_Enter
		AddHandler txtDatum.Enter, AddressOf Pole_Enter

		AddHandler txtBrInvP.Enter, AddressOf Pole_Enter
		AddHandler txtBrInvP.Leave, AddressOf Pole_Leave

		AddHandler txtSifKup.Enter, AddressOf Pole_Enter1
		AddHandler txtSifObj.Enter, AddressOf Pole_Enter1
		AddHandler txtSifMesto.Enter, AddressOf Pole_Enter1

		AddHandler txtPopis.Enter, AddressOf Pole_Enter1

	End Sub
	''' <summary>
	''' Attached only to txtBrInvP. Once unit and number are known, the stored date for that pair is
	''' loaded and focus moves to the date field.
	''' </summary>
	Private Sub Pole_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
		bGridAktiven = False
		txtDatum.Value = BazaInvPopis.NajdiDatum(Konv.TxtVoInt(txtSifOE.Text), Konv.TxtVoInt(txtBrInvP.Text), modPrv.cn, False)
		ActiveControl = txtDatum
	End Sub

	Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
		bGridAktiven = False
	End Sub

	Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
		bGridAktiven = True
	End Sub
	''' <summary>
	''' Moving to a new grid row is never refused.
	''' </summary>
	Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
		Return True
	End Function

	Protected Overrides Sub DrugoLoad()
		ActiveControl = txtSifOE
		' The grid starts at x 12 and is 900 wide, so it ends at 912; a width of 930 keeps it
		' inside the form.
		Width = 930
	End Sub
	Protected Overrides Function DrugoProveriAkc() As Boolean
		Dim bRes As Boolean
		bRes = ProveriStavki()
		Return bRes
	End Function

	''' <summary>
	''' Grid rows are addressed 1-based through Pole(name, i + 1). Returning False stops acceptance
	''' at the first row that has only one of the two codes. When the grid reports no rows, Stavki
	''' is emptied but MojInvPopis.StavkiInvPopis is not reassigned.
	''' </summary>
	Private Function ProveriStavki() As Boolean
		Dim brojRedici As Integer = lstLPopis.BrojNaRedici
		Dim i, j As Integer

		GreskaProv.SetError(lstLPopis, "")
		modPrv.oForm.staPrv.Panels(0).Text = ""

		ReDim Stavki(-1)
		If brojRedici > 0 Then
			' One slot more than the row count; the ReDim Preserve below trims it to the rows
			' actually kept.
			ReDim Stavki(brojRedici)

			j = -1
			For i = 0 To brojRedici - 1

				' Rows with both the sales point code and the customer code blank are skipped; a row
				' with only one of them is refused with a message.
				If (lstLPopis.Pole("SifMesto", i + 1).Trim <> "" Or lstLPopis.Pole("SifKup", i + 1).Trim <> "") Then
					Dim sSifKup As String = lstLPopis.Pole("sifKup", i + 1).Trim
					Dim sSifMesto As String = lstLPopis.Pole("sifMesto", i + 1).Trim

					If sSifKup = "" AndAlso sSifMesto <> "" Then
						' The message carries the 1-based row number, for example "# 3" for the
						' third row.
						Msg.Por("VnKomint", "# " & (i + 1).ToString)
						Return False
					End If
					If sSifKup <> "" AndAlso sSifMesto = "" Then
						Msg.Por("VnProdMest", "# " & (i + 1).ToString)
						Return False
					End If

					If sSifKup <> "" Then
						j = j + 1
						Stavki(j).sifraKup = sSifKup
						Stavki(j).imeKup = lstLPopis.Pole("imeKup", i + 1).Trim
						Stavki(j).sifraObj = lstLPopis.Pole("sifObj", i + 1)

						Stavki(j).imeObj = lstLPopis.Pole("imeObj", i + 1)


						' The sales point code is stored as an integer and the quantity as a
						' decimal; the other fields stay as text.
						Stavki(j).sifraMesto = Konv.TxtVoInt(sSifMesto)
						Stavki(j).imeMesto = lstLPopis.Pole("imeMesto", i + 1)
						Stavki(j).popis = Konv.TxtVoDec(lstLPopis.Pole("popis", i + 1))

					End If

				End If

			Next i

			' j is the index of the last kept row. With 5 rows where only rows 2 and 4 are filled,
			' Stavki(5) has 6 slots, j ends at 1 and two items remain; if none is kept, j = -1
			' gives an empty array.
			ReDim Preserve Stavki(j)
			MojInvPopis.StavkiInvPopis = Stavki
		End If
		Return True
	End Function

	Protected Overrides Sub OdPocetok()
		MojInvPopis.Odnovo()
		MojInvPopis_DodeliOdObj()
		If txtSifOE.Visible And txtSifOE.Enabled Then
			ActiveControl = txtSifOE
		End If
	End Sub

	''' <summary>
	''' Copies the object's items into Stavki, then rebuilds the grid row by row and appends one
	''' blank row for new entry. Focus is left where it was.
	''' </summary>
	Private Sub MojInvPopis_DodeliOdObj() Handles MojInvPopis.DodeliOdObj
		Dim iPop As Integer
		txtBrInvP.Text = Konv.IntVoStr(MojInvPopis.BrojInvP)
		With MojInvPopis
			' For an empty StavkiInvPopis, high is -1, so Stavki becomes empty, nothing is copied,
			' and the loop below does not run.
			Dim high As Integer = UBound(.StavkiInvPopis)

			ReDim Stavki(high) 'dim for records
			brojInvP = .BrojInvP
			Array.Copy(.StavkiInvPopis, Stavki, high + 1)
		End With
		lstLPopis.PocniCrtanje()
		lstLPopis.BrisiLista()
		For iPop = 0 To UBound(Stavki)
			Dim sRed(6) As String
			sRed(0) = Stavki(iPop).sifraMesto.ToString
			sRed(1) = Stavki(iPop).imeMesto
			sRed(2) = Stavki(iPop).sifraKup
			sRed(3) = Stavki(iPop).imeKup
			sRed(4) = Stavki(iPop).sifraObj.ToString
			sRed(5) = Stavki(iPop).imeObj.ToString
			sRed(6) = Stavki(iPop).popis.ToString
			lstLPopis.DodajRedica(sRed)
		Next iPop
		lstLPopis.DodajRedica()

		lstLPopis.ZavrsiCrtanjeBezFokus()
		lstLPopis.PocniBezFokus()


	End Sub

	''' <summary>
	''' Navigation buttons are off, and preview is on.
	''' </summary>
	Protected Overrides Function MozeKopceNavig() As Boolean
		Return False
	End Function
	Protected Overrides Function MozeKopcePregled() As Boolean
		Return True
	End Function

	Protected Overrides Function MozePreviewNavig() As Boolean
		' While a grid editor is focused, preview navigation is refused.
		If bGridAktiven Then
			Return False
		Else
			Return True
		End If
	End Function
	''' <summary>
	''' Each Validated handler pushes its field into the object; txtBrInvP_Enter relies on Sifra_OE
	''' set here.
	''' </summary>
	Private Sub txtSifOE_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOE.Validated
		MojInvPopis.Sifra_OE = Konv.TxtVoInt(txtSifOE.Text)
	End Sub

	Private Sub txtDatum_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum.Validated
		MojInvPopis.Datum = txtDatum.Value
	End Sub

	Private Sub txtBrInvP_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrInvP.Validated
		MojInvPopis.BrojInvP = Konv.ObjVoInt(txtBrInvP.Text)
	End Sub


	''' <summary>
	''' F12 opens a selection dialog for the current customer code. If the returned code contains a
	''' space after its first character, only the text after that space is kept, so "12 45" becomes
	''' "45".
	''' </summary>
	Private Sub txtSifObj_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSifObj.KeyDown
		If e.KeyCode = Keys.F12 Then 'F12
			Dim pom As New frmMatic("KOBJEKTI", txtSifKup.Text, "S")
			pom.ShowDialog()
			Dim s, sSif As String
			sSif = pom.Odbrano
			s = pom.Ime
			pom.Dispose()
			If sSif <> "" Then
				Dim ind As Integer
				ind = sSif.IndexOf(" ")
				If ind > 0 Then
					sSif = sSif.Substring(ind + 1) 'make sure only Sifra is sent 
				End If
				txtSifObj.Text = sSif.Trim
				txtImeObj.Text = s
			End If
		End If
	End Sub
	''' <summary>
	''' With a non-empty code whose numeric value is below 32768, the object is looked up for the
	''' current customer. On success the name is filled in, keeping the existing name if the found
	''' one is blank. On failure both fields are cleared and False is returned. An empty code, or
	''' one such as 40000, just clears the name and is accepted.
	''' </summary>
	Private Function txtSifObj_Izlez() As Boolean
		Dim bRes As Boolean
		Dim g As Greski

		Dim kObj As New BazaKObj

		If txtSifObj.Text <> "" And Konv.ObjVoInt(txtSifObj.Text) < 32768 Then
			bRes = kObj.Podigni(txtSifKup.Text, txtSifObj.Text, PodigniOpcii.Postoecki, g)
			If bRes Then
				If kObj.ImeObj <> "" Then txtImeObj.Text = kObj.ImeObj
				Return True
			Else
				txtSifObj.Clear()
				txtImeObj.Clear()
				Return False
			End If
		Else
			txtImeObj.Clear()
			Return True
		End If
	End Function
	''' <summary>
	''' Runs only when the customer column is still empty and a sales point code was typed. The
	''' customer and object codes are then taken from the loaded sales point. It always returns
	''' True, so leaving the column is never blocked.
	''' </summary>
	Private Function txtSifMestoObj_Izlez() As Boolean
		Dim bRes As Boolean
		Dim g As Greski

		If txtSifKup.Text = "" AndAlso txtSifMesto.Text.Trim <> "" Then
			Dim PM As New BazaProdMest
			bRes = PM.Podigni(txtSifMesto.Text, PodigniOpcii.Postoecki, g)
			If bRes Then
				txtSifKup.Text = PM.Sifra_Kup
				txtSifObj.Text = PM.Sifra_Obj
			End If
		End If

		Return True
	End Function


	Private Sub txtPopis_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPopis.Enter
		' An empty quantity becomes "1" on entry.
		If txtPopis.Text = "" Then txtPopis.Text = "1"
	End Sub
	''' <summary>
	''' Entry into this field replaces its text with the next free number for the current unit,
	''' unless a record loaded from the database is shown: it keeps its number. The unit comes from
	''' the record, which txtSifOE_Validated updates, so the unit must be validated first.
	''' </summary>
	Private Sub txtBrInvP_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrInvP.Enter
		If MojInvPopis.SostObj <> SostDataObj.DefiniranOdBaza Then
			txtBrInvP.Text = Konv.IntVoStr(BazaInvPopis.SledenBroj(MojInvPopis.Sifra_OE, modPrv.cn, False))
		End If
	End Sub

	Protected Overrides Sub PecatiTekObjekt()
		' PecatiTekObjekt and CistPregled pass the same unit and number text and differ only in
		' the first argument, "P" or "E".
		IzvPopis.PregPopInventar("P", txtSifOE.Text, txtBrInvP.Text)
	End Sub
	Protected Overrides Sub CistPregled()
		IzvPopis.PregPopInventar("E", txtSifOE.Text, txtBrInvP.Text)
	End Sub

	Protected Overrides Function DefMeniLevo() As String()
		Return New String() {"a-tipprodmesto", "a-prodmest", "a-vnes_prodmest", "a-kart_prodmest", "a-pecdok_prodmest", "a-preg_prodmest"}
	End Function

End Class
