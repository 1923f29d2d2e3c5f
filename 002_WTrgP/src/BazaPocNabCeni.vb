''' <summary>
''' Keeps one record keyed by Sifra_Oe and Sifra_Art, holding a NabCena amount and a Datum_Dok date.
''' The base insert and update commands use sp_ZacuvajPocNabCeni and SP_IzmeniPocNabCeni with the
''' key, amount and date. DodatnoNov and DodatnoIzm both run sp_ZacuvajPocNabCeniLanvenex with the
''' key and amount. Loading takes the key from the b fields when the property setters trigger it,
''' and from the p fields when it comes through the public Podigni overload. Setting either key
''' property trims the value and reloads once both are non-empty, then raises DodeliOdObj.
''' </summary>
Public Class BazaPocNabCeni : Inherits BazaOpstObj

    Public Event SmenetBroj()
    Public Event DodeliOdObj()

    Public Overrides Function InternoIme() As String
        Return "PocNabCeni"
    End Function

#Region " Deklaracija Varijabli "
    Private bSifra_Oe As String
    Private bSifra_Art As String
    Private bNabCena As Decimal
    Private bDatum_Dok As Date

    ''' <summary>
    ''' Key used only by loads through the public Podigni overload; ParamKluc_OdParam sends these in
    ''' place of the b fields, which that overload leaves unchanged.
    ''' </summary>
    Private pSifra_Oe As String
    Private pSifra_Art As String

#End Region

#Region "ResetNeKluc"

#Region " TrgpReset "

    Protected Overrides Sub KlucReset()
        bSifra_Oe = ""
        bSifra_Art = ""
    End Sub
    ''' <summary>
    ''' Only Sifra_Oe is taken from the single string; Sifra_Art keeps its current value.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_Oe = Sifra
    End Sub

    ''' <summary>
    ''' Resets the non-key values to zero and today's date.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bNabCena = 0
        bDatum_Dok = Date.Today
    End Sub
#End Region

#Region " TrgpDodatno "
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
#End Region

#End Region

#Region "PravenjeKomandi"

#Region " Zacuvaj"

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajPocNabCeni"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniPocNabCeni"
            ParamOpst(MojCmd)
        End With
    End Sub
    ''' <summary>
    ''' Clears the parameters first because ParamKluc only appends.
    ''' </summary>
    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            ParamKluc(MojCmd)
            .Parameters.Add(New SqlClient.SqlParameter("@NabCena", bNabCena))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok", bDatum_Dok))
        End With
    End Sub

#End Region

#Region " DSTasatelca "
    ''' <summary>
    ''' Deletes by the current key alone; no amount or date is sent.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiPocNabCeni"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", bSifra_Oe))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifra_Art))
        End With
    End Sub


    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Return DodatnoNovIzm(MojCmd)
    End Function

    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        If DodatnoNovIzm(MojCmd) = False Then
            Return False
        End If

        Return True

    End Function

    Protected Function DodatnoNovIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        Return CistoDodatnoNov(MojCmd)

    End Function

    ''' <summary>
    ''' Sets CommandType itself and replaces all parameters, so it does not depend on what the base
    ''' save left on the command. Datum_Dok is not sent. Always returns True, and errors propagate.
    ''' </summary>
    Private Function CistoDodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        With MojCmd

            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_ZacuvajPocNabCeniLanvenex"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", bSifra_Oe))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art", Sifra_Art))
            .Parameters.Add(New SqlClient.SqlParameter("@NabCena", NabCena))
            .ExecuteNonQuery()

        End With

        Return True

    End Function

#End Region

#Region " 010.Proveri  "

    ''' <summary>
    ''' Only the first missing key field is reported, Sifra_Oe before Sifra_Art, and the message
    ''' joins the nevneseno, pole and field texts. A value made only of spaces also fails because of
    ''' Trim.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean

        Dim GrPoraka As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim GrPole As String = modPrv.resTek.GetStrRob("pole")
        Dim GrText As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then NasaGreska.Poraka = "Nedefiniran" : Return False

        If bSifra_Oe.Trim = "" Then
            GrText = modPrv.resTek.GetStrRob("p-OE")
        ElseIf bSifra_Art.Trim = "" Then
            GrText = modPrv.resTek.GetStrRob("m-sifart")
        End If

        If GrText <> "" Then NasaGreska.Poraka = GrPoraka & GrPole & GrText : Return False

        Return True
    End Function

#End Region

#Region " Podigni "

#Region " 015.Smesti "

    ''' <summary>
    ''' Key columns are read only when DaliSifra is set, using Convert.ToString so that a DBNull
    ''' becomes an empty string; the amount and date are read on every call. Errors go to a message
    ''' box.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try


            If DaliSifra = True Then
                bSifra_Oe = Convert.ToString(sqlRead("Sifra_Oe"))
                bSifra_Art = Convert.ToString(sqlRead("Sifra_Art"))
            End If

            bNabCena = Konv.ObjVoDec(sqlRead("NabCena"))
            bDatum_Dok = Konv.ObjVoDate(sqlRead("Datum_Dok"))

        Catch ex As Exception
            MsgBox(ex.Message + ex.Source + ex.GetBaseException.ToString)
        End Try

    End Sub

#End Region

#Region " 020.PodigniSql "
    ''' <summary>
    ''' SebePodigni True means a reload from the setters using the b fields; False means the public
    ''' overload using the p fields.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniPocNabCeni"
            .Parameters.Clear()
            If SebePodigni = True Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If

        End With
    End Sub

    ''' <summary>
    ''' Appends without clearing; both callers clear the parameters first.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", bSifra_Oe))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifra_Art))
        End With
    End Sub

    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", pSifra_Oe))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", pSifra_Art))
        End With
    End Sub
