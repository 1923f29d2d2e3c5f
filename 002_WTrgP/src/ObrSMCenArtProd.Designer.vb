Partial Class ObrSMCenArtProd
	Inherits ObrOpst

	Private GreskaProv As New System.Windows.Forms.ErrorProvider
	Private grboxOsn As New System.Windows.Forms.GroupBox
	Private grboxTek As New System.Windows.Forms.GroupBox
	Private grboxUslovi As New System.Windows.Forms.GroupBox

	Private lblArt As New System.Windows.Forms.Label
	Private lblImeArt As New System.Windows.Forms.Label
	Private WithEvents txtArt As New TugaSifra("KatArt", 6, lblImeArt, GreskaProv)

	Private lblIDCen As New System.Windows.Forms.Label
	Private WithEvents txtIDCen As New System.Windows.Forms.Label
	Private lblImeCen As New System.Windows.Forms.Label
	Private WithEvents txtImeCen As New OpstTextBox
	Private lblVaziOd As New System.Windows.Forms.Label
	Private txtVaziOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
	Private lblVaziDo As New System.Windows.Forms.Label
	Private txtVaziDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
	Private WithEvents optRedoven As New OpstRadioButton
	Private lblAkciski As New System.Windows.Forms.Label
	Private WithEvents optAkciski As New OpstRadioButton
	Private lblAktiven As New System.Windows.Forms.Label
	Private WithEvents chkAktiven As New OpstCheckBox
	Private WithEvents cmdNovCen As New System.Windows.Forms.Button
	Private WithEvents cmdEditCen As New System.Windows.Forms.Button
	Private WithEvents cmdBrowse As New System.Windows.Forms.Button
	Private lblTekOperac As New System.Windows.Forms.Label

	Private lblCenaProd As New System.Windows.Forms.Label
	Private lblRabat As New System.Windows.Forms.Label
	Private lblKask As New System.Windows.Forms.Label
	Private lblDodaj As New System.Windows.Forms.Label
	Private lblNaFakt As New System.Windows.Forms.Label
	Private lblAktivenStav As New System.Windows.Forms.Label
	Private lblCenID As New System.Windows.Forms.Label
	Private WithEvents txtCenaProd As New NumTextBox("+0")
	Private WithEvents txtCenID As New NumTextBox("+0")

	Private WithEvents txtId1 As New OpstTextBox
	Private WithEvents txtIme1 As New OpstTextBox
	Private WithEvents txtRedAkc1 As New OpstTextBox
	Private WithEvents txtAktiven1 As New OpstTextBox
	Private WithEvents txtPrazen1 As New OpstTextBox
	Private WithEvents txtCenaProd1 As New NumTextBox
	Private WithEvents txtCenId1 As New NumTextBox
	Private WithEvents txtVaziOd1 As New OpstTextBox
	Private WithEvents txtVaziDo1 As New OpstTextBox

	Private bSifraOdnadvor As String = ""

	Private WithEvents lstCenDob As NasLstEd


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
		components = New System.ComponentModel.Container
	End Sub

End Class
