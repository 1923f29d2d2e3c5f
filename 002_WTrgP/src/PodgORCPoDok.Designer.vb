Partial Public Class PodgORCPoDok
    Inherits PodgOpst

    Private GreskaProv As New ErrorProvider
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblTipDok As New Label
    Private lblImeTipDok As New Label
    Private WithEvents txtTipDok As New TugaSifra("TipDok", 6, lblImeTipDok, Nothing)
    Private lblTipNal As New Label
    Private lblImeTipNal As New Label
    Private WithEvents txtTipNal As New TugaSifra("TipNal", 6, lblImeTipNal, Nothing)
    Private lblBrNalOd As New Label
    Private lblBrNalDo As New Label
    Private WithEvents txtBrNalOd As New OpstTextBox
    Private WithEvents txtBrNalDo As New OpstTextBox
    Private lblDatNalOd As New Label
    Private lblDatNalDo As New Label
    Private WithEvents txtDatNalOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatNalDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite1 As New OpstCheckBox
    Private lblBrDok As New Label
    Private WithEvents txtBrDokOd As New OpstTextBox
    Private WithEvents txtBrDokDo As New OpstTextBox
    Private lblKomint As New Label
    Private lblImeKomint As New Label
    Private WithEvents txtKomint As New TugaSifra("Komint", 6, lblImeKomint, Nothing)
    Private lblch As New Label
    Private lblch1 As New Label

    Private optArtikli As New OpstRadioButton
    Private optDokum As New OpstRadioButton
    Private optSumarno As New OpstRadioButton
    Private optCeni As New OpstRadioButton

    Private grboxPodr As New GroupBox
    Private grboxSelect As New GroupBox
    Private grboxOpcii As New GroupBox
    Private grboxDesnoDrugo As New GroupBox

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

        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub
End Class
