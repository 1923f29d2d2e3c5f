Option Strict Off
Option Explicit On

Partial Class PodgDokKlient
	Inherits PodgOpst

    Private WithEvents txtDo As DatumTextBox
	Private WithEvents txtSif_KlientOd As TugaSifra
    Private WithEvents txtOd As DatumTextBox
	Private WithEvents txtSif_KlientDo As TugaSifra
	Private WithEvents txtBrDokDo As OpstTextBox
	Private WithEvents txtBrDokOd As OpstTextBox
	Private WithEvents rPoDok As System.Windows.Forms.RadioButton
	Private WithEvents rPoKlient As System.Windows.Forms.RadioButton
	Private WithEvents txtOrgEd As TugaSifra
	Private WithEvents rPoPoeni As System.Windows.Forms.RadioButton
	Private WithEvents rSobraniPoeni As System.Windows.Forms.RadioButton
	Private WithEvents txtTipDok As TugaSifra
	Private WithEvents txtOperator As OpstTextBox
	Private lblOrgEd As System.Windows.Forms.Label
	Private lblImeOrgEd As System.Windows.Forms.Label
	Private lblOd As System.Windows.Forms.Label
	Private lblDo As System.Windows.Forms.Label
	Private chSite As OpstCheckBox
	Private chDatVnes As OpstCheckBox
	Private lblTipDok As System.Windows.Forms.Label
	Private lblImeTipDok As System.Windows.Forms.Label
	Private lblBrDok As System.Windows.Forms.Label
	Private lblch As System.Windows.Forms.Label
	Private lblch1 As System.Windows.Forms.Label
	Private lblSif_KlientOd As System.Windows.Forms.Label
	Private lblIme_KlientOd As System.Windows.Forms.Label
	Private lblSif_KlientDo As System.Windows.Forms.Label
	Private lblIme_KlientDo As System.Windows.Forms.Label
	Private lblOperator As System.Windows.Forms.Label
	Private lblPoDok As System.Windows.Forms.Label
	Private lblPoKlient As System.Windows.Forms.Label
	Private lblPoPoeni As System.Windows.Forms.Label
	Private lblSobraniPoeni As System.Windows.Forms.Label
	Private grboxSelect As System.Windows.Forms.GroupBox
	#Region "Windows Form Designer generated code "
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
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(656, 365)
		Me.Name = "PodgDokKlient"
	End Sub
	#End Region

End Class
