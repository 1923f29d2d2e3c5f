Partial Class PodgAnalPoRabNal
    Inherits PodgOpst

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'PodgAnalPoRabNal
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgPvoPoRabNal"

    End Sub

    Dim lblOrgEd As New Label
    Dim lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)

    Dim lblOrgEdPvo As New Label
    Dim lblImeOrgEdPvo As New Label
    Private WithEvents txtOrgEdPvo As New TugaSifra("OrgEd", 6, lblImeOrgEdPvo, Nothing)

    Dim lblTipDok As New Label
    Dim lblImeTipDok As New Label
    Private WithEvents txtTipDok As New TugaSifra("TipDok", 6, lblImeTipDok, Nothing)

    Dim lblTipDokTros As New Label
    Dim lblImeTipDokTros As New Label
    Private WithEvents txtTipDokTros As New TugaSifra("TipDok", 6, lblImeTipDokTros, Nothing)

    Dim lblTipDokTros2 As New Label
    Dim lblImeTipDokTros2 As New Label
    Private WithEvents txtTipDokTros2 As New TugaSifra("TipDok", 6, lblImeTipDokTros2, Nothing)

    Dim lblTDPvo2 As New Label
    Dim lblImeTDPvo2 As New Label
    Private WithEvents txtTDPvo2 As New TugaSifra("TipDok", 6, lblImeTDPvo2, Nothing)

    Dim lblOd As New Label
    Dim lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Dim chKg As New OpstCheckBox
    Dim lblKg As New Label

    Dim lblBrDok As New Label
    Private WithEvents txtBrDok As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtBrDokDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)

    Dim grboxOpt As New GroupBox
    Dim grpKg As New GroupBox

    Dim lblTipDokNab As New Label
    Private WithEvents lstTipDokNab As New OpstChkListBox
    Dim lblTipDokProd As New Label
    Private WithEvents lstTipDokProd As New OpstChkListBox

    Dim grboxLev As New GroupBox 'VISINA
    Dim grboxOrg As New GroupBox
    Dim lblPoDatumRabNal As New Label
    Private WithEvents chPoDatumRabNal As New OpstCheckBox
    Dim lblPoDatumDok As New Label
    Private WithEvents chPoDatumDok As New OpstCheckBox
    Dim lblSifArt As New Label, lblImeArt As New Label
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Dim lblPodg As New Label, lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Dim lblGr As New Label, lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)

End Class
