''' <summary>
''' Holds one machine-type row (key, name and short name) and maps it to its own insert, update,
''' delete and load procedures through the BazaOpstObj hooks it overrides. The key is kept as text
''' but passed through ObjVoInt for every command parameter, while the names go as strings. Smesti
''' fills the fields from a reader, and VoRed requires only the key. The name setters trim input and
''' call ObrabCepnat(True) only when the value changes.
''' </summary>
Public Class BazaMasinaVid
    Inherits BazaOpstObj

    Private bSifra_MasVid As String
    Private bImeMasVid As String
    Private bSkrImeMasVid As String

    Public Delegate Sub DodeliOdObjEventHandler()
    Public Event DodeliOdObj As DodeliOdObjEventHandler

    Public Overrides Function InternoIme() As String
        Return "MasinaVid"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra_MasVid = ""
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_MasVid = Sifra
    End Sub
    ''' <summary>
    ''' Leaves the key to KlucReset and raises DodeliOdObj once both names are blank.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bImeMasVid = ""
        bSkrImeMasVid = ""
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajMasinaVid"
            Call ParamOpst(MojCmd)
        End With

    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_IzmeniMasinaVid"
            Call ParamOpst(MojCmd)
        End With
    End Sub
    ''' <summary>
    ''' Clears existing parameters, then sends the key through ObjVoInt and the two names as text,
    ''' for both insert and update.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_MasVid", ObjVoInt(bSifra_MasVid)))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeMasVid", bImeMasVid))
            .Parameters.Add(New SqlClient.SqlParameter("@SkrImeMasVid", bSkrImeMasVid))
        End With
    End Sub
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiMasinaVid"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_MasVid", ObjVoInt(bSifra_MasVid)))
        End With
    End Sub

    ''' <summary>
    ''' Only the key is checked; an empty name or short name passes validation.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim sNema As String = resTek.GetStrRob("nevneseno")
        Dim sPole As String = resTek.GetStrRob("pole")
        Dim ImePole As String

        ImePole = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If bSifra_MasVid = "" Then ImePole = resTek.GetStrRob("l-sifr-mas")

        If ImePole <> "" Then
            NasaGreska.Poraka = sNema & sPole & ImePole
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Unlike BazaMarketi, the exception is shown in a message box but not rethrown, so the caller
    ''' goes on with whichever fields were set before the failing column.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)

        Try
            If DaliSifra Then bSifra_MasVid = ObjVoStr(sqlRead("Sifra_MasVid")).Trim
            bImeMasVid = ObjVoStr(sqlRead("ImeMasVid")).Trim
            bSkrImeMasVid = ObjVoStr(sqlRead("SkrImeMasVid")).Trim
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' The load procedure gets ObjVoInt of pSifra_MasVid, the same form used for save and delete;
    ''' the ByRef argument is not changed.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByRef pSifra_MasVid As String)
        With MojCmd
            .CommandText = "sp_PodigniMasinaVid"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_MasVid", ObjVoInt(pSifra_MasVid)))
        End With
    End Sub

#Region " Public Properties "
    ''' <summary>
    ''' Read-only: the key changes only through SmestiKluc, KlucReset or Smesti with DaliSifra True.
    ''' </summary>
    Public ReadOnly Property Sifra_MasVid() As String
        Get
            Return bSifra_MasVid
        End Get
    End Property
    Public Property ImeMasVid() As String
        Get
            Return bImeMasVid
        End Get
        Set(ByVal Value As String)
            Dim s As String = Trim(Value)
            If s <> bImeMasVid Then
                bImeMasVid = s
                Call ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property SkrImeMasVid() As String
        Get
            Return bSkrImeMasVid
        End Get
        Set(ByVal Value As String)
            Dim s As String = Trim(Value)
            If s <> bSkrImeMasVid Then
                bSkrImeMasVid = s
                Call ObrabCepnat(True)
            End If
        End Set
    End Property
#End Region
End Class
