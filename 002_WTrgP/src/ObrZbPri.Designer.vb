Partial Class ObrZbPri

    Private lblSifKupOd As New Label
    Private lblImeSifKupOd As New Label
    Private WithEvents txtSifKupOd As New TugaSifra("Komint", 6, lblImeSifKupOd, Nothing)
    Private lblSifKupDo As New Label
    Private lblImeSifKupDo As New Label
    Private WithEvents txtSifKupDo As New TugaSifra("Komint", 6, lblImeSifKupDo, Nothing)
    Private lblDatum As New Label
    Private lblDatOd As New Label
    Private txtDatum As New DatumTextBox
    Private txtDatOd As New DatumTextBox
    Private lblKDrugo1 As New Label
    Private lblImeKDrugo1 As New Label
    Private WithEvents txtKDrugo1 As New TugaSifra("KDrugo1", 6, lblImeKDrugo1, Nothing)
    Private WithEvents btnPrik As New Button
    Private WithEvents btnOslobodi As New Button
    Private lblSifOE As New Label
    Private lblImeOE As New Label
    Private lblSifDok As New Label
    Private lblImeDok As New Label
    Private lblBrDok As New Label
    Private lblInformacii As New Label

    Private WithEvents txtSifOE As New TugaSifra("OrgEd", lblImeOE, Nothing, True)
    Private WithEvents txtSifDok As New TugaSifra("TipDok", lblImeDok, Nothing, True)
    Private WithEvents txtBrDok As New OpstTextBox

    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If (Not (components) Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
    End Sub

End Class
