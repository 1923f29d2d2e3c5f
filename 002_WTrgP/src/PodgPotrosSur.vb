''' <summary>
''' Collects the filters for a report of consumed materials and passes them to IzvMater.PotrSur. The
''' filters are an organisational unit, a date range with an "all dates" checkbox, a document type,
''' a document-number range and a project. The base form calls the overrides as hooks: NacrtajEkran
''' lays out the fields, DrugoLoad fills defaults, and IzvrsiPrikaz reads the fields and runs the
''' report. The checkbox and the two date boxes are linked: editing a date clears the checkbox, and
''' a checked box suppresses the dates.
''' </summary>
Public Class PodgPotrosSur
    Private GreskaProv As New ErrorProvider
    Private lblOrgEd As New Label, lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd)
    Private lblOd As New Label, lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema), txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblCh As New Label, chSite As New OpstCheckBox
    ''' <summary>
    ''' Read once, when the form object is created, from the "proiz_org_trosok" parameter, and later
    ''' shown in txtOrgEd as the default unit.
    ''' </summary>
    Private DefProizOrgTrosok As Integer = TekParam.ZemiInt("proiz_org_trosok")
    Private lblTipDok As New Label, lblImeTipDok As New Label
    Private WithEvents txtTipDok As New TugaSifra("TipDok", 6, lblImeTipDok)
    Private lblBrDok As New Label
    Private WithEvents txtBrDokOd As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank), txtBrDokDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblBrProekt As New Label, lblImeBrProekt As New Label
    Private WithEvents txtProekt As New TugaSifra("Proekt", 6, lblImeBrProekt)

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return "POTRO[ENI SUROVINI"
    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-anal_mat_dok", 550, fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblCh, chSite)
        DodPoleOpisMe("p-TD", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)
        DodPoleMe("m-brdok", 6, lblBrDok, txtBrDokOd)
        DodPoleMeDesnoTxt(1, 6, lblBrDok, txtBrDokDo)
        DodPoleOpisMe("proekt", 6, lblBrProekt, txtProekt, lblImeBrProekt, 10)

        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()

        txtOrgEd.Text = DefProizOrgTrosok.ToString
        ActiveControl = txtOrgEd
        chSite.Text = resTek.GetStrRob("p-check")
        ' If assigning the date raises ValueChanged, txtOd_ValueChanged clears chSite, so the form
        ' opens with the date filter active.
        txtOd.Value = PrvDatumGod(Now)
    End Sub
    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtOrgEd
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(1.5)
    End Function
    Protected Overrides Sub IzvrsiPrikaz()
        Dim sOd, sDo As String
        ' sOd and sDo are only assigned here, so with chSite checked or indeterminate both stay
        ' Nothing and PotrSur receives no date bounds.
        If chSite.CheckState = CheckState.Unchecked Then
            sOd = Convert.ToString(txtOd.Value)
            sDo = Convert.ToString(txtDo.Value)
        End If
        IzvMater.PotrSur(KadeIzv, txtOrgEd.Text.Trim, sOd, sDo, txtTipDok.Text.Trim, _
                         txtBrDokOd.Text, txtBrDokDo.Text.Trim, "", "", "", DaNe.Da, txtProekt.Text, "")
    End Sub

    ''' <summary>
    ''' One handler serves both date boxes. Any date edit clears chSite so that the next
    ''' IzvrsiPrikaz passes the dates.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged, txtOd.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub
    ''' <summary>
    ''' Keys of the left-hand menu entries. The leading empty string is part of the array and is
    ''' returned as the first entry.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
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
