''' <summary>
''' Keeps one record with a code (Sifra_PZ) and a name (ImePZ) inside the BazaOpstObj data-object
''' framework. The key methods set or clear the code, and DrugoReset clears the name. The Param*
''' methods fill a SqlCommand with the stored procedure and parameters for insert, update, delete
''' and load. Smesti copies trimmed reader columns into the fields, and VoRed checks that both
''' values are present before a save. DodeliOdObj is raised after resets so listeners can re-read
''' the fields.
''' </summary>
Public Class BazaPriciniZaZastoj
	Inherits BazaOpstObj

#Region " Definicija ... Promenlivi, Strtuktura ... "
	''' <summary>
	''' Key of the record; emptied by KlucReset, set by SmestiKluc, or read back by Smesti when it
	''' is asked to load the key.
	''' </summary>
	Private bSifra_PZ As String
	Private bImePZ As String
#End Region

#Region " Konstr/Destruktor ... "
#End Region

#Region " Javni Nastani od Objekt ... "
	''' <summary>
	''' Raised by DrugoReset and DodatnoRaise to signal that views showing this object should
	''' re-read its properties.
	''' </summary>
	Public Event DodeliOdObj()
#End Region

#Region " Implementacija na postoeci apstraktni methodi "
	Public Overrides Function InternoIme() As String
		InternoIme = "PriciniZaZastoj"
	End Function

	Protected Overrides Sub KlucReset()
		bSifra_PZ = ""
	End Sub

	Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
		bSifra_PZ = Sifra
	End Sub

	Public Overrides Sub DrugoReset()
		bImePZ = ""
		RaiseEvent DodeliOdObj()
	End Sub

	Protected Overrides Sub DodatnoRaise()
		RaiseEvent DodeliOdObj()
	End Sub

	'BazaOpstObj metodi

	Protected Overrides Sub ParamNov(ByVal MojCmd As Data.SqlClient.SqlCommand)
		With MojCmd
			.CommandText = "sp_ZacuvajPricinaZaZastoj"
            ' ParamOpst clears the parameter list first, so the same command can be reused for
            ' insert and then update without collecting duplicate parameters.
            ParamOpst(MojCmd)
		End With
	End Sub
	Protected Overrides Sub ParamIzm(ByVal MojCmd As Data.SqlClient.SqlCommand)
		With MojCmd
			.CommandText = "sp_IzmeniPricinaZaZastoj"
            ParamOpst(MojCmd)
		End With
	End Sub
	''' <summary>
	''' Insert and update send the same two parameters, both taken from the current field values.
	''' </summary>
	Private Sub ParamOpst(ByVal MojCmd As Data.SqlClient.SqlCommand)
		With MojCmd
			.Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_PZ", bSifra_PZ))
            .Parameters.Add(New SqlClient.SqlParameter("@ImePZ", bImePZ))
		End With
	End Sub
	Protected Overrides Sub ParamBrisi(ByVal MojCmd As Data.SqlClient.SqlCommand)
		With MojCmd
            .CommandText = "sp_BrisiPricinaZaZastoj"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_PZ", bSifra_PZ))
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean

        Dim NevExp As String
        Dim ZborNev As String = resTek.GetStrRob("nevneseno")
        Dim ZborPol As String = resTek.GetStrRob("pole")

        NevExp = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        ' The name is checked before the code, so when both are empty only the name's label is
        ' reported; the message is the "nevneseno" and "pole" resource strings followed by that
        ' label.
        If bImePZ = "" Then
            NevExp = resTek.GetStrRob("h-ime-pz")
        ElseIf bSifra_PZ = "" Then
            NevExp = resTek.GetStrRob("h-sifr-pz")
        End If

        If NevExp <> "" Then
            NasaGreska.Poraka = ZborNev + ZborPol + NevExp
            Return False
        Else
            Return True
        End If

    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
		Try

			' With DaliSifra false the current key is kept and only the name is reloaded; a
			' failing column read is shown in a message box and swallowed, so the fields may be
			' left partly filled.
			If DaliSifra Then bSifra_PZ = Convert.ToString(sqlRead("Sifra_PZ")).Trim
			bImePZ = Convert.ToString(sqlRead("ImePZ")).Trim

		Catch ex As Exception
			MsgBox(ex.Message + ex.Source + ex.GetBaseException.ToString)
		End Try
	End Sub

	Protected Overrides Sub ParamPodigni(ByVal MojCmd As Data.SqlClient.SqlCommand, ByRef pSifra_PZ As String)
		With MojCmd
			.CommandText = "sp_PodigniPriciniZaZastoj"
			.Parameters.Clear()
			' Uses the pSifra_PZ argument rather than the stored key, so a load can target a
			' record other than the current one.
			.Parameters.Add(New SqlClient.SqlParameter("@Sifra_PZ", pSifra_PZ))
		End With
	End Sub

#End Region

#Region " Javni Properties za PriciniZaZastoj "
	' ---------------------------------------------
	' Sifra_PZ
	' ---------------------------------------------
	Public ReadOnly Property Sifra_PZ() As String
		Get
			Return bSifra_PZ
		End Get
	End Property
	' ---------------------------------------------
	' ImePZ
	' ---------------------------------------------
	Public Property ImePZ() As String
		Get
			Return bImePZ
		End Get
		Set(ByVal Value As String)
			Dim TrimVal As String = Trim(Value)
			' The comparison is made after trimming, so setting " A " over "A" counts as no change
			' and ObrabCepnat is not called.
			If TrimVal <> bImePZ Then
				bImePZ = TrimVal

				Call ObrabCepnat(True)
			End If
		End Set
	End Property

#End Region

End Class
