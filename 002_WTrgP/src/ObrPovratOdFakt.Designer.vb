Imports WTrgP
Namespace Global.WTrgP
   Partial Class ObrPovratOdFakt

      Protected Overrides Sub Dispose(ByVal disposing As Boolean)
         If disposing AndAlso Not (components Is Nothing) Then
            components.Dispose()
         End If
         MyBase.Dispose(disposing)
      End Sub

      'Required by the Windows Form Designer
      Private components As System.ComponentModel.IContainer

      <System.Diagnostics.DebuggerStepThrough()> _
      Private Sub InitializeComponent()
         components = New System.ComponentModel.Container()
      End Sub

      Private GreskaProv As New System.Windows.Forms.ErrorProvider
      Private lblLegenda As New System.Windows.Forms.Label
      Private lblObjasni As New System.Windows.Forms.Label
      Private lblSifOe As New System.Windows.Forms.Label
      Private lblSifDok As New System.Windows.Forms.Label
      Private lblBrojDok As New System.Windows.Forms.Label
      Private lblImeOe As New System.Windows.Forms.Label
      Private lblImeDok As New System.Windows.Forms.Label
      Private WithEvents txtSifOe As New TugaSifra("OrgEd", 3, lblImeOe, GreskaProv)
      Private WithEvents txtSifDok As New TugaSifra("TipDok", 3, lblImeDok, GreskaProv)
      Private lblBrDok As New System.Windows.Forms.Label
      Private WithEvents txtBrDok As New NumTextBox(True)
      Private WithEvents cmdPrik As New System.Windows.Forms.Button
      Private WithEvents cmdOtvori As New System.Windows.Forms.Button
      Private grboxOsn As New System.Windows.Forms.GroupBox
      Private grboxEkst As New System.Windows.Forms.GroupBox
      Private WithEvents optNisto As New OpstRadioButton
      Private WithEvents optEkr As New OpstRadioButton
      Private WithEvents optPrn As New OpstRadioButton
      Private WithEvents grboxPec As New System.Windows.Forms.GroupBox
      Private lblOperator As New System.Windows.Forms.Label
      Private lblImeOperator As New System.Windows.Forms.Label
      Private WithEvents txtOperator As New TugaSifra("Operatori", 6, lblImeOperator, Nothing)
      Private lblDatumIsp As New System.Windows.Forms.Label
      Private txtDatumIsp As New DatumTextBox
      Private txtPloviSifraArt As New OpstTextBox
      Private txtPloviImeArt As New OpstTextBox
      Private txtPloviEdMera As New OpstTextBox
      Private txtPloviKolic As New NumTextBox("+0")
      Private WithEvents txtPloviKolicPovrat As New NumTextBox("+0")
      Private txtPloviCena As New NumTextBox("+0")
      Private txtPloviRabat As New NumTextBox("+0")
      Private txtPloviDanok As New OpstTextBox
      Private pnlStavki As New System.Windows.Forms.Panel
      Private txtPloviKolicMagStavr As New NumTextBox("+0")
      Private WithEvents MojList As NasLstEd

   End Class
End Namespace
