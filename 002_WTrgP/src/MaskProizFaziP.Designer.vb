Partial Class MaskProizFazi

  Private WithEvents txtSifra_PFaza As Kluc
  Private GreskaProv As New ErrorProvider
  Private lblSifra_PFaza, lblIme_PFaza, lblVlIzlEv, lblDaliSifOE, lblDaliSifraArt, lblDaliKolic, lblDaliAltKolic, lblDaliCena, lblDaliLotBr, lblDaliVodecki, lblVlIzlEvOpis, lblDaliSifOEOpis, lblDaliSifraArtOpis, lblDaliKolicOpis, lblDaliAltKolicOpis, lblDaliCenaOpis, lblDaliLotBrOpis, lblDaliVodeckiOpis As New Label
  Private WithEvents txtIme_PFaza As New OpstTextBox
  Private WithEvents txtVlIzlEv As New StrTextBox(1, "TPIEV", False, GreskaProv)
  Private WithEvents txtDaliSifOE As New StrTextBox(1, "ND", False, GreskaProv)
  Private WithEvents txtDaliSifraArt As New StrTextBox(1, "ND", False, GreskaProv)
  Private WithEvents txtDaliKolic As New StrTextBox(1, "ND", False, GreskaProv)
  Private WithEvents txtDaliAltKolic As New StrTextBox(1, "ND", False, GreskaProv)
  Private WithEvents txtDaliCena As New StrTextBox(1, "ND", False, GreskaProv)
  Private WithEvents txtDaliLotBr As New StrTextBox(1, "ND", False, GreskaProv)
  Private WithEvents txtDaliVodecki As New StrTextBox(1, "ND", False, GreskaProv)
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
