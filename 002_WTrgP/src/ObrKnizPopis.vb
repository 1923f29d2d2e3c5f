''' <summary>
''' A form that posts an inventory count for one organisational unit and date, from the unit and
''' date entered in the form, and fills in the book stock and prices. CistoKnizi drives a fixed
''' chain. It checks the count header in MojPopis, then runs sp_Citaj_PopisVk and a stock procedure
''' picked by the radio buttons. It then reads the combined rows from sp_Citaj_PopZal into mojRPopis
''' and saves them. After a successful save it sets tax-price flags, writes a log row, fills missing
''' tariff codes and drops the global tables ##TmpLPop and ##TmpZal. Two groups of radio buttons
''' choose between current and dated stock and set the one-letter price code.
''' </summary>
Public Class ObrKnizPopis
	Inherits ObrOpst

	''' <summary>
	''' Error provider handed to txtSifOE; its container is set to this form in NacrtajEkran.
	''' </summary>
	Private GreskaProv As New ErrorProvider
	Private lblSifOE, lblImeOE As New Label, lblDatum As New Label
	''' <summary>
	''' Org-unit code box; it receives lblImeOE and GreskaProv, so it drives the unit-name label and
	''' the error display itself.
	''' </summary>
	Private WithEvents txtSifOE As New TugaSifra("OrgEd", 3, lblImeOE, GreskaProv)
	Private WithEvents txtDatum As New DatumTextBox

	Private grboxZal As New GroupBox
	Private grboxCeni As New GroupBox
	Private lblDatSost As New Label
	Private txtDatSost As New DatumTextBox
	Private WithEvents btnTekZal As New OpstRadioButton
	Private WithEvents btnZalDat As New OpstRadioButton
	Private WithEvents btnTekCena As New OpstRadioButton
	Private WithEvents btnCenaDat As New OpstRadioButton
	Private WithEvents btnTekProsNabC As New OpstRadioButton
	Private WithEvents btnNabCKatArt As New OpstRadioButton
	Private WithEvents btnProsNabCNaDat As New OpstRadioButton

	Private sqlTrans As SqlClient.SqlTransaction
	Private tekReader As SqlClient.SqlDataReader

	Private iGreska As Integer
	Private sCmdAzur As String

	''' <summary>
	''' MojPopis is the count header found by date and unit code; mojRPopis collects the line items
	''' that Zacuvaj writes.
	''' </summary>
	Private MojPopis As New BazaPopis, mojRPopis As New BazaRPopis

	''' <summary>
	''' Stays empty unless the user is limited to one unit; DrugoLoad then stores that unit code
	''' here and PopolniOrg locks the code box to it.
	''' </summary>
	Private bFixOe As String = ""

