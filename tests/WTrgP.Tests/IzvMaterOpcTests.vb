Imports System.Data
Imports System.Windows.Forms
Imports CrystalDecisions.Windows.Forms
Imports Xunit

''' <summary>
''' The choices of the material reports' screens (IzvMater*) that called a procedure the stand-in
''' lacked: each screen opened from its menu code, the filters typed, the option chosen, then
''' "Ekran" (grid) or "Preview" (viewer) and Prikazi; the rows read back from the report window.
''' The rows come from seed/99c-izvmater.sql (unit 88, article 880001, client 008801), dated
''' October to December 2026; the screens' periods start at 1 January of this year (a-preg_cenpokomint's
''' at the 1st of this month) and end today, so the tests type the dates of 2026.
''' </summary>
<Collection("WTrgP")>
Public Class IzvMaterOpcTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Types a value into a field as a user does, moving the focus on so it is taken.</summary>
    Private Shared Sub Vnesi(ByVal p As Form, ByVal Ime As String, ByVal Vrednost As String)
        Dim c As Control = SqlStandIn.Kontrola(p, Ime)
        c.Focus()
        c.Text = Vrednost
        p.SelectNextControl(c, True, True, True, True)
    End Sub

    '''<summary>Sets a date field as a user does: it takes the focus, gets the date, and is left.</summary>
    Private Shared Sub VnesiDatum(ByVal p As Form, ByVal Ime As String, ByVal Datum As Date)
        Dim Pole = CType(SqlStandIn.Kontrola(p, Ime), WTrgP.DatumTextBox)
        Pole.Focus()
        Pole.Value = Datum
        p.SelectNextControl(Pole, True, True, True, True)
    End Sub

    Private Shared Sub Stikliraj(ByVal p As Form, ByVal Ime As String, ByVal Da As Boolean)
        Dim c As Control = SqlStandIn.Kontrola(p, Ime)
        If TypeOf c Is RadioButton Then CType(c, RadioButton).Checked = Da Else CType(c, CheckBox).Checked = Da
    End Sub

    ''' <summary>Presses Prikazi with "Ekran" (grid) or "Preview" (viewer) chosen.</summary>
    Private Shared Sub Prikazi(ByVal p As Form, ByVal VoTabela As Boolean)
        CType(SqlStandIn.Kontrola(p, If(VoTabela, "btnEkran", "btnPreview")), RadioButton).Checked = True
        CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
    End Sub

    ''' <summary>The report window Prikazi opened.</summary>
    Private Shared Function Izvestaj() As WTrgP.IzvPreglOpst
        Return Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
    End Function

    ''' <summary>The grid's rows ("Ekran"), total rows left out: the given columns joined; the window is closed.</summary>
    Private Shared Function VoTabela(ParamArray Koloni() As String) As String()
        Dim Izv As WTrgP.IzvPreglOpst = Izvestaj()
        Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
        Dim Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().ToList()
        Izv.Close()
        Return Redovi.Where(Function(r) Not IsDBNull(r(Koloni(0)))).
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Convert.ToString(r(k))))).ToArray()
    End Function

    ''' <summary>
    ''' The viewer's rows ("Preview") on every page (one page a table: the report's, then its
    ''' subreports') that has the given columns, joined; the window is closed.
    ''' </summary>
    Private Shared Function VoPregled(ParamArray Koloni() As String) As String()
        Dim Izv As WTrgP.IzvPreglOpst = Izvestaj()
        Dim Pregled As CrystalReportViewer = Izv.Controls.OfType(Of CrystalReportViewer)().Single()
        Dim Rez As New List(Of String)
        Dim Strana As Integer = 1
        Do
            Pregled.ShowNthPage(Strana)
            If Pregled.GetCurrentPageNumber() <> Strana Then Exit Do
            Dim Mreza As DataGridView = Pregled.Controls.OfType(Of DataGridView)().Single()
            If Koloni.All(Function(k) Mreza.Columns.Contains(k)) Then
                Rez.AddRange(Mreza.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).
                             Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Convert.ToString(r.Cells(k).Value)))))
            End If
            Strana += 1
        Loop
        Izv.Close()
        Return Rez.ToArray()
    End Function

    ''' <summary>How many times the stand-in has answered 2812 so far.</summary>
    Private Function Neuspesni() As Integer
        Return Sql.Log().Split({vbLf}, StringSplitOptions.None).Count(Function(l) l.Contains("error 2812"))
    End Function

    ''' <summary>
    ''' a-kartart, the item card of 880001 in unit 88: "Pofaktnar" lists the order with what was
    ''' invoiced on it; "Razlceni" adds the price change of 2026-10-20 as a subreport; "Metg" (at
    ''' purchase prices) the financial difference of 2026-10-25, with its 18 % tax ("So danok" is on).
    ''' </summary>
    <Fact>
    Public Sub KarticaArtiklPoNarackiRazlikiIMetg()
        Dim PoNar As String() = Nothing, Razl As String() = Nothing, Fin As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Sql.VoEkran(Of WTrgP.PodgKartArt)(Poraki, SqlStandIn.Meni("a-kartart"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "88")
                Vnesi(p, "txtArt", "880001")
                VnesiDatum(p, "txtOd", New Date(2026, 1, 1))
                VnesiDatum(p, "txtDo", New Date(2026, 12, 31))
                Stikliraj(p, "chPoFaktNar", True)
                Prikazi(p, True)
                PoNar = VoTabela("Broj_Nar", "Sifra_Kup", "Naracano", "Fakturirano", "Ostanato")
                Stikliraj(p, "chPoFaktNar", False)
                Stikliraj(p, "chRazCeni", True)
                Prikazi(p, False)
                Razl = VoPregled("Sifra_Razl", "Broj_Razl", "Razlika")
                Stikliraj(p, "chRazCeni", False)
                Stikliraj(p, "optMetg", True)
                Prikazi(p, False)
                Fin = VoPregled("Broj_RazlFin", "Vr_Vlez")
            End Sub)

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Equal({"8801 008801 6.0000 4 2"}, PoNar)
        Assert.Equal({"902 8801 60"}, Razl)
        Assert.Equal({"8801 14.16"}, Fin)
    End Sub

    ''' <summary>
    ''' a-tekzal in unit 88: "Razbij" counts the 3 sets 880002 as their 6 pieces of 880001 (8 of its
    ''' own); "Ceni na datum" gives the stock on the day; without "Stavki" the stock sums per subgroup;
    ''' by the unit group G88 (unit 88) per unit, also broken down.
    ''' </summary>
    <Fact>
    Public Sub TekovnaZalihaRazbienaNaDatumIBezStavki()
        Dim Razb As String() = Nothing, NaDatum As String() = Nothing, Sum As String() = Nothing
        Dim Grupa As String() = Nothing, GrupaRazb As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Sql.VoEkran(Of WTrgP.PodgZalPoOE)(Poraki, SqlStandIn.Meni("a-tekzal"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "88")
                Stikliraj(p, "chRazbij", True)
                Prikazi(p, True)
                Razb = VoTabela("Sifra_Art", "Zaliha")
                Stikliraj(p, "chRazbij", False)
                Stikliraj(p, "chNaBaranDatum", True)
                Prikazi(p, True)
                NaDatum = VoTabela("Sifra_Art", "Zaliha")
                Stikliraj(p, "chNaBaranDatum", False)
                Stikliraj(p, "chStavki", False)
                Prikazi(p, True)
                Sum = VoTabela("Sifra_Podg", "BrArt", "Zaliha")
                Stikliraj(p, "chStavki", True)
                Vnesi(p, "txtOrgEd", "")
                Vnesi(p, "txtGOrgEd", "G88")
                Prikazi(p, True)
                Grupa = VoTabela("Sifra_OE", "Sifra_Art", "Zaliha")
                Stikliraj(p, "chRazbij", True)
                Prikazi(p, True)
                GrupaRazb = VoTabela("Sifra_OE", "Sifra_Art", "Zaliha")
            End Sub)

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Equal({"880001 14", "880003 -1", "880009 -5"}, Razb)
        Assert.Equal({"880001 8", "880002 3", "880003 -1", "880009 -5"}, NaDatum)
        Assert.Equal({"000001 4 5"}, Sum)
        Assert.Equal({"88 880001 8", "88 880002 3", "88 880003 -1", "88 880009 -5"}, Grupa)
        Assert.Equal({"88 880001 14", "88 880003 -1", "88 880009 -5"}, GrupaRazb)
    End Sub

    ''' <summary>a-tekzal by the unit group G88 with the zero-stock choice: the heading names zero stock.</summary>
    <Fact>
    Public Sub ZalihaNaGrupaSoNulaVoNaslovot()
        Dim Naslov As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgZalPoOE)(Poraki, SqlStandIn.Meni("a-tekzal"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "")
                Vnesi(p, "txtGOrgEd", "G88")
                Stikliraj(p, "optNula", True)
                Prikazi(p, True)
                Naslov = Izvestaj().lblNaslovGrid1.Items.Cast(Of String)().ToArray()
                Izvestaj().Close()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Contains(CStr(CallByName(SqlStandIn.ModPrv.GetField("resOpisi").GetValue(Nothing), "GetStrRob", CallType.Method, "n-zal_edn_nula")), Naslov)
    End Sub

    ''' <summary>
    ''' a-analmatdok in unit 88: "Zbirno" sums the documents per type; "Po art" adds the subgroup
    ''' subreport; "Meni fin razl" the financial difference of 2026-10-25.
    ''' </summary>
    <Fact>
    Public Sub AnalizaMatDokZbirnoPoArtIFinRazliki()
        Dim Zbir As String() = Nothing, Podgr As String() = Nothing, Fin As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-analmatdok"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "88")
                VnesiDatum(p, "txtOd", New Date(2026, 1, 1))
                VnesiDatum(p, "txtDo", New Date(2026, 12, 31))
                Stikliraj(p, "optZbirno", True)
                Prikazi(p, True)
                Zbir = VoTabela("Sifra_Dok", "BrDok", "Kolic", "Iznos")
                Stikliraj(p, "optZbirno", False)
                Stikliraj(p, "chArtikli", True)
                Prikazi(p, False)
                Podgr = VoPregled("Sifra_Podg", "Kolic", "Iznos")
                Stikliraj(p, "chArtikli", False)
                Stikliraj(p, "chFinRazl", True)
                Prikazi(p, False)
                Fin = VoPregled("Broj_RazlFin", "Sifra_Art", "Vlez")
            End Sub)

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Equal({"10 1 10 500", "20 3 15 660", "75 1 0 0"}, Zbir)
        ' The articles' rows (without tax), then the subgroup subreport with tax.
        Assert.Equal({"000001 16 820", "000001 3 240", "000001 1 50", "000001 5 50", "000001 25 1368.8"}, Podgr)
        Assert.Equal({"8801 880001 14.16"}, Fin)
    End Sub

    ''' <summary>a-ORC_podok "Po dok": invoice 8802 of unit 88, its value against its purchase value.</summary>
    <Fact>
    Public Sub OstvarenaRazlikaPoDokumenti()
        Dim Redici As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Sql.VoEkran(Of WTrgP.PodgORCPoDok)(Poraki, SqlStandIn.Meni("a-ORC_podok"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "88")
                VnesiDatum(p, "txtOd", New Date(2026, 1, 1))
                VnesiDatum(p, "txtDo", New Date(2026, 12, 31))
                Stikliraj(p, "optDokum", True)
                Prikazi(p, True)
                Redici = VoTabela("Broj_Dok", "Iznos", "Nabavna", "Razlika")
            End Sub)

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Equal({"8802 500 260 240"}, Redici)
    End Sub

    ''' <summary>a-trg_kniga "Usl": the service 880003 billed on invoice 8802 of unit 88.</summary>
    <Fact>
    Public Sub EvidencijaTrgovskiUslugi()
        Dim Redici As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-trg_kniga"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "88")
                Stikliraj(p, "chUsl", True)
                VnesiDatum(p, "txtOd", New Date(2026, 1, 1))
                VnesiDatum(p, "txtDo", New Date(2026, 12, 31))
                Prikazi(p, False)
                Redici = VoPregled("Broj_Dok", "Sifra_Art", "Kolic", "Iznos", "IznosSoDanok")
            End Sub)

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Equal({"8802 880003 1 50 59"}, Redici)
    End Sub

    ''' <summary>a-anal-dok-stocar "Po kat" (which the screen shows in Preview): the two calves of unit 88 under category R.</summary>
    <Fact>
    Public Sub DokumentiStocarstvoPoKategorii()
        Dim Redici As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-anal-dok-stocar"),
            Sub(p)
                Vnesi(p, "txtOrged", "88")
                VnesiDatum(p, "txtDatumOd", New Date(2026, 1, 1))
                VnesiDatum(p, "txtDatumDo", New Date(2026, 12, 31))
                Stikliraj(p, "optPoKategorii", True)
                Prikazi(p, False)
                Redici = VoPregled("Sifra_OE", "Tip", "Broj", "Tezina", "Iznos")
            End Sub)

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Equal({"88 R 2 75 15000"}, Redici)
    End Sub

    ''' <summary>a-anal_devkalk "Po art": receipt 8804 of unit 88 in euros, by article.</summary>
    <Fact>
    Public Sub DevizniKalkulaciiPoArtikli()
        Dim Redici As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-anal_devkalk"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "88")
                VnesiDatum(p, "txtOd", New Date(2026, 1, 1))
                VnesiDatum(p, "txtDo", New Date(2026, 12, 31))
                Stikliraj(p, "chArtikli", True)
                Prikazi(p, True)
                Redici = VoTabela("Sifra_Art", "Kolic", "DevIznos", "Iznos")
            End Sub)

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Equal({"880001 2 20 1230"}, Redici)
    End Sub

    ''' <summary>a-izv_prom_ceni "Izv pretar": the price change 902/8801 of unit 88 with the tax in its values.</summary>
    <Fact>
    Public Sub IzvestajZaPretarifiranje()
        Dim Redici As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-izv_prom_ceni"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "88")
                VnesiDatum(p, "txtOd", New Date(2026, 1, 1))
                VnesiDatum(p, "txtDo", New Date(2026, 12, 31))
                Stikliraj(p, "chPretar", True)
                Prikazi(p, True)
                Redici = VoTabela("Broj_Razl", "Sifra_Art", "StaraVrednost", "NovaVrednost", "NovDanok", "Razlika")
            End Sub)

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Equal({"8801 880001 600 660 100.68 60"}, Redici)
    End Sub

    ''' <summary>
    ''' a-odjava "Zemi prod do denes" from 1 January 2026 (the end date is today, its field disabled):
    ''' unit 88's stock on that day (none), what went out after it up to today and the stock today.
    ''' </summary>
    <Fact>
    Public Sub OdjavaSoProdazbaDoDenes()
        Dim Redici As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-odjava"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "88")
                Stikliraj(p, "chProdDoDenes", True)
                VnesiDatum(p, "txtOd", New Date(2026, 1, 1))
                Prikazi(p, True)
                Redici = VoTabela("Sifra_Art", "Zaliha", "ProdDoDenes", "ZalihaDenes")
            End Sub)

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Equal({"880001 0 4 8", "880002 0 0 3", "880003 0 1 -1", "880009 0 5 -5"}, Redici)
    End Sub

    ''' <summary>a-preg_cenpokomint "Izm cenovnici": client 008801's price of 880001 lowered from 100 to 95.</summary>
    <Fact>
    Public Sub IzmeniNaCenovnici()
        Dim Redici As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-preg_cenpokomint"),
            Sub(p)
                Stikliraj(p, "optIzmCenovnici", True)
                VnesiDatum(p, "txtDatOd", New Date(2026, 12, 1))
                VnesiDatum(p, "txtDatDo", New Date(2026, 12, 31))
                Prikazi(p, True)
                Redici = VoTabela("Sifra_Kup", "Sifra_Art", "StaraCena", "Cena", "Korisnik")
            End Sub)

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Contains("008801 880001 100.0000 95.0000 operator", Redici)
    End Sub

    ''' <summary>a-promtar without "Stavki": unit 88's receipts summed at the 18 % rate.</summary>
    <Fact>
    Public Sub PrometPoTarifiBezStavki()
        Dim Redici As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-promtar"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "88")
                VnesiDatum(p, "txtOd", New Date(2026, 1, 1))
                VnesiDatum(p, "txtDo", New Date(2026, 12, 31))
                Stikliraj(p, "chStavki", False)
                Prikazi(p, True)
                Redici = VoTabela("PTar", "POsn", "BrDok", "Iznos", "Danok")
            End Sub)

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Equal({"001 18 3 660 118.8"}, Redici)
    End Sub

    ''' <summary>a-spis_fakt "Vredn plastamb": the 5 plastic crates on invoice 8802 of unit 88.</summary>
    <Fact>
    Public Sub VrednostNaPlasticnaAmbalaza()
        Dim Redici As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-spis_fakt"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "88")
                VnesiDatum(p, "txtOd", New Date(2026, 1, 1))
                VnesiDatum(p, "txtDo", New Date(2026, 12, 31))
                Stikliraj(p, "chDajTezAmb", True)
                Prikazi(p, True)
                Redici = VoTabela("Broj_Dok", "Kolic", "Tezina", "Iznos", "IznosSoDanok")
            End Sub)

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Equal({"8802 5 2.5 50 59"}, Redici)
    End Sub

    ''' <summary>
    ''' a-promart "Kont preg": unit 88's booked values against the stock at the last price (with tax),
    ''' only the articles that differ.
    ''' </summary>
    <Fact>
    Public Sub KontrolenPregledNaMagacin()
        Dim Redici As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-promart"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "88")
                VnesiDatum(p, "txtOd", New Date(2026, 1, 1))
                VnesiDatum(p, "txtDo", New Date(2026, 12, 31))
                Stikliraj(p, "chKontPr", True)
                Prikazi(p, True)
                Redici = VoTabela("Sifra_Art", "Zaliha", "Saldo", "VrZaliha", "Razlika")
            End Sub)

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Contains("880001 8 23.6 944 -920.4", Redici)
    End Sub

    ''' <summary>
    ''' a-zal_ponar in unit 88: "Razbij" sets the 2 ordered sets 880002 down as 4 more pieces of
    ''' 880001 against its stock of 8; "Ceni na datum" sets the orders against the stock on the day.
    ''' </summary>
    <Fact>
    Public Sub ZalihaPoNarackiRazbienaINaDatum()
        Dim Razb As String() = Nothing, NaDatum As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-zal_ponar"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "88")
                Stikliraj(p, "chRazbij", True)
                Prikazi(p, True)
                Razb = VoTabela("Sifra_Art", "Naracano", "Zaliha", "Ostanuva")
                Stikliraj(p, "chRazbij", False)
                Stikliraj(p, "chNaDatum", True)
                Prikazi(p, True)
                NaDatum = VoTabela("Sifra_Art", "Naracano", "Zaliha", "Ostanuva")
            End Sub)

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Equal({"880001 10 8 -2"}, Razb)
        Assert.Equal({"880001 6 8 2", "880002 2 3 1"}, NaDatum)
    End Sub

    ''' <summary>
    ''' a-det_preg_matdok "Samosubrep": no documents in the main part, only the tax-rate subreport of
    ''' unit 88's receipts, the screen's default direction (their items at 18 %).
    ''' </summary>
    <Fact>
    Public Sub DetalnaAnalizaSamoSubreporti()
        Dim Tarifi As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-det_preg_matdok"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "88")
                VnesiDatum(p, "txtOd", New Date(2026, 1, 1))
                VnesiDatum(p, "txtDo", New Date(2026, 12, 31))
                Stikliraj(p, "chSamoSubRep", True)
                Prikazi(p, False)
                Tarifi = VoPregled("PTar", "POsn", "Iznos")
            End Sub)

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Contains("EXEC sp_AMD_Prazna", Sql.Log())
        Assert.Equal({"001 18 660"}, Tarifi)
    End Sub

    ''' <summary>a-potr_repro (default run): unit 88's receipts per article, with their purchase value.</summary>
    <Fact>
    Public Sub PotrosokNaRepromaterijali()
        Dim Redici As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-potr_repro"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "88")
                VnesiDatum(p, "txtOd", New Date(2026, 1, 1))
                VnesiDatum(p, "txtDo", New Date(2026, 12, 31))
                Prikazi(p, True)
                Redici = VoTabela("Sifra_Art", "Kolic", "NabVrednost")
            End Sub)

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Equal({"880001 12 1630", "880002 3 240"}, Redici)
    End Sub

    ''' <summary>
    ''' a-preg_konsig: by default the declarations of unit 88's consignment entry and exit; "Kons izl"
    ''' only the exit; "Kart kons" the turnover of 880001 in the consignment warehouse.
    ''' </summary>
    <Fact>
    Public Sub ListaNaDeklaraciiKonsignacija()
        Dim Redici As String() = Nothing, Izlezi As String() = Nothing, Kartica As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-preg_konsig"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "88")
                Prikazi(p, True)
                Redici = VoTabela("Broj_Kons", "ECD", "Sifra_Art", "Kolic", "Iznos")
                Stikliraj(p, "optKonsIzl", True)
                Prikazi(p, True)
                Izlezi = VoTabela("Broj_Kons", "ECD", "Sifra_Art", "Kolic", "Iznos")
                Stikliraj(p, "optKartica", True)
                Prikazi(p, True)
                Kartica = VoTabela("Sifra_Art", "Vlez", "Izlez", "Saldo")
            End Sub)

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Equal({"8801 ECD-88 880001 10.0000 20", "8802 ECD-88I 880001 4.0000 8"}, Redici)
        Assert.Equal({"8802 ECD-88I 880001 4.0000 8"}, Izlezi)
        Assert.Equal({"880001 10 4 6"}, Kartica)
    End Sub

    ''' <summary>a-pregl-cenpopodgr (default run): client 008801's own 5 % on subgroup 000001.</summary>
    <Fact>
    Public Sub CeniPoPodgrupiNaKlienti()
        Dim Redici As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-pregl-cenpopodgr"),
            Sub(p)
                Prikazi(p, True)
                Redici = VoTabela("Sifra_Kup", "Tip_Podelba", "Sifra_Podelba", "Uces")
            End Sub)

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Contains("008801 B 000001 5.0000", Redici)
    End Sub

    ''' <summary>
    ''' a-ceni_po_grorged for group G88 (unit 88): "Cen gr OE site" its price of 880001 (105) against the
    ''' catalog's; "Cen gr OE nab" the last purchase price of 880001 there (615, the receipt in euros);
    ''' "Razlcenisoart" the difference of 5 between the group's price and the catalog's.
    ''' </summary>
    <Fact>
    Public Sub CeniPoGrupiOrgEdinici()
        Dim Site As String() = Nothing, Nab As String() = Nothing, Razl As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-ceni_po_grorged"),
            Sub(p)
                Vnesi(p, "txtGOrgEd", "G88")
                Vnesi(p, "txtOrgEd", "88")
                Stikliraj(p, "optCenSiteGOrgEd", True)
                Prikazi(p, True)
                Site = VoTabela("Sif_GrOrg", "Sifra_Art", "Cena", "KatCena", "MarzaN")
                Stikliraj(p, "optCenNabCeni", True)
                Prikazi(p, True)
                Nab = VoTabela("Sifra_Art", "PoslNabCena")
                Stikliraj(p, "optRazlCeniLanvenexCenGrOrg", True)
                Prikazi(p, True)
                Razl = VoTabela("Sif_GrOrg", "Sifra_Art", "Razlika")
            End Sub)

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Contains("G88 880001 105.0000 100 5", Site)
        Assert.Contains("880001 615", Nab)
        Assert.Equal({"G88 880001 5"}, Razl)
    End Sub

    ''' <summary>a-aktivnosti "Po obj": unit 88's sale to client 008801 (invoice 8802, 590 with tax).</summary>
    <Fact>
    Public Sub AktivnostiPoObjekti()
        Dim Redici As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-aktivnosti"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "88")
                VnesiDatum(p, "txtOd", New Date(2026, 1, 1))
                VnesiDatum(p, "txtDo", New Date(2026, 12, 31))
                Stikliraj(p, "chPrikPoObj", True)
                Prikazi(p, True)
                Redici = VoTabela("Sifra_OE", "Sifra_Kup", "Prodazba", "BrDok")
            End Sub)

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Equal({"88 008801 590 1"}, Redici)
    End Sub

    ''' <summary>
    ''' a-pregvlzil (default run) for November 2026: declaration 2026/8801 of invoice 10/8802, its
    ''' item under tariff number 8801100000, in the grid ("Ekran") and in the viewer ("Preview").
    ''' </summary>
    <Fact>
    Public Sub PregledEvidencijaDeklaracii()
        Dim Tabela As String() = Nothing, Pregled As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Sql.VoEkran(Of WTrgP.PodgPreglEvDekl)(Poraki, SqlStandIn.Meni("a-pregvlzil"),
            Sub(p)
                VnesiDatum(p, "txtDatumOd", New Date(2026, 11, 1))
                VnesiDatum(p, "txtDatumDO", New Date(2026, 11, 30))
                Prikazi(p, True)
                Tabela = VoTabela("Rbr", "BrojDok", "Sifra_Kup", "CarBroj", "Ime", "NetoTez", "BrutoTez", "FaktVred", "StatVred")
                Prikazi(p, False)
                Pregled = VoPregled("Godina", "Rbr", "Reg_Vozilo", "Gran_Premin")
            End Sub)

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Equal({"8801 88-10-8802 008801 8801100000 Artikli 88 20.0000 22.0000 400.0000 410.0000"}, Tabela)
        Assert.Equal({"2026 8801 SK-8801-AB Tabanovce"}, Pregled)
    End Sub

    ''' <summary>
    ''' a-vlizl: a new declaration 2026/8802, "cmd-prevz-dok" asks for the invoice; 94/110/1 (seed/94-menadzment.sql)
    ''' typed and the question left with Kraj: the invoice is not read, nothing is taken over.
    ''' </summary>
    <Fact>
    Public Sub DeklaracijaNePrevzemaFakturaPoOtkaz()
        Dim BrojDok As String = Nothing, Pred As Integer = Sql.Log().Length
        Sql.VoEkran(Of WTrgP.NorrelorKojDok)(Poraki,
            Sub()
                SqlStandIn.Meni("a-vlizl")()
                Dim m As Form = Application.OpenForms.OfType(Of WTrgP.MaskEvDekl)().Single()
                Vnesi(m, "txtGodina", "2026") : Vnesi(m, "txtRbr", "8802")
                CType(SqlStandIn.Kontrola(m, "cmdPrezemi"), Button).PerformClick()
                BrojDok = SqlStandIn.Kontrola(m, "txtBrojDok").Text
                m.Dispose()
            End Sub,
            Sub(d)
                Vnesi(d, "txtOE", "94") : Vnesi(d, "txtDok", "110") : Vnesi(d, "txtBroj", "1")
                CType(SqlStandIn.Kontrola(d, "cmdKraj"), Button).PerformClick()
            End Sub)

        Assert.Equal("", BrojDok)
        Assert.DoesNotContain("SP_PodigniDevFra", Sql.Log().Substring(Pred))
    End Sub
End Class
