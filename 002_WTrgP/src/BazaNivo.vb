''' <summary>
''' Holds one row of the Nivo table in private fields and plugs it into the BazaOpstObj hooks.
''' KlucReset and SmestiKluc manage the string key, and DrugoReset clears the other fields. Smesti
''' fills the fields from a data reader, and the Param methods load a SqlCommand with a stored
''' procedure name and parameters for insert, update, delete and load. VoRed checks the fields
''' before saving and reports the first problem through Greski.Poraka. Property setters call
''' ObrabCepnat(True) only when a value really changes.
''' </summary>
Public Class BazaNivo
    Inherits BazaOpstObj

    Public Event DodeliOdObj()
    ''' <summary>
    ''' bSifra_Nivo is the key. In this class it is written only by KlucReset, SmestiKluc and Smesti
    ''' with DaliSifra True, because the Sifra_Nivo property is read-only.
    ''' </summary>
    Private bSifra_Nivo, bImeNivo As String
    Private bPrioritet As Integer
    Private bRok_Dosp As Integer
    Private bKasa As Decimal
    Private bUces As Decimal
    Private bKojaCena As String

    Public Overrides Function InternoIme() As String
        Return "Nivo"
    End Function
    Protected Overrides Sub KlucReset()
        bSifra_Nivo = ""
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_Nivo = Sifra
    End Sub
    ''' <summary>
    ''' Clears every non-key field and leaves bSifra_Nivo untouched, so a key can stay in place
    ''' while the rest of the row is reset.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bImeNivo = ""
        bPrioritet = 0
        bRok_Dosp = 0
        bKasa = 0
        bUces = 0
        bKojaCena = ""
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
    ''' <summary>
    ''' ParamNov and ParamIzm differ only in the procedure name. Both send all seven fields, the key
    ''' included, through ParamOpst.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNivo"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        'Sifra ne menuvame
        With MojCmd
            .CommandText = "SP_IzmeniNivo"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            ' Clearing first lets one command object be reused after an earlier call without
            ' stacking duplicate parameter names.
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nivo", bSifra_Nivo))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeNivo", bImeNivo))
            .Parameters.Add(New SqlClient.SqlParameter("@Prioritet", bPrioritet))
            .Parameters.Add(New SqlClient.SqlParameter("@Rok_Dosp", bRok_Dosp))
            .Parameters.Add(New SqlClient.SqlParameter("@Kasa", bKasa))
            .Parameters.Add(New SqlClient.SqlParameter("@Uces", bUces))
            .Parameters.Add(New SqlClient.SqlParameter("@KojaCena", bKojaCena))
        End With
    End Sub
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            ' Deletion goes through a shared procedure that is told both the key and the table
            ' name "Nivo".
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bSifra_Nivo))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "Nivo"))
        End With

    End Sub

    ''' <summary>
    ''' Rules are tested in a fixed order and only the first failure is reported. For example, with
    ''' an empty ImeNivo and Prioritet = -1, only the "Ime" text is used. Every rule checks for an
    ''' empty string or a value below zero, so zero passes.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim sPole As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim sIme As String = modPrv.resTek.GetStrRob("pole")
        Dim sVo As String = ""
        ' An undefined object fails at once with the literal text "Nedefiniran", before any field
        ' is looked at.
        If eSostojba = SostDataObj.Nedefiniran Then NasaGreska.Poraka = "Nedefiniran" : Return False
        If bImeNivo = "" Then
            sVo = modPrv.resTek.GetStrRob("Ime")
        ElseIf bSifra_Nivo = "" Then
            sVo = modPrv.resTek.GetStrRob("Sifra")
        ElseIf bPrioritet < 0 Then
            sVo = modPrv.resTek.GetStrRob("m-nivo")
        ElseIf bRok_Dosp < 0 Then
            sVo = modPrv.resTek.GetStrRob("m-rok")
        ElseIf bKasa < 0 Then
            sVo = modPrv.resTek.GetStrRob("mp-Kasa")
        ElseIf bUces < 0 Then
            sVo = modPrv.resTek.GetStrRob("mp-Uces")
        End If
        If sVo <> "" Then
            ' The message joins three resource strings: the "nevneseno" text, the "pole" text and
            ' the text for the failed field.
            NasaGreska.Poraka = sPole & sIme & sVo
            Return False
        End If
        Return True
    End Function
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            ' With DaliSifra False the key already held is kept, and only the other columns are
            ' copied in.
            If DaliSifra = True Then
                bSifra_Nivo = Convert.ToString(sqlRead("Sifra_Nivo")).Trim
            End If
            bImeNivo = Convert.ToString(sqlRead("ImeNivo")).Trim
            bPrioritet = Konv.ObjVoInt(sqlRead("Prioritet"))
            bRok_Dosp = Konv.ObjVoInt(sqlRead("Rok_dosp"))
            bKasa = Konv.ObjVoDec((sqlRead("Kasa")))
            bUces = Konv.ObjVoDec((sqlRead("Uces")))
            bKojaCena = Konv.ObjVoStr(sqlRead("KojaCena"))
        Catch E As Exception
            MsgBox(E.Message & E.Source & E.GetBaseException.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' The load uses the pSifra_Nivo argument rather than the stored key, together with the table
    ''' name "Nivo".
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByRef pSifra_Nivo As String)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pSifra_Nivo))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "Nivo"))
        End With
    End Sub

#Region "Properties"
    Public ReadOnly Property Sifra_Nivo() As String
        Get
            Return bSifra_Nivo
        End Get
    End Property
    Public Property ImeNivo() As String
        Get
            Return bImeNivo
        End Get
        Set(ByVal Value As String)
            ' The name is trimmed before the comparison. Setting " A " when the stored value is
            ' "A" counts as no change, and ObrabCepnat is not called.
            Dim smeni As String = Trim(Value)
            If smeni <> bImeNivo Then
                bImeNivo = smeni
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Prioritet() As Integer
        Get
            Return bPrioritet
        End Get
        Set(ByVal Value As Integer)
            If Value <> bPrioritet Then
                bPrioritet = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Rok_Dosp() As Integer
        Get
            Return bRok_Dosp
        End Get
        Set(ByVal Value As Integer)
            If Value <> bRok_Dosp Then
                bRok_Dosp = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Kasa() As Decimal
        Get
            Return bKasa
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bKasa Then
                bKasa = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Uces() As Decimal
        Get
            Return bUces
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bUces Then
                bUces = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property KojaCena() As String
        Get
            Return bKojaCena
        End Get
        Set(ByVal Value As String)
            ' Unlike ImeNivo, KojaCena is compared and stored exactly as given, without trimming.
            If Value <> bKojaCena Then
                bKojaCena = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

#End Region

End Class
