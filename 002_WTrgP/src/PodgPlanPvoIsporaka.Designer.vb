Partial Class PodgPlanPvoIsporaka
    Private GreskaProv As New ErrorProvider
    Private lblArt, lblImeArt As New Label
    Private WithEvents txtArt As New TugaSifra("KatArt", 6, lblImeArt, GreskaProv)
    Private lblOrgEd, lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblReg, lblImeReg As New Label
    Private WithEvents txtReg As New TugaSifra("Gregion", 5, lblImeReg, Nothing)
    Private lblRegDo, lblImeRegDo As New Label
    Private WithEvents txtRegDo As New TugaSifra("Gregion", 5, lblImeRegDo, Nothing)
    Private lblKojaIsp, lblOpisKojaIsp As New Label
    Private WithEvents txtKojaIsp As New StrTextBox(1, "120", False, GreskaProv)
    Private lblKom, lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)
    Private lblKomDo, lblImeKomDo As New Label
    Private WithEvents txtKomDo As New TugaSifra("Komint", 6, lblImeKomDo, Nothing)
    Private lblPodr As New Label
    Private WithEvents lstPodr As New OpstListBox
    Private lblOd, lblOpisOd As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblDate1, lblOpisDate1 As New Label
    Private WithEvents txtDate1 As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblDate2, lblOpisDate2 As New Label
    Private WithEvents txtDate2 As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblLok As New Label
    Private WithEvents txtLok As New OpstTextBox
    Private lblBezRelac As New Label
    Private WithEvents chBezRelac As New OpstCheckBox
    Private lblDodDirDistr, lblDirDistr As New Label
    Private WithEvents txtDirDistr As New StrTextBox(1, "ND ", False, GreskaProv)
    Private lblTipNar, lblImeTipNar As New Label
    Private WithEvents txtTipNar As New TugaSifra("TipNarac", 6, lblImeTipNar, Nothing)
    Private lblGr, lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblDob, lblImeDob As New Label
    Private WithEvents txtDob As New TugaSifra("Komint", 6, lblImeDob, Nothing)
    Private WithEvents optCelosen, optStandard, optKratok As New OpstRadioButton
    Private grboxOpt As New GroupBox

    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not (components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"
    End Sub
End Class
