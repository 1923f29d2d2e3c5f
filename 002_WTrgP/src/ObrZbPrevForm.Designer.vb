Partial Class ObrZbPrevForm

    Private GreskaProv As New ErrorProvider
    Private lblSifraPrev As New Label
    Private lblSifGOe As New Label
    Private lblSifDok As New Label
    Private lblSifDok2 As New Label
    Private lblSifDok3 As New Label
    Private lblSifDok4 As New Label
    Private lblDatumOd As New Label
    Private lblDatumDo As New Label
    Private lblIzberi As New Label
    Private lblImePrev As New Label
    Private lblImeGOrg As New Label
    Private lblImeDok As New Label
    Private lblImeDok2 As New Label
    Private lblImeDok3 As New Label
    Private lblImeDok4 As New Label
    Private WithEvents txtSifraPrev As New TugaSifra("Prevoznik", 6, lblImePrev, GreskaProv)
    Private WithEvents txtSifGOe As New TugaSifra("GrOrg", 6, lblImeGOrg, True, Nothing, False)
    Private WithEvents txtSifDok As New TugaSifra("TipDok", 3, lblImeDok, GreskaProv)
    Private WithEvents txtSifDok2 As New TugaSifra("TipDok", 3, lblImeDok2, GreskaProv)
    Private WithEvents txtSifDok3 As New TugaSifra("TipDok", 3, lblImeDok3, GreskaProv)
    Private WithEvents txtSifDok4 As New TugaSifra("TipDok", 3, lblImeDok4, GreskaProv)
    Private WithEvents txtDatumOd As New DatumTextBox
    Private WithEvents txtDatumDo As New DatumTextBox
    Private WithEvents cmdRaspr As New System.Windows.Forms.Button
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
    Private pnlStavki As New System.Windows.Forms.Panel
    Private lblDatumIspor As New System.Windows.Forms.Label
    Private WithEvents txtDatumIspor As New DatumTextBox
    Private WithEvents MojList As NasLstEd

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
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

#End Region

End Class
