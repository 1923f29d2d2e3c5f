Partial Class PodgBlagajna
    Inherits PodgOpst

    Private GreskaProv As New ErrorProvider

    Private lblTipNal As New Label, lblImeTipNal As New Label
    Private WithEvents txtTipNal As New TugaSifra("TipNal", 6, lblImeTipNal, Nothing, True)
    Private lblTipBlag As New Label, lblOpisTipBlag As New Label
    Private WithEvents txtTipBlag As New StrTextBox(3, "KE[KARFISFRIAUSOST", False, GreskaProv)
    Private lblTipDok As New Label, lblImeTipDok As New Label
    Public WithEvents txtTipDok As New TugaSifra("TipDok", 6, lblImeTipDok, Nothing)
    Private lblDatNal As New Label
    Private WithEvents txtDatNal As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblBrNal As New Label
    Private WithEvents txtBrNal As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtBrNalDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblOrgEd As New Label, lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private lblGOrgEd As New Label, lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblKasa As New Label, lblOpisKasa As New Label
    Private WithEvents txtkasa As New StrTextBox(1, "IP", False, GreskaProv)

    Private lblPrikKomint As New Label
    Private WithEvents chPrikKomint As New OpstCheckBox
    Private lblPoOrgEd As New Label
    Private WithEvents chPoOrgEd As New OpstCheckBox
    Private lblMestoPak As New Label
    Private WithEvents txtMestoPak As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblSifraPak As New Label
    Private WithEvents txtSifraPak As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblBrKP As New Label
    Private WithEvents txtBrKP As New NumTextBox

    Private lblFisc As New Label
    Private WithEvents chPecFisc As New OpstCheckBox
    Private lblKto As New Label, lblImeKto As New Label
    Private WithEvents txtKto As New TugaSifra("Anal", 10, lblImeKto, Nothing)

    Private lblZgol As New Label
    Private WithEvents txtZgol As New NumTextBox
    Private lblPodrPoId As New Label
    Private WithEvents chPodrPoId As New OpstCheckBox

    'Form overrides dispose to clean up the component list.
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

End Class
