' Keeps one distribution record, identified by the code in bSifRsp, together with its list of
' StavkiCeni rows (division code, name, percentage). The base-class main save and delete steps
' point at the parameterless SP_ZacuvajNisto, so the data is really written by the Dodatno
' overrides. Those delete every row for the key and then insert each non-blank row again. Loading
' runs sp_PodigniFiRaspredelba through a reader and rebuilds the row array in SmestiCeni.
' Assigning Sif_FiRsp triggers that reload whenever the key is non-empty.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Public Class BazaFiRaspr
	Inherits BazaOpstObj
	'Sopstveni nastani
	Public Event DodeliOdObj()
	
	'Sopstveni svojstva
	Private bSifRsp As String
	
	'Vo OpstObj ima ponatamu varijablite
	Private bRaspredelbi() As StavkiCeni 'Mat. Cenovnik   *****************************!
	
	''' <summary>
	''' Holds the key passed to the public Podigni overload, kept apart from bSifRsp. ParamPodigni
	''' reads it only when SebePodigni is False.
	''' </summary>
	Private pSifRsp As String 'Sifra_Oe za Podigni
	
	'Napolni go internoto ime
	Public Overrides Function InternoIme() As String
		InternoIme = "FiRaspredelba"
	End Function
	
	'Na klucot mu dava vrednost (default)
	Protected Overrides Sub KlucReset()
		bSifRsp = ""
	End Sub
	
	Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
		bSifRsp = Sifra
	End Sub
	
	''' <summary>
	''' Clears the row list, so a reset record has Stavki equal to Nothing. It also raises
	''' DodeliOdObj so listeners can refresh.
	''' </summary>
	Public Overrides Sub DrugoReset()
		bRaspredelbi = Nothing
		RaiseEvent DodeliOdObj()
	End Sub
	Protected Overrides Sub DodatnoRaise()
		RaiseEvent DodeliOdObj()
	End Sub
	
	Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
		Dim I As Integer
		Dim ZaOdzemi As Decimal = 0
		
		If Not bRaspredelbi Is Nothing Then
			With MojCmd
				.CommandType = CommandType.StoredProcedure
				For I = 0 To UBound(bRaspredelbi)
					If bRaspredelbi(I).Sifra <> "" Then
						.CommandText = "sp_ZacuvajFiRaspredelba"
						ParamZaednicki(MojCmd)
						.Parameters.Add(New SqlParameter("@Sifra_Div", bRaspredelbi(I).Sifra))
						.Parameters.Add(New SqlParameter("@Procent", bRaspredelbi(I).Proc_Marza))
						
						.ExecuteNonQuery()
					End If
				Next 
			End With
		End If
		Return True
	End Function
	
	''' <summary>
	''' The order matters here: deleting first and then inserting replaces the stored rows with the
	''' current array. The reverse order would remove the rows just written.
	''' </summary>
	Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean
		DodatnoBrisi(MojCmd)
		DodatnoNov(MojCmd)
		Return True
	End Function
	
	''' <summary>
	''' Removes every stored row for bSifRsp in a single call.
	''' </summary>
	Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean
		With MojCmd
			.CommandType = CommandType.StoredProcedure
			.CommandText = "sp_BrisiFiRaspredelba"
			ParamZaednicki(MojCmd)
			.ExecuteNonQuery()
		End With
		Return True
	End Function
	
	''' <summary>
	''' Uses its own command on the caller's connection, keyed by the current bSifRsp. The reader is
	''' closed after SmestiCeni so the connection can run later commands.
	''' </summary>
	Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlConnection)
		Dim MojCmd As New SqlCommand
		Dim sqlReadBark As SqlDataReader
		With MojCmd
			.Connection = cnTek
			.CommandType = CommandType.StoredProcedure
			.CommandText = "sp_PodigniFiRaspredelba"
			.Parameters.Clear()
			.Parameters.Add(New SqlParameter("@Sifra_FiRsp", bSifRsp))
		End With
		
		sqlReadBark = MojCmd.ExecuteReader()
		SmestiCeni(sqlReadBark)
		sqlReadBark.Close()
	End Sub
	
	Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)
		With MojCmd
			.CommandText = "sp_PodigniFiRaspredelba"
			If SebePodigni Then
				ParamZaednicki(MojCmd)
			Else
				.Parameters.Clear()
				.Parameters.Add(New SqlParameter("@Sifra_FiRsp", pSifRsp))
			End If
		End With
	End Sub
	
	Private Sub ParamZaednicki(ByVal MojCmd As SqlCommand)
		With MojCmd
			.Parameters.Clear()
			.Parameters.Add(New SqlParameter("@Sifra_FiRsp", bSifRsp))
		End With
	End Sub
	
	''' <summary>
	''' The main save step has no parameters and only names SP_ZacuvajNisto. The rows themselves are
	''' written by DodatnoNov and DodatnoIzm.
	''' </summary>
	Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
		With MojCmd
			.CommandText = "SP_ZacuvajNisto"
			.Parameters.Clear()
		End With
	End Sub
	
	Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
		With MojCmd
			.CommandText = "SP_ZacuvajNisto"
			.Parameters.Clear()
		End With
	End Sub
	
	Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
		With MojCmd
			.CommandType = CommandType.StoredProcedure
			.CommandText = "SP_ZacuvajNisto"
			.Parameters.Clear()
		End With
	End Sub
	
	'Sopstvena
	Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
		' Stops at the first failure and leaves the message in NasaGreska.Poraka. It checks, in
		' order, an undefined state, an empty key, and then any row with a negative percentage.
		Dim NeTreba As String = resTek.GetStrRob("nevneseno")
		Dim Pole As String = resTek.GetStrRob("pole")
		Dim FaliDolzina As String
		Dim I As Integer
		
		FaliDolzina = ""
		If eSostojba = SostDataObj.Nedefiniran Then
			NasaGreska.Poraka = "Nedefiniran"
			Return False
		End If
		
		If bSifRsp = "" Then
			NasaGreska.Poraka = resTek.GetStrRob("neokpole") & " " & resTek.GetStrRob("p-gr_orged")
			Return False
		End If
		
		If FaliDolzina <> "" Then
			NasaGreska.Poraka = NeTreba & Pole & FaliDolzina
			Return False
		End If
		
		' Every row is checked, including rows with a blank code. Zero is allowed. For example,
		' percentages 5 and -1 fail on the second row.
		If Not bRaspredelbi Is Nothing Then
			For I = 0 To UBound(bRaspredelbi)
				If bRaspredelbi(I).Proc_Marza < 0 Then
					NasaGreska.Poraka = resTek.GetStrRob("m-cena") & " " & resTek.GetStrRob("nenegat")
					Return False
				End If
			Next 
		End If
		
		Return True
	End Function
	
	Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
		If bSifRsp = "" Then Return False
		Return True
	End Function
	''' <summary>
	''' Stores the requested key and loads through the base with SebePodigni False, so ParamPodigni
	''' uses pSifRsp rather than the current key.
	''' </summary>
	Public Overloads Function Podigni(ByVal Sif_FiRsp As String, ByVal DrNepotrebno As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
		pSifRsp = Sif_FiRsp
		Podigni = MyBase.Podigni(False, OpcPostoi, NasaGreska)
	End Function
	Private Function SebePodigni() As Boolean
		Dim NasaGreska As Greski
		SebePodigni = MyBase.Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
	End Function
	
	''' <summary>
	''' Only the key column is read here, trimmed. The rows come from PodigniDodatno. A read error
	''' is shown in a message box instead of being raised.
	''' </summary>
	Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
		Try
			If DaliSifra Then
				bSifRsp = Convert.ToString(sqlRead("Sifra_FiRsp")).Trim
			End If
			
		Catch Exc As System.Exception
			MsgBox(Exc.Message & Exc.Source & Exc.GetBaseException.ToString)
		End Try
	End Sub
	
	''' <summary>
	''' Starts with slots 0 to 100 and adds 50 more each time the index passes the bound, then trims
	''' to the rows actually read. For example, 130 rows grow the array to 0 to 150 at row 102, and
	''' it ends as 0 to 129. With no rows the array becomes Nothing.
	''' </summary>
	Private Sub SmestiCeni(ByVal sqlReadbark As SqlDataReader)
		Dim I As Integer = -1
		Dim Dolz As Integer = 100
		
		ReDim bRaspredelbi(Dolz)
		Do While sqlReadbark.Read
			I = I + 1
			If I > Dolz Then
				Dolz = Dolz + 50
				ReDim Preserve bRaspredelbi(Dolz)
			End If
			
			bRaspredelbi(I).Sifra = Convert.ToString(sqlReadbark("Sifra_Div"))
			bRaspredelbi(I).Ime = Convert.ToString(sqlReadbark("ImeDiv"))
			bRaspredelbi(I).Proc_Marza = Konv.ObjVoDec(sqlReadbark("Procent"))
		Loop 
		If I < 0 Then
			bRaspredelbi = Nothing
		Else
			ReDim Preserve bRaspredelbi(I)
		End If
	End Sub
	
	''' <summary>
	''' Setting a non-empty code reloads the record and its rows by that code.
	''' </summary>
	Public Property Sif_FiRsp() As String
		Get
			Sif_FiRsp = bSifRsp
		End Get
		Set(ByVal Value As String)
			bSifRsp = Value
			If KompletenKluc(True) Then
				Call SebePodigni()
			End If
		End Set
	End Property
	
	''' <summary>
	''' The getter hands out the internal array itself. The setter copies the elements in and
	''' reallocates only when the length differs. For example, 3 stored rows and 5 new ones give a
	''' fresh array of 0 to 4. Nothing clears the list.
	''' </summary>
	Public Property Stavki() As StavkiCeni()
		Get
			Return bRaspredelbi
		End Get
		Set(ByVal Value() As StavkiCeni)
			Dim ZadGornGranica As Integer
			Dim posId As Integer
			Dim niza As StavkiCeni()
			
			If Value Is Nothing Then
				bRaspredelbi = Nothing
			Else
				ZadGornGranica = UBound(Value)
				ReDim niza(ZadGornGranica)
				Array.Copy(Value, niza, ZadGornGranica + 1)
				If bRaspredelbi Is Nothing OrElse niza.Length <> bRaspredelbi.Length Then
					ReDim bRaspredelbi(ZadGornGranica)
				End If
				
				For posId = 0 To ZadGornGranica
					bRaspredelbi(posId) = niza(posId)
				Next 
			End If
		End Set
	End Property
End Class
