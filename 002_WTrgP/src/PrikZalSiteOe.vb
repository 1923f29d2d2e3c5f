' Shows an article's stock for each organizational unit. The constructor builds a header label and
' a seven-column list. It adds two optional label blocks, each controlled by a parameter: the
' minimum purchase price from SP_VratiCena_MinMax, and up to four min/max/optimal stock lines from
' SP_VratiZal_MinMaxOpt. It then fills the list from sp_lanvenex_site_oe. All three procedures run
' on the shared connection cn. The price is zeroed when the user's NabavniCeni privilege check
' returns "N".
Imports WTrgP.Konstanti
Imports WTrgP.Parametri
Imports WTrgP.modPrv
Public Class PrikZalSiteOe

	Private XOffPocetokGrid As Integer = 10
	Private YOffPocetokGrid As Integer = 10
	Private XOffDesnoPoGrid As Integer = 40
	Private VisinaGrid As Integer = 250
	Private txtOpst(0) As OpstTextBox
	Private txtStOe As New OpstTextBox
	Private txtStKolic As New NumTextBox
	Private txtStCena As New NumTextBox
	Private txtStVred As New NumTextBox
	Private txtStOpisCena As New OpstTextBox

	Private txtVlez As New NumTextBox
	Private txtIzlez As New NumTextBox

	''' <summary>
	''' Shared start point for the form; NajdiLocation adds 10 to each coordinate.
	''' </summary>
	Private Shared KonfPocX As Integer = 200
	Private Shared KonfPocY As Integer = 70

	''' <summary>
	''' These labels are added to the form only when DodajMinNabC or DodajOptZalihi finds the
	''' controlling parameter set.
	''' </summary>
	Private lblMinNabc As New Label
	Private lblOpt1 As New Label
	Private lblOpt2 As New Label
	Private lblOpt3 As New Label
	Private lblOpt4 As New Label

	Public Sub New(ByVal wSifArt As String, ByVal wImeArt As String)

		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		NacrtajEkran(wSifArt, wImeArt)

	End Sub

	Private Sub NacrtajEkran(ByVal wSifArt As String, ByVal wImeArt As String)
		Me.KeyPreview = True

		NajdiLocation()

		Me.Size = New Size(550, 450)
		Me.Text = resTek.GetStrRob("sost-site-oe")

		Dim lblSif As New Label
		lblSif.Text = wSifArt & " - " & wImeArt
		lblSif.Location = New Point(10, 10)
		lblSif.AutoSize = True
		' When P_KirLatImeArt is "L", the header uses the numeric font; any other value uses the
		' general font.
		If TekParam.P_KirLatImeArt = "L" Then
			lblSif.Font = New System.Drawing.Font(TekProm.fontTekNum, 10.0!)
		Else
			lblSif.Font = New System.Drawing.Font(TekProm.fontTek, 10.0!)
		End If
		Me.Controls.Add(lblSif)

		Dim FontNum As New System.Drawing.Font(TekProm.fontTekNum, 10.0!)
		Dim FontImeArt As New System.Drawing.Font(TekProm.fontTek, 10.0!)
		lstStavki = New NasLstEd("sost", 10, 30, 340, 290, Nothing, False, FontNum, FontImeArt)
		With lstStavki
			.PocniCrtanje()
			.DodajKolona("orged", "OE", txtStOe, 33)
			.DodajKolona("kolic", resTek.GetStrRob("p-kolicina"), txtStKolic, 69)
			.DodajKolona("cena", resTek.GetStrRob("tekcena"), txtStCena, 94)
			.DodajKolona("opisc", resTek.GetStrRob("mp-So_danok"), txtStOpisCena, 69)
			.DodajKolona("vred", resTek.GetStrRob("sto"), txtStVred, 83)
			.DodajKolona("vlez", resTek.GetStrRob("p-vlez"), txtVlez, 69)
			.DodajKolona("izlez", resTek.GetStrRob("p-izlez"), txtIzlez, 69)
			'Dodavanje prazna redica
			.DodajRedica()
			.ZavrsiCrtanje()
			.Pocni()
		End With

		Me.Controls.AddRange(New Control() {lstStavki, txtStOe, txtStKolic, txtStCena, txtStOpisCena, txtStVred, txtVlez, txtIzlez})

		' The label blocks depend only on the article code, so they are placed before the list is
		' filled.
		DodajMinNabC(wSifArt)
		DodajOptZalihi(wSifArt)

		PopolniOdTabela(wSifArt, wImeArt)

	End Sub

	''' <summary>
	''' For each row, the stock is vlez minus izlez, and the value is stock times price. For
	''' example, vlez 10, izlez 3 and cena 2.5 give a stock of 7 and a value of 17.5. Rows whose
	''' trimmed Sifra_oe equals TekParam.IsklOrgEdSostArt are skipped.
	''' </summary>
	Private Sub PopolniOdTabela(ByVal wSifArt As String, ByVal wImeArt As String)
		Dim wZalDen As Decimal
		Dim wZalOrg As String
		Dim wKolkuVlez As Decimal
		Dim wKolkuIzlez As Decimal

		Dim ProvPriv As Boolean = False
		' When the privilege check returns "N", every price and value is shown as 0. The vlez and
		' izlez quantities still show.
		If TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) = "N" Then
			ProvPriv = True
		End If

		Dim wDr As SqlClient.SqlDataReader
		Dim cmd As New SqlClient.SqlCommand
		Dim wCrtam As Boolean = False

		Try
			With cmd
				.Connection = cn
				.CommandType = System.Data.CommandType.StoredProcedure
				.CommandText = "sp_lanvenex_site_oe"
				.Parameters.Clear()
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_art", wSifArt))

				wDr = .ExecuteReader()

			End With

			With lstStavki
				.PocniCrtanje()
				wCrtam = True
				.BrisiLista()
				Dim wArray() As String
				While wDr.Read

					wKolkuVlez = Convert.ToDecimal(wDr("vlez"))
					wKolkuIzlez = Convert.ToDecimal(wDr("izlez"))
					wZalDen = Convert.ToDecimal(wDr("cena"))
					If ProvPriv = True Then
						wZalDen = 0
					End If
					wZalOrg = Convert.ToString(wDr("Sifra_oe")).Trim

					If wZalOrg <> TekParam.IsklOrgEdSostArt Then
						' The element order must match the columns orged, kolic, cena, opisc,
						' vred, vlez, izlez. DanCena is shown as it comes from the reader.
						wArray = New String(6) {wZalOrg, Convert.ToString(wKolkuVlez - wKolkuIzlez), Convert.ToString(wZalDen), wDr("DanCena").ToString(), Convert.ToString((wKolkuVlez - wKolkuIzlez) * wZalDen), Convert.ToString(wKolkuVlez), Convert.ToString(wKolkuIzlez)}

						.DodajRedica(wArray)
					End If

				End While
				wDr.Close()
				wDr = Nothing
				.DodajRedica()
				.ZavrsiCrtanjeBezFokus()
				' Cleared once drawing is finished, so an exception from Pocni does not end
				' drawing a second time in the handler.
				wCrtam = False
				.Pocni()
			End With

		Catch ex As Exception
			Try
				wDr.Close()
			Catch

			End Try

			' The list is not cleared here; drawing is closed with whatever rows were added before
			' the error.
			If wCrtam Then
				lstStavki.ZavrsiCrtanjeBezFokus()
			End If
			MsgBox(ex.Message)

		End Try

	End Sub

	Private Sub DodajMinNabC(ByVal wSifArt As String)
		Dim wKoiOrg As String = TekParam.ZemiStr("f7_min_nab_c_koiorg")
		If wKoiOrg = "" Then
			Exit Sub
		End If

		Dim fontTekLat As New System.Drawing.Font(TekProm.fontTekLat, 10.0!)
		With lblMinNabc
			.Location = New Point(22, 330)
			.Size = New Size(180, 17)
			.Font = fontTekLat
		End With
		Me.Controls.Add(lblMinNabc)

		lblMinNabc.Text = "Min.nab.c: " & OdrMinNabc(wSifArt, wKoiOrg).ToString

	End Sub

	''' <summary>
	''' Only the value "D" for f7_opt_zal shows the four labels. They are stacked 17 pixels apart
	''' from y = 350 (350, 367, 384, 401).
	''' </summary>
	Private Sub DodajOptZalihi(ByVal wSifArt As String)
		Dim wF7_OptZal As String = TekParam.ZemiStr("f7_opt_zal")
		If wF7_OptZal <> "D" Then
			Exit Sub
		End If

		Dim fontTekLat As New System.Drawing.Font(TekProm.fontTekLat, 10.0!)

		With lblOpt1
			.Location = New Point(22, 350)
			.Size = New Size(350, 17)
			.Font = fontTekLat
		End With
		With lblOpt2
			.Location = New Point(22, 367)
			.Size = New Size(350, 17)
			.Font = fontTekLat
		End With
		With lblOpt3
			.Location = New Point(22, 384)
			.Size = New Size(350, 17)
			.Font = fontTekLat
		End With
		With lblOpt4
			.Location = New Point(22, 401)
			.Size = New Size(350, 17)
			.Font = fontTekLat
		End With

		Me.Controls.AddRange(New Control() {lblOpt1, lblOpt2, lblOpt3, lblOpt4})

		NajdiOptZalihi(wSifArt)

	End Sub

	Private Function OdrMinNabc(ByVal wSifArt As String, ByVal wKoiOrg As String) As Decimal

		Dim cmd As New SqlClient.SqlCommand
		Dim wProc As String = "SP_VratiCena_MinMax"
		Dim RezD As Decimal
		Dim wUspeh As Boolean

		Try
			With cmd
				.CommandType = System.Data.CommandType.StoredProcedure
				.CommandText = wProc
				.Connection = cn
				.Parameters.Clear()

				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", wSifArt))
				.Parameters.Add(New SqlClient.SqlParameter("@Koi_Oe", wKoiOrg))
				' The output is declared with scale 4, so the procedure can return up to four
				' decimal places.
				.Parameters.Add(New SqlClient.SqlParameter("@MinCenaNeto", SqlDbType.Decimal))
				.Parameters("@MinCenaNeto").Direction = ParameterDirection.Output
				.Parameters("@MinCenaNeto").Scale = 4
				.Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
				.Parameters("@Greska").Direction = ParameterDirection.ReturnValue

				.ExecuteNonQuery()

				If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
					RezD = Konv.ObjVoDec(cmd.Parameters("@MinCenaNeto").Value)
					wUspeh = True
				Else
					wUspeh = False
				End If

			End With

		Catch ex As Exception

			MsgBox(ex.Message)

		End Try

		Return RezD

	End Function

	''' <summary>
	''' Each result row fills the next label in turn. A fifth row ends the loop, so rows after the
	''' fourth are never read.
	''' </summary>
	Private Sub NajdiOptZalihi(ByVal wSifArt As String)
		Dim wOpt1 As Decimal
		Dim wMin1 As Decimal
		Dim wMax1 As Decimal
		Dim wOrg1 As String

		Dim cmd As New SqlClient.SqlCommand
		Dim dr As SqlClient.SqlDataReader
		Dim wProc As String = "SP_VratiZal_MinMaxOpt"

		Try
			With cmd
				.CommandType = System.Data.CommandType.StoredProcedure
				.CommandText = wProc
				.Connection = cn
				.Parameters.Clear()

				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", wSifArt))
				.Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
				.Parameters("@Greska").Direction = ParameterDirection.ReturnValue

				dr = .ExecuteReader(CommandBehavior.Default)

				Dim RedBroj As Integer

				While dr.Read
					wOrg1 = Konv.ObjVoStr(dr("Sifra_Oe"))
					wMin1 = Konv.ObjVoDec((dr("MinZal")))
					wMax1 = Konv.ObjVoDec(dr("MaxZal"))
					wOpt1 = Konv.ObjVoDec(dr("OptZal"))
					RedBroj += 1
					If RedBroj = 1 Then
						DodajOpt(lblOpt1, wOrg1, wMin1, wMax1, wOpt1)
					ElseIf RedBroj = 2 Then
						DodajOpt(lblOpt2, wOrg1, wMin1, wMax1, wOpt1)
					ElseIf RedBroj = 3 Then
						DodajOpt(lblOpt3, wOrg1, wMin1, wMax1, wOpt1)
					ElseIf RedBroj = 4 Then
						DodajOpt(lblOpt4, wOrg1, wMin1, wMax1, wOpt1)
					Else
						Exit While
					End If
				End While

				dr.Close()
				' The return value is set only after the reader is closed.
				If Convert.ToInt32(.Parameters("@Greska").Value) <> 0 Then
					' A nonzero code blanks all four labels, including those already filled from
					' the rows.
					lblOpt1.Text = "" : lblOpt2.Text = "" : lblOpt3.Text = "" : lblOpt4.Text = ""
				End If

			End With

		Catch ex As Exception

			' The close has its own Try so that the original error's message is still shown.
			Try
				dr.Close()
			Catch

			End Try

			MsgBox(ex.Message)

		End Try

	End Sub

	''' <summary>
	''' The Decimal values are joined with &amp;, so they are formatted by the current culture, for
	''' example "Org: 01     Min: 5    Max: 20    Opt: 10".
	''' </summary>
	Private Sub DodajOpt(ByVal Lbl As Label, ByVal wOrg As String, ByVal wMin As Decimal, ByVal wMax As Decimal, ByVal wOpt As Decimal)
		Lbl.Text = "Org: " & wOrg & "     Min: " & wMin & "    Max: " & wMax & "    Opt: " & wOpt
	End Sub

#Region " Preview_KeyUp "

	''' <summary>
	''' Escape and Enter both close the form; the branches do the same thing.
	''' </summary>
	Private Sub Preview_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
		If e.KeyCode = Keys.Escape Then
			Me.Close()
		ElseIf e.KeyCode = Keys.Enter Then
			Me.Close()
		End If

	End Sub

#End Region

#Region " NajdiLocation "

	Private Sub NajdiLocation()
		Dim xGol As Integer = 10
		Dim yGol As Integer = 10


		Me.Location = New System.Drawing.Point(KonfPocX + xGol, KonfPocY + yGol)
	End Sub

#End Region

End Class
