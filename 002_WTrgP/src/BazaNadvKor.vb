''' <summary>
''' Holds one "NadvKor" record keyed by user name. It loads the record with sp_PodigniNadvKor,
''' inserts with sp_ZacuvajNadvKor, updates with sp_IzmeniNadvKor and deletes with sp_BrisiNadvKor.
''' A second password field, bLozinka1, holds a confirmation that VoRed compares with bLozinka and
''' that is never sent to the database. Smesti fills both password fields from the same Lozinka
''' column, so a freshly loaded record passes the confirmation check until one of the two is edited.
''' Setters trim strings and report real changes through ObrabCepnat(True).
''' </summary>
Public Class BazaNadvKor
    Inherits BazaOpstObj

    ''' <summary>
    ''' Raised at the end of DrugoReset and from DodatnoRaise, with no arguments.
    ''' </summary>
    Public Event DodeliOdObj()
    Private bImeKor As String
    Private bLozinka As String
    Private bSifra_Kup As String
    ''' <summary>
    ''' Used only for the comparison in VoRed. ParamOpst does not send it.
    ''' </summary>
    Private bLozinka1 As String
    Private bAktiven As String
    ''' <summary>
    ''' DrugoReset sets both dates to Nothing, which for Date is the default value, 01/01/0001.
    ''' ParamOpst sends them unchanged.
    ''' </summary>
    Private bAktiven_Od As Date
    Private bAktiven_Do As Date

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Function InternoIme() As String
        Return "NadvKor"
    End Function

    ' set na soodvetna Pole pri Nov
    Protected Overrides Sub KlucReset()
        bImeKor = ""
    End Sub

    ' set na klucot i/ili drugi vrednosti po Podigni
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        ' The key is the user name. KlucReset clears it and Smesti sets it only when DaliSifra is
        ' True.
        bImeKor = Sifra
    End Sub

    'request da se resetiraat ostanatite parametri
    Public Overrides Sub DrugoReset()
        bLozinka = ""
        bLozinka1 = ""
        bSifra_Kup = ""
        bAktiven = ""
        bAktiven_Od = Nothing
        bAktiven_Do = Nothing
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pKorIme As String)
        With MojCmd
            .CommandText = "sp_PodigniNadvKor"
            .Parameters.Clear()
            ' The key is passed exactly as given.
            .Parameters.Add(New SqlClient.SqlParameter("@KorIme", pKorIme))
        End With
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajNadvKor"
            ParamOpst(MojCmd)
        End With
    End Sub


    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_IzmeniNadvKor"
            ParamOpst(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Compares with the = operator, so "abc" and "abc" return True and "abc" and "abd" return
    ''' False. Both arguments are already trimmed by the setters or by Smesti.
    ''' </summary>
    Private Function ProveriLozinka(ByVal pLozinka As String, ByVal pLozinka1 As String) As Boolean
        If pLozinka = pLozinka1 Then
            Return True
        End If
        Return False
    End Function

    'koi parametri se zaednicki za Izm i Zacuvaj
    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()         ' mora da se iscisti zosto so SqlCmdBuilder-ToSql vnesuva dupli
            .Parameters.Add(New SqlClient.SqlParameter("@KorIme", bImeKor))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", bSifra_Kup))
            ' Only the first password is sent. The confirmation stays on the object.
            .Parameters.Add(New SqlClient.SqlParameter("@Lozinka", bLozinka))
            .Parameters.Add(New SqlClient.SqlParameter("@Aktiven", bAktiven))
            .Parameters.Add(New SqlClient.SqlParameter("@Aktiven_Od", bAktiven_Od))
            .Parameters.Add(New SqlClient.SqlParameter("@Aktiven_Do", bAktiven_Do))
        End With
    End Sub


    ' izgradi ja komandata za brisenje
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiNadvKor"
            ' Deletion needs only the key.
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@KorIme", bImeKor))
        End With
    End Sub

    ' proveri dali Vo Red
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        ' Messages come from resTek.GetStrRob and are joined as nevneseno + pole + the field's own
        ' message.
        Dim pNevneseno As String = resTek.GetStrRob("nevneseno")
        Dim pPole As String = resTek.GetStrRob("pole")
        Dim ImaGreska As String

        ImaGreska = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' The first failing check wins. For example, with Lozinka "a", Lozinka1 "" and Sifra_Kup
        ' "", only the m-lozinka message is reported. An empty password and an empty confirmation
        ' give the same text.
        If bLozinka = "" Then
            ImaGreska = resTek.GetStrRob("m-lozinka")
        ElseIf bLozinka1 = "" Then
            ImaGreska = resTek.GetStrRob("m-lozinka")
        ElseIf bSifra_Kup = "" Then
            ImaGreska = resTek.GetStrRob("m-komint")
        End If

        If ImaGreska <> "" Then
            NasaGreska.Poraka = pNevneseno & pPole & ImaGreska
            Return False
        End If

        ' Runs only after all three required fields are non-empty, so a mismatch is reported
        ' separately from a blank field.
        If Not ProveriLozinka(bLozinka, bLozinka1) Then
            NasaGreska.Poraka = "Lozinkata ne e potvrdena"
            Return False
        End If

        Return True
    End Function

    ' parametri za Smesti; auto-generated da prifati group
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then bImeKor = Convert.ToString(sqlRead("KorIme")).Trim
            bSifra_Kup = Convert.ToString(sqlRead("Sifra_Kup")).Trim
            bLozinka = Convert.ToString(sqlRead("Lozinka")).Trim
            ' Filled from the same column as bLozinka, which makes the confirmation match after a
            ' load.
            bLozinka1 = Convert.ToString(sqlRead("Lozinka")).Trim
            bAktiven = Convert.ToString(sqlRead("Aktiven")).Trim
            ' Dates go through Konv instead of Convert.ToString.
            bAktiven_Od = Konv.ObjVoDate(sqlRead("Aktiven_Od"))
            bAktiven_Do = Konv.ObjVoDate(sqlRead("Aktiven_Do"))
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    ' iscitaj gi parametrite sto ja definiraat Vrednosta na objektot
    Public ReadOnly Property Imekor() As String
        Get
            Return bImeKor
        End Get
    End Property

    Public Property Lozinka() As String
        Get
            Return bLozinka
        End Get
        Set(ByVal Value As String)
            ' Trimming means leading and trailing spaces in a password are never stored or sent.
            Value = Trim(Value)
            If Value <> bLozinka Then
                bLozinka = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Lozinka1() As String
        Get
            Return bLozinka1
        End Get
        Set(ByVal Value As String)
            Value = Trim(Value)
            If Value <> bLozinka1 Then
                bLozinka1 = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_Kup() As String
        Get
            Return bSifra_Kup
        End Get
        Set(ByVal Value As String)
            Value = Trim(Value)
            If Value <> bSifra_Kup Then
                bSifra_Kup = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Aktiven() As String
        Get
            Return bAktiven
        End Get
        Set(ByVal Value As String)
            Value = Trim(Value)
            If StrComp(Value, bAktiven) <> 0 Then
                bAktiven = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Aktiven_od() As Date
        Get
            Return bAktiven_Od
        End Get
        Set(ByVal Value As Date)
            ' A changed date is stored and marked through ObrabCepnat(True). An equal date leaves
            ' the change state as it is.
            If Value <> bAktiven_Od Then
                bAktiven_Od = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Aktiven_do() As Date
        Get
            Return bAktiven_Do
        End Get
        Set(ByVal Value As Date)
            If Value <> bAktiven_Do Then
                bAktiven_Do = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property


End Class
