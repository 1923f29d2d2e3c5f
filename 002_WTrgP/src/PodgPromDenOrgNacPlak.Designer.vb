Partial Public Class PodgPromDenOrgNacPlak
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
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgSpecPromKor"
    End Sub

    Private WithEvents txtOd As DatumTextBox
    Private WithEvents lstSifra_Nac As OpstTugaComboBox
    Private WithEvents txtDo As DatumTextBox
    Private WithEvents txtOrgEd As TugaSifra
    Private chSite As OpstCheckBox

    Private GreskaProv As System.Windows.Forms.ErrorProvider
    Private lblOd As System.Windows.Forms.Label
    Private lblDo As System.Windows.Forms.Label
    Private lblch As System.Windows.Forms.Label

    Private lblSifra_Nac As System.Windows.Forms.Label

    Private lblOrgEd As System.Windows.Forms.Label
    Private lblImeOrgEd As System.Windows.Forms.Label

End Class
