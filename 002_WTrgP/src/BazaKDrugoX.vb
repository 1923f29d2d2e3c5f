' Four record classes derived from BazaOpstObj each hold an integer key bSifra and a name bIme,
' and fill in the base class's overridable hooks: they reset fields, copy a SqlDataReader row into
' fields, check fields before saving and load a SqlCommand with a stored procedure name and
' parameters. BazaKDrugoX serves any numbered variant: it takes the number in its constructor and
' uses it in column names and as the @BrojKD parameter. BazaKDrugo7, 6 and 5 hard-code their
' suffix and send a table tag in @Tabela to the shared Matic procedures for delete and lookup. The
' command builders read the fields directly, so whatever SmestiKluc, Smesti or the Ime setter last
' stored is what gets sent.
Option Strict On

Public Class BazaKDrugoX
    Inherits BazaOpstObj

    ''' <summary>
    ''' Raised with no arguments, so handlers must read Sifra and Ime themselves to refresh.
    ''' </summary>
    Public Event DodeliOdObj()

    Private bSifra As Integer, bIme As String
    ''' <summary>
    ''' Only assigned in the constructor and not exposed by any property.
    ''' </summary>
    Private brojKD As Integer
    Public Overrides Function InternoIme() As String
        Return "KDrugoX"
    End Function

    ''' <summary>
    ''' Clears only the key; the name is cleared separately by DrugoReset.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifra = 0
    End Sub

    ''' <summary>
    ''' Convert.ToInt32 returns 0 for Nothing and throws FormatException for text that is not an
    ''' integer, such as "12a", in which case bSifra keeps its old value.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra = Convert.ToInt32(Sifra)
    End Sub
    ''' <summary>
    ''' Stores the value as is, so 0 here is indistinguishable from the state KlucReset leaves.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
        bSifra = Sifra
    End Sub

    ''' <summary>
    ''' Clears the name before raising DodeliOdObj so listeners see the emptied value; bSifra is
    ''' left to KlucReset.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bIme = ""
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Raises the same event as DrugoReset but leaves every field as it is.
    ''' </summary>
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Sets only the procedure name; CommandType is not touched here, and the parameters come from
    ''' ParamOpst, which ParamIzm shares, so both send the same three parameters.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajKDrugoX"
            ParamOpst(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Differs from ParamNov only in the procedure name.
    ''' </summary>
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniKDrugoX"
            ParamOpst(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Clears the collection first so a command reused across calls carries only these three
    ''' parameters, filled from the current field values.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bSifra))
            .Parameters.Add(New SqlClient.SqlParameter("@Ime", bIme))
            .Parameters.Add(New SqlClient.SqlParameter("@BrojKD", brojKD))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiKDrugoX"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bSifra))
            .Parameters.Add(New SqlClient.SqlParameter("@BrojKD", brojKD))
        End With
    End Sub

    ''' <summary>
    ''' Returns False with a message in NasaGreska.Poraka when the state is Nedefiniran or the name
    ''' is empty, otherwise True; the state is checked first, so an undefined object reports
    ''' "Nedefiniran" even when its name is also empty.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean

        Dim StrGreska As String
        Dim Wtorostepen As String
        Dim Grnast1 As String
        StrGreska = resTek.GetStrRob("nevneseno")
        Grnast1 = resTek.GetStrRob("pole")
        Wtorostepen = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        ' VB string comparison treats Nothing as equal to "", so a name never assigned also fails;
        ' the message is then the resource strings for nevneseno, pole and Ime joined with no
        ' separators added.
        If bIme = "" Then Wtorostepen = resTek.GetStrRob("Ime")
        If Wtorostepen <> "" Then
            NasaGreska.Poraka = StrGreska & Grnast1 & Wtorostepen
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' DaliSifra = False keeps the current key and refreshes only the name. Column names come from
    ''' brojKD, e.g. 5 gives Sifra_5k and Ime_5k, and Convert.ToString turns a DBNull name into ""
    ''' before Trim.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra = True Then bSifra = _
                    Convert.ToInt32(sqlRead("Sifra_" + brojKD.ToString + "k"))
            bIme = Convert.ToString(sqlRead("Ime_" + brojKD.ToString + "k")).Trim
        Catch ex As Exception
            MsgBox(ex.Message + ex.Source + ex.GetBaseException.ToString)
        End Try
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSifra As String)
        With MojCmd
            .CommandText = "sp_PodigniKDrugoX"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pSifra))
            .Parameters.Add(New SqlClient.SqlParameter("@BrojKD", brojKD))
        End With
    End Sub

    ''' <summary>
    ''' Read-only: the key changes only through SmestiKluc, KlucReset or Smesti with DaliSifra True.
    ''' </summary>
    ReadOnly Property Sifra() As Integer
        Get
            Return bSifra
        End Get
    End Property

    ''' <summary>
    ''' Plain assignment with no trim and no change call, unlike the BazaKlas setters, so a name of
    ''' spaces such as "  " passes VoRed because "  " is not equal to "".
    ''' </summary>
    Property Ime() As String
        Get
            Return bIme
        End Get
        Set(ByVal Value As String)
            bIme = Value
        End Set
    End Property

    ''' <summary>
    ''' Every command builder and Smesti read brojKD, and it has no other source, so the variant
    ''' number must be given here.
    ''' </summary>
    Public Sub New(ByVal BrKD As Integer)
        MyBase.New()
        brojKD = BrKD
    End Sub
End Class

Public Class BazaKDrugo7
    Inherits BazaOpstObj

    Public Event DodeliOdObj()

    Private bSifra As Integer, bIme As String, bVoZem As String

    Public Overrides Function InternoIme() As String
        Return "KDrugo7"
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
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub


    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajKDrugo7"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniKDrugo7"
            ParamOpst(MojCmd)
        End With
    End Sub

    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bSifra))
            .Parameters.Add(New SqlClient.SqlParameter("@Ime", bIme))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bSifra))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "KDrugo7"))
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean

        Dim StrGreska As String
        Dim Wtorostepen As String
        Dim Grnast1 As String
        StrGreska = resTek.GetStrRob("nevneseno")
        Grnast1 = resTek.GetStrRob("pole")
        Wtorostepen = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        If bIme = "" Then Wtorostepen = resTek.GetStrRob("Ime")
        If Wtorostepen <> "" Then
            NasaGreska.Poraka = StrGreska & Grnast1 & Wtorostepen
            Return False
        End If
        Return True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            ' A DBNull name becomes "" through Convert.ToString, while a DBNull key makes
            ' Convert.ToInt32 throw into the Catch below.
            If DaliSifra = True Then bSifra = Convert.ToInt32(sqlRead("Sifra_7k"))
            bIme = Convert.ToString(sqlRead("Ime_7k")).Trim
        Catch ex As Exception
            MsgBox(ex.Message + ex.Source + ex.GetBaseException.ToString)
        End Try
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSifra As String)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pSifra))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "KDrugo7"))
        End With
    End Sub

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

Public Class BazaKDrugo6
    Inherits BazaOpstObj

    Public Event DodeliOdObj()

    Private bSifra As Integer, bIme As String, bVoZem As String

    Public Overrides Function InternoIme() As String
        Return "KDrugo6"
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
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajKDrugo6"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniKDrugo6"
            ParamOpst(MojCmd)
        End With
    End Sub

    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bSifra))
            .Parameters.Add(New SqlClient.SqlParameter("@Ime", bIme))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bSifra))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "KDrugo6"))
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean

        Dim StrGreska As String
        Dim Wtorostepen As String
        Dim Grnast1 As String
        StrGreska = resTek.GetStrRob("nevneseno")
        Grnast1 = resTek.GetStrRob("pole")
        Wtorostepen = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        If bIme = "" Then Wtorostepen = resTek.GetStrRob("Ime")
        If Wtorostepen <> "" Then
            NasaGreska.Poraka = StrGreska & Grnast1 & Wtorostepen
            Return False
        End If
        Return True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            ' The 6k column suffix here and the KDrugo6 tag in ParamBrisi and ParamPodigni must
            ' change together if the variant number changes.
            If DaliSifra = True Then bSifra = Convert.ToInt32(sqlRead("Sifra_6k"))
            bIme = Convert.ToString(sqlRead("Ime_6k")).Trim
        Catch ex As Exception
            MsgBox(ex.Message + ex.Source + ex.GetBaseException.ToString)
        End Try
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSifra As String)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pSifra))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "KDrugo6"))
        End With
    End Sub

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
''' Variant 5: matches BazaKDrugo6 with the 5k suffix, its own save and change procedures and
''' KDrugo5 as the table tag.
''' </summary>
Public Class BazaKDrugo5
    Inherits BazaOpstObj

    Public Event DodeliOdObj()

    Private bSifra As Integer, bIme As String, bVoZem As String

    Public Overrides Function InternoIme() As String
        Return "KDrugo5"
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
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajKDrugo5"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniKDrugo5"
            ParamOpst(MojCmd)
        End With
    End Sub

    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bSifra))
            .Parameters.Add(New SqlClient.SqlParameter("@Ime", bIme))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bSifra))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "KDrugo5"))
        End With
    End Sub

    ''' <summary>
    ''' Same checks and order as BazaKDrugoX.VoRed: the Nedefiniran state first, then an empty or
    ''' Nothing bIme.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean

        Dim StrGreska As String
        Dim Wtorostepen As String
        Dim Grnast1 As String
        StrGreska = resTek.GetStrRob("nevneseno")
        Grnast1 = resTek.GetStrRob("pole")
        Wtorostepen = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        If bIme = "" Then Wtorostepen = resTek.GetStrRob("Ime")
        If Wtorostepen <> "" Then
            NasaGreska.Poraka = StrGreska & Grnast1 & Wtorostepen
            Return False
        End If
        Return True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra = True Then bSifra = Convert.ToInt32(sqlRead("Sifra_5k"))
            bIme = Convert.ToString(sqlRead("Ime_5k")).Trim
        Catch ex As Exception
            MsgBox(ex.Message + ex.Source + ex.GetBaseException.ToString)
        End Try
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSifra As String)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pSifra))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "KDrugo5"))
        End With
    End Sub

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
