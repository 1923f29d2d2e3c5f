' Drives the promotion, packaging, vehicle, project, route and calendar screens through their real
' controls, then checks the rows they show and the SQL they send. Each test opens a screen by menu
' code through the shared fixture's VoEkran. It fills fields with Vnesi, VnesiDatum or VnesiRed,
' which focus a control, set it and tab away so validation runs, and presses buttons with Klikni.
' Results come from grid rows (Redovi), Crystal viewer rows (Izvestaj) or grid-report rows
' (RedoviNaPregled). Messages the program raises collect in Poraki, and the expected SQL is
' matched as a substring of Sql.Log().
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Promotions and their reviews, packaging reports, vehicles, projects and routes (seed
''' 98g-akcii.sql: unit 43's promotion sales of July 2027 in package 004309 of promotion AK43).
''' </summary>
<Collection("WTrgP")>
Public Class AkciiTests
    ''' <summary>
    ''' Collection fixture shared by every test in the "WTrgP" collection; it holds the data and the
    ''' log of executed SQL that the assertions search.
    ''' </summary>
    Private ReadOnly Sql As SqlStandIn
    ''' <summary>
    ''' Each message window text the program raises during VoEkran is added here. xUnit builds a new
    ''' class instance per test, so the list starts empty in every test.
    ''' </summary>
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Types Tekst into a field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        ' Focus comes first so that the later move away counts as leaving this control and its
        ' validation events fire.
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        Pole.Focus()
        Pole.Text = Tekst
        ' Moves forward to the next tab stop, looking into nested containers and wrapping at the
        ' end, so focus leaves Pole even when it is the last field.
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    ''' <summary>
    ''' Throws an InvalidCastException if the named control is not a Button, so a renamed or retyped
    ''' control fails loudly.
    ''' </summary>
    Private Shared Sub Klikni(ByVal Ekran As Form, ByVal Kopce As String)
        CType(SqlStandIn.Kontrola(Ekran, Kopce), Button).PerformClick()
    End Sub

    Private Shared Function Redovi(ByVal Ekran As Form, ByVal Mreza As String, ByVal ParamArray Koloni As String()) As String()
        ' The NasLstEd grid is addressed by column name and a 1-based row number, which is why the
        ' range starts at 1.
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, Mreza), WTrgP.NasLstEd)
        ' Joins the trimmed cells of each row with "|" in the order of Koloni. Rows whose cells
        ' are all blank become just pipes, such as "||" for three columns, trim to "" and are
        ' dropped.
        Return Enumerable.Range(1, Lista.Items.Count).Select(Function(r) String.Join("|", Koloni.Select(Function(k) Lista.Pole(k, r).Trim()))).
            Where(Function(s) s.Trim("|"c) <> "").ToArray()
    End Function

    ''' <summary>The rows of the report window the screen opened in the viewer (closed after reading).</summary>
    Private Shared Function Izvestaj(ByVal Red As Func(Of DataGridViewRow, String)) As String()
        ' Takes the most recently opened report window, so the caller must have just opened it and
        ' earlier ones must already be closed.
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        ' Single throws when the window has no viewer or more than one, which makes the test fail
        ' instead of reading the wrong control.
        Dim Viewer As CrystalDecisions.Windows.Forms.CrystalReportViewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
        ' The rows are turned into strings before the window closes, because the grid is disposed
        ' with it.
        Dim Rezultat As String() = Viewer.Controls.OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().Select(Red).ToArray()
        ' Closing removes the window from OpenForms, so the next Last() call finds the next report
        ' rather than this one.
        Izv.Close()
        Return Rezultat
    End Function

    ''' <summary>Runs a report screen in the viewer with the fields typed in order (a DateTimePicker
    ''' takes a date as yyyy-MM-dd): the rows as Red gives them; Pred runs on the screen before Prikazi.</summary>
    Private Function Pregled(Of T As Form)(ByVal Kod As String, ByVal Polinja As String(), ByVal Vrednosti As String(), ByVal Red As Func(Of DataGridViewRow, String),
                                          Optional ByVal Pred As Action(Of T) = Nothing) As String()
        ' Assigned inside the callback; it stays Nothing if VoEkran never runs it, and the
        ' assertion then fails on Nothing.
        Dim Rezultat As String() = Nothing
        Sql.VoEkran(Of T)(Poraki, SqlStandIn.Meni(Kod),
            Sub(p)
                ' Polinja and Vrednosti are parallel; a value array shorter than the field array
                ' throws an IndexOutOfRangeException here.
                For i As Integer = 0 To Polinja.Length - 1
                    Dim Pole As Control = SqlStandIn.Kontrola(p, Polinja(i))
                    ' A DateTimePicker has no usable Text entry, so its Value is set from the
                    ' parsed text, for example "2027-07-31" parsed by Date.Parse. Every other
                    ' field goes through Vnesi so that its validation runs.
                    If TypeOf Pole Is DateTimePicker Then CType(Pole, DateTimePicker).Value = Date.Parse(Vrednosti(i)) Else Vnesi(p, Polinja(i), Vrednosti(i))
                Next
                ' Pred sees the screen after all fields are filled, so it can override choices
                ' such as check boxes that typing may have changed.
                If Pred IsNot Nothing Then Pred(p)
                ' Selecting the preview option before pressing Prikazi sends the report to the
                ' viewer window that Izvestaj reads.
                CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                ' The rows are read inside the callback, while the screen and its report window
                ' are still open.
                Rezultat = Izvestaj(Red)
            End Sub)
        Return Rezultat
    End Function

    Private Shared Function Broj(ByVal r As DataGridViewRow, ByVal Kolona As String) As String
        ' CDec accepts whatever numeric type the cell holds, and "0.##" drops trailing zeros:
        ' 427.50 gives "427.5", 9.000 gives "9" and 703.00 gives "703". A DBNull cell makes CDec
        ' throw.
        Return CDec(r.Cells(Kolona).Value).ToString("0.##")
    End Function

    ''' <summary>
    ''' Field names paired position by position with the values in Jul: unit, start of period, end
    ''' of period.
    ''' </summary>
    Private Shared ReadOnly Akcii As String() = {"txtOrgEd", "txtOd", "txtDo"}
    Private Shared ReadOnly Jul As String() = {"43", "2027-07-01", "2027-07-31"}

    <Fact>
    Public Sub ZbirnaAkciskaProdazbaPoArtikli()
        ' Each report row becomes "article quantity amount" for comparison with the expected
        ' strings.
        Dim Rez As String() = Pregled(Of WTrgP.PodgProdPoAkcii)("a-zbpoart_akcii", Akcii, Jul,
            Function(r) r.Cells("Sifra_Art").Value & " " & Broj(r, "Kolic") & " " & Broj(r, "Iznos"))
        ' The report must run without raising any message window.
        Assert.Empty(Poraki)
        ' Coffee 6 + 3 at 50, biscuits 3 + 2 at 58, 5 % off; the 2 coffee outside the promotion are left out.
        Assert.Equal({"004301 9 427.5", "004302 5 275.5"}, Rez)
        ' Checks that the screen passes empty article filters as NULL and the unit as a number.
        Assert.Contains("EXEC sp_AkciiPromo_ZbirenPoArt @Sifra_Art_Osnoven=NULL, @Sifra_Art_Paket=NULL, @Sifra_OE=43", Sql.Log())
    End Sub

    <Fact>
    Public Sub AkciskaProdazbaPoPaketi()
        Dim Rez As String() = Pregled(Of WTrgP.PodgProdPoAkcii)("a-preglprod_akcii", Akcii, Jul,
            Function(r) r.Cells("Sifra_Art_Paket").Value & " " & Broj(r, "Br_Paketi") & " " & Broj(r, "Iznos"))
        Assert.Empty(Poraki)
        ' The package total is the sum of both article amounts: 427.5 + 275.5 = 703.
        Assert.Equal({"004309 5 703"}, Rez)
        Assert.Contains("EXEC sp_AkciiPromo_ZbirenPoPaket", Sql.Log())
    End Sub

    <Fact>
    Public Sub DetalenPregledNaAkciskataProdazba()
        Dim Rez As String() = Pregled(Of WTrgP.PodgProdPoAkcii)("a-detpregl_akcii", {"txtArtOd", "txtOrgEd", "txtOd", "txtDo"}, {"004302", "43", "2027-07-01", "2027-07-31"},
            Function(r) r.Cells("Broj_Dok").Value & " " & r.Cells("Sifra_Art_Paket").Value & " " & Broj(r, "Kolic") & " " & Broj(r, "Iznos"))
        Assert.Empty(Poraki)
        ' Each invoice line is 58 less 5 % per piece: 3 × 55.1 = 165.3 and 2 × 55.1 = 110.2.
        Assert.Equal({"1 004309 3 165.3", "2 004309 2 110.2"}, Rez)
        ' The typed starting article is passed quoted, as a text parameter.
        Assert.Contains("EXEC sp_AkciiPromo_DetalenPregled @Sifra_Art_Osnoven='004302'", Sql.Log())
    End Sub

    <Fact>
    Public Sub KontrolenPregledGiNaogjaOdstapuvanjata()
        ' The first field is the document type, here 10, which reaches the procedure as
        ' @Sifra_Dok.
        Dim Rez As String() = Pregled(Of WTrgP.PodgProdPoAkcii)("a-kontr_akcii", {"txtSifraDok", "txtOrgEd", "txtOd", "txtDo"}, {"10", "43", "2027-07-01", "2027-07-31"},
            Function(r) r.Cells("Broj_Dok").Value & " " & r.Cells("Sifra_Art").Value & " " & Broj(r, "Kolic") & " " & Broj(r, "Ocek_Kolic"))
        Assert.Empty(Poraki)
        ' Invoice 2 sold two packages with 3 coffee where 4 belong.
        Assert.Equal({"2 004301 3 4"}, Rez)
        Assert.Contains("EXEC sp_AkciiPromo_Kontrolen @Sifra_Art_Osnoven=NULL, @Sifra_Dok=10", Sql.Log())
    End Sub

    <Fact>
    Public Sub PresmetkaNaAkciskiotRabat()
        ' Receives the screen's message panel text after the second run.
        Dim Poraka As String = Nothing
        Sql.VoEkran(Of WTrgP.ObrPresmAkcRabat)(Poraki, SqlStandIn.Meni("a-presmakcrabat"),
            Sub(e)
                ' Without a unit the screen says so.
                Klikni(e, "cmdObrabotka")
                Vnesi(e, "txtSifra_Oe", "43")
                CType(SqlStandIn.Kontrola(e, "txtDatOd"), DateTimePicker).Value = New Date(2027, 8, 1)
                CType(SqlStandIn.Kontrola(e, "txtDatDo"), DateTimePicker).Value = New Date(2027, 8, 31)
                Klikni(e, "cmdObrabotka")
                ' TekstPoraki is read before VoEkran closes the screen.
                Poraka = SqlStandIn.Kontrola(e, "TekstPoraki").Text
            End Sub)
        ' Only the first line of each message is compared, so any detail after a line feed does
        ' not matter. Exactly one message is expected: the refusal from the first press.
        Assert.Equal({"Vnesete Organizaciona edinica"}, Poraki.Select(Function(p) p.Split(ChrW(10))(0)).ToArray())
        ' Cleared so that the report run below starts with no messages carried over.
        Poraki.Clear()
        ' A fragment of the completion text in the message panel shows that the run finished.
        Assert.Contains("zavr", Poraka)
        ' Invoice 3 of 5.8. now carries the promotion's 5 %.
        Dim Rez As String() = Pregled(Of WTrgP.PodgProdPoAkcii)("a-detpregl_akcii", Akcii, {"43", "2027-08-01", "2027-08-31"},
            Function(r) r.Cells("Sifra_Art").Value & " " & Broj(r, "Uces") & " " & Broj(r, "Iznos"))
        ' The amounts are 100 and 58 less the 5 % now applied.
        Assert.Equal({"004301 5 95", "004302 5 55.1"}, Rez)
        Assert.Contains("EXEC sp_AkciiPromo_tlk_Zapisi @Sifra_Oe='43'", Sql.Log())
    End Sub

    ''' <summary>Opens the report screen, runs Pred on it and presses Prikazi (for the screen's own messages).</summary>
    Private Sub Prikazi(Of T As Form)(ByVal Kod As String, ByVal Pred As Action(Of T))
        ' Unlike Pregled, this reads no rows; it only provokes the screen's own validation
        ' messages, which land in Poraki.
        Sql.VoEkran(Of T)(Poraki, SqlStandIn.Meni(Kod),
            Sub(p)
                ' Pred fills whatever partial input the case needs before the preview is asked
                ' for.
                Pred(p)
                CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
            End Sub)
    End Sub

    ''' <summary>Runs Rabota on the screen of the menu code; every window the program shows is written down in Poraki.</summary>
    Private Sub VoMaska(ByVal Kod As String, ByVal Rabota As Action(Of Form))
        ' The screen is opened directly through MeniAktSite.MeniAkt rather than by menu code; the
        ' third argument presses KopceDA on each MsgKraj window VoEkran passes to it.
        Sql.VoEkran(Of WTrgP.MsgKraj)(Poraki, Sub()
                                                  Dim Maska As Form = WTrgP.MeniAktSite.MeniAkt(Kod, "", "", "", Nothing, Nothing)
                                                  Rabota(Maska)
                                                  ' Closing the screen inside the callback ends its
                                                  ' work before VoEkran returns.
                                                  Maska.Close()
                                              End Sub, Sub(m) Klikni(m, "KopceDA"))
    End Sub

    <Fact>
    Public Sub KategoriskaAsortimanLista()
        ' a-katasortlista: list 43 with the same row twice is refused; with one row (group 001, coffee) saved
        ' and typed again it shows the row with the stored names.
        Dim Posle As String() = Nothing
        VoMaska("a-katasortlista", Sub(m)
                                       Vnesi(m, "txtBrojLista", "43")
                                       Dim Lista = CType(SqlStandIn.Kontrola(m, "lstKatListi"), WTrgP.NasLstEd)
                                       ' The grid is emptied first so that only the rows added
                                       ' here are submitted.
                                       Lista.BrisiLista()
                                       Lista.DodajRedica({"001", "", "004301", "", "1"})
                                       ' The same group and article a second time, with a
                                       ' different running number, is what makes the save refuse
                                       ' the list.
                                       Lista.DodajRedica({"001", "", "004301", "", "2"})
                                       Klikni(m, "cmdPotv")
                                       ' Emptied again so that the second save holds the single
                                       ' valid row.
                                       Lista.BrisiLista()
                                       Lista.DodajRedica({"001", "", "004301", "", "1"})
                                       Klikni(m, "cmdPotv")
                                       ' Typing the list number again makes the screen reload the
                                       ' list from what was saved, filling in the names.
                                       Vnesi(m, "txtBrojLista", "43")
                                       Posle = Redovi(m, "lstKatListi", "sif1", "ime1", "sif2", "ime2", "rbr")
                                   End Sub)
        ' The only message is the refusal of the duplicate row, so the second save raised none.
        Assert.Single(Poraki)
        ' The names are not typed by the test; they come back from the stored data.
        Assert.Equal({"001|Prehrana|004301|Kafe 200g|1"}, Posle)
        Assert.Contains("EXEC sp_ZacuvajKatAsortListi @Broj_ALista=43, @Sifra1='001', @Sifra2='004301', @Reden_broj=1", Sql.Log())
    End Sub

    ' Packaging (seed 95-isporaki.sql): unit 95 gave buyer 000096 10 crates 009501 on 5.5.2027 (146/1), 4 came back on 9.5 (147/1).
    <Fact>
    Public Sub ZbirenPregledNaAmbalazataKajKupuvacite()
        ' Customer, packaging code and the date up to which the balance is taken.
        Dim Rez As String() = Pregled(Of WTrgP.PodgPreglAmb)("a-zbpr_ambkup", {"txtKom", "txtAmb", "txtOd"}, {"000096", "009501", "2027-05-31"},
            Function(r) r.Cells("Sifra_Kup").Value & " " & r.Cells("Sifra_Amb").Value & " " & Broj(r, "Izlez") & " " & Broj(r, "Vlez") & " " & Broj(r, "SostAmb"))
        Assert.Empty(Poraki)
        ' 10 crates issued and 4 returned leave a balance of 6.
        Assert.Equal({"000096 009501 10 4 6"}, Rez)
        Assert.Contains("EXEC sp_Pregl_Ambalaza_KupDob @Sifra_Kup='000096'", Sql.Log())
    End Sub

    <Fact>
    Public Sub SostojbaNaAmbalazataPoOrganizacioniEdinici()
        ' The balance report is read first; a second run then checks the refusal.
        Dim Rez As String() = Pregled(Of WTrgP.PodgPreglAmb)("a-sost_amboe", {"txtOrgEd", "txtAmb", "txtOd"}, {"95", "009501", "2027-05-31"},
            Function(r) r.Cells("Sifra_OE").Value & " " & r.Cells("Sifra_Amb").Value & " " & Broj(r, "Izlez") & " " & Broj(r, "Vlez") & " " & Broj(r, "SostAmb"))
        Assert.Empty(Poraki)
        ' Without a unit or group the screen says so.
        Prikazi(Of WTrgP.PodgPreglAmb)("a-sost_amboe", Sub(p) Vnesi(p, "txtAmb", "009501"))
        ' Exactly one message: the refusal from the second run. The first run added none.
        Assert.Single(Poraki)
        Assert.Equal({"95 009501 10 4 6"}, Rez)
        Assert.Contains("EXEC sp_Pregl_Ambalaza_OE", Sql.Log())
    End Sub

    <Fact>
    Public Sub KarticaNaAmbalazataPoOrganizacionaEdinica()
        ' The period starts after the issue document, so that document appears only as the
        ' previous balance, not as a row.
        Dim Rez As String() = Pregled(Of WTrgP.PodgPreglAmb)("a-kart_amboe", {"txtOrgEd", "txtAmb", "txtOd", "txtDo"}, {"95", "009501", "2027-05-06", "2027-05-31"},
            Function(r) r.Cells("Sifra_Dok").Value & "/" & r.Cells("Broj_Dok").Value & " " & r.Cells("Sifra_Kup").Value & " " & Broj(r, "Zadolz") & " " & Broj(r, "Razdolz") & " " & Broj(r, "PrethZadolz"))
        Assert.Empty(Poraki)
        ' Without a packaging code the screen says so.
        Prikazi(Of WTrgP.PodgPreglAmb)("a-kart_amboe", Sub(p) Vnesi(p, "txtOrgEd", "95"))
        Assert.Single(Poraki)
        ' Only the return row is listed: 0 charged, 4 discharged, with the earlier 10 carried as
        ' previous balance.
        Assert.Equal({"147/1 000096 0 4 10"}, Rez)
        Assert.Contains("EXEC sp_Kart_Ambalaza_OE @VkluciAmbOdDok=", Sql.Log())
    End Sub

    <Fact>
    Public Sub AnalitikaNaAmbalazata()
        ' A customer analysis over the whole month lists both the issue and the return document.
        Dim Rez As String() = Pregled(Of WTrgP.PodgPreglAmb)("a-anal_amb", {"txtKom", "txtOd", "txtDo"}, {"000096", "2027-05-01", "2027-05-31"},
            Function(r) r.Cells("Sifra_Dok").Value & "/" & r.Cells("Broj_Dok").Value & " " & r.Cells("Sifra_Amb").Value & " " & Broj(r, "Zadolz") & " " & Broj(r, "Razdolz"))
        Assert.Empty(Poraki)
        Assert.Equal({"146/1 009501 10 0", "147/1 009501 0 4"}, Rez)
        ' The customer kind reaches the procedure as 'K', with the customer code quoted.
        Assert.Contains("EXEC sp_AnalStaAmbal @KupDob='K', @Sifra_Kup='000096'", Sql.Log())
    End Sub

    Private Shared Sub VnesiRed(ByVal Ekran As Form, ByVal Mreza As String, ByVal Red As Integer, ByVal Koloni As String(), ByVal Polinja As String(), ByVal Vrednosti As String())
        ' Each Koloni entry is paired with the editor control named at the same position in
        ' Polinja.
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, Mreza), WTrgP.NasLstEd)
        For i As Integer = 0 To Koloni.Length - 1
            ' Moving to the cell first binds the editor control to that row and column before its
            ' text is set.
            Lista.OdiNaRedicaKolona(Red, Koloni(i))
            ' Writes into the editor control, not the grid cell, so the screen takes the value
            ' through its own editing path.
            SqlStandIn.Kontrola(Ekran, Polinja(i)).Text = Vrednosti(i)
        Next
        ' Ends on row 1, first column, so the cursor leaves the last cell written as it left the
        ' earlier ones.
        Lista.OdiNaRedicaKolona(1, Koloni(0))
    End Sub

    Private Shared Sub VnesiDatum(ByVal Ekran As Form, ByVal Ime As String, ByVal Datum As Date)
        ' Throws if the control is not a DatumTextBox, since only that type has the Value set
        ' here.
        Dim Pole = CType(SqlStandIn.Kontrola(Ekran, Ime), WTrgP.DatumTextBox)
        Pole.Focus()
        ' The date is set through Value, so no text format is involved.
        Pole.Value = Datum
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    <Fact>
    Public Sub RutaZaDatumSeZacuvuvaIPovtornoOtvora()
        Dim Posle As String() = Nothing
        Sql.VoEkran(Of WTrgP.MaskRutiZaDatum)(Poraki, SqlStandIn.Meni("a-rutizadatum"),
            Sub(m)
                ' Salesman 71 on 12.7.2027: two clients in visiting order.
                Vnesi(m, "txtSifra_Pat", "71")
                VnesiDatum(m, "txtDatum", New Date(2027, 7, 12))
                ' Row numbers are 1-based; customer 000002 goes first, then 000001, which sets the
                ' visiting order.
                VnesiRed(m, "lstRutiPlan", 1, {"sifkup"}, {"txtSifra_Kup"}, {"000002"})
                VnesiRed(m, "lstRutiPlan", 2, {"sifkup"}, {"txtSifra_Kup"}, {"000001"})
                Klikni(m, "cmdPotv")
                ' Salesman and date are typed again so the screen reloads the saved route.
                Vnesi(m, "txtSifra_Pat", "71")
                VnesiDatum(m, "txtDatum", New Date(2027, 7, 12))
                ' Each reloaded row carries its running number, customer and the stored name and
                ' address.
                Posle = Redovi(m, "lstRutiPlan", "rbr", "sifkup", "imekup", "adresa")
                ' A stored route takes no rows from another one: the screen says so.
                Klikni(m, "cmdPrevzDrRutaZaDatum")
            End Sub)
        ' Exactly one message: the refusal to take rows from another route into a stored one.
        Assert.Single(Poraki)
        Assert.Equal({"1|000002|Dobavuvac|Ulica 2", "2|000001|Kupuvac|Ulica 1"}, Posle)
        ' The date parameter is matched only up to the day, so whatever time part follows does not
        ' matter.
        Assert.Contains("EXEC sp_ZacuvajRutiZaDatum @Sifra_Pat='71', @Datum='2027-07-12", Sql.Log())
    End Sub

    ' Salesman 71's route of 10.7.2027 (seed): 000001, who got invoice 43/10/1 that day, and 000002.
    <Fact>
    Public Sub PregledNaRutite()
        ' The period ends after the route day, so the seeded route falls inside it.
        Dim Rez As String() = Pregled(Of WTrgP.PodgRuti)("a-preglruti", {"txtSifra_Pat", "txtDatOd", "txtDatDo"}, {"71", "2027-07-01", "2027-07-11"},
            Function(r) CDate(r.Cells("Datum").Value).ToString("dd.MM") & " " & r.Cells("Rbr").Value & " " & r.Cells("Sifra_Kup").Value,
            Sub(p) CType(SqlStandIn.Kontrola(p, "chSiteDatumi"), CheckBox).Checked = False)
        Assert.Empty(Poraki)
        Assert.Equal({"10.07 1 000001", "10.07 2 000002"}, Rez)
        Assert.Contains("EXEC sp_PreglRuti @Sifra_Pat='71'", Sql.Log())
    End Sub

    <Fact>
    Public Sub DetalenPregledNaPosetitePoRuti()
        Dim Rez As String() = Pregled(Of WTrgP.PodgRuti)("a-detalruti", {"txtSifra_Pat", "txtDatOd", "txtDatDo"}, {"71", "2027-07-01", "2027-07-11"},
            Function(r) r.Cells("Sifra_Kup").Value & " " & r.Cells("Poseten").Value & " " & Broj(r, "Iznos"))
        Assert.Empty(Poraki)
        ' Visited and not visited are shown by the program's own marks, D and N. Only the visited
        ' customer has an amount from that day's invoice.
        Assert.Equal({"000001 D 560.3", "000002 N 0"}, Rez)
        Assert.Contains("EXEC sp_Pregl_DetalRuti @Sifra_Pat='71'", Sql.Log())
    End Sub

    <Fact>
    Public Sub PeriodicenPregledNaPosetite()
        Dim Rez As String() = Pregled(Of WTrgP.PodgRuti)("a-periodruti", {"txtSifra_Pat", "txtDatOd", "txtDatDo"}, {"71", "2027-07-01", "2027-07-11"},
            Function(r) CDate(r.Cells("Datum").Value).ToString("dd.MM") & " " & r.Cells("Planirani").Value & " " & r.Cells("Poseteni").Value & " " & Broj(r, "Proc_Poseta"))
        Assert.Empty(Poraki)
        ' 2 planned visits and 1 made give 1 / 2 = 50 %.
        Assert.Equal({"10.07 2 1 50"}, Rez)
        Assert.Contains("EXEC sp_Pregl_PeriodRutiPoDatum @Sifra_Pat='71'", Sql.Log())
    End Sub

    ''' <summary>The rows of the grid report window (output "G"), as Koloni joined by blanks (closed after reading).</summary>
    Private Shared Function RedoviNaPregled(ByVal ParamArray Koloni As String()) As String()
        ' Like Izvestaj, this takes the newest report window, and it closes it after reading.
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
        ' The rows come through the grid's CurrencyManager, so their order and filtering are the
        ' ones the grid shows.
        Dim Redovi As String() = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of System.Data.DataRowView)().
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Convert.ToString(r(k))))).Where(Function(r) Not r.StartsWith(" ")).ToArray()
        Izv.Close()
        Return Redovi
    End Function

    ' The van 004340 (chassis ZCFC43000): received by unit 43 on 8.7.2027 (20/1), sold to 000001 on 20.7 (10/4).
    <Fact>
    Public Sub AnalitikaNaDokumentiZaVozila()
        ' Unit and period; unchecking the all option below keeps the report to unit 43.
        Dim Rez As String() = Pregled(Of WTrgP.PodgAnalVozila)("a-analvoz", {"txtOrgEd", "txtOd", "txtDo"}, {"43", "2027-07-01", "2027-07-31"},
            Function(r) r.Cells("Sifra_Dok").Value & "/" & r.Cells("Broj_Dok").Value & " " & r.Cells("Sifra_Kup").Value & " " & r.Cells("KontrSer").Value & " " & Broj(r, "Iznos"),
            Sub(p) CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = False)
        Assert.Empty(Poraki)
        ' The receipt is listed before the sale. The supplier and customer codes differ while the
        ' chassis number is the same.
        Assert.Equal({"20/1 000002 ZCFC43000 1500000", "10/4 000001 ZCFC43000 1800000"}, Rez)
        Assert.Contains("EXEC sp_AnalDokVozila @KoiOE=NULL, @Sifra_OE=43", Sql.Log())
    End Sub

    <Fact>
    Public Sub KarticaNaVoziloto()
        Dim Rez As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgAnalVozila)(Poraki, SqlStandIn.Meni("a-kart-voz"),
            Sub(p)
                ' The vehicle is chosen by chassis number alone.
                Vnesi(p, "txtKontrSer", "ZCFC43000")
                ' Checking the all option makes the report cover every unit.
                CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = True
                Klikni(p, "cmdPrikazi")
                Rez = RedoviNaPregled("Sifra_OE", "Sifra_Dok", "Broj_Dok", "VlIzl", "Sifra_Kup")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"43 20 1 V 000002", "43 10 4 I 000001"}, Rez)
        Assert.Contains("@KontrSer='ZCFC43000'", Sql.Log())
    End Sub

    <Fact>
    Public Sub PregledNaVozilata()
        ' This period is a full month, so with day and month swapped the range still takes in the
        ' receipt.
        Dim Rez As String() = Pregled(Of WTrgP.PodgPreglVozila)("a-preglvozila", {"txtDatOd", "txtDatDo"}, {"2027-07-07", "2027-08-07"},
            Function(r) r.Cells("Sifra_Art").Value & " " & r.Cells("BrSasija").Value & " " & r.Cells("ImeKup").Value & " " & CDate(r.Cells("Datum_Vlez").Value).ToString("dd.MM"))
        Assert.Empty(Poraki)
        ' The screen sends its dates as text, which the program reads day and month swapped here: 7.7 and 8.8 read alike.
        Assert.Equal({"004340 ZCFC43000 Dobavuvac 08.07"}, Rez)
        Assert.Contains("EXEC sp_PregledNaVozila @DatumOd=", Sql.Log())
    End Sub

    ' Project 004300: order 43/55/1 agreed 2 vans at 1800000; the van was received (20/1) and one sold (10/4).
    <Fact>
    Public Sub RealizacijaNaProektot()
        ' The grid report is read inside the callback, while the report window is still open.
        Dim Rez As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgRealProekt)(Poraki, SqlStandIn.Meni("a-real-proekt"),
            Sub(p)
                Vnesi(p, "txtProekt", "004300")
                Klikni(p, "cmdPrikazi")
                Rez = RedoviNaPregled("Sifra_Dok", "Broj_Dok", "Vlez", "Izlez")
            End Sub)
        Assert.Empty(Poraki)
        ' The amounts arrive as decimal text with a fractional part, so each numeric token is
        ' rounded to a whole number with format "0" before comparing; other tokens stay as they
        ' are.
        Assert.Equal({"20 1 1500000 0", "10 4 0 1800000"}, Rez.Select(Function(r) String.Join(" ", r.Split(" "c).Select(Function(b) If(IsNumeric(b), CDec(b).ToString("0"), b)))).ToArray())
        Assert.Contains("EXEC sp_RealProekt", Sql.Log())
    End Sub

    <Fact>
    Public Sub DogovorenoNasprotiRealiziranoPoProekt()
        Dim Rez As String() = Nothing, Spec As String() = Nothing
        ' The first run has no project typed and must raise exactly one message.
        Sql.VoEkran(Of WTrgP.PodgProekti)(Poraki, SqlStandIn.Meni("a-pregl-dog-realiz"),
            Sub(p)
                ' Without a project the screen says so.
                Klikni(p, "cmdPrikazi")
                Vnesi(p, "txtBrProekt", "4300")
                CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = True
                Klikni(p, "cmdPrikazi")
                Rez = RedoviNaPregled("Broj_Proekt", "Dog_Kolic", "Real_Kolic", "Ostanato_Kolic")
            End Sub)
        Assert.Equal(1, Poraki.Count)
        ' The one message must ask for the project number.
        Assert.Contains("Vnesete broj na proekt", Poraki(0))
        Poraki.Clear()
        ' The second screen runs with the all option checked and no project, and must raise no
        ' message.
        Sql.VoEkran(Of WTrgP.PodgProekti)(Poraki, SqlStandIn.Meni("a-spec-dog-realiz"),
            Sub(p)
                CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = True
                Klikni(p, "cmdPrikazi")
                Spec = RedoviNaPregled("Broj_Proekt", "Dog_Iznos", "Real_Iznos", "Proc_Real")
            End Sub)
        Assert.Empty(Poraki)
        ' Numeric tokens are reformatted with "0.##" so that trailing zeros do not matter, for
        ' example 2.0000 gives "2".
        Dim Celi = Function(r As String) String.Join(" ", r.Split(" "c).Select(Function(b) If(IsNumeric(b), CDec(b).ToString("0.##"), b)))
        ' 2 vans agreed, 1 delivered, 1 remaining.
        Assert.Equal({"4300 2 1 1"}, Rez.Select(Celi).ToArray())
        ' 2 × 1800000 = 3600000 agreed, 1800000 realized, 1800000 / 3600000 = 50 %.
        Assert.Equal({"4300 3600000 1800000 50"}, Spec.Select(Celi).ToArray())
        Assert.Contains("EXEC sp_Situacija_Dogovoreno_Realizirano @Broj_Proekt=4300", Sql.Log())
    End Sub

    <Fact>
    Public Sub RabotenKalendarSeZacuvuvaIPovtornoOtvora()
        ' a-rabkalendar: 15.7.2027 without a mark is refused; marked "n", saved (as "N"), the day typed again shows it.
        Dim Procitano As String = Nothing
        VoMaska("a-rabkalendar", Sub(m)
                                     ' A date with no mark typed must be refused when confirmed.
                                     VnesiDatum(m, "txtDatum", New Date(2027, 7, 15))
                                     Klikni(m, "cmdPotv")
                                     ' The mark is typed in lower case; reading it back below
                                     ' shows it stored in upper case.
                                     Vnesi(m, "txtSto", "n")
                                     Klikni(m, "cmdPotv")
                                     ' Typing the date again reloads the saved day into txtSto.
                                     VnesiDatum(m, "txtDatum", New Date(2027, 7, 15))
                                     Procitano = SqlStandIn.Kontrola(m, "txtSto").Text
                                 End Sub)
        ' The only message is the refusal of the unmarked day.
        Assert.Single(Poraki)
        Assert.Equal("N", Procitano)
        Assert.Contains("EXEC SP_ZacuvajRabKalendar @Datum='2027-07-15", Sql.Log())
    End Sub

    <Fact>
    Public Sub ProdazbaNaVozila()
        Dim Rez As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgProdVozilaCD)(Poraki, SqlStandIn.Meni("a-prod-vozila"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "43")
                ' Checking the all option before choosing the layout.
                CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = True
                ' Detailed by unit (none of the three other layouts).
                CType(SqlStandIn.Kontrola(p, "optSumaren"), RadioButton).Checked = False
                Klikni(p, "cmdPrikazi")
                Rez = RedoviNaPregled("Sifra_Dok", "Broj_Dok", "Sifra_Kup", "KontrSer")
            End Sub)
        Assert.Empty(Poraki)
        ' Only the sale document appears; the receipt is not a sale.
        Assert.Equal({"10 4 000001 ZCFC43000"}, Rez)
        Assert.Contains("EXEC sp_prod_vozila_cd @Sifra_OE='43'", Sql.Log())
    End Sub

    <Fact>
    Public Sub VozilaPoBrojNaPotvrda()
        Dim Rez As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgPrPoBrPotvrda)(Poraki, SqlStandIn.Meni("a-preg-po-brpotv"),
            Sub(p)
                ' The confirmation number range is compared as text, and PS-43 falls between PS-40
                ' and PS-49.
                Vnesi(p, "txtBrDokOd", "PS-40")
                Vnesi(p, "txtBrDokDo", "PS-49")
                CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = True
                Klikni(p, "cmdPrikazi")
                Rez = RedoviNaPregled("PotvrdaSoobr", "KontrSer", "Sifra_Dok", "Broj_Dok", "Sifra_Kup")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"PS-43 ZCFC43000 10 4 000001"}, Rez)
        Assert.Contains("EXEC sp_PregledPoBrojNaPotvrda", Sql.Log())
    End Sub

    <Fact>
    Public Sub PregledNaKolicinskiotRabat()
        ' A screen with no parameters: the empty arrays make the field loop do nothing, so only
        ' the preview is asked for.
        Dim Rez As String() = Pregled(Of WTrgP.PodgBezParam)("a-preg_kol_rab", {}, {},
            Function(r) r.Cells("Sifra_oe").Value & " " & r.Cells("Imeorg").Value)
        Assert.Empty(Poraki)
        ' The two columns are read by their generic names Sifra_oe and Imeorg, while the rows hold
        ' quantity bands and their discount rates.
        Assert.Equal({"10-49 2 %", "50-99999 5 %"}, Rez)
        Assert.Contains("EXEC sp_Matic_Pregled @Tabela='Usl_KolRab_Fra'", Sql.Log())
    End Sub

    <Fact>
    Public Sub PopisNaAmbalazataKajKupuvacot()
        ' a-popis_amb: unit 43's 10 crates at buyer 000001 (43/146/1) are written off on a new document of
        ' type 146; run again, nothing is left to write off. Without a buyer the screen says so.
        Dim BezKupuvac As String = "", Prv As String = "", Vtor As String = ""
        Sql.VoEkran(Of WTrgP.ObrPopisAmbalaza)(Poraki, SqlStandIn.Meni("a-popis_amb"),
            Sub(e)
                Vnesi(e, "txtOrgEd", "43")
                ' Runs before any buyer is typed; the panel must show some text, but not the
                ' message of a written document.
                Klikni(e, "cmdObrabotka")
                BezKupuvac = SqlStandIn.Kontrola(e, "TekstPoraki").Text
                Vnesi(e, "txtSifKup", "000001")
                ' The buyer kind K is typed next to the buyer code.
                Vnesi(e, "txtKupDob", "K")
                VnesiDatum(e, "txtDatum", New Date(2027, 7, 31))
                Klikni(e, "cmdObrabotka")
                ' After the first write-off run, the panel must report the new document.
                Prv = SqlStandIn.Kontrola(e, "TekstPoraki").Text
                ' The panel is cleared so that Vtor holds only the second run's text.
                SqlStandIn.Kontrola(e, "TekstPoraki").Text = ""
                ' With the 10 crates already written off, nothing is left, so no document is
                ' written.
                Klikni(e, "cmdObrabotka")
                Vtor = SqlStandIn.Kontrola(e, "TekstPoraki").Text
            End Sub)
        ' Every outcome is reported in the screen's panel, so no message window may appear.
        Assert.Empty(Poraki)
        Assert.NotEqual("", BezKupuvac)
        Assert.DoesNotContain("Vnesen", BezKupuvac)
        Assert.Contains("Vnesen dok.", Prv)
        Assert.Contains("Ne e vnesen dokument", Vtor)
        Assert.Contains("EXEC sp_ZacuvajStaAmbal @DokrId=", Sql.Log())
        ' The write-off books the crates as a negative quantity, -10, against buyer 000001's 10
        ' crates.
        Assert.Contains("@Sifra_Amb='009501', @Sifra_GAmb=NULL, @Kolic=-10", Sql.Log())
    End Sub
End Class
