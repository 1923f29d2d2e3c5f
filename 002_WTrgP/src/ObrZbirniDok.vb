' Builds summary documents from the transactions picked by a date range, an optional customer
' range and a radio option, and closes or unblocks them afterwards. CistoKnizi reads the document
' setup for the chosen option from SkrDok and checks for blocked documents, deleting them first
' when a single customer is being redone. It then runs sp_NapraviZbirniDok and groups the returned
' rows per customer, object and optionally salesman. VnesiDok saves each group as up to two
' documents, split by quantity sign, inside one transaction that also marks the source rows.
' Created documents collect in VnDokum so they can be printed at the end.
Imports System.Data.SqlClient

Public Class ObrZbirniDok

	Dim GreskaProv As New ErrorProvider
	''' <summary>
	''' System parameters are read once, when the form is constructed; their values are compared
	''' against "D" or against a customer code.
	''' </summary>
	Dim bZbFakNeNorrelor0Rabat As String = TekParam.ZemiStr("ZbFakNeNorrelor0Rabat")
	Dim bZbGotPekPoKup As String = TekParam.ZemiStr("ZbGotPekPoKup")
	Dim bZbKupNaPren As String = TekParam.ZemiStr("ZbKupNaPren")
	Dim bZbFktPoPat As String = TekParam.ZemiStr("ZbFktPoPat")
	Dim grboxCeni As New GroupBox
	Dim lblDatSost As New Label
	Dim txtDatSost As New DatumTextBox
	Dim lblDatOd As New Label
	Dim txtDatOd As New DatumTextBox
	WithEvents btnReprez As New OpstRadioButton
	WithEvents btnKalo As New OpstRadioButton
	WithEvents btnIsprMag As New OpstRadioButton
	WithEvents btnFraKup As New OpstRadioButton
	WithEvents btnFraKupPovrz As New OpstRadioButton
	WithEvents btnIsprDis As New OpstRadioButton
	WithEvents btnFraKupOdMag As New OpstRadioButton
	WithEvents btnFraMalOdMag As New OpstRadioButton
	WithEvents chIskluciMes As New OpstCheckBox
	Dim lblIsklMes As New System.Windows.Forms.Label
	Dim lblKupOd As New Label
	Dim lblKupDo As New Label
	Dim lblImeKupOd As New Label
	Dim lblImeKupDo As New Label
	WithEvents txtKupOd As New TugaSifra("Komint", 6, lblImeKupOd, Nothing)
	WithEvents txtKupDo As New TugaSifra("Komint", 6, lblImeKupDo, Nothing)
	Dim grboxZatv As New System.Windows.Forms.GroupBox
	Dim grboxOdBlokiraj As New System.Windows.Forms.GroupBox
	WithEvents cmdZatv As System.Windows.Forms.Button = New System.Windows.Forms.Button
	WithEvents cmdZatv1Kup As System.Windows.Forms.Button = New System.Windows.Forms.Button
	WithEvents cmdOdBlokiraj As System.Windows.Forms.Button = New System.Windows.Forms.Button

	''' <summary>
	''' Items of the group being built, split by quantity sign: quantities above zero go to
	''' StavkiPoz and all others to StavkiNeg. iPoz and iNeg are the last used indexes and iUBPoz
	''' and iUBNeg the current upper bounds; ResetStavki sets these and ReDimSamoOKStavki trims the
	''' arrays to them.
	''' </summary>
	Private StavkiPoz() As Stavr
	Private StavkiNeg() As Stavr
	Dim iPoz As Integer
	Dim iNeg As Integer
	Dim iUBPoz As Integer
	Dim iUBNeg As Integer
	''' <summary>
	''' Document types for the positive and the negative document, loaded from SkrDok (Mater_TipD1
	''' and Mater_TipD2) for the chosen option.
	''' </summary>
	Dim SifDokPoz As String
	Dim SifDokNeg As String
	''' <summary>
	''' Set when any item in the current group has a zero Uces value. VnesiDok reads it to decide
	''' whether to ask before invoicing, and ResetStavki clears it.
	''' </summary>
	Dim Ima0Uces As Boolean = False
	''' <summary>
	''' OE under which every summary document is saved, blocked documents are searched and the
	''' closing numbering is reset. DrugoLoad reads its price settings into the next two fields.
	''' </summary>
	Dim SifOEKnizi As String = "660"
	Dim DanCenaOEKnizi As String = "D"
	Dim VleciPlanskaC As String = ""

	''' <summary>
	''' Keys of the documents saved during one run, filled by SlDokum after each commit and used
	''' only for printing. iDok is the last used index and iUBDok the capacity.
	''' </summary>
	Dim VnDokum() As PolinjaZaKluc
	Dim iDok As Integer
	Dim iUBDok As Integer

	''' <summary>
	''' A blocked document returned by sp_DajBlokiranaFaktura for a single customer. These documents
	''' are deleted before regeneration, and DajBrojStFak reuses their numbers for the new
	''' documents.
	''' </summary>
	Private Structure StariFakturi
		Dim Sifra_OE As String
		Dim Sifra_Dok As String
		Dim Broj_Dok As String
		Dim Datum_Dok As Date
		Dim Sifra_Obj As Integer
		Dim Sifra_Pat As String
	End Structure

	Private lblImeDOk As New Label
	Private lblSifra_Dok As New Label
	Private WithEvents txtSifra_Dok As TugaSifra = New TugaSifra("TipDok", 3, lblImeDOk, Nothing, True)
	Private lblSifra_oe As New Label
	Private lblBroj_Dok As New Label
	Private WithEvents txtBroj_Dok As New NumTextBox
	Private WithEvents txtSifOe As New OpstTextBox

	Sub New(ByVal AktMoznost As String)
		MyBase.New("", AktMoznost)

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

	Protected Overrides Function ImeObrabotka() As String
		Return ""
	End Function

	Protected Overrides Function ImaDodOpc() As Boolean
		Return True
	End Function

	Protected Overrides Function DaliMozePak() As Boolean
		Return True
	End Function
	''' <summary>
	''' The quick-close button appears only when per-salesman grouping or the IzvDistr_UNI parameter
	''' is on. It is placed to the right of the radio group, level with its top. The unblock group
	''' is built only when per-salesman grouping is on.
	''' </summary>
	Protected Overrides Sub NacrtajEkran()

		GreskaProv.ContainerControl = Me

		OpstiPodatociForma("meni-zbirnidok", 380, TekProm.fontTekNum, 9, 880)

		SetirajParamForma(TekProm.TipoviMaski.Gusta)
		DodOpcSoKey = True

		'Izgled
		NovContainer(pnlLev)

		NovBezGroup()
		NadoluTekMe(0.1)
		DodPoleMe("datum", 8, lblDatOd, txtDatOd)
		DodPoleMe("m-datdo", 8, lblDatSost, txtDatSost)
		DodPoleOpisMe("m-kupuvac", 6, lblKupOd, txtKupOd, lblImeKupOd, 30)
		DodPoleOpisMe("m-kupuvac", 6, lblKupDo, txtKupDo, lblImeKupDo, 30)
		DodPoleMe("m-isklmes", 10, lblIsklMes, chIskluciMes)
		ZavrsiNovBezGroup()

		NovGroupRadio(grboxCeni, pnlLev, "prazen")
		DodPoleRadio("m-reprez", btnReprez)
		DodPoleRadio("m-kalo", btnKalo)
		DodPoleRadio("m-IspGot", btnIsprMag)
		DodPoleRadio("m-Fra", btnFraKup)
		DodPoleRadio("m-fra-povrz", btnFraKupPovrz)
		DodPoleRadio("m-IspDist", btnIsprDis)
		DodPoleRadio("m-fakodmag", btnFraKupOdMag)
		DodPoleRadio("m-fakmalodmag", btnFraMalOdMag)
		ZavrsiGroupRadio(200)

		If bZbFktPoPat = "D" OrElse TekParam.ZemiStr("IzvDistr_UNI") = "D" Then
			DodButtonMe("p-zatv-fakt1kup", 15, cmdZatv1Kup)
			cmdZatv1Kup.Left = grboxCeni.Left + grboxCeni.Width + 40
			cmdZatv1Kup.Top = grboxCeni.Top
			cmdZatv1Kup.Height += 20
			cmdZatv1Kup.BringToFront()
		End If
		DefContainer()


		NovContainer(pnlDesen)

		NovGroup(grboxZatv, "prazen")
		DodButton("m-zatvfak", 10, cmdZatv)
		ZavrsiGroup(220)

		If bZbFktPoPat = "D" Then
			NovGroup(grboxOdBlokiraj, "prazen")
			DodPole("m-oe", 6, lblSifra_oe, txtSifOe)
			DodPoleOpis("m-SifDok", 5, lblSifra_Dok, txtSifra_Dok, lblImeDOk, 10)
			DodPole("m-brdok", 5, lblBroj_Dok, txtBroj_Dok)
			DodButton("m-odblokiraj", 10, cmdOdBlokiraj)
			ZavrsiGroup(250)
		End If

	End Sub
	''' <summary>
	''' If loading the OE fails, DanCenaOEKnizi keeps its default "D". Invoice mode and the
	''' month-exclusion box start checked. The OE for unblocking is fixed to the same OE as
	''' SifOEKnizi and cannot be edited. The unblock group is moved below the enlarged close group.
	''' </summary>
	Protected Overrides Sub DrugoLoad()

		Dim TekBazaOrgEd As New BazaOrgEd
		Dim Gri As Greski

		If TekBazaOrgEd.Podigni(SifOEKnizi, PodigniOpcii.Postoecki, Gri) Then
			DanCenaOEKnizi = TekBazaOrgEd.CeniSoDanok
			VleciPlanskaC = TekBazaOrgEd.VleciPlanskaC
		End If


		btnIsprMag.Width += 20
		btnIsprDis.Width += 20
		grboxCeni.Width += 20

		lblDatOd.Text += " " & resTek.GetStrRob("od")
		lblKupOd.Text += " " & resTek.GetStrRob("od")
		lblKupDo.Text += " " & resTek.GetStrRob("do")

		btnFraKup.Checked = True
		chIskluciMes.Checked = True

		Me.ActiveControl = txtDatOd

		grboxZatv.Height += 40
		cmdZatv.Height += 40

		txtSifOe.Text = "660"
		txtSifOe.Enabled = False
		grboxOdBlokiraj.Top = grboxZatv.Height + 25
	End Sub
	Protected Overrides Sub NaknPoPotv()
		Me.ActiveControl = txtKupOd
	End Sub
	Protected Overrides Function TocnaVisina() As Integer
		Return 610
	End Function
	Protected Overrides Sub IzvrsiObrabotka()

		CistoKnizi()
		Me.ActiveControl = cmdKraj
	End Sub
	''' <summary>
	''' Runs the whole generation. First it maps the radio option to an event type and price flags,
	''' then reads that event's setup. Next it checks blocked documents, fetches the summary rows,
	''' and saves them group by group through VnesiDok. The branches are tested in order, so the
	''' Else branch covers btnIsprDis.
	''' </summary>
	Private Sub CistoKnizi()

		Dim TekCom As New SqlCommand, TekRed As SqlDataReader, Gri As Greski
		Dim Uslov As Boolean = True
		Dim TipNastan As String, KoiCeniMag As String, TekBroja As Integer
		Dim KoiCeni As String
		Dim TrebaShitf As String, TrebaShiftCel As String, TekKojaCena As String
		Dim Preden As Decimal
		Dim DaliPovrzSubj As String
		Dim BroiStDok As Integer
		Dim Stfak As StariFakturi()
		Dim SifOENastan As String
		Dim TipDok1 As String
		Dim SifPat As String
		Dim SifPatis As String
		Dim KomintPret As String = ""
		Dim ObjektPret As Integer = 0
		Dim KomintAkt As String = ""
		Dim ObjektAkt As Integer = 0

		TekBroja = -1
		BroiStDok = -1
		DaliPovrzSubj = ""
		KoiCeniMag = ""
		TrebaShitf = "D"
		TrebaShiftCel = "N"
		TekKojaCena = "D"
		Stfak = Nothing
		KoiCeni = TekParam.Cena1SoDanok
		' TrebaShitf, TrebaShiftCel and TekKojaCena go unchanged to sp_NapraviZbirniDok as
		' @Shiftiraj, @ShiftCel and @KojaCena. KoiCeni becomes the tax flag of every item's
		' document price.
		If btnReprez.Checked = Uslov Then
			TipNastan = "a-dd-reprez"
			TrebaShitf = "N"
		ElseIf btnKalo.Checked = Uslov Then
			TipNastan = "a-dd-kalo"
			TrebaShiftCel = "D"
		ElseIf btnFraKup.Checked = Uslov Then
			TipNastan = "a-dd-fispr-dis"
			If TekParam.KojaFirma <> "ELBELIA" Then TrebaShiftCel = "D"
		ElseIf btnFraKupPovrz.Checked = Uslov Then
			TipNastan = "a-dd-fispr-dis-povrz"
		ElseIf btnFraKupOdMag.Checked = Uslov Then
			TipNastan = "a-dd-fakturi"
		ElseIf btnIsprMag.Checked = Uslov Then
			TipNastan = "a-dd-isprat"
			If TekParam.KojaFirma = "ELBELIA" Then
				TekKojaCena = "M"
			Else
				TekKojaCena = "G"
			End If
			KoiCeni = TekParam.Cena2SoDanok
		ElseIf btnFraMalOdMag.Checked = Uslov Then
			TipNastan = "a-dd-malfri"
		Else
			TipNastan = "a-dd-gispr-dis"
			TrebaShiftCel = "D"
			TekKojaCena = "M"
			KoiCeni = TekParam.Cena2SoDanok
		End If
		' AndAlso binds tighter than OrElse, so the parameter test applies only to btnIsprDis. In
		' the grouped modes an empty customer bound is widened to the full range 000000–999999. In
		' all other modes both bounds are cleared, and the procedures receive DBNull.
		If btnFraKup.Checked OrElse btnFraKupOdMag.Checked OrElse btnFraKupPovrz.Checked OrElse btnIsprDis.Checked AndAlso bZbGotPekPoKup = "D" Then
			If txtKupOd.Text = "" Then txtKupOd.Text = "000000"
			If txtKupDo.Text = "" Then txtKupDo.Text = "999999"
		Else
			txtKupOd.Text = ""
			txtKupDo.Text = ""
		End If


		With TekCom
			.Connection = cn
			.CommandType = CommandType.Text
			.CommandText = "SELECT OrgED1, TipDok1, TipDok2, Mater_TipD1, Mater_TipD2, Povrz_Subj, KoiCeniMag, KoiCeniDok FROM SkrDok WHERE SkrOznaka = @SkrOznaka"
			.Parameters.Clear()
			.Parameters.Add(New SqlParameter("@SkrOznaka", TipNastan))
			TekRed = .ExecuteReader
			With TekRed
				If .Read Then
					SifOENastan = Konv.ObjVoStr(TekRed("OrgEd1"))
					TipDok1 = Konv.ObjVoStr(TekRed("TipDok1"))
					Dim TipDok2 As String = Konv.ObjVoStr(TekRed("TipDok2"))
					' TipDok1 can become a comma-separated list, such as "10, 12", which is passed
					' to the procedures as one string.
					If TipDok2 <> "" Then
						TipDok1 += ", " & TipDok2
					End If
					If btnFraKupPovrz.Checked AndAlso TekParam.KojaFirma <> "ELBELIA" Then
						TipDok1 += ",81,83"
					End If
					SifDokPoz = Konv.ObjVoStr(TekRed("Mater_TipD1"))
					SifDokNeg = Konv.ObjVoStr(TekRed("Mater_TipD2"))
					KoiCeniMag = Konv.ObjVoStr(TekRed("KoiCeniMag"))
					DaliPovrzSubj = Konv.ObjVoStr(TekRed("Povrz_Subj"))
					If btnFraKup.Checked OrElse btnFraKupOdMag.Checked OrElse btnFraKupPovrz.Checked Then
						' In the invoice modes, a KoiCeniDok value of "Z" in the setup replaces
						' the price choice made by the radio option.
						If Konv.ObjVoStr(TekRed("KoiCeniDok")) = "Z" Then TekKojaCena = "Z"
					End If
				End If
			End With
			TekRed.Close()
			' For btnIsprDis under this one company setting, without per-customer grouping, the
			' blocked-document check and the deletion are skipped.
			If btnIsprDis.Checked AndAlso TekParam.KojaFirma = "ELBELIA" AndAlso bZbGotPekPoKup <> "D" Then
				'nema ovoi delot za ELBELIA PRV DEO

			Else
				' The check covers both document types the run will create; for example, "20" and
				' "21" become "20, 21".
				Dim SifDokNafak As String
				SifDokNafak = SifDokPoz
				If SifDokNeg <> "" Then SifDokNafak += ", " & SifDokNeg


				.CommandType = CommandType.StoredProcedure
				.CommandText = "sp_ImaBlokirani"
				.Parameters.Clear()
				.Parameters.Add(New SqlParameter("@KoiOE", SifOEKnizi))
				.Parameters.Add(New SqlParameter("@KoiTipDok", SifDokNafak))
				.Parameters.Add(New SqlParameter("@Datum_Do", txtDatSost.Value))
				.Parameters.Add(New SqlParameter("@Komint_Od", IIf(txtKupOd.Text = "", System.DBNull.Value, txtKupOd.Text)))
				.Parameters.Add(New SqlParameter("@Komint_Do", IIf(txtKupDo.Text = "", System.DBNull.Value, txtKupDo.Text)))

				TekRed = .ExecuteReader
				If TekRed.Read Then
					BroiStDok = Konv.ObjVoInt(TekRed("BrDok"))
				End If
				TekRed.Close()
				' Existing blocked documents can be replaced only when the from and to customers
				' are equal. That includes the non-customer modes, where both are empty and
				' @Sifra_Kup is DBNull. Any other range stops the run and shows how many documents
				' are open.
				If BroiStDok > 0 Then
					If txtKupOd.Text = txtKupDo.Text Then
						If Not Msg.Norrelor("postoi", "Dali da se promenat postoeckite", DaNe.Da) = Uslov Then Exit Sub
						.CommandType = CommandType.StoredProcedure
						.CommandText = "sp_DajBlokiranaFaktura"
						.Parameters.Clear()
						.Parameters.Add(New SqlParameter("@Sifra_OE", SifOEKnizi))
						.Parameters.Add(New SqlParameter("@KoiTipDok", SifDokNafak))
						.Parameters.Add(New SqlParameter("@Datum_Dok", txtDatSost.Value))
						.Parameters.Add(New SqlParameter("@Sifra_Kup", IIf(txtKupOd.Text = "", System.DBNull.Value, txtKupOd.Text)))
						TekRed = .ExecuteReader

						Dim POstoiZatvStar As Boolean = False
						' The array starts with 21 slots and grows by 10 whenever TekBroja passes
						' the bound. It is trimmed to TekBroja afterwards; with no rows this gives
						' an empty array, and BrisiStariDok then deletes nothing.
						BroiStDok = 20
						ReDim Stfak(BroiStDok)
						While TekRed.Read
							TekBroja += 1
							If TekBroja > BroiStDok Then
								BroiStDok += 10
								ReDim Preserve Stfak(BroiStDok)
							End If

							Stfak(TekBroja).Sifra_OE = SifOEKnizi
							Stfak(TekBroja).Sifra_Dok = Convert.ToString(TekRed("Sifra_Dok"))
							Stfak(TekBroja).Broj_Dok = Convert.ToString(TekRed("Broj_Dok"))
							Stfak(TekBroja).Datum_Dok = Convert.ToDateTime(TekRed("Datum_Dok"))
							Stfak(TekBroja).Sifra_Obj = Konv.ObjVoInt(TekRed("Sifra_Obj"))
							Stfak(TekBroja).Sifra_Pat = Konv.ObjVoStr(TekRed("Sifra_Pat"))
							' If even one blocked document is dated before the closing date, the
							' run stops before anything is deleted.
							If Stfak(TekBroja).Datum_Dok < txtDatSost.Value Then
								POstoiZatvStar = True
							End If
						End While
						TekRed.Close()
						If POstoiZatvStar Then
							MessageBox.Show("Ima nezatvoreni dokumenti za postari datumi" & vbCrLf & "   i ne mozat da se promenat dokumentite")
							Exit Sub
						End If
						BroiStDok = TekBroja
						ReDim Preserve Stfak(BroiStDok)

						' Deletion happens before the new documents are built and outside their
						' transaction. A failure here leaves the run stopped with a pink message.
						If Not BrisiStariDok(Stfak) Then
							TekstPoraki.Text = "Ne moze da se izbrisat starite dokumenti" & vbCrLf & _
						"         POSTAPKATA NE ZAVR[I "
							TekstPoraki.BackColor = System.Drawing.Color.Pink
							Exit Sub
						End If
					Else
						TekstPoraki.Text = "Ima " + BroiStDok.ToString + " nezatvoreni stavki" & vbCrLf & _
					"Poni{tete gi predhodnite dokumenti, pa probajte povtorno"
						Exit Sub
					End If

				End If
			End If
			.CommandType = CommandType.StoredProcedure
			' The summary procedure can run long, so it uses the large timeout from TekOpc.
			.CommandTimeout() = TekOpc.TimeOutGolem()
			.CommandText = "sp_NapraviZbirniDok"
			.Parameters.Clear()
			.Parameters.Add(New SqlParameter("@KoiOE", SifOENastan))
			.Parameters.Add(New SqlParameter("@KoiTipDok", TipDok1))
			.Parameters.Add(New SqlParameter("@Datum_Do", txtDatSost.Value))
			.Parameters.Add(New SqlParameter("@Komint_Od", IIf(txtKupOd.Text = "", System.DBNull.Value, txtKupOd.Text)))
			.Parameters.Add(New SqlParameter("@Komint_Do", IIf(txtKupDo.Text = "", System.DBNull.Value, txtKupDo.Text)))
			.Parameters.Add(New SqlParameter("@Shiftiraj", TrebaShitf))
			.Parameters.Add(New SqlParameter("@ShiftCel", TrebaShiftCel))
			.Parameters.Add(New SqlParameter("@KojaCena", TekKojaCena))

			' The month-exclusion and per-salesman flags are sent only in the invoice modes. The
			' month flag is sent only for one company setting; otherwise the parameter is left out
			' entirely.
			If btnFraKup.Checked = Uslov Or btnFraKupPovrz.Checked = Uslov Or btnFraKupOdMag.Checked = Uslov Then
				If chIskluciMes.Checked = Uslov AndAlso TekParam.KojaFirma = "ELBELIA" Then
					.Parameters.Add(New SqlParameter("@IskluciMes", "D"))
				End If
				If bZbFktPoPat = "D" Then
					.Parameters.Add(New SqlParameter("@FktPoPat", "D"))
				End If
			End If
			If KoiCeniMag = "L" Then

				.Parameters.Add(New SqlParameter("@KoiCeniMag", KoiCeniMag))
				.Parameters.Add(New SqlParameter("@MagCeniZaOE", SifOEKnizi))
			End If

			TekRed = .ExecuteReader
		End With
		Dim Stavkii As StavrKup()
		Dim TekDanDokCena As String, TekDanMagCena As String, TekCenaBezDDV As Decimal
		Dim iStv As Integer, iUBStv As Integer
		iStv = -1
		' The row buffer starts with 801 slots and grows by 100 whenever the rows outrun it. It is
		' trimmed to the rows actually read once the reader closes.
		iUBStv = 800

		ReDim Stavkii(iUBStv)
		With TekRed
			While .Read
				iStv += 1
				If iStv > iUBStv Then
					iUBStv += 100
					ReDim Preserve Stavkii(iUBStv)
				End If
				Stavkii(iStv).STSifra_Art = Konv.ObjVoStr(TekRed("Sifra_Art"))
				Stavkii(iStv).STKolic = Konv.ObjVoDec(TekRed("Kolic"))
				'Ovde go menuvav
				Stavkii(iStv).STDokCena = Konv.ObjVoDec(TekRed("Cena"))
				Stavkii(iStv).STDanDokCena = KoiCeni
				Stavkii(iStv).STMagCena = Konv.ObjVoDec(TekRed("MagCena"))
				Stavkii(iStv).STDanMagCena = DanCenaOEKnizi
				Stavkii(iStv).STPTar = Konv.ObjVoStr(TekRed("Sifra_Tar"))
				Stavkii(iStv).STPOsn = Konv.ObjVoDec(TekRed("POsn"))
				Stavkii(iStv).STVlIzl = "I"
				Stavkii(iStv).STUces = Konv.ObjVoDec(TekRed("Uces"))
				Stavkii(iStv).STDobav = ""
				Stavkii(iStv).STSifra_Kup = Konv.ObjVoStr(TekRed("Sifra_Kup"))
				Stavkii(iStv).STSifra_Obj = Konv.ObjVoInt(TekRed("Sifra_Obj"))
				Stavkii(iStv).STCena1 = Konv.ObjVoDec(TekRed("GotCena"))
				Stavkii(iStv).STSifra_Pat = Konv.ObjVoStr(TekRed("Sifra_Pat"))

				'povraten subjekt bez presmetka
				If DaliPovrzSubj = "D" Then
					If KoiCeni = "D" Then
						Stavkii(iStv).STDokCena /= (1 + Stavkii(iStv).STPOsn / 100)
					End If
					Stavkii(iStv).STDanDokCena = "N"
					Stavkii(iStv).STPOsn = 0
				End If
			End While
		End With
		TekRed.Close()
		iUBStv = iStv
		ReDim Preserve Stavkii(iUBStv)
		iDok = -1
		iUBDok = 100

		ReDim VnDokum(iUBDok)
		ResetStavki()

		' In the grouped modes, rows come in customer order. A change of customer, object or, with
		' per-salesman grouping, salesman flushes the items collected so far through VnesiDok and
		' starts a new group. In the other modes KomintPret stays empty and all rows form one
		' group.
		For iStv = 0 To iUBStv
			TekDanDokCena = Stavkii(iStv).STDanDokCena
			TekDanMagCena = Stavkii(iStv).STDanMagCena
			If btnFraKup.Checked = Uslov OrElse btnFraKupPovrz.Checked = Uslov OrElse btnFraKupOdMag.Checked = Uslov OrElse btnIsprDis.Checked AndAlso bZbGotPekPoKup = "D" Then
				KomintAkt = Stavkii(iStv).STSifra_Kup
				ObjektAkt = Stavkii(iStv).STSifra_Obj
				SifPat = Stavkii(iStv).STSifra_Pat
				If KomintAkt <> KomintPret OrElse ObjektAkt <> ObjektPret OrElse (bZbFktPoPat = "D" AndAlso SifPat <> SifPatis) Then
					If KomintPret <> "" Then
						VnesiDok(KomintPret, ObjektPret, SifOENastan, TipDok1, Stfak, TekDanDokCena, TekDanMagCena, DaliPovrzSubj, SifPatis)
						ResetStavki()
					End If
					KomintPret = KomintAkt
					ObjektPret = ObjektAkt
					SifPatis = SifPat
				End If

			End If

			Preden = Stavkii(iStv).STKolic
			If Stavkii(iStv).STUces = 0 Then
				Ima0Uces = True
			End If
			' Zero quantities also go to the negative document. A quantity of -5 is stored there
			' as 5.
			If Preden > 0 Then
				iPoz += 1
				If iPoz > iUBPoz Then
					iUBPoz += 100
					ReDim Preserve StavkiPoz(iUBPoz)
				End If
				With StavkiPoz(iPoz)

					.STRBr = iPoz + 1
					.STSifra_Art = Stavkii(iStv).STSifra_Art
					.STKolic = Preden
					.STDokCena = Stavkii(iStv).STDokCena
					.STDanDokCena = KoiCeni
					.STMagCena = Stavkii(iStv).STMagCena
					.STDanMagCena = KoiCeni
					.STPTar = Stavkii(iStv).STPTar
					.STPOsn = Stavkii(iStv).STPOsn
					.STPOsnPren = Stavkii(iStv).STPOsn
					.STVlIzl = "I"
					.STUces = Stavkii(iStv).STUces
					.STDobav = ""
					.STCenaIznos = "N"
					.STKod_Danok = "D"
					.STKontrSer = ""
					.STTros = ""
					.STImeMat = ""
					.STEdMera = ""

					' STTezina carries GotCena so that NajdiCeniZaPren can later move it into the
					' warehouse price.
					.STTezina = Stavkii(iStv).STCena1
				End With
			Else
				iNeg += 1
				If iNeg > iUBNeg Then
					iUBNeg += 100
					ReDim Preserve StavkiNeg(iUBNeg)
				End If

				With StavkiNeg(iNeg)
					.STRBr = iNeg + 1
					.STSifra_Art = Stavkii(iStv).STSifra_Art
					.STKolic = Preden * -1
					.STDokCena = Stavkii(iStv).STDokCena
					.STDanDokCena = KoiCeni
					.STMagCena = Stavkii(iStv).STMagCena
					.STDanMagCena = KoiCeni
					.STPTar = Stavkii(iStv).STPTar
					.STPOsn = Stavkii(iStv).STPOsn
					.STPOsnPren = Stavkii(iStv).STPOsn
					.STVlIzl = "I"
					.STUces = Stavkii(iStv).STUces
					.STDobav = ""
					.STCenaIznos = "N"
					.STKod_Danok = "D"
					.STKontrSer = ""
					.STTros = ""
					.STImeMat = ""
					.STEdMera = ""
					.STTezina = Stavkii(iStv).STCena1
				End With
			End If


		Next
		' Flushes the last group, or the only group in the non-grouped modes. When there were no
		' rows, ReDimSamoOKStavki leaves both item arrays Nothing, so no document is built.
		VnesiDok(KomintPret, ObjektPret, SifOENastan, TipDok1, Stfak, TekDanDokCena, TekDanMagCena, DaliPovrzSubj, SifPatis)
		If iDok > -1 Then
			If Msg.Norrelor("pec-dokumenti", DaNe.Da) = Uslov Then
				iUBDok = iDok
				ReDim Preserve VnDokum(iUBDok)

				Dim PecatiInsert As DaNe = DaNe.Da
				Dim TekBazDok As BazaTipDok
				' Only the first document's type template decides whether an insert is printed.
				' Every document is then printed with the same setting.
				For iDok = 0 To iUBDok
					If iDok = 0 Then
						TekBazDok = New BazaTipDok
						If TekBazDok.Podigni(VnDokum(iDok).Sifra_Dok.ToString, PodigniOpcii.Postoecki, Gri) Then
							If TekBazDok.Obrazec <> "M" Then
								PecatiInsert = DaNe.Ne
							End If
						End If
					End If

					IzvMater.FakturaKalkulacija("P", VnDokum(iDok).Sifra_OE.ToString, VnDokum(iDok).Sifra_Dok.ToString, VnDokum(iDok).Broj_dok.ToString, _
					"", TipObrazec.Faktura, False, PecatiInsert, 1, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)


				Next
			End If
		End If

	End Sub
	''' <summary>
	''' Must run before each group is collected. It restores 201 empty slots on each side and clears
	''' the zero-discount flag.
	''' </summary>
	Private Sub ResetStavki()

		iPoz = -1
		iNeg = -1
		iUBPoz = 200
		iUBNeg = 200
		ReDim StavkiPoz(iUBPoz)
		ReDim StavkiNeg(iUBNeg)
		Ima0Uces = False


	End Sub
	''' <summary>
	''' Trims both arrays to their used length, or sets an array to Nothing when it is empty.
	''' VnesiDok's Nothing checks then build only the documents that have items.
	''' </summary>
	Private Sub ReDimSamoOKStavki()
		iUBPoz = iPoz
		iUBNeg = iNeg
		If iPoz > -1 Then
			ReDim Preserve StavkiPoz(iUBPoz)
		Else
			StavkiPoz = Nothing
		End If
		If iNeg > -1 Then
			ReDim Preserve StavkiNeg(iUBNeg)
		Else
			StavkiNeg = Nothing
		End If
	End Sub
	''' <summary>
	''' Saves one group as a positive and/or a negative document. The same transaction runs
	''' sp_MarkBlokirani for the group's customer, object and optional salesman. If either save
	''' fails, everything rolls back and nothing is recorded. After the commit, each created
	''' document is reported and added to VnDokum.
	''' </summary>
	Private Sub VnesiDok(ByVal Komint As String, ByVal Objekt As Integer, ByVal KoiOE As String, ByVal TipDok As String, ByVal StFakturi() As StariFakturi, ByVal TekDanDokCena As String, ByVal TekDanMagCena As String, ByVal DaliPovrzSubj As String, ByVal Patnik As String)
		Const Uslov As Boolean = True
		Dim VovGlMagacin As Boolean
		Dim tekTr As SqlClient.SqlCommand, Gri As Greski
		Dim TekDokrVlez As BazaDokr, TekDokrIzlez As BazaDokr
		TekDokrVlez = New BazaDokr
		TekDokrIzlez = New BazaDokr
		tekTr = New SqlCommand

		Dim ZatvorenaTransakcija As Boolean = False
		Dim Message As String


		Dim KojaJaObjekt As String
		Dim BrojDok As String
		Dim SnimiZatv As Boolean = False
		Dim BTrebaPren As Boolean

		BrojDok = ""
		BTrebaPren = False
		' The customer set by the ZbKupNaPren parameter, in plain invoice mode, gets transfer
		' documents with their own types and swapped prices.
		If btnFraKup.Checked AndAlso Komint = bZbKupNaPren Then BTrebaPren = True
		' Answering no skips this group entirely: no document is saved and its rows are not
		' marked.
		If TekParam.KojaFirma = "ELBELIA" AndAlso Ima0Uces AndAlso _
		bZbFakNeNorrelor0Rabat <> "D" AndAlso _
		 (btnFraKup.Checked = Uslov Or btnFraKupPovrz.Checked = Uslov Or btnFraKupOdMag.Checked = Uslov) Then
			If Not Msg.Norrelor("napravifak", "Za komintent " & Komint & " ima artikal so 0 rabat ", DaNe.Ne) Then
				Exit Sub
			End If
		End If
		ReDimSamoOKStavki()
		' KojaJaObjekt is left unset when Objekt is 0, so the document gets no object.
		If Objekt > 0 Then
			KojaJaObjekt = Objekt.ToString
		End If

		If Not StavkiPoz Is Nothing Then
			' A document number is reused from a deleted blocked document with the same object,
			' type and salesman; otherwise DajBrojStFak returns "" and a new number is taken.
			BrojDok = DajBrojStFak(StFakturi, Objekt, SifDokPoz, Patnik)
			SmestiVoBazaDokr(TekDokrVlez, SifDokPoz, Komint, KojaJaObjekt, BrojDok, _
			TekDanDokCena, TekDanMagCena, DaliPovrzSubj, BTrebaPren, Patnik)
			TekDokrVlez.Stavki = StavkiPoz
			If BTrebaPren Then NajdiCeniZaPren(TekDokrVlez)
			TekDokrVlez.NajdiSmestiZbirovi(TekDanDokCena, TekDanMagCena, "")
		End If
		If Not StavkiNeg Is Nothing Then
			BrojDok = DajBrojStFak(StFakturi, Objekt, SifDokNeg, Patnik)
			SmestiVoBazaDokr(TekDokrIzlez, SifDokNeg, Komint, KojaJaObjekt, BrojDok, _
			TekDanDokCena, TekDanMagCena, DaliPovrzSubj, BTrebaPren, Patnik)
			TekDokrIzlez.Stavki = StavkiNeg
			If BTrebaPren Then NajdiCeniZaPren(TekDokrIzlez)
			TekDokrIzlez.NajdiSmestiZbirovi(TekDanDokCena, TekDanMagCena, "")

		End If

		' The marking command is prepared here but runs only after both saves succeed, inside the
		' same transaction.
		With tekTr

			.Connection = cn
			.CommandType = CommandType.StoredProcedure
			.CommandText = "sp_MarkBlokirani"
			.Parameters.Clear()
			.Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
			.Parameters.Add(New SqlParameter("@KoiTipDok", TipDok))
			.Parameters.Add(New SqlParameter("@Datum_Do", txtDatSost.Value))
			.Parameters.Add(New SqlParameter("@Sifra_Kup", IIf(Komint = "", System.DBNull.Value, Komint)))
			.Parameters.Add(New SqlParameter("@Sifra_Obj", IIf(Objekt = 0, System.DBNull.Value, Objekt)))
			If bZbFktPoPat = "D" Then
				.Parameters.Add(New SqlParameter("@Sifra_Pat", IIf(Patnik = "", System.DBNull.Value, Patnik)))
			End If
		End With


		Dim tr As SqlTransaction
		Try
			tr = cn.BeginTransaction
			ZatvorenaTransakcija = True
			SnimiZatv = True


			' Only a document in the DefiniranNov state is saved. The negative document is tried
			' only if the positive save succeeded or was not needed.
			If TekDokrVlez.SostObj = SostDataObj.DefiniranNov Then
				SnimiZatv = TekDokrVlez.Zacuvaj(Gri, tr)
			End If

			If SnimiZatv Then
				If TekDokrIzlez.SostObj = SostDataObj.DefiniranNov Then
					SnimiZatv = TekDokrIzlez.Zacuvaj(Gri, tr)
				End If
			Else
				Try
					tr.Rollback()
				Catch
				End Try
				ZatvorenaTransakcija = False

				TekstPoraki.Text += vbCrLf & "Ne mo`e da se vnese dok. " & SifDokPoz
				TekstPoraki.BackColor = Color.Red

			End If
			If SnimiZatv Then

				tekTr.Transaction = tr
				tekTr.ExecuteNonQuery()
			Else
				Try
					tr.Rollback()
				Catch
				End Try
				ZatvorenaTransakcija = False
				TekstPoraki.Text += vbCrLf & "Ne mo`e da se vnese dok. " & SifDokNeg
				TekstPoraki.BackColor = Color.Red
			End If
			If Not SnimiZatv Then Exit Sub
			tr.Commit()
			ZatvorenaTransakcija = False
			' The item counters still hold the group sizes after trimming, so they tell which
			' documents were created.
			If iPoz > -1 Then
				TekstPoraki.Text += vbCrLf & "Napraven dokum. " & UnvFormat.OeDokBroj(TekDokrVlez.Sifra_oe, TekDokrVlez.Sifra_dok, TekDokrVlez.Broj_dok)
				SlDokum(TekDokrVlez)
			End If

			If iNeg > -1 Then
				TekstPoraki.Text += vbCrLf & "Napraven dokum. " & UnvFormat.OeDokBroj(TekDokrIzlez.Sifra_oe, TekDokrIzlez.Sifra_dok, TekDokrIzlez.Broj_dok)
				SlDokum(TekDokrIzlez)
			End If

		Catch ex As Exception
			If ZatvorenaTransakcija Then
				Try
					tr.Rollback()
				Catch
				End Try
			End If
			TekstPoraki.Text += vbCrLf & ex.Message
			TekstPoraki.BackColor = Color.Red

		End Try

	End Sub
	''' <summary>
	''' Moves the warehouse price into the document price, and the retail price held in STTezina
	''' into the warehouse price. For example, MagCena 80 and GotCena 100 become DokCena 80 and
	''' MagCena 100.
	''' </summary>
	Private Sub NajdiCeniZaPren(ByVal TekDokr As BazaDokr)
		Dim i As Integer
		Dim TekArt As New BazaArtikl
		With TekDokr
			For i = 0 To UBound(TekDokr.Stavki)

				.Stavki(i).STDokCena = .Stavki(i).STMagCena
				.Stavki(i).STMagCena = .Stavki(i).STTezina

			Next
		End With
	End Sub
	''' <summary>
	''' Keeps the key of a committed document for printing. The array grows by 30 past its bound,
	''' and each key part goes through Convert.ToInt32.
	''' </summary>
	Private Sub SlDokum(ByVal TekDokr As BazaDokr)

		iDok += 1
		If iDok > iUBDok Then
			iUBDok += 30
			ReDim Preserve VnDokum(iUBDok)
		End If
		Dim i As Integer
		i = iDok
		VnDokum(i).Sifra_OE = Convert.ToInt32(TekDokr.Sifra_oe)
		VnDokum(i).Sifra_Dok = Convert.ToInt32(TekDokr.Sifra_dok)
		VnDokum(i).Broj_dok = Convert.ToInt32(TekDokr.Broj_dok)
	End Sub
	''' <summary>
	''' Fills the document header. Transfer documents get type "4" for the positive side and "5" for
	''' the negative side, with the object as the receiver. The due days come from the customer's
	''' Rok_Dosp; if that is zero or the customer is missing, they default to 10 or 15 depending on
	''' the company setting. Every document is saved with Blokiran "T".
	''' </summary>
	Private Sub SmestiVoBazaDokr(ByRef KojDokr As BazaDokr, ByVal Sifra_Dok As String, _
	ByVal SifKup As String, ByVal SifObj As String, ByVal Broj_Dok As String, ByVal TekDanDokCena As String, _
	ByVal TekDanMagCena As String, ByVal DaliPovrzSubj As String, ByVal bTrebaPren As Boolean, ByVal SifPat As String)
		'Sifra_dok: Ko [to da bide:
		'TipDok, Mat_TipDok ili Pov_TipDOk
		Const Uslov As Boolean = True
		Dim RokKup As Integer
		Dim Gri As Greski
		Dim TipNalog As String
		If SifKup <> "" Then
			Dim TekBazKup As New BazaKomint
			If TekBazKup.Podigni(SifKup, PodigniOpcii.Postoecki, Gri) Then
				RokKup = TekBazKup.Rok_Dosp
				TipNalog = TekBazKup.KDrugo1
			End If
		End If
		If RokKup = 0 Then
			If TekParam.KojaFirma = "ELBELIA" Then
				RokKup = 10
			Else
				RokKup = 15
			End If
		End If

		With KojDokr
			.ForsNov = True
			.Sifra_oe = SifOEKnizi
			If bTrebaPren Then
				If Sifra_Dok = SifDokPoz Then
					.Sifra_dok = "4"
				Else
					.Sifra_dok = "5"
				End If
			Else
				.Sifra_dok = Sifra_Dok
			End If
			If Broj_Dok = "" Then
				.Broj_dok = .SledenBroj
			Else
				.Broj_dok = Broj_Dok
			End If
			If bTrebaPren Then
				.Sifra_prim = SifObj
				.Imadodatna = "D"
				.VlIzl = "I"
			Else
				.Sifra_prim = ""
				.Imadodatna = ""
			End If
			' The dates are turned into text through a dd/MM/yyyy format and Konv.DateTimeVoDat. A
			' customer whose KDrugo1 is "1", under the one company setting, gets the month of the
			' closing date instead of the range.
			Dim TekDat As Date = txtDatOd.Value
			Dim TextOdDat As String = Konv.DateTimeVoDat(Format(Convert.ToDateTime(TekDat.ToString), "dd/MM/yyyy"))
			TekDat = txtDatSost.Value
			Dim TextDoDat As String = Konv.DateTimeVoDat(Format(Convert.ToDateTime(TekDat.ToString), "dd/MM/yyyy"))

			If TipNalog = "1" AndAlso TekParam.KojaFirma = "ELBELIA" Then

				.Ispratnica = "za mesec " & TekDat.Month.ToString & "/" & TekDat.Year.ToString
			Else
				.Ispratnica = TextOdDat & " - " & TextDoDat
			End If
			.Sifra_Kup = SifKup
			.Sifra_Obj = SifObj
			.Datum_dok = txtDatSost.Value
			.Rok = RokKup
			.DanDokCena = TekDanDokCena
			.DanMagCena = TekDanMagCena

			.Blokiran = "T"

			' Linked-subject documents always carry untaxed document prices and tax code "C",
			' whatever prices the caller passed.
			If DaliPovrzSubj = "D" Then
				.DanDokCena = "N"
				.Kod_Danok = "C"
			End If
			.Sifra_Pat = SifPat
		End With

	End Sub
	''' <summary>
	''' Returns the number of the first blocked document that matches object, document type and
	''' salesman. The customer is not compared, because such a list exists only for single-customer
	''' runs. It returns "" when the list is Nothing or nothing matches.
	''' </summary>
	Private Function DajBrojStFak(ByVal StFakturi() As StariFakturi, ByVal Objekt As Integer, ByVal Sifra_Dok As String, ByVal Patnik As String) As String
		Dim i As Integer
		Dim BrojStFak As String = ""
		If Not StFakturi Is Nothing Then
			For i = 0 To UBound(StFakturi)
				If StFakturi(i).Sifra_Obj = Objekt And StFakturi(i).Sifra_Dok = Sifra_Dok AndAlso StFakturi(i).Sifra_Pat = Patnik Then
					BrojStFak = StFakturi(i).Broj_Dok
					Exit For
				End If
			Next
		End If
		Return BrojStFak
	End Function
	''' <summary>
	''' Deletes each listed document with its own Brisi call and stops at the first failure,
	''' returning False. An empty array returns True.
	''' </summary>
	Private Function BrisiStariDok(ByVal StFakturi() As StariFakturi) As Boolean
		Dim i As Integer
		Const Uslov As Boolean = True
		Dim tekDok As BazaDokr
		Dim Gri As Greski
		For i = 0 To UBound(StFakturi)
			tekDok = New BazaDokr
			With tekDok
				.Sifra_oe = StFakturi(i).Sifra_OE
				.Sifra_dok = StFakturi(i).Sifra_Dok
				.Broj_dok = StFakturi(i).Broj_Dok
				If Not .Brisi(Gri) Then Return False
			End With
		Next
		Return True
	End Function


	Private Sub cmdZatv_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdZatv.Click
		NapraviZatv(False)
	End Sub
	Private Sub cmdZatv1Kup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdZatv1Kup.Click
		NapraviZatv(True)
	End Sub
	''' <summary>
	''' Calls sp_ZatvZbirni for all customers, or for the customer range when called from the
	''' one-customer button. It then calls sp_StaviMaxbrDok for the fixed OE and direction "I". The
	''' two calls run separately, and any exception only changes the message.
	''' </summary>
	Private Sub NapraviZatv(ByVal SoKupuv As Boolean)
		Dim tekCom As New SqlCommand
		Try
			With tekCom
				.Connection = cn
				.CommandType = CommandType.StoredProcedure
				.CommandText = "sp_ZatvZbirni"
				.Parameters.Clear()
				If SoKupuv Then
					.Parameters.Add(New SqlParameter("@Sifra_Kup_Od", txtKupOd.Text))
					.Parameters.Add(New SqlParameter("@Sifra_Kup_Do", txtKupDo.Text))
				End If
				.ExecuteNonQuery()

				.CommandText = "sp_StaviMaxbrDok"
				.Parameters.Clear()
				.Parameters.Add(New SqlParameter("@Sifra_OE", SifOEKnizi))
				.Parameters.Add(New SqlParameter("@VlIzl", "I"))
				.ExecuteNonQuery()
			End With
			TekstPoraki.Text = "POSTAPKATA E USPE[NO ZAVR[ENA"

		Catch
			TekstPoraki.Text = "POSTAPKATA NE E ZATVR[ENA"
			TekstPoraki.BackColor = Color.Red

		End Try
	End Sub
	Private Sub cmdOdblokiraj_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOdBlokiraj.Click
		OdblokirajDOk()
	End Sub
	''' <summary>
	''' Sends the OE, document type and number as typed. Any exception is reported only through the
	''' message text and colour.
	''' </summary>
	Private Sub OdblokirajDOk()
		Const Uslov As Boolean = True
		Dim tekCom As New SqlCommand
		Try
			With tekCom
				.Connection = cn
				.CommandType = CommandType.StoredProcedure
				.CommandText = "sp_OdblokirajDokument"
				.Parameters.Clear()
				.Parameters.Add(New SqlParameter("@Sifra_Oe", txtSifOe.Text))
				.Parameters.Add(New SqlParameter("@Sifra_Dok", txtSifra_Dok.Text))
				.Parameters.Add(New SqlParameter("@Broj_Dok", txtBroj_Dok.Text))
				.ExecuteNonQuery()
			End With
			TekstPoraki.Text = "POSTAPKATA E USPE[NO ZAVR[ENA"

		Catch
			TekstPoraki.Text = "POSTAPKATA NE E ZATVR[ENA"
			TekstPoraki.BackColor = Color.Red

		End Try
	End Sub

End Class
