Partial Class PodgPobKupDatum
    Inherits PodgOpst

    Private GreskaProv As New ErrorProvider
    Private lblDatumDokDo As New Label
    Private lblDatumNalDo As New Label
    Private txtDatumDokDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private txtDatumNalDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblKupuvacOd As New Label
    Private lblImeKupuvacOd As New Label
    Private lblKupuvacDo As New Label
    Private lblImeKupuvacDo As New Label
    Private lblPatnik As New Label
    Private lblImePatnik As New Label
    Private txtKupuvacOd As New TugaSifra("Komint", 6, lblImeKupuvacOd)
    Private txtKupuvacDo As New TugaSifra("Komint", 6, lblImeKupuvacDo)
    Private lblTipKup As New Label
    Private lblImeKup As New Label
    Private WithEvents txtTipKup As New TugaSifra("Gtipkup", 11, lblImeKup, True)
    Private lblTipDok As New Label
    Private lblImeTipDok As New Label
    Private WithEvents txtTipDok As New TugaSifra("TipDok", 11, lblImeTipDok, True)
    Private lblKomercKako As New Label
    Private WithEvents txtKomercKako As New OpstTextBox
    Private lblGrKup As New Label
    Private lblImeGrKup As New Label
    Private WithEvents txtGrKup As New TugaSifra("GrKup", 11, lblImeGrKup, True)
    Private txtPatnik As New TugaSifra("Patnici", 6, lblImePatnik)
    Private lblNivo As New Label
    Private lblImeNivo As New Label
    Private txtNivo As New TugaSifra("Nivo", 6, lblImeNivo)
    Private grpBox As New GroupBox
    Private grpBoxD As New GroupBox

    Private lblReg As New Label
    Private lblGradovi As New Label
    Private lblKta As New Label
    Private lblOE As New Label

    Private lstReg As New OpstChkListBox
    Private lstGradovi As New OpstChkListBox
    Private lstKta As New OpstChkListBox
    Private lstOE As New OpstChkListBox

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, True)

    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'PodgPobKupDatum
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = ""

    End Sub

End Class
