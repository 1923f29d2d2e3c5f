Partial Class PodgProdPoMeseci
    Inherits PodgOpst

    Dim GreskaProv As New ErrorProvider

    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPodelba As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabArt As New OpstEdenTabPage("", TipoviEkrani.Podg)

    Dim lblOrgEd As New Label, lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Dim lblGOrgEd As New Label, lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True)
    Dim lblOd As New Label, lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim lblArt As New Label, lblImeArt As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt)
    Dim lblArtDo As New Label, lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo)
    Dim lblKom As New Label, lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom)
    Dim lblDob As New Label, lblImeDob As New Label
    Private WithEvents txtDob As New TugaSifra("Komint", 6, lblImeDob)
    Dim lblKlkGodNazad As New Label, lblKlkGodNOpis As New Label
    Private WithEvents txtKlkGodNazad As New NumTextBox
    Dim lblBrDec As New Label, lblBrDecOpis As New Label
    Private WithEvents txtBrDec As New NumTextBox("+0")
    Dim lblGr As New Label, lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr)
    Dim lblPodg As New Label, lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg)
    Dim lblLok As New Label
    Private WithEvents txtLok As New OpstTextBox

    Dim grboxArt As New GroupBox
    Dim lblTipDokProd As New Label
    Dim lstTipDokProd As New OpstChkListBox

    Dim lblPod1 As New Label, lblImePod1 As New Label
    Private WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, , True)
    Dim lblPod2 As New Label, lblImePod2 As New Label
    Private WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, , True)
    Dim lblPod3 As New Label, lblImePod3 As New Label
    Private WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, lblImePod3, , True)
    Dim lblPod4 As New Label, lblImePod4 As New Label
    Private WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, lblImePod4, , True)
    Dim lblPod5 As New Label, lblImePod5 As New Label
    Private WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, lblImePod5, , True)
    Dim lblPod6 As New Label, lblImePod6 As New Label
    Private WithEvents txtPod6 As New TugaSifra("KDrugo6", 4, lblImePod6, , True)
    Dim lblPod7 As New Label, lblImePod7 As New Label
    Private WithEvents txtPod7 As New TugaSifra("KDrugo7", 4, lblImePod7, , True)
    Dim lblImeDr1 As New Label, lblImeDr2 As New Label, lblImeDr3 As New Label, _
        lblImeDr4 As New Label, lblImeDr5 As New Label, lblImeDr6 As New Label, _
        lblImeDr7 As New Label

    Dim lblDr1 As New Label, lblDr2 As New Label, lblDr3 As New Label, _
        lblDr4 As New Label, lblDr5 As New Label, lblDr6 As New Label, _
        lblDr7 As New Label

    Private WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Private WithEvents txtDrugo2 As New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Private WithEvents txtDrugo3 As New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Private WithEvents txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Private WithEvents txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
    Private WithEvents txtDrugo6 As New TugaSifra("Drugo6", 4, lblImeDr6, GreskaProv, True)
    Private WithEvents txtDrugo7 As New TugaSifra("Drugo7", 4, lblImeDr7, GreskaProv, True)

    Dim lblGradovi As New Label
    Dim lstGradovi As New OpstChkListBox

    Dim lblReg As New Label
    Dim lstReg As New OpstChkListBox

    Dim lblBrand As New Label, lblImeBrand As New Label
    Private WithEvents txtBrand As New TugaSifra("DrgPodel", 4, lblImeBrand, , True)
    Dim lblZBrand As New Label, lblImeZBrand As New Label
    Private WithEvents txtZBrand As New TugaSifra("DrgPodel1", 4, lblImeZBrand, , True)
    Dim lblPatnik As New Label, lblImePat As New Label
    Private WithEvents txtPat As New TugaSifra("Patnici", 4, lblImePat, , True)
    Dim lblIstTek As New Label, lblOpisIstTek As New Label
    Private WithEvents txtIstTek As New StrTextBox(1, "TI", False, GreskaProv)
    Dim lblTipKup As New Label, lblImeKup As New Label
    Private WithEvents txtTipKup As New TugaSifra("Gtipkup", 11, lblImeKup, True)

    Dim lblSifraTip As New Label, lblImeSifraTip As New Label
    Private WithEvents txtSifraTip As New TugaSifra("TipKomint", 3, lblImeSifraTip, True)

    Dim lblNivo As New Label, lblImeNivo As New Label
    Private WithEvents txtNivo As New TugaSifra("Nivo", 2, lblImeNivo, True)
    Dim lblGrPat As New Label, lblImeGrPat As New Label
    Private WithEvents txtGrPat As New TugaSifra("GrPat", 6, lblImeGrPat, True)

    Dim optKolic As New OpstRadioButton
    Dim optBrendKol As New OpstRadioButton
    Dim optTezina As New OpstRadioButton
    Dim optPakuv As New OpstRadioButton
    Dim optHL As New OpstRadioButton
    Dim optAPod45 As New OpstRadioButton
    Dim grboxOpt As New GroupBox
    Dim optZPodg As New OpstRadioButton
    Dim optZBrend As New OpstRadioButton
    Dim optAPod1 As New OpstRadioButton
    Dim optZMesec As New OpstRadioButton
    Dim optZDen As New OpstRadioButton
    Dim optZArt As New OpstRadioButton
    Dim optZOrged As New OpstRadioButton
    Dim grboxGrpBy As New GroupBox

    Dim lblDijagram As New Label
    Dim chDijagram As New OpstCheckBox

    Dim lblSpored As New Label
    Private WithEvents optSpored As New OpstRadioButton
    Dim lblMesecen As New Label
    Private WithEvents optMesecen As New OpstRadioButton
    Dim lblPoPod5 As New Label
    Private WithEvents optPoPod5 As New OpstRadioButton
    Dim lblPoGrad As New Label
    Private WithEvents optPoGrad As New OpstRadioButton
    Dim lblSporGrupi As New Label
    Private WithEvents optSporGrupi As New OpstRadioButton

    Dim lblSifZa As New Label, lblImeSifZa As New Label
    Private WithEvents txtSifZa As New StrTextBox(1, "21", False, GreskaProv)

    Dim lblKontraKomint As New Label
    Dim chKontraKomint As New OpstCheckBox

    Dim grboxPodArt As New GroupBox
    Dim grboxPodKom As New GroupBox

#Region " Windows Form Designer generated code "
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
#End Region

End Class
