' Keeps one header, keyed by a group code and an article code and carrying a Za_Kolku quantity,
' together with an array of GSostav rows, and fills the BazaOpstObj hooks for it. Setting either
' key property trims the value. Once both parts are non-empty, the record is reloaded through
' SebePodigni. PodigniDodatno then fills the rows from sp_PodigniGSostav. On save the main command
' carries no parameters. The rows themselves are written in DodatnoNov, and DodatnoIzm replaces
' them by deleting every row for the key before inserting the current ones.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient

Public Class BazaGSostav
	Inherits BazaOpstObj
	
	Public Event SmenetBroj()
	Public Event DodeliOdObj(ByVal ImeArt As String)
	
	Dim bSifGrOrg As String
	Dim bSifArt As String
	Dim bImeArt As String
	Dim bZa_Kolku As Decimal
    ''' <summary>
    ''' Rows of the composition. An empty array (upper bound -1) means no rows, which is what
    ''' DrugoReset and a load with no results leave behind.
    ''' </summary>
    Dim bStavki() As GSostav
	
	''' <summary>
	''' Key requested through the public Podigni overload. Only ParamKluc_OdParam sends these;
	''' ParamKluc always sends the b-fields instead.
	''' </summary>
	Dim pSifGrOrg As String
	Dim pSifArt As String
	
	Public Overrides Function InternoIme() As String
		
        InternoIme = "GSostav"
	End Function
	
	Protected Overrides Sub KlucReset()
		
		bSifGrOrg = ""
		bSifArt = ""
	End Sub
	
	''' <summary>
	''' Only the article part of the key is replaced, and bSifGrOrg keeps its value.
	''' </summary>
	Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
		bSifArt = Sifra
	End Sub
	
	Public Overrides Sub DrugoReset()
		
		bImeArt = ""
		' Defaults to 1 so that a fresh record passes the Za_Kolku check in VoRed.
		bZa_Kolku = 1
        ReDim bStavki(-1)
		RaiseEvent DodeliOdObj("")
	End Sub
	
	
	Protected Overrides Sub DodatnoRaise()
		
		
		RaiseEvent DodeliOdObj(bImeArt)
	End Sub
	
	Public Sub ForsCepnat()
		
		ObrabCepnat(True)
	End Sub
	
	Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
		'rabotime vo edna metoda i zatoa ja povikuvame samo
		'vo ParanNov, koga sme go stignale ovoj del vo obrabotka
		
		With MojCmd
			' ParamOpst only clears the parameters, so this command carries no data. The
			' composition rows are saved in DodatnoNov.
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


    Protected Sub ParamOpst(ByVal MojCmd As SqlCommand)


        With MojCmd
            .Parameters.Clear()
        End With
    End Sub
	
	Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
		
		
		With MojCmd
			.CommandText = "sp_BrisiGSostav"
			ParamKluc(MojCmd)



        End With
    End Sub
	
	
	Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
		
		Dim NedovrOpis As String
        Dim NevnesenoStr As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim PoleStr As String = modPrv.resTek.GetStrRob("pole")

        NedovrOpis = ""
		With NasaGreska
			
			If eSostojba = SostDataObj.Nedefiniran Then
				.Poraka = "Nedefiniran"
				Return False
			End If
			
			' Fields are checked in order and only the first missing one is reported. A Za_Kolku
			' of 0 or below counts as missing. The group code is not checked here.
			If bSifArt = "" Then
				NedovrOpis = modPrv.resTek.GetStrRob("m-sifart")
            ElseIf bZa_Kolku <= 0 Then
                NedovrOpis = modPrv.resTek.GetStrRob("m-zakolku")
            End If
			

            If NedovrOpis <> "" Then
                .Poraka = NevnesenoStr & PoleStr & NedovrOpis
                Return False
            End If

		End With
		
        Return True
    End Function


    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)


        Try

            With sqlRead
                If DaliSifra Then
                    bSifGrOrg = Convert.ToString(.Item("Sif_GrOrg"))
                    bSifArt = Convert.ToString(.Item("Sifra_Art"))
                End If
                ' Za_Kolku is read on every call, but the key columns are read only when DaliSifra
                ' is true.
                bZa_Kolku = Konv.ObjVoDec(.Item("Za_Kolku"))
            End With
        Catch x As System.Exception
            MsgBox(x.Message & x.Source & x.GetBaseException().ToString())
            ' Rethrown after the message, so the caller still sees the failure.
            Throw
        End Try

    End Sub
	
	Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlConnection)
		
		Dim MojCmd As SqlCommand = New SqlCommand
		Dim sqlRead As SqlDataReader
		Dim LastI, MaxI As Integer
		
		'definirachki deka trebame prvoto da bide 0 a
		'vistinskata vrednost ja napravi vo obrabotka
		
		LastI = -1
		' Starts with 21 slots (0..20) and grows by 100 when full. With 25 rows, index 21 raises
		' MaxI to 120, and the final ReDim trims the array to 0..24.
		MaxI = 20
		ReDim bStavki(MaxI)
		
		With MojCmd
			.Connection = cnTek
			.CommandType = CommandType.StoredProcedure
			.CommandText = "sp_PodigniGSostav"
			' Loads by the current key fields, not by the key stored in pSifArt and pSifGrOrg.
			ParamKluc(MojCmd)
		End With
		
		sqlRead = MojCmd.ExecuteReader
		
		With sqlRead
			
			While .Read
				
				LastI = LastI + 1
				If LastI > MaxI Then
					MaxI = MaxI + 100
					ReDim Preserve bStavki(MaxI)
				End If
				
				With bStavki(LastI)
					.Sifra_Sur = Convert.ToString(sqlRead.Item("Sifra_Sur"))
					.ImeSur = Convert.ToString(sqlRead.Item("Imesur"))
					.EdMera = Convert.ToString(sqlRead.Item("EdMera"))
					.Reden = Convert.ToInt32(sqlRead.Item("Reden"))
					.Kolicina = Konv.ObjVoDec(sqlRead.Item("Kolicina"))
				End With
			End While
			
			.Close()
		End With
		
		' Drops the spare slots. With no rows LastI stays -1 and the array ends up empty.
		ReDim Preserve bStavki(LastI)
		
	End Sub
	
	Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)
		
		With MojCmd
			.CommandText = "sp_PodigniGSostav"
			' True queries by the object's own key. False uses the key stored by the Podigni
			' overload.
			If SebePodigni Then
				ParamKluc(MojCmd)
			Else
				ParamKluc_OdParam(MojCmd)
			End If
		End With
	End Sub
	
	Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
		
		Dim i As Integer
		
		
		With MojCmd
			' With an empty bStavki, UBound is -1 and nothing is written.
			For i = 0 To UBound(bStavki)
				
				If bStavki(i).Sifra_Sur <> "" Then
					.CommandText = "SP_ZacuvajGSostav"
					' ParamKluc clears the parameter list, so each row starts from just the key
					' before its own values are added. The header Za_Kolku is sent with every row,
					' and rows without a Sifra_Sur are skipped.
					ParamKluc(MojCmd)
					.Parameters.Add(New SqlParameter("@Sifra_sur", bStavki(i).Sifra_Sur))
					.Parameters.Add(New SqlParameter("@Reden", bStavki(i).Reden))
					.Parameters.Add(New SqlParameter("@Kolicina", bStavki(i).Kolicina))
					.Parameters.Add(New SqlParameter("@Za_Kolku", bZa_Kolku))
					.ExecuteNonQuery()
				End If
			Next i
		End With
		
		DodatnoNov = True
	End Function
	
	Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean
		
		'Brisenje od sostav se pravi
		'bez nikakva proverka na bSostojba
		
		DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)

		DodatnoIzm = True
	End Function
	
	Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean
		
		With MojCmd
			.CommandText = "sp_BrisiGSostav"
			ParamKluc(MojCmd)
			.ExecuteNonQuery()
		End With
		
		DodatnoBrisi = True
	End Function
	
	Private Sub ParamKluc(ByVal MojCmd As SqlCommand)
		
		
		With MojCmd
			.Parameters.Clear()
			.Parameters.Add(New SqlParameter("@Sif_GrOrg", bSifGrOrg))
			.Parameters.Add(New SqlParameter("@Sifra_Art", bSifArt))
		End With
		
	End Sub
	
	Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlCommand)
		
		With MojCmd
			.Parameters.Clear()
			.Parameters.Add(New SqlParameter("@Sif_GrOrg", pSifGrOrg))
            .Parameters.Add(New SqlParameter("@Sifra_Art", pSifArt))
        End With

    End Sub

    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        ' GledajBroj is not used. Both parts of the key must be non-empty.
        If bSifArt = "" OrElse bSifGrOrg = "" Then
            Return False
        Else
            Return True
        End If
    End Function


    Public Overloads Function Podigni(ByRef Sifra_Art As String, ByRef Sif_GrOrg As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean


        ' Stored before calling the base so that ParamKluc_OdParam can send this key.
        pSifArt = Sifra_Art
        pSifGrOrg = Sif_GrOrg

        Podigni = MyBase.Podigni(False, OpcPostoi, NasaGreska)

    End Function

    Private Function SebePodigni() As Boolean
        Dim ja As Greski
        Return Podigni(True, PodigniOpcii.PostoiNepostoi, ja)
    End Function

    Public Property Sif_GrOrg() As String
        Get

            Return bSifGrOrg
        End Get
        Set(ByVal Value As String)

            bSifGrOrg = Value.Trim
            ' The reload only happens when this assignment leaves the key complete; setting the
            ' first part alone just stores it.
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property

    Public Property Sifra_Art() As String
        Get

            Return bSifArt
        End Get
        Set(ByVal Value As String)

            bSifArt = Value.Trim
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property


    Public Property Za_Kolku() As Decimal
        Get

            Za_Kolku = bZa_Kolku
        End Get
        Set(ByVal Value As Decimal)

            bZa_Kolku = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter hands out the stored array itself, so changes made through it bypass the
    ''' comparisons in the setter.
    ''' </summary>
    Public Property StavkiSur() As GSostav()
        Get

            Return bStavki
        End Get
        Set(ByVal Value As GSostav())

            Dim i, Upper As Integer
            Dim mNiza() As GSostav

            ' Nothing clears the rows without calling ObrabCepnat.
            If Value Is Nothing Then
                ReDim bStavki(-1)
                Exit Property
            End If

            'odma ja napravivme kopijata od niza
            'ova ja napravivme pred da preklopime
            'poradi usporavanje na shemata
            Upper = UBound(Value)
            ' An empty incoming array gives Upper = -1, so mNiza is empty and nothing is copied or
            ' compared.
            ReDim mNiza(Upper)
            Array.Copy(Value, mNiza, Upper + 1)

            ' When the length changes, the array is replaced by default elements and ObrabCepnat
            ' is called. Each incoming element is then compared with the stored one, and
            ' ObrabCepnat is called once for every element that differs.
            If bStavki Is Nothing OrElse mNiza.Length <> bStavki.Length Then
                ReDim bStavki(Upper)
                ObrabCepnat(True)
            End If

            For i = 0 To Upper

                If Not mNiza(i).Equals(bStavki(i)) Then
                    bStavki(i) = mNiza(i)
                    ObrabCepnat(True)
                End If
            Next

        End Set
    End Property

End Class
