Partial Class PodgDevFra

    Dim GreskaProv As New ErrorProvider, txtPoraka As New TextBox

    Dim lblKontrBr As New Label, chKontrBr As New OpstCheckBox

    Dim lblOrgEd As New Label, lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Dim lblSifraDok As New Label, lblImeDok As New Label
    Private WithEvents txtSifraDok As New TugaSifra("TipDok", 6, lblImeDok, GreskaProv)
    Dim lblSifraNar As New Label, lblImeNar As New Label
    Private WithEvents txtSifraNar As New TugaSifra("TipNarac", 6, lblImeNar, GreskaProv)
    Dim lblBrDok As New Label
    Private WithEvents txtBrDok As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtBrDokDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Dim grboxSelect As New GroupBox, grboxDrugo As New GroupBox
    Dim lblBrKopii As New Label
    Private WithEvents txtBrKopii As New NumTextBox("+")

    Private WithEvents optEng As New OpstRadioButton
    Private WithEvents optRus As New OpstRadioButton
    Private WithEvents optSrp As New OpstRadioButton
    Private WithEvents optMak As New OpstRadioButton

    Dim grboxJazik As New GroupBox
    Dim lblSmOd As New Label
    Private WithEvents txtSmOd As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtSmDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Dim lblDat As New Label
    Private WithEvents txtDat As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim lblLoadingDate As New Label
    Private WithEvents txtLoadingDate As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim lblPecDat As New Label
    Dim chPecDat As New OpstCheckBox

    Dim optFakt As New OpstRadioButton
    Private WithEvents optPakL As New OpstRadioButton
    Dim optIzjava As New OpstRadioButton
    Dim optQualCert As New OpstRadioButton
    Dim optConfStat As New OpstRadioButton
    Dim optDekl As New OpstRadioButton
    Dim optPakLCarBr As New OpstRadioButton
    Dim optSpecif As New OpstRadioButton
    Dim grboxOpt As New GroupBox

    Dim optKolicina As New OpstRadioButton, optBTezina As New OpstRadioButton
    Dim optNTezina As New OpstRadioButton
    Dim optKomPak As New OpstRadioButton, optTransPak As New OpstRadioButton
    Dim grboxCeniZa As New GroupBox

    Dim lblPrikVredn As New Label
    Private WithEvents chPrikVredn As New OpstCheckBox

    Private components As System.ComponentModel.IContainer
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub 'Dispose


    <DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

End Class
