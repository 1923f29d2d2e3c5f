Partial Class PodgKomercijalisti
    Inherits WTrgP.PodgOpst

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabVtor As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPodelba As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPodelbaArt As New OpstEdenTabPage("", TipoviEkrani.Podg)

    Private lblOrgEd As New System.Windows.Forms.Label
    Private lblImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd)
    Private lblGOrgEd As New System.Windows.Forms.Label
    Private lblGImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True)
    Private lblLstOE As New System.Windows.Forms.Label
    Private WithEvents lstOrgEd As New OpstChkListBox()
    Private lblOrgEd1 As New System.Windows.Forms.Label
    Private lblImeOrgEd1 As New System.Windows.Forms.Label
    Private WithEvents txtOrgEd1 As New TugaSifra("OrgEd", 6, lblImeOrgEd1)
    Private lblOrgEd2 As New System.Windows.Forms.Label
    Private lblImeOrgEd2 As New System.Windows.Forms.Label
    Private WithEvents txtOrgEd2 As New TugaSifra("OrgEd", 6, lblImeOrgEd2)
    Private lblOrgEd3 As New System.Windows.Forms.Label
    Private lblImeOrgEd3 As New System.Windows.Forms.Label
    Private WithEvents txtOrgEd3 As New TugaSifra("OrgEd", 6, lblImeOrgEd3)
    Private lblOd As New System.Windows.Forms.Label
    Private lblDo As New System.Windows.Forms.Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblch As New System.Windows.Forms.Label
    Private lblProdOd As New System.Windows.Forms.Label
    Private WithEvents txtProdOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtProdDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblTipKup As New System.Windows.Forms.Label
    Private lblImeKup As New System.Windows.Forms.Label
    Private WithEvents txtTipKup As New TugaSifra("Gtipkup", 11, lblImeKup, True)
    Private lblTipKup1 As New System.Windows.Forms.Label
    Private WithEvents lstTipKup As New OpstChkListBox()
    Private optKup As New OpstRadioButton
    Private optObj As New OpstRadioButton
    Private lblKupObj As New System.Windows.Forms.Label
    Private lblPodr As New System.Windows.Forms.Label
    Private WithEvents lstPodr As New OpstListBox()
    Private lblArt As New System.Windows.Forms.Label
    Private lblImeArt As New System.Windows.Forms.Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt)
    Private lblArtDo As New System.Windows.Forms.Label
    Private lblImeArtDo As New System.Windows.Forms.Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo)
    Private lblKom As New System.Windows.Forms.Label
    Private lblImeKom As New System.Windows.Forms.Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom)
    Private lblGr As New System.Windows.Forms.Label
    Private lblImeGr As New System.Windows.Forms.Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr)
    Private lblPodg As New System.Windows.Forms.Label
    Private lblImePodg As New System.Windows.Forms.Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg)
    Private lblLok As New System.Windows.Forms.Label
    Private WithEvents txtLok As New OpstTextBox()
    Private lblSifra As New System.Windows.Forms.Label
    Private lblImeSifra As New System.Windows.Forms.Label
    Private lblImeSifraOd As New System.Windows.Forms.Label
    Private WithEvents txtSifraOd As New TugaSifra("Komint", 6, lblImeSifraOd)
    Private WithEvents txtSifraDo As New TugaSifra("Komint", 6, lblImeSifra)
    Private lblBrands As New System.Windows.Forms.Label
    Private lblImeBrand As New System.Windows.Forms.Label
    Private WithEvents txtBrandOd As New TugaSifra("DrgPodel", 4, lblImeBrand, , True)
    Private lblRazbij As New System.Windows.Forms.Label
    Private chRazbij As New OpstCheckBox
    Private lblArtSoProm As New System.Windows.Forms.Label
    Private chArtSoProm As New OpstCheckBox
    Private lblSifZbiren As New System.Windows.Forms.Label
    Private lblImeSifZbiren As New System.Windows.Forms.Label
    Private WithEvents txtSifZbiren As New TugaSifra("DrgPodel1", 4, lblImeSifZbiren, , True)
    Private lblPod1 As New System.Windows.Forms.Label
    Private lblImePod1 As New System.Windows.Forms.Label
    Private WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, , True)
    Private lblPod2 As New System.Windows.Forms.Label
    Private lblImePod2 As New System.Windows.Forms.Label
    Private WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, , True)
    Private lblPod3 As New System.Windows.Forms.Label
    Private lblImePod3 As New System.Windows.Forms.Label
    Private WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, lblImePod3, , True)
    Private lblPod4 As New System.Windows.Forms.Label
    Private lblImePod4 As New System.Windows.Forms.Label
    Private WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, lblImePod4, , True)
    Private lblPod5 As New System.Windows.Forms.Label
    Private lblImePod5 As New System.Windows.Forms.Label
    Private WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, lblImePod5, , True)
    Private lblSifraTip As New System.Windows.Forms.Label
    Private lblImeSifraTip As New System.Windows.Forms.Label
    Private WithEvents txtSifraTip As New TugaSifra("TipKomint", 3, lblImeSifraTip, True)
    Private lblReg As New System.Windows.Forms.Label
    Private lstReg As New OpstChkListBox()
    Private WithEvents optPoNisto As New OpstRadioButton
    Private WithEvents optPoKomint As New OpstRadioButton
    Private WithEvents optPoBrand As New OpstRadioButton
    Private WithEvents optPoGrupa As New OpstRadioButton
    Private WithEvents optPoPodgrupa As New OpstRadioButton
    Private grboxOpt As New System.Windows.Forms.GroupBox
    Private grboxBaza2 As New System.Windows.Forms.GroupBox
    Private WithEvents optStandard As New OpstRadioButton
    Private WithEvents optKratok As New OpstRadioButton
    Private WithEvents optOdjava As New OpstRadioButton
    Private WithEvents optPrikDobav As New OpstRadioButton
    Private grboxOpt2 As New System.Windows.Forms.GroupBox
    Private lblPrikIskl As New System.Windows.Forms.Label
    Private WithEvents chPrikIskl As New OpstCheckBox
    Private lblPrikOptZal As New System.Windows.Forms.Label
    Private WithEvents chPrikOptZal As New OpstCheckBox
    Private lblDivizija As New System.Windows.Forms.Label
    Private lblImeDivizija As New System.Windows.Forms.Label
    Private WithEvents txtDivizija As New TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)

    Private grboxSelect As New System.Windows.Forms.GroupBox
    Private grboxKupObj As New System.Windows.Forms.GroupBox
    Private grboxKoiCeni As New System.Windows.Forms.GroupBox
    Private grboxTekZal As New System.Windows.Forms.GroupBox
    Private grboxDesno As New System.Windows.Forms.GroupBox
    Private grboxLevo As New System.Windows.Forms.GroupBox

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
    Private WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, , True)
    Private WithEvents txtDrugo2 As New TugaSifra("Drugo2", 4, lblImeDr2, , True)
    Private WithEvents txtDrugo3 As New TugaSifra("Drugo3", 4, lblImeDr3, , True)
    Private WithEvents txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, , True)
    Private WithEvents txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, , True)
    Private WithEvents txtDrugo6 As New TugaSifra("Drugo6", 4, lblImeDr6, , True)
    Private WithEvents txtDrugo7 As New TugaSifra("Drugo7", 4, lblImeDr7, , True)

    Private lblParalBaza As New System.Windows.Forms.Label
    Private WithEvents txtParalBaza As New OpstTextBox

    Private lblProdZal As New System.Windows.Forms.Label
    Private WithEvents chkProdZal As New OpstCheckBox
    Private lblSiteArt As New System.Windows.Forms.Label
    Private WithEvents chSiteArt As New OpstCheckBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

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
