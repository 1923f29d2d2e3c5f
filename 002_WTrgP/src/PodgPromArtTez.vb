' Collects the options for a report on article movement and sends them to one of three calls on
' IzvMater: KontPreg, PromArtTez or PromArtSoSerBr. NacrtajEkran lays out the controls, with the
' serial-number and control-serial fields added only when TekParam allows them. DrugoLoad then
' sets defaults, visibility and the ordering list. The CheckedChanged and Validated handlers keep
' groups of options mutually exclusive and show or hide dependent controls. IzvrsiPrikaz reads
' every control into DaNe flags, date strings and a cTezi code string, and chooses the call from
' chKontPr and chKarticki. RokKontr, SerBrIzv and KontrSer are the state shared between layout,
' handlers and the final call.
Partial Public Class PodgPromArtTez
    Private GreskaProv As New ErrorProvider
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    ''' <summary>
    ''' Only this code field gets GreskaProv, whose ContainerControl is set to this form at the
    ''' start of NacrtajEkran.
    ''' </summary>
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblOd As New Label
    Private lblDo As New Label
    ''' <summary>
    ''' Editing either txtOd or txtDo clears chSite through txtOd_ValueChanged, so a typed document
    ''' date range is used without unchecking the box by hand.
    ''' </summary>
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    ' check boxes za siteON
    Private chSite As New OpstCheckBox
    Private lblArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblArtDo As New Label
    Private lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private lblSoDanok As New Label
    Private WithEvents chSoDanok As New OpstCheckBox
    Private lblPrikCena As New Label
    Private WithEvents chPrikCena As New OpstCheckBox
    Private lblPodr As New Label
    Private WithEvents lstPodr As New OpstListBox
    Private lblDatNalOd As New Label
    Private lblDatNalDo As New Label
    ''' <summary>
    ''' Works like txtOd and txtDo, but clears chSite1 instead.
    ''' </summary>
    Private WithEvents txtDatNalOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatNalDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    ''' <summary>
    ''' Checked by default in DrugoLoad. While it stays checked, IzvrsiPrikaz leaves odDatumNal and
    ''' DoDatumNal as Nothing.
    ''' </summary>
    Private chSite1 As New OpstCheckBox
    Private lblKom As New Label
    Private lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)
    Private lblGr As New Label
    Private lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg As New Label
    Private lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private lblLok As New Label
    Private WithEvents txtLok As New OpstTextBox
    Private lblVred As New Label
    Private WithEvents chVred As New OpstCheckBox
    Private lblSoStavki As New Label
    Private WithEvents chSoStavki As New OpstCheckBox
    Private lblSoPodzbirovi As New Label
    Private WithEvents chSoPodZbirovi As New OpstCheckBox
    Private lblNabCeni As New Label
    Private WithEvents chNabCeni As New OpstCheckBox
    Private lblDecPromet As New Label
    Private WithEvents chDecPromet As New OpstCheckBox
    Private lblRazlCena As New Label
    Private WithEvents chRazlCena As New OpstCheckBox
    Private lblPoGrad As New Label
    Private WithEvents chPoGrad As New OpstCheckBox
    Private lblKontPr As New Label
    Private WithEvents chKontPr As New OpstCheckBox
    Private lblSamoRazl As New Label
    Private WithEvents chSamoRazl As New OpstCheckBox
    Private lblSamoKolic As New Label
    Private WithEvents chSamoKolic As New OpstCheckBox
    Private lblSporKatC As New Label
    Private WithEvents chSporKatC As New OpstCheckBox
    Private lblch As New Label
    Private lblch1 As New Label
    Private lblKarticki As New Label
    Private WithEvents chKarticki As New OpstCheckBox
    Private lblSerBr As New Label
    Private WithEvents txtSerBrOd As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtSerBrDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblIzvDost As New Label
    Private WithEvents chIzvDost As New OpstCheckBox
    Private lblDupliBr As New Label
    Private WithEvents chDupliBr As New OpstCheckBox
    Private lblBezSerBr As New Label
    Private WithEvents chBezSerBr As New OpstCheckBox
    ''' <summary>
    ''' Read once when the form is built. "" hides all control-serial fields. "R" uses only the
    ''' date, "K" only the text, and "2" both. NacrtajEkran sends any other non-empty value to its
    ''' else branch, which adds both fields.
    ''' </summary>
    Private RokKontr As String = TekParam.RokKontr
    Private lblPrikKontrSer As New Label
    Private WithEvents chPrikKontrSer As New OpstCheckBox
    Private lblKontrSer As New Label
    Private txtKontrSer As New OpstTextBox
    Private lblDatKontr As New Label
    Private WithEvents txtDatKontr As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    ''' <summary>
    ''' Filled ByRef by NapraviKontrSer only when chPrikKontrSer is checked at run time, then passed
    ''' to PromArtTez.
    ''' </summary>
    Private KontrSer As String = ""
    Private WithEvents optNe As New OpstRadioButton
    Private WithEvents optPoTezina As New OpstRadioButton
    Private WithEvents optPoKomPak As New OpstRadioButton
    Private WithEvents optPoTransPak As New OpstRadioButton
    Private WithEvents chPrikGrPodg As New OpstCheckBox
    Private grboxPrikaziPo As New GroupBox
    Private WithEvents chPrikNTez As New OpstCheckBox
    Private WithEvents chPrikBTez As New OpstCheckBox
    Private lblAltKolic As New Label
    Private WithEvents optAltKolic As New OpstRadioButton
    Private grboxKont As New GroupBox
    Private grboxArt As New GroupBox
    ''' <summary>
    ''' Together with TekParam.SerBrDali, decides whether the serial-number controls are added in
    ''' NacrtajEkran and whether chKarticki may stay checked.
    ''' </summary>
    Private SerBrIzv As String = TekParam.ZemiStr("SerBrIzv")

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overloads Overrides Function ImeInterno() As String
        ' The result starts with ImeNaUserot, so each value of it gives a different internal name.
        Return ImeNaUserot & "PromArtTez"
    End Function

    Protected Overloads Overrides Function ImeIzvestaj() As String
        ' A title is returned only when chKontPr is checked or indeterminate.
        ' chKontPr_CheckStateChanged calls PrikaziCistoNaslov so the shown title follows the box.
        If chKontPr.CheckState = CheckState.Unchecked Then
            Return ""
        Else
            Return "KONTROLEN PREGLED NA MAGACIN"
        End If
    End Function

    Protected Overloads Overrides Function PregledKadeDef() As String
        Return "G"
    End Function

    Protected Overloads Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        ' The sizes and font set here are the basis for TocnaVisina and for the grboxPrikaziPo
        ' position that DrugoLoad computes later.
        OpstiPodatociForma("meni-prom_art", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)


        ' Left panel: organisation fields, document date range, partner and ordering list, in a
        ' block without a group frame.
        NovContainer(pnlLev)

        NovBezGroup()

        NadoluTekMe(0.01)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' txtDo goes to the right of txtOd and shares lblOd, so the two form one range row. The
        ' serial and nalog ranges below are built the same way.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        ' Both chSite and chSite1 are added with the "prazen" key, and their visible text is
        ' assigned in DrugoLoad.
        DodPoleMe("prazen", 10, lblch, chSite)
        DodPoleOpisMe("komint", 6, lblKom, txtKom, lblImeKom, 10)

        DodPoleMe("p-podr", 10, lblPodr, lstPodr)
        ZavrsiNovBezGroup()


        ' Radio group holding the five option buttons, mixed with checkboxes. It is hidden
        ' whenever chKontPr or chKarticki is checked.
        NovGroupRadio(grboxPrikaziPo, pnlLev, "p-prik")
        DodPoleRadio("prazen", optNe)
        DodPoleCheckBox("sto", chVred)
        DodPoleRadio("p-prik_altkolic", optAltKolic)
        DodPoleRadio("tezina", optPoTezina)
        ' chPrikBTez and chPrikNTez follow optPoTezina and are moved 15 pixels right in DrugoLoad
        ' so they appear under it. They only matter to cTezi while optPoTezina is checked.
        DodPoleCheckBox("mp-bruto", chPrikBTez)
        DodPoleCheckBox("mp-neto", chPrikNTez)

        DodPoleRadio("komercijalno", optPoKomPak)
        DodPoleRadio("transportno", optPoTransPak)
        DodPoleCheckBox("mp-So_danok", chSoDanok)
        DodPoleCheckBox("o-vklrazl", chRazlCena)
        DodPoleCheckBox("p-po_nabceni", chNabCeni)
        DodPoleCheckBox("p-prik_cena", chPrikCena)
        DodPoleCheckBox("p-stavki", chSoStavki)
        DodPoleCheckBox("p-samozb_poorged", chSoPodZbirovi)
        DodPoleCheckBox("p-grupi_podgrupi", chPrikGrPodg)
        ZavrsiGroupRadio(190)

        NovContainer(pnlDesen)

        ' These checkboxes go into grboxKont, which chKarticki_CheckedChanged hides as one block.
        NovGroupCheckBox(grboxKont, pnlDesen, "prazen")

        DodPoleCheckBox("p-samo_decprom", chDecPromet)
        DodPoleCheckBox("p-kont_preg", chKontPr)

        ' chSamoRazl, chSamoKolic and chSporKatC are laid out here but stay hidden until chKontPr
        ' is checked.
        DodPoleCheckBox("p-samo_razl", chSamoRazl)

        DodPoleCheckBox("p-samo_kolic", chSamoKolic)

        DodPoleCheckBox("p-sporso_tekC", chSporKatC)
        ZavrsiGroupCheckBox(190)


        NovGroup(grboxArt, pnlDesen, "meni-art")

        DodPoleOpis("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
        DodPoleOpis("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)
        DodPoleOpis("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        ' The caption comes from AltIm.NajdiOpcImeMaska instead of a fixed resource key.
        DodPoleOpis(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPole("Lokacija", 10, lblLok, txtLok)

        ' When neither flag is "D", these controls are never placed on the form.
        ' chKarticki_CheckedChanged also forces chKarticki back to unchecked in that case.
        If TekParam.SerBrDali = "D" OrElse SerBrIzv = "D" Then
            DodPole("prazen", 18, lblKarticki, chKarticki)
            DodPole("prazen", 18, lblDupliBr, chDupliBr)
            DodPole("prazen", 18, lblBezSerBr, chBezSerBr)
            DodPole("prazen", 18, lblIzvDost, chIzvDost)
            DodPole("prazen", 18, lblPoGrad, chPoGrad)
            DodPole("p-serbr", 7, lblSerBr, txtSerBrOd)
            DodPoleDesnoTxt(1, 7, lblSerBr, txtSerBrDo)
        End If

        ' "R" adds only the date field. "K" adds only the text field, captioned by KontrEBoja. Any
        ' other non-empty value adds both the text and the date field.
        If RokKontr <> "" Then
            DodPole("prazen", 15, lblPrikKontrSer, chPrikKontrSer)
            If RokKontr = "R" Then
                DodPole("m-rok", 8, lblDatKontr, txtDatKontr)
            ElseIf RokKontr = "K" Then
                If TekParam.KontrEBoja = "D" Then
                    DodPoleMe("boja", 18, lblKontrSer, txtKontrSer)
                Else
                    DodPoleMe("p-kontr_br", 18, lblKontrSer, txtKontrSer)
                End If
            Else
                DodPole("p-kontr_br", 10, lblKontrSer, txtKontrSer)
                DodPole("m-rok", 8, lblDatKontr, txtDatKontr)
            End If
        End If

        ZavrsiGroup(390)
        ' The nalog date range sits below the article group, outside any frame.
        NovBezGroup()
        DodPoleMe("m-datnal", 8, lblDatNalOd, txtDatNalOd)
        DodPoleMeDesnoTxt(1, 8, lblDatNalOd, txtDatNalDo)
        DodPoleMe("prazen", 10, lblch1, chSite1)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    ''' <summary>
    ''' Sets defaults after layout. The serial and control-serial controls start hidden, and the
    ''' organisation field is filled from restrictions or parameters.
    ''' </summary>
    Protected Overloads Overrides Sub DrugoLoad()

        ActiveControl = txtOrgEd
        chSite1.Text = resTek.GetStrRob("p-check")
        chSite.Text = resTek.GetStrRob("p-check")

        chSoDanok.Checked = True
        txtDatNalOd.Value = PrvDatumGod(Now)
        ' Here nothing re-checks chSite after the ValueChanged handler clears it. The document
        ' date range therefore starts active, from the first day of the current year.
        txtOd.Value = PrvDatumGod(Now)
        chSite1.CheckState = CheckState.Checked

        ' The sources are tried in order: a restriction from Zemi makes both organisation fields
        ' read-only; then DefOrg; then DefGrOrg; and if none is set, organisation "1".
        If Zemi.OgraniciSamoNaOrgedIzv <> "" Then
            txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedIzv
            txtOrgEd.ReadOnly = True
            txtGOrgEd.ReadOnly = True
        ElseIf TekParam.DefOrg <> "" Then
            txtOrgEd.Text = TekParam.DefOrg
        ElseIf TekParam.DefGrOrg <> "" Then
            txtGOrgEd.Text = TekParam.DefGrOrg
        Else
            txtOrgEd.Text = "1"
        End If

        chVred.Checked = True
        chRazlCena.Checked = True
        chSoStavki.CheckState = CheckState.Checked
        ' Subtotals start hidden and become visible only through the handlers, when txtGOrgEd
        ' holds text.
        chSoPodZbirovi.Visible = False
        If TekParam.PrikNabCIzl = "D" Then
            chNabCeni.Visible = True
            chNabCeni.CheckState = CheckState.Checked
        Else
            chNabCeni.Visible = False
        End If
        ' Checked but hidden. chKontPr_CheckStateChanged shows it and rechecks it. IzvrsiPrikaz
        ' passes its value only to KontPreg.
        chSamoRazl.Checked = True
        chSamoRazl.Visible = False
        chSamoKolic.Visible = False
        chSporKatC.Visible = False
        chSporKatC.Visible = False
        txtSerBrOd.Visible = False
        txtSerBrDo.Visible = False
        lblSerBr.Visible = False

        chKarticki.Text = resTek.GetStrRob("p-so_serbr")
        chIzvDost.Text = resTek.GetStrRob("p-izv_dost")
        chIzvDost.Visible = False
        chPoGrad.Text = resTek.GetStrRob("p-prod_pograd")
        chPoGrad.Visible = False
        chDupliBr.Text = resTek.GetStrRob("p-dupli_br")
        chDupliBr.Visible = False
        chBezSerBr.Text = resTek.GetStrRob("p-kart_bez_serbr")
        chBezSerBr.Visible = False
        chPrikBTez.Left += 15
        chPrikNTez.Left += 15

        ' The control-serial fields start hidden. Their checkbox caption depends on whether
        ' KontrEBoja is "D".
        If RokKontr <> "" Then
            VidiNevidiKontrSer(DaNe.Ne)
            If TekParam.KontrEBoja = "D" Then
                chPrikKontrSer.Text = resTek.GetStrRob("p-so_boja")
            Else
                chPrikKontrSer.Text = resTek.GetStrRob("p-so_kontrser")
            End If
        End If
        If TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) = "N" Then
            chNabCeni.Checked = False
            chNabCeni.Visible = False
        End If

        lblPodr.Height += 5

        ' optNe is the default display mode. PopolniListi loads the two-entry ordering list used
        ' when serial cards are off.
        optNe.Checked = True
        PopolniListi()

        IminjataPostavi()
        ' Must run after layout, because it places the display group 5 pixels to the right of the
        ' base form's grpKadePrikazi.
        grboxPrikaziPo.Left = grpKadePrikazi.Left + grpKadePrikazi.Width + 5

    End Sub

    ''' <summary>
    ''' Assigns fixed short Name strings to the listed controls, independent of their field names.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtKom.Name = "tKom"
        txtGr.Name = "tGr"
        txtPodg.Name = "tPodg"
        txtLok.Name = "tLok"
        chPrikKontrSer.Name = "cPrikKontrSer"
        chIzvDost.Name = "cIzvDost"
        chPoGrad.Name = "cPoGrad"
        chSoDanok.Name = "cSoDanok"
        chPrikCena.Name = "cPrikCena"
        chVred.Name = "cVred"
        chRazlCena.Name = "cRazlCena"
        chSoStavki.Name = "cSoStavki"
        chSoPodZbirovi.Name = "cSoPodzbirovi"
        optAltKolic.Name = "cAltKolic"
        chDecPromet.Name = "cDecPromet"
        chKarticki.Name = "cKarticki"
        chDupliBr.Name = "cDupliBr"
        chBezSerBr.Name = "cBezSerBr"
        lstPodr.Name = "olbPodr"
        optNe.Name = "oNe"
        optPoTezina.Name = "oPoTezina"
        optPoKomPak.Name = "oPoKomPak"
        optPoTransPak.Name = "oPoTransPak"
        chPrikGrPodg.Name = "cPrikGrPodg"
        grboxPrikaziPo.Name = "gPrikaziPo"
    End Sub


    ''' <summary>
    ''' The entry order matters. IzvrsiPrikaz maps the list by index, not by ValueMember: index 1
    ''' gives PoIme and anything else gives PoSifra.
    ''' </summary>
    Private Sub PopolniListi()
        Dim tekst As New ArrayList
        lstPodr.Font = New Font(TekProm.fontTekNum, 9)
        With tekst
            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), "artikli"))
            .Add(New ArrListBox(resTek.GetStrRob("Ime"), "ime"))
        End With
        With lstPodr
            .DataSource = tekst
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    ''' <summary>
    ''' Used while chKarticki is checked. The codes are empty, so only position counts: 0 gives
    ''' PoSifra, 1 gives PoKomintent, and any other index gives PoDatDok.
    ''' </summary>
    Private Sub PopolniListiSerBr()
        Dim tekst As New ArrayList
        lstPodr.Font = New Font(TekProm.fontTekNum, 9)
        With tekst
            .Add(New ArrListBox(resTek.GetStrRob("p-serbr"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("komint"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("m-datdok"), ""))
        End With
        With lstPodr
            .DataSource = tekst
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With

    End Sub

    Protected Overloads Overrides Sub NaknPoPotv()
        ' After confirmation, focus returns to the organisation field, the same field DrugoLoad
        ' focuses first.
        ActiveControl = txtOrgEd
    End Sub


    Protected Overloads Overrides Function TocnaVisina() As Int32
        Return ZgolemenaVisina(2.9)
    End Function

    ''' <summary>
    ''' Turns the controls into arguments and calls one report. Each DaNe starts at a default and
    ''' flips only when its control differs from that default.
    ''' </summary>
    Protected Overloads Overrides Sub IzvrsiPrikaz()
        ' DaDan2 is always True, so "x.Checked = DaDan2" is the same test as x.Checked.
        Dim DaDan2 As Boolean = True
        Dim cPoDatNal As DaNe = DaNe.Da
        Dim OdDatum As String, DoDatum As String, odDatumNal As String, DoDatumNal As String
        Dim Pod As Podreduvanje = Podreduvanje.PoSifra
        Dim cCena As DaNe = DaNe.Ne, cPoGrad As DaNe = DaNe.Ne, cPoIzvDost As DaNe = DaNe.Ne, cDupliBr As DaNe = DaNe.Ne, cBezSerBr As DaNe = DaNe.Ne
        Dim cSporCenKatC As DaNe = DaNe.Da
        Dim cSoPodzbirovi As DaNe = DaNe.Da
        Dim cDecPromet As DaNe = DaNe.Ne, cTezi As String = ""
        Dim cSektVazn As DaNe = DaNe.Ne, cSamoRazl As DaNe = DaNe.Da, cSoDanok As DaNe = DaNe.Da, cSamoKolic As DaNe = DaNe.Ne, cKontrSer As DaNe = DaNe.Ne, cRazliCeni As DaNe = DaNe.Da, cNabCeni As DaNe = DaNe.Da
        Dim cGrPodg As DaNe = DaNe.Ne
        ' The ordering comes from lstPodr.TopIndex. With chKarticki checked, 0, 1 and other values
        ' give PoSifra, PoKomintent and PoDatDok. Otherwise only 1 changes the default, to PoIme.
        If chKarticki.Checked = DaDan2 Then
            If lstPodr.TopIndex = 0 Then
                Pod = Podreduvanje.PoSifra
            ElseIf lstPodr.TopIndex = 1 Then
                Pod = Podreduvanje.PoKomintent
            Else
                Pod = Podreduvanje.PoDatDok
            End If
        Else
            If lstPodr.TopIndex = 1 Then
                Pod = Podreduvanje.PoIme
            End If
        End If

        If chSoDanok.Checked = False Then
            cSoDanok = DaNe.Ne
        End If
        If chPrikKontrSer.Checked = DaDan2 Then
            cKontrSer = DaNe.Da
            ' KontrSer is rebuilt from the current date and text before any report call, and is
            ' passed on only to PromArtTez.
            NapraviKontrSer(KontrSer, txtDatKontr.Value, txtKontrSer.Text)
        End If
        ' Dates are converted only when the matching "all" box is unchecked. Otherwise the strings
        ' stay Nothing, which is how an open range is passed on.
        If chSite.CheckState = CheckState.Unchecked Then
            OdDatum = Convert.ToString(txtOd.Value)
            DoDatum = Convert.ToString(txtDo.Value)
        End If
        If chSite1.CheckState = CheckState.Unchecked Then
            odDatumNal = Convert.ToString(txtDatNalOd.Value)
            DoDatumNal = Convert.ToString(txtDatNalDo.Value)
        End If
        ' cPoDatNal is driven by chVred, not by a nalog-date control.
        If chVred.Checked = False Then
            cPoDatNal = DaNe.Ne
        End If
        If chSoStavki.Checked = DaDan2 Then
            cSektVazn = DaNe.Da
        End If
        If chSoPodZbirovi.Checked = False Then
            cSoPodzbirovi = DaNe.Ne
        End If
        If chNabCeni.Checked = False Then
            cNabCeni = DaNe.Ne
        End If
        If chSamoRazl.Checked = False Then
            cSamoRazl = DaNe.Ne
        End If
        If chSporKatC.Checked = False Then
            cSporCenKatC = DaNe.Ne
        End If
        If chSamoKolic.Checked = DaDan2 Then
            cSamoKolic = DaNe.Da
        End If
        If chDecPromet.Checked = DaDan2 Then
            cDecPromet = DaNe.Da
        End If
        If chPrikCena.Checked = DaDan2 Then
            cCena = DaNe.Da
        End If
        If chIzvDost.Checked = DaDan2 Then
            cPoIzvDost = DaNe.Da
        End If

        If chPoGrad.Checked = DaDan2 Then
            cPoGrad = DaNe.Da
        End If
        If chDupliBr.Checked = DaDan2 Then
            cDupliBr = DaNe.Da
        End If
        If chBezSerBr.Checked = DaDan2 Then
            cBezSerBr = DaNe.Da
        End If

        If chRazlCena.Checked = False Then
            cRazliCeni = DaNe.Ne
        End If

        ' cTezi collects the display codes. Weight mode sets "NT," or "BT,". Because "=" is used
        ' here, a checked chPrikBTez replaces "NT,", although the handlers keep the two exclusive.
        ' Commercial or transport packing adds "KP," or "TP,".
        If optPoTezina.Checked = DaDan2 Then
            If chPrikNTez.Checked = DaDan2 Then cTezi = "NT,"
            If chPrikBTez.Checked = DaDan2 Then cTezi = "BT,"
        ElseIf optPoKomPak.Checked = DaDan2 Then
            cTezi &= "KP,"
        ElseIf optPoTransPak.Checked = DaDan2 Then
            cTezi &= "TP,"
        End If

        ' Example: weight mode with gross weight and chVred checked gives "BT,VR". optNe with
        ' chVred checked gives "VV". optAltKolic with chVred unchecked gives "AK".
        If chVred.Checked = DaDan2 AndAlso cTezi = "" Then
            cTezi &= "VV"
        ElseIf chVred.Checked = DaDan2 Then
            cTezi &= "VR"
        End If

        If optAltKolic.Checked = DaDan2 Then
            cTezi &= "AK"
        End If

        If chPrikGrPodg.Checked = DaDan2 Then cGrPodg = DaNe.Da

        ' An indeterminate chKontPr also selects KontPreg. Serial cards decide between the other
        ' two calls only when chKontPr is unchecked.
        If chKontPr.CheckState <> CheckState.Unchecked Then
            ' The last three arguments are fixed as DaNe.Ne and two empty strings. This call
            ' receives no cTezi, control serial, price or sold-at-price flags.
            IzvMater.KontPreg(KadeIzv, txtOrgEd.Text.Trim, OdDatum, DoDatum, Pod, cSoDanok, txtArtOd.Text.Trim, txtArtDo.Text.Trim, odDatumNal, DoDatumNal, txtKom.Text.Trim, txtGr.Text.Trim, txtPodg.Text.Trim, txtLok.Text.Trim, cPoDatNal, txtGOrgEd.Text.Trim, cSektVazn, cSoPodzbirovi, cNabCeni, cSamoRazl, cSamoKolic, cSporCenKatC, DaNe.Ne, "", "")
        Else

            If chKarticki.Checked = False Then

                IzvMater.PromArtTez(KadeIzv, txtOrgEd.Text.Trim, OdDatum, DoDatum, Pod, cSoDanok, txtArtOd.Text.Trim, txtArtDo.Text.Trim, odDatumNal, DoDatumNal, txtKom.Text.Trim, txtGr.Text.Trim, txtPodg.Text.Trim, txtLok.Text.Trim, cPoDatNal, txtGOrgEd.Text.Trim, cSektVazn, cSoPodzbirovi, cNabCeni, cDecPromet, cCena, cKontrSer, KontrSer, cRazliCeni, cTezi, cGrPodg)
            Else
                ' This call takes txtGOrgEd untrimmed, plus the serial range texts and the four
                ' serial-card options. It ignores the nalog dates, group, subgroup, location and
                ' the weight codes.
                IzvMater.PromArtSoSerBr(KadeIzv, txtOrgEd.Text.Trim, txtGOrgEd.Text, OdDatum, DoDatum, Pod, txtArtOd.Text.Trim, txtArtDo.Text.Trim, txtKom.Text.Trim, cSektVazn, txtSerBrOd.Text, txtSerBrDo.Text, cPoIzvDost, cDupliBr, cBezSerBr, cPoGrad)
            End If
        End If
    End Sub

    ''' <summary>
    ''' One handler serves both ends of the document date range.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged

        chSite.CheckState = CheckState.Unchecked

    End Sub

    Private Sub txtDatNalOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalOd.ValueChanged, txtDatNalDo.ValueChanged

        chSite1.CheckState = CheckState.Unchecked

    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        ' The organisation and the organisation group exclude each other. Entering an organisation
        ' clears the group, and hides and unchecks subtotals when PrikNabCIzl is "D" and control
        ' serials are off.
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
            If chPrikKontrSer.Checked = False AndAlso TekParam.PrikNabCIzl = "D" Then
                chSoPodZbirovi.CheckState = CheckState.Unchecked
                chSoPodZbirovi.Visible = False
            End If
        End If
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        ' Entering a group clears the organisation. Checking subtotals here also unchecks
        ' chSoStavki through chSoPodZbirovi_CheckStateChanged. Emptying the group hides subtotals
        ' again.
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
            If chPrikKontrSer.Checked = False Then
                If TekParam.PrikNabCIzl = "D" Then
                    chSoPodZbirovi.Visible = True
                    chSoPodZbirovi.CheckState = CheckState.Checked
                End If
            End If
        Else
            If TekParam.PrikNabCIzl = "D" Then
                chSoPodZbirovi.CheckState = CheckState.Unchecked
                chSoPodZbirovi.Visible = False
            End If
        End If
    End Sub

    Private Sub chSoPodZbirovi_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chSoPodZbirovi.CheckStateChanged
        ' Pairs with chSoStavki_CheckStateChanged: checking either subtotals or items unchecks the
        ' other.
        If chSoPodZbirovi.CheckState = CheckState.Checked Then
            chSoStavki.CheckState = CheckState.Unchecked
        End If
    End Sub

    Private Sub chKontPr_CheckStateChanged(sender As Object, e As EventArgs) Handles chKontPr.CheckStateChanged
        ' Checking shows the three chKontPr sub-options with fixed defaults, hides the display
        ' group and clears the weight choices. Unchecking only hides the sub-options and keeps
        ' their values.
        If chKontPr.CheckState = CheckState.Checked Then

            chSamoRazl.Visible = True
            chSamoRazl.Checked = True


            chSporKatC.Visible = True
            chSporKatC.Checked = True
            chSamoKolic.Visible = True
            chSamoKolic.Checked = False
            grboxPrikaziPo.Visible = False
            chPrikNTez.Checked = False
            chPrikBTez.Checked = False

        Else
            chSporKatC.Visible = False
            chSamoKolic.Visible = False
            chSamoRazl.Visible = False
            grboxPrikaziPo.Visible = True

        End If

        ' Runs after the toggle so the title from ImeIzvestaj matches the new state of chKontPr.
        PrikaziCistoNaslov()

    End Sub

    Private Sub chDecPromet_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chDecPromet.CheckedChanged
        Dim DaDan2 As Boolean = True
        ' Unchecking chKontPr here fires chKontPr_CheckStateChanged, which hides its sub-options
        ' and restores the display group.
        If chDecPromet.Checked = DaDan2 Then
            chKontPr.Checked = False
        End If

    End Sub

    Private Sub chVred_Checked(ByVal sender As Object, ByVal e As System.EventArgs) Handles chVred.CheckedChanged
        ' Applies only when PrikNabCIzl is "D". Turning chVred off hides purchase prices and
        ' offers alternative quantity. Turning it on clears alternative quantity and shows
        ' purchase prices only if the user has that privilege.
        If TekParam.PrikNabCIzl = "D" Then
            If chVred.Checked = False Then
                chNabCeni.Checked = False
                chNabCeni.Visible = False

                optAltKolic.Visible = True
            Else
                optAltKolic.Checked = False
                optAltKolic.Visible = False

                chNabCeni.Visible = TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) <> "N"
            End If
        End If
    End Sub
    Private Sub chSoStavki_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chSoStavki.CheckStateChanged

        ' Besides the exclusivity with subtotals, every state change re-derives subtotal
        ' visibility from whether txtGOrgEd has text.
        If chSoStavki.CheckState = CheckState.Checked Then
            chSoPodZbirovi.CheckState = CheckState.Unchecked
        End If
        If txtGOrgEd.Text.Trim <> "" Then chSoPodZbirovi.Visible = True Else chSoPodZbirovi.Visible = False

    End Sub

    Private Sub chKarticki_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chKarticki.CheckedChanged
        Dim DaDan2 As Boolean = True
        ' If serial numbers are not enabled, the box is forced off. This assignment re-enters the
        ' handler, and the second pass runs the Else branch.
        If TekParam.SerBrDali <> "D" AndAlso SerBrIzv <> "D" Then chKarticki.Checked = False
        ' Checking switches the form to serial-card mode. Serial options appear; value, price,
        ' grouping, location, nalog-date and display controls hide; control serials are unchecked;
        ' the ordering list is reloaded with three serial entries.
        If chKarticki.Checked = DaDan2 Then
            lblSerBr.Visible = True
            lblSerBr.Visible = True
            txtSerBrOd.Visible = True
            txtSerBrDo.Visible = True
            chIzvDost.Visible = True
            chPoGrad.Visible = True
            chDupliBr.Visible = True
            chBezSerBr.Visible = True
            chSoDanok.Visible = False
            chVred.Visible = False
            chRazlCena.Visible = False
            chNabCeni.Visible = False
            chPrikCena.Visible = False
            chSoPodZbirovi.Visible = False
            grboxKont.Visible = False
            lblGr.Visible = False
            lblImeGr.Visible = False
            txtGr.Visible = False
            lblPodg.Visible = False
            lblImePodg.Visible = False
            txtPodg.Visible = False
            lblLok.Visible = False
            txtLok.Visible = False
            lblDatNalOd.Visible = False
            txtDatNalOd.Visible = False
            txtDatNalDo.Visible = False
            chSite1.Visible = False
            chPrikKontrSer.Checked = False
            grboxPrikaziPo.Visible = False
            chPrikNTez.Checked = False
            chPrikBTez.Checked = False
            PopolniListiSerBr()
        Else
            ' The serial options are unchecked before being hidden, so IzvrsiPrikaz cannot pass a
            ' hidden serial flag. The normal controls and the two-entry list then come back.
            chIzvDost.Checked = False
            chIzvDost.Visible = False
            chPoGrad.Checked = False
            chPoGrad.Visible = False
            chDupliBr.Checked = False
            chDupliBr.Visible = False
            chBezSerBr.Checked = False
            chBezSerBr.Visible = False
            lblSerBr.Visible = False
            txtSerBrOd.Visible = False
            txtSerBrDo.Visible = False
            chSoDanok.Visible = True
            chVred.Visible = True
            chRazlCena.Visible = True
            ' Purchase-price visibility depends only on the privilege check here, and subtotals
            ' reappear only when a group is entered.
            chNabCeni.Visible = TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) <> "N"
            chPrikCena.Visible = True
            If txtGOrgEd.Text <> "" Then chSoPodZbirovi.Visible = True
            grboxKont.Visible = True
            lblGr.Visible = True
            lblImeGr.Visible = True
            txtGr.Visible = True
            lblPodg.Visible = True
            lblImePodg.Visible = True
            txtPodg.Visible = True
            lblLok.Visible = True
            txtLok.Visible = True
            lblDatNalOd.Visible = True
            txtDatNalOd.Visible = True
            txtDatNalDo.Visible = True
            chSite1.Visible = True
            grboxPrikaziPo.Visible = True
            PopolniListi()
        End If

    End Sub

    Private Sub chPrikKontrSer_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPrikKontrSer.CheckedChanged
        Dim DaDan2 As Boolean = True
        ' Control-serial mode forces items on and subtotals off, then hides both. It also turns
        ' off serial cards, value display and price difference. Unchecking shows items and price
        ' difference again.
        If chPrikKontrSer.Checked = DaDan2 Then
            VidiNevidiKontrSer(DaNe.Da)
            chSoStavki.Checked = True
            chSoPodZbirovi.Checked = False
            chSoStavki.Visible = False
            chSoPodZbirovi.Visible = False
            chKarticki.Checked = False
            chVred.Checked = False
            chRazlCena.Checked = False
            chRazlCena.Visible = False
        Else
            VidiNevidiKontrSer(DaNe.Ne)
            chSoStavki.Visible = True
            chRazlCena.Visible = True
            If txtGOrgEd.Text <> "" Then chSoPodZbirovi.Visible = True
        End If
    End Sub

    Private Sub chPoGrad_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPoGrad.CheckedChanged
        Dim DaDan2 As Boolean = True
        ' chPoGrad, chIzvDost, chDupliBr and chBezSerBr are mutually exclusive: checking one
        ' unchecks the other three. Each of them hides chSoStavki while checked.
        If chPoGrad.Checked = DaDan2 Then
            chSoStavki.Visible = False
            chDupliBr.Checked = False
            chBezSerBr.Checked = False
            chIzvDost.Checked = False
        Else
            chSoStavki.Visible = True
        End If
    End Sub
    Private Sub chIzvDost_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chIzvDost.CheckedChanged
        Dim DaDan2 As Boolean = True
        If chIzvDost.Checked = DaDan2 Then
            chSoStavki.Visible = False
            chDupliBr.Checked = False
            chBezSerBr.Checked = False
            chPoGrad.Checked = False
        Else
            chSoStavki.Visible = True
        End If
    End Sub
    Private Sub chDupliBr_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chDupliBr.CheckedChanged
        Dim DaDan2 As Boolean = True
        ' Duplicate numbers also hide the ordering list, so the sort entry has no effect in this
        ' mode.
        If chDupliBr.Checked = DaDan2 Then
            chSoStavki.Visible = False
            chIzvDost.Checked = False
            chPoGrad.Checked = False
            chBezSerBr.Checked = False
            lblPodr.Visible = False
            lstPodr.Visible = False
        Else
            lblPodr.Visible = True
            lstPodr.Visible = True
            chSoStavki.Visible = True
        End If
    End Sub
    Private Sub chBezSerBr_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chBezSerBr.CheckedChanged
        Dim DaDan2 As Boolean = True
        ' Without-serial mode hides both the serial range and the ordering list. Unchecking shows
        ' them all again.
        If chBezSerBr.Checked = DaDan2 Then
            chSoStavki.Visible = False
            chDupliBr.Checked = False
            chIzvDost.Checked = False
            chPoGrad.Checked = False
            lblSerBr.Visible = False
            txtSerBrOd.Visible = False
            txtSerBrDo.Visible = False
            lblPodr.Visible = False
            lstPodr.Visible = False
        Else
            chSoStavki.Visible = True
            lblSerBr.Visible = True
            txtSerBrOd.Visible = True
            txtSerBrDo.Visible = True
            lblPodr.Visible = True
            lstPodr.Visible = True
        End If
    End Sub

    Private Sub NapraviKontrSer(ByRef KontrSer As String, ByVal Rok As Date, ByVal KontrBr As String)
        ' Prefixes the value by mode. With RokKontr "2", a date and KontrBr "A1" give "DD>" &
        ' DatumVoStrDMY(Rok) & "A1". Any other mode leaves KontrSer as it was.
        If RokKontr = "" Then Exit Sub
        If RokKontr = "R" Then
            KontrSer = "RR>" & DatumVoStrDMY(Rok)
        ElseIf RokKontr = "K" Then
            KontrSer = "KK>" & KontrBr
        ElseIf RokKontr = "2" Then
            KontrSer = "DD>" & DatumVoStrDMY(Rok) & KontrBr
        End If
    End Sub

    Private Sub VidiNevidiKontrSer(ByVal Prikazi As DaNe)
        ' Shows the fields that match RokKontr. Whenever the text field is hidden, its text is
        ' cleared, so a stale control number cannot reach NapraviKontrSer.
        If Prikazi = DaNe.Da Then
            If RokKontr = "R" Then
                lblDatKontr.Visible = True
                txtDatKontr.Visible = True
                lblKontrSer.Visible = False
                txtKontrSer.Text = ""
                txtKontrSer.Visible = False
            ElseIf RokKontr = "K" Then
                lblDatKontr.Visible = False
                txtDatKontr.Visible = False
                lblKontrSer.Visible = True
                txtKontrSer.Visible = True
            ElseIf RokKontr = "2" Then
                lblDatKontr.Visible = True
                txtDatKontr.Visible = True
                lblKontrSer.Visible = True
                txtKontrSer.Visible = True
            Else
                lblDatKontr.Visible = False
                txtDatKontr.Visible = False
                lblKontrSer.Visible = False
                txtKontrSer.Text = ""
                txtKontrSer.Visible = False
            End If
        Else
            lblDatKontr.Visible = False
            txtDatKontr.Visible = False
            lblKontrSer.Visible = False
            txtKontrSer.Text = ""
            txtKontrSer.Visible = False
        End If
    End Sub

    Private Sub optPoTezina_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPoTezina.CheckedChanged
        ' Choosing weight mode defaults to gross weight. Leaving it clears both weight boxes, so
        ' neither "NT," nor "BT," reaches cTezi.
        If optPoTezina.Checked = False Then
            chPrikNTez.Checked = False
            chPrikBTez.Checked = False
        Else
            chPrikBTez.Checked = True
        End If
    End Sub

    Private Sub chPrikNTez_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPrikNTez.CheckedChanged
        Dim DaDan2 As Boolean = True
        ' Together with chPrikBTez_CheckedChanged, keeps net and gross weight exclusive.
        If chPrikNTez.Checked = DaDan2 Then
            chPrikBTez.Checked = False
        End If
    End Sub
    Private Sub chPrikBTez_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPrikBTez.CheckedChanged
        Dim DaDan2 As Boolean = True
        If chPrikBTez.Checked = DaDan2 Then
            chPrikNTez.Checked = False
        End If
    End Sub

    Protected Overloads Overrides Function DefMeniLevo() As String()
        ' The first entry is an empty string, followed by seven menu keys.
        Return New String() {"", "a-pregorg", "a-pregart", "a-kartart", "a-pregtipdok", "a-analmatdok", "a-ispfakt", "a-kalk"}
    End Function

    Private Sub chPrikGrPodg_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPrikGrPodg.CheckedChanged
        Dim DaDan2 As Boolean = True
        ' Showing groups and subgroups forces items on, which unchecks subtotals through
        ' chSoStavki_CheckStateChanged.
        If chPrikGrPodg.Checked = DaDan2 Then
            chSoStavki.Checked = True
        End If
    End Sub

End Class
