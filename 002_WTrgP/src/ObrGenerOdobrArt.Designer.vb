Partial Public Class ObrGenerOdobrArt
    Inherits ObrOpst

    Private GreskaProv As New ErrorProvider
    Private lblOd As New Label
    Private lblDo As New Label
    Private lblArt As New Label
    Private lblImeArt As New Label
    Private lblIznosOdobr As New Label
    Private lblOpis As New Label
    Private lblDatumDok As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblSifra_Kup As New Label
    Private lblImeKup As New Label
    Private WithEvents txtKomint As New TugaSifra("Komint", 6, lblImeKup, Nothing)
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, Nothing)
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblTipDok As New Label
    Private lblImeTipDok As New Label
    Private WithEvents txtTipDok As New TugaSifra("TipDok", 6, lblImeTipDok, GreskaProv, False)
    Private lblTipDokProd As New Label
    Private lstTipDokProd As New OpstChkListBox
    Private WithEvents txtOpis As New StrTextBox(40, "", True, GreskaProv)
    Private WithEvents txtDatumDok As New DatumTextBox
    Private WithEvents txtIznos As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

End Class
