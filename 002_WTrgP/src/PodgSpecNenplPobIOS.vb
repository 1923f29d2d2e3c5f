' Builds a report-filter screen on top of PodgOpst and hands the user's choices to
' IzvFin.SpecNenplPobIOS. NacrtajEkran lays out the controls on a left panel and two tabs.
' DrugoLoad fills the lists and sets the defaults, and IzvrsiPrikaz turns the selections into the
' call's arguments. The ageing scale comes from one of three sources: checked lstSkala items, one
' of optI to optIV, or the day count in txtNadPodX; event handlers clear the other sources
' whenever one is used. KojaSkala and DajMaxSkala share the fields sKojaSkala and MaxSkala, so
' KojaSkala must run first. Other handlers keep pairs of filters exclusive and show each chKPod
' checkbox only while its txtPod field holds text.
Imports System.Data.SqlClient
Imports mojlib.TekParam
Imports mojlib.modPrv
Imports mojlib.enumkon
Imports mojlib.Validacii
Imports mojlib.DodKontroli
Imports mojlib.AltIm
Imports mojlib.DatVre
Imports mojlib.OpstSqlHelper
Imports mojlib.TekProm
''' <summary>
''' ********************************************************
''' ***              PODELBA SPEC NENPL.IOS              ***
''' ******************************************************** 
''' </summary>

Public Class PodgSpecNenplPobIOS
    Inherits PodgOpst


    '*********************************************
    '***     Contorlite na ekran ***
    '*********************************************

#Region "Deklaracii"
    ''''Errorkontrola             
    Private GreskaProv As New ErrorProvider
    '''''Privilegirani filtri
    Private cPrivFilt As PrivFilt

    ''' <summary>
    ''' MojTabOsnoven carries the first tab's filters and MojTabVtor the second; NacrtajEkran adds
    ''' both to MojTabCel.
    ''' </summary>
    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabVtor As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabTret As New OpstEdenTabPage("", TipoviEkrani.Podg)

    'RadioButtons
    Private WithEvents optKup As New OpstRadioButton
    ''' <summary>
    ''' DrugoLoad checks optDob first; IzvrsiPrikaz passes KupuvacDobavuvac.Dobavuvac only when
    ''' optDob is checked and Kupuvac otherwise.
    ''' </summary>
    Private WithEvents optDob As New OpstRadioButton
    Private WithEvents optKupDob As New OpstRadioButton

    ''''Grupbox-ovi
    Private grboxKupDob As New GroupBox
    Private grboxStGr As New GroupBox


    '''''Kontrolite na desenot
    '''Sifri
    Private lblSifra As New Label
    Private lblImeSifra As New Label
    Private lblImeKomOd As New Label
    ''' <summary>
    ''' The code range txtSifraOd..txtSifraDo is passed to the report as typed, with no check that
    ''' the first code is not above the second.
    ''' </summary>
    Private WithEvents txtSifraOd As New TugaSifra("Komint", 6, lblImeKomOd, Nothing)
    Private WithEvents txtSifraDo As New TugaSifra("Komint", 6, lblImeSifra, Nothing)


    Private lblKto As New Label
    Private lblImeKto As New Label
    ''' <summary>
    ''' A single account typed here is appended to the accounts checked in lstKonta, so both sources
    ''' end up in one quoted, comma-separated argument.
    ''' </summary>
    Private WithEvents txtKto As New TugaSifra("Anal", 10, lblImeKto, Nothing)
    Private lblKonta As New Label
    Private WithEvents lstKonta As New OpstChkListBox

    Private lblNivo As New Label
    Private lblImeNivo As New Label
    Private WithEvents txtNivo As New TugaSifra("Nivo", 2, lblImeNivo, True, Nothing)

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblGrOrgEd As New Label
    Private lblImeGrOrgEd As New Label
    Private WithEvents txtGrOrgEd As New TugaSifra("GrOrg", 6, lblImeGrOrgEd, True, Nothing)

    Private lblPatnik As New Label
    Private lblImePat As New Label
    Private WithEvents txtPat As New TugaSifra("Patnici", 3, lblImePat, Nothing, True)

    Private lblIstTek As New Label
    ''' <summary>
    ''' txtIstTek reports errors through the form-wide GreskaProv; DrugoLoad presets it to "T".
    ''' </summary>
    Private WithEvents txtIstTek As New StrTextBox(1, "TI", False, GreskaProv)
    Private lblOpisIstTek As New Label

    Private lblDatDokOd As New Label
    Private lblDatDokDo As New Label
    Private lblch As New Label

    Private WithEvents txtDatDokOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    ''' <summary>
    ''' txtDatDokDo becomes the report's v3 argument unless chSite is checked, in which case v3
    ''' stays Nothing.
    ''' </summary>
    Private WithEvents txtDatDokDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblDatPresm As New Label
    Private WithEvents txtDatPresm As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private lblSkala As New Label
    Private WithEvents lstSkala As New OpstChkListBox

    Private lblNadPodX As New Label
    ''' <summary>
    ''' Day count used as the fallback scale when no lstSkala item and none of optI to optIV is
    ''' chosen; minus signs are stripped as the user types.
    ''' </summary>
    Private WithEvents txtNadPodX As New NumTextBox(True)
    Private lblOptI As New Label
    Private lblOptII As New Label
    ''' <summary>
    ''' The Text of whichever of these options is checked becomes the scale string in KojaSkala.
    ''' </summary>
    Private WithEvents optI As New OpstRadioButton
    Private WithEvents optII As New OpstRadioButton
    Private WithEvents optIII As New OpstRadioButton
    Private WithEvents optIV As New OpstRadioButton
    Private lblPoDatFakt As New Label
    Private lblPoDatDosp As New Label
    ''' <summary>
    ''' Only optPoDatFakt changes the outcome: when it is checked the report gets v12 = Da,
    ''' otherwise Ne. DrugoLoad checks optPoDatDosp by default.
    ''' </summary>
    Private WithEvents optPoDatFakt As New OpstRadioButton
    Private WithEvents optPoDatDosp As New OpstRadioButton
    Private lblGradovi As New Label
    Private lstGradovi As New OpstChkListBox
    Private lblReg As New Label
    Private lstReg As New OpstChkListBox
    Private grboxDesen As New GroupBox
    Private grboxDesenI As New GroupBox
    Private grboxDesenII As New GroupBox
    Private grboxDesenIII As New GroupBox
    Private grboxSelect As New GroupBox
    Private grboxKonto As New GroupBox
    Private lblDivizija As New Label
    Private lblImeDivizija As New Label
    Private WithEvents txtDivizija As New TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)

    Private lblPodr As New Label
    Private WithEvents lstPodr As New OpstListBox

    Private lblPod1 As New Label
    Private lblImePod1 As New Label
    Private WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
    Private lblPod2 As New Label
    Private lblImePod2 As New Label
    Private WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)
    Private lblPod3 As New Label
    Private lblImePod3 As New Label
    Private WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)
    Private lblPod4 As New Label
    Private lblImePod4 As New Label
    Private WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)
    Private lblPod5 As New Label
    Private lblImePod5 As New Label
    Private WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)
    Private lblPod6 As New Label
    Private lblImePod6 As New Label
    Private WithEvents txtPod6 As New TugaSifra("KDrugo6", 4, lblImePod6, Nothing, True)
    Private lblPod7 As New Label
    Private lblImePod7 As New Label
    Private WithEvents txtPod7 As New TugaSifra("KDrugo7", 4, lblImePod7, Nothing, True)

    Private lblChPod1 As New Label
    ''' <summary>
    ''' Each chKPod checkbox stays hidden until its txtPod field has text (see Proveri). Its state
    ''' is passed as the matching v14Da flag.
    ''' </summary>
    Private WithEvents chKPod1 As New OpstCheckBox
    Private lblChPod2 As New Label
    Private WithEvents chKPod2 As New OpstCheckBox
    Private lblChPod3 As New Label
    Private WithEvents chKPod3 As New OpstCheckBox
    Private lblChPod4 As New Label
    Private WithEvents chKPod4 As New OpstCheckBox
    Private lblChPod5 As New Label
    Private WithEvents chKPod5 As New OpstCheckBox
    Private lblChPod6 As New Label
    Private WithEvents chKPod6 As New OpstCheckBox
    Private lblChPod7 As New Label
    Private WithEvents chKPod7 As New OpstCheckBox
    Private lblTipKup As New Label
    Private lblImeKup As New Label
    Private WithEvents txtTipKup As New TugaSifra("Gtipkup", 11, lblImeKup, True, Nothing)
    Private lblRokOdKomint As New Label
    Private WithEvents chRokOdKomint As New OpstCheckBox

    Private lblTipDok As New Label
    Private lstTipDok As New OpstChkListBox


    ''''pomosna promenliva
    Private sKojaSkala As String
    ''' <summary>
    ''' Last entry of sKojaSkala with spaces and commas removed, filled by DajMaxSkala and passed to
    ''' the report.
    ''' </summary>
    Private MaxSkala As String

    ''' <summary>
    ''' Read once, when the form object is built. Only the value "D" makes DodajPanelGrKupArt add
    ''' the btnGrKup panel.
    ''' </summary>
    Private PrikGrKup As String = TekParam.ZemiStr("PrikgrKup").Trim
    Private lblGrKup As New Label
    Private WithEvents btnGrKup As New Button
    ''' <summary>
    ''' Pop-up opened by btnGrKup; its VratiPodatoci event fills GrKupObj.
    ''' </summary>
    Private WithEvents wPopUpKomint As New NasPanelPopUpGrKomObj(5, 100, Nothing, Nothing, True, "F")
    Private pnlGrArtKup As New Panel
    ''' <summary>
    ''' Stays Nothing until the pop-up returns a value, and is passed to the report as it is.
    ''' </summary>
    Private GrKupObj As String

    ''Dodadeno

    Private lblDatNalDo As New Label
    ''' <summary>
    ''' Changing this date unchecks chSite1, so picking a date is enough to make it take effect.
    ''' </summary>
    Private WithEvents txtDatNalDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblch1 As New Label
    Private chSite1 As New OpstCheckBox

    Private lblStavki As New Label
    ''' <summary>
    ''' chStavki and chGrupa exclude each other through their CheckedChanged handlers, and they map
    ''' to Stav = "D" and Stav = "X".
    ''' </summary>
    Private WithEvents chStavki As New OpstCheckBox

    Private lblGrupa As New Label
    Private WithEvents chGrupa As New OpstCheckBox

