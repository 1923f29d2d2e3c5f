''' <summary>
''' Keeps one equivalence group of articles: the key bIdEkviv plus an item list bStavki, where each
''' row holds an article code, name, order number and decimal quantity. Setting IdEkviv trims the
''' value and, when it is non-blank, reloads the group through the base class's Podigni, whose
''' PodigniDodatno step fills bStavki from sp_PodigniEkvivArt. New and edited groups send no header
''' data of their own, and the rows are written one by one in CistoDodatnoNov. An edit first removes
''' every stored row for the key through DodBrs and re-inserts only if that delete reports success.
''' A delete runs only DodBrs.
''' </summary>
Public Class BazaEkvivArt

	Inherits BazaOpstObj

#Region "Data Deklaracii"
	Event DodeliOdObj()
	Event SmenetBroj()

	Public Structure StArtikli
		Public Rbr As Integer
		Public Sifra_Art As String
		Public ImeArt As String
		Public Za_kolku As Decimal
	End Structure

	''' <summary>
	''' Group key; an empty string means no key, which makes KompletenKluc return False and VoRed
	''' fail.
	''' </summary>
	Private bIdEkviv As String
	''' <summary>
	''' Receives the argument of the public Podigni overload; that overload does not copy it into
	''' bIdEkviv.
	''' </summary>
	Private pIdEkviv As String

	Private bStavki() As StArtikli
#End Region

	Public Overrides Function InternoIme() As String
		Return "EkvivArt"
	End Function

	Protected Overrides Sub KlucReset()
		bIdEkviv = ""
	End Sub

	Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
		bIdEkviv = Sifra
	End Sub

	Public Overrides Sub DrugoReset()
		' ReDim to -1 leaves a zero-length array rather than Nothing, so UBound gives -1 and the
		' save loop runs zero times.
		ReDim bStavki(-1)
		RaiseEvent DodeliOdObj()
	End Sub

	Protected Overrides Sub DodatnoRaise()
		RaiseEvent DodeliOdObj()
	End Sub

	Public Sub ForsCepnat()
		ObrabCepnat(True)
	End Sub

	''' <summary>
	''' The command gets SP_ZacuvajNisto with its parameter list cleared; the item rows are sent
	''' separately by DodatnoNov and DodatnoIzm.
	''' </summary>
	Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
		With MojCmd
			.CommandText = "SP_ZacuvajNisto"
			ParamOpst(MojCmd)
		End With
	End Sub

	Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
		With MojCmd
			.CommandText = "SP_ZacuvajNisto"
			ParamOpst(MojCmd)
		End With
	End Sub

	''' <summary>
	''' The key-scoped removal of rows happens in DodBrs, which DodatnoBrisi runs.
	''' </summary>
	Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
		With MojCmd
			.CommandText = "SP_BrisiEkvivArt"
			ParamOpst(MojCmd)
		End With
	End Sub

	Protected Sub ParamOpst(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
		MojCmd.Parameters.Clear()
	End Sub

	''' <summary>
	''' Fails with "Nedefiniran" while the object state is undefined; otherwise it fails only for an
	''' empty key, joining the resource strings nevneseno, pole and grpart in that order into the
	''' message.
	''' </summary>
	Public Overrides Function VoRed(ByRef NasaGreska As WTrgP.Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
		Dim TekPole As String
		Dim OsnGr As String = resTek.GetStrRob("nevneseno")
		Dim NazPole As String = resTek.GetStrRob("pole")
		TekPole = ""

		If eSostojba = SostDataObj.Nedefiniran Then
			NasaGreska.Poraka = "Nedefiniran"
			Return False
		End If


		If bIdEkviv = "" Then
			TekPole = resTek.GetStrRob("grpart")
		End If
		If TekPole <> "" Then
			NasaGreska.Poraka = OsnGr & NazPole & TekPole
			Return False
		End If

		Return True

	End Function


	''' <summary>
	''' No header fields are read here; all loaded data comes from PodigniDodatno.
	''' </summary>
	Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)

	End Sub


	Protected Overrides Sub PodigniDodatno(ByVal cnTek As System.Data.SqlClient.SqlConnection)
		Dim sqlRead As SqlClient.SqlDataReader
		Dim sqlCmd As New SqlClient.SqlCommand
		Dim Cnt As Integer
		Dim Raspr As Integer

		' Cnt is the index of the last filled row, so it stays -1 when the procedure returns no
		' rows.
		Cnt = -1
		Raspr = 20
		' Starts with 21 slots and grows by 100 at a time. With 25 rows, the 22nd row (Cnt 21 >
		' 20) raises Raspr to 120, and the final trim leaves exactly 25 elements.
		ReDim bStavki(Raspr)

		With sqlCmd
			.Connection = cnTek
			.CommandType = CommandType.StoredProcedure
			.CommandText = "sp_PodigniEkvivArt"
			.Parameters.Clear()
			.Parameters.Add(New System.Data.SqlClient.SqlParameter("@IdEkviv", bIdEkviv))
		End With
		sqlRead = sqlCmd.ExecuteReader


		While sqlRead.Read
			Cnt = Cnt + 1
			If Cnt > Raspr Then
				Raspr = Raspr + 100
				ReDim Preserve bStavki(Raspr)
			End If
			With bStavki(Cnt)
				' Rbr passes through Convert.ToInt16, so a value outside -32768..32767 raises
				' OverflowException before it is widened to Integer.
				.Rbr = Convert.ToInt16(sqlRead.Item("Rbr"))
				.Sifra_Art = Convert.ToString(sqlRead.Item("Sifra_Art"))
				.ImeArt = Convert.ToString(sqlRead.Item("ImeArt"))
				.Za_kolku = Convert.ToDecimal(sqlRead.Item("Za_Kolku"))
			End With
		End While
		' Without MARS, an open SqlDataReader blocks other commands on the same connection, so it
		' is closed before the method returns.
		sqlRead.Close()

		' Drops the spare slots; with Cnt = -1 this gives an empty array, not Nothing.
		ReDim Preserve bStavki(Cnt)
	End Sub


	Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
		With MojCmd
			.CommandText = "sp_PodigniEkvivArt"
			.Parameters.Clear()
			.Parameters.Add(New System.Data.SqlClient.SqlParameter("@IdEkviv", bIdEkviv))
		End With
	End Sub


	Protected Overrides Function DodatnoNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
		If DodatnoNovIzm(MojCmd) = False Then
			Return False
		End If
		Return True
	End Function


	''' <summary>
	''' Replaces the whole list. The stored rows are deleted first, and re-insertion runs only when
	''' DodBrs succeeds, so a failed delete leaves the old rows in place and returns False.
	''' </summary>
	Protected Overrides Function DodatnoIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
		If DodBrs(MojCmd) = True Then
			If DodatnoNovIzm(MojCmd) = False Then
				Return False
			End If
		Else
			Return False
		End If
		Return True
	End Function
	Protected Function DodatnoNovIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
		If CistoDodatnoNov(MojCmd) = False Then
			Return False
		End If
		Return True
	End Function

	Protected Overrides Function DodatnoBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
		If DodBrs(MojCmd) = False Then
			Return False
		End If
		Return True
	End Function

	''' <summary>
	''' Reuses one command for every row and clears its parameters each time; rows with an empty
	''' Sifra_Art are skipped, and True is returned unless ExecuteNonQuery throws.
	''' </summary>
	Private Function CistoDodatnoNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
		Dim Iter As Integer
		With MojCmd
			For Iter = 0 To UBound(bStavki)
				If bStavki(Iter).Sifra_Art <> "" Then
					.CommandText = "SP_ZacuvajEkvivArt"
					.Parameters.Clear()
					.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Idekviv", bIdEkviv))
					.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_art", bStavki(Iter).Sifra_Art))
					.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Rbr", bStavki(Iter).Rbr))
					.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Za_Kolku", bStavki(Iter).Za_kolku))
					.ExecuteNonQuery()
				End If
			Next
		End With
		Return True
	End Function

	Protected Function DodBrs(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
		Dim beseVo As Integer
		Dim Uspesno As Boolean = False
		Try
			With MojCmd
				.CommandText = "sp_BrisiEkvivArt"
				.Parameters.Clear()
				.Parameters.Add(New System.Data.SqlClient.SqlParameter("@IdEkviv", bIdEkviv))
				.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Greska", SqlDbType.Int))
				.Parameters("@Greska").Direction = ParameterDirection.ReturnValue
				.ExecuteNonQuery()
				beseVo = Convert.ToInt32(.Parameters("@Greska").Value)
				If beseVo = 0 Then
					Uspesno = True
				Else
					Uspesno = False
				End If
			End With
		Catch exc As Exception
			MsgBox("DodBrs: " & exc.Message)
		End Try
		Return Uspesno
	End Function

	Private Sub ParamKluc(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
		With MojCmd
			.Parameters.Add(New System.Data.SqlClient.SqlParameter("@IdEkviv", bIdEkviv))
		End With
	End Sub

	''' <summary>
	''' Only a non-empty key is needed; GledajBroj is ignored.
	''' </summary>
	Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
		If bIdEkviv = "" Then
			Return False
		End If
		Return True
	End Function

	''' <summary>
	''' Keeps the argument in pIdEkviv and calls the base Podigni with False, leaving bIdEkviv
	''' unchanged.
	''' </summary>
	Public Overloads Function Podigni(ByRef IdEkviv As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
		Dim Uspesno As Boolean
		pIdEkviv = IdEkviv
		Uspesno = Podigni(False, OpcPostoi, NasaGreska)
		Return Uspesno
	End Function

	''' <summary>
	''' Reloads under the current key with PostoiNepostoi; the error details in NasaGreska are not
	''' passed back.
	''' </summary>
	Private Function SebePodigni() As Boolean
		Dim NasaGreska As Greski
		Dim Uspesno As Boolean
		Uspesno = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
		Return Uspesno
	End Function

	Public Property IdEkviv() As String
		Get
			Return bIdEkviv
		End Get
		Set(ByVal Value As String)
			' Trimming happens before the check, so a blank value clears the key and skips the
			' reload, while any non-blank value starts SebePodigni at once.
			bIdEkviv = Value.Trim
			If KompletenKluc(True) Then
				SebePodigni()
			End If
		End Set
	End Property


	Public Property StavkiArt() As StArtikli()
		Get
			' Returns the internal array itself, so changing elements through it changes the
			' stored rows.
			Return bStavki
		End Get
		Set(ByVal dataValue() As StArtikli)
			Dim Iter As Integer
			Dim Cnt As Integer
			' Nothing clears the list. Otherwise each structure is copied by value into bStavki,
			' which is reallocated only when the lengths differ, so the caller's array is not
			' kept.
			If dataValue Is Nothing Then
				bStavki = Nothing
			Else
				Cnt = UBound(dataValue)
				If (bStavki Is Nothing) OrElse dataValue.Length <> bStavki.Length Then
					ReDim bStavki(Cnt)
				End If
				For Iter = 0 To Cnt
					bStavki(Iter) = dataValue(Iter)
				Next
			End If
		End Set
	End Property
End Class
