' Launches plan, order and work reports: each Shared Sub turns the caller's filter values into a
' stored-procedure call and a report form that runs it. A Sub first checks any required inputs,
' showing a Msg.Por message and returning early when one is missing. It then builds one or two
' header texts from the filters, adding a code's name only when its Baza lookup with
' PodigniOpcii.Postoecki succeeds. Next it fills a SqlCommand on the shared cn connection, turning
' empty optional filters into DBNull.Value. The command then goes to a new IzvPreglPlan form
' (IzvPreglMater in the last two Subs) through PostTekRep, followed by any report-specific setup
' call and Startuvaj.
Imports System.Data.SqlClient

''' <summary>
''' Has no fields and only Shared Subs, so calls do not depend on one another. The only state the
''' Subs share is the cn connection and the TekOpc and TekParam settings they read.
''' </summary>
Public Class IzvPlan

    ''' <summary>
    ''' Monthly plan report for one plan, or with PregledNaPlanovi = Da a listing of entered plans.
    ''' Runs sp_Plan filtered by org unit, article, year, month and plan name.
    ''' </summary>
    Public Shared Sub PreglPlanPoMes(ByVal EkranPrinter As String, ByVal God As Integer, ByVal Mes As String, _
        ByVal OrgEd As String, ByVal Art As String, ByVal Podr As PodreduvanjeKomerc, ByVal ImePlan As String, _
        ByVal PregledNaPlanovi As DaNe, ByVal Prikazi As PrikaziSto)

        Dim Cmd As New System.Data.SqlClient.SqlCommand
        Dim F As IzvPreglPlan
        Dim Art1, Naslov, Crep1, Podred, Orient As String
        Dim E As BazaArtikl
        Dim m As String
        Dim G As Greski
        Dim SP, RepName As String

        RepName = "crPreglPlanPoMes"
        SP = "sp_Plan"
        Naslov = "PREGLED NA PLAN PO MESECI"
        Crep1 = "" : Art1 = "" : Podred = "S" : Orient = "L" : m = "K"
        If Prikazi = PrikaziSto.SSU Then m = "S"

        ' A single-plan review needs both a plan name and an org unit. The listing mode needs
        ' neither; it switches to the crPreglPlanovi layout, its own title and portrait
        ' orientation.
        If PregledNaPlanovi = DaNe.Ne Then
            ' In a single-line If, every colon-separated statement belongs to the Then part, so
            ' Exit Sub runs only when the field is empty. In that case no command or form is
            ' created.
            If ImePlan = "" Then Msg.Por("VnImePlan") : Exit Sub
            If OrgEd = "" Then Msg.Por("VnOrgEd") : Exit Sub
        Else
            RepName = "crPreglPlanovi"
            Naslov = "PREGLED NA VNESENI PLANOVI"
            Orient = "P"
        End If
        ' PoIme maps to "A" and PoVrednost to "P"; any other order keeps the default "S". The same
        ' letter goes to @Podred and to F.PlanRealiz.
        If Podr = PodreduvanjeKomerc.PoIme Then Podred = "A" Else If Podr = PodreduvanjeKomerc.PoVrednost Then Podred = "P"

        ' The header begins with month and year joined by a slash, then the org-unit line. Both
        ' lines are written even when Mes or OrgEd is empty, so listing mode can print a bare "/"
        ' before the year.
        Crep1 = ObjVoStr(Mes) + "/" + ObjVoStr(God) + vbCrLf
        Crep1 = Crep1 + "Org. ed.: " + OrgEd + vbCrLf

        ' Podigni runs even when Art is empty. The "Artikl:" line is added only when it returns
        ' True, so an empty or unknown code just leaves that line out.
        E = New BazaArtikl
        If E.Podigni(Art, PodigniOpcii.Postoecki, G) Then Crep1 = Crep1 + "Artikl: " + Art + " " + E.ImeArt + vbCrLf

        If ImePlan <> "" Then Crep1 = Crep1 + "Ime na plan: " + ImePlan
        ' The second header text names the unit shown. It follows the same Prikazi switch that set
        ' m.
        If Prikazi = PrikaziSto.SSU Then Art1 = "SSU edinici" Else Art1 = "Koli~ina"

        ' Every optional filter is sent as DBNull.Value when empty, so the procedure receives SQL
        ' NULL rather than an empty string.
        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = System.Data.CommandType.StoredProcedure
            .CommandText = SP
            If OrgEd = "" Then .Parameters.Add(New SqlParameter("@KoiOe", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@KoiOE", OrgEd))
            If Art = "" Then .Parameters.Add(New SqlParameter("@Sifra_Art", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Art", Art))
            .Parameters.Add(New SqlParameter("@Godina", God))
            ' Mes is trimmed only for the test. A month made only of spaces becomes NULL, while a
            ' non-empty month is sent untrimmed.
            If Mes.Trim = "" Then .Parameters.Add(New SqlParameter("@Mesec", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Mesec", Mes))
            .Parameters.Add(New SqlParameter("@Podred", Podred))
            If ImePlan = "" Then .Parameters.Add(New SqlParameter("@ImePlan", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@ImePlan", ImePlan))
        End With
        ' The form gets report name, procedure, title and both header texts. Properties and the
        ' command are set before the report-specific calls, and Startuvaj comes last, which is the
        ' order every Sub in this class keeps.
        F = New IzvPreglPlan(RepName, SP, Naslov, Crep1, Art1)
        F.Text = Naslov
        F.OutPutNa = EkranPrinter
        F.Orientacija = Orient
        F.PostTekRep(Cmd)
        F.PlanRealiz(Podred)
        F.Prikazi(m)
        F.Startuvaj()

        ' The form is shown only for output code "E" or "G"; any other EkranPrinter value leaves
        ' it unshown after Startuvaj.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then F.Show()
    End Sub

    ''' <summary>
    ''' Sales against plan over periods. Three flags switch the same inputs to a weekly,
    ''' per-customer-type or top-10 variant, each with its own procedure, layout and parameter set.
    ''' </summary>
    Public Shared Sub PlanMesProd(ByVal EkranPrinter As String, ByVal DatOd As String, ByVal DatDo As String, _
        ByVal KoiOE As String, ByVal Podg As String, ByVal Gr As String, ByVal Komint As String, _
        ByVal Brand As String, ByVal RazbSost As DaNe, ByVal ArtOd As String, ByVal ArtDo As String, _
        ByVal Period As String, ByVal BrPeriodi As String, ByVal Nedelen As DaNe, ByVal ImePlan As String, _
        ByVal Podred As PodreduvanjeKomerc, ByVal PoTipKup As DaNe, ByVal TipKup As String, ByVal PoTop10 As DaNe, _
        ByVal POrgEd As String, ByVal PrikSto As PrikaziSto)

        Dim Cmd As New System.Data.SqlClient.SqlCommand
        Dim F As IzvPreglPlan
        Dim Crep1, Crep7, Orient, RMat, m, Podred1, SP, RepName, Naslov As String
        Dim E As BazaArtikl
        Dim G As Greski
        Dim Grp As BazaGrupi, Pod As BazaPodgrupi, Brd As BazaBrand, Ko As BazaKomint

        RepName = "crPlanPoMes"
        SP = "sp_PlanPoMes"
        Naslov = "MESE^NA PRODA@BA PO PERIODI"
        ' Defaults: m "D" (sent as @RazbijSostav), Podred1 "P" and RMat "K" (sent as @Prikazi).
        Crep1 = "" : Crep7 = "" : Orient = "L" : m = "D" : Podred1 = "P" : RMat = "K"

        ' The Else belongs to the inner If. If ImePlan is empty, the VnImePlan message is shown
        ' and the Sub returns; otherwise POrgEd was the empty one and VnOrgEdPlan is shown
        ' instead.
        If ImePlan = "" Or POrgEd = "" Then If ImePlan = "" Then Msg.Por("VnImePlan") : Exit Sub Else Msg.Por("VnOrgEdPlan") : Exit Sub
        If Nedelen = DaNe.Da Then SP = "sp_PlanVoPeriod" : RepName = "crProdNed" : Naslov = "NEDELNA PRODA@BA" : Orient = "P"
        If PoTipKup = DaNe.Da Then SP = "sp_ProdPoTipKup" : RepName = "crProdPoTipKup" : Naslov = "NEDELNA PRODA@BA PO KANALI" : Orient = "L"
        If PoTop10 = DaNe.Da Then SP = "sp_ProdTop10" : RepName = "crProdTop10" : Naslov = "NEDELNA PRODA@BA Na TOP 10 KOMINTENTI" : Orient = "L"

        ' The default here is "P", unlike the "S" default in PreglPlanPoMes. PoIme gives "A" and
        ' PoSifra gives "S".
        If Podred = PodreduvanjeKomerc.PoIme Then Podred1 = "A" Else If Podred = PodreduvanjeKomerc.PoSifra Then Podred1 = "S"
        If RazbSost = DaNe.Ne Then m = "N"
        If PrikSto = PrikaziSto.SSU Then RMat = "B"

        If KoiOE <> "" Then Crep1 = "Org. ed.: " & KoiOE & vbCrLf

        ' Left keeps the first ten characters of each date string for the header. The parameters
        ' below still convert the full strings.
        Crep1 = Crep1 + "od  " + Left(DatOd, 10) + " do " + Left(DatDo, 10) + vbCrLf
        ' Both colon-chained statements are in the Then part, so the group lookup happens only for
        ' a non-empty code. A failed lookup adds nothing.
        If Gr <> "" Then Grp = New BazaGrupi : If Grp.Podigni(Gr, PodigniOpcii.Postoecki, G) Then Crep1 = Crep1 + Gr + " " + Grp.ImeGrupa + vbCrLf
        E = New BazaArtikl
        ' Because of ElseIf, only one end of the article range reaches the header. ArtDo is looked
        ' up only when ArtOd is empty.
        If ArtOd <> "" Then
            If E.Podigni(ArtOd, PodigniOpcii.Postoecki, G) Then Crep1 = Crep1 + "od " + ArtOd + " " + E.ImeArt
        ElseIf ArtDo <> "" Then
            If E.Podigni(ArtDo, PodigniOpcii.Postoecki, G) Then Crep1 = Crep1 + " do " + ArtDo + " " + E.ImeArt
        End If
        ' Crep7, the second header text, collects subgroup, brand, customer and plan-name lines.
        ' It is still empty here, so the plain assignment loses nothing.
        If Podg <> "" Then Pod = New BazaPodgrupi : If Pod.Podigni(Podg, PodigniOpcii.Postoecki, G) Then Crep7 = Podg & " " & Pod.ImePodGr & vbCrLf
        If Brand <> "" Then Brd = New BazaBrand : If Brd.Podigni(Brand, PodigniOpcii.Postoecki, G) Then Crep7 = Crep7 + Brand + " " + Brd.ImeBrend + vbCrLf
        If Komint <> "" Then Ko = New BazaKomint : If Ko.Podigni(Komint, PodigniOpcii.Postoecki, G) Then Crep7 = Crep7 + Komint + " " + Ko.ImeKup + vbCrLf
        If ImePlan <> "" Then Crep7 = Crep7 + "Ime na plan: " + ImePlan + vbCrLf
        ' The unit label is added only for the plain monthly variant. It is "SSU" when the trimmed
        ' firm name is "SOLROZO" and "Brend koli~ina" for any other firm.
        If Nedelen = DaNe.Ne And PoTipKup = DaNe.Ne And PoTop10 = DaNe.Ne Then If TekParam.KojaFirma.Trim = "SOLROZO" Then Crep7 = Crep7 + "SSU" Else Crep7 = Crep7 + "Brend koli~ina"

        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = System.Data.CommandType.StoredProcedure
            .CommandText = SP

            ' Convert.ToDateTime throws on an empty or unparsable string. Both dates are therefore
            ' required here, and nothing checks them before this point.
            .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))

            ' Period and period count are sent only to the plain and weekly variants. ObjVoInt
            ' turns the text into integers.
            If PoTipKup = DaNe.Ne And PoTop10 = DaNe.Ne Then
                .Parameters.Add(New SqlParameter("@Period", ObjVoInt(Period)))
                .Parameters.Add(New SqlParameter("@BrPeriodi", ObjVoInt(BrPeriodi)))
            End If
            If KoiOE = "" Then .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
            .Parameters.Add(New SqlParameter("@Sifra_OEPlan", ObjVoInt(POrgEd)))
            If ArtOd = "" Then .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtOd))
            If ArtDo = "" Then .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtDo))
            If Gr = "" Then .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Gr", Gr))
            If Podg = "" Then .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Podg", Podg))
            If Brand = "" Then .Parameters.Add(New SqlParameter("@Sifra_Brand", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Brand", Brand))
            If Komint = "" Then .Parameters.Add(New SqlParameter("@Komint", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Komint", Komint))
            ' @RazbijSostav is added whenever Nedelen = Ne, and for weekly runs only with PoTop10.
            ' A weekly run without PoTop10 omits it. The two conditions exclude each other, so it
            ' is never added twice.
            If Nedelen = DaNe.Ne Then .Parameters.Add(New SqlParameter("@RazbijSostav", m))
            If PoTop10 = DaNe.Da And Nedelen = DaNe.Da Then .Parameters.Add(New SqlParameter("@RazbijSostav", m))
            ' The customer-type filter exists only in the PoTipKup variant. There an empty TipKup
            ' becomes NULL.
            If PoTipKup = DaNe.Da Then If TipKup = "" Then .Parameters.Add(New SqlParameter("@TipKup", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@TipKup", TipKup))
            If ImePlan = "" Then .Parameters.Add(New SqlParameter("@ImePlan", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@ImePlan", ImePlan))
            If Podred1 = "" Then .Parameters.Add(New SqlParameter("@Podred", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Podred", Podred1))
            ' @Prikazi, carrying RMat, is sent only when none of the three flags is set.
            If PoTipKup = DaNe.Ne And PoTop10 = DaNe.Ne And Nedelen = DaNe.Ne Then .Parameters.Add(New SqlParameter("@Prikazi", RMat))
        End With
        ' Trim removes the trailing vbCrLf left by the last header line. It also removes any
        ' leading line break.
        F = New IzvPreglPlan(RepName, SP, Naslov, Crep1.Trim, Crep7.Trim)
        F.Text = Naslov
        F.OutPutNa = EkranPrinter
        F.Orientacija = Orient
        F.PostTekRep(Cmd)
        ' The plain monthly variant uses PlanReal, which also needs BrPeriodi. All flagged
        ' variants use PlanRealiz with the order letter only.
        If Nedelen = DaNe.Ne And PoTipKup = DaNe.Ne And PoTop10 = DaNe.Ne Then
            F.PlanReal(Podred1, BrPeriodi)
        Else
            F.PlanRealiz(Podred1)
        End If
        F.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then F.Show()

    End Sub

    ''' <summary>
    ''' Production order for one day. It runs sp_Nalog_Proizvodstvo filtered by day, date,
    ''' entry-date range, location, DirDistr and group.
    ''' </summary>
    Public Shared Sub NalogPvo(ByVal EkranPrinter As String, ByVal Den As Integer, ByVal Datum As String, _
        ByVal DatumVnes1 As String, ByVal Lok As String, ByVal Podr As Podreduvanje, ByVal DatumVnes2 As String, _
        ByVal Vreme1 As String, ByVal Vreme2 As String, ByVal ImeNaDen As String, ByVal DirDistr As String, ByVal Gr As String)
        
        Dim Cmd As New System.Data.SqlClient.SqlCommand
        Dim F As IzvPreglPlan
        Dim Naslov, Crep1, Art1, SP, RepName, MojaF, Orient As String

        RepName = "crNalogPvo"
        SP = "sp_Nalog_Proizvodstvo"
        Naslov = "NALOG ZA PROIZVODSTVO"
        Crep1 = "" : Art1 = "" : Orient = "S"
        MojaF = TekParam.KojaFirma.Trim
        ' The firm name only picks the report layout: "ZLEB" swaps to crNalogPvoDrugo2.
        If MojaF = "ZLEB" Then RepName = "crNalogPvoDrugo2"

        Crep1 = "Za datum: " & TxtVoDate(Datum) & "  -  " & ImeNaDen
        ' DirDistr "D" and "N" each get their own title; other values keep the production-order
        ' title. Location codes "1" and "101" add a suffix. For example, "D" with "101" gives
        ' "NARA^KA OD KOMERCIJA  -  PECIVO".
        If DirDistr = "D" Then Naslov = "NARA^KA OD KOMERCIJA" Else If DirDistr = "N" Then Naslov = "NARA^KA OD KOMINTENTI"
        If Lok = "1" Then Naslov = Naslov & "  -  LEB" Else If Lok = "101" Then Naslov = Naslov & "  -  PECIVO"

        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = System.Data.CommandType.StoredProcedure
            .CommandText = SP
            .Parameters.Add(New SqlParameter("@Den", Den))
            ' Each date string becomes NULL when empty. Otherwise it is converted with
            ' Convert.ToDateTime, which throws if it cannot parse the text.
            If Datum = "" Then .Parameters.Add(New SqlParameter("@Datum", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Datum", Convert.ToDateTime(Datum)))
            If DatumVnes1 = "" Then .Parameters.Add(New SqlParameter("@Datum_Vnes1", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Datum_Vnes1", Convert.ToDateTime(DatumVnes1)))
            If DatumVnes2 = "" Then .Parameters.Add(New SqlParameter("@Datum_Vnes2", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Datum_Vnes2", Convert.ToDateTime(DatumVnes2)))
            If Lok = "" Then .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Lokacija", Lok))
            If DirDistr = "" Then .Parameters.Add(New SqlParameter("@DirDistr", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@DirDistr", DirDistr))
            If Gr = "" Then .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Gr", Gr))
        End With
        F = New IzvPreglPlan(RepName, SP, Naslov, Crep1, Art1)
        F.Text = Naslov
        F.OutPutNa = EkranPrinter
        F.PostTekRep(Cmd)
        ' NalogProizv gets the orientation code and both time strings after the command is
        ' attached and before Startuvaj.
        F.NalogProizv(Orient, Vreme1, Vreme2)
        F.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then F.Show()
    End Sub

    ''' <summary>
    ''' Order from sales for a single article and day, run through sp_Nalog_Pvo.
    ''' </summary>
    Public Shared Sub NarOdKomerc(ByVal EkranPrinter As String, ByVal Den As Integer, ByVal ImeNaDen As String, _
        ByVal DirDistr As String, ByVal Art As String, ByVal Datum As String)

        Dim Cmd As New System.Data.SqlClient.SqlCommand
        Dim F As IzvPreglPlan
        Dim Crep1, Art1, Naslov, SP, RepName As String
        Dim E As BazaArtikl
        Dim G As Greski

        RepName = "crNarOdKomerc"
        SP = "sp_Nalog_Pvo"
        ' The title is built before validation. It joins the converted date with the day name in
        ' upper case.
        Naslov = "NARA^KA OD KOMERCIJA ZA  -  " & TxtVoDate(Datum) & "  (" & UCase(ImeNaDen) & ")"
        Crep1 = "" : Art1 = ""

        ' An article is required; without it the Sub returns before any command exists.
        If Art = "" Then Msg.Por("VnArtikl") : Exit Sub
        ' Crep1 stays empty if the lookup fails, and the report still runs with the code the user
        ' entered.
        E = New BazaArtikl : If E.Podigni(Art, PodigniOpcii.Postoecki, G) Then Crep1 = Art & " " & E.ImeArt

        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = System.Data.CommandType.StoredProcedure
            .CommandText = SP
            .Parameters.Add(New SqlParameter("@Den", Den))
            .Parameters.Add(New SqlParameter("@Sifra_art", Art))
            If DirDistr = "" Then .Parameters.Add(New SqlParameter("@DirDistr", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@DirDistr", DirDistr))
        End With
        F = New IzvPreglPlan(RepName, SP, Naslov, Crep1, Art1)
        F.Text = Naslov
        F.OutPutNa = EkranPrinter
        F.PostTekRep(Cmd)
        F.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then F.Show()
    End Sub

    ''' <summary>
    ''' Delivery order per route or region for one day and delivery, with optional order type and
    ''' supplier. The report is set up through PlanIspor.
    ''' </summary>
    Public Shared Sub NalogIsporaka(ByVal EkranPrinter As String, ByVal Den As Integer, ByVal Datum As String, _
        ByVal OrgEd As String, ByVal Region As String, ByVal RegionDo As String, ByVal Podr As Podreduvanje, _
        ByVal KojaIsporaka As String, ByVal ImeNaDen As String, ByVal BezRelac As DaNe, _
        ByVal KakovIzv As KakovReport, ByVal TipNar As String, ByVal Kto As String)

        Dim Cmd As New System.Data.SqlClient.SqlCommand
        Dim F As IzvPreglPlan
        Dim OE, Naslov, Crep1, SP, RepName, MojaF, Orient, br, m, Podred As String
        Dim G As Greski
        Dim Org As BazaOrgEd, N1 As BazaTipNar, K1 As BazaKomint

        RepName = "crNalogIsporaka"
        SP = "sp_Nalog_Relacija"
        Naslov = "NALOG ZA ISPORAKA"
        ' Defaults: order "S", portrait, br "N" (sent as @BezRelacija) and m "S". PlanIspor
        ' receives m.
        OE = "" : Crep1 = "" : Podred = "S" : Orient = "P" : br = "N" : m = "S"
        MojaF = TekParam.KojaFirma.Trim
        ' The firm name goes to the procedure as @KojaFirma. Only "ZLEB" is shortened to "ZL";
        ' other names pass through trimmed.
        If MojaF = "ZLEB" Then MojaF = "ZL"
        If Podr = Podreduvanje.PoIme Then Podred = "A"
        If BezRelac = DaNe.Da Then br = "D" : Crep1 = "Bez relacija" & vbCrLf
        ' Detalen gives "D" and Skraten gives "K"; any other report kind keeps "S".
        If KakovIzv = KakovReport.Detalen Then m = "D" Else If KakovIzv = KakovReport.Skraten Then m = "K"

        ' OE becomes the first header text: the org-unit line, then the relation, order-type and
        ' supplier lines.
        If OrgEd <> "" Then Org = New BazaOrgEd : If Org.Podigni(OrgEd, PodigniOpcii.Postoecki, G) Then OE = "Org.ed.: " + OrgEd + " " + Org.ImeOE + vbCrLf
        ' For org unit "1" the relation name comes from BazaKDrugo4, for every other unit from
        ' BazaGRegion. Either lookup runs even when Region is empty and adds a line only on
        ' success.
        If OrgEd = "1" Then
            Dim Kom As New BazaKDrugo4 : If Kom.Podigni(Region, PodigniOpcii.Postoecki, G) Then OE = OE + "Relacija: " + Region + " " + Kom.Ime
        Else
            Dim RegB As New BazaGRegion : If RegB.Podigni(Region, PodigniOpcii.Postoecki, G) Then OE = OE + "Relacija: " + Region + " " + RegB.ImeRegion
        End If
        ' Crep1 already holds "Bez relacija" when requested. It then receives the date with day
        ' name and the delivery label.
        Crep1 = Crep1 & "Datum: " & TxtVoDate(Datum) & " - " & ImeNaDen & vbCrLf
        Crep1 = Crep1 + "Isporaka: " + KojaIsporaka
        ' The order-type and supplier lines start with vbCrLf instead of ending with one, because
        ' the relation line before them has no trailing break.
        If TipNar <> "" Then N1 = New BazaTipNar : If N1.Podigni(TipNar, PodigniOpcii.Postoecki, G) Then OE = OE + vbCrLf + "Tip nara~ki: " + TipNar + " " + N1.ImeNar
        If Kto <> "" Then K1 = New BazaKomint : If K1.Podigni(Kto, PodigniOpcii.Postoecki, G) Then OE = OE + vbCrLf + "Dobavuva~: " + Kto + " " + K1.ImeKup

        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = System.Data.CommandType.StoredProcedure
            .CommandText = SP
            .Parameters.Add(New SqlParameter("@KojaFirma", MojaF))
            ' Org unit, region range and order type go through ObjVoInt as integers. The supplier
            ' code Kto stays text.
            .Parameters.Add(New SqlParameter("@Sifra_Oe", ObjVoInt(OrgEd)))
            .Parameters.Add(New SqlParameter("@Den", Den))
            .Parameters.Add(New SqlParameter("@KojaIsporaka", KojaIsporaka))
            If Datum = "" Then .Parameters.Add(New SqlParameter("@Datum", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Datum", Convert.ToDateTime(Datum)))
            If Region = "" Then .Parameters.Add(New SqlParameter("@Sifra_Reg_Od", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Reg_Od", ObjVoInt(Region)))
            If RegionDo = "" Then .Parameters.Add(New SqlParameter("@Sifra_Reg_Do", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Reg_Do", ObjVoInt(RegionDo)))
            If TipNar = "" Then .Parameters.Add(New SqlParameter("@Sifra_Nar", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Nar", ObjVoInt(TipNar)))
            .Parameters.Add(New SqlParameter("@BezRelacija", br))
            If Kto = "" Then .Parameters.Add(New SqlParameter("@Kto", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Kto", Kto))
        End With
        ' Here OE is passed in the first header position and Crep1 in the second.
        F = New IzvPreglPlan(RepName, SP, Naslov, OE, Crep1)
        F.Text = Naslov
        F.OutPutNa = EkranPrinter
        F.Orientacija = Orient
        F.PostTekRep(Cmd)
        F.PlanIspor(Podred, m)
        F.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then F.Show()
    End Sub

    ''' <summary>
    ''' Weekly order for one day, by region and customer ranges within a required org unit. It uses
    ''' a custom printer setting read from configuration.
    ''' </summary>
    Public Shared Sub PecNedNarac(ByVal EkranPrinter As String, ByVal Den As Integer, ByVal OrgEd As String, ByVal Region As String, ByVal RegionDo As String, _
        ByVal Podr As Podreduvanje, ByVal ImeNaDen As String, ByVal BezRelac As DaNe, _
        ByVal KupOd As String, ByVal KupDo As String)

        Dim Cmd As New System.Data.SqlClient.SqlCommand
        Dim cust, Art1, Naslov, SP, cust1, RepName As String
        Dim F As IzvPreglPlan, G As Zemi
        Dim Podred, br As String

        RepName = "crPecNedNarac"
        SP = "sp_PregledPlanNaracZaDen"
        Naslov = "NEDELNA NARA^KA - " & UCase(ImeNaDen)
        cust1 = "" : Art1 = "" : Podred = "S" : br = "N"
        G = New Zemi
        ' The CustomPrn value is read before the org-unit check, so it is fetched even when the
        ' Sub then returns.
        cust = ObjVoStr(Zemi.ZemiKonfig("CustomPrn"))
        ' The trimmed test also rejects an org unit made only of spaces.
        If OrgEd.Trim = "" Then Msg.Por("VnOrgEd") : Exit Sub
        If Podr = Podreduvanje.PoIme Then Podred = "A"
        ' Without a relation, br becomes "D" and Art1, the second header text, notes it. Otherwise
        ' br stays "N".
        If BezRelac = DaNe.Da Then br = "D" : Art1 = "Bez relacija" & vbCrLf

        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = System.Data.CommandType.StoredProcedure
            .CommandText = SP
            ' Org unit and region codes are sent as integers via ObjVoInt. Customer codes stay
            ' text.
            If OrgEd = "" Then .Parameters.Add(New SqlParameter("@Sifra_Oe", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Oe", ObjVoInt(OrgEd)))
            If Region = "" Then .Parameters.Add(New SqlParameter("@Sifra_Reg_Od", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Reg_Od", ObjVoInt(Region)))
            If RegionDo = "" Then .Parameters.Add(New SqlParameter("@Sifra_Reg_Do", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Reg_Do", ObjVoInt(RegionDo)))
            If KupOd = "" Then .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", KupOd))
            If KupDo = "" Then .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", KupDo))
            .Parameters.Add(New SqlParameter("@Den", Den))
            .Parameters.Add(New SqlParameter("@BezRelacija", br))
        End With
        F = New IzvPreglPlan(RepName, SP, Naslov, cust1, Art1)
        F.Text = Naslov
        F.OutPutNa = EkranPrinter
        ' CustomPrn is set on the form before the command is attached and before PecNed and
        ' Startuvaj run.
        F.CustomPrn = cust
        F.PostTekRep(Cmd)
        F.PecNed(Podred)
        F.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then F.Show()
    End Sub

    ''' <summary>
    ''' Overview of weekly orders filtered by article range, customer, group, subgroup, location and
    ''' object. It uses the long timeout.
    ''' </summary>
    Public Shared Sub PrNedNarac(ByVal EkranPrinter As String, ByVal ArtOd As String, _
        ByVal ArtDo As String, ByVal Komint As String, ByVal Podred As PodreduvanjeKomerc, ByVal Grupa As String, _
        ByVal Podgr As String, ByVal Lokac As String, ByVal SifObj As String)

        Dim Cmd As New System.Data.SqlClient.SqlCommand
        Dim F As IzvPreglPlan
        Dim Crep1, SP, Naslov, RepName, OE, Podred1, Art1 As String
        Dim G As Greski, Pod As BazaPodgrupi, Kom As BazaKomint, Gr As BazaGrupi
        RepName = "crPrNedNarac"
        SP = "sp_PregledPlanNarac"
        Naslov = "PREGLED NA NEDELNI NARA^KI"
        Podred1 = "S" : OE = "" : Crep1 = "" : Art1 = ""
        If Podred = PodreduvanjeKomerc.PoIme Then Podred1 = "A"
        ' The range line appears when either end is given. For example, ArtOd "A1" with empty
        ' ArtDo prints "Artikli od A1 do ".
        If Not (ArtOd = "") Or Not (ArtDo = "") Then Crep1 = Crep1 + "Artikli od " + ArtOd + " do " + ArtDo + vbCrLf
        If Komint <> "" Then Kom = New BazaKomint : If Kom.Podigni(Komint, PodigniOpcii.Postoecki, G) Then Crep1 = Crep1 + "Komintent: " + Komint + " " + Kom.ImeKup.Trim + vbCrLf
        If Grupa <> "" Then Gr = New BazaGrupi : If Gr.Podigni(Grupa, PodigniOpcii.Postoecki, G) Then Crep1 = Crep1 + "Grupa: " + Grupa + " " + Gr.ImeGrupa
        ' Art1, the second header text, starts with the subgroup line. The location code is then
        ' appended as entered, without a lookup.
        If Podgr <> "" Then Pod = New BazaPodgrupi : If Pod.Podigni(Podgr, PodigniOpcii.Postoecki, G) Then Art1 = "Podgrupa: " + Podgr + " " + Pod.ImePodGr + vbCrLf
        If Lokac <> "" Then Art1 = Art1 & "Lokacija: " & Lokac

        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = System.Data.CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = SP
            If ArtOd = "" Then .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtOd))
            If ArtDo = "" Then .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtDo))
            If Komint = "" Then .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Kup", Komint))
            If Grupa = "" Then .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
            If Podgr = "" Then .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgr))
            If Lokac = "" Then .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Lokacija", Lokac))
            ' SifObj is the only filter converted to an integer; the other codes go as text.
            If SifObj = "" Then .Parameters.Add(New SqlParameter("@Sifra_Obj", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Obj", ObjVoInt(SifObj)))

        End With
        F = New IzvPreglPlan(RepName, SP, Naslov, Crep1, Art1)
        F.Text = Naslov
        F.OutPutNa = EkranPrinter
        F.PostTekRep(Cmd)
        ' The order letter is "S", or "A" for PoIme.
        F.PlanRealiz(Podred1)
        F.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then F.Show()
    End Sub

    ''' <summary>
    ''' Compares produced and ordered articles over a date range with article, brand, group,
    ''' subgroup, location and sales-document filters. It uses the long timeout.
    ''' </summary>
    Public Shared Sub SporPvoNarac(ByVal EkranPrinter As String, ByVal KoiOE As String, ByVal DatOd As String, _
        ByVal DatDo As String, ByVal ArtOd As String, ByVal Artdo As String, ByVal Brand As String, _
        ByVal Grupa As String, ByVal Podgr As String, ByVal Lokac As String, ByVal TipDokProd As String, _
        ByVal Podred As PodreduvanjeKomerc)

        Dim Cmd As New System.Data.SqlClient.SqlCommand
        Dim F As IzvPreglPlan
        Dim Crep1, SP, Naslov, RepName, OE, Podred1, Orient As String
        Dim Gr1 As BazaGrupi, G As Greski, Pod As BazaPodgrupi, Br As BazaBrand
        RepName = "crSporPvoNarac"
        SP = "sp_Sporedba_Proiz_Narac"
        Naslov = "PREGLED NA PROIZVEDENI I NARA^ANI ARTIKLI"
        Orient = "P" : OE = "" : Crep1 = "" : Podred1 = "S"
        If Podred = PodreduvanjeKomerc.PoIme Then Podred1 = "A"
        ' Crep1 holds org unit, article range, dates and document type. OE, the second header
        ' text, holds group, subgroup, brand and location.
        If KoiOE <> "" Then Crep1 = "Org.ed.; " + KoiOE + vbCrLf
        ' The article line is written only when ArtOd is given, even if just ArtDo was entered.
        If Not (ArtOd = "") Then Crep1 = Crep1 + "artikl od " + ArtOd + " do" + Artdo + vbCrLf
        ' When DatOd is given, a non-empty DatDo must also parse, or Convert.ToDateTime throws. In
        ' "dd/MM/yyyy" the slash is the current culture's date separator, so the header's look
        ' follows the machine settings.
        If Not (DatOd = "") Then Crep1 = Crep1 & "od " & Convert.ToString(Format(Convert.ToDateTime(DatOd), "dd/MM/yyyy")) & " do " & If(DatDo = "", "", Convert.ToString(Format(Convert.ToDateTime(DatDo), "dd/MM/yyyy"))) & vbCrLf
        ' The document-type line has no trailing break because it is the last line of Crep1.
        If TipDokProd <> "" Then Crep1 = Crep1 + "Tip dok. prod.: " + TipDokProd
        If Grupa <> "" Then Gr1 = New BazaGrupi : If Gr1.Podigni(Grupa, PodigniOpcii.Postoecki, G) Then OE = Grupa + " " + Gr1.ImeGrupa + vbCrLf
        If Podgr <> "" Then Pod = New BazaPodgrupi : If Pod.Podigni(Podgr, PodigniOpcii.Postoecki, G) Then OE = OE + Podgr + " " + Pod.ImePodGr + vbCrLf
        If Brand <> "" Then Br = New BazaBrand : If Br.Podigni(Brand, PodigniOpcii.Postoecki, G) Then OE = OE + Brand + " " + Br.ImeBrend + vbCrLf
        If Lokac <> "" Then OE = OE & Lokac

        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = System.Data.CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = SP
            If KoiOE = "" Then .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
            If DatOd = "" Then .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            If DatDo = "" Then .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            If TipDokProd = "" Then .Parameters.Add(New SqlParameter("@TipDokProd", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@TipDokProd", TipDokProd))
            If ArtOd = "" Then .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtOd))
            If Artdo = "" Then .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Art_Do", Artdo))
            If Brand = "" Then .Parameters.Add(New SqlParameter("@Sifra_Brand", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Brand", TxtVoInt16(Brand)))
            If Grupa = "" Then .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
            If Podgr = "" Then .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgr))
            If Lokac = "" Then .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Lokacija", Lokac))
            ' @Podred has no NULL case because Podred1 is always "S" or "A".
            .Parameters.Add(New SqlParameter("@Podred", Podred1))
        End With
        F = New IzvPreglPlan(RepName, SP, Naslov, Crep1, OE)
        F.Text = Naslov
        F.OutPutNa = EkranPrinter
        F.Orientacija = Orient
        F.PostTekRep(Cmd)
        F.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then F.Show()
    End Sub

    ''' <summary>
    ''' Raw materials needed for a named plan in a given org unit and year.
    ''' </summary>
    Public Shared Sub PreglPlanSur(ByVal EkranPrinter As String, ByVal God As Integer, ByVal OrgEd As String, ByVal ImePlan As String)
        Dim Cmd As New System.Data.SqlClient.SqlCommand
        Dim F As IzvPreglPlan
        Dim Crep1, SP, Naslov, OE, RepName As String
        Dim Oe0 As BazaOrgEd
        Dim G As Greski
        RepName = "crPlanSur"
        SP = "sp_Plan_Surovini"
        Naslov = "PREGLED NA POTREBNI SUROVINI SPORED PLAN " + ImePlan + "/" & God
        OE = "" : Crep1 = ""

        If ImePlan = "" Then Msg.Por("VnImePlan") : Exit Sub
        If OrgEd = "" Then Msg.Por("VnOrgEd") : Exit Sub
        ' A year of 0 is rejected by comparing its string form with "0".
        If ObjVoStr(God) = "0" Then Msg.Por("VnGodina") : Exit Sub

        Oe0 = New BazaOrgEd
        ' OE holds the org-unit code and name only when the lookup succeeds. Otherwise the header
        ' is empty.
        If Oe0.Podigni(OrgEd, PodigniOpcii.Postoecki, G) Then OE = OrgEd + " " + Oe0.ImeOE

        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = System.Data.CommandType.StoredProcedure
            .CommandText = SP
            ' All three parameters are required, so none of them has a NULL branch.
            .Parameters.Add(New SqlParameter("@Sifra_Oe", ObjVoInt(OrgEd)))
            .Parameters.Add(New SqlParameter("@ImePlan", ImePlan))
            .Parameters.Add(New SqlParameter("@Godina", ObjVoInt(God)))

        End With
        F = New IzvPreglPlan(RepName, SP, Naslov, OE, Crep1)
        F.Text = Naslov
        F.OutPutNa = EkranPrinter
        F.PostTekRep(Cmd)
        F.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then F.Show()
    End Sub

    ''' <summary>
    ''' Plan against realisation with discount over a turnover period. Group, subgroup, account,
    ''' brand, article range and tax flag are passed as text filters.
    ''' </summary>
    Public Shared Sub PreglPlanRabat(ByVal EkranPrinter As String, ByVal God As Integer, ByVal ImePlan As String, _
        ByVal OrgEd As String, ByVal Podgrupi As String, ByVal Grupi As String, ByVal Kta As String, ByVal Brandovi As String, _
        ByVal SoDanok As DaNe, ByVal Sifra_ArtOd As String, ByVal Sifra_ArtDo As String, _
        ByVal DatPromet_Od As Date, ByVal DatPromet_Do As Date)

        Dim Cmd As New System.Data.SqlClient.SqlCommand
        Dim F As IzvPreglPlan
        Dim Naslov, Crep1, SP, RepName, OE As String
        RepName = "crPlanRabat"
        SP = "sp_Plan_Realiz_Rabat"
        Naslov = "PREGLED NA PLAN "
        ' With a plan name the title is "PREGLED NA PLAN " plus the name, a slash and the year.
        ' Without one it is "PREGLED NA PLAN ZA " plus the year.
        If ImePlan <> "" Then Naslov = Naslov & ImePlan + "/" + God.ToString() Else Naslov = Naslov & "ZA " + God.ToString()
        OE = "" : Crep1 = ""

        ' The year check comes after the title is built, but still before anything runs.
        If ObjVoStr(God) = "0" Then Msg.Por("VnGodina") : Exit Sub
        ' OE builds one line in which each filter adds a space-led label and value. It therefore
        ' begins with a space whenever any filter is set.
        If OrgEd <> "" Then OE = OE + " Org.ed. " + OrgEd
        If Grupi <> "" Then OE = OE + " Grupi " + Grupi
        If Podgrupi <> "" Then OE = OE + " Podgrupi " + Podgrupi
        If Brandovi <> "" Then OE = OE + " Brandovi " + Brandovi
        If Sifra_ArtOd <> "" Or Sifra_ArtDo <> "" Then OE = OE + " Artikli " + Sifra_ArtOd + " - " + Sifra_ArtDo

        ' The two Date values are turned into text by VB's culture-dependent Date-to-String
        ' conversion, not by a fixed format.
        Crep1 = "Period za %rabat " & DatPromet_Od & "-" & DatPromet_Do
        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = System.Data.CommandType.StoredProcedure
            .CommandText = SP
            .Parameters.Clear()
            ' The org unit is sent as given, so an empty OrgEd reaches the procedure as an empty
            ' string, not NULL.
            .Parameters.Add(New SqlParameter("@Sifra_Oe", OrgEd))
            ' IIf evaluates both branches and returns Object. The SqlParameter(String, Object)
            ' constructor is used, with DBNull.Value for empty filters.
            .Parameters.Add(New SqlParameter("@ImePlan", IIf(ImePlan = "", DBNull.Value, ImePlan)))
            .Parameters.Add(New SqlParameter("@Godina", God))
            .Parameters.Add(New SqlParameter("@Datum_Od", DatPromet_Od))
            .Parameters.Add(New SqlParameter("@Datum_Do", DatPromet_Do))
            .Parameters.Add(New SqlParameter("@Sifra_Podg", IIf(Podgrupi = "", DBNull.Value, Podgrupi)))
            .Parameters.Add(New SqlParameter("@Sifra_Gr", IIf(Grupi = "", DBNull.Value, Grupi)))
            .Parameters.Add(New SqlParameter("@Kto", IIf(Kta = "", DBNull.Value, Kta)))
            .Parameters.Add(New SqlParameter("@Sifra_Brand", IIf(Brandovi = "", DBNull.Value, Brandovi)))
            ' The tax flag goes as "D" for Da and "N" for anything else.
            .Parameters.Add(New SqlParameter("@SoDanok", IIf(SoDanok = DaNe.Da, "D", "N")))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Od", IIf(Sifra_ArtOd = "", DBNull.Value, Sifra_ArtOd)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Do", IIf(Sifra_ArtDo = "", DBNull.Value, Sifra_ArtDo)))
        End With
        F = New IzvPreglPlan(RepName, SP, Naslov, OE, Crep1)
        F.Text = Naslov
        F.OutPutNa = EkranPrinter
        F.PostTekRep(Cmd)
        F.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then F.Show()
    End Sub

    ''' <summary>
    ''' Same monthly plan overview as PreglPlanPoMes, but with sp_PlanPodel, no article filter and
    ''' no article header line.
    ''' </summary>
    Public Shared Sub PreglPlanPoMesPodel(ByVal EkranPrinter As String, ByVal God As Integer, ByVal Mes As String, _
       ByVal OrgEd As String, ByVal Podr As PodreduvanjeKomerc, ByVal ImePlan As String, _
       ByVal PregledNaPlanovi As DaNe, ByVal Prikazi As PrikaziSto)

        Dim Cmd As New System.Data.SqlClient.SqlCommand
        Dim F As IzvPreglPlan
        Dim Crep1, Naslov, Art1, Podred, Orient, m As String
        Dim SP, RepName As String

        RepName = "crPreglPlanPoMesPodel"
        SP = "sp_PlanPodel"
        Naslov = "PREGLED NA PLAN PO MESECI"
        Crep1 = "" : Art1 = "" : Podred = "S" : Orient = "L" : m = "K"
        If Prikazi = PrikaziSto.SSU Then m = "S"

        If PregledNaPlanovi = DaNe.Ne Then
            If ImePlan = "" Then Msg.Por("VnImePlan") : Exit Sub
            If OrgEd = "" Then Msg.Por("VnOrgEd") : Exit Sub
        Else
            RepName = "crPreglPlanovi"
            Naslov = "PREGLED NA VNESENI PLANOVI"
            Orient = "P"
        End If
        ' PoIme gives "A", PoVrednost gives "P", and any other order keeps "S".
        If Podr = PodreduvanjeKomerc.PoIme Then Podred = "A" Else If Podr = PodreduvanjeKomerc.PoVrednost Then Podred = "P"

        Crep1 = ObjVoStr(Mes) + "/" + ObjVoStr(God) + vbCrLf
        Crep1 = Crep1 + "Org. ed.: " + OrgEd + vbCrLf

        If ImePlan <> "" Then Crep1 = Crep1 + "Ime na plan: " + ImePlan
        If Prikazi = PrikaziSto.SSU Then Art1 = "SSU edinici" Else Art1 = "Koli~ina"

        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = System.Data.CommandType.StoredProcedure
            .CommandText = SP
            If OrgEd = "" Then .Parameters.Add(New SqlParameter("@KoiOe", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@KoiOE", OrgEd))
            ' @Sifra_Art is always NULL because this variant takes no article.
            .Parameters.Add(New SqlParameter("@Sifra_Art", DBNull.Value))
            .Parameters.Add(New SqlParameter("@Godina", God))
            If Mes.Trim = "" Then .Parameters.Add(New SqlParameter("@Mesec", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Mesec", Mes))
            .Parameters.Add(New SqlParameter("@Podred", Podred))
            If ImePlan = "" Then .Parameters.Add(New SqlParameter("@ImePlan", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@ImePlan", ImePlan))
        End With
        ' Unlike PreglPlanPoMes, this Sub makes no PlanRealiz or Prikazi call before Startuvaj.
        F = New IzvPreglPlan(RepName, SP, Naslov, Crep1, Art1)
        F.Text = Naslov
        F.OutPutNa = EkranPrinter
        F.Orientacija = Orient
        F.PostTekRep(Cmd)
        F.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then F.Show()
    End Sub

    ''' <summary>
    ''' Budget plan for one year, listed by the code list named in KojSifr. KojSifr also goes to
    ''' Startuvaj.
    ''' </summary>
    Public Shared Sub PreglPlanBudzet(ByVal EkranPrinter As String, ByVal God As Integer, _
           ByVal KojSifr As String)

        Dim Cmd As New System.Data.SqlClient.SqlCommand
        Dim F As IzvPreglPlan
        Dim OE, Naslov, Crep1, SP, RepName As String

        RepName = "crNemaTakov"
        SP = "SP_PodigniPlanBudzet"
        Naslov = "PREGLED NA PLAN PO "
        OE = "" : Crep1 = ""
        ' "DIV", "ANAL" and "GRANAL" each complete the title. Any other value leaves it ending in
        ' "PO " with nothing after.
        If KojSifr = "DIV" Then Naslov += "DIVIZII" Else If KojSifr = "ANAL" Then Naslov += "KONTA" Else If KojSifr = "GRANAL" Then Naslov += "GRUPI NA KONTA"

        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = System.Data.CommandType.StoredProcedure
            .CommandText = SP
            ' A year of 0 is sent as NULL; any other year goes through ObjVoInt.
            If God = 0 Then .Parameters.Add(New SqlParameter("@Godina", DBNull.Value)) Else .Parameters.Add(New SqlParameter("@Godina", ObjVoInt(God)))
            .Parameters.Add(New SqlParameter("@KojSifr", KojSifr))
        End With
        F = New IzvPreglPlan(RepName, SP, Naslov, OE, Crep1)
        F.Text = Naslov
        F.OutPutNa = EkranPrinter
        F.PostTekRep(Cmd)
        ' This overload passes KojSifr to Startuvaj.
        F.Startuvaj(KojSifr)
        If EkranPrinter = "E" Or EkranPrinter = "G" Then F.Show()
    End Sub

    ''' <summary>
    ''' Budget against actual for a month range, with an exchange rate, an optional end year and an
    ''' optional code list.
    ''' </summary>
    Public Shared Sub PreglPlanBudzet(ByVal EkranPrinter As String, ByVal God As Integer, _
        ByVal Mes As Integer, ByVal MesDo As Integer, ByVal Kurs As Decimal, ByVal KojSifrarnik As String, _
        ByVal GodDo As Integer)

        Dim Cmd As New System.Data.SqlClient.SqlCommand
        Dim F As IzvPreglPlan
        Dim OE, Naslov, Crep1, SP, RepName, Kraj As String

        RepName = "crNemaTakov"
        SP = "sp_Budzet_Plan_Ostvareno"

        ' Format with "#0" prints at least one digit with no padding. For example, God months 3 to
        ' 12 give a second title line "FROM 3 TO 12".
        Naslov = "BUDGET FOR " & Format(God, "#0") & vbCrLf & "FROM " & Format(Mes, "#0") & " TO " & Format(MesDo, "#0")
        OE = "" : Crep1 = ""
        ' The rate line appears only above 1, so a rate of 1 or less leaves Crep1 empty.
        If Kurs > 1 Then Crep1 = "Course: " & ObjVoDec(Kurs)
        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = System.Data.CommandType.StoredProcedure
            .CommandText = SP
            .Parameters.Add(New SqlParameter("@Godina", God))
            .Parameters.Add(New SqlParameter("@Mesec_Od", Mes))
            .Parameters.Add(New SqlParameter("@Mesec_Do", MesDo))
            .Parameters.Add(New SqlParameter("@Kurs", Kurs))
            ' The end year and code list are left out of the call entirely when unset (0 or
            ' empty), instead of being sent as NULL.
            If GodDo <> 0 Then .Parameters.Add(New SqlParameter("@Godina_Do", GodDo))
            If KojSifrarnik <> "" Then .Parameters.Add(New SqlParameter("@KojaPodel", KojSifrarnik))
        End With
        ' Kraj is the trimmed "sufix_sifr_nova" setting. When it is non-empty it is passed to
        ' Startuvaj.
        Kraj = TekParam.ZemiStr("sufix_sifr_nova").Trim
        F = New IzvPreglPlan(RepName, SP, Naslov, OE, Crep1)
        F.Text = Naslov
        F.OutPutNa = EkranPrinter
        ' PlanBudget is called before PostTekRep here, the only Sub that sets up the form before
        ' attaching the command.
        F.PlanBudget()
        F.PostTekRep(Cmd)
        If Kraj <> "" Then
            F.Startuvaj(Kraj)
        Else
            F.Startuvaj()
        End If
        If EkranPrinter = "E" Or EkranPrinter = "G" Then F.Show()
    End Sub

    ''' <summary>
    ''' Work done per operation over a date range, filtered by org unit, cost bearer, cost centre,
    ''' worker, operation and machine. The caller supplies each code with its display name.
    ''' </summary>
    Public Shared Sub PreglRabPoOper(ByVal EkranPrinter As String, _
           ByVal DatumOd As Date, ByVal DatumDo As Date, ByVal SifraOE As String, _
           ByVal ImeOE As String, ByVal SifraDiv As String, ByVal ImeDiv As String, _
           ByVal SifraOper As String, ByVal ImeOper As String, ByVal SifraMas As String, _
           ByVal ImeMas As String, ByVal SifraTrosM As String, ByVal ImeTrosM As String, _
           ByVal SifraRab As String, ByVal ImeRab As String)

        Dim Cmd As New System.Data.SqlClient.SqlCommand
        Dim F As IzvPreglPlan
        Dim OE, Naslov, Crep1, SP, RepName As String

        RepName = "crNemaTakov"
        SP = "sp_PreglRabPoOper"
        Naslov = "OSTVARENO"
        OE = "" : Crep1 = ""
        ' In "dd.MM.yyyy" the dots are literal characters, so this header keeps dots whatever the
        ' culture's date separator is.
        OE = OE + "od  " + DatumOd.ToString("dd.MM.yyyy") + " do " + DatumDo.ToString("dd.MM.yyyy") + vbCrLf
        ' Each filter adds a header line with its code and the name the caller passed, in the
        ' order org unit, cost bearer, cost centre, worker, operation, machine.
        If SifraOE <> "" Then OE = OE + "Orged: " + SifraOE + " " + ImeOE + vbCrLf
        If SifraDiv <> "" Then OE = OE + "Nos. tro{.: " + SifraDiv + " " + ImeDiv + vbCrLf
        If SifraTrosM <> "" Then OE = OE + "Tro{. mesto: " + SifraTrosM + " " + ImeTrosM + vbCrLf
        If SifraRab <> "" Then OE = OE + "Rabotnik: " + SifraRab + " " + ImeRab + vbCrLf
        If SifraOper <> "" Then OE = OE + "Operacija: " + SifraOper + " " + ImeOper + vbCrLf
        If SifraMas <> "" Then OE = OE + "Mas{ina: " + SifraMas + " " + ImeMas + vbCrLf
        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = System.Data.CommandType.StoredProcedure
            .CommandText = SP
            .Parameters.Add(New SqlParameter("@Datum_Od", DatumOd))
            .Parameters.Add(New SqlParameter("@Datum_Do", DatumDo))
            ' IIf yields Object, so empty codes go as DBNull.Value and the others as text.
            .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(SifraOE = "", DBNull.Value, SifraOE)))
            .Parameters.Add(New SqlParameter("@Sifra_Div", IIf(SifraDiv = "", DBNull.Value, SifraDiv)))
            .Parameters.Add(New SqlParameter("@Sifra_TrosM", IIf(SifraTrosM = "", DBNull.Value, SifraTrosM)))
            .Parameters.Add(New SqlParameter("@Sifra_Rab", IIf(SifraRab = "", DBNull.Value, SifraRab)))
            .Parameters.Add(New SqlParameter("@Sifra_Mas", IIf(SifraMas = "", DBNull.Value, SifraMas)))
            .Parameters.Add(New SqlParameter("@Sif_Oper", IIf(SifraOper = "", DBNull.Value, SifraOper)))
        End With
        F = New IzvPreglPlan(RepName, SP, Naslov, OE, Crep1)
        F.Text = Naslov
        F.OutPutNa = EkranPrinter
        F.PostTekRep(Cmd)
        F.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then F.Show()
    End Sub

    ''' <summary>
    ''' Same filters and header as PreglRabPoOper, but it runs sp_PreglPlanRabPoOper under the title
    ''' "PLANIRANO".
    ''' </summary>
    Public Shared Sub PreglPlanRabPoOper(ByVal EkranPrinter As String, _
         ByVal DatumOd As Date, ByVal DatumDo As Date, ByVal SifraOE As String, _
         ByVal ImeOE As String, ByVal SifraDiv As String, ByVal ImeDiv As String, _
         ByVal SifraOper As String, ByVal ImeOper As String, ByVal SifraMas As String, _
         ByVal ImeMas As String, ByVal SifraTrosM As String, ByVal ImeTrosM As String, _
         ByVal SifraRab As String, ByVal ImeRab As String)

        Dim Cmd As New System.Data.SqlClient.SqlCommand
        Dim F As IzvPreglPlan
        Dim OE, Naslov, Crep1, SP, RepName As String

        RepName = "crNemaTakov"
        SP = "sp_PreglPlanRabPoOper"
        Naslov = "PLANIRANO"
        OE = "" : Crep1 = ""
        ' The dots in "dd.MM.yyyy" are literal, so the date format does not follow the culture.
        OE = OE + "od  " + DatumOd.ToString("dd.MM.yyyy") + " do " + DatumDo.ToString("dd.MM.yyyy") + vbCrLf
        If SifraOE <> "" Then OE = OE + "Orged: " + SifraOE + " " + ImeOE + vbCrLf
        If SifraDiv <> "" Then OE = OE + "Nos. tro{.: " + SifraDiv + " " + ImeDiv + vbCrLf
        If SifraTrosM <> "" Then OE = OE + "Tro{. mesto: " + SifraTrosM + " " + ImeTrosM + vbCrLf
        If SifraRab <> "" Then OE = OE + "Rabotnik: " + SifraRab + " " + ImeRab + vbCrLf
        If SifraOper <> "" Then OE = OE + "Operacija: " + SifraOper + " " + ImeOper + vbCrLf
        If SifraMas <> "" Then OE = OE + "Mas{ina: " + SifraMas + " " + ImeMas + vbCrLf
        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = System.Data.CommandType.StoredProcedure
            .CommandText = SP
            .Parameters.Add(New SqlParameter("@Datum_Od", DatumOd))
            .Parameters.Add(New SqlParameter("@Datum_Do", DatumDo))
            ' Empty filters become NULL through IIf; the rest are sent as text.
            .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(SifraOE = "", DBNull.Value, SifraOE)))
            .Parameters.Add(New SqlParameter("@Sifra_Div", IIf(SifraDiv = "", DBNull.Value, SifraDiv)))
            .Parameters.Add(New SqlParameter("@Sifra_TrosM", IIf(SifraTrosM = "", DBNull.Value, SifraTrosM)))
            .Parameters.Add(New SqlParameter("@Sifra_Rab", IIf(SifraRab = "", DBNull.Value, SifraRab)))
            .Parameters.Add(New SqlParameter("@Sifra_Mas", IIf(SifraMas = "", DBNull.Value, SifraMas)))
            .Parameters.Add(New SqlParameter("@Sif_Oper", IIf(SifraOper = "", DBNull.Value, SifraOper)))
        End With
        F = New IzvPreglPlan(RepName, SP, Naslov, OE, Crep1)
        F.Text = Naslov
        F.OutPutNa = EkranPrinter
        F.PostTekRep(Cmd)
        F.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then F.Show()
    End Sub

    ''' <summary>
    ''' Work by parcel and operation. SrabPo picks one of three procedures, and results are shown in
    ''' an IzvPreglMater form.
    ''' </summary>
    Public Shared Sub PreglIzvParcSrab(ByVal EkranPrinter As String, _
        ByVal DatumOd As Date, ByVal DatumDo As Date, ByVal SifraOE As String, _
        ByVal ImeOE As String, ByVal SifraDiv As String, ByVal ImeDiv As String, _
        ByVal SifraOper As String, ByVal ImeOper As String, ByVal SifraMas As String, _
        ByVal ImeMas As String, ByVal SifraTrosM As String, ByVal ImeTrosM As String, _
        ByVal SiteDat As Boolean, ByVal SrabPo As String)

        Dim Cmd As New System.Data.SqlClient.SqlCommand
        Dim F As IzvPreglMater
        Dim OE, Naslov, Crep1, SP, RepName As String

        RepName = "crParcSrabZIK"
        SP = "sp_Izv_Parc_Srab"
        Naslov = "Sraboteno po parceli i operacii"
        OE = "" : Crep1 = ""
        ' "OK" and "OP" each pick their own procedure and title; any other SrabPo keeps
        ' sp_Izv_Parc_Srab. The report layout crParcSrabZIK stays the same in all three cases.
        If SrabPo = "OK" Then SP = "sp_Izv_OperKult_Srab" : Naslov = "Sraboteno po operacii i kulturi" Else If SrabPo = "OP" Then SP = "sp_Izv_OperParc_Srab" : Naslov = "Sraboteno po operacii i neobr. parceli"
        ' The header always prints the date range, even when SiteDat later leaves the dates out of
        ' the query.
        OE = OE + "od  " + DatumOd.ToString("dd.MM.yyyy") + " do " + DatumDo.ToString("dd.MM.yyyy") + vbCrLf
        If SifraOE <> "" Then OE = OE + "Orged: " + SifraOE + " " + ImeOE + vbCrLf
        If SifraDiv <> "" Then OE = OE + "Nos. tro{.: " + SifraDiv + " " + ImeDiv + vbCrLf
        If SifraTrosM <> "" Then OE = OE + "Tro{. mesto: " + SifraTrosM + " " + ImeTrosM + vbCrLf
        If SifraOper <> "" Then OE = OE + "Operacija: " + SifraOper + " " + ImeOper + vbCrLf
        If SifraMas <> "" Then OE = OE + "Mas{ina: " + SifraMas + " " + ImeMas + vbCrLf
        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = System.Data.CommandType.StoredProcedure
            .CommandText = SP
            ' Both Add calls belong to the Then part. With SiteDat = True neither date parameter
            ' is sent, so the query is not limited by date.
            If Not SiteDat Then .Parameters.Add(New SqlParameter("@Datum_Od", DatumOd)) : .Parameters.Add(New SqlParameter("@Datum_Do", DatumDo))
            .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(SifraOE = "", DBNull.Value, SifraOE)))
            .Parameters.Add(New SqlParameter("@Sifra_Div", IIf(SifraDiv = "", DBNull.Value, SifraDiv)))
            .Parameters.Add(New SqlParameter("@Sifra_TrosM", IIf(SifraTrosM = "", DBNull.Value, SifraTrosM)))
            .Parameters.Add(New SqlParameter("@Sifra_Mas", IIf(SifraMas = "", DBNull.Value, SifraMas)))
            .Parameters.Add(New SqlParameter("@Sif_Oper", IIf(SifraOper = "", DBNull.Value, SifraOper)))
        End With
        ' Unlike the other reports, this uses IzvPreglMater and sets no orientation.
        F = New IzvPreglMater(RepName, SP, Naslov, OE, Crep1)
        F.Text = Naslov
        F.OutPutNa = EkranPrinter
        F.PostTekRep(Cmd)
        F.Startuvaj()
        ' The form is shown whatever EkranPrinter holds, unlike the IzvPreglPlan reports, which
        ' show it only for "E" or "G".
        F.Show()
    End Sub

    ''' <summary>
    ''' Work by day and worker. It uses the same filters as PreglIzvParcSrab minus the procedure
    ''' choice and runs sp_Izv_Rab_Srab.
    ''' </summary>
    Public Shared Sub PreglIzvRabSrab(ByVal EkranPrinter As String, _
        ByVal DatumOd As Date, ByVal DatumDo As Date, ByVal SifraOE As String, _
        ByVal ImeOE As String, ByVal SifraDiv As String, ByVal ImeDiv As String, _
        ByVal SifraOper As String, ByVal ImeOper As String, ByVal SifraMas As String, _
        ByVal ImeMas As String, ByVal SifraTrosM As String, ByVal ImeTrosM As String, _
        ByVal SiteDat As Boolean)

        Dim Cmd As New System.Data.SqlClient.SqlCommand
        Dim F As IzvPreglMater
        Dim OE, Naslov, Crep1, SP, RepName As String

        RepName = "crRabSrabZIK"
        SP = "sp_Izv_Rab_Srab"
        Naslov = "Izve{taj po denovi i rabotnici"
        OE = "" : Crep1 = ""
        OE = OE + "od  " + DatumOd.ToString("dd.MM.yyyy") + " do " + DatumDo.ToString("dd.MM.yyyy") + vbCrLf
        If SifraOE <> "" Then OE = OE + "Orged: " + SifraOE + " " + ImeOE + vbCrLf
        If SifraDiv <> "" Then OE = OE + "Nos. tro{.: " + SifraDiv + " " + ImeDiv + vbCrLf
        If SifraTrosM <> "" Then OE = OE + "Tro{. mesto: " + SifraTrosM + " " + ImeTrosM + vbCrLf
        If SifraOper <> "" Then OE = OE + "Operacija: " + SifraOper + " " + ImeOper + vbCrLf
        If SifraMas <> "" Then OE = OE + "Mas{ina: " + SifraMas + " " + ImeMas + vbCrLf
        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = System.Data.CommandType.StoredProcedure
            .CommandText = SP
            ' With SiteDat = True both date parameters are left out, although the header still
            ' shows the range.
            If Not SiteDat Then .Parameters.Add(New SqlParameter("@Datum_Od", DatumOd)) : .Parameters.Add(New SqlParameter("@Datum_Do", DatumDo))
            .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(SifraOE = "", DBNull.Value, SifraOE)))
            .Parameters.Add(New SqlParameter("@Sifra_Div", IIf(SifraDiv = "", DBNull.Value, SifraDiv)))
            .Parameters.Add(New SqlParameter("@Sifra_TrosM", IIf(SifraTrosM = "", DBNull.Value, SifraTrosM)))
            .Parameters.Add(New SqlParameter("@Sifra_Mas", IIf(SifraMas = "", DBNull.Value, SifraMas)))
            .Parameters.Add(New SqlParameter("@Sif_Oper", IIf(SifraOper = "", DBNull.Value, SifraOper)))
        End With
        F = New IzvPreglMater(RepName, SP, Naslov, OE, Crep1)
        F.Text = Naslov
        F.OutPutNa = EkranPrinter
        F.PostTekRep(Cmd)
        F.Startuvaj()
        ' Show runs whatever the EkranPrinter value.
        F.Show()
    End Sub

End Class
