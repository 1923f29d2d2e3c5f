''' <summary>
''' Maps an operator record between the database and the BazaOpstObj framework, and gives shared
''' lookups that find an operator by login, by password within a group, or by code. Instance work
''' goes through the overrides. ParamNov and ParamIzm share ParamOpst, ParamPodigni and ParamBrisi
''' use generic procedures that take a table name, and Smesti fills the private fields from a
''' reader. The setting read into OperBlankoPwd is used in two places: writing parameters and
''' validation. When it equals "D", a blank password or login is sent as DBNull and VoRed stops
''' requiring a name or password. The shared functions run stored procedures on the shared
''' connection cn and read their output parameters. They set their ByRef results only when the
''' procedure's return value is zero.
''' </summary>
Public Class BazaOperatori
    Inherits BazaOpstObj

    ''' <summary>
    ''' This is read once when each instance is created, so a setting change after that does not
    ''' affect an existing object.
    ''' </summary>
    Private OperBlankoPwd As String = TekParam.ZemiStr("oper_blanko_imepwd")

    Public Overrides Function InternoIme() As String
        Return "Operatori"
    End Function


    Protected Overrides Sub KlucReset()
        bSifra_Oper = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_Oper = Sifra
    End Sub

    ''' <summary>
    ''' bAktiven starts as "D" and not as blank. Unlike the other reset steps, this one also raises
    ''' DodeliOdObj, so listeners see the cleared values.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bIme_Oper = ""
        bLozinka = ""
        bSifra_Oe = ""
        bLogin_Ime = ""
        bSifra_GrOper = ""
        bMaxPopust = 0
        bSif_GrOrg = ""
        bAktiven = "D"
        RaiseEvent DodeliOdObj()
    End Sub

    Public Event DodeliOdObj()


    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSifra_Oper As String)
        With MojCmd
            SifraAdj("Operatori", pSifra_Oper)
            .CommandText = "SP_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pSifra_Oper))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "Operatori"))
            If ImeTugaSifra Then
                .Parameters.Add(New SqlClient.SqlParameter("@ImeTugaSifra", "N"))
            End If
        End With
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajOperatori"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_IzmeniOperatori"
            ParamOpst(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Empty strings in optional fields are turned into DBNull. For example, bSifra_Oe = "" sends
    ''' NULL, while "12" sends "12". Password and login become DBNull only when they are blank and
    ''' OperBlankoPwd is "D". When OperBlankoPwd is anything else they are sent as stored, even when
    ''' empty. MaxPopust and Aktiven are always sent as they are.
    ''' </summary>
    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oper", bSifra_Oper))
            .Parameters.Add(New SqlClient.SqlParameter("@Ime_Oper", bIme_Oper))
            If OperBlankoPwd = "D" AndAlso bLozinka.Trim() = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Lozinka", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Lozinka", bLozinka))
            End If
            If OperBlankoPwd = "D" AndAlso bLogin_Ime.Trim() = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Login_Ime", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Login_Ime", bLogin_Ime))
            End If
            If bSifra_Oe = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", bSifra_Oe))
            End If
            If bSifra_GrOper = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_GrOper", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_GrOper", bSifra_GrOper))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@MaxPopust", bMaxPopust))
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", IIf(bSif_GrOrg = "", System.DBNull.Value, bSif_GrOrg)))
            .Parameters.Add(New SqlClient.SqlParameter("@Aktiven", bAktiven))
        End With
    End Sub
    ''' <summary>
    ''' The delete goes through a generic procedure, identified by the code and the literal table
    ''' name.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bSifra_Oper))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "Operatori"))
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean

        Dim wGreska As String
        Dim wMsgNevnesVrednost As String = resTek.GetString("nevneseno")
        Dim wMsgPole As String = resTek.GetString("pole")
        '*************************************************************************
        wGreska = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        ' Only the first missing field is reported, and the name is checked before the password.
        ' When OperBlankoPwd is "D", neither check runs and the method returns True for any
        ' defined object.
        If bIme_Oper = "" AndAlso OperBlankoPwd <> "D" Then
            wGreska = resTek.GetString("m-imeoper")
        ElseIf bLozinka = "" AndAlso OperBlankoPwd <> "D" Then
            wGreska = resTek.GetString("m-lozinka")
        End If

        If wGreska <> "" Then
            NasaGreska.Poraka = wMsgNevnesVrednost & wMsgPole & wGreska
            Return False
        End If
        Return True

    End Function

    Private bSifra_Oper As String
    Private bIme_Oper As String
    Private bLozinka As String
    Private bSifra_Oe As String
    Private bLogin_Ime As String
    Private bSifra_GrOper As String
    Private bSif_GrOrg As String
    Private bAktiven As String
    Private bMaxPopust As Decimal

    ''' <summary>
    ''' When DaliSifra is False the key is kept. Text columns pass through Convert.ToString, which
    ''' turns DBNull into an empty string, and then Trim. If a column read throws, the fields
    ''' already assigned keep their new values, the later ones keep their old values, and the error
    ''' is only shown in a message box.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                bSifra_Oper = Convert.ToString(sqlRead.Item("Sifra_Oper")).Trim
            End If
            bIme_Oper = Convert.ToString(sqlRead.Item("Ime_Oper")).Trim()
            bLozinka = Convert.ToString(sqlRead.Item("Lozinka")).Trim()
            bSifra_Oe = Convert.ToString(sqlRead.Item("Sifra_Oe")).Trim()
            bLogin_Ime = Convert.ToString(sqlRead.Item("Login_Ime")).Trim()
            bMaxPopust = ObjVoDec(sqlRead.Item("MaxPopust"))
            bSifra_GrOper = Convert.ToString(sqlRead.Item("Sifra_GrOper")).Trim()
            bSif_GrOrg = ObjVoStr(sqlRead.Item("Sif_GrOrg"))
            bAktiven = ObjVoStr(sqlRead.Item("Aktiven"))

            ' The group name comes from the row only when ImeTugaSifra asked the load for it.
            ' Otherwise it is cleared, so a value from an earlier row cannot remain.
            If ImeTugaSifra Then
                tImeGrp = ObjVoStr(sqlRead.Item("ImeGrOper"))
            Else
                PrazniTugiSifri()
            End If

        Catch Ex As Exception
            MsgBox(Ex.Message + Ex.Source + Ex.GetBaseException.ToString)
        End Try

    End Sub

    Private Sub PrazniTugiSifri()
        tImeGrp = ""
    End Sub

    Private Sub SmestiBarKodovi(ByVal sqlReadbark As SqlClient.SqlDataReader)

    End Sub


    ReadOnly Property Sifra_Oper() As String
        Get
            Return bSifra_Oper
        End Get
    End Property

    Property Ime_Oper() As String
        Get
            Return bIme_Oper
        End Get
        Set(ByVal Value As String)
            ' Each setter follows the same pattern. It trims the value, returns if nothing
            ' changed, and only then calls ObrabCepnat(True), so repeating an assignment has no
            ' side effects.
            Dim c As String = Trim(Value)
            If c = bIme_Oper Then Return
            bIme_Oper = c
            ObrabCepnat(True)
        End Set
    End Property

    Property Lozinka() As String
        Get
            Return bLozinka
        End Get
        Set(ByVal Value As String)
            Dim c As String = Trim(Value)
            If c = bLozinka Then Return
            bLozinka = c
            ObrabCepnat(True)
        End Set
    End Property

    Property Login_Ime() As String
        Get
            Return bLogin_Ime
        End Get
        Set(ByVal Value As String)
            Dim c As String = Trim(Value)
            If c = bLogin_Ime Then Return
            bLogin_Ime = c
            ObrabCepnat(True)
        End Set
    End Property

    Property Sifra_Oe() As String
        Get
            Return bSifra_Oe
        End Get
        Set(ByVal Value As String)
            Dim c As String = Trim(Value)
            If c = bSifra_Oe Then Return
            bSifra_Oe = c
            ObrabCepnat(True)
        End Set
    End Property

    Property Sifra_GrOper() As String
        Get
            Return bSifra_GrOper
        End Get
        Set(ByVal Value As String)
            Dim c As String = Trim(Value)
            If c = bSifra_GrOper Then Return
            bSifra_GrOper = c
            ObrabCepnat(True)
        End Set
    End Property

    Property MaxPopust() As Decimal
        Get
            Return bMaxPopust
        End Get
        Set(ByVal Value As Decimal)
            ' Decimals are compared as they are, without trimming. Assigning 5.00 when the stored
            ' value is 5 counts as unchanged.
            Dim c As Decimal = Value
            If c = bMaxPopust Then Return
            bMaxPopust = c
            ObrabCepnat(True)
        End Set
    End Property

