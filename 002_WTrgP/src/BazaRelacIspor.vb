Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Public Class BazaRelacIspor
	Inherits BazaOpstObj

	Public Event DodeliOdObj(ByVal ImeRel As String)


	Private bSifra_RelIspor As String

	Private bIme_RelIspor As String

	Private bStavki() As RelacIsporStav

	Private pSifra_RelIspor As String

	Public Overrides Function InternoIme() As String
		InternoIme = "RelacIspor"
	End Function

	Protected Overrides Sub KlucReset()
		bSifra_RelIspor = ""
	End Sub

	Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
		bSifra_RelIspor = Sifra
	End Sub

	Public Overrides Sub DrugoReset()
		bIme_RelIspor = ""
        ' An empty array rather than Nothing, so UBound still works on it and loops over it run
        ' zero times.
        ReDim bStavki(-1)
		RaiseEvent DodeliOdObj("")
	End Sub

	Protected Overrides Sub DodatnoRaise()
		RaiseEvent DodeliOdObj("")
	End Sub

	Public Sub ForsCepnat()
		ObrabCepnat(True)
	End Sub

	Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
		With MojCmd
			.CommandText = "sp_ZacuvajRelacIspor"
			ParamOpst(MojCmd)
			.Parameters.Add(New SqlParameter("@Ime_RelIspor", bIme_RelIspor))
		End With
	End Sub

	Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
		With MojCmd
			.CommandText = "SP_IzmeniRelacIspor"
			ParamOpst(MojCmd)
			.Parameters.Add(New SqlParameter("@Ime_RelIspor", bIme_RelIspor))
		End With
	End Sub

	Protected Sub ParamOpst(ByVal MojCmd As SqlCommand)
		With MojCmd
			' Clearing first lets the same command be reused for each call.
			.Parameters.Clear()
			.Parameters.Add(New SqlParameter("@Sifra_RelIspor", bSifra_RelIspor))
		End With
	End Sub

	Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
		With MojCmd
			.CommandText = "sp_BrisiRelacIspor"
			.Parameters.Clear()
			.Parameters.Add(New SqlParameter("@Sifra_RelIspor", bSifra_RelIspor))
		End With
	End Sub

	Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
		Dim Sorabotka As String
		Dim Nevneseno As String = modPrv.resTek.GetStrRob("nevneseno")
		Dim PoleStr As String = modPrv.resTek.GetStrRob("pole")
		Sorabotka = ""
		If eSostojba = SostDataObj.Nedefiniran Then
			NasaGreska.Poraka = "Nedefiniran"
			VoRed = False : Exit Function
		End If
		' Only the first missing field is reported, and the code is checked before the name.
		If bSifra_RelIspor = "" Then
			Sorabotka = modPrv.resTek.GetStrRob("m-sifrelisp")
		ElseIf bIme_RelIspor = "" Then 
			Sorabotka = modPrv.resTek.GetStrRob("m-imerelisp")
		End If
		If Not Sorabotka = "" Then
			' The message joins the "not entered" text, the "field" text and the field's own name,
			' all in the user's language.
			NasaGreska.Poraka = Nevneseno & PoleStr & Sorabotka
			VoRed = False : Exit Function
		End If
		VoRed = True
	End Function

	Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
		Dim jCena As Integer = -1

		Try
			' With DaliSifra false the current key is kept and only the name is read.
			If DaliSifra Then bSifra_RelIspor = System.Convert.ToString(sqlRead("Sifra_RelIspor"))
			bIme_RelIspor = System.Convert.ToString(sqlRead("Ime_RelIspor"))

		Catch ex As Exception
			MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
		End Try
	End Sub

	Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlConnection)
		Dim sqlRead As SqlDataReader
		Dim cmd As New SqlCommand
		Dim i As Integer
		Dim RedPom As Integer

		i = -1
		RedPom = 20
		ReDim bStavki(RedPom)
		With cmd
			.Connection = cnTek
			.CommandType = CommandType.StoredProcedure
			.CommandText = "sp_PodigniRelacIsporStav"
			.Parameters.Clear()
			.Parameters.Add(New SqlParameter("@Sifra_RelIspor", bSifra_RelIspor))
			sqlRead = .ExecuteReader
			Do While sqlRead.Read
				'UPGRADE_WARNING: Дополнителна проверка за состојбата може да додаде, отстрани или смени некои од редоследите на извршувањето на линиите на код. Кликнете за повеќе
				i += 1
				' The array starts with 21 slots (0 to 20) and grows by 100 when full. For 25 rows
				' it grows to 121 slots at the 22nd row.
				If i > RedPom Then
					RedPom += 100
					'UPGRADE_WARNING: При менување на големината на повеќедимензионален низ, вредностите содржани во недимензиониралните индекси ќе се изгубат. Кликнете за повеќе
					ReDim Preserve bStavki(RedPom)
				End If
				' Rows are stored in the order the procedure returns them; each row fills the next
				' slot.
				With bStavki(i)
					'UPGRADE_WARNING: Објектот .Sifra_Grad може да биде поставен но не и користен на било која патека за исполнување. Кликнете за повеќе
					'UPGRADE_WARNING: Објектот .Rbr може да биде поставен но не и користен на било која патека за исполнување. Кликнете за повеќе
					.Rbr = System.Convert.ToInt32(sqlRead("Rbr"))
					.Sifra_Grad = System.Convert.ToString(sqlRead("Sifra_Grad"))
					.Ime_Grad = System.Convert.ToString(sqlRead("ImeGrad"))
					.Prior_Poseta = Konv.ObjVoInt(sqlRead("Prior_Poseta"))
				End With
			Loop
			sqlRead.Close()
			'UPGRADE_WARNING: При менување на големината на повеќедимензионален низ, вредностите содржани во недимензиониралните индекси ќе се изгубат. Кликнете за повеќе
			ReDim Preserve bStavki(i)
		End With
	End Sub

	Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)
		With MojCmd
			.CommandText = "sp_PodigniMatic"
			.Parameters.Clear()
			' The table name and key go to a shared load procedure.
			If SebePodigni Then
				.Parameters.Add(New SqlParameter("@Tabela", "RelacIspor"))
				.Parameters.Add(New SqlParameter("@Sifra", bSifra_RelIspor))
			Else
				ParamKluc_OdParam(MojCmd)
				.Parameters.Add(New SqlParameter("@Tabela", "RelacIspor"))
			End If
		End With
	End Sub

	Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef pSifra As String)
		With MojCmd
			.CommandText = "sp_PodigniMatic"
			.Parameters.Clear()
			.Parameters.Add(New SqlParameter("@Tabela", "RelacIspor"))
			.Parameters.Add(New SqlParameter("@Sifra", pSifra))
		End With
	End Sub

	Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
		Dim i As Integer
		With MojCmd
			' An empty array has an upper bound of -1, so nothing is saved for it.
			For i = 0 To UBound(bStavki)
				'UPGRADE_WARNING: Објектот bStavki.Sifra_Grad може да биде поставен но не и користен на било која патека за исполнување. Кликнете за повеќе
				'UPGRADE_WARNING: Објектот bStavki.Rbr може да биде поставен но не и користен на било која патека за исполнување. Кликнете за повеќе
				If bStavki(i).Rbr <> Nothing Then
					.CommandText = "SP_ZacuvajRelacIsporStav"
					.Parameters.Clear()
					.Parameters.Add(New SqlParameter("@Sifra_RelIspor", bSifra_RelIspor))
					.Parameters.Add(New SqlParameter("@Rbr", bStavki(i).Rbr))
					.Parameters.Add(New SqlParameter("@Sifra_Grad", bStavki(i).Sifra_Grad))
					.Parameters.Add(New SqlParameter("@Prior_Poseta", bStavki(i).Prior_Poseta))
					.ExecuteNonQuery()
				End If
			Next
		End With
		DodatnoNov = True
	End Function

	Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean
		' The old items must be deleted before the new ones are inserted. In the reverse order the
		' delete would also remove the items just saved.
		DodatnoBrisi(MojCmd)
		DodatnoNov(MojCmd)
		DodatnoIzm = True
	End Function

	Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean
		With MojCmd
			.CommandText = "sp_BrisiRelacIsporStav"
			.Parameters.Clear()
			.Parameters.Add(New SqlParameter("@Sifra_RelIspor", bSifra_RelIspor))
			.ExecuteNonQuery()
		End With
		DodatnoBrisi = True
	End Function

	Private Sub ParamKluc(ByVal MojCmd As SqlCommand)
		With MojCmd
			.Parameters.Add(New SqlParameter("@Sifra_RelIspor", bSifra_RelIspor))
		End With
	End Sub

	Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlCommand)
		With MojCmd
			.Parameters.Add(New SqlParameter("@Sifra", pSifra_RelIspor))
		End With
	End Sub

	''' <summary>
	''' The result depends only on the key being non-empty. GledajBroj does not change it.
	''' </summary>
	Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
		If bSifra_RelIspor = "" Then
			KompletenKluc = False
		Else
			KompletenKluc = True
		End If
	End Function

	Public Overloads Function Podigni(ByRef Sifra_RelIspor As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
		pSifra_RelIspor = Sifra_RelIspor
		'UPGRADE_WARNING: Детектиран е користен Me.Podigni, кликнете за повеќе
		Podigni = Podigni(False, OpcPostoi, NasaGreska)
	End Function

	Private Function SebePodigni() As Boolean
		Dim NasaGreska As Greski
		'UPGRADE_WARNING: Детектиран е користен Me.Podigni, кликнете за повеќе
		SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
	End Function

	Public Property Sifra_RelIspor() As String
		Get
			Sifra_RelIspor = bSifra_RelIspor
		End Get
		Set(ByVal Value As String)
			' The key is trimmed, and the record is loaded as soon as it is not empty.
			bSifra_RelIspor = Value.Trim
			If KompletenKluc(True) Then
				'UPGRADE_WARNING: Детектиран е користен Me.SebePodigni, кликнете за повеќе
				SebePodigni()
			End If
		End Set
	End Property

	Public Property Ime_RelIspor() As String
		Get
			Ime_RelIspor = bIme_RelIspor
		End Get
		Set(ByVal Value As String)
			' Trimmed values are compared, so a change only in spaces is not marked.
			If Value.Trim <> bIme_RelIspor.Trim Then
				bIme_RelIspor = Value.Trim
				ObrabCepnat(True)
			End If
		End Set
	End Property

	Public Property StavkiRelacIspor() As RelacIsporStav()
		Get
			StavkiRelacIspor = bStavki
		End Get
		Set(ByVal Value As RelacIsporStav())
			Dim MaxIndex, i As Integer
			Dim NizPom() As RelacIsporStav
			' Nothing clears the items, leaving an empty array.
			If Value Is Nothing Then
				ReDim bStavki(-1)
				Exit Property
			End If
			MaxIndex = UBound(Value)
			ReDim NizPom(MaxIndex)
			' Copies into a new array so that later changes to the caller's array do not alter the
			' stored one.
			Array.Copy(Value,NizPom, MaxIndex + 1)
			' After a resize every slot holds its default value, so each new element differs from
			' it and is copied over.
			If bStavki Is Nothing OrElse NizPom.Length <> bStavki.Length Then
				ReDim bStavki(MaxIndex)
			End If
			For i = 0 To MaxIndex
				'UPGRADE_WARNING: Објектот NizPom() може да има .Equals чии зголемувања своевиден однесување во однос на стандардното однесување. Кликнете за повеќе
				If Not NizPom(i).Equals(bStavki(i)) Then
					bStavki(i) = NizPom(i)
					ObrabCepnat(True)
				End If
			Next
		End Set
	End Property
End Class
