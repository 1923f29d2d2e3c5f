' Holds one status category row, with a text key, a name, a sale-allowed value and a price level,
' and maps it to stored procedures. Insert and update have their own procedures, while delete and
' load go through the generic SP_BrisiMatic and sp_PodigniMatic with the table name KatStatus as a
' parameter. BazaOpstObj calls the Param overrides before a command runs and Smesti after a row is
' read. DodeliOdObj is raised on reset and from DodatnoRaise.
Option Explicit On

Public Class BazaKatStatus
    Inherits BazaOpstObj

    Public Event DodeliOdObj()
    ''' <summary>
    ''' The key is held as text; the Int32 SmestiKluc overload converts through Konv.ObjVoStr, so
    ''' both overloads fill the same field.
    ''' </summary>
    Private bSifra As String
    Private bIme As String
    Private bMozeProdazba As String
    Private bNivo_Cena As String

    Public Overrides Function InternoIme() As String
        Return "KatStatus"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra = Sifra
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As Int32)
        bSifra = Konv.ObjVoStr(Sifra)
    End Sub

    ''' <summary>
    ''' All non-key fields are cleared to empty strings with no defaults, and listeners are notified
    ''' at once.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bIme = ""
        bMozeProdazba = ""
        bNivo_Cena = ""
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajKatStatus"
            Call ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniKatStatus"
            Call ParamOpst(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Insert and update share this list, and clearing first keeps parameters from an earlier call
    ''' off the command.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_KatStatus", bSifra))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeKatStatus", bIme))
            .Parameters.Add(New SqlClient.SqlParameter("@MozeProdazba", bMozeProdazba))
            .Parameters.Add(New SqlClient.SqlParameter("@Nivo_Cena", bNivo_Cena))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bSifra))
            ' The table name is passed with the key to the shared procedure, the same pair that
            ' ParamPodigni sends to sp_PodigniMatic.
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "KatStatus"))
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim NN As String = resTek.GetStrRob("nevneseno")
        Dim SNN As String = resTek.GetStrRob("pole")
        Dim Nesreken As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' The name is the only required field and is not trimmed before the check.
        If bIme = "" Then
            Nesreken = resTek.GetStrRob("Ime")
        End If
        If Nesreken <> "" Then
            NasaGreska.Poraka = NN + SNN + Nesreken
            Return False
        End If
        Return True

    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            ' DaliSifra False keeps the current key and refreshes only the other columns; a read
            ' error is shown in a message box and swallowed.
            If DaliSifra Then
                bSifra = Konv.ObjVoStr(sqlRead.Item("Sifra_KatStatus"))
            End If
            bIme = Convert.ToString(sqlRead.Item("ImeKatStatus")).Trim
            bMozeProdazba = Konv.ObjVoStr(sqlRead.Item("MozeProdazba")).Trim
            bNivo_Cena = Konv.ObjVoStr(sqlRead.Item("Nivo_Cena")).Trim
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByRef pSifra As String)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pSifra))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "KatStatus"))
        End With
    End Sub

    Public ReadOnly Property Sifra() As String
        Get
            Return bSifra
        End Get
    End Property
    Public Property Ime() As String
        Get
            Return bIme
        End Get
        Set(ByVal value As String)
            bIme = value
        End Set
    End Property
    Public Property MozeProdazba() As String
        Get
            Return bMozeProdazba
        End Get
        Set(ByVal value As String)
            bMozeProdazba = value
            ' Unlike Ime, changing the sale value or the price level also calls the base class's
            ' ObrabCepnat(True).
            ObrabCepnat(True)
        End Set
    End Property
    Public Property Nivo_Cena() As String
        Get
            Return bNivo_Cena
        End Get
        Set(ByVal value As String)
            bNivo_Cena = value
            ObrabCepnat(True)
        End Set
    End Property

End Class
