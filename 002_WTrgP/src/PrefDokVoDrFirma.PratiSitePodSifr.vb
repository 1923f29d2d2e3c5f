' Sends master data from this site to another one through the wTrgSrv web service, showing
' progress in lblStatus, lblTekKom and stsKomint and calling Application.DoEvents so the form
' stays responsive. PratiKObjekti gets the objects to transfer from sp_DajKObjektiZaPrenos and
' sends them in one call. It then walks the result rows, logging rejected ones with DodajProblemi
' and marking the rest as sent. PratiSitePodSifr sends 19 fixed lookup tables one at a time
' through Prati1PodSifr, and the overall result is False if any table fails.
Partial Public Class PrefDokVoDrFirma
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

#Region " Metodi "


	Private Function PratiKObjekti() As Boolean
		' Preku web servis - pra}a Ko odredena Nova objekt
		Dim SqlCmd As New SqlClient.SqlCommand
		Dim SqlDa As New SqlClient.SqlDataAdapter
		Dim tblSurovoKO As New DataSet
		Dim tblRezulKO As New DataSet
		Dim BrKomint As String
		Dim TekSql As String
		Dim TekPrefrlen As Integer
		Dim TekStatus As String
		Dim fzs As Integer
		Dim ima As Integer
		Dim TelTek, MestTek As String

		fzs = 0
		ima = 0
		PratiKObjekti = False
		TekSql = ""
		Try
			With SqlCmd
				.Connection = modPrv.cn
				.CommandTimeout = 500
				.CommandType = CommandType.StoredProcedure
				.CommandText = "sp_DajKObjektiZaPrenos"
				.Parameters.Clear()
				.Parameters.Add(New SqlClient.SqlParameter("@ObjIzvor", TekParam.ImeOvojObj))
				.Parameters.Add(New SqlClient.SqlParameter("@ObjZaPrenos", txtOznDrugObj.Text))
				.ExecuteNonQuery()
			End With

			SqlDa.SelectCommand = SqlCmd
			SqlDa.Fill(tblSurovoKO)
			lblStatus.Text = "Spremeni " & tblSurovoKO.Tables(0).Rows.Count & " komintenti"
			stsKomint.Maximum = tblSurovoKO.Tables(0).Rows.Count
			stsKomint.Value = 0
			Application.DoEvents()
			Dim kli As New WebRefSrv.wTrgSrv
			kli.Timeout = 200000

			' TekSql is passed to PratiKObj and then handed to OznaciPrateniMatic for each
			' accepted row, so the two calls share it.
			PratiKObjekti = kli.PratiKObj(tblSurovoKO, tblRezulKO, TekSql)
			lblTekKom.BackColor = Color.AntiqueWhite
			For TekPrefrlen = 0 To tblRezulKO.Tables(0).Rows.Count - 1
				TekStatus = Konv.ObjVoStr(tblRezulKO.Tables(0).Rows(TekPrefrlen).Item("Status"))
				BrKomint = Konv.ObjVoStr(tblRezulKO.Tables(0).Rows(TekPrefrlen).Item("Broj_Dok"))
				MestTek = Konv.ObjVoStr(tblRezulKO.Tables(0).Rows(TekPrefrlen).Item("Sifra_prim"))
				TelTek = Konv.ObjVoStr(tblRezulKO.Tables(0).Rows(TekPrefrlen).Item("Opis"))
				lblTekKom.Text = BrKomint
				Application.DoEvents()
				' A row with status N is logged as a problem and counted in fzs; any other status
				' marks the object as sent and is counted in ima.
				If TekStatus = "N" Then
					fzs += 1
					DodajProblemi("", "obj.", BrKomint, "/" + MestTek, TekStatus, TelTek)
				Else
					Dim ObjKey As String
					' The key is BrKomint followed by MestTek after TekProm.SrediSifra with 3.
					ObjKey = BrKomint & TekProm.SrediSifra(MestTek, 3)
					OznaciPrateniMatic(ObjKey, TekSql, "kobjekti")
					ima += 1
				End If
				stsKomint.Value = TekPrefrlen + 1
				Application.DoEvents()
			Next

		Catch EX As Exception
			' The error is only shown, and the function keeps its last value, so a failure after
			' PratiKObj returned True still yields True.
			MessageBox.Show(EX.Message)
		End Try
	End Function

	Private Function PratiSitePodSifr() As Boolean
		Dim TekInd As Integer
		Dim izal As Boolean
		Dim BrToc As Integer
		Dim pp() As String

		PratiSitePodSifr = True
		' BrToc is the upper index, so pp holds 19 names, 0 through 18.
		BrToc = 18
		ReDim pp(BrToc)
		pp(0) = "Grupi"
		pp(1) = "Podgrupi"
		pp(2) = "Tarifi"
		pp(3) = "DrgPodel"
		pp(4) = "Drugo1"
		pp(5) = "Drugo2"
		pp(6) = "Drugo3"
		pp(7) = "Drugo4"
		pp(8) = "Drugo5"
		pp(9) = "Grad"
		pp(10) = "Nivo"
		pp(11) = "Patnici"
		pp(12) = "KDrugo1"
		pp(13) = "KDrugo2"
		pp(14) = "KDrugo3"
		pp(15) = "KDrugo4"
		pp(16) = "KDrugo5"
		pp(17) = "GTipKup"
		pp(18) = "GRegion"

		For TekInd = 0 To BrToc
			izal = Prati1PodSifr(pp(TekInd))
			If Izal = False Then
				DodajProblemi("", "", pp(TekInd), "", "", "Greska pri prenos")
			End If
			' Once any table fails the result stays False, but the loop still tries every
			' remaining table.
			If PratiSitePodSifr = True AndAlso izal = False Then
				PratiSitePodSifr = False
			End If
		Next
	End Function

	Private Function Prati1PodSifr(ByVal KojaTabela As String) As Boolean
		Dim SqlCmd As New SqlClient.SqlCommand
		Dim SqlDa As New SqlClient.SqlDataAdapter
		Dim tblMatic As New DataSet
		Dim BrDena As Integer
		Dim TekSql As String

		Prati1PodSifr = False
		BrDena = Konv.TxtVoInt(txtBrDena.Text)
		Try
			With SqlCmd
				.Connection = modPrv.cn
				.CommandTimeout = 500
				.CommandType = CommandType.Text
				TekSql = "SELECT * FROM " & KojaTabela
				' Only Podgrupi and DrgPodel can be limited by date; every other table is sent
				' whole.
				If LCase(KojaTabela) = "podgrupi" OrElse LCase(KojaTabela) = "drgpodel" Then
					If BrDena > 0 Then
						Dim KoeDat As Date
						Dim Prezem() As String

						' With txtBrDena set to 7, only rows added or changed on or after the date
						' seven days before today are sent. A value of zero or less sends the
						' whole table.
						KoeDat = Date.Today.AddDays(BrDena * -1)
						ReDim Prezem(5)
						Prezem(0) = TekSql
						Prezem(1) = " WHERE (DodadenNa >= '"
						Prezem(2) = VoSqlDatMe(KoeDat)
						Prezem(3) = "' or IzmenetNa >= '"
						Prezem(4) = VoSqlDatMe(KoeDat)
						Prezem(5) = "')"
						TekSql = String.Concat(Prezem)
					End If
				End If
				.CommandText = TekSql
			End With

			SqlDa.SelectCommand = SqlCmd
			SqlDa.Fill(tblMatic)
			lblStatus.Text = "Prakam od tabela " & KojaTabela & " " & tblMatic.Tables(0).Rows.Count & " zapisi"
			Application.DoEvents()

			Dim kli As New WebRefSrv.wTrgSrv
			kli.Timeout = 200000
			Prati1PodSifr = kli.VnesiMaticPodSifr(KojaTabela, tblMatic)

		Catch EX As Exception
			' The exception is swallowed, so PratiSitePodSifr logs only a generic transfer error
			' for this table.
			Prati1PodSifr = False
		End Try
	End Function

 
#End Region

	Private Enum RezultatiPrefrlanje
		Neuspeh
		NemaNisto
		Gotovo
		FatalnaGreska
	End Enum

	Public Structure ProstSifr
		Public Sifra As String
		Public Ime As String
	End Structure


End Class
