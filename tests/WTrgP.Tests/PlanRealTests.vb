Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Production plan against realisation (seed/98c-planreal.sql): production phases and the
''' phases of a process, work orders by phase, plans of work per operation carried into their
''' realisation, and the reviews that compute from them.
''' </summary>
<Collection("WTrgP")>
Public Class PlanRealTests
    ''' <summary>
    ''' The collection fixture; after a screen has run, its Log() is searched for the exact
    ''' procedure call text the screen sent.
    ''' </summary>
    Private ReadOnly Sql As SqlStandIn
    ''' <summary>
    ''' Handed to every VoEkran call and asserted afterwards: empty when the screen should accept
    ''' everything, exactly one entry when a test provokes one refusal or warning. xUnit builds a
    ''' new instance for each test, so the list starts empty every time.
    ''' </summary>
    Private ReadOnly Poraki As New List(Of String)

    ''' <summary>
    ''' xUnit injects the one fixture shared by the "WTrgP" collection, so tests in this class do
    ''' not run in parallel with the others on it.
    ''' </summary>
    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Types Tekst into a field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        ' The field is found by its control name anywhere on the form.
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        ' Focus comes first: a field that never held focus raises no validation when focus moves
        ' on.
        Pole.Focus()
        Pole.Text = Tekst
        ' Moves forward with wrapping and nested controls, as Tab does, so the field loses focus
        ' and its handlers run.
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    Private Shared Sub Klikni(ByVal Ekran As Form, ByVal Ime As String)
        ' PerformClick first validates the control holding focus, so the last typed field is taken
        ' before the button's Click runs; on a button that cannot be selected it does nothing.
        CType(SqlStandIn.Kontrola(Ekran, Ime), Button).PerformClick()
    End Sub

    ''' <summary>The rows of an item grid as "col1|col2|..." of the given columns.</summary>
    Private Shared Function Redovi(ByVal Ekran As Form, ByVal Mreza As String, ByVal ParamArray Koloni As String()) As String()
        ' NasLstEd addresses rows from 1, so the range runs from 1 to Items.Count.
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, Mreza), WTrgP.NasLstEd)
        ' A row is dropped only when every chosen cell is blank: with three columns an empty row
        ' joins to "||", which trims to "". A row such as "|x|" is kept.
        Return Enumerable.Range(1, Lista.Items.Count).Select(Function(r) String.Join("|", Koloni.Select(Function(k) Lista.Pole(k, r).Trim()))).
            Where(Function(s) s.Trim("|"c) <> "").ToArray()
    End Function

    ''' <summary>Types one grid row cell by cell as a user does, then moves to the next row (the grid keeps a row's cells when it is left).</summary>
    Private Shared Sub VnesiRed(ByVal Ekran As Form, ByVal Mreza As String, ByVal Red As Integer, ByVal Koloni As String(), ByVal Polinja As String(), ByVal Vrednosti As String())
        ' Koloni (grid columns), Polinja (editor control names) and Vrednosti (values) are
        ' parallel and must have the same length.
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, Mreza), WTrgP.NasLstEd)
        For i As Integer = 0 To Koloni.Length - 1
            ' Making the cell current shows that column's editor, and the value is typed into the
            ' editor, not into the grid.
            Lista.OdiNaRedicaKolona(Red, Koloni(i))
            SqlStandIn.Kontrola(Ekran, Polinja(i)).Text = Vrednosti(i)
        Next
        ' Moving to row Red+1 at the first column leaves the row, so its last typed cell is taken
        ' as well.
        Lista.OdiNaRedicaKolona(Red + 1, Koloni(0))
    End Sub

    ''' <summary>What focus leaving a grid cell's editor raises (under Xvfb the moves between editors raise no Leave).</summary>
    Private Shared Sub Napusti(ByVal Pole As Control)
        ' OnLeave is protected, so it is found with the Instance and NonPublic flags and invoked
        ' on the editor itself. Only Leave handlers run this way, not validation.
        GetType(Control).GetMethod("OnLeave", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Pole, {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub FazaNaProizvodstvoSeZacuvuvaIPovtornoOtvora()
        Dim Procitano As String = Nothing
        Sql.VoEkran(Of WTrgP.MaskProizFazi)(Poraki, SqlStandIn.Meni("a-proizfazi"),
            Sub(m)
                Vnesi(m, "txtSifra_PFaza", "94")
                Vnesi(m, "txtIme_PFaza", "Pakuvanje")
                Vnesi(m, "txtVlIzlEv", "I")
                Vnesi(m, "txtDaliSifOE", "D")
                Vnesi(m, "txtDaliKolic", "D")
                Klikni(m, "cmdPotv")
                Vnesi(m, "txtSifra_PFaza", "94")
                Procitano = String.Join("|", {"txtIme_PFaza", "txtVlIzlEv", "txtDaliSifOE", "txtDaliKolic"}.Select(Function(k) SqlStandIn.Kontrola(m, k).Text))
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("Pakuvanje|I|D|D", Procitano)
        Assert.Contains("EXEC sp_ZacuvajProizFazi @Sifra_PFaza=94, @Ime_PFaza='Pakuvanje', @VlIzlEv='I'", Sql.Log())
    End Sub

    ''' <summary>
    ''' Process 91 starts with its two seeded phases; a third is typed into row 3, saved, and the
    ''' process is reopened.
    ''' </summary>
    <Fact>
    Public Sub FaziNaProcesotSeZacuvuvaatIPovtornoOtvoraat()
        Dim Pred As String() = Nothing, Posle As String() = Nothing
        Sql.VoEkran(Of WTrgP.MaskOpst)(Poraki, SqlStandIn.Meni("a-proizprocesfazi"),
            Sub(m)
                Vnesi(m, "txtSifra_PProces", "91")
                Pred = Redovi(m, "lstProizProcesFazi", "RbrFaza", "Sifra_PFaza", "Ime_PFaza", "DodOpisFaza")
                ' The phase name is not typed: Ime_PFaza is filled by the screen from phase code
                ' 93, so "Pecenje" in the reloaded row shows the lookup ran. This row stays in
                ' process 91 for later tests.
                VnesiRed(m, "lstProizProcesFazi", 3, {"RbrFaza", "Sifra_PFaza", "DodOpisFaza"}, {"txtRbrFaza", "txtSifra_PFaza", "txtDodOpisFaza"}, {"3", "93", "Vo pecka"})
                Klikni(m, "cmdPotv")
                Vnesi(m, "txtSifra_PProces", "91")
                Posle = Redovi(m, "lstProizProcesFazi", "RbrFaza", "Sifra_PFaza", "Ime_PFaza", "DodOpisFaza")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"1|91|Priem surovina|Brasno od magacin", "2|92|Mesenje|Testo"}, Pred)
        Assert.Equal({"1|91|Priem surovina|Brasno od magacin", "2|92|Mesenje|Testo", "3|93|Pecenje|Vo pecka"}, Posle)
        Assert.Contains("EXEC sp_ZacuvajProizProcesFazi @Sifra_PProces='91', @Sifra_PFaza='93', @RbrFaza='3'", Sql.Log())
    End Sub
    ''' <summary>Runs a review screen on the grid: its rows from Od to Do, the columns joined.</summary>
    Private Function Pregled(Of T As Form)(ByVal Kod As String, ByVal Od As Date, ByVal DoDat As Date, ParamArray Koloni As String()) As String()
        ' Opens a review screen for unit 1 over the period from Od to DoDat and returns the report
        ' grid's rows joined with "|".
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of T)(Poraki, SqlStandIn.Meni(Kod),
            Sub(p)
                Vnesi(p, "txtOrged", "1")
                CType(SqlStandIn.Kontrola(p, "txtDatumOd"), WTrgP.DatumTextBox).Value = Od
                CType(SqlStandIn.Kontrola(p, "txtDatumDo"), WTrgP.DatumTextBox).Value = DoDat
                Klikni(p, "cmdPrikazi")
                ' Single requires exactly one report window; each caller closes it afterwards, so
                ' the next review finds only its own.
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                ' Convert.ToString turns DBNull into "", and removing ".0000" shows "8.0000" as
                ' "8". Rows whose first column is empty begin with "|" and are dropped.
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of System.Data.DataRowView)().
                    Select(Function(r) String.Join("|", Koloni.Select(Function(k) Convert.ToString(r(k)).Replace(".0000", "")))).
                    Where(Function(r) Not r.StartsWith("|")).ToArray()
                Izv.Close()
            End Sub)
        Return Redovi
    End Function

    ''' <summary>
    ''' A new plan for unit 1: an out-of-unit cost centre is refused in row 1, and then a valid row
    ''' is entered, saved and reloaded.
    ''' </summary>
    <Fact>
    Public Sub PlanNaRabotaPoOperaciiSeZacuvuvaIPovtornoOtvora()
        Dim Broj As String = Nothing, Odbieno As String = Nothing, Posle As String() = Nothing
        Sql.VoEkran(Of WTrgP.MaskPlanRabPoOper)(Poraki, SqlStandIn.Meni("a-plan-rab-po-oper"),
            Sub(m)
                Vnesi(m, "txtOrgEd", "1")
                ' Once the unit is taken, the number field already holds a plan number; typing it
                ' back opens that plan, and the reload below uses the same number.
                Broj = SqlStandIn.Kontrola(m, "txtBrPlan").Text
                Vnesi(m, "txtBrPlan", Broj)
                Vnesi(m, "txtDelovGod", "2026")
                ' Unit 2's cost centre is refused in a plan of unit 1 and the cell is emptied.
                Dim l = CType(SqlStandIn.Kontrola(m, "lst"), WTrgP.NasLstEd)
                ' Moving to another cell of the same row makes the grid take and check the cost
                ' centre just typed, which empties the editor on refusal; the editor is read right
                ' after that move.
                l.OdiNaRedicaKolona(1, "Sif_TrosM")
                SqlStandIn.Kontrola(m, "txtTrosMesto").Text = "91"
                l.OdiNaRedicaKolona(1, "Sif_Div")
                Odbieno = SqlStandIn.Kontrola(m, "txtTrosMesto").Text
                VnesiRed(m, "lst", 1, {"Sif_TrosM", "Sif_Div", "Sifra_Rab", "Sifra_Mas", "RabCasovi", "Kolicina"},
                         {"txtTrosMesto", "txtDivizija", "txtRabotnik", "txtMasina", "txtRabCasovi", "txtKolicina"},
                         {"1", "82", "2", "M2", "5", "60"})
                Klikni(m, "cmdPotv")
                Vnesi(m, "txtOrgEd", "1")
                Vnesi(m, "txtBrPlan", Broj)
                Posle = Redovi(m, "lst", "Sif_TrosM", "ImeTrosM", "Sif_Div", "ImeDiv", "ImeRab", "Sifra_Mas", "RabCasovi", "Kolicina")
            End Sub)
        ' The one message expected is the refusal of cost centre 91.
        Assert.Single(Poraki)
        Assert.Equal("", Odbieno)
        ' Cost centre, division and worker names are not typed: the screen fills them from the
        ' codes.
        Assert.Equal({"1|Farma Sever|82|Junci|Marija Markovska|M2|5|60"}, Posle)
        ' No date is typed, yet the save is expected to send today's date at midnight. The
        ' invariant culture keeps the date's separators fixed whatever the machine's culture.
        Assert.Contains("EXEC sp_ZacuvajPlanRabPoOperStav @Sifra_OE=1, @Broj_Plan=" & Broj & ", @RbrPozic=1, @Datum_ZaReal='" & Date.Today.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & " 00:00:00.000', @Sifra_Div=82, @Sifra_TrosM=1", Sql.Log())
    End Sub

    ''' <summary>
    ''' Checks that fractional hours (7.25) and quantity (60.5) survive loading the plan and saving
    ''' it again without changes.
    ''' </summary>
    <Fact>
    Public Sub PlanSoDelovniCasoviGiCuvaDelovitePriPovtornoZacuvuvanje()
        Dim Broj As String = Nothing, Posle As String() = Nothing
        Sql.VoEkran(Of WTrgP.MaskPlanRabPoOper)(Poraki, SqlStandIn.Meni("a-plan-rab-po-oper"),
            Sub(m)
                Vnesi(m, "txtOrgEd", "1")
                Broj = SqlStandIn.Kontrola(m, "txtBrPlan").Text
                Vnesi(m, "txtBrPlan", Broj)
                Vnesi(m, "txtDelovGod", "2026")
                VnesiRed(m, "lst", 1, {"Sif_TrosM", "Sif_Div", "RabCasovi", "Kolicina"},
                         {"txtTrosMesto", "txtDivizija", "txtRabCasovi", "txtKolicina"}, {"1", "82", "7.25", "60.5"})
                Klikni(m, "cmdPotv")
                ' Opened again and saved unchanged, the plan keeps its hours and quantity.
                Vnesi(m, "txtOrgEd", "1")
                Vnesi(m, "txtBrPlan", Broj)
                Klikni(m, "cmdPotv")
                Vnesi(m, "txtOrgEd", "1")
                Vnesi(m, "txtBrPlan", Broj)
                ' No ".0000" is stripped here, so the grid must show the values as typed.
                Posle = Redovi(m, "lst", "Sif_TrosM", "RabCasovi", "Kolicina")
            End Sub)
        ' Joining with ";" puts every row into one compared string, so an extra row fails the
        ' assertion too.
        Assert.Equal("1|7.25|60.5", String.Join(";", Posle))
    End Sub

    ''' <summary>
    ''' Carries unit 1's plan for one day into realisation; the processing opens a realisation
    ''' window holding the carried rows.
    ''' </summary>
    <Fact>
    Public Sub PlanotZaDenotSePrenesuvaVoRealizacija()
        Dim Poraka As String = Nothing, Stavki As String() = Nothing
        Sql.VoEkran(Of WTrgP.ObrPlanRabPoOperVoReal)(Poraki, SqlStandIn.Meni("a-obr-prenplanvoreal"),
            Sub(o)
                Vnesi(o, "txtOrgEd", "1")
                CType(SqlStandIn.Kontrola(o, "txtDat"), WTrgP.DatumTextBox).Value = New Date(2026, 12, 12)
                Klikni(o, "cmdObrabotka")
                ' The processing reports its result in TekstPoraki, not as a message in Poraki.
                Poraka = SqlStandIn.Kontrola(o, "TekstPoraki").Text
                ' Single requires the transfer to have opened exactly one realisation window; it
                ' is closed before the screen is left.
                Dim Real As WTrgP.MaskRabPoOperReal = Application.OpenForms.OfType(Of WTrgP.MaskRabPoOperReal)().Single()
                Stavki = Redovi(Real, "lstStavReal", "trosokmesto", "divizii", "imedivizii", "operac", "rabcasovi", "kolicina")
                Real.Close()
            End Sub)
        Assert.Empty(Poraki)
        ' The trimmed message must end in "1/" followed by a two-digit number from 90 to 99, for
        ' example "1/96".
        Assert.Matches("1/9\d$", Poraka.Trim())
        ' Plan 91's row for 12.12.2026: division 82, 4 hours, 30.
        Assert.Equal({"1|82|Junci|000001|4|30"}, Stavki.Select(Function(r) r.Replace(".0000", "")).ToArray())
        Assert.Contains("EXEC sp_PrenosPlanRabPoOperVoReal @Sifra_OE='1', @Datum='2026-12-12 00:00:00.000'", Sql.Log())
    End Sub

    ''' <summary>
    ''' A realisation document with one row over the cost centre's capacity, saved and reopened with
    ''' its header and items.
    ''' </summary>
    <Fact>
    Public Sub RealiziranaRabotaSeZacuvuvaIPovtornoOtvora()
        Dim Posle As String() = Nothing, Glava As String = Nothing, Odbieno As String = Nothing
        Sql.VoEkran(Of WTrgP.MaskRabPoOperReal)(Poraki, SqlStandIn.Meni("a-rab-oper-real2"),
            Sub(m)
                Vnesi(m, "txtSifOE", "1")
                Vnesi(m, "txtBrDok", "95")
                Vnesi(m, "txtRabotnik", "1")
                Vnesi(m, "txtMasina", "M1")
                ' Leaving the cost centre's cell takes its capacity (200); 250 is over it: the program
                ' says so and sets 200.
                Dim l = CType(SqlStandIn.Kontrola(m, "lstStavReal"), WTrgP.NasLstEd)
                l.OdiNaRedicaKolona(1, "trosokmesto")
                SqlStandIn.Kontrola(m, "txtTrosokMesto").Text = "1"
                ' Under Xvfb this call stands in for focus leaving the cell, which is what loads
                ' the capacity used when the quantity is checked.
                Napusti(SqlStandIn.Kontrola(m, "txtTrosokMesto"))
                VnesiRed(m, "lstStavReal", 1, {"divizii", "rabcasovi", "kolicina"}, {"txtDivizii", "txtRabCasovi", "txtIzvrsenaKolicina"}, {"81", "3", "250"})
                ' Read right after the row is left, when the quantity has been checked against the
                ' capacity.
                Odbieno = SqlStandIn.Kontrola(m, "txtIzvrsenaKolicina").Text
                l.OdiNaRedicaKolona(2, "trosokmesto")
                Klikni(m, "cmdPotv")
                Vnesi(m, "txtSifOE", "1")
                Vnesi(m, "txtBrDok", "95")
                ' Worker and machine are header fields; reading them after the reload shows the
                ' header was saved along with the items.
                Glava = SqlStandIn.Kontrola(m, "txtRabotnik").Text & "|" & SqlStandIn.Kontrola(m, "txtMasina").Text
                Posle = Redovi(m, "lstStavReal", "trosokmesto", "imetrosok", "divizii", "imedivizii", "rabcasovi", "kolicina")
            End Sub)
        ' The one message expected is the capacity warning raised for 250.
        Assert.Single(Poraki)
        ' The editor shows the capacity as "200.0000"; removing ".0000" compares it as "200".
        Assert.Equal("200", Odbieno.Replace(".0000", ""))
        Assert.Equal("1|M1", Glava)
        Assert.Equal({"1|Farma Sever|81|Telinja|3|200"}, Posle.Select(Function(r) r.Replace(".0000", "")).ToArray())
        Assert.Contains("EXEC sp_ZacuvajRabPoOperStavReal @Sifra_OE=1, @Broj_Dok=95, @RbrPozicReal='1', @Sifra_TrosM='1', @Sifra_Div='81'", Sql.Log())
    End Sub

    <Fact>
    Public Sub PregledNaPlanotSporedRealizacijata()
        ' One day of plan against realisation, keyed by plan number, with the planned hours and
        ' quantity before the realised ones.
        Dim Redovi As String() = Pregled(Of WTrgP.PodgRabPoOper)("a-preg-plan-realplan", New Date(2026, 12, 11), New Date(2026, 12, 11),
                                         "Broj_Plan", "ImeTrosM", "ImeDiv", "ImeOper", "ImeRab", "RabCasoviPlan", "KolicinaPlan", "RabCasoviReal", "KolicinaReal")
        Assert.Empty(Poraki)
        ' Plan 91's 8 hours and 50 for 11.12.2026 against document 91's 6 hours and 40.
        Assert.Equal({"91|Farma Sever|Telinja|Oranje|Petar Petrovski|8|50|6|40"}, Redovi)
        Assert.Contains("EXEC sp_PreglPlanRabPoOper @Datum_Od='2026-12-11 00:00:00.000', @Datum_Do='2026-12-11 00:00:00.000', @Sifra_Oe='1'", Sql.Log())
    End Sub

    <Fact>
    Public Sub PregledNaRealizacijataSporedPlanot()
        ' The same day seen from the realisation side, keyed by document number: the plan and
        ' realisation pairs swap places compared with the review above.
        Dim Redovi As String() = Pregled(Of WTrgP.PodgRabPoOper)("a-preg-realplan", New Date(2026, 12, 11), New Date(2026, 12, 11),
                                         "Broj_Dok", "ImeTrosM", "ImeDiv", "ImeOper", "RabCasovi", "IzvrsenaKolicina", "RabCasoviPlan", "KolicinaPlan")
        Assert.Empty(Poraki)
        Assert.Equal({"91|Farma Sever|Telinja|Oranje|6|40|8|50"}, Redovi)
        Assert.Contains("EXEC sp_PreglRabPoOper @Datum_Od='2026-12-11 00:00:00.000'", Sql.Log())
    End Sub
    <Fact>
    Public Sub PlaniranoOstvarenoPoOperacii()
        Dim Redovi As String() = Nothing
        ' Plan against realisation for operation 1, read from the report grid; rows without a cost
        ' centre name are dropped.
        Sql.VoEkran(Of WTrgP.PodgPlanOstvZIK)(Poraki, SqlStandIn.Meni("a-planostv-zik"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "1")
                Vnesi(p, "txtOperac", "1")
                CType(SqlStandIn.Kontrola(p, "txtOd"), WTrgP.DatumTextBox).Value = New Date(2026, 12, 1)
                CType(SqlStandIn.Kontrola(p, "txtDo"), WTrgP.DatumTextBox).Value = New Date(2026, 12, 11)
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of System.Data.DataRowView)().
                    Where(Function(r) Convert.ToString(r("ImeTrosM")) <> "").
                    Select(Function(r) String.Join("|", {"ImeTrosM", "ImeDiv", "ImeOper", "CasoviPlan", "KolicPlan", "CasoviReal", "KolicReal", "ProcOstv"}.
                        Select(Function(k) Convert.ToString(r(k)).Replace(".0000", "")))).ToArray()
                Izv.Close()
            End Sub)
        Assert.Empty(Poraki)
        ' Up to 11.12.2026: plan 91's first row (8 hours, 50) against document 91 (6 hours, 40).
        Assert.Equal({"Farma Sever|Telinja|Oranje|8|50|6|40|80"}, Redovi)
        ' Division and cost centre are left empty on the screen and are sent as NULL.
        Assert.Contains("EXEC sp_PlanOstv_ZIK @Sifra_Oe=1, @Sifra_Div=NULL, @Sif_Oper=1, @Sifra_TrosM=NULL", Sql.Log())
    End Sub
    <Fact>
    Public Sub PregledNaServisniNaloziZatvoreni()
        ' Closed service orders of unit 94, with the screen's default period read before the start
        ' is changed.
        Dim Redovi As String() = Nothing, Od As Date, DoDat As Date
        Sql.VoEkran(Of WTrgP.PodgPreglServisZIK)(Poraki, SqlStandIn.Meni("a-pregl-rabn-serv-zik"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "94")
                ' The opening dates show the year's first day to today; the seed's orders were
                ' opened in December 2026, so the period starts with that year's first day.
                Od = CType(SqlStandIn.Kontrola(p, "txtOd"), WTrgP.DatumTextBox).Value
                ' Both defaults are read before anything is changed, so the assertions below check
                ' what the screen opened with.
                DoDat = CType(SqlStandIn.Kontrola(p, "txtDo"), WTrgP.DatumTextBox).Value
                CType(SqlStandIn.Kontrola(p, "txtOd"), WTrgP.DatumTextBox).Value = New Date(2026, 1, 1)
                ' Choosing closed orders is what sends Otv_Zatv='Z'.
                CType(SqlStandIn.Kontrola(p, "optZatv"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of System.Data.DataRowView)().
                    Where(Function(r) Convert.ToString(r("Broj_RabN")) <> "").
                    Select(Function(r) String.Join("|", {"Sifra_OeRab", "Broj_RabN", "Sifra_Kup", "ImeKlient", "Sifra_Proiz", "Opis"}.Select(Function(k) Convert.ToString(r(k))))).ToArray()
                Izv.Close()
            End Sub)
        Assert.Empty(Poraki)
        ' Unit 94's closed order (seed/93-servis.sql); its open ones are left out.
        Assert.Equal({"94|2|000001|Ana|002001|Servis po garancija"}, Redovi)
        ' The screen opens from the year's first day to today; the period sent is 1.1.2026 to today.
        Assert.Equal(New Date(Date.Today.Year, 1, 1), Od.Date)
        Assert.Equal(Date.Today, DoDat.Date)
        ' Any year is accepted for the start's first of January and any date for the end, since
        ' today moves with the run.
        Assert.Matches("EXEC sp_Pregl_RabNal_Servis_ZIK @Sifra_Oe=94, @DatumOtv_Od='\d{4}-01-01 00:00:00.000', @DatumOtv_Do='[-0-9]+ 00:00:00.000', @Sifra_Mas=NULL, @Sifra_Rab=NULL, @Otv_Zatv='Z'", Sql.Log())
    End Sub
    ''' <summary>
    ''' Reads salesman 71's plan for one month, then enters a plan for another month whose second
    ''' row repeats the first row's group.
    ''' </summary>
    <Fact>
    Public Sub PlanNaPatnikPoGrupiSeZacuvuvaIPovtornoOtvora()
        Dim Pred As String() = Nothing, Posle As String() = Nothing
        Sql.VoEkran(Of WTrgP.MaskPlanPatGrProiz)(Poraki, SqlStandIn.Meni("a-plan_grupa_proiz"),
            Sub(m)
                Vnesi(m, "txtSifra_Pat", "71")
                Vnesi(m, "txtGodina", "2026")
                Vnesi(m, "txtMesec", "11")
                Pred = Redovi(m, "lstPlanPat", "sifra", "ime", "kolic", "prod")
                ' cmdPonisti clears the screen, so the plan typed next starts from an empty grid.
                Klikni(m, "cmdPonisti")
                Vnesi(m, "txtSifra_Pat", "71")
                Vnesi(m, "txtGodina", "2027")
                Vnesi(m, "txtMesec", "1")
                VnesiRed(m, "lstPlanPat", 1, {"sifra", "kolic", "prod", "razl"}, {"txtSifra_Podel", "txtKolic", "txtNetoProd", "txtRazlCena"}, {"000002", "300", "24000", "1"})
                ' The same group in a second row is refused with the program's message and cleared.
                VnesiRed(m, "lstPlanPat", 2, {"sifra", "kolic"}, {"txtSifra_Podel", "txtKolic"}, {"000002", "5"})
                Klikni(m, "cmdPotv")
                Vnesi(m, "txtSifra_Pat", "71")
                Vnesi(m, "txtGodina", "2027")
                Vnesi(m, "txtMesec", "1")
                Posle = Redovi(m, "lstPlanPat", "sifra", "ime", "kolic", "prod", "razl")
            End Sub)
        ' The one message expected is the refusal of the repeated group.
        Assert.Single(Poraki)
        ' Pred is read without the "razl" column, so its rows have four fields.
        Assert.Equal({"000001|Brasno i secer|500|30000"}, Pred.Select(Function(r) r.Replace(".0000", "")).ToArray())
        ' The group name "Sokovi" is filled by the screen from code 000002; the refused second row
        ' is not saved.
        Assert.Equal({"000002|Sokovi|300|24000|1"}, Posle.Select(Function(r) r.Replace(".0000", "")).ToArray())
        Assert.Contains("EXEC sp_ZacuvajPlanPatGrProizSta @Sifra_Pat='71', @Godina=2027, @Mesec=1", Sql.Log())
    End Sub
    <Fact>
    Public Sub PregledNaGeneralniotPlanSoProdazbata()
        Dim Redovi As String() = Nothing, Naslov As String = Nothing
        ' The overview of general plan 1, with "chSite" ticked, read from the report window's
        ' title and the grid rows that carry a group code.
        Sql.VoEkran(Of WTrgP.PodgIzvPlanRealiz)(Poraki, SqlStandIn.Meni("a-pregl-plan-real"),
            Sub(p)
                Vnesi(p, "txtPlanOd", "1")
                Vnesi(p, "txtPlanDo", "1")
                CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = True
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Naslov = Izv.Text
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of System.Data.DataRowView)().
                    Where(Function(r) Convert.ToString(r("Sif_PodelArt")) <> "").
                    Select(Function(r) String.Join("|", {"Mesec", "Sif_PodelArt", "PlanKolic", "RealKolic"}.Select(Function(k) Convert.ToString(r(k)).Replace(".0000", "")))).ToArray()
                Izv.Close()
            End Sub)
        Assert.Empty(Poraki)
        ' The overview of general plan 1 (seed/91-planiranje.sql): December's 50 kg of sugar, 20 sold.
        Assert.Equal("PREGLED NA GENERALNO PLANIRAWE", Naslov)
        Assert.Equal({"12|001002|50|20"}, Redovi)
    End Sub
    <Fact>
    Public Sub FazaNaRabotenNalogSeZacuvuvaIJaPokazuvaPregledot()
        ' Enters a phase of a work order picked from a list and checks that the order's review
        ' shows it.
        Dim Fazi As String() = Nothing, Rbr As String = Nothing, Redovi As String() = Nothing
        ' The order comes from a modal pick-list, which is the "screen" handed over here: Enter on
        ' its list takes the unit's open order 2/91; the phase entry itself is typed in Otvori.
        Sql.VoEkran(Of WTrgP.frmSelektRabNalGen)(Poraki,
            Sub()
                ' Meni returns an action; calling it opens the phase screen, and the pick-list
                ' shown during these steps is handled by the second action below.
                SqlStandIn.Meni("a-rabnal-pp-fazi")()
                Dim m As Form = Application.OpenForms.OfType(Of WTrgP.MaskRabNalPPFazi)().Single()
                Vnesi(m, "txtSifOETros", "2")
                ' No order number is typed; the field only gets focus, and the order comes from
                ' the pick-list.
                SqlStandIn.Kontrola(m, "txtBrRabNal").Focus()
                Dim Faza = CType(SqlStandIn.Kontrola(m, "cmbFazi"), ComboBox)
                Fazi = Faza.Items.Cast(Of Object)().Select(Function(f) Convert.ToString(f)).ToArray()
                Faza.Focus()
                ' Choosing the first phase and moving on lets the combo's handlers fill the
                ' phase's order number into lblImeRbrFaza.
                Faza.SelectedIndex = 0
                m.SelectNextControl(Faza, True, True, True, True)
                Rbr = SqlStandIn.Kontrola(m, "lblImeRbrFaza").Text
                Vnesi(m, "txtSifraArt", "001001")
                Vnesi(m, "txtKolic", "40")
                Vnesi(m, "txtLotBr", "L-91")
                Vnesi(m, "txtOpisFaza", "Brasno primeno")
                Klikni(m, "cmdPotv")
                ' cmdPreg opens the review for the order; Single requires that no other report
                ' window is still open.
                Klikni(m, "cmdPreg")
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of System.Data.DataRowView)().
                    Where(Function(r) Convert.ToString(r("Broj_RabN")) <> "").
                    Select(Function(r) String.Join("|", {"Sifra_Oe", "Broj_RabN", "Ime_PProces", "RbrFaza", "Ime_PFaza", "Sifra_Art", "Kolic", "LotBr", "OpisRNPPfaza"}.
                        Select(Function(k) Convert.ToString(r(k)).Replace(".0000", "")))).ToArray()
                Izv.Close()
                ' The entry screen was opened by the menu action, not handed to VoEkran, so it is
                ' closed here after its report window.
                m.Close()
            End Sub,
            Sub(Lista)
                Dim l = CType(SqlStandIn.Kontrola(Lista, "lsvMatic"), WTrgP.NasLstEd)
                ' Row 1 is made current first, so accepting the list takes that row's order.
                l.OdiNaRedicaKolona(1, "Broj_RabN")
                ' JaviPrifateno is non-public and takes no arguments, so it is found with the
                ' Instance and NonPublic flags and invoked on the list.
                l.GetType().GetMethod("JaviPrifateno", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(l, Nothing)
            End Sub)
        Assert.Empty(Poraki)
        ' Process 91's phases: 91 and 92, and 93 once FaziNaProcesotSeZacuvuvaatIPovtornoOtvoraat has run.
        Assert.InRange(Fazi.Length, 2, 3)
        Assert.Equal("1", Rbr)
        ' Unit 97's phase record is seed/99k-izvmater3.sql's.
        Assert.Equal({"2|91|Leb|1|Priem surovina|001001|40|L-91|Brasno primeno"}, Redovi.Where(Function(r) Not r.StartsWith("97|")).ToArray())
        ' RabNalID comes from the picked order and is not known to the test, so only the start of
        ' the call is checked.
        Assert.Contains("EXEC sp_ZacuvajRabNalPPFazi @RabNalID=", Sql.Log())
    End Sub
End Class
