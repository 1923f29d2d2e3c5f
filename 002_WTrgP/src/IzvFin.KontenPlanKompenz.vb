' Starts financial reports from shared methods that each build a stored-procedure SqlCommand on
' the shared connection cn, look up the names of the chosen filter codes through the Baza classes,
' and join them into caption text for the report header. Every method then creates an IzvPreglFin
' form, hands it the unexecuted or already-run command through PostTekRep, configures it, calls
' Startuvaj and shows the form only for output target "E" or "G". Empty string or zero filters are
' sent to the procedure as SQL NULL rather than as values. PecKomp differs from the others: it
' runs its procedure itself first to read output parameters, then passes the same command on to
' the report.
#Region "Imports"

Imports System.Data.SqlClient
Imports System.Data.SqlDbType
Imports WTrgP.Baza
Imports WTrgP.Konv
Imports WTrgP.Greski
Imports WTrgP.Dijalozi
Imports WTrgP.DššMes
Imports WTrgP.Sys
Imports WTrgP.Suban
Imports WTrgP.DMtrPod
#End Region 'Imports

Partial Public Class IzvFin
#Region "Conti"
    ''' <summary>
    ''' Opens the chart-of-accounts report filtered by class, synthetic account, analytical group
    ''' and analytical account ranges. Each range is an Od/Do pair of codes, and an empty string
    ''' leaves that bound open. The caption is built in the order class, synthetic, group,
    ''' analytical. An Od part ends without a line break when its Do part is also given, so a range
    ''' prints on one line, e.g. KlasOd "1" and KlasDo "3" give "1 &lt;name&gt; do 3 &lt;name&gt;"
    ''' followed by CrLf.
    ''' </summary>
    Public Shared Sub KontenPlan(ByVal EkranPrinter As String, ByVal KlasOd As String, ByVal KlasDo As String, ByVal SintOd As String, ByVal SintDo As String, ByVal GrAnal As String, ByVal KtoOd As String, ByVal KtoDo As String)
        Dim cmd As New SqlClient.SqlCommand
        Dim ThisRep As IzvPreglFin
        Dim Funkcija, NazivRep, ParamStr, reportName, SP As String

        Dim Gr As Greski

        reportName = "crKontenPlan"
        SP = "sp_KontenPlan"
        NazivRep = "KONTEN PLAN"

        ' A code adds caption text only when Podigni finds it as an existing record
        ' (PodigniOpcii.Postoecki). A code that is not found adds nothing to the caption but is
        ' still sent to the procedure below.
        If KlasOd <> "" Then
            Dim ThisKlas As New BazaKlas
            If ThisKlas.Podigni(KlasOd, PodigniOpcii.Postoecki, Gr) Then
                If KlasDo <> "" Then
                    ParamStr = KlasOd & " " & ThisKlas.ImeKlas
                Else
                    ParamStr = KlasOd & " " & ThisKlas.ImeKlas & vbCrLf
                End If
            End If
        End If

        ' When only KlasDo is given, the caption line starts directly with " do ", with no lower
        ' bound in front of it.
        If KlasDo <> "" Then
            Dim ThisKlas As New BazaKlas
            If ThisKlas.Podigni(KlasDo, PodigniOpcii.Postoecki, Gr) Then
                ParamStr = ParamStr & " do " & KlasDo & " " & ThisKlas.ImeKlas & vbCrLf
            End If
        End If

        If SintOd <> "" Then
            Dim ThisSint As New BazaSint
            If ThisSint.Podigni(SintOd, PodigniOpcii.Postoecki, Gr) Then
                If SintDo <> "" Then
                    ParamStr = ParamStr & SintOd & " " & ThisSint.ImeSint

                Else
                    ParamStr = ParamStr & SintOd & " " & ThisSint.ImeSint & vbCrLf

                End If
            End If
        End If

        If SintDo <> "" Then
            Dim ThisSint As New BazaSint
            If ThisSint.Podigni(SintDo, PodigniOpcii.Postoecki, Gr) Then
                ParamStr = ParamStr & " do " & SintDo & " " & ThisSint.ImeSint & vbCrLf

            End If
        End If

        ' The group is a single code, not a range, so its caption part always ends the line.
        If GrAnal <> "" Then
            Dim ThisGrAnal As New BazaGrAnal
            If ThisGrAnal.Podigni(GrAnal, PodigniOpcii.Postoecki, Gr) Then
                ParamStr = ParamStr & GrAnal & " " & ThisGrAnal.ImeGrAn & vbCrLf
            End If
        End If

        If KtoOd <> "" Then
            Dim ThisAnal As New BazaAnal
            If ThisAnal.Podigni(KtoOd, PodigniOpcii.Postoecki, Gr) Then
                If KtoDo <> "" Then
                    ParamStr = ParamStr & KtoOd & " " & ThisAnal.ImeAnal

                Else
                    ParamStr = ParamStr & KtoOd & " " & ThisAnal.ImeAnal & vbCrLf

                End If
            End If
        End If

        If KtoDo <> "" Then
            Dim ThisAnal As New BazaAnal
            If ThisAnal.Podigni(KtoDo, PodigniOpcii.Postoecki, Gr) Then
                ParamStr = ParamStr & " do " & KtoDo & " " & ThisAnal.ImeAnal & vbCrLf
            End If
        End If


        ' The command is only prepared here and is not executed. With CommandType.StoredProcedure,
        ' SqlClient binds parameters by name, so the order in which they are added does not have
        ' to follow the caption order.
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = SP

            ' An empty filter is sent as DBNull.Value instead of an empty string, so the procedure
            ' receives a NULL bound for it.
            If KlasOd = "" Then
                .Parameters.Add(New SqlParameter("@Kto_Klas_Od", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Kto_Klas_Od", KlasOd))
            End If
            If KlasDo = "" Then
                .Parameters.Add(New SqlParameter("@Kto_Klas_Do", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Kto_Klas_Do", KlasDo))
            End If

            If SintOd = "" Then
                .Parameters.Add(New SqlParameter("@Kto_Sint_Od", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Kto_Sint_Od", SintOd))
            End If
            If SintDo = "" Then
                .Parameters.Add(New SqlParameter("@Kto_Sint_Do", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Kto_Sint_Do", SintDo))
            End If

            If KtoOd = "" Then
                .Parameters.Add(New SqlParameter("@Kto_Anal_Od", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Kto_Anal_Od", KtoOd))
            End If
            If KtoDo = "" Then
                .Parameters.Add(New SqlParameter("@Kto_Anal_Do", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Kto_Anal_Do", KtoDo))
            End If

            If GrAnal = "" Then
                .Parameters.Add(New SqlParameter("@Kto_GrAn", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Kto_GrAn", GrAnal))
            End If
        End With
        ' The form takes the report file name, the procedure name, the title and the caption built
        ' above, and the title is reused as the window text.
        ThisRep = New IzvPreglFin(reportName, SP, NazivRep, ParamStr, Funkcija)
        ThisRep.Text = NazivRep
        ThisRep.OutPutNa = EkranPrinter

        ' The form gets the command through PostTekRep before Startuvaj is called, and every
        ' method in this class keeps that order.
        ThisRep.PostTekRep(cmd)
        ThisRep.Startuvaj()
        ' Only output targets "E" and "G" call Show; any other value skips it.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            ThisRep.Show()
        End If


    End Sub

#End Region
#Region "Komp-Analitika Kompenz"
    ''' <summary>
    ''' Opens the compensation analytics report for a range of compensation numbers, a date range
    ''' and one optional customer code. PrikPatn is a DaNe flag and is turned into a "D"/"N" string
    ''' before use.
    ''' </summary>
    Public Shared Sub AnalKompenz(ByVal EkranPrinter As String, ByVal BrOd As Int32, ByVal BrDo As Int32, ByVal DatOd As String, ByVal DatDo As String, ByVal SifKup As String, ByVal PrikPatn As DaNe)
        Dim cmd As New SqlClient.SqlCommand
        Dim ThisRep As IzvPreglFin
        Dim Funkcija, NazivRep, ParamStr, reportName, SP As String
        Dim Gr As Greski
        reportName = "crAnalKompenz"
        SP = "sp_AnalKompenz"
        NazivRep = "ANALITIKA NA KOMPENZACII"
        ' Gp is "D" when PrikPatn is DaNe.Da and "N" otherwise. The same value goes to the
        ' @PrikPatnik parameter, to GrpBy and to Startuvaj, so the query and the report grouping
        ' stay in step.
        Dim Gp As String = Konv.ObjVoStr(IIf(PrikPatn = DaNe.Da, "D", "N"))
        ' The date caption appears only when both dates are given and they differ. A single-day
        ' range adds no caption line, yet both dates are still sent as parameters. The caption
        ' parses the dates with Convert.ToDateTime, while the parameters use ObjVoDate, so the
        ' input string has to suit both.
        If DatOd <> "" And DatDo <> "" And DatOd <> DatDo Then
            ParamStr = ParamStr & "od " & Convert.ToString(Microsoft.VisualBasic.Format(Convert.ToDateTime(DatOd), "dd/MM/yyyy")) & " do " & Convert.ToString(Microsoft.VisualBasic.Format(Convert.ToDateTime(DatDo), "dd/MM/yyyy")) & vbCrLf
        End If
        ' The number caption needs both bounds to be non-zero. For example, BrOd 5 with BrDo 0
        ' adds no caption, but @Broj_Od is still sent as 5.
        If BrOd <> 0 And BrDo <> 0 Then
            ParamStr = ParamStr & "od " & Convert.ToString(BrOd) & " do " & Convert.ToString(BrDo) & vbCrLf
        End If
        If SifKup <> "" Then
            Dim ThisKupMest As New BazaKomint
            If ThisKupMest.Podigni(SifKup, PodigniOpcii.Postoecki, Gr) Then
                ParamStr = ParamStr & SifKup & " " & ThisKupMest.ImeKup & vbCrLf
            End If
        End If

        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = SP

            ' Zero means no bound and is sent as NULL, so compensation number 0 cannot be used as
            ' a filter value.
            If BrOd = 0 Then
                .Parameters.Add(New SqlParameter("@Broj_Od", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Broj_Od", BrOd))
            End If
            If BrDo = 0 Then
                .Parameters.Add(New SqlParameter("@Broj_Do", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Broj_Do", BrDo))
            End If
            If DatOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Od", ObjVoDate(DatOd)))
            End If

            If DatDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Do", ObjVoDate(DatDo)))
            End If

            If SifKup = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Kup", SifKup))
            End If


            ' @PrikPatnik is always sent as "D" or "N"; it never becomes NULL.
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@PrikPatnik", Gp))


        End With
        ThisRep = New IzvPreglFin(reportName, SP, NazivRep, ParamStr, Funkcija)
        ThisRep.Text = NazivRep
        ThisRep.OutPutNa = EkranPrinter
        ThisRep.PostTekRep(cmd)
        ' GrpBy is applied before Startuvaj, and both receive the same Gp.
        ThisRep.GrpBy(Gp)
        ThisRep.Startuvaj(Gp)
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            ThisRep.Show()
        End If

    End Sub
    ''' <summary>
    ''' Prints one compensation document in KolkuPrimeroci copies. It picks the report file from
    ''' settings and reads document header data through NajdiPodZaDok. It then runs
    ''' sp_PodigniKompenz directly to read the partner data from output parameters and passes the
    ''' resulting text blocks to the report form.
    ''' </summary>
    Public Shared Sub PecKomp(ByVal EkranPrinter As String, ByVal BrKomp As Int32, ByVal BrProt As String, ByVal KolkuPrimeroci As Int32)
        ' A copy count below 1 returns at once, so no query runs and no form is created.
        If KolkuPrimeroci < 1 Then Exit Sub
        Dim tabela, KopijaTekst As String
        Dim cmd As New SqlClient.SqlCommand
        Dim KupCode, ProdCode, NaslovPole, ProdCtext, SelProcedura, crReportName As String
        Dim Opis, Danocen As String
        Dim ThisRep As IzvPreglFin
        Dim PogTekst As String
        crReportName = "crPecKomp"
        SelProcedura = "sp_PodigniKompenz"
        ' The title is the upper-cased resource text for "rt-kompenz" followed by the number, e.g.
        ' BrKomp 17 gives "<TEXT> 17". It is used as both the report title and the window text.
        tabela = Microsoft.VisualBasic.UCase(resOpisi.GetStrRob("rt-kompenz")) & " " & CStr(BrKomp)
        ' The KompKomintLevo check runs second, so when both settings apply, crPecKompL replaces
        ' crPecKomp_Garmero.
        If TekParam.ZemiStr("CijaFakt") = "Garmero" Then
            crReportName = "crPecKomp_Garmero"
        End If
        If TekParam.ZemiStr("KompKomintLevo") = "D" Then
            crReportName = "crPecKompL"
        End If
        Dim VidDok As String = "KO"
        Dim Akt As Integer = 0, DelLin As Integer = 0


        Dim Brojo, DokBroj, DokGodi, DokIzdDat, KupZiro2, KupBanka2, KupDDVBroj2, KupTele2, KupPosta2, KupDDVBroj, KupPosta, ProdPosta, ProdBanka, ProdZiro, ProdTele As String
        Dim Doddd1 As String = ""
        ProdPosta = ""
        ProdBanka = ""
        ProdZiro = ""
        ProdTele = ""
        ' The header values used below, such as Brojo, DokBroj and KupDDVBroj2, are the variables
        ' passed to this call for document kind "KO", with Akt and DelLin both 0.
        NajdiPodZaDok(VidDok, Akt, DelLin, Brojo, DokBroj, DokGodi, DokIzdDat, KupZiro2, KupBanka2, KupDDVBroj2, KupTele2, KupPosta2, Doddd1, KupDDVBroj, KupPosta, ProdPosta, ProdBanka, ProdZiro, ProdTele)
        ' KupCode is taken before the block below can overwrite KupDDVBroj2, so it keeps the value
        ' from NajdiPodZaDok even when Brojo is not "KO".
        KupCode = KupDDVBroj2
        ' When Brojo is not "KO", the phone, giro account, bank, DDV number and postal values are
        ' replaced with the ones from Zemi.
        If Brojo <> "KO" Then
            KupTele2 = Zemi.Telefon
            KupZiro2 = Zemi.Ziro
            KupBanka2 = Zemi.Banka
            KupDDVBroj2 = Zemi.DDVBroj
            KupPosta2 = Zemi.Posta
        End If
        Opis = ""
        ProdCode = ""
        NaslovPole = ""
        ProdCtext = ""
        Danocen = ""
        ' KopijaTekst holds the postal line above the phone number. PogTekst holds the giro
        ' account, two spaces and the bank, with the DDV number on the next line. The constructor
        ' receives them in the slots the other methods fill with caption and query text.
        KopijaTekst = KupPosta2 & vbCrLf & KupTele2
        PogTekst = KupZiro2 & "  " & KupBanka2 & vbCrLf & KupDDVBroj2


        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = SelProcedura

            ' Compensation number 0 is sent as NULL, like the range bounds in AnalKompenz.
            If BrKomp = 0 Then
                .Parameters.Add(New SqlParameter("@Broj_Komp", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Broj_Komp", BrKomp))
            End If


            ' Every value the method reads back is declared as an output parameter. String outputs
            ' get a Size of 50, or 10 for the account codes, because SqlClient needs a size for
            ' variable-length output and cuts longer values to that size.
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Komp", SqlDbType.SmallDateTime))
            .Parameters("@Datum_Komp").Direction = ParameterDirection.Output

            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Opis", SqlDbType.VarChar))
            .Parameters("@Opis").Size = 50
            .Parameters("@Opis").Direction = ParameterDirection.Output

            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Kup", SqlDbType.VarChar))
            .Parameters("@Sifra_Kup").Size = 50
            .Parameters("@Sifra_Kup").Direction = ParameterDirection.Output

            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@ImeKup", SqlDbType.VarChar))
            .Parameters("@ImeKup").Size = 50
            .Parameters("@ImeKup").Direction = ParameterDirection.Output


            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Adresa", SqlDbType.VarChar))
            .Parameters("@Adresa").Size = 50
            .Parameters("@Adresa").Direction = ParameterDirection.Output

            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Mesto", SqlDbType.VarChar))
            .Parameters("@Mesto").Size = 50
            .Parameters("@Mesto").Direction = ParameterDirection.Output

            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Posta", SqlDbType.VarChar))
            .Parameters("@Posta").Size = 50
            .Parameters("@Posta").Direction = ParameterDirection.Output

            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Ziro", SqlDbType.VarChar))
            .Parameters("@Ziro").Size = 50
            .Parameters("@Ziro").Direction = ParameterDirection.Output

            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Banka", SqlDbType.VarChar))
            .Parameters("@Banka").Size = 50
            .Parameters("@Banka").Direction = ParameterDirection.Output


            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Danocen", SqlDbType.VarChar))
            .Parameters("@Danocen").Size = 50
            .Parameters("@Danocen").Direction = ParameterDirection.Output

            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Telefon", SqlDbType.VarChar))
            .Parameters("@Telefon").Size = 50
            .Parameters("@Telefon").Direction = ParameterDirection.Output

            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Do", SqlDbType.SmallDateTime))
            .Parameters("@Datum_Do").Direction = ParameterDirection.Output

            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@KtoKup", SqlDbType.VarChar))
            .Parameters("@KtoKup").Size = 10
            .Parameters("@KtoKup").Direction = ParameterDirection.Output

            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@KtoDob", SqlDbType.VarChar))
            .Parameters("@KtoDob").Size = 10
            .Parameters("@KtoDob").Direction = ParameterDirection.Output


            ' Unlike the other methods, this one executes the command itself so the output values
            ' exist before the report is built. The same command object is then handed to
            ' PostTekRep.
            .ExecuteNonQuery()

            Opis = Convert.ToString(.Parameters("@Opis").Value)
            ' The local Danocen holds the compensation date as dd/MM/yyyy, or stays empty when the
            ' date is NULL. The @Danocen output value goes into the third line of ProdCtext
            ' instead.
            If (.Parameters("@Datum_Komp").Value Is DBNull.Value) = False Then
                Danocen = Microsoft.VisualBasic.Format(.Parameters("@Datum_Komp").Value, "dd/MM/yyyy")
            Else
                Danocen = ""
            End If
            ' ProdCode is the partner code, two spaces and the partner name.
            ProdCode = Konv.ObjVoStr(.Parameters("@Sifra_Kup").Value) & "  " & Konv.ObjVoStr(.Parameters("@ImeKup").Value)
            ' NaslovPole has three lines: the address, then the postal code and place separated by
            ' two spaces, then the phone number.
            NaslovPole = Konv.ObjVoStr(.Parameters("@Adresa").Value) & vbCrLf & Konv.ObjVoStr(.Parameters("@Posta").Value) & "  " & Konv.ObjVoStr(.Parameters("@Mesto").Value) & vbCrLf & Konv.ObjVoStr(.Parameters("@Telefon").Value)
            ' ProdCtext lists the giro account, the bank and the @Danocen value, one per line.
            ProdCtext = Konv.ObjVoStr(.Parameters("@Ziro").Value) & vbCrLf & Konv.ObjVoStr(.Parameters("@Banka").Value) & vbCrLf & Konv.ObjVoStr(.Parameters("@Danocen").Value)

        End With
        ThisRep = New IzvPreglFin(crReportName, SelProcedura, tabela, KopijaTekst, PogTekst)

        ' The copy count is set on the form before PostTekRep and Startuvaj run.
        ThisRep.KolkuKopii = KolkuPrimeroci
        ThisRep.Text = tabela
        ThisRep.OutPutNa = EkranPrinter
        ThisRep.PostTekRep(cmd)

        ' Both text setters run before Startuvaj. The partner data from the procedure and the
        ' header data from NajdiPodZaDok are passed separately.
        ThisRep.PecKomp(Opis, ProdCode, NaslovPole, ProdCtext, Danocen, KupCode, BrProt)
        ThisRep.PecKompTekstovi(DokBroj, DokGodi, DokIzdDat, KupDDVBroj, KupPosta, Brojo)
        ThisRep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then

            ThisRep.Show()

        End If
    End Sub
#End Region
#Region "Plakanja za Konsignacija"

    ''' <summary>
    ''' Opens the consignment payment report as of one date, filtered by a customer code range, an
    ''' account list, a group of organizational units and another code, KDrugo1. DobOdKatart and
    ''' Cena each pick one of two modes, and each mode is shown in the caption and sent as a "D"/"N"
    ''' parameter. ParamStr carries the date and the modes, and QueryStr carries the customer,
    ''' account and KDrugo1 filters.
    ''' </summary>
    Public Shared Sub IzvPlakKomp(ByVal EkranPrinter As String, ByVal Datum As String, ByVal SifKupOd As String, ByVal SifKupDo As String, ByVal KDrugo1 As String, ByVal KoiKta As String, ByVal GOrgEd As String, ByVal DobOdKatart As Boolean, ByVal Cena As KojaCena)
        Dim ParamVal As Boolean = True
        Dim QueryStr As String
        Dim cmd As New SqlClient.SqlCommand
        Dim ThisRep As IzvPreglFin
        Dim ParamStr As String
        Dim ThisKomint As BazaKomint
        Dim NazivRep As String
        Dim Gr As Greski
        Dim reportName, SP As String
        reportName = "crIzvPlakKompenz"
        SP = "sp_IzvPlakanjeKonsignacija"
        NazivRep = "IZVE[TAJ ZA PLA]AWE NA KONSIGNACIJA"
        QueryStr = ""
        ParamStr = ""
        ' ProsecnaNabavna is "N" for KojaCena.NNabCena and "D" for any other price choice, and the
        ' caption line at the Cena check follows the same split.
        Dim ProsecnaNabavna As String = Konv.ObjVoStr(IIf(Cena = KojaCena.NNabCena, "N", "D"))

        ' Datum is parsed here with no empty check, so an empty or unparsable string throws before
        ' any command is built.
        ParamStr = Convert.ToString(Microsoft.VisualBasic.Format(Convert.ToDateTime(Datum), "dd/MM/yyyy"))

        If GOrgEd <> "" Then
            Dim ThisGrOrg As New BazaGrOrg
            If ThisGrOrg.Podigni(GOrgEd, PodigniOpcii.Postoecki, Gr) Then
                ParamStr = ParamStr & vbCrLf & "Grupa na org. ed.: " & GOrgEd & " " & ThisGrOrg.ImeGrOrg
            End If
        End If

        ' ParamVal is True, so this test is simply DobOdKatart. The same test later picks "D" or
        ' "N" for @DobOdKatart.
        If DobOdKatart = ParamVal Then
            ParamStr = ParamStr & vbCrLf & "Dobavuva~ od artikal"
        Else
            ParamStr = ParamStr & vbCrLf & "Dobavuva~ od dokument"
        End If

        If Cena = KojaCena.NNabCena Then
            ParamStr = ParamStr & vbCrLf & "Posledna nabavna cena"
        Else
            ParamStr = ParamStr & vbCrLf & "Prose~na nabavna cena"
        End If
        ' One BazaKomint instance serves both lookups, and ImeKup is read right after each
        ' Podigni, so each caption part takes the name from its own lookup.
        ThisKomint = New BazaKomint

        If SifKupOd <> "" Then
            If ThisKomint.Podigni(SifKupOd, PodigniOpcii.Postoecki, Gr) Then
                QueryStr = SifKupOd & " " & ThisKomint.ImeKup & vbCrLf
            End If
        End If
        If SifKupDo <> "" Then
            If ThisKomint.Podigni(SifKupDo, PodigniOpcii.Postoecki, Gr) Then
                QueryStr = QueryStr & "do " & SifKupDo & " " & ThisKomint.ImeKup & vbCrLf
            End If
        End If


        ' The account list is copied as given into both the caption and @KoiKta, with no lookup.
        If KoiKta <> "" Then
            QueryStr = QueryStr & vbCrLf & "Konta: " & KoiKta
        End If
        If KDrugo1 <> "" Then
            Dim ThisKDrugo1 As New BazaKDrugo1
            If ThisKDrugo1.Podigni(KDrugo1, PodigniOpcii.Postoecki, Gr) Then
                QueryStr = QueryStr & vbCrLf & KDrugo1 & " " & ThisKDrugo1.Ime & vbCrLf
            End If
        End If


        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = SP
            If SifKupOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Kup_Od", SifKupOd))
            End If
            If SifKupDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Kup_Do", SifKupDo))
            End If
            ' @Datum has no NULL branch and is always sent as a date.
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum", ObjVoDate(Datum)))
            If KoiKta = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@KoiKta", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@KoiKta", KoiKta))
            End If
            If GOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@GrOrgZal", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@GrOrgZal", GOrgEd))
            End If
            If DobOdKatart = ParamVal Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@DobOdKatart", "D"))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@DobOdKatart", "N"))
            End If
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@ProsNabCena", ProsecnaNabavna))
        End With
        ' Both texts are trimmed because QueryStr can start with vbCrLf, for example when only
        ' KoiKta is given. String.Trim removes leading and trailing CR/LF together with spaces.
        ThisRep = New IzvPreglFin(reportName, SP, NazivRep, ParamStr.Trim, QueryStr.Trim)
        ThisRep.Text = NazivRep
        ThisRep.OutPutNa = EkranPrinter
        ThisRep.PostTekRep(cmd)
        ThisRep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            ThisRep.Show()
        End If
    End Sub

#End Region

End Class
