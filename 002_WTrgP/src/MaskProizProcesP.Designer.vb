Partial Class MaskProizProces

  Private WithEvents txtSifra_PProces As Kluc
  Private GreskaProv As New ErrorProvider
  Private lblSifra_PProces, lblIme_PProces As New Label
  Private WithEvents txtIme_PProces As New OpstTextBox
  Private grboxOsn As New GroupBox
  Private Components As System.ComponentModel.IContainer

  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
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
    Me.Name = "MaskKomint"

  End Sub
End Class
