' Lays out and resets a document-entry form derived from MaskOpst. DrugoLoad widens the form and
' loads its background image. It configures the cmdXML button on MojTabKoord, fills grd_Data from
' an XML file, and restyles the direct children of the two main tabs. It then hides some labels
' and moves the fields into place, using both fixed coordinates and offsets from the designer
' positions. OdPocetok clears the two remembered bank values and both bank lists, resets MoiDozn,
' runs MoiDozn_DodeliOdObj and returns focus to txtBrDozn.
Partial Public Class MaskDoznakiTX
    Inherits MaskOpst

    ''' <summary>
    ''' Many positions are increments (+= or -=) on designer values, so running this twice would
    ''' shift those controls again; later controls copy positions from earlier ones, so the order of
    ''' steps matters.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.Width = 1100
        Me.MaximizeBox = False
        Me.ActiveControl = txtBrDozn

        ' PatekaExe is concatenated directly with the file name, so it must end with a path
        ' separator; Image.FromFile throws if the file is missing.
        MojTabOsn.BackgroundImage = Image.FromFile(PatekaExe & "Obr600a.jpg")
        grd_Data.Width = 600
        grd_Data.Height = 200
        'P-zapisi za koord
        With cmdXML
            .Text = resTek.GetStrRob("p-zap_koord")
            .TabIndex = 102
            .BackColor = Color.FromArgb(189, 189, 214)
            .FlatStyle = FlatStyle.Popup
            .Image = Image.FromFile(PatekaExe & "67.ico")
            .Top = 210
            .Left = 10
            .Height = 40
            .Width = 80
            .ImageAlign = ContentAlignment.BottomRight
            .TextAlign = ContentAlignment.BottomLeft
            ' The bottom-left anchor keeps the button at that distance from the bottom edge of its
            ' tab when the tab is resized.
            .Anchor = AnchorStyles.Left Or AnchorStyles.Bottom
        End With
        Me.MojTabKoord.Controls.Add(cmdXML)

        ' Runs after the grid has been sized to 600 by 200.
        PodigniXML("Doznaki.xml", grd_Data)

        ' Only direct children of the tab are visited, so controls nested inside group boxes keep
        ' their designer styling; the same loop is repeated for MojTabPrv below.
        Dim kont As Control
        For Each kont In MojTabOsn.Controls
            If TypeOf kont Is OpstTextBox Then
                With CType(kont, OpstTextBox)
                    .BorderStyle = BorderStyle.FixedSingle
                    .Font = New Font(fontTekNum, 9)
                End With
            ElseIf TypeOf kont Is GroupBox Then
                With CType(kont, GroupBox)
                    .BackColor = Color.Transparent
                End With
            ElseIf TypeOf kont Is OpstTextMultBox Then
                With CType(kont, OpstTextMultBox)
                    .BorderStyle = BorderStyle.FixedSingle
                    .Font = New Font(fontTekNum, 8)
                End With
            ElseIf TypeOf kont Is DatumTextBox Then
                'DO NOTHING
            End If
        Next

        For Each kont In MojTabPrv.Controls
            If TypeOf kont Is OpstTextBox Then
                With CType(kont, OpstTextBox)
                    .BorderStyle = BorderStyle.FixedSingle
                    .Font = New Font(fontTekNum, 9)
                End With
            ElseIf TypeOf kont Is GroupBox Then
                With CType(kont, GroupBox)
                    .BackColor = Color.Transparent
                End With
            ElseIf TypeOf kont Is OpstTextMultBox Then
                With CType(kont, OpstTextMultBox)
                    .BorderStyle = BorderStyle.FixedSingle
                    .Font = New Font(fontTekNum, 8)
                End With
            ElseIf TypeOf kont Is DatumTextBox Then
                'DO NOTHING
            End If
        Next

        lblSifra.Visible = False
        lblKom.Visible = False
        With lblImeKom
            .Font = New Font(fontTekNum, 9)
            .Height += 100
        End With
        lblKom2.Visible = False
        With lblImeKom2
            .Font = New Font(fontTekNum, 9)
            .Height += 30
        End With
        lblNalOpis.Visible = False
        lblNacPlak.Visible = False
        lblVoKorist.Visible = False
        lblKojaBanka.Visible = False
        lblVal.Visible = False
        lblStavki.Visible = False

        With txtBrDozn
            .Left += 80
        End With
        ' txtKom takes the row of txtBrDozn after txtBrDozn has moved 80 pixels right.
        txtKom.Top = txtBrDozn.Top
        With txtKom
            .Left -= 75
        End With
        txtKom2.Top = txtKom.Top
        txtKom2.Left = 405
        With lblImeKom
            .Top -= 15
        End With
        ' This must come after the 75-pixel shift of txtKom, because lblImeKom copies the new
        ' Left.
        lblImeKom.Left = txtKom.Left

        lblMatBr.Top = 110
        lblMatBr.Left = lblImeKom.Left
        lblImeKom2.Top = lblImeKom.Top
        lblImeKom2.Left = txtKom2.Left
        lblMatBr2.Top = 70
        lblMatBr2.Left = lblImeKom2.Left
        lblMatBr.BackColor = Color.Transparent
        lblMatBr2.BackColor = Color.Transparent

        ' txtNacPlak sits 10 pixels above lblMatBr (110 - 10 = 100), and txtNacSif sits 10 above
        ' lblMatBr2 (70 - 10 = 60).
        txtNacPlak.Top = lblMatBr.Top - 10
        txtNacPlak.Left = 215
        txtNacSif.Top = lblMatBr2.Top - 10
        txtNacSif.Left = 215 + 280

        txtNalOpis.Left = 215 + 345
        txtNalOpis.Top = 20
        txtNalBroj.Top = lblMatBr.Top - 10
        ' With txtNacSif at 495, txtNalBroj lands at 475.
        txtNalBroj.Left = txtNacSif.Left - 20

        txtVoKorist.Top = 130
        txtVoKorist.Left = lblImeKom.Left + 5
        txtVoKorist.Height += 20
        txtVoKoristSif.Top = 159
        txtVoKoristSif.Left = 215 + 330

        txtKojaBanka.Top = 195
        txtKojaBanka.Left = 90
        txtKojaBankaSif.Top = 195
        txtKojaBankaSif.Left = 215 + 260

        txtVal.Top = 237
        txtVal.Left = 105

        lblImeVal.Top = 240
        lblImeVal.Left -= 5
        lblImeVal.Font = New Font(fontTekNum, 9)
        txtDatVal.Top = 237
        txtDatVal.Left = 503
        chPecDatVal.Top = txtDatVal.Top + 5
        chPecDatVal.Left = txtDatVal.Left - 15
        chPecDatVal.BackColor = Color.Transparent
        chPecDatVal.Checked = True


        ' Five rows of basis lines are placed at tops 337, 363, 390, 418 and 446. Each column
        ' shares one Left value (45, 102, 153), and the txtIzn fields keep their designer Left.
        txtSifOsn1.Top = 337
        txtBrOsn1.Top = 337
        txtOpisTr1.Top = 337
        txtIzn1.Top = 337
        With lblIznos
            .Top = 237
            .Left = 345 - 5
        End With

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
        ' Depends on txtIzn5 keeping its designer Left, since the label is placed 20 pixels before
        ' it.
        lblIznos2.Left = txtIzn5.Left - 20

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
        lblIznos2.Font = New Font("Tahoma", 9, FontStyle.Bold)
        lblImeVal.BackColor = Color.Transparent

        MojTabCel.Top = 0

        MojTabOsn.Text = " 1450"
        MojTabPrv.Text = " 1451"

        chKir.Text = UCase(resTek.GetStrRob("kirilica"))
        ' The position follows the form width set at the start: for a checkbox 80 wide, Left =
        ' 1100 - 80 - 220 = 800.
        chKir.Location = New Point(Me.Width - chKir.Width - 220, 5)
        chKir.Visible = True

        ' Both bank lists take chKir's column, and their labels sit 160 pixels to the left of it
        ' and on the same rows.
        lstBan.Left = chKir.Left
        lstBan.Top -= 30
        lstPBan.Left = chKir.Left
        lstPBan.Top -= 60

        lblSifra_Ban.Left = chKir.Left - 160
        lblPSifra_Ban.Left = chKir.Left - 160

        lblSifra_Ban.Top = lstBan.Top
        lblPSifra_Ban.Top = lstPBan.Top

        lblTrosNaBanki.Visible = False
        ' The three checkboxes form one row, with K 163 and P 320 pixels to the right of N.
        chTrosNaBankiN.Top += 25
        chTrosNaBankiN.Left += 5
        chTrosNaBankiK.Left = chTrosNaBankiN.Left + 163
        chTrosNaBankiK.Top = chTrosNaBankiN.Top
        chTrosNaBankiP.Left = chTrosNaBankiN.Left + 320
        chTrosNaBankiP.Top = chTrosNaBankiN.Top

        ' txtMesto1450 shares the row of the checkboxes and the column of lstBan.
        txtMesto1450.Top = chTrosNaBankiN.Top
        lblMesto1450.Top = txtMesto1450.Top
        lblMesto1450.Left = chKir.Left - 160
        txtMesto1450.Left = lstBan.Left

    End Sub


    ''' <summary>
    ''' Both bank memory strings and both lists are cleared before MoiDozn is reset.
    ''' MoiDozn_DodeliOdObj runs only after Odnovo, so it works from the freshly reset MoiDozn.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        bBeseBan = ""
        bPBeseBan = ""
        lstBan.BrisiCelaLista()
        lstPBan.BrisiCelaLista()

        MoiDozn.Odnovo()
        MoiDozn_DodeliOdObj()
        ' Focus is moved only when txtBrDozn can actually receive it.
        If txtBrDozn.Visible And txtBrDozn.Enabled Then Me.ActiveControl = txtBrDozn

    End Sub

End Class
