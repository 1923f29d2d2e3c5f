''' <summary>
''' Keeps a key of four integers plus a date, together with an array of StaZastoi rows, and maps
''' them onto stored procedures through overrides of BazaOpstObj. Loading sends the key to
''' sp_PodigniZastoi: ParamPodigni prepares that call, and PodigniDodatno runs it again to fill
''' bStavki. Saving a new record writes each complete row with sp_ZacuvajZastoi. Changing a record
''' first deletes everything under the key with sp_BrisiZastoj and then writes the rows again.
''' Setting any key property reloads the rows as soon as KompletenKluc holds, and DodeliOdObj is
''' raised after resets and loads.
''' </summary>
Public Class BazaZastoi
    Inherits BazaOpstObj
    ''' <summary>
    ''' ParamKluc sends these five key fields as the five key parameters. For the integer parts,
    ''' zero means unset, as KlucReset and KompletenKluc both assume.
    ''' </summary>
    Private bSifra_OE As Int32
    Private bSifra_Rab As Int32
    Private bSifra_Smena As Int32
    Private bBr_RabNal As Int32
    ''' <summary>
    ''' The date defaults to Today, which is midnight. KompletenKluc never checks the date, so a key
    ''' can count as complete while the date still holds this default.
    ''' </summary>
    Private bDatum_Vreme As Date = Today
    Private bStavki() As StaZastoi
    ''' <summary>
    ''' Only the Sifra_* codes, Casovi and Komentar are written back by CistoDodatnoNov. The Ime*
    ''' fields are filled only from the columns returned on load.
    ''' </summary>
    Public Structure StaZastoi
        Dim Sifra_Mas As String
        Dim ImeMas As String
        Dim Sifra_Op As String
        Dim ImeOp As String
        Dim Sifra_PZ As String
        Dim Komentar As String
        Dim ImePZ As String
        Dim Casovi As Decimal
        Dim Sifra_Linija As String
        Dim ImeLinija As String
    End Structure

    ''' <summary>
    ''' Listeners hear this after DrugoReset, DodatnoRaise and both load paths, whether or not the
    ''' load succeeded.
    ''' </summary>
    Public Event DodeliOdObj()
    Public Overrides Function InternoIme() As String
        Return "Zastoi"
    End Function
    Protected Overrides Sub KlucReset()
        bSifra_OE = 0
        bSifra_Rab = 0
        bSifra_Smena = 0
        bBr_RabNal = 0
        bDatum_Vreme = Today
    End Sub
    Public Overrides Sub DrugoReset()
        ' ReDim to -1 gives an empty array (Length 0, UBound -1) rather than Nothing. Loops up to
        ' UBound therefore run zero times, and the Stavki setter can still compare lengths.
        ReDim bStavki(-1)
        RaiseEvent DodeliOdObj()
    End Sub
    ''' <summary>
    ''' ParamKluc and ParamKluc_OdParam add the same five parameters from the same fields, so both
    ''' branches build an identical call.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniZastoi"
            .Parameters.Clear()
            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
    ''' <summary>
    ''' Makes the same ObrabCepnat(True) call that the Stavki setter makes for each changed row.
    ''' </summary>
    Public Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub
    ''' <summary>
    ''' ParamNov and ParamIzm only set SP_ZacuvajNisto without parameters. The actual rows are
    ''' written by DodatnoNov and DodatnoIzm.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
        End With
    End Sub
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiZastoj"
            ParamKluc(MojCmd)
        End With
    End Sub
    ''' <summary>
    ''' Each row is saved only when Sifra_Mas, Sifra_Op and Sifra_PZ are all non-empty; a row
    ''' missing any of them is skipped silently. In VB a Nothing string equals "", so Nothing codes
    ''' also count as empty. For example, rows ("M1","O1","P1") and ("M2","","P2") store only the
    ''' first. The function returns True unless a call throws.
    ''' </summary>
    Protected Function CistoDodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim Koi As Int32
        With MojCmd
            For Koi = 0 To UBound(bStavki)
                If Not bStavki(Koi).Sifra_Mas = "" And Not bStavki(Koi).Sifra_Op = "" And Not bStavki(Koi).Sifra_PZ = "" Then
                    .CommandText = "sp_ZacuvajZastoi"
                    ' ParamKluc clears the parameters on every pass, so values from the previous
                    ' row never carry over.
                    ParamKluc(MojCmd)
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Mas", bStavki(Koi).Sifra_Mas))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Op", bStavki(Koi).Sifra_Op))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_PZ", bStavki(Koi).Sifra_PZ))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Linija", bStavki(Koi).Sifra_Linija))
                    .Parameters.Add(New SqlClient.SqlParameter("@Casovi", bStavki(Koi).Casovi))
                    .Parameters.Add(New SqlClient.SqlParameter("@Komentar", bStavki(Koi).Komentar))
                    .ExecuteNonQuery()
                End If
            Next
        End With
        Return True
    End Function
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Return CistoDodatnoNov(MojCmd)
    End Function
    ''' <summary>
    ''' Runs sp_BrisiZastoj with the key and succeeds only when the procedure's return value is 0. A
    ''' return of 0 gives True, and a return of 1 gives False. Exceptions are rethrown to the caller
    ''' unchanged.
    ''' </summary>
    Protected Function DodBrs(ByVal MojCmd As SqlClient.SqlCommand, ByVal ParalDok As Boolean) As Boolean
        Dim Greska As Int32
        Dim Res As Boolean = False
        Try
            With MojCmd
                .CommandText = "sp_BrisiZastoj"
                ParamKluc(MojCmd)
                ' With ReturnValue direction, this parameter receives the procedure's RETURN value
                ' rather than any result set.
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                Greska = Convert.ToInt32(.Parameters("@Greska").Value)
                If Greska = 0 Then
                    Res = True
                Else
                    Res = False
                End If
            End With
        Catch ex As Exception
            Throw
        End Try
        Return Res
    End Function
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        ' AndAlso re-inserts the rows only if the delete reported 0. A change therefore means
        ' replacing every row under the key with the current bStavki.
        Return DodBrs(MojCmd, False) AndAlso DodatnoNov(MojCmd)
    End Function
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Return DodBrs(MojCmd, False)
    End Function
    ''' <summary>
    ''' Clearing first is what lets callers append row-specific parameters right after the key.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", bSifra_OE))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Vreme", bDatum_Vreme))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Smena", bSifra_Smena))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Rab", bSifra_Rab))
            .Parameters.Add(New SqlClient.SqlParameter("@Br_RabNal", bBr_RabNal))
        End With
    End Sub
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", bSifra_OE))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Vreme", bDatum_Vreme))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Smena", bSifra_Smena))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Rab", bSifra_Rab))
            .Parameters.Add(New SqlClient.SqlParameter("@Br_RabNal", bBr_RabNal))
        End With
    End Sub
    ''' <summary>
    ''' Reports only the first missing field: Sifra_OE is checked before Br_RabNal, and Sifra_Smena
    ''' and Sifra_Rab are not checked here. The message joins three strings from resTek. If both
    ''' Sifra_OE and Br_RabNal are 0, only the first field's name appears.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim CelaPoraka As String
        Dim GlavnaPoraka As String = resTek.GetStrRob("nevneseno")
        Dim Dopolnitelna As String = resTek.GetStrRob("pole")
        Dim ImePole As String
        ImePole = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        If bSifra_OE = 0 Then
            ImePole = resTek.GetStrRob("Сектор")
        ElseIf bBr_RabNal = 0 Then
            ImePole = resTek.GetStrRob("nalog")
        End If
        If Not ImePole = "" Then
            CelaPoraka = GlavnaPoraka & Dopolnitelna & ImePole
            NasaGreska.Poraka = CelaPoraka
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Requires all four integer key parts to be non-zero and ignores the date. With OE=5, Smena=1,
    ''' Rab=0 and nalog=7 the result is False.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_OE = 0 OrElse Sifra_Smena = 0 OrElse Br_RabNal = 0 OrElse Sifra_Rab = 0 Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' The key fields are read from the reader only when DaliSifra is True. Any exception is shown
    ''' in a message box instead of being passed to the caller.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Dim Spored As Int32 = -1
        Try
            If DaliSifra Then
                'namesti gi klucevite
                bSifra_OE = ObjVoInt(sqlRead("Sifra_OE"))
                bDatum_Vreme = ObjVoDate(sqlRead("Datum_Vreme_Vreme"))
                bSifra_Smena = ObjVoInt(sqlRead("Sifra_Smena"))
                bSifra_Rab = ObjVoInt(sqlRead("Sifra_Rab"))
                bBr_RabNal = ObjVoInt(sqlRead("Br_RabNal"))
            End If
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Passes False as the first argument to the base Podigni, where SebePodigni passes True, and
    ''' raises DodeliOdObj whatever the result.
    ''' </summary>
    Public Overloads Function Podigni(ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        Dim res As Boolean = Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
        Return res
    End Function
    ''' <summary>
    ''' Called from the key setters. Uses PostoiNepostoi, and the error in Glup is discarded.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim Glup As Greski
        Dim Res As Boolean = Podigni(True, PodigniOpcii.PostoiNepostoi, Glup)
        RaiseEvent DodeliOdObj()
        Return Res
    End Function

    ''' <summary>
    ''' Runs sp_PodigniZastoi again on cnTek and rebuilds bStavki. The array starts at 101 slots and
    ''' grows by 100 whenever needed, then is trimmed to the rows actually read. With 250 rows it
    ''' grows to index 200 at row 101 and to 300 at row 201, then is trimmed to 0..249. With no
    ''' rows, Spored stays -1 and the array ends up empty.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
        Dim MojCmd As New SqlClient.SqlCommand()
        Dim sqlRead As SqlClient.SqlDataReader
        Dim Koi As Int32
        Dim Spored As Int32 = -1
        Dim MaxI As Int32 = 100
        ReDim bStavki(MaxI)
        With MojCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniZastoi"
            ParamKluc(MojCmd)
        End With
        sqlRead = MojCmd.ExecuteReader
        Do While sqlRead.Read
            ' Spored is the zero-based index of the row just read.
            Spored += 1
            If Spored > MaxI Then
                MaxI += 100
                ReDim Preserve bStavki(MaxI)
            End If
            With sqlRead
                Koi = Spored
                bStavki(Koi).Sifra_Mas = ObjVoStr(.Item("Sifra_Mas"))
                bStavki(Koi).ImeMas = ObjVoStr(.Item("ImeMas"))
                bStavki(Koi).Sifra_Op = ObjVoStr(.Item("Sifra_Op"))
                bStavki(Koi).ImeOp = ObjVoStr(.Item("ImeOp"))
                bStavki(Koi).Sifra_PZ = ObjVoStr(.Item("Sifra_PZ"))
                bStavki(Koi).ImePZ = ObjVoStr(.Item("ImePZ"))
                bStavki(Koi).Sifra_Linija = ObjVoStr(.Item("Sifra_Linija"))
                bStavki(Koi).ImeLinija = ObjVoStr(.Item("ImeLinija"))
                bStavki(Koi).Casovi = ObjVoDec(.Item("Casovi"))
                bStavki(Koi).Komentar = ObjVoStr(.Item("Komentar"))
            End With
        Loop
        ' Trims the spare slots so that Length equals the number of rows read.
        ReDim Preserve bStavki(Spored)
        sqlRead.Close()
    End Sub


    ''' <summary>
    ''' Each key setter stores the value and then reloads if all four integer parts are non-zero.
    ''' Setting the parts one by one triggers the load only when the last one becomes non-zero.
    ''' After that, every further key change reloads again, including a new date.
    ''' </summary>
    Public Property Sifra_OE() As Int32
        Get
            Return bSifra_OE
        End Get
        Set(ByVal Value As Int32)
            bSifra_OE = Value
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property
    Public Property Datum_Vreme() As Date
        Get
            Return bDatum_Vreme
        End Get
        Set(ByVal Value As Date)
            bDatum_Vreme = Value
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property
    Public Property Br_RabNal() As Int32
        Get
            Return bBr_RabNal
        End Get
        Set(ByVal Value As Int32)
            bBr_RabNal = Value
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property
    Public Property Sifra_Rab() As Int32
        Get
            Return bSifra_Rab
        End Get
        Set(ByVal Value As Int32)
            bSifra_Rab = Value
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property
    Public Property Sifra_Smena() As Int32
        Get
            Return bSifra_Smena
        End Get
        Set(ByVal Value As Int32)
            bSifra_Smena = Value
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property
    ''' <summary>
    ''' The getter returns the internal array itself, because arrays are reference types. Edits made
    ''' through it therefore bypass ObrabCepnat.
    ''' </summary>
    Public Property Stavki() As StaZastoi()
        Get
            Return bStavki
        End Get
        Set(ByVal Value As StaZastoi())
            ' Clearing to Nothing triggers no ObrabCepnat call.
            If Value Is Nothing Then
                bStavki = Nothing
                Exit Property
            End If
            Dim Novu As Int32
            Dim StaraGo As StaZastoi()
            Novu = UBound(Value)
            ReDim StaraGo(Novu)
            Array.Copy(Value, StaraGo, Novu + 1)
            ' When the length differs, bStavki is reallocated with default rows, so every incoming
            ' row that is not all-default counts as changed. Three rows replaced by four gives up
            ' to four ObrabCepnat calls.
            If bStavki Is Nothing OrElse Not StaraGo.Length = bStavki.Length Then
                ReDim bStavki(Novu)
            End If
            Dim rt As Int32
            For rt = 0 To Novu
                ' Structure Equals compares every field, including the Ime* names and Casovi. If
                ' only row 1 of three differs, only that row is replaced, and ObrabCepnat runs
                ' once.
                If Not StaraGo(rt).Equals(bStavki(rt)) Then
                    bStavki(rt) = StaraGo(rt)
                    ObrabCepnat(True)
                End If
            Next
        End Set
    End Property
End Class
