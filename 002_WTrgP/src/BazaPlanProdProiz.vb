' Keeps one plan record in memory and moves it to and from the database through stored procedures.
' The record is keyed by Sifra_Plan, Godina and Mesec, and it holds header fields plus an array of
' line items. The overrides give the base class BazaOpstObj its command text and parameters. The
' header is handled by ParamNov, ParamIzm, ParamBrisi, ParamPodigni and Smesti, and the lines by
' the Dodatno* methods, which reuse the same key parameters. Setting a key property reloads the
' record once all three key parts are non-empty. Setting any other property calls
' ObrabCepnat(True), but only when the value actually changes.
Option Strict Off
Option Explicit On 
Imports System.Data.SqlClient
Imports System.Data
Public Class BazaPlanProdProiz
	Inherits BazaOpstObj
	
	''' <summary>
	''' One line item of the plan, filled column by column from sp_PodigniPlanGenerStavki; ImeArt is
	''' read on load but DodatnoNov does not send it back.
	''' </summary>
	Public Structure PlanGener
		Dim Sif_PodelArt As String
		Dim ImeArt As String
		Dim Kolic As Decimal
		Dim Vrednost As Decimal
		Dim Rabat As Decimal
	End Structure
	
	''' <summary>
	''' Line items of the plan. ReDim to -1 gives an empty array whose UBound is -1, so loops over
	''' it run zero times; only the Stavki setter can leave it as Nothing.
	''' </summary>
	Private bStavkiPlanGener() As PlanGener
	
	Private bSifra_Plan As String
	Private bImePlan As String
	Private bSifra_Oe As String
	
	
	Private bSif_GrOrg As String
	Private bVidPodelKup As String
	Private bSif_PodelKup As String
	Private bSifra_Obj As String
	Private bVidPodelArt As String
	Private bVredSoDDV As String
	
	Private bDatum_Plan As Date
	
	''' <summary>
	''' Godina and Mesec are key parts kept as strings; an empty string means "not set" for
	''' KompletenKluc.
	''' </summary>
	Private bGodina As String
	Private bMesec As String
	
	'Privatni Promenlivi za Podigni
	Private pSifra_Plan As Integer
	
	''' <summary>
	''' Hold the key passed to the public Podigni overload; ParamKluc_OdParam reads pSifra_Plan from
	''' here.
	''' </summary>
	Private pGodina As Integer
	Private pMesec As Integer
	
	''' <summary>
	''' DodeliOdObj is raised after a reset, after each load, from DodatnoRaise and from
	''' DodeliStavki, so listeners can copy the object's values.
	''' </summary>
	Public Event DodeliOdObj()
	Public Event SmenetBroj()
	'Resetiranje
	'----------------
	Public Sub BrisiStavki()
		' Empties the lines without calling ObrabCepnat.
		ReDim bStavkiPlanGener(-1)
	End Sub
	
	Public Overrides Function InternoIme() As String
		InternoIme = "PlanProdProiz"
	End Function
	
	''' <summary>
	''' Clears all three key parts, so KompletenKluc returns False until they are set again.
	''' </summary>
	Protected Overrides Sub KlucReset()
		bSifra_Plan = ""
		bGodina = ""
		bMesec = ""
	End Sub
	
	Protected Overrides Sub SmestiKluc(ByVal ID As Integer)
	End Sub
	''' <summary>
	''' Resets every non-key field and empties the lines; the plan date becomes the current moment
	''' rather than an empty date.
	''' </summary>
	Public Overrides Sub DrugoReset()
		
		bImePlan = ""
		bSifra_Oe = ""
		
		
		bSif_GrOrg = ""
		bVidPodelKup = ""
		bSif_PodelKup = ""
		bSifra_Obj = ""
		bVidPodelArt = ""
		bVredSoDDV = ""
		
		bDatum_Plan = Date.Now
		
		ReDim bStavkiPlanGener(-1) 
		
		RaiseEvent DodeliOdObj()
	End Sub
	
	Protected Overrides Sub DodatnoRaise()
		RaiseEvent DodeliOdObj()
	End Sub
	'Parametri
	'----------------
	'Procedii za zacuvuvanje i menuvanje
	Public Sub ForsCepnat()
		' Calls the same change hook the property setters use, without any property having
		' changed.
		ObrabCepnat(True)
	End Sub
	
	Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
		
		With MojCmd
			.CommandText = "sp_ZacuvajPlanGener"
			.Parameters.Clear()
			Call ParamOpst(MojCmd, True)
		End With
		
	End Sub
	
	Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
		
		With MojCmd
			.CommandText = "sp_IzmeniPlanGener"
			.Parameters.Clear()
			Call ParamOpst(MojCmd, False)
		End With
		
	End Sub
	
	'Procedii za vadenje na ID od baza
	
	Protected Sub ParamKluc(ByVal MojCmd As SqlCommand)
		With MojCmd
			.Parameters.Clear()
			.Parameters.Add(New SqlParameter("@Sifra_Plan", bSifra_Plan))
		End With
	End Sub
	
	''' <summary>
	''' ParamKluc clears the parameter list and adds the key, so it has to run before the other
	''' parameters are added. Empty strings go out as DBNull, while ImePlan and Datum_Plan are
	''' always sent as values.
	''' </summary>
	Private Sub ParamOpst(ByVal mojCmd As SqlCommand, ByVal Nov As Boolean)
		
		With mojCmd
			
			Call ParamKluc(mojCmd)
			.Parameters.Add(New SqlParameter("@ImePlan", bImePlan))
			' IIf returns Object, so an empty bSifra_Oe sends DBNull.Value and any other text
			' sends the string itself.
			.Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(bSifra_Oe = "", System.DBNull.Value, bSifra_Oe)))
			
			.Parameters.Add(New SqlParameter("@Sif_GrOrg", IIf(bSif_GrOrg = "", System.DBNull.Value, bSif_GrOrg)))
			.Parameters.Add(New SqlParameter("@VidPodelKup", IIf(bVidPodelKup = "", System.DBNull.Value, bVidPodelKup)))
			.Parameters.Add(New SqlParameter("@Sif_PodelKup", IIf(bSif_PodelKup = "", System.DBNull.Value, bSif_PodelKup)))
			.Parameters.Add(New SqlParameter("@Sifra_Obj", IIf(bSifra_Obj = "", System.DBNull.Value, bSifra_Obj)))
			.Parameters.Add(New SqlParameter("@VidPodelArt", IIf(bVidPodelArt = "", System.DBNull.Value, bVidPodelArt)))
			.Parameters.Add(New SqlParameter("@VredSoDDV", IIf(bVredSoDDV = "", System.DBNull.Value, bVredSoDDV)))
			
			.Parameters.Add(New SqlParameter("@Datum_Plan", bDatum_Plan))
			
		End With
		
	End Sub
	
	Protected Overrides Sub SmestiID(ByVal NovCmd As SqlCommand, ByVal ParalDok As Boolean)
		
	End Sub
	
	Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
		
		With MojCmd
			.CommandText = "sp_BrisiPlanGener"
			
			Call ParamKluc(MojCmd)
		End With
		
	End Sub
	
	
	'Property listi
	
	Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
		
		Dim GreskaTekst As String
		Dim NevnesenoTekst As String
		Dim SekojPole As String
		
		NevnesenoTekst = resTek.GetStrRob("nevneseno")
		SekojPole = resTek.GetStrRob("pole")
		
		GreskaTekst = ""
		
		' The only check that can fail is an undefined state; GreskaTekst is never filled, so
		' every other state passes.
		If eSostojba = SostDataObj.Nedefiniran Then
			NasaGreska.Poraka = "Nedefiniran" 
			VoRed = False
			Exit Function
		End If
		
		If eSostojba = SostDataObj.DefiniranNov Then
		End If
		
		If GreskaTekst <> "" Then
			NasaGreska.Poraka = NevnesenoTekst & SekojPole & GreskaTekst
			VoRed = False
			Exit Function
		End If
		
		VoRed = True
		
	End Function
	
	''' <summary>
	''' DaliSifra decides whether the key columns are also read. A conversion error is shown in a
	''' message box and swallowed, so fields assigned before the failing column keep their new
	''' values.
	''' </summary>
	Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
		
		Dim Indeks As Integer
		Indeks = -1
		
		Try
			
			If DaliSifra Then
				bSifra_Plan = Konv.ObjVoStr(sqlRead.Item("Sifra_Plan"))
				bGodina = Konv.ObjVoStr(sqlRead.Item("Godina"))
				bMesec = Konv.ObjVoStr(sqlRead.Item("Mesec"))
			End If
			
			bImePlan = Konv.ObjVoStr(sqlRead.Item("ImePlan"))
			bSifra_Oe = Konv.ObjVoStr(sqlRead.Item("Sifra_Oe"))
			
			bSif_GrOrg = Konv.ObjVoStr(sqlRead.Item("Sif_GrOrg"))
			bVidPodelKup = Konv.ObjVoStr(sqlRead.Item("VidPodelKup"))
			bSif_PodelKup = Konv.ObjVoStr(sqlRead.Item("Sif_PodelKup"))
			bSifra_Obj = Konv.ObjVoStr(sqlRead.Item("Sifra_Obj"))
			bVidPodelArt = Konv.ObjVoStr(sqlRead.Item("VidPodelArt"))
			bVredSoDDV = Konv.ObjVoStr(sqlRead.Item("VredSoDDV"))
			
			bDatum_Plan = Konv.ObjVoDate(sqlRead.Item("Datum_Plan"))
			
		Catch ex As Exception
			MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString())
		End Try
		
	End Sub
	''' <summary>
	''' Loads the lines for the current key and grows the array in steps of 100. Example: the array
	''' starts with 101 slots (0 to 100); the 102nd row makes VoRed 101, which exceeds 100, so the
	''' array grows to 201 slots. At the end the array is trimmed to VoRed, and zero rows leave it
	''' empty through ReDim (-1).
	''' </summary>
	Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
		
		Dim MojCmd As New SqlCommand
		
		Dim MojRead As SqlDataReader
		Dim VoRed As Integer
		
		' Index of the last filled slot; -1 means no rows have been read yet.
		VoRed = -1
		'Brojac So Aloklac.
		
		Dim GoleminaKade As Integer = 100 'Go krevame (alociraneme) po 100
		
		ReDim bStavkiPlanGener(GoleminaKade)
		
		With MojCmd
			.Connection = cnTek
			.CommandType = CommandType.StoredProcedure
			.CommandText = "sp_PodigniPlanGenerStavki"
			
			Call ParamKluc(MojCmd)
			
			.Parameters.Add(New SqlParameter("@Godina", bGodina))
			.Parameters.Add(New SqlParameter("@Mesec", bMesec))
			
		End With
		
		MojRead = MojCmd.ExecuteReader()
		
		
		Dim Pom As Integer
		While MojRead.Read()
			VoRed = VoRed + 1
			If VoRed > GoleminaKade Then
				GoleminaKade = GoleminaKade + 100
				ReDim Preserve bStavkiPlanGener(GoleminaKade)
			End If
			Pom = VoRed
			
			
			bStavkiPlanGener(Pom).Sif_PodelArt = Konv.ObjVoStr(MojRead.Item("Sif_PodelArt"))
			bStavkiPlanGener(Pom).ImeArt = Konv.ObjVoStr(MojRead.Item("ImeArt"))
			bStavkiPlanGener(Pom).Kolic = Konv.ObjVoDec(MojRead.Item("Kolic"))
			
			bStavkiPlanGener(Pom).Vrednost = Konv.ObjVoDec(MojRead.Item("Vrednost"))
			bStavkiPlanGener(Pom).Rabat = Konv.ObjVoDec(MojRead.Item("Rabat"))
		End While
		
		ReDim Preserve bStavkiPlanGener(VoRed)
		
		MojRead.Close()
		
	End Sub
	
	''' <summary>
	''' When SebePodigni is True the key comes from the current b fields; otherwise only the stored
	''' pSifra_Plan is sent.
	''' </summary>
	Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)
		
		With MojCmd
			.CommandText = "sp_PodigniPlanGener"
			.Parameters.Clear()
			If SebePodigni Then
				ParamKluc(MojCmd)
			Else
				ParamKluc_OdParam(MojCmd)
			End If
		End With
		
	End Sub
	
	''' <summary>
	''' Runs one insert per line whose trimmed Sif_PodelArt is non-empty, so blank lines are
	''' skipped. Every Sif_PodelArt must be non-Nothing for the Trim call. ParamKluc clears the list
	''' on each pass, so parameters from the previous line do not build up.
	''' </summary>
	Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
		
		With MojCmd
			Dim I As Integer
			
			For I = 0 To UBound(bStavkiPlanGener)
				If bStavkiPlanGener(I).Sif_PodelArt.Trim <> "" Then
					.CommandText = "sp_ZacuvajPlanGenerStavki"
					Call ParamKluc(MojCmd)
					
					.Parameters.Add(New SqlParameter("@Godina", bGodina))
					.Parameters.Add(New SqlParameter("@Mesec", bMesec))
					.Parameters.Add(New SqlParameter("@Sif_PodelArt", bStavkiPlanGener(I).Sif_PodelArt))
                    .Parameters.Add(New SqlParameter("@Kolic", bStavkiPlanGener(I).Kolic))
                    .Parameters.Add(New SqlParameter("@Vrednost", bStavkiPlanGener(I).Vrednost))
                    .Parameters.Add(New SqlParameter("@Rabat", bStavkiPlanGener(I).Rabat))
					
					.ExecuteNonQuery()
				End If
			Next I
			
		End With
		
		DodatnoNov = True
		
	End Function
	
	''' <summary>
	''' Replaces all stored lines for the key. Deleting first, then inserting the current array,
	''' matters: the reverse order would delete the lines just written. The Boolean results of both
	''' calls are not checked.
	''' </summary>
	Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean
		
		Call DodatnoBrisi(MojCmd)
		Call DodatnoNov(MojCmd)
		
		DodatnoIzm = True
	End Function
	
	''' <summary>
	''' Removes every line stored under Sifra_Plan, Godina and Mesec in a single call.
	''' </summary>
	Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean
		
		With MojCmd
			.CommandText = "sp_BrisiPlanGenerStavki"
			
			Call ParamKluc(MojCmd)
			.Parameters.Add(New SqlParameter("@Godina", bGodina))
			.Parameters.Add(New SqlParameter("@Mesec", bMesec))
			
			.ExecuteNonQuery()
			
		End With
		
		DodatnoBrisi = True
		
	End Function
	
	Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlCommand)
		With MojCmd
			.Parameters.Clear()
			.Parameters.Add(New SqlParameter("@Sifra_Plan", pSifra_Plan))
		End With
	End Sub
	
	''' <summary>
	''' GledajBroj is not read; the key counts as complete only when all three parts are non-empty
	''' strings.
	''' </summary>
	Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
		If bSifra_Plan <> "" AndAlso bGodina <> "" AndAlso bMesec <> "" Then
			KompletenKluc = True
		Else
			KompletenKluc = False
		End If
	End Function
	''' <summary>
	''' Stores the key in the p fields, then calls the other Podigni overload with False. In
	''' ParamPodigni, False is the case that reads pSifra_Plan through ParamKluc_OdParam.
	''' </summary>
	Public Overloads Function Podigni(ByVal wSifra_Plan As Integer, ByVal wGodina As Integer, ByVal wMesec As Integer, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
		
		'Podigni od Objekt sifra
		pSifra_Plan = wSifra_Plan
		pGodina = wGodina
		pMesec = wMesec
		'Podigni obicen obj.(Konekcija Preku Load)
		Podigni = Podigni(False, OpcPostoi, NasaGreska)
		
		RaiseEvent DodeliOdObj()
	End Function
	''' <summary>
	''' Loads using the key already set on the object; the error details in NasaGr are dropped and
	''' only the Boolean result is returned.
	''' </summary>
	Private Function SebePodigni() As Boolean
		Dim NasaGr As Greski
		
		SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGr)
		
		RaiseEvent DodeliOdObj()
	End Function
	
	'Funkcii za nov alocirani ID - nivo objekt
	Shared Function SledenBroj(ByVal cnTek As SqlClient.SqlConnection, ByVal OdScanpal As Boolean) As Integer
		Dim MojRead As SqlDataReader
		Dim MojCmd As SqlCommand
		
		
		Dim MinBroj As Integer
		MinBroj = 0
		
		MojCmd = New SqlCommand()
		
		With MojCmd
			.Connection = cnTek
			.CommandType = CommandType.StoredProcedure
			.CommandText = "sp_DajSledenPlanGener"
			.Parameters.Clear()
			MojRead = .ExecuteReader()
		End With
		
		' Example: if the procedure returns 41, the next number is 42. A NULL result or no row at
		' all leaves MinBroj at 0.
		If MojRead.Read Then
			If Not MojRead.Item(0) Is System.DBNull.Value Then
				MinBroj = CInt(MojRead.Item(0)) + 1
			End If
		End If
		
		MojRead.Close()
		
		' Turns 0 into 1, so an empty table (or a returned -1) yields 1 as the first number.
		If MinBroj = 0 Then
			MinBroj = 1
		End If
		
		SledenBroj = MinBroj
	End Function
	
	''' <summary>
	''' The setters for Sifra_Plan, Godina and Mesec each reload once all three parts are filled.
	''' Example: setting Sifra_Plan and then Godina loads nothing; setting Mesec next triggers the
	''' load, and every later change to any key part reloads again.
	''' </summary>
	Public Property Sifra_Plan() As String
		Get
			Sifra_Plan = bSifra_Plan
		End Get
		Set(ByVal Value As String)
			bSifra_Plan = Value
			
			If KompletenKluc(True) Then
				Call SebePodigni()
			End If
		End Set
	End Property
	
	Public Property Godina() As String
		Get
			Godina = bGodina
		End Get
		Set(ByVal Value As String)
			bGodina = Value
			
			If KompletenKluc(True) Then
				Call SebePodigni()
			End If
		End Set
	End Property
	
	Public Property Mesec() As String
		Get
			Mesec = bMesec
		End Get
		Set(ByVal Value As String)
			bMesec = Value
			
			If KompletenKluc(True) Then
				Call SebePodigni()
			End If
		End Set
	End Property
	
	Public Property ImePlan() As String
		Get
			ImePlan = bImePlan
		End Get
		Set(ByVal Value As String)
			Dim Temp As String
			
			' The value is trimmed before the comparison, so "  A " and "A" count as the same
			' value and mark nothing as changed.
			Temp = Trim(Value)
			If Temp <> bImePlan Then
				bImePlan = Temp
				
				ObrabCepnat(True)
			End If
		End Set
	End Property
	
	Public Property Sifra_Oe() As String
		Get
			Sifra_Oe = bSifra_Oe
		End Get
		Set(ByVal Value As String)
			Dim Temp As String
			
			' Unlike most setters here, this value is not trimmed, so surrounding spaces count as
			' a change.
			Temp = Value
			If Temp <> bSifra_Oe Then
				bSifra_Oe = Temp
				ObrabCepnat(True)
			End If
		End Set
	End Property
	
	Public Property Sif_GrOrg() As String
		Get
			Sif_GrOrg = bSif_GrOrg
		End Get
		Set(ByVal Value As String)
			Dim Temp As String
			
			Temp = Trim(Value)
			If Temp <> bSif_GrOrg Then
				bSif_GrOrg = Temp
				ObrabCepnat(True)
			End If
		End Set
	End Property
	
	Public Property VidPodelKup() As String
		Get
			VidPodelKup = bVidPodelKup
		End Get
		Set(ByVal Value As String)
			Dim Temp As String
			
			Temp = Trim(Value)
			If Temp <> bVidPodelKup Then
				bVidPodelKup = Temp
				ObrabCepnat(True)
			End If
		End Set
	End Property
	
	Public Property Sif_PodelKup() As String
		Get
			Sif_PodelKup = bSif_PodelKup
		End Get
		Set(ByVal Value As String)
			Dim Temp As String
			
			Temp = Trim(Value)
			If Temp <> bSif_PodelKup Then
				bSif_PodelKup = Temp
				ObrabCepnat(True)
			End If
		End Set
	End Property
	
	Public Property Sifra_Obj() As String
		Get
			Sifra_Obj = bSifra_Obj
		End Get
		Set(ByVal Value As String)
			Dim Temp As String
			
			Temp = Value
			If Temp <> bSifra_Obj Then
				bSifra_Obj = Temp
				ObrabCepnat(True)
			End If
		End Set
	End Property
	
	Public Property VidPodelArt() As String
		Get
			VidPodelArt = bVidPodelArt
		End Get
		Set(ByVal Value As String)
			Dim Temp As String
			
			Temp = Trim(Value)
			If Temp <> bVidPodelArt Then
				bVidPodelArt = Temp
				ObrabCepnat(True)
			End If
		End Set
	End Property
	
	Public Property VredSoDDV() As String
		Get
			VredSoDDV = bVredSoDDV
		End Get
		Set(ByVal Value As String)
			Dim Temp As String
			
			Temp = Trim(Value)
			If Temp <> bVredSoDDV Then
				bVredSoDDV = Temp
				ObrabCepnat(True)
			End If
		End Set
	End Property
	
	Public Property Datum_Plan() As Date
		Get
			Datum_Plan = bDatum_Plan
		End Get
		Set(ByVal Value As Date)
			Dim Temp As Date
			
			Temp = Value
			' Date comparison includes the time of day, so the same day at a different time still
			' marks the record as changed.
			If Temp <> bDatum_Plan Then
				bDatum_Plan = Temp
				ObrabCepnat(True)
			End If
		End Set
	End Property
	
	
	''' <summary>
	''' The getter returns the internal array itself, so edits made through it skip ObrabCepnat. The
	''' setter copies the input and calls ObrabCepnat once for each element that differs. Example:
	''' with 3 old lines and 3 new lines of which one differs, it is called once.
	''' </summary>
	Public Property Stavki() As PlanGener()
		Get
			Stavki = bStavkiPlanGener
		End Get
		Set(ByVal Value As PlanGener())
			If Value Is Nothing Then
				bStavkiPlanGener = Nothing
                Exit Property
			End If
			
			Dim I As Integer
			Dim VozSto As Integer
			
            VozSto = UBound(Value)
			
			Dim Temp(VozSto) As PlanGener
			Array.Copy(Value, Temp, VozSto + 1)
			
            ' When the length differs, ReDim without Preserve resets every slot to default values,
            ' so every non-default new line then compares as different.
            If bStavkiPlanGener Is Nothing OrElse Temp.Length <> bStavkiPlanGener.Length Then
                ReDim bStavkiPlanGener(VozSto)
            End If
		
            For I = 0 To VozSto
                ' Equals on the structure compares the field values, so a line that differs only
                ' in Rabat still counts as a change.
                If Not Temp(I).Equals(bStavkiPlanGener(I)) Then
                    bStavkiPlanGener(I) = Temp(I)
                    Call ObrabCepnat(True)
                End If
            Next I


		End Set
	End Property
	
	''' <summary>
	''' Lets the caller ask listeners to reread the values, such as after editing lines through the
	''' array the Stavki getter returns.
	''' </summary>
	Public Sub DodeliStavki()
		RaiseEvent DodeliOdObj()
	End Sub
	
End Class
