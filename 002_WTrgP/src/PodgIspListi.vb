' Builds the parameter screen for payment lists, and its layout and report call both depend on
' TekParam.Drzava. For "SR" it shows a radio pair inside grboxIzbor and calls
' IzvOtkup.IsplatniListiSR. For any other value it adds a private-person field, a document-type
' field and a per-article checkbox, then calls IzvOtkup.IsplatniListi with the fixed OrgEd and
' SifraDok. NacrtajEkran, IminjataPostavi and IzvrsiPrikaz each test Drzava the same way, so a
' control used in one branch is only placed or named in that same branch. DrugoLoad sets the
' defaults that IzvrsiPrikaz reads.
Option Strict Off
Option Explicit On

Public Class PodgIspListi

	Private GreskaProv As New ErrorProvider
	Dim lblDatum As New Label
	Dim lblDatumDo As New Label
	Dim lblCh As New Label

	Dim WithEvents txtDatum As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
	Dim WithEvents txtDatumDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

	Dim chSoPresmetanDanok As New OpstCheckBox

	''' <summary>
	''' Passed unchanged to IsplatniListi, and no control on the form edits it.
	''' </summary>
	Dim OrgEd As Integer = 301 '301-ta e sistemska za vo uvoz - prenosnici
	Dim SifraDok As Integer = 2 '290=301-10-1 i za izvadaci (broj 2)

	Dim lblKDrugo1 As New Label
	Dim lblImeKDrugo1 As New Label
	Dim WithEvents txtKDrugo1 As New TugaSifra("KDrugo1", 6, lblImeKDrugo1, GreskaProv)

	Dim WithEvents btnEvOtkup As New OpstRadioButton
	Dim WithEvents btnIzvIspl As New OpstRadioButton

	Dim WithEvents PoArt As New OpstCheckBox

	Dim WithEvents grboxIzbor As New System.Windows.Forms.GroupBox
	Dim WithEvents grboxInvOpt As New System.Windows.Forms.GroupBox

	Dim lblPriv_Lice As New Label
	Dim lblDodPriv_Lice As New Label
	Dim lblDodPriv_LiceDolu As New Label
	''' <summary>
	''' A one-character field that is placed on the form only when Drzava is not "SR".
	''' </summary>
	Dim WithEvents txtPriv_Lice As New StrTextBox(1, "1234 ", True, GreskaProv)

	Dim lblKTipDok As New Label
	Dim lblImeKTipDok As New Label
	''' <summary>
	''' Gets Nothing instead of GreskaProv, so its errors are not shown through the form's
	''' ErrorProvider.
	''' </summary>
	Dim WithEvents txtKTipDok As New TugaSifra("TipDok", 6, lblImeKTipDok, Nothing)

	Sub New(ByVal AktMoznost As String)

		MyBase.New("", AktMoznost)

		Me.InitializeComponent()

	End Sub

	Protected Overrides Function ImeInterno() As String
		Return ImeNaUserot & "IspListi"
	End Function
	Protected Overrides Function PregledKadeDef() As String
		Return "G"
	End Function

	Protected Overrides Sub NacrtajEkran()
		GreskaProv.ContainerControl = Me

		OpstiPodatociForma("meni-kart_art", 1500, fontTekNum, 9, 980)


        SetirajParamForma(TipoviMaski.Gusta)


		NovContainer(Me.pnlLev)

		NovBezGroup()
		NadoluTekMe(0.01)
		DodPoleMe("m-datumod", 8, Me.lblDatum, Me.txtDatum)
		DodPoleMe("m-datdo", 8, Me.lblDatumDo, Me.txtDatumDo)

		DodPoleOpisMe("punkt", 6, lblKDrugo1, txtKDrugo1, lblImeKDrugo1, 10)

		' The SR path never places txtPriv_Lice or txtKTipDok, and IzvrsiPrikaz reads them only
		' outside SR.
		If TekParam.Drzava <> "SR" Then
			DodPoleMe("priv-lice", 2, lblPriv_Lice, txtPriv_Lice, lblDodPriv_Lice, "priv-lice-opis")
			DodLabelaMe("priv-lice-opis-dolu", lblDodPriv_LiceDolu)

			NadoluTekMe(0.5)

			DodPoleOpisMe("iskl-tip-dok", 6, lblKTipDok, txtKTipDok, lblImeKTipDok, 10)
		End If

		ZavrsiNovBezGroup()

		' grboxIzbor holds different content by country: the two radio buttons for "SR", otherwise
		' the PoArt checkbox.
		If TekParam.Drzava = "SR" Then
			NovGroup(Me.grboxIzbor)

			DodPoleRadio("m-evotkup", Me.btnEvOtkup)
			DodPoleRadio("m-izvispl", Me.btnIzvIspl)

			ZavrsiGroup(200)
		Else
			NadoluTekMe(0.01)
			NovGroup(Me.grboxIzbor)
			DodPoleCheckBox("p-po_art", Me.PoArt)
			ZavrsiGroup(200)

			NadoluTekMe(0.01)
		End If

		NovContainer(Me.pnlDesen)


		DefContainer()

	End Sub

	Protected Overrides Sub DrugoLoad()
		chSoPresmetanDanok.Text = resTek.GetStrRob("p-check")

		' Only the start date defaults to today, and txtDatumDo stays empty.
		txtDatum.Value = Today

		IminjataPostavi()

		Me.btnEkran.Checked = True
        ' Both PoArt and btnEvOtkup are checked whatever the country, although only one of them is
        ' on the screen, so each branch of IzvrsiPrikaz sees its own default.
        Me.PoArt.Checked = True
        Me.ActiveControl = Me.txtDatum
        Me.btnEvOtkup.Checked = True
    End Sub

	Private Sub IminjataPostavi()
		Me.btnEkran.Name = "bEkran"
		Me.btnPreview.Name = "bPreview"
		Me.btnPrint.Name = "bPrint"

		' Same Drzava test as in NacrtajEkran, so only a placed control is renamed.
		If TekParam.Drzava <> "SR" Then
			Me.txtKTipDok.Name = "tKTipDok"
		End If
	End Sub
	Protected Overrides Sub NaknPoPotv()
		Me.ActiveControl = txtDatum
	End Sub
	Protected Overrides Function TocnaVisina() As Integer
		' A fixed height, unlike forms that scale it through ZgolemenaVisina.
		Return 650
	End Function

	Protected Overrides Sub IzvrsiPrikaz()
		Dim pop_ode As String
		Dim evot_izvisp As Boolean
		' The default "N" becomes "D" when PoArt is checked, so with the load defaults the non-SR
		' report gets "D".
		pop_ode = "N"

		' The radio pair is exclusive, so False here means btnIzvIspl is the one chosen; the value
		' is used only in the SR call.
		If Me.btnEvOtkup.Checked = True Then
			evot_izvisp = True
		Else
			evot_izvisp = False
		End If

		If Me.PoArt.Checked = True Then
			pop_ode = "D"
		End If

		If TekParam.Drzava = "SR" Then
			' The SR call takes no OrgEd or SifraDok, and its end date comes last, after the radio
			' choice.
			IzvOtkup.IsplatniListiSR(KadeIzv, txtDatum.Text, Me.txtKDrugo1.Text, evot_izvisp, Me.txtDatumDo.Text)
		Else
			' The fixed OrgEd and SifraDok go first, followed by the date texts, the point code,
			' the per-article flag, the private-person text and the document-type code.
			Call IzvOtkup.IsplatniListi(KadeIzv, OrgEd, SifraDok, txtDatum.Text, txtDatumDo.Text, Me.txtKDrugo1.Text, pop_ode, Me.txtPriv_Lice.Text, txtKTipDok.Text)
		End If
	End Sub

	Protected Overloads Overrides Function DefMeniLevo() As String()
		Dim opcii() As String
		Dim bop_nal() As String
		bop_nal = New String() {"", "a-sost_ambalaza", "a-kart_ambalaza", "a-spec_sostamb"}
		Return opcii
	End Function
End Class
