' Each shared method produces one report from a stored procedure. It builds a SqlCommand on the
' shared connection cn and fills its parameters from the filter arguments, turning empty strings
' into DBNull.Value or leaving the parameter out. It also assembles the title and description text
' and hands the command to an IzvPreglMatic or IzvPreglOpst report. The order is the same every
' time: construct the report, set Text and OutPutNa, pass the command through PostTekRep, call
' Startuvaj (sometimes with a layout code), and call Show only for the output targets "E" and "G".
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Data.SqlTypes

Partial Public Class IzvMatic

    Public Shared Sub PregCrrKodovi(ByVal EkranPrinter As String, ByVal tip As String, ByVal nivo As String)
        Dim cmdPregKorKodovi As New SqlCommand
        Dim cRep As IzvPreglMatic
        Dim wFajlTabela As String
        Dim WSSQL As String, wTiTul As String, wOpisVoSt As String
        Dim wSub As String

        wFajlTabela = ""
        WSSQL = "sp_PregledCrrKodovi"
        wTiTul = "PREGLED NA CRR KODOVI"
        wSub = ""
        wOpisVoSt = ""
        With cmdPregKorKodovi
            .Connection = cn
            ' The CRR overview uses TimeOutGolem(), while the other methods that set a timeout use
            ' TimeOutStd().
            .CommandTimeout = TimeOutGolem()
            ' 4 is CommandType.StoredProcedure, so CommandText is the procedure name, not SQL
            ' text.
            .CommandType = 4
            .CommandText = WSSQL
            ' There are four cases. Both filters non-blank sends both values; both blank sends
            ' both as NULL; only tip non-blank adds just @Tip_Crr; only nivo non-blank adds just
            ' @Nivo_Crr. In the last two cases the other parameter is not added to the call at
            ' all. The blank test trims, but the untrimmed string is what gets sent. Neither
            ' argument may be Nothing, because .Trim would then throw.
            If tip.Trim <> "" And nivo.Trim() <> "" Then
                .Parameters.Add("@Tip_Crr", tip)
                .Parameters.Add("@Nivo_Crr", nivo)
            ElseIf tip.Trim() = "" And nivo.Trim() = "" Then
                .Parameters.Add("@Tip_Crr", DBNull.Value)
                .Parameters.Add("@Nivo_Crr", DBNull.Value)
            ElseIf tip.Trim <> "" Then
                .Parameters.Add("@Tip_Crr", tip)
            ElseIf nivo.Trim <> "" Then
                .Parameters.Add("@Nivo_Crr", nivo)
            End If
        End With
        cRep = New IzvPreglMatic(wFajlTabela, WSSQL, wTiTul, wSub, wOpisVoSt)
        cRep.Text = wTiTul
        cRep.OutPutNa = EkranPrinter
        ' The command must be attached through PostTekRep before Startuvaj is called, because the
        ' report is started from that command.
        cRep.PostTekRep(cmdPregKorKodovi)

        cRep.Startuvaj()

        ' For any other OutPutNa value the form is not shown by this method.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            cRep.Show()
        End If
    End Sub
    ''' <summary>
    ''' No CommandTimeout is set here, so the SqlCommand default of 30 seconds applies.
    ''' </summary>
    Public Shared Sub PreglKarakt(ByVal EkranPrinter As String)
        Dim cmdPregKarak As New SqlCommand
        Dim cRep As IzvPreglOpst
        Dim wFajlTabela As String
        Dim WSSQL As String, wTiTul As String

        wFajlTabela = "crNemaTakov"
        WSSQL = "sp_Pregl_Karakt"
        wTiTul = "KARAKTERISTIKI NA ARTIKLI"

        With cmdPregKarak
            .Connection = cn
            .CommandType = 4
            .CommandText = WSSQL
        End With
        cRep = New IzvPreglOpst(wFajlTabela, WSSQL, wTiTul, "", "")
        cRep.Text = wTiTul
        cRep.OutPutNa = EkranPrinter
        cRep.PostTekRep(cmdPregKarak)

        cRep.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            cRep.Show()
        End If
    End Sub

    Public Shared Sub PreglCenPoPodgr(ByVal EkranPrinter As String, ByVal Sifra_Podg As String, ByVal TipKup As String)
        Dim cmdPregCenPoPodgr As New SqlCommand
        Dim cRep As IzvPreglMatic
        Dim wFajlTabela As String
        Dim WSSQL As String, wTiTul As String, wPoddraz As String, wPodarttip As String

        wFajlTabela = "crPrPodgrupi"
        WSSQL = "sp_PregledCenPoPodgr"
        wTiTul = "PREGLED NA PODGRUPI ARTIKLI"
        wPoddraz = "N"
        ' The split type comes from the stored setting "CenPoPodgrTipArt". When that setting is
        ' blank, @Tip_Podelba is omitted rather than sent as NULL.
        wPodarttip = TekParam.ZemiStr("CenPoPodgrTipArt")

        With cmdPregCenPoPodgr
            .Connection = cn
            .CommandTimeout = TimeOutStd()
            .CommandType = 4
            .CommandText = WSSQL
            ' These checks do not trim, so a value of "  " is sent as-is instead of becoming NULL.
            If Sifra_Podg <> "" Then
                .Parameters.Add("@Sifra_Podg", Sifra_Podg)
            Else
                .Parameters.Add("@Sifra_Podg", DBNull.Value)
            End If
            If TipKup <> "" Then
                .Parameters.Add("@TipKup", TipKup)
            Else
                .Parameters.Add("@TipKup", DBNull.Value)
            End If
            If wPodarttip.Trim <> "" Then
                .Parameters.Add("@Tip_Podelba", wPodarttip)
            End If
        End With
        cRep = New IzvPreglMatic(wFajlTabela, WSSQL, wTiTul, "", "")
        cRep.Text = wTiTul
        cRep.OutPutNa = EkranPrinter
        cRep.PostTekRep(cmdPregCenPoPodgr)

        cRep.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            cRep.Show()
        End If
    End Sub

    Public Shared Sub PreglRutiPlanZaPatnik(ByVal EkranPrinter As String, ByVal Sifra_Pat As String, ByVal Sifra_GrPat As String, ByVal DatumVaznost As Date, ByVal DenOdNedela As String, ByVal wDaliKompakt As Boolean)
        Dim cmdPregRutiPlan As New SqlCommand
        Dim cRep As IzvPreglMatic
        Dim wFajlTabela As String
        Dim WSSQL As String, wTiTul As String, wTekst As String

        wFajlTabela = "crNemaTakov"
        WSSQL = "sp_PreglRutiPlan"
        wTiTul = "LISTA NA RUTI"
        ' The subtitle starts with the validity date in short-date form, then optionally gets the
        ' weekday and traveller-group parts. For example, DenOdNedela "2" and group "G1" give
        ' "Datum na va`nost: <date>  Za den od nedela 2 Grupa Patnici: G1".
        wTekst = "Datum na va`nost: " + DatumVaznost.ToShortDateString + " "

        If DenOdNedela.Trim <> "" Then
            wTekst = wTekst + " Za den od nedela " + DenOdNedela
        End If

        If Sifra_GrPat <> "" Then
            wTekst = wTekst + " Grupa Patnici: " + Sifra_GrPat
        End If

        With cmdPregRutiPlan
            .Connection = cn
            .CommandTimeout = TimeOutStd()
            .CommandType = 4
            .CommandText = WSSQL
            ' IIf is a function, so both branches are evaluated before the choice is made. Its
            ' Object result lets DBNull.Value and a String share one parameter.
            .Parameters.Add("@Sifra_Pat", IIf(Sifra_Pat = "", DBNull.Value, Sifra_Pat))
            .Parameters.Add("@Sifra_GrPat", IIf(Sifra_GrPat = "", DBNull.Value, Sifra_GrPat))
            .Parameters.Add("@Datum_Vaznost", DatumVaznost)
            ' The subtitle test trims DenOdNedela, but this test does not. A blank-but-spaced
            ' weekday therefore adds no subtitle text while still being sent as a non-NULL value.
            .Parameters.Add("@DenOdNedela", IIf(DenOdNedela = "", DBNull.Value, Konv.ObjVoStr(DenOdNedela)))
        End With
        cRep = New IzvPreglMatic(wFajlTabela, WSSQL, wTiTul, wTekst, "")
        cRep.Text = wTiTul
        cRep.OutPutNa = EkranPrinter
        cRep.PostTekRep(cmdPregRutiPlan)

        ' The compact option only changes the layout code passed to Startuvaj; the command and its
        ' parameters are the same either way.
        If wDaliKompakt = True Then
            cRep.Startuvaj("ctab")
        Else
            cRep.Startuvaj()
        End If

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            cRep.Show()
        End If
    End Sub

    Public Shared Sub PreglRutiZaPatnik(ByVal EkranPrinter As String, ByVal Sifra_Pat As String, ByVal Sifra_GrPat As String, ByVal DatumOd As String, ByVal DatumDo As String, ByVal DenOdNedela As String)
        Dim cmdPregRuti As New SqlCommand
        Dim cRep As IzvPreglMatic
        Dim wFajlTabela As String
        Dim WSSQL As String, wTiTul As String, wSub As String

        wFajlTabela = "crPrRuti"
        WSSQL = "sp_PreglRuti"
        wTiTul = "PREGLED NA RUTI"
        wSub = ""

        ' The date part is built piece by piece. DatumOd "01.02" alone gives "Datum Od: 01.02 ",
        ' and adding DatumDo "28.02" gives "Datum Od: 01.02 Do: 28.02".
        If DatumOd <> "" Then
            wSub = "Datum Od: " + Konv.ObjVoStr(DatumOd) + " "
        End If

        If DatumDo <> "" Then
            wSub = wSub + "Do: " + Konv.ObjVoStr(DatumDo)
        End If

        ' This runs after the DatumDo text. Only when both dates are empty does the subtitle
        ' become "Za site datumi ".
        If DatumOd = "" And DatumDo = "" Then
            wSub = "Za site datumi "
        End If

        If DenOdNedela.Trim <> "" Then
            wSub = wSub + " Za den od nedela " + DenOdNedela
        End If

        If Sifra_GrPat <> "" Then
            wSub = wSub + " Grupa Patnici: " + Sifra_GrPat
        End If

        With cmdPregRuti
            .Connection = cn
            .CommandTimeout = TimeOutStd()
            .CommandType = 4
            .CommandText = WSSQL
            .Parameters.Add("@Sifra_Pat", IIf(Sifra_Pat = "", DBNull.Value, Sifra_Pat))
            .Parameters.Add("@Sifra_GrPat", IIf(Sifra_GrPat = "", DBNull.Value, Sifra_GrPat))
            ' Because IIf evaluates both branches, Konv.ObjVoDate runs on the date string even
            ' when it is empty. Only the chosen result reaches the parameter.
            .Parameters.Add("@DatumOd", IIf(DatumOd = "", DBNull.Value, Konv.ObjVoDate(DatumOd)))
            .Parameters.Add("@DatumDo", IIf(DatumDo = "", DBNull.Value, Konv.ObjVoDate(DatumDo)))
            .Parameters.Add("@DenOdNedela", IIf(DenOdNedela = "", DBNull.Value, Konv.ObjVoStr(DenOdNedela)))
        End With
        cRep = New IzvPreglMatic(wFajlTabela, WSSQL, wTiTul, wSub, "")
        cRep.Text = wTiTul
        cRep.OutPutNa = EkranPrinter
        cRep.PostTekRep(cmdPregRuti)
        cRep.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            cRep.Show()
        End If
    End Sub

    Public Shared Sub DetalPosetaPoRuti(ByVal EkranPrinter As String, ByVal Sifra_Pat As String, ByVal Sifra_GrPat As String, ByVal DatumOd As String, _
                                        ByVal DatumDo As String, ByVal Pod1 As String, ByVal KontraPod1 As DaNe, ByVal RazlProdMesta As Boolean, ByVal DenOdNedela As String, ByVal Poseteni As String)

        Dim cmdDetalPreglRuti As New SqlCommand
        Dim cRep As IzvPreglMatic
        Dim wFajlTabela As String

        Dim WSSQL As String, wTiTul As String, wSub As String

        Dim wPoruka As Greski

        wFajlTabela = "crDetalPreglRuti"
        WSSQL = "sp_Pregl_DetalRuti"
        ' The "G" output target uses the _NS variant of the procedure, with the same parameters.
        If EkranPrinter = "G" Then WSSQL = "sp_Pregl_DetalRuti_NS"
        wTiTul = "DETALEN PREGLED NA POSETA PO RUTI"
        wSub = ""
        ' Both dates are always put in the subtitle and sent as parameters, with no empty-string
        ' path, so callers must supply both.
        wSub = "Datum Od: " + Konv.ObjVoStr(DatumOd) + " Do: " + Konv.ObjVoStr(DatumDo)
        If Sifra_GrPat <> "" Then
            wSub = wSub + vbNewLine + " Grupa Patnici: " + Sifra_GrPat
        End If

        ' Only "D" and "N" add a line to the subtitle. "S" is sent as NULL, and any other value is
        ' passed to the procedure unchanged.
        If Poseteni = "D" Then
            wSub = wSub + vbNewLine + "Samo poseteni"
        ElseIf Poseteni = "N" Then
            wSub = wSub + vbNewLine + "Samo neposeteni"
        End If

        Dim OpisPodelba1 As String = ""
        Dim wElektroMeta As String = ""

        ' OpisPodelba1 collects the second description line. For example, distinct sales points,
        ' Pod1 "5" found with Ime "X", and KontraPod1 Da give "razli~ni proda`ni mesta ", a
        ' newline, then "bez 5  X".
        If RazlProdMesta = True Then
            OpisPodelba1 = "razli~ni proda`ni mesta "
        End If

        ' KontraPod1 Da does two things: it sends @KFPod1 = "D" and it prefixes the split
        ' description with "bez". Otherwise @KFPod1 is NULL.
        If KontraPod1 = DaNe.Da Then
            wElektroMeta = "D"
        End If

        If Pod1 <> "" Then
            Dim cKDrugo1 As New BazaKDrugo1
            ' When Podigni returns False, the split still goes to the procedure as @Podelba1, but
            ' nothing is added to the description.
            If cKDrugo1.Podigni(Pod1, PodigniOpcii.Postoecki, wPoruka) = True Then
                If KontraPod1 = DaNe.Da Then
                    OpisPodelba1 = OpisPodelba1 & vbNewLine & "bez " & Pod1 & "  " & cKDrugo1.Ime
                Else
                    OpisPodelba1 = OpisPodelba1 & vbNewLine & " " & Pod1 & "  " & cKDrugo1.Ime
                End If
            End If
        End If

        ' A weekday filter switches to the cross-tab layout file; the procedure name stays the
        ' same.
        If DenOdNedela.Trim <> "" Then
            OpisPodelba1 = OpisPodelba1 & vbNewLine & " Za den od nedela " + DenOdNedela
            wFajlTabela = "crDetalPreglRutiCross"
        End If

        With cmdDetalPreglRuti
            .Connection = cn
            .CommandTimeout = TimeOutStd()
            .CommandType = 4
            .CommandText = WSSQL
            .Parameters.Add("@Sifra_Pat", IIf(Sifra_Pat = "", DBNull.Value, Sifra_Pat))
            .Parameters.Add("@Sifra_GrPat", IIf(Sifra_GrPat = "", DBNull.Value, Sifra_GrPat))
            .Parameters.Add("@DatumOd", Konv.ObjVoDate(DatumOd))
            .Parameters.Add("@DatumDo", Konv.ObjVoDate(DatumDo))
            ' Pod1 is converted with Konv.ObjVoInt, so a non-blank value is expected to be
            ' numeric.
            .Parameters.Add("@Podelba1", IIf(Pod1 = "", DBNull.Value, Konv.ObjVoInt(Pod1)))
            .Parameters.Add("@KFPod1", IIf(wElektroMeta = "", DBNull.Value, wElektroMeta))
            .Parameters.Add("@RazlProdMest", IIf(RazlProdMesta = True, "D", "N"))
            ' This procedure's weekday parameter is named @DenOdNedelata, not @DenOdNedela as in
            ' the route-list procedures.
            .Parameters.Add("@DenOdNedelata", IIf(DenOdNedela = "", DBNull.Value, Konv.ObjVoStr(DenOdNedela)))
            .Parameters.Add("@Poseteni", IIf(Poseteni = "S", DBNull.Value, Poseteni))
        End With
        ' Trim removes the leading newline that OpisPodelba1 gets when the distinct-sales-points
        ' text is absent.
        cRep = New IzvPreglMatic(wFajlTabela, WSSQL, wTiTul, wSub.Trim, OpisPodelba1.Trim)
        cRep.Text = wTiTul
        cRep.OutPutNa = EkranPrinter
        cRep.PostTekRep(cmdDetalPreglRuti)
        cRep.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            cRep.Show()
        End If
    End Sub

    Public Shared Sub PeriodPosetaPoRuti(ByVal EkranPrinter As String, ByVal Sifra_Pat As String, ByVal Sifra_GrPat As String, ByVal DatumOd As String,
                                       ByVal DatumDo As String, ByVal Podred As String, ByVal Pod1 As String, ByVal KontraPod1 As DaNe, ByVal SoVrednosti As DaNe, ByVal kurs As Decimal)

        Dim cmdPeriodPreglRuti As New SqlCommand
        Dim cRep As IzvPreglMatic
        Dim wFajlTabela As String
        Dim WSSQL As String, wTiTul As String, wSub As String
        Dim OpisPodelba1 As String = ""
        Dim wElektroMeta As String = ""
        Dim wSoVred As String = ""
        Dim wPoruka As Greski

        wFajlTabela = "crPeriodPreglRuti"
        WSSQL = "sp_Pregl_periodRuti"
        If EkranPrinter = "G" Then WSSQL = "sp_Pregl_periodRuti_NS"
        wTiTul = "PERIODI^EN PREGLED NA POSETA PO RUTI"
        wSub = ""

        If KontraPod1 = DaNe.Da Then
            wElektroMeta = "D"
        End If
        wSub = "Datum Od: " + Konv.ObjVoStr(DatumOd) + " Do: " + Konv.ObjVoStr(DatumDo)
        If Sifra_GrPat <> "" Then
            wSub = wSub + vbNewLine + " Grupa Patnici: " + Sifra_GrPat
        End If

        ' Podred "D" replaces the layout and procedure with the by-date pair, again with an _NS
        ' procedure for "G". It also adds the traveller's name when the lookup succeeds.
        If Podred = "D" Then

            wFajlTabela = "crPeriodPreglRutiPoDatum"
            WSSQL = "sp_Pregl_PeriodRutiPoDatum"
            If EkranPrinter = "G" Then WSSQL = "sp_Pregl_periodRutiPoDatum_NS"

            If Sifra_Pat <> "" Then
                Dim cPatnici As New BazaPatnici
                Dim wPorukaPat As Greski
                ' This lookup uses PostoiNepostoi, whereas the split lookups use Postoecki.
                If cPatnici.Podigni(Sifra_Pat, PodigniOpcii.PostoiNepostoi, wPorukaPat) = True Then
                    wSub = wSub + vbNewLine + " Patnik: " + cPatnici.Ime
                End If
            End If

        End If

        ' This block runs after the Podred block and overrides it. With values requested, the
        ' layout and procedure become the by-values pair whatever Podred is, and no _NS variant is
        ' chosen for "G". The title becomes "KPI" and the description starts with the date range.
        If SoVrednosti = DaNe.Da Then
            wSoVred = "D"
            wFajlTabela = "crPeriodPreglRutiPoVrednosi"
            WSSQL = "sp_Pregl_PeriodRutiPoVrednosti"


            wTiTul = "KPI"
            OpisPodelba1 = "Od: " + Konv.ObjVoStr(DatumOd) + " Do: " + Konv.ObjVoStr(DatumDo)

        End If
        If Pod1 <> "" Then
            Dim cKDrugo1 As New BazaKDrugo1
            If cKDrugo1.Podigni(Pod1, PodigniOpcii.Postoecki, wPoruka) = True Then
                ' With KontraPod1 Da the description is replaced outright, dropping any "Od: …
                ' Do:" text set above. Otherwise the split code and name are appended.
                If KontraPod1 = DaNe.Da Then
                    OpisPodelba1 = "bez " & Pod1 & "  " & cKDrugo1.Ime
                Else
                    OpisPodelba1 = OpisPodelba1 & " " & Pod1 & "  " & cKDrugo1.Ime
                End If
            End If
        End If

        With cmdPeriodPreglRuti
            .Connection = cn
            .CommandTimeout = TimeOutStd()
            .CommandType = 4
            .CommandText = WSSQL
            .Parameters.Add("@Sifra_Pat", IIf(Sifra_Pat = "", DBNull.Value, Sifra_Pat))
            .Parameters.Add("@Sifra_GrPat", IIf(Sifra_GrPat = "", DBNull.Value, Sifra_GrPat))
            .Parameters.Add("@DatumOd", Konv.ObjVoDate(DatumOd))
            .Parameters.Add("@DatumDo", Konv.ObjVoDate(DatumDo))
            .Parameters.Add("@Podelba1", IIf(Pod1 = "", DBNull.Value, Konv.ObjVoInt(Pod1)))
            .Parameters.Add("@KFPod1", IIf(wElektroMeta = "", DBNull.Value, wElektroMeta))
            If SoVrednosti = DaNe.Da Then
                ' @SoVred is added only together with the values mode. wSoVred is "D" there, so
                ' the NULL branch is never taken.
                .Parameters.Add("@SoVred", IIf(wSoVred = "", DBNull.Value, wSoVred))
            End If
            ' @Kurs is added only for a positive rate; zero or negative leaves it out of the call.
            If kurs > 0 Then
                .Parameters.Add("@Kurs", kurs)
            End If
        End With
        cRep = New IzvPreglMatic(wFajlTabela, WSSQL, wTiTul, wSub, OpisPodelba1)
        cRep.Text = wTiTul
        cRep.OutPutNa = EkranPrinter
        cRep.PostTekRep(cmdPeriodPreglRuti)

        cRep.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            cRep.Show()
        End If
    End Sub

    Public Shared Sub PregGrKup(ByVal EkranPrinter As String, ByVal GrKup As String, ByVal Diviz As String, ByVal Prikazi As String)
        Dim cmdPregGrKup As New SqlCommand
        Dim cRep As IzvPreglOpst
        Dim wFajlTabela As String
        Dim WSSQL As String, wTiTul As String

        wFajlTabela = "crPrGrKup"
        WSSQL = "sp_Pregled_GrKup"
        wTiTul = "PREGLED NA GRUPI KOMINTENTI"

        With cmdPregGrKup
            .Connection = cn
            .CommandTimeout = TimeOutStd()
            .CommandType = 4
            .CommandText = WSSQL
            .Parameters.Add("@Sif_GrKup", IIf(GrKup = "", DBNull.Value, GrKup))
            .Parameters.Add("@Sifra_Div", IIf(Diviz = "", DBNull.Value, Diviz))
            ' Prikazi is sent to the procedure as-is and also chooses the layout code for
            ' Startuvaj below.
            .Parameters.Add("@Prikazi", Prikazi)
        End With
        cRep = New IzvPreglOpst(wFajlTabela, WSSQL, wTiTul, "", "")
        cRep.Text = wTiTul
        cRep.OutPutNa = EkranPrinter
        cRep.PostTekRep(cmdPregGrKup)
        ' "N", "K" and "D" each pass the same letter as the layout code; any other value starts
        ' the default layout.
        If Prikazi = "N" Then
            cRep.Startuvaj("N")
        ElseIf Prikazi = "K" Then
            cRep.Startuvaj("K")
        ElseIf Prikazi = "D" Then
            cRep.Startuvaj("D")
        Else
            cRep.Startuvaj()
        End If

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            cRep.Show()
        End If
    End Sub

    Public Shared Sub PregGrKupOdKomint(ByVal EkranPrinter As String, ByVal Kup As String)
        Dim cmdPregGrKup As New SqlCommand
        Dim cRep As IzvPreglMatic
        Dim wFajlTabela As String
        Dim WSSQL As String, wTiTul As String

        ' This method reuses the layout file from PregGrKup but builds an IzvPreglMatic report,
        ' filtered by a single client code.
        wFajlTabela = "crPrGrKup"
        WSSQL = "sp_Pregled_GrKup_OdKomint"
        wTiTul = "PREGLED NA GRUPI KOMINTENTI ZA DADEN KOMINTENT"

        With cmdPregGrKup
            .Connection = cn
            .CommandTimeout = TimeOutStd()
            .CommandType = 4
            .CommandText = WSSQL
            .Parameters.Add("@Sifra_Kup", IIf(Kup = "", DBNull.Value, Kup))
        End With
        cRep = New IzvPreglMatic(wFajlTabela, WSSQL, wTiTul, "", "")
        cRep.Text = wTiTul
        cRep.OutPutNa = EkranPrinter
        cRep.PostTekRep(cmdPregGrKup)
        cRep.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            cRep.Show()
        End If
    End Sub

End Class
