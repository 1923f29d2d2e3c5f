' Maps one production process record, made of a code and a name, onto stored procedures. The
' overrides fill the SqlCommand handed to them by BazaOpstObj with a procedure name and parameters
' for insert, update, delete and load. Smesti copies a reader row back into the fields, and VoRed
' checks the record before it is saved. Resetting the non-key data raises DodeliOdObj so listeners
' can refresh. The name setter flags a change through ObrabCepnat only when the trimmed value
' actually differs.
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Public Class BazaProizProces
    Inherits BazaOpstObj

    Public Event DodeliOdObj()

    ''' <summary>
    ''' The key is kept as a string and is converted with Konv.ObjVoInt only when it is passed as a
    ''' parameter.
    ''' </summary>
    Private bSifra_PProces As String
    Private bIme_PProces As String


    Public Overrides Function InternoIme() As String
        Return "ProizProces"
    End Function
    Protected Overrides Sub KlucReset()
        bSifra_PProces = ""
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_PProces = Sifra
    End Sub
    Public Overrides Sub DrugoReset()
        bIme_PProces = ""
        ' The event is raised after the name is cleared, so subscribers read the empty value.
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajProizProces"
            Call ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        '  sp_IzmeniProizProces @Sifra_PProces,@Ime_PProces

        With MojCmd
            .CommandText = "sp_IzmeniProizProces"
            Call ParamOpst(MojCmd)
        End With
    End Sub
    ''' <summary>
    ''' Insert and update send the same two parameters; the list is cleared first so a reused
    ''' command carries no earlier parameters.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_PProces", Konv.ObjVoInt(bSifra_PProces)))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Ime_PProces", bIme_PProces))
        End With
    End Sub

    ''' <summary>
    ''' Deleting needs only the key.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        'sp_BrisiProizProces 
        With MojCmd
            .CommandText = "sp_BrisiProizProces"
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_PProces", Konv.ObjVoInt(bSifra_PProces)))
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
        Dim m2 As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim m3 As String = modPrv.resTek.GetStrRob("pole")
        Dim Ednas As String = ""

        ' A record in the undefined state is rejected with a literal message, before any field is
        ' checked.
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran" : Return False
        End If

        ' Only the key is checked; an empty name passes. The message joins two resource strings
        ' with the missing field's label.
        If bSifra_PProces = "" Then Ednas = modPrv.resTek.GetStrRob("m-ImeAmb")

        If Ednas <> "" Then
            NasaGreska.Poraka = m2 & m3 & Ednas : Return False
        End If

        Return True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                ' The key is overwritten only when DaliSifra is set; both values are trimmed on
                ' load.
                bSifra_PProces = Konv.ObjVoStr(sqlRead("Sifra_PProces")).Trim
            End If
            bIme_PProces = Konv.ObjVoStr(sqlRead("Ime_PProces")).Trim

        Catch myException As Exception
            ' Errors are shown in a message box and not rethrown, so the caller continues with
            ' whatever fields were already assigned.
            MsgBox(myException.Message & myException.Source & myException.GetBaseException.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The key comes from the argument rather than from the field, so a record can be loaded before
    ''' its key is stored.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByRef pSifra_PProces As String)
        With MojCmd
            .CommandText = "sp_PodigniProizProces"
            .Parameters.Clear()
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_PProces", Konv.ObjVoInt(pSifra_PProces)))
        End With
    End Sub

    Public ReadOnly Property Sifra_PProces() As String
        Get
            Return bSifra_PProces
        End Get
    End Property
    Public Property Ime_PProces() As String
        Get
            Return bIme_PProces
        End Get
        Set(ByVal Value As String)
            ' Trimming before comparing means whitespace alone is not a change: with a stored
            ' "Mix", assigning " Mix " gives Tmp = "Mix", which is equal, so ObrabCepnat is not
            ' called.
            Dim Tmp As String = Trim(Value)
            If Tmp <> bIme_PProces Then
                bIme_PProces = Tmp
                ObrabCepnat(True)
            End If
        End Set
    End Property

End Class
