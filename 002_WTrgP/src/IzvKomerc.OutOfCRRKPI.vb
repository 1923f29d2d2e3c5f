' Builds and launches commercial reports from string filter values. Each public procedure turns
' its filters into parameters of a stored-procedure SqlCommand on the shared connection cn, and an
' empty filter is sent as DBNull. ProdNabPeriod, CRRKPI and ProdNaplPoDistr give the command and
' caption strings to an IzvPreglKomerc form through PostTekRep, then call Startuvaj, and show the
' form only when the output code is "E" or "G". OutOf fills a DataSet itself and passes the rows
' to an Excel generator. Report captions come from the same filters, sometimes with a name looked
' up in a code table.
Imports System.Data.SqlClient

Partial Public Class IzvKomerc

    ''' <summary>
    ''' Runs one stored procedure for both sales and purchases in a period: the Nabavka flag picks
    ''' the mode and the report title, and three further DaNe flags become single-letter switches
    ''' for the procedure and the form. Both date arguments are converted with Convert.ToDateTime
    ''' without an empty check, so they must hold parseable dates; an empty string throws a
    ''' FormatException before the report opens.
    ''' </summary>
    Public Shared Sub ProdNabPeriod(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal KoiOE As String, ByVal DatOd As String, ByVal DatDo As String, ByVal ArtOd As String, ByVal ArtDo As String, ByVal Kup As String, ByVal Grupa As String, ByVal Podgr As String, ByVal Lokac As String, ByVal Brand As String, ByVal ZBrand As String, ByVal APod1 As String, ByVal APod2 As String, ByVal APod3 As String, ByVal APod4 As String, ByVal APod5 As String, ByVal Nabavka As DaNe, ByVal PrikDob As DaNe, ByVal PrikArt As DaNe, ByVal PrikDobPodg As DaNe)
        
        Dim Sm As New SqlCommand
        Dim frm As IzvPreglKomerc
        Dim frmOpisi As IzvPreglOpisi
        Dim StoPoi As String
        Dim NazSub As String
        Dim FlaOpisi() As String
        Dim SubRepName As String
        Dim Parametri As String
        Dim NazSP As String
        Dim NabProd, PrikaziSto, PrikaziArtDobavuvaci, PrikaziPodgrupata As String

        SubRepName = "crProd_Nab_Period"
        NazSP = "sp_Prodazba_Nabavka_VoPeriod"
        NazSub = "PRODA@BA VO PERIOD"
        StoPoi = ""
        Parametri = ""
        ' The defaults give a sales report that shows everything; each DaNe.Ne below turns one
        ' part off.
        NabProd = "P"
        PrikaziSto = "D"
        PrikaziArtDobavuvaci = "D"
        PrikaziPodgrupata = "D"

        ' The colon joins two statements on the If line, so the mode letter and the title change
        ' together only when Nabavka is Da.
        If Nabavka = DaNe.Da Then NabProd = "N" : NazSub = "NABAVKA VO PERIOD"

        ' This switch uses "P" rather than "N" for off, unlike the two switches after it, and the
        ' procedure and the form receive the letter as written.
        If PrikDob = DaNe.Ne Then PrikaziSto = "P"
        If PrikArt = DaNe.Ne Then PrikaziArtDobavuvaci = "N"
        If PrikDobPodg = DaNe.Ne Then PrikaziPodgrupata = "N"

        With Sm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = NazSP
            .Parameters.Add(New SqlParameter("@NabProd", NabProd))
            .Parameters.Add(New SqlParameter("@PrikaziSto", PrikaziSto))
            ' IIf evaluates both branches, so Konv.ObjVoInt runs even for an empty code. Only the
            ' chosen value is sent, and empty gives DBNull so the procedure receives no filter.
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@KoiOE", IIf(KoiOE = "", DBNull.Value, KoiOE)))
            .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))
            .Parameters.Add(New SqlParameter("@Sifra_Gr", IIf(Grupa = "", DBNull.Value, Grupa)))
            .Parameters.Add(New SqlParameter("@Sifra_Podg", IIf(Podgr = "", DBNull.Value, Podgr)))
            .Parameters.Add(New SqlParameter("@Lokacija", IIf(Lokac = "", DBNull.Value, Lokac)))
            .Parameters.Add(New SqlParameter("@Drugo1", IIf(APod1 = "", DBNull.Value, Konv.ObjVoInt(APod1))))
            .Parameters.Add(New SqlParameter("@Drugo2", IIf(APod2 = "", DBNull.Value, Konv.ObjVoInt(APod2))))
            .Parameters.Add(New SqlParameter("@Drugo3", IIf(APod3 = "", DBNull.Value, Konv.ObjVoInt(APod3))))
            .Parameters.Add(New SqlParameter("@Drugo4", IIf(APod4 = "", DBNull.Value, Konv.ObjVoInt(APod4))))
            .Parameters.Add(New SqlParameter("@Drugo5", IIf(APod5 = "", DBNull.Value, Konv.ObjVoInt(APod5))))
            .Parameters.Add(New SqlParameter("@Sifra_Brand", IIf(Brand = "", DBNull.Value, Konv.ObjVoInt(Brand))))
            .Parameters.Add(New SqlParameter("@Sifra_ZBrand", IIf(ZBrand = "", DBNull.Value, Konv.ObjVoInt(ZBrand))))
            .Parameters.Add(New SqlParameter("@Kto", IIf(Kup = "", DBNull.Value, Kup)))
        End With

        ' StoPoi and Parametri stay empty here; the caption text for this report comes from
        ' FlaOpisi instead.
        frm = New IzvPreglKomerc(SubRepName, NazSP, NazSub, StoPoi, Parametri)
        frm.ImaFlaOpisi = True
        frmOpisi = New IzvPreglOpisi
        ' FlaOpisi is declared without a value and is handed to the form right after this call, so
        ' the call is relied on to fill the filter descriptions. The argument positions are fixed:
        ' each filter value must stay in its own slot.
        IzvPreglOpisi.PopolniOpisi(OrgEd, "", KoiOE, DatOd, DatDo, "", "", "", "", "", "", ArtOd, ArtDo, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", Grupa, DaNe.Ne, "", Podgr, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", Brand, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", ZBrand, DaNe.Ne, "", "", DaNe.Ne, "", Lokac, DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", APod1, DaNe.Ne, "", APod2, DaNe.Ne, "", APod3, DaNe.Ne, "", APod4, DaNe.Ne, "", APod5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", "", "", "", "", "", "", DaNe.Ne, "", FlaOpisi, "", "")
        frm.FlaOpisi = FlaOpisi
        frm.Text = NazSub
        frm.OutPutNa = EkranPrinter
        ' The command goes to the form before the display switches and before Startuvaj, which
        ' gives the form everything it needs to run the report.
        frm.PostTekRep(Sm)
        frm.ProdNabPeriod(PrikaziArtDobavuvaci, PrikaziPodgrupata, PrikaziSto, NabProd)
        frm.Startuvaj()

        ' Any other output code still runs Startuvaj but never shows the form.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frm.Show()
        End If
    End Sub

    ''' <summary>
    ''' Exports the stock report to Excel without a report form. The procedure result is read into a
    ''' DataSet and passed with the end date and two header lines to the generator. Unlike
    ''' ProdNabPeriod, every date and code here may be empty.
    ''' </summary>
    Public Shared Sub OutOf(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal KoiOrgEd As String, ByVal DatOd As String, ByVal DatDo As String, ByVal ArtOd As String, ByVal ArtDo As String, ByVal Konto As String, ByVal Grupa As String, ByVal Podgr As String, ByVal Lokac As String, ByVal Brand As String, ByVal ZbBrand As String, ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, ByVal Drugo5 As String)
        Dim Sm As New SqlCommand

        Dim GetOrg As DataSet
        Dim SubRepName As String
        Dim NazSP As String
        Dim NazSub As String
        Dim GetDa As SqlDataAdapter

        SubRepName = "crMesIzvNes"
        NazSP = "sp_Zaliha_KriticnaZaliha"
        NazSub = "MonthlyRep"

        Dim xls As OfficeExcel.ExcelGenerator
        Dim Dobav, ImeOrgEd As String
        Dim Orientacija As String = "L"
        Dim StoPoi As String = ""
        Dim Parametri As String = ""

        Dim GetSoOrgEd As DataSet
        Dim GetOrgEd As DataSet
        StoPoi = DatOd

        With Sm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = NazSP
            ' A code that converts to 0 counts as no organisational unit, so it is sent as DBNull.
            If Konv.TxtVoInt(SifOrgEd) = 0 Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else

                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.TxtVoInt16(SifOrgEd)))
                ImeOrgEd = "Organizaciona edinica : " & SifOrgEd
            End If
            If KoiOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOrgEd))
                ' The header line is set again here, so a unit group wins over a single unit. For
                ' example, SifOrgEd "12" and KoiOrgEd "A" give "Grupa Org.Edinici : A". With
                ' neither filter set, ImeOrgEd stays Nothing.
                ImeOrgEd = "Grupa Org.Edinici : " & KoiOrgEd
            End If
            If Drugo1 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo1", DBNull.Value))
            Else

                .Parameters.Add(New SqlParameter("@Drugo1", Konv.ObjVoInt(Drugo1)))
            End If
            If Drugo2 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo2", DBNull.Value))
            Else

                .Parameters.Add(New SqlParameter("@Drugo2", Konv.ObjVoInt(Drugo2)))
            End If
            If Drugo3 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo3", DBNull.Value))
            Else

                .Parameters.Add(New SqlParameter("@Drugo3", Konv.ObjVoInt(Drugo3)))
            End If
            If Drugo4 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo4", DBNull.Value))
            Else

                .Parameters.Add(New SqlParameter("@Drugo4", Konv.ObjVoInt(Drugo4)))
            End If
            If Drugo5 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo5", DBNull.Value))
            Else

                .Parameters.Add(New SqlParameter("@Drugo5", Konv.ObjVoInt(Drugo5)))
            End If
            ' An empty date is sent as DBNull, but a non-empty one must parse or
            ' Convert.ToDateTime throws.
            If DatOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Prod_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Prod_Od", Convert.ToDateTime(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Prod_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Prod_Do", Convert.ToDateTime(DatDo)))
            End If
            If ArtOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtOd))
            End If
            If ArtDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtDo))
            End If
            If Konto = "" Then
                .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kto", Konto))
                ' Dobav is set only when a supplier account is given; otherwise the Excel header
                ' gets Nothing.
                Dobav = "Dobavivac : " & Konto
            End If
            If Grupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
            End If
            If Podgr = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgr))
            End If
            If Lokac = "" Then
                .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Lokacija", Lokac))
            End If
            If Brand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                ' Brand codes are converted to 16-bit integers, while the Drugo codes above use
                ' Konv.ObjVoInt.
                .Parameters.Add(New SqlParameter("@Sifra_Brand", Konv.TxtVoInt16(Brand)))
            End If
            If ZbBrand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_ZBrand", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_ZBrand", Konv.TxtVoInt16(ZbBrand)))
            End If
        End With

        GetOrg = New DataSet
        GetDa = New SqlDataAdapter
        GetDa.SelectCommand = Sm
        ' SqlDataAdapter.Fill opens cn itself if it is closed, and it names the result table after
        ' the procedure name.
        GetDa.Fill(GetOrg, Sm.CommandText)

        xls = New OfficeExcel.ExcelGenerator
        GetSoOrgEd = New DataSet
        GetOrgEd = New DataSet

        ' "C7" is passed to CreateExceOutOf together with the converted end date and the two
        ' header lines.
        xls.CreateExceOutOf(xls.SmestiVoTabelaOutOf(GetOrg), Konv.ObjVoDate(DatDo), ImeOrgEd, Dobav, "C7")
    End Sub

    ''' <summary>
    ''' Runs the KPI report. It first builds two caption blocks, StoPoi and Parametri, from the
    ''' filters and from code-table lookups, then binds the same filters as procedure parameters.
    ''' </summary>
    Public Shared Sub CRRKPI(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal GrPat As String, ByVal DatOd As String, ByVal DatDo As String, ByVal TipNar As String, ByVal TipDok As String)
        Dim Sm As New SqlCommand
        Dim frm As IzvPreglKomerc
        Dim StoPoi As String
        Dim NazSub As String
        Dim SubRepName As String
        Dim Parametri As String
        Dim NazSP As String
        Dim Orientacija As String = "L"

        SubRepName = "crCRRKPI"
        NazSP = "sp_CRR_Level_KPI"
        NazSub = "CRR KPI"
        StoPoi = ""
        Parametri = ""

        ' Gi zema tekstovie od soodvetnite sifrarnici ako ima vneseno sifra
        Dim Gi As Greski
        ' Podigni looks up the code with PodigniOpcii.Postoecki and returns whether it succeeded;
        ' when it fails, the code stays out of the caption and the filter is still sent.
        If GrPat <> "" Then
            Dim BazaKo1 As New BazaGrPat
            Dim MozePoKo1 As Boolean
            MozePoKo1 = BazaKo1.Podigni(GrPat, PodigniOpcii.Postoecki, Gi)
            If MozePoKo1 Then StoPoi = GrPat & " " & BazaKo1.ImeGrPat
        End If
        ' Each later part is joined with a leading vbCrLf, so StoPoi can begin with a line break
        ' when GrPat is empty; the Trim when the form is built removes it.
        If DatOd <> "" Then StoPoi = StoPoi & vbCrLf & "od " & Konv.ObjVoDate(DatOd) & " do " & Konv.ObjVoDate(DatDo)
        If OrgEd <> "" Then
            Dim BazaKo1 As New BazaOrgEd
            Dim MozePoKo1 As Boolean
            MozePoKo1 = BazaKo1.Podigni(OrgEd, PodigniOpcii.Postoecki, Gi)
            If MozePoKo1 Then StoPoi = StoPoi & vbCrLf & "Org. ed.(storno): " & OrgEd & " " & BazaKo1.ImeOE
        End If
        ' With TipDok "" and TipNar "X", Parametri becomes vbCrLf & "Tip nar.: X", which Trim
        ' reduces to "Tip nar.: X".
        If TipDok <> "" Then Parametri = "Tip dok.: " & TipDok
        If TipNar <> "" Then Parametri = Parametri & vbCrLf & "Tip nar.: " & TipNar

        With Sm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = NazSP
            .Parameters.Add(New SqlParameter("@Sifra_Dok_Storno", IIf(TipDok = "", DBNull.Value, TipDok)))
            .Parameters.Add(New SqlParameter("@Sifra_Nar", IIf(TipNar = "", DBNull.Value, TipNar)))
            .Parameters.Add(New SqlParameter("@Sifra_OE_Storno", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@KoiPat_Naracki", IIf(GrPat = "", DBNull.Value, GrPat)))
            ' Here dates go through Konv.ObjVoDate instead of Convert.ToDateTime, and an empty
            ' date becomes DBNull.
            .Parameters.Add(New SqlParameter("@Datum_Dok_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlParameter("@Datum_Dok_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
        End With

        frm = New IzvPreglKomerc(SubRepName, NazSP, NazSub, StoPoi.Trim, Parametri.Trim)
        frm.Text = NazSub
        frm.OutPutNa = EkranPrinter
        frm.Orientacija = Orientacija
        frm.PostTekRep(Sm)
        ' The report uses landscape orientation and a fixed Excel column width value set before
        ' Startuvaj, so both are in place when it runs.
        frm.FixSirKolExcel = 2000
        frm.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frm.Show()
        End If

    End Sub

    ''' <summary>
    ''' Runs the sales and collections report by distributor for one unit or a unit group and an
    ''' optional period. The captions are built before the command and the form.
    ''' </summary>
    Public Shared Sub ProdNaplPoDistr(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal KoiOE As String, ByVal DatOd As String, ByVal DatDo As String)
        Dim Sm As New SqlCommand
        Dim frm As IzvPreglKomerc
        Dim StoPoi As String
        Dim NazSub As String
        Dim SubRepName As String
        Dim Parametri As String
        Dim NazSP As String
        Dim Orientacija As String = "L"

        SubRepName = "crProdNaplPoDistr"
        NazSP = "sp_Prod_Napl_PoOe"
        NazSub = "PRODA@BA / NAPLATA PO DISTRIBUTERI"
        StoPoi = ""
        Parametri = ""

        ' The period line is built only when the start date is given, and the end date is always
        ' paired with it.
        If DatOd <> "" Then StoPoi = "od " & Konv.ObjVoDate(DatOd) & " do " & Konv.ObjVoDate(DatDo)

        ' Gi zema tekstovie od soodvetnite sifrarnici ako ima vneseno sifra
        Dim Gi As Greski
        If OrgEd <> "" Then
            Dim BazaS3 As New BazaOrgEd
            Dim MozePoS3 As Boolean
            MozePoS3 = BazaS3.Podigni(OrgEd, PodigniOpcii.Postoecki, Gi)
            If MozePoS3 Then Parametri = "Org. ed.: " & OrgEd & " " & BazaS3.ImeOE
        End If
        ' This assigns Parametri instead of appending, so a given group replaces the single-unit
        ' caption. The group lookup only decides whether the code is shown; no name from it is
        ' used.
        If KoiOE <> "" Then
            Dim BazaS3 As New BazaGrOrg
            Dim MozePoS3 As Boolean
            MozePoS3 = BazaS3.Podigni(KoiOE, PodigniOpcii.Postoecki, Gi)
            If MozePoS3 Then Parametri = "Org. ed.: " & KoiOE
        End If

        With Sm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = NazSP
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@KoiOE", IIf(KoiOE = "", DBNull.Value, KoiOE)))
            .Parameters.Add(New SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
        End With

        ' Trim removes spaces and line breaks at both ends of the captions before the form gets
        ' them.
        frm = New IzvPreglKomerc(SubRepName, NazSP, NazSub, StoPoi.Trim, Parametri.Trim)
        frm.Text = NazSub
        frm.OutPutNa = EkranPrinter
        frm.PostTekRep(Sm)
        frm.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frm.Show()
        End If
    End Sub


End Class