#End Region

#End Region

#Region " KompletenKluc "

    ''' <summary>
    ''' Both key fields must be non-empty.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_Oe = "" Or bSifra_Art = "" Then Return False
        Return True

    End Function

    ''' <summary>
    ''' The b key fields are not changed here. The lookup uses pSifra_Oe and pSifra_Art, and
    ''' DodeliOdObj is raised after the load whatever its result.
    ''' </summary>
    Public Overloads Function Podigni(ByVal Sifra_Oe As String, ByVal Sifra_Art As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pSifra_Oe = Sifra_Oe
        pSifra_Art = Sifra_Art
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()

    End Function

    ''' <summary>
    ''' Discards the error detail and raises DodeliOdObj after the load.
    ''' </summary>
    Private Function SebePodigni() As Boolean

        Dim IzlNeKoristi As Greski
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, IzlNeKoristi)
        RaiseEvent DodeliOdObj()
    End Function

#End Region

#End Region

#Region " VnesProp "

    Public Property Sifra_Oe() As String
        Get
            Return bSifra_Oe
        End Get
        Set(ByVal Value As String)

            ' The value is trimmed, so " A" and "A" are the same key; each assignment reloads when
            ' Sifra_Art is also set.
            bSifra_Oe = Value.Trim
            If KompletenKluc(True) Then SebePodigni()

        End Set
    End Property

    Public Property Sifra_Art() As String
        Get
            Return bSifra_Art
        End Get
        Set(ByVal Value As String)

            bSifra_Art = Value.Trim
            If KompletenKluc(True) Then SebePodigni()

        End Set
    End Property

    ''' <summary>
    ''' Setting the amount or date neither reloads nor saves; the values are sent only by ParamOpst
    ''' and CistoDodatnoNov.
    ''' </summary>
    Public Property NabCena() As Decimal
        Get
            Return bNabCena
        End Get
        Set(ByVal Value As Decimal)
            bNabCena = Value
        End Set
    End Property

    Public Property Datum_Dok() As Date
        Get
            Return bDatum_Dok
        End Get
        Set(ByVal Value As Date)
            bDatum_Dok = Value
        End Set
    End Property


#End Region

End Class
