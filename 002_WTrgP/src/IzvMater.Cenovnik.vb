' Prepares and opens an article price report from a long list of filter and layout options. The
' options are first turned into one-letter codes. Looked-up names of the chosen organisational
' unit, partner, division, group and subgroup are gathered into two header texts. From the options
' it picks a report template and a stored procedure, then fills a stored-procedure SqlCommand in
' which every empty filter becomes DBNull. An IzvPreglMater viewer receives the template, the
' header texts, the command and the price settings in that order, and is then started and, for
' screen output, shown.
Imports WTrgP.modPrv
Imports WTrgP.Konv

Partial Public Class IzvMater
    Shared Sub Cenovnik(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal ArtikalOd As String, _
   ByVal ArtikalDo As String, ByVal Grupa As String, ByVal Podgrupa As String, ByVal Lokacija As String, _
   ByVal Komintent As String, ByVal Podreduv As Podreduvanje, ByVal KojaZaliha As KojaZaliha, _
   ByVal Stavki As DaNe, ByVal Danok As DaNe, ByVal stKoiCeni() As SiteCeni, _
   ByVal KolkuCeni As Integer, ByVal Drugo1 As String, ByVal Drugo2 As String, _
   ByVal Drugo3 As String, ByVal Drugo4 As String, ByVal Drugo5 As String, _
   ByVal PocnuvaSo As DaNe, ByVal KolkuMesta As String, ByVal GrpBy As GrupirajPo, _
   ByVal KolicOd As String, ByVal KolicDo As String, ByVal PrikZaliha As DaNe, ByVal KoiOE As String, _
   ByVal Tar As String, ByVal Brand As String, ByVal ZBrand As String, _
   ByVal PrikIskl As DaNe, ByVal SiteArt As DaNe, ByVal Kurs As Decimal, ByVal AktArt As String, _
   ByVal CeniSamoOdKatart As DaNe, ByVal SifDiv As String, ByVal DelImeArt As String, _
   ByVal jazik As String, ByVal PecKorica As Boolean, ByVal TekstGore As String, _
   ByVal PoStilovi As DaNe)

        ' Used only as the value PecKorica is compared with, so PecKorica = True gives PritisniKop
        ' "D".
        Dim Pocetok As Boolean = True
        Dim SubQuerySkl, GroupBy1, TekstZagl, CenaOd, KoiArt, Mesto As String
        Dim cm As New SqlClient.SqlCommand
        Dim Pregled As IzvPreglMater
        Dim PokSoLag As DaNe
        Dim Greska As Greski
        Dim TipChk, TipChk2, BazaRep, RedPoi, SoPod, IzlStavki, IsklNedef, ZalDaNe, AKM, SoLagerSam, PritisniKop As String

        ' Defaults for when no option overrides them: a single-unit template and procedure, "K" as
        ' the grouping code, and "N"/"D" flags that are later sent to the procedure or the viewer.
        BazaRep = "crCenovnik"
        GroupBy1 = "sp_lanvenex_zaliha_oe"
        TekstZagl = UCase(resOpisi.GetStrRob("rt-cenovnik"))
        Mesto = "L"
        CenaOd = ""
        SubQuerySkl = ""
        KoiArt = ""
        IzlStavki = "D"
        TipChk2 = "D"
        SoPod = "N"
        TipChk = "K"
        ZalDaNe = "D"
        IsklNedef = "N"
        PokSoLag = DaNe.Ne
        SoLagerSam = "N"
        AKM = "D"
        PritisniKop = "N"

        ' Read up front but used only in the language branch near the end, where it becomes the
        ' viewer's upper-right text.
        Dim TekstGorDesno As String = TekParam.ZemiStr("TekstOpisCen").Trim
        ' Either a single unit code or a KoiOE list must be given; with neither, a message is
        ' shown and the method returns before any lookup or database work.
        If SifOrgEd = "" AndAlso KoiOE = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        ElseIf KoiOE = "" Then
            If GrpBy <> GrupirajPo.PoNisto Then
                BazaRep = "crCenovnikGroup"
                SoPod = "D"
            End If
            If jazik.Trim.ToUpper <> "" Then
                SoPod = "D"
                BazaRep = "crCenovnik_EN_MK"
            End If
        Else
            PokSoLag = DaNe.Da
            If GrpBy <> GrupirajPo.PoNisto Then
                BazaRep = "crCenovnikGrOEGroup"
                SoPod = "D"
            Else
                BazaRep = "crCenovnikGrOE"
            End If
            GroupBy1 = "sp_Cenovnik_Gr_Orged"
        End If
        ' Grouping code for the viewer; GrupirajPo.PoNisto, and any value not listed here, leaves
        ' the default "K".
        If GrpBy = GrupirajPo.PoTarifa Then
            TipChk = "T"
        ElseIf GrpBy = GrupirajPo.PoGrupa Then
            TipChk = "G"
        ElseIf GrpBy = GrupirajPo.PoPodgrupa Then
            TipChk = "P"
        ElseIf GrpBy = GrupirajPo.PoBrand Then
            TipChk = "B"
        End If
        ' If Podreduv matches none of these, RedPoi stays Nothing; VB compares Nothing as equal to
        ' "", so @Tip_Podr is then sent as DBNull.
        If Podreduv = Podreduvanje.PoGrupa Then
            RedPoi = "G"
        ElseIf Podreduv = Podreduvanje.PoIme Then
            RedPoi = "A"
        ElseIf Podreduv = Podreduvanje.PoSifra Then
            RedPoi = "S"
        ElseIf Podreduv = Podreduvanje.PoPodgr Then
            RedPoi = "P"
        ElseIf Podreduv = Podreduvanje.PoLokacija Then
            RedPoi = "L"
        ElseIf Podreduv = Podreduvanje.PoKomintent Then
            RedPoi = "K"
        End If
        ' Any other KojaZaliha value leaves KoiArt empty, which becomes a NULL @Koi_Artikli.
        If KojaZaliha = WTrgP.KojaZaliha.NeNula Then
            KoiArt = "S"
        ElseIf KojaZaliha = WTrgP.KojaZaliha.Negativni Then
            KoiArt = "N"
        ElseIf KojaZaliha = WTrgP.KojaZaliha.Pozitivni Then
            KoiArt = "P"
        ElseIf KojaZaliha = WTrgP.KojaZaliha.Nula Then
            KoiArt = "0"
        End If
        If Stavki = DaNe.Da Then
            IzlStavki = "D"
        ElseIf Stavki = DaNe.Ne Then
            IzlStavki = "N"
        End If
        ' Besides the tax flag, this starts the first header text with a with-tax or without-tax
        ' line; any other Danok value leaves it empty.
        If Danok = DaNe.Da Then
            TipChk2 = "D"
            CenaOd = resOpisi.GetStrRob("p-ceni_soddv") & vbCrLf
        ElseIf Danok = DaNe.Ne Then
            TipChk2 = "N"
            CenaOd = resOpisi.GetStrRob("p-ceni_bezddv") & vbCrLf
        End If
        If PocnuvaSo = DaNe.Da Then SoPod = "D"
        If PrikZaliha = DaNe.Ne Then ZalDaNe = "N"
        If PrikIskl = DaNe.Ne Then IsklNedef = "D"
        If SiteArt = DaNe.Da Then SoLagerSam = "D"
        If CeniSamoOdKatart = DaNe.Ne Then AKM = "N"
        ' Comparing with Pocetok (always True) makes PritisniKop "D" exactly when PecKorica is
        ' True.
        If PecKorica = Pocetok Then PritisniKop = "D"

        ' Name lookups for the header only: a code is added together with its name only when
        ' Podigni returns True, so an unknown code adds nothing.
        If SifOrgEd <> "" Then
            Dim bo As New BazaOrgEd
            If bo.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska) = True Then
                CenaOd = CenaOd + SifOrgEd + " " + bo.ImeOE + vbCrLf
            End If
        End If
        If ArtikalOd <> "" Or ArtikalDo <> "" Then
            CenaOd = CenaOd + resOpisi.GetStrRob("p-od") + ArtikalOd + _
           resOpisi.GetStrRob("p-do") + ArtikalDo + vbCrLf
        End If
        If Komintent <> "" Then
            Dim bk As New BazaKomint
            If bk.Podigni(Komintent, PodigniOpcii.Postoecki, Greska) = True Then
                ' No line break follows the partner, so the division below puts its own vbCrLf
                ' first to start a new line.
                CenaOd = CenaOd + Komintent + " " + bk.ImeKup.Trim
            End If
        End If
        If SifDiv <> "" Then
            Dim bd As New BazaDivizii
            If bd.Podigni(SifDiv, PodigniOpcii.Postoecki, Greska) = True Then
                CenaOd = CenaOd + vbCrLf + SifDiv + " " + bd.Ime
            End If
        End If
        ' A second header text, passed to the viewer separately from CenaOd. Lokacija and the
        ' brand text are appended without line breaks, so they run onto the preceding line.
        If Grupa <> "" Then
            Dim bg As New BazaGrupi
            If bg.Podigni(Grupa, PodigniOpcii.Postoecki, Greska) = True Then
                SubQuerySkl = SubQuerySkl + Grupa + " " + bg.ImeGrupa + vbCrLf
            End If
        End If
        If Podgrupa <> "" Then
            Dim bp As New BazaPodgrupi
            If bp.Podigni(Podgrupa, PodigniOpcii.Postoecki, Greska) = True Then
                SubQuerySkl = SubQuerySkl + Podgrupa + " " + _
                bp.ImePodGr + vbCrLf
            End If
        End If
        If Lokacija <> "" Then
            SubQuerySkl = SubQuerySkl + Lokacija
        End If
        If Brand <> "" Then
            SubQuerySkl = SubQuerySkl + "Brendovi: " + Brand
        End If
        If AktArt = "D" Then
            SubQuerySkl = SubQuerySkl + vbCrLf + "Aktivni artikli"
        ElseIf AktArt = "N" Then
            SubQuerySkl = SubQuerySkl + vbCrLf + "Neaktivni artikli"
        End If

        ' Set after every other template choice, so styles override grouping, language and the
        ' KoiOE path. For example, KoiOE given with PoStilovi Da runs sp_lanvenex_zaliha_oe_stil,
        ' not sp_Cenovnik_Gr_Orged.
        If PoStilovi = DaNe.Da Then
            BazaRep = "crCenovnikStil"
            GroupBy1 = "sp_lanvenex_zaliha_oe_stil"
        End If

        ' Uses the shared connection cn and the long timeout from TekOpc. Empty text filters are
        ' sent as DBNull, not as empty strings.
        With cm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = GroupBy1
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", ObjVoInt(SifOrgEd)))
            End If
            If KoiArt = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Artikli", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Artikli", KoiArt))
            End If
            If RedPoi = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Tip_Podr", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Tip_Podr", RedPoi))
            End If
            If ArtikalOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Od", ArtikalOd))
            End If
            If ArtikalDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Do", ArtikalDo))
            End If
            If Komintent = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", Komintent))
            End If
            If Grupa = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Grupa))
            End If
            If Podgrupa = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podgrupa))
            End If
            If Lokacija = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lokacija))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@Iskluci", IsklNedef))
            .Parameters.Add(New SqlClient.SqlParameter("@SoPodgrupi", SoPod))
            ' When PocnuvaSo is Ne, neither @PocnuvaSo nor @KolkuMesta is added to the command.
            If PocnuvaSo = DaNe.Da Then
                .Parameters.Add(New SqlClient.SqlParameter("@PocnuvaSo", "D"))
                .Parameters.Add(New SqlClient.SqlParameter("@KolkuMesta", KolkuMesta))
            End If
            If Tar = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tar", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tar", Tar))
            End If
            If Brand = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", Brand))
            End If
            If ZBrand = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_ZBrand", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_ZBrand", ObjVoInt(ZBrand)))
            End If
            ' The parameter set follows the procedure picked earlier. Without KoiOE the command
            ' gets @SiteArt and @Drugo1 to @Drugo5. With KoiOE it gets @Koi_OE, the @ADrugo1 to
            ' @ADrugo5 names and @CeniSamoOdArt.
            If KoiOE = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@SiteArt", SoLagerSam))
                If Drugo1 = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", ObjVoInt(Drugo1)))
                End If
                If Drugo2 = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", ObjVoInt(Drugo2)))
                End If
                If Drugo3 = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", ObjVoInt(Drugo3)))
                End If
                If Drugo4 = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", ObjVoInt(Drugo4)))
                End If
                If Drugo5 = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", ObjVoInt(Drugo5)))
                End If
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", KoiOE))
                If Drugo1 = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@ADrugo1", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@ADrugo1", ObjVoInt(Drugo1)))
                End If
                If Drugo2 = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@ADrugo2", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@ADrugo2", ObjVoInt(Drugo2)))
                End If
                If Drugo3 = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@ADrugo3", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@ADrugo3", ObjVoInt(Drugo3)))
                End If
                If Drugo4 = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@ADrugo4", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@ADrugo4", ObjVoInt(Drugo4)))
                End If
                If Drugo5 = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@ADrugo5", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@ADrugo5", ObjVoInt(Drugo5)))
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@CeniSamoOdArt", AKM))
            End If
            ' These three are added on every path, each as DBNull when its text is empty.
            .Parameters.Add(New SqlClient.SqlParameter("@Aktiven", IIf(AktArt = "", DBNull.Value, AktArt)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", IIf(SifDiv = "", DBNull.Value, ObjVoInt(SifDiv))))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeArtDel", IIf(DelImeArt = "", DBNull.Value, DelImeArt)))
        End With
        ' CommandText was already set above, so this and the next rename only change the name
        ' passed to the viewer. For example, "G" with jazik "EN" gives "sp_lanvenex_zaliha_oe_EN".
        If EkranPrinter = "G" AndAlso jazik.Trim.ToUpper <> "" Then
            GroupBy1 = GroupBy1 & "_" & jazik
        End If
        ' This runs after the language rename, so for style reports the viewer always gets the
        ' base procedure name and a fixed title. The command still calls the _stil procedure
        ' because CommandText was fixed earlier.
        If PoStilovi = DaNe.Da Then
            GroupBy1 = "sp_lanvenex_zaliha_oe"
            TekstZagl = "CENOVNIK NA ARTIKLI PO STILOVI"
        End If
        ' The two header texts are trimmed here, which drops the trailing vbCrLf left by the last
        ' line added to each.
        Pregled = New IzvPreglMater(BazaRep, GroupBy1, TekstZagl, CenaOd.Trim, SubQuerySkl.Trim)
        Pregled.Text = TekstZagl
        Pregled.OutPutNa = EkranPrinter
        ' UBound above 1 means the price array has at least three elements. With indexes 0 to 1,
        ' UBound is 1 and the page stays portrait unless a language is given.
        If UBound(stKoiCeni) > 1 OrElse jazik.Trim.ToUpper <> "" Then
            Pregled.Orientacija = "L"
        Else
            Pregled.Orientacija = "P"
        End If
        ' The command goes to the viewer before Cenovnik, which passes the price selection, tax
        ' flag, quantity range, exchange rate and both sort and grouping codes; RedPoi is passed
        ' twice.
        Pregled.PostTekRep(cm)
        Pregled.Cenovnik(TipChk2, stKoiCeni, KolkuCeni, GroupBy1, RedPoi, PocnuvaSo, _
        TipChk, KolicOd, KolicDo, ZalDaNe, PokSoLag, RedPoi, Kurs)
        ' These extras, the cover flag, the bottom text and the upper-right text, are applied only
        ' for a language report.
        If jazik.Trim.ToUpper <> "" Then
            Pregled.Prikazi(jazik)
            Pregled.PrikOpis(PritisniKop)
            Pregled.TekstoviDolu(TekstGore, "", "", "")
            Pregled.TekstPred(TekstGorDesno)
        End If
        ' The report is always started, but only "E" and "G" output opens the viewer window.
        Pregled.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Pregled.Show()
        End If
    End Sub

End Class
