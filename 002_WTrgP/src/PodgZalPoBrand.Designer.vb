Partial Class PodgZalPoBrand
    Inherits WTrgP.PodgOpst

    Private GreskaProv As New ErrorProvider

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)

    Private lblLstOE As New Label
    Private lstOrgEd As New OpstChkListBox

    Private lblArtOd As New Label
    Private lblImeArtOd As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArtOd)
    Private lblArtDo As New Label
    Private lblImeArtdo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtdo)

    Private lblPodr As New Label
    Private WithEvents lstPodr As New OpstListBox

    Private lblBrand As New Label
    Private lblBrandDo As New Label
    Private lblImeBrand As New Label
    Private lblImeBrand2 As New Label
    Private WithEvents txtBrandOd As New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)
    Private WithEvents txtBrandDo As New TugaSifra("DrgPodel", 4, lblImeBrand2, Nothing, True)

    Private lblKom As New Label
    Private lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom)

    Private lblGr As New Label
    Private lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr)
    Private lblPodg As New Label
    Private lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg)

    Private lblImeDr1 As New Label
    Private lblImeDr2 As New Label
    Private lblImeDr3 As New Label
    Private lblImeDr4 As New Label
    Private lblImeDr5 As New Label
    Private lblDr1 As New Label
    Private lblDr2 As New Label
    Private lblDr3 As New Label
    Private lblDr4 As New Label
    Private lblDr5 As New Label

    Private WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Private WithEvents txtDrugo2 As New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Private WithEvents txtDrugo3 As New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Private WithEvents txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Private WithEvents txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)

    Private lblstavki As New Label
    Private chStavki As New OpstCheckBox
    Private lblDanok As New Label
    Private chDanok As New OpstCheckBox
    Private optSoDDV As New OpstRadioButton
    Private optBezDDV As New OpstRadioButton
    Private optBezRab As New OpstRadioButton
    Private optNPS As New OpstRadioButton
    Private optUl As New OpstRadioButton

    Private lblCeni As New Label
    Private lblNaDatum As New Label
    Private WithEvents chNaDatum As New OpstCheckBox
    Private lblDatum As New Label
    Private WithEvents txtDatum As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblLok As New Label
    Private WithEvents txtLok As New OpstTextBox
    Private lblChLok As New Label
    Private WithEvents chLok As New OpstCheckBox
    Private lblPrikIskl As New Label
    Private WithEvents chPrikIskl As New OpstCheckBox
    Private lblRazbij As New Label
    Private chRazbij As New OpstCheckBox

    Private grboxSelect As New GroupBox
    Private grboxKoiArt As New GroupBox
    Private grboxKoiCeni As New GroupBox
    Private grboxArt As New GroupBox

    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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

End Class
