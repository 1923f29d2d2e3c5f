' Sets up a payment-order form on top of WTrgP.PodgOpst by overriding three of its hooks: the load
' step, the step after confirmation, and the height calculation. On load, OpstiPodatoci first
' reads ten stored settings through ZemiVirman.ZemiPret into fields. Those fields then prefill the
' code and place boxes and the purpose text, and the rest of the load step lays out the controls
' by fixed offsets, loads two grids from XML and lists the installed printers. After confirmation
' the same fields refill the code and place boxes, unless VirmOstaviNalogodavac is "D".
Partial Public Class PodgVirman
    Inherits WTrgP.PodgOpst

    ''' <summary>
    ''' The form width tracks the widened panel plus 15 pixels. Every step after OpstiPodatoci
    ''' relies on the fields it fills, so that call must stay ahead of the branch below.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        pnlLev.Width += 425
        Me.Width = pnlLev.Width + 15
        OpstiPodatoci()
        ' Trim here is the VB function, which gives "" for Nothing, so a missing or blank
        ' DaliNalogodavac also prefills the three code boxes and both place boxes. Either branch
        ' leaves focus on txtNalog1.
        If Trim(DaliNalogodavac) = "" Then
            txtNalog1.Text = SifraNalog
            txtNalog.Text = SifraNalog
            txtNalIOS.Text = SifraNalog
            txtMesto.Text = MestoNalog
            txtMesto1.Text = MestoNalog
            ' Focus passes through txtNalog before ending on txtNalog1.
            Me.ActiveControl = txtNalog
            Me.ActiveControl = txtNalog1
        Else
            Me.ActiveControl = txtNalog1
        End If

        ' cmdXML sits on cmdKraj's row, 20 pixels to its right. Image.FromFile throws if the icon
        ' file is missing under PatekaExe, and the same holds for every icon loaded below.
        With cmdXML
            .Text = resTek.GetStrRob("p-zap_koord")
            .TabIndex = 102
            .BackColor = System.Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
            .FlatStyle = System.Windows.Forms.FlatStyle.Popup
            .Image = Image.FromFile(PatekaExe + "67.ico")
            .Top = cmdKraj.Top
            .Left = cmdKraj.Left + cmdKraj.Width + 20
            .Height = 40
            .Width = 80
            .ImageAlign = ContentAlignment.BottomRight
            .TextAlign = ContentAlignment.BottomLeft
            .Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
        End With

        ' Both check boxes start 5 pixels left of cmdDodatni and are 15 pixels wider, so they
        ' overhang it by 10 on the right. chBrisi sits 25 pixels below chSamoSave.
        With chSamoSave
            .Text = " " + resTek.GetStrRob("priv-vnes")
            .Image = Image.FromFile(PatekaExe + "save.ico")
            .TabIndex = 103
            .BackColor = System.Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
            .FlatStyle = System.Windows.Forms.FlatStyle.Popup
            .Top = cmdDodatni.Top
            .Left = cmdDodatni.Left - 5
            .Width = cmdDodatni.Width + 15
            .ImageAlign = ContentAlignment.MiddleLeft
            .TextAlign = ContentAlignment.MiddleCenter
            .Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
        End With

        With chBrisi
            .Text = " " + resTek.GetStrRob("cmd-brisi")
            .Image = Image.FromFile(PatekaExe + "Rec1.ico")
            .TabIndex = 104
            .BackColor = System.Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
            .FlatStyle = System.Windows.Forms.FlatStyle.Popup
            .Top = chSamoSave.Top + 25
            .Left = cmdDodatni.Left - 5
            .Width = cmdDodatni.Width + 15
            .ImageAlign = ContentAlignment.MiddleLeft
            .TextAlign = ContentAlignment.MiddleCenter
            .Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
        End With
        chBrisi.Visible = False

        ' cmdDodatni is hidden only after the two check boxes have taken their position from it.
        cmdDodatni.Visible = False
        grboxPP50.Visible = False
        ' tekstPP30 was read from the stored settings by OpstiPodatoci.
        txtCel.Text = tekstPP30
        txtIznos.Font = New Drawing.Font(TekProm.fontTekNum, 11, FontStyle.Bold)
        ' Date pickers are chained with 10-pixel gaps. For example, txtDatum at Left 100 and Width
        ' 90 puts txtRok at 200.
        txtRok.Left = txtDatum.Left + txtDatum.Width + 10
        txtDatVal.Left = txtRok.Left + txtRok.Width + 10

        chIsklDatum.Text = resTek.GetStrRob("p-dat_naupl")
        chIsklDatVal.Text = resTek.GetStrRob("p-dat_val")
        chIsklDatum1.Text = resTek.GetStrRob("p-dat_naupl")
        chIsklDatVal1.Text = resTek.GetStrRob("p-dat_val")
        chIsklDatVal.Left = txtDatVal.Left
        chIsklDatVal1.Left = txtDatDo.Left

        grd_Data.Width = 830
        grd_Data.Height = 200
        grd_Pret.Width = 830
        grd_Pret.Height = 200
        ' Both grids are sized to 830 by 200 before their XML files are loaded.
        PodigniXML("Virmani.xml", grd_Data)
        PodigniXMLF("Pret.xml", grd_Pret)


        ' Each code box starts 10 pixels after the right edge of the one before it, so moving
        ' txtBuga or txtUplb moves its followers.
        txtBugb.Left = txtBuga.Left + txtBuga.Width + 10
        txtBugc.Left = txtBugb.Left + txtBugb.Width + 10
        txtPrihb.Left = txtPriha.Left + txtPriha.Width + 10

        txtUplc.Left = txtUplb.Left + txtUplb.Width + 10
        grboxPP40.Top = 180
        grboxPP50.Top = 250
        grboxPP40.Left = 470
        grboxPP50.Left = 470
        lstStampac.Height = 80
        lstStampac.Top = 350
        lstStampac.Left = cmdKraj.Left
        lstStampac.Font = New Drawing.Font(TekProm.fontTekNum, 10, FontStyle.Regular)
        Dim Stamp As String
        ' Every installed printer name is added unchecked, and the list stays hidden until other
        ' code shows it.
        For Each Stamp In Drawing.Printing.PrinterSettings.InstalledPrinters
            lstStampac.Items.Add(Stamp, False)
        Next
        lstStampac.Visible = False
        cmdPrikazi.Image = Image.FromFile(PatekaExe + "printers2.ico")
        cmdPrikazi.Text = resTek.GetStrRob("p-pecati")

        txtBrKopii.Text = "1"

        ' MaxLength limits only what the user types; text assigned in code is not cut.
        txtBrLK.MaxLength = 13
        txtSifra.MaxLength = 3
        txtSifra1.MaxLength = 3
        txtUpla.MaxLength = 3
        txtUplb.MaxLength = 3
        txtUplc.MaxLength = 5

        txtBuga.MaxLength = 10
        txtBugb.MaxLength = 3
        txtBugc.MaxLength = 2

        txtPriha.MaxLength = 6
        txtPrihb.MaxLength = 2


        ' All four "from" pickers get DatVre.PrvDatumGod of the current time. Of the matching
        ' check boxes, only chPecSite is left unchecked.
        txtDatPecOd.Value = DatVre.PrvDatumGod(Now)
        txtDatUplOd.Value = DatVre.PrvDatumGod(Now)
        txtDatValOd.Value = DatVre.PrvDatumGod(Now)
        txtDatDokOd.Value = DatVre.PrvDatumGod(Now)

        chPecSite.Text = resTek.GetStrRob("p-check")
        chUplSite.Text = resTek.GetStrRob("p-check")
        chUplSite.Checked = True
        chValSite.Text = resTek.GetStrRob("p-check")
        chValSite.Checked = True
        chDokSite.Text = resTek.GetStrRob("p-check")
        chDokSite.Checked = True

        PopolniListi()

        With lstKoiVirm
            .Height = .Height + 5
        End With

        ' grboxDok moves 400 pixels right and takes grboxDatum's top. grboxID and the three export
        ' buttons then stack below it with 10-pixel gaps, each placed from the Bottom of the one
        ' above.
        With grboxDok
            .Left = .Left + 400
        End With
        grboxDok.Top = grboxDatum.Top
        grboxID.Top = grboxDok.Top + grboxDok.Height + 10
        With grboxID
            .Left = .Left + 400
        End With

        cmdExportTut.Left = grboxID.Left
        cmdExportTut.Top = grboxID.Top + grboxID.Height + 10
        cmdExportKom.Left = cmdExportTut.Left
        cmdExportKom.Top = cmdExportTut.Bottom + 10
        cmdExportSto.Left = cmdExportKom.Left
        cmdExportSto.Top = cmdExportKom.Bottom + 10
        optGrZbKomint.Left = grboxID.Left + 215
        optGrZbKomint.Top = grboxID.Top + grboxID.Height + 10
        lblGrZbKomint.Top = grboxID.Top + grboxID.Height + 10
        lblGrZbKomint.Left = grboxID.Left + 230
        With lblGrZbKomint
            .Width = .Width + 35
        End With
        optGrZbKomint.Checked = True
        ' grboxOsn moves up 20 pixels before grboxSifNacIOS copies its Top, so the two stay
        ' aligned; reversing the order would leave a 20-pixel offset.
        With grboxOsn
            .Top = .Top - 20
        End With

        chPosebniV.Text = UCase(resTek.GetStrRob("p-pec_posebni_nal"))
        chPosebniV.Font = New Drawing.Font(TekProm.fontTekNum, 10, FontStyle.Regular Or FontStyle.Bold)

        grboxSifNacIOS.Top = grboxOsn.Top
        ' Keeps grboxSifNacIOS's left edge 185 pixels inside grboxOsn's right edge.
        grboxSifNacIOS.Left = grboxOsn.Left + grboxOsn.Width - 185
        grboxSifNacIOS.BringToFront()

        txtCel_IOS.Text = tekstPP30

        lblVirID.Left = 10
        lblVirID.Top = txtBrKopii.Top + 30

        txtDatum_IOS.BringToFront()
        With txtDatum_IOS
            .Left = .Left - 20
        End With
        txtDatum_IOS.Width = 90

        lblOpisDok.Left = 500
        lblOpisDok.Top = lblImeOrgEd.Top
        lblOpisDok.Width = 280
        ' The label's height follows grboxZaProcedura's height, less 10 pixels.
        lblOpisDok.Height = grboxZaProcedura.Height - 10
        lblOpisDok.BorderStyle = BorderStyle.FixedSingle
        lblOpisDok.BringToFront()
    End Sub
    ''' <summary>
    ''' Each field takes the ZemiPret value for its key; the load and confirmation steps read these
    ''' fields.
    ''' </summary>
    Private Sub OpstiPodatoci()
        DaliNalogodavac = ZemiVirman.ZemiPret("DaliNalogodavac")
        SifraNalog = ZemiVirman.ZemiPret("Sifra")
        MestoNalog = ZemiVirman.ZemiPret("Mesto")
        Stampac = ZemiVirman.ZemiPret("Stampac")
        tekstPP10 = ZemiVirman.ZemiPret("PP10")
        tekstPP30 = ZemiVirman.ZemiPret("PP30")
        tekstPP40 = ZemiVirman.ZemiPret("PP40")
        tekstPP50 = ZemiVirman.ZemiPret("PP50")
        DecSep = ZemiVirman.ZemiPret("DecSep")
        ThouSep = ZemiVirman.ZemiPret("ThouSep")
    End Sub
    ''' <summary>
    ''' The list binds to ArrListBox objects: their getIme value is shown and their getKod value
    ''' becomes SelectedValue, so both member names must match that class. The order added here is
    ''' the order shown.
    ''' </summary>
    Private Sub PopolniListi()
        Dim ArrLst As New ArrayList
        With lstKoiVirm
            .Font = New Drawing.Font(TekProm.fontTekNum, 9)
        End With
        With ArrLst
            .Add(New ArrListBox(resTek.GetStrRob("pp30"), "PP30"))
            .Add(New ArrListBox(resTek.GetStrRob(""), ""))
            .Add(New ArrListBox(resTek.GetStrRob("pp10"), "PP10"))
            .Add(New ArrListBox(resTek.GetStrRob("pp40"), "PP40"))
            .Add(New ArrListBox(resTek.GetStrRob("pp50"), "PP50"))
        End With
        With lstKoiVirm
            .DataSource = ArrLst
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub
    ''' <summary>
    ''' This mirrors the load branch, but the boxes are refilled only when VirmOstaviNalogodavac is
    ''' not "D". Focus is set either way. Unlike the load step, it calls the String.Trim method, so
    ''' DaliNalogodavac must hold a string here.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        If DaliNalogodavac.Trim = "" Then
            If VirmOstaviNalogodavac <> "D" Then
                txtNalog1.Text = SifraNalog
                txtNalog.Text = SifraNalog
                txtNalIOS.Text = SifraNalog
                txtMesto.Text = MestoNalog
                txtMesto1.Text = MestoNalog
            End If
            Me.ActiveControl = txtNalog
            Me.ActiveControl = txtNalog1
        Else
            Me.ActiveControl = txtNalog1
        End If
    End Sub
    ''' <summary>
    ''' The form's height comes from ZgolemenaVisina with a factor of 2.8.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.8F)
    End Function

End Class
