Partial Class MaskNivo
#Region "Windows Form Designer generated code"
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not components Is Nothing Then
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
		'MaskNivoifi
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(656, 365)
		Me.Name = "MaskNivoifi"

	End Sub
#End Region

    Dim GreskaProv As New System.Windows.Forms.ErrorProvider
    Private WithEvents txtIme As New StrTextBox(30, "", False, GreskaProv)
    Private WithEvents txtPrioritet As New NumTextBox
    Private WithEvents txtRok_Dosp As New NumTextBox
    Private WithEvents txtKasa As New NumTextBox
    Private WithEvents txtUces As New NumTextBox
    Private WithEvents txtKojaCena As New OpstTextBox

#Region "Labeli vo mask."
    Private lblSifra As New System.Windows.Forms.Label
    Private lblIme As New System.Windows.Forms.Label
    Private lblPrioritet As New System.Windows.Forms.Label
    Private lblRok_Dosp As New System.Windows.Forms.Label
    Private lblKasa As New System.Windows.Forms.Label
    Private lblUces As New System.Windows.Forms.Label
    Private lblKojaCena As New System.Windows.Forms.Label
#End Region
#Region "GroupBoxes na formata"
    Private grboxOsn As New System.Windows.Forms.GroupBox
#End Region

    Private WithEvents txtSifra As Kluc
End Class
