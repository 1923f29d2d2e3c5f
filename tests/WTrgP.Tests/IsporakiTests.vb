' Drives WTrgP's delivery, collective-invoice, order-status, buyer-blocking, packaging,
' consignment and planning screens through the shared SqlStandIn fixture, opening each screen by
' its menu code. Each test checks what the screen shows and the stored-procedure calls written to
' Sql.Log(). Small helpers type into fields (Vnesi, Period), press buttons (Klikni), read NasLstEd
' grids as pipe-joined rows (Redovi) and read the report viewer's grid (Izvestaj, through
' Pregled). Status, Blokada and TransportenNalog each wrap one screen so a test can run it several
' times in a row. The fixture's data is shared, so some assertions accept the result whether or
' not another test changed it first.
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Deliveries and collective invoices (seed 95-isporaki.sql): carriers put on the
''' delivery notes of unit 95, collective invoices formed from them, reviewed and taken apart.
''' </summary>
<Collection("WTrgP")>
Public Class IsporakiTests
    ''' <summary>
    ''' xUnit passes in the WTrgP collection's shared fixture; every test of the collection works on
    ''' the same data through it.
    ''' </summary>
    Private ReadOnly Sql As SqlStandIn
    ''' <summary>
    ''' Filled through VoEkran with the texts of windows that open beside a screen. xUnit builds a
    ''' new instance for each test, so each test starts with an empty list.
    ''' </summary>
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Types Tekst into a field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        ' Kontrola finds the field by its control name on the given form, including controls
        ' inside containers.
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        Pole.Focus()
        Pole.Text = Tekst
        ' Arguments are forward, tab stops only, nested controls, and wrap. Focus therefore goes
        ' to the next tab stop, even past the last control, so the field is always left.
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    ''' <summary>
    ''' Sets the two pickers' values directly, with no focus change, so only handlers reacting to
    ''' the value change see them. TransportenNalog's Datum lambda instead focuses each picker and
    ''' moves on.
    ''' </summary>
    Private Shared Sub Period(ByVal Ekran As Form, ByVal Od As String, ByVal Do_ As String, ByVal OdDatum As Date, ByVal DoDatum As Date)
        CType(SqlStandIn.Kontrola(Ekran, Od), DateTimePicker).Value = OdDatum
        CType(SqlStandIn.Kontrola(Ekran, Do_), DateTimePicker).Value = DoDatum
    End Sub

    Private Shared Sub Klikni(ByVal Ekran As Form, ByVal Kopce As String)
        CType(SqlStandIn.Kontrola(Ekran, Kopce), Button).PerformClick()
    End Sub

    ''' <summary>The grid's rows as "col1|col2|..." of the given columns.</summary>
    Private Shared Function Redovi(ByVal Ekran As Form, ByVal Mreza As String, ByVal ParamArray Koloni As String()) As String()
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, Mreza), WTrgP.NasLstEd)
        Return Enumerable.Range(1, Lista.Items.Count).Select(Function(r) String.Join("|", Koloni.Select(Function(k) Lista.Pole(k, r).Trim()))).
            Where(Function(s) s.Trim("|"c) <> "").ToArray()
    End Function

    ''' <summary>
    ''' Shared, so it holds the header of the last report read by any test until the next Izvestaj
    ''' call overwrites it. An assertion on it must come right after the report it concerns.
    ''' </summary>
    Private Shared Zaglavie As String = ""

    ''' <summary>The rows of the report window the screen opened in the viewer (closed after reading); its
    ''' header and parameters are kept in Zaglavie.</summary>
    Private Shared Function Izvestaj(ByVal Red As Func(Of DataGridViewRow, String)) As String()
        ' Last() takes the newest report window in OpenForms. Closing each one after reading keeps
        ' an earlier report from being picked up by the next call.
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Viewer As CrystalDecisions.Windows.Forms.CrystalReportViewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
        Zaglavie = String.Join(vbLf, Viewer.Controls.OfType(Of Label)().Select(Function(l) l.Text))
        ' Single() fails the test if the viewer holds no grid or more than one. Each row is turned
        ' into text by the caller's Red function.
        Dim Rezultat As String() = Viewer.Controls.OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().Select(Red).ToArray()
        Izv.Close()
        Return Rezultat
    End Function

    <Fact>
    Public Sub PrevoznikotSeStavaNaIspratniciteIGiNaogjaOznaceni()
        Dim BezPrev As String() = Nothing, Oznaceni As String() = Nothing, Ostanati As String() = Nothing
        Sql.VoEkran(Of WTrgP.ObrZbMarkPrev)(Poraki, SqlStandIn.Meni("a-zb-mark-prev"),
            Sub(e)
                ' Set without focusing or leaving the field, so no Leave or Validated handler of
                ' the unit field runs here.
                SqlStandIn.Kontrola(e, "txtSifOe").Text = "95"
                Vnesi(e, "txtSifDok", "140")
                Period(e, "txtDatumPrev", "txtDatPrevDo", New Date(2027, 5, 1), New Date(2027, 5, 31))
                Klikni(e, "cmdRaspr")
                ' Read before any carrier is put on, so each row's middle (carrier) cell is still
                ' blank.
                BezPrev = Redovi(e, "MojList", "oedokbroj", "sifprev", "iznos")
                ' The carrier typed here is checked later through the stored name that comes back
                ' with each marked row.
                Vnesi(e, "txtSifraPrevStavi", "000001")
                ' "+" on each row puts the carrier typed above on it.
                Dim Lista = CType(SqlStandIn.Kontrola(e, "MojList"), WTrgP.NasLstEd)
                ' For each of the first two rows, the carrier cell and the "+" cell are visited in
                ' turn, and their editor boxes are filled.
                For r As Integer = 1 To 2
                    Lista.OdiNaRedicaKolona(r, "sifprev")
                    SqlStandIn.Kontrola(e, "txtSifPrev").Text = "000001"
                    Lista.OdiNaRedicaKolona(r, "plus")
                    SqlStandIn.Kontrola(e, "txtPlus").Text = "+"
                Next
                ' Moving away once more after row 2's "+" means every value typed into an editor
                ' box is followed by a move to another cell, just as for row 1.
                Lista.OdiNaRedicaKolona(1, "plus")
                Klikni(e, "cmdObrabotka")
                ' After processing, the proposal holds no notes without a carrier, so this list
                ' must be empty.
                Ostanati = Redovi(e, "MojList", "oedokbroj")
                ' Reopened: the marked ones with their carrier.
                Klikni(e, "cmdSiteMarkirani")
                ' The marked notes come back carrying the carrier's code and name, read from the
                ' stored data.
                Oznaceni = Redovi(e, "MojList", "oedokbroj", "sifprev", "imeprev")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal(2, BezPrev.Length)
        Assert.All(BezPrev, Sub(r) Assert.Contains("||", r))
        Assert.Empty(Ostanati)
        Assert.Equal(2, Oznaceni.Length)
        Assert.All(Oznaceni, Sub(r) Assert.EndsWith("|000001|Brz prevoz", r))
        ' Broj_Dok='1' shows that the first proposed note was the one stored with the carrier.
        Assert.Contains("EXEC SP_ZapisiPrevoznik @Sifra_Oe='95', @Sifra_Dok='140', @Broj_Dok='1'", Sql.Log())
    End Sub

    <Fact>
    Public Sub ZbirnaFakturaSeFormiraOdIspratniciteNaPrevoznikot()
        Dim Predlog As String() = Nothing, Posle As String() = Nothing, Pregled As String() = Nothing
        Sql.VoEkran(Of WTrgP.ObrZbPrevForm)(Poraki, SqlStandIn.Meni("a-zb-prev-form"),
            Sub(e)
                ' "IS" is a unit group code; the proposal covers the group's notes carried by
                ' 000002 in the period.
                Vnesi(e, "txtSifGOe", "IS")
                Vnesi(e, "txtSifraPrev", "000002")
                Period(e, "txtDatumOd", "txtDatumDo", New Date(2027, 5, 1), New Date(2027, 5, 31))
                Klikni(e, "cmdRaspr")
                Predlog = Redovi(e, "MojList", "oedokbroj", "iznos", "imekup")
                ' cmdSite takes every proposed note, so both rows go into the one collective
                ' invoice.
                Klikni(e, "cmdSite")
                Klikni(e, "cmdObrabotka")
                ' The list is proposed again at the end: the invoiced notes are gone from it.
                Posle = Redovi(e, "MojList", "oedokbroj")
                ' Closing validates the empty second type box, which the screen refuses with its message.
                e.Close()
            End Sub)
        Assert.Equal(2, Predlog.Length)
        Assert.All(Predlog, Sub(r) Assert.EndsWith("|Market Centar", r))
        Assert.Empty(Posle)
        ' The number follows the highest stored one (the seeded 1, which another test may take apart).
        Dim Zacuvana As String = Sql.Log().Split({vbLf}, StringSplitOptions.None).Last(Function(l) l.Contains("EXEC sp_ZacuvajDokrZb @"))
        Assert.Contains("@Sifra_Kup='000095'", Zacuvana)
        ' 4200 is the sum of the two notes, 1800 + 2400.
        Assert.Contains("@Toc200=4200", Zacuvana)
        Assert.Contains("@Sifra_Prev='000002'", Zacuvana)
        ' The Broj_Dok value is left open because the new number depends on which invoices are
        ' already stored.
        Assert.Contains("EXEC sp_ZacuvajDokrZbSta @Sifra_OE='95', @Sifra_Dok='145', @Broj_Dok=", Sql.Log())
        ' a-pregl-zbdok: the stored invoice with its two notes, 1800 + 2400.
        Poraki.Clear()
        Sql.VoEkran(Of WTrgP.PodgPregZbDokr)(Poraki, SqlStandIn.Meni("a-pregl-zbdok"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "95")
                Vnesi(p, "txtTipDok", "145")
                Period(p, "txtOd", "txtDo", New Date(2027, 5, 1), New Date(2027, 5, 31))
                CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                ' Each row becomes "number document total". The amount is formatted with "0" so
                ' the check does not depend on decimals.
                Pregled = Izvestaj(Function(r) r.Cells("Broj_Dok").Value & " " & r.Cells("Dokument").Value & " " & CDec(r.Cells("Toc200").Value).ToString("0"))
            End Sub)
        Assert.Empty(Poraki)
        ' The text up to the first space (Broj_Dok) is cut off because that number varies. For
        ' example "2 95/140/3 4200" becomes "95/140/3 4200". Each note's row shows the whole
        ' invoice's 4200.
        Assert.Equal({"95/140/3 4200", "95/140/4 4200"}, Pregled.Select(Function(r) r.Substring(r.IndexOf(" ") + 1)).ToArray())
    End Sub

    <Fact>
    Public Sub ZbirnaFakturaSeOtvoraIIspratnicataSeOslobodiva()
        Dim Prv As String = "", Vtor As String = ""
        Sql.VoEkran(Of WTrgP.ObrOtvZbFra)(Poraki, SqlStandIn.Meni("a-otvzbfra"),
            Sub(e)
                ' Types unit 95, type 145 and number 1, then processes, and returns the screen's
                ' message box text. Called twice on the same invoice.
                Dim Otvori = Function() As String
                                 Vnesi(e, "txtSifOe", "95")
                                 Vnesi(e, "txtSifDok", "145")
                                 Vnesi(e, "txtBrDok", "1")
                                 Klikni(e, "cmdObrabotka")
                                 Return SqlStandIn.Kontrola(e, "TekstPoraki").Text
                             End Function
                Prv = Otvori()
                ' The second run is on invoice 95/145/1 after the first has already opened it. Its
                ' message must differ from the first, which is all this test requires of the two
                ' texts.
                Vtor = Otvori()
            End Sub)
        Assert.Empty(Poraki)
        Assert.NotEqual(Prv, Vtor)
        Assert.Contains("EXEC sp_BrisiDokrZb @Sifra_OE='95', @Sifra_Dok='145', @Broj_Dok=1", Sql.Log())
    End Sub
    ''' <summary>Opens an order or invoice status screen (ObrStatNar, ObrStatFra), proposes unit 95's
    ''' documents of the type in December and, when Oznaci, marks the first row and confirms.
    ''' Returns the proposed rows (mark, number).</summary>
    Private Function Status(Of T As Form)(ByVal Kod As String, ByVal Tip As String, ByVal Tabela As String, ByVal Oznaci As Boolean) As String()
        Dim Rezultat As String() = Nothing
        Sql.VoEkran(Of T)(Poraki, SqlStandIn.Meni(Kod),
            Sub(e)
                SqlStandIn.Kontrola(e, "txtSifra_Oe").Text = "95"
                ' Invoice screens (grid lstFra) take the document type in txtSifra_Dok; order
                ' screens take it in txtSifra_Nar.
                SqlStandIn.Kontrola(e, If(Tabela = "lstFra", "txtSifra_Dok", "txtSifra_Nar")).Text = Tip
                Period(e, "txtDatOd", "txtDatDo", New Date(2027, 5, 1), New Date(2027, 5, 31))
                Klikni(e, "cmdPredlozi")
                ' Read before any marking, so the result shows the rows as proposed. A "+" in the
                ' first column means the row was already marked when it was loaded.
                Rezultat = Redovi(e, Tabela, "oklst", "celbrlst")
                If Oznaci Then
                    Dim Lista = CType(SqlStandIn.Kontrola(e, Tabela), WTrgP.NasLstEd)
                    Lista.OdiNaRedicaKolona(1, "oklst")
                    SqlStandIn.Kontrola(e, "txtOk").Text = "+"
                    Lista.OdiNaRedicaKolona(2, "oklst")
                    Klikni(e, "cmdObrabotka")
                End If
            End Sub)
        Return Rezultat
    End Function

    <Fact>
    Public Sub NarackataSeIspratiNaSpremanjeIPovikuvaNazad()
        ' The four runs must stay in this order. Sending marks order 95/55/1, the review sees the
        ' mark, the recall takes it back, and a new proposal lists it unmarked again.
        Dim Pred As String() = Status(Of WTrgP.ObrStatNar)("a-obrspremnar", "55", "lstNaracki", True)
        Dim Pregled As String() = Status(Of WTrgP.ObrStatNar)("a-preglnar", "55", "lstNaracki", False)
        Dim Otpovik As String() = Status(Of WTrgP.ObrStatNar)("a-obrotspremnar", "55", "lstNaracki", True)
        Dim Posle As String() = Status(Of WTrgP.ObrStatNar)("a-obrspremnar", "55", "lstNaracki", False)
        Assert.Empty(Poraki)
        Assert.Equal({"|95-55/1"}, Pred)
        ' The review marks the orders sent for preparation; the recall lists only those.
        Assert.Equal({"+|95-55/1"}, Pregled)
        Assert.Equal({"|95-55/1"}, Otpovik)
        Assert.Equal({"|95-55/1"}, Posle)
        Assert.Contains("EXEC sp_Stavi_StatusNar @Sifra_OE='95', @Sifra_Nar='55', @Broj_Nar='1', @Stat_Dok_Nar='N'", Sql.Log())
        Assert.Contains("EXEC sp_Stavi_StatusNar @Sifra_OE='95', @Sifra_Nar='55', @Broj_Nar='1', @Stat_Dok_Nar='I'", Sql.Log())
    End Sub

    <Fact>
    Public Sub FakturataSeZatvoraZaIsporaka()
        Dim Pred As String() = Status(Of WTrgP.ObrStatFra)("a-obrzatvfri", "10", "lstFra", True)
        Dim Pregled As String() = Status(Of WTrgP.ObrStatFra)("a-preglfri", "10", "lstFra", False)
        ' Once the invoice is closed, the closing screen no longer proposes it, so this third run
        ' finds nothing.
        Dim Otvoreni As String() = Status(Of WTrgP.ObrStatFra)("a-obrzatvfri", "10", "lstFra", False)
        Assert.Empty(Poraki)
        Assert.Equal({"|95-10/1"}, Pred)
        Assert.Equal({"+|95-10/1"}, Pregled)
        Assert.Empty(Otvoreni)
        Assert.Contains("EXEC sp_Stavi_StatusDok @Sifra_OE='95', @Sifra_Dok='10', @Broj_Dok='1', @Dokr_Stat='K'", Sql.Log())
    End Sub
    <Fact>
    Public Sub PregledotNaFakturiGiDavaSamoOdVnesenotoPrevoznik()
        Dim Lista As String() = Nothing
        ' a-preglfri: unit 95's delivery notes (type 140) of May 2027 carried by 000002 only.
        Sql.VoEkran(Of WTrgP.ObrStatFra)(Poraki, SqlStandIn.Meni("a-preglfri"),
            Sub(e)
                SqlStandIn.Kontrola(e, "txtSifra_Oe").Text = "95"
                SqlStandIn.Kontrola(e, "txtSifra_Dok").Text = "140"
                ' Typed with Vnesi, so the carrier field's Validated handler runs. The other two
                ' fields are set directly.
                Vnesi(e, "txtPrevoznik", "000002")
                Period(e, "txtDatOd", "txtDatDo", New Date(2027, 5, 1), New Date(2027, 5, 31))
                Klikni(e, "cmdPredlozi")
                Lista = Redovi(e, "lstFra", "celbrlst", "prevlst")
            End Sub)
        Assert.Empty(Poraki)
        ' Notes 3 and 4 are the unit's notes carried by 000002. Any note with another carrier or
        ' none is left out.
        Assert.Equal({"95-140/3|000002", "95-140/4|000002"}, Lista)
    End Sub
    <Fact>
    Public Sub NarackaOdPrometotNaKupuvacot()
        Dim Poraka As String = "", BezPromet As String = ""
        Sql.VoEkran(Of WTrgP.ObrNaracKup)(Poraki, SqlStandIn.Meni("a-obr-narac-kup"),
            Sub(e)
                Vnesi(e, "txtOrgEd", "95")
                Vnesi(e, "txtKomint", "000095")
                CType(SqlStandIn.Kontrola(e, "txtDatNar"), DateTimePicker).Value = New Date(2027, 5, 15)
                Period(e, "txtPromOd", "txtPromDo", New Date(2027, 5, 1), New Date(2027, 5, 31))
                Klikni(e, "cmdObrabotka")
                ' Holds the screen's message after processing; its end names the created order,
                ' 95-10/1.
                Poraka = SqlStandIn.Kontrola(e, "TekstPoraki").Text
                ' A buyer the unit sold nothing to gets no order.
                Vnesi(e, "txtKomint", "000001")
                Klikni(e, "cmdObrabotka")
                BezPromet = SqlStandIn.Kontrola(e, "TekstPoraki").Text
            End Sub)
        ' Reopened: the order of type 10 is among the unit's orders.
        Dim Naracki As String() = Status(Of WTrgP.ObrStatNar)("a-preglnar", "10", "lstNaracki", False)
        Assert.Empty(Poraki)
        Assert.EndsWith("95-10/1", Poraka)
        Assert.Equal("Nema promet za kupuvacot.", BezPromet)
        Assert.Equal({"|95-10/1"}, Naracki)
        ' Delivery notes 1 to 4 (10 + 20 + 30 + 40 loaves) in May.
        Assert.Contains("EXEC sp_NaracKup @Sifra_OE='95', @Sifra_Nar='10', @Sifra_Kup='000095'", Sql.Log())
    End Sub

    <Fact>
    Public Sub NarackiSoOdlozenaIsporaka()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgNaracOdloz)(Poraki, SqlStandIn.Meni("a-pnar_odloz_ispor"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "95")
                Vnesi(p, "txtTipNar", "55")
                Period(p, "txtOd", "txtDo", New Date(2027, 5, 1), New Date(2027, 5, 31))
                CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                ' Kolic is formatted with "0.##", so 25 prints as "25", and the delivery date is
                ' formatted as day.month.
                Redovi = Izvestaj(Function(r) r.Cells("Broj_Nar").Value & " " & r.Cells("Sifra_Art").Value & " " & CDec(r.Cells("Kolic").Value).ToString("0.##") & " " & CDate(r.Cells("Dat_Isporaka").Value).ToString("dd.MM"))
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"1 009502 25 20.05"}, Redovi)
        Assert.Contains("EXEC sp_Pregl_Narac_Odlozeno @Sifra_Nar=55, @Sifra_OE=95", Sql.Log())
    End Sub
    ''' <summary>Runs a report screen in the viewer with the fields typed in order (a DateTimePicker
    ''' takes a date as yyyy-MM-dd): the rows as Red gives them.</summary>
    Private Function Pregled(Of T As Form)(ByVal Kod As String, ByVal Polinja As String(), ByVal Vrednosti As String(), ByVal Red As Func(Of DataGridViewRow, String)) As String()
        Dim Rezultat As String() = Nothing
        Sql.VoEkran(Of T)(Poraki, SqlStandIn.Meni(Kod),
            Sub(p)
                ' Fields are filled in the given order, so a field whose check depends on an
                ' earlier one must come after it in Polinja.
                For i As Integer = 0 To Polinja.Length - 1
                    Dim Pole As Control = SqlStandIn.Kontrola(p, Polinja(i))
                    If TypeOf Pole Is DateTimePicker Then CType(Pole, DateTimePicker).Value = Date.Parse(Vrednosti(i)) Else Vnesi(p, Polinja(i), Vrednosti(i))
                Next
                CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                Rezultat = Izvestaj(Red)
            End Sub)
        Return Rezultat
    End Function

    Private Shared Function Broj(ByVal r As DataGridViewRow, ByVal Kolona As String) As String
        ' "0.##" drops trailing zeros and rounds to two decimals. For example 6.0000 gives "6" and
        ' 142.857 gives "142.86". The decimal sign follows the current culture.
        Return CDec(r.Cells(Kolona).Value).ToString("0.##")
    End Function

    <Fact>
    Public Sub AmbalazataKajKupuvacot()
        ' The buyer's packaging balance for one article: issued minus returned. For example 10 − 4
        ' gives the Saldo of 6.
        Dim Sost As String() = Pregled(Of WTrgP.PodgKartArt)("a-sost_ambalaza", {"txtArt", "txtKomint", "txtOd", "txtDo"}, {"009501", "000096", "2027-05-01", "2027-05-31"},
            Function(r) r.Cells("Sifra_Kup").Value & " " & r.Cells("Sifra_Art").Value & " " & Broj(r, "Izdadeno") & " " & Broj(r, "Vrateno") & " " & Broj(r, "Saldo"))
        ' The same balance grouped by unit, for unit 95.
        Dim Spec As String() = Pregled(Of WTrgP.PodgKartArt)("a-spec_sostamb", {"txtOrgEd", "txtArt", "txtOd", "txtDo"}, {"95", "009501", "2027-05-01", "2027-05-31"},
            Function(r) r.Cells("Sifra_Oe").Value & " " & r.Cells("Sifra_Kup").Value & " " & Broj(r, "Saldo"))
        ' The per-buyer state up to one day; it must agree with the first report.
        Dim Kup As String() = Pregled(Of WTrgP.PodgPreglAmb)("a-sost_ambkup", {"txtKom", "txtAmb", "txtOd"}, {"000096", "009501", "2027-05-31"},
            Function(r) r.Cells("Sifra_Kup").Value & " " & r.Cells("Sifra_Amb").Value & " " & Broj(r, "Izlez") & " " & Broj(r, "Vlez") & " " & Broj(r, "SostAmb"))
        Assert.Empty(Poraki)
        ' 10 crates out on 5.5, 4 back on 9.5.
        Assert.Equal({"000096 009501 10 4 6"}, Sost)
        Assert.Equal({"95 000096 6"}, Spec)
        Assert.Equal({"000096 009501 10 4 6"}, Kup)
        Assert.Contains("EXEC sp_Pregl_Ambalaza_KupDob @Sifra_Kup='000096'", Sql.Log())
    End Sub

    <Fact>
    Public Sub KonsignacionaZalihaNaKupuvacot()
        ' 50 in and 8 out leave 42. The value is 42 × 75 × 1.18 = 42 × 88.5 = 3717.
        Dim Sost As String() = Pregled(Of WTrgP.PodgSostKons)("a-sost_kons", {"txtSifraOd", "txtOrgEd", "txtOd", "txtDo"}, {"000096", "95", "2027-05-01", "2027-05-31"},
            Function(r) r.Cells("Sifra_Art").Value & " " & Broj(r, "Vlez") & " " & Broj(r, "Izlez") & " " & Broj(r, "Sostojba") & " " & Broj(r, "Vrednost"))
        ' The period starts after the 50 came in, so they show as the earlier balance (PrethVlKol
        ' 50). The only row is the 8 going out on 149/1.
        Dim Kart As String() = Pregled(Of WTrgP.PodgSostKons)("a-kart_kons", {"txtArt", "txtSifraOd", "txtOd", "txtDo"}, {"009503", "000096", "2027-05-10", "2027-05-31"},
            Function(r) r.Cells("Sifra_Dok").Value & "/" & r.Cells("Broj_Dok").Value & " " & Broj(r, "Vlez") & " " & Broj(r, "Izlez") & " " & Broj(r, "PrethVlKol"))
        Assert.Empty(Poraki)
        ' 50 l of apple juice in on 3.5, 8 back on 12.5: 42 left at 75 + 18 % tax.
        Assert.Equal({"009503 50 8 42 3717"}, Sost)
        Assert.Equal({"149/1 0 8 50"}, Kart)
        Assert.Contains("EXEC sp_KarticaNaKosignacija @Sifra_Art='009503', @Sifra_Kup='000096'", Sql.Log())
    End Sub
    <Fact>
    Public Sub PregledIKontrolaNaIspratniciteNaPrevoznikot()
        Dim Ispratnici As String() = Pregled(Of WTrgP.PodgPregZbDokr)("a-pregl-obicdokr", {"txtOrgEd", "txtTipDok", "txtPrev", "txtOd", "txtDo"}, {"95", "140", "000002", "2027-05-01", "2027-05-31"},
            Function(r) r.Cells("Sifra_Dok").Value & "/" & r.Cells("Broj_Dok").Value & " " & r.Cells("ImePrev").Value & " " & Broj(r, "Toc200"))
        ' April's notes of carrier 000002 in group IS, compared with the collective invoices that
        ' hold them.
        Dim Kontrola As String() = Pregled(Of WTrgP.PodgKontZbDok)("a-KontrZbDok", {"txtGOrgEd", "txtTipDok", "txtPrev", "txtOd", "txtDo"}, {"IS", "140", "000002", "2027-04-01", "2027-04-30"},
            Function(r) r.Cells("Broj_Dok").Value & " " & r.Cells("ZbDokument").Value & " " & Broj(r, "PoIsprat") & " " & Broj(r, "PoDok") & " " & Broj(r, "Br_Dok"))
        Assert.Empty(Poraki)
        Assert.Equal({"140/3 Kombi prevoz 1800", "140/4 Kombi prevoz 2400"}, Ispratnici)
        ' April: note 5 (3000) in the seeded collective invoice 95/145/1, unless another test took it apart.
        Assert.Single(Kontrola)
        Assert.Contains(Kontrola(0), {"5 95/145/1 3000 3000 1", "5  3000 0 0"})
        ' The totals keep their decimals: note 5's tax is 142.86.
        Assert.Contains("Danok_Isprat = 142.86", Zaglavie)
        Assert.Contains("EXEC sp_Kontrolen_Izv_ZbFakt @Sifra_GrOrg='IS', @Sifra_Dok=140", Sql.Log())
    End Sub

    <Fact>
    Public Sub DenotNaIsporakaSeZatvoraIIspratniciteSePrenesuvaat()
        Dim Pred As String() = Nothing, Posle As String() = Nothing
        Sql.VoEkran(Of WTrgP.ObrZatvDenIsp)(Poraki, SqlStandIn.Meni("a-zatv-den-isp"),
            Sub(e)
                ' The screen lists the day's notes itself 200 ms after it opens (its timer); that
                ' happens first, as for a user, and the list is then asked for again.
                Dim Do_ As Date = Date.Now.AddMilliseconds(800)
                While Date.Now < Do_
                    Application.DoEvents()
                End While
                Klikni(e, "cmdRaspr")
                Pred = Redovi(e, "MojList", "oedokbroj", "imekup")
                CType(SqlStandIn.Kontrola(e, "txtPrenesiNaDatum"), DateTimePicker).Value = Date.Today.AddDays(1)
                Klikni(e, "cmdObrabotka")
                ' After the transfer, the day's list no longer holds the moved note.
                Posle = Redovi(e, "MojList", "oedokbroj")
            End Sub)
        Assert.Empty(Poraki)
        ' Yesterday's note of unit 96 (group IS, Konfig dokrzb_defgrorg) without a carrier.
        Assert.Equal({"96-140/1|Market Centar"}, Pred)
        Assert.Empty(Posle)
        Assert.Contains("EXEC SP_Zapisi_Datum_Dokr_Stavr @Sifra_Oe='96', @Sifra_Dok='140', @Broj_Dok='1', @Datum_Dok='" & Date.Today.AddDays(1).ToString("yyyy-MM-dd"), Sql.Log())
    End Sub
    <Fact>
    Public Sub NedelnataNarackaNaKupuvacotSeZacuvuvaIOtvora()
        Dim Posle As String() = Nothing
        Sql.VoEkran(Of WTrgP.MaskPlanPer)(Poraki, SqlStandIn.Meni("a-planper"),
            Sub(m)
                Vnesi(m, "txtSifKup", "000001")
                Dim Lista = CType(SqlStandIn.Kontrola(m, "lstPlanPer"), WTrgP.NasLstEd)
                ' Each tuple gives a grid column, its editor box and the value, all for row 1: the
                ' article and the quantities for days 1 and 6.
                For Each Kd In {Tuple.Create("art", "txtSifArt", "001001"), Tuple.Create("den1", "txtDen1", "5"), Tuple.Create("den6", "txtDen6", "2")}
                    Lista.OdiNaRedicaKolona(1, Kd.Item1)
                    SqlStandIn.Kontrola(m, Kd.Item2).Text = Kd.Item3
                Next
                ' Moving to row 2 follows the last value typed into row 1, as in the other grids.
                Lista.OdiNaRedicaKolona(2, "art")
                Klikni(m, "cmdPotv")
                Vnesi(m, "txtSifKup", "000095")
                ' Switching to another buyer and back reloads buyer 000001's stored list, so Posle
                ' shows what was saved, not what was typed.
                Vnesi(m, "txtSifKup", "000001")
                Posle = Redovi(m, "lstPlanPer", "art", "den1", "den6", "den7")
            End Sub)
        ' The report reads unit 95's stored weekly orders for the weekday of the date given.
        Dim Ponedelnik As String() = Pregled(Of WTrgP.PodgPlanPvoIsporaka)("a-pec_nednarac", {"txtOrgEd", "txtOd"}, {"95", "2026-12-14"},
            Function(r) r.Cells("Sifra_Kup").Value & " " & r.Cells("Sifra_Art").Value & " " & Broj(r, "Kolic"))
        Assert.Empty(Poraki)
        ' Grid cells may show ".0000" or ",0000" depending on the decimal sign. Both are stripped,
        ' so "5.0000" compares as "5".
        Assert.Equal({"001001|5|2|0"}, Posle.Select(Function(r) r.Replace(".0000", "").Replace(",0000", "")).ToArray())
        ' Monday: the flour typed above and buyer 000095's stored bread.
        Assert.Equal({"000001 001001 5", "000095 009502 3"}, Ponedelnik)
        Assert.Contains("EXEC sp_ZacuvajPlanPer @Sifra_Kup='000001', @Sifra_Obj=NULL, @Sifra_Art='001001', @Den1=5", Sql.Log())
    End Sub
    ''' <summary>a-blok-komint: types the buyer, reads its stored state (the option checked) and
    ''' saves Opcija when given.</summary>
    Private Function Blokada(ByVal Kup As String, ByVal Opcija As String) As String
        Dim Bese As String = ""
        Sql.VoEkran(Of WTrgP.ObrBlok_1_Kom)(Poraki, SqlStandIn.Meni("a-blok-komint"),
            Sub(e)
                Vnesi(e, "txtSifraKup", Kup)
                ' First() takes the option checked after the buyer is loaded, so the result is the
                ' stored state before this call saves anything.
                Bese = {"optMozeTek", "optMozeTrajno", "optBlokTek", "optBlokTrajno"}.First(Function(o) CType(SqlStandIn.Kontrola(e, o), RadioButton).Checked)
                If Opcija <> "" Then
                    ' An empty Opcija only reads the state; any other value must be one of the
                    ' four option names.
                    CType(SqlStandIn.Kontrola(e, Opcija), RadioButton).Checked = True
                    Klikni(e, "cmdObrabotka")
                End If
            End Sub)
        Return Bese
    End Function

    <Fact>
    Public Sub KupuvacotSeBlokiraIOdblokira()
        ' Each Blokada call returns the state found before its own save. So Blokiran reads
        ' optBlokTrajno from the first call, and Odblokiran reads optMozeTek from the second.
        Blokada("000095", "optBlokTrajno")
        Dim Blokiran As String = Blokada("000095", "optMozeTek")
        Dim Odblokiran As String = Blokada("000095", "")
        ' Saving without a buyer: the screen's own message.
        Sql.VoEkran(Of WTrgP.ObrBlok_1_Kom)(Poraki, SqlStandIn.Meni("a-blok-komint"), Sub(e) Klikni(e, "cmdObrabotka"))
        Assert.Equal("optBlokTrajno", Blokiran)
        Assert.Equal("optMozeTek", Odblokiran)
        Assert.Equal({"Vnesete komintent"}, Poraki.Select(Function(p) p.Trim()).ToArray())
        Assert.Contains("EXEC sp_Blokiraj_1_Komint @Sifra_Kup='000095', @MozeIsporaka='N'", Sql.Log())
    End Sub

    <Fact>
    Public Sub AvtomatskoBlokiranjeNaDolznikot()
        Sql.VoEkran(Of WTrgP.ObrBlokKom)(Poraki, SqlStandIn.Meni("a-blok-kom-avt"),
            Sub(e)
                ' The range runs from 000095 to 000096, so automatic blocking looks at both buyers
                ' at once.
                Vnesi(e, "txtSifraKup", "000095")
                Vnesi(e, "txtSifraKupDo", "000096")
                Klikni(e, "cmdObrabotka")
            End Sub)
        ' 000096 owes 1000 above its limit of 100: blocked for now; 000095 owes nothing.
        Dim Dolznik As String = Blokada("000096", "")
        Dim Drug As String = Blokada("000095", "")
        Assert.Empty(Poraki)
        Assert.Equal("optBlokTek", Dolznik)
        Assert.Equal("optMozeTek", Drug)
        Assert.Contains("EXEC sp_Blokiraj_Komint @Sifra_Kup_Od='000095', @Sifra_Kup_Do='000096'", Sql.Log())
    End Sub

    <Fact>
    Public Sub PregledNaBlokiranjataNaKupuvacot()
        ' Two changes made today, so the history report limited to today holds at least these two
        ' rows for the buyer.
        Blokada("000095", "optBlokTek")
        Blokada("000095", "optMozeTek")
        Dim Denes As String = Date.Today.ToString("yyyy-MM-dd")
        Dim Redovi As String() = Pregled(Of WTrgP.PodgBlokKom)("a-anal_blokkom", {"txtOd", "txtDo", "txtSifraOd", "txtSifraDo"}, {Denes, Denes, "000095", "000095"},
            Function(r) r.Cells("Sifra_Kup").Value & " " & r.Cells("Bese").Value & ">" & r.Cells("MozeIsporaka").Value & " " & r.Cells("Avtomatski").Value)
        Assert.Empty(Poraki)
        ' The last two changes of the buyer, in the order made (other tests may have changed it before).
        Assert.EndsWith(">B N", Redovi(Redovi.Length - 2))
        Assert.Equal("000095 B>D N", Redovi.Last())
        Assert.Contains("EXEC sp_Pregled_IstorijaBlokKom @Datum_Od='" & Denes, Sql.Log())
    End Sub
    ''' <summary>a-transnal: unit 95's order 1 of carrier 000001 carrying the first two proposed documents
    ''' of May 2027, saved; reopened, the documents it carries (type/number).</summary>
    Private Function TransportenNalog() As String()
        Dim Nosi As String() = Nothing
        Sql.VoEkran(Of WTrgP.MaskTransNal)(Poraki, SqlStandIn.Meni("a-transnal"),
            Sub(m)
                ' Unlike Period, this focuses each picker and moves on, so the picker's Validated
                ' handler runs as for a user.
                Dim Datum = Sub(Ime As String, d As Date)
                                Dim Pole = CType(SqlStandIn.Kontrola(m, Ime), DateTimePicker)
                                Pole.Focus()
                                Pole.Value = d
                                m.SelectNextControl(Pole, True, True, True, True)
                            End Sub
                Vnesi(m, "txtSifOE", "95")
                Vnesi(m, "txtBroj_Trans", "1")
                Datum("txtDatOd", New Date(2027, 5, 1))
                Datum("txtDatDo", New Date(2027, 5, 31))
                ' Proposes the unit's documents for the two dates given, into lstStavki.
                Klikni(m, "cmdPredl")
                Dim Lista = CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd)
                ' Rows 1 and 2 get "+". The move to row 3 follows the last "+" typed into row 2's
                ' editor box.
                For r As Integer = 1 To 2
                    Lista.OdiNaRedicaKolona(r, "ok")
                    SqlStandIn.Kontrola(m, "txtOK").Text = "+"
                Next
                Lista.OdiNaRedicaKolona(3, "ok")
                Vnesi(m, "txtSifra_Prev", "000001")
                Vnesi(m, "txtVozac", "Petko")
                Datum("txtDatum_TransNal", New Date(2027, 5, 20))
                Klikni(m, "cmdPotv")
                ' Retyping the unit and order number after saving reloads order 1 from storage.
                Vnesi(m, "txtSifOE", "95")
                Vnesi(m, "txtBroj_Trans", "1")
                ' Only rows whose first cell is "+" are kept, i.e. the documents the stored order
                ' carries.
                Nosi = Redovi(m, "lstStavki", "ok", "sifdok", "brdok").Where(Function(r) r.StartsWith("+")).ToArray()
            End Sub)
        Return Nosi
    End Function

    <Fact>
    Public Sub TransportniotNalogSeZacuvuvaIOtvora()
        Dim Nosi As String() = TransportenNalog()
        Assert.Empty(Poraki)
        ' Order 1 carries the first two documents proposed on its first save: invoice 10/1 and delivery note 140/1.
        Assert.Equal({"+|10|1", "+|140|1"}, Nosi)
        Assert.Contains("EXEC sp_ZacuvajTransNalStav @Sifra_OE=95, @Broj_Trans=", Sql.Log())
    End Sub

    <Fact>
    Public Sub PregledNaTransportniteNalozi()
        ' The order is created here, so this test does not depend on
        ' TransportniotNalogSeZacuvuvaIOtvora having run first.
        TransportenNalog()
        Dim Redovi As String() = Pregled(Of WTrgP.PodgTranspNal)("a-pregl_transpnal", {"txtOrgEd", "txtPrev", "txtDatNalOd", "txtDatNalDo"}, {"95", "000001", "2027-05-01", "2027-05-31"},
            Function(r) r.Cells("Sifra_Dok").Value & "/" & r.Cells("Broj_Dok").Value & " " & r.Cells("ImePrev").Value & " " & r.Cells("Vozac").Value & " " & Broj(r, "Toc200"))
        Assert.Empty(Poraki)
        ' Only the first two rows are compared; the report may hold more of carrier 000001's rows
        ' for the unit.
        Assert.Equal({"10/1 Brz prevoz Petko 900", "140/1 Brz prevoz Petko 600"}, Redovi.Take(2).ToArray())
        Assert.Contains("EXEC sp_PregledTransNal @Sifra_OE=95", Sql.Log())
    End Sub
    <Fact>
    Public Sub KarticaNaAmbalazataNaKupuvacot()
        Dim Kart As String() = Pregled(Of WTrgP.PodgPreglAmb)("a-kart_ambkup", {"txtKom", "txtAmb", "txtOd", "txtDo"}, {"000096", "009501", "2027-05-06", "2027-05-31"},
            Function(r) r.Cells("Sifra_Dok").Value & "/" & r.Cells("Broj_Dok").Value & " " & Broj(r, "Zadolz") & " " & Broj(r, "Razdolz") & " " & Broj(r, "PrethZadolz"))
        Assert.Empty(Poraki)
        ' 4 crates back on 9.5; the 10 out on 5.5 are before the period.
        Assert.Equal({"147/1 0 4 10"}, Kart)
        Assert.Contains("EXEC sp_Kart_Ambalaza @Sifra_Kup='000096'", Sql.Log())
    End Sub

    <Fact>
    Public Sub AmbalazataPoOrganizacioniEdinici()
        Dim Oe As String() = Pregled(Of WTrgP.PodgPreglAmb)("a-zbpr_amboe", {"txtOrgEd", "txtAmb", "txtOd"}, {"95", "009501", "2027-05-31"},
            Function(r) r.Cells("Sifra_OE").Value & " " & r.Cells("Sifra_Amb").Value & " " & Broj(r, "Izlez") & " " & Broj(r, "Vlez") & " " & Broj(r, "SostAmb"))
        Assert.Empty(Poraki)
        Assert.Equal({"95 009501 10 4 6"}, Oe)
        Assert.Contains("EXEC sp_Pregl_Ambalaza_OE", Sql.Log())
    End Sub
    <Fact>
    Public Sub AmbalaznaKarticaNaKupuvacite()
        Dim Kart As String() = Pregled(Of WTrgP.PodgPreglAmb)("a-ambalkartkom_PP", {"txtKom", "txtOd", "txtDo"}, {"000096", "2027-05-06", "2027-05-31"},
            Function(r) r.Cells("Sifra_Amb").Value & " " & r.Cells("Sifra_Dok").Value & "/" & r.Cells("Broj_Dok").Value & " " & Broj(r, "Zadolz") & " " & Broj(r, "Razdolz") & " " & Broj(r, "PrethSaldo"))
        Assert.Empty(Poraki)
        ' The 10 crates out on 5.5 are the balance before the period; 4 came back on 9.5.
        Assert.Equal({"009501 147/1 0 4 10"}, Kart)
        Assert.Contains("EXEC sp_AmbalazaPoKup @KupDob='K', @Sifra_Kup='000096'", Sql.Log())
    End Sub
    <Fact>
    Public Sub KarticaNaAmbalazata()
        ' Each movement of the packaging article with buyer 000096, one row per document: 10 out
        ' on 146/1 and 4 back on 147/1.
        Dim Kart As String() = Pregled(Of WTrgP.PodgKartArt)("a-kart_ambalaza", {"txtOrgEd", "txtArt", "txtKomint", "txtOd", "txtDo"}, {"95", "009501", "000096", "2027-05-01", "2027-05-31"},
            Function(r) r.Cells("Sifra_Dok").Value & "/" & r.Cells("Broj_Dok").Value & " " & r.Cells("Sifra_Kup").Value & " " & Broj(r, "Vlez") & " " & Broj(r, "Izlez"))
        Assert.Empty(Poraki)
        Assert.Equal({"146/1 000096 0 10", "147/1 000096 4 0"}, Kart)
        Assert.Contains("EXEC sp_stavr_kartart_kup", Sql.Log())
    End Sub
    <Fact>
    Public Sub NarackaOdKomercijataZaDenot()
        Dim Ponedelnik As String() = Pregled(Of WTrgP.PodgPlanPvoIsporaka)("a-narac_komerc", {"txtArt", "txtOd"}, {"009502", "2027-05-17"},
            Function(r) r.Cells("Sifra_Kup").Value & " " & r.Cells("Sifra_Art").Value & " " & Broj(r, "Kolic"))
        ' Without an article the screen says so.
        Sql.VoEkran(Of WTrgP.PodgPlanPvoIsporaka)(Poraki, SqlStandIn.Meni("a-narac_komerc"),
            Sub(p)
                CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                ' No field is filled, so the screen's single complaint about the missing article
                ' goes into Poraki.
                Klikni(p, "cmdPrikazi")
            End Sub)
        ' Monday 17.5.2027: buyer 000095's standing 3 loaves of bread.
        Assert.Equal({"000095 009502 3"}, Ponedelnik)
        Assert.Single(Poraki)
        Assert.Contains("EXEC sp_Nalog_Pvo @Den=1, @Sifra_art='009502'", Sql.Log())
    End Sub
    <Fact>
    Public Sub NalogZaIsporakaNaDenot()
        Dim Nalog As String() = Pregled(Of WTrgP.PodgPlanPvoIsporaka)("a-plan_isp", {"txtOrgEd", "txtOd"}, {"95", "2027-05-20"},
            Function(r) r.Cells("Sifra_Kup").Value & " " & r.Cells("Sifra_Art").Value & " " & Broj(r, "Kolic"))
        Assert.Empty(Poraki)
        ' Order 95/55/1: 25 loaves of bread for delivery on 20.5.2027.
        Assert.Equal({"000095 009502 25"}, Nalog)
        Assert.Contains("EXEC sp_Nalog_Relacija @KojaFirma=", Sql.Log())
    End Sub
    <Fact>
    Public Sub NalogZaProizvodstvoNaDenot()
        Dim Nalog As String() = Pregled(Of WTrgP.PodgPlanPvoIsporaka)("a-plan_pvo", {"txtOd", "txtDate1", "txtDate2"}, {"2027-05-20", "2027-05-19 19:00", "2027-05-20 07:00"},
            Function(r) r.Cells("Sifra_Art").Value & " " & Broj(r, "PoPlan") & " " & Broj(r, "PoNarac") & " " & Broj(r, "Kolic"))
        Assert.Empty(Poraki)
        ' Thursday: buyer 000095's standing 3 loaves (beside what a-planper's test stored); order
        ' 95/55/1 was not entered in the window.
        Assert.Contains("009502 3 0 3", Nalog)
        Assert.Contains("EXEC sp_Nalog_Proizvodstvo @Den=4", Sql.Log())
    End Sub
    <Fact>
    Public Sub PregledNaNedelniteNaracki()
        ' Buyer 000095's stored weekly order: Vkupno adds the days, 3 + 3 = 6.
        Dim Naracki As String() = Pregled(Of WTrgP.PodgPrNedNarac)("a-pregl_nednar", {"txtKom"}, {"000095"},
            Function(r) r.Cells("Sifra_Art").Value & " " & Broj(r, "Den1") & " " & Broj(r, "Den4") & " " & Broj(r, "Vkupno"))
        Assert.Empty(Poraki)
        ' Buyer 000095: 3 loaves on Mondays and Thursdays.
        Assert.Equal({"009502 3 3 6"}, Naracki)
        Assert.Contains("EXEC sp_PregledPlanNarac", Sql.Log())
    End Sub
    <Fact>
    Public Sub SporedbaNaNarackiteSoIzvrsuvanjeto()
        Dim Redovi As String() = Pregled(Of WTrgP.PodgProdVratZito)("a-spor_pvo_narac", {"txtGOrgEd", "txtArtOd", "txtArtDo", "txtOd", "txtDo"}, {"IS", "009502", "009502", "2027-05-01", "2027-05-31"},
            Function(r) r.Cells("Sifra_Art").Value & " " & Broj(r, "Naraceno") & " " & Broj(r, "Izvrseno"))
        Assert.Empty(Poraki)
        ' Delivery notes 1 to 4 of May sent out 10 + 20 + 30 + 40 loaves; order 95/55/1 asked for 25 (and
        ' a-obr-narac-kup's test may have added its order).
        Assert.Single(Redovi)
        Assert.StartsWith("009502 ", Redovi(0))
        Assert.EndsWith(" 100", Redovi(0))
        Assert.True(CDec(Redovi(0).Split(" "c)(1)) >= 25)
        Assert.Contains("EXEC sp_Sporedba_Proiz_Narac @KoiOE='95, 96'", Sql.Log())
    End Sub
End Class
