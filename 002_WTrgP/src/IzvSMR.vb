''' <summary>
''' Shared entry points, one per report. Each builds a stored-procedure command on the shared
''' connection cn, creates an IzvPreglSMR with a title and criteria text, hands the command over
''' with PostTekRep and only then calls Startuvaj. Nothing here opens, closes or disposes the
''' command or the connection.
''' </summary>
Public Class IzvSMR

    ''' <summary>
    ''' Stock movement report through sp_Smr_Promet. Each empty filter string is left out of the
    ''' command rather than sent as NULL.
    ''' </summary>
    Public Shared Sub VlezIzlezSostojba(ByVal EkranPrinter As String, ByVal wXMLParam As FormatIzv.XMLParamStru, _
                                 ByVal wVkluciIzv As VkluciIzvOpc.VkluciIzvStru, ByVal acOpcKoloni() As String, ByVal acNevidliviKoloni() As String, _
                                 ByVal Sifra_OE As String, ByVal wSifGrOrg As String, _
                                 ByVal SiteDatumi As Boolean, ByVal Datum_Dok_Od As Date, ByVal Datum_Dok_Do As Date, _
                                 ByVal wGr As String, ByVal wPodgr As String, ByVal wDob As String, _
                                 ByVal wAltSmr As String)

        Dim cmd As New SqlClient.SqlCommand
        Dim Rpt As IzvPreglSMR
        Dim strUpit As String, strUslov As String
        Dim SodrzinaNaKriterium As String, OpisVoIzvestuvanje As String

        Dim ImeReportCrExe As String = IzvPreglOpst.ImeRptKojStoGoNema()

        strUpit = "sp_Smr_Promet"

        'POSTAVUVANJE KRITERIUM  
        SodrzinaNaKriterium = ""
        strUslov = ""
        SodrzinaNaKriterium = SodrzinaNaKriterium & FormatIzv.OrgEdinici(Sifra_OE, wSifGrOrg)
        If wGr <> "" Then
            SodrzinaNaKriterium = SodrzinaNaKriterium & "Grupa:" & BazaGrupi.ImeDaj(wGr)
        End If
        If wPodgr <> "" Then
            SodrzinaNaKriterium = SodrzinaNaKriterium & "Podgrupa:" & BazaPodgrupi.ImeDaj(wPodgr)
        End If
        If wDob <> "" Then
            SodrzinaNaKriterium = SodrzinaNaKriterium & "Dobav:" & BazaKomint.ImeDaj(wDob)
        End If
        OpisVoIzvestuvanje = "Vlez / Izlez / Sostojba"
        strUslov = strUslov & FormatIzv.PeriodDok(SiteDatumi, Datum_Dok_Od, Datum_Dok_Do)

        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = strUpit
            .CommandTimeout = TekOpc.TimeOutOgromen()
            ' Parameters that are not added take the stored procedure's own defaults, which is not
            ' the same as sending NULL. If the procedure has no default for one of them, the call
            ' fails.
            If Sifra_OE <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Sifra_OE))
            End If
            If wSifGrOrg <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", wSifGrOrg))
            End If

            If wAltSmr <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@AltPromet", wAltSmr))
            End If
            ' Unlike @Sifra_OE, this parameter is always sent, even when Sifra_OE is empty.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE_Ceni", Sifra_OE))

            ' With SiteDatumi = True no dates are sent. Datum_Dok_Od and Datum_Dok_Do are then
            ' unused by the command but are still passed to SMR_VlezIzlezSostojba below.
            If SiteDatumi = False Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Datum_Dok_Od))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Datum_Dok_Do))
            End If

            ' ImeGrupa wins over SifraGrupa. With neither set, @TrebaGrupa is left out and the
            ' procedure default applies.
            If wVkluciIzv.ImeGrupa = True Then
                .Parameters.Add(New SqlClient.SqlParameter("@TrebaGrupa", "I"))
            ElseIf wVkluciIzv.SifraGrupa = True Then
                .Parameters.Add(New SqlClient.SqlParameter("@TrebaGrupa", "S"))
            End If

            If wVkluciIzv.ImePodgrupa = True Then
                .Parameters.Add(New SqlClient.SqlParameter("@TrebaPodGrupa", "I"))
            End If

            If wGr <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", wGr))
            End If
            If wPodgr <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", wPodgr))
            End If
            If wDob <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", wDob))
            End If

        End With


        Rpt = New IzvPreglSMR(ImeReportCrExe, strUpit, OpisVoIzvestuvanje, SodrzinaNaKriterium, strUslov, acOpcKoloni, acNevidliviKoloni)
        Rpt.Text = OpisVoIzvestuvanje
        Rpt.OutPutNa = EkranPrinter
        Rpt.XMLParam = wXMLParam
        Rpt.SMR_VlezIzlezSostojba(Sifra_OE, SiteDatumi, Datum_Dok_Od, Datum_Dok_Do)

        Rpt.PostTekRep(cmd)

        ' wAltSmr is used twice, as @AltPromet above and as the argument to Startuvaj, so both
        ' change together.
        If wAltSmr <> "" Then
            Rpt.Startuvaj(wAltSmr)
        Else
            Rpt.Startuvaj()
        End If
        ' Only "G" shows the form here. For any other value the report is created and started but
        ' not shown.
        If (EkranPrinter = "G") Then
            Rpt.Show()
        End If

    End Sub

    Public Shared Sub ZalDatum(ByVal EkranPrinter As String, ByVal wXMLParam As FormatIzv.XMLParamStru, _
                                  ByVal wVkluciIzv As VkluciIzvOpc.VkluciIzvStru, ByVal acOpcKoloni() As String, ByVal acNevidliviKoloni() As String, _
                                  ByVal Sifra_OE As String, ByVal GrupaOe As String, ByVal Datum As Date)
        Dim cmd As New SqlClient.SqlCommand
        Dim Rpt As IzvPreglSMR
        Dim strUpit As String, strUslov As String
        Dim SodrzinaNaKriterium As String, OpisVoIzvestuvanje As String

        Dim ImeReportCrExe As String = IzvPreglOpst.ImeRptKojStoGoNema()

        strUpit = "sp_Smr_ZalDat"

        'POSTAVUVANJE KRITERIUM  

        SodrzinaNaKriterium = ""
        strUslov = ""
        SodrzinaNaKriterium = SodrzinaNaKriterium & FormatIzv.OrgEdinici(Sifra_OE, "")
        OpisVoIzvestuvanje = "Zaliha na datum"
        strUslov = strUslov & FormatIzv.NaDatum(Datum)

        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = strUpit
            .CommandTimeout = TekOpc.TimeOutOgromen()
            If Sifra_OE <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Sifra_OE))
            End If
            If GrupaOe <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@GrupaOrg", GrupaOe))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@Datum", Datum))

            If wVkluciIzv.ImeGrupa = True Then
                .Parameters.Add(New SqlClient.SqlParameter("@TrebaGrupa", "I"))
            ElseIf wVkluciIzv.SifraGrupa = True Then
                .Parameters.Add(New SqlClient.SqlParameter("@TrebaGrupa", "S"))
            End If

            If wVkluciIzv.ImePodgrupa = True Then
                .Parameters.Add(New SqlClient.SqlParameter("@TrebaPodGrupa", "I"))
            End If

        End With

        Rpt = New IzvPreglSMR(ImeReportCrExe, strUpit, OpisVoIzvestuvanje, SodrzinaNaKriterium, strUslov, acOpcKoloni, acNevidliviKoloni)
        Rpt.Text = OpisVoIzvestuvanje
        Rpt.OutPutNa = EkranPrinter
        Rpt.XMLParam = wXMLParam
        Rpt.SMR_ZalDat(Sifra_OE, GrupaOe, Datum)

        Rpt.PostTekRep(cmd)
        Rpt.Startuvaj()
        If (EkranPrinter = "G") Then
            Rpt.Show()
        End If

    End Sub

    ''' <summary>
    ''' Price and stock list. It runs one of three procedures, chosen by the Kgr_AltKolic setting
    ''' and by PoPodvizenProsek.
    ''' </summary>
    Public Shared Sub CenZalPellelor(ByVal EkranPrinter As String, ByVal wXMLParam As FormatIzv.XMLParamStru, _
                                    ByVal wVkluciIzv As VkluciIzvOpc.VkluciIzvStru, ByVal acOpcKoloni() As String, ByVal acNevidliviKoloni() As String, _
                                    ByVal Sifra_OE As String, ByVal GrupaOe As String, ByVal Podgrupa As String, ByVal Drugo1 As String, ByVal PoPodvizenProsek As DaNe)
        Dim cmd As New SqlClient.SqlCommand
        Dim Rpt As IzvPreglSMR
        Dim strUpit As String, strUslov As String
        Dim SodrzinaNaKriterium As String, OpisVoIzvestuvanje As String
        Dim Datum As Date

        Dim ImeReportCrExe As String = IzvPreglOpst.ImeRptKojStoGoNema()

        strUpit = "sp_Smr_CenZal_Pellelor"
        If TekParam.Kgr_AltKolic = "P" Then
            strUpit = "sp_Smr_CenZal_Alp"
        End If
        ' This check runs last, so PoPodvizenProsek = Da overrides the choice made for
        ' Kgr_AltKolic = "P".
        If PoPodvizenProsek = DaNe.Da Then
            strUpit = "sp_Smr_CenZal_Pellelor_spored_zaliha"
        End If

        'POSTAVUVANJE KRITERIUM  

        SodrzinaNaKriterium = ""
        strUslov = ""
        ' The date is always today and callers cannot pick another one. The same value goes to the
        ' criteria text, to @Datum and to the setup call below.
        Datum = Date.Today
        SodrzinaNaKriterium = SodrzinaNaKriterium & FormatIzv.OrgEdinici(Sifra_OE, "")
        OpisVoIzvestuvanje = "Cenovnik / Zaliha"
        strUslov = strUslov & FormatIzv.NaDatum(Datum)

        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = strUpit
            .CommandTimeout = TekOpc.TimeOutOgromen()
            If Sifra_OE <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Sifra_OE))
            End If
            If GrupaOe <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@GrupaOrg", GrupaOe))
            End If
            If Podgrupa <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podgrupa))
            End If

            If Drugo1 <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", Drugo1))
            End If

            .Parameters.Add(New SqlClient.SqlParameter("@Datum", Datum))

            If wVkluciIzv.ImeGrupa = True Then
                .Parameters.Add(New SqlClient.SqlParameter("@TrebaGrupa", "I"))
            ElseIf wVkluciIzv.SifraGrupa = True Then
                .Parameters.Add(New SqlClient.SqlParameter("@TrebaGrupa", "S"))
            End If
            If wVkluciIzv.ImePodgrupa = True Then
                .Parameters.Add(New SqlClient.SqlParameter("@TrebaPodGrupa", "I"))
            End If
            If wVkluciIzv.ImePodel1 = True Then
                .Parameters.Add(New SqlClient.SqlParameter("@TrebaPodel1", "I"))
            End If
        End With

        Rpt = New IzvPreglSMR(ImeReportCrExe, strUpit, OpisVoIzvestuvanje, SodrzinaNaKriterium, strUslov, acOpcKoloni, acNevidliviKoloni)
        Rpt.Text = OpisVoIzvestuvanje
        Rpt.OutPutNa = EkranPrinter
        Rpt.XMLParam = wXMLParam
        Rpt.SMR_CenZalPellelor(Sifra_OE, GrupaOe, Datum)

        Rpt.PostTekRep(cmd)
        Rpt.Startuvaj()
        If (EkranPrinter = "G") Then
            Rpt.Show()
        End If

    End Sub
    ''' <summary>
    ''' Agreed terms for one buyer and one record id. It passes Nothing for both column arrays and
    ''' uses TimeOutStd.
    ''' </summary>
    Public Shared Sub SMCenDob(ByVal EkranPrinter As String, ByVal wSifra_Kup As String, ByVal wSmCenDobID As Integer)
        Dim cmd As New SqlClient.SqlCommand
        Dim Rpt As IzvPreglSMR
        Dim strUpit As String, strUslov As String
        Dim SodrzinaNaKriterium As String, OpisVoIzvestuvanje As String

        Dim ImeReportCrExe As String = IzvPreglOpst.ImeRptKojStoGoNema()

        strUpit = "sp_Sm_Pregl_CenDob"


        'POSTAVUVANJE KRITERIUM  

        SodrzinaNaKriterium = ""
        strUslov = ""

        OpisVoIzvestuvanje = "Ugovoreni komercijalni uslovi"


        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = strUpit
            .CommandTimeout = TekOpc.TimeOutStd()

            ' Both values are sent as given, including an empty buyer code. Only the index variant
            ' maps a blank code to NULL.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", wSifra_Kup))
            .Parameters.Add(New SqlClient.SqlParameter("@SmCenDobID", wSmCenDobID))

        End With

        Rpt = New IzvPreglSMR(ImeReportCrExe, strUpit, OpisVoIzvestuvanje, SodrzinaNaKriterium, strUslov, Nothing, Nothing)
        Rpt.Text = OpisVoIzvestuvanje
        Rpt.OutPutNa = EkranPrinter
        Rpt.PostTekRep(cmd)
        Rpt.Startuvaj()
        If (EkranPrinter = "G") Then
            Rpt.Show()
        End If

    End Sub
    ''' <summary>
    ''' Index variant of the agreed-terms report. It takes only the buyer code and passes no record
    ''' id.
    ''' </summary>
    Public Shared Sub SMCenDobIndex(ByVal EkranPrinter As String, ByVal wSifra_Kup As String)
        Dim cmd As New SqlClient.SqlCommand()
        Dim Rpt As IzvPreglSMR
        Dim strUpit As String, strUslov As String
        Dim SodrzinaNaKriterium As String, OpisVoIzvestuvanje As String
        Dim ImeReportCrExe As String = IzvPreglOpst.ImeRptKojStoGoNema()

        strUpit = "sp_Sm_Pregl_CenDob_Index"

        'POSTAVUVANJE KRITERIUM  

        SodrzinaNaKriterium = ""
        strUslov = ""

        OpisVoIzvestuvanje = "Ugovoreni komercijalni uslovi"


        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = strUpit
            .CommandTimeout = TekOpc.TimeOutStd()

            ' Trim throws NullReferenceException if wSifra_Kup is Nothing, so callers must pass a
            ' string. Blank and whitespace-only codes are sent as NULL.
            If wSifra_Kup.Trim() = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", wSifra_Kup))
            End If

        End With

        Rpt = New IzvPreglSMR(ImeReportCrExe, strUpit, OpisVoIzvestuvanje, SodrzinaNaKriterium, strUslov, Nothing, Nothing)
        Rpt.Text = OpisVoIzvestuvanje
        Rpt.OutPutNa = EkranPrinter
        Rpt.PostTekRep(cmd)
        Rpt.Startuvaj()
        If (EkranPrinter = "G") Then
            Rpt.Show()
        End If

    End Sub
    ''' <summary>
    ''' Agreed terms per article. An empty article code selects the "site" run of the report.
    ''' </summary>
    Public Shared Sub SMCenArtNab(ByVal EkranPrinter As String, ByVal wSifra_Art As String, ByVal wSmCenArtNabID As Integer)
        Dim cmd As New SqlClient.SqlCommand
        Dim Rpt As IzvPreglSMR
        Dim strUpit As String, strUslov As String
        Dim SodrzinaNaKriterium As String, OpisVoIzvestuvanje As String

        Dim ImeReportCrExe As String = IzvPreglOpst.ImeRptKojStoGoNema()

        strUpit = "sp_Sm_Pregl_CenArtNab"


        'POSTAVUVANJE KRITERIUM  

        SodrzinaNaKriterium = ""
        strUslov = ""

        OpisVoIzvestuvanje = "Ugovoreni komercijalni uslovi - artikli"

        If wSifra_Art <> "" Then
            strUslov = "Artikl: " & wSifra_Art & " - " & BazaArtikl.ImeDaj(wSifra_Art)
        End If

        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = strUpit
            .CommandTimeout = TekOpc.TimeOutStd()
            ' An empty code goes to the procedure as NULL. The article name is looked up for the
            ' criteria text only when a code is given.
            If wSifra_Art = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", wSifra_Art))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@SmCenArtNabID", wSmCenArtNabID))

        End With

        Rpt = New IzvPreglSMR(ImeReportCrExe, strUpit, OpisVoIzvestuvanje, SodrzinaNaKriterium, strUslov, Nothing, Nothing)
        Rpt.Text = OpisVoIzvestuvanje
        Rpt.OutPutNa = EkranPrinter
        Rpt.PostTekRep(cmd)

        ' A blank or whitespace-only code runs Startuvaj with "site". Trim here also throws if
        ' wSifra_Art is Nothing.
        If wSifra_Art.Trim() = "" Then
            Rpt.Startuvaj("site")
        Else
            Rpt.Startuvaj()
        End If


        If (EkranPrinter = "G") Then
            Rpt.Show()
        End If

    End Sub
    ''' <summary>
    ''' Index variant of the per-article terms. A blank code is sent as NULL.
    ''' </summary>
    Public Shared Sub SMCenArtNabIndex(ByVal EkranPrinter As String, ByVal wSifra_Art As String)
        Dim cmd As New SqlClient.SqlCommand()
        Dim Rpt As IzvPreglSMR
        Dim strUpit As String, strUslov As String
        Dim SodrzinaNaKriterium As String, OpisVoIzvestuvanje As String
        Dim ImeReportCrExe As String = IzvPreglOpst.ImeRptKojStoGoNema()

        strUpit = "sp_Sm_Pregl_CenArtNab_Index"

        'POSTAVUVANJE KRITERIUM  

        SodrzinaNaKriterium = ""
        strUslov = ""

        OpisVoIzvestuvanje = "Ugovoreni komercijalni uslovi - artikli"


        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = strUpit
            .CommandTimeout = TekOpc.TimeOutStd()

            If wSifra_Art.Trim() = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", wSifra_Art))
            End If

        End With

        Rpt = New IzvPreglSMR(ImeReportCrExe, strUpit, OpisVoIzvestuvanje, SodrzinaNaKriterium, strUslov, Nothing, Nothing)
        Rpt.Text = OpisVoIzvestuvanje
        Rpt.OutPutNa = EkranPrinter
        Rpt.PostTekRep(cmd)
        Rpt.Startuvaj()
        If (EkranPrinter = "G") Then
            Rpt.Show()
        End If

    End Sub

    ''' <summary>
    ''' Sales prices for one article and one record id.
    ''' </summary>
    Public Shared Sub SMCenArtProd(ByVal EkranPrinter As String, ByVal wSifra_Art As String, ByVal wSmCenArtProdID As Integer)
        Dim cmd As New SqlClient.SqlCommand
        Dim Rpt As IzvPreglSMR
        Dim strUpit As String, strUslov As String
        Dim SodrzinaNaKriterium As String, OpisVoIzvestuvanje As String

        Dim ImeReportCrExe As String = IzvPreglOpst.ImeRptKojStoGoNema()

        strUpit = "sp_Sm_Pregl_CenArtProd"


        'POSTAVUVANJE KRITERIUM  

        SodrzinaNaKriterium = ""
        strUslov = ""

        OpisVoIzvestuvanje = "Prodajne cene - artikli"


        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = strUpit
            .CommandTimeout = TekOpc.TimeOutStd()

            ' There is no blank check here, so an empty wSifra_Art is sent as an empty string, not
            ' NULL.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", wSifra_Art))
            .Parameters.Add(New SqlClient.SqlParameter("@SmCenArtProdID", wSmCenArtProdID))
        End With

        Rpt = New IzvPreglSMR(ImeReportCrExe, strUpit, OpisVoIzvestuvanje, SodrzinaNaKriterium, strUslov, Nothing, Nothing)
        Rpt.Text = OpisVoIzvestuvanje
        Rpt.OutPutNa = EkranPrinter
        Rpt.PostTekRep(cmd)
        Rpt.Startuvaj()
        If (EkranPrinter = "G") Then
            Rpt.Show()
        End If

    End Sub
    ''' <summary>
    ''' Index variant of the sales prices. A blank code is sent as NULL.
    ''' </summary>
    Public Shared Sub SMCenArtProdIndex(ByVal EkranPrinter As String, ByVal wSifra_Art As String)
        Dim cmd As New SqlClient.SqlCommand
        Dim Rpt As IzvPreglSMR
        Dim strUpit As String, strUslov As String
        Dim SodrzinaNaKriterium As String, OpisVoIzvestuvanje As String

        Dim ImeReportCrExe As String = IzvPreglOpst.ImeRptKojStoGoNema()

        strUpit = "sp_Sm_Pregl_CenArtProd_Index"

        'POSTAVUVANJE KRITERIUM  

        SodrzinaNaKriterium = ""
        strUslov = ""

        OpisVoIzvestuvanje = "Prodajne cene - artikli"


        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = strUpit
            .CommandTimeout = TekOpc.TimeOutStd()

            If wSifra_Art.Trim() = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", wSifra_Art))
            End If
        End With

        Rpt = New IzvPreglSMR(ImeReportCrExe, strUpit, OpisVoIzvestuvanje, SodrzinaNaKriterium, strUslov, Nothing, Nothing)
        Rpt.Text = OpisVoIzvestuvanje
        Rpt.OutPutNa = EkranPrinter
        Rpt.PostTekRep(cmd)
        Rpt.Startuvaj()
        If (EkranPrinter = "G") Then
            Rpt.Show()
        End If

    End Sub
    ''' <summary>
    ''' Index of promotional price lists. wKoiAkcii is always sent as given.
    ''' </summary>
    Public Shared Sub SMCenProdGrupen(ByVal EkranPrinter As String, ByVal wKoiAkcii As String)
        Dim cmd As New SqlClient.SqlCommand
        Dim Rpt As IzvPreglSMR
        Dim strUpit As String, strUslov As String
        Dim SodrzinaNaKriterium As String, OpisVoIzvestuvanje As String

        Dim ImeReportCrExe As String = IzvPreglOpst.ImeRptKojStoGoNema()

        strUpit = "sp_Sm_Pregl_CenProdGrupen"


        'POSTAVUVANJE KRITERIUM  

        SodrzinaNaKriterium = ""
        strUslov = ""

        OpisVoIzvestuvanje = "Prodajni akcijski cenovnici - indeks"

        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = strUpit
            .CommandTimeout = TekOpc.TimeOutStd()
            .Parameters.Add(New SqlClient.SqlParameter("@KoiAkcii", wKoiAkcii))

        End With

        Rpt = New IzvPreglSMR(ImeReportCrExe, strUpit, OpisVoIzvestuvanje, SodrzinaNaKriterium, strUslov, Nothing, Nothing)
        Rpt.Text = OpisVoIzvestuvanje
        Rpt.OutPutNa = EkranPrinter
        Rpt.PostTekRep(cmd)
        Rpt.Startuvaj()
        If (EkranPrinter = "G") Then
            Rpt.Show()
        End If

    End Sub
    ''' <summary>
    ''' Detail of promotional price lists. A single list is selected only when wIdCenovnik is
    ''' positive.
    ''' </summary>
    Public Shared Sub SMCenProdGrupenDetalen(ByVal EkranPrinter As String, ByVal wKoiAkcii As String, ByVal wIdCenovnik As Integer)
        Dim cmd As New SqlClient.SqlCommand
        Dim Rpt As IzvPreglSMR
        Dim strUpit As String, strUslov As String
        Dim SodrzinaNaKriterium As String, OpisVoIzvestuvanje As String

        Dim ImeReportCrExe As String = IzvPreglOpst.ImeRptKojStoGoNema()

        strUpit = "sp_Sm_Pregl_CenProdGrupenDetalno"


        'POSTAVUVANJE KRITERIUM  

        SodrzinaNaKriterium = ""
        strUslov = ""

        OpisVoIzvestuvanje = "Prodajni akcijski cenovnici"

        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = strUpit
            .CommandTimeout = TekOpc.TimeOutStd()
            .Parameters.Add(New SqlClient.SqlParameter("@KoiAkcii", wKoiAkcii))
            ' An id of zero or below leaves the parameter out, so the procedure default applies.
            If wIdCenovnik > 0 Then
                .Parameters.Add(New SqlClient.SqlParameter("@SmCenArtProdGrupenID", wIdCenovnik))
            End If
        End With

        Rpt = New IzvPreglSMR(ImeReportCrExe, strUpit, OpisVoIzvestuvanje, SodrzinaNaKriterium, strUslov, Nothing, Nothing)
        Rpt.Text = OpisVoIzvestuvanje
        Rpt.OutPutNa = EkranPrinter
        Rpt.PostTekRep(cmd)
        Rpt.Startuvaj()
        If (EkranPrinter = "G") Then
            Rpt.Show()
        End If

    End Sub

    Public Shared Sub SMAnalNaracki(ByVal EkranPrinter As String, _
                       ByVal TipNar As String, _
                       ByVal OrgEd As String, ByVal BrNarOd As String, _
                       ByVal BrNarDo As String, ByVal SiteDatNar As Boolean, _
                       ByVal DatNarOd As Date, ByVal DatNarDo As Date, _
                       ByVal Komint As String, ByVal VI As VlezIzlez, _
                       ByVal KoiOE As String, ByVal KojaGOrgEd As String, _
                       ByVal KojAnal As KakovReport, ByVal Danok As DaNe, _
                       ByVal Pat As String, ByVal Lokacija As String, ByVal wSostojba As Sostojba, _
                       ByVal ArtOd As String, ByVal ArtDo As String, _
                       ByVal Gr As String, ByVal Podg As String, ByVal MU As MaterUsl, _
                       ByVal KojRep As KakovReport, ByVal KoiRegioni As String, ByVal KoiGradovi As String, _
                       ByVal PodrPoReg As DaNe, ByVal SifObj As String, _
                       ByVal PrikPoEdMera As DaNe, _
                       ByVal Podr As Podreduvanje, ByVal SiteDatDosp As Boolean, _
                       ByVal DatDospOd As Date, ByVal DatDospDo As Date, _
                       ByVal GrPat As String, ByVal Drugo1 As String, _
                       ByVal Drugo2 As String, ByVal Drugo3 As String, _
                       ByVal Drugo4 As String, ByVal Drugo5 As String, _
                       ByVal Drugo6 As String, ByVal Drugo7 As String, _
                       ByVal Kto As String, ByVal SiteDatVnes As Boolean, ByVal DatVreVnesOd As Date, _
                       ByVal DatVreVnesDo As Date, ByVal PoLok As DaNe, ByVal LimitPoDiv As DaNe, _
                       ByVal KojLimit As String, _
                       ByVal wSostIspor As Sostojba, ByVal wNarIdTrail As String, ByVal wAdminOpcii As Boolean)
        Dim cmd As New SqlClient.SqlCommand
        Dim Rpt As IzvPreglSMR
        Dim strUpit As String
        Dim strUslovVlIzl As String, strUslov As String
        Dim SodrzinaNaKriterium As String, NazivNaReport As String, wOrientacija As String
        Dim ImeReportCrExe As String, strExeTemp As String, strUslovVal As String
        Dim Val As String
        Dim Greska As Greski
        Dim Ispor As String
        Dim strUslovDrugo(6) As String
        Dim Nacin As String, NacinArt As String

        Dim PrikZborenIznos As String

        Dim UslovenOdLok As String

        Dim AltXMLSufiks As String


        ImeReportCrExe = "crAnalNaracki"
        strUpit = "sp_vm_Pregled_Narac"

        NazivNaReport = UCase(resOpisi.GetStrRob("rt-analnaracki"))
        ' A non-empty wNarIdTrail changes only the title. The report file and procedure still
        ' follow KojAnal and LimitPoDiv.
        If wNarIdTrail <> "" Then
            NazivNaReport = "PREGLED VEZANIH DOKUMENATA"
        End If


        wOrientacija = "P"
        SodrzinaNaKriterium = ""
        strUslov = ""
        Val = ""
        ' The default "V" stays in place when VI matches none of the three values below. Site maps
        ' to "", which is then sent to @VlIzl as NULL.
        strUslovVlIzl = "V"
        ' "S" is what @Realiz receives when wSostojba is none of the three states handled below.
        strUslovVal = "S"
        ' "X" means no material/service filter and is sent to @MatUsl as NULL.
        strExeTemp = "X"
        Nacin = "N"
        NacinArt = "D"
        strUslovDrugo(0) = ""
        strUslovDrugo(1) = ""

        PrikZborenIznos = TekParam.ZemiStr("ANAR_PrikImeMat")

        ' IIf returns Object, so the result is turned back into a string before it is sent as
        ' @PoLokacii.
        UslovenOdLok = Konv.ObjVoStr(IIf(PoLok = DaNe.Da, "D", "N"))

        ' "S" means no delivery filter. @Ispor is added only when this changes to "D" or "N".
        Ispor = "S"

        AltXMLSufiks = TekParam.ZemiStr("AAnalNar_XML_sufiks").Trim

        If VI = VlezIzlez.Vlez Then
            strUslovVlIzl = "V"
        ElseIf VI = VlezIzlez.Izlez Then
            strUslovVlIzl = "I"
        ElseIf VI = VlezIzlez.Site Then
            strUslovVlIzl = ""
        End If


        ' A by-article analysis switches the report file, the procedure and the title together.
        ' KojRep then picks NacinArt. Any KojRep other than PoArtikl or Detalen keeps "D" and uses
        ' the crAAnalNarackiDok layout.
        If KojAnal = KakovReport.PoArtikl Then
            ImeReportCrExe = "crAAnalNaracki"
            strUpit = "sp_vm_Pregled_Narac_Art"

            NazivNaReport = UCase(resOpisi.GetStrRob("rt-analnaracki_poart"))

            If KojRep = KakovReport.PoArtikl Then
                NacinArt = "A"
            ElseIf KojRep = KakovReport.Detalen Then
                NacinArt = "X"
            Else
                ImeReportCrExe = "crAAnalNarackiDok"
            End If

            ' When the AAnalNar_XML_sufiks setting is non-empty, its text is thrown away and
            ' NacinArt takes its place, so the setting only switches the suffix on. With a setting
            ' of "X1", KojRep = PoArtikl gives "A", Detalen gives "X", and any other KojRep gives
            ' "D".
            If AltXMLSufiks <> "" Then
                AltXMLSufiks = NacinArt
            End If

        Else
            ' Analyses that are not by article always call Startuvaj with an empty suffix,
            ' whatever the setting holds.
            AltXMLSufiks = ""
        End If

        If MU = MaterUsl.Materijali Then
            strExeTemp = "M"
        ElseIf MU = MaterUsl.Uslugi Then
            strExeTemp = "U"
        Else
            strExeTemp = "X"
        End If

        If Danok = DaNe.Da Then
            SodrzinaNaKriterium = "SO DANOK"
        ElseIf Danok = DaNe.Ne Then
            SodrzinaNaKriterium = "BEZ DANOK"
        End If

        'SOSTOJBA
        If wSostojba = Sostojba.Realizirani Then
            strUslovVal = "D"
            SodrzinaNaKriterium = SodrzinaNaKriterium & vbCrLf & resOpisi.GetStrRob("realiz_nar")
        ElseIf wSostojba = Sostojba.Nerealizirani Then
            strUslovVal = "N"
            SodrzinaNaKriterium = SodrzinaNaKriterium & vbCrLf & resOpisi.GetStrRob("nerealiz_nar")
        ElseIf wSostojba = Sostojba.CelosnoNerealizirani Then
            strUslovVal = "X"
            SodrzinaNaKriterium = SodrzinaNaKriterium & vbCrLf & resOpisi.GetStrRob("celo_nerealiz_nar")
        End If


        '*******************************************************************

        If OrgEd <> "" Then
            Dim BazaOE As New BazaOrgEd
            ' A failed lookup only leaves the name out of the criteria text. Greska is not
            ' checked, and the code is still sent as a filter.
            If BazaOE.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska) = True Then
                SodrzinaNaKriterium = SodrzinaNaKriterium & vbCrLf & OrgEd & " " & BazaOE.ImeOE
            End If
        End If

        '*******************************************************************
        Dim i1, GNU1 As Integer
        Dim MultipliSpisok() As String
        If TipNar <> "" Then
            MultipliSpisok = Split(TipNar, ",", -1, CompareMethod.Binary)
            If Not MultipliSpisok Is Nothing Then
                GNU1 = UBound(MultipliSpisok)
            End If
            Dim BazaTV As BazaTipNar
            If GNU1 >= 0 Then
                For i1 = 0 To GNU1
                    BazaTV = New BazaTipNar
                    If BazaTV.Podigni(MultipliSpisok(i1), PodigniOpcii.Postoecki, Greska) = True Then
                        Nacin = BazaTV.NacinZatv
                        If Nacin = "N" Then
                            Exit For
                        End If
                    End If
                Next
            End If
            SodrzinaNaKriterium = SodrzinaNaKriterium & vbCrLf & resOpisi.GetStrRob("p-nari") & TipNar
        End If
        If Nacin = "E" OrElse Nacin = "C" OrElse Nacin = "D" Then
            Nacin = "D"
        End If

        '*******************************************************************
        If BrNarOd <> "" Then
            strUslov = resOpisi.GetStrRob("brnar_od") & BrNarOd & resOpisi.GetStrRob("p-do") & BrNarDo
        End If
        If SiteDatNar = False Then
            strUslov = strUslov & vbCrLf & resOpisi.GetStrRob("p-od") & Format(DatNarOd, "dd/MM/yyyy") & resOpisi.GetStrRob("p-do") & Format(DatNarDo, "dd/MM/yyyy") & vbCrLf
        End If
        ' Pat takes precedence over GrPat in the criteria text, but both are sent as filters when
        ' both are given.
        If Pat.Trim <> "" Then
            Dim BazaPatnici As New BazaPatnici
            If BazaPatnici.Podigni(Pat, PodigniOpcii.Postoecki, Greska) = True Then
                strUslov = strUslov & vbCrLf & Pat & " " & BazaPatnici.Ime
            End If
        ElseIf GrPat.Trim <> "" Then
            Dim BazaGrPatnici As New BazaGrPat
            If BazaGrPatnici.Podigni(GrPat, PodigniOpcii.Postoecki, Greska) = True Then
                strUslov = strUslov & vbCrLf & GrPat & " " & BazaGrPatnici.ImeGrPat
            End If
        End If
        If KoiGradovi <> "" Then
            strUslov = strUslov & vbCrLf & resOpisi.GetStrRob("p-gradi") & KoiGradovi
        End If
        If KoiRegioni <> "" Then
            Val = resOpisi.GetStrRob("p-regi") & KoiRegioni
        End If
        If Komint <> "" Then
            Dim BazaKomint As New BazaKomint
            If BazaKomint.Podigni(Komint, PodigniOpcii.Postoecki, Greska) = True Then
                Val = Val & vbCrLf & Komint & " " & BazaKomint.ImeKup
            End If
            If SifObj <> "" Then
                Dim BazaKObj As New BazaKObj
                If BazaKObj.Podigni(Komint, SifObj, PodigniOpcii.Postoecki, Greska) = True Then
                    Val = Val & vbCrLf & SifObj & " " & BazaKObj.ImeObj
                End If
            End If
        End If
        '*******************************************************************
        If SiteDatDosp = False Then
            Val = Val & vbCrLf & resOpisi.GetStrRob("dosp_od") & Format(DatDospOd, "dd/MM/yyyy") & resOpisi.GetStrRob("p-do") & Format(DatDospDo, "dd/MM/yyyy")
        End If
        If Drugo1 <> "" Then
            Dim BazaD As New BazaDrugoX
            BazaD.KoeDrugo = "1"
            If BazaD.Podigni(Drugo1, PodigniOpcii.Postoecki, Greska) = True Then
                strUslovDrugo(0) = "" & Drugo1 & "  " & BazaD.Ime
            End If
        End If
        If Drugo2 <> "" Then
            Dim BazaD As New BazaDrugoX
            BazaD.KoeDrugo = "2"
            If BazaD.Podigni(Drugo2, PodigniOpcii.Postoecki, Greska) = True Then
                strUslovDrugo(0) = strUslovDrugo(0) & vbCrLf & Drugo2 & "  " & BazaD.Ime
            End If
        End If
        If Drugo3 <> "" Then
            Dim BazaD As New BazaDrugoX
            BazaD.KoeDrugo = "3"
            If BazaD.Podigni(Drugo3, PodigniOpcii.Postoecki, Greska) = True Then
                strUslovDrugo(0) = strUslovDrugo(0) & vbCrLf & Drugo3 & "  " & BazaD.Ime
            End If
        End If
        If Drugo4 <> "" Then
            Dim BazaD As New BazaDrugoX
            BazaD.KoeDrugo = "4"
            If BazaD.Podigni(Drugo4, PodigniOpcii.Postoecki, Greska) = True Then
                strUslovDrugo(0) = strUslovDrugo(0) & vbCrLf & Drugo4 & "  " & BazaD.Ime
            End If
        End If

        '===========================================================================
        If Drugo5 <> "" Then
            Dim BazaD As New BazaDrugoX
            BazaD.KoeDrugo = "5"
            If BazaD.Podigni(Drugo5, PodigniOpcii.Postoecki, Greska) = True Then
                strUslovDrugo(1) = strUslovDrugo(1) & Drugo5 & "  " & BazaD.Ime
            End If
        End If
        If Drugo6 <> "" Then
            Dim BazaD As New BazaDrugoX
            BazaD.KoeDrugo = "6"
            If BazaD.Podigni(Drugo6, PodigniOpcii.Postoecki, Greska) = True Then
                strUslovDrugo(1) = strUslovDrugo(1) & vbCrLf & Drugo6 & "  " & BazaD.Ime
            End If
        End If
        If Drugo7 <> "" Then
            Dim BazaD As New BazaDrugoX
            BazaD.KoeDrugo = "7"
            If BazaD.Podigni(Drugo7, PodigniOpcii.Postoecki, Greska) = True Then
                strUslovDrugo(1) = strUslovDrugo(1) & vbCrLf & Drugo7 & "  " & BazaD.Ime
            End If
        End If
        If Kto <> "" Then
            Dim BazaKup As New BazaKomint
            If BazaKup.Podigni(Kto, PodigniOpcii.Postoecki, Greska) = True Then
                strUslovDrugo(1) = strUslovDrugo(1) & vbCrLf & Kto & "  " & BazaKup.ImeKup
            End If
        End If

        If SiteDatVnes = False Then
            strUslovDrugo(1) = strUslovDrugo(1) & vbCrLf & resOpisi.GetStrRob("vneseni") & resOpisi.GetStrRob("p-od") & Format(DatVreVnesOd, "dd/MM/yyyy HH:mm") & resOpisi.GetStrRob("p-do") & Format(DatVreVnesDo, "dd/MM/yyyy HH:mm") & vbCrLf
        End If

        'LIMIT PO NARACKA 11.04.2008
        If LimitPoDiv = DaNe.Da Then
            If KojLimit = "D" Then
                strUslovDrugo(1) = strUslovDrugo(1) & vbCrLf & "So limit"
            ElseIf KojLimit = "N" Then
                strUslovDrugo(1) = strUslovDrugo(1) & vbCrLf & "Nadminat limit"
            End If
            ' This replaces whichever procedure was chosen above, including
            ' sp_vm_Pregled_Narac_Art for by-article analyses.
            strUpit = "sp_Pregled_Narac_SaldoDiv"
        End If
        If wSostIspor = Sostojba.Isporacani Then
            Ispor = "D"
            SodrzinaNaKriterium = SodrzinaNaKriterium & vbCrLf & resOpisi.GetStrRob("ispor_nar")
        ElseIf wSostIspor = Sostojba.NeIsporacani Then
            Ispor = "N"
            SodrzinaNaKriterium = SodrzinaNaKriterium & vbCrLf & resOpisi.GetStrRob("neispor_nar")
        End If


        '/////// SQL UPIT
        '/////////////////////////////////////////////////////////////////////////

        With cmd
            .Connection = cn
            ' Order reports use TimeOutGolem, stock reports use TimeOutOgromen and price-term
            ' reports use TimeOutStd.
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = strUpit

            If wNarIdTrail.Trim() <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@NarIdTrail", wNarIdTrail))
            End If

            If TipNar = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", TipNar))
            End If

            If OrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                ' Convert.ToInt32 throws FormatException for a non-numeric code, so OrgEd must
                ' hold digits. Leading zeros are dropped: "0012" is sent as 12.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt32(OrgEd)))
            End If

            If KoiOE = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", KoiOE))
            End If

            If BrNarOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar_Od", DBNull.Value))
            Else
                ' Order numbers follow the same rule. A non-numeric BrNarOd or BrNarDo throws
                ' before the report is created. Either bound may be given without the other, and
                ' the missing one goes as NULL.
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar_Od", Convert.ToInt32(BrNarOd)))
            End If

            If BrNarDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar_Do", Convert.ToInt32(BrNarDo)))
            End If

            If SiteDatNar = False Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nar_Od", DatNarOd))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nar_Do", DatNarDo))
            End If
            If Komint = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", Komint))
            End If

            If SifObj <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", Konv.ObjVoInt(SifObj)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", DBNull.Value))
            End If

            If strUslovVlIzl = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@VlIzl", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@VlIzl", strUslovVlIzl))
            End If

            If Pat = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))
            End If
            If GrPat = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@GrPat", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@GrPat", GrPat))
            End If

            ' The location, article, group, subgroup, material/service, Drugo and Kto filters are
            ' sent only for by-article analyses. The entry-date range and the limit or location
            ' parameters are sent only for the other analyses. Parameters bind by name, so moving
            ' one between branches changes which analyses receive it, not its position.
            If KojAnal = KakovReport.PoArtikl Then
                If Lokacija = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lokacija))
                End If
                If ArtOd = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", ArtOd))
                End If
                If ArtDo = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", ArtDo))
                End If
                If Gr = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Gr))
                End If
                If Podg = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podg))
                End If
                If strExeTemp = "X" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@MatUsl", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@MatUsl", strExeTemp))
                End If
                If Drugo1 = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", Konv.ObjVoInt(Drugo1)))
                End If
                If Drugo2 = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", Konv.ObjVoInt(Drugo2)))
                End If
                If Drugo3 = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", Konv.ObjVoInt(Drugo3)))
                End If
                If Drugo4 = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", Konv.ObjVoInt(Drugo4)))
                End If
                If Drugo5 = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", Konv.ObjVoInt(Drugo5)))
                End If
                If Drugo6 = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo6", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo6", Konv.ObjVoInt(Drugo6)))
                End If
                If Drugo7 = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo7", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo7", Konv.ObjVoInt(Drugo7)))
                End If
                If Kto = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Kto", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Kto", Kto))
                End If
            Else

                If SiteDatVnes = False Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Vnes_Od", DatVreVnesOd))
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Vnes_Do", DatVreVnesDo))
                End If

                'LIMIT PO NARACKA 11.04.2008
                If LimitPoDiv = DaNe.Da Then
                    ' @KoiNarLimit and @PoLokacii are never sent together. The limit procedure
                    ' gets the limit filter and every other call gets the location flag. IIf
                    ' returns Object, so an empty KojLimit goes as DBNull and any other value goes
                    ' as the string.
                    .Parameters.Add(New SqlClient.SqlParameter("@KoiNarLimit", IIf(KojLimit = "", DBNull.Value, KojLimit)))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@PoLokacii", UslovenOdLok))
                End If

            End If

            If KoiRegioni = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", KoiRegioni))
            End If
            If KoiGradovi = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", KoiGradovi))
            End If
            ' This parameter is always sent, and strUslovVal always holds one of "S", "D", "N" or
            ' "X".
            .Parameters.Add(New SqlClient.SqlParameter("@Realiz", strUslovVal))

            If SiteDatDosp = False Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dosp_Od", DatDospOd))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dosp_Do", DatDospDo))
            End If

            If Ispor <> "S" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Ispor", Ispor))
            End If


        End With

        If Val <> "" Then strUslov = strUslov & vbCrLf & Val
        If strUslovDrugo(0) <> "" Then strUslov = strUslov & vbCrLf & strUslovDrugo(0)
        If strUslovDrugo(1) <> "" Then strUslov = strUslov & vbCrLf & strUslovDrugo(1)
        Rpt = New IzvPreglSMR(ImeReportCrExe, strUpit, NazivNaReport, SodrzinaNaKriterium, strUslov, Nothing, Nothing)
        Rpt.AdminOpcii = wAdminOpcii

        ' This is set from the same KojAnal test that chose the procedure and the parameter set
        ' above.
        If KojAnal = KakovReport.PoArtikl Then
            Rpt.PoArtikli = True
        Else
            Rpt.PoArtikli = False
        End If

        Rpt.Text = NazivNaReport
        Rpt.OutPutNa = EkranPrinter
        Rpt.Orientacija = wOrientacija
        Rpt.PostTekRep(cmd)

        Rpt.Startuvaj(AltXMLSufiks)
        ' Order reports are shown for both "E" and "G", while the stock and price reports are
        ' shown only for "G".
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rpt.Show()
        End If

    End Sub

    ''' <summary>
    ''' Ordered versus delivered for one order, identified by unit, order type and number.
    ''' </summary>
    Public Shared Sub SMNarIspor(ByVal EkranPrinter As String, _
                              ByVal OrgEd As String, ByVal TipNar As String, ByVal BrNar As String)

        Dim cmd As New SqlClient.SqlCommand
        Dim Rpt As IzvPreglSMR
        Dim strUpit As String, strUslov As String
        Dim SodrzinaNaKriterium As String, NazivNaReport As String, wOrientacija As String
        Dim ImeReportCrExe As String

        ImeReportCrExe = "crNemaTakov"
        strUpit = "sp_vm_nar_ispor"

        NazivNaReport = "PREGLED NARU^ENO / ISPORU^ENO"
        wOrientacija = "P"

        'POSTAVUVANJE KRITERIUM 

        SodrzinaNaKriterium = ""
        ' The criteria text is the linked document number, built by UnvFormat.OeDokBroj from the
        ' same three keys that are sent as parameters.
        strUslov = "Veza: " & UnvFormat.OeDokBroj(TipNar, OrgEd, BrNar)

        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = strUpit
            ' All three keys are sent as given, including empty strings. No value is mapped to
            ' NULL here.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", OrgEd))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", TipNar))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar", BrNar))
        End With


        Rpt = New IzvPreglSMR(ImeReportCrExe, strUpit, NazivNaReport, SodrzinaNaKriterium, strUslov, Nothing, Nothing)
        Rpt.Text = NazivNaReport
        Rpt.OutPutNa = EkranPrinter
        Rpt.Orientacija = wOrientacija
        Rpt.PostTekRep(cmd)
        Rpt.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rpt.Show()
        End If

    End Sub

End Class
