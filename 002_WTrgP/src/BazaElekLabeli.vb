Public Class BazaElekLabeli
	Inherits BazaOpstObj

#Region "Data deklaracii"
	Event DodeliOdObj()
	Private bSifOE As String
	Private bSifArt As String
	''' <summary>
	''' Label identifier; KlucReset clears it together with the key, while DrugoReset resets only
	''' bBrAntena.
	''' </summary>
	Private bIDLabela As String

	Private bBrAntena As Int32
#End Region

	Public Overrides Function InternoIme() As String
		Return "ElekLabeli"
	End Function

	Protected Overrides Sub KlucReset()
		bSifOE = ""
		bSifArt = ""
		bIDLabela = ""
	End Sub

	''' <summary>
	''' The key has two parts, so a single code cannot be placed here and the fields are left as
	''' they are.
	''' </summary>
	Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
	End Sub

	Public Overrides Sub DrugoReset()
		bBrAntena = 0
		RaiseEvent DodeliOdObj()
	End Sub

	Protected Overrides Sub DodatnoRaise()
		RaiseEvent DodeliOdObj()
	End Sub

	Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
		With MojCmd
			.CommandText = "sp_ZacuvajElekLabeli"
			' ParamKluc clears the parameter list before adding the key, so it must run before
			' ParamOpst, or @IDLabela would be wiped.
			ParamKluc(MojCmd)
			ParamOpst(MojCmd)
		End With
	End Sub

	Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
		With MojCmd
			.CommandText = "sp_IzmeniElekLabeli"
			ParamKluc(MojCmd)
			ParamOpst(MojCmd)
		End With
	End Sub

	Private Sub ParamOpst(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
		With MojCmd
			.Parameters.Add(New System.Data.SqlClient.SqlParameter("@IDLabela", bIDLabela))
		End With
	End Sub

	Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
		With MojCmd
			.CommandText = "sp_BrisiElekLabeli"
			ParamKluc(MojCmd)
		End With
	End Sub

	Public Overrides Function VoRed(ByRef NasaGreska As WTrgP.Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
		Dim TekPole As String
		Dim OsnGr As String = resTek.GetStrRob("nevneseno")
		Dim NazPole As String = resTek.GetStrRob("pole")
		TekPole = ""

		If eSostojba = SostDataObj.Nedefiniran Then
			NasaGreska.Poraka = "Nedefiniran"
			Return False
		End If


		' Only the first missing part is reported: an empty bSifOE hides an empty bSifArt.
		If bSifOE = "" Then
			TekPole = resTek.GetStrRob("h-ime-pz")
		ElseIf bSifArt = "" Then
			TekPole = resTek.GetStrRob("h-sifr-pz")
		End If
		If TekPole <> "" Then
			NasaGreska.Poraka = OsnGr & NazPole & TekPole
			Return False
		End If

		Return True
	End Function

	Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
		Try
			' DaliSifra has no effect; if reading AdrTaggy fails, the error is shown in a message
			' box and bIDLabela keeps its previous value.
			If DaliSifra Then
			End If
			bIDLabela = ObjVoStr(sqlRead.Item("AdrTaggy"))
		Catch ex As Exception
			MsgBox(ex.Message + ex.Source + ex.GetBaseException.ToString)
		End Try

	End Sub

	Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
		With MojCmd
			.CommandText = "sp_PodigniAdrTaggy"
			ParamKluc(MojCmd)
		End With
	End Sub

	Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
		If (bSifOE = "") OrElse (bSifArt = "") Then
			Return False
		End If
		Return True
	End Function

	Public Function SebePodigni() As Boolean
		Dim NasaGreska As Greski
		Dim Uspesno As Boolean
		Uspesno = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
		' Raised after every load attempt, whether or not it succeeded.
		RaiseEvent DodeliOdObj()
		Return Uspesno
	End Function
	Private Sub ParamKluc(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
		With MojCmd
			.Parameters.Clear()
			.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_OE", bSifOE))
			.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_art", bSifArt))
		End With
	End Sub

	Public Property SifOE() As String
		Get
			Return bSifOE
		End Get
		Set(ByVal Value As String)
			' The codes are not trimmed, and each setter reloads once both parts are non-empty, so
			' assigning the second part triggers the load.
			bSifOE = Value
			If KompletenKluc(False) Then
				SebePodigni()
			End If
		End Set
	End Property

	Public Property SifArt() As String
		Get
			Return bSifArt
		End Get
		Set(ByVal Value As String)
			bSifArt = Value
			If KompletenKluc(False) Then
				SebePodigni()
			End If
		End Set
	End Property

	Public Property IDLabela() As String
		Get
			Return bIDLabela
		End Get
		Set(ByVal Value As String)
			bIDLabela = Value
			' Every assignment marks the object through ObrabCepnat(True), even an unchanged
			' value; BrAntena does so only when the number actually changes.
			ObrabCepnat(True)
		End Set
	End Property

	Public Property BrAntena() As Int32
		Get
			Return bBrAntena
		End Get
		Set(ByVal Value As Int32)
			Dim PomBroj As Int32
			PomBroj = Value
			If PomBroj <> bBrAntena Then
				bBrAntena = PomBroj
				ObrabCepnat(True)
			End If
		End Set
	End Property
End Class
