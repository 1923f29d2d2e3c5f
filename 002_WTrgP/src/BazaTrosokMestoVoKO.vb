' Two classes map rows of the TROSOKMESTO and TROSOK4TIP tables onto private fields by overriding
' hooks of BazaOpstObj. Key hooks set or clear the integer code, DrugoReset blanks the other
' fields, and the Param* methods fill a SqlCommand with a stored-procedure name and parameters for
' insert, update, delete and load. Smesti copies reader columns back into the fields, and VoRed
' checks that a code and a name are present before saving. Property setters trim text and call
' ObrabCepnat(True) after edits. Shared helpers look up a name by code or check a cost-place/OE
' pair in the database.
Imports WTrgP
Imports System.Data.SqlClient
Namespace Global.WTrgP
''' <summary>
''' Holds one TROSOKMESTO row: integer key bSifra_trosM plus name, OE code, capacity, unit, a Vid
''' number and Navodnuvanje text.
''' </summary>
Public Class BazaTrosokMesto : Inherits BazaOpstObj
    ''' <summary>
    ''' Raised only through DodatnoRaise, so listeners are notified whenever the base class invokes
    ''' that hook.
    ''' </summary>
    Public Event DodeliOdObj()
    Private bSifra_trosM As Integer
    Private bImeTrosM As String
    Private bSifra_OE As String
    Private bKapacitet As Decimal
    Private bEdMera As String
    Private bVid As Integer
    Private bNavodnuvanje As String

#Region " Sekojdneven Interfejs "
    Public Overrides Function InternoIme() As String
        Return "TrosokMesto"
    End Function
    ''' <summary>
    ''' A zero key is what VoRed treats as a missing code, so a reset object fails validation until
    ''' a key is stored.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifra_trosM = 0
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
        bSifra_trosM = Sifra
    End Sub
    ''' <summary>
    ''' Text keys go through Konv.TxtVoInt, so the field always holds an integer whatever form the
    ''' caller passes.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_trosM = Konv.TxtVoInt(Sifra)
    End Sub
    ''' <summary>
    ''' Blanks every non-key field; an empty Sifra_OE left here is later written as NULL by
    ''' ParamOpst.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bImeTrosM = ""
        bSifra_OE = ""
        bKapacitet = 0
        bEdMera = ""
        bVid = 0
        bNavodnuvanje = ""
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
    ''' <summary>
    ''' Insert and update differ only in the procedure name; both share ParamOpst, so the two
    ''' procedures receive the same seven parameters.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajTrosokMesto"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniTrosokMesto"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            ' Clearing first lets the same command be reused without parameters from an earlier
            ' call piling up under duplicate names.
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TrosM", bSifra_trosM))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeTrosM", bImeTrosM))
            ' An empty OE code is sent as DBNull so the column gets NULL rather than an empty
            ' string; other strings are sent even when empty.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", IIf(bSifra_OE = "", DBNull.Value, bSifra_OE)))
            .Parameters.Add(New SqlClient.SqlParameter("@Kapacitet", bKapacitet))
            .Parameters.Add(New SqlClient.SqlParameter("@EdMera", bEdMera))
            .Parameters.Add(New SqlClient.SqlParameter("@Vid", bVid))
            .Parameters.Add(New SqlClient.SqlParameter("@Navodnuvanje", bNavodnuvanje))
        End With
    End Sub
    ''' <summary>
    ''' Deletion goes through the generic SP_BrisiMatic, which receives the key and the table name
    ''' rather than a table-specific procedure.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bSifra_trosM))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "TROSOKMESTO"))
        End With
    End Sub
    ''' <summary>
    ''' Returns False and fills NasaGreska.Poraka when the object is undefined, the code is zero or
    ''' the name is empty; checks run in that order, so only the first missing field is reported.
    ''' Example: code 5 with name "" gives the "nevneseno", "pole" and "Ime" resource strings joined
    ''' together.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim RedNeeFer As Boolean = False
        Dim BitnoPole As String
        Dim srbNeven As String = resTek.GetStrRob("nevneseno")
        Dim srbPole As String = resTek.GetStrRob("pole")
        BitnoPole = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If bSifra_trosM = 0 Then
            BitnoPole = resTek.GetStrRob("Sifra")
            RedNeeFer = True
        ElseIf bImeTrosM = "" Then
            BitnoPole = resTek.GetStrRob("Ime")
            RedNeeFer = True
        End If

        ' RedNeeFer is set together with BitnoPole in both branches, so either test catches a
        ' failed check.
        If BitnoPole <> "" Or RedNeeFer Then
            NasaGreska.Poraka = srbNeven & srbPole & BitnoPole
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' DaliSifra decides whether the key is overwritten from the reader. Only the name is trimmed
    ''' here; other text columns are kept as read. A failure shows a message box and is swallowed,
    ''' leaving the fields assigned before the failing column.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                bSifra_trosM = Konv.ObjVoInt(sqlRead("Sifra_TrosM"))
            End If
            bImeTrosM = Konv.ObjVoStr(sqlRead("ImeTrosM")).Trim
            bSifra_OE = Konv.ObjVoStr(sqlRead("Sifra_OE"))
            bEdMera = Konv.ObjVoStr(sqlRead("EdMera"))
            bKapacitet = Konv.ObjVoDec(sqlRead("Kapacitet"))
            bVid = Konv.ObjVoInt(sqlRead("Vid"))
            bNavodnuvanje = Konv.ObjVoStr(sqlRead("Navodnuvanje"))
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Loads go through the generic sp_PodigniMatic with the requested key and the table name.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSifra_TrosM As Integer)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pSifra_TrosM))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "TROSOKMESTO"))
        End With
    End Sub
    ''' <summary>
    ''' Text-key overload converts with Konv.TxtVoInt before building the same two parameters.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSifra_TrosM As String)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", Konv.TxtVoInt(pSifra_TrosM)))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "TROSOKMESTO"))
        End With
    End Sub
