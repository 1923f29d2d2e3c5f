Partial Class NorrelorKojNar
    Inherits WTrgP.NorrelorOpst

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblOe As New System.Windows.Forms.Label
    Private lblImeOe As New System.Windows.Forms.Label
    Public WithEvents txtOE As New WTrgP.TugaSifra("OrgEd", 3, lblImeOe, GreskaProv)
    Private lblNar As New System.Windows.Forms.Label
    Private lblImeNar As New System.Windows.Forms.Label
    Public WithEvents txtNar As New WTrgP.TugaSifra("TipNarac", 3, lblImeNar, GreskaProv)
    Private lblBroj As New System.Windows.Forms.Label
    Public WithEvents txtBroj As New WTrgP.NumTextBox(0)

    'Component overrides dispose to clean up the component list.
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
        'NorrelorKojArt
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "NorrelorKojArt"

    End Sub

End Class
