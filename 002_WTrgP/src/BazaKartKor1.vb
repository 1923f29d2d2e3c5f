' Maps one card-customer record, keyed by Sifra_OE and Sifra_Kor, between its private b-fields and
' the stored procedures for loading, inserting, updating and deleting it. The base class picks the
' operation and calls the Param* overrides to fill a SqlCommand, and after a load Smesti copies
' the reader row back into the fields. Setting either key property reloads the record once both
' keys are filled. Setting any other property marks the object as changed through ObrabCepnat.
' VoRed checks the required fields before a save.
Option Explicit On 
Public Class BazaKartKor1
    Inherits BazaOpstObj
	''' <summary>
	''' Raised after every load started here, whether or not a row was found, so listeners can copy
	''' the new field values.
	''' </summary>
	Public Event DodeliOdObj()

#Region "ovde im dodeluvam imiznja i detektiram nivni promeni i pravam inace se koristat"
#Region "klucevi"
    Private bSifra_OE As String
    Private bSifra_Kor As String
#End Region
#Region "dr polinja"
    Private bImeKor As String
    Private bImeKor2 As String
    Private bImeKor3 As String
    Private bSifra_Kup As String
    Private bAdresa As String
    Private bPosta As String
    Private bSMesto As String
    Private bTelefon As String
    Private bLK As String
    Private bMatBr2 As String
    Private bMatBr3 As String
    Private bAktiven As String
    Private bNovLimit As Decimal
    Private bSifra_TipKartKor As String
    Private bPoc_Popust As Decimal
#End Region
    ''' <summary>
    ''' Key values used only by the public Podigni overload. They hold the key of the record to
    ''' fetch, so the current b-keys stay as they are until the loaded row overwrites them.
    ''' </summary>
    Private pSifra_OE As String
    Private pSifra_Kor As String
#End Region

    Public Overrides Function InternoIme() As String
        Return "KartKor"
    End Function

#Region "Reset"
    Protected Overrides Sub KlucReset()
        bSifra_OE = ""
        bSifra_Kor = ""
    End Sub

    ''' <summary>
    ''' Only the organisational-unit part of the key is stored. Sifra_Kor keeps whatever value it
    ''' had.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_OE = Sifra
    End Sub

    ''' <summary>
    ''' Aktiven defaults to "D" rather than empty, so a freshly reset record counts as active. The
    ''' numeric fields go back to 0.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bImeKor = ""
        bImeKor2 = ""
        bImeKor3 = ""
        bSifra_Kup = ""
        bAdresa = ""
        bPosta = ""
        bSMesto = ""
        bTelefon = ""
        bLK = ""
        bMatBr2 = ""
        bMatBr3 = ""
        bAktiven = "D"
        bNovLimit = 0
        bSifra_TipKartKor = ""
        bPoc_Popust = 0

    End Sub
#End Region

    Protected Overrides Sub DodatnoRaise()
    End Sub