#End Region
#Region " PROPERTI "
    Public ReadOnly Property Sifra_TrosM() As Integer
        Get
            Return bSifra_trosM
        End Get
    End Property
    ''' <summary>
    ''' The setter trims and calls ObrabCepnat only on a real change. Example: stored "Pole",
    ''' assigned "  Pole " trims to "Pole", so no call is made.
    ''' </summary>
    Public Property ImeTrosM() As String
        Get
            Return bImeTrosM
        End Get
        Set(ByVal Value As String)
            Dim TmpS As String
            TmpS = Value.Trim
            If TmpS <> bImeTrosM Then
                bImeTrosM = TmpS
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Sifra_OE() As String
        Get
            Return bSifra_OE
        End Get
        Set(ByVal Value As String)
            Dim TmpS As String
            TmpS = Value.Trim
            If TmpS <> bSifra_OE Then
                bSifra_OE = TmpS
                ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Unlike the string properties, ObrabCepnat runs on every assignment, even when the value is
    ''' unchanged.
    ''' </summary>
    Public Property Kapacitet() As Decimal
        Get
            Return bKapacitet
        End Get
        Set(ByVal Value As Decimal)
            bKapacitet = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property EdMera() As String
        Get
            Return bEdMera
        End Get
        Set(ByVal Value As String)
            Dim TmpS As String
            TmpS = Value.Trim
            If TmpS <> bEdMera Then
                bEdMera = TmpS
                ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same as Kapacitet: any assignment marks the object changed.
    ''' </summary>
    Public Property Vid() As Integer
        Get
            Return bVid
        End Get
        Set(ByVal Value As Integer)
            bVid = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property Navodnuvanje() As String
        Get
            Return bNavodnuvanje
        End Get
        Set(ByVal Value As String)
            Dim TmpS As String
            TmpS = Value.Trim
            If TmpS <> bNavodnuvanje Then
                bNavodnuvanje = TmpS
                ObrabCepnat(True)
            End If
        End Set
    End Property
#End Region
#Region " Funkcii "
    ''' <summary>
    ''' A blank code returns "" without touching the database; otherwise a fresh instance is loaded
    ''' with PodigniOpcii.Postoecki, and "" is returned when that load reports failure.
    ''' </summary>
    Public Shared Function DajIme(ByVal SifTrosM As String) As String
        If SifTrosM.Trim = "" Then Return ""
        Dim ConVal As BazaTrosokMesto = New BazaTrosokMesto
        Dim pGreska As Greski
        If ConVal.Podigni(SifTrosM, PodigniOpcii.Postoecki, pGreska) Then
            Return ConVal.ImeTrosM
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Uses the shared connection cn and converts both codes with Konv.ObjVoInt. Returns True only
    ''' when the procedure yields a row whose first column is not DBNull; no row, a NULL value or
    ''' any exception gives False.
    ''' </summary>
    Public Shared Function DaliPostoiTrosokMesto(ByVal Sifra_OE As String, ByVal Sifra_TrosM As String) As Boolean
        Dim sqlRead As SqlClient.SqlDataReader
        Dim MojCmd As New SqlClient.SqlCommand
        Dim svre As Boolean = False
        Try
            With MojCmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_ProveriTrosokMestoOE"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(Sifra_OE)))
                .Parameters.Add(New SqlParameter("@Sifra_TrosM", Konv.ObjVoInt(Sifra_TrosM)))
                sqlRead = .ExecuteReader
            End With
            If sqlRead.Read Then
                If sqlRead(0) IsNot DBNull.Value Then
                    svre = True
                Else
                    svre = False
                End If
            Else
                svre = False
            End If
            sqlRead.Close()
        Catch ex As Exception
            ' The reader may never have been opened if the failure came earlier, so a second
            ' failure on Close is ignored and False is returned.
            Try
                sqlRead.Close()
            Catch ex2 As Exception

            End Try
            svre = False
        End Try

        Return svre

    End Function
