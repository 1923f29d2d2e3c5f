Partial Public Class MaskNarPat
	Inherits MaskNar

	Private components As System.ComponentModel.IContainer

	Private grboxOsn As GroupBox = New GroupBox
	Private grboxEkst As GroupBox = New GroupBox

	Private WithEvents cmdZemiIOS As New Button
	Private WithEvents cmdZemiKart As New Button
	Private WithEvents cmdSpecAsort As New Button
	Private WithEvents cmdImport As New Button
	Private WithEvents cmdOdProfra As New Button

	Private lblSifra_PatFix As New Label
	Private lblImePatFix As New Label
	Private lbltxtSifra_Pat As New Label

	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(disposing)
	End Sub

	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		'
		'MaskNarPat
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(656, 365)
		Me.Name = "MasNar"

	End Sub

End Class
