' Collects the parameters for one report and hands them to IzvFin.Gotovina. The parameters are a
' date range, the checked material document types, a single financial document type code and a
' "with items" flag. The class overrides PodgOpst hooks: NacrtajEkran lays out the controls,
' DrugoLoad fills in defaults, and IzvrsiPrikaz reads the controls and runs the report for
' KadeIzv.
Option Strict Off

Public Partial Class PodgGotovina
    Inherits WTrgP.PodgOpst

    Private WithEvents txtOd As DatumTextBox
    Private WithEvents chSoStavki As OpstCheckBox
    Private WithEvents txtTipDok3 As TugaSifra

    Private GreskaProv As New ErrorProvider

    Private lblOd As New Label, lblDo As New Label, lblTipDok As Label
    Private WithEvents txtDo As DatumTextBox

    Private lstTipDok As OpstChkListBox
    Private lblTipDok3 As System.Windows.Forms.Label
    Private lblImeTipDok3 As System.Windows.Forms.Label
    Private lblSoStavki As System.Windows.Forms.Label
    Private grboxMater As System.Windows.Forms.GroupBox
    Private grboxFin As System.Windows.Forms.GroupBox

    Public Sub New(ByVal AktMoznost As String)

        MyBase.New("", AktMoznost)

        txtOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

        lblTipDok = New Label
        lstTipDok = New OpstChkListBox
        lblTipDok3 = New System.Windows.Forms.Label
        lblImeTipDok3 = New System.Windows.Forms.Label
        ' lblImeTipDok3 is created on the line above so that it exists when it is handed to this
        ' TugaSifra as its description label; the label is then placed next to the code box by
        ' DodPoleOpis.
        txtTipDok3 = New TugaSifra("TipDok", 6, lblImeTipDok3, Nothing)
        lblSoStavki = New System.Windows.Forms.Label
        chSoStavki = New WTrgP.OpstCheckBox
        grboxMater = New System.Windows.Forms.GroupBox
        grboxFin = New System.Windows.Forms.GroupBox

        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return "IZVE[TAJ ZA GOTOVINA"
    End Function

    Protected Overrides Sub NacrtajEkran()

        ' Binds the error provider to this form so that it can show errors against the form's
        ' controls.
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-anal_fin_dok", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.1F)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' Places txtDo to the right of txtOd under the single lblOd caption, so one label covers
        ' the whole date range.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        ZavrsiNovBezGroup()

        NovGroup(grboxMater, pnlLev, "meni-matdok")
        DodPole("p-TD", 18, lblTipDok, lstTipDok)
        NadoluTekMe(2)
        ZavrsiGroup(390)
        NadoluTekMe(1)
        NovGroup(grboxFin, pnlLev, "meni-findok")
        DodPoleOpis("p-TD", 6, lblTipDok3, txtTipDok3, lblImeTipDok3, 10)
        ZavrsiGroup(390)

        NovBezGroup()
        DodPoleMe("prazen", 12, lblSoStavki, chSoStavki)
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()

        ActiveControl = txtOd

        ' The start date defaults to DatVre.PrvDatumGod applied to the current date, while txtDo
        ' is left without a default.
        txtOd.Value = DatVre.PrvDatumGod(Now)

        lstTipDok.Height = 100
        lstTipDok.PopolniLista("TipDok")

        ' Prefills a fixed document type code, which the user can overwrite before running the
        ' report.
        txtTipDok3.Text = "308"
        chSoStavki.Text = modPrv.resTek.GetStrRob("p-stavki")

    End Sub

    Protected Overrides Sub NaknPoPotv()

        ActiveControl = txtOd

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(1)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()

        ' soStavki starts as Da and only an Unchecked box turns it to Ne, so an Indeterminate
        ' checkbox still counts as Da.
        Dim strTipDok, strPovOd, strPovDo As String, soStavki As DaNe = DaNe.Da

        strTipDok = lstTipDok.DajCekirani

        ' Convert.ToString yields an empty string when Value is Nothing, so an empty date reaches
        ' IzvFin as "".
        strPovOd = Convert.ToString(txtOd.Value)
        strPovDo = Convert.ToString(txtDo.Value)

        If chSoStavki.CheckState = CheckState.Unchecked Then soStavki = DaNe.Ne


        IzvFin.Gotovina(KadeIzv, strPovOd, strPovDo, strTipDok, txtTipDok3.Text.Trim, soStavki)
    End Sub

    Private Sub txtOd_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtOd.Validating
        ' Each Validating handler trims surrounding spaces before the value is used, and none of
        ' them sets e.Cancel, so focus can always leave the box.
        txtOd.Text = Trim(txtOd.Text)
    End Sub

    Private Sub txtDo_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtDo.Validating
        txtDo.Text = Trim(txtDo.Text)
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        DefMeniLevo = {"", "a-ispfakt", "a-kalk", "a-analmatdok", "a-napl"}
    End Function


    Private Sub txtTipDok3_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtTipDok3.Validating
        txtTipDok3.Text = Trim(txtTipDok3.Text)
    End Sub
End Class
