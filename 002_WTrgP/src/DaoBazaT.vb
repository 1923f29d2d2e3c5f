' Maps rows of three tables to private fields and back, one class per table, each overriding hooks
' of BazaOpstObj. The Param methods name a stored procedure and fill its parameters from the
' fields. Smesti copies a read row into the fields. VoRed reports a missing required value, and
' the reset methods clear the key and the other fields. Property setters normalise or compare the
' new value and call ObrabCepnat(True) only when it differs, and each class with a shared ImeDaj
' loads a row by code and returns just its name.
Option Strict On
Option Explicit On 

Imports System.Data.Sql
Imports System.Data.SqlClient

 
''' <summary>
''' Row of the LokOrg table keyed by an integer code, with a required name and an optional group
''' that is sent as NULL when empty.
''' </summary>
Public Class BazaLokOrg
    Inherits BazaOpstObj ' mema: 1) prazen sif kluc za init   2-bazese) empty namestuvanje na ako bara specen nacin
    ''' <summary>
    ''' Raised after DrugoReset has cleared the fields and whenever the base class calls
    ''' DodatnoRaise, so listeners can refresh from the properties.
    ''' </summary>
    Public Event DodeliOdObj()
    Private bSifra_LokOrg As Integer
    Private bImeLokOrg As String
    Private bGrpLokOrg As String

    Public Overrides Function InternoIme() As String
        Return "LokOrg"
    End Function


    Protected Overrides Sub KlucReset()
        bSifra_LokOrg = 0
    End Sub

    ''' <summary>
    ''' Text key goes through Convert.ToInt32: "42" gives 42 and Nothing gives 0, while non-numeric
    ''' or out-of-range text throws and the old key stays.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_LokOrg = Convert.ToInt32(Sifra)
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
        bSifra_LokOrg = Sifra
    End Sub

    ''' <summary>
    ''' Clears only the non-key fields, since the key is cleared separately by KlucReset, and
    ''' listeners get DodeliOdObj after the fields are empty.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bImeLokOrg = ""
        bGrpLokOrg = ""
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajLokOrg"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniLokOrg"
            ParamOpst(MojCmd)
        End With
    End Sub
    ''' <summary>
    ''' Shared by the insert and update commands so both send the same three parameters; clearing
    ''' first stops a reused command from carrying parameters of an earlier call.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_LokOrg", bSifra_LokOrg))
            .Parameters.Add(New SqlParameter("@ImeLokOrg", bImeLokOrg))
            ' An empty group is sent as DBNull instead of an empty string; any other value,
            ' including one of only spaces (the setter does not trim), is sent as it is.
            .Parameters.Add(New SqlParameter("@GrpLokOrg", IIf(bGrpLokOrg = "", DBNull.Value, bGrpLokOrg)))
        End With
    End Sub

    ''' <summary>
    ''' Delete needs only the key, so the list is cleared and just the code is added.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiLokOrg"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_LokOrg", bSifra_LokOrg))
        End With
    End Sub

    ''' <summary>
    ''' Fails first on an undefined object, then on an empty name; the message is the "nevneseno"
    ''' and "pole" resource texts followed by the field label with nothing in between, so those
    ''' texts must carry their own spacing.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim wPorNevnes, wPorPole, wPorRedovnoPole As String
        wPorNevnes = resTek.GetStrRob("nevneseno")
        wPorPole = resTek.GetStrRob("pole")
        wPorRedovnoPole = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        If bImeLokOrg = "" Then
            wPorRedovnoPole = resTek.GetStrRob("ImeLokOrg")
        End If

        If wPorRedovnoPole <> "" Then
            NasaGreska.Poraka = wPorNevnes & wPorPole & wPorRedovnoPole
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' When DaliSifra is False, the current key is kept and only the other columns are loaded. On
    ''' an error the error is passed on to the caller, whose Podigni shows it once and fails the
    ''' load. The fields are only changed once every column has been read.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            Dim wSifra As Integer = bSifra_LokOrg
            If DaliSifra Then wSifra = Konv.ObjVoInt(sqlRead("Sifra_LokOrg"))
            Dim wIme As String = Konv.ObjVoStr(sqlRead("ImeLokOrg")).Trim
            Dim wGrp As String = Konv.ObjVoStr(sqlRead("GrpLokOrg")).Trim
            bSifra_LokOrg = wSifra
            bImeLokOrg = wIme
            bGrpLokOrg = wGrp
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The key goes to the procedure as the caller's text, not converted to an integer; the ByRef
    ''' value is not changed here.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef pSifra_LokOrg As String)
        With MojCmd
            .CommandText = "sp_PodigniLokOrg"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_LokOrg", pSifra_LokOrg))
        End With
    End Sub

    Public ReadOnly Property Sifra_LokOrg() As Integer
        Get
            Return bSifra_LokOrg
        End Get
    End Property


    ''' <summary>
    ''' Spaces at both ends are dropped before comparing, so setting " A " over "A" is no change and
    ''' ObrabCepnat is not called.
    ''' </summary>
    Public Property ImeLokOrg() As String
        Get
            Return bImeLokOrg
        End Get
        Set(ByVal Value As String)
            Dim wIme As String
            wIme = Trim(Value)
            If wIme <> bImeLokOrg Then
                bImeLokOrg = wIme
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property GrpLokOrg() As String
        Get
            Return bGrpLokOrg
        End Get
        Set(ByVal Value As String)
            ' Unlike the name, the group is stored untrimmed; a VB string comparison treats
            ' Nothing as "", so assigning Nothing to an empty group is not a change.
            If Value <> bGrpLokOrg Then
                bGrpLokOrg = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Loads a fresh object for the given code and returns its name, or "" when Podigni fails; a
    ''' row with an empty name also gives "", so the result alone cannot tell the two apart.
    ''' </summary>
    Shared Function ImeDaj(wSifLokOrg As String) As String
        Dim NasaNovaBaza As New BazaLokOrg
        Dim NasaGreska As Greski
        If NasaNovaBaza.Podigni(wSifLokOrg, PodigniOpcii.Postoecki, NasaGreska) Then
            ImeDaj = NasaNovaBaza.ImeLokOrg
        Else
            ImeDaj = ""
        End If
    End Function

