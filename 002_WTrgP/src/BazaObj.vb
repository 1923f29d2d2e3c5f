''' <summary>
''' Two record classes built on BazaOpstObj map payment and order rows to objects that the base
''' class loads, saves, updates and deletes through stored procedures. Each class fills SqlCommand
''' parameters in its Param overrides, copies reader columns into its private b-fields in Smesti,
''' and checks state in VoRed. Setting a key property loads the matching row as soon as
''' KompletenKluc(True) holds, while setting any other data property only passes a real change to
''' ObrabCepnat(True). The public Podigni overloads keep an explicit key in p-fields so ParamPodigni
''' can query by it, and both load paths then raise DodeliOdObj. BazaNalozi also offers helpers that
''' compute the next order number for a given Sifra_Nal.
''' </summary>
Public Class BazaNaplata
    Inherits BazaOpstObj

    Public Event DodeliOdObj()

    ''' <summary>
    ''' Backing fields of the current payment row; the first three form the key that KompletenKluc
    ''' checks and ParamKluc sends.
    ''' </summary>
    Private bSifra_OE As String
    Private bSifra_Dok As String
    Private bBroj_Dok As String
    Private bSifra_Kup As String
    Private bDatum As Date
    Private bIznos As Decimal

    ''' <summary>
    ''' Key passed to the public Podigni overload, kept apart from the b-key so ParamPodigni can
    ''' query by it without going through the key setters, which would start their own load.
    ''' </summary>
    Private pSifra_OE As String
    Private pSifra_Dok As String
    Private pBroj_Dok As String
    'Public

    Public Overrides Function InternoIme() As String
        InternoIme = "Naplata"
    End Function
    ''' <summary>
    ''' Clears only the three key parts; customer, date and amount are reset separately by
    ''' DrugoReset.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifra_OE = ""
        bSifra_Dok = ""
        bBroj_Dok = ""
    End Sub
    ''' <summary>
    ''' Only Sifra_OE receives the supplied code; Sifra_Dok and Broj_Dok keep their values.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_OE = Sifra
    End Sub

    ''' <summary>
    ''' Defaults for a new payment: no customer, today's date and a zero amount.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bSifra_Kup = ""
        bDatum = Date.Today
        bIznos = 0
    End Sub
    ''' <summary>
    ''' Left empty, so in this class DodeliOdObj fires only from the two Podigni functions.
    ''' </summary>
    Protected Overrides Sub DodatnoRaise()

    End Sub
    ''' <summary>
    ''' Adds the three key parameters from the current b-fields without clearing first, so callers
    ''' clear Parameters beforehand. bSifra_OE must parse as a 16-bit integer, for example "12",
    ''' because Convert.ToInt16 throws on an empty or non-numeric string.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_oe", Convert.ToInt16(bSifra_OE)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", bSifra_Dok))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", bBroj_Dok))
        End With
    End Sub
    'Private
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        ' Same three parameters as ParamKluc, but taken from the p-fields set by the public
        ' Podigni overload.
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_oe", Convert.ToInt16(pSifra_OE)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", pSifra_Dok))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", pBroj_Dok))
        End With
    End Sub

    ''' <summary>
    ''' With SebePodigni True the query uses the current key, which is the setters' reload path;
    ''' with False it uses the key stored by the public Podigni overload.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniNaplata"
            .Parameters.Clear()
            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Insert and update (ParamIzm) send the same parameter set built by ParamOpst; only the
    ''' procedure name differs.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNaplata"
            ParamOpst(MojCmd, True)
        End With
    End Sub
    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand, ByVal DaliDokrId As Boolean)
        With MojCmd
            .Parameters.Clear()
            ParamKluc(MojCmd)
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok", bDatum))
            .Parameters.Add(New SqlClient.SqlParameter("@Pobaruva", bIznos))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", bSifra_Kup))
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniNaplata"
            ParamOpst(MojCmd, False)
        End With
    End Sub
    ''' <summary>
    ''' Delete needs only the key, added inline with the same Int16 conversion of bSifra_OE as in
    ''' ParamKluc.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiNaplata"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(bSifra_OE)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", bSifra_Dok))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", bBroj_Dok))
        End With
    End Sub
    ''' <summary>
    ''' Reports failure through NasaGreska.Poraka; an object in the Nedefiniran state is rejected
    ''' with that literal message.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim NasaPoraka As String
        Dim NasaPoraka1, NasaPoraka2 As String

        Dim DaliReturn As Boolean = False

        NasaPoraka1 = resTek.GetStrRob("nevneseno")
        NasaPoraka2 = resTek.GetStrRob("pole")

        NasaPoraka = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If DaliReturn OrElse NasaPoraka <> "" Then
            NasaGreska.Poraka = NasaPoraka1 & NasaPoraka2 & NasaPoraka
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' With DaliSifra True the key is also refreshed from the row, and every string column is
    ''' trimmed. An exception is only shown in a message box and not rethrown, so fields assigned
    ''' before the failing column hold new values while later ones keep their old values.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                bSifra_OE = Convert.ToString(sqlRead.Item("sifra_oe")).Trim()
                bSifra_Dok = Convert.ToString(sqlRead.Item("Sifra_Dok")).Trim()
                bBroj_Dok = Convert.ToString(sqlRead.Item("Broj_Dok")).Trim()
            End If
            bSifra_Kup = Convert.ToString(sqlRead.Item("Sifra_Kup")).Trim()
            bDatum = Konv.ObjVoDate(sqlRead.Item("Datum_Dok"))
            bIznos = Konv.ObjVoDec(sqlRead.Item("Pobaruva"))
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Sifra_OE and Sifra_Dok are always required; GledajBroj adds Broj_Dok, so
    ''' KompletenKluc(False) accepts a key without a document number.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_OE = "" OrElse bSifra_Dok = "" Then Return False
        If GledajBroj AndAlso bBroj_Dok = "" Then Return False
        Return True
    End Function


    ''' <summary>
    ''' Stores the requested key in the p-fields and lets the base load by it; the False argument
    ''' matches ParamPodigni's p-field branch. DodeliOdObj is raised whether or not the load
    ''' succeeded.
    ''' </summary>
    Public Overloads Function Podigni(ByVal Sifra_oe As String, ByVal Sifra_Dok As String, ByVal Broj_Dok As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pSifra_OE = Sifra_oe
        pSifra_Dok = Sifra_Dok
        pBroj_Dok = Broj_Dok

        Podigni = MyBase.Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function
    ''' <summary>
    ''' Reload by the current key, used by the key setters; its result and error object are
    ''' discarded, and DodeliOdObj is raised in every case.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim Temp As Greski  'só ova go definirame zatoa sto e vo deklaracija dodavame prazno
        SebePodigni = MyBase.Podigni(True, PodigniOpcii.PostoiNepostoi, Temp)
        RaiseEvent DodeliOdObj()
    End Function

    ''' <summary>
    ''' Each key setter trims the value, ignores a repeat of the current one, and reloads only once
    ''' all three key parts are filled. Starting from an empty key, setting Sifra_OE, Sifra_Dok and
    ''' then Broj_Dok loads once, on the third assignment.
    ''' </summary>
    Public Property Sifra_OE() As String
        Get
            Sifra_OE = bSifra_OE
        End Get
        Set(ByVal Value As String)
            Dim Vrednost As String
            Vrednost = Trim(Value)
            If Vrednost <> bSifra_OE Then
                bSifra_OE = Vrednost
                If KompletenKluc(True) Then
                    SebePodigni()
                End If
            End If
        End Set
    End Property

    Public Property Sifra_Dok() As String
        Get
            Sifra_Dok = bSifra_Dok
        End Get
        Set(ByVal Value As String)
            Dim Vrednost As String
            Vrednost = Trim(Value)
            If Vrednost <> bSifra_Dok Then
                bSifra_Dok = Vrednost
                If KompletenKluc(True) Then
                    SebePodigni()
                End If
            End If
        End Set
    End Property

    Public Property Broj_Dok() As String
        Get
            Broj_Dok = bBroj_Dok
        End Get
        Set(ByVal Value As String)
            Dim Vrednost As String
            Vrednost = Trim(Value)
            If Vrednost <> bBroj_Dok Then
                bBroj_Dok = Vrednost
                If KompletenKluc(True) Then
                    SebePodigni()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' The data setters change only the field and pass a real change to ObrabCepnat(True); they
    ''' never reload the row.
    ''' </summary>
    Public Property Datum_Dok() As Date
        Get
            Datum_Dok = bDatum
        End Get
        Set(ByVal Value As Date)
            If Value <> bDatum Then
                bDatum = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Iznos() As Decimal
        Get
            Iznos = bIznos
        End Get
        Set(ByVal Value As Decimal)
            If bIznos <> Value Then
                bIznos = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Trimmed before the comparison, so " K1 " counts as the same customer as "K1".
    ''' </summary>
    Public Property Sifra_Kup() As String
        Get
            Sifra_Kup = bSifra_Kup
        End Get
        Set(ByVal Value As String)
            Dim Vrednost As String
            Vrednost = Trim(Value)
            If Vrednost <> bSifra_Kup Then
                bSifra_Kup = Vrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property
End Class


''' <summary>
''' Order record keyed by the code Sifra_Nal and the numeric Broj_Nal, with helpers that propose the
''' next order number.
''' </summary>
Public Class BazaNalozi
    Inherits BazaOpstObj

    Public Event DodeliOdObj()
    ''' <summary>
    ''' Raised by SrediBroj when assigning Sifra_Nal clears a non-zero order number.
    ''' </summary>
    Public Event SmenetBroj()

    ''' <summary>
    ''' Fields of the current order; Broj_rek, PredlDatNaDok and Zafaten are filled only by Smesti
    ''' and are never sent back by ParamOpst.
    ''' </summary>
    Private bSifra_Nal As String
    Private bBrNal As Integer
    Private bStsKniz As String
    Private bDatNal As Date
    Private bVleguvaVoRekap As String
    Private bBrojRek As Integer
    Private bPredlDatNaDok As String
    Private bZafaten As String
    'Vnatresni

    Private pSifra_Nal As String
    ''' <summary>
    ''' Key passed to the public Podigni overload and read by ParamKluc_OdParam.
    ''' </summary>
    Private pBrNal As Integer

    ''' <summary>
    ''' One instance is reused by every SledenBrojqwe call on this object, and each call reloads it
    ''' with the current Sifra_Nal.
    ''' </summary>
    Private MojBrNal As New BazaBrNal
    'Public

    Public Overrides Function InternoIme() As String
        InternoIme = "Nalozi"
    End Function

    ''' <summary>
    ''' Zero is the empty order number that KompletenKluc(True) rejects.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifra_Nal = ""
        bBrNal = 0
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_Nal = Sifra
    End Sub

    Public Overrides Sub DrugoReset()
        bDatNal = Date.Today
        bStsKniz = ""
        bBrojRek = 0
        bVleguvaVoRekap = ""
        bPredlDatNaDok = ""
        bZafaten = ""
    End Sub
    ''' <summary>
    ''' Unlike BazaNaplata, listeners here also receive DodeliOdObj whenever the base class calls
    ''' this hook.
    ''' </summary>
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Insert and update share ParamOpst; only the procedure name differs.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNalozi"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniNalozi"
            ParamOpst(MojCmd)
        End With
    End Sub
    ''' <summary>
    ''' Sends the key, date, posting status and VleguvaVoRekap; the read-only fields take no part in
    ''' any save.
    ''' </summary>
    Protected Sub ParamOpst(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()

            ParamKluc(MojCmd)
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_nal", bDatNal))
            .Parameters.Add(New SqlClient.SqlParameter("@Sts_kniz", bStsKniz))
            .Parameters.Add(New SqlClient.SqlParameter("@VleguvaVoRekap", bVleguvaVoRekap))
        End With
    End Sub
    ''' <summary>
    ''' Sifra_Nal goes through Konv.TxtVoInt, while Broj_Nal is already an Integer.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", Konv.TxtVoInt(bSifra_Nal)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal", bBrNal))
        End With
    End Sub
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", Konv.TxtVoInt(pSifra_Nal)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal", pBrNal))
        End With
    End Sub
    ''' <summary>
    ''' Delete sends only the two key parameters.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiNalozi"
            .Parameters.Clear()
            ParamKluc(MojCmd)
        End With
    End Sub
    ''' <summary>
    ''' Besides the Nedefiniran state, an order whose Sts_kniz equals "D" is refused with the
    ''' resource text under "zatvnalog", so such an order cannot pass this check until that status
    ''' changes.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim NasaPoraka As String
        Dim NasaPoraka1, NasaPoraka2 As String

        NasaPoraka1 = resTek.GetStrRob("nevneseno")
        NasaPoraka2 = resTek.GetStrRob("pole")


        NasaPoraka = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If NasaPoraka <> "" Then
            NasaGreska.Poraka = NasaPoraka1 & NasaPoraka2 & NasaPoraka
            Return False
        End If

        If bStsKniz = "D" Then
            NasaGreska.Poraka = resTek.GetStrRob("zatvnalog")
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' When DaliSifra is False, only data columns are refreshed. Errors are shown in a message box
    ''' and then rethrown.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                bSifra_Nal = Convert.ToString(sqlRead.Item("Sifra_Nal"))
                ' Convert.ToInt32 throws on a NULL Broj_nal, and that error reaches the rethrow
                ' below.
                bBrNal = Convert.ToInt32(sqlRead.Item("Broj_nal"))
            End If
            ' Convert.ToDateTime also throws on a NULL date; the remaining columns go through Konv
            ' helpers instead.
            bDatNal = Convert.ToDateTime(sqlRead.Item("Datum_Nal"))
            bStsKniz = Convert.ToString(sqlRead.Item("Sts_Kniz"))
            bBrojRek = Konv.ObjVoInt(sqlRead.Item("Broj_rek"))

            bVleguvaVoRekap = Konv.ObjVoStr(sqlRead.Item("VleguvaVoRekap"))
            bPredlDatNaDok = Konv.ObjVoStr(sqlRead.Item("PredlDatNaDok"))
            bZafaten = Konv.ObjVoStr(sqlRead.Item("Zafaten"))
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Same choice as in BazaNaplata: True uses the current key, False the p-fields.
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
    ''' Needs a non-blank Sifra_Nal; GledajBroj additionally needs a non-zero Broj_Nal.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_Nal = "" Then Return False
        If GledajBroj AndAlso bBrNal = 0 Then Return False
        Return True
    End Function

    ''' <summary>
    ''' DodeliOdObj follows every call, whether or not the load succeeded.
    ''' </summary>
    Public Overloads Function Podigni(ByVal Sifra_Nal As String, ByVal Broj_Nal As Integer, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean

        pSifra_Nal = Sifra_Nal
        pBrNal = Broj_Nal

        Podigni = MyBase.Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function
    Private Function SebePodigni() As Boolean
        Dim Temp As Greski  'só ova go definirame zatoa sto e vo deklaracija dodavame prazno
        SebePodigni = MyBase.Podigni(True, PodigniOpcii.PostoiNepostoi, Temp)
        RaiseEvent DodeliOdObj()
    End Function

    ''' <summary>
    ''' Clears the order number and raises SmenetBroj only if it was non-zero; an already empty
    ''' number raises nothing.
    ''' </summary>
    Private Sub SrediBroj()
        If bBrNal = 0 Then Exit Sub
        bBrNal = 0
        RaiseEvent SmenetBroj()
    End Sub

    ''' <summary>
    ''' Reads MAX(Broj_Nal) for the code on the caller's connection, which must already be open. A
    ''' maximum of 41 yields "42", no rows or a NULL yields "1", and a blank code returns "" without
    ''' querying.
    ''' </summary>
    Public Shared Function SledenBrojOdNalozi(ByVal wSifNal As String, ByVal cnTek As SqlClient.SqlConnection) As String
        Dim rsTemp As SqlClient.SqlDataReader
        Dim cmTemp As SqlClient.SqlCommand

        SledenBrojOdNalozi = ""
        If wSifNal.Trim = "" Then Exit Function

        cmTemp = New SqlClient.SqlCommand
        With cmTemp
            .Connection = cnTek
            .CommandType = CommandType.Text
            .CommandText = "SELECT MAX(Broj_Nal) FROM Nalozi WHERE Sifra_Nal = @Sifra_Nal"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", Konv.TxtVoInt(wSifNal)))

            rsTemp = .ExecuteReader
        End With
        If rsTemp.Read Then
            If rsTemp.Item(0) IsNot System.DBNull.Value Then
                SledenBrojOdNalozi = Convert.ToString(Convert.ToInt32(rsTemp.Item(0)) + 1)
            End If
        End If
        ' Closing the reader frees the connection for the caller's next command.
        rsTemp.Close()
        If SledenBrojOdNalozi = "" Then SledenBrojOdNalozi = "1"
    End Function

    ''' <summary>
    ''' Loads the BazaBrNal record for the code and returns its Broj_nal plus one, so "7" gives "8".
    ''' A failed load gives "1", and a blank code gives "".
    ''' </summary>
    Public Shared Function SledenBrojOdBrNal(ByVal wSifNal As String) As String
        SledenBrojOdBrNal = ""
        If wSifNal.Trim = "" Then Exit Function

        Dim MojBrNal As New BazaBrNal
        Dim NasaGreska As Greski

        With MojBrNal
            .Sifra_Nal = wSifNal
            If .Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska) Then
                SledenBrojOdBrNal = Convert.ToString(Konv.TxtVoInt(.Broj_nal) + 1)
            Else
                SledenBrojOdBrNal = "1"
            End If
        End With
    End Function
    ''' <summary>
    ''' Instance form of SledenBrojOdBrNal that uses this object's Sifra_Nal and the MojBrNal field.
    ''' It returns "" when Sifra_Nal is blank; KompletenKluc(False) ignores the number.
    ''' </summary>
    Public Function SledenBrojqwe() As String
        If Not KompletenKluc(False) Then Return ""

        Dim bNasaGreska As Greski

        With MojBrNal
            .Sifra_Nal = bSifra_Nal
            If .Podigni(True, PodigniOpcii.PostoiNepostoi, bNasaGreska) Then
                SledenBrojqwe = Convert.ToString(Konv.TxtVoInt(.Broj_nal) + 1)
            Else
                SledenBrojqwe = "1"
            End If
        End With
    End Function

    Public Property Sifra_Nal() As String
        Get
            Sifra_Nal = bSifra_Nal
        End Get
        Set(ByVal Value As String)
            ' No change check: any assignment trims the code and clears the order number through
            ' SrediBroj, so KompletenKluc(True) then fails and the row loads only once Broj_Nal is
            ' set. Set Sifra_Nal first, then Broj_Nal.
            bSifra_Nal = Value.Trim

            SrediBroj()

            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set

    End Property
    Public Property Broj_Nal() As Integer
        Get
            Broj_Nal = bBrNal
        End Get
        Set(ByVal Value As Integer)

            ' No change check here either, so assigning the same non-zero number reloads the row
            ' each time.
            bBrNal = Value
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set

    End Property
    Public Property Datum_Nal() As Date
        Get
            Datum_Nal = bDatNal
        End Get
        Set(ByVal Value As Date)
            Dim Vrednost As Date
            Vrednost = Value
            ' Only a real change reaches ObrabCepnat(True).
            If Vrednost <> bDatNal Then
                bDatNal = Vrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Sts_kniz() As String
        Get
            Sts_kniz = bStsKniz
        End Get
        Set(ByVal Value As String)
            If Value <> bStsKniz Then
                bStsKniz = Value
                ObrabCepnat(True)
            End If

        End Set

    End Property

    ''' <summary>
    ''' Read-only; its value comes only from the database through Smesti.
    ''' </summary>
    Public ReadOnly Property Broj_rek() As Integer
        Get
            Broj_rek = bBrojRek
        End Get

    End Property

    Public Property VleguvaVoRekap() As String
        Get
            VleguvaVoRekap = bVleguvaVoRekap
        End Get
        Set(ByVal Value As String)
            If Value <> bVleguvaVoRekap Then
                bVleguvaVoRekap = Value
                ObrabCepnat(True)
            End If
        End Set

    End Property

    Public ReadOnly Property PredlDatNaDok() As String
        Get
            PredlDatNaDok = bPredlDatNaDok
        End Get
    End Property
    Public ReadOnly Property Zafaten() As String
        Get
            Zafaten = bZafaten
        End Get
    End Property

End Class
