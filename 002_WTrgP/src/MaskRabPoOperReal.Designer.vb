Partial Class MaskRabPoOperReal
	Inherits MaskOpst

	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(disposing)
	End Sub

	Private components As System.ComponentModel.IContainer

	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(656, 365)
		Me.Name = "MaskArt"
	End Sub

	Private GreskaProv As New ErrorProvider
	Private lblOrgEd As New Label
	Private lblImeOE As New Label
	Private lblLegenda As New Label
	Private WithEvents txtSifOE As New TugaSifra("OrgEd", 6, lblImeOE, GreskaProv)
	Private lblBrDok As New Label
	Private WithEvents txtBrDok As New OpstTextBox
	Private lblRabotnik As New Label
	Private lblImeRabotnik As New Label
	Private WithEvents txtRabotnik As New TugaSifra("Rabotnik", 6, lblImeRabotnik, GreskaProv, False)
	Private lblMasina As New Label
	Private lblImeMasina As New Label
	Private WithEvents txtMasina As New TugaSifra("Masini", 15, lblImeMasina, True, GreskaProv, True)
	Private lblPriklMasina As New Label
	Private lblImePriklMasina As New Label
	Private WithEvents txtPriklMasina As New TugaSifra("Masini", 15, lblImePriklMasina, True, GreskaProv, True)
	Private lblDatum_Real As New Label
	Private WithEvents txtDatum As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
	Private lblBroj_Plan As New Label
	Private WithEvents txtBroj_Plan As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
	Private WithEvents txtRbrPozicReal As New OpstTextBox
	Private WithEvents txtDatum_Realiz As New OpstTextDatum(DatumTextBox.OgranicuvanjaDatum.Standardno)
	Private txtImeTrosokMesto As New OpstTextBox
	Private WithEvents txtTrosokMesto As New TugaSifra("TrosokMesto", 6, txtImeTrosokMesto, GreskaProv)
	Private txtImeDivizii As New OpstTextBox
	Private WithEvents txtDivizii As New TugaSifra("Divizii", 6, txtImeDivizii, GreskaProv)
	Private txtImeOperac As New OpstTextBox
	Private WithEvents txtOperac As New TugaSifra("Operac", 6, txtImeOperac, GreskaProv)
	Private WithEvents txtPodOperac As New OpstTextBox
	Private txtImePodOperac As New OpstTextBox
	Private WithEvents txtRabCasovi As New OpstTextBox
	Private WithEvents txtIzvrsenaKolicina As New OpstTextBox
	Private WithEvents txtUslovi As New StrTextBox(1, "21", False, GreskaProv)
	Private WithEvents txtKontrolKolic As New OpstTextBox
	Private txtImeRab As New OpstTextBox
	Private WithEvents txtRab As New TugaSifra("Rabotnik", 6, txtImeRab, GreskaProv, True)
	Private txtImeMas As New OpstTextBox
	Private WithEvents txtMas As New TugaSifra("Masini", 15, txtImeMas, GreskaProv, True)
	Private txtImePrikMas As New OpstTextBox
	Private WithEvents txtPrikMas As New TugaSifra("Masini", 15, txtImePrikMas, GreskaProv, True)
	Private lblDelovGod As New Label
	Private WithEvents txtDelovGod As New NumTextBox(4)
	Private grboxOsn As New GroupBox
	Private grboxTab As New GroupBox
	Private lblResSrabKolic As New Label
	Public lblSrabKolic As New Label
	Private WithEvents lstStavReal As NasLstEd
End Class
