' Builds and launches two commercial reports from a shared set of filter arguments: a sales
' analysis or per-product realization (AnalProd), and an ABC analysis with stock (ABCL). Both
' methods follow the same path. A filter holding one code is passed to DajKoment. A filter holding
' a comma list is written out in the header text blocks Koment1/Koment2. Each DaNe flag becomes a
' "D"/"N" string, and a stored-procedure command on the shared connection cn is filled with DBNull
' for every empty filter. That command is handed to a new IzvPreglKomerc, which is then configured
' for the specific report, started, and shown as a form only for output "E" or "G".
Partial Public Class IzvKomerc

    'Analiza na proda«ba - po period, proizvod, pogon
    Public Shared Sub AnalProd(ByVal EkranPrinter As String, ByVal KoiOE As String, ByVal KFOE As DaNe, ByVal KoiOEZal As String, ByVal DatOd As String, _
                            ByVal DatDo As String, ByVal Podg As String, ByVal KFPodg As DaNe, ByVal Gr As String, ByVal KFGr As DaNe, ByVal Kto As String, _
                            ByVal KFKto As DaNe, ByVal Brand As String, ByVal KFBrand As DaNe, ByVal Lok As String, ByVal KFLok As DaNe, _
                            ByVal Danok As DaNe, ByVal RazbijSostav As DaNe, ByVal TipDokProd As String, _
                            ByVal ArtOd As String, ByVal ArtDo As String, ByVal KupOd As String, ByVal Obj As String, ByVal Realizacija As DaNe, _
                            ByVal ZalPal As DaNe, ByVal PrikAltSif As DaNe)
        Dim GodDo, GodOd, Mes, MesOd, MesA, MesAOd, RazPer As Integer
        Dim DenDo, DenOd, Den1, Den1Od As Integer
        Dim RazPeriOd As Double
        Dim Koment1, Koment2, Koment3, Koment4, KoloBaza, PodNasl, Naslov As String
        Dim myOE, myOEZal, myBrend, myPodg, myGrupa, myKonta As String
        Dim Poda, Podp, PodGrupa, Podk, Podb, PodLoka, Podan, PodalSif, PodRazbijSostav As String
        Dim sp_Proc2 As New SqlClient.SqlCommand
        Dim sp_Proc, cr_Report As String
        Dim PrintOption As String = "L"

        ' Sales analysis and realization use the same stored procedure; Realizacija only swaps the
        ' report layout and title, and within realization ZalPal picks between the two realization
        ' layouts.
        sp_Proc = "sp_ProdPoMes"               'ist za proda«ba i realizacija
        cr_Report = "crAnalProdPoMes"          'isto
        Naslov = "ANALIZA NA PRODA@BA"
        If Realizacija = DaNe.Da Then
            If ZalPal = DaNe.Ne Then
                cr_Report = "crRealPoProizv"
            Else
                cr_Report = "crRealPoProizvSoPal"
            End If
            Naslov = "REALIZACIJA PO PROIZVOD"
        End If
        PodNasl = "" : KoloBaza = "" : Koment3 = "" : Koment4 = ""
        ' IndexOf(",") < 1 holds when there is no comma (-1) or the only comma is at position 0,
        ' and such a value counts as a single code for DajKoment; a real list goes into the header
        ' text instead, and for the sales org unit it gets no "BEZ " prefix even when KFOE is Da.
        If Trim(KoiOE) <> "" Then
            If KoiOE.IndexOf(",") < 1 Then
                myOE = KoiOE
            Else
                Koment2 = "Org.ed. - promet: " + KoiOE + vbCrLf
            End If
        End If
        ' The stock org unit text is added whether it holds one code or a list, so it can appear
        ' in Koment2 next to the sales org unit line.
        If Trim(KoiOEZal) <> "" Then
            Koment2 += "Org.ed. - zaliha: " + KoiOEZal + vbCrLf
        End If
        ' When the KF flag is Da the list is prefixed with "BEZ ", the same marker the KF_
        ' parameters later send to the procedure as "D".
        If Trim(Gr) <> "" Then
            If Gr.IndexOf(",") < 1 Then
                myGrupa = Gr
            Else
                If KFGr = DaNe.Da Then Koment2 += "BEZ "
                Koment2 += "Grupi " + Gr + vbCrLf
            End If
        End If
        If Trim(Podg) <> "" Then
            If Podg.IndexOf(",") < 1 Then
                myPodg = Podg
            Else
                If KFPodg = DaNe.Da Then Koment2 = Koment2 & "BEZ "
                Koment2 += "Podgrupi " + Podg + vbCrLf
            End If
        End If
        ' Brands and accounts collect in Koment1, while org units, groups and subgroups collect in
        ' Koment2; the two later become the report's Koment3 and Koment4.
        If Trim(Brand) <> "" Then
            If Brand.IndexOf(",") < 1 Then
                myBrend = Brand
            Else
                If KFBrand = DaNe.Da Then Koment1 = Koment1 & "BEZ "
                Koment1 = Koment1 + "Brendovi " + Brand + vbCrLf
            End If
        End If
        If Trim(Kto) <> "" Then
            If Kto.IndexOf(",") < 1 Then
                myKonta = Kto
            Else
                If KFKto = DaNe.Da Then Koment1 += "BEZ "
                Koment1 = Koment1 + "Konto " + Kto + vbCrLf
            End If
        End If
        ' The tax line is always appended last, so Koment1 is never empty even when no brand or
        ' account list was given.
        If Danok = DaNe.Da Then
            Koment1 += "SO DDV"
        Else
            Koment1 += "BEZ DDV"
        End If
        ' Only single-code filters reach DajKoment; a filter given as a list leaves its my*
        ' variable unset, and every slot this report has no use for gets "".
        DajKoment(myOE, myOEZal, "", DatOd, DatDo, ArtOd, ArtDo, KupOd, myKonta, "", myGrupa, myPodg, "", myBrend, "", "", "", "", "", "", _
                     "", "", Obj, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")
        PolniKoment(Koment)
        ' The subtitle and column base are read from sInfo only after DajKoment and PolniKoment
        ' have run, so these reads must stay after those two calls.
        PodNasl = sInfo(0)
        KoloBaza = sInfo(1)
        Koment3 = Koment1
        Koment4 = Koment2
        ' The procedure takes each yes/no option as a one-character "D" or "N" string, so every
        ' DaNe flag is converted here with "N" as the default.
        Poda = "N" : Podp = "N" : PodGrupa = "N" : Podk = "N" : Podb = "N" : PodLoka = "N"
        PodalSif = "N" : Podan = "N" : PodRazbijSostav = "N"
        ' These starting values are placeholders; every one of them that is later used is
        ' overwritten from the parsed dates below.
        RazPer = 0 : GodDo = 2003 : GodOd = 2003 : MesA = 1 : MesOd = 1 : Mes = 1 : MesAOd = 1
        DenDo = 1 : DenOd = 1 : Den1 = 31 : Den1Od = 31 : RazPeriOd = 0
        If KFOE = DaNe.Da Then Poda = "D"
        If KFPodg = DaNe.Da Then Podp = "D"
        If KFGr = DaNe.Da Then PodGrupa = "D"
        If KFKto = DaNe.Da Then Podk = "D"
        If KFBrand = DaNe.Da Then Podb = "D"
        If KFLok = DaNe.Da Then PodLoka = "D"
        If Danok = DaNe.Da Then Podan = "D"
        If RazbijSostav = DaNe.Da Then PodRazbijSostav = "D"
        If PrikAltSif = DaNe.Da Then PodalSif = "D"

        ' Convert.ToDateTime throws on an empty or unparsable string, so both DatOd and DatDo must
        ' hold valid dates for the report to get past this point.
        GodDo = Convert.ToDateTime(DatDo).Year
        GodOd = Convert.ToDateTime(DatOd).Year
        MesA = Convert.ToDateTime(DatDo).Month
        MesAOd = Convert.ToDateTime(DatOd).Month
        DenDo = Convert.ToDateTime(DatDo).Day
        DenOd = Convert.ToDateTime(DatOd).Day
        ' Mes and MesOd are the two months before the end month, wrapping into the previous year:
        ' end month 1 gives 12 and 11, 2 gives 1 and 12, 5 gives 4 and 3.
        If MesA = 1 Then
            Mes = 12 : MesOd = 11
        ElseIf MesA = 2 Then
            Mes = MesA - 1 : MesOd = 12
        Else
            Mes = MesA - 1 : MesOd = MesA - 2
        End If
        ' DateDiff by month counts calendar-month boundaries crossed, not whole months, so 31 Jan
        ' to 1 Feb already gives 1.
        RazPer = ObjVoInt(DateDiff(DateInterval.Month, Convert.ToDateTime(DatOd), Convert.ToDateTime(DatDo)))
        Den1 = Date.DaysInMonth(GodDo, MesA)
        ' RazPeriOd is the period length in months with fractional ends; "/" yields a Double even
        ' on Integers, so fractions survive. Beyond two boundaries only two months plus the part
        ' of the end month count: 1 Jan to 15 Apr gives 2 + 15/30 = 2.5.
        If RazPer > 2 Then
            RazPeriOd = 2 + DenDo / Den1
        ElseIf RazPer = 0 Then
            Den1Od = Date.DaysInMonth(GodOd, MesAOd)
            RazPeriOd = (DenDo - DenOd) / Den1
        ElseIf RazPer = 1 Then
            Den1Od = Date.DaysInMonth(GodOd, MesAOd)
            RazPeriOd = (Den1Od - DenOd) / Den1Od + DenDo / Den1
        ElseIf RazPer = 2 Then
            If DenOd > DenDo Then
                Den1Od = Date.DaysInMonth(GodOd, MesAOd)
                RazPeriOd = 1 + (Den1Od - DenOd) / Den1Od + DenDo / Den1
            Else
                RazPeriOd = RazPer + DenDo / Den1
            End If
        Else
            If DenOd > DenDo Then RazPer = RazPer - 1
            Den1Od = Date.DaysInMonth(GodOd, MesAOd)
            RazPeriOd = RazPer + (Den1Od - DenOd) / Den1Od + DenDo / Den1
        End If
        If RazPeriOd > 3 Then RazPeriOd -= 1
        ' The command uses the long timeout from TimeOutGolem and is built but not executed here;
        ' running it is left to the report object it is handed to.
        With sp_Proc2
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = sp_Proc
            .Parameters.Clear()
            ' Each optional filter is sent as DBNull when it is exactly "", so a value of spaces
            ' only is sent as is even though the header text above skipped it because it tests the
            ' trimmed value.
            If DatOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_od", Convert.ToDateTime(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_do", Convert.ToDateTime(DatDo)))
            End If
            If KoiOE = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OEProd", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OEProd", KoiOE))
            End If
            ' The KF_ flags are always sent, even when their filter is DBNull, so the procedure
            ' always gets every parameter.
            .Parameters.Add(New SqlClient.SqlParameter("@KF_OE", Poda))
            If KoiOEZal = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OEZal", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OEZal", KoiOEZal))
            End If
            If Podg = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podg))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@KF_Podg", Podp))
            If Gr = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Gr))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@KF_Gr", PodGrupa))
            If Kto = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", Kto))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@KF_Kto", Podk))
            If Brand = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", Brand))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@KF_Brand", Podb))
            If Lok = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lok))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@KF_Lokacija", PodLoka))

            ' Tax and composition options go as "D"/"N" strings; unlike the filters they are never
            ' DBNull.
            .Parameters.Add(New SqlClient.SqlParameter("@SoDanok", Podan))
            .Parameters.Add(New SqlClient.SqlParameter("@RazbijSostav", PodRazbijSostav))

            If TipDokProd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", TipDokProd))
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
            If KupOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", KupOd))
            End If
            If Obj = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", Obj))
            End If
        End With
        ' The report object receives the layout, procedure name, title, subtitle and column base;
        ' the window text repeats the title.
        Dim IzvAnal As New IzvPreglKomerc(cr_Report, sp_Proc, Naslov, PodNasl, KoloBaza)
        IzvAnal.Text = Naslov
        IzvAnal.OutPutNa = EkranPrinter
        ' Only this report sets the orientation; PrintOption is fixed to "L" here.
        IzvAnal.Orientacija = PrintOption
        ' The filled command is handed over before the report-specific setup call and before
        ' Startuvaj, the same order ABCL uses.
        IzvAnal.PostTekRep(sp_Proc2)
        ' Sales analysis gets the alternative-code flag as "D"/"N", while realization gets ZalPal
        ' as the DaNe value itself; both receive the fractional period and the three month numbers
        ' computed above.
        If Realizacija = DaNe.Ne Then
            IzvAnal.AnalProd(RazPeriOd, MesA, Mes, MesOd, Koment3, Koment4, PodalSif)
        Else
            IzvAnal.RealPoProizv(RazPeriOd, MesA, Mes, MesOd, Koment3, Koment4, ZalPal)
        End If
        IzvAnal.Startuvaj()
        ' Output codes other than "E" and "G" start the report without showing the form.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then IzvAnal.Show()

    End Sub 'AnalProd

    'ABC analiza i lager
    Public Shared Sub ABCL(ByVal EkranPrinter As String, ByVal KoiOE As String, ByVal KFOE As DaNe, ByVal KoiOEZal As String, ByVal DatOd As String, _
                            ByVal DatDo As String, ByVal Podg As String, ByVal KFPodg As DaNe, ByVal Gr As String, ByVal KFGr As DaNe, ByVal Kto As String, _
                            ByVal KFKto As DaNe, ByVal Brand As String, ByVal KFBrand As DaNe, ByVal Lok As String, ByVal KFLok As DaNe, _
                            ByVal Danok As DaNe, ByVal RazbijSostav As DaNe, ByVal TipDokProd As String, _
                            ByVal ArtOd As String, ByVal ArtDo As String, ByVal KupOd As String, ByVal Obj As String, _
                            ByVal ZalPal As DaNe, ByVal Stavki As DaNe, ByVal PoKolicina As DaNe)
        ' Mirrors AnalProd's locals, but without the month arithmetic; the period is measured in
        ' whole days instead.
        Dim Koment1, Koment2, Koment3, Koment4, KoloBaza, PodNasl, Naslov As String
        Dim myOE, myOEZal, myBrend, myPodg, myGrupa, myKonta As String
        Dim Poda, Podp, PodGrupa, Podk, Podb, PodLoka, Podan, PodRazbijSostav As String
        Dim sp_Proc2 As New SqlClient.SqlCommand
        Dim sp_Proc, cr_Report As String
        Dim PodStavki, PodKolicini As String
        Dim br_den As Integer
        ' Unlike AnalProd, the procedure and layout are fixed and do not depend on ZalPal, which
        ' this method receives but does not read.
        sp_Proc = "sp_Prodazba_Lager"          'ABC anal
        cr_Report = "crABCLa"                  'ist
        Naslov = "ABC ANALIZA I LAGER"
        ' Both options default to "D" and switch to "N" only when their DaNe flag is Ne, the
        ' opposite default direction from the filter flags below.
        PodKolicini = "D" : PodStavki = "D"
        If Stavki = DaNe.Ne Then PodStavki = "N"
        If PoKolicina = DaNe.Ne Then PodKolicini = "N"
        PodNasl = "" : KoloBaza = "" : Koment3 = "" : Koment4 = ""
        ' Header text is built exactly as in AnalProd: single codes go to DajKoment, lists are
        ' spelled out, and KF flags set to Da add "BEZ ".
        If Trim(KoiOE) <> "" Then
            If KoiOE.IndexOf(",") < 1 Then
                myOE = KoiOE
            Else
                Koment2 = "Org.ed. - promet: " + KoiOE + vbCrLf
            End If
        End If
        If Trim(KoiOEZal) <> "" Then
            Koment2 += "Org.ed. - zaliha: " + KoiOEZal + vbCrLf
        End If
        If Trim(Gr) <> "" Then
            If Gr.IndexOf(",") < 1 Then
                myGrupa = Gr
            Else
                If KFGr = DaNe.Da Then Koment2 += "BEZ "
                Koment2 += "Grupi " + Gr + vbCrLf
            End If
        End If
        If Trim(Podg) <> "" Then
            If Podg.IndexOf(",") < 1 Then
                myPodg = Podg
            Else
                If KFPodg = DaNe.Da Then Koment2 = Koment2 & "BEZ "
                Koment2 += "Podgrupi " + Podg + vbCrLf
            End If
        End If
        If Trim(Brand) <> "" Then
            If Brand.IndexOf(",") < 1 Then
                myBrend = Brand
            Else
                If KFBrand = DaNe.Da Then Koment1 = Koment1 & "BEZ "
                Koment1 = Koment1 + "Brendovi " + Brand + vbCrLf
            End If
        End If
        If Trim(Kto) <> "" Then
            If Kto.IndexOf(",") < 1 Then
                myKonta = Kto
            Else
                If KFKto = DaNe.Da Then Koment1 += "BEZ "
                Koment1 = Koment1 + "Konto " + Kto + vbCrLf
            End If
        End If
        If Danok = DaNe.Da Then
            Koment1 += "SO DDV"
        Else
            Koment1 += "BEZ DDV"
        End If
        ' Same DajKoment call as in AnalProd, so both reports get their header through the same
        ' single-code arguments.
        DajKoment(myOE, myOEZal, "", DatOd, DatDo, ArtOd, ArtDo, KupOd, myKonta, "", myGrupa, myPodg, "", myBrend, "", "", "", "", "", "", _
                     "", "", Obj, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")
        PolniKoment(Koment)

        ' As in AnalProd, sInfo is read only after DajKoment and PolniKoment have run.
        PodNasl = sInfo(0) : KoloBaza = sInfo(1)

        ' The copies, not Koment1/Koment2, receive the interval and quantity lines appended below.
        Koment3 = Koment1
        Koment4 = Koment2

        Poda = "N" : Podp = "N" : PodGrupa = "N" : Podk = "N" : Podb = "N" : PodLoka = "N"
        Podan = "N" : PodRazbijSostav = "N"

        ' The 180 is overwritten by the day count below before it is used.
        br_den = 180
        If KFOE = DaNe.Da Then Poda = "D"
        If KFPodg = DaNe.Da Then Podp = "D"
        If KFGr = DaNe.Da Then PodGrupa = "D"
        If KFKto = DaNe.Da Then Podk = "D"
        If KFBrand = DaNe.Da Then Podb = "D"
        If KFLok = DaNe.Da Then PodLoka = "D"
        If Danok = DaNe.Da Then Podan = "D"
        If RazbijSostav = DaNe.Da Then PodRazbijSostav = "D"
        ' DateDiff by day counts days between the dates without the end day, so 1 Jan to 30 Jun in
        ' a non-leap year gives 180; as in AnalProd, an empty or unparsable date throws here.
        br_den = ObjVoInt(DateDiff(DateInterval.Day, Convert.ToDateTime(DatOd), Convert.ToDateTime(DatDo)))
        ' The day count is shown in the header and is also passed to ABCLa below.
        Koment3 += vbCrLf + "Vremenski interval od " + ObjVoStr(br_den) + " dena"
        ' Koment4 records whether the analysis is by quantity or by value, matching the
        ' PodKolicini flag passed to ABCLa.
        If PoKolicina = DaNe.Da Then
            Koment4 += vbCrLf + "KOLI^INSKI"
        Else
            Koment4 += vbCrLf + "VREDNOSNO"
        End If
        ' The parameter list matches AnalProd's; the Stavki and PoKolicina choices are not sent to
        ' the procedure but given to ABCLa.
        With sp_Proc2
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = sp_Proc
            .Parameters.Clear()
            If DatOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_od", Convert.ToDateTime(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_do", Convert.ToDateTime(DatDo)))
            End If
            If KoiOE = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OEProd", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OEProd", KoiOE))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@KF_OE", Poda))
            If KoiOEZal = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OEZal", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OEZal", KoiOEZal))
            End If
            If Podg = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podg))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@KF_Podg", Podp))
            If Gr = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Gr))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@KF_Gr", PodGrupa))
            If Kto = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", Kto))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@KF_Kto", Podk))
            If Brand = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", Brand))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@KF_Brand", Podb))
            If Lok = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lok))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@KF_Lokacija", PodLoka))
            .Parameters.Add(New SqlClient.SqlParameter("@SoDanok", Podan))
            .Parameters.Add(New SqlClient.SqlParameter("@RazbijSostav", PodRazbijSostav))
            If TipDokProd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", TipDokProd))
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
            If KupOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", KupOd))
            End If
            If Obj = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", Obj))
            End If
        End With

        ' No orientation is set here, unlike in AnalProd.
        Dim IzvAnal As New IzvPreglKomerc(cr_Report, sp_Proc, Naslov, PodNasl, KoloBaza)
        IzvAnal.Text = Naslov
        IzvAnal.OutPutNa = EkranPrinter
        IzvAnal.PostTekRep(sp_Proc2)
        ' ABCLa receives the item and quantity flags as "D"/"N" strings, the day count and the two
        ' header text blocks.
        IzvAnal.ABCLa(PodStavki, br_den, Koment3, Koment4, PodKolicini)
        IzvAnal.Startuvaj()
        ' As in AnalProd, the form is shown only for output "E" or "G".
        If EkranPrinter = "E" Or EkranPrinter = "G" Then IzvAnal.Show()
    End Sub
End Class
