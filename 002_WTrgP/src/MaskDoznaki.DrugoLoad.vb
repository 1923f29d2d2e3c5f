' Lays out the transfer-order form when it loads. It sets the focus and tab backgrounds, builds
' the XML button on the coordinates tab, fills the grid from an XML file, and restyles the text
' and group boxes on the two working tabs. It then moves, sizes and captions the controls on both
' tabs. The layout changes when DoznSlob is "D": name, address and IBAN boxes are stacked under
' the code boxes, and several labels give way to text boxes. Many positions are computed from
' controls that were already moved, so statement order matters. Last, a 300 ms timer is started
' when DoznPreProces is "D".
Partial Public Class MaskDoznaki
    Inherits WTrgP.MaskOpst

    ''' <summary>
    ''' Many statements below shift controls with += or -= from their current place, so the method
    ''' assumes it runs once on the designer layout; a second run would shift those controls again.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtBrDozn 'setiraj go fokusot
        ' The file name is joined straight onto PatekaExe, so PatekaExe must end with a path
        ' separator. Image.FromFile throws if the file is missing and keeps the file open while
        ' the image is in use.
        MojTabOsn.BackgroundImage = Image.FromFile(PatekaExe & "Obr600a.jpg") 'ja setiram pozadinskata slika
        MojTabPrv.BackgroundImage = Image.FromFile(PatekaExe & "1451a.jpg") 'ja setiram pozadinskata slika
        grd_Data.Width = 600
        grd_Data.Height = 200

        '*************************************
        '****** Iscrtuvanje na CMDXML ********
        '*************************************
        With cmdXML
            .Text = resTek.GetStrRob("p-zap_koord")
            .TabIndex = 102 'bidejki kopcinja pristapi ako se stisne koo bil P1-P6
            .BackColor = Color.FromArgb(189, 189, 214)
            .FlatStyle = FlatStyle.Popup
            ' The icon is read from the same folder as the background images, with the same need
            ' for the file to exist.
            .Image = Image.FromFile(PatekaExe & "67.ico")
            .Top = 210
            .Left = 10
            .Height = 40
            .Width = 80
            .ImageAlign = ContentAlignment.BottomRight
            .TextAlign = ContentAlignment.BottomLeft
            ' The bottom-left anchor keeps the button at a fixed distance from the tab's bottom
            ' and left edges when the tab is resized.
            .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        End With
        '*************** Zavrseno ************

        MojTabKoord.Controls.Add(cmdXML)
        ' The button is added to the coordinates tab first, and then grd_Data, already sized 600
        ' by 200, is filled from "Doznaki.xml".
        PodigniXML("Doznaki.xml", grd_Data)

        '****Gi proveruvam site polinja na radna 1 i im go setiram vidot
        Dim ctlControl As Windows.Forms.Control
        ' Only direct children of the tab are visited, so text boxes placed inside group boxes
        ' keep their designer look. Each match gets its own new Font object.
        For Each ctlControl In MojTabOsn.Controls
            If TypeOf ctlControl Is WTrgP.OpstTextBox Then
                Dim TextBoks As WTrgP.OpstTextBox
                TextBoks = ctlControl
                TextBoks.BorderStyle = BorderStyle.FixedSingle
                TextBoks.Font = New Font(fontTekNum, 9)
            ElseIf TypeOf ctlControl Is GroupBox Then
                Dim GroupBoks As GroupBox
                GroupBoks = ctlControl
                ' A transparent group box lets the tab's background image show through it.
                GroupBoks.BackColor = Color.Transparent
            ElseIf TypeOf ctlControl Is WTrgP.OpstTextMultBox Then
                Dim MulBoks As WTrgP.OpstTextMultBox
                MulBoks = ctlControl
                MulBoks.BorderStyle = BorderStyle.FixedSingle
                MulBoks.Font = New Font(fontTekNum, 8)
            ElseIf TypeOf ctlControl Is WTrgP.DatumTextBox Then
                'ja napuknuvam ovaa funkcija za ovaa maska gore ne go slucuva setiranjeto na font-ot
            End If
        Next

        '****Gi proveruvam site polinja na radna 2 i im go setiram vidot
        For Each ctlControl In MojTabPrv.Controls
            ' The second tab follows the same rules as the first, with 9-point single text boxes
            ' and 8-point multi-line boxes.
            If TypeOf ctlControl Is WTrgP.OpstTextBox Then
                Dim TextBoks As WTrgP.OpstTextBox
                TextBoks = ctlControl
                TextBoks.BorderStyle = BorderStyle.FixedSingle
                TextBoks.Font = New Font(fontTekNum, 9)
            ElseIf TypeOf ctlControl Is GroupBox Then
                Dim GroupBoks As GroupBox
                GroupBoks = ctlControl
                GroupBoks.BackColor = Color.Transparent
            ElseIf TypeOf ctlControl Is WTrgP.OpstTextMultBox Then
                Dim MulBoks As WTrgP.OpstTextMultBox
                MulBoks = ctlControl
                MulBoks.BorderStyle = BorderStyle.FixedSingle
                MulBoks.Font = New Font(fontTekNum, 8)
            ElseIf TypeOf ctlControl Is WTrgP.DatumTextBox Then
                'ja napuknuvam ovaa funkcija za ovaa maska gore ne go slucuva setiranjeto na font-ot
            End If
        Next

        '*** Pozicionirani glavniox elementi
        txtVoKoristSif.MaxLength = 3

        ' These captions are hidden because the printed form layout carries the labels; the
        ' matching text boxes are placed directly below.
        lblSifra.Visible = False
        lblKom.Visible = False
        lblImeKom.Font = New Font(fontTekNum, 9)

        ' lblImeKom grows by 100 pixels and lblImeKom2 by 30 pixels, so that longer multi-line
        ' names stay visible.
        lblImeKom.Height += 100
        lblKom2.Visible = False
        lblImeKom2.Font = New Font(fontTekNum, 9)

        lblImeKom2.Height += 30
        lblNalOpis.Visible = False
        lblNacPlak.Visible = False
        lblVoKorist.Visible = False
        lblKojaBanka.Visible = False
        lblKup.Visible = False
        lblVal.Visible = False
        lblStavki.Visible = False

        'Setiranje na koordinatite na objektite dali e Dozn ili SLOb

        '*** Pozicionirani glavni elementi
        txtBrDozn.Left += 80 ' istata letvica za site da ide pocetok

        'ja predviduvam x kordinata
        txtVoKoristSif.Top = 159 ' vo primer koga imam prv nalogoprimac 
        ' These are defaults; the "D" branch later moves txtVoKoristSif to the buyer's IBAN row
        ' and txtKojaBankaSif to the bank address row.
        txtVoKoristSif.Left = 545

        txtKojaBanka.Top = 195
        txtKojaBanka.Left = 90

        txtKojaBankaSif.Top = 195
        txtKojaBankaSif.Left = 475

        txtKom2.Left = 405

        ' "D" layout, traced with txtKom at Left 300 and Width 60. txtKom moves to 300 - (75 + 60
        ' + 5) = 160. txtBrDozn then sits just left of it with a 2-pixel gap, which overrides the
        ' +80 shift above. txtIme1Nalog starts at 160 + 60 + 5 = 225.
        If DoznSlob = "D" Then

            txtKom.Top = 1
            txtKom.Left -= (75 + txtKom.Width + 5)

            txtBrDozn.Top = 1
            txtBrDozn.Left = txtKom.Left - txtBrDozn.Width - 2

            txtIme1Nalog.Top = txtKom.Top
            txtIme1Nalog.Left = txtKom.Left + txtKom.Width + 5

            lblImeKom.Visible = False
            ' The address and IBAN boxes are stacked edge to edge: each Top is the previous box's
            ' Top plus its Height, with no gap.
            txtAdr1Nalog.Top = txtIme1Nalog.Top + txtIme1Nalog.Height
            txtAdr1Nalog.Left = txtIme1Nalog.Left

            txtAdr2Nalog.Top = txtAdr1Nalog.Top + txtAdr1Nalog.Height
            txtAdr2Nalog.Left = txtIme1Nalog.Left

            txtIBan1Nalog.Top = txtAdr2Nalog.Top + txtAdr2Nalog.Height
            txtIBan1Nalog.Left = txtIme1Nalog.Left

            txtKom2.Top = 1

            ' x keeps the left edge of 405 set earlier. txtKom2 moves left by its own width, so
            ' its right edge lands on 405, and then narrows by 3. For example, a width of 60 gives
            ' Left 345 and Width 57, ending at 402, and the bank name and address boxes start at
            ' 405.
            Dim x As Integer = txtKom2.Left
            txtKom2.Left -= txtKom2.Width
            txtKom2.Width -= 3

            txtIme1Banka.Top = txtKom2.Top
            txtIme1Banka.Left = x
            lblImeKom2.Visible = False

            txtAdr1Banka.Top = txtIme1Banka.Top + txtIme1Banka.Height
            txtAdr1Banka.Left = x
            txtAdr2Banka.Top = txtAdr1Banka.Top + txtAdr1Banka.Height
            txtAdr2Banka.Left = x

            '***********

            txtIme1Kup.Top = 123
            ' The buyer block shares the ordering party's left edge, computed in the first lines
            ' of this branch.
            txtIme1Kup.Left = txtIme1Nalog.Left

            txtAdr1Kup.Top = txtIme1Kup.Top + txtIme1Kup.Height
            txtAdr1Kup.Left = txtIme1Nalog.Left

            txtIBan1Kup.Top = txtAdr1Kup.Top + txtAdr1Kup.Height
            txtIBan1Kup.Left = txtIme1Nalog.Left

            ' In the "D" layout the beneficiary code box moves from Top 159 to the buyer's IBAN
            ' row.
            txtVoKoristSif.Top = txtIBan1Kup.Top ' vo primer koga imam prv nalogoprimac i tekovna vokorist 
        Else
            ' In the other layout the codes stay in one row with the order number; txtKom moves 75
            ' left and txtKom2 takes the same Top.
            txtKom.Top = txtBrDozn.Top
            txtKom.Left -= 75
            '*********
            txtKom2.Top = txtKom.Top
        End If

        ' Both values are relative: the label rises 15 pixels and follows txtKom, whose Left
        ' differs between the two layouts.
        lblImeKom.Top -= 15
        lblImeKom.Left = txtKom.Left

        lblMatBr.Top = 110
        lblMatBr.Left = lblImeKom.Left
        ' With "D", the registration number is shown in a text box at Top 100 instead of through
        ' the label.
        If DoznSlob = "D" Then
            txtMatBrNalog.Top = 100
            txtMatBrNalog.Left = lblImeKom.Left + 50
            lblMatBr.Visible = False
        End If

        cmdPick.Top = 85
        ' cmdPick takes the order number box's current Left: the recomputed one in the "D" layout,
        ' otherwise the designer value plus 80.
        cmdPick.Left = txtBrDozn.Left

        lblImeKom2.Top = lblImeKom.Top
        lblImeKom2.Left = txtKom2.Left

        lblMatBr2.Left = lblImeKom2.Left

        lblMatBr.BackColor = Color.Transparent
        lblMatBr2.BackColor = Color.Transparent

        ' These are defaults that the "D" branch below overrides with Top 68, Left 510 and a width
        ' 20 pixels narrower.
        txtNacSif.Top = 60
        txtNacSif.Left = 490

        If DoznSlob = "D" Then
            txtMatBrBanka.Top = 68
            txtMatBrBanka.Left = lblImeKom2.Left + 45
            lblMatBr2.Visible = False

            txtNacSif.Top = 68
            txtNacSif.Left = 510
            txtNacSif.Width -= 20
        Else
            ' Only the other layout places lblMatBr2; with "D" it is hidden instead.
            lblMatBr2.Top = 70
        End If

        txtNacPlak.Top = 100
        txtNacPlak.Left = 215

        txtNalOpis.Left = 560
        If DoznSlob = "D" Then
            ' With "D", txtIme1Banka.Top was set to 1, so the order description goes on the top
            ' row.
            txtNalOpis.Top = txtIme1Banka.Top
        Else
            txtNalOpis.Top = 20
        End If

        txtNalBroj.Top = 100
        ' The value is computed after the branch, so it is 490 with "D" (510 - 20) and 470
        ' otherwise (490 - 20).
        txtNalBroj.Left = txtNacSif.Left - 20

        txtKup.Top = 152
        ' txtKup follows txtKom's final Left, so its place depends on the layout branch.
        txtKup.Left = txtKom.Left

        lblImeKup.Visible = False

        '************

        txtVoKorist.Top = 130
        txtVoKorist.Left = lblImeKom.Left + 5
        ' The beneficiary box is placed 5 pixels right of the label column and made 36 pixels
        ' taller.
        txtVoKorist.Height += 36

        If DoznSlob = "D" Then
            txtIme1KBanka.Left = txtIme1Nalog.Left
            ' The buyer's bank goes 2 pixels under the buyer's IBAN line, and its code box moves
            ' onto that bank's address row.
            txtIme1KBanka.Top = txtIBan1Kup.Top + txtIBan1Kup.Height + 2
            txtAdr1KBanka.Left = txtIme1KBanka.Left
            txtAdr1KBanka.Top = txtIme1KBanka.Top + txtIme1KBanka.Height

            txtKojaBankaSif.Top = txtAdr1KBanka.Top
        End If

        txtVal.Top = 237
        txtVal.Left = 105

        lblImeVal.Top = 240
        lblImeVal.Left -= 5
        lblImeVal.Font = New Font(fontTekNum, 9)
        txtDatVal.Top = 237
        txtDatVal.Left = 503
        ' The check box sits 5 pixels lower and 15 pixels left of the value date and starts
        ' checked.
        chPecDatVal.Top = txtDatVal.Top + 5
        chPecDatVal.Left = txtDatVal.Left - 15
        chPecDatVal.BackColor = Color.Transparent
        chPecDatVal.Checked = True

        ' There are five detail rows, at Tops 337, 363, 390, 418 and 446. The code, number and
        ' description columns get fixed Lefts further down, while the amount boxes keep their
        ' designer Left.
        txtSifOsn1.Top = 337
        txtBrOsn1.Top = 337
        txtOpisTr1.Top = 337
        txtIzn1.Top = 337

        lblIznos.Top = 237
        lblIznos.Left = 340

        txtSifOsn2.Top = 363
        txtBrOsn2.Top = 363
        txtOpisTr2.Top = 363
        txtIzn2.Top = 363

        txtSifOsn3.Top = 390
        txtBrOsn3.Top = 390
        txtOpisTr3.Top = 390
        txtIzn3.Top = 390

        txtSifOsn4.Top = 418
        txtBrOsn4.Top = 418
        txtOpisTr4.Top = 418
        txtIzn4.Top = 418

        txtSifOsn5.Top = 446
        txtBrOsn5.Top = 446
        txtOpisTr5.Top = 446
        txtIzn5.Top = 446

        lblIznos2.Top = 480
        ' The lower total label is aligned 20 pixels left of the fifth amount box.
        lblIznos2.Left = txtIzn5.Left - 20

        If DoznSlob = "D" Then
            ' With "D", the place and date of printing share the row of the lower total, and the
            ' date starts 4 pixels after the place box.
            txtMestoPec.Top = lblIznos2.Top
            txtMestoPec.Left = 40
            txtDatumPec.Top = txtMestoPec.Top
            txtDatumPec.Left = txtMestoPec.Left + txtMestoPec.Width + 4
        End If

        txtBrOsn1.Left = 102
        txtBrOsn2.Left = 102
        txtBrOsn3.Left = 102
        txtBrOsn4.Left = 102
        txtBrOsn5.Left = 102

        txtSifOsn1.Left = 45
        txtSifOsn2.Left = 45
        txtSifOsn3.Left = 45
        txtSifOsn4.Left = 45
        txtSifOsn5.Left = 45

        txtOpisTr1.Left = 153
        txtOpisTr2.Left = 153
        txtOpisTr3.Left = 153
        txtOpisTr4.Left = 153
        txtOpisTr5.Left = 153

        txtZabeleska.Left = 30
        txtZabeleska.Top = 475
        txtZabeleska.Height += 10

        lblIznos.BackColor = Color.Transparent
        lblIznos2.BackColor = Color.Transparent
        lblIznos2.TextAlign = ContentAlignment.MiddleRight
        ' This label uses a fixed bold Tahoma font instead of fontTekNum.
        lblIznos2.Font = New Font("Tahoma", 9, FontStyle.Bold)

        lblImeVal.BackColor = Color.Transparent

        '*** Zavrseno premestuvanje

        '****************************************************
        '*** Radna Tabela 2-Premestuvanje na objektite *****
        '****************************************************

        With grboxSoSto
            ' AddRange moves these buttons into the group box. Option buttons are exclusive only
            ' within their own container, so each group holds one choice, and their later
            ' coordinates are relative to the box.
            .Controls.AddRange(New Windows.Forms.Control() {optPosta, optTel, optAviza})
        End With

        With grboxDS
            .Controls.AddRange(New Windows.Forms.Control() {optDSDozv, optDSNedozv})
        End With

        With grboxPR
            .Controls.AddRange(New Windows.Forms.Control() {optPRDozv, optPRNedozv})
        End With

        With grboxNacPlak
            .Controls.AddRange(New Windows.Forms.Control() {optPoVid, optSoAkc, optSoNeg, optOdloz})
        End With

        With grboxPTS
            .Controls.AddRange(New Windows.Forms.Control() {optNal, optKor})
        End With

        With grboxAkr
            ' These are check boxes, so the letter-of-credit flags in this group are not
            ' exclusive.
            .Controls.AddRange(New Windows.Forms.Control() {chOtp, chNeOtp, chKonf, chNeKonf, chPren, chNePren})
        End With

        '*** Pozicionirani glavni elementi
        'Poz/Ban
        txtPodFirma.Top = 16
        txtPodFirma.Left = 70
        txtPodFirma.Font = New Font(fontTekNum, 8)
        txtMesto.Top = 39
        txtDatum.Top = txtMesto.Top
        txtBrAkr.Top = txtMesto.Top
        txtBrAkr.Left = 435

        txtMesto.Left = txtPodFirma.Left
        txtDatum.Left = 215
        txtDatum.Font = New Font(fontTekNum, 8)


        txtDatRokDo.Left = txtDatum.Left
        txtDatRokDo.Top = 65
        txtDatRokDo.Font = New Font(fontTekNum, 8)
        txtVo.Top = 65
        txtVo.Left = 435

        '*** Pozicionirani nasledeni elementi
        grboxAkr.Top = 100
        ' grboxAkr's final width is reused by grboxSoSto, grboxDS, grboxPR and grboxPTS, so it
        ' must be set before them.
        grboxAkr.Left = 26
        grboxAkr.Height = 90
        grboxAkr.Width += 47
        grboxAkr.Text = modPrv.resTek.GetStrRob("p-akreditiv")

        ' grboxSoSto is stacked directly under grboxAkr, which starts at Top 100 with Height 90,
        ' so it starts at Top 190.
        grboxSoSto.Top = grboxAkr.Top + grboxAkr.Height
        grboxSoSto.Left = grboxAkr.Left
        grboxSoSto.Height = 30
        grboxSoSto.Width = grboxAkr.Width

        ' These are relative shifts from designer positions; txtImeKor then copies txtStrBanka's
        ' new Left.
        txtStrBanka.Top -= 10
        txtStrBanka.Left += 95
        txtStrBanka.Height += 15
        txtImeKor.Left = txtStrBanka.Left
        txtImeKor.Top += 10
        txtImeKor.Height += 15
        txtMestoTov.Left = 107
        txtNajkasnoDo.Left = 26
        txtPrevozDo.Left = txtMestoTov.Left
        txtMestoTov.Top += 15
        txtNajkasnoDo.Top -= 3
        txtNajkasnoDo.Font = New Font(fontTekNum, 8)
        txtPrevozDo.Top -= 25

        ' grboxDS is placed 32 pixels below txtPrevozDo, after that box has moved up 25 pixels.
        grboxDS.Top = txtPrevozDo.Top + 32
        grboxDS.Left = 26
        grboxDS.Height = 25
        grboxDS.Width = grboxAkr.Width

        grboxPR.Top = grboxDS.Top
        grboxPR.Left = txtImeKor.Left
        grboxPR.Height = 25
        grboxPR.Width = grboxAkr.Width

        txtPrezDok.Left = grboxAkr.Left
        txtPrezDok.Top += 28
        txtStrJaz.Left = grboxAkr.Left
        txtStrJaz.Top += 48
        txtPrezDok.Height += 15
        txtStrJaz.Height += 15
        ' FOB sits 15 pixels above txtStrJaz after its shift, CF 17 below FOB, and CIF 20 below
        ' CF. CIF reuses FOB's Left of 455, and CF goes to 528.
        txtFOB.Top = txtStrJaz.Top - 15
        txtCF.Top = txtFOB.Top + 17
        txtCIF.Top = txtCF.Top + 20
        txtFOB.Left = 455
        txtCF.Left = 528
        txtCIF.Left = txtFOB.Left
        txtFOB.Font = New Font(fontTekNum, 8)
        txtCF.Font = New Font(fontTekNum, 8)
        txtCIF.Font = New Font(fontTekNum, 8)

        txtRok.Top -= 68
        txtRok.Left += 45
        ' grboxPTS follows txtRok, 23 pixels below it after its 68-pixel rise, and 40 pixels right
        ' of txtStrBanka.
        grboxPTS.Top = txtRok.Top + 23
        grboxPTS.Left = txtStrBanka.Left + 40

        grboxPTS.Height = 25
        grboxPTS.Width = grboxAkr.Width

        ' The payment method group sits 20 pixels under grboxDS and is 420 pixels wide, enough for
        ' four options.
        grboxNacPlak.Top = grboxDS.Top + 20
        grboxNacPlak.Left = 175
        grboxNacPlak.Height = 25
        grboxNacPlak.Width = 420


        txtPosZabel.Left = grboxAkr.Left
        txtPosZabel.Top = 520
        txtPosZabel.Height += 15

        lblU.BackColor = Color.Transparent

        ' The check boxes inside grboxAkr form two columns. The chNeOtp column holds chPren and
        ' chNePren, and the chOtp column, shifted 130 pixels, holds chKonf and chNeKonf.
        chNeOtp.Top += 10
        chNeOtp.Left += 10
        chNeOtp.Text = modPrv.resTek.GetStrRob("p-neotp")
        chPren.Left = chNeOtp.Left
        chPren.Text = modPrv.resTek.GetStrRob("p-pren")
        chNePren.Left = chNeOtp.Left
        chNePren.Text = modPrv.resTek.GetStrRob("p-nepren")

        chOtp.Top = chNeOtp.Top
        chOtp.Left += 130
        chOtp.Text = modPrv.resTek.GetStrRob("p-otp")
        chKonf.Left = chOtp.Left
        chKonf.Text = modPrv.resTek.GetStrRob("p-konf")
        chNeKonf.Left = chOtp.Left
        chNeKonf.Text = modPrv.resTek.GetStrRob("p-nekonf")

        ' The rows are offset by 35 and 60 pixels from the designer Tops, and the second column
        ' copies each row's Top.
        chPren.Top += 35
        chKonf.Top = chPren.Top
        chNePren.Top += 60
        chNeKonf.Top = chNePren.Top
        chNeKonf.Width += 10 'za da go dobie so "pred" pred da go napise tekstot

        optDSDozv.Top += 2
        Dim celTekst As String
        ' optPRDozv shows the same resource text without its last character. A 6-character text
        ' gives its first 5. The resource text needs at least one character, because Mid with a
        ' negative length raises an ArgumentException.
        celTekst = modPrv.resTek.GetStrRob("p-dozv")
        optDSDozv.Text = modPrv.resTek.GetStrRob("p-dozv")
        optPRDozv.Text = Mid(celTekst, 1, Len(celTekst) - 1)

        optDSNedozv.Top += 2
        ' optPRNedozv uses the same trimming on the "p-nedozv" text.
        celTekst = modPrv.resTek.GetStrRob("p-nedozv")
        optDSNedozv.Text = modPrv.resTek.GetStrRob("p-nedozv")
        optPRNedozv.Text = Mid(celTekst, 1, Len(celTekst) - 1)
        optDSDozv.Left += 5
        ' Inside each group the second option sits 125 pixels to the right of the first, after
        ' both shifts.
        optDSNedozv.Left += 130

        optPosta.Top += 2
        optPosta.Text = modPrv.resTek.GetStrRob("m-posta")
        optTel.Top = optPosta.Top
        optTel.Text = modPrv.resTek.GetStrRob("p-telefon")
        optAviza.Top = optPosta.Top
        optAviza.Text = modPrv.resTek.GetStrRob("p-aviza")
        optPosta.Left += 5
        ' Each option is 80 pixels wide, and the Lefts 90 and 175 are 85 pixels apart, which
        ' leaves a 5-pixel gap.
        optTel.Left = 90
        optAviza.Left = 175
        optTel.Width = 80
        optPosta.Width = optTel.Width
        optAviza.Width = optTel.Width


        optPRDozv.Top += 2
        optPRNedozv.Top += 2
        optPRDozv.Left += 5
        optPRNedozv.Left += 130

        optPoVid.Top += 2
        optPoVid.Text = modPrv.resTek.GetStrRob("p-povid")
        optSoAkc.Top = optPoVid.Top
        optSoAkc.Text = modPrv.resTek.GetStrRob("p-soakc")
        optSoNeg.Top = optPoVid.Top
        optSoNeg.Width += 10
        optSoNeg.Text = modPrv.resTek.GetStrRob("p-soneg")
        optOdloz.Top = optPoVid.Top
        optOdloz.Text = modPrv.resTek.GetStrRob("p-odloz")
        optPoVid.Left += 2
        ' The four payment options sit at fixed Lefts inside grboxNacPlak, with optSoNeg widened
        ' by 10 for its caption.
        optSoAkc.Left = 115
        optSoNeg.Left = 220
        optOdloz.Left = 340

        optNal.Top += 2
        optKor.Top = optNal.Top
        optNal.Left += 5
        optKor.Left += 135
        optNal.Text = modPrv.resTek.GetStrRob("p-nalogodavac")
        optKor.Text = modPrv.resTek.GetStrRob("p-korisnik")

        lblIznos3.Top = txtNajkasnoDo.Top - 0
        ' The amount label on the second tab lines up with txtNajkasnoDo's Top and sits 100 pixels
        ' right of txtImeKor. Its width comes from lblIznos2's width plus 50.
        lblIznos3.Left = txtImeKor.Left + 100
        lblIznos3.Font = New Font(fontTekNum, 10, FontStyle.Bold)
        lblIznos3.Width = lblIznos2.Width + 50
        lblIznos3.BackColor = Color.Transparent

        MojTabCel.Top = 0
        ' The tab captions are fixed form numbers, each with a leading space.
        MojTabOsn.Text = " 1450"
        MojTabPrv.Text = " 1451"

        '****** Dolna Kirilica - na 1451 *****
        chKir.Text = UCase(resTek.GetStrRob("kirilica"))
        ' The Cyrillic check box is right-aligned 5 pixels inside the form's current outer width
        ' and 5 pixels from the top.
        chKir.Location = New Point(Me.Width - chKir.Width - 5, 5)
        ' The check box is hidden only when DaliAvic is "D"; any other value shows it.
        If TekParam.DaliAvic = "D" Then
            chKir.Visible = False
        Else
            chKir.Visible = True
        End If

        lblTrosNaBanki.Visible = False
        chTrosNaBankiN.Left += 5
        ' The three bank-fee check boxes share one row, 163 and 320 pixels right of
        ' chTrosNaBankiN's shifted Left.
        chTrosNaBankiK.Left = chTrosNaBankiN.Left + 163
        chTrosNaBankiP.Left = chTrosNaBankiN.Left + 320
        If DoznSlob = "D" Then
            ' Only the "D" layout moves this row down to Top 530.
            chTrosNaBankiN.Top = 530
            chTrosNaBankiK.Top = chTrosNaBankiN.Top
            chTrosNaBankiP.Top = chTrosNaBankiN.Top
        End If

        ' With the maximize box off, the form cannot be maximized, which keeps the fixed pixel
        ' positions above as laid out.
        Me.MaximizeBox = False

        If DoznPreProces = "D" Then
            ' A new WinForms timer is stored in bTimer only when DoznPreProces is "D". Once
            ' enabled, it ticks every 300 milliseconds on the UI thread.
            bTimer = New System.Windows.Forms.Timer
            bTimer.Interval = 300
            bTimer.Enabled = True
        End If


    End Sub

End Class
