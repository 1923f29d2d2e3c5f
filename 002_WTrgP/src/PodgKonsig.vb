' Builds a filter form for a consignment report and turns the user's choices into one call on
' IzvMater. NacrtajEkran lays out the controls. DrugoLoad then sets defaults, moves the group
' boxes into place and renames inputs, so it relies on the controls NacrtajEkran created. The
' Validated, CheckedChanged and ValueChanged handlers keep paired inputs consistent and show or
' hide fields per report type. IzvrsiPrikaz reads the controls into filter values and calls
' IzvMater.SledBankGar when optSledenje is checked, otherwise IzvMater.Konsignacija. lstObj shares
' saved size and location state between its Enter handler and NormalenLst.
Partial Public Class PodgKonsig

    Dim GreskaProv As New ErrorProvider

    ''' <summary>
    ''' Both arrays come from comma-separated parameter strings split when the instance is created,
    ''' before the constructor body runs; "a,b" gives two elements.
    ''' </summary>
    Dim sTipDokNab As String() = Split(TekParam.ZemiStr("tipdoknabavka"), ",")
    Dim sTipDokProd As String() = Split(TekParam.TipDokProd, ",")

    ''' <summary>
    ''' These hold lstObj's original size and position while the Enter handler enlarges it, so that
    ''' NormalenLst can put it back.
    ''' </summary>
    Private wBeseSize As Size
    Private wBeseLocation As Point

    ''' <summary>
    ''' The base class receives an empty first argument, the menu option and True.
    ''' InitializeComponent runs only after the base constructor has finished.
    ''' </summary>
    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        InitializeComponent()
    End Sub


    Protected Overrides Function ImeIzvestaj() As String
        ImeIzvestaj = "PREGLED NA MAGACIN TIP S"
    End Function

    Protected Overrides Function ImeInterno() As String
        ImeInterno = ImeNaUserot & "PregKonsig"
    End Function

    ''' <summary>
    ''' The builder calls run in sequence: each DodPole* call falls between the Nov* call that opens
    ''' its group or tab and the Zavrsi* call that closes it with a width. Moving a call therefore
    ''' moves its control into a different group.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)

        NovTabCelAnchorGore(MojTabCel, 390)

        'Tocka 1
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)

        'Tocka 4
        NovContainer(MojTabOsnoven)
        NovGroupRadio(grboxKojIzv, MojTabOsnoven, "prazen")

        DodPoleRadio("p-sost_kons", optSostojba)

        DodPoleRadio("p-kart_kons", optKartica)
        DodPoleRadio("p-nal_carina", optNalog)

        DodPoleRadio("p-kons_izl", optKonsIzl)
        DodPoleRadio("p-sled_kons", optSledenje)
        ' Checking optSostojba by default matches IzvrsiPrikaz, where KojaSop stays "Sostojba"
        ' when no other report option is checked.
        optSostojba.Checked = True

        ZavrsiGroupRadio(200)


        NovGroup(grboxSelect, MojTabOsnoven, "prazen")

        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

        DodPole("p-datvl_oddo", 8, lblOd, txtOd)
        ' txtDo sits to the right of txtOd and shares lblOd, so one label covers the from/to pair;
        ' the same pattern repeats for the other ranges.
        DodPoleDesnoTxt(1, 8, lblOd, txtDo)
        DodPole("prazen", 10, lblch, chSite)
        DodPole("p-datizl_oddo", 8, lblIzlOd, txtIzlOd)
        DodPoleDesnoTxt(1, 8, lblIzlOd, txtIzlDo)
        DodPole("prazen", 10, lblch1, chSite1)
        DodPole("p-dekl_br", 8, lblBrECD, txtBrECD)

        DodPole("prazen", 18, lblObj, lstObj)

        ' lstObj is skipped by Tab. It is filled from txtBrECD's Validated handler and is reached
        ' by clicking.
        lstObj.TabStop = False

        DodPoleOpis("p-sif_art", 6, lblArtLevo, txtArtLevo, lblImeArtLevo, 10)

        DodPole("prazen", 14, lblSamoPodzb, chSamoPodzb)

        ZavrsiGroup(390)

        NovGroupRadio(grboxValuta, MojTabOsnoven, "p-prik")
        DodPoleRadio("m-val", optValuta)
        DodPole("kurs_garanc", 4, lblKurs, txtKurs)
        DodPoleRadio("p-den", optDenari)
        ZavrsiGroupRadio(200)


        'Tocka 5
        NovTabEden("p-dr_filtri", MojTabVtor, MojTabCel)

        NovContainer(MojTabVtor)

        NovBezGroup()

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_dob"), 6, lblTipKup, txtTipKup, lblImeKup, 10)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)

        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        ZavrsiNovBezGroup()


        NovContainer(pnlDesen)

        NovGroupRadio(grboxSostojba, pnlDesen, "p-prik")
        DodPoleRadio("site", optSiteSost)
        DodPoleRadio("p-so_sost", optSoSost)
        DodPoleRadio("p-bez_sost", optBezSost)
        DodPoleCheckBox("mp-bruto", chBTezina)
        DodPoleCheckBox("p-prik_carobvr", chCarObvr)
        optSiteSost.Checked = True
        ZavrsiGroupRadio(190)

        NovGroupRadio(grboxGrupiraj, pnlDesen, "p-group_by")
        DodPoleRadio("p-art", optPoArtikl)
        DodPoleRadio("m-ecd", optPoECD)
        DodPoleRadio("p-tar_br", optPoCarBr)
        optPoArtikl.Checked = True
        ZavrsiGroupRadio(190)

        NovGroup(grboxDesno, pnlDesen, "prazen")
        DodPole("p-izlez", 16, lblTipDok, lstTipDok)
        NadoluTekMe(5)

        DodPole("p-OE", 16, lblLstOE, lstOrgEd)
        NadoluTekMe(2)

        DodPole("meni-komint", 6, lblSifra, txtSifraOd)
        DodPoleDesnoTxt(1, 6, lblSifra, txtSifraDo)

        ' lblImeSifraOd is passed as both the label and the control. DrugoLoad later aligns it
        ' under lblSifra.
        DodPole("prazen", 30, lblImeSifraOd, lblImeSifraOd)


        DodPoleOpis("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)

        DodPoleOpis("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)


        DodPole("m-brdok", 8, lblBrDokOd, txtBrDokOd)
        DodPoleDesnoTxt(1, 8, lblBrDokOd, txtBrDokDo)

        DodPole("p-tar_br", 8, lblCarBr, txtCarBr)

        DodPole("Lokacija", 10, lblLok, txtLok)

        ZavrsiGroup(390)

        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtOrgEd

        ' Both start dates default to DatVre.PrvDatumGod(Now).
        txtOd.Value = DatVre.PrvDatumGod(Now)

        txtIzlOd.Value = DatVre.PrvDatumGod(Now)

        ' Assigning the dates above can raise ValueChanged, and those handlers uncheck chSite and
        ' chSite1. The checkboxes are therefore set afterwards, so by default the date ranges are
        ' not applied.
        chSite.Checked = True
        chSite.Text = resTek.GetStrRob("p-check")
        chSite1.Checked = True
        chSite1.Text = resTek.GetStrRob("p-check")

        lstOrgEd.Height = 60
        lstOrgEd.Width = 200

        lstOrgEd.PopolniLista("OrgEd")

        lstTipDok.Height = 100
        lstTipDok.Width = 200

        ' The list is filled through the stored procedure sp_PodigniMatTipDok. IzvrsiPrikaz passes
        ' its checked items as CekiraniTipDok.
        lstTipDok.PopolLstOdProcedura("sp_PodigniMatTipDok", "Dev", "D")

        lblImeSifraOd.Left = lblSifra.Left

        ' grboxGrupiraj goes beside grboxSostojba with a 10-pixel gap, and grboxDesno goes below
        ' it. For example, if grboxSostojba has Left 10 and Width 190, grboxGrupiraj's Left
        ' becomes 210.
        grboxGrupiraj.Top = grboxSostojba.Top
        grboxGrupiraj.Left = grboxSostojba.Left + grboxSostojba.Width + 10

        grboxDesno.Top = grboxSostojba.Top + grboxSostojba.Height + 10


        chSamoPodzb.Text = resTek.GetStrRob("p-so_podzb")

        UnvFunkcii.PostaviDefSifBrand(txtBrandOd)

        ' chBTezina and chCarObvr stay hidden until optKartica is checked; see
        ' optKartica_CheckedChanged.
        chBTezina.Visible = False

        grboxKojIzv.Top -= 20
        grboxSelect.Top -= 30
        chCarObvr.Visible = False
        lblObj.SendToBack()


        ' The currency options default to optValuta. txtKurs starts at "1" and hidden, and only
        ' optSledenje shows it.
        optValuta.Checked = True

        grboxValuta.Top = grboxKojIzv.Top

        grboxValuta.Left = grboxKojIzv.Left + grboxKojIzv.Width + 10

        txtKurs.Text = "1"
        txtKurs.Visible = False
        lblKurs.Visible = False

        ' txtKurs moves 30 pixels left and is brought to the front so it is not covered by its
        ' neighbours.
        txtKurs.Left = txtKurs.Left - 30
        txtKurs.BringToFront()

        IminjataPostavi()

    End Sub

    ''' <summary>
    ''' Gives fixed short Name values to the inputs and options. It runs at the end of DrugoLoad,
    ''' after layout and after all defaults are set.
    ''' </summary>
    Private Sub IminjataPostavi()

        txtOrgEd.Name = "tOrgEd"

        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtPodg.Name = "tPodg"
        txtGr.Name = "tGr"
        txtLok.Name = "tLok"
        txtBrandOd.Name = "tBrandOd"

        optSoSost.Name = "oSoSost"
        optBezSost.Name = "oBezSost"
        optSiteSost.Name = "oSiteSost"
        chBTezina.Name = "cBTezina"


        optPoArtikl.Name = "oPoArtikl"
        optPoCarBr.Name = "oPoCarBr"
        optPoECD.Name = "oPoECD"

        optSostojba.Name = "oSostojba"
        optKartica.Name = "oKartica"
        chCarObvr.Name = "cCarObvr"
        optNalog.Name = "oNalog"
        optKonsIzl.Name = "oKonsIzl"
        optSledenje.Name = "oSledenje"

        chSamoPodzb.Name = "cSamoPodzb"

        txtArtLevo.Name = "tArtLevo"
        txtTipKup.Name = "tTipKup"

        optValuta.Name = "oValuta"
        optDenari.Name = "oDenari"

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    ''' <summary>
    ''' After confirmation, focus returns to txtOrgEd, the same control that gets focus on load.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        ' bTocno is always True, so each "= bTocno" test below is a plain Checked test.
        Dim bTocno As Boolean = True



        Dim CekiraniTipDok As String = lstTipDok.DajCekirani
        Dim TDo As String = ""
        Dim TOd As String = ""
        Dim Zaliha As KojaZaliha = KojaZaliha.Site
        Dim GrOd, GrDo As String
        Dim GrupPo As GrupirajPo = GrupirajPo.PoArtkl
        Dim SporedbaOd, SporedbaDo, OE As String
        Dim KojaSop As String = "Sostojba"

        Dim BezBrDekl As DaNe = DaNe.Da
        Dim Bruto As DaNe = DaNe.Ne
        Dim CarObvr As DaNe = DaNe.Ne
        Dim EUR As DaNe = DaNe.Ne

        Dim Kurs As Decimal


        ' Kurs is parsed from txtKurs before the options are read. Checking optDenari later
        ' overrides it with 1.
        Kurs = Konv.ObjVoDec(txtKurs.Text)

        ' Text typed in txtOrgEd takes precedence over the checked entries of lstOrgEd. The
        ' Validated handlers also clear one side when the other is used.
        If txtOrgEd.Text.Trim <> "" Then
            OE = txtOrgEd.Text.Trim
        Else
            OE = lstOrgEd.DajCekirani
        End If

        ' When chSite or chSite1 is checked, the matching pair of strings is never assigned and is
        ' passed as Nothing.
        If chSite.Checked = False Then
            SporedbaOd = Convert.ToString(txtOd.Value)
            SporedbaDo = Convert.ToString(txtDo.Value)
        End If

        If chSite1.Checked = False Then
            GrOd = Convert.ToString(txtIzlOd.Value)
            GrDo = Convert.ToString(txtIzlDo.Value)
        End If


        ' A single article in txtArtLevo replaces the from/to range, with TDo set to "". The test
        ' here is untrimmed, so whitespace-only text still takes this branch and yields an empty
        ' TOd.
        If txtArtLevo.Text <> "" Then
            TOd = txtArtLevo.Text.Trim
            TDo = ""
        Else
            TOd = txtArtOd.Text.Trim
            TDo = txtArtDo.Text.Trim
        End If

        ' Zaliha stays Site unless optBezSost gives Nula or optSoSost gives Pozitivni.
        If optBezSost.Checked = bTocno Then
            Zaliha = KojaZaliha.Nula
        ElseIf optSoSost.Checked = bTocno Then
            Zaliha = KojaZaliha.Pozitivni
        End If


        ' optPoECD maps to PoDokument, optPoCarBr to PoNisto, and optPoArtikl keeps the PoArtkl
        ' default.
        If optPoECD.Checked = bTocno Then
            GrupPo = GrupirajPo.PoDokument
        ElseIf optPoCarBr.Checked = bTocno Then
            GrupPo = GrupirajPo.PoNisto
        End If

        ' KojaSop becomes "Kartica", "Nalog" or "Izlez". With optSledenje checked it stays
        ' "Sostojba", but the SledBankGar branch below does not use it.
        If optKartica.Checked = bTocno Then
            KojaSop = "Kartica"
        ElseIf optNalog.Checked = bTocno Then
            KojaSop = "Nalog"
        ElseIf optKonsIzl.Checked = bTocno Then
            KojaSop = "Izlez"
        End If

        ' BezBrDekl defaults to Da, and checking chSamoPodzb turns it to Ne.
        If chSamoPodzb.Checked = bTocno Then
            BezBrDekl = DaNe.Ne
        End If

        If chBTezina.Checked = bTocno Then
            Bruto = DaNe.Da
        End If


        If chCarObvr.Checked = bTocno Then
            CarObvr = DaNe.Da
        End If

        ' With optDenari checked, EUR becomes Da, the rate is forced to 1, and txtKurs is
        ' rewritten as "1" so the screen shows the rate that was used.
        If optDenari.Checked = bTocno Then
            EUR = DaNe.Da
            Kurs = 1
            txtKurs.Text = "1"
        End If

        ' This branch passes txtOrgEd.Text directly, so lstOrgEd choices are ignored. It also
        ' passes Kurs and omits the exit dates, ECD number, Zaliha, GrupPo and KojaSop. The other
        ' branch passes OE and those filters, and it takes EUR but not Kurs.
        If optSledenje.Checked = bTocno Then
            IzvMater.SledBankGar(KadeIzv, SporedbaOd, SporedbaDo, TOd, TDo, CekiraniTipDok, _
                                        txtSifraOd.Text, txtSifraDo.Text, txtTipKup.Text, _
                                        txtBrandOd.Text, txtGr.Text, txtPodg.Text, _
                                        txtLok.Text.Trim, _
                                        Me.txtCarBr.Text.Trim, txtOrgEd.Text, txtBrDokOd.Text, _
                                        txtBrDokDo.Text, EUR, Kurs)
        Else
            IzvMater.Konsignacija(KadeIzv, OE, SporedbaOd, SporedbaDo, GrOd, GrDo, _
                                txtBrECD.Text.Trim, TOd, TDo, CekiraniTipDok, txtSifraOd.Text.Trim, _
                                txtSifraDo.Text.Trim, txtBrDokOd.Text.Trim, _
                                txtBrDokDo.Text.Trim, txtTipKup.Text.Trim, txtBrandOd.Text.Trim, txtGr.Text.Trim, txtPodg.Text.Trim, txtLok.Text.Trim, Zaliha, GrupPo, _
                                KojaSop, BezBrDekl, txtCarBr.Text, Bruto, CarObvr, EUR)
        End If

    End Sub

    ''' <summary>
    ''' Entering an organisational code by text clears the list ticks, so only one source feeds OE.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            lstOrgEd.Decekiraj()
        End If
    End Sub

    ''' <summary>
    ''' Ticking list entries clears the typed code, which IzvrsiPrikaz would otherwise prefer.
    ''' </summary>
    Private Sub lstOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOrgEd.Validated
        If lstOrgEd.DaliECekirano = True Then
            txtOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' A single article clears the from/to article range, and typing in either range box below
    ''' clears the single article.
    ''' </summary>
    Private Sub txtArtLevo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtArtLevo.Validated
        If txtArtLevo.Text.Trim <> "" Then
            txtArtOd.Text = ""
            txtArtDo.Text = ""
        End If
    End Sub

    Private Sub txtArtOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtArtOd.Validated
        If txtArtOd.Text.Trim <> "" Then
            txtArtLevo.Text = ""
        End If
    End Sub

    Private Sub txtArtDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtArtDo.Validated
        If txtArtDo.Text.Trim <> "" Then
            txtArtLevo.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' On leaving lstObj, its size is restored first and then the selected entry is copied into the
    ''' fields.
    ''' </summary>
    Private Sub lstObj_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstObj.Validated

        NormalenLst()
        PredloziOdLst()
    End Sub

    ''' <summary>
    ''' Saves the current bounds and then widens lstObj to 390 by 300 at the left edge, matching the
    ''' 390 width of its group, and opens the dropdown.
    ''' </summary>
    Private Sub lstObj_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstObj.Enter
        wBeseSize = lstObj.Size
        wBeseLocation = lstObj.Location
        lstObj.Location = New System.Drawing.Point(0, lstObj.Top)
        lstObj.Size = New System.Drawing.Size(390, 300)
        lstObj.DroppedDown = True
    End Sub

    ''' <summary>
    ''' Here the selection is applied before the size is restored, the reverse of the order in the
    ''' Validated handler; the result is the same.
    ''' </summary>
    Private Sub lstObj_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstObj.SelectionChangeCommitted
        PredloziOdLst()
        NormalenLst()

    End Sub

    Private Sub NormalenLst()
        lstObj.Location = wBeseLocation
        lstObj.Size = wBeseSize
    End Sub

    ''' <summary>
    ''' Parses a selection shaped like "12-24/305": the text before the first "-" becomes the
    ''' organisational code "12", and the text after the first "/" becomes "305", which fills both
    ''' document-number boxes. An empty selection, or one lacking either sign, changes nothing. The
    ''' parse assumes the "-" comes before the "/".
    ''' </summary>
    Private Sub PredloziOdLst()
        Dim strSel As String = lstObj.SelektiranaSifra()
        Dim TOrgEd As String
        Dim TBroj As String
        Dim TGodina As String
        If strSel <> "" Then
            Dim indOrgEd As Integer = strSel.IndexOf("-")
            Dim indBroj As Integer = strSel.IndexOf("/")
            If indBroj >= 0 AndAlso indOrgEd >= 0 Then
                TOrgEd = strSel.Substring(0, indOrgEd)
                TGodina = strSel.Substring(indOrgEd + 1, indBroj - indOrgEd - 1)
                TBroj = strSel.Substring(indBroj + 1)
                txtOrgEd.Text = TOrgEd
                txtBrDokOd.Text = TBroj
                txtBrDokDo.Text = TBroj
            End If
        End If

    End Sub


    ''' <summary>
    ''' A blank number clears the document range. Otherwise the trimmed number and lstObj go to
    ''' MaskKonsDok.OdberiKonsDok, and PredloziOdLst later reads the entries of lstObj.
    ''' </summary>
    Private Sub txtBrECD_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrECD.Validated
        If txtBrECD.Text.Trim = "" Then
            txtBrDokOd.Text = ""
            txtBrDokDo.Text = ""
        Else
            MaskKonsDok.OdberiKonsDok(txtBrECD.Text.Trim, "", lstObj)
        End If

    End Sub

    ''' <summary>
    ''' When optKartica is unchecked, its two extra checkboxes are unchecked as well as hidden, so
    ''' hidden choices never reach IzvrsiPrikaz.
    ''' </summary>
    Private Sub optKartica_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optKartica.CheckedChanged
        If optKartica.Checked = True Then
            chBTezina.Visible = True
            chCarObvr.Visible = True
        Else
            chBTezina.Checked = False
            chBTezina.Visible = False

            chCarObvr.Checked = False
            chCarObvr.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Hides the first date range, chSite and both right-hand group boxes for this report type. The
    ''' hidden values are still read if chSite is unchecked.
    ''' </summary>
    Private Sub optKonsIzl_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optKonsIzl.CheckedChanged
        If optKonsIzl.Checked = True Then
            lblOd.Visible = False
            txtOd.Visible = False
            txtDo.Visible = False
            chSite.Visible = False

            grboxGrupiraj.Visible = False
            grboxSostojba.Visible = False

        Else
            lblOd.Visible = True
            txtOd.Visible = True
            txtDo.Visible = True
            chSite.Visible = True

            grboxGrupiraj.Visible = True
            grboxSostojba.Visible = True
        End If
    End Sub


    ''' <summary>
    ''' Hides the fields SledBankGar does not receive, relabels lblOd and shows the rate. Leaving
    ''' this option reverses that and resets txtKurs to "1" before hiding it.
    ''' </summary>
    Private Sub optSledenje_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optSledenje.CheckedChanged

        If optSledenje.Checked = True Then
            grboxGrupiraj.Visible = False
            grboxSostojba.Visible = False

            lblBrECD.Visible = False
            txtBrECD.Visible = False
            lstObj.Visible = False
            lblArtLevo.Visible = False
            txtArtLevo.Visible = False
            lblImeArtLevo.Visible = False
            chSamoPodzb.Visible = False
            lblIzlOd.Visible = False
            txtIzlOd.Visible = False
            txtIzlDo.Visible = False
            lblch1.Visible = False
            chSite1.Visible = False
            lblOd.Text = resTek.GetStrRob("m-datdok")
            txtKurs.Visible = True
            lblKurs.Visible = True
        Else
            grboxGrupiraj.Visible = True
            grboxSostojba.Visible = True

            lblBrECD.Visible = True
            txtBrECD.Visible = True
            lstObj.Visible = True
            lblArtLevo.Visible = True
            txtArtLevo.Visible = True
            lblImeArtLevo.Visible = True
            chSamoPodzb.Visible = True
            lblIzlOd.Visible = True
            txtIzlOd.Visible = True
            txtIzlDo.Visible = True
            lblch1.Visible = True
            chSite1.Visible = True
            lblOd.Text = resTek.GetStrRob("p-datvl_oddo")
            txtKurs.Text = "1"
            txtKurs.Visible = False
            lblKurs.Visible = False

        End If


    End Sub

    ''' <summary>
    ''' Any change to either date in a pair unchecks that pair's "all" checkbox, so a picked date
    ''' takes effect without a second click.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.Checked = False
    End Sub

    Private Sub txtIzlOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIzlOd.ValueChanged, txtIzlDo.ValueChanged
        chSite1.Checked = False
    End Sub


    ''' <summary>
    ''' Returns the resource keys for the left-hand menu.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-konsdok", _
                   "a-preg_konsig", _
                   "a-pec_konsdok", _
                   "h-F8p", "h-F11", "h-F12"}
    End Function
End Class
