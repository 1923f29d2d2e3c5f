''' <summary>
''' Holds one record keyed by a Sifra_Nal text code and a Broj_Nal number, plus an array of KasStav
''' items, and maps both onto SQL Server stored procedures through BazaOpstObj overrides. The Param*
''' overrides fill the command for the record itself. The Dodatno* overrides and PodigniDodatno run
''' separate procedures for the items, keyed by the same two values. Setting Broj_Nal reloads the
''' record once the key is complete. Changing the date or the items calls ObrabCepnat(True).
''' </summary>
Public Class BazaKasStav1
    Inherits BazaOpstObj

    ''' <summary>
    ''' Raised only by SrediBroj, when a nonzero Broj_Nal is cleared to 0.
    ''' </summary>
    Public Event SmenetBroj()  'Broj_Nal
    ''' <summary>
    ''' Raised after each Podigni overload and SebePodigni call, whatever their result, and from
    ''' DodatnoRaise.
    ''' </summary>
    Public Event DodeliOdObj()

    Private bSifra_Nal As String
    Private bBroj_Nal As Integer
    Private bDatum_Nal As Date
    Private bSts_Kniz As String
    ''' <summary>
    ''' Nothing means no items. After PodigniDodatno the array has exactly one slot per row read, so
    ''' UBound is the last valid index.
    ''' </summary>
    Private bKasStav() As KasStav

    ''' <summary>
    ''' Key given to the public Podigni overload. ParamKluc_OdParam binds these instead of
    ''' bSifra_Nal and bBroj_Nal.
    ''' </summary>
    Private pSifra_Nal As String, pBroj_Nal As Integer

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Function InternoIme() As String
        Return "Nalozi"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra_Nal = ""
        bBroj_Nal = 0
    End Sub

    ''' <summary>
    ''' Only the number part of the key is set here; bSifra_Nal is left as it was.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Broj_Nal As String)
        bBroj_Nal = ObjVoInt(Broj_Nal)
    End Sub

    ''' <summary>
    ''' Resets the fields that are not part of the key: the date becomes today and the items are
    ''' dropped.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bDatum_Nal = Date.Today
        bKasStav = Nothing
        bSts_Kniz = ""
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNalozi"
            ParamOpst(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Inserts the items one by one with SP_ZacuvajKasStav, reusing MojCmd, so afterwards the
    ''' command holds the last item's text and parameters. Items with Broj_Dok 0 are skipped. When
    ''' the array is Nothing it returns True and writes nothing. Errors from ExecuteNonQuery
    ''' propagate.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        With MojCmd
            Dim I As Integer
            If bKasStav Is Nothing Then Return True
            For I = 0 To UBound(bKasStav)
                If bKasStav(I).Broj_Dok <> 0 Then
                    .CommandText = "SP_ZacuvajKasStav"
                    .Parameters.Clear()
                    ' @KStaID is declared as output, but its returned value is not read back.
                    .Parameters.Add(New SqlClient.SqlParameter("@KStaID", SqlDbType.Int))
                    .Parameters("@KStaID").Direction = ParameterDirection.Output
                    .Parameters("@KStaID").Value = 0
                    .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", bKasStav(I).Broj_Dok))
                    ' Convert.ToInt16 throws for an empty code or one outside Int16 range, for
                    ' example "40000".
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", Convert.ToInt16(bSifra_Nal)))
                    .Parameters.Add(New SqlClient.SqlParameter("@broj_Nal", bBroj_Nal))
                    .Parameters.Add(New SqlClient.SqlParameter("@Dod_Datum", bKasStav(I).Dod_Datum))
                    .Parameters.Add(New SqlClient.SqlParameter("@P_I", bKasStav(I).P_I))
                    ' An empty account text is stored as NULL.
                    .Parameters.Add(New SqlClient.SqlParameter("@Kto_Anal", IIf(bKasStav(I).Kto_Anal <> "", bKasStav(I).Kto_Anal, DBNull.Value)))
                    .Parameters.Add(New SqlClient.SqlParameter("@Dolzi", bKasStav(I).Dolzi))
                    .Parameters.Add(New SqlClient.SqlParameter("@Pobaruva", bKasStav(I).Pobaruva))
                    ' Columns that KasStav does not carry are always sent as NULL.
                    .Parameters.Add(New SqlClient.SqlParameter("@Lice", DBNull.Value))
                    .Parameters.Add(New SqlClient.SqlParameter("@SMesto", DBNull.Value))
                    .Parameters.Add(New SqlClient.SqlParameter("@Opis", bKasStav(I).Opis))
                    .Parameters.Add(New SqlClient.SqlParameter("@Opis2", bKasStav(I).Opis2))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", DBNull.Value))
                    .Parameters.Add(New SqlClient.SqlParameter("@KojaVal", DBNull.Value))
                    .Parameters.Add(New SqlClient.SqlParameter("@Kurs", DBNull.Value))
                    .Parameters.Add(New SqlClient.SqlParameter("@Dev_Dolzi", DBNull.Value))
                    .Parameters.Add(New SqlClient.SqlParameter("@Dev_Pobar", DBNull.Value))
                    .Parameters.Add(New SqlClient.SqlParameter("@USG", DBNull.Value))
                    .Parameters.Add(New SqlClient.SqlParameter("@KasaGrupa", DBNull.Value))
                    .Parameters.Add(New SqlClient.SqlParameter("@Posn", DBNull.Value))
                    ' An empty Sifra_Oe is also sent as NULL.
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_oe", IIf(bKasStav(I).Sifra_Oe = "", DBNull.Value, bKasStav(I).Sifra_Oe)))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", DBNull.Value))
                    .Parameters.Add(New SqlClient.SqlParameter("@DokrId", DBNull.Value))
                    .ExecuteNonQuery()
                End If
            Next
        End With
        Return True
    End Function

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniNalozi"
            ParamOpst(MojCmd)
        End With
    End Sub

    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", TxtVoInt16(bSifra_Nal)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal", bBroj_Nal))
        End With
    End Sub

    ''' <summary>
    ''' Used by both insert and update. It clears the parameters first, so the key is always the
    ''' first binding. Sts_kniz is always sent as "N", whatever bSts_Kniz holds.
    ''' </summary>
    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            ParamKluc(MojCmd)
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_nal", bDatum_Nal))
            .Parameters.Add(New SqlClient.SqlParameter("@Sts_kniz", "N"))
            .Parameters.Add(New SqlClient.SqlParameter("@VleguvaVoRekap", DBNull.Value))
        End With
    End Sub

    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", TxtVoInt16(pSifra_Nal)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal", pBroj_Nal))
        End With
    End Sub

    ''' <summary>
    ''' Delete binds only the key parameters.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiNalozi"
            .Parameters.Clear()
            ParamKluc(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Fails when the object is in the Nedefiniran state or when Sts_Kniz is "D", with the message
    ''' put into NasaGreska.Poraka; otherwise it returns True.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim p1 As String = resTek.GetStrRob("nevneseno"), p2 As String = resTek.GetStrRob("pole"), p3 As String
        p3 = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        ElseIf p3 <> "" Then
            NasaGreska.Poraka = p1 & p2 & p3
            Return False
        ElseIf bSts_Kniz = "D" Then
            NasaGreska.Poraka = resTek.GetStrRob("zatvnalog")
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' DaliSifra decides whether the key columns are copied as well. Any error is shown in a
    ''' message box and swallowed, which can leave the fields partly filled.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            With sqlRead
                If DaliSifra Then
                    bSifra_Nal = ObjVoStr(.Item("Sifra_Nal"))
                    bBroj_Nal = ObjVoInt(.Item("Broj_nal"))
                End If
                bDatum_Nal = ObjVoDate(.Item("Datum_Nal"))
                bSts_Kniz = ObjVoStr(.Item("Sts_Kniz"))
            End With
        Catch E As Exception
            MsgBox(E.Message & E.Source & E.GetBaseException.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' When SebePodigni is True it binds the current key; when False it binds the key stored by the
    ''' public Podigni overload.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniNalozi"
            .Parameters.Clear()
            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub

    ''' <summary>
    ''' The array starts with 101 slots and grows by 100 when full. For example, with 150 rows, MaxI
    ''' becomes 200 when LastI reaches 101, and the final ReDim trims the array to 0..149. With no
    ''' rows, LastI stays -1 and the trim leaves an empty array, not Nothing.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
        Dim MojCmd As New SqlClient.SqlCommand
        Dim LastI As Integer = -1, MaxI As Integer = 100, ReadT As SqlClient.SqlDataReader

        ' Discards any items held before.
        ReDim bKasStav(MaxI)

        With MojCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniKasStav1"
            .Parameters.Clear()
            ParamKluc(MojCmd)
        End With
        ReadT = MojCmd.ExecuteReader()
        While ReadT.Read
            LastI += 1
            If LastI > MaxI Then MaxI += 100 : ReDim Preserve bKasStav(MaxI)
            ' Fields are written straight into the new array slots, which works because ReDim
            ' creates default-valued elements that can be filled this way.
            With bKasStav(LastI)
                .Broj_Dok = ObjVoInt(ReadT.Item("Broj_Dok"))
                .Dod_Datum = ObjVoDate(ReadT.Item("Dod_Datum"))
                .P_I = ObjVoStr(ReadT.Item("P_I")).Trim
                .Kto_Anal = ObjVoStr(ReadT.Item("Kto_Anal")).Trim
                .ImeAnal = ObjVoStr(ReadT.Item("ImeAnal")).Trim
                .Dolzi = ObjVoDec(ReadT.Item("Dolzi"))
                .Pobaruva = ObjVoDec(ReadT.Item("Pobaruva"))
                .Opis = ObjVoStr(ReadT.Item("Opis")).Trim
                .Opis2 = ObjVoStr(ReadT.Item("Opis2")).Trim
                ' Unlike the other text columns, Sifra_Oe is not trimmed.
                .Sifra_Oe = ObjVoStr(ReadT.Item("Sifra_Oe"))
            End With
        End While
        ReDim Preserve bKasStav(LastI)
        ReadT.Close()
    End Sub

    ''' <summary>
    ''' Update replaces all items: it deletes every stored item for the key, then reinserts the
    ''' current array. The order matters, because inserting first would leave the old rows beside
    ''' the new ones. The results of both calls are ignored.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True
    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        With MojCmd
            .CommandText = "sp_BrisiKasStav1"
            .Parameters.Clear()
            ParamKluc(MojCmd)
            .ExecuteNonQuery()
        End With
        Return True
    End Function

    ''' <summary>
    ''' True when Sifra_Nal is not empty and, if GledajBroj is set, Broj_Nal is nonzero. For
    ''' example, code "5" with number 0 gives True for False and False for True.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        Return Not (bSifra_Nal = "" OrElse (GledajBroj AndAlso bBroj_Nal = 0))
    End Function

    ''' <summary>
    ''' The requested key is stored before calling Podigni with False, so that ParamKluc_OdParam can
    ''' bind it.
    ''' </summary>
    Public Overloads Function Podigni(ByVal Sifra_Nal As String, ByVal Broj_Nal As Integer, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pSifra_Nal = Sifra_Nal
        pBroj_Nal = Broj_Nal
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function

    Private Function SebePodigni() As Boolean
        Dim Nevaz As Greski
        ' Nevaz is passed uninitialised, and any error it receives is discarded.
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, Nevaz)
        RaiseEvent DodeliOdObj()
    End Function

    Public Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub

    ''' <summary>
    ''' Clears the number whenever it is not already 0, and raises SmenetBroj only in that case.
    ''' </summary>
    Private Sub SrediBroj()
        If bBroj_Nal <> 0 Then
            bBroj_Nal = 0
            RaiseEvent SmenetBroj()
        End If
    End Sub

    ''' <summary>
    ''' Returns one more than the highest Broj_Dok stored for the current Sifra_Nal, so a MAX of 41
    ''' gives 42. It returns 0 without querying when the code does not convert to a positive value.
    ''' </summary>
    Public Function NajdiPoslBroj_Dok(ByVal cnTek As SqlClient.SqlConnection) As Integer
        Dim myRead As SqlClient.SqlDataReader
        Dim MojCmd As New SqlClient.SqlCommand
        NajdiPoslBroj_Dok = 0
        If TxtVoInt(bSifra_Nal) > 0 Then
            With MojCmd
                .Connection = cnTek
                .CommandText = "SELECT MAX(Broj_Dok) as Broj_Dok FROM KasStav WHERE Sifra_Nal = @Sifra_Nal"
                ' Here the code is bound as text, not as Int16 as in ParamKluc.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", bSifra_Nal))
                .CommandType = CommandType.Text
                myRead = .ExecuteReader(CommandBehavior.SingleRow)
            End With
            If myRead.Read Then
                NajdiPoslBroj_Dok = ObjVoInt(myRead.Item("Broj_Dok")) + 1
            End If
            myRead.Close()
        End If
    End Function

    Public Property Sifra_Nal() As String
        Get
            Return bSifra_Nal
        End Get
        Set(ByVal Value As String)
            ' Trim throws if Value is Nothing. SrediBroj runs before the key check and leaves
            ' Broj_Nal at 0, so loading happens when Broj_Nal is set after the code.
            bSifra_Nal = Value.Trim
            SrediBroj()
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property Broj_Nal() As Integer
        Get
            Return bBroj_Nal
        End Get
        Set(ByVal Value As Integer)
            bBroj_Nal = Value
            ' Any assignment, even of the same number, reloads when the key is complete.
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property Datum_Nal() As Date
        Get
            Return bDatum_Nal
        End Get
        Set(ByVal Value As Date)
            Dim np_V As Date
            np_V = Value
            ' ObrabCepnat runs only on an actual change of date.
            If np_V <> bDatum_Nal Then
                bDatum_Nal = np_V
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Stavki() As KasStav()
        Get
            Return bKasStav
        End Get
        Set(ByVal Value As KasStav())
            ' Assigning Nothing calls ObrabCepnat only if items existed before.
            If Value Is Nothing Then
                If bKasStav IsNot Nothing Then ObrabCepnat(True)
                bKasStav = Nothing
            Else
                Dim I As Integer, LenV As Integer = UBound(Value), np_Smetka(LenV) As KasStav

                ' The elements are copied into a new array, so later changes to the caller's array
                ' do not reach bKasStav.
                Array.Copy(Value, np_Smetka, LenV + 1)
                ' When the length differs, the array is reallocated with default elements and
                ' ObrabCepnat is called.
                If bKasStav Is Nothing OrElse np_Smetka.Length <> bKasStav.Length Then ReDim bKasStav(LenV) : ObrabCepnat(True)
                For I = 0 To LenV
                    ' Each element that differs is replaced and calls ObrabCepnat again. After a
                    ' reallocation, every element that differs from the default counts.
                    If Not np_Smetka(I).Equals(bKasStav(I)) Then
                        bKasStav(I) = np_Smetka(I)
                        ObrabCepnat(True)
                    End If
                Next
            End If
        End Set
    End Property

End Class
