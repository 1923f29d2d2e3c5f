''' <summary>
''' Holds one row of the NormPresmTros table: a compound key of six string fields and two decimal
''' prices. The Param methods and the Dodatno overrides build stored procedure calls from it.
''' ParamKluc turns the key into parameters, converting the numeric parts with Konv.ObjVoInt, and is
''' reused for update, delete and load. Setting any key property reloads the row through SebePodigni
''' once the five fields checked by KompletenKluc are filled. DodatnoNov and DodatnoBrisi run their
''' commands themselves; the price setters leave change tracking to the caller through ForsCepnat.
''' </summary>
Public Class BazaNormPresmTros
    Inherits BazaOpstObj

    Public Event DodeliOdObj()
    Public Event SmenetBroj()

    ''' <summary>
    ''' Key parts are kept as strings. All except bUslovi are converted to integers with
    ''' Konv.ObjVoInt each time they are sent.
    ''' </summary>
    Private bSif_Oper As String
    Private bSif_PodOper As String
    Private bSifra_MasVid As String
    Private bSif_RabMesto As String
    Private bSifra_MasVidPrikl As String
    Private bUslovi As String

    Private bCenaPoCas As Decimal
    Private bCenaIzvrsenaKolic As Decimal

    Public Overrides Function InternoIme() As String
        Return "NormPresmTros"
    End Function
    ''' <summary>
    ''' All six key parts are cleared here, since together they identify the row.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        'Grupno promeneti klucnite 
        bSif_Oper = ""
        bSif_PodOper = ""
        bSifra_MasVid = ""
        bSif_RabMesto = ""
        bUslovi = ""
        bSifra_MasVidPrikl = ""
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal ID As Integer)
    End Sub

    ''' <summary>
    ''' Only the two prices are cleared; the compound key stays in place.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bCenaPoCas = 0
        bCenaIzvrsenaKolic = 0
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' The price setters do not call ObrabCepnat, so a caller that edits CenaPoCas or
    ''' CenaIzvrsenaKolic can call this to pass True to it directly.
    ''' </summary>
    Public Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub
    ''' <summary>
    ''' Only a procedure name is set and the parameters are cleared. The insert with its eight
    ''' values is built and executed in DodatnoNov.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajNisto"
            .Parameters.Clear()
        End With
    End Sub
    ''' <summary>
    ''' ParamKluc clears the parameters itself and adds the six key values, and the two prices are
    ''' appended after them.
    ''' </summary>
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        'Sifra ne menuvame
        With MojCmd
            .CommandText = "sp_IzmeniNormPresmTros"
            .Parameters.Clear()
            ParamKluc(MojCmd)
            .Parameters.Add(New SqlClient.SqlParameter("@CenaPoCas", bCenaPoCas))
            .Parameters.Add(New SqlClient.SqlParameter("@CenaIzvrsenaKolic", bCenaIzvrsenaKolic))
        End With
    End Sub

    ''' <summary>
    ''' ParamKluc serves ParamIzm, ParamBrisi, ParamPodigni and DodatnoBrisi. Because it starts with
    ''' Clear, anything added to the command before the call is dropped.
    ''' </summary>
    Protected Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_Oper", Konv.ObjVoInt(bSif_Oper)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_PodOper", Konv.ObjVoInt(bSif_PodOper)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_MasVid", Konv.ObjVoInt(bSifra_MasVid)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_RabMesto", Konv.ObjVoInt(bSif_RabMesto)))
            .Parameters.Add(New SqlClient.SqlParameter("@Uslovi", bUslovi))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_MasVidPrikl", Konv.ObjVoInt(bSifra_MasVidPrikl)))
        End With
    End Sub
    ''' <summary>
    ''' The row to delete is identified by all six key values.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiNormPresmTros"
            ParamKluc(MojCmd)
        End With
    End Sub
    ''' <summary>
    ''' Only the undefined state is rejected. No field rule sets sVo, so every other state returns
    ''' True.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim sPole As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim sIme As String = modPrv.resTek.GetStrRob("pole")
        Dim sVo As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then NasaGreska.Poraka = "Nedefiniran" : Return False

        If eSostojba = SostDataObj.DefiniranNov Then
        End If

        If sVo <> "" Then
            NasaGreska.Poraka = sPole & sIme & sVo
            Return False
        End If
        Return True

    End Function

    ''' <summary>
    ''' Key columns are copied only when DaliSifra is True, through Konv.ObjVoStr and without
    ''' trimming. Any exception is shown in a message box, and fields after the failing column keep
    ''' their old values.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Dim MestoGreska As Integer = -1
        Try
            If DaliSifra Then
                bSif_Oper = Konv.ObjVoStr(sqlRead("Sif_Oper"))
                bSif_PodOper = Konv.ObjVoStr(sqlRead("Sif_PodOper"))
                bSifra_MasVid = Konv.ObjVoStr(sqlRead("Sifra_MasVid"))
                bSif_RabMesto = Konv.ObjVoStr(sqlRead("Sif_RabMesto"))
                bUslovi = Konv.ObjVoStr(sqlRead("Uslovi"))
                bSifra_MasVidPrikl = Konv.ObjVoStr(sqlRead("Sifra_MasVidPrikl"))
            End If
            bCenaPoCas = Konv.ObjVoDec((sqlRead("CenaPoCas")))
            bCenaIzvrsenaKolic = Konv.ObjVoDec((sqlRead("CenaIzvrsenaKolic")))
        Catch E As Exception
            MsgBox(E.Message & E.Source & E.GetBaseException.ToString)
        End Try
    End Sub

    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
    End Sub
    ''' <summary>
    ''' The SebePodigni argument is not read. The row is always looked up by the six stored key
    ''' values.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniNormPresmTros"
            ParamKluc(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' This builds the full insert, six key values then two prices, and executes it at once on the
    ''' given command. There is no Try block, so a database error from ExecuteNonQuery propagates to
    ''' the caller. Otherwise it returns True.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        With MojCmd
            .CommandText = "sp_ZacuvajNormPresmTros"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_Oper", Konv.ObjVoInt(bSif_Oper)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_PodOper", Konv.ObjVoInt(bSif_PodOper)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_MasVid", Konv.ObjVoInt(bSifra_MasVid)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_RabMesto", Konv.ObjVoInt(bSif_RabMesto)))
            .Parameters.Add(New SqlClient.SqlParameter("@Uslovi", bUslovi))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_MasVidPrikl", Konv.ObjVoInt(bSifra_MasVidPrikl)))
            .Parameters.Add(New SqlClient.SqlParameter("@CenaPoCas", bCenaPoCas))
            .Parameters.Add(New SqlClient.SqlParameter("@CenaIzvrsenaKolic", bCenaIzvrsenaKolic))
            .ExecuteNonQuery()
        End With
        Return True
    End Function

    ''' <summary>
    ''' This only fills the command through ParamIzm and does not execute it. It always returns
    ''' True.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        ParamIzm(MojCmd)
        Return True
    End Function
    ''' <summary>
    ''' This executes the delete itself, by the full key, and returns True unless ExecuteNonQuery
    ''' throws.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        With MojCmd
            .CommandText = "sp_BrisiNormPresmTros"
            ParamKluc(MojCmd)
            .ExecuteNonQuery()
        End With
        Return True
    End Function

    'Vo osnova e ista kako ParamKluc
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        ' Unlike ParamKluc, this does not clear the command first. The key values are appended
        ' after any parameters already present.
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_Oper", Konv.ObjVoInt(bSif_Oper)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_PodOper", Konv.ObjVoInt(bSif_PodOper)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_MasVid", Konv.ObjVoInt(bSifra_MasVid)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_RabMesto", Konv.ObjVoInt(bSif_RabMesto)))
            .Parameters.Add(New SqlClient.SqlParameter("@Uslovi", bUslovi))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_MasVidPrikl", Konv.ObjVoInt(bSifra_MasVidPrikl)))
        End With
    End Sub

    ''' <summary>
    ''' Only five key parts are tested; Sifra_MasVidPrikl and GledajBroj play no part. With Sif_Oper
    ''' "1", Sif_PodOper "2", Sifra_MasVid "3" and Sif_RabMesto "4" but Uslovi empty, the result is
    ''' False. Once Uslovi is set, the result is True.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If (bSif_Oper <> "") AndAlso (bSif_PodOper <> "") AndAlso (bSifra_MasVid <> "") AndAlso _
        (bSif_RabMesto <> "") AndAlso (bUslovi <> "") Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' The five fields are written directly rather than through the properties, so no SebePodigni
    ''' reload runs per field. bSifra_MasVidPrikl keeps whatever it held, and the base Podigni does
    ''' the load.
    ''' </summary>
    Public Overloads Function Podigni(ByVal wSif_Oper As String, ByVal wSif_PodOper As String, ByVal wSifra_MasVid As String, ByVal wSif_RabMesto As String, ByVal wUslovi As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        bSif_Oper = wSif_Oper
        bSif_PodOper = wSif_PodOper
        bSifra_MasVid = wSifra_MasVid
        bSif_RabMesto = wSif_RabMesto
        bUslovi = wUslovi
        Return Podigni(False, OpcPostoi, NasaGreska)
    End Function

    ''' <summary>
    ''' This reloads with True and PodigniOpcii.PostoiNepostoi. The error object is local and is
    ''' discarded, so a caller sees only the Boolean result.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim GGG As Greski
        Return Podigni(True, PodigniOpcii.PostoiNepostoi, GGG)
    End Function
#Region "Properties"

    Public Property Sif_Oper() As String
        Get
            Return bSif_Oper
        End Get
        Set(ByVal Value As String)
            bSif_Oper = Value
            ' Each key setter stores the value, then reloads as soon as the key is complete.
            ' Filling five parts one by one therefore triggers a load on the fifth assignment, and
            ' every later change to any key part reloads again.
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property Sif_PodOper() As String
        Get
            Return bSif_PodOper
        End Get
        Set(ByVal Value As String)
            bSif_PodOper = Value
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property Sifra_MasVid() As String
        Get
            Return bSifra_MasVid
        End Get
        Set(ByVal Value As String)
            bSifra_MasVid = Value
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property Sifra_MasVidPrikl() As String
        Get
            Return bSifra_MasVidPrikl
        End Get
        Set(ByVal Value As String)
            bSifra_MasVidPrikl = Value
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property Sif_RabMesto() As String
        Get
            Return bSif_RabMesto
        End Get
        Set(ByVal Value As String)
            bSif_RabMesto = Value
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property Uslovi() As String
        Get
            Return bUslovi
        End Get
        Set(ByVal Value As String)
            bUslovi = Value
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property CenaPoCas() As Decimal
        Get
            Return bCenaPoCas
        End Get
        Set(ByVal Value As Decimal)
            ' The price is stored without a change check or an ObrabCepnat call; ForsCepnat exists
            ' for that.
            bCenaPoCas = Value
        End Set
    End Property
    Public Property CenaIzvrsenaKolic() As Decimal
        Get
            Return bCenaIzvrsenaKolic
        End Get
        Set(ByVal Value As Decimal)
            bCenaIzvrsenaKolic = Value
        End Set
    End Property
#End Region

End Class
