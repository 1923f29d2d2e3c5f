Partial Public Class PodgCeniPoGOE
    Inherits WTrgP.PodgOpst

    Private GreskaProv As New ErrorProvider
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True)
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, True)
    Private lblPodr As New Label
    Private WithEvents lstPodr As New OpstListBox
    Private lblArt As New Label


    Private lblImeArt As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt)
    Private lblArtDo As New Label
    Private lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo)
    Private lblKom As New Label
    Private lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom)

    Private lblGr As New Label
    Private lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr)
    Private lblPodg As New Label
    Private lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg)
    Private lblLok As New Label
    Private WithEvents txtLok As New OpstTextBox


    Private grboxSelect As New GroupBox
    Private grboxKoiArt As New GroupBox
    Private grboxCekiraj As New GroupBox

    Private lblImeTar As New Label
    Private lblTar As New Label
    Private WithEvents txtTar As New TugaSifra("Tarifi", 3, lblImeTar, Nothing, True)
    Private lblBrands As New Label
    Private lblImeBrand As New Label
    Private WithEvents txtBrandOd As New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)
    Private lblSifZbiren As New Label
    Private lblImeSifZbiren As New Label
    Private WithEvents txtSifZbiren As New TugaSifra("DrgPodel1", 4, lblImeSifZbiren, Nothing, True)

    Private lblMarza As New Label
    Private WithEvents txtMarzaOd As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtMarzaDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblMarzaN As New Label
    Private WithEvents txtMarzaNOd As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtMarzaNDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents optCenGOrgEd As New OpstRadioButton
    Private WithEvents optSkraten As New OpstRadioButton
    Private WithEvents optCenNabCeni As New OpstRadioButton
    Private WithEvents optCenSiteGOrgEd As New OpstRadioButton
    Private WithEvents optRazlCeniLanvenexCenGrOrg As New OpstRadioButton

    Private lblMag As New Label
    Private WithEvents chMag As New OpstCheckBox
    Private lblFiksna As New Label
    Private WithEvents chFiksna As New OpstCheckBox
    Private lblPrikPoslDob As New Label
    Private WithEvents chPrikPoslDob As New OpstCheckBox
    Private lblPoslNab As New Label
    Private WithEvents chPoslNab As New OpstCheckBox
    Private lblRazl As New Label
    Private chRazl As New OpstCheckBox
    Private lblDatum As New Label
    Private txtDatum As DatumTextBox

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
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
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

End Class
