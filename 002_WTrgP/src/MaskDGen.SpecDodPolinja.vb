' Looks up an article through a stored procedure and fills the current item-grid row with its
' unit, catalog text, prices and stock balance, converting prices by the returned percentage
' according to the settings in MojIspr. The same partial class keeps which control gets focus by
' default, prepares the form on load and on restart, and copies the fields of the MojIspr object
' into the form before deciding whether the loaded document may still be edited. Shared form state
' ties these together: lstStavki, bDefControl and bDefNeKlucControl, bTekKoefArt, bTekSmatUsl and
' bTekRokKontrDali. SetDefControl must record a control before PostaviDefControl can focus it, and
' OdPocetok resets MojIspr before its fields are copied to the controls.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports ADODB
Imports System.Math
Partial Public Class MaskDGen
	Inherits WTrgP.MaskOpst
	
	Private Sub SpecDodPolinja(ByVal wSifArt As String, ByVal DrugArtiklPaZatoaForsiraj As Boolean, _
		ByVal KojGrid As Integer, ByRef SpecFakt As Decimal)
		
		' Both prices start from the same @cena value. wSpecCena ends in txtCena and the grid cell
		' "tekcena", and wSpecnCena ends in txtPCena.
		Dim wSpecCena, wSpecnCena As Decimal
		Dim wTipSpecCena As String
		
		Dim wProcentZgolemMasovna As Decimal
		
		Dim wCenaProm As Object
        Dim wVlez, wIzlez As Object
		Dim wNTpc As String

		' The code is trimmed before the empty check, so a code made only of spaces returns before
		' any database call.
		wSifArt = wSifArt.Trim
		
		' izbegni da bide prazno poleto
		If wSifArt = "" Then Exit Sub
		
		Dim DanCenaTrosotBezDDV As Boolean
        Dim DanokIzlBezDDV As Boolean
        ' Both flags are True only when DanCenaTros is "D", and TipdImaDanokTros "N" then turns
        ' off DanokIzlBezDDV alone. The flags therefore differ only in that one case, which lets
        ' the two prices below be converted in opposite directions.
        If MojIspr.DanCenaTros = "D" Then
			DanokIzlBezDDV = True
			DanCenaTrosotBezDDV = True
			If MojIspr.TipdImaDanokTros = "N" Then
				DanokIzlBezDDV = False
			End If
		Else
			DanokIzlBezDDV = False
			DanCenaTrosotBezDDV = False
		End If
		
		Dim wZavrseno As Boolean
		Dim bKojaProcedura As String
		
		Dim wZalZbirenMagacin As String
		wZalZbirenMagacin = ""
		' MojIspr.DaliZbirenMag is consulted only when bZalZbirenMag is "D". Otherwise the plain
		' procedure is chosen.
		If bZalZbirenMag = "D" Then
			wZalZbirenMagacin = MojIspr.DaliZbirenMag
		End If
		
		Dim cmTemp As SqlCommand
		' A new command is built on every call on the shared modPrv.cn connection, which must
		' already be open for ExecuteNonQuery to succeed.
		cmTemp = New SqlCommand
		
		Dim bZAPAZIMKOLICINA As String
		bZAPAZIMKOLICINA = ""
		Dim bOeVtora As Boolean
		' "D" and "2" both call SP_lanvenex_opsiren4, which needs the extra org unit parameters. "D"
		' adds stock from two more units and "2" from one. Any other value uses SP_lanvenex_opsiren
		' with only the org unit on the form.
		If wZalZbirenMagacin = "D" Then
			bOeVtora = True
			bKojaProcedura = "SP_lanvenex_opsiren4"
		ElseIf wZalZbirenMagacin = "2" Then
			bZAPAZIMKOLICINA = "2"
			bOeVtora = False
			bKojaProcedura = "SP_lanvenex_opsiren4"
		Else
			bOeVtora = False
			bKojaProcedura = "SP_lanvenex_opsiren"
		End If
		
		With cmTemp
			.CommandType = CommandType.StoredProcedure
			.CommandText = bKojaProcedura
			.Connection = modPrv.cn
			.Parameters.Clear()
            .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
            .Parameters.Add(New SqlParameter("@sifra_oe", Konv.TxtVoInt16(txtSifOETros.Text)))
            ' Output parameters get an explicit type and size here, and their values can be read
            ' only after ExecuteNonQuery has run.
            .Parameters.Add(New SqlParameter("@imeart", SqlDbType.Char, 40)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@imeart2", SqlDbType.Char, 40)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@Lokacija", SqlDbType.Char, 10)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@edmera", SqlDbType.Char, 5)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@alt_ime", SqlDbType.Char, 40)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@alt_ime2", SqlDbType.Char, 40)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@alt_edmera", SqlDbType.Char, 5)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@kto", SqlDbType.Char, 6)).Direction = ParameterDirection.Output
            ' Scale is set through the parameter's name right after Add, so each decimal output
            ' carries four decimal places.
            .Parameters.Add(New SqlParameter("@proc_marza", SqlDbType.Decimal)).Direction = ParameterDirection.Output : .Parameters("@proc_marza").Scale = 4
            .Parameters.Add(New SqlParameter("@smatusl", SqlDbType.Char, 1)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@procosn", SqlDbType.Decimal)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@vlez", SqlDbType.Decimal)).Direction = ParameterDirection.Output : .Parameters("@vlez").Scale = 4
            .Parameters.Add(New SqlParameter("@izlez", SqlDbType.Decimal)).Direction = ParameterDirection.Output : .Parameters("@izlez").Scale = 4
            .Parameters.Add(New SqlParameter("@cena", SqlDbType.Decimal)).Direction = ParameterDirection.Output : .Parameters("@cena").Scale = 4
            .Parameters.Add(New SqlParameter("@dogcena", SqlDbType.Decimal)).Direction = ParameterDirection.Output : .Parameters("@dogcena").Scale = 4
            .Parameters.Add(New SqlParameter("@malcena", SqlDbType.Decimal)).Direction = ParameterDirection.Output : .Parameters("@malcena").Scale = 4
            .Parameters.Add(New SqlParameter("@gotcena", SqlDbType.Decimal)).Direction = ParameterDirection.Output : .Parameters("@gotcena").Scale = 4
            .Parameters.Add(New SqlParameter("@specena", SqlDbType.Decimal)).Direction = ParameterDirection.Output : .Parameters("@specena").Scale = 4
            .Parameters.Add(New SqlParameter("@fakturna", SqlDbType.Decimal)).Direction = ParameterDirection.Output : .Parameters("@fakturna").Scale = 4
            .Parameters.Add(New SqlParameter("@nabavna", SqlDbType.Decimal)).Direction = ParameterDirection.Output : .Parameters("@nabavna").Scale = 4
            .Parameters.Add(New SqlParameter("@nnabcena", SqlDbType.Decimal)).Direction = ParameterDirection.Output : .Parameters("@nnabcena").Scale = 4
            .Parameters.Add(New SqlParameter("@sifra_tar", SqlDbType.Char, 3)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@dancena", SqlDbType.Char, 1)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@popusmar", SqlDbType.Char, 1)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@sifra_podg", SqlDbType.Char, 6)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@imakomerc", SqlDbType.Int)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@tezina", SqlDbType.Float)).Direction = ParameterDirection.Output : .Parameters("@tezina").Scale = 4
            .Parameters.Add(New SqlParameter("@SpecRabat", SqlDbType.Decimal)).Direction = ParameterDirection.Output : .Parameters("@SpecRabat").Scale = 4
            .Parameters.Add(New SqlParameter("@SpecRabatOd", SqlDbType.SmallDateTime)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@SpecRabatDo", SqlDbType.SmallDateTime)).Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@RokKontrDali", SqlDbType.Char, 1)).Direction = ParameterDirection.Output
            ' These parameters must be added only for SP_lanvenex_opsiren4. The plain procedure is
            ' called without them.
            If bOeVtora OrElse bZAPAZIMKOLICINA = "2" Then
                If bOeVtora OrElse bZAPAZIMKOLICINA = "2" Then
                    ' The three extra units come from MojIspr.OeVtora, Sifra_OeTros and OePrva.
                    ' Their in, out and price outputs come back as the 1, 2 and 3 parameter sets.
                    .Parameters.Add(New SqlParameter("@sifra_oe1", Konv.TxtVoInt16(MojIspr.OeVtora)))
                    .Parameters.Add(New SqlParameter("@sifra_oe2", Konv.TxtVoInt16(MojIspr.Sifra_OeTros)))
                    .Parameters.Add(New SqlParameter("@sifra_oe3", Konv.TxtVoInt16(MojIspr.OePrva)))
                Else
                    .Parameters.Add(New SqlParameter("@sifra_oe1", Konv.TxtVoInt16(TekParam.OrgSpecZal2)))
                    .Parameters.Add(New SqlParameter("@sifra_oe2", Konv.TxtVoInt16(MojIspr.Sifra_OeTros)))
                    .Parameters.Add(New SqlParameter("@sifra_oe3", Konv.TxtVoInt16(TekParam.OrgSpecZal1)))
                End If
                .Parameters.Add(New SqlParameter("@vlez1", SqlDbType.Decimal)).Direction = ParameterDirection.Output : .Parameters("@vlez1").Scale = 4
                .Parameters.Add(New SqlParameter("@izlez1", SqlDbType.Decimal)).Direction = ParameterDirection.Output : .Parameters("@izlez1").Scale = 4
                .Parameters.Add(New SqlParameter("@cena1", SqlDbType.Decimal)).Direction = ParameterDirection.Output : .Parameters("@cena1").Scale = 4
                .Parameters.Add(New SqlParameter("@dancena1", SqlDbType.Char, 1)).Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@vlez2", SqlDbType.Decimal)).Direction = ParameterDirection.Output : .Parameters("@vlez2").Scale = 4
                .Parameters.Add(New SqlParameter("@izlez2", SqlDbType.Decimal)).Direction = ParameterDirection.Output : .Parameters("@izlez2").Scale = 4
                .Parameters.Add(New SqlParameter("@cena2", SqlDbType.Decimal)).Direction = ParameterDirection.Output : .Parameters("@cena2").Scale = 4
                .Parameters.Add(New SqlParameter("@dancena2", SqlDbType.Char, 1)).Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@vlez3", SqlDbType.Decimal)).Direction = ParameterDirection.Output : .Parameters("@vlez3").Scale = 4
                .Parameters.Add(New SqlParameter("@izlez3", SqlDbType.Decimal)).Direction = ParameterDirection.Output : .Parameters("@izlez3").Scale = 4
                .Parameters.Add(New SqlParameter("@cena3", SqlDbType.Decimal)).Direction = ParameterDirection.Output : .Parameters("@cena3").Scale = 4
                .Parameters.Add(New SqlParameter("@dancena3", SqlDbType.Char, 1)).Direction = ParameterDirection.Output
            End If
			' @Greska is bound as the procedure's return value, so its name does not need to match
			' anything in the procedure, and 0 is read as success.
			.Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int)).Direction = ParameterDirection.ReturnValue
			.ExecuteNonQuery()
		
			If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
				wZavrseno = True
				' The "D" or "N" in @dancena selects which way each price is converted below.
				wTipSpecCena = Convert.ToString(cmTemp.Parameters("@dancena").Value)
				SpecFakt = Konv.ObjVoDec(cmTemp.Parameters("@imakomerc").Value)
	            ' When Kgr_AltKolic is "P", the article's coefficient is loaded into bTekKoefArt
	            ' before the alternative quantity is proposed below.
	            If TekParam.Kgr_AltKolic = "P" Then
	                rtnZelez.KoefDaj(wSifArt, bTekKoefArt)
	            End If

	            With lstStavki
	                Dim NovaStavka As Boolean
	                ' A row that already has a nonzero "cena" keeps its prices unless the caller
	                ' forces a refresh. Unit, catalog text, stock and flags are refreshed in every
	                ' case.
	                If Not DrugArtiklPaZatoaForsiraj AndAlso Konv.TxtVoDec(.Pole("cena")) <> 0 Then
	                    NovaStavka = False
	                Else
	                    NovaStavka = True
	                End If

	                wCenaProm = cmTemp.Parameters("@cena").Value
	                ' A null price becomes 0 so that CDec does not fail.
	                If IsDBNull(wCenaProm) Then wCenaProm = 0
	                wSpecCena = CDec(wCenaProm)
	                wSpecnCena = wSpecCena

	                ' Example with @procosn 18: type "D" with DanokIzlBezDDV False turns 118 into
	                ' 118 / 1.18 = 100, and type "N" with DanokIzlBezDDV True turns 100 into 118.
	                ' The other combinations leave the price unchanged.
	                If wTipSpecCena = "D" And Not DanokIzlBezDDV Then
	                    wProcentZgolemMasovna = cmTemp.Parameters("@procosn").Value
	                    wSpecCena = wSpecCena / (1 + wProcentZgolemMasovna / 100)
	                ElseIf wTipSpecCena = "N" And DanokIzlBezDDV Then
	                    wProcentZgolemMasovna = cmTemp.Parameters("@procosn").Value
	                    wSpecCena = wSpecCena * (1 + wProcentZgolemMasovna / 100)
	                End If

	                ' Example with DanCenaTros "D", TipdImaDanokTros "N", @cena 118, type "D" and
	                ' 18: wSpecCena becomes 100, but wSpecnCena stays 118 because
	                ' DanCenaTrosotBezDDV is True.
	                If wTipSpecCena = "D" And Not DanCenaTrosotBezDDV Then
	                    wProcentZgolemMasovna = cmTemp.Parameters("@procosn").Value
	                    wSpecnCena = wSpecnCena / (1 + wProcentZgolemMasovna / 100)
	                ElseIf wTipSpecCena = "N" And DanCenaTrosotBezDDV Then
	                    wProcentZgolemMasovna = cmTemp.Parameters("@procosn").Value
	                    wSpecnCena = wSpecnCena * (1 + wProcentZgolemMasovna / 100)
	                End If

	                ' The unit is written both to the grid cell "edm" and to txtEdM so that the
	                ' two stay equal.
	                wNTpc = CStr(cmTemp.Parameters("@edmera").Value)
	                .Stavi("edm", wNTpc)
	                txtEdM.Text = wNTpc
	                bTekSmatUsl = Konv.ObjVoStr(cmTemp.Parameters("@smatusl").Value)

	                Dim bAlt_Ime2 As String
	                Dim bStKolic, bStAltKolic As Decimal
	                bAlt_Ime2 = Konv.ObjVoStr(cmTemp.Parameters("@alt_ime2").Value)

	                ' @alt_ime2 is shown both as the grid cell "katbr" and in txtKatBr.
	                .Stavi("katbr", bAlt_Ime2)
	                txtKatBr.Text = bAlt_Ime2

	                If NovaStavka Then
	                    If TekParam.Kgr_AltKolic = "P" Then
	                        bStAltKolic = Konv.TxtVoDec(txtAltKolic.Text)
	                        bStKolic = Konv.TxtVoDec(txtKolic.Text)
	                        ' A quantity is proposed only when the quantity and FaktorEgzakten are
	                        ' both nonzero. The "0.###" format keeps up to three decimals, for
	                        ' example 2.5 shows as "2.5" and 1.23456 as "1.235".
	                        If bStKolic <> 0 AndAlso bTekKoefArt.FaktorEgzakten <> 0 Then
	                            txtAltKolic.Text = rtnZelez.Predlozi_AltKolic(txtSifArt.Text, bStKolic, bTekKoefArt).ToString("0.###")
	                        End If
	                    End If

	                    'Presmetuvanja vo slucaj na Prodazna cena od Oe magacin
	                    'KoiCeniDok, KoiCeniMag
	                    Dim bKoiCeniDok, bKoiCeniMag As String
	                    bKoiCeniDok = DGen.KoiCeniDok
	                    ' An empty or "0" KoiCeniDok skips PresmFixProdCena, and the price
	                    ' converted above then goes straight to txtCena.
	                    If bKoiCeniDok <> "" AndAlso bKoiCeniDok <> "0" Then
	                        PresmFixProdCena(wSpecCena, cmTemp, txtSifOETros.Text.Trim, wSifArt, bKoiCeniDok, DanokIzlBezDDV, txtDatDok.Value)
	                    End If
	                    txtCena.Text = wSpecCena.ToString(bPCenaFormat)

	                    ' When the document and store settings are equal, the second price copies
	                    ' the first, and its own conversion above no longer counts.
	                    If DGen.KoiCeniDok = DGen.KoiCeniMag Then
	                        wSpecnCena = wSpecCena
	                    Else
	                        bKoiCeniMag = DGen.KoiCeniMag
	                        If bKoiCeniMag <> "" AndAlso bKoiCeniMag <> "0" Then
	                            PresmFixProdCena(wSpecnCena, cmTemp, txtSifOETros.Text.Trim, wSifArt, bKoiCeniMag, DanCenaTrosotBezDDV, txtDatDok.Value)
	                        End If
	                    End If

	                    ' Only article codes that convert to a number from 1 to bLadnoShift - 1
	                    ' get an alternative code. Example: with bLadnoShift 1000, code "25" gives
	                    ' 1025, which SrediSifra formats with TekParam.ArtSir before
	                    ' PresmAltProdCena is called with wSpecnCena.
	                    If DGen.ProdCOdShift = "D" AndAlso DGen.DaliShift = "D" AndAlso bLadnoShift > 0 Then
	                        Dim ana2 As Integer
	                        ana2 = Konv.TxtVoInt(wSifArt)
	                        If ana2 > 0 AndAlso ana2 < bLadnoShift Then
	                            bKoiCeniMag = DGen.KoiCeniMag
	                            If bKoiCeniMag <> "" AndAlso bKoiCeniMag <> "0" Then
	                                Dim alt_sif As String
	                                Dim alt_br As Integer
	                                alt_br = ana2 + bLadnoShift
	                                alt_sif = TekProm.SrediSifra(alt_br.ToString(), TekParam.ArtSir)
	                                UnvMater.PresmAltProdCena(txtSifOETros.Text, wSpecnCena, alt_sif, bKoiCeniMag, DanCenaTrosotBezDDV)
	                            End If
	                        End If
	                    End If

	                    ' txtPCena is written only after every adjustment of wSpecnCena, so it
	                    ' shows the final value.
	                    txtPCena.Text = wSpecnCena.ToString(bPCenaFormat)

	                    'Kraj na presmetuvanjata

	                    .Stavi("tekcena", wSpecCena.ToString(bPCenaFormat))
	                End If

	                Dim wVleztemp As Decimal
	                wVlez = cmTemp.Parameters("@vlez").Value
	                ' Null in or out amounts count as 0. Example: in 50 and out 20 give a stock of
	                ' 30.
	                If IsDBNull(wVlez) Then wVlez = 0
	                wIzlez = cmTemp.Parameters("@izlez").Value
	                If IsDBNull(wIzlez) Then wIzlez = 0

	                wVleztemp = Convert.ToDecimal(wVlez) - Convert.ToDecimal(wIzlez)

	                ' Example: base 30 with unit 1 at 5 in and 1 out and unit 2 at 10 in and 4 out
	                ' gives 30 + 4 + 6 = 40 for "D", or 34 for "2". The unit 3 outputs are not
	                ' read here.
	                If bOeVtora OrElse bZAPAZIMKOLICINA = "2" Then
	                    If bOeVtora Then
	                        Dim bvlez1, bvlez2 As Decimal

	                        bvlez1 = Konv.ObjVoDec(cmTemp.Parameters("@vlez1").Value) - Konv.ObjVoDec(cmTemp.Parameters("@izlez1").Value)
	                        bvlez2 = Konv.ObjVoDec(cmTemp.Parameters("@vlez2").Value) - Konv.ObjVoDec(cmTemp.Parameters("@izlez2").Value)
	                        wVleztemp = wVleztemp + (bvlez1 + bvlez2)
	                    ElseIf bZAPAZIMKOLICINA = "2" Then
	                        Dim bvlez1 As Decimal

	                        bvlez1 = Konv.ObjVoDec(cmTemp.Parameters("@vlez1").Value) - Konv.ObjVoDec(cmTemp.Parameters("@izlez1").Value)
	                        wVleztemp = wVleztemp + bvlez1
	                    End If
	                End If

	                .Stavi("zaliha", wVleztemp.ToString(bKolicFormat))
	                ' The trimmed @RokKontrDali value is kept in the form-level field
	                ' bTekRokKontrDali.
	                bTekRokKontrDali = Konv.ObjVoStr(cmTemp.Parameters("@RokKontrDali").Value).Trim
	            End With
			Else
				wZavrseno = False
			End If
		End With
		
	End Sub
	
	''' <summary>
	''' The first control registered for each mode wins. Later calls are ignored while the field is
	''' not Nothing, and VoKluc picks which of the two slots is filled.
	''' </summary>
	Private Sub SetDefControl(ByVal NekojControl As Control, ByVal VoKluc As Boolean)
		If VoKluc Then
			If bDefControl Is Nothing Then bDefControl = NekojControl
		Else
			If bDefNeKlucControl Is Nothing Then bDefNeKlucControl = NekojControl
		End If
	End Sub
	
	''' <summary>
	''' Focus moves only to a recorded control that is visible and enabled. In every other case
	''' focus stays where it is and no error is raised.
	''' </summary>
	Private Sub PostaviDefControl(ByVal VoKluc As Boolean)
		If VoKluc Then
			If bDefControl Is Nothing Then Exit Sub
			If bDefControl.Visible = False Then Exit Sub
			If bDefControl.Enabled = False Then Exit Sub
			Me.ActiveControl = bDefControl
		Else
			If bDefNeKlucControl Is Nothing Then Exit Sub
			If bDefNeKlucControl.Visible = False Then Exit Sub
			If bDefNeKlucControl.Enabled = False Then Exit Sub
			Me.ActiveControl = bDefNeKlucControl
		End If
	End Sub
	
	''' <summary>
	''' When OgraniciSamoNaOrgedVns is not blank, the fixed unit is filled in and focus is set
	''' before SendKeys.Send. That order matters because the queued Enter goes to whichever control
	''' is active at that moment.
	''' </summary>
	Protected Overrides Sub DrugoLoad()
		ForsirajNajlevo()
		
		If Zemi.OgraniciSamoNaOrgedVns.Trim <> "" Then
			PopolniOeDok()
			PostaviDefControl(True)
			SendKeys.Send(vbCr)
		Else
			PostaviDefControl(True)
		End If
		
		txtSifArt.MozeReadOnly = False
		txtAltKolic.MozeReadOnly = False
		txtKolic.MozeReadOnly = False
		txtDrgKolic.MozeReadOnly = False
		txtCena.MozeReadOnly = False
		
		' Both fonts are 10 point, taken from the TekProm font names. SlobTekst uses the numeric
		' one.
		SlobTekst.Font = New System.Drawing.Font(TekProm.fontTekNum, 10)
		
		SlobTekstG.Font = New System.Drawing.Font(TekProm.fontTek, 10)
		
	End Sub
	
	'Ja popolnuva fiksnata organizaciona edinica vo dokumentot
	Private Sub PopolniOeDok()
		
		' The validation handler is called directly with Nothing arguments so that the same
		' processing as a typed entry runs. After that the field is made read-only so the fixed
		' unit cannot be changed.
		txtSifOETros.Text = bFixOe
		txtSifOETros_Validated(Nothing, Nothing)
		txtSifOETros.ReadOnly = True
		
	End Sub
	
	Protected Overrides Sub OdPocetok()
		
		' MojIspr is reset before the handler copies its fields, so the form shows the values of
		' the reset object.
		MojIspr.Odnovo()
		
		MojIspr_DodeliOdObj()
		
		If Zemi.OgraniciSamoNaOrgedVns <> "" Then
			txtSifOETros.Text = Zemi.OgraniciSamoNaOrgedVns.Trim
			txtSifOETros_Validated(Nothing, Nothing)
			PostaviDefControl(True)
			SendKeys.Send(vbCr)
		Else
			PostaviDefControl(True)
		End If
		
	End Sub
	
	''' <summary>
	''' Handles the DodeliOdObj event and is also called directly from OdPocetok.
	''' </summary>
	Private Sub MojIspr_DodeliOdObj() Handles MojIspr.DodeliOdObj
		
		With MojIspr
			
			txtSifOETros.Text = .Sifra_OeTros
			txtBrDokDokr.Text = .BrojDokDok
			txtSifPrimTros.Text = .SifraPrimTros
			
			txtDatDok.Text = .Datum_Dok.ToShortDateString
			txtRok.Text = .Rok.ToString
			' The due date is Datum_Dok moved forward by Rok days, so a Rok of 30 puts it 30 days
			' after the document date.
			txtDatum_dosp.Value = .Datum_Dok.AddDays(.Rok)
			txtIdentif_Br.Text = .Identif_Br
			txtIspratnica.Text = .Ispratnica
			txtOpis.Text = .Opis
			txtSifPrev.Text = .Sifra_Prev
			txtSifra_Kor.Text = .Sifra_Kor
			
			SlobTekst.Text = .TekstPosle
			SlobTekstG.Text = .TekstPred
			
			txtSifra_kup.Text = .Sifra_Kup
			
			PresmDospevanje(True)
			
			' The object list is always cleared, and it is reloaded only when the customer code is
			' not blank.
			lstObj.BrisiCelaLista()
			If .Sifra_Kup.Trim <> "" Then ZemiListaObjIDrugo(.Sifra_Kup, .Sifra_Obj, False)
			
			lblImeKup.Text = ""
			lblImePrev.Text = ""
			
		End With
		
		' The grid is rebuilt between PocniCrtanje and ZavrsiCrtanjeBezFokus. MatTrosStavki items
		' are always added, MatProizStavki items are appended only when DaliDvaDok is set, and
		' DodajRedica then adds one more row.
		lstStavki.PocniCrtanje()
		lstStavki.BrisiLista()
		DodeliMat(lstStavki, MojIspr.MatTrosStavki, True)
		If DGen.DaliDvaDok Then DodeliMat(lstStavki, MojIspr.MatProizStavki, False)
		lstStavki.DodajRedica()
		lstStavki.ZavrsiCrtanjeBezFokus()
		lstStavki.PocniBezFokus()
		
		'Proverka dali dokumentot smee da se menuva
		With MojIspr
			' Checks run in order and only the first matching one shows its message and calls
			' Ponisti_Akc(True). They cover a nonzero Broj_Nal, Blokiran "D", Likvid other than
			' "M" or blank when LikvidMag is "D", a failed permission check, and SMST "L", "D" or
			' "T". The permission check is skipped for an Nedefiniran object or when
			' NeProvDozvOrgTipSkrDok is "D".
			If .Broj_Nal <> 0 Then
				MsgBox("Proknizen dokument--ne moze da se menuva")
				Ponisti_Akc(True)
			ElseIf .Blokiran = "D" Then 
				MsgBox("Blokiran dokument--ne moze da se menuva")
				Ponisti_Akc(True)
			ElseIf LikvidMag = "D" AndAlso .Likvid <> "M" AndAlso .Likvid.Trim <> "" Then 
				MsgBox("Likvidiran dokument--ne moze da se menuva")
				Ponisti_Akc(True)
			ElseIf .SostObj <> SostDataObj.Nedefiniran AndAlso _
			   NeProvDozvOrgTipSkrDok <> "D" AndAlso _
			   Not modPrv.TekKorisnik.ProvDozvOrgTip(.Sifra_OeTros, .Sifra_Dok_Tros, .SifraPrimTros, .SostObj, False, "") Then 
				Korisnik.NemaPriv()
				Ponisti_Akc(True)
			ElseIf .SMST = "L" OrElse .SMST = "D" OrElse .SMST = "T" Then 
				Msg.Kazi("smstdoknemen")
				Ponisti_Akc(True)
			End If
		End With
		
		' This check is separate from the chain above. It runs for every object whose SostObj is
		' not Nedefiniran, whether or not an earlier check already fired.
		If MojIspr.SostObj <> SostDataObj.Nedefiniran Then
			If Not ProvOgranOeDok() Then
				Ponisti_Akc(True)
			End If
		End If
		
	End Sub
	
End Class
