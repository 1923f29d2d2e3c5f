Partial Class ObrExpIxlatia
    Inherits ObrOpst

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private WithEvents grboxIzbor As New GroupBox
    Private WithEvents grboxInvOpt As New GroupBox
    Private WithEvents btnInventory As New OpstRadioButton
    Private WithEvents btnMaterial As New OpstRadioButton
    Private lblImeOe1 As New Label
    Private lblOrgEd As New Label
    Private WithEvents txtOrgEd1 As New TugaSifra("OrgEd", 3, lblImeOe1, GreskaProv, True)
    Private WithEvents txtMaterDatum As New DatumTextBox
    Private lblMaterDatum As New Label
    Private WithEvents txtInvOptDatum As New DatumTextBox
    Private lblInvOptDatum As New Label
    Private grboxAutoTrans As New GroupBox
    Private chkAutoTrans As New OpstCheckBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

End Class
