Partial Class ObrKnizRazlFin
	Inherits ObrOpst
	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		components = New System.ComponentModel.Container()
	End Sub
	Dim GreskaProv As New System.Windows.Forms.ErrorProvider
	Private lblOrgEd, lblImeOrgEd As New System.Windows.Forms.Label
	Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv, True)
	Private lblGrOrgEd, lblImeGrOrgEd As New System.Windows.Forms.Label
	Private WithEvents txtGrOrgEd As New TugaSifra("GrOrg", 6, lblImeGrOrgEd, True, Nothing, True)
	Private lblDatOd As New System.Windows.Forms.Label
	Private WithEvents txtDatOd As New DatumTextBox
	Private WithEvents txtDatDo As New DatumTextBox
	Private lblPrazen As New System.Windows.Forms.Label
	Private lblBrNal As New System.Windows.Forms.Label
	Private WithEvents txtBrNal As New NumTextBox(True)
	Private lblZatvNal As New System.Windows.Forms.Label
	Private chZatvNal As New OpstCheckBox
	Private grboxOtv As New System.Windows.Forms.GroupBox
	Private WithEvents cmdOtv As New System.Windows.Forms.Button
End Class
