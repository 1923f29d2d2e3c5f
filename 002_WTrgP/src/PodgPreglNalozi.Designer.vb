Partial Class PodgPreglNalozi
    Inherits PodgOpst

    Private WithEvents txtTipNal As TugaSifra
    Private WithEvents chStavki As OpstCheckBox
    Private WithEvents optSostKta As OpstRadioButton
    Private WithEvents chSamoNesl As OpstCheckBox
    Private WithEvents txtDatNalOd As DatumTextBox
    Private WithEvents txtDatNalDo As DatumTextBox
    Private WithEvents chGrpTipNal As OpstCheckBox
    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblDatNalOd As New System.Windows.Forms.Label
    Private lblDatNalDo As New System.Windows.Forms.Label
    Private chSite1 As OpstCheckBox
    Private lblch1 As System.Windows.Forms.Label
    Private lblTipNal As System.Windows.Forms.Label
    Private lblImeTipNal As System.Windows.Forms.Label
    Private lblSamoNesl As System.Windows.Forms.Label
    Private lblGrpTipNal As System.Windows.Forms.Label
    Private lblstavki As System.Windows.Forms.Label
    Private optSite As OpstRadioButton
    Private optZatv As OpstRadioButton
    Private optNezatv As OpstRadioButton
    Private grboxOpt As System.Windows.Forms.GroupBox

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
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgPreglNalozi"
    End Sub

End Class
