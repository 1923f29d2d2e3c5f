' Builds a parameter screen for a price-list report and hands the choices to
' IzvMater.CenovnikAvto. The constructor creates every control and NacrtajEkran arranges them in
' left and right panels. DrugoLoad then sets texts and defaults, moves the tax check box beside
' the price group, fills the group-by list and renames the controls. It positions that check box
' relative to grboxKojaCena, so it relies on the layout already being built. IzvrsiPrikaz converts
' radio, check box and list states into enum values and passes them with the trimmed code fields.
Option Strict On
Option Explicit On 

Imports System.Windows.Forms
Imports System.ComponentModel

Public Class PodgCenovnikAvto
    Inherits PodgOpst


    Private GreskaProv As ErrorProvider = New ErrorProvider

    Private lblKomint, lblImeKomint, lblArtOd, lblImeArtOd, lblArtDo, lblImeArtdo, lblOrgEd, lblImeOrgEd _
    , lblKom, lblImeKom, lblGr, lblImeGr, lblPodg, lblImePodg, lblBrands, lblImeBrand, lblImeTar, lblTar _
    , lblDanok, lblPoVozilo, lblGroup As Label
    Private chDanok, chPoVozilo As OpstCheckBox

    Public Sub New(ByVal AktMoznost As String)

        MyBase.New("", AktMoznost)

        lblKomint = New Label
        lblImeKomint = New Label
        txtKomint = New WTrgP.TugaSifra("Komint", 6, lblImeKomint, GreskaProv)

        lblArtOd = New Label
        lblImeArtOd = New Label
        txtArtOd = New WTrgP.TugaSifra("KatArt", 6, lblImeArtOd, Nothing)

        lblArtDo = New Label
        lblImeArtdo = New Label
        txtArtDo = New WTrgP.TugaSifra("KatArt", 6, lblImeArtdo, Nothing)

        lblOrgEd = New Label
        lblImeOrgEd = New Label
        txtOrgEd = New WTrgP.TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)

        lblKom = New Label
        lblImeKom = New Label
        txtKom = New WTrgP.TugaSifra("Komint", 6, lblImeKom, True, Nothing)

        lblGr = New Label
        lblImeGr = New Label
        txtGr = New WTrgP.TugaSifra("Grupi", 3, lblImeGr, Nothing)

        lblPodg = New Label
        lblImePodg = New Label
        txtPodg = New WTrgP.TugaSifra("Podgrupi", 6, lblImePodg, Nothing)

        lblBrands = New Label
        lblImeBrand = New Label
        txtBrandOd = New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)
        lblImeTar = New Label
        lblTar = New Label
        txtTar = New TugaSifra("Tarifi", 3, lblImeTar, Nothing, True)

        lblDanok = New Label
        chDanok = New OpstCheckBox

        lblPoVozilo = New Label
        chPoVozilo = New OpstCheckBox

        optCenaNsl1 = New WTrgP.OpstRadioButton
        optCenaNsl2 = New WTrgP.OpstRadioButton

        grboxKojaCena = New GroupBox()
        optSite = New WTrgP.OpstRadioButton()
        optNeNula = New WTrgP.OpstRadioButton()
        optPoz = New WTrgP.OpstRadioButton()
        optNeg = New WTrgP.OpstRadioButton()
        grboxKoiArt = New GroupBox()

        lblGroup = New Label


        lstGroup = New OpstListBox()

        grboxPodr = New GroupBox()
        grboxDesno = New GroupBox()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
    Protected Overrides Function ImeIzvestaj() As String

    End Function
    Protected Overrides Function ImeInterno() As String
        ' The internal name is modPrv.ImeNaUserot followed by a fixed suffix, so it changes with
        ' that value.
        Return modPrv.ImeNaUserot & "CenovnikAvto"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-art", 550, _
            TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        'Leva

        NovContainer(Me.pnlLev)

        NovBezGroup()
        NadoluTekMe(0.01F)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        ZavrsiNovBezGroup()

        NovGroup(grboxPodr, "meni-art")
        DodPoleOpis("od", 6, lblArtOd, txtArtOd, lblImeArtOd, 10)
        DodPoleOpis("do", 6, lblArtDo, txtArtDo, lblImeArtdo, 10)
        DodPoleOpis("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
        ZavrsiGroup(390)

        'Definiranje rabotenart
        NovGroupRadio(grboxKoiArt, pnlLev, "prazen")
        ' The four radios are mutually exclusive stock filters; IzvrsiPrikaz maps them in this
        ' same order.
        DodPoleRadio("m-za_site", optSite)
        DodPoleRadio("p-nenula", optNeNula)
        DodPoleRadio("p-poz", optPoz)
        DodPoleRadio("p-neg", optNeg)
        ' "p-nenula" is the default filter when the screen opens.
        optNeNula.Checked = True
        ZavrsiGroupRadio(190)


        'Koja cena
        NovGroupRadio(grboxKojaCena, pnlLev, "meni-cena")
        ' A price radio is placed in the group only when its heading text is not blank. If a
        ' heading is blank, that radio is still created and configured in DrugoLoad but never
        ' added here.
        If TekParam.CenaNaslov1.ToString.Trim <> "" Then
            DodPoleRadio("prazen", optCenaNsl1)
        End If
        If TekParam.CenaNaslov2.ToString.Trim <> "" Then
            DodPoleRadio("prazen", optCenaNsl2)
        End If
        ZavrsiGroupRadio(180)
        NovBezGroup()

        ' The tax check box is placed outside any group here; DrugoLoad later moves it next to the
        ' price group.
        DodPoleMe("prazen", 10, lblDanok, chDanok)


        ZavrsiNovBezGroup()
        'Desno
        NovContainer(Me.pnlDesen)

        NovGroup(grboxDesno, pnlDesen, "prazen")
        DodPoleOpis("komint", 6, lblKomint, txtKomint, lblImeKomint, 10)
        DodPoleOpis("tarifa", 3, lblTar, txtTar, lblImeTar, 10)
        DodPole("prazen", 10, lblPoVozilo, chPoVozilo)

        ' The group-by list sits in the right group; its items are added later by PopolniGroup.
        DodPole("p-group_by", 12, lblGroup, lstGroup)
        ZavrsiGroup(380)


        DefContainer()

    End Sub
    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = Me.txtOrgEd
        chDanok.Text = modPrv.resTek.GetStrRob("mp-So_danok")
        optCenaNsl1.Font = New Font(TekProm.fontTek, 10)
        optCenaNsl1.Text = TekParam.CenaNaslov1
        ' The first price option is selected by default, so IzvrsiPrikaz uses DogCena unless the
        ' second option is chosen.
        optCenaNsl1.Checked = True
        optCenaNsl2.Font = New Font(TekProm.fontTek, 10)
        optCenaNsl2.Text = TekParam.CenaNaslov2
        ' The check box goes 20 units below the price group's top and 10 past its right edge. For
        ' a group with Left 10 and Width 180, it lands at Left 200.
        lblDanok.Top -= 60
        chDanok.Top = grboxKojaCena.Top + 20
        chDanok.Left = grboxKojaCena.Left + grboxKojaCena.Width + 10
        chDanok.Checked = True
        chPoVozilo.Text = modPrv.resTek.GetStrRob("p-po_vozilo")

        lstGroup.Height += 5
        PopolniGroup()

        chPoVozilo.Checked = True
        ' The organisational unit defaults to "1" on every load.
        txtOrgEd.Text = "1"
        ' Renaming runs last, after all defaults have been set.
        IminjataPostavi()
    End Sub
    Protected Overrides Sub DrugoLoadPoUserPref()
        ' The brand field's default is set by UnvFunkcii.PostaviDefSifBrand rather than in
        ' DrugoLoad.
        UnvFunkcii.PostaviDefSifBrand(txtBrandOd)
    End Sub

    ''' <summary>
    ''' Gives each listed control a fixed short name, with a prefix per kind: t for code fields, c
    ''' for check boxes and price radios, o for stock radios, olb for the list.
    ''' </summary>
    Private Sub IminjataPostavi()
        Me.txtOrgEd.Name = "tOrgEd"
        Me.chDanok.Name = "cDanok"
        Me.optSite.Name = "oSite"
        Me.optNeNula.Name = "oNeNula"
        Me.optPoz.Name = "oPoz"
        Me.optNeg.Name = "oNeg"
        Me.txtArtOd.Name = "tArtOd"
        Me.txtArtDo.Name = "tArtDo"
        Me.txtPodg.Name = "tPodg"
        Me.txtGr.Name = "tGr"
        Me.txtKom.Name = "tKom"
        Me.txtTar.Name = "tTar"
        Me.txtBrandOd.Name = "tBrandOd"
        Me.optCenaNsl1.Name = "cCenaNsl1"
        Me.optCenaNsl2.Name = "cCenaNsl2"
        Me.txtKomint.Name = "tKomint"
        Me.chPoVozilo.Name = "cPoVozilo"
        Me.lstGroup.Name = "olbGroup"
    End Sub
    ''' <summary>
    ''' Item order matters: IzvrsiPrikaz treats index 0 as sort by name and any other index as sort
    ''' by code. Both items carry an empty code, so only their position identifies them.
    ''' </summary>
    Private Sub PopolniGroup()

        Dim LKGroup As Collections.ArrayList = New Collections.ArrayList
        lstGroup.Font = New Font(TekProm.fontTekNum, 9)
        With LKGroup
            .Add(New ArrListBox(modPrv.resTek.GetStrRob("m-ImePodGr"), ""))
            .Add(New ArrListBox(modPrv.resTek.GetStrRob("m-SifPodGr"), ""))
        End With

        With lstGroup
            .DataSource = LKGroup
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9F)
    End Function

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = Me.txtArtOd
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()

        Dim PoKoja As KojaCena
        Dim PoKoi As PodreduvanjeKomerc
        Dim IndLBGr As Integer
        Dim KoiZal As KojaZaliha
        Dim BezDanok, PoVozilo As DaNe
        ' Presmetaj is always True, so each comparison below amounts to testing the control's
        ' Checked state.
        Dim Presmetaj As Boolean = True

        ' These defaults hold unless a control below overrides them: tax flag off, per-vehicle
        ' off, DogCena price and sort by code.
        BezDanok = DaNe.Ne
        PoVozilo = DaNe.Ne
        PoKoja = KojaCena.DogCena
        PoKoi = PodreduvanjeKomerc.PoSifra

        ' The sort follows the item currently shown at the top of the list. That item is selected,
        ' and if it is index 0 the sort becomes by name. For example, with the list scrolled so
        ' item 1 is on top, the order stays PoSifra.
        IndLBGr = lstGroup.TopIndex
        lstGroup.SetSelected(IndLBGr, True)
        If lstGroup.TopIndex = 0 Then
            PoKoi = PodreduvanjeKomerc.PoIme
        End If

        ' Only the second price option changes the price kind; if neither price radio was placed,
        ' DogCena remains.
        If optCenaNsl2.Checked = Presmetaj Then
            PoKoja = KojaCena.MalCena
        End If
        If chDanok.Checked = Presmetaj Then
            BezDanok = DaNe.Da
        End If

        If chPoVozilo.Checked = Presmetaj Then
            PoVozilo = DaNe.Da
        End If

        ' The final Else makes Negativni the result whenever none of the first three radios is
        ' checked.
        If optSite.Checked = Presmetaj Then
            KoiZal = KojaZaliha.Site
        ElseIf optNeNula.Checked = Presmetaj Then
            KoiZal = KojaZaliha.NeNula
        ElseIf optPoz.Checked = Presmetaj Then
            KoiZal = KojaZaliha.Pozitivni
        Else
            KoiZal = KojaZaliha.Negativni
        End If

        ' All code fields are trimmed, so empty fields are passed as empty strings, together with
        ' the derived flags, price kind, stock filter and sort order.
        IzvMater.CenovnikAvto(Me.KadeIzv, txtArtOd.Text.Trim, txtArtDo.Text.Trim, _
                txtKomint.Text.Trim, txtGr.Text.Trim, txtPodg.Text.Trim, _
                txtBrandOd.Text.Trim, txtTar.Text.Trim, BezDanok, txtOrgEd.Text.Trim, _
                PoKoja, KoiZal, PoVozilo, PoKoi)

    End Sub

    ''' <summary>
    ''' These group boxes are created in the constructor and filled in NacrtajEkran; grboxKojaCena
    ''' is also used by DrugoLoad to place the tax check box.
    ''' </summary>
    Private grboxKojaCena, grboxKoiArt, grboxPodr, grboxDesno As GroupBox
End Class
