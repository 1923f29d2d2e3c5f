''' <summary>
''' Holds a transport order keyed by an organisational-unit code and an order number, with vehicle,
''' driver, date, distance and destination fields plus an array of item lines that point to
''' documents. The base class drives persistence through these overrides: ParamNov and ParamIzm
''' build the header parameters in ParamOpst, then DodatnoNov and DodatnoIzm write the items one
''' procedure call at a time, and delete removes all items with DodBrs. Setting Sifra_OE or
''' Broj_Trans loads the order as soon as both key parts are present. Loading fills the header in
''' Smesti and the items in PodigniDodatno. The Podigni overload that takes an outside key stores it
''' in pSifra_OE and pBroj_Trans, which ParamPodigni uses when SebePodigni is False.
''' </summary>
Public Class BazaTransNal
    Inherits BazaOpstObj

    Public Event DodeliOdObj()
    Public Event SmenetBroj()

    Private bPovekeObidi As Boolean

    ''' <summary>
    ''' The keys are kept as text, but ParamKluc converts them with CShort and CInt, so both must
    ''' hold numeric text whenever a command is built from them.
    ''' </summary>
    Private bSifra_OE, bBroj_Trans, bSifra_Prev As String

    Dim bDatum_TransNal As Date

    Dim bVozilo, bVidVozilo As String

    Dim bVozac As String

    Dim bKrajna_Dest As String

    Dim bOddalecenost As Integer

    Dim bBr_istov_Mesta As Integer

    ''' <summary>
    ''' Key given to the Podigni overload; only ParamKluc_OdParam reads it.
    ''' </summary>
    Private pSifra_OE, pBroj_Trans As String

    Public Structure StavkiTransNal
        Dim DokrID As Integer
        Dim Sifra_oe, Sifra_Dok As String
        Dim Broj_Dok As String
        Dim Datum_Dok As Date
        Dim Iznos As Decimal
        Dim ImeKomint As String
        Dim Opis As String
    End Structure

    ''' <summary>
    ''' Item lines; Nothing means the order has no items.
    ''' </summary>
    Dim bStavkiTransNal() As StavkiTransNal

    Public Sub New()
        bPovekeObidi = True
    End Sub

    Public Overrides Function InternoIme() As String
        Return "TransNal"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra_OE = ""
        bBroj_Trans = ""
        bPovekeObidi = True
    End Sub

    ''' <summary>
    ''' Keeps the key and resets the header: the date becomes today and the items become Nothing.
    ''' </summary>
    Public Overrides Sub DrugoReset()

        bSifra_Prev = ""

        bDatum_TransNal = Date.Today

        bVozilo = ""
        bVidVozilo = ""

        bVozac = ""

        bKrajna_Dest = ""

        bOddalecenost = 0
        bBr_istov_Mesta = 0

        bPovekeObidi = True
        bStavkiTransNal = Nothing

    End Sub

    ''' <summary>
    ''' When SebePodigni is True the order's own key is sent; otherwise pSifra_OE and pBroj_Trans
    ''' are sent.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniTransNal"
            .Parameters.Clear()
            If SebePodigni Then ParamKluc(MojCmd) Else ParamKluc_OdParam(MojCmd)
        End With
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajTransNal"
            ParamOpst(MojCmd, True, False, True)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_IzmeniTransNal"
            ParamOpst(MojCmd, False, True, False)
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiTransNal"
            .Parameters.Clear()
            ParamKluc(MojCmd)
        End With
    End Sub

    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand, ByVal DaliKompBroj As Boolean, ByVal DaliIzm As Boolean, ByVal DaliMozePovekeObidi As Boolean)
        With MojCmd
            .Parameters.Clear()
            ParamKluc(MojCmd)
            .Parameters.Add(New SqlClient.SqlParameter("@Vozilo", bVozilo))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Vid_Voz", bVidVozilo))
            .Parameters.Add(New SqlClient.SqlParameter("@Vozac", bVozac))
            ' Empty Sifra_Prev and Krajna_Dest are sent as DBNull; the other text fields are sent
            ' as they are, even when empty.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prev", IIf(bSifra_Prev = "", DBNull.Value, bSifra_Prev)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_TransNal", bDatum_TransNal))
            .Parameters.Add(New SqlClient.SqlParameter("@Oddalecenost", bOddalecenost))
            .Parameters.Add(New SqlClient.SqlParameter("@Krajna_Dest", IIf(bKrajna_Dest = "", DBNull.Value, bKrajna_Dest)))
            .Parameters.Add(New SqlClient.SqlParameter("@Br_istov_Mesta", bBr_istov_Mesta))

            ' With DaliMozePovekeObidi False, @Maxobidi = 1 is always added; with True, as from
            ' ParamNov, it is added only when bPovekeObidi is False.
            If DaliKompBroj Then
                If Not DaliMozePovekeObidi Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Maxobidi", 1))
                Else : If Not bPovekeObidi Then .Parameters.Add(New SqlClient.SqlParameter("@Maxobidi", 1))
                End If
                ' This works only because ParamKluc has already added @Broj_Trans; as InputOutput
                ' it carries the assigned number back, and SmestiID reads it from there.
                .Parameters("@Broj_Trans").Direction = ParameterDirection.InputOutput
            End If
        End With
    End Sub
    Protected Overrides Sub SmestiID(ByVal NovCmd As SqlClient.SqlCommand, ByVal ParalDok As Boolean)
        ' Stores the number assigned by the procedure, converted to text, as the order's key.
        bBroj_Trans = NovCmd.Parameters("@Broj_Trans").Value
    End Sub

    ''' <summary>
    ''' Writes one item per procedure call on the same command. Nothing, or an empty array (UBound
    ''' -1), writes nothing and returns True. An item whose call returns non-zero stops the loop
    ''' with False.
    ''' </summary>
    Private Function CistoDodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim i As Integer

        If bStavkiTransNal Is Nothing Then Return True

        With MojCmd
            For i = 0 To UBound(bStavkiTransNal)
                ' The command text and parameters are set again on every pass, because the same
                ' command is reused for each item.
                .CommandText = "sp_ZacuvajTransNalStav"
                .Parameters.Clear()
                ParamKluc(MojCmd)
                .Parameters.Add(New SqlClient.SqlParameter("@DokrID", bStavkiTransNal(i).DokrID))
                .Parameters.Add(New SqlClient.SqlParameter("@Opis", bStavkiTransNal(i).Opis))
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                If CInt(.Parameters("@Greska").Value) <> 0 Then Return False
            Next
        End With

        Return True
    End Function

    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Return CistoDodatnoNov(MojCmd)
    End Function

    ''' <summary>
    ''' Deletes all items of the order in one call; the result is True only when the procedure
    ''' returns 0, and any exception is caught and gives False.
    ''' </summary>
    Protected Function DodBrs(ByVal MojCmd As SqlClient.SqlCommand, ByVal ParalDok As Boolean) As Boolean
        Dim Greska As Integer

        Dim Rez As Boolean = False
        Try

            With MojCmd
                .CommandText = "sp_BrisiTransNalStav"
                .Parameters.Clear()
                ParamKluc(MojCmd)

                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                Greska = .Parameters("@Greska").Value
                If Greska = 0 Then Rez = True Else Rez = False
            End With

        Catch excp As Exception
        End Try
        Return Rez
    End Function

    Protected Overrides Function StaroDodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Return DodBrs(MojCmd, False)
    End Function

    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Return DodatnoNov(MojCmd)
    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Return DodBrs(MojCmd, False)
    End Function

    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", CShort(bSifra_OE)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Trans", CInt(bBroj_Trans)))
        End With
    End Sub

    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", CInt(pSifra_OE)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Trans", CInt(pBroj_Trans)))
        End With
    End Sub

    ''' <summary>
    ''' No field is checked here, so any state other than Nedefiniran passes.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim sNeIsp, sPoleP, sGrPole, sPoraka As String
        Dim Ok As Boolean

        sNeIsp = resTek.GetStrRob("nevneseno") : sPoleP = resTek.GetStrRob("pole")

        sGrPole = ""

        If Me.eSostojba = SostDataObj.Nedefiniran Then NasaGreska.Poraka = "Nedefiniran" : Return False

        If (sGrPole <> "") Then NasaGreska.Poraka = sNeIsp + sPoleP + sGrPole : Return False

        Return True
    End Function

    ''' <summary>
    ''' Nullable columns go through ObjVoStr and ObjVoInt, and the others are converted directly. An
    ''' error is shown and not rethrown, so the fields after the failing column keep their earlier
    ''' values.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                bSifra_OE = CStr(sqlRead("Sifra_OE")).Trim
                bBroj_Trans = CStr(sqlRead("Broj_Trans")).Trim
            End If
            bVozilo = CStr(sqlRead("Vozilo"))
            bVidVozilo = ObjVoStr(sqlRead("Sifra_Vid_Voz"))
            bVozac = CStr(sqlRead("Vozac"))
            bSifra_Prev = ObjVoStr(sqlRead("Sifra_Prev"))
            bDatum_TransNal = CDate(sqlRead("Datum_TransNal"))
            bKrajna_Dest = ObjVoStr(sqlRead("Krajna_Dest"))
            bOddalecenost = ObjVoInt(sqlRead("Oddalecenost"))
            bBr_istov_Mesta = ObjVoInt(sqlRead("Br_istov_Mesta"))

        Catch EX As Exception
            MsgBox("Smesti: " & EX.Message & EX.Source & EX.GetBaseException.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Needs a non-empty bBroj_Trans and builds the key with ParamKluc.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
        Dim cmDod As New SqlClient.SqlCommand
        Dim myReader As SqlClient.SqlDataReader
        Dim Uspesno As Boolean

        Try
            If bBroj_Trans.Trim = "" Then MsgBox("Greska -- bBroj_Trans") : Exit Sub

            With cmDod
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniTransNalStav"
                .Parameters.Clear()
                ParamKluc(cmDod)
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

            End With

            myReader = cmDod.ExecuteReader

            DodeliStavkiOdReader(myReader)

            myReader.Close()

            ' The return value is read only after the reader is closed, because SqlClient fills
            ' return parameters only once the reader is closed.
            If CInt(cmDod.Parameters("@Greska").Value) <> 0 Then MsgBox("Greska - Dodaj StavkiTransNal") : Exit Sub

        Catch excp As Exception
            Uspesno = False
            MessageBox.Show(excp.GetBaseException.ToString & " " & excp.Message)
            ' Closes a reader that an exception left open, so the connection can run further
            ' commands.
            If myReader IsNot Nothing AndAlso myReader.IsClosed = False Then myReader.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Starts from a zero-length array, not Nothing, and grows it by one per row. Zero rows give an
    ''' empty array, which CistoDodatnoNov treats as nothing to write. ImeKomint joins code and
    ''' name, for example "105" and "Market" give "105 Market".
    ''' </summary>
    Private Sub DodeliStavkiOdReader(ByVal sqlRead As SqlClient.SqlDataReader)
        Dim i As Integer = -1


        ReDim bStavkiTransNal(-1)


        While sqlRead.Read
            i += 1
            ReDim Preserve bStavkiTransNal(i)

            With bStavkiTransNal(i)
                .DokrID = ObjVoInt(sqlRead("DokrID"))
                .Opis = ObjVoStr(sqlRead("Opis"))
                .Sifra_oe = CStr(sqlRead("OEDok"))
                .Sifra_Dok = CStr(sqlRead("Sifra_Dok"))
                .Broj_Dok = CStr(sqlRead("Broj_Dok"))
                .Datum_Dok = CDate(sqlRead("Datum_Dok"))
                .Iznos = CDec(sqlRead("Toc200"))
                .ImeKomint = ObjVoStr(sqlRead("Sifra_Kup")) + " " + ObjVoStr(sqlRead("ImeKup"))
            End With
        End While
    End Sub

    ''' <summary>
    ''' With GledajBroj False only the unit code is needed, which is how SledenBroj checks it before
    ''' computing the next number.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_OE = "" Then Return False
        If GledajBroj Then If bBroj_Trans = "" Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Stores the outside key for ParamKluc_OdParam and loads with SebePodigni False; DodeliOdObj
    ''' is raised whether or not the load succeeded.
    ''' </summary>
    Public Overloads Function Podigni(ByVal Sifra_oe As String, ByVal Sifra_dok As String, ByVal Broj_dok As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        Dim B As Boolean

        pSifra_OE = Sifra_oe
        pBroj_Trans = Broj_dok
        B = Podigni(False, OpcPostoi, NasaGreska)

        RaiseEvent DodeliOdObj()
        Return B
    End Function

    ''' <summary>
    ''' Loads by the object's own key; the error details go into a local and are not passed back.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim B As Boolean
        Dim NasaGreska As Greski

        B = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
        Return B
    End Function


    ''' <summary>
    ''' Returns the highest number for the unit plus one, for example 41 gives "42". It returns ""
    ''' when there is no unit code, and it runs on the shared connection cn.
    ''' </summary>
    Public Function SledenBroj() As String
        Dim myReader As SqlClient.SqlDataReader
        Dim cmdMoj As New SqlClient.SqlCommand
        Dim SB As String

        If Not KompletenKluc(False) Then Return ""

        With cmdMoj
            .Connection = cn
            .CommandType = CommandType.Text

            .CommandText = "SELECT MAX(Broj_Trans) FROM TransNal WHERE Sifra_oe = @Sifra_oe"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_oe", bSifra_OE))

            myReader = .ExecuteReader()
        End With

        ' When the table has no rows for the unit, MAX is DBNull, so SB stays Nothing; VB's =
        ' treats Nothing as equal to "", so the next line turns it into "1".
        If myReader.Read Then If myReader(0) IsNot DBNull.Value Then SB = CStr(CInt(myReader(0)) + 1)
        myReader.Close()

        If SB = "" Then SB = "1"

        Return SB
    End Function

    Public Overloads Property Sifra_OE() As String
        Get
            Return bSifra_OE
        End Get
        Set(ByVal Value As String)
            ' Value must not be Nothing because of .Trim. Once the number is also set, assigning
            ' the unit code reloads the order.
            bSifra_OE = Value.Trim
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Overloads Property Broj_Trans() As String
        Get
            Return bBroj_Trans
        End Get
        Set(ByVal Value As String)
            Dim Konv As Integer, sBroj As String

            sBroj = Trim(Value)
            Konv = TxtVoInt(sBroj)
            ' A TxtVoInt result of 0 clears the number, so a zero number is never kept; a result
            ' of 7 stores "7".
            If Konv = 0 Then sBroj = "" Else sBroj = Konv.ToString
            bBroj_Trans = sBroj

            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property Vozilo() As String
        Get
            Return bVozilo
        End Get
        Set(ByVal Value As String)
            ' Like the other header setters, this returns early when nothing changes, and
            ' otherwise stores the value and calls ObrabCepnat(True).
            If bVozilo = Value Then Exit Property
            bVozilo = Value
            ObrabCepnat(True)
        End Set
    End Property

    Public Property SifraVidVoz() As String
        Get
            Return bVidVozilo
        End Get
        Set(ByVal Value As String)
            If bVidVozilo = Value Then Exit Property
            bVidVozilo = Value
            ObrabCepnat(True)
        End Set
    End Property

    Public Property Vozac() As String
        Get
            Return bVozac
        End Get
        Set(ByVal Value As String)
            If bVozac = Value Then Exit Property
            bVozac = Value
            ObrabCepnat(True)
        End Set
    End Property

    Public Property Sifra_Prev() As String
        Get
            Return bSifra_Prev
        End Get
        Set(ByVal Value As String)
            If bSifra_Prev = Value Then Exit Property
            bSifra_Prev = Value
            ObrabCepnat(True)
        End Set
    End Property

    Public Property Krajna_Dest() As String
        Get
            Return bKrajna_Dest
        End Get
        Set(ByVal Value As String)
            If bKrajna_Dest = Value Then Exit Property
            bKrajna_Dest = Value
            ObrabCepnat(True)
        End Set
    End Property

    Public Property Oddalecenost() As Integer
        Get
            Return bOddalecenost
        End Get
        Set(ByVal Value As Integer)
            If Value = bOddalecenost Then Exit Property
            bOddalecenost = Value
            ObrabCepnat(True)
        End Set
    End Property

    Public Property Br_istov_Mesta() As Integer
        Get
            Return bBr_istov_Mesta
        End Get
        Set(ByVal Value As Integer)
            If Value = bBr_istov_Mesta Then Exit Property
            bBr_istov_Mesta = Value
            ObrabCepnat(True)
        End Set
    End Property

    Public Property Datum_TransNal() As Date
        Get
            Return bDatum_TransNal
        End Get
        Set(ByVal Value As Date)
            If Value = bDatum_TransNal Then Exit Property
            bDatum_TransNal = Value
            ObrabCepnat(True)
        End Set
    End Property


    ''' <summary>
    ''' The getter hands out the internal array itself, so changing its elements changes the order.
    ''' The setter copies the structures by value and reallocates only when the upper bound differs,
    ''' and it does not call ObrabCepnat.
    ''' </summary>
    Public Property Stavki() As StavkiTransNal()
        Get
            Return bStavkiTransNal
        End Get
        Set(ByVal value() As StavkiTransNal)
            Dim N, i As Integer

            If value Is Nothing Then bStavkiTransNal = Nothing : Exit Property

            N = UBound(value)

            If bStavkiTransNal Is Nothing OrElse UBound(value) <> UBound(bStavkiTransNal) Then
                ReDim bStavkiTransNal(N)
            End If

            For i = 0 To N
                bStavkiTransNal(i) = value(i)
            Next
        End Set
    End Property

    ''' <summary>
    ''' A plain flag with no side effects; KlucReset and DrugoReset set it back to True.
    ''' </summary>
    Public Property PovekeObidi() As Boolean
        Get
            Return bPovekeObidi
        End Get
        Set(ByVal value As Boolean)
            bPovekeObidi = value
        End Set
    End Property

End Class
