' Maps a VIDDOG row onto the BazaOpstObj hooks, using a String key and a name. ParamOpst supplies
' both fields to SP_ZacuvajVidDog and SP_IzmeniVidDog. Deletes and loads go through the shared
' SP_BrisiMatic and sp_PodigniMatic, keyed by the code and the table name VIDDOG. VoRed requires
' both the name and the code to be non-empty. Smesti and the Ime_VidDog setter trim what they
' store.
Option Strict Off
Option Explicit On

Public Class BazaVidDog
    Inherits BazaOpstObj

    Public Event DodeliOdObj()

    ''' <summary>
    ''' The key is held as text. KlucReset empties it, and SmestiKluc stores the given string
    ''' without trimming, unlike Smesti.
    ''' </summary>
    Private bSifra_VidDog As String

    Private bIme_VidDog As String

    Public Overrides Function InternoIme() As String
        InternoIme = "VidDog"
    End Function

    Protected Overrides Sub KlucReset()
        Me.bSifra_VidDog = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        Me.bSifra_VidDog = Sifra
    End Sub

    Public Overrides Sub DrugoReset()

        Me.bIme_VidDog = ""

    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajVidDog"
            Call ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniVidDog"
            Call ParamOpst(MojCmd)
        End With
    End Sub

    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            ' The parameters are cleared before adding, because insert and update share this
            ' filler and the command may already carry parameters.
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_VidDog", Me.bSifra_VidDog))
            .Parameters.Add(New SqlClient.SqlParameter("@Ime_VidDog", Me.bIme_VidDog))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", Me.bSifra_VidDog))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "VIDDOG"))
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean

        Dim pIsPrazno As Boolean
        Dim pNasoOpis As String
        Dim pGNevneseno, pGPole As String

        pGNevneseno = resTek.GetStrRob("nevneseno")
        pGPole = resTek.GetStrRob("pole")

        pIsPrazno = False
        pNasoOpis = ""

        ' The state check comes first, so an undefined object reports "Nedefiniran" even when its
        ' fields are filled.
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If


        ' The name is checked before the code, so only one missing field is reported. With both
        ' empty the message uses m-imeviddog, and m-sifraviddog appears only once a name is
        ' present.
        If Me.bIme_VidDog = "" Then
            pNasoOpis = resTek.GetStrRob("m-imeviddog")
            pIsPrazno = True
        Else
            If Me.bSifra_VidDog = "" Then
                pNasoOpis = resTek.GetStrRob("m-sifraviddog")
                pIsPrazno = True
            End If
        End If

        'Korekcii

        If pNasoOpis <> "" OrElse pIsPrazno Then
            ' pIsPrazno keeps the failure even if the looked-up field text is empty. The result is
            ' nevneseno, pole and the field text joined directly.
            NasaGreska.Poraka = pGNevneseno & pGPole & pNasoOpis
            Return False
        End If

        Return True

    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                ' The code is read only when DaliSifra is true. Otherwise the current key is kept,
                ' and only the name is refreshed.
                Me.bSifra_VidDog = Convert.ToString(sqlRead.Item("Sifra_VidDog")).Trim
            End If

            Me.bIme_VidDog = Convert.ToString(sqlRead.Item("Ime_VidDog")).Trim

        Catch ex As Exception
            ' Errors are shown in a message box and not rethrown. A failure after the code is read
            ' leaves a new key beside the old name.
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSifra_VidDog As String)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            ' The key comes from the argument, not the field, so a record can be loaded before
            ' bSifra_VidDog is set.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pSifra_VidDog))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "VIDDOG"))
        End With

    End Sub

    ''' <summary>
    ''' The key is read-only. It changes only through SmestiKluc, KlucReset, or Smesti with
    ''' DaliSifra true.
    ''' </summary>
    Public ReadOnly Property Sifra_VidDog() As String
        Get
            Sifra_VidDog = Me.bSifra_VidDog

        End Get

    End Property

    Public Property Ime_VidDog() As String
        Get
            Ime_VidDog = Me.bIme_VidDog

        End Get
        Set(ByVal Value As String)
            Dim pom As String
            pom = Trim(Value)

            ' The value is trimmed before comparing. ObrabCepnat(True) runs only for a real
            ' change, so reassigning "  X " over "X" does nothing.
            If pom <> Me.bIme_VidDog Then
                Me.bIme_VidDog = pom

                Call ObrabCepnat(True)

            End If
        End Set
    End Property


End Class
