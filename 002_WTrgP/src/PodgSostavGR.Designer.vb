Partial Class PodgSostavGR
   Inherits PodgOpst

#Region " Windows Form Designer generated code "

   'Form overrides dispose to clean up the component list.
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
      'PodgSostavGR
      '
      Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
      Me.ClientSize = New System.Drawing.Size(656, 365)
      Me.Name = "MaskTarifi"

   End Sub

#End Region

   Private GreskaProv As New ErrorProvider
   Private lblOd As New Label
   Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
   Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
   Private chSite As New OpstCheckBox
   Private lblDo As New Label
   Private lblch As New Label
   Private lblKontrSer As New Label
   Private txtKontrSer As New OpstTextBox
   Private lblArt As New Label
   Private lblImeArt As New Label
   Private WithEvents txtArt As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
   Private WithEvents optNe As New OpstRadioButton
   Private WithEvents optPoslNab As New OpstRadioButton
   Private WithEvents optProsNab As New OpstRadioButton
   Private WithEvents optPlanska As New OpstRadioButton
   Private WithEvents chSoDanok As New OpstCheckBox
   Private lblDatCena As New Label
   Private WithEvents txtDatCena As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
   Private grboxOpt As New GroupBox
   Private lblSifOE As New Label
   Private lblImeOE As New Label
   Private lblDatum As New Label
   Private WithEvents txtSifOE As New TugaSifra("OrgEd", 3, lblImeOE, GreskaProv)

End Class
