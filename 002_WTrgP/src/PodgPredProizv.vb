''' <summary>
''' Collects the filters for a report that proposes items for production and passes them to
''' IzvMater.IzvPredProizv. The filters are a stock unit group, a sales unit group, a sales date
''' range, a P/S mode, a subgroup, a materials unit and a checked list of document types. The two
''' radio buttons decide whether the materials-unit field is visible and whether it keeps its value.
''' The document-type list is filled from a stored procedure in DrugoLoad. It is then pre-checked
''' from the comma-separated TekParam.TipDokProd, both on load and once more from a one-shot timer.
''' </summary>
Public Class PodgPredProizv
    Private GreskaProv As New ErrorProvider
    Private lblDatOd As New Label
    Private WithEvents txtDatOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema), txtDatDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    ''' <summary>
    ''' Split on commas at construction. The same array is applied to the list twice, in DrugoLoad
    ''' and in bTimer_Tick.
    ''' </summary>
    Private sTipDokProd() As String = Split(TekParam.TipDokProd, ",")

    Private lblGOrgEdZal As New Label, lblImeGOrgEdZal As New Label
    Private WithEvents txtGOrgEdZal As New TugaSifra("GrOrg", 6, lblImeGOrgEdZal, True, Nothing)

    Private lblGOrgEdProd As New Label, lblImeGOrgEdProd As New Label
    Private WithEvents txtGOrgEdProd As New TugaSifra("GrOrg", 6, lblImeGOrgEdProd, True, Nothing)

    Private lblOrgEdSur As New Label, lblImeOrgEdSur As New Label
    Private WithEvents txtOrgEdSur As New TugaSifra("OrgEd", 6, lblImeOrgEdSur, True, Nothing)

    Private lblPodg As New Label, lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg)

    Private grboxOsn As New GroupBox, grpIzbor As New GroupBox, grpLst As New GroupBox
    Private lblTipDokProd As New Label
    Private lstTipDokProd As New OpstChkListBox
    Private WithEvents optProiz As New OpstRadioButton, optSur As New OpstRadioButton

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' The timer starts with the form. Because the tick handler disables it first, the
        ' pre-checks are reapplied exactly once, about 500 ms after construction.
        bTimer = New Timer
        bTimer.Interval = 500
        bTimer.Enabled = True
        'Add any initialization after the InitializeComponent() call

    End Sub
    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot + "PodgPredProizv"
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        Return "IZVE[TAJ ZA PREDLOG ARTIKLI VO PROIZVODSTVO"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", 550, fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovGroup(grboxOsn)
        DodPoleOpis("m-gr_org_zaliha", 6, lblGOrgEdZal, txtGOrgEdZal, lblImeGOrgEdZal, 10)
        DodPoleOpis("p-GOrgEd_prod", 6, lblGOrgEdProd, txtGOrgEdProd, lblImeGOrgEdProd, 10)
        NadoluTekMe(0.5)
        DodPole("p-dat_prod", 8, lblDatOd, txtDatOd)
        DodPoleDesnoTxt(1, 8, lblDatOd, txtDatDo)
        ZavrsiGroup(390)

        NovGroupRadio(grpIzbor, pnlLev, "prazen")
        DodPoleRadio("p-got_proizv", optProiz)
        DodPoleRadio("p-prik_sur", optSur)
        ZavrsiGroupRadio(190)

        NovBezGroup()
        DodPoleOpisMe(NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleOpisMe("m-oesur", 6, lblOrgEdSur, txtOrgEdSur, lblImeOrgEdSur, 10)

        DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtGOrgEdZal
        ' Setting optProiz can raise optProiz_CheckedChanged. The next two lines hide the
        ' materials-unit field either way, so it starts hidden.
        optProiz.Checked = True
        txtOrgEdSur.Visible = False
        lblOrgEdSur.Visible = False

        ' The defaults cover from one calendar month before today up to yesterday, so today's
        ' sales are excluded.
        txtDatOd.Value = Today.AddMonths(-1)
        txtDatDo.Value = Today.AddDays(-1)
        ' The list is filled from sp_PodigniMatTipDok with the arguments "sifra_za" and "1". Only
        ' entries that match a code in sTipDokProd get checked.
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
        lstTipDokProd.CekirajOdLista(sTipDokProd)
        lstTipDokProd.Height = 150 : lstTipDokProd.Width = 200
    End Sub
    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtGOrgEdZal
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function
    Protected Overrides Sub IzvrsiPrikaz()
        Dim sSite, sIzbor As String
        ' The checked document types are collected at run time, so changes the user makes to the
        ' pre-checked defaults are honoured.
        sSite = lstTipDokProd.DajCekiraniPoNovo()
        ' The report receives "P" when optProiz is selected and "S" in every other case.
        If optProiz.Checked = True Then
            sIzbor = "P"
        Else
            sIzbor = "S"
        End If
        ' txtOrgEdSur.Text is passed in both modes. In P mode it is empty, because
        ' optProiz_CheckedChanged clears it.
        IzvMater.IzvPredProizv(KadeIzv, txtGOrgEdZal.Text, txtGOrgEdProd.Text, txtDatOd.Value, txtDatDo.Value, _
                  sIzbor, txtOrgEdSur.Text, sSite, txtPodg.Text)
    End Sub
    ''' <summary>
    ''' CheckedChanged fires when the button becomes checked and when it becomes unchecked. The
    ''' handler does not read the new state.
    ''' </summary>
    Private Sub optSur_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optSur.CheckedChanged
        txtOrgEdSur.Visible = True
        lblOrgEdSur.Visible = True
    End Sub

    ''' <summary>
    ''' This handler runs on every state change of optProiz, including switching away from it. Any
    ''' materials unit typed in S mode is therefore wiped, together with its name label.
    ''' </summary>
    Private Sub optProiz_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optProiz.CheckedChanged
        txtOrgEdSur.Visible = False
        lblOrgEdSur.Visible = False
        txtOrgEdSur.Text = ""
        lblImeOrgEdSur.Text = ""
    End Sub
    ''' <summary>
    ''' Declared WithEvents so that the Handles clause below is wired once the constructor assigns a
    ''' new Timer.
    ''' </summary>
    Private WithEvents bTimer As Timer
    Private Sub bTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles bTimer.Tick
        bTimer.Enabled = False
        lstTipDokProd.CekirajOdLista(sTipDokProd)
    End Sub
End Class
