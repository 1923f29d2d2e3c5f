Partial Public Class ObrDistributeriZC
    Inherits WTrgP.ObrOpst

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private WithEvents cmdPrik As New System.Windows.Forms.Button
    Private WithEvents cmdPregl As New System.Windows.Forms.Button
    Private lblPom As New System.Windows.Forms.Label
    Private lblOrgEd As New System.Windows.Forms.Label
    Private lblImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv, True)
    Private lblGOrgEd As New System.Windows.Forms.Label
    Private lblGImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblPatnik As New System.Windows.Forms.Label
    Private lblImePat As New System.Windows.Forms.Label
    Private WithEvents txtPat As New TugaSifra("Patnici", 4, lblImePat, Nothing, True)
    Private lblGrPat As New System.Windows.Forms.Label
    Private lblImeGrPat As New System.Windows.Forms.Label
    Private WithEvents txtGrPat As New TugaSifra("GrPat", 6, lblImeGrPat, True, Nothing)
    Private lblDatum As New System.Windows.Forms.Label
    Private WithEvents txtDatum As New DatumTextBox
    Private WithEvents txtSifraPat As New OpstTextBox
    Private WithEvents txtImePat As New OpstTextBox
    Private WithEvents txtZadolzenie As New NumTextBox(NumTextBox.FormatirackiOpcii.Defaultot)
    Private WithEvents txtVratenoVoMag As New NumTextBox(NumTextBox.FormatirackiOpcii.Defaultot)
    Private WithEvents txtProdFra As New NumTextBox(NumTextBox.FormatirackiOpcii.Defaultot)
    Private WithEvents txtProdGotovo As New NumTextBox(NumTextBox.FormatirackiOpcii.Defaultot)
    Private WithEvents txtZZ As New OpstTextBox
    Private chStavki As New OpstCheckBox
    Private lblStavki As New System.Windows.Forms.Label

    Private WithEvents lstStavki As NasLstEd

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        'CODEGEN: This method call is required by the Windows Form Designer
        'Do not modify it using the code editor.
    End Sub

End Class