#Region " Poddrska za Magacin "
    Property Sif_GrOrg() As String
        Get
            Return bSif_GrOrg
        End Get
        Set(ByVal Value As String)
            Dim c As String = Trim(Value)
            If c = bSif_GrOrg Then Return
            bSif_GrOrg = c
            ObrabCepnat(True)
        End Set
    End Property
#End Region

    Property Aktiven() As String
        Get
            Return bAktiven
        End Get
        Set(ByVal Value As String)
            Dim c As String = Trim(Value)
            If c = bAktiven Then Return
            bAktiven = c
            ObrabCepnat(True)
        End Set
    End Property

#Region " Najdi Oper "
    Public Shared Function NajdiOperPoLogin(ByVal wLogin As String, ByVal wPassword As String, _
    ByRef wSifOper As String, ByRef wImeOper As String, _
    ByRef wSifra_OE As String, ByRef wMaxPopust As Decimal) As Boolean

        Dim wcmd As New SqlClient.SqlCommand
        Dim wproc As String

        wproc = "rk_PodigniOperSoLozinka"

        With wcmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = wproc
            .Connection = cn
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Login_Ime", wLogin))
            .Parameters.Add(New SqlClient.SqlParameter("@Lozinka", wPassword))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oper", SqlDbType.SmallInt))
            .Parameters("@Sifra_Oper").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@Ime_Oper", SqlDbType.Char, 40))
            .Parameters("@Ime_Oper").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", SqlDbType.SmallInt))
            .Parameters("@Sifra_OE").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@MaxPopust", SqlDbType.Decimal))
            .Parameters("@MaxPopust").Direction = ParameterDirection.Output
            .Parameters("@MaxPopust").Scale = 2
            .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
            .ExecuteNonQuery()
            If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                wSifOper = ObjVoStr(wcmd.Parameters("@Sifra_Oper").Value)
                wImeOper = ObjVoStr(wcmd.Parameters("@Ime_Oper").Value)
                wSifra_OE = ObjVoStr(wcmd.Parameters("@Sifra_OE").Value)
                wMaxPopust = ObjVoDec(wcmd.Parameters("@MaxPopust").Value)
                Return True
            End If
            Return False
        End With
    End Function

    ''' <summary>
    ''' An empty password returns False without running the query. Otherwise it works like
    ''' NajdiOperPoLogin but takes a group in place of a login and returns no discount.
    ''' </summary>
    Public Shared Function NajdiOperPoLoginGrupa(ByVal wPassword As String, ByVal wGrupa As String, _
     ByRef wSifOper As String, ByRef wImeOper As String, ByRef wSifra_OE As String) As Boolean

        Dim wcmd As New SqlClient.SqlCommand
        Dim wproc As String

        If wPassword = "" Then Return False
        wproc = "rk_PodigniOper_Loz_Grupa"

        With wcmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = wproc
            .Connection = cn
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Lozinka", wPassword))
            .Parameters.Add(New SqlClient.SqlParameter("@Grupa", wGrupa))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oper", SqlDbType.SmallInt))
            .Parameters("@Sifra_Oper").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@Ime_Oper", SqlDbType.Char, 40))
            .Parameters("@Ime_Oper").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", SqlDbType.SmallInt))
            .Parameters("@Sifra_OE").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
            .ExecuteNonQuery()
            If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                wSifOper = ObjVoStr(wcmd.Parameters("@Sifra_Oper").Value)
                wImeOper = ObjVoStr(wcmd.Parameters("@Ime_Oper").Value)
                wSifra_OE = ObjVoStr(wcmd.Parameters("@Sifra_OE").Value)
                Return True
            End If
            Return False
        End With
    End Function

    ''' <summary>
    ''' wSifraO stays empty when the return value is not zero, and also when the output code is
    ''' blank. Both cases return False without touching wSifra. For example, an output of 7 sets
    ''' wSifra to "7" and returns True.
    ''' </summary>
    Shared Function DaliPostoiLogin(ByVal wLogin As String, ByRef wSifra As String) As Boolean
        Dim wSifraO As String = ""
        Dim wcmd As New SqlClient.SqlCommand
        Dim wproc As String


        wproc = "rk_ProveriDaliPostoilogin"
        With wcmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = wproc
            .Connection = cn
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Login_Ime", wLogin))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oper", SqlDbType.SmallInt))
            .Parameters("@Sifra_Oper").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
            .ExecuteNonQuery()
            If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                wSifraO = ObjVoStr(wcmd.Parameters("@Sifra_Oper").Value)
            End If
        End With

        If Trim(wSifraO) = "" Then
            Return False
        End If
        wSifra = wSifraO
        Return True
    End Function

    Private tImeGrp As String
    ReadOnly Property ImeGrpOper() As String
        Get
            Return tImeGrp
        End Get
    End Property

    ''' <summary>
    ''' Loads a fresh instance by code with PodigniOpcii.Postoecki. If the load fails it returns an
    ''' empty string, and any error reported in wG is dropped.
    ''' </summary>
    Shared Function ImeDaj(ByVal wSifOper As String) As String
        Dim wbj As New BazaOperatori
        Dim wG As Greski = Nothing
        If wbj.Podigni(wSifOper, PodigniOpcii.Postoecki, wG) Then
            Return wbj.Ime_Oper
        End If
        Return ""
    End Function

#End Region
End Class
