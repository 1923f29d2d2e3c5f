' Keeps a list of rows under a two-part key, a code (Sifra_Kup) and a start date (Datum_Od), and
' moves them to and from the database through stored procedures by filling the hooks that
' BazaOpstObj overrides. Setting either key property reloads the object once the code is
' non-empty, and PodigniDodatno reads the rows into bStavki. Saving an existing object deletes
' every row under the key with DodBrs and then inserts each filled row again; a new object only
' inserts. ParamKluc clears the command's parameters each time it runs, so every stored-procedure
' call starts with just the two key values. DodeliOdObj is raised after loads, resets and
' DodatnoRaise.
Option Strict On
Option Explicit On

Public Class BazaRutiPlanDob
	Inherits BazaOpstObj

	''' <summary>
	''' Raised by DrugoReset, DodatnoRaise and both load paths, whether or not the load succeeded.
	''' </summary>
	Public Event DodeliOdObj()
	Private bSifra_Kup As String, bDatum_Od As Date = Today
	''' <summary>
	''' Row buffer; after a load or reset it is exactly as long as the row count, so UBound gives -1
	''' when there are no rows.
	''' </summary>
	Private bStavki() As RutiPlanDob
	Private pSifra_Kup As String, pDatum_Od As Date

	Public Overrides Function InternoIme() As String
		Return "RutiPlanDob"
	End Function

	''' <summary>
	''' Both key parts go back to their starting values: an empty code and today's date.
	''' </summary>
	Protected Overrides Sub KlucReset()
		bSifra_Kup = ""
		bDatum_Od = Today
	End Sub

	''' <summary>
	''' An empty array rather than Nothing, so the UBound loop in CistoDodatnoNov simply runs zero
	''' times.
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
			.CommandText = "sp_PodigniRutiPlanDob"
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
			.CommandText = "SP_BrisiRutiPlanDob"
			Call ParamKluc(MojCmd)
		End With
	End Sub

	''' <summary>
	''' Inserts each row with one call per row, reusing the command. Rows with an empty Sifra_OE or
	''' DenOdNedela are skipped. Returns True once the loop ends, including when there are no rows;
	''' an exception from ExecuteNonQuery is not caught here.
	''' </summary>
	Protected Function CistoDodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
		Dim I As Integer
		With MojCmd
			For I = 0 To UBound(bStavki)
				If bStavki(I).Sifra_OE <> "" And bStavki(I).DenOdNedela <> "" Then
					.CommandText = "sp_ZacuvajRutiPlanDob"
					' This runs before every row because ParamKluc clears the collection, which
					' drops the previous row's parameters and the @Greska parameter left by
					' DodBrs.
					Call ParamKluc(MojCmd)
					.Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", bStavki(I).Sifra_OE))
					.Parameters.Add(New SqlClient.SqlParameter("@DenOdNedela", bStavki(I).DenOdNedela))
					.Parameters.Add(New SqlClient.SqlParameter("@Cas_Od", bStavki(I).Cas_Od))
					.Parameters.Add(New SqlClient.SqlParameter("@Cas_Do", bStavki(I).Cas_Do))
					.Parameters.Add(New SqlClient.SqlParameter("@DenZaNaracka", bStavki(I).DenZaNaracka))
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
				.CommandText = "sp_BrisiRutiPlanDob"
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
	''' Update is delete-then-reinsert: if the delete fails, nothing is inserted and False is
	''' returned.
	''' </summary>
	Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
		If Not DodBrs(MojCmd) Then Return False
		DodatnoIzm = DodatnoNov(MojCmd)
	End Function

	Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
		DodatnoBrisi = DodBrs(MojCmd)
	End Function

	''' <summary>
	''' Only the object's state and a non-empty code are checked; the date is never validated. The
	''' message joins three resource strings, for example "nevneseno" + "pole" + "meni-komint" when
	''' the code is empty.
	''' </summary>
	Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
		Dim Poraka As String = resTek.GetStrRob("nevneseno"), Polina As String = resTek.GetStrRob("pole"), Zbor As String

		Zbor = ""
		If eSostojba = SostDataObj.Nedefiniran Then
			NasaGreska.Poraka = "Nedefiniran"
			Return False
		End If
		If bSifra_Kup = "" Then Zbor = resTek.GetStrRob("meni-komint")
		If Zbor <> "" Then
			NasaGreska.Poraka = Poraka & Polina & Zbor
			Return False
		End If
		Return True
	End Function

	''' <summary>
	''' Only the two key fields are read, and only when DaliSifra is True; a read or conversion
	''' error is shown and swallowed, leaving earlier values in place.
	''' </summary>
	Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
		Dim BrojSt As Integer = -1

		Try
			If DaliSifra Then
				bSifra_Kup = Convert.ToString(sqlRead.Item("Sifra_Kup"))
				bDatum_Od = Konv.ObjVoDate(sqlRead.Item("Datum_Od"))
			End If
		Catch ex As Exception
			MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
		End Try
	End Sub

	''' <summary>
	''' Reads all rows for the current key on the given connection. The buffer starts at 21 slots
	''' and grows by 100 whenever it fills: the 22nd row (index 21 &gt; 20) raises the bound to 120.
	''' </summary>
	Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
		Dim MojCmd As New SqlClient.SqlCommand, sqlRead As SqlClient.SqlDataReader
		Dim NovaGol As Integer, BrStavki As Integer = -1, GolBroj As Integer = 20, I As Integer

		ReDim bStavki(GolBroj)
		With MojCmd
			.Connection = cnTek
			.CommandType = CommandType.StoredProcedure
			.CommandText = "sp_PodigniRutiPlanDob"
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
			bStavki(NovaGol).Sifra_OE = Konv.ObjVoStr(sqlRead.Item("Sifra_OE"))
			bStavki(NovaGol).ImeOrg = Konv.ObjVoStr(sqlRead.Item("ImeOrg"))
			bStavki(NovaGol).DenOdNedela = Konv.ObjVoStr(sqlRead.Item("DenOdNedela"))
			bStavki(NovaGol).Cas_Od = Konv.ObjVoDate(sqlRead.Item("Cas_Od"))
			bStavki(NovaGol).Cas_Do = Konv.ObjVoDate(sqlRead.Item("Cas_Do"))
			bStavki(NovaGol).DenZaNaracka = Konv.ObjVoStr(sqlRead.Item("DenZaNaracka"))
		End While
		sqlRead.Close()
		' Trims the spare slots; with no rows BrStavki is still -1, which leaves an empty array.
		ReDim Preserve bStavki(BrStavki)
	End Sub

	Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
			.Parameters.Clear()
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", bSifra_Kup))
			.Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", bDatum_Od))
		End With
	End Sub

	Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
			.Parameters.Clear()
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", bSifra_Kup))
			.Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", bDatum_Od))
		End With
	End Sub

	''' <summary>
	''' GledajBroj is not used; the key counts as complete as soon as the code is non-empty.
	''' </summary>
	Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
		If bSifra_Kup = "" Then Return False

		Return True
	End Function

	''' <summary>
	''' Passes False as the first argument, where SebePodigni passes True; DodeliOdObj fires even
	''' when the load fails.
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

	Public Property Sifra_Kup() As String
		Get
			Return bSifra_Kup
		End Get
		Set(ByVal Value As String)
			' The value is trimmed before storing, so a code of only spaces counts as empty and
			' does not trigger a load.
			bSifra_Kup = Value.Trim
			' Each key change loads again: setting the code and then the date loads twice, while
			' setting the date first loads only once.
			If KompletenKluc(True) Then SebePodigni()
		End Set
	End Property

	Public Property Datum_Od() As Date
		Get
			Return bDatum_Od
		End Get
		Set(ByVal Value As Date)
			bDatum_Od = Value
			If KompletenKluc(True) Then SebePodigni()
		End Set
	End Property

	Public Property Stavki() As RutiPlanDob()
		Get
			Return bStavki
		End Get
		Set(ByVal Value As RutiPlanDob())
			' Nothing is stored as is, and the object is not marked changed.
			If Value Is Nothing Then
				bStavki = Nothing
			Else
				' The input is copied rather than kept. A change of length, or every element
				' that differs from the stored one, marks the object changed; an empty array
				' changes nothing when the stored one is also empty.
				Dim Gole As Integer = UBound(Value)
				Dim Temp(Gole) As RutiPlanDob
				Array.Copy(Value, Temp, Gole + 1)
				' After a resize every slot is freshly allocated. For example, going from 3 stored
				' rows to 2 gives two fresh slots and a change mark, and the loop then copies each
				' new row that differs from its fresh slot.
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
