Partial Class PodgCenSoZal
    Private GreskaProv As New ErrorProvider
    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private lblOrgEd As Label = New Label()
    Private lblImeOrgEd As Label = New Label()
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private lblGOrgEd As Label = New Label()
    Private lblGImeOrgEd As Label = New Label()
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblLstOE As Label = New Label()
    Private WithEvents lstOrgEd As New OpstChkListBox
    Private lblPodr As Label = New Label()
    Private WithEvents lstPodr As New OpstListBox
    Private WithEvents optSite As New OpstRadioButton
    Private WithEvents optNeNula As New OpstRadioButton
    Private WithEvents optPoz As New OpstRadioButton
    Private WithEvents optNeg As New OpstRadioButton
    Private WithEvents optNula As New OpstRadioButton
    Private lblArtOd As Label = New Label()
    Private lblImeArtOd As Label = New Label()
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArtOd, Nothing)
    Private lblArtDo As Label = New Label()
    Private lblImeArtdo As Label = New Label()
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtdo, Nothing)
    Private lblKom As Label = New Label()
    Private lblImeKom As Label = New Label()
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)
    Private lblGr As Label = New Label()
    Private lblImeGr As Label = New Label()
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg As Label = New Label()
    Private lblImePodg As Label = New Label()
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private lblLok As Label = New Label()
    Private WithEvents txtLok As New OpstTextBox
    Private lblDanok As Label = New Label()
    Private chDanok As New OpstCheckBox
    Private lblNaDatum As Label = New Label()
    Private WithEvents chNaDatum As New OpstCheckBox
    Private lblDatum As Label = New Label()
    Private WithEvents txtDatum As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private grboxSelect As New GroupBox
    Private grboxKoiArt As New GroupBox
    Private grboxKojaCena As New GroupBox
    Private lblBrands As Label = New Label()
    Private lblImeBrand As Label = New Label()
    Private WithEvents txtBrandOd As New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)
    Private lblSifZbiren As Label = New Label()
    Private lblImeSifZbiren As Label = New Label()
    Private WithEvents txtSifZbiren As New TugaSifra("DrgPodel1", 4, lblImeSifZbiren, Nothing, True)
    Private lblImeDr1 As Label = New Label()
    Private lblImeDr2 As Label = New Label()
    Private lblImeDr3 As Label = New Label()
    Private lblImeDr4 As Label = New Label()
    Private lblImeDr5 As Label = New Label()
    Private lblDr1 As Label = New Label()
    Private lblDr2 As Label = New Label()
    Private lblDr3 As Label = New Label()
    Private lblDr4 As Label = New Label()
    Private lblDr5 As Label = New Label()
    Private WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Private WithEvents txtDrugo2 As New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Private WithEvents txtDrugo3 As New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Private WithEvents txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Private WithEvents txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
    Private lblChLok As Label = New Label()
    Private WithEvents chLok As New OpstCheckBox
    Private WithEvents optNe As New OpstRadioButton
    Private WithEvents optPodg As New OpstRadioButton
    Private WithEvents optGr As New OpstRadioButton
    Private grboxOpt As New GroupBox
    Private WithEvents rbCenaNsl1 As New OpstCheckBox
    Private WithEvents rbCenaNsl2 As New OpstCheckBox

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"
    End Sub
End Class
