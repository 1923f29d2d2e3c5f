Partial Class PodgCenArtKomPer
    Inherits PodgOpst

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Dim GreskaProv As New ErrorProvider
    Dim lblOd, lblDo, lblCh As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim lblArt, lblImeArt As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Dim lblArtDo, lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Dim lblKom, lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)
    Dim lblKup, lblImeKup As New Label
    Private WithEvents txtSifKup As New TugaSifra("Komint", 6, lblImeKup, Nothing)
    Dim lblGr, lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Dim lblPodg, lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Dim lblBrands, lblImeBrand As New Label
    Private WithEvents txtBrandOd As New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)
    Dim lblPodr As New Label
    Private WithEvents lstPodr As New OpstListBox
    Dim lblVlIz, lblOpisVlIz As New Label
    Private WithEvents txtVlIz As New StrTextBox(1, "IV", False, GreskaProv)
    Dim lblImeDr1, lblImeDr2, lblImeDr3, lblImeDr4, lblImeDr5 As New Label
    Dim lblDr1, lblDr2, lblDr3, lblDr4, lblDr5 As New Label
    Private WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Private WithEvents txtDrugo2 As New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Private WithEvents txtDrugo3 As New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Private WithEvents txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Private WithEvents txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
    Dim grboxPod As New GroupBox
    Dim lblChAPod1 As New Label
    Private WithEvents chAPod1 As New OpstCheckBox
    Dim lblChAPod2 As New Label
    Private WithEvents chAPod2 As New OpstCheckBox
    Dim lblChAPod3 As New Label
    Private WithEvents chAPod3 As New OpstCheckBox
    Dim lblChAPod4 As New Label
    Private WithEvents chAPod4 As New OpstCheckBox
    Dim lblChAPod5 As New Label
    Private WithEvents chAPod5 As New OpstCheckBox

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' NOTE:  The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

End Class
