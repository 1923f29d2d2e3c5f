' Loads one KatArt row and its child rows into fields, checks them, and writes them back through
' SQL Server stored procedures. Loading goes through ParamPodigni, which normalises the key and
' prepares sp_PodigniMatic, then Smesti for the main columns and PodigniDodatno for the child
' rows: ABARKOD rows, priority codes, the package Nom, the image, characteristics, KatVelicBoja
' and OEM rows. Saving fills the main procedure's parameters from ParamZaednicki through ParamNov
' or ParamIzm, then writes child rows in DodatnoNov. An edit runs DodatnoBrisi before DodatnoNov,
' so every child row is rewritten from the current arrays. Many paths are switched by TekParam
' flags, and the bBese* fields keep the prices as loaded so NaknadniObr can tell which of them
' changed.
Imports WTrgP.Konv, WTrgP.UnvMater, WTrgP.tSaldo
Imports WTrgP.BazaKlasi.BazaElement


Public Class BazaArtikl
    Inherits BazaOpstObj
    ''' <summary>
    ''' Default value for bRokTra. DrugoReset uses it, and so does Smesti when Rok_Tra is NULL.
    ''' NapraviDatumVreme always pairs it with a midnight time.
    ''' </summary>
    Private Const DEFROK As String = "01/01/2000"
    ''' <summary>
    ''' Key of the row. It is set by SmestiKluc, by Smesti when DaliSifra is true, and by
    ''' PostaviSifraArtKogaMoras. Only KlucReset clears it, so DrugoReset leaves the key in place.
    ''' Every child-row save, delete and check in this class is keyed on it.
    ''' </summary>
    Private bSifra_Art As String
    Protected bImeArt, bImeArt2, bEdM, bAltEdM As String
    Protected bSifTar As String
    Protected bMatUsl As String
    Protected bMakProiz As String
    Protected bDaliSurov As String
    Protected bSifPodg As String
    Protected bSifDiv As String
    Protected bSifKom As String
    Protected bLokac As String
    Protected bPopustM As String
    Protected bNom As String
    Private bMarza, bMinS, bMaxS, bOptS, bVolumen, bKoef, bProcKalo As Decimal
    Private bCarBroj As String
    Private bImabroevi, bImakomerc As Integer
    Private bTezina As Single
    Private bBruto As Decimal
    Private bKolkuDrg As Single
    ''' <summary>
    ''' Current prices. Smesti copies Dogcena, MalCena and GotCena, with Fakturna and SpeCena, into
    ''' the bBese* snapshot so that NaknadniObr can detect changes. PCena4 to PCena6 have no
    ''' snapshot and are never compared.
    ''' </summary>
    Private bDogcena, bMalCena, bGotCena, bSpeCena, bPCena4, bPCena5, bPCena6 As Decimal
    Private bAktiven As String
    Private bSifraAmb As String
    ''' <summary>
    ''' Child ABARKOD entries. After DrugoReset, or a load that found no rows, this holds one blank
    ''' entry rather than none. Every save filter and check skips a blank Nom, so that entry never
    ''' reaches the database and never counts as a duplicate.
    ''' </summary>
    Private bBarKodiDrg() As ABarKod
    ''' <summary>
    ''' Sifra_VPJ values written by ZacuvajKatPriorVidObj. DrugoReset makes it a zero-length array
    ''' and the setter can make it Nothing; in both cases the save loop writes nothing.
    ''' </summary>
    Private bKatPriorVidObj() As String
    Private bDrgPodel As String
    Private bIskluci As String
    Private bRabatDali As String
    Private bAltSifra As String
    Private bAltIme As String
    Private bAltIme2 As String
    Private bPDA_Ime As String
    ''' <summary>
    ''' DrugoReset sets this to DaNe.Da. VoRed runs the database duplicate check in ProverkiBarKod
    ''' only while it holds that value.
    ''' </summary>
    Private bProveriIstBarKod As DaNe
    Private bNabavna, bFakturna, bSpecRabat As Decimal
    Private bSpecRabatOd, bSpecRabatDo As Date
    Private bUces As Decimal
    Private bDrugo1, bDrugo2, bDrugo3, bDrugo4, bDrugo5, bDrugo6, bDrugo7 As String
    Private bSodrziEd, bProcAlkoh As Decimal
    Private bRokKontrDali As String
    Private bPrenesen As String
    Private bRokTra As DateTime
    Private bRokTraDen As Int32
    Private bImaPaleta As Decimal
    ''' <summary>
    ''' Prices as Smesti read them; DrugoReset sets them to zero. NaknadniObr compares the current
    ''' prices with these values. For an object that was never loaded, every non-zero price
    ''' therefore counts as changed.
    ''' </summary>
    Private bBeseDogcena, bBeseMalCena, bBeseGotCena, bBeseFaktCena, bBeseSpeCena As Decimal
    Private bSif_Depoz_Amb As String
    Private bSifraKHier As String
    Private bKtoAnal As String
    Private bDeklArt As String
    Private bBarKodPakuv As String
    ''' <summary>
    ''' Gates ZacuvajNomPakuv, BrisiBarKodPakuv and PodigniBarKodPakuv together. Only the write-only
    ''' TrebaBarKodPakuv property sets it, and DrugoReset does not touch it, so the setting survives
    ''' a reset.
    ''' </summary>
    Private bTrebaBarKodPakuv As Boolean = False
    Private bVoPDA As String
    ''' <summary>
    ''' When false, PodigniSlika skips the image query and bSlika keeps whatever it held. DrugoReset
    ''' does not clear it, so a caller sets it once before loading.
    ''' </summary>
    Private bDigniSlikaDali As Boolean
    ''' <summary>
    ''' True only after PodigniSlika has read an image row. BrisiKatSliki deletes the stored image
    ''' only in that case. ZacuvajSlika also needs it before comparing bSlika with the loaded bytes.
    ''' </summary>
    Private bImaseSlika As Boolean
    Private bSlika() As Byte
    ''' <summary>
    ''' The image bytes as loaded. IstiLiSe compares them with bSlika, so saving an untouched image
    ''' keeps the existing bVerSlika value.
    ''' </summary>
    Private bBeseSlika() As Byte
    Private bVerSlika As String
    Private bSifra_ATC As String
    ''' <summary>
    ''' bSifVelSkala, bForsVelic and bForsBoi start as "" so that the trimming getter and
    ''' comparisons never meet Nothing. They are read and written only while TekParam.DaliPelveLin
    ''' is "D".
    ''' </summary>
    Private bSifVelSkala As String = ""
    Private bForsVelic As String = ""
    Private bForsBoi As String = ""
    Private bSifra_Zemja As Int32
    Private bTip_Etalon As String = ""
    Private bKolic_Etalon As Decimal
    Private bDenZaRokIspor As Int32
    Private bBrivalin As Decimal
    ''' <summary>
    ''' One row of sp_ZacuvajKatKarakt / sp_PodigniKatKarakt. An entry with Sifra_Karakt 0 and a
    ''' blank Karakt counts as empty and is not written.
    ''' </summary>
    Public Structure Karakteristiki
        Dim Sifra_Karakt As Int16
        Dim Karakt As String
    End Structure
    ''' <summary>
    ''' One row of the KatartOEM procedures. ZacuvajOEM writes the Sifra_Art held in each entry, not
    ''' bSifra_Art. ProverkiKatartOEM refuses two entries with the same OEMBroj.
    ''' </summary>
    Public Structure KatartOemStru
        Dim Sifra_Art, OEMBroj, OpisOEM As String
        Dim RbrOEM As Int32
    End Structure

    Private bKarakt() As Karakteristiki
    Private bacKatartOEM() As KatartOemStru

    ''' <summary>
    ''' Raised last in DrugoReset and from DodatnoRaise, so handlers always read fields that already
    ''' hold their new values.
    ''' </summary>
    Public Event DodeliOdObj()

    ''' <summary>
    ''' Names from joined columns. Smesti fills them only when ImeTugaSifra is true; otherwise
    ''' PrazniTugiSifri blanks them. They are exposed through read-only Ime* properties and never
    ''' sent back to the database.
    ''' </summary>
    Private tImeGrupa As String
    Protected tImePodgrupa As String
    Protected tImeBrand As String
    Protected tImeDobav As String
    Protected tImeDrugo1 As String
    Protected tImeDrugo2 As String
    Protected tImeDrugo3 As String
    Protected tImeDrugo4 As String
    Protected tImeDrugo5 As String
    Protected tImeDrugo6 As String
    Protected tImeDrugo7 As String
    Protected tImeDivizija As String
    Protected tImeTar As String
    Private bAvtNar As String
    Private bSifra_TipArtZal As String
    Private bSifra_LayOutUnit As String
    Private bPrivLabel As String
    Private bKategArt As String
    Private bIzvorNab As String
    Private bSeVodiNaZaliha As String
    Private bBlokadaPopust As String
    Private bSifra_Pat_Man As String
    Private bSifra_Pat_Ref As String
    Private bTipEtiketa As String
    Private bSirina As String
    Private bVisina As String
    Private bDolzina As String
    Private bPodTipUsl As String
    Private bMultiFaktorNar As Integer
    Private bSifra_Art_Sablon As String
    ''' <summary>
    ''' Validity windows. DrugoReset opens each one at Date.Today and closes it at a constant
    ''' far-future date. Smesti reads them through ObjVoDate, and ParamZaednicki always sends all of
    ''' them.
    ''' </summary>
    Private bDatum_Art_Poc, bDatum_Art_Kr, bDatum_Art_MozeNar_Poc, bDatum_Art_MozeNar_Kr As DateTime
    Private bStatusArt As String
    Private bSezonski As String
    Private bDatum_Art_MozePriem_Poc, bDatum_Art_MozePriem_Kr As DateTime
    Private bBroj_PresmGrupa As Integer
    Private bPromotiven As String
    Private bCarProcKata As Decimal
    Private bGrupaGrOrg As Integer
    Private bGrupaMarza As Integer
    Private bDenIspor As String
    Private bPoteklo As String
    Private bCena, bSostojba As Decimal
    Private bDolzinaPak, bSirinaPak, bVisinaPak As String
    Private bDolzinaPal, bSirinaPal, bVisinaPal As String
    Private bProizvoditel As String
    Private bAmbalaza As String

    Public Overrides Function InternoIme() As String
        Return "KatArt"
    End Function
    ''' <summary>
    ''' Clears only the key. Every other field is reset separately by DrugoReset.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifra_Art = ""

    End Sub
    ''' <summary>
    ''' Stores the key exactly as given, with no trimming or padding.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_Art = Sifra
    End Sub
    ''' <summary>
    ''' Returns every non-key field to its default. ResetPodKlasi runs first so a subclass can reset
    ''' its own state. The fields here follow, and DodeliOdObj is raised last so handlers see the
    ''' defaults. bDigniSlikaDali, bTrebaBarKodPakuv and the key are left unchanged.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        Call ResetPodKlasi()
        bImeArt = ""
        bImeArt2 = ""
        bEdM = ""
        bAltEdM = ""
        bSifTar = ""
        bMatUsl = ""
        bMakProiz = ""
        ' Two flags start non-blank: bDaliSurov is "T" and bPopustM is "N". A fresh object sends
        ' these values unless a caller changes them.
        bDaliSurov = "T"
        bCarBroj = ""
        bSifPodg = ""
        bSifDiv = ""
        bSifKom = ""
        bLokac = ""
        bPopustM = "N"
        bTezina = 0.0
        bBruto = 0
        bKolkuDrg = 0.0
        bImakomerc = 0
        bDrgPodel = ""
        bImabroevi = 0
        bDogcena = 0
        bMalCena = 0
        bGotCena = 0
        bSpeCena = 0
        bPCena4 = 0
        bPCena5 = 0
        bPCena6 = 0
        bAktiven = ""
        bMarza = 0
        bMinS = 0
        bMaxS = 0
        bOptS = 0
        bVolumen = 0.0
        bKoef = 0.0
        bProcKalo = 0.0
        bNom = ""
        bIskluci = ""
        bRabatDali = ""
        bAltSifra = ""
        bAltIme = ""
        bAltIme2 = ""
        bPDA_Ime = ""
        bNabavna = 0
        bFakturna = 0
        bSpecRabat = 0
        ' Both ends of this window start at the same constant value that Smesti uses for a NULL
        ' SpecRabatOd or SpecRabatDo.
        bSpecRabatOd = NapraviDatumVreme("01/01/1980", "00:00:00")
        bSpecRabatDo = NapraviDatumVreme("01/01/1980", "00:00:00")
        bSodrziEd = 0
        bProcAlkoh = 0
        bUces = 0
        bRokKontrDali = ""
        bPrenesen = ""
        '' podgotovka za bezbroj Barkodovi
        ReDim bBarKodiDrg(0)
        ' Leaves one blank entry, the same shape SmestiBarKodovi produces for an article without
        ' ABARKOD rows. Its blank Nom keeps it out of every save path and every duplicate check.
        With bBarKodiDrg(0)
            .Nom = ""
            .Drugo2 = ""
            .Ime_2 = ""
            .ZaKolic = 0
            .CenaPak = 0
            .OpisPak = ""
        End With
        bProveriIstBarKod = DaNe.Da
        bDrugo1 = ""
        bDrugo2 = ""
        bDrugo3 = ""
        bDrugo4 = ""
        bDrugo5 = ""
        bDrugo6 = ""
        bDrugo7 = ""
        bSifraAmb = ""
        bRokTra = NapraviDatumVreme(DEFROK, "00:00:00")
        bRokTraDen = 0
        bImaPaleta = 0
        bVoPDA = ""
        bBeseDogcena = 0
        bBeseMalCena = 0
        bBeseGotCena = 0
        bBeseFaktCena = 0
        bBeseSpeCena = 0
        bSif_Depoz_Amb = ""
        bSifraKHier = ""
        bKtoAnal = ""
        bDeklArt = ""
        bBarKodPakuv = ""
        ' ReDim to -1 gives a zero-length array, so ZacuvajKatPriorVidObj loops zero times.
        ReDim bKatPriorVidObj(-1)
        bImaseSlika = False
        ' With bSlika Nothing, ZacuvajSlika returns at once, so a reset object writes no image
        ' row.
        bSlika = Nothing
        bBeseSlika = Nothing
        bVerSlika = ""
        bSifra_ATC = ""
        bSifVelSkala = ""
        bForsVelic = ""
        bForsBoi = ""

        bAvtNar = ""
        bSifra_TipArtZal = ""
        bSifra_LayOutUnit = ""
        bPrivLabel = ""
        bKategArt = ""
        bIzvorNab = ""
        bSeVodiNaZaliha = ""
        bBlokadaPopust = ""
        bSifra_Pat_Man = ""
        bSifra_Pat_Ref = ""
        bTipEtiketa = ""
        bSirina = ""
        bVisina = ""
        bDolzina = ""
        ' With DM5 "D" these fields get constant non-blank defaults, and ParamZaednicki sends them
        ' as values. Otherwise they stay blank and ParamZaednicki sends DBNull for each of them.
        If TekParam.DM5 = "D" Then
            bPodTipUsl = "9"
            bSezonski = "N"
            bKategArt = "0"
            bBlokadaPopust = "N"
            bStatusArt = "D"
            bSeVodiNaZaliha = "D"
            bPromotiven = "N"
        Else
            bKategArt = ""
            bBlokadaPopust = ""
            bPodTipUsl = ""
            bSezonski = ""
            bStatusArt = ""
            bSeVodiNaZaliha = ""
            bPromotiven = ""
        End If
        bMultiFaktorNar = 0
        bSifra_Art_Sablon = ""
        ' Start dates take today's date, and end dates take one constant far-future date, through
        ' NapraviDatumVreme at midnight.
        bDatum_Art_Poc = Date.Today
        bDatum_Art_Kr = NapraviDatumVreme("31/12/2050", "00:00:00")
        bDatum_Art_MozeNar_Poc = Date.Today
        bDatum_Art_MozeNar_Kr = NapraviDatumVreme("31/12/2050", "00:00:00")
        If TekParam.DM5 <> "D" Then bStatusArt = ""
        bDatum_Art_MozePriem_Poc = Date.Today
        bDatum_Art_MozePriem_Kr = NapraviDatumVreme("31/12/2050", "00:00:00")
        bBroj_PresmGrupa = 0
        bCarProcKata = 0
        bDenIspor = ""
        bPoteklo = ""
        bGrupaGrOrg = 0
        bGrupaMarza = 0
        bSifra_Zemja = 0
        bTip_Etalon = ""
        bKolic_Etalon = 0
        bDenZaRokIspor = 0
        bBrivalin = 0
        bCena = 0
        bSostojba = 0

        bDolzinaPak = ""
        bSirinaPak = ""
        bVisinaPak = ""
        bDolzinaPal = ""
        bSirinaPal = ""
        bVisinaPal = ""
        bProizvoditel = ""
        bAmbalaza = ""

        '' Podgotovka za tugi sifri
        Call PrazniTugiSifri()
        ' bKarakt keeps one default entry with code 0. bacKatartOEM becomes a zero-length array,
        ' so ZacuvajOEM and ProverkiKatartOEM loop zero times until rows are loaded or assigned.
        ReDim bKarakt(0)
        ReDim bacKatartOEM(-1)
        RaiseEvent DodeliOdObj()
    End Sub
    ''' <summary>
    ''' Hook for subclasses, called first by DrugoReset. It is empty in this class.
    ''' </summary>
    Protected Overridable Sub ResetPodKlasi()
    End Sub
    ''' <summary>
    ''' Blanks all joined names. DrugoReset uses it, and so does Smesti when ImeTugaSifra is false,
    ''' so names from an earlier article never survive a reload.
    ''' </summary>
    Private Sub PrazniTugiSifri()
        tImeGrupa = ""
        tImePodgrupa = ""
        tImeBrand = ""
        tImeDobav = ""
        tImeDrugo1 = ""
        tImeDrugo2 = ""
        tImeDrugo3 = ""
        tImeDrugo4 = ""
        tImeDrugo5 = ""
        tImeDrugo6 = ""
        tImeDrugo7 = ""
        tImeDivizija = ""
        tImeTar = ""
    End Sub
    ''' <summary>
    ''' Lets the base class trigger DodeliOdObj. In VB only the declaring class can raise its own
    ''' event.
    ''' </summary>
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()

    End Sub
    ''' <summary>
    ''' Writes every child row after the main row through the caller's command object, so all writes
    ''' share its connection and its Transaction setting. Bar codes, priority codes, the package
    ''' Nom, the image and characteristics each pass their own filter. KatVelicBoja is written only
    ''' with DaliPelveLin "D", and OEM rows only with OEMDali. Helper results are ignored and the
    ''' function returns True. A database error propagates as an exception.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        ZacuvajBarKodovi(MojCmd)
        ZacuvajKatPriorVidObj(MojCmd)
        ZacuvajNomPakuv(MojCmd)
        ZacuvajSlika(MojCmd)
        ZacuvajKarakt(MojCmd)

        ' Runs only while SostObj is DefiniranNov. An edit that reaches this point through
        ' DodatnoIzm skips the location row unless it is in that state. DodatnoBrisi has no
        ' matching delete.
        If TekParam.SifAvtoDel = "D" AndAlso SostObj = SostDataObj.DefiniranNov Then
            ZacuvajKatLokProm(MojCmd)
        End If
        If TekParam.DaliPelveLin = "D" Then
            ZacuvajKatVelicBoja(MojCmd)
        End If
        If TekParam.OEMDali Then
            ZacuvajOEM(MojCmd)
        End If


        Return True
    End Function
    Private Function ZacuvajOEM(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        ' Nothing means there is no OEM list. A zero-length array also writes nothing, because
        ' UBound is -1 and the loop never runs.
        If bacKatartOEM Is Nothing Then Return True
        Dim i As Integer

        With MojCmd
            For i = 0 To UBound(bacKatartOEM)
                If bacKatartOEM(i).Sifra_Art.Trim <> "" AndAlso bacKatartOEM(i).OEMBroj.Trim <> "" Then
                    '' zacuvaj go
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_ZacuvajKatartOEM"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bacKatartOEM(i).Sifra_Art))
                    .Parameters.Add(New SqlClient.SqlParameter("@OEMBroj", bacKatartOEM(i).OEMBroj))
                    .Parameters.Add(New SqlClient.SqlParameter("@OpisOEM", IIf(bacKatartOEM(i).OpisOEM.Trim = "", DBNull.Value, bacKatartOEM(i).OpisOEM.Trim)))
                    .Parameters.Add(New SqlClient.SqlParameter("@RbrOEM", bacKatartOEM(i).RbrOEM))
                    .ExecuteNonQuery()
                End If
            Next
        End With
        Return True
    End Function
    Private Function ZacuvajKatVelicBoja(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        If bSifVelSkala = "" AndAlso bForsVelic <> "D" AndAlso bForsBoi <> "D" Then Return True
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_ZacuvajKatVelicBoja"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifra_Art))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_VelSkala", IIf(bSifVelSkala = "", DBNull.Value, bSifVelSkala)))
            .Parameters.Add(New SqlClient.SqlParameter("@ForsVelic", bForsVelic))
            .Parameters.Add(New SqlClient.SqlParameter("@ForsBoi", bForsBoi))
            .ExecuteNonQuery()
        End With

        Return True
    End Function
    Private Function ZacuvajSlika(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        If bSlika Is Nothing Then Return True
        Dim Da As Boolean = True

        ' A comparison needs a loaded image as well as both arrays. Without a loaded image Da
        ' stays true, so the first save of any image always gets a new VerSlika.
        If bImaseSlika AndAlso bBeseSlika IsNot Nothing AndAlso bSlika IsNot Nothing Then
            If IstiLiSe(bSlika, bBeseSlika) Then Da = False
        End If
        If Da Then
            bVerSlika = DatVreStringZaImeSlika()
        End If
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_ZacuvajKatSliki"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifra_Art))
            ' The parameter is typed SqlDbType.Image before the value is assigned, so the byte
            ' array goes out as binary data and its type is not inferred.
            .Parameters.Add(New SqlClient.SqlParameter("@SlikaArt", SqlDbType.Image))
            .Parameters("@SlikaArt").Value = bSlika
            .Parameters.Add(New SqlClient.SqlParameter("@ImeFile", DBNull.Value))
            .Parameters.Add(New SqlClient.SqlParameter("@VerSlika", bVerSlika))
            .ExecuteNonQuery()
        End With
        Return True
    End Function

    Private Function ZacuvajNomPakuv(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        If Not bTrebaBarKodPakuv Then Return True

        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "SP_ZacuvajKatPakuv"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifra_Art))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_KatPak", 2))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeKatPak", ""))
            .Parameters.Add(New SqlClient.SqlParameter("@Sodrzi_Kolic", bImakomerc))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_KatPak_Pomalo", DBNull.Value))
            .Parameters.Add(New SqlClient.SqlParameter("@Nom_Pakuv", bBarKodPakuv))
            .Parameters.Add(New SqlClient.SqlParameter("@Nom_Pomalo", DBNull.Value))
            .ExecuteNonQuery()

        End With

        Return True
    End Function
    ''' <summary>
    ''' Makes one sp_ZacuvajABarKod call per kept entry. The first TekParam test that matches
    ''' chooses both the filter and the parameter set, in this order: NomSoPak "D", NomSoPak "P",
    ''' ArtOpisBar "D", AvtoDelPL, then the default. Because the order is fixed, NomSoPak overrides
    ''' ArtOpisBar.
    ''' </summary>
    Private Function ZacuvajBarKodovi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        If bBarKodiDrg Is Nothing Then Return True

        Dim i As Integer
        With MojCmd
            For i = 0 To UBound(bBarKodiDrg)
                ' NomSoPak "D" keeps an entry if any of Nom, ZaKolic, CenaPak or OpisPak is set,
                ' so a package line without a Nom is still saved. Example: Nom "" with ZaKolic 6
                ' is written with an empty @Nom. Drugo2 goes out as NULL when blank.
                If TekParam.NomSoPak = "D" Then
                    If bBarKodiDrg(i).Nom.Trim <> "" OrElse bBarKodiDrg(i).ZaKolic <> 0 OrElse bBarKodiDrg(i).CenaPak <> 0 OrElse ObjVoStr(bBarKodiDrg(i).OpisPak).Trim <> "" Then
                        .CommandType = CommandType.StoredProcedure
                        .CommandText = "sp_ZacuvajABarKod"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifra_Art))
                        .Parameters.Add(New SqlClient.SqlParameter("@Nom", bBarKodiDrg(i).Nom.Trim))
                        .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", IIf(bBarKodiDrg(i).Drugo2 = "", DBNull.Value, bBarKodiDrg(i).Drugo2)))
                        .Parameters.Add(New SqlClient.SqlParameter("@zakolic", bBarKodiDrg(i).ZaKolic))
                        .Parameters.Add(New SqlClient.SqlParameter("@cenapak", bBarKodiDrg(i).CenaPak))
                        .Parameters.Add(New SqlClient.SqlParameter("@opispak", ObjVoStr(bBarKodiDrg(i).OpisPak)))
                        .ExecuteNonQuery()
                    End If

                ElseIf TekParam.NomSoPak = "P" Then
                    If bBarKodiDrg(i).Nom.Trim <> "" Then
                        .CommandType = CommandType.StoredProcedure
                        .CommandText = "sp_ZacuvajABarKod"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifra_Art))
                        .Parameters.Add(New SqlClient.SqlParameter("@Nom", bBarKodiDrg(i).Nom.Trim))
                        .Parameters.Add(New SqlClient.SqlParameter("@zakolic", bBarKodiDrg(i).ZaKolic))
                        .ExecuteNonQuery()
                    End If

                ElseIf TekParam.ArtOpisBar = "D" Then
                    If bBarKodiDrg(i).Nom.Trim <> "" Then
                        .CommandType = CommandType.StoredProcedure
                        .CommandText = "sp_ZacuvajABarKod"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifra_Art))
                        .Parameters.Add(New SqlClient.SqlParameter("@Nom", bBarKodiDrg(i).Nom.Trim))
                        .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", DBNull.Value))
                        .Parameters.Add(New SqlClient.SqlParameter("@zakolic", bBarKodiDrg(i).ZaKolic))
                        .Parameters.Add(New SqlClient.SqlParameter("@cenapak", bBarKodiDrg(i).CenaPak))
                        .Parameters.Add(New SqlClient.SqlParameter("@opispak", ObjVoStr(bBarKodiDrg(i).OpisPak)))
                        .ExecuteNonQuery()
                    End If
                ElseIf TekParam.AvtoDelPL Then
                    If bBarKodiDrg(i).Nom.Trim <> "" OrElse bBarKodiDrg(i).ZaKolic <> 0 OrElse bBarKodiDrg(i).CenaPak <> 0 OrElse ObjVoStr(bBarKodiDrg(i).OpisPak).Trim <> "" OrElse ObjVoStr(bBarKodiDrg(i).Drugo2).Trim <> "" Then
                        .CommandType = CommandType.StoredProcedure
                        .CommandText = "sp_ZacuvajABarKod"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifra_Art))
                        .Parameters.Add(New SqlClient.SqlParameter("@Nom", bBarKodiDrg(i).Nom))
                        .Parameters.Add(New SqlClient.SqlParameter("@opispak", ObjVoStr(bBarKodiDrg(i).OpisPak)))
                        .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", IIf(bBarKodiDrg(i).Drugo2 = "", DBNull.Value, bBarKodiDrg(i).Drugo2)))
                        .Parameters.Add(New SqlClient.SqlParameter("@ZaKolic", bBarKodiDrg(i).ZaKolic))
                        .Parameters.Add(New SqlClient.SqlParameter("@cenapak", bBarKodiDrg(i).CenaPak))
                        .ExecuteNonQuery()

                    End If
                Else
                    ' The default keeps any Nom that is not empty. It compares the untrimmed
                    ' value, so a Nom made only of spaces is written in this branch. Drugo2 (blank
                    ' as NULL) and ZaKolic are passed.
                    If bBarKodiDrg(i).Nom <> "" Then
                        .CommandType = CommandType.StoredProcedure
                        .CommandText = "sp_ZacuvajABarKod"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifra_Art))
                        .Parameters.Add(New SqlClient.SqlParameter("@Nom", bBarKodiDrg(i).Nom))
                        .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", IIf(bBarKodiDrg(i).Drugo2 = "", DBNull.Value, bBarKodiDrg(i).Drugo2)))
                        .Parameters.Add(New SqlClient.SqlParameter("@ZaKolic", bBarKodiDrg(i).ZaKolic))
                        .ExecuteNonQuery()
                    End If
                End If
            Next
        End With

        Return True
    End Function
    ''' <summary>
    ''' Skipped when TekParam.KatPriorVidObj is "N". The same test guards the delete and the load,
    ''' so the three stay in step. Blank entries are not written.
    ''' </summary>
    Private Function ZacuvajKatPriorVidObj(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        If TekParam.KatPriorVidObj = "N" Then Return True

        If bKatPriorVidObj Is Nothing Then Return True
        Dim i As Integer
        With MojCmd
            For i = 0 To UBound(bKatPriorVidObj)
                If bKatPriorVidObj(i).Trim <> "" Then
                    ' zacuvaj go
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_ZacuvajKatPrior_VidObj"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifra_Art))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_VPJ", bKatPriorVidObj(i)))
                    .ExecuteNonQuery()
                End If
            Next
        End With
        Return True

    End Function

    ''' <summary>
    ''' Sends bLokac as the initial location of the article. Only Nothing skips the call; an empty
    ''' string is still sent.
    ''' </summary>
    Private Function ZacuvajKatLokProm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        If bLokac Is Nothing Then Return True
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_ZacuvajKatLokProm_Inic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifra_Art))
            .Parameters.Add(New SqlClient.SqlParameter("@Nova_Lok", bLokac))
            .ExecuteNonQuery()
        End With

        Return True
    End Function
    ''' <summary>
    ''' Writes one row for each entry of bKarakt, skipping a blank entry with code 0 and no text.
    ''' </summary>
    Private Function ZacuvajKarakt(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        ' A Karakt array set to Nothing through the property skips the whole save. The single
        ' default entry left by DrugoReset has code 0, so the test below drops it unless its text
        ' is non-blank.
        If bKarakt Is Nothing Then Return True
        Dim i As Integer
        With MojCmd
            For i = 0 To UBound(bKarakt)
                If bKarakt(i).Sifra_Karakt <> 0 OrElse ObjVoStr(bKarakt(i).Karakt).Trim <> "" Then
                    ' zacuvaj go
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_ZacuvajKatKarakt"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifra_Art))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Karakt", bKarakt(i).Sifra_Karakt))
                    .Parameters.Add(New SqlClient.SqlParameter("@Karakt", bKarakt(i).Karakt))
                    .ExecuteNonQuery()
                End If
            Next
        End With

        Return True
    End Function
    ''' <summary>
    ''' An edit replaces child rows instead of comparing them. Everything DodatnoBrisi removes is
    ''' rewritten by DodatnoNov from the current arrays, and both results are ignored. BrisiKatSliki
    ''' runs only for a loaded image, and ZacuvajSlika only when bSlika is set. So setting Slika to
    ''' Nothing on a loaded article deletes its image row and writes no new one.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Call DodatnoBrisi(MojCmd)
        Call DodatnoNov(MojCmd)

        Return True
    End Function
    ''' <summary>
    ''' Deletes child rows keyed on bSifra_Art. ABARKOD rows and characteristics are always deleted.
    ''' The others follow the same conditions as their save and load counterparts: KatPriorVidObj
    ''' not "N", TrebaBarKodPakuv, a loaded image, DaliPelveLin "D" and OEMDali. Returns True; a
    ''' database error propagates.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        BrisiAbarKod(MojCmd)
        BrisiKatPriorVidObj(MojCmd)
        BrisiBarKodPakuv(MojCmd)
        BrisiKatSliki(MojCmd)
        BrisiKatKarakt(MojCmd)
        If TekParam.DaliPelveLin = "D" Then
            BrisiKatVelicBoja(MojCmd)
        End If
        If TekParam.OEMDali Then
            BrisiKatartOEM(MojCmd)
        End If


        Return True


    End Function
    ''' <summary>
    ''' Removes every OEM row of the article. It is reached only when OEMDali is set.
    ''' </summary>
    Private Function BrisiKatartOEM(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_BrisiKatartOEM"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifra_Art))
            .ExecuteNonQuery()
        End With
    End Function
    ''' <summary>
    ''' Removes the KatVelicBoja row whenever it is called. If the object now has no scale and
    ''' neither flag is "D", ZacuvajKatVelicBoja writes nothing, so the article ends with no row.
    ''' </summary>
    Private Function BrisiKatVelicBoja(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_BrisiKatVelicBoja"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifra_Art))
            .ExecuteNonQuery()
        End With
    End Function

    ''' <summary>
    ''' Runs only when PodigniSlika found an image. Without a loaded image, DodatnoIzm sends
    ''' ZacuvajSlika's call with no delete before it.
    ''' </summary>
    Private Function BrisiKatSliki(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        If Not bImaseSlika Then Return True

        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_BrisiKatSliki"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifra_Art))
            .ExecuteNonQuery()
        End With
        Return True
    End Function
    Private Function BrisiBarKodPakuv(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        If Not bTrebaBarKodPakuv Then Return True

        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_BrisiKatPakuv"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifra_Art))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_KatPak", 2))
            .ExecuteNonQuery()
        End With
        Return True
    End Function
    ''' <summary>
    ''' Deletes every ABARKOD row of the article so that DodatnoNov can write the current list. bNom
    ''' is stored in the main row and is not affected.
    ''' </summary>
    Private Function BrisiAbarKod(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_BrisiABarKod"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifra_Art))
            .ExecuteNonQuery()
        End With
        Return True
    End Function

    ''' <summary>
    ''' Guarded by the same KatPriorVidObj "N" test as the save and the load.
    ''' </summary>
    Private Function BrisiKatPriorVidObj(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        If TekParam.KatPriorVidObj = "N" Then Return True

        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_BrisiKatPrior_VidObj"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifra_Art))
            .ExecuteNonQuery()
        End With
        Return True
    End Function
    ''' <summary>
    ''' Always deletes the article's characteristics. ZacuvajKarakt then rewrites the non-empty
    ''' entries of bKarakt.
    ''' </summary>
    Private Function BrisiKatKarakt(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_BrisiKatKarakt"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifra_Art))
            .ExecuteNonQuery()
        End With
        Return True
    End Function

    ''' <summary>
    ''' Loads all child data for pSifra_art, each helper using its own command on cnTek. Each helper
    ''' replaces its array or field as a whole. A helper that returns early on its switch or flag
    ''' leaves the earlier value in place; this applies to priority codes, the package Nom, the
    ''' image bytes, KatVelicBoja and OEM rows. Return values are ignored.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal pSifra_art As String, ByVal cnTek As SqlClient.SqlConnection)
        PodigniSiteBarKodovi(pSifra_art, cnTek)
        PodigniSiteKatPriorVidObj(pSifra_art, cnTek)
        PodigniBarKodPakuv(pSifra_art, cnTek)
        PodigniSlika(pSifra_art, cnTek)
        PodigniKarakt(pSifra_art, cnTek)
        PodigniKatVelicBoja(pSifra_art, cnTek)
        PodigniKatartOEM(pSifra_art, cnTek)
    End Sub
    ''' <summary>
    ''' Reads OEM rows into bacKatartOEM. The array starts with 51 slots, grows by 20 when full, and
    ''' is cut to the rows read at the end. For example, 52 rows grow it once to 71 slots before the
    ''' cut, and zero rows leave a zero-length array. Any error closes the reader and returns False,
    ''' and the array may still be at its pre-sized length.
    ''' </summary>
    Private Function PodigniKatartOEM(ByVal pSifra_Art As String, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        If Not TekParam.OEMDali Then Return False
        Dim MojCmd As New SqlClient.SqlCommand
        With MojCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniKatartOEM"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", pSifra_Art))
            .ExecuteNonQuery()
        End With

        Dim Rsc As SqlClient.SqlDataReader
        Try
            Rsc = MojCmd.ExecuteReader
            Dim RbrJos As Integer = -1

            Dim GolemPrMax As Integer = 50
            ReDim bacKatartOEM(GolemPrMax)
            Do While Rsc.Read
                RbrJos += 1
                If RbrJos > GolemPrMax Then
                    GolemPrMax += 20
                    ReDim Preserve bacKatartOEM(GolemPrMax)
                End If
                With bacKatartOEM(RbrJos)
                    .Sifra_Art = ObjVoStr(Rsc("Sifra_Art"))
                    .OEMBroj = ObjVoStr(Rsc("OEMBroj"))
                    .OpisOEM = ObjVoStr(Rsc("OpisOEM"))
                    .RbrOEM = ObjVoInt(Rsc("RbrOEM"))
                End With
            Loop
            Rsc.Close()
            ReDim Preserve bacKatartOEM(RbrJos)

        Catch ex As Exception
            Try
                Rsc.Close()
            Catch ex1 As Exception
            End Try
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Reads at most one row. When there is no row, only bSifVelSkala is cleared and bForsVelic and
    ''' bForsBoi keep their earlier values. Returns False without touching the fields when
    ''' DaliPelveLin is not "D" or the read fails.
    ''' </summary>
    Private Function PodigniKatVelicBoja(ByVal pSifra_Art As String, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        If TekParam.DaliPelveLin <> "D" Then Return False
        Dim MojCmd As New SqlClient.SqlCommand
        With MojCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniKatVelicBoja"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", pSifra_Art))
            .ExecuteNonQuery()
        End With

        Dim Rsc As SqlClient.SqlDataReader
        Try
            Rsc = MojCmd.ExecuteReader
            If Rsc.Read Then
                bSifVelSkala = ObjVoStr(Rsc("Sifra_VelSkala"))
                bForsVelic = ObjVoStr(Rsc("ForsVelic"))
                bForsBoi = ObjVoStr(Rsc("ForsBoi"))
            Else
                bSifVelSkala = ""
            End If
            Rsc.Close()

        Catch ex As Exception
            Try
                Rsc.Close()
            Catch ex1 As Exception
            End Try
            Return False
        End Try

        Return True
    End Function
    ''' <summary>
    ''' Clears bImaseSlika first, so a load with images switched off still counts as having no
    ''' loaded image. When a row exists, bSlika and bBeseSlika both take SlikaArt so that
    ''' ZacuvajSlika can detect changes. Without a row bSlika becomes Nothing. Errors close the
    ''' reader and are ignored, and the result is always True.
    ''' </summary>
    Private Function PodigniSlika(ByVal pSifra_Art As String, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        bImaseSlika = False
        If Not bDigniSlikaDali Then Return True

        Dim MojCmd As New SqlClient.SqlCommand
        With MojCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniKatSliki"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", pSifra_Art))
        End With

        Dim Rsc As SqlClient.SqlDataReader
        Try
            Rsc = MojCmd.ExecuteReader
            If Rsc.Read Then
                bSlika = Rsc("SlikaArt")
                bBeseSlika = Rsc("SlikaArt")
                bImaseSlika = True
                bVerSlika = ObjVoStr(Rsc("VerSlika"))
            Else
                bSlika = Nothing
            End If
            Rsc.Close()

        Catch ex As Exception
            Try
                Rsc.Close()
            Catch ex1 As Exception
            End Try
        End Try
        Return True
    End Function
    Private Function PodigniBarKodPakuv(ByVal pSifra_Art As String, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        If Not bTrebaBarKodPakuv Then Return True

        Dim MojCmd As New SqlClient.SqlCommand
        With MojCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniKatPakuv"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", pSifra_Art))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_KatPak", 2))
        End With

        Dim Rsc As SqlClient.SqlDataReader
        Rsc = MojCmd.ExecuteReader
        If Rsc.Read Then
            bBarKodPakuv = ObjVoStr(Rsc("Nom_Pakuv"))
        End If
        Rsc.Close()

        Return True
    End Function
    ''' <summary>
    ''' Reads every ABARKOD row together with the joined Ime_2 through parameterised text SQL and
    ''' hands the reader to SmestiBarKodovi. A Nothing key is sent as DBNull, which an equality test
    ''' never matches, so the result is the single blank entry.
    ''' </summary>
    Private Function PodigniSiteBarKodovi(ByVal pSifra_art As String, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim MojCmd = New SqlClient.SqlCommand
        With MojCmd
            .Connection = cnTek
            .CommandType = CommandType.Text
            .CommandText = "SELECT B.*, D.Ime_2 FROM ABARKOD B LEFT OUTER JOIN Drugo2 D ON B.Drugo2=D.Sifra_2 WHERE SIFRA_ART = @Sifra_Art"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", IIf(pSifra_art Is Nothing, DBNull.Value, pSifra_art)))
        End With

        Dim Rsc As SqlClient.SqlDataReader
        Rsc = MojCmd.ExecuteReader
        Call SmestiBarKodovi(Rsc)
        Rsc.Close()

        Return True
    End Function
    ''' <summary>
    ''' Fills bKatPriorVidObj with Sifra_VPJ values. It starts with 21 slots, grows by 100, and is
    ''' cut to the rows read; zero rows give a zero-length array. There is no Try, so errors reach
    ''' the caller. When the switch is "N", the earlier array stays.
    ''' </summary>
    Private Function PodigniSiteKatPriorVidObj(ByVal pSifra_art As String, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        If TekParam.KatPriorVidObj = "N" Then Return True

        Dim MojCmd As New SqlClient.SqlCommand
        Dim RbrJos As Integer = -1
        Dim GolemPrMax As Integer = 20
        ReDim bKatPriorVidObj(GolemPrMax)

        With MojCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniKatPrior_VidObj"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", pSifra_art))
        End With

        Dim Rsc As SqlClient.SqlDataReader
        Rsc = MojCmd.ExecuteReader
        Do While Rsc.Read
            RbrJos += 1
            If RbrJos > GolemPrMax Then
                GolemPrMax += 100
                ReDim Preserve bKatPriorVidObj(GolemPrMax)
            End If
            bKatPriorVidObj(RbrJos) = ObjVoStr(Rsc("Sifra_VPJ"))
        Loop
        Rsc.Close()
        ReDim Preserve bKatPriorVidObj(RbrJos)
        Return True

    End Function

    ''' <summary>
    ''' Uses the same growth pattern as PodigniSiteKatPriorVidObj: 21 slots, 100 more when full,
    ''' then a cut. Zero rows give a zero-length array, so ZacuvajKarakt writes nothing. Karakt is
    ''' trimmed on load, and errors reach the caller because there is no Try.
    ''' </summary>
    Private Function PodigniKarakt(ByVal pSifra_art As String, ByVal cnTek As SqlClient.SqlConnection) As Boolean

        Dim MojCmd As New SqlClient.SqlCommand
        Dim RbrJos As Integer = -1
        Dim GolemPrMax As Integer = 20
        ReDim bKarakt(GolemPrMax)

        With MojCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniKatKarakt"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", pSifra_art))
        End With

        Dim Rsc As SqlClient.SqlDataReader
        Rsc = MojCmd.ExecuteReader
        Do While Rsc.Read
            RbrJos += 1
            If RbrJos > GolemPrMax Then
                GolemPrMax += 100
                ReDim Preserve bKarakt(GolemPrMax)
            End If
            bKarakt(RbrJos).Sifra_Karakt = Convert.ToInt16(Rsc("Sifra_Karakt"))
            bKarakt(RbrJos).Karakt = ObjVoStr(Rsc("Karakt")).Trim
        Loop
        Rsc.Close()
        ReDim Preserve bKarakt(RbrJos)
        Return True

    End Function

    ''' <summary>
    ''' Normalises the key in place; pSifra_art is ByRef, so the caller gets the normalised value
    ''' back. It then prepares sp_PodigniMatic for table Katart. AlfaKatart "D" only trims.
    ''' AlfaKatartPoc "6" formats to width 6 through TekProm.SrediSifra, "68" picks width 6 or 8,
    ''' and any other setting uses TekParam.ArtSir.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSifra_art As String)
        With MojCmd
            If TekParam.AlfaKatart = "D" Then
                pSifra_art = pSifra_art.Trim
            ElseIf TekParam.AlfaKatartPoc = "6" Then
                pSifra_art = TekProm.SrediSifra(pSifra_art, 6)
            ElseIf TekParam.AlfaKatartPoc = "68" Then
                Dim Brojce As Integer = TxtVoInt(pSifra_art)
                Dim Pomoshna As String = Brojce.ToString
                If Pomoshna.Length <= 5 Then
                    pSifra_art = TekProm.SrediSifra(Pomoshna, 6)
                Else
                    pSifra_art = TekProm.SrediSifra(Pomoshna, 8)
                End If
            Else
                pSifra_art = TekProm.SrediSifra(pSifra_art, TekParam.ArtSir)
            End If
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pSifra_art))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "Katart"))
            ' @ImeTugaSifra is added only when ImeTugaSifra is set. Smesti reads the joined name
            ' columns under the same condition.
            If ImeTugaSifra Then
                .Parameters.Add(New SqlClient.SqlParameter("@ImeTugaSifra", "D"))
            End If
        End With
    End Sub
    ''' <summary>
    ''' Builds the parameter list shared by SP_ZacuvajArtikl and SP_IzmeniArtikl. A blank text code
    ''' becomes DBNull; otherwise it is sent as text or converted with ObjVoInt or ObjVoDec.
    ''' Grupa_Marza, Grupa_GrOrg, Sifra_Zemja, Tip_Etalon, Kolic_Etalon, DenZaRokIspor and Sifra_ATC
    ''' are left out of the call when zero or blank. It only adds parameters, so the caller clears
    ''' the list first, as ParamNov and ParamIzm do.
    ''' </summary>
    Private Sub ParamZaednicki(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifra_Art))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeArt", bImeArt))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeArt2", bImeArt2))

            .Parameters.Add(New SqlClient.SqlParameter("@EdMera", bEdM))
            .Parameters.Add(New SqlClient.SqlParameter("@Alt_EdMera", bAltEdM))
            ' Alt_Ime and Alt_Ime2 are read through their properties, which return the stored
            ' fields.
            .Parameters.Add(New SqlClient.SqlParameter("@Alt_Ime", AltIme))
            .Parameters.Add(New SqlClient.SqlParameter("@Alt_Ime2", AltIme2))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", bSifPodg))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", IIf(bSifDiv = "", DBNull.Value, ObjVoInt(bSifDiv))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tar", bSifTar))
            .Parameters.Add(New SqlClient.SqlParameter("@Kto", IIf(bSifKom = "", DBNull.Value, bSifKom)))

            .Parameters.Add(New SqlClient.SqlParameter("@Cena", bCena))
            .Parameters.Add(New SqlClient.SqlParameter("@Sostojba", bSostojba))

            .Parameters.Add(New SqlClient.SqlParameter("@SMatUsl", bMatUsl))
            If bMakProiz.Trim = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@MKProiz", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@MKProiz", bMakProiz))
            End If
            If bDrgPodel.Trim = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Drg", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Drg", bDrgPodel))
            End If

            .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", IIf(bDrugo1 = "", DBNull.Value, ObjVoInt(bDrugo1))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", IIf(bDrugo2 = "", DBNull.Value, ObjVoInt(bDrugo2))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", IIf(bDrugo3 = "", DBNull.Value, ObjVoInt(bDrugo3))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", IIf(bDrugo4 = "", DBNull.Value, ObjVoInt(bDrugo4))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", IIf(bDrugo5 = "", DBNull.Value, ObjVoInt(bDrugo5))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo6", IIf(bDrugo6 = "", DBNull.Value, ObjVoInt(bDrugo6))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo7", IIf(bDrugo7 = "", DBNull.Value, ObjVoInt(bDrugo7))))

            .Parameters.Add(New SqlClient.SqlParameter("@DaliSurov", bDaliSurov))
            .Parameters.Add(New SqlClient.SqlParameter("@Uces", bUces))
            ' @Datum_cena is always today's date, for an insert and for an edit alike.
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_cena", Date.Today))
            .Parameters.Add(New SqlClient.SqlParameter("@Fakturna", bFakturna))
            ' Nabavna, DogCena, MalCena and GotCena are read through their properties, which
            ' return the fields unchanged.
            .Parameters.Add(New SqlClient.SqlParameter("@Nabavna", Nabavna))
            .Parameters.Add(New SqlClient.SqlParameter("@DogCena", Dogcena))
            .Parameters.Add(New SqlClient.SqlParameter("@MalCena", Malcena))
            .Parameters.Add(New SqlClient.SqlParameter("@GotCena", Gotcena))
            .Parameters.Add(New SqlClient.SqlParameter("@SpeCena", bSpeCena))
            .Parameters.Add(New SqlClient.SqlParameter("@PCena4", bPCena4))
            .Parameters.Add(New SqlClient.SqlParameter("@PCena5", bPCena5))
            .Parameters.Add(New SqlClient.SqlParameter("@PCena6", bPCena6))
            .Parameters.Add(New SqlClient.SqlParameter("@Proc_Marza", bMarza))
            .Parameters.Add(New SqlClient.SqlParameter("@Nom", bNom))

            .Parameters.Add(New SqlClient.SqlParameter("@SMin_Sost", bMinS))
            .Parameters.Add(New SqlClient.SqlParameter("@SMax_Sost", bMaxS))
            .Parameters.Add(New SqlClient.SqlParameter("@SOpt_Sost", bOptS))
            .Parameters.Add(New SqlClient.SqlParameter("@Volumen", bVolumen))
            .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", bLokac))
            ' @Popust is always sent as 0, because no field in this class holds a value for it.
            .Parameters.Add(New SqlClient.SqlParameter("@Popust", 0.0R))
            .Parameters.Add(New SqlClient.SqlParameter("@ImaBroevi", bImabroevi))
            .Parameters.Add(New SqlClient.SqlParameter("@ImaKomerc", bImakomerc))
            .Parameters.Add(New SqlClient.SqlParameter("@Tezina", bTezina))
            .Parameters.Add(New SqlClient.SqlParameter("@PopusMar", bPopustM))
            .Parameters.Add(New SqlClient.SqlParameter("@KolkuDrg", bKolkuDrg))
            .Parameters.Add(New SqlClient.SqlParameter("@Iskluci", bIskluci))
            .Parameters.Add(New SqlClient.SqlParameter("@AltSifra", bAltSifra))
            .Parameters.Add(New SqlClient.SqlParameter("@SpecRabat", bSpecRabat))
            .Parameters.Add(New SqlClient.SqlParameter("@SpecRabatOd", bSpecRabatOd))
            .Parameters.Add(New SqlClient.SqlParameter("@SpecRabatDo", bSpecRabatDo))
            .Parameters.Add(New SqlClient.SqlParameter("@BTezina", bBruto))
            .Parameters.Add(New SqlClient.SqlParameter("@Rabat_Dali", bRabatDali))
            .Parameters.Add(New SqlClient.SqlParameter("@SodrziEd", bSodrziEd))
            .Parameters.Add(New SqlClient.SqlParameter("@ProcAlk", bProcAlkoh))
            .Parameters.Add(New SqlClient.SqlParameter("@RokKontrDali", bRokKontrDali))
            .Parameters.Add(New SqlClient.SqlParameter("@Prenesen", bPrenesen))
            .Parameters.Add(New SqlClient.SqlParameter("@Aktiven", bAktiven))
            If bCarBroj.Trim = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@CarBroj", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@CarBroj", bCarBroj))
            End If
            If bSifraAmb.Trim = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Amb", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Amb", bSifraAmb))
            End If

            .Parameters.Add(New SqlClient.SqlParameter("@Rok_Tra", bRokTra))
            .Parameters.Add(New SqlClient.SqlParameter("@RokTraDen", bRokTraDen))
            .Parameters.Add(New SqlClient.SqlParameter("@ImaPaleta", bImaPaleta))
            If bSif_Depoz_Amb.Trim = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sif_Depoz_Amb", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sif_Depoz_Amb", bSif_Depoz_Amb))
            End If

            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_KHier", IIf(bSifraKHier = "", DBNull.Value, bSifraKHier)))
            .Parameters.Add(New SqlClient.SqlParameter("@Kto_Anal", IIf(bKtoAnal = "", DBNull.Value, bKtoAnal)))
            .Parameters.Add(New SqlClient.SqlParameter("@DeklArt", IIf(bDeklArt = "", DBNull.Value, bDeklArt)))


            .Parameters.Add(New SqlClient.SqlParameter("@PDA_Ime", bPDA_Ime))
            .Parameters.Add(New SqlClient.SqlParameter("@Koef", bKoef))
            .Parameters.Add(New SqlClient.SqlParameter("@ProcKalo", bProcKalo))
            .Parameters.Add(New SqlClient.SqlParameter("@VoPDA", bVoPDA))
            .Parameters.Add(New SqlClient.SqlParameter("@AvtNar", IIf(bAvtNar = "", DBNull.Value, bAvtNar)))

            ' @Sifra_ATC is left out of the call when blank, not sent as NULL.
            If bSifra_ATC.Trim <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_ATC", bSifra_ATC))
            End If

            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TipArtZal", IIf(bSifra_TipArtZal = "", DBNull.Value, ObjVoInt(bSifra_TipArtZal))))

            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_LayOutUnit", IIf(bSifra_LayOutUnit = "", DBNull.Value, ObjVoInt(bSifra_LayOutUnit))))
            .Parameters.Add(New SqlClient.SqlParameter("@PrivLabel", IIf(bPrivLabel = "", DBNull.Value, bPrivLabel)))
            .Parameters.Add(New SqlClient.SqlParameter("@KategArt", IIf(bKategArt = "", DBNull.Value, bKategArt)))
            .Parameters.Add(New SqlClient.SqlParameter("@IzvorNab", IIf(bIzvorNab = "", DBNull.Value, bIzvorNab)))
            .Parameters.Add(New SqlClient.SqlParameter("@SeVodiNaZaliha", IIf(bSeVodiNaZaliha = "", DBNull.Value, bSeVodiNaZaliha)))
            .Parameters.Add(New SqlClient.SqlParameter("@BlokadaPopust", IIf(bBlokadaPopust = "", DBNull.Value, bBlokadaPopust)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat_Man", IIf(bSifra_Pat_Man = "", DBNull.Value, ObjVoInt(bSifra_Pat_Man))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat_Ref", IIf(bSifra_Pat_Ref = "", DBNull.Value, ObjVoInt(bSifra_Pat_Ref))))
            .Parameters.Add(New SqlClient.SqlParameter("@TipEtiketa", IIf(bTipEtiketa = "", DBNull.Value, bTipEtiketa)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sirina", IIf(bSirina = "", DBNull.Value, ObjVoInt(bSirina))))
            .Parameters.Add(New SqlClient.SqlParameter("@Visina", IIf(bVisina = "", DBNull.Value, ObjVoInt(bVisina))))
            .Parameters.Add(New SqlClient.SqlParameter("@Dolzina", IIf(bDolzina = "", DBNull.Value, ObjVoInt(bDolzina))))
            .Parameters.Add(New SqlClient.SqlParameter("@PodTipUsl", IIf(bPodTipUsl = "", DBNull.Value, bPodTipUsl)))
            ' A multiplier of 0 is stored as NULL. Broj_PresmGrupa below follows the same rule, so
            ' 0 cannot be written for either one.
            .Parameters.Add(New SqlClient.SqlParameter("@MultiFaktorNar", IIf(bMultiFaktorNar = 0, DBNull.Value, ObjVoInt(bMultiFaktorNar))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Sablon", IIf(bSifra_Art_Sablon = "", DBNull.Value, bSifra_Art_Sablon)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Art_Poc", bDatum_Art_Poc))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Art_Kr", bDatum_Art_Kr))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Art_MozeNar_Poc", bDatum_Art_MozeNar_Poc))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Art_MozeNar_Kr", bDatum_Art_MozeNar_Kr))
            .Parameters.Add(New SqlClient.SqlParameter("@StatusArt", IIf(bStatusArt = "", DBNull.Value, bStatusArt)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sezonski", IIf(bSezonski = "", DBNull.Value, bSezonski)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Art_MozePriem_Poc", bDatum_Art_MozePriem_Poc))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Art_MozePriem_Kr", bDatum_Art_MozePriem_Kr))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_PresmGrupa", IIf(bBroj_PresmGrupa = 0, DBNull.Value, bBroj_PresmGrupa)))
            .Parameters.Add(New SqlClient.SqlParameter("@Promotiven", IIf(bPromotiven = "", DBNull.Value, bPromotiven)))
            .Parameters.Add(New SqlClient.SqlParameter("@CarProcKata", bCarProcKata))
            .Parameters.Add(New SqlClient.SqlParameter("@DenIsporaka", IIf(bDenIspor = "", DBNull.Value, ObjVoInt(bDenIspor))))
            .Parameters.Add(New SqlClient.SqlParameter("@Poteklo", IIf(bPoteklo = "", DBNull.Value, bPoteklo)))

            .Parameters.Add(New SqlClient.SqlParameter("@Brivalin", bBrivalin))
            .Parameters.Add(New SqlClient.SqlParameter("@Paket_Dolzina", IIf(bDolzinaPak = "", DBNull.Value, ObjVoDec(bDolzinaPak))))
            .Parameters.Add(New SqlClient.SqlParameter("@Paket_Sirina", IIf(bSirinaPak = "", DBNull.Value, ObjVoDec(bSirinaPak))))
            .Parameters.Add(New SqlClient.SqlParameter("@Paket_Visina", IIf(bVisinaPak = "", DBNull.Value, ObjVoDec(bVisinaPak))))
            .Parameters.Add(New SqlClient.SqlParameter("@Paleta_Dolzina", IIf(bDolzinaPal = "", DBNull.Value, ObjVoDec(bDolzinaPal))))
            .Parameters.Add(New SqlClient.SqlParameter("@Paleta_Sirina", IIf(bSirinaPal = "", DBNull.Value, ObjVoDec(bSirinaPal))))
            .Parameters.Add(New SqlClient.SqlParameter("@Paleta_Visina", IIf(bVisinaPal = "", DBNull.Value, ObjVoDec(bVisinaPal))))
            .Parameters.Add(New SqlClient.SqlParameter("@Proizvoditel", IIf(bProizvoditel = "", DBNull.Value, bProizvoditel)))
            .Parameters.Add(New SqlClient.SqlParameter("@Ambalaza", IIf(bAmbalaza = "", DBNull.Value, bAmbalaza)))

            ' These optional values are added only when positive or non-empty. A 0 or "" leaves
            ' the parameter out, so the list never carries those values.
            If bGrupaMarza > 0 Then
                .Parameters.Add(New SqlClient.SqlParameter("@Grupa_Marza", bGrupaMarza))
            End If
            If bGrupaGrOrg > 0 Then
                .Parameters.Add(New SqlClient.SqlParameter("@Grupa_GrOrg", bGrupaGrOrg))
            End If
            If bSifra_Zemja > 0 Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Zemja", bSifra_Zemja))
            End If
            If bTip_Etalon <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Tip_Etalon", bTip_Etalon))
            End If
            If bKolic_Etalon > 0 Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kolic_Etalon", bKolic_Etalon))
            End If
            If bDenZaRokIspor > 0 Then
                .Parameters.Add(New SqlClient.SqlParameter("@DenZaRokIspor", bDenZaRokIspor))
            End If

        End With
    End Sub
    ''' <summary>
    ''' An insert sends the same list as an edit; only the procedure name differs.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajArtikl"
            .Parameters.Clear()
            ParamZaednicki(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniArtikl"
            .Parameters.Clear()
            ParamZaednicki(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Deletes the main row by key only. DodatnoBrisi handles the child rows.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_BrisiKatArt"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifra_Art))

        End With


    End Sub

    ''' <summary>
    ''' Checks the object and reports the first problem, returning False. The order is: undefined
    ''' state, key shape, required fields, SifAvtoDel rules, duplicate Nom values, then duplicate
    ''' OEM numbers. The first failure stops the rest, so the database queries in ProverkiBarKod
    ''' never run for an object that lacks a required field.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim Nevneseno As String = resTek.GetStrRob("nevneseno")
        Dim Polesifra As String = resTek.GetStrRob("pole")
        Dim Poraka As String = ""
        ' An empty bSifra_Art counts as not numeric. Otherwise its first character decides whether
        ' the code counts as numeric.
        Dim Prv As Char = If(bSifra_Art <> "", bSifra_Art.Chars(0), " "c)
        Dim DaliBroj As Boolean
        ' The test compares Char values, so only the ASCII digits 0-9 count. For example "7A"
        ' counts as numeric and "A7" does not.
        If Prv >= "0"c And Prv <= "9"c Then
            DaliBroj = True
        Else
            DaliBroj = False
        End If
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        '' prvo proverka dali ima kluc, pa dopolniteci, pa site poleta
        If TekParam.AlfaKatartPoc = "N" AndAlso Not DaliBroj Then
            NasaGreska.Poraka = resTek.GetStrRob("neokpole") & " " & resTek.GetStrRob("m-sifart")
            Return False
        ElseIf bImeArt = "" Then
            Poraka = resTek.GetStrRob("Ime")

        ElseIf bSifTar = "" Then
            Poraka = resTek.GetStrRob("tarifa")
        ElseIf bSifPodg = "" Then
            ' The label for a missing Sifra_podg comes from AltIm.NajdiOpcImeMaskaCist when that
            ' returns anything other than "Podgrupa"; otherwise it comes from the resource text.
            Dim OurAlternativa As String = AltIm.NajdiOpcImeMaskaCist("Podgrupa")
            If OurAlternativa <> "Podgrupa" Then
                Poraka = OurAlternativa
            Else
                Poraka = resTek.GetStrRob("Podgrupa")
            End If
        ElseIf bMatUsl = "" Then
            Poraka = resTek.GetStrRob("matusl")
        ElseIf bEdM = "" AndAlso TekParam.ForsEdm = "D" Then
            Poraka = resTek.GetStrRob("edm")
        End If
        If Poraka <> "" Then
            ' The message joins the two resource prefixes and the field label with no separators
            ' added.
            NasaGreska.Poraka = Nevneseno & Polesifra & Poraka
            Return False
        End If

        ' Skipped when TekParam.RelaxAuto is set. With SifAvtoDel "D" the key must start with
        ' Sifra_podg: key 120045 passes for 120, but 130045 fails. Unless SMatUsl is "U", at least
        ' one bBarKodiDrg entry must also have a non-blank Nom; bNom does not count. These two
        ' failures show a message box and leave NasaGreska.Poraka unset.
        If Not TekParam.RelaxAuto Then
            If TekParam.SifAvtoDel = "D" AndAlso Not bSifra_Art.StartsWith(bSifPodg) Then
                MsgBox("Sifrata na artiklot mora da zapocnuva so sifrata na podgrupata")
                Return False
            ElseIf TekParam.SifAvtoDel = "D" AndAlso bMatUsl <> "U" AndAlso Not ImaBaremEdenBarKod() Then
                MsgBox("Mora da ima barem edno vozilo (aplikacija)")
                Return False
            End If
        End If
        '' proverka dali ima ist barkod kaj druga aritkal
        If bProveriIstBarKod = DaNe.Da Then
            If Not ProverkiBarKod(NasaGreska, cnTek) Then Return False
        End If
        ' The OEM duplicate check runs whether or not OEMDali is set.
        If Not ProverkiKatartOEM(NasaGreska) Then Return False

        Return True
    End Function
    ''' <summary>
    ''' Compares each pair once with i &lt; j and stops at the first OEMBroj that appears twice,
    ''' naming it in the message. Example: OEMBroj values X, Y, X fail at pair (0, 2). The
    ''' comparison is exact, so "X" and "X " are different, while two blank numbers count as equal.
    ''' </summary>
    Private Function ProverkiKatartOEM(ByRef Gre As Greski) As Boolean
        If bacKatartOEM Is Nothing Then Return True

        Dim GoleminaNiza As Integer = bacKatartOEM.Length
        For i As Integer = 0 To GoleminaNiza - 1
            For j As Integer = i + 1 To GoleminaNiza - 1
                If bacKatartOEM(i).OEMBroj = bacKatartOEM(j).OEMBroj Then
                    Gre.Poraka = resTek.GetStrRob("oem-isti") & " (" & bacKatartOEM(i).OEMBroj & ")"
                    Return False
                End If
            Next
        Next

        Return True

    End Function

    ''' <summary>
    ''' Returns True as soon as one entry has a non-blank Nom. An empty array, or the single blank
    ''' entry left by DrugoReset, gives False.
    ''' </summary>
    Private Function ImaBaremEdenBarKod() As Boolean
        If bBarKodiDrg Is Nothing OrElse UBound(bBarKodiDrg) < 0 Then Return False

        For i As Integer = 0 To UBound(bBarKodiDrg)
            If bBarKodiDrg(i).Nom IsNot Nothing AndAlso bBarKodiDrg(i).Nom.Trim <> "" Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Looks for a Nom repeated within this article and for any Nom already used by another
    ''' article. bBar copies bBarKodiDrg and adds bNom as its last element, so both sources are
    ''' checked together. Conflicts found in the database go through PorBarKod, which may let the
    ''' user accept them. Any exception shows a message box and returns False.
    ''' </summary>
    Private Function ProverkiBarKod(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim Ok As Boolean = True
        If bBarKodiDrg Is Nothing Then Return True

        Dim bBroj As Integer = UBound(bBarKodiDrg)
        ' Example: bBarKodiDrg holds "A" and "B" and bNom is "A". bBar becomes "A", "B", "A", and
        ' pair (0, 2) fails with the "ististavki" message.
        Dim bBar(bBroj + 1) As ABarKod
        Array.Copy(bBarKodiDrg, bBar, bBroj + 1)
        bBar(bBroj + 1).Nom = bNom
        Dim MojCmd As New SqlClient.SqlCommand
        Dim Rsc As SqlClient.SqlDataReader
        Try
            '' proverka dali ima istiot barkod kaj edinecen proizvod
            If bBroj >= 0 Then
                For i As Integer = 0 To (bBroj + 1)
                    ' A blank Nom is never the first element of a pair, so several blank entries
                    ' never count as duplicates of each other.
                    If bBar(i).Nom <> "" Then
                        For k As Integer = (i + 1) To (bBroj + 1)
                            If bBar(i).Nom = bBar(k).Nom Then
                                NasaGreska.Poraka = resTek.GetStrRob("ististavki")
                                ' The same text also goes to oForm.staPrv.Panels(1).
                                oForm.staPrv.Panels(1).Text = resTek.GetStrRob("ististavki")
                                Ok = False
                                Return Ok
                            End If
                        Next
                    End If
                Next
            End If
            '' proverka dali ima barkod vo baza
            Dim TekImeArt As String
            Dim TekSifArt As String
            With MojCmd
                .Connection = cnTek
                .CommandType = CommandType.Text
                ' Each non-blank Nom is looked up twice: first among ABARKOD rows of other
                ' articles, then against the Nom column of other Katart rows. The second query
                ' runs only if the first found nothing or the user accepted it. Once Ok is False
                ' the remaining entries are skipped.
                For i As Integer = 0 To (bBroj + 1)
                    If Ok Then
                        If bBar(i).Nom <> "" Then
                            .Parameters.Clear()
                            .Parameters.Add(New SqlClient.SqlParameter("@Nom", bBar(i).Nom))
                            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifra_Art))
                            .CommandText = "SELECT B.*, A.IMEART FROM ABARKOD B INNER JOIN KATART A ON B.SIFRA_ART = A.SIFRA_ART WHERE B.NOM = @Nom AND B.SIFRA_ART <> @Sifra_Art"
                            ' Only the first conflicting row is read, so the message names one
                            ' other article.
                            Rsc = .ExecuteReader(CommandBehavior.SingleRow)
                            If Rsc.Read Then
                                TekSifArt = Convert.ToString(Rsc("Sifra_art"))
                                TekImeArt = Convert.ToString(Rsc("ImeArt"))
                                Ok = PorBarKod(bBar(i).Nom, TekSifArt, TekImeArt)
                            End If
                            Rsc.Close()
                            If Ok Then
                                .CommandText = "SELECT Sifra_art, ImeArt FROM Katart WHERE NOM = @Nom AND Sifra_art <> @Sifra_Art"
                                Rsc = .ExecuteReader(CommandBehavior.SingleRow)
                                If Rsc.Read Then
                                    TekSifArt = Convert.ToString(Rsc("Sifra_art"))
                                    TekImeArt = Convert.ToString(Rsc("ImeArt"))
                                    Ok = PorBarKod(bBar(i).Nom, TekSifArt, TekImeArt)
                                End If
                                Rsc.Close()
                            End If
                        End If
                    End If
                Next
            End With
        Catch ex As Exception
            Try
                Rsc.Close()
            Catch ex1 As Exception
            End Try
            Ok = False
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
        End Try
        Return Ok
    End Function
    ''' <summary>
    ''' Reports a Nom already held by another article. With DM5 "D" or DozvDuplBarKod "N" the
    ''' message is shown and the duplicate is refused. Otherwise a Yes/No box lets the user keep it,
    ''' and only No returns False.
    ''' </summary>
    Private Function PorBarKod(ByVal TekBarKod As String, ByVal SifArt As String, ByVal ImeArt As String) As Boolean
        Dim Poraka As String = resTek.GetStrRob("m-skrart") & " " & bSifra_Art & " " & resTek.GetStrRob("p-bar") & " " & TekBarKod & " " & resOpisi.GetStrRob("e-vnesen-kaj") & " " & vbCrLf & resTek.GetStrRob("m-skrart") & " " & SifArt & " " & ImeArt
        If TekParam.DM5 = "D" OrElse TekParam.DozvDuplBarKod = "N" Then
            MessageBox.Show(Poraka)
            Return False
        Else
            If MessageBox.Show(Poraka & vbCrLf & resOpisi.GetStrRob("dali-da-se-vnese"), resOpisi.GetStrRob("vnimanie"), MessageBoxButtons.YesNo) = DialogResult.No Then
                Return False
            End If
        End If
        Return True
    End Function



    ''' <summary>
    ''' Copies one main row from the reader into the fields. The key is overwritten only when
    ''' DaliSifra is true, and it is trimmed. Prices are also copied into the bBese* snapshot, and
    ''' joined names are read only with ImeTugaSifra. An error outside the inner Try stops the copy
    ''' at that column and shows a message box. Fields after that column keep their earlier values,
    ''' because the error is not rethrown.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try

            '' Art
            If DaliSifra Then
                bSifra_Art = Convert.ToString(sqlRead("sifra_art")).Trim
            End If

            bImeArt = Convert.ToString(sqlRead("imeart")).Trim
            bImeArt2 = ObjVoStr(sqlRead("imeart2")).Trim
            bSifTar = Convert.ToString(sqlRead("sifra_tar")).Trim
            bEdM = Convert.ToString(sqlRead("Edmera")).Trim
            bAltEdM = Convert.ToString(sqlRead("Alt_EdMera")).Trim
            bSifTar = Convert.ToString(sqlRead("sifra_tar")).Trim
            bMatUsl = Convert.ToString(sqlRead("smatusl")).Trim
            bMakProiz = Convert.ToString(sqlRead("MKProiz")).Trim
            bSifPodg = Convert.ToString(sqlRead("sifra_podg")).Trim
            bSifDiv = ObjVoStr(sqlRead("sifra_div")).Trim
            bSifKom = Convert.ToString(sqlRead("kto")).Trim
            bLokac = Convert.ToString(sqlRead("lokacija")).Trim
            bPopustM = Convert.ToString(sqlRead("PopusMar")).Trim
            bMarza = Convert.ToDecimal(sqlRead("Proc_Marza"))
            If sqlRead("sifra_drg") Is DBNull.Value Then
                bDrgPodel = ""
            Else
                bDrgPodel = Convert.ToString(sqlRead("sifra_drg")).Trim

            End If

            If sqlRead("SMin_sost") IsNot DBNull.Value Then
                bMinS = Convert.ToDecimal(sqlRead("SMin_sost"))
            Else
                bMinS = 0
            End If

            If sqlRead("SMax_sost") IsNot DBNull.Value Then
                bMaxS = Convert.ToDecimal(sqlRead("SMax_sost"))
            Else
                bMaxS = 0
            End If

            If sqlRead("SOpt_sost") IsNot DBNull.Value Then
                bOptS = Convert.ToDecimal(sqlRead("SOpt_sost"))
            Else
                bOptS = 0
            End If
            bNom = Convert.ToString(sqlRead("Nom")).Trim

            If sqlRead("imakomerc") IsNot DBNull.Value Then
                bImakomerc = Convert.ToInt32(sqlRead("imakomerc"))
            Else
                bImakomerc = 0
            End If

            If sqlRead("imabroevi") IsNot DBNull.Value Then
                bImabroevi = Convert.ToInt32(sqlRead("imabroevi"))
            Else
                bImabroevi = 0
            End If

            If sqlRead("tezina") IsNot DBNull.Value Then
                bTezina = Convert.ToSingle(sqlRead("tezina"))
            Else
                bTezina = 0
            End If
            If sqlRead("BTezina") IsNot DBNull.Value Then
                bBruto = Convert.ToDecimal(sqlRead("BTezina"))
            Else
                bBruto = 0
            End If
            If sqlRead("kolkudrg") IsNot DBNull.Value Then
                bKolkuDrg = Convert.ToSingle(sqlRead("kolkudrg"))
            Else
                bKolkuDrg = 0
            End If
            If sqlRead("dogcena") IsNot DBNull.Value Then
                bDogcena = Convert.ToDecimal(sqlRead("dogcena"))

            Else
                bDogcena = 0
            End If
            If sqlRead("malcena") IsNot DBNull.Value Then
                bMalCena = Convert.ToDecimal(sqlRead("malcena"))
            Else
                bMalCena = 0
            End If
            If sqlRead("gotcena") IsNot DBNull.Value Then
                bGotCena = Convert.ToDecimal(sqlRead("gotcena"))
            Else
                bGotCena = 0
            End If
            If sqlRead("specena") IsNot DBNull.Value Then
                bSpeCena = Convert.ToDecimal(sqlRead("specena"))
            Else
                bSpeCena = 0
            End If
            bNabavna = ObjVoDec(sqlRead("Nabavna"))
            bFakturna = ObjVoDec(sqlRead("Fakturna"))
            bPCena4 = ObjVoDec(sqlRead("PCena4"))
            bPCena5 = ObjVoDec(sqlRead("PCena5"))
            bPCena6 = ObjVoDec(sqlRead("PCena6"))
            ' Snapshot of the prices as loaded. NaknadniObr compares the current prices with it,
            ' so a price counts as changed only relative to this load.
            bBeseDogcena = bDogcena
            bBeseMalCena = bMalCena
            bBeseGotCena = bGotCena
            bBeseFaktCena = bFakturna
            bBeseSpeCena = bSpeCena
            If sqlRead("volumen") IsNot DBNull.Value Then
                bVolumen = Convert.ToDecimal(sqlRead("Volumen"))
            Else
                bVolumen = 0

            End If

            If sqlRead("iskluci") IsNot DBNull.Value Then
                bIskluci = Convert.ToString(sqlRead("iskluci"))
            Else
                bIskluci = ""
            End If
            bRabatDali = ObjVoStr(sqlRead("Rabat_Dali"))


            If sqlRead("alt_sifra") IsNot DBNull.Value Then
                bAltSifra = Convert.ToString(sqlRead("alt_sifra")).Trim
            Else
                bAltSifra = ""
            End If
            If sqlRead("alt_ime") IsNot DBNull.Value Then
                bAltIme = Convert.ToString(sqlRead("alt_ime")).Trim
            Else
                bAltIme = ""
            End If
            If sqlRead("alt_ime2") IsNot DBNull.Value Then
                bAltIme2 = Convert.ToString(sqlRead("alt_ime2")).Trim
            Else
                bAltIme2 = ""
            End If


            bSpecRabat = ObjVoDec(sqlRead("SpecRabat"))
            If sqlRead("SpecRabatOd") IsNot DBNull.Value Then
                bSpecRabatOd = Convert.ToDateTime(sqlRead("SpecRabatOd"))
            Else
                bSpecRabatOd = NapraviDatumVreme("01/01/1980", "00:00:00")
            End If
            If sqlRead("SpecRabatDo") IsNot DBNull.Value Then
                bSpecRabatDo = Convert.ToDateTime(sqlRead("SpecRabatDo"))
            Else
                bSpecRabatDo = NapraviDatumVreme("01/01/1980", "00:00:00")
            End If
            If sqlRead("Drugo1") IsNot DBNull.Value Then
                bDrugo1 = Convert.ToString(sqlRead("Drugo1"))
            Else
                bDrugo1 = ""
            End If
            If sqlRead("Drugo2") IsNot DBNull.Value Then
                bDrugo2 = Convert.ToString(sqlRead("Drugo2"))
            Else
                bDrugo2 = ""
            End If
            If sqlRead("Drugo3") IsNot DBNull.Value Then
                bDrugo3 = Convert.ToString(sqlRead("Drugo3"))
            Else
                bDrugo3 = ""
            End If
            If sqlRead("Drugo4") IsNot DBNull.Value Then
                bDrugo4 = Convert.ToString(sqlRead("Drugo4"))
            Else
                bDrugo4 = ""
            End If
            If sqlRead("Drugo5") IsNot DBNull.Value Then
                bDrugo5 = Convert.ToString(sqlRead("Drugo5"))
            Else
                bDrugo5 = ""
            End If
            If sqlRead("Drugo6") IsNot DBNull.Value Then
                bDrugo6 = Convert.ToString(sqlRead("Drugo6"))
            Else
                bDrugo6 = ""
            End If
            If sqlRead("Drugo7") IsNot DBNull.Value Then
                bDrugo7 = Convert.ToString(sqlRead("Drugo7"))
            Else
                bDrugo7 = ""
            End If
            bSodrziEd = ObjVoDec(sqlRead("SodrziEd"))
            bProcAlkoh = ObjVoDec(sqlRead("ProcAlk"))
            bRokKontrDali = ObjVoStr(sqlRead("RokKontrDali"))
            bPrenesen = ObjVoStr(sqlRead("Prenesen"))

            bCarBroj = ObjVoStr(sqlRead("CarBroj"))
            bAktiven = ObjVoStr(sqlRead("Aktiven"))
            bSifraAmb = ObjVoStr(sqlRead("Sifra_Amb")).Trim
            If sqlRead("Rok_Tra") IsNot DBNull.Value Then
                bRokTra = Convert.ToDateTime(sqlRead("Rok_Tra"))
            Else
                bRokTra = NapraviDatumVreme(DEFROK, "00:00:00")
            End If
            bUces = ObjVoDec(sqlRead("Uces"))

            bDaliSurov = ObjVoStr(sqlRead("DaliSurov")).Trim

            bRokTraDen = ObjVoInt(sqlRead("RokTraDen"))
            bImaPaleta = ObjVoDec(sqlRead("ImaPaleta"))
            bSif_Depoz_Amb = ObjVoStr(sqlRead("Sif_Depoz_Amb")).Trim
            bSifraKHier = ObjVoStr(sqlRead("Sifra_KHier")).Trim
            bKtoAnal = ObjVoStr(sqlRead("Kto_Anal")).Trim

            bDeklArt = ObjVoStr(sqlRead("DeklArt")).Trim
            bPDA_Ime = ObjVoStr(sqlRead("PDA_Ime")).Trim
            bKoef = ObjVoDec(sqlRead("Koef"))
            bProcKalo = ObjVoDec(sqlRead("ProcKalo"))
            bVoPDA = ObjVoStr(sqlRead("VoPDA"))
            bSifra_ATC = ObjVoStr(sqlRead("Sifra_ATC"))
            bAvtNar = ObjVoStr(sqlRead("AvtNar"))

            ' Read under the same condition that makes ParamPodigni add @ImeTugaSifra. Otherwise
            ' the names are blanked, so nothing from an earlier article remains.
            If ImeTugaSifra Then
                tImeGrupa = ObjVoStr(sqlRead("Ime_KHier"))
                tImePodgrupa = ObjVoStr(sqlRead("Ime_Podg"))
                tImeBrand = ObjVoStr(sqlRead("Ime_Brand"))
                tImeDobav = ObjVoStr(sqlRead("Ime_Dobav"))
                tImeDrugo1 = ObjVoStr(sqlRead("Ime_1"))
                tImeDrugo2 = ObjVoStr(sqlRead("Ime_2"))
                tImeDrugo3 = ObjVoStr(sqlRead("Ime_3"))
                tImeDrugo4 = ObjVoStr(sqlRead("Ime_4"))
                tImeDrugo5 = ObjVoStr(sqlRead("Ime_5"))
                tImeDrugo6 = ObjVoStr(sqlRead("Ime_6"))
                tImeDrugo7 = ObjVoStr(sqlRead("Ime_7"))
                tImeDivizija = ObjVoStr(sqlRead("ImeDiv"))
                tImeTar = ObjVoStr(sqlRead("ImeTar"))

            Else
                Call PrazniTugiSifri()
            End If

            bSifra_TipArtZal = ObjVoStr(sqlRead("Sifra_TipArtZal"))
            bSifra_LayOutUnit = ObjVoStr(sqlRead("Sifra_LayOutUnit"))
            bPrivLabel = ObjVoStr(sqlRead("PrivLabel"))
            bKategArt = ObjVoStr(sqlRead("KategArt"))
            bIzvorNab = ObjVoStr(sqlRead("IzvorNab"))
            bSeVodiNaZaliha = ObjVoStr(sqlRead("SeVodiNaZaliha"))
            bBlokadaPopust = ObjVoStr(sqlRead("BlokadaPopust"))
            bSifra_Pat_Man = ObjVoStr(sqlRead("Sifra_Pat_Man"))
            bSifra_Pat_Ref = ObjVoStr(sqlRead("Sifra_Pat_Ref"))
            bTipEtiketa = ObjVoStr(sqlRead("TipEtiketa"))
            bSirina = ObjVoStr(sqlRead("Sirina"))
            bVisina = ObjVoStr(sqlRead("Visina"))
            bDolzina = ObjVoStr(sqlRead("Dolzina"))
            bPodTipUsl = ObjVoStr(sqlRead("PodTipUsl"))
            bMultiFaktorNar = ObjVoInt(sqlRead("MultiFaktorNar"))
            bSifra_Art_Sablon = ObjVoStr(sqlRead("Sifra_Art_Sablon"))

            bDatum_Art_Poc = ObjVoDate(sqlRead("Datum_Art_Poc"))
            bDatum_Art_Kr = ObjVoDate(sqlRead("Datum_Art_Kr"))
            bDatum_Art_MozeNar_Poc = ObjVoDate(sqlRead("Datum_Art_MozeNar_Poc"))
            bDatum_Art_MozeNar_Kr = ObjVoDate(sqlRead("Datum_Art_MozeNar_Kr"))


            bStatusArt = ObjVoStr(sqlRead("StatusArt"))
            bSezonski = ObjVoStr(sqlRead("Sezonski"))
            bDatum_Art_MozePriem_Poc = ObjVoDate(sqlRead("Datum_Art_MozePriem_Poc"))
            bDatum_Art_MozePriem_Kr = ObjVoDate(sqlRead("Datum_Art_MozePriem_Kr"))
            If sqlRead("broj_presmgrupa") IsNot DBNull.Value Then
                bBroj_PresmGrupa = ObjVoInt(sqlRead("broj_presmgrupa"))
            Else
                bBroj_PresmGrupa = 0
            End If
            bPromotiven = ObjVoStr(sqlRead("Promotiven"))
            bCarProcKata = ObjVoDec(sqlRead("CarProcKata"))
            bPoteklo = ObjVoStr(sqlRead("Poteklo"))
            bDenIspor = ObjVoStr(sqlRead("DenIsporaka"))
            ' Inner Try: if any of these columns is missing or fails to convert, the error is
            ' ignored and the rest of this block keeps its earlier values. Cena and Sostojba below
            ' are still read.
            Try
                bGrupaGrOrg = ObjVoInt(sqlRead("Grupa_GrOrg"))
                bGrupaMarza = ObjVoInt(sqlRead("Grupa_Marza"))
                bSifra_Zemja = ObjVoInt(sqlRead("Sifra_Zemja"))
                bTip_Etalon = ObjVoStr(sqlRead("Tip_Etalon"))

                bKolic_Etalon = ObjVoDec(sqlRead("Kolic_Etalon"))
                bDenZaRokIspor = ObjVoInt(sqlRead("DenZaRokIspor"))
                bBrivalin = ObjVoDec(sqlRead("Brivalin"))
                bDolzinaPak = ObjVoStr(sqlRead("Paket_Dolzina"))
                bSirinaPak = ObjVoStr(sqlRead("Paket_Sirina"))
                bVisinaPak = ObjVoStr(sqlRead("Paket_Visina"))
                bDolzinaPal = ObjVoStr(sqlRead("Paleta_Dolzina"))
                bSirinaPal = ObjVoStr(sqlRead("Paleta_Sirina"))
                bVisinaPal = ObjVoStr(sqlRead("Paleta_Visina"))
                bProizvoditel = ObjVoStr(sqlRead("Proizvoditel"))
                bAmbalaza = ObjVoStr(sqlRead("Ambalaza"))
            Catch ex As Exception

            End Try

            ' Read outside the inner Try, so a problem with these columns falls to the outer
            ' handler.
            bCena = ObjVoDec(sqlRead("Cena"))
            bSostojba = ObjVoDec(sqlRead("Sostojba"))
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Reads ABARKOD rows into bBarKodiDrg. It starts with 51 slots, adds 20 whenever full, and
    ''' then cuts to the rows read. Example: 53 rows grow the array to 71 slots, which is then cut
    ''' to 53 entries. Zero rows give one blank entry instead of a zero-length array, the same shape
    ''' DrugoReset leaves.
    ''' </summary>
    Private Sub SmestiBarKodovi(ByVal sqlReadbark As SqlClient.SqlDataReader)
        Dim RbrJos As Integer = -1
        Dim GolemPrMax As Integer = 50
        ReDim bBarKodiDrg(GolemPrMax)

        Do While sqlReadbark.Read
            RbrJos += 1
            If RbrJos > GolemPrMax Then
                GolemPrMax += 20
                ReDim Preserve bBarKodiDrg(GolemPrMax)
            End If
            bBarKodiDrg(RbrJos).Nom = Convert.ToString(sqlReadbark("nom"))
            bBarKodiDrg(RbrJos).Drugo2 = ObjVoStr(sqlReadbark("Drugo2"))
            bBarKodiDrg(RbrJos).Ime_2 = ObjVoStr(sqlReadbark("Ime_2"))
            bBarKodiDrg(RbrJos).ZaKolic = ObjVoDec(sqlReadbark("ZaKolic"))
            bBarKodiDrg(RbrJos).CenaPak = ObjVoDec(sqlReadbark("CenaPak"))
            bBarKodiDrg(RbrJos).OpisPak = ObjVoStr(sqlReadbark("OpisPak"))

        Loop
        If RbrJos < 0 Then  ''Nema ni edna bara
            ReDim bBarKodiDrg(0)
            bBarKodiDrg(0).Nom = ""
            bBarKodiDrg(0).Drugo2 = ""
            bBarKodiDrg(0).Ime_2 = ""
            bBarKodiDrg(0).ZaKolic = 0
            bBarKodiDrg(0).CenaPak = 0
            bBarKodiDrg(0).OpisPak = ""
        Else
            ReDim Preserve bBarKodiDrg(RbrJos)
        End If

    End Sub



    Public ReadOnly Property Sifra_Art() As String
        Get
            Return bSifra_Art
        End Get
    End Property

    ''' <summary>
    ''' The setter trims first and calls ObrabCepnat only when the trimmed value differs, so
    ''' entering the same name again causes no call. Most setters below follow this
    ''' compare-then-call pattern; the ones that differ are noted.
    ''' </summary>
    Public Property ImeArt() As String
        Get
            Return bImeArt
        End Get
        Set(ByVal Value As String)
            Value = Trim(Value)
            If Value <> bImeArt Then
                bImeArt = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same trim and compare as ImeArt. A blank value is sent as an empty string, not NULL.
    ''' </summary>
    Public Property ImeArt2() As String
        Get
            Return bImeArt2
        End Get
        Set(ByVal Value As String)
            Value = Trim(Value)
            If Value <> bImeArt2 Then
                bImeArt2 = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property



    Public Property EdM() As String
        Get
            Return bEdM
        End Get
        Set(ByVal Value As String)
            ' Compares and stores the trimmed value. Edm_Stavi, by contrast, writes bEdM as given,
            ' without trimming and without ObrabCepnat.
            If Value.Trim <> bEdM Then
                bEdM = Value.Trim
                Call ObrabCepnat()
            End If
        End Set
    End Property
    Public Property Alt_EdM() As String
        Get
            Return bAltEdM
        End Get
        Set(ByVal Value As String)
            ' Compares and stores the value untrimmed, unlike EdM.
            If Value <> bAltEdM Then
                bAltEdM = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Sets bEdM with no trim, no change test and no ObrabCepnat. SMatUsl_Stavi, MakProiz_Stavi,
    ''' Sifra_Tar_Stavi and the Drugo *_Stavi setters behave the same way.
    ''' </summary>
    Public WriteOnly Property Edm_Stavi() As String
        Set(ByVal Value As String)
            bEdM = Value
        End Set
    End Property

    ''' <summary>
    ''' Must be set before loading, or PodigniSlika skips the image query.
    ''' </summary>
    Public Property DigniSlikaDali() As Boolean
        Get
            Return bDigniSlikaDali
        End Get
        Set(ByVal value As Boolean)
            bDigniSlikaDali = value
        End Set
    End Property

    ''' <summary>
    ''' The setter always calls ObrabCepnat(True), even when the same bytes are assigned. Assigning
    ''' Nothing makes ZacuvajSlika skip the write; for a loaded image, DodatnoIzm then deletes the
    ''' stored row.
    ''' </summary>
    Public Property Slika() As Byte()
        Get
            Return bSlika
        End Get
        Set(ByVal Value() As Byte)
            bSlika = Value
            Call ObrabCepnat(True)
        End Set
    End Property
    ''' <summary>
    ''' ZacuvajSlika replaces this value whenever the image bytes changed, so a value set here
    ''' survives only when the image stays the same.
    ''' </summary>
    Public Property VerSlika() As String
        Get
            Return bVerSlika
        End Get
        Set(ByVal Value As String)
            bVerSlika = Value
        End Set
    End Property
    ''' <summary>
    ''' A plain setter with no ObrabCepnat. VoRed requires a non-blank value and compares it with
    ''' "U" in the SifAvtoDel check.
    ''' </summary>
    Public Property SMatUsl() As String
        Get
            Return bMatUsl
        End Get
        Set(ByVal Value As String)
            bMatUsl = Value
        End Set
    End Property
    Public WriteOnly Property SMatUsl_Stavi() As String
        Set(ByVal Value As String)
            bMatUsl = Value
        End Set
    End Property
    Public Property MakProiz() As String
        Get
            Return bMakProiz
        End Get
        Set(ByVal Value As String)
            bMakProiz = Value
        End Set
    End Property
    Public WriteOnly Property MakProiz_Stavi() As String
        Set(ByVal Value As String)
            bMakProiz = Value
        End Set
    End Property
    Public Property DaliSurov() As String
        Get
            Return bDaliSurov
        End Get
        Set(ByVal value As String)
            bDaliSurov = value
        End Set
    End Property
    ''' <summary>
    ''' ParamZaednicki sends a value that is blank after trimming as NULL.
    ''' </summary>
    Public Property CarBroj() As String
        Get
            Return bCarBroj
        End Get
        Set(ByVal value As String)
            bCarBroj = value
        End Set
    End Property
    ''' <summary>
    ''' Trims and calls ObrabCepnat on change. VoRed requires a non-blank value.
    ''' </summary>
    Public Property Sifra_Tar() As String
        Get
            Return bSifTar
        End Get
        Set(ByVal Value As String)
            Value = Trim(Value)
            If Value <> bSifTar Then
                bSifTar = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property
    Public WriteOnly Property Sifra_Tar_Stavi() As String
        Set(ByVal Value As String)
            bSifTar = Value
        End Set
    End Property
    ''' <summary>
    ''' Sets the code and its joined name together, with no trim and no ObrabCepnat, so ImePodgrupa
    ''' matches the code without a reload.
    ''' </summary>
    Public Sub Podgr_Stavi(ByVal wSifPgr As String, ByVal wImePgr As String)
        bSifPodg = wSifPgr
        tImePodgrupa = wImePgr
    End Sub
    ''' <summary>
    ''' VoRed requires this value. With SifAvtoDel "D" it also requires the key to start with it.
    ''' </summary>
    Public Property Sifra_podg() As String
        Get
            Return bSifPodg
        End Get
        Set(ByVal Value As String)
            Value = Trim(Value)
            If Value <> bSifPodg Then
                bSifPodg = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property
    ''' <summary>
    ''' ParamZaednicki sends a blank value as NULL and anything else through ObjVoInt.
    ''' </summary>
    Public Property Sifra_div() As String
        Get
            Return bSifDiv
        End Get
        Set(ByVal Value As String)
            Value = Trim(Value)
            If Value <> bSifDiv Then
                bSifDiv = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Trimmed on set. ParamZaednicki sends a blank value as NULL.
    ''' </summary>
    Public Property Sifra_Amb() As String
        Get
            Return bSifraAmb
        End Get
        Set(ByVal Value As String)
            Value = Trim(Value)
            If Value <> bSifraAmb Then
                bSifraAmb = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property
    Public Property Kto() As String
        Get
            Return bSifKom
        End Get
        Set(ByVal Value As String)
            Value = Trim(Value)
            If Value <> bSifKom Then
                bSifKom = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property
    Public Property DrgPodel() As String
        Get
            Return bDrgPodel
        End Get
        Set(ByVal Value As String)
            Value = Trim(Value)
            If Value <> bDrgPodel Then
                bDrgPodel = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property
    Public Property Sifra_ATC() As String
        Get
            Return bSifra_ATC
        End Get
        Set(ByVal Value As String)
            Value = Trim(Value)
            If Value <> bSifra_ATC Then
                bSifra_ATC = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Also sent by ZacuvajKatLokProm when a new article is saved with SifAvtoDel "D".
    ''' </summary>
    Public Property Lokacija() As String
        Get
            Return bLokac
        End Get
        Set(ByVal Value As String)
            Value = Trim(Value)
            If Value <> bLokac Then
                bLokac = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property

    Public Property PopusMar() As String
        Get
            Return bPopustM
        End Get
        Set(ByVal Value As String)
            Value = Trim(Value)
            If Value <> bPopustM Then
                bPopustM = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Plain setters from here through ProcAlkoh store the value with no change test and no
    ''' ObrabCepnat.
    ''' </summary>
    Public Property Marza() As Decimal
        Get
            Return bMarza
        End Get
        Set(ByVal Value As Decimal)
            bMarza = Value
        End Set
    End Property
    Public Property Tezina() As Single
        Get
            Return bTezina
        End Get
        Set(ByVal Value As Single)
            bTezina = Value
        End Set
    End Property
    Public Property BrutoTezina() As Decimal
        Get
            Return bBruto
        End Get
        Set(ByVal Value As Decimal)
            bBruto = Value
        End Set
    End Property

    Public Property KolkuDrg() As Single
        Get
            Return bKolkuDrg
        End Get
        Set(ByVal Value As Single)
            bKolkuDrg = Value
        End Set
    End Property
    ''' <summary>
    ''' NaknadniObr compares this with bBeseDogcena to decide whether to log the price and pass it
    ''' on.
    ''' </summary>
    Public Property Dogcena() As Decimal
        Get
            Return bDogcena
        End Get
        Set(ByVal Value As Decimal)
            bDogcena = Value
        End Set
    End Property
    Public Property Malcena() As Decimal
        Get
            Return bMalCena
        End Get
        Set(ByVal Value As Decimal)
            bMalCena = Value
        End Set
    End Property
    Public Property Gotcena() As Decimal
        Get
            Return bGotCena
        End Get
        Set(ByVal Value As Decimal)
            bGotCena = Value
        End Set
    End Property
    Public Property Specena() As Decimal
        Get
            Return bSpeCena
        End Get
        Set(ByVal Value As Decimal)
            bSpeCena = Value
        End Set
    End Property
    Public Property PCena4() As Decimal
        Get
            Return bPCena4
        End Get
        Set(ByVal Value As Decimal)
            bPCena4 = Value
        End Set
    End Property
    Public Property PCena5() As Decimal
        Get
            Return bPCena5
        End Get
        Set(ByVal Value As Decimal)
            bPCena5 = Value
        End Set
    End Property
    Public Property PCena6() As Decimal
        Get
            Return bPCena6
        End Get
        Set(ByVal Value As Decimal)
            bPCena6 = Value
        End Set
    End Property
    Public Property Imakomerc() As Integer
        Get
            Return bImakomerc
        End Get
        Set(ByVal Value As Integer)
            bImakomerc = Value
        End Set
    End Property
    Public Property Imabroevi() As Integer
        Get
            Return bImabroevi
        End Get
        Set(ByVal Value As Integer)
            bImabroevi = Value
        End Set
    End Property
    Public Property ImaPaleta() As Decimal
        Get
            Return bImaPaleta
        End Get
        Set(ByVal Value As Decimal)
            bImaPaleta = Value
        End Set
    End Property
    Public Property SMin_Sost() As Decimal
        Get
            Return bMinS
        End Get
        Set(ByVal Value As Decimal)
            bMinS = Value
        End Set
    End Property
    Public Property SMax_Sost() As Decimal
        Get
            Return bMaxS
        End Get
        Set(ByVal Value As Decimal)
            bMaxS = Value
        End Set
    End Property
    Public Property SOpt_Sost() As Decimal
        Get
            Return bOptS
        End Get
        Set(ByVal Value As Decimal)
            bOptS = Value
        End Set
    End Property
    Public Property SodrziEd() As Decimal
        Get
            Return bSodrziEd
        End Get
        Set(ByVal Value As Decimal)
            bSodrziEd = Value
        End Set
    End Property
    Public Property ProcAlkoh() As Decimal
        Get
            Return bProcAlkoh
        End Get
        Set(ByVal Value As Decimal)
            bProcAlkoh = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only. bNom changes only through Smesti, DrugoReset and the two bar-code setters.
    ''' </summary>
    Public ReadOnly Property Nom() As String
        Get
            Return bNom
        End Get
    End Property
    Public Property Nabavna() As Decimal
        Get
            Return bNabavna
        End Get
        Set(ByVal Value As Decimal)
            bNabavna = Value
        End Set
    End Property
    Public Property Fakturna() As Decimal
        Get
            Return bFakturna
        End Get
        Set(ByVal Value As Decimal)
            bFakturna = Value
        End Set
    End Property
    ''' <summary>
    ''' Replaces bBarKodiDrg with the entries of Value, keeping all of them in the array and
    ''' clearing bNom. The array is reallocated only when the length differs; the new slots are then
    ''' blank, so every incoming entry counts as changed. ObrabCepnat runs once for each entry that
    ''' differs from the old one.
    ''' </summary>
    Public WriteOnly Property BarKodoviSoKolic() As ABarKod()
        Set(ByVal Value() As ABarKod)
            Dim Brojcinja, i As Integer
            Brojcinja = UBound(Value)
            Dim najni(Brojcinja) As ABarKod
            Array.Copy(Value, najni, Brojcinja + 1)
            If najni.Length <> bBarKodiDrg.Length Then
                ReDim bBarKodiDrg(Brojcinja)
            End If
            bNom = ""
            For i = 0 To Brojcinja

                If Not najni(i).Equals(bBarKodiDrg(i)) Then
                    bBarKodiDrg(i) = najni(i)
                    Call ObrabCepnat()
                End If
            Next

        End Set
    End Property

    ''' <summary>
    ''' The getter returns the stored array itself, so a caller that changes its elements changes
    ''' this object. With SifAvtoDel "D" the setter acts like BarKodoviSoKolic. Otherwise the first
    ''' entry becomes bNom and the others shift down one slot. Example: three entries give bNom =
    ''' Value(0).Nom and a two-entry bBarKodiDrg holding Value(1) and Value(2).
    ''' </summary>
    Public Property BarKodovi() As ABarKod()
        Get
            Return bBarKodiDrg
        End Get
        Set(ByVal Value() As ABarKod)
            Dim najni() As ABarKod
            Dim Brojcinja, i As Integer
            Brojcinja = UBound(Value)
            ReDim najni(Brojcinja)
            Array.Copy(Value, najni, Brojcinja + 1)
            If TekParam.SifAvtoDel = "D" Then
                If najni.Length <> bBarKodiDrg.Length Then
                    ReDim bBarKodiDrg(Brojcinja)
                End If
                bNom = ""
                For i = 0 To Brojcinja
                    If Not najni(i).Equals(bBarKodiDrg(i)) Then
                        bBarKodiDrg(i) = najni(i)
                        Call ObrabCepnat()
                    End If
                Next
            Else
                ' With a single entry or none the extra list is left empty.
                If (najni.Length - 1) <> bBarKodiDrg.Length Then
                    ReDim bBarKodiDrg(Math.Max(Brojcinja, 0) - 1)
                End If
                ' An empty Value clears bNom. Otherwise bNom takes the first entry's Nom, and
                ' ObrabCepnat runs only if that value changed.
                If Brojcinja < 0 Then
                    bNom = ""
                    Call ObrabCepnat()
                ElseIf najni(0).Nom <> bNom Then
                    bNom = najni(0).Nom
                    Call ObrabCepnat()
                End If
                For i = 1 To Brojcinja
                    If Not najni(i).Equals(bBarKodiDrg(i - 1)) Then
                        bBarKodiDrg(i - 1) = najni(i)
                        Call ObrabCepnat()
                    End If
                Next

            End If
        End Set
    End Property
    ''' <summary>
    ''' Nothing is stored as Nothing, which ZacuvajOEM and ProverkiKatartOEM treat as having no OEM
    ''' rows. Otherwise each structure is assigned into bacKatartOEM, which is reallocated only when
    ''' the length differs. No ObrabCepnat call is made.
    ''' </summary>
    Public Property KatartOEM() As KatartOemStru()
        Get
            Return bacKatartOEM
        End Get
        Set(ByVal Value As KatartOemStru())
            If Value Is Nothing Then
                bacKatartOEM = Nothing
                Exit Property
            End If
            Dim Brojcinja As Integer
            Brojcinja = UBound(Value)
            If bacKatartOEM Is Nothing OrElse Value.Length <> bacKatartOEM.Length Then
                ReDim bacKatartOEM(Brojcinja)
            End If
            For i As Integer = 0 To Brojcinja
                bacKatartOEM(i) = Value(i)
            Next
        End Set
    End Property
    ''' <summary>
    ''' Iskluci and RabatDali are plain setters without trimming. Smesti reads Iskluci as "" when
    ''' the column is NULL.
    ''' </summary>
    Public Property Iskluci() As String
        Get
            Return bIskluci
        End Get
        Set(ByVal Value As String)
            bIskluci = Value
        End Set
    End Property
    Public Property RabatDali() As String
        Get
            Return bRabatDali
        End Get
        Set(ByVal Value As String)
            bRabatDali = Value
        End Set
    End Property
    ''' <summary>
    ''' AltSifra, AltIme, AltIme2 and PDA_Ime trim on set but have no change test and no
    ''' ObrabCepnat.
    ''' </summary>
    Public Property AltSifra() As String
        Get
            Return bAltSifra
        End Get
        Set(ByVal Value As String)
            bAltSifra = Value.Trim
        End Set
    End Property
    Public Property AltIme() As String
        Get
            Return bAltIme
        End Get
        Set(ByVal Value As String)
            bAltIme = Value.Trim
        End Set
    End Property
    Public Property AltIme2() As String
        Get
            Return bAltIme2
        End Get
        Set(ByVal Value As String)
            bAltIme2 = Value.Trim
        End Set
    End Property
    Public Property PDA_Ime() As String
        Get
            Return bPDA_Ime
        End Get
        Set(ByVal Value As String)
            bPDA_Ime = Value.Trim
        End Set
    End Property


    ''' <summary>
    ''' RokKontrDali, Prenesen and Aktiven trim on set and are sent as strings, never NULL.
    ''' </summary>
    Public Property RokKontrDali() As String
        Get
            Return bRokKontrDali
        End Get
        Set(ByVal Value As String)
            bRokKontrDali = Value.Trim
        End Set
    End Property
    Public Property Prenesen() As String
        Get
            Return bPrenesen
        End Get
        Set(ByVal Value As String)
            bPrenesen = Value.Trim
        End Set
    End Property
    Public Property Aktiven() As String
        Get
            Return bAktiven
        End Get
        Set(ByVal Value As String)
            bAktiven = Value.Trim
        End Set
    End Property
    ''' <summary>
    ''' Any value other than DaNe.Da turns off the database duplicate check in VoRed.
    ''' </summary>
    Public Property ProveriIstBarKod() As DaNe
        Get
            Return bProveriIstBarKod
        End Get
        Set(ByVal Value As DaNe)
            bProveriIstBarKod = Value
        End Set
    End Property
    Public Property SpecRabat() As Decimal
        Get
            Return bSpecRabat
        End Get
        Set(ByVal Value As Decimal)
            bSpecRabat = Value
        End Set
    End Property
    Public Property Volumen() As Decimal
        Get
            Return bVolumen
        End Get
        Set(ByVal Value As Decimal)
            bVolumen = Value
        End Set
    End Property
    Public Property Uces() As Decimal
        Get
            Return bUces
        End Get
        Set(ByVal Value As Decimal)
            bUces = Value
        End Set
    End Property

    ''' <summary>
    ''' Sent as it is. A reset or a NULL column gives the same constant start value for both ends.
    ''' </summary>
    Public Property SpecRabatOd() As DateTime
        Get
            Return bSpecRabatOd
        End Get
        Set(ByVal Value As DateTime)
            bSpecRabatOd = Value
        End Set
    End Property
    Public Property SpecRabatDo() As DateTime
        Get
            Return bSpecRabatDo
        End Get
        Set(ByVal Value As DateTime)
            bSpecRabatDo = Value
        End Set
    End Property
    ''' <summary>
    ''' Drugo1 to Drugo7 hold text that ParamZaednicki sends through ObjVoInt, or as NULL when
    ''' blank. Smesti loads them without trimming.
    ''' </summary>
    Public Property Drugo1() As String
        Get
            Return bDrugo1
        End Get
        Set(ByVal Value As String)
            bDrugo1 = Value
        End Set
    End Property
    Public WriteOnly Property Drugo1_Stavi() As String
        Set(ByVal Value As String)
            bDrugo1 = Value
        End Set
    End Property
    Public Property Drugo2() As String
        Get
            Return bDrugo2
        End Get
        Set(ByVal Value As String)
            bDrugo2 = Value
        End Set
    End Property
    Public WriteOnly Property Drugo2_Stavi() As String
        Set(ByVal Value As String)
            bDrugo2 = Value
        End Set
    End Property
    Public Property Drugo3() As String
        Get
            Return bDrugo3
        End Get
        Set(ByVal Value As String)
            bDrugo3 = Value
        End Set
    End Property
    Public Property Drugo4() As String
        Get
            Return bDrugo4
        End Get
        Set(ByVal Value As String)
            bDrugo4 = Value
        End Set
    End Property
    Public Property Drugo5() As String
        Get
            Return bDrugo5
        End Get
        Set(ByVal Value As String)
            bDrugo5 = Value
        End Set
    End Property
    Public Property Drugo6() As String
        Get
            Return bDrugo6
        End Get
        Set(ByVal Value As String)
            bDrugo6 = Value
        End Set
    End Property
    Public Property Drugo7() As String
        Get
            Return bDrugo7
        End Get
        Set(ByVal Value As String)
            bDrugo7 = Value
        End Set
    End Property

    ''' <summary>
    ''' Change-checked. The default is DEFROK at midnight, and ParamZaednicki always sends it.
    ''' </summary>
    Public Property Rok_Tra() As DateTime
        Get
            Return bRokTra
        End Get
        Set(ByVal Value As DateTime)
            If Value <> bRokTra Then
                bRokTra = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property

    Public Property RokTraDen() As Int32
        Get
            Return bRokTraDen
        End Get
        Set(ByVal Value As Int32)
            If Value <> bRokTraDen Then
                bRokTraDen = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property


    Public Property Sif_Depoz_Amb() As String
        Get
            Return bSif_Depoz_Amb
        End Get
        Set(ByVal Value As String)
            bSif_Depoz_Amb = Value.Trim
        End Set
    End Property
    Public Property Sifra_KHier() As String
        Get
            Return bSifraKHier
        End Get
        Set(ByVal Value As String)
            bSifraKHier = Value.Trim
        End Set
    End Property


    ''' <summary>
    ''' The Ime* read-only properties return names that Smesti fills only when ImeTugaSifra was set,
    ''' or that Podgr_Stavi sets; otherwise they are blank.
    ''' </summary>
    Public ReadOnly Property ImeKHier() As String
        Get
            Return tImeGrupa
        End Get
    End Property
    Public ReadOnly Property ImePodgrupa() As String
        Get
            Return tImePodgrupa
        End Get
    End Property
    Public ReadOnly Property ImeBrand() As String
        Get
            Return tImeBrand
        End Get
    End Property
    Public ReadOnly Property ImeDrugo1() As String
        Get
            Return tImeDrugo1
        End Get
    End Property
    Public ReadOnly Property ImeDrugo2() As String
        Get
            Return tImeDrugo2
        End Get
    End Property
    Public ReadOnly Property ImeDrugo3() As String
        Get
            Return tImeDrugo3
        End Get
    End Property
    Public ReadOnly Property ImeDrugo4() As String
        Get
            Return tImeDrugo4
        End Get
    End Property
    Public ReadOnly Property ImeDrugo5() As String
        Get
            Return tImeDrugo5
        End Get
    End Property
    Public ReadOnly Property ImeDrugo6() As String
        Get
            Return tImeDrugo6
        End Get
    End Property
    Public ReadOnly Property ImeDrugo7() As String
        Get
            Return tImeDrugo7
        End Get
    End Property
    Public ReadOnly Property ImeDivizija() As String
        Get
            Return tImeDivizija
        End Get
    End Property
    Public ReadOnly Property ImeTarifa() As String
        Get
            Return tImeTar
        End Get
    End Property
    Public ReadOnly Property ImeDobav() As String
        Get
            Return tImeDobav
        End Get
    End Property
    ''' <summary>
    ''' Stored trimmed and upper-cased. A blank value goes to the database as NULL.
    ''' </summary>
    Public Property Kto_Anal() As String
        Get
            Return bKtoAnal
        End Get
        Set(ByVal Value As String)
            bKtoAnal = Value.Trim.ToUpper
        End Set
    End Property

    ''' <summary>
    ''' Trimmed on set. A blank value is sent as NULL.
    ''' </summary>
    Public Property DeklArt() As String
        Get
            Return bDeklArt
        End Get
        Set(ByVal Value As String)
            bDeklArt = Value.Trim
        End Set
    End Property
    ''' <summary>
    ''' Koef and ProcKalo are plain setters and are always sent.
    ''' </summary>
    Public Property Koef() As Decimal
        Get
            Return bKoef
        End Get
        Set(ByVal Value As Decimal)
            bKoef = Value
        End Set
    End Property
    Public Property ProcKalo() As Decimal
        Get
            Return bProcKalo
        End Get
        Set(ByVal Value As Decimal)
            bProcKalo = Value
        End Set
    End Property


    ''' <summary>
    ''' Unlike the other *_Stavi setters this one trims; like them, it makes no ObrabCepnat call.
    ''' </summary>
    Public WriteOnly Property DeklArt_Stavi() As String
        Set(ByVal Value As String)
            bDeklArt = Value.Trim
        End Set
    End Property
    ''' <summary>
    ''' Writes the key directly, without SmestiKluc and without the normalisation ParamPodigni
    ''' applies.
    ''' </summary>
    Public Sub PostaviSifraArtKogaMoras(ByVal Sifra_Art As String)
        bSifra_Art = Sifra_Art
    End Sub
    ''' <summary>
    ''' A Nothing value stays Nothing, which makes ZacuvajKatPriorVidObj write nothing. Otherwise
    ''' the strings are copied, with reallocation only on a length change; an empty input gives a
    ''' zero-length array. No ObrabCepnat call is made.
    ''' </summary>
    Public Property KatPriorVidObj() As String()
        Get
            Return bKatPriorVidObj
        End Get
        Set(ByVal value() As String)
            If value Is Nothing Then
                bKatPriorVidObj = Nothing
                Exit Property
            End If
            Dim Brojcinja As Integer
            Brojcinja = value.Length
            If bKatPriorVidObj Is Nothing OrElse bKatPriorVidObj.Length <> Brojcinja Then
                ReDim bKatPriorVidObj(Brojcinja - 1)
            End If
            Array.Copy(value, bKatPriorVidObj, Brojcinja)
        End Set
    End Property
    ''' <summary>
    ''' The setter always calls ObrabCepnat(True). The value is saved only if TrebaBarKodPakuv was
    ''' set.
    ''' </summary>
    Public Property BarKodPakuv() As String
        Get
            Return bBarKodPakuv
        End Get
        Set(ByVal Value As String)
            bBarKodPakuv = Value
            Call ObrabCepnat(True)
        End Set
    End Property
    ''' <summary>
    ''' Compares the value untrimmed and calls ObrabCepnat on change.
    ''' </summary>
    Public Property VoPDA() As String
        Get
            Return bVoPDA
        End Get
        Set(ByVal Value As String)
            If bVoPDA <> Value Then
                bVoPDA = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Has no getter, and DrugoReset does not clear it.
    ''' </summary>
    Public WriteOnly Property TrebaBarKodPakuv() As Boolean
        Set(ByVal Value As Boolean)
            bTrebaBarKodPakuv = Value
        End Set
    End Property
    ''' <summary>
    ''' Copies Value into bKarakt field by field, reallocating only on a length change. ObrabCepnat
    ''' is called once per element, whether or not that element changed.
    ''' </summary>
    Public Property Karakt() As Karakteristiki()
        Get
            Return bKarakt
        End Get
        Set(ByVal Value As Karakteristiki())
            If Value Is Nothing Then
                bKarakt = Nothing
                Exit Property

            End If
            Dim Brojcinja As Integer
            Brojcinja = UBound(Value)
            Dim najni(Brojcinja) As Karakteristiki
            Array.Copy(Value, najni, Brojcinja + 1)
            If bKarakt Is Nothing OrElse najni.Length <> bKarakt.Length Then
                ReDim bKarakt(Brojcinja)
            End If
            For i As Integer = 0 To Brojcinja
                bKarakt(i).Sifra_Karakt = najni(i).Sifra_Karakt
                bKarakt(i).Karakt = najni(i).Karakt
                Call ObrabCepnat()
            Next
        End Set
    End Property

    ''' <summary>
    ''' The getter and the comparison both trim, so "M " and "M" count as the same scale.
    ''' </summary>
    Public Property Sifra_VelSkala() As String
        Get
            Return bSifVelSkala.Trim
        End Get
        Set(ByVal Value As String)
            If Value.Trim <> bSifVelSkala.Trim Then
                bSifVelSkala = Value.Trim
                Call ObrabCepnat()
            End If
        End Set
    End Property

    ''' <summary>
    ''' ForsVelic and ForsBoi are compared untrimmed. ZacuvajKatVelicBoja writes a row when either
    ''' one is "D".
    ''' </summary>
    Public Property ForsVelic() As String
        Get
            Return bForsVelic
        End Get
        Set(ByVal Value As String)
            If Value <> bForsVelic Then
                bForsVelic = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property

    Public Property ForsBoi() As String
        Get
            Return bForsBoi
        End Get
        Set(ByVal Value As String)
            If Value <> bForsBoi Then
                bForsBoi = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Change-checked. A blank value is sent as NULL.
    ''' </summary>
    Public Property AvtNar() As String
        Get
            Return bAvtNar
        End Get
        Set(ByVal Value As String)
            If Value <> bAvtNar Then
                bAvtNar = Value
                Call ObrabCepnat()
            End If

        End Set
    End Property


    ''' <summary>
    ''' Sifra_TipArtZal and Sifra_LayOutUnit are text that ParamZaednicki sends through ObjVoInt,
    ''' with a blank value as NULL.
    ''' </summary>
    Public Property Sifra_TipArtZal() As String
        Get
            Return bSifra_TipArtZal
        End Get
        Set(ByVal Value As String)
            If Value <> bSifra_TipArtZal Then
                bSifra_TipArtZal = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property

    Public Property Sifra_LayOutUnit() As String
        Get
            Return bSifra_LayOutUnit
        End Get
        Set(ByVal Value As String)
            If Value <> bSifra_LayOutUnit Then
                bSifra_LayOutUnit = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property
    Public Property PrivLabel() As String
        Get
            Return bPrivLabel
        End Get
        Set(ByVal Value As String)
            If Value <> bPrivLabel Then
                bPrivLabel = Value
                Call ObrabCepnat()
            End If

        End Set
    End Property

    ''' <summary>
    ''' With DM5 "D", DrugoReset sets this to "0"; otherwise it starts blank and goes out as NULL.
    ''' </summary>
    Public Property KategArt() As String
        Get
            Return bKategArt
        End Get
        Set(ByVal Value As String)
            If Value <> bKategArt Then
                bKategArt = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property
    Public Property IzvorNab() As String
        Get
            Return bIzvorNab
        End Get
        Set(ByVal Value As String)
            If Value <> bIzvorNab Then
                bIzvorNab = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property
    ''' <summary>
    ''' SeVodiNaZaliha and BlokadaPopust start with constant values under DM5 "D". A blank value is
    ''' sent as NULL.
    ''' </summary>
    Public Property SeVodiNaZaliha() As String
        Get
            Return bSeVodiNaZaliha
        End Get
        Set(ByVal Value As String)
            If Value <> bSeVodiNaZaliha Then
                bSeVodiNaZaliha = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property
    Public Property BlokadaPopust() As String
        Get
            Return bBlokadaPopust
        End Get
        Set(ByVal Value As String)
            If Value <> bBlokadaPopust Then
                bBlokadaPopust = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Sifra_Pat_Man and Sifra_Pat_Ref are sent through ObjVoInt, with a blank value as NULL.
    ''' </summary>
    Public Property Sifra_Pat_Man() As String
        Get
            Return bSifra_Pat_Man
        End Get
        Set(ByVal Value As String)
            If Value <> bSifra_Pat_Man Then
                bSifra_Pat_Man = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property
    Public Property Sifra_Pat_Ref() As String
        Get
            Return bSifra_Pat_Ref
        End Get
        Set(ByVal Value As String)
            If Value <> bSifra_Pat_Ref Then
                bSifra_Pat_Ref = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property
    Public Property TipEtiketa() As String
        Get
            Return bTipEtiketa
        End Get
        Set(ByVal Value As String)
            If Value <> bTipEtiketa Then
                bTipEtiketa = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property
    ''' <summary>
    ''' ASirina, AVisina and ADolzina are text that ParamZaednicki converts with ObjVoInt, with a
    ''' blank value as NULL. The *Pak and *Pal sizes further down go through ObjVoDec instead.
    ''' </summary>
    Public Property ASirina() As String
        Get
            Return bSirina
        End Get
        Set(ByVal Value As String)
            If Value <> bSirina Then
                bSirina = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property
    Public Property AVisina() As String
        Get
            Return bVisina
        End Get
        Set(ByVal Value As String)
            If Value <> bVisina Then
                bVisina = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property
    Public Property ADolzina() As String
        Get
            Return bDolzina
        End Get
        Set(ByVal Value As String)
            If Value <> bDolzina Then
                bDolzina = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property
    ''' <summary>
    ''' With DM5 "D", DrugoReset sets this to "9"; otherwise it starts blank and goes out as NULL.
    ''' </summary>
    Public Property PodTipUsl() As String
        Get
            Return bPodTipUsl
        End Get
        Set(ByVal Value As String)
            If Value <> bPodTipUsl Then
                bPodTipUsl = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Change-checked. A value of 0 goes out as NULL.
    ''' </summary>
    Public Property MultiFaktorNar() As Integer
        Get
            Return bMultiFaktorNar
        End Get
        Set(ByVal Value As Integer)
            If Value <> bMultiFaktorNar Then
                bMultiFaktorNar = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Change-checked. A blank value goes out as NULL.
    ''' </summary>
    Public Property Sifra_Art_Sablon() As String
        Get
            Return bSifra_Art_Sablon
        End Get
        Set(ByVal Value As String)
            If Value <> bSifra_Art_Sablon Then
                bSifra_Art_Sablon = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property
    ''' <summary>
    ''' The date setters compare the whole DateTime, so a different time on the same day also counts
    ''' as a change.
    ''' </summary>
    Public Property Datum_Art_Poc() As Date
        Get
            Return bDatum_Art_Poc
        End Get
        Set(ByVal Value As Date)
            If Value <> bDatum_Art_Poc Then
                bDatum_Art_Poc = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property
    Public Property Datum_Art_Kr() As Date
        Get
            Return bDatum_Art_Kr
        End Get
        Set(ByVal Value As Date)
            If Value <> bDatum_Art_Kr Then
                bDatum_Art_Kr = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property
    Public Property Datum_Art_MozeNar_Poc() As Date
        Get
            Return bDatum_Art_MozeNar_Poc
        End Get
        Set(ByVal Value As Date)
            If Value <> bDatum_Art_MozeNar_Poc Then
                bDatum_Art_MozeNar_Poc = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property
    Public Property Datum_Art_MozeNar_Kr() As Date
        Get
            Return bDatum_Art_MozeNar_Kr
        End Get
        Set(ByVal Value As Date)
            If Value <> bDatum_Art_MozeNar_Kr Then
                bDatum_Art_MozeNar_Kr = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property


    ''' <summary>
    ''' Starts as "D" under DM5 "D" and blank otherwise. A blank value is sent as NULL.
    ''' </summary>
    Public Property StatusArt() As String
        Get
            Return bStatusArt
        End Get
        Set(ByVal Value As String)
            If Value <> bStatusArt Then
                bStatusArt = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property
    Public Property Sezonski() As String
        Get
            Return bSezonski
        End Get
        Set(ByVal Value As String)
            If Value <> bSezonski Then
                bSezonski = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property

    Public Property Promotiven() As String
        Get
            Return bPromotiven
        End Get
        Set(ByVal Value As String)
            If Value <> bPromotiven Then
                bPromotiven = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Change-checked and always sent, including 0.
    ''' </summary>
    Public Property CarProcKata() As Decimal
        Get
            Return bCarProcKata
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bCarProcKata Then
                bCarProcKata = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property

    ''' <summary>
    ''' This setter and the next call ObrabCepnat(True), unlike the other date setters.
    ''' </summary>
    Public Property Datum_Art_MozePriem_Poc() As Date
        Get
            Return bDatum_Art_MozePriem_Poc
        End Get
        Set(ByVal Value As Date)
            If Value <> bDatum_Art_MozePriem_Poc Then
                bDatum_Art_MozePriem_Poc = Value
                Call ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Datum_Art_MozePriem_Kr() As Date
        Get
            Return bDatum_Art_MozePriem_Kr
        End Get
        Set(ByVal Value As Date)
            If Value <> bDatum_Art_MozePriem_Kr Then
                bDatum_Art_MozePriem_Kr = Value
                Call ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' No ObrabCepnat here or in the two Grupa setters below. This value goes out as NULL when 0,
    ''' and the Grupa values are sent only when positive.
    ''' </summary>
    Public Property Broj_PresmGrupa() As Integer
        Get
            Return bBroj_PresmGrupa
        End Get
        Set(ByVal Value As Integer)
            If Value <> bBroj_PresmGrupa Then
                bBroj_PresmGrupa = Value
            End If
        End Set
    End Property

    Public Property Grupa_GrOrg() As Integer
        Get
            Return bGrupaGrOrg
        End Get
        Set(ByVal Value As Integer)
            If Value <> bGrupaGrOrg Then
                bGrupaGrOrg = Value
            End If
        End Set
    End Property
    Public Property Grupa_Marza() As Integer
        Get
            Return bGrupaMarza
        End Get
        Set(ByVal Value As Integer)
            If Value <> bGrupaMarza Then
                bGrupaMarza = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Calls ObrabCepnat(True) on change. A blank value is sent as NULL.
    ''' </summary>
    Public Property PotekloArt() As String
        Get
            Return bPoteklo
        End Get
        Set(ByVal Value As String)
            If Value <> bPoteklo Then
                bPoteklo = Value
                Call ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Calls ObrabCepnat(True) on change. The text goes out through ObjVoInt, with a blank value as
    ''' NULL.
    ''' </summary>
    Public Property DenIspor() As String
        Get
            Return bDenIspor
        End Get
        Set(ByVal Value As String)
            If Value <> bDenIspor Then
                bDenIspor = Value
                Call ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sent only when positive; 0 leaves the parameter out.
    ''' </summary>
    Public Property Sifra_Zemja() As Int32
        Get
            Return bSifra_Zemja
        End Get
        Set(ByVal Value As Int32)
            If bSifra_Zemja <> Value Then
                bSifra_Zemja = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property


    ''' <summary>
    ''' Sent only when non-empty. Kolic_Etalon and DenZaRokIspor below are sent only when positive.
    ''' </summary>
    Public Property Tip_Etalon() As String
        Get
            Return bTip_Etalon
        End Get
        Set(ByVal Value As String)
            If Value <> bTip_Etalon Then
                bTip_Etalon = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property
    Public Property Kolic_Etalon() As Decimal
        Get
            Return bKolic_Etalon
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bKolic_Etalon Then
                bKolic_Etalon = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property

    Public Property DenZaRokIspor() As Integer
        Get
            Return bDenZaRokIspor
        End Get
        Set(ByVal Value As Integer)
            If Value <> bDenZaRokIspor Then
                bDenZaRokIspor = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Change-checked and always sent, including 0.
    ''' </summary>
    Public Property Brivalin() As Decimal
        Get
            Return bBrivalin
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bBrivalin Then
                bBrivalin = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The package and pallet sizes are text that ParamZaednicki converts with ObjVoDec, with a
    ''' blank value as NULL.
    ''' </summary>
    Public Property DolzinaPak() As String
        Get
            Return bDolzinaPak
        End Get
        Set(ByVal Value As String)
            If Value <> bDolzinaPak Then
                bDolzinaPak = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property
    Public Property SirinaPak() As String
        Get
            Return bSirinaPak
        End Get
        Set(ByVal Value As String)
            If bSirinaPak <> Value Then
                bSirinaPak = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property

    Public Property VisinaPak() As String
        Get
            Return bVisinaPak
        End Get
        Set(ByVal Value As String)
            If bVisinaPak <> Value Then
                bVisinaPak = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property
    Public Property DolzinaPal() As String
        Get
            Return bDolzinaPal
        End Get
        Set(ByVal Value As String)
            If bDolzinaPal <> Value Then
                bDolzinaPal = Value
                Call ObrabCepnat()
            End If

        End Set
    End Property
    Public Property SirinaPal() As String
        Get
            Return bSirinaPal
        End Get
        Set(ByVal Value As String)
            If bSirinaPal <> Value Then
                bSirinaPal = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property

    Public Property VisinaPal() As String
        Get
            Return bVisinaPal
        End Get
        Set(ByVal Value As String)
            If bVisinaPal <> Value Then
                bVisinaPal = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Proizvoditel and Ambalaza go out as NULL when blank.
    ''' </summary>
    Public Property Proizvoditel() As String
        Get
            Return bProizvoditel
        End Get
        Set(ByVal Value As String)
            If bProizvoditel <> Value Then
                bProizvoditel = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property
    Public Property Ambalaza() As String
        Get
            Return bAmbalaza
        End Get
        Set(ByVal Value As String)
            If bAmbalaza <> Value Then
                bAmbalaza = Value
                Call ObrabCepnat()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Compares the current prices with the bBese* snapshot to pass prices on and to log them. It
    ''' has three independent parts: a transfer driven by VrziDogcOrg, a transfer of one chosen
    ''' price to VrziNekojaCGrupa, and a log entry for each changed price. It then runs
    ''' rk_Polni_ArkaKat when OdmaVoArkaKat is "D".
    ''' </summary>
    Public Overrides Sub NaknadniObr(ByVal BeseSostojba As SostDataObj)
        If TekParam.VrziDogcOrg <> "" Then
            ' Runs whenever VrziDogcOrg is non-empty, whether or not Dogcena changed.
            If UnvMater.SmeniCenaVoSoa(TekParam.VrziDogcOrg, bSifra_Art, Dogcena, TekParam.Cena1SoDanok, Date.Today) Then

            End If
        End If
        Dim VrziCenaSoa As String
        Dim VrziCena As Boolean
        Dim GrupaNova As Decimal
        ' VrziNekojaCGrupaKojaCena selects the price: 1 is Dogcena with Cena1SoDanok, 2 is MalCena
        ' with Cena2SoDanok, and 3 is GotCena with Cena3SoDanok. A price is sent only if it
        ' changed. Example: with 2, MalCena 120 against bBeseMalCena 100 sends 120; if MalCena
        ' stayed at 100, VrziCena becomes false. A value above 3 also ends in the Else branch.
        If TekParam.VrziNekojaCGrupaKojaCena > 0 Then
            VrziCena = True
            If TekParam.VrziNekojaCGrupaKojaCena = 1 AndAlso bDogcena <> bBeseDogcena Then
                GrupaNova = bDogcena
                VrziCenaSoa = TekParam.Cena1SoDanok
            ElseIf TekParam.VrziNekojaCGrupaKojaCena = 2 AndAlso bMalCena <> bBeseMalCena Then
                GrupaNova = bMalCena
                VrziCenaSoa = TekParam.Cena2SoDanok
            ElseIf TekParam.VrziNekojaCGrupaKojaCena = 3 AndAlso bGotCena <> bBeseGotCena Then
                GrupaNova = bGotCena
                VrziCenaSoa = TekParam.Cena3SoDanok
            Else
                VrziCena = False
            End If
            If VrziCena Then
                UnvMater.SmeniCenaVoSoaGrOrg(TekParam.VrziNekojaCGrupa, bSifra_Art, GrupaNova, VrziCenaSoa, Date.Today)

            End If
        End If
        ' Logs each changed price separately under "1", "2", "3", "F" or "S". Example: Dogcena
        ' loaded as 50 and saved as 55 writes one row with old value 50 and new value 55 under
        ' "1".
        If TekParam.PratiPromFixCeni = "D" Then
            If bDogcena <> bBeseDogcena Then
                ZapisiRazlFix("1", bSifra_Art, bBeseDogcena, bDogcena)
            End If
            If bMalCena <> bBeseMalCena Then
                ZapisiRazlFix("2", bSifra_Art, bBeseMalCena, bMalCena)
            End If
            If bGotCena <> bBeseGotCena Then
                ZapisiRazlFix("3", bSifra_Art, bBeseGotCena, bGotCena)
            End If
            If bFakturna <> bBeseFaktCena Then
                ZapisiRazlFix("F", bSifra_Art, bBeseFaktCena, bFakturna)
            End If
            If bSpeCena <> bBeseSpeCena Then
                ZapisiRazlFix("S", bSifra_Art, bBeseSpeCena, bSpeCena)
            End If
        End If
        If TekParam.OdmaVoArkaKat = "D" Then
            Call OdmaAzVoArkaKat()
        End If
    End Sub
    ''' <summary>
    ''' Runs rk_Polni_ArkaKat for this article on a separate command with a 500-second timeout,
    ''' outside the caller's command. Any error is ignored.
    ''' </summary>
    Private Sub OdmaAzVoArkaKat()
        Dim MojCmd As New SqlClient.SqlCommand

        Try
            With MojCmd
                .Connection = cn
                .CommandText = "rk_Polni_ArkaKat"
                .CommandTimeout = 500
                .CommandType = CommandType.StoredProcedure
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifra_Art))
                .ExecuteNonQuery()

            End With
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Shared, so other code can log a price change as well. It tests PratiPromFixCeni again, so
    ''' callers do not have to.
    ''' </summary>
    Public Shared Sub ZapisiRazlFix(ByVal TipCena As String, ByVal wSifArt As String, ByVal StaraCena As Decimal, ByVal NovaCena As Decimal)
        If TekParam.PratiPromFixCeni = "D" Then
            Dim MojCmd As New SqlClient.SqlCommand
            With MojCmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_ZacuvajRazlFix"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Tip", TipCena))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", wSifArt))
                .Parameters.Add(New SqlClient.SqlParameter("@Stara_Cena", StaraCena))
                .Parameters.Add(New SqlClient.SqlParameter("@Nova_Cena", NovaCena))
                .ExecuteNonQuery()
            End With

        End If
    End Sub
    '' vo prikazot tezinite se delat so TekParam.TezFaktor, vo bazata ne
    Public Shared Function PresmTezinaZaPrikaz(ByVal wTezOdBaza As Decimal) As Decimal
        ' Example: with TezFaktor 1000, a stored 2500 displays as 2.5, and 1234.5678 displays as
        ' 1.235 after rounding to 3 places.
        Return Math.Round(wTezOdBaza / TekParam.TezFaktor, 3)
    End Function
    ''' <summary>
    ''' No rounding on the way in: 2.5 with TezFaktor 1000 stores 2500. A display value that
    ''' PresmTezinaZaPrikaz already rounded cannot recover the lost digits.
    ''' </summary>
    Public Shared Function PresmTezinaZaVoBaza(ByVal wTezOdPrikaz As Decimal) As Decimal
        Return wTezOdPrikaz * TekParam.TezFaktor
    End Function

    '' posstoi li Vekje ovaa sifra
    Public Shared Function PostoiLi(ByVal wSifArt As String) As Boolean
        Dim NasaGreska As Greski

        ' Loads into a throw-away object with PodigniOpcii.Postoecki. The result is only whether
        ' that load succeeds; the loaded data and NasaGreska are discarded.
        Dim PomArt As New BazaArtikl
        If PomArt.Podigni(wSifArt, PodigniOpcii.Postoecki, NasaGreska) Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Uses the same throw-away load as PostoiLi and returns the trimmed name, or "" when the load
    ''' fails. An existing article with a blank name therefore gives the same result as a missing
    ''' one.
    ''' </summary>
    Public Shared Function ImeDaj(ByVal wSifArt As String) As String
        Dim NasaGreska As Greski
        Dim PomArt As New BazaArtikl
        If PomArt.Podigni(wSifArt, PodigniOpcii.Postoecki, NasaGreska) Then
            Return PomArt.ImeArt.Trim
        End If
        Return ""
    End Function
    Public Shared Function DajBarKodIKolicPaket(ByVal wSifArt As String, ByRef wNom As String, ByRef wZaKolic As Decimal) As Boolean
        Try
            Dim MojCmd As New SqlClient.SqlCommand()
            With MojCmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_NajdiBarKodPaket"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", wSifArt))
                .Parameters.Add(New SqlClient.SqlParameter("@Nom", SqlDbType.VarChar, 50))
                .Parameters("@Nom").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@ZaKolic", SqlDbType.Decimal))
                .Parameters("@ZaKolic").Direction = ParameterDirection.Output
                ' Scale 2 on the output decimal, so the quantity comes back with two decimal
                ' places.
                .Parameters("@ZaKolic").Scale = 2
                .ExecuteNonQuery()
                wNom = ObjVoStr(MojCmd.Parameters("@Nom").Value).Trim
                wZaKolic = ObjVoDec(MojCmd.Parameters("@ZaKolic").Value)
            End With
        Catch ex As Exception
            Return False
        End Try
        Return True


    End Function


    ''' <summary>
    ''' Runs sp_Delta_SifArt from wStarArt to wNovArt inside a transaction, with TimeOutGolem as the
    ''' timeout. The procedure's return code decides the result: 0 means success. The transaction is
    ''' committed whatever that code is. Only an exception rolls back, shows the message and returns
    ''' False.
    ''' </summary>
    Public Shared Function PrefrlNaNovArt(ByVal wStarArt As String, ByVal wNovArt As String) As Boolean
        Dim MojCmd As New SqlClient.SqlCommand
        Dim Trans As SqlClient.SqlTransaction
        Dim Uspesno As Boolean = False
        Try
            Trans = cn.BeginTransaction
            With MojCmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Delta_SifArt"
                .Connection = cn
                .Transaction = Trans
                .CommandTimeout = TimeOutGolem()
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@sifra_art_Star", wStarArt))
                .Parameters.Add(New SqlClient.SqlParameter("@sifra_art_Nov", wNovArt))
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                ' With the ReturnValue direction this parameter receives the procedure's RETURN
                ' code; the name @Greska plays no part in that.
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                    Uspesno = True
                Else
                    Uspesno = False
                End If

                Trans.Commit()
            End With
        Catch ex As Exception
            Try
                Trans.Rollback()
            Catch ex1 As Exception

            End Try
            MsgBox(ex.Message)
        End Try
        Return Uspesno
    End Function

End Class
