''' <summary>
''' Holds the customer/object pairs linked to one Sifra_Pat key, through the BazaOpstObj override
''' hooks. New, change and delete all call SP_ZacuvajNisto for the header with no parameters, so the
''' pairs themselves are handled in the Dodatno overrides. Pairs are loaded by
''' sp_PodigniKomintPatPat, removed by sp_BrisiKomintPatPat and written one at a time by
''' sp_ZacuvajKomintPat. A change deletes every pair for the key and inserts the current array
''' again. Setting Sifra_Pat loads that key at once, while Podigni loads another key through
''' pSifPat.
''' </summary>
Public Class BazaKomintPat
	Inherits BazaOpstObj

	Private bSifPat As String
	''' <summary>
	''' Linked pairs; Nothing, not an empty array, stands for no pairs: SmestiKup, DrugoReset and
	''' the KomintPat setter all use it that way, and DodatnoNov saves nothing when it is Nothing.
	''' </summary>
	Private bKomObj() As sKomintPat

	Private pSifPat As String

	Structure sKomintPat
		Public Sifra_Kup As String
		Public ImeKup As String
		Public Sifra_Obj As String
		Public ImeObj As String
	End Structure

	Public Overrides Function InternoIme() As String
		Return "KomintPat"
	End Function
	Protected Overrides Sub KlucReset()
		bSifPat = ""
	End Sub
	Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
		bSifPat = Sifra
	End Sub
	Public Overrides Sub DrugoReset()
		bKomObj = Nothing
		RaiseEvent DodeliOdObj()
	End Sub
	Protected Overrides Sub DodatnoRaise()
		RaiseEvent DodeliOdObj()
	End Sub
	Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
		Dim i As Integer, ImaGreska As Decimal

		ImaGreska = 0
		If bKomObj Is Nothing = False Then
			With MojCmd
				.CommandType = CommandType.StoredProcedure
				For i = 0 To UBound(bKomObj)
					.CommandText = "sp_ZacuvajKomintPat"
					ParamZaednicki(MojCmd)
					.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", bKomObj(i).Sifra_Kup))
					' An empty object code is stored as database NULL; IIf evaluates both
					' branches, but both are plain values here.
					.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", IIf(bKomObj(i).Sifra_Obj = "", DBNull.Value, bKomObj(i).Sifra_Obj)))
					.ExecuteNonQuery()
				Next
			End With
		End If

		Return True
	End Function
	Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
		' When there are no pairs, the delete still runs and the insert writes nothing, so every
		' stored pair for the key is removed.
		DodatnoBrisi(MojCmd)
		DodatnoNov(MojCmd)

		Return True
	End Function
	Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
		With MojCmd
			.CommandType = CommandType.StoredProcedure
			.CommandText = "sp_BrisiKomintPatPat"
			ParamZaednicki(MojCmd)
			.ExecuteNonQuery()
		End With

		Return True
	End Function
	Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
		Dim MojCmd As New SqlClient.SqlCommand, sqlReadbark As SqlClient.SqlDataReader
		With MojCmd
			.Connection = cnTek
			.CommandType = CommandType.StoredProcedure
			.CommandText = "sp_PodigniKomintPatPat"
			ParamZaednicki(MojCmd)
		End With

		sqlReadbark = MojCmd.ExecuteReader
		Call SmestiKup(sqlReadbark)
		sqlReadbark.Close()
	End Sub
	Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
		With MojCmd
			.CommandText = "sp_PodigniKomintPatPat"
			ParamZaednicki(MojCmd)
			' ParamZaednicki has already added the current key; when loading another code, only
			' the value is replaced with pSifPat and the parameter name stays the same.
			If Not SebePodigni Then .Parameters("@Sifra_Pat").Value = pSifPat
		End With
	End Sub
	Private Sub ParamZaednicki(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
			.Parameters.Clear()
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", bSifPat))
		End With
	End Sub
	Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
			.CommandText = "SP_ZacuvajNisto"
			.Parameters.Clear()
		End With
	End Sub
	Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
			.CommandText = "SP_ZacuvajNisto"
			.Parameters.Clear()
		End With
	End Sub
	Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
			.CommandType = CommandType.StoredProcedure
			.CommandText = "SP_ZacuvajNisto"
			.Parameters.Clear()
		End With
	End Sub
	Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
		Dim sPor As String = resTek.GetStrRob("nevneseno")
		Dim sPorPole As String = resTek.GetStrRob("pole")
		Dim bil As String = ""

		If eSostojba = SostDataObj.Nedefiniran Then NasaGreska.Poraka = "Nedefiniran" : Return False
		' Only the key is checked; the pairs themselves are not validated.
		If bSifPat = "" Then NasaGreska.Poraka = resTek.GetStrRob("neokpole") & " " & resTek.GetStrRob("p-gr_orged") : Return False
		If bil <> "" Then NasaGreska.Poraka = sPor & sPorPole & bil : Return False
		If bKomObj Is Nothing = False Then
		End If
		Return True
	End Function

	Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
		If bSifPat = "" Then Return False
		Return True
	End Function
	''' <summary>
	''' DrNepotrebno is accepted but not read.
	''' </summary>
	Public Overloads Function Podigni(ByVal Sifra_Pat As String, ByVal DrNepotrebno As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
		pSifPat = Sifra_Pat
		Dim Dali As Boolean = Podigni(False, OpcPostoi, NasaGreska)
		Return Dali
	End Function
	Private Function SebePodigni() As Boolean
		Dim NasaGreska As Greski
		Dim Dali As Boolean = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
		Return Dali
	End Function

	Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
		Try
			' The code is trimmed here, while the Sifra_Pat setter stores its value exactly as
			' given.
			If DaliSifra Then bSifPat = Convert.ToString(sqlRead.Item("Sifra_Pat")).Trim
		Catch Excp As Exception
			MsgBox(Excp.Message & Excp.Source & Excp.GetBaseException.ToString)
		End Try
	End Sub
	Private Sub SmestiKup(ByVal sqlReadbark As SqlClient.SqlDataReader)
		' Starts with 101 slots and grows 50 at a time; for example, the 102nd row (i = 101)
		' raises the upper bound to 150.
		Dim i As Integer = -1, j As Integer = 100
		ReDim bKomObj(j)

		Do While sqlReadbark.Read
			i += 1
			If i > j Then j += 50 : ReDim Preserve bKomObj(j)
			bKomObj(i).Sifra_Kup = Convert.ToString(sqlReadbark.Item("Sifra_Kup"))
			bKomObj(i).ImeKup = Convert.ToString(sqlReadbark.Item("ImeKup"))
			bKomObj(i).Sifra_Obj = Convert.ToString(sqlReadbark.Item("Sifra_Obj"))
			bKomObj(i).ImeObj = Convert.ToString(sqlReadbark.Item("ImeObj"))
		Loop
		' With no rows, the array is set to Nothing rather than shrunk, which matches how the rest
		' of the class represents an empty set.
		If i < 0 Then
			bKomObj = Nothing
		Else
			ReDim Preserve bKomObj(i)
		End If
	End Sub

	Public Property Sifra_Pat() As String
		Get
			Return bSifPat
		End Get
		Set(ByVal Value As String)
			' Not trimmed, so a value made only of spaces counts as a complete key and triggers a
			' load.
			bSifPat = Value
			If KompletenKluc(True) Then SebePodigni()
		End Set
	End Property
	Public Property KomintPat() As sKomintPat()
		Get
			Return bKomObj
		End Get
		Set(ByVal Value As sKomintPat())
			' A Nothing value clears the pairs; unlike StavkiDiv, this setter never calls
			' ObrabCepnat, whatever it is given.
			If Value Is Nothing Then bKomObj = Nothing : Exit Property
			Dim i As Integer, j As Integer = UBound(Value), Stara(j) As sKomintPat
			Array.Copy(Value, Stara, j + 1)
			' When the lengths match, the existing array is kept and overwritten element by
			' element with the copied rows.
			If bKomObj Is Nothing OrElse Stara.Length <> bKomObj.Length Then ReDim bKomObj(j)
			For i = 0 To j
				bKomObj(i) = Stara(i)
			Next
		End Set
	End Property

	Public Event DodeliOdObj()
End Class
