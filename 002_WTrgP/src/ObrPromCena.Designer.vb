Option Explicit On

Partial Public Class ObrPromCena
    Inherits ObrOpst

    Private GreskaProv As New ErrorProvider
    Private lblOrgEd, lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv)
    Private lblSifArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, lblImeArt, GreskaProv)
    Private lblZaliha As New Label
    Private lblKolic As New Label
    Private lblEdm As New Label
    Private lblStCena As New Label
    Private lblCena As New Label
    Private lblOpisCena As New Label
    Private lblNovaCena As New Label
    Private WithEvents txtNovaCena As New NumTextBox
    Private lblDatum As New Label
    Private txtDatum As New DatumTextBox
    Private lblKasa As New Label
    Private chKasa As New OpstCheckBox
    Private chKasaAPT5 As New OpstCheckBox
    Private lblGOrgEd, lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblNabCena As New Label
    Private WithEvents txtNabCena As New NumTextBox
    Private lbltxtNabMarza As New Label
    Private lblAkcProd As New Label
    Private chAkcProd As New OpstCheckBox

    'Overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

End Class
