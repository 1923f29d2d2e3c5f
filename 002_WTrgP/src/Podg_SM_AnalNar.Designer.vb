Partial Class Podg_SM_AnalNar
    Inherits WTrgP.PodgOpst

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "Podg_SM_AnalNar"

    End Sub

    Dim GreskaProv As New ErrorProvider()
    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabDrFiltri As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabIspor As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Dim lblOrgEd, lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Dim lblGOrgEd, lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Dim lblPatnik, lblImePat As New Label
    Private WithEvents txtPat As New TugaSifra("Patnici", 4, lblImePat, Nothing, True)
    Dim lblOd, lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim chSite As New OpstCheckBox
    Dim lblVlIz, lblOpisVlIz As New Label
    Private WithEvents txtVlIz As New StrTextBox(1, "SIV", False, GreskaProv)
    Dim lblTipNar, lblImeTipNar As New Label
    Private WithEvents txtTipNar As New TugaSifra("TipNarac", 6, lblImeTipNar, Nothing)
    Dim lblBrNarOd, lblBrNarDo As New Label
    Private WithEvents txtBrNarOd As New OpstTextBox
    Private WithEvents txtBrNarDo As New OpstTextBox
    Dim lblKomint, lblImeKomint As New Label
    Private WithEvents txtKomint As New TugaSifra("Komint", 6, lblImeKomint, Nothing)
    Private WithEvents lstObj As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Dim lblSifra_Obj As New Label
    Dim lblPrOrgEd, lblPrImeOrgEd As New Label
    Private WithEvents txtPrOrgEd As New TugaSifra("OrgEd", 6, lblPrImeOrgEd, Nothing)
    Dim lblch, lblch1, lblch2, lblArtikli As New Label
    Private WithEvents chArtikli As New OpstCheckBox
    Dim lblSoDanok As New Label
    Dim chSoDanok As New OpstCheckBox
    Dim grboxOrgEd, grboxNaracka As New GroupBox

    Dim lblLok As New Label
    Private WithEvents txtLok As New OpstTextBox
    Private WithEvents optRealiz As New OpstRadioButton
    Private WithEvents optNeRealiz As New OpstRadioButton
    Private WithEvents optSite As New OpstRadioButton
    Private WithEvents optCelaNeRealiz As New OpstRadioButton
    Dim grboxOPT As New GroupBox

    Dim lblArtOd, lblImeArtOd As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArtOd, Nothing)
    Dim lblArtDo, lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Dim lblGr, lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Dim lblPodg, lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Dim grboxArtikl As New GroupBox

    Dim lblReg As New Label
    Dim lstReg As New OpstChkListBox

    Dim lblGradovi As New Label
    Dim lstGradovi As New OpstChkListBox

    Private WithEvents optPoDok As New OpstRadioButton
    Private WithEvents optPoArt As New OpstRadioButton
    Private WithEvents optPoDokPoArt As New OpstRadioButton
    Dim grboxPoSto As New GroupBox

    Dim lblChArt, lblUsl As New Label
    Dim chArt, chUsl As New OpstCheckBox
    Dim grboxCh As New GroupBox

    Dim lblPoReg As New Label
    Dim chPoReg As New OpstCheckBox
    Dim grboxReg As New GroupBox

    Dim lblPoEdMera As New Label
    Private WithEvents chPoEdMera As New OpstCheckBox

    Dim lblPodr As New Label
    Private WithEvents lstPodr As New OpstListBox
    Dim lblPodr1 As New Label
    Private WithEvents lstPodr1 As New OpstListBox

    Dim lblDatDospOd, lblDatDospDo As New Label
    Private WithEvents txtDatDospOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatDospDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim chSite2 As New OpstCheckBox

    Dim lblGPat, lblImeGPat As New Label
    Private WithEvents txtGPat As New TugaSifra("GrPat", 6, lblImeGPat, True, Nothing)

    Dim lblImeDr1, lblImeDr2, lblImeDr3, lblImeDr4, lblImeDr5, lblImeDr6, lblImeDr7 As New Label
    Dim lblDr1, lblDr2, lblDr3, lblDr4, lblDr5, lblDr6, lblDr7 As New Label
    Private WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Private WithEvents txtDrugo2 As New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Private WithEvents txtDrugo3 As New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Private WithEvents txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Private WithEvents txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
    Private WithEvents txtDrugo6 As New TugaSifra("Drugo6", 4, lblImeDr6, GreskaProv, True)
    Private WithEvents txtDrugo7 As New TugaSifra("Drugo7", 4, lblImeDr7, GreskaProv, True)

    Dim lblDob, lblImeDob As New Label
    Private WithEvents txtDob As New TugaSifra("Komint", 6, lblImeDob, Nothing)

    Dim lblDatVnesOd, lblDatVnesDo As New Label
    Private WithEvents txtDatVnesOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatVnesDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Dim chSite3 As New OpstCheckBox
    Dim lblPoLok As New Label
    Private WithEvents chPoLok As New OpstCheckBox

    Dim grboxVnes As New GroupBox
    Dim grboxLimit As New GroupBox
    Dim lblLimitPoDiv As New Label
    Private WithEvents chLimitPoDiv As New OpstCheckBox
    Dim lblKojLimit, lblOpisKojLimit As New Label
    Private WithEvents txtKojLimit As New StrTextBox(1, "DN ", False, GreskaProv)
    Dim lblLstTipNar As New Label
    Private WithEvents lstTipNar As New OpstChkListBox

    Private WithEvents optIspor As New OpstRadioButton
    Private WithEvents optNeIspor As New OpstRadioButton
    Private WithEvents optSiteI As New OpstRadioButton
    Dim grboxIspor As New GroupBox

End Class
