' Holds one TipKartKor record in private fields and moves it to and from SQL Server by overriding
' the hooks of BazaOpstObj. Smesti fills the fields from a data reader. ParamOpst reads the same
' fields to build the parameters for the save and update procedures. VoRed checks the fields
' before they are written. An empty Sifra_CeniKartKor means no linked price entry: it is sent to
' the database as NULL, and a 0 read back becomes empty again. ImeDaj loads one record into a new
' instance and returns only its name.
Imports System.Data.SqlClient


Public Class BazaTipKartKor
    Inherits BazaOpstObj

    ''' <summary>
    ''' Raised when DrugoReset clears the non-key fields and when DodatnoRaise runs, so subscribers
    ''' can re-read the object's values.
    ''' </summary>
    Public Event DodeliOdObj()

    Dim bSifra As String
    Dim bIme As String
    Dim bDaliKredit As String
    Dim bSifra_CeniKartKor As String
    Dim bFix_Popust As Decimal
    Dim bDaliPersDetali As String
    Dim bPrefixKod As String

#Region " Specificni Metodi za ovaa klasa "

    Public Overrides Function InternoIme() As String
        Return "TipKartKor"
    End Function

    Protected Overrides Sub KlucReset()

        bSifra = ""

    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)

        bSifra = Sifra

    End Sub


    Public Overrides Sub DrugoReset()

        bIme = ""
        bDaliKredit = ""
        bSifra_CeniKartKor = ""
        bFix_Popust = 0
        bDaliPersDetali = ""
        bPrefixKod = ""
        ' Raised after clearing, so handlers see the empty values rather than the old ones.
        RaiseEvent DodeliOdObj()

    End Sub

    Protected Overrides Sub DodatnoRaise()

        RaiseEvent DodeliOdObj()

    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd

            .CommandText = "SP_ZacuvajTipKartKor"
            ParamOpst(MojCmd)

        End With

    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd

            .CommandText = "SP_IzmeniTipKartKor"
            ParamOpst(MojCmd)

        End With

    End Sub

    ''' <summary>
    ''' ParamNov and ParamIzm both call this, so insert and update send the same parameter set.
    ''' Clearing first stops a reused command from carrying duplicate parameters.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd

            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@Sifra_TipKartKor", bSifra))
            .Parameters.Add(New SqlParameter("@ImeKartKor", bIme))
            .Parameters.Add(New SqlParameter("@DaliKredit", bDaliKredit))

            ' Empty text goes to the database as DBNull. Any other value goes through
            ' Konv.ObjVoInt, so "12" is sent as the integer 12.
            If bSifra_CeniKartKor = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_CeniKartKor", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_CeniKartKor", Konv.ObjVoInt(bSifra_CeniKartKor)))
            End If

            .Parameters.Add(New SqlParameter("@Fix_Popust", bFix_Popust))
            .Parameters.Add(New SqlParameter("@PrefixKod", bPrefixKod))
            .Parameters.Add(New SqlParameter("@DaliPersDetali", bDaliPersDetali))

        End With

    End Sub


#End Region

#Region " Konkretni Metodi "

    ''' <summary>
    ''' Delete uses a generic procedure that takes the key together with the table name TipKartKor.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlParameter("@Sifra", bSifra))
            .Parameters.Add(New SqlParameter("@Tabela", "TipKartKor"))

        End With

    End Sub

    ''' <summary>
    ''' Fails with "Nedefiniran" when the object state is undefined. Otherwise it requires a name,
    ''' and the message joins three resource strings: the not-entered text, the field word and the
    ''' name label. It returns True only when both checks pass.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean

        Dim mBek As String
        Dim mPole As String

        mBek = resTek.GetStrRob("nevneseno")
        mPole = resTek.GetStrRob("pole")
        Dim PorNevP As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If bIme = "" Then PorNevP = resTek.GetStrRob("Ime")

        If PorNevP <> "" Then
            NasaGreska.Poraka = mBek & mPole & PorNevP
            Return False
        End If

        Return True

    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try

            ' The key is overwritten only when DaliSifra is True; otherwise bSifra keeps its
            ' current value.
            If DaliSifra Then
                bSifra = Convert.ToString(sqlRead("Sifra_TipKartKor"))
            End If
            bIme = Convert.ToString(sqlRead("ImeKartKor")).Trim()
            bDaliKredit = Convert.ToString(sqlRead("DaliKredit")).Trim()
            bSifra_CeniKartKor = Konv.ObjVoStr(sqlRead("Sifra_CeniKartKor"))
            ' Turning "0" back into "" keeps the empty-means-no-link rule of ParamOpst consistent
            ' when a record is saved and reloaded.
            If bSifra_CeniKartKor = "0" Then bSifra_CeniKartKor = ""
            bFix_Popust = Konv.ObjVoDec(sqlRead("Fix_Popust"))
            bDaliPersDetali = Konv.ObjVoStr(sqlRead("DaliPersDetali"))

            bPrefixKod = Konv.ObjVoStr(sqlRead("PrefixKod"))

        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The record is found by the pSifra_TipKartKor argument, not by bSifra.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSifra_TipKartKor As String)

        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", pSifra_TipKartKor))
            .Parameters.Add(New SqlParameter("@Tabela", "TipKartKor"))

        End With

    End Sub

    ''' <summary>
    ''' Read-only from outside; only SmestiKluc, KlucReset and Smesti change the key.
    ''' </summary>
    Public ReadOnly Property Sifra() As String
        Get
            Return bSifra
        End Get
    End Property

    Public Property Ime() As String
        Get
            Return bIme
        End Get
        Set(ByVal Value As String)
            bIme = Value
        End Set
    End Property

    Public Property DaliKredit() As String
        Get
            Return bDaliKredit
        End Get
        Set(ByVal Value As String)
            bDaliKredit = Value
        End Set
    End Property

    Public Property Sifra_CeniKartKor() As String
        Get
            Return bSifra_CeniKartKor
        End Get
        Set(ByVal Value As String)
            bSifra_CeniKartKor = Value
        End Set
    End Property

    Public Property Fix_Popust() As Decimal
        Get
            Return bFix_Popust
        End Get
        Set(ByVal Value As Decimal)
            bFix_Popust = Value
        End Set
    End Property

    Public Property DaliPersDetali() As String
        Get
            Return bDaliPersDetali
        End Get
        Set(ByVal Value As String)
            bDaliPersDetali = Value
        End Set
    End Property

    Public Property PrefixKod() As String
        Get
            Return bPrefixKod
        End Get
        Set(ByVal Value As String)
            bPrefixKod = Value
        End Set
    End Property


    ''' <summary>
    ''' Returns "" when Podigni fails, so a missing record and an empty name give the same result.
    ''' </summary>
    Public Shared Function ImeDaj(ByVal wTipKartKor As String) As String

        Dim klasa As New BazaTipKartKor
        Dim greska As Greski

        If klasa.Podigni(wTipKartKor, PodigniOpcii.Postoecki, greska) Then
            Return klasa.Ime
        Else
            Return ""
        End If

    End Function

#End Region

End Class
