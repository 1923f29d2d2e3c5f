Imports System.Windows.Forms

Partial Class PodgProdVozilaCD

#Region "Objekti"
  Private GreskaProv As New ErrorProvider
#Region "Labeli"
  Private lblOrgEd As New Label
  Private lblImeOrgEd As New Label
  Private lblGOrgEd As New Label
  Private lblGImeOrgEd As New Label
  Private lblOd As New Label
  Private lblDo As New Label
  Private lblch As New Label
  Private lblchNaDat As New Label
  Private lblNaDat As New Label
  Private lblArt As New Label
  Private lblImeArt As New Label
  Private lblArtDo As New Label
  Private lblImeArtDo As New Label
  Private lblSoDanok As New Label
  Private lblKom As New Label
  Private lblImeKom As New Label
  Private lblGr As New Label
  Private lblImeGr As New Label
  Private lblPodg As New Label
  Private lblImePodg As New Label
#End Region
#Region "TextBoxovi"
  Private WithEvents txtNaDat As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
  Private WithEvents chSite As New OpstCheckBox
  Private WithEvents chNaDat As New OpstCheckBox
  Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
  Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
  Private WithEvents optPoGradovi As New OpstRadioButton
  Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd)
  Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom)
  Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt)
  Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo)
  Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True)
  Private WithEvents optSumaren As New OpstRadioButton
  Private WithEvents optOrgPoKoloni As New OpstRadioButton
  Private WithEvents chSoDanok As New OpstCheckBox
  Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg)
  Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr)
#End Region
#Region "GroupRadio"
  Private WithEvents optDetalnoOrg As New OpstRadioButton
#End Region
#Region "GroupBoxovi"
  Private grboxIzv As New GroupBox
#End Region
#End Region

#Region "Kreiranje na formata"
  Private components As System.ComponentModel.IContainer

  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub
  <System.Diagnostics.DebuggerStepThrough()>
  Private Sub InitializeComponent()
    '
    'PodgPregVozilaCD
    '
    AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    ClientSize = New System.Drawing.Size(656, 365)
    Name = "PodgPregVozilaCD"

  End Sub
#End Region

End Class
