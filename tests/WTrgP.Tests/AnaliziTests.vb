Imports System.Data
Imports System.Windows.Forms
Imports CrystalDecisions.Windows.Forms
Imports Xunit

''' <summary>
''' The reports of the Анализи menu from their screens (SqlStandIn.Meni): filters typed, the report
''' button pressed, the rows read back from the report viewer ("Preview") or the grid ("Ekran").
''' The stand-in's seed (seed/40-analizi.sql) holds a receipt and an invoice of articles 001002 and
''' 002001 in unit 1 and a price difference of 002001; wtrg.sql three items of 001001.
''' </summary>
<Collection("WTrgP")>
Public Class AnaliziTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Presses the screen's report button with "Ekran" (grid) or "Preview" (viewer) chosen.</summary>
    Private Shared Sub Prikazi(ByVal p As Form, ByVal VoTabela As Boolean)
        CType(SqlStandIn.Kontrola(p, If(VoTabela, "btnEkran", "btnPreview")), RadioButton).Checked = True
        CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
    End Sub

    ''' <summary>The report window the button opened, closed after its rows are read.</summary>
    Private Shared Function Izvestaj() As WTrgP.IzvPreglOpst
        Return Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
    End Function

    ''' <summary>The rows of the report's grid ("Ekran"), its total rows left out: the given columns, joined.</summary>
    Private Shared Function RediciVoTabela(ByVal Izv As WTrgP.IzvPreglOpst, ParamArray Koloni() As String) As String()
        Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
        Dim Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().ToList()
        Izv.Close()
        Return Redovi.Where(Function(r) Not IsDBNull(r(Koloni(0)))).
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Convert.ToString(r(k))))).ToArray()
    End Function

    ''' <summary>The rows the viewer shows on page Strana: the given columns, joined.</summary>
    Private Shared Function RediciVoPregled(ByVal Izv As WTrgP.IzvPreglOpst, ByVal Strana As Integer, ParamArray Koloni() As String) As String()
        Dim Pregled As CrystalReportViewer = Izv.Controls.OfType(Of CrystalReportViewer)().Single()
        Pregled.ShowNthPage(Strana)
        Dim Mreza As DataGridView = Pregled.Controls.OfType(Of DataGridView)().Single()
        Return Mreza.Rows.Cast(Of DataGridViewRow)().Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Convert.ToString(r.Cells(k).Value)))).ToArray()
    End Function

    ''' <summary>How many times the stand-in has run the procedure so far.</summary>
    Private Function Povikani(ByVal Procedura As String) As Integer
        Return Sql.Log().Split({vbLf}, StringSplitOptions.None).Count(Function(l) l.Contains("EXEC " & Procedura & " "))
    End Function

    <Fact>
    Public Sub TekovnaZalihaNaGrupaVoTabela()
        Dim Redici As String() = Nothing, Odbieno As Boolean
        Sql.VoEkran(Of WTrgP.PodgZalPoOE)(Poraki, SqlStandIn.Meni("a-tekzal"),
            Sub(p)
                ' Without an org unit the program refuses the report with its message ("Nema
                ' vnesena organizaciona edinica") and runs no procedure.
                Dim Povici As Integer = Povikani("sp_lanvenex_zaliha_oe")
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = ""
                Prikazi(p, True)
                Odbieno = Poraki.Count = 1 AndAlso Povikani("sp_lanvenex_zaliha_oe") = Povici
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = "1"
                SqlStandIn.Kontrola(p, "txtGr").Text = "002"
                Prikazi(p, True)
                Redici = RediciVoTabela(Izvestaj(), "Sifra_Art", "Vlez", "Izlez", "Zaliha")
            End Sub)

        Assert.True(Odbieno)
        Assert.Contains("EXEC sp_lanvenex_zaliha_oe @Sifra_OE=1, @Koi_Artikli='S'", Sql.Log())
        Assert.Equal({"002001 110 12 98"}, Redici)
    End Sub

    ''' <summary>
    ''' a-tekzal: "Razbij" empties and locks the division; unticking it again leaves the division
    ''' open for the user to type one.
    ''' </summary>
    <Fact>
    Public Sub DivizijaSeOtvoraPoRazbij()
        Dim Otvoreno As Boolean
        Sql.VoEkran(Of WTrgP.PodgZalPoOE)(Poraki, SqlStandIn.Meni("a-tekzal"),
            Sub(p)
                CType(SqlStandIn.Kontrola(p, "chRazbij"), CheckBox).Checked = True
                CType(SqlStandIn.Kontrola(p, "chRazbij"), CheckBox).Checked = False
                Dim Div As TextBox = CType(SqlStandIn.Kontrola(p, "txtDivizija"), TextBox)
                Otvoreno = Div.Enabled AndAlso Not Div.ReadOnly
            End Sub)

        Assert.Empty(Poraki)
        Assert.True(Otvoreno)
    End Sub

    <Fact>
    Public Sub CenovnikNaPodgrupaVoPregled()
        Dim Redici As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgZalPoOE)(Poraki, SqlStandIn.Meni("a-cenovnik"),
            Sub(p)
                SqlStandIn.Kontrola(p, "txtPodg").Text = "000001"
                Prikazi(p, False)
                Redici = RediciVoPregled(Izvestaj(), 1, "Sifra_Art", "Malcena", "Zaliha")
                Izvestaj().Close()
            End Sub)

        Assert.Empty(Poraki)
        Assert.Contains("@Sifra_Podg='000001'", Sql.Log())
        Assert.Equal({"001001 65 120", "001002 70 130"}, Redici)
    End Sub

    <Fact>
    Public Sub AnalitikaNaDokumentiZaPeriod()
        Dim Dokumenti As String() = Nothing, Podgrupi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-analmatdok"),
            Sub(p)
                CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = False
                CType(SqlStandIn.Kontrola(p, "txtOd"), DateTimePicker).Value = New Date(2026, 11, 1)
                CType(SqlStandIn.Kontrola(p, "txtDo"), DateTimePicker).Value = New Date(2026, 12, 31)
                Prikazi(p, False)
                ' The seed's documents of these types (other areas add unit 1's documents of other types).
                Dokumenti = RediciVoPregled(Izvestaj(), 1, "Sifra_Dok", "Broj_Dok", "Iznos", "Rabat", "Danok").
                    Where(Function(r) {"20", "102", "10"}.Contains(r.Split(" "c)(0))).ToArray()
                Podgrupi = RediciVoPregled(Izvestaj(), 2, "Sifra_Podg", "Iznos")
                Izvestaj().Close()
            End Sub)

        Assert.Empty(Poraki)
        Assert.Contains("@Datum_Dok_Od='2026-11-01 00:00:00.000', @Datum_Dok_Do='2026-12-31 00:00:00.000'", Sql.Log())
        ' The receipt of 11-10 (100 x 45 at 5 %, 60 x 50 at 18 %), the shop's receipt of 12-01
        ' (seed/50-prodazba.sql), the invoice of 12-05 (20 x 60, 12 x 75 less 10 %); per subgroup with tax.
        Assert.Equal({"20 1 7500 0 765", "102 1 4750 0 562.5", "10 1 2010 90 205.8"}, Dokumenti)
        Assert.Equal({"000001 8347.5", "000002 7445.8"}, Podgrupi)
    End Sub

    <Fact>
    Public Sub PrometPoArtikliZaPeriodVoTabela()
        Dim Redici As String() = Nothing, Odbieno As Boolean
        Sql.VoEkran(Of WTrgP.PodgPromArt)(Poraki, SqlStandIn.Meni("a-promart"),
            Sub(p)
                ' Without an org unit or a group of units the program refuses the report.
                Dim Povici As Integer = Povikani("sp_stavr_prom_art_n")
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = ""
                Prikazi(p, True)
                Odbieno = Poraki.Count = 1 AndAlso Povikani("sp_stavr_prom_art_n") = Povici
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = "1"
                CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = False
                CType(SqlStandIn.Kontrola(p, "txtOd"), DateTimePicker).Value = New Date(2026, 12, 1)
                CType(SqlStandIn.Kontrola(p, "txtDo"), DateTimePicker).Value = New Date(2026, 12, 31)
                SqlStandIn.Kontrola(p, "txtArtOd").Text = "001002"
                SqlStandIn.Kontrola(p, "txtArtDo").Text = "002001"
                Prikazi(p, True)
                Redici = RediciVoTabela(Izvestaj(), "Sifra_Art", "PocSost", "Vlez", "Izlez", "KrajSost")
            End Sub)

        Assert.True(Odbieno)
        Assert.Contains("@Sifra_Art_Od='001002'", Sql.Log())
        Assert.Equal({"001002 100 50 20 130", "002001 60 50 12 98"}, Redici)
    End Sub

    ''' <summary>
    ''' The other reports of the menu, each from its screen for unit 1 and the dates 11-01 to 12-31
    ''' of the seed's documents (the stock at orders has no dates): the procedure it runs and the first column of the rows the viewer
    ''' shows (documents as type/number, articles, tax rates, orders, document types).
    ''' </summary>
    <Theory>
    <InlineData("a-AMD-brz", "sp_AMD_BRZ", "Sifra_Dok", "20 102 10", True)>
    <InlineData("a-AMD_vreme", "sp_Anal_MatDok_SoVreme", "Sifra_Dok", "20 10 102", True)>
    <InlineData("a-det_preg_matdok", "sp_Anal_MatDok_PoTarifi", "POsn", "18 5", True)>
    <InlineData("a-listarabat", "sp_Anal_MatDok_Art", "Sifra_Art", "001002 002001", True)>
    <InlineData("a-ORC_podok", "sp_Anal_MatDok_ORC_PoArt", "Sifra_Art", "001002 002001", True)>
    <InlineData("a-promtar", "sp_PrometTarifi", "POsn", "18 5", True)>
    <InlineData("a-anal_naracki", "sp_Pregled_Narac", "Broj_Nar", "1", True)>
    <InlineData("a-sumpregl_podok", "sp_Pregl_Sumaren_PoDok", "Sifra_Dok", "10 20 102", True)>
    <InlineData("a-odjava", "sp_stavr_prom_art_n", "Sifra_Art", "001001 001002 002001", True)>
    <InlineData("a-zal_ponar", "sp_SoNar_zaliha_oe", "Sifra_Art", "001001 002001", False)>
    Public Sub DrugiIzvestaiOdMenito(ByVal Kod As String, ByVal Procedura As String, ByVal Kolona As String, ByVal Redici As String, ByVal SoDatumi As Boolean)
        Dim Procitani As String = Nothing
        Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni(Kod),
            Sub(p)
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = "1"
                If SoDatumi Then
                    CType(SqlStandIn.Kontrola(p, "txtOd"), DateTimePicker).Value = New Date(2026, 11, 1)
                    CType(SqlStandIn.Kontrola(p, "txtDo"), DateTimePicker).Value = New Date(2026, 12, 31)
                End If
                Prikazi(p, False)
                Dim Izv As WTrgP.IzvPreglOpst = Izvestaj()
                ' The rows of the seed's own values, in the report's order (other areas add unit 1's
                ' documents of other types, e.g. the livestock type 75 without tax).
                Procitani = String.Join(" ", RediciVoPregled(Izv, Izv.dsTek.Tables.IndexOf(Procedura) + 1, Kolona).
                    Where(Function(r) Redici.Split(" "c).Contains(r)))
                Izv.Close()
            End Sub)

        Assert.Empty(Poraki)
        Assert.Contains("EXEC " & Procedura & " ", Sql.Log())
        Assert.Equal(Redici, Procitani)
    End Sub

    <Fact>
    Public Sub KarticaArtiklSoRazlikiVoCeni()
        Dim Stavki As String() = Nothing, Razliki As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgKartArt)(Poraki, SqlStandIn.Meni("a-kartart"),
            Sub(p)
                SqlStandIn.Kontrola(p, "txtArt").Text = "002001"
                CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = True
                Prikazi(p, False)
                Stavki = RediciVoPregled(Izvestaj(), 1, "Sifra_Dok", "Broj_Dok", "Vlez", "Izlez")
                Razliki = RediciVoPregled(Izvestaj(), 2, "Broj_RazlProd", "Kolic", "StaraCena", "NovaCena", "Vr_Vlez")
                Izvestaj().Close()
            End Sub)

        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_Stavr_RazlProd @Sifra_OE=", Sql.Log())
        Assert.Equal({"20 1 60 0", "102 1 50 0", "10 1 0 12"}, Stavki)
        Assert.Equal({"1 48 90 95 240"}, Razliki)
    End Sub

    <Fact>
    Public Sub PromenaNaCeniVoTabela()
        Dim Redici As String() = Nothing, Odbieno As Boolean
        Sql.VoEkran(Of WTrgP.PodgIzvPromCena)(Poraki, SqlStandIn.Meni("a-izv_prom_ceni"),
            Sub(p)
                ' Neither raised nor lowered prices asked for: the program refuses with its message.
                Dim Povici As Integer = Povikani("sp_IzvRazlCeni")
                CType(SqlStandIn.Kontrola(p, "chZgol"), CheckBox).Checked = False
                CType(SqlStandIn.Kontrola(p, "chNamal"), CheckBox).Checked = False
                Prikazi(p, True)
                Odbieno = Poraki.Count = 1 AndAlso Povikani("sp_IzvRazlCeni") = Povici
                CType(SqlStandIn.Kontrola(p, "chZgol"), CheckBox).Checked = True
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = "1"
                Prikazi(p, True)
                Redici = RediciVoTabela(Izvestaj(), "Sifra_Art", "PocetnaCena", "KrajnaCena", "Razlika")
            End Sub)

        Assert.True(Odbieno)
        Assert.Contains("EXEC sp_IzvRazlCeni @Sifra_OE=1, ", Sql.Log())
        ' Today's change of sugar from 55 to 60 for the 20 kg in stock (seed/70-uredi.sql).
        Assert.Equal({"001002 55.0000 60.0000 100"}, Redici)
    End Sub

    <Fact>
    Public Sub PromenaNaFiksniCeniVoTabela()
        Dim Redici As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgPregFixceni)(Poraki, SqlStandIn.Meni("a-prom_fix_ceni"),
            Sub(p)
                CType(SqlStandIn.Kontrola(p, "txtOd"), DateTimePicker).Value = New Date(2026, 11, 1)
                CType(SqlStandIn.Kontrola(p, "txtDo"), DateTimePicker).Value = New Date(2026, 12, 31)
                CType(SqlStandIn.Kontrola(p, "chNamal"), CheckBox).Checked = False
                Prikazi(p, True)
                Redici = RediciVoTabela(Izvestaj(), "Sifra_Art", "Tip", "Stara_Cena", "Nova_Cena")
            End Sub)

        Assert.Empty(Poraki)
        Assert.Contains("@Datum_Od='2026-11-01 00:00:00.000', @Datum_Do='2027-01-01 00:00:00.000'", Sql.Log())
        Assert.Contains("@ZgolNam='Z'", Sql.Log())
        ' The juice's first price raised from 70 to 75 on 12-01 (seed/40-analizi.sql).
        Assert.Equal({"002001 1 70.0000 75.0000"}, Redici)
    End Sub

    <Fact>
    Public Sub AktivnostiPoDenoviVoTabela()
        Dim Redici As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgAktivnosti)(Poraki, SqlStandIn.Meni("a-aktivnosti"),
            Sub(p)
                ' The screen sends its dates as text in the machine's format, which Konv.ObjVoDate
                ' reads back as written.
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = "1"
                CType(SqlStandIn.Kontrola(p, "txtOd"), DateTimePicker).Value = New Date(2026, 11, 15)
                CType(SqlStandIn.Kontrola(p, "txtDo"), DateTimePicker).Value = New Date(2026, 12, 31)
                Prikazi(p, True)
                Redici = RediciVoTabela(Izvestaj(), "Sifra_OE", "Datum", "BrDok", "Prodazba", "Naplata")
            End Sub)

        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_PreglAktivnosti @Sifra_OE=1, @KoiOE=NULL, @Datum_Od='2026-11-15 00:00:00.000', @Datum_Do='2026-12-31 23:59:59.000'", Sql.Log())
        ' The invoice of 12-05 (2010 and 205.8 tax) and the buyer's payment of 500 that day (seed/30-finansii.sql).
        Assert.Equal({"1 2026-12-05 1 2215.8 500"}, Redici)
    End Sub

    ''' <summary>
    ''' The documents in a currency of unit 2 (seed/40-analizi.sql) from their screens for October, in the
    ''' grid: the export invoice (20 kg at 1.20 EUR at 61.6) and the import calculation (50 kg at 0.60
    ''' EUR at 61.5 and 246 den. of costs).
    ''' </summary>
    <Theory>
    <InlineData("a-anal_devfakt", "Sifra_OE Broj_Dok KojaVal DevIznos Iznos", "2 1 978 24 1478.4")>
    <InlineData("a-anal_devkalk", "Sifra_OE Broj_Dok KojaVal DevIznos Iznos NabVrednost", "2 1 978 30 1845 2091")>
    Public Sub DevizniDokumentiVoTabela(ByVal Kod As String, ByVal Koloni As String, ByVal Redica As String)
        Dim Redici As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni(Kod),
            Sub(p)
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = "2"
                CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = False
                CType(SqlStandIn.Kontrola(p, "txtOd"), DateTimePicker).Value = New Date(2026, 10, 1)
                CType(SqlStandIn.Kontrola(p, "txtDo"), DateTimePicker).Value = New Date(2026, 10, 31)
                Prikazi(p, True)
                Redici = RediciVoTabela(Izvestaj(), Koloni.Split(" "c))
            End Sub)

        Assert.Empty(Poraki)
        Assert.Equal({Redica}, Redici)
    End Sub

    ''' <summary>
    ''' The trade book of unit 1 (a-trg_kniga) and of a discount store (a-trg_kniga_disk) from 11-01 to
    ''' 12-10, opened on 01-01, in the viewer: the row carried over, then the receipt of 11-10, the shop's
    ''' receipt of 12-01 and the invoice of 12-05 with their values with tax. Without a unit the program
    ''' refuses with its message.
    ''' </summary>
    <Theory>
    <InlineData("a-trg_kniga", "sp_KnigaTrg")>
    <InlineData("a-trg_kniga_disk", "sp_KnigaTrg_Diskont")>
    Public Sub TrgovskaKnigaVoPregled(ByVal Kod As String, ByVal Procedura As String)
        Dim Redici As String() = Nothing, Odbieno As Boolean
        Sql.VoEkran(Of WTrgP.PodgIzvTrgKniga)(Poraki, SqlStandIn.Meni(Kod),
            Sub(p)
                Dim Povici As Integer = Povikani(Procedura)
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = ""
                Prikazi(p, False)
                Odbieno = Poraki.Count = 1 AndAlso Povikani(Procedura) = Povici
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = "1"
                CType(SqlStandIn.Kontrola(p, "txtOtv"), DateTimePicker).Value = New Date(2026, 1, 1)
                CType(SqlStandIn.Kontrola(p, "txtPoc"), DateTimePicker).Value = New Date(2026, 11, 1)
                CType(SqlStandIn.Kontrola(p, "txtKraj"), DateTimePicker).Value = New Date(2026, 12, 10)
                Prikazi(p, False)
                Redici = RediciVoPregled(Izvestaj(), 1, "Opis", "Zadolzuvanje", "Razdolzuvanje")
                Izvestaj().Close()
            End Sub)

        Assert.True(Odbieno)
        Assert.Contains("EXEC " & Procedura & " ", Sql.Log())
        Assert.Equal({"Prenos 0 0", "Priemnica 8265 0", "Priem vo maloprodazba 5312.5 0", "Faktura 0 2215.8"}, Redici)
    End Sub

    <Fact>
    Public Sub AnalitikaNaTrgovskaKnigaVoTabela()
        Dim Redici As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgAnalKnigaTrg)(Poraki, SqlStandIn.Meni("a-anal_knigatrg"),
            Sub(p)
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = "1"
                CType(SqlStandIn.Kontrola(p, "txtOd"), DateTimePicker).Value = New Date(2026, 11, 1)
                CType(SqlStandIn.Kontrola(p, "txtDo"), DateTimePicker).Value = New Date(2026, 12, 31)
                Prikazi(p, True)
                Redici = RediciVoTabela(Izvestaj(), "InterenBr", "Broj", "ProdVredn", "VkalkDan")
            End Sub)

        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_PregledKnigaTrg @Sifra_OE=1, @Datum_Od='2026-11-01 00:00:00.000'", Sql.Log())
        ' The goods taken over on 11-03, typed into the book by hand (seed/40-analizi.sql).
        Assert.Equal({"1 P-15 1200.00 183.05"}, Redici)
    End Sub

    ''' <summary>
    ''' The stock against its levels (a-zal_mmo) and the requisition (a-mmo-1) of unit 1 in the grid: the
    ''' juice's 98 l against its minimum 100, and the 202 l that bring it up to its maximum 300
    ''' (seed/40-analizi.sql). Without a unit the program refuses with its message.
    ''' </summary>
    <Theory>
    <InlineData("a-zal_mmo", "sp_ZalihaMinMaxOpt", "Sifra_Art Zaliha Nivo Razlika", "002001 98 100 -2")>
    <InlineData("a-mmo-1", "sp_TrebovanjeMinMaxOpt", "Sifra_Art Zaliha Nivo ZaTrebuvanje", "002001 98 100 202")>
    Public Sub ZalihaSporedNivoaVoTabela(ByVal Kod As String, ByVal Procedura As String, ByVal Koloni As String, ByVal Redica As String)
        Dim Redici As String() = Nothing, Odbieno As Boolean
        Sql.VoEkran(Of WTrgP.PodgZalMMO)(Poraki, SqlStandIn.Meni(Kod),
            Sub(p)
                Dim Povici As Integer = Povikani(Procedura)
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = ""
                Prikazi(p, True)
                Odbieno = Poraki.Count = 1 AndAlso Povikani(Procedura) = Povici
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = "1"
                Prikazi(p, True)
                Redici = RediciVoTabela(Izvestaj(), Koloni.Split(" "c))
            End Sub)

        Assert.True(Odbieno)
        Assert.Equal({Redica}, Redici)
    End Sub

    <Fact>
    Public Sub NivoaNaZalihaPoOeSePostavuvaatIPregleduvaat()
        Dim Odbieno As Boolean, Redici As String() = Nothing
        Sql.VoEkran(Of WTrgP.ObrPromOptZalPoOe)(Poraki, SqlStandIn.Meni("a-optzal_oe_oe"),
            Sub(o)
                ' Without a unit the program refuses with its message.
                CType(SqlStandIn.Kontrola(o, "cmdObrabotka"), Button).PerformClick()
                Odbieno = Poraki.Count = 1
                SqlStandIn.Kontrola(o, "txtOrgEd").Text = "1"
                SqlStandIn.Kontrola(o, "txtSifArtOd").Text = "001001"
                SqlStandIn.Kontrola(o, "txtSifArtDo").Text = "001002"
                SqlStandIn.Kontrola(o, "txtMinZal").Text = "10"
                SqlStandIn.Kontrola(o, "txtMaxZal").Text = "50"
                SqlStandIn.Kontrola(o, "txtOptZal").Text = "30"
                CType(SqlStandIn.Kontrola(o, "cmdObrabotka"), Button).PerformClick()
            End Sub)
        Sql.VoEkran(Of WTrgP.PodgPrSostav)(Poraki, SqlStandIn.Meni("a-pregoptzal_oe"),
            Sub(p)
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = "1"
                Prikazi(p, True)
                Redici = RediciVoTabela(Izvestaj(), "Sifra_Art", "MinZal", "MaxZal", "OptZal", "Zaliha")
            End Sub)

        Assert.True(Odbieno)
        Assert.Single(Poraki)
        Assert.Contains("EXEC sp_PromOptZalPoOe @Sifra_OE=1, ", Sql.Log())
        Assert.Equal({"001001 10 50 30 120", "001002 10 50 30 130", "002001 100 300 200 98"}, Redici)
    End Sub

    <Fact>
    Public Sub AnalitikaNaRabotniNaloziVoTabela()
        Dim Redici As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgAnalRabNal)(Poraki, SqlStandIn.Meni("a-anal_rabnal"),
            Sub(p)
                ' The dates go as text in the machine's format, which Konv.ObjVoDate reads back.
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = "1"
                CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = False
                CType(SqlStandIn.Kontrola(p, "txtOd"), DateTimePicker).Value = New Date(2026, 11, 15)
                CType(SqlStandIn.Kontrola(p, "txtDo"), DateTimePicker).Value = New Date(2026, 12, 31)
                Prikazi(p, True)
                Redici = RediciVoTabela(Izvestaj(), "Sifra_oeRab", "Broj_RabN", "Status", "Kolic", "Vrednost")
            End Sub)

        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_Anal_RabNal @Sifra_OERab=1, @Datum_Od='2026-11-15 00:00:00.000'", Sql.Log())
        ' The open work order 1 of 12-01 for 100 loaves at 20 (seed/90-proizvodstvo.sql).
        Assert.Equal({"1 1 O 100 2000"}, Redici)
    End Sub

    <Fact>
    Public Sub SoKonfPregledEkranotSeOtvoraNaIzlezotNaOperatorot()
        ' Konfig konfpregled D (read at the login): a-analmatdok opens on the grid (Ekran), the output
        ' kept for this operator and screen (seed/99y-baza7.sql), not on the preview.
        Dim Ekran As Boolean, Preview As Boolean
        Izvrsi("UPDATE Konfig SET konfpregled = 'D'")
        Try
            Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-analmatdok"),
                Sub(p)
                    Ekran = CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked
                    Preview = CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET konfpregled = NULL")
        End Try

        Assert.Empty(Poraki)
        Assert.Contains("EXEC SP_Daj_KadeDefPregl @Operacija='a-analmatdok', @Sifra_Oper='operator'", Sql.Log())
        Assert.True(Ekran)
        Assert.False(Preview)
    End Sub

    Private Sub Izvrsi(ByVal Tekst As String)
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand(Tekst, v)
            v.Open()
            k.ExecuteNonQuery()
        End Using
    End Sub

End Class
