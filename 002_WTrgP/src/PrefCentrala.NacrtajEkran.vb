' Builds the layout of the PrefCentrala form in code: it sets the position, size, caption and font
' of each control, adds the controls to the form, and then fills in a few values at run time.
' Three fields change the layout. When PratiSoBrojDok equals "D", the document-number range fields
' are placed and added. When wZemiOdCen contains "I", the Grad/region group is placed and added.
' SamoZaDatum only picks the date caption. Below the options sit eight rows, each made of a
' caption, a bar control and two status labels, with the status ListView beneath them. The method
' ends by calling ZemiPostavenost, asking the wTrgSrv web service for a marker text, checking
' DaliArtPrati and giving focus to cmdPocni.
Partial Public Class PrefCentrala
    Inherits System.Windows.Forms.Form

    Private Sub NacrtajEkran()
        ' With KeyPreview on, the form's own key events fire before those of the focused control,
        ' so form-level key handling sees every keystroke first.
        Me.KeyPreview = True
        Me.BackColor = Color.WhiteSmoke

        cmdPocni.Location = New Point(5, 5)
        cmdPocni.Size = New Size(70, 40)
        cmdPocni.TabIndex = 1
        ' Captions come from resTek.GetStrRob, looked up by resource key. A few texts are fixed
        ' literals instead and do not go through that lookup: "Prima", the form title and the
        ' ListView column headers.
        cmdPocni.Text = resTek.GetStrRob("cmd-prenesi")

        chPratiDok.Location = New Point(80, 5)
        chPratiDok.Size = New Size(70, 10)
        chPratiDok.Text = resTek.GetStrRob("p-matdok")
        chPratiDok.BringToFront()

        chPratiNar.Location = New Point(80, 20)
        chPratiNar.Size = New Size(70, 10)
        chPratiNar.Text = resTek.GetStrRob("m-naracki")

        chPratiArt.Location = New Point(152, 5)
        chPratiArt.Size = New Size(70, 10)
        chPratiArt.Text = resTek.GetStrRob("meni-art")
        ' The Checked default set here is only a starting value. Near the end, a False result from
        ' DaliArtPrati unchecks and disables this box.
        chPratiArt.Checked = True

        chPratiKom.Location = New Point(152, 17)
        chPratiKom.Size = New Size(70, 10)
        chPratiKom.Text = resTek.GetStrRob("meni-komint")
        chPratiKom.Checked = True

        chPratiPodSifr.Location = New Point(152, 29)
        chPratiPodSifr.Size = New Size(120, 10)
        chPratiPodSifr.Text = resTek.GetStrRob("m-pomsifr")

        lblSifDok.Location = New Point(5, 50)
        lblSifDok.Size = New Size(32, 14)
        lblSifDok.Text = resTek.GetStrRob("m-tipdokskr")
        ' Fonts use the TekProm.fontTekNum family at explicit sizes: 8 for the small fields and 9
        ' for the date and day-count labels.
        lblSifDok.Font = New Font(TekProm.fontTekNum, 8)

        txtSifDok.Location = New Point(39, 50)
        txtSifDok.Size = New Size(20, 11)
        txtSifDok.Font = New Font(TekProm.fontTekNum, 8)

        lblImeDok.Location = New Point(60, 50)
        lblImeDok.Size = New Size(40, 14)
        lblImeDok.Font = New Font(TekProm.fontTekNum, 8)

        ' The document-number range fields get positions and captions only when PratiSoBrojDok is
        ' "D". The recipient fields are always placed.
        If PratiSoBrojDok = "D" Then
            lblBrDok.Location = New Point(5, 66)
            lblBrDok.Size = New Size(60, 14)
            lblBrDok.Font = New Font(TekProm.fontTekNum, 8)
            lblBrDok.Text = resTek.GetStrRob("m-brdok-kratok") + " " + resTek.GetStrRob("od") + "-" + resTek.GetStrRob("do")

            txtBrDokOd.Location = New Point(70, 66)
            txtBrDokOd.Size = New Size(40, 14)
            txtBrDokOd.Font = New Font(TekProm.fontTekNum, 8)

            txtBrDokDo.Location = New Point(118, 66)
            txtBrDokDo.Size = New Size(40, 14)
            txtBrDokDo.Font = New Font(TekProm.fontTekNum, 8)
        End If

        ' The recipient row shares y=66 with the optional document-number row. lblSifPrim starts
        ' at x=162, just past txtBrDokDo, which ends at 118+40=158, so the two rows sit side by
        ' side without overlapping.
        lblSifPrim.Location = New Point(162, 66)
        lblSifPrim.Size = New Size(37, 14)
        lblSifPrim.Text = "Prima"

        txtSifPrim.Location = New Point(205, 66)
        txtSifPrim.Size = New Size(30, 14)

        lblImePrim.Location = New Point(240, 66)
        lblImePrim.Size = New Size(50, 14)


        lblDatDo.Location = New Point(80, 43)
        lblDatDo.Size = New Size(48, 16)

        ' Both branches give txtDatDo the same place and size. SamoZaDatum equal to "D" only swaps
        ' the label caption key, using "za-dat" instead of "m-datdo".
        If SamoZaDatum = "D" Then
            lblDatDo.Text = resTek.GetStrRob("za-dat")
            lblDatDo.Font = New Font(TekProm.fontTekNum, 9)

            txtDatDo.Location = New Point(130, 43)
            txtDatDo.Size = New Size(60, 16)
        Else
            lblDatDo.Text = resTek.GetStrRob("m-datdo")
            lblDatDo.Font = New Font(TekProm.fontTekNum, 9)

            txtDatDo.Location = New Point(130, 43)
            txtDatDo.Size = New Size(60, 16)
        End If

        txtOznDrugObj.Location = New Point(195, 43)
        txtOznDrugObj.Size = New Size(15, 15)
        ' The text of this box is filled from the web service at the end of the method. With
        ' TabStop off, tabbing passes over it.
        txtOznDrugObj.TabStop = False

        cmdZemi.Location = New Point(280, 5)
        cmdZemi.Size = New Size(70, 40)
        cmdZemi.Text = resTek.GetStrRob("cmd-zemimatic")

        chFinDok.Location = New Point(360, 5)
        chFinDok.Size = New Size(50, 14)
        chFinDok.Text = resTek.GetStrRob("p-findok")

        chZemiNapl.Location = New Point(420, 20)
        chZemiNapl.Size = New Size(50, 14)
        chZemiNapl.Text = resTek.GetStrRob("p-upl")

        chZemiIOS.Location = New Point(420, 5)
        chZemiIOS.Size = New Size(50, 14)
        chZemiIOS.Text = resTek.GetStrRob("p-ios")

        chZemiArt.Checked = False

        chZemiArt.Location = New Point(360, 20)
        chZemiArt.Size = New Size(60, 14)
        chZemiArt.Text = resTek.GetStrRob("meni-art")
        chZemiArt.Checked = True

        chZemiKom.Location = New Point(360, 35)
        chZemiKom.Size = New Size(70, 14)
        chZemiKom.Text = resTek.GetStrRob("meni-komint")
        chZemiKom.Checked = True

        chZemiPodSifrArt.Location = New Point(360, 50)
        chZemiPodSifrArt.Size = New Size(110, 14)
        chZemiPodSifrArt.Text = resTek.GetStrRob("p-pod_art")

        chZemiPodSifrKom.Location = New Point(360, 65)
        chZemiPodSifrKom.Size = New Size(117, 14)
        chZemiPodSifrKom.Text = resTek.GetStrRob("p-pod_kom")

        chZemiZal.Location = New Point(360, 80)
        chZemiZal.Size = New Size(130, 14)
        chZemiZal.Text = resTek.GetStrRob("m-zemizal")

        lblBrDena.Location = New Point(281, 60)
        lblBrDena.Size = New Size(50, 26)
        lblBrDena.Text = resTek.GetStrRob("p-maticdena")
        lblBrDena.Font = New Font(TekProm.fontTekNum, 9)

        txtBrDena.Location = New Point(332, 60)
        txtBrDena.Size = New Size(15, 16)
        ' The day-count box takes at most three characters and starts at "3". For example, a user
        ' can type "120" but not "1200".
        txtBrDena.MaxLength = 3
        txtBrDena.Text = "3"

        If wZemiOdCen.IndexOf("I") > -1 Then
            lblSifGrad.Location = New Point(475, 5)
            lblSifGrad.Size = New Size(35, 14)
            lblSifGrad.Text = resTek.GetStrRob("p-grad")
            lblSifGrad.BringToFront()

            txtSifGrad.Location = New Point(510, 5)
            txtSifGrad.Size = New Size(27, 14)
            txtSifGrad.Text = ""

            lblImeGrad.Location = New Point(475, 22)
            lblImeGrad.Size = New Size(150, 14)
            lblImeGrad.Text = ""
            lblImeGrad.BringToFront()

            lblSifReg.Location = New Point(475, 42)
            lblSifReg.Size = New Size(35, 14)
            lblSifReg.Text = resTek.GetStrRob("m-region")
            lblSifReg.BringToFront()

            txtSifReg.Location = New Point(510, 42)
            txtSifReg.Size = New Size(27, 14)
            txtSifReg.Text = ""

            lblImeReg.Location = New Point(480, 60)
            lblImeReg.Size = New Size(150, 14)
            lblImeReg.Text = ""
            lblImeReg.BringToFront()
        End If

        cmdKraj.Location = New Point(490, 80)
        cmdKraj.Size = New Size(60, 25)
        cmdKraj.TabIndex = 1
        cmdKraj.Text = resTek.GetStrRob("cmd-kraj")

        ' TopCenter alignment centres status text across the 256-pixel width, between x=25 and
        ' x=281.
        With lblStatus
            .Location = New Point(25, 80)
            .Size = New Size(256, 18)
            .TextAlign = System.Drawing.ContentAlignment.TopCenter
        End With

        ' Each progress row follows the same grid. The caption sits at x=17, the bar at x=100 and
        ' 320 wide, a count label at x=430, and an AutoSize name label at x=480. The first five
        ' rows step down 16 pixels each, from y=100 to y=164.
        lblGr.Location = New Point(17, 100)
        lblGr.Size = New Size(80, 12)
        lblGr.Text = resTek.GetStrRob("Grupa") + "/" + resTek.GetStrRob("Podgrupa")

        stsGr.Cursor = Cursors.Default

        stsGr.Location = New Point(100, 100)
        stsGr.Size = New Size(320, 12)
        ' Step = 1 means each step call on the bar moves it forward by one unit.
        stsGr.Step = 1
        lblStsGr.Location = New Point(430, 100)
        lblStsGr.Size = New Size(40, 12)
        lblStsGr.Text = ""

        lblTekGr.Location = New Point(480, 100)
        lblTekGr.AutoSize = True
        lblTekGr.Text = ""

        lblDrZaArt.Location = New Point(17, 116)
        lblDrZaArt.Size = New Size(80, 12)
        lblDrZaArt.Text = resTek.GetStrRob("p-dr_podatArt")

        stsDrZaArt.Location = New Point(100, 116)
        stsDrZaArt.Size = New Size(320, 12)
        stsDrZaArt.Step = 1
        lblStsDok.Location = New Point(430, 116)
        lblStsDok.Size = New Size(40, 16)
        lblStsDok.Text = ""

        lblTekDok.Location = New Point(480, 116)
        lblTekDok.AutoSize = True
        lblTekDok.Text = ""

        lblKatArt.Location = New Point(17, 132)
        lblKatArt.Size = New Size(80, 12)
        lblKatArt.Text = resTek.GetStrRob("meni-art")

        stsKatArt.Location = New Point(100, 132)
        stsKatArt.Size = New Size(320, 12)
        stsKatArt.Step = 1
        lblStsArt.Location = New Point(430, 132)
        lblStsArt.Size = New Size(40, 12)
        lblStsArt.Text = ""

        lblTekArt.Location = New Point(480, 132)
        lblTekArt.AutoSize = True
        lblTekArt.Text = ""

        lblDrZaKom.Location = New Point(17, 148)
        lblDrZaKom.Size = New Size(80, 12)
        lblDrZaKom.Text = resTek.GetStrRob("p-dr_podatKom")

        stsDrZaKom.Location = New Point(100, 148)
        stsDrZaKom.Size = New Size(320, 12)
        stsDrZaKom.Step = 1
        lblstsDrZaKom.Location = New Point(430, 148)
        lblstsDrZaKom.Size = New Size(40, 16)
        lblstsDrZaKom.Text = ""

        lblTekRazl.Location = New Point(480, 148)
        lblTekRazl.AutoSize = True
        lblTekRazl.Text = ""

        lblKomint.Location = New Point(17, 164)
        lblKomint.Size = New Size(80, 12)
        lblKomint.Text = resTek.GetStrRob("meni-komint")

        stsKomint.Cursor = Cursors.Default

        stsKomint.Location = New Point(100, 164)
        stsKomint.Size = New Size(320, 12)
        stsKomint.Step = 1
        lblStsKom.Location = New Point(430, 164)
        lblStsKom.Size = New Size(40, 12)
        lblStsKom.Text = ""

        lblTekKom.Location = New Point(480, 164)
        lblTekKom.AutoSize = True
        lblTekKom.Text = ""

        ' The last three rows start at y=190, leaving a 26-pixel gap after the y=164 row instead
        ' of 16. They then continue at 16-pixel steps to y=222.
        lblNar.Location = New Point(17, 190)
        lblNar.Size = New Size(80, 12)
        lblNar.Text = resTek.GetStrRob("m-naracki")

        stsNar.Location = New Point(100, 190)
        stsNar.Size = New Size(320, 12)
        stsNar.Step = 1
        lblStsNar.Location = New Point(430, 190)
        lblStsNar.Size = New Size(40, 16)
        lblStsNar.Text = ""

        lblTekNar.Location = New Point(480, 190)
        lblTekNar.AutoSize = True
        lblTekNar.Text = ""

        lblZal.Location = New Point(17, 206)
        lblZal.Size = New Size(80, 12)
        lblZal.Text = resTek.GetStrRob("p-zaliha")

        stsZal.Location = New Point(100, 206)
        stsZal.Size = New Size(320, 12)
        stsZal.Step = 1
        lblStsZal.Location = New Point(430, 206)
        lblStsZal.Size = New Size(40, 16)
        lblStsZal.Text = ""

        lblTekZal.Location = New Point(480, 206)
        lblTekZal.AutoSize = True
        lblTekZal.Text = ""

        lblIOS.Location = New Point(17, 222)
        lblIOS.Size = New Size(80, 12)
        lblIOS.Text = resTek.GetStrRob("p-ios")

        stsIOS.Location = New Point(100, 222)
        stsIOS.Size = New Size(320, 12)
        stsIOS.Step = 1
        lblStsIOS.Location = New Point(430, 222)
        lblStsIOS.Size = New Size(40, 16)
        lblStsIOS.Text = ""

        lblTekIOS.Location = New Point(480, 222)
        lblTekIOS.AutoSize = True
        lblTekIOS.Text = ""

        ' The ListView and its seven column headers are created here, not elsewhere, so each run
        ' of this method assigns new instances to these fields before they are set up.
        lvwStatus = New ListView
        cRBr = New ColumnHeader
        SifOE = New ColumnHeader
        SifDok = New ColumnHeader
        BrDok = New ColumnHeader
        SifPrima = New ColumnHeader
        Status = New ColumnHeader
        Opis = New ColumnHeader
        lvwStatus.BorderStyle = BorderStyle.FixedSingle
        lvwStatus.Columns.AddRange(New ColumnHeader() {cRBr, SifOE, SifDok, BrDok, SifPrima, Status, Opis})
        lvwStatus.FullRowSelect = True
        lvwStatus.GridLines = True
        lvwStatus.HeaderStyle = ColumnHeaderStyle.Nonclickable
        lvwStatus.Location = New Point(17, 245)
        lvwStatus.MultiSelect = False
        lvwStatus.Name = "lvwStatus"
        lvwStatus.Size = New Size(500, 185)
        lvwStatus.View = View.Details
        ' The column widths add up to 40+40+60+70+60+40+390=700 pixels. That is wider than the
        ' 500-pixel list, so in Details view the Opis column runs past the visible edge and the
        ' list scrolls sideways.
        cRBr.Text = "R.Br."
        cRBr.Width = 40
        SifOE.Text = "OE"
        SifOE.Width = 40
        SifDok.Text = "Tip dok."
        SifDok.Width = 60
        BrDok.Text = "Br.dok."
        BrDok.Width = 70
        SifPrima.Text = "Prima"
        SifPrima.Width = 60
        Status.Text = "Sts"
        Status.Width = 40
        Opis.Text = "Opis"
        Opis.Width = 390

        ' At 570x470 the form leaves room for the list, whose right edge is at 17+500=517 and
        ' bottom at 245+185=430.
        Me.Size = New Size(570, 470)

        Me.Controls.AddRange(New Control() {cmdPocni, cmdKraj, cmdZemi, _
                                           lblStatus, lblStsGr, lblStsKom, lblStsArt, _
                                           lblStsDok, lblStsNar, lblstsDrZaKom, _
                                           lblGr, lblKomint, lblKatArt, lblDrZaArt, _
                                           lblNar, lblDrZaKom, _
                                           stsGr, stsKomint, stsKatArt, stsDrZaArt, stsNar, stsDrZaKom, _
                                           lblTekGr, lblTekKom, lblTekArt, lblTekDok, lblTekNar, lblTekRazl, _
                                           lblIOS, lblTekIOS, stsIOS, lblStsIOS, _
                                           lblDatDo, txtDatDo, lblBrDena, txtBrDena, chPratiDok, _
                                           chPratiNar, chPratiArt, chPratiKom, _
                                           chPratiPodSifr, lblSifDok, txtSifDok, lblImeDok, _
                                           lblSifPrim, txtSifPrim, lblImePrim, _
                                           chFinDok, _
                                           chZemiArt, chZemiKom, chZemiPodSifrArt, _
                                           chZemiPodSifrKom, chSamoOsnPod, _
                                           chZemiIOS, chZemiNapl, chZemiZal, lblStsZal, _
                                           lblZal, lblTekZal, stsZal, _
                                           lvwStatus, txtOznDrugObj})

        ' This uses the same test as the layout block above, so the Grad/region controls join the
        ' form only when they have also been given positions and captions.
        If wZemiOdCen.IndexOf("I") > -1 Then
            Me.Controls.AddRange(New Control() {lblSifGrad, txtSifGrad, lblImeGrad, _
                                                lblSifReg, txtSifReg, lblImeReg})
        End If

        ' This matches the PratiSoBrojDok check at the top. The range fields are added only in the
        ' case where they were laid out.
        If PratiSoBrojDok = "D" Then
            Me.Controls.AddRange(New Control() {lblBrDok, txtBrDokOd, txtBrDokDo})
        End If


        Me.MaximizeBox = False
        Me.MinimizeBox = False

        Me.Text = "Prenos i prevzemanje podatoci"

        ' The form font is set after the controls are added. Child controls with no explicit Font
        ' take this 10-point ambient font, while those given size 8 or 9 above keep their own.
        Me.Font = New Font(TekProm.fontTekNum, 10)

        ' ZemiPostavenost runs only after every control, including the conditional groups, has
        ' been placed and added to the form.
        ZemiPostavenost()

        ' OznakaKojObjSum fills ozObjSum through its argument, and that value is copied into
        ' txtOznDrugObj. If creating the service or making the call throws, the exception is
        ' caught with no action, the form still opens, and the box keeps its earlier text.
        Try
            Dim ozObjSum As String = ""
            Dim objWebSrv As New WebRefSrv.wTrgSrv
            objWebSrv.OznakaKojObjSum(ozObjSum)
            txtOznDrugObj.Text = ozObjSum
        Catch ex As Exception

        End Try

        ' A False result from DaliArtPrati overrides the Checked = True default set earlier. The
        ' box is unchecked and also disabled, so the user cannot turn it back on.
        If Not DaliArtPrati() Then
            chPratiArt.Checked = False
            chPratiArt.Enabled = False
        End If

        ' Focus starts on cmdPocni when the form is shown.
        Me.ActiveControl = cmdPocni
    End Sub

End Class
