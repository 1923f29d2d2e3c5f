' Keeps one Komint record, keyed by Sifra_Kup, in memory and moves it to and from SQL Server
' through stored procedures, by overriding the hooks of BazaOpstObj. ParamPodigni builds the load
' command and Smesti copies the reader's columns into the b-fields. PodigniDodatno then loads
' three child sets for the same key: bank accounts, Patnik codes and a picture. ParamNov and
' ParamIzm share ParamOpst to send the main row; DodatnoNov and DodatnoIzm then write the child
' sets through the same command, and ParamBrisi with DodatnoBrisi removes them. Most setters call
' ObrabCepnat(True) only when the value really changes. DigniSlikaDali must be set before a load
' for the picture to be read.
Imports System.Data.SqlClient

Public Class BazaKomint
    Inherits BazaOpstObj

    ''' <summary>
    ''' The b-fields hold the column values of the record being edited. DrugoReset gives each one
    ''' its blank value, Smesti fills them from a reader, and ParamOpst sends them back as
    ''' parameters. The Kdrugo fields are held as text but are sent through TxtVoInt, so they reach
    ''' the procedure as numbers. An empty string in most code fields stands for NULL.
    ''' </summary>
    Private bSifra_Kup As String, bImeKup As String, bImeKup2 As String, bAltIme As String, _
    bAdresa As String, bAdresa2 As String, bAltAdresa As String, bPosta As String, _
    bSMesto As String, bIspMesto As String, bZemja As String, bIspZemja As String, _
    bTelefon As String, bTel1 As String, bFax As String, bEMail As String, bAdrWeb As String, _
    bZiro As String, bBanka As String, bZiro2 As String, bBanka2 As String, _
    bDanocen As String, bTipKup As String, bSifReg As String, _
    bKdrugo1 As String, bKdrugo2 As String, bKdrugo3 As String, bKdrugo4 As String, _
    bKdrugo5 As String, bKdrugo6 As String, bKdrugo7 As String, bKdrugo11 As String, _
    bKdrugo12 As String, _
    bImaObj As String, bImaBanka As String, bPatnik As String, bPatnik2 As String, _
    bUces As Decimal, bRok_Dosp As Integer, _
    bBrPoseti As Integer, bKasa As Decimal, bKojaCenaKom As String, bGrad As String, _
    bSopstvenik As String, bLK As String, bSopstvMat As String, bSopstvAdr As String, _
    bSopstvMesto As String, bBrIzjava As String, bForsUces As String, bLimitDolzi As Decimal, _
    bPrioritet As Integer, bSkrOznaka As String, bMatBr As String, _
    bNivo As String, bKojaSmetka As String, _
    bUcesNivo As Decimal, bKasaNivo As Decimal, bKojaCenaNivo As String, _
    bRok_Dosp_Nivo As Integer, bDirDistr As String, bZemaOd As String, _
    bKontakt As String, bZabel As String, bAktiven As String, bDogovorBroj As String, _
    bBrProdM As Integer, bAktBrProdM As Integer, _
    bMozeIsporaka As String, bGarancija As String, bPrenesen As String, bAneks1 As String, _
    bAneks2 As String, bGod_Rabat As Decimal, bSpec_Rabat As Decimal, bM2 As Integer, bPriv_Lice As String, _
    bSifra_Tip As String, bSifra_VPJ As String, bRok_Dobav As String, bUces_Kol As Decimal, _
    bKtoAnal As String, bGLN As String, bPriemPoNar As String, bMemoKup As String

    ''' <summary>
    ''' The t-fields hold display names that belong to the linked codes. Smesti fills them only when
    ''' ImeTugaSifra is set; otherwise PrazniTugiSifri clears them, so names from an earlier load
    ''' never stay attached to a different record.
    ''' </summary>
    Private tIme_Tip As String, tIme_VPJ As String, _
    tIme_Kdrugo1 As String, _
    tIme_Kdrugo2 As String, tIme_Kdrugo3 As String, tIme_Kdrugo4 As String, _
    tIme_Kdrugo5 As String, tIme_Kdrugo6 As String, tIme_Kdrugo7 As String, _
    tIme_Kdrugo11 As String, tIme_Kdrugo12 As String, tIme_Nivo As String, _
    tIme_Region As String, tIme_Grad As String, tIme_GTipKup As String, tIme_ZemaOd As String

    Public Structure KBankiStr 'sostoj za bankovni smetki
        Dim RbrBan As Integer
        Dim Sifra_Ban As String
        Dim Smetka As String
        Dim ImeBanka As String
        Dim ImeKor As String
        Dim IBAN As String
    End Structure

    ''' <summary>
    ''' When acKBankiStr is Nothing, ZacuvajBanki writes no rows. A zero-length array, which
    ''' PodigniSiteKBanki leaves after finding no rows, also writes none. bacKomintPat follows the
    ''' same rule in ZacuvajKomintPat.
    ''' </summary>
    Private bEMail2 As String, bEMail3 As String
    Private acKBankiStr() As KBankiStr
    Private bacKomintPat() As String
    ''' <summary>
    ''' bDigniSlikaDali decides whether PodigniSlika reads the picture at all. bImaseSlika records
    ''' whether that read found one, and BrisiKomSliki uses it on save.
    ''' </summary>
    Private bDigniSlikaDali As Boolean, bImaseSlika As Boolean
    Private bSlika() As Byte

    ''' <summary>
    ''' bTolerDenaDosp uses 0 to mean "not set", because ParamOpst sends 0 as NULL. The two
    ''' Datum_Kom dates get default values in DrugoReset.
    ''' </summary>
    Private bTolerDenaDosp As Integer, bDatum_Kom_Poc As DateTime, bDatum_Kom_Kr As DateTime
    Private bSifra_Kom_Man As String, bSifra_Kom_Ref As String, bSifra_Kup_Sablon As String, _
    bTipCenaDatum As String

    ''' <summary>
    ''' Raised at the end of DrugoReset and from DodatnoRaise, so handlers can copy the object's
    ''' state once the fields are settled.
    ''' </summary>
    Public Event DodeliOdObj() 'Za pamteweto podatoci vo sistemot

    Public Overrides Function InternoIme() As String
        Return ("Komint")
    End Function

    ''' <summary>
    ''' Touches only the key field; DrugoReset clears the rest.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifra_Kup = ""
    End Sub

    ''' <summary>
    ''' Stores the key exactly as given, without SrediSifra; only ParamPodigni normalizes a code.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_Kup = Sifra
    End Sub

    ''' <summary>
    ''' Blanks every non-key field, but not all to empty. bZemja takes the default country from
    ''' TekParam.DefZemjaKomint, and bImaObj and bImaBanka become "N". The Datum_Kom period runs
    ''' from today to 31/12/2050 00:00. The bank list becomes Nothing, so a save after a reset
    ''' writes no bank rows unless KBankiSite is set first.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bImeKup = "" : bImeKup2 = ""
        bAdresa = "" : bAdresa2 = "" : bPosta = "" : bSMesto = "" : _
        bZemja = TekParam.DefZemjaKomint : bIspZemja = "" : bIspMesto = ""
        bTelefon = "" : bTel1 = "" : bFax = "" : bEMail = ""
        bAdrWeb = "" : bZiro = "" : bDanocen = "" : bBanka = "" : _
        bZiro2 = "" : bBanka2 = ""
        bTipKup = "" : bSifReg = ""
        bKdrugo1 = "" : bKdrugo2 = "" : bKdrugo3 = "" : bKdrugo4 = "" : _
        bKdrugo5 = "" : bKdrugo6 = "" : bKdrugo7 = "" : bKdrugo11 = "" : _
        bKdrugo12 = ""
        bImaObj = "N" : bImaBanka = "N" : bPatnik = "" : bPatnik2 = ""

        bUces = 0 : bGrad = "" : bSopstvenik = "" : bBrIzjava = "" : bForsUces = ""
        bSkrOznaka = "" : bLK = "" : bSopstvMat = "" : bMatBr = ""
        bSopstvAdr = "" : bSopstvMesto = ""
        bNivo = "" : bKojaSmetka = "" : bRok_Dosp = 0 : bBrPoseti = 0
        bKasaNivo = 0 : bUcesNivo = 0 : bKasa = 0
        bKojaCenaNivo = "" : bRok_Dosp_Nivo = 0 : bKojaCenaKom = ""

        bDirDistr = "" : bZemaOd = "" : bKontakt = "" : bAktiven = ""
        bDogovorBroj = ""
        bZabel = "" : bBrProdM = 0 : bAktBrProdM = 0 : bAltIme = "" : bAltAdresa = ""
        bMozeIsporaka = "" : bGarancija = "" : bPrenesen = "" : bLimitDolzi = 0
        bPrioritet = 0
        bAneks1 = "" : bAneks2 = "" : bGod_Rabat = 0 : bSpec_Rabat = 0 : bM2 = 0
        bPriv_Lice = "" : bSifra_Tip = "" : bSifra_VPJ = "" : bRok_Dobav = ""
        bUces_Kol = 0 : bKtoAnal = "" : bMemoKup = ""
        bEMail2 = "" : bEMail3 = "" : bGLN = "" : bPriemPoNar = ""

        'Nov 18.01.07
        acKBankiStr = Nothing
        ' The start date is today's date with no time part. The end date is built with
        ' NapraviDatumVreme from a fixed far date.
        bDatum_Kom_Poc = Date.Today
        bDatum_Kom_Kr = NapraviDatumVreme("31/12/2050", "00:00:00")
        bSifra_Kom_Man = "" : bSifra_Kom_Ref = "" : bSifra_Kup_Sablon = ""
        bTipCenaDatum = ""
        'Nov 21.12.07
        bImaseSlika = False
        ' With bSlika Nothing and bImaseSlika False, a later save neither deletes nor writes a
        ' picture. The Patnik list just below is set to a zero-length array, not Nothing, so the
        ' KomintPat getter hands callers an empty array after a reset.
        bSlika = Nothing

        ''Nov 24.01.2008
        bacKomintPat = New String() {}
        ''16.05.2008
        bTolerDenaDosp = 0

        ' The linked-code names are cleared here as well, so they cannot outlive the record they
        ' were read with.
        PrazniTugiSifri()

        ' Raised last, so handlers see every field already reset.
        RaiseEvent DodeliOdObj()

    End Sub

    ''' <summary>
    ''' Clears every display-name field except tIme_ZemaOd, which this method does not touch.
    ''' </summary>
    Private Sub PrazniTugiSifri()
        tIme_Tip = "" : tIme_VPJ = ""
        tIme_Kdrugo1 = "" : _
        tIme_Kdrugo2 = "" : tIme_Kdrugo3 = "" : tIme_Kdrugo4 = "" : _
        tIme_Kdrugo5 = "" : tIme_Kdrugo6 = "" : tIme_Kdrugo7 = "" : _
        tIme_Kdrugo11 = "" : tIme_Kdrugo12 = "" : tIme_Nivo = "" : _
        tIme_Region = "" : tIme_Grad = "" : tIme_GTipKup = ""
    End Sub

    ''' <summary>
    ''' Lets the base raise this class's own event, which it cannot raise directly from outside the
    ''' class.
    ''' </summary>
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Writes the child rows after the main row, through the caller's command, in this order:
    ''' banks, Patnik codes, picture. Each helper overwrites CommandText and clears Parameters, so
    ''' MojCmd no longer holds the main-row command afterwards. The method returns True; a database
    ''' error surfaces as the exception that ExecuteNonQuery throws, not as False.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        'Jan 2008
        ZacuvajBanki(MojCmd)
        ''Nov 2008
        ZacuvajKomintPat(MojCmd)
        'Nov  21.12.2007
        ZacuvajSlika(MojCmd)
        Return True
    End Function

    'Nov  21.12.2007
    Private Function ZacuvajSlika(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        ' No picture bytes are held, so no call is made and any picture already stored stays
        ' untouched.
        If bSlika Is Nothing Then Return True
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_ZacuvajKomSliki"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Kup", bSifra_Kup))
            ' The parameter is typed as Image explicitly, so the byte array is sent as binary data
            ' rather than left to type inference. Its value is assigned on the next line.
            .Parameters.Add(New SqlParameter("@SlikaKom", SqlDbType.Image))
            .Parameters.Item("@SlikaKom").Value = bSlika
            ' No file name is kept for the picture, so @ImeFile is sent as NULL.
            .Parameters.Add(New SqlParameter("@ImeFile", DBNull.Value))
            .ExecuteNonQuery()
        End With
        Return True
    End Function

    'Jan 2008
    Private Function ZacuvajBanki(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        ' Nothing means no bank list is held, so no rows are written.
        If acKBankiStr Is Nothing Then Return True
        Dim wi As Integer

        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_ZacuvajKBanki"
            Dim ImeB As String
            ' UBound of a zero-length array is -1, so an empty list runs the loop zero times.
            For wi = 0 To UBound(acKBankiStr)
                ' Rows with a blank bank code are skipped. For example, the list {A, "", B} makes
                ' two procedure calls, one for A and one for B.
                If acKBankiStr(wi).Sifra_Ban.Trim <> "" Then
                    ImeB = acKBankiStr(wi).ImeKor
                    ' The same command runs once per account, so its parameters are cleared each
                    ' time; otherwise they would pile up from earlier rows.
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", bSifra_Kup))
                    .Parameters.Add(New SqlParameter("@Sifra_Ban", acKBankiStr(wi).Sifra_Ban))

                    .Parameters.Add(New SqlParameter("@RbrBan", acKBankiStr(wi).RbrBan))

                    .Parameters.Add(New SqlParameter("@ZiroSka", acKBankiStr(wi).Smetka))
                    .Parameters.Add(New SqlParameter("@ImeKor", acKBankiStr(wi).ImeKor))
                    .Parameters.Add(New SqlParameter("@IBAN", acKBankiStr(wi).IBAN))
                    .ExecuteNonQuery()
                End If
            Next
        End With
        Return True
    End Function

    'Nov 2008
    Private Function ZacuvajKomintPat(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        ' A KomintPat setting of "N" turns the feature off. BrisiSiteKomintPat and
        ' PodigniSiteKomintPat check the same flag, so loading, deleting and writing stay in step.
        If TekParam.KomintPat = "N" Then Return True

        If bacKomintPat Is Nothing Then Return True

        Dim wi As Integer

        With MojCmd
            ' One procedure call per code. Blank codes are skipped, and @Sifra_Obj is always NULL
            ' here, the same as in the delete and load procedures.
            For wi = 0 To UBound(bacKomintPat)
                If bacKomintPat(wi).Trim <> "" Then
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_ZacuvajKomintPat"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", bSifra_Kup))
                    .Parameters.Add(New SqlParameter("@Sifra_Obj", DBNull.Value))
                    .Parameters.Add(New SqlParameter("@Sifra_Pat", bacKomintPat(wi)))
                    .ExecuteNonQuery()
                End If
            Next
        End With
        Return True

    End Function

    ''' <summary>
    ''' An update replaces the child rows rather than editing them: first delete what is stored,
    ''' then insert what is held. Example: a record loaded with two bank rows where one is removed
    ''' in memory ends with exactly one stored row. Without the delete, the inserts would add to the
    ''' rows still stored.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        'Jan 2008, Nov 18.01.07
        DodatnoBrisi(MojCmd) : DodatnoNov(MojCmd)
        Return True
    End Function

    ''' <summary>
    ''' Bank rows are always deleted. Rep rows are deleted unless KomintPat is "N". The picture row
    ''' is deleted only when a picture was loaded or one is held in memory.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        'Jan 2008
        BrisiSiteKBanki(MojCmd)
        ''Nov 2008
        BrisiSiteKomintPat(MojCmd)
        'Nov 21.12.2007
        BrisiKomSliki(MojCmd)

        Return True
    End Function

    'Nov 21.12.2007
    Private Function BrisiKomSliki(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        ' The picture row is deleted only when this object read a picture on load or holds one
        ' to write. With DigniSlikaDali off, bImaseSlika stays False. An update then neither
        ' deletes the stored picture nor, while bSlika is Nothing, writes one, so the stored
        ' picture is left as it was.
        If Not bImaseSlika AndAlso bSlika Is Nothing Then Return True
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_BrisiKomSliki"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Kup", bSifra_Kup))
            .ExecuteNonQuery()
        End With
        Return True
    End Function

    'Jan 2008
    Private Function BrisiSiteKBanki(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        ' Needs bSifra_Kup to be set already, because every bank row for that key is removed.
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_BrisiKBanki"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Kup", bSifra_Kup))
            .ExecuteNonQuery()
        End With
        Return True
    End Function

    'Nov 2008
    Private Function BrisiSiteKomintPat(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        If TekParam.KomintPat = "N" Then Return True

        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_BrisiKomintPat"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Kup", bSifra_Kup))
            .Parameters.Add(New SqlParameter("@Sifra_Obj", DBNull.Value))
            .ExecuteNonQuery()
        End With
        Return True
    End Function

    ''' <summary>
    ''' Loads all three child sets for pSifra_Kup over the caller's open connection. Each helper
    ''' creates its own SqlCommand and closes its reader before the next one runs, because a
    ''' SqlConnection allows only one open reader at a time unless MARS is enabled.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal pSifra_Kup As String, ByVal cnTek As SqlConnection)
        PodigniSiteKBanki(pSifra_Kup, cnTek)
        PodigniSiteKomintPat(pSifra_Kup, cnTek)
        'Nov 21.12.2007
        PodigniSlika(pSifra_Kup, cnTek)
    End Sub

    ''' <summary>
    ''' bImaseSlika is reset before the DigniSlikaDali check. With the flag off, bImaseSlika ends
    ''' False and bSlika keeps whatever it held before the load.
    ''' </summary>
    Private Function PodigniSlika(ByVal pSifra_Kup As String, ByVal cnTek As SqlConnection) As Boolean

        bImaseSlika = False
        If Not bDigniSlikaDali Then Return True
        Dim mCmd As New SqlCommand
        Dim sqlRead As SqlDataReader
        With mCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniKomSliki"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Kup", pSifra_Kup))
        End With
        Try
            sqlRead = mCmd.ExecuteReader
            ' Only the first row is read. Its SlikaKom column is cast straight to a byte array,
            ' and only then is bImaseSlika set to True.
            If sqlRead.Read Then
                bSlika = CType(sqlRead.Item("SlikaKom"), Byte())
                bImaseSlika = True
            Else
                ' No stored picture was found. A later update then neither writes a picture nor,
                ' since bImaseSlika is False, deletes one.
                bSlika = Nothing
            End If
            sqlRead.Close()
        Catch expKv As Exception
            Try
                sqlRead.Close()
            Catch expKv2 As Exception
            End Try
        End Try
        Return True

    End Function

    'Jan 2008
    Private Function PodigniSiteKBanki(ByVal pSifra_Kup As String, ByVal cntek As SqlConnection) As Boolean

        ' Reads every bank row for the key. Each row becomes one KBankiStr element, in the order
        ' the procedure returns them.
        Dim mCmd As New SqlCommand
        With mCmd
            .Connection = cntek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniKBankiSite"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Kup", pSifra_Kup))
        End With

        Dim sqlRead As SqlDataReader
        sqlRead = mCmd.ExecuteReader

        Dim wi As Integer = -1, wIdx As Integer

        ' ReDim to -1 makes a zero-length array rather than Nothing, so a record with no bank rows
        ' still gives KBankiSite a usable, empty array.
        ReDim acKBankiStr(-1)
        Do While sqlRead.Read
            wi = wi + 1
            ' The array grows by one element per row, and Preserve keeps the earlier elements.
            ' With three rows, wi runs 0, 1, 2, and the array ends with indices 0 to 2.
            ReDim Preserve acKBankiStr(wi)

            wIdx = wi
            acKBankiStr(wIdx).Sifra_Ban = Convert.ToString(sqlRead("Sifra_Ban"))  'Sifra_Ban
            acKBankiStr(wIdx).ImeBanka = Convert.ToString(sqlRead("ImeBanka"))
            acKBankiStr(wIdx).RbrBan = Convert.ToInt32(sqlRead("RbrBan"))
            acKBankiStr(wIdx).Smetka = Convert.ToString(sqlRead("ZiroSka")) 'ZiroSka
            acKBankiStr(wIdx).ImeKor = Convert.ToString(sqlRead("ImeKor")) 'ImeKor
            acKBankiStr(wIdx).IBAN = Convert.ToString(sqlRead("IBAN")) 'IBAN
        Loop
        sqlRead.Close()

        Return True

    End Function

    'Nov 2008
    Private Function PodigniSiteKomintPat(ByVal pSifra_Kup As String, ByVal cnTek As SqlConnection) As Boolean

        ' With the feature off, bacKomintPat keeps its prior value, which is the empty array from
        ' DrugoReset when loading a fresh object.
        If TekParam.KomintPat = "N" Then Return True

        Dim mCmd As New SqlCommand
        Dim Poslednaa As Integer = -1

        ' Starts with 11 slots (0 to 10) and grows by 100 when they run out. Example: the 12th row
        ' gives Poslednaa 11, which exceeds 10, so cele becomes 110 and the array holds 111 slots.
        Dim cele As Integer = 10
        ReDim bacKomintPat(cele)
        With mCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniKomintPat"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Kup", pSifra_Kup))
            .Parameters.Add(New SqlParameter("@Sifra_Obj", DBNull.Value))

        End With

        Dim sqlRead As SqlDataReader

        sqlRead = mCmd.ExecuteReader

        Do While sqlRead.Read
            Poslednaa = Poslednaa + 1
            If Poslednaa > cele Then
                cele = cele + 100
                ReDim Preserve bacKomintPat(cele)
            End If


            ' ObjVoStr is used on the column, so the code comes from its string conversion.
            bacKomintPat(Poslednaa) = ObjVoStr(sqlRead.Item("Sifra_Pat"))

        Loop
        sqlRead.Close()
        ' Trims the array to the rows actually read. With 3 rows it ends at indices 0 to 2. With
        ' no rows, Poslednaa is still -1, and ReDim Preserve to -1 leaves a zero-length array.
        ReDim Preserve bacKomintPat(Poslednaa)

        Return True

    End Function

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSifra_Kup As String)
        With MojCmd
            pSifra_Kup = TekProm.SrediSifra(pSifra_Kup, 6)
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", pSifra_Kup))
            .Parameters.Add(New SqlParameter("@Tabela", "Komint"))
            If ImeTugaSifra Then .Parameters.Add(New SqlParameter("@ImeTugaSifra", "D"))
        End With
    End Sub

    ''' <summary>
    ''' Insert and update differ only in the procedure name; both take their parameters from
    ''' ParamOpst.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajKomint"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniKomint"
            ParamOpst(MojCmd)
        End With
    End Sub

    'Nov sub 21122007
    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        ' Builds the full parameter list for insert and update alike, after clearing any earlier
        ' parameters. Several columns are always sent as constant empty strings, and code fields
        ' that are empty are sent as NULL. Fields that are only read, such as ImaObj and the Nivo
        ' amounts, are never sent, so they change only through the database.
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Kup", bSifra_Kup))
            .Parameters.Add(New SqlParameter("@ImeKup", bImeKup))
            .Parameters.Add(New SqlParameter("@ImeKup2", bImeKup2))
            .Parameters.Add(New SqlParameter("@Adresa", bAdresa))
            .Parameters.Add(New SqlParameter("@Adresa2", bAdresa2))
            ' These columns are always sent empty. Any value they held in the database is
            ' overwritten with an empty string on every save.
            .Parameters.Add(New SqlParameter("@IspAdresa", ""))
            .Parameters.Add(New SqlParameter("@IspAdresa2", ""))
            .Parameters.Add(New SqlParameter("@IspPosta", ""))
            .Parameters.Add(New SqlParameter("@Posta", bPosta))
            .Parameters.Add(New SqlParameter("@SMesto", bSMesto))
            .Parameters.Add(New SqlParameter("@IspMesto", bIspMesto))
            .Parameters.Add(New SqlParameter("@Zemja", bZemja))
            .Parameters.Add(New SqlParameter("@IspZemja", bIspZemja))
            .Parameters.Add(New SqlParameter("@Telefon", bTelefon))
            .Parameters.Add(New SqlParameter("@Tel1", bTel1))
            .Parameters.Add(New SqlParameter("@Tel2", ""))
            .Parameters.Add(New SqlParameter("@TelMobil", "")) ''TelMobil
            .Parameters.Add(New SqlParameter("@Telex", ""))
            .Parameters.Add(New SqlParameter("@Fax", bFax))
            .Parameters.Add(New SqlParameter("@EMail", bEMail))
            .Parameters.Add(New SqlParameter("@AdrWeb", bAdrWeb))
            .Parameters.Add(New SqlParameter("@Ziro", bZiro))
            .Parameters.Add(New SqlParameter("@Danocen", bDanocen))
            .Parameters.Add(New SqlParameter("@Banka", bBanka))
            .Parameters.Add(New SqlParameter("@Sopstvenik", bSopstvenik))
            .Parameters.Add(New SqlParameter("@LK", bLK))
            .Parameters.Add(New SqlParameter("@Sopst_Mat", bSopstvMat))
            .Parameters.Add(New SqlParameter("@Ziro2", bZiro2))
            .Parameters.Add(New SqlParameter("@Banka2", bBanka2))
            .Parameters.Add(New SqlParameter("@Sifra_Ban", ""))
            .Parameters.Add(New SqlParameter("@Sifra_Ban2", ""))
            .Parameters.Add(New SqlParameter("@Brizjava", bBrIzjava))
            ' IIf returns Object, so the parameter's type comes from the value actually chosen:
            ' DBNull when the code is empty, the string otherwise.
            .Parameters.Add(New SqlParameter("@Sifra_Pat", IIf(bPatnik = "", DBNull.Value, bPatnik)))
            .Parameters.Add(New SqlParameter("@Sifra_Pat2", IIf(bPatnik2 = "", DBNull.Value, bPatnik2)))
            .Parameters.Add(New SqlParameter("@Sifra_Grad", IIf(bGrad = "", DBNull.Value, bGrad)))
            .Parameters.Add(New SqlParameter("@TipKup", IIf(bTipKup = "", DBNull.Value, bTipKup)))
            .Parameters.Add(New SqlParameter("@Sifra_reg", IIf(bSifReg = "", DBNull.Value, bSifReg)))
            .Parameters.Add(New SqlParameter("@Sifra_Nivo", IIf(bNivo = "", DBNull.Value, bNivo)))
            .Parameters.Add(New SqlParameter("@KojaSmetka", IIf(bKojaSmetka = "", DBNull.Value, bKojaSmetka)))
            ' IIf evaluates both branches, so TxtVoInt runs on the text even when it is empty and
            ' NULL is what gets sent.
            .Parameters.Add(New SqlParameter("@KDrugo1", IIf(bKdrugo1 = "", DBNull.Value, TxtVoInt(bKdrugo1))))
            .Parameters.Add(New SqlParameter("@KDrugo2", IIf(bKdrugo2 = "", DBNull.Value, TxtVoInt(bKdrugo2))))
            .Parameters.Add(New SqlParameter("@KDrugo3", IIf(bKdrugo3 = "", DBNull.Value, TxtVoInt(bKdrugo3))))
            .Parameters.Add(New SqlParameter("@KDrugo4", IIf(bKdrugo4 = "", DBNull.Value, TxtVoInt(bKdrugo4))))
            .Parameters.Add(New SqlParameter("@KDrugo5", IIf(bKdrugo5 = "", DBNull.Value, TxtVoInt(bKdrugo5))))
            .Parameters.Add(New SqlParameter("@KDrugo6", IIf(bKdrugo6 = "", DBNull.Value, TxtVoInt(bKdrugo6))))
            .Parameters.Add(New SqlParameter("@KDrugo7", IIf(bKdrugo7 = "", DBNull.Value, TxtVoInt(bKdrugo7))))
            .Parameters.Add(New SqlParameter("@KDrugo11", IIf(bKdrugo11 = "", DBNull.Value, TxtVoInt(bKdrugo11))))
            .Parameters.Add(New SqlParameter("@KDrugo12", IIf(bKdrugo12 = "", DBNull.Value, TxtVoInt(bKdrugo12))))
            ' Numeric fields are sent as they are, so 0 is stored as 0, not as NULL.
            .Parameters.Add(New SqlParameter("@Uces", bUces))
            .Parameters.Add(New SqlParameter("@Kasa", bKasa))
            .Parameters.Add(New SqlParameter("@Rok_Dosp", bRok_Dosp))
            .Parameters.Add(New SqlParameter("@BrPoseti", bBrPoseti))
            .Parameters.Add(New SqlParameter("@KojaCenaKom", bKojaCenaKom))
            .Parameters.Add(New SqlParameter("@DirDistr", bDirDistr))
            .Parameters.Add(New SqlParameter("@ZemaOd", bZemaOd))
            .Parameters.Add(New SqlParameter("@Kontakt", bKontakt))
            .Parameters.Add(New SqlParameter("@Zabeleska", bZabel))
            .Parameters.Add(New SqlParameter("@Aktiven", bAktiven))
            .Parameters.Add(New SqlParameter("@DogovorBroj", bDogovorBroj))
            .Parameters.Add(New SqlParameter("@BrProdMesta", bBrProdM))
            .Parameters.Add(New SqlParameter("@BrAktProdMesta", bAktBrProdM))
            .Parameters.Add(New SqlParameter("@ImaBanka", bImaBanka))
            .Parameters.Add(New SqlParameter("@AltImeKup", bAltIme))
            .Parameters.Add(New SqlParameter("@AltAdresa", bAltAdresa))
            .Parameters.Add(New SqlParameter("@MozeIsporaka", bMozeIsporaka))
            .Parameters.Add(New SqlParameter("@Garancija", bGarancija))
            .Parameters.Add(New SqlParameter("@Prenesen", bPrenesen))
            .Parameters.Add(New SqlParameter("@MatBr", bMatBr))
            .Parameters.Add(New SqlParameter("@Sopst_Adr", bSopstvAdr))
            .Parameters.Add(New SqlParameter("@Sopst_Mesto", bSopstvMesto))
            .Parameters.Add(New SqlParameter("@ForsUces", bForsUces))
            .Parameters.Add(New SqlParameter("@SkrOznaka", bSkrOznaka))
            .Parameters.Add(New SqlParameter("@Limit_Dolzi", bLimitDolzi))
            .Parameters.Add(New SqlParameter("@Prioritet", bPrioritet))
            .Parameters.Add(New SqlParameter("@Aneks1", bAneks1))
            .Parameters.Add(New SqlParameter("@Aneks2", bAneks2))
            .Parameters.Add(New SqlParameter("@God_Rabat", bGod_Rabat))
            .Parameters.Add(New SqlParameter("@Spec_Rabat", bSpec_Rabat))
            .Parameters.Add(New SqlParameter("@m2", bM2))
            .Parameters.Add(New SqlParameter("@Sifra_Tip", IIf(bSifra_Tip = "", DBNull.Value, bSifra_Tip)))
            .Parameters.Add(New SqlParameter("@Sifra_VPJ", IIf(bSifra_VPJ = "", DBNull.Value, bSifra_VPJ)))
            .Parameters.Add(New SqlParameter("@Rok_Dobav", IIf(bRok_Dobav = "", DBNull.Value, bRok_Dobav)))
            .Parameters.Add(New SqlParameter("@Uces_Kol", bUces_Kol))
            .Parameters.Add(New SqlParameter("@MemoKup", IIf(bMemoKup = "", DBNull.Value, bMemoKup))) ''bMemoKup
            ' Priv_Lice becomes NULL when blank or whitespace only, because the check trims while
            ' the stored field may not be trimmed. On the next line, TolerDena_dosp follows the
            ' same rule as the field: 0 is sent as NULL.
            If bPriv_Lice.Trim = "" Then
                .Parameters.Add(New SqlParameter("@Priv_Lice", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Priv_Lice", bPriv_Lice))
            End If
            '16.05.2008
            .Parameters.Add(New SqlParameter("@TolerDena_dosp", IIf(bTolerDenaDosp = 0, DBNull.Value, bTolerDenaDosp))) '@TolerDena_dosp	numeric	No	9	0	
            .Parameters.Add(New SqlParameter("@Kto_Anal", IIf(bKtoAnal = "", DBNull.Value, bKtoAnal)))

            .Parameters.Add(New SqlParameter("@EMail2", bEMail2))
            .Parameters.Add(New SqlParameter("@EMail3", bEMail3))

            ' Both dates are always sent. After DrugoReset they hold today and the far end date,
            ' unless they were changed.
            .Parameters.Add(New SqlParameter("@Datum_Kom_Poc", bDatum_Kom_Poc)) '@Datum_Kom_Poc	datetime	No								
            .Parameters.Add(New SqlParameter("@Datum_Kom_Kr", bDatum_Kom_Kr)) '@Datum_Kom_Kr datetime	No	
            ' The Kom_Man and Kom_Ref codes are held as strings but sent as integers through
            ' ObjVoInt; an empty string becomes NULL.
            .Parameters.Add(New SqlParameter("@Sifra_Kom_Man", IIf(bSifra_Kom_Man = "", DBNull.Value, ObjVoInt(bSifra_Kom_Man)))) '@Sifra_Kom_Man	numeric	No	9	0							
            .Parameters.Add(New SqlParameter("@Sifra_Kom_Ref", IIf(bSifra_Kom_Ref = "", DBNull.Value, ObjVoInt(bSifra_Kom_Ref)))) '@Sifra_Kom_Ref								
            .Parameters.Add(New SqlParameter("@Sifra_Kup_Sablon", IIf(bSifra_Kup_Sablon = "", DBNull.Value, bSifra_Kup_Sablon))) '@Sifra_Kup_Sablon								
            .Parameters.Add(New SqlParameter("@TipCenaDatum", IIf(bTipCenaDatum = "", DBNull.Value, bTipCenaDatum))) '@TipCenaDatum	char	No	1		('N')					
            ' GLN and PriemPoNar are left out of the call entirely when empty, rather than sent as
            ' NULL or as an empty string.
            If bGLN <> "" Then .Parameters.Add(New SqlParameter("@GLN", bGLN))
            If bPriemPoNar <> "" Then .Parameters.Add(New SqlParameter("@PriemPoNar", bPriemPoNar))
        End With

    End Sub

    ''' <summary>
    ''' Deletes through the shared sp_BrisiMatic procedure using the key exactly as stored.
    ''' SrediSifra is not applied here, so bSifra_Kup must already be in its stored form.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", bSifra_Kup))
            .Parameters.Add(New SqlParameter("@Tabela", "Komint"))
        End With
    End Sub

    ''' <summary>
    ''' Checks in order and stops at the first failure. An undefined state returns the literal
    ''' "Nedefiniran". Otherwise an empty name fails. A blank Patnik fails only when SifAvtoDel is
    ''' "D" and PatnikRelax is not "D". The message joins the "nevneseno" and "pole" resource
    ''' strings with the field's own string; for example, an empty name gives nevneseno + pole +
    ''' m-ime.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim NepoleE As String = resTek.GetStrRob("nevneseno")
        Dim Poleto As String = resTek.GetStrRob("pole")
        Dim bGreska As String = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran" : Return False
        ElseIf bImeKup = "" Then
            bGreska = resTek.GetStrRob("m-ime")
        ElseIf TekParam.SifAvtoDel = "D" AndAlso bPatnik.Trim = "" AndAlso _
                TekParam.PatnikRelax <> "D" Then
            bGreska = resTek.GetStrRob("m-patnik")
        End If
        If bGreska <> "" Then
            NasaGreska.Poraka = NepoleE & Poleto & bGreska : Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Copies the reader's columns into the fields. DaliSifra decides whether the key is also
    ''' overwritten. Convert.ToString turns DBNull into an empty string. Some columns are trimmed
    ''' and others, such as Sifra_Pat and Sifra_Grad, are kept exactly as stored, padding included.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try

            If DaliSifra Then bSifra_Kup = Convert.ToString(sqlRead.Item("Sifra_Kup")).Trim

            bImeKup = Convert.ToString(sqlRead.Item("ImeKup")).Trim
            bImeKup2 = Convert.ToString(sqlRead.Item("ImeKup2")).Trim 'ImeKup2
            bAdresa = Convert.ToString(sqlRead.Item("Adresa")).Trim
            bAdresa2 = Convert.ToString(sqlRead.Item("Adresa2")).Trim 'Adresa2
            bPosta = Convert.ToString(sqlRead.Item("Posta")).Trim
            bSMesto = Convert.ToString(sqlRead.Item("SMesto")).Trim
            bZemja = Convert.ToString(sqlRead.Item("Zemja")).Trim
            bIspZemja = ObjVoStr(sqlRead.Item("Ispzemja")).Trim 'ispZemja
            bTelefon = Convert.ToString(sqlRead.Item("Telefon")).Trim
            bTel1 = Convert.ToString(sqlRead.Item("Tel1")).Trim 'Tel1
            bFax = Convert.ToString(sqlRead.Item("Fax")).Trim 'Fax
            bEMail = Convert.ToString(sqlRead.Item("EMail")).Trim 'EMail
            bAdrWeb = Convert.ToString(sqlRead.Item("AdrWeb")).Trim 'AdrWeb
            bZiro = Convert.ToString(sqlRead.Item("Ziro")).Trim 'Ziro
            bDanocen = Convert.ToString(sqlRead.Item("Danocen")).Trim 'Danocen
            bBanka = Convert.ToString(sqlRead.Item("Banka")).Trim 'Banka
            bBanka2 = Convert.ToString(sqlRead.Item("Banka2")).Trim 'Banka2
            bZiro2 = Convert.ToString(sqlRead.Item("Ziro2")).Trim 'Ziro2
            bTipKup = ObjVoStr(sqlRead.Item("TipKup")).Trim
            bSifReg = ObjVoStr(sqlRead.Item("Sifra_reg")).Trim 'Sifra_Reg
            bKdrugo1 = ObjVoStr(sqlRead.Item("Kdrugo1")).Trim
            bKdrugo2 = ObjVoStr(sqlRead.Item("Kdrugo2")).Trim
            bKdrugo3 = ObjVoStr(sqlRead.Item("Kdrugo3")).Trim
            bKdrugo4 = ObjVoStr(sqlRead.Item("Kdrugo4")).Trim
            bKdrugo5 = ObjVoStr(sqlRead.Item("Kdrugo5")).Trim
            bKdrugo6 = ObjVoStr(sqlRead.Item("Kdrugo6")).Trim
            bKdrugo7 = ObjVoStr(sqlRead.Item("Kdrugo7")).Trim
            bKdrugo11 = ObjVoStr(sqlRead.Item("Kdrugo11")).Trim 'KDrugo11
            bKdrugo12 = ObjVoStr(sqlRead.Item("Kdrugo12")).Trim 'KDrugo12
            ' Not trimmed. A stored code with trailing spaces therefore differs from the same code
            ' typed without them, which the Sifra_pat setter's comparison would treat as a change.
            bPatnik = ObjVoStr(sqlRead.Item("Sifra_Pat"))
            bPatnik2 = ObjVoStr(sqlRead.Item("Sifra_Pat2")) 'Sifra_Pat2
            bImaObj = ObjVoStr(sqlRead.Item("ImaObj")).Trim
            bImaBanka = ObjVoStr(sqlRead.Item("ImaBanka")).Trim
            bUces = ObjVoDec(sqlRead.Item("Uces"))
            bGrad = ObjVoStr(sqlRead.Item("Sifra_Grad"))
            bSopstvenik = ObjVoStr(sqlRead.Item("Sopstvenik"))
            bBrIzjava = ObjVoStr(sqlRead.Item("Brizjava")) 'Brizjava
            bLK = ObjVoStr(sqlRead.Item("LK")) 'LK
            bSopstvMat = ObjVoStr(sqlRead.Item("Sopst_mat"))
            bNivo = ObjVoStr(sqlRead.Item("Sifra_Nivo")).Trim
            bKojaSmetka = ObjVoStr(sqlRead.Item("Kojasmetka"))
            bRok_Dosp = ObjVoInt(sqlRead.Item("Rok_dosp"))
            bBrPoseti = ObjVoInt(sqlRead.Item("BrPoseti"))
            bUcesNivo = ObjVoDec(sqlRead.Item("uces_nivo"))
            bKasaNivo = ObjVoDec(sqlRead.Item("kasa_nivo"))
            bKasa = ObjVoDec(sqlRead.Item("Kasa"))
            bKojaCenaNivo = ObjVoStr(sqlRead.Item("KojaCenaNivo"))
            bRok_Dosp_Nivo = ObjVoInt(sqlRead.Item("Rok_dosp_nivo")) 'Rok_dosp_nivo
            bKojaCenaKom = ObjVoStr(sqlRead.Item("KojaCena"))
            bDirDistr = ObjVoStr(sqlRead.Item("DirDistr"))
            bZemaOd = ObjVoStr(sqlRead.Item("ZemaOd"))
            bKontakt = ObjVoStr(sqlRead.Item("Kontakt")) 'Kontakt
            bZabel = ObjVoStr(sqlRead.Item("Zabeleska")) 'Zabeleska
            bAktiven = ObjVoStr(sqlRead.Item("Aktiven")) 'Aktiven
            bDogovorBroj = ObjVoStr(sqlRead.Item("DogovorBroj"))
            bBrProdM = ObjVoInt(sqlRead.Item("BrProdMesta"))
            bAktBrProdM = ObjVoInt(sqlRead.Item("BrAktProdMesta"))
            bAltIme = ObjVoStr(sqlRead.Item("Alt_ImeKup")) 'Alt_ImeKup
            bAltAdresa = ObjVoStr(sqlRead.Item("Alt_Adresa")) 'Alt_Adresa
            bMozeIsporaka = ObjVoStr(sqlRead.Item("MozeIsporaka"))
            bGarancija = ObjVoStr(sqlRead.Item("Garancija")) 'Garancija
            bPrenesen = ObjVoStr(sqlRead.Item("Prenesen")) 'Prenesen
            bMatBr = ObjVoStr(sqlRead.Item("MatBr"))
            bSopstvAdr = ObjVoStr(sqlRead.Item("Sopst_adr")) 'Sopst_adr
            bSopstvMesto = ObjVoStr(sqlRead.Item("Sopst_mesto")) 'Sopst_mesto
            bForsUces = ObjVoStr(sqlRead.Item("ForsUces"))
            bSkrOznaka = ObjVoStr(sqlRead.Item("SkrOznaka"))
            bLimitDolzi = ObjVoDec(sqlRead.Item("Limit_Dolzi"))
            bPrioritet = ObjVoInt(sqlRead.Item("Prioritet"))
            bAneks1 = ObjVoStr(sqlRead.Item("Aneks1")) 'Aneks1
            bAneks2 = ObjVoStr(sqlRead.Item("Aneks2")) 'Aneks2
            bGod_Rabat = ObjVoDec(sqlRead.Item("God_Rabat"))
            bSpec_Rabat = ObjVoDec(sqlRead.Item("Spec_Rabat"))
            bM2 = ObjVoInt(sqlRead.Item("m2"))
            bSifra_Tip = ObjVoStr(sqlRead.Item("Sifra_Tip"))
            bSifra_VPJ = ObjVoStr(sqlRead.Item("Sifra_VPJ"))
            bRok_Dobav = ObjVoStr(sqlRead.Item("Rok_Dobav"))
            bUces_Kol = ObjVoDec(sqlRead.Item("Uces_Kol"))
            bMemoKup = ObjVoStr(sqlRead.Item("MemoKup")).Trim
            bPriv_Lice = ObjVoStr(sqlRead.Item("Priv_Lice")).Trim
            bTolerDenaDosp = ObjVoInt(sqlRead.Item("TolerDena_Dosp"))
            bIspMesto = ObjVoStr(sqlRead.Item("IspMesto")).Trim
            bKtoAnal = ObjVoStr(sqlRead.Item("Kto_Anal"))

            bEMail2 = Convert.ToString(sqlRead.Item("EMail2")).Trim
            bEMail3 = Convert.ToString(sqlRead.Item("EMail3")).Trim

            bSifra_Kom_Man = ObjVoStr(sqlRead.Item("Sifra_Kom_Man"))
            bSifra_Kom_Ref = ObjVoStr(sqlRead.Item("Sifra_Kom_Ref"))
            bTipCenaDatum = ObjVoStr(sqlRead.Item("TipCenaDatum"))

            bDatum_Kom_Poc = ObjVoDate(sqlRead.Item("Datum_Kom_Poc"))
            bDatum_Kom_Kr = ObjVoDate(sqlRead.Item("Datum_Kom_Kr"))


            bSifra_Kup_Sablon = ObjVoStr(sqlRead.Item("Sifra_Kup_Sablon"))

            bGLN = ObjVoStr(sqlRead.Item("GLN"))
            bPriemPoNar = ObjVoStr(sqlRead.Item("PriemPoNar"))

            ' The Ime_ columns are read only under ImeTugaSifra, matching the extra parameter
            ' ParamPodigni adds. Without the flag, the old names are cleared rather than left in
            ' place.
            If ImeTugaSifra Then
                tIme_Tip = ObjVoStr(sqlRead.Item("ImeTip"))
                tIme_VPJ = ObjVoStr(sqlRead.Item("Ime_VPJ"))
                tIme_Kdrugo1 = ObjVoStr(sqlRead.Item("Ime_1K"))
                tIme_Kdrugo2 = ObjVoStr(sqlRead.Item("Ime_2K"))
                tIme_Kdrugo3 = ObjVoStr(sqlRead.Item("Ime_3K"))
                tIme_Kdrugo4 = ObjVoStr(sqlRead.Item("Ime_4K"))
                tIme_Kdrugo5 = ObjVoStr(sqlRead.Item("Ime_5K"))
                tIme_Kdrugo6 = ObjVoStr(sqlRead.Item("Ime_6K"))
                tIme_Kdrugo7 = ObjVoStr(sqlRead.Item("Ime_7K"))
                tIme_Kdrugo11 = ObjVoStr(sqlRead.Item("Ime_11K"))
                tIme_Kdrugo12 = ObjVoStr(sqlRead.Item("Ime_12K"))
                tIme_Nivo = ObjVoStr(sqlRead.Item("ImeNivo"))
                tIme_Region = ObjVoStr(sqlRead.Item("ImeRegion"))
                tIme_Grad = ObjVoStr(sqlRead.Item("ImeGrad"))
                tIme_GTipKup = ObjVoStr(sqlRead.Item("ImeTipKup"))
            Else
                PrazniTugiSifri()
            End If

        Catch expKs As Exception

            MsgBox(expKs.Message & expKs.Source & expKs.GetBaseException.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' Read-only from outside. The key changes only through SmestiKluc, KlucReset, Smesti with
    ''' DaliSifra, or PostaviSifraKupKogaMoras.
    ''' </summary>
    Public ReadOnly Property Sifra_Kup() As String
        Get
            Return bSifra_Kup
        End Get
    End Property

    ''' <summary>
    ''' The common setter pattern: trim the value, compare it with the stored one, and only on a
    ''' real change assign it and call ObrabCepnat(True). Example: with "Abc" stored, setting " Abc
    ''' " trims to an equal value, so nothing happens.
    ''' </summary>
    Public Property ImeKup() As String
        Get
            Return bImeKup
        End Get
        Set(ByVal Value As String)
            If bImeKup <> Trim(Value) Then
                bImeKup = Trim(Value) : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property ImeKup2() As String
        Get
            Return bImeKup2
        End Get
        Set(ByVal Value As String)
            If bImeKup2 <> Trim(Value) Then
                bImeKup2 = Trim(Value) : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property AltImeKup() As String
        Get
            Return bAltIme
        End Get
        Set(ByVal Value As String)
            If bAltIme <> Trim(Value) Then
                bAltIme = Trim(Value) : ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike the name setters, the address is neither trimmed nor compared after trimming. "X" and
    ''' "X " count as different, and the spaces are stored.
    ''' </summary>
    Public Property Adresa() As String
        Get
            Return bAdresa
        End Get
        Set(ByVal Value As String)
            If bAdresa <> Value Then
                bAdresa = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Adresa2() As String
        Get
            Return bAdresa2
        End Get
        Set(ByVal Value As String)
            If bAdresa2 <> Value Then
                bAdresa2 = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property AltAdresa() As String
        Get
            Return bAltAdresa
        End Get
        Set(ByVal Value As String)
            If bAltAdresa <> Value Then
                bAltAdresa = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Posta() As String
        Get
            Return bPosta
        End Get
        Set(ByVal Value As String)
            If bPosta <> Trim(Value) Then
                bPosta = Trim(Value) : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property SMesto() As String
        Get
            Return bSMesto
        End Get
        Set(ByVal Value As String)
            If bSMesto <> Trim(Value) Then
                bSMesto = Trim(Value) : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Zemja() As String
        Get
            Return bZemja
        End Get
        Set(ByVal Value As String)
            If bZemja <> Trim(Value) Then
                bZemja = Trim(Value)
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property IspZemja() As String
        Get
            Return bIspZemja
        End Get
        Set(ByVal Value As String)
            If bIspZemja <> Trim(Value) Then
                bIspZemja = Trim(Value) : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Telefon() As String
        Get
            Return bTelefon
        End Get
        Set(ByVal Value As String)
            If bTelefon <> Trim(Value) Then
                bTelefon = Trim(Value)
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Telefon1() As String
        Get
            Return bTel1
        End Get
        Set(ByVal Value As String)
            If bTel1 <> Trim(Value) Then
                bTel1 = Trim(Value)
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' From Web down to Banka2, the setters assign directly. They do not trim, do not compare, and
    ''' never call ObrabCepnat, so changing these alone does not trigger that call.
    ''' </summary>
    Public Property Web() As String
        Get
            Return bAdrWeb
        End Get
        Set(ByVal Value As String)
            bAdrWeb = Value
        End Set
    End Property

    Public Property Fax() As String
        Get
            Return bFax
        End Get
        Set(ByVal Value As String)
            bFax = Value
        End Set
    End Property

    Public Property EMail() As String
        Get
            Return bEMail
        End Get
        Set(ByVal Value As String)
            bEMail = Value
        End Set
    End Property

    Public Property Ziro() As String
        Get
            Return bZiro
        End Get
        Set(ByVal Value As String)
            bZiro = Value
        End Set
    End Property

    Public Property Ziro2() As String
        Get
            Return bZiro2
        End Get
        Set(ByVal Value As String)
            bZiro2 = Value
        End Set
    End Property

    Public Property Danocen() As String
        Get
            Return bDanocen
        End Get
        Set(ByVal Value As String)
            bDanocen = Value
        End Set
    End Property

    Public Property Banka() As String
        Get
            Return bBanka
        End Get
        Set(ByVal Value As String)
            bBanka = Value
        End Set
    End Property

    Public Property Banka2() As String
        Get
            Return bBanka2
        End Get
        Set(ByVal Value As String)
            bBanka2 = Value
        End Set
    End Property

    ''' <summary>
    ''' TipKup, Sifra_Reg and the KDrugo setters also assign without calling ObrabCepnat. The KDrugo
    ''' text must convert through TxtVoInt when saved.
    ''' </summary>
    Public Property TipKup() As String
        Get
            Return bTipKup
        End Get
        Set(ByVal Value As String)
            bTipKup = Value
        End Set
    End Property

    Public Property Sifra_Reg() As String
        Get
            Return bSifReg
        End Get
        Set(ByVal Value As String)
            bSifReg = Value
        End Set
    End Property

    Public Property KDrugo1() As String
        Get
            Return bKdrugo1
        End Get
        Set(ByVal Value As String)
            bKdrugo1 = Value
        End Set
    End Property

    Public Property KDrugo2() As String
        Get
            Return bKdrugo2
        End Get
        Set(ByVal Value As String)
            bKdrugo2 = Value
        End Set
    End Property

    Public Property KDrugo3() As String
        Get
            Return bKdrugo3
        End Get
        Set(ByVal Value As String)
            bKdrugo3 = Value
        End Set
    End Property

    Public Property KDrugo4() As String
        Get
            Return bKdrugo4
        End Get
        Set(ByVal Value As String)
            bKdrugo4 = Value
        End Set
    End Property

    Public Property KDrugo5() As String
        Get
            Return bKdrugo5
        End Get
        Set(ByVal Value As String)
            bKdrugo5 = Value
        End Set
    End Property

    Public Property KDrugo6() As String
        Get
            Return bKdrugo6
        End Get
        Set(ByVal Value As String)
            bKdrugo6 = Value
        End Set
    End Property

    Public Property KDrugo7() As String
        Get
            Return bKdrugo7
        End Get
        Set(ByVal Value As String)
            bKdrugo7 = Value
        End Set
    End Property

    Public Property KDrugo11() As String
        Get
            Return bKdrugo11
        End Get
        Set(ByVal Value As String)
            bKdrugo11 = Value
        End Set
    End Property

    Public Property KDrugo12() As String
        Get
            Return bKdrugo12
        End Get
        Set(ByVal Value As String)
            bKdrugo12 = Value
        End Set
    End Property

    ''' <summary>
    ''' Loaded from the ImaObj column but never sent by ParamOpst, so the value can change only in
    ''' the database.
    ''' </summary>
    Public ReadOnly Property ImaObj() As String
        Get
            Return bImaObj
        End Get
    End Property

    ''' <summary>
    ''' Compared and stored untrimmed. DrugoReset sets it to "N", not empty.
    ''' </summary>
    Public Property ImaBanka() As String
        Get
            Return bImaBanka
        End Get
        Set(ByVal Value As String)
            If bImaBanka <> Value Then
                bImaBanka = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_pat() As String
        Get
            Return bPatnik
        End Get
        Set(ByVal Value As String)
            If bPatnik <> Value Then
                bPatnik = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_pat2() As String
        Get
            Return bPatnik2
        End Get
        Set(ByVal Value As String)
            If bPatnik2 <> Value Then
                bPatnik2 = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property UcesKom() As Decimal
        Get
            Return bUces
        End Get
        Set(ByVal Value As Decimal)
            If bUces <> Value Then
                bUces = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_grad() As String
        Get
            Return bGrad
        End Get
        Set(ByVal Value As String)
            If bGrad <> Value Then
                bGrad = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' From here through Prenesen, the setters compare the raw value but store it trimmed. Example:
    ''' with "X" stored, setting " X " counts as a change, so "X" is stored again and
    ''' ObrabCepnat(True) is still called.
    ''' </summary>
    Public Property Sopstvenik() As String
        Get
            Return bSopstvenik
        End Get
        Set(ByVal Value As String)
            If bSopstvenik <> Value Then
                bSopstvenik = Value.Trim : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Brizjava() As String
        Get
            Return bBrIzjava
        End Get
        Set(ByVal Value As String)
            If bBrIzjava <> Value Then
                bBrIzjava = Value.Trim : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property ForsUces() As String
        Get
            Return bForsUces
        End Get
        Set(ByVal Value As String)
            If bForsUces <> Value Then
                bForsUces = Value.Trim : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property SkrOznaka() As String
        Get
            Return bSkrOznaka
        End Get
        Set(ByVal Value As String)
            If bSkrOznaka <> Value Then
                bSkrOznaka = Value.Trim : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property LK() As String
        Get
            Return bLK
        End Get
        Set(ByVal Value As String)
            If bLK <> Value Then
                bLK = Value.Trim : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sopst_Mat() As String
        Get
            Return bSopstvMat
        End Get
        Set(ByVal Value As String)
            If bSopstvMat <> Value Then
                bSopstvMat = Value.Trim : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sopst_Adr() As String
        Get
            Return bSopstvAdr
        End Get
        Set(ByVal Value As String)
            If bSopstvAdr <> Value Then
                bSopstvAdr = Value.Trim : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sopst_Mesto() As String
        Get
            Return bSopstvMesto
        End Get
        Set(ByVal Value As String)
            If bSopstvMesto <> Value Then
                bSopstvMesto = Value.Trim : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_Nivo() As String
        Get
            Return bNivo
        End Get
        Set(ByVal Value As String)
            If bNivo <> Value Then
                bNivo = Value.Trim : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property KojaSmetka() As String
        Get
            Return bKojaSmetka
        End Get
        Set(ByVal Value As String)
            If bKojaSmetka <> Value Then
                bKojaSmetka = Value.Trim : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property KojaCenaKom() As String
        Get
            Return bKojaCenaKom
        End Get
        Set(ByVal Value As String)
            If bKojaCenaKom <> Value Then
                bKojaCenaKom = Value.Trim : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property DirDistr() As String
        Get
            Return bDirDistr
        End Get
        Set(ByVal Value As String)
            If bDirDistr <> Value Then
                bDirDistr = Value.Trim : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property ZemaOd() As String
        Get
            Return bZemaOd
        End Get
        Set(ByVal Value As String)
            If bZemaOd <> Value Then
                bZemaOd = Value.Trim : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property MatBr() As String
        Get
            Return bMatBr
        End Get
        Set(ByVal Value As String)
            If bMatBr <> Value Then
                bMatBr = Value.Trim : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Kontakt() As String
        Get
            Return bKontakt
        End Get
        Set(ByVal Value As String)
            If bKontakt <> Value Then
                bKontakt = Value.Trim : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Zabeleska() As String
        Get
            Return bZabel
        End Get
        Set(ByVal Value As String)
            If bZabel <> Value Then
                bZabel = Value.Trim : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Aktiven() As String
        Get
            Return bAktiven
        End Get
        Set(ByVal Value As String)
            If bAktiven <> Value Then
                bAktiven = Value.Trim : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property DogovorBroj() As String
        Get
            Return bDogovorBroj
        End Get
        Set(ByVal Value As String)
            If bDogovorBroj <> Value Then
                bDogovorBroj = Value.Trim : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property MozeIsporaka() As String
        Get
            Return bMozeIsporaka
        End Get
        Set(ByVal Value As String)
            If bMozeIsporaka <> Value Then
                bMozeIsporaka = Value.Trim : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Garancija() As String
        Get
            Return bGarancija
        End Get
        Set(ByVal Value As String)
            If bGarancija <> Value Then
                bGarancija = Value.Trim : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Aneks1() As String
        Get
            Return bAneks1
        End Get
        Set(ByVal Value As String)
            If bAneks1 <> Value Then
                bAneks1 = Value.Trim : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Aneks2() As String
        Get
            Return bAneks2
        End Get
        Set(ByVal Value As String)
            If bAneks2 <> Value Then
                bAneks2 = Value.Trim : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property God_Rabat() As Decimal
        Get
            Return bGod_Rabat
        End Get
        Set(ByVal Value As Decimal)
            If bGod_Rabat <> Value Then
                bGod_Rabat = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Spec_Rabat() As Decimal
        Get
            Return bSpec_Rabat
        End Get
        Set(ByVal Value As Decimal)
            If bSpec_Rabat <> Value Then
                bSpec_Rabat = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Trims without comparing and never calls ObrabCepnat.
    ''' </summary>
    Public Property MemoKup() As String
        Get
            Return bMemoKup
        End Get
        Set(ByVal Value As String)
            bMemoKup = Value.Trim
        End Set
    End Property

    Public Property Prenesen() As String
        Get
            Return bPrenesen
        End Get
        Set(ByVal Value As String)
            If bPrenesen <> Value Then
                bPrenesen = Value.Trim : ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The Nivo values (KasaNivo, UcesNivo, KojaCenaNivo, Rok_Dosp_Nivo) come only from the reader
    ''' and are not sent when saving.
    ''' </summary>
    Public ReadOnly Property KasaNivo() As Decimal
        Get
            Return bKasaNivo
        End Get
    End Property

    Public ReadOnly Property UcesNivo() As Decimal
        Get
            Return bUcesNivo
        End Get
    End Property

    Public ReadOnly Property KojaCenaNivo() As String
        Get
            Return bKojaCenaNivo
        End Get
    End Property

    Public Property Kasa() As Decimal
        Get
            Return bKasa
        End Get
        Set(ByVal Value As Decimal)
            If bKasa <> Value Then
                bKasa = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The integer setters compare with the stored value, so setting the same number makes no
    ''' ObrabCepnat call.
    ''' </summary>
    Public Property Rok_Dosp() As Integer
        Get
            Return bRok_Dosp
        End Get
        Set(ByVal Value As Integer)
            If Value <> bRok_Dosp Then
                bRok_Dosp = Value : ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property BrPoseti() As Integer
        Get
            Return bBrPoseti
        End Get
        Set(ByVal Value As Integer)
            If Value <> bBrPoseti Then
                bBrPoseti = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property BrProdM() As Integer
        Get
            Return bBrProdM
        End Get
        Set(ByVal Value As Integer)
            If Value <> bBrProdM Then
                bBrProdM = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property BrAktProdM() As Integer
        Get
            Return bAktBrProdM
        End Get
        Set(ByVal Value As Integer)
            If Value <> bAktBrProdM Then
                bAktBrProdM = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property M2() As Integer
        Get
            Return bM2
        End Get
        Set(ByVal Value As Integer)
            If Value <> bM2 Then
                bM2 = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stored untrimmed. ParamOpst trims only for its NULL check, so a value of spaces is kept in
    ''' memory but saved as NULL.
    ''' </summary>
    Public Property Priv_Lice() As String
        Get
            Return bPriv_Lice
        End Get
        Set(ByVal Value As String)
            If Value <> bPriv_Lice Then
                bPriv_Lice = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public ReadOnly Property Rok_Dosp_Nivo() As Integer
        Get
            Return bRok_Dosp_Nivo
        End Get
    End Property

    ''' <summary>
    ''' The getter returns the internal array itself, so editing its elements through the result
    ''' changes this object's bank list without calling ObrabCepnat. The setter copies element by
    ''' element into a new array, so the caller's array stays separate afterwards. Nothing clears
    ''' the list, and a zero-length array gives an empty one.
    ''' </summary>
    Public Property KBankiSite() As KBankiStr()
        Get
            Return acKBankiStr
        End Get
        Set(ByVal Value As KBankiStr())

            Dim wMaks As Integer, wi As Integer

            If Value Is Nothing Then acKBankiStr = Nothing : Return
            wMaks = UBound(Value)

            ReDim acKBankiStr(wMaks)
            For wi = 0 To wMaks
                acKBankiStr(wi) = Value(wi)
            Next
        End Set
    End Property

    Public Property LimitDolzi() As Decimal
        Get
            Return bLimitDolzi
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bLimitDolzi Then
                bLimitDolzi = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Prioritet() As Integer
        Get
            Return bPrioritet
        End Get
        Set(ByVal Value As Integer)
            If Value <> bPrioritet Then
                bPrioritet = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sifra_Tip and Sifra_VPJ are trimmed without a change check or an ObrabCepnat call. An empty
    ''' value is saved as NULL.
    ''' </summary>
    Public Property Sifra_Tip() As String
        Get
            Return bSifra_Tip
        End Get
        Set(ByVal Value As String)
            bSifra_Tip = Value.Trim
        End Set
    End Property

    Public Property Sifra_VPJ() As String
        Get
            Return bSifra_VPJ
        End Get
        Set(ByVal Value As String)
            bSifra_VPJ = Value.Trim
        End Set
    End Property

    Public Property Rok_Dobav() As String
        Get
            Return bRok_Dobav
        End Get
        Set(ByVal Value As String)
            bRok_Dobav = Value
        End Set
    End Property

    Public Property Uces_Kol() As Decimal

        Get
            Return bUces_Kol
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bUces_Kol Then
                bUces_Kol = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Compares both sides trimmed but stores the untrimmed value. Example: with "100" stored,
    ''' setting "100 " counts as equal, so "100" stays. Setting "200 " stores "200 " with its space.
    ''' </summary>
    Public Property Kto_Anal() As String
        Get
            Return bKtoAnal
        End Get
        Set(ByVal Value As String)
            If Value.Trim <> bKtoAnal.Trim Then
                bKtoAnal = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

#Region "Tugi sifri"
    ''' <summary>
    ''' These names are filled only by a load made with ImeTugaSifra set; otherwise they are empty.
    ''' </summary>
    Public ReadOnly Property ImeTip() As String
        Get
            Return tIme_Tip
        End Get
    End Property

    Public ReadOnly Property Ime_VPJ() As String
        Get
            Return tIme_VPJ
        End Get
    End Property

    Public ReadOnly Property Ime_KDrugo1() As String
        Get
            Return tIme_Kdrugo1
        End Get
    End Property

    Public ReadOnly Property Ime_KDrugo2() As String
        Get
            Return tIme_Kdrugo2
        End Get
    End Property

    Public ReadOnly Property Ime_KDrugo3() As String
        Get
            Return tIme_Kdrugo3
        End Get
    End Property

    Public ReadOnly Property Ime_KDrugo4() As String
        Get
            Return tIme_Kdrugo4
        End Get
    End Property

    Public ReadOnly Property Ime_KDrugo5() As String
        Get
            Return tIme_Kdrugo5
        End Get
    End Property

    Public ReadOnly Property Ime_KDrugo6() As String
        Get
            Return tIme_Kdrugo6
        End Get
    End Property

    Public ReadOnly Property Ime_KDrugo7() As String
        Get
            Return tIme_Kdrugo7
        End Get
    End Property

    Public ReadOnly Property Ime_KDrugo11() As String
        Get
            Return tIme_Kdrugo11
        End Get
    End Property

    Public ReadOnly Property Ime_KDrugo12() As String
        Get
            Return tIme_Kdrugo12
        End Get
    End Property

    Public ReadOnly Property Ime_Nivo() As String
        Get
            Return tIme_Nivo
        End Get
    End Property

    Public ReadOnly Property Ime_Region() As String
        Get
            Return tIme_Region
        End Get
    End Property

    Public ReadOnly Property Ime_Grad() As String
        Get
            Return tIme_Grad
        End Get
    End Property

    Public ReadOnly Property Ime_GTipKup() As String
        Get
            Return tIme_GTipKup
        End Get
    End Property

#End Region
    ''' <summary>
    ''' The getter returns the internal array. The setter reuses the existing array when the lengths
    ''' match, otherwise it allocates one of the new length, then copies every element. Example: a
    ''' 3-element value into a 3-element array overwrites it in place; a zero-length value gives
    ''' ReDim to -1, an empty array. No ObrabCepnat call is made.
    ''' </summary>
    Public Property KomintPat() As String()
        Get
            Return bacKomintPat
        End Get
        Set(ByVal Value As String())

            Dim wMaks As Integer

            If Value Is Nothing Then bacKomintPat = Nothing : Return
            wMaks = Value.Length

            If bacKomintPat Is Nothing OrElse bacKomintPat.Length <> wMaks Then
                ReDim bacKomintPat(wMaks - 1)
            End If

            Array.Copy(Value, bacKomintPat, wMaks)

        End Set
    End Property

    ''' <summary>
    ''' Must be set before the load, because PodigniSlika checks it first and otherwise leaves
    ''' bImaseSlika False.
    ''' </summary>
    Public Property DigniSlikaDali() As Boolean
        Get
            Return bDigniSlikaDali
        End Get
        Set(ByVal Value As Boolean)
            bDigniSlikaDali = Value
        End Set
    End Property

    ''' <summary>
    ''' Always calls ObrabCepnat, even for the same array. After a loaded picture, setting Nothing
    ''' makes the next update delete the stored picture, since bImaseSlika is True, and write none.
    ''' </summary>
    Public Property Slika() As Byte()
        Get
            Return bSlika
        End Get
        Set(ByVal Value As Byte())
            bSlika = Value
            ObrabCepnat(True) 'Mislam deka ova e dovolno
        End Set
    End Property

    ''' <summary>
    ''' Trims first, then compares, so a value differing only in outer spaces makes no change.
    ''' </summary>
    Public Property IspMesto() As String
        Get
            Return bIspMesto
        End Get
        Set(ByVal Value As String)
            Dim Trimmiraj As String = Trim(Value)
            If bIspMesto <> Trimmiraj Then bIspMesto = Trimmiraj : ObrabCepnat(True)
        End Set
    End Property

    ''' <summary>
    ''' EMail2 and EMail3 assign directly, with no trim and no ObrabCepnat call.
    ''' </summary>
    Public Property EMail2() As String
        Get
            Return bEMail2
        End Get
        Set(ByVal Value As String)
            bEMail2 = Value
        End Set
    End Property


    Public Property GLN() As String
        Get
            Return bGLN
        End Get
        Set(ByVal Value As String)
            If bGLN <> Value Then bGLN = Value : ObrabCepnat(True)
        End Set
    End Property

    Public Property EMail3() As String
        Get
            Return bEMail3
        End Get
        Set(ByVal Value As String)
            bEMail3 = Value
        End Set
    End Property

    ''' <summary>
    ''' Kept as a string here but sent as an integer through ObjVoInt; an empty string means NULL.
    ''' </summary>
    Public Property Sifra_Kom_Man() As String
        Get
            Return bSifra_Kom_Man
        End Get
        Set(ByVal Value As String)
            If bSifra_Kom_Man <> Value Then bSifra_Kom_Man = Value : ObrabCepnat(True)
        End Set
    End Property

    Public Property Sifra_Kom_Ref() As String
        Get
            Return bSifra_Kom_Ref
        End Get
        Set(ByVal Value As String)
            If bSifra_Kom_Ref <> Value Then bSifra_Kom_Ref = Value : ObrabCepnat(True)
        End Set
    End Property

    Public Property TipCenaDatum() As String
        Get
            Return bTipCenaDatum
        End Get
        Set(ByVal Value As String)
            If bTipCenaDatum <> Value Then bTipCenaDatum = Value : ObrabCepnat(True)
        End Set
    End Property

    ''' <summary>
    ''' The date setters compare full date and time values, so the same day at a different time
    ''' counts as a change.
    ''' </summary>
    Public Property Datum_Kom_Poc() As DateTime
        Get
            Return bDatum_Kom_Poc
        End Get
        Set(ByVal Value As DateTime)
            If bDatum_Kom_Poc <> Value Then bDatum_Kom_Poc = Value : ObrabCepnat(True)
        End Set
    End Property

    Public Property Datum_Kom_Kr() As DateTime
        Get
            Return bDatum_Kom_Kr
        End Get
        Set(ByVal Value As DateTime)
            If bDatum_Kom_Kr <> Value Then bDatum_Kom_Kr = Value : ObrabCepnat(True)
        End Set
    End Property

    Public Property Sifra_Kup_Sablon() As String
        Get
            Return bSifra_Kup_Sablon
        End Get
        Set(ByVal Value As String)
            If bSifra_Kup_Sablon <> Value Then bSifra_Kup_Sablon = Value : ObrabCepnat(True)
        End Set
    End Property


    Public Property PriemPoNar() As String
        Get
            Return bPriemPoNar
        End Get
        Set(ByVal Value As String)
            If bPriemPoNar <> Value Then bPriemPoNar = Value : ObrabCepnat(True)
        End Set
    End Property


    Public Shared Function ProveriDuplDanocen(ByVal bDanocen As String, ByVal Sifra_Kup As String, ByRef NajdenKup As String) As Boolean
        Dim mCmd As New SqlCommand
        mCmd.Connection = cn : mCmd.CommandType = CommandType.StoredProcedure

        If bDanocen <> "" Then
            With mCmd
                .CommandText = "sp_ProvKupIstDanocen"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Danocen", bDanocen))
                .Parameters.Add(New SqlParameter("@Sifra_KupTek", Sifra_Kup))
                .Parameters.Add(New SqlParameter("@Sifra_Kup", SqlDbType.Char, 6))
                .Parameters.Item("@Sifra_Kup").Direction = ParameterDirection.Output
                .Parameters.Item("@Sifra_Kup").Value = ""
                .ExecuteNonQuery()
                NajdenKup = ObjVoStr(.Parameters.Item("@Sifra_Kup").Value)
                If NajdenKup <> "" Then Return False
            End With
        End If
        Return True
    End Function

    ''' <summary>
    ''' Works like ProveriDuplDanocen but checks MatBr through sp_ProvKupIstMatBr, with the same
    ''' return values and the same output parameter.
    ''' </summary>
    Public Shared Function ProveriDuplMaticen(ByVal bMatBr As String, ByVal Sifra_Kup As String, ByRef NajdenKup As String) As Boolean
        Dim mCmd As New SqlCommand
        mCmd.Connection = cn : mCmd.CommandType = CommandType.StoredProcedure

        If bMatBr <> "" Then
            With mCmd
                .CommandText = "sp_ProvKupIstMatBr"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@MatBr", bMatBr))
                .Parameters.Add(New SqlParameter("@Sifra_KupTek", Sifra_Kup))
                .Parameters.Add(New SqlParameter("@Sifra_Kup", SqlDbType.Char, 6))
                .Parameters.Item("@Sifra_Kup").Direction = ParameterDirection.Output
                .Parameters.Item("@Sifra_Kup").Value = ""
                .ExecuteNonQuery()
                NajdenKup = ObjVoStr(.Parameters.Item("@Sifra_Kup").Value)
            End With
            If NajdenKup <> "" Then Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Sets the key directly, without SrediSifra or ObrabCepnat, and leaves every other field
    ''' untouched.
    ''' </summary>
    Public Sub PostaviSifraKupKogaMoras(ByVal Sifra_Kup As String)
        bSifra_Kup = Sifra_Kup
    End Sub

    ''' <summary>
    ''' Zero doubles as "not set", because ParamOpst sends 0 as NULL.
    ''' </summary>
    Public Property TolerDenaDosp() As Integer
        Get
            Return bTolerDenaDosp
        End Get
        Set(ByVal Value As Integer)
            If Value <> bTolerDenaDosp Then
                bTolerDenaDosp = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Loads a new instance through Podigni with PodigniOpcii.Postoecki, which also runs the
    ''' child-row loads, and returns only its name. When the load fails, the result is "".
    ''' DigniSlikaDali is never set on this instance, so no picture is read.
    ''' </summary>
    Public Shared Function ImeDaj(ByVal wSifra_Kup As String) As String

        Dim NasaGreskaa As Greski
        Dim wKup As New BazaKomint
        If wKup.Podigni(wSifra_Kup, PodigniOpcii.Postoecki, NasaGreskaa) Then
            Return (wKup.ImeKup)
        Else
            Return ("")
        End If

    End Function

End Class
