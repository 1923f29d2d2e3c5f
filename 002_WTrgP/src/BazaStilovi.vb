' Maps one style record, a code and a name, onto stored procedures through the BazaOpstObj hooks
' it overrides. The load, insert, update and delete hooks each fill the passed SqlCommand with a
' procedure name and with parameters taken from the private fields. Smesti copies a read row back
' into those fields, and VoRed checks them before a save. ImeDaj is a shared shortcut that loads a
' throwaway instance just to return the name. DrugoReset and DodatnoRaise both raise DodeliOdObj.
Imports System.Data.SqlClient
Public Class BazaStilovi
    Inherits BazaOpstObj

    'ovaa baza pretstavuva bazna baza , pa po dodavanje edno pole od tipot identity
    'i ne go vnesuvame neposredno
    Public Event DodeliOdObj()

    Public Overrides Function InternoIme() As String
        Return "Stil"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra_Stil = ""
    End Sub


    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        ' The key is trimmed, so " 12 " is kept as "12", the same form Smesti stores.
        bSifra_Stil = Sifra.Trim
    End Sub


    Public Overrides Sub DrugoReset()
        bImeStil = ""
        ' Raising here as well means listeners also hear about the cleared name, not only about
        ' loaded data.
        RaiseEvent DodeliOdObj()

    End Sub


    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub


    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByRef pSifra_Stil As String)
        With MojCmd
            ' SrediSifra brings the code to width 5 before the lookup, and the ByRef write-back
            ' leaves the caller holding the same key the query used.
            pSifra_Stil = Convert.ToString(SrediSifra(pSifra_Stil, 5))
            .CommandText = "sp_PodigniStil"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Stil", pSifra_Stil))

        End With 'MojCmd
    End Sub

    ''' <summary>
    ''' Insert and update send the same two parameters; only the procedure name set by ParamNov or
    ''' ParamIzm differs.
    ''' </summary>
    Private Sub ParamZaednicki(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_Stil", bSifra_Stil))
            .Parameters.Add(New SqlParameter("@ImeStil", bImeStil))
        End With
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajStil" : .Parameters.Clear()
            ParamZaednicki(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniStil" : .Parameters.Clear()
            ParamZaednicki(MojCmd)
        End With
    End Sub


    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "SP_BrisiStil"
            .Parameters.Clear() : .Parameters.Add(New SqlParameter("@Sifra_Stil", bSifra_Stil))
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim TekstGreska As String
        Dim NeVnesMes As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim MesPole As String = modPrv.resTek.GetStrRob("pole")

        TekstGreska = ""

        ' The undefined state fails at once with fixed text, not with a resource string.
        If Me.eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran" : Return False
        End If

        ' A missing code is reported on its own and returns before the name is checked. A missing
        ' name gives "nevneseno" + "pole" + "Ime" joined with no separators.
        If bSifra_Stil = "" Then
            NasaGreska.Poraka = modPrv.resTek.GetStrRob("neokpole") + " " + modPrv.resTek.GetStrRob("p-gr_orged")
            Return False
        ElseIf bImeStil = "" Then
            TekstGreska = modPrv.resTek.GetStrRob("Ime")
        End If

        If TekstGreska <> "" Then
            NasaGreska.Poraka = NeVnesMes + MesPole + TekstGreska : Return False
        End If
        Return True
    End Function


    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            'ako e od stored procedure klucot se vadi od tabelata
            'ako e zemeno od Matic table cel row , toa e odma zapisan vo ClavniPodatoci
            If DaliSifra Then bSifra_Stil = Konv.ObjVoStr(sqlRead.Item("Sifra_Stil")).Trim
            bImeStil = Konv.ObjVoStr(sqlRead.Item("ImeStil")).Trim
        Catch myException As Exception
            ' The exception is shown and not rethrown, so the caller carries on with fields that
            ' may be only partly filled.
            MsgBox(myException.Message + myException.Source + myException.GetBaseException.ToString)
        End Try

    End Sub

    Dim bSifra_Stil As String
    Public ReadOnly Property Sifra_Stil() As String
        Get
            Return bSifra_Stil
        End Get
    End Property

    Dim bImeStil As String
    Public Property ImeStil() As String
        Get
            Return bImeStil
        End Get
        Set(ByVal Value As String)
            Dim TmpStr As String = Trim(Value)
            ' The comparison uses the trimmed text, so setting " Rock " while "Rock" is stored
            ' changes nothing and ObrabCepnat is not called.
            If TmpStr <> bImeStil Then
                bImeStil = TmpStr
                ObrabCepnat(True)
            End If
        End Set
    End Property

    'dodadeno pak
    'povikan od DBGrid
    Public Overloads Shared Function ImeDaj(ByVal wSifStil As String) As String
        ' Loads a fresh instance with PodigniOpcii.Postoecki and, on any failed load, returns ""
        ' instead of raising.
        Dim wGr As New BazaStilovi
        Dim Greska1 As Greski
        If wGr.Podigni(wSifStil, PodigniOpcii.Postoecki, Greska1) Then
            ImeDaj = wGr.ImeStil.Trim
        Else
            ImeDaj = ""
        End If

    End Function
End Class
