Partial Public Class ObrPromCenaNaFiksna

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, Nothing)

    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)

    Private lblSifOeDok As New Label
    Private lblImeOeDok As New Label
    Private lblSifDok As New Label
    Private lblImeDok As New Label
    Private lblBrDok As New Label
    Private WithEvents txtSifOEDok As New TugaSifra("OrgEd", 3, lblImeOeDok, Nothing)
    Private WithEvents txtSifDok As New TugaSifra("TipDok", 3, lblImeDok, Nothing)
    Private WithEvents txtBrDok As New OpstTextBox

    Private lblSifArtOd As New Label
    Private lblImeArtOd As New Label
    Private WithEvents txtSifArtOd As New TugaSifra("KatArt", 6, lblImeArtOd, Nothing)

    Private lblSifArtDo As New Label
    Private lblImeArtDo As New Label
    Private WithEvents txtSifArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)

    Private lblSifPodgr As New Label
    Private lblImePodgr As New Label
    Private WithEvents txtSifPodgr As New TugaSifra("Podgrupi", 6, lblImePodgr, Nothing)

    Private lblSifGr As New Label
    Private lblImeGr As New Label
    Private WithEvents txtSifGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)

    Private lblKto As New Label
    Private lblImeKto As New Label
    Private WithEvents txtKto As New TugaSifra("Komint", 6, lblImeKto, Nothing)

    Private lblNovaCena As New Label
    Private lblCenaOd As New Label
    Private lblCenaDo As New Label
    Private txtNovaCena As New NumTextBox
    Private txtCenaOd As New NumTextBox
    Private txtCenaDo As New NumTextBox

    Private lblDatum As New Label
    Private txtDatum As New DatumTextBox

    Private grboxKojaCena As New GroupBox
    Private WithEvents rbKatal As New OpstRadioButton
    Private WithEvents rbCenaNsl1 As New OpstRadioButton
    Private WithEvents optSite As New OpstRadioButton
    Private WithEvents rbCenaNsl2 As New OpstRadioButton
    Private WithEvents rbCenaNsl3 As New OpstRadioButton
    Private WithEvents rbCenaSpe As New OpstRadioButton

    Private grboxKoiArt As New GroupBox
    Private WithEvents optNeg As New OpstRadioButton
    Private WithEvents optPoz As New OpstRadioButton
    Private WithEvents optNula As New OpstRadioButton
    Private WithEvents optNeNula As New OpstRadioButton

    Private chAkcProd As New OpstCheckBox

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
        components = New System.ComponentModel.Container
    End Sub

End Class
