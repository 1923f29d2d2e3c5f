''' <summary>
''' Keeps one equivalence group of patterns under the key bGrupaEkviv, with an item list in which
''' each row maps a base article plus a Dezen value to a mapped article. Setting GrupaEkviv trims
''' the value and, when it is non-blank, reloads through the base class's Podigni, whose
''' PodigniDodatno step fills bStavki from sp_PodigniEkvivDezen. Saves send no header data of their
''' own, and the rows are written one by one by CistoDodatnoNov. An edit first deletes every stored
''' row for the group through DodBrs and re-inserts only after a successful delete, while a delete
''' runs only DodBrs.
''' </summary>
Public Class BazaEkvivDezen

	Inherits BazaOpstObj

#Region "Data Deklaracii"
	Event DodeliOdObj()
	Event SmenetBroj()

	''' <summary>
	''' One mapping row. Only Rbr, Sifra_Art_Osn, Dezen and Sifra_Art_Map are saved; ImeArtOsn and
	''' ImeArtMap are filled on load only.
	''' </summary>
	Public Structure StArtikli
		Public Rbr As Integer
		Public Sifra_Art_Osn As String
		Public ImeArtOsn As String
		Public Dezen As String
		Public Sifra_Art_Map As String
		Public ImeArtMap As String

	End Structure

	''' <summary>
	''' Group key; the empty string stands for no key, so KompletenKluc returns False and VoRed
	''' fails.
	''' </summary>
	Private bGrupaEkviv As String
	''' <summary>
	''' Set by the public Podigni overload in place of bGrupaEkviv.
	''' </summary>
	Private pGrupaEkviv As String

	Private bStavki() As StArtikli
