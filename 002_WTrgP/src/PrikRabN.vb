' Shows the items of one work order in a read-only style list of code, name and quantity. The
' constructor builds the form and list first, then fills the list. The fill resolves an order ID
' through one of two lookups, chosen by TrosIliProiz, and reads rows from SP_PodigniStaRabNal.
' Escape or Enter closes the form.
Imports WTrgP.Konstanti
Imports WTrgP.Parametri
Imports WTrgP.modPrv
Public Class PrikRabN

	''' <summary>
	''' Shared start point for the form's position; NajdiLocation adds 10 to each, so the form opens
	''' at (210, 80).
	''' </summary>
	Private Shared KonfPocX As Integer = 200
	Private Shared KonfPocY As Integer = 70
	Private XOffPocetokGrid As Integer = 10
	Private YOffPocetokGrid As Integer = 10
	Private XOffDesnoPoGrid As Integer = 40
	Private VisinaGrid As Integer = 250

	Private txtSifArt As New OpstTextBox
	Private txtImeArt As New OpstTextBox
	Private txtNarac As New NumTextBox

	Public Sub New(ByVal SifOe As String, ByVal BrojRabN As String, ByVal TrosIliProiz As String, ByVal PoluprDali As String)

		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		' The list must exist before PopolniOdTabela runs, because the fill writes straight into
		' lstStavki.
		NacrtajEkran(SifOe, BrojRabN, TrosIliProiz, PoluprDali)

	End Sub

	Private Sub NacrtajEkran(ByVal SifOe As String, ByVal BrojRabN As String, ByVal TrosIliProiz As String, ByVal PoluprDali As String)

		' With KeyPreview set, the form's KeyUp handler also gets keys typed while a list editor
		' has focus.
		Me.KeyPreview = True
		NajdiLocation()

		Me.Size = New Size(820, 500)
		Me.Text = resTek.GetStrRob("p-rabnal")
		Dim FontNum As New System.Drawing.Font(TekProm.fontTekNum, 12.0!)
		Dim FontImeArt As New System.Drawing.Font(TekProm.fontTek, 12.0!)
		txtSifArt.Font = FontNum
		txtImeArt.Font = FontImeArt
		txtNarac.Font = FontNum

		lstStavki = New NasLstEd("p-rabnal", 0, 15, 820, 430, Nothing, False, FontNum, FontImeArt)
		With lstStavki
			.PocniCrtanje()
			.SpecFontKoloni = True
			.DodajKolona("sifart", resTek.GetStrRob("Sifra"), txtSifArt, 70)
			.DodajKolona("imeart", resTek.GetStrRob("p-art"), txtImeArt, 310)
			.DodajKolona("narac", resTek.GetStrRob("p-kolicina"), txtNarac, 90)
			' An empty row is added so the list is not blank if the fill exits early.
			.DodajRedica()
			.ZavrsiCrtanje()
			.Pocni()
		End With

		Me.Controls.AddRange(New Control() {lstStavki, txtSifArt, txtImeArt, txtNarac})
		PopolniOdTabela(SifOe, BrojRabN, TrosIliProiz, PoluprDali)

	End Sub

	''' <summary>
	''' When TrosIliProiz is "P", NajdiRabNalIdPoPrima resolves the ID; any other value uses
	''' NajdiRabNalId. If the lookup returns False, the list keeps its single empty row.
	''' </summary>
	Private Sub PopolniOdTabela(ByVal SifOe As String, ByVal BrojRabN As String, ByVal TrosIliProiz As String, ByVal PoluprDali As String)

		Dim wKolic As Decimal
		Dim wDr As SqlClient.SqlDataReader
		Dim wRabNalID As Integer

		If TrosIliProiz = "P" Then
			If BazaRabN.NajdiRabNalIdPoPrima(SifOe, BrojRabN, wRabNalID, PoluprDali) = False Then
				Exit Sub
			End If
		Else
			If BazaRabN.NajdiRabNalId(SifOe, BrojRabN, wRabNalID, PoluprDali) = False Then
				Exit Sub
			End If
		End If

		Dim cmd As New SqlClient.SqlCommand
		' Records that PocniCrtanje was called, so the handler knows whether the list must be
		' restored.
		Dim wCrtanje As Boolean = False
		Try
			With cmd
				.Connection = cn
				.CommandType = System.Data.CommandType.StoredProcedure
				.CommandText = "SP_PodigniStaRabNal"
				.Parameters.Clear()

				.Parameters.Add(New SqlClient.SqlParameter("@RabNalID", wRabNalID))

				wDr = .ExecuteReader()
				Dim ImeArt As String
				Dim SifArt As String

				With lstStavki
					.PocniCrtanje()
					wCrtanje = True
					.BrisiLista()
					Dim wArray() As String

					While wDr.Read
						wKolic = Convert.ToDecimal(wDr("kolic"))
						SifArt = Convert.ToString(wDr("sifra_art"))
						ImeArt = Convert.ToString(wDr("imeart"))
						' The element order must match the columns sifart, imeart, narac.
						wArray = New String(2) {SifArt, ImeArt, Convert.ToString(wKolic)}

						.DodajRedica(wArray)
					End While
					wDr.Close()
					wDr = Nothing
					' A trailing empty row follows the data rows, as in the initial layout.
					.DodajRedica()
					.ZavrsiCrtanjeBezFokus()
					.Pocni()
				End With
			End With

		Catch ex As Exception
			' The close has its own Try so that a failure there does not replace the message of
			' the original error.
			Try
				wDr.Close()
			Catch

			End Try
			' If drawing had begun, the list is reset to one empty row instead of being left with
			' part of the data.
			If wCrtanje Then
				With lstStavki
					.BrisiLista()
					.DodajRedica()
					.ZavrsiCrtanjeBezFokus()
					.Pocni()
				End With
			End If
			MessageBox.Show(ex.Message)
		End Try

	End Sub

#Region " Preview_KeyUp "

	Private Sub Preview_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
		If e.KeyCode = Keys.Escape OrElse e.KeyCode = Keys.Enter Then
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