#Region "Kreiranje forma"
	Sub New(ByVal AktMoznost As String)
		MyBase.New("", AktMoznost)

		InitializeComponent()
	End Sub

	Protected Overrides Function ImeObrabotka() As String
		Return "OBRABOTKA NA POPIS"
	End Function

	Protected Overrides Function ImaDodOpc() As Boolean
		Return False
	End Function

	Protected Overrides Function DaliMozePak() As Boolean
		Return True
	End Function

	Protected Overrides Sub NacrtajEkran()
		GreskaProv.ContainerControl = Me

		OpstiPodatociForma("meni-rpopis", 430, TekProm.fontTekNum, 9, 880)

		SetirajParamForma(TekProm.TipoviMaski.Gusta)

		NovContainer(pnlLev)

		NovBezGroup()

		NadoluTekMe(0.2F)

		DodPoleOpisMe("p-OE", 3, lblSifOE, txtSifOE, lblImeOE, 30)

		DodPoleMe("m-datpopis", 8, lblDatum, txtDatum)

		ZavrsiNovBezGroup()

		NovGroupRadio(grboxZal, pnlLev, "opcii")
		DodPoleRadio("tekzal", btnTekZal)

		' Current stock is offered only when RokKontr is empty and DaliPelveLin is not "D".
		' Otherwise dated stock is forced. DrugoLoad applies the same test to the date field.
		If TekParam.RokKontr = "" And TekParam.DaliPelveLin <> "D" Then
			btnTekZal.Checked = True
		Else
			btnTekZal.Enabled = False
			btnZalDat.Checked = True
		End If

		DodPoleRadio("zalnadat", btnZalDat)

		DodPole("datum", 8, lblDatSost, txtDatSost)

		' Narrows the label and moves the stock-date box 85 pixels left so it fits inside the
		' stock group.
		lblDatSost.Width -= 85 : txtDatSost.Left -= 85
		ZavrsiGroupRadio(190)

		NovGroupRadio(grboxCeni, pnlLev, "meni-cena")

		DodPoleRadio("tekcena", btnTekCena)
		' Current price is the default; btnTekZal_CheckedChanged flips between current and dated
		' price as the stock choice changes.
		btnTekCena.Checked = True

		DodPoleRadio("cenanadat", btnCenaDat)
		DodPoleRadio("p-pros_nabc", btnTekProsNabC)
		DodPoleRadio("p-pros_nabC_datum", btnProsNabCNaDat)
		DodPoleRadio("m-nabcart", btnNabCKatArt)

		ZavrsiGroupRadio(190)

		NovContainer(pnlDesen)
		DefContainer()
	End Sub

	Protected Overrides Sub DrugoLoad()
		' Moves the message area down 65 pixels and shortens it by 60 to make room for the option
		' groups.
		TekstPoraki.Top += 65 : TekstPoraki.Height -= 60

		If TekParam.RokKontr = "" And TekParam.DaliPelveLin <> "D" Then txtDatSost.Enabled = False

		TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)

		' An unrestricted user starts on the most recent count of any unit. A restricted user gets
		' the fixed unit and its latest count, with focus on the date.
		Select Case Zemi.OgraniciSamoNaOrgedVns.Trim()
			Case ""
				Dim oZal As ZaglPopis = BazaPopis.NajdiPoslPopis(cn)
				txtSifOE.Text = Convert.ToString(oZal.Sifra_OE)
				txtDatum.Value = oZal.Datum
				Me.ActiveControl = txtSifOE
			Case Else
				bFixOe = Zemi.OgraniciSamoNaOrgedVns.Trim()
				PopolniOrg()
				Dim oZal As ZaglPopis = BazaPopis.NajdiPoslPopisZaOrg(cn, bFixOe)
				txtDatum.Value = oZal.Datum
				Me.ActiveControl = txtDatum
		End Select

	End Sub

	Protected Overrides Function DefMeniLevo() As String()
		Dim MeniLevo() As String = {"a-lpopis", "a-od-scanpal", "a-art_popis", "a-art_vo_popis", _
									"a-kusok_visok_popis", "a-zaliha_popis", "a-lista_popis", "-", _
									"a-sostart", "a-tekzal", "a-kartart"}
		Return MeniLevo
	End Function
#End Region

