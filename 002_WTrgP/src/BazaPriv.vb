''' <summary>
''' Holds the privileges of one user group, keyed by bGrupa, as a jagged array of Privilegija with
''' one inner array per menu. PolniPrivilegii builds that array from the MeniDef menu definitions
''' and resets every flag to "N", so it must run before a load. Otherwise the loops in
''' AzurPrivOdBaza and DefaultPrivilegii find nothing to fill. Loading reads every operation's
''' default first and then lays the group's stored rows over it. Saving deletes all of the group's
''' rows and rewrites only the entries chosen by the test in DodatnoNov. The main-record procedures
''' carry no parameters, so all the real work happens in the Dodatno* overrides.
''' </summary>
Public Class BazaPriv
	Inherits BazaOpstObj

#Region " Definicija ... Promenlivi, Strtuktura ... "
	''' <summary>
	''' One entry per operation. The flags hold "D" or "N", and DodatnoNov may blank some of them to
	''' "" before writing. Gener_Moze and Gener_NeMoze are a blanket allow or deny that replaces the
	''' four separate rights.
	''' </summary>
	Public Structure Privilegija
		Public Operacija As String
		Public Operac_DefMoze As String
		Public Gener_Moze As String
		Public Gener_NeMoze As String
		Public Vnes As String
		Public Izmena As String
		Public Brisenje As String
		Public Pregled As String
		Public NaEkranPrez() As OpstCheckBox
	End Structure

	''' <summary>
	''' The outer index is the menu slot, filled from 0 upward. Every loop over an inner array
	''' starts at index 1, so element 0 of each menu is left untouched.
	''' </summary>
	Private bSitePrivil()() As Privilegija
	Private bGrupa As String
	''' <summary>
	''' Set only by the Podigni overload, alongside bGrupa.
	''' </summary>
	Private pGrupa As String
#End Region

#Region " Konstr/Destruktor ... "
#End Region

#Region " Javni Nastani od Objekt ... "
	Public Event SmenetBroj()
	Public Event DodeliOdObj()
#End Region

#Region " Implementacija na postoeci apstraktni methodi "
	Public Overrides Function InternoIme() As String
		InternoIme = "Privilegii"
	End Function

    Protected Overrides Sub KlucReset()
        bGrupa = ""
    End Sub

	Protected Overrides Sub SmestiKluc(ByVal ID As String)
        bGrupa = ID
    End Sub

	Public Overrides Sub DrugoReset()
		DefaultPrivilegii()
		RaiseEvent DodeliOdObj()
	End Sub

	Protected Overrides Sub DodatnoRaise()
		RaiseEvent DodeliOdObj()
	End Sub

	'BazaOpstObj metodi
	Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
			' The group record itself has nothing to store, so insert and update run a
			' parameterless procedure; privilege rows are written in DodatnoNov and DodatnoIzm.
			.CommandText = "SP_ZacuvajNisto"
			ParamOpst(MojCmd)
		End With
	End Sub
	Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
			.CommandText = "SP_ZacuvajNisto"
			ParamOpst(MojCmd)
		End With
	End Sub
    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
        End With
    End Sub
	Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
			.CommandText = "sp_ZacuvajNisto"
			.Parameters.Clear()
		End With
	End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        ' Always passes; the empty-group check is in KompletenKluc instead.
        Return True
    End Function
	Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
		Dim TmpIzn As Integer = -1
		Try
			If DaliSifra Then
			End If
		Catch ex As Exception
            MsgBox(ex.Message + ex.Source + ex.GetBaseException.ToString)
		End Try
    End Sub
	Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)

		Dim MojCmd As New SqlClient.SqlCommand
		Dim MojReader, ptReader As SqlClient.SqlDataReader
		With MojCmd
			.Connection = cnTek
			.CommandType = CommandType.StoredProcedure
			' The first pass marks the defaults from every operation's Dozv_Def. The second pass
			' overlays the group's own rows, so an explicit group value wins over the default.
			.CommandText = "sp_PodigniOperaciiSite"
			.Parameters.Clear()
		End With
		MojReader = MojCmd.ExecuteReader
		With MojReader
			While .Read
				AzurPrivOdBaza(MojReader, True)
			End While
			.Close()
		End With
		'
		With MojCmd
			.Connection = cnTek
			.CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniPrivilegii"
			.Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_GrKor", bGrupa))
		End With
		MojReader = MojCmd.ExecuteReader
		With MojReader
			While .Read
				AzurPrivOdBaza(MojReader, False)
			End While
			.Close()
		End With

		' Raised once, after both passes have finished.
		RaiseEvent DodeliOdObj()

	End Sub

#End Region

	Private Sub AzurPrivOdBaza(ByVal sqlReader As SqlClient.SqlDataReader, ByVal OdOper As Boolean)

		Dim I, J As Integer
		Dim stBrisenje, stGenerMoze, stIzmena, stPregled, stVnes As String
        ' Rows whose Operacija matches no entry are ignored. Exit For leaves only the inner loop,
        ' so an operation listed under several menus is updated in each of them.
        Dim rOperacija As String = Convert.ToString(sqlReader("Operacija")).Trim

		If bSitePrivil Is Nothing Then GoTo IzlezAzurPriv

		For I = 0 To bSitePrivil.GetUpperBound(0)
			With bSitePrivil(I)
				If Not bSitePrivil(I) Is Nothing Then

                    For J = 1 To UBound(bSitePrivil(I))
                        If bSitePrivil(I)(J).Operacija = rOperacija Then

                            If OdOper Then
                                stGenerMoze = Convert.ToString(sqlReader("Dozv_Def"))
                                AzurPrivOdOperacii(bSitePrivil(I)(J), stGenerMoze)
                            Else
                                stGenerMoze = Konv.ObjVoStr(sqlReader("Gener_Moze"))

                                stVnes = Konv.ObjVoStr(sqlReader("vnes"))
                                stIzmena = Konv.ObjVoStr(sqlReader("izmena"))
                                stBrisenje = Konv.ObjVoStr(sqlReader("brisenje"))
                                stPregled = Konv.ObjVoStr(sqlReader("pregled"))

                                AzurPrivOdPrivilegii(bSitePrivil(I)(J), stGenerMoze, stVnes, stIzmena, stBrisenje, stPregled)
                            End If
                            Exit For
                        End If
                    Next
				End If
			End With
		Next
IzlezAzurPriv:
	End Sub

	Private Sub AzurPrivOdOperacii(ByRef acTekPole As Privilegija, _
		ByVal rGenerMoze As String)

		' Only "D" changes anything; other values keep the "N" set by DefaultPrivilegii.
		' Gener_Moze is raised as well, so a default-allowed operation starts out allowed.
		If rGenerMoze = "D" Then
			acTekPole.Operac_DefMoze = "D"
			acTekPole.Gener_Moze = "D"
		End If
	End Sub

	Private Sub AzurPrivOdPrivilegii(ByRef acTekPole As Privilegija, _
		ByVal rGenerMoze As String, ByVal rVnes As String, ByVal rIzm As String, ByVal rBrs As String, ByVal rPrg As String)

		' The four separate rights are replaced only in the last branch; with a blanket "D" or "N"
		' they keep their earlier values. Example: Gener_Moze "", vnes "D", the others "N" gives
		' both blanket flags "N", Vnes "D" and the other three rights "N".
		If rGenerMoze = "D" Then
			acTekPole.Gener_Moze = "D"
			acTekPole.Gener_NeMoze = "N"
		ElseIf rGenerMoze = "N" Then
			acTekPole.Gener_Moze = "N"
			acTekPole.Gener_NeMoze = "D"
		Else
			acTekPole.Gener_Moze = "N"
			acTekPole.Gener_NeMoze = "N"
			If rVnes = "D" Then
				acTekPole.Vnes = "D"
			Else
                    acTekPole.Vnes = "N"
            End If
			If rIzm = "D" Then
				acTekPole.Izmena = "D"
			Else
                    acTekPole.Izmena = "N"
            End If
			If rBrs = "D" Then
				acTekPole.Brisenje = "D"
			Else
                    acTekPole.Brisenje = "N"
            End If
			If rPrg = "D" Then
				acTekPole.Pregled = "D"
			Else
                    acTekPole.Pregled = "N"
            End If
		End If
	End Sub

	' ________________________ Grupa Pristap Methodi _____________________________

	Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
		With MojCmd
            ' Load command for the main object; it has no parameters because the privileges are
            ' read in PodigniDodatno.
            .CommandText = "sp_PodigniOperacija"
			.Parameters.Clear()
		End With
	End Sub

	Protected Overrides Function DodatnoNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean

		Dim I, J As Integer
		With MojCmd
			For I = 0 To bSitePrivil.GetUpperBound(0)
				With bSitePrivil(I)
					If Not bSitePrivil(I) Is Nothing Then
                        For J = 1 To UBound(bSitePrivil(I))
                            ' A row is written only when Gener_Moze differs from the operation
                            ' default, when that default is neither "D" nor "N", or when a default
                            ' "N" carries a separate right set to "D". Example:
                            ' default "D" with Gener_Moze "D" is skipped; default "D" with
                            ' Gener_Moze "N" is written.
                            If Not (bSitePrivil(I)(J).Operac_DefMoze = bSitePrivil(I)(J).Gener_Moze And (bSitePrivil(I)(J).Operac_DefMoze = "D" Or (bSitePrivil(I)(J).Operac_DefMoze = "N" And (bSitePrivil(I)(J).Gener_NeMoze = "D" Or (bSitePrivil(I)(J).Vnes <> "D" And bSitePrivil(I)(J).Izmena <> "D" And bSitePrivil(I)(J).Brisenje <> "D" And bSitePrivil(I)(J).Pregled <> "D"))))) Then
                                ' If neither blanket flag is "D", the rights are stored separately
                                ' and Gener_Moze is sent empty. Otherwise the four rights are
                                ' blanked, and a deny becomes Gener_Moze "N". Example: Gener_Moze
                                ' "N" with Gener_NeMoze "D" is sent as "N" with four empty rights.
                                ' These changes stay in the in-memory array after the save.
                                If Not (bSitePrivil(I)(J).Gener_Moze = "D" Or bSitePrivil(I)(J).Gener_NeMoze = "D") Then
                                    bSitePrivil(I)(J).Gener_Moze = ""
                                Else
                                    bSitePrivil(I)(J).Vnes = ""
                                    bSitePrivil(I)(J).Izmena = ""
                                    bSitePrivil(I)(J).Brisenje = ""
                                    bSitePrivil(I)(J).Pregled = ""
                                    If bSitePrivil(I)(J).Gener_NeMoze = "D" Then
                                        bSitePrivil(I)(J).Gener_Moze = "N"
                                    End If
                                End If

                                ' The caller's command is reused, so afterwards its text and
                                ' parameters are those of the last row written.
                                MojCmd.CommandText = "sp_ZacuvajPrivilegija"
                                MojCmd.Parameters.Clear()
                                MojCmd.Parameters.Add(New SqlClient.SqlParameter("@Sifra_GrKor", bGrupa))
                                MojCmd.Parameters.Add(New SqlClient.SqlParameter("@Operacija", bSitePrivil(I)(J).Operacija))
                                MojCmd.Parameters.Add(New SqlClient.SqlParameter("@Gener_moze", bSitePrivil(I)(J).Gener_Moze))
                                MojCmd.Parameters.Add(New SqlClient.SqlParameter("@Vnes", bSitePrivil(I)(J).Vnes))
                                MojCmd.Parameters.Add(New SqlClient.SqlParameter("@Izmena", bSitePrivil(I)(J).Izmena))
                                MojCmd.Parameters.Add(New SqlClient.SqlParameter("@Brisenje", bSitePrivil(I)(J).Brisenje))
                                MojCmd.Parameters.Add(New SqlClient.SqlParameter("@Pregled", bSitePrivil(I)(J).Pregled))
                                MojCmd.ExecuteNonQuery()
                            End If
                        Next
					End If
				End With
			Next
		End With
		Return True

	End Function

	Protected Overrides Function DodatnoIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
		' Update is delete-then-insert: every row for the group is removed, then the selected
		' entries are written again.
		DodatnoBrisi(MojCmd)
		DodatnoNov(MojCmd)
		Return True
	End Function

	Protected Overrides Function DodatnoBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
		With MojCmd
            .CommandText = "sp_BrisiPrivilegii"
			.Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_GrKor", bGrupa))
			.ExecuteNonQuery()
        End With
        Return True
    End Function

	'_____________Dodadeno za Privilegii, za da ne zacuvuva prazen Kluc _____________

	Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
		' A blank or whitespace group counts as incomplete whatever GledajBroj is.
		If bGrupa.Trim = "" Then Return False
		Return True
	End Function

	Public Overloads Function Podigni(ByVal Grupa As String, ByVal StaviPrazniSamoZaMesto As String, _
		ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean

		' The key is set before the base Podigni runs, so that PodigniDodatno reads this group.
		pGrupa = Grupa
		bGrupa = Grupa

        Dim VoRedul As Boolean = Podigni(False, OpcPostoi, NasaGreska)
        Return VoRedul

    End Function

    Private Function SebePodigni() As Boolean
		Dim NasaGreska As Greski
        ' Loads with PostoiNepostoi and returns only the Boolean result; the error object is not
        ' passed back to any caller.
        Dim VoRedul As Boolean = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
        Return VoRedul
	End Function

    ' ________________________ Default Bazni Methodi _____________________________

    Private Sub DefaultPrivilegii()

        Dim I, J As Integer

        If bSitePrivil Is Nothing Then GoTo IzlezDefPriv
        For I = 0 To bSitePrivil.GetUpperBound(0)
            With bSitePrivil(I)
                If Not bSitePrivil(I) Is Nothing Then
                    For J = 1 To UBound(bSitePrivil(I))
                        ' Every flag, the default included, starts as "N", so only loaded data can
                        ' grant a right.
                        bSitePrivil(I)(J).Operac_DefMoze = "N"
                        bSitePrivil(I)(J).Gener_Moze = "N"
                        bSitePrivil(I)(J).Gener_NeMoze = "N"
                        bSitePrivil(I)(J).Vnes = "N"
                        bSitePrivil(I)(J).Izmena = "N"
                        bSitePrivil(I)(J).Brisenje = "N"
                        bSitePrivil(I)(J).Pregled = "N"
                    Next
                End If
            End With
        Next
IzlezDefPriv:
    End Sub

	Public Sub PolniPrivilegii()

		Dim EdnoStaticnoMeni As String()()
		Dim EdnoStaticnoMeni2 As String()()
        ' The main menus are always used; the additional menus are kept only when they appear in
        ' the options from DajSiteMoznosti.
        EdnoStaticnoMeni = MeniDef.MdiMeniDefinicija
        EdnoStaticnoMeni2 = MeniDef.MdiMeniDodatniDefinicija

        Dim Index As Integer
        Dim BroiPodmeni As Integer = -1

        Dim acSiteDodatniMoznosti() As String

        Call MeniDef.DajSiteMoznosti(acSiteDodatniMoznosti)
		' Size is the main menus' upper bound plus the option count, and ReDim gives one slot
		' more. Example: 5 main menus (upper bound 4) and 3 options give BrojMeni 7, which is 8
		' slots.
		Dim BrojMeni As Integer = EdnoStaticnoMeni.GetUpperBound(0) + _
			(acSiteDodatniMoznosti.GetUpperBound(0) + 1)

		ReDim bSitePrivil(BrojMeni)

        ' BroiPodmeni is passed ByRef, so the second call carries on from the slot after the first
        ' call's last one.
        Polni_Grupa_Privilegii(EdnoStaticnoMeni, BroiPodmeni, False, acSiteDodatniMoznosti)
        Polni_Grupa_Privilegii(EdnoStaticnoMeni2, BroiPodmeni, True, acSiteDodatniMoznosti)
        ' Newly built entries have empty flags, so the defaults are applied only after both groups
        ' are filled.
        DefaultPrivilegii()

    End Sub

	Private Sub Polni_Grupa_Privilegii(ByVal acMeni()() As String, ByRef Popolneti As Integer, ByVal Opcionite As Boolean, ByVal acSiteDodatniMoznosti() As String)
		Dim Index As Integer

		For Index = 0 To acMeni.GetUpperBound(0)
            ' Main menus pass unconditionally through the Not Opcionite short-circuit.
            If Not Opcionite OrElse GoKoristimeMenito(acMeni(Index), acSiteDodatniMoznosti) Then
                Popolneti = Popolneti + 1
                Polni_1_Privilegii(acMeni(Index), Popolneti)
            End If
        Next

    End Sub

	Private Function GoKoristimeMenito(ByVal EdnoMeni As String(), _
		ByVal acSiteDodatniMoznosti() As String) As Boolean

		Try
            ' A menu is identified by its first element, matched exactly by Array.IndexOf. Any
            ' exception, such as an empty menu or a Nothing options array, keeps the menu.
            Dim rDodatnoMeni As String = EdnoMeni(0)

            If Array.IndexOf(acSiteDodatniMoznosti, rDodatnoMeni) >= 0 Then
                Return True
            Else
                Return False
            End If

    Catch ex As Exception
    End Try

    Return True

    End Function

	Private Sub Polni_1_Privilegii(ByVal EdnoMeni() As String, ByVal TekIndex As Integer)
		Dim acTekPolinja() As Privilegija
		Dim Index As Integer
		Dim TekOper As String
		Dim BroiPriv As Integer = -1

		For Index = 0 To EdnoMeni.GetUpperBound(0)
            TekOper = EdnoMeni(Index)

            ' Entries ending in "+" and a lone "-" get no privilege entry.
            If TekOper.EndsWith("+") OrElse TekOper = "-" Then
                GoTo ProdolziIndex
            End If

            BroiPriv = BroiPriv + 1

            ReDim Preserve acTekPolinja(BroiPriv)

            With acTekPolinja(BroiPriv)
                .Operacija = EdnoMeni(Index)
            End With
ProdolziIndex:
        Next
        ' If every entry was skipped, acTekPolinja stays Nothing, and so does this slot; the loops
        ' elsewhere test for that.
        bSitePrivil(TekIndex) = acTekPolinja
    End Sub

#Region " Javni Properties za Privilegii ... "

	' ---------------------------------------------
	' G r u p a
	' ---------------------------------------------
	Public Property Grupa() As String
		Get
			Return bGrupa
		End Get
		Set(ByVal Value As String)

			' The comparison runs before trimming. A load is triggered only when the trimmed new
			' value is non-empty.
			If Value <> bGrupa Then
				bGrupa = Value.Trim

				If bGrupa <> ("") Then
					Call SebePodigni()
				End If

			End If
		End Set
	End Property
	' ---------------------------------------------
	' S i t e P r i v i l .
	' ---------------------------------------------
	Public ReadOnly Property SitePrivil() As Privilegija()()
		Get
			' Returns the array reference itself, so callers edit the entries that DodatnoNov
			' later saves.
			Return bSitePrivil
		End Get
	End Property

#End Region

End Class
