' Builds and initialises a service work-order entry form whose layout depends on
' TekParam.AutoAuto, TekParam.Zemjod, TekParam.ProdAvto, TekParam.MatDokSoSerBr and the form's
' flag fields bSistemAlt, bServisKlima and KorVoRabnServis. NacrtajEkran fills a fixed sequence of
' group boxes, each opened with NovGroup or NovGroupRadio and closed with ZavrsiGroup or
' ZavrsiGroupRadio, then nudges each group upward and adds hidden list panels. DrugoLoad then
' disables fields according to bKojaPodMaska and reads default settings. OdPocetok resets
' MojRabNal and moves focus back to the first field. Several controls, such as txtSifProiz,
' txtPonuda and txtPomKm, land in different groups depending on AutoAuto.
Partial Public Class MaskRabNServis
    Inherits MaskOpst

    Protected Overrides Sub NacrtajEkran()
        ForsirajNajlevoNajgore()
        Dim tool As New System.Windows.Forms.ToolTip
        GreskaProv.ContainerControl = Me
        ' In AutoAuto mode the form size is forced to 580 by 1260 before OpstiPodatociForma uses
        ' it; otherwise the VisinaForma and SirinaForma values already set are passed unchanged.
        If TekParam.AutoAuto = True Then
            VisinaForma = 580
            SirinaForma = 1260
        End If
        OpstiPodatociForma("qwe", VisinaForma, TekProm.fontTekNum, 9, SirinaForma)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        KonfPrvGoreY = 1
        NovGroup(grboxOsn)
        DodPoleOpis("m-oe", 3, lblSifOETros, txtSifOETros, lblImeOrgTros, 30)
        DodPole("m-brnal", 6, lblBrRabNal, txtBrRabNal)
        ZavrsiGroup(380)
        If TekParam.Vnesi_Proiz_TipDok_Tros = "D" Then
            NovGroup(grboxDokTros)
            DodPoleOpis("p-TD_FraSmet", 3, lblSifDok, txtSifDokTros, lblImeDok, 30)
            ZavrsiGroup(380)
        End If

        NovGroup(grboxDrugo)
        DodPole("m-datpriem", 10, lblDatOtv, txtDatOtv)
        'Ova e pod uslov nareden, dali e ovaa maska na Zemjodel?
        If TekParam.Zemjod = "D" Then
            'OVAAA go stavi donek, da moze da go poizmenuva korisnikot sekogas
            txtSifProiz = New TugaSifra("Masini", 15, lblImeArt, Nothing)
        End If
        ' When both Zemjod and AutoAuto are "D", this new "Vozila" instance replaces the "Masini"
        ' one created just above. In AutoAuto mode the vehicle code field is placed in this group
        ' at the mp-vozilo line, not in the radio group further down.
        If TekParam.AutoAuto = True Then
            txtSifProiz = New TugaSifra("Vozila", 6, lblImeArt, Nothing)
            DodPoleDesno("m-vozac", 16, lblImeKlient, txtImeKlient)
        Else
            DodPoleDesno("p-korisnik", 16, lblImeKlient, txtImeKlient)
        End If
        ' Moves the client text box 50 px left of wherever DodPoleDesno placed it, keeping its
        ' row.
        txtImeKlient.Location = New Point(txtImeKlient.Left - 50, txtImeKlient.Top)
        lblImeKlient.AutoSize = True
        DodPoleOpis("kup-voz", 6, lblSifKup, txtSifKup, lblImeKup, 10)
        If TekParam.AutoAuto = True Then
            DodPole("p-telefon", 18, lblTelefon, lbltxtTelefon)
            DodPoleDesnoOpis("m-primil_vrab", 4, lblRabotnik,  txtRabotnik, lblImeRab, 10)
            lblRabotnik.Width = 70
            lblRabotnik.TextAlign = ContentAlignment.MiddleRight
            ' Right-aligns the 70 px label so that it ends 6 px before its text box.
            lblRabotnik.Left = txtRabotnik.Left - lblRabotnik.Width - 6
        End If
        If KorVoRabnServis = "D" Then
            DodPoleOpis("m-sifkor", 8, lblSifra_kor, txtSifra_Kor, lblImeKor, 25)
        End If
        If TekParam.AutoAuto = True Then
            DodPoleOpis("mp-vozilo", 8, lblSifArt, txtSifProiz, lblImeArt, 30)
            DodPole("m-pom-km", 6, lblPomKm, txtPomKm)
            DodPoleDesno("tel-od-rab", 9, lblPonuda, txtPonuda)
            lblPonuda.TextAlign = ContentAlignment.MiddleRight
        Else
            DodPole("p-dog_br", 10, lblDogovor, txtDogovor)
            If TekParam.MatDokSoSerBr = "D" Then
                DodPoleDesno("regist", 10, lblPonuda, txtPonuda)
                txtPonuda.Font = New Font(TekProm.fontTekLat, 10, FontStyle.Regular)
            Else
                DodPoleDesno("m-ponuda_br", 10, lblPonuda, txtPonuda)
            End If
        End If
        ' Unlike the other DodPole calls, this one also passes lblDodGaranc and its own text key,
        ' so the guarantee field carries a second label.
        DodPole("mp-garancija", 2, lblGarancija, txtGarancija, lblDodGaranc, "m-dod-dane")
        DodPoleDesno("dat_gar", 10, lblDatumGar, txtDatumGar)
        If TekParam.AutoAuto Then
            lblDatumGar.TextAlign = ContentAlignment.MiddleRight
        End If

        'Dodadeno, може да има и двата начина на работа
        If Not TekParam.AutoAuto Then
            DodPole("m-opisdefekt", 30, lblOpis, txtOpis)
            DodPoleOpis("m-primil_vrab", 4, lblRabotnik,  txtRabotnik, lblImeRab, 10)
        End If
        ZavrsiGroup(600)
        ' Each finished group is pulled up after ZavrsiGroup: this one by 10 px, grboxOpt by 20
        ' and grboxDrugo1 by 30.
        grboxDrugo.Top -= 10

        NovGroupRadio(grboxOpt, Me, "prazen")

        DodPoleRadio("p-servis", optServis)
        optServis.Location = New Point(optServis.Location.X, optServis.Location.Y - 5)
        optServis.Width = 70
        If bSistemAlt = "D" Then
            optServis.Visible = False
        End If
        ' optKlima is placed 85 px right of optServis and optVoPogon 170 px right, on the same Y.
        ' optKlima is hidden in every case, and when bSistemAlt is "D" it still starts out
        ' checked.
        If bServisKlima = "D" Then
            DodPoleRadio("klima", optKlima)
            optKlima.Width = 70
            optKlima.Location = New Point(optServis.Location.X + 85, optServis.Location.Y)
            If bSistemAlt = "D" Then
                optKlima.Checked = True
            End If
            optKlima.Visible = False
        End If

        DodPoleRadio("m-vopogon", optVoPogon)
        optVoPogon.Location = New Point(optServis.Location.X + 170, optServis.Location.Y)
        If bSistemAlt = "D" Then
            optVoPogon.Visible = False
        End If

        ' The F5 button is moved 2 px above the optServis row. When Zemjod is "D", the F6 button
        ' is stacked under it with a 5 px gap.
        If Not TekParam.AutoAuto Then
            DodPoleDesnoBezLbl(10, btnTrosoci, lblSifArt, 35)
            btnTrosoci.Text = resTek.GetStrRob("m-trosok") & " (F5)"
            btnTrosoci.TabStop = False
            btnTrosoci.Location = New Point(btnTrosoci.Location.X, optServis.Location.Y - 2)
            If TekParam.Zemjod = "D" Then
                DodPoleDesnoBezLbl(10, btnRabCasovi, lblSifArt, 35)
                btnRabCasovi.Text = resTek.GetStrRob("rab-casovi") & " (F6)"
                btnRabCasovi.TabStop = False
                btnRabCasovi.Location = New Point(btnTrosoci.Location.X, btnTrosoci.Location.Y + btnTrosoci.Height + 5)
                btnRabCasovi.Width = 140
            End If
        End If

        ' When bSistemAlt is "D" the three radios above are hidden and replaced by this inner box
        ' at (1,1) inside grboxOpt. Each radio is 120 px wide with a 3 px gap, so their lefts are
        ' 10, 133 and 256; the last ends at 376, inside the 380 px box (120 * 3 + 20).
        If bSistemAlt = "D" Then
            Dim sirina As Integer = 120
            Dim visTop As Integer = 7
            grboxAltOpt = New System.Windows.Forms.GroupBox
            grboxAltOpt.Location = New System.Drawing.Point(1, 1)
            grboxOpt.Controls.Add(grboxAltOpt)
            grboxAltOpt.Size = New System.Drawing.Size(sirina * 3 + 20, 33)

            With optAltMont
                .Checked = True
                .Text = resTek.GetStrRob("montaza")
                .Location = New System.Drawing.Point(10, visTop)
                .Width = sirina
            End With
            With optAltDeMont
                .Text = resTek.GetStrRob("demontaza")
                .Location = New System.Drawing.Point(optAltMont.Left + sirina + 3, visTop)
                .Width = sirina
            End With
            With optAltServis
                .Text = resTek.GetStrRob("p-servis")
                .Location = New System.Drawing.Point(optAltDeMont.Left + sirina + 3, visTop)
                .Width = sirina
            End With
            grboxAltOpt.Controls.AddRange(New System.Windows.Forms.Control() {optAltMont, optAltDeMont, optAltServis})
        End If

        If bServisKlima = "D" Then
            NadoluTek(-2)
        Else
            NadoluTek(-1)
        End If
        If Not TekParam.AutoAuto Then
            If TekParam.Zemjod = "D" Then
                DodPoleOpis("masina", 8, lblSifArt, txtSifProiz, lblImeArt, 30)
            Else
                DodPoleOpis("p-art", 8, lblSifArt, txtSifProiz, lblImeArt, 30)
            End If
            ' Picks one serial-number layout: "m-brsasia" needs MatDokSoSerBr "D" and bSistemAlt
            ' exactly "N". bSistemAlt "D" adds a second box, txtSerBr1. Any other pair, e.g.
            ' MatDokSoSerBr "D" with bSistemAlt "1", falls to "p-serbr".
            If TekParam.MatDokSoSerBr = "D" AndAlso bSistemAlt = "N" Then
                DodPole("m-brsasia", 15, lblSerBr, txtSerBr)
            ElseIf bSistemAlt = "D" Then
                DodPole("serbr-nadv-vnatr", 16, lblSerBr, txtSerBr)
                DodPoleDesnoTxt(1, 16, lblSerBr, txtSerBr1)
            Else
                DodPole("p-serbr", 15, lblSerBr, txtSerBr)
            End If
            txtSerBr.Font = New Font(TekProm.fontTekLat, 10, FontStyle.Regular)
            txtSerBr1.Font = New Font(TekProm.fontTekLat, 10, FontStyle.Regular)
        End If
        ' Outside AutoAuto the kilometre field appears here only for ProdAvto; in AutoAuto it was
        ' already added in grboxDrugo.
        If bSistemAlt <> "D" AndAlso Not TekParam.AutoAuto AndAlso TekParam.ProdAvto = "D" Then
            DodPoleDesno("m-pom-km", 6, lblPomKm, txtPomKm)
            lblPomKm.TextAlign = ContentAlignment.MiddleRight
        End If

        ZavrsiGroupRadio(600)
        grboxOpt.Top -= 20
        ' bSistemAlt values "1" to "4" hide this group and grboxDrugo1 below, while "D" keeps them
        ' shown.
        If bSistemAlt = "1" OrElse bSistemAlt = "2" OrElse bSistemAlt = "3" OrElse bSistemAlt = "4" Then
            grboxOpt.Visible = False
        End If
        NovGroup(grboxDrugo1)
        Dim PoleZab As String
        PoleZab = "na-tovar-na"
        If TekParam.ProdAvto = "D" Then PoleZab = "p-zabel"
        DodPole(PoleZab, 30, lblZabel, txtZabel)
        ' The taller note box is followed by NadoluTekMe(1), which makes room before the next
        ' field is added.
        If TekParam.ProdAvto = "D" OrElse bZabelVisokRabN = "D" Then
            txtZabel.Height = 45
            NadoluTekMe(1)
        End If
        ' RN_DolgaZabel "D" allows 200 characters in the note, otherwise 50.
        If RN_DolgaZabel = "D" Then
            txtZabel.MaxLength = 200
        Else
            txtZabel.MaxLength = 50
        End If
        txtZabel.TabStop = True 'me zezna true, zosto kopceto btnKom ne mi go zema fokusot
        DodPole("m-opis_rab", 30, lblOpis_RabN, txtOpis_RabN)
        txtOpis_RabN.Height = 45
        txtOpis_RabN.TabStop = True 'me zezna true, zosto kopceto btnKom ne mi go zema fokusot

        NadoluTek(1.2)
        DodPole("m-dat-zatv", 10, lblDatZatv, txtDatZatv)
        If Not TekParam.AutoAuto Then
            DodPoleDesno("mp-platen-ddv", 2, lblPlatenDDV, chkPlatenDDV)
            lblPlatenDDV.AutoSize = True
            chkPlatenDDV.Left += 25
        End If
        DodPole("p-naplata", 10, lblZaNaplata, txtZaNaplata)
        If Not TekParam.AutoAuto Then
            DodPoleDesno("mp-Uces", 10, lblProcRabat, txtProcRabat)
        End If
        ' The start, finish and issue date fields and the second worker field appear only when
        ' RabN_Vreminja is "D" and AutoAuto is off.
        If RabN_Vreminja = "D" AndAlso Not TekParam.AutoAuto Then
            DodPole("poc-servis", 12, lblDatPocServ, txtDatPocServ)
            DodPoleDesno("zavrsetok-servis", 12, lblDatKrServ, txtDatKrServ)
            DodPole("izdadeno-servis", 12, lblDatIzdav, txtDatIzdav)
            DodPoleDesnoOpis("servisiral", 4, lblRabotnik2,  txtRabotnik2, lblImeRab2, 10)
        End If
        ZavrsiGroup(600)
        grboxDrugo1.Top -= 30
        If bSistemAlt = "1" OrElse bSistemAlt = "2" OrElse bSistemAlt = "3" OrElse bSistemAlt = "4" Then
            grboxDrugo1.Visible = False
        End If
        If TekParam.AutoAuto Then
            DodajPanelAuto()
        End If
        SlobTekstLok(False)
        Me.Controls.Add(SlobTekst)
        txtSifOETros.DelOdKluc = True
        txtBrRabNal.DelOdKluc = True
        PakuvMaska = "N"

        ' These buttons are positioned from grboxDrugo's final Left, Top and Width, so they must
        ' be placed after that group has been finished and shifted. btnArt sits 10 px right of the
        ' group and 10 px below its top, and btnKom sits 10 px under btnArt.
        If TekParam.AutoAuto Then
            With btnArt
                .BackColor = ObrOpst.BojaPozadinaObr
                .Size = New System.Drawing.Size(80, 40)
                .Text = resTek.GetStrRob("az-voz")
                .TabStop = False
                .Location = New Point(grboxDrugo.Left + grboxDrugo.Width + 10, grboxDrugo.Top + 10)
                Me.Controls.Add(btnArt)
            End With
            With btnKom
                .BackColor = ObrOpst.BojaPozadinaObr
                .Size = New System.Drawing.Size(80, 40)
                .Text = resTek.GetStrRob("az-kom")
                .TabStop = False
                .Location = New Point(btnArt.Left, btnArt.Top + btnArt.Height + 10)
                Me.Controls.Add(btnKom)
            End With
        End If

        ' The list panels are built and added but start hidden. pnlStavki is added in every mode,
        ' pnlRabCasovi only for Zemjod, and pnlStavDog and pnlFaktura only for AutoAuto.
        OtvoriListaTros(pnlStavki)
        Me.Controls.Add(pnlStavki)
        pnlStavki.Visible = False
        If TekParam.Zemjod = "D" Then
            OtvoriListaRabCasovi(pnlRabCasovi)
            Me.Controls.Add(pnlRabCasovi)
            pnlRabCasovi.Visible = False
        End If
        If TekParam.AutoAuto = True Then
            OtvoriListaDog(pnlStavDog)
            Me.Controls.Add(pnlStavDog)
            pnlStavDog.Visible = False
            OtvoriListaFakt(pnlFaktura)
            Me.Controls.Add(pnlFaktura)
            pnlFaktura.Visible = False
        End If

    End Sub



    ''' <summary>
    ''' Always returns False for this form, as MozeKopcePregled below does too.
    ''' </summary>
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function
    Protected Overrides Sub DrugoLoad()
        EnabDisab()
        If TekParam.AutoAuto Then
            MeniLevo.DeaktLevo()
        End If
        EscapeZatvoriForma = False
        UslCeniFixMap = TekParam.ZemiStr("usl_ceni_fix_map")
        ' A setting made only of spaces counts as empty after Trim, so UslCeniFixIma stays False.
        If UslCeniFixMap.Trim <> "" Then
            UslCeniFixIma = True
        Else
            UslCeniFixIma = False
        End If
        ' CenaGarOdDefOrgTros is only ever set to True here, never reset to False, so a True value
        ' left from before stays when the setting is empty.
        If Zemi.ProizOrgTrosok <> "" Then
            DefProizOrgTrosok = Konv.TxtVoInt(Zemi.ProizOrgTrosok)
            CenaGarOdDefOrgTros = True
        End If
        If Zemi.ProizOrgProizv <> "" Then
            DefProizOrgProizv = Konv.TxtVoInt(Zemi.ProizOrgProizv)
        End If
        ' VoForma is set on whichever TugaSifra object txtSifProiz holds now, since NacrtajEkran
        ' may have replaced it with a new instance.
        txtSifProiz.VoForma = Me
        Me.ActiveControl = txtSifOETros
        SlobTekst.Font = New Font(TekProm.fontTek, 10)
    End Sub
    ''' <summary>
    ''' bKojaPodMaska "Z" locks the opening fields, and "P" locks the payment and closing fields.
    ''' Any other value leaves every field enabled.
    ''' </summary>
    Private Sub EnabDisab()
        If bKojaPodMaska = "Z" Then
            txtDatOtv.Enabled = False
            txtSifProiz.Enabled = False
            txtSerBr.Enabled = False
            txtSerBr1.Enabled = False
            txtRabotnik.Enabled = False
        ElseIf bKojaPodMaska = "P" Then
            txtZaNaplata.Enabled = False
            txtDatZatv.Enabled = False
            ' txtProcRabat is only added to the form when AutoAuto is off, so it is disabled only
            ' in that mode.
            If Not TekParam.AutoAuto Then
                txtProcRabat.Enabled = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' MojRabNal is reset before MojRabNal_DodeliOdObj runs, so that call works from the freshly
    ''' cleared object. Focus moves only if the first field can take it.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojRabNal.Odnovo()
        MojRabNal_DodeliOdObj()
        If txtSifOETros.Visible AndAlso txtSifOETros.Enabled Then
            Me.ActiveControl = txtSifOETros
        End If
    End Sub

End Class
