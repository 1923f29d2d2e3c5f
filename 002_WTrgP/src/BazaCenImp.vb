''' <summary>
''' Holds one price list identified by three codes: Sifra_VidDog, Sifra_Vernost and an optional
''' Sif_GrOrg, with its item rows kept in bStavCenImp, and moves both through stored procedures.
''' Setting any key property to a new value reloads the list through SebePodigni once KompletenKluc
''' holds. Loading runs sp_PodigniCenImp, and SmestiCeni turns each reader row into an array
''' element. Saving the items deletes every row under the key with sp_BrisiCenImp, then inserts each
''' item with sp_ZacuvajCenImp, while the header commands only point at SP_ZacuvajNisto. ParamKluc
''' supplies the key parameters to every item command.
''' </summary>
Public Class BazaCenImp
    Inherits BazaOpstObj
    'DodeliOdObj:       Nov zapis kaj nasleduvaci objekti koi go smestuvaat vo polinja
    '                   vo objekt. Zadolzitelno e da se implementira vo nasleduvaci klasi
    Public Event DodeliOdObj()

    Public Overrides Function InternoIme() As String
        Return "CenImp"
    End Function

    Public Overrides Sub DrugoReset()
        ' Erase leaves bStavCenImp as Nothing, which DodatnoNov reads as nothing to insert.
        Erase bStavCenImp
        RaiseEvent DodeliOdObj()
    End Sub
    '---------------------------------
    Public Structure StavCenImp
        ''' <summary>
        ''' Row key: DodatnoNov skips rows whose Sifra_Art is empty, so a blank array slot is never
        ''' written.
        ''' </summary>
        Dim Sifra_Art As String 'kluc
        Dim ImeArt As String
        ''' <summary>
        ''' A date equal to Konv.DefDatum means no date. It is sent as DBNull, and a DBNull read
        ''' back becomes Konv.DefDatum again, so the value survives a save and reload.
        ''' </summary>
        Dim PocDatum As Date 'ova ima smisla da moze da se vnesuva crten vo cenopisot
        Dim Cena As Decimal
        Dim Subvencija As Decimal
        Dim SlobSubvenc As String
        Dim PocDatum2 As Date
        Dim KrajDatum2 As Date
        Dim Cena2 As Decimal
        Dim SlobSubvenc2 As String
    End Structure
    '---------------------------------

    Protected Overrides Sub KlucReset()
        ' With Sifra_VidDog and Sifra_Vernost empty, KompletenKluc is False, so the property
        ' setters store values without reloading until both are set again.
        bSifVidDog = ""
        bSifVernost = ""
        bSifGrOrg = ""
    End Sub


    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        ' Only the group code comes from the single code. Sifra_VidDog and Sifra_Vernost keep
        ' their current values.
        bSifGrOrg = Sifra
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' ParamKluc runs inside the loop because it clears the parameter list, so the item parameters
    ''' from the previous row don't pile up. Returns True whenever the loop finishes, and a failing
    ''' ExecuteNonQuery throws instead.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim j%

        If bStavCenImp IsNot Nothing Then
            With MojCmd
                .CommandType = CommandType.StoredProcedure
                For j = 0 To UBound(bStavCenImp)
                    '-----------------------
                    If bStavCenImp(j).Sifra_Art <> "" Then
                        .CommandText = "sp_ZacuvajCenImp"
                        ParamKluc(MojCmd) 'vo ovoj slucaj ist vo ins i upd
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bStavCenImp(j).Sifra_Art))
                        ' IIf returns Object, so either DBNull or the boxed Date reaches the
                        ' parameter. The same pattern is used for the other two dates.
                        .Parameters.Add(New SqlClient.SqlParameter("@PocDatum", IIf(bStavCenImp(j).PocDatum = Konv.DefDatum, DBNull.Value, bStavCenImp(j).PocDatum)))
                        .Parameters.Add(New SqlClient.SqlParameter("@Cena", bStavCenImp(j).Cena))
                        .Parameters.Add(New SqlClient.SqlParameter("@Subvencija", bStavCenImp(j).Subvencija))
                        .Parameters.Add(New SqlClient.SqlParameter("@SlobSubvenc", bStavCenImp(j).SlobSubvenc))
                        .Parameters.Add(New SqlClient.SqlParameter("@PocDatum2", IIf(bStavCenImp(j).PocDatum2 = Konv.DefDatum, DBNull.Value, bStavCenImp(j).PocDatum2)))
                        .Parameters.Add(New SqlClient.SqlParameter("@KrajDatum2", IIf(bStavCenImp(j).KrajDatum2 = Konv.DefDatum, DBNull.Value, bStavCenImp(j).KrajDatum2)))
                        .Parameters.Add(New SqlClient.SqlParameter("@Cena2", bStavCenImp(j).Cena2))
                        .Parameters.Add(New SqlClient.SqlParameter("@SlobSubvenc2", bStavCenImp(j).SlobSubvenc2))
                        .ExecuteNonQuery()
                    End If
                Next
            End With
        End If

        Return True
    End Function

    ''' <summary>
    ''' Items are replaced wholesale: all rows under the key are deleted, then the current array is
    ''' reinserted. Reversing the order would delete the freshly inserted rows.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        'ovde se brise so andsebrisi i se vnesuvaat izmeneti
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True
    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        '-----------------------
        'sp_BrisiCenImp
        '	@Sifra_VidDog varchar(2),
        '	@Sifra_Vernost varchar(2), 
        '	@Sif_GrOrg varchar(2)

        '-----------------------
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_BrisiCenImp"
            ' The delete needs only the three key parameters, and ParamKluc clears any earlier
            ' ones first.
            ParamKluc(MojCmd) 'vo ovoj slucaj ist vo ins i upd
            .ExecuteNonQuery()
        End With
        Return True
    End Function

    ''' <summary>
    ''' Runs on the caller's connection and closes the reader after SmestiCeni has read it to the
    ''' end.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
        Dim MojCmd As New SqlClient.SqlCommand, sqlRead As SqlClient.SqlDataReader
        '-----------------------
        'sp_PodigniCenImp
        '	@Sifra_VidDog varchar(2), 
        '	@Sifra_Vernost varchar(2), 
        '	@Sif_GrOrg varchar(2) = NULL
        'na seopsta
        '-----------------------
        With MojCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniCenImp"
            'dodava sifra
            ParamKluc(MojCmd)
        End With
        sqlRead = MojCmd.ExecuteReader
        Me.SmestiCeni(sqlRead)
        sqlRead.Close()
    End Sub
    ''' <summary>
    ''' The SebePodigni flag is ignored here. The key always comes from the object's own fields
    ''' through ParamKluc.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        '-----------------------
        'sp_PodigniCenImp
        '	@Sifra_VidDog varchar(2), 
        '	@Sifra_Vernost varchar(2), 
        '	@Sif_GrOrg varchar(2) = NULL
        'na seopsta
        '-----------------------
        With MojCmd
            .CommandText = "sp_PodigniCenImp"
            'dodava sifra
            ParamKluc(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        ParamOpst(MojCmd)
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        ParamOpst(MojCmd)
    End Sub
    ''' <summary>
    ''' Shared by ParamNov, ParamIzm and ParamBrisi: the header command carries no parameters, and
    ''' the real writes happen in the Dodatno methods.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "SP_ZacuvajNisto"
            .Parameters.Clear()

        End With

    End Sub
    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_VidDog", bSifVidDog))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Vernost", bSifVernost))
            ' An empty group code goes as DBNull, which the procedure header declares as optional
            ' with default NULL. The other two codes are sent as they are, even when empty.
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", IIf(bSifGrOrg = "", DBNull.Value, bSifGrOrg)))

        End With
    End Sub


    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        ParamOpst(MojCmd)
    End Sub

    ''' <summary>
    ''' Only eSostojba is checked, so key fields and item rows are not validated here.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean 'samo proverka od nivo na red
        Dim sGrOrg As String = resTek.GetStrRob("nevneseno"), sPole As String = resTek.GetStrRob("pole")
        Dim pEx As String = ""
        '-----------------

        If eSostojba = SostDataObj.Nedefiniran Then NasaGreska.Poraka = "Nedefiniran" : Return False

        If pEx <> "" Then NasaGreska.Poraka = sGrOrg & sPole & pEx : Return False

        '-----------------

        Return True
    End Function


    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        ' GledajBroj is not used. Sif_GrOrg is not required because it may be NULL in the
        ' procedures.
        If bSifVidDog = "" OrElse bSifVernost = "" Then Return False
        Return True
    End Function

    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski
        ' Reloads under the current key with PostoiNepostoi, and the Boolean result and error
        ' details are not used by the setters.
        Return Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)

        Try

            ' Konv.ObjVoStr reads the group code, which may be NULL. An exception is shown in a
            ' message box and swallowed, so a missing column can leave the key partly filled.
            If DaliSifra Then
                bSifGrOrg = Konv.ObjVoStr(sqlRead("Sif_GrOrg"))
                bSifVidDog = Convert.ToString(sqlRead("Sifra_VidDog"))
                bSifVernost = Convert.ToString(sqlRead("Sifra_Vernost"))
            End If
        Catch Ex As Exception
            MsgBox(Ex.Message & Ex.Source & Ex.GetBaseException.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Capacity starts at 51 slots (0..50) and grows by 50. For 120 rows, indx 51 grows it to
    ''' 0..100 and indx 101 to 0..150, then it is trimmed to 0..119. Zero rows leave the array as
    ''' Nothing.
    ''' </summary>
    Private Sub SmestiCeni(ByVal sqlReadbark As SqlClient.SqlDataReader)
        Dim indx As Integer, perc As Integer = 50
        indx = -1
        ReDim bStavCenImp(perc)

        Do While sqlReadbark.Read
            indx = indx + 1
            If indx > perc Then
                perc = perc + 50
                ReDim Preserve bStavCenImp(perc)
            End If
            bStavCenImp(indx).Sifra_Art = Convert.ToString(sqlReadbark("Sifra_Art"))
            bStavCenImp(indx).ImeArt = Konv.ObjVoStr(sqlReadbark("ImeArt"))
            bStavCenImp(indx).Cena = Konv.ObjVoDec(sqlReadbark("Cena"))
            If Not sqlReadbark("PocDatum") Is DBNull.Value Then bStavCenImp(indx).PocDatum = Convert.ToDateTime(sqlReadbark("PocDatum")) Else bStavCenImp(indx).PocDatum = Konv.DefDatum
            bStavCenImp(indx).Subvencija = Konv.ObjVoDec(sqlReadbark("Subvencija"))
            bStavCenImp(indx).SlobSubvenc = Konv.ObjVoStr(sqlReadbark("SlobSubvenc"))
            bStavCenImp(indx).Cena2 = Konv.ObjVoDec(sqlReadbark("Cena2"))
            If Not sqlReadbark("PocDatum2") Is DBNull.Value Then bStavCenImp(indx).PocDatum2 = Convert.ToDateTime(sqlReadbark("PocDatum2")) Else bStavCenImp(indx).PocDatum2 = Konv.DefDatum
            If Not sqlReadbark("KrajDatum2") Is DBNull.Value Then bStavCenImp(indx).KrajDatum2 = Convert.ToDateTime(sqlReadbark("KrajDatum2")) Else bStavCenImp(indx).KrajDatum2 = Konv.DefDatum
            bStavCenImp(indx).SlobSubvenc2 = Konv.ObjVoStr(sqlReadbark("SlobSubvenc2"))


        Loop
        '------------------------------------
        If indx < 0 Then
            Erase bStavCenImp
        Else
            ReDim Preserve bStavCenImp(indx)
        End If
    End Sub


    'brojki i null
    Private bSifVidDog As String
    Private bSifVernost As String
    Private bSifGrOrg As String


    Public Property Sif_GrOrg() As String
        Get
            Return bSifGrOrg
        End Get
        Set(ByVal Value As String)
            ' Reloads only on a real change with a complete key, so setting Sif_GrOrg before the
            ' other two codes just stores it.
            If Value <> bSifGrOrg Then
                bSifGrOrg = Value
                If Me.KompletenKluc(True) Then Me.SebePodigni()
            End If
        End Set
    End Property

    Public Property Sifra_VidDog() As String
        Get
            Return bSifVidDog
        End Get
        Set(ByVal Value As String)
            If Value <> bSifVidDog Then
                bSifVidDog = Value
                If Me.KompletenKluc(True) Then Me.SebePodigni()
            End If
        End Set
    End Property
    Public Property Sifra_Vernost() As String
        Get
            Return bSifVernost
        End Get
        Set(ByVal Value As String)
            If Value <> bSifVernost Then
                bSifVernost = Value
                If Me.KompletenKluc(True) Then Me.SebePodigni()
            End If
        End Set
    End Property

    '-----------------------

    Private bStavCenImp() As StavCenImp
    ''' <summary>
    ''' The getter hands out the internal array, so callers that change elements change this
    ''' object's state without passing through the setter.
    ''' </summary>
    Public Property StavkiCeni() As StavCenImp()
        Get
            Return bStavCenImp
        End Get
        Set(ByVal Value As StavCenImp())
            If Value Is Nothing Then bStavCenImp = Nothing : Exit Property

            ' An empty array gives UBound -1, so NovaVr is empty and the loop below does not run.
            Dim nNovaDim% = UBound(Value)

            Dim i As Integer, NovaVr() As StavCenImp
            ReDim NovaVr(nNovaDim)
            ' Copies the caller's elements so later edits to their array don't reach bStavCenImp.
            Array.Copy(Value, NovaVr, nNovaDim + 1)

            If bStavCenImp Is Nothing OrElse NovaVr.Length <> bStavCenImp.Length Then
                ' ReDim without Preserve resets every element to its default, so after a size
                ' change each row that differs from an empty structure is copied in.
                ReDim bStavCenImp(nNovaDim)
            End If

            For i = 0 To nNovaDim
                If Not NovaVr(i).Equals(bStavCenImp(i)) Then
                    bStavCenImp(i) = NovaVr(i)
                    ' Called once per changed row. For the same three rows with one new price, it
                    ' runs once, and for identical rows not at all.
                    Me.ObrabCepnat(True)
                End If
            Next
        End Set
    End Property
End Class