#Region "za podignuvanje/zacuvuvanje/brisenje"
    ''' <summary>
    ''' Convert.ToInt16 requires bSifra_OE to be a numeric string within Int16 range. For example,
    ''' "7" becomes 7, while "" or "40000" throws before the command runs.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_oe", Convert.ToInt16(bSifra_OE)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kor", bSifra_Kor))
        End With
    End Sub

    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_oe", Convert.ToInt16(pSifra_OE)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kor", pSifra_Kor))
        End With
    End Sub

    ''' <summary>
    ''' SebePodigni chooses the key source. True binds the current b-keys, for a reload after a key
    ''' property changes. False binds the p-keys stored by the public Podigni overload.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniKartKor"
            .Parameters.Clear()

            If SebePodigni = True Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Insert and update send the same parameter set and differ only in the procedure name.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajKartKor"
            ParamOpst(MojCmd, True)
        End With
    End Sub

    ''' <summary>
    ''' Parameters are cleared first so that a command object reused from an earlier operation
    ''' carries no stale values.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand, ByVal DaliDokrId As Boolean)
        With MojCmd
            .Parameters.Clear()

            ParamKluc(MojCmd)
            .Parameters.Add(New SqlClient.SqlParameter("@ImeKor", bImeKor))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeKor2", bImeKor2))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeKor3", bImeKor3))
            .Parameters.Add(New SqlClient.SqlParameter("@Adresa", bAdresa))
            .Parameters.Add(New SqlClient.SqlParameter("@Posta", bPosta))
            .Parameters.Add(New SqlClient.SqlParameter("@SMesto", bSMesto))
            .Parameters.Add(New SqlClient.SqlParameter("@LK", bLK))
            .Parameters.Add(New SqlClient.SqlParameter("@MaticenBr2", bMatBr2))
            .Parameters.Add(New SqlClient.SqlParameter("@MaticenBr3", bMatBr3))
            .Parameters.Add(New SqlClient.SqlParameter("@Aktiven", bAktiven))
            .Parameters.Add(New SqlClient.SqlParameter("@Telefon", bTelefon))
            .Parameters.Add(New SqlClient.SqlParameter("@Nov_Limit", bNovLimit))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", bSifra_Kup))
            ' An empty type code is sent as DBNull rather than "", so the column is stored as NULL
            ' when no card type is chosen.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TipKartKor", IIf(bSifra_TipKartKor = "", DBNull.Value, bSifra_TipKartKor)))
            .Parameters.Add(New SqlClient.SqlParameter("@Poc_Popust", bPoc_Popust))

        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniKartKor"
            ParamOpst(MojCmd, False)
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiKartKor"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(bSifra_OE)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kor", bSifra_Kor))
        End With
    End Sub
#End Region

#Region "za Vo Red Provera"
    ''' <summary>
    ''' Required fields are checked in a fixed order, and only the first missing one is reported.
    ''' The message joins the "nevneseno" and "pole" resource texts with the field's own resource
    ''' text.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim loKey As Boolean = False
        Dim lcNevneseno As String = resTek.GetStrRob("nevneseno")
        Dim lcPole As String = resTek.GetStrRob("pole")
        Dim lcPoraka As String = ""

        ' An object in the Nedefiniran state is refused before any field check, with the literal
        ' message "Nedefiniran".
        If eSostojba = SostDataObj.Nedefiniran Then NasaGreska.Poraka = "Nedefiniran" : Return False

        'Kontrola za Nepraznost
        If bImeKor = "" Then
            lcPoraka = resTek.GetStrRob("Ime")
            loKey = True
        ElseIf bSifra_Kup = "" Then
            lcPoraka = resTek.GetStrRob("m-kupuvac")
            loKey = True
        ElseIf bSifra_TipKartKor = "" AndAlso TekParam.DozvTipKupKart = "N" Then
            lcPoraka = resTek.GetStrRob("m-tipkor")
            loKey = True
        End If

        If loKey OrElse lcPoraka <> "" Then
            NasaGreska.Poraka = lcNevneseno + lcPole + lcPoraka
            Return False
        End If

        Return True
    End Function
#End Region

#Region "za smestuvanje vrednosti"
    ''' <summary>
    ''' DaliSifra decides whether the key columns overwrite bSifra_OE and bSifra_Kor. With False,
    ''' the row's other fields are merged under the key already held.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        With sqlRead
            Try
                If DaliSifra = True Then
                    ' Convert.ToString turns a DBNull column into "", so Trim does not fail on a
                    ' NULL key.
                    bSifra_OE = Convert.ToString(.Item("sifra_oe")).Trim
                    bSifra_Kor = Convert.ToString(.Item("sifra_kor")).Trim
                End If

                bImeKor = Convert.ToString(.Item("ImeKor")).Trim
                bImeKor2 = Convert.ToString(.Item("ImeKor2")).Trim
                bImeKor3 = Convert.ToString(.Item("ImeKor3")).Trim
                bSifra_Kup = Convert.ToString(.Item("Sifra_Kup")).Trim
                bAdresa = Konv.ObjVoStr(.Item("adresa")).Trim
                bPosta = Konv.ObjVoStr(.Item("posta")).Trim
                bSMesto = Konv.ObjVoStr(.Item("smesto")).Trim
                bTelefon = Konv.ObjVoStr(.Item("telefon")).Trim
                bLK = Konv.ObjVoStr(.Item("lk")).Trim
                bMatBr2 = Konv.ObjVoStr(.Item("MaticenBr2")).Trim
                bMatBr3 = Konv.ObjVoStr(.Item("MaticenBr3")).Trim
                bAktiven = Konv.ObjVoStr(.Item("aktiven")).Trim
                ' The limit is read from the column "Novi_Limi", while saves send it as the
                ' @Nov_Limit parameter.
                bNovLimit = Konv.ObjVoDec(.Item("Novi_Limi"))
                ' Unlike the other text columns, the type code is not trimmed, so trailing spaces
                ' from the database stay in the field.
                bSifra_TipKartKor = Konv.ObjVoStr(.Item("Sifra_TipKartKor"))
                bPoc_Popust = Konv.ObjVoDec(.Item("Poc_Popust"))

            Catch ex As Exception
                MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
            End Try
        End With
    End Sub
