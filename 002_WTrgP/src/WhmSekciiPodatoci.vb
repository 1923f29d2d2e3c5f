''' <summary>
''' Two BazaOpstObj subclasses read and write section rows through stored procedures. BazaWhmSekcija
''' maps one row keyed by Sifra_Oe plus Solsalix_ID, and BazaWhmSekcii loads every row for one
''' Sifra_Oe into the StavkiSolsalix array. Both supply command text and parameters to the base
''' class through their Param overrides. Setting the key properties starts a self-load once the key
''' is complete. The public Podigni overloads load by a key passed in through private p fields,
''' leaving the current key untouched. The shared AzStavka writes one section row directly, choosing
''' delete, update or insert by comparing the old and new section IDs.
''' </summary>
Public Class BazaWhmSekcija
    Inherits BazaOpstObj
    Public Event SmenetBroj()
    ''' <summary>
    ''' Raised after DrugoReset, after DodatnoRaise and after each load through Podigni or
    ''' SebePodigni, so listeners can refresh from the current fields.
    ''' </summary>
    Public Event DodeliOdObj()
    Private bSifra_Oe As String
    Private bSolsalixID As String
    Private bSolsalixIme As String
    Private bSolsalixBarkod As String
    Private bSolsalixOpis As String
    ''' <summary>
    ''' The four coordinate ranges and the active flag are held as text and passed to the procedures
    ''' as strings.
    ''' </summary>
    Private XMax, XMin, YMax, YMin, ZMax, ZMin, WMax, WMin, bAktiven As String

    Public Sub New()
    End Sub

    Public Overrides Function InternoIme() As String
        Return "WhmSekcija"
    End Function

    ''' <summary>
    ''' Clears only the two key parts; DrugoReset clears the rest.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifra_Oe = ""
        bSolsalixID = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_Oe = Sifra
    End Sub

    ''' <summary>
    ''' Every non-key field becomes the empty string. ParamOpst later sends that as DBNull for
    ''' barcode, description and active, but as an empty string for the name and the coordinates.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bSolsalixIme = ""
        bSolsalixBarkod = ""
        bSolsalixOpis = ""
        bAktiven = ""
        XMax = ""
        XMin = ""
        YMax = ""
        YMin = ""
        ZMax = ""
        ZMin = ""
        WMax = ""
        WMin = ""
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' A new row is saved with SP_ZacuvajWhmSekcija and a change with sp_IzmeniWhmSekcija; both
    ''' take the same full parameter set from ParamOpst.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajWhmSekcija"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_IzmeniWhmSekcija"
            ParamOpst(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Clears the parameters first so a reused command never keeps stale ones. Empty barcode,
    ''' description and active values become DBNull, so those columns get NULL rather than an empty
    ''' string. The name and the eight coordinates are sent exactly as held, the coordinates read
    ''' through their public properties.
    ''' </summary>
    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", bSifra_Oe))
            .Parameters.Add(New SqlClient.SqlParameter("@Solsalix_ID", bSolsalixID))
            .Parameters.Add(New SqlClient.SqlParameter("@Solsalix_Ime", bSolsalixIme))
            .Parameters.Add(New SqlClient.SqlParameter("@Solsalix_BarKod", IIf(bSolsalixBarkod = "", DBNull.Value, bSolsalixBarkod)))
            .Parameters.Add(New SqlClient.SqlParameter("@Solsalix_Opis", IIf(bSolsalixOpis = "", DBNull.Value, bSolsalixOpis)))
            .Parameters.Add(New SqlClient.SqlParameter("@Solsalix_Aktiven", IIf(bAktiven = "", DBNull.Value, bAktiven)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sect_X_Max", X_Max))
            .Parameters.Add(New SqlClient.SqlParameter("@Sect_X_Min", X_Min))
            .Parameters.Add(New SqlClient.SqlParameter("@Sect_Y_Max", Y_Max))
            .Parameters.Add(New SqlClient.SqlParameter("@Sect_Y_Min", Y_Min))
            .Parameters.Add(New SqlClient.SqlParameter("@Sect_Z_Max", Z_Max))
            .Parameters.Add(New SqlClient.SqlParameter("@Sect_Z_Min", Z_Min))
            .Parameters.Add(New SqlClient.SqlParameter("@Sect_W_Max", W_Max))
            .Parameters.Add(New SqlClient.SqlParameter("@Sect_W_Min", W_Min))
        End With
    End Sub

    ''' <summary>
    ''' Delete needs only the two key parts, taken from the current fields.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiWhmSekcija"
            ParamKluc(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Returns False with a message in NasaGreska when the state is Nedefiniran or the section ID
    ''' is empty; the Sifra_Oe part is not checked here. Example: with Solsalix_ID empty, the
    ''' message is the resource text for nevneseno, then for pole, then the literal Sekcija.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim NevnesenoPole As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim StrZadolzitelnoPole As String = modPrv.resTek.GetStrRob("pole")
        Dim PorUslov As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        If bSolsalixID = "" Then PorUslov = "Sekcija"

        If PorUslov <> "" Then
            NasaGreska.Poraka = NevnesenoPole & StrZadolzitelnoPole & PorUslov
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Both key columns are read with Convert.ToString and the other columns through Konv.ObjVoStr.
    ''' An exception is shown in a message box and swallowed, so fields read before the failing
    ''' column keep their new values and later ones keep their old values.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            bSifra_Oe = Convert.ToString(sqlRead("Sifra_Oe"))
            bSolsalixID = Convert.ToString(sqlRead("Solsalix_ID"))
            bSolsalixBarkod = Konv.ObjVoStr(sqlRead("Solsalix_BarKod"))
            bSolsalixIme = Konv.ObjVoStr(sqlRead("Solsalix_Ime"))
            bSolsalixOpis = Konv.ObjVoStr(sqlRead("Solsalix_Opis"))
            XMin = Konv.ObjVoStr(sqlRead("Sect_X_Min"))
            XMax = Konv.ObjVoStr(sqlRead("Sect_X_Max"))
            YMin = Konv.ObjVoStr(sqlRead("Sect_Y_Min"))
            YMax = Konv.ObjVoStr(sqlRead("Sect_Y_Max"))
            ZMin = Konv.ObjVoStr(sqlRead("Sect_Z_Min"))
            ZMax = Konv.ObjVoStr(sqlRead("Sect_Z_Max"))
            WMin = Konv.ObjVoStr(sqlRead("Sect_W_Min"))
            WMax = Konv.ObjVoStr(sqlRead("Sect_W_Max"))
            bAktiven = Konv.ObjVoStr(sqlRead("Solsalix_Aktiven"))
        Catch ex As Exception
            MsgBox(ex.Message + ex.Source + ex.GetBaseException.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' With SebePodigni True the load uses the current key fields; with False it uses pSifra_Oe and
    ''' pSolsalixID, set by the public Podigni overload.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniWhmSekcija"
            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub

    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", bSifra_Oe))
            .Parameters.Add(New SqlClient.SqlParameter("@Solsalix_ID", bSolsalixID))
        End With
    End Sub

    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", pSifra_Oe))
            .Parameters.Add(New SqlClient.SqlParameter("@Solsalix_ID", pSolsalixID))
        End With
    End Sub

    ''' <summary>
    ''' A key is complete only when both parts are non-empty; the key setters use this to decide
    ''' whether to self-load.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSolsalixID = "" OrElse bSifra_Oe = "" Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Key for a load requested through the public Podigni overload, kept apart from bSifra_Oe and
    ''' bSolsalixID.
    ''' </summary>
    Private pSifra_Oe As String
    Private pSolsalixID As String

    Public Overloads Function Podigni(ByRef Sifra_OE As String, ByRef SolsalixID As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        ' The key goes into the p fields before the load, because ParamPodigni reads pSifra_Oe and
        ' pSolsalixID when its flag is False. The current key fields are not used for this load.
        pSolsalixID = SolsalixID
        pSifra_Oe = Sifra_OE

        Podigni = Podigni(False, OpcPostoi, NasaGreska)
        ' Raised whether or not the load succeeded.
        RaiseEvent DodeliOdObj()
    End Function

    ''' <summary>
    ''' Loads by the current key, accepting either outcome through PodigniOpcii.PostoiNepostoi. The
    ''' setters that call it ignore the result, so a failed load is not reported to them.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski

        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function


    Public Property Sifra_OE() As String
        Get
            Return bSifra_Oe
        End Get
        Set(ByVal Value As String)
            ' Once both key parts are non-empty, each change to either part reloads. Example:
            ' setting " 01 " stores "01", and if Solsalix_ID already holds "A" the row for 01 and
            ' A is loaded at once.
            bSifra_Oe = Value.Trim
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property Solsalix_ID() As String
        Get
            Return bSolsalixID
        End Get
        Set(ByVal Value As String)
            ' The section ID is trimmed and uppercased, so " a1 " is stored and looked up as "A1".
            bSolsalixID = Value.Trim.ToUpper
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property Solsalix_Ime() As String
        Get
            Return bSolsalixIme
        End Get
        Set(ByVal Value As String)
            bSolsalixIme = Value.Trim
            ' Each non-key setter calls ObrabCepnat(True) after storing the value, while the key
            ' setters call SebePodigni instead.
            ObrabCepnat(True)
        End Set
    End Property

    Public Property Solsalix_Barkod() As String
        Get
            Return bSolsalixBarkod
        End Get
        Set(ByVal Value As String)
            bSolsalixBarkod = Value.Trim
            ObrabCepnat(True)
        End Set
    End Property

    Public Property Solsalix_Akt() As String
        Get
            Return bAktiven
        End Get
        Set(ByVal Value As String)
            bAktiven = Value.Trim
            ObrabCepnat(True)
        End Set
    End Property

    Public Property Solsalix_Opis() As String
        Get
            Return bSolsalixOpis
        End Get
        Set(ByVal Value As String)
            bSolsalixOpis = Value.Trim
            ObrabCepnat(True)
        End Set
    End Property
    Public Property X_Max() As String
        Get
            Return XMax
        End Get
        Set(ByVal Value As String)
            ' Coordinate values are stored as given, without trimming, unlike the text fields
            ' above.
            XMax = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property X_Min() As String
        Get
            Return XMin
        End Get
        Set(ByVal Value As String)
            XMin = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property Y_Max() As String
        Get
            Return YMax
        End Get
        Set(ByVal Value As String)
            YMax = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property Y_Min() As String
        Get
            Return YMin
        End Get
        Set(ByVal Value As String)
            YMin = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property Z_Max() As String
        Get
            Return ZMax
        End Get
        Set(ByVal Value As String)
            ZMax = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property Z_Min() As String
        Get
            Return ZMin
        End Get
        Set(ByVal Value As String)
            ZMin = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property W_Max() As String
        Get
            Return WMax
        End Get
        Set(ByVal Value As String)
            WMax = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property W_Min() As String
        Get
            Return WMin
        End Get
        Set(ByVal Value As String)
            WMin = Value
            ObrabCepnat(True)
        End Set
    End Property

