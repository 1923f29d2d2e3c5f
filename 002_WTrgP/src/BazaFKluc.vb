' Maps one header row and a list of detail rows onto stored procedures, as a specialization of
' BazaOpstObj. ParamNov, ParamIzm, ParamBrisi and ParamPodigni bind the header fields bSifra_Kluc,
' bImeKluc, bKto_Anal and bDPKluc to command parameters, and Smesti reads them back from a reader
' row. The detail rows are held in the bStavki array of StFkluc. DodatnoNov, DodatnoBrisi and
' PodigniDodatno insert, delete and load those rows through the sp_*FKlucDet procedures, all keyed
' by bSifra_Kluc. Property setters report changes through ObrabCepnat, and VoRed checks the
' required fields.
Imports System.Data.SqlClient
Public Class BazaFKluc
    Inherits BazaOpstObj


#Region " -=-=-= Nastani =-=-=- "


    ''' <summary>
    ''' Shadows the base event of the same name. It is raised after DrugoReset clears the fields,
    ''' and again from DodatnoRaise.
    ''' </summary>
    Public Shadows Event DodeliOdObj()
    ''' <summary>
    ''' Backing fields for the header row. bSifra_Kluc is the key that every detail procedure in
    ''' this class receives.
    ''' </summary>
    Private bSifra_Kluc, bImeKluc As String
    Private bKto_Anal, bDPKluc As String
'-----------------------------------------------
' Site delovi sto se dodavaat
'-----------------------------------------------
	Private pSifra_Kluc As String
    ''' <summary>
    ''' After DrugoReset this is an empty array with upper bound -1. After PodigniDodatno it is
    ''' sized to exactly the loaded row count. It is Nothing if the Stavki setter is given Nothing.
    ''' </summary>
    Private bStavki() As StFkluc
    ''' <summary>
    ''' One detail row, holding the same four columns that PodigniDodatno reads and DodatnoNov
    ''' writes.
    ''' </summary>
    Structure StFkluc
        Dim Tip_Podatok As String
        Dim Sifra_Podatok As String
        Dim Procent_Kluc As Decimal
        Dim ZabelKluc As String
    End Structure
#End Region

#Region " -=-=-= Inicijalizacija =-=-=- "

	Public Overrides Function InternoIme() As String
		Return "FKluc"
	End Function
#End Region

