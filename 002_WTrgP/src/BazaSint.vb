' Holds one record of the Sint table, keyed by bKto_Sint, and fills the base object's hooks for
' loading, inserting, updating and deleting it. Load goes through the shared sp_PodigniMatic
' procedure and delete through SP_BrisiMatic, each told the table by name. Insert and update use
' SP_ZacuvajSint and SP_IzmeniSint with the same six parameters from ParamOpst. Smesti fills the
' fields from a reader row and derives the read-only Kto_Klas, and the editable properties trim
' their input and call ObrabCepnat(True) only on a real change. No property sets the code; only
' the base object's SmestiKluc or a load with DaliSifra does.
Option Strict On
Option Explicit On 
Imports System.Data.SqlClient
Public Class BazaSint
    Inherits BazaOpstObj
    Public Event DodeliOdObj()
    Private bKto_Sint As String
    Private bImeSint As String
    Private bImeSint2 As String
    Private bSImeSint As String
    Private bSImeSint2 As String
    Private bKto_Klas As String
    Private bStr_Kto As String

    Public Overrides Function InternoIme() As String
        Return "Sint"
    End Function


    Protected Overrides Sub KlucReset()
        bKto_Sint = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bKto_Sint = Sifra
    End Sub

    ''' <summary>
    ''' Clears every field except the key, which KlucReset handles separately, then raises
    ''' DodeliOdObj.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bImeSint = ""
        bImeSint2 = ""
        bSImeSint = ""
        bSImeSint2 = ""
        bKto_Klas = ""
        bStr_Kto = ""
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajSint"

            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniSint"
            ParamOpst(MojCmd)
        End With
    End Sub

    Private Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Kto_Sint", bKto_Sint))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeSint", bImeSint))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeSint2", bImeSint2))
            .Parameters.Add(New SqlClient.SqlParameter("@SImeSint", bSImeSint))
            .Parameters.Add(New SqlClient.SqlParameter("@SImeSint2", bSImeSint2))
            ' An empty Str_Kto is sent as DBNull, so the column gets NULL instead of an empty
            ' string.
            .Parameters.Add(New SqlClient.SqlParameter("@Str_Kto", IIf(bStr_Kto = "", DBNull.Value, bStr_Kto)))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            ' Uses the generic delete procedure and names the table through @Tabela.
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bKto_Sint))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "SINT"))
        End With
    End Sub


    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim MozniGreski As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim MozniGreski2 As String = modPrv.resTek.GetStrRob("pole")
        Dim Prasanje As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' Only ImeSint is required; the message joins the 'nevneseno' and 'pole' resource strings
        ' with the 'Ime' one, after an undefined state has already failed with the fixed text
        ' Nedefiniran.
        If bImeSint = "" Then
            Prasanje = modPrv.resTek.GetStrRob("Ime")
        End If
        If Prasanje <> "" Then
            NasaGreska.Poraka = MozniGreski & MozniGreski2 & Prasanje
            Return False
        End If

        Return True

    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra = True Then
                ' The key column is read only when DaliSifra is True; the other fields, including
                ' the derived class, are always refreshed.
                bKto_Sint = Convert.ToString(sqlRead("Kto_Sint")).Trim
            End If

            ' ImeSint goes through Convert.ToString, which turns DBNull into an empty string,
            ' while the optional names go through Konv.ObjVoStr; every value is trimmed.
            bImeSint = Convert.ToString(sqlRead("ImeSint")).Trim
            bImeSint2 = Konv.ObjVoStr(sqlRead("ImeSint2")).Trim
            bSImeSint = Konv.ObjVoStr(sqlRead("SImeSint")).Trim
            bSImeSint2 = Konv.ObjVoStr(sqlRead("SImeSint2")).Trim
            ' Kto_Klas is the account class, the first character of the Kto_Sint column.
            bKto_Klas = Strings.Left(Konv.ObjVoStr(sqlRead("Kto_Sint")).Trim, 1)
            bStr_Kto = Konv.ObjVoStr(sqlRead("Str_Kto")).Trim
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the requested code as given, with the table name Sint for the shared load procedure.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByRef pSifra_Sint As String)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pSifra_Sint))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "Sint"))
        End With
    End Sub

#Region " Properties "
    Public ReadOnly Property Kto_Sint() As String
        Get
            Return bKto_Sint
        End Get
    End Property

    Public Property ImeSint() As String
        Get
            Return bImeSint
        End Get
        Set(ByVal Value As String)
            ' Trim also turns Nothing into an empty string; a value that is unchanged after
            ' trimming does not flag the object.
            Dim novdat As String = Trim(Value)
            If novdat <> bImeSint Then
                bImeSint = novdat
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property ImeSint2() As String
        Get
            Return bImeSint2
        End Get
        Set(ByVal Value As String)
            Dim novdat As String = Trim(Value)
            If novdat <> bImeSint2 Then
                bImeSint2 = novdat
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property SImeSint() As String
        Get
            Return bSImeSint
        End Get
        Set(ByVal Value As String)
            Dim novdat As String = Trim(Value)
            If novdat <> bSImeSint Then
                bSImeSint = novdat
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property SImeSint2() As String
        Get
            Return bSImeSint2
        End Get
        Set(ByVal Value As String)
            Dim novdat As String = Trim(Value)
            If novdat <> bSImeSint2 Then
                bSImeSint2 = novdat
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Str_Kto() As String
        Get
            Return bStr_Kto
        End Get
        Set(ByVal Value As String)
            Dim novdat As String = Trim(Value)
            If novdat <> bStr_Kto Then
                bStr_Kto = novdat
                ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Only Smesti and DrugoReset set this, and ParamOpst never sends it; a row whose Kto_Sint is '
    ''' 4120' gives '4'.
    ''' </summary>
    Public ReadOnly Property Kto_Klas() As String
        Get
            Return bKto_Klas
        End Get
    End Property

#End Region


End Class
