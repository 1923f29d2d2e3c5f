Partial Class MaskNivoCeniKartKor
	Inherits MaskOpst

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(disposing)
	End Sub

	Dim GreskaProv As New ErrorProvider
	Private WithEvents txtIme As StrTextBox = New StrTextBox(30, "", False, GreskaProv)
	'Njegovi labeli:
	Dim lblSifra As Label = New Label
	Dim lblIme As Label = New Label
	Private WithEvents txtSifra As Kluc
	'Kontejneri
	Dim grboxOsn As New GroupBox

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<DebuggerStepThrough()> Private Sub InitializeComponent()
		'
		'MaskTarifi
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(656, 365)
		Me.Name = "MaskTarifi"

	End Sub
End Class
