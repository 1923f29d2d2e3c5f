' Parameter screen for the customer price report by subgroup, whose whole layout depends on the
' PodelArtVoCenPoPodgr setting read once when the form is created. When that setting is "1",
' NacrtajEkran places customer type and Drugo1 code fields plus a checkbox, and focus starts on
' the customer type. Otherwise it places a four-way grouping radio group and customer, Pod7, group
' and subgroup code fields, with focus on the first radio. IzvrsiPrikaz turns the radio choice
' into a GrupirajPo value and the checkbox into a DaNe value. It then passes every field and the
' setting itself to IzvMater.PreglCenPoPodgrKup.
Imports WTrgP.TekProm
Public Class PodgPreglKomUsl
    Inherits WTrgP.PodgOpst


#Region "Deklaracii"
    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Read and trimmed once, as a field initializer, so a changed setting takes effect only for a
    ''' newly created form; each branch below compares it with "1" and treats any other value as the
    ''' radio layout.
    ''' </summary>
    Private bPodelArtVoCenPoPodgr As String = TekParam.ZemiStr("PodelArtVoCenPoPodgr").Trim
    Private lblSifra As New Label, lblImeSifra As New Label
    Private WithEvents txtSifraOd As New TugaSifra("Komint", 6, lblImeSifra, Nothing)
    Private lblPod7 As New Label, lblImePod7 As New Label
    Private WithEvents txtAPod7 As New TugaSifra("Drugo7", 4, lblImePod7, Nothing, True)
    Private lblGr As New Label, lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg As New Label, lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private WithEvents optPoKom As New OpstRadioButton, optPoPod7 As New OpstRadioButton, optPoGrupa As New OpstRadioButton, optPoPodg As New OpstRadioButton
    Private grboxGrp As New GroupBox
    Private lblTipKup As New Label, lblImeKup As New Label
    Private WithEvents txtTipKup As New TugaSifra("Gtipkup", 11, lblImeKup, True, Nothing)
    Private lblImeDr1 As New Label, lblDr1 As New Label
    Private WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Private lblSvrtiGi As New Label
    Private WithEvents chSvrtiGi As New OpstCheckBox
#End Region

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String

    End Function

    Protected Overrides Function ImeInterno() As String
        ' Appending the setting keeps the two layouts apart; with the setting "1" the name ends in
        ' "PreglKomUsl1".
        Return (modPrv.ImeNaUserot & "PreglKomUsl" & bPodelArtVoCenPoPodgr)
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        If bPodelArtVoCenPoPodgr = "1" Then
            NovBezGroup()
            NadoluTekMe(0.01)
            DodPoleOpisMe(NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)
            DodPoleOpisMe(NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
            DodPoleMe("prazen", 16, lblSvrtiGi, chSvrtiGi)
            ZavrsiNovBezGroup()
        Else
            NovGroupRadio(grboxGrp, pnlLev, "p-grp_po")
            DodPoleRadio("m-komint", optPoKom)
            DodPoleRadio(NajdiOpcImeMaska("p-pod_art5"), optPoPod7)
            DodPoleRadio("Grupa", optPoGrupa)
            DodPoleRadio("Podgrupa", optPoPodg)
            ZavrsiGroupRadio(190)

            NovBezGroup()
            DodPoleOpisMe("m-komint", 6, lblSifra, txtSifraOd, lblImeSifra, 15)
            DodPoleOpisMe(NajdiOpcImeMaska("p-pod_art5"), 4, lblPod7, txtAPod7, lblImePod7, 10)
            DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
            DodPoleOpisMe(NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
            ZavrsiNovBezGroup()
        End If
        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        If bPodelArtVoCenPoPodgr = "1" Then
            Me.ActiveControl = txtTipKup
        Else
            Me.ActiveControl = optPoKom
        End If

        ' Checked in both layouts, so grouping starts as by customer; in the "1" layout the radios
        ' are never placed, and IzvrsiPrikaz keeps PoKomint.
        optPoKom.Checked = True
        chSvrtiGi.Text = modPrv.resTek.GetString("p-red_vo_kolona")
    End Sub

    ''' <summary>
    ''' Gives each control a short fixed Name, distinct from its field name.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtSifraOd.Name = "tSifraOd"
        txtAPod7.Name = "tAPod7"
        txtGr.Name = "tGr"
        txtPodg.Name = "tPodg"
        optPoKom.Name = "oPoKom"
        optPoPod7.Name = "oPoPod7"
        optPoGrupa.Name = "oPoGrupa"
        optPoPodg.Name = "oPoPodg"
        chSvrtiGi.Name = "cSvrtiGi"
        txtTipKup.Name = "tTipKup"
        txtDrugo1.Name = "tDrugo1"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        If bPodelArtVoCenPoPodgr = "1" Then
            Me.ActiveControl = txtTipKup
        Else
            Me.ActiveControl = optPoKom
        End If
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return (ZgolemenaVisina(2.9))
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        ' Starts at PoKomint and is overwritten only by a checked radio, tested in the order Pod7,
        ' subgroup, group; for example a checked optPoPodg gives PoPodgrupa, and a checked
        ' optPoPod7 gives PoNisto.
        Dim GrupPo As IzvestajMaticni.GrupirajPo = IzvestajMaticni.GrupirajPo.PoKomint
        If optPoPod7.Checked Then
            GrupPo = IzvestajMaticni.GrupirajPo.PoNisto
        ElseIf optPoPodg.Checked Then
            GrupPo = IzvestajMaticni.GrupirajPo.PoPodgrupa
        ElseIf optPoGrupa.Checked Then
            GrupPo = IzvestajMaticni.GrupirajPo.PoGrupa
        End If

        Dim SvrtiGi As DaNe = DaNe.Ne
        If chSvrtiGi.Checked Then SvrtiGi = DaNe.Da
        ' Fields from the layout not shown still go through with whatever text they hold, and no
        ' code is trimmed here.
        IzvMater.PreglCenPoPodgrKup(KadeIzv, _
                                    txtGr.Text, _
                                    txtPodg.Text, _
                                    txtSifraOd.Text, _
                                    txtAPod7.Text, _
                                    GrupPo, _
                                    bPodelArtVoCenPoPodgr, _
                                    txtTipKup.Text, _
                                    txtDrugo1.Text, _
                                    SvrtiGi)
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return (New String() {" ", "a-cen_komper", "a-uslkomperkupkomb", " ", "a-pregl_cenartper", "a-cenartper_ist", " ", "a-cenkompodgr", "a-pregl-cenpopodgr", "h-F8p", "h-F11", "h-F12"})
    End Function

End Class
