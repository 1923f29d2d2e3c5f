''' <summary>
''' Holds one row of the NivoCeniKartKor table, a string key and a name, and implements the
''' BazaOpstObj hooks for it. Smesti reads the two columns, the Param methods name the stored
''' procedures and fill the parameters, and VoRed requires a non-empty name. The DodeliOdObj event
''' is raised both on DrugoReset and through DodatnoRaise.
''' </summary>
Public Class BazaNivoCeniKartKor
    Inherits BazaOpstObj

    Public Event DodeliOdObj()

    ''' <summary>
    ''' The key is exposed read-only. In this class it is set only through SmestiKluc, KlucReset and
    ''' Smesti with DaliSifra True.
    ''' </summary>
    Private bSifra As String
    Private bIme As String

    Public Overrides Function InternoIme() As String
        Return "NivoCeniKartKor"
    End Function
    Protected Overrides Sub KlucReset()
        bSifra = ""
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra = Sifra
    End Sub
    ''' <summary>
    ''' Besides clearing the name, this raises DodeliOdObj, so handlers also run whenever the
    ''' non-key fields are reset.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bIme = ""
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNivoCeniKartKor"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniNivoCeniKartKor"
            ParamOpst(MojCmd)
        End With
    End Sub
    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_CeniKartKor", bSifra))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeCeniKartKor", bIme))
        End With
    End Sub
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bSifra))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "NivoCeniKartKor"))

        End With
    End Sub
    ''' <summary>
    ''' Apart from the undefined-state check, the only rule is a non-empty name. An empty key is not
    ''' rejected here.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim sPole As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim sIme As String = modPrv.resTek.GetStrRob("pole")
        Dim sVo As String = ""
        If eSostojba = SostDataObj.Nedefiniran Then NasaGreska.Poraka = "Nedefiniran" : Return False
        If bIme = "" Then sVo = modPrv.resTek.GetStrRob("Ime")
        If sVo <> "" Then
            NasaGreska.Poraka = sPole & sIme & sVo
            Return False
        End If
        Return True

    End Function
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try

            ' The key is copied without trimming, while the name is trimmed. A read error shows a
            ' message box and leaves the remaining fields as they were.
            If DaliSifra Then
                bSifra = _
                Convert.ToString(sqlRead("Sifra_CeniKartKor"))
            End If
            bIme = Convert.ToString(sqlRead("ImeCeniKartKor")).Trim
        Catch E As Exception
            MsgBox(E.Message & E.Source & E.GetBaseException.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' The row to load is chosen by the pSifra_CeniKartKor argument and the table name, not by the
    ''' stored bSifra.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByRef pSifra_CeniKartKor As String)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pSifra_CeniKartKor))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "NivoCeniKartKor"))
        End With
    End Sub


#Region "Properties"
    Public ReadOnly Property Sifra() As String
        Get
            Return bSifra
        End Get
    End Property
    Public Property Ime() As String
        Get
            Return bIme
        End Get
        Set(ByVal Value As String)
            ' The name is stored as given, with no trimming, no change check and no call to
            ' ObrabCepnat, unlike the setters in BazaNivo.
            bIme = Value
        End Set
    End Property


#End Region
End Class
