' Builds and launches one of several commercial reports (ABC analysis, achieved price difference,
' zero sales, and sales by supplier) from a large set of filter arguments. KojReport, and for some
' kinds KojABC, RazlC_Grp or PrikRazl, choose the report layout, stored procedure, title and page
' orientation. Filter values then become header text, and each DaNe flag becomes a "D"/"N" code. A
' SqlCommand is filled with the parameter set for that report kind. DajKoment and PolniKoment must
' run before sInfo is read for the header lines, and PostTekRep must receive the command before
' the report-specific calls and Startuvaj.
Imports System.Data.SqlClient

Partial Public Class IzvKomerc

    ''' <summary>
    ''' Almost every string argument treats "" as "no filter" and sends DBNull for it. KojReport
    ''' should be "abc", "razlceni", "nulaprod" or "ProdPoDob". For any other value the defaults
    ''' below stay in place, and the command reaches the report with no parameters, because neither
    ''' branch of the With block matches.
    ''' </summary>
    Public Shared Sub ABC(ByVal EkranPrinter As String, ByVal KoiOE As String, ByVal KFOE As DaNe, ByVal DatOd As String, ByVal DatDo As String, ByVal Podg As String, ByVal KFPodg As DaNe, _
    ByVal Gr As String, ByVal KFGr As DaNe, ByVal Kto As String, ByVal KFKto As DaNe, ByVal Brand As String, ByVal KFBrand As DaNe, _
    ByVal Lok As String, ByVal KFLok As DaNe, ByVal Danok As DaNe, ByVal Neg As DaNe, ByVal TekZal As DaNe, ByVal KojReport As String, ByVal KojABC As String, _
    ByVal PoProdVred As DaNe, ByVal KojaCena As KojaCena, ByVal KolkuZapisi As Integer, ByVal SirKol As String, ByVal DenaZalNazad As Integer, ByVal TipDokProd As String, _
    ByVal KtoArt As String, ByVal KFKtoArt As DaNe, ByVal VklNulaProd As DaNe, ByVal Komint As String, ByVal SifObj As String, ByVal VklFinRazl As DaNe, _
    ByVal ADrugo1 As String, ByVal ADrugo2 As String, ByVal ADrugo3 As String, ByVal ADrugo4 As String, ByVal ADrugo5 As String, ByVal DatNabOd As String, ByVal DatNabDo As String, _
    ByVal PrethBaza As String, ByVal PrikRazl As DaNe, ByVal KDrugo1 As String, ByVal KDrugo2 As String, ByVal KDrugo3 As String, _
    ByVal KDrugo4 As String, ByVal KDrugo5 As String, ByVal KDrugo6 As String, ByVal KDrugo7 As String, ByVal Pat As String, _
    ByVal KomercKako As String, ByVal ArtOd As String, ByVal ArtDo As String, ByVal RazlC_Grp As GrupirajPo, ByVal pomRepTitle As String, _
    ByVal DobOdKAtart As DaNe, ByVal Div As String, ByVal DenZal As Decimal, ByVal Zaokr As Decimal, ByVal Grupiranje As String, Optional ByVal ZBrand As String = "")
        Dim sK, Brendovi, CenaOutPut As String
        Dim sql As New SqlCommand
        Dim DajPodelArt As String
        Dim DatOdI, DatDoI As Date
        Dim DobavOd, Grupi As String

        Dim Izv As IzvPreglKomerc
        Dim Gru, IskluciKup, sKFBrand, sKFLok, sKFGr, sKFKto, sKFKtoArt, sKFOE, sKFPodg, sI, RepTitle, NegZal, PrikaziSto, OrgEDOE As String
        Dim OrgEdZaNabCeni As Integer
        Dim GreskaR As Greski

        Dim Podgr, sOrg, RptSP As String
        ' These defaults last only when KojReport matches no branch, since every one of the four
        ' branches assigns RptName, RptSP and RepTitle.
        Dim RptName As String = "crAbcILager"
        RptSP = "sp_NulaProd"
        RepTitle = "ABC I LAGER"

        Dim KojaCenaKod, SoDanok, SoFinRazl As String
        ' Becomes Izv.Orientacija at the end; the branches below set it to "P" or "L".
        Dim PoAdresa As String = "P"
        ' Sent as @IskluciKup only for "nulaprod" and "abc", with an empty setting sent as DBNull.
        IskluciKup = TekParam.ZemiStr("IskluciKupProdazba")
        Dim DajDodLogBaranje, NulaProd, TekZaliha As String
        ' TipDokPriem and OrgEdZaNabCeni are sent only for "nulaprod", and only when positive;
        ' zero or a negative value leaves the parameter off the command.
        Dim TipDokPriem As Integer = TekParam.ZemiInt("TipDokPriem")
        OrgEdZaNabCeni = TekParam.ZemiInt("OrgEdZaNabCeni")

        ' Both dates are parsed here for every report kind, but only the ABC path uses the parsed
        ' values, passing them to Izv.ABC near the end.
        DatOdI = Convert.ToDateTime(DatOd)
        DatDoI = Convert.ToDateTime(DatDo)

        ' NulaProd changes to "N" only in the ABC branch, and only when VklNulaProd is Ne.
        NulaProd = "D"
        ' SoFinRazl is the only flag with a "D" default; it becomes "N" further down only when
        ' VklFinRazl is Ne.
        SoFinRazl = "D"
        ' "O" survives only outside "nulaprod", or inside it when KojaCena is none of the six
        ' price kinds tested below.
        KojaCenaKod = "O"
        ' IIf returns Object, so the "K" or "S" result goes through Konv.ObjVoStr. It is sent as
        ' @DobavOd for ProdPoDob, and for ABC layouts other than the two ObrDen ones.
        DobavOd = Konv.ObjVoStr(IIf(DobOdKAtart = DaNe.Da, "K", "S"))
        ' PrikaziSto changes to "O" only for crAbcObrDenMarket, and is sent only for the two
        ' ObrDen layouts.
        PrikaziSto = "K"
        ' Passed to Izv.GrpBy only for "razlceni" or "nulaprod" with a grouping other than
        ' PoNisto. A grouping that no branch maps keeps "D": for example, razlceni grouped PoGrupa
        ' still calls GrpBy("D").
        DajDodLogBaranje = "D"
        ' For ungrouped "nulaprod" this empty string is sent as-is for @DajPodelArt, not as
        ' DBNull.
        DajPodelArt = ""

        ' In the ABC branch KojABC is used directly as the report name. Only crAbcILager is
        ' landscape; the two ObrDen layouts switch to the per-partner procedure.
        If KojReport = "abc" Then
            RepTitle = "ABC ANALIZA I LAGER"
            RptSP = "sp_Analiza_ABC"
            RptName = KojABC
            If KojABC = "crAbcILager" Then
                PoAdresa = "L"
            ElseIf KojABC = "crAbcObrDenKomint" Then
                PoAdresa = "P"
                RptSP = "sp_Analiza_ABC_Komint_Oe"
                RepTitle = "PREGLED NA OBRT VO DENOVI PO KOMINTENTI"
            ElseIf KojABC = "crAbcObrDenMarket" Then
                PoAdresa = "P"
                RptSP = "sp_Analiza_ABC_Komint_Oe"
                PrikaziSto = "O"
                RepTitle = "PREGLED NA OBRT VO DENOVI PO MARKETI"
            Else
                PoAdresa = "P"
            End If

            ' Only the ABC procedure receives this value, as @So_NulaProd.
            If VklNulaProd = DaNe.Ne Then
                NulaProd = "N"
            End If

        ElseIf KojReport = "razlceni" Then
            RptName = KojABC
            RptSP = "sp_ORC"
            RepTitle = "OSTVARENA RAZLIKA VO CENI"

            If RptName = "crGRazlCena" Then
                PoAdresa = "P"
            Else
                PoAdresa = "L"
            End If

            If RazlC_Grp = GrupirajPo.PoBrand Then
                DajDodLogBaranje = "B"
            ElseIf RazlC_Grp = GrupirajPo.PoKomintStavr Then
                DajDodLogBaranje = "S"
            End If

            If RazlC_Grp <> GrupirajPo.PoNisto Then
                PoAdresa = "P"
            End If

        ElseIf KojReport = "nulaprod" Then

            RptSP = "sp_NulaProd"
            If RazlC_Grp <> GrupirajPo.PoNisto Then
                RptName = "crNulaProdGrp"
                If RazlC_Grp = GrupirajPo.PoBrand Then
                    DajDodLogBaranje = "B"
                ElseIf RazlC_Grp = GrupirajPo.PoZBrend Then
                    DajDodLogBaranje = "Z"
                ElseIf RazlC_Grp = GrupirajPo.PoPodgrupa Then
                    DajDodLogBaranje = "P"
                ElseIf RazlC_Grp = GrupirajPo.PoGrupa Then
                    DajDodLogBaranje = "G"
                ElseIf RazlC_Grp = GrupirajPo.PoKomint Then
                    DajDodLogBaranje = "D"
                End If

                DajPodelArt = "D"
            Else
                RptName = "crNulaProd"
            End If

            ' A caller-supplied title, trimmed, replaces the built-in one whenever it is not
            ' blank.
            If pomRepTitle.Trim <> "" Then
                RepTitle = pomRepTitle.Trim
            Else
                RepTitle = "IZVE[TAJ ZA NULA PRODA@BA"
            End If

            PoAdresa = "P"

        ElseIf KojReport = "ProdPoDob" Then
            If PrikRazl = DaNe.Da Then
                RptName = "crProdPoDobSoRazl"
                RptSP = "sp_ProdPoDob_Sporedba"
            Else
                RptName = "crProdPoDob"
                RptSP = "sp_ProdPoDob"
            End If

            RepTitle = "PREGLED NA PRODA@BA PO DOBAVUVA^I"
            PoAdresa = "P"
        End If

        sI = ""
        sK = ""

        ' IndexOf(",") < 1 holds when there is no comma (-1) or the comma is the first character
        ' (0). So "12" goes to OrgEDOE, "12,15" goes to sOrg, and ",15" also goes to OrgEDOE. Both
        ' variables feed only DajKoment; the raw KoiOE is what gets sent to SQL.
        If Trim(KoiOE) <> "" Then
            If KoiOE.IndexOf(",") < 1 Then
                OrgEDOE = KoiOE
            Else
                sOrg = KoiOE
            End If
        End If

        ' Grupi collects header text for multi-value filters only, while single values go to Gru,
        ' Podgr and Brendovi for DajKoment. A KF flag of Da prefixes "BEZ ", so Gr "1,2" with KFGr
        ' Da adds "BEZ Grupi 1,2 ".
        Grupi = ""

        If Trim(Gr) <> "" Then
            If Gr.IndexOf(",") < 1 Then
                Gru = Gr
            Else
                If KFGr = DaNe.Da Then
                    Grupi = Grupi & "BEZ "
                End If

                Grupi = Grupi & "Grupi " + Gr + " "
            End If
        End If

        ' Same single-versus-list split as the group filter, appending to the same Grupi text
        ' after any group part.
        If Trim(Podg) <> "" Then
            If Podg.IndexOf(",") < 1 Then
                Podgr = Podg
            Else
                If KFPodg = DaNe.Da Then
                    Grupi = Grupi & "BEZ "
                End If
                Grupi = Grupi & "Podgrupi " + Podg + " "
            End If
        End If

        ' The same split again for brands; with several list filters, Grupi holds them in group,
        ' subgroup, brand order.
        If Trim(Brand) <> "" Then
            If Brand.IndexOf(",") < 1 Then
                Brendovi = Brand
            Else
                If KFBrand = DaNe.Da Then
                    Grupi = Grupi & "BEZ "
                End If
                Grupi = Grupi & "Brendovi " + Brand + " "
            End If
        End If

        ' Only the zero-sales report names the chosen price kind, and it also sets the KojaCenaKod
        ' that is sent as @KojaCena. Every other report gets just a with-tax or without-tax label.
        If KojReport = "nulaprod" Then
            If KojaCena = WTrgP.KojaCena.Kataloska Then
                If Danok = DaNe.Da Then
                    ' The JazikIzv setting changes the label only for catalog prices with tax;
                    ' every other label is fixed.
                    If Zemi.ZemiKonfig("JazikIzv") = "HR" Then
                        CenaOutPut = "KATALOG CIJENE S PDV-OM"
                    Else
                        CenaOutPut = "KATALO[KI CENI SO DDV"
                    End If
                Else
                    CenaOutPut = "KATALO[KI CENI BEZ DDV"
                End If
                KojaCenaKod = "N"
            ElseIf KojaCena = WTrgP.KojaCena.NabCena Then
                If Danok = DaNe.Da Then
                    CenaOutPut = "NABAVNI CENI SO DDV"
                Else
                    CenaOutPut = "NABAVNI CENI BEZ DDV"
                End If
                KojaCenaKod = "D"
            ElseIf KojaCena = WTrgP.KojaCena.MalCena Then
                ' The retail, cash, special and contract price labels come from captions in
                ' TekParam instead of fixed text, trimmed.
                CenaOutPut = TekParam.CenaNaslov2.ToString.Trim
                KojaCenaKod = "M"
            ElseIf KojaCena = WTrgP.KojaCena.GotCena Then
                CenaOutPut = TekParam.CenaNaslov3.ToString.Trim
                KojaCenaKod = "G"
            ElseIf KojaCena = WTrgP.KojaCena.SpeCena Then
                CenaOutPut = TekParam.CenaNaslovSpe.ToString.Trim
                KojaCenaKod = "S"
            ElseIf KojaCena = WTrgP.KojaCena.DogCena Then
                CenaOutPut = TekParam.CenaNaslov1.ToString.Trim
                KojaCenaKod = "C"
            End If
        Else
            If Danok = DaNe.Da Then
                CenaOutPut = "CENI SO DDV"
            Else
                CenaOutPut = "CENI BEZ DDV"
            End If
        End If

        ' For ABC, the current-stock option is announced by appending to the price label, which
        ' ends up on the first header line.
        If KojReport = "abc" Then
            If TekZal = DaNe.Da Then
                CenaOutPut = CenaOutPut & "   TEKOVNA ZALIHA"
            End If
        End If

        ' DajKoment takes its arguments by position. Only the zero-sales report passes the article
        ' range, KDrugo1 to KDrugo5, Pat, SifObj and KomercKako; the other reports pass blanks in
        ' those slots, so the argument order must be kept.
        If KojReport = "nulaprod" Then
            DajKoment(OrgEDOE, sOrg, "", DatOd, DatDo, ArtOd, ArtDo, Kto, Komint, "", Gru, Podgr, "", Brendovi, KDrugo1, KDrugo2, KDrugo3, KDrugo4, KDrugo5, "", "", Pat, SifObj, "", "", "", "", "", "", _
                 "", "", "", TipDokProd, "", "", "", KomercKako, "", "")
        Else
            DajKoment(OrgEDOE, sOrg, "", DatOd, DatDo, "", "", Kto, Komint, "", Gru, Podgr, "", Brendovi, "", "", "", "", "", "", "", _
                 "", "", "", "", "", "", "", "", _
                 "", "", "", TipDokProd, "", "", "", "", "", "")
        End If

        ' Runs after DajKoment and before sInfo is read on the next lines, so this order has to
        ' stay.
        PolniKoment(Koment)

        ' The first header line is sInfo(0) plus the price label, and the second is sInfo(1) plus
        ' the multi-value filter text. Both are trimmed when passed to IzvPreglKomerc.
        sI = sInfo(0) + "    " + CenaOutPut
        sK = sInfo(1) + "    " + Grupi

        Dim Divizija As BazaDivizii

        ' When the division code loads as an existing record, its code and Ime go on a new line of
        ' the second header. If loading fails, the header stays unchanged; GreskaR is not
        ' inspected here.
        If Div <> "" Then
            Divizija = New BazaDivizii

            If Divizija.Podigni(Div, PodigniOpcii.Postoecki, GreskaR) Then
                sK = sK + vbCrLf + Div + " " + Divizija.Ime
            End If
        End If

        ' Every flag starts as "N", so any DaNe value other than Da produces "N"; only an explicit
        ' Da turns a flag into "D".
        sKFOE = "N"
        sKFPodg = "N"
        sKFGr = "N"
        sKFKto = "N"
        sKFKtoArt = "N"
        sKFBrand = "N"
        sKFLok = "N"
        SoDanok = "N"
        NegZal = "N"
        TekZaliha = "N"

        If KFOE = DaNe.Da Then
            sKFOE = "D"
        End If
        If KFPodg = DaNe.Da Then
            sKFPodg = "D"
        End If
        If KFGr = DaNe.Da Then
            sKFGr = "D"
        End If
        If KFKto = DaNe.Da Then
            sKFKto = "D"
        End If
        If KFKtoArt = DaNe.Da Then
            sKFKtoArt = "D"
        End If
        If KFBrand = DaNe.Da Then
            sKFBrand = "D"
        End If
        If KFLok = DaNe.Da Then
            sKFLok = "D"
        End If
        If Danok = DaNe.Da Then
            SoDanok = "D"
        End If
        If Neg = DaNe.Da Then
            NegZal = "D"
        End If
        If TekZal = DaNe.Da Then
            TekZaliha = "D"
        End If
        If VklFinRazl = DaNe.Ne Then
            SoFinRazl = "N"
        End If

        ' The command runs on the shared modPrv.cn connection with the long timeout from TekOpc.
        ' As a stored procedure it binds parameters by name, so each name must match the procedure
        ' that RptSP selected.
        With sql
            .Connection = modPrv.cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = RptSP
            .Parameters.Clear()

            ' ABC, ProdPoDob and zero sales share this block of common filters. The
            ' price-difference report uses different names for the same filters in its own branch
            ' below.
            If KojReport = "abc" Or KojReport = "ProdPoDob" Or KojReport = "nulaprod" Then
                ' This pattern repeats for every optional filter: an empty string becomes DBNull,
                ' and otherwise the value is sent, converted to a date or integer where the
                ' procedure needs one.
                If DatOd = "" Then
                    .Parameters.Add(New SqlParameter("@Datum_od", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Datum_od", Convert.ToDateTime(DatOd)))
                End If
                If DatDo = "" Then
                    .Parameters.Add(New SqlParameter("@Datum_do", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Datum_do", Convert.ToDateTime(DatDo)))
                End If
                If KoiOE = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_OE", KoiOE))
                End If
                .Parameters.Add(New SqlParameter("@KF_OE", sKFOE))
                If Podg = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Podg", Podg))
                End If
                .Parameters.Add(New SqlParameter("@KF_Podg", sKFPodg))
                If Gr = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Gr", Gr))
                End If
                .Parameters.Add(New SqlParameter("@KF_Gr", sKFGr))
                If Kto = "" Then
                    .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Kto", Kto))
                End If
                .Parameters.Add(New SqlParameter("@KF_Kto", sKFKto))
                If Brand = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Brand", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Brand", Brand))
                End If
                .Parameters.Add(New SqlParameter("@KF_Brand", sKFBrand))
                If Lok = "" Then
                    .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Lokacija", Lok))
                End If
                .Parameters.Add(New SqlParameter("@KF_Lokacija", sKFLok))
                .Parameters.Add(New SqlParameter("@SoDanok", SoDanok))

                ' The negative-stock and current-stock flags reach only the ABC procedures.
                If Not KojReport = "ProdPoDob" And Not KojReport = "nulaprod" Then
                    .Parameters.Add(New SqlParameter("@NegZalihaKako0", NegZal))
                    .Parameters.Add(New SqlParameter("@TekZaliha", TekZaliha))
                End If

                ' Both these report kinds take the excluded-customer setting and the sales
                ' document type; ProdPoDob receives the document type below under @Sifra_Dok
                ' instead.
                If KojReport = "nulaprod" Or KojReport = "abc" Then
                    .Parameters.Add(New SqlParameter("@IskluciKup", IIf(IskluciKup = "", DBNull.Value, IskluciKup)))
                    If TipDokProd <> "" Then
                        .Parameters.Add(New SqlParameter("@TipDokProd", TipDokProd))
                    Else
                        .Parameters.Add(New SqlParameter("@TipDokProd", DBNull.Value))
                    End If
                End If

                ' Parameters below are for sp_NulaProd only, including the stock look-back days,
                ' the purchase date range, article range, KPod1-7, Pat, KomercKako, Div, Komint,
                ' SifObj and ZBrand.
                If KojReport = "nulaprod" Then
                    .Parameters.Add(New SqlParameter("@DajPodelArt", DajPodelArt))
                    .Parameters.Add(New SqlParameter("@KojaCena", KojaCenaKod))
                    If OrgEdZaNabCeni > 0 Then
                        .Parameters.Add(New SqlParameter("@OrgEdZaNabCeni", OrgEdZaNabCeni))
                    End If
                    If TipDokPriem > 0 Then
                        ' CObj makes VB pick the SqlParameter(String, Object) constructor, so
                        ' the number is sent as a value and is not taken as a SqlDbType. The
                        ' value sent is the TipDokPriem setting whenever that setting is
                        ' positive.
                        .Parameters.Add(New SqlParameter("@TipDokPriem", CObj(TipDokPriem)))
                    End If
                    ' DenaZalNazad is always sent, so zero is passed as 0 and not as DBNull.
                    .Parameters.Add(New SqlParameter("@PredDenaZaZal", DenaZalNazad))
                    If KtoArt = "" Then
                        .Parameters.Add(New SqlParameter("@KtoOdArt", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@KtoOdArt", KtoArt))
                    End If
                    .Parameters.Add(New SqlParameter("@KF_KtoOdArt", sKFKtoArt))
                    If DatNabOd = "" Then
                        .Parameters.Add(New SqlParameter("@DatumNabod", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@DatumNabod", Convert.ToDateTime(DatNabOd)))
                    End If
                    If DatNabDo = "" Then
                        .Parameters.Add(New SqlParameter("@DatumNabdo", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@DatumNabdo", Convert.ToDateTime(DatNabDo)))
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
                    ' IIf evaluates both branches, so Konv.ObjVoInt also runs on an empty KDrugo
                    ' value. Its result is then discarded in favour of DBNull.
                    .Parameters.Add(New SqlParameter("@KPod1", IIf(KDrugo1 = "", DBNull.Value, Konv.ObjVoInt(KDrugo1))))
                    .Parameters.Add(New SqlParameter("@KPod2", IIf(KDrugo2 = "", DBNull.Value, Konv.ObjVoInt(KDrugo2))))
                    .Parameters.Add(New SqlParameter("@KPod3", IIf(KDrugo3 = "", DBNull.Value, Konv.ObjVoInt(KDrugo3))))
                    .Parameters.Add(New SqlParameter("@KPod4", IIf(KDrugo4 = "", DBNull.Value, Konv.ObjVoInt(KDrugo4))))
                    .Parameters.Add(New SqlParameter("@KPod5", IIf(KDrugo5 = "", DBNull.Value, Konv.ObjVoInt(KDrugo5))))
                    .Parameters.Add(New SqlParameter("@KPod6", IIf(KDrugo6 = "", DBNull.Value, Konv.ObjVoInt(KDrugo6))))
                    .Parameters.Add(New SqlParameter("@KPod7", IIf(KDrugo7 = "", DBNull.Value, Konv.ObjVoInt(KDrugo7))))
                    If Pat = "" Then
                        .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))
                    End If
                    ' KomercKako is sent even when empty, as an empty string instead of DBNull.
                    .Parameters.Add(New SqlParameter("@KomercKako", KomercKako))
                    .Parameters.Add(New SqlParameter("@Sifra_Div", IIf(Div = "", DBNull.Value, Konv.ObjVoInt(Div))))
                    If Komint = "" Then
                        .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Sifra_Kup", Komint))
                    End If
                    If SifObj = "" Then
                        .Parameters.Add(New SqlParameter("@Sifra_Obj", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Sifra_Obj", Konv.ObjVoInt(SifObj)))
                    End If
                    ' ZBrand is the optional last argument; its "" default makes the procedure
                    ' receive DBNull.
                    If ZBrand = "" Then
                        .Parameters.Add(New SqlParameter("@Sifra_ZBrand", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Sifra_ZBrand", Konv.ObjVoInt(ZBrand)))
                    End If
                End If

                ' For ABC, a non-positive KolkuZapisi sends DBNull for @Kolku. Output "G" adds the
                ' stock-days value and @DaliXML "G". The ObrDen layouts get @PrikaziSto where the
                ' others get @DobavOd.
                If KojReport = "abc" Then
                    .Parameters.Add(New SqlParameter("@Kolku", IIf(KolkuZapisi > 0, KolkuZapisi, DBNull.Value)))
                    .Parameters.Add(New SqlParameter("@So_NulaProd", NulaProd))
                    If EkranPrinter = "G" Then
                        .Parameters.Add(New SqlParameter("@DenZal", DenZal))
                        .Parameters.Add(New SqlParameter("@DaliXML", "G"))
                    End If
                    If KojABC = "crAbcObrDenKomint" OrElse KojABC = "crAbcObrDenMarket" Then
                        .Parameters.Add(New SqlParameter("@PrikaziSto", PrikaziSto))
                    Else
                        .Parameters.Add(New SqlParameter("@DobavOd", DobavOd))
                    End If
                ElseIf KojReport = "ProdPoDob" Then
                    If TipDokProd <> "" Then
                        .Parameters.Add(New SqlParameter("@Sifra_Dok", TipDokProd))
                    Else
                        .Parameters.Add(New SqlParameter("@Sifra_Dok", DBNull.Value))
                    End If
                    If ADrugo1 = "" Then
                        .Parameters.Add(New SqlParameter("@ADrugo1", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@ADrugo1", Konv.ObjVoInt(ADrugo1)))
                    End If
                    If ADrugo2 = "" Then
                        .Parameters.Add(New SqlParameter("@ADrugo2", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@ADrugo2", Konv.ObjVoInt(ADrugo2)))
                    End If
                    If ADrugo3 = "" Then
                        .Parameters.Add(New SqlParameter("@ADrugo3", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@ADrugo3", Konv.ObjVoInt(ADrugo3)))
                    End If
                    If ADrugo4 = "" Then
                        .Parameters.Add(New SqlParameter("@ADrugo4", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@ADrugo4", Konv.ObjVoInt(ADrugo4)))
                    End If
                    If ADrugo5 = "" Then
                        .Parameters.Add(New SqlParameter("@ADrugo5", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@ADrugo5", Konv.ObjVoInt(ADrugo5)))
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
                    .Parameters.Add(New SqlParameter("@DobavOd", DobavOd))
                    .Parameters.Add(New SqlParameter("@SoFinRazl", SoFinRazl))
                    If RptSP = "sp_ProdPoDob_Sporedba" AndAlso Grupiranje <> "" Then
                        .Parameters.Add(New SqlParameter("@Grupiranje", Grupiranje))
                    End If
                End If

                ' The previous-database name goes to the ABC and supplier procedures, with DBNull
                ' when blank.
                If KojReport = "ProdPoDob" Or KojReport = "abc" Then
                    If PrethBaza <> "" Then
                        .Parameters.Add(New SqlParameter("@BazaPreth", PrethBaza))
                    Else
                        .Parameters.Add(New SqlParameter("@BazaPreth", DBNull.Value))
                    End If
                End If

            ElseIf KojReport = "razlceni" Then
                .Parameters.Add(New SqlParameter("@APG", "A"))
                .Parameters.Add(New SqlParameter("@SoFinRazl", SoFinRazl))
                If DatOd = "" Then
                    .Parameters.Add(New SqlParameter("@Datum_od", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Datum_od", Convert.ToDateTime(DatOd)))
                End If
                If DatDo = "" Then
                    .Parameters.Add(New SqlParameter("@Datum_do", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Datum_do", Convert.ToDateTime(DatDo)))
                End If
                If KoiOE = "" Then
                    .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
                End If
                If sKFOE = "" Then
                    .Parameters.Add(New SqlParameter("@KFKoiOE", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KFKoiOE", sKFOE))
                End If
                If Podg = "" Then
                    .Parameters.Add(New SqlParameter("@KoiPodg", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KoiPodg", Podg))
                End If
                If sKFPodg = "" Then
                    .Parameters.Add(New SqlParameter("@KFKoiPodg", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KFKoiPodg", sKFPodg))
                End If
                If Gr = "" Then
                    .Parameters.Add(New SqlParameter("@KoiGr", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KoiGr", Gr))
                End If
                If sKFGr = "" Then
                    .Parameters.Add(New SqlParameter("@KFKoiGr", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KFKoiGr", sKFGr))
                End If
                If Kto = "" Then
                    .Parameters.Add(New SqlParameter("@KoiKta", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KoiKta", Kto))
                End If
                If sKFKto = "" Then
                    .Parameters.Add(New SqlParameter("@KFKoiKta", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KFKoiKta", sKFKto))
                End If
                If Brand = "" Then
                    .Parameters.Add(New SqlParameter("@KoiBrand", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KoiBrand", Brand))
                End If
                If sKFBrand = "" Then
                    .Parameters.Add(New SqlParameter("@KFKoiBrand", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KFKoiBrand", sKFBrand))
                End If
                If Lok = "" Then
                    .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Lokacija", Lok))
                End If
                .Parameters.Add(New SqlParameter("@SoDDV", SoDanok))
                If Komint = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", Komint))
                End If
                If SifObj = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Obj", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Obj", Konv.ObjVoInt(SifObj)))
                End If
                If ADrugo1 = "" Then
                    .Parameters.Add(New SqlParameter("@ADrugo1", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@ADrugo1", Konv.ObjVoInt(ADrugo1)))
                End If
                If ADrugo2 = "" Then
                    .Parameters.Add(New SqlParameter("@ADrugo2", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@ADrugo2", Konv.ObjVoInt(ADrugo2)))
                End If
                If ADrugo3 = "" Then
                    .Parameters.Add(New SqlParameter("@ADrugo3", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@ADrugo3", Konv.ObjVoInt(ADrugo3)))
                End If
                If ADrugo4 = "" Then
                    .Parameters.Add(New SqlParameter("@ADrugo4", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@ADrugo4", Konv.ObjVoInt(ADrugo4)))
                End If
                If ADrugo5 = "" Then
                    .Parameters.Add(New SqlParameter("@ADrugo5", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@ADrugo5", Konv.ObjVoInt(ADrugo5)))
                End If
                If TipDokProd <> "" Then
                    .Parameters.Add(New SqlParameter("@TipDokProd", TipDokProd))
                Else
                    .Parameters.Add(New SqlParameter("@TipDokProd", DBNull.Value))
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
            End If
        End With

        ' The report object receives the layout, procedure, title and trimmed header lines.
        ' PostTekRep hands it the finished command before any report-specific setting is applied.
        Izv = New IzvPreglKomerc(RptName, RptSP, RepTitle, sI.Trim, sK.Trim)
        Izv.Text = RepTitle
        Izv.OutPutNa = EkranPrinter
        Izv.Orientacija = PoAdresa
        Izv.PostTekRep(sql)

        ' For ABC, the Excel column width comes from SirKol, defaulting to 4000 when blank.
        ' Convert.ToInt32 throws if SirKol is not numeric.
        If KojReport = "abc" Then
            If SirKol <> "" Then
                Izv.FixSirKolExcel = Convert.ToInt32(SirKol)
            Else
                Izv.FixSirKolExcel = 4000
            End If
            Izv.ABC(DatOdI, DatDoI, KojReport, DenZal, Zaokr)
        ElseIf KojReport = "ProdPoDob" Then
            Izv.ProdPoDob(PoProdVred)
            If RptSP = "sp_ProdPoDob_Sporedba" Then
                Izv.Grupiranje(Grupiranje)
            End If
        ElseIf KojReport = "razlceni" OrElse KojReport = "nulaprod" Then
            If RazlC_Grp <> GrupirajPo.PoNisto Then
                Izv.GrpBy(DajDodLogBaranje)
            End If
        End If

        ' Startuvaj runs after every setting and the command are in place.
        Izv.Startuvaj()

        ' Only screen ("E") and "G" output open the report window; any other EkranPrinter value is
        ' not shown.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Izv.Show()
        End If

    End Sub

End Class
