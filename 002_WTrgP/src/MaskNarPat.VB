Imports WTrgP.WebRefSrv
Imports System.Data.SqlClient

Partial Public Class MaskNarPat
	Inherits MaskNar

	Private bDefOe As String = TekParam.ZemiInt("nar_brz_oe").ToString()
	Private bDefNar As String = TekParam.ZemiInt("nar_brz_dok").ToString()
	Private bDefKomerc As String = TekParam.ZemiInt("nar_brz_komerc").ToString()
	Private bNarBrzDat As String = TekParam.ZemiStr("nar_brz_dat")
	Private bSpecNaracKup As String = TekParam.ZemiStr("spec_narac_kup")
	Private bDefDatNarPlusDena As Integer = TekParam.ZemiInt("DefDatNar") 
	Private SpecHndBrojNar As String = TekParam.ZemiStr("SpecHndBrojNar").Trim
	Private NarBezNacPl As String = TekParam.ZemiStr("nar_bez_nacpl").Trim

	Private GreskaProv As New ErrorProvider
	Private bMozeDaSeRaboti As Boolean = True

	Private Const SirinaForma As Integer = 920
	Private Const VisinaForma As Integer = 610

	Private popupNPFA As NasPanelFiltArt

	Private bOdnadvorSifOe As String
	Private bOdnadvorSifDok As String
	Private bOdnadvorBrDok As String
	Private bPovikanOdForm As Form

	Private WithEvents bTimer As Timer

	Private WithEvents bTimerPat As Timer

	Public Sub New(ByVal LokObj As BazaNaracki, ByVal AktMoznost As String)
		MyBase.New(LokObj, AktMoznost, "K")
		InitializeComponent()
		MojNar = LokObj
		MojNar.DefDatNarPlusDena = bDefDatNarPlusDena
	End Sub

	Public Sub New(ByVal LokObj As BazaNaracki, ByVal AktMoznost As String,
		ByVal PodTipNar As String, ByVal wSifOe As String, _
		ByVal wSifDok As String, ByVal wBrDok As String, _
		ByVal wPovikanOdForm As Form)
		MyBase.New(LokObj, AktMoznost, "K")
		InitializeComponent()
		MojNar = LokObj
		MojNar.DefDatNarPlusDena = bDefDatNarPlusDena
		bOdnadvorSifOe = wSifOe
		bOdnadvorSifDok = wSifDok
		bOdnadvorBrDok = wBrDok
		bPovikanOdForm = wPovikanOdForm

		bTimer = New System.Windows.Forms.Timer
		bTimer.Interval = 300
		bTimer.Enabled = True  'this marks the start of the timer
	End Sub

	Private Sub bTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bTimer.Tick
		bTimer.Enabled = False
		Try
			txtSifra_oe.Text = bOdnadvorSifOe
			txtSifra_nar.Text = bOdnadvorSifDok
			txtBroj_nar.Text = bOdnadvorBrDok
			SendKeys.Send(ControlChars.Cr & ControlChars.Cr & ControlChars.Cr)
		Catch ex As Exception

		End Try	
	End Sub

	Protected Overrides Sub NacrtajEkran()

		GreskaProv.ContainerControl = Me

		OpstiPodatociForma("meni-naracki", VisinaForma, TekProm.fontTekNum, 9, SirinaForma)

		SetirajParamForma(TekProm.TipoviMaski.Gusta)

		NovGroup(grboxOsn)

		If KomercBrzNar <> "D" Then
			DodPoleOpis("mp-Sifra_pat", 4, lblSifra_PatFix, lbltxtSifra_Pat, lblImePatFix, 30)
		End If

		DodPoleOpis("m-SifOE", 3, lblSifra_oe, txtSifra_oe, lblImeOrg, 30)
		DodPoleOpis("m-SifDok", 3, lblSifra_nar, txtSifra_nar, lblImeDok, 30)

		DodPole("m-brdok", 6, lblBroj_nar, txtBroj_nar)

		ZavrsiGroup(624)

		NovGroup(grboxEkst)

		DodPoleOpis("mp-Sifra_dob", 6, lblSifra_kup, txtSifra_kup, lblImeKup, 30)

		DodPole("m-obj", 30, lblSifra_Obj, lstObj)


		If bNarBrzDat = "D" Then
			DodPole("p-dat_naracka", 8, lblDatum_dok, txtDatum_dok)

			If NarBezNacPl <> "D" Then
				DodPoleDesnoOpis("mp-nivo", 3, lblNivo, txtNivo, lblImeNivo, 10)
			End If

		Else
			If NarBezNacPl <> "D" Then
				DodPoleOpis("mp-nivo", 3, lblNivo, txtNivo, lblImeNivo, 10)
			End If
		End If

		DodPole("mp-Rok", 4, lblRok, txtRok)


		DodPoleDesno("mp-Datum_dosp", 8, lblDatum_dosp, txtDatum_dosp)

		If KomercBrzNar = "D" Then
			DodPoleOpis("mp-Sifra_pat", 4, lblSifra_Pat, txtSifra_Pat, lblImePat, 15)
		End If

		DodPole("m-opis", 13, lblIdentif_br, txtIdentif_br)
		DodPole("mp-Uces", 5, lblUces, txtUces)
		ZavrsiGroup(624)

		NovBezGroup()

		'
		'cmdImport 
		'
		With cmdImport
			.Location = New Point(650, 35)
			.Size = New Size(120, 35)
			.Text = resTek.GetStrRob("m-importiraj")
			.TabStop = False
			.BackColor = Color.FromArgb(189, 189, 214)
			.FlatStyle = FlatStyle.Popup
			.TextAlign = ContentAlignment.MiddleCenter
			If TekParam.ImportNar = "D" Then
				Me.Controls.Add(cmdImport)
			End If
		End With

		'
		'cmdOdProfra
		'
		With cmdOdProfra
			.Location = New Point(780, 35)
			.Size = New Size(120, 35)
			.Text = resTek.GetStrRob("cmd-od-profra")
			.TabStop = False
			.BackColor = Color.FromArgb(189, 189, 214)
			.FlatStyle = FlatStyle.Popup
			.TextAlign = ContentAlignment.MiddleCenter
			If TekParam.ImportNar = "D" Then
				Me.Controls.Add(cmdOdProfra)
			End If
		End With
		If NarPoAsortSpec = "D" Then
			popupNPFA = New NasPanelFiltArt
			popupNPFA.Nacrtaj(5, 50)
			'
			'cmdSpecAsort
			'
			With cmdSpecAsort
				.Location = New Point(650, 100)
				.Size = New Size(120, 35)
				.Text = resTek.GetStrRob("po-asortiman") & " (F11)"
				.TabStop = False
				.BackColor = Color.FromArgb(189, 189, 214)
				.FlatStyle = FlatStyle.Popup
				.TextAlign = ContentAlignment.MiddleCenter

				Me.Controls.Add(cmdSpecAsort)

			End With
		End If
		'
		'cmdZemiIOS 
		'
		With cmdZemiIOS
			.Location = New Point(650, 150)
			.Size = New Size(120, 35)
			.Text = resTek.GetStrRob("m-zemiios")
			.TabStop = False
			.BackColor = Color.FromArgb(189, 189, 214)
			.FlatStyle = FlatStyle.Popup
			.TextAlign = ContentAlignment.MiddleCenter
			Me.Controls.Add(cmdZemiIOS)
		End With
		With cmdZemiKart
			.Location = New Point(650, 200)
			.Size = New Size(120, 35)
			.Text = resTek.GetStrRob("m-zemikartkup")
			.TabStop = False
			.BackColor = Color.FromArgb(189, 189, 214)
			.FlatStyle = FlatStyle.Popup
			.TextAlign = ContentAlignment.MiddleCenter
			Me.Controls.Add(cmdZemiKart)
		End With
		If TekParam.PakNarSys = "D" AndAlso PodTipNar = "K" Then
			With chBO
				.Location = New Point(650, 250)
				.Size = New Size(200, 35)
				.Text = resTek.GetStrRob("form-backorder")
				.TabStop = False
				.FlatStyle = FlatStyle.Popup
				.Checked = True
				Me.Controls.Add(chBO)
			End With
			With chForsBO
				.Location = New Point(650, 275)
				.Size = New Size(200, 35)
				.Text = resTek.GetStrRob("celanar-backorder")
				.TabStop = False
				.FlatStyle = FlatStyle.Popup
				Me.Controls.Add(chForsBO)
			End With

			With chZacuvajKakoPrivrNar
				.Location = New Point(650, 300)
				.Size = New Size(200, 35)
				.Text = resTek.GetStrRob("zacuvaj-kako-privr-nar").Trim
				.TabStop = False
				.Width = 300
				Me.Controls.Add(chZacuvajKakoPrivrNar)
			End With
		End If

		txtSifra_oe.DelOdKluc = True
		txtSifra_nar.DelOdKluc = True
		txtBroj_nar.DelOdKluc = True

		If TekParam.FakturnaSifrovnik = "D" Then
		   ImeCenaFakturna = TekParam.ZemiStr("cena_naslov_fakt").Trim
		End If

		PrasajFiksni = False

		lstObj.Height = 400

	End Sub	'NacrtajEkran

	Protected Overrides Sub DrugoLoad()

		MatStavki = New MaskNarStavki(Me)
		MatStavki.btnCena1.Checked = True
		MatStavki.PredvideniCeniStavi("N", "N")

		DodajHandleri()

		ForsirajMinLocation()

		PopolniOeDok()

		PopolniDrugoDef()


		Me.ActiveControl = txtBroj_nar

		SrediDesnoMeniKomint()

		If bDefKomerc = "" OrElse bDefKomerc = "0" Then
			If Not ZemiKomercijalist() Then
				bMozeDaSeRaboti = False
			End If	
		else
			If Not PodatociKomerc(bDefKomerc) Then
				bMozeDaSeRaboti = False
			End If	
		End If
		If bMozeDaSeRaboti Then
			PredloziBrojNaracka()
		End If
	End Sub

	Protected Overrides Sub OdPocetok()

		MojNar.Odnovo()

		MatStavki.StavkiOdPocetok()

		MojNar_DodeliOdObj()

		PopolniOeDok()

		PopolniDrugoDef()

		ProcitavFiksniSega = False
		TekOpcijaFixCena = -100

		If txtBroj_nar.Visible AndAlso txtBroj_nar.Enabled Then
			Me.ActiveControl = txtBroj_nar
		End If

	End Sub

	Private Sub txtBroj_nar_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBroj_nar.Enter

		PredloziBrojNaracka()

	End Sub

	Private Sub PredloziBrojNaracka()

		If KomercBrzNar = "D" OrElse SpecHndBrojNar = "D" Then
			txtBroj_nar.Text = MojNar.SledenBroj()
		Else
			Dim wSleden As String = KomercSledenBroj()
			AdjSleden(wSleden)
			txtBroj_nar.Text = wSleden
		End If

	End Sub

	Private Sub txtBroj_nar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBroj_nar.Validated

		If Konv.TxtVoInt(txtBroj_nar.Text) > 0 AndAlso _
			 SpecHndBrojNar <> "D" AndAlso _
			 Not IstKomerc(txtBroj_nar.Text.Trim, bDefKomerc) Then

			If txtBroj_nar.Text.Trim <> "" Then
				MsgBox("Brojot na naracka ne odgovara na komercijalistot")
				MojNar.Broj_Nar = ""
				txtBroj_nar.Text = MojNar.Broj_Nar
				MojNar.PostaviSostojbaKogaVekeMoras(SostDataObj.Nedefiniran)
			End If		
		Else
			MojNar.Broj_Nar = txtBroj_nar.Text
			txtBroj_nar.Text = MojNar.Broj_Nar
			MojNar.Sifra_Pat = bDefKomerc
			PopolniDrugoDef()
		End If
	End Sub

	Private Sub txtRok_Dodatno_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRok.Validated
		If ProcitavFiksniSega = True Then Exit Sub
		PrasajFiksniCeni()
		If TekParam.ForsBTekC = "D" Then
			ProcitavFiksniSega = True
		End If
	End Sub
	Private Sub txtUces_Dodatno_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUces.Validated
		Me.ActiveControl = MatStavki.txtSifraArt
	End Sub

	Private Sub DodajHandleri()

		DodajHandleriBlok(grboxOsn)
		DodajHandleriBlok(grboxEkst)

	End Sub

	Protected Overrides Sub PecatiTekObjekt()

		Dim ZabPecObr As Integer
		Dim SifOE As String = txtSifra_oe.Text.Trim()

		ZabPecObr = TekParam.F3FriFri

		If ZabPecObr <> 0 Then
			If Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", ZabPecObr) Then
				System.Windows.Forms.Application.DoEvents()
				If bKolkuPecOeDok > 0 Then
					For i As Integer = 1 To ZabPecObr
						IzvMater.Naracka("P", SifOE, txtSifra_nar.Text.Trim, MojNar.Broj_Nar.Trim, False, "", DaNe.Da, DaNe.Ne, DaNe.Ne, TipObrazec.Nisto)
					Next 
					For m As Integer = 0 To bKolkuPecOeDok - 1
						For n As Integer = 1 To ZabPecObr
							IzvMater.Naracka("P", bacPecOeDok(m).Sifra_OE.ToString, bacPecOeDok(m).Sifra_Dok.ToString, bacPecOeDok(m).Broj_dok.ToString, False, "", DaNe.Da, DaNe.Ne, DaNe.Ne, TipObrazec.Nisto)
						Next
					Next
				Else
					For i As Integer = 1 To ZabPecObr
						If bSpecNaracKup = "D" AndAlso MojNar.Sifra_Nar = "10" Then
							IzvMater.Naracka("P", SifOE, MojNar.Sifra_Nar, MojNar.Broj_Nar, False, "", DaNe.Ne, DaNe.Ne, DaNe.Ne, TipObrazec.Nisto)
							If i = 1 Then
								UnvStatNar.PostaviStatNar(MojNar.Sifra_oe, MojNar.Sifra_Nar, MojNar.Broj_Nar, "P")
							End If
						Else
							IzvMater.Naracka("P", SifOE, txtSifra_nar.Text.Trim, MojNar.Broj_Nar.Trim, False, "", DaNe.Da, DaNe.Ne, DaNe.Ne, TipObrazec.Nisto)
						End If
					Next
				End If
			End If
		End If
	End Sub

	Private Function ZemiKomercijalist() As Boolean
		Dim WExtra As String = ""
		Dim GotovPatnik As Boolean = False

		If Izbor.Opcii("prazen", "komercijalist", WExtra, "Patnici", 4) Then
			GotovPatnik = PodatociKomerc(WExtra)
			bDefKomerc = WExtra
		End If	
		Return GotovPatnik
	End Function

	Private Function PodatociKomerc(ByVal wSifraBara As String) As Boolean
		Dim LokPat As New BazaPatnici
		Dim wGreski As Greski
		Dim Uspesen As Boolean = False

		Uspesen = LokPat.Podigni(wSifraBara, PodigniOpcii.Postoecki, wGreski)
		If Uspesen Then
			lblImePatFix.Text = LokPat.Ime.Trim
			lbltxtSifra_Pat.Text = LokPat.Sifra_Pat.ToString
			Uspesen = True

		End If	
		Return Uspesen
	End Function

	Private Sub PopolniDrugoDef()

		txtNivo.Text = "F"

	End Sub

	Private Sub PopolniOeDok()

		txtSifra_oe.Text = bDefOe
		txtSifra_nar.Text = bDefNar
		txtSifra_oe_Validated(Nothing, Nothing)
		txtSifra_nar_Validated(Nothing, Nothing)

		txtSifra_oe.ReadOnly = True
		txtSifra_nar.ReadOnly = True

	End Sub
   
	Private Function KomercSledenBroj() As String

       Dim SleenBr As String = "", _
				  Upit As String, _
				  tKom As New SqlCommand

       Upit = "SP_NajdiBrNaracPoPat"

			 With tKom
            .CommandType = CommandType.StoredProcedure
            .CommandText = Upit
            .Connection = cn
            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@sifra_oe", Konv.TxtVoInt16(txtSifra_oe.Text)))
            .Parameters.Add(New SqlParameter("@sifra_nar", Konv.TxtVoInt16(txtSifra_nar.Text)))
            .Parameters.Add(New SqlParameter("@sifra_pat", Konv.TxtVoInt16(bDefKomerc)))
            .Parameters.Add(New SqlParameter("@broj_nar", SqlDbType.Int))
            .Parameters("@broj_nar").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

            .ExecuteNonQuery()

            If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                SleenBr = Convert.ToString(tKom.Parameters("@broj_nar").Value)
            End If
       End With
       Return SleenBr

   End Function

	Private Sub AdjSleden(ByRef wSleden As String)

		Dim BrPrv As Integer
		Dim BrPos As Integer
		Dim wSledenInt As Integer


		BrPrv = Konv.TxtVoInt(bDefKomerc) * 10000 + 1
		BrPos = (Konv.TxtVoInt(bDefKomerc) + 1) * 10000 - 1

		wSledenInt = Konv.TxtVoInt(wSleden) + 1
		If wSledenInt < BrPrv Then
			wSledenInt = BrPrv
		Elseif wSledenInt > BrPos Then
			wSledenInt = BrPos
		End If

		wSleden = wSledenInt.ToString

	End Sub


   Private Function IstKomerc(ByVal wBrojNar As String, ByVal wKomerc As String) As Boolean

       Dim BrojInt As Integer
       BrojInt = Konv.TxtVoInt(wBrojNar)
       If BrojInt <= 9999 Then

           Return False
      End If
      If wBrojNar.Substring(0, 2 + wBrojNar.Length - 6) <> wKomerc Then

		   Return False
      End If
      Return True

   End Function

	Protected Overrides Function UsteDrugoProveriAkc() As Boolean

		If KomercBrzNar <> "D" Then
			MojNar.Sifra_Pat = bDefKomerc
		End If	
		Return True

	End Function

	Private Sub cmdZemiIOS_Click(sender As Object, e As System.EventArgs) Handles cmdZemiIOS.Click
		ZemiVnesiKartKup("I")
	End Sub

	Private Sub cmdZemiKart_Click(sender As Object, e As System.EventArgs) Handles cmdZemiKart.Click
		ZemiVnesiKartKup("K")
	End Sub
	
	Private Sub ZemiVnesiKartKup(KartIOS As String)
		
		Dim cmdKomand As New SqlCommand
		Dim dsTabela As New DataSet
		Dim dtKomLis As DataTable
		Dim brRedKomLista As Integer
		Dim i, br As Integer

		Dim bKup, bOEKup, bSifDokKup, bBrDokKup, bSifZa As String
		Dim bDatumKup As DateTime
		Dim bDolzi, bPobaruva, bDolziPlateni, bPobaruvaPlateni As Decimal
		Dim bRok As Integer = 0
		Dim bUspesnoVneseno As Boolean = False

		If txtSifra_kup.Text = "" Then
			MessageBox.Show("Vnesete kupuvac")
			Return
		End If

		Dim wWebServ As WebRefSrv.wTrgSrv

		Try
			wWebServ = New WebRefSrv.wTrgSrv
			If KartIOS = "K" Then
				If Not wWebServ.ZemiKarticaKup(txtSifra_kup.Text, txtSifra_kup.Text, "", dsTabela, "", "") Then
					MessageBox.Show("NE DOBIV Kartica")
					Return
				End If
			Else
				If Not wWebServ.ZemiIOS(txtSifra_kup.Text, txtSifra_kup.Text, "", dsTabela, "", "") Then
					MessageBox.Show("NE DOBIV IOS")
					Return
				End If
			End If
		Catch ex As Exception
			MessageBox.Show(ex.Message)
			Return
		End Try


		brRedKomLista = dsTabela.Tables(0).Rows.Count

		Try
			With cmdKomand
				.Connection = cn
				.CommandType = CommandType.Text
				.CommandText = "DELETE FROM AnFinDok WHERE Sifra_Kup = @Sifra_Kup"
				.Parameters.Clear()
				.Parameters.Add(New SqlParameter("@Sifra_Kup", txtSifra_kup.Text))
				.ExecuteNonQuery()
			End With

			dtKomLis = dsTabela.Tables(0)

			For i = 0 To dtKomLis.Rows.Count - 1

				br = br + 1

				bKup = dtKomLis.Rows(i).Item("Kup").ToString()
				bOEKup = dtKomLis.Rows(i).Item("OE").ToString()
				bSifDokKup = dtKomLis.Rows(i).Item("SifDok").ToString()
				bBrDokKup = dtKomLis.Rows(i).Item("BrDok").ToString()
				bSifZa = dtKomLis.Rows(i).Item("SifZa").ToString()
				bDatumKup = Konv.ObjVoDate(dtKomLis.Rows(i).Item("Dat"))
				bRok = Konv.ObjVoInt(dtKomLis.Rows(i).Item("Rok"))
				bDolzi = Konv.ObjVoDec(dtKomLis.Rows(i).Item("Dol"))
				bPobaruva = Konv.ObjVoDec(dtKomLis.Rows(i).Item("Pob"))
				bDolziPlateni = Konv.ObjVoDec(dtKomLis.Rows(i).Item("PDol"))
				bPobaruvaPlateni = Konv.ObjVoDec(dtKomLis.Rows(i).Item("PPob"))

				With cmdKomand
					.CommandType = CommandType.StoredProcedure
					.CommandText = "sp_ZacuvajAnFinDok"
					.Parameters.Clear()
					.Parameters.Add(New SqlParameter("@Sifra_OE", bOEKup))
					.Parameters.Add(New SqlParameter("@Sifra_Dok", bSifDokKup))
					.Parameters.Add(New SqlParameter("@Broj_Dok", bBrDokKup))
					.Parameters.Add(New SqlParameter("@BrojDok", dsTabela.Tables(0).Rows(i).Item("BrojDok").ToString()))
					.Parameters.Add(New SqlParameter("@Sifra_Nal", 1))
					.Parameters.Add(New SqlParameter("@Broj_Nal", 1))
					.Parameters.Add(New SqlParameter("@Datum_Nal", bDatumKup))
					.Parameters.Add(New SqlParameter("@Kto", dsTabela.Tables(0).Rows(i).Item("Kto").ToString()))
					.Parameters.Add(New SqlParameter("@Sifra_Za", bSifZa))
					.Parameters.Add(New SqlParameter("@Sifra_Kup", bKup))
					.Parameters.Add(New SqlParameter("@Dolzi", bDolzi))
					.Parameters.Add(New SqlParameter("@Pobaruva", bPobaruva))
					.Parameters.Add(New SqlParameter("@Plateno_Dolzi", bDolziPlateni))
					.Parameters.Add(New SqlParameter("@Plateno_Pobar", bPobaruvaPlateni))
					.Parameters.Add(New SqlParameter("@Dev_Dolzi", 0.0))
					.Parameters.Add(New SqlParameter("@Dev_Pobaruva", 0.0))
					.Parameters.Add(New SqlParameter("@Dev_Plat_Dolzi", 0.0))
					.Parameters.Add(New SqlParameter("@Dev_Plat_Pobar", 0.0))
					.Parameters.Add(New SqlParameter("@Kurs", 0.0))
					.Parameters.Add(New SqlParameter("@KojaVal", DBNull.Value))
					.Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value))
					.Parameters.Add(New SqlParameter("@Datum_Dok", bDatumKup))
					.Parameters.Add(New SqlParameter("@Rok", bRok))

					.Parameters.Add(New SqlParameter("@Sifra_Oper", "0"))
					.Parameters.Add(New SqlParameter("@Sifra_OpIz", "0"))
					.Parameters.Add(New SqlParameter("@Danok1", "0"))
					.Parameters.Add(New SqlParameter("@Danok2", "0"))
					.Parameters.Add(New SqlParameter("@Opis", ""))
					.Parameters.Add(New SqlParameter("@Broj_Kalk", DBNull.Value))
					.Parameters.Add(New SqlParameter("@OdNadvor", DBNull.Value))
					.Parameters.Add(New SqlParameter("@TipDevKalk", DBNull.Value))
					.Parameters.Add(New SqlParameter("@Sifra_Nivo", DBNull.Value))
					.Parameters.Add(New SqlParameter("@NovAnid", DBNull.Value))
					.ExecuteNonQuery()
				End With
			Next i
			bUspesnoVneseno = True

			If KartIOS = "K" Then
				IzvFin.KartIOS("G", txtSifra_kup.Text.Trim, "", "", DaNe.Ne, KupuvacDobavuvac.Kupuvac, _
				"", "", "", "", DaNe.Ne, "", _
				Podreduvanje.PoDatDok, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", DaNe.Ne, GrupirajPo.PoNisto, DaNe.Ne)
			Else
				IzvFin.KartIOS("G", txtSifra_kup.Text.Trim, "", "", DaNe.Da, KupuvacDobavuvac.Kupuvac, _
				"", "", "", "", DaNe.Ne, "", _
				Podreduvanje.PoDatDok, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", DaNe.Ne, GrupirajPo.PoNisto, DaNe.Ne)
			End If	
			dtKomLis = Nothing

			Return
		Catch gr As Exception
			bUspesnoVneseno = False
			MsgBox(gr.Message)
		End Try
	End Sub
	
	Private Sub cmdSpecAsort_Click(sender As Object, e As System.EventArgs) Handles cmdSpecAsort.Click
		CistoAsortVnes()
	End Sub
	
	Public Overrides Sub CistoAsortVnes()

		If MojNar.SostObj = SostDataObj.Nedefiniran Then
			MsgBox("Prvo zapocni dokument i vnesi kupuvac")
			Exit Sub
		End If

		popupNPFA.SetTekCTRL()
		popupNPFA.ShowDialog()

		If popupNPFA.ImaNekojFilter Then
			Dim wAFilt As NasPanelFiltArt.AFLTStru = popupNPFA.DajAFLT
			MatStavki.PopolniOdFiltArt(MojNar.Sifra_Kup, MojNar.Sifra_oe, MojNar.Sifra_Nar, wAFilt)
			Me.BringToFront()
		End If

	End Sub    

	Private Sub cmdImport_Click(sender As Object, e As System.EventArgs) Handles cmdImport.Click
		CistoImport()
	End Sub

	Private Sub CistoImport()

		If MojNar.SostObj = SostDataObj.DefiniranOdBaza Then
			Msg.Por("prevznovdok")
			Return
		End If

		If MojNar.SostObj = SostDataObj.Nedefiniran Then
			Msg.Por("zapnovdok")
			Return
		End If

		Dim TipImp As String = "nargen"

		Dim StawkiI() As StaNaracki
		Dim dsTabelaI As DataSet
		Dim wIspratiCeni As String
		Dim wIspratiRabati As String

		Dim Uspesno As Boolean

		Uspesno = ObrImportGen.ImpNar(TipImp, dsTabelaI)
		If Not Uspesno Then Return

		wIspratiCeni = "D"
		wIspratiRabati = "D"

		If MojNar.VlIzl = "V" Then
			wIspratiCeni = "N"
			wIspratiRabati = "N"
			MojNar.DanDokCena = "N"
			chkSoDanok.Checked = False
		End If

		Uspesno = UnvNarForm.FormNarStavki(MojNar.Sifra_oe, dsTabelaI.Tables(0), wIspratiCeni, wIspratiRabati, False, StawkiI, Nothing)
		If Not Uspesno Then Return

		MojNar.Stavki = StawkiI

		MojNar_DodeliOdObj()
	 
		MatStavki.ZemiStavkiOdObj(MojNar)

		NapolniOsnUslProd()

		If TekParam.PakNarSys = "D" AndAlso PodTipNar = "K" Then
			MatStavki.NapolniRezKolic_PakNarSys()
		End If

		MatStavki.OsveziOdLista()

		If TekParam.ForsBTekC = "D" AndAlso FixniCeniNar = "D" AndAlso TekOpcijaFixCena > 0 Then
			FiksniCeniResi(TekOpcijaFixCena)
		End If

		Me.ActiveControl = txtIdentif_br

	End Sub	

	Private Sub cmdOdProfra_Click(sender As Object, e As System.EventArgs) Handles cmdOdProfra.Click
				PrevzOdProfra()
	End Sub

	Private Sub PrevzOdProfra()

		If MojNar.SostObj = SostDataObj.DefiniranOdBaza Then
			Msg.Por("prevznovdok")
			Return
		End If

		If MojNar.SostObj = SostDataObj.Nedefiniran Then
			Msg.Por("zapnovdok")
			Return
		End If

		Dim wSifOeProfra As String
		Dim wSifDokProfra As String
		Dim wBrDokProfra As String

		wSifOeProfra = TekParam.ZemiStr("prof_prevz_oe")
		wSifDokProfra = TekParam.ZemiStr("prof_prevz_dok")
		wBrDokProfra = ""

		If Not Izbor.Opcii("prevz-dok", "OrgEd", wSifOeProfra, "OrgEd", 3, "tipdok", wSifDokProfra, "TipNarac", 3, "prevz-dok-broj", wBrDokProfra, 8) Then
			Msg.Por("neizbra")
			Return
		End If
		If Konv.TxtVoInt(wBrDokProfra) <= 0 OrElse Konv.TxtVoInt(wSifOeProfra) <= 0 OrElse Konv.TxtVoInt(wSifDokProfra) <= 0 Then
			Msg.Por("neistpdok")
			Return
		End If

		Dim LokNar As New BazaNaracki
		Dim GreskaPod As Greski

		wSifOeProfra = wSifOeProfra.Trim
		wSifDokProfra = wSifDokProfra.Trim
		wBrDokProfra = wBrDokProfra.Trim

		If Not LokNar.Podigni(wSifOeProfra, wSifDokProfra, wBrDokProfra, PodigniOpcii.Postoecki, GreskaPod) Then
			Msg.Por("profaktnepos", UnvFormat.OeDokBroj(wSifOeProfra, wSifDokProfra, wBrDokProfra))
			Return
		End If

		Dim KopirajOstanato As Boolean
		Dim KakoProfaktura As Boolean = True

		KopirajOstanato = True

		MojNar.KopirajOdDrugObj(LokNar, True, True, KopirajOstanato, False, False, False, KakoProfaktura)

		MojNar_DodeliOdObj()
		MatStavki.ZemiStavkiOdObj(MojNar, False, True)

		NapolniOsnUslProd()

		If TekParam.PakNarSys = "D" AndAlso PodTipNar = "K" Then
			MatStavki.NapolniRezKolic_PakNarSys()
		End If

		MatStavki.OsveziOdLista()

		If TekParam.ForsBTekC = "D" AndAlso FixniCeniNar = "D" AndAlso TekOpcijaFixCena > 0 Then
			FiksniCeniResi(TekOpcijaFixCena)
		End If

		Me.ActiveControl = txtIdentif_br

	End Sub

End Class
