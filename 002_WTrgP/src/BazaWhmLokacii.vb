''' <summary>
''' Holds the warehouse locations registered under one Sifra_OE and loads them into bStavki from
''' sp_PodigniWhmLokaciiZaOrged. Setting Sifra_Oe trims it and, when it is non-empty, calls
''' Podigni(True, ...); PodigniDodatno then reads every returned row. The save and delete overrides
''' write nothing: the header commands name SP_ZacuvajNisto and the Dodatno methods just return
''' True. Within this class, location rows are written only by the shared AzStavka, which deletes,
''' updates or inserts one location on the connection cn. The DodeliOdObj event is raised by
''' DrugoReset and DodatnoRaise.
''' </summary>
Public Class BazaWhmLokacii
	Inherits BazaOpstObj

	' **************************** Promeni kaj dijalog
	Public Event DodeliOdObj()
	Dim bSifra_OE As String
	''' <summary>
	''' Items read for the current Sifra_OE, each with LokacID, SolsalixId, LokacIme and LokacBarKod
	''' set by PodigniDodatno.
	''' </summary>
	Dim bStavki() As Lokacii

	Public Overloads Overrides Function InternoIme() As String
		Return ("WhmLokacija")
	End Function

	Protected Overloads Overrides Sub KlucReset()
		bSifra_OE = ""
	End Sub
	Protected Overloads Overrides Sub SmestiKluc(ByVal Sifra As String)
		bSifra_OE = Sifra
	End Sub
	Public Overloads Overrides Sub DrugoReset()
		' Leaves an empty array with UBound -1, so a reset object exposes no items rather than
		' Nothing.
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
			' Delete also points at SP_ZacuvajNisto, so removing this object sends no location
			' deletes; rows are removed only through AzStavka.
			.CommandText = "SP_ZacuvajNisto"
		End With
	End Sub

	Public Overloads Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
		Dim rPorakaHead As String = resTek.GetStrRob("nevneseno")
		Dim rPorakaVo As String = resTek.GetStrRob("pole")
		Dim sgreska As String = ""

		If eSostojba = SostDataObj.Nedefiniran Then NasaGreska.Poraka = "Nedefiniran" : Return False
		' Only Sifra_OE is checked. The message joins the two header resources with the field
		' resource.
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
			' Reads only the code. Errors go to a message box and are not rethrown.
			If DaliSifra Then
				bSifra_OE = Convert.ToString(sqlRead("Sifra_Oe"))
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
		' Uses the same growth scheme: 21 slots first, then 100 more each time a row index passes
		' MaxInd. After the loop the array is cut to i + 1 items, and it is empty when no rows
		' come back.
		ReDim bStavki(MaxInd)
		With MojCmd
			.Connection = cnTek
			.CommandType = CommandType.StoredProcedure
			.CommandText = "sp_PodigniWhmLokaciiZaOrged"
			.Parameters.Clear()
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", bSifra_OE))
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
				.SolsalixId = Konv.ObjVoStr(rsPodredMat("Solsalix_ID"))
				.LokacIme = Konv.ObjVoStr(rsPodredMat("Lokac_Ime"))
				.LokacBarKod = Konv.ObjVoStr(rsPodredMat("Lokac_Barkod"))

			End With

		Loop

		rsPodredMat.Close()
		ReDim Preserve bStavki(i)

	End Sub
	Protected Overloads Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)

		With MojCmd
			.CommandText = "sp_PodigniWhmLokaciiZaOrged"
			.Parameters.Clear()
			' With SebePodigni the current field is sent; otherwise the pSifra_OE stored by the
			' public Podigni overload is sent.
			If SebePodigni Then
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", bSifra_OE))
			Else
				ParamKluc_OdParam(MojCmd)
			End If

		End With

	End Sub
	Protected Overloads Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
		' No rows are written on insert, update or delete; location rows change only through
		' AzStavka.
		Return True
	End Function
	Protected Overloads Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
		Return True
	End Function
	Protected Overloads Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
		Return True
	End Function

	Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", bSifra_OE))
		End With
	End Sub
	Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", pSifra_OE))
		End With
	End Sub
	''' <summary>
	''' True as soon as Sifra_OE is non-empty, since it is the only key part here.
	''' </summary>
	Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
		'vo InicCelosnoPolinjase voopsto ne ja zese ovaa funk. ? ne se
		'ako ima nekoe cepkana vrednost: inaku vo DrugoReset se poveruva/se izvikuva
		'se smeta deka ima kluc, ... toa ovde e za lookup preku tipka, no vo ProcitajitPronajdi ?
		'mora posebno tretiranje (za moja kluc da se properti i ova da e = false)
		'ova e za BazaEvid
		If bSifra_OE = "" Then Return False Else Return True
	End Function

	Private pSifra_OE As String

	Public Overloads Function Podigni(ByRef Sifra_Oe As String, ByVal OpcPostoi As WTrgP.PodigniOpcii, ByRef NasaGreska As WTrgP.Greski) As Boolean
		' Stored for ParamKluc_OdParam before Podigni runs with False.
		pSifra_OE = Sifra_Oe
		Podigni = Podigni(False, OpcPostoi, NasaGreska)
	End Function
	Private Function SebePodigni() As Boolean
		Dim NasaGreska As Greski
		SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
	End Function

	' ////////////////////////////////////////////////////////	PROPERTI
	Public Property Sifra_Oe() As String
		Get
			Return bSifra_OE
		End Get
		Set(ByVal Value As String)
			' Value must not be Nothing. A non-empty trimmed code reloads immediately.
			bSifra_OE = Value.Trim
			If KompletenKluc(True) Then SebePodigni()
		End Set
	End Property
	Public ReadOnly Property StavkiLokac() As Lokacii()
		Get
			' Returns the internal array itself, so a caller can still change items in place even
			' though the property is read-only.
			Return bStavki
		End Get
	End Property

