Partial Class PodgZalAltKolic
	Inherits WTrgP.PodgOpst

	Private GreskaProv As New System.Windows.Forms.ErrorProvider
	Private lblOrgEd As New System.Windows.Forms.Label
	Private lblImeOrgEd As New System.Windows.Forms.Label
	Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
	Private lblDatum As New System.Windows.Forms.Label
	Private WithEvents txtDatum As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
	Private lblArtOd As New System.Windows.Forms.Label
	Private lblImeArtOd As New System.Windows.Forms.Label
	Private WithEvents txtArtOd As New TugaSifra("KatArt", 10, lblImeArtOd, Nothing)
	Private lblArtDo As New System.Windows.Forms.Label
	Private lblImeArtDo As New System.Windows.Forms.Label
	Private WithEvents txtArtDo As New TugaSifra("KatArt", 10, lblImeArtDo, Nothing)
	Private lblPodr As New System.Windows.Forms.Label
	Private WithEvents lstPodr As New OpstListBox
	Private lblKom As New System.Windows.Forms.Label
	Private lblImeKom As New System.Windows.Forms.Label
	Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)
	Private lblGr As New System.Windows.Forms.Label
	Private lblImeGr As New System.Windows.Forms.Label
	Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
	Private lblPodg As New System.Windows.Forms.Label
	Private lblImePodg As New System.Windows.Forms.Label
	Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
	Private lblKser As New System.Windows.Forms.Label
	Private WithEvents txtKser As New WTrgP.OpstTextBox

	Private cPrivFilt As WTrgP.PrivFilt

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing AndAlso Not (components Is Nothing) Then
			components.Dispose()
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(656, 365)
		Me.Name = "PodgZalPoOe"

	End Sub

End Class
