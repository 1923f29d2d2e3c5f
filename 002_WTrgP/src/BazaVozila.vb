' Extends the article record with vehicle data: identification, dimensions, axle loads, seating,
' engine and emission values, owner contact, warranty date and the buyer key. Every value lives in
' a private b-field behind a public property. SmestiVoz fills the fields from the first row of
' SP_PodigniVozila. The save, update and delete hooks put ParamKluc (key) and, for insert and
' update, ParamOpst (all data) onto a command supplied by the caller and run one stored procedure
' each. The Fors_SP_Zacuvaj flag makes an update run the insert procedure instead. The shared
' GoImaLi asks the database whether a vehicle key exists.
Option Strict On
Option Explicit On 

Public Class BazaVozila
    Inherits WTrgP.BazaArtikl

    ''' <summary>
    ''' When True, IzmeniExtraDodatno sends an update through sp_ZacuvajVozila instead of
    ''' sp_IzmeniVozila. It is set only through the write-only Fors_SP_Zacuvaj property and cleared
    ''' only by DrugoReset.
    ''' </summary>
    Dim bFors_SP_Zacuvaj As Boolean = False

    Dim bSifra_Art As String
    Dim bKomOznaka As String
    Dim bTehnOznaka As String
    Dim bVarijIzvedba As String
    Dim bKateg_ESE As String
    Dim bKateg_MKS As String
    Dim bBrSasija As String
    Dim bBrMotor As String

    Dim bGodProiz As Integer
    Dim bGodModel As Integer
    Dim bSilaMotor As Decimal
    Dim bKubiciMotor As Decimal
    Dim bNosivost As Decimal
    Dim bMasaKgr As Decimal

    Dim bDolzina As Integer
    Dim bSirina As Integer
    Dim bVisina As Integer
    Dim bRastoj_Oski As Integer
    Dim bOptovar_Oski1 As Integer
    Dim bOptovar_Oski2 As Integer
    Dim bBrojOskiPrikl As Integer
    Dim bMaxMasaPrikl1 As Decimal
    Dim bMaxMasaPrikl2 As Decimal
    Dim bDozvPnevm1 As Decimal
    Dim bDozvPnevm2 As Decimal
    Dim bMestaSedenje As Integer
    Dim bMestaStoenje As Integer
    Dim bMestaLezenje As Integer
    Dim bMaxBrzina As Integer
    Dim bRegistracija As String
    Dim bBrojVrati As Integer

    Dim bSopstv As String
    Dim bAdresa As String
    Dim bTel As String

    Dim bDatum_Gar As Date
    Dim bSifra_Kup As String


    Dim bOznakaOdobr As String
    Dim bPotvrdaSoobr As String
    Dim bDozvPnevm As String
    Dim bTipMotor As String
    Dim bVrteziMin As Integer
    Dim bVrteziBucava As Integer
    Dim bBucava As Integer
    Dim bSila_Masa As Decimal

    Dim bCO2 As Decimal
    Dim bPocKM As String
    Dim bPoteklo As String

    ''' <summary>
    ''' Fixed internal name for this article kind, overriding the base value.
    ''' </summary>
    Public Overrides Function InternoIme() As String
        Return "Vozila"
    End Function

    ''' <summary>
    ''' Full reset: clears the vehicle fields, then the insert-on-update flag, then hands over to
    ''' the base reset. The flag is cleared here and not in ResetPodKlasi, so only this path drops a
    ''' pending forced insert.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        CistoResetDrugo1()
        bFors_SP_Zacuvaj = False
        MyBase.DrugoReset()
    End Sub

    ''' <summary>
    ''' Subclass hook for the base reset. It clears the vehicle fields only and leaves
    ''' Fors_SP_Zacuvaj as it was.
    ''' </summary>
    Protected Overrides Sub ResetPodKlasi()
        CistoResetDrugo1()
    End Sub

    ''' <summary>
    ''' Returns every vehicle field to its empty state: strings to "", numbers to 0 and the warranty
    ''' date to today. Keeping strings at "" rather than Nothing matters because ParamOpst calls
    ''' Trim on owner, address, phone and buyer key.
    ''' </summary>
    Private Sub CistoResetDrugo1()

        bKomOznaka = ""
        bTehnOznaka = ""
        bVarijIzvedba = ""
        bKateg_ESE = ""
        bKateg_MKS = ""
        bBrSasija = ""
        bBrMotor = ""

        bGodProiz = 0
        bGodModel = 0
        bSilaMotor = 0
        bKubiciMotor = 0
        bNosivost = 0
        bMasaKgr = 0
        bDolzina = 0
        bSirina = 0
        bVisina = 0
        bRastoj_Oski = 0
        bOptovar_Oski1 = 0
        bOptovar_Oski2 = 0
        bBrojOskiPrikl = 0
        bMaxMasaPrikl1 = 0
        bMaxMasaPrikl2 = 0
        bDozvPnevm1 = 0
        bDozvPnevm2 = 0
        bMestaSedenje = 0
        bMestaStoenje = 0
        bMestaLezenje = 0
        bMaxBrzina = 0
        bBrojVrati = 0

        bRegistracija = ""
        bSopstv = ""
        bAdresa = ""
        bTel = ""
        bDatum_Gar = Date.Today
        bSifra_Kup = ""


        bOznakaOdobr = ""
        bPotvrdaSoobr = ""
        bDozvPnevm = ""
        bTipMotor = ""
        bVrteziMin = 0
        bVrteziBucava = 0
        bBucava = 0
        bSila_Masa = 0
        bCO2 = 0
        bPocKM = ""
        bPoteklo = ""

    End Sub


    ''' <summary>
    ''' Loads the vehicle row for Sifra on the given connection and copies it into the fields
    ''' through SmestiVoz. Any exception is shown in a message box and swallowed, so the caller gets
    ''' no failure signal. The fields then keep whatever values they held before the call, or those
    ''' SmestiVoz had already set.
    ''' </summary>
    Protected Overrides Sub PodigniExtraDodatno(ByVal Sifra As String, ByVal cnTek As SqlClient.SqlConnection)
        Dim retval As Integer
        Dim MojCmd As New SqlClient.SqlCommand
        Dim Uspeh As Boolean
        Dim sqlRead As SqlClient.SqlDataReader
        Try
            With MojCmd
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_PodigniVozila"
                .Parameters.Clear()

                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", Sifra))
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                ' The reader stays open on cnTek until it is closed below, so no other command can
                ' use that connection in between.
                sqlRead = .ExecuteReader

                retval = Convert.ToInt32(.Parameters("@Greska").Value)

            End With

            ' SmestiVoz reads only the first row. It does nothing if the procedure returns no
            ' rows.
            SmestiVoz(sqlRead)

            sqlRead.Close()
        Catch e As Exception
            Uspeh = False
            ' Shows the innermost exception's text followed by the outer message. Nothing is
            ' rethrown.
            MessageBox.Show(e.GetBaseException().ToString() & " " & e.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Insert hook. It reuses the caller's command, so the connection, any transaction and
    ''' CommandType.StoredProcedure must already be set on MojCmd. Only the parameters and procedure
    ''' name are replaced here. Errors from ExecuteNonQuery are not caught and reach the caller. On
    ''' success it always returns True.
    ''' </summary>
    Protected Overrides Function ZacuvajExtraDodatno(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        With MojCmd
            ' Clearing first is needed because the same command object is shared with the base
            ' class's own steps. Leftover parameters would be sent to this procedure.
            .Parameters.Clear()
            .CommandText = "sp_ZacuvajVozila"

            ParamKluc(MojCmd)
            ParamOpst(MojCmd)

            .ExecuteNonQuery()

        End With

        Return True
    End Function

    ''' <summary>
    ''' Adds the single key parameter, taken from the inherited Sifra_Art value. Insert, update and
    ''' delete all identify the vehicle by this parameter alone.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        MojCmd.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", Konv.ObjVoStr(Sifra_Art)))
    End Sub

    ''' <summary>
    ''' Adds one parameter per vehicle field. With a stored-procedure command, SqlClient binds these
    ''' by name, so the order of the Add calls does not matter but every name must match the
    ''' procedure. Owner, address, phone and buyer key are trimmed before sending, which requires
    ''' them to be non-Nothing.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)


        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@KOmOznaka", bKomOznaka))
            .Parameters.Add(New SqlClient.SqlParameter("@VarijIzvedba", bVarijIzvedba))
            .Parameters.Add(New SqlClient.SqlParameter("@Kateg_ESE", bKateg_ESE))
            .Parameters.Add(New SqlClient.SqlParameter("@Kateg_MKS", bKateg_MKS))
            .Parameters.Add(New SqlClient.SqlParameter("@BrSasija", bBrSasija))
            .Parameters.Add(New SqlClient.SqlParameter("@BrMotor", bBrMotor))

            .Parameters.Add(New SqlClient.SqlParameter("@GodProiz", bGodProiz))
            .Parameters.Add(New SqlClient.SqlParameter("@GodModel", bGodModel))
            .Parameters.Add(New SqlClient.SqlParameter("@SilaMotor", bSilaMotor))
            .Parameters.Add(New SqlClient.SqlParameter("@KubiciMotor", bKubiciMotor))
            .Parameters.Add(New SqlClient.SqlParameter("@Nosivost", bNosivost))
            .Parameters.Add(New SqlClient.SqlParameter("@MasaKgr", bMasaKgr))

            .Parameters.Add(New SqlClient.SqlParameter("@Dolzina", bDolzina))
            .Parameters.Add(New SqlClient.SqlParameter("@Sirina", bSirina))
            .Parameters.Add(New SqlClient.SqlParameter("@Visina", bVisina))
            .Parameters.Add(New SqlClient.SqlParameter("@Rastoj_Oski", bRastoj_Oski))
            .Parameters.Add(New SqlClient.SqlParameter("@Optovar_Oski1", bOptovar_Oski1))
            .Parameters.Add(New SqlClient.SqlParameter("@optovar_oski2", bOptovar_Oski2))
            .Parameters.Add(New SqlClient.SqlParameter("@BrojOskiPrikl", bBrojOskiPrikl))
            .Parameters.Add(New SqlClient.SqlParameter("@MaxMasaPrikl1", bMaxMasaPrikl1))
            .Parameters.Add(New SqlClient.SqlParameter("@MaxMasaPrikl2", bMaxMasaPrikl2))
            .Parameters.Add(New SqlClient.SqlParameter("@DozvPnevm1", bDozvPnevm1))

            .Parameters.Add(New SqlClient.SqlParameter("@DozvPnevm2", bDozvPnevm2))
            .Parameters.Add(New SqlClient.SqlParameter("@MestaSedenje", bMestaSedenje))
            .Parameters.Add(New SqlClient.SqlParameter("@MestaStoenje", bMestaStoenje))
            .Parameters.Add(New SqlClient.SqlParameter("@MestaLezenje", bMestaLezenje))
            .Parameters.Add(New SqlClient.SqlParameter("@MaxBrzina", bMaxBrzina))
            .Parameters.Add(New SqlClient.SqlParameter("@Registracija", bRegistracija))
            ' Goes through the TehnOznaka property and Konv.ObjVoStr instead of reading
            ' bTehnOznaka directly. The property only returns that field.
            .Parameters.Add(New SqlClient.SqlParameter("@TehnOznaka", Konv.ObjVoStr(TehnOznaka)))
            .Parameters.Add(New SqlClient.SqlParameter("@BrojVrati", bBrojVrati))

            .Parameters.Add(New SqlClient.SqlParameter("@Sopstvenik", bSopstv.Trim))
            .Parameters.Add(New SqlClient.SqlParameter("@Adresa", bAdresa.Trim))
            .Parameters.Add(New SqlClient.SqlParameter("@Telefon", bTel.Trim))

            ' Sent as a full Date. After a reset, it is today's date, not an empty value.
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Garanc", bDatum_Gar))

            .Parameters.Add(New SqlClient.SqlParameter("@OznakaOdobr", bOznakaOdobr))
            .Parameters.Add(New SqlClient.SqlParameter("@PotvrdaSoobr", bPotvrdaSoobr))
            .Parameters.Add(New SqlClient.SqlParameter("@DozvPnevm", bDozvPnevm))
            .Parameters.Add(New SqlClient.SqlParameter("@TipMotor", bTipMotor))
            .Parameters.Add(New SqlClient.SqlParameter("@VrteziMin", bVrteziMin))
            .Parameters.Add(New SqlClient.SqlParameter("@VrteziBucava", bVrteziBucava))
            .Parameters.Add(New SqlClient.SqlParameter("@Bucava", bBucava))
            .Parameters.Add(New SqlClient.SqlParameter("@Sila_Masa", bSila_Masa))

            .Parameters.Add(New SqlClient.SqlParameter("@CO2", bCO2))
            .Parameters.Add(New SqlClient.SqlParameter("@Poc_KM", bPocKM))
            .Parameters.Add(New SqlClient.SqlParameter("@Poteklo", bPoteklo))

            ' The buyer key is sent only when it is non-blank after trimming. For example, "  " or
            ' "" leaves @Sifra_Kup off the command entirely, while " K1 " is sent as "K1".
            If bSifra_Kup.Trim() <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", bSifra_Kup.Trim))
            End If
        End With
    End Sub

    ''' <summary>
    ''' Copies the current row of an open reader into the fields without going through the setters,
    ''' so ObrabCepnat is not called while loading. The seven identification strings are trimmed.
    ''' The rest of the strings are stored as read.
    ''' </summary>
    Protected Sub SmestiVoz(ByVal sqlRead As SqlClient.SqlDataReader)
        Try
            ' Only the first row is consumed. If Read returns False, every field keeps its
            ' previous value.
            If sqlRead.Read Then

                bKomOznaka = Konv.ObjVoStr(sqlRead("KomOznaka")).Trim
                bTehnOznaka = Konv.ObjVoStr(sqlRead("tehnOznaka")).Trim
                bVarijIzvedba = Konv.ObjVoStr(sqlRead("VarijIzvedba")).Trim
                bKateg_ESE = Konv.ObjVoStr(sqlRead("Kateg_ESE")).Trim
                bKateg_MKS = Konv.ObjVoStr(sqlRead("Kateg_MKS")).Trim
                bBrSasija = Konv.ObjVoStr(sqlRead("BrSasija")).Trim
                bBrMotor = Konv.ObjVoStr(sqlRead("BrMOtor")).Trim

                bGodProiz = Konv.ObjVoInt(sqlRead("GodProiz"))
                bGodModel = Konv.ObjVoInt(sqlRead("GodModel"))
                bSilaMotor = Konv.ObjVoDec(sqlRead("SilaMotor"))
                bKubiciMotor = Konv.ObjVoDec(sqlRead("KubiciMotor"))
                bNosivost = Konv.ObjVoDec(sqlRead("Nosivost"))
                bMasaKgr = Konv.ObjVoDec(sqlRead("MasaKgr"))
                bDolzina = Konv.ObjVoInt(sqlRead("Dolzina"))
                bSirina = Konv.ObjVoInt(sqlRead("Sirina"))
                bVisina = Konv.ObjVoInt(sqlRead("Visina"))
                bRastoj_Oski = Konv.ObjVoInt(sqlRead("Rastoj_Oski"))
                bOptovar_Oski1 = Konv.ObjVoInt(sqlRead("Optovar_oski1"))
                bOptovar_Oski2 = Konv.ObjVoInt(sqlRead("Optovar_Oski2"))
                bBrojOskiPrikl = Konv.ObjVoInt(sqlRead("BrojOskiPrikl"))
                ' Column names differ in letter case from the procedure's output, for example
                ' "MAxMAsaPrikl1". SqlDataReader's name lookup falls back to a case-insensitive
                ' match, so these still resolve.
                bMaxMasaPrikl1 = Konv.ObjVoDec(sqlRead("MAxMAsaPrikl1"))
                bMaxMasaPrikl2 = Konv.ObjVoDec(sqlRead("MAxMAsaPrikl2"))
                bDozvPnevm1 = Konv.ObjVoDec(sqlRead("DozvPNevm1"))
                bDozvPnevm2 = Konv.ObjVoDec(sqlRead("DozvPnevm2"))
                bMestaSedenje = Konv.ObjVoInt(sqlRead("MestaSedenje"))
                bMestaStoenje = Konv.ObjVoInt(sqlRead("MestaStoenje"))
                bMestaLezenje = Konv.ObjVoInt(sqlRead("MestaLezenje"))
                bMaxBrzina = Konv.ObjVoInt(sqlRead("MaxBrzina"))
                bRegistracija = Konv.ObjVoStr(sqlRead("Registracija"))
                bBrojVrati = Konv.ObjVoInt(sqlRead("BrojVrati"))

                bSopstv = Konv.ObjVoStr(sqlRead("Sopstvenik"))
                bAdresa = Konv.ObjVoStr(sqlRead("Adresa"))
                bTel = Konv.ObjVoStr(sqlRead("Telefon"))
                bDatum_Gar = Konv.ObjVoDate(sqlRead("Datum_Garanc"))

                bOznakaOdobr = Konv.ObjVoStr(sqlRead("OznakaOdobr"))
                bPotvrdaSoobr = Konv.ObjVoStr(sqlRead("PotvrdaSoobr"))
                bDozvPnevm = Konv.ObjVoStr(sqlRead("DozvPnevm"))
                bTipMotor = Konv.ObjVoStr(sqlRead("TipMotor"))
                bVrteziMin = Konv.ObjVoInt(sqlRead("VrteziMin"))
                bVrteziBucava = Konv.ObjVoInt(sqlRead("VrteziBucava"))
                bBucava = Konv.ObjVoInt(sqlRead("Bucava"))
                bSila_Masa = Konv.ObjVoDec(sqlRead("Sila_Masa"))

                bCO2 = Konv.ObjVoDec(sqlRead("CO2"))
                bPocKM = Konv.ObjVoStr(sqlRead("Poc_KM"))
                bPoteklo = Konv.ObjVoStr(sqlRead("Poteklo"))


                ' The buyer key is read last, so a failure on any earlier column leaves it
                ' unchanged.
                bSifra_Kup = Konv.ObjVoStr(sqlRead("Sifra_Kup"))


            End If
        Catch x As Exception
            ' Exceptions are shown and swallowed. Fields assigned before the failing column keep
            ' their new values, so the object can be partly loaded.
            MsgBox(x.Message & x.Source & x.GetBaseException().ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Update hook. If the forced-insert flag is set, the whole call is delegated to
    ''' ZacuvajExtraDodatno and sp_IzmeniVozila is never run. Otherwise it uses the same key and
    ''' data parameters as the insert, on the caller's prepared command.
    ''' </summary>
    Protected Overrides Function IzmeniExtraDodatno(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        If bFors_SP_Zacuvaj Then
            Return ZacuvajExtraDodatno(MojCmd)
        End If

        With MojCmd
            .Parameters.Clear()
            .CommandText = "sp_IzmeniVozila"

            ParamKluc(MojCmd)
            ParamOpst(MojCmd)

            .ExecuteNonQuery()

        End With

        Return True
    End Function

    ''' <summary>
    ''' Delete hook. It runs sp_BrisiVozila with only the key parameter on the caller's command. Its
    ''' name suggests it runs before the base delete, and it returns True unless ExecuteNonQuery
    ''' throws.
    ''' </summary>
    Protected Overrides Function BrisiExtraDodatnoNajprvo(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        With MojCmd
            .Parameters.Clear()
            .CommandText = "sp_BrisiVozila"

            ParamKluc(MojCmd)

            .ExecuteNonQuery()

        End With

        Return True
    End Function

    ''' <summary>
    ''' Each setter below assigns the field and calls ObrabCepnat(True) only when the new value
    ''' differs. Reassigning the current value therefore has no side effect.
    ''' </summary>
    Public Property KomOznaka() As String
        Get
            Return bKomOznaka
        End Get
        Set(ByVal Value As String)
            ' VB string comparison treats Nothing as "". Setting Nothing while the field holds ""
            ' counts as no change and is ignored.
            If (Value <> bKomOznaka) Then
                bKomOznaka = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property TehnOznaka() As String
        Get
            Return bTehnOznaka
        End Get
        Set(ByVal Value As String)
            If (Value <> bTehnOznaka) Then
                bTehnOznaka = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property VarijIzvedba() As String
        Get
            Return bVarijIzvedba
        End Get
        Set(ByVal Value As String)
            If (Value <> bVarijIzvedba) Then
                bVarijIzvedba = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Kateg_ESE() As String
        Get
            Return bKateg_ESE
        End Get
        Set(ByVal Value As String)
            If (Value <> bKateg_ESE) Then
                bKateg_ESE = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Kateg_MKS() As String
        Get
            Return bKateg_MKS
        End Get
        Set(ByVal Value As String)
            If (Value <> bKateg_MKS) Then
                bKateg_MKS = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property BrSasija() As String
        Get
            Return bBrSasija
        End Get
        Set(ByVal Value As String)
            If (Value <> bBrSasija) Then
                bBrSasija = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property BrMotor() As String
        Get
            Return bBrMotor
        End Get
        Set(ByVal Value As String)
            If (Value <> bBrMotor) Then
                bBrMotor = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property GodProiz() As Integer
        Get
            Return bGodProiz
        End Get
        Set(ByVal Value As Integer)
            If (Value <> bGodProiz) Then
                bGodProiz = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property GodModel() As Integer
        Get
            Return bGodModel
        End Get
        Set(ByVal Value As Integer)
            If (Value <> bGodModel) Then
                bGodModel = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike most setters, this one has no change check, so ObrabCepnat(True) runs even when the
    ''' same value is assigned. The other unchecked setters are KubiciMotor, Nosivost, MasaKgr,
    ''' MaxMasaPrikl1, MaxMasaPrikl2, DozvPnevm1 and DozvPnevm2.
    ''' </summary>
    Public Property SilaMotor() As Decimal
        Get
            Return bSilaMotor
        End Get
        Set(ByVal Value As Decimal)
            bSilaMotor = Value : ObrabCepnat(True)
        End Set
    End Property

    Public Property KubiciMotor() As Decimal
        Get
            Return bKubiciMotor
        End Get
        Set(ByVal Value As Decimal)
            bKubiciMotor = Value : ObrabCepnat(True)
        End Set
    End Property

    Public Property Nosivost() As Decimal
        Get
            Return bNosivost
        End Get
        Set(ByVal Value As Decimal)
            bNosivost = Value : ObrabCepnat(True)
        End Set
    End Property

    Public Property MasaKgr() As Decimal
        Get
            Return bMasaKgr
        End Get
        Set(ByVal Value As Decimal)
            bMasaKgr = Value : ObrabCepnat(True)
        End Set
    End Property

    Public Property Dolzina() As Integer
        Get
            Return bDolzina
        End Get
        Set(ByVal Value As Integer)
            If (Value <> bDolzina) Then
                bDolzina = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sirina() As Integer
        Get
            Return bSirina
        End Get
        Set(ByVal Value As Integer)
            If (Value <> bSirina) Then
                bSirina = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Visina() As Integer
        Get
            Return bVisina
        End Get
        Set(ByVal Value As Integer)
            If (Value <> bVisina) Then
                bVisina = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Rastoj_Oski() As Integer
        Get
            Return bRastoj_Oski
        End Get
        Set(ByVal Value As Integer)
            If (Value <> bRastoj_Oski) Then
                bRastoj_Oski = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Optovar_Oski1() As Integer
        Get
            Return bOptovar_Oski1
        End Get
        Set(ByVal Value As Integer)
            If (Value <> bOptovar_Oski1) Then
                bOptovar_Oski1 = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Optovar_Oski2() As Integer
        Get
            Return bOptovar_Oski2
        End Get
        Set(ByVal Value As Integer)
            If (Value <> bOptovar_Oski2) Then
                bOptovar_Oski2 = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property BrojOskiPrikl() As Integer
        Get
            Return bBrojOskiPrikl
        End Get
        Set(ByVal Value As Integer)
            If (Value <> bBrojOskiPrikl) Then
                bBrojOskiPrikl = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property MaxMasaPrikl1() As Decimal
        Get
            Return bMaxMasaPrikl1
        End Get
        Set(ByVal Value As Decimal)
            bMaxMasaPrikl1 = Value : ObrabCepnat(True)
        End Set
    End Property

    Public Property MaxMasaPrikl2() As Decimal
        Get
            Return bMaxMasaPrikl2
        End Get
        Set(ByVal Value As Decimal)
            bMaxMasaPrikl2 = Value : ObrabCepnat(True)
        End Set
    End Property

    Public Property DozvPnevm1() As Decimal
        Get
            Return bDozvPnevm1
        End Get
        Set(ByVal Value As Decimal)
            bDozvPnevm1 = Value : ObrabCepnat(True)
        End Set
    End Property

    Public Property DozvPnevm2() As Decimal
        Get
            Return bDozvPnevm2
        End Get
        Set(ByVal Value As Decimal)
            bDozvPnevm2 = Value : ObrabCepnat(True)
        End Set
    End Property

    Public Property MestaSedenje() As Integer
        Get
            Return bMestaSedenje
        End Get
        Set(ByVal Value As Integer)
            If (Value <> bMestaSedenje) Then
                bMestaSedenje = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property MestaStoenje() As Integer
        Get
            Return bMestaStoenje
        End Get
        Set(ByVal Value As Integer)
            If (Value <> bMestaStoenje) Then
                bMestaStoenje = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property MestaLezenje() As Integer
        Get
            Return bMestaLezenje
        End Get
        Set(ByVal Value As Integer)
            If (Value <> bMestaLezenje) Then
                bMestaLezenje = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property MaxBrzina() As Integer
        Get
            Return bMaxBrzina
        End Get
        Set(ByVal Value As Integer)
            If (Value <> bMaxBrzina) Then
                bMaxBrzina = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Registracija() As String
        Get
            Return bRegistracija
        End Get
        Set(ByVal Value As String)
            If (Value <> bRegistracija) Then
                bRegistracija = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sopstvenik() As String
        Get
            Return bSopstv
        End Get
        Set(ByVal Value As String)
            If (Value <> bSopstv) Then
                bSopstv = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_Kup() As String
        Get
            Return bSifra_Kup
        End Get
        Set(ByVal Value As String)
            If (Value <> bSifra_Kup) Then
                bSifra_Kup = Value : ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Adresa() As String
        Get
            Return bAdresa
        End Get
        Set(ByVal Value As String)
            If (Value <> bAdresa) Then
                bAdresa = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Telefon() As String
        Get
            Return bTel
        End Get
        Set(ByVal Value As String)
            If (Value <> bTel) Then
                bTel = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Datum_Garanc() As Date
        Get
            Return bDatum_Gar
        End Get
        Set(ByVal Value As Date)
            If (Value <> bDatum_Gar) Then
                bDatum_Gar = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property OznakaOdobr() As String
        Get
            Return bOznakaOdobr
        End Get
        Set(ByVal Value As String)
            If (Value <> bOznakaOdobr) Then
                bOznakaOdobr = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property PotvrdaSoobr() As String
        Get
            Return bPotvrdaSoobr
        End Get
        Set(ByVal Value As String)
            If (Value <> bPotvrdaSoobr) Then
                bPotvrdaSoobr = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property DozvPnevm() As String
        Get
            Return bDozvPnevm
        End Get
        Set(ByVal Value As String)
            If (Value <> bDozvPnevm) Then
                bDozvPnevm = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property TipMotor() As String
        Get
            Return bTipMotor
        End Get
        Set(ByVal Value As String)
            If (Value <> bTipMotor) Then
                bTipMotor = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property VrteziMin() As Integer
        Get
            Return bVrteziMin
        End Get
        Set(ByVal Value As Integer)
            If (Value <> bVrteziMin) Then
                bVrteziMin = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property VrteziBucava() As Integer
        Get
            Return bVrteziBucava
        End Get
        Set(ByVal Value As Integer)
            If (Value <> bVrteziBucava) Then
                bVrteziBucava = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Bucava() As Integer
        Get
            Return bBucava
        End Get
        Set(ByVal Value As Integer)
            If (Value <> bBucava) Then
                bBucava = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' This decimal setter does compare before assigning, unlike SilaMotor and the other unchecked
    ''' decimal setters.
    ''' </summary>
    Public Property Sila_Masa() As Decimal
        Get
            Return bSila_Masa
        End Get
        Set(ByVal Value As Decimal)
            If (Value <> bSila_Masa) Then
                bSila_Masa = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property CO2() As Decimal
        Get
            Return bCO2
        End Get
        Set(ByVal Value As Decimal)
            If (Value <> bCO2) Then
                bCO2 = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The comparison uses the untrimmed value, but the trimmed value is stored. With "ABC" stored,
    ''' assigning "ABC " passes the check, stores "ABC" again and still calls ObrabCepnat(True). A
    ''' Nothing value that differs from the field reaches Trim and throws.
    ''' </summary>
    Public Property Poc_KM() As String
        Get
            Return bPocKM
        End Get
        Set(ByVal Value As String)
            If (Value <> bPocKM) Then
                bPocKM = Value.Trim() : ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same trim-after-compare behavior as Poc_KM.
    ''' </summary>
    Public Property Poteklo() As String
        Get
            Return bPoteklo
        End Get
        Set(ByVal Value As String)
            If (Value <> bPoteklo) Then
                bPoteklo = Value.Trim() : ObrabCepnat(True)
            End If
        End Set
    End Property


    ''' <summary>
    ''' Write-only switch read by IzmeniExtraDodatno to turn the next update into an insert. It
    ''' stays set until DrugoReset runs.
    ''' </summary>
    Public WriteOnly Property Fors_SP_Zacuvaj() As Boolean
        Set(ByVal Value As Boolean)
            bFors_SP_Zacuvaj = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored and sent to sp_ZacuvajVozila and sp_IzmeniVozila like the other fields.
    ''' </summary>
    Public Property BrojVrati() As Integer
        Get
            Return bBrojVrati
        End Get
        Set(ByVal Value As Integer)
            If (Value <> bBrojVrati) Then
                bBrojVrati = Value : ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Copies another vehicle's descriptive data into this object, mostly by writing b-fields
    ''' directly from the other object's properties. Direct field writes skip the change check and
    ''' ObrabCepnat. The key Sifra_Art is not copied, so this object keeps its own identity.
    ''' Datum_Garanc, OznakaOdobr, PotvrdaSoobr, DozvPnevm, TipMotor, VrteziMin, VrteziBucava,
    ''' Bucava, Sila_Masa, CO2 and BrojVrati are not copied and keep their current values.
    ''' wDrugoVozilo must not be Nothing.
    ''' </summary>
    Public Sub KopirajOdDrugObjekt(ByVal wDrugoVozilo As BazaVozila)

        With wDrugoVozilo
            ' The name goes straight into the inherited field, while EdM is assigned through a
            ' member without the b prefix.
            bImeArt = .ImeArt
            EdM = .EdM

            bKomOznaka = .KomOznaka
            bTehnOznaka = .TehnOznaka
            bVarijIzvedba = .VarijIzvedba
            bKateg_ESE = .Kateg_ESE
            bKateg_MKS = .Kateg_MKS
            bBrSasija = .BrSasija
            bBrMotor = .BrMotor

            bGodProiz = .GodProiz
            bGodModel = .GodModel
            bSilaMotor = .SilaMotor
            bKubiciMotor = .KubiciMotor
            bNosivost = .Nosivost
            bMasaKgr = .MasaKgr
            bDolzina = .Dolzina
            bSirina = .Sirina
            bVisina = .Visina
            bRastoj_Oski = .Rastoj_Oski
            bOptovar_Oski1 = .Optovar_Oski1
            bOptovar_Oski2 = .Optovar_Oski2
            bBrojOskiPrikl = .BrojOskiPrikl
            bMaxMasaPrikl1 = .MaxMasaPrikl1
            bMaxMasaPrikl2 = .MaxMasaPrikl2
            bDozvPnevm1 = .DozvPnevm1
            bDozvPnevm2 = .DozvPnevm2
            bMestaSedenje = .MestaSedenje
            bMestaStoenje = .MestaStoenje
            bMestaLezenje = .MestaLezenje
            bMaxBrzina = .MaxBrzina
            bRegistracija = .Registracija

            bSopstv = .Sopstvenik
            bAdresa = .Adresa
            bTel = .Telefon

            ' The buyer key is copied as stored, untrimmed. ParamOpst trims it at save time.
            bSifra_Kup = .Sifra_Kup


            ' These inherited members are assigned by name rather than through b-fields.
            RokKontrDali = .RokKontrDali
            Drugo1 = .Drugo1
            Drugo2 = .Drugo2
            Drugo3 = .Drugo3
            Drugo4 = .Drugo4
            DrgPodel = .DrgPodel

            bPocKM = .Poc_KM
            bPoteklo = .Poteklo


            ' Display names held in t-prefixed inherited fields are copied along with the codes
            ' below. The copy shows the same lookup texts without reloading them.
            tImeDrugo1 = .ImeDrugo1
            tImeDrugo2 = .ImeDrugo2
            tImeDrugo3 = .ImeDrugo3
            tImeDrugo4 = .ImeDrugo4
            tImeBrand = .ImeBrand

            ' Tariff, subgroup and the bSifKom value are copied as codes from the other object's
            ' matching properties.
            bSifTar = .Sifra_Tar
            bSifPodg = .Sifra_podg
            bSifKom = .Kto
            tImeDobav = .ImeDobav
            tImePodgrupa = .ImePodgrupa
            tImeTar = .ImeTarifa
        End With

    End Sub

    ''' <summary>
    ''' Asks SP_Ima_Li_Vozilo how many vehicles have the key wSifVozilo and returns True only for a
    ''' count above zero. It runs on the shared connection modPrv.cn, which must be open. A count of
    ''' 2 gives True, while 0, a negative count or any exception gives False.
    ''' </summary>
    Public Shared Function GoImaLi(ByVal wSifVozilo As String) As Boolean
        Dim Greska As Integer = 0
        Dim MojCmd As New SqlClient.SqlCommand
        Dim Uspeh As Boolean
        Try
            With MojCmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_Ima_Li_Vozilo"
                ' Shared method, so it cannot use an instance connection. It always goes through
                ' the module-level connection.
                .Connection = modPrv.cn
                .Parameters.Clear()

                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", wSifVozilo))
                .Parameters.Add(New SqlClient.SqlParameter("@KolkuGiIma", SqlDbType.Int))
                ' The count comes back in an output parameter rather than a result set, so
                ' ExecuteNonQuery is enough.
                .Parameters("@KolkuGiIma").Direction = ParameterDirection.Output

                .ExecuteNonQuery()

                ' Greska starts at 0 and is assigned only here. If anything above throws, it stays
                ' 0 and the method reports False.
                Greska = Konv.ObjVoInt(MojCmd.Parameters("@KolkuGiIma").Value)

            End With
        Catch e As Exception
            Uspeh = False
            ' The error is shown to the user and not rethrown. A failed lookup looks the same to
            ' callers as a missing vehicle.
            MessageBox.Show(e.GetBaseException().ToString() & " " & e.Message)
        End Try
        If Greska <= 0 Then Return False
        Return True
    End Function




End Class
