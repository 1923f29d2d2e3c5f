' Part of MaskNar that works on the order held in MojNar. F12 on the number box runs a lookup
' dialog backed by stored procedures and loads the chosen record's number. The conditions list is
' filled from UnvUslKomerc, preselected from the order's Rok and Uces, and pushes the chosen entry
' into MonitKomint and the discount and term boxes. Before the DrugoSrabotiPredPec hook finishes,
' it saves pending links and up to three extra orders by temporarily repointing MojNar. The
' bSegaVleziVoExport flag carries an export request from cmdExcel to the DrugoSrabotiPoPec hook.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Partial Public Class MaskNar
	Inherits MaskOpst
	
	''' <summary>
	''' Acts only on F12, and only when both txtSifra_oe and txtSifra_nar are non-blank. Otherwise
	''' the key passes with no effect.
	''' </summary>
	Private Sub txtBroj_nar_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtBroj_nar.KeyDown
		If eventArgs.KeyCode = System.Windows.Forms.Keys.F12 Then
			If txtSifra_oe.Text.Trim <> "" AndAlso txtSifra_nar.Text.Trim <> "" Then
				Dim vRez As String
				Dim vBrNar As String
				Dim vSifNar As String
				Dim vOrgOE As String
				Dim cmd As New SqlCommand
				Dim f As frmMatic
				With cmd
					.Connection = cn
					.CommandType = CommandType.StoredProcedure
					.CommandText = "sp_PreglNarKratokF12"
					.Parameters.Clear()
					.Parameters.Add(New SqlParameter("@Sifra_OE", txtSifra_oe.Text.Trim))
					.Parameters.Add(New SqlParameter("@Sifra_nar", txtSifra_nar.Text.Trim))
				End With
				
				' The prepared stored-procedure command is handed to frmMatic and is not executed
				' here.
				f = New frmMatic("DOKUMENTI", cmd)
				f.ShowDialog()
				If f.NarednaForma IsNot Nothing Then
					oForm.ActiveControl = f.NarednaForma
				End If
				' Sifra is read before Close and Dispose so the dialog's result is kept.
				vRez = f.Sifra
				f.Close()
				f.Dispose()
				
				Dim VBAZ As SqlClient.SqlDataReader
				' An empty result means nothing was chosen, and the number box stays as it was.
				If vRez <> "" Then
					' The chosen value is converted to an integer to serve as @NarID.
					Dim vBrDokZemen As Integer = TxtVoInt(vRez)
					Dim cmd1 As New SqlCommand
					Try
						With cmd1
							.Connection = cn
							.CommandType = CommandType.StoredProcedure
							.CommandText = "sp_PodigniNarackiSkrSoID"
							.Parameters.Clear()
							.Parameters.Add(New SqlParameter("@NarID", vBrDokZemen))
							VBAZ = .ExecuteReader
						End With
						' Only the first row is used. With no row, vBrNar stays Nothing and the
						' check below leaves the box alone.
						If VBAZ.Read Then
							vOrgOE = ObjVoStr(VBAZ.Item("Sifra_OE"))
							vSifNar = ObjVoStr(VBAZ.Item("Sifra_Nar"))
							vBrNar = ObjVoStr(VBAZ.Item("Broj_Nar"))
						End If
						VBAZ.Close()
					Catch ex As Exception
						' The reader is closed in its own Try so that a second failure cannot hide
						' the first message.
						Try
							VBAZ.Close()
						Catch ex44 As Exception
						End Try
						MessageBox.Show(ex.Message)
					End Try
					If vBrNar IsNot Nothing Then txtBroj_nar.Text = vBrNar
				End If
			End If
		End If
	End Sub
	
	Protected Sub NapolniOsnUslProd()
		
		' Exits before clearing when conditions are not required, so an old list survives. A False
		' from ZemiOsnUslProdZaEdenKom leaves the list already cleared.
		If TrebaOpstiUslovi = False Then Exit Sub
		Dim LstUslProd() As StavkiUslKomerc

		BrisiListaOsnUslProd()
		Dim vPodelArt As String = ""
		' The division code is sent only when PodelArtZaRabat is "V". Otherwise an empty string
		' goes.
		If TekParam.PodelArtZaRabat = "V" Then
			vPodelArt = MojNar.Sifra_Div_OE
		End If
		If UnvUslKomerc.ZemiOsnUslProdZaEdenKom(MojNar.Sifra_Kup, MojNar.Datum_dok, LstUslProd, wRabatPoPodelArt, vPodelArt) = False Then Exit Sub
		
		Dim ListaIzbGrupaMesta As New ArrayList
		Dim iLugj As Integer
		For iLugj = 0 To LstUslProd.Length - 1
			' Each entry's array position is passed as its first constructor argument. The third
			' condition, for example, gets "2".
			ListaIzbGrupaMesta.Add(New ArrListBoxRokUces(iLugj.ToString(), LstUslProd(iLugj).Rok_Dosp, LstUslProd(iLugj).Uces))
		Next 
			
		With lstOsnUslProd
			.DataSource = ListaIzbGrupaMesta
			.DisplayMember = "getIme"
			.ValueMember = "getKod"
		End With
		' Runs after binding so the entry matching the order's current term is selected.
		PozicionirajOsnUsl()
		
	End Sub
	
	Private Sub PodigniRabatOpstiUslovi()
		
		Dim vRabat As Decimal
		If TrebaOpstiUslovi = False Then Exit Sub

		' Only the first line's STUcesOsn is used. With no lines, Uces and txtUces stay unchanged.
		With MojNar
			If .Stavki IsNot Nothing AndAlso .Stavki.Length > 0 Then
				
				vRabat = .Stavki(0).STUcesOsn
				.Uces = vRabat
				txtUces.Text = .Uces.ToString()
			End If
		End With
	End Sub
	
	Private Sub BrisiListaOsnUslProd()
		With lstOsnUslProd
			' DataSource is cleared first because WinForms rejects Items.Clear on a data-bound
			' list.
			.DataSource = Nothing
			.Items.Clear()
			.Text = ""
		End With
	End Sub
	
	Private Sub lstOsnUslProd_Validated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstOsnUslProd.Validated
		' With nothing selected, neither MonitKomint nor the boxes change.
		If lstOsnUslProd.SelectedItem Is Nothing Then Exit Sub
		Dim TekItem As ArrListBoxRokUces
		TekItem = CType(lstOsnUslProd.SelectedItem, ArrListBoxRokUces)
		With MonitKomint
			.Sifra_Kup = MojNar.Sifra_Kup
			.UcesOsn = TekItem.Uces
			.RokDosp = TekItem.Rok_Dosp
		End With
		txtUces.Text = TekItem.Uces.ToString()
		' The Validated handlers are called directly so MojNar is updated exactly as if the user
		' had typed. Both boxes are then locked read-only.
		txtUces_Validated(Nothing, Nothing)
		txtRok.Text = TekItem.Rok_Dosp.ToString()
		txtRok_Validated(Nothing, Nothing)
		txtRok.ReadOnly = True
		txtUces.ReadOnly = True
	End Sub
	
	Private Sub PozicionirajOsnUsl()
		
		Dim Lulu As Integer
		Dim Item As ArrListBoxRokUces
		
		For Lulu = 0 To lstOsnUslProd.Items.Count - 1
			Item = CType(lstOsnUslProd.Items.Item(Lulu), ArrListBoxRokUces)
			' The first match wins. With "D" only Rok_Dosp must equal MojNar.Rok; otherwise Uces
			' must also equal. For Rok 30 and Uces 5 with entries (30,3) and (30,5), "D" picks the
			' first and any other value picks the second. With no match, the selection stays as
			' binding left it.
			If wRabatPoPodelArt = "D" Then
				If Item.Rok_Dosp = MojNar.Rok Then
					lstOsnUslProd.SelectedIndex = Lulu
					Exit For
				End If
			Else
				If Item.Rok_Dosp = MojNar.Rok AndAlso Item.Uces = MojNar.Uces Then
					lstOsnUslProd.SelectedIndex = Lulu
					Exit For
				End If
			End If
		Next 
	End Sub
	
	Private Function ProvMonitorUslovi() As Boolean
		If TrebaOpstiUslovi = False Then Return True
		' MonitKomint judges the customer's current Uces and Rok. A refusal shows the "prekomusl"
		' message and blocks.
		If MonitKomint.ProverkaSoMene(MojNar.Sifra_Kup, MojNar.Uces, MojNar.Rok) = False Then
			Por("prekomusl")
			Return False
		End If
		Return True
	End Function
	
	Private Sub cmdExcel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdExcel.Click
		EksportVoExcel()	
	End Sub
	
	Private Sub EksportVoExcel()
        ' The flag is read and cleared by DrugoSrabotiPoPec, which then opens PreglNaracSlika for
        ' this order.
        bSegaVleziVoExport = True
        PotvrdiOdnadvor(False)
    End Sub

    Protected Overrides Sub DrugoSrabotiPredPec()
        ' Links are saved for every call. Extra orders are saved only when SpecParfim is "D".
        ZacuvajDNVrski()
        If Me.SpecParfim = "D" Then
            ZacuvajDodatniNar()
        End If
    End Sub

    Protected Overrides Sub DrugoSrabotiPoPec()
        If bSegaVleziVoExport Then
            ' Cleared before the call so later passes through this hook skip PreglNaracSlika until
            ' export is requested again.
            bSegaVleziVoExport = False
            With MojNar
                PreglNaracSlika("G", True, .Sifra_oe, .Sifra_Nar, .Broj_Nar, .Sifra_Kup, .Datum_dok, .Rok)
            End With
        End If
    End Sub

    Private Sub txtKurs_Validated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtKurs.Validated
        MojNar.Kurs = TxtVoDec(txtKurs.Text)
        If MojNar.DokCenaDevTipD = "D" Then
            ' With DokCenaDevTipD "D", every line price is recalculated from the new rate.
            MatStavki.SrediSiteCeniSporedKurs()
        End If
    End Sub

    Private Sub txtKurs_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtKurs.Enter
			
        ' bBeseKurs keeps the rate seen on entry. A rate is proposed only when PredlKursTek and
        ' VlIzl are both "I" and the current rate is 0 or 1, so an entered 61.5 is kept.
        bBeseKurs = MojNar.Kurs
        If Me.PredlKursTek = "I" Then
            If MojNar.VlIzl = "I" Then
                If bBeseKurs = 0 OrElse bBeseKurs = 1 Then
                    Dim vKurs As Decimal
                    BazaKrsVaznost.DajKursZaDatum("001", MojNar.Datum_dok, 0, 0, vKurs)
                    MojNar.Kurs = vKurs
                    txtKurs.Text = vKurs.ToString()
                End If
            End If
        End If
    End Sub

    Private Sub txtProekt_Validated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtProekt.Validated
        MojNar.Broj_Proekt = txtProekt.Text.Trim
    End Sub

    Public Overrides Sub PoDisposeSredi()
        If bPovikanOdForm IsNot Nothing Then
            bPovikanOdForm.Activate()
        End If
    End Sub
			
    ''' <summary>
    ''' One flag drives both properties in opposite directions. True makes both boxes editable, and
    ''' False makes them disabled and read-only.
    ''' </summary>
    Private Sub PolinjaRabatAkt(ByVal DaliAkt As Boolean)
        txtUces.Enabled = DaliAkt
        txtKasa.Enabled = DaliAkt
        txtUces.ReadOnly = Not (DaliAkt)
        txtKasa.ReadOnly = Not (DaliAkt)
    End Sub
    Private Sub txtDat_Ocek_Validated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtDat_Ocek.Validated
        MojNar.Dat_Ocek = txtDat_Ocek.Value
    End Sub

    Private Sub chkDat_Ocek_Dali_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkDat_Ocek_Dali.CheckedChanged
        MojNar.Dat_Ocek_Dali = chkDat_Ocek_Dali.Checked
        ' The enabled state is captured before the change, so a switch from disabled to enabled
        ' can be detected. Only then, outside loading and with the box checked, does the date
        ' default to today.
        Dim LimitMoznost As Boolean = txtDat_Ocek.Enabled
        txtDat_Ocek.Enabled = chkDat_Ocek_Dali.Checked
        If bSeLoadira = False Then
            If LimitMoznost = False Then      'od disabled stana enabled
                If MojNar.Dat_Ocek_Dali Then
                    txtDat_Ocek.Value = Date.Today
                    txtDat_Ocek_Validated(Nothing, Nothing)
                End If
            End If
        End If
    End Sub

    Private Sub cmdCelAsort_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCelAsort.Click
        ' Refused until the order is started, because the call needs its Sifra_Kup, Sifra_oe and
        ' Sifra_Nar.
        If MojNar.SostObj = SostDataObj.Nedefiniran Then
            MsgBox("Prvo zapocni dokument i vnesi dobavuvac")
            Exit Sub
        End If

        MatStavki.PopolniCelAsortiman(MojNar.Sifra_Kup, MojNar.Sifra_oe, MojNar.Sifra_Nar)
    End Sub

    Private Sub txtPrev_Validated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtPrev.Validated
        MojNar.Sifra_Prev = txtPrev.Text.Trim
    End Sub

    Private Sub DodajDNVrski(ByVal wStarNar As BazaNaracki)
        Dim MaxDosEl As Integer
        Try
            ' Each call appends one element and sets only NarID_Orig. The first call creates a
            ' single element; with two present, the array grows to three and index 2 is filled.
            If wStarNar Is Nothing Then Exit Sub

            If acDNVrski Is Nothing Then
                ReDim acDNVrski(0)
                MaxDosEl = 0
            Else
                MaxDosEl = acDNVrski.Length
                ReDim Preserve acDNVrski(MaxDosEl)
            End If
            With acDNVrski(MaxDosEl)
                .NarID_Orig = wStarNar.NarID
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub ZacuvajDNVrski()
        ' Runs only when DM5 is "D" or UpMal holds. Each link gets the current NarID with
        ' Realiziran cleared. A failed save shows its text, and the loop goes on.
        If TekParam.DM5 = "D" OrElse TekParam.UpMal Then
            If acDNVrski Is Nothing Then Exit Sub
            Dim LuluDNV As Integer
            For LuluDNV = 0 To acDNVrski.Length - 1
                With acDNVrski(LuluDNV)
                    .NarID_Real = MojNar.NarID
                    .Realiziran = ""
                    Dim wStrRez As String = ""
                    Dim RezBul As Boolean = BazaTenokSmDokNarVrski.ZacuvajDokNarVrskiNajdiTipVrska(acDNVrski(LuluDNV), Nothing, wStrRez)
                    If RezBul = False Then
                        MsgBox(wStrRez)
                    End If
                End With
            Next 
        End If
    End Sub

    Private Sub InicDNVrski()
        acDNVrski = Nothing
    End Sub

    Public ReadOnly Property PrikZalWHM() As String
        Get
            ' Always returns an empty string.
            PrikZalWHM = ""
        End Get
    End Property

    ''' <summary>
    ''' Empty here; a derived class may override it.
    ''' </summary>
    Public Overridable Sub CistoAsortVnes()
    End Sub

    Private Sub ZacuvajDodatniNar()
        ' The counter starts at 0 and counts only extra orders that save successfully.
        bKolkuPecOeDok = 0
        ' Despite its name, vBroj_Nar holds Sifra_Nar, so the third order reuses the current order
        ' code under GrpZalNar2.
        Dim vBroj_Nar As String = MojNar.Sifra_Nar
        Dim vSifOE As String = MojNar.Sifra_oe
        ZacuvajDodatniNar(vSifOE, bacSpecNar1, "11")
        ZacuvajDodatniNar(vSifOE, bacSpecNar2, "12")
        If GrpZalNar2 <> "" Then
            ZacuvajDodatniNar(GrpZalNar2, bacSpecNar3, vBroj_Nar)
        End If
    End Sub

    Private Sub ZacuvajDodatniNar(ByVal wSifOeNar As String, ByVal acSpecNar() As StaNaracki, ByVal wSifNar As String)
        ' A Nothing or empty array saves nothing and adds nothing to the count.
        If acSpecNar Is Nothing Then Exit Sub
        If acSpecNar.Length = 0 Then Exit Sub
        With MojNar
            ' MojNar itself is reused. Broj_Nar is restored on both exits, while the state, OE,
            ' code and Stavki set below stay as the extra order left them.
            Dim LocPrivBrNar As String = .Broj_Nar
            .ForsNov = True
            .PostaviSostojbaKogaVekeMoras(SostDataObj.DefiniranNov)
            .PostaviOeAkoMoras(wSifOeNar)
            .PostaviNarAkoMoras(wSifNar)
            ' SledenBroj is read only after the OE and code have been set.
            Dim NovBrNar As String = .SledenBroj
            .PostaviBrNarAkoMoras(NovBrNar)
            .Stavki = acSpecNar
            .NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, .Kod_Danok)
            Dim Greska As Greski
            ' A split order that fails to save is neither counted nor queued for printing.
            If Not .Zacuvaj(Greska) Then
                MsgBox(resTek.GetStrRob("nevneseno") & " " & Greska.Poraka)
                .PostaviBrNarAkoMoras(LocPrivBrNar)
                Exit Sub
            End If
            bKolkuPecOeDok = bKolkuPecOeDok + 1
            ' The count is 1-based and the array is 0-based, so the first saved order lands at
            ' index 0. bacPecOeDok must already have room for each saved order.
            Dim ZnaciCountZaArray As Integer = bKolkuPecOeDok - 1
            bacPecOeDok(ZnaciCountZaArray).Sifra_OE = CInt(TxtVoInt(MojNar.Sifra_oe))
            bacPecOeDok(ZnaciCountZaArray).Sifra_Dok = CInt(TxtVoInt(MojNar.Sifra_Nar))
            bacPecOeDok(ZnaciCountZaArray).Broj_dok = CInt(TxtVoInt(MojNar.Broj_Nar))
            .PostaviBrNarAkoMoras(LocPrivBrNar)
        End With
	End Sub
	
	Private Sub cmdImport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdImport.Click
		CistoImport()
	End Sub
	
	Private Sub CistoImport()
		' Import is allowed only into a new order that is started but not yet loaded from the
		' database.
		If MojNar.SostObj = SostDataObj.DefiniranOdBaza Then
			Por("prevznovdok")
			Exit Sub
		End If
		
		If MojNar.SostObj = SostDataObj.Nedefiniran Then
			Por("zapnovdok")
			Exit Sub
		End If
		
		Dim NovaStavSem$ = "nargen"
        Dim ImDataSet As DataSet
        ' A False from ImpNar, for example a cancelled or failed import, stops without touching
        ' the order.
        If ObrImportGen.ImpNar(NovaStavSem, ImDataSet) = False Then Exit Sub
		
		Dim StavNaracki() As StaNaracki
		
		Dim DaliDanokNar As String = "D"
		Dim DaliDanokMag As String = "D"
        ' When VlIzl is "V", both tax flags are "N", and DanDokCena and chkSoDanok are cleared
        ' before the lines are built.
        If MojNar.VlIzl = "V" Then
            DaliDanokNar = "N"
            DaliDanokMag = "N"
            MojNar.DanDokCena = "N"
            chkSoDanok.Checked = False
        End If

        ' Only the first table of the imported set is converted into lines.
        If UnvNarForm.FormNarStavki(MojNar.Sifra_oe, ImDataSet.Tables(0), DaliDanokNar, DaliDanokMag, False, StavNaracki, Nothing) = False Then Exit Sub
        
        MojNar.Stavki = StavNaracki
        If Me.PodTipNar = "V" Then
            ' For PodTipNar "V", the customer handler is rerun before tender prices are applied.
            txtSifra_kup_Validated(Nothing, Nothing)
            If SegaCeniKomintTend Then
                MatStavki.StaviTendCeni()
            End If
		End If
		
		' Fields go to the controls, lines go to MatStavki, and the conditions list is then
		' refilled for the imported order.
		MojNar_DodeliOdObj()
		MatStavki.ZemiStavkiOdObj(MojNar)
		NapolniOsnUslProd()
		' Fixed prices are applied only when ForsBTekC and FixniCeniNar are both "D" and an option
		' above 0 has been stored.
		If TekParam.ForsBTekC = "D" Then
			If Me.FixniCeniNar = "D" Then
				If TekOpcijaFixCena > 0 Then
					FiksniCeniResi(TekOpcijaFixCena)
				End If
			End If
		End If
		If Me.PodTipNar = "V" Then
			Me.ActiveControl = txtIdentif_br
		Else
			Me.ActiveControl = txtDatum_dok
		End If
	End Sub
	
	Protected Sub FiksniCeniResi(ByVal wTekOpcija As Integer)
		' The option is stored even when it is not applied. Prices change only if at least one
		' article is present and Norrelor returns True.
		TekOpcijaFixCena = wTekOpcija
		If MatStavki.ImaBaremEdenArtiklPrecizno Then
			If Norrelor("cena-na-site", DaNe.Ne) Then
				MatStavki.PostaviFixCeni(wTekOpcija)
			End If
		End If
	End Sub

    Public ReadOnly Property TipNarStatusVoNar() As String
        Get
            TipNarStatusVoNar = TipNarStatus
        End Get
    End Property
End Class
