Partial Class MaskNormPresmTros
	Inherits MaskOpst

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(disposing)
	End Sub

	Dim GreskaProv As New ErrorProvider
	'Njegovi labeli:
	Dim lblSif_Oper As Label = New Label
	Dim lblSifra_MasVid As Label = New Label
	Dim lblSif_RabMesto As Label = New Label
	Dim lblUslovi As Label = New Label
	Dim lblCenaPoCas As Label = New Label
	Dim lblCenaIzvrsenaKolic As Label = New Label
	Dim lblSifra_MasVidPrikl As Label = New Label
	Dim lblImeSif_Oper As Label = New Label
	Dim lblImeMas_Vid As Label = New Label
	Dim lblIme_RabMesto As Label = New Label
	Dim lblOpis As Label = New Label
	Dim lblPodOperac As Label = New Label
	Dim lblImePodOperac As Label = New Label
	Dim lblImeMas_VidPrikl As Label = New Label
	Private WithEvents txtSif_Oper As TugaSifra = New TugaSifra("Operac", 6, lblImeSif_Oper, GreskaProv)
	Private WithEvents txtPodOperac As OpstTextBox = New OpstTextBox
	Private WithEvents txtSifra_MasVid As TugaSifra = New TugaSifra("MasinaVid", 6, lblImeMas_Vid, GreskaProv)
	Private WithEvents txtSifra_MasVidPrikl As TugaSifra = New TugaSifra("MasinaVid", 6, lblImeMas_VidPrikl, GreskaProv)
	Private WithEvents txtSif_RabMesto As TugaSifra = New TugaSifra("RabMesta", 6, lblIme_RabMesto, GreskaProv)
	Private WithEvents txtUslovi As StrTextBox = New StrTextBox(1, "21", False, GreskaProv)
	Private WithEvents txtCenaPoCas As NumTextBox = New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)
	Private WithEvents txtCenaIzvrsenaKolic As NumTextBox = New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)
	'Kontejneri
	Dim grboxOsn As New GroupBox

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<DebuggerStepThrough()> Private Sub InitializeComponent()
		'
		'MaskArt
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(550, 365)
		Me.Name = "MaskArt"

	End Sub
End Class
