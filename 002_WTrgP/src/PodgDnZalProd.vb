''' <summary>
''' A report-parameter form built on PodgOpst that gathers organisational-unit codes, a date range,
''' an article range, group and subgroup codes, five further codes, two check boxes, a table field
''' and a two-way option, then hands them all to IzvMater.DnZalProd. NacrtajEkran lays out a left
''' panel with the option group and main fields and a right panel with the article filters.
''' DrugoLoad then fills the check-box texts, the default start date, the default option and the
''' control names. Event handlers keep txtOrgEd and txtGOrgEd from both holding a value, and they
''' clear chSite whenever either date changes. In IzvrsiPrikaz, a txtGOrgEd code is resolved through
''' BazaGrOrg into the NizaOrgEd string before the report call.
''' </summary>
Public Class PodgDnZalProd
    Inherits PodgOpst

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        ImeIzvestaj = "PREGLED NA DNEVNA ZALIHA I PRODA@BA"
    End Function

    Protected Overrides Function ImeInterno() As String
        ImeInterno = ImeNaUserot & "DnZalProd"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        MyBase.OpstiPodatociForma("meni-prom_art", 550, TekProm.fontTekNum, 9, 880)

        MyBase.SetirajParamForma(TekProm.TipoviMaski.Sredna)

        MyBase.NovContainer(pnlLev)

        ' The option group is opened before the unframed field block and closed with
        ' ZavrsiGroupRadio, so it sits at the top of pnlLev.
        MyBase.NovGroupRadio(grboxGot, pnlLev, "m-gotovina")

        MyBase.DodPoleRadio("p-po_dok", optGotPoDok)
        MyBase.DodPoleRadio("p-po_presm", optGotPoPresm)

        MyBase.ZavrsiGroupRadio(190)

        MyBase.NovBezGroup()

        MyBase.DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

        MyBase.DodPoleOpisMe("p-GOrgEd_prod", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

        MyBase.DodPoleOpisMe("p-orged_zal", 6, lblTZOrgEd, txtTZOrgEd, lblTZImeOrgEd, 10)

        MyBase.DodPoleMe("m-datdok", 8, lblOd, txtOd)
        MyBase.DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)

        ' chSite and chSiteArt get the "prazen" caption here. Their visible texts are filled from
        ' resources in DrugoLoad.
        MyBase.DodPoleMe("prazen", 12, lblch, chSite)

        MyBase.DodPoleMe("p-tab_izv", 6, lblTabIzv, txtTabIzv)

        MyBase.DodPoleMe("prazen", 18, lblSiteArt, chSiteArt)

        MyBase.ZavrsiNovBezGroup()

        MyBase.NovContainer(pnlDesen)

        MyBase.NovBezGroup()
        MyBase.NadoluTekMe(0.1)

        MyBase.DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)

        MyBase.DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)

        MyBase.DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)

        ' The subgroup caption and the five further-code captions go through
        ' AltIm.NajdiOpcImeMaska instead of being used as given.
        MyBase.DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)

        MyBase.DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        MyBase.DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        MyBase.DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        MyBase.DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        MyBase.DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)

        MyBase.ZavrsiNovBezGroup()

        MyBase.DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd

        chSite.Text = modPrv.resTek.GetStrRob("p-check")

        ' Only the start date gets a default, the first-of-year value for today. txtDo is left as
        ' its control sets it.
        txtOd.Value = DatVre.PrvDatumGod(Now)

        chSiteArt.Text = modPrv.resTek.GetStrRob("p-site_art")

        ' optGotPoDok is the default, so SmetajGot stays Da unless optGotPoPresm is picked.
        optGotPoDok.Checked = True

        IminjataPostavi()
    End Sub

    Private Sub IminjataPostavi()
        txtTZOrgEd.Name = "tTZOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtOrgEd.Name = "tOrgEd"

        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"

        txtPodg.Name = "tPodg"
        txtGr.Name = "tGr"

        txtDrugo1.Name = "tDrugo1"
        txtDrugo2.Name = "tDrugo2"
        txtDrugo3.Name = "tDrugo3"
        txtDrugo4.Name = "tDrugo4"
        txtDrugo5.Name = "tDrugo5"

        txtOd.Name = "dtOd"
        txtDo.Name = "dtDo"

        chSite.Name = "cSite"
        chSiteArt.Name = "cSiteArt"

        txtTabIzv.Name = "tTabIzv"

        optGotPoDok.Name = "oGotPoDok"
        optGotPoPresm.Name = "oGotPoPresm"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' The height is derived from the base class through ZgolemenaVisina instead of being a
        ' fixed value.
        TocnaVisina = MyBase.ZgolemenaVisina(2.3)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Const DaVoPop As Boolean = True

        Dim OdDatumPog As String
        Dim ODoDatum As String
        Dim NizaOrgEd As String
        Dim Gr As Greski
        ' The defaults hold unless a control overrides them below: SoProm Ne and SmetajGot Da.
        Dim SoProm As DaNe = DaNe.Ne, SmetajGot As DaNe = DaNe.Da

        ' When chSite is checked, both date strings stay Nothing, and that is what DnZalProd
        ' receives for the range.
        If Not chSite.Checked Then
            OdDatumPog = Convert.ToString(txtOd.Value)
            ODoDatum = Convert.ToString(txtDo.Value)
        End If

        If chSiteArt.Checked = DaVoPop Then
            SoProm = DaNe.Da
        End If

        ' NizaOrgEd stays Nothing when txtGOrgEd is empty or when Podigni does not return True.
        If txtGOrgEd.Text <> "" Then
            Dim ProvGrOrgEd As New BazaGrOrg

            With ProvGrOrgEd
                ' DajNizaOrgEd is read only after a successful Podigni with PodigniOpcii.Postoecki
                ' on the typed code.
                If .Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, Gr) = DaVoPop Then
                    NizaOrgEd = .DajNizaOrgEd
                End If
            End With
        End If

        If optGotPoPresm.Checked = DaVoPop Then
            SmetajGot = DaNe.Ne
        End If

        ' Only txtTabIzv is trimmed. The other code boxes are passed exactly as typed, and empty
        ' boxes pass empty strings.
        IzvMater.DnZalProd(KadeIzv, txtOrgEd.Text, NizaOrgEd, OdDatumPog, ODoDatum, txtArtOd.Text, txtArtDo.Text, txtGr.Text, txtPodg.Text, _
                           txtTZOrgEd.Text, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, SoProm, txtTabIzv.Text.Trim, SmetajGot)

    End Sub

    Private GreskaProv As New ErrorProvider

    Private lblTZOrgEd As New Label, lblTZImeOrgEd As New Label
    ''' <summary>
    ''' txtTZOrgEd draws on the same "OrgEd" source as txtOrgEd but gets Nothing in place of
    ''' GreskaProv. Only txtOrgEd and the five further-code boxes report through GreskaProv.
    ''' </summary>
    Private WithEvents txtTZOrgEd As New TugaSifra("OrgEd", 6, lblTZImeOrgEd, Nothing)

    Private lblOrgEd As New Label, lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)

    Private lblGOrgEd As New Label, lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)

    Private lblOd As New Label, lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private chSite As New OpstCheckBox
    Private lblch As New Label

    Private lblArt As New Label, lblImeArt As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)

    Private lblArtDo As New Label, lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)

    Private lblSiteArt As New Label
    Private WithEvents chSiteArt As New OpstCheckBox

    Private lblGr As New Label, lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)

    Private lblPodg As New Label, lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)

    Private lblImeDr1 As New Label, lblImeDr2 As New Label, lblImeDr3 As New Label, lblImeDr4 As New Label, lblImeDr5 As New Label
    Private lblDr1 As New Label, lblDr2 As New Label, lblDr3 As New Label, lblDr4 As New Label, lblDr5 As New Label
    ''' <summary>
    ''' The five further-code boxes share GreskaProv with txtOrgEd and each pass an extra True
    ''' argument.
    ''' </summary>
    Private WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Private WithEvents txtDrugo2 As New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Private WithEvents txtDrugo3 As New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Private WithEvents txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Private WithEvents txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)

    Private optGotPoDok As New OpstRadioButton, optGotPoPresm As New OpstRadioButton, grboxGot As New GroupBox

    Private lblTabIzv As New Label
    Private WithEvents txtTabIzv As New OpstTextBox

    ''' <summary>
    ''' txtOrgEd and txtGOrgEd are mutually exclusive. Example: with "5" already in txtGOrgEd,
    ''' validating a non-blank txtOrgEd empties txtGOrgEd, so IzvrsiPrikaz skips the BazaGrOrg
    ''' lookup. A blank txtOrgEd leaves txtGOrgEd untouched.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' This is the mirror of the handler above: a non-blank txtGOrgEd empties txtOrgEd, and
    ''' DnZalProd then gets an empty txtOrgEd with NizaOrgEd filled from the group.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Either date changing unchecks chSite, so any date the user enters is passed on instead of
    ''' being dropped in IzvrsiPrikaz.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged, txtOd.ValueChanged
        chSite.Checked = False
    End Sub
End Class
