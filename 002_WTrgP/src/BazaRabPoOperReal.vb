''' <summary>
''' Loads, saves and deletes a document made of a header and an array of item rows. It does this
''' through stored procedures, by overriding hooks of BazaOpstObj. The key is bSifra_OE plus
''' bBroj_Dok, and ParamKluc turns it into the two key parameters that every header and item command
''' starts from. Loading fills the header in Smesti and the items in PodigniDodatno. Saving sends
''' the header through ParamNov or ParamIzm and then writes each item row in DodatnoNov; an update
''' first deletes every item row for the key. Setting both key properties to non-empty values
''' reloads the object through SebePodigni, and shared helpers return the next document number and
''' phase data.
''' </summary>
Public Class BazaRabPoOperReal
    Inherits BazaOpstObj

    'VAZNO: Ne dodavajte polinja vo edno po edno tuku ENISTO
    Private bSifra_OE As String
    ''' <summary>
    ''' Together with bSifra_OE this forms the key; KompletenKluc needs both non-empty, while
    ''' SmestiKluc and SmestiID overwrite only this part.
    ''' </summary>
    Private bBroj_Dok As String

    ''' <summary>
    ''' Empty strings in bBroj_Plan, bStatusDok and bDelov_God are sent as DBNull by ParamOpst, and
    ''' they come back as whatever Konv.ObjVoStr makes of the column.
    ''' </summary>
    Private bBroj_Plan As String
    ''' <summary>
    ''' DrugoReset sets this to the current time, and it is always sent as a value, never as DBNull.
    ''' </summary>
    Private bDatum_Real As DateTime
    Private bStatusDok As String
    Private bDelov_God As String

    ''' <summary>
    ''' After DrugoReset this is a zero-length array, not Nothing, so UBound gives -1 and
    ''' DodatnoNov's loop runs zero times.
    ''' </summary>
    Private bStavki_RabPoOperStavReal() As RabPoOperStavReal

    ''' <summary>
    ''' One item row; the Ime* name fields and Kapacitet are filled only when loading and are not
    ''' sent by DodatnoNov.
    ''' </summary>
    Public Structure RabPoOperStavReal
        Dim Sifra_OE As String
        Dim Broj_Dok As String
        Dim RbrPozicReal As String
        Dim Sifra_TrosM As String
        Dim ImeTrosM As String
        Dim Sifra_Div As String
        Dim ImeDiv As String
        Dim Sif_Oper As String
        Dim ImeOper As String
        Dim Sif_PodOper As String
        Dim ImePodOper As String
        Dim Datum_Realiz As DateTime
        Dim Sifra_Rab As String
        Dim ImeRab As String
        Dim Sifra_Mas As String
        Dim ImeMas As String
        Dim Sifra_Mas_Prikl As String
        Dim ImePrikMas As String
        Dim RabCasovi As Decimal
        Dim IzvrsenaKolicina As Decimal
        Dim NormiranaKolicina As Decimal
        Dim EdCena As Decimal
        Dim Uslovi As String
        Dim Kapacitet As Decimal
    End Structure

    ''' <summary>
    ''' Raised after DrugoReset, after either Podigni path and from DodatnoRaise, whether or not the
    ''' load succeeded.
    ''' </summary>
    Public Event DodeliOdObj()
    Public Event SmenetBroj()

    Public Overrides Function InternoIme() As String
        Return "RabPoOperReal"
    End Function

    'Kluc

    Protected Overrides Sub KlucReset()
        ' Both key parts are cleared here, unlike SmestiKluc, which sets only the number.
        bSifra_OE = ""
        bBroj_Dok = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal ID As String)
        ' Only the document number comes from ID; bSifra_OE keeps its current value.
        bBroj_Dok = ID
    End Sub

    'Drugo

    Public Overrides Sub DrugoReset()
        bBroj_Plan = ""
        bDatum_Real = Date.Now()
        bStatusDok = ""
        bDelov_God = ""
        ' ReDim with upper bound -1 leaves an empty array, so item loops and Length checks see
        ' zero rows.
        ReDim bStavki_RabPoOperStavReal(-1)

        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Public Sub ForsCepnat()
        ' Passes True to ObrabCepnat, the same call the items setter makes when a row differs.
        ObrabCepnat(True)
    End Sub

    'Zacuvaj

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajRabPoOperReal"
            .Parameters.Clear()
            ' True makes @Broj_Dok InputOutput, so the insert procedure can hand back the document
            ' number that SmestiID then reads.
            ParamOpst(MojCmd, True)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_IzmeniRabPoOperReal"
            .Parameters.Clear()
            ' False leaves @Broj_Dok input-only, because an update keeps the existing number.
            ParamOpst(MojCmd, False)
        End With
    End Sub

    Protected Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            ' Parameters are cleared first, so callers add their own parameters only after this
            ' call; both key parts go through Konv.ObjVoInt.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.ObjVoInt(bSifra_OE)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", Konv.ObjVoInt(bBroj_Dok)))
        End With
    End Sub

    Private Sub ParamOpst(ByVal mojCmd As SqlClient.SqlCommand, ByVal Nov As Boolean)
        With mojCmd
            ParamKluc(mojCmd)

            ' IIf evaluates both branches and returns Object, so an empty string becomes DBNull
            ' and anything else is sent as the text.
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Plan", IIf(bBroj_Plan = "", DBNull.Value, bBroj_Plan)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Real", bDatum_Real))
            .Parameters.Add(New SqlClient.SqlParameter("@StatusDok", IIf(bStatusDok = "", DBNull.Value, bStatusDok)))
            .Parameters.Add(New SqlClient.SqlParameter("@Delov_God", IIf(bDelov_God = "", DBNull.Value, bDelov_God)))

            If Nov = True Then
                ' This must come after ParamKluc has added @Broj_Dok, or the lookup by name would
                ' find nothing.
                .Parameters("@Broj_Dok").Direction = ParameterDirection.InputOutput
            End If

        End With
    End Sub

    Protected Overrides Sub SmestiID(ByVal NovCmd As SqlClient.SqlCommand, ByVal ParalDok As Boolean)
        ' Reads the value the insert procedure wrote back into @Broj_Dok, which ParamNov marked
        ' InputOutput.
        bBroj_Dok = Konv.ObjVoStr(NovCmd.Parameters("@Broj_Dok").Value)
    End Sub

    'Brisi

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiRabPoOperReal"
            ' No explicit Clear is needed here because ParamKluc clears the collection before
            ' adding the key.
            ParamKluc(MojCmd)
        End With
    End Sub

    'Validacija

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim Txt As String
        Dim Txt1 As String = resTek.GetStrRob("nevneseno")
        Dim Txt2 As String = resTek.GetStrRob("pole")
        Txt = ""
        ' The Nedefiniran state fails at once; after that, False comes only when Txt is non-empty,
        ' with the message prefixed by the two resource strings.
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        If eSostojba = SostDataObj.DefiniranNov Then
        End If

        If Txt <> "" Then
            NasaGreska.Poraka = Txt1 & Txt2 & Txt
            Return False
        End If
        Return True
    End Function

    'Podigni

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Dim I As Integer = -1
        Try
            ' DaliSifra decides whether the key is also taken from the reader; otherwise the
            ' current key is kept.
            If DaliSifra = True Then
                bSifra_OE = Konv.ObjVoStr(sqlRead("Sifra_OE"))
                bBroj_Dok = Konv.ObjVoStr(sqlRead("Broj_Dok"))
            End If

            bBroj_Plan = Konv.ObjVoStr(sqlRead("Broj_Plan"))
            bDatum_Real = Konv.ObjVoDate(sqlRead("Datum_Real"))
            bStatusDok = Konv.ObjVoStr(sqlRead("StatusDok"))
            bDelov_God = Konv.ObjVoStr(sqlRead("Delov_God"))
        Catch ERR As Exception
            ' The error is shown and swallowed, so fields assigned before the failing column keep
            ' their new values and the rest keep the old ones.
            MsgBox(ERR.Message & ERR.Source & ERR.GetBaseException.ToString)
        End Try

    End Sub

    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
        '...Stavki_RabPoOperStavReal...
        Dim sqlRead As SqlClient.SqlDataReader
        Dim I, IMaks As Integer
        Dim CmdSqlStavka As New SqlClient.SqlCommand
        I = -1
        IMaks = 100
        ' The array starts with 101 slots (0 to 100) and grows by 100; for example, 250 rows grow
        ' it to 200 at row index 101 and to 300 at 201, then it is trimmed to 249.
        ReDim bStavki_RabPoOperStavReal(IMaks)

        Try
            Dim J As Integer
            With CmdSqlStavka
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniRabPoOperStavReal"

                ' The item query uses the current bSifra_OE and bBroj_Dok, so the header key must
                ' already be set.
                ParamKluc(CmdSqlStavka)

                sqlRead = .ExecuteReader
            End With
            While sqlRead.Read = True
                I += 1
                If I > IMaks Then
                    IMaks = IMaks + 100
                    ReDim Preserve bStavki_RabPoOperStavReal(IMaks)
                End If

                J = I

                bStavki_RabPoOperStavReal(J).Sifra_OE = Konv.ObjVoStr(sqlRead("Sifra_OE"))
                bStavki_RabPoOperStavReal(J).Broj_Dok = Konv.ObjVoStr(sqlRead("Broj_Dok"))
                bStavki_RabPoOperStavReal(J).RbrPozicReal = Konv.ObjVoStr(sqlRead("RbrPozicReal"))
                bStavki_RabPoOperStavReal(J).Sifra_TrosM = Konv.ObjVoStr(sqlRead("Sifra_TrosM"))
                bStavki_RabPoOperStavReal(J).ImeTrosM = Konv.ObjVoStr(sqlRead("ImeTrosM"))
                bStavki_RabPoOperStavReal(J).Sifra_Div = Konv.ObjVoStr(sqlRead("Sifra_Div"))
                bStavki_RabPoOperStavReal(J).ImeDiv = Konv.ObjVoStr(sqlRead("ImeDiv"))
                bStavki_RabPoOperStavReal(J).Sif_Oper = Konv.ObjVoStr(sqlRead("Sif_Oper"))
                bStavki_RabPoOperStavReal(J).ImeOper = Konv.ObjVoStr(sqlRead("ImeOper"))
                bStavki_RabPoOperStavReal(J).Sif_PodOper = Konv.ObjVoStr(sqlRead("Sif_PodOper"))
                bStavki_RabPoOperStavReal(J).ImePodOper = Konv.ObjVoStr(sqlRead("ImePodOper"))
                bStavki_RabPoOperStavReal(J).Datum_Realiz = Konv.ObjVoDate(sqlRead("Datum_Realiz"))
                bStavki_RabPoOperStavReal(J).Sifra_Rab = Konv.ObjVoStr(sqlRead("Sifra_Rab"))
                bStavki_RabPoOperStavReal(J).Sifra_Mas = Konv.ObjVoStr(sqlRead("Sifra_Mas"))
                bStavki_RabPoOperStavReal(J).Sifra_Mas_Prikl = Konv.ObjVoStr(sqlRead("Sifra_Mas_Prikl"))
                bStavki_RabPoOperStavReal(J).RabCasovi = Konv.ObjVoDec(sqlRead("RabCasovi"))
                bStavki_RabPoOperStavReal(J).IzvrsenaKolicina = Konv.ObjVoDec(sqlRead("IzvrsenaKolicina"))
                bStavki_RabPoOperStavReal(J).NormiranaKolicina = Konv.ObjVoDec(sqlRead("NormiranaKolicina"))
                bStavki_RabPoOperStavReal(J).EdCena = Konv.ObjVoDec(sqlRead("EdCena"))
                bStavki_RabPoOperStavReal(J).Uslovi = Konv.ObjVoStr(sqlRead("Uslovi"))
                bStavki_RabPoOperStavReal(J).Kapacitet = Konv.ObjVoDec(sqlRead("Kapacitet"))
                bStavki_RabPoOperStavReal(J).ImeMas = Konv.ObjVoStr(sqlRead("ImeMas"))
                ' The column is ImeMasPrikl while the field is ImePrikMas; a rename must keep both
                ' sides in step.
                bStavki_RabPoOperStavReal(J).ImePrikMas = Konv.ObjVoStr(sqlRead("ImeMasPrikl"))
                bStavki_RabPoOperStavReal(J).ImeRab = Konv.ObjVoStr(sqlRead("ImeRab"))
            End While
            sqlRead.Close()
            ReDim Preserve bStavki_RabPoOperStavReal(I)
        Catch Err As Exception
            ' On an error the array is cut back to the items fully read before the failing row.
            ' The error is shown, not rethrown.
            ReDim Preserve bStavki_RabPoOperStavReal(Math.Max(I - 1, -1))
            MessageBox.Show(Err.GetBaseException.ToString & " " & Err.Message)

            If Not sqlRead Is Nothing Then
                If sqlRead.IsClosed = False Then
                    sqlRead.Close()
                End If
            End If
        End Try

    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniRabPoOperReal"
            .Parameters.Clear()
            ' True loads by the current key fields; False loads by pSifra_OE and pBroj_Dok, which
            ' the public Podigni overload sets just before.
            If SebePodigni = True Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If

        End With
    End Sub

    'Dodatno

    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        '...Stavki_RabPoOperStavReal...
        Dim I As Integer
        With MojCmd
            ' The same command object is reused for each row; ParamKluc clears the parameters
            ' every iteration, so values never pile up from earlier rows.
            For I = 0 To UBound(bStavki_RabPoOperStavReal)
                .CommandText = "sp_ZacuvajRabPoOperStavReal"
                ParamKluc(MojCmd)

                ' Only codes, the date, quantities, price and Uslovi are sent; the names and
                ' Kapacitet are not stored by this procedure.
                .Parameters.Add(New SqlClient.SqlParameter("@RbrPozicReal", IIf(bStavki_RabPoOperStavReal(I).RbrPozicReal = "", DBNull.Value, bStavki_RabPoOperStavReal(I).RbrPozicReal)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TrosM", IIf(bStavki_RabPoOperStavReal(I).Sifra_TrosM = "", DBNull.Value, bStavki_RabPoOperStavReal(I).Sifra_TrosM)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", IIf(bStavki_RabPoOperStavReal(I).Sifra_Div = "", DBNull.Value, bStavki_RabPoOperStavReal(I).Sifra_Div)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sif_Oper", IIf(bStavki_RabPoOperStavReal(I).Sif_Oper = "", DBNull.Value, bStavki_RabPoOperStavReal(I).Sif_Oper)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sif_PodOper", IIf(bStavki_RabPoOperStavReal(I).Sif_PodOper = "", DBNull.Value, bStavki_RabPoOperStavReal(I).Sif_PodOper)))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Realiz", bStavki_RabPoOperStavReal(I).Datum_Realiz))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Rab", IIf(bStavki_RabPoOperStavReal(I).Sifra_Rab = "", DBNull.Value, bStavki_RabPoOperStavReal(I).Sifra_Rab)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Mas", IIf(bStavki_RabPoOperStavReal(I).Sifra_Mas = "", DBNull.Value, bStavki_RabPoOperStavReal(I).Sifra_Mas)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Mas_Prikl", IIf(bStavki_RabPoOperStavReal(I).Sifra_Mas_Prikl = "", DBNull.Value, bStavki_RabPoOperStavReal(I).Sifra_Mas_Prikl)))
                ' A zero in RabCasovi, IzvrsenaKolicina or NormiranaKolicina is sent as DBNull,
                ' while EdCena below is sent even when it is zero.
                .Parameters.Add(New SqlClient.SqlParameter("@RabCasovi", IIf(bStavki_RabPoOperStavReal(I).RabCasovi = 0, DBNull.Value, bStavki_RabPoOperStavReal(I).RabCasovi)))
                .Parameters.Add(New SqlClient.SqlParameter("@IzvrsenaKolicina", IIf(bStavki_RabPoOperStavReal(I).IzvrsenaKolicina = 0, DBNull.Value, bStavki_RabPoOperStavReal(I).IzvrsenaKolicina)))
                .Parameters.Add(New SqlClient.SqlParameter("@NormiranaKolicina", IIf(bStavki_RabPoOperStavReal(I).NormiranaKolicina = 0, DBNull.Value, bStavki_RabPoOperStavReal(I).NormiranaKolicina)))
                .Parameters.Add(New SqlClient.SqlParameter("@EdCena", bStavki_RabPoOperStavReal(I).EdCena))
                .Parameters.Add(New SqlClient.SqlParameter("@Uslovi", IIf(bStavki_RabPoOperStavReal(I).Uslovi = "", DBNull.Value, bStavki_RabPoOperStavReal(I).Uslovi)))
                ' Each row runs its own ExecuteNonQuery with no Try, so an exception stops the
                ' loop and goes to the caller; without one the result is always True.
                .ExecuteNonQuery()
            Next
        End With
        Return True
    End Function

    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        ' Delete comes before insert; the other order would remove the rows just written, since
        ' DodatnoBrisi deletes by key alone.
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True
    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        With MojCmd
            'Pr: Brisenje na stavki...
            .CommandText = "sp_BrisiRabPoOperStavReal"
            ' Removes every item row for the header key in a single call.
            ParamKluc(MojCmd)
            .ExecuteNonQuery()
        End With
        Return True
    End Function


    'Kluc


    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd
            .Parameters.Clear()
            ' Mirrors ParamKluc but takes the key from pSifra_OE and pBroj_Dok instead of the
            ' object's own fields.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.ObjVoInt(pSifra_OE)))

            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", Konv.ObjVoInt(pBroj_Dok)))

        End With
    End Sub

    ''' <summary>
    ''' These fields hold the key passed to the public Podigni overload until ParamPodigni reads
    ''' them.
    ''' </summary>
    Private pSifra_OE As String
    Private pBroj_Dok As String

    ''' <summary>
    ''' Both key parts must be non-empty; the GledajBroj argument does not change the result.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_OE <> "" And bBroj_Dok <> "" Then
            Return True
        End If
        Return False
    End Function

    Public Overloads Function Podigni(ByVal wSifOe As String, ByVal wBrDok As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pSifra_OE = wSifOe
        pBroj_Dok = wBrDok
        ' Stores the requested key and then calls the base Podigni with False, which routes
        ' ParamPodigni to ParamKluc_OdParam.
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function

    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski
        ' Loads by the object's own key with PodigniOpcii.PostoiNepostoi; the error object is not
        ' returned to anyone.
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function


    'Properties

    Public Property Sifra_OE() As String
        Get
            Return bSifra_OE
        End Get
        Set(ByVal Value As String)
            bSifra_OE = Value
            ' Once both key parts are non-empty, this triggers SebePodigni, so header values set
            ' before the key may be replaced by loaded ones.
            If KompletenKluc(True) = True Then
                SebePodigni()
            End If
        End Set
    End Property

    Public Property Broj_Dok() As String
        Get
            Return bBroj_Dok
        End Get
        Set(ByVal Value As String)
            bBroj_Dok = Value
            ' Same reload rule as Sifra_OE: setting the number when the OE code is already set
            ' starts a load.
            If KompletenKluc(True) = True Then
                SebePodigni()
            End If
        End Set
    End Property

    Public Property Broj_Plan() As String
        Get

            Return bBroj_Plan
        End Get
        Set(ByVal Value As String)
            bBroj_Plan = Value
        End Set
    End Property

    Public Property Datum_Real() As DateTime
        Get

            Return bDatum_Real
        End Get
        Set(ByVal Value As DateTime)
            bDatum_Real = Value
        End Set
    End Property

    Public Property StatusDok() As String
        Get

            Return bStatusDok
        End Get
        Set(ByVal Value As String)
            bStatusDok = Value
        End Set
    End Property

    Public Property Delov_God() As String
        Get

            Return bDelov_God
        End Get
        Set(ByVal Value As String)
            bDelov_God = Value
        End Set
    End Property

    '...Stavki_RabPoOperStavReal...
    Public Property Stavki_RabPoOperStavReal() As RabPoOperStavReal()
        Get
            Return bStavki_RabPoOperStavReal
        End Get
        Set(ByVal Value As RabPoOperStavReal())
            ' Nothing is stored as is; unlike DrugoReset, this leaves no empty array.
            If Value Is Nothing Then
                bStavki_RabPoOperStavReal = Nothing
            Else
                Dim Brojac As Integer
                Dim IMaks As Integer = UBound(Value)
                Dim NewValue(IMaks) As RabPoOperStavReal
                ' Copies the rows into a new array, so later changes to the caller's array do not
                ' reach the stored items; the rows are structures, so their values are copied.
                Array.Copy(Value, NewValue, IMaks + 1)

                ' When the length differs, the stored array is replaced by default rows and
                ' ObrabCepnat is called, so the loop below then copies every row that is not a
                ' default value.
                If bStavki_RabPoOperStavReal Is Nothing OrElse NewValue.Length <> bStavki_RabPoOperStavReal.Length Then
                    ReDim bStavki_RabPoOperStavReal(IMaks)
                    ObrabCepnat(True)
                End If
                For Brojac = 0 To IMaks
                    ' Equals on the structure compares field values; each row that differs is
                    ' copied and ObrabCepnat is called again.
                    If Not NewValue(Brojac).Equals(bStavki_RabPoOperStavReal(Brojac)) Then
                        bStavki_RabPoOperStavReal(Brojac) = NewValue(Brojac)
                        ObrabCepnat(True)
                    End If
                Next
            End If
        End Set
    End Property

    'Funkcija koja go zema slediniot broj na dokumentot
    'spored maticniot broj na Operativna Evidencija
    Public Shared Function SledenBroj(ByVal sifra_Oe As Integer, ByVal cnTek As SqlClient.SqlConnection) As Integer
        Dim sqlRead As SqlClient.SqlDataReader
        Dim CmdSql As SqlClient.SqlCommand

        SledenBroj = 0
        ' For codes below 1 no counter is kept, and the function returns 0 without querying.
        If sifra_Oe < 1 Then
            Exit Function   'Brojac ne se vodi za sifra_Oe=0
        End If

        CmdSql = New SqlClient.SqlCommand
        With CmdSql
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_DajSledenRabPoOperReal"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@sifra_Oe", sifra_Oe))
            sqlRead = .ExecuteReader
        End With
        If sqlRead.Read = True Then
            If Not sqlRead.Item(0) Is System.DBNull.Value Then
                ' The next number is the first returned value plus one; for example, 41 gives 42.
                SledenBroj = Convert.ToInt32(sqlRead.Item(0)) + 1
            End If
        End If
        sqlRead.Close()

        ' With no row or a DBNull value the numbering starts at 1.
        If SledenBroj = 0 Then
            SledenBroj = 1
        End If
    End Function

    Public Shared Function ProveriProcesFazaNositel(ByVal wSifra_Oe As String, ByVal wDelov_God As String, ByVal wSifra_Div As String, _
             ByVal wSifra_Oper As String, _
             ByRef Proces As String, ByRef TekFaza As Integer, ByRef PoslFaza As Integer, ByRef MinFaza As Integer, ByRef MaxFaza As Integer) As Boolean

        Dim sqlRead As SqlClient.SqlDataReader
        Dim CmdSql As New SqlClient.SqlCommand
        Try
            With CmdSql
                ' The connection here is cn, not a parameter, so this shared method depends on
                ' whatever cn holds at call time.
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniFaziProcesNositelRab"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", wSifra_Oe))
                .Parameters.Add(New SqlClient.SqlParameter("@Delov_God", wDelov_God))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", wSifra_Div))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oper", wSifra_Oper))
                sqlRead = .ExecuteReader
            End With
            With sqlRead
                ' When several rows come back, the ByRef outputs keep the last row's values; with
                ' no rows they keep the caller's values and the result is still True.
                While .Read()
                    Proces = Konv.ObjVoStr(.Item("Sifra_PProces"))
                    TekFaza = Konv.ObjVoInt(.Item("TekFaza"))
                    PoslFaza = Konv.ObjVoInt(.Item("PoslFaza"))
                    MinFaza = Konv.ObjVoInt(.Item("MinFaza"))
                    MaxFaza = Konv.ObjVoInt(.Item("MaxFaza"))
                End While
                .Close()
            End With
            ProveriProcesFazaNositel = True

        Catch ERR As Exception
            ' On an error the reader is closed if it was opened, and the function returns its
            ' default False with the outputs possibly partly set.
            If Not sqlRead Is Nothing AndAlso sqlRead.IsClosed = False Then sqlRead.Close()
        End Try

    End Function

    Public Shared Function NajdiFaziProces(ByVal wSifra_Div As String, ByVal wSifra_Oper As String, ByRef PoslFazaGrid As Integer) As Boolean
        Dim TekCmdSql As New SqlClient.SqlCommand
        ' PoslFazaGrid is reset before the query, so it stays 0 when the call fails.
        PoslFazaGrid = 0

        Try
            With TekCmdSql
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniFaziProces"

                .Parameters.Clear()

                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", wSifra_Div))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oper", wSifra_Oper))
                ' ExecuteScalar returns the first column of the first row, which Konv.ObjVoInt
                ' turns into the phase number.
                PoslFazaGrid = Konv.ObjVoInt(.ExecuteScalar)

            End With
            ' True only when the query completed; any exception is swallowed, and the function
            ' then returns False.
            NajdiFaziProces = True
        Catch ex As Exception

        End Try

    End Function


End Class
