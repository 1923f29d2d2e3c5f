' Four record classes, BazaKDrugo4, BazaKDrugo3, BazaKDrugo2 and BazaKDrugo1, each derive from
' BazaOpstObj and bind one table's columns to SQL Server stored procedures through the SqlClient
' types imported here. Each class keeps its key in bSifra and its other columns in private fields.
' Smesti fills those fields from a SqlDataReader, and the Param overrides load a SqlCommand for
' insert (SP_ZacuvajKDrugoN), update (SP_IzmeniKDrugoN), delete (SP_BrisiMatic) and load
' (sp_PodigniMatic). The delete and load procedures are shared by all four classes, so each class
' names its table in @Tabela, using the same string its InternoIme returns. VoRed reports whether
' a record passes its checks, and BazaKDrugo2 adds a shared lookup of SlobRabat by key.
Imports System.Data.SqlClient

''' <summary>
''' Maps the KDrugo4 table: key column Sifra_4k, name column Ime_4k, and the Denovi and Uces
''' columns.
''' </summary>
Public Class BazaKDrugo4
    Inherits BazaOpstObj

    ''' <summary>
    ''' Raised both after DrugoReset clears the fields and from DodatnoRaise, so handlers can reread
    ''' the properties after either path.
    ''' </summary>
    Public Event DodeliOdObj()
    Dim KojaFirma As String = TekParam.KojaFirma.Trim

    'Drugo
    Private bSifra As Integer
    Private bIme As String
    Private bVoZem As String
    ''' <summary>
    ''' Held as a string even though ParamOpst sends it through Konv.ObjVoDec, so callers pass text
    ''' that the helper converts.
    ''' </summary>
    Private bDenovi As String
    Private bUces As String


    'osnovno
    Public Overrides Function InternoIme() As String
        InternoIme = "KDrugo4"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra = 0
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        ' Convert.ToInt32 throws FormatException for non-numeric text such as "12a" and
        ' OverflowException above Int32.MaxValue; a Nothing string gives 0.
        bSifra = Convert.ToInt32(Sifra)
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
        bSifra = Sifra
    End Sub

    Public Overrides Sub DrugoReset()
        ' Clears only the data fields; bSifra survives here and is cleared separately by
        ' KlucReset.
        bIme = ""
        bVoZem = ""
        bDenovi = ""
        bUces = ""

        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            ' Insert and update differ only in procedure name, because both take their parameters
            ' from ParamOpst.
            .CommandText = "SP_ZacuvajKDrugo4"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniKDrugo4"
            ParamOpst(MojCmd)
        End With
    End Sub

    Private Sub ParamOpst(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            ' Clearing first means a command object reused from an earlier call does not keep
            ' stale or duplicate parameters.
            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@Sifra", bSifra))
            .Parameters.Add(New SqlParameter("@Ime", bIme))
            ' Denovi and Uces go out through Konv.ObjVoDec. Smesti reads them back through
            ' Konv.ObjVoStr and trims them, so the string fields round-trip through the helpers.
            .Parameters.Add(New SqlParameter("@Denovi", Konv.ObjVoDec(bDenovi)))
            .Parameters.Add(New SqlParameter("@Uces", Konv.ObjVoDec(bUces)))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            ' Adds its two parameters without clearing the collection first, so the command must
            ' reach this method with no parameters already on it.
            .CommandText = "SP_BrisiMatic"

            .Parameters.Add(New SqlParameter("@Sifra", bSifra))
            .Parameters.Add(New SqlParameter("@Tabela", "KDrugo4"))
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim raz, vo, StrRes As String
        vo = resTek.GetStrRob("nevneseno")
        raz = resTek.GetStrRob("pole")
        StrRes = ""
        ' The state check runs before any field check, and its message is the literal
        ' "Nedefiniran" rather than a resource string.
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' Example: with bIme = "", StrRes becomes the "Ime" resource text, and the message is the
        ' "nevneseno", "pole" and "Ime" texts joined with no separator. If that resource lookup
        ' returns "", the record still passes.
        If bIme = "" Then StrRes = resTek.GetStrRob("Ime")

        If StrRes <> "" Then
            NasaGreska.Poraka = vo & raz & StrRes
            Return False
        Else
            Return True
        End If
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            ' When DaliSifra is False the current bSifra is kept, and only the data columns are
            ' refreshed from the row.
            If DaliSifra Then
                bSifra = Convert.ToInt32(sqlRead.Item("Sifra_4k"))
            End If

            ' Convert.ToString turns a DBNull column into "", so Trim does not fail. If a later
            ' column throws, the fields assigned before it keep their new values, and the error
            ' goes to a message box instead of the caller.
            bIme = Convert.ToString(sqlRead.Item("Ime_4k")).Trim
            bDenovi = Konv.ObjVoStr(sqlRead.Item("Denovi")).Trim
            bUces = Konv.ObjVoStr(sqlRead.Item("Uces")).Trim

        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' The key is passed as the caller's string, not converted to the integer bSifra. It is
    ''' declared ByRef but not changed here.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByRef pSifra As String)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()

            ' Unlike the delete path, this method clears the parameters before adding @Sifra and
            ' @Tabela.
            .Parameters.Add(New SqlParameter("@Sifra", pSifra))
            .Parameters.Add(New SqlParameter("@Tabela", "KDrugo4"))
        End With
    End Sub


    'Drugo
    ReadOnly Property Sifra() As Integer
        Get
            Return bSifra
        End Get
    End Property

    Property Ime() As String
        Get
            Return bIme
        End Get
        Set(ByVal Value As String)
            bIme = Value
        End Set
    End Property

    Property Denovi() As String
        Get
            Return bDenovi
        End Get
        Set(ByVal Value As String)
            bDenovi = Value
            ' The Denovi and Uces setters call ObrabCepnat(True) after storing the value; the Ime
            ' setter does not.
            ObrabCepnat(True)
        End Set
    End Property

    Property Uces() As String
        Get
            Return bUces
        End Get
        Set(ByVal Value As String)
            bUces = Value
            ObrabCepnat(True)
        End Set
    End Property

End Class


''' <summary>
''' Follows the same pattern as BazaKDrugo4 but has only a key and a name, read from columns
''' Sifra_3k and Ime_3k.
''' </summary>
Public Class BazaKDrugo3
    Inherits BazaOpstObj

    ''' <summary>
    ''' Raised from DrugoReset and DodatnoRaise, as in BazaKDrugo4.
    ''' </summary>
    Public Event DodeliOdObj()

    'Drugo
    Private bSifra As Integer
    Private bIme As String
    Private bVoZem As String

    'osnovno
    Public Overrides Function InternoIme() As String
        InternoIme = "KDrugo3"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra = 0
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        ' Same conversion rules as the BazaKDrugo4 version: non-numeric text throws, and Nothing
        ' gives 0.
        bSifra = Convert.ToInt32(Sifra)
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
        bSifra = Sifra
    End Sub

    Public Overrides Sub DrugoReset()
        bIme = ""
        bVoZem = ""

        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajKDrugo3"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniKDrugo3"
            ParamOpst(MojCmd)
        End With
    End Sub

    Private Sub ParamOpst(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@Sifra", bSifra))
            ' Insert and update each send only @Sifra and @Ime for this table.
            .Parameters.Add(New SqlParameter("@Ime", bIme))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"

            .Parameters.Add(New SqlParameter("@Sifra", bSifra))
            .Parameters.Add(New SqlParameter("@Tabela", "KDrugo3"))
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim raz, vo, StrRes As String
        vo = resTek.GetStrRob("nevneseno")
        raz = resTek.GetStrRob("pole")
        StrRes = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' This is the only field check: an empty bIme fails with the "nevneseno", "pole" and "Ime"
        ' texts joined together.
        If bIme = "" Then StrRes = resTek.GetStrRob("Ime")

        If StrRes <> "" Then
            NasaGreska.Poraka = vo & raz & StrRes
            Return False
        Else
            Return True
        End If
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                ' The key column is read only when the caller asks for it; otherwise bSifra keeps
                ' its current value.
                bSifra = Convert.ToInt32(sqlRead.Item("Sifra_3k"))
            End If

            ' On an exception the message box is shown, and bIme keeps whatever value it held
            ' before the call.
            bIme = Convert.ToString(sqlRead.Item("Ime_3k")).Trim
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try

    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByRef pSifra As String)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@Sifra", pSifra))
            .Parameters.Add(New SqlParameter("@Tabela", "KDrugo3"))
        End With
    End Sub

    'Drugo
    ReadOnly Property Sifra() As Integer
        Get
            Return bSifra
        End Get
    End Property

    Property Ime() As String
        Get
            Return bIme
        End Get
        Set(ByVal Value As String)
            bIme = Value
        End Set
    End Property

End Class


''' <summary>
''' Maps the KDrugo2 table: key Sifra_2k, name Ime_2k and the SlobRabat column. It also offers a
''' shared helper that loads SlobRabat by key.
''' </summary>
Public Class BazaKDrugo2
    Inherits BazaOpstObj

    Public Event DodeliOdObj()

    'Drugo
    Private bSifra As Integer
    Private bIme As String
    Private bVoZem As String
    Private bSlobRabat As String

    'osnovno
    Public Overrides Function InternoIme() As String
        InternoIme = "KDrugo2"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra = 0
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra = Convert.ToInt32(Sifra)
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
        bSifra = Sifra
    End Sub

    Public Overrides Sub DrugoReset()
        bIme = ""
        bVoZem = ""
        ' bSlobRabat resets to "", which is also the value SlobRabatDaj returns when a lookup
        ' fails.
        bSlobRabat = ""

        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajKDrugo2"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniKDrugo2"
            ParamOpst(MojCmd)
        End With
    End Sub

    Private Sub ParamOpst(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@Sifra", bSifra))
            .Parameters.Add(New SqlParameter("@Ime", bIme))
            ' SlobRabat is sent as the raw string, with no Konv conversion, unlike Denovi and Uces
            ' in BazaKDrugo4.
            .Parameters.Add(New SqlParameter("@SlobRabat", bSlobRabat))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"

            .Parameters.Add(New SqlParameter("@Sifra", bSifra))
            .Parameters.Add(New SqlParameter("@Tabela", "KDrugo2"))
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim raz, vo, StrRes As String
        vo = resTek.GetStrRob("nevneseno")
        raz = resTek.GetStrRob("pole")
        StrRes = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' An empty bIme fails the check; SlobRabat is not checked and may stay empty.
        If bIme = "" Then StrRes = resTek.GetStrRob("Ime")

        If StrRes <> "" Then
            NasaGreska.Poraka = vo & raz & StrRes
            Return False
        Else
            Return True
        End If
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                bSifra = Convert.ToInt32(sqlRead.Item("Sifra_2k"))
            End If

            bIme = Convert.ToString(sqlRead.Item("Ime_2k")).Trim
            ' Konv.ObjVoStr is used for this column, while the name column uses Convert.ToString;
            ' both results are trimmed.
            bSlobRabat = Konv.ObjVoStr(sqlRead.Item("SlobRabat")).Trim
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try

    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByRef pSifra As String)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@Sifra", pSifra))
            ' The @Tabela value "KDrugo2" must match InternoIme, because the shared procedure
            ' picks its table from it.
            .Parameters.Add(New SqlParameter("@Tabela", "KDrugo2"))
        End With
    End Sub

    'Drugo
    ReadOnly Property Sifra() As Integer
        Get
            Return bSifra
        End Get
    End Property

    Property Ime() As String
        Get
            Return bIme
        End Get
        Set(ByVal Value As String)
            bIme = Value
        End Set
    End Property

    Property SlobRabat() As String
        Get
            Return bSlobRabat
        End Get
        Set(ByVal Value As String)
            bSlobRabat = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns "" in two cases: for an empty key without touching the database, and when loading
    ''' the row fails. Otherwise it returns the loaded SlobRabat.
    ''' </summary>
    Shared Function SlobRabatDaj(ByVal wSifPodel As String) As String
        If wSifPodel = "" Then Return ""

        ' A fresh instance is used, so the lookup does not disturb any record object the caller
        ' already holds.
        Dim DrugoTabela As New BazaKDrugo2, Greskata As Greski
        ' Podigni with PodigniOpcii.Postoecki decides success. Only on True is SlobRabat read, and
        ' any error detail in Greskata is discarded.
        If DrugoTabela.Podigni(wSifPodel, PodigniOpcii.Postoecki, Greskata) Then
            SlobRabatDaj = DrugoTabela.SlobRabat
        Else
            SlobRabatDaj = ""
        End If

    End Function

End Class


''' <summary>
''' Maps the KDrugo1 table: key Sifra_1k, name Ime_1k, and the Kompr and Cena columns.
''' </summary>
Public Class BazaKDrugo1
    Inherits BazaOpstObj

    Public Event DodeliOdObj()

    'Drugo
    Private bSifra As Integer
    Private bIme As String
    Private bVoZem As String
    Private bKompr As String
    ''' <summary>
    ''' The only Decimal field in these classes; it is stored and sent without string conversion.
    ''' </summary>
    Private bCena As Decimal

    'osnovno
    Public Overrides Function InternoIme() As String
        InternoIme = "KDrugo1"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra = 0
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra = Convert.ToInt32(Sifra)
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
        bSifra = Sifra
    End Sub

    Public Overrides Sub DrugoReset()
        bIme = ""
        bVoZem = ""
        bKompr = ""
        ' Cena resets to 0 rather than "", matching its Decimal type.
        bCena = 0

        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajKDrugo1"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniKDrugo1"
            ParamOpst(MojCmd)
        End With
    End Sub

    Private Sub ParamOpst(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@Sifra", bSifra))
            .Parameters.Add(New SqlParameter("@Ime", bIme))
            .Parameters.Add(New SqlParameter("@Kompr", bKompr))
            ' bCena goes to @Cena as a Decimal directly, so SqlParameter infers a decimal type
            ' from the value.
            .Parameters.Add(New SqlParameter("@Cena", bCena))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"

            .Parameters.Add(New SqlParameter("@Sifra", bSifra))
            .Parameters.Add(New SqlParameter("@Tabela", "KDrugo1"))
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim raz, vo, StrRes As String
        vo = resTek.GetStrRob("nevneseno")
        raz = resTek.GetStrRob("pole")
        StrRes = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' Neither Kompr nor Cena is checked; a record with only a name passes.
        If bIme = "" Then StrRes = resTek.GetStrRob("Ime")

        If StrRes <> "" Then
            NasaGreska.Poraka = vo & raz & StrRes
            Return False
        Else
            Return True
        End If
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                bSifra = Convert.ToInt32(sqlRead.Item("Sifra_1k"))
            End If

            bIme = Convert.ToString(sqlRead.Item("Ime_1k")).Trim
            bKompr = Konv.ObjVoStr(sqlRead.Item("Kompr")).Trim
            ' Cena goes through Konv.ObjVoDec with no Trim, since the result is numeric. An
            ' exception here leaves the name and Kompr already updated.
            bCena = Konv.ObjVoDec(sqlRead.Item("Cena"))

        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try

    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByRef pSifra As String)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@Sifra", pSifra))
            ' The key is sent as a string together with the table name "KDrugo1".
            .Parameters.Add(New SqlParameter("@Tabela", "KDrugo1"))
        End With
    End Sub

    'Drugo
    ReadOnly Property Sifra() As Integer
        Get
            Return bSifra
        End Get
    End Property

    Property Ime() As String
        Get
            Return bIme
        End Get
        Set(ByVal Value As String)
            bIme = Value
        End Set
    End Property

    Property Kompr() As String
        Get
            Return bKompr
        End Get
        Set(ByVal Value As String)
            bKompr = Value
        End Set
    End Property

    Property Cena() As Decimal
        Get
            Return bCena
        End Get
        Set(ByVal Value As Decimal)
            ' The Cena setter stores the value as given; no range check is applied here or in
            ' VoRed.
            bCena = Value
        End Set
    End Property

End Class
