' Holds one logo and invoice-layout record, keyed by TipObr, Sifra_OE and Sifra_Dok, and moves it
' between private string fields and SQL Server stored procedures through the BazaOpstObj hooks.
' DrugoReset fills the layout defaults, Smesti copies a data-reader row into the fields, and
' ParamOpst builds the full parameter list that both insert and update send. Setting any key
' property calls SebePodigni once KompletenKluc accepts the key, so that path loads from the b-key
' fields. The public Podigni overload loads from the p-key fields, which it fills first. Layout
' numbers stay strings in memory and are converted only while parameters are built.
Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic

''' <summary>
''' The overridden members give BazaOpstObj the procedure names, the parameter lists, the key check
''' and the row-to-field mapping for the logo record.
''' </summary>
Public Class BazaIzmLogo
    Inherits BazaOpstObj


#Region "Eventi"
    Event SmenetBroj()
    ''' <summary>
    ''' Raised after each load through Podigni or SebePodigni, and again from DodatnoRaise, so
    ''' listeners can copy the freshly loaded values out of the object.
    ''' </summary>
    Event DodeliOdObj()
#End Region
#Region "Privatni Polinja"
    ''' <summary>
    ''' Current record key. KompletenKluc reports the key as incomplete only when all three are
    ''' empty, and Smesti turns a stored "0" into "" so a zero key reads as unset.
    ''' </summary>
    Private bTipObr As String
    Private bSifra_Oe As String
    Private bSifra_Dok As String

    'podatoci za logo
    Private bImeFile As String
    ''' <summary>
    ''' Header texts. Each goes to the procedure as plain text under its own @ name and is read back
    ''' from a column of that name through Konv.ObjVoStr.
    ''' </summary>
    Private bImePret As String
    Private bAdresa As String
    Private bMesto As String
    Private bBanka As String
    Private bZiro As String
    Private bDDVBroj As String
    Private bTel As String
    Private bEMail As String
    ''' <summary>
    ''' Footer texts TextDolu1 to TextDolu7 plus SpecFormaTekst, all sent as plain text. Only Txt1
    ''' and Txt2 have their own font settings.
    ''' </summary>
    Private bTxt1 As String
    Private bTxt2 As String
    Private bTxt3 As String
    Private bSpecFormaTekst As String
    Private bTxt4 As String
    Private bTxt5 As String
    Private bTxt6 As String
    Private bTxt7 As String
    ''' <summary>
    ''' Box positions and sizes held as text and passed through Konv.TxtVoInt16 when sent. Smesti
    ''' turns a stored 0 into "", so an unset box reads back empty rather than "0".
    ''' </summary>
    Private bKomX As String
    Private bKomY As String
    Private bKomVis As String
    Private bKomSir As String
    Private bSlobX As String
    Private bSlobY As String
    Private bSlobVis As String
    Private bSlobSir As String
    Private bLogoX As String
    Private bLogoY As String
    Private bLogoVis As String
    Private bLogoSir As String

    ''' <summary>
    ''' Font settings come in threes per section: the FI value goes as text to FontI_*, the FG value
    ''' through Konv.TxtVoInt16 to FontSi_*, and the FS value as text to FontSt_*. The sections are
    ''' ImePret, Nsl, Komint, Dospeva, SlTekst, Dolu1, EMail and Dolu2.
    ''' </summary>
    Private bFIPret As String
    Private bFGPret As String
    Private bFSPret As String
    Private bFINsl As String
    Private bFGNsl As String
    Private bFSNsl As String
    Private bFIKom As String
    Private bFGKom As String
    Private bFSKom As String
    Private bFIDosp As String
    Private bFGDosp As String
    Private bFSDosp As String
    Private bFISlob As String
    Private bFGSlob As String
    Private bFSSlob As String
    Private bFITxt1 As String
    Private bFGTxt1 As String
    Private bFSTxt1 As String
    Private bFIMail As String
    Private bFGMail As String
    Private bFSMail As String
    Private bFITxt2 As String
    Private bFGTxt2 As String
    Private bFSTxt2 As String

    ''' <summary>
    ''' Most of these are "D"/"N" flags. bLeftOff is a number sent as Int16. The two Dec fields are
    ''' digit counts sent through Konv.ObjVoInt, and bKasa is text.
    ''' </summary>
    Private bPrikPakuv As String
    Private bPrikKomint As String
    Private bPrikAltIme As String
    Private bPrikAltSif As String
    Private bLeftOff As String
    Private bDecKolic As String
    Private bDecCena As String
    Private bKasa As String
    Private bIznSoBukvi As String
    Private bPatnikDaNe As String

    'koordinati za vnesuvanje na stavki kako podatoci na fakturi
    Private bLDolu4 As String
    ''' <summary>
    ''' Left/Top pairs for Dolu4 to Dolu7. Unlike the other coordinates they are sent as the raw
    ''' strings, with no Int16 conversion.
    ''' </summary>
    Private bTDolu4 As String
    Private bLDolu5 As String
    Private bTDolu5 As String
    Private bLDolu6 As String
    Private bTDolu6 As String
    Private bLDolu7 As String
    Private bTDolu7 As String
    Private bPrikBarKod As String
    Private bPrikKontrBr As String
    Private bPrikSubPoTarifi As String
    Private bPrikNeispArt As String
    ''' <summary>
    ''' The memo flags are "D"/"N" and their heights go through Konv.TxtVoInt16. Smesti restores "N"
    ''' for a blank flag and "" for a zero height.
    ''' </summary>
    Private bMemoGore As String
    Private bVisMemoGore As String
    Private bMemoDolu As String
    Private bVisMemoDolu As String
    Private bPakVoKG As String
    Private bPrikVremePec As String
    ''' <summary>
    ''' Extra text and its position. Smesti maps a blank position to "0", the opposite of the
    ''' zero-to-empty rule used for the other coordinates.
    ''' </summary>
    Private bDopTekst As String
    Private bLDopTxt As String
    Private bTDopTxt As String
    Private bPrikTezina As String
    Private bPodr As String
    Private bPrikAltImeKup As String
    ''' <summary>
    ''' Copied to and from the PaperSize column as text, with no default after a load.
    ''' </summary>
    Private bPaperSize As String

    'Logo/Logo
    Private bPicture() As Byte

    ''' <summary>
    ''' Key given to the public Podigni overload. Only ParamKluc_OdParam reads it, so loading by
    ''' this key leaves the b-key fields as they were.
    ''' </summary>
    Private pTipObr As String
    Private pSifra_Oe As String
    Private pSifra_Dok As String

#End Region

