' Keeps a list of rows under a two-part key, a code (Sifra_Pat) and a date (Datum), and moves them
' to and from the database through stored procedures by filling the hooks that BazaOpstObj
' overrides. Setting either key property reloads the object once the code is non-empty, and
' PodigniDodatno reads the rows into bStavki. Saving an existing object deletes every row under
' the key with DodBrs and then inserts each filled row again; a new object only inserts. ParamKluc
' clears the command's parameters each time it runs, so every call starts with just the key.
' DodeliOdObj is raised after loads, resets and DodatnoRaise.
Option Strict On
Option Explicit On 
Public Class BazaRutiZaDatum
	Inherits BazaOpstObj

	Public Event DodeliOdObj()
	Private bSifra_Pat As String, bDatum As Date = Today

	''' <summary>
	''' Row buffer; after a load or reset it is exactly as long as the row count, so an empty result
	''' gives UBound -1.
	''' </summary>
	Private bStavki() As RutiPlan
	Private pSifra_Pat As String, pDatum As Date

	Public Overrides Function InternoIme() As String
		Return "RutiPlan"
	End Function

	''' <summary>
	''' Only the code is cleared; bDatum keeps its current value across a key reset.
	''' </summary>
	Protected Overrides Sub KlucReset()
		bSifra_Pat = ""
	End Sub

	''' <summary>
	''' An empty array rather than Nothing, so the UBound loop in CistoDodatnoNov runs zero times.
	''' </summary>
	Public Overrides Sub DrugoReset()
		ReDim bStavki(-1)
		RaiseEvent DodeliOdObj()
	End Sub

	''' <summary>
	''' ParamKluc and ParamKluc_OdParam add the same two values, so either branch sends the current
	''' code and date.
	''' </summary>
	Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
		With MojCmd
			.CommandText = "sp_PodigniRutiZaDatum"
			.Parameters.Clear()
			If SebePodigni Then
				Call ParamKluc(MojCmd)
			Else
				Call ParamKluc_OdParam(MojCmd)
			End If
		End With
	End Sub

	Protected Overrides Sub DodatnoRaise()
		RaiseEvent DodeliOdObj()
	End Sub

	Public Sub ForsCepnat()
		ObrabCepnat(True)
	End Sub

	''' <summary>
	''' Only the command name is set here; the rows themselves are written by DodatnoNov.
	''' </summary>
	Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
			.CommandText = "SP_ZacuvajNisto"
		End With
	End Sub

	Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
			.CommandText = "SP_ZacuvajNisto"
		End With
	End Sub

	Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
			.CommandText = "SP_BrisiRutiZaDatum"
			Call ParamKluc(MojCmd)
		End With
	End Sub

	''' <summary>
	''' Inserts each row with one call per row, reusing the command. Rows with an empty Rbr or
	''' Sifra_Kup are skipped. Returns True once the loop ends, including when there are no rows;
	''' errors from ExecuteNonQuery propagate.
	''' </summary>
	Protected Function CistoDodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
		Dim I As Integer
		With MojCmd
			For I = 0 To UBound(bStavki)
				If bStavki(I).Rbr <> "" And bStavki(I).Sifra_Kup <> "" Then
					.CommandText = "sp_ZacuvajRutiZaDatum"
					' Must run before each row: it clears the collection, dropping the previous
					' row's parameters and the @Greska parameter left by DodBrs.
					Call ParamKluc(MojCmd)
					.Parameters.Add(New SqlClient.SqlParameter("@Rbr", bStavki(I).Rbr))
					.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", bStavki(I).Sifra_Kup))
					' An empty Sifra_Obj is sent as a database NULL rather than as an empty
					' string.
					.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", IIf(bStavki(I).Sifra_Obj = "", System.DBNull.Value, bStavki(I).Sifra_Obj)))
					.ExecuteNonQuery()
				End If
			Next
		End With
		CistoDodatnoNov = True
	End Function

	Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
		DodatnoNov = CistoDodatnoNov(MojCmd)
	End Function

	Protected Function DodBrs(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
		Dim IzlezCode As Integer
		DodBrs = False
		Try
			With MojCmd
				.CommandText = "sp_BrisiRutiZaDatum"
				Call ParamKluc(MojCmd)
				.Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
				.Parameters("@Greska").Direction = ParameterDirection.ReturnValue
				.ExecuteNonQuery()
				IzlezCode = Convert.ToInt32(.Parameters("@Greska").Value)
				If IzlezCode = 0 Then DodBrs = True Else DodBrs = False
			End With
		Catch ex As Exception
			MsgBox("DodBrs: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Update is delete-then-reinsert; a failed delete stops the save before any insert.
	''' </summary>
	Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
		If Not DodBrs(MojCmd) Then Return False
		DodatnoIzm = DodatnoNov(MojCmd)
	End Function

	Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
		DodatnoBrisi = DodBrs(MojCmd)
	End Function

	''' <summary>
	''' Only the object's state and a non-empty code are checked; the date is not validated. The
	''' message joins the "nevneseno", "pole" and "meni-OE" resource strings.
	''' </summary>
	Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
		Dim Poraka As String = resTek.GetStrRob("nevneseno"), Polina As String = resTek.GetStrRob("pole"), Zbor As String

		Zbor = ""
		If eSostojba = SostDataObj.Nedefiniran Then
			NasaGreska.Poraka = "Nedefiniran"
			Return False
		End If
		If bSifra_Pat = "" Then Zbor = resTek.GetStrRob("meni-OE")
		If Zbor <> "" Then
			NasaGreska.Poraka = Poraka & Polina & Zbor
			Return False
		End If
		Return True
	End Function

	''' <summary>
	''' Reads only the two key fields, and only when DaliSifra is True; errors are shown and
	''' swallowed, so the previous values remain.
	''' </summary>
	Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
		Dim BrojSt As Integer = -1

		Try
			If DaliSifra Then
				bSifra_Pat = Convert.ToString(sqlRead.Item("Sifra_Pat"))
				bDatum = Konv.ObjVoDate(sqlRead.Item("Datum"))
			End If
		Catch ex As Exception
			MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
		End Try
	End Sub

	''' <summary>
	''' Loads all rows for the current key on the given connection. The buffer starts at 21 slots
	''' and grows by 100 when full: the 22nd row (index 21) raises the bound from 20 to 120.
	''' </summary>
	Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
		Dim MojCmd As New SqlClient.SqlCommand, sqlRead As SqlClient.SqlDataReader
		Dim NovaGol As Integer, BrStavki As Integer = -1, GolBroj As Integer = 20, I As Integer

		ReDim bStavki(GolBroj)
		With MojCmd
			.Connection = cnTek
			.CommandType = CommandType.StoredProcedure
			.CommandText = "sp_PodigniRutiZaDatum"
			Call ParamKluc(MojCmd)
		End With
		sqlRead = MojCmd.ExecuteReader
		While sqlRead.Read
			BrStavki += 1
			If BrStavki > GolBroj Then
				GolBroj += 100
				ReDim Preserve bStavki(GolBroj)
			End If
			NovaGol = BrStavki
			bStavki(NovaGol).Rbr = Konv.ObjVoStr(sqlRead.Item("Rbr"))
			bStavki(NovaGol).Sifra_Kup = Konv.ObjVoStr(sqlRead.Item("Sifra_Kup"))
			bStavki(NovaGol).ImeKup = Konv.ObjVoStr(sqlRead.Item("ImeKup"))
			bStavki(NovaGol).Sifra_Obj = Konv.ObjVoStr(sqlRead.Item("Sifra_Obj"))
			bStavki(NovaGol).ImeObj = Konv.ObjVoStr(sqlRead.Item("ImeObj"))
			bStavki(NovaGol).Adresa = Konv.ObjVoStr(sqlRead.Item("Adresa"))
		End While
		sqlRead.Close()
		' Cuts the array to the rows actually read; zero rows leave BrStavki at -1 and an empty
		' array.
		ReDim Preserve bStavki(BrStavki)
	End Sub

	Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
			.Parameters.Clear()
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", bSifra_Pat))
			.Parameters.Add(New SqlClient.SqlParameter("@Datum", bDatum))
		End With
	End Sub

	Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
			.Parameters.Clear()
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", bSifra_Pat))
			.Parameters.Add(New SqlClient.SqlParameter("@Datum", bDatum))
		End With
	End Sub

	''' <summary>
	''' GledajBroj is ignored; a non-empty code alone makes the key complete, since the date always
	''' has a value.
	''' </summary>
	Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
		If bSifra_Pat = "" Then Return False

		Return True
	End Function

	''' <summary>
	''' Passes False as the first argument, where SebePodigni passes True; the event fires even
	''' after a failed load.
	''' </summary>
	Public Overloads Function Podigni(ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
		Podigni = MyBase.Podigni(False, OpcPostoi, NasaGreska)
		RaiseEvent DodeliOdObj()
	End Function

	''' <summary>
	''' Its result and error details are discarded by both property setters that call it.
	''' </summary>
	Private Function SebePodigni() As Boolean
		Dim NasaGreska As Greski

		SebePodigni = MyBase.Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
		RaiseEvent DodeliOdObj()
	End Function

	Public Property Sifra_Pat() As String
		Get
			Return bSifra_Pat
		End Get
		Set(ByVal Value As String)
			' Trimming means a code of only spaces is treated as empty and triggers no load.
			bSifra_Pat = Value.Trim
			If KompletenKluc(True) Then SebePodigni()
		End Set
	End Property

	Public Property Datum() As Date
		Get
			Return bDatum
		End Get
		Set(ByVal Value As Date)
			bDatum = Value
			' Each key change triggers its own load, so setting the date before the code avoids a
			' second round trip.
			If KompletenKluc(True) Then SebePodigni()
		End Set
	End Property

	Public Property Stavki() As RutiPlan()
		Get
			Return bStavki
		End Get
		Set(ByVal Value As RutiPlan())
			' Nothing is stored as an empty array, and the object is marked changed only if it
			' held rows before.
			If Value Is Nothing Then
				If bStavki IsNot Nothing AndAlso bStavki.Length > 0 Then Call ObrabCepnat(True)
				ReDim bStavki(-1)
			Else
				' The input is copied into a new array. Each element that differs marks the
				' object changed. A length change clears the array first and marks the object
				' changed. Nothing is stored without marking a change.
				Dim Gole As Integer = UBound(Value)
				Dim Temp(Gole) As RutiPlan
				Array.Copy(Value, Temp, Gole + 1)
				' For example, replacing 3 stored rows with 2 leaves two fresh slots, and the loop
				' below then fills each one from the input where it differs.
				If bStavki Is Nothing OrElse Temp.Length <> bStavki.Length Then
					ReDim bStavki(Gole)
					Call ObrabCepnat(True)
				End If
				For I As Integer = 0 To Gole
					If Not Temp(I).Equals(bStavki(I)) Then
						bStavki(I) = Temp(I)
						Call ObrabCepnat(True)
					End If
				Next
			End If
		End Set
	End Property

End Class
