Partial Class PodgZaKompenz
  Inherits PodgOpst

  Private lblSifra As New Label
  Private lblImeSifra As New Label
  Private lblImeKomOd As New Label
  Private WithEvents txtSifraOd As New TugaSifra("Komint", 6, lblImeKomOd, Nothing)
  Private lblSifraDo As New Label
  Private lblImeSifraDo As New Label
  Private lblImeKomDo As New Label
  Private WithEvents txtSifraDo As New TugaSifra("Komint", 6, lblImeKomDo, Nothing)
  Private lblKonta As New Label
  Private WithEvents lstKonta As New OpstChkListBox
  Private lblKontaDob As New Label
  Private WithEvents lstKontaDob As New OpstChkListBox
  Private lblNivo As New Label
  Private lblImeNivo As New Label
  Private WithEvents txtNivo As New TugaSifra("Nivo", 2, lblImeNivo, True, Nothing)
  Private lblOrgEd As New Label
  Private lblImeOrgEd As New Label
  Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
  Private lblDatDokOd As New Label
  Private lblDatDokDo As New Label
  Private WithEvents txtDatDokOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
  Private WithEvents txtDatDokDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
  Private lblDatDokKupOd As New Label
  Private WithEvents txtDatDokKupOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
  Private WithEvents txtDatDokKupDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
  Private lblCh As New Label
  Private WithEvents chDatDokKup As New OpstCheckBox
  Private lblGradovi As New Label
  Private lstGradovi As New OpstChkListBox
  Private lblReg As New Label
  Private lstReg As New OpstChkListBox
  Private lblPodr As New Label
  Private WithEvents lstPodr As New OpstListBox
  Private lblSoSaldoKupDob As New Label
  Private WithEvents chSoSaldoKupDob As New OpstCheckBox

  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    '
    'MaskTarifi
    '
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    Me.ClientSize = New System.Drawing.Size(656, 365)
    Me.Name = "MaskTarifi"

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
