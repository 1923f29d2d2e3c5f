Partial Class PodgABarPak

#Region " Component Designer code"

  Private GreskaProv As New System.Windows.Forms.ErrorProvider()
  Private lblArt As New System.Windows.Forms.Label()
  Private lblImeArt As New System.Windows.Forms.Label()
  Private WithEvents txtArtOd As New WTrgP.TugaSifra("KatArt", 6, lblImeArt, Nothing)
  Private lblArtDo As New System.Windows.Forms.Label()
  Private lblImeArtDo As New System.Windows.Forms.Label()
  Private WithEvents txtArtDo As New WTrgP.TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
  Private lblGr As New System.Windows.Forms.Label()
  Private lblImeGr As New System.Windows.Forms.Label()
  Private WithEvents txtGr As New WTrgP.TugaSifra("Grupi", 3, lblImeGr, Nothing)
  Private lblPodg As New System.Windows.Forms.Label()
  Private lblImePodg As New System.Windows.Forms.Label()
  Private WithEvents txtPodg As New WTrgP.TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
  Private lblLok As New System.Windows.Forms.Label()
  Private WithEvents txtLok As New WTrgP.OpstTextBox()
  Private lblImeDr1 As New System.Windows.Forms.Label()
  Private lblImeDr2 As New System.Windows.Forms.Label()
  Private lblImeDr3 As New System.Windows.Forms.Label()
  Private lblImeDr4 As New System.Windows.Forms.Label()
  Private lblImeDr5 As New System.Windows.Forms.Label()
  Private lblImeDr6 As New System.Windows.Forms.Label()
  Private lblImeDr7 As New System.Windows.Forms.Label()
  Private lblDr1 As New System.Windows.Forms.Label()
  Private lblDr2 As New System.Windows.Forms.Label()
  Private lblDr3 As New System.Windows.Forms.Label()
  Private lblDr4 As New System.Windows.Forms.Label()
  Private lblDr5 As New System.Windows.Forms.Label()
  Private lblDr6 As New System.Windows.Forms.Label()
  Private lblDr7 As New System.Windows.Forms.Label()
  Private WithEvents txtDrugo1 As New WTrgP.TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
  Private WithEvents txtDrugo2 As New WTrgP.TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
  Private WithEvents txtDrugo3 As New WTrgP.TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
  Private WithEvents txtDrugo4 As New WTrgP.TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
  Private WithEvents txtDrugo5 As New WTrgP.TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
  Private WithEvents txtDrugo6 As New WTrgP.TugaSifra("Drugo6", 4, lblImeDr6, GreskaProv, True)
  Private WithEvents txtDrugo7 As New WTrgP.TugaSifra("Drugo7", 4, lblImeDr7, GreskaProv, True)
  Private lblDivizija As New System.Windows.Forms.Label()
  Private lblImeDivizija As New System.Windows.Forms.Label()
  Private WithEvents txtDivizija As New WTrgP.TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)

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
    'PodgABarPak
    '
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    Me.ClientSize = New System.Drawing.Size(656, 365)
    Me.Name = "PodgABarPak"

  End Sub

#End Region

End Class
