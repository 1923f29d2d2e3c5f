Option Strict Off
Option Explicit On

Partial Class ObrPromCenaPgr
	Inherits WTrgP.ObrOpst
	
    Private GreskaProv As New System.Windows.Forms.ErrorProvider

    Private lblSifArt As New System.Windows.Forms.Label
    Private lblImeArt As New System.Windows.Forms.Label
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblPodg As New System.Windows.Forms.Label
    Private lblImePodg As New System.Windows.Forms.Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private WithEvents optCenaNsl1 As New OpstRadioButton
    Private grboxKojaCena As New System.Windows.Forms.GroupBox
    Private lblTekCena As New System.Windows.Forms.Label
    Private lbltxtTekCena As New System.Windows.Forms.Label
    Private lblNovaCena As New System.Windows.Forms.Label
    Private txtNovaCena As New NumTextBox("+0")

#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub


	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
	End Sub
	
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
#End Region 
End Class
