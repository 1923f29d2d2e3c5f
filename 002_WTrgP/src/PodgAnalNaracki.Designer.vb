Partial Class PodgAnalNaracki
    Inherits WTrgP.PodgOpst

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabDrFiltri As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabIspor As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private lblOrgEd As New System.Windows.Forms.Label
    Private lblImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblGOrgEd As New System.Windows.Forms.Label
    Private lblGImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblPatnik As New System.Windows.Forms.Label
    Private lblImePat As New System.Windows.Forms.Label
    Private WithEvents txtPat As New TugaSifra("Patnici", 4, lblImePat, Nothing, True)
    Private lblOd As New System.Windows.Forms.Label
    Private lblDo As New System.Windows.Forms.Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblVlIz As New System.Windows.Forms.Label
    Private lblOpisVlIz As New System.Windows.Forms.Label
    Private WithEvents txtVlIz As New StrTextBox(1, "SIV", False, GreskaProv)
    Private lblTipNar As New System.Windows.Forms.Label
    Private lblImeTipNar As New System.Windows.Forms.Label
    Private WithEvents txtTipNar As New TugaSifra("TipNarac", 6, lblImeTipNar, Nothing)
    Private lblBrNarOd As New System.Windows.Forms.Label
    Private lblBrNarDo As New System.Windows.Forms.Label
    Private WithEvents txtBrNarOd As New OpstTextBox
    Private WithEvents txtBrNarDo As New OpstTextBox
    Private lblKomint As New System.Windows.Forms.Label
    Private lblImeKomint As New System.Windows.Forms.Label
    Private WithEvents txtKomint As New TugaSifra("Komint", 6, lblImeKomint, Nothing)
    Private WithEvents lstObj As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Private lblSifra_Obj As New System.Windows.Forms.Label
    Private lblPrOrgEd As New System.Windows.Forms.Label
    Private lblPrImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtPrOrgEd As New TugaSifra("OrgEd", 6, lblPrImeOrgEd, Nothing)
    Private lblch As New System.Windows.Forms.Label
    Private lblch1 As New System.Windows.Forms.Label
    Private lblch2 As New System.Windows.Forms.Label
    Private lblArtikli As New System.Windows.Forms.Label
    Private WithEvents chArtikli As New OpstCheckBox
    Private lblSoDanok As New System.Windows.Forms.Label
    Private chSoDanok As New OpstCheckBox
    Private grboxOrgEd As New System.Windows.Forms.GroupBox
    Private grboxNaracka As New System.Windows.Forms.GroupBox
    Private lblLok As New System.Windows.Forms.Label
    Private WithEvents txtLok As New OpstTextBox
    Private WithEvents optRealiz As New OpstRadioButton
    Private WithEvents optNeRealiz As New OpstRadioButton
    Private WithEvents optSite As New OpstRadioButton
    Private WithEvents optCelaNeRealiz As New OpstRadioButton
    Private grboxOPT As New System.Windows.Forms.GroupBox
    Private lblArtOd As New System.Windows.Forms.Label
    Private lblImeArtOd As New System.Windows.Forms.Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArtOd, Nothing)
    Private lblArtDo As New System.Windows.Forms.Label
    Private lblImeArtDo As New System.Windows.Forms.Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private lblGr As New System.Windows.Forms.Label
    Private lblImeGr As New System.Windows.Forms.Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg As New System.Windows.Forms.Label
    Private lblImePodg As New System.Windows.Forms.Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private grboxArtikl As New System.Windows.Forms.GroupBox
    Private lblReg As New System.Windows.Forms.Label
    Private lstReg As New OpstChkListBox
    Private lblGradovi As New System.Windows.Forms.Label
    Private lstGradovi As New OpstChkListBox
    Private WithEvents optPoDok As New OpstRadioButton
    Private WithEvents optPoArt As New OpstRadioButton
    Private WithEvents optPoDokPoArt As New OpstRadioButton
    Private grboxPoSto As New System.Windows.Forms.GroupBox
    Private lblChArt As New System.Windows.Forms.Label
    Private lblUsl As New System.Windows.Forms.Label
    Private chArt As New OpstCheckBox
    Private chUsl As New OpstCheckBox
    Private grboxCh As New System.Windows.Forms.GroupBox
    Private lblPoReg As New System.Windows.Forms.Label
    Private chPoReg As New OpstCheckBox
    Private grboxReg As New System.Windows.Forms.GroupBox
    Private lblPoEdMera As New System.Windows.Forms.Label
    Private WithEvents chPoEdMera As New OpstCheckBox
    Private lblPodr As New System.Windows.Forms.Label
    Private WithEvents lstPodr As New OpstListBox
    Private lblPodr1 As New System.Windows.Forms.Label
    Private WithEvents lstPodr1 As New OpstListBox
    Private lblDatDospOd As New System.Windows.Forms.Label
    Private lblDatDospDo As New System.Windows.Forms.Label
    Private WithEvents txtDatDospOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatDospDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite2 As New OpstCheckBox
    Private lblGPat As New System.Windows.Forms.Label
    Private lblImeGPat As New System.Windows.Forms.Label
    Private WithEvents txtGPat As New TugaSifra("GrPat", 6, lblImeGPat, True, Nothing)
    Private lblImeDr1 As New System.Windows.Forms.Label
    Private lblImeDr2 As New System.Windows.Forms.Label
    Private lblImeDr3 As New System.Windows.Forms.Label
    Private lblImeDr4 As New System.Windows.Forms.Label
    Private lblImeDr5 As New System.Windows.Forms.Label
    Private lblImeDr6 As New System.Windows.Forms.Label
    Private lblImeDr7 As New System.Windows.Forms.Label
    Private lblDr1 As New System.Windows.Forms.Label
    Private lblDr2 As New System.Windows.Forms.Label
    Private lblDr3 As New System.Windows.Forms.Label
    Private lblDr4 As New System.Windows.Forms.Label
    Private lblDr5 As New System.Windows.Forms.Label
    Private lblDr6 As New System.Windows.Forms.Label
    Private lblDr7 As New System.Windows.Forms.Label
    Private WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Private WithEvents txtDrugo2 As New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Private WithEvents txtDrugo3 As New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Private WithEvents txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Private WithEvents txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
    Private WithEvents txtDrugo6 As New TugaSifra("Drugo6", 4, lblImeDr6, GreskaProv, True)
    Private WithEvents txtDrugo7 As New TugaSifra("Drugo7", 4, lblImeDr7, GreskaProv, True)
    Private lblDob As New System.Windows.Forms.Label
    Private lblImeDob As New System.Windows.Forms.Label
    Private WithEvents txtDob As New TugaSifra("Komint", 6, lblImeDob, Nothing)
    Private lblDatVnesOd As New System.Windows.Forms.Label
    Private lblDatVnesDo As New System.Windows.Forms.Label
    Private WithEvents txtDatVnesOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatVnesDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite3 As New OpstCheckBox
    Private lblPoLok As New System.Windows.Forms.Label
    Private WithEvents chPoLok As New OpstCheckBox
    Private grboxVnes As New System.Windows.Forms.GroupBox
    Private grboxLimit As New System.Windows.Forms.GroupBox
    Private lblLimitPoDiv As New System.Windows.Forms.Label
    Private WithEvents chLimitPoDiv As New OpstCheckBox
    Private lblKojLimit As New System.Windows.Forms.Label
    Private lblOpisKojLimit As New System.Windows.Forms.Label
    Private WithEvents txtKojLimit As New StrTextBox(1, "DN ", False, GreskaProv)
    Private lblLstTipNar As New System.Windows.Forms.Label
    Private WithEvents lstTipNar As New OpstChkListBox
    Private WithEvents optIspor As New OpstRadioButton
    Private WithEvents optNeIspor As New OpstRadioButton
    Private WithEvents optSiteI As New OpstRadioButton
    Private grboxIspor As New System.Windows.Forms.GroupBox
    Private lblIspOd As New System.Windows.Forms.Label
    Private lblIspDo As New System.Windows.Forms.Label
    Private WithEvents txtIspOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtIspDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSiteIsp As New OpstCheckBox
    Private grboxZaliha As New System.Windows.Forms.GroupBox
    Private WithEvents chPrikTekZal As New OpstCheckBox
    Private lblGrOrgEdTekZal As New System.Windows.Forms.Label
    Private lblImeGrOrgTekZal As New System.Windows.Forms.Label
    Private WithEvents txtGrOrgTekZal As New TugaSifra("GrOrg", 8, lblImeGrOrgTekZal, True, Nothing, True)
    Private lblGrupiraj As New System.Windows.Forms.Label
    Private WithEvents chPoGradovi As New OpstCheckBox
    Private grboxGrupiraj As New System.Windows.Forms.GroupBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

End Class
