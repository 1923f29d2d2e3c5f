' Holds one register-totals record, keyed by organisational unit code, date and register number,
' with tax, payment, count and cash amounts. Setting any key property reloads the record once all
' key parts are present. Setting any other property marks the object changed, but only when the
' value differs. Saving sends all fields to SP_ZacuvajFiskProm for a new record or
' SP_IzmeniFiskProm for an edit. After either, CistoDodatnoNov can write the turnover to
' sp_Vnesi_KnigaTrg_FiskProm when VnVoTrgKn is "D". Loading uses either the current key or the key
' stored by the Podigni overload, and Smesti copies the columns back.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Public Class BazaFiskProm
	Inherits BazaOpstObj
	'Sopstveni nastani
	Public Event SmenetBroj()
	Public Event DodeliOdObj()
	
	'Sopstveni svojstva
	Private bSifOE As String
	Private bDatum As Date
	Private bTar1 As Decimal
	Private bTar2 As Decimal
	Private bTar0 As Decimal
	Private bGotovina As Decimal
	Private bCek As Decimal
	Private bKredit As Decimal
	''' <summary>
	''' These two start at 18 and 5. DrugoReset does not touch them, so they keep their last set or
	''' loaded values across resets. Smesti overwrites both on every load.
	''' </summary>
	Private bPOsn1 As Decimal = 18
	Private bPOsn2 As Decimal = 5
	''' <summary>
	''' KlucReset sets this to -1 to mean not yet set. KompletenKluc and VoRed reject negatives,
	''' while 0 counts as a valid register.
	''' </summary>
	Private bBrKasa As Integer
	Private bBrSmetki As Integer
	Private bLinii As Integer
	Private bPromet As Decimal
	Private bPredadeno As Decimal
	Private bPocetno As Decimal
	Private bOstVoKasa As Decimal
	Private bDr_Izlezi As Decimal
	Private bDanok1 As Decimal
	Private bDanok2 As Decimal
	
	'Vo OpstObj ima ponatamu varijablite
	
	Private pSifOE As String 'Sifra_Oe za Podigni
	''' <summary>
	''' Together with pSifOE, these hold the Podigni arguments until ParamKluc_OdParam sends them.
	''' </summary>
	Private pDatum As Date
	Private pBrKasa As Integer
	
	''' <summary>
	''' Only the exact value "D" makes CistoDodatnoNov write to the book. The default "N" and any
	''' other value skip it.
	''' </summary>
	Private bVnVoTrgKn As String = "N"
	
	
	'Napolni go internoto ime
	Public Overrides Function InternoIme() As String
		InternoIme = "FiskProm"
	End Function
	
	'Na klucot mu dava vrednost (default)
	Protected Overrides Sub KlucReset()
		bSifOE = ""
		' The date always holds a value, so key completeness depends only on the unit code and the
		' register number.
		bDatum = Today 'dummy 
		bBrKasa = -1 'pocetna vrednost
	End Sub
	
	Protected Overrides Sub SmestiKluc(ByVal Sifra_OE As String)
		bSifOE = Sifra_OE
	End Sub
	
	''' <summary>
	''' Zeros the amounts and counts, but leaves POsn1, POsn2 and VnVoTrgKn as they were.
	''' </summary>
	Public Overrides Sub DrugoReset()
		bTar1 = 0
		bTar2 = 0
		bTar0 = 0
		bGotovina = 0
		bCek = 0
		bKredit = 0
		bBrSmetki = 0 'detto bBrSmetki dokolku ja zema od Temelna, treba da se resetira
		bLinii = 0
		bPromet = 0
		bPredadeno = 0
		bPocetno = 0
		bOstVoKasa = 0
		bDr_Izlezi = 0
		bDanok1 = 0
		bDanok2 = 0
		RaiseEvent DodeliOdObj()
	End Sub
	Protected Overrides Sub DodatnoRaise()
		RaiseEvent DodeliOdObj()
	End Sub
	
	Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
		With MojCmd
			.CommandText = "SP_ZacuvajFiskProm"
			ParamOpst(MojCmd)
			.Parameters.Add(New SqlParameter("@RacenVnes", "D"))
		End With
	End Sub
	
	Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
		With MojCmd
			.CommandText = "SP_IzmeniFiskProm"
			ParamOpst(MojCmd)
		End With
	End Sub
	
	''' <summary>
	''' Clears the parameters and then adds all 20 fields. Here the unit code is sent as a string.
	''' </summary>
	Protected Sub ParamOpst(ByVal MojCmd As SqlCommand)
		With MojCmd
			.Parameters.Clear()
			.Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToString(bSifOE)))
			.Parameters.Add(New SqlParameter("@Datum_Dok", bDatum))
			.Parameters.Add(New SqlParameter("@BrKasa", bBrKasa))
			.Parameters.Add(New SqlParameter("@Tar1", bTar1))
			.Parameters.Add(New SqlParameter("@Tar2", bTar2))
			.Parameters.Add(New SqlParameter("@Tar0", bTar0))
			.Parameters.Add(New SqlParameter("@Gotovina", bGotovina))
			.Parameters.Add(New SqlParameter("@Cek", bCek))
			.Parameters.Add(New SqlParameter("@Kredit", bKredit))
			.Parameters.Add(New SqlParameter("@POsn1", bPOsn1))
			.Parameters.Add(New SqlParameter("@POsn2", bPOsn2))
			.Parameters.Add(New SqlParameter("@Br_smetki", bBrSmetki))
			.Parameters.Add(New SqlParameter("@Linii", bLinii))
			.Parameters.Add(New SqlParameter("@Promet", bPromet))
			.Parameters.Add(New SqlParameter("@Predadeno", bPredadeno))
			.Parameters.Add(New SqlParameter("@Pocetno", bPocetno))
			.Parameters.Add(New SqlParameter("@OstVoKasa", bOstVoKasa))
			.Parameters.Add(New SqlParameter("@Dr_Izlezi", bDr_Izlezi))
			.Parameters.Add(New SqlParameter("@Danok1", bDanok1))
			.Parameters.Add(New SqlParameter("@Danok2", bDanok2))
		End With
	End Sub
	
	Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
		With MojCmd
			.CommandText = "sp_BrisiFiskProm"
			ParamKluc(MojCmd)
			.Parameters.Add(New SqlParameter("@RacenVnes", "D"))
		End With
	End Sub
	
	'Sopstvena
	Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
		Dim I As Integer
		
		' Reports only one missing key part, checking the unit code first. For example, an empty
		' code with register -1 names only the code. Any register of 0 or more passes.
		Dim NeTreba As String = resTek.GetStrRob("nevneseno")
		Dim Pole As String = resTek.GetStrRob("pole")
		Dim FaliDolzina As String
		
		FaliDolzina = ""
		If eSostojba = SostDataObj.Nedefiniran Then
			NasaGreska.Poraka = "Nedefiniran"
			Return False
		End If
		
		If bSifOE = "" Then
			FaliDolzina = resTek.GetStrRob("p-OE")
		Else
			If bBrKasa < 0 Then
				FaliDolzina = "Kasa broj"
			End If
		End If
		
		If FaliDolzina <> "" Then
			NasaGreska.Poraka = NeTreba & Pole & FaliDolzina
			Return False
		End If
		Return True
	End Function
	'Sopstveni
	Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
		Try
			If DaliSifra Then
				bSifOE = Convert.ToString(sqlRead("Sifra_OE"))
				bDatum = Convert.ToDateTime(sqlRead("Datum_Dok"))
				bBrKasa = Konv.ObjVoInt(sqlRead("BrKasa"))
			End If
			
			bTar1 = Konv.ObjVoDec(sqlRead("Tar1"))
			bTar2 = Konv.ObjVoDec(sqlRead("Tar2"))
			bTar0 = Konv.ObjVoDec(sqlRead("Tar0"))
			bGotovina = Konv.ObjVoDec(sqlRead("Gotovina"))
			bCek = Konv.ObjVoDec(sqlRead("Cek"))
			bKredit = Konv.ObjVoDec(sqlRead("Kredit"))
			bPOsn1 = Konv.ObjVoDec(sqlRead("POsn1"))
			bPOsn2 = Konv.ObjVoDec(sqlRead("POsn2"))
			bBrSmetki = Konv.ObjVoInt(sqlRead("Br_Smetki"))
			bLinii = Konv.ObjVoInt(sqlRead("Linii"))
			bPromet = Konv.ObjVoDec(sqlRead("Promet"))
			bPredadeno = Konv.ObjVoDec(sqlRead("Predadeno"))
			bPocetno = Konv.ObjVoDec(sqlRead("Pocetno"))
			bOstVoKasa = Konv.ObjVoDec(sqlRead("OstVoKasa"))
			bDr_Izlezi = Konv.ObjVoDec(sqlRead("Dr_Izlezi"))
			bDanok1 = Konv.ObjVoDec(sqlRead("Danok1"))
			bDanok2 = Konv.ObjVoDec(sqlRead("Danok2"))
		Catch Exc As System.Exception
			MsgBox(Exc.Message & Exc.Source & Exc.GetBaseException.ToString)
		End Try
	End Sub
	
	''' <summary>
	''' Clears the parameters and then sends the key either from the current fields or from the
	''' p-fields stored by Podigni.
	''' </summary>
	Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)
		With MojCmd
			.CommandText = "sp_PodigniFiskProm"
			.Parameters.Clear()
			If SebePodigni Then
				Call ParamKluc(MojCmd)
			Else
				Call ParamKluc_OdParam(MojCmd)
			End If
		End With
	End Sub
	
	''' <summary>
	''' The unit code goes through Convert.ToInt16 here. A non-numeric code throws a
	''' FormatException, and a code above 32767 throws an OverflowException.
	''' </summary>
	Private Sub ParamKluc(ByVal MojCmd As SqlCommand)
		With MojCmd
			.Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(bSifOE)))
			.Parameters.Add(New SqlParameter("@Datum_Dok", bDatum))
			.Parameters.Add(New SqlParameter("@BrKasa", bBrKasa))
		End With
	End Sub
	
	Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlCommand)
		With MojCmd
			.Parameters.Add(New SqlParameter("@Sifra_oe", Convert.ToInt16(pSifOE)))
			.Parameters.Add(New SqlParameter("@Datum_Dok", pDatum))
			.Parameters.Add(New SqlParameter("@BrKasa", pBrKasa))
		End With
	End Sub
	
	''' <summary>
	''' The key is complete when the unit code is non-empty and the register is 0 or more. The date
	''' is not checked.
	''' </summary>
	Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
		If bSifOE = "" Then Return False
		If bBrKasa < 0 Then Return False
		Return True
	End Function
	''' <summary>
	''' Stores the requested key in the p-fields and loads with SebePodigni False, so ParamPodigni
	''' takes the ParamKluc_OdParam path.
	''' </summary>
	Public Overloads Function Podigni(ByVal Sifra_OE As String, ByVal Datum As Date, ByVal OpcPostoi As PodigniOpcii, ByVal BrKasa As Integer, ByRef NasaGreska As Greski) As Boolean
		pSifOE = Sifra_OE
		pDatum = Datum
		pBrKasa = BrKasa
		Podigni = MyBase.Podigni(False, OpcPostoi, NasaGreska)
	End Function
	''' <summary>
	''' Reloads by the current key fields. PostoiNepostoi is passed as the load option.
	''' </summary>
	Private Function SebePodigni() As Boolean
		Dim NasaGreska As Greski
		SebePodigni = MyBase.Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
	End Function
	
	''' <summary>
	''' An edit runs the same extra step as a new record. It passes through DodatnoNov and
	''' DodatnoNovIzm down to CistoDodatnoNov.
	''' </summary>
	Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean
		Call DodatnoNov(MojCmd)
		Return True
	End Function
	
	Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
		Return DodatnoNovIzm(MojCmd)
	End Function
	
	Protected Function DodatnoNovIzm(ByVal MojCmd As SqlCommand) As Boolean
		Return CistoDodatnoNov(MojCmd)
	End Function
	Private Function CistoDodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
		With MojCmd
			If bVnVoTrgKn = "D" Then
				.CommandText = "sp_Vnesi_KnigaTrg_FiskProm"
				.Parameters.Clear()
				.Parameters.Add(New SqlParameter("@Sifra_Oe", bSifOE))
				.Parameters.Add(New SqlParameter("@Datum_Dok", bDatum))
				.Parameters.Add(New SqlParameter("@Promet", bPromet))
				.ExecuteNonQuery()
			End If
		End With
		Return True
	End Function
	
	Public Property Sifra_OE() As String
		Get
			Sifra_OE = bSifOE
		End Get
		Set(ByVal Value As String)
			' The code is trimmed before the completeness check. If the register number is already
			' set, the record reloads at once.
			bSifOE = Value.Trim
			If KompletenKluc(True) Then
				Call SebePodigni()
			End If
		End Set
	End Property
	
	Public Property Datum() As Date
		Get
			Datum = bDatum
		End Get
		Set(ByVal Value As Date)
			' Setting the key parts one by one can load more than once. For example, setting the
			' code and then the register loads with today's date, and setting Datum afterwards
			' loads again.
			bDatum = Value
			If KompletenKluc(True) Then
				Call SebePodigni()
			End If
		End Set
	End Property
	Public Property BrKasa() As Integer
		Get
			BrKasa = bBrKasa
		End Get
		Set(ByVal Value As Integer)
			bBrKasa = Value
			If KompletenKluc(True) Then
				Call SebePodigni()
			End If
		End Set
	End Property
	''' <summary>
	''' This and each following value setter call ObrabCepnat(True) only when the value actually
	''' changes. Assigning the same value leaves the object's state untouched.
	''' </summary>
	Public Property Tar1() As Decimal
		Get
			Tar1 = bTar1
		End Get
		Set(ByVal Value As Decimal)
			If Value <> bTar1 Then
				bTar1 = Value
				ObrabCepnat(True)
			End If
		End Set
	End Property
	
	Public Property Tar2() As Decimal
		Get
			Tar2 = bTar2
		End Get
		Set(ByVal Value As Decimal)
			If Value <> bTar2 Then
				bTar2 = Value
				ObrabCepnat(True)
			End If
		End Set
	End Property
	Public Property Tar0() As Decimal
		Get
			Tar0 = bTar0
		End Get
		Set(ByVal Value As Decimal)
			If Value <> bTar0 Then
				bTar0 = Value
				ObrabCepnat(True)
			End If
		End Set
	End Property
	
	Public Property Gotovina() As Decimal
		Get
			Gotovina = bGotovina
		End Get
		Set(ByVal Value As Decimal)
			If Value <> bGotovina Then
				bGotovina = Value
				ObrabCepnat(True)
			End If
		End Set
	End Property
	
	Public Property Cek() As Decimal
		Get
			Cek = bCek
		End Get
		Set(ByVal Value As Decimal)
			If Value <> bCek Then
				bCek = Value
				ObrabCepnat(True)
			End If
		End Set
	End Property
	
	Public Property Kredit() As Decimal
		Get
			Kredit = bKredit
		End Get
		Set(ByVal Value As Decimal)
			If Value <> bKredit Then
				bKredit = Value
				ObrabCepnat(True)
			End If
		End Set
	End Property
	
	Public Property POsn1() As Decimal
		Get
			POsn1 = bPOsn1
		End Get
		Set(ByVal Value As Decimal)
			If Value <> bPOsn1 Then
				bPOsn1 = Value
				ObrabCepnat(True)
			End If
		End Set
	End Property
	Public Property POsn2() As Decimal
		Get
			POsn2 = bPOsn2
		End Get
		Set(ByVal Value As Decimal)
			If Value <> bPOsn2 Then
				bPOsn2 = Value
				ObrabCepnat(True)
			End If
		End Set
	End Property
	
	Public Property Br_Smetki() As Integer
		Get
			Br_Smetki = bBrSmetki
		End Get
		Set(ByVal Value As Integer)
			If Value <> bBrSmetki Then
				bBrSmetki = Value
				ObrabCepnat(True)
			End If
		End Set
	End Property
	
	Public Property Linii() As Integer
		Get
			Linii = bLinii
		End Get
		Set(ByVal Value As Integer)
			If Value <> bLinii Then
				bLinii = Value
				ObrabCepnat(True)
			End If
		End Set
	End Property
	
	Public Property Promet() As Decimal
		Get
			Promet = bPromet
		End Get
		Set(ByVal Value As Decimal)
			If Value <> bPromet Then
				bPromet = Value
				ObrabCepnat(True)
			End If
		End Set
	End Property
	Public Property Predadeno() As Decimal
		Get
			Predadeno = bPredadeno
		End Get
		Set(ByVal Value As Decimal)
			If Value <> bPredadeno Then
				bPredadeno = Value
				ObrabCepnat(True)
			End If
		End Set
	End Property
	
	Public Property Pocetno() As Decimal
		Get
			Pocetno = bPocetno
		End Get
		Set(ByVal Value As Decimal)
			If Value <> bPocetno Then
				bPocetno = Value
				ObrabCepnat(True)
			End If
		End Set
	End Property
	
	Public Property OstVoKasa() As Decimal
		Get
			OstVoKasa = bOstVoKasa
		End Get
		Set(ByVal Value As Decimal)
			If Value <> bOstVoKasa Then
				bOstVoKasa = Value
				ObrabCepnat(True)
			End If
		End Set
	End Property
	
	Public Property Dr_Izlezi() As Decimal
		Get
			Dr_Izlezi = bDr_Izlezi
		End Get
		Set(ByVal Value As Decimal)
			If Value <> bDr_Izlezi Then
				bDr_Izlezi = Value
				ObrabCepnat(True)
			End If
		End Set
	End Property
	
	
	''' <summary>
	''' Changing this flag also marks the object changed. The flag decides whether the next save
	''' writes the turnover to the book.
	''' </summary>
	Public Property VnVoTrgKn() As String
		Get
			Return bVnVoTrgKn
		End Get
		Set(ByVal Value As String)
			If Value <> bVnVoTrgKn Then
				bVnVoTrgKn = Value
				ObrabCepnat(True)
			End If
		End Set
	End Property
	''' <summary>
	''' This class never derives Danok1 or Danok2 from the Tar or POsn values; they hold whatever is
	''' set or loaded.
	''' </summary>
	Public Property Danok1() As Decimal
		Get
			Danok1 = bDanok1
		End Get
		Set(ByVal Value As Decimal)
			If Value <> bDanok1 Then
				bDanok1 = Value
				ObrabCepnat(True)
			End If
		End Set
	End Property
	Public Property Danok2() As Decimal
		Get
			Danok2 = bDanok2
		End Get
		Set(ByVal Value As Decimal)
			If Value <> bDanok2 Then
				bDanok2 = Value
				ObrabCepnat(True)
			End If
		End Set
	End Property
	
End Class
