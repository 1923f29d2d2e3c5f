' Keeps a price list of (KM, Cena) rows for one vehicle-type code. The header-level save, update,
' delete and load commands point at "…Nisto" procedures with no parameters, so the real work
' happens in the Dodatno hooks. PodigniDodatno reads every row for the code into bStavki.
' DodatnoNov inserts each row, DodatnoIzm runs DodBrs and then reinserts every row, and
' DodatnoBrisi runs only DodBrs. Setting Sifra_VidVoz to a non-empty code starts a self-load
' through SebePodigni.
Option Strict On
Option Explicit On 
Imports system.data
Imports system.data.SqlClient

Public Class BazaCenVidVoz	'++
	Inherits BazaOpstObj

	'PRIVATNI PROMENLIVI

	Private bSifVidVoz As String
	Private pSifVidVoz As String
	Private bKojCen As String 'DA IMA ENUMERACIJA ZA ZNACENJE NA POLETO, KOJA OD CENITE
	'NE E POTREBNA, ODNOSNO SE BUNKERCI
	Public Event SmenetBroj()
	Public Event DodeliOdObj()

	''' <summary>
	''' Holds the rows. An upper bound of -1 means no rows, which is the state after DrugoReset or
	''' after loading a code that has none.
	''' </summary>
	Private bStavki() As StCenovnik

	'OBJEKT ZA PODIGNUVANJE NA SAMO EDEN OBJEK CENOVNIK SO SO%ANO
	Structure StCenovnik
		Dim KM As Integer
		Dim Cena As Decimal
	End Structure

	Public Overrides Function InternoIme() As String
		InternoIme = "CenVidVozila"
	End Function
	Protected Overrides Sub KlucReset()
		bSifVidVoz = ""
	End Sub
	''' <summary>
	''' Does nothing; the key enters only through the Sifra_VidVoz setter.
	''' </summary>
	Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
	End Sub

	Public Overrides Sub DrugoReset()
		' ReDim to -1 gives a zero-length array rather than Nothing, so UBound returns -1 and the
		' insert loop runs zero times.
		ReDim bStavki(-1)
		RaiseEvent DodeliOdObj()
	End Sub

	'OD TUKA ZAPOCNUVA RABOTA NA SITE SUB-ROUTINI  
	' KOI PRIPAGAAT NA SITE IMPLEMENTACII NA A B S T R A K T E N 

	Protected Overrides Sub DodatnoRaise()
		RaiseEvent DodeliOdObj()
	End Sub
	''' <summary>
	''' Needed because the StavkiCen getter returns the live array. Edits made to its elements in
	''' place never pass through a setter, so they can be marked as changes only by calling this.
	''' </summary>
	Public Sub ForsCepnat()
		ObrabCepnat(True)
	End Sub

	Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
		With MojCmd
			.CommandText = "SP_ZacuvajNisto"
			ParamOpst(MojCmd)
		End With
	End Sub
	Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
		With MojCmd
			.CommandText = "SP_ZacuvajNisto"
			ParamOpst(MojCmd)
		End With
	End Sub
	Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
		With MojCmd
			.CommandText = "SP_ZacuvajNisto"
			ParamOpst(MojCmd)
		End With
	End Sub
	''' <summary>
	''' Only clears the parameters, so the header-level procedures run with no arguments.
	''' </summary>
	Protected Sub ParamOpst(ByVal MojCmd As SqlCommand)
		With MojCmd
			.Parameters.Clear()
		End With
	End Sub
	Public Overrides Function VoRed(ByRef NasaGreska As WTrgP.Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
		Dim Nov, Poraka, NevPole As String

		Poraka = modPrv.resTek.GetStrRob("nevneseno")
		NevPole = modPrv.resTek.GetStrRob("pole")
		Nov = ""
		If eSostojba = SostDataObj.Nedefiniran Then
			NasaGreska.Poraka = "Nedefiniran"
			Return False
		End If
		' The code is the only required field. The messages come from GetStrRob instead of
		' GetString.
		If bSifVidVoz = "" Then Nov = modPrv.resTek.GetStrRob("m-oe")
		If Nov = "" Then
		Else
			NasaGreska.Poraka = Poraka & NevPole & Nov
			Return False
		End If
		Return True
	End Function
	Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)


		'IMPLEMENTIRA AKO SE KORISTI KAKO RAMNORANGIRAN OBJEKT
	End Sub

	''' <summary>
	''' Starts with 21 slots (0..20), adds 100 whenever the index passes the bound, and trims to the
	''' rows read at the end. Example: with 25 rows, the 22nd row gives i = 21 &gt; 20, so the bound
	''' grows to 120; the final i = 24 trims the array to 25 elements. With no rows, the array ends
	''' with a bound of -1.
	''' </summary>
	Protected Overrides Sub PodigniDodatno(ByVal cnTek As System.Data.SqlClient.SqlConnection)
		Dim cmdPom As New SqlCommand
		Dim i, dolniz As Integer
		i = -1
		dolniz = 20
		ReDim bStavki(dolniz)
		With cmdPom
			.Connection = cnTek
			.CommandType = CommandType.StoredProcedure
			.CommandText = "sp_PodigniCenVidVozila"
			.Parameters.Clear()
			.Parameters.Add(New SqlParameter("@Sifra_Vid_Voz", bSifVidVoz))
		End With
		Dim ddrPom As SqlDataReader
		ddrPom = cmdPom.ExecuteReader()
		Dim L As Integer
		While ddrPom.Read
			i += 1
			If i > dolniz Then
				dolniz = dolniz + 100
				ReDim Preserve bStavki(dolniz)
			End If
			L = i
			bStavki(L).KM = Konv.ObjVoInt(ddrPom("KM"))
			' Cena goes through Convert.ToDecimal, so a NULL price raises an exception here.
			bStavki(L).Cena = Convert.ToDecimal(ddrPom("Cena"))
		End While
		ddrPom.Close()
		ReDim Preserve bStavki(i)

	End Sub

	Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)
		With MojCmd
			.CommandText = "sp_PodigniNisto"
			.Parameters.Clear()
		End With

	End Sub

	'PODRSKA ZA VKUCUVANJE VO TABELITE, KOGA NE SE SAVETUVA
	'NA BAZATA NA TABELATA ZA NAGLAVJE
	Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
		' A new record needs only the row inserts, without the delete step that DodatnoIzm runs
		' first.
		Return Me.DodatnoNovIzm(MojCmd)

	End Function
	Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean
		' If DodBrs reports failure, no rows are inserted and False is returned.
		If DodBrs(MojCmd) = True Then
			If DodatnoNovIzm(MojCmd) = False Then
				Return False
			End If
		Else
			Return False
		End If
		Return True

	End Function
	Protected Function DodatnoNovIzm(ByVal MojCmd As SqlCommand) As Boolean
		Return CistoDodatnoNov(MojCmd)
	End Function

	Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean
		If DodBrs(MojCmd) = False Then
			Return False
		End If
		Return True
	End Function
	''' <summary>
	''' Sends one call per row on the same command, resetting the parameters each time. An empty
	''' array makes no calls. There is no Try, so a failing insert propagates to the caller.
	''' </summary>
	Private Function CistoDodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
		Dim i As Integer
		With MojCmd
			For i = 0 To UBound(bStavki)

				.CommandText = "SP_ZacuvajCenVidVozila"
				.Parameters.Clear()
				.Parameters.Add(New SqlParameter("@Sifra_Vid_Voz", bSifVidVoz))
				.Parameters.Add(New SqlParameter("@Cena", bStavki(i).Cena))
				.Parameters.Add(New SqlParameter("@KM", bStavki(i).KM))
				.ExecuteNonQuery()
			Next i
		End With
		Return True
	End Function

	'MALCE KOMPLICIRANO OD OBICEN BRISI
	'KOGA SE BRISAT STAVKI KOI TREBA DA SE KORISTAT
	'KAKO STORNO. TUKA NE BRISAT CENI. TUKA GI OTSTRANUVAAT 
	'CENITE - t.e. GO STAVAAT NEVAZE６KI_OD
	Protected Function DodBrs(ByVal MojCmd As SqlCommand) As Boolean
		Dim i As Integer
		Dim pGreska As Boolean = False
		Try
			With MojCmd
				.CommandText = "sp_BrisiCenVidVozila"
				'Ja podesuvam komandata za prebaruvanje
				.Parameters.Clear()
				.Parameters.Add(New SqlParameter("@Sifra_Vid_Voz", bSifVidVoz))
				' This parameter is not an input: with ReturnValue direction it receives the
				' procedure's RETURN value. A value of 0 gives True below; any other value, or an
				' exception, gives False.
				.Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
				.Parameters("@Greska").Direction = ParameterDirection.ReturnValue
				.ExecuteNonQuery()
				i = Convert.ToInt32(.Parameters("@Greska").Value)
				If i = 0 Then
					pGreska = True
				Else
					pGreska = False
				End If
			End With
		Catch ex As Exception
			MsgBox("DodBrs: " & ex.Message)

		End Try
		Return pGreska

	End Function
	''' <summary>
	''' The key is complete as soon as the code is non-empty.
	''' </summary>
	Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
		If bSifVidVoz = "" Then Return False
		Return True
	End Function
	Public Overloads Function Podigni(ByRef wSifra_Oe As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As WTrgP.Greski) As Boolean
    End Function
    Private Function SebePodigni() As Boolean
		Dim NasaGreska As Greski
        Return Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
	End Function
	Public Property Sifra_VidVoz() As String
		Get
			Return bSifVidVoz
		End Get
		Set(ByVal Value As String)
			' Value.Trim raises an exception for Nothing. Setting an empty code does not reload,
			' and it keeps the old rows.
			bSifVidVoz = Value.Trim
			If KompletenKluc(True) Then
				SebePodigni()
			End If
		End Set
	End Property


	''' <summary>
	''' The setter copies the elements into bStavki and reallocates only when the length differs;
	''' assigning Nothing clears the field. Example: with 3 stored rows, assigning 5 rows ReDims to
	''' bound 4 and copies all 5. The setter never calls ObrabCepnat.
	''' </summary>
	Public Property StavkiCen() As StCenovnik()
		Get
			Return bStavki
		End Get
		Set(ByVal Value As StCenovnik())
			If Value Is Nothing Then
				bStavki = Nothing
			Else
				Dim g As Integer = UBound(Value), i As Integer
				If bStavki Is Nothing OrElse Value.Length <> bStavki.Length Then
					ReDim bStavki(g)
				End If
				For i = 0 To g
					bStavki(i) = Value(i)
				Next
			End If
		End Set
	End Property
End Class