End Class
''' <summary>
''' Row of the Linii table keyed by a text code; only the text overload of SmestiKluc exists and it
''' stores the key exactly as given.
''' </summary>
Public Class BazaLinii
    Inherits BazaOpstObj ' mema: 1) prazen sif kluc za init   2-bazese) empty namestuvanje na ako bara specen nacin
    Public Event DodeliOdObj()
    Private bSifra_Linija As String
    Private bImeLinija As String

    Public Overrides Function InternoIme() As String
        Return "Linii"
    End Function


    Protected Overrides Sub KlucReset()
        bSifra_Linija = ""
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_Linija = Sifra
    End Sub

    Public Overrides Sub DrugoReset()
        bImeLinija = ""
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajLinii"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_IzmeniLinii"
            ParamOpst(MojCmd)
        End With
    End Sub
    Private Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Linija", bSifra_Linija))
            .Parameters.Add(New SqlParameter("@ImeLinija", bImeLinija))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiLinii"
            .Parameters.Add(New SqlParameter("@Sifra_Linija", bSifra_Linija))
        End With
    End Sub

    ''' <summary>
    ''' Because the key is text that can be left empty, it is checked too; the name is checked
    ''' first, so with both empty only the name label is reported.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim wPorNevnes, wPorPole, wPorRedovnoPole As String
        wPorNevnes = resTek.GetStrRob("nevneseno")
        wPorPole = resTek.GetStrRob("pole")
        wPorRedovnoPole = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        If bImeLinija = "" Then
            wPorRedovnoPole = resTek.GetStrRob("m-ImeAmb")
        ElseIf bSifra_Linija = "" Then
            wPorRedovnoPole = resTek.GetStrRob("m-SifAmb")
        End If
        If wPorRedovnoPole <> "" Then
            NasaGreska.Poraka = wPorNevnes & wPorPole & wPorRedovnoPole
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Each field is assigned as soon as its column is read, unlike BazaLokOrg.Smesti, and an
    ''' exception ends in a message box instead of reaching the caller.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            ' With DaliSifra False the current key is kept; a key read from the row is trimmed,
            ' whereas SmestiKluc stores it untrimmed.
            If DaliSifra Then bSifra_Linija = Konv.ObjVoStr(sqlRead("Sifra_Linija")).Trim
            bImeLinija = Konv.ObjVoStr(sqlRead("ImeLinija")).Trim
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The key text is passed untouched, without trimming or conversion.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef pSifra_Linija As String)
        With MojCmd
            .CommandText = "sp_PodigniLinii"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Linija", pSifra_Linija))
        End With
    End Sub

    Public ReadOnly Property Sifra_Linija() As String
        Get
            Return bSifra_Linija
        End Get
    End Property


    Public Property ImeLinija() As String
        Get
            Return bImeLinija
        End Get
        Set(ByVal Value As String)
            Dim wIme As String
            wIme = Trim(Value)
            If wIme <> bImeLinija Then
                bImeLinija = wIme
                ObrabCepnat(True)
            End If
        End Set
    End Property