#End Region

#Region "Podigni/PostojatIA"
    ''' <summary>
    ''' GledajBroj = False checks only Sifra_OE, which is enough for operations that need just the
    ''' unit. True also requires Sifra_Kor.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_OE = "" Then Return False
        If GledajBroj AndAlso bSifra_Kor = "" Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Loads the record named by the arguments without touching the current keys first. The keys
    ''' are parked in the p-fields, and the False flag makes ParamPodigni bind them. DodeliOdObj is
    ''' raised afterwards even when the load fails.
    ''' </summary>
    Public Overloads Function Podigni(ByVal Sifra_oe As String, ByVal Sifra_Kor As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        Dim loOdg As Boolean

        pSifra_OE = Sifra_oe
        pSifra_Kor = Sifra_Kor
        loOdg = Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()

        Return loOdg
    End Function

    ''' <summary>
    ''' Used by the key setters. The PostoiNepostoi option is passed, and the error object is a
    ''' fresh local whose contents are discarded, so callers see only the Boolean result.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski
        Dim loOdg As Boolean = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
        Return loOdg
    End Function
#End Region

#Region "Properties"
    Public Property Sifra_OE() As String
        Get
            Return bSifra_OE
        End Get
        Set(ByVal Value As String)
            ' The value is trimmed before comparison, so assigning " 5 " when the key is already
            ' "5" does nothing and triggers no reload.
            Dim lcVrednost As String = Trim(Value)
            If lcVrednost <> bSifra_OE Then
                bSifra_OE = lcVrednost
                ' A reload happens only once both keys are non-empty. For example, with Sifra_Kor
                ' already "12", setting Sifra_OE to "5" loads record (5, "12"), and the loaded row
                ' then overwrites the other fields.
                If KompletenKluc(True) Then SebePodigni()
            End If
        End Set
    End Property

    Public Property Sifra_Kor() As String
        Get
            Return bSifra_Kor
        End Get
        Set(ByVal Value As String)
            Dim lcVrednost As String = Trim(Value)
            If lcVrednost <> bSifra_Kor Then
                bSifra_Kor = lcVrednost
                ' The same rule applies from the other side: changing Sifra_Kor reloads only if
                ' Sifra_OE is already set.
                If KompletenKluc(True) Then SebePodigni()
            End If
        End Set
    End Property

    Public Property ImeKor() As String
        Get
            Return bImeKor
        End Get
        Set(ByVal Value As String)
            Dim lcVrednost As String = Trim(Value)
            If lcVrednost <> bImeKor Then
                bImeKor = lcVrednost
                ' ObrabCepnat(True) is called only when the trimmed value actually differs, so
                ' assigning an equal value does not mark the object as changed.
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property ImeKor2() As String
        Get
            Return bImeKor2
        End Get
        Set(ByVal Value As String)
            Dim lcVrednost As String = Trim(Value)
            If lcVrednost <> bImeKor2 Then
                bImeKor2 = lcVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property ImeKor3() As String
        Get
            Return bImeKor3
        End Get
        Set(ByVal Value As String)
            Dim lcVrednost As String = Trim(Value)
            If lcVrednost <> bImeKor3 Then
                bImeKor3 = lcVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Adresa() As String
        Get
            Return bAdresa
        End Get
        Set(ByVal Value As String)
            ' This is the one text setter that does not trim. A value differing only in
            ' surrounding spaces counts as a change and is stored as given.
            If Value <> bAdresa Then
                bAdresa = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Posta() As String
        Get
            Return bPosta
        End Get
        Set(ByVal Value As String)
            Dim lcVrednost As String = Trim(Value)
            If lcVrednost <> bPosta Then
                bPosta = lcVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property SMesto() As String
        Get
            Return bSMesto
        End Get
        Set(ByVal Value As String)
            Dim lcVrednost As String = Trim(Value)
            If lcVrednost <> bSMesto Then
                bSMesto = lcVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Telefon() As String
        Get
            Return bTelefon
        End Get
        Set(ByVal Value As String)
            Dim lcVrednost As String = Trim(Value)
            If lcVrednost <> bTelefon Then
                bTelefon = lcVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property LK() As String
        Get
            Return bLK
        End Get
        Set(ByVal Value As String)
            Dim lcVrednost As String = Trim(Value)
            If lcVrednost <> bLK Then
                bLK = lcVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property MaticenBr2() As String
        Get
            Return bMatBr2
        End Get
        Set(ByVal Value As String)
            Dim lcVrednost As String = Trim(Value)
            If lcVrednost <> bMatBr2 Then
                bMatBr2 = lcVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property MaticenBr3() As String
        Get
            Return bMatBr3
        End Get
        Set(ByVal Value As String)
            Dim lcVrednost As String = Trim(Value)
            If lcVrednost <> bMatBr3 Then
                bMatBr3 = lcVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Aktiven() As String
        Get
            Return bAktiven
        End Get
        Set(ByVal Value As String)
            Dim lcVrednost As String = Trim(Value)
            If lcVrednost <> bAktiven Then
                ' Any trimmed string is accepted here, and no check limits it to the "D" default
                ' set by DrugoReset.
                bAktiven = lcVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Nov_limit() As Decimal
        Get
            ' The getter returns the value by assigning to the property name rather than using
            ' Return. The effect is the same.
            Nov_limit = bNovLimit
        End Get
        Set(ByVal Value As Decimal)
            If bNovLimit <> Value Then
                bNovLimit = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_Kup() As String
        Get
            Return bSifra_Kup
        End Get
        Set(ByVal Value As String)
            Dim lcVrednost As String = Trim(Value)
            If lcVrednost <> bSifra_Kup Then
                bSifra_Kup = lcVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_TipKartKor() As String
        Get
            Return bSifra_TipKartKor
        End Get
        Set(ByVal Value As String)
            Dim lcVrednost As String = Trim(Value)
            If lcVrednost <> bSifra_TipKartKor Then
                bSifra_TipKartKor = lcVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Poc_Popust() As Decimal
        Get
            Return bPoc_Popust
        End Get
        Set(ByVal Value As Decimal)
            ' Decimal comparison is numeric, so 5 and 5.00 count as equal and do not mark a
            ' change.
            If bPoc_Popust <> Value Then
                bPoc_Popust = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

#End Region
End Class