#Region " -=-=-= Resetiranje =-=-=- "

	' KlucReset treba da ja nultira profil na recordot
	Protected Overrides Sub KlucReset()
		bSifra_Kluc = ""
	End Sub
	''' <summary>
	''' The key is trimmed on the way in, so " 12 " is stored as "12". The empty-key checks in
	''' DodatnoNov and VoRed then see the trimmed value.
	''' </summary>
	Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
		bSifra_Kluc = Sifra.Trim()
	End Sub

    ''' <summary>
    ''' Emptying bStavki with ReDim to -1 makes UBound return -1, so the insert loop in DodatnoNov
    ''' runs zero times for a freshly reset object.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        ' Treba da gi nulira site ostanati properties
        bImeKluc = ""
        bKto_Anal = ""
        bDPKluc = ""
        ReDim bStavki(-1)
        RaiseEvent DodeliOdObj()

    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
#End Region

#Region " -=-=-= Operacii =-=-=- "

    ''' <summary>
    ''' Inserts each detail row with its own sp_ZacuvajFKlucDet call on the same command object. It
    ''' returns True on every path, including when bStavki is Nothing.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        With MojCmd
            Dim i As Integer
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_ZacuvajFKlucDet"
            If bStavki Is Nothing Then Return True
            For i = 0 To UBound(bStavki)
                ' A row is skipped when its type or code is empty, and no row is written while the
                ' key is empty. The parameters are cleared and rebuilt for each row because the
                ' command is reused.
                If bSifra_Kluc <> "" AndAlso bStavki(i).Tip_Podatok <> "" AndAlso _
                    bStavki(i).Sifra_Podatok <> "" Then
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra_Kluc", bSifra_Kluc))
                    .Parameters.Add(New SqlParameter("@Tip_Podatok", bStavki(i).Tip_Podatok))
                    .Parameters.Add(New SqlParameter("@Sifra_Podatok", bStavki(i).Sifra_Podatok))
                    .Parameters.Add(New SqlParameter("@Procent_Kluc", Konv.ObjVoDec(bStavki(i).Procent_Kluc)))
                    .Parameters.Add(New SqlParameter("@ZabelKluc", bStavki(i).ZabelKluc))
                    .ExecuteNonQuery()
                End If
            Next
        End With
        Return True
    End Function


    ''' <summary>
    ''' Replaces the detail rows wholesale. DodatnoBrisi first deletes every row for the key, and
    ''' DodatnoNov then inserts the current array. Reversing the order would delete the rows that
    ''' had just been inserted.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True
    End Function

    ''' <summary>
    ''' Removes all detail rows for the current key. CommandType and the parameter list are reset
    ''' here because the command may still be configured for another procedure.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_BrisiFKlucDet"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Kluc", bSifra_Kluc))
            .ExecuteNonQuery()
        End With
        Return True
    End Function

    ''' <summary>
    ''' Loads the detail rows for the given key into bStavki, growing the array in blocks of 100
    ''' while reading.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal pSifra_Kluc As String, ByVal cnTek As SqlConnection)
        Dim sqlCmd As New SqlCommand
        Dim br, maxBr As Integer
        Dim sqlRead As SqlDataReader

        ' br is the index of the last filled slot. It starts at -1 so the first row lands at index
        ' 0. The array starts with 101 slots (0 to 100).
        br = -1 : maxBr = 100
        ReDim bStavki(maxBr)

        With sqlCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniFKlucDet"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Kluc", pSifra_Kluc))
        End With
        sqlRead = sqlCmd.ExecuteReader
        With sqlRead
            While .Read()
                br = br + 1
                ' Example: on the 102nd row br becomes 101, which exceeds 100. maxBr then becomes
                ' 200 and the array grows to 201 slots, keeping the rows already read.
                If br > maxBr Then
                    maxBr = maxBr + 100
                    ReDim Preserve bStavki(maxBr)
                End If
                With bStavki(br)
                    .Tip_Podatok = Konv.ObjVoStr(sqlRead.Item("Tip_Podatok"))
                    .Sifra_Podatok = Konv.ObjVoStr(sqlRead.Item("Sifra_Podatok"))
                    .Procent_Kluc = Konv.ObjVoDec(sqlRead.Item("Procent_Kluc"))
                    .ZabelKluc = Konv.ObjVoStr(sqlRead.Item("ZabelKluc"))
                End With

            End While
            .Close()
        End With
        ' Trims the array to exactly br+1 elements. With no rows br is -1, which gives the same
        ' empty array that DrugoReset produces.
        ReDim Preserve bStavki(br)
    End Sub

	Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef pSifra_Kluc As String)
        With MojCmd
			pSifra_Kluc = pSifra_Kluc
			.CommandText = "sp_PodigniFKluc"
			.Parameters.Clear()
			.Parameters.Add(New SqlParameter("@Sifra_Kluc", pSifra_Kluc))
        End With
    End Sub

	''' <summary>
	''' Adds the four header parameters shared by insert and update. Here the key is passed through
	''' Konv.ObjVoInt, while the other procedures in this class receive it as the string.
	''' </summary>
	Private Sub ParamZaednicki(ByVal MojCmd As SqlCommand)
		With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_Kluc", Konv.ObjVoInt(bSifra_Kluc)))
            .Parameters.Add(New SqlParameter("@ImeKluc", bImeKluc))
            .Parameters.Add(New SqlParameter("@Kto_Anal", bKto_Anal))
            .Parameters.Add(New SqlParameter("@DPKluc", bDPKluc))
        End With
	End Sub

	' Zacuvaj i Izmeni ...............................
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
		With MojCmd
            ' Insert and update differ only in the procedure name. Both clear the parameters
            ' before ParamZaednicki appends, so parameters from an earlier call are not carried
            ' over.
            .CommandText = "SP_ZacuvajFKluc"
            .Parameters.Clear()
			ParamZaednicki(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
		With MojCmd
            .CommandText = "SP_IzmeniFKluc"
            .Parameters.Clear()
			ParamZaednicki(MojCmd)
        End With
    End Sub

	' Brisenje ........................................
	Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
		' Deletes only the header row by key. The detail rows are removed separately by
		' DodatnoBrisi.
		With MojCmd
            .CommandType = CommandType.StoredProcedure
			.CommandText = "SP_BrisiFKluc"
			.Parameters.Clear()
			.Parameters.Add(New SqlParameter("@Sifra_Kluc", bSifra_Kluc))
		End With
	End Sub

	''' <summary>
	''' Checks run in a fixed order and stop at the first failure: undefined state, then empty key,
	''' then empty name. The messages are built from strings looked up through resTek.GetStrRob.
	''' </summary>
	Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
		' VoRed tuka go koristime za proverka na polinjata:
		' polinjata mora da bidat ispolneti
		Dim Rab As String = resTek.GetStrRob("nevneseno")
		Dim Pole As String = resTek.GetStrRob("pole")
		Dim Nevneseno As String = ""

		If eSostojba = SostDataObj.Nedefiniran Then
			NasaGreska.Poraka = "Nedefiniran"
			Return False
		End If
        If bSifra_Kluc = "" Then
            NasaGreska.Poraka = resTek.GetStrRob("neokpole") & " " & resTek.GetStrRob("m-sifra")
            Return False
        End If
        If bImeKluc = "" Then
            Nevneseno = resTek.GetStrRob("ImeKluc")
        End If

		' Only one missing field is reported. The message is the three strings joined with no
		' separators.
		If Nevneseno <> "" Then
			NasaGreska.Poraka = Rab & Pole & Nevneseno
			Return False
		End If

		' Polinjata se ispolneti, zatoa
		' proverkata za VoRed VRACA TRUE
		Return True
	End Function


	' Podigni ........................................
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        ' Copies the header columns from the current reader row, and overwrites the key only when
        ' DaliSifra is True. A failure such as a missing column is shown in a message box and
        ' swallowed, so fields read before the failure keep their new values.
        Try
            With sqlRead
                If DaliSifra Then bSifra_Kluc = Convert.ToString(.Item("Sifra_Kluc")).Trim()
                bImeKluc = Convert.ToString(.Item("ImeKluc")).Trim()
                bKto_Anal = Konv.ObjVoStr(.Item("Kto_Anal"))
                bDPKluc = Konv.ObjVoStr(.Item("DPKluc"))
            End With
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

#End Region

#Region " -=-=-= Properties =-=-=- "
	Public ReadOnly Property Sifra_Kluc() As String
		Get
            Return bSifra_Kluc
		End Get
	End Property

	Public Property ImeKluc() As String
		Get
			Return bImeKluc
		End Get
		Set(ByVal Value As String)
			' The value is trimmed, and ObrabCepnat(True) runs only on a real change. Assigning "
			' Ime " over "Ime" therefore does nothing.
			Dim NovaVrednost As String
			NovaVrednost = Trim(Value)
			If NovaVrednost <> bImeKluc Then
				bImeKluc = NovaVrednost
                ObrabCepnat(True)
			End If
		End Set
	End Property

    Public Property Kto_Anal() As String
        Get
            Return bKto_Anal
        End Get
        Set(ByVal Value As String)
            ' The stored value is upper-cased, for example "abc" is kept as "ABC". ObrabCepnat
            ' runs whenever the incoming value differs from the stored one.
            If Value <> bKto_Anal Then
                bKto_Anal = UCase(Value)
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property DPKluc() As String
        Get
            Return bDPKluc
        End Get
        Set(ByVal Value As String)
            If Value <> bDPKluc Then
                bDPKluc = UCase(Value)
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the live array rather than a copy. Editing its elements changes this
    ''' object directly, without any call to ObrabCepnat.
    ''' </summary>
    Public Property Stavki() As StFkluc()
        ' Profil vo memorijata, stavki .....................
        ' ===================================================
        Get
            Return bStavki
        End Get
        Set(ByVal Value As StFkluc())
            If Value Is Nothing Then
                bStavki = Nothing
                Exit Property
            End If
            Dim VisUBnd, iEl As Integer
            VisUBnd = UBound(Value)
            ' The setter copies element by element and reallocates only when the length differs,
            ' so the caller's array is not shared afterward. An empty array gives UBound -1, and
            ' the copy loop does not run.
            If bStavki Is Nothing OrElse Value.Length <> bStavki.Length Then
                ReDim bStavki(VisUBnd)
            End If
            For iEl = 0 To VisUBnd
                bStavki(iEl) = Value(iEl)
            Next
        End Set
    End Property
#End Region

#Region " -=-=-= Custom =-=-=- "
    ''' <summary>
    ''' Loads the record by key into a separate instance and returns its ImeKluc. It returns an
    ''' empty string when Podigni does not return True.
    ''' </summary>
    Public Shared Function ImeDaj(ByVal wSifra As String) As String
        ' Zema naziv na daden FKluc preku sifra
        ' ---
        Dim NasaGreska As Greski
        Dim Fkluc As BazaFKluc

        Fkluc = New BazaFKluc
        If Fkluc.Podigni(wSifra, PodigniOpcii.Postoecki, NasaGreska) = True Then
            Return Fkluc.ImeKluc
        Else
            Return ""
        End If
    End Function
#End Region

End Class
