' A filter form for one of two production reports, chosen by the value in sKojIzv: "Kalo" or
' "Ceni". NacrtajEkran, ImeIzvestaj, ImeInterno and IzvrsiPrikaz all branch on that value. So the
' layout, title and stored name depend on what sKojIzv holds when each of them runs. IzvrsiPrikaz
' turns the checked options and typed bounds into arguments for IzvProizvodstvo.KaloRazloz or
' IzvProizvodstvo.OtstCeni.
Imports VB = Microsoft.VisualBasic
Public Class PodgKaloRazl

    ''' <summary>
    ''' Only "Kalo" and "Ceni" get a title from ImeIzvestaj, and any other value makes it return
    ''' Nothing. NacrtajEkran and IzvrsiPrikaz treat every value other than "Kalo" like "Ceni".
    ''' </summary>
    Private sKojIzv As String = ""

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub


    Protected Overrides Function ImeInterno() As String
        ' Combines ImeNaUserot with the report kind, so each kind gets its own name. For example,
        ' "Ceni" yields ImeNaUserot & "CeniKaloRazl".
        ImeInterno = ImeNaUserot & sKojIzv & "KaloRazl"
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        If sKojIzv = "Kalo" Then
            ImeIzvestaj = "IZVE[TAJ ZA KALO ZA RAZLO@UVAWE"
        ElseIf sKojIzv = "Ceni" Then
            ImeIzvestaj = "IZVE[TAJ ZA OTSTAPUVAWE NA PLANSKITE OD REALNITE CENI"
        Else
            Return Nothing
        End If
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-art", 550, fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-art", 6, lblArt, txtArt, lblImeArt, 10)
        ' The "Kalo" layout has only the date range. The other layout adds an all-dates check box,
        ' an order-number range and a weight check box. In both layouts, txtDo sits to the right
        ' of txtOd under the same label.
        If sKojIzv = "Kalo" Then
            DodPoleMe("m-datnal", 8, lblOd, txtOd)
            DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        Else
            DodPoleMe("m-dat-zatv", 8, lblOd, txtOd)
            DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
            DodPoleMe("prazen", 10, lblCh, chSite)
            DodPoleMe("m-brnal", 6, lblBrNalOd, txtBrNalOd)
            DodPoleMeDesnoTxt(1, 6, lblBrNalOd, txtBrNalDo)
            DodPoleMe("prazen", 15, lblTezina, chTezina)
        End If
        ZavrsiNovBezGroup()
        NovGroupRadio(grboxOpt, pnlLev, "p-prikaz_po")
        DodPoleRadio("p-art", optPoArt)
        DodPoleRadio("datum", optpoDat)
        DodPoleRadio("p-nalog", optpoNalog)
        DodPoleCheckBox("p-stavki", chStavki)
        ZavrsiGroupRadio(190)

        NovContainer(pnlDesen)
        NovBezGroup()
        ' Seven optional fields whose labels are looked up through AltIm. IzvrsiPrikaz reads them
        ' only in the OtstCeni call.
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art6"), 4, lblDr6, txtDrugo6, lblImeDr6, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art7"), 4, lblDr7, txtDrugo7, lblImeDr7, 15)
        DefContainer()

    End Sub
    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtOrgEd

        ' The start date defaults to PrvDatumGod(Now). If this raises ValueChanged, chSite gets
        ' cleared.
        txtOd.Value = PrvDatumGod(Now)
        chStavki.Checked = True
        optPoArt.Checked = True
        chSite.Text = resTek.GetStrRob("p-check")
        chTezina.Text = resTek.GetStrRob("p-prik_tez")
        IminjataPostavi()
    End Sub

    Private Sub IminjataPostavi()

        txtOrgEd.Name = "tOrgEd"
        txtArt.Name = "tArt"
        chStavki.Name = "cStavki"
        optPoArt.Name = "oPoArt"
        optpoDat.Name = "oPoDat"
        txtBrNalOd.Name = "tBrNalOd"
        txtBrNalDo.Name = "tBrNalDo"

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return (ZgolemenaVisina(2.4))
    End Function
    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtOrgEd
    End Sub
    Protected Overrides Sub IzvrsiPrikaz()
        ' bPoArtkl stays True, so the tests below only check whether each option is checked.
        ' Per-article grouping remains when neither the date option nor the order option is
        ' checked.
        Dim bPoArtkl As Boolean = True
        Dim cOd, cDo As String
        Dim gGrupPo As GrupirajPo = GrupirajPo.PoArtkl
        Dim dStavki As DaNe = DaNe.Da
        Dim dTezina As DaNe = DaNe.Ne

        If chTezina.Checked Then dTezina = DaNe.Da
        If Not chStavki.Checked Then dStavki = DaNe.Ne

        If optpoDat.Checked = bPoArtkl Then gGrupPo = GrupirajPo.PoDatum Else _
        If optpoNalog.Checked = bPoArtkl Then gGrupPo = GrupirajPo.PoDokument
        ' When chSite is checked, cOd and cDo are never assigned and are passed as Nothing, so no
        ' date bounds are given.
        If Not chSite.Checked Then
            cOd = Konv.ObjVoStr(txtOd.Value)
            cDo = Konv.ObjVoStr(txtDo.Value)
        End If
        If sKojIzv = "Kalo" Then
            IzvProizvodstvo.KaloRazloz(KadeIzv, txtOrgEd.Text, cOd, cDo, txtArt.Text, gGrupPo, dStavki)
        Else
            ' The weight flag, the order-number range and the seven extra fields are passed only
            ' to this report.
            IzvProizvodstvo.OtstCeni(KadeIzv, txtOrgEd.Text, cOd, cDo, txtBrNalOd.Text, txtBrNalDo.Text, txtArt.Text, gGrupPo, dStavki, _
            dTezina, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, txtDrugo6.Text, txtDrugo7.Text)
        End If

    End Sub


    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles txtOd.ValueChanged
        ' Changing either date clears the all-dates box, so a date the user has just entered is
        ' not ignored by IzvrsiPrikaz.
        chSite.Checked = False
    End Sub
    Private Sub txtDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles txtDo.ValueChanged
        chSite.Checked = False
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Dim stavki() As String
        ' ReDim with upper bound 18 makes 19 slots, indexes 0 through 18. A new menu entry needs
        ' the bound raised as well.
        ReDim stavki(18)
        stavki(0) = "a-proiz"
        stavki(1) = "a-otv-rabnal"
        stavki(2) = "a-treb-proiz"
        stavki(3) = "a-priem-proiz"
        stavki(4) = "a-anal_rabnal"
        stavki(5) = "a-pec_rabnal"
        stavki(6) = "a-sostav"
        stavki(7) = "a-pr_sostav"
        stavki(8) = "a-semi_fix"
        stavki(9) = "a-plan_pvosur"
        stavki(10) = "a-potr_repro"
        stavki(11) = "a-pvopo_rabnal"
        stavki(12) = "a-pregl_fixtros"
        stavki(13) = "a-potr_norm"
        stavki(14) = "a-potr_sur"
        stavki(15) = "a-proizv_votek"
        stavki(16) = "a-pregl_sema_fixtros"
        stavki(17) = "a-kalo_razl"
        stavki(18) = "a-ceni_otst"
        Return stavki
    End Function
    ''' <summary>
    ''' The caller sets this to pick which report the form builds and runs.
    ''' </summary>
    Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property
End Class
