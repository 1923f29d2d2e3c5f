Partial Class MaskTipArtZal
	Inherits MaskOpst
#Region " Windows Form Designer generated code "

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer. 
	'Do not modify it using the code editor.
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
		'MaskTipArtZal
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(656, 365)
		Me.Name = "MaskTipArtZal"

	End Sub

#End Region

	Private GreskaProv As New ErrorProvider
	Private WithEvents txtIme As New StrTextBox(20, "", False, GreskaProv)
	Private lblSifra As New System.Windows.Forms.Label
	Private lblIme As New System.Windows.Forms.Label
	Private grboxOsn As New System.Windows.Forms.GroupBox
	Private lblImaNabCena As New System.Windows.Forms.Label
	Private WithEvents txtImaNabCena As New StrTextBox(1, "ND", False, GreskaProv)
	Private lblImaProdCena As New System.Windows.Forms.Label
	Private WithEvents txtImaProdCena As New StrTextBox(1, "ND", False, GreskaProv)
	Private lblSeVodiZalihaMag As New System.Windows.Forms.Label
	Private WithEvents txtSeVodiZalihaMag As New StrTextBox(1, "ND", False, GreskaProv)
	Private lblSeVodiZalihaProd As New System.Windows.Forms.Label
	Private WithEvents txtSeVodiZalihaProd As New StrTextBox(1, "ND", False, GreskaProv)
	Private lblSeVodiZalihaRez1 As New System.Windows.Forms.Label
	Private WithEvents txtSeVodiZalihaRez1 As New StrTextBox(1, "ND", False, GreskaProv)
	Private lblSeVodiZalihaRez2 As New System.Windows.Forms.Label
	Private WithEvents txtSeVodiZalihaRez2 As New StrTextBox(1, "ND", False, GreskaProv)
	Private WithEvents txtSifra As Kluc

End Class
