''' <summary>
''' Form for the report whose title ImeIzvestaj returns, built on PodgOpst: NacrtajEkran lays out
''' the filter controls, DrugoLoad fills the lists and sets defaults, and IzvrsiPrikaz reads every
''' filter and passes it, with KadeIzv, in one call to IzvFin.SpecKomintPoKta. The left panel holds
''' the txtSifraOd/txtSifraDo range, the document dates, level, txtOrgEd/txtGOrgEd, the account list
''' and a two-way choice of specification. The right panel has two tabs: the grouping radios with
''' further selections, and the city, region, buyer type and Pod1 to Pod5 filters. The checkboxes
''' chSite and chSite1 decide whether each date range is sent, and the date ValueChanged handlers
''' clear them as soon as a date changes.
''' </summary>
Public Class PodgSpecKompoKta
    Inherits PodgOpst

#Region " OpciPrint "

    ''' <summary>
    ''' Passes an empty first argument, the caller's AktMoznost and True to the PodgOpst constructor
    ''' before the designer controls are created.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & "SpecKomPoKta"
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        ImeIzvestaj = "SPECIFIKACIJA NA KOMINTENTI PO KONTA"
    End Function

#End Region

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("prazen", 550, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.1)
        ' Each range end gets a code box plus a description label; the level and txtOrgEd fields
        ' below follow the same pattern.
        DodPoleOpisMe("p-kom_od", 6, lblSifra, txtSifraOd, lblImeSifraOd, 10)
        DodPoleOpisMe("p-kom_do", 6, lblSifraDo, txtSifraDo, lblImeSifraDo, 10)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' Places txtDo to the right of txtOd on the same row, sharing lblOd, so one label covers
        ' the whole document date range.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblch, chSite)
        DodPoleOpisMe("m-nivo", 3, lblNivo, txtNivo, lblImeNivo, 10)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleMe("m-kto_anal", 18, lblKonta, lstKonta)
        NadoluTekMe(3.3)
        DodPoleMe("p-prik", 15, lblKojaSpec, lstKojaSpec)
        ZavrsiNovBezGroup()

        '*************
        NovContainer(pnlDesen)
        NovTabCelAnchorGore(MojTabCel, 570)
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)
        ' The radios are added here in display order, but IzvrsiPrikaz tests them in its own
        ' ElseIf order to pick the grouping code.
        NovGroupRadio(grboxOpt, MojTabOsnoven, "p-grp_po")
        DodPoleRadio(NajdiOpcImeMaska("meni-kdr1"), optDrugo1)
        DodPoleRadio(NajdiOpcImeMaska("meni-kdr2"), optDrugo2)
        DodPoleRadio(NajdiOpcImeMaska("meni-kdr3"), optDrugo3)
        DodPoleRadio(NajdiOpcImeMaska("podelba4"), optDrugo4)
        DodPoleRadio(NajdiOpcImeMaska("podelba5"), optDrugo5)
        DodPoleRadio(NajdiOpcImeMaska("p-TipKom"), optTipKom)
        ' optPatT and optPatI get the same caption here; DrugoLoad appends a different resource
        ' string to each so they can be told apart.
        DodPoleRadio(NajdiOpcImeMaska("p-komerc"), optPatT)
        DodPoleRadio(NajdiOpcImeMaska("p-komerc"), optPatI)
        DodPoleRadio(NajdiOpcImeMaska("p-grad"), optGrad)
        DodPoleRadio("m-region", optRegion)
        DodPoleRadio("m-nivo", optNivo)
        ZavrsiGroupRadio(190)
        NovGroup(grboxSelect, MojTabOsnoven, "prazen")
        DodPoleOpis(NajdiOpcImeMaska("m-patnik"), 6, lblPatnik, txtPat, lblImePat, 10)
        DodPoleOpis("prazen", 2, lblIstTek, txtIstTek, lblOpisIstTek, 10)
        DodPoleOpis(NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)
        DodPoleOpis("prazen", 4, lblSifraTip, txtSifraTip, lblImeSifraTip, 10)
        DodPole("m-datnal", 8, lblDatNalOd, txtDatNalOd)
        ' Same pairing as txtOd/txtDo: txtDatNalDo sits beside txtDatNalOd under lblDatNalOd.
        DodPoleDesnoTxt(1, 8, lblDatNalOd, txtDatNalDo)
        DodPole("prazen", 10, lblch1, chSite1)

        ZavrsiGroup(390)
        NovTabEden("p-dr_filtri", MojTabVtor, MojTabCel)
        NovContainer(MojTabVtor)
        NovBezGroup()
        DodPoleMe(NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)
        NadoluTekMe(2.5)
        DodPoleMe("m-region", 12, lblReg, lstReg)
        NadoluTekMe(2.5)
        DodPoleMe(NajdiOpcImeMaska("p-tip_kup"), 10, lblTipKup, lstTipKup)
        NadoluTekMe(3.0)
        DodPoleOpisMe(NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleOpisMe(NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleOpisMe(NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleOpisMe(NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleOpisMe(NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
        ZavrsiNovBezGroup()

        '*************
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifraOd

        ' Both checkboxes share the p-check caption, and each label is moved to its checkbox's Top
        ' so the two line up.
        chSite.Text = resTek.GetStrRob("p-check")
        lblch.Top = chSite.Top
        chSite1.Text = resTek.GetStrRob("p-check")
        lblch1.Top = chSite1.Top

        ' Both date ranges start at PrvDatumGod(Now); the end pickers keep their initial values.
        txtDatNalOd.Value = PrvDatumGod(Now)
        txtOd.Value = PrvDatumGod(Now)

        ' Checked only after the dates are set, because the ValueChanged handlers below clear
        ' these boxes whenever a date changes.
        chSite.CheckState = CheckState.Checked

        chSite1.CheckState = CheckState.Checked

        txtIstTek.Text = "T"
        lblOpisIstTek.Text = resTek.GetStrRob("p-ist_tek")

        'Za gradovi
        lstGradovi.Height = 100
        lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")

        'Za regioni
        lstReg.Height = 100
        lstReg.Width = 200
        lstReg.PopolniLista("Gregion")

        'Za kontata
        lstKonta.PopolLstOdProcedura("sp_ListBoxKta", "", "-1")
        With lstKonta
            .Height += 100
        End With

        lstTipKup.Height = 70
        lstTipKup.Width = 200

        'Za tipovi na kupuvaci
        lstTipKup.PopolniLista("Gtipkup")

        With optPatT
            .Text &= resTek.GetString("p-tek")
        End With

        With optPatI
            .Text &= resTek.GetString("p-ist")
        End With

        ' Default grouping; it matches the D1 fallback in IzvrsiPrikaz.
        optDrugo1.Checked = True

        With lstKojaSpec
            .Height += 5
        End With

        IminjataPostavi()
        PopolniKojaSpec()
    End Sub

    ''' <summary>
    ''' Binds two items through getIme/getKod, both with an empty code, so IzvrsiPrikaz reads the
    ''' choice by SelectedIndex rather than by value; the order of the Add calls therefore decides
    ''' which item means DaNe.Ne.
    ''' </summary>
    Private Sub PopolniKojaSpec()
        Dim Arl As New ArrayList

        lstKojaSpec.Font = New Font(fontTekNum, 9)

        Arl.Clear()

        With Arl
            .Add(New ArrListBox(resTek.GetStrRob("p-saldo"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-saldo_dolpob"), ""))
        End With

        With lstKojaSpec
            .DataSource = Arl
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    ''' <summary>
    ''' Replaces the designer Name of the filter text boxes, radios and lstKojaSpec with short
    ''' names; it runs from DrugoLoad before PopolniKojaSpec.
    ''' </summary>
    Private Sub IminjataPostavi()
        Me.txtOrgEd.Name = "tOrgEd"
        Me.txtGOrgEd.Name = "tGOrgEd"
        Me.txtSifraOd.Name = "tSifraOd"
        Me.txtSifraDo.Name = "tSifraDo"
        Me.txtPat.Name = "tPat"
        Me.txtIstTek.Name = "tIstTek"
        Me.txtDivizija.Name = "tDivizija"

        Me.txtPod1.Name = "tPod1"
        Me.txtPod2.Name = "tPod2"
        Me.txtPod3.Name = "tPod3"
        Me.txtPod4.Name = "tPod4"
        Me.txtPod5.Name = "tPod5"

        Me.txtSifraTip.Name = "tSifraTip"
        Me.txtNivo.Name = "tNivo"

        Me.optDrugo1.Name = "oDrugo1"
        Me.optDrugo2.Name = "oDrugo2"
        Me.optDrugo3.Name = "oDrugo3"
        Me.optDrugo4.Name = "oDrugo4"
        Me.optDrugo5.Name = "oDrugo5"
        Me.optPatI.Name = "oPatI"
        Me.optPatT.Name = "oPatT"
        Me.optNivo.Name = "oNivo"
        Me.optTipKom.Name = "oTipKom"
        Me.optGrad.Name = "oGrad"
        Me.optRegion.Name = "Region"
        Me.lstKojaSpec.Name = "olbKojaSpec"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        ' After confirmation, focus returns to the start of the code range, as in DrugoLoad.
        Me.ActiveControl = txtSifraOd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        ' Zosto is always True, so each test below only asks whether that radio is checked.
        Dim Zosto As Boolean = True
        Dim Od, [Do], DatNalOd, DatNalDo, OznGrupPo As String

        Dim gradovi As String = lstGradovi.DajCekirani()
        Dim reg As String = lstReg.DajCekirani()
        Dim konta As String = lstKonta.DajCekiraniSoNavodnici()
        Dim TipKup As String = lstTipKup.DajCekiraniSoNavodnici()
        Dim Opt As DaNe

        ' Fallback values: grouping D1 and DaNe.Da stay unless a later check changes them.
        OznGrupPo = "D1" : Opt = DaNe.Da


        ' The first checked radio in this order wins; for example, with optGrad checked the code
        ' is GR. With optDrugo1 or no radio checked, D1 remains.
        If optDrugo2.Checked = Zosto Then
            OznGrupPo = "D2"
        ElseIf optDrugo3.Checked = Zosto Then
            OznGrupPo = "D3"
        ElseIf optDrugo4.Checked = Zosto Then
            OznGrupPo = "D4"
        ElseIf optDrugo5.Checked = Zosto Then
            OznGrupPo = "D5"
        ElseIf optPatI.Checked = Zosto Then
            OznGrupPo = "PI"
        ElseIf optPatT.Checked = Zosto Then
            OznGrupPo = "PT"
        ElseIf optGrad.Checked = Zosto Then
            OznGrupPo = "GR"
        ElseIf optRegion.Checked = Zosto Then
            OznGrupPo = "RE"
        ElseIf optNivo.Checked = Zosto Then
            OznGrupPo = "NI"
        ElseIf optTipKom.Checked = Zosto Then
            OznGrupPo = "TK"
        End If

        ' When chSite is checked, Od and Do are never assigned and are passed as Nothing, so no
        ' document date bound is sent. Otherwise the picker values are converted to strings.
        If chSite.Checked = False Then
            Od = Convert.ToString(Me.txtOd.Value)
            [Do] = Convert.ToString(txtDo.Value)
        End If

        If chSite1.Checked = False Then
            DatNalOd = Convert.ToString(txtDatNalOd.Value)
            DatNalDo = Convert.ToString(txtDatNalDo.Value)
        End If

        ' With both boxes cleared, Msg.Por is called with NeDatNalDatDok; execution then still
        ' continues to the report call.
        If chSite.Checked = False AndAlso chSite1.Checked = False Then Msg.Por("NeDatNalDatDok")

        ' Index 1 is the second item added in PopolniKojaSpec; index 0 or no selection keeps
        ' DaNe.Da.
        If lstKojaSpec.SelectedIndex = 1 Then
            Opt = DaNe.Ne
        End If

        ' Only txtNivo is trimmed; other text boxes are passed as typed. Cities and regions come
        ' from DajCekirani, accounts and buyer types from DajCekiraniSoNavodnici.
        IzvFin.SpecKomintPoKta(KadeIzv, Me.txtSifraOd.Text, txtSifraDo.Text, txtOrgEd.Text, konta, Od, [Do], _
           DatNalOd, DatNalDo, TipKup, txtPod1.Text, txtPod2.Text, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtNivo.Text.Trim, txtSifraTip.Text, _
           txtGOrgEd.Text, txtPat.Text, txtIstTek.Text, gradovi, reg, txtDivizija.Text, OznGrupPo, Opt)

    End Sub

    ''' <summary>
    ''' Changing either end of the document date range clears chSite, so IzvrsiPrikaz then sends
    ''' those dates.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged, txtOd.ValueChanged
        chSite.Checked = False
    End Sub

    ''' <summary>
    ''' Changing either posting date clears chSite1, so IzvrsiPrikaz then sends DatNalOd and
    ''' DatNalDo.
    ''' </summary>
    Private Sub txtDatNalOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalOd.ValueChanged, txtDatNalDo.ValueChanged
        chSite1.Checked = False
    End Sub

    ''' <summary>
    ''' A non-blank txtOrgEd empties txtGOrgEd, and the handler below does the reverse, so after
    ''' validation at most one of the two holds a value.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub

#Region " MENI LEVO "
    ''' <summary>
    ''' The left menu array starts with an empty entry followed by four keys.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim str() As String
        str = New String() _
        {"", _
        "a-kartdob", _
        "a-kartkup", _
        "a-pregkomint", _
        "a-analfindok"}
        Return str
    End Function
#End Region


End Class
