' Builds and opens stored-procedure reports for the IzvMater class. Each public method first
' builds header text: the org unit name, a date range, or document, order, customer and object
' identifiers. It then sets up one or more SqlCommand objects on the cn connection with
' TekOpc.TimeOutStd and hands them to an IzvPreglMater or IzvPreglMatic report. The report calls
' run in a fixed order: construct the report, set Text and OutPutNa, register the main command
' with PostTekRep and any subreports with PostSubReport, call Startuvaj, and then Show. The
' private AdjTekstPosle composes closing text for a form from the current row of a data reader.
Imports System.Data.SqlClient
Imports WTrgP.OfficeExcel.ExcelGenerator


Partial Public Class IzvMater

    ''' <summary>
    ''' Main data comes from sp_IzvestajZastoi, and a subreport comes from sp_IzvestajZastoiPricini.
    ''' Both are filtered by the same org unit and date range.
    ''' </summary>
    Public Shared Sub PregIzvZastoi(ByVal EkranPrinter As String, _
                                        ByVal OrgEd As String, _
                                        ByVal DatumOd As Date, _
                                        ByVal DatumDo As Date)

        Dim selectCmd As New SqlCommand
        Dim SelectCmdReport As New SqlCommand
        Dim rep As IzvPreglMater

        Dim txtLine1, txtLine2 As String
        Dim PostSoblikaRep_OrgEdinica As BazaOrgEd
        Dim ornac As Greski
        Dim txtCenter As String

        Dim NazMaticna, NazSubZastoi, NazSubVid As String
        NazMaticna = "crPregIzvZastoi"
        NazSubZastoi = "sp_IzvestajZastoi"
        txtCenter = "Izve{taj Na Zastoi"
        txtLine1 = ""
        txtLine2 = ""
        Dim PrintOrientation As String = "L"

        Dim strNazBroj, strNazNar, strNum As String
        Dim strRelacija As String = ""
        Dim strLine2 As String = ""
        Dim SelectCmdCRep As New SqlCommand

        '------------------------------------------------------------------------------------------------------
        'odgovorno lice

        PostSoblikaRep_OrgEdinica = New BazaOrgEd
        If PostSoblikaRep_OrgEdinica.Podigni(OrgEd, PodigniOpcii.Postoecki, ornac) Then
            txtLine1 = OrgEd & " " & PostSoblikaRep_OrgEdinica.ImeOE.Trim
        End If

        ' datum
        txtLine2 = "Datum od " & DatumOd.ToString("dd.MM.yyyy") & " do " & DatumDo.ToString("dd.MM.yyyy")

        'podatoci za prviot sql - glaven dokument
        With SelectCmdCRep
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = NazSubZastoi
            ' A blank or whitespace-only OrgEd sends DBNull, so the procedure receives SQL NULL
            ' for @Sifra_OE; any other code is sent as an integer from Konv.ObjVoInt. IIf
            ' evaluates both arms, so the conversion is called even for a blank code and only its
            ' result is discarded.
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd.Trim = String.Empty, DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@Datum_Od", DatumOd))
            .Parameters.Add(New SqlParameter("@Datum_Do", DatumDo))
        End With

        'podatoci za vtoriot sql Stavki - sporedba
        With SelectCmdReport
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_IzvestajZastoiPricini"
            ' The parameters are rebuilt rather than shared, because a SqlParameter can belong to
            ' only one command's collection at a time. The identical values keep the subreport
            ' filtered exactly like the main data.
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd.Trim = String.Empty, DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@Datum_Od", DatumOd))
            .Parameters.Add(New SqlParameter("@Datum_Do", DatumDo))
        End With

        ' The constructor receives the layout name, the data source name, the title and both
        ' header lines; Text repeats the title for the window caption.
        rep = New IzvPreglMater(NazMaticna, _
                                NazSubZastoi, _
                                txtCenter,
                                txtLine1, _
                                txtLine2)
        rep.Text = txtCenter
        rep.OutPutNa = EkranPrinter

        ' Both commands must be registered before Startuvaj. The second argument of PostSubReport
        ' names the subreport that the command is attached to.
        rep.PostTekRep(SelectCmdCRep)
        rep.PostSubReport(SelectCmdReport, "sp_IzvestajZastoiPricini")

        ' Show is called only for output codes "E" and "G"; any other code ends after Startuvaj
        ' without a Show call.
        rep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            rep.Show()
        End If

    End Sub

    ''' <summary>
    ''' Uses the same crPregIzvZastoi layout as PregIzvZastoi, but the main data comes from
    ''' sp_Izvestaj_Krs with the same nullable org unit and date filters.
    ''' </summary>
    Public Shared Sub PregIzvKrs(ByVal EkranPrinter As String, _
                                        ByVal OrgEd As String, _
                                        ByVal DatumOd As Date, _
                                        ByVal DatumDo As Date)

        Dim selectCmd As New SqlCommand
        Dim SelectCmdReport As New SqlCommand
        Dim rep As IzvPreglMater

        Dim txtLine1, txtLine2 As String
        Dim PostSoblikaRep_OrgEdinica As BazaOrgEd
        Dim ornac As Greski
        Dim txtCenter As String

        Dim NazMaticna, NazSubZastoi, NazSubVid As String
        NazMaticna = "crPregIzvZastoi"
        NazSubZastoi = "sp_Izvestaj_Krs"
        txtCenter = "Izve{taj za kr` koli~ina"
        txtLine1 = ""
        txtLine2 = ""
        Dim PrintOrientation As String = "L"

        Dim strNazBroj, strNazNar, strNum As String
        Dim strRelacija As String = ""
        Dim strLine2 As String = ""
        Dim SelectCmdCRep As New SqlCommand

        '------------------------------------------------------------------------------------------------------
        'odgovorno lice

        PostSoblikaRep_OrgEdinica = New BazaOrgEd
        If PostSoblikaRep_OrgEdinica.Podigni(OrgEd, PodigniOpcii.Postoecki, ornac) Then
            txtLine1 = OrgEd & " " & PostSoblikaRep_OrgEdinica.ImeOE.Trim
        End If

        ' datum
        txtLine2 = "Datum od " & DatumOd.ToString("dd.MM.yyyy") & " do " & DatumDo.ToString("dd.MM.yyyy")

        'podatoci za prviot sql - glaven dokument
        With SelectCmdCRep
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = NazSubZastoi
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd.Trim = String.Empty, DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@Datum_Od", DatumOd))
            .Parameters.Add(New SqlParameter("@Datum_Do", DatumDo))
        End With

        'podatoci za vtoriot sql Stavki - sporedba
        With SelectCmdReport
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_IzvestajZastoiPricini"
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd.Trim = String.Empty, DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@Datum_Od", DatumOd))
            .Parameters.Add(New SqlParameter("@Datum_Do", DatumDo))
        End With

        rep = New IzvPreglMater(NazMaticna, _
                                NazSubZastoi, _
                                txtCenter,
                                txtLine1, _
                                txtLine2)
        rep.Text = txtCenter
        rep.OutPutNa = EkranPrinter

        ' Only the main command is registered here, so the report runs without PostSubReport data.
        rep.PostTekRep(SelectCmdCRep)

        rep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            rep.Show()
        End If

    End Sub

    ''' <summary>
    ''' Single-command report: sp_IzvestajAnalizaZastoi feeds the crNemaTakov layout, which is the
    ''' same layout name PobaruvanjaNaKupuvaci uses.
    ''' </summary>
    Public Shared Sub PregAnalizaZastoi(ByVal EkranPrinter As String, _
                                    ByVal OrgEd As String, _
                                    ByVal DatumOd As Date, _
                                    ByVal DatumDo As Date)

        Dim selectCmd As New SqlCommand
        Dim rep As IzvPreglMater

        Dim txtLine1, txtLine2 As String
        Dim PostSoblikaRep_OrgEdinica As BazaOrgEd
        Dim ornac As Greski
        Dim txtCenter As String

        Dim NazMaticna, NazSubAnalza As String
        Dim NazSubVid As String

        NazMaticna = "crNemaTakov"
        NazSubAnalza = "sp_IzvestajAnalizaZastoi"
        txtCenter = "Izve{taj za analiza na zastoi"
        txtLine1 = ""
        txtLine2 = ""
        Dim PrintOrientation As String = "L"

        Dim strNazBroj, strNazNar, strNum As String
        Dim strRelacija As String = ""
        Dim strLine2 As String = ""
        Dim SelectCmdCRep As New SqlCommand

        '------------------------------------------------------------------------------------------------------
        'odgovorno lice

        PostSoblikaRep_OrgEdinica = New BazaOrgEd
        If PostSoblikaRep_OrgEdinica.Podigni(OrgEd, PodigniOpcii.Postoecki, ornac) Then
            txtLine1 = OrgEd & " " & PostSoblikaRep_OrgEdinica.ImeOE.Trim
        End If

        ' datum
        txtLine2 = "Datum od " & DatumOd.ToString("dd.MM.yyyy") & " do " & DatumDo.ToString("dd.MM.yyyy")

        'podatoci za prviot sql - glaven dokument
        With SelectCmdCRep
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = NazSubAnalza
            ' Same rule as the other downtime reports: a blank org unit becomes SQL NULL, so the
            ' procedure is not restricted to one unit.
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd.Trim = String.Empty, DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@Datum_Od", DatumOd))
            .Parameters.Add(New SqlParameter("@Datum_Do", DatumDo))
        End With

        rep = New IzvPreglMater(NazMaticna, _
                                NazSubAnalza, _
                                txtCenter,
                                txtLine1, _
                                txtLine2)
        rep.Text = txtCenter
        rep.OutPutNa = EkranPrinter

        rep.PostTekRep(SelectCmdCRep)

        rep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            rep.Show()
        End If

    End Sub

    ''' <summary>
    ''' Planned-production report with an extra Sif_GrOrg filter. It uses the crRabPlan layout and
    ''' is the only method here that sets Orientacija, in this case to portrait "P".
    ''' </summary>
    Public Shared Sub PregledRabPlan(ByVal EkranPrinter As String, _
                                                ByVal OrgEd As String, _
                                                ByVal Sif_GrOrg As String, _
                                                ByVal DatumOd As Date, _
                                                ByVal DatumDo As Date)

        Dim selectCmd As New SqlCommand
        Dim SelectCmdReport As New SqlCommand
        Dim SelectCmdReport2 As New SqlCommand
        Dim rep As IzvPreglMater

        Dim txtLine1, txtLine2 As String
        Dim PostSoblikaRep_OrgEdinica As BazaOrgEd
        Dim ornac As Greski
        Dim txtCenter As String

        Dim NazMaticna, NazSubAzuriraj, NazSubVid As String
        NazMaticna = "crRabPlan"
        NazSubAzuriraj = "sp_RabPlan_ArtikliIKolicini"
        txtCenter = "Izve{taj za planirani artikli i potrebni surovini"
        txtLine1 = ""
        txtLine2 = ""
        Dim PrintOrientation As String = "P"

        Dim strNazBroj, strNazNar, strNum As String
        Dim strRelacija As String = ""
        Dim strLine2 As String = ""
        Dim SelectCmdCRep As New SqlCommand

        '------------------------------------------------------------------------------------------------------
        'odgovorno lice

        PostSoblikaRep_OrgEdinica = New BazaOrgEd
        If PostSoblikaRep_OrgEdinica.Podigni(OrgEd, PodigniOpcii.Postoecki, ornac) Then
            txtLine1 = OrgEd & " " & PostSoblikaRep_OrgEdinica.ImeOE.Trim
        End If

        ' datum
        txtLine2 = "Datum od " & DatumOd.ToString("dd.MM.yyyy") & " do " & DatumDo.ToString("dd.MM.yyyy")

        'podatoci za prviot sql - glaven dokument
        With SelectCmdCRep
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = NazSubAzuriraj
            ' Unlike the downtime reports, OrgEd is always passed through Konv.ObjVoInt with no
            ' DBNull branch, and Sif_GrOrg is sent as the raw string.
            .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
            .Parameters.Add(New SqlParameter("@Sif_GrOrg", Sif_GrOrg))
            .Parameters.Add(New SqlParameter("@Datum_Od", DatumOd))
            .Parameters.Add(New SqlParameter("@Datum_Do", DatumDo))
        End With

        ' This command calls sp_PodigniNisto with no parameters. It is later attached under the
        ' subreport name sp_RabPlan_ArtikliIKolicini, even though the main command also runs that
        ' procedure.
        With SelectCmdReport
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniNisto"
        End With

        'podatoci za vtoriot sql Stavki - sporedba
        With SelectCmdReport2
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_RabPlan_SuroviniIZalihi"
            ' The materials subreport gets the same four filter values as the main command, built
            ' as new parameter objects for this command.
            .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
            .Parameters.Add(New SqlParameter("@Sif_GrOrg", Sif_GrOrg))
            .Parameters.Add(New SqlParameter("@Datum_Od", DatumOd))
            .Parameters.Add(New SqlParameter("@Datum_Do", DatumDo))
        End With

        rep = New IzvPreglMater(NazMaticna,
                                NazSubAzuriraj,
                                txtCenter,
                                txtLine1,
                                txtLine2)
        rep.Text = txtCenter
        rep.OutPutNa = EkranPrinter
        rep.Orientacija = PrintOrientation

        rep.PostTekRep(SelectCmdCRep)
        ' The subreports are attached in this order; each name passed here differs from or matches
        ' the command's procedure as written, so change the name and the command together.
        rep.PostSubReport(SelectCmdReport, "sp_RabPlan_ArtikliIKolicini")
        rep.PostSubReport(SelectCmdReport2, "sp_RabPlan_SuroviniIZalihi")

        rep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            rep.Show()
        End If

    End Sub

    ''' <summary>
    ''' Receivables-by-customer report from sp_PobaruvanjaKupuvaciNaDatumIOS. Every filter string is
    ''' optional, and the output is always shown on screen with output code "G".
    ''' </summary>
    Public Shared Sub PobaruvanjaNaKupuvaci(ByVal ExpExcelTivko As String,
                                            ByVal wExcelParam As WTrgP.OfficeExcel.ExcelGenerator.ExcelParamStru,
                                            ByVal wExcelPath As String,
                                            ByVal datumOd As Date,
                                            ByVal datumDo As Date,
                                            ByVal DatumDokDo As Date,
                                            ByVal DatumNalDo As Date,
                                            ByVal Sifra_Kup_Od As String,
                                            ByVal Sifra_Kup_Do As String,
                                            ByVal Sifra_Nivo As String,
                                            ByVal Koi_Gradovi As String,
                                            ByVal Koi_Regioni As String,
                                            ByVal Sifra_Pat As String,
                                            ByVal KomercKako As String,
                                            ByVal TipKup As String,
                                            ByVal GrKup As String,
                                            ByVal sifra_oe As String,
                                            ByVal koi_oe As String,
                                            ByVal koi_kta As String,
                                            ByVal tip_dok As String
                                            )

        Dim SelectCmdCRep As New SqlCommand
        Dim rep As IzvPreglMater

        Dim NazMaticna, NazBaza, NazBaza2, NazTekRep As String 'sporedba
        NazBaza = "sp_PobaruvanjaKupuvaciNaDatumIOS"

        NazTekRep = "Pobaruvanja na kupuva~i"

        Dim txtLine1, txtLine2 As String
        txtLine1 = ""
        txtLine2 = ""

        ' datumOd and datumDo appear only in the header text; the procedure receives DatumDokDo
        ' and DatumNalDo instead.
        txtLine2 = "Date: " & datumOd.ToString("dd.MM.yyyy") & " to " & datumDo.ToString("dd.MM.yyyy")

        ' wExcelPath is joined directly to the title with no separator. A path without a trailing
        ' separator therefore has the title glued onto its last folder name.
        With wExcelParam
            .ImeSheet = NazTekRep
            .AutoSaveAsFileName = wExcelPath & NazTekRep
        End With

        'podatoci za prviot sql - glaven dokument
        With SelectCmdCRep
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = NazBaza
            ' The two cutoff dates are the only parameters that are always sent.
            .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DatumDokDo))
            .Parameters.Add(New SqlParameter("@Datum_Nal_Do", DatumNalDo))

            ' Each filter is added only when its string is non-empty. An omitted parameter makes
            ' SQL Server use the procedure's declared default, or raise an error if there is none.
            ' Values go as strings, including sifra_oe, with no integer conversion.
            If Sifra_Kup_Od <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", Sifra_Kup_Od))
            If Sifra_Kup_Do <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", Sifra_Kup_Do))
            If Sifra_Nivo <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Nivo", Sifra_Nivo))
            If Koi_Gradovi <> "" Then .Parameters.Add(New SqlParameter("@Koi_Gradovi", Koi_Gradovi))
            If Koi_Regioni <> "" Then .Parameters.Add(New SqlParameter("@Koi_Regioni", Koi_Regioni))
            If Sifra_Pat <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Pat", Sifra_Pat))
            If KomercKako <> "" Then .Parameters.Add(New SqlParameter("@KomercKako", KomercKako))
            If TipKup <> "" Then .Parameters.Add(New SqlParameter("@TipKup", TipKup))
            If GrKup <> "" Then .Parameters.Add(New SqlParameter("@GrKup", GrKup))
            If sifra_oe <> "" Then .Parameters.Add(New SqlParameter("@Sifra_OE", sifra_oe))
            If koi_oe <> "" Then .Parameters.Add(New SqlParameter("@Koi_OE", koi_oe))
            If koi_kta <> "" Then .Parameters.Add(New SqlParameter("@KoiKta", koi_kta))
            If tip_dok <> "" Then .Parameters.Add(New SqlParameter("@TipDok", tip_dok))


        End With

        'sporedba-glaven report
        NazMaticna = "crNemaTakov"
        ' IzvPreglMater with the crNemaTakov layout, titled with NazTekRep, which is also used as
        ' the Excel sheet name.
        rep = New IzvPreglMater(NazMaticna,
                                NazBaza,
                                NazTekRep,
                                txtLine1,
                                txtLine2)
        rep.Text = NazTekRep
        ' OutPutNa is fixed to "G" whatever the caller wants, and Show is called unconditionally.
        rep.OutPutNa = "G"

        rep.PostTekRep(SelectCmdCRep)

        rep.Startuvaj()
        rep.Show()


    End Sub

    Public Shared Sub NarDok1Spor(ByVal EkranPrinter As String, _
                                ByVal OrgEd As String, _
                                ByVal Dok As String, _
                                ByVal Broj As String, _
                                ByVal OeNar As String, _
                                ByVal NarNar As String, _
                                ByVal BrojNar As String)

        Dim cmd As New SqlCommand
        Dim rep As IzvPreglMatic
        Dim txtLine1 As String
        Dim txtLine2 As String
        Dim dokr As BazaDokr
        Dim kop As BazaKomint
        Dim nar As BazaNaracki
        Dim knmk As BazaKObj
        Dim NazivNaIzvestaj As String
        Dim gres As Greski
        Dim PodaciRep As String

        Dim NazMaticna, NazSub As String
        NazMaticna = "crPrNaracanoIsporacano"
        PodaciRep = "sp_Nar_Dok_Sporedba"

        NazivNaIzvestaj = "NARA^ANO -  ISPORA^ANO"
        txtLine1 = ""
        txtLine2 = ""
        nar = New BazaNaracki
        dokr = New BazaDokr
        kop = New BazaKomint
        knmk = New BazaKObj

        'glava
        txtLine1 += "DOKUMENT: " & OrgEd & "-" & Dok & "/" & Broj & "  "
        ' The document's date is appended only when the document loads; dokr is also the source of
        ' the customer and object codes used below.
        If dokr.Podigni(OrgEd, Dok, Broj, "", "", PodigniOpcii.Postoecki, gres) Then
            txtLine1 = txtLine1 & "Datum:" & dokr.Datum_dok.ToString("dd.MM.yyyy")
        End If

        txtLine1 += vbCrLf & "NARA^KA:" & OeNar & "-" & NarNar & "/" & BrojNar & "  "
        If nar.Podigni(OeNar, NarNar, BrojNar, PodigniOpcii.Postoecki, gres) Then
            txtLine1 = txtLine1 & "Datum:" & nar.Datum_dok.ToString("dd.MM.yyyy")
            ' The customer label is written only when the order loads, yet the code printed comes
            ' from the document (dokr), not from the order.
            txtLine2 = txtLine2 & "Za Komintent: " & dokr.Sifra_Kup.Trim
        End If

        ' The customer lookup runs whether or not the order loaded. When the order fails to load,
        ' the name is appended without the label before it.
        If kop.Podigni(dokr.Sifra_Kup, PodigniOpcii.Postoecki, gres) Then
            txtLine2 = txtLine2 & " " & kop.ImeKup
        End If

        ' AndAlso short-circuits, so the object lookup runs only when the document carries an
        ' object code.
        If dokr.Sifra_Obj <> "" AndAlso knmk.Podigni(dokr.Sifra_Obj, PodigniOpcii.Postoecki, gres) Then
            txtLine2 = txtLine2 & vbCrLf & "Objekt: " & dokr.Sifra_Obj.Trim & " " & knmk.ImeObj
        End If

        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = PodaciRep
            ' All six identifiers are converted to integers: the order keys come first, then the
            ' document keys, and @Realiz is fixed to "S".
            .Parameters.Add(New SqlParameter("@SifrA_Oe_Nar", Konv.ObjVoInt(OeNar)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok_Nar", Konv.ObjVoInt(NarNar)))
            .Parameters.Add(New SqlParameter("@Broj_Dok_Nar", Konv.ObjVoInt(BrojNar)))
            .Parameters.Add(New SqlParameter("@SifrA_oe_Dok", Konv.ObjVoInt(OrgEd)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok_Dok", Konv.ObjVoInt(Dok)))
            .Parameters.Add(New SqlParameter("@Broj_Dok_DOk", Konv.ObjVoInt(Broj)))
            .Parameters.Add(New SqlParameter("@Realiz", "S"))
        End With

        ' This report uses IzvPreglMatic rather than IzvPreglMater, but keeps the same
        ' register-start-show order.
        rep = New IzvPreglMatic(NazMaticna, PodaciRep, NazivNaIzvestaj, txtLine1, txtLine2)
        rep.Text = NazivNaIzvestaj
        rep.OutPutNa = EkranPrinter
        rep.PostTekRep(cmd)
        rep.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            rep.Show()
        End If
    End Sub

    ''' <summary>
    ''' Packing list for one document. PrikaziNaslov defaults to "D" and is handed to the report
    ''' through PrikPoSo.
    ''' </summary>
    Public Shared Sub PecPakingListaITI(ByVal EkranPrinter As String, _
                              ByVal OrgEd As String, _
                              ByVal Dok As String, _
                              ByVal Broj As String, _
                              Optional ByVal PrikaziNaslov As String = "D")

        Dim cmd As New SqlCommand
        Dim rep As IzvPreglMatic
        Dim txtLine1 As String
        Dim txtLine2 As String
        Dim dokr As BazaDokr
        Dim kop As BazaKomint
        Dim nar As BazaNaracki
        Dim knmk As BazaKObj
        Dim NazivNaIzvestaj As String
        Dim gres As Greski
        Dim PodaciRep As String
        Dim NazMaticna As String
        NazMaticna = "crPakListaBRIVIREN"

        PodaciRep = "sp_PackingListaBRIVIREN"

        NazivNaIzvestaj = "PACKING LIST"
        txtLine1 = ""
        txtLine2 = ""
        nar = New BazaNaracki
        dokr = New BazaDokr
        kop = New BazaKomint
        knmk = New BazaKObj


        ' The customer and object lines are built only inside a successful document load; a failed
        ' load leaves txtLine1 empty.
        If dokr.Podigni(OrgEd, Dok, Broj, "", "", PodigniOpcii.Postoecki, gres) Then
            If kop.Podigni(dokr.Sifra_Kup, PodigniOpcii.Postoecki, gres) Then
                txtLine1 = txtLine1 & "TO:  " & kop.ImeKup
            End If

            If dokr.Sifra_Obj <> "" AndAlso knmk.Podigni(dokr.Sifra_Obj, PodigniOpcii.Postoecki, gres) Then
                ' The object code and name go on a second line of txtLine1, indented by one space.
                txtLine1 = txtLine1 & vbCrLf & " " & dokr.Sifra_Obj.Trim & " " & knmk.ImeObj
            End If
        End If

        txtLine2 = txtLine2 & "Nr." & OrgEd & "-" & Dok & "/" & Broj & "  " & dokr.Datum_dok.ToString("dd.MM.yyyy")

        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = PodaciRep
            ' The three document keys are converted to integers for the packing-list procedure.
            .Parameters.Add(New SqlParameter("@SifrA_oe", Konv.ObjVoInt(OrgEd)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", Konv.ObjVoInt(Dok)))
            .Parameters.Add(New SqlParameter("@Broj_Dok", Konv.ObjVoInt(Broj)))
        End With

        rep = New IzvPreglMatic(NazMaticna, PodaciRep, NazivNaIzvestaj, txtLine1, txtLine2)
        rep.Text = NazivNaIzvestaj
        rep.OutPutNa = EkranPrinter
        rep.PostTekRep(cmd)
        ' PrikPoSo is called after PostTekRep and before Startuvaj, so the title option is set
        ' before the report starts.
        rep.PrikPoSo(PrikaziNaslov)
        rep.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            rep.Show()
        End If
    End Sub

    ''' <summary>
    ''' Adds the closing text for invoices and delivery notes, but only when TekParam.DaliBeltebex
    ''' is "D". Otherwise both ByRef strings come back unchanged. When active, wTekstPosle is
    ''' rebuilt from empty, so any text the caller passed in is discarded. The current row of
    ''' TekReader must have the columns Sifra_Oe, Sifra_Dok, Broj_Dok and Toc200.
    ''' </summary>
    Private Shared Sub AdjTekstPosle(ByVal DAVIC_DogBr As String, _
                                     ByVal DAVIC_Datum_Dog As Date, _
                                     ByVal DAVIC_BrStavki As Integer, _
                                     ByVal TekReader As SqlDataReader, _
                                     ByVal KojObrazec As TipObrazec, _
                                     ByRef wTekstPosle As String, _
                                     ByRef wTekstPred As String)
        If TekParam.DaliBeltebex = "D" Then

            wTekstPosle = ""

            Dim DAVIC_IznosDanok As Decimal
            Dim DAVIC_DokDan, DAVIC_BrDan, DAVIC_InfoDan As String
            ' The reader's Sifra_Oe, Sifra_Dok and Broj_Dok are joined into an identifier tag,
            ' e.g. "3" "1" "120" gives "3-1/120", which is used in the last line.
            Dim DAVIC_OeDan As String = Konv.ObjVoStr(TekReader("Sifra_Oe"))
            DAVIC_DokDan = Konv.ObjVoStr(TekReader("Sifra_Dok"))
            DAVIC_BrDan = Konv.ObjVoStr(TekReader("Broj_Dok"))
            DAVIC_InfoDan = DAVIC_OeDan & "-" & DAVIC_DokDan & "/" & DAVIC_BrDan

            DAVIC_IznosDanok = Konv.ObjVoDec(TekReader("Toc200"))

            ' Only an invoice form whose document code is "1" gets the amount-in-words line. The
            ' amount is read from Toc200 and passed to UnvFunkcii.IznosSoBukvi.
            If KojObrazec = TipObrazec.Faktura AndAlso DAVIC_DokDan = "1" Then
                If wTekstPosle <> "" Then
                    wTekstPosle = wTekstPosle & vbCrLf
                End If

                wTekstPosle = wTekstPosle & "So zborovi: " & UnvFunkcii.IznosSoBukvi(Konv.ObjVoDec(TekReader("Toc200"))) & "."

            End If

            ' The line break is added only when the words line was written, so the item-count line
            ' never starts with an empty line.
            If wTekstPosle <> "" Then
                wTekstPosle = wTekstPosle & vbCrLf
            End If

            ' The "0" format gives a whole number with no group separators, e.g. 12 gives "12".
            ' The line always ends with a break, ready for the following text.
            wTekstPosle = wTekstPosle & "Zaklu~no so reden br." & DAVIC_BrStavki.ToString("0") & "."
            wTekstPosle = wTekstPosle & vbCrLf

            ' Any non-blank pre-text is moved into the closing block, and wTekstPred is cleared,
            ' so that text ends up only in wTekstPosle.
            If Konv.ObjVoStr(wTekstPred).Trim <> "" Then
                wTekstPosle = wTekstPosle & Konv.ObjVoStr(wTekstPred).Trim
                wTekstPred = ""
            End If

            ' The contract line is added only when a contract number is given. ToShortDateString
            ' follows the current culture, unlike the fixed dd.MM.yyyy used elsewhere in this
            ' class.
            If DAVIC_DogBr <> "" Then
                wTekstPosle = wTekstPosle & vbCrLf
                wTekstPosle = wTekstPosle & "Isporaka soglasno Dogovor br." & DAVIC_DogBr.Trim & " od " & DAVIC_Datum_Dog.ToShortDateString & " god."
            End If

            ' This uses the same invoice-and-code-"1" condition as the words line, and appends the
            ' delivery-note reference built from the identifier tag.
            If KojObrazec = TipObrazec.Faktura AndAlso DAVIC_DokDan = "1" Then
                wTekstPosle = wTekstPosle & vbCrLf
                wTekstPosle = wTekstPosle & "Stokata e ispora~ana po Ispratnica br.:" & DAVIC_InfoDan & "."
            End If

        End If

    End Sub


End Class
