''' <summary>
''' Provides a data-entry form that edits one document object (MojRabPoOperReal): header fields for
''' org unit, document number, date and year, plus an editable grid of line items. bMaskTip picks
''' one of two layouts. In Real mode the worker and machines are header fields shared by every row,
''' and each row has its own date. In the other layout the worker and machines are entered per row,
''' and the header date applies to every row. Loading runs through the object's DodeliOdObj event,
''' which refills the header and grid from the object's item array. Saving runs through
''' DrugoProveriAkc, which rebuilds the items from the grid and hands them back; row changes are
''' checked by OdiVoNovRed against a hidden capacity column and a stored-procedure price.
''' </summary>
Public Class MaskRabPoOperReal

	''' <summary>
	''' True while a grid cell editor has focus and False while a header field has focus;
	''' MozePreviewNavig reads it to switch preview navigation off during grid editing.
	''' </summary>
	Private bGridAktiven As Boolean = False
	''' <summary>
	''' Every layout branch compares against Real, so any value other than Real gets the per-row
	''' worker/machine layout.
	''' </summary>
	Private bMaskTip As Integer = AktMaskRabPoOperReal.Planiran
	''' <summary>
	''' Document keys passed to the constructor. When both are above zero, DrugoLoad preselects that
	''' document and txtBrDok_Enter stops proposing a new number; OdPocetok resets both to zero.
	''' </summary>
	Private bSifra_OE As Integer = 0
	Private bBroj_Dok As Integer = 0

	''' <summary>
	''' Working copy of the line items: copied from the object on load and rebuilt from the grid in
	''' ProveriStavki before being assigned back.
	''' </summary>
	Private Stavki() As BazaRabPoOperReal.RabPoOperStavReal
	Private WithEvents MojRabPoOperReal As BazaRabPoOperReal

	Private sPoraka As String = ""
	Private brojInvP As Integer
	Private bImaDaOdisNaLin As Integer = 0
	'Metodi
	Public Sub New(ByVal LokObj As BazaRabPoOperReal, ByVal AktMoznost As String, ByVal MaskTip As Integer, ByVal wSifra_Oe As Integer, ByVal wBroj_Dok As Integer)
		MyBase.New(LokObj, True, AktMoznost)
		InitializeComponent()
		' The field is declared WithEvents, so this assignment is what connects
		' MojRabPoOperReal_DodeliOdObj to this object's event.
		MojRabPoOperReal = LokObj
		bMaskTip = MaskTip
		bSifra_OE = wSifra_Oe
		bBroj_Dok = wBroj_Dok
	End Sub
	''' <summary>
	''' The column keys registered here ("trosokmesto", "operac", "kolicina", "kontrolkolic" and so
	''' on) are the names OdiVoNovRed, ProveriStavki and the phase checks later read through Pole.
	''' The column order must match the RedicaNizal arrays built in MojRabPoOperReal_DodeliOdObj: 13
	''' values in Real mode and 18 in the other layout.
	''' </summary>
	Protected Overrides Sub NacrtajEkran()
		Dim FontNum As New Font(TekProm.fontTekNum, 10)
		Dim FontTxt As New Font(TekProm.fontTek, 10)
		GreskaProv.ContainerControl = Me
		OpstiPodatociForma("meni-lpopis", 570, TekProm.fontTekNum, 9)
		SetirajParamForma(TekProm.TipoviMaski.Gusta)
		NovGroup(grboxOsn)
		DodPoleOpis("m-oe", 4, lblOrgEd, txtSifOE, lblImeOE, 30)
		DodPole("m-brdok-kratok", 6, lblBrDok, txtBrDok)
		DodPole("datum-real", 8, lblDatum_Real, txtDatum)
		DodPoleDesno("m-godina", 4, lblDelovGod, txtDelovGod)
		' In Real mode these three codes are entered once and copied into every item when saving.
		If bMaskTip = AktMaskRabPoOperReal.Real Then
			DodPoleOpis("rabotnik", 4, lblRabotnik, txtRabotnik, lblImeRabotnik, 30)
			DodPoleOpis("masina", 6, lblMasina, txtMasina, lblImeMasina, 30)
			DodPoleOpis("ime-mas-prikl", 6, lblPriklMasina, txtPriklMasina, lblImePriklMasina, 30)
		End If
		ZavrsiGroup(600)
		NovBezGroup()
		Dim MaxSirGrid As Integer = 400
		' The per-row layout has six extra columns, so it gets a wider grid.
		If bMaskTip = AktMaskRabPoOperReal.Planiran Then MaxSirGrid = 600
		lstStavReal = New NasLstEd("lstStavReal", 20, grboxOsn.Bottom + 15, _
				MaxSirGrid, 320, Nothing, True, FontNum, FontTxt)
		lstStavReal.MozeBrisenjeRed = True

		With lstStavReal
			.PocniCrtanje()
			If bMaskTip = AktMaskRabPoOperReal.Real Then
				.DodajKolona("Datum_Realiz", resTek.GetStrRob("datum-real"), txtDatum_Realiz, 100)
				' ProveriTrosMesto, txtOperacija_Izlez and ProveriPodOperacija are attached as the
				' check routines for their code columns.
				.DodajKolona("trosokmesto", resTek.GetStrRob("p-sif-prik"), txtTrosokMesto, 60, , AddressOf ProveriTrosMesto)
				.DodajKolona("imetrosok", resTek.GetStrRob("kat-parcela"), txtImeTrosokMesto, 150, True)
				.DodajKolona("divizii", resTek.GetStrRob("p-sif-prik"), txtDivizii, 60)
				.DodajKolona("imedivizii", AltIm.NajdiOpcImeMaskaCist("p-divizija"), txtImeDivizii, 150, True)
				.DodajKolona("operac", resTek.GetStrRob("p-sif-prik"), txtOperac, 60, , AddressOf txtOperacija_Izlez)
				.DodajKolona("imeoperac", resTek.GetStrRob("operacija"), txtImeOperac, 150, True)
				.DodajKolona("podoperac", resTek.GetStrRob("p-sif-prik"), txtPodOperac, 55, , AddressOf ProveriPodOperacija)
				.DodajKolona("imepodoperac", resTek.GetStrRob("podoperacija"), txtImePodOperac, 100, True)
				.DodajKolona("uslovi", resTek.GetStrRob("uslovi"), txtUslovi, 60)
				.DodajKolona("rabcasovi", resTek.GetStrRob("p-casovi"), txtRabCasovi, 60)
				.DodajKolona("kolicina", resTek.GetStrRob("p-kolicina"), txtIzvrsenaKolicina, 70)
				' Zero width keeps this column hidden. It holds the quantity ceiling that
				' OdiVoNovRed enforces, filled from txtKontrolKolic when a cost place is left or
				' from each item's Kapacitet on load.
				.DodajKolona("kontrolkolic", "", txtKontrolKolic, 0, True)
			Else
				.DodajKolona("txtRab", resTek.GetStrRob("p-sif-prik"), txtRab, 55)
				.DodajKolona("txtImeRab", resTek.GetStrRob("rabotnik"), txtImeRab, 100, True)
				.DodajKolona("txtMas", resTek.GetStrRob("p-sif-prik"), txtMas, 55)
				.DodajKolona("txtImeMas", resTek.GetStrRob("masina"), txtImeMas, 100, True)
				.DodajKolona("txtPrikMas", resTek.GetStrRob("p-sif-prik"), txtPrikMas, 55)
				.DodajKolona("txtImePrikMas", resTek.GetStrRob("ime-mas-prikl"), txtImePrikMas, 100, True)
				.DodajKolona("trosokmesto", resTek.GetStrRob("p-sif-prik"), txtTrosokMesto, 55, , AddressOf ProveriTrosMesto)
				.DodajKolona("imetrosok", resTek.GetStrRob("kat-parcela"), txtImeTrosokMesto, 100, True)
				.DodajKolona("divizii", resTek.GetStrRob("p-sif-prik"), txtDivizii, 50)
				.DodajKolona("imedivizii", AltIm.NajdiOpcImeMaskaCist("p-divizija"), txtImeDivizii, 100, True)
				.DodajKolona("operac", resTek.GetStrRob("p-sif-prik"), txtOperac, 50, , AddressOf txtOperacija_Izlez)
				.DodajKolona("imeoperac", resTek.GetStrRob("operacija"), txtImeOperac, 100, True)
				.DodajKolona("podoperac", resTek.GetStrRob("p-sif-prik"), txtPodOperac, 50, , AddressOf ProveriPodOperacija)
				.DodajKolona("imepodoperac", resTek.GetStrRob("podoperacija"), txtImePodOperac, 100, True)
				.DodajKolona("uslovi", resTek.GetStrRob("uslovi"), txtUslovi, 60)
				.DodajKolona("rabcasovi", resTek.GetStrRob("p-casovi"), txtRabCasovi, 55)
				.DodajKolona("kolicina", resTek.GetStrRob("p-kolicina"), txtIzvrsenaKolicina, 70)
				.DodajKolona("kontrolkolic", "", txtKontrolKolic, 0, True)
			End If
			.DodajRedica()
			.ZavrsiCrtanje()

			' OdiVoNovRed is given to the grid as its row callback; it returns False after
			' reporting a quantity or price problem.
			.PostaviCallBackRutini(AddressOf OdiVoNovRed)
			Call DodajHandleri()
			.Pocni()
		End With
		' The cell editors are added to the form's own controls, and each mode adds exactly the
		' editors bound to its columns.
		If bMaskTip = AktMaskRabPoOperReal.Real Then
			Controls.AddRange(New Control() {lstStavReal, txtDatum_Realiz, txtDatum_Realiz.DatumBox, _
				txtTrosokMesto, txtImeTrosokMesto, txtDivizii, txtImeDivizii, txtOperac, txtImeOperac, txtPodOperac, txtImePodOperac, _
				txtUslovi, txtRabCasovi, txtIzvrsenaKolicina, txtKontrolKolic})
		Else
			Controls.AddRange(New Control() {lstStavReal, txtRab, txtImeRab, txtMas, txtImeMas, txtPrikMas, txtImePrikMas, _
				txtTrosokMesto, txtImeTrosokMesto, txtDivizii, txtImeDivizii, txtOperac, txtImeOperac, txtPodOperac, txtImePodOperac, _
				txtUslovi, txtRabCasovi, txtIzvrsenaKolicina, txtKontrolKolic})
		End If
		DodLabelaMe("uslovi-opis", lblLegenda)

		lblResSrabKolic.Text = resTek.GetStrRob("izvrsena-kolic")
		lblResSrabKolic.Location = New Point(lstStavReal.Left + 25, lstStavReal.Bottom + 15)
		lblResSrabKolic.AutoSize = True
		' The value label is placed to the right of the caption after AutoSize has given the
		' caption its width, so the 40-pixel gap holds for any caption length.
		lblSrabKolic.Location = New Point(lstStavReal.Left + 40 + lblResSrabKolic.Width, lstStavReal.Bottom + 15)
		lblSrabKolic.Size = New Size(75, 17)
		lblSrabKolic.BorderStyle = BorderStyle.FixedSingle
		lblSrabKolic.BackColor = SystemColors.Control
		Controls.Add(lblResSrabKolic)
		Controls.Add(lblSrabKolic)
		' Org unit and document number are marked as part of the key.
		txtSifOE.DelOdKluc = True
		txtBrDok.DelOdKluc = True
	End Sub
	''' <summary>
	''' Header fields clear bGridAktiven and grid editors set it, so focus alone decides whether
	''' preview navigation is allowed.
	''' </summary>
	Private Sub DodajHandleri()
		AddHandler txtSifOE.Enter, AddressOf Pole_Enter
		AddHandler txtBrDok.Enter, AddressOf Pole_Enter
		AddHandler txtDatum.Enter, AddressOf Pole_Enter
		AddHandler txtRabotnik.Enter, AddressOf Pole_Enter
		AddHandler txtDatum.Enter, AddressOf Pole_Enter
		AddHandler txtMasina.Enter, AddressOf Pole_Enter
		AddHandler txtPriklMasina.Enter, AddressOf Pole_Enter

		AddHandler txtDatum_Realiz.Enter, AddressOf Pole_Enter1
		AddHandler txtTrosokMesto.Enter, AddressOf Pole_Enter1
		AddHandler txtDivizii.Enter, AddressOf Pole_Enter1
		AddHandler txtOperac.Enter, AddressOf Pole_Enter1
		AddHandler txtImeOperac.Enter, AddressOf Pole_Enter1
		AddHandler txtRabCasovi.Enter, AddressOf Pole_Enter1
		AddHandler txtIzvrsenaKolicina.Enter, AddressOf Pole_Enter1
		AddHandler txtRab.Enter, AddressOf Pole_Enter1
		AddHandler txtMas.Enter, AddressOf Pole_Enter1
		AddHandler txtPrikMas.Enter, AddressOf Pole_Enter1
	End Sub
	Private Sub Pole_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
		bGridAktiven = False
	End Sub
	Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
		bGridAktiven = False
	End Sub
	Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
		bGridAktiven = True
	End Sub
	''' <summary>
	''' Row check. The first test caps the entered quantity at the hidden control value: with
	''' quantity 12 and control 10, the user is told 10, the editor is reset to 10 and False is
	''' returned. The second test applies only when the row has an operation. It prices the row with
	''' DajCena, taking the worker and machines from the header in Real mode and from the row
	''' otherwise. A zero price returns False unless the confirmation call returns True.
	''' </summary>
	Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
		Dim casovi As Decimal = Konv.ObjVoDec(lstStavReal.Pole("kolicina", OdRed))
		Dim kontrol As Decimal = Konv.ObjVoDec(lstStavReal.Pole("kontrolkolic", OdRed))
		If casovi > kontrol Then
			Msg.Por("kolic-treba-max", Konv.ObjVoStr(kontrol))
			txtIzvrsenaKolicina.Text = Konv.ObjVoStr(kontrol)
			Return False
		End If
		If Konv.ObjVoStr(lstStavReal.Pole("operac", OdRed)).Trim <> "" AndAlso _
			DajCena(lstStavReal.Pole("operac", OdRed), lstStavReal.Pole("podoperac", OdRed), _
				If(bMaskTip = AktMaskRabPoOperReal.Real, txtMasina.Text, lstStavReal.Pole("txtMas", OdRed)), If(bMaskTip = AktMaskRabPoOperReal.Real, txtPriklMasina.Text, lstStavReal.Pole("txtPrikMas", OdRed)), _
				If(bMaskTip = AktMaskRabPoOperReal.Real, txtRabotnik.Text, lstStavReal.Pole("txtRab", OdRed)), lstStavReal.Pole("uslovi", OdRed)) = 0 AndAlso _
			Not Msg.Norrelor("tek-red-nula-cena", DaNe.Ne) Then _
			Return False
		Return True
	End Function
	''' <summary>
	''' Opens at the screen origin with focus on the org unit. The per-row layout widens the form by
	''' 210 and turns the left menu off; MyBase_Closing turns it back on.
	''' </summary>
	Protected Overrides Sub DrugoLoad()
		StartPosition = FormStartPosition.Manual
		Location = New Point(0, 0)
		ActiveControl = txtSifOE
		Width = 1125
		Height = Height + 40
		lblLegenda.Top = lstStavReal.Bottom + 10
		lblLegenda.Left = 800
		lblLegenda.Text = resTek.GetStrRob("uslovi") & ": " & lblLegenda.Text
		If bMaskTip <> AktMaskRabPoOperReal.Real Then
			Width = Width + 210
			MeniLevo.DeaktLevo()
		End If
		' Both preset keys must be positive before they are pushed into the object.
		If bSifra_OE > 0 AndAlso bBroj_Dok > 0 Then
			MojRabPoOperReal.Sifra_OE = Konv.ObjVoStr(bSifra_OE) : MojRabPoOperReal.Broj_Dok = Konv.ObjVoStr(bBroj_Dok)
		End If
	End Sub
	Protected Overrides Function DrugoProveriAkc() As Boolean
		Dim ima As Boolean
		ima = ProveriStavki()
		Return ima
	End Function
	''' <summary>
	''' Collects the grid into Stavki, keeping only rows whose cost place is filled; grid rows are
	''' addressed 1-based, hence staobr + 1. The array is first sized to brstavki + 1 slots and then
	''' trimmed to indst. For example, with 5 rows where rows 2 and 4 have no cost place, indst ends
	''' at 2 and three items remain, numbered 1, 3 and 5 in RbrPozicReal. With no filled rows, indst
	''' stays -1 and the array becomes empty. With zero grid rows, the object's items are left
	''' untouched. The function always returns True.
	''' </summary>
	Private Function ProveriStavki() As Boolean
		Dim brstavki As Integer = lstStavReal.BrojNaRedici
		Dim staobr, indst As Integer
		GreskaProv.SetError(lstStavReal, "")
		oForm.staPrv.Panels(0).Text = ""
		If brstavki > 0 Then
			ReDim Stavki(brstavki)
			indst = -1
			For staobr = 0 To brstavki - 1
				If lstStavReal.Pole("trosokmesto", staobr + 1).Trim <> "" Then
					indst = indst + 1
					' Header values are repeated on every item.
					Stavki(indst).Sifra_OE = Konv.ObjVoStr(txtSifOE.Text)
					Stavki(indst).Broj_Dok = Konv.ObjVoStr(txtBrDok.Text)
					If bMaskTip = AktMaskRabPoOperReal.Real Then
						Stavki(indst).Sifra_Mas = txtMasina.Text.Trim : Stavki(indst).Sifra_Mas_Prikl = txtPriklMasina.Text.Trim : Stavki(indst).Sifra_Rab = txtRabotnik.Text.Trim
						Stavki(indst).Datum_Realiz = Konv.ObjVoDate(lstStavReal.Pole("Datum_Realiz", staobr + 1))
					Else
						Stavki(indst).Sifra_Mas = Konv.ObjVoStr(lstStavReal.Pole("txtMas", staobr + 1)) : Stavki(indst).Sifra_Mas_Prikl = Konv.ObjVoStr(lstStavReal.Pole("txtPrikMas", staobr + 1)) : Stavki(indst).Sifra_Rab = Konv.ObjVoStr(lstStavReal.Pole("txtRab", staobr + 1))
						Stavki(indst).Datum_Realiz = txtDatum.Value
					End If
					Stavki(indst).RbrPozicReal = Konv.ObjVoStr(staobr + 1) : Stavki(indst).Sifra_TrosM = Konv.ObjVoStr(lstStavReal.Pole("trosokmesto", staobr + 1))
					Stavki(indst).Sifra_Div = Konv.ObjVoStr(lstStavReal.Pole("divizii", staobr + 1)) : Stavki(indst).Sif_Oper = Konv.ObjVoStr(lstStavReal.Pole("operac", staobr + 1))
					Stavki(indst).RabCasovi = Konv.ObjVoDec(lstStavReal.Pole("rabcasovi", staobr + 1))
					Stavki(indst).IzvrsenaKolicina = Konv.ObjVoDec(lstStavReal.Pole("kolicina", staobr + 1))
					Stavki(indst).Uslovi = Konv.ObjVoStr(lstStavReal.Pole("uslovi", staobr + 1))
					Stavki(indst).Sif_PodOper = Konv.ObjVoStr(lstStavReal.Pole("podoperac", staobr + 1))
					' The unit price is recomputed on every save from the item's own codes, so it
					' follows the current header or row values.
					Stavki(indst).EdCena = DajCena(lstStavReal.Pole("operac", staobr + 1), lstStavReal.Pole("podoperac", staobr + 1), _
																	Stavki(indst).Sifra_Mas, Stavki(indst).Sifra_Mas_Prikl, _
																	Stavki(indst).Sifra_Rab, lstStavReal.Pole("uslovi", staobr + 1))
				End If
			Next
			ReDim Preserve Stavki(indst)
			MojRabPoOperReal.Stavki_RabPoOperStavReal = Stavki
		End If
		Return True
	End Function
	''' <summary>
	''' Calls sp_DajCenaNormPresmTros on the shared connection cn. Operation, sub-operation and
	''' worker are sent as integers, and the machine codes as strings. It returns CenaIzvrsenaKolic
	''' from the first result row. It returns 0 when there is no row, when the value is NULL, or
	''' when anything throws, so callers cannot tell a failure from a real zero price.
	''' </summary>
	Public Shared Function DajCena(ByVal Sif_Oper As String, ByVal Sif_PodOper As String, ByVal Sifra_Mas As String, ByVal Sifra_MasPrikl As String, ByVal Sifra_Rab As String, ByVal Uslovi As String) As Decimal
		Dim Naredba As New SqlClient.SqlCommand, Rezultat As SqlClient.SqlDataReader
		Dim GodCena As Decimal = 0
		Try
			With Naredba
				.Connection = cn
				.CommandType = CommandType.StoredProcedure
				.CommandText = "sp_DajCenaNormPresmTros"
				.Parameters.Clear()
				.Parameters.Add(New SqlClient.SqlParameter("@Sif_Oper", (Konv.ObjVoInt(Sif_Oper))))
				.Parameters.Add(New SqlClient.SqlParameter("@Sif_PodOper", (Konv.ObjVoInt(Sif_PodOper))))
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Mas", (Sifra_Mas)))
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_MasPrikl", (Sifra_MasPrikl)))
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Rab", (Konv.ObjVoInt(Sifra_Rab))))
				.Parameters.Add(New SqlClient.SqlParameter("@Uslovi", Uslovi))
				Rezultat = .ExecuteReader()
			End With
			If Rezultat.Read() = True Then
				If Rezultat("CenaIzvrsenaKolic") IsNot DBNull.Value Then
					GodCena = Konv.ObjVoDec(Rezultat("CenaIzvrsenaKolic"))
				Else
					GodCena = 0
				End If
			Else
				GodCena = 0
			End If
			Rezultat.Close()
		Catch ex As Exception
			' The reader may never have been assigned if the command failed, so closing it is
			' attempted inside its own Try.
			Try
				Rezultat.Close()
			Catch ex1 As Exception

			End Try
		End Try

		Return GodCena
	End Function
	''' <summary>
	''' An empty cost place marks a fresh row, which gets today's date as its default. The quantity
	''' total label is then refreshed for the current values.
	''' </summary>
	Private Sub lstStavReal_VoNovaRedica(ByVal KojaRedica As Integer) Handles lstStavReal.VoNovaRedica
		If txtTrosokMesto.Text.Trim = "" Then txtDatum_Realiz.DatumBox.Value = Date.Today
		PopolniSrabKolic()
	End Sub
	''' <summary>
	''' Resets the object and refills the form. The header worker and machine fields are cleared
	''' here because DodeliOdObj sets them only when items exist. The preset keys are zeroed so the
	''' document number is proposed again.
	''' </summary>
	Protected Overrides Sub OdPocetok()
		MojRabPoOperReal.Odnovo()
		MojRabPoOperReal_DodeliOdObj()
		txtMasina.Text = "" : txtPriklMasina.Text = "" : txtRabotnik.Text = ""
		bSifra_OE = 0 : bBroj_Dok = 0
		If txtSifOE.Enabled AndAlso txtSifOE.Visible Then txtSifOE.Focus()
	End Sub
	''' <summary>
	''' Fills the header from the object; a newly defined object takes its year from
	''' TekParam.Delov_God_Zemjod and writes it back to the object.
	''' </summary>
	Private Sub MojRabPoOperReal_DodeliOdObj() Handles MojRabPoOperReal.DodeliOdObj
		With MojRabPoOperReal
			txtSifOE.Text = Konv.ObjVoStr(.Sifra_OE)
			txtBrDok.Text = Konv.ObjVoStr(.Broj_Dok)
			txtDatum.Value = .Datum_Real
			txtDelovGod.Text = .Delov_God
			If .SostObj = SostDataObj.DefiniranNov Then
				Me.txtDelovGod.Text = Konv.ObjVoStr(TekParam.Delov_God_Zemjod)
				MojRabPoOperReal.Delov_God = Konv.ObjVoStr(TekParam.Delov_God_Zemjod)
			End If
		End With
		With MojRabPoOperReal
			' An empty item array gives UBound -1, so Stavki becomes empty, the row loop is
			' skipped and only the blank entry row is added.
			Dim brst As Integer = UBound(.Stavki_RabPoOperStavReal)
			Dim indst As Integer
			ReDim Stavki(brst)
			Array.Copy(.Stavki_RabPoOperStavReal, Stavki, brst + 1)
			' Items carry no separate header values, so the first item supplies them: worker and
			' machines in Real mode, the date in the other layout.
			If brst >= 0 Then
				If bMaskTip = AktMaskRabPoOperReal.Real Then
					txtMasina.Text = Konv.ObjVoStr(Stavki(0).Sifra_Mas)
					txtPriklMasina.Text = Konv.ObjVoStr(Stavki(0).Sifra_Mas_Prikl)
					txtRabotnik.Text = Konv.ObjVoStr(Stavki(0).Sifra_Rab)
				Else
					txtDatum.Value = Konv.ObjVoDate(Stavki(0).Datum_Realiz)
				End If
			End If
			lstStavReal.PocniCrtanje()
			lstStavReal.BrisiLista()
			For indst = 0 To brst
				If bMaskTip = AktMaskRabPoOperReal.Real Then
					Dim RedicaNizal() As String = {Konv.ObjVoStr(Stavki(indst).Datum_Realiz), Stavki(indst).Sifra_TrosM.ToString, Stavki(indst).ImeTrosM.ToString, _
																Stavki(indst).Sifra_Div.ToString, Stavki(indst).ImeDiv.ToString, Stavki(indst).Sif_Oper.ToString, _
																Stavki(indst).ImeOper.ToString, Konv.ObjVoStr(Stavki(indst).Sif_PodOper), Konv.ObjVoStr(Stavki(indst).ImePodOper), Stavki(indst).Uslovi.ToString, _
																Stavki(indst).RabCasovi.ToString, Stavki(indst).IzvrsenaKolicina.ToString, Stavki(indst).Kapacitet.ToString}
					lstStavReal.DodajRedica(RedicaNizal)
				Else
					Dim RedicaNizal() As String = {Konv.ObjVoStr(Stavki(indst).Sifra_Rab), Konv.ObjVoStr(Stavki(indst).ImeRab), Konv.ObjVoStr(Stavki(indst).Sifra_Mas), _
																Konv.ObjVoStr(Stavki(indst).ImeMas), Konv.ObjVoStr(Stavki(indst).Sifra_Mas_Prikl), Konv.ObjVoStr(Stavki(indst).ImePrikMas), _
																Stavki(indst).Sifra_TrosM.ToString, Stavki(indst).ImeTrosM.ToString, Stavki(indst).Sifra_Div.ToString, Stavki(indst).ImeDiv.ToString, _
																Stavki(indst).Sif_Oper.ToString, Stavki(indst).ImeOper.ToString, _
																Konv.ObjVoStr(Stavki(indst).Sif_PodOper), Konv.ObjVoStr(Stavki(indst).ImePodOper), Stavki(indst).Uslovi.ToString, Stavki(indst).RabCasovi.ToString, _
																Stavki(indst).IzvrsenaKolicina.ToString, Stavki(indst).Kapacitet.ToString}
					lstStavReal.DodajRedica(RedicaNizal)
				End If
			Next
			' A trailing blank row is always left for new entries.
			lstStavReal.DodajRedica()
			lstStavReal.ZavrsiCrtanjeBezFokus()
			lstStavReal.PocniBezFokus()
			' Checked only for a nonzero org unit; without permission the user is told, and the
			' action is cancelled.
			If Konv.ObjVoInt(MojRabPoOperReal.Sifra_OE) <> 0 AndAlso Not TekKorisnik.ProvDozvOrgTip(Konv.ObjVoStr(MojRabPoOperReal.Sifra_OE), "", "", MojRabPoOperReal.SostObj, False, "") Then
				Korisnik.NemaPriv() : Ponisti_Akc(True)
			End If
		End With
	End Sub
	Protected Overrides Function MozeKopceNavig() As Boolean
		Return False
	End Function
	Protected Overrides Function MozeKopcePregled() As Boolean
		Return False
	End Function
	''' <summary>
	''' Preview navigation is blocked while a grid editor has focus.
	''' </summary>
	Protected Overrides Function MozePreviewNavig() As Boolean
		If bGridAktiven Then Return False
		Return True
	End Function
	Protected Overrides Sub PecatiTekObjekt()
	End Sub
	''' <summary>
	''' Proposes the next number for the entered org unit, only when the form was not opened for a
	''' preset document.
	''' </summary>
	Private Sub txtBrDok_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Enter
		If bSifra_OE = 0 AndAlso bBroj_Dok = 0 Then _
			txtBrDok.Text = Konv.ObjVoStr(BazaRabPoOperReal.SledenBroj(Konv.ObjVoInt(txtSifOE.Text.Trim), cn))
	End Sub
	Private Sub txtBrDok_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Leave
		ActiveControl = txtDatum
	End Sub
	''' <summary>
	''' Leaving the last header field in Real mode jumps straight to the first grid editor, the row
	''' date.
	''' </summary>
	Private Sub txtPriklMasina_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPriklMasina.Leave
		ActiveControl = txtDatum_Realiz.DatumBox
	End Sub
	''' <summary>
	''' The three Validated handlers copy header edits into the object as they are confirmed.
	''' </summary>
	Private Sub txtSifOE_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOE.Validated
		MojRabPoOperReal.Sifra_OE = txtSifOE.Text
	End Sub
	Private Sub txtBrDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Validated
		MojRabPoOperReal.Broj_Dok = txtBrDok.Text
	End Sub
	Private Sub txtDelovGod_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDelovGod.Validated
		MojRabPoOperReal.Delov_God = txtDelovGod.Text
	End Sub
	''' <summary>
	''' An empty division triggers a division lookup for the cost place and year. The cost place's
	''' Kapacitet is then written to txtKontrolKolic, replacing any value the lookup put there, so
	''' the ceiling OdiVoNovRed enforces comes from BazaTrosokMesto.
	''' </summary>
	Private Sub txtTrosokMesto_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTrosokMesto.Leave
		If txtDivizii.Text.Trim = "" Then PrasajRabPoOperReal(txtTrosokMesto.Text.Trim, txtDelovGod.Text.Trim)
		Dim TrosMesto As New BazaTrosokMesto
		TrosMesto.Podigni(txtTrosokMesto.Text.Trim, PodigniOpcii.Postoecki, New Greski(), cn) : txtKontrolKolic.Text = Konv.ObjVoStr(TrosMesto.Kapacitet)
	End Sub
	''' <summary>
	''' Re-enables the left menu in both modes.
	''' </summary>
	Private Sub MyBase_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
		MeniLevo.AktLevo()
	End Sub
	''' <summary>
	''' Runs sp_DajDivZaTrosM through frmSelektPlanTrosM, sending the year only when one is given.
	''' With more than one result the user picks in a dialog; otherwise the first record is taken. A
	''' non-empty choice fills the division, the quantity and the control quantity with the chosen
	''' capacity. Any error is only shown in a message box.
	''' </summary>
	Private Sub PrasajRabPoOperReal(ByVal Sifra_TrosM As String, ByVal wGodina As String)
		Dim Naredba As New SqlClient.SqlCommand
		Try
			With Naredba
				.Connection = cn
				.CommandType = CommandType.StoredProcedure
				.CommandText = "sp_DajDivZaTrosM"
				.Parameters.Clear()
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_TrosM", (Konv.ObjVoInt(Sifra_TrosM))))
				If wGodina <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Godina", (Konv.ObjVoInt(wGodina))))
			End With
			Dim FormaDiv As New frmSelektPlanTrosM(Naredba, Sifra_TrosM)
			If FormaDiv.Kolku > 1 Then
				FormaDiv.ShowDialog()
			Else
				FormaDiv.PrvZapis()
			End If
			Dim Sifra_Div As String = FormaDiv.OdbranaSifra_Div.Trim
			Dim Rbr_Zetva As String = FormaDiv.OdbranaRbrZetva.Trim
			Dim Kolic_Kapac As String = FormaDiv.OdbranaKolicKapac.Trim
			Dim Kolic_Prinos As String = FormaDiv.OdbranaKolicPrinos.Trim
			If Sifra_Div.Trim <> "" Then
				txtDivizii.Text = Sifra_Div.Trim : txtIzvrsenaKolicina.Text = Kolic_Kapac.Trim : txtKontrolKolic.Text = Kolic_Kapac
			End If
			FormaDiv.Close()
		Catch ex As Exception
			MessageBox.Show(ex.Message)
		End Try
	End Sub
	''' <summary>
	''' F12 opens a picker limited to the current operation. The choice is cut at its first space
	''' ("12 Name" becomes "12"), but a space at index 0 leaves it uncut. Enter is then sent to move
	''' on.
	''' </summary>
	Private Sub txtPodOperac_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPodOperac.KeyDown
		If e.KeyCode = Keys.F12 Then
			Dim Forma As New frmMatic("PodOperac", txtOperac.Text.Trim, "S")
			Dim Odbrano As String = ""
			Forma.ShowDialog() : Odbrano = Forma.Odbrano
			If Odbrano <> "" Then
				Dim IndProz As Integer = Odbrano.IndexOf(" ")
				If IndProz > 0 Then Odbrano = Odbrano.Substring(0, IndProz)
				txtPodOperac.Text = Odbrano.Trim : SendKeys.Send(vbCr)
			End If
		End If
	End Sub
	''' <summary>
	''' An empty sub-operation passes. Otherwise it must exist under the current operation: on
	''' success its name is shown and the error cleared; on failure the name is blanked and an error
	''' is set.
	''' </summary>
	Private Function ProveriPodOperacija() As Boolean
		Dim PodOper As New BazaPodOperac
		If txtPodOperac.Text.Trim <> "" Then
			If PodOper.Podigni(txtOperac.Text.Trim, txtPodOperac.Text.Trim, 1, New Greski()) Then
				txtImePodOperac.Text = PodOper.ImePodOper : GreskaProv.SetError(txtPodOperac, "") : Return True
			Else
				GreskaProv.SetError(txtPodOperac, resTek.GetStrRob("nepostoi")) : txtImePodOperac.Text = "" : Return False
			End If
		End If
		Return True
	End Function
	''' <summary>
	''' With both the org unit and the cost place filled, a cost place not found for that org unit
	''' is reported and cleared, returning False. With either field empty, no Return is reached, so
	''' the result is the default False.
	''' </summary>
	Private Function ProveriTrosMesto() As Boolean
		If txtSifOE.Text.Trim <> "" AndAlso txtTrosokMesto.Text.Trim <> "" Then
			If Not BazaTrosokMesto.DaliPostoiTrosokMesto(txtSifOE.Text.Trim, txtTrosokMesto.Text.Trim) Then
				Msg.Por("trosmest-orged") : txtTrosokMesto.Text = "" : Return False
			End If
			Return True
		End If
	End Function
	''' <summary>
	''' All four codes are needed for a lookup; otherwise the label shows 0.
	''' </summary>
	Private Sub PopolniSrabKolic()
		If txtDelovGod.Text.Trim <> "" AndAlso txtDivizii.Text.Trim <> "" AndAlso _
			txtTrosokMesto.Text.Trim <> "" AndAlso txtOperac.Text.Trim <> "" Then
			lblSrabKolic.Text = Konv.ObjVoStr(DajKolicRabPoOperStav(txtDelovGod.Text, txtDivizii.Text, txtTrosokMesto.Text, txtOperac.Text))
		Else
			lblSrabKolic.Text = "0"
		End If
	End Sub
	''' <summary>
	''' Runs sp_DajKolicRabPoOperStav with four integer parameters and returns the first column of
	''' the first row. It returns 0 for no row, NULL, or any exception.
	''' </summary>
	Public Shared Function DajKolicRabPoOperStav(ByVal Delov_God As String, ByVal Sifra_Div As String, ByVal Sifra_TrosM As String, ByVal Sif_Oper As String) As Decimal
		Dim Rezultat As SqlClient.SqlDataReader
		Dim Naredba As New SqlClient.SqlCommand
		Dim SostvojaKolic As Decimal = 0
		Try
			With Naredba
				.Connection = cn
				.CommandType = CommandType.StoredProcedure
				.CommandText = "sp_DajKolicRabPoOperStav"
				.Parameters.Clear()
				.Parameters.Add(New SqlClient.SqlParameter("@Delov_God", (Konv.ObjVoInt(Delov_God))))
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", (Konv.ObjVoInt(Sifra_Div))))
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_TrosM", (Konv.ObjVoInt(Sifra_TrosM))))
				.Parameters.Add(New SqlClient.SqlParameter("@Sif_Oper", (Konv.ObjVoInt(Sif_Oper))))
				Rezultat = .ExecuteReader()
			End With
			If Rezultat.Read = True Then
				If Rezultat(0) IsNot DBNull.Value Then
					SostvojaKolic = Konv.ObjVoDec(Rezultat(0))
				Else
					SostvojaKolic = 0
				End If
			Else
				SostvojaKolic = 0
			End If
			Rezultat.Close()
		Catch ex As Exception
			Try
				Rezultat.Close()
			Catch ex1 As Exception

			End Try
			SostvojaKolic = 0
		End Try
		Return SostvojaKolic
	End Function
	''' <summary>
	''' Phase warning for an operation. When ProveriProcesFazaNositel succeeds with a non-empty
	''' OdgovFaza, it finds the highest phase among the other grid rows, skipping the current row.
	''' It warns only if MaxFazaGrid exceeds both that phase + 1 and PoslFaza + 1. Example:
	''' MaxFazaGrid 4, grid highest 2, PoslFaza 1 gives a warning; a grid row at phase 3 suppresses
	''' it. The warning never blocks, since the function always returns True.
	''' </summary>
	Private Function txtOperacija_Izlez() As Boolean
		Dim bpfpret As Boolean
		Dim bdozv As Boolean, bdozv1 As Boolean, OdgovFaza As String, PoslFaza As Integer
		Dim MaxFazaGrid As Integer, TekFaza As Integer, PredFaza As Integer
		If txtOperac.Text.Trim <> "" AndAlso txtDivizii.Text.Trim <> "" Then
			bpfpret = BazaPlanRabPoOper.ProveriProcesFazaNositel(txtSifOE.Text.Trim, txtDelovGod.Text.Trim, txtDivizii.Text.Trim, txtOperac.Text.Trim, OdgovFaza, MaxFazaGrid, PoslFaza, TekFaza, PredFaza)
			If bpfpret AndAlso OdgovFaza <> "" Then
				Dim BrPlanStavki As Integer = lstStavReal.BrojNaRedici, ind As Integer
				Dim TekOper As String, TekDiv As String, PoslFazaGrid As Integer = 0, TekFazaGrid As Integer = 0
				If BrPlanStavki > 0 Then
					For ind = 0 To BrPlanStavki - 1
						TekOper = Konv.ObjVoStr(lstStavReal.Pole("operac", ind + 1)).Trim : TekDiv = Konv.ObjVoStr(lstStavReal.Pole("divizii", ind + 1)).Trim
						If TekOper <> "" AndAlso TekDiv <> "" AndAlso ind + 1 <> lstStavReal.TekovnaRedica Then
							If BazaPlanRabPoOper.NajdiFaziProces(TekDiv, TekOper, TekFazaGrid) Then
								If TekFazaGrid > PoslFazaGrid Then PoslFazaGrid = TekFazaGrid
							End If
						End If
					Next
				End If
				If MaxFazaGrid > PoslFazaGrid + 1 Then bdozv1 = True
				If MaxFazaGrid > PoslFaza + 1 Then bdozv = True
				If bdozv1 Then
					If bdozv Then
						Msg.Por("pogr_faza_proces", " " & MaxFazaGrid)
					End If
				End If
			End If
		End If
		Return True
	End Function
	''' <summary>
	''' Applies the same two-limit phase rule for given codes, but the grid scan here includes the
	''' current row.
	''' </summary>
	Private Function NajdiFaziProces(ByVal wSifra_Oe As String, ByVal wDelov_God As String, ByVal wSifra_Div As String, ByVal wSifra_Oper As String) As Boolean
		Dim OdgovFaza As String, PoslFaza As Integer, MaxFazaGrid As Integer, PoslFazaGrid As Integer
		Dim TekFaza As Integer, PredFaza As Integer
		If BazaPlanRabPoOper.ProveriProcesFazaNositel(wSifra_Oe, wDelov_God, wSifra_Div, wSifra_Oper, OdgovFaza, MaxFazaGrid, PoslFaza, TekFaza, PredFaza) Then
			If OdgovFaza <> "" Then
				NajdiPoslFazaOdGrid(PoslFazaGrid)
				If MaxFazaGrid > PoslFazaGrid + 1 AndAlso MaxFazaGrid > PoslFaza + 1 Then Msg.Por("pogr_faza_proces", " " & MaxFazaGrid)
			End If
		End If
		Return True
	End Function
	''' <summary>
	''' Returns through PoslFazaGrid the highest phase found among rows with both an operation and a
	''' division, or 0 when none is found.
	''' </summary>
	Private Sub NajdiPoslFazaOdGrid(ByRef PoslFazaGrid As Integer)
		Dim BrPlanStavki As Integer = lstStavReal.BrojNaRedici, ind As Integer
		Dim TekOper As String, TekDiv As String, TekFazaGrid As Integer = 0
		PoslFazaGrid = 0
		If BrPlanStavki > 0 Then
			For ind = 0 To BrPlanStavki - 1
				TekOper = Konv.ObjVoStr(lstStavReal.Pole("operac", ind + 1)).Trim : TekDiv = Konv.ObjVoStr(lstStavReal.Pole("divizii", ind + 1)).Trim
				If TekOper <> "" AndAlso TekDiv <> "" AndAlso BazaRabPoOperReal.NajdiFaziProces(TekDiv, TekOper, TekFazaGrid) Then
					If TekFazaGrid > PoslFazaGrid Then PoslFazaGrid = TekFazaGrid
				End If
			Next
		End If
	End Sub
End Class
