' Holds one location record, keyed by an organisational unit code and a location ID, and supplies
' the stored procedure names and parameters that the base class BazaOpstObj runs to load, insert,
' update and delete it. Setting either key property reloads the record through SebePodigni once
' both parts are non-empty. Setting any other property calls ObrabCepnat(True). The p-prefixed
' pair holds a key passed to the public Podigni overload, so a lookup can use a key other than the
' current one. DodeliOdObj is raised after DrugoReset and after each load so handlers can read the
' fields.
Imports System.Data.SqlClient

Public Class BazaWhmLokacija
    Inherits WTrgP.BazaOpstObj

    'D E L E G A T I
    Public Event DodeliOdObj()
    Public Event SmenetBroj()

    'P R I V A T N I   P R O M E N L I V I
    Private bSifra_Oe As String
    ''' <summary>
    ''' Every field is a string, coordinates and flags included, and an empty string stands for "not
    ''' set"; ParamOpst turns some of these empties into DBNull.
    ''' </summary>
    Private bLokacID As String
    Private bSolsalixID As String
    Private bLokacIme As String
    Private bLokacBarkod As String
    Private bLokacOpis As String

    Private bLokac_X As String
    Private bLokac_Y As String
    Private bLokac_Z As String
    Private bLokac_W As String
    Private bLokac_Aktiven As String
    Private bLokac_DaliPovekeArt As String
    Private bLokac_DaliPovekeLot As String
    Private bLokac_Pick As String

    ''' <summary>
    ''' Written only by the public Podigni overload and read only by ParamKluc_OdParam, so they
    ''' never change the key the object itself holds.
    ''' </summary>
    Private pSifra_Oe As String 'ovie se promenlivi se artiklot pomali nova vo odnos na
    Private pLokacID As String  'postoeckaot (delegatot dodeli odobj)
    'F U N K C I I   k o i   g i   p r e p i s u v a a t   n a s l e d e n i t e

    Public Overrides Function InternoIme() As String
        Return "WhmLokacija"
    End Function

    ''' <summary>
    ''' With both key parts empty, KompletenKluc returns False until both are set again, so no
    ''' automatic reload can fire in between.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifra_Oe = ""
        bLokacID = ""
    End Sub

    ''' <summary>
    ''' Stores the given code as the organisational unit part only; bLokacID keeps whatever it held.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_Oe = Sifra
    End Sub

    ''' <summary>
    ''' Clears every non-key field but leaves bSifra_Oe and bLokacID alone, so a reset record still
    ''' knows which key it belongs to.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bLokacIme = ""
        bLokacBarkod = ""
        bLokacOpis = ""
        bLokac_Aktiven = ""

        bLokac_X = ""
        bLokac_Y = ""
        bLokac_Z = ""
        bLokac_W = ""
        bSolsalixID = ""
        bLokac_DaliPovekeArt = ""
        bLokac_DaliPovekeLot = ""
        bLokac_Pick = ""

        'ova treba da e kako poslednoto, posteno za da gi zema odboj4no prvo promenlivite i
        'dodeli odobj tretira svi interfejs
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    '
    'PARAMETRI ZA IZVRSUVANJE NA STORED PROCEDURI
    '
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        ' Insert and update share ParamOpst, so both procedures get the same parameter list and
        ' differ only by name.
        With MojCmd
            .CommandText = "SP_ZacuvajWhmLokacija"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_IzmeniWhmLokacija"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Oe", bSifra_Oe))
            .Parameters.Add(New SqlParameter("@Lokac_ID", bLokacID))
            .Parameters.Add(New SqlParameter("@Lokac_Ime", bLokacIme))
            .Parameters.Add(New SqlParameter("@Lokac_BarKod", bLokacBarkod))
            ' Only description, active, the two DaliPoveke flags and pick go out as DBNull when
            ' empty. For example, bLokacOpis "" sends DBNull, while bLokac_X "" sends an empty
            ' string.
            .Parameters.Add(New SqlParameter("@Lokac_Opis", IIf(bLokacOpis = "", _
                DBNull.Value, bLokacOpis)))
            .Parameters.Add(New SqlParameter("@Lokac_Aktiven", IIf(bLokac_Aktiven = "", _
                DBNull.Value, bLokac_Aktiven)))
            .Parameters.Add(New SqlParameter("@Lokac_X", bLokac_X))
            .Parameters.Add(New SqlParameter("@Lokac_Y", bLokac_Y))
            .Parameters.Add(New SqlParameter("@Lokac_Z", bLokac_Z))
            .Parameters.Add(New SqlParameter("@Lokac_W", bLokac_W))
            .Parameters.Add(New SqlParameter("@Solsalix_ID", bSolsalixID))
            .Parameters.Add(New SqlParameter("@Lokac_DaliPovekeArt", IIf(bLokac_DaliPovekeArt = "", _
                DBNull.Value, bLokac_DaliPovekeArt)))
            .Parameters.Add(New SqlParameter("@Lokac_DaliPovekeLot", IIf(bLokac_DaliPovekeLot = "", _
                DBNull.Value, bLokac_DaliPovekeLot)))
            .Parameters.Add(New SqlParameter("@Lokac_Pick", IIf(bLokac_Pick = "", _
                DBNull.Value, bLokac_Pick)))
        End With
    End Sub

    ''' <summary>
    ''' Deleting needs only the two key parameters.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiWhmLokacija"
            ParamKluc(MojCmd)
        End With
    End Sub

    '
    'OBRABOTKA NA POVRATNI VREDNOSTI
    '

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Const nn As String = "nevneseno"
        Const pole As String = "pole"
        Dim Nedostaten As String
        Dim strNevneseno As String = resTek.GetStrRob(nn)
        Dim strPole As String = resTek.GetStrRob(pole)
        Nedostaten = ""

        ' The undefined-state check runs before any field check and returns a fixed message rather
        ' than a resource string.
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        ' Only the location ID is required here; an empty organisational unit code still passes
        ' VoRed.
        If bLokacID = "" Then Nedostaten = resTek.GetStrRob("m-sifart")

        ' The message joins the two resource texts with the missing field's label, with no
        ' separators added in code.
        If Nedostaten <> "" Then
            NasaGreska.Poraka = strNevneseno & strPole & Nedostaten
            Return False
        End If
        Return True
    End Function

    '
    'OBRABOTI POLINJA
    '
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        ' The key and Solsalix_ID go through Convert.ToString, which turns DBNull into "". DaliSifra
        ' is not used, so the key is always overwritten. On an error the message box swallows it:
        ' columns read before the failure keep their new values and later ones keep the old.
        Try
            bSifra_Oe = Convert.ToString(sqlRead("Sifra_Oe"))
            bLokacID = Convert.ToString(sqlRead("Lokac_ID"))
            bLokacIme = Konv.ObjVoStr(sqlRead("Lokac_Ime"))
            bLokacBarkod = Konv.ObjVoStr(sqlRead("Lokac_BarKod"))
            bLokacOpis = Konv.ObjVoStr(sqlRead("Lokac_Opis"))
            bLokac_X = Konv.ObjVoStr(sqlRead("Lokac_X"))
            bLokac_Y = Konv.ObjVoStr(sqlRead("Lokac_Y"))
            bLokac_Z = Konv.ObjVoStr(sqlRead("Lokac_Z"))
            bLokac_W = Konv.ObjVoStr(sqlRead("Lokac_W"))
            bSolsalixID = Convert.ToString(sqlRead("Solsalix_ID"))
            bLokac_Aktiven = Konv.ObjVoStr(sqlRead("Lokac_Aktiven"))
            bLokac_DaliPovekeArt = Konv.ObjVoStr(sqlRead("Lokac_daliPovekeArt"))
            bLokac_DaliPovekeLot = Konv.ObjVoStr(sqlRead("Lokac_daliPovekeLot"))
            bLokac_Pick = Konv.ObjVoStr(sqlRead("Lokac_Pick"))
        Catch expt As Exception
            MsgBox(expt.Message & expt.Source & expt.GetBaseException.ToString)
        End Try
    End Sub

    '
    'NATMOSFERA ZA PODIGANJE NA PODATOCI
    '
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniWhmLokacija"
            ' True binds the object's own key, as SebePodigni does; False binds the pair stored by
            ' the public Podigni overload.
            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub

    '
    'PARAMETRI NA KLUC I STRUKTURNI PODHMCINJA
    '
    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Oe", bSifra_Oe))
            .Parameters.Add(New SqlParameter("@Lokac_ID", bLokacID))
        End With
    End Sub

    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Oe", pSifra_Oe))
            .Parameters.Add(New SqlParameter("@Lokac_ID", pLokacID))
        End With
    End Sub

    ''' <summary>
    ''' GledajBroj is ignored. Both key parts must be non-empty. For example, Sifra_OE "01" with
    ''' Lokac_ID "" returns False, so the setter skips the reload.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bLokacID = "" OrElse _
           bSifra_Oe = "" Then
            Return False
        End If
        Return True
    End Function

    'delegatot DodeliOdObj (dva pati postoj) e ednoto sigurno mesto kako prominlivive
    'vo ovoj objekt da se izmenat sekvencijalno a ne algoritamski (od aspekt na toa
    'kako treba da se najdat
    Public Overloads Function Podigni(ByRef Sifra_OE As String, ByRef LokacID As String, _
                            ByVal OpcPostoi As PodigniOpcii, _
                            ByRef NasaGreska As Greski) As Boolean

        ' The pair must be stored before the inner Podigni call, because ParamPodigni(False) reads
        ' it from these fields; the ByRef arguments are never written back.
        pLokacID = LokacID
        pSifra_Oe = Sifra_OE
        Podigni = Podigni(False, OpcPostoi, NasaGreska)

        ' Raised whatever Podigni returned, so handlers also run after a failed or empty lookup.
        RaiseEvent DodeliOdObj()
    End Function

    Private Function SebePodigni() As Boolean
        Dim POKE As Greski

        ' The error details in POKE are thrown away, and the property setters ignore the return
        ' value, so a failed reload is silent to the caller.
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, POKE)

        RaiseEvent DodeliOdObj()
    End Function

    Public Property Sifra_OE() As String
        Get
            Return bSifra_Oe
        End Get
        Set(ByVal Value As String)
            ' Only trimmed, whereas Lokac_ID is also upper-cased; a lower-case unit code is stored
            ' and sent as typed.
            bSifra_Oe = Value.Trim
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property
    Public Property Solsalix_Id() As String
        Get
            Return bSolsalixID
        End Get
        Set(ByVal Value As String)
            ' Not part of the key, so it only calls ObrabCepnat and never triggers a reload, even
            ' though it is upper-cased like the key.
            bSolsalixID = Value.Trim.ToUpper
            ObrabCepnat(True)
        End Set
    End Property

    Public Property Lokac_ID() As String
        Get
            Return bLokacID
        End Get
        Set(ByVal Value As String)
            ' For example, " a1 " becomes "A1". If Sifra_OE is already set, the reload runs at
            ' once, and the row it reads replaces every field, including both key parts.
            bLokacID = Value.Trim.ToUpper
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property


    Public Property Lokac_Ime() As String
        Get
            Return bLokacIme
        End Get
        Set(ByVal Value As String)
            bLokacIme = Value.Trim
            ObrabCepnat(True)
        End Set
    End Property

    Public Property Lokac_Barkod() As String
        Get
            Return bLokacBarkod
        End Get
        Set(ByVal Value As String)
            ' The barcode is upper-cased, like the location ID, while name and description keep
            ' their case.
            bLokacBarkod = Value.Trim.ToUpper
            ObrabCepnat(True)
        End Set
    End Property

    Public Property Lokac_Akt() As String
        Get
            Return bLokac_Aktiven
        End Get
        Set(ByVal Value As String)
            bLokac_Aktiven = Value.Trim
            ObrabCepnat(True)
        End Set
    End Property

    Public Property Lokac_Opis() As String
        Get
            Return bLokacOpis
        End Get
        Set(ByVal Value As String)
            bLokacOpis = Value.Trim
            ObrabCepnat(True)
        End Set
    End Property

    Public Property Lokac_X() As String
        Get
            Return bLokac_X
        End Get
        Set(ByVal Value As String)
            ' The four coordinates are stored exactly as given, with no trimming, unlike the other
            ' text properties.
            bLokac_X = Value
            ObrabCepnat(True)
        End Set
    End Property

    Public Property Lokac_Y() As String
        Get
            Return bLokac_Y
        End Get
        Set(ByVal Value As String)
            bLokac_Y = Value
            ObrabCepnat(True)
        End Set
    End Property

    Public Property Lokac_Z() As String
        Get
            Return bLokac_Z
        End Get
        Set(ByVal Value As String)
            bLokac_Z = Value
            ObrabCepnat(True)
        End Set
    End Property

    Public Property Lokac_W() As String
        Get
            Return bLokac_W
        End Get
        Set(ByVal Value As String)
            bLokac_W = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property Lokac_DaliPovekeArt() As String
        Get
            Return bLokac_DaliPovekeArt
        End Get
        Set(ByVal Value As String)
            ' The two DaliPoveke flags and pick are trimmed strings, and an empty value is sent as
            ' DBNull by ParamOpst.
            bLokac_DaliPovekeArt = Value.Trim
            ObrabCepnat(True)
        End Set
    End Property
    Public Property Lokac_DaliPovekeLot() As String
        Get
            Return bLokac_DaliPovekeLot
        End Get
        Set(ByVal Value As String)
            bLokac_DaliPovekeLot = Value.Trim
            ObrabCepnat(True)
        End Set
    End Property
    Public Property Lokac_Pick() As String
        Get
            Return bLokac_Pick
        End Get
        Set(ByVal Value As String)
            bLokac_Pick = Value.Trim
            ObrabCepnat(True)
        End Set
    End Property
End Class
