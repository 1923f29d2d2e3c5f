''' <summary>
''' Keeps one project row in private fields and connects it to SQL Server stored procedures through
''' its BazaOpstObj overrides. Smesti fills the fields from a data reader, and VoRed checks the
''' required values. ParamNov, ParamIzm, ParamBrisi and ParamPodigni prepare the command for insert,
''' update, delete and load. Text setters trim their input, and every setter calls ObrabCepnat(True)
''' only when the stored value actually changes. The shared ImeDaj and Sifra_Kup_Daj load a project
''' by code on a fresh instance, and NaknadniObr copies the project number and name into a
''' BazaDivizii record when the MapDivizProekt parameter is "P".
''' </summary>
Public Class BazaProekt
    Inherits BazaOpstObj

    ''' <summary>
    ''' Raised at the end of DrugoReset and from DodatnoRaise; it carries no arguments, so handlers
    ''' read the current values through the properties.
    ''' </summary>
    Public Event DodeliOdObj()

    'Decl
    Private bBroj_Proekt As String
    Private bImeProekt As String
    Private bSifra_Kup As String
    Private bImeKontakt As String
    Private bSifra_Kup2 As String
    Private bOpisPredmet As String
    Private bZatvoreno As String
    Private bDatum_Otv As Date
    Private bDatum_Ocek_Zatv As Date
    Private bDatum_Zavrseno As Date
    ''' <summary>
    ''' bImeKup and bImeKup2 are filled only by Smesti and exposed read-only; ParamOpst never sends
    ''' them, so they travel from the database to the caller and not back.
    ''' </summary>
    Private bImeKup As String      'ova ne se brojki
    Private bImeKup2 As String     'ova ne se brojki

    Sub New()

        MyBase.New()

    End Sub

    Public Overrides Function InternoIme() As String
        Return "Proekt"
    End Function

    Protected Overrides Sub KlucReset()
        bBroj_Proekt = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bBroj_Proekt = Sifra
    End Sub

    Public Overrides Sub DrugoReset()
        bImeProekt = ""
        bSifra_Kup = ""
        bImeKontakt = ""
        ' The dates reset to today, since a Date field cannot be blank; a reset record therefore
        ' saves today's date unless a setter changes it.
        bDatum_Otv = Date.Today
        bDatum_Ocek_Zatv = Date.Today
        bOpisPredmet = ""
        bDatum_Zavrseno = Date.Today
        bZatvoreno = ""
        bSifra_Kup2 = ""

        bImeKup = ""
        bImeKup2 = ""

        ' Raised after every field is cleared, so handlers see the reset values.
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            ' Insert and update send the identical parameter list from ParamOpst; only the
            ' procedure name differs.
            .CommandText = "SP_ZacuvajProekt"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniProekt"
            ParamOpst(MojCmd)
        End With
    End Sub

    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            ' Cleared first so a command reused across calls does not keep parameters from an
            ' earlier operation.
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Proekt", bBroj_Proekt))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeProekt", bImeProekt))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", bSifra_Kup))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeKontakt", bImeKontakt))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Otv", bDatum_Otv))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Ocek_Zatv", bDatum_Ocek_Zatv))
            .Parameters.Add(New SqlClient.SqlParameter("@OpisPredmet", bOpisPredmet))

            .Parameters.Add(New SqlClient.SqlParameter("@Datum_ZAvrseno", bDatum_Zavrseno))
            .Parameters.Add(New SqlClient.SqlParameter("@Zatvoreno", bZatvoreno))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup2", bSifra_Kup2))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            ' Delete and load both go through generic procedures that take the key as @Sifra and
            ' the table name "Proekt" as @Tabela.
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bBroj_Proekt))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "Proekt"))
        End With
    End Sub

    ''' <summary>
    ''' Returns False with NasaGreska.Poraka set when the object has no defined state or a required
    ''' field is empty, otherwise True. The checks run in the order name, project number, customer
    ''' code, and only the first empty one is reported: with both name and number empty, the message
    ''' names only the name field. The message joins the "nevneseno" text, the "pole" text and the
    ''' field label with no separator added.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        'Iskace vo vistinsko tekst na:
        Dim wNevneseno As String = resTek.GetString("nevneseno")
        Dim wPoleD As String = resTek.GetString("pole")
        Dim wKojaD As String
        wKojaD = ""

        'Nedefiniran
        If eSostojba = SostDataObj.Nedefiniran Then
            'Ne mozeme smesti bez definirana sostojba
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        'Dali vneseni site potrebni podatoci
        If bImeProekt = "" Then
            wKojaD = resTek.GetString("m-imepro")
        ElseIf bBroj_Proekt = "" Then
            wKojaD = resTek.GetStrRob("m-brpro")
        ElseIf bSifra_Kup = "" Then
            wKojaD = resTek.GetStrRob("m-komint")
        End If


        If wKojaD <> "" Then
            NasaGreska.Poraka = wNevneseno & wPoleD & wKojaD
            Return False
        End If
Yes_VoRed:
        Return True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, _
                               ByVal DaliSifra As Boolean)
        Try
            ' When DaliSifra is False the current key is kept and only the other fields are taken
            ' from the row.
            If DaliSifra Then
                bBroj_Proekt = Konv.ObjVoStr(sqlRead!Broj_Proekt).Trim
            End If
            bImeProekt = Konv.ObjVoStr(sqlRead!ImeProekt).Trim
            bImeKontakt = Konv.ObjVoStr(sqlRead!ImeKontakt).Trim
            bSifra_Kup = Konv.ObjVoStr(sqlRead!Sifra_Kup).Trim
            bDatum_Otv = Konv.ObjVoDate(sqlRead!Datum_Otv)
            bDatum_Ocek_Zatv = Konv.ObjVoDate(sqlRead!Datum_Ocek_Zatv)
            bOpisPredmet = Konv.ObjVoStr(sqlRead!OpisPredmet).Trim
            bDatum_Zavrseno = Konv.ObjVoDate(sqlRead!Datum_Zavrseno)
            ' Zatvoreno is stored exactly as read, without Trim, unlike the other text columns.
            bZatvoreno = Konv.ObjVoStr(sqlRead!Zatvoreno)
            bSifra_Kup2 = Konv.ObjVoStr(sqlRead!Sifra_Kup2).Trim

            bImeKup = Konv.ObjVoStr(sqlRead!ImeKup).Trim
            bImeKup2 = Konv.ObjVoStr(sqlRead!ImeKup2).Trim

        Catch ex As Exception
            ' Errors are shown in a message box and not rethrown, so the caller continues with
            ' whichever fields were assigned before the failing column.
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pBroj_Proekt As String)
        ' pBroj_Proekt is passed by reference but only read; the key sent is the one given, not
        ' the object's current key.
        With MojCmd
            .CommandText = "SP_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pBroj_Proekt))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "Proekt"))
        End With
    End Sub

    '===============================================
    Public ReadOnly Property Broj_Proekt() As String
        Get
            ' Read-only: the key changes only through KlucReset, SmestiKluc, Smesti with DaliSifra
            ' True, or PostaviProektAkoVekeMoras.
            Broj_Proekt = bBroj_Proekt
        End Get
    End Property

    Public Property ImeProekt() As String
        Get
            ImeProekt = bImeProekt
        End Get
        Set(ByVal Value As String)
            Dim wValue As String
            ' Example: setting "  Alpha " stores "Alpha"; setting "Alpha" again compares equal
            ' after trimming and does not call ObrabCepnat.
            wValue = Trim(Value)
            If wValue <> bImeProekt Then
                bImeProekt = wValue
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_Kup() As String
        Get
            Sifra_Kup = bSifra_Kup
        End Get
        Set(ByVal Value As String)
            Dim wValue As String
            wValue = Trim(Value)
            If wValue <> bSifra_Kup Then
                bSifra_Kup = wValue
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property ImeKontakt() As String
        Get
            ImeKontakt = bImeKontakt
        End Get
        Set(ByVal Value As String)
            Dim wValue As String
            wValue = Trim(Value)
            If wValue <> bImeKontakt Then
                bImeKontakt = wValue
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property OpisPredmet() As String
        Get
            OpisPredmet = bOpisPredmet
        End Get
        Set(ByVal Value As String)
            Dim wValue As String
            wValue = Trim(Value)
            If wValue <> bOpisPredmet Then
                bOpisPredmet = wValue
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Zatvoreno() As String
        Get
            Zatvoreno = bZatvoreno
        End Get
        Set(ByVal Value As String)
            Dim wValue As String
            wValue = Trim(Value)
            If wValue <> bZatvoreno Then
                bZatvoreno = wValue
                ObrabCepnat(True)
            End If
        End Set
    End Property


    Public Property Datum_Otv() As Date
        Get
            Datum_Otv = bDatum_Otv
        End Get
        Set(ByVal Value As Date)
            ' Dates are compared as given, time part included, with no trimming step.
            If Value <> bDatum_Otv Then
                bDatum_Otv = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Datum_Zavrseno() As Date
        Get
            Datum_Zavrseno = bDatum_Zavrseno
        End Get
        Set(ByVal Value As Date)
            If Value <> bDatum_Zavrseno Then
                bDatum_Zavrseno = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Datum_Ocek_zatv() As Date
        Get
            Datum_Ocek_zatv = bDatum_Ocek_Zatv
        End Get
        Set(ByVal Value As Date)
            If Value <> bDatum_Ocek_Zatv Then
                bDatum_Ocek_Zatv = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property


    Public Property Sifra_Kup2() As String
        Get
            Sifra_Kup2 = bSifra_Kup2
        End Get
        Set(ByVal Value As String)
            Dim wValue As String
            wValue = Trim(Value)
            If wValue <> bSifra_Kup2 Then
                bSifra_Kup2 = wValue
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public ReadOnly Property ImeKup() As String
        Get
            ImeKup = bImeKup
        End Get
    End Property

    Public ReadOnly Property ImeKup2() As String
        Get
            ImeKup2 = bImeKup2
        End Get
    End Property
    '=============================================
    Public Shared Function ImeDaj(ByVal wSifProekt As String) As String
        Dim NevnesGreska As Greski
        ' Uses a fresh instance, so no caller's object is touched. It returns the trimmed name
        ' when Podigni succeeds with PodigniOpcii.Postoecki and an empty string otherwise, so ""
        ' also covers a project that could not be loaded.
        Dim wProekt As New BazaProekt

        If wProekt.Podigni(wSifProekt, PodigniOpcii.Postoecki, NevnesGreska) Then
            ImeDaj = wProekt.ImeProekt.Trim
        Else
            ImeDaj = ""
        End If
    End Function

    Public Shared Function Sifra_Kup_Daj(ByVal wSifProekt As String) As String
        Dim NevnesGreska As Greski
        ' Same pattern as ImeDaj; the customer code comes back as Smesti stored it, already
        ' trimmed.
        Dim wProekt As New BazaProekt

        If wProekt.Podigni(wSifProekt, PodigniOpcii.Postoecki, NevnesGreska) Then
            Sifra_Kup_Daj = wProekt.Sifra_Kup
        Else
            Sifra_Kup_Daj = ""
        End If
    End Function

    Public Overrides Sub NaknadniObr(ByVal BeseSostojba As SostDataObj)
        Dim NevnesGreska As Greski
        Dim wDivizija As BazaDivizii

        ' Runs only when TekParam.MapDivizProekt equals "P"; any other value, including empty,
        ' returns at once.
        If TekParam.MapDivizProekt <> "P" Then
            Return
        End If

        wDivizija = New BazaDivizii

        ' The division is loaded with the project number as its key using
        ' PodigniOpcii.PostoiNepostoi; when Podigni returns False nothing is written.
        If wDivizija.Podigni(Broj_Proekt, PodigniOpcii.PostoiNepostoi, NevnesGreska) Then
            'Shi je postoeche ili novododadeno

            If wDivizija.SostObj = SostDataObj.Nedefiniran Then
                'Zatoa sto be i vo file sporedi i vo srv beshe nepostoechki
                wDivizija.PostaviSostojbaKogaVekeMoras(SostDataObj.DefiniranNov)
                ' The division number is the project number converted to an integer by
                ' Konv.TxtVoInt.
                wDivizija.PostaviDivizijaAkoVekeMoras(Konv.TxtVoInt(bBroj_Proekt))

            End If
            ' The name is copied on every run, so whenever this runs the division takes the
            ' project's current name.
            wDivizija.Ime = ImeProekt
            wDivizija.Zacuvaj(NevnesGreska)
        End If
    End Sub

    Public Sub PostaviProektAkoVekeMoras(ByVal wBrProekt As String)
        ' Sets the key directly, with no change check and no ObrabCepnat call, unlike the public
        ' setters.
        bBroj_Proekt = wBrProekt
    End Sub

End Class
