Partial Class PodgProdArt
    Inherits PodgOpst

    Private GreskaProv As New ErrorProvider()
    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPodelba As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblch As New Label
    Private lblArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblArtDo As New Label
    Private lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private lblAmbOd As New Label
    Private lblImeAmbOd As New Label
    Private WithEvents txtAmbOd As New TugaSifra("KatAmb", 6, lblImeAmbOd, Nothing)
    Private lblAmbDo As New Label
    Private lblImeAmbDo As New Label
    Private WithEvents txtAmbDo As New TugaSifra("KatAmb", 6, lblImeAmbDo, Nothing)
    Private lblPodr As New Label
    Private WithEvents lstPodr As New OpstListBox
    Private lblKom As New Label
    Private lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)
    Private lblGr As New Label
    Private lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg As New Label
    Private lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private lblLok As New Label
    Private WithEvents txtLok As New OpstTextBox
    Private grboxArt As New GroupBox
    Private lblTipDokProd As New Label
    Private lstTipDokProd As New OpstChkListBox
    Private lblSoStavki As New Label
    Private WithEvents chSoStavki As New OpstCheckBox
    Private lblPod1 As New Label
    Private lblImePod1 As New Label
    Private WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
    Private lblPod2 As New Label
    Private lblImePod2 As New Label
    Private WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)
    Private lblPod3 As New Label
    Private lblImePod3 As New Label
    Private WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)
    Private lblPod4 As New Label
    Private lblImePod4 As New Label
    Private WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)
    Private lblPod5 As New Label
    Private lblImePod5 As New Label
    Private WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)
    Private lblPod6 As New Label
    Private lblImePod6 As New Label
    Private WithEvents txtPod6 As New TugaSifra("KDrugo6", 4, lblImePod6, Nothing, True)
    Private lblPod7 As New Label
    Private lblImePod7 As New Label
    Private WithEvents txtPod7 As New TugaSifra("KDrugo7", 4, lblImePod7, Nothing, True)
    Private lblImeDr1 As New Label
    Private lblImeDr2 As New Label
    Private lblImeDr3 As New Label
    Private lblImeDr4 As New Label
    Private lblImeDr5 As New Label
    Private lblImeDr6 As New Label
    Private lblImeDr7 As New Label
    Private lblDr1 As New Label
    Private lblDr2 As New Label
    Private lblDr3 As New Label
    Private lblDr4 As New Label
    Private lblDr5 As New Label
    Private lblDr6 As New Label
    Private lblDr7 As New Label
    Private WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Private WithEvents txtDrugo2 As New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Private WithEvents txtDrugo3 As New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Private WithEvents txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Private WithEvents txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
    Private WithEvents txtDrugo6 As New TugaSifra("Drugo6", 4, lblImeDr6, GreskaProv, True)
    Private WithEvents txtDrugo7 As New TugaSifra("Drugo7", 4, lblImeDr7, GreskaProv, True)
    Private lblGradovi As New Label
    Private lstGradovi As New OpstChkListBox
    Private lblReg As New Label
    Private lstReg As New OpstChkListBox
    Private lblBrand As New Label
    Private lblImeBrand As New Label
    Private WithEvents txtBrand As New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)
    Private lblZBrand As New Label
    Private lblImeZBrand As New Label
    Private WithEvents txtZBrand As New TugaSifra("DrgPodel1", 4, lblImeZBrand, Nothing, True)
    Private lblPatnik As New Label
    Private lblImePat As New Label
    Private WithEvents txtPat As New TugaSifra("Patnici", 4, lblImePat, Nothing, True)
    Private lblIstTek As New Label
    Private lblOpisIstTek As New Label
    Private WithEvents txtIstTek As New StrTextBox(1, "TI", False, GreskaProv)
    Private lblTipKup As New Label
    Private lblImeKup As New Label
    Private WithEvents txtTipKup As New TugaSifra("Gtipkup", 11, lblImeKup, True, Nothing)
    Private lblSifraTip As New Label
    Private lblImeSifraTip As New Label
    Private WithEvents txtSifraTip As New TugaSifra("TipKomint", 3, lblImeSifraTip, True, Nothing)
    Private lblNivo As New Label
    Private lblImeNivo As New Label
    Private WithEvents txtNivo As New TugaSifra("Nivo", 2, lblImeNivo, True, Nothing)
    Private lblSofOe As New Label
    Private lblImeSofOe As New Label
    Private WithEvents txtSofOe As New TugaSifra("GrOrg", 6, lblImeSofOe, True, Nothing)
    Private lblMagOe As New Label
    Private lblImeMagOe As New Label
    Private WithEvents txtmagOe As New TugaSifra("GrOrg", 6, lblImeMagOe, True, Nothing)
    Private optKolic As New OpstRadioButton
    Private optPakuv As New OpstRadioButton
    Private optHL As New OpstRadioButton
    Private WithEvents chZbiren As New OpstCheckBox
    Private grboxOpt As New GroupBox
    Private optGotPoDok As New OpstRadioButton
    Private optGotPoPresm As New OpstRadioButton
    Private grboxGot As New GroupBox
    Private optZBT As New OpstRadioButton
    Private optZTB As New OpstRadioButton
    Private grboxGrpBy As New GroupBox
    Private optProd As New OpstRadioButton
    Private optZameneti As New OpstRadioButton
    Private grboxOptZam As New GroupBox
    Private grboxPodArt As New GroupBox
    Private grboxPodKom As New GroupBox
    Private grboxKom As New GroupBox
    Private lblSamoArtPriem As New Label
    Private WithEvents chSamoArtSoPriem As New OpstCheckBox
    Private lblDajTezAmb As Label
    Private WithEvents chDajTezAmb As OpstCheckBox
    Private lblSifNal As Label
    Private lblImeNal As Label
    Private WithEvents txtSifNal As TugaSifra
    Private lblBrNalOd As Label
    Private WithEvents txtBrNalOd As NumTextBox
    Private lblPrikPren As Label
    Private WithEvents chPrikPren As OpstCheckBox
    Private lblPoArt As Label
    Private WithEvents chPoArt As OpstCheckBox
    Private lblPodg1 As Label
    Private WithEvents lstPodg As OpstChkListBox
    Private lblGrupa1 As Label
    Private WithEvents lstGrupa As OpstChkListBox
    Private lblPrevoznik As Label
    Private lblImePrev As Label
    Private WithEvents txtPrev As TugaSifra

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

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
End Class
