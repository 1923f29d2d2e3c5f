''' <summary>
''' Holds one ProizFazi row in private string fields and maps it to the sp_*ProizFazi stored
''' procedures through the BazaOpstObj overrides. Smesti reads a row, and VoRed checks that a key is
''' present. ParamNov, ParamIzm, ParamBrisi and ParamPodigni build the insert, update, delete and
''' load commands. The key is kept as text in the object but converted with Konv.ObjVoInt whenever
''' it is sent, and the eight text fields from bVlIzlEv to bDaliVodecki go to the database as NULL
''' when empty. Setters trim and call ObrabCepnat(True) only on an actual change.
''' </summary>
Public Class BazaProizFazi
    Inherits BazaOpstObj

    ''' <summary>
    ''' Raised at the end of DrugoReset and from DodatnoRaise with no arguments, so handlers must
    ''' read values through the properties.
    ''' </summary>
    Public Event DodeliOdObj()

    'Decl
    Private bSifra_PFaza As String
    Private bIme_PFaza As String
    Private bVlIzlEv As String
    Private bDaliSifOE As String
    Private bDaliSifArt As String
    Private bDaliKolic As String
    Private bDaliAltKolic As String
    Private bDaliCena As String
    Private bDaliLotBr As String
    Private bDaliVodecki As String

    Sub New()
        MyBase.New()

    End Sub

    Public Overrides Function InternoIme() As String
        Return "ProizFazi"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra_PFaza = ""
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_PFaza = Sifra
    End Sub

    Public Overrides Sub DrugoReset()
        ' All nine non-key fields go back to "", which ParamOpst later sends as NULL for all but
        ' the name.
        bIme_PFaza = ""
        bVlIzlEv = ""
        bDaliSifOE = ""
        bDaliSifArt = ""
        bDaliKolic = ""
        bDaliAltKolic = ""
        bDaliCena = ""
        bDaliLotBr = ""
        bDaliVodecki = ""

        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            ' Insert and update share ParamOpst and differ only in procedure name; unlike
            ' BazaProekt, this class uses its own procedures rather than generic ones.
            .CommandText = "sp_ZacuvajProizFazi"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_IzmeniProizFazi"
            ParamOpst(MojCmd)
        End With
    End Sub
    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            ' Cleared first so parameters from an earlier use of the same command are not carried
            ' over.
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_PFaza", Konv.ObjVoInt(bSifra_PFaza)))
            ' The name is sent as is, so an empty name reaches the procedure as an empty string,
            ' not NULL.
            .Parameters.Add(New SqlClient.SqlParameter("@Ime_PFaza", bIme_PFaza))
            ' Example: bVlIzlEv "" sends DBNull.Value, while "X" sends "X"; IIf evaluates both
            ' branches, which does nothing extra here since both are plain values.
            .Parameters.Add(New SqlClient.SqlParameter("@VlIzlEv", IIf(bVlIzlEv = "", System.DBNull.Value, bVlIzlEv)))
            .Parameters.Add(New SqlClient.SqlParameter("@DaliSifOE", IIf(bDaliSifOE = "", System.DBNull.Value, bDaliSifOE)))
            .Parameters.Add(New SqlClient.SqlParameter("@DaliSifArt", IIf(bDaliSifArt = "", System.DBNull.Value, bDaliSifArt)))

            .Parameters.Add(New SqlClient.SqlParameter("@DaliKolic", IIf(bDaliKolic = "", System.DBNull.Value, bDaliKolic)))
            .Parameters.Add(New SqlClient.SqlParameter("@DaliAltKolic", IIf(bDaliAltKolic = "", System.DBNull.Value, bDaliAltKolic)))
            .Parameters.Add(New SqlClient.SqlParameter("@DaliCena", IIf(bDaliCena = "", System.DBNull.Value, bDaliCena)))
            .Parameters.Add(New SqlClient.SqlParameter("@DaliLotBr", IIf(bDaliLotBr = "", System.DBNull.Value, bDaliLotBr)))
            .Parameters.Add(New SqlClient.SqlParameter("@DaliVodecki", IIf(bDaliVodecki = "", System.DBNull.Value, bDaliVodecki)))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            ' Delete sends only the key, converted to an integer as in the other commands.
            .CommandText = "sp_BrisiProizFazi"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_PFaza", Konv.ObjVoInt(bSifra_PFaza)))
        End With
    End Sub

    ''' <summary>
    ''' Returns False with NasaGreska.Poraka set when the state is undefined or the key is empty.
    ''' The name and the other fields are not checked, so a phase with an empty name passes. The
    ''' missing-field message uses the "m-ImeAmb" label for the empty key.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        'Iskace vo vistinsko tekst na:
        Dim wNevneseno As String = resTek.GetStrRob("nevneseno")
        Dim wPoleD As String = resTek.GetStrRob("pole")
        Dim wKojaD As String
        wKojaD = ""

        'Nedefiniran
        If eSostojba = SostDataObj.Nedefiniran Then
            'Ne mozeme smesti bez definirana sostojba
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        'Dali vneseni site potrebni podatoci
        If bSifra_PFaza = "" Then
            wKojaD = resTek.GetStrRob("m-ImeAmb")
        End If

        If wKojaD <> "" Then
            NasaGreska.Poraka = wNevneseno & wPoleD & wKojaD
            Return False
        End If
