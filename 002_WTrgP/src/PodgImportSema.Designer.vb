Partial Class PodgImportSema
    Inherits WTrgP.PodgOpst

    Private GreskaProv As New System.Windows.Forms.ErrorProvider

    Private lblImeImp As New System.Windows.Forms.Label
    Private lblTokenStamp As New System.Windows.Forms.Label
    Private lblDatumVnes As New System.Windows.Forms.Label
    Private lblExtOpis As New System.Windows.Forms.Label
    Private lblZapisi As New System.Windows.Forms.Label

    Private WithEvents cmdOdnadvor As New System.Windows.Forms.Button
    Private WithEvents cmdImportPoSema As New System.Windows.Forms.Button

    Private grboxIzv As New System.Windows.Forms.GroupBox
    Private lblOrgEd As New System.Windows.Forms.Label
    Private lblImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtOrgEd As New WTrgP.TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv, False)
    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = ""

    End Sub

End Class
