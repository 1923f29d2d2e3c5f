Partial Class PodgWhmSekcii
  Inherits PodgOpst

  Private lblOrgEd As New Label
  Private lblImeOrgEd As New Label
  Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, Nothing)
  Private lblSolsalixID As New Label
  Private WithEvents txtSolsalixID As New OpstTextBox

  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    '
    'PodgWhmSekcii
    '
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    Me.ClientSize = New System.Drawing.Size(656, 365)
    Me.Name = "PodgWhmSekcii"

  End Sub
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not components Is Nothing Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)

  End Sub
  Private components As System.ComponentModel.IContainer

End Class
