' Keeps one compensation record in memory and maps it to stored procedures by overriding the hooks
' of BazaOpstObj. The record has a header (number, description, customer code, two dates, two
' account codes) and an array of StaKomp line items. ParamPodigni, ParamNov, ParamIzm and
' ParamBrisi give the header commands their text and parameters. The line items are written by
' DodatnoNov and DodatnoIzm, deleted by DodBrs and read by PodigniDodatno, each through separate
' procedures. Nearly every command is keyed by ParamKluc, which sends bBroj_komp as an integer;
' the exception is when ParamPodigni gets False, in which case it sends pBroj_Komp, which the
' public Podigni overload fills. Setting Broj_Komp to a nonzero number loads that record at once.
Option Strict On
Option Explicit On 

Public Class BazaKomp
    Inherits BazaOpstObj

    Public Event SmenetBroj()
    Public Event DodeliOdObj()
    ''' <summary>
    ''' Separate instance used only by SledenBroj; the Broj_Komp it loads is the base of the next
    ''' number.
    ''' </summary>
    Private WithEvents MojBrKomp As New BazaBrKomp


    Public Overrides Function InternoIme() As String
        Return "Kompenzacii"
    End Function

    ''' <summary>
    ''' Clears the key. An empty bBroj_komp makes KompletenKluc(True) false, and it must become a
    ''' number before ParamKluc can convert it.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bBroj_komp = ""
        bPovekeObidi = True
    End Sub


    ''' <summary>
    ''' Both dates default to today. The three code fields become empty strings, which are later
    ''' sent as NULL, and PovekeObidi goes back to True.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bOpis = ""
        bSifra_Kup = ""
        bDatum_Komp = Today
        bDatumDo = Today
        bKtoKup = ""
        bKtoDob = ""
        bPovekeObidi = True
    End Sub


    ''' <summary>
    ''' When SebePodigni is True, the header load is keyed on the current bBroj_komp. When it is
    ''' False, the load is keyed on pBroj_Komp, which the public Podigni overload fills.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "SP_PodigniKompenzZag"
            .Parameters.Clear()

            If (SebePodigni) Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If

        End With
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd

            .CommandText = "SP_ZacuvajKompenz"
            ParamOpst(MojCmd, True, False, True)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd

            .CommandText = "SP_IzmeniKompenz"
            ParamOpst(MojCmd, False, True, False)
        End With
    End Sub


    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd

            .CommandText = "SP_BrisiKompenz"
            .Parameters.Clear()
            ParamKluc(MojCmd)
        End With
    End Sub

    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand, ByVal DaliKompBroj As Boolean, ByVal DaliIzm As Boolean, ByVal DaliMozePovekeObidi As Boolean)
        With MojCmd
            .Parameters.Clear()
            ParamKluc(MojCmd)
            .Parameters.Add(New SqlClient.SqlParameter("@Opis", bOpis))
            ' IIf picks DBNull for an empty customer code, so the column gets NULL rather than an
            ' empty string. The two account codes below follow the same rule.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", IIf(bSifra_Kup = "", DBNull.Value, bSifra_Kup)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Komp", bDatum_Komp))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", bDatumDo))

            .Parameters.Add(New SqlClient.SqlParameter("@KtoKup", IIf(bKtoKup = "", DBNull.Value, bKtoKup)))
            .Parameters.Add(New SqlClient.SqlParameter("@KtoDob", IIf(bKtoDob = "", DBNull.Value, bKtoDob)))

            If DaliKompBroj Then
                If Not DaliMozePovekeObidi Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Maxobidi", 1))
                ElseIf Not bPovekeObidi Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Maxobidi", 1))
                End If

                ' Marks the key parameter added by ParamKluc as InputOutput, so the value written
                ' by the procedure comes back for SmestiID.
                .Parameters("@Broj_Komp").Direction = ParameterDirection.InputOutput
            End If

        End With
    End Sub
    Protected Overrides Sub SmestiID(ByVal NovCmd As SqlClient.SqlCommand, ByVal ParalDok As Boolean)
        ' Copies the number returned in @Broj_Komp after an insert into bBroj_komp.
        bBroj_komp = Convert.ToString(NovCmd.Parameters("@Broj_Komp").Value)
    End Sub

    ''' <summary>
    ''' Inserts the line items with sp_ZacuvajKompStav on the caller's command, one execution per
    ''' item, and returns False at the first nonzero return value. A Nothing array, or an empty one
    ''' with upper bound -1, inserts nothing and returns True.
    ''' </summary>
    Private Function CistoDodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim lVr As Decimal
        Dim i As Integer

        If bStaKomp Is Nothing Then Return True
        For i = 0 To UBound(bStaKomp)
            With MojCmd
                .CommandText = "sp_ZacuvajKompStav"
                .Parameters.Clear()

                ParamKluc(MojCmd)

                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_oe", bStaKomp(i).StSifra_Oe))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_dok", bStaKomp(i).StSifra_dok))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_dok", bStaKomp(i).StBroj_dok))
                .Parameters.Add(New SqlClient.SqlParameter("@Brojdok", bStaKomp(i).StBrojdok))

                .Parameters.Add(New SqlClient.SqlParameter("@Datum_dok", bStaKomp(i).StDatum_dok))

                ' A zero amount is sent as NULL. For example, an item with debit 150 and credit 0
                ' sends 150 and NULL.
                lVr = bStaKomp(i).StDolzi
                If lVr = 0 Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Dolzi", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Dolzi", lVr))
                End If


                lVr = bStaKomp(i).StPobaruva
                If lVr = 0 Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Pobaruva", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Pobaruva", lVr))
                End If
                ' The procedure's return value lands in @Greska; anything but 0 is treated as
                ' failure.
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()
                If Convert.ToInt32(.Parameters("@Greska").Value) <> 0 Then Return False
            End With
        Next i
        Return True
    End Function

    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Return CistoDodatnoNov(MojCmd)
    End Function

    ''' <summary>
    ''' Deletes the line items keyed by the current number with sp_BrisiKompStav. Returns True only
    ''' when the return value is 0. A nonzero value gives False, and so does an exception, because
    ''' DodBrs was set to False before the Try and the Catch leaves it unchanged.
    ''' </summary>
    Protected Function DodBrs(ByVal MojCmd As SqlClient.SqlCommand, ByVal ParalDok As Boolean) As Boolean
        DodBrs = False
        Try
            With MojCmd
                .CommandText = "sp_BrisiKompStav"

                .Parameters.Clear()

                ParamKluc(MojCmd)

                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()
                Dim lGreska As Integer = Convert.ToInt32(.Parameters("@Greska").Value)

                If lGreska = 0 Then
                Else
                    Return False
                End If
            End With
            Return True

        Catch ex As Exception

        End Try
    End Function


    Protected Overrides Function StaroDodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Return DodBrs(MojCmd, False)
    End Function

    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        ' An update writes the items again through the insert path, sending every element of
        ' bStaKomp.
        If Not DodatnoNov(MojCmd) Then Return False
        Return True
    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Return DodBrs(MojCmd, False)
    End Function

    ''' <summary>
    ''' bBroj_komp must hold an integer, because Convert.ToInt32 throws on an empty or non-numeric
    ''' string, such as the one left by KlucReset.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_komp", Convert.ToInt32(bBroj_komp)))
        End With
    End Sub

    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_komp", Convert.ToInt32(pBroj_Komp)))
        End With
    End Sub

    ''' <summary>
    ''' Fails with the text Nedefiniran in NasaGreska.Poraka when the object state is Nedefiniran;
    ''' otherwise returns True.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim sVrPoraka As String
        Dim PorTekst As String = resTek.GetStrRob("nevneseno")
        Dim sPolePor As String = resTek.GetStrRob("pole")
        sVrPoraka = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If


        If sVrPoraka <> "" Then
            NasaGreska.Poraka = PorTekst + sPolePor + sVrPoraka
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Reads one header row; DaliSifra decides whether the trimmed number is taken too. Nullable
    ''' codes go through Konv.ObjVoStr. If a column read fails, a message box shows the error and
    ''' the fields after it keep their earlier values.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then bBroj_komp = Convert.ToString(sqlRead("Broj_komp")).Trim()
            bOpis = Convert.ToString(sqlRead("Opis"))
            bSifra_Kup = Konv.ObjVoStr(sqlRead("Sifra_Kup"))
            bDatumDo = Convert.ToDateTime(sqlRead("Datum_do"))
            bDatum_Komp = Convert.ToDateTime(sqlRead("Datum_komp"))
            bKtoKup = Konv.ObjVoStr(sqlRead("KtoKup"))
            bKtoDob = Konv.ObjVoStr(sqlRead("KtoDob"))

        Catch ex As Exception
            MsgBox("Smesti: " + ex.Message + ex.Source + ex.GetBaseException.ToString)
        End Try

    End Sub


    ''' <summary>
    ''' Loads the line items of the current number. A blank number shows a message and leaves
    ''' bStaKomp as it was.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
        Dim sqlComm As New SqlClient.SqlCommand
        Dim sqlRead As SqlClient.SqlDataReader = Nothing
        Dim DaliBI As Boolean
        Try

            If bBroj_komp.Trim = "" Then
                MsgBox("Greska -- bBroj_Komp")
                Return
            End If
            With sqlComm
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_PodigniKompenzStav"
                .Parameters.Clear()

                ParamKluc(sqlComm)

                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
            End With

            sqlRead = sqlComm.ExecuteReader()
            ' The old array is kept so it can be restored when the procedure reports an error.
            Dim lStari() As StaKomp = bStaKomp
            DodeliStavkiOdReader(sqlRead)
            ' The reader is closed before @Greska is read, because SqlClient fills return values
            ' only after the reader closes.
            sqlRead.Close()
            Dim lGreska As Integer = Convert.ToInt32(sqlComm.Parameters("@Greska").Value)

            If lGreska <> 0 Then
                bStaKomp = lStari
                MsgBox("Greska - Dodaj STAKOMPENZ")
                Return
            End If

        Catch ex As Exception
            ' On an exception the error is shown and an open reader is closed. bStaKomp may by
            ' then hold only the rows read so far, since DodeliStavkiOdReader had already replaced
            ' it.
            DaliBI = False
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
            If Not sqlRead Is Nothing Then
                If Not sqlRead.IsClosed Then sqlRead.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds bStaKomp from the reader, growing it by one element per row with ReDim Preserve.
    ''' Three rows give indices 0 to 2; no rows leave an empty array with upper bound -1 rather than
    ''' Nothing.
    ''' </summary>
    Private Sub DodeliStavkiOdReader(ByVal sqlRead As System.Data.SqlClient.SqlDataReader)
        Dim rBr As Integer = -1
        ReDim bStaKomp(-1)
        While sqlRead.Read
            rBr = rBr + 1
            ReDim Preserve bStaKomp(rBr)

            With bStaKomp(rBr)
                .StSifra_Oe = Konv.ObjVoStr(sqlRead("sifra_oe"))
                .StSifra_dok = Konv.ObjVoStr(sqlRead("sifra_dok"))
                .StBroj_dok = Konv.ObjVoStr(sqlRead("broj_dok"))
                .StBrojdok = Konv.ObjVoStr(sqlRead("brojdok"))
                .StDatum_dok = Convert.ToDateTime(sqlRead("Datum_dok"))

                .StDolzi = Konv.ObjVoDec(sqlRead("dolzi"))
                .StPobaruva = Konv.ObjVoDec(sqlRead("pobaruva"))

            End With
        End While
    End Sub



    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        ' With GledajBroj False the key always counts as complete; with True it needs a non-empty
        ' number.
        Return Not (GledajBroj AndAlso bBroj_komp = "")
    End Function


    ''' <summary>
    ''' Only Broj_dok is used. It is stored in pBroj_Komp, which ParamKluc_OdParam sends, and the
    ''' load runs with its first argument False. DodeliOdObj is raised whatever the result.
    ''' </summary>
    Public Overloads Function Podigni(ByVal Sifra_oe As String, ByVal Sifra_dok As String, ByVal Broj_dok As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean

        pBroj_Komp = Broj_dok

        Podigni = Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function

    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function

    ''' <summary>
    ''' Returns one more than the Broj_Komp that MojBrKomp loads, converted through Konv.TxtVoInt; a
    ''' loaded 41 gives 42. If that load fails, the result is 1.
    ''' </summary>
    Public Function SledenBroj() As String
        If Not KompletenKluc(False) Then
            Return ""
        End If
        Dim NasaGreska As Greski

        With MojBrKomp
            If .Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska) Then
                SledenBroj = Convert.ToString(Konv.TxtVoInt(.Broj_Komp) + 1)
            Else
                SledenBroj = "1"
            End If
        End With
    End Function

    Public Property Broj_Komp() As String
        Get
            Return bBroj_komp
        End Get

        Set(ByVal Value As String)
            ' The text is normalised through Konv.TxtVoInt. A result of 0 clears the key, and any
            ' other value is stored in plain decimal form, so input that TxtVoInt reads as 7 is
            ' stored as 7 whatever its padding.
            Dim lString As String = Trim(Value)
            Dim lInt As Integer


            lInt = Konv.TxtVoInt(lString)
            If lInt = 0 Then
                lString = ""
            Else
                lString = lInt.ToString
            End If

            bBroj_komp = lString
            ' A non-empty number loads that record immediately through SebePodigni.
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property Opis() As String
        Get
            Return bOpis
        End Get

        Set(ByVal Value As String)
            ' Only a real change calls ObrabCepnat(True). The other header setters follow the same
            ' pattern, except PovekeObidi, which just stores the flag.
            If Value <> bOpis Then
                bOpis = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_Kup() As String
        Get
            Return bSifra_Kup
        End Get

        Set(ByVal Value As String)
            If Value <> bSifra_Kup Then
                bSifra_Kup = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property DatumDo() As Date
        Get
            Return bDatumDo
        End Get

        Set(ByVal Value As Date)
            If Value <> bDatumDo Then
                bDatumDo = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property KtoKup() As String
        Get
            Return bKtoKup
        End Get

        Set(ByVal Value As String)
            If Value <> bKtoKup Then
                bKtoKup = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property KtoDob() As String
        Get
            Return bKtoDob
        End Get

        Set(ByVal Value As String)
            If Value <> bKtoDob Then
                bKtoDob = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Datum_Komp() As Date
        Get
            Return bDatum_Komp
        End Get

        Set(ByVal Value As Date)
            If Value <> bDatum_Komp Then
                bDatum_Komp = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property PovekeObidi() As Boolean
        Get
            Return bPovekeObidi
        End Get

        Set(ByVal Value As Boolean)
            bPovekeObidi = Value
        End Set
    End Property

    Public Property Stavki() As StaKomp()
        Get
            ' Hands out the field array itself, so changes the caller makes to its elements reach
            ' this object.
            Return bStaKomp
        End Get

        Set(ByVal Value As StaKomp())
            Dim rBr As Integer
            Dim i As Integer

            ' Nothing clears the items. Otherwise the elements are copied into bStaKomp, which is
            ' reallocated only when the length differs; for example, 5 items into a 5-item array
            ' reuse it, while 3 items replace it.
            If Value Is Nothing Then

                bStaKomp = Nothing

            Else

                rBr = UBound(Value)

                If bStaKomp Is Nothing OrElse UBound(Value) <> UBound(bStaKomp) Then

                    ReDim bStaKomp(rBr)

                End If

                For i = 0 To rBr
                    bStaKomp(i) = Value(i)
                Next

            End If

        End Set
    End Property

    Private bBroj_komp As String
    Private bOpis As String
    Private bSifra_Kup As String
    Private bDatum_Komp As Date
    Private bDatumDo As Date
    Private bKtoKup As String
    Private bKtoDob As String
    ''' <summary>
    ''' Key used only by ParamKluc_OdParam and filled by the public Podigni overload.
    ''' </summary>
    Private pBroj_Komp As String
    Private bPovekeObidi As Boolean = True
    ''' <summary>
    ''' Line items. Nothing and an empty array both mean there are no items to write.
    ''' </summary>
    Private bStaKomp() As StaKomp

End Class