End Class
''' <summary>
''' Row of the LayOutUnit table keyed by an integer code, with a required name and two free text
''' parameters that are sent and loaded as plain strings.
''' </summary>
Public Class BazaLayOutUnit
    Inherits BazaOpstObj ' mema: 1) prazen sif kluc za init   2-bazese) empty namestuvanje na ako bara specen nacin
    Public Event DodeliOdObj()
    Private bSifra_LayOutUnit As Integer
    Private bIme_LayoutUnit As String
    Private bParamLayoutUnit1 As String
    Private bParamLayoutUnit2 As String
    Public Overrides Function InternoIme() As String
        Return "LayOutUnit"
    End Function
    Protected Overrides Sub KlucReset()
        bSifra_LayOutUnit = 0
    End Sub
    ''' <summary>
    ''' Same conversion as BazaLokOrg: non-numeric or out-of-range text throws, Nothing gives 0.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_LayOutUnit = Convert.ToInt32(Sifra)
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
        bSifra_LayOutUnit = Sifra
    End Sub
    Public Overrides Sub DrugoReset()
        bIme_LayoutUnit = ""
        bParamLayoutUnit1 = ""
        bParamLayoutUnit2 = ""
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajLayOutUnit"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniLayOutUnit"
            ParamOpst(MojCmd)
        End With
    End Sub
    ''' <summary>
    ''' Unlike GrpLokOrg, empty parameter strings are sent as empty strings, not DBNull.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_LayOutUnit", bSifra_LayOutUnit))
            .Parameters.Add(New SqlParameter("@Ime_LayoutUnit", bIme_LayoutUnit))
            .Parameters.Add(New SqlParameter("@ParamLayoutUnit1", bParamLayoutUnit1))
            .Parameters.Add(New SqlParameter("@ParamLayoutUnit2", bParamLayoutUnit2))
        End With
    End Sub
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiLayOutUnit"
            .Parameters.Add(New SqlParameter("@Sifra_LayOutUnit", bSifra_LayOutUnit))
        End With
    End Sub
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim wPorNevnes, wPorPole, wPorRedovnoPole As String
        wPorNevnes = resTek.GetStrRob("nevneseno")
        wPorPole = resTek.GetStrRob("pole")
        wPorRedovnoPole = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        ' Only the name is required; both parameters may stay empty.
        If bIme_LayoutUnit = "" Then
            wPorRedovnoPole = resTek.GetStrRob("Ime_LayoutUnit")
        End If
        If wPorRedovnoPole <> "" Then
            NasaGreska.Poraka = wPorNevnes & wPorPole & wPorRedovnoPole
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Fields are filled in column order, so if a later column fails the earlier fields already
    ''' hold the new row's values and the error only shows in a message box.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then bSifra_LayOutUnit = Konv.ObjVoInt(sqlRead("Sifra_LayOutUnit"))
            bIme_LayoutUnit = Konv.ObjVoStr(sqlRead("Ime_LayoutUnit")).Trim
            bParamLayoutUnit1 = Konv.ObjVoStr(sqlRead("ParamLayoutUnit1")).Trim
            bParamLayoutUnit2 = Konv.ObjVoStr(sqlRead("ParamLayoutUnit2")).Trim
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' The caller's key text is rewritten in place because it is ByRef: any value Konv.TxtVoInt
    ''' turns into zero or less becomes "9999" before the lookup, and the result is trimmed, so " 12
    ''' " reaches both the procedure and the caller as "12".
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef pSifra_LayOutUnit As String)
        If (Konv.TxtVoInt(pSifra_LayOutUnit) <= 0) Then
            pSifra_LayOutUnit = "9999"
        End If
        pSifra_LayOutUnit = pSifra_LayOutUnit.Trim
        With MojCmd
            .CommandText = "sp_PodigniLayOutUnit"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_LayOutUnit", pSifra_LayOutUnit))
        End With
    End Sub
    Public ReadOnly Property Sifra_LayOutUnit() As Integer
        Get
            Return bSifra_LayOutUnit
        End Get
    End Property
    Public Property Ime_LayoutUnit() As String
        Get
            Return bIme_LayoutUnit
        End Get
        Set(ByVal Value As String)
            Dim pIme_LayoutUnit As String
            pIme_LayoutUnit = Trim(Value)
            If pIme_LayoutUnit <> bIme_LayoutUnit Then
                bIme_LayoutUnit = pIme_LayoutUnit
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property ParamLayoutUnit1() As String
        Get
            Return bParamLayoutUnit1
        End Get
        Set(ByVal Value As String)
            ' Stored as given without trimming, while Smesti trims what it reads, so a value set
            ' with spaces comes back without them after a reload.
            If Value <> bParamLayoutUnit1 Then
                bParamLayoutUnit1 = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property ParamLayoutUnit2() As String
        Get
            Return bParamLayoutUnit2
        End Get
        Set(ByVal Value As String)
            If Value <> bParamLayoutUnit2 Then
                bParamLayoutUnit2 = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same pattern as BazaLokOrg.ImeDaj; because ParamPodigni rewrites codes of zero or less, a
    ''' code such as "0" is looked up as "9999", and a failed load returns "".
    ''' </summary>
    Shared Function ImeDaj(wSifraUnit As String) As String
        Dim NasaNovaBaza As New BazaLayOutUnit
        Dim NasaGreska As Greski
        If NasaNovaBaza.Podigni(wSifraUnit, PodigniOpcii.Postoecki, NasaGreska) Then
            ImeDaj = NasaNovaBaza.Ime_LayoutUnit
        Else
            ImeDaj = ""
        End If
    End Function
End Class
