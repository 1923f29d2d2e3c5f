' Keeps the norm rows (article code, name, Brivalin) for a key made of two codes, Sifra_Mas and
' Sifra_OP. Header saves point at "sp_ZacuvajNisto". Loading uses sp_PodigniDefNormi with either
' the object's own key, when a setter completes it, or the pSifra_* key stored by the public
' Podigni overload. Saving inserts each row that has an article code, updating deletes every row
' for the key and then reinserts, and deleting removes every row for the key. The StavkiDefNormi
' setter copies the incoming rows and marks the object changed.
Option Strict On
Option Explicit On 
Imports system.data
Imports system.data.SqlClient

Public Class BazaDefNormi
	Inherits BazaOpstObj

	'PRIVATNI PROMENLIVI
	Private bStavkiDefNormi() As DefNormi

	Private bSifra_Mas As String
	Private bSifra_OP As String
	Private bSifra_Art As String

	'PRIVATNI PROMENLIVI ZA PODIGNUVANJE
	Private pSifra_Mas As String
	Private pSifra_OP As String
	Private pSifra_Art As String

	'STRUKTURA ZA DEFINICIJA ETALONSKI NORMI stavki
	Structure DefNormi
		Dim sifra_Art As String
		Dim ime_Art As String
		Dim brivalin As Long
	End Structure
	'EVENT ZA DODELUVANJE NA OBJEKTOT
    Public Event DodeliOdObj()
    Public Event SmenetBroj()

	Public Overrides Function InternoIme() As String
		InternoIme = "DefNormi"
	End Function
	Protected Overrides Sub KlucReset()
		bSifra_Mas = ""
		bSifra_OP = ""
	End Sub
	''' <summary>
	''' Does nothing; the key enters through the two property setters or through Smesti.
	''' </summary>
	Protected Overrides Sub SmestiKluc(ByVal ID As Integer)
	End Sub


	Public Overrides Sub DrugoReset()
		'Resetiraj gi ostanatite polinja
		ReDim bStavkiDefNormi(-1)
		' Raised after the rows are emptied, so listeners see the cleared list.
		RaiseEvent DodeliOdObj()
	End Sub

	'OD TUKA ZAPOCNUVA RABOTA NA SITE SUB-ROUTINI  
	' KOI PRIPAGAAT NA SITE IMPLEMENTACII NA A B S T R A K T E N 

	Protected Overrides Sub DodatnoRaise()
		RaiseEvent DodeliOdObj()
	End Sub
	Public Sub ForsCepnat()
		ObrabCepnat(True)
	End Sub

	Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
		With MojCmd
			.CommandText = "sp_ZacuvajNisto"
			.Parameters.Clear()
		End With
	End Sub
	Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
		With MojCmd
			.CommandText = "sp_ZacuvajNisto"
			.Parameters.Clear()
		End With
	End Sub
	''' <summary>
	''' Clears the parameters first, then sends the current key. Delete, row loading and
	''' self-loading all use it.
	''' </summary>
	Protected Sub ParamKluc(ByVal MojCmd As SqlCommand)
		With MojCmd
			.Parameters.Clear()
			.Parameters.Add(New SqlParameter("@Sifra_Mas", bSifra_Mas))
			.Parameters.Add(New SqlParameter("@Sifra_Op", bSifra_OP))
		End With
	End Sub
	Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
		With MojCmd
			.CommandText = "sp_BrisiDefNormi"
			ParamKluc(MojCmd)
		End With
	End Sub
	Public Overrides Function VoRed(ByRef NasaGreska As WTrgP.Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
		Return True
	End Function
	''' <summary>
	''' When DaliSifra is set, the key comes from the columns "Sifra_Oe" and "BrojInvP". On error
	''' the message is shown, the state is set to Nedefiniran and the exception is rethrown.
	''' </summary>
	Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
		Dim i As Integer
		i = -1
		Try
			If DaliSifra = True Then
				bSifra_Mas = Konv.ObjVoStr(sqlRead("Sifra_Oe"))
				bSifra_OP = Konv.ObjVoStr(sqlRead("BrojInvP"))
			End If

		Catch ex As Exception
			MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString())
			eSostojba = SostDataObj.Nedefiniran
			Throw
		End Try

	End Sub

	''' <summary>
	''' Starts with 101 slots and grows by 100 at a time; the Finally block closes the reader even
	''' when a read fails. Example: with 150 rows, the 102nd row raises the bound to 200, and the
	''' final i = 149 trims the array to 150 elements.
	''' </summary>
	Protected Overrides Sub PodigniDodatno(ByVal cnTek As System.Data.SqlClient.SqlConnection)
		Dim cmdPom As New SqlCommand
		Dim i, dolniz As Integer
		i = -1
		dolniz = 100
		ReDim bStavkiDefNormi(dolniz)
		With cmdPom
			.Connection = cnTek
			.CommandType = CommandType.StoredProcedure
			.CommandText = "sp_PodigniDefNormi"
            ParamKluc(cmdPom)
		End With
		Dim ddrPom As SqlDataReader
		ddrPom = cmdPom.ExecuteReader()
		Dim L As Integer
		Try
		While ddrPom.Read
			i += 1
			If i > dolniz Then
				dolniz = dolniz + 100
				ReDim Preserve bStavkiDefNormi(dolniz)
			End If
			L = i
			bStavkiDefNormi(L).sifra_Art = Konv.ObjVoStr(ddrPom("Sifra_Art"))
			bStavkiDefNormi(L).ime_Art = Konv.ObjVoStr(ddrPom("ImeArt"))
			bStavkiDefNormi(L).brivalin = Konv.ObjVoInt64(ddrPom("Brivalin"))
		End While
		ReDim Preserve bStavkiDefNormi(i)
		Finally
			ddrPom.Close()
		End Try
	End Sub
	''' <summary>
	''' A self-load sends the current fields, otherwise the pSifra_* values are sent. This branch
	''' clears the parameters itself because ParamKluc_OdParam only adds them.
	''' </summary>
	Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)
		With MojCmd
			.CommandText = "sp_PodigniDefNormi"
			If SebePodigni Then
				ParamKluc(MojCmd)
			Else
				.Parameters.Clear()
				ParamKluc_OdParam(MojCmd)
			End If
		End With
	End Sub
	Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
		Dim i As Integer
		With MojCmd
			For i = 0 To UBound(bStavkiDefNormi)
                ' In VB an unset String equals "", so rows with a Nothing article code are skipped
                ' too. Example: if the second of 3 rows has no code, only 2 inserts run.
                If bStavkiDefNormi(i).sifra_Art <> "" Then
					.CommandText = "sp_ZacuvajDefNormi"
					.Parameters.Clear()
					.Parameters.Add(New SqlParameter("@Sifra_Mas", bSifra_Mas))
					.Parameters.Add(New SqlParameter("@Sifra_Op", bSifra_OP))
					.Parameters.Add(New SqlParameter("@Sifra_Art", bStavkiDefNormi(i).sifra_Art))
                    .Parameters.Add(New SqlParameter("@Brivalin", bStavkiDefNormi(i).brivalin))
					.ExecuteNonQuery()
				End If
			Next
		End With
		Return True
	End Function
	''' <summary>
	''' Replaces all stored rows: it deletes every row for the key and then inserts the current
	''' ones. It returns True once both calls finish without an exception.
	''' </summary>
	Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean
		DodatnoBrisi(MojCmd)
		DodatnoNov(MojCmd)
		Return True
	End Function
	''' <summary>
	''' One call removes every row for the current key.
	''' </summary>
	Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean
		With MojCmd
			.CommandText = "sp_BrisiDefNormi"
			ParamKluc(MojCmd)
			.ExecuteNonQuery()
		End With
		Return True
	End Function
	Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlCommand)
		With MojCmd
			.Parameters.Add(New SqlParameter("@Sifra_Mas", pSifra_Mas))
			.Parameters.Add(New SqlParameter("@Sifra_Op", pSifra_OP))
		End With
	End Sub
	Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
		If bSifra_Mas = "" OrElse bSifra_OP = "" Then
			Return False
		End If
		Return True
	End Function
    Public Overloads Function Podigni(ByVal wSifra_Mas As String, ByVal wSifra_OP As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As WTrgP.Greski) As Boolean
        pSifra_Mas = wSifra_Mas
        pSifra_OP = wSifra_OP

        Return Podigni(False, OpcPostoi, NasaGreska)
    End Function
    Private Function SebePodigni() As Boolean
		Dim NasaGreska As Greski
        Return Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
	End Function
	''' <summary>
	''' The value is stored untrimmed. A load runs only once both key parts are non-empty. Example:
	''' with both parts empty, setting Sifra_Mas to "A" loads nothing; setting Sifra_OP to "B"
	''' afterwards loads.
	''' </summary>
	Public Property Sifra_Mas() As String
		Get
			Return bSifra_Mas
		End Get
		Set(ByVal Value As String)
			bSifra_Mas = Value
			If KompletenKluc(True) Then
				SebePodigni()
			End If
		End Set
	End Property
	Public Property Sifra_OP() As String
		Get
			Return bSifra_OP
		End Get
		Set(ByVal Value As String)
			bSifra_OP = Value
			If KompletenKluc(True) Then
				SebePodigni()
			End If
		End Set
	End Property
    Public Property StavkiDefNormi() As DefNormi()
		Get
			Return bStavkiDefNormi
		End Get
		Set(ByVal Value As DefNormi())
			If Value Is Nothing Then
				bStavkiDefNormi = Nothing
			Else
				Dim g As Integer = UBound(Value), i As Integer
                Dim niza(g) As DefNormi
				' Copying into niza first makes the stored rows independent of the caller's array.
				Array.Copy(Value, niza, g + 1)
				' Resizing drops the old rows and marks the object as changed, so after a length
				' change every new row compares as different and is marked as a change.
				If bStavkiDefNormi Is Nothing OrElse niza.Length <> bStavkiDefNormi.Length Then
					ReDim bStavkiDefNormi(g)
					ObrabCepnat(True)
				End If
				For i = 0 To g
					' Within the loop, only rows that differ mark the object as changed, and
					' ObrabCepnat runs once per differing row.
					If Not niza(i).Equals(bStavkiDefNormi(i)) Then
						bStavkiDefNormi(i) = niza(i)
						ObrabCepnat(True)
					End If
				Next
			End If
		End Set
	End Property

End Class
