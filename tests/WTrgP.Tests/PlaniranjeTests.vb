' These xUnit tests drive the planning, costing, livestock and code-table screens through their
' own controls. Each test opens a screen through Sql.VoEkran, types keys and grid rows with the
' helpers below and presses the screen's buttons. It then reads back the edit grid, a NasLstEd
' list, or the grid of the IzvPreglOpst window that a review opens. Read-back rows are joined by
' "|" with ".0000" or ".00" stripped, then compared with the seeded data; messages collected in
' Poraki or a local list and the procedure calls in Sql.Log() are checked too. Most save tests
' retype the key after saving, so the second read comes back through the screen's own loading
' path.
Imports System.Data
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Planning and costing: article plans by month and year, general plans, budgets and
''' planned prices typed into their grids, saved and found again by their key, and the reviews that
''' compute from them; also the livestock breeds and the kinds of packaging material.
''' </summary>
<Collection("WTrgP")>
Public Class PlaniranjeTests
    ''' <summary>
    ''' The fixture xUnit hands in for the WTrgP collection. The tests use it to open screens
    ''' (VoEkran, Meni), find controls by name (Kontrola), reach the server name and the ModPrv
    ''' type, and search the SQL text log with Assert.Contains.
    ''' </summary>
    Private ReadOnly Sql As SqlStandIn
    ''' <summary>
    ''' Messages raised while a screen runs; it is passed to every VoEkran call and asserted by
    ''' text. xUnit builds a new instance of the class for each Fact, so each test starts with an
    ''' empty list and sees only its own messages.
    ''' </summary>
    Private ReadOnly Poraki As New List(Of String)

    ''' <summary>
    ''' Only stored; all setup lives in the fixture and in each test's own steps.
    ''' </summary>
    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Types Tekst into a field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        ' Focus comes first, so that moving on with SelectNextControl raises the field's
        ' Validating and Validated events. Setting Text alone would leave the screen's handler
        ' unrun and the key unloaded.
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        Pole.Focus()
        Pole.Text = Tekst
        ' Arguments are forward, tab stops only, nested controls included, wrap at the end; the
        ' focus change is what makes the screen take the value.
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    ''' <summary>The table behind the screen's edit grid (what the user types into its cells).</summary>
    Private Shared Function Tabela(ByVal Ekran As Form) As DataTable
        ' Reads the private instance field TekTabela by reflection, so rows can be added or
        ' changed without typing each cell; the grid picks them up through its binding. On a
        ' screen without that field, GetField returns Nothing and GetValue then throws
        ' NullReferenceException.
        Return CType(Ekran.GetType().GetField("TekTabela", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Ekran), DataTable)
    End Function

    ''' <summary>The grid's rows with an article, the given columns joined by "|".</summary>
    Private Shared Function Redovi(ByVal Ekran As Form, ByVal ParamArray Koloni As String()) As String()
        ' Rows whose Sifra_Art is blank after Trim are skipped, which drops empty and cleared
        ' rows. Convert.ToString turns DBNull into an empty string, and removing ".0000" makes
        ' four-decimal values compare as whole numbers: 300.0000 becomes 300, while 35.5000 would
        ' stay as it is.
        Return Tabela(Ekran).Rows.Cast(Of DataRow)().Where(Function(r) Convert.ToString(r("Sifra_Art")).Trim() <> "").
            Select(Function(r) String.Join("|", Koloni.Select(Function(k) Convert.ToString(r(k)).Replace(".0000", "")))).ToArray()
    End Function

    ''' <summary>
    ''' CType throws InvalidCastException if the named control is not a Button. PerformClick first
    ''' validates the focused control and clicks only when the button can be selected, so a field
    ''' typed just before is taken before the click handler runs.
    ''' </summary>
    Private Shared Sub Klikni(ByVal Ekran As Form, ByVal Ime As String)
        CType(SqlStandIn.Kontrola(Ekran, Ime), Button).PerformClick()
    End Sub

    ''' <summary>
    ''' Monthly article plan: reads the seeded sales plan, then builds a new plan directly in the
    ''' grid's table. The first save is refused for a repeated article; the second, after one row is
    ''' changed, is stored, and retyping the key reloads it.
    ''' </summary>
    <Fact>
    Public Sub MesecenPlanSeZacuvuvaIPovtornoOtvora()
        ' Both arrays are filled inside the callback and asserted after VoEkran returns.
        Dim Postoecki As String() = Nothing, Posle As String() = Nothing
        ' The type argument is the form the callback receives as m; the menu action a-plan-az
        ' opens it.
        Sql.VoEkran(Of WTrgP.MaskPlanAz)(Poraki, SqlStandIn.Meni("a-plan-az"),
            Sub(m)
                ' The seeded sales plan opens with its months and the year's total.
                Vnesi(m, "txtOrgEd", "1")
                ' The key is organisational unit, plan name and year; only after the year is left
                ' does the grid hold the seeded plan that Redovi reads next.
                Vnesi(m, "txtImePlan", "PRODAZBA")
                Vnesi(m, "txtGodina", "2026")
                ' Plan1 and Plan4 are months 1 and 4, VkupKol the year's total; the seed gives 300
                ' in all, 100 in month 1 and 0 in month 4.
                Postoecki = Redovi(m, "Sifra_Art", "ImeArt", "VkupKol", "Plan1", "Plan4")
                ' A new plan: the same article twice is refused with the program's message.
                Klikni(m, "cmdPonisti")
                Vnesi(m, "txtOrgEd", "1")
                Vnesi(m, "txtImePlan", "NABAVKA")
                Vnesi(m, "txtGodina", "2027")
                ' The table is reached directly, so the rows below skip the cell-by-cell editing a
                ' user would do.
                Dim t As DataTable = Tabela(m)
                ' Clearing first leaves exactly the two rows added next, whatever the new empty
                ' plan showed.
                t.Rows.Clear()
                ' Values by position: Sifra_Art, ImeArt, the total column (0 here), then month 1 =
                ' 10 and month 2 = 20; the name and total are left for the program to fill.
                t.Rows.Add("002001", "", 0, 10, 20)
                ' The same article again with 5 in month 1; the month-2 column is not given, so it
                ' stays at the column's default.
                t.Rows.Add("002001", "", 0, 5)
                ' First save: both rows carry 002001, so it is refused with the message that names
                ' the article.
                Klikni(m, "cmdPotv")
                ' Only the code of the second row changes; its month-1 value of 5 stays and is
                ' saved under 001001.
                t.Rows(1)("Sifra_Art") = "001001"
                ' Second save with distinct articles; this is the call that writes the rows to the
                ' log.
                Klikni(m, "cmdPotv")
                ' Retyping the same key reloads the plan, so Posle shows what was stored and the
                ' totals the program computed.
                Vnesi(m, "txtOrgEd", "1")
                Vnesi(m, "txtImePlan", "NABAVKA")
                Vnesi(m, "txtGodina", "2027")
                Posle = Redovi(m, "Sifra_Art", "ImeArt", "VkupKol", "Plan1", "Plan2")
            End Sub)
        ' The seeded plan has a single article row.
        Assert.Equal({"001002|Secer kristal 1kg|300|100|0"}, Postoecki)
        ' Trimmed because the message may carry spaces or line breaks around it; there is exactly
        ' one, from the first save.
        Assert.Equal({"Ima dva isti artikli 002001"}, Poraki.Select(Function(p) p.Trim()).ToArray())
        ' VkupKol is no longer the 0 typed: 10 + 20 = 30 for 002001 and 5 for 001001, with month 2
        ' left at 0.
        Assert.Equal({"002001|Sok portokal 1l|30|10|20", "001001|Brasno T-400 1kg|5|5|0"}, Posle)
        ' One month's line of the save: article 002001 as grid row 1, month 2, quantity 20, with
        ' 'M' marking a monthly plan.
        Assert.Contains("EXEC sp_ZacuvajPlanAzSta @Sifra_OE=1, @ImePlan='NABAVKA', @Godina=2027, @PlanGodMes='M', @Rbr=1, @Sifra_Art='002001', @Mesec=2, @Kolic=20", Sql.Log())
    End Sub

    ''' <summary>
    ''' Yearly plan: one row saved with quantity and value, reloaded, its quantity changed and saved
    ''' again under the same key, and reloaded a second time.
    ''' </summary>
    <Fact>
    Public Sub GodisenPlanSeMenuvaIPovtornoOtvora()
        Dim Prv As String() = Nothing, Vtor As String() = Nothing
        Sql.VoEkran(Of WTrgP.MaskPlanAzGod)(Poraki, SqlStandIn.Meni("a-plan-az-god"),
            Sub(m)
                ' The key is typed three times, so it is kept in one lambda; each call goes
                ' through the same Validated path that loads the plan.
                Dim Kluc = Sub()
                               Vnesi(m, "txtOrgEd", "1")
                               Vnesi(m, "txtImePlan", "GODISEN")
                               Vnesi(m, "txtGodina", "2027")
                           End Sub
                Kluc()
                ' Clearing first, then one row by position: article, empty name, PlanKol 1200,
                ' PlanVred 72000.
                Tabela(m).Rows.Clear()
                Tabela(m).Rows.Add("001002", "", 1200, 72000)
                ' First save creates the plan for the key; the reload right after confirms it.
                Klikni(m, "cmdPotv")
                Kluc()
                ' Read after a reload, so ImeArt comes from the article code rather than from the
                ' typed empty string.
                Prv = Redovi(m, "Sifra_Art", "ImeArt", "PlanKol", "PlanVred")
                ' A change replaces the plan's items.
                Tabela(m).Rows(0)("PlanKol") = 1500
                ' Saved with the key unchanged; the reload shows one row with 1500, so the stored
                ' items were replaced and not added to.
                Klikni(m, "cmdPotv")
                Kluc()
                ' PlanVred stays 72000: the value is not recomputed from the new quantity of 1500.
                Vtor = Redovi(m, "Sifra_Art", "PlanKol", "PlanVred")
            End Sub)
        ' No message at all: neither save is refused.
        Assert.Empty(Poraki)
        Assert.Equal({"001002|Secer kristal 1kg|1200|72000"}, Prv)
        Assert.Equal({"001002|1500|72000"}, Vtor)
        ' 'G' is sent here where the monthly screen sends 'M'.
        Assert.Contains("EXEC sp_ZacuvajPlanAz @Sifra_OE=1, @ImePlan='GODISEN', @Godina=2027, @PlanGodMes='G'", Sql.Log())
    End Sub

    ''' <summary>
    ''' Monthly review of a saved plan. The review is opened directly with MeniAkt while VoEkran
    ''' waits for MsgOpst message boxes. The first Prikazi, without a plan name, is refused; the
    ''' second shows months 1 and 4 of the seeded plan in the report window.
    ''' </summary>
    <Fact>
    Public Sub PlanPoMeseciGoPrikazuvaZacuvaniotPlan()
        ' This local Redovi shadows the Redovi helper inside this method. Poraka collects the
        ' MsgOpst texts, kept apart from Poraki.
        Dim Redovi As String() = Nothing, Poraka As New List(Of String)
        ' The program's own messages (MsgOpst) are read as they come up, the screen is run inside.
        Sql.VoEkran(Of WTrgP.MsgOpst)(Poraki,
            Sub()
                ' Opened here rather than through Meni because VoEkran's type argument is MsgOpst,
                ' so its last callback receives each message box instead of this form.
                Dim p As Form = WTrgP.MeniAktSite.MeniAkt("a-plan_pomes", "", "", "", Nothing, Nothing)
                ' With btnEkran checked, Prikazi opens an IzvPreglOpst window whose grid is read
                ' below.
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                ' Without a plan name the review refuses with the program's message.
                Vnesi(p, "txtOrgEd", "1")
                ' Only the unit is typed so far, so this Prikazi yields the single VnImePlan
                ' message asserted below.
                Klikni(p, "cmdPrikazi")
                Vnesi(p, "txtImePlan", "PRODAZBA")
                ' The year shows this year; the seeded plan is 2026's.
                VnesiDatum(p, "txtGodina", New Date(2026, 1, 1))
                ' Items 0 and 3 are months 1 and 4; the procedure receives them as the text '1,
                ' 4'.
                Dim Meseci = CType(SqlStandIn.Kontrola(p, "lstMesec"), CheckedListBox)
                Meseci.SetItemChecked(0, True)
                Meseci.SetItemChecked(3, True)
                Klikni(p, "cmdPrikazi")
                ' Single throws unless exactly one IzvPreglOpst is open, so each test must close
                ' its report window before it ends.
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                ' The rows are read through the grid's CurrencyManager, which yields DataRowView
                ' items in the bound view's order and filter rather than the raw table's. Rows
                ' with an empty Sifra_Art, such as totals, are left out.
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                    Where(Function(r) Convert.ToString(r("Sifra_Art")) <> "").
                    Select(Function(r) String.Join("|", {"Sifra_Art", "Mes1", "Mes4", "Kolic"}.Select(Function(k) Convert.ToString(r(k)).Replace(".0000", "")))).ToArray()
                ' Closing both windows keeps the next test's Single() lookup down to its own
                ' report.
                Izv.Close()
                p.Close()
            End Sub, Sub(m) Poraka.Add(m.Poraka))
        Assert.Empty(Poraki)
        ' The expected text is taken from the program's resources, so a change in wording does not
        ' break the test.
        Assert.Equal({WTrgP.ResNasi.ResPorDaj().GetStrRob("VnImePlan")}, Poraka)
        ' Months 1 and 4 of the seeded sales plan: 100 and 0.
        Assert.Equal({"001002|100|0|100"}, Redovi)
        ' @KoiOE is sent as text, @Sifra_Art as NULL (no article filter), and the months as the
        ' joined list.
        Assert.Contains("EXEC sp_Plan @KoiOE='1', @Sifra_Art=NULL, @Godina=2026, @Mesec='1, 4', @Podred='P', @ImePlan='PRODAZBA'", Sql.Log())
    End Sub

    ''' <summary>Types a row of a NasLstEd grid cell by cell, as MagacinTests does, then leaves the row.</summary>
    Private Shared Sub VnesiRed(ByVal Ekran As Form, ByVal Lista As String, ByVal Red As Integer, ByVal Koloni As String(), ByVal Polinja As String(), ByVal Vrednosti As String())
        ' Throws InvalidCastException if the named list is not a NasLstEd.
        Dim l = CType(SqlStandIn.Kontrola(Ekran, Lista), WTrgP.NasLstEd)
        ' Koloni, Polinja and Vrednosti are parallel: column i is edited through edit box i with
        ' value i, so all three need the same length.
        For i As Integer = 0 To Koloni.Length - 1
            ' Moves the list's cursor to the cell, so the edit box that follows edits that cell.
            l.OdiNaRedicaKolona(Red, Koloni(i))
            ' Text is set without focus or leaving; the list takes the value when its cursor moves
            ' on.
            SqlStandIn.Kontrola(Ekran, Polinja(i)).Text = Vrednosti(i)
        Next
        ' Leaving the row stores it.
        l.OdiNaRedicaKolona(If(Red = 1, 2, 1), Koloni(0))
    End Sub

    ''' <summary>
    ''' General plan: the proposed number is kept, the header and one line are typed and saved, then
    ''' number, year and month are retyped to reload. The name comes back without being typed.
    ''' </summary>
    <Fact>
    Public Sub GeneralenPlanSeZacuvuvaIPovtornoOtvora()
        Dim Predlozen As String = Nothing, Posle As String() = Nothing, Ime As String = Nothing
        Sql.VoEkran(Of WTrgP.MaskPlanProdProiz)(Poraki, SqlStandIn.Meni("a-planprodproiz"),
            Sub(m)
                ' The next plan number is proposed; a plan for January 2027.
                Predlozen = SqlStandIn.Kontrola(m, "txtBrojPlan").Text
                ' Typed back unchanged so the field is validated on leaving, as a user would leave
                ' it.
                Vnesi(m, "txtBrojPlan", Predlozen)
                Vnesi(m, "txtGodina", "2027")
                Vnesi(m, "txtMesec", "1")
                Vnesi(m, "txtImePlan", "Zima")
                Vnesi(m, "txtOrgEd", "1")
                ' One line: Sif_PodelArt 002001, kolic 40, Vrednost 3000, through txtSifra_Art,
                ' txtKolic and txtVrednost.
                VnesiRed(m, "lstPlanProdProiz", 1, {"Sif_PodelArt", "kolic", "Vrednost"}, {"txtSifra_Art", "txtKolic", "txtVrednost"}, {"002001", "40", "3000"})
                ' Saved with the header and the line; no message is expected from it.
                Klikni(m, "cmdPotv")
                ' Number, year and month are the key; txtImePlan is not part of it.
                Vnesi(m, "txtBrojPlan", Predlozen)
                Vnesi(m, "txtGodina", "2027")
                Vnesi(m, "txtMesec", "1")
                ' Not typed on reload: getting Zima back shows the name was stored with the key.
                Ime = SqlStandIn.Kontrola(m, "txtImePlan").Text
                Dim l = CType(SqlStandIn.Kontrola(m, "lstPlanProdProiz"), WTrgP.NasLstEd)
                ' Rows 1 to BrojNaRedici are read with Pole(column, row); a row whose joined text
                ' is only separators is an empty line and is dropped.
                Posle = Enumerable.Range(1, l.BrojNaRedici).Select(Function(r) String.Join("|", {"Sif_PodelArt", "imeArt", "kolic", "Vrednost"}.Select(Function(k) l.Pole(k, r)))).
                    Where(Function(x) x.Trim("|"c) <> "").ToArray()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("2", Predlozen)
        Assert.Equal("Zima", Ime)
        ' The name column is filled from the article on reload, and the quantity comes back with
        ' four decimals, stripped here.
        Assert.Equal({"002001|Sok portokal 1l|40|3000"}, Posle.Select(Function(x) x.Replace(".0000", "")).ToArray())
        ' Plan number, year and month are sent as text, the quantity as a number.
        Assert.Contains("EXEC sp_ZacuvajPlanGenerStavki @Sifra_Plan='2', @Godina='2027', @Mesec='1', @Sif_PodelArt='002001', @Kolic=40", Sql.Log())
    End Sub

    ''' <summary>
    ''' Plan against realisation for plan numbers 1 to 1, shown on the screen and read from the
    ''' report grid.
    ''' </summary>
    <Fact>
    Public Sub RealizacijaNaPlanotOdProdazbata()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgIzvPlanRealiz)(Poraki, SqlStandIn.Meni("a-izv-plan-real"),
            Sub(p)
                ' Both ends of the plan range are 1, so only the first general plan is compared.
                Vnesi(p, "txtPlanOd", "1")
                Vnesi(p, "txtPlanDo", "1")
                CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = True
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                ' Columns read: month, article, planned and sold quantity, percent, sold value.
                ' With the seed that is 12, 001002, 50, 20, 20 / 50 × 100 = 40, and 20 × 60 =
                ' 1200.
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                    Where(Function(r) Convert.ToString(r("Sif_PodelArt")) <> "").
                    Select(Function(r) String.Join("|", {"Mesec", "Sif_PodelArt", "PlanKolic", "RealKolic", "ProcKolic", "RealVrednost"}.Select(Function(k) Convert.ToString(r(k)).Replace(".0000", "")))).ToArray()
                ' The report window is closed so later tests find only their own.
                Izv.Close()
            End Sub)
        Assert.Empty(Poraki)
        ' The plan's 50 kg of sugar in December against the invoice's 20 kg at 60.
        Assert.Equal({"12|001002|50|20|40|1200"}, Redovi)
    End Sub

    ''' <summary>
    ''' Budget by account groups: two rows with the same code are refused, the second row's code is
    ''' changed, and the budget is saved and reloaded by year.
    ''' </summary>
    <Fact>
    Public Sub BudzetPoGrupiNaKontaSeZacuvuvaIPovtornoOtvora()
        Dim Posle As String() = Nothing
        Sql.VoEkran(Of WTrgP.MaskPlanBudzet)(Poraki, SqlStandIn.Meni("a-plan-budzet_granal"),
            Sub(m)
                ' The year alone keys this budget.
                Vnesi(m, "txtGodina", "2027")
                Dim t As DataTable = Tabela(m)
                t.Rows.Clear()
                ' Columns by position: Sifra, Ime, then Plan1, Plan2, Plan3; group 100 gets 1000
                ' in month 1 and 2000 in month 2.
                t.Rows.Add("100", "", 1000, 2000)
                ' The same code with 500 in month 3 only, which makes the first save fail.
                t.Rows.Add("100", "", 0, 0, 500)
                ' The same account group twice is refused with the program's message.
                Klikni(m, "cmdPotv")
                ' Sifra is this grid's key column, not Sifra_Art, so the read-back below filters
                ' by hand instead of using Redovi.
                t.Rows(1)("Sifra") = "200"
                ' Saved with codes 100 and 200; the names come from the codes on reload.
                Klikni(m, "cmdPotv")
                ' Retyping the year reloads the stored rows.
                Vnesi(m, "txtGodina", "2027")
                Posle = Tabela(m).Rows.Cast(Of DataRow)().Where(Function(r) Convert.ToString(r("Sifra")).Trim() <> "").
                    Select(Function(r) String.Join("|", {"Sifra", "Ime", "Plan1", "Plan2", "Plan3"}.Select(Function(k) Convert.ToString(r(k)).Replace(".0000", "")))).ToArray()
            End Sub)
        ' One message only, from the first save; it names the repeated code.
        Assert.Equal({"Ima dve isti sifri 100"}, Poraki.Select(Function(p) p.Trim()).ToArray())
        Assert.Equal({"100|Prihodi od prodazba|1000|2000|0", "200|Trosoci za materijal|0|0|500"}, Posle)
        ' The second grid row's month-3 amount: group 200, 500, with the budget kind sent as
        ' 'GRANAL'.
        Assert.Contains("EXEC sp_ZacuvajPlanBudzetSta @KojSifr='GRANAL', @Godina=2027, @Rbr=2, @Sifra='200', @Mesec=3, @Iznos=500", Sql.Log())
    End Sub

    ''' <summary>
    ''' Plan against sales and discount: year 0 is refused, then the sales plan for the year and a
    ''' date range is shown and the sugar row read.
    ''' </summary>
    <Fact>
    Public Sub PlanSporedProdazbataIRabatot()
        Dim Redovi As String() = Nothing, Poraka As New List(Of String)
        Sql.VoEkran(Of WTrgP.MsgOpst)(Poraki,
            Sub()
                Dim p As Form = WTrgP.MeniAktSite.MeniAkt("a-planrabat", "", "", "", Nothing, Nothing)
                ' Output to the screen, so an IzvPreglOpst window opens.
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                ' Year 0 is refused with the program's message.
                Vnesi(p, "txtGodina", "0")
                Klikni(p, "cmdPrikazi")
                ' The valid year typed over the 0 and then the plan name; the screen is left open
                ' after the refusal.
                Vnesi(p, "txtGodina", "2026")
                Vnesi(p, "txtImePlan", "PRODAZBA")
                ' The range pickers are set directly; they are read only when Prikazi runs.
                CType(SqlStandIn.Kontrola(p, "txtDatOd"), DateTimePicker).Value = New Date(2026, 1, 1)
                CType(SqlStandIn.Kontrola(p, "txtDatDo"), DateTimePicker).Value = New Date(2026, 12, 31)
                Klikni(p, "cmdPrikazi")
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                ' Only rows for article 001002 are kept, so other articles in the report do not
                ' matter.
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                    Where(Function(r) Convert.ToString(r("Sifra_Art")) = "001002").
                    Select(Function(r) String.Join("|", {"Sifra_Art", "PlanKol", "RealKol", "ProcReal"}.Select(Function(k) Convert.ToString(r(k)).Replace(".0000", "")))).ToArray()
                ' Both windows closed for the same reason as in the monthly review.
                Izv.Close()
                p.Close()
            End Sub, Sub(m) Poraka.Add(m.Poraka))
        Assert.Empty(Poraki)
        ' Exactly one message, from the year 0 attempt.
        Assert.Equal({WTrgP.ResNasi.ResPorDaj().GetStrRob("VnGodina")}, Poraka)
        ' The sales plan's 300 kg of sugar; the year's invoices sold 20 of it.
        Assert.Single(Redovi)
        ' Only the start is fixed: article and planned 300; RealKol and ProcReal are left
        ' unchecked.
        Assert.StartsWith("001002|300|", Redovi(0))
        ' Only the procedure's name is checked, not its parameters.
        Assert.Contains("EXEC sp_Plan_Realiz_Rabat", Sql.Log())
    End Sub

    ''' <summary>Sets a date field as a user picks it and moves on.</summary>
    Private Shared Sub VnesiDatum(ByVal Ekran As Form, ByVal Ime As String, ByVal Datum As Date)
        ' Throws InvalidCastException when the named control is not a DateTimePicker.
        Dim Pole = CType(SqlStandIn.Kontrola(Ekran, Ime), DateTimePicker)
        Pole.Focus()
        ' Setting Value raises ValueChanged; the focus set before it lets the move on raise
        ' Validated as in Vnesi.
        Pole.Value = Datum
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    ''' <summary>
    ''' Planned prices for a group of units: MG is refused with the program's message, PL with a
    ''' valid-from date takes one price line, is saved, and is reloaded by group and date.
    ''' </summary>
    <Fact>
    Public Sub PlanskiCeniNaGrupaSeZacuvuvaatIPovtornoOtvoraat()
        Dim Posle As String() = Nothing, Poraka As New List(Of String)
        Sql.VoEkran(Of WTrgP.MsgOpst)(Poraki,
            Sub()
                ' Opened directly because VoEkran waits for MsgOpst boxes, which carry the refusal
                ' for MG.
                Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-ceniplanski", "", "", "", Nothing, Nothing)
                ' The warehouses' group keeps no common planned prices: the program's message.
                Vnesi(m, "txtSifGrOrg", "MG")
                ' Typed over MG in the same field; after the message the screen goes on with PL.
                Vnesi(m, "txtSifGrOrg", "PL")
                ' Group and valid-from date together key a price list, so both are typed again on
                ' reload.
                VnesiDatum(m, "txtVazi_Od", New Date(2027, 1, 1))
                ' One line: article 002001 at 80, through txtSifArt and txtCena.
                VnesiRed(m, "lstCenGrOrg", 1, {"art", "cena"}, {"txtSifArt", "txtCena"}, {"002001", "80"})
                Klikni(m, "cmdPotv")
                Vnesi(m, "txtSifGrOrg", "PL")
                VnesiDatum(m, "txtVazi_Od", New Date(2027, 1, 1))
                Dim l = CType(SqlStandIn.Kontrola(m, "lstCenGrOrg"), WTrgP.NasLstEd)
                ' Article, its name filled on load, and price; the assert strips ".0000" and ".00"
                ' since the price may show either.
                Posle = Enumerable.Range(1, l.BrojNaRedici).Select(Function(r) l.Pole("art", r) & "|" & l.Pole("imeart", r) & "|" & l.Pole("cena", r)).
                    Where(Function(x) x.Trim("|"c) <> "").ToArray()
                ' Closed here because this test opens the screen itself.
                m.Close()
            End Sub, Sub(p) Poraka.Add(p.Poraka))
        Assert.Empty(Poraki)
        Assert.Equal({WTrgP.ResNasi.ResPorDaj().GetStrRob("GrOrgZaedCeni")}, Poraka)
        Assert.Equal({"002001|Sok portokal 1l|80"}, Posle.Select(Function(x) x.Replace(".0000", "").Replace(".00", "")).ToArray())
        ' The date goes to the procedure as a full datetime literal with time zero.
        Assert.Contains("EXEC sp_ZacuvajCeniPlanski @Sif_GrOrg='PL', @Vazi_Od='2027-01-01 00:00:00.000', @Sifra_Art='002001', @Cena=80", Sql.Log())
    End Sub

    ''' <summary>
    ''' Planned prices of unit 1, shown on the screen; the sugar row of the shops' group is looked
    ''' for.
    ''' </summary>
    <Fact>
    Public Sub PregledNaPlanskiCeniNaEdinicata()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgPlanC)(Poraki, SqlStandIn.Meni("a-pregceniplan"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "1")
                ' Both boxes are cleared before Prikazi; the expected 62 is read with them off.
                CType(SqlStandIn.Kontrola(p, "chDanok"), CheckBox).Checked = False
                CType(SqlStandIn.Kontrola(p, "chIzmNaDat"), CheckBox).Checked = False
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                ' No message is expected from this Prikazi.
                Klikni(p, "cmdPrikazi")
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                    Where(Function(r) Convert.ToString(r("Sifra_Art")) <> "").
                    Select(Function(r) String.Join("|", {"Sif_GrOrg", "Sifra_Art", "Cena"}.Select(Function(k) Convert.ToString(r(k)).Replace(".0000", "")))).ToArray()
                Izv.Close()
            End Sub)
        Assert.Empty(Poraki)
        ' Unit 1 is in the shops' group, whose list of 1 January holds the sugar at 62.
        Assert.Contains("PL|001002|62", Redovi)
        ' The unit is sent as a number.
        Assert.Contains("EXEC sp_PreglPlanCeni @Sifra_OE=1", Sql.Log())
    End Sub

    ''' <summary>A code table's screen: a new code saved without its name (the program's message), then with it, and reopened by its code.</summary>
    Private Function SifrarnikBezIPotoaSoIme(Of T As Form)(ByVal Kod As String, ByVal Sifra As String, ByVal Ime As String, ByVal ParamArray Drugi As String()) As String
        ' Filled inside the callback and returned to the caller.
        Dim Procitano As String = Nothing
        Sql.VoEkran(Of T)(Poraki, SqlStandIn.Meni(Kod),
            Sub(m)
                ' First Potvrdi with only the code typed: refused for the missing name, with the
                ' text NevnesenoPole builds.
                Vnesi(m, "txtSifra", Sifra)
                Klikni(m, "cmdPotv")
                ' The name is typed after the refusal; the code stays on the screen.
                Vnesi(m, "txtIme", Ime)
                ' Drugi holds pairs of field name and value, so Drugi(i + 1) would run past the
                ' end if its length were odd.
                For i As Integer = 0 To Drugi.Length - 1 Step 2
                    Vnesi(m, Drugi(i), Drugi(i + 1))
                Next
                ' Second Potvrdi with all fields, which saves the new code.
                Klikni(m, "cmdPotv")
                ' Retyping the code reloads it from the store.
                Vnesi(m, "txtSifra", Sifra)
                ' Reads txtIme, then each pair's field name (even indexes), joined by "|"; with
                ' Ime Paleta and Drugi {txtPovr, D} this gives Paleta|D.
                Procitano = String.Join("|", {"txtIme"}.Concat(Enumerable.Range(0, Drugi.Length \ 2).Select(Function(i) Drugi(2 * i))).Select(Function(k) SqlStandIn.Kontrola(m, k).Text))
            End Sub)
        Return Procitano
    End Function

    ''' <summary>
    ''' Builds the expected missing-field message from the program's own resources, so the test
    ''' follows the resource texts rather than fixed wording.
    ''' </summary>
    Private Shared Function NevnesenoPole(ByVal Pole As String) As String
        ' GetValue(Nothing) reads the Shared field resTek of the ModPrv type.
        Dim Res As Object = SqlStandIn.ModPrv.GetField("resTek").GetValue(Nothing)
        ' CallByName calls GetStrRob late-bound for the keys nevneseno, pole and the field's key,
        ' and joins the three results with nothing between them.
        Return String.Concat({"nevneseno", "pole", Pole}.Select(Function(k) CStr(CallByName(Res, "GetStrRob", CallType.Method, k))))
    End Function

    <Fact>
    Public Sub RasaSeZacuvuvaIPovtornoOtvora()
        ' Breed code 2 through the shared helper, with no extra fields.
        Assert.Equal("Simental", SifrarnikBezIPotoaSoIme(Of WTrgP.MaskRasa)("a-rasa", "2", "Simental"))
        ' Exactly one message, the missing-field text for ImeRasa.
        Assert.Equal({NevnesenoPole("ImeRasa")}, Poraki.Select(Function(p) p.Trim()).ToArray())
        Assert.Contains("EXEC SP_ZacuvajRasa @Sif_Rasa=2, @ImeRasa='Simental'", Sql.Log())
    End Sub

    <Fact>
    Public Sub VidNaAmbalazaSeZacuvuvaIPovtornoOtvora()
        ' Packaging kind 2 with the extra field txtPovr set to D, read back as Paleta|D.
        Assert.Equal("Paleta|D", SifrarnikBezIPotoaSoIme(Of WTrgP.MaskKatSpecTipMat)("a-vid-mat-pak", "2", "Paleta", "txtPovr", "D"))
        ' The missing-field text here uses the key Ime.
        Assert.Equal({NevnesenoPole("Ime")}, Poraki.Select(Function(p) p.Trim()).ToArray())
        Assert.Contains("EXEC SP_ZacuvajKatSpecTipMat @Sifra_TipMat=2, @ImeTipMat='Paleta', @Povratna='D'", Sql.Log())
    End Sub

    ''' <summary>
    ''' Sold prices against planned prices for unit 1 over December, read from the report grid.
    ''' </summary>
    <Fact>
    Public Sub ProdadeniCeniSporedPlanskite()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgSporPlanCeni)(Poraki, SqlStandIn.Meni("a-sporplanceni"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "1")
                VnesiDatum(p, "txtOd", New Date(2026, 12, 1))
                VnesiDatum(p, "txtDo", New Date(2026, 12, 31))
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                ' Razlika is the sold price less the planned one: 60 - 62 = -2.
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                    Where(Function(r) Convert.ToString(r("Sifra_Art")) <> "").
                    Select(Function(r) String.Join("|", {"Sifra_Dok", "Broj_Dok", "Sifra_Art", "Cena", "PlanCena", "Razlika"}.Select(Function(k) Convert.ToString(r(k)).Replace(".0000", "")))).ToArray()
                ' Closed so later tests find only their own report window.
                Izv.Close()
            End Sub)
        Assert.Empty(Poraki)
        ' The invoice of 5 December sold the sugar at 60; the shops' planned price is 62.
        Assert.Contains("10|1|001002|60|62|-2", Redovi)
    End Sub

    ''' <summary>
    ''' Packaging of an article: one line of kind, material type, description and weight, saved and
    ''' reloaded by the article code.
    ''' </summary>
    <Fact>
    Public Sub AmbalazaNaArtiklSeZacuvuvaIPovtornoOtvora()
        Dim Posle As String() = Nothing
        Sql.VoEkran(Of WTrgP.MaskKatSpecPakuv)(Poraki, SqlStandIn.Meni("a-def-mat-pak"),
            Sub(m)
                ' The article code keys this screen.
                Vnesi(m, "txtArt", "001001")
                ' Kind 2, material type 1, description Kutija, weight 0.2, through four edit
                ' boxes.
                VnesiRed(m, "lstStavki", 1, {"vid", "tip", "opis", "tez"}, {"txtVidPak", "txtTipMat", "txtOpis", "txtTezina"}, {"2", "1", "Kutija", "0.2"})
                Klikni(m, "cmdPotv")
                ' Retyping the article reloads its lines from the store.
                Vnesi(m, "txtArt", "001001")
                Dim l = CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd)
                ' ime is not typed; on reload it is filled from the material type, Karton for type
                ' 1.
                Posle = Enumerable.Range(1, l.BrojNaRedici).Select(Function(r) String.Join("|", {"vid", "tip", "ime", "opis", "tez"}.Select(Function(k) l.Pole(k, r)))).
                    Where(Function(x) x.Trim("|"c) <> "").ToArray()
            End Sub)
        Assert.Empty(Poraki)
        ' The carton's kind of material comes with its name.
        Assert.Equal({"2|1|Karton|Kutija|0.2"}, Posle.Select(Function(x) x.Replace("0.2000", "0.2")).ToArray())
        ' The weight is sent as typed, 0.2.
        Assert.Contains("EXEC sp_ZacuvajKatSpecPakuv @Sifra_art='001001', @Opis_Komp='Kutija', @Tezina=0.2", Sql.Log())
    End Sub

    ''' <summary>
    ''' Packaging review for the single article 001002, read from the report grid.
    ''' </summary>
    <Fact>
    Public Sub PregledNaAmbalazataPoArtikli()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgPrKatSpecPakuv)(Poraki, SqlStandIn.Meni("a-proizv_spec_pak"),
            Sub(p)
                ' From and to are the same code, so only this article shows.
                Vnesi(p, "txtArtOd", "001002")
                Vnesi(p, "txtArtDo", "001002")
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                ' Text columns only, so nothing is stripped.
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                    Where(Function(r) Convert.ToString(r("Sifra_Art")) <> "").
                    Select(Function(r) String.Join("|", {"Sifra_Art", "ImeTipMat", "Opis_Komp"}.Select(Function(k) Convert.ToString(r(k))))).ToArray()
                Izv.Close()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"001002|Karton|Kesa"}, Redovi)
    End Sub

    ''' <summary>
    ''' Cost prices of a finished product: a year far off is refused, then a line for November of
    ''' the current year is saved and reloaded.
    ''' </summary>
    <Fact>
    Public Sub NabavniCeniNaGotovProizvodSeZacuvuvaatIPovtornoOtvoraat()
        Dim Posle As String() = Nothing
        ' The program takes a year within one of today's: this year's November (2026's with the
        ' seed's clock).
        Dim Godina As String = Date.Today.Year.ToString()
        Sql.VoEkran(Of WTrgP.MaskCenNabPoArt)(Poraki, SqlStandIn.Meni("a-nabcena_gotproiz"),
            Sub(m)
                ' A year far off is refused with the program's message.
                Vnesi(m, "txtGodina", "2019")
                ' Typed over 2019 after the message; the current year is accepted.
                Vnesi(m, "txtGodina", Godina)
                Vnesi(m, "txtMesec", "11")
                ' One line: article 001001 with raw materials 30, energy 2 and wages 4.
                VnesiRed(m, "lstCeniPoArt", 1, {"sifra", "surovini", "energ", "plata"}, {"txtSifra_Art", "txtCena_Surovini", "txtCena_Energ", "txtCena_Plata"}, {"001001", "30", "2", "4"})
                Klikni(m, "cmdPotv")
                ' Year and month are the key; retyping them reloads the line.
                Vnesi(m, "txtGodina", Godina)
                Vnesi(m, "txtMesec", "11")
                Dim l = CType(SqlStandIn.Kontrola(m, "lstCeniPoArt"), WTrgP.NasLstEd)
                Posle = Enumerable.Range(1, l.BrojNaRedici).Select(Function(r) String.Join("|", {"sifra", "ime", "surovini", "energ", "plata"}.Select(Function(k) l.Pole(k, r)))).
                    Where(Function(x) x.Trim("|"c) <> "").ToArray()
            End Sub)
        ' The one message is the year check's, trimmed.
        Assert.Equal({"Proveri ja godinata"}, Poraki.Select(Function(p) p.Trim()).ToArray())
        ' The name comes from the article code; prices are stripped of ".0000" or ".00".
        Assert.Equal({"001001|Brasno T-400 1kg|30|2|4"}, Posle.Select(Function(x) x.Replace(".0000", "").Replace(".00", "")).ToArray())
        ' The year goes as a number, the same string typed into the screen.
        Assert.Contains("EXEC sp_ZacuvajCenNabPoArt @Sifra_Art='001001', @Godina=" & Godina & ", @Mesec=11, @Cena_Surovini=30", Sql.Log())
    End Sub

    ''' <summary>
    ''' Cost prices review for October, read from the report grid.
    ''' </summary>
    <Fact>
    Public Sub PregledNaNabavniteCeni()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgCenNabPoArt)(Poraki, SqlStandIn.Meni("a-pregl_nab_ceni"),
            Sub(p)
                Vnesi(p, "txtGodina", "2026")
                Vnesi(p, "txtMesec", "10")
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                ' Not stripped here; the assertion strips ".0000" and turns 35.5000 into 35.5
                ' afterwards, giving 35.5 in all with 28 of it for raw materials.
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                    Where(Function(r) Convert.ToString(r("Sifra_Art")) <> "").
                    Select(Function(r) String.Join("|", {"Sifra_Art", "Cena_Surovini", "Vkupno"}.Select(Function(k) Convert.ToString(r(k))))).ToArray()
                Izv.Close()
            End Sub)
        Assert.Empty(Poraki)
        ' October's flour: 28 raw materials of 35.5 in all.
        Assert.Equal({"001001|28|35.5"}, Redovi.Select(Function(x) x.Replace(".0000", "").Replace("35.5000", "35.5")).ToArray())
    End Sub

    ''' <summary>Ticks the item with the code Kod in a code check list, as a user clicks it.</summary>
    Private Shared Sub Cekiraj(ByVal Ekran As Form, ByVal Lista As String, ByVal Kod As String)
        ' Throws InvalidCastException when the named control is not a CheckedListBox.
        Dim l = CType(SqlStandIn.Kontrola(Ekran, Lista), CheckedListBox)
        ' First throws InvalidOperationException when no item has that code, so a missing code
        ' fails the test at once. Each item must be an ArrListBox; its getKod is compared after
        ' Trim.
        Dim i As Integer = Enumerable.Range(0, l.Items.Count).First(Function(k) CType(l.Items(k), WTrgP.ArrListBox).getKod.Trim() = Kod)
        ' SetItemChecked raises ItemCheck, as a click on the item would.
        l.SetItemChecked(i, True)
    End Sub

    ''' <summary>
    ''' Sales by month, external and internal: the first Prikazi without document types is refused,
    ''' the second shows the sugar's months.
    ''' </summary>
    <Fact>
    Public Sub ProdazbaPoMeseciEksternoInterno()
        Dim Redovi As String() = Nothing, Poraka As New List(Of String)
        Sql.VoEkran(Of WTrgP.MsgOpst)(Poraki,
            Sub()
                ' Opened directly so VoEkran can collect the MsgOpst boxes.
                Dim p As Form = WTrgP.MeniAktSite.MeniAkt("a-prodZV_ekst_int", "", "", "", Nothing, Nothing)
                Vnesi(p, "txtOrgEd", "1")
                VnesiDatum(p, "txtOd", New Date(2026, 1, 1))
                VnesiDatum(p, "txtDo", New Date(2026, 12, 31))
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                ' Without the document types the report refuses with the program's message.
                Klikni(p, "cmdPrikazi")
                ' External type 10 and internal type 100 are ticked before the second Prikazi.
                Cekiraj(p, "lstTipDokEkst", "10")
                Cekiraj(p, "lstTipDokInt", "100")
                Klikni(p, "cmdPrikazi")
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                ' Month, external and internal quantity for the sugar only.
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                    Where(Function(r) Convert.ToString(r("Sifra_Art")) = "001002").
                    Select(Function(r) String.Join("|", {"Mesec", "KolEkst", "KolInt"}.Select(Function(k) Convert.ToString(r(k)).Replace(".0000", "")))).ToArray()
                Izv.Close()
                p.Close()
            End Sub, Sub(m) Poraka.Add(m.Poraka))
        Assert.Empty(Poraki)
        ' One message, for the missing document types.
        Assert.Equal({WTrgP.ResNasi.ResPorDaj().GetStrRob("VnTipDok")}, Poraka)
        ' The sugar's invoice (type 10) of December.
        Assert.Contains(Redovi, Function(r) r.StartsWith("12|20|"))
    End Sub

    ''' <summary>
    ''' Analytics of planned price lists for the shops' group PL, read from the report grid.
    ''' </summary>
    <Fact>
    Public Sub AnalitikaNaPlanskiteCenovnici()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgPlanC)(Poraki, SqlStandIn.Meni("a-anal_plancen"),
            Sub(p)
                ' Only the group is typed, so the unit goes to the procedure as NULL.
                Vnesi(p, "txtGOrgEd", "PL")
                CType(SqlStandIn.Kontrola(p, "chIzmNaDat"), CheckBox).Checked = False
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                ' PretCena is empty on the first list's row, so Razlika there equals Cena: 58. The
                ' next list gives 62 - 58 = 4.
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                    Where(Function(r) Convert.ToString(r("Sifra_Art")) = "001002").
                    Select(Function(r) String.Join("|", {"PretCena", "Cena", "Razlika"}.Select(Function(k) Convert.ToString(r(k)).Replace(".0000", "")))).ToArray()
                Izv.Close()
            End Sub)
        Assert.Empty(Poraki)
        ' The sugar's planned price went from 58 to 62 with the list of 1 January.
        Assert.Equal({"|58|58", "58|62|4"}, Redovi)
        ' Unit NULL and the group as text.
        Assert.Contains("EXEC sp_Analitika_PlanCeni @Sifra_OE=NULL, @Koi_OE='PL'", Sql.Log())
    End Sub

    ''' <summary>
    ''' Account groups: the seeded group 100 is read, then a new group 300 with one account line is
    ''' refused without a name and saved with it.
    ''' </summary>
    <Fact>
    Public Sub GrupaNaKontaSeZacuvuvaIPovtornoOtvora()
        Dim Postoecka As String() = Nothing, Posle As String() = Nothing, Ime As String = Nothing
        Sql.VoEkran(Of WTrgP.MaskGrAnalPlan)(Poraki, SqlStandIn.Meni("a-grupikonta"),
            Sub(m)
                ' The accounts list of the group screen, read through Pole.
                Dim l = CType(SqlStandIn.Kontrola(m, "lstKomint"), WTrgP.NasLstEd)
                ' Konta reads the list each time it is called, so one lambda serves both before
                ' and after the save.
                Dim Konta = Function() Enumerable.Range(1, l.BrojNaRedici).Select(Function(r) String.Join("|", {"sif", "imeanal", "dp"}.Select(Function(k) l.Pole(k, r)))).
                    Where(Function(x) x.Trim("|"c) <> "").ToArray()
                ' The seeded group 100 opens with its sales account on the credit side (2).
                Vnesi(m, "txtSifra", "100")
                ' Read straight after the code is left, which loads the seeded group.
                Postoecka = Konta()
                ' A new group without its name is refused with the program's message, then saved with it.
                Klikni(m, "cmdPonisti")
                ' New code 300 after Ponisti cleared the screen.
                Vnesi(m, "txtSifra", "300")
                ' Account 1000 on side 3, typed into the list before the name.
                VnesiRed(m, "lstKomint", 1, {"sif", "dp"}, {"txtKtoAnal", "txtDP"}, {"1000", "3"})
                ' Refused: the name is still empty.
                Klikni(m, "cmdPotv")
                ' Name typed after the refusal; the typed line is still in the list for the next
                ' Potvrdi.
                Vnesi(m, "txtIme", "Paricni sredstva")
                Klikni(m, "cmdPotv")
                ' Retyping the code reloads the group from the store.
                Vnesi(m, "txtSifra", "300")
                Ime = SqlStandIn.Kontrola(m, "txtIme").Text
                Posle = Konta()
            End Sub)
        Assert.Equal({"7600|Prihodi od prodazba|2"}, Postoecka)
        Assert.Equal({NevnesenoPole("Ime")}, Poraki.Select(Function(p) p.Trim()).ToArray())
        Assert.Equal("Paricni sredstva", Ime)
        ' The account name comes from the account code on reload.
        Assert.Equal({"1000|Ziro smetka|3"}, Posle)
        ' The side typed as 3 is sent to the procedure as 'SD'.
        Assert.Contains("EXEC sp_ZacuvajGrAnalPlanSt @Sif_GrAnalPlan='300', @Kto_anal='1000', @D_P_SD_SP='SD'", Sql.Log())
    End Sub

    ''' <summary>
    ''' Budget against postings by account group for November to December.
    ''' </summary>
    <Fact>
    Public Sub BudzetSporedKnizenjataPoGrupiNaKonta()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgPreglPlanBudzet)(Poraki, SqlStandIn.Meni("a-pregl_budzet_granal"),
            Sub(p)
                ' The pickers are set directly; only their year and month reach the procedure.
                CType(SqlStandIn.Kontrola(p, "txtGodMes"), DateTimePicker).Value = New Date(2026, 11, 1)
                CType(SqlStandIn.Kontrola(p, "txtGodMesDo"), DateTimePicker).Value = New Date(2026, 12, 1)
                Klikni(p, "cmdPrikazi")
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                ' Razlika = Ostvareno - Plan: 1180 - 1000 = 180 for group 100 and 0 - 300 = -300
                ' for group 200.
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                    Where(Function(r) Convert.ToString(r("Sifra")) <> "").
                    Select(Function(r) String.Join("|", {"Sifra", "Ime", "Plan", "Ostvareno", "Razlika"}.Select(Function(k) Convert.ToString(r(k)).Replace(".00", "")))).ToArray()
                Izv.Close()
            End Sub)
        Assert.Empty(Poraki)
        ' Group 100 (account 7600, credit side) planned 1000 in December; 1180 was posted there.
        Assert.Equal({"100|Prihodi od prodazba|1000|1180|180", "200|Trosoci za materijal|300|0|-300"}, Redovi)
        ' Both years are the pickers' year; GRANAL matches the budget screen's kind.
        Assert.Contains("EXEC sp_Budzet_Plan_Ostvareno @Godina=2026, @Mesec_Od=11, @Mesec_Do=12, @Kurs=1, @Godina_Do=2026, @KojaPodel='GRANAL'", Sql.Log())
    End Sub

    ''' <summary>
    ''' Stock by month for unit 1: the first Prikazi without a unit is refused, the second shows the
    ''' sugar's months.
    ''' </summary>
    <Fact>
    Public Sub ZalihaPoMeseciNaEdinicata()
        Dim Redovi As String() = Nothing, Poraka As New List(Of String)
        Sql.VoEkran(Of WTrgP.MsgOpst)(Poraki,
            Sub()
                Dim p As Form = WTrgP.MeniAktSite.MeniAkt("a-zv_zalpomes", "", "", "", Nothing, Nothing)
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "txtGodMes"), DateTimePicker).Value = New Date(2026, 12, 1)
                ' optArt chosen, so rows are keyed by article in the Sifra column.
                CType(SqlStandIn.Kontrola(p, "optArt"), RadioButton).Checked = True
                ' Without a unit or a group of units the report refuses with the program's message.
                Klikni(p, "cmdPrikazi")
                ' Unit typed after the refusal; the other settings are still in place.
                Vnesi(p, "txtOrgEd", "1")
                Klikni(p, "cmdPrikazi")
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                ' M10 to M12 are 0, 100 after November's receipt, then 100 + 50 - 20 = 130.
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                    Where(Function(r) Convert.ToString(r("Sifra")) = "001002").
                    Select(Function(r) String.Join("|", {"Sifra", "M10", "M11", "M12"}.Select(Function(k) Convert.ToString(r(k)).Replace(".0000", "")))).ToArray()
                Izv.Close()
                p.Close()
            End Sub, Sub(m) Poraka.Add(m.Poraka))
        Assert.Empty(Poraki)
        ' One message, for the missing unit.
        Assert.Equal({WTrgP.ResNasi.ResPorDaj().GetStrRob("VnOrgEd")}, Poraka)
        ' Unit 1 took in 100 kg of sugar in November, 50 more in December and sold 20.
        Assert.Equal({"001002|0|100|130"}, Redovi)
        ' The year is sent as text, the unit as a number.
        Assert.Contains("EXEC sp_ZV_ZalihaPoMeseci @Godina='2026', @Sifra_OE=1", Sql.Log())
    End Sub

    ''' <summary>
    ''' Month's realisation, external and internal: refused first without types, then without a
    ''' unit, and shown on the third Prikazi.
    ''' </summary>
    <Fact>
    Public Sub RealizacijaNaMesecotEksternoInterno()
        Dim Redovi As String() = Nothing, Poraka As New List(Of String)
        Sql.VoEkran(Of WTrgP.MsgOpst)(Poraki,
            Sub()
                Dim p As Form = WTrgP.MeniAktSite.MeniAkt("a-zv_realizacija", "", "", "", Nothing, Nothing)
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "txtGodMes"), DateTimePicker).Value = New Date(2026, 12, 1)
                ' Without the document types, then without a unit, the report refuses with the program's messages.
                Klikni(p, "cmdPrikazi")
                ' Types ticked after the first refusal; the unit is still empty.
                Cekiraj(p, "lstTipDokEkst", "10")
                Cekiraj(p, "lstTipDokInt", "100")
                ' Second Prikazi: types ticked but no unit, giving VnOrgEd.
                Klikni(p, "cmdPrikazi")
                Vnesi(p, "txtOrgEd", "1")
                Klikni(p, "cmdPrikazi")
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                ' VredEkst = 20 × 60 = 1200; KolInt is 0 and the running external quantity
                ' KumKolEkst is 20 as well.
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                    Where(Function(r) Convert.ToString(r("Sifra_Art")) = "001002").
                    Select(Function(r) String.Join("|", {"Sifra_Art", "KolEkst", "VredEkst", "KolInt", "KumKolEkst"}.Select(Function(k) Convert.ToString(r(k)).Replace(".0000", "")))).ToArray()
                Izv.Close()
                p.Close()
            End Sub, Sub(m) Poraka.Add(m.Poraka))
        Assert.Empty(Poraki)
        Dim Res = WTrgP.ResNasi.ResPorDaj()
        ' The two messages must arrive in this order: types before unit.
        Assert.Equal({Res.GetStrRob("VnTipDok"), Res.GetStrRob("VnOrgEd")}, Poraka)
        ' The sugar's December invoice (type 10): 20 kg at 60.
        Assert.Equal({"001002|20|1200|0|20"}, Redovi)
        ' The internal and external type codes go as text, with month and year.
        Assert.Contains("EXEC sp_ZV_Realizacija @TipDokProdInt='100', @TipDokProdExt='10', @Mesec='12', @Godina='2026', @Sifra_OE=1", Sql.Log())
    End Sub

    ''' <summary>
    ''' Internal realisation of the month by subgroup, with type 10 and unit 1 given before a single
    ''' Prikazi.
    ''' </summary>
    <Fact>
    Public Sub InternaRealizacijaNaMesecotPoPodgrupi()
        Dim Redovi As String() = Nothing, Poraka As New List(Of String)
        Sql.VoEkran(Of WTrgP.MsgOpst)(Poraki,
            Sub()
                Dim p As Form = WTrgP.MeniAktSite.MeniAkt("a-intreal_mes", "", "", "", Nothing, Nothing)
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "txtGodMes"), DateTimePicker).Value = New Date(2026, 12, 1)
                ' Code 10 is ticked in the internal list here.
                Cekiraj(p, "lstTipDokInt", "10")
                Vnesi(p, "txtOrgEd", "1")
                Klikni(p, "cmdPrikazi")
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                ' Vrednost with tax: 20 × 60 = 1200, plus 5% = 1260; both ".0000" and ".00" are
                ' stripped.
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                    Where(Function(r) Convert.ToString(r("Sifra")) = "000001").
                    Select(Function(r) String.Join("|", {"Sifra", "Ime", "Kolic", "Vrednost"}.Select(Function(k) Convert.ToString(r(k)).Replace(".0000", "").Replace(".00", "")))).ToArray()
                Izv.Close()
                p.Close()
            End Sub, Sub(m) Poraka.Add(m.Poraka))
        Assert.Empty(Poraki)
        ' No message: type and unit are both given before Prikazi.
        Assert.Empty(Poraka)
        ' The sugar's December invoice (type 10) in its subgroup: 20 kg at 60, with 5% tax.
        Assert.Equal({"000001|Brasno i secer|20|1260"}, Redovi)
        ' @SoDDV='D' and @VratiSto='P' go with the type and month.
        Assert.Contains("EXEC sp_ZV_InternaRealizacija_Mesecna @TipDokProdInt='10', @SoDDV='D', @VratiSto='P', @Mesec='12', @Godina='2026', @Sifra_OE=1", Sql.Log())
    End Sub
    ''' <summary>
    ''' Livestock document: header and one animal line typed, saved, reloaded by unit, document type
    ''' and number, then left with Ponisti.
    ''' </summary>
    <Fact>
    Public Sub DokumentZaStocarstvoSeZacuvuvaIPovtornoOtvora()
        Dim Posle As String() = Nothing, Zaglavje As String = Nothing
        Sql.VoEkran(Of WTrgP.MaskDokrStocar)(Poraki, SqlStandIn.Meni("a-vnes-dokr-stocar"),
            Sub(m)
                ' Unit, document type and number key the document; the lambda retypes them for the
                ' reload.
                Dim Kluc = Sub()
                               Vnesi(m, "txtOrgEd", "1")
                               Vnesi(m, "txtSifraDok", "75")
                               Vnesi(m, "txtBrDok", "2")
                           End Sub
                ' Calves born on the north farm (cost centre 1) in the calves' division 81: type R.
                Kluc()
                ' Header fields follow the key, in screen order.
                VnesiDatum(m, "txtDatumDok", New Date(2026, 12, 10))
                Vnesi(m, "txtTrosMesto", "1")
                Vnesi(m, "txtDivizija", "81")
                Vnesi(m, "txtTip", "R")
                ' One line: ear tag T-1003, 1 head, weight 38, price 260, breed 1; the read-back
                ' shows breed 1's name.
                VnesiRed(m, "lst", 1, {"br-markica", "br-grla", "tezina", "cena", "sif-rasa"}, {"txtBrMarkica", "txtBrGrla", "txtTezina", "txtCena", "txtRasa"}, {"T-1003", "1", "38", "260", "1"})
                ' Saved with the header and the line.
                Klikni(m, "cmdPotv")
                Kluc()
                ' Header fields read after the reload.
                Zaglavje = String.Join("|", {"txtTrosMesto", "txtDivizija", "txtTip"}.Select(Function(k) SqlStandIn.Kontrola(m, k).Text))
                Dim l = CType(SqlStandIn.Kontrola(m, "lst"), WTrgP.NasLstEd)
                ' ime-rasa is not typed; it is filled from the breed code on reload.
                Posle = Enumerable.Range(1, l.BrojNaRedici).Select(Function(r) String.Join("|", {"br-markica", "br-grla", "tezina", "cena", "ime-rasa"}.Select(Function(k) l.Pole(k, r)))).
                    Where(Function(x) x.Trim("|"c) <> "").ToArray()
                ' Reading the lines back marks the document changed (their setters), so closing would
                ' ask whether to drop the changes: Ponisti leaves it first.
                Klikni(m, "cmdPonisti")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("1|81|R", Zaglavje)
        Assert.Equal({"T-1003|1|38|260|Holstajn"}, Posle.Select(Function(x) x.Replace(".0000", "").Replace(".00", "")).ToArray())
        ' Only the procedure's name is checked.
        Assert.Contains("EXEC SP_ZacuvajDokrStocar", Sql.Log())
    End Sub

    ''' <summary>
    ''' Analytics of livestock documents for unit 1, type 75, number 1, read from the report grid.
    ''' </summary>
    <Fact>
    Public Sub AnalitikaNaDokumentiteZaStocarstvo()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgAnalDokStocar)(Poraki, SqlStandIn.Meni("a-anal-dok-stocar"),
            Sub(p)
                Vnesi(p, "txtOrged", "1")
                Vnesi(p, "txtSifDok", "75")
                Vnesi(p, "txtBrDokOd", "1")
                Vnesi(p, "txtBrDokDo", "1")
                CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = True
                Klikni(p, "cmdPrikazi")
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                ' Iznos = weight × 250: 40 × 250 = 10000 and 35 × 250 = 8750; rows without an ear
                ' tag are dropped.
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                    Where(Function(r) Convert.ToString(r("BrMarkica")) <> "").
                    Select(Function(r) String.Join("|", {"Broj_Dok", "ImeTrosM", "ImeDiv", "BrMarkica", "Tezina", "Iznos", "ImeRasa"}.Select(Function(k) Convert.ToString(r(k)).Replace(".0000", "")))).ToArray()
                ' Closed so later tests find only their own report window.
                Izv.Close()
            End Sub)
        Assert.Empty(Poraki)
        ' The two calves of document 75/1 at 250 a kg.
        Assert.Equal({"1|Farma Sever|Telinja|T-1001|40|10000|Holstajn", "1|Farma Sever|Telinja|T-1002|35|8750|Holstajn"}, Redovi)
        Assert.Contains("EXEC sp_Anal_Dok_Stocar @Sifra_Oe='1'", Sql.Log())
    End Sub
    ''' <summary>
    ''' Machine kind 2 with name and short name, saved and reloaded by its code.
    ''' </summary>
    <Fact>
    Public Sub VidNaMasinaSeZacuvuvaIPovtornoOtvora()
        Dim Procitano As String = Nothing
        Sql.VoEkran(Of WTrgP.MaskMasinaVid)(Poraki, SqlStandIn.Meni("a-vid-mas"),
            Sub(m)
                Vnesi(m, "txtSifra_MasVid", "2")
                Vnesi(m, "txtImeMasVid", "Kombajni")
                Vnesi(m, "txtSkrImeMasVid", "KOMB")
                Klikni(m, "cmdPotv")
                Vnesi(m, "txtSifra_MasVid", "2")
                ' Both fields read after the reload, joined by "|".
                Procitano = SqlStandIn.Kontrola(m, "txtImeMasVid").Text & "|" & SqlStandIn.Kontrola(m, "txtSkrImeMasVid").Text
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("Kombajni|KOMB", Procitano)
        Assert.Contains("EXEC sp_ZacuvajMasinaVid @Sifra_MasVid=2, @ImeMasVid='Kombajni', @SkrImeMasVid='KOMB'", Sql.Log())
    End Sub
    ''' <summary>
    ''' Production by month for the year of the picker, by article, with no unit typed.
    ''' </summary>
    <Fact>
    Public Sub ProizvodstvoPoMeseci()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgZVProd)(Poraki, SqlStandIn.Meni("a-zv_proizpomes"),
            Sub(p)
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                ' Only the picker's year is used, sent as text.
                CType(SqlStandIn.Kontrola(p, "txtGodMes"), DateTimePicker).Value = New Date(2025, 11, 1)
                CType(SqlStandIn.Kontrola(p, "optArt"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                ' Vkupno sums the months: 500 + 0 = 500.
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                    Where(Function(r) Convert.ToString(r("Sifra")) <> "").
                    Select(Function(r) String.Join("|", {"Sifra", "M11", "M12", "Vkupno"}.Select(Function(k) Convert.ToString(r(k)).Replace(".0000", "")))).ToArray()
                Izv.Close()
            End Sub)
        Assert.Empty(Poraki)
        ' The production unit's receipt of 20 November 2025: 500 loaves of bread, the only finished product.
        Assert.Equal({"003001|500|0|500"}, Redovi)
        ' @Sifra_OE is NULL since no unit was typed.
        Assert.Contains("EXEC sp_ZV_ProizvodstvoPoMeseci @Godina='2025', @Sifra_OE=NULL", Sql.Log())
    End Sub
    ''' <summary>
    ''' Integrated realisation by article for December with only document type 10.
    ''' </summary>
    <Fact>
    Public Sub IntegriranaRealizacijaPoArtikli()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgMesecIzvReal)(Poraki, SqlStandIn.Meni("a-mes_izv_real"),
            Sub(p)
                VnesiDatum(p, "txtOd", New Date(2026, 12, 1))
                VnesiDatum(p, "txtDo", New Date(2026, 12, 31))
                Dim Tipovi = CType(SqlStandIn.Kontrola(p, "lstTipDokProd"), CheckedListBox)
                ' All types are cleared first, so only type 10 counts, whatever the screen ticked
                ' on opening.
                For i As Integer = 0 To Tipovi.Items.Count - 1
                    Tipovi.SetItemChecked(i, False)
                Next
                Cekiraj(p, "lstTipDokProd", "10")
                CType(SqlStandIn.Kontrola(p, "optArtikal"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                ' IznosEUR = 1200 / 61.5 ≈ 19.51.
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                    Where(Function(r) Convert.ToString(r("Sifra")) = "001002").
                    Select(Function(r) String.Join("|", {"Sifra", "Kolic", "Iznos", "IznosEUR"}.Select(Function(k) Convert.ToString(r(k)).Replace(".0000", "")))).ToArray()
                Izv.Close()
            End Sub)
        Assert.Empty(Poraki)
        ' The December invoice (type 10) sold 20 kg of sugar at 60: 1200, at the proposed 61.5 a euro.
        Assert.Equal({"001002|20|1200|19.51"}, Redovi)
        ' Only the procedure's name is checked.
        Assert.Contains("EXEC sp_MesecIzvReal", Sql.Log())
    End Sub
    ''' <summary>
    ''' Plan against sales by week: the first Prikazi without a plan name is refused, the second
    ''' shows the sugar row of plan MESECEN.
    ''' </summary>
    <Fact>
    Public Sub PlanSporedProdazbataPoNedeli()
        Dim Redovi As String() = Nothing, Poraka As New List(Of String)
        Sql.VoEkran(Of WTrgP.MsgOpst)(Poraki,
            Sub()
                Dim p As Form = WTrgP.MeniAktSite.MeniAkt("a-plan_real_period", "", "", "", Nothing, Nothing)
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "txtGodina"), DateTimePicker).Value = New Date(2026, 12, 1)
                CType(SqlStandIn.Kontrola(p, "txtGodina2"), DateTimePicker).Value = New Date(2026, 12, 1)
                ' txtPOrgEd is the plan's unit, sent as @Sifra_OEPlan; txtOrgEd is sent as @KoiOE.
                Vnesi(p, "txtPOrgEd", "1")
                Vnesi(p, "txtOrgEd", "1")
                ' Without a plan name the report refuses with the program's message.
                Klikni(p, "cmdPrikazi")
                ' Text set without leaving the field, so no Validated runs; Prikazi reads it
                ' directly.
                SqlStandIn.Kontrola(p, "txtImePlan").Text = "MESECEN"
                Klikni(p, "cmdPrikazi")
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                ' Per1 to Per4 are the weekly periods: 20 sold in the first, 0 in the fourth; Proc
                ' = 20 / 40 × 100 = 50.
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                    Where(Function(r) Convert.ToString(r("Sifra_Art")) = "001002").
                    Select(Function(r) String.Join("|", {"Sifra_Art", "PlanKolic", "Per1", "Per4", "RealKolic", "Proc"}.Select(Function(k) Convert.ToString(r(k)).Replace(".0000", "")))).ToArray()
                Izv.Close()
                p.Close()
            End Sub, Sub(m) Poraka.Add(m.Poraka))
        Assert.Empty(Poraki)
        Assert.Equal({WTrgP.ResNasi.ResPorDaj().GetStrRob("VnImePlan")}, Poraka)
        ' The plan's 40 kg of sugar in December against the 20 kg sold on 5 December, in the first week.
        Assert.Equal({"001002|40|20|0|20|50"}, Redovi)
        Assert.Contains("EXEC sp_PlanPoMes @Datum_Od='2026-12-01", Sql.Log())
        ' @Period=7 and @BrPeriodi=4 give the four weekly columns.
        Assert.Contains("@Period=7, @BrPeriodi=4, @KoiOE='1', @Sifra_OEPlan=1", Sql.Log())
    End Sub
    ''' <summary>
    ''' Monthly financial report for the shops' group: refused without a group, then shown with one
    ''' external and one internal type and four employees.
    ''' </summary>
    <Fact>
    Public Sub MesecenFinansiskiIzvestajNaGrupata()
        Dim Redovi As String() = Nothing, Poraka As New List(Of String)
        Sql.VoEkran(Of WTrgP.MsgOpst)(Poraki,
            Sub()
                Dim p As Form = WTrgP.MeniAktSite.MeniAkt("a-zv_perfinizv", "", "", "", Nothing, Nothing)
                CType(SqlStandIn.Kontrola(p, "txtOd"), DateTimePicker).Value = New Date(2026, 12, 1)
                CType(SqlStandIn.Kontrola(p, "txtDo"), DateTimePicker).Value = New Date(2026, 12, 31)
                ' Both lists are cleared, then one type ticked in each.
                For Each Ime In {"lstTipDokEkst", "lstTipDokInt"}
                    Dim l = CType(SqlStandIn.Kontrola(p, Ime), CheckedListBox)
                    For i As Integer = 0 To l.Items.Count - 1
                        l.SetItemChecked(i, False)
                    Next
                Next
                Cekiraj(p, "lstTipDokEkst", "10")
                Cekiraj(p, "lstTipDokInt", "100")
                ' The employee count is set as plain text; PoVraboten divides by it.
                SqlStandIn.Kontrola(p, "txtBrVrab").Text = "4"
                ' Without a group of units the report refuses with the program's message.
                Klikni(p, "cmdPrikazi")
                Vnesi(p, "txtGOrgEd", "PL")
                Klikni(p, "cmdPrikazi")
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                ' PrihEkst = 20 × 60 + 12 × 75 × 0.9 = 1200 + 810 = 2010; NabVred = 20 × 45 + 12 ×
                ' 50 = 1500; PoVraboten = 2010 / 4 = 502.5.
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                    Where(Function(r) Convert.ToString(r("Uloga")) <> "").
                    Select(Function(r) String.Join("|", {"Uloga", "Sif_GrOrg", "PrihEkst", "PrihInt", "NabVred", "PoVraboten"}.Select(Function(k) Convert.ToString(r(k)).Replace(".0000", "")))).ToArray()
                Izv.Close()
                p.Close()
            End Sub, Sub(m) Poraka.Add(m.Poraka))
        Assert.Empty(Poraki)
        ' One message, for the missing group.
        Assert.Equal({WTrgP.ResNasi.ResPorDaj().GetStrRob("VnGOrgEd")}, Poraka)
        ' Unit 1 of the shops PL invoiced (type 10) 20 kg of sugar at 60 and 12 l of juice at 75 less 10%
        ' in December: 2010, costing 20 x 45 + 12 x 50; 2010 over 4 employees.
        Assert.Equal({"ORG|PL|2010|0|1500|502.5"}, Redovi)
        ' Group as text, @KoiOEMenza NULL.
        Assert.Contains("EXEC sp_ZV_FinansiskiIzvestaj @KoiOE='PL', @KoiOEMenza=NULL", Sql.Log())
    End Sub
    ''' <summary>
    ''' General costs of the group PL for December with four employees.
    ''' </summary>
    <Fact>
    Public Sub OpstiTrosociNaGrupata()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgZVProd1)(Poraki, SqlStandIn.Meni("a-zv_opstitros"),
            Sub(p)
                CType(SqlStandIn.Kontrola(p, "txtGodMes"), DateTimePicker).Value = New Date(2026, 12, 1)
                SqlStandIn.Kontrola(p, "txtBrVrab").Text = "4"
                Vnesi(p, "txtGOrgEd", "PL")
                Klikni(p, "cmdPrikazi")
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                ' Kumulativ = November's 250 + December's 300 = 550; PoVraboten = 300 / 4 = 75.
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                    Where(Function(r) Convert.ToString(r("Uloga")) <> "").
                    Select(Function(r) String.Join("|", {"Uloga", "Sif_GrOrg", "Kto_Anal", "Mesec", "Kumulativ", "PoVraboten"}.Select(Function(k) Convert.ToString(r(k)).Replace(".0000", "").Replace(".00", "")))).ToArray()
                Izv.Close()
            End Sub)
        Assert.Empty(Poraki)
        ' Unit 1's electricity: 300 in December, 550 with November's 250; 300 over 4 employees.
        Assert.Equal({"ORG|PL|4100|300|550|75"}, Redovi)
        ' Employee count, month and year go to the procedure as numbers.
        Assert.Contains("EXEC sp_ZV_OpstiTrosoci @KoiOE='PL', @BrVrab=4, @Mesec=12, @Godina=2026", Sql.Log())
    End Sub
    ''' <summary>
    ''' Planned against realised for December with type 10 only, the sugar row read.
    ''' </summary>
    <Fact>
    Public Sub SporedbaPlaniranoOstvareno()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgMesecIzvReal)(Poraki, SqlStandIn.Meni("a-spor_plan_ost"),
            Sub(p)
                VnesiDatum(p, "txtOd", New Date(2026, 12, 1))
                VnesiDatum(p, "txtDo", New Date(2026, 12, 31))
                ' All types cleared, then 10 ticked, as in the integrated realisation test.
                Dim Tipovi = CType(SqlStandIn.Kontrola(p, "lstTipDokProd"), CheckedListBox)
                For i As Integer = 0 To Tipovi.Items.Count - 1
                    Tipovi.SetItemChecked(i, False)
                Next
                Cekiraj(p, "lstTipDokProd", "10")
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                ' Proc = 20 / 50 × 100 = 40; OstVrednost = 20 × 60 = 1200; OstVrednostEUR = 1200 /
                ' 61.5 ≈ 19.51.
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                    Where(Function(r) Convert.ToString(r("Sifra")) = "001002").
                    Select(Function(r) String.Join("|", {"Sifra", "PlanKolic", "PlanVrednost", "OstKolic", "OstVrednost", "Proc", "OstVrednostEUR"}.Select(Function(k) Convert.ToString(r(k)).Replace(".0000", "")))).ToArray()
                Izv.Close()
            End Sub)
        Assert.Empty(Poraki)
        ' General plan 1's 50 kg of sugar for 3000 in December against the invoice's 20 kg at 60.
        Assert.Equal({"001002|50|3000|20|1200|40|19.51"}, Redovi)
        ' Only the tail of the call is checked: no group, Dev 'N', rate 61.5 and type '10'.
        Assert.Contains("@Sif_GrPat=NULL, @Dev='N', @Kurs_EUR=61.5, @TipDokProd='10'", Sql.Log())
    End Sub
    ''' <summary>
    ''' Worker code 3 with name and phone, saved and reloaded by code.
    ''' </summary>
    <Fact>
    Public Sub RabotnikSeZacuvuvaIPovtornoOtvora()
        Dim Procitano As String = Nothing
        Sql.VoEkran(Of WTrgP.MaskRabotnik)(Poraki, SqlStandIn.Meni("a-rabotnik"),
            Sub(m)
                Vnesi(m, "txtSifra", "3")
                Vnesi(m, "txtIme", "Ivan Ivanov")
                Vnesi(m, "txtTelefon", "070111222")
                Klikni(m, "cmdPotv")
                Vnesi(m, "txtSifra", "3")
                ' Name and phone read after the reload, joined by "|".
                Procitano = SqlStandIn.Kontrola(m, "txtIme").Text & "|" & SqlStandIn.Kontrola(m, "txtTelefon").Text
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("Ivan Ivanov|070111222", Procitano)
        Assert.Contains("EXEC sp_ZacuvajRabotnik @Sifra_Rab='3', @ImeRab='Ivan Ivanov', @Telefon='070111222'", Sql.Log())
    End Sub
    ''' <summary>
    ''' Division 83 with its name, saved and reloaded by code.
    ''' </summary>
    <Fact>
    Public Sub DivizijaSeZacuvuvaIPovtornoOtvora()
        Dim Procitano As String = Nothing
        Sql.VoEkran(Of WTrgP.MaskDivizii)(Poraki, SqlStandIn.Meni("a-divizii"),
            Sub(m)
                Vnesi(m, "txtSifra", "83")
                Vnesi(m, "txtIme", "Kravi")
                Klikni(m, "cmdPotv")
                Vnesi(m, "txtSifra", "83")
                Procitano = SqlStandIn.Kontrola(m, "txtIme").Text
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("Kravi", Procitano)
        ' @Sif_Prik is NULL since no further field was typed.
        Assert.Contains("EXEC SP_ZacuvajDivizii @Sifra_Div=83, @ImeDiv='Kravi', @Sif_Prik=NULL", Sql.Log())
    End Sub
    <Fact>
    Public Sub GrupaNaDivizijaIzbranaOdListataSeZacuvuva()
        ' With the group's code and name on the screen (Konfig Div_Prik_GrDiv D) and the group
        ' picked from the list of groups (zemjod D): division 85 saved in group G87 by its code,
        ' then moved to group 85 (made on a-maskgrdiviz) picked from the list; going back over the
        ' code box keeps group 85.
        Dim Procitano As String = Nothing
        ' First creates group 000085 on its own screen, so the division screen can pick it from
        ' the list.
        Sql.VoEkran(Of WTrgP.MaskGrDiviz)(Poraki, SqlStandIn.Meni("a-maskgrdiviz"),
            Sub(m)
                ' Typed in the six-digit form that the later read-back expects.
                Vnesi(m, "txtSifra", "000085")
                Vnesi(m, "txtIme", "Ovcarstvo")
                Klikni(m, "cmdPotv")
            End Sub)
        ' Switches a Konfig setting directly in the database before the division screen opens;
        ' Finally sets it back.
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false")
            v.Open()
            ' The UPDATE has no WHERE, so every Konfig row gets 'D'.
            Using k As New SqlClient.SqlCommand("UPDATE Konfig SET Div_Prik_GrDiv = 'D'", v) : k.ExecuteNonQuery() : End Using
        End Using
        ' Try/Finally resets Konfig even when the screen run throws.
        Try
            Sql.VoEkran(Of WTrgP.MaskDivizii)(Poraki,
                Sub()
                    ' Set before the menu action runs, so the screen opens with the groups list.
                    WTrgP.TekParam.Zemjod = "D"
                    SqlStandIn.Meni("a-divizii")()
                End Sub,
                Sub(m)
                    Vnesi(m, "txtSifra", "85")
                    Vnesi(m, "txtIme", "Ovci 85")
                    ' First save puts division 85 into group G87, given by its code.
                    Vnesi(m, "txtGrDiv", "G87")
                    Klikni(m, "cmdPotv")
                    Vnesi(m, "txtSifra", "85")
                    ' After division 85 is reloaded, group 85 is picked through txtGrDivizii.
                    Vnesi(m, "txtGrDivizii", "85")
                    ' Focus and move on pass over the code box without typing, which must not put
                    ' G87 back: both fields are expected to read 000085.
                    Dim Kod As Control = SqlStandIn.Kontrola(m, "txtGrDiv")
                    Kod.Focus()
                    m.SelectNextControl(Kod, True, True, True, True)
                    ' Second save, sent as the update call checked below.
                    Klikni(m, "cmdPotv")
                    Vnesi(m, "txtSifra", "85")
                    Procitano = SqlStandIn.Kontrola(m, "txtGrDiv").Text & "|" & SqlStandIn.Kontrola(m, "txtGrDivizii").Text
                End Sub)
        Finally
            Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false")
                v.Open()
                ' Sets the flag back to NULL on every Konfig row.
                Using k As New SqlClient.SqlCommand("UPDATE Konfig SET Div_Prik_GrDiv = NULL", v) : k.ExecuteNonQuery() : End Using
            End Using
        End Try
        Assert.Empty(Poraki)
        Assert.Equal("000085|000085", Procitano)
        ' The change goes through SP_IzmeniDivizii with Gr_Div '000085'.
        Assert.Contains("EXEC SP_IzmeniDivizii @Sifra_Div=85, @ImeDiv='Ovci 85', @Sif_Prik=NULL, @ImeStr=NULL, @Gr_Div='000085'", Sql.Log())
    End Sub

    ''' <summary>
    ''' Division group SVI: saved, reloaded, renamed, saved again and reloaded.
    ''' </summary>
    <Fact>
    Public Sub GrupaNaDiviziiSeMenuvaIPovtornoOtvora()
        Dim Prv As String = Nothing, Vtor As String = Nothing
        Sql.VoEkran(Of WTrgP.MaskGrDiviz)(Poraki, SqlStandIn.Meni("a-maskgrdiviz"),
            Sub(m)
                Vnesi(m, "txtSifra", "SVI")
                Vnesi(m, "txtIme", "Svinjarstvo")
                Klikni(m, "cmdPotv")
                Vnesi(m, "txtSifra", "SVI")
                ' The first name, read after the reload.
                Prv = SqlStandIn.Kontrola(m, "txtIme").Text
                ' A change of the name is kept.
                Vnesi(m, "txtIme", "Svinjarstvo i ovci")
                ' Saved under the same code, so the update procedure runs.
                Klikni(m, "cmdPotv")
                Vnesi(m, "txtSifra", "SVI")
                Vtor = SqlStandIn.Kontrola(m, "txtIme").Text
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("Svinjarstvo", Prv)
        Assert.Equal("Svinjarstvo i ovci", Vtor)
        ' The rename is sent with the update call.
        Assert.Contains("EXEC SP_IzmeniGrDiviz @Gr_Div='SVI', @ImeGrDiv='Svinjarstvo i ovci'", Sql.Log())
    End Sub
    ''' <summary>
    ''' Operation group ORA, saved and reloaded by its code.
    ''' </summary>
    <Fact>
    Public Sub GrupaNaOperaciiSeZacuvuvaIPovtornoOtvora()
        Dim Procitano As String = Nothing
        Sql.VoEkran(Of WTrgP.MaskOperacGr)(Poraki, SqlStandIn.Meni("a-operac-gr"),
            Sub(m)
                Vnesi(m, "txtSifra", "ORA")
                Vnesi(m, "txtIme", "Oranje")
                Klikni(m, "cmdPotv")
                Vnesi(m, "txtSifra", "ORA")
                Procitano = SqlStandIn.Kontrola(m, "txtIme").Text
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("Oranje", Procitano)
        Assert.Contains("EXEC SP_ZacuvajOperacGr @Sif_OperGr='ORA', @ImeOperGr='Oranje'", Sql.Log())
    End Sub
    ''' <summary>
    ''' Operation OR1 in group 1, saved and reloaded by its code.
    ''' </summary>
    <Fact>
    Public Sub OperacijaSeZacuvuvaIPovtornoOtvora()
        Dim Procitano As String = Nothing
        Sql.VoEkran(Of WTrgP.MaskOperac)(Poraki, SqlStandIn.Meni("a-operac"),
            Sub(m)
                Vnesi(m, "txtSifra", "OR1")
                Vnesi(m, "txtIme", "Dlabocko oranje")
                ' Typed as 1; read back and sent as 000001.
                Vnesi(m, "txtSifOperGr", "1")
                Klikni(m, "cmdPotv")
                Vnesi(m, "txtSifra", "OR1")
                Procitano = SqlStandIn.Kontrola(m, "txtIme").Text & "|" & SqlStandIn.Kontrola(m, "txtSifOperGr").Text
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("Dlabocko oranje|000001", Procitano)
        Assert.Contains("EXEC SP_ZacuvajOperac @Sif_Oper='OR1', @ImeOper='Dlabocko oranje', @Sif_OperGr='000001'", Sql.Log())
    End Sub
    ''' <summary>
    ''' Sub-operation 2 of operation 1: both codes key it.
    ''' </summary>
    <Fact>
    Public Sub PodoperacijaSeZacuvuvaIPovtornoOtvora()
        Dim Procitano As String = Nothing
        Sql.VoEkran(Of WTrgP.MaskPodOperac)(Poraki, SqlStandIn.Meni("a-podoperac"),
            Sub(m)
                Vnesi(m, "txtOperac", "1")
                Vnesi(m, "txtPodOperac", "2")
                Vnesi(m, "txtIme", "Vtoro oranje")
                Klikni(m, "cmdPotv")
                Vnesi(m, "txtOperac", "1")
                Vnesi(m, "txtPodOperac", "2")
                Procitano = SqlStandIn.Kontrola(m, "txtIme").Text
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("Vtoro oranje", Procitano)
        ' Both codes go as numbers.
        Assert.Contains("EXEC sp_ZacuvajPodOperac @Sif_Oper=1, @Sif_PodOper=2, @ImePodOper='Vtoro oranje'", Sql.Log())
    End Sub
    ''' <summary>
    ''' Production process 1 with its name, saved and reloaded by code.
    ''' </summary>
    <Fact>
    Public Sub ProizvodenProcesSeZacuvuvaIPovtornoOtvora()
        Dim Procitano As String = Nothing
        Sql.VoEkran(Of WTrgP.MaskProizProces)(Poraki, SqlStandIn.Meni("a-proizproces"),
            Sub(m)
                Vnesi(m, "txtSifra_PProces", "1")
                Vnesi(m, "txtIme_PProces", "Molzenje")
                Klikni(m, "cmdPotv")
                Vnesi(m, "txtSifra_PProces", "1")
                Procitano = SqlStandIn.Kontrola(m, "txtIme_PProces").Text
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("Molzenje", Procitano)
        Assert.Contains("EXEC sp_ZacuvajProizProces @Sifra_PProces=1, @Ime_PProces='Molzenje'", Sql.Log())
    End Sub
    <Fact>
    Public Sub DnevenPlanNaProizvodstvoSeZacuvuvaIPovtornoOtvora()
        ' a-planproizdn: unit 93's plan for 1-7.5.2027, bread 930001 in shift 1 (120) and shift 2 (80)
        ' on the first day, is saved with F8, typed again (dates and unit) to show both rows, then
        ' deleted.
        Dim Posle As String() = Nothing, PoBrisenje As Integer = -1
        ' VoEkran waits for MsgKraj boxes here; its callback presses KopceDA on each, which
        ' confirms the delete.
        Sql.VoEkran(Of WTrgP.MsgKraj)(Poraki,
            Sub()
                ' Meni returns the menu action, invoked by the trailing (); the plan screen is
                ' then found among the open forms.
                SqlStandIn.Meni("a-planproizdn")()
                ' Single throws unless exactly one such screen is open.
                Dim m As Form = Application.OpenForms.OfType(Of WTrgP.MaskPlanProizDn)().Single()
                Dim Kluc = Sub()
                               ' Pairs of date field and day of month; each DatumTextBox gets
                               ' focus, a Value and a move on, like VnesiDatum but for this
                               ' control type.
                               For Each d In {({"txtDatum_Od", "1"}), ({"txtDatum_Do", "7"})}
                                   Dim Datum = CType(SqlStandIn.Kontrola(m, d(0)), WTrgP.DatumTextBox)
                                   Datum.Focus()
                                   Datum.Value = New Date(2027, 5, CInt(d(1)))
                                   m.SelectNextControl(Datum, True, True, True, True)
                               Next
                               ' The unit last, after both dates.
                               Vnesi(m, "txtSifOE", "93")
                           End Sub
                Kluc()
                Dim l = CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd)
                ' Each entry: row number, shift, quantity; the article is the same for both.
                For Each r In {({"1", "1", "120"}), ({"2", "2", "80"})}
                    Dim Red As Integer = CInt(r(0))
                    l.OdiNaRedicaKolona(Red, "Sifra_Smena")
                    SqlStandIn.Kontrola(m, "txtSifra_Smena").Text = r(1)
                    l.OdiNaRedicaKolona(Red, "Sifra_Art")
                    SqlStandIn.Kontrola(m, "txtSifra_Art").Text = "930001"
                    l.OdiNaRedicaKolona(Red, "Kolicina")
                    SqlStandIn.Kontrola(m, "txtKolicina").Text = r(2)
                    ' Moving to the next row's first column stores the row just typed.
                    l.OdiNaRedicaKolona(Red + 1, "Sifra_Smena")
                Next
                ' Saved with both rows.
                Klikni(m, "cmdPotv")
                Kluc()
                ' Rows with an empty shift are dropped; each value is trimmed.
                Posle = Enumerable.Range(1, l.BrojNaRedici).Where(Function(r) l.Pole("Sifra_Smena", r).Trim() <> "").
                    Select(Function(r) String.Join("|", {"Sifra_Smena", "Ime_Smena", "Sifra_Art", "ImeArt", "Kolicina"}.Select(Function(k) l.Pole(k, r).Trim()))).ToArray()
                ' Delete, confirmed by the MsgKraj callback; retyping the key then finds no rows,
                ' counted into PoBrisenje.
                Klikni(m, "cmdBrisi")
                Kluc()
                PoBrisenje = Enumerable.Range(1, l.BrojNaRedici).Count(Function(r) l.Pole("Sifra_Smena", r).Trim() <> "")
                m.Close()
            End Sub, Sub(p) Klikni(p, "KopceDA"))
        Assert.Empty(Poraki)
        ' Quantities keep four decimals here since only Trim is applied.
        Assert.Equal({"1|Prva smena|930001|Leb 93|120.0000", "2|Vtora smena|930001|Leb 93|80.0000"}, Posle)
        ' Starts at -1, so 0 shows the count ran and found nothing.
        Assert.Equal(0, PoBrisenje)
        ' Both calls carry unit 93 and the first day of the range.
        Assert.Contains("EXEC sp_ZacuvajPlanProizDn @Sifra_Oe=93, @Datum_Pl='2027-05-01", Sql.Log())
        Assert.Contains("EXEC sp_BrisiPlanProizDn @Sifra_Oe=93, @Datum_Od='2027-05-01", Sql.Log())
    End Sub

    <Fact>
    Public Sub GrlataZaPrenosIMarkiciteSePredlagaat()
        Dim Predlog As String() = Nothing, Markici As String() = Nothing
        ' a-vnes-dokr-stocar, unit 1, a move of animals (type 921, kind K) on 5 December 2026 from
        ' the north farm, division 81: "predlozi prenos" fills the lines with the calves the farm
        ' has (T-1001, T-1002 at 250); F12 on a line's ear tag lists the unit's tags in the division.
        Sql.VoEkran(Of WTrgP.frmSelektBrMarkica)(Poraki,
            Sub()
                ' Opened directly because VoEkran waits for frmSelektBrMarkica, the tag picker
                ' that F12 opens.
                Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-vnes-dokr-stocar", "", "", "", Nothing, Nothing)
                Vnesi(m, "txtOrgEd", "1")
                Vnesi(m, "txtSifraDok", "921")
                Vnesi(m, "txtBrDok", "1")
                ' The header before the proposal: unit, type, number, date, cost centre, division
                ' and kind K.
                VnesiDatum(m, "txtDatumDok", New Date(2026, 12, 5))
                Vnesi(m, "txtTrosMesto", "1")
                Vnesi(m, "txtDivizija", "81")
                Vnesi(m, "txtTip", "K")
                ' Fills the lines with the animals the cost centre holds in the division.
                Klikni(m, "cmdPredloziPrenos")
                Dim l = CType(SqlStandIn.Kontrola(m, "lst"), WTrgP.NasLstEd)
                ' Ear tag, head count and price of each proposed line.
                Predlog = Enumerable.Range(1, l.BrojNaRedici).Select(Function(r) String.Join("|", {"br-markica", "br-grla", "cena"}.Select(Function(k) l.Pole(k, r).Replace(".0000", "").Replace(".00", "")))).
                    Where(Function(x) x.Trim("|"c) <> "").ToArray()
                ' Cursor on the last row's ear-tag column, where F12 is pressed.
                l.OdiNaRedicaKolona(l.BrojNaRedici, "br-markica")
                Dim Markica As Control = SqlStandIn.Kontrola(m, "txtBrMarkica")
                Markica.Focus()
                ' OnKeyUp is protected, so it is called by reflection with an F12 KeyEventArgs;
                ' this raises KeyUp on the tag box as a key release would.
                GetType(Control).GetMethod("OnKeyUp", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Markica, New Object() {New KeyEventArgs(Keys.F12)})
                ' Ponisti leaves the proposed lines unsaved before the form is disposed.
                Klikni(m, "cmdPonisti")
                m.Dispose()
            End Sub,
            Sub(f)
                ' The picker's list, read by BrMarkica, ImeDiv and Broj.
                Dim Lista = CType(SqlStandIn.Kontrola(f, "lsvMatic"), WTrgP.NasLstEd)
                Markici = Enumerable.Range(1, Lista.BrojNaRedici).Select(Function(r) String.Join("|", {"BrMarkica", "ImeDiv", "Broj"}.Select(Function(k) Lista.Pole(k, r).Trim()))).
                    Where(Function(x) x.Trim("|"c) <> "").ToArray()
            End Sub)
        ' Both calves of the farm, one head each at 250.
        Assert.Equal({"T-1001|1|250", "T-1002|1|250"}, Predlog)
        Assert.Contains("T-1001|Telinja|1", Markici)
        ' The proposal or the picker sends unit 1 and division 81.
        Assert.Contains("EXEC sp_PredloziBrMarkici @Sifra_OE=1, @Sifra_Div=81", Sql.Log())
    End Sub
End Class
