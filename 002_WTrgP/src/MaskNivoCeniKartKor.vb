' Edits a BazaNivoCeniKartKor record through two text boxes. The object raises DodeliOdObj to push
' its Sifra and Ime into the boxes, and leaving txtIme writes Ime back. OdPocetok resets the
' object with Odnovo and then makes that same copy by calling the handler directly.
Partial Public Class MaskNivoCeniKartKor
	Private WithEvents MoiNivoCeniKartKor As BazaNivoCeniKartKor
	Dim sPoraka As String = ""

	Public Sub New(ByVal LokObj As BazaNivoCeniKartKor, ByVal AktMoznost As String)
		MyBase.New(LokObj, AktMoznost)

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		MoiNivoCeniKartKor = LokObj
		' The designer-made txtSifra is replaced after InitializeComponent by a Kluc bound to the
		' same object and the four navigation buttons, so MoiNivoCeniKartKor must be assigned
		' first.
		txtSifra = New Kluc("NivoCeniKartKor", 4, MoiNivoCeniKartKor, _
							cmdNazad, cmdNapred, cmdPrv, cmdPosleden)

		'Add any initialization after the InitializeComponent() call

	End Sub

	Protected Overrides Sub NacrtajEkran()
		GreskaProv.ContainerControl = Me
		OpstiPodatociForma("meni-kdr1", 550, fontTekNum, 9)
		SetirajParamForma(TekProm.TipoviMaski.Mala)
		NovGroup(grboxOsn)
		DodPole("Sifra", 3, lblSifra, txtSifra)
		DodPole("Ime", 30, lblIme, txtIme)
		ZavrsiGroup(624)
	End Sub
	Protected Overrides Sub DrugoLoad()
		Me.ActiveControl = txtSifra
	End Sub

	Protected Overrides Sub OdPocetok()
		MoiNivoCeniKartKor.Odnovo()
		MoiNivoCeniKartKor_DodeliOdObj()
		' Focus moves to the code box only when it is both visible and enabled.
		If txtSifra.Visible And txtSifra.Enabled Then
			Me.ActiveControl = txtSifra
		End If
	End Sub
	Private Sub MoiNivoCeniKartKor_DodeliOdObj() Handles MoiNivoCeniKartKor.DodeliOdObj
		With MoiNivoCeniKartKor
			txtSifra.Text = .Sifra
			txtIme.Text = .Ime
		End With
	End Sub
	Private Sub txtIme_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtIme.Validated
		MoiNivoCeniKartKor.Ime = txtIme.Text
	End Sub
	Protected Overrides Function DefMeniLevo() As String()
		' Dim sMeni(14) gives 15 slots, indexes 0 to 14; entries of "-" sit between the groups of
		' menu keys.
		Dim sMeni(14) As String
		sMeni(0) = "a-vnes_kor"
		sMeni(1) = "a-tipkartkor"
		sMeni(2) = "-"
		sMeni(3) = "a-nivocenikartkor"
		sMeni(4) = "a-cenkartkor"
		sMeni(5) = "-"
		sMeni(6) = "a-pregl_kor"
		sMeni(7) = "-"
		sMeni(8) = "a-dnizv_kor"
		sMeni(9) = "a-spec_kor"
		sMeni(10) = "a-kart_kor"
		sMeni(11) = "-"
		sMeni(12) = "a-kartprom"
		sMeni(13) = "a-kartupl"
		sMeni(14) = "a-grpuplkor"
		Return sMeni
	End Function
End Class
