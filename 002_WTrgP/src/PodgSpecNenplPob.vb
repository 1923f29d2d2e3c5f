' Builds a report-filter form for open unpaid items per business partner (names suggest customers
' and suppliers), collects the user's choices and hands them all to IzvFin.SpecNenplPob in a
' single call. NacrtajEkran lays out the controls in a left panel and a three-tab right panel, and
' DrugoLoad then sets captions, default values and initial visibility. Many CheckedChanged and
' Validated handlers keep groups of options exclusive or hidden, so changing one box often sets
' others and sets off their handlers in turn. When the report runs, IzvrsiPrikaz converts every
' box into a DaNe flag and first calls KojaSkala and then DajMaxSkala, which share the sKojaSkala
' and MaxSkala fields. ImeParBaza is cleared for one run when the parallel-database box is off and
' is read back from parameters afterwards.
Partial Public Class PodgSpecNenplPob

    Inherits PodgOpst

#Region "Form variables"

    ''' <summary>
    ''' Created and used only in PostaviPrivFilt, where it receives the form and the current option
    ''' through RazresiPrivil.
    ''' </summary>
    Dim cPrivFilt As PrivFilt
    ''' <summary>
    ''' Parallel-database name read from parameters at construction. A blank value keeps chParBaza
    ''' and chPrikZaedno out of the layout, IzvrsiPrikaz empties it for one run when chParBaza is
    ''' unchecked, and it is then reloaded.
    ''' </summary>
    Dim ImeParBaza As String = TekParam.ZemiStr("Paralelna_Baza")
    ''' <summary>
    ''' Day-scale string with a trailing comma. KojaSkala writes it, DajMaxSkala reads it, and it is
    ''' passed to the report.
    ''' </summary>
    Dim sKojaSkala As String
    ''' <summary>
    ''' The last value in sKojaSkala with its spaces and commas removed, computed by DajMaxSkala,
    ''' e.g. "90" for "30,60,90,".
    ''' </summary>
    Dim MaxSkala As String

    ''' <summary>
    ''' When this parameter equals "D" exactly (it is not trimmed), the bank field is left out of
    ''' the layout.
    ''' </summary>
    Dim KomBanSif As String = TekParam.ZemiStr("kom_banki_sifr")
    ''' <summary>
    ''' Trimmed, so a value of "D " still counts as "D" and turns on the group button panel in
    ''' DodajPanelGrKupArt.
    ''' </summary>
    Dim PrikGrKup As String = TekParam.ZemiStr("PrikgrKup").Trim()

    ''' <summary>
    ''' Stays Nothing until the wPopUpKomint popup raises VratiPodatoci. It is then passed unchanged
    ''' to the report.
    ''' </summary>
    Dim GrKupObj As String

    Dim GrArt As String

    ''' <summary>
    ''' A non-blank parameter value replaces the "T" default that DrugoLoad puts in txtIstTek.
    ''' </summary>
    Dim bSkalaTekIstor As String = TekParam.ZemiStr("SkalaTekIstor")

#End Region

