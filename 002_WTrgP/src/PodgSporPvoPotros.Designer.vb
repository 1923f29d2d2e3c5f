Partial Class PodgSporPvoPotros
    Inherits PodgOpst

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = ""

    End Sub

    Private GreskaProv As New ErrorProvider()

    Private lblOrgEd As Label = New Label()
    Private lblImeOrgEd As Label = New Label()
    Private WithEvents txtOrgEd As TugaSifra = New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblOrgEdPvo As Label = New Label()
    Private lblImeOrgEdPvo As Label = New Label()
    Private WithEvents txtOrgEdPvo As TugaSifra = New TugaSifra("OrgEd", 6, lblImeOrgEdPvo, Nothing)

    Private lblOrgEdZal As Label = New Label()
    Private lblImeOrgEdZal As Label = New Label()
    Private WithEvents txtOrgEdZal As TugaSifra = New TugaSifra("OrgEd", 6, lblImeOrgEdZal, Nothing)

    Private lblTipDok As Label = New Label()
    Private lblImeTipDok As Label = New Label()
    Private WithEvents txtTipDok As TugaSifra = New TugaSifra("TipDok", 6, lblImeTipDok, Nothing)

    Private lblTipDokTros As Label = New Label()
    Private lblImeTipDokTros As Label = New Label()
    Private WithEvents txtTipDokTros As TugaSifra = New TugaSifra("TipDok", 6, lblImeTipDokTros, Nothing)

    Private lblOd As Label = New Label()
    Private lblDo As Label = New Label()
    Private WithEvents txtOd As DatumTextBox = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As DatumTextBox = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private chSite As New OpstCheckBox
    Private lblch As New Label
    Private lblBrDok As New Label
    Private WithEvents txtBrDok As NumTextBox = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtBrDokDo As NumTextBox = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)

    Private lblSamoVod As New Label
    Private WithEvents chSamoVod As New OpstCheckBox
End Class
