' Keeps one record, keyed by article code and marking, in step with the database through stored
' procedures. It also keeps two child lists, marking elements and customer links. The overridden
' hooks of BazaOpstObj supply the SQL for each step: save (ParamNov, DodatnoNov), change
' (ParamIzm, DodatnoIzm), delete (ParamBrisi, DodatnoBrisi) and load (ParamPodigni, Smesti,
' PodigniDodatno). Once both key properties are filled, setting either one reloads the record at
' once. Each Podigni overload and each reset raises DodeliOdObj afterwards.
Option Strict On
Option Explicit On 

Public Class BazaDeklArt
	Inherits BazaOpstObj

	''' <summary>
	''' Raised after each Podigni overload, after DrugoReset and from DodatnoRaise, so listeners can
	''' refresh what they show from the properties.
	''' </summary>
	Public Event DodeliOdObj()

	'-- Promeni se entitet treba da osvezes.
	Protected Overrides Sub DodatnoRaise()
	 RaiseEvent DodeliOdObj()
	End Sub

	''' <summary>
	''' Clears only the non-key data; the key is cleared by KlucReset. ReDim (-1) leaves zero-length
	''' arrays, not Nothing, so UBound gives -1 and the save loops in CistoDodatnoNov run zero
	''' times.
	''' </summary>
	Public Overrides Sub DrugoReset()

		bDeklTekst = ""
		bSifra_KatPak = ""
		bImeArt = ""
		bUpatstvo = ""
		ReDim bStaKup(-1)
		ReDim bOzn_Elem(-1)
		bSlika = Nothing
		RaiseEvent DodeliOdObj()

	End Sub
	Public Overrides Function InternoIme() As String
		Return "DeklArt"
	End Function
	Protected Overrides Sub KlucReset()
		bSifra_Art = ""
		bOzn = ""
	End Sub
	''' <summary>
	''' Clears the parameters before adding the key, so it must be called before any other parameter
	''' is added to the command.
	''' </summary>
	Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
			.Parameters.Clear()
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifra_Art))
			.Parameters.Add(New SqlClient.SqlParameter("@Ozn", bOzn))
		End With
	End Sub
	''' <summary>
	''' Uses the pending key set by Podigni(Sifra_Art, Ozn, ...), so another record can be loaded
	''' without first assigning the key properties, whose setters would trigger their own reload.
	''' </summary>
	Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
			.Parameters.Clear()
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", pSifra_Art))
			.Parameters.Add(New SqlClient.SqlParameter("@Ozn", pOzn))
		End With
	End Sub
	Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
			.CommandText = "sp_BrisiDeklArt"
			Call ParamKluc(MojCmd)
		End With
	End Sub
	''' <summary>
	''' Sends the same values as ParamNov but to the update procedure; an empty category code and a
	''' missing picture are both sent as DBNull.
	''' </summary>
	Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
			.CommandText = "sp_IzmeniDeklArt"
			Call ParamKluc(MojCmd)
			' The parameter is typed Image so that the byte array is sent as binary data.
			.Parameters.Add(New SqlClient.SqlParameter("@FileTmp", SqlDbType.Image))
			.Parameters.Item("@FileTmp").Value = IIf(bSlika Is Nothing, System.DBNull.Value, bSlika)
			.Parameters.Add(New SqlClient.SqlParameter("@DeklTekst", bDeklTekst))
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_KatPak", IIf(bSifra_KatPak = "", System.DBNull.Value, bSifra_KatPak)))
			.Parameters.Add(New SqlClient.SqlParameter("@ImeArt", bImeArt))
			.Parameters.Add(New SqlClient.SqlParameter("@Upatstvo", bUpatstvo))
		End With
	End Sub
	''' <summary>
	''' Sends one sp_ZacuvajOznaka call for each non-empty marking element, then one
	''' sp_ZacuvajDeklArtKup call for each customer with a non-empty code, reusing one command and
	''' rebuilding its key for each row. Example: markings {"A", "", "B"} give two calls. It always
	''' returns True; a failing call throws to the caller.
	''' </summary>
	Private Function CistoDodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
		' When the marking list is Nothing, only the marking loop is skipped; customer links are
		' still saved.
		Dim i As Integer
		If Not bOzn_Elem Is Nothing Then
		With MojCmd
			.CommandText = "sp_ZacuvajOznaka"
			For i = 0 To UBound(bOzn_Elem)
				If bOzn_Elem(i) <> "" Then
					.Parameters.Clear()
					Call ParamKluc(MojCmd)
					.Parameters.Add(New SqlClient.SqlParameter("@Ozn_Elem", bOzn_Elem(i)))
					.ExecuteNonQuery()
				End If
			Next
		End With
		End If


		' A customer list of Nothing ends the save once the markings are written.
		If bStaKup Is Nothing Then Return True
		With MojCmd
			.CommandText = "sp_ZacuvajDeklArtKup"
			For i = 0 To UBound(bStaKup)
				If bStaKup(i).Sifra_Kup <> "" Then
					.Parameters.Clear()
					Call ParamKluc(MojCmd)
					.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", bStaKup(i).Sifra_Kup))
					.ExecuteNonQuery()
				End If
			Next
		End With
		Return True
	End Function

	Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
		Return CistoDodatnoNov(MojCmd)
	End Function

	''' <summary>
	''' Deletes all markings, then deletes the customer links only if the first procedure returned
	''' 0. The result is True only when every procedure that ran returned 0. Exceptions are
	''' swallowed, so the caller sees only the returned flag.
	''' </summary>
	Protected Function DodBrs(ByVal MojCmd As SqlClient.SqlCommand, ByVal ParalDok As Boolean) As Boolean
		Dim bzaGres As Boolean = True
		Dim ResOper As Integer
		Dim PomOper As Boolean = False
		Try
			With MojCmd
				.CommandText = "sp_BrisiOznaka"
				.Parameters.Clear()
				Call ParamKluc(MojCmd)
				.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Greska", System.Data.SqlDbType.Int))
				' ReturnValue direction captures the procedure's RETURN value; 0 is treated as
				' success.
				.Parameters.Item("@Greska").Direction = ParameterDirection.ReturnValue
				.ExecuteNonQuery()
				ResOper = Convert.ToInt32(.Parameters.Item("@Greska").Value)

				If ResOper = 0 Then
					PomOper = True
				Else
					PomOper = False
				End If

			End With
			If PomOper = bzaGres Then
				With MojCmd
					.CommandText = "sp_BrisiDeklArtKup"
					.Parameters.Clear()
					Call ParamKluc(MojCmd)
					.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Greska", System.Data.SqlDbType.Int))
					.Parameters.Item("@Greska").Direction = ParameterDirection.ReturnValue
					.ExecuteNonQuery()
					ResOper = Convert.ToInt32(.Parameters.Item("@Greska").Value)
					If ResOper = 0 Then
						PomOper = True
					Else
						PomOper = False
					End If
				End With
			End If
		Catch bla As Exception
		End Try
		Return PomOper
	End Function


	''' <summary>
	''' A change replaces the child rows: everything is deleted, then rewritten from the current
	''' arrays. AndAlso skips the rewrite when the deletion did not report success.
	''' </summary>
	Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
		'Izmena znaci Brisi i Zacuvaj
		Return DodBrs(MojCmd, False) AndAlso DodatnoNov(MojCmd)
	End Function
	Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
		Return DodBrs(MojCmd, False)
	End Function
	Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)

		With MojCmd
			' Writes the main record only; the child lists are written afterwards by DodatnoNov.
			.CommandText = "sp_ZacuvajDeklArt"
			Call ParamKluc(MojCmd)
			.Parameters.Add(New SqlClient.SqlParameter("@DeklTekst", bDeklTekst))
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_KatPak", IIf(bSifra_KatPak = "", System.DBNull.Value, bSifra_KatPak)))

			.Parameters.Add(New SqlClient.SqlParameter("@ImeArt", bImeArt))
			.Parameters.Add(New SqlClient.SqlParameter("@Upatstvo", bUpatstvo))
			.Parameters.Add(New SqlClient.SqlParameter("@FileTmp", SqlDbType.Image))
			.Parameters.Item("@FileTmp").Value = IIf(bSlika Is Nothing, System.DBNull.Value, bSlika)
		End With
	End Sub

	''' <summary>
	''' True reloads with the current key fields; False uses the pending key from the Podigni
	''' overloads.
	''' </summary>
	Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
		With MojCmd
			.CommandText = "sp_PodigniDeklArt"

			If SebePodigni Then
				Call ParamKluc(MojCmd)
			Else
				Call ParamKluc_OdParam(MojCmd)
			End If
		End With
	End Sub

	''' <summary>
	''' Loads the markings, then the customers, with two readers on the same connection. A non-zero
	''' return value shows a message and stops, so the customers are not loaded when the marking
	''' load fails.
	''' </summary>
	Protected Overrides Sub PodigniDodatno(ByVal cnTek As System.Data.SqlClient.SqlConnection)
		Dim MojCmd As New SqlClient.SqlCommand
		Dim Dr As SqlClient.SqlDataReader = Nothing
		Try

			With MojCmd
				.Connection = cn
				.CommandText = "sp_PodigniOznaka"
				.CommandType = CommandType.StoredProcedure
				.Parameters.Clear()
				Call ParamKluc(MojCmd)
				.Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
				.Parameters.Item("@Greska").Direction = ParameterDirection.ReturnValue
			End With

			Dr = MojCmd.ExecuteReader()
			Call DodeliStavkiOdReaderOzn(Dr)
			' The reader is closed before @Greska is read, because ADO.NET fills return values
			' only after the reader is closed; it also frees the connection for the next command.
			Dr.Close()
			If Convert.ToInt32(MojCmd.Parameters.Item("@Greska").Value) <> 0 Then MsgBox("Greska - Dodaj ") : Exit Sub

			With MojCmd
				.Connection = cn
				.CommandText = "sp_PodigniKupZaDeklArt"
				.CommandType = CommandType.StoredProcedure
				.Parameters.Clear()
				Call ParamKluc(MojCmd)

				.Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
				.Parameters.Item("@Greska").Direction = ParameterDirection.ReturnValue
			End With
			Dr = MojCmd.ExecuteReader()
			Call DodeliStavkiOdReaderKup(Dr)
			Dr.Close()
			If Convert.ToInt32(MojCmd.Parameters.Item("@Greska").Value) <> 0 Then MsgBox("Greska - Dodaj ") : Exit Sub

		Catch bla As Exception
			MessageBox.Show(bla.GetBaseException.ToString & " " & bla.Message)
			If (Not Dr Is Nothing) AndAlso Not Dr.IsClosed Then Dr.Close()
		End Try
	End Sub

	''' <summary>
	''' Grows the array by one per row. Three rows give indices 0..2 (UBound 2); no rows leave a
	''' zero-length array with UBound -1.
	''' </summary>
	Private Sub DodeliStavkiOdReaderOzn(ByVal sqlRead As SqlClient.SqlDataReader)
		Dim Brojac_Elem As Integer = -1
		'-- sredi alocation
		ReDim bOzn_Elem(-1)
		While sqlRead.Read()
			Brojac_Elem = Brojac_Elem + 1
			ReDim Preserve bOzn_Elem(Brojac_Elem)
			bOzn_Elem(Brojac_Elem) = Konv.ObjVoStr(sqlRead("Ozn_Elem"))
		End While

		ReDim Preserve bOzn_Elem(Brojac_Elem)
	End Sub

	''' <summary>
	''' Same growth pattern as the marking loader, copying both customer columns into each StaKup
	''' element.
	''' </summary>
	Private Sub DodeliStavkiOdReaderKup(ByVal sqlRead As SqlClient.SqlDataReader)
		Dim Brojac As Integer = -1

		ReDim bStaKup(-1)

		While sqlRead.Read()
			Brojac = Brojac + 1

			ReDim Preserve bStaKup(Brojac)
			With bStaKup(Brojac)

				.Sifra_Kup = Konv.ObjVoStr(sqlRead("Sifra_Kup"))
				.ImeKup = Konv.ObjVoStr(sqlRead("ImeKup"))

			End With
		End While

		ReDim Preserve bStaKup(Brojac)
	End Sub

	''' <summary>
	''' The only check made is on the undefined state: it then returns False with the message
	''' "Nedefiniran" in NasaGreska; in every other state it returns True.
	''' </summary>
	Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean

		' Ke vrakja true ili false vo Zavisnost dali postoi greska pri proverkata
		'a ke generira soodvetna poraka koja ke se smesti vo NasaGreska.Poraka  
		'--------------------------------------------------------------------------
		Dim PomRet As Boolean = False
		Dim Nevneseno As String = resTek.GetString("nevneseno")
		Dim KojePole As String = resTek.GetString("pole")
		Dim Poraka As String = ""

		'--- Ovde posebna proverka koja ne bara sifri
		If eSostojba = SostDataObj.Nedefiniran Then
			NasaGreska.Poraka = "Nedefiniran"
			Return False
		End If

		Return True
	End Function

	''' <summary>
	''' DaliSifra decides whether the key columns are also copied. When FileTmp is DBNull the method
	''' returns early, so bSlika keeps the value it already had.
	''' </summary>
	Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)

		Try
			If DaliSifra Then
				bSifra_Art = Konv.ObjVoStr(sqlRead("Sifra_Art"))
				bOzn = Konv.ObjVoStr(sqlRead("Ozn"))
			End If
			bDeklTekst = Konv.ObjVoStr(sqlRead("DeklTekst"))
			bSifra_KatPak = Konv.ObjVoStr(sqlRead("Sifra_KatPak"))
			bImeArt = Konv.ObjVoStr(sqlRead("ImeArt"))
			bUpatstvo = Konv.ObjVoStr(sqlRead("Upatstvo"))
			If sqlRead("FileTmp") Is System.DBNull.Value Then Exit Sub
			bSlika = CType(sqlRead("FileTmp"), Byte())
		Catch ex As Exception
			MsgBox(ex.Message + ex.Source + ex.GetBaseException.ToString())
		End Try
	End Sub


	''' <summary>
	''' An unset key counts as incomplete, because VB compares a Nothing string as equal to "".
	''' </summary>
	Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
		If bSifra_Art = "" OrElse bOzn = "" Then Return False
		Return True
	End Function

	'-- Ova e sosema suficentno ako ima eden zavisen parametar vo Kluc kako sto AlFa primerot
	Public Overloads Function Podigni(ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
		Podigni = Podigni(False, OpcPostoi, NasaGreska)
		RaiseEvent DodeliOdObj()
	End Function

	''' <summary>
	''' Stores the pending key, then loads through ParamKluc_OdParam without assigning the key
	''' properties.
	''' </summary>
	Public Overloads Function Podigni(ByVal Sifra_Art As String, ByVal Ozn As String, ByVal OpcPostoi As PodigniOpcii, Optional ByRef NasaGreska As Greski = Nothing) As Boolean
		pSifra_Art = Sifra_Art
		pOzn = Ozn

		Podigni = Podigni(False, OpcPostoi, NasaGreska)

		RaiseEvent DodeliOdObj()
	End Function

	''' <summary>
	''' Reloads the record for the current key; this is called from the key setters.
	''' </summary>
	Private Function SebePodigni() As Boolean
		Dim bla As Greski = Nothing
		SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, bla)
		RaiseEvent DodeliOdObj()
	End Function


	Private bSifra_Art As String
	Public Property Sifra_Art() As String
		Get
			Sifra_Art = bSifra_Art
		End Get
		Set(ByVal Value As String)
			' Example: with Ozn already "X", setting Sifra_Art to "A" loads A/X at once. When both
			' parts of a full key change, the first assignment already loads a record with the
			' mixed key.
			bSifra_Art = Value
			If KompletenKluc(True) Then SebePodigni()
		End Set
	End Property

	Private bOzn As String
	Public Property Ozn() As String
		Get
			Ozn = bOzn
		End Get
		Set(ByVal Value As String)
			bOzn = Value
			If KompletenKluc(True) Then SebePodigni()
		End Set
	End Property

	''' <summary>
	''' Pending key used by the Podigni overloads; only pSifra_Art and pOzn are read in this class.
	''' </summary>
	Private pSifra_Art, pOzn, pDeklTekst, pSifra_KatPak, pImeArt, pUpatstvo As String

	Public Structure StaKup
		Public Sifra_Kup As String
		Public ImeKup As String
	End Structure

	Private bDeklTekst As String
	Public Property DeklTekst() As String
		Get
			DeklTekst = bDeklTekst
		End Get
		Set(ByVal Value As String)
			' The value is trimmed, and ObrabCepnat runs only on a real change, so assigning " abc
			' " to a field holding "abc" changes nothing.
			Dim PomStr As String
			PomStr = Trim(Value)

			If PomStr <> bDeklTekst Then
				bDeklTekst = PomStr
				'--- Ova go pravam svukade kade postoi vo katalog objektot
				Call ObrabCepnat(True)
			End If
		End Set
	End Property

	Private bSifra_KatPak As String
	Public Property Sifra_KatPak() As String
		Get
			Sifra_KatPak = bSifra_KatPak
		End Get
		Set(ByVal Value As String)
			Dim PomStr As String
			PomStr = Trim(Value)

			If PomStr <> bSifra_KatPak Then
				bSifra_KatPak = PomStr
				'--- Ova go pravam svukade kade postoi vo katalog objektot
				Call ObrabCepnat(True)
			End If
		End Set
	End Property

	Private bImeArt As String
	Public Property ImeArt() As String
		Get
			ImeArt = bImeArt
		End Get
		Set(ByVal Value As String)
			Dim PomStr As String
			PomStr = Trim(Value)

			If PomStr <> bImeArt Then
				bImeArt = PomStr
				'--- Ova go pravam svukade kade postoi vo katalog objektot
				Call ObrabCepnat(True)
			End If
		End Set
	End Property

	Private bUpatstvo As String
	Public Property Upatstvo() As String
		Get
			Upatstvo = bUpatstvo
		End Get
		Set(ByVal Value As String)
			Dim PomStr As String
			PomStr = Trim(Value)

			If PomStr <> bUpatstvo Then
				bUpatstvo = PomStr
				'--- Ova go pravam svukade kade postoi vo katalog objektot
				Call ObrabCepnat(True)
			End If
		End Set
	End Property

	''' <summary>
	''' The setter copies element by element into the class's own array, reusing it when the upper
	''' bounds match, so later edits to the caller's array are not seen. Unlike the text setters, it
	''' does not call ObrabCepnat.
	''' </summary>
	Private bOzn_Elem() As String
	Public Property Ozn_Elem() As String()
		Get
			Return bOzn_Elem
		End Get
		Set(ByVal Value() As String)

			If Value Is Nothing Then
				bOzn_Elem = Nothing
				Exit Property
			End If

			Dim Brojac As Integer
			Dim NizMax As Integer = UBound(Value)

			If bOzn_Elem Is Nothing OrElse (UBound(Value) <> UBound(bOzn_Elem)) Then
				ReDim bOzn_Elem(NizMax)
			End If

			For Brojac = 0 To NizMax
				bOzn_Elem(Brojac) = Value(Brojac)
			Next

		End Set
	End Property

	''' <summary>
	''' Copies each StaKup field by field, in the same way as Ozn_Elem; Nothing clears the list, so
	''' the customer loop in CistoDodatnoNov is skipped.
	''' </summary>
	Private bStaKup() As StaKup
	Public Property StavkiKup() As StaKup()
		Get
			Return bStaKup
		End Get
		Set(ByVal Value() As StaKup)

			If Value Is Nothing Then
				bStaKup = Nothing
				Exit Property
			End If

			Dim Brojac As Integer
			Dim NizMax As Integer = UBound(Value)

			If bStaKup Is Nothing OrElse (UBound(Value) <> UBound(bStaKup)) Then
				ReDim bStaKup(NizMax)
			End If

			For Brojac = 0 To NizMax
				With bStaKup(Brojac)
					.Sifra_Kup = Value(Brojac).Sifra_Kup
					.ImeKup = Value(Brojac).ImeKup

				End With
			Next

		End Set
	End Property


	'Ova e so cel da se znae - dali ja digniv slikata ili ne 
	Private bDigniSlikaDali As Boolean
	Public Property DigniSlikaDali() As Boolean
		Get
			DigniSlikaDali = bDigniSlikaDali
		End Get
		Set(ByVal Value As Boolean)
			bDigniSlikaDali = Value
		End Set
	End Property

	Private bImaseSlika As Boolean
	Private bSlika() As Byte
	''' <summary>
	''' The setter calls ObrabCepnat on every assignment, without comparing against the old bytes.
	''' </summary>
	Public Property Slika() As Byte()
		Get
			Return bSlika
		End Get
		Set(ByVal Value() As Byte)
			bSlika = Value
			ObrabCepnat(True)
		End Set
	End Property

	Private bBeseSlika() As Byte
	
	Private bVerSlika As String
	Public Property VerSlika() As String
		Get
			Return bVerSlika
		End Get
		Set(ByVal Value As String)
			bVerSlika = Value
		End Set
	End Property

End Class
