Partial Class PodgAnalNarackiPoPat
	Inherits PodgOpst

	Private WithEvents txtGrPat As TugaSifra
	Private WithEvents txtTipNar As TugaSifra
	Private WithEvents txtOd As DatumTextBox
	Private WithEvents txtDo As DatumTextBox
	Private GreskaProv As New System.Windows.Forms.ErrorProvider
	Private lblOd As New System.Windows.Forms.Label
	Private lblDo As New System.Windows.Forms.Label
	Private chSite As OpstCheckBox
	Private lblCh As System.Windows.Forms.Label
	Private lblTipNar As New System.Windows.Forms.Label
	Private lblImeTipNar As New System.Windows.Forms.Label
	Private lblGrPat As New System.Windows.Forms.Label
	Private lblImeGrPat As New System.Windows.Forms.Label
	Private components As System.ComponentModel.IContainer

	Protected Overrides Sub Dispose(ByVal Dispose As Boolean)
		If Dispose Then
			If Not components Is Nothing Then
                components.Dispose()
            End If
		End If
		MyBase.Dispose(Dispose)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        '
        'PodgAnalNarackiPoPat
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgAnalNarackiPoPat"
    End Sub

End Class
