''' <summary>
''' Builds a parameter screen with a date range, a "check" box, an organisational-unit code, a
''' grouping choice and, for the fiscal variant only, a cash-register number and a per-card detail
''' box. The constructor fixes the variant once, and both the layout and IzvrsiPrikaz branch on it.
''' IzvrsiPrikaz passes the collected values to IzvDM5.PreglFiskProm only for the fiscal variant, so
''' the bank variant produces no output in this code. Changing either date clears the check box, and
''' output goes only to the screen.
''' </summary>
Public Class PodgFiskPromWAPT

	Private GreskaProv As ErrorProvider = New ErrorProvider
	Private lblOrgEd As New Label, lblImeOrgEd As New Label
	Private WithEvents txtOrgEd As TugaSifra = New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
	Private lblOd As New Label, lblDo As New Label, lblCh As New Label
	Private WithEvents txtOd As DatumTextBox = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
	Private WithEvents txtDo As DatumTextBox = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
	Private chSite As OpstCheckBox = New OpstCheckBox
	Private lblBrKasa As Label = New Label
	Private WithEvents txtBrKasa As NumTextBox = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)

	Private grboxOpt As GroupBox = New GroupBox
	Private WithEvents optPoOrgEd As OpstRadioButton = New OpstRadioButton
	Private WithEvents optPoDatumi As OpstRadioButton = New OpstRadioButton
	Private WithEvents chDetaliKartici As OpstCheckBox = New OpstCheckBox

	Private bKojRep As KojRepE

	Private Enum KojRepE
		Fiskalen
		Banka
	End Enum

	Public Sub New(ByVal AktMoznost As String, ByVal wKojReport As String)
		MyBase.New("", AktMoznost)

		' The comparison ignores case, so "fisk" also selects Fiskalen and any other text selects
		' Banka; passing Nothing makes ToUpper throw.
		If wKojReport.ToUpper = "FISK" Then bKojRep = KojRepE.Fiskalen Else bKojRep = KojRepE.Banka
		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
	End Sub

	Protected Overrides Sub NacrtajEkran()
		GreskaProv.ContainerControl = Me
		OpstiPodatociForma("meni-anal_fin_dok", 550, TekProm.fontTekNum, 9, 880)
		SetirajParamForma(TekProm.TipoviMaski.Gusta)
		NovContainer(pnlLev)

		NovBezGroup()

		NadoluTekMe(0.1)
		DodPoleMe("datum", 8, lblOd, txtOd)
		DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)

		DodPoleMe("prazen", 10, lblCh, chSite)
		chSite.Text = resTek.GetStrRob("p-check")

		' In the bank variant this field is never placed on the form, so its text stays empty and
		' IzvrsiPrikaz passes an empty register number.
		If bKojRep = KojRepE.Fiskalen Then DodPoleMe("m-brkasa", 5, lblBrKasa, txtBrKasa)
		DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

		ZavrsiNovBezGroup()

		NovGroupRadio(grboxOpt, pnlLev, "p-prik")
		DodPoleRadio("p-po_orged", Me.optPoOrgEd) : Me.optPoOrgEd.Width += 40
		DodPoleRadio("p-po_dat", Me.optPoDatumi) : Me.optPoDatumi.Width += 40
		' Grouping by organisational unit is preselected, so exactly one of the two options is
		' checked when the form opens.
		Me.optPoOrgEd.Checked = True

		If bKojRep = KojRepE.Fiskalen Then
			NadoluTek(1)
			DodPoleCheckBox("detali-po-kartici", chDetaliKartici)
		End If

		ZavrsiGroupRadio(250)
		NovContainer(pnlDesen)
		DefContainer()
	End Sub

	Private Sub DefKontrola()
		Me.ActiveControl = txtOd
	End Sub

	''' <summary>
	''' The range defaults to yesterday through today, and Preview, Print and XLS are hidden,
	''' leaving the screen option as the only output.
	''' </summary>
	Protected Overrides Sub DrugoLoad()
		DefKontrola()
		txtOd.Value = Today.AddDays(-1)
		txtDo.Value = Today
		btnEkran.Checked = True
		btnPreview.Visible = False
		btnPrint.Visible = False
		btnXLS.Visible = False
	End Sub

	Protected Overrides Sub NaknPoPotv()
		DefKontrola()
	End Sub

	Protected Overrides Function TocnaVisina() As Integer
		Return 520
	End Function

	Protected Overrides Sub IzvrsiPrikaz()
		Dim bOrgEd, bBrKasa As String
		Dim bBiloChecked As Boolean

		bBiloChecked = chSite.Checked

		' A code is passed only when it converts to a number above zero; for example, register "3"
		' is sent as "3", and anything else is sent as an empty string.
		If Konv.TxtVoInt(txtOrgEd.Text.Trim) > 0 Then bOrgEd = txtOrgEd.Text.Trim Else bOrgEd = ""
		If Konv.TxtVoInt(txtBrKasa.Text.Trim) > 0 Then bBrKasa = txtBrKasa.Text.Trim Else bBrKasa = ""

		If bKojRep <> KojRepE.Banka Then IzvDM5.PreglFiskProm("G", bBiloChecked, txtOd.Value, txtDo.Value, bBrKasa, bOrgEd, Me.optPoOrgEd.Checked, Me.optPoDatumi.Checked, Me.chDetaliKartici.Checked)
	End Sub

	''' <summary>
	''' Both date boxes share this handler, so any change to the range clears the check box and it
	''' has to be ticked again for the new dates.
	''' </summary>
	Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged, txtOd.ValueChanged
		chSite.CheckState = CheckState.Unchecked
	End Sub
End Class
