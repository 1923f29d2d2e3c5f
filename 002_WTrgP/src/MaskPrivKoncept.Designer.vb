Partial Class MaskPrivKoncept
    Inherits MaskOpst

    Private GreskaProv As New ErrorProvider

    Private lblGrupa As New Label
    Private lblImeGrKor As New Label
    Private WithEvents txtGrupa As New TugaSifra("SYSUSERS", 20, lblImeGrKor, True, GreskaProv)
    Private WithEvents txtNisto As New OpstTextBox
    Private lblNisto As New Label
    Private lblNabavniCeni As New Label
    Private WithEvents chkNabavniCeni As New OpstCheckBox
    Private lblKatCeniZal As New Label
    Private WithEvents chkKatCeniZal As New OpstCheckBox
    Private lblFiltPatnik As New Label
    Private WithEvents chkFiltPatnik As New OpstCheckBox
    Private lblIzborKonto As New Label
    Private WithEvents chkIzborKonto As New OpstCheckBox
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblGOrgEdF12Art As New Label
    Private lblGImeOrgEdF12Art As New Label
    Private WithEvents txtGOrgEdF12Art As New TugaSifra("GrOrg", 6, lblGImeOrgEdF12Art, True, Nothing)
    Private grboxOsn As New GroupBox
    Private lblDozvoliDokCenaIzlez As New Label
    Private WithEvents chkDozvoliDokCenaIzlez As New OpstCheckBox
    Private lblDozvoliOtvZatvRabN As New Label
    Private WithEvents chkDozvoliOtvZatvRabN As New OpstCheckBox
    Private lblZabraniPreglTekZal As New Label
    Private WithEvents chkZabraniPreglTekZal As New OpstCheckBox

#Region "         Windows Form Designer generated code  "

    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskPrivKoncept
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskPrivKoncept"

    End Sub

#End Region

End Class