End Class

''' <summary>
''' Holds the list of sections for one Sifra_Oe. Its save, change and delete commands all use
''' SP_ZacuvajNisto with no parameters, and the Dodatno hooks return True without further work.
''' Single rows are written through AzStavka.
''' </summary>
Public Class BazaWhmSekcii
    Inherits BazaOpstObj

    Public Event DodeliOdObj()
    Private bSifra_OE As String
    Private bImeArt As String
    ''' <summary>
    ''' Filled by PodigniDodatno and trimmed to exactly the number of rows read; zero-length after
    ''' DrugoReset or a load that returns no rows.
    ''' </summary>
    Private bStavki() As Sekcii

    Public Sub New()
    End Sub

    Public Overrides Function InternoIme() As String
        Return "WhmSekcija"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra_OE = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_OE = Sifra
    End Sub

    Public Overrides Sub DrugoReset()
        ' A zero-length array, so StavkiSolsalix returns an empty list, not Nothing.
        ReDim bStavki(-1)
        RaiseEvent DodeliOdObj()
    End Sub


    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Lets callers trigger ObrabCepnat(True), since this class has no non-key setters that would
    ''' call it.
    ''' </summary>
    Public Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
        End With
    End Sub

    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()

        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
        End With
    End Sub

    ''' <summary>
    ''' Only Sifra_Oe is required; when it is empty, the message ends with the resource text for
    ''' meni-OE.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim NevnesenoPole As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim StrZadolzitelnoPole As String = modPrv.resTek.GetStrRob("pole")
        Dim PorUslov As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        If bSifra_OE = "" Then PorUslov = modPrv.resTek.GetStrRob("meni-OE")

        If PorUslov <> "" Then
            NasaGreska.Poraka = NevnesenoPole & StrZadolzitelnoPole & PorUslov
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Only the key column is read, and only when DaliSifra is True; the section rows are filled by
    ''' PodigniDodatno.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Dim JTek As Integer = -1

        Try
            If DaliSifra Then bSifra_OE = Convert.ToString(sqlRead("Sifra_Oe"))

        Catch ex As Exception
            MsgBox(ex.Message + ex.Source + ex.GetBaseException.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Runs its own reader on cnTek with bSifra_OE, so it queries by the current key field, not
    ''' pSifra_OE.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
        Dim sqlRead As SqlClient.SqlDataReader
        Dim MojCmd As New SqlClient.SqlCommand
        Dim JTek As Integer
        Dim BrojPom, BrojNov As Integer

        JTek = -1
        ' The array starts with 21 slots, indices 0 to 20, and grows by 100 whenever a row index
        ' passes the top. Example: with 25 rows, index 21 grows it to 0..120, and the final ReDim
        ' trims it to 0..24.
        BrojNov = 20
        ReDim bStavki(BrojNov)

        With MojCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniWhmSekciiZaOrged"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", bSifra_OE))
        End With

        sqlRead = MojCmd.ExecuteReader
        While sqlRead.Read()
            JTek = JTek + 1

            If JTek > BrojNov Then
                BrojNov = BrojNov + 100
                ReDim Preserve bStavki(BrojNov)
            End If
            BrojPom = JTek
            bStavki(BrojPom).SolsalixID = Konv.ObjVoStr(sqlRead("Solsalix_ID"))
            bStavki(BrojPom).SolsalixIme = Konv.ObjVoStr(sqlRead("Solsalix_Ime"))
            bStavki(BrojPom).SolsalixBarkod = Konv.ObjVoStr(sqlRead("Solsalix_Barkod"))
        End While
        ' Closing the reader frees the connection for the next command run on it.
        sqlRead.Close()
        ' With no rows JTek is still -1, and ReDim to -1 leaves a zero-length array, as DrugoReset
        ' does.
        ReDim Preserve bStavki(JTek)

    End Sub
    ''' <summary>
    ''' True loads by bSifra_OE, False by pSifra_OE from the public Podigni overload. The parameters
    ''' are cleared here because ParamKluc_OdParam only adds.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniWhmSekciiZaOrged"
            .Parameters.Clear()
            If SebePodigni Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", bSifra_OE))
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub

    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Return True
    End Function

    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Return True
    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Return True

    End Function

    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", bSifra_OE))
        End With
    End Sub

    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", pSifra_OE))
        End With
    End Sub

    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_OE = "" Then Return False

        Return True
    End Function

    Private pSifra_OE As String

    ''' <summary>
    ''' Stores the key in pSifra_OE so the load picks it up through ParamPodigni; unlike the
    ''' single-row class, no DodeliOdObj is raised here.
    ''' </summary>
    Public Overloads Function Podigni(ByRef Sifra_Oe As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pSifra_OE = Sifra_Oe
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
    End Function

    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
    End Function

    Public Property Sifra_Oe() As String
        Get
            Return bSifra_OE
        End Get
        Set(ByVal Value As String)
            ' A non-empty code, after trimming, reloads the list immediately through SebePodigni.
            bSifra_OE = Value.Trim
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property



    ''' <summary>
    ''' Returns the internal array itself, so element changes made through it change this object's
    ''' list.
    ''' </summary>
    Public ReadOnly Property StavkiSolsalix() As Sekcii()
        Get
            Return bStavki
        End Get
    End Property

    ''' <summary>
    ''' Writes one section of a unit straight to the database on the shared connection cn, without
    ''' loading an object. wStSolsalixId is the ID the row had before editing and wSolsalixID the new one.
    ''' If both are empty nothing runs and the result is still True. Any exception is shown and
    ''' gives False.
    ''' </summary>
    Public Shared Function AzStavka(ByVal wSifOe As String, ByVal wSolsalixID As String, ByVal wSolsalixIme As String, ByVal wSolsalixBarKod As String, ByVal wStSolsalixId As String) As Boolean
        ' Both IDs are trimmed so " A" and "A" compare equal. They are not uppercased here, unlike
        ' the Solsalix_ID setter, so case differences still count as a rename.
        wSolsalixID = wSolsalixID.Trim
        wStSolsalixId = wStSolsalixId.Trim
        Try
            Dim MiCmd As New SqlClient.SqlCommand
            Dim MiRead As SqlClient.SqlDataReader
            ' Set when the lookup by the new key returns a row; it chooses update over insert.
            Dim fPostoi As Boolean = False

            With MiCmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                ' Example: old A, new B deletes A, then inserts B or updates it if B already
                ' exists. Old A, new A skips the delete and updates A. Old A, new empty takes the
                ' ElseIf branch and only deletes A.
                If Not wSolsalixID = "" Then
                    'ImeArt izmenet, sleka brisi strata
                    If Not (wStSolsalixId = wSolsalixID) AndAlso Not (wStSolsalixId = "") Then
                        .CommandText = "sp_BrisiWhmSekcija"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", wSifOe))
                        .Parameters.Add(New SqlClient.SqlParameter("@Solsalix_ID", wStSolsalixId))
                        .ExecuteNonQuery()
                    End If

                    'vnesi nova / ista so izmeni
                    .CommandText = "sp_PodigniWhmSekcija"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", wSifOe))
                    .Parameters.Add(New SqlClient.SqlParameter("@Solsalix_ID", wSolsalixID))
                    ' The reader is closed before ExecuteNonQuery runs on the same command and
                    ' connection.
                    MiRead = .ExecuteReader
                    If MiRead.Read Then fPostoi = True
                    MiRead.Close()
                    If fPostoi Then
                        ' These procedures receive only the key, name and barcode; coordinates,
                        ' description and the active flag are not sent from here.
                        .CommandText = "sp_IzmeniWhmSekcijaSta"
                    Else
                        .CommandText = "sp_ZacuvajWhmSekcijaSta"
                    End If

                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", wSifOe))
                    .Parameters.Add(New SqlClient.SqlParameter("@Solsalix_ID", wSolsalixID))
                    .Parameters.Add(New SqlClient.SqlParameter("@Solsalix_Ime", wSolsalixIme))
                    .Parameters.Add(New SqlClient.SqlParameter("@Solsalix_BarKod", IIf(wSolsalixBarKod = "", DBNull.Value, wSolsalixBarKod)))
                    .ExecuteNonQuery()
                    'Meni prazen, brisi sto postoela stara
                ElseIf Not wStSolsalixId = "" Then
                    .CommandText = "sp_BrisiWhmSekcija"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", wSifOe))
                    .Parameters.Add(New SqlClient.SqlParameter("@Solsalix_ID", wStSolsalixId))
                    .ExecuteNonQuery()
                End If
            End With
        Catch ex As System.Exception
            ' An error in any step shows a message and returns False. Steps already executed, such
            ' as deleting the old ID, are not undone.
            MessageBox.Show(ex.Message)
            Return False
        End Try
        Return True
    End Function
End Class
