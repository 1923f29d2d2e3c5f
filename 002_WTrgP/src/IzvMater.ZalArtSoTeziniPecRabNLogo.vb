' Two shared report routines of IzvMater each build a SqlCommand for a stored procedure on the
' shared connection cn and wrap a named Crystal report in a new IzvPreglMater. Each sets the
' heading and output target, hands the main command to PostTekRep, calls Startuvaj, and calls Show
' for output code "E" or "G". ZalArtSoTezini turns its many filter arguments into procedure
' parameters, sending DBNull for each empty string, and gathers filter descriptions through
' IzvPreglOpisi. PecRabNLogo may first execute its item procedure to read output values, then
' attaches logo, header and optional extra sub-report commands before starting the report.
Imports System.Data.SqlClient

Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.OleDb

Imports System.Runtime.InteropServices

Imports WTrgP.modPrv

Partial Public Class IzvMater
#Region "Zaliha na artikli so Tezini"
    ''' <summary>
    ''' Integer filters pass through helpers that can fail on bad text. Brand and ZbBrand use
    ''' Convert.ToInt32, which throws FormatException on non-numeric text, and a non-empty Datum
    ''' must parse with Convert.ToDateTime. SifOrgEd, the Drugo and KDrugo values and Tar go through
    ''' Konv.ObjVoInt instead. KojaTez is never sent to the procedure and only reaches
    ''' ZalihaSoTezina.
    ''' </summary>
    Public Shared Sub ZalArtSoTezini(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal KoiOe As String, ByVal ArtikalOd As String, ByVal ArtikalDo As String, ByVal Grupa As String, ByVal Podgrupa As String, ByVal Lokacija As String, ByVal Komintent As String, ByVal Podred As WTrgP.Podreduvanje, ByVal KojaZaliha As WTrgP.KojaZaliha, ByVal Stavki As WTrgP.DaNe, ByVal Danok As WTrgP.DaNe, _
        ByVal Brand As String, ByVal ZbBrand As String, ByVal KFLok As WTrgP.DaNe, ByVal PrikIskl As WTrgP.DaNe, _
        ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, ByVal Drugo5 As String, ByVal KDrugo1 As String, ByVal KDrugo2 As String, ByVal KDrugo3 As String, ByVal KDrugo4 As String, ByVal KDrugo5 As String, ByVal Tar As String, ByVal KojaTez As String, ByVal PrikVredn As WTrgP.DaNe, ByVal Datum As String)

        ' c_SP1 is both the command text and the second argument of IzvPreglMater, so the
        ' procedure and the name the report is given stay the same.
        Const c_Report As String = "crZalArtSoTezini"
        Const c_SP1 As String = "sp_Zaliha_Art"

        ' The default title is replaced when Datum is given. The final value becomes both the
        ' report heading and the window text.
        Dim NazivRep As String = "TEKOVNA ZALIHA NA ARTIKLI"
        Dim DodFlt As String = ""
        Dim ArtZal As String = ""
        ' These one-letter codes start at their defaults and are switched by the enum arguments
        ' below. They then go either into procedure parameters or into ZalihaSoTezina.
        Dim DanSoDDV As String = "D"
        Dim birObj As String = "S" : Dim GledajPRealiz As String = "D"
        Dim Lokalno As String = "N"
        Dim PlatenostVoPeriod As String = "N"


        Dim cmd As New SqlCommand
        Dim DodOpis As String = ""

        Dim infI As New IzvIfcKom
        Dim KFLokacija As String = ""

        ' KFLokacija stays "" unless KFLok is Da, so the procedure then gets DBNull for
        ' @KFLokacija rather than a "N" code.
        If KFLok = DaNe.Da Then : KFLokacija = "D" : End If
        ' The mapping is inverted: PrikIskl = Ne gives Lokalno "D", and that value is sent as
        ' @Iskluci.
        If PrikIskl = DaNe.Ne Then : Lokalno = "D" : End If

        If Stavki = DaNe.Ne Then : GledajPRealiz = "N" : End If
        If PrikVredn = DaNe.Da Then : PlatenostVoPeriod = "D" : End If

        Dim PrikOE As String = "D"

        ' AndAlso binds tighter than OrElse, so this reads KoiOe <> "" OrElse (SifOrgEd = ""
        ' AndAlso KoiOe = ""). PrikOE stays "D" only when one unit is named in SifOrgEd and KoiOe
        ' is empty. For example, SifOrgEd "5" with KoiOe "" keeps "D", while SifOrgEd "5" with
        ' KoiOe "1,2" gives "N".
        If KoiOe <> "" OrElse SifOrgEd = "" AndAlso KoiOe = "" Then
            PrikOE = "N"
        End If

        ' Only PoIme selects "A"; every other Podreduvanje value keeps "S".
        If Podred = Podreduvanje.PoIme Then
            birObj = "A"
        End If

        ' DodOpis always ends with a line break, so the later filter text starts on its own line
        ' in the report header.
        If Danok = DaNe.Ne Then
            DanSoDDV = "N"
            DodOpis = UCase(resOpisi.GetStrRob("p-bezdanok")) + vbCrLf
        Else
            DodOpis = UCase(resOpisi.GetStrRob("p-sodanok")) + vbCrLf
        End If

        ' The heading shows the date formatted by Konv.ObjVoDate, while the parameter uses
        ' Convert.ToDateTime. Without a date, DodFlt stays "" and only the quantity-filter text
        ' below is added.
        If Datum <> "" Then
            DodFlt = "Datum na zaliha " & Konv.ObjVoDate(Datum) & vbCrLf
            NazivRep = "ZALIHA NA DATUM"
        End If

        Dim PInf As IzvIfc.PolinjaReport

        ' Each branch sets ArtZal for @Koi_Artikli and appends PInf.Tekst when NajdiPoleReportIma
        ' returns True, otherwise a fixed literal. For a KojaZaliha value outside these four,
        ' ArtZal stays "", the procedure gets DBNull and no text is appended.
        If KojaZaliha = WTrgP.KojaZaliha.NeNula Then
            ArtZal = "S"
            If infI.NajdiPoleReportIma("kkZalRaz", PInf) Then
                DodFlt += PInf.Tekst
            Else
                DodFlt += "Zaliha razli~na od 0"
            End If
        ElseIf KojaZaliha = WTrgP.KojaZaliha.Negativni Then
            ArtZal = "N"
            If infI.NajdiPoleReportIma("kkZalNeg", PInf) Then
                DodFlt += PInf.Tekst
            Else
                DodFlt += "Negativna zaliha"
            End If
        ElseIf KojaZaliha = WTrgP.KojaZaliha.Pozitivni Then
            ArtZal = "P"
            If infI.NajdiPoleReportIma("kkZalPoz", PInf) Then
                DodFlt += PInf.Tekst
            Else
                DodFlt += "Pozitivna zaliha"
            End If
        ElseIf KojaZaliha = WTrgP.KojaZaliha.Nula Then
            ArtZal = "0"
            If infI.NajdiPoleReportIma("kkZalNula", PInf) Then
                DodFlt += PInf.Tekst
            Else
                DodFlt += "Zaliha = 0"
            End If
        End If

        ' The command is only configured here, not executed; PostTekRep receives it later.
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = c_SP1
            ' @SoDDV is always sent with "D" or "N", never DBNull.
            .Parameters.Add(New SqlParameter("@SoDDV", DanSoDDV))

            ' SqlClient binds stored-procedure parameters by name, so each name must match the
            ' procedure's declaration; the order of the Add calls does not decide binding.
            If Datum = "" Then
                .Parameters.Add(New SqlParameter("@Datum", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum", Convert.ToDateTime(Datum)))
            End If
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(SifOrgEd)))
            End If
            If KoiOe = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOe))
            End If

            If ArtZal = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Artikli", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Artikli", ArtZal))
            End If

            If ArtikalOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtikalOd))
            End If

            If ArtikalDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtikalDo))
            End If

            If Komintent = "" Then
                .Parameters.Add(New SqlParameter("@Kto", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kto", Komintent))
            End If
            If Grupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Gr", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
            End If
            If Podgrupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Podg", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgrupa))
            End If

            If Lokacija = "" Then
                .Parameters.Add(New SqlParameter("@Lokacija", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Lokacija", Lokacija))
            End If

            If Brand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Brand", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Brand", Convert.ToInt32(Brand)))
            End If

            If ZbBrand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_ZBrand", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_ZBrand", Convert.ToInt32(ZbBrand)))
            End If

            If KFLokacija = "" Then
                .Parameters.Add(New SqlParameter("@KFLokacija", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFLokacija", KFLokacija))
            End If
            ' @Iskluci is always sent, with "D" or "N".
            .Parameters.Add(New SqlParameter("@Iskluci", Lokalno))

            ' The Drugo and KDrugo filters follow one pattern: an empty string becomes DBNull,
            ' otherwise the integer from Konv.ObjVoInt.
            If Drugo1 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo1", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo1", Konv.ObjVoInt(Drugo1)))
            End If

            If Drugo2 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo2", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo2", Konv.ObjVoInt(Drugo2)))
            End If


            If Drugo3 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo3", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo3", Konv.ObjVoInt(Drugo3)))
            End If

            If Drugo4 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo4", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo4", Konv.ObjVoInt(Drugo4)))
            End If

            If Drugo5 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo5", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo5", Konv.ObjVoInt(Drugo5)))
            End If


            If KDrugo1 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo1", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo1", Konv.ObjVoInt(KDrugo1)))
            End If

            If KDrugo2 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo2", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo2", Konv.ObjVoInt(KDrugo2)))
            End If


            If KDrugo3 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo3", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo3", Konv.ObjVoInt(KDrugo3)))
            End If

            If KDrugo4 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo4", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo4", Konv.ObjVoInt(KDrugo4)))
            End If

            If KDrugo5 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo5", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo5", Konv.ObjVoInt(KDrugo5)))
            End If

            ' Tar follows the same rule and maps to @Sifra_Tar.
            If Tar = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Tar", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Tar", Konv.ObjVoInt(Tar)))
            End If

        End With

        ' DodFlt and DodOpis are finished here; any change after this line would not reach the
        ' constructor.
        Dim rep As New IzvPreglMater(c_Report, c_SP1, NazivRep, DodFlt, DodOpis)

        rep.ImaFlaOpisi = True

        Dim pom As New IzvPreglOpisi
        Dim FlaOpisi() As String
        ' PopolniOpisi takes a long positional list in which "" and Ne fill unused slots. Adding
        ' or moving an argument must follow its parameter order exactly. FlaOpisi is declared
        ' without a value, so rep.FlaOpisi gets Nothing unless this call assigns it.
        pom.PopolniOpisi(SifOrgEd, "", KoiOe, "", "", "", "", "", "", "", "", ArtikalOd, ArtikalDo, Komintent, _
            WTrgP.DaNe.Ne, "", WTrgP.DaNe.Ne, "", WTrgP.DaNe.Ne, "", WTrgP.DaNe.Ne, "", Grupa, WTrgP.DaNe.Ne, "", Podgrupa, WTrgP.DaNe.Ne, "", "", WTrgP.DaNe.Ne, _
            "", "", "", "", "", "", "", Brand, WTrgP.DaNe.Ne, "", KDrugo1, WTrgP.DaNe.Ne, "", KDrugo2, WTrgP.DaNe.Ne, "", KDrugo3, WTrgP.DaNe.Ne, "", _
            KDrugo4, WTrgP.DaNe.Ne, "", KDrugo5, WTrgP.DaNe.Ne, "", ZbBrand, WTrgP.DaNe.Ne, "", "", WTrgP.DaNe.Ne, "", Lokacija, KFLok, "", WTrgP.DaNe.Ne, "", _
            WTrgP.DaNe.Ne, "", "", WTrgP.DaNe.Ne, "", Drugo1, WTrgP.DaNe.Ne, "", Drugo2, WTrgP.DaNe.Ne, "", Drugo3, WTrgP.DaNe.Ne, "", Drugo4, WTrgP.DaNe.Ne, "", _
            Drugo5, WTrgP.DaNe.Ne, "", "", WTrgP.DaNe.Ne, "", "", WTrgP.DaNe.Ne, "", "", "", "", "", "", "", "", "", "", "", "", Tar, WTrgP.DaNe.Ne, "", FlaOpisi, "", "")

        rep.FlaOpisi = FlaOpisi
        rep.Text = NazivRep
        rep.OutPutNa = EkranPrinter

        ' PostTekRep receives the command before ZalihaSoTezina passes the five display codes and
        ' before Startuvaj runs.
        rep.PostTekRep(cmd)
        rep.ZalihaSoTezina(KojaTez, PlatenostVoPeriod, PrikOE, GledajPRealiz, birObj)
        rep.Startuvaj()
        ' For any other EkranPrinter value, no window is opened here.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            rep.Show()
        End If

    End Sub
#End Region
    ''' <summary>
    ''' KolkuPrimeroci below 1 returns before any command or report is created. The report name is
    ''' "crRabNal" plus CijRabNal with optional suffixes. For example, with CijRabNal "WELD", KojObr
    ''' Priemnica, MatDokSoSerBr "D" and TipObr "", it becomes "crRabNalPriemWELD_SerBr".
    ''' </summary>
    Public Shared Sub PecRabNLogo(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal BrNal As String, ByVal KolkuPrimeroci As Integer, ByVal CijRabNal As String, ByVal PrikVredn As String, ByVal KojObr As TipObrazec)

        If KolkuPrimeroci < 1 Then Exit Sub

        Dim Cmd As New SqlCommand
        Dim CmdLogo As New SqlCommand
        Dim CmdZIK As New SqlCommand
        Dim cmdSer As New SqlCommand
        Dim CmdRabC As New SqlCommand

        Dim Report As String = "crRabNal" + CijRabNal
        Dim nazivSP As String = "sp_RabNalServis_Stavki"

        ' The title comes from a resource string and is uppercased. It is used both as the report
        ' heading and as the window text.
        Dim NazRab As String = resOpisi.GetStrRob("rt-rabnal").ToUpper

        Dim DodFlt As String
        Dim DodOpis As String

        Dim KomitNazivE As String
        Dim KomitNazivL As String
        Dim DrugoE As String
        Dim DrugoL As String
        Dim PrekinLanec As String
        Dim Kupuva As String
        Dim Datum As String
        Dim Drvo As String
        Dim RefBr As String
        Dim Osiguruvanje As String
        Dim Voz As String
        Dim KoristPred As String
        Dim Tip As String
        Dim KorisNalog As String
        Dim ImenuvanjeVaobicano As String
        Dim BankSmetka As String
        Dim Banka As String
        Dim SoPDVOD As String
        Dim PoDovereno As String
        Dim AMandat As String
        Dim PecatiPOVGrupiMat As String
        Dim PecatiPOVCenMat As String
        Dim GodUnos As String
        Dim SoPDV As String

        Dim Font1, Font2, Font3, Font4, Font5, Font6, Font7, Font8 As Font
        Dim Slika, Koord1, Koord2, Koord3, Koord4, Koord5, Koord6, Koord7 As Koordinati

        Dim ZemjodelskiRN As String

        Dim CodeReader As SqlDataReader

        Dim KolonaImenuvanje As Integer
        Dim KolonaOE As Integer
        Dim LogoID As Integer
        Dim TipObr As String = ""
        Dim IznosRN As Decimal = 0D
        Dim IznosRNSoBukvi As String = ""
        Dim PecatiMaterDokSerBr As String

        Dim BrStavSoBlanko As String
        Dim BlankoRed As Integer

        Dim RepMat As IzvPreglMater

        Dim BrStavkiNaStr As Integer

        PecatiMaterDokSerBr = ""
        ' KlasaStr and CenaStr hold file text read through UnvFunkcii.ZemiCelTXT under PatekaExe.
        ' They are used only when TipObr is "C".
        ZemjodelskiRN = TekParam.ZemiStr("RNodStaRN").Trim
        Dim CVgrMat As String = TekParam.ZemiStr("RabNalCVgrMat").Trim
        Dim KlasaStr As String = UnvFunkcii.ZemiCelTXT(modPrv.PatekaExe, CVgrMat)
        Dim CCenUsl As String = TekParam.ZemiStr("RabNalCCen").Trim
        Dim CenaStr As String = UnvFunkcii.ZemiCelTXT(modPrv.PatekaExe, CCenUsl)
        ' BrStavkiNaStr is sent only with the alternative procedure, and only when greater than
        ' zero.
        BrStavkiNaStr = TekParam.ZemiInt("BrStavkiNaStr")

        ' BrStavSoBlanko "D" enables padding an empty item table with BlankoRed blank rows after
        ' the data arrives.
        BrStavSoBlanko = TekParam.ZemiStr("BlankoRabN")
        BlankoRed = TekParam.ZemiInt("BlankoRedoviRN")

        ' The "Priem" variant applies only when both conditions hold; suffixes below are appended
        ' to whichever name results.
        If KojObr = TipObrazec.Priemnica AndAlso CijRabNal = "WELD" Then Report = "crRabNalPriem" + CijRabNal
        ' nazivSP also names the data table that BrStavkiTabela and DodajRedovi use, so switching
        ' the procedure switches that table name as well.
        If ZemjodelskiRN = "D" Then : nazivSP = "sp_RabNalDok_Od_StaRabNal" : End If
        ' Nothing else in this method assigns these variables, yet later code reads them. LogoID
        ' feeds the logo query, Slika goes to FormatSlika, and the names go to RNLogo, so their
        ' values come from this call.
        NajdiPodZaDok("RN", Konv.ObjVoInt(OrgEd), 0, KomitNazivE, KomitNazivL, DrugoE, DrugoL, PrekinLanec, Kupuva, Datum, Drvo, RefBr, _
                Osiguruvanje, Voz, KoristPred, Tip, KorisNalog, Font1, Font2, Font3, Font4, Font5, Font6, Font7, Font8, _
                Slika, Koord1, Koord2, LogoID, ImenuvanjeVaobicano, BankSmetka, Banka, SoPDVOD, PoDovereno, AMandat, KolonaImenuvanje, KolonaOE, SoPDV, _
                Koord3, Koord4, Koord5, Koord6, PecatiPOVGrupiMat, PecatiPOVCenMat, 0, 0, GodUnos, Koord7, "", "", "", "", "", "")

        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutOgromen()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = nazivSP
            .Parameters.Add(New SqlParameter("@Sifra_OeRab", Konv.ObjVoInt(OrgEd)))
            .Parameters.Add(New SqlParameter("@Broj_RabN", Konv.ObjVoInt(BrNal)))

            ' With the alternative procedure, Cmd is not executed here, so IznosRN stays 0,
            ' IznosRNSoBukvi stays "" and TipObr stays "". The "_TipRNalC" suffix and TekstOdTxt_2
            ' can then never apply.
            If ZemjodelskiRN = "D" Then
                If BrStavkiNaStr > 0 Then
                    .Parameters.Add(New SqlParameter("@BrStavkiNaStr", BrStavkiNaStr))
                End If
            Else
                ' The other path executes the procedure once to read @Iznos, a decimal with scale
                ' 4, and the one-character @Tip_RabNal. The same Cmd, output parameters included,
                ' then goes to PostTekRep.
                .Parameters.Add(New SqlParameter("@Iznos", SqlDbType.Decimal))
                .Parameters("@Iznos").Value = System.DBNull.Value
                .Parameters("@Iznos").Scale = 4
                .Parameters("@Iznos").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Tip_RabNal", SqlDbType.Char))
                .Parameters("@Tip_RabNal").Size = 1
                .Parameters("@Tip_RabNal").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                ' The amount is also spelled out in words for RNLogo; TipObr later picks the
                ' report suffix.
                IznosRN = Konv.ObjVoDec(.Parameters("@Iznos").Value)
                IznosRNSoBukvi = UnvFunkcii.IznosSoBukvi(IznosRN)
                TipObr = Konv.ObjVoStr(.Parameters("@Tip_RabNal").Value)
            End If

        End With

        ' "_SerBr" is added only when TipObr is not "C", so it never combines with "_TipRNalC".
        ' Convert.ToInt16 throws when OrgEd is non-numeric or above 32767.
        If TekParam.MatDokSoSerBr = "D" Then
            If TipObr <> "C" Then
                Report += "_SerBr"
            End If
            With cmdSer
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutOgromen()
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_StavkiPoDok"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(OrgEd)))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", 62))
                .Parameters.Add(New SqlParameter("@Broj_Dok", Convert.ToInt32(BrNal)))
                .Parameters.Add(New SqlParameter("@Sifra_Prim", System.DBNull.Value))
                .Parameters.Add(New SqlParameter("@Imadodatna", System.DBNull.Value))
                CodeReader = .ExecuteReader()

                ' Only the first row's KontrSer is used. With no rows, PecatiMaterDokSerBr stays
                ' "" and Opis23 receives an empty string.
                If CodeReader.Read() Then
                    PecatiMaterDokSerBr = Konv.ObjVoStr(CodeReader("KontrSer"))
                End If
                ' The reader is closed before any other command uses cn; a SqlConnection allows
                ' only one open reader unless multiple active result sets are enabled.
                CodeReader.Close()
            End With
        End If

        If TipObr = "C" Then
            Report += "_TipRNalC"
        End If
        RepMat = New IzvPreglMater(Report, nazivSP, NazRab, DodFlt, DodOpis)

        ' At least one copy is guaranteed by the earlier exit check.
        RepMat.KolkuKopii = KolkuPrimeroci

        RepMat.Text = NazRab
        RepMat.OutPutNa = EkranPrinter

        RepMat.PostTekRep(Cmd)

        ' The row count is read after PostTekRep, so it reflects the data RepMat holds for
        ' nazivSP. A nonzero count leaves the table as it is.
        If BrStavSoBlanko = "D" Then
            Dim BrStaviki As Integer = RepMat.BrStavkiTabela(nazivSP)
            If BrStaviki = 0 Then
                UnvDataTable.DodajRedovi(RepMat.dsTek, nazivSP, BlankoRed, "SMatUsl", "S")
            End If
        End If
        ' This is a text command with LogoID appended as an integer literal. It feeds the
        ' sub-report named "Logo".
        With CmdLogo
            .Connection = cn
            .CommandTimeout = 50
            .CommandText = "Select Picture, PrikPakuv, PrikKomint, AltSifArt, AltImeArt, DecKolic, DecCena, Kasa, IznSoBukvi, PrikSubPoTarifi, MemoGore, MemoDolu, PresmPak, PrikNeispArt, PrikKontrBr, PrikVremePec, PrikTezina from Logo where LogoID=" & LogoID
        End With
        RepMat.PostSubReport(CmdLogo, "Logo")

        ' The header procedure and the sub-report name below both depend on TekParam.Zemjod, so
        ' the command text and the target sub-report always match. @AutoAuto is added only when
        ' TekParam.AutoAuto is set.
        With CmdZIK
            .Connection = cn
            .CommandTimeout = 50
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            If TekParam.Zemjod = "D" Then
                .CommandText = "sp_RabNalServis_Glava_ZIK"
            Else
                .CommandText = "sp_RabNalServis_Glava"
            End If
            .Parameters.Add(New SqlParameter("@Sifra_OeRab", Konv.ObjVoInt(OrgEd)))
            .Parameters.Add(New SqlParameter("@Broj_RabN", Konv.ObjVoInt(BrNal)))
            If TekParam.AutoAuto Then
                .Parameters.Add(New SqlParameter("@AutoAuto", "D"))
            End If
        End With

        If TekParam.Zemjod = "D" Then
            RepMat.PostSubReport(CmdZIK, "sp_RabNalServis_Glava_ZIK")
        Else
            RepMat.PostSubReport(CmdZIK, "sp_RabNalServis_Glava")
        End If

        ' The working-hours sub-report is attached only when Zemjod is "D", and its parameter is
        ' named @Sifra_Oe, not @Sifra_OeRab.
        If TekParam.Zemjod = "D" Then
            With CmdRabC
                .Connection = cn
                .CommandTimeout = 50
                .CommandType = CommandType.StoredProcedure
                .Parameters.Clear()
                .CommandText = "sp_RabNal_RabCasovi_Stavki"
                .Parameters.Add(New SqlParameter("@Sifra_Oe", Konv.ObjVoInt(OrgEd)))
                .Parameters.Add(New SqlParameter("@Broj_RabN", Konv.ObjVoInt(BrNal)))
                RepMat.PostSubReport(CmdRabC, "sp_RabNal_RabCasovi_Stavki")
            End With

        End If

        ' RNLogo combines the values from NajdiPodZaDok with the spelled-out amount and SoPDV.
        RepMat.RNLogo(BrNal, "S", KomitNazivE, KomitNazivL, DrugoE, DrugoL, PrekinLanec, Kupuva, Datum, Drvo, Osiguruvanje, Voz, _
                        KoristPred, Tip, KorisNalog, IznosRNSoBukvi, SoPDV)

        ' Slika comes from NajdiPodZaDok, and PrikVredn is passed through unchanged.
        RepMat.FormatSlika(Slika)
        RepMat.PrikVredn(PrikVredn)
        ' The serial text is shown only under the same flag that read it.
        If TekParam.MatDokSoSerBr = "D" Then
            RepMat.Opis23(PecatiMaterDokSerBr, "")
        End If
        If TipObr = "C" Then
            RepMat.TekstOdTxt_2(KlasaStr, CenaStr)
        End If

        ' Startuvaj runs only after all sub-reports and display settings are attached; calling it
        ' earlier would skip them.
        RepMat.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            RepMat.Show()
        End If
    End Sub

End Class
