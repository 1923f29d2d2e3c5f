''' <summary>
''' Holds one customer's per-division limit rows (division code, name and amount), keyed by the
''' customer code, through the BazaOpstObj override hooks. The header procedures take only the
''' customer code. The rows are read in PodigniDodatno and written in DodatnoNov. A change is saved
''' by deleting every row for the customer, then inserting the current rows again and writing each
''' one to an archive procedure. Setting Sifra_Kup loads that customer at once. Loading a different
''' customer goes through pSifKup, which ParamPodigni sends when the object is not loading its own
''' key.
''' </summary>
Public Class BazaKomLimitDiv
	Inherits BazaOpstObj

	Private bSifra_Kup As String
	Private bImeKup As String
	Private bImaProm As Boolean
	''' <summary>
	''' Division rows for the customer; after a load the array holds exactly the rows read, with
	''' upper bound -1 when there are none.
	''' </summary>
	Private bStavki() As KomDiv

	''' <summary>
	''' Customer code to load when the load is for a code other than the current key; Podigni and
	''' DrugPodigni set it before calling the base Podigni.
	''' </summary>
	Private pSifKup As String

	Structure KomDiv
		Public Sifra_Div As Integer
		Public ImeDiv As String
		Public Iznos As Decimal
	End Structure

	Public Overrides Function InternoIme() As String
		Return "KomLimitDiv"
	End Function
	Protected Overrides Sub KlucReset()
		bSifra_Kup = ""
	End Sub
	Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
		bSifra_Kup = Sifra
	End Sub
	Public Overrides Sub DrugoReset()
		bImeKup = ""
		bImaProm = False
		' ReDim to -1 leaves an empty array rather than Nothing, so the UBound loops in DodatnoNov
		' run zero times instead of failing.
		ReDim bStavki(-1)
		RaiseEvent DodeliOdObj("")
	End Sub
	Protected Overrides Sub DodatnoRaise()
		RaiseEvent DodeliOdObj(bImeKup)
	End Sub
	Public Sub ForsCepnat()
		ObrabCepnat(True)
	End Sub
	''' <summary>
	''' New and changed headers both call the same procedure with only the customer code; the rows
	''' are written afterwards in DodatnoNov.
	''' </summary>
	Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
			.CommandText = "SP_IzmeniKomLimitDiv"
			ParamOpst(MojCmd)
		End With
	End Sub
	Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
			.CommandText = "SP_IzmeniKomLimitDiv"
			ParamOpst(MojCmd)
		End With
	End Sub
	Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
			.Parameters.Clear()
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", bSifra_Kup))
		End With
	End Sub
	Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
			.CommandText = "sp_BrisiKomLimitDiv"
			.Parameters.Clear()
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", bSifra_Kup))
		End With
	End Sub
	Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
		Dim sPor As String = resTek.GetStrRob("nevneseno")
		Dim sPorPole As String = resTek.GetStrRob("pole")
		Dim bil As String = ""

		If eSostojba = SostDataObj.Nedefiniran Then NasaGreska.Poraka = "Nedefiniran" : Return False
		If bSifra_Kup = "" Then bil = resTek.GetStrRob("m-sifkup")
		If bil <> "" Then NasaGreska.Poraka = sPor & sPorPole & bil : Return False

		Return True
	End Function
	Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
		Dim i As Integer = -1
		Try
			If DaliSifra Then bSifra_Kup = Convert.ToString(sqlRead.Item("Sifra_Kup"))
		Catch Excp As Exception
			MsgBox(Excp.Message & Excp.Source & Excp.GetBaseException.ToString)
		End Try
	End Sub
	Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
		Dim MojCmd As New SqlClient.SqlCommand, i As Integer, j As Integer, sqlRead As SqlClient.SqlDataReader
		i = -1 : j = 20
		' Starts with room for 21 rows (0 to 20) and then grows 100 at a time; for example, the
		' 22nd row (i = 21) raises the upper bound to 120.
		ReDim bStavki(j)

		With MojCmd
			.Connection = cnTek
			.CommandType = CommandType.StoredProcedure
			.CommandText = "sp_PodigniKOmLimitDiv"
			.Parameters.Clear()
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", bSifra_Kup))
		End With

		sqlRead = MojCmd.ExecuteReader
		Do While sqlRead.Read
			i += 1
			If i > j Then j += 100 : ReDim Preserve bStavki(j)
			With bStavki(i)
				' Convert.ToInt16 throws for a code outside the Int16 range, even though the field
				' is an Integer.
				.Sifra_Div = Convert.ToInt16(sqlRead.Item("Sifra_Div"))
				.ImeDiv = Convert.ToString(sqlRead.Item("ImeDiv"))
				.Iznos = Convert.ToDecimal(sqlRead.Item("Iznos"))
			End With
		Loop
		sqlRead.Close()
		' Trims the array to the rows actually read; with no rows i stays -1, which gives an empty
		' array.
		ReDim Preserve bStavki(i)
		bImaProm = False
	End Sub
	Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
		With MojCmd
			.CommandText = "sp_PodigniKomLimitDiv"
			.Parameters.Clear()
			If SebePodigni Then
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", bSifra_Kup))
			Else
				ParamKluc_OdParam(MojCmd)
			End If
		End With
	End Sub
	Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
		Dim i As Integer, j As Integer

		With MojCmd
			For i = 0 To UBound(bStavki)
				' A row with division code 0 counts as empty and is not saved to the main table,
				' but the archive loop below writes every row, including these.
				If bStavki(i).Sifra_Div = 0 Then Continue For
				.CommandText = "SP_ZacuvajKomlimitDiv"
				.Parameters.Clear()
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", bSifra_Kup))
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", bStavki(i).Sifra_Div))
				.Parameters.Add(New SqlClient.SqlParameter("@Iznos", bStavki(i).Iznos))
				.ExecuteNonQuery()
			Next
			.CommandText = "sp_ZacuvajKomLimitDivArh"
			For i = 0 To UBound(bStavki)
				.Parameters.Clear()
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", bSifra_Kup))
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", bStavki(i).Sifra_Div))
				.Parameters.Add(New SqlClient.SqlParameter("@Iznos", bStavki(i).Iznos))
				If SostObj = SostDataObj.DefiniranNov Then
					.Parameters.Add(New SqlClient.SqlParameter("@Kod", "V"))
				Else
					.Parameters.Add(New SqlClient.SqlParameter("@Kod", "I"))
				End If
				.ExecuteNonQuery()
			Next
		End With

		Return True
	End Function
	Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
		' Changes replace instead of merge: all stored rows for the customer are deleted, then the
		' current array is inserted and archived again.
		DodatnoBrisi(MojCmd)
		DodatnoNov(MojCmd)

		Return True
	End Function
	Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
		With MojCmd
			.CommandText = "sp_BrisiKomLimitDiv"
			.Parameters.Clear()
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", bSifra_Kup))
			.ExecuteNonQuery()
		End With

		Return True
	End Function
	Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", bSifra_Kup))
		End With
	End Sub
	Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", pSifKup))
		End With
	End Sub

	Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
		If bSifra_Kup = "" Then Return False
		Return True
	End Function

	Public Overloads Function Podigni(ByRef Sifra_Kup As String, OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
		pSifKup = Sifra_Kup
		Dim Dali As Boolean = Podigni(False, OpcPostoi, NasaGreska)
		Return Dali
	End Function
	Private Function SebePodigni() As Boolean
		Dim NasaGreska As Greski
		Dim Dali As Boolean = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
		Return Dali
	End Function
	Public Function DrugPodigni(ByRef wSifra_Kup As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
		' Unlike the Podigni overload, this also sets eCepnat to False before loading.
		pSifKup = wSifra_Kup : eCepnat = False
		Dim Dali As Boolean = Podigni(False, OpcPostoi, NasaGreska)
		Return Dali
	End Function

	Public Property Sifra_Kup() As String
		Get
			Return bSifra_Kup
		End Get
		Set(ByVal Value As String)
			' Trimming makes " 123 " and "123" the same customer; any non-empty code loads that
			' customer at once through SebePodigni with PostoiNepostoi.
			bSifra_Kup = Value.Trim
			If KompletenKluc(True) Then SebePodigni()
		End Set
	End Property
	Public Property StavkiDiv() As KomDiv()
		Get
			Return bStavki
		End Get
		Set(ByVal Value As KomDiv())
			' The incoming array is copied, so later edits to the caller's array do not touch the
			' stored rows. Rows that differ from the stored ones, or a change in the number of rows,
			' mark the object as changed.
			' When the length differs, the stored array is rebuilt empty, so every non-default row
			' counts as changed.
			If Value Is Nothing Then ReDim Value(-1)
			Dim i As Integer, j As Integer = UBound(Value), Stara(j) As KomDiv
			Array.Copy(Value, Stara, j + 1)
			' ValueType.Equals compares all three fields, so a row that differs only in ImeDiv
			' also counts as changed.
			If bStavki Is Nothing OrElse Stara.Length <> bStavki.Length Then ReDim bStavki(j) : ObrabCepnat(True)
			For i = 0 To j
				If Not Stara(i).Equals(bStavki(i)) Then bStavki(i) = Stara(i) : ObrabCepnat(True)
			Next
		End Set
	End Property
	Public WriteOnly Property ImaPromena() As Boolean
		Set(ByVal Value As Boolean)
			bImaProm = Value
		End Set
	End Property

	Public Event SmenetBroj()
	Public Event DodeliOdObj(ByVal ImeArt As String)
End Class
