Partial Public Class PodgSpecNenplPob

#Region " Windows Form Designer generated code "

    Dim GreskaProv As ErrorProvider = New ErrorProvider
    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabVtor As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabTret As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Dim lblSifZa As New Label
    Dim lblImeSifZa As New Label
    Private WithEvents txtSifZa As New StrTextBox(1, "21", False, GreskaProv)
    Dim lblSifra As New Label
    Dim lblImeSifra As New Label
    Dim lblImeKomOd As New Label
    Private WithEvents txtSifraOd As New TugaSifra("Komint", 6, lblImeKomOd, Nothing)
    Private WithEvents txtSifraDo As New TugaSifra("Komint", 6, lblImeSifra, Nothing)
    Dim lblKto As New Label
    Dim lblImeKto As New Label
    Private WithEvents txtKto As New TugaSifra("Anal", 10, lblImeKto, Nothing)
    Dim lblKtoKontra As New Label
    Dim lblImeKtoKontra As New Label
    Private WithEvents txtKtoKontra As New TugaSifra("Anal", 10, lblImeKtoKontra, Nothing)
    Dim lblKonta As New Label
    Private WithEvents lstKonta As New OpstChkListBox
    Dim lblNivo As New Label
    Dim lblImeNivo As New Label
    Private WithEvents txtNivo As New TugaSifra("Nivo", 2, lblImeNivo, True, Nothing)
    Dim lblOrgEd As New Label
    Dim lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Dim lblGrOrgEd As New Label
    Dim lblImeGrOrgEd As New Label
    Private WithEvents txtGrOrgEd As New TugaSifra("GrOrg", 6, lblImeGrOrgEd, True, Nothing)
    Dim lblPatnik As New Label
    Dim lblImePat As New Label
    Private WithEvents txtPat As New TugaSifra("Patnici", 3, lblImePat, Nothing, True)
    Dim lblIstTek As New Label
    Private WithEvents txtIstTek As New StrTextBox(1, "TI", False, GreskaProv)
    Dim lblOpisIstTek As New Label
    Dim lblDatDokOd As New Label
    Dim lblDatDokDo As New Label
    Dim lblch As New Label
    Private WithEvents txtDatDokOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatDokDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim chSite As New OpstCheckBox
    Dim lblDatPresm As New Label
    Private WithEvents txtDatPresm As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim lblSkala As New Label
    Private WithEvents lstSkala As New OpstChkListBox
    Dim lblNadPodX As New Label
    Private WithEvents txtNadPodX As New NumTextBox(True)
    Dim lblOptI As New Label
    Dim lblOptII As New Label
    Private WithEvents optI As New OpstRadioButton
    Private WithEvents optII As New OpstRadioButton
    Private WithEvents optIII As New OpstRadioButton
    Private WithEvents optIV As New OpstRadioButton
    Private WithEvents optV As New OpstRadioButton
    Dim lblPoDatFakt As New Label
    Dim lblPoDatDosp As New Label
    Private WithEvents optPoDatFakt As New OpstRadioButton
    Private WithEvents optPoDatDosp As New OpstRadioButton
    Dim lblKupDob As New Label
    Private WithEvents chKupDob As New OpstCheckBox
    Dim lblSoPodzbir As New Label
    Private WithEvents chSoPodzbir As New OpstCheckBox
    Dim lblPrikZaedno As New Label
    Private WithEvents chPrikZaedno As New OpstCheckBox
    Dim lblSoPozSaldo As New Label
    Private WithEvents chSoPozSaldo As New OpstCheckBox
    Dim lblPoIOS As New Label
    Private WithEvents chPoIOS As New OpstCheckBox
    Dim lblIOSNaDatum As New Label
    Private WithEvents chIOSNaDatum As New OpstCheckBox
    Dim lblKonsol As New Label
    Private WithEvents chKonsol As New OpstCheckBox
    Dim lblUplDoDatPresm As New Label
    Private WithEvents chUplDoDatPresm As New OpstCheckBox
    Dim lblPrikRok As New Label
    Private WithEvents chPrikRok As New OpstCheckBox
    Dim lblGradovi As New Label
    Dim lstGradovi As New OpstChkListBox
    Dim lblReg As New Label
    Dim lstReg As New OpstChkListBox
    Dim lblDospNedosp As New Label
    Private WithEvents chDospNedosp As New OpstCheckBox
    Dim lblParBaza As New Label
    Private WithEvents chParBaza As New OpstCheckBox
    Dim lblISiteKupDob As New Label
    Private WithEvents chISiteKupDob As New OpstCheckBox
    Dim lblLanTekGod As New Label
    Private WithEvents chLanTekGod As New OpstCheckBox
    Dim lblPrikPoslNab As New Label
    Private WithEvents chPrikPoslNab As New OpstCheckBox
    Dim grboxDesen As New GroupBox
    Dim grboxDesenI As New GroupBox
    Dim grboxDesenII As New GroupBox
    Dim grboxDesenIII As New GroupBox
    Dim grboxSelect As New GroupBox
    Dim grboxKonto As New GroupBox
    Dim lblDivizija As New Label
    Dim lblImeDivizija As New Label
    Private WithEvents txtDivizija As New TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)
    Dim lblPodr As New Label
    Private WithEvents lstPodr As New OpstListBox
    Dim lblDatPromOd As New Label
    Dim lblDatPromDo As New Label
    Private WithEvents txtDatPromOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatPromDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim lblPrikVrZal As New Label
    Private WithEvents chPrikVrZal As New OpstCheckBox
    Dim lblPod1 As New Label
    Dim lblImePod1 As New Label
    Private WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
    Dim lblPod2 As New Label
    Dim lblImePod2 As New Label
    Private WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)
    Dim lblPod3 As New Label
    Dim lblImePod3 As New Label
    Private WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)
    Dim lblPod4 As New Label
    Dim lblImePod4 As New Label
    Private WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)
    Dim lblPod5 As New Label
    Dim lblImePod5 As New Label
    Private WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)
    Dim lblPod6 As New Label
    Dim lblImePod6 As New Label
    Private WithEvents txtPod6 As New TugaSifra("KDrugo6", 4, lblImePod6, Nothing, True)
    Dim lblPod7 As New Label
    Dim lblImePod7 As New Label
    Private WithEvents txtPod7 As New TugaSifra("KDrugo7", 4, lblImePod7, Nothing, True)
    Dim lblChPod1 As New Label
    Private WithEvents chKPod1 As New OpstCheckBox
    Dim lblChPod2 As New Label
    Private WithEvents chKPod2 As New OpstCheckBox
    Dim lblChPod3 As New Label
    Private WithEvents chKPod3 As New OpstCheckBox
    Dim lblChPod4 As New Label
    Private WithEvents chKPod4 As New OpstCheckBox
    Dim lblChPod5 As New Label
    Private WithEvents chKPod5 As New OpstCheckBox
    Dim lblChPod6 As New Label
    Private WithEvents chKPod6 As New OpstCheckBox
    Dim lblChPod7 As New Label
    Private WithEvents chKPod7 As New OpstCheckBox
    Dim lblTipKup As New Label
    Dim lblImeKup As New Label
    Private WithEvents txtTipKup As New TugaSifra("Gtipkup", 11, lblImeKup, True, Nothing)
    Dim lblRokOdKomint As New Label
    Private WithEvents chRokOdKomint As New OpstCheckBox
    Dim lblTipDok As New Label
    Dim lstTipDok As New OpstChkListBox
    Dim lblBrPocSo As New Label
    Private WithEvents txtBrPocSo As New OpstTextBox
    Dim lblGrpBrPocSo As New Label
    Private WithEvents chGrpBrPocSo As New OpstCheckBox
    Dim lblSaldo As New Label
    Private WithEvents txtSaldoOd As New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)
    Private WithEvents txtSaldoDo As New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)
    Dim lblDevizno As New Label
    Private WithEvents chDevizno As New OpstCheckBox
    Dim lblKojaVal As New Label
    Dim lblImeVal As New Label
    Private WithEvents txtKojaVal As New TugaSifra("KrsLista", 3, lblImeVal, True, Nothing)
    Dim lblBanka As New Label
    Private WithEvents txtBanka As New OpstTextBox
    Dim lblGrKup As New Label
    Private WithEvents btnGrKup As New System.Windows.Forms.Button
    Private WithEvents wPopUpKomint As New NasPanelPopUpGrKomObj(5, 100, Nothing, Nothing, True, "F")
    Dim lblGrArt As New Label
    Private WithEvents btnGrArt As New System.Windows.Forms.Button
    Private WithEvents wPopUpArt As New NasPanelPopUpGrArt(5, 100, Nothing, Nothing, True)
    Dim pnlGrArtKup As New Panel
    Dim lblDatNalDo As New Label
    Private WithEvents txtDatNalDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim lblch1 As New Label
    Dim chSite1 As New OpstCheckBox
    Dim lblZalPoProdC As New Label
    Private WithEvents optZalPoProdC As New OpstRadioButton
    Dim lblZalPoNabC As New Label
    Private WithEvents optZalPoNabC As New OpstRadioButton
    Dim lblPrikSaldo As New Label
    Private WithEvents chPrikSaldo As New OpstCheckBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

#End Region

End Class