#End Region

    ''' <summary>
    ''' AktMoznost goes to the base constructor and is used again by PostaviPrivFilt when privileges
    ''' are resolved.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        ' This call is required by the Windows Form Designer.

        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' Prefixes ImeNaUserot, so each user gets a separate internal name for this screen.
    ''' </summary>
    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & "SpecNenplPobIOS"
    End Function
    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function
    Protected Overrides Function PregledKadeDef() As String
        Return "E"
    End Function
    ''' <summary>
    ''' The layout calls come in open/add/close pairs (NovGroupRadio with ZavrsiGroupRadio, NovGroup
    ''' with ZavrsiGroup, NovBezGroup with ZavrsiNovBezGroup). Keep each new DodPole call inside a
    ''' matching pair and in the order the fields should appear.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        '''''''''''Iscrtuvanje kontroli

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("prazen", 550, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)

        ''''''Lev del od ekranot'

        NovContainer(pnlLev)


        'RadioButton 
        NovGroupRadio(grboxKupDob, pnlLev, "p-prik")
        DodPoleRadio("m-dobavuvac", optDob)
        DodPoleRadio("m-kupuvac", optKup)
        ZavrsiGroupRadio(190)


        ''Komandni Readio buttona
        NovBezGroup()

        ' chGrupa and chStavki are laid out only for this FirmaRPT value; elsewhere they stay
        ' unchecked, so Stav is passed as "".
        If FirmaRPT = "GARMERO" Then
            DodPoleMe("prazen", 15, lblGrupa, chGrupa)
            DodPoleMe("prazen", 15, lblStavki, chStavki)

        End If
        DodPoleMe("dat-dok-do", 8, lblDatDokOd, txtDatDokDo)
        DodPoleMe("m-datnal-do", 8, lblDatNalDo, txtDatNalDo)
        ' Puts chSite1 to the right of the txtDatNalDo row; while it is checked, no order-date
        ' limit is sent.
        DodPoleMeDesnoTxt(1, 10, lblDatNalDo, chSite1)

        NadoluTekMe(0.7)
        DodPoleMe("dat-presm-skala", 8, lblDatPresm, txtDatPresm)
        DodPoleMe("prazen", 5, lblNadPodX, txtNadPodX)
        DodPoleOpisMe("m-kto_anal", 8, lblKto, txtKto, lblImeKto, 10)
        DodPoleMe("komint", 6, lblSifra, txtSifraOd)
        DodPoleMeDesnoTxt(1, 6, lblSifra, txtSifraDo)
        DodPoleMe("prazen", 30, lblImeKomOd, lblImeKomOd)
        NadoluTekMe(0.7)

        DodPoleOpisMe(NajdiOpcImeMaska("p-komerc"), 6, lblPatnik, txtPat, lblImePat, 10)

        DodPoleOpisMe("prazen", 2, lblIstTek, txtIstTek, lblOpisIstTek, 10)

        ZavrsiNovBezGroup()

        NovGroupRadio(grboxDesenI, pnlLev, "prazen")

        ' grboxDesenI holds only optPoDatDosp; DrugoLoad later moves the group beside
        ' grpKadePrikazi.
        DodPoleRadio("qwe", optPoDatDosp)

        ZavrsiGroupRadio(190)

        ' Adds the pop-up button panel only when PrikGrKup is "D".
        DodajPanelGrKupArt()

        ''Desen  

        NovContainer(pnlDesen)

        NovTabCelAnchorGore(MojTabCel, 570)
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)

        ''Radio buttons GroupBox I
        NovGroupRadio(grboxDesen, MojTabOsnoven, "prazen")

        DodPoleRadio("p-perI", optI)
        DodPoleRadio("p-perII", optII)
        DodPoleRadio("p-perIII", optIII)
        DodPoleRadio("p-perIV", optIV)
        ZavrsiGroupRadio(300)

        NovGroup(grboxDesenII, MojTabOsnoven, "prazen")
        DodPole("p-vrem_skala", 10, lblSkala, lstSkala)
        NadoluTekMe(2.3)
        ZavrsiGroup(300)


        NovBezGroup()

        DodPoleOpisMe(NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGrOrgEd, txtGrOrgEd, lblImeGrOrgEd, 10)


        ' Checked accounts from lstKonta are read with DajCekiraniSoNavodnici and may be extended
        ' with txtKto in IzvrsiPrikaz.
        DodPoleMe("m-kto_anal", 12, lblKonta, lstKonta)
        NadoluTekMe(1.3)
        DodPoleMe("m-TipDok", 16, lblTipDok, lstTipDok)

        NadoluTekMe(3.5)

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("m-nivo", 3, lblNivo, txtNivo, lblImeNivo, 10)
        DodPoleMe("p-podr", 10, lblPodr, lstPodr)
        ZavrsiNovBezGroup()

        ' The second tab holds the customer type, the seven txtPod filters with their contra
        ' checkboxes, cities and regions.
        NovTabEden("p-dr_filtri", MojTabVtor, MojTabCel)

        NovContainer(MojTabVtor)

        NovBezGroup()

        DodPoleOpisMe(NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)
        DodPoleOpisMe(NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        ' Each txtPod field is followed by its contra checkbox; txtPodN's Validated handler
        ' controls chKPodN's visibility.
        DodPoleMe("prazen", 15, lblChPod1, chKPod1)

        DodPoleOpisMe(NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleMe("prazen", 15, lblChPod2, chKPod2)
        DodPoleOpisMe(NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleMe("prazen", 15, lblChPod3, chKPod3)
        DodPoleOpisMe(NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleMe("prazen", 15, lblChPod4, chKPod4)
        DodPoleOpisMe(NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
        DodPoleMe("prazen", 15, lblChPod5, chKPod5)
        DodPoleOpisMe(NajdiOpcImeMaska("podelba6"), 4, lblPod6, txtPod6, lblImePod6, 10)
        DodPoleMe("prazen", 15, lblChPod6, chKPod6)
        DodPoleOpisMe(NajdiOpcImeMaska("podelba7"), 4, lblPod7, txtPod7, lblImePod7, 10)
        DodPoleMe("prazen", 15, lblChPod7, chKPod7)


        DodPoleMe(NajdiOpcImeMaska("p-grad"), 12, lblGradovi, lstGradovi)
        NadoluTekMe(1.3)
        DodPoleMe("m-region", 12, lblReg, lstReg)

        NadoluTekMe(1.3)


        ZavrsiNovBezGroup()

        DefContainer()

    End Sub


    Protected Overrides Sub DrugoLoad()
        MojTabCel.Top -= 15
        ''''Default vrednosti

        optDob.Checked = True
        ActiveControl = optDob

        chSite.Text = resTek.GetStrRob("p-check")
        lblch.Top = chSite.Top
        txtDatDokOd.Value = PrvDatumGod(Now)
        ' Setting this text raises txtNadPodX_TextChanged, which clears optI to optIV and
        ' lstSkala. lstSkala is still empty here, because PopolniListi runs afterwards.
        txtNadPodX.Text = "60"
        optPoDatDosp.Checked = True

        optPoDatFakt.Text = resTek.GetStrRob("p-dat_fakt")
        optPoDatDosp.Text = resTek.GetStrRob("p-dat_dosp")

        ' The list must be filled before its height is set and before the label below is rebuilt
        ' with the default 60.
        PopolniListi()
        lstSkala.Height = 90

        lblNadPodX.Text = resTek.GetStrRob("p-do_nad") & " " & txtNadPodX.Text & " " & resTek.GetStrRob("p-denovi")
        txtNadPodX.MozeNeg = False

        lblImeKomOd.Left = lblSifra.Left

        lstGradovi.Height = 60
        lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")

        lstReg.Height = 60
        lstReg.Width = 200
        lstReg.PopolniLista("Gregion")

        ' Accounts come from the stored procedure sp_ListBoxKta, and document types from
        ' sp_PodigniMatTipDok further down.
        lstKonta.PopolLstOdProcedura("sp_ListBoxKta", "", "-1")
        lstKonta.Height = 60
        lstKonta.Width = 200

        ' Aligns grboxDesenI with grpKadePrikazi, whose position must already be set by the base
        ' screen.
        grboxDesenI.Left = grpKadePrikazi.Left + grpKadePrikazi.Width + 10
        grboxDesenI.Top = grpKadePrikazi.Top
        txtIstTek.Text = "T"
        lblOpisIstTek.Text = resTek.GetStrRob("p-ist_tek")

        ''''TEST lista podrabotuvanje
        lstPodr.Height += 5
        PopolniListiPodr()

        '''''

        optI.Width += 80
        optII.Width += 80
        optIII.Width += 80
        optIV.Width += 80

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
        ' All contra checkboxes start hidden; Proveri shows one only after its txtPod field is
        ' validated with text.
        chKPod1.Visible = False
        chKPod2.Visible = False
        chKPod3.Visible = False
        chKPod4.Visible = False
        chKPod5.Visible = False
        chKPod6.Visible = False
        chKPod7.Visible = False
        btnGrKup.Text = resTek.GetStrRob("p-gr_Diviz")

        btnGrKup.Height = 40
        btnGrKup.Width = 110
        pnlGrArtKup.BackColor = System.Drawing.Color.FromArgb(CType(204, Byte), CType(232, Byte), CType(214, Byte))

        chSite1.Text = resTek.GetStrRob("p-check")
        ' Checked by default, so the report gets an empty v2nalizo until a date is chosen or the
        ' box is cleared.
        chSite1.Checked = True
        chSite1.Left -= 20

        'DODADENO
        chGrupa.Left = grboxKupDob.Left + grboxKupDob.Width + 5
        chGrupa.Top = optDob.Top
        chGrupa.Text = resTek.GetStrRob("Grupa")

        chStavki.Left = grboxKupDob.Left + grboxKupDob.Width + 5
        chStavki.Top = optKup.Top
        chStavki.Text = resTek.GetStrRob("m-stavki")

        ' Renames the controls first, then assigns the privilege names to txtPod1 to txtPod7 and
        ' lets PrivFilt apply them to the form.
        IminjataPostavi()
        PostaviPrivFilt()

    End Sub
    ''' <summary>
    ''' Builds the small button panel only when PrikGrKup is "D". The panel is added straight to the
    ''' form at a fixed position, not through the layout helpers.
    ''' </summary>
    Private Sub DodajPanelGrKupArt()

        If PrikGrKup = "D" Then
            btnGrKup.Size = New Size(35, 20)
            btnGrKup.Location = New System.Drawing.Point(4, 5)
            With pnlGrArtKup
                .Size = New System.Drawing.Size(130, 60)
                .Location = New System.Drawing.Point(210, 480)
                .Controls.AddRange(New System.Windows.Forms.Control() {btnGrKup})
                .BackColor = System.Drawing.Color.FromArgb(CType(214, Byte), CType(214, Byte), CType(231, Byte))

            End With


            Me.Controls.AddRange(New System.Windows.Forms.Control() {pnlGrArtKup})
        End If

    End Sub

    ''' <summary>
    ''' Two sort choices: index 0 holds "sifra" and index 1 holds "ime", shown through getIme and
    ''' keyed by getKod.
    ''' </summary>
    Private Sub PopolniListiPodr()
        Dim MyArr As New ArrayList

        lstPodr.Font = New Font(fontTekNum, 9)
        With MyArr
            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), "sifra"))
            .Add(New ArrListBox(resTek.GetStrRob("Ime"), "ime"))

        End With

        With lstPodr
            .DataSource = MyArr
            .DisplayMember = "getIme"
            .ValueMember = "getKod"

        End With
    End Sub

    ''' <summary>
    ''' Gives the controls fixed short Names so they can be found by name rather than by their field
    ''' names.
    ''' </summary>
    Private Sub IminjataPostavi()
        optKup.Name = "oKup"
        optDob.Name = "oDob"
        txtOrgEd.Name = "tOrgEd"

        txtKto.Name = "tKto"
        txtSifraOd.Name = "tSifraOd"
        txtSifraDo.Name = "tSifraDo"

        txtNivo.Name = "tNivo"
        txtPat.Name = "tPat"
        txtIstTek.Name = "tIstTek"
        txtNadPodX.Name = "tNadPodX"
        optPoDatFakt.Name = "oPoDatFakt"
        optPoDatDosp.Name = "oPoDatDosp"

        optI.Name = "oI"
        optII.Name = "oII"
        optIII.Name = "oIII"
        optIV.Name = "oIV"

        txtDivizija.Name = "tDivizija"


        lstPodr.Name = "lPodr"


    End Sub
    ''' <summary>
    ''' Height comes from the base helper ZgolemenaVisina with a factor of 2.8.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer

        Return ZgolemenaVisina(2.8)

    End Function
    ''' <summary>
    ''' Fills the scale list with day counts that rise from 10 to 720. Some display texts come from
    ''' resources and others are literal numbers, but every item's code is the plain number.
    ''' DodeliEksternoArr gives the list the same array.
    ''' </summary>
    Private Sub PopolniListi()

        Dim MyArr As New ArrayList

        lstSkala.Font = New Font(fontTekNum, 9)
        With MyArr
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
            .DataSource = MyArr
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
            .DodeliEksternoArr(MyArr)

        End With

    End Sub

    ''' <summary>
    ''' After confirmation, focus returns to the first code field.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtSifraOd
    End Sub
    ''' <summary>
    ''' Gathers every filter into local values and makes one call to IzvFin.SpecNenplPobIOS.
    ''' Unchecked options keep the defaults set at the top: flags Ne, sort by code, no order-date
    ''' limit and empty Stav.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim TrueDB As Boolean = True
        Dim KupDobVr As KupuvacDobavuvac = KupuvacDobavuvac.Kupuvac
        Dim v2, v2nalizo, v3 As String
        Dim v12 As DaNe
        Dim v2gradovi, v2kta As String
        Dim v14Da, v14Da1, v14Da2, v14Da3, v14Da4, v14Da5, v14Da6, v14Da7 As DaNe
        Dim Stav As String
        v2gradovi = lstGradovi.DajCekirani
        Dim v2reg1 As String = lstReg.DajCekirani
        v2kta = lstKonta.DajCekiraniSoNavodnici
        Dim podred1 As Podreduvanje = Podreduvanje.PoSifra
        Dim v16 As DaNe = DaNe.Da
        Dim v17 As DaNe = DaNe.Ne
        Dim v7 As String = lstTipDok.DajCekiraniPoNovo

        v14Da = DaNe.Ne
        v14Da1 = DaNe.Ne
        v14Da2 = DaNe.Ne
        v14Da3 = DaNe.Ne
        v14Da4 = DaNe.Ne
        v14Da5 = DaNe.Ne
        v14Da6 = DaNe.Ne
        v14Da7 = DaNe.Ne
        v2nalizo = ""
        Stav = ""

        ' Sorting by name is chosen when lstPodr's TopIndex is 1 (the "ime" entry, index 1 in
        ' PopolniListiPodr); any other value keeps PoSifra.
        If lstPodr.TopIndex = 1 Then
            podred1 = Podreduvanje.PoIme
        End If

        ' When chSite is checked, v3 stays Nothing and no document end date is sent.
        If chSite.Checked <> TrueDB Then
            v3 = System.Convert.ToString(txtDatDokDo.Value)
        End If

        v2 = System.Convert.ToString(txtDatPresm.Value)
        ' With chSite1 checked, which is the default, v2nalizo stays "".
        If chSite1.Checked <> TrueDB Then
            v2nalizo = System.Convert.ToString(txtDatNalDo.Value)
        End If
        ' Order matters: KojaSkala writes sKojaSkala, which DajMaxSkala then reduces to MaxSkala.
        KojaSkala()
        DajMaxSkala()
        If optDob.Checked = TrueDB Then
            KupDobVr = KupuvacDobavuvac.Dobavuvac
        End If

        If optPoDatFakt.Checked = TrueDB Then
            v12 = DaNe.Da
        Else
            v12 = DaNe.Ne
        End If

        If chRokOdKomint.Checked = TrueDB Then
            v17 = DaNe.Da
        End If

        ' The flags are offset by one name: chKPod1 sets v14Da, chKPod2 sets v14Da1 and so on, up
        ' to chKPod7, which sets v14Da6.
        If chKPod1.Checked = TrueDB Then
            v14Da = DaNe.Da
        End If
        If chKPod2.Checked = TrueDB Then
            v14Da1 = DaNe.Da
        End If
        If chKPod3.Checked = TrueDB Then
            v14Da2 = DaNe.Da
        End If
        If chKPod4.Checked = TrueDB Then
            v14Da3 = DaNe.Da
        End If
        If chKPod5.Checked = TrueDB Then
            v14Da4 = DaNe.Da
        End If
        If chKPod6.Checked = TrueDB Then
            v14Da5 = DaNe.Da
        End If
        If chKPod7.Checked = TrueDB Then
            v14Da6 = DaNe.Da
        End If

        ' Single quotes in txtKto are doubled before the text is quoted. For example, v2kta
        ' "'1200'" and txtKto "1300" give "'1200','1300'"; with an empty v2kta the result is just
        ' "'1300'".
        If txtKto.Text <> "" Then
            If v2kta.Trim <> "" Then
                v2kta = v2kta & ",'" & txtKto.Text.Replace("'", "''") & "'"
            Else
                v2kta = v2kta & "'" & txtKto.Text.Replace("'", "''") & "'"
            End If

        End If

        ' chStavki is tested last, so "D" would win if both boxes were checked, but their handlers
        ' keep at most one of them checked.
        If chGrupa.Checked = TrueDB Then
            Stav = "X"
        End If
        If chStavki.Checked = TrueDB Then
            Stav = "D"
        End If
        ' The argument order must match IzvFin.SpecNenplPobIOS exactly. Note that txtPod6 and
        ' txtPod7 come after v7, separate from txtPod1 to txtPod5.
        IzvFin.SpecNenplPobIOS(KadeIzv, KupDobVr, txtSifraOd.Text, txtSifraDo.Text, v3, v2, sKojaSkala, v12, MaxSkala, v2kta, txtNivo.Text, txtOrgEd.Text, v2gradovi, v2reg1, txtPat.Text, txtGrOrgEd.Text, txtDivizija.Text, txtIstTek.Text, podred1, txtPod1.Text, txtPod2.Text, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtTipKup.Text, v17, v7, txtPod6.Text, txtPod7.Text, v14Da, v14Da1, v14Da2, v14Da3, v14Da4, v14Da5, v14Da6, GrKupObj, v2nalizo, Stav)
    End Sub

    ''' <summary>
    ''' Takes the last entry of sKojaSkala. For "30,60,90," the trailing comma is dropped to give
    ''' "30,60,90", the last comma is at position 6, Mid gives ",90", and removing commas leaves
    ''' "90". Short input such as "60," skips the search and becomes "60".
    ''' </summary>
    Private Sub DajMaxSkala()
        Dim Pozici As Int32 = Nothing
        ' Text of four characters or fewer, such as "120,", cannot hold two entries, so it is only
        ' cleaned of spaces and commas.
        If Len(sKojaSkala) > 4 Then
            MaxSkala = Mid(sKojaSkala, 1, Len(sKojaSkala) - 1)
            Pozici = InStrRev(MaxSkala, ",")
        Else
            MaxSkala = sKojaSkala
        End If
        ' Pozici is an Int32, so comparing it with Nothing means comparing it with 0. When no
        ' comma is found, the whole trimmed text is kept.
        If Pozici <> Nothing Then
            MaxSkala = Trim(Mid(MaxSkala, Pozici))
        End If
        MaxSkala = Replace(MaxSkala, " ", "")
        MaxSkala = Replace(MaxSkala, ",", "")

    End Sub
    ''' <summary>
    ''' Rounds the day count to a whole number. Math.Round on a Decimal rounds halves to the even
    ''' neighbour, so "2.5" becomes "2" and "3.5" becomes "4". Convert.ToDecimal needs text it can
    ''' parse.
    ''' </summary>
    Private Sub txtNadPodX_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNadPodX.Validated
        txtNadPodX.Text = System.Convert.ToString(System.Math.Round(System.Convert.ToDecimal(txtNadPodX.Text), 0))
        txtNadPodX.Text = Trim(txtNadPodX.Text)

    End Sub

    ''' <summary>
    ''' Typing a day count makes it the active scale source: every option and every lstSkala item is
    ''' cleared, and the label repeats the new number.
    ''' </summary>
    Private Sub txtNadPodX_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNadPodX.TextChanged
        txtNadPodX.Text = Replace(Trim(txtNadPodX.Text), "-", "")

        lblNadPodX.Text = resTek.GetStrRob("p-do_nad") & " " & txtNadPodX.Text & " " & resTek.GetStrRob("p-denovi")

        optI.Checked = False
        optII.Checked = False
        optIII.Checked = False
        optIV.Checked = False
        lstSkala.Decekiraj()

    End Sub
    ''' <summary>
    ''' Checking a scale item clears optI to optIV, so only one scale source stays active.
    ''' </summary>
    Private Sub lstSkala_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lstSkala.ItemCheck
        optI.Checked = False
        optII.Checked = False
        optIII.Checked = False
        optIV.Checked = False
    End Sub

    ''' <summary>
    ''' Choosing a preset scale clears the checked lstSkala items; the same rule is repeated for
    ''' optII to optIV.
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

    ''' <summary>
    ''' Priority: checked lstSkala items first, then optI to optIV in order, then txtNadPodX. The
    ''' result is always followed by a comma and is written to sKojaSkala; the function itself
    ''' returns nothing.
    ''' </summary>
    Private Function KojaSkala() As String
        Dim sPomSkala As String
        sPomSkala = lstSkala.DajCekirani()

        If sPomSkala <> "" Then
            sKojaSkala = sPomSkala & ","
        ElseIf optI.Checked = True Then
            sKojaSkala = optI.Text & ","
        ElseIf optII.Checked = True Then
            sKojaSkala = optII.Text & ","
        ElseIf optIII.Checked = True Then
            sKojaSkala = optIII.Text & ","
        ElseIf optIV.Checked = True Then
            sKojaSkala = optIV.Text & ","
        Else
            sKojaSkala = txtNadPodX.Text.Trim & ","
        End If


    End Function

    ''' <summary>
    ''' An org unit and a group of org units exclude each other: validating a non-empty value in one
    ''' clears the other, and this handler and the next do the same in opposite directions.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGrOrgEd.Text = ""
        End If

    End Sub
    Private Sub txtGrOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrOrgEd.Validated
        If txtGrOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Each txtPod field's Validated handler calls Proveri with its own chKPod checkbox.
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
    ''' Shows the checkbox when the field holds text. When the field is blank, it unchecks and hides
    ''' the box, so a hidden box never sends Da. The return value is never set.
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
    ''' The privilege names must be assigned to the txtPod fields before RazresiPrivil is called for
    ''' this form and AktMoznost.
    ''' </summary>
    Private Sub PostaviPrivFilt()

        txtPod1.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup1
        txtPod2.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup2
        txtPod3.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup3
        txtPod4.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup4
        txtPod5.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup5
        txtPod6.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup6
        txtPod7.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup7

        cPrivFilt = New PrivFilt

        cPrivFilt.RazresiPrivil(Me, AktMoznost)

    End Sub
    ''' <summary>
    ''' Left-menu entries for this screen, starting with an empty first element.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim n As String()
        n = New String() {"", "a-kartdob", "a-kartkup", "a-pregkomint", "a-analfindok"}
        Return n
    End Function

    Private Sub btnGrKup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrKup.Click
        wPopUpKomint.Aktiviraj()

    End Sub


    ''' <summary>
    ''' Stores the pop-up's GrKup property, not the Grkup argument, as the value later sent to the
    ''' report.
    ''' </summary>
    Private Sub wPopUpKomint_VratiPodatoci(ByVal Grkup As String) Handles wPopUpKomint.VratiPodatoci
        GrKupObj = wPopUpKomint.GrKup
    End Sub

    Private Sub txtDatNalDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalDo.ValueChanged
        chSite1.Checked = False

    End Sub

    ''' <summary>
    ''' Keeps chStavki and chGrupa exclusive; the next handler does the same in reverse.
    ''' </summary>
    Private Sub chStavki_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chStavki.CheckedChanged
        If chStavki.Checked = True Then
            chGrupa.Checked = False
        End If
    End Sub

    Private Sub chGrupa_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chGrupa.CheckedChanged
        If chGrupa.Checked = True Then
            chStavki.Checked = False
        End If
    End Sub
End Class
