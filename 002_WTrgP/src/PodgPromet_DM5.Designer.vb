Partial Public Class PodgPromet_DM5
    Inherits PodgOpst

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
		components = New System.ComponentModel.Container
	End Sub

    Private WithEvents txtOper As TugaSifra
    Private WithEvents txtCas As NumTextBox
    Private WithEvents txtPatMan As TugaSifra
    Private WithEvents txtOd As DatumTextBox
    Private WithEvents txtOrgEd As TugaSifra
    Private WithEvents txtBrKasa As NumTextBox
    Private GreskaProv As System.Windows.Forms.ErrorProvider
    Private lblOd As System.Windows.Forms.Label
    Private lblDo As System.Windows.Forms.Label
    Private WithEvents txtDo As DatumTextBox
    Private chSite As OpstCheckBox
    Private lblch As System.Windows.Forms.Label
    Private lblOrgEd As System.Windows.Forms.Label
    Private lblImeOrgEd As System.Windows.Forms.Label
    Private lblPatMan As System.Windows.Forms.Label
    Private lblImePatMan As System.Windows.Forms.Label
    Private lblOper As System.Windows.Forms.Label
    Private lblImeOper As System.Windows.Forms.Label
    Private lblBrKasa As System.Windows.Forms.Label
    Private lblCas As System.Windows.Forms.Label

End Class
