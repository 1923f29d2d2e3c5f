' Keeps one layout record (a numeric key, a name and two parameter strings) and maps it to stored
' procedures for load, insert, update and delete. The property setters call ObrabCepnat only when
' a value really changes, while Smesti fills the fields from a reader without marking anything.
' Insert and update build the same parameter list through ParamOpst, and VoRed requires a
' non-empty name. ImeDaj builds a throwaway instance to look up a name by key.
Imports System.Data.SqlClient
Imports Wtrg.Gen
Imports Utl = Wtrg.Utils
Imports Wtrg.DataBaseUtils
Imports WTrgP.GlobModul


Public Class BazaLayOut
    Inherits BazaOpstObj

    ''' <summary>
    ''' Raised by DrugoReset and DodatnoRaise, so listeners can refresh themselves from the fields.
    ''' </summary>
    Event DodeliOdObj()

    Overrides Function InternoIme() As String
        Return "LayOut"
    End Function

    'Kluc
    Private bSifra_LayOut As Integer   ' Int32

    'Atributi
    Private bIme_Layout As String
    Private bParamLayout1 As String
    Private bParamLayout2 As String
    Protected Overrides Sub KlucReset()

        bSifra_LayOut = 0

    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)

        ' Convert.ToInt32 on a string turns "12" into 12 and a null string into 0, and throws
        ' FormatException on non-numeric text.
        bSifra_LayOut = System.Convert.ToInt32(Sifra)

    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As Int32)

        bSifra_LayOut = Sifra

    End Sub
    ''' <summary>
    ''' Clears only the attributes; the key is cleared separately in KlucReset.
    ''' </summary>
    Public Overrides Sub DrugoReset()

        bIme_Layout = ""
        bParamLayout1 = ""
        bParamLayout2 = ""

        RaiseEvent DodeliOdObj()

    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajLayOut"
            ParamOpst(MojCmd)

        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniLayOut"
            ParamOpst(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' ParamNov and ParamIzm both use this, so insert and update send the same four parameters,
    ''' including the key.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd

            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@Sifra_LayOut", bSifra_LayOut))
            .Parameters.Add(New SqlParameter("@Ime_Layout", bIme_Layout))
            .Parameters.Add(New SqlParameter("@ParamLayout1", bParamLayout1))
            .Parameters.Add(New SqlParameter("@ParamLayout2", bParamLayout2))

        End With


    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)


        With MojCmd

            .CommandText = "SP_BrisiLayOut"
            .Parameters.Add(New SqlParameter("@Sifra_LayOut", bSifra_LayOut))

        End With

    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean

        Dim stPorakaI, stPorakaII, stSuf As String

        stPorakaI = resTek.GetStrRob("nevneseno")
        stPorakaII = resTek.GetStrRob("pole")
        stSuf = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        'Validacija
        If bIme_Layout = "" Then stSuf = resTek.GetStrRob("Ime_LayOut") 'mora

        ' stSuf is non-empty only when the name is missing, and the message is then the two
        ' resource strings followed by the field name.
        If stSuf <> "" Then
            NasaGreska.Poraka = stPorakaI & stPorakaII & stSuf
            Return False
        End If

        Return True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)

        Try

            If DaliSifra Then
                bSifra_LayOut = ObjVoInt(sqlRead.Item("Sifra_LayOut"))
            End If

            ' Values are trimmed on load, which matches the trim done by the Ime_Layout setter.
            bIme_Layout = ObjVoStr(sqlRead.Item("Ime_Layout")).Trim
            bParamLayout1 = ObjVoStr(sqlRead.Item("ParamLayout1")).Trim
            bParamLayout2 = ObjVoStr(sqlRead.Item("ParamLayout2")).Trim

        Catch ex As Exception

            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)

        End Try

    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSifra_LayOut As String)

        With MojCmd

            .CommandText = "sp_PodigniLayOut"

            .Parameters.Clear()
            ' The key is passed on as received, as a string value.
            .Parameters.Add(New SqlParameter("@Sifra_LayOut", pSifra_LayOut))

        End With

    End Sub


    ReadOnly Property Sifra_LayOut() As Integer
        Get
            Sifra_LayOut = bSifra_LayOut
        End Get
    End Property
    Property Ime_Layout() As String
        Get
            Ime_Layout = bIme_Layout
        End Get
        Set(ByVal Value As String)

            Dim strValue As String
            ' Trimming before the compare means that setting " Main " over a stored "Main" marks
            ' nothing as changed.
            strValue = Trim(Value)

            If strValue <> bIme_Layout Then
                bIme_Layout = strValue
                ObrabCepnat(True)
            End If

        End Set

    End Property
    'Paramlayout1
    Property ParamLayout1() As String
        Get
            ParamLayout1 = bParamLayout1
        End Get
        Set(ByVal Value As String)
            ' There is no trim here, so " a" over "a" counts as a change. In VB string comparison
            ' Nothing and "" compare equal, so replacing one with the other marks nothing.
            If Value <> bParamLayout1 Then
                bParamLayout1 = Value
                ObrabCepnat(True)
            End If
        End Set

    End Property

    'ParamLayout2
    Property ParamLayout2() As String
        Get
            ParamLayout2 = bParamLayout2
        End Get
        Set(ByVal Value As String)
            If Value <> bParamLayout2 Then
                bParamLayout2 = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Loads into a fresh instance, so the lookup never touches another object's state; any failed
    ''' load gives "".
    ''' </summary>
    Overloads Shared Function ImeDaj(ByVal wSifLayOut As String) As String

        Dim xLayOut As BazaLayOut
        Dim posl As Greski
        xLayOut = New BazaLayOut()

        If xLayOut.Podigni(wSifLayOut, WTrgP.PodigniOpcii.Postoecki, posl) Then
            ImeDaj = xLayOut.Ime_Layout
        Else
            ImeDaj = ""
        End If

    End Function

End Class
