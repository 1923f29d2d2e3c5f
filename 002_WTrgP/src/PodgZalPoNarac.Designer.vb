Partial Class PodgZalPoNarac
    Inherits PodgOpst

    Private lblZaOrgEd As New System.Windows.Forms.Label
    Private lblImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtZaOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private txtImeOrgEd As New OpstTextBox
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, txtImeOrgEd, Nothing)
    Private txtImeTipDok As New OpstTextBox
    Private WithEvents txtTipDok As New TugaSifra("TipNarac", 3, txtImeTipDok, Nothing)
    Private txtBrDok As New OpstTextBox
    Private txtNarID As New OpstTextBox
    Private txtDatum As New OpstTextBox
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private WithEvents lstNaracki As NasLstEd

#Region " Windows Form Designer generated code "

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
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"
    End Sub

#End Region

End Class
