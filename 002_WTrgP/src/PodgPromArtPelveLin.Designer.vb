Partial Class PodgPromArtPelveLin
 Inherits PodgOpst

 Private GreskaProv As New ErrorProvider
 Private lblGOrgEd As New Label
 Private lblGImeOrgEd As New Label
 Private lblImeOrgEd As New Label
 Private lblOrgEd As New Label
 Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True)
 Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, True)

 Private lblGOrgEdProd As New Label
 Private lblGImeOrgEdProd As New Label
 Private WithEvents txtGOrgEdProd As New TugaSifra("GrOrg", 6, lblGImeOrgEdProd, True)

 Private lblOd As New Label
 Private lblDo As New Label
 Private lblCh As New Label
 Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
 Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
 Private chSite As New OpstCheckBox

 Private lblImeDr1 As New Label
 Private lblImeDr2 As New Label
 Private lblImeDr3 As New Label
 Private lblImeDr4 As New Label
 Private lblImeDr5 As New Label
 Private lblImeDr6 As New Label
 Private lblImeDr7 As New Label

 Private lblDr1 As New Label
 Private lblDr2 As New Label
 Private lblDr3 As New Label
 Private lblDr4 As New Label
 Private lblDr5 As New Label
 Private lblDr6 As New Label
 Private lblDr7 As New Label

 Private WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
 Private WithEvents txtDrugo2 As New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
 Private WithEvents txtDrugo3 As New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
 Private WithEvents txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
 Private WithEvents txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
 Private WithEvents txtDrugo6 As New TugaSifra("Drugo6", 4, lblImeDr6, GreskaProv, True)
 Private WithEvents txtDrugo7 As New TugaSifra("Drugo7", 4, lblImeDr7, GreskaProv, True)

 Private lblGr As New Label
 Private lblImeGr As New Label
 Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr)

 Private lblPodg As New Label
 Private lblImePodg As New Label
 Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg)

 Private lblLok As New Label
 Private WithEvents txtLok As New OpstTextBox
 Private lblBrands As New Label
 Private lblImeBrand As New Label
 Private WithEvents txtBrandOd As New TugaSifra("DrgPodel", 4, lblImeBrand, , True)
 Private lblDivizija As New Label
 Private lblImeDivizija As New Label
 Private WithEvents txtDivizija As New TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)
 Private lblVal As New Label
 Private lblImeVal As New Label
 Private WithEvents txtVal As New TugaSifra("KrsLista", 3, lblImeVal)

 Private lblArt As New Label
 Private lblImeArt As New Label
 Public WithEvents txtArt As New TugaSifra("KatArt", 6, lblImeArt)
 Private lblSifBoja As New Label
 Private lblImeBoja As New Label
 Public WithEvents txtSifBoja As New TugaSifra("Boja", 4, lblImeBoja, GreskaProv)
 Private lblVel As New Label
 Private lblImeVel As New Label
 Public WithEvents txtVel As New TugaSifra("Velicina", 4, lblImeVel, GreskaProv)
 Private lblPrikVal As New Label
 Private WithEvents chPrikVal As New OpstCheckBox

 Private lblSamoPromet As New Label
 Private WithEvents chSamoPromet As New OpstCheckBox

 Private lblCasOd As New Label
 Private WithEvents txtCasOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
 Private lblCasDo As New Label
 Private WithEvents txtCasDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
 Private grboxSelect As New GroupBox

 'This form overrides dispose to clean up the component list.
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
  'MaskTarifi
  '
  Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
  Me.ClientSize = New System.Drawing.Size(656, 365)
  Me.Name = "MaskTarifi"

 End Sub

End Class
