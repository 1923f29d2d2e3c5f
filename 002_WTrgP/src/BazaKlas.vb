''' <summary>
''' Holds one row keyed by the text code bKto_Klas, with four name fields and an optional Str_Kto
''' value, and fills in the BazaOpstObj hooks for reset, row loading, validation and command
''' building. Smesti copies reader columns straight into the fields. The property setters trim their
''' input and call ObrabCepnat(True) only when the trimmed value differs from the stored one.
''' ParamNov and ParamIzm send every field through ParamOpst, while delete and lookup go to the
''' shared Matic procedures with a table tag; VoRed requires only ImeKlas.
''' </summary>
Public Class BazaKlas
    Inherits BazaOpstObj

    Public Event DodeliOdObj()

    Private bKto_Klas, bImeKlas, bImeKlas2, bSImeKlas, bSImeKlas2, bStr_Kto As String

    Public Overrides Function InternoIme() As String
        Return "Klas"
    End Function

    Protected Overrides Sub KlucReset()
        bKto_Klas = ""
    End Sub

    ''' <summary>
    ''' The key is text here, stored as given without trimming or conversion; only the String
    ''' overload is overridden.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bKto_Klas = Sifra
    End Sub

    ''' <summary>
    ''' Clears every field except the key, which KlucReset handles, then raises DodeliOdObj.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bImeKlas = ""
        bImeKlas2 = ""
        bSImeKlas = ""
        bSImeKlas2 = ""
        bStr_Kto = ""
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajKlas"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniKlas"
            ParamOpst(MojCmd)
        End With
    End Sub

    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Kto_Klas", bKto_Klas))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeKlasa", bImeKlas))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeKlasa2", bImeKlas2))
            .Parameters.Add(New SqlClient.SqlParameter("@SImeKlasa", bSImeKlas))
            .Parameters.Add(New SqlClient.SqlParameter("@SImeKlasa2", bSImeKlas2))
            ' An empty or Nothing Str_Kto is sent as DBNull instead of "", so "" becomes NULL
            ' while "A1" is sent as "A1"; the other fields are sent even when empty.
            .Parameters.Add(New SqlClient.SqlParameter("@Str_Kto", IIf(CStr(bStr_Kto) = "", DBNull.Value, bStr_Kto)))
        End With
    End Sub
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bKto_Klas))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "Klas"))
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
        ' Only ImeKlas is required; ImeKlas2, the two short names and Str_Kto may stay empty, and
        ' Nothing counts as empty under VB string comparison.
        If bImeKlas = "" Then Wtorostepen = resTek.GetStrRob("Ime")
        If Wtorostepen <> "" Then
            NasaGreska.Poraka = StrGreska & Grnast1 & Wtorostepen
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Fields are assigned directly, bypassing the setters, so loading a row never calls
    ''' ObrabCepnat. The key and ImeKlasa go through Convert.ToString, which maps DBNull to "", the
    ''' other four through ObjVoStr before Trim. On any exception the fields after the failing line
    ''' keep their old values.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra = True Then bKto_Klas = Convert.ToString(sqlRead("Kto_Klas")).Trim
            bImeKlas = Convert.ToString(sqlRead("ImeKlasa")).Trim
            bImeKlas2 = ObjVoStr(sqlRead("ImeKlasa2")).Trim
            bSImeKlas = ObjVoStr(sqlRead("SImeKlasa")).Trim
            bSImeKlas2 = ObjVoStr(sqlRead("SImeKlasa2")).Trim
            bStr_Kto = ObjVoStr(sqlRead("Str_Kto")).Trim
        Catch ex As Exception
            MsgBox(ex.Message + ex.Source + ex.GetBaseException.ToString)
        End Try
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSifra_Klas As String)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pSifra_Klas))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "KLAS"))
        End With
    End Sub

    ReadOnly Property Kto_Klas() As String
        Get
            Return bKto_Klas
        End Get
    End Property

    Property ImeKlas() As String
        Get
            Return bImeKlas
        End Get
        Set(ByVal Ime As String)
            ' Trimmed before comparing, so assigning "  Abc " when the field already holds "Abc"
            ' changes nothing and does not call ObrabCepnat.
            Dim TTrim As String
            TTrim = Trim(Ime)
            If TTrim <> bImeKlas Then bImeKlas = TTrim : ObrabCepnat(True)
        End Set
    End Property

    Property ImeKlas2() As String
        Get
            Return bImeKlas2
        End Get
        Set(ByVal Ime As String)
            Dim TTrim As String
            TTrim = Trim(Ime)
            If TTrim <> bImeKlas2 Then bImeKlas2 = TTrim : ObrabCepnat(True)
        End Set
    End Property

    Property SImeKlas() As String
        Get
            Return bSImeKlas
        End Get
        Set(ByVal Ime As String)
            Dim TTrim As String
            TTrim = Trim(Ime)
            If TTrim <> bSImeKlas Then bSImeKlas = TTrim : ObrabCepnat(True)
        End Set
    End Property

    Property SImeKlas2() As String
        Get
            Return bSImeKlas2
        End Get
        Set(ByVal Ime As String)
            Dim TTrim As String
            TTrim = Trim(Ime)
            If TTrim <> bSImeKlas2 Then bSImeKlas2 = TTrim : ObrabCepnat(True)
        End Set
    End Property

    Property Str_Kto() As String
        Get
            Return bStr_Kto
        End Get
        Set(ByVal Ime As String)
            ' Trimming means an input of spaces is stored as "", which ParamOpst then sends as
            ' DBNull.
            Dim TTrim As String
            TTrim = Trim(Ime)
            If TTrim <> bStr_Kto Then bStr_Kto = TTrim : ObrabCepnat(True)
        End Set
    End Property
End Class
