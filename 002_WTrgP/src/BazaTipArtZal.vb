''' <summary>
''' Data object for TipArtZal rows, keyed by the integer bSifra_TipArtZal, with a name and six
''' string columns. It supplies BazaOpstObj overrides that fill SqlCommands for dedicated insert,
''' update, delete and load procedures, copy a reader row into the b fields, and check that a name
''' is present. Each property setter trims its value and calls ObrabCepnat(True) only when the value
''' changes. DrugoReset and DodatnoRaise raise DodeliOdObj so bound listeners refresh. The shared
''' ImeDaj loads a row by code into a fresh instance and returns only its name.
''' </summary>
Public Class BazaTipArtZal
    Inherits BazaOpstObj
    ''' <summary>
    ''' Raised from DrugoReset and DodatnoRaise so code bound to this object can copy the current
    ''' values.
    ''' </summary>
    Public Event DodeliOdObj() 'Sopt nastan za dodeluvanje podatoci na link na objekot
    '-------------------------------------------------------------------------------------------

    'Agregacija
    '-------------------------------------------------------------------------------------------
    Private bSifra_TipArtZal As Integer
    Private bIme_TipArtZal As String
    ''' <summary>
    ''' These columns are held as strings; an empty string means no value. For Rez1 and Rez2 only,
    ''' ParamOpst sends an empty string as NULL.
    ''' </summary>
    Private bImaNabCena As String
    Private bImaProdCena As String
    Private bSeVodiZalihaMag As String
    Private bSeVodiZalihaProd As String
    Private bSeVodiZalihaRez1 As String
    Private bSeVodiZalihaRez2 As String
    '-------------------------------------------------------------------------------------

    'PODDRSKA
    '--------------------------------------------------------
    Public Overrides Function InternoIme() As String
        Return ("TipArtZal")
    End Function

    Protected Overrides Sub KlucReset()
        bSifra_TipArtZal = 0
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        ' Convert.ToInt32 returns 0 for a Nothing string and throws for non-numeric or
        ' out-of-range text, such as "12a" or "99999999999".
        bSifra_TipArtZal = Convert.ToInt32(Sifra)
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
        bSifra_TipArtZal = Sifra
    End Sub
    '---------------------------------------------------------------
    Public Overrides Sub DrugoReset()
        ' Clears every non-key field to "" and leaves the key as it is.
        bIme_TipArtZal = ""
        bImaNabCena = ""
        bImaProdCena = ""
        bSeVodiZalihaMag = ""
        bSeVodiZalihaProd = ""
        bSeVodiZalihaRez1 = ""
        bSeVodiZalihaRez2 = ""
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
    '------------------------------------------------------------------------

    'SmestiVoParametri
    '-------------------------------
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajTipArtZal"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_IzmeniTipArtZal"
            ParamOpst(MojCmd)
        End With
    End Sub

    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd
            .Parameters.Clear()

            ' The key is sent for insert as well as update, so an insert after KlucReset sends 0.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TipArtZal", bSifra_TipArtZal))
            .Parameters.Add(New SqlClient.SqlParameter("@Ime_TipArtZal", bIme_TipArtZal))
            .Parameters.Add(New SqlClient.SqlParameter("@ImaNabCena", bImaNabCena))
            .Parameters.Add(New SqlClient.SqlParameter("@ImaProdCena", bImaProdCena))
            .Parameters.Add(New SqlClient.SqlParameter("@SeVodiZalihaMag", bSeVodiZalihaMag))
            .Parameters.Add(New SqlClient.SqlParameter("@SeVodiZalihaProd", bSeVodiZalihaProd))

            ' IIf evaluates both branches and returns Object. An empty Rez1 is sent as DBNull so
            ' the column is stored as NULL, and a value such as "X" is sent unchanged. The other
            ' flag fields send "" as-is.
            .Parameters.Add(New SqlClient.SqlParameter("@SeVodiZalihaRez1", IIf(bSeVodiZalihaRez1 = "", DBNull.Value, bSeVodiZalihaRez1)))
            .Parameters.Add(New SqlClient.SqlParameter("@SeVodiZalihaRez2", IIf(bSeVodiZalihaRez2 = "", DBNull.Value, bSeVodiZalihaRez2)))

        End With

    End Sub
    '------------------------------------------------
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiTipArtZal"
            ' Delete needs only the key.
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TipArtZal", bSifra_TipArtZal))
        End With
    End Sub
    '------------------------------------------------
    Public Overrides Function VoRed(ByRef NasaGreska As WTrgP.Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean

        Dim vleznoPole As String
        Dim poraka As String
        Dim pole As String

        ' Messages come from GetStrRob rather than GetString.
        vleznoPole = resTek.GetStrRob("nevneseno")
        pole = resTek.GetStrRob("pole")
        poraka = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return (False)
        End If

        ' Only the name is required; all flag fields may be empty.
        If bIme_TipArtZal = "" Then
            poraka = resTek.GetStrRob("Ime")
        End If

        If poraka <> "" Then
            ' Built as three resource strings joined together: GetStrRob("nevneseno") &
            ' GetStrRob("pole") & GetStrRob("Ime").
            NasaGreska.Poraka = vleznoPole & pole & poraka
            Return (False)
        End If

        Return (True)
    End Function
    '----------------------------------------------------------------------------------------

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try

            ' With DaliSifra False the current key is kept and only the other columns are
            ' refreshed.
            If DaliSifra = True Then
                bSifra_TipArtZal = Konv.ObjVoInt(sqlRead("Sifra_TipArtZal"))
            End If

            bIme_TipArtZal = Konv.ObjVoStr(sqlRead("Ime_TipArtZal")).Trim
            bImaNabCena = Konv.ObjVoStr(sqlRead("ImaNabCena")).Trim
            bImaProdCena = Konv.ObjVoStr(sqlRead("ImaProdCena")).Trim
            bSeVodiZalihaMag = Konv.ObjVoStr(sqlRead("SeVodiZalihaMag")).Trim
            bSeVodiZalihaProd = Konv.ObjVoStr(sqlRead("SeVodiZalihaProd")).Trim
            bSeVodiZalihaRez1 = Konv.ObjVoStr(sqlRead("SeVodiZalihaRez1")).Trim
            bSeVodiZalihaRez2 = Konv.ObjVoStr(sqlRead("SeVodiZalihaRez2")).Trim

        Catch ex As Exception

            ' Errors are shown but not rethrown, so fields read before the failing column keep
            ' their new values.
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)

        End Try
    End Sub
    '--------------------------------------------------------

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByRef pSifra_TipArtZal As String)
        With MojCmd
            .CommandText = "sp_PodigniTipArtZal"
            .Parameters.Clear()
            ' The key arrives as a String, so SqlClient infers an NVarChar parameter from the
            ' value.
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_TipArtZal", pSifra_TipArtZal))
        End With
    End Sub

    '---------------------------------------------------------------------------------------

    'Ekstenzija na baza-Properties
    '-----------------------------------------------------------------------------
    Public ReadOnly Property Sifra_TipArtZal() As Integer
        Get
            ' The key has no setter; it changes only through SmestiKluc, KlucReset or Smesti.
            Return (bSifra_TipArtZal)
        End Get
    End Property
    Public Property Ime_TipArtZal() As String
        Get
            Return (bIme_TipArtZal)
        End Get
        Set(ByVal Value As String)
            Dim s As String
            ' Trimming before the comparison avoids calling ObrabCepnat when only surrounding
            ' spaces differ.
            s = Trim(Value)
            If s <> bIme_TipArtZal Then
                bIme_TipArtZal = s
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property ImaNabCena() As String
        Get
            Return (bImaNabCena)
        End Get
        Set(ByVal Value As String)
            Dim s As String
            ' The same trim-then-compare pattern is used by every flag property below.
            s = Trim(Value)
            If s <> bImaNabCena Then
                bImaNabCena = s
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property ImaProdCena() As String
        Get
            Return (bImaProdCena)
        End Get
        Set(ByVal Value As String)
            Dim s As String
            s = Trim(Value)
            If s <> bImaProdCena Then
                bImaProdCena = s
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property SeVodiZalihaMag() As String
        Get
            Return (bSeVodiZalihaMag)
        End Get
        Set(ByVal Value As String)
            Dim s As String
            s = Trim(Value)
            If s <> bSeVodiZalihaMag Then
                bSeVodiZalihaMag = s
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property SeVodiZalihaProd() As String
        Get
            Return (bSeVodiZalihaProd)
        End Get
        Set(ByVal Value As String)
            Dim s As String
            s = Trim(Value)
            If s <> bSeVodiZalihaProd Then
                bSeVodiZalihaProd = s
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property SeVodiZalihaRez1() As String
        Get
            Return (bSeVodiZalihaRez1)
        End Get
        Set(ByVal Value As String)
            Dim s As String
            ' A value of only spaces trims to "", which ParamOpst then sends as NULL.
            s = Trim(Value)
            If s <> bSeVodiZalihaRez1 Then
                bSeVodiZalihaRez1 = s
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property SeVodiZalihaRez2() As String
        Get
            Return (bSeVodiZalihaRez2)
        End Get
        Set(ByVal Value As String)
            Dim s As String
            s = Trim(Value)
            If s <> bSeVodiZalihaRez2 Then
                bSeVodiZalihaRez2 = s
                ObrabCepnat(True)
            End If
        End Set
    End Property
    '-------------------------------------------------------------------------------------
    Public Shared Function ImeDaj(ByVal wSifTipArtZal As String) As String
        ' Each call creates a new object and makes its own database load.
        Dim r As Greski
        Dim ThisTipArt As New BazaTipArtZal()

        ' Returns "" both when the row is missing or the load fails and when the row exists with
        ' an empty name.
        If ThisTipArt.Podigni(wSifTipArtZal, PodigniOpcii.Postoecki, r) = True Then
            Return (ThisTipArt.Ime_TipArtZal.Trim)
        Else
            Return ("")
        End If
    End Function
    '------------------------------------------------------------------------------------------
End Class
