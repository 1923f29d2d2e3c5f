' Prepares and opens a commercial order report. The many filter arguments and enum options are
' turned into short code strings. Two title texts are built from names looked up for the given
' stock units, supplier account, division and Drugo codes. A stored-procedure SqlCommand is filled
' with one parameter per filter, using DBNull for empty ones. The command, report name, titles,
' descriptions and grid settings go to one IzvPreglKomerc instance, whose PostTekRep, PodgNarac
' and Startuvaj are then called in that order.
Imports WTrgP.modPrv
Imports System.Data.SqlClient
Partial Public Class IzvKomerc

    '+ Podgotvi Naracki
    Public Shared Sub PodgNarac(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal KoiOrgEd As String, ByVal OrgEd1 As String, ByVal OrgEd2 As String, ByVal OrgEd3 As String, ByVal DatOd As String, ByVal DatDo As String, ByVal ArtOd As String, ByVal ArtDo As String, ByVal KupOd As String, ByVal KupDo As String, ByVal Podred As PodreduvanjeKomerc, ByVal Konto As String, ByVal Grupa As String, ByVal Podgr As String, ByVal Lokac As String, ByVal TipKup As String, ByVal KomObj As KomintObjekt, ByVal Brand As String, ByVal ZbBrand As DaNe, ByVal KojaGOrgEd As String, ByVal Pod1 As String, ByVal Pod2 As String, ByVal Razbij As DaNe, ByVal ZBrand As String, ByVal GridGrOrgEd As String, ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, ByVal SifTip As String, ByVal Regioni As String, ByVal GrpBy As GrupirajPo, ByVal NaEkran As DaNe, ByVal ProdOd As String, ByVal ProdDo As String, ByVal KojIzv As KakovReport, ByVal Iskluci As DaNe, ByVal ArtSoProm As DaNe, ByVal PrikOptZal As DaNe, _
    ByVal Div As String, ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, ByVal Drugo5 As String, ByVal Drugo6 As String, ByVal Drugo7 As String, ByVal ParalBaza As String, ByVal PrikProdZal As DaNe, ByVal Asortiman As String)
        ' The command is only configured in this method; it is never executed here but handed to
        ' x.PostTekRep at the end.
        Dim cmd As New SqlClient.SqlCommand
        Dim x As IzvPreglKomerc
        Dim xopisi As IzvPreglOpisi
        Dim Nasl1 As String
        Dim Nasl2 As String
        Dim KoiNaslov_s As String
        Dim By As String
        Dim Podredi As String
        Dim KomObj_s As String
        ' Passed as an argument to IzvPreglOpisi.PopolniOpisi and afterwards assigned to
        ' x.FlaOpisi.
        Dim flaOpisi() As String
        Dim g As Greski

        Dim txtTop12 As String, stTopLista As String, KoiNaslov As String, VlPodGr As String
        Dim Razb As String, StoSO As String, TopExp As String, Iskl As String, _
        DVal As String, KoiBrand As String

        ' Defaults for the Standarden report and for any KojIzv value not matched below: template
        ' crPodgNarac, title from resource "naracka", sort code "S", komintent code "K",
        ' orientation "L".
        Dim stIzvPreg As String = "crPodgNarac"
        stTopLista = "sp_TopLista_Komerc"
        By = resTek.GetStrRob("naracka").ToUpper
        Podredi = "S" : KomObj_s = "K"
        KoiBrand = "" : DVal = "L"
        KoiNaslov_s = ""
        KoiNaslov = "" : VlPodGr = ""
        ' Both price captions are used only as the last two arguments of x.PodgNarac.
        Nasl1 = TekParam.CenaNaslov1.ToString.Trim
        Nasl2 = TekParam.CenaNaslov2.ToString.Trim()
        Iskl = "N" : StoSO = "N" : TopExp = "N"

        ' When this setting is "D", the supplier account is also copied to x.lSifraDob further
        ' down; the document dates set there are assigned again later in every case.
        txtTop12 = TekParam.ZemiStr("KomercTop_ListaVrak")

        If KomObj = KomintObjekt.Objekt Then
            KomObj_s = "O"
        End If

        ' KojIzv picks the report template and title. Skraten keeps the "naracka" title,
        ' PoKomintent and Detalen replace it, and only Detalen changes the orientation code from
        ' "L" to "P".
        If KojIzv = KakovReport.Skraten Then
            stIzvPreg = "crPodgNaracK"
        ElseIf KojIzv = KakovReport.PoKomintent Then
            stIzvPreg = "crPodgNaracD"
            By = resTek.GetStrRob("pregl_prod_nabavka").ToUpper
        ElseIf KojIzv = KakovReport.Detalen Then
            stIzvPreg = "crPodgNaracO"
            By = resTek.GetStrRob("p-odj").ToUpper
            DVal = "P"
        End If

        ' VlPodGr stays empty when GrpBy matches none of these four values; it is used only as an
        ' argument to x.PodgNarac.
        If GrpBy = GrupirajPo.PoGrupa Then
            VlPodGr = "G"
        ElseIf GrpBy = GrupirajPo.PoPodgrupa Then
            VlPodGr = "P"
        ElseIf GrpBy = GrupirajPo.PoBrand Then
            VlPodGr = "B"
        ElseIf GrpBy = GrupirajPo.PoKomint Then
            VlPodGr = "K"
        End If

        ' Maps the chosen ordering to the single-character code sent as @Podred; an unmatched
        ' value keeps the default "S".
        If Podred = PodreduvanjeKomerc.PoIme Then
            Podredi = "A"
        ElseIf Podred = PodreduvanjeKomerc.PoBrIzlezi Then
            Podredi = "1"
        ElseIf Podred = PodreduvanjeKomerc.PoKolic Then
            Podredi = "2"
        ElseIf Podred = PodreduvanjeKomerc.PoVrednost Then
            Podredi = "3"
        ElseIf Podred = PodreduvanjeKomerc.PoZaliha Then
            Podredi = "Z"
        ElseIf Podred = PodreduvanjeKomerc.PoBrKomint Then
            Podredi = "4"
        End If

        ' For screen output, the grouping overrides the ordering chosen above. For example, Podred
        ' PoKolic ("2") with GrpBy PoBrand sends "B". Any other GrpBy leaves the Podred code as it
        ' was.
        If NaEkran = DaNe.Da Then
            If GrpBy = GrupirajPo.PoKomint Then
                Podredi = "D"
            ElseIf GrpBy = GrupirajPo.PoGrupa Then
                Podredi = "G"
            ElseIf GrpBy = GrupirajPo.PoPodgrupa Then
                Podredi = "P"
            ElseIf GrpBy = GrupirajPo.PoBrand Then
                Podredi = "B"
            End If
        End If

        ' The Yes/No options become "D" or "N" strings for the procedure; each stays "N" unless
        ' its DaNe argument is Da.
        Razb = "N"

        If Razbij = DaNe.Da Then
            Razb = "D"
        End If

        If ArtSoProm = DaNe.Da Then
            StoSO = "D"
        End If

        If Iskluci = DaNe.Da Then
            Iskl = "D"
        End If

        If PrikOptZal = DaNe.Da Then
            TopExp = "D"
        End If

        If ZbBrand = DaNe.Da Then
            KoiBrand = "D"
        Else
            KoiBrand = ""
        End If

        ' Each non-empty stock unit whose Podigni lookup returns True adds a line "code name". For
        ' example, OrgEd1 "5" and OrgEd3 "7", both found, give "5 <name>" CRLF "7 <name>", with no
        ' break after the third. A failed lookup adds nothing to the title, but the code is still
        ' sent to the procedure.
        If OrgEd1 <> "" Then
            Dim xOrgEd As New BazaOrgEd
            If xOrgEd.Podigni(OrgEd1, PodigniOpcii.Postoecki, g) Then
                '* ime org ed zaliha
                KoiNaslov_s = OrgEd1 + " " + xOrgEd.ImeOE + modPrv.CRLF
            End If
        End If
        If OrgEd2 <> "" Then
            Dim xOrgEd As New BazaOrgEd
            If xOrgEd.Podigni(OrgEd2, PodigniOpcii.Postoecki, g) Then
                '* ime org ed zaliha
                KoiNaslov_s = KoiNaslov_s + OrgEd2 + " " + xOrgEd.ImeOE + modPrv.CRLF
            End If
        End If
        If OrgEd3 <> "" Then
            Dim xOrgEd As New BazaOrgEd
            If xOrgEd.Podigni(OrgEd3, PodigniOpcii.Postoecki, g) Then
                '* ime org ed zaliha
                KoiNaslov_s = KoiNaslov_s + OrgEd3 + " " + xOrgEd.ImeOE
            End If
        End If
        ' The heading is prepended only when at least one unit was found. The Drugo lines appended
        ' later are not covered by this check, so without units they appear with no heading and
        ' begin with a line break.
        If KoiNaslov_s <> "" Then
            KoiNaslov_s = resTek.GetStrRob("zaliha-org-ed") + " :" + modPrv.CRLF + KoiNaslov_s
        End If
        ' KoiNaslov is assigned, not appended, here, so the supplier line always comes first in
        ' the second title.
        If Konto <> "" Then
            Dim xKomint As New BazaKomint
            If xKomint.Podigni(Konto, PodigniOpcii.Postoecki, g) Then
                '* ime kontent
                KoiNaslov = resTek.GetStrRob("m-dobavuvac") + " :" + Konto + " " + xKomint.ImeKup + modPrv.CRLF
            End If
        End If
        ' The production-period line is added only to the Standarden report, and only when ProdOd
        ' is filled.
        If KojIzv = KakovReport.Standarden Then
            If ProdOd <> "" Then
                KoiNaslov = KoiNaslov + resTek.GetStrRob("p-tek_prom") + ":" & Konv.TxtVoDate(ProdOd) & " - " & Konv.TxtVoDate(ProdDo)
            End If
        End If

        ' The division line is appended to KoiNaslov with a leading break, after the supplier and
        ' period lines.
        If Div <> "" Then
            Dim xDiv As New BazaDivizii
            If xDiv.Podigni(Div, PodigniOpcii.Postoecki, g) Then
                KoiNaslov = KoiNaslov + CRLF + Div + " " + xDiv.Ime
            End If

        End If

        ' Each of Drugo1 to Drugo7 uses a fresh object whose KoeDrugo is set to its own digit
        ' before Podigni is called. Found lines go into the stock title KoiNaslov_s, not
        ' KoiNaslov.
        If Drugo1 <> "" Then
            Dim xDrugo As New BazaDrugoX
            xDrugo.KoeDrugo = "1"
            If xDrugo.Podigni(Drugo1, PodigniOpcii.Postoecki, g) Then
                KoiNaslov_s = KoiNaslov_s + CRLF + Drugo1 + " " + xDrugo.Ime
            End If

        End If

        If Drugo2 <> "" Then
            Dim xDrugo As New BazaDrugoX

            xDrugo.KoeDrugo = "2"
            If xDrugo.Podigni(Drugo2, PodigniOpcii.Postoecki, g) Then
                KoiNaslov_s = KoiNaslov_s + CRLF + Drugo2 + " " + xDrugo.Ime
            End If
        End If

        If Drugo3 <> "" Then
            Dim xDrugo As New BazaDrugoX

            xDrugo.KoeDrugo = "3"
            If xDrugo.Podigni(Drugo3, PodigniOpcii.Postoecki, g) Then
                KoiNaslov_s = KoiNaslov_s + CRLF + Drugo3 + " " + xDrugo.Ime
            End If
        End If

        If Drugo4 <> "" Then
            Dim xDrugo As New BazaDrugoX

            xDrugo.KoeDrugo = "4"
            If xDrugo.Podigni(Drugo4, PodigniOpcii.Postoecki, g) Then
                KoiNaslov_s = KoiNaslov_s + CRLF + Drugo4 + " " + xDrugo.Ime
            End If
        End If

        If Drugo5 <> "" Then
            Dim xDrugo As New BazaDrugoX

            xDrugo.KoeDrugo = "5"
            If xDrugo.Podigni(Drugo5, PodigniOpcii.Postoecki, g) Then
                KoiNaslov_s = KoiNaslov_s + CRLF + Drugo5 + " " + xDrugo.Ime
            End If
        End If

        If Drugo6 <> "" Then
            Dim xDrugo As New BazaDrugoX

            xDrugo.KoeDrugo = "6"
            If xDrugo.Podigni(Drugo6, PodigniOpcii.Postoecki, g) Then
                KoiNaslov_s = KoiNaslov_s + CRLF + Drugo6 + " " + xDrugo.Ime
            End If
        End If

        If Drugo7 <> "" Then
            Dim xDrugo As New BazaDrugoX

            xDrugo.KoeDrugo = "7"
            If xDrugo.Podigni(Drugo7, PodigniOpcii.Postoecki, g) Then
                KoiNaslov_s = KoiNaslov_s + CRLF + Drugo7 + " " + xDrugo.Ime
            End If
        End If

        ' The command uses the shared connection modPrv.cn and the long timeout from TekOpc. Its
        ' procedure name is the same stTopLista string that is later passed to IzvPreglKomerc.
        With cmd
            .Connection = modPrv.cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = Data.CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = stTopLista

            ' Unit codes are tested numerically, so both an empty string and "0" are sent as NULL.
            ' Any other value is converted to Int16.
            If Konv.TxtVoInt(SifOrgEd) = 0 Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.TxtVoInt16(SifOrgEd)))
            End If


            If Konv.TxtVoInt(OrgEd1) = 0 Then
                .Parameters.Add(New SqlClient.SqlParameter("@ZalihaOE1", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@ZalihaOE1", Konv.TxtVoInt16(OrgEd1)))
            End If

            If Konv.TxtVoInt(OrgEd2) = 0 Then
                .Parameters.Add(New SqlClient.SqlParameter("@ZalihaOE2", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@ZalihaOE2", Konv.TxtVoInt16(OrgEd2)))
            End If

            If Konv.TxtVoInt(OrgEd3) = 0 Then
                .Parameters.Add(New SqlClient.SqlParameter("@ZalihaOE3", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@ZalihaOE3", Konv.TxtVoInt16(OrgEd3)))
            End If

            ' From here on, text filters are tested only for emptiness. For example, Pod1 "0" is
            ' sent as 0, unlike OrgEd1 "0".
            If KoiOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", KoiOrgEd))
            End If


            If Pod1 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod1", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod1", Konv.TxtVoInt16(Pod1)))
            End If

            If Pod2 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod2", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod2", Konv.TxtVoInt16(Pod2)))
            End If

            If Pod3 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod3", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod3", Konv.TxtVoInt16(Pod3)))
            End If

            If Pod4 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod4", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod4", Konv.TxtVoInt16(Pod4)))
            End If

            If Pod5 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod5", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod5", Konv.TxtVoInt16(Pod5)))
            End If

            If SifTip = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tip", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tip", Konv.TxtVoInt16(SifTip)))
            End If

            ' Convert.ToDateTime parses with the current culture. A non-empty date that it cannot
            ' parse throws a FormatException before any report object is created.
            If DatOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            End If


            If DatDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            End If

            ' @Datum2_Od and @Datum2_Do carry the production period, which is separate from the
            ' document period in @Datum_Od and @Datum_Do.
            If ProdOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum2_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum2_Od", Convert.ToDateTime(ProdOd)))
            End If


            If ProdDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum2_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum2_Do", Convert.ToDateTime(ProdDo)))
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
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", KupOd))
            End If

            If KupDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", KupDo))
            End If

            ' Podredi starts as "S" and is only ever replaced by non-empty codes, so @Podred is
            ' never NULL in practice.
            If Podredi = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Podred", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Podred", Podredi))
            End If


            If Konto = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", Konto))
            End If


            If Grupa = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Grupa))
            End If


            If Podgr = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podgr))
            End If


            If Lokac = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lokac))
            End If


            If TipKup = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Tipkup", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Tipkup", TipKup))
            End If


            ' KomObj_s is always "K" or "O" at this point, so the NULL branch is never taken.
            If KomObj_s = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Komint_Kobj", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Komint_Kobj", KomObj_s))
            End If

            ' Brand and ZBrand are both sent as Int16, so they must be numeric whenever they are
            ' non-empty.
            If Brand = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", Konv.TxtVoInt16(Brand)))
            End If

            If ZBrand = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_ZBrand", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_ZBrand", Konv.TxtVoInt16(ZBrand)))
            End If

            If Regioni = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", Regioni))
            End If

            ' Both parameters are added only when a parallel database is named and PrikProdZal is
            ' Da; otherwise the procedure receives neither of them.
            If ParalBaza <> "" AndAlso PrikProdZal = DaNe.Da Then
                .Parameters.Add(New SqlClient.SqlParameter("@Baza2", ParalBaza))
                .Parameters.Add(New SqlClient.SqlParameter("@ProdZalOdBaza2", "D"))
            End If

            If Asortiman = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Asortiman", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Asortiman", Asortiman))
            End If

            ' These flags are always sent, never NULL; @Zaliha4GrOE is a fixed literal.
            .Parameters.Add(New SqlClient.SqlParameter("@RazbijSostav", Razb))
            .Parameters.Add(New SqlClient.SqlParameter("@Zaliha4GrOE", "AKTP"))
            .Parameters.Add(New SqlClient.SqlParameter("@Iskluci", Iskl))
            .Parameters.Add(New SqlClient.SqlParameter("@SamoSoPod", StoSO))
            .Parameters.Add(New SqlClient.SqlParameter("@PrikOptZal", TopExp))
            ' IIf evaluates both branches, so Konv.ObjVoInt runs even for an empty string and its
            ' result is discarded. These codes are sent as Integer, not Int16.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", IIf(Div = "", DBNull.Value, Konv.ObjVoInt(Div))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod1", IIf(Drugo1 = "", DBNull.Value, Konv.ObjVoInt(Drugo1))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod2", IIf(Drugo2 = "", DBNull.Value, Konv.ObjVoInt(Drugo2))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod3", IIf(Drugo3 = "", DBNull.Value, Konv.ObjVoInt(Drugo3))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod4", IIf(Drugo4 = "", DBNull.Value, Konv.ObjVoInt(Drugo4))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod5", IIf(Drugo5 = "", DBNull.Value, Konv.ObjVoInt(Drugo5))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod6", IIf(Drugo6 = "", DBNull.Value, Konv.ObjVoInt(Drugo6))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod7", IIf(Drugo7 = "", DBNull.Value, Konv.ObjVoInt(Drugo7))))

        End With


        ' The same By text is used both as the constructor title and, below, as the window text.
        x = New IzvPreglKomerc(stIzvPreg, stTopLista, By, KoiNaslov_s, KoiNaslov)
        x.ImaFlaOpisi = True
        xopisi = New IzvPreglOpisi
        ' Only some of the filters reach the description builder: unit, dates DatOd/DatDo,
        ' articles, customers, group, subgroup, customer type, brands, Pod1 to Pod5, location,
        ' regions and the komintent and split codes. Every other slot is blank or Ne, so the
        ' production period and Drugo codes are not described here.
        IzvPreglOpisi.PopolniOpisi(SifOrgEd, KoiOrgEd, "", DatOd, DatDo, "", "", "", "", "", "", ArtOd, ArtDo, "", DaNe.Ne, KupOd, DaNe.Ne, KupDo, DaNe.Ne, "", DaNe.Ne, "", Grupa, DaNe.Ne, "", Podgr, DaNe.Ne, "", "", DaNe.Ne, TipKup, "", "", "", "", "", "", Brand, DaNe.Ne, "", Pod1, DaNe.Ne, "", Pod2, DaNe.Ne, "", Pod3, DaNe.Ne, "", Pod4, DaNe.Ne, "", Pod5, DaNe.Ne, "", ZBrand, DaNe.Ne, "", "", DaNe.Ne, "", Lokac, DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, Regioni, "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", KomObj_s, Razb, "", "", "", "", "", "", "", "", DaNe.Ne, "", flaOpisi, "", "")
        x.FlaOpisi = flaOpisi
        ' Only OrgEd1 and OrgEd2 go to the grid fields; OrgEd3 reaches the report only through
        ' x.PodgNarac.
        x.gSifraOe = SifOrgEd : x.gGrupaOe = GridGrOrgEd : x.gSifraOe1 = OrgEd1 : x.gSifraOe2 = OrgEd2

        If txtTop12 = "D" Then
            x.lDatDokOd = DatOd : x.lDatDokDo = DatDo : x.lSifraDob = Konto
        End If

        ' The supplier account takes priority over the customer range start. For example, Konto
        ' "1200" with KupOd "300" gives gSifraKup "1200"; with Konto empty it is "300".
        If Konto = "" Then
            x.gSifraKup = KupOd
        Else
            x.gSifraKup = Konto
        End If

        ' The g-prefixed dates hold the production period, and the l-prefixed dates hold the
        ' document period.
        x.gDatDokOd = ProdOd : x.gDatDokDo = ProdDo

        x.lDatDokOd = DatOd
        x.lDatDokDo = DatDo
        x.Text = By
        x.OutPutNa = EkranPrinter
        x.Orientacija = DVal
        ' The finished command is handed over first, then PodgNarac gets the stock units, grouping
        ' code and price captions, then Startuvaj runs. The form is shown only for output targets
        ' "E" and "G"; any other target skips Show.
        x.PostTekRep(cmd)
        x.PodgNarac(OrgEd1, OrgEd2, OrgEd3, VlPodGr, Nasl1, Nasl2)
        x.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            x.Show()
        End If

    End Sub

End Class
