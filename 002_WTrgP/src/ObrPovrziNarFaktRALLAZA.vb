''' <summary>
''' A form that links two orders through stored procedures. The user enters an identifier for one
''' order and a project number for another. IzvrsiObrabotka checks each one with
''' sp_DaliPostoiNarackaSigma. If both exist, it calls sp_IzmeniNarackaSigma with the order number
''' returned by the first lookup and the entered project number, customer code and subject. Results
''' are shown in TekstPoraki, and the inputs are cleared after every attempt that gets past the
''' empty-field checks.
''' </summary>
Public Class ObrPovrziNarFaktRALLAZA
	Inherits ObrOpst


	Dim GreskaProv As New System.Windows.Forms.ErrorProvider

	Dim grboxPrv As New System.Windows.Forms.GroupBox
	Dim grboxVtor As New System.Windows.Forms.GroupBox

	Dim lblIdentif_Br As New System.Windows.Forms.Label
	Dim txtIdentif_Br As New OpstTextBox

	Dim lblBroj_Proekt_Star As New System.Windows.Forms.Label
	Dim txtBroj_Proekt_Star As New System.Windows.Forms.Label
	Dim lblBroj_Proekt As New System.Windows.Forms.Label
	Dim txtBroj_Proekt As New OpstTextBox

	Dim lblSifra_Kup As New System.Windows.Forms.Label
	Dim lblImeKup As New System.Windows.Forms.Label
	Dim WithEvents txtSifra_Kup As New TugaSifra("Komint", 6, lblImeKup, Nothing)

	Dim lblPredmet As New System.Windows.Forms.Label
	Dim txtPredmet As New OpstTextMultBox("")

	Dim Sifra_Oe As String = "2"
	Dim Sifra_Nar_Sts5 As String = "13"
	Dim Sifra_Nar_Dev As String = "15"


	Public Sub New(ByVal AktMoznost As String)
		MyBase.New("", AktMoznost)
		'Ovoj povik mora da go ima zatoa sto go bara designerot
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call.
	End Sub

	Protected Overloads Overrides Function ImeObrabotka() As String
		Return ""
	End Function

	Protected Overrides Function ImaDodOpc() As Boolean
		Return False
	End Function

	Protected Overloads Overrides Sub NacrtajEkran()
		' Binds the error provider to this form so that it can show errors beside its controls.
		GreskaProv.ContainerControl = Me

		OpstiPodatociForma("meni-kart_art", 380, TekProm.fontTekNum, 9, 880)
		SetirajParamForma(TekProm.TipoviMaski.Mala)

		NovContainer(pnlLev)

		NovGroup(grboxPrv)
		DodPole("dev_fra_sigma", 10, lblIdentif_Br, txtIdentif_Br)
		NadoluTek(0.1)
		ZavrsiGroup(420)

		NovGroup(grboxVtor)
		DodPole("nov_nar_status5_sigma", 10, lblBroj_Proekt, txtBroj_Proekt)
		DodPoleOpis("m-dobavuvac", 10, lblSifra_Kup, txtSifra_Kup, lblImeKup, 20)
		DodPole("m-opis", 20, lblPredmet, txtPredmet)
		' Set after DodPole has placed the box, so the multi-line subject field is enlarged within
		' its group.
		txtPredmet.Height = 100
		NadoluTek(2.5)
		ZavrsiGroup(420)

		NovContainer(pnlDesen)
		DefContainer()
	End Sub

	Protected Overloads Overrides Sub DrugoLoad()
		' Focus starts on the identifier field, and NaknPoPotv puts it back there in the same way.
		Me.ActiveControl = txtIdentif_Br

		TekstPoraki.Height = 50

	End Sub

	Protected Overloads Overrides Function TocnaVisina() As Integer
		Return 520
	End Function

	Protected Overloads Overrides Sub IzvrsiObrabotka()
		Dim wIdentif_Br As String = txtIdentif_Br.Text.Trim
		Dim wBroj_Proekt As String = txtBroj_Proekt.Text.Trim
		Dim wBroj_Proekt_Star As String
		Dim wBroj_Nar As String
		Dim wBroj_NaracDev As String

		TekstPoraki.Text = ""
		If wIdentif_Br = "" Then
			TekstPoraki.Text = "Vnesete broj na nara~ka so status 5"
			Exit Sub
		End If

		If wBroj_Proekt = "" Then
			TekstPoraki.Text = "Vnesete broj na devizna nara~ka"
			Exit Sub
		End If

		' The first lookup searches by identifier and is the only one that fills the ByRef
		' outputs, giving wBroj_Nar for the update. The second searches by project number and
		' serves only as an existence check, so the variable passed for both outputs is never
		' assigned.
		If ProvDaliPostoiNaracka(wIdentif_Br, "", wBroj_Proekt_Star, wBroj_Nar) Then
			If ProvDaliPostoiNaracka("", wBroj_Proekt, wBroj_NaracDev, wBroj_NaracDev) Then
				If IzmeniNaracka(wBroj_Nar) Then
					TekstPoraki.Text = "Uspe{no izmeneta devizna nara~ka"
				Else
					TekstPoraki.Text = "Neuspe{no izmeneta devizna nara~ka"
				End If
			Else 'Ne postoi takva naracka
				TekstPoraki.Text = "Ne postoi nara~ka od status 5 so broj: " + wBroj_Proekt
			End If
		Else 'Ne postoi takva naracka
			TekstPoraki.Text = "Ne postoi devizna nara~ka so broj: " + wIdentif_Br
		End If

		' Runs after success, failure and not-found alike, so every attempt starts again with
		' empty fields.
		Iscisti()

	End Sub

	''' <summary>
	''' Returns True once ExecuteNonQuery completes. On an exception it shows the details in a
	''' message box and falls through to the Boolean default of False.
	''' </summary>
	Private Function IzmeniNaracka(ByVal Broj_Nar As String) As Boolean
		Dim cmd As New SqlClient.SqlCommand

		Try
			With cmd
				.Connection = cn
				.CommandType = System.Data.CommandType.StoredProcedure
				.CommandText = "sp_IzmeniNarackaSigma"
				.Parameters.Clear()
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", Sifra_Oe))
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", Sifra_Nar_Dev))
				.Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar", Broj_Nar))
				.Parameters.Add(New SqlClient.SqlParameter("@Broj_Proekt", txtBroj_Proekt.Text))
				' A blank customer code is sent as "000000", and an empty subject is sent as
				' DBNull.
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", IIf(txtSifra_Kup.Text.Trim = "", "000000", txtSifra_Kup.Text)))
				.Parameters.Add(New SqlClient.SqlParameter("@Predmet", IIf(txtPredmet.Text = "", System.DBNull.Value, txtPredmet.Text)))
				.ExecuteNonQuery()
				Return True
			End With
		Catch ex As Exception
			MsgBox(ex.ToString)
		End Try
	End Function

	Private Function ProvDaliPostoiNaracka(ByVal wIdentif_Br As String, ByVal wBroj_Proekt As String, ByRef Broj_Proekt_Star As String, ByRef Broj_Nar As String) As Boolean
		Dim cmd As New SqlClient.SqlCommand

		Try
			With cmd
				.Connection = cn
				.CommandType = System.Data.CommandType.StoredProcedure
				.CommandText = "sp_DaliPostoiNarackaSigma"
				.Parameters.Clear()
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", Sifra_Oe))
				' For example, identifier "A1" sends @Sifra_Nar "15", @Identif_Br "A1" and a null
				' @Broj_Proekt. An empty identifier with project "42" sends "13", a null
				' @Identif_Br and @Broj_Proekt 42, converted by Konv.TxtVoInt.
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", IIf(wIdentif_Br <> "", Sifra_Nar_Dev, Sifra_Nar_Sts5)))
				.Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar", SqlDbType.Int))
				.Parameters("@Broj_Nar").Direction = ParameterDirection.Output
				.Parameters.Add(New SqlClient.SqlParameter("@Identif_Br", IIf(wIdentif_Br = "", System.DBNull.Value, wIdentif_Br)))
				.Parameters.Add(New SqlClient.SqlParameter("@Broj_Proekt", IIf(wBroj_Proekt = "", System.DBNull.Value, Konv.TxtVoInt(wBroj_Proekt))))
				.Parameters.Add(New SqlClient.SqlParameter("@Broj_Proekt_St", SqlDbType.Int))
				.Parameters("@Broj_Proekt_St").Direction = ParameterDirection.Output
				.ExecuteNonQuery()
				If .Parameters("@Broj_Nar").Value IsNot System.DBNull.Value Then
					' Outputs are copied only when searching by identifier. Both outputs are
					' converted to strings through Konv.ObjVoStr.
					If wIdentif_Br <> "" Then
						Broj_Nar = Konv.ObjVoStr(.Parameters("@Broj_Nar").Value)
						Broj_Proekt_Star = Konv.ObjVoStr(.Parameters("@Broj_Proekt_St").Value)
					End If

					Return True
				End If
			End With
		Catch ex As Exception
			MsgBox(ex.ToString)
		End Try
	End Function

	Protected Overloads Overrides Sub NaknPoPotv()
		Me.ActiveControl = txtIdentif_Br
	End Sub

	''' <summary>
	''' Also blanks the customer-name label, which the customer-code field fills separately.
	''' </summary>
	Private Sub Iscisti()
		txtIdentif_Br.Text = ""
		txtBroj_Proekt_Star.Text = ""
		txtBroj_Proekt.Text = ""
		txtSifra_Kup.Text = ""
		txtPredmet.Text = ""
		lblImeKup.Text = ""
	End Sub

End Class
