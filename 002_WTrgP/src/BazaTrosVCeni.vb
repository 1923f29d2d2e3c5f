' Holds one TrosVCeni row in memory: a string code and a validity date together form the key, and
' one decimal value is the only other field. The row moves to and from the database through stored
' procedures supplied by the BazaOpstObj overrides. Setting either key property reloads the row
' through the base Podigni once both parts are filled, and Smesti copies reader columns back into
' the fields. ParamKluc builds the two key parameters and clears the list first. The load, delete,
' insert and update builders all reuse it, so extra parameters must be added after it.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient

Public Class BazaTrosVCeni
    Inherits BazaOpstObj
    Public Event SmenetBroj()
    Public Event DodeliOdObj()

    ''' <summary>
    ''' The code is kept as text and is converted to an integer through Konv.ObjVoInt only when
    ''' command parameters are built.
    ''' </summary>
    Private bSifra_TrosV As String
    ''' <summary>
    ''' The default Date value, CDate(Nothing), serves as the "not set" marker that KlucReset writes
    ''' and KompletenKluc tests for.
    ''' </summary>
    Private bVazi_Od As Date
    Private bCena As Decimal

    Public Overrides Function InternoIme() As String
        Return "TrosVCeni"
    End Function
    Protected Overrides Sub KlucReset()
        bSifra_TrosV = ""
        bVazi_Od = CDate(Nothing)
    End Sub
    ''' <summary>
    ''' The integer overload stores nothing, because the key here has two parts and is set only
    ''' through Podigni or the key properties.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal ID As Integer)
    End Sub

    Public Overrides Sub DrugoReset()
        bCena = 0
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Public wrapper that lets code outside the class call the protected ObrabCepnat(True).
    ''' </summary>
    Sub ForsCepnat()
        ObrabCepnat(True)   'prasuvanje kontrola dali e ObrabCepnat (na sub forma) e ke ja napravam public (na BO)
    End Sub
    ''' <summary>
    ''' Leaves the command at sp_ZacuvajNisto with an empty parameter list; the row's values are
    ''' written by DodatnoNov, which sets its own procedure and parameters.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajNisto"

            .Parameters.Clear()
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_IzmeniTrosVCeni"
            .Parameters.Clear()
            ' ParamKluc clears the list again, so @Cena has to be added after this call or it
            ' would be wiped.
            ParamKluc(MojCmd)
            .Parameters.Add(New SqlParameter("@Cena", bCena))
        End With
    End Sub

    Protected Sub ParamKluc(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_TrosV", Konv.ObjVoInt(bSifra_TrosV)))
            .Parameters.Add(New SqlParameter("@Vazi_Od", CDate(bVazi_Od)))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiTrosVCeni"
            ParamKluc(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Only the Nedefiniran state fails here; the required-field block is empty, so strGreski stays
    ''' "" and every defined state returns True.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
        'proverka za '' vo poljinja i za brojki vo vnesot
        Const csNev As String = "nevneseno"
        Const csPole As String = "pole"
        Dim strNevneseno As String
        Dim strPole As String
        Dim strGreski As String     'sostav na niza od 'nevneseno' + 'pole' ... 
        strNevneseno = modPrv.resTek.GetStrRob(csNev)
        strPole = modPrv.resTek.GetStrRob(csPole)

        strGreski = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If


        ' ------------------  zadolzitelni polinja -------------------------- 
        If eSostojba = SostDataObj.DefiniranNov Then
        End If
        If strGreski <> "" Then
            NasaGreska.Poraka = strNevneseno & strPole & strGreski
            Return False
        End If

        Return True     'ako stignal do tuka, znaci nema greska
    End Function

    ''' <summary>
    ''' DaliSifra decides whether the key fields are overwritten from the reader. If a column read
    ''' throws, the message box is shown and fields already copied keep their new values.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Dim i As Integer = -1
        Try
            If DaliSifra Then
                bSifra_TrosV = Konv.ObjVoStr(sqlRead("Sifra_TrosV"))
                bVazi_Od = Konv.ObjVoDate(sqlRead("Vazi_Od"))
            End If
            bCena = Konv.ObjVoDec(sqlRead("Cena"))
        Catch EX As Exception
            MsgBox(EX.Message & EX.Source & EX.GetBaseException.ToString)
        End Try

    End Sub

    Protected Overrides Sub PodigniDodatno(ByVal cnTek As System.Data.SqlClient.SqlConnection)
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, _
    ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniTrosVCeni"
            ParamKluc(MojCmd)

        End With
    End Sub

    Protected Overrides Function DodatnoNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        With MojCmd
            .CommandText = "sp_ZacuvajTrosVCeni"
            .Parameters.Clear()
            ParamKluc(MojCmd)

            .Parameters.Add(New SqlParameter("@Cena", bCena))

            ' Runs on whatever connection and transaction MojCmd already carries; this method
            ' opens nothing itself.
            .ExecuteNonQuery()
        End With
        Return True
    End Function

    ''' <summary>
    ''' Only rebuilds the update parameters through ParamIzm; nothing is executed in this method.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        ParamIzm(MojCmd)
        Return True
    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        With MojCmd
            .CommandText = "sp_BrisiTrosVCeni"
            ParamKluc(MojCmd)

            .ExecuteNonQuery()
        End With
        Return True
    End Function

    ''' <summary>
    ''' Adds the same two key parameters as ParamKluc but appends them without clearing the list
    ''' first.
    ''' </summary>
    Private Sub ParamKluc_OdParam(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_TrosV", Konv.ObjVoInt(bSifra_TrosV)))
            .Parameters.Add(New SqlParameter("@Vazi_Od", CDate(bVazi_Od)))
        End With

    End Sub

    ''' <summary>
    ''' GledajBroj is not used. The key counts as complete only when the code is non-empty and the
    ''' date differs from the default; for example, code "5" with no date gives False, so no load
    ''' happens.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_TrosV <> "" AndAlso bVazi_Od <> CDate(Nothing) Then Return True

        Return False
    End Function

#Region "SvojstvoKluc"
    ''' <summary>
    ''' Writes the fields directly rather than through the properties, so the automatic SebePodigni
    ''' reload does not fire before the explicit base load.
    ''' </summary>
    Public Overloads Function Podigni(ByVal wSifra_TrosV As String, ByVal wVaziOd As Date, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        bSifra_TrosV = wSifra_TrosV
        bVazi_Od = wVaziOd
        Dim i As Boolean
        i = MyBase.Podigni(False, OpcPostoi, NasaGreska)
        Return i

    End Function

    ''' <summary>
    ''' Passes True and PostoiNepostoi to the base load; the error structure it fills is not
    ''' returned to the caller.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim Greska As Greski
        Dim i As Boolean

        i = MyBase.Podigni(True, PodigniOpcii.PostoiNepostoi, Greska)
        Return i
    End Function

    Property Sifra_TrosV() As String
        Get
            Sifra_TrosV = bSifra_TrosV
        End Get
        Set(ByVal Value As String)
            bSifra_TrosV = Value
            ' With the date already set, assigning the code reloads at once. Setting the code
            ' first and the date second gives exactly one load, when the date is set.
            If KompletenKluc(True) = True Then SebePodigni()
        End Set
    End Property

    Property Vazi_Od() As Date
        Get
            Vazi_Od = bVazi_Od
        End Get
        Set(ByVal Value As Date)
            bVazi_Od = Value
            If KompletenKluc(True) = True Then SebePodigni()
        End Set
    End Property
#End Region

#Region "SvojstvoSostojba"

    Property Cena() As Decimal
        Get
            Cena = bCena
        End Get
        Set(ByVal Value As Decimal)
            bCena = Value
        End Set
    End Property

#End Region
End Class
