Partial Class Podg2DokZaedno

#Region " Component Designer code"

  Private GreskaProv As New System.Windows.Forms.ErrorProvider()
  Private lblOrgEd As New System.Windows.Forms.Label()
  Private lblImeOrgEd As New System.Windows.Forms.Label()
  Private WithEvents txtOrgEd As New WTrgP.TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
  Private lblTipDok As New System.Windows.Forms.Label()
  Private lblImeTipDok As New System.Windows.Forms.Label()
  Private WithEvents txtTipDok As New WTrgP.TugaSifra("TipDok", 6, lblImeTipDok, Nothing)
  Private lblBrDok As New System.Windows.Forms.Label()
  Private WithEvents txtBrDokOd As New WTrgP.NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)

  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

  ' Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  ' NOTE: The following procedure is required by the Windows Form Designer
  ' It can be modified using the Windows Form Designer.  
  ' Do not modify it using the code editor.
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
