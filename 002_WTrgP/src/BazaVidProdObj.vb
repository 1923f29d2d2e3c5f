' Maps a VidProdObj row onto the BazaOpstObj hooks, using a String key, a name and an alternative
' name. ParamOpst supplies all three fields to the insert and update procedures. Deletes and loads
' go through SP_BrisiMatic and SP_PodigniMatic with the key and the table name. VoRed requires
' only the name, so the alternative name may stay empty. DodeliOdObj is raised both from
' DodatnoRaise and at the end of DrugoReset, so handlers also hear about a cleared object.
Option Strict Off
Option Explicit On

Public Class BazaVidProdObj
    Inherits BazaOpstObj

    ''' <summary>
    ''' Declared without a modifier, so it is Public by default, like the events of the other
    ''' classes here.
    ''' </summary>
    Event DodeliOdObj()

    Public Sub New()

    End Sub

    Private bSifra_VPJ As String

    Private bIme_VPJ As String

    Private bAlt_Ime_Vpj As String

    Public Overrides Function InternoIme() As String
        InternoIme = "VidProdObj"
    End Function

    Protected Overrides Sub KlucReset()
        Me.bSifra_VPJ = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        Me.bSifra_VPJ = Sifra

    End Sub

    Public Overrides Sub DrugoReset()

        Me.bIme_VPJ = ""
        Me.bAlt_Ime_Vpj = ""

        ' Handlers run after both names are cleared, so they read empty values.
        RaiseEvent DodeliOdObj()

    End Sub

    Private Sub PrazniTugiSifri()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSifra_VPJ As String)
        ' The key is trimmed in place, and because the argument is ByRef the caller's key is
        ' trimmed too. For example, " 12 " becomes "12" both in the query and for the caller.
        pSifra_VPJ = pSifra_VPJ.Trim
        With MojCmd
            .CommandText = "SP_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pSifra_VPJ))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "VidProdObj"))
        End With
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajVidProdObj"
            Call ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniVidProdObj"
            Call ParamOpst(MojCmd)
        End With
    End Sub

    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            ' The parameters are cleared first so that insert and update, which share this filler,
            ' never send duplicates.
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_VPJ", Me.bSifra_VPJ))
            .Parameters.Add(New SqlClient.SqlParameter("@Ime_VPJ", Me.bIme_VPJ))
            .Parameters.Add(New SqlClient.SqlParameter("@Alt_Ime_VPJ", Me.bAlt_Ime_Vpj))

        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", Me.bSifra_VPJ))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "VidProdObj"))
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim pNasoOpis As String
        Dim pGNevneseno, pGPole As String

        pGNevneseno = resTek.GetStrRob("nevneseno")
        pGPole = resTek.GetStrRob("pole")

        pNasoOpis = ""

        ' An undefined object fails immediately with a fixed message, before the name is examined.
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' Only the name is validated. Neither the key nor Alt_Ime_VPJ is checked, and failure is
        ' signalled solely by pNasoOpis being non-empty.
        If Me.bIme_VPJ = "" Then
            pNasoOpis = resTek.GetStrRob("m-opis")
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
                ' The key is overwritten only when DaliSifra is true. The two names are always
                ' reloaded.
                Me.bSifra_VPJ = Convert.ToString(sqlRead.Item("Sifra_VPJ")).Trim
            End If

            Me.bIme_VPJ = Convert.ToString(sqlRead.Item("Ime_VPJ")).Trim
            ' Convert.ToString maps DBNull to an empty string, so a null alternative name loads as
            ' "".
            Me.bAlt_Ime_Vpj = Convert.ToString(sqlRead.Item("Alt_Ime_VPJ")).Trim

        Catch ex As Exception
            ' The exception is reported and swallowed. A failure on Alt_Ime_VPJ leaves the new
            ' name beside the old alternative name.
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    Public ReadOnly Property Sifra_VPJ() As String
        Get
            Sifra_VPJ = Me.bSifra_VPJ

        End Get

    End Property

    Public Property Ime_VPJ() As String
        Get
            Ime_VPJ = Me.bIme_VPJ
        End Get
        Set(ByVal Value As String)
            Dim pom As String
            ' Value.Trim is an instance call, so assigning Nothing throws NullReferenceException
            ' instead of storing an empty string.
            pom = Value.Trim

            If pom <> Me.bIme_VPJ Then
                Me.bIme_VPJ = pom

                Call ObrabCepnat(True)

            End If
        End Set
    End Property

    Public Property Alt_Ime_VPJ() As String
        Get
            Alt_Ime_VPJ = Me.bAlt_Ime_Vpj
        End Get
        Set(ByVal Value As String)
            Dim pom As String
            pom = Value.Trim

            ' Changing only the alternative name also calls ObrabCepnat(True), the same as
            ' changing the name.
            If pom <> Me.bAlt_Ime_Vpj Then
                Me.bAlt_Ime_Vpj = pom

                Call ObrabCepnat(True)

            End If
        End Set
    End Property

End Class
