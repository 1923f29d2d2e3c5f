Partial Class PodgEMail
    Inherits PodgOpst

#Region "Definicija na kontrolite"
    Private lblFrom As New System.Windows.Forms.Label
    Private WithEvents txtFrom As New OpstTextBox
    Private lblMailTo As New System.Windows.Forms.Label
    Private WithEvents txtMailTo As New OpstTextBox
    Private lblTo As New System.Windows.Forms.Label
    Private WithEvents cboTo As New OpstComboBox(ComboBoxStyle.DropDown, True)
    Private lblCC As New System.Windows.Forms.Label
    Private WithEvents txtCC As New OpstTextBox
    Private lblBCC As New System.Windows.Forms.Label
    Private WithEvents txtBCC As New OpstTextBox
    Private lblBody As New System.Windows.Forms.Label
    Private WithEvents txtBody As New OpstTextMultBox("D")
    Private lblSubject As New System.Windows.Forms.Label
    Private WithEvents txtSubject As New OpstTextBox
    Private lblAttach As New System.Windows.Forms.Label
    Private lstAttach As New System.Windows.Forms.ListBox
    Private lblImg As New System.Windows.Forms.Label
    Private pbImage As New PictureBox
    Private WithEvents cmdAttach As New System.Windows.Forms.Button
    Private lblKor As New Label
    Private lblImeKor As New Label
    Private WithEvents txtKor As New TugaSifra("KartKor", 8, lblImeKor, Nothing)
    Private lblMail As New Label
    Private lblMailDod As New Label
    Private lblKorDo As New Label
    Private lblImeKorDo As New Label
    Private WithEvents txtKorDo As New TugaSifra("KartKor", 8, lblImeKorDo, Nothing)
    Private lblMailDo As New Label
    Private lblMailDodDo As New Label
#End Region

#Region " Windows Form Designer generated code "

	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
		'MaskTarifi
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(656, 365)
		Me.Name = "MaskTarifi"

	End Sub

#End Region

End Class