Yes_VoRed:
        Return True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, _
    ByVal DaliSifra As Boolean)
        Try
            ' With DaliSifra False the key stays as it is and only the other columns are copied.
            If DaliSifra Then
                bSifra_PFaza = Konv.ObjVoStr(sqlRead!Sifra_PFaza).Trim
            End If

            ' Only the name is trimmed. The other eight columns are stored exactly as read, so a
            ' value read with spaces differs from the same value set through a property, which
            ' trims.
            bIme_PFaza = Konv.ObjVoStr(sqlRead!Ime_PFaza).Trim
            bVlIzlEv = Konv.ObjVoStr(sqlRead!VlIzlEV)
            bDaliSifOE = Konv.ObjVoStr(sqlRead!DaliSifOE)
            bDaliSifArt = Konv.ObjVoStr(sqlRead!DaliSifArt)

            bDaliKolic = Konv.ObjVoStr(sqlRead!DaliKolic)
            bDaliAltKolic = Konv.ObjVoStr(sqlRead!DaliAltKolic)
            bDaliCena = Konv.ObjVoStr(sqlRead!DaliCena)
            bDaliLotBr = Konv.ObjVoStr(sqlRead!DaliLotBr)
            bDaliVodecki = Konv.ObjVoStr(sqlRead!DaliVodecki)

        Catch ex As Exception
            ' Any read error is shown and passed on to the caller. Fields assigned before the failing column
            ' hold the new row's values, and the rest keep their old ones.
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
            Throw

        End Try
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSifra_PFaza As String)
        ' pSifra_PFaza is only read; the given code, not the object's current key, is converted
        ' and sent.
        With MojCmd
            .CommandText = "sp_PodigniProizFazi"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_PFaza", Konv.ObjVoInt(pSifra_PFaza)))
        End With
    End Sub

    Public ReadOnly Property Sifra_PFaza() As String
        Get
            ' Read-only: the key changes only through SmestiKluc, KlucReset or Smesti with
            ' DaliSifra True.
            Sifra_PFaza = bSifra_PFaza
        End Get
    End Property

    Public Property Ime_PFaza() As String
        Get
            Ime_PFaza = bIme_PFaza
        End Get
        Set(ByVal Value As String)
            Dim wValue As String
            wValue = Trim(Value)
            If wValue <> bIme_PFaza Then
                bIme_PFaza = wValue
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property VlIzlEv() As String
        Get
            VlIzlEv = bVlIzlEv
        End Get
        Set(ByVal Value As String)
            Dim wValue As String
            ' Example: setting "  " trims to "", which ParamOpst then sends as NULL; setting " X "
            ' stores "X", and a second " X " causes no ObrabCepnat call.
            wValue = Trim(Value)
            If wValue <> bVlIzlEv Then
                bVlIzlEv = wValue
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property DaliSifOE() As String
        Get
            DaliSifOE = bDaliSifOE
        End Get
        Set(ByVal Value As String)
            Dim wValue As String
            wValue = Trim(Value)
            If wValue <> bDaliSifOE Then
                bDaliSifOE = wValue
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property DaliSifArt() As String
        Get
            DaliSifArt = bDaliSifArt
        End Get
        Set(ByVal Value As String)
            Dim wValue As String
            wValue = Trim(Value)
            If wValue <> bDaliSifArt Then
                bDaliSifArt = wValue
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property DaliKolic() As String
        Get
            DaliKolic = bDaliKolic
        End Get
        Set(ByVal Value As String)
            Dim wValue As String
            wValue = Trim(Value)
            If wValue <> bDaliKolic Then
                bDaliKolic = wValue
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property DaliAltKolic() As String
        Get
            DaliAltKolic = bDaliAltKolic
        End Get
        Set(ByVal Value As String)
            Dim wValue As String
            wValue = Trim(Value)
            If wValue <> bDaliAltKolic Then
                bDaliAltKolic = wValue
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property DaliCena() As String
        Get
            DaliCena = bDaliCena
        End Get
        Set(ByVal Value As String)
            Dim wValue As String
            wValue = Trim(Value)
            If wValue <> bDaliCena Then
                bDaliCena = wValue
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property DaliLotBr() As String
        Get
            DaliLotBr = bDaliLotBr
        End Get
        Set(ByVal Value As String)
            Dim wValue As String
            wValue = Trim(Value)
            If wValue <> bDaliLotBr Then
                bDaliLotBr = wValue
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property DaliVodecki() As String
        Get
            DaliVodecki = bDaliVodecki
        End Get
        Set(ByVal Value As String)
            Dim wValue As String
            wValue = Trim(Value)
            If wValue <> bDaliVodecki Then
                bDaliVodecki = wValue
                ObrabCepnat(True)
            End If
        End Set
    End Property

End Class
