''' <summary>
''' Holds one PlanTrosM record, keyed by the four strings Godina, Sifra_TrosM, Sifra_Div and
''' RbrZetva, with two decimal quantities and an optional note. The overrides supply what the
''' BazaOpstObj machinery needs. ParamPodigni, ParamIzm and ParamBrisi fill a SqlCommand for the
''' sp_*PlanTrosM procedures, Smesti copies a result row into the fields, and DodatnoNov and
''' DodatnoBrisi execute the insert and the delete themselves. ParamKluc is the shared step that
''' clears the command's parameters and adds the four key values as integers, so it must run before
''' any other parameter is added. Setting a key property reloads the record once all four parts are
''' non-empty, while the Podigni overload assigns all parts first and then loads once.
''' </summary>
Public Class BazaPlanTrosM
    Inherits BazaOpstObj

    Public Event SmenetBroj()

    Public Event DodeliOdObj()

    Private bGodina As String
    Private bSifra_TrosM As String
    Private bSifra_Div As String
    Private bRbrZetva As String

    Private bZabeleska As String

    Private bKolicKapac As Decimal
    Private bKolicPrinos As Decimal


    '==============================================================================================
    Public Overrides Function InternoIme() As String
        Return "PlanTrosM"
    End Function


    '==============================================================================================
    Protected Overrides Sub KlucReset()

        ' The first two key parts are cleared on their backing fields before Sifra_Div and
        ' RbrZetva are cleared through their properties. By then KompletenKluc is already False,
        ' so those setters do not trigger a reload.
        bGodina = ""
        bSifra_TrosM = ""
        Sifra_Div = ""
        RbrZetva = ""

    End Sub

    '==============================================================================================
    'Treba da go povika potomokot za da gi smesti vrednostite
    Protected Overrides Sub SmestiKluc(ByVal ID As Integer)
    End Sub

    '==============================================================================================
    Public Overrides Sub DrugoReset()
        ' Clears only the non-key values and leaves the key as it is; Zabeleska is cleared through
        ' its property, which has no side effect.
        bKolicKapac = 0
        bKolicPrinos = 0
        Zabeleska = ""
    End Sub

    '==============================================================================================
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    '==============================================================================================
    Public Sub ForsCepnat()
        Me.ObrabCepnat(True)
    End Sub

    '==============================================================================================
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd
            ' The plain insert path gets a procedure name and no parameters; the row insert with
            ' all values is built and run in DodatnoNov.
            .CommandText = "sp_ZacuvajNisto"
            .Parameters.Clear()
        End With

    End Sub

    '==============================================================================================
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_IzmeniPlanTrosM"
            .Parameters.Clear()

            ' ParamKluc clears the collection again before adding the key, so it must come before
            ' the value parameters or they would be wiped.
            ParamKluc(MojCmd)

            .Parameters.Add(New SqlClient.SqlParameter("@KolicKapac", bKolicKapac))
            .Parameters.Add(New SqlClient.SqlParameter("@KolicPrinos", bKolicPrinos))

            ' A note that is empty or only spaces, e.g. "   ", is sent as DBNull so the column
            ' gets NULL; any other text is sent as it is, untrimmed.
            .Parameters.Add(New SqlClient.SqlParameter("@Zabeleska", IIf(bZabeleska.Trim = "", System.DBNull.Value, bZabeleska)))
        End With
    End Sub

    Protected Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            ' Key strings are converted with Konv.ObjVoInt before binding, so the procedures
            ' receive integer key values, e.g. Godina "10" is bound as 10.
            .Parameters.Add(New SqlClient.SqlParameter("@Godina", Konv.ObjVoInt(bGodina)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TrosM", Konv.ObjVoInt(bSifra_TrosM)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", Konv.ObjVoInt(bSifra_Div)))
            .Parameters.Add(New SqlClient.SqlParameter("@RbrZetva", Konv.ObjVoInt(bRbrZetva)))
        End With
    End Sub

    '==============================================================================================
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd
            .CommandText = "sp_BrisiPlanTrosM"
            ' Delete needs only the key; ParamKluc also clears any parameters a previous operation
            ' left on MojCmd.
            ParamKluc(MojCmd)
        End With

    End Sub

    '==============================================================================================
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
        Dim MsgNevneseno As String = resTek.GetStrRob("nevneseno")
        Dim MsgPole As String = resTek.GetStrRob("pole")

        Dim GreskaVoPoleStr As String = ""

        ' An object with no defined state fails at once, with the literal "Nedefiniran" as its
        ' message instead of a resource string.
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If eSostojba = SostDataObj.DefiniranNov Then
        Else
        End If

        ' The failure message is the two resource strings followed by the collected field names;
        ' while GreskaVoPoleStr stays empty the check passes.
        If GreskaVoPoleStr <> "" Then
            NasaGreska.Poraka = MsgNevneseno + MsgPole + GreskaVoPoleStr
            Return False
        End If

        Return True
    End Function

    '==============================================================================================
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Dim BrPole As Integer = -1

        Try
            ' Key columns are read only when DaliSifra is True; otherwise the current key is kept
            ' and only the quantities and the note are refreshed from the row.
            If DaliSifra Then
                bGodina = Konv.ObjVoStr(sqlRead("Godina"))
                bSifra_TrosM = Konv.ObjVoStr(sqlRead("Sifra_TrosM"))
                bSifra_Div = Konv.ObjVoStr(sqlRead("Sifra_Div"))
                bRbrZetva = Konv.ObjVoStr(sqlRead("RbrZetva"))

            End If
            bKolicKapac = Konv.ObjVoDec(sqlRead("KolicKapac"))
            bKolicPrinos = Konv.ObjVoDec(sqlRead("KolicPrinos"))

            bZabeleska = Konv.ObjVoStr(sqlRead("Zabeleska"))

        Catch ex As Exception
            ' Any read or conversion error is shown in a message box and swallowed. Fields
            ' assigned before the failing column keep their new values, and the later ones keep
            ' their old values.
            MsgBox(ex.Message + ex.Source + ex.GetBaseException.ToString)
        End Try

    End Sub

    '==============================================================================================
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As System.Data.SqlClient.SqlConnection)

    End Sub

    '==============================================================================================
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)

        With MojCmd
            ' Load binds only the key; the SebePodigni flag does not change the parameters.
            .CommandText = "sp_PodigniPlanTrosM"
            ParamKluc(MojCmd)
        End With

    End Sub

    '==============================================================================================
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        With MojCmd
            .CommandText = "sp_ZacuvajPlanTrosM"
            .Parameters.Clear()

            ' The insert builds the key inline after its own Clear, in the same order and with the
            ' same conversion as ParamKluc.
            .Parameters.Add(New SqlClient.SqlParameter("@Godina", Konv.ObjVoInt(bGodina)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TrosM", Konv.ObjVoInt(bSifra_TrosM)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", Konv.ObjVoInt(bSifra_Div)))
            .Parameters.Add(New SqlClient.SqlParameter("@RbrZetva", Konv.ObjVoInt(bRbrZetva)))

            .Parameters.Add(New SqlClient.SqlParameter("@KolicKapac", bKolicKapac))
            .Parameters.Add(New SqlClient.SqlParameter("@KolicPrinos", bKolicPrinos))

            .Parameters.Add(New SqlClient.SqlParameter("@Zabeleska", IIf(bZabeleska.Trim = "", System.DBNull.Value, bZabeleska)))

            ' The insert runs here and True is returned; with no Try around it, a failing
            ' ExecuteNonQuery propagates to the caller.
            .ExecuteNonQuery()
        End With

        Return True
    End Function

    '==============================================================================================
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        ' Prepares CommandText and parameters for sp_IzmeniPlanTrosM through ParamIzm and returns
        ' True; no ExecuteNonQuery is issued in this method.
        ParamIzm(MojCmd)

        Return True
    End Function

    '==============================================================================================
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        With MojCmd
            .CommandText = "sp_BrisiPlanTrosM"
            ParamKluc(MojCmd)
            ' Executes the delete directly; as with the insert, exceptions from ExecuteNonQuery
            ' reach the caller.
            .ExecuteNonQuery()
        End With

        Return True
    End Function

    '==============================================================================================
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)

        ' Unlike ParamKluc, this adds the key without clearing first, so it appends to parameters
        ' already on the command.
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Godina", Konv.ObjVoInt(bGodina)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TrosM", Konv.ObjVoInt(bSifra_TrosM)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", Konv.ObjVoInt(bSifra_Div)))
            .Parameters.Add(New SqlClient.SqlParameter("@RbrZetva", Konv.ObjVoInt(bRbrZetva)))
        End With
    End Sub

    '==============================================================================================
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean

        ' Completeness depends only on all four key strings being non-empty, and GledajBroj does
        ' not affect the result. In VB a Nothing string compares equal to "", so an unset part
        ' also counts as missing.
        If bGodina <> "" AndAlso bSifra_TrosM <> "" AndAlso _
           bSifra_Div <> "" AndAlso bRbrZetva <> "" Then
            Return True
        Else
            Return False
        End If
    End Function

    '==============================================================================================
    Public Overloads Function Podigni(ByVal wGodina As String, ByVal wSifra_TrosM As String, ByVal wSifra_Div As String, ByVal wRbrZetva As String, _
                                        ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        ' The backing fields are set directly instead of through the properties, so no
        ' intermediate reload fires as each part arrives. A single load then follows, with False
        ' as the first argument.
        bGodina = wGodina
        bSifra_TrosM = wSifra_TrosM
        bSifra_Div = wSifra_Div
        bRbrZetva = wRbrZetva
        Podigni = Me.Podigni(False, OpcPostoi, NasaGreska)
    End Function

    '==============================================================================================
    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski

        ' The error details from this self-load are discarded and only the Boolean is returned;
        ' the property setters ignore even that result.
        SebePodigni = Me.Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
    End Function

#Region "Getter/Setter za klucnite polinja"
    '==============================================================================================
    Public Property Godina() As String
        Get
            Godina = bGodina
        End Get

        Set(ByVal Value As String)
            ' Each key setter reloads once all four parts are set. For example, with Godina,
            ' Sifra_TrosM and Sifra_Div filled, setting RbrZetva to "1" calls SebePodigni, and
            ' changing any part later reloads for the new key.
            bGodina = Value
            If KompletenKluc(True) Then
                Me.SebePodigni()
            End If
        End Set
    End Property

    '==============================================================================================
    Public Property Sifra_TrosM() As String
        Get
            Sifra_TrosM = bSifra_TrosM
        End Get

        Set(ByVal Value As String)
            bSifra_TrosM = Value
            If KompletenKluc(True) Then
                Me.SebePodigni()
            End If
        End Set
    End Property

    '==============================================================================================
    Public Property Sifra_Div() As String
        Get
            Sifra_Div = bSifra_Div
        End Get

        Set(ByVal Value As String)
            ' Same reload rule as Godina: assigning the last missing part, or changing a part of a
            ' complete key, loads the record.
            bSifra_Div = Value
            If KompletenKluc(True) Then
                Me.SebePodigni()
            End If
        End Set
    End Property

    '==============================================================================================
    Public Property RbrZetva() As String
        Get
            RbrZetva = bRbrZetva
        End Get

        Set(ByVal Value As String)
            bRbrZetva = Value
            If KompletenKluc(True) Then
                Me.SebePodigni()
            End If
        End Set
    End Property

    '==============================================================================================
    Public Property Zabeleska() As String
        Get
            Zabeleska = bZabeleska
        End Get

        Set(ByVal Value As String)
            ' Non-key values are only stored; unlike the key properties, they never trigger a
            ' load.
            bZabeleska = Value
        End Set
    End Property

    '==============================================================================================
    Public Property KolicKapac() As Decimal
        Get
            KolicKapac = bKolicKapac
        End Get
        Set(ByVal Value As Decimal)
            bKolicKapac = Value
        End Set
    End Property

    '==============================================================================================
    Public Property KolicPrinos() As Decimal
        Get
            KolicPrinos = bKolicPrinos
        End Get
        Set(ByVal Value As Decimal)
            bKolicPrinos = Value
        End Set
    End Property
#End Region

End Class
