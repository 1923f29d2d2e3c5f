' Drives WTrgP's production, purchase and yield screens through their menu codes against the
' SqlStandIn fixture, the way a user would: it types into fields and moves on so that validation
' runs, fills grid rows cell by cell, clicks save, then reopens the record and compares what the
' grids show with what was typed. Shared helpers type a field (Vnesi), fill a grid row (VnesiRed),
' click save (Zacuvaj), read grid rows (Redovi) or a report grid (Tabela), query the database
' directly (Vrednost) and change a Konfig column through its own screen (Konfig). Each test then
' checks three things: the message texts gathered in Poraki, the values read back, and the
' procedure calls found in Sql.Log(). Tests that change Konfig or TipDok set them back in a
' Finally block, because every class in the WTrgP collection shares the fixture and its database.
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Production from its menu entries against the SQL Server stand-in (seed/90-proizvodstvo.sql):
''' the bill of material of a finished article (a-sostav) typed, saved and reopened; work orders,
''' requisitions, receipts, downtime and its reports, machines, lines, operations, reasons and norms.
''' </summary>
<Collection("WTrgP")>
Public Class ProizvodstvoTests
    ''' <summary>
    ''' The fixture is shared by the classes of the WTrgP collection, and xUnit does not run tests
    ''' of one collection in parallel. That keeps one test's Konfig and TipDok changes from reaching
    ''' another test that runs at the same time. Its Log() is the text that the EXEC assertions
    ''' match against.
    ''' </summary>
    Private ReadOnly Sql As SqlStandIn
    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so each test starts with an empty
    ''' list. Assert.Empty, Assert.Single or a count therefore sees only the messages that test
    ''' caused.
    ''' </summary>
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
        ' Runs on the UI thread through VoUi and moves the mouse pointer to the screen's top-left
        ' corner before every test, so the pointer stands in the same place whichever test ran
        ' before.
        Sql.VoUi(Sub() Cursor.Position = Drawing.Point.Empty)
    End Sub

    ''' <summary>Types Tekst into a field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        Pole.Focus()
        ' The text is set while the field holds the focus, so the move away on the next line
        ' raises its Leave and validation events in the same order a user's Tab would.
        Pole.Text = Tekst
        ' The arguments are forward, tab stops only, nested containers and wrap around. Wrapping
        ' lets the last field of a form hand the focus back to the first; without it the focus
        ' would stay put and no validation would run.
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    ''' <summary>The rows of an item grid as "col1|col2|..." of the given columns.</summary>
    Private Shared Function Redovi(ByVal Ekran As Form, ByVal Mreza As String, ByVal ParamArray Koloni As String()) As String()
        ' Pole(k, r) reads a cell by column name and 1-based row, so rows are walked from 1 to
        ' Items.Count.
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, Mreza), WTrgP.NasLstEd)
        ' Once the pipes are trimmed away, a row whose cells are all empty becomes an empty string
        ' and is dropped. A grid holding only blank rows therefore gives an empty array, which is
        ' what the new recipe r2 and the deleted record are expected to give.
        Return Enumerable.Range(1, Lista.Items.Count).Select(Function(r) String.Join("|", Koloni.Select(Function(k) Lista.Pole(k, r).Trim()))).
            Where(Function(s) s.Trim("|"c) <> "").ToArray()
    End Function

    ''' <summary>Types one grid row cell by cell as a user does, then moves back to the first row.</summary>
    Private Shared Sub VnesiRed(ByVal Ekran As Form, ByVal Mreza As String, ByVal Red As Integer, ByVal Koloni As String(), ByVal Polinja As String(), ByVal Vrednosti As String())
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, Mreza), WTrgP.NasLstEd)
        For i As Integer = 0 To Koloni.Length - 1
            ' Each cell is reached with OdiNaRedicaKolona before its editor field Polinja(i) is
            ' written. The three arrays are read by the same index, so the i-th column, field and
            ' value must belong together, and Polinja and Vrednosti must be at least as long as
            ' Koloni.
            Lista.OdiNaRedicaKolona(Red, Koloni(i))
            SqlStandIn.Kontrola(Ekran, Polinja(i)).Text = Vrednosti(i)
        Next
        ' The final move to row 1's first column leaves the last cell typed, so its editor's text
        ' reaches the grid and the row's checks run. One such check is the repeated-article
        ' warning that RabotenNalogSeOtvoraZacuvuvaIPovtornoOtvora counts.
        Lista.OdiNaRedicaKolona(1, Koloni(0))
    End Sub

    ''' <summary>Clicks the screen's save button as a user does: the button takes the focus first.</summary>
    Private Shared Sub Zacuvaj(ByVal Ekran As Form)
        Dim Kopce As Button = CType(SqlStandIn.Kontrola(Ekran, "cmdPotv"), Button)
        ' Taking the focus first makes the field or grid editor being typed in lose it, so its
        ' handlers store the last value before the click saves. DoEvents lets the messages from
        ' that focus change be handled before PerformClick runs.
        Kopce.Focus()
        Application.DoEvents()
        Kopce.PerformClick()
    End Sub

    ''' <summary>
    ''' Opens a requisition or receipt screen from its menu code and runs Akcija in it. The program's
    ''' question on reopening a stored document (MsgKraj, go on changing it?) is answered "Vo red";
    ''' other messages go to Poraki.
    ''' </summary>
    Private Sub VoDokument(ByVal Kod As String, ByVal Akcija As Action(Of WTrgP.MaskDokRabNal))
        ' MsgKraj is the window type handed to VoEkran, together with a handler that presses
        ' KopceDA. The question about going on changing a stored document is therefore answered
        ' for every document opened inside Akcija.
        Sql.VoEkran(Of WTrgP.MsgKraj)(Poraki,
            Sub()
                ' MeniAkt returns the form it opened, and the form is cast to MaskDokRabNal. The
                ' cast fails if the menu code opens a different screen.
                Dim m As WTrgP.MaskDokRabNal = CType(WTrgP.MeniAktSite.MeniAkt(Kod, "", "", "", Nothing, Nothing), WTrgP.MaskDokRabNal)
                Akcija(m)
                ' The screen is closed inside the same session, so a question raised while closing
                ' reaches the same KopceDA handler.
                m.Close()
            End Sub, Sub(k) CType(SqlStandIn.Kontrola(k, "KopceDA"), Button).PerformClick())
    End Sub

    ''' <summary>The rows of the report grid that a report button opened ("col1|col2|..." where Kluc is not empty); the window is closed.</summary>
    Private Shared Function Tabela(ByVal Kluc As String, ByVal ParamArray Koloni As String()) As String()
        ' Single() requires exactly one report window to be open. Each call closes the window it
        ' read, so the next report a test opens is again the only one.
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
        Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
        ' The rows come through the grid's CurrencyManager for its DataSource and DataMember, as
        ' DataRowViews. Rows whose Kluc column is DBNull are skipped. Each kept row is joined as
        ' "a|b|c" with Convert.ToString, so numbers keep the text of their stored type, for
        ' example 3.8 or 96.77.
        Dim Rez = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of System.Data.DataRowView)().
            Where(Function(r) Not IsDBNull(r(Kluc))).Select(Function(r) String.Join("|", Koloni.Select(Function(k) Convert.ToString(r(k))))).ToArray()
        Izv.Close()
        Return Rez
    End Function

    <Fact>
    Public Sub SostavSeDopolnuvaZacuvuvaIPovtornoOtvora()
        ' Poraka gathers each MsgKopce's two texts. MsgKopce is the window type handed to VoEkran,
        ' so those messages go to that handler, and Poraki is expected to stay empty.
        Dim Pred As String() = Nothing, Posle As String() = Nothing, Poraka As New List(Of String)
        Dim Polinja As String() = {"txtSifSur", "txtKolicina", "txtCena"}
        Sql.VoEkran(Of WTrgP.MsgKopce)(Poraki,
            Sub()
                Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-sostav", "", "", "", Nothing, Nothing)
                ' The bread's stored bill: flour and sugar.
                Vnesi(m, "txtSifArt", "003001")
                ' The bill is read before anything changes. It gives 0.4 of flour and 0.02 of
                ' sugar per loaf, the figures the materials report of work order 1/1 multiplies by
                ' its 100 loaves.
                Pred = Redovi(m, "lstSostav", "sur", "imesur", "kol")
                ' The bread as its own material: the program's message, nothing saved.
                VnesiRed(m, "lstSostav", 3, {"sur", "kol", "cena"}, Polinja, {"003001", "1", "20"})
                ' This save is refused with "Ne moze art ist sur". The next VnesiRed types over
                ' the same row 3, so the refused material does not reach the bill that is saved.
                Zacuvaj(m)
                VnesiRed(m, "lstSostav", 3, {"sur", "kol", "cena"}, Polinja, {"002001", "0.05", "50"})
                Zacuvaj(m)
                ' Typing the article code again reloads the bill from the database. Posle
                ' therefore shows what was stored, not what is still on the screen.
                Vnesi(m, "txtSifArt", "003001")
                Posle = Redovi(m, "lstSostav", "sur", "imesur", "kol", "cena")
                m.Close()
            End Sub, Sub(p) Poraka.Add(p.Poraka & " " & p.Poraka2))
        Assert.Empty(Poraki)
        Assert.Equal({"001001|Brasno T-400 1kg|0.4000", "001002|Secer kristal 1kg|0.0200"}, Pred)
        Assert.Equal({"Ne moze art ist sur "}, Poraka)
        ' The names come from the article lookup, not from anything typed, and the quantity and
        ' price come back with four decimals: 0.05 reads 0.0500.
        Assert.Equal({"001001|Brasno T-400 1kg|0.4000|38.5000", "001002|Secer kristal 1kg|0.0200|45.0000", "002001|Sok portokal 1l|0.0500|50.0000"}, Posle)
        ' No call ever named the bread as its own material, so the refused save sent nothing.
        Assert.DoesNotContain("@Sifra_sur='003001'", Sql.Log())
        Assert.Contains("EXEC SP_ZacuvajSostav @Sifra_art='003001', @Sifra_sur='002001', @Ima_Kolic=0.05, @Cena=50", Sql.Log())
    End Sub
    <Fact>
    Public Sub RabotenNalogSeOtvoraZacuvuvaIPovtornoOtvora()
        Dim Broj As String = "", Posle As String() = Nothing, Opis As String = ""
        Dim Polinja As String() = {"txtSifArt", "txtKolic", "txtCena"}
        Sql.VoEkran(Of WTrgP.MaskRabN)(Poraki, SqlStandIn.Meni("a-otv-rabnal"),
            Sub(m)
                ' Unit 1; entering the number field proposes the next one (order 1/1 is seeded).
                Vnesi(m, "txtSifOETros", "1")
                Dim Pole As Control = SqlStandIn.Kontrola(m, "txtBrRabNal")
                ' Broj is read while the field holds the proposed number. The move that follows
                ' accepts it as the new order's number, and the same text is typed again later to
                ' reopen this order.
                Broj = Pole.Text
                m.SelectNextControl(Pole, True, True, True, True)
                ' Unit 1 also receives the products.
                Vnesi(m, "txtSifOEProiz", "1")
                Vnesi(m, "txtOpis", "Leb za praznici")
                VnesiRed(m, "lstStavki", 1, {"sifart", "kolic", "cena"}, Polinja, {"003001", "50", "20"})
                ' The same bread again in row 2: the program's warning, the row stays.
                VnesiRed(m, "lstStavki", 2, {"sifart", "kolic", "cena"}, Polinja, {"003001", "10", "20"})
                ' The save goes ahead despite the warnings: both rows are stored, 50 and 10 of the
                ' same bread, as Posle shows after the reload.
                Zacuvaj(m)
                ' The unit and order number are typed again so that the order is read back from
                ' the database.
                Vnesi(m, "txtSifOETros", "1")
                Vnesi(m, "txtBrRabNal", Broj)
                Opis = SqlStandIn.Kontrola(m, "txtOpis").Text
                Posle = Redovi(m, "lstStavki", "sifart", "imeart", "kolic")
            End Sub)
        Assert.Equal("2", Broj)
        ' The warning comes for each of the two rows as it is left.
        Assert.Equal(2, Poraki.Count)
        Assert.All(Poraki, Sub(p) Assert.Contains("Artiklot go ima na poveke stavki: 003001", p))
        Assert.Equal("Leb za praznici", Opis)
        Assert.Equal({"003001|Leb bel 0.5kg|50.0000", "003001|Leb bel 0.5kg|10.0000"}, Posle)
        ' OUTPUT marks @Broj_RabN as a parameter the procedure can write back. The value sent is
        ' the proposed 2.
        Assert.Contains("EXEC SP_ZacuvajRabNal @Sifra_oeRab=1, @Broj_RabN=2 OUTPUT", Sql.Log())
    End Sub
    <Fact>
    Public Sub TrebovanjeZaRabotenNalogSeZacuvuvaIPovtornoOtvora()
        Dim Broj As String = "", Nalog As String = "", Posle As String() = Nothing
        VoDokument("a-treb-proiz",
            Sub(m)
                ' Unit 1, requisition type 50, the number it proposes.
                Vnesi(m, "txtSifOETros", "1")
                Vnesi(m, "txtSifDok", "50")
                Dim Pole As Control = SqlStandIn.Kontrola(m, "txtBrDok")
                ' Focusing the empty number field makes the screen propose the next requisition
                ' number, which is read as Broj before the field is left.
                Pole.Focus()
                Broj = Pole.Text
                m.SelectNextControl(Pole, True, True, True, True)
                ' Order 9 is not open: the program's message, nothing saved; then order 1/1.
                Pole = SqlStandIn.Kontrola(m, "txtBrRabNal")
                ' The order number is set before the field takes the focus, so the move off it
                ' validates "9" as the order. Pole stays the same control when "1" is retried
                ' below.
                Pole.Text = "9"
                Pole.Focus()
                m.SelectNextControl(Pole, True, True, True, True)
                VnesiRed(m, "lstStavki2", 1, {"sifart", "kolic", "cena"}, {"txtSifArt2", "txtKolic2", "txtCena2"}, {"001001", "40", "38.5"})
                ' Refused with "Ne e otvoren rabotniot nalog", the only message asserted. The
                ' typed row stays on the screen and is saved by the second click, once order 1 is
                ' accepted.
                Zacuvaj(m)
                ' Corrects the order to 1. The move off the field validates it before the second
                ' save.
                Pole.Focus()
                Pole.Text = "1"
                m.SelectNextControl(Pole, True, True, True, True)
                Zacuvaj(m)
                Vnesi(m, "txtSifOETros", "1")
                Vnesi(m, "txtSifDok", "50")
                Vnesi(m, "txtBrDok", Broj)
                Nalog = SqlStandIn.Kontrola(m, "txtBrRabNal").Text
                Posle = Redovi(m, "lstStavki2", "sifart", "imeart", "kolic")
            End Sub)
        Assert.Equal("1", Broj)
        Assert.Contains("Ne e otvoren rabotniot nalog", Assert.Single(Poraki))
        Assert.Equal("1", Nalog)
        ' This grid gives the quantity as "40" with no decimals, unlike the work-order grid's
        ' four, and the assertion depends on that format.
        Assert.Equal({"001001|Brasno T-400 1kg|40"}, Posle)
        Assert.Contains("EXEC sp_ZacuvajDokRabNal @DokrID=", Sql.Log())
        ' @RabNalID=1 ties the saved requisition to order 1/1, not to the refused 9.
        Assert.Contains("@RabNalID=1, @Sifra_Oe='1', @Datum_Dok=", Sql.Log())
    End Sub
    <Fact>
    Public Sub PriemOdProizvodstvoSeZacuvuvaIPovtornoOtvora()
        Dim Broj As String = "", Nalog As String = "", Posle As String() = Nothing
        VoDokument("a-priem-proiz",
            Sub(m)
                ' Type 50 is a requisition, not a receipt: the program's message; then type 60.
                Vnesi(m, "txtSifOETros", "1")
                Vnesi(m, "txtSifDok", "50")
                ' After the refusal of type 50, the unit and then type 60 are typed again. Only
                ' one message is expected, so this second pass raises none.
                Vnesi(m, "txtSifOETros", "1")
                Vnesi(m, "txtSifDok", "60")
                Dim Pole As Control = SqlStandIn.Kontrola(m, "txtBrDok")
                Pole.Focus()
                Broj = Pole.Text
                m.SelectNextControl(Pole, True, True, True, True)
                ' Order 1 of the receiving unit 1, the bread it made.
                Pole = SqlStandIn.Kontrola(m, "txtBrRabNal")
                Pole.Text = "1"
                Pole.Focus()
                m.SelectNextControl(Pole, True, True, True, True)
                ' A receipt row is typed with article and quantity only, 100 loaves. No price is
                ' typed.
                VnesiRed(m, "lstStavki2", 1, {"sifart", "kolic"}, {"txtSifArt2", "txtKolic2"}, {"003001", "100"})
                Zacuvaj(m)
                Vnesi(m, "txtSifOETros", "1")
                Vnesi(m, "txtSifDok", "60")
                Vnesi(m, "txtBrDok", Broj)
                Nalog = SqlStandIn.Kontrola(m, "txtBrRabNal").Text
                Posle = Redovi(m, "lstStavki2", "sifart", "imeart", "kolic")
            End Sub)
        Assert.Contains("Nesoodveten tip na dokument", Assert.Single(Poraki))
        Assert.Equal("1", Nalog)
        Assert.Equal({"003001|Leb bel 0.5kg|100"}, Posle)
        ' The receipt's items go to the order with @Tip_RabStav='P'. The P shows again in the
        ' Tip_RabStav column of PotrosenoIProizvedenoPoRabotniNalozi's report.
        Assert.Contains("@Tip_RabStav='P'", Sql.Log())
    End Sub
    <Fact>
    Public Sub ZastojSeDopolnuvaZacuvuvaIPovtornoOtvora()
        Dim Pred As String() = Nothing, Posle As String() = Nothing
        Dim Koloni As String() = {"Sifra_Mas", "Sifra_Op", "Sifra_PZ", "Sifra_Linija", "Casovi"}
        Sql.VoEkran(Of WTrgP.MaskZastoi)(Poraki, SqlStandIn.Meni("a-zastoi"),
            Sub(m)
                ' Unit 1 on 10.12.2026, shift 1, worker 1, work order 1: the stored power cut.
                Dim Kluc = Sub(Nalog As String)
                               ' Kluc types the record's key in the screen's field order. It runs
                               ' twice: once to load the stored downtime, and once after the save
                               ' to reload it from the database.
                               Vnesi(m, "txtOrgEd", "1")
                               Dim Datum = CType(SqlStandIn.Kontrola(m, "txtDatum"), WTrgP.DatumTextBox)
                               ' The date box takes the focus, its Value is set, and the focus
                               ' moves on, so its validation takes the date as it would a typed
                               ' one.
                               Datum.Focus()
                               Datum.Value = New Date(2026, 12, 10)
                               m.SelectNextControl(Datum, True, True, True, True)
                               Vnesi(m, "txtSmena", "1")
                               Vnesi(m, "txtRab", "1")
                               Vnesi(m, "txtBrRabNal", Nalog)
                           End Sub
                Kluc("1")
                Pred = Redovi(m, "lst", Koloni)
                ' Row 2 follows the single stored row. The five editor fields match the five
                ' columns of Koloni by position.
                VnesiRed(m, "lst", 2, Koloni, {"txtMas", "txtOp", "txtPZ", "txtLinija", "txtCasovi"}, {"M2", "MES", "DEFEKT", "1", "0.5"})
                Zacuvaj(m)
                Kluc("1")
                ' The reloaded grid is read with name columns instead of some of the codes, so the
                ' assertion also checks that each code found its name.
                Posle = Redovi(m, "lst", "Sifra_Mas", "ImeMas", "ImePZ", "Casovi")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"M1|PEC|STRUJA|1|1.5000"}, Pred)
        Assert.Equal({"M1|Pecka 1|Nema struja|1.5000", "M2|Mesalka|Defekt na masina|0.5000"}, Posle)
        ' The key goes into the call as entered: the date at midnight with milliseconds, shift 1,
        ' worker 1 and order 1. Only the call for the new machine M2 is matched.
        Assert.Contains("EXEC sp_ZacuvajZastoi @Sifra_OE=1, @Datum_Vreme='2026-12-10 00:00:00.000', @Sifra_Smena=1, @Sifra_Rab=1, @Br_RabNal=1, @Sifra_Mas='M2'", Sql.Log())
    End Sub
    <Fact>
    Public Sub IzvestajZaZastoiGiPokazuvaZastoiteVoPeriodot()
        Dim Redovi As String() = Nothing, Pricini As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgPregIzvZastoi)(Poraki, SqlStandIn.Meni("a-izvzastoi"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "1")
                CType(SqlStandIn.Kontrola(p, "txtOd"), WTrgP.DatumTextBox).Value = New Date(2026, 12, 1)
                CType(SqlStandIn.Kontrola(p, "txtDo"), WTrgP.DatumTextBox).Value = New Date(2026, 12, 31)
                ' btnPreview chooses the printed report shown in a CrystalReportViewer, which
                ' Citaj reads page by page.
                CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Pregled = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
                ' Citaj shows page Strana and reads the single DataGridView the viewer holds at
                ' that moment. It joins the named cells of each row, so each page has to be shown
                ' before it is read.
                Dim Citaj = Function(Strana As Integer, Koloni As String()) As String()
                                Pregled.ShowNthPage(Strana)
                                Return Pregled.Controls.OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().
                                    Select(Function(r) String.Join("|", Koloni.Select(Function(k) Convert.ToString(r.Cells(k).Value)))).ToArray()
                            End Function
                Redovi = Citaj(1, {"Datum", "ImeRab", "ImeMas", "ImePZ", "Casovi"})
                ' Page 2 lists the reasons with their hours. The stored 1.5 hours appear there as
                ' 1.5, while page 1 shows 1.5000.
                Pricini = Citaj(2, {"ImePZ", "Casovi"})
                Izv.Close()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Contains("2026-12-10|Petar Petrovski|Pecka 1|Nema struja|1.5000", Redovi)
        Assert.Contains("Nema struja|1.5", Pricini)
        ' Both ends of the period go to the procedure at midnight, so the period is given by two
        ' dates with no time of day.
        Assert.Contains("EXEC sp_IzvestajZastoi @Sifra_OE=1, @Datum_Od='2026-12-01 00:00:00.000', @Datum_Do='2026-12-31 00:00:00.000'", Sql.Log())
    End Sub
    <Fact>
    Public Sub AnalizaNaZastoiPoMasinaIPricinaVoTabela()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgPregAnalizaZastoi)(Poraki, SqlStandIn.Meni("a-analiza-zastoi"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "1")
                CType(SqlStandIn.Kontrola(p, "txtOd"), WTrgP.DatumTextBox).Value = New Date(2026, 12, 1)
                CType(SqlStandIn.Kontrola(p, "txtDo"), WTrgP.DatumTextBox).Value = New Date(2026, 12, 31)
                ' No output choice is set. The report opens as the IzvPreglOpst grid that is read
                ' next.
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                ' Rows with a null Sifra_Mas are skipped, and each kept row gives machine, reason
                ' name and hours.
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of System.Data.DataRowView)().
                    Where(Function(r) Not IsDBNull(r("Sifra_Mas"))).Select(Function(r) String.Join("|", {"Sifra_Mas", "ImePZ", "Casovi"}.Select(Function(k) Convert.ToString(r(k))))).ToArray()
                Izv.Close()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Contains("M1|Nema struja|1.5", Redovi)
        Assert.Contains("EXEC sp_IzvestajAnalizaZastoi @Sifra_OE=1", Sql.Log())
    End Sub
    <Fact>
    Public Sub MasinaSeZacuvuvaIPovtornoOtvora()
        Dim Ime As String = "", Linija As String = ""
        Sql.VoEkran(Of WTrgP.MaskMasini)(Poraki, SqlStandIn.Meni("a-sifr-mas"),
            Sub(m)
                ' A new machine M3 without its name: the program's message, nothing saved.
                Vnesi(m, "txtSifra", "M3")
                Vnesi(m, "txtLinija", "1")
                ' Refused because the name is missing ("NevnesenoPoleIme"), the single message
                ' asserted. The code and line stay typed, so only the name is added before the
                ' second save.
                Zacuvaj(m)
                Vnesi(m, "txtImeMas", "Pecka 2")
                Zacuvaj(m)
                ' Typing M3 again reloads the stored machine, so Ime and Linija come from the
                ' database.
                Vnesi(m, "txtSifra", "M3")
                Ime = SqlStandIn.Kontrola(m, "txtImeMas").Text
                Linija = SqlStandIn.Kontrola(m, "txtLinija").Text
            End Sub)
        Assert.Contains("NevnesenoPoleIme amb", Assert.Single(Poraki))
        Assert.Equal("Pecka 2", Ime)
        Assert.Equal("1", Linija)
        ' The log is split into lines, and exactly one line must hold the call. That shows the
        ' refused save sent nothing and the second save sent the call once.
        Assert.Single(Sql.Log().Split({vbLf}, StringSplitOptions.None).Where(Function(l) l.Contains("EXEC sp_ZacuvajMasini @Sifra_Mas='M3', @ImeMas='Pecka 2'")))
    End Sub
    <Fact>
    Public Sub PotrebniSuroviniZaRabotenNalogPoSostavot()
        Dim Redovi As String() = Nothing, PredBroj As Integer = 0
        Sql.VoEkran(Of WTrgP.PodgRabNalog)(Poraki, SqlStandIn.Meni("a-pec_rabnal"),
            Sub(p)
                ' The materials order 1/1 (100 loaves) needs by the bread's bill of material.
                Vnesi(p, "txtOrgEd", "1")
                CType(SqlStandIn.Kontrola(p, "optPotrebniSur"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                ' Without the order's number: the program's message, no report.
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                ' Report windows are counted right after the refused click. A count of 0 proves no
                ' report opened, which the Single() below relies on.
                PredBroj = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Count()
                Vnesi(p, "txtBrNalog", "1")
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Pregled = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
                ' The report lists what order 1/1 needs: 100 loaves times the bill's 0.4 flour and
                ' 0.02 sugar a loaf gives the 40 and 2 asserted.
                Redovi = Pregled.Controls.OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().
                    Select(Function(r) String.Join("|", {"Sifra_Art", "ImeArt", "Kolic"}.Select(Function(k) Convert.ToString(r.Cells(k).Value)))).ToArray()
                Izv.Close()
            End Sub)
        ' The single message is the refusal for the missing order number.
        Assert.Single(Poraki)
        Assert.Equal(0, PredBroj)
        Assert.Contains("001001|Brasno T-400 1kg|40", Redovi)
        Assert.Contains("001002|Secer kristal 1kg|2", Redovi)
        Assert.Contains("EXEC Sp_RabNal_SuroviniPoSostav @Sifra_OERab=1, @Broj_RabN=1", Sql.Log())
    End Sub
    <Fact>
    Public Sub NormiNaMasinaSeDopolnuvaatIPovtornoOtvoraat()
        Dim Pred As String() = Nothing, Posle As String() = Nothing
        Sql.VoEkran(Of WTrgP.MaskDefNormi)(Poraki, SqlStandIn.Meni("a-vnes-def-normi"),
            Sub(m)
                ' Oven M1 baking (PEC): the stored norm of 120 loaves; the flour's norm added.
                Vnesi(m, "txtSifMasina", "M1")
                Vnesi(m, "txtSifOperacija", "PEC")
                Pred = Redovi(m, "lstDefNormi", "sifArt", "imeArt", "brivalin")
                ' Only the article and its brivalin value are typed into row 2. The name comes
                ' from the lookup, as Posle shows.
                VnesiRed(m, "lstDefNormi", 2, {"sifArt", "brivalin"}, {"txtSifArt", "txtBrivalin"}, {"001001", "300"})
                Zacuvaj(m)
                Vnesi(m, "txtSifMasina", "M1")
                Vnesi(m, "txtSifOperacija", "PEC")
                Posle = Redovi(m, "lstDefNormi", "sifArt", "imeArt", "brivalin")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"003001|Leb bel 0.5kg|120"}, Pred)
        ' The stored norm keeps its place as row 1, and the new one follows.
        Assert.Equal({"003001|Leb bel 0.5kg|120", "001001|Brasno T-400 1kg|300"}, Posle)
        Assert.Contains("EXEC sp_ZacuvajDefNormi @Sifra_Mas='M1', @Sifra_Op='PEC', @Sifra_Art='001001', @Brivalin=300", Sql.Log())
    End Sub
    <Fact>
    Public Sub LinijaOperacijaIPricinaSeZacuvuvaatIPovtornoOtvoraat()
        Dim Iminja As New List(Of String)
        ' Each code table from its menu entry: a new code with its name saved (the save button, as F8), then reopened.
        For Each Ekran In {({"a-sifr-linii", "2", "txtSifra", "txtImeLinija", "Linija za kolaci"}),
                           ({"a-opermas", "SEC", "txtSifra_Op", "txtImeoP", "Secenje"}),
                           ({"a-pricini-zastoj", "MATER", "txtSifra", "txtImePZ", "Nema materijal"})}
            ' Each entry holds, in order, the menu code, the new code, the code field, the name
            ' field and the name. E(1) is typed into E(2), and E(4) into E(3).
            Dim E As String() = Ekran
            ' Each of the three screens is handed to the lambda as MaskOpst, so one body serves
            ' them all.
            Sql.VoEkran(Of WTrgP.MaskOpst)(Poraki, SqlStandIn.Meni(E(0)),
                Sub(m)
                    Vnesi(m, E(2), E(1))
                    Vnesi(m, E(3), E(4))
                    Zacuvaj(m)
                    ' Typing the code again reloads the record, so the name field then shows what
                    ' was stored.
                    Vnesi(m, E(2), E(1))
                    Iminja.Add(SqlStandIn.Kontrola(m, E(3)).Text)
                End Sub)
        Next
        Assert.Empty(Poraki)
        Assert.Equal({"Linija za kolaci", "Secenje", "Nema materijal"}, Iminja)
        Assert.Contains("EXEC sp_ZacuvajLinii @Sifra_Linija='2', @ImeLinija='Linija za kolaci'", Sql.Log())
        Assert.Contains("EXEC SP_ZacuvajOperaciiNaMasini @Sifra_Op='SEC', @ImeOp='Secenje'", Sql.Log())
        Assert.Contains("EXEC sp_ZacuvajPricinaZaZastoj @Sifra_PZ='MATER', @ImePZ='Nema materijal'", Sql.Log())
    End Sub
    <Fact>
    Public Sub OtkupNaMlekoSeZacuvuvaIPovtornoOtvora()
        Dim Pred As String() = Nothing, Posle As String() = Nothing
        Sql.VoEkran(Of WTrgP.ObrOtkupMleko)(Poraki, SqlStandIn.Meni("a-otkupmleko"),
            Sub(m)
                ' Unit 1, article 001001 on 11.12.2026: no receipt yet. The suppliers who have delivered
                ' on type 88 are listed (the supplier column is read-only); 000002's 120 is typed in his row.
                Dim Prikazi = Function() As String()
                                  Vnesi(m, "txtOrgEd", "1")
                                  Vnesi(m, "txtSifraArt", "001001")
                                  CType(SqlStandIn.Kontrola(m, "txtDatum"), WTrgP.DatumTextBox).Value = New Date(2026, 12, 11)
                                  Dim Kopce As Button = CType(SqlStandIn.Kontrola(m, "cmdPrik"), Button)
                                  Kopce.Focus()
                                  Application.DoEvents()
                                  Kopce.PerformClick()
                                  Return Redovi(m, "lstStavki", "sifkup", "imekup", "kol", "brdok")
                              End Function
                ' Prikazi sets unit, article and date, clicks cmdPrik with the focus moved first,
                ' and returns the grid as supplier|name|quantity|document. It is called before and
                ' after the processing so the two lists can be compared.
                Pred = Prikazi()
                ' IndexOf is 0-based and grid rows are 1-based, hence the +1. Only the quantity is
                ' typed, in supplier 000002's row, which has no quantity or document yet.
                VnesiRed(m, "lstStavki", Array.IndexOf(Pred, "000002|Dobavuvac||") + 1, {"kol"}, {"txtKolicina"}, {"120"})
                Dim Obrabotka As Button = CType(SqlStandIn.Kontrola(m, "cmdObrabotka"), Button)
                Obrabotka.Focus()
                Application.DoEvents()
                ' cmdObrabotka turns the typed quantities into documents. Its report, "Vneseni se
                ' 1 dok.", is the single message.
                Obrabotka.PerformClick()
                Posle = Prikazi()
            End Sub)
        ' The suppliers who delivered on type 88 (other parts of the seed add their own).
        Assert.Contains("000002|Dobavuvac||", Pred)
        Assert.Contains("000980|Kooperant Petrov||", Pred)
        Assert.Contains("Vneseni se 1 dok.", Assert.Single(Poraki))
        Assert.Contains("000002|Dobavuvac|120.0000|1", Posle)
        ' The row count is the same before and after: processing filled the existing row
        ' (120.0000, document 1) instead of adding a new one.
        Assert.Equal(Pred.Length, Posle.Length)
        ' The document is written as type 88 of unit 1 with number 1 as OUTPUT, the 1 that then
        ' shows in the brdok column.
        Assert.Contains("EXEC SP_ZacuvajDokr @Sifra_oe=1, @Sifra_dok=88, @Broj_Dok=1 OUTPUT", Sql.Log())
    End Sub
    <Fact>
    Public Sub MerenjeZaArtiklSeZacuvuvaIPovtornoOtvora()
        Dim Vrednosti As New List(Of String)
        Sql.VoEkran(Of WTrgP.MaskMerenjaZaArt)(Poraki, SqlStandIn.Meni("a-merenjazaart"),
            Sub(m)
                ' Supplier 000002, a day and article 001001: the fat and protein boxes show what is stored.
                Dim Otvori = Sub(Den As Integer)
                                 ' Otvori types supplier, date and article in the screen's order
                                 ' and records the two boxes as "fat|protein". Vrednosti therefore
                                 ' holds one entry per call, in call order.
                                 Vnesi(m, "txtSifra_Kup", "000002")
                                 Dim Datum = CType(SqlStandIn.Kontrola(m, "txtDatum"), WTrgP.DatumTextBox)
                                 Datum.Focus()
                                 Datum.Value = New Date(2026, 12, Den)
                                 m.SelectNextControl(Datum, True, True, True, True)
                                 Vnesi(m, "txtSifra_Art", "001001")
                                 Vrednosti.Add(SqlStandIn.Kontrola(m, "txtVrednost").Text & "|" & SqlStandIn.Kontrola(m, "txtProteini").Text)
                             End Sub
                ' 10.12 is seeded; 11.12 is new: fat 4.1, protein 3.3 typed and saved; both days opened again.
                Otvori(10)
                Otvori(11)
                ' The values go into day 11's boxes, which showed 0|0 for the empty record, and
                ' are stored by Zacuvaj.
                Vnesi(m, "txtVrednost", "4.1")
                Vnesi(m, "txtProteini", "3.3")
                Zacuvaj(m)
                Otvori(10)
                Otvori(11)
            End Sub)
        Assert.Empty(Poraki)
        ' The third entry equals the first, so saving day 11 left day 10's record as it was.
        Assert.Equal({"3.6000|3.1000", "0|0", "3.6000|3.1000", "4.1000|3.3000"}, Vrednosti)
        Assert.Contains("EXEC SP_ZacuvajMerenjaZaArt @Sifra_Kup='000002', @Datum='2026-12-11 00:00:00.000', @Sifra_Art='001001', @Vrednost=4.1, @Proteini=3.3", Sql.Log())
    End Sub
    <Fact>
    Public Sub RecepturaSeZacuvuvaIPovtornoOtvora()
        Dim R1 As String() = Nothing, Pred As String() = Nothing, Posle As String() = Nothing
        Sql.VoEkran(Of WTrgP.MaskSostavKontr)(Poraki, SqlStandIn.Meni("a-recepturi"),
            Sub(m)
                Dim Otvori = Function(Recept As String) As String()
                                 Vnesi(m, "txtSifArt", "003001")
                                 Vnesi(m, "txtKontrSer", Recept)
                                 Return Redovi(m, "lstSostav", "sur", "imesur", "kol", "nosecki")
                             End Function
                ' The bread's stored recipe R1; a new recipe r2 (kept upper case) of flour and sugar.
                R1 = Otvori("R1")
                Pred = Otvori("r2")
                ' txtZa_Kolku is typed as 50 and read back after the reopen as 50.0000.
                Vnesi(m, "txtZa_Kolku", "50")
                VnesiRed(m, "lstSostav", 1, {"sur", "kol", "nosecki"}, {"txtSifSur", "txtKolicina", "txtVodeckiArtikl"}, {"001001", "32", "D"})
                VnesiRed(m, "lstSostav", 2, {"sur", "kol"}, {"txtSifSur", "txtKolicina"}, {"001002", "1.5"})
                Zacuvaj(m)
                ' Typed as "r2" but reopened as "R2", and the log also shows 'R2', so the code is
                ' stored in upper case.
                Posle = Otvori("R2")
                ' The batch field's text is appended to the rows, so one array checks both.
                Posle = Posle.Concat({SqlStandIn.Kontrola(m, "txtZa_Kolku").Text}).ToArray()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"001001|Brasno T-400 1kg|60.000000|D", "001002|Secer kristal 1kg|2.000000|N"}, R1)
        Assert.Empty(Pred)
        Assert.Equal({"001001|Brasno T-400 1kg|32.000000|D", "001002|Secer kristal 1kg|1.500000|", "50.0000"}, Posle)
        Assert.Contains("EXEC SP_ZacuvajSostavKontr @Sifra_Art='003001', @KontrSer='R2'", Sql.Log())
    End Sub
    <Fact>
    Public Sub PlanSoPotrebniSuroviniPoReceptSeZacuvuvaIPovtornoOtvora()
        Dim Gotovi As String() = Nothing, Surovini As String() = Nothing, PosleG As String() = Nothing, PosleS As String() = Nothing
        ' Typing the article asks for its recipe (frmOpstSel): the first one listed, R1, is taken. The
        ' installation keeps control numbers (Konfig rokkontr K), which carry the recipe code.
        Sql.VoEkran(Of WTrgP.frmOpstSel)(Poraki,
            Sub()
                ' TekParam.RokKontr is set in memory to "K" before the screen opens, so the screen
                ' starts with control numbers kept.
                WTrgP.TekParam.RokKontr = "K"
                Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-plan-pro-tre", "", "", "", Nothing, Nothing)
                ' Kluc types the plan's key: group GRADSK, order 1 and plan 7. It is run again
                ' after the save to reload the plan.
                Dim Kluc = Sub()
                               Vnesi(m, "txtSifGrOrg", "GRADSK")
                               Vnesi(m, "txtSifNar", "1")
                               Vnesi(m, "txtBrPlan", "7")
                           End Sub
                Kluc()
                ' 250 loaves by recipe R1 (60 flour and 2 sugar a batch of 100): the button fills the materials.
                VnesiRed(m, "lstStavki", 1, {"sifart", "kolic"}, {"txtSifArt", "txtKolic"}, {"003001", "250"})
                ' Typing article 003001 raises frmOpstSel, which the handler below answers with
                ' recipe R1. Moving to row 2 leaves row 1, so its article and quantity are
                ' committed before cmdPoRecept reads them.
                CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd).OdiNaRedicaKolona(2, "sifart")
                ' cmdPoRecept fills lstStavki2 from the recipe. 250 loaves by R1's 60 flour and 2
                ' sugar per 100 give 250 × 60 / 100 = 150 flour and 250 × 2 / 100 = 5 sugar as
                ' potrebno, with the per-batch 60 and 2 as koefic.
                CType(SqlStandIn.Kontrola(m, "cmdPoRecept"), Button).PerformClick()
                Gotovi = Redovi(m, "lstStavki", "sifart", "kontrser", "kolic")
                Surovini = Redovi(m, "lstStavki2", "sifart", "imeart", "potrebno", "koefic")
                ' Only the flour's quantity, 150, is typed. The sugar's kolic is never typed,
                ' which is why it reopens as 0.0000 while its koefic 2 is kept.
                VnesiRed(m, "lstStavki2", 1, {"kolic"}, {"txtKolic2"}, {"150"})
                Zacuvaj(m)
                Kluc()
                PosleG = Redovi(m, "lstStavki", "sifart", "kontrser", "kolic")
                PosleS = Redovi(m, "lstStavki2", "sifart", "koefic", "kolic")
                m.Close()
            End Sub,
            Sub(d)
                Dim Lista = SqlStandIn.Kontrola(d, "lsvMatic")
                ' JaviPrifateno is not public, so it is called through reflection to accept the
                ' list's current row, the first recipe listed.
                Lista.GetType().GetMethod("JaviPrifateno", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Lista, Nothing)
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"003001|R1|250"}, Gotovi)
        Assert.Equal({"001001|Brasno T-400 1kg|150|60", "001002|Secer kristal 1kg|5|2"}, Surovini)
        Assert.Equal({"003001|R1|250.0000"}, PosleG)
        ' The reopened plan shows the koefic stored with six decimals and the quantities with
        ' four.
        Assert.Equal({"001001|60.000000|150.0000", "001002|2.000000|0.0000"}, PosleS)
        Assert.Contains("EXEC sp_ZacuvajPlanProSta @Sif_GrOrg='GRADSK', @Sifra_nar=1, @Broj_Plan='7', @Sifra_art='003001', @KontrSer='R1'", Sql.Log())
    End Sub
    <Fact>
    Public Sub IsplatnaListaGoPokazuvaOtkupotNaDobavuvacot()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgIspListi)(Poraki, SqlStandIn.Meni("a-isplatni_listi"),
            Sub(p)
                ' 13.11 to 30.11.2025 (days above 12: the program parses the boxes' text, which then reads
                ' one way only), by article (the default): supplier 000002's collective note 301/2/1.
                CType(SqlStandIn.Kontrola(p, "txtDatum"), WTrgP.DatumTextBox).Value = New Date(2025, 11, 13)
                CType(SqlStandIn.Kontrola(p, "txtDatumDo"), WTrgP.DatumTextBox).Value = New Date(2025, 11, 30)
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                ' The rows are keyed on Sifra_Kup. 100 at 30 gives 3000, the 150 added is 5 % of
                ' it, and 3000 + 150 = 3150 to pay.
                Redovi = Tabela("Sifra_Kup", "Sifra_Kup", "ImeKup", "Sifra_Art", "Kolic", "Mast", "Cena", "Iznos", "Nadomestok", "ZaIsplata")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"000002|Dobavuvac|004001|100|3.8|30|3000|150|3150"}, Redovi)
        ' Only the dates were typed. Unit 301 and document type 2 in the call come from the screen
        ' itself.
        Assert.Contains("EXEC sp_IsplListaOtkup_PoArt @Sifra_Oe=301, @Sifra_Dok=2, @Datum_OD='2025-11-13 00:00:00.000', @Datum_Do='2025-11-30 00:00:00.000'", Sql.Log())
    End Sub
    <Fact>
    Public Sub RandmanPoReceptZaPogonot()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgRandGR)(Poraki, SqlStandIn.Meni("a-rand_GR"),
            Sub(p)
                CType(SqlStandIn.Kontrola(p, "txtOd"), WTrgP.DatumTextBox).Value = New Date(2025, 11, 13)
                CType(SqlStandIn.Kontrola(p, "txtDo"), WTrgP.DatumTextBox).Value = New Date(2025, 11, 30)
                ' btnEkran chooses the IzvPreglOpst grid that Tabela reads.
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                ' PL is no production plant: the program's message, no report; then the plant GRADSK.
                Vnesi(p, "txtGOrgEd", "PL")
                ' Refused because PL is no production plant. The single message and the missing
                ' @KoiOEPogon='PL' call show that no report was built.
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Vnesi(p, "txtGOrgEd", "GRADSK")
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                ' Keyed on Sifra_Sur, one row per material. 500 loaves by R1 need 500 × 60 / 100 =
                ' 300 flour and 500 × 2 / 100 = 10 sugar. Udel is each material's share of the 62
                ' per batch: 60 / 62 = 96.77 and 2 / 62 = 3.23.
                Redovi = Tabela("Sifra_Sur", "Sifra_Art", "KontrSer", "Kolic", "Sifra_Sur", "Udel", "Potrebno")
            End Sub)
        Assert.Single(Poraki)
        Assert.DoesNotContain("@KoiOEPogon='PL'", Sql.Log())
        ' Unit 90's receipt of 500 loaves by recipe R1 (60 flour and 2 sugar for 100).
        Assert.Equal({"003001|R1|500|001001|96.77|300", "003001|R1|500|001002|3.23|10"}, Redovi)
        Assert.Contains("EXEC sp_RandemanPoSostavKontr @KoiOEPogon='GRADSK'", Sql.Log())
    End Sub
    <Fact>
    Public Sub VlezZaRandmanSeZacuvuvaIPovtornoOtvora()
        Dim Priemi As String() = Nothing, Pred As String() = Nothing, Posle As String() = Nothing, Primeno As String = ""
        Sql.VoEkran(Of WTrgP.ObrVlezPoRandeman)(Poraki, SqlStandIn.Meni("a-vlezporand"),
            Sub(m)
                ' Plant DISTM (the default), supplier 000002: its receipts of live animals in unit 503, the first marked.
                Vnesi(m, "txtSifKup", "000002")
                CType(SqlStandIn.Kontrola(m, "txtDatOdSur"), WTrgP.DatumTextBox).Value = New Date(2025, 11, 13)
                CType(SqlStandIn.Kontrola(m, "txtDatDoSur"), WTrgP.DatumTextBox).Value = New Date(2025, 11, 30)
                ' cmdPrikVlez lists the supplier's receipts in the period, and Priemi records them
                ' as unit|type|number.
                CType(SqlStandIn.Kontrola(m, "cmdPrikVlez"), Button).PerformClick()
                Priemi = Redovi(m, "lstSur", "sifoe", "sifdok", "brdok")
                ' The mark "+" is typed through txtOK into row 1, the only receipt listed.
                VnesiRed(m, "lstSur", 1, {"ok"}, {"txtOK"}, {"+"})
                ' The meat delivered on 20.11.2025; its yield 78 % gives the live weight; saved, shown again.
                Dim Prikazi = Function() As String()
                                  CType(SqlStandIn.Kontrola(m, "txtDatum"), WTrgP.DatumTextBox).Value = New Date(2025, 11, 20)
                                  Dim Kopce As Button = CType(SqlStandIn.Kontrola(m, "cmdPrik"), Button)
                                  Kopce.Focus()
                                  Application.DoEvents()
                                  Kopce.PerformClick()
                                  Return Redovi(m, "MojList", "sifart", "ispbr", "isptez", "procrand", "tezziva")
                              End Function
                ' Prikazi sets the delivery date, clicks cmdPrik with the focus moved first, and
                ' returns article, pieces, weight, yield and live weight. It runs before and after
                ' the processing.
                Pred = Prikazi()
                ' Read once the meat is shown and the receipt is marked: the two boxes give
                ' "10.00|1000.00".
                Primeno = SqlStandIn.Kontrola(m, "txtPrimBr").Text & "|" & SqlStandIn.Kontrola(m, "txtPrimTez").Text
                VnesiRed(m, "MojList", 1, {"procrand"}, {"txtProcRand"}, {"78"})
                Dim Obrabotka As Button = CType(SqlStandIn.Kontrola(m, "cmdObrabotka"), Button)
                Obrabotka.Focus()
                Application.DoEvents()
                ' Processing stores the yield. Its "VNESEN E % RANDEMAN" is the single message.
                Obrabotka.PerformClick()
                Posle = Prikazi()
            End Sub)
        Assert.Equal({"503|16|1"}, Priemi)
        Assert.Equal({"005002|20|780|0|0"}, Pred)
        Assert.Equal("10.00|1000.00", Primeno)
        Assert.Contains("VNESEN E % RANDEMAN", Assert.Single(Poraki))
        ' 780 at a yield of 78 % gives 780 / 0.78 = 1000 as live weight, which the reload shows.
        Assert.Equal({"005002|20|780|78|1000"}, Posle)
        ' @Proc_Rand is sent as 7800, the 78 typed times 100, keyed by article, the default plant
        ' DISTM and the delivery date.
        Assert.Contains("EXEC sp_IzmeniStavrProcRand @Sifra_Art='005002', @Sif_GrOrg='DISTM', @Datum='2025-11-20 00:00:00.000', @Proc_Rand=7800", Sql.Log())
    End Sub
    <Fact>
    Public Sub RandmanotSeZacuvuvaVoVnesenataGrupaNaEdinici()
        Dim Pred As String() = Nothing, Posle As String() = Nothing
        Sql.VoEkran(Of WTrgP.ObrVlezPoRandeman)(Poraki, SqlStandIn.Meni("a-vlezporand"),
            Sub(m)
                ' Plant KLAN2 (not the default DISTM): unit 504 delivered 600 kg of half carcasses on
                ' 21.11.2025; supplier 000002's receipt marked, the yield 75 % typed, saved, shown again.
                Vnesi(m, "txtSifGOe", "KLAN2")
                Vnesi(m, "txtSifKup", "000002")
                CType(SqlStandIn.Kontrola(m, "txtDatOdSur"), WTrgP.DatumTextBox).Value = New Date(2025, 11, 13)
                CType(SqlStandIn.Kontrola(m, "txtDatDoSur"), WTrgP.DatumTextBox).Value = New Date(2025, 11, 30)
                CType(SqlStandIn.Kontrola(m, "cmdPrikVlez"), Button).PerformClick()
                VnesiRed(m, "lstSur", 1, {"ok"}, {"txtOK"}, {"+"})
                Dim Prikazi = Function() As String()
                                  CType(SqlStandIn.Kontrola(m, "txtDatum"), WTrgP.DatumTextBox).Value = New Date(2025, 11, 21)
                                  Dim Kopce As Button = CType(SqlStandIn.Kontrola(m, "cmdPrik"), Button)
                                  Kopce.Focus()
                                  Application.DoEvents()
                                  Kopce.PerformClick()
                                  Return Redovi(m, "MojList", "sifart", "isptez", "procrand", "tezziva")
                              End Function
                Pred = Prikazi()
                VnesiRed(m, "MojList", 1, {"procrand"}, {"txtProcRand"}, {"75"})
                Dim Obrabotka As Button = CType(SqlStandIn.Kontrola(m, "cmdObrabotka"), Button)
                Obrabotka.Focus()
                Application.DoEvents()
                Obrabotka.PerformClick()
                Posle = Prikazi()
            End Sub)
        Assert.Contains("VNESEN E % RANDEMAN", Assert.Single(Poraki))
        Assert.Equal({"005002|600|0|0"}, Pred)
        ' 600 at 75 % gives 600 / 0.75 = 800 as live weight. The reload under KLAN2 shows it, so
        ' the yield went to the group that was typed.
        Assert.Equal({"005002|600|75|800"}, Posle)
    End Sub
    <Fact>
    Public Sub RandmanNaMesoPoArtikl()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgMeso)(Poraki, SqlStandIn.Meni("a-rand-meso"),
            Sub(p)
                ' Plant DISTM, 13.11 to 30.11.2025, in the grid: the meat delivered with its yield and live weight.
                Vnesi(p, "txtGOrgEd", "DISTM")
                CType(SqlStandIn.Kontrola(p, "txtOd"), WTrgP.DatumTextBox).Value = New Date(2025, 11, 13)
                CType(SqlStandIn.Kontrola(p, "txtDo"), WTrgP.DatumTextBox).Value = New Date(2025, 11, 30)
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                ' Keyed on Sifra_Art; the columns give pieces, weight, yield and live weight.
                Redovi = Tabela("Sifra_Art", "Sifra_Art", "Alt_Kolic", "Kolic", "ProcRand", "ZivaMera")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Single(Redovi)
        ' Only the article, 20 and 780 are fixed. VlezZaRandmanSeZacuvuvaIPovtornoOtvora writes
        ' the yield and live weight for this meat, so those two values depend on whether that test
        ' ran first.
        Assert.StartsWith("005002|20|780|", Redovi(0))
        Assert.Contains("EXEC sp_Randeman_Meso @Koi_OE='DISTM', @Datum_Od='2025-11-13 00:00:00.000'", Sql.Log())
    End Sub
    <Fact>
    Public Sub PotrosenoIProizvedenoPoRabotniNalozi()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgPvoPoRabNal)(Poraki, SqlStandIn.Meni("a-potr_sur"),
            Sub(p)
                ' Without Konfig's proiz_org_* and proiz_tipd_* the fields come up as "0", which no lookup
                ' takes: the units and types are typed, the second product type cleared; 13.11 to 30.11.2025, both
                ' sides (S).
                Vnesi(p, "txtOrgEd", "90")
                Vnesi(p, "txtOrgEdPvo", "90")
                Vnesi(p, "txtTipDokTros", "50")
                Vnesi(p, "txtTipDok", "60")
                ' Vnesi with an empty text clears the field and moves on, so its validation runs
                ' on the empty value.
                Vnesi(p, "txtTDPvo2", "")
                CType(SqlStandIn.Kontrola(p, "txtOd"), WTrgP.DatumTextBox).Value = New Date(2025, 11, 13)
                CType(SqlStandIn.Kontrola(p, "txtDo"), WTrgP.DatumTextBox).Value = New Date(2025, 11, 30)
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Dim Kopce As Button = CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button)
                Kopce.Focus()
                Application.DoEvents()
                Kopce.PerformClick()
                ' Keyed on Sifra_Art. Broj_RabN, Tip_RabStav and the document's type and number
                ' tie each row to its order.
                Redovi = Tabela("Sifra_Art", "Broj_RabN", "Tip_RabStav", "Sifra_dok", "Broj_dok", "Sifra_Art", "Kolic")
            End Sub)
        Assert.Empty(Poraki)
        ' Work order 90/1 took in the receipt 90/60/1 of 500 loaves.
        Assert.Equal({"1|P|60|1|003001|500.0000"}, Redovi)
        ' No document range was typed, so @Broj_DokOd and @Broj_DokDo go as NULL.
        Assert.Contains("EXEC sp_PotrosSurovini @Sifra_Oe_Tros=90, @Sifra_Oe_Pvo=90, @Sifra_Dok_Tros=50, @Sifra_Dok_Pvo=60, @Broj_DokOd=NULL, @Broj_DokDo=NULL, @Datum_Od='2025-11-13 00:00:00.000'", Sql.Log())
    End Sub
    <Fact>
    Public Sub ZbirnaBeleskaOdOtkupotSeGledaVoIsplatnataLista()
        Dim Tekst As String = "", Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.ObrZbPri)(Poraki, SqlStandIn.Meni("a-obrzbpri"),
            Sub(o)
                ' Up to 11.11.2025: supplier 000002's intake 301/88/2 (150 l at 32) becomes note 301/2/2.
                CType(SqlStandIn.Kontrola(o, "txtDatum"), WTrgP.DatumTextBox).Value = New Date(2025, 11, 11)
                ' Processing builds the collective notes up to the date and writes its report into
                ' the TekstPoraki box, which is read next.
                CType(SqlStandIn.Kontrola(o, "cmdObrabotka"), Button).PerformClick()
                Tekst = SqlStandIn.Kontrola(o, "TekstPoraki").Text
            End Sub)
        Sql.VoEkran(Of WTrgP.PodgIspListi)(Poraki, SqlStandIn.Meni("a-isplatni_listi"),
            Sub(p)
                CType(SqlStandIn.Kontrola(p, "txtDatum"), WTrgP.DatumTextBox).Value = New Date(2025, 11, 11)
                CType(SqlStandIn.Kontrola(p, "txtDatumDo"), WTrgP.DatumTextBox).Value = New Date(2025, 11, 11)
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                ' 150 at 32 gives 4800, 5 % of it is the 240 added, and 4800 + 240 = 5040 to pay.
                Redovi = Tabela("Sifra_Kup", "Sifra_Kup", "Sifra_Art", "Kolic", "Cena", "Iznos", "Nadomestok", "ZaIsplata")
            End Sub)
        ' The one question, print the documents?, answered no.
        Assert.Single(Poraki)
        ' The processing report has a line ending in " 2", the number of the note it built.
        Assert.Contains(" 2" & vbCrLf, Tekst)
        Assert.Equal({"000002|004001|150|32|4800|240|5040"}, Redovi)
        ' The call names the intake document the note was built from.
        Assert.Contains("EXEC sp_ZacuvajDokrVoZbirni @DokrID_Orig=", Sql.Log())
    End Sub
    <Fact>
    Public Sub ProizvodstvoVoTekPokazuvaNedovrsenNalog()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgPvoPoRabNal)(Poraki, SqlStandIn.Meni("a-proizv_votek"),
            Sub(p)
                ' Unit 90's orders from 11.11.2025, its stock; the default: items with 10 % or more still to make.
                Vnesi(p, "txtOrgEdZal", "90")
                Vnesi(p, "txtOrgEd", "90")
                Vnesi(p, "txtOrgEdPvo", "90")
                CType(SqlStandIn.Kontrola(p, "txtOd"), WTrgP.DatumTextBox).Value = New Date(2025, 11, 11)
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                ' Order 90/2: planned 200, made 0, so 200 − 0 = 200 remain, which is 100 % and
                ' passes the 10 % bound. Order 90/1, made in full, leaves 0 % and is filtered out.
                Redovi = Tabela("Sifra_Art", "Grupa", "Broj_RabN", "Sifra_Art", "Planirano", "Proizvedeno", "Ostanuva", "ProcOstanuva", "Zaliha")
            End Sub)
        Assert.Empty(Poraki)
        ' Order 90/2: none of its 200 loaves made yet; order 90/1 is made in full and left out.
        Assert.Equal({"003|2|003001|200.0000|0|200|100|500"}, Redovi)
        ' @ProcZaPrik=10 is the 10 % bound. @NedProd and @KolkuMesta were not typed, so they come
        ' from the screen itself.
        Assert.Contains("EXEC sp_ProizvodstvoVoTek @NedProd='N', @ProcZaPrik=10, @KolkuMesta=3, @Sifra_OE_Tros=90, @Sifra_OE_Pvo=90, @Sifra_OE_Zal=90", Sql.Log())
    End Sub
    <Fact>
    Public Sub ProdazbaPoBoiIGolemini()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgEvidF)(Poraki, SqlStandIn.Meni("a-prod_poboigol"),
            Sub(p)
                ' Shop 302 on 11.11.2025: the T-shirts sold, by colour and size (the items' lots).
                Vnesi(p, "txtOrgEd", "302")
                CType(SqlStandIn.Kontrola(p, "txtOd"), WTrgP.DatumTextBox).Value = New Date(2025, 11, 11)
                CType(SqlStandIn.Kontrola(p, "txtDo"), WTrgP.DatumTextBox).Value = New Date(2025, 11, 11)
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                ' Keyed on Sifra_Art. Both rows price at 300 a piece: 2 × 300 = 600 and 7 × 300 =
                ' 2100.
                Redovi = Tabela("Sifra_Art", "Sifra_Art", "Boja", "Golemina", "Kolic", "Iznos")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"006001|CRVENA|L|2|600", "006001|CRVENA|M|7|2100"}, Redovi)
        ' No second unit was typed, so @Koi_OE goes as NULL.
        Assert.Contains("EXEC sp_Prodazba_Boi_Golemini @Sifra_OE=302, @Koi_OE=NULL", Sql.Log())
    End Sub
    <Fact>
    Public Sub SemaNaFiksniTrosociSeZacuvuvaIPovtornoOtvora()
        Dim Sema1 As String() = Nothing, Posle As String() = Nothing, Prasanja As Integer = 0
        ' A question on closing (MsgKraj: drop the changes?) would be counted and answered yes.
        Sql.VoEkran(Of WTrgP.MsgKraj)(Poraki,
            Sub()
                ' Meni returns an action that opens the screen, and the screen is then found among
                ' the open forms. Single() requires exactly one MaskSemiFix.
                SqlStandIn.Meni("a-semi_fix")()
                Dim m As WTrgP.MaskSemiFix = Application.OpenForms.OfType(Of WTrgP.MaskSemiFix)().Single()
                ' The stored scheme 1; a new scheme 2 of the oven's work 008002 at 4 by the leading article.
                Vnesi(m, "txtProizSema", "1")
                Sema1 = Redovi(m, "lstSostav", "sifart", "imesur", "cena", "nosecki")
                ' Scheme 2 has no stored rows, so row 1 takes the new line.
                Vnesi(m, "txtProizSema", "2")
                VnesiRed(m, "lstSostav", 1, {"sifart", "cena", "nosecki"}, {"txtSifSur", "txtCena", "txtVodeckiArtikl"}, {"008002", "4", "D"})
                Zacuvaj(m)
                Vnesi(m, "txtProizSema", "2")
                Posle = Redovi(m, "lstSostav", "sifart", "imesur", "cena", "nosecki")
                m.Close()
            End Sub, Sub(k)
                         Prasanja += 1
                         CType(SqlStandIn.Kontrola(k, "KopceDA"), Button).PerformClick()
                     End Sub)
        Assert.Empty(Poraki)
        ' No MsgKraj appeared: after the save there were no changes to drop, so closing asked
        ' nothing.
        Assert.Equal(0, Prasanja)
        Assert.Equal({"008001|Struja vo proizvodstvo|2.5000|N"}, Sema1)
        Assert.Equal({"008002|Rabota na pecka|4.0000|D"}, Posle)
        Assert.Contains("EXEC SP_ZacuvajProizvTrosFix @Proiz_Sema='2', @Sifra_art='008002', @Cena=4, @PoVodeckiArtikal='D'", Sql.Log())
    End Sub

    ''' <summary>
    ''' Runs Akcija on the requisition or receipt screen of the menu code; the program's questions
    ''' (MsgKraj) are answered "Vo red", a choice (Izbor) gets the values typed into its fields from
    ''' the top, other windows go to Poraki.
    ''' </summary>
    Private Sub VoDokumentSoIzbor(ByVal Kod As String, ByVal Izbor As String(), ByVal Akcija As Action(Of WTrgP.MaskDokRabNal))
        Sql.VoEkran(Of Form)(Poraki,
            Sub()
                Dim m As WTrgP.MaskDokRabNal = CType(WTrgP.MeniAktSite.MeniAkt(Kod, "", "", "", Nothing, Nothing), WTrgP.MaskDokRabNal)
                Akcija(m)
                m.Close()
            End Sub,
            Sub(f)
                ' The question about going on changing a stored document is answered KopceDA, as
                ' in VoDokument.
                If TypeOf f Is WTrgP.MsgKraj Then
                    CType(SqlStandIn.Kontrola(f, "KopceDA"), Button).PerformClick()
                ElseIf TypeOf f Is WTrgP.Izbor Then
                    ' The choice window's text boxes are ordered by Top, so Izbor's values go in
                    ' from the top field down, whatever the controls' order in the collection.
                    Dim Polinja = f.Controls.OfType(Of TextBox)().OrderBy(Function(c) c.Top).ToList()
                    ' Math.Min stops at the shorter of the two. An empty Izbor types nothing and
                    ' only confirms, and any extra values are ignored.
                    For i As Integer = 0 To Math.Min(Izbor.Length, Polinja.Count) - 1
                        Polinja(i).Focus()
                        Polinja(i).Text = Izbor(i)
                    Next
                    CType(SqlStandIn.Kontrola(f, "KopceDA"), Button).PerformClick()
                ElseIf Not f.IsMdiChild Then
                    Poraki.Add(SqlStandIn.TekstNaPoraka(f))
                End If
            End Sub)
    End Sub

    <Fact>
    Public Sub PriemOdRabotenNalogITrebovanjeZaNegovotoProizvedeno()
        ' Unit 94's work order 94/94 (seed/99i-bazaak2.sql: 20 of coffee 940001, half a kilo of sugar
        ' 940002 each): a-priem-proiz, receipt type 60 of unit 94, "od rab. nalog" 94/94 takes over
        ' 20 with the status not for sale (Karantin); saved. a-treb-proiz, requisition type 50 of
        ' unit 94 for order 94 with 1 of sugar, saved and reopened: "popolni kolicina za datum" takes
        ' today's 20 produced and proposes the 10 of sugar they used.
        Dim Priem As String() = Nothing, Trebovanje As String() = Nothing, ZaKolic As String = ""
        ' {"94", "94"} answers the Izbor raised by cmdPrevzOdRabN with the order's unit and
        ' number, top field first.
        VoDokumentSoIzbor("a-priem-proiz", {"94", "94"},
            Sub(m)
                Vnesi(m, "txtSifOETros", "94")
                Vnesi(m, "txtSifDok", "60")
                Dim Pole As Control = SqlStandIn.Kontrola(m, "txtBrDok")
                Pole.Focus()
                m.SelectNextControl(Pole, True, True, True, True)
                ' Takes the order's product over into lstStavki2: 20 of 940001 with status 3,
                ' asserted below next to the sp_DajKatStatusBezProd call in the log.
                CType(SqlStandIn.Kontrola(m, "cmdPrevzOdRabN"), Button).PerformClick()
                Priem = Redovi(m, "lstStavki2", "sifart", "kolic", "sts")
                Zacuvaj(m)
            End Sub)
        ' No Izbor is expected here, so no values are given.
        VoDokumentSoIzbor("a-treb-proiz", {},
            Sub(m)
                Vnesi(m, "txtSifOETros", "94")
                Vnesi(m, "txtSifDok", "50")
                Dim Pole As Control = SqlStandIn.Kontrola(m, "txtBrDok")
                Pole.Focus()
                Dim Broj As String = Pole.Text
                m.SelectNextControl(Pole, True, True, True, True)
                ' The order's number typed before the field is entered (an empty one opens the list).
                Pole = SqlStandIn.Kontrola(m, "txtBrRabNal")
                Pole.Text = "94"
                Pole.Focus()
                m.SelectNextControl(Pole, True, True, True, True)
                VnesiRed(m, "lstStavki2", 1, {"sifart", "kolic"}, {"txtSifArt2", "txtKolic2"}, {"940002", "1"})
                Zacuvaj(m)
                Vnesi(m, "txtSifOETros", "94")
                Vnesi(m, "txtSifDok", "50")
                Vnesi(m, "txtBrDok", Broj)
                ' cmdPrikKolic puts today's production, 20, into txtZaKolic and proposes the sugar
                ' it used: 20 × 0.5 = 10 of 940002, which replaces the 1 typed, since Trebovanje
                ' holds only that row.
                CType(SqlStandIn.Kontrola(m, "cmdPrikKolic"), Button).PerformClick()
                ZaKolic = SqlStandIn.Kontrola(m, "txtZaKolic").Text
                Trebovanje = Redovi(m, "lstStavki2", "sifart", "kolic")
            End Sub)
        Assert.Equal({"940001|20.0000|3"}, Priem)
        Assert.Equal("20", ZaKolic)
        Assert.Equal({"940002|10.0000"}, Trebovanje)
        Assert.Contains("EXEC sp_DajKatStatusBezProd ", Sql.Log())
        ' No shift was typed, so @Sifra_Smena goes as NULL. The date is matched as any quoted
        ' text.
        Assert.Matches("EXEC sp_DajKolicArtZaPotrosok @Datum_Dok='[^']*', @RabNalID=\d+, @Sifra_Smena=NULL", Sql.Log())
    End Sub

    ''' <summary>One value the stand-in's database answers to a query (what a screen stored).</summary>
    Private Function Vrednost(ByVal Tekst As String) As String
        ' Pooling=false makes each call open and close its own connection. ExecuteScalar returns
        ' the first column of the first row, and Convert.ToString turns a missing value into an
        ' empty string. The UPDATE and INSERT statements also go through here, and their result is
        ' ignored.
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand(Tekst, v)
            v.Open()
            Return Convert.ToString(k.ExecuteScalar())
        End Using
    End Function

    <Fact>
    Public Sub IzmenetPriemGiZadrzuvaZapisiteOdProizvodstvoto()
        ' a-priem-proiz: receipt 94/60/9 of work order 94/94 (seed/99i-bazaak2.sql, 2 of 940001 with
        ' the production records of rolls R94-1 and R94-2) reopened, its quantity changed to 3 and
        ' saved: the rolls are written again with it.
        Dim Posle As String() = Nothing
        VoDokument("a-priem-proiz",
            Sub(m)
                Vnesi(m, "txtSifOETros", "94")
                Vnesi(m, "txtSifDok", "60")
                Vnesi(m, "txtBrDok", "9")
                ' Only the quantity of the single row is typed, changing 2 to 3.
                VnesiRed(m, "lstStavki2", 1, {"kolic"}, {"txtKolic2"}, {"3"})
                Zacuvaj(m)
                Vnesi(m, "txtSifOETros", "94")
                Vnesi(m, "txtSifDok", "60")
                Vnesi(m, "txtBrDok", "9")
                Posle = Redovi(m, "lstStavki2", "sifart", "kolic")
            End Sub)
        Assert.Equal({"940001|3"}, Posle)
        ' The save first deletes the document's production records and then writes them again. The
        ' R94-2 call with quantity 1.0000 is one of those writes.
        Assert.Matches("EXEC sp_BrisiEvProizvod @DokrId=\d+", Sql.Log())
        Assert.Matches("EXEC sp_ZacuvajEvProizvod @DokrId=\d+, @Sifra_Art='940001', @Kolic=1.0000, @Dolzina_Proiz=0, @KontrSer='R94-2'", Sql.Log())
        ' Both roll codes are still stored under receipt 94/60/9 after the rewrite.
        Assert.Equal("R94-1 R94-2", Vrednost("SELECT group_concat(e.KontrSer, ' ') FROM EvProizvod e JOIN Dokr d ON d.DokrID = e.DokrId WHERE d.Sifra_oe = 94 AND d.Sifra_dok = 60 AND d.Broj_dok = 9"))
    End Sub

    <Fact>
    Public Sub StornoNaPriemOdProizvodstvoGiPrenesuvaZapisiteOdProizvodstvoto()
        ' With Konfig DaliStornoProizvodstvo D (a-konfigizm) and receipt type 60 reversed by type 602
        ' (TipDok.Sifra_Dok_Storno, stored data no screen sets), a-storno: receipt 94/60/9 of work order
        ' 94/94 (seed/99i-bazaak2.sql, the rolls R94-1 and R94-2) is reversed as a production document;
        ' the reversal keeps the production records of the rolls.
        Dim Poraka As String = ""
        ' Konfig runs a-konfigizm in a session of its own before the reversal screen opens.
        Konfig("DaliStornoProizvodstvo", "1", "D")
        ' The reversal type is written straight into TipDok, and Vrednost's result is discarded.
        Vrednost("UPDATE TipDok SET Sifra_Dok_Storno = 602 WHERE Sifra_dok = 60")
        Try
            Sql.VoEkran(Of WTrgP.MsgKraj)(Poraki,
                Sub()
                    Dim e As Form = WTrgP.MeniAktSite.MeniAkt("a-storno", "", "", "", Nothing, Nothing)
                    Vnesi(e, "txtSifOe", "94")
                    Vnesi(e, "txtSifDok", "60")
                    Vnesi(e, "txtBrDok", "9")
                    ' txtNovDatum is a DateTimePicker, so its Value is set directly with no focus
                    ' change.
                    CType(SqlStandIn.Kontrola(e, "txtNovDatum"), DateTimePicker).Value = New Date(2026, 12, 12)
                    Dim Kopce As Button = CType(SqlStandIn.Kontrola(e, "cmdObrabotka"), Button)
                    Kopce.Focus()
                    Application.DoEvents()
                    Kopce.PerformClick()
                    ' TekstPoraki holds the processing report, which starts with the new
                    ' document's unit and type 602.
                    Poraka = SqlStandIn.Kontrola(e, "TekstPoraki").Text
                    e.Close()
                End Sub, Sub(k) CType(SqlStandIn.Kontrola(k, "KopceDA"), Button).PerformClick())
        Finally
            Vrednost("UPDATE TipDok SET Sifra_Dok_Storno = NULL WHERE Sifra_dok = 60")
            Konfig("DaliStornoProizvodstvo", "1", "")
        End Try
        Assert.StartsWith("Vnesendok 94-602/", Poraka)
        ' The records are found under type 602, the reversal's type, so they were carried over to
        ' the new document.
        Assert.Equal("R94-1 R94-2", Vrednost("SELECT group_concat(e.KontrSer, ' ') FROM EvProizvod e JOIN Dokr d ON d.DokrID = e.DokrId WHERE d.Sifra_oe = 94 AND d.Sifra_dok = 602"))
    End Sub

    <Fact>
    Public Sub StornoSoDokumentPoProizvodstvoJaVadiDanokotOdCenata()
        ' ObrStornoNaprDokPoProd, the documents (stored data no screen sets), a-storno: unit 60's
        ' receipt 192/1 of 10.4.2024 at net prices is reversed; document 196 is built from that day's
        ' bill 100/1, which sold the sugar at 105 with its 5 % tax, so 196 takes it at 100 net.
        Dim Poraka As String = ""
        Konfig("ObrStornoNaprDokPoProd", "1", "D")
        Vrednost("UPDATE TipDok SET Sifra_Dok_Storno = 602 WHERE Sifra_dok = 192")
        ' Two headers of unit 60 on the same day: receipt 192/1 with Toc200 200 and DanDokCena N,
        ' and bill 100/1 with Toc200 210 and DanDokCena D.
        Vrednost("INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Datum_dok, DanDokCena, DanMagCena, Toc200) VALUES (60, 192, 1, 'V', '4', '2024-04-10', 'N', 'N', 200), (60, 100, 1, 'I', '1', '2024-04-10', 'D', 'D', 210)")
        ' One item per header, 2 of sugar 001002 at Toc200 / 2: 100 a piece on the receipt and 105
        ' on the bill, each with POsn 5 and PTar '002'.
        Vrednost("INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, POsn, PTar, Uces, DanDokCena) " &
                 "SELECT DokrID, 60, Sifra_dok, 1, 1, Datum_dok, '001002', VlIzl, 2, Toc200 / 2, Toc200 / 2, Toc200 / 2, 5, '002', 0, DanDokCena FROM Dokr WHERE Sifra_oe = 60 AND Sifra_dok IN (100, 192)")
        Try
            Sql.VoEkran(Of WTrgP.MsgKraj)(Poraki,
                Sub()
                    Dim e As Form = WTrgP.MeniAktSite.MeniAkt("a-storno", "", "", "", Nothing, Nothing)
                    Vnesi(e, "txtSifOe", "60")
                    Vnesi(e, "txtSifDok", "192")
                    Vnesi(e, "txtBrDok", "1")
                    CType(SqlStandIn.Kontrola(e, "txtNovDatum"), DateTimePicker).Value = New Date(2024, 4, 20)
                    Dim Kopce As Button = CType(SqlStandIn.Kontrola(e, "cmdObrabotka"), Button)
                    Kopce.Focus()
                    Application.DoEvents()
                    Kopce.PerformClick()
                    Poraka = SqlStandIn.Kontrola(e, "TekstPoraki").Text
                    e.Close()
                End Sub, Sub(k) CType(SqlStandIn.Kontrola(k, "KopceDA"), Button).PerformClick())
        Finally
            Vrednost("UPDATE TipDok SET Sifra_Dok_Storno = NULL WHERE Sifra_dok = 192")
            Konfig("ObrStornoNaprDokPoProd", "1", "")
        End Try
        Assert.StartsWith("Vnesendok 60-602/", Poraka)
        ' 105 / 1.05 = 100: document 196 takes the bill's price less its 5 % tax, stored as
        ' 100.000000.
        Assert.Equal("100.000000", Vrednost("SELECT MagCena FROM Stavr WHERE Sifra_OE = 60 AND Sifra_Dok = 196"))
    End Sub

    ''' <summary>Sets a Konfig column as a-konfigizm does (field, its size, value, action D).</summary>
    Private Sub Konfig(ByVal Pole As String, ByVal Golemina As String, ByVal Vrednost As String)
        ' Opens a-konfigizm as its own VoEkran session. The action D is typed on every call, so
        ' callers give only the field, its size and the value. The restoring calls pass "" or "N".
        Sql.VoEkran(Of WTrgP.ObrKonfigIzm)(Poraki, SqlStandIn.Meni("a-konfigizm"),
            Sub(k)
                ' Each pair is a field name and its text, typed with Vnesi so that each field's
                ' validation runs before the next.
                For Each p As String() In {({"txtPole", Pole}), ({"txtGolemina", Golemina}), ({"txtVrednost", Vrednost}), ({"txtAkcija", "D"})}
                    Vnesi(k, p(0), p(1))
                Next
                CType(SqlStandIn.Kontrola(k, "cmdObrabotka"), Button).PerformClick()
            End Sub)
    End Sub

    <Fact>
    Public Sub TrebovanjeGoPredlagaFazataNaProcesot()
        ' With Konfig rn_sopproces D (a-konfigizm), a-treb-proiz, requisition type 50 of unit 94:
        ' the work order 94/94 typed proposes its process's requisition phase 942 (seed/99i-bazaak2.sql).
        Dim Faza As String = ""
        Konfig("rn_sopproces", "1", "D")
        Try
            VoDokument("a-treb-proiz",
                Sub(m)
                    Vnesi(m, "txtSifOETros", "94")
                    Vnesi(m, "txtSifDok", "50")
                    Dim Pole As Control = SqlStandIn.Kontrola(m, "txtBrDok")
                    Pole.Focus()
                    m.SelectNextControl(Pole, True, True, True, True)
                    Pole = SqlStandIn.Kontrola(m, "txtBrRabNal")
                    Pole.Text = "94"
                    Pole.Focus()
                    m.SelectNextControl(Pole, True, True, True, True)
                    ' Read after the order field is left. The proposal 942 comes with the
                    ' sp_NajdiDefaultFazaZaRN call asserted below.
                    Faza = SqlStandIn.Kontrola(m, "txtSifra_PFaza").Text
                End Sub)
        Finally
            Konfig("rn_sopproces", "1", "")
        End Try
        Assert.Equal("942", Faza)
        ' The procedure is called with @ProizIliTros='T' on this requisition screen.
        Assert.Contains("EXEC sp_NajdiDefaultFazaZaRN @Sifra_OE='94', @Broj_RabN='94', @ProizIliTros='T'", Sql.Log())
    End Sub
    <Fact>
    Public Sub TrebovanjeOdLotoviGoPonudujaLototNaZaliha()
        ' a-treb-proiz, requisition type 50 of unit 78, which keeps lots (seed/99o-baza3.sql): on
        ' work order 78/78, 5 kg of flour 780001; the quantity typed offers the lots in stock, L78-1
        ' (30) and L78-2 (20); L78-2 chosen goes to the row, and the saved requisition opened again
        ' has it.
        Dim Broj As String = "", Lotovi As String() = Nothing, Posle As String() = Nothing
        ' The lots' dialog and the question on reopening (MsgKraj, answered "Vo red") are answered here.
        Sql.VoEkran(Of Form)(Poraki,
            Sub()
                ' This test answers the windows itself instead of using VoDokument, because it
                ' must handle frmSelektLot as well as MsgKraj.
                Dim m As WTrgP.MaskDokRabNal = CType(WTrgP.MeniAktSite.MeniAkt("a-treb-proiz", "", "", "", Nothing, Nothing), WTrgP.MaskDokRabNal)
                Vnesi(m, "txtSifOETros", "78")
                Vnesi(m, "txtSifDok", "50")
                Dim Pole As Control = SqlStandIn.Kontrola(m, "txtBrDok")
                Pole.Focus()
                Broj = Pole.Text
                m.SelectNextControl(Pole, True, True, True, True)
                Pole = SqlStandIn.Kontrola(m, "txtBrRabNal")
                Pole.Text = "78"
                Pole.Focus()
                m.SelectNextControl(Pole, True, True, True, True)
                ' Leaving the typed quantity 5 offers the lots. The handler picks L78-2.
                VnesiRed(m, "lstStavki2", 1, {"sifart", "kolic", "cena"}, {"txtSifArt2", "txtKolic2", "txtCena2"}, {"780001", "5", "35"})
                Zacuvaj(m)
                Vnesi(m, "txtSifOETros", "78")
                Vnesi(m, "txtSifDok", "50")
                Vnesi(m, "txtBrDok", Broj)
                Posle = Redovi(m, "lstStavki2", "sifart", "kolic", "lot")
                m.Close()
            End Sub,
            Sub(f)
                ' MsgKraj is answered, and the type check on the next line then returns for it.
                If TypeOf f Is WTrgP.MsgKraj Then CType(SqlStandIn.Kontrola(f, "KopceDA"), Button).PerformClick()
                If Not TypeOf f Is WTrgP.frmSelektLot Then Return
                Dim l As WTrgP.NasLstEd = CType(SqlStandIn.Kontrola(f, "lsvMatic"), WTrgP.NasLstEd)
                ' The lots are recorded as lot=stock over rows 1 to BrojNaRedici. Empty rows give
                ' "=" and are dropped.
                Lotovi = Enumerable.Range(1, l.BrojNaRedici).Select(Function(r) l.Pole("LotBr", r).Trim() & "=" & l.Pole("Zaliha", r).Trim()).Where(Function(t) t <> "=").ToArray()
                ' Row 2 is L78-2, with 20 in stock, enough for the 5 asked.
                l.OdiNaRedicaKolona(2, "LotBr")
                Application.DoEvents()
                ' OnKeyDown is protected, so reflection raises Enter on the dialog's active
                ' control as a key press would. The DoEvents calls around it let the row move and
                ' the Enter's results be handled.
                GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f.ActiveControl, New Object() {New KeyEventArgs(Keys.Enter)})
                Application.DoEvents()
            End Sub)
        Assert.Equal({"L78-1=30", "L78-2=20"}, Lotovi)
        Assert.Equal({"780001|5|L78-2"}, Posle)
        Assert.Contains("EXEC sp_DajSoMagZaArt @Sifra_OE='78', @Sifra_Art='780001'", Sql.Log())
        ' The saved row carries the chosen lot both as @SpecOzn and as @LotBr, with @Paketi=1.
        Assert.Contains("@Sifra_Art='780001', @Kolic=5, @Paketi=1, @SpecOzn='L78-2', @LotBr='L78-2'", Sql.Log())
    End Sub
    <Fact>
    Public Sub TrebovanjeGoZemaLototNaRabotniotNalog()
        ' With Konfig RabNOELotNeVlezi 78 (a-konfigizm), a-treb-proiz, requisition type 50 of unit
        ' 78: work order 78/78 typed, its raw material 780001 of lot L78-1 (seed/99o-baza3.sql) comes
        ' to the row (its name and unit) with the lot's whole stock, 30 kg.
        Dim Red As String = ""
        ' The value 78 is the unit number, written into a column of size 10.
        Konfig("RabNOELotNeVlezi", "10", "78")
        Try
            VoDokument("a-treb-proiz",
                Sub(m)
                    Vnesi(m, "txtSifOETros", "78")
                    Vnesi(m, "txtSifDok", "50")
                    Dim Pole As Control = SqlStandIn.Kontrola(m, "txtBrDok")
                    Pole.Focus()
                    m.SelectNextControl(Pole, True, True, True, True)
                    Pole = SqlStandIn.Kontrola(m, "txtBrRabNal")
                    Pole.Text = "78"
                    Pole.Focus()
                    m.SelectNextControl(Pole, True, True, True, True)
                    ' Reads row 1 of the consumed grid directly: name, unit of measure, and
                    ' quantity 30, the lot's whole stock as sp_WhmSost_ArtLot reports it.
                    Red = String.Join("|", {"imeart", "edm", "kolic"}.Select(Function(k) CType(SqlStandIn.Kontrola(m, "lstStavki2"), WTrgP.NasLstEd).Pole(k, 1).Trim()))
                End Sub)
        Finally
            Konfig("RabNOELotNeVlezi", "10", "")
        End Try
        Assert.Equal("Brasno 78|kg|30", Red)
        Assert.Contains("EXEC sp_WhmSost_ArtLot @Sifra_OE='78', @Sifra_Art='780001', @LotBr='L78-1'", Sql.Log())
    End Sub
    <Fact>
    Public Sub TrebovanjeGoPredlagaPoslednataPrimenaSerija()
        ' With Konfig PredlLotZaLokacVoTreb R46 (a-konfigizm), a-treb-proiz, requisition type 50 of
        ' unit 46, which keeps lots by row (seed/99r-baza4.sql): on work order 46/46, flour 460001
        ' kept at R46 typed gets the lot of its last receipt, L46-2.
        Dim Lot As String = ""
        Konfig("PredlLotZaLokacVoTreb", "50", "R46")
        Try
            VoDokument("a-treb-proiz",
                Sub(m)
                    Vnesi(m, "txtSifOETros", "46")
                    Vnesi(m, "txtSifDok", "50")
                    Dim Pole As Control = SqlStandIn.Kontrola(m, "txtBrDok")
                    Pole.Focus()
                    m.SelectNextControl(Pole, True, True, True, True)
                    Pole = SqlStandIn.Kontrola(m, "txtBrRabNal")
                    Pole.Text = "46"
                    Pole.Focus()
                    m.SelectNextControl(Pole, True, True, True, True)
                    ' Leaving the typed row sets the lot. For flour 460001 in unit 46 that is
                    ' L46-2, from its last receipt.
                    VnesiRed(m, "lstStavki2", 1, {"sifart", "kolic"}, {"txtSifArt2", "txtKolic2"}, {"460001", "5"})
                    Lot = CType(SqlStandIn.Kontrola(m, "lstStavki2"), WTrgP.NasLstEd).Pole("lot", 1).Trim()
                End Sub)
        Finally
            Konfig("PredlLotZaLokacVoTreb", "50", "")
        End Try
        Assert.Equal("L46-2", Lot)
        Assert.Contains("EXEC sp_NajdiPoslPrimenLot @Sifra_OE='46', @Sifra_Art='460001'", Sql.Log())
    End Sub
    <Fact>
    Public Sub ZapisnikPodOpstRabotenNalogSeZacuvuvaMenuvaIBrise()
        ' With Konfig rabnal_gen_zap D (a-konfigizm, read as the program starts), a-zprerab first asks
        ' for the general work order: 46/46 (seed/99r-baza4.sql) picked, unit 46's record (its own
        ' number 1) makes 8 bread 460002 of 10 kg flour 460001; saved in the records' own store, typed
        ' again it shows both lists; changed to 9 bread and saved again, then deleted: typed again it is
        ' empty.
        Dim Broj As String = "", Nalog As String = "", Proizvodi As String() = Nothing, Surovini As String() = Nothing, PoIzmena As String() = Nothing, PoBrisenje As String() = Nothing
        Konfig("rabnal_gen_zap", "1", "D")
        ' TekParam is set in memory as well, since the changed column alone does not reach the
        ' running program. It is set back to False in the Finally block.
        WTrgP.TekParam.RabNalGenZap = True
        Try
            Sql.VoEkran(Of Form)(Poraki,
                Sub()
                    Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-zprerab", "", "", "", Nothing, Nothing)
                    ' Waits at most 10 seconds, pumping messages every 50 ms, until the label
                    ' shows the general order picked in frmSelektRabNalGen.
                    Dim Do_ As Date = Now.AddSeconds(10)
                    Do While Nalog = "" AndAlso Now < Do_
                        Application.DoEvents()
                        Threading.Thread.Sleep(50)
                        Nalog = SqlStandIn.Kontrola(m, "lbltxtBrojRabNal").Text.Trim()
                    Loop
                    Vnesi(m, "txtSifOETros", "46")
                    Dim Pole As Control = SqlStandIn.Kontrola(m, "txtBrRabNal")
                    ' The proposed number of the record, 1, is read before the field is left, then
                    ' typed back to reload.
                    Broj = Pole.Text
                    m.SelectNextControl(Pole, True, True, True, True)
                    Vnesi(m, "txtSifOEProiz", "46")
                    VnesiRed(m, "lstStavki2", 1, {"sifart", "kolic"}, {"txtSifArt2", "txtKolic2"}, {"460001", "10"})
                    VnesiRed(m, "lstStavki", 1, {"sifart", "kolic"}, {"txtSifArt", "txtKolic"}, {"460002", "8"})
                    Zacuvaj(m)
                    Vnesi(m, "txtSifOETros", "46")
                    Vnesi(m, "txtBrRabNal", Broj)
                    Proizvodi = Redovi(m, "lstStavki", "sifart", "kolic")
                    Surovini = Redovi(m, "lstStavki2", "sifart", "kolic")
                    VnesiRed(m, "lstStavki", 1, {"kolic"}, {"txtKolic"}, {"9"})
                    Zacuvaj(m)
                    Vnesi(m, "txtSifOETros", "46")
                    Vnesi(m, "txtBrRabNal", Broj)
                    PoIzmena = Redovi(m, "lstStavki", "sifart", "kolic")
                    ' cmdBrisi deletes the record, and any MsgKraj it raises is answered KopceDA.
                    CType(SqlStandIn.Kontrola(m, "cmdBrisi"), Button).PerformClick()
                    Vnesi(m, "txtSifOETros", "46")
                    Vnesi(m, "txtBrRabNal", Broj)
                    PoBrisenje = Redovi(m, "lstStavki", "sifart", "kolic")
                    m.Close()
                End Sub,
                Sub(f)
                    If TypeOf f Is WTrgP.MsgKraj Then CType(SqlStandIn.Kontrola(f, "KopceDA"), Button).PerformClick()
                    If Not TypeOf f Is WTrgP.frmSelektRabNalGen Then Return
                    Dim l As WTrgP.NasLstEd = CType(SqlStandIn.Kontrola(f, "lsvMatic"), WTrgP.NasLstEd)
                    ' First() finds the row of order 46/46 and throws if that order is not listed,
                    ' which fails the test.
                    Dim Red As Integer = Enumerable.Range(1, l.BrojNaRedici).First(Function(r) l.Pole("Sifra_OERab", r).Trim() = "46" AndAlso l.Pole("Broj_RabN", r).Trim() = "46")
                    l.OdiNaRedicaKolona(Red, "Sifra_OERab")
                    Application.DoEvents()
                    GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f.ActiveControl, New Object() {New KeyEventArgs(Keys.Enter)})
                    Application.DoEvents()
                End Sub)
        Finally
            Konfig("rabnal_gen_zap", "1", "")
            WTrgP.TekParam.RabNalGenZap = False
        End Try
        Assert.Equal("1", Broj)
        ' The label has to mention the picked order 46; other text around it is allowed.
        Assert.Contains("46", Nalog)
        Assert.Equal({"460002|8.0000"}, Proizvodi)
        Assert.Equal({"460001|10.0000"}, Surovini)
        Assert.Equal({"460002|9.0000"}, PoIzmena)
        Assert.Empty(PoBrisenje)
        Dim Log As String = Sql.Log()
        ' Each of these calls must appear in the log, with unit 46 and number 1 where the call
        ' carries them.
        Assert.Contains("EXEC SP_IzmeniRabNal_Zap @Sifra_oeRab=46, @Broj_RabN=1,", Log)
        Assert.Contains("EXEC sp_DajMaxBrDokZP_Zap @Sifra_OETros='46'", Log)
        Assert.Contains("EXEC SP_ZacuvajRabNal_Zap @Sifra_oeRab=46, @Broj_RabN=1 OUTPUT", Log)
        Assert.Contains("EXEC SP_PodigniRabNal_Zap @Sifra_oeRab=46, @Broj_RabN=1", Log)
        Assert.Contains("EXEC SP_BrisiRabNal_Zap @RabNalID=", Log)
    End Sub
    <Fact>
    Public Sub RabotenNalogCuvaBojaIVelicina()
        ' With Konfig daliboivel D (a-konfigizm), a-otv-rabnal opens an order of unit 44 for shirt
        ' 440001 in colour 44, size 441 (10) and size 442 (6) and saves it; opened again it shows
        ' both lines; size 442 changed to 8 and saved again, it shows 8.
        Dim Broj As String = "", Prvo As String() = Nothing, Vtoro As String() = Nothing
        Dim Koloni As String() = {"sifart", "boja", "vel", "kolic", "cena"}
        Dim Polinja As String() = {"txtSifArt", "txtSifBoja", "txtSifVel", "txtKolic", "txtCena"}
        Konfig("daliboivel", "1", "D")
        Try
            Sql.VoEkran(Of WTrgP.MaskRabN)(Poraki, SqlStandIn.Meni("a-otv-rabnal"),
                Sub(m)
                    Vnesi(m, "txtSifOETros", "44")
                    Dim Pole As Control = SqlStandIn.Kontrola(m, "txtBrRabNal")
                    Broj = Pole.Text
                    m.SelectNextControl(Pole, True, True, True, True)
                    Vnesi(m, "txtSifOEProiz", "44")
                    ' Both rows hold shirt 440001 in colour 44, with sizes 441 and 442.
                    VnesiRed(m, "lstStavki", 1, Koloni, Polinja, {"440001", "44", "441", "10", "400"})
                    VnesiRed(m, "lstStavki", 2, Koloni, Polinja, {"440001", "44", "442", "6", "400"})
                    Zacuvaj(m)
                    Vnesi(m, "txtSifOETros", "44")
                    Vnesi(m, "txtBrRabNal", Broj)
                    Prvo = Redovi(m, "lstStavki", "sifart", "boja", "vel", "kolic")
                    ' Only row 2's quantity changes, from 6 to 8.
                    VnesiRed(m, "lstStavki", 2, {"kolic"}, {"txtKolic"}, {"8"})
                    Zacuvaj(m)
                    Vnesi(m, "txtSifOETros", "44")
                    Vnesi(m, "txtBrRabNal", Broj)
                    Vtoro = Redovi(m, "lstStavki", "sifart", "boja", "vel", "kolic")
                End Sub)
        Finally
            ' Set back to "N", not to an empty value.
            Konfig("daliboivel", "1", "N")
        End Try
        ' The repeated-article warning is allowed, since both rows hold the same shirt. Any other
        ' message fails the test.
        Assert.Empty(Poraki.Where(Function(p) Not p.Contains("Artiklot go ima na poveke stavki")))
        Assert.Equal({"440001|44|441|10.0000", "440001|44|442|6.0000"}, Prvo)
        Assert.Equal({"440001|44|441|10.0000", "440001|44|442|8.0000"}, Vtoro)
        Assert.Contains("EXEC sp_BrisiStaRabNalVelicBoja @RabNalID=", Sql.Log())
    End Sub

    <Fact>
    Public Sub RabotenNalogSoDokumentNeMenuvaArtikl()
        ' With Konfig RabNSamo1Art D (a-konfigizm), a-otv-rabnal opens order 44/4401 for shirt
        ' 440002, already received on 44/20/4401; shirt 440003 typed over it and saved: the
        ' program's refusal, and opened again the order keeps 440002.
        Dim Posle As String() = Nothing
        Konfig("RabNSamo1Art", "1", "D")
        Try
            Sql.VoEkran(Of WTrgP.MaskRabN)(Poraki, SqlStandIn.Meni("a-otv-rabnal"),
                Sub(m)
                    Vnesi(m, "txtSifOETros", "44")
                    Vnesi(m, "txtBrRabNal", "4401")
                    ' Shirt 440003 is typed over row 1's article.
                    VnesiRed(m, "lstStavki", 1, {"sifart"}, {"txtSifArt"}, {"440003"})
                    Zacuvaj(m)
                    Vnesi(m, "txtSifOETros", "44")
                    Vnesi(m, "txtBrRabNal", "4401")
                    Posle = Redovi(m, "lstStavki", "sifart", "kolic")
                End Sub)
        Finally
            Konfig("RabNSamo1Art", "1", "N")
        End Try
        ' The single message is the refusal.
        Assert.Single(Poraki)
        ' The order keeps its stored article and quantity, 20.0000.
        Assert.Equal({"440002|20.0000"}, Posle)
        Assert.Contains("EXEC sp_PodigniDokRabNal @RabNalID=", Sql.Log())
    End Sub


    <Fact>
    Public Sub PriemSoGS1OznakaNaKartonot()
        ' Under the firm mask GS1_128 (Konfig posebnimaskifirma) with Konfig TrebaZaKolicVoAbarKod D,
        ' a-priem-proiz: unit 607 (keeping lots) receives 24 boxes 600001 from work order 607/6071
        ' (seed/99x-baza6.sql): the lot line's GS1 mark names the carton's barcode 5300000060012 and its
        ' 2 cartons of 12 (sp_NajdiBarKodPaket).
        Dim Maska As WTrgP.PosebniMaskiMozni = WTrgP.TekParam.PosebniMaski, Kolic As String = WTrgP.TekParam.TrebaZaKolicVoAbarKod
        Konfig("posebnimaskifirma", "50", "GS1_128")
        Konfig("TrebaZaKolicVoAbarKod", "1", "D")
        ' The in-memory settings saved in Maska and Kolic are replaced here as well as in Konfig.
        ' Finally puts both back.
        WTrgP.TekParam.PosebniMaski = WTrgP.PosebniMaskiMozni.GS1_128
        WTrgP.TekParam.TrebaZaKolicVoAbarKod = "D"
        Try
            VoDokument("a-priem-proiz",
                Sub(m)
                    Vnesi(m, "txtSifOETros", "607")
                    Vnesi(m, "txtSifDok", "60")
                    Dim Pole As Control = SqlStandIn.Kontrola(m, "txtBrDok")
                    Pole.Focus()
                    m.SelectNextControl(Pole, True, True, True, True)
                    Pole = SqlStandIn.Kontrola(m, "txtBrRabNal")
                    Pole.Text = "6071"
                    Pole.Focus()
                    m.SelectNextControl(Pole, True, True, True, True)
                    VnesiRed(m, "lstStavki2", 1, {"sifart", "kolic"}, {"txtSifArt2", "txtKolic2"}, {"600001", "24"})
                    Zacuvaj(m)
                End Sub)
        Finally
            Konfig("posebnimaskifirma", "50", "")
            Konfig("TrebaZaKolicVoAbarKod", "1", "")
            WTrgP.TekParam.PosebniMaski = Maska
            WTrgP.TekParam.TrebaZaKolicVoAbarKod = Kolic
        End Try
        Dim Log As String = Sql.Log()
        Assert.Contains("EXEC sp_NajdiBarKodPaket @Sifra_Art='600001'", Log)
        ' In one log line, @SpecOzn must begin with GS1 application identifier 02 and the 14-digit
        ' 05300000060012, which is the carton's 13-digit barcode with a leading 0. Later in the
        ' mark it must contain 372: identifier 37 with count 2, since 24 / 12 = 2 cartons.
        Assert.Matches("EXEC sp_ZacuvajMagStavr @DokrId=\d+, @Rbr=1, @Sifra_Oe='607', [^\n]*@SpecOzn='0205300000060012[^']*372", Log)
    End Sub
    <Fact>
    Public Sub PredloziGiDavaSuroviniteNaZalihaPoSostavot()
        ' With Konfig MapArtPrerab D (a-konfigizm), a-zprerab shows "Predlozi": unit 7 makes bread
        ' 070004, whose recipe takes yeast 070003 (seed/99y-baza7.sql: 25 taken in on 2026-12-03); the
        ' button fills the consumed list with the yeast in stock and the bread's quantity with it.
        Dim Surovini As String() = Nothing, Proizvodi As String() = Nothing
        Konfig("MapArtPrerab", "1", "D")
        Try
            Sql.VoEkran(Of WTrgP.MsgKraj)(Poraki,
                Sub()
                    Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-zprerab", "", "", "", Nothing, Nothing)
                    Vnesi(m, "txtSifOETros", "7")
                    Dim Pole As Control = SqlStandIn.Kontrola(m, "txtBrRabNal")
                    Pole.Focus()
                    m.SelectNextControl(Pole, True, True, True, True)
                    Vnesi(m, "txtSifOEProiz", "7")
                    VnesiRed(m, "lstStavki", 1, {"sifart", "kolic"}, {"txtSifArt", "txtKolic"}, {"070004", "1"})
                    ' cmdPoMapArt is the Predlozi button. The DoEvents after the click lets the
                    ' grids finish filling before they are read.
                    Dim Kopce As Button = CType(SqlStandIn.Kontrola(m, "cmdPoMapArt"), Button)
                    Kopce.Focus()
                    Application.DoEvents()
                    Kopce.PerformClick()
                    Application.DoEvents()
                    Surovini = Redovi(m, "lstStavki2", "sifart", "kolic")
                    Proizvodi = Redovi(m, "lstStavki", "sifart", "kolic")
                    m.Close()
                End Sub, Sub(k) CType(SqlStandIn.Kontrola(k, "KopceDA"), Button).PerformClick())
        Finally
            Konfig("MapArtPrerab", "1", "")
        End Try
        Assert.Contains("EXEC sp_DajZalihaZaLaden @Koi_Art_Proizv='070004', @Sifra_Oe_Zal='7'", Sql.Log())
        Assert.Equal({"070003|25"}, Surovini)
        ' The yeast's 25 in stock fills the consumed list, and the bread's typed 1 becomes 25 with
        ' it.
        Assert.Equal({"070004|25"}, Proizvodi)
    End Sub
End Class
