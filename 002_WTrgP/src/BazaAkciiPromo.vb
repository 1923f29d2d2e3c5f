''' <summary>
''' Holds one promotional action in memory: a header (description, active flag, start and end dates,
''' group and division codes, a read-only name), an array of article items, and a planned and
''' delivered package quantity. It maps all of this to stored procedures through the overrides that
''' BazaOpstObj calls. ParamNov and ParamIzm prepare the header command. DodatnoNov writes the items
''' and planned quantity, while DodatnoIzm deletes the items and writes them again. On load, Smesti
''' fills the header, PodigniDodatno reads the items into bAkciiSta, and PodigniAkcKol reads the
''' quantities. Setters that change a value call ObrabCepnat(True).
''' </summary>
Public Class BazaAkciiPromo
    Inherits BazaOpstObj
    'Persistent

    Public Event DodeliOdObj()

    Private bOznAkcija As String
    Private bOpisAkcija As String
    Private bAktivna As String
    ''' <summary>
    ''' Item array; the empty state is ReDim (-1), a zero-length array whose UBound is -1, so For
    ''' loops over it run zero times.
    ''' </summary>
    Private bAkciiSta() As AkciiPromoStavki
    ''' <summary>
    ''' Key used by DrugPodigni and the key-less ParamPodigni/PodigniDodatno overloads, held apart
    ''' from bOznAkcija.
    ''' </summary>
    Private pOznAkcija As String
    Private bDatumPoc As Date
    Private bDatumKraj As Date
    Private bGrPat As String
    Private bSifra_Podelba As String
    Private bSifra_1K As String
    ''' <summary>
    ''' Filled from the Ime_1k column in Smesti and cleared by PrazniTugiSifri; no setter writes it.
    ''' </summary>
    Private tIme_1K As String
    ''' <summary>
    ''' Planned package quantity; DodatnoNov saves it only when the first item has a package code
    ''' and the value is zero or more.
    ''' </summary>
    Private bKolAkcPak As Decimal
    ''' <summary>
    ''' Delivered quantity; it is only read from the database in PodigniAkcKol and is never sent
    ''' back.
    ''' </summary>
    Private bKolAkcIspor As Decimal
    ''' <summary>
    ''' When True, DodatnoBrisi also deletes the planned-quantity row; DrugoReset sets it False and
    ''' its setter does not mark the object changed.
    ''' </summary>
    Private bMozeIzmAkcPak As Boolean

    Public Overrides Function InternoIme() As String
        Return "AkciiPromo"
    End Function

    Protected Overrides Sub KlucReset()
        bOznAkcija = ""
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        ' Trimmed so that " A1 " and "A1" address the same action.
        bOznAkcija = Sifra.Trim
    End Sub
    Private Sub PrazniTugiSifri()
        tIme_1K = ""
    End Sub

    ''' <summary>
    ''' Defaults for a fresh action: active flag "D", both dates today, zero quantities, no items;
    ''' then DodeliOdObj is raised so its handlers see the reset values.
    ''' </summary>
    Public Overrides Sub DrugoReset() 'dodatni delovi od Reset
        bOpisAkcija = ""
        bAktivna = "D"
        bDatumPoc = Date.Today
        bDatumKraj = Date.Today
        bGrPat = ""
        bSifra_Podelba = ""
        PrazniTugiSifri()
        bKolAkcPak = 0
        bKolAkcIspor = 0
        bMozeIzmAkcPak = False

        ReDim bAkciiSta(-1)

        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajAkcijaPromo"
            .Parameters.Clear()
            ParamZaednicki(MojCmd)
        End With
    End Sub
    ''' <summary>
    ''' Inserts one row per item that has a base article code, sending an empty package code as
    ''' DBNull. The trimmed package code of element 0 decides whether the planned quantity is also
    ''' saved. For example, a first package "P1" with bKolAkcPak = 50 saves 50 for P1, while an
    ''' empty first package code or an empty array saves nothing. Database errors from
    ''' ExecuteNonQuery propagate; otherwise it returns True.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim i As Integer
        Dim Sifra_Art_Pak As String = ""
        With MojCmd
            ' The command type and text are set here because the same command object arrives after
            ' other calls have configured it.
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_ZacuvajAkcijaPromoSta"
            'i obrni gi i stavkite ako je nov
            For i = 0 To UBound(bAkciiSta)
                If bAkciiSta(i).Sifra_Art_Osn <> "" Then
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@Ozn_Akcija", bOznAkcija))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Osnoven", bAkciiSta(i).Sifra_Art_Osn))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Paket", IIf(bAkciiSta(i).Sifra_Art_Pak = "", DBNull.Value, bAkciiSta(i).Sifra_Art_Pak)))
                    .Parameters.Add(New SqlClient.SqlParameter("@Kolicina", bAkciiSta(i).Kolicina))
                    .Parameters.Add(New SqlClient.SqlParameter("@Cena", bAkciiSta(i).Cena))
                    .Parameters.Add(New SqlClient.SqlParameter("@Rabat", bAkciiSta(i).Rabat))
                    .ExecuteNonQuery()
                End If
                ' Element 0's package code is taken even when that element was skipped above for
                ' lacking a base article code.
                If i = 0 Then
                    Sifra_Art_Pak = bAkciiSta(i).Sifra_Art_Pak.Trim
                End If
            Next

            ' The test is >= 0, so a planned quantity of 0 is still written.
            If Sifra_Art_Pak <> "" AndAlso bKolAkcPak >= 0 Then
                .CommandText = "sp_ZacuvajAkciiKolic"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Ozn_Akcija", bOznAkcija))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Paket", Sifra_Art_Pak))
                .Parameters.Add(New SqlClient.SqlParameter("@Kolic_Plan", bKolAkcPak))
                .ExecuteNonQuery()
            End If
        End With
        Return True
    End Function

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniAkcijaPromo"
            .Parameters.Clear()
            ParamZaednicki(MojCmd)
        End With
    End Sub
    ''' <summary>
    ''' An edit replaces the items: DodatnoBrisi deletes every item row for the action (and the
    ''' quantity row when bMozeIzmAkcPak is set), then DodatnoNov inserts the current array. Both
    ''' return values are ignored.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True
    End Function

    ''' <summary>
    ''' An empty division code is sent as DBNull; otherwise it is converted with Konv.ObjVoInt. All
    ''' other header fields are sent as held.
    ''' </summary>
    Private Sub ParamZaednicki(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Ozn_Akcija", bOznAkcija))
            .Parameters.Add(New SqlClient.SqlParameter("@Opis_Akcija", bOpisAkcija))
            .Parameters.Add(New SqlClient.SqlParameter("@Aktivna", bAktivna))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Poc", bDatumPoc))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Kr", bDatumKraj))
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrPat", bGrPat))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podelba", IIf(bSifra_Podelba = "", DBNull.Value, Konv.ObjVoInt(bSifra_Podelba))))
        End With
    End Sub

    ''' <summary>
    ''' The generic delete procedure receives the key and the table name "AkciiPromo"; DodatnoBrisi
    ''' uses the same procedure with "AkciiPromoSta" for the items.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "SP_BrisiMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bOznAkcija))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "AkciiPromo"))
        End With
    End Sub

    ''' <summary>
    ''' Unlike ParamBrisi, which only prepares the command, this executes its deletes immediately.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_BrisiMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bOznAkcija))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "AkciiPromoSta"))
            .ExecuteNonQuery()
        End With

        If bMozeIzmAkcPak Then
            With MojCmd
                .CommandText = "sp_BrisiAkciiKolic"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Ozn_Akcija", bOznAkcija))
                .ExecuteNonQuery()
            End With
        End If

        Return True
    End Function

    'Posebni podigni, zatrzuvanje na kluc vo sebe so eksplicitno
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pOznAkcija As String)
        ' The ByRef parameter hides the field of the same name, so this overload sends the
        ' caller's key rather than the field.
        With MojCmd
            pOznAkcija = pOznAkcija
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pOznAkcija))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "AkciiPromo"))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeTugaSifra", "D"))
        End With
    End Sub
    'Posebni Podigni, zatrzuvanje na kluc vo sebe
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        ' SebePodigni is not consulted: this overload always loads by the field pOznAkcija, which
        ' DrugPodigni sets, and bOznAkcija plays no part.
        With MojCmd
            pOznAkcija = pOznAkcija
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pOznAkcija))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "AkciiPromo"))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeTugaSifra", "D"))
        End With
    End Sub
    ''' <summary>
    ''' Reads the AkciiPromoSta rows for the given key on cnTek into bAkciiSta. The reader is closed
    ''' before PodigniAkcKol opens its own, since a SqlConnection without MARS allows only one open
    ''' reader.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal pOznAkcija As String, ByVal cnTek As SqlClient.SqlConnection)
        Dim sqlr As SqlClient.SqlDataReader
        Dim sqlCmd As New SqlClient.SqlCommand

        With sqlCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pOznAkcija))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "AkciiPromoSta"))
        End With

        sqlr = sqlCmd.ExecuteReader
        SmestiAkciiSta(sqlr)
        sqlr.Close()

        PodigniAkcKol()
    End Sub
    ''' <summary>
    ''' Looks up the quantity row by bOznAkcija, not pOznAkcija, so the action key must already be
    ''' in bOznAkcija. It uses the base connection cn, and only the first row is read. When no row
    ''' exists, both quantities keep their previous values.
    ''' </summary>
    Private Sub PodigniAkcKol()
        Dim sqlCmd As New SqlClient.SqlCommand
        Dim sqlr As SqlClient.SqlDataReader

        With sqlCmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniAkciiKolic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Ozn_Akcija", bOznAkcija))
            sqlr = .ExecuteReader()
        End With

        If sqlr.Read() Then
            bKolAkcPak = Konv.ObjVoDec(sqlr.Item("Kolic_Plan"))
            bKolAkcIspor = Konv.ObjVoDec(sqlr.Item("Kolic_Ispor"))
        End If

        sqlr.Close()
    End Sub

    ''' <summary>
    ''' Same as the keyed overload, but the items are looked up by the field pOznAkcija.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
        Dim sqlr As SqlClient.SqlDataReader
        Dim sqlCmd As New SqlClient.SqlCommand

        With sqlCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pOznAkcija))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "AkciiPromoSta"))
        End With

        sqlr = sqlCmd.ExecuteReader
        SmestiAkciiSta(sqlr)
        sqlr.Close()

        PodigniAkcKol()
    End Sub
    ''' <summary>
    ''' Rejects an object in the Nedefiniran state or one with an empty key, putting the message
    ''' into NasaGreska.Poraka and returning False.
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

        If bOznAkcija = "" Then
            ' The message joins two resource strings with a space.
            NasaGreska.Poraka = resTek.GetStrRob("neokpole") & " " & resTek.GetStrRob("p-akcija")
            Return False
        End If

        If sPoraka <> "" Then
            NasaGreska.Poraka = sPorNein & sPole & sPoraka
            Return False
        End If

        Return True

    End Function
    ''' <summary>
    ''' Copies the header columns of the current reader row. The key is taken from the row only when
    ''' DaliSifra is True and no key is held yet. Any exception is shown in a message box and
    ''' swallowed, so fields after the failing one keep their earlier values.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)

        Try
            If DaliSifra AndAlso bOznAkcija = "" Then
                bOznAkcija = Convert.ToString(sqlRead.Item("Ozn_Akcija")).Trim
            End If

            bOpisAkcija = Convert.ToString(sqlRead.Item("Opis_Akcija")).Trim
            bAktivna = Konv.ObjVoStr(sqlRead.Item("Aktivna"))
            bDatumPoc = Konv.ObjVoDate(sqlRead.Item("Datum_Poc"))
            bDatumKraj = Konv.ObjVoDate(sqlRead.Item("Datum_Kr"))
            bGrPat = Konv.ObjVoStr(sqlRead.Item("Sif_GrPat"))
            bSifra_Podelba = Konv.ObjVoStr(sqlRead.Item("Sifra_Podelba"))
            tIme_1K = Konv.ObjVoStr(sqlRead.Item("Ime_1k"))
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Starts with 201 slots (0..200) and adds 100 whenever the index passes the bound. For
    ''' example, the 202nd row gives i = 201 &gt; 200, raising the bound to 300. At the end the
    ''' array is cut to exactly the rows read, or made empty when there were none.
    ''' </summary>
    Private Sub SmestiAkciiSta(ByVal sqlCitacA As SqlClient.SqlDataReader)
        Dim i As Integer = -1
        Dim max As Integer = 200

        ReDim bAkciiSta(max)

        Do While sqlCitacA.Read
            i += 1
            If i > max Then
                max += 100
                ReDim Preserve bAkciiSta(max)
            End If
            bAkciiSta(i).OznAkcija = Convert.ToString(sqlCitacA.Item("Ozn_Akcija"))
            bAkciiSta(i).Sifra_Art_Osn = Convert.ToString(sqlCitacA.Item("Sifra_Art_Osnoven"))
            bAkciiSta(i).Sifra_Art_Pak = Convert.ToString(sqlCitacA.Item("Sifra_Art_Paket"))
            bAkciiSta(i).ImeArtOsn = Convert.ToString(sqlCitacA.Item("ImeArtOsn"))
            bAkciiSta(i).ImeArtPak = Convert.ToString(sqlCitacA.Item("ImeArtPak"))
            bAkciiSta(i).Kolicina = Konv.ObjVoDec(sqlCitacA.Item("Kolicina"))
            bAkciiSta(i).Cena = Konv.ObjVoDec(sqlCitacA.Item("Cena"))
            bAkciiSta(i).Rabat = Konv.ObjVoDec(sqlCitacA.Item("Rabat"))
        Loop
        If i < 0 Then
            ReDim bAkciiSta(-1)
        Else
            ReDim Preserve bAkciiSta(i)
        End If
    End Sub

