' Lets the user enter a batch of work orders: a header with cost and production organisational
' units, opening and expected-closing dates, a note and a starting number, plus an editable grid
' whose rows hold a raw article, a lot, an article and a count. IzvrsiObrabotka first checks the
' number for every complete row against existing orders. It then saves one order per complete row,
' numbered consecutively from the starting number, offers to print them and clears the form.
' Entering the number field fills it from a stored procedure, and leaving the raw-article cell
' opens a lot picker.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared

Public Class ObrOtvPovRabNal
	Inherits ObrOpst

	Public Sub New(ByVal AktMoznost As String)
		MyBase.New("", AktMoznost)
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub

	''' <summary>
	''' Grid built in NacrtajEkran. Its cell editors are the text boxes declared below, which are
	''' also added to the form's Controls.
	''' </summary>
	Private WithEvents MojList As NasLstEd
	''' <summary>
	''' True while a grid cell editor has focus and False while a header field has it.
	''' MozePreviewNavig reads it.
	''' </summary>
	Dim bGridAktiven As Boolean = False
	Dim GreskaProv As New ErrorProvider
	Dim grboxOsn As New GroupBox
	Dim grbox2 As New GroupBox

	Private lblOrgEdTros As New Label
	Private lblImeOrgEdTros As New Label
	Private WithEvents txtOrgEdTros As New TugaSifra("OrgEd", 3, lblImeOrgEdTros, Nothing)
	Private lblBrRabNal As New Label
	Private WithEvents txtBrRabNal As New NumTextBox(True)
	Private lblOrgEdProiz As New Label
	Private lblImeOrgEdProiz As New Label
	Private WithEvents txtOrgEdProiz As New TugaSifra("OrgEd", 3, lblImeOrgEdProiz, Nothing)
	Private lblDatOtv As New Label
	Private WithEvents txtDatOtv As New DatumTextBox
	Private lblDatOcekZatv As New Label
	Private WithEvents txtDatOcekZatv As New DatumTextBox
	Private lblOpis As New Label
	Private WithEvents txtOpis As New OpstTextBox
	Private WithEvents txtImeArtSur As New OpstTextBox
	Private WithEvents txtSifArtSur As New TugaSifra("KatArt", 6, txtImeArtSur, GreskaProv)
	Private WithEvents txtLot As New OpstTextBox
	Private WithEvents txtImeArt As New OpstTextBox
	Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, txtImeArt, GreskaProv)
	Private WithEvents txtBroevi As New NumTextBox
	Private lblPrazno As New Label

	Private bDoBrojSleden As Integer = TekParam.ZemiInt("OgrBrojRabN")
	''' <summary>
	''' Copied into the matching unit field when that field is entered empty.
	''' </summary>
	Dim DefProizOrgTrosok As String = ""
	Dim DefProizOrgProizv As String = ""

#Region " Override na virtuelni metodi "

	Protected Overloads Overrides Function ImeObrabotka() As String
		Return ""
	End Function

	Protected Overloads Overrides Function ImaDodOpc() As Boolean
		Return False
	End Function

	Protected Overloads Overrides Function ImaPonisti() As Boolean
		Return True
	End Function

	''' <summary>
	''' The header group is built first, then the grid. Each editor control must already exist when
	''' DodajKolona binds it to a column, and the row-change callback and focus handlers are
	''' attached before Pocni starts the grid.
	''' </summary>
	Protected Overloads Overrides Sub NacrtajEkran()
		GreskaProv.ContainerControl = Me
		OpstiPodatociForma("prazen", TocnaVisina(), TekProm.fontTekNum, 9, 880)
		SetirajParamForma(TekProm.TipoviMaski.Gusta)

		NovContainer(pnlLev)
		NovGroup(grbox2)
		DodPoleOpis("p-orged_tros", 4, lblOrgEdTros, txtOrgEdTros, lblImeOrgEdTros, 10)
		DodPoleOpis("p-orged_proiz", 4, lblOrgEdProiz, txtOrgEdProiz, lblImeOrgEdProiz, 10)
		DodPole("m-dat-otv", 8, lblDatOtv, txtDatOtv)
		DodPole("m-dat-ocek-zatv", 8, lblDatOcekZatv, txtDatOcekZatv)
		DodPole("p-zabel", 30, lblOpis, txtOpis)
		DodPole("m-pocbrrabn", 6, lblBrRabNal, txtBrRabNal)
		ZavrsiGroup(700)

		Dim MsgFont As New Font(TekProm.fontTek, 10)
		Dim fnt As Font = New Font(TekProm.fontTekNum, 10)
		Dim GridFont As New Font(TekProm.fontTekNum, 10)

		txtSifArt.Font = MsgFont
		txtSifArtSur.Font = MsgFont

		MojList = New NasLstEd("MojListRabNal", 20, 200, 820, 270, Nothing, True, GridFont, MsgFont)
		MojList.TabIndex = 0
		MojList.MozeBrisenjeRed = True
		MojList.PocniCrtanje()
		MojList.SpecFontKoloni = False

		' IzlArtSur runs when the raw-article cell is left, and IzlArt when the article cell is
		' left.
		MojList.DodajKolona("sifartsurov", resTek.GetStrRob("p-sif_artsur"), txtSifArtSur, 80, False, New NasLstEd.IzlezOdPole(AddressOf IzlArtSur))
		MojList.DodajKolona("imeartsurov", resTek.GetStrRob("m-imeart"), txtImeArtSur, 180, True, Nothing)
		MojList.DodajKolona("lot", resTek.GetStrRob("p-lot"), txtLot, 90, True, Nothing)
		MojList.DodajKolona("sifart", resTek.GetStrRob("p-sif_artgp"), txtSifArt, 80, False, New NasLstEd.IzlezOdPole(AddressOf IzlArt))
		MojList.DodajKolona("imeart", resTek.GetStrRob("m-imeart"), txtImeArt, 180, True, Nothing)
		MojList.DodajKolona("broevi", resTek.GetStrRob("p-broevi"), txtBroevi, 60, False, Nothing)

		MojList.DodajRedica()
		MojList.ZavrsiCrtanje()
		MojList.PostaviCallBackRutini(AddressOf OdiVoNovRed)
		DodajHandleri()
		MojList.Pocni()

		Me.Controls.AddRange(New Control() {MojList, txtSifArtSur, txtImeArtSur, txtLot, txtSifArt, txtImeArt, txtBroevi})
	End Sub

	Protected Overloads Overrides Sub DrugoLoad()
		ForsirajNajlevo()
		Me.Width += 400
		TekstPoraki.Visible = False
		Me.ActiveControl = txtOrgEdTros
	End Sub

	Protected Overloads Overrides Function TocnaVisina() As Integer
		Return 620
	End Function

	''' <summary>
	''' Header fields clear bGridAktiven and grid editors set it. txtBrRabNal is not wired, so
	''' entering it leaves the flag as it was.
	''' </summary>
	Private Sub DodajHandleri()
		AddHandler txtOrgEdProiz.Enter, AddressOf Pole_Enter
		AddHandler txtOrgEdTros.Enter, AddressOf Pole_Enter
		AddHandler txtDatOtv.Enter, AddressOf Pole_Enter
		AddHandler txtDatOcekZatv.Enter, AddressOf Pole_Enter
		AddHandler txtOpis.Enter, AddressOf Pole_Enter
		AddHandler txtSifArtSur.Enter, AddressOf Pole_Enter1
		AddHandler txtLot.Enter, AddressOf Pole_Enter1
		AddHandler txtSifArt.Enter, AddressOf Pole_Enter1
		AddHandler txtBroevi.Enter, AddressOf Pole_Enter1
	End Sub

	Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
		bGridAktiven = False
	End Sub

	Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
		bGridAktiven = True
	End Sub

	''' <summary>
	''' Preview navigation is refused while a grid editor has focus.
	''' </summary>
	Protected Overloads Overrides Function MozePreviewNavig() As Boolean
		If bGridAktiven = True Then
			Return False
		Else
			Return True
		End If
	End Function

	''' <summary>
	''' Row-change callback for the grid. It returns True whatever OdRed is.
	''' </summary>
	Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
		Return True
	End Function

	Protected Overloads Overrides Function DefMeniLevo() As String()
		Dim a(1) As String
		a(0) = "a-grorg"
		a(1) = "a-katart"
		Return a
	End Function

	''' <summary>
	''' Empties the grid down to one blank row and refocuses the cost unit. The header fields keep
	''' their values, unlike the reset after a successful run, which also calls BlanPolinja.
	''' </summary>
	Protected Overloads Overrides Sub IzvrsiPonistuvanje()
		MojList.PocniCrtanje()
		MojList.BrisiLista()
		MojList.DodajRedica()
		MojList.ZavrsiCrtanjeBezFokus()
		MojList.PocniBezFokus()
		Me.ActiveControl = txtOrgEdTros
	End Sub

	''' <summary>
	''' Runs in two passes over the grid. The first validates and checks numbers without saving
	''' anything. The second saves, so a duplicate number or an incomplete row stops the run before
	''' any order is written.
	''' </summary>
	Protected Overloads Overrides Sub IzvrsiObrabotka()
		Dim Gr As Greski
		Dim i, BrojStavki As Integer
		Dim bBrSost As Integer
		Dim bImaGreska As Boolean
		Dim SifOeTros, SifOeProiz As String
		SifOeTros = ""
		SifOeProiz = ""
		bBrSost = 0
		bImaGreska = False

		Dim BrojStav, SifArtStav, LotStav As String
		Dim AltKolicStav As Decimal
		Dim Bizv As Integer = 0

		Dim IzmPol(10) As String

		SifOeTros = txtOrgEdTros.Text.Trim
		SifOeProiz = txtOrgEdProiz.Text.Trim
		bBrSost = Konv.ObjVoInt(txtBrRabNal.Text.Trim)

		' An empty unit code, or a starting number of zero or below, stops processing with the
		' VnOrgEd message.
		If SifOeTros = "" OrElse SifOeProiz = "" OrElse bBrSost <= 0 Then
			Msg.Por("VnOrgEd")
			Exit Sub
		End If

		' Grid rows are addressed from 1 in Pole and Stavi, while the loops count from 0, hence i
		' + 1.
		BrojStavki = MojList.BrojNaRedici

		Dim BrojStavki1 As Integer
		BrojStav = ""
		SifArtStav = ""
		LotStav = ""

		If BrojStavki > 0 Then
			' Starting at -1 makes the first complete row check bBrSost itself. With a start of
			' 100, rows 1 and 3 complete and row 2 with no raw article, numbers 100 and 101 are
			' checked. A row with a raw article but another field empty or a zero count aborts the
			' whole run.
			BrojStavki1 = -1
			For i = 0 To BrojStavki - 1
				BrojStav = MojList.Pole("sifart", i + 1).Trim
				SifArtStav = MojList.Pole("sifartsurov", i + 1).Trim
				LotStav = MojList.Pole("lot", i + 1).Trim
				AltKolicStav = Konv.TxtVoDec(MojList.Pole("broevi", i + 1))
				If SifArtStav <> "" Then
					If BrojStav <> "" AndAlso AltKolicStav <> 0 AndAlso SifArtStav <> "" AndAlso LotStav <> "" Then
						BrojStavki1 += 1

						' ProvImaBrRabNal has already shown the message for the taken number.
						If Not ProvImaBrRabNal(bBrSost + BrojStavki1) Then
							bImaGreska = True
							Exit Sub
						End If
					Else
						Application.DoEvents()
						MsgBox("Ne se vneseni site polinja.")
						Exit Sub
					End If
				End If
			Next

			' Saves exactly the rows that passed the first pass. The nested checks test the same
			' four conditions, so the numbers used match those just checked.
			For i = 0 To BrojStavki - 1
				BrojStav = MojList.Pole("sifart", i + 1).Trim
				SifArtStav = MojList.Pole("sifartsurov", i + 1).Trim
				LotStav = MojList.Pole("lot", i + 1).Trim

				AltKolicStav = Konv.TxtVoDec(MojList.Pole("broevi", i + 1))

				If BrojStav <> "" Then
					If AltKolicStav <> 0 Then
						If SifArtStav <> "" Then
							If LotStav <> "" Then
								' One order per row, holding a single item whose quantity and
								' alternative quantity are both the grid count.
								Dim bRabN As New BazaRabN
								Dim gRabN(0) As BazaRabN.RabNStavki

								bRabN.Sifra_OeTros = SifOeTros
								' Each order takes the number in bBrSost. After a save, bBrSost
								' becomes the next number, so a starting value of 100 gives orders
								' 100, 101 and so on.
								bRabN.BrojRabN = Konv.ObjVoStr(bBrSost)
								bRabN.Sifra_OeProiz = SifOeProiz
								bRabN.Sifra_Art = BrojStav
								bRabN.Sifra_Art_Sur = SifArtStav

								bRabN.Datum_Otv = txtDatOtv.Value
								bRabN.Dat_Ocek_Zatv = txtDatOcekZatv.Value
								bRabN.Opis = txtOpis.Text.Trim

								bRabN.Lot = LotStav

								gRabN(0).StSifra_Art = BrojStav
								gRabN(0).StKolic = AltKolicStav
								gRabN(0).StAltKolic = AltKolicStav

								bRabN.RabNStav = gRabN
								' A failed save leaves bBrSost unchanged, so the next row is saved
								' under the same number.
								If bRabN.Zacuvaj(Gr) Then
									Bizv += 1

									' IzmPol starts with 11 slots (0 to 10). On the 11th save Bizv
									' is 11, so the array grows to 21 slots before index 10 is
									' written.
									If Bizv > UBound(IzmPol) Then
										ReDim Preserve IzmPol(Bizv + 10)
									End If
									IzmPol(Bizv - 1) = bRabN.BrojRabN
									' The next number follows the number stored on the saved
									' order. Blanking the code and lot cells keeps a later run
									' from saving this row again.
									bBrSost = Konv.ObjVoInt(bRabN.BrojRabN) + 1
									MojList.Stavi("sifart", i + 1, "")
									MojList.Stavi("sifartsurov", i + 1, "")

									MojList.Stavi("lot", i + 1, "")
								Else
									bImaGreska = True
								End If
							End If
						End If
					End If
				End If
			Next
		End If

		If Bizv > 0 Then
			Dim q, Bulr As Integer
			Dim Brzp As Integer = 0
			MessageBox.Show("Vkupno vneseni rabotni nalozi " & Bizv.ToString)
			Bulr = 1
			' Trimmed to exactly Bizv entries, so the print loop visits only saved numbers.
			ReDim Preserve IzmPol(Bizv - 1)
			' Bulr starts at 1 and is passed to the print-option prompt. Each number is printed
			' only while Bulr is positive.
			If Izbor.Opcii("pec-dokumenti", "pec-nalizr", Bulr) Then
				Application.DoEvents()
				For Brzp = 0 To UBound(IzmPol)

					If Bulr > 0 Then
						Try
							IzvMater.PecRabNalOdStaRabNal("E", txtOrgEdTros.Text, IzmPol(Brzp), "", "N")

						Catch exArth As ArithmeticException
							IzvMater.PecRabNalOdStaRabNal("E", txtOrgEdTros.Text, IzmPol(Brzp), "", "N")

						Catch ex As Exception
							MsgBox(ex.Message, MsgBoxStyle.Information, "Greska pri pecatenje-izlez")
						End Try
					End If

				Next
			End If
		End If

		' The form is reset only when at least one order was saved and none failed. Otherwise the grid stays as
		' entered and focus returns to the raw material.
		If bImaGreska = False AndAlso Bizv > 0 Then
			BlanPolinja()
			MojList.PocniCrtanje()
			MojList.BrisiLista()
			MojList.DodajRedica()
			MojList.ZavrsiCrtanjeBezFokus()
			MojList.Pocni()
		Else
			' Saved rows already have blank code and lot cells, so running again after a partial
			' failure saves only the rows that failed.
			Application.DoEvents()
			MsgBox("Ne se vneseni rab. nalozi")
			txtSifArtSur.Focus()
		End If

	End Sub

#End Region

	''' <summary>
	''' The next number is fetched only when the field holds less than 1 and a cost unit is given.
	''' The unit code is sent as an integer.
	''' </summary>
	Private Sub txtBrRabNal_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrRabNal.Enter
		If Konv.TxtVoInt(txtBrRabNal.Text) < 1 And txtOrgEdTros.Text.Trim <> "" Then
			txtBrRabNal.Text = SledenBroj(cn, "N", Konv.ObjVoInt(txtOrgEdTros.Text.Trim))
		End If
	End Sub

	Private Sub txtSifOETros_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEdTros.Enter
		If txtOrgEdTros.Text.Trim = "" Then
			txtOrgEdTros.Text = DefProizOrgTrosok.ToString
		End If
	End Sub

	Private Sub txtSifOEProiz_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEdProiz.Enter
		If txtOrgEdProiz.Text.Trim = "" Then
			txtOrgEdProiz.Text = DefProizOrgProizv.ToString
		End If

		txtOrgEdProiz.SelectAll()
	End Sub

#Region " Podgotovki pred crtanje na ekran "

	Private Function SledenBroj(ByVal cnTek As SqlConnection, ByVal DaliPomosen As String, ByVal bSifraOeTros As Integer) As String
		SledenBroj = ""
		Dim cmd As SqlCommand
		Dim WBroj As Integer
		Try
			cmd = New SqlCommand

			With cmd
				.Connection = cn
				.CommandType = CommandType.StoredProcedure
				.CommandText = "sp_DajSledenBrRabNal"

				.Parameters.Clear()
				.Parameters.Add(New SqlParameter("@Sifra_OERab", bSifraOeTros))
				.Parameters.Add(New SqlParameter("@DaliPomosen", DaliPomosen))
				.Parameters.Add(New SqlParameter("@DoBroj", IIf(bDoBrojSleden > 0, bDoBrojSleden, DBNull.Value)))
				.Parameters.Add(New SqlParameter("@Broj_RabN", SqlDbType.Int))
				.Parameters("@Broj_RabN").Direction = ParameterDirection.Output
				.Parameters("@Broj_RabN").Value = 0

				.ExecuteNonQuery()

				WBroj = Konv.ObjVoInt(.Parameters("@Broj_RabN").Value) + 1
				Return WBroj.ToString
			End With
		Catch ex As Exception
			Return ""
		End Try
	End Function
#End Region

#Region " Metodi specificni za ovaa forma "

	''' <summary>
	''' The lot picker opens only when a raw article is entered and the lot is still empty. True is
	''' always returned, so leaving the cell is never blocked.
	''' </summary>
	Private Function IzlArtSur() As Boolean
		If txtSifArtSur.Text <> "" Then
			If txtLot.Text = "" Then
				PrikWHMSostojbiPoLotovi()
			End If
		End If
		Return True
	End Function

	Private Function IzlArt() As Boolean
		Return True
	End Function

	''' <summary>
	''' Clears the header for the next batch. Both dates are reset to today and focus returns to the
	''' cost unit.
	''' </summary>
	Private Sub BlanPolinja()
		txtOrgEdProiz.Text = ""
		lblImeOrgEdProiz.Text = ""
		txtOrgEdTros.Text = ""
		lblImeOrgEdTros.Text = ""
		txtBrRabNal.Text = ""
		txtDatOcekZatv.Value = Today
		txtDatOtv.Value = Today
		txtOpis.Text = ""
		Me.ActiveControl = txtOrgEdTros
	End Sub

	Protected Overloads Overrides Sub NaknPoPotv()
		Me.ActiveControl = txtOrgEdTros
	End Sub

	''' <summary>
	''' Chooses the unit for the stock query and opens the lot picker. The cost unit code is
	''' replaced by the unit's Sifra_Oe_Whm when the unit loads and that value is positive.
	''' Otherwise a non-empty WHM_Def_Org other than "S" is used. Cost unit 3 with Sifra_Oe_Whm 12
	''' queries 12; with Sifra_Oe_Whm 0 and WHM_Def_Org "5" it queries 5.
	''' </summary>
	Private Sub PrikWHMSostojbiPoLotovi()
		Dim cmd As New SqlCommand
		Dim DaliIspor As Boolean = False
		Dim KolLot As Decimal = 1
		Dim SifOE As Integer = 0
		Dim DaliZnaOrgEd As Boolean

		'Hendlena sostojba 18.05.06
		DaliZnaOrgEd = False

		Try
			SifOE = Konv.ObjVoInt(txtOrgEdTros.Text)
			Dim bOrgE As New BazaOrgEd
			Dim gGreski As Greski

			If bOrgE.Podigni(txtOrgEdTros.Text, PodigniOpcii.Postoecki, gGreski) Then
				If bOrgE.Sifra_Oe_Whm > 0 Then
					SifOE = bOrgE.Sifra_Oe_Whm
					DaliZnaOrgEd = True
				Else
					DaliZnaOrgEd = False
				End If
			End If

			With cmd
				.Connection = cn
				.CommandType = CommandType.StoredProcedure
				.CommandText = "sp_zal_art_od_WhmSost"
				.Parameters.Clear()
				If TekParam.WHM_Def_Org.Trim <> "S" AndAlso TekParam.WHM_Def_Org.Trim <> "" AndAlso DaliZnaOrgEd = False Then
					SifOE = Konv.ObjVoInt(TekParam.WHM_Def_Org)
				End If
				.Parameters.Add(New SqlParameter("@Sifra_OE", SifOE))
				.Parameters.Add(New SqlParameter("@Sifra_Art", txtSifArtSur.Text))
				.Parameters.Add(New SqlParameter("@SamoDozvIsporaka", "D"))
			End With

			' The command is only prepared here and handed to the picker. The lot the picker
			' returns is written into the lot cell.
			Dim frmZemiArt As New frmSelektWHMLot(cmd, txtLot.Text, "1", "", SostDataObj.DefiniranNov, KolLot, "D", "I", 1)

			frmZemiArt.ShowDialog()
			Dim IsbBr As String = frmZemiArt.OdbranLotBr
			txtLot.Text = IsbBr
			frmZemiArt.Close()

		Catch ex As Exception
			' Any failure in loading the unit or in the picker is shown in a message box.
			MessageBox.Show(ex.Message)
		End Try

	End Sub

	''' <summary>
	''' Returns True when no order exists for the cost unit and number. When one exists, it shows
	''' PostoiRabNal with the number and returns False.
	''' </summary>
	Private Function ProvImaBrRabNal(ByVal wBr As Integer) As Boolean
		Dim gGreski As Greski
		Dim bRabNal As New BazaRabN
		bRabNal.Sifra_OeTros = txtOrgEdTros.Text
		bRabNal.BrojRabN = wBr.ToString
		If bRabNal.Podigni(True, PodigniOpcii.Postoecki, gGreski) Then
			Msg.Por("PostoiRabNal", wBr.ToString)
			Return False
		End If
		Return True
	End Function

#End Region

End Class
