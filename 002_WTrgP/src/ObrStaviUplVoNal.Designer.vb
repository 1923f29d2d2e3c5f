Partial Class ObrStaviUplVoNal
    Inherits ObrOpst

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblSifOe As New System.Windows.Forms.Label
    Private lblSifGOe As New Label
    Private lblImeOrg As New Label
    Private lblImeGOrg As New Label
    Private lblDatumOd As New Label
    Private lblDatumDo As New Label
    Private lblSifDok As New Label
    Private lblImeDok As New Label
    Private lblVoBlag As New Label
    Private lblSifNal As New Label
    Private lblImeNal As New Label
    Private lblBrNal As New Label
    Private lblOdBrNal As New Label

    Private WithEvents txtSifDok As New TugaSifra("TipDok", 3, lblImeDok, GreskaProv)
    Private WithEvents txtSifOE As New TugaSifra("OrgEd", 3, lblImeOrg, GreskaProv, True)
    Private WithEvents txtSifGOe As New TugaSifra("GrOrg", 6, lblImeGOrg, True, Nothing, True)
    Private WithEvents txtSifNal As New TugaSifra("TipNal", 3, lblImeNal, GreskaProv)
    Private WithEvents txtDatumOd As New DatumTextBox
    Private WithEvents txtDatumDo As New DatumTextBox
    Private WithEvents txtBrNal As New NumTextBox
    Dim WithEvents txtOdBrNal As New NumTextBox
    Private WithEvents chVoBlag As New OpstCheckBox
    Private WithEvents cmdRaspr As New Button
    Private grboxOsn As New GroupBox
    Private grboxEkst As New GroupBox
    Private WithEvents txtPlus As New OpstTextBox
    Private txtOeDok As New OpstTextBox
    Private txtTipDok As New OpstTextBox
    Private txtBrDok As New OpstTextBox
    Private txtDatum As New OpstTextDatum
    Private txtIznos As New NumTextBox("+0")
    Private txtSifKup As New OpstTextBox
    Private txtImeKup As New OpstTextBox
    Private txtSifNalDok As New OpstTextBox
    Private txtBrNalDok As New OpstTextBox
    Private txtAnID As New OpstTextBox
    Private txtKonto As New OpstTextBox
    Private txtSifraDiv As New OpstTextBox

    Private pnlDodPod As New GroupBox
    Private pnlStavki As New Panel
    Private lblVkupno As New Label
    Private lblVkIznos As New Label

    Private WithEvents MojList As NasLstEd

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

End Class