#Region "Pravila i Funkcii"

    Public Overrides Function InternoIme() As String
        Return "Logo"
    End Function

    ''' <summary>
    ''' Clearing all three key parts is exactly the state in which KompletenKluc returns False.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifra_Oe = ""
        bTipObr = ""
        bSifra_Dok = ""
    End Sub

    ''' <summary>
    ''' Layout defaults for a new record. The four Dolu positions share Top 400 and step 2760 to the
    ''' right: 120, 2880, 5640, 8400. The picture is dropped, and the font fields are left empty.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bPicture = Nothing
        bImeFile = ""
        bImePret = ""
        bAdresa = "Ulica, 1000 Skopje"
        bMesto = ""
        bBanka = "Banka A.D. Skopje"
        bZiro = "S-ka: 000000000000"
        bDDVBroj = "DDV br.: MK 000000000000000"
        bTel = "Tel. 00/ 000-000"
        bEMail = "www.nekojweb.com.mk   e-mail: nekojmail@nekojweb.com.mk"
        bTxt1 = ""
        bTxt2 = "Reklamacii se primaat vo rok od 3 dena od priemot na stokata so ureden zapisnik."
        bTxt3 = "Vo slu~aj na spor nadle`en e Stopanskiot sud vo Skopje. Vo slu~aj na zadocnuvawe na uplatata }e presmetame zakonska kamata. Stokata e fakturirana vo denarska protivrednost na EUR. Vo slu`aj na promena na kursot }e Ve zadol`ime so nastanatata razlika."
        bSpecFormaTekst = ""
        bTxt4 = "__________________________    PRIMIL"
        bTxt5 = "__________________________    PREDAL"
        bTxt6 = "__________________________    FAKTURIRAL"
        bTxt7 = "__________________________    DIREKTOR"
        ' Komint box: left 5640, top 1200, 5280 wide, 1800 high. Its right edge therefore falls at
        ' 5640 + 5280 = 10920, the same figure as the default free-text width.
        bKomX = "5640"
        bKomY = "1200"
        bKomVis = "1800"
        bKomSir = "5280"
        ' The free-text block starts at 120, 360 and is 10920 wide, so it ends at 11040. Its
        ' height is left empty by default.
        bSlobX = "120"
        bSlobY = "360"
        bSlobVis = ""
        bSlobSir = "10920"
        ' The logo defaults to a 1440 by 1440 square at 600, 100.
        bLogoX = "600"
        bLogoY = "100"
        bLogoVis = "1440"
        bLogoSir = "1440"
        bFIPret = ""
        bFGPret = ""
        bFSPret = ""
        bFINsl = ""
        bFGNsl = ""
        bFSNsl = ""
        bFIKom = ""
        bFGKom = ""
        bFSKom = ""
        bFIDosp = ""
        bFGDosp = ""
        bFSDosp = ""
        bFISlob = ""
        bFGSlob = ""
        bFSSlob = ""
        bFITxt1 = ""
        bFGTxt1 = ""
        bFSTxt1 = ""
        bFITxt2 = ""
        bFGTxt2 = ""
        bFSTxt2 = ""
        bFIMail = ""
        bFGMail = ""
        bFSMail = ""

        ' Flags default to "N" except PrikKomint, PatnikDaNe and PrikSubPoTarifi, which start at
        ' "D". Smesti uses the same fallbacks for the flags it checks.
        bPrikPakuv = "N"
        bPrikKomint = "D"
        bPrikAltSif = "N"
        bPrikAltIme = "N"
        bLeftOff = "6000"
        ' Three decimals for quantity and two for price. Smesti restores these same values when
        ' the stored columns are blank.
        bDecKolic = "3"
        bDecCena = "2"
        bKasa = "Kasa"
        bIznSoBukvi = "N"
        bLDolu4 = "120"
        bTDolu4 = "400"
        bLDolu5 = "2880"
        bTDolu5 = "400"
        bLDolu6 = "5640"
        bTDolu6 = "400"
        bLDolu7 = "8400"
        bTDolu7 = "400"
        bPatnikDaNe = "D"
        bPrikBarKod = "N"
        bPrikKontrBr = "N"
        bPrikVremePec = "N"
        bPrikTezina = "N"
        bPrikSubPoTarifi = "D"
        bPrikNeispArt = "N"
        bPakVoKG = "N"
        bMemoGore = "N"
        bVisMemoGore = ""
        bMemoDolu = "N"
        bVisMemoDolu = ""
        bDopTekst = ""
        bLDopTxt = ""
        bTDopTxt = ""
        bPodr = ""
        bPrikAltImeKup = "N"
        bPaperSize = ""
    End Sub

    ''' <summary>
    ''' Hook through which the base class can raise DodeliOdObj for this type.
    ''' </summary>
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Insert uses the same parameter list as update. Only the procedure name differs, so both
    ''' procedures must accept identical parameter names.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajLogo"
            ParamOpst(MojCmd)

        End With
    End Sub
    ''' <summary>
    ''' Any parameter added to ParamOpst reaches both this update and the insert, so both procedures
    ''' have to be changed together.
    ''' </summary>
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_IzmeniLogo"
            ParamOpst(MojCmd)
        End With
    End Sub
    ''' <summary>
    ''' Delete needs only the three key parameters. Clear runs first so no data parameter left from
    ''' an earlier use is sent.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiLogo"
            .Parameters.Clear()
            ParamKluc(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Parameter list shared by insert and update. It clears first, then adds the key, then every
    ''' data field. Each name must match a parameter the procedures declare.
    ''' </summary>
    Protected Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
            ParamKluc(MojCmd)

            .Parameters.Add(New SqlParameter("@ImeFile", bImeFile))
            ' The parameter type is set to Image explicitly instead of being inferred, and the
            ' byte array is then assigned as its value.
            .Parameters.Add(New SqlParameter("@Picture", SqlDbType.Image)).Value = bPicture
            ' Numeric layout values are stored as text and converted here, e.g. the default "1440"
            ' becomes 1440 as an Int16.
            .Parameters.Add(New SqlParameter("@SirinaLogo", Konv.TxtVoInt16(bLogoSir)))
            .Parameters.Add(New SqlParameter("@VisinaLogo", Konv.TxtVoInt16(bLogoVis)))
            .Parameters.Add(New SqlParameter("@LeftLogo", Konv.TxtVoInt16(bLogoX)))
            .Parameters.Add(New SqlParameter("@TopLogo", Konv.TxtVoInt16(bLogoY)))

            .Parameters.Add(New SqlParameter("@Telefon", bTel))
            .Parameters.Add(New SqlParameter("@ImePret", bImePret))
            .Parameters.Add(New SqlParameter("@Banka", bBanka))
            .Parameters.Add(New SqlParameter("@Mesto", bMesto))
            .Parameters.Add(New SqlParameter("@Adresa", bAdresa))
            .Parameters.Add(New SqlParameter("@Ziro", bZiro))
            .Parameters.Add(New SqlParameter("@DDVBroj", bDDVBroj))
            .Parameters.Add(New SqlParameter("@EMail", bEMail))

            .Parameters.Add(New SqlParameter("@LeftOff", Konv.TxtVoInt16(bLeftOff)))
            .Parameters.Add(New SqlParameter("@TextDolu1", bTxt1))
            .Parameters.Add(New SqlParameter("@TextDolu2", bTxt2))
            .Parameters.Add(New SqlParameter("@TextDolu3", bTxt3))
            .Parameters.Add(New SqlParameter("@SpecFormaTekst", bSpecFormaTekst))
            .Parameters.Add(New SqlParameter("@TextDolu4", bTxt4))
            .Parameters.Add(New SqlParameter("@TextDolu5", bTxt5))
            .Parameters.Add(New SqlParameter("@TextDolu6", bTxt6))
            .Parameters.Add(New SqlParameter("@TextDolu7", bTxt7))

            .Parameters.Add(New SqlParameter("@FontI_ImePret", bFIPret))
            ' Only the FontSi size of each font triple is converted. The FontI and FontSt parts
            ' are sent as text.
            .Parameters.Add(New SqlParameter("@FontSi_ImePret", Konv.TxtVoInt16(bFGPret)))
            .Parameters.Add(New SqlParameter("@FontSt_ImePret", bFSPret))
            .Parameters.Add(New SqlParameter("@FontI_Nsl", bFINsl))
            .Parameters.Add(New SqlParameter("@FontSi_Nsl", Konv.TxtVoInt16(bFGNsl)))
            .Parameters.Add(New SqlParameter("@FontSt_Nsl", bFSNsl))

            .Parameters.Add(New SqlParameter("@FontI_EMail", bFIMail))
            .Parameters.Add(New SqlParameter("@FontSi_EMail", Konv.TxtVoInt16(bFGMail)))
            .Parameters.Add(New SqlParameter("@FontSt_EMail", bFSMail))

            .Parameters.Add(New SqlParameter("@FontI_Komint", bFIKom))
            .Parameters.Add(New SqlParameter("@FontSi_Komint", Konv.TxtVoInt16(bFGKom)))
            .Parameters.Add(New SqlParameter("@FontSt_Komint", bFSKom))
            .Parameters.Add(New SqlParameter("@TopKomint", Konv.TxtVoInt16(bKomY)))
            .Parameters.Add(New SqlParameter("@LeftKomint", Konv.TxtVoInt16(bKomX)))
            .Parameters.Add(New SqlParameter("@SirinaKomint", Konv.TxtVoInt16(bKomSir)))
            .Parameters.Add(New SqlParameter("@VisinaKomint", Konv.TxtVoInt16(bKomVis)))
            .Parameters.Add(New SqlParameter("@FontI_SlTekst", bFISlob))
            .Parameters.Add(New SqlParameter("@FontSi_SlTekst", Konv.TxtVoInt16(bFGSlob)))
            .Parameters.Add(New SqlParameter("@FontSt_SlTekst", bFSSlob))
            .Parameters.Add(New SqlParameter("@TopSlTekst", Konv.TxtVoInt16(bSlobY)))
            .Parameters.Add(New SqlParameter("@LeftSlTekst", Konv.TxtVoInt16(bSlobX)))
            .Parameters.Add(New SqlParameter("@SirinaSlTekst", Konv.TxtVoInt16(bSlobSir)))
            .Parameters.Add(New SqlParameter("@VisinaSlTekst", Konv.TxtVoInt16(bSlobVis)))

            .Parameters.Add(New SqlParameter("@FontI_Dospeva", bFIDosp))
            .Parameters.Add(New SqlParameter("@FontSi_Dospeva", Konv.TxtVoInt16(bFGDosp)))
            .Parameters.Add(New SqlParameter("@FontSt_Dospeva", bFSDosp))

            .Parameters.Add(New SqlParameter("@FontI_Dolu1", bFITxt1))
            .Parameters.Add(New SqlParameter("@FontSi_Dolu1", Konv.TxtVoInt16(bFGTxt1)))
            .Parameters.Add(New SqlParameter("@FontSt_Dolu1", bFSTxt1))

            .Parameters.Add(New SqlParameter("@FontI_Dolu2", bFITxt2))
            .Parameters.Add(New SqlParameter("@FontSi_Dolu2", Konv.TxtVoInt16(bFGTxt2)))
            .Parameters.Add(New SqlParameter("@FontSt_Dolu2", bFSTxt2))

            .Parameters.Add(New SqlParameter("@PrikPakuv", bPrikPakuv))
            .Parameters.Add(New SqlParameter("@PrikKomint", bPrikKomint))
            .Parameters.Add(New SqlParameter("@AltImeArt", bPrikAltIme))
            .Parameters.Add(New SqlParameter("@AltSifArt", bPrikAltSif))
            ' The decimal counts go through Konv.ObjVoInt rather than TxtVoInt16, and Kasa goes
            ' through Konv.ObjVoStr.
            .Parameters.Add(New SqlParameter("@DecKolic", Konv.ObjVoInt(bDecKolic)))
            .Parameters.Add(New SqlParameter("@DecCena", Konv.ObjVoInt(bDecCena)))
            .Parameters.Add(New SqlParameter("@Kasa", Konv.ObjVoStr(bKasa)))
            .Parameters.Add(New SqlParameter("@IznSoBukvi", bIznSoBukvi))
            ' Dolu coordinates are passed as raw strings, so the procedure receives them as text.
            .Parameters.Add(New SqlParameter("@LeftDolu4", bLDolu4))
            .Parameters.Add(New SqlParameter("@TopDolu4", bTDolu4))
            .Parameters.Add(New SqlParameter("@LeftDolu5", bLDolu5))
            .Parameters.Add(New SqlParameter("@TopDolu5", bTDolu5))
            .Parameters.Add(New SqlParameter("@LeftDolu6", bLDolu6))
            .Parameters.Add(New SqlParameter("@TopDolu6", bTDolu6))
            .Parameters.Add(New SqlParameter("@LeftDolu7", bLDolu7))
            .Parameters.Add(New SqlParameter("@TopDolu7", bTDolu7))
            .Parameters.Add(New SqlParameter("@PatnikDaNe", bPatnikDaNe))
            .Parameters.Add(New SqlParameter("@PrikBarKod", bPrikBarKod))
            .Parameters.Add(New SqlParameter("@PrikKontrBr", bPrikKontrBr))
            .Parameters.Add(New SqlParameter("@PrikVremePec", bPrikVremePec))
            .Parameters.Add(New SqlParameter("@PrikTezina", bPrikTezina))
            .Parameters.Add(New SqlParameter("@PrikSubPoTarifi", bPrikSubPoTarifi))
            .Parameters.Add(New SqlParameter("@PrikNeispArt", bPrikNeispArt))
            ' The field named bPakVoKG is sent as @PresmPak and read back from the PresmPak
            ' column.
            .Parameters.Add(New SqlParameter("@PresmPak", bPakVoKG))
            .Parameters.Add(New SqlParameter("@MemoGore", bMemoGore))
            ' Memo heights convert through Konv.TxtVoInt16, while their D/N flags stay text.
            .Parameters.Add(New SqlParameter("@VisMemoGore", Konv.TxtVoInt16(bVisMemoGore)))
            .Parameters.Add(New SqlParameter("@MemoDolu", bMemoDolu))
            .Parameters.Add(New SqlParameter("@VisMemoDolu", Konv.TxtVoInt16(bVisMemoDolu)))
            .Parameters.Add(New SqlParameter("@DopTekst", Konv.ObjVoStr(bDopTekst)))
            .Parameters.Add(New SqlParameter("@LeftDopTxt", Konv.TxtVoInt16(bLDopTxt)))
            .Parameters.Add(New SqlParameter("@TopDopTxt", Konv.TxtVoInt16(bTDopTxt)))
            .Parameters.Add(New SqlParameter("@Podr", bPodr))
            .Parameters.Add(New SqlParameter("@PrikAltImeKup", bPrikAltImeKup))
            .Parameters.Add(New SqlParameter("@PaperSize", bPaperSize))
        End With
    End Sub

    ''' <summary>
    ''' Builds the key from the current b-fields. TipObr stays text; Sifra_OE and Sifra_Dok are
    ''' converted to Int16. Delete, insert, update and self-loads all use this.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@TipObr", bTipObr))
            .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.TxtVoInt16(bSifra_Oe)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", Konv.TxtVoInt16(bSifra_Dok)))

        End With
    End Sub
    ''' <summary>
    ''' Same three parameter names as ParamKluc, but filled from the p-fields that the Podigni
    ''' overload sets.
    ''' </summary>
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@TipObr", pTipObr))
            .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.TxtVoInt16(pSifra_Oe)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", Konv.TxtVoInt16(pSifra_Dok)))
        End With
    End Sub

    ''' <summary>
    ''' Validation before saving. An object whose eSostojba is Nedefiniran fails with the text
    ''' "Nedefiniran". Otherwise the result depends on whether Pole holds a field name.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim Pole As String
        Dim msg As String
        Dim strPole As String

        ' Message pieces are looked up by the keys "nevneseno" and "pole" and joined with the
        ' field name when one is missing.
        msg = resTek.GetStrRob("nevneseno")
        strPole = resTek.GetStrRob("pole")

        Pole = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' A field name in Pole produces the "nevneseno" text, then the "pole" text, then the name,
        ' and returns False.
        If Pole <> "" Then
            NasaGreska.Poraka = msg + strPole + Pole
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Copies one reader row into the fields. With DaliSifra False the key fields keep their
    ''' current values and only the data columns are copied.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                ' A stored key of 0 becomes "", e.g. Sifra_Dok 0 reads "0" and is cleared, so
                ' KompletenKluc and the key setters treat it as unset.
                bSifra_Dok = Convert.ToString(sqlRead("Sifra_Dok"))
                If bSifra_Dok.Trim = "0" Then bSifra_Dok = ""
                bSifra_Oe = Convert.ToString(sqlRead("Sifra_OE"))
                If bSifra_Oe.Trim = "0" Then bSifra_Oe = ""
                bTipObr = Convert.ToString(sqlRead("TipObr"))
                If bTipObr.Trim = "0" Then bTipObr = ""
            End If

            ' A null Picture column clears the array, so no earlier image stays after the
            ' load.
            If sqlRead("Picture") IsNot DBNull.Value Then
                bPicture = CType(sqlRead("Picture"), Byte())
            Else
                bPicture = Nothing
            End If

            ' Text columns go through Konv.ObjVoStr, while the layout numbers below use
            ' Convert.ToString, which turns a DBNull into "".
            bImeFile = Konv.ObjVoStr(sqlRead("ImeFile"))
            bImePret = Konv.ObjVoStr(sqlRead("ImePret"))
            bAdresa = Konv.ObjVoStr(sqlRead("Adresa"))
            bMesto = Konv.ObjVoStr(sqlRead("Mesto"))

            bBanka = Konv.ObjVoStr(sqlRead("Banka"))
            bZiro = Konv.ObjVoStr(sqlRead("Ziro"))
            bDDVBroj = Konv.ObjVoStr(sqlRead("DDVBroj"))
            bTel = Konv.ObjVoStr(sqlRead("Telefon"))
            bEMail = Konv.ObjVoStr(sqlRead("EMail"))

            ' A LeftOff of 0 is read as "" rather than the reset default "6000".
            bLeftOff = Konv.ObjVoStr(sqlRead("LeftOff"))
            If bLeftOff.Trim = "0" Then bLeftOff = ""
            bTxt1 = Konv.ObjVoStr(sqlRead("TextDolu1"))
            bTxt2 = Konv.ObjVoStr(sqlRead("TextDolu2"))
            bTxt3 = Konv.ObjVoStr(sqlRead("TextDolu3"))
            bSpecFormaTekst = Konv.ObjVoStr(sqlRead("SpecFormaTekst"))
            bTxt4 = Konv.ObjVoStr(sqlRead("TextDolu4"))
            bTxt5 = Konv.ObjVoStr(sqlRead("TextDolu5"))
            bTxt6 = Konv.ObjVoStr(sqlRead("TextDolu6"))
            bTxt7 = Konv.ObjVoStr(sqlRead("TextDolu7"))

            ' Each box coordinate follows the same rule: the number is read as text and "0"
            ' becomes "", e.g. a stored LeftKomint 0 leaves LeftKom empty.
            bKomX = Convert.ToString(sqlRead("LeftKomint"))
            If bKomX.Trim = "0" Then bKomX = ""
            bKomY = Convert.ToString(sqlRead("TopKomint"))
            If bKomY.Trim = "0" Then bKomY = ""
            bKomVis = Convert.ToString(sqlRead("VisinaKomint"))
            If bKomVis.Trim = "0" Then bKomVis = ""
            bKomSir = Convert.ToString(sqlRead("SirinaKomint"))
            If bKomSir.Trim = "0" Then bKomSir = ""

            bSlobX = Convert.ToString(sqlRead("LeftSlTekst"))
            If bSlobX.Trim = "0" Then bSlobX = ""
            bSlobY = Convert.ToString(sqlRead("TopSlTekst"))
            If bSlobY.Trim = "0" Then bSlobY = ""
            bSlobVis = Convert.ToString(sqlRead("VisinaSlTekst"))
            If bSlobVis.Trim = "0" Then bSlobVis = ""
            bSlobSir = Convert.ToString(sqlRead("SirinaSlTekst"))
            If bSlobSir.Trim = "0" Then bSlobSir = ""

            bLogoX = Convert.ToString(sqlRead("LeftLogo"))
            If bLogoX.Trim = "0" Then bLogoX = ""
            bLogoY = Convert.ToString(sqlRead("TopLogo"))
            If bLogoY.Trim = "0" Then bLogoY = ""
            bLogoVis = Convert.ToString(sqlRead("VisinaLogo"))
            If bLogoVis.Trim = "0" Then bLogoVis = ""
            bLogoSir = Convert.ToString(sqlRead("SirinaLogo"))
            If bLogoSir.Trim = "0" Then bLogoSir = ""


            ' Only the size part of each font triple has its "0" cleared. Font names and styles
            ' are copied as read.
            bFIPret = Konv.ObjVoStr(sqlRead("FontI_ImePret"))
            bFGPret = Konv.ObjVoStr(sqlRead("FontSi_ImePret"))
            If bFGPret.Trim = "0" Then bFGPret = ""
            bFSPret = Konv.ObjVoStr(sqlRead("FontSt_ImePret"))
            bFINsl = Konv.ObjVoStr(sqlRead("FontI_Nsl"))
            bFGNsl = Konv.ObjVoStr(sqlRead("FontSi_Nsl"))
            If bFGNsl.Trim = "0" Then bFGNsl = ""
            bFSNsl = Konv.ObjVoStr(sqlRead("FontSt_Nsl"))
            bFIKom = Konv.ObjVoStr(sqlRead("FontI_Komint"))
            bFGKom = Konv.ObjVoStr(sqlRead("FontSi_Komint"))
            If bFGKom.Trim = "0" Then bFGKom = ""
            bFSKom = Konv.ObjVoStr(sqlRead("FontSt_Komint"))

            bFIDosp = Konv.ObjVoStr(sqlRead("FontI_Dospeva"))
            bFGDosp = Konv.ObjVoStr(sqlRead("FontSi_Dospeva"))
            If bFGDosp.Trim = "0" Then bFGDosp = ""
            bFSDosp = Konv.ObjVoStr(sqlRead("FontSt_Dospeva"))

            bFISlob = Konv.ObjVoStr(sqlRead("FontI_SlTekst"))
            bFGSlob = Konv.ObjVoStr(sqlRead("FontSi_SlTekst"))
            If bFGSlob.Trim = "0" Then bFGSlob = ""
            bFSSlob = Konv.ObjVoStr(sqlRead("FontSt_SlTekst"))

            bFITxt1 = Konv.ObjVoStr(sqlRead("FontI_Dolu1"))
            bFGTxt1 = Konv.ObjVoStr(sqlRead("FontSi_Dolu1"))
            If bFGTxt1.Trim = "0" Then bFGTxt1 = ""
            bFSTxt1 = Konv.ObjVoStr(sqlRead("FontSt_Dolu1"))

            bFITxt2 = Konv.ObjVoStr(sqlRead("FontI_Dolu2"))
            bFGTxt2 = Konv.ObjVoStr(sqlRead("FontSi_Dolu2"))
            If bFGTxt2.Trim = "0" Then bFGTxt2 = ""
            bFSTxt2 = Konv.ObjVoStr(sqlRead("FontSt_Dolu2"))

            bFIMail = Konv.ObjVoStr(sqlRead("FontI_EMail"))
            bFGMail = Konv.ObjVoStr(sqlRead("FontSi_EMail"))
            If bFGMail.Trim = "0" Then bFGMail = ""
            bFSMail = Konv.ObjVoStr(sqlRead("FontSt_EMail"))


            ' These four flags are copied as read, with no fallback, unlike the flags further
            ' down.
            bPrikPakuv = Konv.ObjVoStr(sqlRead("PrikPakuv"))
            bPrikKomint = Konv.ObjVoStr(sqlRead("PrikKomint"))
            bPrikAltSif = Konv.ObjVoStr(sqlRead("AltSifArt"))
            bPrikAltIme = Konv.ObjVoStr(sqlRead("AltImeArt"))

            ' A blank decimal count, e.g. "  ", trims to "" and falls back to "3". The price count
            ' falls back to "2", matching DrugoReset.
            bDecKolic = Konv.ObjVoStr(sqlRead("DecKolic"))
            If bDecKolic.Trim = "" Or bDecKolic Is DBNull.Value Then bDecKolic = "3"
            bDecCena = Konv.ObjVoStr(sqlRead("DecCena"))
            If bDecCena.Trim = "" Or bDecCena Is DBNull.Value Then bDecCena = "2"

            bKasa = Konv.ObjVoStr(sqlRead("Kasa"))
            ' Each of these flags falls back to "N" when blank, except PrikSubPoTarifi, which
            ' falls back to "D" as in DrugoReset.
            bIznSoBukvi = Konv.ObjVoStr(sqlRead("IznSoBukvi"))
            If bIznSoBukvi.Trim = "" Or bIznSoBukvi Is DBNull.Value Then bIznSoBukvi = "N"
            bPrikBarKod = Konv.ObjVoStr(sqlRead("PrikBarKod"))
            If bPrikBarKod.Trim = "" Or bPrikBarKod Is DBNull.Value Then bPrikBarKod = "N"
            bPrikKontrBr = Konv.ObjVoStr(sqlRead("PrikKontrBr"))
            If bPrikKontrBr.Trim = "" Or bPrikKontrBr Is DBNull.Value Then bPrikKontrBr = "N"
            bPrikVremePec = Konv.ObjVoStr(sqlRead("PrikVremePec"))
            If bPrikVremePec.Trim = "" Or bPrikVremePec Is DBNull.Value Then bPrikVremePec = "N"
            bPrikTezina = Konv.ObjVoStr(sqlRead("PrikTezina"))
            If bPrikTezina.Trim = "" Or bPrikTezina Is DBNull.Value Then bPrikTezina = "N"
            bPrikSubPoTarifi = Konv.ObjVoStr(sqlRead("PrikSubPoTarifi"))
            If bPrikSubPoTarifi.Trim = "" Or bPrikSubPoTarifi Is DBNull.Value Then bPrikSubPoTarifi = "D"
            bPrikNeispArt = Konv.ObjVoStr(sqlRead("PrikNeispArt"))
            If bPrikNeispArt.Trim = "" Or bPrikNeispArt Is DBNull.Value Then bPrikNeispArt = "N"

            ' Convert.ToString gives "" for a null column, so a null MemoGore becomes "N". A zero
            ' height becomes "", as with the coordinates.
            bMemoGore = Convert.ToString(sqlRead("MemoGore"))
            If bMemoGore.Trim = "" Then bMemoGore = "N"
            bVisMemoGore = Convert.ToString(sqlRead("VisMemoGore"))
            If bVisMemoGore.Trim = "0" Then bVisMemoGore = ""
            bMemoDolu = Convert.ToString(sqlRead("MemoDolu"))
            If bMemoDolu.Trim = "" Then bMemoDolu = "N"
            bVisMemoDolu = Convert.ToString(sqlRead("VisMemoDolu"))
            If bVisMemoDolu.Trim = "0" Then bVisMemoDolu = ""

            ' A blank PresmPak falls back to "N".
            bPakVoKG = Konv.ObjVoStr(sqlRead("PresmPak"))
            If bPakVoKG.Trim = "" OrElse bPakVoKG Is DBNull.Value Then bPakVoKG = "N"

            ' The Dolu coordinates clear a stored "0" to "" like the box coordinates, even though
            ' ParamOpst sends them back as raw strings.
            bLDolu4 = Convert.ToString(sqlRead("LeftDolu4"))
            If bLDolu4.Trim = "0" Then bLDolu4 = ""
            bTDolu4 = Convert.ToString(sqlRead("TopDolu4"))
            If bTDolu4.Trim = "0" Then bTDolu4 = ""
            bLDolu5 = Convert.ToString(sqlRead("LeftDolu5"))
            If bLDolu5.Trim = "0" Then bLDolu5 = ""
            bTDolu5 = Convert.ToString(sqlRead("TopDolu5"))
            If bTDolu5.Trim = "0" Then bTDolu5 = ""
            bLDolu6 = Convert.ToString(sqlRead("LeftDolu6"))
            If bLDolu6.Trim = "0" Then bLDolu6 = ""
            bTDolu6 = Convert.ToString(sqlRead("TopDolu6"))
            If bTDolu6.Trim = "0" Then bTDolu6 = ""
            bLDolu7 = Convert.ToString(sqlRead("LeftDolu7"))
            If bLDolu7.Trim = "0" Then bLDolu7 = ""
            bTDolu7 = Convert.ToString(sqlRead("TopDolu7"))
            If bTDolu7.Trim = "0" Then bTDolu7 = ""
            ' A blank PatnikDaNe falls back to "D", the same default as DrugoReset.
            bPatnikDaNe = Convert.ToString(sqlRead("PatnikDaNe"))
            If bPatnikDaNe.Trim = "" Then bPatnikDaNe = "D"

            ' The extra-text position fills a blank with "0" instead of clearing zeros: a null
            ' LeftDopTxt reads "" and becomes "0".
            bDopTekst = Convert.ToString(sqlRead("DopTekst"))
            bLDopTxt = Convert.ToString(sqlRead("LeftDopTxt"))
            If bLDopTxt.Trim = "" Then bLDopTxt = "0"
            bTDopTxt = Convert.ToString(sqlRead("TopDopTxt"))
            If bTDopTxt.Trim = "" Then bTDopTxt = "0"
            bPodr = Konv.ObjVoStr(sqlRead("Podr"))
            ' A blank PrikAltImeKup falls back to "N". PaperSize is taken as read, and may be
            ' empty.
            bPrikAltImeKup = Konv.ObjVoStr(sqlRead("PrikAltImeKup"))
            If bPrikAltImeKup.Trim = "" Or bPrikAltImeKup Is DBNull.Value Then bPrikAltImeKup = "N"
            bPaperSize = Konv.ObjVoStr(sqlRead("PaperSize"))

        Catch ex As Exception
            ' Any failure part-way through shows a message box and is rethrown.
            ' Fields read before the failure hold the new row, the rest keep their previous
            ' values, and the caller sees that the load failed.
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Load parameters: a True flag uses the b-key via ParamKluc, and False uses the p-key via
    ''' ParamKluc_OdParam. Inside this sub the Boolean parameter hides the private SebePodigni
    ''' function of the same name.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniLogo"
            .Parameters.Clear()

            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If

        End With
    End Sub

    ''' <summary>
    ''' Returns False only when all three key parts are empty. One non-empty part is enough for
    ''' True, e.g. Sifra_Oe "1" with the other two empty, so the first key setter already triggers a
    ''' load.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_Dok = "" AndAlso bSifra_Oe = "" AndAlso bTipObr = "" Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Loads by an explicit key without changing the current b-key. It passes False, the value for
    ''' which ParamPodigni picks the p-key parameters.
    ''' </summary>
    Public Overloads Function Podigni(ByVal Sifra_Dok As String, ByVal Sifra_Oe As String, ByVal TipObr As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean


        ' The p-fields must be filled before the call, because ParamKluc_OdParam reads them while
        ' the load parameters are built.
        pSifra_Dok = Sifra_Dok
        pSifra_Oe = Sifra_Oe
        pTipObr = TipObr

        Podigni = Podigni(False, OpcPostoi, NasaGreska)

        ' Raised whether the load succeeded or not, so listeners also run after a failed load.
        RaiseEvent DodeliOdObj()

    End Function

    ''' <summary>
    ''' Load by the current b-key, used by the key setters with the PostoiNepostoi option. Its error
    ''' object is not passed on, and the setters ignore the result.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
        RaiseEvent DodeliOdObj()

    End Function

#Region "Svojstva"
    ''' <summary>
    ''' Key setter: the value is trimmed before it is stored, e.g. " 12 " becomes "12". A Nothing
    ''' value fails at Trim. The setter then reloads whenever KompletenKluc accepts the key.
    ''' </summary>
    Public Property Sifra_Oe() As String
        Get
            Return bSifra_Oe
        End Get
        Set(ByVal Value As String)
            bSifra_Oe = Value.Trim
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same trim-then-load rule as Sifra_Oe. Setting the key parts one after another can trigger a
    ''' load after each assignment.
    ''' </summary>
    Public Property TipObr() As String
        Get
            Return bTipObr
        End Get
        Set(ByVal Value As String)
            bTipObr = Value.Trim
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Last of the three key setters. It trims, then loads when any key part is non-empty.
    ''' </summary>
    Public Property Sifra_Dok() As String
        Get
            Return bSifra_Dok
        End Get
        Set(ByVal Value As String)
            bSifra_Dok = Value.Trim
            If KompletenKluc(True) Then
                SebePodigni()
            End If

        End Set
    End Property
    ''' <summary>
    ''' Data setters return early when the value is unchanged, so ObrabCepnat(True) runs only on a
    ''' real change. VB string comparison treats Nothing as "", so Nothing over "" also returns
    ''' early.
    ''' </summary>
    Public Property ImeFile() As String
        Get
            Return bImeFile
        End Get
        Set(ByVal Value As String)
            If Value = bImeFile Then Return
            bImeFile = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property ImePret() As String
        Get
            Return bImePret
        End Get
        Set(ByVal Value As String)
            If Value = bImePret Then Return
            bImePret = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property Adresa() As String
        Get
            Return bAdresa
        End Get
        Set(ByVal Value As String)
            If Value = bAdresa Then Return
            bAdresa = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property Mesto() As String
        Get
            Return bMesto
        End Get
        Set(ByVal Value As String)
            If Value = bMesto Then Return
            bMesto = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property Banka() As String
        Get
            Return bBanka
        End Get
        Set(ByVal Value As String)
            If Value = bBanka Then Return
            bBanka = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property Ziro() As String
        Get
            Return bZiro
        End Get
        Set(ByVal Value As String)
            If Value = bZiro Then Return
            bZiro = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property DDVBroj() As String
        Get
            Return bDDVBroj
        End Get
        Set(ByVal Value As String)
            If Value = bDDVBroj Then Return
            bDDVBroj = Value
            ObrabCepnat(True)
        End Set
    End Property
    ''' <summary>
    ''' The property is named Telefon, while the field is bTel; the column and parameter are both
    ''' Telefon.
    ''' </summary>
    Public Property Telefon() As String
        Get
            Return bTel
        End Get
        Set(ByVal Value As String)
            If Value = bTel Then Return
            bTel = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property EMail() As String
        Get
            Return bEMail
        End Get
        Set(ByVal Value As String)
            If Value = bEMail Then Return
            bEMail = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property LeftOff() As String
        Get
            Return bLeftOff
        End Get
        Set(ByVal Value As String)
            If Value = bLeftOff Then Return
            bLeftOff = Value
            ObrabCepnat(True)
        End Set
    End Property
    ''' <summary>
    ''' Footer line one (TextDolu1). Its font is set by FITxt1, FGTxt1 and FSTxt1 (the Dolu1
    ''' triple).
    ''' </summary>
    Public Property Txt1() As String
        Get
            Return bTxt1
        End Get
        Set(ByVal Value As String)
            If Value = bTxt1 Then Return
            bTxt1 = Value
            ObrabCepnat(True)
        End Set
    End Property
    ''' <summary>
    ''' Footer line two (TextDolu2). Its font is set by the Dolu2 triple FITxt2, FGTxt2 and FSTxt2.
    ''' </summary>
    Public Property Txt2() As String
        Get
            Return bTxt2
        End Get
        Set(ByVal Value As String)
            If Value = bTxt2 Then Return
            bTxt2 = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property Txt3() As String
        Get
            Return bTxt3
        End Get
        Set(ByVal Value As String)
            If Value = bTxt3 Then Return
            bTxt3 = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property SpecFormaTekst() As String
        Get
            Return bSpecFormaTekst
        End Get
        Set(ByVal Value As String)
            If Value = bSpecFormaTekst Then Return
            bSpecFormaTekst = Value
            ObrabCepnat(True)
        End Set
    End Property
    ''' <summary>
    ''' Footer lines four to seven default to an underscore line followed by a label and are sent as
    ''' TextDolu4 to TextDolu7.
    ''' </summary>
    Public Property Txt4() As String
        Get
            Return bTxt4
        End Get
        Set(ByVal Value As String)
            If Value = bTxt4 Then Return
            bTxt4 = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property Txt5() As String
        Get
            Return bTxt5
        End Get
        Set(ByVal Value As String)
            If Value = bTxt5 Then Return
            bTxt5 = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property Txt6() As String
        Get
            Return bTxt6
        End Get
        Set(ByVal Value As String)
            If Value = bTxt6 Then Return
            bTxt6 = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property Txt7() As String
        Get
            Return bTxt7
        End Get
        Set(ByVal Value As String)
            If Value = bTxt7 Then Return
            bTxt7 = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property LeftKom() As String
        Get
            Return bKomX
        End Get
        Set(ByVal Value As String)
            If Value = bKomX Then Return
            bKomX = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property TopKom() As String
        Get
            Return bKomY
        End Get
        Set(ByVal Value As String)
            If Value = bKomY Then Return
            bKomY = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property KomVis() As String
        Get
            Return bKomVis
        End Get
        Set(ByVal Value As String)
            If Value = bKomVis Then Return
            bKomVis = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property KomSir() As String
        Get
            Return bKomSir
        End Get
        Set(ByVal Value As String)
            If Value = bKomSir Then Return
            bKomSir = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property SlobX() As String
        Get
            Return bSlobX
        End Get
        Set(ByVal Value As String)
            If Value = bSlobX Then Return
            bSlobX = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property SlobY() As String
        Get
            Return bSlobY
        End Get
        Set(ByVal Value As String)
            If Value = bSlobY Then Return
            bSlobY = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property SlobVis() As String
        Get
            Return bSlobVis
        End Get
        Set(ByVal Value As String)
            If Value = bSlobVis Then Return
            bSlobVis = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property SlobSir() As String
        Get
            Return bSlobSir
        End Get
        Set(ByVal Value As String)
            If Value = bSlobSir Then Return
            bSlobSir = Value
            ObrabCepnat(True)
        End Set
    End Property
    ''' <summary>
    ''' The logo box properties map to LeftLogo, TopLogo, SirinaLogo and VisinaLogo, and are each
    ''' converted to Int16 on save.
    ''' </summary>
    Public Property LogoX() As String
        Get
            Return bLogoX
        End Get
        Set(ByVal Value As String)
            If Value = bLogoX Then Return
            bLogoX = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property LogoY() As String
        Get
            Return bLogoY
        End Get
        Set(ByVal Value As String)
            If Value = bLogoY Then Return
            bLogoY = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property LogoSir() As String
        Get
            Return bLogoSir
        End Get
        Set(ByVal Value As String)
            If Value = bLogoSir Then Return
            bLogoSir = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property LogoVis() As String
        Get
            Return bLogoVis
        End Get
        Set(ByVal Value As String)
            If Value = bLogoVis Then Return
            bLogoVis = Value
            ObrabCepnat(True)
        End Set
    End Property

    Public Property FIPret() As String
        Get
            Return bFIPret
        End Get
        Set(ByVal Value As String)
            If Value = bFIPret Then Return
            bFIPret = Value
            ObrabCepnat(True)
        End Set
    End Property
    ''' <summary>
    ''' Font size for ImePret, converted through Konv.TxtVoInt16 on save. A stored 0 reads back as
    ''' "".
    ''' </summary>
    Public Property FGPret() As String
        Get
            Return bFGPret
        End Get
        Set(ByVal Value As String)
            If Value = bFGPret Then Return
            bFGPret = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property FSPret() As String
        Get
            Return bFSPret
        End Get
        Set(ByVal Value As String)
            If Value = bFSPret Then Return
            bFSPret = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property FINsl() As String
        Get
            Return bFINsl
        End Get
        Set(ByVal Value As String)
            If Value = bFINsl Then Return
            bFINsl = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property FGNsl() As String
        Get
            Return bFGNsl
        End Get
        Set(ByVal Value As String)
            If Value = bFGNsl Then Return
            bFGNsl = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property FSNsl() As String
        Get
            Return bFSNsl
        End Get
        Set(ByVal Value As String)
            If Value = bFSNsl Then Return
            bFSNsl = Value
            ObrabCepnat(True)
        End Set
    End Property
    ''' <summary>
    ''' Komint font triple. Its size, FGKom, is the only part with a zero-to-empty rule on load.
    ''' </summary>
    Public Property FIKom() As String
        Get
            Return bFIKom
        End Get
        Set(ByVal Value As String)
            If Value = bFIKom Then Return
            bFIKom = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property FGKom() As String
        Get
            Return bFGKom
        End Get
        Set(ByVal Value As String)
            If Value = bFGKom Then Return
            bFGKom = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property FSKom() As String
        Get
            Return bFSKom
        End Get
        Set(ByVal Value As String)
            If Value = bFSKom Then Return
            bFSKom = Value
            ObrabCepnat(True)
        End Set
    End Property
    ''' <summary>
    ''' Dospeva font triple, sent as FontI_Dospeva, FontSi_Dospeva and FontSt_Dospeva.
    ''' </summary>
    Public Property FIDosp() As String
        Get
            Return bFIDosp
        End Get
        Set(ByVal Value As String)
            If Value = bFIDosp Then Return
            bFIDosp = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property FGDosp() As String
        Get
            Return bFGDosp
        End Get
        Set(ByVal Value As String)
            If Value = bFGDosp Then Return
            bFGDosp = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property FSDosp() As String
        Get
            Return bFSDosp
        End Get
        Set(ByVal Value As String)
            If Value = bFSDosp Then Return
            bFSDosp = Value
            ObrabCepnat(True)
        End Set
    End Property
    ''' <summary>
    ''' SlTekst font triple for the free-text block placed by SlobX, SlobY, SlobSir and SlobVis.
    ''' </summary>
    Public Property FISlob() As String
        Get
            Return bFISlob
        End Get
        Set(ByVal Value As String)
            If Value = bFISlob Then Return
            bFISlob = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property FGSlob() As String
        Get
            Return bFGSlob
        End Get
        Set(ByVal Value As String)
            If Value = bFGSlob Then Return
            bFGSlob = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property FSSlob() As String
        Get
            Return bFSSlob
        End Get
        Set(ByVal Value As String)
            If Value = bFSSlob Then Return
            bFSSlob = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property FITxt1() As String
        Get
            Return bFITxt1
        End Get
        Set(ByVal Value As String)
            If Value = bFITxt1 Then Return
            bFITxt1 = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property FGTxt1() As String
        Get
            Return bFGTxt1
        End Get
        Set(ByVal Value As String)
            If Value = bFGTxt1 Then Return
            bFGTxt1 = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property FSTxt1() As String
        Get
            Return bFSTxt1
        End Get
        Set(ByVal Value As String)
            If Value = bFSTxt1 Then Return
            bFSTxt1 = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property FITxt2() As String
        Get
            Return bFITxt2
        End Get
        Set(ByVal Value As String)
            If Value = bFITxt2 Then Return
            bFITxt2 = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property FGTxt2() As String
        Get
            Return bFGTxt2
        End Get
        Set(ByVal Value As String)
            If Value = bFGTxt2 Then Return
            bFGTxt2 = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property FSTxt2() As String
        Get
            Return bFSTxt2
        End Get
        Set(ByVal Value As String)
            If Value = bFSTxt2 Then Return
            bFSTxt2 = Value
            ObrabCepnat(True)
        End Set
    End Property
    ''' <summary>
    ''' Email font triple, sent as FontI_EMail, FontSi_EMail and FontSt_EMail.
    ''' </summary>
    Public Property FIMail() As String
        Get
            Return bFIMail
        End Get
        Set(ByVal Value As String)
            If Value = bFIMail Then Return
            bFIMail = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property FGMail() As String
        Get
            Return bFGMail
        End Get
        Set(ByVal Value As String)
            If Value = bFGMail Then Return
            bFGMail = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property FSMail() As String
        Get
            Return bFSMail
        End Get
        Set(ByVal Value As String)
            If Value = bFSMail Then Return
            bFSMail = Value
            ObrabCepnat(True)
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other data properties there is no change check and no ObrabCepnat call. The
    ''' caller's array reference is stored as is, so later changes to that array alter what
    ''' ParamOpst sends.
    ''' </summary>
    Public Property Picture() As Byte()
        Get
            Return bPicture
        End Get
        Set(ByVal Value() As Byte)
            bPicture = Value
        End Set
    End Property
    Public Property PrikPakuv() As String
        Get
            Return bPrikPakuv
        End Get
        Set(ByVal Value As String)
            If Value = bPrikPakuv Then Return
            bPrikPakuv = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property PrikKomint() As String
        Get
            Return bPrikKomint
        End Get
        Set(ByVal Value As String)
            If Value = bPrikKomint Then Return
            bPrikKomint = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property PrikAltIme() As String
        Get
            Return bPrikAltIme
        End Get
        Set(ByVal Value As String)
            If Value = bPrikAltIme Then Return
            bPrikAltIme = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property PrikAltSif() As String
        Get
            Return bPrikAltSif
        End Get
        Set(ByVal Value As String)
            If Value = bPrikAltSif Then Return
            bPrikAltSif = Value
            ObrabCepnat(True)
        End Set
    End Property
    ''' <summary>
    ''' Digit count passed through Konv.ObjVoInt on save. A blank stored value reloads as "3".
    ''' </summary>
    Public Property DecKolic() As String
        Get
            Return bDecKolic
        End Get
        Set(ByVal Value As String)
            If Value = bDecKolic Then Return
            bDecKolic = Value
            ObrabCepnat(True)
        End Set
    End Property
    ''' <summary>
    ''' Digit count for prices. A blank stored value reloads as "2".
    ''' </summary>
    Public Property DecCena() As String
        Get
            Return bDecCena
        End Get
        Set(ByVal Value As String)
            If Value = bDecCena Then Return
            bDecCena = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property Kasa() As String
        Get
            Return bKasa
        End Get
        Set(ByVal Value As String)
            If Value = bKasa Then Return
            bKasa = Value
            ObrabCepnat(True)
        End Set
    End Property
    ''' <summary>
    ''' IznBukvi maps to bIznSoBukvi and the IznSoBukvi column. A blank value reloads as "N".
    ''' </summary>
    Public Property IznBukvi() As String
        Get
            Return bIznSoBukvi
        End Get
        Set(ByVal Value As String)
            If Value = bIznSoBukvi Then Return
            bIznSoBukvi = Value
            ObrabCepnat(True)
        End Set
    End Property
    ''' <summary>
    ''' Dolu4 left position, kept and sent as raw text. A stored "0" reloads as "".
    ''' </summary>
    Public Property LDolu4() As String
        Get
            Return bLDolu4
        End Get
        Set(ByVal Value As String)
            If Value = bLDolu4 Then Return
            bLDolu4 = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property TDolu4() As String
        Get
            Return bTDolu4
        End Get
        Set(ByVal Value As String)
            If Value = bTDolu4 Then Return
            bTDolu4 = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property LDolu5() As String
        Get
            Return bLDolu5
        End Get
        Set(ByVal Value As String)
            If Value = bLDolu5 Then Return
            bLDolu5 = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property TDolu5() As String
        Get
            Return bTDolu5
        End Get
        Set(ByVal Value As String)
            If Value = bTDolu5 Then Return
            bTDolu5 = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property LDolu6() As String
        Get
            Return bLDolu6
        End Get
        Set(ByVal Value As String)
            If Value = bLDolu6 Then Return
            bLDolu6 = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property TDolu6() As String
        Get
            Return bTDolu6
        End Get
        Set(ByVal Value As String)
            If Value = bTDolu6 Then Return
            bTDolu6 = Value
            ObrabCepnat(True)
        End Set
    End Property
    ''' <summary>
    ''' The last Dolu pair defaults to 8400, 400, the fourth step of 2760 from 120.
    ''' </summary>
    Public Property LDolu7() As String
        Get
            Return bLDolu7
        End Get
        Set(ByVal Value As String)
            If Value = bLDolu7 Then Return
            bLDolu7 = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property TDolu7() As String
        Get
            Return bTDolu7
        End Get
        Set(ByVal Value As String)
            If Value = bTDolu7 Then Return
            bTDolu7 = Value
            ObrabCepnat(True)
        End Set
    End Property
    ''' <summary>
    ''' PatnikDN maps to bPatnikDaNe. A blank stored value reloads as "D".
    ''' </summary>
    Public Property PatnikDN() As String
        Get
            Return bPatnikDaNe
        End Get
        Set(ByVal Value As String)
            If Value = bPatnikDaNe Then Return
            bPatnikDaNe = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property PrikBarKod() As String
        Get
            Return bPrikBarKod
        End Get
        Set(ByVal Value As String)
            If Value = bPrikBarKod Then Return
            bPrikBarKod = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property PrikKontrBr() As String
        Get
            Return bPrikKontrBr
        End Get
        Set(ByVal Value As String)
            If Value = bPrikKontrBr Then Return
            bPrikKontrBr = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property PrikVremePec() As String
        Get
            Return bPrikVremePec
        End Get
        Set(ByVal Value As String)
            If Value = bPrikVremePec Then Return
            bPrikVremePec = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property PrikTezina() As String
        Get
            Return bPrikTezina
        End Get
        Set(ByVal Value As String)
            If Value = bPrikTezina Then Return
            bPrikTezina = Value
            ObrabCepnat(True)
        End Set
    End Property

    ''' <summary>
    ''' The one flag among the later Prik ones whose blank reload and reset default are "D".
    ''' </summary>
    Public Property PrikSubPoTarifi() As String
        Get
            Return bPrikSubPoTarifi
        End Get
        Set(ByVal Value As String)
            If Value = bPrikSubPoTarifi Then Return
            bPrikSubPoTarifi = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property PrikNeispArt() As String
        Get
            Return bPrikNeispArt
        End Get
        Set(ByVal Value As String)
            If Value = bPrikNeispArt Then Return
            bPrikNeispArt = Value
            ObrabCepnat(True)
        End Set
    End Property
    ''' <summary>
    ''' Kept in bPakVoKG but sent and read as PresmPak. A blank value reloads as "N".
    ''' </summary>
    Public Property PakVoKG() As String
        Get
            Return bPakVoKG
        End Get
        Set(ByVal Value As String)
            If Value = bPakVoKG Then Return
            bPakVoKG = Value
            ObrabCepnat(True)
        End Set
    End Property

    ''' <summary>
    ''' MemoGoreDN maps to bMemoGore. A null or blank column reloads as "N".
    ''' </summary>
    Public Property MemoGoreDN() As String
        Get
            Return bMemoGore
        End Get
        Set(ByVal Value As String)
            If Value = bMemoGore Then Return
            bMemoGore = Value
            ObrabCepnat(True)
        End Set
    End Property
    ''' <summary>
    ''' Height converted through Konv.TxtVoInt16 on save. A stored 0 reloads as "".
    ''' </summary>
    Public Property VisMemoGore() As String
        Get
            Return bVisMemoGore
        End Get
        Set(ByVal Value As String)
            If Value = bVisMemoGore Then Return
            bVisMemoGore = Value
            ObrabCepnat(True)
        End Set
    End Property
    ''' <summary>
    ''' MemoDoluDN maps to bMemoDolu, with the same "N" fallback as MemoGoreDN.
    ''' </summary>
    Public Property MemoDoluDN() As String
        Get
            Return bMemoDolu
        End Get
        Set(ByVal Value As String)
            If Value = bMemoDolu Then Return
            bMemoDolu = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property VisMemoDolu() As String
        Get
            Return bVisMemoDolu
        End Get
        Set(ByVal Value As String)
            If Value = bVisMemoDolu Then Return
            bVisMemoDolu = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property DopTekst() As String
        Get
            Return bDopTekst
        End Get
        Set(ByVal Value As String)
            If Value = bDopTekst Then Return
            bDopTekst = Value
            ObrabCepnat(True)
        End Set
    End Property
    ''' <summary>
    ''' LDopTxt and TDopTxt reload a blank as "0" rather than "", and are sent as Int16.
    ''' </summary>
    Public Property LDopTxt() As String
        Get
            Return bLDopTxt
        End Get
        Set(ByVal Value As String)
            If Value = bLDopTxt Then Return
            bLDopTxt = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property TDopTxt() As String
        Get
            Return bTDopTxt
        End Get
        Set(ByVal Value As String)
            If Value = bTDopTxt Then Return
            bTDopTxt = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property Podr() As String
        Get
            Return bPodr
        End Get
        Set(ByVal Value As String)
            If Value = bPodr Then Return
            bPodr = Value
            ObrabCepnat(True)
        End Set
    End Property
    ''' <summary>
    ''' A blank stored value reloads as "N".
    ''' </summary>
    Public Property PrikAltImeKup() As String
        Get
            Return bPrikAltImeKup
        End Get
        Set(ByVal Value As String)
            If Value = bPrikAltImeKup Then Return
            bPrikAltImeKup = Value
            ObrabCepnat(True)
        End Set
    End Property
    ''' <summary>
    ''' PapSize maps to bPaperSize and the PaperSize column. It is empty after reset and copied as
    ''' read on load.
    ''' </summary>
    Public Property PapSize() As String
        Get
            Return bPaperSize
        End Get
        Set(ByVal Value As String)
            If Value = bPaperSize Then Return
            bPaperSize = Value
            ObrabCepnat(True)
        End Set
    End Property
#End Region


#End Region
End Class
