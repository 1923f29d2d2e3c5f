''' <summary>
''' Represents one record keyed by four values (Sifra_OE, Sifra_Kup, DatumVreme, Aktivnost), plus an
''' object code and barcode text, mapped to stored procedures through BazaOpstObj overrides. Load,
''' save and delete commands send the current key through ParamKluc. The explicit Podigni overload
''' stores its arguments in the p-fields, which ParamKluc_OdParam sends instead. Setting any key
''' part reloads the record through SebePodigni once the three string key parts are non-empty, while
''' the two data properties only mark the object changed.
''' </summary>
Public Class BazaAkcija
    Inherits BazaOpstObj
    'Persistent

    Public Event DodeliOdObj()
    Public Event SmenetBroj()

    Private bSifOE As String
    Private bSifKup As String
    Private bDatum As DateTime
    Private bAktivnost As String
    Private bSifra_Obj As String
    Private bSoBarKod As String

    ''' <summary>
    ''' Key values passed to the explicit Podigni overload; only ParamKluc_OdParam reads them, so
    ''' the b-fields change only when Smesti copies a found row.
    ''' </summary>
    Private pSifOE As String
    Private pSifKup As String
    Private pDatum As DateTime
    Private pAktivnost As String

    Public Overrides Function InternoIme() As String
        Return "Akcija"
    End Function

    ''' <summary>
    ''' Clears the key and both data fields; the date becomes the current moment rather than an
    ''' empty value.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifOE = ""
        bSifKup = ""
        bDatum = Date.Now
        bAktivnost = ""
        bSifra_Obj = ""
        bSoBarKod = ""
    End Sub
    ''' <summary>
    ''' A single code fills only the first key part.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifOE = Sifra
    End Sub
    ''' <summary>
    ''' Only raises DodeliOdObj; field defaults are set in KlucReset.
    ''' </summary>
    Public Overrides Sub DrugoReset() 'dodatni delovi od Reset
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajDnevAkt"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_IzmeniAkcija"
            ParamOpst(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' An empty object code is sent as DBNull, and the barcode text is sent as held.
    ''' </summary>
    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            ParamKluc(MojCmd)
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", IIf(bSifra_Obj = "", DBNull.Value, bSifra_Obj)))
            .Parameters.Add(New SqlClient.SqlParameter("@SoBarKod", bSoBarKod))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiAkcija"
            .Parameters.Clear()
            ParamKluc(MojCmd)

        End With
    End Sub
    ''' <summary>
    ''' Only the Nedefiniran state is rejected.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim sPorNein, sPole, sPoraka As String

        sPorNein = resTek.GetStrRob("nevneseno")
        sPole = resTek.GetStrRob("pole")
        sPoraka = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        'validacii pred insert/update

        If sPoraka <> "" Then
            NasaGreska.Poraka = sPorNein & sPole & sPoraka
            Return False
        End If

        Return True

    End Function
    ''' <summary>
    ''' Every field, key parts included, is copied only when DaliSifra is True; with False nothing
    ''' changes. An exception is shown in a message box, and the fields already assigned keep their
    ''' new values.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                bSifOE = Convert.ToString(sqlRead.Item("Sifra_OE"))
                bSifKup = Convert.ToString(sqlRead.Item("Sifra_Kup"))
                bDatum = Convert.ToDateTime(sqlRead.Item("DatumVreme"))
                bAktivnost = Convert.ToString(sqlRead.Item("Aktivnost"))
                bSifra_Obj = Konv.ObjVoStr(sqlRead.Item("Sifra_Obj"))
                bSoBarKod = Konv.ObjVoStr(sqlRead.Item("SoBarKod"))
            End If
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' True loads by the current b-field key; False loads by the p-fields set in the explicit
    ''' Podigni overload.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniAkcija"
            .Parameters.Clear()
            If (SebePodigni) Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With

    End Sub
    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            ' Convert.ToInt16 throws on empty or non-numeric text and on values outside
            ' -32768..32767, such as "40000".
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(bSifOE)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", bSifKup))
            .Parameters.Add(New SqlClient.SqlParameter("@DatumVreme", bDatum))
            .Parameters.Add(New SqlClient.SqlParameter("@Aktivnost", bAktivnost))
        End With
    End Sub
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(pSifOE)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", pSifKup))
            .Parameters.Add(New SqlClient.SqlParameter("@DatumVreme", pDatum))
            .Parameters.Add(New SqlClient.SqlParameter("@Aktivnost", pAktivnost))
        End With
    End Sub

    ''' <summary>
    ''' GledajBroj is not used, and the date is not checked because a DateTime always holds a value.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifOE = "" OrElse bSifKup = "" OrElse bAktivnost = "" Then
            Return False
        Else
            Return True
        End If
    End Function

    'Posebni podigni, zatrzuvanje na kluc vo sebe so eksplicitno
    Public Overloads Function Podigni(ByVal Sifra_OE As String, ByVal Sifra_Kup As String, ByVal Datum As DateTime, ByVal Akt As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        ' The base Podigni is called with False so that ParamPodigni takes these values instead of
        ' the current key.
        pSifOE = Sifra_OE
        pSifKup = Sifra_Kup
        pDatum = Datum
        pAktivnost = Akt
        Return MyBase.Podigni(False, OpcPostoi, NasaGreska)
    End Function

#Region " Svojstva "

    ''' <summary>
    ''' Loads by the current key; the callers, all property setters, ignore the result and the error
    ''' details.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski
        Return Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
    End Function

    Public Property Sifra_OE() As String
        Get
            Return bSifOE
        End Get
        Set(ByVal value As String)
            ' Only this key part is trimmed.
            bSifOE = value.Trim
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Each setter loads as soon as the key is complete. After KlucReset, setting Sifra_OE, then
    ''' Sifra_Kup, then Aktivnost loads once, at Aktivnost; setting DatumVreme afterwards loads
    ''' again.
    ''' </summary>
    Public Property DatumVreme() As DateTime
        Get
            Return bDatum
        End Get
        Set(ByVal value As DateTime)
            bDatum = value
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property
    Public Property Sifra_Kup() As String
        Get
            Return bSifKup
        End Get
        Set(ByVal value As String)
            bSifKup = value
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property
    Public Property Aktivnost() As String
        Get
            Return bAktivnost
        End Get
        Set(ByVal value As String)
            bAktivnost = value
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property
    Public Property Sifra_Obj() As String
        Get
            Return bSifra_Obj
        End Get
        Set(ByVal value As String)
            ' Any assignment marks the object changed, even one with an equal value.
            bSifra_Obj = value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property SoBarKod() As String
        Get
            Return bSoBarKod
        End Get
        Set(ByVal value As String)
            bSoBarKod = value
            ObrabCepnat(True)
        End Set
    End Property

#End Region

End Class