#End Region


End Class
''' <summary>
''' Holds one TROSOK4TIP row, an integer key and a name, and follows the same hook pattern as
''' BazaTrosokMesto.
''' </summary>
Public Class BazaTrosok4Tip : Inherits BazaOpstObj
    Public Event DodeliOdObj()
    Private bSifra_4Tros As Integer
    Private bIme4Tros As String

#Region " Sekojdneven Interfejs "
    Public Overrides Function InternoIme() As String
        Return "Trosok4Tip"
    End Function
    ''' <summary>
    ''' A zero key makes VoRed report the code as missing.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifra_4Tros = 0
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
        bSifra_4Tros = Sifra
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_4Tros = Konv.TxtVoInt(Sifra)
    End Sub
    Public Overrides Sub DrugoReset()
        bIme4Tros = ""
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
    ''' <summary>
    ''' Insert and update share ParamOpst and differ only in procedure name.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajTrosok4Tip"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniTrosok4Tip"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            ' Clearing first keeps a reused command from carrying earlier parameters.
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_4Tros", bSifra_4Tros))
            .Parameters.Add(New SqlClient.SqlParameter("@Ime4Tros", bIme4Tros))
        End With
    End Sub
    ''' <summary>
    ''' Uses the generic delete procedure with the key and table name TROSOK4TIP.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bSifra_4Tros))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "TROSOK4TIP"))
        End With
    End Sub
    ''' <summary>
    ''' Same checks as BazaTrosokMesto.VoRed: undefined state, then zero code, then empty name; the
    ''' first failure sets the message and returns False.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim RedNeeFer As Boolean = False
        Dim BitnoPole As String
        Dim srbNeven As String = resTek.GetStrRob("nevneseno")
        Dim srbPole As String = resTek.GetStrRob("pole")
        BitnoPole = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If bSifra_4Tros = 0 Then
            BitnoPole = resTek.GetStrRob("Sifra")
            RedNeeFer = True
        ElseIf bIme4Tros = "" Then
            BitnoPole = resTek.GetStrRob("Ime")
            RedNeeFer = True
        End If

        If BitnoPole <> "" Or RedNeeFer Then
            NasaGreska.Poraka = srbNeven & srbPole & BitnoPole
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' The key is copied only when DaliSifra is True; the name is trimmed; any exception is shown
    ''' and swallowed.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                bSifra_4Tros = Konv.ObjVoInt(sqlRead("Sifra_4Tros"))
            End If
            bIme4Tros = Konv.ObjVoStr(sqlRead("Ime4Tros")).Trim
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Both load overloads send the key and TROSOK4TIP to sp_PodigniMatic; the string one converts
    ''' with Konv.TxtVoInt.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSifra_4Tros As Integer)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pSifra_4Tros))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "TROSOK4TIP"))
        End With
    End Sub
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSifra_4Tros As String)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", Konv.TxtVoInt(pSifra_4Tros)))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "TROSOK4TIP"))
        End With
    End Sub
#End Region
#Region " PROPERTI "
    Public ReadOnly Property Sifra_4Tros() As Integer
        Get
            Return bSifra_4Tros
        End Get
    End Property
    ''' <summary>
    ''' Trimmed values that equal the stored name do not call ObrabCepnat.
    ''' </summary>
    Public Property Ime4Tros() As String
        Get
            Return bIme4Tros
        End Get
        Set(ByVal Value As String)
            Dim TmpS As String
            TmpS = Value.Trim
            If TmpS <> bIme4Tros Then
                bIme4Tros = TmpS
                ObrabCepnat(True)
            End If
        End Set
    End Property
#End Region
#Region " Funkcii "
    ''' <summary>
    ''' A blank code returns "" without a query; a failed load also returns "".
    ''' </summary>
    Public Shared Function DajIme(ByVal Sif4Tros As String) As String
        If Sif4Tros.Trim = "" Then Return ""
        Dim ConVal As BazaTrosok4Tip = New BazaTrosok4Tip
        Dim pGreska As Greski
        If ConVal.Podigni(Sif4Tros, PodigniOpcii.Postoecki, pGreska) Then
            Return ConVal.Ime4Tros
        Else
            Return ""
        End If
    End Function
#End Region

End Class
End Namespace
