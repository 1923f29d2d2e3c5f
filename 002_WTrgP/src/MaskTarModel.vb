''' <summary>
''' Edit form for a BazaTarModel object with one key field and one name field. The object is kept in
''' a WithEvents field, so its DodeliOdObj event copies the object's values into the text boxes.
''' Only the name box writes back to the object, on Validated. OdPocetok resets the object with
''' Odnovo and then calls that same handler itself to refresh the boxes.
''' </summary>
Public Class MaskTarModel

	Public Sub New(ByVal LokObj As BazaTarModel, ByVal AktMoznost As String)
		MyBase.New(LokObj, AktMoznost)

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		MoiTarModel = LokObj

		' The key control gets the same record object as this form plus cmdNazad, cmdNapred,
		' cmdPrv and cmdPosleden, so it and these text boxes work on one shared BazaTarModel
		' instance.
		txtSifra = New Kluc("TarModel", 20, MoiTarModel, True, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
	End Sub

	Protected Overrides Sub NacrtajEkran()

		GreskaProv.ContainerControl = Me
		' Podesuvanje na pocetnite vrednosti
		OpstiPodatociForma("meni-tar", 550, TekProm.fontTekNum, 9)
		SetirajParamForma(TekProm.TipoviMaski.Mala)

		NovGroup(grboxOsn)
		'Add polinja, labeli
		DodPole("m-sifratarmodel", 10, lblSifra, txtSifra)
		DodPole("m-imetarmodel", 30, lblIme, txtIme)

		ZavrsiGroup(624)

	End Sub

	Protected Overrides Sub DrugoLoad()
		Me.ActiveControl = txtSifra
	End Sub

	Protected Overrides Sub OdPocetok()
		MoiTarModel.Odnovo()
		' Calling the handler directly makes the boxes show the reset values whether or not Odnovo
		' raises DodeliOdObj.
		MoiTarModel_DodeliOdObj()

		' The key box takes focus only while it is both visible and enabled.
		If txtSifra.Visible And txtSifra.Enabled Then
			Me.ActiveControl = txtSifra
		End If
	End Sub


	Private WithEvents MoiTarModel As BazaTarModel

#Region " Vrski so BazaTarModel "

	Private Sub MoiTarModel_DodeliOdObj() Handles MoiTarModel.DodeliOdObj
		With MoiTarModel
			txtSifra.Text = .Sifra_TarModel
			txtIme.Text = .Ime_TarModel
		End With
	End Sub

#End Region

#Region " Vrski so kontrolite "

	Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
		MoiTarModel.Ime_TarModel = txtIme.Text
	End Sub

#End Region

	'funkcija za definiranje na opcii koj ke ostanat na menito za levoto kopce posle setiranje maska za mala 
	Protected Overrides Function DefMeniLevo() As String()
		Dim MeniLevo(6) As String
		MeniLevo(0) = "a-katart"
		MeniLevo(1) = "a-grupi"
		MeniLevo(2) = "a-podgr"
		MeniLevo(3) = "-"
		MeniLevo(4) = "a-tarmodel"
		MeniLevo(5) = "a-verntraenje"
		MeniLevo(6) = "a-viddog"
		Return MeniLevo
	End Function
End Class