#Region "Constructor"

    ''' <summary>
    ''' AktMoznost goes to the base form; PostaviPrivFilt later reads it back as Me.AktMoznost for
    ''' the privilege check.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

#Region "overloaded-eni on Form"

    ''' <summary>
    ''' The internal name joins ImeNaUserot directly to the fixed suffix, with no separator.
    ''' </summary>
    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & "SpecNenplPob"
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Function PregledKadeDef() As String
        Return "E"
    End Function

    ''' <summary>
    ''' Layout is sequential: each NovBezGroup/NovGroup call must be closed by its matching Zavrsi
    ''' call before the next container or group is opened, and controls appear in the order of the
    ''' Dod calls.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)

        NovBezGroup()

        NadoluTekMe(0.05)
        ' Code field that picks the side of the report: only "1" later maps to Kupuvac and any
        ' other text to Dobavuvac. chKupDob sits on the same row to its right.
        DodPoleOpisMe("p-kup_dob", 2, lblSifZa, txtSifZa, lblImeSifZa, 15)
        DodPoleMeDesnoTxt(1, 13, lblKupDob, chKupDob)
        DodPoleMe("prazen", 13, lblSoPodzbir, chSoPodzbir)


        ' Partner code range; IzvrsiPrikaz passes the from and to codes trimmed.
        DodPoleMe("komint", 6, lblSifra, txtSifraOd)
        DodPoleMeDesnoTxt(1, 6, lblSifra, txtSifraDo)
        DodPoleMe("prazen", 30, lblImeKomOd, lblImeKomOd)
        DodPoleOpisMe("m-kto_anal", 8, lblKto, txtKto, lblImeKto, 10)
        ' Counter-account field; DrugoLoad hides it and only chKupDob_CheckedChanged shows it
        ' again.
        DodPoleOpisMe("m-kto_anal", 8, lblKtoKontra, txtKtoKontra, lblImeKtoKontra, 10)
        DodPoleOpisMe("m-nivo", 3, lblNivo, txtNivo, lblImeNivo, 10)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komerc"), 6, lblPatnik, txtPat, lblImePat, 10)
        DodPoleOpisMe("prazen", 2, lblIstTek, txtIstTek, lblOpisIstTek, 10)
        DodPoleMe("prazen", 5, lblNadPodX, txtNadPodX)
        DodPoleMe("prazen", 15, lblRokOdKomint, chRokOdKomint)
        DodPoleMe("p-zakl_so", 8, lblDatDokOd, txtDatDokDo)
        DodPoleMe("p-dat_presm", 8, lblDatPresm, txtDatPresm)


        ZavrsiNovBezGroup()


        ' Two-way choice of invoice date or due date; IzvrsiPrikaz turns optPoDatFakt into
        ' PoDatFatk and treats anything else as due date.
        NovGroupRadio(grboxDesenI, pnlLev, "prazen")
        DodPoleRadio("qwe", optPoDatFakt)
        DodPoleRadio("qwe", optPoDatDosp)
        ZavrsiGroupRadio(190)

        ' Adds the group button panel only when PrikGrKup is "D".
        DodajPanelGrKupArt()



        NovContainer(pnlDesen)
        NovTabCelAnchorGore(MojTabCel, 570)

        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)

        ' Fixed-period radios. Their Text values, not their names, become the scale in KojaSkala
        ' when no list item is checked.
        NovGroupRadio(grboxDesen, MojTabOsnoven, "prazen")

        DodPoleRadio("p-perI", optI)
        DodPoleRadio("p-perII", optII)
        DodPoleRadio("p-perIII", optIII)
        DodPoleRadio("p-perIV", optIV)

        ' optV and chKonsol are laid out only when DaliAvic is "D"; other code still reads both
        ' controls unconditionally.
        If TekParam.DaliAvic = "D" Then
            DodPoleRadio("p-perV", optV)
        End If

        ZavrsiGroupRadio(300)

        NovGroup(grboxDesenII, MojTabOsnoven, "prazen")

        ' Checked list of day scales filled by PopolniListi; checking an item clears the period
        ' radios through lstSkala_ItemCheck.
        DodPole("p-vrem_skala", 10, lblSkala, lstSkala)
        NadoluTekMe(2.3)

        ZavrsiGroup(300)


        NovBezGroup()


        DodPoleMe("prazen", 10, lblPoIOS, chPoIOS)
        DodPoleMeDesno("prazen", 12, lblIOSNaDatum, chIOSNaDatum)
        lblIOSNaDatum.AutoSize = True


        If TekParam.DaliAvic = "D" Then
            DodPoleMeDesno("prazen", 10, lblKonsol, chKonsol)
            chKonsol.Left = lblPoIOS.Left
            chKonsol.Text = resTek.GetStrRob("konsolidirano")
            chKonsol.BringToFront()
        End If

        DodPoleMe("prazen", 18, lblUplDoDatPresm, chUplDoDatPresm)


        ' Bank field is omitted when KomBanSif is "D"; txtBanka.Text is still read and trimmed in
        ' IzvrsiPrikaz.
        If KomBanSif <> "D" Then
            DodPoleMe("m-banka", 5, lblBanka, txtBanka)
        End If
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGrOrgEd, txtGrOrgEd, lblImeGrOrgEd, 10)
        DodPoleMe("m-kto_anal", 12, lblKonta, lstKonta)

        NadoluTekMe(1.3)
        DodPoleMe("m-TipDok", 16, lblTipDok, lstTipDok)
        NadoluTekMe(3.5)
        DodPoleMe("p-podr", 10, lblPodr, lstPodr)

        ZavrsiNovBezGroup()

        ' Second tab holds display options whose visibility the CheckedChanged handlers control.
        NovTabEden("p-dr_opcii", MojTabPrv, MojTabCel)
        NovContainer(MojTabPrv)

        NovGroupCheckBox(grboxDesenIII, MojTabPrv, "p-prik")

        ' Parallel-database options exist only when a parallel database name is configured.
        If ImeParBaza.Trim <> "" Then
            DodPoleCheckBox("p-par_baza", chParBaza)
            DodPoleCheckBox("p-prik_zaedno", chPrikZaedno)
            NadoluTekMe(1)
        End If

        DodPoleCheckBox("p-dev_spec", chDevizno)
        DodPoleCheckBox("p-samo_nedosp", chDospNedosp)
        DodPoleCheckBox("prazen", chISiteKupDob)
        DodPoleCheckBox("p-sopoz_saldo", chSoPozSaldo)
        DodPoleCheckBox("p-prom_lantek", chLanTekGod)
        DodPoleCheckBox("p-prik_poslnab", chPrikPoslNab)
        DodPoleCheckBox("m-rok", chPrikRok)
        DodPoleCheckBox("tekzal", chPrikVrZal)

        ' Price radios share the checkbox group; DrugoLoad hides them and
        ' chPrikVrZal_CheckedChanged shows them when stock display is on.
        DodPoleRadio("p-prod_cena", optZalPoProdC)
        DodPoleRadio("m-nabcena", optZalPoNabC)

        DodPoleCheckBox("m-prik_saldo", chPrikSaldo)

        ZavrsiGroupCheckBox(260)

        NovBezGroup()

        ' Movement date range, hidden until chPrikVrZal is checked; IzvrsiPrikaz reads it either
        ' way.
        DodPoleMe("p-dat_prod", 8, lblDatPromOd, txtDatPromOd)
        DodPoleMeDesnoTxt(1, 8, lblDatPromOd, txtDatPromDo)
        NadoluTekMe(0.3)
        ' chSite1 beside the date: while checked, IzvrsiPrikaz sends an empty sDatNalDo instead of
        ' this date.
        DodPoleMe("m-datnal-do", 8, lblDatNalDo, txtDatNalDo)
        DodPoleMeDesnoTxt(1, 10, lblDatNalDo, chSite1)
        NadoluTekMe(0.3)
        DodPoleMe("p-brdok_pocso", 6, lblBrPocSo, txtBrPocSo)
        DodPoleMe("prazen", 7, lblGrpBrPocSo, chGrpBrPocSo)
        DodPoleMe("p-saldo", 6, lblSaldo, txtSaldoOd)
        DodPoleMeDesnoTxt(1, 6, lblSaldo, txtSaldoDo)
        NadoluTekMe(0.5)
        DodPoleOpisMe("m-val", 4, lblKojaVal, txtKojaVal, lblImeVal, 10)



        ZavrsiNovBezGroup()

        ' Third tab: customer type, seven division filters each with a counter checkbox, and the
        ' city and region lists.
        NovTabEden("p-dr_filtri", MojTabVtor, MojTabCel)
        NovContainer(MojTabVtor)

        NovBezGroup()


        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)

        ' Each division field's counter checkbox stays hidden until Proveri finds text in that
        ' field.
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleMe("prazen", 15, lblChPod1, chKPod1)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleMe("prazen", 15, lblChPod2, chKPod2)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleMe("prazen", 15, lblChPod3, chKPod3)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleMe("prazen", 15, lblChPod4, chKPod4)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
        DodPoleMe("prazen", 15, lblChPod5, chKPod5)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba6"), 4, lblPod6, txtPod6, lblImePod6, 10)
        DodPoleMe("prazen", 15, lblChPod6, chKPod6)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba7"), 4, lblPod7, txtPod7, lblImePod7, 10)
        DodPoleMe("prazen", 15, lblChPod7, chKPod7)

        DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 12, lblGradovi, lstGradovi)
        NadoluTekMe(1.3)
        DodPoleMe("m-region", 12, lblReg, lstReg)
        NadoluTekMe(1.3)
        ZavrsiNovBezGroup()
        DefContainer()


    End Sub


    ''' <summary>
    ''' Runs after the controls exist and sets defaults and captions. Several assignments here fire
    ''' handlers, so the order of the lines affects which controls end up visible.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()


        Me.ActiveControl = txtSifZa
        lblImeSifZa.Text = resTek.GetStrRob("p-kupdob")

        chSite.Text = resTek.GetStrRob("p-check")
        lblch.Top = chSite.Top

        ' Both start dates take whatever DatVre.PrvDatumGod returns for the current moment.
        txtDatDokOd.Value = DatVre.PrvDatumGod(Now)
        txtDatPromOd.Value = DatVre.PrvDatumGod(Now)
        ' Default "2" means IzvrsiPrikaz reports Dobavuvac unless the user types "1".
        txtSifZa.Text = "2"
        ' Assigning the text fires txtNadPodX_TextChanged, which rebuilds lblNadPodX and clears
        ' the period radios and lstSkala.
        txtNadPodX.Text = "60"

        optPoDatFakt.Checked = True
        optPoDatFakt.Text = resTek.GetStrRob("p-dat_fakt")
        optPoDatDosp.Text = resTek.GetStrRob("p-dat_dosp")

        ' Fills lstSkala before its height and font are used.
        PopolniListi()

        lstSkala.Height = 90

        lblNadPodX.Text = resTek.GetStrRob("p-do_nad") + " " + txtNadPodX.Text + " " + resTek.GetStrRob("p-denovi")
        txtNadPodX.MozeNeg = False

        chKupDob.Font = New Drawing.Font(TekProm.fontTekNum, 9, FontStyle.Bold)
        chKupDob.Left = txtSifZa.Left + txtSifZa.Width + 10
        lblImeKomOd.Left = lblSifra.Left

        chSoPodzbir.Text = resTek.GetStrRob("p-prik_podzb")

        lstGradovi.Height = 60
        lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")
        lstReg.Height = 60
        lstReg.Width = 200
        lstReg.PopolniLista("Gregion")
        lblKtoKontra.Visible = False
        txtKtoKontra.Visible = False
        lblImeKtoKontra.Visible = False
        ' Account list filled from a stored procedure; IzvrsiPrikaz reads its checked items quoted
        ' and then appends txtKto and txtKtoKontra.
        lstKonta.PopolLstOdProcedura("sp_ListBoxKta", "", "-1")
        lstKonta.Height = 60
        lstKonta.Width = 200
        grboxDesenI.Left = grpKadePrikazi.Left + grpKadePrikazi.Width + 10
        grboxDesenI.Top = grpKadePrikazi.Top

        ' Checking this fires chISiteKupDob_CheckedChanged, which unchecks chSoPozSaldo.
        chISiteKupDob.Checked = True

        ' "T" is only the default; the bSkalaTekIstor parameter can override it further down.
        txtIstTek.Text = "T"
        lblOpisIstTek.Text = resTek.GetStrRob("p-ist_tek")


        With lstPodr
            .Height += 5
        End With
        PopolniListiPodr()

        chPoIOS.Text = resTek.GetStrRob("p-po_ios")

        chUplDoDatPresm.Text = resTek.GetStrRob("upl_dodat_presm")
        ' Hidden until chPoIOS is checked.
        chUplDoDatPresm.Visible = False

        With chDospNedosp
            .Width += 40
        End With
        With chISiteKupDob
            .Width += 40
        End With
        With chSoPozSaldo
            .Width += 40
        End With
        With chLanTekGod
            .Width += 40
        End With
        With chPrikPoslNab
            .Width += 40
        End With
        With chParBaza
            .Width += 40
        End With
        With optI
            .Width += 80
        End With
        With optII
            .Width += 80
        End With
        With optIII
            .Width += 80
        End With
        With optIV
            .Width += 80
        End With
        With optV
            .Width += 80
        End With

        ' Movement dates stay hidden until chPrikVrZal is checked.
        txtDatPromOd.Visible = False
        txtDatPromDo.Visible = False
        lblDatPromOd.Visible = False

        ' Turning this on fires chPrikRok_CheckedChanged, which hides chLanTekGod, chPrikPoslNab
        ' and chPrikVrZal, so they start out hidden.
        chPrikRok.Checked = True
        chRokOdKomint.Text = resTek.GetStrRob("p-rok_od_komint")
        lstTipDok.Height = 110
        lstTipDok.Width = 200
        lstTipDok.PopolLstOdProcedura("sp_PodigniMatTipDok", "tipdok", "1")

        chKPod1.Text = resTek.GetStrRob("p-kontra")
        chKPod2.Text = resTek.GetStrRob("p-kontra")
        chKPod3.Text = resTek.GetStrRob("p-kontra")
        chKPod4.Text = resTek.GetStrRob("p-kontra")
        chKPod5.Text = resTek.GetStrRob("p-kontra")
        chKPod6.Text = resTek.GetStrRob("p-kontra")
        chKPod7.Text = resTek.GetStrRob("p-kontra")

        ' Counter checkboxes start hidden; Proveri shows each one once its division field has a
        ' value.
        chKPod1.Visible = False
        chKPod2.Visible = False
        chKPod3.Visible = False
        chKPod4.Visible = False
        chKPod5.Visible = False
        chKPod6.Visible = False
        chKPod7.Visible = False

        chGrpBrPocSo.Text = resTek.GetStrRob("p-group_by")
        chGrpBrPocSo.Top = txtBrPocSo.Top
        chGrpBrPocSo.Left = txtBrPocSo.Left + txtBrPocSo.Width + 10


        ' Currency fields are hidden until chDevizno or the chParBaza handler shows them.
        txtKojaVal.Visible = False
        lblKojaVal.Visible = False
        lblImeVal.Visible = False
        txtBanka.MaxLength = 6
        btnGrKup.Text = resTek.GetStrRob("p-gr_Diviz")
        btnGrKup.Height = 40
        btnGrKup.Width = 110
        pnlGrArtKup.BackColor = Drawing.Color.FromArgb(204, 232, 214)

        chSite1.Text = resTek.GetStrRob("p-check")
        chSite1.Checked = True

        ' Selling price is the default; IzvrsiPrikaz switches KKojaCena to NabCena only when
        ' optZalPoNabC is checked.
        optZalPoProdC.Checked = True
        optZalPoProdC.Left += 20
        optZalPoNabC.Left += 20
        optZalPoProdC.Visible = False
        optZalPoNabC.Visible = False


        ' Moved left by 200 pixels and hidden; chPoIOS_CheckedChanged shows it.
        With chIOSNaDatum
            .Text = resTek.GetStrRob("p-ios-do-datum")
            .Left -= 200
            .Visible = False
            .BringToFront()
        End With

        ' A configured value replaces the "T" default set above.
        If bSkalaTekIstor <> "" Then
            Me.txtIstTek.Text = bSkalaTekIstor
        End If

        ' Control names are set first, then the privilege filter runs on the whole form.
        IminjataPostavi()
        PostaviPrivFilt()

    End Sub


#Region "1.Dodati moduli"

    ''' <summary>
    ''' Sizes and places the button panel and adds it to the form. Only btnGrKup goes into the
    ''' panel, although btnGrArt is sized too.
    ''' </summary>
    Private Sub DodajPanelGrKupArt()

        If PrikGrKup = "D" Then
            With btnGrArt
                .Size = New Drawing.Size(35, 20)
                .Location = New Drawing.Point(5, 48)
            End With
            With btnGrKup
                .Size = New Drawing.Size(35, 20)
                .Location = New Drawing.Point(4, 5)
            End With

            With pnlGrArtKup
                .Size = New Drawing.Size(130, 60)
                .Location = New Drawing.Point(210, 473)
                ' DrugoLoad later sets btnGrKup to 110 by 40 and changes the panel colour,
                ' replacing part of this setup.
                .Controls.AddRange(New Windows.Forms.Control() {btnGrKup})
                .BackColor = Drawing.Color.FromArgb(214, 214, 231)
            End With

            Me.Controls.AddRange(New Windows.Forms.Control() {pnlGrArtKup})

        End If

    End Sub

    ''' <summary>
    ''' Two-entry sort list: index 0 carries "sifra" and index 1 carries "ime". IzvrsiPrikaz relies
    ''' on this order when it checks SelectedIndex = 1.
    ''' </summary>
    Private Sub PopolniListiPodr()

        Dim lArrListPodr As New ArrayList

        lstPodr.Font = New Drawing.Font(TekProm.fontTekNum, 9)

        With lArrListPodr

            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), "sifra"))
            .Add(New ArrListBox(resTek.GetStrRob("Ime"), "ime"))

        End With


        With lstPodr
            .DataSource = lArrListPodr
            ' Display and value members name the ArrListBox properties getIme and getKod.
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With


    End Sub

    ''' <summary>
    ''' Overwrites the Name of each listed control with a short fixed string, so any code that finds
    ''' these controls by name must use the new strings.
    ''' </summary>
    Private Sub IminjataPostavi()

        txtSifZa.Name = "tSifZa"
        txtOrgEd.Name = "tOrgEd"
        txtKto.Name = "tKto"
        txtKtoKontra.Name = "tKtoKontra"
        txtSifraOd.Name = "tSifraOd"
        txtSifraDo.Name = "tSifraDo"
        txtNivo.Name = "tNivo"
        txtPat.Name = "tPat"
        txtIstTek.Name = "tIstTek"
        txtNadPodX.Name = "tNadPodX"
        chKupDob.Name = "cKupDob"
        chSoPodzbir.Name = "cSoPodzbir"
        chDospNedosp.Name = "cDospNedosp"
        chISiteKupDob.Name = "cISiteKupDob"
        chSoPozSaldo.Name = "cSoPozSaldo"
        chLanTekGod.Name = "cLanTekGod"
        chPrikPoslNab.Name = "cPrikPoslNab"
        chPrikRok.Name = "cPrikRok"
        optPoDatFakt.Name = "oPoDatFakt"
        optPoDatDosp.Name = "oPoDatDosp"
        optI.Name = "oI"
        optII.Name = "oII"
        optIII.Name = "oIII"
        optIV.Name = "oIV"
        optV.Name = "oV"
        txtDivizija.Name = "tDivizija"
        chPoIOS.Name = "cPoIOS"
        lstPodr.Name = "lPodr"

        chPrikSaldo.Name = "cPrikSaldo"


    End Sub

    ''' <summary>
    ''' Form height comes from ZgolemenaVisina with a factor of 2.8.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer

        Return ZgolemenaVisina(2.8)

    End Function

    ''' <summary>
    ''' Fills lstSkala with 17 day-scale entries in ascending order. Each value (getKod) is the
    ''' number of days as text, and the caption comes from a resource string or is the plain number.
    ''' </summary>
    Private Sub PopolniListi()
        Dim lArrList As New ArrayList

        lstSkala.Font = New Drawing.Font(TekProm.fontTekNum, 9)

        With lArrList

            .Add(New ArrListBox(resTek.GetStrRob("p-10"), "10"))
            .Add(New ArrListBox("15", "15"))
            .Add(New ArrListBox(resTek.GetStrRob("p-20"), "20"))
            .Add(New ArrListBox(resTek.GetStrRob("p-30"), "30"))
            .Add(New ArrListBox(resTek.GetStrRob("p-45"), "45"))
            .Add(New ArrListBox(resTek.GetStrRob("p-60"), "60"))
            .Add(New ArrListBox("70", "70"))
            .Add(New ArrListBox("80", "80"))
            .Add(New ArrListBox(resTek.GetStrRob("p-90"), "90"))
            .Add(New ArrListBox(resTek.GetStrRob("p-120"), "120"))
            .Add(New ArrListBox("150", "150"))
            .Add(New ArrListBox(resTek.GetStrRob("p-180"), "180"))
            .Add(New ArrListBox("210", "210"))
            .Add(New ArrListBox("240", "240"))
            .Add(New ArrListBox(resTek.GetStrRob("p-270"), "270"))
            .Add(New ArrListBox(resTek.GetStrRob("p-365"), "365"))
            .Add(New ArrListBox(resTek.GetStrRob("p-720"), "720"))

        End With

        With lstSkala
            .DataSource = lArrList
            .DisplayMember = "getIme"
            .ValueMember = "getKod"


            ' The same ArrayList instance is also handed to lstSkala through DodeliEksternoArr.
            .DodeliEksternoArr(lArrList)
        End With

    End Sub

    ''' <summary>
    ''' After confirmation, focus returns to the partner-side code field.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtSifZa
    End Sub

    ''' <summary>
    ''' Turns the form state into arguments for IzvFin.SpecNenplPob. Every flag starts with a
    ''' default and changes only when its control is checked. The scale is resolved by KojaSkala and
    ''' then DajMaxSkala, in that order, before the call.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()

        Dim sDatDo As String
        Dim sDatNalDo As String
        Dim sDatPresm As String
        Dim sDatPromDo As String
        Dim sDatOd As String

        Dim DaliDevizno As DaNe
        Dim DaliDospNedosp As DaNe
        Dim DaliPoGrupiBrojPocSo As DaNe
        Dim DaliPODV As DaNe
        Dim DaliIOSNaDatum As DaNe
        Dim DaliDob As DaNe
        Dim DaliKup As DaNe

        Dim wGradovi As String
        Dim wKonta As String

        Dim DaliKPod1 As DaNe
        Dim DaliKPod2 As DaNe
        Dim DaliKPod3 As DaNe
        Dim DaliKPod4 As DaNe
        Dim DaliKPod5 As DaNe
        Dim DaliKPod6 As DaNe
        Dim DaliKPod7 As DaNe

        ' This initial value is always replaced at the txtSifZa check below.
        Dim eKupDob As KupuvacDobavuvac = KupuvacDobavuvac.Kupuvac

        Dim PoDatFatk As DaNe
        Dim Podreduvanje1 As Podreduvanje
        Dim DaliPoIOS As DaNe
        Dim daliPodzbir As DaNe = DaNe.Ne
        Dim daliPrikazPoslNab As DaNe
        Dim DaliPrikRok As DaNe
        Dim DaliPOVKP As DaNe
        Dim DaliPrikPodzb As DaNe = DaNe.Ne

        ' City, region and account lists are read before the flags are set; accounts come back
        ' quoted for appending.
        wGradovi = lstGradovi.DajCekirani()
        Dim DaliPrikVrZal As DaNe
        Dim TekovnaGodina As DaNe
        Dim wRegioni1 As String = lstReg.DajCekirani()
        wKonta = lstKonta.DajCekiraniSoNavodnici()
        ' Both sides start as Da; they narrow only in the chKupDob branch below.
        DaliDospNedosp = DaNe.Ne
        DaliKup = DaNe.Da
        DaliDob = DaNe.Da
        Dim SoRokKomint As DaNe
        Dim DaliSopozSaldo As DaNe = DaNe.Ne
        TekovnaGodina = DaNe.Ne
        DaliPoIOS = DaNe.Ne
        DaliIOSNaDatum = DaNe.Ne
        daliPrikazPoslNab = DaNe.Ne
        Podreduvanje1 = Podreduvanje.PoSifra
        DaliPrikVrZal = DaNe.Ne
        DaliPrikRok = DaNe.Da
        SoRokKomint = DaNe.Ne
        Dim wTipDok As String = lstTipDok.DajCekiraniPoNovo()
        DaliKPod1 = DaNe.Ne
        DaliKPod2 = DaNe.Ne
        DaliKPod3 = DaNe.Ne
        DaliKPod4 = DaNe.Ne
        DaliKPod5 = DaNe.Ne
        DaliKPod6 = DaNe.Ne
        DaliKPod7 = DaNe.Ne
        DaliPoGrupiBrojPocSo = DaNe.Ne
        Dim DaliUplaceniDoDatPresm As DaNe = DaNe.Ne
        DaliDevizno = DaNe.Ne
        sDatNalDo = ""
        Dim KKojaCena As KojaCena = KojaCena.Krajna
        DaliPOVKP = DaNe.Ne

        ' Index 1 is the "ime" entry of lstPodr, so it sorts by name; every other index keeps
        ' PoSifra.
        If lstPodr.SelectedIndex = 1 Then
            Podreduvanje1 = Podreduvanje.PoIme
        End If

        ' While chSite is checked, sDatDo is never assigned and stays Nothing when passed.
        If Not chSite.Checked Then
            sDatDo = Convert.ToString(txtDatDokDo.Value)
        End If
        sDatOd = Convert.ToString(txtDatPromOd.Value)
        sDatPromDo = Convert.ToString(txtDatPromDo.Value)
        sDatPresm = Convert.ToString(txtDatPresm.Value)
        ' While chSite1 is checked, the nal date is sent as an empty string.
        If Not chSite1.Checked Then
            sDatNalDo = Convert.ToString(txtDatNalDo.Value)
        End If

        ' KojaSkala must run first: DajMaxSkala parses the sKojaSkala it leaves behind.
        KojaSkala()
        DajMaxSkala()

        ' Only the trimmed text "1" gives Kupuvac; "2", blank or anything else gives Dobavuvac.
        If txtSifZa.Text.Trim = "1" Then eKupDob = KupuvacDobavuvac.Kupuvac Else eKupDob = KupuvacDobavuvac.Dobavuvac

        ' Example: code "1", chKupDob checked and chISiteKupDob unchecked give DaliPODV=Da,
        ' DaliKup=Da, DaliDob=Ne. With chKupDob unchecked, both sides stay Da and DaliPODV=Ne.
        If chKupDob.Checked = True Then
            DaliPODV = DaNe.Da
            If eKupDob = KupuvacDobavuvac.Kupuvac Then
                DaliKup = DaNe.Da
                If Not chISiteKupDob.Checked Then
                    DaliDob = DaNe.Ne
                End If
            Else
                DaliDob = DaNe.Da
                If Not chISiteKupDob.Checked Then
                    DaliKup = DaNe.Ne
                End If
            End If
        Else
            DaliPODV = DaNe.Ne
        End If


        If optPoDatFakt.Checked = True Then
            PoDatFatk = DaNe.Da
        Else
            PoDatFatk = DaNe.Ne
        End If

        ' Blanks the field only for this call; it is reloaded right after the report call.
        If Not chParBaza.Checked Then
            ImeParBaza = ""
        End If
        If chSoPodzbir.Checked = True Then daliPodzbir = DaNe.Da
        If chPrikZaedno.Checked = True Then DaliPrikPodzb = DaNe.Da

        If chDospNedosp.Checked = True Then
            DaliDospNedosp = DaNe.Da
        End If

        If chSoPozSaldo.Checked = True Then
            DaliSopozSaldo = DaNe.Da
        End If

        If chLanTekGod.Checked = True Then
            TekovnaGodina = DaNe.Da
        End If
        If chPoIOS.Checked = True Then
            DaliPoIOS = DaNe.Da
        End If
        If chIOSNaDatum.Checked = True Then
            DaliIOSNaDatum = DaNe.Da
        End If

        If chPrikPoslNab.Checked = True Then
            daliPrikazPoslNab = DaNe.Da
        End If
        If chPrikVrZal.Checked = True Then
            DaliPrikVrZal = DaNe.Da
        End If
        ' The only flag that defaults to Da; an unchecked chPrikRok turns it off.
        If chPrikRok.Checked = False Then
            DaliPrikRok = DaNe.Ne
        End If

        If chRokOdKomint.Checked = True Then
            SoRokKomint = DaNe.Da
        End If
        If chKPod1.Checked = True Then
            DaliKPod1 = DaNe.Da
        End If
        If chKPod2.Checked = True Then
            DaliKPod2 = DaNe.Da
        End If
        If chKPod3.Checked = True Then
            DaliKPod3 = DaNe.Da
        End If
        If chKPod4.Checked = True Then
            DaliKPod4 = DaNe.Da
        End If
        If chKPod5.Checked = True Then
            DaliKPod5 = DaNe.Da
        End If
        If chKPod6.Checked = True Then
            DaliKPod6 = DaNe.Da
        End If
        If chKPod7.Checked = True Then
            DaliKPod7 = DaNe.Da
        End If
        If chGrpBrPocSo.Checked = True Then
            DaliPoGrupiBrojPocSo = DaNe.Da
        End If
        If chUplDoDatPresm.Checked = True Then
            DaliUplaceniDoDatPresm = DaNe.Da
        End If
        If chDevizno.Checked = True Then
            DaliDevizno = DaNe.Da
        End If

        ' Any state other than optZalPoNabC checked leaves the final price (Krajna).
        If optZalPoNabC.Checked = True Then
            KKojaCena = KojaCena.NabCena
        End If

        If chPrikSaldo.Checked = True Then
            DaliPOVKP = DaNe.Da
        End If


        ' Appends typed accounts to the quoted list and doubles any apostrophe. Example: an empty
        ' list with txtKto "1200" and txtKtoKontra "2200" gives "'1200','2200'".
        If txtKto.Text <> "" Then
            If wKonta.Trim() <> "" Then
                wKonta = wKonta & ",'" & Replace(txtKto.Text, "'", "''") & "'"
            Else
                wKonta = wKonta & "'" & Replace(txtKto.Text, "'", "''") & "'"
            End If
        End If

        If txtKtoKontra.Text <> "" Then
            If wKonta.Trim() <> "" Then
                wKonta = wKonta & ",'" & Replace(txtKtoKontra.Text, "'", "''") & "'"
            Else
                wKonta = wKonta & "'" & Replace(txtKtoKontra.Text, "'", "''") & "'"
            End If
        End If

        ' Free-text filters go through as typed, apart from the trimmed code range, level, org
        ' unit and bank; chKonsol.Checked is passed as a Boolean, not as DaNe.
        IzvFin.SpecNenplPob(KadeIzv, eKupDob, txtSifraOd.Text.Trim, txtSifraDo.Text.Trim, sDatDo, sDatPresm, sKojaSkala, DaliPODV, PoDatFatk, MaxSkala, wKonta, txtNivo.Text.Trim, txtOrgEd.Text.Trim, ImeParBaza, daliPodzbir, wGradovi, wRegioni1, DaliPrikPodzb, DaliDospNedosp, DaliKup, DaliDob, DaliSopozSaldo, TekovnaGodina, txtPat.Text, txtGrOrgEd.Text, txtDivizija.Text, txtIstTek.Text, DaliPoIOS, daliPrikazPoslNab, Podreduvanje1, DaliPrikVrZal, sDatOd, sDatPromDo, txtPod1.Text, txtPod2.Text, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtTipKup.Text, _
                   DaliPrikRok, SoRokKomint, wTipDok, txtPod6.Text, txtPod7.Text, DaliKPod1, DaliKPod2, DaliKPod3, DaliKPod4, DaliKPod5, DaliKPod6, DaliKPod7, txtBrPocSo.Text, txtSaldoOd.Text, txtSaldoDo.Text, DaliPoGrupiBrojPocSo, DaliDevizno, txtKojaVal.Text, txtBanka.Text.Trim(), GrKupObj, sDatNalDo, KKojaCena, DaliPOVKP, chKonsol.Checked, DaliIOSNaDatum)

        ' Restores the configured parallel-database name so that the next run starts from the
        ' parameter, not from this run's blank.
        ImeParBaza = TekParam.ZemiStr("Paralelna_Baza")

    End Sub

    ''' <summary>
    ''' Derives MaxSkala as the last element of sKojaSkala. For strings longer than 4 characters it
    ''' drops the trailing comma and keeps the text from the last remaining comma onward.
    ''' </summary>
    Private Sub DajMaxSkala()

        Dim n As Integer = 0

        ' Example: "30,60,90," is 9 characters, becomes "30,60,90", the last comma is at position
        ' 6, and Mid gives ",90". Short input such as "120," skips this branch.
        If Len(sKojaSkala) > 4 Then
            MaxSkala = Mid(sKojaSkala, 1, Len(sKojaSkala) - 1)
            n = InStrRev(MaxSkala, ",")
        Else
            MaxSkala = sKojaSkala
        End If

        ' n stays 0 when the string was short or had no inner comma, and then the whole value is
        ' kept.
        If n <> 0 Then
            MaxSkala = Trim(Mid(MaxSkala, n))
        End If

        ' Removing spaces and commas finishes both paths: ",90" becomes "90" and "120," becomes
        ' "120".
        MaxSkala = Replace(MaxSkala, " ", "")
        MaxSkala = Replace(MaxSkala, ",", "")

    End Sub

#End Region


    ''' <summary>
    ''' Rounds the day count to a whole number with Math.Round's default to-even rule, so "60.5"
    ''' becomes "60" and "61.5" becomes "62".
    ''' </summary>
    Private Sub txtNadPodX_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNadPodX.Validated

        txtNadPodX.Text = Convert.ToString(System.Math.Round(Convert.ToDecimal(txtNadPodX.Text), 0))
        txtNadPodX.Text = Trim(txtNadPodX.Text)

    End Sub

    ''' <summary>
    ''' Typing a custom day count makes it the active scale: every period radio is cleared and every
    ''' lstSkala item unchecked, so KojaSkala falls through to this text.
    ''' </summary>
    Private Sub txtNadPodX_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNadPodX.TextChanged

        ' Assigning Text inside its own TextChanged fires the handler again; the second pass finds
        ' no minus sign and changes nothing.
        txtNadPodX.Text = Replace(Trim(txtNadPodX.Text), "-", "")
        lblNadPodX.Text = resTek.GetStrRob("p-do_nad") + " " + txtNadPodX.Text + " " + resTek.GetStrRob("p-denovi")

        optI.Checked = False
        optII.Checked = False
        optIII.Checked = False
        optIV.Checked = False
        optV.Checked = False

        lstSkala.Decekiraj()

    End Sub

    ''' <summary>
    ''' Checking any scale item clears the period radios, so list items and radios are not both set
    ''' when KojaSkala reads them.
    ''' </summary>
    Private Sub lstSkala_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lstSkala.ItemCheck

        optI.Checked = False
        optII.Checked = False
        optIII.Checked = False
        optIV.Checked = False
        optV.Checked = False


    End Sub

    ''' <summary>
    ''' Selecting a period radio unchecks every lstSkala item; the optII to optV handlers below do
    ''' the same.
    ''' </summary>
    Private Sub optI_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optI.CheckedChanged

        If optI.Checked = True Then
            lstSkala.Decekiraj()
        End If

    End Sub
    Private Sub optII_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optII.CheckedChanged

        If optII.Checked = True Then
            lstSkala.Decekiraj()
        End If


    End Sub
    Private Sub optIII_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optIII.CheckedChanged

        If optIII.Checked = True Then
            lstSkala.Decekiraj()
        End If


    End Sub
    Private Sub optIV_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optIV.CheckedChanged

        If optIV.Checked = True Then
            lstSkala.Decekiraj()
        End If


    End Sub
    Private Sub optV_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optV.CheckedChanged

        If optV.Checked Then
            lstSkala.Decekiraj()
        End If


    End Sub

    ''' <summary>
    ''' Chooses the scale by priority: checked list items first, then the first checked radio's
    ''' caption, then the custom day count. A trailing comma is appended in every case and the
    ''' result is stored in sKojaSkala.
    ''' </summary>
    Private Function KojaSkala() As String

        Dim sPom As String
        sPom = lstSkala.DajCekirani

        If sPom <> "" Then
            sKojaSkala = sPom & ","
        ElseIf optI.Checked = True Then
            sKojaSkala = optI.Text & ","
        ElseIf optII.Checked = True Then
            sKojaSkala = optII.Text & ","
        ElseIf optIII.Checked = True Then
            sKojaSkala = optIII.Text & ","
        ElseIf optIV.Checked = True Then
            sKojaSkala = optIV.Text & ","
        ElseIf optV.Checked Then
            sKojaSkala = optV.Text & ","
        Else
            ' Example: with no item and no radio checked and txtNadPodX "60", sKojaSkala becomes
            ' "60,".
            sKojaSkala = txtNadPodX.Text.Trim & ","
        End If

    End Function

    ''' <summary>
    ''' Sets the captions of the opposite-side checkboxes and the counter-account label from the
    ''' side code: "1" picks the supplier captions, anything else the customer captions.
    ''' </summary>
    Private Sub txtSifZa_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSifZa.Validated

        If txtSifZa.Text.Trim = "1" Then
            chKupDob.Text = resTek.GetStrRob("p-i_kako_dob")
            chISiteKupDob.Text = resTek.GetStrRob("p-isite_dob")

            lblKtoKontra.Text = ""
            lblKtoKontra.Text += resTek.GetStrRob("m-kto_anal") & " " & chKupDob.Text
        Else
            chKupDob.Text = resTek.GetStrRob("p-i_kako_kup")
            chISiteKupDob.Text = resTek.GetStrRob("p-isite_kup")
            lblKtoKontra.Text = ""
            lblKtoKontra.Text += resTek.GetStrRob("m-kto_anal") & " " & chKupDob.Text
        End If

    End Sub

    ''' <summary>
    ''' Checking chKupDob shows the counter-account and subtotal options and clears and hides
    ''' document types, balance range, due-date and last-purchase display.
    ''' </summary>
    Private Sub chKupDob_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chKupDob.CheckedChanged

        If chKupDob.Checked = True Then
            chSoPodzbir.Visible = True
            chPrikZaedno.Visible = True
            lblKtoKontra.Visible = True
            txtKtoKontra.Visible = True
            lblImeKtoKontra.Visible = True
            lblPrikPoslNab.Visible = False
            chPrikRok.Checked = False
            chPrikRok.Visible = False
            chPrikPoslNab.Checked = False
            chPrikPoslNab.Visible = False
            lstTipDok.Decekiraj()
            lstTipDok.Visible = False
            lblTipDok.Visible = False
            lblSaldo.Visible = False
            txtSaldoOd.Text = ""
            txtSaldoOd.Visible = False
            txtSaldoDo.Text = ""
            txtSaldoDo.Visible = False
        Else
            chSoPodzbir.Checked = False
            chSoPodzbir.Visible = False
            chPrikZaedno.Checked = False
            chPrikZaedno.Visible = False
            txtKtoKontra.Text = ""
            lblKtoKontra.Visible = False
            txtKtoKontra.Visible = False
            lblImeKtoKontra.Visible = False


            lblPrikPoslNab.Visible = True
            chPrikPoslNab.Visible = True
            chPrikRok.Visible = True
            lstTipDok.Visible = True
            lblTipDok.Visible = True
            ' The balance range comes back only if the parallel-database mode is off too, because
            ' that mode hides it as well.
            If Not chParBaza.Checked Then
                lblSaldo.Visible = True
                txtSaldoOd.Visible = True
                txtSaldoDo.Visible = True
            End If

        End If

    End Sub

    ''' <summary>
    ''' Parallel-database mode clears and hides options such as current year, last purchase, partner
    ''' terms, document types, balance range, foreign currency and the nal date.
    ''' </summary>
    Private Sub chParBaza_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chParBaza.CheckedChanged

        If chParBaza.Checked = True Then
            chSoPodzbir.Visible = True
            chLanTekGod.Checked = False
            chLanTekGod.Visible = False
            lblPrikPoslNab.Visible = False
            chPrikPoslNab.Checked = False
            chPrikPoslNab.Visible = False
            chRokOdKomint.Checked = False
            chRokOdKomint.Visible = False
            lstTipDok.Decekiraj()
            lstTipDok.Visible = False
            lblTipDok.Visible = False
            lblSaldo.Visible = False
            txtSaldoOd.Text = ""
            txtSaldoOd.Visible = False
            txtSaldoDo.Text = ""
            txtSaldoDo.Visible = False
            chDevizno.Checked = False
            chDevizno.Visible = False
            lblDatNalDo.Visible = False
            txtDatNalDo.Visible = False
            chSite1.Visible = False

        Else
            chSoPodzbir.Checked = False
            chSoPodzbir.Visible = False
            chLanTekGod.Visible = True

            chRokOdKomint.Visible = True
            ' Last-purchase, document types and balance range return only when chKupDob is not
            ' checked, matching the hiding in chKupDob_CheckedChanged.
            If Not chKupDob.Checked Then
                lblPrikPoslNab.Visible = True
                chPrikPoslNab.Visible = True
                lstTipDok.Visible = True
                lblTipDok.Visible = True
                lblSaldo.Visible = True
                txtSaldoOd.Visible = True
                txtSaldoDo.Visible = True
            End If
            chDevizno.Visible = True
            txtKojaVal.Visible = True
            lblKojaVal.Visible = True
            lblImeVal.Visible = True
            lblDatNalDo.Visible = True
            txtDatNalDo.Visible = True
            chSite1.Visible = True

        End If

    End Sub
    ''' <summary>
    ''' chSoPozSaldo and chISiteKupDob exclude each other: checking either one unchecks the other.
    ''' </summary>
    Private Sub chSoPozSaldo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chSoPozSaldo.CheckedChanged

        If chSoPozSaldo.Checked = True Then
            chISiteKupDob.Checked = False
        End If

    End Sub
    Private Sub chISiteKupDob_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chISiteKupDob.CheckedChanged

        If chISiteKupDob.Checked = True Then
            chSoPozSaldo.Checked = False
        End If

    End Sub

    ''' <summary>
    ''' Org unit and org unit group exclude each other: entering one clears the other on validation.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated

        If txtOrgEd.Text.Trim <> "" Then
            txtGrOrgEd.Text = ""
        End If

    End Sub


    Private Sub txtGrOrgEd_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtGrOrgEd.Validated

        If txtGrOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
        End If

    End Sub


    ''' <summary>
    ''' Current year, last purchase, stock display and payment terms are kept mostly exclusive.
    ''' Setting Checked on a peer box runs that box's own handler, which changes visibility too, so
    ''' the final state depends on the order of these lines.
    ''' </summary>
    Private Sub chLanTekGod_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chLanTekGod.CheckedChanged

        If chLanTekGod.Checked = True Then
            chPrikPoslNab.Checked = False
            chPrikVrZal.Checked = False
            chPrikVrZal.Visible = False
            chPrikRok.Checked = False
            chPrikRok.Visible = False
        Else
            chPrikVrZal.Visible = True
            chPrikRok.Visible = True
        End If

    End Sub

    Private Sub chPrikPoslNab_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chPrikPoslNab.CheckedChanged

        If chPrikPoslNab.Checked = True Then
            chLanTekGod.Checked = False
            chPrikVrZal.Checked = False
            chPrikVrZal.Visible = False
            chPrikRok.Checked = False
            chPrikRok.Visible = False
        Else
            chPrikVrZal.Visible = True
            chPrikRok.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' Stock display shows the movement date range and the price radios and clears and hides
    ''' current year, last purchase and terms.
    ''' </summary>
    Private Sub chPrikVrZal_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chPrikVrZal.CheckedChanged

        If chPrikVrZal.Checked = True Then
            txtDatPromOd.Visible = True
            txtDatPromDo.Visible = True
            lblDatPromOd.Visible = True
            chLanTekGod.Checked = False
            chPrikPoslNab.Checked = False
            chLanTekGod.Visible = False
            chPrikPoslNab.Visible = False
            chPrikRok.Checked = False
            chPrikRok.Visible = False
        Else
            txtDatPromOd.Visible = False
            txtDatPromDo.Visible = False
            lblDatPromOd.Visible = False
            chLanTekGod.Visible = True
            chPrikPoslNab.Visible = True
            chPrikRok.Visible = True

        End If

        ' Price radio visibility always follows this box, in both branches.
        optZalPoProdC.Visible = chPrikVrZal.Checked
        optZalPoNabC.Visible = chPrikVrZal.Checked

    End Sub
    ''' <summary>
    ''' Showing payment terms unchecks and hides current year, last purchase and stock display;
    ''' unchecking shows them again.
    ''' </summary>
    Private Sub chPrikRok_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chPrikRok.CheckedChanged

        If chPrikRok.Checked = True Then
            chLanTekGod.Checked = False
            chPrikPoslNab.Checked = False
            chLanTekGod.Visible = False
            chPrikPoslNab.Visible = False
            chPrikVrZal.Checked = False
            chPrikVrZal.Visible = False
        Else
            chLanTekGod.Visible = True
            chPrikPoslNab.Visible = True
            chPrikVrZal.Visible = True
        End If

    End Sub
    ''' <summary>
    ''' Partner terms hide the custom day count and both scale groups; KojaSkala still reads those
    ''' controls.
    ''' </summary>
    Private Sub chRokOdKomint_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chRokOdKomint.CheckedChanged

        If chRokOdKomint.Checked = True Then
            lblNadPodX.Visible = False
            txtNadPodX.Visible = False
            grboxDesen.Visible = False
            grboxDesenII.Visible = False
        Else
            lblNadPodX.Visible = True
            txtNadPodX.Visible = True
            grboxDesen.Visible = True
            grboxDesenII.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Each division field's Validated handler passes its text box and matching counter checkbox to
    ''' Proveri.
    ''' </summary>
    Private Sub txtPod1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod1.Validated
        Proveri(txtPod1, chKPod1)
    End Sub

    Private Sub txtPod2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod2.Validated
        Proveri(txtPod2, chKPod2)
    End Sub

    Private Sub txtPod3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod3.Validated
        Proveri(txtPod3, chKPod3)
    End Sub

    Private Sub txtPod4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod4.Validated
        Proveri(txtPod4, chKPod4)
    End Sub

    Private Sub txtPod5_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod5.Validated
        Proveri(txtPod5, chKPod5)
    End Sub

    Private Sub txtPod6_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod6.Validated
        Proveri(txtPod6, chKPod6)
    End Sub

    Private Sub txtPod7_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod7.Validated
        Proveri(txtPod7, chKPod7)
    End Sub

    ''' <summary>
    ''' Shows the counter checkbox only when the text box has non-blank text. Otherwise it unchecks
    ''' and hides it, so IzvrsiPrikaz sends Ne for an empty division filter.
    ''' </summary>
    Private Function Proveri(ByVal txt As TextBox, ByVal ch As OpstCheckBox) As String

        If txt.Text.Trim <> "" Then
            ch.Visible = True
        Else
            ch.Checked = False
            ch.Visible = False
        End If

    End Function

    ''' <summary>
    ''' The sub-options of chPoIOS are shown only with it; unchecking clears both so no hidden flag
    ''' reaches the report.
    ''' </summary>
    Private Sub chPoIOS_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chPoIOS.CheckedChanged

        If chPoIOS.Checked = True Then
            chUplDoDatPresm.Visible = True
            chIOSNaDatum.Visible = True
        Else
            chUplDoDatPresm.Checked = False
            chUplDoDatPresm.Visible = False
            chIOSNaDatum.Checked = False
            chIOSNaDatum.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' chIOSNaDatum and chUplDoDatPresm exclude each other: the date variant clears and hides the
    ''' other box.
    ''' </summary>
    Private Sub chIOSNaDatum_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chIOSNaDatum.CheckedChanged

        If chIOSNaDatum.Checked = True Then
            chUplDoDatPresm.Checked = False
            chUplDoDatPresm.Visible = False
        Else
            chUplDoDatPresm.Visible = True
        End If

    End Sub


    ''' <summary>
    ''' The division fields get their privilege filter names before RazresiPrivil receives the form
    ''' and the current option.
    ''' </summary>
    Private Sub PostaviPrivFilt()

        Me.txtPod1.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup1
        Me.txtPod2.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup2
        Me.txtPod3.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup3
        Me.txtPod4.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup4
        Me.txtPod5.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup5
        Me.txtPod6.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup6
        Me.txtPod7.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup7

        cPrivFilt = New PrivFilt
        cPrivFilt.RazresiPrivil(Me, Me.AktMoznost)

    End Sub

    ''' <summary>
    ''' Left-menu entries for this form; the first entry is an empty string.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()


        Return New String() {"", "a-kartdob", "a-kartkup", "a-pregkomint", "a-analfindok"}


    End Function

    ''' <summary>
    ''' The currency field is shown only for foreign-currency reports; unchecking clears it, so no
    ''' stale currency code is sent.
    ''' </summary>
    Private Sub chDevizno_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chDevizno.CheckedChanged

        If chDevizno.Checked = True Then
            txtKojaVal.Visible = True
            lblKojaVal.Visible = True
            lblImeVal.Visible = True
        Else
            txtKojaVal.Text = ""
            txtKojaVal.Visible = False
            lblKojaVal.Visible = False
            lblImeVal.Visible = False
        End If

    End Sub


    ''' <summary>
    ''' Opens the group popup; the choice arrives later through VratiPodatoci.
    ''' </summary>
    Private Sub btnGrKup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrKup.Click
        wPopUpKomint.Aktiviraj()
    End Sub

    ''' <summary>
    ''' Reads GrKup from the popup itself rather than from the event argument and stores it for
    ''' IzvrsiPrikaz.
    ''' </summary>
    Private Sub wPopUpKomint_VratiPodatoci(ByVal Grkup As String) Handles wPopUpKomint.VratiPodatoci

        GrKupObj = wPopUpKomint.GrKup
    End Sub


#End Region

End Class
