Partial Class ObrPovtKniz

    Private GreskaProv As New ErrorProvider
    Private grboxOsn As New GroupBox
    Private WithEvents cmdPrik As New System.Windows.Forms.Button
    Private txtPorEdenDok As New OpstTextBox

    Private lblDatOd, lblDatDo, lbl1 As New Label
    Private txtDatOd, txtDatDo As New DatumTextBox

    Private lblOrgEd, lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv, True)
    Private lblSifNal, lblImeNal As New Label
    Private txtSifNal As New TugaSifra("TipNal", 3, lblImeNal, Nothing)
    Private lblBrNalOd, lblBrNalDo As New Label
    Private WithEvents txtBrNalOd As New NumTextBox("0+")
    Private WithEvents txtBrNalDo As New NumTextBox("0+")
    Private txtPrSifNal, txtPrBrNal As New OpstTextBox
    Private WithEvents txtPrDatNal As New OpstTextDatum

    Private lblTipDok As New System.Windows.Forms.Label
    Private lblImeTipDok As New System.Windows.Forms.Label
    Private txtTipDok As New TugaSifra("TipDok", 3, lblImeTipDok, Nothing)

    Private WithEvents lstStavki As NasLstEd

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

End Class
