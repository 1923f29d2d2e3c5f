' Builds the order entry form's layout and initial state. NacrtajEkran places labelled fields in
' two grouped sections and a groupless row, choosing fields, widths and side buttons from
' configuration flags in TekParam and this class's flag fields. DrugoLoad works on that layout: it
' fills default codes, sets focus, creates the line-items object, attaches the customer context
' menu and shifts both groups upward. The level field and the general-terms list share one row,
' and the AktPoleOpstiUslovi helpers keep exactly one of them visible. The context-menu handlers
' open card and balance reports for the code typed in the customer field.
Imports WBaza.ModBaza
Imports WTPComp.Tabeli.Narackarnica
Imports WTPComp.Tabeli.Framework

Partial Public Class MaskNar
    Inherits MaskOpst

    '====================================================================================
    Protected Overrides Sub NacrtajEkran()

		' Binds the error provider to this form so validation errors show next to its controls.
		GreskaProv.ContainerControl = Me

		' The settings are checked in order, so DaliPelveLin takes precedence and the extra widths
		' are never summed.
		If TekParam.DaliPelveLin = "D" Then
			SirinaForma = SirinaForma + 210
		ElseIf TekParam.DM5 = "D" OrElse TekParam.UpMal Then
			SirinaForma = SirinaForma + 240
		End If

		' Takes the width adjusted above, so the widening has to happen before this call.
		OpstiPodatociForma("meni-naracki", VisinaForma, TekProm.fontTekNum, 9, SirinaForma)

		'Stavka na Maska
		SetirajParamForma(TekProm.TipoviMaski.Gusta)
		' Each NovGroup is closed by ZavrsiGroup(624); fields added in between land inside that
		' group box.
		NovGroup(grboxOsn)

		DodPoleOpis("m-SifOE", 3, lblSifra_oe, txtSifra_oe, lblImeOrg, 30)
		DodPoleOpis("m-SifNar", 3, lblSifra_nar, txtSifra_nar, lblImeDok, 30)
		DodPole("p-br_naracka", 6, lblBroj_nar, txtBroj_nar)
		DodPoleOpis("mp-Sifra_dob", 6, lblSifra_kup, txtSifra_kup, lblImeKup, 30)
		DodPole("m-obj", 30, lblSifra_Obj, lstObj)

		' Placed at the right of the basic group but hidden straight away, so it takes space in
		' the layout without showing.
		DodLabelaDesno(1, 1, txtFloatingWait, "", 0)
		txtFloatingWait.Visible = False

		ZavrsiGroup(624)

		NovGroup(grboxEkst)
		' When GarKrijNar is "D", the description field is 22 wide and takes the whole row, so
		' neither the expected-date nor the guarantee field is placed. Otherwise it is 13 wide and
		' one of those two sits to its right.
		If GarKrijNar = "D" Then
			DodPole("m-opis", 22, lblIdentif_br, txtIdentif_br)
		Else
			DodPole("m-opis", 13, lblIdentif_br, txtIdentif_br)
			If NarDaliDatOcek = "D" Then
				DodPoleDesno("ocek-prist", 4, lblDat_Ocek_Dali, chkDat_Ocek_Dali)
				' The label is widened by 10 and the checkbox and group nudged to match.
				' BringToFront keeps the date box from being covered by the wider label.
				lblDat_Ocek_Dali.Width += 10
				chkDat_Ocek_Dali.Left += 2
				DodPoleDesnoBezLbl(9, txtDat_Ocek, lblDat_Ocek_Dali, 42)
				txtDat_Ocek.BringToFront()
				grboxEkst.Width += 10
			Else
				DodPoleDesno("mp-garancija", 25, lblGarancija, lbltxtGarancija)
			End If
		End If


		' The code field's key is picked once here and reused in all three places it can be placed
		' below.
		Dim wSifPatFld As String
		wSifPatFld = "mp-Sifra_pat"
		If TekParam.DaliAvic = "D" Then
			wSifPatFld = "str-sorab"
		End If
		' There are three layouts. "D" shows only delivery date, code and shift. Otherwise
		' bForsDat "D" shows the level instead of a date. In all other cases a date, level and
		' general-terms list are shown. The last two layouts then share the due-date, payment and
		' balance rows.
		If bNarSamoDat = "D" Then
			DodPole("m-dat-ispor", 8, lblDatum_dok, txtDatum_dok)

			DodPoleOpis(wSifPatFld, 4, lblSifra_Pat, txtSifra_Pat, lblImePat, 9)

			DodPole("m-koja-isporaka", 2, lblSmena, txtSmena, lblPrvaVtora, "m-prva-vtora")
		Else
			If bForsDat = "D" Then
				DodPoleOpis("mp-nivo", 3, lblNivo, txtNivo, lblImeNivo, 10)
			Else
				Dim wDatFld As String = "p-dat_naracka"
				' For example, with bDatNarDatIspor = "D" the same date box is captioned with the
				' delivery-date key instead of the order-date key.
				If bDatNarDatIspor = "D" Then wDatFld = "m-dat-ispor"
				DodPole(wDatFld, 8, lblDatum_dok, txtDatum_dok)

				DodPoleDesnoOpis("mp-nivo", 3, lblNivo, txtNivo, lblImeNivo, 10)

				DodPoleDesno("opsti-uslovi", 12, lblOsnUslProd, lstOsnUslProd)
				' The general-terms list starts hidden so the level field shows.
				' PostaviAktPoleOpstiUslovi flips this later from the current order's values.
				AktPoleOpstiUslovi(False)

			End If

			DodPole("mp-Rok", 4, lblRok, txtRok)
			DodPoleDesno("mp-Datum_dosp", 8, lblDatum_dosp, txtDatum_dosp)

			' Shown for both "D" and "K". The description label is fixed at 130 wide instead of
			' sizing to its text.
			If TekParam.PovekeSmetki = "D" OrElse TekParam.PovekeSmetki = "K" Then
				DodPoleOpis("m-kojasmetka", 2, lblKojaSmetka, txtKojaSmetka, lblKojaSmetkaOpis, 10)
				lblKojaSmetkaOpis.AutoSize = False
				lblKojaSmetkaOpis.Width = 130
			End If

			DodPole("mp-Uces", 5, lblUces, txtUces)
			DodPoleDesno("mp-Kasa", 5, lblKasa, txtKasa)

			' With an exchange rate on the document, the code description shrinks from 15 to 9 to
			' leave room for the rate. The balance field can then never appear.
			If KursVoDokr = "D" Then
				DodPoleOpis(wSifPatFld, 4, lblSifra_Pat, txtSifra_Pat, lblImePat, 9)
				DodPoleDesno("m-kurs", 6, lblKurs, txtKurs)
			Else
				DodPoleOpis(wSifPatFld, 4, lblSifra_Pat, txtSifra_Pat, lblImePat, 15)
				If bPrikSaldoVednas = "D" OrElse bPrikSaldoVednas = "G" OrElse bPrikSaldoVednas = "O" Then
					Dim wFldSaldo As String = "p-saldo"
					' "O" shows the due balance; "D" and "G" show the full balance. The balance is
					' drawn in the numeric font at size 10.
					If bPrikSaldoVednas = "O" Then wFldSaldo = "m-dosp-saldo"
					DodPoleDesno(wFldSaldo, 13, lblSaldo, lbltxtSaldo)
					lbltxtSaldo.Font = New Font(TekProm.fontTekNum, 10)
				End If
			End If
		End If

		If PrevozDokr = "O" OrElse PrevozDokr = "2" Then
			' The caption key comes from AltIm, so the label text can differ by configuration.
			DodPoleOpis(AltIm.NajdiOpcImeMaska("prevoznik"), 6, lblPrev, txtPrev, lblImePrev, 10)
		End If

		ZavrsiGroup(624)

		' Fields after this point are in no group. Each one is lifted 27 pixels, the same offset
		' DrugoLoad later applies to grboxEkst, so the rows stay aligned.
		NovBezGroup()

		If ProektVoDokr = "D" Then
			DodPoleOpisMe("proekt", 7, lblBrProekt, txtProekt, lblImeBrProekt, 15)
			lblBrProekt.Top = lblBrProekt.Top - 27
			txtProekt.Top = txtProekt.Top - 27
			lblImeBrProekt.Top = lblImeBrProekt.Top - 27
		End If

		If NarMarza = "U" Then
			DodPoleMe("mp-ProcMarza", 5, lblProcMarza, txtProcMarza)
			lblProcMarza.Top = lblProcMarza.Top - 27
			txtProcMarza.Top = txtProcMarza.Top - 27
		End If
		' Subtype "S" gets none of the tax checkboxes. The two TabStop lines below still run on
		' it, because the checkboxes exist whether or not they are placed.
		If PodTipNar <> "S" Then
			If TekParam.DaliAvic = "D" Then
				DodPoleMe("soddv", 2, lblSoDanok, chkSoDanok)
				DodPoleMeDesnoSkr("magsoddv", 2, lblMagSoDanok, chkMagSoDanok, 1)
			Else
				DodPoleMe("mp-So_danok", 2, lblSoDanok, chkSoDanok)
				DodPoleMeDesnoSkr("mp-So_magdanok", 2, lblMagSoDanok, chkMagSoDanok, 1)
			End If
			DodPoleMeDesnoSkr("mp-platen-ddv", 2, lblPlatenDDV, chkPlatenDDV, 2)
			' Moved 40 pixels left and auto-sized so its caption fits beside the neighbouring
			' checkbox.
			lblPlatenDDV.Location = New Point(lblPlatenDDV.Location.X - 40, lblPlatenDDV.Location.Y)
			lblPlatenDDV.AutoSize = True

			lblSoDanok.Top = lblSoDanok.Top - 27
			chkSoDanok.Top = chkSoDanok.Top - 27
			lblPlatenDDV.Top = lblPlatenDDV.Top - 27
			chkPlatenDDV.Top = chkPlatenDDV.Top - 27
			lblMagSoDanok.Top = lblMagSoDanok.Top - 27
			chkMagSoDanok.Top = chkMagSoDanok.Top - 27
		End If
		chkMagSoDanok.TabStop = False
		chkPlatenDDV.TabStop = False


		' Marks the org unit, order code and order number as parts of the order key.
		txtSifra_oe.DelOdKluc = True
		txtSifra_nar.DelOdKluc = True
		txtBroj_nar.DelOdKluc = True

		lstObj.Height = 400

		' Each free-text box is positioned before it is added. SlobTekstG is added only when
		' TekstGVoNar is "D", but its font is still set in DrugoLoad.
		SlobTekstLok(False)
		Me.Controls.Add(SlobTekst)
		SlobTekstLokG(False)
		If TekstGVoNar = "D" Then
			Me.Controls.Add(SlobTekstG)
		End If
		SlobTekstLokUsl(False)
		Me.Controls.Add(SlobTekstUsl)

		'cmdexcel	
		With cmdExcel
			' All side buttons get the same size and popup style. A button whose flag is off is
			' configured but never added to the form, so it stays invisible. cmdExcel and
			' cmdOdProfra are always added.
			.Location = New Point(650, 35)
			.Size = New System.Drawing.Size(120, 35)
			.Text = resTek.GetStrRob("cmd-export-grid-excel")
			.TabStop = False
			.BackColor = System.Drawing.Color.FromArgb(189, 189, 214)
			.FlatStyle = FlatStyle.Popup
			.TextAlign = ContentAlignment.MiddleCenter
		End With
		Me.Controls.Add(cmdExcel)


		'cmdimport
		With cmdImport
			.Location = New Point(770, 35)
			.Size = New System.Drawing.Size(120, 35)
			.Text = resTek.GetStrRob("m-importiraj")
			.TabStop = False
			.BackColor = PodgOpst.BojaPozadinaPodg
			.FlatStyle = FlatStyle.Popup
			.TextAlign = ContentAlignment.MiddleCenter
		End With
		If TekParam.ImportNar = "D" Then
			Me.Controls.Add(cmdImport)
		End If

		'cmdNedNar
		With cmdNedNar
			.Location = New Point(650, 150)
			.Size = New System.Drawing.Size(120, 35)
			.Text = resTek.GetStrRob("cmd-nednar")
			.TabStop = False
			.BackColor = System.Drawing.Color.FromArgb(189, 189, 214)
			.FlatStyle = FlatStyle.Popup
			.TextAlign = ContentAlignment.MiddleCenter
		End With
		If TekParam.KojaFirma = "ZLEB" Then
			Me.Controls.Add(cmdNedNar)
		End If

		'cmdScanpal
		With cmdScanpal
			.Location = New Point(650, 200)
			.Size = New System.Drawing.Size(120, 35)
			.Text = resTek.GetStrRob("cmd-scanpal")
			.TabStop = False
			.BackColor = System.Drawing.Color.FromArgb(189, 189, 214)
			.FlatStyle = FlatStyle.Popup
			.TextAlign = ContentAlignment.MiddleCenter
		End With
		If PrevzScanpal = "D" Then
			Me.Controls.Add(cmdScanpal)
		End If

		'cmdCelAsort
		If TekParam.DM5 = "D" OrElse TekParam.UpMal Then
			With cmdCelAsort
				.Location = New Point(650, 200)
				.Size = New System.Drawing.Size(120, 35)
				.Text = resTek.GetStrRob("cel-asortiman")
				.TabStop = False
				.BackColor = System.Drawing.Color.FromArgb(189, 189, 214)
				.FlatStyle = FlatStyle.Popup
				.TextAlign = ContentAlignment.MiddleCenter
			End With

			Me.Controls.Add(cmdCelAsort)
		End If

		'cmdOdProfra
		With cmdOdProfra
			.Location = New Point(650, 250)
			.Size = New System.Drawing.Size(120, 35)
			.Text = resTek.GetStrRob("cmd-od-profra")
			.TabStop = False
			.BackColor = System.Drawing.Color.FromArgb(189, 189, 214)
			.FlatStyle = FlatStyle.Popup
			.TextAlign = ContentAlignment.MiddleCenter
		End With

		Me.Controls.Add(cmdOdProfra)

		'cmdOdDokr
		With cmdOdDokr
			.Location = New Point(780, 250)
			.Size = New System.Drawing.Size(120, 35)
			.Text = resTek.GetStrRob("cmd-prevz")
			.TabStop = False
			.BackColor = System.Drawing.Color.FromArgb(189, 189, 214)
			.FlatStyle = FlatStyle.Popup
			.TextAlign = ContentAlignment.MiddleCenter
		End With

        If wPrevzNarOdDokr = "D" Then
            Me.Controls.Add(cmdOdDokr)
        End If

		'cmdPredlOdOdjava
		With cmdPredlOdOdjava
			.Location = New Point(650, 300)
			.Size = New System.Drawing.Size(120, 35)
			.Text = resTek.GetStrRob("p-odj")
			.TabStop = False
			.BackColor = System.Drawing.Color.FromArgb(189, 189, 214)
			.FlatStyle = FlatStyle.Popup
			.TextAlign = ContentAlignment.MiddleCenter
		End With
		If PredlNarPoOdjava <> "" Then
			Me.Controls.Add(cmdPredlOdOdjava)
		End If

		'cmdPredlOdZal0
		With cmdPredlOdZal0
			.Location = New Point(650, 300)
			.Size = New System.Drawing.Size(120, 35)
			.Text = resTek.GetStrRob("p-zal0")
			.TabStop = False
			.BackColor = System.Drawing.Color.FromArgb(189, 189, 214)
			.FlatStyle = FlatStyle.Popup
			.TextAlign = ContentAlignment.MiddleCenter
		End With
		If PredlNarOdZal0 <> "" Then
			Me.Controls.Add(cmdPredlOdZal0)
		End If

		'cmdNerealizirani
		With cmdNerealizirani
			.Location = New Point(775, 330)
			.Size = New System.Drawing.Size(120, 35)
			.Text = resTek.GetStrRob("p-ne_realiz")
			.TabStop = False
			.BackColor = System.Drawing.Color.FromArgb(189, 189, 214)
			.FlatStyle = FlatStyle.Popup
			.TextAlign = ContentAlignment.MiddleCenter
		End With
		If PreglNerealizirani <> "" Then
			Me.Controls.Add(cmdNerealizirani)
		End If

		' The invoice price caption is read from the parameters and trimmed, only when
		' FakturnaSifrovnik is "D".
		If TekParam.FakturnaSifrovnik = "D" Then
			ImeCenaFakturna = TekParam.ZemiStr("cena_naslov_fakt").Trim
		End If

	End Sub
	'=========================================================================================================
    Protected Overrides Sub DrugoLoad()
        ' The allowed codes are a comma list. For example, "NA,NB" gives DozvNarDok = {"NA","NB"}
        ' and pre-fills the order code with "NA".
        If Zemi.DozvoleniNarDok.Trim <> "" Then
            DozvNarDok = Zemi.DozvoleniNarDok.Trim.Split(","c)

            txtSifra_nar.Text = DozvNarDok(0)
        End If
        Me.Width += 30
        lbltxtGarancija.BorderStyle = BorderStyle.FixedSingle
        lbltxtGarancija.Width -= 140

        ' The line-items object is built with this form as its argument before handlers are
        ' attached.
        MatStavki = New MaskNarStavki(Me)

        DodajHandleri()
        ForsirajMinLocation()
        ' Subtype "S" fills defaults and focuses the order number, or the order code when bDefNar2
        ' is set. "TN" uses PopolniDefTN. Other subtypes optionally show the org unit and focus
        ' its field.
        If PodTipNar = "S" Then
            PopolniOeDok()

            PopolniDrugoDef()
            If bDefNar2.Trim = "" Then
                Me.ActiveControl = txtBroj_nar
            Else
                Me.ActiveControl = txtSifra_nar
            End If
        Else
            If PodTipNar = "TN" Then
                PopolniDefTN()
            Else
                If bPredlDefNar = "D" Then
                    PrikOeDok()
                End If
                Me.ActiveControl = txtSifra_oe
            End If
        End If

		SlobTekst.Font = New Font(TekProm.fontTek, 10)
		SlobTekstG.Font = New Font(TekProm.fontTek, 10)
		SlobTekstUsl.Font = New Font(TekProm.fontTek, 10)
		SrediDesnoMeniKomint()

		' For "TN" this restriction was already applied in PopolniDefTN, so it is skipped here to
		' avoid validating twice.
		If PodTipNar <> "TN" AndAlso Zemi.OgraniciSamoNaOrgedVns <> "" Then
			txtSifra_oe.Text = Zemi.OgraniciSamoNaOrgedVns.Trim
			txtSifra_oe_Validated(Nothing, Nothing)
		End If
		' The groups are lifted after all filling, so the offsets apply to the final layout.
		grboxOsn.Top = grboxOsn.Top - 20
		grboxEkst.Top = grboxEkst.Top - 27

	End Sub
	'====================================================================================
	Private Sub PopolniDefTN()
		' The Validated handlers are called directly with Nothing for sender and e, so each fill
		' runs the same lookups as if the user had left the field.
		If Zemi.OgraniciSamoNaOrgedVns <> "" Then
			txtSifra_oe.Text = Zemi.OgraniciSamoNaOrgedVns.Trim
			txtSifra_oe_Validated(Nothing, Nothing)
		End If

		txtSifra_nar.Text = bDefNar
		txtSifra_nar_Validated(Nothing, Nothing)
		' A set default order code makes the field read-only. An empty one leaves it
		' editable. In both cases the code is validated first.
		If bDefNar.Trim <> "" Then
			txtSifra_nar.ReadOnly = True
		Else
			txtSifra_nar.ReadOnly = False
		End If
		' A restricted org unit is locked and focus skips to the order number. Otherwise bDefOe,
		' when set, is filled and validated, and focus stays on the org unit.
		If Zemi.OgraniciSamoNaOrgedVns <> "" Then
			txtSifra_oe.ReadOnly = True
			Me.ActiveControl = txtBroj_nar
		Else
			If bDefOe.Trim <> "" Then
				txtSifra_oe.Text = bDefOe
				txtSifra_oe_Validated(Nothing, Nothing)
			End If
			Me.ActiveControl = txtSifra_oe
		End If

	End Sub
	'=========================================================================================================
	Private Sub PostaviAktPoleOpstiUslovi()
		AktPoleOpstiUslovi(TrebaOpstiUslovi())

	End Sub
	'=========================================================================================================
	Private Function TrebaOpstiUslovi() As Boolean
		With MojNar
            ' True only for OsnUslProd "D" together with VlIzl "I"; every other combination gives
            ' False.
            If .OsnUslProd = "D" AndAlso .VlIzl = "I" Then Return True
		End With

		Return False

	End Function
	'=========================================================================================================
	Private Sub AktPoleOpstiUslovi(ByVal wAktPole As Boolean)
		' The level controls and the general-terms list are always set to opposite visibility.
		lblNivo.Visible = Not wAktPole
		txtNivo.Visible = Not wAktPole
		lblImeNivo.Visible = Not wAktPole

		lblOsnUslProd.Visible = wAktPole
		lstOsnUslProd.Visible = wAktPole

	End Sub

	'====================================================================================
	Protected Sub SrediDesnoMeniKomint()
		With MeniKomint.MenuItems

			' Each caption joins two resource strings with a space. All three handlers read
			' txtSifra_kup.
			.Add(New MenuItem(resTek.GetStrRob("p-kart") & " " & resTek.GetStrRob("m-kupuvac"), AddressOf KartKup))
			.Add(New MenuItem(resTek.GetStrRob("p-kart") & " " & resTek.GetStrRob("m-dobavuvac"), AddressOf KartDob))
			.Add(New MenuItem(resTek.GetStrRob("p-saldo") & " " & resTek.GetStrRob("m-kupuvac"), AddressOf SaldoKup))

		End With

		' The menu is attached only to the customer code field.
		txtSifra_kup.ContextMenu = MeniKomint

	End Sub
	'=========================================================================================================
    Public Sub SaldoKup(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Uses the trimmed customer code; the numeric arguments are passed as 0.
        UnvFin.SaldoKup(txtSifra_kup.Text.Trim, True, 0, 0)
    End Sub
	'=========================================================================================================
	Private Sub KartKup(ByVal sender As Object, ByVal e As System.EventArgs)
		IzvFin.KartIOS("E", txtSifra_kup.Text.Trim, "", "", DaNe.Ne, KupuvacDobavuvac.Kupuvac, "", "", "", "", DaNe.Ne, "", Podreduvanje.PoDatDok, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", DaNe.Ne, GrupirajPo.PoNisto, DaNe.Ne)

	End Sub
	'=========================================================================================================
	Private Sub KartDob(ByVal sender As Object, ByVal e As System.EventArgs)
		' Identical to KartKup except for KupuvacDobavuvac.Dobavuvac. It also reads the customer
		' code field.
		IzvFin.KartIOS("E", txtSifra_kup.Text.Trim, "", "", DaNe.Ne, KupuvacDobavuvac.Dobavuvac, "", "", "", "", DaNe.Ne, "", Podreduvanje.PoDatDok, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", DaNe.Ne, GrupirajPo.PoNisto, DaNe.Ne)

	End Sub

End Class
