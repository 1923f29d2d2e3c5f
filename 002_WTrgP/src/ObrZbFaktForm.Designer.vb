Partial Class ObrZbFaktForm

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Private GreskaProv As New ErrorProvider
    Private lblSifGOe As New Label, lblSifDok As New Label
    Private lblDatumOd As New Label, lblDatumDo As New Label, lblDatFakt As New Label
    Private lblIzberi As New Label, lblImeGOrg As New Label, lblImeDok As New Label
    Private WithEvents txtSifGOe As New WTrgP.TugaSifra("GrOrg", 6, lblImeGOrg, True)
    Private WithEvents txtSifDok As New TugaSifra("TipDok", 3, lblImeDok, GreskaProv)
    Private WithEvents txtDatumOd As New DatumTextBox
    Private WithEvents txtDatumDo As New DatumTextBox
    Private WithEvents txtDatFakt As New DatumTextBox
    Private WithEvents cmdRaspr As New Button
    Private WithEvents cmdSite As New System.Windows.Forms.Button
    Private WithEvents cmdNiedno As New System.Windows.Forms.Button
    Private grboxOsn As New GroupBox
    Private grboxEkst As New GroupBox
    Public WithEvents txtPlus As New OpstTextBox
    Private txtOeDokBroj As New OpstTextBox
    Private txtDatum As New OpstTextDatum
    Private WithEvents txtIznos As New NumTextBox
    Private WithEvents txtDanok1 As New NumTextBox
    Private WithEvents txtDanok2 As New NumTextBox
    Private txtSifKup As New OpstTextBox
    Private txtSifObj As New OpstTextBox
    Private txtImeKup As New OpstTextBox
    Private txtImeGrad As New OpstTextBox
    Private txtPatnik As New OpstTextBox
    Private txtRok As New NumTextBox
    Private txtKasa As New NumTextBox
    Private txtKojaSmetka As New OpstTextBox
    Private txtSpecFormaPec As New OpstTextBox
    Private txtOe As New OpstTextBox
    Private txtDok As New OpstTextBox
    Private txtBroj As New OpstTextBox
    Private txtDokrID As New OpstTextBox
    Private txtLokaciiNar As New OpstTextBox
    Private txtOeNarBroj As New OpstTextBox
    Private txtIspratnica As New OpstTextBox
    Private pnlStavki As New Panel
    Private WithEvents MojList As NasLstEd

End Class