#Region "Obrabotka na knizenje"

	Protected Overrides Function TocnaVisina() As Integer
		Return 620
	End Function

	Protected Overrides Sub IzvrsiObrabotka()

		' The button stays disabled while posting runs, and CistoKnizi catches its own exceptions,
		' so the button is always re-enabled afterwards.
		cmdObrabotka.Enabled = False
		CistoKnizi()
		cmdObrabotka.Enabled = True
		Me.ActiveControl = cmdKraj

	End Sub

	Private Sub CistoKnizi()
		Dim SqlLog As Greski

		cmdObrabotka.Enabled = False

		If txtSifOE.Text.Trim() = "" Then
			TekstPoraki.Text = resTek.GetStrRob("nevneseno") & " " & resTek.GetStrRob("p-OE")
			Exit Sub
		End If

		Try
			With MojPopis
				' Odnovo clears the header before the date and unit are set. An IDPopis below 1
				' stops with a message, and so does Zatvoren "D", so a closed count is never
				' posted again.
				.Odnovo()
				.Datum = txtDatum.Value
				.Sifra_OE = txtSifOE.Text
				If .IDPopis < 1 Then
					TekstPoraki.Text = resTek.GetStrRob("nemapopis")
					Exit Sub
				End If
				If .Zatvoren = "D" Then
					TekstPoraki.Text = resTek.GetStrRob("zatvpopis")
					Exit Sub
				End If
			End With

			' Each step that returns False appends its own error text, turns the message area red
			' and skips all later steps.
			If Not ZemiPopis() Then
				TekstPoraki.Text += resTek.GetStrRob("greslisti") & vbNewLine
				TekstPoraki.BackColor = Color.Red
				TekstPoraki.ForeColor = Color.Black
				Exit Sub
			End If

			If Not ZemiZaliha() Then
				TekstPoraki.Text += resTek.GetStrRob("greszal") & vbNewLine
				TekstPoraki.BackColor = Color.Red
				TekstPoraki.ForeColor = Color.Black
				Exit Sub
			End If

			If Not PopolniBazaRPopis() Then
				TekstPoraki.Text += resTek.GetStrRob("grespolni") & vbNewLine
				TekstPoraki.BackColor = Color.Red
				TekstPoraki.ForeColor = Color.Black
				Exit Sub
			End If
			mojRPopis.ForsIzmPriAzur = True
			If mojRPopis.Zacuvaj(SqlLog) = True Then
				TekstPoraki.Text = resTek.GetStrRob("uspesno")
				TekstPoraki.ResetBackColor()
				' PostaviDanCena, ZapisiLog, PopolniSifraTar and BrisiTmp run only after Zacuvaj
				' succeeds; a failed save exits before any of them.
				PostaviDanCena()
				ZapisiLog()
			Else
				TekstPoraki.Text += resTek.GetStrRob("gresvnes") & vbNewLine
				TekstPoraki.BackColor = Color.Red
				TekstPoraki.ForeColor = Color.Black
				Exit Sub
			End If

			PopolniSifraTar()
			BrisiTmp()

		Catch ex As Exception
			TekstPoraki.BackColor = Color.Red
			TekstPoraki.ForeColor = Color.Black
			TekstPoraki.Text += resTek.GetStrRob("neuspesno") & vbNewLine & ex.Message
		End Try

	End Sub

	''' <summary>
	''' Passes the saved count's IDPopis and the trimmed unit code to sp_PostaviDanCena; any error
	''' reaches CistoKnizi's handler.
	''' </summary>
	Private Sub PostaviDanCena()
		Dim com As New SqlClient.SqlCommand("sp_PostaviDanCena", cn)

		With com
			.CommandType = CommandType.StoredProcedure

			.Parameters.Add(New SqlClient.SqlParameter("@IDPopis", mojRPopis.IDPopis))
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", txtSifOE.Text.Trim()))

			.ExecuteNonQuery()
		End With
	End Sub

	Private Sub BrisiTmp()
		Dim com As New SqlClient.SqlCommand

		With com
			.Connection = cn
			.CommandType = CommandType.Text

			' Both global tables are dropped in turn; a DROP on a missing table throws, and
			' CistoKnizi's handler reports that.
			.CommandText = "DROP TABLE ##TmpLPop"
			.ExecuteNonQuery()

			.CommandText = "DROP TABLE ##TmpZal"
			.ExecuteNonQuery()
		End With

	End Sub

	''' <summary>
	''' Runs sp_Citaj_PopisVk for the current count and reports progress step 1. It returns True
	''' whenever the call does not throw, and errors reach CistoKnizi as exceptions.
	''' </summary>
	Private Function ZemiPopis() As Boolean
		Dim com As New SqlClient.SqlCommand

		With com
			.Connection = cn
			.CommandTimeout = TekOpc.TimeOutPogolem()
			.Transaction = sqlTrans
			.CommandType = CommandType.StoredProcedure
			.CommandText = "sp_Citaj_PopisVk"

			.Parameters.Clear()
			.Parameters.Add(New SqlClient.SqlParameter("@IDPopis", MojPopis.IDPopis))
			.ExecuteNonQuery()

			TekstPoraki.Text = resTek.GetStrRob("formtabl") & " 1" & vbNewLine
			' DoEvents lets the message area repaint between long database steps.
			Application.DoEvents()
		End With

		Return True
	End Function

	''' <summary>
	''' The default "N" is used for btnTekCena. btnCenaDat gives "D", btnTekProsNabC gives "P",
	''' btnProsNabCNaDat gives "C" and btnNabCKatArt gives "K". Errors are appended to the messages
	''' and True is still returned, so a failed log never turns a successful posting into a failure.
	''' </summary>
	Private Function ZapisiLog() As Boolean
		Dim com As New SqlClient.SqlCommand, KojaCena As String = "N"
		If btnCenaDat.Checked Then
			KojaCena = "D"
		ElseIf btnTekProsNabC.Checked Then
			KojaCena = "P"
		ElseIf btnProsNabCNaDat.Checked Then
			KojaCena = "C"
		ElseIf btnNabCKatArt.Checked Then
			KojaCena = "K"
		End If

		Try
			With com
				.Connection = cn
				.CommandTimeout = TekOpc.TimeOutPogolem()
				.Transaction = sqlTrans
				.CommandType = CommandType.StoredProcedure
				.CommandText = "sp_ZacuvajLogObrabPopis"

				.Parameters.Clear()
				.Parameters.Add(New SqlClient.SqlParameter("@IDPopis", MojPopis.IDPopis))
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(txtSifOE.Text)))
				.Parameters.Add(New SqlClient.SqlParameter("@Datum_Popis", MojPopis.Datum))
				.Parameters.Add(New SqlClient.SqlParameter("@Korisnik", ImeNaUserot))
				' The stock date is logged even when current stock was chosen.
				.Parameters.Add(New SqlClient.SqlParameter("@Datum_Zaliha", txtDatSost.Value))
				.Parameters.Add(New SqlClient.SqlParameter("@KojaCena", KojaCena))
				.ExecuteNonQuery()
				Application.DoEvents()
			End With
		Catch ex As Exception
			TekstPoraki.AppendText(vbNewLine & ex.Message)
		End Try

		Return True
	End Function

	''' <summary>
	''' Loads the unit to read CeniSoDanok. If the load fails, a message box appears and CeniSoDanok
	''' stays unassigned but is still passed to the procedure.
	''' </summary>
	Private Function ZemiZaliha() As Boolean
		Dim KojaCena As String = "N"
		Dim oOr As New BazaOrgEd
		Dim CeniSoDanok As String
		Dim SqlLog As Greski

		With oOr
			.Odnovo()
			If Not .Podigni(txtSifOE.Text, PodigniOpcii.Postoecki, SqlLog) Then
				MessageBox.Show("NE SE PODIGA OE")
			Else
				CeniSoDanok = .CeniSoDanok
			End If
		End With

		' Same price-code mapping as ZapisiLog; the two lists must be kept in step.
		If btnCenaDat.Checked Then
			KojaCena = "D"
		ElseIf btnTekProsNabC.Checked Then
			KojaCena = "P"
		ElseIf btnProsNabCNaDat.Checked Then
			KojaCena = "C"
		ElseIf btnNabCKatArt.Checked Then
			KojaCena = "K"
		End If

		Dim com As New SqlClient.SqlCommand
		With com
			.Connection = cn
			.CommandTimeout = TekOpc.TimeOutPogolem()
			.Transaction = sqlTrans
			.CommandType = CommandType.StoredProcedure

			' With DaliPelveLin = "D", stock is always read by date. In that case the current-stock
			' option is disabled in NacrtajEkran.
			If TekParam.DaliPelveLin = "D" Then
				.CommandText = "sp_Citaj_ZalihaPelveLin"

				.Parameters.Clear()
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(txtSifOE.Text)))
				.Parameters.Add(New SqlClient.SqlParameter("@Celosen", MojPopis.Celosen))
				.Parameters.Add(New SqlClient.SqlParameter("@DanCenaOE", CeniSoDanok))
				.Parameters.Add(New SqlClient.SqlParameter("@Datum", txtDatSost.Value))
				.Parameters.Add(New SqlClient.SqlParameter("@CenaNaDat", KojaCena))

			Else
				' With current stock, the price code goes in @NabCena and no date is sent. The
				' dated procedure gets the stock date and the code in @CenaNaDat.
				If btnTekZal.Checked = True Then
					.CommandText = "sp_Citaj_TekZaliha"

					.Parameters.Clear()
					.Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(txtSifOE.Text)))
					.Parameters.Add(New SqlClient.SqlParameter("@Celosen", MojPopis.Celosen))
					.Parameters.Add(New SqlClient.SqlParameter("@DanCenaOE", CeniSoDanok))
					.Parameters.Add(New SqlClient.SqlParameter("@NabCena", KojaCena))
				Else
					.CommandText = "sp_Citaj_ZalihaNaDat"

					.Parameters.Clear()
					.Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(txtSifOE.Text)))
					.Parameters.Add(New SqlClient.SqlParameter("@Celosen", MojPopis.Celosen))
					.Parameters.Add(New SqlClient.SqlParameter("@DanCenaOE", CeniSoDanok))
					.Parameters.Add(New SqlClient.SqlParameter("@Datum", txtDatSost.Value))
					.Parameters.Add(New SqlClient.SqlParameter("@CenaNaDat", KojaCena))
				End If
			End If
			.ExecuteNonQuery()

			TekstPoraki.Text &= resTek.GetStrRob("formtabl") & " 2" & vbNewLine
			Application.DoEvents()
		End With

		Return True
	End Function

	''' <summary>
	''' Builds the line items from sp_Citaj_PopZal for this count's Celosen value and keeps only
	''' rows with a nonzero book quantity or counted quantity. For example, KnigSost 0 with Popis 0
	''' is skipped, while KnigSost 0 with Popis 3 is kept.
	''' </summary>
	Private Function PopolniBazaRPopis() As Boolean
		Dim i As Integer, Sif_OE As Integer, Celosen As String
		Dim SqlDr1 As SqlClient.SqlDataReader, StLPopis() As LPopis

		Sif_OE = Convert.ToInt16(txtSifOE.Text)
		Celosen = MojPopis.Celosen

		Dim MaxStLPopis As Integer = 400

		' Starts with 401 slots (0 to 400) and grows by 100 each time the index passes the top.
		' With 450 rows it grows once, at i = 401, to 0 to 500, and the final trim leaves 0 to
		' 449.
		ReDim StLPopis(MaxStLPopis)

		Dim com As New SqlClient.SqlCommand

		With com
			.Connection = cn
			.CommandTimeout = TekOpc.TimeOutPogolem()
			.CommandType = CommandType.StoredProcedure
			.CommandText = "sp_Citaj_PopZal"

			.Parameters.Clear()
			.Parameters.Add(New SqlClient.SqlParameter("@Celosen", Celosen))

			SqlDr1 = .ExecuteReader()
		End With

		i = -1
		With SqlDr1
			Do While .Read
				If Not (Konv.ObjVoDec(.Item("KnigSost")) = 0) Or Not (Konv.ObjVoDec(.Item("Popis")) = 0) Then
					i += 1

					If i > MaxStLPopis Then
						MaxStLPopis = MaxStLPopis + 100
						ReDim Preserve StLPopis(MaxStLPopis)
					End If

					StLPopis(i).Sifra_Art = Konv.ObjVoStr(.Item("Sifra_Art"))
					StLPopis(i).KontrSer = Konv.ObjVoStr(.Item("KontrSer"))
					' Color and size codes are read only when DaliPelveLin is "D"; otherwise those
					' fields keep their default values.
					If TekParam.DaliPelveLin = "D" Then
						StLPopis(i).Sifra_Boja = Konv.ObjVoStr(.Item("Sifra_Boja"))
						StLPopis(i).Sifra_Velic = Konv.ObjVoStr(.Item("Sifra_Velic"))
					End If
					StLPopis(i).Cena = Konv.ObjVoDec(.Item("Cena"))
					' A null DanCena is stored as a single space instead of Nothing.
					If .Item("DanCena") IsNot DBNull.Value Then
						StLPopis(i).DanCena = Konv.ObjVoStr(.Item("DanCena"))
					Else
						StLPopis(i).DanCena = " "
					End If
					StLPopis(i).Kolicina = Konv.ObjVoDec(.Item("Popis"))
					StLPopis(i).KolZaliha = Konv.ObjVoDec(.Item("KnigSost"))

					StLPopis(i).Posn = Konv.ObjVoDec(.Item("POsn"))
					StLPopis(i).Sifra_Tar = Konv.ObjVoStr(.Item("Sifra_Tar"))
				End If
			Loop

			.Close()
		End With

		' Trims the array to the rows actually kept; with no kept rows i is -1 and the array
		' becomes empty.
		ReDim Preserve StLPopis(i)

		With mojRPopis
			.Odnovo()
			' DatumZaliha is set only for dated stock, so with current stock it keeps whatever
			' Odnovo left.
			If btnZalDat.Checked = True Then
				.DatumZaliha = txtDatSost.Value
			End If
			.IDPopis = MojPopis.IDPopis
			.StavkiLPopis = StLPopis
		End With

		Return True

	End Function

	''' <summary>
	''' For rows of this count whose Sifra_Tar is three spaces, takes the tariff code and percentage
	''' from the article's tariff in KatArt and Tarifi. IDPopis is joined into the SQL text.
	''' </summary>
	Private Sub PopolniSifraTar()
		Dim com As New SqlClient.SqlCommand

		With com
			.Connection = cn
			.CommandType = CommandType.Text
			.CommandText = "UPDATE RPopis SET Sifra_Tar = T.Sifra_Tar, POsn = T.ProcOsn" & _
									 " FROM RPopis R, KatArt A, Tarifi T" & _
									 " WHERE R.Sifra_Tar = '   ' AND R.IDPopis = " & MojPopis.IDPopis & _
									 " AND R.Sifra_Art = A.Sifra_Art AND A.Sifra_Tar = T.Sifra_Tar"

			.ExecuteNonQuery()
		End With
	End Sub

	''' <summary>
	''' Current stock goes with current price and a disabled stock date. Switching to dated stock
	''' selects price on date and enables the date box.
	''' </summary>
	Private Sub btnTekZal_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTekZal.CheckedChanged
		If btnTekZal.Checked <> True Then
			btnTekCena.Checked = False
			btnCenaDat.Checked = True
			txtDatSost.Enabled = True
		Else
			btnTekCena.Checked = True
			btnCenaDat.Checked = False
			txtDatSost.Enabled = False
		End If
	End Sub

	''' <summary>
	''' Puts the fixed unit code in the box and makes it read-only, so a restricted user cannot post
	''' another unit.
	''' </summary>
	Private Sub PopolniOrg()
		txtSifOE.Text = bFixOe : txtSifOE.ReadOnly = True
	End Sub
#End Region

End Class
