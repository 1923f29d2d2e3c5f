''' <summary>
''' Edit form for a BazaTipAktivnost object, wired like MaskTarModel. The object passed in is shared
''' with the base form and with the key control, its DodeliOdObj event fills the key and name boxes,
''' and the name box writes back to the object on Validated. It uses the medium form type and
''' overrides TocnaVisina with a fixed 580.
''' </summary>
Public Class MaskTipAktivnosti

	Public Sub New(ByVal LokObj As BazaTipAktivnost, ByVal AktMoznost As String)
		MyBase.New(LokObj, AktMoznost)

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		MojTipAktivnost = LokObj

		txtTip_Akt = New Kluc("TipAktivnosti", 6, MojTipAktivnost, True, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
	End Sub

	Protected Overrides Sub NacrtajEkran()

		GreskaProv.ContainerControl = Me
		' Podesuvanje na pocetnite vrednosti

		OpstiPodatociForma("meni-OE", 550, TekProm.fontTekNum, 9)
		SetirajParamForma(TekProm.TipoviMaski.Sredna)

		NovGroup(grboxKluc)

		DodPole("m-tipakt", 5, lblTip_Akt, txtTip_Akt)
		DodPole("m-imeakt", 50, lblIme_Akt, txtIme)


		ZavrsiGroup(624)

	End Sub

	Protected Overrides Sub DrugoLoad()
		Me.ActiveControl = txtTip_Akt
	End Sub

	Protected Overrides Function TocnaVisina() As Integer
		Return 580
	End Function

	Protected Overrides Sub OdPocetok()
		MojTipAktivnost.Odnovo()
		' Called directly so the boxes show the values left after Odnovo, without relying on the
		' event.
		MojTipAktivnost_DodeliOdObj()

		' Unlike the other two forms, this sets focus to the key box without first checking that
		' it is visible and enabled.
		Me.ActiveControl = txtTip_Akt
	End Sub


	Private WithEvents MojTipAktivnost As BazaTipAktivnost

#Region " Vrski so BazaTipAktivnost "

	Private Sub MojTipAktivnost_DodeliOdObj() Handles MojTipAktivnost.DodeliOdObj
		With MojTipAktivnost
			' Convert.ToString turns both properties into text whatever type they are stored as.
			txtTip_Akt.Text = Convert.ToString(.Tip_Akt)
			txtIme.Text = Convert.ToString(.Ime_Akt)
		End With
	End Sub

#End Region

#Region " Vrski so kontrolite "

	'---------------------------------------------------------------------------
	Private Sub txtTip_Akt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTip_Akt.Validated
	End Sub

	Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
		MojTipAktivnost.Ime_Akt = txtIme.Text
	End Sub

#End Region

End Class
