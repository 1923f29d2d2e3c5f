' Builds and launches report views, each fed by one SQL Server stored procedure run over the
' shared connection cn. Every public sub takes the same path. It fills a SqlCommand with the
' procedure name and parameters taken from its arguments, then constructs an IzvPreglOpst or
' IzvPreglEdnost form from a report name, procedure name, title and two header texts. It sets the
' output mode, hands the command over with PostTekRep, and only then calls Startuvaj. Blank filter
' arguments are either sent as DBNull.Value or left out of the parameter list, depending on the
' sub. The form is shown only for output modes "E" and "G", except in the two export subs, which
' force "G" and always show it.
Imports System.Data.SqlClient
Imports WTrgP.ToolBAZA
Imports WTrgP.KonstDeklar
Imports WTrgP.OfficeExcel.ExcelGenerator
Imports WTrgP.Pecatenje

Partial Public Class IzvEdnost

    ''' <summary>
    ''' Runs sp_list_ekvivdezen with no parameters and the standard timeout. The string crPrGrOrgEd
    ''' goes in the constructor's first argument, and both header texts are empty.
    ''' </summary>
    Public Shared Sub PregEkvivDezen(ByVal EkranPrinter As String)
        Dim MyCommand As New SqlCommand
        Dim IzvestajSp As WTrgP.IzvPreglOpst
        Dim SpIzvestaj As String
        Dim Naslov As String

        Dim Pom As String
        Pom = "crPrGrOrgEd"
        SpIzvestaj = "sp_list_ekvivdezen"
        Naslov = "PREGLED NA MAPIRAWE ARTIKLI PO DEZENI"

        With MyCommand
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = SpIzvestaj
        End With

        IzvestajSp = New WTrgP.IzvPreglOpst(Pom, SpIzvestaj, Naslov, "", "")
        IzvestajSp.Text = Naslov

        IzvestajSp.OutPutNa = EkranPrinter

        ' PostTekRep receives the fully configured command before Startuvaj is called; every sub
        ' in this class keeps that order, so new parameters must be added in the With block above,
        ' not after this call.
        IzvestajSp.PostTekRep(MyCommand)
        IzvestajSp.Startuvaj()

        ' For any other value of EkranPrinter, Show is not called after Startuvaj.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IzvestajSp.Show()
        End If

    End Sub

    ''' <summary>
    ''' Runs sp_list_komintpat filtered by one code, with an empty string as the constructor's first
    ''' argument.
    ''' </summary>
    Public Shared Sub PregKomintPat(ByVal EkranPrinter As String, ByVal sifra As String)
        Dim MyCommand As New SqlCommand
        Dim IzvestajSp As WTrgP.IzvPreglOpst
        Dim SpIzvestaj As String
        Dim Naslov As String

        Dim Pom As String

        Pom = ""
        SpIzvestaj = "sp_list_komintpat"
        Naslov = "PREGLED NA KOMERCIJALISTI PO PATNIK"

        With MyCommand
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = SpIzvestaj
            ' sifra is always converted with Konv.ObjVoInt and sent; unlike the filter subs below,
            ' an empty code is not mapped to DBNull.Value here.
            .Parameters.Add(New SqlParameter("@Sifra", Konv.ObjVoInt(sifra)))
        End With

        IzvestajSp = New WTrgP.IzvPreglOpst(Pom, SpIzvestaj, Naslov, "", "")
        IzvestajSp.Text = Naslov

        IzvestajSp.OutPutNa = EkranPrinter

        IzvestajSp.PostTekRep(MyCommand)
        IzvestajSp.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IzvestajSp.Show()
        End If


    End Sub

    ''' <summary>
    ''' Every filter is optional. A blank OrgEd, DatOd or DatDo is sent as DBNull.Value, and the
    ''' header texts describe only the filters that were given.
    ''' </summary>
    Public Shared Sub PreglOtkupListi(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal DatOd As String, ByVal DatDo As String)
        Dim MyCommand As New SqlCommand
        Dim IzvestajSp As WTrgP.IzvPreglEdnost
        Dim SpIzvestaj As String
        Dim Naslov As String

        Dim TDok As String
        Dim report As String
        Dim Pom As String
        Dim Taka As String

        Dim OrganizacionED As WTrgP.BazaOrgEd
        Dim Greska As WTrgP.Greski

        ' The report name comes from IzvPreglOpst.ImeRptKojStoGoNema rather than a literal, as in
        ' ExpPellariaTEVA and ExpPellariaProd.
        report = IzvPreglOpst.ImeRptKojStoGoNema()
        SpIzvestaj = "sp_OtkupniListi_Analitika"

        Naslov = "PREGLED NA OTKUPNI LISTI"
        Pom = ""
        Taka = ""


        TDok = "L"
        ' The date-range header line is built when at least one bound is given, reading "od <from>
        ' do <to>" with both sides passed through Konv.ObjVoDate, even if one of them is empty.
        If DatOd <> "" OrElse DatDo <> "" Then
            Pom = Pom & "od " & Konv.ObjVoDate(DatOd) & " do " & Konv.ObjVoDate(DatDo)
        End If

        If OrgEd <> "" Then
            OrganizacionED = New BazaOrgEd
            ' The header line is appended only when Podigni returns True for that code; otherwise
            ' Taka stays empty. Taka starts with vbNewLine, which the Trim at construction strips,
            ' so code 5 with name X ends up as just "Org. ed.: 5 X".
            If OrganizacionED.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska) Then
                Taka = Taka & vbNewLine & "Org. ed.: " & OrgEd & " " & OrganizacionED.ImeOE
            End If
        End If


        With MyCommand
            .Connection = cn
            ' TimeOutGolem is used instead of TimeOutStd, the same setting as in the credit and
            ' export subs.
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = SpIzvestaj
            ' IIf evaluates both of its value arguments, so the Konv conversion runs whatever the
            ' input holds; only the selected value, DBNull.Value for an empty string, is sent. The
            ' same applies to the two date parameters.
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
        End With


        IzvestajSp = New WTrgP.IzvPreglEdnost(report, SpIzvestaj, Naslov, Pom.Trim, Taka.Trim)
        IzvestajSp.Text = Naslov

        IzvestajSp.OutPutNa = EkranPrinter
        ' TDok holds "L", which becomes the form's Orientacija; the export subs assign the same
        ' value directly.
        IzvestajSp.Orientacija = TDok

        IzvestajSp.PostTekRep(MyCommand)

        IzvestajSp.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IzvestajSp.Show()
        End If

    End Sub

    ''' <summary>
    ''' Runs sp_PregledPrivilegii with report name crNemaTakov and a title that depends on the
    ''' screen language.
    ''' </summary>
    Public Shared Sub PregledPrivil(ByVal EkranPrinter As String)
        Dim MyCommand As New SqlCommand
        Dim IzvestajSp As WTrgP.IzvPreglEdnost
        Dim SpIzvestaj As String
        Dim Naslov As String

        Dim report As String

        report = "crNemaTakov"

        SpIzvestaj = "sp_PregledPrivilegii"

        Naslov = ""
        ' Zemi.JazikEkr equal to "HR" selects the first title; any other value, including empty,
        ' selects the second.
        If Zemi.JazikEkr = "HR" Then
            Naslov = "PREGLED PRIVILEGIJE"
        Else
            Naslov = "PREGLED NA PRIVILEGII"
        End If

        ' No CommandTimeout is set, so the SqlCommand default of 30 seconds applies. The same
        ' holds for every other parameterless list below.
        With MyCommand
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = SpIzvestaj
        End With

        IzvestajSp = New WTrgP.IzvPreglEdnost(report, SpIzvestaj, Naslov, "", "")
        IzvestajSp.Text = Naslov

        IzvestajSp.OutPutNa = EkranPrinter

        IzvestajSp.PostTekRep(MyCommand)
        ' PreglPrivil is called after the command is posted and before Startuvaj;
        ' PregledPrivilOrgTip makes no such call.
        IzvestajSp.PreglPrivil()

        IzvestajSp.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IzvestajSp.Show()
        End If

    End Sub

    ''' <summary>
    ''' Same flow as PregledPrivil but with sp_PregledPrivilegiiOrgTip and its own pair of
    ''' language-dependent titles.
    ''' </summary>
    Public Shared Sub PregledPrivilOrgTip(ByVal EkranPrinter As String)
        Dim MyCommand As New SqlCommand
        Dim IzvestajSp As WTrgP.IzvPreglEdnost
        Dim SpIzvestaj As String
        Dim Naslov As String

        Dim report As String

        report = "crNemaTakov"

        SpIzvestaj = "sp_PregledPrivilegiiOrgTip"

        Naslov = ""
        If Zemi.JazikEkr = "HR" Then
            Naslov = "PREGLED PRIVILEGIJE po Org/Tip"
        Else
            Naslov = "PREGLED NA Privilegii po Org/Tip"
        End If

        With MyCommand
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = SpIzvestaj
        End With

        IzvestajSp = New WTrgP.IzvPreglEdnost(report, SpIzvestaj, Naslov, "", "")
        IzvestajSp.Text = Naslov

        IzvestajSp.OutPutNa = EkranPrinter

        IzvestajSp.PostTekRep(MyCommand)

        IzvestajSp.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IzvestajSp.Show()
        End If

    End Sub

    ''' <summary>
    ''' Export variant: output is forced to "G" with orientation "L" and the form is always shown,
    ''' so no EkranPrinter argument exists. Optional filters that are blank after trimming are left
    ''' out of the parameter list entirely rather than being sent as DBNull.Value.
    ''' </summary>
    Public Shared Sub ExpPellariaTEVA(ByVal OrgEd As String, ByVal DatOd As Date, ByVal DatDo As Date, ByVal TipDokMat As String, ByVal TipDokFin As String, ByVal Kurs As Decimal)
        Dim MyCommand As New SqlCommand
        Dim IzvestajSp As WTrgP.IzvPreglEdnost
        Dim SpIzvestaj As String
        Dim Naslov As String

        Dim report As String
        Dim Pom As String
        Dim Taka As String

        report = IzvPreglOpst.ImeRptKojStoGoNema()
        SpIzvestaj = "sp_ExportPellaria"

        Naslov = "PREGLED NA PRODAZBA PO SKU"
        Pom = ""
        Taka = ""

        ' The dates are required here and always appear in the header, formatted with the current
        ' culture's short date pattern.
        Pom = Pom & "od " & DatOd.ToShortDateString & " do " & DatDo.ToShortDateString
        ' "0.#" keeps at most one decimal and rounds the rest, so a rate of 61.55 prints as 61.6,
        ' 61.5 as 61.5 and 61 as 61.
        Pom = Pom & vbNewLine & "Kurs: " & Kurs.ToString("0.#")
        If OrgEd <> "" Then
            ' BazaOrgEd.ImeDaj is called directly with the code; the leading vbNewLine is removed
            ' by the Trim passed to the constructor.
            Taka = Taka & vbNewLine & "Org.ed: " & OrgEd & " " & BazaOrgEd.ImeDaj(OrgEd)
        End If

        With MyCommand
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = SpIzvestaj
            ' @Sifra_OE is sent as the trimmed string, whereas the report subs above convert it
            ' with Konv.ObjVoInt.
            If OrgEd.Trim <> "" Then .Parameters.Add(New SqlParameter("@Sifra_OE", OrgEd.Trim))
            .Parameters.Add(New SqlParameter("@Datum_Od", DatOd))
            .Parameters.Add(New SqlParameter("@Datum_Do", DatDo))
            .Parameters.Add(New SqlParameter("@Kurs", Kurs))
            If TipDokMat.Trim <> "" Then .Parameters.Add(New SqlParameter("@TipDok_Mat", TipDokMat.Trim))
            If TipDokFin.Trim <> "" Then .Parameters.Add(New SqlParameter("@TipDok_Fin", TipDokFin.Trim))
        End With


        IzvestajSp = New WTrgP.IzvPreglEdnost(report, SpIzvestaj, Naslov, Pom.Trim, Taka.Trim)
        IzvestajSp.Text = Naslov

        ' The EkranPrinter check used elsewhere is absent because output is fixed to "G" here.
        IzvestajSp.OutPutNa = "G"
        IzvestajSp.Orientacija = "L"

        IzvestajSp.PostTekRep(MyCommand)

        IzvestajSp.Startuvaj()

        IzvestajSp.Show()

    End Sub

    Public Shared Sub ExpPellariaProd(ByVal wExcelParam As OfficeExcel.ExcelGenerator.ExcelParamStru, ByVal OrgEd As String, ByVal DatOd As Date, ByVal DatDo As Date, ByVal TipDokMat As String, ByVal TipDokFin As String, ByVal Kurs As Decimal, ByVal Podgr As String, ByVal Grupa As String)
        Dim MyCommand As New SqlCommand
        Dim IzvestajSp As WTrgP.IzvPreglEdnost
        Dim SpIzvestaj As String
        Dim Naslov As String

        Dim report As String
        Dim Pom As String
        Dim Taka As String

        report = IzvPreglOpst.ImeRptKojStoGoNema()
        SpIzvestaj = "sp_ProdPoKup"

        Naslov = "PREGLED NA PRODAZBA PO SKU"
        Pom = ""
        Taka = ""

        Pom = Pom & "od " & DatOd.ToShortDateString & " do " & DatDo.ToShortDateString
        Pom = Pom & vbNewLine & "Kurs: " & Kurs.ToString("0.#")
        If OrgEd <> "" Then
            Taka = Taka & vbNewLine & "Org.ed: " & OrgEd & " " & BazaOrgEd.ImeDaj(OrgEd)
        End If

        With MyCommand
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = SpIzvestaj
            If OrgEd.Trim <> "" Then .Parameters.Add(New SqlParameter("@Sifra_OE", OrgEd.Trim))
            .Parameters.Add(New SqlParameter("@Datum_Od", DatOd))
            .Parameters.Add(New SqlParameter("@Datum_Do", DatDo))
            .Parameters.Add(New SqlParameter("@Kurs", Kurs))
            If TipDokMat.Trim <> "" Then .Parameters.Add(New SqlParameter("@TipDok_Mat", TipDokMat.Trim))
            If TipDokFin.Trim <> "" Then
            End If
            ' Podgr and Grupa are sent trimmed and only when non-blank, so a blank value leaves
            ' the parameter out rather than sending DBNull.Value.
            If Podgr.Trim <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgr.Trim))
            If Grupa.Trim <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa.Trim))
        End With


        IzvestajSp = New WTrgP.IzvPreglEdnost(report, SpIzvestaj, Naslov, Pom.Trim, Taka.Trim)
        IzvestajSp.Text = Naslov

        IzvestajSp.OutPutNa = "G"
        IzvestajSp.Orientacija = "L"

        IzvestajSp.PostTekRep(MyCommand)

        ' The Excel options are assigned before Startuvaj("pellaria") runs the report.
        IzvestajSp.ExcelParamOpc = wExcelParam
        IzvestajSp.Startuvaj("pellaria")

        IzvestajSp.Show()

    End Sub

    ''' <summary>
    ''' Runs sp_list_vozizjava with no parameters through IzvPreglOpst and report name crNemaTakov.
    ''' </summary>
    Public Shared Sub PregVozIzjava(ByVal EkranPrinter As String)
        Dim MyCommand As New SqlCommand
        Dim IzvestajSp As WTrgP.IzvPreglOpst
        Dim SpIzvestaj As String
        Dim Naslov As String

        Dim report As String

        report = "crNemaTakov"

        SpIzvestaj = "sp_list_vozizjava"

        Naslov = "PREGLED NA VOZ. IZJAVI"

        With MyCommand
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = SpIzvestaj
        End With

        IzvestajSp = New WTrgP.IzvPreglOpst(report, SpIzvestaj, Naslov, "", "")
        IzvestajSp.Text = Naslov

        IzvestajSp.OutPutNa = EkranPrinter

        IzvestajSp.PostTekRep(MyCommand)
        IzvestajSp.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IzvestajSp.Show()
        End If

    End Sub

    ''' <summary>
    ''' Uses IzvPreglEdnost where the neighbouring parameterless list subs use IzvPreglOpst;
    ''' otherwise it is the same flow with report name crNemaTakov.
    ''' </summary>
    Public Shared Sub PregVozila(ByVal EkranPrinter As String)
        Dim MyCommand As New SqlCommand
        Dim IzvestajSp As WTrgP.IzvPreglEdnost
        Dim SpIzvestaj As String
        Dim Naslov As String

        Dim report As String

        report = "crNemaTakov"

        SpIzvestaj = "sp_list_vozila"

        Naslov = "PREGLED NA VOZILA"

        With MyCommand
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = SpIzvestaj
        End With

        IzvestajSp = New WTrgP.IzvPreglEdnost(report, SpIzvestaj, Naslov, "", "")
        IzvestajSp.Text = Naslov

        IzvestajSp.OutPutNa = EkranPrinter

        IzvestajSp.PostTekRep(MyCommand)
        IzvestajSp.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IzvestajSp.Show()
        End If

    End Sub

    ''' <summary>
    ''' Runs sp_list_kreditstatus with no parameters and report name crNemaTakov.
    ''' </summary>
    Public Shared Sub PregKreditStatus(ByVal EkranPrinter As String)
        Dim MyCommand As New SqlCommand
        Dim IzvestajSp As WTrgP.IzvPreglOpst
        Dim SpIzvestaj As String
        Dim Naslov As String

        Dim report As String

        report = "crNemaTakov"

        SpIzvestaj = "sp_list_kreditstatus"

        Naslov = "PREGLED NA STATUS NA KREDIT"

        With MyCommand
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = SpIzvestaj
        End With

        IzvestajSp = New WTrgP.IzvPreglOpst(report, SpIzvestaj, Naslov, "", "")
        IzvestajSp.Text = Naslov

        IzvestajSp.OutPutNa = EkranPrinter

        IzvestajSp.PostTekRep(MyCommand)
        IzvestajSp.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IzvestajSp.Show()
        End If

    End Sub

    ''' <summary>
    ''' Runs sp_list_kredittipopomena with no parameters and report name crNemaTakov.
    ''' </summary>
    Public Shared Sub PregKreditTipOpomena(ByVal EkranPrinter As String)
        Dim MyCommand As New SqlCommand
        Dim IzvestajSp As WTrgP.IzvPreglOpst
        Dim SpIzvestaj As String
        Dim Naslov As String

        Dim report As String

        report = "crNemaTakov"

        SpIzvestaj = "sp_list_kredittipopomena"

        Naslov = "PREGLED NA TIP NA OPOMENA NA KREDIT"

        With MyCommand
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = SpIzvestaj
        End With

        IzvestajSp = New WTrgP.IzvPreglOpst(report, SpIzvestaj, Naslov, "", "")
        IzvestajSp.Text = Naslov

        IzvestajSp.OutPutNa = EkranPrinter

        IzvestajSp.PostTekRep(MyCommand)
        IzvestajSp.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IzvestajSp.Show()
        End If

    End Sub

    ''' <summary>
    ''' Chooses one of three procedures by wKojIzv, merges the two status filters into one
    ''' comma-separated value, sends blank filters as DBNull.Value, and sends the date range only
    ''' when SiteDatOtv is False. The header texts stay empty.
    ''' </summary>
    Public Shared Sub PreglKredit(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal SifraKor As String, ByVal SiteDatOtv As Boolean, ByVal DatumOd As Date, ByVal DatumDo As Date, ByVal nacin As String, ByVal DatPOslOp As String, ByVal DatPoslOpDo As String, ByVal DatOdz As String, ByVal DatOdzDo As String, ByVal DatSud As String, ByVal DatSudDo As String, ByVal Status As String, ByVal Opomena As String, ByVal wKojIzv As String, ByVal StatusZatv As String)
        Dim MyCommand As New SqlCommand
        Dim IzvestajSp As WTrgP.IzvPreglEdnost
        Dim SpIzvestaj As String
        Dim Naslov As String
        Dim Pom As String

        Dim Taka As String
        Dim report As String

        report = "crPregledKredit"

        SpIzvestaj = "sp_PregledKrediti"
        ' wKojIzv "R" selects sp_PregledKrediti_Rati and "S" selects sp_PregledKrediti_Opsiren;
        ' any other value keeps sp_PregledKrediti. The report name crPregledKredit is the same for
        ' all three.
        If wKojIzv = "R" Then
            SpIzvestaj = "sp_PregledKrediti_Rati"
        ElseIf wKojIzv = "S" Then
            SpIzvestaj = "sp_PregledKrediti_Opsiren"
        End If

        Dim wStatusSoZatvor As String
        ' Status "A" with StatusZatv "Z" gives "A,Z"; a blank Status gives just "Z"; a blank
        ' StatusZatv leaves the trimmed Status alone. The join uses Status untrimmed, so " A"
        ' becomes " A,Z".
        wStatusSoZatvor = Status.Trim
        If StatusZatv.Trim <> "" Then
            If wStatusSoZatvor = "" Then
                wStatusSoZatvor = StatusZatv
            Else
                wStatusSoZatvor = Status & "," & StatusZatv
            End If
        End If


        Naslov = "PREGLED NA KREDITI"
        Pom = ""
        Taka = ""


        With MyCommand
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = SpIzvestaj
            ' Only the unit code is converted with Konv.ObjVoInt; SifraKor, nacin, the merged
            ' status and Opomena are sent as the strings received.
            .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@Sifra_Kor", IIf(SifraKor = "", DBNull.Value, SifraKor)))
            .Parameters.Add(New SqlParameter("@Nacin_Presm", IIf(nacin = "", DBNull.Value, nacin)))
            .Parameters.Add(New SqlParameter("@Status_kredit", IIf(wStatusSoZatvor = "", DBNull.Value, wStatusSoZatvor)))
            ' When SiteDatOtv is True, both date parameters are omitted rather than sent as
            ' DBNull.Value, so DatumOd and DatumDo have no effect.
            If SiteDatOtv = False Then
                .Parameters.Add(New SqlParameter("@DatumOd", DatumOd))
                .Parameters.Add(New SqlParameter("@DatumDo", DatumDo))
            End If
            .Parameters.Add(New SqlParameter("@Tip_posl_Opomena", IIf(Opomena = "", DBNull.Value, Opomena)))
        End With

        IzvestajSp = New WTrgP.IzvPreglEdnost(report, SpIzvestaj, Naslov, Pom.Trim, Taka.Trim)
        IzvestajSp.Text = Naslov

        IzvestajSp.OutPutNa = EkranPrinter

        IzvestajSp.PostTekRep(MyCommand)

        ' An empty criterion string is passed to the one-argument Startuvaj overload instead of
        ' calling the parameterless one.
        Dim Kriterium As String = ""

        IzvestajSp.Startuvaj(Kriterium)

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IzvestajSp.Show()
        End If

    End Sub

    Public Shared Sub PreglKartKredit(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal SifraKor As String, ByVal BrKredit As Integer, ByVal DatumOd As Date, ByVal DatumDo As Date, ByVal SiteDatumi As Boolean, ByVal prik As String)

        Dim MyCommand As New SqlCommand
        Dim IzvestajSp As WTrgP.IzvPreglEdnost
        Dim SpIzvestaj As String
        Dim Naslov As String
        Dim Pom As String

        Dim Taka As String
        Dim report As String

        report = "crKartKredit"
        SpIzvestaj = "sp_KartKredit"

        Naslov = "KARTICA NA KREDIT"
        Pom = ""
        Taka = ""

        With MyCommand
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = SpIzvestaj
            .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@Sifra_Kor", IIf(SifraKor = "", DBNull.Value, SifraKor)))
            ' A BrKredit of 0 maps to DBNull.Value; any other number, such as 123, is sent after
            ' passing through Konv.ObjVoInt.
            .Parameters.Add(New SqlParameter("@BrKredit", IIf(BrKredit = 0, DBNull.Value, Konv.ObjVoInt(BrKredit))))
            If SiteDatumi = False Then
                .Parameters.Add(New SqlParameter("@DatumOd", DatumOd))
                .Parameters.Add(New SqlParameter("@DatumDo", DatumDo))
            End If
            ' Only "R" and "U" reach the procedure as values; anything else, including an empty
            ' string, sends DBNull.Value, so @Prik is always present.
            If prik = "R" Then
                .Parameters.Add(New SqlParameter("@Prik", "R"))
            ElseIf prik = "U" Then
                .Parameters.Add(New SqlParameter("@Prik", "U"))
            Else
                .Parameters.Add(New SqlParameter("@Prik", DBNull.Value))
            End If

        End With

        IzvestajSp = New WTrgP.IzvPreglEdnost(report, SpIzvestaj, Naslov, Pom.Trim, Taka.Trim)
        IzvestajSp.Text = Naslov

        IzvestajSp.OutPutNa = EkranPrinter

        IzvestajSp.PostTekRep(MyCommand)

        IzvestajSp.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IzvestajSp.Show()
        End If

    End Sub

    ''' <summary>
    ''' Runs sp_list_kreditopomena with no parameters and report name crNemaTakov, using the same
    ''' show rule for "E" and "G".
    ''' </summary>
    Public Shared Sub PregKreditOpomena(ByVal EkranPrinter As String)
        Dim MyCommand As New SqlCommand
        Dim IzvestajSp As WTrgP.IzvPreglOpst
        Dim SpIzvestaj As String
        Dim Naslov As String

        Dim report As String

        report = "crNemaTakov"

        SpIzvestaj = "sp_list_kreditopomena"

        Naslov = "PREGLED NA VNESENI OPOMENI NA KREDIT"

        With MyCommand
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = SpIzvestaj
        End With

        IzvestajSp = New WTrgP.IzvPreglOpst(report, SpIzvestaj, Naslov, "", "")
        IzvestajSp.Text = Naslov

        IzvestajSp.OutPutNa = EkranPrinter

        IzvestajSp.PostTekRep(MyCommand)
        IzvestajSp.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IzvestajSp.Show()
        End If
    End Sub


End Class
