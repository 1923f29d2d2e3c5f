''' <summary>
''' A filter form built on PodgOpst collects settings and runs one report. NacrtajEkran lays out the
''' controls, DrugoLoad fills in defaults, captions, list contents and initial visibility, and
''' IminjataPostavi then renames the controls. Validated and CheckedChanged handlers keep paired
''' inputs exclusive: txtOrgEd versus txtGOrgEd, txtPat versus txtGPat, txtTipNar versus lstTipNar,
''' and chPoLok versus chLimitPoDiv. IzvrsiPrikaz reads the controls, turns their states into DaNe,
''' Sostojba, KakovReport and similar values, and passes them all to IzvMater.AnalNaracki in one
''' positional call. The field bBeseKom keeps the last partner code loaded, so lstObj is refilled
''' only when that code changes.
''' </summary>
Public Class Podg_SM_AnalNar
    Inherits PodgOpst

    ''' <summary>
    ''' Partner code whose objects were last loaded into lstObj. txtKomint_Validated compares the
    ''' trimmed entry against it and clears and reloads the list only when the two differ.
    ''' </summary>
    Dim bBeseKom As String

    Dim DaliVlez As String

    Dim Koment() As String

    Dim sKade, sKoment, sImeRep, sNsl As String

    ''' <summary>
    ''' Read once when the form is built. DrugoLoad and NaknPoPotv treat the text "0" as having no
    ''' default; any other value is copied into txtTipNar.
    ''' </summary>
    Dim DefTipNar As String = Konv.ObjVoStr(TekParam.ZemiInt("DefSifNar"))
    ''' <summary>
    ''' When this value, trimmed, equals CALNOREL, DrugoLoad pre-checks chArtikli, which switches
    ''' the form into its chArtikli layout.
    ''' </summary>
    Dim CijaAnalitika As String = TekParam.ZemiStr("CijaFakt")

    ''' <summary>
    ''' Only the value "D" lets the chArtikli and chPoLok handlers show grboxLimit again. With any
    ''' other value those handlers never make it visible.
    ''' </summary>
    Dim LimitPoDiv As String = TekParam.ZemiStr("AN_LimitPoDiv")

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' With no assignment in its body, this String function returns Nothing.
    ''' </summary>
    Protected Overrides Function ImeIzvestaj() As String
    End Function

    Protected Overrides Function ImeInterno() As String
        ' The suffix is appended to ImeNaUserot. For example, a value of "X1" yields
        ' "X1SM_AnalNar".
        ImeInterno = ImeNaUserot & "SM_AnalNar"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        ' The height 550 given here matches the value that TocnaVisina returns.
        OpstiPodatociForma("meni-anal_mat_dok", 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        'define panel left
        NovContainer(pnlLev)

        NovGroup(grboxOrgEd, pnlLev, "prazen")
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        ZavrsiGroup(390)


        NovGroup(grboxNaracka, pnlLev, "m-naracki")
        DodPoleOpis("Sifra", 6, lblTipNar, txtTipNar, lblImeTipNar, 10)
        ' txtOd and txtDo share lblOd as a range pair. Changing either date fires
        ' txtOd_ValueChanged, which unchecks chSite and so turns the date filter on.
        DodPole("datum", 8, lblOd, txtOd)
        DodPoleDesnoTxt(1, 8, lblOd, txtDo)
        DodPole("prazen", 12, lblch, chSite)
        ' Due-date pair. A change to either picker unchecks chSite2 through
        ' txtDatDospOd_ValueChanged.
        DodPole("p-datdosp", 8, lblDatDospOd, txtDatDospOd)
        DodPoleDesnoTxt(1, 8, lblDatDospOd, txtDatDospDo)
        DodPole("prazen", 10, lblch1, chSite2)
        ZavrsiGroup(390)

        NovGroupRadio(grboxCh, pnlLev, "prazen")
        DodPoleCheckBox("p-po_art", chArtikli)
        DodPoleCheckBox("mp-So_danok", chSoDanok)
        ZavrsiGroupRadio(190)
        ' This group is stacked in the left panel here, but DrugoLoad moves it beside grboxCh.
        NovGroupRadio(grboxOPT, pnlLev, "p-prik")
        DodPoleRadio("site", optSite)
        DodPoleRadio("p-realiz", optRealiz)
        DodPoleRadio("p-ne_realiz", optNeRealiz)
        DodPoleRadio("celo-nerealiz", optCelaNeRealiz)
        ' Keeping optSite as the default leaves KakovSost at Sostojba.Site in IzvrsiPrikaz.
        optSite.Checked = True
        ZavrsiGroupRadio(190)

        NovGroupRadio(grboxPoSto, pnlLev, "prazen")
        DodPoleRadio("p-samo_podok", optPoDok)
        DodPoleRadio("p-samo_poart", optPoArt)
        DodPoleRadio("p-ipodok_ipoart", optPoDokPoArt)
        DodPoleCheckBox("p-rekap_poedmera", chPoEdMera)
        ' With optPoDok as the default, kakov stays KakovReport.PoDokument unless optPoArt or
        ' optPoDokPoArt is chosen.
        optPoDok.Checked = True
        ZavrsiGroupRadio(190)

        NovContainer(pnlDesen)
        NovBezGroup()

        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        NadoluTekMe(1.0F)
        DodPoleMe("broj", 8, lblBrNarOd, txtBrNarOd)
        DodPoleMeDesnoTxt(1, 8, lblBrNarOd, txtBrNarDo)
        DodPoleOpisMe("komint", 6, lblKomint, txtKomint, lblImeKomint, 10)
        NadoluTekMe(1.0F)
        DodPoleOpisMe("p-VlIz", 2, lblVlIz, txtVlIz, lblOpisVlIz, 15)
        ZavrsiNovBezGroup()

        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        Me.Width = Me.Width + 70


        chSite.Text = resTek.GetStrRob("p-check")
        chSite2.Text = resTek.GetStrRob("p-check")


        lblOpisVlIz.Text = resTek.GetStrRob("p-lblvliz")

        If Zemi.OgraniciSamoNaOrgedIzv <> "" Then
            ' Setting txtOd fires txtOd_ValueChanged, which unchecks chSite, so the form opens
            ' with the date filter active. With a restriction the range starts today; otherwise it
            ' starts seven days back, e.g. on the 10th it starts on the 3rd.
            txtOd.Value = Date.Today
        Else
            txtOd.Value = Date.Today.AddDays(-7)
        End If

        ' These assignments fire txtDatDospOd_ValueChanged, which unchecks chSite2. chSite2 is
        ' therefore checked only after both values are set, so the due-date filter starts off.
        txtDatDospOd.Value = Date.Today.AddDays(-3)

        txtDatDospDo.Value = Date.Today.AddDays(2)

        chSite2.Checked = True

        txtVlIz.Text = "S"
        ' Under a restriction the unit code is fixed and read-only and the group inputs are
        ' hidden. IzvrsiPrikaz then takes its txtOrgEd branch.
        If Zemi.OgraniciSamoNaOrgedIzv <> "" Then
            txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedIzv
            txtOrgEd.ReadOnly = True
            txtGOrgEd.ReadOnly = True
            txtGOrgEd.Visible = False
            lblGOrgEd.Visible = False
        ElseIf TekParam.DefOrg <> "" Then
            txtOrgEd.Text = ""

        ElseIf TekParam.DefGrOrg <> "" Then
            ' The default group code applies only when there is no restriction and DefOrg is
            ' empty.
            txtGOrgEd.Text = TekParam.DefGrOrg
        Else
            txtOrgEd.Text = ""

        End If
        grboxOPT.Top = grboxCh.Top
        ' Places grboxOPT beside grboxCh, 10 pixels to its right and at the same top.
        grboxOPT.Left = grboxCh.Left + grboxCh.Width + 10

        ' Starts unchecked and hidden. chArtikli_CheckStateChanged checks it when chArtikli is
        ' checked and does not uncheck it afterwards, so SoDanok stays Da once chArtikli has been
        ' checked.
        chSoDanok.CheckState = CheckState.Unchecked

        chSoDanok.Visible = False
        lblSoDanok.Visible = False

        ' Both boxes checked gives MaterUsl.Site in IzvrsiPrikaz. Unchecking one narrows the
        ' result to the other, and unchecking both also gives Site.
        chArt.CheckState = CheckState.Checked
        chUsl.CheckState = CheckState.Checked

        chArt.Text = resTek.GetStrRob("meni-art")
        chUsl.Text = resTek.GetStrRob("p-usl")

        grboxArtikl.Visible = False

        If DefTipNar <> "0" Then
            txtTipNar.Text = DefTipNar
        End If

        grboxPoSto.Top = grpKadePrikazi.Top + 10
        grboxPoSto.Left = grpKadePrikazi.Left + grpKadePrikazi.Width + 10

        grboxPoSto.Visible = False

        If CijaAnalitika.Trim = "CALNOREL" Then
            ' Checking here fires chArtikli_CheckStateChanged. That handler re-shows grboxArtikl
            ' after the hide above and hides lstPodr1, grboxVnes and grboxLimit.
            chArtikli.Checked = True
        End If

        lstReg.Height = 100
        lstReg.Width = 200

        lstReg.PopolniLista("Gregion")

        lstGradovi.Height = 100
        lstGradovi.Width = 200

        lstGradovi.PopolniLista("Grad")

        chPoReg.Text = resTek.GetStrRob("p-po_reg")

        ' Each list receives two fixed entries. The grouping test in IzvrsiPrikaz looks only for
        ' index 1, the second entry, in these lists.
        PopolniListi()
        With lstPodr
            .Height = .Height + 5
        End With
        PopolniListi1()
        With lstPodr1
            .Height = .Height + 5
        End With

        chSite3.Text = resTek.GetStrRob("p-check")
        ' With chSite3 checked the entry-date strings stay Nothing until either entry-date picker
        ' is validated.
        chSite3.Checked = True

        txtDatVnesDo.Value = Date.Now

        ' The custom format shows hours and minutes because txtDatVnesDo is set from Date.Now,
        ' which includes the time of day.
        txtDatVnesOd.Format = DateTimePickerFormat.Custom
        txtDatVnesOd.CustomFormat = "dd.MM.yyyy HH:mm"

        txtDatVnesDo.Format = DateTimePickerFormat.Custom
        txtDatVnesDo.CustomFormat = "dd.MM.yyyy HH:mm"
        chPoLok.Text = resTek.GetStrRob("p-po_lok")
        chLimitPoDiv.Text = resTek.GetStrRob("limitpodiv")
        lblOpisKojLimit.Text = resTek.GetStrRob("opis-podnad-limit")

        lstTipNar.Height = 120
        lstTipNar.Width = 200
        lstTipNar.PopolniLista("TipNarac")

        ' Output is set to the screen, and the print, preview and XLS buttons are hidden.
        btnEkran.Checked = True

        btnPrint.Visible = False
        btnPreview.Visible = False
        btnXLS.Visible = False

        optSiteI.Checked = True
        ' Renaming comes last, after every control has already been configured under its designer
        ' name.
        IminjataPostavi()
    End Sub

    ''' <summary>
    ''' Binds lstPodr to ArrListBox items. Each item shows getIme and yields getKod as its value;
    ''' the codes "artikli" and "podgrupi" are fixed, and the captions come from resources.
    ''' </summary>
    Private Sub PopolniListi()
        Dim ListaItems As New ArrayList

        lstPodr.Font = New Font(TekProm.fontTekNum, 9)

        With ListaItems
            .Add(New ArrListBox(resTek.GetStrRob("p-art"), "artikli"))
            .Add(New ArrListBox(resTek.GetStrRob("Podgrupa"), "podgrupi"))

        End With

        With lstPodr
            .DataSource = ListaItems
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With

    End Sub

    ''' <summary>
    ''' Same binding as PopolniListi, but for lstPodr1, with the codes "orged" and "datvnes".
    ''' </summary>
    Private Sub PopolniListi1()
        Dim ListaItems As New ArrayList

        lstPodr1.Font = New Font(TekProm.fontTekNum, 9)

        With ListaItems
            .Add(New ArrListBox(resTek.GetStrRob("meni-OE"), "orged"))
            .Add(New ArrListBox(resTek.GetStrRob("p-dat_vnes"), "datvnes"))

        End With

        With lstPodr1
            .DataSource = ListaItems
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With

    End Sub

    ''' <summary>
    ''' Sets fixed Name strings on the controls. Anything that finds a control by Name must use
    ''' these values, e.g. "tOrgEd" for txtOrgEd.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        optSite.Name = "oSite"

        optRealiz.Name = "oRealiz"
        optNeRealiz.Name = "oNeRealiz"
        optCelaNeRealiz.Name = "oCenaneRealiz"

        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"

        txtPodg.Name = "tPodg"
        txtGr.Name = "tGr"
        txtGPat.Name = "tGPAt"

        txtPat.Name = "tPat"
        txtLok.Name = "tLok"
        lstPodr.Name = "olbPodr"
        txtVlIz.Name = "tVlIz"


        chPoEdMera.Name = "cEdMerai"
        chSoDanok.Name = "cSoDanok"
        chArtikli.Name = "cArtikli"
        txtBrNarDo.Name = "tBrNarDo"
        txtBrNarOd.Name = "tBrNarOd"
        txtOd.Name = "tOd"
        txtDo.Name = "tDo"
        chSite.Name = "cSite"
        chSite2.Name = "cSite2"
        txtDatDospDo.Name = "tDatDospOd"
        txtDatDospOd.Name = "tDatDospDo"

        chArt.Name = "cArt"
        chUsl.Name = "cUsl"
        optPoArt.Name = "oPoArt"
        optPoDok.Name = "oOptPoDok"
        chPoReg.Name = "cPoReg"
        txtDrugo1.Name = "tDrugo1"
        txtDrugo2.Name = "tDrugo2"
        txtDrugo3.Name = "tDrugo3"
        txtDrugo4.Name = "tDrugo4"
        txtDrugo5.Name = "tDrugo5"
        txtDrugo6.Name = "tDrugo6"
        txtDrugo7.Name = "tDrugo7"

        lstGradovi.Name = "olbgradovi"
        lstReg.Name = "olbReg"
        lstObj.Name = "olbObj"
        lstPodr1.Name = "olbPodr1"
        txtDob.Name = "tDob"
        txtGr.Name = "tGr"
        txtPodg.Name = "tPodg"
        chPoLok.Name = "cPoLok"
        lstTipNar.Name = "chkTipNar"

        optSiteI.Name = "oSiteI"

        optIspor.Name = "oIspor"
        optNeIspor.Name = "oNeIspor"
    End Sub

    ''' <summary>
    ''' Restores focus to txtOrgEd and reapplies the default type code. It also calls
    ''' lstTipNar.Decekiraj, as txtTipNar_Validated does when a code is typed.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
        If DefTipNar <> "0" Then
            txtTipNar.Text = DefTipNar
        End If
        lstTipNar.Decekiraj()
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 550
    End Function

    ''' <summary>
    ''' Each filter starts at a neutral value and changes only when its control says so. An
    ''' untouched form therefore sends Sostojba.Site for both states, Podreduvanje.PoSifra, and Ne
    ''' for every DaNe flag except SoDanok, which follows chSoDanok.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()

        Const P As Boolean = True
        Dim DatVnesOdString, DatVnesDoString As String
        Dim DatDospDoString, DatDospOdString As String
        Dim DatumOdString, DatumDoString As String
        Dim ImeOrgString, IdOrgString, PrOrgString As String
        Dim kakvoje As KakovReport = KakovReport.Standarden
        Dim KakovSost As Sostojba = Sostojba.Site
        Dim kakov As KakovReport = KakovReport.PoDokument

        Dim MaterUsl As MaterUsl
        Dim VlIzl As VlezIzlez
        Dim sKorReg, kojgradovi, KojTipNar As String
        Dim SitePoSopst As DaNe
        Dim PoEdMera As DaNe
        Dim grupiraj As Podreduvanje
        Dim PoLok As DaNe
        Dim PoLimitDiv As DaNe
        Dim SoDanok As DaNe
        Dim Ipor As Sostojba

        sKorReg = lstReg.DajCekirani()
        kojgradovi = lstGradovi.DajCekirani()
        SitePoSopst = DaNe.Ne
        PoEdMera = DaNe.Ne
        grupiraj = Podreduvanje.PoSifra
        PoLok = DaNe.Ne
        PoLimitDiv = DaNe.Ne
        KojTipNar = ""
        Ipor = Sostojba.Site

        ' The grouping depends on which list is in use. With chArtikli checked, lstPodr decides
        ' and gives PoPodgr; otherwise lstPodr1 decides and gives PoDatum. In each case the switch
        ' happens only when that list's TopIndex is 1.
        If chArtikli.Checked = True Then
            If lstPodr.TopIndex = 1 Then grupiraj = Podreduvanje.PoPodgr
        Else
            If lstPodr1.TopIndex = 1 Then grupiraj = Podreduvanje.PoDatum
        End If


        Dim kojobj As String = ""
        ' A selection that is empty or "0" leaves kojobj as an empty string.
        If lstObj.SelektiranaSifra <> "" AndAlso lstObj.SelektiranaSifra <> "0" Then
            kojobj = lstObj.SelektiranaSifra
        End If

        If optPoArt.Checked = P Then
            kakov = KakovReport.PoArtikl
        ElseIf optPoDokPoArt.Checked = P Then
            kakov = KakovReport.Detalen
        End If

        If txtVlIz.Text = "V" Then
            VlIzl = VlezIzlez.Vlez
        ElseIf txtVlIz.Text = "I" Then
            VlIzl = VlezIzlez.Izlez
        ElseIf txtVlIz.Text = "S" Then
            VlIzl = VlezIzlez.Site
        End If


        If chSoDanok.CheckState = CheckState.Checked Then
            SoDanok = DaNe.Da
        Else
            SoDanok = DaNe.Ne
        End If

        ' Convert.ToString formats each date with the current culture. While the matching "all"
        ' box is checked, the two strings stay Nothing and are passed as Nothing.
        If chSite.CheckState = CheckState.Unchecked Then
            DatumOdString = Convert.ToString(txtOd.Value)
            DatumDoString = Convert.ToString(txtDo.Value)
        End If
        If chSite2.Checked = False Then
            DatDospOdString = Convert.ToString(txtDatDospOd.Value)
            DatDospDoString = Convert.ToString(txtDatDospDo.Value)
        End If

        If chSite3.Checked = False Then
            DatVnesOdString = Convert.ToString(txtDatVnesOd.Value)
            DatVnesDoString = Convert.ToString(txtDatVnesDo.Value)
        End If
        ' A typed unit code goes into PrOrgString, and the name and id stay empty. A group code is
        ' instead expanded through BazaGrOrg. If both fields are blank, all three strings stay
        ' Nothing.
        If txtOrgEd.Text.Trim <> "" Then
            PrOrgString = txtOrgEd.Text.Trim
            ImeOrgString = ""
            IdOrgString = ""
        ElseIf txtGOrgEd.Text.Trim <> "" And txtOrgEd.Text.Trim = "" Then
            Dim UnvGrOrg As BazaGrOrg
            Dim Obr As Greski
            UnvGrOrg = New BazaGrOrg
            With UnvGrOrg
                ' If Podigni does not return True, ImeOrgString stays Nothing, but IdOrgString is
                ' still filled below.
                If .Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, Obr) = P Then
                    ImeOrgString = .DajNizaOrgEd
                End If
            End With

            ' Group code plus its name.
            IdOrgString = txtGOrgEd.Text.Trim & " " & lblGImeOrgEd.Text.Trim
            ' Example: a group code "05" whose label reads "North" gives IdOrgString "05 North"
            ' and an empty PrOrgString.
            PrOrgString = ""
        End If

        ' kakvoje is a separate argument from kakov. It follows only chArtikli, while kakov
        ' follows the radio buttons in grboxPoSto.
        If chArtikli.CheckState = CheckState.Checked Then
            kakvoje = KakovReport.PoArtikl
        End If

        If chPoReg.Checked = P Then
            SitePoSopst = DaNe.Da
        End If

        If chPoEdMera.Checked = P Then
            PoEdMera = DaNe.Da
        End If

        If optRealiz.Checked = P Then
            KakovSost = Sostojba.Realizirani
        ElseIf optNeRealiz.Checked = P Then
            KakovSost = Sostojba.Nerealizirani
        ElseIf optCelaNeRealiz.Checked = P Then
            KakovSost = Sostojba.CelosnoNerealizirani
        End If

        If chArt.CheckState = CheckState.Checked And chUsl.CheckState = CheckState.Unchecked Then
            MaterUsl = MaterUsl.Materijali
        ElseIf chArt.CheckState = CheckState.Unchecked And chUsl.CheckState = CheckState.Checked Then
            MaterUsl = MaterUsl.Uslugi
        Else
            MaterUsl = MaterUsl.Site
        End If

        If chPoLok.Checked = P Then
            PoLok = DaNe.Da
        End If

        If chLimitPoDiv.Checked = P Then
            PoLimitDiv = DaNe.Da
        End If


        ' A typed code takes priority over the list. The checked entries of lstTipNar are used
        ' only when txtTipNar is empty.
        If txtTipNar.Text = "" Then
            KojTipNar = lstTipNar.DajCekiraniPoNovo
        Else
            KojTipNar = txtTipNar.Text
        End If

        If optIspor.Checked = P Then
            Ipor = Sostojba.Isporacani
        ElseIf optNeIspor.Checked = P Then
            Ipor = Sostojba.NeIsporacani
        End If

        ' The arguments are positional, and many neighbouring parameters are plain strings, so
        ' their order must match AnalNaracki exactly. The last five arguments are constants not
        ' tied to any control on this form.
        IzvMater.AnalNaracki(KadeIzv, KojTipNar, PrOrgString, txtBrNarOd.Text.Trim, txtBrNarDo.Text.Trim, DatumOdString, DatumDoString, txtKomint.Text, VlIzl, ImeOrgString,
        IdOrgString, kakvoje, SoDanok, txtPat.Text, txtLok.Text.Trim, KakovSost, txtArtOd.Text, txtArtDo.Text, txtGr.Text, txtPodg.Text,
        MaterUsl, kakov, sKorReg, kojgradovi, SitePoSopst, kojobj, PoEdMera, grupiraj, DatDospOdString, DatDospDoString, txtGPat.Text,
         txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, txtDrugo6.Text, txtDrugo7.Text, txtDob.Text,
        DatVnesOdString, DatVnesDoString, PoLok, PoLimitDiv, txtKojLimit.Text, Ipor, "", "", DaNe.Ne, "", GrupirajPo.PoNisto)

    End Sub

    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    Private Sub txtDatDospOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDospOd.ValueChanged, txtDatDospDo.ValueChanged
        chSite2.CheckState = CheckState.Unchecked
    End Sub

    ''' <summary>
    ''' Typing a group clears the single unit code and its label, so only one of the two filters
    ''' reaches IzvrsiPrikaz. Blanking the group clears its own label.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
            lblImeOrgEd.Text = ""
        Else
            lblGImeOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Mirror of txtGOrgEd_Validated: a unit code clears the group code and its label.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
            lblGImeOrgEd.Text = ""
        Else
            lblImeOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Checking shows grboxArtikl and hides lstPodr1, grboxVnes and grboxLimit. It also unchecks
    ''' chPoLok and chLimitPoDiv, so PoLok and PoLimitDiv are sent as Ne. Unchecking reverses the
    ''' panels but leaves those boxes unchecked.
    ''' </summary>
    Private Sub chArtikli_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chArtikli.CheckStateChanged
        If chArtikli.CheckState = CheckState.Checked Then
            chSoDanok.CheckState = CheckState.Checked
            chSoDanok.Visible = False

            grboxArtikl.Visible = True

            lblPodr1.Visible = False
            lstPodr1.Visible = False

            chPoLok.Checked = False
            grboxVnes.Visible = False
            chLimitPoDiv.Checked = False
            grboxLimit.Visible = False
        Else
            chSoDanok.Visible = False
            grboxArtikl.Visible = False
            grboxPoSto.Visible = False

            lblPodr1.Visible = True
            lstPodr1.Visible = True
            grboxVnes.Visible = True

            If LimitPoDiv = "D" Then
                grboxLimit.Visible = True

            End If

        End If
    End Sub

    Private Sub txtKomint_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKomint.Validated
        Dim BazaKomint As String
        BazaKomint = txtKomint.Text.Trim

        ' The list is cleared on any change, including a change to blank. bBeseKom is set again
        ' only after a non-empty code has been loaded.
        If bBeseKom <> BazaKomint Then
            lstObj.BrisiCelaLista()
            bBeseKom = ""
            If BazaKomint <> "" Then
                UnvKomObj.KomObjZemi(BazaKomint, lstObj)
                bBeseKom = txtKomint.Text.Trim
            End If
        End If
    End Sub

    Private Sub txtPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPat.Validated
        ' A path code and a group path code exclude each other; whichever was validated last wins.
        If txtPat.Text <> "" Then txtGPat.Text = ""
    End Sub

    Private Sub txtGPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGPat.Validated
        If txtGPat.Text <> "" Then txtPat.Text = ""
    End Sub

    Private Sub txtDatVnesOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatVnesDo.Validated, txtDatVnesOd.Validated
        ' Validation fires even when the value is unchanged, so merely tabbing through a picker
        ' turns the entry-date filter on.
        chSite3.Checked = False
    End Sub

    Private Sub chPoLok_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPoLok.CheckedChanged
        Const P As Boolean = True

        If chPoLok.Checked = P Then
            ' Unchecking chLimitPoDiv here fires its handler, which shows grpKadePrikazi again and
            ' keeps btnEkran checked.
            chLimitPoDiv.Checked = False
            grboxLimit.Visible = False

        ElseIf LimitPoDiv = "D" Then
            grboxLimit.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' The limit view is on-screen only, so the destination choice is hidden while it is checked.
    ''' Unchecking it keeps on-screen output and shows the choice again.
    ''' </summary>
    Private Sub chLimitPoDiv_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chLimitPoDiv.CheckedChanged
        Const P As Boolean = True
        If chLimitPoDiv.Checked = P Then
            ' Unchecking chPoLok fires chPoLok_CheckedChanged, which shows grboxLimit again when
            ' LimitPoDiv is "D".
            chPoLok.Checked = False
            btnEkran.Checked = True
            grpKadePrikazi.Visible = False
        Else
            btnEkran.Checked = True
            grpKadePrikazi.Visible = True
        End If

    End Sub

    Private Sub txtTipNar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipNar.Validated
        ' A typed code and checked list entries are kept exclusive. lstTipNar_Validated does the
        ' reverse, clearing the typed code once anything in the list is checked.
        If txtTipNar.Text <> "" Then
            lstTipNar.Decekiraj()
        End If
    End Sub

    Private Sub lstTipNar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTipNar.Validated
        Const T As Boolean = True
        If lstTipNar.DaliECekirano = T Then
            txtTipNar.Text = ""
        End If
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Dim sMeniLevo() As String
        ' ReDim with upper bound 3 makes four entries, indexes 0 to 3, the first of them empty.
        ReDim sMeniLevo(3)

        sMeniLevo(0) = ""
        sMeniLevo(1) = "a-naracka_scan"
        sMeniLevo(2) = "a-pec_devprofakt"
        sMeniLevo(3) = "a-ispfakt"
        Return sMeniLevo
    End Function
End Class
