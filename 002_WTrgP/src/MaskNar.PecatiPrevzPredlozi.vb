' Partial form logic for an order document (MaskNar, built on MaskOpst). It prints the current
' order, cleans up or merges an order tied to bOdnadvorNarId when the user cancels or confirms,
' and supplies the left menu. It also offers several ways to fill the order's lines from other
' sources. Each fill handler shares state through MojNar (the order object) and MatStavki (the
' line grid). It rejects orders already loaded from the database or not yet defined, then builds
' an array of StaNaracki and assigns it to MojNar.Stavki. It then refreshes the form and grid in a
' fixed order and may finally apply fixed prices and move focus.
Option Strict Off
Option Explicit On

Imports WTrgP
Imports VB = Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports Microsoft.Office

Namespace Global.WTrgP
Partial Public Class MaskNar
	Inherits MaskOpst
	
	''' <summary>
	''' Prints the current order WBrPri times, either once per location, once per entry in
	''' bacPecOeDok, or for the order itself; it can then print transport lists as a separate step.
	''' </summary>
	Protected Overrides Sub PecatiTekObjekt()
		Dim wOE As String
        Dim WBrPri As Integer
        Dim bStampajCena As DaNe

        Dim k As Integer
		
		wOE = txtSifra_oe.Text.Trim
		
        WBrPri = TekParam.ZemiInt("F3NarNar")

        ' A configured copy count of zero or less falls back to one copy.
        If WBrPri <= 0 Then WBrPri = 1

        ' Prices are printed unless the order has DaliVredn "N" or its Sifra_Nar occurs inside
        ' NarBezVredn; the test is a plain substring search, so with NarBezVredn "12,15" both "15"
        ' and "1" match.
        bStampajCena = DaNe.Da
        If MojNar.DaliVredn = "N" Then
            bStampajCena = DaNe.Ne
        ElseIf NarBezVredn <> "" AndAlso NarBezVredn.IndexOf(MojNar.Sifra_Nar) >= 0 Then
            bStampajCena = DaNe.Ne
        End If
		
		' Izbor.Opcii receives WBrPri, and the count used by the loops below is WBrPri after this
		' call; a False result skips all order printing but not the transport-list step.
		If WBrPri <> 0 AndAlso Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", WBrPri) Then
			Dim vLokacija As String = TekParam.ZemiStr("PecNaracPoLok")
			
			' With PecNaracPoLok set to "D", one print run is made per location returned by
			' sp_VratiLokacii for this order.
			If vLokacija = "D" Then
				Dim cm As SqlCommand = New SqlCommand
				With cm
					.Connection = cn
					.CommandType = CommandType.StoredProcedure
					.CommandText = "sp_VratiLokacii"
					.Parameters.Clear()
					' Convert.ToInt16 throws on non-numeric text or on values outside the Int16
					' range, so non-numeric codes fail here before any printing.
					.Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(txtSifra_oe.Text.Trim)))
					.Parameters.Add(New SqlParameter("@Sifra_Nar", Convert.ToInt16(txtSifra_nar.Text.Trim)))
                    .Parameters.Add(New SqlParameter("@Broj_Nar", Convert.ToInt32(MojNar.Broj_Nar.Trim)))
				End With
				
				Dim r As SqlDataReader
				r = cm.ExecuteReader
				
				Dim Lokacii() As String
				Dim iLok As Integer
				Dim nLok As Integer = -1
				' Lokacii grows by one slot per row, and a blank location is stored as "X"; with
				' no rows nLok stays -1 and the print loop below runs zero times.
				Do While r.Read
					nLok = nLok + 1
					ReDim Preserve Lokacii(nLok)
					If Konv.ObjVoStr(r("Lokacija")).Trim <> "" Then
						Lokacii(nLok) = Konv.ObjVoStr(r("Lokacija"))
					Else
						Lokacii(nLok) = "X"
					End If
				Loop
				' The reader is closed before printing starts, so the shared connection cn has no
				' open reader during the print calls.
				r.Close()
				Windows.Forms.Application.DoEvents()
				' Every location gets WBrPri copies; two locations and three copies give six
				' calls.
				For iLok = 0 To nLok
					For k = 1 To WBrPri
                        IzvMater.Naracka("P", wOE, txtSifra_nar.Text.Trim, MojNar.Broj_Nar.Trim, False, Lokacii(iLok), bStampajCena, DaNe.Ne, DaNe.Ne, TipObrazec.Nisto)
					Next k
				Next iLok
				
			Else
				Dim dok_prefix As String
                dok_prefix = "P"
                ' The prefix comes from the order's DefF3 and is kept only when it is "G", "E" or
                ' "P"; any other value prints as "P".
                dok_prefix = MojNar.DefF3
                If dok_prefix <> "G" AndAlso dok_prefix <> "E" AndAlso dok_prefix <> "P" Then dok_prefix = "P"
				Windows.Forms.Application.DoEvents()
				
				' When bKolkuPecOeDok is positive, entries 0 to bKolkuPecOeDok-1 of bacPecOeDok
				' are printed, each WBrPri times, in place of the current order.
				If bKolkuPecOeDok > 0 Then
					Dim iPec As Integer
					For iPec = 0 To bKolkuPecOeDok - 1
						For k = 1 To WBrPri
                            IzvMater.Naracka(dok_prefix, bacPecOeDok(iPec).Sifra_OE.ToString, bacPecOeDok(iPec).Sifra_Dok.ToString, bacPecOeDok(iPec).Broj_dok.ToString, False, "", bStampajCena, DaNe.Ne, DaNe.Ne, TipObrazec.Nisto)
						Next k
					Next iPec
				Else
					For k = 1 To WBrPri
                        IzvMater.Naracka(dok_prefix, wOE, txtSifra_nar.Text.Trim, MojNar.Broj_Nar.Trim, False, "", bStampajCena, DaNe.Ne, DaNe.Ne, TipObrazec.Nisto)
					Next k
				End If
				
			End If
		End If
		
		' Transport lists print only when TovList_Odma is "D" and the order's VlIzl is "I"; a copy
		' count of zero or less makes the loop run zero times.
		If TovList_Odma = "D" AndAlso MojNar.VlIzl = "I" Then
			Dim BrTranspKopii As Integer
			BrTranspKopii = TekParam.ZemiInt("f3_transp_kopii")
			If Izbor.Opcii("pec-dokumenti", "kolku-transportni", BrTranspKopii) Then
				Windows.Forms.Application.DoEvents()
				For k = 1 To BrTranspKopii
					IzvMater.TovarenListPoNarac("P", wOE, txtSifra_nar.Text.Trim, MojNar.Broj_Nar.Trim, "", False)
				Next k
			End If
		End If
	End Sub
	
	
	''' <summary>
	''' On cancel, an order tied to bOdnadvorNarId that has no lines (Stavki is Nothing or empty) is
	''' deleted; the function returns True in every case.
	''' </summary>
	Protected Overrides Function DrugoProveriPonisti() As Boolean
		Dim bBrisi As Boolean
		
		If bOdnadvorNarId > 0 Then
			bBrisi = False
			If Not MojNar.Stavki Is Nothing Then
				' UBound of an empty array is -1, so only a zero-length line array counts as empty
				' here.
				If UBound(MojNar.Stavki) < 0 Then bBrisi = True
			Else
				bBrisi = True
			End If
			If bBrisi Then
                MojNar.Brisi(New Greski)
			End If
		End If
		
		DrugoProveriPonisti = True
	End Function
	
	''' <summary>
	''' After confirmation, it first offers to set the order status when SistemNarNalozuv is "D".
	''' For an order tied to bOdnadvorNarId, it then merges the order into that one if it has lines,
	''' or deletes it if it has none.
	''' </summary>
	Protected Overrides Sub PrasanjaPoPotvrdi()
		
		Dim bBrisi As Boolean
		
		If TekParam.SistemNarNalozuv = "D" Then
			ProvNalozuvanjeOdma()
		End If
		
		If bOdnadvorNarId > 0 Then
			bBrisi = False
			If Not MojNar.Stavki Is Nothing Then
				If UBound(MojNar.Stavki) >= 0 Then
                    UnvNarForm.DopolnaNarSoPodnar(bOdnadvorNarId, MojNar.NarID)
				Else
					bBrisi = True
				End If
			Else
				bBrisi = True
			End If
			If bBrisi Then
                MojNar.Brisi(New Greski)
			End If
		End If
		
		
	End Sub
	
	''' <summary>
	''' Asks the "nalozi-vednas" question with Da as default; on yes it sets the order's status to
	''' "Z" through StaviStatusNar and shows "Neuspesno" when that returns False.
	''' </summary>
	Private Sub ProvNalozuvanjeOdma()
		Dim bNovStat As String
		
		If Msg.Norrelor("nalozi-vednas", DaNe.Da) Then
			bNovStat = ""
			If Not ObrStatNar.StaviStatusNar(txtSifra_oe.Text, txtSifra_nar.Text, MojNar.Broj_Nar.Trim, "Z", bNovStat) Then
                Msg.Por("Neuspesno")
            End If
        End If
		
	End Sub
	
	''' <summary>
	''' Returns 19 entries (indexes 0 to 18): eight "a-" codes with three empty entries among them
	''' in slots 0 to 10, then eight "h-" codes.
	''' </summary>
	Protected Overrides Function DefMeniLevo() As String()
		Dim bStrMeni() As String
		ReDim bStrMeni(18)
		bStrMeni(0) = "a-profak"
		bStrMeni(1) = "a-devnar"
		bStrMeni(2) = ""
		bStrMeni(3) = "a-naracka_scan"
		bStrMeni(4) = "a-pec_devprofakt"
		bStrMeni(5) = ""
		bStrMeni(6) = "a-anal_naracki"
		bStrMeni(7) = "a-analmatdok"
		bStrMeni(8) = ""
		bStrMeni(9) = "a-kartkup"
		bStrMeni(10) = "a-kartdob"
		
		bStrMeni(11) = "h-F12"
		bStrMeni(12) = "h-MF11"
		bStrMeni(13) = "h-MF10"
		bStrMeni(14) = "h-MF9"
		bStrMeni(15) = "h-MF7"
		bStrMeni(16) = "h-MF6"
		bStrMeni(17) = "h-MF5"
		bStrMeni(18) = "h-MF4"
		DefMeniLevo = bStrMeni
	End Function
	
	
	
	''' <summary>
	''' With PresmDatum True, the due date is the document date plus the term in days from txtRok,
	''' so a term of 30 lands 30 days later. With False, the term is recomputed as the day
	''' difference, which is negative when the due date precedes the document date.
	''' </summary>
	Private Sub PresmDospevanje(ByVal PresmDatum As Boolean)
		If PresmDatum Then
            txtDatum_dosp.Value = DateAdd(DateInterval.Day, Konv.TxtVoInt(txtRok.Text), txtDatum_dok.Value)
		Else
            txtRok.Text = Convert.ToString(DateDiff(DateInterval.Day, txtDatum_dok.Value, txtDatum_dosp.Value))
		End If
		
	End Sub
	
	
	Private Sub txtNivo_Validated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtNivo.Validated
        MojNar.Sifra_Nivo = txtNivo.Text
	End Sub
	
	
    ''' <summary>
    ''' Unless one of the exceptions holds (bNarSamoDat "D", subtype "P" or "V", PustiSlobKupNar
    ''' "D"), the customer field becomes read-only once the grid has at least one article. Nothing
    ''' here makes it editable again.
    ''' </summary>
    Private Sub txtSifra_kup_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtSifra_kup.Enter

		If bNarSamoDat <> "D" AndAlso PodTipNar <> "P" AndAlso PodTipNar <> "V" AndAlso PustiSlobKupNar <> "D" Then
			If MatStavki.ImaBaremEdenArtiklPrecizno() Then
                txtSifra_kup.ReadOnly = True
			End If
		End If

        Me.lblSifra_Obj.Visible = True
        Me.lstObj.Visible = True

        ' Keeps the customer code held when the field was entered.
        bBeseSifraKup = txtSifra_kup.Text.Trim

    End Sub

    ''' <summary>
    ''' Public entry point with an empty body; calling it has no effect.
    ''' </summary>
    Public Sub PrevzOdDokAct()
    End Sub
	
	Private Sub PopolniDrugoDef()
        txtDatum_dok.Enabled = False
	End Sub
	
	''' <summary>
	''' Fills the default unit and document type, then runs both Validated handlers directly so
	''' their effects apply without user input. The unit is locked, and the type stays editable only
	''' when bDefNar2 is non-blank.
	''' </summary>
	Private Sub PopolniOeDok()
		
        txtSifra_oe.Text = bDefOe
		txtSifra_nar.Text = bDefNar
		txtSifra_oe_Validated(Nothing, Nothing)
		txtSifra_nar_Validated(Nothing, Nothing)
        txtSifra_oe.ReadOnly = True
		If bDefNar2.Trim = "" Then
            txtSifra_nar.ReadOnly = True
		Else
            txtSifra_nar.ReadOnly = False
		End If
	End Sub
	
	''' <summary>
	''' Shows the same defaults but skips validation and leaves the fields' read-only state
	''' untouched.
	''' </summary>
	Private Sub PrikOeDok()
		
        txtSifra_oe.Text = bDefOe
		txtSifra_nar.Text = bDefNar
	End Sub
	
	Private Sub cmdNedNar_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNedNar.Click
		CistoNedNar()
	End Sub
	
	Public Sub CistoNedNar()
        MeniAktSite.MeniAkt("a-planper", txtSifra_kup.Text)
	End Sub
	
	
	Private Sub cmdScanpal_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdScanpal.Click
		PrevzOdScanpal()
	End Sub
	
	Private Sub cmdOdProfra_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOdProfra.Click
		PrevzOdProfra()
	End Sub
	
	''' <summary>
	''' Copies header and lines from an existing document into a new order. The unit, type and
	''' number chosen in the dialog must each convert to a positive integer, and the document must
	''' load through BazaDokr.Podigni as existing.
	''' </summary>
	Private Sub cmdOdDokr_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOdDokr.Click
        If MojNar.SostObj = SostDataObj.DefiniranOdBaza Then Msg.Por("prevznovdok") : Exit Sub
        If MojNar.SostObj = SostDataObj.Nedefiniran Then Msg.Por("zapnovdok") : Exit Sub

        Dim wOE, wTD, wBrNal As String
        wOE = ""
        wTD = ""
        wBrNal = ""
        If Not Izbor.Opcii("prevz-dok", "OrgEd", wOE, "OrgEd", 3, "tipdok", wTD, "TipDok", 3, "prevz-dok-broj", wBrNal, 8) Then
            Msg.Por("neizbra") : Exit Sub
        End If
        If Konv.TxtVoInt(wBrNal) <= 0 OrElse Konv.TxtVoInt(wOE) <= 0 OrElse Konv.TxtVoInt(wTD) <= 0 Then
            Msg.Por("neistpdok") : Exit Sub
        End If
        Dim wg As New Greski
        Dim DokrNov As New BazaDokr
        wOE = wOE.Trim : wTD = wTD.Trim : wBrNal = wBrNal.Trim
        If Not DokrNov.Podigni(wOE, wTD, wBrNal, "", "", PodigniOpcii.Postoecki, wg) Then
            Msg.Por("dokpos", UnvFormat.OeDokBroj(wOE, wTD, wBrNal)) : Exit Sub
        End If
        Dim wSoi As Boolean = True
        MojNar.KopirajOdDokr(DokrNov, True, True, True, False, False, False, wSoi)
        ' The refresh order matters: the grid is reset to its start, the form fields are filled
        ' from MojNar, and only then does the grid reload its lines from MojNar.
        MatStavki.StavkiOdPocetok()
        MojNar_DodeliOdObj()
        MatStavki.ZemiStavkiOdObj(MojNar)
        NapolniOsnUslProd()
        ' Fixed prices are applied only when ForsBTekC and FixniCeniNar are both "D" and a
        ' fixed-price option is selected.
        If TekParam.ForsBTekC = "D" AndAlso FixniCeniNar = "D" AndAlso TekOpcijaFixCena > 0 Then
            FiksniCeniResi(TekOpcijaFixCena)
        End If

        ActiveControl() = Me.txtDatum_dok

    End Sub

    ''' <summary>
    ''' Does nothing unless the button could be clicked (enabled, visible, parented); focusing the
    ''' button first makes the previous control lose focus as it would on a real click.
    ''' </summary>
    Public Sub PrevzOdScanpalAct()
        If cmdScanpal.Enabled = False OrElse cmdScanpal.Visible = False OrElse cmdScanpal.Parent Is Nothing Then Exit Sub
        Me.ActiveControl = cmdScanpal
        PrevzOdScanpal()
    End Sub
    Public Sub PrevzOdProfraAct()
        If cmdOdProfra.Enabled = False OrElse cmdOdProfra.Visible = False OrElse cmdOdProfra.Parent Is Nothing Then Exit Sub
        Me.ActiveControl = cmdOdProfra
        PrevzOdProfra()
    End Sub

	Private Sub PrevzOdScanpal()
        If MojNar.SostObj = SostDataObj.DefiniranOdBaza Then Msg.Por("prevznovdok") : Exit Sub
        If MojNar.SostObj = SostDataObj.Nedefiniran Then Msg.Por("zapnovdok") : Exit Sub
        PrevzVoZivoOdScanpal()
	End Sub
	
	''' <summary>
	''' PrevzGeneralnoNar fills Stav; if it returns False the order stays unchanged. The grid
	''' reloads from MojNar only when the order is still DefiniranNov after CistoMojNarDodeli.
	''' </summary>
	Private Sub PrevzVoZivoOdScanpal()
        Dim Stav() As StaNaracki
        If Not ObrDokOdScanpal.PrevzGeneralnoNar(Stav) Then Exit Sub
        MatStavki.SitePodatMatStavki(Stav)
        MojNar.Stavki = Stav
        MatStavki.SrediPredvCeni()
        MatStavki.StavkiOdPocetok()
        CistoMojNarDodeli()
        If MojNar.SostObj = SostDataObj.DefiniranNov Then MatStavki.ZemiStavkiOdObj(MojNar)
        ActiveControl() = Me.txtIdentif_br
	End Sub
	
	''' <summary>
	''' Takes lines from another order loaded through BazaNaracki. The dialog is pre-filled with the
	''' prof_prevz_oe and prof_prevz_dok parameters and lists types from "TipNarac" rather than
	''' "TipDok".
	''' </summary>
	Private Sub PrevzOdProfra()
        If MojNar.SostObj = SostDataObj.DefiniranOdBaza Then Msg.Por("prevznovdok") : Exit Sub
        If MojNar.SostObj = SostDataObj.Nedefiniran Then Msg.Por("zapnovdok") : Exit Sub
        Dim wOE, WTD, WBROj As String
        wOE = TekParam.ZemiStr("prof_prevz_oe")
        WTD = TekParam.ZemiStr("prof_prevz_dok")
        WBROj = ""
        If Not Izbor.Opcii("prevz-dok", "OrgEd", wOE, "OrgEd", 3, "tipdok", WTD, "TipNarac", 3, "prevz-dok-broj", WBROj, 8) Then
            Msg.Por("neizbra") : Exit Sub
        End If
        If Konv.TxtVoInt(WBROj) <= 0 OrElse Konv.TxtVoInt(wOE) <= 0 OrElse Konv.TxtVoInt(WTD) <= 0 Then
            Msg.Por("neistpdok") : Exit Sub
        End If
        Dim wg As New Greski
        Dim win As New BazaNaracki
        wOE = wOE.Trim : WTD = WTD.Trim : WBROj = WBROj.Trim
        If Not win.Podigni(wOE, WTD, WBROj, PodigniOpcii.Postoecki, wg) Then
            Msg.Por("profaktnepos", UnvFormat.OeDokBroj(wOE, WTD, WBROj)) : Exit Sub
        End If
        Dim wRet As Boolean
        Dim wFazaA As Boolean = True
        wRet = True
        MojNar.KopirajOdDrugObj(win, True, True, wRet, False, False, False, wFazaA)
        ' For subtype "V" the customer validation is re-run on the copied customer, and tender
        ' prices are applied when SegaCeniKomintTend is set.
        If PodTipNar = "V" Then
            txtSifra_kup_Validated(Nothing, Nothing)
            If SegaCeniKomintTend Then
                MatStavki.StaviTendCeni()
            End If
        End If
        DodajDNVrski(win)
        MatStavki.StavkiOdPocetok()
        MojNar_DodeliOdObj()
        MatStavki.ZemiStavkiOdObj(MojNar)
        NapolniOsnUslProd()
        If TekParam.ForsBTekC = "D" AndAlso FixniCeniNar = "D" AndAlso TekOpcijaFixCena > 0 Then
            FiksniCeniResi(TekOpcijaFixCena)
        End If
        ' Focus goes to txtIdentif_br for subtype "V" and to the document date otherwise.
        If PodTipNar = "V" Then
            ActiveControl() = Me.txtIdentif_br
        Else
            ActiveControl() = Me.txtDatum_dok
        End If

	End Sub

    ''' <summary>
    ''' Returns 0 when GarKrijNar is "D" (Exit Function leaves the Decimal default). Otherwise it
    ''' returns the customer's balance on account "231003" with its sign flipped, so a balance of
    ''' -500 gives 500.
    ''' </summary>
    Private Function PresmGaranc(ByVal wSifKup As String) As Decimal
        If GarKrijNar = "D" Then Exit Function
        Dim vSal As Decimal
        UnvFin.SaldoKup2Konta(wSifKup, False, "231003", "", vSal)
        PresmGaranc = -vSal
    End Function

    ''' <summary>
    ''' Unless KontrPovNarKup is "N", a new order is checked for existing orders with the same
    ''' customer, object, date and type. If any exist and the user does not confirm (default Ne),
    ''' the new order is cancelled.
    ''' </summary>
    Private Sub txtIdentif_br_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtIdentif_br.Enter
        If KontrPovNarKup = "N" Then Exit Sub
        If MojNar.SostObj = SostDataObj.DefiniranNov Then
            Dim BrVeke As Integer
            BrVeke = BazaNaracki.KolkuNarackiVekeIma(MojNar.Sifra_Kup, MojNar.Sifra_Obj, MojNar.Datum_dok, MojNar.Sifra_Nar)
            If BrVeke > 0 AndAlso Not Msg.Norrelor("VekeImaNar", "(vkupno " & Str(BrVeke) & ").  Da se prodolzi?", DaNe.Ne, True) Then
                Ponisti_Akc()
            End If
        End If
    End Sub
	
	
	
	
	''' <summary>
	''' Proposes lines from sp_Stavr_Prom_Art_n for the customer over a chosen date range. The
	''' default range runs from four days ago to yesterday.
	''' </summary>
	Private Sub cmdPredlOdOdjava_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPredlOdOdjava.Click
		Dim cm As SqlCommand
		Dim r As SqlDataReader
		
		Dim iVoRez As Decimal
		Dim iSoIzlIzv As Decimal
		
		Dim nStav As Integer
		Dim veke As Integer
		Dim Stavki() As StaNaracki
		
		Dim wDatOd As Date
		Dim wDatDo As Date
		
		
		If MojNar.SostObj = SostDataObj.DefiniranOdBaza Then Msg.Por("prevznovdok") : Exit Sub
		If MojNar.SostObj = SostDataObj.Nedefiniran Then Msg.Por("zapnovdok") : Exit Sub
		
		If txtSifra_kup.Text = "" Then Msg.Por("vndob") : Exit Sub
		
		wDatOd = Today.AddDays(-4)
		wDatDo = Today.AddDays(-1)
		If Not Izbor.Opcii("predl-odprod", "m-datod", wDatOd, "m-datdo", wDatDo, "D") Then Msg.Por("neizbra") : Exit Sub
		
		
		nStav = -1
		veke = 100
		
		ReDim Stavki(veke)
		cm = New SqlCommand
		With cm
			.Connection = cn
			.CommandType = CommandType.StoredProcedure
			.CommandText = "sp_Stavr_Prom_Art_n"
			.Parameters.Clear()
			.Parameters.Add(New SqlParameter("@Sifra_OE", txtSifra_oe.Text))
			.Parameters.Add(New SqlParameter("@Datum_Dok_Od", wDatOd))
			.Parameters.Add(New SqlParameter("@Datum_Dok_Do", wDatDo))
			.Parameters.Add(New SqlParameter("@Sifra_Kup", txtSifra_kup.Text))
			r = .ExecuteReader
		End With
		With r
			Do While .Read
				iVoRez = Konv.ObjVoDec(r("Tek_Izlez"))
                iSoIzlIzv = Konv.ObjVoDec(r("ImaKomerc"))
				' Rows with Tek_Izlez of zero or less are skipped. A positive ImaKomerc rounds the
				' quantity to a whole multiple of it: 23 with 10 gives 20, and 25 with 10 also
				' gives 20, because Math.Round rounds 2.5 to even.
				If iVoRez > 0 Then
					If iSoIzlIzv > 0 Then
						iVoRez = System.Math.Round(iVoRez / iSoIzlIzv, 0) * iSoIzlIzv
					End If
					nStav = nStav + 1
					' The array grows in blocks of 100 slots, and STRBr numbers lines from 1.
					If nStav > veke Then veke = veke + 100 : ReDim Preserve Stavki(veke)
					Stavki(nStav).STRBr = nStav + 1
					Stavki(nStav).STSifra_Art = Convert.ToString(r("Sifra_Art"))
					Stavki(nStav).STKolic = iVoRez
				End If
			Loop
			.Close()
		End With
		
		' Trimming to nStav drops unused slots; with no rows this leaves an empty array and
		' nothing below runs.
		veke = nStav
		
		ReDim Preserve Stavki(veke)
		
		If veke > -1 Then
			MatStavki.SitePodatMatStavki(Stavki)
			MojNar.Stavki = Stavki
			MatStavki.SrediPredvCeni()
			MatStavki.StavkiOdPocetok()
			CistoMojNarDodeli()
			If MojNar.SostObj = SostDataObj.DefiniranNov Then MatStavki.ZemiStavkiOdObj(MojNar)
			If TekParam.ForsBTekC = "D" AndAlso FixniCeniNar = "D" AndAlso TekOpcijaFixCena > 0 Then
				FiksniCeniResi(TekOpcijaFixCena)
			End If
			ActiveControl() = Me.txtIdentif_br
		End If
	End Sub
	
	''' <summary>
	''' Lists every article returned by sp_lanvenex_zaliha_oe for an organisational unit chosen in
	''' NorrelorOrg, each with quantity 0.
	''' </summary>
	Private Sub cmdPredlOdZal0_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPredlOdZal0.Click
		Dim cm As SqlCommand
		Dim r As SqlDataReader
		
		Dim wVal As Decimal
		
		Dim wOE As String
		Dim FrmOrg As NorrelorOrg
		
		Dim nStav As Integer
		Dim veke As Integer
		Dim Stavki() As StaNaracki
		
		If MojNar.SostObj = SostDataObj.DefiniranOdBaza Then Msg.Por("prevznovdok") : Exit Sub
		If MojNar.SostObj = SostDataObj.Nedefiniran Then Msg.Por("zapnovdok") : Exit Sub
		If txtSifra_kup.Text = "" Then Msg.Por("vnkom") : Exit Sub
		wOE = txtSifra_oe.Text
		FrmOrg = New NorrelorOrg("a-qwe", wOE)
		FrmOrg.ShowDialog()
		' The chosen unit and the Izbra flag are read before Dispose; a cancelled dialog or blank
		' unit stops here.
		wOE = FrmOrg.txtSifOe.Text.Trim
		Dim bIzbra As Boolean = FrmOrg.Izbra
		FrmOrg.Dispose()
		If Not bIzbra OrElse wOE = "" Then Msg.Por("neizbra") : Exit Sub
		
		nStav = -1
		veke = 100
		
		ReDim Stavki(veke)
		cm = New SqlCommand
		With cm
			.Connection = cn
			.CommandType = CommandType.StoredProcedure
			.CommandText = "sp_lanvenex_zaliha_oe"
			.Parameters.Clear()
			.Parameters.Add(New SqlParameter("@Sifra_OE", wOE))
			.Parameters.Add(New SqlParameter("@Koi_Artikli", "X"))
			r = .ExecuteReader
		End With
		With r
			Do While .Read
				wVal = 0
				nStav = nStav + 1
				If nStav > veke Then veke = veke + 100 : ReDim Preserve Stavki(veke)
				Stavki(nStav).STRBr = nStav + 1
				Stavki(nStav).STSifra_Art = Convert.ToString(r("Sifra_Art"))
				Stavki(nStav).STKolic = wVal
			Loop
			.Close()
		End With
		
		veke = nStav
		
		ReDim Preserve Stavki(veke)
		
		If veke > -1 Then
			MatStavki.SitePodatMatStavki(Stavki)
			MojNar.Stavki = Stavki
			MatStavki.SrediPredvCeni()
			MatStavki.StavkiOdPocetok()
			CistoMojNarDodeli()
			If MojNar.SostObj = SostDataObj.DefiniranNov Then MatStavki.ZemiStavkiOdObj(MojNar)
			If TekParam.ForsBTekC = "D" AndAlso FixniCeniNar = "D" AndAlso TekOpcijaFixCena > 0 Then
				FiksniCeniResi(TekOpcijaFixCena)
			End If
			ActiveControl() = Me.txtIdentif_br
		End If
	End Sub
	
	''' <summary>
	''' Builds new lines from an existing order's unrealized remainders. The order is chosen in
	''' NorrelorKojNar.
	''' </summary>
	Private Sub cmdNerealizirani_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNerealizirani.Click
        Dim wOe As String
        Dim wNar As String
        Dim wBrNar As String
        Dim wIzbor As Boolean = True
        Dim nStav As Integer
        Dim VekeStavki As Integer
        Dim nStavFiz As Integer
        Dim veke As Integer
        Dim Stavki() As StaNaracki

        Dim Pr As NorrelorKojNar


        If MojNar.SostObj = SostDataObj.Nedefiniran Then Msg.Por("zapnovdok") : Exit Sub
        If MojNar.SostObj = SostDataObj.DefiniranOdBaza Then Msg.Por("prevznovdok") : Exit Sub
        If txtSifra_kup.Text.Trim = "" Then Msg.Por("vnkom") : Exit Sub

        wOe = "" : wNar = "" : wBrNar = ""
        Pr = New NorrelorKojNar("a-qwe")
        Pr.txtOE.Text = txtSifra_oe.Text.Trim
        Pr.txtNar.Text = txtSifra_nar.Text.Trim
        Pr.ShowDialog()
        If Pr.Izbra = wIzbor Then
            wOe = Pr.txtOE.Text.Trim : wNar = Pr.txtNar.Text.Trim : wBrNar = Pr.txtBroj.Text.Trim
        Else
            Pr.Dispose()
            Msg.Por("MoraOrgSifBrNar") : Exit Sub
        End If
        Pr.Dispose()
        Dim wg As New Greski
        Dim wMoja As New BazaNaracki
        If Not wMoja.Podigni(wOe, wNar, wBrNar, PodigniOpcii.Postoecki, wg) Then
            Msg.Por("dokpos", UnvFormat.OeDokBroj(wOe, wNar, wBrNar)) : Exit Sub
        End If

        VekeStavki = wMoja.Stavki.Length

        nStavFiz = -1
        veke = 100
        ReDim Stavki(veke)
        For nStav = 0 To VekeStavki - 1
            ' Only lines with ordered minus realized above zero are kept, with the remainder as
            ' quantity: 10 ordered and 7 realized gives 3, while 10 and 10 is skipped. Other
            ' fields, including STRBr, come from the source line.
            If wMoja.Stavki(nStav).STKolic - wMoja.Stavki(nStav).StRealKolic > 0 Then
                nStavFiz = nStavFiz + 1
                ReDim Preserve Stavki(nStavFiz)
                Stavki(nStavFiz) = wMoja.Stavki(nStav)
                Stavki(nStavFiz).STKolic = wMoja.Stavki(nStav).STKolic - wMoja.Stavki(nStav).StRealKolic
            End If
        Next nStav

        veke = nStavFiz
        ReDim Preserve Stavki(veke)
        If veke > -1 Then
            MojNar.Stavki = Stavki
            MatStavki.StavkiOdPocetok()
            ' The source order's customer and Sifra_Pat replace the current ones before
            ' CistoMojNarDodeli refreshes the form.
            MojNar.Sifra_Kup = wMoja.Sifra_Kup
            MojNar.Sifra_Pat = wMoja.Sifra_Pat
            CistoMojNarDodeli()
            If MojNar.SostObj = SostDataObj.DefiniranNov Then MatStavki.ZemiStavkiOdObj(MojNar)
            If TekParam.ForsBTekC = "D" AndAlso FixniCeniNar = "D" AndAlso TekOpcijaFixCena > 0 Then
                FiksniCeniResi(TekOpcijaFixCena)
            End If
            ActiveControl() = Me.txtIdentif_br
        End If
    End Sub
End Class
End Namespace
