''' <summary>
''' Holds one row of the Patnici table as a record object and plugs it into the generic BazaOpstObj
''' lifecycle through the hooks it overrides. Column values live in private b-prefixed fields. Reads
''' come in through Smesti from a SqlDataReader, and writes go out as SqlCommand parameters built by
''' ParamNov or ParamIzm, which both delegate to ParamOpst. Delete and load use shared stored
''' procedures that take the key plus the table name "Patnici". Property setters trim text and call
''' ObrabCepnat(True) only on a real change. DrugoReset and DodatnoRaise both raise DodeliOdObj so
''' subscribers can re-read the properties.
''' </summary>
Public Class BazaPatnici
    Inherits BazaOpstObj

	''' <summary>
	''' Carries no arguments, so handlers must read the new values back through the properties; it
	''' fires at the end of DrugoReset and from DodatnoRaise.
	''' </summary>
	Public Event DodeliOdObj()

	''' <summary>
	''' Record key. KlucReset sets it to 0, SmestiKluc sets it directly, and Smesti sets it only
	''' when DaliSifra is True.
	''' </summary>
	Private bSifra_Pat As Integer

	Private bIme As String
	Private bAdresa As String
	Private bAdresa2 As String
	Private bSMesto As String
	Private bPosta As String
	Private bZemja As String
	Private bAktiven As String
	Private bTelefon As String
	Private bTelmobil As String
	Private bFax As String
	Private bEmail As String
	Private bLK As String
	Private bSopst_mat As String
	''' <summary>
	''' Numeric fields are read through Konv.ObjVoDec and are compared by value in their setters
	''' rather than trimmed.
	''' </summary>
	Private bProcNagr As Decimal
	Private bOsnovnaPlata As Decimal

	''' <summary>
	''' These fields use the empty string to mean "no value": ParamOpst sends "" as DBNull, and
	''' Smesti loads them through Konv.ObjVoStr instead of Convert.ToString.
	''' </summary>
	Private bSifraDiv As String
	Private bSifra_TrosM As String
	Private bOE_OS As String
	Private bOE_REK As String
	Private bOE_REP As String
	Private bDali_Man As String
	Private bKade_Rab As String
	Private bOE_OSB As String

	Protected Overrides Sub KlucReset()
		bSifra_Pat = 0
	End Sub
  ''' <summary>
  ''' Vrakja interno ime na bazata.
  ''' </summary>
	Public Overrides Function InternoIme() As String
		Return "Patnici"
	End Function

	Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
		' Convert.ToInt32 throws FormatException for a non-numeric key such as "12a", while a
		' Nothing string converts to 0.
		bSifra_Pat = Convert.ToInt32(Sifra)
	End Sub

	Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
		bSifra_Pat = Sifra
	End Sub

  ''' <summary>
  ''' Se povikuva pri reset -- osven klucni promenlivi -- drugi koi treba da se resetiraat
  ''' </summary>
	Public Overrides Sub DrugoReset()
		bIme = ""
		bAdresa = ""
		bAdresa2 = ""
		bSMesto = ""
		bPosta = ""
		bZemja = ""
		' Unlike every other text field, Aktiven is not cleared, so a freshly reset record already
		' carries "A".
		bAktiven = "A"
		bTelefon = ""
		bTelmobil = ""
		bFax = ""
		bEmail = ""
		bLK = ""
		bSopst_mat = ""
		bProcNagr = 0
		bOsnovnaPlata = 0

		bSifraDiv = ""
		bSifra_TrosM = ""
		bOE_OS = ""
		bOE_REK = ""
		bOE_REP = ""
		bDali_Man = ""
		bKade_Rab = ""
		bOE_OSB = ""

		' Raised only after every field is cleared, so handlers see the reset values and not a
		' half-cleared record.
		RaiseEvent DodeliOdObj()
	End Sub

	Protected Overrides Sub DodatnoRaise()
		RaiseEvent DodeliOdObj()
	End Sub

	Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
			' Insert and update differ only in the procedure name; CommandText is set before
			' ParamOpst because ParamOpst touches only the parameter collection.
			.CommandText = "SP_ZacuvajPatnik"
			ParamOpst(MojCmd)
		End With
	End Sub

	Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
			.CommandText = "SP_IzmeniPatnik"
			ParamOpst(MojCmd)
		End With
	End Sub

	Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
			' Clearing first lets the same command be reused; without it a second save would add
			' every parameter name twice.
			.Parameters.Clear()
			' The key is sent on inserts too, so a new record passes whatever KlucReset or
			' SmestiKluc left, e.g. 0 after a reset.
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", bSifra_Pat))

			.Parameters.Add(New SqlClient.SqlParameter("@ImePat", bIme))
			.Parameters.Add(New SqlClient.SqlParameter("@Adresa", bAdresa))
			.Parameters.Add(New SqlClient.SqlParameter("@Adresa2", bAdresa2))

			.Parameters.Add(New SqlClient.SqlParameter("@SMesto", bSMesto))
			.Parameters.Add(New SqlClient.SqlParameter("@Posta", bPosta))
			.Parameters.Add(New SqlClient.SqlParameter("@Zemja", bZemja))

			.Parameters.Add(New SqlClient.SqlParameter("@Aktiven", bAktiven))

			.Parameters.Add(New SqlClient.SqlParameter("@Telefon", bTelefon))
			.Parameters.Add(New SqlClient.SqlParameter("@TelMobil", bTelmobil))
			.Parameters.Add(New SqlClient.SqlParameter("@Fax", bFax))
			.Parameters.Add(New SqlClient.SqlParameter("@EMail", bEmail))

			.Parameters.Add(New SqlClient.SqlParameter("@LK", bLK))
			.Parameters.Add(New SqlClient.SqlParameter("@Sopst_Mat", bSopst_mat))
			.Parameters.Add(New SqlClient.SqlParameter("@ProcNagr", bProcNagr))
			.Parameters.Add(New SqlClient.SqlParameter("@OsnovnaPlata", bOsnovnaPlata))

			' Sifra_Div alone treats "0" as empty as well: "" or "0" is sent as NULL, while "05"
			' is sent unchanged as "05".
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", IIf(bSifraDiv = "" Or bSifraDiv = "0", DBNull.Value, bSifraDiv)))
			' From here on, only the empty string becomes DBNull; any non-empty text, even "0", is
			' stored as is.
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_TrosM", IIf(bSifra_TrosM = "", DBNull.Value, bSifra_TrosM)))
			.Parameters.Add(New SqlClient.SqlParameter("@OE_OS", IIf(bOE_OS = "", DBNull.Value, bOE_OS)))
			.Parameters.Add(New SqlClient.SqlParameter("@OE_REK", IIf(bOE_REK = "", DBNull.Value, bOE_REK)))
			.Parameters.Add(New SqlClient.SqlParameter("@OE_REP", IIf(bOE_REP = "", DBNull.Value, bOE_REP)))
			.Parameters.Add(New SqlClient.SqlParameter("@Dali_Man", IIf(bDali_Man = "", DBNull.Value, bDali_Man)))
			.Parameters.Add(New SqlClient.SqlParameter("@Kade_Rab", IIf(bKade_Rab = "", DBNull.Value, bKade_Rab)))
			.Parameters.Add(New SqlClient.SqlParameter("@OE_OSB", IIf(bOE_OSB = "", DBNull.Value, bOE_OSB)))
		End With
	End Sub

	Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
			.CommandText = "SP_BrisiMatic"
			' Deletion goes through a generic procedure identified by key and table name, so
			' bSifra_Pat must already hold the record's key.
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra", bSifra_Pat))
			.Parameters.Add(New SqlClient.SqlParameter("@Tabela", "Patnici"))
		End With
	End Sub

  ''' <summary>
  ''' Vrakja informacija dali zapisot e soodveten da se smeta vo baza. 
  ''' Ako vrakja false greskata mora da e objasnata vo NasaGreska.Poraka
  ''' </summary>
  ''' <param name="NasaGreska">Ako e nevalidno vo Poraka e objasneto zosto</param>
  ''' <param name="cnTek">Konekcija preku koja se pravat proverki</param>
	Public Overrides Function VoRed(ByRef NasaGreska As WTrgP.Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
		Dim sgreska As String
		Dim sGrNev, sGrPol As String

		sGrNev = resTek.GetStrRob("nevneseno")
		sGrPol = resTek.GetStrRob("pole")

		sgreska = ""

		' An undefined object is rejected before any field check, with a fixed message that is not
		' taken from resources.
		If eSostojba = SostDataObj.Nedefiniran Then
			NasaGreska.Poraka = "Nedefiniran"
			Return False
		End If

		' Only the name is mandatory. The message is the "nevneseno" and "pole" resource texts
		' followed by the "Ime" resource text, so an empty name yields those three strings joined.
		If bIme = "" Then sgreska = resTek.GetStrRob("Ime")

		If sgreska <> "" Then
			NasaGreska.Poraka = sGrNev & sGrPol & sgreska
			Return False
		End If

		Return True
	End Function

  ''' <summary>
  ''' Vo internite promenlivi gi smestuva stoinostite pročitani od baza
  ''' </summary>
  ''' <param name="sqlRead">sto e procitano od baza</param>
  ''' <param name="DaliSifra">dali i da se iscita sifrata</param>
	Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
		Try

			' When DaliSifra is False the current bSifra_Pat is kept and only the data columns are
			' overwritten.
			If DaliSifra Then bSifra_Pat = Convert.ToInt32(sqlRead.Item("Sifra_Pat"))
			' Convert.ToString turns a DBNull column into "", so .Trim is safe on NULL text
			' columns.
			bIme = Convert.ToString(sqlRead.Item("ImePat")).Trim
			bAdresa = Convert.ToString(sqlRead.Item("Adresa")).Trim
			bAdresa2 = Convert.ToString(sqlRead.Item("Adresa2")).Trim
			bSMesto = Convert.ToString(sqlRead.Item("SMesto")).Trim
			bPosta = Convert.ToString(sqlRead.Item("Posta")).Trim
			bZemja = Convert.ToString(sqlRead.Item("Zemja")).Trim
			bAktiven = Convert.ToString(sqlRead.Item("Aktiven")).Trim
			bTelefon = Convert.ToString(sqlRead.Item("Telefon")).Trim
			bTelmobil = Convert.ToString(sqlRead.Item("TelMobil")).Trim
			bFax = Convert.ToString(sqlRead.Item("Fax")).Trim
			bEmail = Convert.ToString(sqlRead.Item("EMail")).Trim
			bLK = Convert.ToString(sqlRead.Item("LK")).Trim
			bSopst_mat = Convert.ToString(sqlRead.Item("Sopst_Mat")).Trim
			bProcNagr = Konv.ObjVoDec(sqlRead.Item("ProcNagr"))
			bOsnovnaPlata = Konv.ObjVoDec(sqlRead.Item("OsnovnaPlata"))

			bSifraDiv = Konv.ObjVoStr(sqlRead.Item("Sifra_Div"))
			bSifra_TrosM = Konv.ObjVoStr(sqlRead.Item("Sifra_TrosM"))
			bOE_OS = Konv.ObjVoStr(sqlRead.Item("OE_OS"))
			bOE_REK = Konv.ObjVoStr(sqlRead.Item("OE_REK"))
			bOE_REP = Konv.ObjVoStr(sqlRead.Item("OE_REP"))
			bDali_Man = Konv.ObjVoStr(sqlRead.Item("Dali_Man"))
			bKade_Rab = Konv.ObjVoStr(sqlRead.Item("Kade_Rab"))
			bOE_OSB = Konv.ObjVoStr(sqlRead.Item("OE_OSB"))
		Catch e As System.Exception
			' Shows the error and then rethrows with Throw, which keeps the original stack trace,
			' so the caller still sees the load fail; a column missing from the result set ends up
			' here.
			MsgBox(e.Message & e.Source & e.GetBaseException.ToString)
			Throw
		End Try

	End Sub

	''' <summary>
	''' The two overloads differ only in the key's type; both call sp_PodigniMatic with the table
	''' name and clear old parameters first. The ByRef key is not assigned.
	''' </summary>
	Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSifra_Pat As String)
		With MojCmd
			.CommandText = "sp_PodigniMatic"
			.Parameters.Clear()
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra", pSifra_Pat))
			.Parameters.Add(New SqlClient.SqlParameter("@Tabela", "Patnici"))
		End With
	End Sub

	Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSifra_Pat As Integer)
		With MojCmd
			.CommandText = "sp_PodigniMatic"
			.Parameters.Clear()
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra", pSifra_Pat))
			.Parameters.Add(New SqlClient.SqlParameter("@Tabela", "Patnici"))
		End With
	End Sub

  ''' <summary>
  ''' Vrakja Sifra_Pat
  ''' </summary>
	Public ReadOnly Property Sifra_Pat() As Integer
		Get
			Return bSifra_Pat
		End Get
	End Property
  ''' <summary>
  ''' Ime na Vraboteniot.
  ''' </summary>
  ''' <remarks>
  ''' Soodvetnost ne se proveruva!
  ''' </remarks>
	Public Property Ime() As String
		Get
			Return bIme
		End Get
		Set(ByVal Value As String)
			' VB's Trim turns Nothing into "", and the compare happens after trimming, so setting
			' " Ana " when Ime is "Ana" does not call ObrabCepnat.
			Dim sTr As String = Trim(Value)
			If sTr <> bIme Then
				bIme = sTr
				ObrabCepnat(True)
			End If
		End Set
	End Property
	Public Property Adresa2() As String
		Get
			Return bAdresa2
		End Get
		Set(ByVal Value As String)
			Dim sTr As String = Trim(Value)
			If sTr <> bAdresa2 Then
				bAdresa2 = sTr
				ObrabCepnat(True)
			End If
		End Set
	End Property
  ''' <summary>
  ''' Adresa na vraboten
  ''' </summary>
	Public Property Adresa() As String
		Get
			Return bAdresa
		End Get
		Set(ByVal Value As String)
			Dim sTr As String = Trim(Value)
			If sTr <> bAdresa Then
				bAdresa = sTr
				ObrabCepnat(True)
			End If
		End Set
	End Property


	Public Property SMesto() As String
		Get
			Return bSMesto
		End Get
		Set(ByVal Value As String)
			Dim sTr As String = Trim(Value)
			If sTr <> bSMesto Then
				bSMesto = sTr
				ObrabCepnat(True)
			End If
		End Set
	End Property

	Public Property Posta() As String
		Get
			Return bPosta
		End Get
		Set(ByVal Value As String)
			Dim sTr As String = Trim(Value)
			If sTr <> bPosta Then
				bPosta = sTr
				ObrabCepnat(True)
			End If
		End Set
	End Property

	Public Property Zemja() As String
		Get
			Return bZemja
		End Get
		Set(ByVal Value As String)
			Dim sTr As String = Trim(Value)
			If sTr <> bZemja Then
				bZemja = sTr
				ObrabCepnat(True)
			End If
		End Set
	End Property

  ''' <summary>
  ''' Aktiven. 'A' vo soodvetna baza mora da bide validen vrednost, vo zavisnost od soodvetnata baza
  ''' </summary>

	Public Property Aktiven() As String
		Get
			Return bAktiven
		End Get
		Set(ByVal Value As String)
			Dim sTr As String = Trim(Value)
			If sTr <> bAktiven Then
				bAktiven = sTr
				ObrabCepnat(True)
			End If
		End Set
	End Property
  ''' <summary>
  ''' Telefon
  ''' </summary>

	Public Property Telefon() As String
		Get
			Return bTelefon
		End Get
		Set(ByVal Value As String)
			Dim sTr As String = Trim(Value)
			If sTr <> bTelefon Then
				bTelefon = sTr
				ObrabCepnat(True)
			End If
		End Set
	End Property
  ''' <summary>
  ''' Mobilen telefon
  ''' </summary>

	Public Property Telmobil() As String
		Get
			Return bTelmobil
		End Get
		Set(ByVal Value As String)
			Dim sTr As String = Trim(Value)
			If sTr <> bTelmobil Then
				bTelmobil = sTr
				ObrabCepnat(True)
			End If
		End Set
	End Property
  ''' <summary>
  ''' Telefaks
  ''' </summary>

	Public Property Fax() As String
		Get
			Return bFax
		End Get
		Set(ByVal Value As String)
			Dim sTr As String = Trim(Value)
			If sTr <> bFax Then
				bFax = sTr
				ObrabCepnat(True)
			End If
		End Set
	End Property
  ''' <summary>
  ''' Email
  ''' </summary>

	Public Property Email() As String
		Get
			Return bEmail
		End Get
		Set(ByVal Value As String)
			Dim sTr As String = Trim(Value)
			If sTr <> bEmail Then
				bEmail = sTr
				ObrabCepnat(True)
			End If
		End Set
	End Property

	Public Property LK() As String
		Get
			Return bLK
		End Get
		Set(ByVal Value As String)
			Dim sTr As String = Trim(Value)
			If sTr <> bLK Then
				bLK = sTr
				ObrabCepnat(True)
			End If
		End Set
	End Property

	Public Property Sopst_mat() As String
		Get
			Return bSopst_mat
		End Get
		Set(ByVal Value As String)
			Dim sTr As String = Trim(Value)
			If sTr <> bSopst_mat Then
				bSopst_mat = sTr
				ObrabCepnat(True)
			End If
		End Set
	End Property
  ''' <summary>
  ''' Procent na nagradi.
  ''' </summary>
	Public Property ProcNagr() As Decimal
		Get
			Return bProcNagr
		End Get
		Set(ByVal Value As Decimal)
			' Decimal comparison ignores scale, so assigning 0.00 when the field holds 0 is not
			' counted as a change.
			If Value <> bProcNagr Then
				bProcNagr = Value
				ObrabCepnat(True)
			End If
		End Set
	End Property
  ''' <summary>
  ''' Osnovna plata
  ''' </summary>
	Public Property OsnovnaPlata() As Decimal
		Get
			Return bOsnovnaPlata
		End Get
		Set(ByVal Value As Decimal)
			If Value <> bOsnovnaPlata Then
				bOsnovnaPlata = Value
				ObrabCepnat(True)
			End If
		End Set
	End Property

	Public Property Sifra_Div() As String
		Get
			Return bSifraDiv
		End Get
		Set(ByVal Value As String)
			' Value.Trim (unlike the Trim function used above) throws NullReferenceException for
			' Nothing, so callers clear these fields by passing "".
			Dim sTr As String = Value.Trim
			If sTr <> bSifraDiv Then
				bSifraDiv = sTr
				ObrabCepnat(True)
			End If
		End Set
	End Property

	Public Property Sifra_TrosM() As String
		Get
			Return bSifra_TrosM
		End Get
		Set(ByVal Value As String)
			Dim sTr As String = Value.Trim
			If sTr <> bSifra_TrosM Then
				bSifra_TrosM = sTr
				ObrabCepnat(True)
			End If
		End Set
	End Property

	Public Property OE_OS() As String
		Get
			Return bOE_OS
		End Get
		Set(ByVal Value As String)
			Dim sTr As String = Value.Trim
			If sTr <> bOE_OS Then
				bOE_OS = sTr
				ObrabCepnat(True)
			End If
		End Set
	End Property

	Public Property OE_REK() As String
		Get
			Return bOE_REK
		End Get
		Set(ByVal Value As String)
			Dim sTr As String = Value.Trim
			If sTr <> bOE_REK Then
				bOE_REK = sTr
				ObrabCepnat(True)
			End If
		End Set
	End Property

	Public Property OE_REP() As String
		Get
			Return bOE_REP
		End Get
		Set(ByVal Value As String)
			Dim sTr As String = Value.Trim
			If sTr <> bOE_REP Then
				bOE_REP = sTr
				ObrabCepnat(True)
			End If
		End Set
	End Property

	Public Property Dali_Man() As String
		Get
			Return bDali_Man
		End Get
		Set(ByVal Value As String)
			Dim sTr As String = Value.Trim
			If sTr <> bDali_Man Then
				bDali_Man = sTr
				ObrabCepnat(True)
			End If
		End Set
	End Property

	Public Property Kade_Rab() As String
		Get
			Return bKade_Rab
		End Get
		Set(ByVal Value As String)
			Dim sTr As String = Value.Trim
			If sTr <> bKade_Rab Then
				bKade_Rab = sTr
				ObrabCepnat(True)
			End If
		End Set
	End Property

	Public Property OE_OSB() As String
		Get
			Return bOE_OSB
		End Get
		Set(ByVal Value As String)
			Dim sTr As String = Value.Trim
			If sTr <> bOE_OSB Then
				bOE_OSB = sTr
				ObrabCepnat(True)
			End If
		End Set
	End Property

	''' <summary>
	''' Loads the record by key into a throwaway object and returns its name. Because it returns ""
	''' both when loading fails and when the stored name is empty, callers cannot tell a missing
	''' record from a blank name.
	''' </summary>
	Shared Function ImeDaj(ByVal wSifPat As String) As String
		Dim NasaGreska As Greski
		Dim objPat As BazaPatnici

		objPat = New BazaPatnici
		' On failure the details placed in NasaGreska are dropped and only the empty string is
		' returned.
		If objPat.Podigni(wSifPat, PodigniOpcii.Postoecki, NasaGreska) Then
			Return objPat.Ime
		Else
			Return ""
		End If

	End Function

End Class
