' Keeps a document's line records plus four header flags, and reads and writes them with stored
' procedures through the command or connection the base class passes in. On load, one reader fills
' the line array and takes the flags from its first row. On save, each line is sent as its own
' call. On edit, the stored lines are deleted by document key and written again from the array.
' When the setting VnesiFinRazl_OdobrZadolz_Art is "D" and VlIzl is "V", save also writes per-line
' financial difference rows and runs a per-article recalculation, and delete removes those rows
' before the lines.
Option Strict On
Public Class BazaDokrOdobr
	Inherits BazaDokr

	''' <summary>
	''' Read once per instance from TekParam when the object is created; "D" here, together with
	''' VlIzl "V", turns on the financial difference path in save, edit and delete.
	''' </summary>
	Public VnesiFinRazl_OdobrZadolz_Art As String = TekParam.ZemiStr("VnesiFinRazl_OdobrZadolz_Art")

	''' <summary>
	''' These four header values are held once per document but sent with every saved line; on load
	''' they are taken from the first row only.
	''' </summary>
	Private bZadolzDali As String
	Private bNacinPresm As String
	Private bDanNacinPresm As String
	Private bImaDanok As String

	''' <summary>
	''' Nothing means no lines are held, so save, recalculation and financial difference writing do
	''' nothing and return True; an empty array gives UBound -1, so their loops never run.
	''' </summary>
	Private bStavkiOdobr() As StaOdobr


	''' <summary>
	''' ImeArt, EdMera and POsnOdArt are filled on load but are not sent by either save procedure;
	''' Sifra_Tar is sent only with the financial difference rows.
	''' </summary>
	Public Structure StaOdobr
		public STRbr As Integer
		Public Sifra_Art As String
		Public ImeMat As String
		Public Kolic As Decimal
		Public BaznaCena As Decimal
		Public ProcOz As Decimal
		Public EdOdobrNeto As Decimal
		Public OdobrNeto As Decimal
		public POsn As Decimal
		Public Sifra_Tar As String  
		Public OdobrBruto As Decimal
		Public ImeArt As String
		Public EdMera As String
		Public POsnOdArt As Decimal
	End Structure

	public shared DefOznImaDodatna As String = "Z"


	public overrides function InternoIme() As String
		return "BazaDokrOdobr"
	end function

	''' <summary>
	''' These defaults are what gets saved with the lines unless a load or the properties replace
	''' them.
	''' </summary>
	Public Overrides Sub DrugoReset()
		MyBase.DrugoReset()
		bStavkiOdobr = Nothing

		bZadolzDali = "O"
		bNacinPresm = ""
		bDanNacinPresm = "D"
		bImaDanok = "D"
	End Sub

	''' <summary>
	''' Line rows are written before the financial difference rows, and the second step runs only if
	''' the first returns True.
	''' </summary>
	Protected Overrides Function ZacuvajExtraDodatno(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
		If VnesiFinRazl_OdobrZadolz_Art = "D" AndAlso VlIzl = "V" Then
			If CistoZacuvajExtraDodatno(MojCmd) Then
				Return ZacuvajFinRazl(MojCmd)
			End If
		Else
			Return CistoZacuvajExtraDodatno(MojCmd)
		End If
		Return False
	End Function

	''' <summary>
	''' Edit replaces rather than updates: all stored lines for the document are deleted, then the
	''' difference rows, then both are rebuilt from the array; a non-zero Greska from either delete
	''' returns False before anything is written.
	''' </summary>
	Protected Overrides Function IzmeniExtraDodatno(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
		If CistoBrisiDodatno(MojCmd) Then
			If VnesiFinRazl_OdobrZadolz_Art = "D" AndAlso VlIzl = "V" Then
				If CistoBrisiFinRazl(MojCmd) Then
					If CistoZacuvajExtraDodatno(MojCmd) Then
						Return ZacuvajFinRazl(MojCmd)
					End If
				End If
			Else
				Return CistoZacuvajExtraDodatno(MojCmd)
			End If
		End If
		Return False
	End Function

	Function CistoZacuvajExtraDodatno(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
		If bStavkiOdobr Is Nothing Then Return True
		Dim i As Integer

		With MojCmd
			' The delete helpers don't set CommandType, so they run with whatever type the command
			' already has; this method sets it for its own calls.
			.CommandType = CommandType.StoredProcedure
			.CommandText = "sp_ZacuvajStaDokrOdobr"
			For i = 0 To UBound(bStavkiOdobr)
				' The same command is reused for every line, so the previous line's parameters
				' must be cleared first.
				.Parameters.Clear()
				.Parameters.Add(New SqlClient.SqlParameter("@DokrId", DokrID))
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", Sifra_oe))
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Sifra_dok))
				.Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", Broj_dok))
				.Parameters.Add(New SqlClient.SqlParameter("@Imadodatna", DefOznImaDodatna))
				.Parameters.Add(New SqlClient.SqlParameter("@VlIzl", VlIzl))
				.Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok", Datum_dok))

				.Parameters.Add(New SqlClient.SqlParameter("@ZadolzDali", bZadolzDali))
				.Parameters.Add(New SqlClient.SqlParameter("@NacinPresm", bNacinPresm))
				.Parameters.Add(New SqlClient.SqlParameter("@DanNacinPresm", bDanNacinPresm))
				.Parameters.Add(New SqlClient.SqlParameter("@ImaDanok", bImaDanok))

				.Parameters.Add(New SqlClient.SqlParameter("@Rbr", bStavkiOdobr(i).STRbr))
				' A code that is blank or only spaces is stored as NULL; a non-blank ImeMat is
				' sent trimmed.
				If bStavkiOdobr(i).Sifra_Art.Trim = "" Then
					.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", DBNull.Value))
				Else
					.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bStavkiOdobr(i).Sifra_Art))
				End If
				If bStavkiOdobr(i).ImeMat.Trim = "" Then
					.Parameters.Add(New SqlClient.SqlParameter("@ImeMat", DBNull.Value))
				Else
					.Parameters.Add(New SqlClient.SqlParameter("@ImeMat", bStavkiOdobr(i).ImeMat.Trim))
				End If
				.Parameters.Add(New SqlClient.SqlParameter("@Kolic", bStavkiOdobr(i).Kolic))
				.Parameters.Add(New SqlClient.SqlParameter("@BaznaCena", bStavkiOdobr(i).BaznaCena))
				.Parameters.Add(New SqlClient.SqlParameter("@ProcOz", bStavkiOdobr(i).ProcOz))
				.Parameters.Add(New SqlClient.SqlParameter("@EdOdobrNeto", bStavkiOdobr(i).EdOdobrNeto))
				.Parameters.Add(New SqlClient.SqlParameter("@OdobrNeto", bStavkiOdobr(i).OdobrNeto))
				.Parameters.Add(New SqlClient.SqlParameter("@POsn", bStavkiOdobr(i).POsn))
				.Parameters.Add(New SqlClient.SqlParameter("@OdobrBruto", bStavkiOdobr(i).OdobrBruto))
				
				' Each call gets a return value parameter; this method returns True once every
				' line has been sent.
				.Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
				.Parameters("@Greska").Direction = ParameterDirection.ReturnValue
				.ExecuteNonQuery()
			Next i
		End With
		Return True
	End Function

	Function ZacuvajFinRazl(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
		If bStavkiOdobr Is Nothing Then Return True

		Dim i As Integer
		Dim Broj_RazlFin As String
		Dim PomTar As String = ""

		With MojCmd
			.CommandType = CommandType.StoredProcedure
			.CommandText = "sp_ZacuvajRazlFin"
			For i = 0 To UBound(bStavkiOdobr)
				.Parameters.Clear()
				' Built the same way as in CistoBrisiFinRazl, so a later delete finds what is
				' saved here; every line of the document shares this one key.
				Broj_RazlFin = Sifra_dok & TekProm.SrediSifra(Broj_dok, 4)
				.Parameters.Add(New SqlClient.SqlParameter("@Broj_RazlFin", Broj_RazlFin))
				.Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok", Datum_dok))
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", Sifra_oe))
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bStavkiOdobr(i).Sifra_Art))
				.Parameters.Add(New SqlClient.SqlParameter("@POsn", bStavkiOdobr(i).POsn))
				.Parameters.Add(New SqlClient.SqlParameter("@PTar", bStavkiOdobr(i).Sifra_Tar))
				' VlIzl is fixed at "V", matching the condition that enables this path; the amount
				' stored is the line's OdobrNeto.
				.Parameters.Add(New SqlClient.SqlParameter("@VlIzl", "V"))
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", DBNull.Value))
				.Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal", DBNull.Value))
				.Parameters.Add(New SqlClient.SqlParameter("@Iznos_Razl", bStavkiOdobr(i).OdobrNeto))
				.Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
				.Parameters("@Greska").Direction = ParameterDirection.ReturnValue
				.ExecuteNonQuery()
			Next i
		End With

		' The recalculation runs only after all difference rows exist; its result is not checked,
		' and the method returns True.
		NajdiFinRazl_SrediNabCena(MojCmd)

		Return True
	End Function

	''' <summary>
	''' Calls sp_NajdiFinRazl once per line with the article range from and to set to that line's
	''' article, up to the document date. An article that appears on two lines is processed twice.
	''' </summary>
	Function NajdiFinRazl_SrediNabCena(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
		If bStavkiOdobr Is Nothing Then Return True
		Dim i As Integer

		With MojCmd
			.CommandType = CommandType.StoredProcedure
			.CommandText = "sp_NajdiFinRazl"
			For i = 0 To UBound(bStavkiOdobr)
				.Parameters.Clear()
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", Sifra_oe))
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", bStavkiOdobr(i).Sifra_Art))
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", bStavkiOdobr(i).Sifra_Art))
				.Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Datum_dok))
				.Parameters.Add(New SqlClient.SqlParameter("@AzurProsCena", "D"))
				.Parameters.Add(New SqlClient.SqlParameter("@Datum_Poc", DBNull.Value))
				.Parameters.Add(New SqlClient.SqlParameter("@AzurNabCStavr", "N"))
				.Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DBNull.Value))
				.Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
				.Parameters("@Greska").Direction = ParameterDirection.ReturnValue
				.ExecuteNonQuery()
			Next i
		End With
		Return True
	End Function

	''' <summary>
	''' Delete removes the difference rows first, then recalculates from the lines held in memory,
	''' then removes the line rows; if a step fails the function ends without a Return and yields
	''' the default False.
	''' </summary>
	Protected Overrides Function BrisiExtraDodatnoNajprvo(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
		If VnesiFinRazl_OdobrZadolz_Art = "D" AndAlso VlIzl = "V" Then
			If CistoBrisiFinRazl(MojCmd) Then
				If NajdiFinRazl_SrediNabCena(MojCmd) Then
					Return CistoBrisiDodatno(MojCmd)
				End If
			End If
		Else
			Return CistoBrisiDodatno(MojCmd)
		End If
	End Function

	''' <summary>
	''' Returns True only when the procedure's return value is 0; a non-zero value or any exception
	''' gives False, and the message is left to the caller.
	''' </summary>
	protected Function CistoBrisiDodatno(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
		Dim Gr As Integer
		Dim bOK As Boolean = False
		Try
			With MojCmd
				.Parameters.Clear()
				.CommandText = "sp_BrisiStaDokrOdobr"
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", Sifra_oe))
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Sifra_dok))
				.Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", Broj_dok))
				.Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
				.Parameters("@Greska").Direction = ParameterDirection.ReturnValue
				.ExecuteNonQuery()
				Gr = CType(.Parameters("@Greska").Value, Integer)
				If Gr = 0 Then
					bOK = True
				Else
					bOK = False
				End If
			End With

		Catch ex As Exception
			'No need to show error here, because it will be showed in calling fuction - in that way we avoid duble message
		End Try
		Return bOK
	End Function

	''' <summary>
	''' Uses the same key as ZacuvajFinRazl; a non-zero return value or any exception gives False.
	''' </summary>
	protected Function CistoBrisiFinRazl(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
		Dim Broj_RazlFin As String
		Dim Gr As Integer
		Dim bOK As Boolean = False
		Try
			With MojCmd
				.Parameters.Clear()
				.CommandText = "sp_BrisiRazlFin"
				Broj_RazlFin = Sifra_dok & TekProm.SrediSifra(Broj_dok, 4)
				.Parameters.Add(New SqlClient.SqlParameter("@Broj_RazlFin", Broj_RazlFin))
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", Sifra_oe))
				.Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
				.Parameters("@Greska").Direction = ParameterDirection.ReturnValue
				.ExecuteNonQuery()
				Gr = CType(.Parameters("@Greska").Value, Integer)
				If Gr = 0 Then
					bOK = True
				Else
					bOK = False
				End If
			End With

		Catch ex As Exception
			'No need to show error here, because it will be showed in calling fuction - in that way we avoid duble message
		End Try
		Return bOK
	End Function


	''' <summary>
	''' Uses its own command on cnTek; the return value is read only after the reader is closed,
	''' since ADO.NET fills return parameters only then.
	''' </summary>
	Protected Overrides Sub PodigniVoPodKlasaDodatno(ByVal cnTek As SqlClient.SqlConnection)
		Dim MojCmd As New SqlClient.SqlCommand
		Dim sqlRead As SqlClient.SqlDataReader = Nothing
		Try
			With MojCmd
				.Connection = cnTek
				.CommandType = CommandType.StoredProcedure
				.CommandText = "SP_PodigniStaDokrOdobr"

				.Parameters.Clear()
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", Sifra_oe))
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Sifra_dok))
				.Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", Broj_dok))
				.Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
				.Parameters("@Greska").Direction = ParameterDirection.ReturnValue


				sqlRead = MojCmd.ExecuteReader(CommandBehavior.Default)

				DodeliStavkiOdEvReader(sqlRead)

				sqlRead.Close()

				If CType(MojCmd.Parameters("@Greska").Value, Integer) <> 0 Then
					' By this point the lines have already been assigned from the reader, so they
					' stay in memory even when this message is shown.
					MsgBox("Greska - Podigni StaDokrOdobr")
					Exit Sub
				End If
			End With
		Catch ex As Exception
			MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
			If Not sqlRead Is Nothing AndAlso Not sqlRead.IsClosed Then
				sqlRead.Close()
			End If
		End Try
	End Sub

	''' <summary>
	''' Rebuilds the array from scratch, growing it by one per row, so three rows give indices 0 to
	''' 2. With zero rows it leaves an empty array rather than Nothing, and the header flags keep
	''' their previous values.
	''' </summary>
	Private Sub DodeliStavkiOdEvReader(ByVal sqlRead As SqlClient.SqlDataReader)
		Dim I As integer = -1
		ReDim bStavkiOdobr(-1)
		Do While sqlRead.Read
			I += 1
			ReDim Preserve bStavkiOdobr(I)
			With bStavkiOdobr(I)
				If I = 0 Then
					bZadolzDali = Konv.ObjVoStr(sqlRead("ZadolzDali"))
					bNacinPresm = Konv.ObjVoStr(sqlRead("NacinPresm"))
					bDanNacinPresm = Konv.ObjVoStr(sqlRead("DanNacinPresm"))
					bImaDanok = Konv.ObjVoStr(sqlRead("ImaDanok"))
				End If
				.STRbr = Konv.ObjVoInt(sqlRead("Rbr"))
				.Sifra_Art = Konv.ObjVoStr(sqlRead("Sifra_Art"))
				.ImeMat =  Konv.ObjVoStr(sqlRead("ImeMat"))
				.Kolic = Konv.ObjVoDec(sqlRead("Kolic"))
				.BaznaCena = Konv.ObjVoDec(sqlRead("BaznaCena"))
				.ProcOz = Konv.ObjVoDec(sqlRead("ProcOz"))
				.EdOdobrNeto = Konv.ObjVoDec(sqlRead("EdOdobrNeto"))
				.OdobrNeto = Konv.ObjVoDec(sqlRead("OdobrNeto"))
				.POsn = Konv.ObjVoDec(sqlRead("POsn"))
				.Sifra_Tar = Konv.ObjVoStr(sqlRead("Sifra_Tar"))
				.OdobrBruto = Konv.ObjVoDec(sqlRead("OdobrBruto"))
				' ToString turns a database NULL into an empty string here, while the other
				' columns go through Konv.
				.ImeArt = sqlRead("imeart").ToString
				.EdMera = sqlRead("edmera").ToString
				.POsnOdArt = Konv.ObjVoDec(sqlRead("POsnOdArt"))
			End With
		Loop
	End Sub

	''' <summary>
	''' The getter hands out the internal array itself, so changes made through it reach this
	''' object. The setter copies each structure by value into the class's own array and reallocates
	''' only when the length differs; Nothing clears the lines.
	''' </summary>
	Public Property StavkiOdobr() As StaOdobr()
		Get
			Return bStavkiOdobr
		End Get
		Set(ByVal Value() As StaOdobr)
			If Value Is Nothing Then
				bStavkiOdobr = Nothing
				Return
			End If

			Dim UB As Integer = UBound(Value)

			If bStavkiOdobr Is Nothing OrElse Value.Length <> bStavkiOdobr.Length Then
				ReDim bStavkiOdobr(UB)
			End If
			Dim i As Integer
			For i = 0 To UB
				bStavkiOdobr(i) = Value(i)
			Next
		End Set
	End Property

	''' <summary>
	''' Header values are stored only as columns of each line row, so with no lines they are not
	''' saved by this class.
	''' </summary>
	Property ZadolzDali() As String
		Get
			Return bZadolzDali
		End Get
		Set(ByVal Value As String)
			bZadolzDali = Value
		End Set
	End Property

	Public Property NacinPresm() As String
		Get
			Return bNacinPresm
		End Get
		Set(ByVal Value As String)
			bNacinPresm = Value
		End Set
	End Property

	Public Property DanNacinPresm() As String
		Get
			Return bDanNacinPresm
		End Get
		Set(ByVal Value As String)
			bDanNacinPresm = Value
		End Set
	End Property

	Public Property ImaDanok() As String
		Get
			Return bImaDanok
		End Get
		Set(ByVal Value As String)
			bImaDanok = Value
		End Set
	End Property

End Class
