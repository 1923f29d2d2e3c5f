' Represents one record of the FrizGolemina table: an integer key and a trimmed name. It fills the
' BazaOpstObj hooks with the matching stored procedures. Inserts use SP_ZacuvajFrizGolemina and
' updates use SP_IzmeniFrizGolemina, both sending key and name. Deletes and loads go through the
' generic SP_BrisiMatic and sp_PodigniMatic, which are given the key and table name. Rows are read
' back through Smesti, and reset paths raise DodeliOdObj.
Option Explicit On 

Public Class BazaGolProdMesto
    Inherits BazaOpstObj

    ''' <summary>
    ''' Zeroed by KlucReset, filled by either SmestiKluc overload or by Smesti, and exposed only
    ''' through the read-only Sifra_Golemina.
    ''' </summary>
    Private bSifra_Golemina As Integer
    Private bImeGolemina As String

    Public Event DodeliOdObj()

    Protected Overrides Sub KlucReset()
        bSifra_Golemina = 0
    End Sub
    Public Overrides Function InternoIme() As String
        Return "GolProdM"
    End Function

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_Golemina = Konv.TxtVoInt(Sifra)
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
        bSifra_Golemina = Sifra
    End Sub

    Public Overrides Sub DrugoReset()
        bImeGolemina = ""
        ' The event is raised after the name is cleared, so handlers see the emptied value.
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajFrizGolemina"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniFrizGolemina"
            ParamOpst(MojCmd)
        End With
    End Sub
    ''' <summary>
    ''' Shared by ParamNov and ParamIzm. Clearing first stops a reused command from carrying earlier
    ''' parameters, so insert and update each send exactly key and name.
    ''' </summary>
    Protected Sub ParamOpst(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Golemina", bSifra_Golemina))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@ImeGolemina", bImeGolemina))
        End With
    End Sub
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra", bSifra_Golemina))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Tabela", "FrizGolemina"))

        End With
    End Sub
    ''' <summary>
    ''' Fails with a message when the state is Nedefiniran or the name is empty. The message joins
    ''' the localized "nevneseno" and "pole" texts with the field label.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As WTrgP.Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
        Dim KojeNema As String
        Dim sRobaNevneseno As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim sRobaPole As String = modPrv.resTek.GetStrRob("pole")


        KojeNema = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' Names are stored trimmed by the setter and by Smesti, so input of only spaces ends up
        ' empty and fails here.
        If bImeGolemina = "" Then KojeNema = modPrv.resTek.GetStrRob("m-ImeNal")

        If KojeNema <> "" Then
            NasaGreska.Poraka = sRobaNevneseno & sRobaPole & KojeNema
            Return False
        End If
        Return True
    End Function
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            'Sifra_Golemina, ImeGolemina 
            If DaliSifra Then bSifra_Golemina = CInt(sqlRead("Sifra_Golemina"))
            bImeGolemina = Convert.ToString(sqlRead("ImeGolemina")).Trim
        Catch a As Exception
            ' A read failure is shown to the user and not rethrown, so the key may already be
            ' updated while the name keeps its old value.
            MsgBox(a.Message & a.Source & a.GetBaseException.ToString)
        End Try
    End Sub
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByRef pSifra_Golemina As String)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra", pSifra_Golemina))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Tabela", "FrizGolemina"))
        End With
    End Sub
    ''' <summary>
    ''' Same lookup as the String overload, differing only in the key's type.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByRef pSifra_Golemina As Integer)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra", pSifra_Golemina))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Tabela", "FrizGolemina"))
        End With
    End Sub

    Public ReadOnly Property Sifra_Golemina() As Integer
        Get
            Return Me.bSifra_Golemina
        End Get
    End Property
    Public Property ImeGolemina() As String
        Get
            Return bImeGolemina
        End Get
        Set(ByVal Value As String)
            Dim NovaVred As String
            NovaVred = Trim(Value)
            ' Only a real change after trimming marks the object changed. For example, setting " A
            ' " when the name is "A" does nothing.
            If NovaVred <> bImeGolemina Then
                bImeGolemina = NovaVred
                ObrabCepnat(True)
            End If
        End Set
    End Property

End Class
