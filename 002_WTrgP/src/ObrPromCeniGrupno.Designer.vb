Partial Class ObrPromCeniGrupno
    Inherits ObrOpst

#Region "Component Designer generated code "

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private GreskaProv As New ErrorProvider
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private grbox2 As New GroupBox
    Private WithEvents cmdPredlozi As New System.Windows.Forms.Button
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, Nothing)
    Private lblSifDok As New Label
    Private lblImeDok As New Label
    Private WithEvents txtSifDok As New TugaSifra("TipDok", 3, lblImeDok, Nothing)
    Private lblBrDok As New Label
    Public WithEvents txtBrDok As New OpstTextBox
    Private lblSifGr As New Label
    Private lblImeGr As New Label
    Private WithEvents txtSifGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblSifPodgr As New Label
    Private lblImePodgr As New Label
    Private WithEvents txtSifPodgr As New TugaSifra("Podgrupi", 6, lblImePodgr, Nothing)
    Private lblDob As New Label
    Private lblImeDob As New Label
    Private WithEvents txtDob As New TugaSifra("Komint", 6, lblImeDob, Nothing)
    Private lblOrgEdProm As New Label
    Private lblImeOrgEdProm As New Label
    Private WithEvents txtOrgEdProm As New TugaSifra("OrgEd", 3, lblImeOrgEdProm, Nothing)
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private txtImaProm As New OpstTextBox
    Private txtPosn As New OpstTextBox
    Private WithEvents txtImeArt As New OpstTextBox
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, txtImeArt, GreskaProv)
    Private WithEvents txtEdMera As New OpstTextBox
    Private WithEvents txtTekCena As New NumTextBox
    Private WithEvents txtTekCenaDDV As New OpstTextBox
    Private WithEvents txtNovaCena As New NumTextBox
    Private WithEvents txtNabCena As New NumTextBox
    Private WithEvents txtProcMarza As New NumTextBox
    Private lblPrazno As New Label
    Private pnlStavki As New Panel
    Private WithEvents MojList As NasLstEd
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
    End Sub
#End Region

End Class