#End Region

	Public Overrides Function InternoIme() As String
		Return "EkvivArt"
	End Function

	Protected Overrides Sub KlucReset()
		bGrupaEkviv = ""
	End Sub

	Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
		bGrupaEkviv = Sifra
	End Sub

	Public Overrides Sub DrugoReset()
		' Leaves an empty array rather than Nothing, so a later save loops zero times instead of
		' failing on UBound.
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
	''' Both new and edited groups send SP_ZacuvajNisto with no parameters; the mapping rows go
	''' through DodatnoNov and DodatnoIzm.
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
	''' The row delete for the group key is performed by DodBrs via DodatnoBrisi.
	''' </summary>
	Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
		With MojCmd
			.CommandText = "SP_BrisiEkvivDezen"
			ParamOpst(MojCmd)
		End With
	End Sub

	Protected Sub ParamOpst(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
		MojCmd.Parameters.Clear()
	End Sub

	''' <summary>
	''' Returns False with "Nedefiniran" while the state is undefined, then only for an empty group
	''' key, building the message from the nevneseno, pole and grpart resource strings.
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


		If bGrupaEkviv = "" Then
			TekPole = resTek.GetStrRob("grpart")
		End If
		If TekPole <> "" Then
			NasaGreska.Poraka = OsnGr & NazPole & TekPole
			Return False
		End If

		Return True

	End Function


	''' <summary>
	''' Reads nothing from the header reader; the rows are loaded in PodigniDodatno.
	''' </summary>
	Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)

	End Sub


	Protected Overrides Sub PodigniDodatno(ByVal cnTek As System.Data.SqlClient.SqlConnection)
		Dim sqlRead As SqlClient.SqlDataReader
		Dim sqlCmd As New SqlClient.SqlCommand
		Dim Cnt As Integer
		Dim Raspr As Integer

		' Cnt stays -1 when no rows come back, which the final ReDim turns into an empty array.
		Cnt = -1
		Raspr = 20
		' Starts at 21 slots and grows by 100 whenever Cnt passes the bound. For 130 rows it grows
		' to 121 slots at row 22 and to 221 slots at row 122, then trims to 130.
		ReDim bStavki(Raspr)

		With sqlCmd
			.Connection = cnTek
			.CommandType = CommandType.StoredProcedure
			.CommandText = "sp_PodigniEkvivDezen"
			.Parameters.Clear()
			.Parameters.Add(New System.Data.SqlClient.SqlParameter("@GrupaEkviv", bGrupaEkviv))
		End With
		sqlRead = sqlCmd.ExecuteReader


		While sqlRead.Read
			Cnt = Cnt + 1
			If Cnt > Raspr Then
				Raspr = Raspr + 100
				ReDim Preserve bStavki(Raspr)
			End If
			With bStavki(Cnt)
				' Rbr is converted through Int16, so values beyond the Int16 range raise
				' OverflowException here.
				.Rbr = Convert.ToInt16(sqlRead.Item("Rbr"))
				.Sifra_Art_Osn = Convert.ToString(sqlRead.Item("Sifra_Art_Osn"))
				.ImeArtOsn = Convert.ToString(sqlRead.Item("ImeArtOsn"))
				.Dezen = Convert.ToString(sqlRead.Item("Dezen"))
				.Sifra_Art_Map = Convert.ToString(sqlRead.Item("Sifra_Art_Map"))
				.ImeArtMap = Convert.ToString(sqlRead.Item("ImeArtMap"))
			End With
		End While
		' The reader must be closed before the connection can run another command without MARS.
		sqlRead.Close()

		ReDim Preserve bStavki(Cnt)
	End Sub


	Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
		With MojCmd
			.CommandText = "sp_PodigniEkvivDezen"
			.Parameters.Clear()
			.Parameters.Add(New System.Data.SqlClient.SqlParameter("@GrupaEkviv", bGrupaEkviv))
		End With
	End Sub
	Protected Overrides Function DodatnoNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
		If DodatnoNovIzm(MojCmd) = False Then
			Return False
		End If
		Return True
	End Function


	''' <summary>
	''' An edit deletes all stored rows for the group and re-inserts the current list only if DodBrs
	''' returned True; otherwise it returns False and nothing is inserted.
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
	''' Sends one SP_ZacuvajEkvivDezen call per row through the same command, clearing the
	''' parameters each time; rows whose Sifra_Art_Osn is empty are skipped, and an exception from
	''' ExecuteNonQuery propagates to the caller.
	''' </summary>
	Private Function CistoDodatnoNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
		Dim Iter As Integer
		With MojCmd
			For Iter = 0 To UBound(bStavki)
				If bStavki(Iter).Sifra_Art_Osn <> "" Then
					.CommandText = "SP_ZacuvajEkvivDezen"
					.Parameters.Clear()
					.Parameters.Add(New System.Data.SqlClient.SqlParameter("@GrupaEkviv", bGrupaEkviv))
					.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_art_Osn", bStavki(Iter).Sifra_Art_Osn))
					.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Rbr", bStavki(Iter).Rbr))
					.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Dezen", bStavki(Iter).Dezen))
					.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_art_Map", bStavki(Iter).Sifra_Art_Map))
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
				.CommandText = "sp_BrisiEkvivDezen"
				.Parameters.Clear()
				.Parameters.Add(New System.Data.SqlClient.SqlParameter("@GrupaEkviv", bGrupaEkviv))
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
			.Parameters.Add(New System.Data.SqlClient.SqlParameter("@GrupaEkviv", bGrupaEkviv))
		End With
	End Sub

	''' <summary>
	''' Checks only that the key is non-empty; GledajBroj is not used.
	''' </summary>
	Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
		If bGrupaEkviv = "" Then
			Return False
		End If
		Return True
	End Function

	''' <summary>
	''' Stores the argument in pGrupaEkviv, then runs the base Podigni with False; bGrupaEkviv
	''' itself is not changed.
	''' </summary>
	Public Overloads Function Podigni(ByRef GrupaEkviv As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
		Dim Uspesno As Boolean
		pGrupaEkviv = GrupaEkviv
		Uspesno = Podigni(False, OpcPostoi, NasaGreska)
		Return Uspesno
	End Function

	''' <summary>
	''' Reloads under the current key; any error text in NasaGreska stays local.
	''' </summary>
	Private Function SebePodigni() As Boolean
		Dim NasaGreska As Greski
		Dim Uspesno As Boolean
		Uspesno = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
		Return Uspesno
	End Function

	Public Property GrupaEkviv() As String
		Get
			Return bGrupaEkviv
		End Get
		Set(ByVal Value As String)
			' The value is trimmed first, so "  " clears the key without reloading, while any
			' non-blank group starts SebePodigni immediately.
			bGrupaEkviv = Value.Trim
			If KompletenKluc(True) Then
				SebePodigni()
			End If
		End Set
	End Property


	Public Property StavkiArt() As StArtikli()
		Get
			' Hands out the internal array, so element edits by the caller change the stored rows
			' directly.
			Return bStavki
		End Get
		Set(ByVal dataValue() As StArtikli)
			Dim Iter As Integer
			Dim Cnt As Integer
			' Nothing clears the list. Otherwise the rows are copied by value, and bStavki is
			' reallocated only when the lengths differ; an empty input gives UBound -1 and copies
			' nothing.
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
