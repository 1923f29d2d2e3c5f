' Configures, fills and validates the second item grid (lstStavki2) of the work-order document
' form. DodajHandleri wires the header fields to Pole_Enter and the grid-2 edit fields to
' Pole_Enter2. Both handlers set the shared flag bGridAktiven2, which MozePreviewNavig reads;
' Pole_Enter2 also re-runs NapredStavki2 so column widths and read-only flags match the mode in
' bTrosIliProiz ("T" or "P"), the sign of MojDokRabNal.Znak and the parameters. NajdiDodPolinja
' looks up an article, fills its tariff fields through Smesti1Dod and then calls PredloziLot.
' NajdiLotOdRabNal reads lot and article data from the work order, and OdiVoNovRed2 copies lot
' values into a row and checks it before the grid moves on.
Option Strict Off
Option Explicit On
Imports System.Data
Imports System.Data.SqlClient
Partial Public Class MaskDokRabNal
	Inherits MaskOpst
	
	''' <summary>
	''' Calling this more than once would attach every handler again, so each event would run it
	''' repeatedly.
	''' </summary>
	Private Sub DodajHandleri()
		AddHandler txtSifOETros.Enter, AddressOf Pole_Enter
		AddHandler txtBrDok.Enter, AddressOf Pole_Enter
		AddHandler txtBrRabNal.Enter, AddressOf Pole_Enter
		AddHandler txtOpis.Enter, AddressOf Pole_Enter
		AddHandler txtDatDok.Enter, AddressOf Pole_Enter
		AddHandler txtSifSmena.Enter, AddressOf Pole_Enter
		
		' This uses EnabledChanged rather than Enter, so enabling or disabling txtBrRab also
		' clears the grid-2 flag.
		AddHandler txtBrRab.EnabledChanged, AddressOf Pole_Enter
		
		AddHandler txtPolupr.Enter, AddressOf Pole_Enter
		
		AddHandler txtKolicTopli.Enter, AddressOf Pole_Enter
		AddHandler txtSifra_PFaza.Enter, AddressOf Pole_Enter
		
		' Entering any of these grid-2 edit fields switches to grid-2 mode and reconfigures its
		' columns.
		AddHandler txtSifArt2.Enter, AddressOf Pole_Enter2
		AddHandler txtKolic2.Enter, AddressOf Pole_Enter2
		AddHandler txtKaloProc.Enter, AddressOf Pole_Enter2
		AddHandler txtCena2.Enter, AddressOf Pole_Enter2
		AddHandler txtPCena2.Enter, AddressOf Pole_Enter2
		AddHandler txtPakuv2.Enter, AddressOf Pole_Enter2
		AddHandler txtDSifTar2.Enter, AddressOf Pole_Enter2
		AddHandler txtVodecki.Enter, AddressOf Pole_Enter2
		AddHandler txtLot.Enter, AddressOf Pole_Enter2
		AddHandler txtSifBoja.Enter, AddressOf Pole_Enter2
		AddHandler txtSifVel.Enter, AddressOf Pole_Enter2
		AddHandler txtPloviKontrSer.Enter, AddressOf Pole_Enter2
		AddHandler txtPloviKatSts.Enter, AddressOf Pole_Enter2
		AddHandler txtPloviRokRed.Enter, AddressOf Pole_Enter2
		AddHandler txtPloviLokac.Enter, AddressOf Pole_Enter2
		AddHandler txtSSCC.Enter, AddressOf Pole_Enter2
		
		AddHandler txtSifArt2.KeyDown, AddressOf Pole_KeyDown2
		AddHandler txtKolic2.KeyDown, AddressOf Pole_KeyDown2
		AddHandler txtKaloProc.KeyDown, AddressOf Pole_KeyDown2
		AddHandler txtCena2.KeyDown, AddressOf Pole_KeyDown2
		AddHandler txtPCena2.KeyDown, AddressOf Pole_KeyDown2
		AddHandler txtPakuv2.KeyDown, AddressOf Pole_KeyDown2
		AddHandler txtDSifTar2.KeyDown, AddressOf Pole_KeyDown2
		AddHandler txtVodecki.KeyDown, AddressOf Pole_KeyDown2
		
		AddHandler txtLot.KeyDown, AddressOf Pole_KeyDown2
		AddHandler txtSifBoja.KeyDown, AddressOf Pole_KeyDown2
		AddHandler txtSifVel.KeyDown, AddressOf Pole_KeyDown2
		AddHandler txtPloviKontrSer.KeyDown, AddressOf Pole_KeyDown2
		AddHandler txtPloviKatSts.KeyDown, AddressOf Pole_KeyDown2
		AddHandler txtPloviRokRed.KeyDown, AddressOf Pole_KeyDown2
		AddHandler txtPloviLokac.KeyDown, AddressOf Pole_KeyDown2
		AddHandler txtSSCC.KeyDown, AddressOf Pole_KeyDown2
	End Sub
	
	''' <summary>
	''' Both return False unconditionally, which turns off whatever the base class gates on them.
	''' </summary>
	Protected Overrides Function MozeKopceNavig() As Boolean
		Return False
	End Function
	Protected Overrides Function MozeKopcePregled() As Boolean
		Return False
	End Function
	
	''' <summary>
	''' Preview navigation is allowed only while focus is outside the grid-2 edit fields, as tracked
	''' by bGridAktiven2.
	''' </summary>
	Protected Overrides Function MozePreviewNavig() As Boolean
		If bGridAktiven2 = True Then
			Return False
		End If
		Return True
	End Function
	
	Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
		bGridAktiven2 = False
	End Sub
	
	Private Sub Pole_Enter2(ByVal sender As Object, ByVal e As System.EventArgs)
		bGridAktiven2 = True
		NapredStavki2()
	End Sub
	
	''' <summary>
	''' Re-applies the column settings of lstStavki2 on every entry into a grid-2 field. Width 0
	''' hides a column, and hidden columns are also set read-only.
	''' </summary>
	Private Sub NapredStavki2()
		
		' Outside consumption mode, kontrser is locked when the work order supplied a lot. sts is
		' editable only in dated new-warehouse mode (PocDatWHM10 after Konv.DefDatum) with lots
		' not marked "X".
		If bTrosIliProiz <> "T" Then
			If bLotOdRabNal <> "" Then
				lstStavki2.PoleSetReadOnly("kontrser", True)
			Else
				lstStavki2.PoleSetReadOnly("kontrser", False)
			End If
			
			If TekParam.WHMNov10 = True And TekParam.PocDatWHM10 > Konv.DefDatum And MojDokRabNal.LotoviEvid <> "X" Then
				lstStavki2.PoleSetReadOnly("sts", False)
			Else
				lstStavki2.PoleSetReadOnly("sts", True)
			End If
		End If
		
		' With alternate quantity on, altkolic gets 55 and imeart shrinks from 300 to 250, keeping
		' the pair close to the same total width (305 versus 300).
		If MojDokRabNal.AltKolicDali = "D" Then
			lstStavki2.PoleSetSirina("altkolic", 55)
			lstStavki2.PoleSetReadOnly("altkolic", False)
			lstStavki2.PoleSetSirina("imeart", 250)
		Else
			lstStavki2.PoleSetSirina("altkolic", 0)
			lstStavki2.PoleSetReadOnly("altkolic", True)
			lstStavki2.PoleSetSirina("imeart", 300)
		End If
		
		If TekParam.WHMNov10 And MojDokRabNal.LotoviEvid <> "X" Then
			lstStavki2.PoleSetSirina("lokac", 60)
			
			If bTrosIliProiz = "T" Then
				
				' The lot is locked when dated new-warehouse mode disallows entering issue lots
				' (VnesLotIzlWHM10 not "D") and Znak is positive, or when the work order already
				' supplied a lot.
				If (TekParam.WHMNov10 = True And TekParam.PocDatWHM10 > Konv.DefDatum And VnesLotIzlWHM10 <> "D" And _
					MojDokRabNal.Znak > 0) Or bLotOdRabNal <> "" Then
					lstStavki2.PoleSetReadOnly("lot", True)
				Else
					lstStavki2.PoleSetReadOnly("lot", False)
				End If
				
				' A positive Znak locks lokac, rokred and sts; zero or a negative Znak leaves them
				' editable.
				If MojDokRabNal.Znak > 0 Then
					lstStavki2.PoleSetReadOnly("lokac", True)
					lstStavki2.PoleSetReadOnly("rokred", True)
					lstStavki2.PoleSetReadOnly("sts", True)
				Else
					lstStavki2.PoleSetReadOnly("lokac", False)
					lstStavki2.PoleSetReadOnly("rokred", False)
					lstStavki2.PoleSetReadOnly("sts", False)
				End If
				' The lot column gives up 60 for the 60-wide location column; for example, wSirLot
				' 200 leaves 140.
				lstStavki2.PoleSetSirina("lot", wSirLot - 60)
			Else
				lstStavki2.PoleSetSirina("kontrser", wSirKontr)
				lstStavki2.PoleSetReadOnly("lokac", False)
			End If
			
			' A single configured location is written into the current row's lokac.
			If MojDokRabNal.WHM_1Lok <> "" Then
				lstStavki2.Stavi("lokac", MojDokRabNal.WHM_1Lok)
			End If
			
		Else
			
			' Outside new-warehouse mode, or when lots are marked "X", the location column is
			' hidden and locked.
			lstStavki2.PoleSetSirina("lokac", 0)
			lstStavki2.PoleSetReadOnly("lokac", True)
			
			If TekParam.WHMNov10 = True And MojDokRabNal.LotoviEvid <> "X" Then
				If bTrosIliProiz = "T" Then
					lstStavki2.PoleSetSirina("lot", wSirLot)
				Else
					lstStavki2.PoleSetSirina("kontrser", wSirKontr)
				End If
				
			End If
		End If
		
		' This overrides the earlier read-only choice for kontrser: the work-order number becomes
		' the lot and cannot be edited.
		If wPredlLotBrRN = "D" And bTrosIliProiz = "P" Then
			lstStavki2.Stavi("kontrser", MojDokRabNal.BrojRabN)
			txtPloviKontrSer.Text = MojDokRabNal.BrojRabN
			lstStavki2.PoleSetReadOnly("kontrser", True)
		End If
		
		If TekParam.DaliSSCC = "D" Or TekParam.DaliSSCCEdenArtPriem = "D" Then
			
			' For example, "P" with Znak -1 locks sscc, while "P" with Znak 1 leaves it editable.
			If (bTrosIliProiz = "T" And MojDokRabNal.Znak > 0) Or (bTrosIliProiz = "P" And MojDokRabNal.Znak < 0) Then
				lstStavki2.PoleSetReadOnly("sscc", True)
			Else
				lstStavki2.PoleSetReadOnly("sscc", False)
			End If
			lstStavki2.PoleSetSirina("sscc", 110)
		Else
			lstStavki2.PoleSetReadOnly("sscc", True)
			lstStavki2.PoleSetSirina("sscc", 0)
		End If
	End Sub
	
	
	''' <summary>
	''' Runs a mode-specific stored procedure for the order in txtSifOETros/txtBrRabNal and uses
	''' only its first row. If no row comes back, Lr stays 0, every ByRef output keeps its incoming
	''' value and neither follow-up runs.
	''' </summary>
	Private Sub NajdiLotOdRabNal(ByRef LotOdRabNal As String, ByRef SifArtSur As String, ByRef SifArtGP As String, ByRef wAltKol As Decimal)
		Dim Lot4 As SqlDataReader
		
		Dim prKom As New SqlCommand
		Dim Lr As Integer = 0
		Dim wOdOe As String = ""
		
		Dim MojaBazaRN As BazaRabN
		
		Dim wRez As Boolean
		Dim Gr As Greski
		
		Try
			
			With prKom
				.Connection = cn
				.CommandType = CommandType.StoredProcedure
				If bTrosIliProiz = "T" Then
					.CommandText = "sp_PodigniRabNal"
					.Parameters.Clear()
					.Parameters.Add(New SqlParameter("@Sifra_oeRab", txtSifOETros.Text))
				Else
					.CommandText = "SP_PodigniRabnalPrim"
					.Parameters.Clear()
					.Parameters.Add(New SqlParameter("@Sifra_OEPrim", txtSifOETros.Text))
				End If
				.Parameters.Add(New SqlParameter("@Broj_RabN", txtBrRabNal.Text))
				
				Lot4 = .ExecuteReader
				
			End With
			
			If Lot4.Read = True Then
				LotOdRabNal = Konv.ObjVoStr(Lot4.Item("Lot"))
				SifArtSur = Konv.ObjVoStr(Lot4.Item("Sifra_Art_Sur"))
				SifArtGP = ""
				Lr = Konv.ObjVoInt(Lot4.Item("RabNalID"))
				wOdOe = Konv.ObjVoStr(Lot4.Item("Sifra_OERab"))
			End If
			Lot4.Close()
			
			' Production mode only: the full work order is loaded under the org unit read from the
			' row, and its first item supplies SifArtGP and wAltKol. If the load fails, the sub
			' returns with them unchanged.
			If Lr > 0 And bTrosIliProiz = "P" Then
				MojaBazaRN = New BazaRabN
				MojaBazaRN.Sifra_OeTros = wOdOe
				MojaBazaRN.BrojRabN = txtBrRabNal.Text
				
				wRez = MojaBazaRN.Podigni(True, PodigniOpcii.Postoecki, Gr)
				If wRez = False Then
					Exit Sub
				End If
				If Not MojaBazaRN.RabNStav Is Nothing Then
					If UBound(MojaBazaRN.RabNStav) >= 0 Then
						SifArtGP = MojaBazaRN.RabNStav(0).StSifra_Art
						wAltKol = MojaBazaRN.RabNStav(0).StAltKolic
					End If
				End If
				
			End If
			
		Catch ExSerial As Exception
			' Lot4 is Nothing if ExecuteReader itself threw. After the message is shown, the sub
			' returns without the follow-up lookup.
			If Lot4 IsNot Nothing Then Lot4.Close()
			MessageBox.Show(ExSerial.GetBaseException().ToString() & " " & ExSerial.Message)
			Exit Sub
		End Try
		
		' In consumption mode, the found article and lot are passed on to NajdiSeZaArt_Lot.
		If bTrosIliProiz = "T" And Lr > 0 Then
			NajdiSeZaArt_Lot(SifArtSur, LotOdRabNal)
		End If
		
	End Sub
	
	''' <summary>
	''' Receives the row being left. Returns False to keep the user on that row when a required
	''' value is missing.
	''' </summary>
	Private Function OdiVoNovRed2(ByVal OdRed As Integer) As Boolean
		
		If bLotOdRabNal.Trim <> "" Then
			If bTrosIliProiz = "T" Then
				txtLot.Text = bLotOdRabNal
				lstStavki2.Stavi("lot", bLotOdRabNal)
			Else
				txtPloviKontrSer.Text = bLotOdRabNal
				lstStavki2.Stavi("kontrser", bLotOdRabNal)
			End If
		End If
		
		' When this applies, the work-order number overwrites any lot just copied into kontrser
		' above.
		If wPredlLotBrRN = "D" And bTrosIliProiz = "P" Then
			txtPloviKontrSer.Text = MojDokRabNal.BrojRabN
			lstStavki2.Stavi("kontrser", MojDokRabNal.BrojRabN)
		End If
		
		' A blank SSCC blocks the row only in production mode.
		If TekParam.DaliSSCC = "D" Then
			If lstStavki2.Pole("SSCC", OdRed).Trim = "" Then
				If bTrosIliProiz = "P" Then
					Msg.Por("nema-SSCC")
					txtSSCC.Focus()
					OdiVoNovRed2 = False
					Exit Function
				End If
			End If
		End If
		
		If TekParam.DaliPelveLin = "D" Then
			If lstStavki2.Pole("sifart", OdRed).Trim <> "" Then
				Dim PomBoja As String = Konv.ObjVoStr(txtSifBoja.Text)
				Dim PomVel As String = Konv.ObjVoStr(txtSifVel.Text)
				' The row is rejected only when both txtSifBoja and txtSifVel are blank; either
				' one alone is enough.
				If PomBoja.Trim = "" And PomVel.Trim = "" Then
					Msg.Por("vnesi-boja")
					Msg.Por("vnesi-golemina")
					OdiVoNovRed2 = False
					Exit Function
				End If
			End If
		End If
		OdiVoNovRed2 = True
	End Function
	
	Private Sub NajdiDodPolinja(ByVal wSifArt As String, ByVal DrugArtiklPaZatoaForsiraj As Boolean, ByVal wLot As String)
		Dim DodCit As SqlDataReader
		Dim PomLok As String
		Dim KoiArt As String
		wSifArt = wSifArt.Trim
		
		' In production mode an empty article skips the lookup and carries bPoslLot and bPoslRok
		' into the edit fields. Under the MiA mask a numeric last lot is incremented first; for
		' example, "41" becomes TekProm.SrediSifra("42", 5).
		If wSifArt = "" And bTrosIliProiz = "P" Then
			If TekParam.PosebniMaski = PosebniMaskiMozni.MiA Then
				If IsNumeric(bPoslLot) = True Then
					bPoslLot = TekProm.SrediSifra(CStr(Konv.TxtVoInt(bPoslLot) + 1), 5)
				End If
			End If
			txtPloviKontrSer.Text = bPoslLot
			txtPloviRokRed.Text = bPoslRok
			
			Exit Sub
		End If
		
		Try
			KoiArt = txtDSifTar2.Text.Trim
			
			' PomLok has not been assigned here, so it compares equal to "" and the catalogue
			' lookup runs whatever DrugArtiklPaZatoaForsiraj is.
			If DrugArtiklPaZatoaForsiraj = True Or PomLok = "" Then
				Dim prKomDod As New SqlCommand
				With prKomDod
					.CommandType = CommandType.StoredProcedure
					.Connection = cn
					.CommandText = "sp_Pregl_Katart_Kratok"
					.Parameters.Clear()
					.Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
					DodCit = .ExecuteReader()
				End With
				With DodCit
					If DodCit.Read = True Then
						Smesti1Dod(txtDSifTar2, lblDPOsn2, txtSifTar2, txtPOsn2, lstStavki2, DodCit)
						' This location feeds PredloziLot. If no catalogue row is found it stays
						' unset, and PredloziLot then proposes nothing.
						PomLok = Konv.ObjVoStr(DodCit.Item("Lokacija"))
					End If
				End With
				DodCit.Close()
			End If
		Catch ExPreglKatArt As Exception
			' Cleanup runs in its own Try, so a failure here is swallowed and execution still
			' continues to SpecDodPolinja and PredloziLot.
			Try
				If Not DodCit Is Nothing Then DodCit.Close()
				MessageBox.Show(ExPreglKatArt.Message)
			Catch
			End Try
		End Try
		
		SpecDodPolinja(wSifArt, DrugArtiklPaZatoaForsiraj, bTekFaktor2)
		
		PredloziLot(PomLok, wSifArt, wLot)
		
	End Sub
	
	''' <summary>
	''' Copies Sifra_tar and procosn from the current reader row into both field pairs and into the
	''' grid's ptar and posn columns. The reader must already be positioned by Read.
	''' </summary>
	Private Sub Smesti1Dod(ByVal txtDSifTar As System.Windows.Forms.TextBox, ByVal lblDPOsn As System.Windows.Forms.Label, ByVal txtSifTar As System.Windows.Forms.TextBox, ByVal txtPOsn As System.Windows.Forms.TextBox, ByVal lstOpst As NasLstEd, ByVal Citac As SqlDataReader)
		Dim lstThis As NasLstEd
		With Citac
			txtDSifTar.Text = System.Convert.ToString(Citac.Item("Sifra_tar"))
			lblDPOsn.Text = System.Convert.ToString(Citac.Item("procosn"))
			
			txtSifTar.Text = txtDSifTar.Text
			txtPOsn.Text = lblDPOsn.Text
		End With
		lstThis = lstOpst
		With lstThis
			.Stavi("ptar", txtDSifTar.Text)
			.Stavi("posn", lblDPOsn.Text)
		End With
	End Sub
	
	
	''' <summary>
	''' Proposes a lot only if every condition holds: the row has no lot yet, a location is known,
	''' the mode is consumption, PredlLotZaLokacVoTreb is set, LotoviEvid is "D", and the location
	''' is listed in acPredlLotZaLokac. Any failed condition returns silently.
	''' </summary>
	Private Sub PredloziLot(ByVal wLokacija As String, ByVal wSifArt As String, ByVal wLotRed As String)
		If wLotRed = "" Then
			If wLokacija = "" Then
				Exit Sub
			End If
			If bTrosIliProiz <> "T" Then
				Exit Sub
			End If
			If PredlLotZaLokacVoTreb = "" Then
				Exit Sub
			End If
			If MojDokRabNal.LotoviEvid <> "D" Then
				Exit Sub
			End If
			If MojDokRabNal.LotoviEvid = "S" Then
				Exit Sub
			End If
			Dim i As Integer
			Dim NajdiLokac As Boolean = False
			
			' The scan has no early exit; a match anywhere in the list enables the proposal.
			For i = 0 To UBound(acPredlLotZaLokac)
				If acPredlLotZaLokac(i) = wLokacija Then
					NajdiLokac = True
				End If
			Next 
			If NajdiLokac = True Then
				
				Dim prKom As New SqlCommand
				Dim wLot As String
				With prKom
					.Connection = cn
					.CommandType = CommandType.StoredProcedure
					' The lot comes back through a 30-character output parameter for this org unit
					' and article. It is written to txtLot and then copied from there into the
					' row's lot column.
					.CommandText = "sp_NajdiPoslPrimenLot"
					.Parameters.Clear()
					.Parameters.Add(New SqlParameter("@Sifra_OE", txtSifOETros.Text))
					.Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
					.Parameters.Add(New SqlParameter("@Lot", SqlDbType.VarChar, 30))
					.Parameters("@Lot").Direction = ParameterDirection.Output
					.ExecuteNonQuery()
					wLot = Konv.ObjVoStr(.Parameters("@Lot").Value)
				End With
				
				txtLot.Text = wLot
				lstStavki2.Stavi("lot", txtLot.Text)
				
			End If
		End If
	End Sub
End Class
