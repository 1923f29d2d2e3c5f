' Maps one colour row onto private fields and builds the commands that read and write it. ParamNov
' and ParamIzm bind all four fields through ParamOpst. ParamBrisi and ParamPodigni bind only the
' key, together with the table name "Boja", for the shared procedures. Smesti copies a reader row
' back into the fields, and VoRed checks the state before saving. DrugoReset and DodatnoRaise both
' raise DodeliOdObj, so listeners can re-read the fields.
Option Strict On
Option Explicit On

Imports system.data.sqlClient

Public Class BazaBoja
    Inherits BazaOpstObj

    Public Event DodeliOdObj()

    ''' <summary>
    ''' Integer key of the row; since the Sifra property is read-only, only KlucReset, SmestiKluc
    ''' and Smesti change it.
    ''' </summary>
    Private bSifra As Integer
    Private bIme As String
    Private bSkrIme As String
    Private bOpcStandard As String

    Public Overrides Function InternoIme() As String
        InternoIme = "Boja"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra = 0
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        ' Convert.ToInt32 throws for non-numeric text such as "12a" and gives 0 for Nothing.
        bSifra = Convert.ToInt32(Sifra)
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
        bSifra = Sifra
    End Sub

    Public Overrides Sub DrugoReset()
        bIme = ""
        bSkrIme = ""
        bOpcStandard = ""
        ' Raised after the clearing so that listeners read the emptied values; the key is left as
        ' it was.
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        ' The delete is set up before the insert on the same command, and True is returned
        ' whatever either call does.
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)

        Return True

    End Function

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajBoja"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniBoja"
            ParamOpst(MojCmd)
        End With
    End Sub
    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            ' Clearing first lets one command object serve insert and update without parameters
            ' piling up.
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Boja", bSifra))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeBoja", bIme))
            .Parameters.Add(New SqlClient.SqlParameter("@SkrImeBoja", bSkrIme))
            .Parameters.Add(New SqlClient.SqlParameter("@OpcStandard", bOpcStandard))
        End With
    End Sub
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bSifra))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "Boja"))
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim PorakaPole As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim PorakaZbor As String = modPrv.resTek.GetStrRob("pole")
        Dim Poraka As String = ""
        ' An undefined object stops at once with a literal message instead of a resource string.
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            VoRed = False
            Exit Function
        End If
        If bIme = "" Then
            Poraka = modPrv.resTek.GetStrRob("Ime")
        End If
        If Poraka <> "" Then
            ' The message joins three resource strings: for an empty name it is the "nevneseno"
            ' text, then the "pole" text, then the "Ime" text.
            NasaGreska.Poraka = PorakaPole + PorakaZbor + Poraka
            VoRed = False
            Exit Function
        End If
        VoRed = True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                ' The key is copied only when DaliSifra is True, so a reload can keep the key
                ' already held.
                bSifra = Convert.ToInt32(sqlRead("Sifra_Boja"))
            End If
            bIme = Convert.ToString(sqlRead("ImeBoja")).Trim
            bSkrIme = Convert.ToString(sqlRead("SkrImeBoja")).Trim
            bOpcStandard = Convert.ToString(sqlRead("OpcStandard")).Trim
        Catch ex As Exception
            ' The error is shown and swallowed, so fields read before the failure keep their new
            ' values and the rest keep their old ones.
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSifra As String)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            ' The key goes as text, with the table name, to the shared lookup procedure.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pSifra))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "Boja"))
        End With
    End Sub

    Public ReadOnly Property Sifra() As Integer
        Get
            Return bSifra
        End Get
    End Property
    Public Property Ime() As String
        Set(ByVal Value As String)
            bIme = Value
        End Set
        Get
            Return bIme
        End Get
    End Property
    Public Property OpcStandard() As String
        Set(ByVal Value As String)
            bOpcStandard = Value
        End Set
        Get
            Return bOpcStandard
        End Get
    End Property
    Public Property SkrIme() As String
        Set(ByVal Value As String)
            bSkrIme = Value
        End Set
        Get
            Return bSkrIme
        End Get
    End Property

End Class
