' Loads, saves and deletes the detail rows (DokStocar entries) of a document whose header and
' lifecycle come from BazaDokr, all through stored procedures. Loading fills bStavki from
' sp_PodigniDokrStocar and records in bStavkiPodignati whether it succeeded. An edit deletes the
' stored rows and then saves them again, and it is refused when the load failed. When Sifra_Za is
' "3" or Tip is "K", each save and delete is repeated under PrimaDokrID, and that copy is written
' with VlIzl "V" and Sifra_Div_Sled. Header setters call ObrabCepnat(True) when a value changes.
Imports System.Data.SqlClient

Public Class BazaDokrStocar
	Inherits BazaDokr
	Private bTip As String
	Private bVlIzl As String
	Private bSifra_TrosM As String
	Private bSifra_Div_Sled As String
	' (25.9.09)
	Private bSifra_Art As String
	Public Structure DokStocar
		Public Rbr As Integer
		Public BrMarkica As String
		Public Broj As Integer
		Public Tezina As Decimal
		Public Cena As Decimal
		Public Sif_Rasa As String
		Public ImeRasa As String   ' (25.5.09)
		Public BrMarkicaMajka As String
		Public BrMarkicaTatko As String
		Public Datum As Date
	End Structure
	''' <summary>
	''' After a load this holds exactly the rows read, and it is a zero-length array when there are
	''' none.
	''' </summary>
	Private bStavki() As DokStocar
	''' <summary>
	''' Set to False only when a load fails, which makes IzmeniExtraDodatno refuse to replace rows
	''' that were never read.
	''' </summary>
	Private bStavkiPodignati As Boolean = True

	'	### sebe si di shtimova gjith klasave prej vezhbj kta bo osnova (21.12.07)
	Public Sub New()
		MyBase.New()

	End Sub

	'	shtoi (21.12.07) e zema od primerok i napravi bazaklasa _ ova go vpishuvame vo vo klasata od koja treba da se napravi baza
	Public Overrides Function InternoIme() As String
		Return "DokrStocar"
	End Function
	' (26.6.09)
	Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
	End Sub

	Public Overrides Sub DrugoReset()
		MyBase.DrugoReset()

		bTip = ""
		bVlIzl = ""
		bSifra_TrosM = ""
		bSifra_Div_Sled = ""
		bSifra_Art = ""
		' Reset leaves an empty array rather than Nothing, and sets the flag to True so a new
		' document can be saved and edited.
		bStavki = New DokStocar() {}
		bStavkiPodignati = True

	End Sub

	Protected Overrides Function ZacuvajExtraDodatno(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
		Return CistoZacuvajExtraDodatno(MojCmd)
	End Function


	Protected Overrides Function IzmeniExtraDodatno(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
		' An edit is a full delete followed by a fresh insert of every row in bStavki.
		If Not bStavkiPodignati Then Return False
		Return BrisiExtraDodatnoNajprvo(MojCmd) AndAlso CistoZacuvajExtraDodatno(MojCmd)
	End Function


	Public Function CistoZacuvajExtraDodatno(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

		Dim bOK As Boolean = UnvZacuvajDokrStocar(MojCmd, DokrID, VlIzl, Sifra_Div)

		' The second copy goes under PrimaDokrID, so DokrID and PrimaDokrID get the same rows with
		' different VlIzl and division.
		If bOK AndAlso (Sifra_Za = "3" OrElse bTip = "K") Then
			' (6.11.07)
			bOK = UnvZacuvajDokrStocar(MojCmd, PrimaDokrID, "V", bSifra_Div_Sled)
		End If

		Return bOK
	End Function


	Protected Overrides Function BrisiExtraDodatnoNajprvo(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
		Dim bOK As Boolean = CistoBrisiDodatno(MojCmd, DokrID)

		If bOK AndAlso (Sifra_Za = "3" OrElse bTip = "K") Then
			' (6.11.07)
			bOK = CistoBrisiDodatno(MojCmd, PrimaDokrID)
		End If

		Return bOK
	End Function

	''' <summary>
	''' Works on the caller's command, using its connection and whatever CommandType and transaction
	''' it already has. Errors are shown to the user and returned as False, which also stops the
	''' second delete.
	''' </summary>
	Protected Function CistoBrisiDodatno(ByVal MojCmd As SqlClient.SqlCommand, ByVal wDokrID As Integer) As Boolean
		Try
			With MojCmd
				.CommandText = "sp_BrisiDokrStocar"
				.Parameters.Clear()
				.Parameters.Add(New SqlParameter("@DokrID", wDokrID))
				.ExecuteNonQuery()
			End With

			Return True
		Catch ex As Exception
			MessageBox.Show(ex.Message)
			Return False
		End Try

	End Function

	' (18.2.18)
	Protected Overrides Sub PodigniVoPodKlasaDodatno(ByVal cnTek As SqlConnection)
		bStavkiPodignati = PodigniDokrStocar(cnTek)
	End Sub

	' (15.11.13) zatvori go recordset
	Private Function PodigniDokrStocar(ByVal cnTek As SqlClient.SqlConnection) As Boolean
		Dim MojCmd As New SqlCommand
		Dim MyRead As SqlDataReader
		Dim i As Integer = -1
		' The array starts with 21 slots (0..20). When the 22nd row arrives (i = 21), the bound
		' becomes 120, and each further overflow adds another 100.
		Dim UbLen As Integer = 20 ' ova samo claca so def izbor 20 DokStocar

		ReDim bStavki(UbLen)

		Try
			With MojCmd
				.Connection = cnTek
				.CommandType = CommandType.StoredProcedure
				.CommandText = "sp_PodigniDokrStocar"
				.Parameters.Clear()
				.Parameters.Add(New SqlParameter("@DokrID", DokrID))
			End With
			Dim wRbr As Integer
			MyRead = MojCmd.ExecuteReader
			Do While MyRead.Read
				i += 1
				If i > UbLen Then
					UbLen += 100
					ReDim Preserve bStavki(UbLen)
				End If
				wRbr = i
				' These header values are read from every row, so the last row read wins. Their
				' setters mark the document changed whenever a value differs.
				Sifra_TrosM = Konv.ObjVoStr(MyRead.Item("Sifra_trosM")) ' (29.10.13) kje napravi edno pomalo
				Sifra_Div = Konv.ObjVoStr(MyRead.Item("Sifra_div"))			' (29.10.13) kje napravi edno pomalo
				Tip = Konv.ObjVoStr(MyRead.Item("Tip"))					' (29.10.13) kje napravi edno pomalo
				bStavki(wRbr).Rbr = Konv.ObjVoInt(MyRead.Item("Rbr"))
				bStavki(wRbr).BrMarkica = Konv.ObjVoStr(MyRead.Item("BrMarkica"))
				bStavki(wRbr).Broj = Konv.ObjVoInt(MyRead.Item("Broj"))
				bStavki(wRbr).Tezina = Konv.ObjVoDec(MyRead.Item("Tezina"))
				bStavki(wRbr).Cena = Convert.ToDecimal(MyRead.Item("Cena"))
				bStavki(wRbr).Datum = Konv.ObjVoDate(MyRead.Item("Datum"))
				bStavki(wRbr).BrMarkicaTatko = Konv.ObjVoStr(MyRead.Item("BrMarkicaTatko"))
				bStavki(wRbr).BrMarkicaMajka = Konv.ObjVoStr(MyRead.Item("BrMarkicaMajka"))
				bStavki(wRbr).Sif_Rasa = Konv.ObjVoStr(MyRead.Item("Sif_rasa")) 						'(29.10.13) kje napravi edno pomalo
				bStavki(wRbr).ImeRasa = Konv.ObjVoStr(MyRead.Item("ImeRasa"))
			Loop
			MyRead.Close()
			' This trims the array to the rows actually read: 3 rows give i = 2 and 3 elements,
			' and no rows give i = -1 and an empty array.
			ReDim Preserve bStavki(i)  ' (8.9.07) bea promeneti gornata i donata linija ...

		Catch ex As Exception
			' (23.11.06) rezolvaa definitivno so ovoj izlez od f-ja
			If MyRead IsNot Nothing Then
				If Not MyRead.IsClosed Then
					MyRead.Close()
				End If
			End If

			MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)

			' This False ends up in bStavkiPodignati through PodigniVoPodKlasaDodatno.
			Return False
		End Try

		Return True
	End Function

	Private Function UnvZacuvajDokrStocar(ByVal MojCmd As SqlClient.SqlCommand, ByVal DokrID As Integer, ByVal VlIzl As String, ByVal SifDiv As String) As Boolean
		' (13.11.13)
		If bStavki Is Nothing Then Return True

		Dim i As Integer
		With MojCmd
			For i = 0 To UBound(bStavki)  ' (8.5.07)
				' Rows with an empty BrMarkica are skipped and not stored.
				If bStavki(i).Rbr.ToString <> "" AndAlso bStavki(i).BrMarkica <> "" Then
					.CommandText = "SP_ZacuvajDokrStocar"
					.Parameters.Clear()
					.Parameters.Add(New SqlParameter("@DokrID", DokrID))
					.Parameters.Add(New SqlParameter("@Tip", bTip))
					.Parameters.Add(New SqlParameter("@VlIzl", VlIzl))	'(14.5.07)
					.Parameters.Add(New SqlParameter("@Sifra_TrosM", bSifra_TrosM))
					.Parameters.Add(New SqlParameter("@Sifra_Div", SifDiv))
					.Parameters.Add(New SqlParameter("@Rbr", bStavki(i).Rbr))
					.Parameters.Add(New SqlParameter("@BrMarkica", bStavki(i).BrMarkica))
					.Parameters.Add(New SqlParameter("@Broj", bStavki(i).Broj))
					.Parameters.Add(New SqlParameter("@Tezina", bStavki(i).Tezina))
					.Parameters.Add(New SqlParameter("@Cena", bStavki(i).Cena))
					' (8.5.09)
					.Parameters.Add(New SqlParameter("@Sif_Rasa", IIf(bStavki(i).Sif_Rasa = "", DBNull.Value, bStavki(i).Sif_Rasa)))
					.Parameters.Add(New SqlParameter("@BrMarkicaMajka", IIf(bStavki(i).BrMarkicaMajka = "", DBNull.Value, bStavki(i).BrMarkicaMajka)))
					.Parameters.Add(New SqlParameter("@BrMarkicaTatko", IIf(bStavki(i).BrMarkicaTatko = "", DBNull.Value, bStavki(i).BrMarkicaTatko)))
					' A date equal to Konv.DefDatum is treated as unset and stored as NULL.
					.Parameters.Add(New SqlParameter("@Datum", IIf(Konv.ObjVoDate(bStavki(i).Datum) = Konv.DefDatum, DBNull.Value, bStavki(i).Datum)))
					' Nothing is caught in this method, so a failing insert throws to the caller
					' instead of returning False.
					.ExecuteNonQuery()
				End If
			Next
		End With

		Return True
	End Function

	Public Property Tip() As String
		Get
			Return bTip
		End Get
		Set(ByVal Value As String)
			Dim myVal As String = Trim(Value)

			' The comparison is made after trimming, so assigning " K" when Tip is already "K"
			' does not mark the document changed.
			If myVal <> bTip Then
				bTip = myVal
				ObrabCepnat(True)
			End If
		End Set
	End Property

	Public Property Sifra_TrosM() As String  ' (7.11.07)  kje se simne od mojata aplikacija ..
		Get
			Return bSifra_TrosM
		End Get
		Set(ByVal Value As String)
			Dim myVal As String = Trim(Value)

			If myVal <> bSifra_TrosM Then
				bSifra_TrosM = myVal
				ObrabCepnat(True)
			End If
		End Set
	End Property

	Public Property StavkiStocar() As DokStocar()
		Get

			' This returns the field itself, not a copy, so element changes made through it go
			' straight into the rows that will be saved.
			Return bStavki
		End Get
		Set(ByVal Value As DokStocar())
			' ako value = nothing ???
			If Value Is Nothing Then
				bStavki = Nothing

			Else
				Dim UB As Integer = UBound(Value)

				' proveri dali treba nova dimenzija na field-ot
				If bStavki Is Nothing OrElse Value.Length <> bStavki.Length Then

					ReDim bStavki(UB)
				End If

				Dim I As Integer
				For I = 0 To UB
					bStavki(I) = Value(I)
				Next
			End If
		End Set
	End Property

	Public Property Sifra_Div_Sled() As String
		Get
			Return bSifra_Div_Sled
		End Get
		Set(ByVal Value As String)
			' Unlike the other setters, this value is not trimmed.
			Dim myVal As String = Value
			If myVal <> bSifra_Div_Sled Then
				bSifra_Div_Sled = myVal
				ObrabCepnat(True)
			End If
		End Set
	End Property

	Public Property Sifra_Art() As String
		Get
			Return bSifra_Art
		End Get
		Set(ByVal value As String)
			' ObrabCepnat is called on every assignment, even when the value is unchanged.
			bSifra_Art = value.Trim
			ObrabCepnat(True)
		End Set
	End Property

End Class
