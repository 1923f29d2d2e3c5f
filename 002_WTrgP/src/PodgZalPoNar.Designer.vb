Partial Class PodgZalPoNar
    Inherits PodgOpst

    Private components As System.ComponentModel.IContainer

    Private WithEvents txtGrNar As TugaSifra
    Private WithEvents txtOrgEdZal As TugaSifra
    Private WithEvents txtGOrgEd As TugaSifra
    Private WithEvents chPrikIskl As OpstCheckBox
    Private WithEvents txtDatum As DatumTextBox
    Private WithEvents optNeg As OpstRadioButton
    Private WithEvents chRazbij As OpstCheckBox
    Private WithEvents txtSifZbiren As TugaSifra
    Private WithEvents txtArtOd As TugaSifra
    Private WithEvents optPoz As OpstRadioButton
    Private WithEvents optSite As OpstRadioButton
    Private WithEvents lstPodr As OpstListBox
    Private WithEvents txtLok As OpstTextBox
    Private WithEvents txtPodg As TugaSifra
    Private WithEvents txtGr As TugaSifra
    Private WithEvents txtBrandOd As TugaSifra
    Private WithEvents txtKom As TugaSifra
    Private WithEvents chNaDatum As OpstCheckBox
    Private WithEvents rbCenaSpe As OpstRadioButton
    Private WithEvents optNeNula As OpstRadioButton
    Private WithEvents txtTar As TugaSifra
    Private WithEvents optNula As OpstRadioButton
    Private WithEvents txtOrgEd As TugaSifra
    Private WithEvents txtArtDo As TugaSifra
    Private WithEvents chLok As OpstCheckBox

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private lblGrNar As New Label
    Private lblImeGrNar As New Label
    Private lblPodr As New Label
    Private lblArt As New Label
    Private lblImeArt As New Label
    Private lblArtDo As New Label
    Private lblImeArtDo As New Label
    Private lblKom As New Label
    Private lblImeKom As New Label
    Private lblGr As New Label
    Private lblImeGr As New Label
    Private lblPodg As New Label
    Private lblImePodg As New Label
    Private lblLok As New Label
    Private lblRazbij As New Label
    Private grboxSelect As New GroupBox
    Private grboxKoiArt As New GroupBox
    Private grboxOrgEd As New GroupBox
    Private lblImeTar As New Label
    Private lblTar As New Label
    Private lblBrands As New Label
    Private lblImeBrand As New Label
    Private lblSifZbiren As New Label
    Private lblImeSifZbiren As New Label
    Private lblChLok As New Label
    Private lblNaDatum As New Label
    Private lblDatum As New Label
    Private lblPrikIskl As New Label
    Private lblOrgEdZal As New Label
    Private lblImeOrgEdZal As New Label

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not (components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'InitializeForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub
End Class