#Region " Funkcii Stavki Static"
	' PREKU PREDNARACKA STAVKA - ova se koristi vo Ui - PredNar.vb
	Public Shared Function AzStavka(ByVal wSifOe As String, ByVal wSolsalixId As String, ByVal wLokacID As String, ByVal _
		wLokacIme As String, ByVal wLokacBarKod As String, ByVal wStLokacId As String) As Boolean
		' Both IDs are trimmed before the Try, so a Nothing ID throws out of the method instead of
		' reaching the handler. The other strings are passed unchanged.
		wLokacID = wLokacID.Trim
		wStLokacId = wStLokacId.Trim

		Try
			Dim MojCmd1 As New SqlClient.SqlCommand
			Dim rsPostoi As SqlClient.SqlDataReader
			Dim Postoi As Boolean = False

			With MojCmd1
				.Connection = cn
				.CommandType = CommandType.StoredProcedure

				If wLokacID <> "" Then

					' A changed ID first deletes the row under the old ID: old "A1" and new "A2"
					' deletes A1, then checks A2. An empty old ID counts as a new entry, and
					' nothing is deleted.
					If wStLokacId <> wLokacID And wStLokacId <> "" Then
						' vo slucaj da se smeni ID-to na lokacija
						.CommandText = "sp_BrisiWhmLokacija"
						.Parameters.Clear()
						.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", wSifOe))
						.Parameters.Add(New SqlClient.SqlParameter("@Lokac_ID", wStLokacId))
						.ExecuteNonQuery()
					End If


					.CommandText = "sp_PodigniWhmLokacija"
					.Parameters.Clear()
					.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", wSifOe))
					.Parameters.Add(New SqlClient.SqlParameter("@Lokac_ID", wLokacID))


					' A location exists when the reader returns a row. The reader is closed before
					' the next ExecuteNonQuery because the same command and connection are reused.
					rsPostoi = .ExecuteReader
					If rsPostoi.Read Then
						Postoi = True
					End If
					rsPostoi.Close()

					If Postoi Then
						' An existing row is updated, otherwise one is inserted, with the same
						' five parameters either way.
						.CommandText = "sp_IzmeniWhmLokacijaSta"
					Else
						.CommandText = "sp_ZacuvajWhmLokacijaSta"
					End If

					.Parameters.Clear()
					.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", wSifOe))
					.Parameters.Add(New SqlClient.SqlParameter("@Solsalix_Id", wSolsalixId))
					.Parameters.Add(New SqlClient.SqlParameter("@Lokac_ID", wLokacID))
					.Parameters.Add(New SqlClient.SqlParameter("@Lokac_Ime", wLokacIme))
					.Parameters.Add(New SqlClient.SqlParameter("@Lokac_BarKod", wLokacBarKod))
					.ExecuteNonQuery()
				Else
					' vo slucaj da se namesti prazen ID-to na lokacija
					If wStLokacId <> "" Then
						' vo slucaj da se smeni ID-to na lokacija
						.CommandText = "sp_BrisiWhmLokacija"
						' Clearing the ID removes the old row (old "A1", new "" deletes A1). With
						' both IDs empty nothing runs, and the function still returns True.
						.Parameters.Clear()
						.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", wSifOe))
						.Parameters.Add(New SqlClient.SqlParameter("@Lokac_ID", wStLokacId))
						.ExecuteNonQuery()
					End If
				End If
			End With
		Catch ex As Exception
			' Any database error is shown to the user and reported as False. A delete of the old
			' ID that has already run stays in effect.
			MessageBox.Show(ex.Message)
			Return False
		End Try
		Return True
	End Function

#End Region

End Class
