''' <summary>
''' Holds one machine row and maps it to its stored procedures through the BazaOpstObj hooks it
''' overrides. Smesti reads a row, ParamNov and ParamIzm share ParamOpst, ParamBrisi and
''' ParamPodigni send the key, and VoRed checks the name and key. Unlike BazaMasinaVid, the key goes
''' to SQL as a plain string. Sifra_Oe, Sifra_MasVid and Inv_Broj are sent as DBNull when they hold
''' no value. Only ImeMas is trimmed by its setter; the other editable properties compare and store
''' the raw value.
''' </summary>
Public Class BazaMasini
    Inherits BazaOpstObj

    Private bSifra_Mas As String
    Private bImeMas As String
    Private bLinija As String
    Private bSifra_Oe As String
    Private bSifra_MasVid As String
    Private bInv_Broj As String

    Public Delegate Sub DodeliOdObjEventHandler()
    Public Event DodeliOdObj As DodeliOdObjEventHandler


    Public Overrides Function InternoIme() As String
        Return "Masini"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra_Mas = ""
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_Mas = Sifra
    End Sub
    ''' <summary>
    ''' Clears every non-key field to "", including both link codes, then raises DodeliOdObj.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bImeMas = ""
        bLinija = ""
        bSifra_Oe = ""
        bSifra_MasVid = ""
        bInv_Broj = ""
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajMasini"
            Call ParamOpst(MojCmd)
        End With

    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_IzmeniMasina"
            Call ParamOpst(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Optional links are written as NULL: Sifra_Oe and Sifra_MasVid when ObjVoInt of their text
    ''' equals 0, and Inv_Broj when it is empty. IIf evaluates both branches and returns Object, so
    ''' the SqlParameter type is inferred from the chosen value. The Sifra_Oe test reads the
    ''' property, which returns the same field.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Mas", bSifra_Mas))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeMas", bImeMas))
            .Parameters.Add(New SqlClient.SqlParameter("@Linija", bLinija))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", IIf(ObjVoInt(Sifra_Oe) = 0, DBNull.Value, bSifra_Oe)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_MasVid", IIf(ObjVoInt(bSifra_MasVid) = 0, DBNull.Value, bSifra_MasVid)))
            .Parameters.Add(New SqlClient.SqlParameter("@Inv_Broj", IIf(bInv_Broj = "", DBNull.Value, bInv_Broj)))
        End With
    End Sub
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiMasina"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Mas", bSifra_Mas))
        End With
    End Sub
    ''' <summary>
    ''' The ElseIf gives the name priority: with both name and key empty, only the name field is
    ''' reported, and the key is checked only once a name exists.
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

        If bImeMas = "" Then
            ImePole = resTek.GetStrRob("m-ImeAmb")
        ElseIf bSifra_Mas = "" Then
            ImePole = resTek.GetStrRob("m-SifAmb")
        End If
        If ImePole <> "" Then
            NasaGreska.Poraka = sNema & sPole & ImePole
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Only the key and name are trimmed; Linija, Sifra_Oe, Sifra_MasVid and Inv_Broj keep the text
    ''' as read. Errors are shown but not rethrown, so a failure leaves the later fields with their
    ''' earlier values.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then bSifra_Mas = ObjVoStr(sqlRead("Sifra_Mas")).Trim
            bImeMas = ObjVoStr(sqlRead("ImeMas")).Trim
            bLinija = ObjVoStr(sqlRead("Linija"))
            bSifra_Oe = ObjVoStr(sqlRead("Sifra_Oe"))
            bSifra_MasVid = ObjVoStr(sqlRead("Sifra_MasVid"))
            bInv_Broj = ObjVoStr(sqlRead("Inv_Broj"))
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByRef pSifra_Mas As String)

        With MojCmd
            .CommandText = "sp_PodigniMasina"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Mas", pSifra_Mas))
        End With
    End Sub

#Region " Public Properties "
    Public ReadOnly Property Sifra_Mas() As String
        Get
            Return bSifra_Mas
        End Get
    End Property
    Public Property ImeMas() As String
        Get
            Return bImeMas
        End Get
        Set(ByVal Value As String)
            Dim s As String = Trim(Value)
            If s <> bImeMas Then
                bImeMas = s
                Call ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Linija() As String
        Get
            Return bLinija
        End Get
        Set(ByVal Value As String)
            ' No Trim here, unlike ImeMas: " 5" and "5" differ, so setting " 5" over "5" stores
            ' the spaces and calls ObrabCepnat(True). Sifra_Oe, Sifra_MasVid and Inv_Broj behave
            ' the same way.
            If bLinija <> Value Then
                bLinija = Value
                Call ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Sifra_Oe() As String

        Get
            Return bSifra_Oe

        End Get
        Set(ByVal Value As String)
            If bSifra_Oe <> Value Then
                bSifra_Oe = Value
                Call ObrabCepnat(True)
            End If

        End Set

    End Property

    Public Property Sifra_MasVid() As String
        Get
            Return bSifra_MasVid
        End Get
        Set(ByVal Value As String)
            If bSifra_MasVid <> Value Then
                bSifra_MasVid = Value
                Call ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Inv_Broj() As String
        Get
            Return bInv_Broj
        End Get
        Set(ByVal Value As String)
            If bInv_Broj <> Value Then
                bInv_Broj = Value
                Call ObrabCepnat(True)
            End If
        End Set
    End Property
#End Region
End Class
