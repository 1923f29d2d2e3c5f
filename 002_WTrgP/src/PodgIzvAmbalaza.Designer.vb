Partial Class PodgIzvAmbalaza
    Inherits PodgOpst

    '//Dizajn vo vizuel studio:
    Private GreskaProv As New ErrorProvider
    Private lblDatum_Od As New Label
    Private WithEvents txtDatum_Od As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblDatum_Do As New Label
    Private WithEvents txtDatum_Do As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblOrgEd As New Label
    Private lblImeOrg As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 4, lblImeOrg, Nothing, True)
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing, True)
    Private lblAmbOd As New Label
    Private lblImeAmbOd As New Label
    Private WithEvents txtAmbOd As New TugaSifra("KatAmb", 6, lblImeAmbOd, Nothing, True)
    Private lblAmbDo As New Label
    Private lblImeAmbDo As New Label
    Private WithEvents txtAmbDo As New TugaSifra("KatAmb", 6, lblImeAmbDo, Nothing, True)
    Private lblArtOd As New Label
    Private lblImeArtOd As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArtOd, Nothing, True)
    Private lblArtDo As New Label
    Private lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing, True)
    Private lblDr4 As New Label
    Private lblImeDr4 As New Label
    Private WithEvents txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Private lblDr5 As New Label
    Private lblImeDr5 As New Label
    Private WithEvents txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)
    Private lblPod2 As New Label
    Private lblImePod2 As New Label
    Private WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)

    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'PodgIzvAmbalaza
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgIzvAmbalaza"

    End Sub

End Class
