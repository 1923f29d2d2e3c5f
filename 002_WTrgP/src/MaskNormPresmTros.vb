' Edits a BazaNormPresmTros record. When a text box is validated, it writes its trimmed value into
' the matching property of the object. The object's DodeliOdObj event copies back only the two
' price values. NacrtajEkran lays out six code fields with name labels plus a price field, and
' DrugoLoad then sets focus and the conditions description. OdPocetok resets the object and blanks
' every box and label. The sub-operation code is checked together with the current operation code
' through BazaPodOperac, and F12 on that box opens a chooser filtered by the operation code.
Partial Public Class MaskNormPresmTros
	Private WithEvents MojNormPresmTros As BazaNormPresmTros
	Dim bGridAktiven As Boolean = False
	Dim sPoraka As String = ""

	Public Sub New(ByVal LokObj As BazaNormPresmTros, _
						ByVal AktMoznost As String)
		MyBase.New(LokObj, True, AktMoznost)

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		MojNormPresmTros = LokObj
	End Sub

	Protected Overrides Sub NacrtajEkran()
		Dim fontNumLok As Font = New Font(fontTekNum, 10)
		Dim fontLok As Font = New Font(fontTek, 10)
		GreskaProv.ContainerControl = Me
		OpstiPodatociForma("meni-lpopis", 570, fontTekNum, 9)
		SetirajParamForma(TekProm.TipoviMaski.Sredna)

		NovGroup(grboxOsn)

		DodPoleOpis("operacija", 4, lblSif_Oper, txtSif_Oper, lblImeSif_Oper, 30)
		DodPoleOpis("podoperacija", 4, lblPodOperac, txtPodOperac, lblImePodOperac, 30)
		DodPoleOpis("vid-masina", 4, lblSifra_MasVid, txtSifra_MasVid, lblImeMas_Vid, 30)
		DodPoleOpis("vid-prikl-masina", 4, lblSifra_MasVidPrikl, txtSifra_MasVidPrikl, lblImeMas_VidPrikl, 30)
		DodPoleOpis("a-rab-mesto", 4, lblSif_RabMesto, txtSif_RabMesto, lblIme_RabMesto, 30)

		DodPoleOpis("uslovi", 2, lblUslovi, txtUslovi, lblOpis, 30)

		NadoluTek(0.8)
		DodPole("cena-po-izv-kolic", 6, lblCenaIzvrsenaKolic, txtCenaIzvrsenaKolic)
		NadoluTek(1)
		ZavrsiGroup(520)

		NovBezGroup()

		' All six code boxes are flagged DelOdKluc; the price box is not.
		txtSif_Oper.DelOdKluc = True
		txtSifra_MasVid.DelOdKluc = True
		txtSif_RabMesto.DelOdKluc = True
		txtUslovi.DelOdKluc = True
		txtPodOperac.DelOdKluc = True
		txtSifra_MasVidPrikl.DelOdKluc = True
		fontNumLok.Dispose()
		fontLok.Dispose()
	End Sub
	Protected Overrides Sub DrugoLoad()
		Me.ActiveControl = txtSif_Oper
		With grboxOsn
			' Shifts the main group 10 pixels down after the layout has been built.
			.Top += 10
		End With
		lblOpis.Text = resTek.GetStrRob("uslovi-opis")
	End Sub
	Protected Overrides Function DrugoProveriAkc() As Boolean
		Return ProveriStavki()
	End Function

	Private Function ProveriStavki() As Boolean
		' Always returns True, so these checks never block acceptance.
		Return True
	End Function
	Protected Overrides Sub OdPocetok()
		MojNormPresmTros.Odnovo()
		MojNormPresmTros_DodeliOdObj()
		' resetControls runs after the copy from the object, so the two price boxes just filled by
		' DodeliOdObj end up blank as well.
		resetControls()
		Me.ActiveControl = txtSif_Oper
	End Sub
	Private Sub resetControls()
		txtCenaIzvrsenaKolic.Text = ""
		txtCenaPoCas.Text = ""
		txtSif_Oper.Text = ""
		txtSifra_MasVid.Text = ""
		txtUslovi.Text = ""
		txtSif_RabMesto.Text = ""
		lblImeSif_Oper.Text = ""
		lblImeMas_Vid.Text = ""
		lblIme_RabMesto.Text = ""
		txtPodOperac.Text = ""
		lblImePodOperac.Text = ""
		txtSifra_MasVidPrikl.Text = ""
		lblImeMas_VidPrikl.Text = ""
	End Sub
	Private Sub MojNormPresmTros_DodeliOdObj() Handles MojNormPresmTros.DodeliOdObj
		' Konv.ObjVoStr turns the object's values into text; the matching Validated handlers
		' convert back with Konv.ObjVoDec.
		txtCenaIzvrsenaKolic.Text = Konv.ObjVoStr(MojNormPresmTros.CenaIzvrsenaKolic)
		txtCenaPoCas.Text = Konv.ObjVoStr(MojNormPresmTros.CenaPoCas)
	End Sub
	Protected Overrides Function MozeKopceNavig() As Boolean
		Return False
	End Function
	Protected Overrides Function MozeKopcePregled() As Boolean
		Return True
	End Function
	Protected Overrides Function MozePreviewNavig() As Boolean
		' Preview navigation is allowed unless bGridAktiven is set.
		If bGridAktiven Then Return False
		Return True
	End Function

	Private Sub txtSif_Oper_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSif_Oper.Validated
		MojNormPresmTros.Sif_Oper = txtSif_Oper.Text.Trim
	End Sub
	Private Sub txtSifra_MasVid_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSifra_MasVid.Validated
		MojNormPresmTros.Sifra_MasVid = txtSifra_MasVid.Text.Trim
	End Sub
	Private Sub txtSifra_MasVidPrikl_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSifra_MasVidPrikl.Validated
		MojNormPresmTros.Sifra_MasVidPrikl = txtSifra_MasVidPrikl.Text.Trim
	End Sub

	Private Sub txtSif_RabMesto_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSif_RabMesto.Validated
		MojNormPresmTros.Sif_RabMesto = txtSif_RabMesto.Text.Trim
	End Sub
	Private Sub txtUslovi_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtUslovi.Validated
		MojNormPresmTros.Uslovi = txtUslovi.Text.Trim
	End Sub
	Private Sub txtCenaPoCas_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCenaPoCas.Validated
		MojNormPresmTros.CenaPoCas = Konv.ObjVoDec(txtCenaPoCas.Text.Trim)
	End Sub

	Private Sub txtPodOperac_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPodOperac.Validated
		' An empty box clears any earlier Sif_PodOper from the object, along with its error mark
		' and shown name.
		If txtPodOperac.Text.Trim <> "" Then
			Dim ObjPodO As New BazaPodOperac
			' Podigni gets both the operation code and the sub-operation code, so the result
			' depends on what txtSif_Oper holds at this moment. On failure the object's value and
			' the shown name are cleared, and focus returns here with the text selected.
			If ObjPodO.Podigni(txtSif_Oper.Text.Trim, txtPodOperac.Text.Trim) Then
				lblImePodOperac.Text = ObjPodO.ImePodOper
				MojNormPresmTros.Sif_PodOper = txtPodOperac.Text.Trim
				GreskaProv.SetError(txtPodOperac, "")
			Else
				GreskaProv.SetError(txtPodOperac, resTek.GetStrRob("nepostoi"))
				MojNormPresmTros.Sif_PodOper = ""
				lblImePodOperac.Text = ""
				txtPodOperac.SelectAll()
				Me.ActiveControl = txtPodOperac
			End If
		Else
			MojNormPresmTros.Sif_PodOper = ""
			lblImePodOperac.Text = ""
			GreskaProv.SetError(txtPodOperac, "")
		End If
	End Sub

	Private Sub txtCenaIzvrsenaKolic_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCenaIzvrsenaKolic.Validated
		MojNormPresmTros.CenaIzvrsenaKolic = Konv.ObjVoDec(txtCenaIzvrsenaKolic.Text.Trim)
	End Sub


	Protected Overrides Function TocnaVisina() As Integer
		Return 400
	End Function
	Protected Overrides Sub CistPregled()
		Call IzvMatic.PreglNormVidOper("G")
	End Sub
	Private Sub txtPodOperac_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPodOperac.KeyDown
		If e.KeyCode = Keys.F12 Then
			' The chooser gets the current operation code and "S"; its Odbrano text is read before
			' the form is disposed.
			Dim ObjTip As frmMatic = New frmMatic("PodOperac", txtSif_Oper.Text.Trim, "S")
			ObjTip.ShowDialog()
			Dim sOdbrano As String = ObjTip.Odbrano
			ObjTip.Dispose()
			If sOdbrano <> "" Then
				' Only the part before the first space is kept. For "12 ABC" iPrv_Space is 2 and
				' the box gets "12". A leading space (index 0) or no space at all leaves the whole
				' string, only trimmed.
				Dim iPrv_Space As Integer = sOdbrano.IndexOf(" ")
				If iPrv_Space > 0 Then sOdbrano = sOdbrano.Substring(0, iPrv_Space)
				txtPodOperac.Text = sOdbrano.Trim
				SendKeys.Send(Chr(13))
			End If
		End If
	End Sub
End Class
