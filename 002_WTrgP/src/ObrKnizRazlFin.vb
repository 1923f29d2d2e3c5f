' Posts the difference records returned by sp_DajRazlFinZaAzur into a general-ledger journal, for
' one organisational unit or for each unit of a group, and lets the user reopen such records for a
' single month. IzvrsiObrabotka calls AzurDokumenti once per unit. AzurDokumenti loads the posting
' rules through OdrSifNal, checks that the journal's month matches the end date, and hands over to
' AzurDok. AzurDok reserves the journal, reads the records and groups them per document, and
' builds ledger lines through NapraviGStav and DodajGstavkiOdDok. It saves each document's lines
' in its own transaction and then releases the journal.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Public Class ObrKnizRazlFin
	'This call is required by the Windows Form Designer.
	Public Sub New(ByVal AktMoznost As String)
		MyBase.New("", AktMoznost)
		InitializeComponent()
	End Sub
	''' <summary>
	''' One ledger line ready to be saved through BazaGStav. RbrNalog is its running number inside
	''' the journal, and Dolzi/Pobaruva hold the debit or credit amount.
	''' </summary>
	Public Structure GStavki
		Dim Sifra_Nal As String
		Dim Broj_nal As String
		Dim Datum_Nal As Date
		Dim Kto As String
		Dim Datum_dok As Date
		Dim Dolzi As Decimal
		Dim Pobaruva As Decimal
		Dim Dev_Dolzi As Decimal
		Dim Dev_Pobaruva As Decimal
		Dim KojaVal As String
		Dim Sifra_OE As String
		Dim AnID As Integer
		Dim Opis As String
		Dim Opis2 As String
		Dim RbrNalog As Integer
		Dim DaliOrg As String
		Dim DaliKup As String
		Dim DaliDev As String
		Dim MoraNova As String
		Dim DokrID As Integer
		Dim DokrZbID As Integer
	End Structure
	''' <summary>
	''' One posting rule copied from a BazaAvtKont item. OdrSifNal adds the target journal number
	''' and date, which are the same for every rule in the list.
	''' </summary>
	Public Structure AvtKontOE
		Dim Sifra_OE As String
		Dim Sifra_Dok As String
		Dim Sifra_Prim As String
		Dim Sifra_Nal As String
		Dim Broj_Nal As String
		Dim Datum_Nal As Date
		Dim Kto_Anal As String
		Dim DP As String
		Dim Kumul As String
		Dim FillRazl As String
		Dim OrgEd_OdPrima As String
		Dim Kto_OdDok As String
		Dim POsn As Decimal
		Dim KojIznos As String
		Dim PlusMinus As String
		Dim DaliOrg As String
		Dim DaliKupuv As String
		Dim DaliDev As String
		Dim Knizi_VoOE As String
		Dim Po_Art_Kto As String
	End Structure
	''' <summary>
	''' One row read from sp_DajRazlFinZaAzur. The pair Sifra_OE plus Broj_RazlFin identifies a
	''' document, and several rows may share that pair with different Posn or Kto_AnalArt values.
	''' </summary>
	Public Structure RazlFin
		Dim Broj_RazlFin As Integer
		Dim Datum_Dok As Date
		Dim Sifra_OE As String
		Dim Sifra_Art As String
		Dim Posn As Decimal
		Dim Ptar As String
		Dim VlIzl As String
		Dim Iznos_Razl As Decimal
		Dim Kto_AnalArt As String
	End Structure
	Protected Overrides Function ImeObrabotka() As String
		ImeObrabotka = ""
	End Function
	Protected Overrides Function ImaDodOpc() As Boolean
		ImaDodOpc = True
	End Function
	Protected Overrides Sub NacrtajEkran()
		'da gi napolni tekstbox-ovite
		GreskaProv.ContainerControl = Me
		OpstiPodatociForma("meni-azurdok", TocnaVisina, TekProm.fontTekNum, 9, 880)
		SetirajParamForma(TekProm.TipoviMaski.Gusta)
		NovContainer(pnlLev)
		DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
		DodPoleOpisMe("p-gr_orged", 6, lblGrOrgEd, txtGrOrgEd, lblImeGrOrgEd, 10)
		DodPoleMe("datum", 8, lblDatOd, txtDatOd)
		DodPoleMeDesnoTxt(1, 8, lblDatOd, txtDatDo)
		DodLabelaMe("prazen", lblPrazen)
		DodPoleMe("m-brnal", 6, lblBrNal, txtBrNal)
		NovContainer(pnlDesen)
		NovGroup(grboxOtv, "prazen")
		DodButton("meni-otvkniz", 12, cmdOtv)
		DefContainer()
	End Sub
	Protected Overrides Sub DrugoLoad()
		With cmdOtv
			.Height = .Height + 30
		End With
		With lblDatOd
			.Text = .Text & " " & resTek.GetStrRob("od") & " - " & resTek.GetStrRob("do")
		End With
		' The default range runs from 1 January to yesterday. Outside January it spans several
		' months, so cmdOtv_Click rejects it until the user narrows it.
		txtDatOd.Value = CDate("01/01/" & Year(Today()))
		txtDatDo.Value = Today.AddDays(-1)
		Me.ActiveControl = txtOrgEd
	End Sub
	Protected Overrides Function TocnaVisina() As Integer
		TocnaVisina = 550
	End Function
	''' <summary>
	''' A group code takes priority over a single unit. Every unit gets the same dates and journal
	''' number, and all messages collect in TekstPoraki.
	''' </summary>
	Protected Overrides Sub IzvrsiObrabotka()
		Dim wi As Integer
		Dim ArrOE() As String
		Dim wZatvNal As Boolean = False
		Dim bGreska As Greski
		Dim Max As Integer = -1
		If txtGrOrgEd.Text <> "" Then
			Dim bGrOrg As New BazaGrOrg
			If bGrOrg.Podigni(txtGrOrgEd.Text, PodigniOpcii.Postoecki, bGreska) Then
				' If the group cannot be loaded, Max stays -1 and the loop below posts nothing.
				Max = UBound(bGrOrg.OrgEdinici)
				ReDim ArrOE(Max)
				ArrOE = bGrOrg.OrgEdinici
			End If
			For wi = 0 To Max
				AzurDokumenti(ArrOE(wi), CDate(txtDatOd.Value), CDate(txtDatDo.Value), txtBrNal.Text, TekstPoraki, wZatvNal)
			Next
		Else
			AzurDokumenti(txtOrgEd.Text, CDate(txtDatOd.Value), CDate(txtDatDo.Value), txtBrNal.Text, TekstPoraki, wZatvNal)
		End If
	End Sub
	''' <summary>
	''' Returns True only after AzurDok has run. Exiting early on a failed rule lookup or an empty
	''' rule list leaves the default False.
	''' </summary>
	Public Shared Function AzurDokumenti(ByVal SifOrgEd As String, ByVal DatumOd As Date, ByVal DatumDo As Date, ByVal BrNalog As String, ByVal txtZaPoraki As OpstTextBox, ByVal bZatvNal As Boolean) As Boolean
		Dim bBrojNaloga As Boolean = False
		Dim bGreska As Greski
		Dim SAvtKont() As AvtKontOE
		If Not OdrSifNal(BrNalog, SAvtKont, SifOrgEd, bBrojNaloga) Then
			Exit Function
		End If
		' UBound of the empty array set up in OdrSifNal is -1, meaning no rules exist for this
		' unit.
		If UBound(SAvtKont) < 0 Then
			Call Msg.Por("a-nedefavtkont", SifOrgEd)
			Exit Function
		End If
		Dim bNal As New BazaNalozi
		If bNal.Podigni(SAvtKont(0).Sifra_Nal, Konv.TxtVoInt(SAvtKont(0).Broj_Nal), PodigniOpcii.Postoecki, bGreska) Then
			' The journal must be in the same month and year as DatumDo. For example, a journal
			' dated 31 March with DatumDo 15 April is refused with a message. If the journal
			' cannot be loaded, this check is skipped.
			If Not (bNal.Datum_Nal.Month = DatumDo.Month AndAlso bNal.Datum_Nal.Year = DatumDo.Year) Then
				txtZaPoraki.Text = txtZaPoraki.Text + "Nalog " + UnvFormat.TipnalBrojnal(SAvtKont(0).Sifra_Nal, Konv.TxtVoInt(SAvtKont(0).Broj_Nal))
				' The message language follows the configured country code.
				If TekParam.Drzava = "HR" OrElse TekParam.Drzava = "SR" OrElse TekParam.Drzava = "CG" Then
					txtZaPoraki.Text = txtZaPoraki.Text + "nije azuriran posto datum naloga je iz drugog meseca" + vbCrLf
				Else
					txtZaPoraki.Text = txtZaPoraki.Text + "ne e a`uriran bidejki datumot na nalogot e vo drug mesec" + vbCrLf
				End If
				Return False
			End If
		End If
		AzurDok(txtZaPoraki, SifOrgEd, DatumOd, DatumDo, SAvtKont, bZatvNal, bBrojNaloga)
		Return True
	End Function
	Protected Overrides Sub NaknPoPotv()
		Me.ActiveControl = txtOrgEd
	End Sub
	''' <summary>
	''' Reads all pending records for the unit and period, then posts them document by document. A
	''' failure in one document rolls back only that document, and the loop goes on with the next.
	''' </summary>
	Private Shared Sub AzurDok(ByRef txtZaPor As OpstTextBox, ByRef SifOrgEd As String, ByRef DatOd As Date, ByRef DatDo As Date, ByRef SAvtKont() As AvtKontOE, ByVal bZatvNal As Boolean, ByVal PoArtKtoIma As Boolean)
		Dim cmdSel As New SqlCommand
		Dim cmdDokrZaImp As New SqlCommand
		Dim tRS As SqlDataReader
		Dim bDaliKniz As Boolean
		Dim bDalidaPravimGstav As Boolean
		Dim GstavkiOd() As GStavki
		Dim wi As Integer
		Dim MaxRBRNal As Integer
		Dim tmpKraenDat As String
		Dim brojSt As Integer
		Dim wRedNBrNove As Integer
		Dim RazlFin() As RazlFin
		Dim ArrRazlFin() As RazlFin
		Dim tmpTransaction As SqlTransaction
		Dim ArtKontMap() As BazaAvtKontArtMap.StrArtKontMap
		Dim wPorAktivnosti As String
		Dim SifNal As String
		Dim BrNal As String
		Dim BrStavPreglDok As Integer
		' For DatDo of 5 March this gives " do 5/3". It is passed on as the line description, but
		' DodajGstavkiOdDok replaces it with the unit and document number.
		tmpKraenDat = " do " + DatDo.Day.ToString + "/" + DatDo.Month.ToString
		wPorAktivnosti = tmpKraenDat
		cmdSel.Connection = cn
		cmdDokrZaImp.Connection = cn
		wRedNBrNove = 0
		' The raw rows array grows in steps of 100 and is trimmed to the real count after reading.
		Dim MaxRazlFinZaAzur As Integer = 100
		ReDim ArrRazlFin(MaxRazlFinZaAzur)
		Dim wiRazlFin As Integer
		' RazlFin collects one entry per distinct document. It starts empty with an upper bound of
		' -1.
		Dim iEden As Integer = -1
		ReDim RazlFin(iEden)
		With cmdSel
			.Connection = cn
			.CommandType = CommandType.StoredProcedure
			.CommandText = "sp_DajRazlFinZaAzur"
			.Parameters.Clear()
			' An empty unit code is sent as NULL.
			.Parameters.Add(New SqlParameter("@Sifra_oe", IIf(SifOrgEd = "", DBNull.Value, SifOrgEd)))
			.Parameters.Add(New SqlParameter("@Datum_Od", DatOd))
			.Parameters.Add(New SqlParameter("@Datum_Do", DatDo))
			' Per-item account rows are requested only when some rule has Po_Art_Kto "D".
			If PoArtKtoIma Then
				.Parameters.Add(New SqlParameter("@PoArtKto", "D"))
			End If
			tRS = .ExecuteReader()
		End With
		Dim iPom As Integer
		iPom = -1
		Do While tRS.Read
			iPom = iPom + 1
			' For example, the 102nd row (iPom 101) grows the array to bound 200.
			If iPom > MaxRazlFinZaAzur Then
				MaxRazlFinZaAzur = MaxRazlFinZaAzur + 100
				ReDim Preserve ArrRazlFin(MaxRazlFinZaAzur)
			End If
			ArrRazlFin(iPom).Broj_RazlFin = tRS.Item("Broj_RazlFin")
			ArrRazlFin(iPom).Datum_Dok = Konv.ObjVoDate(tRS.Item("Datum_Dok"))
			ArrRazlFin(iPom).Sifra_OE = tRS.Item("Sifra_OE")
			ArrRazlFin(iPom).Posn = tRS.Item("Posn")
			ArrRazlFin(iPom).Datum_Dok = CDate(tRS.Item("Datum_Dok"))
			ArrRazlFin(iPom).Iznos_Razl = tRS.Item("Iznos_Razl")
			ArrRazlFin(iPom).Kto_AnalArt = Konv.ObjVoStr(tRS.Item("Kto_Anal"))
			' A document is added to RazlFin only when the check finds no earlier entry with the
			' same unit and number.
			Dim DaliVekeImaSlicen As Boolean = True
			For wi = 0 To iEden
				If RazlFin(iEden).Sifra_OE = ArrRazlFin(iPom).Sifra_OE AndAlso RazlFin(iEden).Broj_RazlFin = ArrRazlFin(iPom).Broj_RazlFin Then
					DaliVekeImaSlicen = False
					Exit For
				End If
			Next
			If DaliVekeImaSlicen Then
				iEden = iEden + 1
				ReDim Preserve RazlFin(iEden)
				RazlFin(iEden).Sifra_OE = ArrRazlFin(iPom).Sifra_OE
				RazlFin(iEden).Broj_RazlFin = ArrRazlFin(iPom).Broj_RazlFin
				RazlFin(iEden).Datum_Dok = ArrRazlFin(iPom).Datum_Dok
			End If
		Loop
		tRS.Close()
		BrStavPreglDok = iPom
		' With no rows, iPom is -1, so the array becomes empty and the method returns without
		' touching any journal.
		ReDim Preserve ArrRazlFin(BrStavPreglDok)
		If iPom < 0 Then
			Exit Sub
		End If
		If PoArtKtoIma Then
			' The item-to-account mapping is loaded only here. Otherwise ArtKontMap stays Nothing.
			obrKniz.NajdiMapiranjeNaKontaPoArt(ArtKontMap)
		End If
		SifNal = SAvtKont(0).Sifra_Nal
		BrNal = SAvtKont(0).Broj_Nal
		MaxRBRNal = 0
		' MaxRBRNal starts from the journal's highest existing line number, and each new line adds
		' one to it.
		OdrediBrNal(SifNal, BrNal, MaxRBRNal)
		' Posting happens only if the journal could be reserved. It is released again after the
		' loop.
		If obrKniz.ZafatiNalog(txtZaPor, SifNal, BrNal) Then
			bDaliKniz = True
			For wiRazlFin = 0 To UBound(RazlFin)
				' The list is cleared for each document. NapraviGStav leaves it Nothing when an
				' account cannot be resolved, which skips the document.
				Erase GstavkiOd
				bDaliKniz = True
				NapraviGStav(GstavkiOd, SAvtKont, RazlFin(wiRazlFin), ArrRazlFin, MaxRBRNal, wPorAktivnosti, ArtKontMap)
				If GstavkiOd Is Nothing Then
					bDaliKniz = False
				End If
				If bDaliKniz Then
					Try
						' One transaction per document: all its lines plus the
						' sp_ZapisiBrNalVoRazlFin link commit together or not at all.
						tmpTransaction = cn.BeginTransaction
						bDalidaPravimGstav = True
						For wi = 0 To UBound(GstavkiOd)
							Dim wBrStav As Integer = 0
							Dim wPorStav As String = ""
							'Sledniov slucaj nikogas ne treba da se aktivira,
							'vo tekot na programata
							If Not BazaGStav.ZacuvajProveriGstavSlobodni( _
								GstavkiOd(wi).Sifra_Nal, _
								GstavkiOd(wi).Broj_nal, _
								GstavkiOd(wi).Datum_Nal, _
								GstavkiOd(wi).RbrNalog, _
								GstavkiOd(wi).Kto, _
								GstavkiOd(wi).Datum_dok, _
								"", _
								GstavkiOd(wi).Sifra_OE, _
								GstavkiOd(wi).Dolzi, _
								GstavkiOd(wi).Pobaruva, _
								GstavkiOd(wi).KojaVal, _
								GstavkiOd(wi).Dev_Dolzi, _
								GstavkiOd(wi).Dev_Pobaruva, _
								GstavkiOd(wi).Opis, _
								GstavkiOd(wi).Opis2, _
								"", wBrStav, tmpTransaction, wPorStav, "N") Then
								Try
									' The first line that fails to save rolls back the whole
									' document and stops saving its remaining lines.
									tmpTransaction.Rollback()
									txtZaPor.Text = txtZaPor.Text + "Gre{ka pri vnes vo glk-konto " + GstavkiOd(wi).Kto + wPorStav + vbCrLf
								Catch
								End Try
								bDaliKniz = False
								bDalidaPravimGstav = False
								Exit For
							End If
						Next wi
						If bDaliKniz Then
							' Inside the same transaction, the document is marked with the journal
							' it was posted to.
							With cmdDokrZaImp
								.CommandType = CommandType.StoredProcedure
								.CommandText = "sp_ZapisiBrNalVoRazlFin"
								.Transaction = tmpTransaction
								.Parameters.Clear()
								.Parameters.Add(New SqlParameter("@Sifra_OE", RazlFin(wiRazlFin).Sifra_OE))
								.Parameters.Add(New SqlParameter("@Broj_RazlFin", RazlFin(wiRazlFin).Broj_RazlFin))
								.Parameters.Add(New SqlParameter("@Sifra_Nal", SifNal))
								.Parameters.Add(New SqlParameter("@Broj_Nal", BrNal))
								.ExecuteNonQuery()
							End With
							tmpTransaction.Commit()
							bDalidaPravimGstav = False
							' brojSt counts committed documents and decides whether the success
							' message is written.
							brojSt = brojSt + 1
						Else
							If bDalidaPravimGstav Then
								Try
									tmpTransaction.Rollback()
								Catch
								End Try
								bDalidaPravimGstav = False
							End If
						End If
					Catch ex As Exception
						' Any exception rolls back an open transaction and turns the message box
						' red, and the loop continues with the next document.
						If bDalidaPravimGstav Then
							Try
								tmpTransaction.Rollback()
							Catch
							End Try
							bDalidaPravimGstav = False
						End If
						txtZaPor.Text = txtZaPor.Text + ex.Message + vbCrLf
						txtZaPor.BackColor = Color.Red
					End Try
				End If
			Next wiRazlFin
			obrKniz.OslobTekNalog(SifNal.ToString, BrNal)
			If brojSt > 0 Then
				wRedNBrNove = wRedNBrNove + brojSt
				txtZaPor.Text = txtZaPor.Text + "A`urirano za org. " + SifOrgEd + " -  vo nalog " + SifNal + "/" + BrNal.ToString + vbCrLf
			End If
		End If
		If bZatvNal = True Then
		End If
		' The "nothing posted" message is written only when no document was committed and
		' TekParam.ImeOvojObj is empty.
		If wRedNBrNove = 0 AndAlso TekParam.ImeOvojObj = "" Then
			txtZaPor.Text = txtZaPor.Text + vbCrLf + "NE SE A@URIRA NI EDEN DOKUMENT"
			If SifOrgEd <> "" Then
				txtZaPor.Text = txtZaPor.Text + " ZA Org." + SifOrgEd + vbCrLf
			End If
		End If
	End Sub
	''' <summary>
	''' Runs sp_MaxRbrZaNalog and keeps the larger of its two output values; for example, outputs of
	''' 12 and 15 give 15. DoEvents lets the form repaint between units.
	''' </summary>
	Private Shared Sub OdrediBrNal(ByVal SifNal As String, ByVal BrNal As String, ByRef MaxRbr As Integer)
		Dim cmdSel As New SqlCommand
		With cmdSel
			.Connection = cn
			.CommandType = CommandType.StoredProcedure
			.CommandText = "sp_MaxRbrZaNalog"
			.Parameters.Clear()
			.Parameters.Add(New SqlParameter("@Sifra_Nal", SifNal))
			.Parameters.Add(New SqlParameter("@Broj_Nal", BrNal))
			.Parameters.Add(New SqlParameter("@Max1", SqlDbType.Int))
			.Parameters("@Max1").Direction = ParameterDirection.Output
			.Parameters("@Max1").Value = 0
			.Parameters.Add(New SqlParameter("@Max2", SqlDbType.Int))
			.Parameters("@Max2").Direction = ParameterDirection.Output
			.Parameters("@Max2").Value = 0
			.ExecuteNonQuery()
			MaxRbr = Konv.ObjVoInt(.Parameters("@Max1").Value)
			If Konv.ObjVoInt(.Parameters("@Max2").Value) > MaxRbr Then
				MaxRbr = Konv.ObjVoInt(.Parameters("@Max2").Value)
			End If
		End With
		System.Windows.Forms.Application.DoEvents()
	End Sub
	''' <summary>
	''' Finds the rule group for document group "DFF" and this unit, then copies each rule of that
	''' group into SAvtKont. The first rule's journal code decides the journal. If BrNal is empty,
	''' the current number for that code is taken. The journal must exist and must not have Sts_kniz
	''' "D". PoArtKto becomes True when any rule has Po_Art_Kto "D".
	''' </summary>
	Private Shared Function OdrSifNal(ByRef BrNal As String, ByRef SAvtKont() As AvtKontOE, ByVal Sifra_OE As String, ByRef PoArtKto As Boolean) As Boolean
		Dim cmdSel As SqlCommand
		Dim dtDatNal As Date
		Dim i, k As Integer
		Dim bNal As New BazaNalozi
		Dim bGreska As Greski

		Dim wStrAvtKont As String
		i = -1
		ReDim SAvtKont(i)
		PoArtKto = False
		cmdSel = New SqlCommand
		With cmdSel
			.Connection = cn
			.CommandType = CommandType.StoredProcedure
			.CommandText = "sp_AvtKontZaGrDok"
			.Parameters.Clear()
			.Parameters.Add(New SqlParameter("@Sif_GrDok", "DFF"))
			.Parameters.Add(New SqlParameter("@Sifra_OE", IIf(Sifra_OE = "", DBNull.Value, Sifra_OE)))
			.Parameters.Add(New SqlParameter("@Sif_GrOrg", DBNull.Value))
			Dim tRS As SqlDataReader
			tRS = .ExecuteReader()
			' Only the first returned row is used for the group code.
			If tRS.Read() Then
				wStrAvtKont = Konv.ObjVoStr(tRS.Item("Sif_GrOrg"))
			End If
			tRS.Close()
		End With
		Dim bTmpAvtKont As New BazaAvtKont
		With bTmpAvtKont
			.Sif_GrDok = "DFF"
			.Sif_GrOrg = wStrAvtKont
			.Sif_GrOrg_Prima = ""
		End With
		Dim tStavks() As AvtKont = bTmpAvtKont.Stavki
		For k = 0 To UBound(tStavks)
			i = i + 1
			ReDim Preserve SAvtKont(i)
			SAvtKont(i).Sifra_OE = Sifra_OE
			SAvtKont(i).Sifra_Dok = "XXX"
			SAvtKont(i).Sifra_Prim = ""
			SAvtKont(i).Kto_Anal = tStavks(k).Kto
			SAvtKont(i).DP = tStavks(k).DP
			SAvtKont(i).Kumul = tStavks(k).Kumul
			SAvtKont(i).FillRazl = tStavks(k).FillRazl
			SAvtKont(i).POsn = tStavks(k).POsn
			SAvtKont(i).KojIznos = tStavks(k).KojIznos.Trim
			SAvtKont(i).PlusMinus = tStavks(k).PlusMinus
			SAvtKont(i).OrgEd_OdPrima = tStavks(k).OrgEd_OdPrima
			SAvtKont(i).Kto_OdDok = tStavks(k).Kto_OdDok
			SAvtKont(i).Knizi_VoOE = tStavks(k).Knizi_VoOE
			SAvtKont(i).Po_Art_Kto = tStavks(k).Po_Art_Kto
			SAvtKont(i).Sifra_Nal = tStavks(k).SifNal.Trim
			If tStavks(k).Po_Art_Kto = "D" Then
				PoArtKto = True
			End If
			' The journal lookup and checks run once, on the first rule. Later rules reuse BrNal
			' and dtDatNal.
			If k = 0 Then
				If BrNal = "" Then
					'posto ne e vo matrica da go nema brojot na nalogot
					Dim tBroj As New BazaBrNal
					tBroj.Sifra_Nal = tStavks(k).SifNal.Trim
					If Not tBroj.Podigni(True, PodigniOpcii.Postoecki, bGreska) Then
						Call Msg.Por("nemateknal", tStavks(k).SifNal.Trim)
						Return False
					Else
						BrNal = tBroj.Broj_nal
					End If
				End If
				'proveri dali postoi takov nalog
				With bNal
					.Sifra_Nal = SAvtKont(i).Sifra_Nal
					.Broj_Nal = Konv.TxtVoInt(BrNal)
					If Not .Podigni(True, PodigniOpcii.Postoecki, bGreska) Then
						Call Msg.Por("NemaNal", tStavks(k).SifNal.Trim)
						Return False
					End If
					If .Sts_kniz = "D" Then
						Call Msg.Por("ZatvNal")
						Return False
					End If
					dtDatNal = .Datum_Nal
				End With
			End If
			SAvtKont(i).Broj_Nal = BrNal
			SAvtKont(i).Datum_Nal = dtDatNal
		Next k
		Return True
	End Function
	''' <summary>
	''' First pass: sums every row of this document into tmpRazlFin, and also into one subtotal per
	''' Kto_AnalArt. For rows (A 10), (B 5), (A 3), the total is 18, with subtotals A 13 and B 5.
	''' Second pass, per rule: POsn 0 with Po_Art_Kto "D" gives one line per subtotal. POsn 0
	''' otherwise gives one line for the total. A non-zero POsn gives one line per raw row with that
	''' Posn.
	''' </summary>
	Private Shared Sub NapraviGStav(ByRef GstavkiOdDok() As GStavki, ByRef MAvtKont() As AvtKontOE, ByVal EdenBroj As RazlFin, ByVal TekRazlFin() As RazlFin, ByRef wTekRbr As Integer, ByVal OpisGstav As String, ByVal bAvtKontArtMap() As BazaAvtKontArtMap.StrArtKontMap)
		Dim i, j As Integer
		Dim tmpRazlFin As RazlFin
		tmpRazlFin.Iznos_Razl = 0
		Dim iEden As Integer = -1
		Dim RazlFinZaRedenj() As RazlFin
		ReDim RazlFinZaRedenj(iEden)
		For i = 0 To UBound(TekRazlFin)
			If TekRazlFin(i).Sifra_OE = EdenBroj.Sifra_OE And TekRazlFin(i).Broj_RazlFin = EdenBroj.Broj_RazlFin Then
				tmpRazlFin.Sifra_OE = TekRazlFin(i).Sifra_OE
				tmpRazlFin.Broj_RazlFin = TekRazlFin(i).Broj_RazlFin
				tmpRazlFin.Datum_Dok = TekRazlFin(i).Datum_Dok
				tmpRazlFin.Iznos_Razl = tmpRazlFin.Iznos_Razl + TekRazlFin(i).Iznos_Razl
				'podeli go RazlFin po konto
				Dim wDaliPostoi As Boolean = True
				For j = 0 To UBound(RazlFinZaRedenj)
					If RazlFinZaRedenj(j).Kto_AnalArt = TekRazlFin(i).Kto_AnalArt Then
						wDaliPostoi = False
						Exit For
					End If
				Next j
				If wDaliPostoi Then
					iEden = iEden + 1
					ReDim Preserve RazlFinZaRedenj(iEden)
					' j points at the new entry. When a match was found instead, Exit For left j
					' on it, so the next statement adds to the right subtotal.
					j = iEden
					RazlFinZaRedenj(j).Sifra_OE = TekRazlFin(i).Sifra_OE
					RazlFinZaRedenj(j).Broj_RazlFin = TekRazlFin(i).Broj_RazlFin
					RazlFinZaRedenj(j).Datum_Dok = TekRazlFin(i).Datum_Dok
					RazlFinZaRedenj(j).Kto_AnalArt = TekRazlFin(i).Kto_AnalArt
				End If
				RazlFinZaRedenj(j).Iznos_Razl = RazlFinZaRedenj(j).Iznos_Razl + TekRazlFin(i).Iznos_Razl
			End If
		Next i
		' Starts the line list fresh. If any DodajGstavkiOdDok call fails, the method exits with
		' the list set to Nothing.
		Erase GstavkiOdDok
		For i = 0 To UBound(MAvtKont)
			If MAvtKont(i).POsn = 0 Then
				If MAvtKont(i).Po_Art_Kto = "D" Then
					For j = 0 To UBound(RazlFinZaRedenj)
						' The subtotals were built only from this document's rows, so this check
						' passes for each of them.
						If RazlFinZaRedenj(j).Sifra_OE = EdenBroj.Sifra_OE AndAlso RazlFinZaRedenj(j).Broj_RazlFin = EdenBroj.Broj_RazlFin Then
							If Not DodajGstavkiOdDok(GstavkiOdDok, MAvtKont(i), RazlFinZaRedenj(j), wTekRbr, OpisGstav, bAvtKontArtMap) Then
								Exit Sub
							End If
						End If
					Next j
				Else
					If Not DodajGstavkiOdDok(GstavkiOdDok, MAvtKont(i), tmpRazlFin, wTekRbr, OpisGstav, bAvtKontArtMap) Then
						Exit Sub
					End If
				End If
			Else
				For j = 0 To UBound(TekRazlFin)
					If TekRazlFin(j).Sifra_OE = EdenBroj.Sifra_OE AndAlso TekRazlFin(j).Broj_RazlFin = EdenBroj.Broj_RazlFin Then
						If TekRazlFin(j).Posn = MAvtKont(i).POsn Then
							If Not DodajGstavkiOdDok(GstavkiOdDok, MAvtKont(i), TekRazlFin(j), wTekRbr, OpisGstav, bAvtKontArtMap) Then
								Exit Sub
							End If
						End If
					End If
				Next j
			End If
		Next i
	End Sub
	''' <summary>
	''' Appends one line to the list and advances the shared running number. The description becomes
	''' "unit/number", for example "05/123" for unit 05 and document 123. The account comes from the
	''' rule, or from the item mapping when Po_Art_Kto is "D". DP "D" makes a debit, anything else a
	''' credit. Foreign-currency amounts stay zero.
	''' </summary>
	Private Shared Function DodajGstavkiOdDok(ByRef GstavkiOdDok() As GStavki, ByRef MAvtKont As AvtKontOE, ByVal TekRazlFin As RazlFin, ByRef wTekRbr As Integer, ByVal OpisGstav As String, ByVal bAvtKontArtMap() As BazaAvtKontArtMap.StrArtKontMap) As Boolean
		Dim brPol As Integer
		Dim tmpOpisGstav As String
		tmpOpisGstav = OpisGstav
		tmpOpisGstav = TekRazlFin.Sifra_OE & "/" & TekRazlFin.Broj_RazlFin
		If GstavkiOdDok Is Nothing Then
			brPol = 0
			ReDim GstavkiOdDok(brPol)
		Else
			brPol = UBound(GstavkiOdDok) + 1
			ReDim Preserve GstavkiOdDok(brPol)
		End If
		GstavkiOdDok(brPol).DaliKup = "N"
		GstavkiOdDok(brPol).Sifra_OE = ""
		GstavkiOdDok(brPol).AnID = 0
		GstavkiOdDok(brPol).DokrID = 0
		GstavkiOdDok(brPol).Opis = tmpOpisGstav
		GstavkiOdDok(brPol).Opis2 = ""
		GstavkiOdDok(brPol).KojaVal = ""
		wTekRbr = wTekRbr + 1
		GstavkiOdDok(brPol).RbrNalog = wTekRbr
		GstavkiOdDok(brPol).Sifra_Nal = MAvtKont.Sifra_Nal
		GstavkiOdDok(brPol).Broj_nal = MAvtKont.Broj_Nal
		GstavkiOdDok(brPol).Datum_Nal = MAvtKont.Datum_Nal
		GstavkiOdDok(brPol).Datum_dok = TekRazlFin.Datum_Dok
		GstavkiOdDok(brPol).Kto = MAvtKont.Kto_Anal
		If MAvtKont.Po_Art_Kto = "D" Then
			Dim tmpKtoOut As String = ""
			If Not DajTocnoKontoSporedArtikal(bAvtKontArtMap, tmpKtoOut, MAvtKont.Kto_Anal, TekRazlFin.Kto_AnalArt) Then
				' Setting the whole list to Nothing tells AzurDok to skip this document.
				GstavkiOdDok = Nothing
				Return False
			Else
				GstavkiOdDok(brPol).Kto = tmpKtoOut
			End If
		End If
		GstavkiOdDok(brPol).Sifra_OE = TekRazlFin.Sifra_OE
		If MAvtKont.DP = "D" Then
			GstavkiOdDok(brPol).Dolzi = TekRazlFin.Iznos_Razl
			GstavkiOdDok(brPol).Dev_Dolzi = 0
		Else
			' The element is new, so Pobaruva starts at 0 and ends equal to the amount.
			GstavkiOdDok(brPol).Pobaruva = GstavkiOdDok(brPol).Pobaruva + TekRazlFin.Iznos_Razl
			GstavkiOdDok(brPol).Dev_Pobaruva = GstavkiOdDok(brPol).Dev_Pobaruva + 0
		End If
		Return True
	End Function
	''' <summary>
	''' Choosing a unit clears the group, and the group handler below does the reverse, so only one
	''' of the two is sent.
	''' </summary>
	Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
		If txtOrgEd.Text <> "" Then
			txtGrOrgEd.Text = ""
		End If
		TekstPoraki.Text = ""
		TekstPoraki.BackColor = System.Drawing.SystemColors.ControlLightLight
	End Sub
	''' <summary>
	''' Appends a message for a journal that is taken by another station or could not be checked.
	''' Any other status adds nothing.
	''' </summary>
	Private Shared Sub JaviNemozeNalog(ByRef txtZaPor As OpstTextBox, ByVal wStatus As SrvGlk.ZafatenNalog, ByVal Sifra_Nal As String, ByVal Broj_Nal As String)
		If wStatus = SrvGlk.ZafatenNalog.Zafaten Then
			txtZaPor.Text = txtZaPor.Text + "Nalogot " + Sifra_Nal + "/" + Broj_Nal + " e zafaten od druga stanica" + vbCrLf
		ElseIf wStatus = SrvGlk.ZafatenNalog.Greska Then
			txtZaPor.Text = txtZaPor.Text + "Greska pri proverka na zafatenost na nalog " + Sifra_Nal + "/" + Broj_Nal + vbCrLf
		End If
	End Sub
	Private Sub txtGrOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrOrgEd.Validated
		If txtGrOrgEd.Text <> "" Then
			txtOrgEd.Text = ""
		End If
	End Sub
	Private Sub cmdOtv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOtv.Click
		' Reopening is limited to one calendar month. For example, 1–31 March is accepted, while
		' 25 February–3 March is refused.
		If txtDatOd.Value.Month = txtDatDo.Value.Month AndAlso txtDatOd.Value.Year = txtDatDo.Value.Year Then
		Else
			MessageBox.Show(" NE MOZE DA SE OTVARAAT RAZLIKI ZA POVEKE OD 1 MESEC")
			Exit Sub
		End If
		Dim cmdZatvAzurFin As New SqlCommand
		Try
			With cmdZatvAzurFin
				.Connection = cn
				.CommandType = CommandType.StoredProcedure
				.CommandText = "sp_OtvAzurFinRazl"
				.Parameters.Clear()
				' Empty unit or group codes are sent as NULL to sp_OtvAzurFinRazl.
				.Parameters.Add(New SqlParameter("@Sifra_oe", IIf(txtOrgEd.Text = "", DBNull.Value, txtOrgEd.Text)))
				.Parameters.Add(New SqlParameter("@Sif_GrOrg", IIf(txtGrOrgEd.Text = "", DBNull.Value, txtGrOrgEd.Text)))
				.Parameters.Add(New SqlParameter("@Datum_Od", txtDatOd.Value))
				.Parameters.Add(New SqlParameter("@Datum_Do", txtDatDo.Value))
				.ExecuteNonQuery()
				If TekParam.Drzava = "HR" OrElse TekParam.Drzava = "SR" OrElse TekParam.Drzava = "CG" Then
					Me.TekstPoraki.Text = "Dokumenti su otvoreni"
				Else
					Me.TekstPoraki.Text = "Otvoreni se dokumentite"
				End If
			End With
		Catch ex As Exception
			MessageBox.Show(ex.Message)
		End Try
	End Sub
	''' <summary>
	''' Looks for a mapping row whose rule account and item account both match after trimming, and
	''' returns its booking account. Without a match, it appends the rule account's Sufiks_Avt to
	''' the rule account. It returns False when the suffix is empty, when the account cannot be
	''' loaded, or when the map is Nothing, since then the function falls through with its default
	''' value.
	''' </summary>
	Private Shared Function DajTocnoKontoSporedArtikal(ByVal bAvtKontArtMap() As BazaAvtKontArtMap.StrArtKontMap, ByRef NaKonto As String, ByVal KontoOdAvtKont As String, ByVal KontoOdArt As String) As Boolean
		Dim Pronajdeno As Boolean = False
		Dim bGreska As Greski
		If Not bAvtKontArtMap Is Nothing Then
			KontoOdArt = Konv.ObjVoStr(KontoOdArt)
			Dim Max As Integer = UBound(bAvtKontArtMap)
			Dim i As Integer
			For i = 0 To Max
				If bAvtKontArtMap(i).KtoAvtKont.Trim = KontoOdAvtKont.Trim Then
					If bAvtKontArtMap(i).KtoArt.Trim = KontoOdArt.Trim Then
						NaKonto = bAvtKontArtMap(i).KtoKniz
						Pronajdeno = True
						Exit For
					End If
				End If
			Next i
			If Not Pronajdeno Then
				Dim bKonto As New BazaAnal
				If bKonto.Podigni(KontoOdAvtKont, PodigniOpcii.Postoecki, bGreska) Then
					If bKonto.Sufiks_Avt = "" Then
						Call Msg.Por("morasufixkto", KontoOdAvtKont)
						Return False
					Else
						NaKonto = KontoOdAvtKont + bKonto.Sufiks_Avt
					End If
				Else
					Return False
				End If
			End If
			Return True
		End If
	End Function
End Class
