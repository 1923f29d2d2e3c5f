Partial Class PodgMeso
    Private GreskaProv As New ErrorProvider
    Private lblOrgEd, lblImeGOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblImeGOrgEd, True)
    Private lblDist, lblImeDist As New Label
    Private WithEvents txtDist As New TugaSifra("GrOrg", 6, lblImeDist, True)
    Private lblOd, lblDo As New Label
    Private WithEvents txtOd, txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox, lblch As New Label
    Private lblOrgEd1, lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, True)
    Private lblArtOd, lblImeArtOd As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArtOd)
    Private lblTipDok, lblImeTipDok As New Label
    Private WithEvents txtTipDok As New TugaSifra("TipDok", 6, lblImeTipDok)
    Private lblKom, lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom)
    Private lblKup, lblImeKup As New Label
    Private WithEvents txtKup As New TugaSifra("Komint", 6, lblImeKup)
    Private lblPrikProd As New Label
    Private WithEvents chPrikProd As New OpstCheckBox
    Private lblPrikCena As New Label
    Private WithEvents chPrikCena As New OpstCheckBox
    Private lblDanok As New Label
    Private chDanok As New OpstCheckBox
    Private lblPodelba As New Label
    Private WithEvents txtPodelba As New OpstTextBox
    Private lblPodgrupa, lblImePodg As New Label
    Private WithEvents txtPodgrupa As New TugaSifra("Podgrupi", lblImePodg, , True)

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
        Me.Name = "MaskTarifi"

    End Sub

End Class
