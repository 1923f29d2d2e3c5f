Partial Class ObrFormIsprKons
    Inherits ObrOpst

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Private GreskaProv As New ErrorProvider
    Private lblSifOe As New Label
    Private lblImeOe As New Label
    Private lblDatumOd As New Label
    Private lblPrikazi As New Label
    Private lblKopii As New Label
    Private WithEvents txtSifOe As New TugaSifra("OrgEd", 3, lblImeOe, Nothing)
    Private lblKom As New Label
    Private lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, GreskaProv)
    Private WithEvents txtDatumOd As New DatumTextBox
    Private WithEvents txtDatumDo As New DatumTextBox
    Private txtKopii As New NumTextBox(NumTextBox.FormatirackiOpcii.Defaultot, 1)
    Private WithEvents cmdPrik As New Button
    Private WithEvents optOtvoreni As New OpstCheckBox
    Private WithEvents optZatvoreni As New OpstCheckBox
    Private grboxOsn As New GroupBox
    Private grboxEkst As New GroupBox
    Private WithEvents optNisto As New OpstRadioButton
    Private WithEvents optEkr As New OpstRadioButton
    Private WithEvents optPrn As New OpstRadioButton
    Private WithEvents grboxPec As New GroupBox
    Private lbltxtSuma As New Label
    Private lblLegenda As New Label
    Private WithEvents txtPlus As New OpstTextBox
    Private WithEvents txtOeDokBroj As New OpstTextBox
    Private WithEvents txtDatum As New OpstTextBox
    Private WithEvents txtDokrID As New OpstTextBox
    Private WithEvents txtSifDok As New OpstTextBox
    Private WithEvents txtBrDok As New OpstTextBox
    Private WithEvents txtIdentif_Br As New OpstTextBox
    Private WithEvents txtMagVrDan As New NumTextBox
    Private txtImeArt As New OpstTextBox
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, txtImeArt, Nothing)
    Private WithEvents txtMagCena As New NumTextBox
    Private WithEvents txtKolic As New NumTextBox
    Private WithEvents txtKolicSega As New NumTextBox
    Private WithEvents txtVrSega As New NumTextBox
    Private pnlStavki As New Panel
    Private WithEvents MojList As NasLstEd

End Class
