' Builds a parameter screen for a stock report per organizational unit and runs that report.
' NacrtajEkran lays out the filters, the display options, the radio choice of which stock rows to
' include, and a second tab of partition codes. DrugoLoad sets the defaults and captions.
' IzvrsiPrikaz turns the control states into DaNe flags and enum values and passes them, with the
' raw text filters, to IzvMater.ZalArtSoTezini. Event handlers keep related controls consistent
' between those steps: the two organizational-unit fields clear each other, net and gross exclude
' each other, and the date and location controls appear only when they apply.
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Imports System.Drawing

Public Class PodgZalTezina

#Region "Start up"
    Public Sub New(ByVal AktMoznost As String)
        ' The base constructor must run before InitializeComponent, so the designer controls are
        ' created on an already configured base form.
        MyBase.New("", AktMoznost, True)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return "ZALIHA PO ORGANIZACIONI EDINICI"
    End Function

    Protected Overrides Function ImeInterno() As String
        ' Appends a fixed suffix to the current user's name, so each user gets a separate internal
        ' key for this screen.
        Return modPrv.ImeNaUserot & "ZalTez"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-zal_po_oe", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        ' Placement order matters: each DodPole call adds its control below the previous one, so
        ' moving a line moves that field on screen.
        DodPoleMe("prazen", 17, lblNaDatum, chNaDatum)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleMe("datum", 10, lblDatum, txtDatum)
        ZavrsiNovBezGroup()

        ' Check boxes and radio buttons go into separate groups; DrugoLoad later moves the radio
        ' group beside this one instead of below it.
        NovGroupCheckBox(grboxOpt, pnlLev, "p-prik")

        DodPoleCheckBox("mp-neto", chNeto)
        DodPoleCheckBox("mp-bruto", chBruto)
        DodPoleCheckBox("sto", chVredn)
        DodPoleCheckBox("mp-So_danok", chDanok)
        DodPoleCheckBox("prazen", chStavki)

        ZavrsiGroupCheckBox(190)

        NovGroupRadio(grboxKoiArt, pnlLev, "prazen")

        DodPoleRadio("m-za_site", optSite)
        DodPoleRadio("p-nenula", optNeNula)
        DodPoleRadio("p-basnula", optNula)
        DodPoleRadio("p-poz", optPoz)
        DodPoleRadio("p-neg", optNeg)

        ZavrsiGroupRadio(190)

        ' From here on, controls go to the right-hand panel, which holds two tabs: the item
        ' filters, and the partition code fields on MojTabPodelba.
        NovContainer(pnlDesen)

        NovTabCelAnchorGore(MojTabCel, 550)
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleOpisMe("p-art_od", 10, lblArtOd, txtArtOd, lblImeArtOd, 10)
        DodPoleOpisMe("p-art_do", 10, lblArtDo, txtArtDo, lblImeArtdo, 10)
        DodPoleMe("Lokacija", 8, lblLok, txtLok)
        DodPoleMe("prazen", 15, lblChLok, chLok)
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleOpisMe("zbbrand", 6, lblSifZbiren, txtSifZbiren, lblImeSifZbiren, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 10)
        DodPoleOpisMe("tarifa", 3, lblTar, txtTar, lblImeTar, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_dob"), 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleMe("p-podr", 10, lblPodr, lstPodr)
        DodPoleMe("prazen", 15, lblPrikIskl, chPrikIskl)

        ZavrsiNovBezGroup()
        NovTabEden("p-pod_kom", MojTabPodelba, MojTabCel)
        NovContainer(MojTabPodelba)
        NovGroup(grboxPodKom, MojTabPodelba, "prazen")
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
        ZavrsiGroup(380)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        ' The defaults are non-zero stock only, with item lines and tax included; the report runs
        ' with these unless the user changes them.
        optNeNula.Checked = True
        chStavki.Checked = True
        chStavki.Text = modPrv.resTek.GetStrRob("p-stavki")
        chDanok.Checked = True
        chNaDatum.Text = modPrv.resTek.GetStrRob("p-ceni_na_datum")
        ' The date field starts hidden because chNaDatum_CheckStateChanged fires only when the
        ' check state changes, not for the initial state.
        txtDatum.Visible = False
        lblDatum.Visible = False
        PopolniListi()
        chLok.Text = modPrv.resTek.GetStrRob("p-kontra")
        chPrikIskl.Checked = True
        chPrikIskl.Text = modPrv.resTek.GetStrRob("p-prikiskl")
        ' chLok stays hidden until txtLok_Validated sees a non-blank location.
        chLok.Visible = False
        ' This overrides the stacked layout from NacrtajEkran: the radio group is aligned with the
        ' top of the check box group and placed 10 pixels to its right. For example, Left 5 and
        ' Width 190 give Left 205.
        grboxKoiArt.Top = grboxOpt.Top
        grboxKoiArt.Left = grboxOpt.Left + grboxOpt.Width + 10
        IminjataPostavi()
        ' chNaDatum is read only once, at load, to pick the chStavki caption. Toggling it later
        ' does not change that caption.
        If Not chNaDatum.Checked Then chStavki.Text = modPrv.resTek.GetStrRob("p-stavki") Else chStavki.Text = modPrv.resTek.GetStrRob("p-zb_orged")
    End Sub

    ''' <summary>
    ''' Gives each input control a fixed short Name. It runs from DrugoLoad, after NacrtajEkran has
    ''' created the controls.
    ''' </summary>
    Private Sub IminjataPostavi()
        ' ne treba okolu text tugii !!!
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        chDanok.Name = "cDanok"
        optSite.Name = "oSite"
        optNeNula.Name = "oNeNula"
        optNula.Name = "oNula"
        optPoz.Name = "oPoz"
        optNeg.Name = "oNeg"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtPodg.Name = "tPodg"
        txtGr.Name = "tGr"
        txtKom.Name = "tKom"
        txtLok.Name = "tLok"
        chNaDatum.Name = "cNaDatum"
        txtTar.Name = "tTar"
        txtBrandOd.Name = "tBrandOd"
        txtSifZbiren.Name = "tSifZbiren"
        txtDrugo1.Name = "tDrugo1"
        txtDrugo2.Name = "tDrugo2"
        txtDrugo3.Name = "tDrugo3"
        txtDrugo4.Name = "tDrugo4"
        txtDrugo5.Name = "tDrugo5"
        txtPod1.Name = "tPod1"
        txtPod2.Name = "tPod2"
        txtPod3.Name = "tPod3"
        txtPod4.Name = "tPod4"
        txtPod5.Name = "tPod5"
        chPrikIskl.Name = "cPrikIskl"
        lstPodr.Name = "olbPodr"
        chStavki.Name = "cStavki"
        chNeto.Name = "cNeto"
        chBruto.Name = "cBruto"
        chVredn.Name = "cVredn"

    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    Private Sub PopolniListi()
        ' The order of the entries sets the list indexes: 0 is the code entry and 1 is the name
        ' entry. IzvrsiPrikaz relies on index 1 meaning sort by name.
        Dim ZaVrski As New ArrayList
        lstPodr.Font = New Font(TekProm.fontTekNum, 9)
        With ZaVrski
            .Add(New ArrListBox(modPrv.resTek.GetStrRob("Sifra"), "artikli"))
            .Add(New ArrListBox(modPrv.resTek.GetStrRob("Ime"), "ime"))
        End With
        With lstPodr
            .DataSource = ZaVrski
            ' Binding uses the property names getIme and getKod on ArrListBox as strings, so
            ' renaming those properties breaks the list silently.
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With

    End Sub

#End Region

#Region "Izvrsni procedura"
    Protected Overrides Sub IzvrsiPrikaz()
        Dim KoiZal As KojaZaliha
        Dim Podr As Podreduvanje
        Dim Stavki, Danok, Vred, PrikaziNulti, PrikIskl As DaNe
        Dim NaDatum As String
        Dim NetBrut As String
        ' YesSir is just True, so each comparison with it only tests whether the control is
        ' checked.
        Dim YesSir As Boolean = True

        Stavki = DaNe.Da
        ' PrikaziNulti fills the KFLok slot of ZalArtSoTezini: Da only while chLok is ticked.
        PrikaziNulti = DaNe.Ne
        Danok = DaNe.Da
        PrikIskl = DaNe.Da
        Vred = DaNe.Ne
        ' CheckState 0 is Unchecked; an indeterminate state still leaves Danok as Da.
        If chDanok.CheckState = 0 Then Danok = DaNe.Ne
        ' The options are checked in a fixed order, and the final Else gives Negativni both when
        ' optNeg is chosen and when no option is checked.
        If optSite.Checked = YesSir Then
            KoiZal = KojaZaliha.Site
        ElseIf optNeNula.Checked = YesSir Then
            KoiZal = KojaZaliha.NeNula
        ElseIf optPoz.Checked = YesSir Then
            KoiZal = KojaZaliha.Pozitivni
        ElseIf optNula.Checked = YesSir Then
            KoiZal = KojaZaliha.Nula
        Else
            KoiZal = KojaZaliha.Negativni
        End If
        ' Any index other than 1, including -1 when nothing is selected, gives sorting by code.
        If lstPodr.SelectedIndex = 1 Then Podr = Podreduvanje.PoIme Else Podr = Podreduvanje.PoSifra
        If chStavki.Checked = False Then Stavki = DaNe.Ne
        If chPrikIskl.Checked = False Then PrikIskl = DaNe.Ne
        If chLok.Checked = YesSir Then PrikaziNulti = DaNe.Da
        ' NaDatum stays Nothing unless the box is checked, so the report receives no date in that
        ' case.
        If chNaDatum.Checked = YesSir Then NaDatum = txtDatum.Value.ToString
        ' When neither box is checked, NetBrut stays Nothing. Net is tested first, but the
        ' CheckedChanged handlers ensure at most one of the two is checked.
        If chNeto.Checked = YesSir Then NetBrut = "N" Else If chBruto.Checked = YesSir Then NetBrut = "B"
        If chVredn.Checked = YesSir Then Vred = DaNe.Da

        ' All arguments are positional, so their order must match the ZalArtSoTezini signature
        ' exactly. Text filters are passed untrimmed and may be empty.
        IzvMater.ZalArtSoTezini(KadeIzv, txtOrgEd.Text, txtGOrgEd.Text, _
        txtArtOd.Text, txtArtDo.Text, txtGr.Text, _
        txtPodg.Text, txtLok.Text, txtKom.Text, _
        Podr, KoiZal, Stavki, Danok, txtBrandOd.Text, txtSifZbiren.Text, _
        PrikaziNulti, PrikIskl, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, _
        txtDrugo4.Text, txtDrugo5.Text, txtPod1.Text, txtPod2.Text, _
        txtPod3.Text, txtPod4.Text, txtPod5.Text, _
        txtTar.Text, NetBrut, Vred, NaDatum)

    End Sub

#End Region
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        ' The two organizational-unit filters are mutually exclusive: entering a non-blank single
        ' unit clears the unit group, and txtGOrgEd_Validated does the reverse. Whichever field
        ' was validated last wins.
        If txtOrgEd.Text.Trim <> "" Then txtGOrgEd.Text = ""
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then txtOrgEd.Text = ""
    End Sub

    Private Sub chNaDatum_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chNaDatum.CheckStateChanged
        ' CheckState 1 is Checked; both Unchecked and Indeterminate hide the date and its label.
        If chNaDatum.CheckState = 1 Then
            txtDatum.Visible = True
            lblDatum.Visible = True

        Else
            txtDatum.Visible = False
            lblDatum.Visible = False
        End If
    End Sub

    Private Sub txtLok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLok.Validated
        If txtLok.Text.Trim <> "" Then chLok.Visible = True Else chLok.Visible = False
    End Sub

    Private Sub chNeto_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chNeto.CheckedChanged
        Dim YesSir As Boolean = True
        ' Clearing chBruto raises its own CheckedChanged, but that handler acts only when a box
        ' becomes checked, so the two handlers do not loop.
        If chNeto.Checked = YesSir Then chBruto.Checked = False
    End Sub


    Private Sub chBruto_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chBruto.CheckedChanged
        Dim YesSir As Boolean = True
        If chBruto.Checked = YesSir Then chNeto.Checked = False

    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' Returns the keys for the side menu, starting with an empty entry.
        Return New String() {"", _
                            "a-pregorg", _
                            "a-pregart", _
                            "a-kartart", _
                            "a-pregtipdok", _
                            "a-analmatdok", _
                            "a-ispfakt", _
                            "a-kalk", _
                            "h-F8p", _
                            "h-F11", _
                            "h-F12"}
    End Function

End Class
