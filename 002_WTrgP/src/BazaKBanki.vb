' Keeps one customer's bank account in memory and moves it to and from the database through stored
' procedures. The key has two parts: the customer code and the account ordinal RbrBan. The
' inherited BazaOpstObj flow calls the overrides here. KlucReset and DrugoReset clear the key and
' the other fields, ParamNov, ParamIzm, ParamBrisi and ParamPodigni fill a command, and Smesti
' copies a read row back into the fields. Setting either key property reloads the record once both
' parts are present, and both load paths in this class raise DodeliOdObj afterwards so listeners
' can pull the new values.
Option Explicit On

Public Class BazaKBanki
    Inherits BazaOpstObj

    Public Event SmenetBroj()
    Public Event DodeliOdObj()
    ''' <summary>
    ''' The two key parts: bSifra_Kup holds the customer code and bSifObj holds the account ordinal
    ''' exposed as RbrBan.
    ''' </summary>
    Private bSifra_Kup As String
    Private bSifObj As String
    Private bSifBan As String
    Private bSmetka As String
    Private bImeKor As String
    Private bIBAN As String

    ''' <summary>
    ''' Key given to the public Podigni overload, kept apart from the current key fields;
    ''' ParamKluc_OdParam reads it when ParamPodigni is called with SebePodigni False.
    ''' </summary>
    Private pSifKup as String
    Private pSifObj as String

    Public Overrides Function InternoIme() As String
        Return "KBanki"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra_Kup = ""
        bSifObj = ""
    End Sub

    ''' <summary>
    ''' Only the customer code part of the key is set here; the ordinal keeps whatever value it
    ''' already had.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_Kup = Sifra
    End Sub

    Public Overrides Sub DrugoReset()
        bSifBan = ""
        bSmetka = ""
        bImeKor = ""
        bIBAN = ""
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajKBanki"
            Call ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniKBanki"
            Call ParamOpst(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Insert and update share this list. The parameters are cleared first so a reused command does
    ''' not keep the previous call's list, then the two key parameters go in ahead of the account
    ''' fields.
    ''' </summary>
    Protected Sub ParamOpst(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            Call ParamKluc(MojCmd)
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Ban", bSifBan))
            .Parameters.Add(New SqlClient.SqlParameter("@ZiroSka", bSmetka))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeKor", bImeKor))
            .Parameters.Add(New SqlClient.SqlParameter("@IBAN", bIBAN))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_kup", bSifra_Kup))
            .Parameters.Add(New SqlClient.SqlParameter("@RbrBan", bSifObj))
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim NN As String = resTek.GetStrRob("nevneseno")
        Dim SNN As String = resTek.GetStrRob("pole")
        Dim Nesreken As String = ""

        ' An undefined object is rejected before any field is checked.
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' The customer code is checked first and the ordinal only when a code exists, so at most
        ' one missing field is reported. For example, Sifra_Kup "  " trims to empty and yields the
        ' m-kupuvac text even if RbrBan is empty too.
        If bSifra_Kup.Trim = "" Then
            Nesreken = resTek.GetStrRob("m-kupuvac")
        Else
            If bSifObj.Trim = "" Then
                Nesreken = resTek.GetStrRob("m-obj")
            End If
        End If

        If Nesreken <> "" Then
            ' The message is the nevneseno and pole resource texts followed by the name of the
            ' missing field.
            NasaGreska.Poraka = NN + SNN + Nesreken
            Return False
        End If

        Return True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        ' A conversion or missing-column error is shown in a message box and swallowed, so fields
        ' assigned before the failure keep their new values and the rest keep their old ones.
        Try
            ' Key columns are copied only when DaliSifra is True; otherwise the current key stays
            ' and only the account fields are refreshed.
            If DaliSifra Then
                bSifra_Kup = Convert.ToString(sqlRead.Item("Sifra_Kup"))
                bSifObj = Convert.ToString(sqlRead.Item("RbrBan"))
            End If
            bSifBan = Convert.ToString(sqlRead.Item("Sifra_Ban")).Trim
            bSmetka = Convert.ToString(sqlRead.Item("ZiroSka")).Trim
            bImeKor = Convert.ToString(sqlRead.Item("ImeKor")).Trim
            bIBAN = Convert.ToString(sqlRead.Item("IBAN")).Trim
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniKBanki"
            .Parameters.Clear()
            ' SebePodigni True loads by the current key fields; False loads by the pSifKup and
            ' pSifObj pair set in the public Podigni overload.
            If SebePodigni = True Then
                Call ParamKluc(MojCmd)
            Else
                Call ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub

    Private Sub ParamKluc(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", bSifra_Kup))
            ' The ordinal is held as text but is sent after conversion by Konv.TxtVoInt16.
            .Parameters.Add(New SqlClient.SqlParameter("@RbrBan", Konv.TxtVoInt16(bSifObj)))
        End With
    End Sub

    Private Sub ParamKluc_OdParam(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", pSifKup))
            .Parameters.Add(New SqlClient.SqlParameter("@RbrBan", Konv.TxtVoInt16(pSifObj)))
        End With
    End Sub

    ''' <summary>
    ''' The customer code is always required, and GledajBroj True also requires the ordinal. With
    ''' Sifra_Kup "100" and RbrBan empty, the result is True when GledajBroj is False and False when
    ''' it is True.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_Kup = "" Then
            Return False
        End If
        If GledajBroj = True Then
            If bSifObj = "" Then
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Loads the account named by the arguments without assigning the current key itself, then
    ''' raises DodeliOdObj whatever the result.
    ''' </summary>
    Public Overloads Function Podigni(ByVal Sifra_Kup As String, ByVal Sifra_Obj As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pSifKup = Sifra_Kup
        pSifObj = Sifra_Obj
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function

    Private Function SebePodigni() As Boolean
        Dim Greska As Greski
        ' PostoiNepostoi is passed, and the error detail is not handed back to the caller; only
        ' the Boolean result is.
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, Greska)
        RaiseEvent DodeliOdObj()
    End Function

    Public Property Sifra_Kup() As String
        Get
            Return bSifra_Kup
        End Get
        Set(ByVal value As String)
            ' The value is trimmed so KompletenKluc treats blank input as missing; once both key
            ' parts are set, each assignment reloads the record.
            bSifra_Kup = value.Trim
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property
    Public Property RbrBan() As String
        Get
            Return bSifObj
        End Get
        Set(ByVal value As String)
            ' Same reload rule as Sifra_Kup, so whichever part is assigned second triggers the
            ' load.
            bSifObj = value.Trim
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property
    Public Property ZiroSka() As String
        Get
            Return bSmetka
        End Get
        Set(ByVal value As String)
            bSmetka = value
        End Set
    End Property
    Public Property Sifra_Ban() As String
        Get
            Return bSifBan
        End Get
        Set(ByVal value As String)
            bSifBan = value
        End Set
    End Property
    Public Property ImeKor() As String
        Get
            Return bImeKor
        End Get
        Set(ByVal value As String)
            bImeKor = value
        End Set
    End Property
    Public Property IBAN() As String
        Get
            Return bIBAN
        End Get
        Set(ByVal value As String)
            bIBAN = value
        End Set
    End Property

End Class
