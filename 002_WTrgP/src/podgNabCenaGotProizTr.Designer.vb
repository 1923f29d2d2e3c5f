Option Strict Off
Option Explicit On
Partial Public Class PodgNabCenaGotProizTrosok
	Inherits WTrgP.PodgOpst

    Private WithEvents chNabCeni As OpstRadioButton
	Private WithEvents txtArt As TugaSifra
	Private WithEvents txtSifra_Linija As TugaSifra
    Private WithEvents chNNabCeni As OpstRadioButton
    Private WithEvents txtOrgEd As TugaSifra

    Private GreskaProv As System.Windows.Forms.ErrorProvider

    Private lblImeOrgEd As System.Windows.Forms.Label
    Private lblOrgEd As System.Windows.Forms.Label
    Private grpBox As System.Windows.Forms.GroupBox
    Private lblArt As System.Windows.Forms.Label
    Private lblImeArt As System.Windows.Forms.Label
    Private lblNabC As System.Windows.Forms.Label
    Private lblNNabC As System.Windows.Forms.Label
    Private lblSifra_Linija As System.Windows.Forms.Label
    Private lblImeLinija As System.Windows.Forms.Label

#Region " Windows Form Designer generated code "

	'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = ""
    End Sub

#End Region

End Class

Partial Public Class PodgMinusKart
    Inherits PodgOpst

    Private GreskaProv As System.Windows.Forms.ErrorProvider

    Private lblOrgEd As System.Windows.Forms.Label
    Private lblImeOrgEd As System.Windows.Forms.Label
    Private WithEvents txtOrgEd As TugaSifra
    Private lblSifArt As System.Windows.Forms.Label
    Private lblImeArt As System.Windows.Forms.Label
    Private WithEvents txtSifArt As TugaSifra
    Private lblSifArtDo As System.Windows.Forms.Label
    Private lblImeArtDo As System.Windows.Forms.Label
    Private WithEvents txtSifArtDo As TugaSifra
    Private lblOd As System.Windows.Forms.Label
    Private lblDo As System.Windows.Forms.Label
    Private WithEvents txtOd As DatumTextBox
    Private WithEvents txtDo As DatumTextBox

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

#End Region

End Class
