Imports System.Data
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The service orders' reports and the price tables not done before. Each job opens from
''' its menu code, computes from the stand-in's stored rows (seed/98k-servceni.sql) and is checked
''' against what reached the stand-in.
''' </summary>
<Collection("WTrgP")>
Public Class ServisCeniTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Types Tekst into a field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        Pole.Focus()
        Pole.Text = Tekst
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    Private Shared Sub Pritisni(ByVal Ekran As Form, ByVal Ime As String)
        CType(SqlStandIn.Kontrola(Ekran, Ime), Button).PerformClick()
    End Sub

    ''' <summary>The rows of the last grid report shown, as the given columns joined by spaces.</summary>
    Private Shared Function RedoviNaPregled(ByVal ParamArray Koloni As String()) As String()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
        Dim Redovi As String() = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Convert.ToString(r(k))))).Where(Function(r) Not r.StartsWith(" ")).ToArray()
        Izv.Close()
        Return Redovi
    End Function

    ''' <summary>Shows the screen's report in preview and gives its rows as the given columns.</summary>
    Private Shared Function Pecati(ByVal p As Form, ParamArray Koloni As String()) As String()
        CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
        Pritisni(p, "cmdPrikazi")
        Dim Izv As Form = Application.OpenForms.Cast(Of Form)().Last(Function(f) f.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Any())
        Dim Viewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
        Dim Redovi As String() = Viewer.Controls.OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Tekst(r.Cells(k).Value)))).ToArray()
        Izv.Close()
        Return Redovi
    End Function

    ''' <summary>A cell's value as text, numbers without trailing zeros.</summary>
    Private Shared Function Tekst(ByVal v As Object) As String
        If TypeOf v Is Decimal OrElse TypeOf v Is Double Then Return CDec(v).ToString("0.##", Globalization.CultureInfo.InvariantCulture)
        Return Convert.ToString(v)
    End Function

    <Theory>
    <InlineData("a-preg_vidvozila", "VidVozila", "KAM Kamion")>
    <InlineData("a-pregC_vidvozila", "CenVidVozila", "KAM Kamion 100 km 1500.0")>
    Public Sub PregledNaVidoviIPlakanjaZaPrevoz(ByVal Kod As String, ByVal Tabela As String, ByVal Red As String)
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgBezParam)(Poraki, SqlStandIn.Meni(Kod),
            Sub(p)
                Redovi = Pecati(p, "Sifra_oe", "Imeorg")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Contains(Red, Redovi)
        Assert.Contains("EXEC sp_Matic_Pregled @Tabela='" & Tabela & "'", Sql.Log())
    End Sub

    <Fact>
    Public Sub PregledNaServisniNalozi()
        Dim Redovi As String() = Nothing
        ' a-servis_rn_pregl: unit 94's open orders of client 000001 with their parts' value. The
        ' opening dates show the year's first day to today; the orders were opened in December
        ' 2026, so the period starts with that year's first day.
        Sql.VoEkran(Of WTrgP.PodgPreglServis)(Poraki, SqlStandIn.Meni("a-servis_rn_pregl"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "94")
                Vnesi(p, "txtKomint", "000001")
                CType(SqlStandIn.Kontrola(p, "txtOd"), DateTimePicker).Value = New Date(2026, 1, 1)
                Pritisni(p, "cmdPrikazi")
                Redovi = RedoviNaPregled("Broj_RabN", "Sifra_Kup", "Sifra_Proiz", "Garancija")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"1 000001 002001 N"}, Redovi)
        Assert.Contains("EXEC sp_Pregl_RabNal_Servis @Sifra_Oe=94", Sql.Log())
    End Sub

    <Fact>
    Public Sub KarticaNaArtiklotPoServisniNalozi()
        Dim Redovi As String() = Nothing
        ' a-servis_rn_kartica: sugar 001002 on unit 48's orders opened from 2.2.2027 (a day-and-month-alike date: the screen passes it as text): order 2's two
        ' pieces; order 1's one piece (15.1.) is the quantity before the period.
        Sql.VoEkran(Of WTrgP.PodgPreglServis)(Poraki, SqlStandIn.Meni("a-servis_rn_kartica"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "48")
                Vnesi(p, "txtArt", "001002")
                CType(SqlStandIn.Kontrola(p, "txtDo"), DateTimePicker).Value = New Date(2027, 12, 31)
                CType(SqlStandIn.Kontrola(p, "txtOd"), DateTimePicker).Value = New Date(2027, 2, 2)
                Pritisni(p, "cmdPrikazi")
                Redovi = RedoviNaPregled("Broj_RabN", "Sifra_Kup", "Sifra_Art", "Izlez", "Iznos", "Garancija", "PrethIzlez")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"2 000001 001002 2 120 D 1"}, Redovi.Select(Function(r) r.Replace(".0000", "").Replace(".00", "")).ToArray())
        Assert.Contains("EXEC sp_Kartica_Art_RabNal_Servis @Sifra_Art='001002', @KontrSer=NULL, @Sifra_Oe=48", Sql.Log())
    End Sub

    <Theory>
    <InlineData("a-servis_auto-delovi")>
    <InlineData("a-servis_auto-fakt")>
    Public Sub AvtoServisDeloviIFakturiranje(ByVal Kod As String)
        Dim Redovi As String() = Nothing, NovPriem As Boolean = True
        ' The car service toolbar's parts and invoicing phases: unit 48's open orders with the value
        ' of the parts linked to each; only the intake phase offers a new intake.
        Sql.VoEkran(Of WTrgP.PodgAutoInter)(Poraki, SqlStandIn.Meni(Kod),
            Sub(p)
                Vnesi(p, "txtOrgEd", "48")
                NovPriem = SqlStandIn.Kontrola(p, "btnNov").Visible
                Pritisni(p, "cmdPrikazi")
                Redovi = RedoviNaPregled("Broj_RabN", "Sifra_Kup", "Garancija", "IznosDelovi")
            End Sub)
        Assert.Empty(Poraki)
        Assert.False(NovPriem)
        Assert.Equal({"1 000001 N 60", "2 000001 D 120"}, Redovi.Select(Function(r) r.Replace(".0000", "").Replace(".00", "")).ToArray())
        Assert.Contains("EXEC sp_Pregl_RabNal_Servis @Sifra_Oe=48", Sql.Log())
    End Sub

    <Fact>
    Public Sub PecatenjeNaServisenNalog()
        Dim Redovi As String() = Nothing
        ' a-servis_rn_pecat: order 48/2 printed with the parts of its requisition; without the
        ' order's number the program's own message and no report.
        Sql.VoEkran(Of WTrgP.PodgRabNalog)(Poraki, SqlStandIn.Meni("a-servis_rn_pecat"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "48")
                CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                Pritisni(p, "cmdPrikazi")
                Vnesi(p, "txtBrNalog", "2")
                Redovi = Pecati(p, "Broj_RabN", "Sifra_Kup", "Sifra_Art", "Kolic", "DokCena")
            End Sub)
        Assert.Single(Poraki)
        Assert.Equal({"2 000001 001002 2 60"}, Redovi)
        Assert.Contains("EXEC sp_RabNalDok @Sifra_OERab=48, @Broj_RabN=2, @Tip_RabStav='T'", Sql.Log())
    End Sub

    <Fact>
    Public Sub IzvedeniCeniZaKomintent()
        Dim Redovi As String() = Nothing
        ' a-cen-izveden: client 000048 (type 71) gets flour and sugar at the wholesale price less
        ' its type's 3 % on their subgroup; without a client the program's own message first.
        Sql.VoEkran(Of WTrgP.PodgCenPoKomint)(Poraki, SqlStandIn.Meni("a-cen-izveden"),
            Sub(p)
                CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                Pritisni(p, "cmdPrikazi")
                Vnesi(p, "txtArtOd", "001001")
                Vnesi(p, "txtArtDo", "001002")
                Vnesi(p, "txtKom", "000048")
                Redovi = Pecati(p, "Sifra_Art", "Osn_Cena", "Uces", "Cena")
            End Sub)
        Assert.Single(Poraki)
        Assert.Equal({"001001 55 3 53.35", "001002 60 3 58.2"}, Redovi)
        Assert.Contains("EXEC sp_cen_kom_izveden @Sifra_Kup='000048'", Sql.Log())
    End Sub

    <Fact>
    Public Sub KombiniraniCeniZaKomintent()
        Dim Redovi As String() = Nothing
        ' a-cen-komint-pregled: client 000048's own 5 % on subgroup 000002 (juice) before its type's
        ' 3 % on subgroup 000001 (sugar).
        Sql.VoEkran(Of WTrgP.PodgCenPoKomint)(Poraki, SqlStandIn.Meni("a-cen-komint-pregled"),
            Sub(p)
                Vnesi(p, "txtArtOd", "001002")
                Vnesi(p, "txtArtDo", "002001")
                Vnesi(p, "txtKom", "000048")
                Redovi = Pecati(p, "Sifra_Art", "Osn_Cena", "Uces", "Cena")
            End Sub)
        Assert.Empty(Poraki)
        ' Unit 16's sugars 001601 and 001602 (seed/99zz-param1.sql) stand in the range too.
        Assert.Equal({"001002 60 3 58.2", "002001 75 5 71.25"}, Redovi.Where(Function(r) Not r.StartsWith("0016")).ToArray())
        Assert.Contains("EXEC sp_cen_kombiniran @Sifra_Kup='000048'", Sql.Log())
    End Sub

    <Fact>
    Public Sub KomercijalniUsloviPoKomintenti()
        Dim Redovi As String() = Nothing
        ' a-cenkompodgr-site: the clients 000003-000048 with their discounts: 000048's own 5 % on
        ' subgroup 000002 (K), then its client type's 3 % on subgroup 000001 (T).
        Sql.VoEkran(Of WTrgP.PodgCenPoKomint)(Poraki, SqlStandIn.Meni("a-cenkompodgr-site"),
            Sub(p)
                Vnesi(p, "txtKom", "000003")
                Vnesi(p, "txtKomDo", "000048")
                Redovi = Pecati(p, "Sifra_Kup", "Izvor", "Sifra_Podelba", "Uces")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"000048 K 000002 5", "000048 T 000001 3"}, Redovi)
        Assert.Contains("EXEC sp_cen_kup_podel @Sifra_Kup='000003', @Sifra_Kup_Do='000048'", Sql.Log())
    End Sub

    ''' <summary>Types a grid row cell by cell as a user does, then moves up to the first row.</summary>
    Private Shared Sub VnesiRed(ByVal Ekran As Form, ByVal Mreza As String, ByVal Red As Integer, ByVal Koloni As String(), ByVal Polinja As String(), ByVal Vrednosti As String())
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, Mreza), WTrgP.NasLstEd)
        For i As Integer = 0 To Koloni.Length - 1
            Lista.OdiNaRedicaKolona(Red, Koloni(i))
            SqlStandIn.Kontrola(Ekran, Polinja(i)).Text = Vrednosti(i)
        Next
        Lista.OdiNaRedicaKolona(1, Koloni(0))
    End Sub

    ''' <summary>The grid's filled rows as "col1|col2|..." of the given columns.</summary>
    Private Shared Function Redovi(ByVal Ekran As Form, ByVal Mreza As String, ByVal ParamArray Koloni As String()) As String()
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, Mreza), WTrgP.NasLstEd)
        Return Enumerable.Range(1, Lista.BrojNaRedici).Select(Function(r) String.Join("|", Koloni.Select(Function(k) Lista.Pole(k, r).Trim()))).
            Where(Function(s) s.Trim("|"c) <> "").ToArray()
    End Function

    <Fact>
    Public Sub RabatiNaKomintentPoPodgrupiSeZacuvuvaat()
        Dim Posle As String() = Nothing
        ' a-cenkompodgr: client 000071's discount of 4 % on subgroup 000001 saved and reopened; the
        ' row of subgroup 000002 typed with no discount is not kept.
        Sql.VoEkran(Of WTrgP.MaskCenPodgrKat)(Poraki, SqlStandIn.Meni("a-cenkompodgr"),
            Sub(m)
                Vnesi(m, "txtSifraKup", "000071")
                VnesiRed(m, "lstStavki", 1, {"podg", "rabat"}, {"txtSifraPodg", "txtRabat"}, {"000001", "4"})
                VnesiRed(m, "lstStavki", 2, {"podg", "rabat"}, {"txtSifraPodg", "txtRabat"}, {"000002", "0"})
                Pritisni(m, "cmdPotv")
                Vnesi(m, "txtSifraKup", "000071")
                Posle = Redovi(m, "lstStavki", "podg", "ime", "rabat")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"000001|Brasno i secer|4"}, Posle.Select(Function(r) Text.RegularExpressions.Regex.Replace(r, "\.0+$", "")).ToArray())
        Assert.Contains("EXEC sp_ZacuvajCenPoPodgr @Tip_Podelba='B', @TipKup='000071', @Sifra_podelba='000001', @Uces=4", Sql.Log())
    End Sub

    <Fact>
    Public Sub CenovnikPoPodgrupi()
        Dim Redovi As String() = Nothing
        ' a-cen_popodg: subgroups 000001-000002, discounts of at least 1 %: client type 71's 3 % on
        ' subgroup 000001 with its group.
        Sql.VoEkran(Of WTrgP.PodgPodgCen)(Poraki, SqlStandIn.Meni("a-cen_popodg"),
            Sub(p)
                Vnesi(p, "txtPodg", "000001")
                Vnesi(p, "txtPodgDo", "000002")
                Vnesi(p, "txtMarzaOd", "1")
                Redovi = Pecati(p, "TipKup", "Sifra_Podg", "Sifra_Gr", "Uces")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"71 000001 001 3"}, Redovi)
        Assert.Contains("EXEC sp_Pregl_CenPoPodgr @TipKup_Od=NULL, @TipKup_Do=NULL, @Podelba_Od='000001', @Podelba_Do='000002'", Sql.Log())
    End Sub

    <Fact>
    Public Sub RabatiPoPodgrupiZaTipKupuvacSeZacuvuvaat()
        Dim Posle As String() = Nothing
        ' a-cenpodgr_inv: client-type group M, 6 % on subgroup 000002 saved and reopened; 150 % is
        ' refused with the program's own message first.
        Sql.VoEkran(Of WTrgP.MaskCenPodgrInvert)(Poraki, SqlStandIn.Meni("a-cenpodgr_inv"),
            Sub(m)
                Vnesi(m, "txtKluc", "M")
                VnesiRed(m, "lstStavki", 2, {"uces"}, {"txtUces"}, {"150"})
                VnesiRed(m, "lstStavki", 2, {"uces"}, {"txtUces"}, {"6"})
                Pritisni(m, "cmdPotv")
                Vnesi(m, "txtKluc", "M")
                Posle = Redovi(m, "lstStavki", "sifra", "uces")
                m.Dispose()
            End Sub)
        Assert.Single(Poraki)
        ' Only the first seed's subgroups: the other units' seeds add subgroups of their own (94…, 99…).
        Assert.Equal({"000001|0", "000002|6"}, Posle.Where(Function(r) r.StartsWith("0000")).Select(Function(r) Text.RegularExpressions.Regex.Replace(r, "\.0+$", "")).ToArray())
        Assert.Contains("EXEC sp_ZacuvajCenPoPodgr @Sifra_podelba='000002', @TipKup='M', @Cena=0, @Uces=6", Sql.Log())
    End Sub

    ''' <summary>The program's message "not entered, field, X" (resTek's strings).</summary>
    Private Shared Function Nevneseno(ByVal Pole As String) As String
        Dim Res As Object = SqlStandIn.ModPrv.GetField("resTek").GetValue(Nothing)
        Return String.Concat({"nevneseno", "pole", Pole}.Select(Function(k) CStr(CallByName(Res, "GetStrRob", CallType.Method, k))))
    End Function

    <Fact>
    Public Sub DivizijaSoArtiklIPolSeZacuvuvaIPovtornoOtvora()
        Dim Procitano As String = Nothing
        ' a-diviziiopcija (livestock fields): division 48 with its article, the next division 82,
        ' gender and days of transfer; saved first without a name: the program's own message.
        ' The screen shows these fields to an agricultural installation (Konfig zemjod D).
        Sql.VoEkran(Of WTrgP.MaskDivizii)(Poraki,
            Sub()
                WTrgP.TekParam.Zemjod = "D"
                SqlStandIn.Meni("a-diviziiopcija")()
            End Sub,
            Sub(m)
                Vnesi(m, "txtSifra", "48")
                Pritisni(m, "cmdPotv")
                Vnesi(m, "txtIme", "Telinja 48")
                Vnesi(m, "txtArtikal", "003001")
                Vnesi(m, "txtDivizija", "82")
                Vnesi(m, "txtPol", "2")
                Vnesi(m, "txtDenovi", "30")
                Pritisni(m, "cmdPotv")
                Vnesi(m, "txtSifra", "48")
                Procitano = String.Join("|", {"txtIme", "txtArtikal", "txtDivizija", "txtPol", "txtDenovi"}.Select(Function(k) SqlStandIn.Kontrola(m, k).Text.Trim()))
            End Sub)
        Assert.Equal({Nevneseno("Ime")}, Poraki.Select(Function(p) p.Trim()).ToArray())
        Assert.Equal("Telinja 48|003001|82|2|30", Procitano)
        Assert.Contains("@Sifra_Art='003001', @Sledna_Div=82, @Pol='2', @Denovi=30", Sql.Log())
    End Sub
End Class
