Partial Public Class PodgKorekcijaZal
    Inherits PodgOpst

    Private GreskaProv As New System.Windows.Forms.ErrorProvider

    ' Windows Form Designer generated code
    Private lblOrgEd As New System.Windows.Forms.Label
    Private lblImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 4, lblImeOrgEd, True, Nothing)
    Private lblNegZal As New System.Windows.Forms.Label
    Private chNegZal As New OpstCheckBox
    Private lblNemaProd As New System.Windows.Forms.Label
    Private chNemaProd As New OpstCheckBox
    Private lblDatNemaProd As New System.Windows.Forms.Label
    Private WithEvents txtDatNemaProd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblBileNaSost As New System.Windows.Forms.Label
    Private WithEvents txtDatBileNaSost As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblIsklBroeniPo As New System.Windows.Forms.Label
    Private WithEvents txtDatIsklBroeniPo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblNulaZal As New System.Windows.Forms.Label
    Private chNulaZal As New OpstCheckBox
    Private lblDatImaPromPo As New System.Windows.Forms.Label
    Private WithEvents txtDatImaPromPo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblNebroeni As New System.Windows.Forms.Label
    Private chNebroeni As New OpstCheckBox
    Private lblDatNebroeniPo As New System.Windows.Forms.Label
    Private WithEvents txtDatNebroeniPo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblNoviArt As New System.Windows.Forms.Label
    Private chNoviart As New OpstCheckBox
    Private lblDatVlezPo As New System.Windows.Forms.Label
    Private WithEvents txtDatVlezPo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'PodgProd
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgProd"

    End Sub

End Class
