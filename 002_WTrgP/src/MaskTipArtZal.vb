''' <summary>
''' Edit form for a BazaTipArtZal object that follows the same pattern as the other masks but lays
''' out six fields. The names passed to DodPole come through AltIm.NajdiOpcImeMaska rather than as
''' literal keys. The object's DodeliOdObj event fills eight text boxes, and every box except the
''' key copies its text back to the object on Validated. The key's own handler only rejects an empty
''' or zero code, by clearing the box and resetting the object. OdPocetok resets the object and
''' refreshes the boxes through the same DodeliOdObj handler.
''' </summary>
Public Class MaskTipArtZal

	Public Sub New(ByVal LokObj As BazaTipArtZal, ByVal AktMoznost As String)
		MyBase.New(LokObj, AktMoznost)

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		MojTipArtZal = LokObj

		' This Kluc call leaves out the True argument that the other two forms pass.
		txtSifra = New Kluc("TipArtZal", 4, MojTipArtZal, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
	End Sub

	Protected Overrides Sub NacrtajEkran()

		GreskaProv.ContainerControl = Me
		' Podesuvanje na pocetnite vrednosti
		OpstiPodatociForma("meni-gr", 550, TekProm.fontTekNum, 9)
		SetirajParamForma(TekProm.TipoviMaski.Mala)

		NovGroup(grboxOsn)
		'Add polinja, labeli
		DodPole(AltIm.NajdiOpcImeMaska("m-sif_tipartzal"), 4, lblSifra, txtSifra)
		DodPole(AltIm.NajdiOpcImeMaska("m-ime_tipartzal"), 30, lblIme, txtIme)
		DodPole(AltIm.NajdiOpcImeMaska("m-ima_nabcena"), 2, lblImaNabCena, txtImaNabCena)
		DodPole(AltIm.NajdiOpcImeMaska("m-ima_prodcena"), 2, lblImaProdCena, txtImaProdCena)
		DodPole(AltIm.NajdiOpcImeMaska("m-se_vodi_zal_mag"), 2, lblSeVodiZalihaMag, txtSeVodiZalihaMag)
		DodPole(AltIm.NajdiOpcImeMaska("m-se_vodi_zal_prod"), 2, lblSeVodiZalihaProd, txtSeVodiZalihaProd)

		ZavrsiGroup(624)

	End Sub

	Protected Overrides Sub DrugoLoad()
		Me.ActiveControl = txtSifra
	End Sub

	Protected Overrides Sub OdPocetok()
		MojTipArtZal.Odnovo()
		MojTipArtZal_DodeliOdObj()

		' This is the same visible-and-enabled guard used in MaskTarModel.
		If txtSifra.Visible And txtSifra.Enabled Then
			Me.ActiveControl = txtSifra
		End If
	End Sub


	Private WithEvents MojTipArtZal As BazaTipArtZal

#Region " Vrski so BazaTipArtZal "

	Private Sub MojTipArtZal_DodeliOdObj() Handles MojTipArtZal.DodeliOdObj
		With MojTipArtZal
			' Only the key goes through Konv.ObjVoStr. The other properties are assigned to Text
			' as they are.
			txtSifra.Text = Konv.ObjVoStr(.Sifra_TipArtZal)
			txtIme.Text = .Ime_TipArtZal
			txtImaNabCena.Text = .ImaNabCena
			txtImaProdCena.Text = .ImaProdCena
			txtSeVodiZalihaMag.Text = .SeVodiZalihaMag
			txtSeVodiZalihaProd.Text = .SeVodiZalihaProd
			' The Rez1 and Rez2 boxes are filled here and written back below, but NacrtajEkran
			' adds no DodPole entry for them.
			txtSeVodiZalihaRez1.Text = .SeVodiZalihaRez1
			txtSeVodiZalihaRez2.Text = .SeVodiZalihaRez2
		End With
	End Sub

#End Region

#Region " Vrski so kontrolite "

	'---------------------------------------------------------------------------
	Private Sub txtSifra_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra.Validated
		' OrElse keeps Konv.ObjVoInt from running on blank text. A key that converts to 0 is
		' treated the same as no key, so in either case the box is cleared, focus returns to it
		' and the object is reset with Odnovo.
		If txtSifra.Text.Trim = "" OrElse Konv.ObjVoInt(txtSifra.Text.Trim) = 0 Then
			txtSifra.Text = ""
			txtSifra.Focus()
			MojTipArtZal.Odnovo()
			txtSifra.SelectAll()
		End If
	End Sub

	Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
		MojTipArtZal.Ime_TipArtZal = txtIme.Text
	End Sub

	Private Sub txtImaNabCena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImaNabCena.Validated
		MojTipArtZal.ImaNabCena = txtImaNabCena.Text
	End Sub

	Private Sub txtImaProdCena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImaProdCena.Validated
		MojTipArtZal.ImaProdCena = txtImaProdCena.Text
	End Sub

	Private Sub txtSeVodiZalihaMag_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSeVodiZalihaMag.Validated
		MojTipArtZal.SeVodiZalihaMag = txtSeVodiZalihaMag.Text
	End Sub

	Private Sub txtSeVodiZalihaProd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSeVodiZalihaProd.Validated
		MojTipArtZal.SeVodiZalihaProd = txtSeVodiZalihaProd.Text
	End Sub

	Private Sub txtSeVodiZalihaRez1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSeVodiZalihaRez1.Validated
		MojTipArtZal.SeVodiZalihaRez1 = txtSeVodiZalihaRez1.Text
	End Sub

	Private Sub txtSeVodiZalihaRez2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSeVodiZalihaRez2.Validated
		MojTipArtZal.SeVodiZalihaRez2 = txtSeVodiZalihaRez2.Text
	End Sub

#End Region

	Private sPoraka As String = ""
	Protected Overrides Sub CistPregled()
		IzvMatic.PreglTipArtZal("G")
	End Sub

	'funkcija za definiranje na opcii koj ke ostanat na menito za levoto kopce posle setiranje maska za mala 
	Protected Overrides Function DefMeniLevo() As String()
		' This menu has three entries and no "-" separator, while MaskTarModel's list has seven.
		Dim MeniLevo(2) As String
		MeniLevo(0) = "a-preggr"
		MeniLevo(1) = "a-podgr"
		MeniLevo(2) = "a-pregpgr"
		Return MeniLevo
	End Function

End Class
