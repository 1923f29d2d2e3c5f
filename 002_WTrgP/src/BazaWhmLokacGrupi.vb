''' <summary>
''' Holds the locations, each with a priority, that are assigned to a pair of codes (Sifra_OE and
''' Sifra_Gr), and keeps them in step with the database through stored procedures. Setting either
''' key property trims the value, and once KompletenKluc accepts the key it calls Podigni(True,
''' ...). PodigniDodatno then fills bStavki from sp_PodigniWhmLokacGrupi. The header commands only
''' name SP_ZacuvajNisto. The rows are saved by DodatnoIzm, which deletes every row for the key and
''' then re-inserts each item in bStavki that has an ID. bStavki is shared by the loader, the save
''' methods and StavkiLokac, and DodeliOdObj is raised by DrugoReset and DodatnoRaise.
''' </summary>
Public Class BazaWhmLokacGrupi
	Inherits BazaOpstObj

	''' <summary>
	''' One location row of the group: its ID, its name and its priority, all held as strings.
	''' </summary>
	Public Structure Lokacii
		Public LokacID As String
		Public LokacIme As String
		Public Prioritet As String
	End Structure

	' **************************** Promeni kaj dijalog
	Public Event DodeliOdObj()
	Dim bSifra_OE As String
	Dim bSifra_Gr As String
	''' <summary>
	''' Location rows for the current key. PodigniDodatno fills them, DrugoReset empties them,
	''' DodatnoNov writes them, and StavkiLokac exposes them.
	''' </summary>
	Dim bStavki() As Lokacii

	Public Overloads Overrides Function InternoIme() As String
		Return ("WhmLokacGrupi")
	End Function

	Protected Overloads Overrides Sub KlucReset()
		bSifra_OE = ""
		bSifra_Gr = ""
	End Sub
	Protected Overloads Overrides Sub SmestiKluc(ByVal Sifra As String)
		bSifra_OE = Sifra
	End Sub
	Public Overloads Overrides Sub DrugoReset()
		' ReDim to -1 leaves an empty array rather than Nothing, so UBound returns -1 and the loop
		' in DodatnoNov runs zero times.
		ReDim bStavki(-1)
		RaiseEvent DodeliOdObj()
	End Sub
	Protected Overloads Overrides Sub DodatnoRaise()
		RaiseEvent DodeliOdObj()
	End Sub

	Public Sub ForsCepnat()
		ObrabCepnat(True)
	End Sub

	Protected Overloads Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
			' The header command only names SP_ZacuvajNisto and gets no parameters here; the
			' location rows are written separately by DodatnoNov and DodatnoIzm.
			.CommandText = "SP_ZacuvajNisto"
		End With
	End Sub
	Protected Overloads Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
			.CommandText = "SP_ZacuvajNisto"
		End With
	End Sub

	Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
			.Parameters.Clear()
		End With
	End Sub

	Protected Overloads Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
			' Deletes by both key codes, which is the same call DodatnoBrisi makes.
			.CommandText = "sp_BrisiWhmLokacGrupi"
			.Parameters.Clear()
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", bSifra_OE))
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", bSifra_Gr))
		End With
	End Sub

	Public Overloads Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
		Dim rPorakaHead As String = resTek.GetStrRob("nevneseno")
		Dim rPorakaVo As String = resTek.GetStrRob("pole")
		Dim sgreska As String = ""

		' An undefined object fails at once with the literal message "Nedefiniran", before any
		' field is checked.
		If eSostojba = SostDataObj.Nedefiniran Then NasaGreska.Poraka = "Nedefiniran" : Return False
		' Only Sifra_OE is required, and an empty Sifra_Gr passes. The message joins the two
		' header resources with the field-name resource.
		If bSifra_OE = "" Then sgreska = resTek.GetStrRob("meni-OE")
		If sgreska <> "" Then
			'nema sifra ili ime
			NasaGreska.Poraka = rPorakaHead & rPorakaVo & sgreska
			Return False
		Else
			Return True
		End If

	End Function

	Protected Overloads Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
		Dim wPom As Integer = -1

		Try

			' Key columns are read only when DaliSifra is set. Any read or conversion error is
			' shown in a message box and swallowed, so the method still returns normally.
			If DaliSifra Then
				bSifra_OE = Convert.ToString(sqlRead("Sifra_Oe"))
				bSifra_Gr = Konv.ObjVoStr(sqlRead("Sifra_Gr"))
			End If

		Catch eks As Exception
			MsgBox(eks.Message & eks.Source & eks.GetBaseException.ToString)
		End Try

	End Sub

	Protected Overrides Sub PodigniDodatno(ByVal cnTek As System.Data.SqlClient.SqlConnection)
		'Ova treba da go podigne zavisnoto i za celosna evidencija i za stavka
		Dim MojCmd As New SqlClient.SqlCommand
		Dim i, MaxInd As Integer
		Dim rsPodredMat As SqlClient.SqlDataReader

		i = -1
		MaxInd = 20
		' Starts with 21 slots (indexes 0 to 20) and grows by 100 whenever the row index passes
		' the top. For example, the 22nd row makes i = 21 > 20, so MaxInd becomes 120.
		ReDim bStavki(MaxInd)
		With MojCmd
			.Connection = cnTek
			.CommandType = CommandType.StoredProcedure
			.CommandText = "sp_PodigniWhmLokacGrupi"
			.Parameters.Clear()
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", bSifra_OE))
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", bSifra_Gr))

		End With

		rsPodredMat = MojCmd.ExecuteReader

		Do While rsPodredMat.Read
			i += 1
			If i > MaxInd Then
				MaxInd += 100
				ReDim Preserve bStavki(MaxInd)
			End If

			With bStavki(i)
				.LokacID = Konv.ObjVoStr(rsPodredMat("Lokac_Id"))
				.LokacIme = Konv.ObjVoStr(rsPodredMat("Lokac_Ime"))
				.Prioritet = Konv.ObjVoStr(rsPodredMat("Prioritet"))
			End With

		Loop

		rsPodredMat.Close()
		' Cuts the array to exactly i + 1 items. With no rows, i stays -1 and the result is an
		' empty array.
		ReDim Preserve bStavki(i)

	End Sub
	Protected Overloads Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)

		With MojCmd
			.CommandText = "sp_PodigniWhmLokacGrupi"
			.Parameters.Clear()
			' With SebePodigni the current fields form the key. Otherwise ParamKluc_OdParam sends
			' pSifra_OE, stored by the public Podigni overload, together with the current
			' bSifra_Gr.
			If SebePodigni Then
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", bSifra_OE))
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", bSifra_Gr))
			Else
				ParamKluc_OdParam(MojCmd)
			End If

		End With

	End Sub
	Protected Overloads Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
		Dim i As Integer
		With MojCmd
			' One insert per item, and items with an empty LokacID are skipped. Parameters are
			' cleared on each pass because the same command is reused.
			For i = 0 To UBound(bStavki)
				If bStavki(i).LokacID <> "" Then
					.CommandText = "SP_ZacuvajWhmLokacGrupi"
					.Parameters.Clear()
					ParamKluc(MojCmd)
					.Parameters.Add(New SqlClient.SqlParameter("@Lokac_ID", bStavki(i).LokacID))
					.Parameters.Add(New SqlClient.SqlParameter("@Prioritet", bStavki(i).Prioritet))
					.ExecuteNonQuery()
				End If
			Next
		End With
		Return True
	End Function
	Protected Overloads Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
		' Replaces the whole row set. Every row for the key is deleted first, so items the user
		' removed do not survive. Inserting before deleting would wipe the new rows too.
		DodatnoBrisi(MojCmd)
		DodatnoNov(MojCmd)
		Return True
	End Function
	Protected Overloads Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
		With MojCmd
			.CommandText = "sp_BrisiWhmLokacGrupi"
			.Parameters.Clear()
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", bSifra_OE))
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", bSifra_Gr))
			.ExecuteNonQuery()
		End With
		Return True
	End Function

	Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", bSifra_OE))
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", bSifra_Gr))
		End With
	End Sub
	Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", pSifra_OE))
			' Mixes the stored pSifra_OE with the current bSifra_Gr, so the group code comes from
			' the object and not from the Podigni caller.
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", bSifra_Gr))
		End With
	End Sub
	''' <summary>
	''' Returns False only when both codes are empty. Sifra_OE = "01" with Sifra_Gr = "" already
	''' counts as complete, so setting Sifra_Oe alone triggers a load.
	''' </summary>
	Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
		'vo InicCelosnoPolinjase voopsto ne ja zese ovaa funk. ? ne se
		'ako ima nekoe cepkana vrednost: inaku vo DrugoReset se poveruva/se izvikuva
		'se smeta deka ima kluc, ... toa ovde e za lookup preku tipka, no vo ProcitajitPronajdi ?
		'mora posebno tretiranje (za moja kluc da se properti i ova da e = false)
		'ova e za BazaEvid
		If bSifra_OE = "" AndAlso bSifra_Gr = "" Then Return False Else Return True
	End Function

	Private pSifra_OE As String

	Public Overloads Function Podigni(ByRef Sifra_Oe As String, ByVal OpcPostoi As WTrgP.PodigniOpcii, ByRef NasaGreska As WTrgP.Greski) As Boolean
		' The caller's code is kept in pSifra_OE so that ParamKluc_OdParam can send it when
		' Podigni runs with False.
		pSifra_OE = Sifra_Oe
		Podigni = Podigni(False, OpcPostoi, NasaGreska)
	End Function
	Private Function SebePodigni() As Boolean
		Dim NasaGreska As Greski
		' Loads by the object's own key fields with PodigniOpcii.PostoiNepostoi; the property
		' setters ignore the result.
		SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
	End Function

	' ////////////////////////////////////////////////////////	PROPERTI
	Public Property Sifra_Oe() As String
		Get
			Return bSifra_OE
		End Get
		Set(ByVal Value As String)
			' Value must not be Nothing, since Trim is called on it. The load runs as soon as
			' either code is non-empty.
			bSifra_OE = Value.Trim
			If KompletenKluc(True) Then SebePodigni()
		End Set
	End Property
	Public Property Sifra_gr() As String
		Get
			Return bSifra_Gr
		End Get
		Set(ByVal Value As String)
			bSifra_Gr = Value.Trim
			If KompletenKluc(True) Then SebePodigni()
		End Set
	End Property
	Public Property StavkiLokac() As Lokacii()
		Get
			Return bStavki
		End Get
		Set(ByVal Value As Lokacii())
			Dim i, k As Integer

			' Nothing clears the items outright. Otherwise the array is reallocated only when the
			' length differs, and each Lokacii structure is copied by value, so later edits to the
			' caller's array do not reach bStavki.
			If Value Is Nothing Then bStavki = Nothing : Exit Property
			k = UBound(Value)

			If bStavki Is Nothing OrElse Value.Length <> bStavki.Length Then ReDim bStavki(k)

			For i = 0 To k
				bStavki(i) = Value(i)
			Next

		End Set
	End Property


End Class
