Partial Class PodgPrMatNal
    Inherits PodgOpst

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblTipNal As New System.Windows.Forms.Label
    Private lblImeTipNal As New System.Windows.Forms.Label
    Private WithEvents txtTipNal As New TugaSifra("TipNal", 6, lblImeTipNal, GreskaProv)
    Private lblOrgEd As New System.Windows.Forms.Label
    Private lblImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblPrOrgEd As New System.Windows.Forms.Label
    Private lblPrImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtPrOrgEd As New TugaSifra("OrgEd", 6, lblPrImeOrgEd, Nothing)
    Private WithEvents txtBrNal As New NumTextBox
    Private lblBrNal As New System.Windows.Forms.Label
    Private lblVlIz As New System.Windows.Forms.Label
    Private lblOpisVlIz As New System.Windows.Forms.Label
    Private WithEvents txtVlIz As New StrTextBox(1, "IV", False, GreskaProv)
    Private lblRabat As New System.Windows.Forms.Label
    Private chRabat As New OpstCheckBox
    Private lblStavki As New System.Windows.Forms.Label
    Private WithEvents chStavki As New OpstCheckBox
    Private WithEvents optPoDat As New OpstRadioButton
    Private WithEvents optPoBroj As New OpstRadioButton
    Private grboxPodr As New System.Windows.Forms.GroupBox
    Private grboxSelect As New System.Windows.Forms.GroupBox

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

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

End Class
