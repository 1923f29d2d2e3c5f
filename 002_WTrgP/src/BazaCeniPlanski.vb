''' <summary>
''' Holds planned prices for a group code Sif_GrOrg from a date Vazi_Od, with one DanCena flag
''' shared by all item rows in bCeni. A load runs sp_PodigniCeniPlanski with the key in pSifGrOrg
''' and pVazi_Od, which is set either by the public Podigni overload or copied from the object's own
''' fields on a self-reload. SmestiCeni then fills bCeni and bDanCena. Saving deletes the rows for
''' the key through sp_BrisiCeniPlanski, then inserts each row with a code and a positive price
''' through sp_ZacuvajCeniPlanski. Setting Sif_GrOrg or Vazi_Od reloads whenever the group code is
''' non-empty.
''' </summary>
Public Class BazaCeniPlanski
    Inherits BazaOpstObj

    Public Event DodeliOdObj() 'nasleduvaci klasi koi imaat hierarhiski dopolnitelni (niz od) vo ovaa klasa zadolzitelno go implementiraat ovoj event

    Public Overrides Function InternoIme() As String
        Return "CeniPlanski"
    End Function

    Public Overrides Sub DrugoReset()
        Erase bCeni
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub KlucReset()
        bSifGrOrg = ""
        ' Defaults: the key date is today's date and DanCena is "N".
        bVazi_Od = Today
        bDanCena = "N"
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifGrOrg = Sifra
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim j%
        If bCeni IsNot Nothing Then
            With MojCmd
                .CommandType = CommandType.StoredProcedure
                ' Set once before the loop, because ParamZaednicki replaces only the parameters.
                .CommandText = "sp_ZacuvajCeniPlanski"
                For j = 0 To UBound(bCeni)
                    '-----------------------
                    If bCeni(j).Sifra <> "" AndAlso bCeni(j).Iznos > 0 Then
                        ParamZaednicki(MojCmd) 'vo ovoj slucaj ist vo ins i upd
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bCeni(j).Sifra))

                        .Parameters.Add(New SqlClient.SqlParameter("@Cena", bCeni(j).Iznos))
                        ' Every row is written with the same list-level bDanCena.
                        .Parameters.Add(New SqlClient.SqlParameter("@DanCena", bDanCena))
                        .ExecuteNonQuery()
                    End If
                Next
            End With
        End If

        Return True
    End Function

    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        'ovde se brise so andsebrisi i se vnesuvaat izmeneti
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True
    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        '-----------------------
        'sp_BrisiCeniPlanski
        '   @Sif_GrOrg varchar(2), 
        '	@Vazi_Od datetime
        '-----------------------
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_BrisiCeniPlanski"
            ParamZaednicki(MojCmd) 'vo ovoj slucaj ist vo ins i upd
            .ExecuteNonQuery()
        End With
        Return True
    End Function

    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
        Dim MojCmd As New SqlClient.SqlCommand, sqlRead As SqlClient.SqlDataReader
        '-----------------------
        'sp_PodigniCeniPlanski
        '   @Sif_GrOrg varchar
        'na seopsta
        '-----------------------
        With MojCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniCeniPlanski"
            'dodava sifra
            ParamZaednicki(MojCmd)
        End With

        sqlRead = MojCmd.ExecuteReader
        Me.SmestiCeni(sqlRead)
        sqlRead.Close()
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        '-----------------------
        'sp_PodigniCeniPlanski
        '   @Sif_GrOrg varchar
        'na seopsta
        '-----------------------
        With MojCmd
            .CommandText = "sp_PodigniCeniPlanski"
            'dodava sifra
            If SebePodigni Then pSifGrOrg = bSifGrOrg : pVazi_Od = bVazi_Od
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", pSifGrOrg))
            .Parameters.Add(New SqlClient.SqlParameter("@Vazi_Od", pVazi_Od))
        End With

    End Sub


    Private Sub ParamZaednicki(ByVal MojCmd As SqlClient.SqlCommand) 'koi parametri se vo insert i update
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", bSifGrOrg))
            .Parameters.Add(New SqlClient.SqlParameter("@Vazi_Od", bVazi_Od))
        End With
    End Sub


    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            .Parameters.Clear()
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            .Parameters.Clear()
        End With
    End Sub


    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "SP_ZacuvajNisto"
            .Parameters.Clear()
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean 'samo proverka od nivo na red
        Dim sGrOrg As String = resTek.GetStrRob("nevneseno"), sPole As String = resTek.GetStrRob("pole")
        Dim pEx As String = ""
        '-----------------

        If eSostojba = SostDataObj.Nedefiniran Then NasaGreska.Poraka = "Nedefiniran" : Return False

        ' The group code is required, and the message is built from resource strings.
        If bSifGrOrg = "" Then NasaGreska.Poraka = resTek.GetStrRob("neokpole") & " " & resTek.GetStrRob("p-gr_orged") : Return False

        If pEx <> "" Then NasaGreska.Poraka = sGrOrg & sPole & pEx : Return False

        ' ========== Proverki vo cenopis
        If bCeni IsNot Nothing Then
            For i% = 0 To UBound(bCeni)
                ' Negative prices are rejected. Zero passes here but is not inserted by
                ' DodatnoNov.
                If bCeni(i).Iznos < 0 Then NasaGreska.Poraka = resTek.GetStrRob("m-cena") & " " & resTek.GetStrRob("nenegat") : Return False
            Next
        End If
        '-----------------

        Return True
    End Function

    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        ' GledajBroj is not used. Vazi_Od always holds some date, so only the group code decides.
        If bSifGrOrg = "" Then Return False
        Return True
    End Function

    Public Overloads Function Podigni(ByVal Sif_GrOrg As String, ByVal Vazi_Od As Date, ByVal DrNepotrebno As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        ' DrNepotrebno is not used. The requested key is stored first so that ParamPodigni, called
        ' with False, sends it.
        pSifGrOrg = Sif_GrOrg
        pVazi_Od = Vazi_Od
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
    End Function

    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)

        Try

            If DaliSifra Then
                ' The group code comes from the requested key, and only Vazi_Od is read from the
                ' row.
                bSifGrOrg = pSifGrOrg
                bVazi_Od = Convert.ToDateTime(sqlRead("Vazi_Od"))
            End If
        Catch Ex As Exception
            MsgBox(Ex.Message & Ex.Source & Ex.GetBaseException.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Starts with 101 slots and grows by 50. For 130 rows, indx 101 grows it to 0..150, then it is
    ''' trimmed to 0..129. An empty result sets bCeni to Nothing and leaves bDanCena unchanged.
    ''' </summary>
    Private Sub SmestiCeni(ByVal sqlReadC As SqlClient.SqlDataReader)
        Dim indx As Integer, perc As Integer = 100
        indx = -1
        ReDim bCeni(perc)
        Do While sqlReadC.Read
            ' Overwritten on every row, so the last row's DanCena wins.
            bDanCena = Convert.ToString(sqlReadC("DanCena"))
            indx = indx + 1
            If indx > perc Then
                perc = perc + 50
                ReDim Preserve bCeni(perc)
            End If

            bCeni(indx).Sifra = Convert.ToString(sqlReadC("Sifra_Art"))
            bCeni(indx).Ime = Convert.ToString(sqlReadC("ImeArt"))
            bCeni(indx).Iznos = Convert.ToDecimal(sqlReadC("Cena"))
        Loop
        '------------------------------------
        If indx < 0 Then
            Erase bCeni
        Else
            ReDim Preserve bCeni(indx)
        End If

    End Sub

    'brojki i null
    Private bSifGrOrg As String
    Private bVazi_Od As Date
    Private bDanCena As String
    Private bCeni() As StavkiCeni

    ''' <summary>
    ''' The key for the next load request, kept apart from the current bSifGrOrg and bVazi_Od.
    ''' </summary>
    Private pSifGrOrg As String
    Private pVazi_Od As Date


    Public Property Sif_GrOrg() As String
        Get
            Return bSifGrOrg
        End Get
        Set(ByVal Value As String)
            ' No change check, so assigning the same non-empty code reloads again.
            bSifGrOrg = Value
            If Me.KompletenKluc(True) Then Me.SebePodigni()
        End Set
    End Property
    'mora e celosen kluc za da se podigne
    Public Property Vazi_Od() As Date
        Get
            Return bVazi_Od
        End Get
        Set(ByVal Value As Date)
            bVazi_Od = Value
            If Me.KompletenKluc(True) Then Me.SebePodigni()
        End Set
    End Property

    Public Property DanCena() As String
        Get
            Return bDanCena
        End Get
        Set(ByVal Value As String)
            ' Compared and stored trimmed, so "N " and "N" count as equal and no change is
            ' flagged.
            If Value.Trim <> bDanCena.Trim Then
                bDanCena = Value.Trim
                ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Unlike the other price classes, the setter copies every row without comparing them and does
    ''' not call ObrabCepnat.
    ''' </summary>
    Public Property StavkiCeni() As StavkiCeni()
        Get
            Return bCeni
        End Get
        Set(ByVal Value As StavkiCeni())
            If Value Is Nothing Then bCeni = Nothing : Exit Property

            Dim nNovaDim% = UBound(Value)

            Dim i As Integer, NovaVr() As StavkiCeni
            ReDim NovaVr(nNovaDim)
            Array.Copy(Value, NovaVr, nNovaDim + 1)

            If bCeni Is Nothing OrElse NovaVr.Length <> bCeni.Length Then
                ' ReDim without Preserve discards the old rows, but every slot is overwritten in
                ' the loop below.
                ReDim bCeni(nNovaDim)
            End If

            For i = 0 To nNovaDim
                bCeni(i) = NovaVr(i)
            Next
        End Set
    End Property
End Class
