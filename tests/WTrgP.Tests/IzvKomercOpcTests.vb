Imports System.Data
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The commercial report screens' options, groupings and outputs that ended in error 2812,
''' chosen as a user does: the option, then Ekran (the rows in a grid) or Preview (the viewer). The
''' rows are seed/99b-izvkomerc.sql's: unit 87's documents and routes of September 2027.
''' </summary>
<Collection("WTrgP")>
Public Class IzvKomercOpcTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Types Tekst into a field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        If TypeOf Pole Is DateTimePicker Then
            CType(Pole, DateTimePicker).Value = Date.Parse(Tekst)
            Return
        ElseIf TypeOf Pole Is WTrgP.DatumTextBox Then
            CType(Pole, WTrgP.DatumTextBox).Value = Date.Parse(Tekst)
            Return
        End If
        Pole.Focus()
        Pole.Text = Tekst
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    Private Shared Sub Izberi(ByVal Ekran As Form, ByVal Ime As String)
        Dim Kopce As Control = SqlStandIn.Kontrola(Ekran, Ime)
        If TypeOf Kopce Is RadioButton Then CType(Kopce, RadioButton).Checked = True Else CType(Kopce, CheckBox).Checked = True
    End Sub

    ''' <summary>Ticks the item of code Kod in a checked list.</summary>
    Private Shared Sub Cekiraj(ByVal Ekran As Form, ByVal Lista As String, ByVal Kod As String)
        Dim l = CType(SqlStandIn.Kontrola(Ekran, Lista), CheckedListBox)
        l.SetItemChecked(Enumerable.Range(0, l.Items.Count).First(Function(k) CType(l.Items(k), WTrgP.ArrListBox).getKod.Trim() = Kod), True)
    End Sub

    Private Shared Function Tekst(ByVal Vrednost As Object) As String
        If TypeOf Vrednost Is Decimal OrElse TypeOf Vrednost Is Double Then Return CDec(Vrednost).ToString("0.##")
        Return Convert.ToString(Vrednost).Trim()
    End Function

    ''' <summary>
    ''' Chooses Ekran (Izlez "btnEkran") or Preview ("btnPreview"), presses Prikazi and reads the report
    ''' window it opened: the grid's rows or the viewer's, as the given columns joined by blanks (rows
    ''' whose first column is empty, the grid's totals, left out).
    ''' </summary>
    Private Shared Function Prikazi(ByVal Ekran As Form, ByVal Izlez As String, ByVal ParamArray Koloni As String()) As String()
        Izberi(Ekran, Izlez)
        CType(SqlStandIn.Kontrola(Ekran, "cmdPrikazi"), Button).PerformClick()
        Return Citaj(Izlez = "btnEkran", Koloni)
    End Function

    ''' <summary>The rows of the last report window, from its grid (VoMreza) or its viewer; closes it.</summary>
    Private Shared Function Citaj(ByVal VoMreza As Boolean, ByVal Koloni As String()) As String()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Redovi As IEnumerable(Of Func(Of String, Object))
        If VoMreza Then
            Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
            Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                Select(Function(r) New Func(Of String, Object)(Function(k) r(k)))
        Else
            Dim Viewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
            Redovi = Viewer.Controls.OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().
                Select(Function(r) New Func(Of String, Object)(Function(k) r.Cells(k).Value))
        End If
        Dim Rezultat As String() = Redovi.Where(Function(r) Tekst(r(Koloni(0))) <> "").
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Tekst(r(k))))).ToArray()
        Izv.Close()
        Return Rezultat
    End Function

    ' a-periodruti grouped by salesman ("Grp po Patnik") for group G87 in September 2027: salesman 87
    ' planned 3 visits and made 2 (invoices of 1000 and 500), 88 planned 1 and made it (300). In the
    ' grid (sp_Pregl_periodRuti_NS) and in the viewer (sp_Pregl_periodRuti); with "Vrednosti" at rate 2
    ' the KPI report (sp_Pregl_PeriodRutiPoVrednosti) adds the value per visit and in the currency.
    <Fact>
    Public Sub PeriodicenPregledNaRutiPoPatnik()
        Dim Ekran As String() = Nothing, Preview As String() = Nothing, Vrednosti As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgRuti)(Poraki, SqlStandIn.Meni("a-periodruti"),
            Sub(p)
                Vnesi(p, "txtGrPat", "G87")
                Vnesi(p, "txtDatOd", "2027-09-01")
                Vnesi(p, "txtDatDo", "2027-09-30")
                Izberi(p, "optPatnik")
                Ekran = Prikazi(p, "btnEkran", "Sifra_Pat", "Planirani", "Poseteni", "Proc_Poseta", "Iznos")
                Preview = Prikazi(p, "btnPreview", "Sifra_Pat", "Planirani", "Poseteni", "Br_Dok", "Iznos")
                Izberi(p, "ChSoVrednosti")
                Vnesi(p, "txtKurs", "2")
                Vrednosti = Prikazi(p, "btnEkran", "Sifra_Pat", "Denovi", "Poseteni", "Iznos_Poseta", "Iznos_Val")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"87 3 2 66.67 1500", "88 1 1 100 300"}, Ekran)
        Assert.Equal({"87 3 2 2 1500", "88 1 1 1 300"}, Preview)
        Assert.Equal({"87 2 2 750 750", "88 1 1 300 150"}, Vrednosti)
        Assert.Contains("EXEC sp_Pregl_periodRuti_NS @Sifra_Pat=NULL, @Sifra_GrPat='G87'", Sql.Log())
    End Sub

    Private Shared Sub Otstrani(ByVal Ekran As Form, ByVal Ime As String)
        CType(SqlStandIn.Kontrola(Ekran, Ime), CheckBox).Checked = False
    End Sub

    ''' <summary>Types unit 87 and September 2027 into a report screen's unit and period fields.</summary>
    Private Shared Sub Septemvri(ByVal Ekran As Form, Optional ByVal Od As String = "txtOd", Optional ByVal Do_ As String = "txtDo")
        Vnesi(Ekran, "txtOrgEd", "87")
        Vnesi(Ekran, Od, "2027-09-01")
        Vnesi(Ekran, Do_, "2027-09-30")
    End Sub

    ' a-toplistavred for unit 87 in September 2027: with "Nabavki" the articles bought (100 coffee at 40,
    ' 50 tea at 20, 30 juice at 10), with "Prik. prodazba" beside them what was sold of them, and "Po
    ' brend" the sales of brand 87 (15 coffee and 10 tea for 1300): it swaps the salesman list for the
    ' brand list, so salesman 88, checked before, no longer filters.
    <Fact>
    Public Sub TopListaNaArtikliNabavkiIBrendovi()
        Dim Nabavki As String() = Nothing, SoProd As String() = Nothing, Brendovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgTopLista)(Poraki, SqlStandIn.Meni("a-toplistavred"),
            Sub(p)
                Septemvri(p)
                Izberi(p, "chNabavki")
                Nabavki = Prikazi(p, "btnEkran", "Sifra_Art", "Kolic", "NabCena", "Vrednost")
                Izberi(p, "chPrikProd")
                SoProd = Prikazi(p, "btnPreview", "Sifra_Art", "Kolic", "KolicProd", "VrednostProd")
                Otstrani(p, "chPrikProd")
                Otstrani(p, "chNabavki")
                Cekiraj(p, "lstPat", "88")
                Izberi(p, "chPoBrand")
                Brendovi = Prikazi(p, "btnEkran", "Sifra_Brand", "Ime_Brand", "Kolic", "Vrednost")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"008701 100 40 4000", "008702 50 20 1000", "008703 30 10 300"}, Nabavki)
        Assert.Equal({"008701 100 15 900", "008702 50 10 400", "008703 30 25 500"}, SoProd)
        Assert.Equal({"87 Brend 87 25 1300"}, Brendovi)
    End Sub

    ' a-toplistakup for unit 87 in September 2027: "Top 10" the buyers of each subgroup (008701 alone
    ' in coffee and tea; 008703 before 008701 in juices), "Nabavki" the suppliers 008704 and 008705.
    <Fact>
    Public Sub TopListaNaKupuvaciTop10IDobavuvaci()
        Dim Top10 As String() = Nothing, Dobavuvaci As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgTopLista)(Poraki, SqlStandIn.Meni("a-toplistakup"),
            Sub(p)
                Septemvri(p)
                Izberi(p, "chTop10")
                Top10 = Prikazi(p, "btnEkran", "Sifra_Podg", "Mesto", "Sifra_Kup", "Vrednost")
                Otstrani(p, "chTop10")
                Izberi(p, "chNabavki")
                Dobavuvaci = Prikazi(p, "btnPreview", "Sifra_Kup", "Kolic", "Vrednost")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"000001 1 008701 1300", "000002 1 008703 300", "000002 2 008701 200"}, Top10)
        Assert.Equal({"008704 150 5000", "008705 30 300"}, Dobavuvaci)
    End Sub

    ' a-toplistaorg with "Nabavki": unit 87 bought in September 2027 on 2 receipts from 2 suppliers.
    ' a-brand_pomes by article division 4 and date: 35 sold on 6.9 (20 of division 87 for 1000, 15
    ' juice without a division) and 15 on 7.9.
    <Fact>
    Public Sub NabavkiPoOrgEdIProdazbaPoPodelba4PoDatum()
        Dim Nabavki As String() = Nothing, PoDatum As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgTopLista)(Poraki, SqlStandIn.Meni("a-toplistaorg"),
            Sub(p)
                Septemvri(p)
                Izberi(p, "chNabavki")
                Nabavki = Prikazi(p, "btnEkran", "Sifra_OE", "BrDok", "Br_Dobav", "Vrednost")
            End Sub)
        Sql.VoEkran(Of WTrgP.PodgTopLista)(Poraki, SqlStandIn.Meni("a-brand_pomes"),
            Sub(p)
                Septemvri(p)
                Izberi(p, "optPod4Datum")
                PoDatum = Prikazi(p, "btnEkran", "Datum", "Sifra_4", "Kolic", "Vrednost")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"87 2 2 5300"}, Nabavki)
        Assert.Equal({"2027-09-06  15 300", "2027-09-06 87 20 1000", "2027-09-07  10 200", "2027-09-07 87 5 300"}, PoDatum)
    End Sub

    ' The code tables' screens with their Pregled button, which lists the table in a grid (seed 99b's
    ' rows of code 87 among them; the plan of the cost centres, which other tests list whole, gets its
    ' row for this run only): the row as its first columns joined by blanks.
    <Theory>
    <InlineData("a-edmeri", "EdMera ImeEdMera OpisEdMera", "K87 Kutija 87 Kutija od 12")>
    <InlineData("a-karakt", "Sifra_Karakt ImeKarakt SkrOzn", "87 Karakt 87 K87")>
    <InlineData("a-maskgrdiviz", "Gr_Div ImeGrDiv Sifra_Div ImeDiv", "G87 Grupa divizii 87 87 Divizija 87")>
    <InlineData("a-grupikonta", "Sif_GrAnalPlan Ime_GrAnalPlan Kto_anal ImeAnal", "870 Prihodi 87 8700 Prihodi 87")>
    <InlineData("a-normpresmtros", "Sif_Oper ImeOper ImePodOper ImeMasVid CenaPoCas", "87 Operacija 87 Podoperacija 87 Masini 87 870")>
    <InlineData("a-operac", "Sif_Oper ImeOper ImeOperGr", "000087 Operacija 87 Grupa operacii 87")>
    <InlineData("a-operac-gr", "Sif_OperGr ImeOperGr BrOperacii", "000087 Grupa operacii 87 1")>
    <InlineData("a-pog-plan-tros", "Godina ImeTrosM ImeDiv KolicPrinos", "2027 Parcela 38 Divizija 87 87",
                "INSERT INTO PlanTrosM VALUES (2027, 38, 87, 1, 10, 87, 'Plan 87')", "DELETE FROM PlanTrosM WHERE Godina = 2027 AND Sifra_Div = 87")>
    <InlineData("a-vid-mas", "Sifra_MasVid ImeMasVid SkrImeMasVid", "87 Masini 87 M87")>
    <InlineData("a-proizprocesfazi", "Ime_PProces RbrFaza Ime_PFaza DodOpisFaza", "Proces 87 1 Faza 87 Prva faza 87")>
    <InlineData("a-tippakuv", "Sifra_KatPak ImeKatPak", "87 Paleta 87")>
    <InlineData("a-plan_grupa_proiz", "Sifra_Pat Mesec ImePodel Kolicina NetoProd", "87 9 Brasno i secer 87 8700")>
    Public Sub PregledNaSifrarnikot(ByVal Kod As String, ByVal Koloni As String, ByVal Red As String,
                                    Optional ByVal Podgotovka As String = Nothing, Optional ByVal Iscisti As String = Nothing)
        Dim Redovi As String() = Nothing
        If Podgotovka IsNot Nothing Then Izvrsi(Podgotovka)
        Try
            Sql.VoEkran(Of WTrgP.MaskOpst)(Poraki, SqlStandIn.Meni(Kod),
                Sub(m)
                    CType(SqlStandIn.Kontrola(m, "cmdPreg"), Button).PerformClick()
                    Redovi = Citaj(True, Koloni.Split(" "c))
                End Sub)
        Finally
            If Iscisti IsNot Nothing Then Izvrsi(Iscisti)
        End Try
        Assert.Empty(Poraki)
        Assert.Contains(Red, Redovi)
    End Sub

    ' a-pregkomint with "Kartica na komintent" for the clients 008701..008703: each client's card with
    ' its salesman and division 1, in the grid and in the viewer.
    <Fact>
    Public Sub KarticaNaKomintentite()
        Dim Ekran As String() = Nothing, Preview As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgPregKomint)(Poraki, SqlStandIn.Meni("a-pregkomint"),
            Sub(p)
                Vnesi(p, "txtKomintOd", "008701")
                Vnesi(p, "txtKomintDo", "008703")
                Izberi(p, "chKomStr")
                Ekran = Prikazi(p, "btnEkran", "Sifra_Kup", "SMesto", "ImePat", "Ime_1K")
                Preview = Prikazi(p, "btnPreview", "Sifra_Kup", "Danocen")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"008701 Skopje Patnik 87 Podelba 87", "008702 Skopje Patnik 87 ", "008703 Bitola Patnik 88 "}, Ekran)
        Assert.Equal({"008701 4030000008701", "008702 4030000008702", "008703 4030000008703"}, Preview)
    End Sub

    ' a-prod_obj_pomes with "Prik. grad": unit 87's sales of September 2027 by client and point of sale
    ' in the grid laid out as sp_ProdPoMesPoKObj1 (1500 to 008701, 300 to 008703).
    ' a-prod_povreme: unit 87's register receipts of 4.10.2027 by half hour for the period, then by
    ' hour and day.
    <Fact>
    Public Sub ProdazbaPoObjektiIPrometPoVreme()
        Dim Objekti As String() = Nothing, PolaSat As String() = Nothing, PoDenovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgProdObjPoMes)(Poraki, SqlStandIn.Meni("a-prod_obj_pomes"),
            Sub(p)
                Septemvri(p)
                Izberi(p, "chPrikGrad")
                Objekti = Prikazi(p, "btnEkran", "Sifra_Kup", "M09", "Vrednost")
            End Sub)
        Sql.VoEkran(Of WTrgP.PodgPromPoSmetki)(Poraki, SqlStandIn.Meni("a-prod_povreme"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "87")
                Otstrani(p, "chSite")
                Vnesi(p, "txtOd", "2027-10-01")
                Vnesi(p, "txtDo", "2027-10-31")
                Izberi(p, "chNaPolaSat")
                PolaSat = Prikazi(p, "btnEkran", "Vreme", "BrSmetki", "Iznos")
                Otstrani(p, "chNaPolaSat")
                Otstrani(p, "chZbZaPeriod")
                PoDenovi = Prikazi(p, "btnPreview", "Datum", "Vreme", "BrSmetki", "Iznos")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"008701 1500 1500", "008703 300 300"}, Objekti)
        Assert.Equal({"08:00 1 140", "08:30 1 45", "09:00 1 75"}, PolaSat)
        Assert.Equal({"2027-10-04 08:00 2 185", "2027-10-04 09:00 1 75"}, PoDenovi)
    End Sub

    ' a-spec_percen "Po artikli": list type 87 of September 2027 at retail prices (unit 87), coffee at 63 against
    ' its catalogue 70 (10 % less), tea at its catalogue 45.
    <Fact>
    Public Sub SpecifikacijaNaPeriodicniCenovniciPoArtikli()
        Dim Ekran As String() = Nothing, Preview As String() = Nothing
        ' The type and its list, which other tests list whole, are made for this run only.
        Izvrsi("INSERT INTO TipPerCenovnik (Sifra_TipC, ImeTipC, Prioritet, TipCen, DanCeni, Zaokr_ZC) VALUES ('87', 'Akcija 87', 2, '1', 'D', '0')")
        Izvrsi("INSERT INTO PerCenCeni (Sifra_TipC, Datum_Od, Datum_Do, Sifra_Art, Cena, Sifra_OE, NabCena) VALUES " &
               "('87', '2027-09-01 00:00:00', '2027-09-30 00:00:00', '008701', 63, 87, 40), ('87', '2027-09-01 00:00:00', '2027-09-30 00:00:00', '008702', 45, 87, 20)")
        Try
            Sql.VoEkran(Of WTrgP.PodgPreglPerCen)(Poraki, SqlStandIn.Meni("a-spec_percen"),
                Sub(p)
                    Vnesi(p, "txtTipPerCen", "87")
                    Vnesi(p, "txtOd", "2027-09-01")
                    Vnesi(p, "txtDo", "2027-09-30")
                    Izberi(p, "optPoArt")
                    Vnesi(p, "txtTipCen", "1")
                    Ekran = Prikazi(p, "btnEkran", "Sifra_Art", "KatCena", "Cena", "ProcRazl")
                    Preview = Prikazi(p, "btnPreview", "Sifra_Art", "Sifra_OE", "NabCena")
                End Sub)
        Finally
            Izvrsi("DELETE FROM PerCenCeni WHERE Sifra_TipC = '87'")
            Izvrsi("DELETE FROM TipPerCenovnik WHERE Sifra_TipC = '87'")
        End Try
        Assert.Empty(Poraki)
        Assert.Equal({"008701 70 63 -10", "008702 45 45 0"}, Ekran)
        Assert.Equal({"008701 87 40", "008702 87 20"}, Preview)
    End Sub

    ' The Pregled button of a-cenpodgr lists the discounts by client type and subgroup in a grid (type
    ' 87's 4 % on the juices), that of a-katasortlista the assortment lists in the viewer (list 87).
    <Fact>
    Public Sub PregledNaPopustiPoPodgrupiIAsortimanskiListi()
        Dim Popusti As String() = Nothing, Listi As String() = Nothing
        ' Client type 87 and its discount, which other tests list whole, are made for this run only.
        Izvrsi("INSERT INTO TipKomint (Sifra_Tip, ImeTip, Alt_ImeTip) VALUES ('87', 'Tip 87', '')")
        Izvrsi("INSERT INTO CenPoPodgr (Sifra_Podelba, TipKup, Tip_Podelba, Uces, Uces2) VALUES ('000002', '87', 'P', 4, 0)")
        Try
            Sql.VoEkran(Of WTrgP.MaskOpst)(Poraki, SqlStandIn.Meni("a-cenpodgr"),
                Sub(m)
                    CType(SqlStandIn.Kontrola(m, "cmdPreg"), Button).PerformClick()
                    Popusti = Citaj(True, {"TipKup", "ImeTip", "Sifra_Podelba", "ImePodelba", "Uces"})
                End Sub)
        Finally
            Izvrsi("DELETE FROM CenPoPodgr WHERE TipKup = '87'")
            Izvrsi("DELETE FROM TipKomint WHERE Sifra_Tip = '87'")
        End Try
        Sql.VoEkran(Of WTrgP.MaskOpst)(Poraki, SqlStandIn.Meni("a-katasortlista"),
            Sub(m)
                CType(SqlStandIn.Kontrola(m, "cmdPreg"), Button).PerformClick()
                Listi = Citaj(False, {"Broj_ALista", "Sifra1", "Sifra2", "Ime2"})
            End Sub)
        Assert.Empty(Poraki)
        Assert.Contains("87 Tip 87 000002 Sokovi 4", Popusti)
        Assert.Contains("87 001 008701 Kafe 87", Listi)
        Assert.Contains("87 001 008702 Caj 87", Listi)
    End Sub

    Private Sub Izvrsi(ByVal Tekst As String)
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand(Tekst, v)
            v.Open()
            k.ExecuteNonQuery()
        End Using
    End Sub

    ' a-pregart with "Art/Str" for a user whose privilege concept lets him see purchase prices
    ' (NabavniCeni N, as a-priv-koncept stores it; otherwise the program gives the short list): the
    ' cards of the articles 008701..008703 with their brand, tax rate and retail price, in the grid and
    ' in the viewer.
    <Fact>
    Public Sub KarticaNaArtikliteOdPregledot()
        Dim Ekran As String() = Nothing, Preview As String() = Nothing
        Izvrsi("INSERT INTO PrivKoncept (Sifra_Kor, NabavniCeni, PromCena, Promet, Maticni, GlkVnes, GlkPrg, KupDobVnes, KupDobPrg, Zaliha, Komerc, FiltPatnik, IzborKonto, KatCeniZal, GrOrgIzv, DozvoliDokCenaIzlez, DozvoliOtvZatvRabN, ZabraniPreglTekZal) " &
               "VALUES (1, 'N', 'D', 'D', 'D', 'D', 'D', 'D', 'D', 'D', 'D', 'D', '', 'D', '', 'D', 'D', 'D')")
        Try
            Sql.VoEkran(Of WTrgP.PodgArt)(Poraki, SqlStandIn.Meni("a-pregart"),
                Sub(p)
                    Vnesi(p, "txtArtOd", "008701")
                    Vnesi(p, "txtArtDo", "008703")
                    Izberi(p, "chArtStr")
                    Ekran = Prikazi(p, "btnEkran", "Sifra_Art", "ImeBrand", "ProcOsn", "MalCena")
                    Preview = Prikazi(p, "btnPreview", "Sifra_Art", "Ime_Gr")
                End Sub)
        Finally
            Izvrsi("DELETE FROM PrivKoncept WHERE Sifra_Kor = 1 AND NabavniCeni = 'N'")
        End Try
        Assert.Empty(Poraki)
        Assert.Equal({"008701 Brend 87 5 70", "008702 Brend 87 5 45", "008703  18 25"}, Ekran)
        Assert.Equal({"008701 Prehrana", "008702 Prehrana", "008703 Pijaloci"}, Preview)
    End Sub

    ' a-preglkor_jalvarex with "Skraten": unit 87's club card holder with the 140 of the register receipt
    ' paid with the card.
    <Fact>
    Public Sub SkratenPregledNaKlubKarticki()
        Dim Ekran As String() = Nothing, Preview As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgKorisnici)(Poraki, SqlStandIn.Meni("a-preglkor_jalvarex"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "87")
                Izberi(p, "optSkraten")
                Ekran = Prikazi(p, "btnEkran", "Sifra_Kor", "ImeKor", "Promet")
                Preview = Prikazi(p, "btnPreview", "Sifra_OE", "Sifra_Kor", "Aktiven")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"87000001 Klient 87 140"}, Ekran)
        Assert.Equal({"87 87000001 D"}, Preview)
    End Sub

    ''' <summary>Checks the first value to show in the crossed sales' list of values (the quantity).</summary>
    Private Shared Sub Kolicina(ByVal Ekran As Form)
        CType(SqlStandIn.Kontrola(Ekran, "lstPrikazi"), CheckedListBox).SetItemChecked(0, True)
    End Sub

    ' a-prodart_komint for unit 87 in September 2027, rows by brand: "Nerasp. redovi" the juice without a
    ' brand (25 sold), "Nerasp. koloni" (columns by division 1) the buyer 008703 of no division;
    ' "Spor. prod. odobr." the sales against approval 87/49/1 (5 % on the coffee) in the grid.
    ' a-vkrs_pokom with "Skraten": the active clients 008701..008705 by city and salesman.
    <Fact>
    Public Sub VkrsteniProdazbiNeraspredeleniOdobrenijaIBrojnost()
        Dim Redovi As String() = Nothing, Koloni As String() = Nothing, Odobr As String() = Nothing, Brojnost As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgVkrstProdKom)(Poraki, SqlStandIn.Meni("a-prodart_komint"),
            Sub(p)
                Septemvri(p)
                Kolicina(p)
                Izberi(p, "optBrand")
                Izberi(p, "chNeRed")
                Redovi = Prikazi(p, "btnPreview", "Tip", "Ime", "Kolicina")
                Otstrani(p, "chNeRed")
                Izberi(p, "chNeKolona")
                Koloni = Prikazi(p, "btnPreview", "Tip", "Ime", "Vr_SoRabat")
                Otstrani(p, "chNeKolona")
                Izberi(p, "chSporProdOdob")
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Odobr = Citaj(True, {"Sifra_Art", "Sifra_Kup", "Vr_Prodazba", "Vr_Odobr", "Proc_Odobr"})
            End Sub)
        Sql.VoEkran(Of WTrgP.PodgVkrstProdKom)(Poraki, SqlStandIn.Meni("a-vkrs_pokom"),
            Sub(p)
                Vnesi(p, "txtSifraOd", "008701")
                Vnesi(p, "txtSifraDo", "008705")
                Izberi(p, "chSkraten")
                Izberi(p, "optLevoGR")
                Izberi(p, "optDesnoPatnikT")
                Brojnost = Prikazi(p, "btnPreview", "Ime", "SifraPodel", "Brojnost")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"008703 Sok 87 25"}, Redovi)
        Assert.Equal({"008703 Kupuvac 8703 300"}, Koloni)
        Assert.Contains("008701 008701 900 45 5", Odobr)
        Assert.Contains("008703 008703 300 0 0", Odobr)
        Assert.Equal({"Bitola 88 1", "Ohrid  1", "Skopje 87 2", "Skopje  1"}, Brojnost)
    End Sub

    ' The Pregled button of a-planprodproiz lists the general plans in the viewer (plan 87: 100 coffee
    ' for 6000 in September 2027); a-kobjekt's button of the object's page shows client 008701's
    ' object 1 with its salesman and division.
    <Fact>
    Public Sub PregledNaPlanotIStranaNaObjektot()
        Dim Planovi As String() = Nothing, Objekt As String() = Nothing
        ' Plan 87 is made here and taken away after (the screen proposes the number after the highest).
        Izvrsi("INSERT INTO PlanGener (Sifra_Plan, ImePlan, Sifra_Oe, VidPodelKup, VidPodelArt, VredSoDDV, Datum_Plan) VALUES (87, 'Plan 87', 87, 'K', '', 'N', '2027-08-20')")
        Izvrsi("INSERT INTO PlanGenerStavki VALUES (87, 2027, 9, '008701', 100, 6000, 0)")
        Try
            Sql.VoEkran(Of WTrgP.MaskPlanProdProiz)(Poraki, SqlStandIn.Meni("a-planprodproiz"),
                Sub(m)
                    CType(SqlStandIn.Kontrola(m, "cmdPreg"), Button).PerformClick()
                    Planovi = Citaj(False, {"Sifra_Plan", "ImeOrg", "Mesec", "Sif_PodelArt", "Kolic", "Vrednost"})
                End Sub)
        Finally
            Izvrsi("DELETE FROM PlanGenerStavki WHERE Sifra_Plan = 87")
            Izvrsi("DELETE FROM PlanGener WHERE Sifra_Plan = 87")
        End Try
        Sql.VoEkran(Of WTrgP.MaskKObj)(Poraki, SqlStandIn.Meni("a-kobjekt"),
            Sub(m)
                Vnesi(m, "txtSifKom", "008701")
                Vnesi(m, "txtSifObj", "1")
                CType(SqlStandIn.Kontrola(m, "cmdObjStrana"), Button).PerformClick()
                Objekt = Citaj(False, {"Sifra_Kup", "Sifra_Obj", "ImeObj", "ImePat", "Ime_1K"})
            End Sub)
        Assert.Empty(Poraki)
        Assert.Contains("87 Komercijala 87 9 008701 100 6000", Planovi)
        Assert.Equal({"008701 1 Market 87 Patnik 87 Podelba 87"}, Objekt)
    End Sub

    ' a-kumul_prod where Konfig firmaxml is RALLAZA (a-konfigizm sets it): unit 87's cumulative sales of
    ' September 2027 with approval 87/49/1 (45 on the coffee) deducted.
    <Fact>
    Public Sub KumulativnaProdazbaSoOdmetnatiOdobrenija()
        Dim Redovi As String() = Nothing
        Izvrsi("UPDATE Konfig SET firmaxml = 'RALLAZA'")
        Try
            Sql.VoEkran(Of WTrgP.PodgKumulProd)(Poraki, SqlStandIn.Meni("a-kumul_prod"),
                Sub(p)
                    Septemvri(p)
                    Redovi = Prikazi(p, "btnPreview", "Sifra", "KumKolic", "KumVrednost")
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET firmaxml = NULL")
        End Try
        Assert.Empty(Poraki)
        Assert.Equal({"008701 15 855", "008702 10 400", "008703 25 500"}, Redovi)
        Assert.Contains("EXEC sp_Kumul_IzvZaProd_POdmetnat @Sifra_OE=87", Sql.Log())
    End Sub

    ''' <summary>Brings the tab page that holds the button to the front and presses it.</summary>
    Private Shared Sub KlikniNaStrana(ByVal Kopce As Button)
        Dim Strana As Control = Kopce.Parent
        Do Until TypeOf Strana Is TabPage OrElse Strana Is Nothing
            Strana = Strana.Parent
        Loop
        If Strana IsNot Nothing Then CType(Strana.Parent, TabControl).SelectedTab = CType(Strana, TabPage)
        Application.DoEvents()
        Kopce.PerformClick()
    End Sub

    ''' <summary>Types D or N into the VnesiClen cells of the groups H87 and G87 (column Grupa) of the last grid and confirms with F8.</summary>
    Private Shared Sub VnesiClenovi(ByVal VoH87 As String, ByVal VoG87 As String, Optional ByVal Grupa As String = "Sif_GrKup")
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
        For Each r As DataRowView In CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().ToList()
            If Tekst(r(Grupa)) = "H87" Then r("VnesiClen") = VoH87
            If Tekst(r(Grupa)) = "G87" Then r("VnesiClen") = VoG87
        Next
        GetType(Control).GetMethod("OnKeyUp", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Izv, New Object() {New KeyEventArgs(Keys.F8)})
        Izv.Close()
    End Sub

    ' a-komint where Konfig PrikgrKup is D (a-konfigizm sets it): the button of the groups of clients for
    ' client 008701 lists every group with whether the client is in it (G87 yes, H87 no); typed into
    ' VnesiClen and confirmed with F8, the client leaves G87 and joins H87. a-kobjekt's button of the
    ' groups does the same for the client's object 1, which joins H87.
    <Fact>
    Public Sub GrupiNaKomintentotIObjektot()
        Dim Pred As String() = Nothing, Posle As String() = Nothing, Objekt As String() = Nothing
        Dim Koloni As String() = {"Sif_GrKup", "Ime_GrKup", "Clen"}
        Dim Nasi = Function(Redovi As String()) Redovi.Where(Function(r) r.StartsWith("G87") OrElse r.StartsWith("H87")).ToArray()
        Izvrsi("UPDATE Konfig SET PrikgrKup = 'D'")
        Try
            Sql.VoEkran(Of WTrgP.MaskOpst)(Poraki, SqlStandIn.Meni("a-komint"),
                Sub(m)
                    Vnesi(m, "txtSifra", "008701")
                    Dim Kopce As Button = CType(SqlStandIn.Kontrola(m, "cmdGrKup"), Button)
                    KlikniNaStrana(Kopce)
                    Pred = Nasi(Citaj(True, Koloni))
                    KlikniNaStrana(Kopce)
                    VnesiClenovi("D", "N")
                    KlikniNaStrana(Kopce)
                    Posle = Nasi(Citaj(True, Koloni))
                End Sub)
            Sql.VoEkran(Of WTrgP.MaskKObj)(Poraki, SqlStandIn.Meni("a-kobjekt"),
                Sub(m)
                    Vnesi(m, "txtSifKom", "008701")
                    Vnesi(m, "txtSifObj", "1")
                    Dim Kopce As Button = CType(SqlStandIn.Kontrola(m, "cmdGrKup"), Button)
                    KlikniNaStrana(Kopce)
                    VnesiClenovi("D", "N")
                    KlikniNaStrana(Kopce)
                    Objekt = Nasi(Citaj(True, {"Sif_GrKup", "Sifra_Obj", "ImeObj", "Clen"}))
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET PrikgrKup = NULL")
            Izvrsi("DELETE FROM SGrKup WHERE Sif_GrKup IN ('G87', 'H87') AND Sifra_Kup = '008701'")
            Izvrsi("INSERT INTO SGrKup (Sif_GrKup, Sifra_Kup) VALUES ('G87', '008701')")
            Izvrsi("DELETE FROM SGrKupObj WHERE Sifra_Kup = '008701'")
        End Try
        Assert.Equal({"Komintentot e izbrisan od 1 grupi na komintenti", "Komintentot e dodaden vo 1 grupi na komintenti",
                      "Objektot e dodaden vo 1 grupi na Objekti"}, Poraki.Select(Function(p) p.Trim()).ToArray())
        Assert.Equal({"G87 Kupuvaci 87 D", "H87 Novi kupuvaci 87 N"}, Pred)
        Assert.Equal({"G87 Kupuvaci 87 N", "H87 Novi kupuvaci 87 D"}, Posle)
        Assert.Equal({"G87 1 Market 87 N", "H87 1 Market 87 D"}, Objekt)
        Assert.Contains("EXEC sp_ZacuvajSGrKupObj @Sif_GrKup='H87', @Sifra_Kup='008701', @Sifra_Obj=NULL", Sql.Log())
        Assert.Contains("EXEC sp_BrisiKomintOdGrKup @Sif_GrKup='G87', @Sifra_Kup='008701'", Sql.Log())
    End Sub

    ' a-katart's button of the groups of articles for the coffee 008701: every group with whether the
    ' article is in it (G87 yes, H87 no); typed into VnesiClen and confirmed with F8, the coffee leaves
    ' G87 and joins H87 (the program's messages speak of clients here too).
    <Fact>
    Public Sub GrupiNaArtikalot()
        Dim Pred As String() = Nothing, Posle As String() = Nothing
        Dim Koloni As String() = {"Sif_GrArt", "Ime_GrArt", "Clen"}
        Try
            Sql.VoEkran(Of WTrgP.MaskOpst)(Poraki, SqlStandIn.Meni("a-katart"),
                Sub(m)
                    Vnesi(m, "txtSifra", "008701")
                    Dim Kopce As Button = CType(SqlStandIn.Kontrola(m, "cmdGrKup"), Button)
                    KlikniNaStrana(Kopce)
                    Pred = Citaj(True, Koloni)
                    KlikniNaStrana(Kopce)
                    VnesiClenovi("D", "N", "Sif_GrArt")
                    KlikniNaStrana(Kopce)
                    Posle = Citaj(True, Koloni)
                End Sub)
        Finally
            Izvrsi("DELETE FROM SGrArt WHERE Sifra_Art = '008701'")
            Izvrsi("INSERT INTO SGrArt (Sif_GrArt, Sifra_Art) VALUES ('G87', '008701')")
        End Try
        Assert.Equal({"Komintentot e izbrisan od 1 grupi na komintenti", "Komintentot e dodaden vo 1 grupi na komintenti"}, Poraki.Select(Function(p) p.Trim()).ToArray())
        Assert.Equal({"G87 Artikli 87 D", "H87 Novi artikli 87 N"}, Pred)
        Assert.Equal({"G87 Artikli 87 N", "H87 Novi artikli 87 D"}, Posle)
        Assert.Contains("EXEC sp_ZacuvajSGrArt @Sif_GrArt='H87', @Sifra_Art='008701'", Sql.Log())
        Assert.Contains("EXEC sp_BrisiArtikalOdGrArt @Sif_GrArt='G87', @Sifra_Art='008701'", Sql.Log())
    End Sub

    ' a-naracka_scan printed from its tab of the client and date: client 008701's orders of 5.9.2027
    ' (87/55/1: 10 coffee at 60 and 5 tea at 40) in the viewer.
    <Fact>
    Public Sub NarackiNaKomintentZaDatum()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgNarackaScanPal)(Poraki, SqlStandIn.Meni("a-naracka_scan"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "87")
                Vnesi(p, "txtSifraNarac", "55")
                Vnesi(p, "txtBrNarac", "1")
                Dim Tabovi As TabControl = CType(SqlStandIn.Kontrola(p, "MojTabCel"), TabControl)
                Tabovi.SelectedTab = CType(SqlStandIn.Kontrola(p, "MojTabVtor"), TabPage)
                Application.DoEvents()
                Vnesi(p, "txtKup", "008701")
                Vnesi(p, "txtOd", "2027-09-05")
                Redovi = Prikazi(p, "btnPreview", "Broj_nar", "Sifra_Art", "Kolic", "Iznos")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"1 008701 10 600", "1 008702 5 200"}, Redovi)
        Assert.Contains("EXEC sp_Narac_Komint_Datum @Sifra_Kup='008701'", Sql.Log())
    End Sub

    ' a-pr_sostav where Konfig kojafirma is CALNOREL (a-konfigizm sets it): the juice's bill of material
    ' priced at the coffee's average purchase price in unit 87 (40), in the grid and in the viewer.
    <Fact>
    Public Sub SostavnicaSoProsecniNabavniCeni()
        Dim Ekran As String() = Nothing, Preview As String() = Nothing
        Izvrsi("UPDATE Konfig SET kojafirma = 'CALNOREL'")
        Try
            Sql.VoEkran(Of WTrgP.PodgPrSostav)(Poraki, SqlStandIn.Meni("a-pr_sostav"),
                Sub(p)
                    Vnesi(p, "txtArtOd", "008703")
                    Vnesi(p, "txtArtDo", "008703")
                    Vnesi(p, "txtOrgEd", "87")
                    Izberi(p, "chNNabCeni")
                    Izberi(p, "chPrikCeni")
                    Ekran = Prikazi(p, "btnEkran", "Sifra_Art", "Sifra_Sur", "Ima_Kolic", "Cena", "Vrednost")
                    Preview = Prikazi(p, "btnPreview", "Sifra_Art", "ImeSur", "Cena")
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET kojafirma = NULL")
        End Try
        Assert.Empty(Poraki)
        Assert.Equal({"008703 008701 0.1 40 4"}, Ekran)
        Assert.Equal({"008703 Kafe 87 40"}, Preview)
        Assert.Contains("EXEC sp_PregledSostav @Sifra_Oe=87", Sql.Log())
    End Sub

    ' a-pregart where Konfig sifavtodel is D (a-konfigizm sets it): the catalogue of parts by brand for
    ' the articles 008701..008703, in the grid and in the viewer.
    <Fact>
    Public Sub KatalogNaDeloviPoBrend()
        Dim Ekran As String() = Nothing, Preview As String() = Nothing
        Izvrsi("UPDATE Konfig SET sifavtodel = 'D'")
        Try
            Sql.VoEkran(Of WTrgP.PodgArt)(Poraki, SqlStandIn.Meni("a-pregart"),
                Sub(p)
                    Vnesi(p, "txtArtOd", "008701")
                    Vnesi(p, "txtArtDo", "008703")
                    Izberi(p, "optBrandPodg")
                    Ekran = Prikazi(p, "btnEkran", "Sifra_Art", "ImeBrand", "Ime_Podg", "Cena")
                    Preview = Prikazi(p, "btnPreview", "Sifra_Art", "Ime_Gr")
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET sifavtodel = NULL")
        End Try
        Assert.Empty(Poraki)
        Assert.Equal({"008701 Brend 87 Brasno i secer 70", "008702 Brend 87 Brasno i secer 45", "008703  Sokovi 25"}, Ekran)
        Assert.Equal({"008701 Prehrana", "008702 Prehrana", "008703 Pijaloci"}, Preview)
        Assert.Contains("EXEC sp_AvtoKatartPregled ", Sql.Log())
    End Sub
End Class
