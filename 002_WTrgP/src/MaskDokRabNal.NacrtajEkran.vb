' Lays out the work-order document screen in code. It sets the form's general parameters, fills
' two group boxes with labelled fields, adds the item list panel and places command buttons around
' them. Which fields and buttons appear, and which resource keys they use, depends on
' bTrosIliProiz ("T", or otherwise with "P" tested explicitly), bPoluprDali and several TekParam
' settings. Many controls are first placed by the shared DodPole helpers and then shifted by fixed
' pixel offsets, so each shift must run after the call that placed that control. Buttons outside
' the groups are positioned from grboxDrugo's bounds and from one another, which also fixes the
' order of those steps.
Option Strict Off
Option Explicit On

Partial Public Class MaskDokRabNal
	Inherits WTrgP.MaskOpst
	
	Private Const VisinaForma As Integer = 610
	
#Region "Windows Form Designer generated code "
#End Region
	
	Protected Overrides Sub NacrtajEkran()
		Dim ImeLin As String
		Dim pod4 As Integer
		
        Dim tt As New System.Windows.Forms.ToolTip()
        
		GreskaProv.ContainerControl = Me
		
		OpstiPodatociForma("qwe", VisinaForma, TekProm.fontTekNum, 9, SirinaForma)
		
		SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)

		' The first field's key comes from two flags. For example, bPoluprDali "D" with
		' bTrosIliProiz "T" gives "dava_polu", and any value other than "D" with a mode other than
		' "T" gives "p-orged_proiz".
		If bPoluprDali = "D" Then
			If bTrosIliProiz = "T" Then
				ImeLin = "dava_polu"
			Else
				ImeLin = "prima_polu"
			End If
		Else
			If bTrosIliProiz = "T" Then
				ImeLin = "p-orged_tros"
			Else
                ImeLin = "p-orged_proiz"
			End If
		End If
		DodPoleOpis(ImeLin, 3, lblSifOETros, txtSifOETros, lblImeOrgTros, 30)
		lblImeOrgTros.Top = lblImeOrgTros.Top - 1
		
		DodPoleOpis("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 12)
		' Raising the label by 8 and growing it by 12 keeps its bottom edge 4 pixels below where
		' it was, which leaves room for a taller description.
		lblImeDok.Top = lblImeDok.Top - 8
		lblImeDok.Height = lblImeDok.Height + 12
		DodPoleDesno("m-brdok", 6, lblBrDok, txtBrDok)
		ZavrsiGroup(600)
		
		NadoluTekMe(-0.2)
		
        NovGroup(grboxDrugo)
		
		DodPole("m-datdok", 8, lblDatDok, txtDatDok)

		' The quantity field is shown only in mode "T" when OrgZVKolTopli is non-empty.
		' DaliAmbVoArt only selects which caption key the field uses.
		If bTrosIliProiz = "T" And OrgZVKolTopli <> "" Then
			If TekParam.DaliAmbVoArt = "D" Then
				DodPoleDesno("m-krs-kolic", 6, lblKolicTopli, txtKolicTopli)
			Else
				DodPoleDesno("m-koltopli", 6, lblKolicTopli, txtKolicTopli)
			End If
			lblKolicTopli.BringToFront()
		End If
		
		If TekParam.RabNalGen Then
			DodPoleDesnoOpis("vlizl-polupr", 2, lblPolupr, txtPolupr, lblPoluprOpis, 7)
            lblPoluprOpis.Text = resTek.GetStrRob("m-dod-dane")
			lblPolupr.Left = lblPolupr.Left + 30
			lblPolupr.AutoSize = True
		End If
		
		If bTrosIliProiz = "P" Then
			If TekParam.ZemiStr("rabnal_pecetik") <> "N" Then
				DodPoleDesno("p-avtpecetik", 2, lblAvtPecEtik, chAvtPecEtik)

				' These offsets depend on the position DodPoleDesno has just assigned. The F5 and
				' barcode checkboxes below are then placed at 25 and 80 pixels right of the
				' already-shifted chAvtPecEtik, so this block must come first.
				lblAvtPecEtik.Left = lblAvtPecEtik.Left - 55
				lblAvtPecEtik.Width = 70
				lblAvtPecEtik.Height = lblAvtPecEtik.Height + 15
				chAvtPecEtik.Left = chAvtPecEtik.Left - 115
				chAvtPecEtik.TabStop = False
				If KopceZaDirPrevzVaga.Trim = "P" Then
					DodPoleDesnoTxt(1, 4, lblCitajVagaF5, chCitajVagaF5)
					lblCitajVagaF5.SendToBack()
					chCitajVagaF5.Top = chAvtPecEtik.Top
					chCitajVagaF5.Left = chAvtPecEtik.Left + 25
					chCitajVagaF5.Text = "F5"
					chCitajVagaF5.TabStop = False
				End If
				
                DodPoleDesnoTxt(2, 15, lblPecTezEtik, chPecTezEtik)
                chPecTezEtik.Text = resTek.GetStrRob("pecati_ean_barkod")
                chPecTezEtik.Top = chAvtPecEtik.Top
                chPecTezEtik.Left = chAvtPecEtik.Left + 80
                chPecTezEtik.TabStop = False

			End If
		End If
		
		NadoluTekMe(0.1)
		
		If TekParam.RabNalGen Then
			DodPole("m-brnal", 6, lblBrRabNal, lbltxtBrojRabNal)
			' The font is swapped to fontTekLat while keeping the current size, so only the
			' typeface changes.
			lbltxtBrojRabNal.Font = New System.Drawing.Font(TekProm.fontTekLat, lbltxtBrojRabNal.Font.Size, System.Drawing.FontStyle.Regular)
		Else
			DodPole("m-brnal", 6, lblBrRabNal, txtBrRabNal)
		End If
		
		If KomintVoDokRabNal = "D" Then
			DodPoleDesnoOpis("komint", 6, lblKomint, txtKomint, lblImeKomint, 10)
		End If
		
		If TekParam.RN_SoPProces = "D" Then
			DodPoleDesnoOpis("p-faza", 3, lblSifra_PFaza, txtSifra_PFaza, lblImePFazi, 10)
			txtSifra_PFaza.TabStop = False
		End If
		
		' With DaliPelveLin = "D" the description narrows from 25 to 12, so the 12-wide
		' identification field fits to its right on the same row.
		pod4 = 25
		If TekParam.DaliPelveLin = "D" Then
			pod4 = 12
		End If
		DodPole("m-opis", pod4, lblOpis, txtOpis)

        If TekParam.DaliPelveLin = "D" Then
            DodPoleDesno("mp-Identif_br", 12, lblIdentif_Br, txtIdentif_br)
        End If

        DodPoleOpis(AltIm.NajdiOpcImeMaska("m-sifSmena"), 3, lblSifSmena, txtSifSmena, lblImeSmena, 10)

        DodPoleDesno("m-brvrab", 3, lblBrRab, txtBrRab)

        DodPoleDesno("p-rab-linija", 3, lblRabLinija, txtRabLinija)

        ' Moving the label 65 left and narrowing it by 30 shifts its right edge 95 pixels left,
        ' which matches the 95-pixel shift of txtBrRab so the pair stays together.
        lblBrRab.Left = lblBrRab.Left - 65
        lblBrRab.Width = lblBrRab.Width - 30

        txtBrRab.Left = txtBrRab.Left - 95
        txtRabLinija.Left = txtRabLinija.Left + 72
        lblRabLinija.Left = lblRabLinija.Left + 67

		NadoluTekMe(0.1)
		
		ZavrsiGroup(600)
		
		SlobTekstLok(False)
		Me.Controls.Add(SlobTekst)
		
		txtSifOETros.DelOdKluc = True
		txtSifDok.DelOdKluc = True
		txtBrDok.DelOdKluc = True
		lblImeDok.AutoSize = False
		lblImeNal.AutoSize = False
		
		' When PakuvMaska holds the same letter as the current mode ("T" or "P"), it is replaced
		' by "D". Any other value is left unchanged.
		If PakuvMaska = bTrosIliProiz Then
			PakuvMaska = "D"
		End If
		
		OtvoriLista2(pnlStavki2)
		Me.Controls.Add(pnlStavki2)
		
		cmdPoSostav.Location = New System.Drawing.Point(125, 230)
        ' The resource text has its "(F11)" marker removed and is then trimmed.
        cmdPoSostav.Text = Replace(resTek.GetStrRob("mp-po_sostav"), "(F11)", "").Trim
		cmdPoSostav.Size = New System.Drawing.Size(220, 25)
		cmdPoSostav.Font = New System.Drawing.Font(TekProm.fontTekNum, 10)
		
		lblZaKolic.Location = New System.Drawing.Point(350, 230)
        lblZaKolic.Text = resTek.GetStrRob("m-zakolku")
		lblZaKolic.Size = New System.Drawing.Size(75, 25)
		txtZaKolic.Location = New System.Drawing.Point(430, 230)
		txtZaKolic.Size = New System.Drawing.Size(50, 25)
		
        cmdPrikKolic.Text = resTek.GetStrRob("m-popol_kolic_dat")
		cmdPrikKolic.Location = New System.Drawing.Point(775, 230)
		cmdPrikKolic.Size = New System.Drawing.Size(140, 25)
		
		' In mode "T" all four controls are added, and BringToFront lifts them above controls
		' added earlier, such as pnlStavki2. Otherwise, with DaliPelveLin "D", only cmdPoSostav is
		' added, with a different caption. In any other case none of them is added.
		If bTrosIliProiz = "T" Then
			Me.Controls.AddRange(New System.Windows.Forms.Control(){cmdPoSostav, lblZaKolic, txtZaKolic, cmdPrikKolic})
			cmdPoSostav.BringToFront()
			lblZaKolic.BringToFront()
			txtZaKolic.BringToFront()
			cmdPrikKolic.BringToFront()
		ElseIf TekParam.DaliPelveLin = "D" Then 
            cmdPoSostav.Text = resTek.GetStrRob("predl-po-rabnal")
			Me.Controls.AddRange(New System.Windows.Forms.Control(){cmdPoSostav})
			cmdPoSostav.BringToFront()
		End If
		
		Me.Controls.Add(cmdOdVaga)
		' The button sits 10 pixels right of grboxDrugo's right edge. For example, a group at Left
		' 5 with Width 600 puts it at 615.
		cmdOdVaga.Left = grboxDrugo.Left + grboxDrugo.Width + 10
		cmdOdVaga.Top = grboxDrugo.Top + 5
		cmdOdVaga.TabStop = False

        cmdOdVaga.Text = resTek.GetStrRob("p-odvaga")
		cmdOdVaga.Width = cmdOdVaga.Width + 25
		
		If bTrosIliProiz = "T" And TekParam.DaliPelveLin = "D" Then
			With cmdPrevz
				' cmdPrevz is placed 10 pixels below cmdOdVaga, so cmdOdVaga's Top and Height must
				' already be final.
				.Location = New System.Drawing.Point(grboxDrugo.Left + grboxDrugo.Width + 10, cmdOdVaga.Top + cmdOdVaga.Height + 10)
				.Size = New System.Drawing.Size(120, 35)
                .Text = resTek.GetStrRob("cmd-prevz")
				.TabStop = False
				.BackColor = System.Drawing.Color.FromArgb(189, 189, 214)
				.FlatStyle = System.Windows.Forms.FlatStyle.Popup
				.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
			End With
			Me.Controls.Add(cmdPrevz)
		End If
		
		' This reads cmdOdVaga's width after the 25-pixel widening above, so it must stay after
		' that step or the two buttons would overlap.
		cmdPecRabNal.Left = cmdOdVaga.Left + cmdOdVaga.Width + 5
		cmdPecRabNal.Top = cmdOdVaga.Top
		cmdPecRabNal.TabStop = False
		
        cmdPecRabNal.Text = resTek.GetStrRob("m-pec_rab_nalog")
		cmdPecRabNal.Width = cmdPecRabNal.Width + 70
		Me.Controls.Add(cmdPecRabNal)
		
		If KomintVoDokRabNal = "D" Then
			' The label moves 40 pixels left, while the text box and its name label both move 80,
			' so the text box and its description keep their spacing.
			lblKomint.Left = lblKomint.Left - 40
			txtKomint.Left = txtKomint.Left - 80
			txtKomint.BringToFront()
			lblImeKomint.Left = lblImeKomint.Left - 80
		End If
		
		PostaviNumParam()
		
		txtDatDok.ForsEnabled = True
		
		' The "..." button at x 758 sits 10 pixels right of the 120-wide button at x 628, since
		' 628 + 120 + 10 = 758.
		If bTrosIliProiz = "P" Or PrevRabNalTros = "D" Then
			With cmdPrevzOdRabN
				.Location = New System.Drawing.Point(628, 130)
				.Size = New System.Drawing.Size(120, 35)

                .Text = resTek.GetStrRob("cmd-odrabnal")
				.TabStop = False
				.BackColor = System.Drawing.Color.FromArgb(189, 189, 214)
				.FlatStyle = System.Windows.Forms.FlatStyle.Popup
				.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
			End With
			Me.Controls.Add(cmdPrevzOdRabN)
			
			With cmdPrikRabN
				.Location = New System.Drawing.Point(758, 130)
				.Size = New System.Drawing.Size(25, 20)
				.Text = "..."
				.TabStop = False
			End With
			Me.Controls.Add(cmdPrikRabN)
		End If

		
		With cmdPrevzOdRabN
			.Location = New System.Drawing.Point(628, 130)
			.Size = New System.Drawing.Size(120, 35)

            .Text = resTek.GetStrRob("cmd-odrabnal")
			.TabStop = False
			.BackColor = System.Drawing.Color.FromArgb(189, 189, 214)
			.FlatStyle = System.Windows.Forms.FlatStyle.Popup
			.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		End With
		
		If bTrosIliProiz = "T" Then
			With cmdPrezmOdNarac
				' At y 170 this button sits 5 pixels below the 35-high button at y 130.
				.Location = New System.Drawing.Point(628, 170)
				.Size = New System.Drawing.Size(120, 35)

                .Text = resTek.GetStrRob("cmd-od-profra")
				.TabStop = False
				.BackColor = System.Drawing.Color.FromArgb(189, 189, 214)
				.FlatStyle = System.Windows.Forms.FlatStyle.Popup
				.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
			End With
			Me.Controls.Add(cmdPrezmOdNarac)
		End If
		
	End Sub
	
End Class