#Region " Svojstva "

    Public ReadOnly Property OznAkcija() As String
        Get
            Return bOznAkcija
        End Get
    End Property
    Public Property OpisAkcija() As String
        Get
            Return bOpisAkcija
        End Get
        Set(ByVal Value As String)
            Dim st As String
            st = Trim(Value)
            ' The value is trimmed before comparing, so setting "Sale " when "Sale" is held marks
            ' nothing.
            If st <> bOpisAkcija Then
                bOpisAkcija = st
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Aktivna() As String
        Get
            Return bAktivna
        End Get
        Set(ByVal Value As String)
            ' The raw value is compared with the stored uppercase one, so setting "d" while "D" is
            ' held stores "D" again and still marks a change.
            If Value <> bAktivna Then
                bAktivna = UCase(Value)
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property AkciiStavki() As AkciiPromoStavki()
        Get
            ' Returns the internal array itself, so element changes made through the returned
            ' reference bypass ObrabCepnat.
            Return bAkciiSta
        End Get
        Set(ByVal Value As AkciiPromoStavki())
            ' Nothing clears the items to an empty array.
            If Value Is Nothing Then
                If bAkciiSta Is Nothing OrElse bAkciiSta.Length > 0 Then ObrabCepnat(True)
                ReDim bAkciiSta(-1)
                Exit Property
            End If
            Dim IzNiza() As AkciiPromoStavki
            Dim IU, i As Integer
            IU = UBound(Value)
            ReDim IzNiza(IU)
            Array.Copy(Value, IzNiza, IU + 1)
            ' A different length recreates the array and marks a change, then every new element
            ' that differs from a default one is copied.
            If bAkciiSta Is Nothing OrElse IzNiza.Length <> bAkciiSta.Length Then
                ReDim bAkciiSta(IU)
                ObrabCepnat(True)
            End If
            For i = 0 To IU
                If Not IzNiza(i).Equals(bAkciiSta(i)) Then
                    bAkciiSta(i) = IzNiza(i)
                    ObrabCepnat(True)
                End If
            Next
        End Set
    End Property

    'Drugo ime od Podigni
    Public Function DrugPodigni(ByRef wSifra_Akc As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        ' Stores the key in pOznAkcija and clears eCepnat before calling the base Podigni with
        ' False; the ByRef argument is not written back here.
        pOznAkcija = wSifra_Akc
        eCepnat = False
        Return Podigni(False, OpcPostoi, NasaGreska)
    End Function

    Public Property Datum_Poc() As Date
        Get
            Return bDatumPoc
        End Get
        Set(ByVal Value As Date)
            If Value <> bDatumPoc Then
                bDatumPoc = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Datum_Kraj() As Date
        Get
            Return bDatumKraj
        End Get
        Set(ByVal Value As Date)
            If Value <> bDatumKraj Then
                bDatumKraj = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property GrPat() As String
        Get
            Return bGrPat
        End Get
        Set(ByVal Value As String)
            ' As with Aktivna, the comparison happens before uppercasing.
            If Value <> bGrPat Then
                bGrPat = UCase(Value)
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Sifra_Podelba() As String
        Get
            Return bSifra_Podelba
        End Get
        Set(ByVal Value As String)
            If Value <> bSifra_Podelba Then
                bSifra_Podelba = UCase(Value)
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public ReadOnly Property Ime_1K() As String
        Get
            Return tIme_1K
        End Get
    End Property

    Public Property KolPlanAkc() As Decimal
        Get
            Return bKolAkcPak
        End Get
        Set(ByVal Value As Decimal)
            ' Every assignment marks a change, even one that sets the same value.
            bKolAkcPak = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public ReadOnly Property KolIsporAkc() As Decimal
        Get
            Return bKolAkcIspor
        End Get
    End Property
    Public Property MozeIzmArtAkcPak() As Boolean
        Get
            Return bMozeIzmAkcPak
        End Get
        Set(ByVal Value As Boolean)
            bMozeIzmAkcPak = Value
        End Set
    End Property
#End Region

End Class
