Partial Class PodgSostCenOe
   Inherits PodgOpst

#Region " Windows Form Designer generated code "

   Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
      'PodgSostCenOe
      '
      Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
      Me.ClientSize = New System.Drawing.Size(656, 365)
      Me.Name = ""

   End Sub

#End Region

   Private GreskaProv As New ErrorProvider

   Private lblArtOd As New Label


#Region "Maska"
   Private lblImeArtOd As New Label
   Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArtOd, Nothing)
   Private lblArtDo As New Label
   Private lblImeArtdo As New Label
   Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtdo, Nothing)
   Private lblOrgEd As New Label
   Private lblImeOrgEd As New Label
   Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
   Private lblOrgEdNabC As New Label
   Private lblImeOrgEdNabC As New Label
   Private WithEvents txtOrgEdNabC As New TugaSifra("OrgEd", 6, lblImeOrgEdNabC, Nothing)
   Private lblDanok As New Label

   Private chDanok As New OpstCheckBox
   Private WithEvents optSite As New OpstRadioButton
   Private WithEvents optNeNula As New OpstRadioButton
   Private WithEvents optPoz As New OpstRadioButton
   Private WithEvents optNeg As New OpstRadioButton
   Private grboxKoiArt As New GroupBox

   Private lblDatum As New Label
   Private txtDatum As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
   Private lblPodr As New Label
   Private WithEvents lstPodr As New OpstListBox
   Private lblPrikVred As New Label
   Private chPrikVred As New OpstCheckBox
   Private grboxOrgEd As New GroupBox
   Private grboxPodr As New GroupBox

#End Region

End Class
