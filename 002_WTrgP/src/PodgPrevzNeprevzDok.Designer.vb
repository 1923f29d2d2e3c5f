Partial Class PodgPrevzNeprevzDok
    Private GreskaProv As New ErrorProvider
    Private lblDatum_Od, lblDatum_Do, lblSifra_Oe, lblImeOe As New Label
    Private txtOrged As New TugaSifra("OrgEd", lblImeOe, GreskaProv, True)
    Private lblOpisDok, lblSifDok As New Label
    Private WithEvents txtSifDok As New TugaSifra("TipDok", 6, lblOpisDok, Nothing)
    Private lblBrDok As New Label
    Private WithEvents txtBrDokOd As New OpstTextBox
    Private WithEvents txtBrDokDo As New OpstTextBox
    Private WithEvents txtDatumOd As New DatumTextBox
    Private WithEvents txtDatumDo As New DatumTextBox
    Private lblch As New Label
    Private chSite As New OpstCheckBox
    Private grbox, grboxPrik As New GroupBox
    Private WithEvents optSite As New OpstRadioButton
    Private WithEvents optPrevz As New OpstRadioButton
    Private WithEvents optNeprevz As New OpstRadioButton
#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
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
        Me.Name = "MaskTarifi"

    End Sub


#End Region
End Class
