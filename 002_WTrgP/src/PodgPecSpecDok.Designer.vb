Partial Class PodgPecSpecDok
    Inherits WTrgP.PodgOpst

#Region " Windows Form Designer generated code "

    Private GreskaProv As New ErrorProvider
    Private txtPoraka As New TextBox
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private lblSifraDok As New Label
    Private lblImeDok As New Label
    Private WithEvents txtSifraDok As New TugaSifra("TipDok", 6, lblImeDok, GreskaProv)
    Private lblBrDok As New Label
    Private WithEvents txtBrDok As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtBrDokDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblPrOrgEd As New Label
    Private lblPrImeOrgEd As New Label
    Private WithEvents txtPrOrgEd As New TugaSifra("OrgEd", 6, lblPrImeOrgEd, Nothing)
    Private WithEvents chPrikKolic As New OpstCheckBox
    Private WithEvents optTreb As New OpstRadioButton
    Private WithEvents chPLT As New OpstRadioButton
    Private WithEvents optSmetka As New OpstRadioButton
    Private WithEvents optTovList As New OpstRadioButton
    Private WithEvents optPackListITI As New OpstRadioButton
    Private WithEvents optIzgled6 As New OpstRadioButton
    Private WithEvents optIzgled7 As New OpstRadioButton
    Private WithEvents optIzgled8 As New OpstRadioButton
    Private WithEvents optIzgled9 As New OpstRadioButton
    Private WithEvents optIzgled10 As New OpstRadioButton
    Private WithEvents chPrikNaslov As New OpstCheckBox
    Private grboxFaktura As New GroupBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'PodgPecSpecDok
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgPecSpecDok"

    End Sub

#End Region

End Class
