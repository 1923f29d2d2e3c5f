Partial Class MaskWhmLokacija

  'Form overrides dispose to clean up the component list.
  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    '
    'MaskWhmLokacija
    '
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    Me.ClientSize = New System.Drawing.Size(656, 365)
    Me.Name = "MaskWhmLokacija"

  End Sub

  Private GreskaProv As New ErrorProvider
  Private lblOrgEd As New Label
  Private lblImeOrg As New Label
  Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrg, GreskaProv)
  Private lblSolsalixID As New Label
  Private WithEvents txtSolsalixID As New OpstTextBox
  Private lblLokacID As New Label
  Private WithEvents txtLokacID As New OpstTextBox
  Private lblLokacIme As New Label
  Private WithEvents txtLokacIme As New OpstTextBox
  Private lblLokacBarkod As New Label
  Private WithEvents txtLokacBarkod As New OpstTextBox
  Private lblLokacOpis As New Label
  Private WithEvents txtLokacOpis As New OpstTextBox
  Private lbllokacX As New Label
  Private WithEvents txtlokacX As New StrTextBox(TekParam.WHM_X_Dolz, "", True, Nothing)
  Private lbllokacY As New Label
  Private WithEvents txtlokacY As New StrTextBox(TekParam.WHM_Y_Dolz, "", True, Nothing)
  Private lbllokacZ As New Label
  Private WithEvents txtlokacZ As New StrTextBox(TekParam.WHM_Z_Dolz, "", True, Nothing)
  Private lbllokacW As New Label
  Private WithEvents txtlokacW As New StrTextBox(TekParam.WHM_W_Dolz, "", True, Nothing)

  Private lblAktiven As New Label
  Private lblDodAktiven As New Label

  Private lblDodAktiven2 As New Label
  Private WithEvents txtAktiven As New StrTextBox(1, "ND", False, Nothing)

  Private lblLokac_DaliPovekeArt As New Label
  Private WithEvents txtlokac_DaliPovekeArt As New StrTextBox(1, "ND", False, Nothing)
  Private lblLokac_DaliPovekeLot As New Label
  Private WithEvents txtLokac_DaliPovekeLot As New StrTextBox(1, "ND", False, Nothing)
  Private lblLokac_Pick As New Label
  Private WithEvents txtLokac_Pick As New StrTextBox(1, "ND", False, Nothing)

  Private grboxOsn As New GroupBox
End Class
