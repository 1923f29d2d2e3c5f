' Maps a VidVozila row onto the BazaOpstObj hooks. The fields bSifVoz and bIme travel as
' @Sifra_Vid_Voz and @Ime_Vid_Voz and are read back from columns of the same names, while the
' public properties are SifVidVoz and ImeVidVoz. Inserts and updates use table-specific procedures
' filled by the private ParamOpst. Deletes and loads use SP_BrisiMatic and sp_PodigniMatic with
' the table name VidVozila. VoRed requires the name first and then the key.
Option Strict Off
Option Explicit On

Public Class BazaVidVozila
    Inherits BazaOpstObj

    Public Event DodeliOdObj()

    Private bSifVoz As String

    Private bIme As String


    Public Overrides Function InternoIme() As String
        InternoIme = "VidVozila"
    End Function

    Protected Overrides Sub KlucReset()
        Me.bSifVoz = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        Me.bSifVoz = Sifra
    End Sub

    Public Overrides Sub DrugoReset()
        Me.bIme = ""

        ' Handlers are notified after the name is cleared, in addition to the event raised by
        ' DodatnoRaise.
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajVidVozila"
            Call ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniVidVozila"
            Call ParamOpst(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' This filler is Private, unlike the Protected ParamOpst of the other classes, so derived
    ''' classes cannot call it. It clears the parameters before adding both fields.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Vid_Voz", Me.bSifVoz))
            .Parameters.Add(New SqlClient.SqlParameter("@Ime_Vid_Voz", Me.bIme))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", Me.bSifVoz))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "VidVozila"))
        End With
    End Sub
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim pNasoOpis As String
        Dim pGNevneseno, pGPole As String

        pGNevneseno = resTek.GetStrRob("nevneseno")
        pGPole = resTek.GetStrRob("pole")

        pNasoOpis = ""

        ' The state check precedes the field checks, so an undefined object never reaches them.
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If


        ' The ElseIf reports at most one field, and the name takes precedence. With both empty,
        ' the message uses the text for Ime, and Sifra is reported only when a name exists.
        If Me.bIme = "" Then
            pNasoOpis = resTek.GetStrRob("Ime")
        ElseIf Me.bSifVoz = "" Then
            pNasoOpis = resTek.GetStrRob("Sifra")
        End If

        'Korekcii
        If pNasoOpis <> "" Then
            NasaGreska.Poraka = pGNevneseno & pGPole & pNasoOpis
            Return False
        End If


        Return True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                ' The key is read only when DaliSifra is true, and trimmed. Convert.ToString turns
                ' a DBNull into "".
                Me.bSifVoz = Convert.ToString(sqlRead.Item("Sifra_Vid_Voz")).Trim
            End If

            Me.bIme = Convert.ToString(sqlRead.Item("Ime_Vid_Voz")).Trim
        Catch ex As Exception
            ' A failed read is shown in a message box and not rethrown, so the caller continues
            ' with whatever fields were already set.
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSifra As String)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            ' The key is taken from the argument, not from bSifVoz, so a load works before the key
            ' field is set.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pSifra))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "VidVozila"))
        End With

    End Sub

    ''' <summary>
    ''' The key is read-only and settable only through SmestiKluc, KlucReset or Smesti.
    ''' </summary>
    Public ReadOnly Property SifVidVoz() As String
        Get
            SifVidVoz = Me.bSifVoz

        End Get

    End Property

    Public Property ImeVidVoz() As String
        Get
            ImeVidVoz = Me.bIme
        End Get
        Set(ByVal Value As String)
            Dim pom As String
            pom = Trim(Value)

            ' The comparison is made on the trimmed value, so assigning the same name with extra
            ' spaces skips ObrabCepnat(True).
            If pom <> Me.bIme Then
                Me.bIme = pom
                Call ObrabCepnat(True)

            End If
        End Set
    End Property

End Class
