' Tests that drive the service, transport, loan, cheque, routing, merchandising, financial-table
' and code-table screens the way a user does. Each test opens a screen by menu code through the
' shared SqlStandIn fixture and types into fields with Vnesi, which moves focus on so each field's
' Validated handler runs. It presses buttons with Pritisni and fills grid rows with VnesiRed. It
' then types the key again to reopen what was saved and reads it back with Redovi, or reads a
' report window with RedoviNaPregled. Assertions check three things: the messages gathered in
' Poraki, the values read back, and the statements found in Sql.Log().
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Service work orders, vehicles and transport, loans and cheques, the code
''' tables of divisions. Each job is typed into its screen as a user does, saved and reopened from
''' the stand-in (seed/93-servis.sql).
''' </summary>
<Collection("WTrgP")>
Public Class ServisTests
    ''' <summary>
    ''' The collection fixture xUnit injects into every class of the "WTrgP" collection. Tests look
    ''' for specific statements in its Log() text with Contains, or with Single or Count over the
    ''' lines split on vbLf.
    ''' </summary>
    Private ReadOnly Sql As SqlStandIn
    ''' <summary>
    ''' Handed to every VoEkran call, and read by the assertions as the messages the program showed.
    ''' xUnit builds a new class instance for each test, so each test starts with an empty list.
    ''' </summary>
    Private ReadOnly Poraki As New List(Of String)

    ''' <summary>
    ''' Keeps the fixture for the instance helpers, such as DodajNajdiIzmeni, and for the tests' log
    ''' checks.
    ''' </summary>
    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Types Tekst into a field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        ' Kontrola looks the control up on the form by name; the helpers below all reach controls
        ' this way.
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        ' Focus must come first so that the move below leaves this control and raises its Leave,
        ' Validating and Validated events; setting Text alone would not run the screen's field
        ' logic.
        Pole.Focus()
        Pole.Text = Tekst
        ' The arguments mean forward, tab stops only, nested controls, and wrap at the end, which
        ' is the same move as pressing Tab.
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    Private Shared Sub Pritisni(ByVal Ekran As Form, ByVal Ime As String)
        ' The cast throws InvalidCastException if the named control is not a Button. PerformClick
        ' raises Click exactly as a mouse click would.
        CType(SqlStandIn.Kontrola(Ekran, Ime), Button).PerformClick()
    End Sub

    ''' <summary>The program's message "not entered, field, X" (resTek's strings).</summary>
    Private Shared Function Nevneseno(ByVal Pole As String) As String
        ' resTek is a shared field, so GetValue takes Nothing as the instance. Its type is not
        ' referenced here, so the call goes through late binding.
        Dim Res As Object = SqlStandIn.ModPrv.GetField("resTek").GetValue(Nothing)
        ' Each key is looked up with GetStrRob, and the three texts are joined with no separator.
        ' For example, Nevneseno("Ime") is GetStrRob("nevneseno") & GetStrRob("pole") &
        ' GetStrRob("Ime"), which the tests compare with a trimmed message.
        Return String.Concat({"nevneseno", "pole", Pole}.Select(Function(k) CStr(CallByName(Res, "GetStrRob", CallType.Method, k))))
    End Function

    ''' <summary>
    ''' The first press of Potvrdi has only the code typed, so it is refused. The second press
    ''' stores the record, and typing VAN again reloads it into txtIme.
    ''' </summary>
    <Fact>
    Public Sub VidNaPrevozSeZacuvuvaIPovtornoOtvora()
        Dim Ime As String = Nothing
        Sql.VoEkran(Of WTrgP.MaskvidVozila)(Poraki, SqlStandIn.Meni("a-vnes_vidvozila"),
            Sub(m)
                Vnesi(m, "txtSifra", "VAN")
                Pritisni(m, "cmdPotv")
                Vnesi(m, "txtIme", "Kombe")
                Pritisni(m, "cmdPotv")
                Vnesi(m, "txtSifra", "VAN")
                Ime = SqlStandIn.Kontrola(m, "txtIme").Text
            End Sub)
        ' Saved without a name first: the program's own message, nothing stored.
        Assert.Equal({Nevneseno("Ime")}, Poraki.Select(Function(p) p.Trim()).ToArray())
        Assert.Equal("Kombe", Ime)
        ' Single fails on zero or several matches, so the refused first save must not have left a
        ' save line of its own.
        Assert.Single(Sql.Log().Split({vbLf}, StringSplitOptions.None).Where(Function(l) l.Contains("EXEC SP_ZacuvajVidVozila")))
    End Sub
    ''' <summary>Types a grid row cell by cell as a user does, then moves up to the first row.</summary>
    Private Shared Sub VnesiRed(ByVal Ekran As Form, ByVal Mreza As String, ByVal Red As Integer, ByVal Koloni As String(), ByVal Polinja As String(), ByVal Vrednosti As String())
        ' The cast fails on any grid control that is not NasLstEd. Koloni, Polinja and Vrednosti
        ' are parallel arrays indexed together, so they need equal lengths or the loop throws
        ' IndexOutOfRangeException.
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, Mreza), WTrgP.NasLstEd)
        For i As Integer = 0 To Koloni.Length - 1
            ' The grid's cursor is put on the target cell before its editing field is written, so
            ' the typed text lands in row Red and column Koloni(i).
            Lista.OdiNaRedicaKolona(Red, Koloni(i))
            SqlStandIn.Kontrola(Ekran, Polinja(i)).Text = Vrednosti(i)
        Next
        ' This leaves the edited cell. When Red is 1 and there is a single column, the cursor
        ' stays where it already is.
        Lista.OdiNaRedicaKolona(1, Koloni(0))
    End Sub

    ''' <summary>The grid's filled rows as "col1|col2|..." of the given columns.</summary>
    Private Shared Function Redovi(ByVal Ekran As Form, ByVal Mreza As String, ByVal ParamArray Koloni As String()) As String()
        ' The grid is read through NasLstEd, so the same helper serves lstStavki, lstKonta,
        ' lstRati, lstRutiPlan, lstKupObj and lstRabCasovi.
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, Mreza), WTrgP.NasLstEd)
        ' Rows are numbered from 1 to BrojNaRedici, and each cell is trimmed. An all-blank row
        ' becomes "|" repeated, which Trim("|"c) empties, so it is dropped. For example, cells
        ' "000001" and "Kupuvac" give "000001|Kupuvac". With zero rows, Range yields nothing and
        ' the result is empty.
        Return Enumerable.Range(1, Lista.BrojNaRedici).Select(Function(r) String.Join("|", Koloni.Select(Function(k) Lista.Pole(k, r).Trim()))).
            Where(Function(s) s.Trim("|"c) <> "").ToArray()
    End Function

    ''' <summary>
    ''' Cheques on one date and account. The first save holds two rows numbered 2001 and is refused;
    ''' row 2 is renumbered 2002 and saved; the entry is then reopened.
    ''' </summary>
    <Fact>
    Public Sub CekoviSeZacuvuvaatIPovtornoOtvoraat()
        Dim Posle As String() = Nothing
        Sql.VoEkran(Of WTrgP.MaskCekovi)(Poraki, SqlStandIn.Meni("a-vnes_cekovi"),
            Sub(m)
                Dim Den As New Date(2026, 12, 2)
                ' A DateTimePicker has no text to type, so its Value is set between Focus and
                ' SelectNextControl as Vnesi does. The account is then typed to load that day's
                ' entry.
                Dim Otvori = Sub()
                                 Dim Datum = CType(SqlStandIn.Kontrola(m, "txtDatum_Vnes"), DateTimePicker)
                                 Datum.Focus()
                                 Datum.Value = Den
                                 m.SelectNextControl(Datum, True, True, True, True)
                                 Vnesi(m, "txtKojaSmetka", "1")
                             End Sub
                Otvori()
                Dim Polinja As String() = {"txtBr_Cek", "txtBr_Tekovna", "txtIznos", "txtBanka", "txtOpis"}
                Dim Koloni As String() = {"br_cek", "br_tekovna", "iznos", "banka", "opis"}
                ' Both rows use cheque number 2001, which makes the first save produce the
                ' duplicate-number message asserted below.
                VnesiRed(m, "lstStavki", 1, Koloni, Polinja, {"2001", "300-111", "1500", "300", "Kupuvac 000001"})
                VnesiRed(m, "lstStavki", 2, Koloni, Polinja, {"2001", "210-222", "800", "300", "Kupuvac 000002"})
                Pritisni(m, "cmdPotv")
                ' Only the number of row 2 changes; its other cells stay as typed before the
                ' refused save.
                VnesiRed(m, "lstStavki", 2, {"br_cek"}, {"txtBr_Cek"}, {"2002"})
                Pritisni(m, "cmdPotv")
                ' Retyping the same date and account loads what was stored, so Posle shows the
                ' saved rows rather than the typed ones.
                Otvori()
                Posle = Redovi(m, "lstStavki", "br_cek", "br_tekovna", "iznos", "banka", "imebanka")
            End Sub)
        ' Two cheques with one number: the program's own message, and the entry stays unsaved.
        Assert.Equal({"Ima dva isti broevi na cekovi 2001"}, Poraki.Select(Function(p) p.Trim()).ToArray())
        ' imebanka was never typed; it comes back filled from bank code 300. Replace strips the
        ' ".00" of the stored amounts, so 1500.00 reads as 1500.
        Assert.Equal({"2001|300-111|1500|300|Komercijalna banka", "2002|210-222|800|300|Komercijalna banka"}, Posle.Select(Function(r) r.Replace(".00", "")).ToArray())
        ' Two save lines in all are expected for the two cheques.
        Assert.Equal(2, Sql.Log().Split({vbLf}, StringSplitOptions.None).Count(Function(l) l.Contains("EXEC sp_ZacuvajCekovi")))
    End Sub

    <Fact>
    Public Sub PodelbaNaArtikliSeZacuvuvaIPovtornoOtvora()
        Dim Vrednosti As String = Nothing
        ' MaskDrugoX serves this layer under menu code a-podel_art1. The record is saved without a
        ' name first, then with its name and D, then found by code 5.
        Sql.VoEkran(Of WTrgP.MaskDrugoX)(Poraki, SqlStandIn.Meni("a-podel_art1"),
            Sub(m)
                Vnesi(m, "txtSifra", "5")
                Pritisni(m, "cmdPotv")
                Vnesi(m, "txtIme", "Akciski")
                Vnesi(m, "txtKompr", "D")
                Pritisni(m, "cmdPotv")
                Vnesi(m, "txtSifra", "5")
                Vrednosti = SqlStandIn.Kontrola(m, "txtIme").Text & "|" & SqlStandIn.Kontrola(m, "txtKompr").Text
            End Sub)
        ' The first layer of the articles' marks; every layer goes through the same screen.
        Assert.Equal({Nevneseno("Ime")}, Poraki.Select(Function(p) p.Trim()).ToArray())
        Assert.Equal("Akciski|D", Vrednosti)
        ' CenaParam and CenaParam2 were never typed and go out as 0.
        Assert.Contains("EXEC SP_ZacuvajDrugo1 @Sifra=5, @Ime='Akciski', @CenaParam=0, @CenaParam2=0, @Kompr='D'", Sql.Log())
    End Sub

    <Fact>
    Public Sub KreditSoRatiSeZacuvuvaIPovtornoOtvora()
        ' Prasanja counts how many MsgKraj dialogs the callback answered.
        Dim Rati As String() = Nothing, Kor As String = Nothing, Prasanja As Integer = 0
        ' The loan screen asks on closing whether to drop what it holds (MsgKraj): the test says yes.
        Sql.VoEkran(Of WTrgP.MsgKraj)(Poraki,
            Sub()
                Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-kredit", "", "", "", Nothing, Nothing)
                Vnesi(m, "txtSifOE", "1")
                Vnesi(m, "txtBroj_Kredit", "1")
                Vnesi(m, "txtSifra_Kor", "00000001")
                Vnesi(m, "txtVkupnaGlavnica", "12000")
                Vnesi(m, "txtPlatenoVednas", "2000")
                Vnesi(m, "txtProcQualerex", "1.5")
                ' This save comes before the number of instalments is typed, which produces the
                ' m-brrati message asserted below.
                Pritisni(m, "cmdPotv")
                Vnesi(m, "txtBroj_rati", "6")
                ' The instalments are created from the principal, the amount paid at once, the
                ' rate and the count before the save.
                Pritisni(m, "cmdKreirajRati")
                Pritisni(m, "cmdPotv")
                ' Typing the unit and loan number again reloads the saved loan into the fields and
                ' into lstRati.
                Vnesi(m, "txtSifOE", "1")
                Vnesi(m, "txtBroj_Kredit", "1")
                Kor = SqlStandIn.Kontrola(m, "txtSifra_Kor").Text & "|" & SqlStandIn.Kontrola(m, "txtVkupnaKamata").Text
                Rati = Redovi(m, "lstRati", "rbr", "iznos")
                ' Closing while the screen holds a loan raises the single MsgKraj counted by
                ' Prasanja.
                m.Close()
            End Sub, Sub(q)
                         Prasanja += 1
                         q.DialogResult = DialogResult.Yes
                     End Sub)
        ' Saved without the number of instalments: the program's own message.
        Assert.Equal({Nevneseno("m-brrati")}, Poraki.Select(Function(p) p.Trim()).ToArray())
        Assert.Equal(1, Prasanja)
        ' 10000 financed at 1.5 % a month over 5 months: 750 interest, 10750 in five instalments.
        Assert.Equal("00000001|750", Kor.Replace(".00", "").Replace(",00", ""))
        ' Row 1 carries the 2000 paid at once. Rows 2 to 6 are the five instalments, each 10750 /
        ' 5 = 2150.
        Assert.Equal({"1|2000", "2|2150", "3|2150", "4|2150", "5|2150", "6|2150"}, Rati.Select(Function(r) r.Replace(".00", "").Replace(",00", "")).ToArray())
        Assert.Contains("EXEC sp_ZacuvajKredit @Sifra_oe='1', @Broj_kredit=1, @Sifra_kor='00000001'", Sql.Log())
    End Sub

    <Fact>
    Public Sub ServisnaNarackaSePrimaIZatvora()
        Dim Procitano As String = Nothing, Broj As String = Nothing, Delovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.MsgKraj)(Poraki,
            Sub()
                ' Intake (a-servis_rn_priem): the unit proposes the next number.
                Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-servis_rn_priem", "", "", "", Nothing, Nothing)
                Vnesi(m, "txtSifOETros", "1")
                ' Focusing the empty number field makes the screen propose the unit's next number.
                ' The number is read before focus moves on, and that value is what the reopen and
                ' the closing screen use later.
                Dim Pole As Control = SqlStandIn.Kontrola(m, "txtBrRabNal")
                Pole.Focus()
                Broj = Pole.Text
                m.SelectNextControl(Pole, True, True, True, True)
                Vnesi(m, "txtSifKup", "000001")
                Vnesi(m, "txtImeKlient", "Marko")
                Vnesi(m, "txtOpis", "Ne pali")
                ' The first save has no serviced article (txtSifProiz), which gives the "Ne e
                ' vnesena sifra na artikl" message.
                Pritisni(m, "cmdPotv")
                Vnesi(m, "txtSifProiz", "002001")
                ' The parts used, in the items panel.
                Pritisni(m, "btnTrosoci")
                VnesiRed(m, "lstStavki", 1, {"sifart", "kolic", "cena"}, {"txtSifArt", "txtKolic", "txtCena"}, {"001002", "2", "55"})
                ' Typing an empty article on row 2 moves the cursor off row 1 so that row 1's
                ' cells are left behind. Redovi later drops the blank row 2.
                VnesiRed(m, "lstStavki", 2, {"sifart"}, {"txtSifArt"}, {""})
                Pritisni(m, "cmdPotv")
                Vnesi(m, "txtSifOETros", "1")
                ' Reopening by unit and the proposed number shows the stored order, with its parts
                ' in lstStavki.
                Vnesi(m, "txtBrRabNal", Broj)
                Procitano = SqlStandIn.Kontrola(m, "txtSifKup").Text & "|" & SqlStandIn.Kontrola(m, "txtImeKlient").Text & "|" & SqlStandIn.Kontrola(m, "txtOpis").Text & "|" & SqlStandIn.Kontrola(m, "txtSifProiz").Text
                Delovi = Redovi(m, "lstStavki", "sifart", "kolic", "cena")
                m.Close()
                ' Closing (a-servis_rn_zatv): a number never taken in is refused, the one taken in is closed.
                m = WTrgP.MeniAktSite.MeniAkt("a-servis_rn_zatv", "", "", "", Nothing, Nothing)
                Vnesi(m, "txtSifOETros", "1")
                ' Number 77 was never taken in, so this produces "Rabotniot nalog ne e otvoren".
                ' The unit is typed again before the real number because of that refusal.
                Vnesi(m, "txtBrRabNal", "77")
                Vnesi(m, "txtSifOETros", "1")
                Vnesi(m, "txtBrRabNal", Broj)
                Pritisni(m, "cmdPotv")
                m.Close()
            End Sub, Sub(q) q.DialogResult = DialogResult.Yes)
        ' Saved without the serviced article, then a closing of an order never opened: the program's own messages.
        ' The closing screen, emptied after its save, may say the same of its empty number.
        Assert.Equal({"Ne e vnesena sifra na artikl", "Rabotniot nalog ne e otvoren"}, Poraki.Take(2).Select(Function(p) p.Trim()).ToArray())
        ' Any messages after the first two may only repeat the not-open text.
        Assert.All(Poraki.Skip(2), Sub(p) Assert.Equal("Rabotniot nalog ne e otvoren", p.Trim()))
        Assert.Equal("2", Broj)
        Assert.Equal("000001|Marko|Ne pali|002001", Procitano)
        ' Its parts, kept as the order's cost document 50/2 of unit 1, come back with it.
        Assert.Equal({"001002|2|55"}, Delovi.Select(Function(r) r.Replace(".000000", "").Replace(".0000", "")).ToArray())
        Assert.Contains("EXEC sp_ZacuvajStavr @Sifra_oe=1, @Sifra_dok=50, @Broj_Dok=2", Sql.Log())
        Assert.Contains("EXEC SP_ZacuvajRabNal @Sifra_oeRab=1, @Broj_RabN=2 OUTPUT", Sql.Log())
        ' Single requires exactly one update of order 1/2, and that one update is the closing.
        Dim Zatvori As String = Sql.Log().Split({vbLf}, StringSplitOptions.None).Single(Function(l) l.Contains("EXEC SP_IzmeniRabNal @Sifra_oeRab=1, @Broj_RabN=2"))
        ' The closing date written is today, in yyyy-MM-dd form.
        Assert.Contains("@Datum_Zatv='" & Date.Today.ToString("yyyy-MM-dd"), Zatvori)
    End Sub

    <Fact>
    Public Sub VoziloSeZacuvuvaIPovtornoOtvora()
        Dim Procitano As String = Nothing
        Sql.VoEkran(Of WTrgP.MsgKraj)(Poraki,
            Sub()
                Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-vozila", "", "", "", Nothing, Nothing)
                Vnesi(m, "txtSifra_Art", "009101")
                Vnesi(m, "txtImeArt", "Kombe Ford Transit")
                ' The chassis number is an ordinary text field, read back verbatim after the
                ' reopen.
                Vnesi(m, "txtBrSasija", "WF0XXXTTGXAA12345")
                Vnesi(m, "txtGodProiz", "2019")
                ' The subgroup is on the second page of the screen.
                CType(SqlStandIn.Kontrola(m, "MojTabCel"), TabControl).SelectedIndex = 1
                Dim Lista As ComboBox = CType(SqlStandIn.Kontrola(m, "lstSifPodg"), ComboBox)
                Lista.Focus()
                ' Items are OpstSifrovnik entries, matched on their trimmed Sifra. First throws if
                ' subgroup 000002 is missing from the list.
                Lista.SelectedItem = Lista.Items.Cast(Of WTrgP.OpstSifrovnik)().First(Function(p) p.Sifra.Trim() = "000002")
                ' Leaving the combo box lets the screen take the chosen subgroup before Potvrdi.
                m.SelectNextControl(Lista, True, True, True, True)
                Pritisni(m, "cmdPotv")
                Vnesi(m, "txtSifra_Art", "009101")
                Procitano = SqlStandIn.Kontrola(m, "txtImeArt").Text & "|" & SqlStandIn.Kontrola(m, "txtBrSasija").Text & "|" & SqlStandIn.Kontrola(m, "txtGodProiz").Text
                m.Close()
            End Sub, Sub(q) q.DialogResult = DialogResult.Yes)
        Assert.Empty(Poraki)
        Assert.Equal("Kombe Ford Transit|WF0XXXTTGXAA12345|2019", Procitano)
        Assert.Contains("EXEC sp_ZacuvajVozila @Sifra_Art='009101'", Sql.Log())
    End Sub

    <Fact>
    Public Sub SpecifikacijaNaCekoviPoBankaIDatum()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgSpecCekovi)(Poraki, SqlStandIn.Meni("a-spec_cekovi"),
            Sub(p)
                ' Both "all" boxes are checked, so neither account nor date narrows the selection
                ' and only bank 210 filters.
                CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = True
                CType(SqlStandIn.Kontrola(p, "chSite1"), CheckBox).Checked = True
                Vnesi(p, "txtBanka", "210")
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Pritisni(p, "cmdPrikazi")
                ' Single requires exactly one open report window here; a window left open
                ' elsewhere would make it throw.
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                ' The CurrencyManager from the grid's BindingContext gives the rows in the order
                ' the grid shows them.
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of System.Data.DataRowView)().
                    Select(Function(r) String.Join(" ", {"Br_Cek", "ImeBanka", "Iznos"}.Select(Function(k) Convert.ToString(r(k))))).Where(Function(r) Not r.StartsWith(" ")).ToArray()
                Izv.Close()
            End Sub)
        Assert.Empty(Poraki)
        ' Every date: the one cheque at NLB banka, the seeded one.
        Assert.Equal({"1001 NLB banka 1200"}, Redovi.Select(Function(r) r.Replace(".00", "").Replace(".0000", "")).ToArray())
        ' Only the prefix of the call is checked: an empty account, with the bank parameter
        ' following.
        Assert.Contains("EXEC sp_SpecifikacijaNaCekovi @KojaSmetka=NULL, @Sifra_Ban=", Sql.Log())
    End Sub

    <Fact>
    Public Sub ProektSeZacuvuvaIPovtornoOtvora()
        Dim Procitano As String = Nothing
        Sql.VoEkran(Of WTrgP.MsgKraj)(Poraki,
            Sub()
                Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-proekt", "", "", "", Nothing, Nothing)
                Vnesi(m, "txtSifra", "12")
                Vnesi(m, "txtIme", "Renoviranje magacin")
                Vnesi(m, "txtImeKontakt", "Ana")
                ' The first save lacks the client, which gives the m-komint message asserted
                ' below.
                Pritisni(m, "cmdPotv")
                Vnesi(m, "txtSifra_Kup", "000001")
                Pritisni(m, "cmdPotv")
                Vnesi(m, "txtSifra", "12")
                Procitano = SqlStandIn.Kontrola(m, "txtIme").Text & "|" & SqlStandIn.Kontrola(m, "txtSifra_Kup").Text & "|" & SqlStandIn.Kontrola(m, "txtImeKontakt").Text
                m.Close()
            End Sub, Sub(q) q.DialogResult = DialogResult.Yes)
        ' Saved without the client first: the program's own message.
        Assert.Equal({Nevneseno("m-komint")}, Poraki.Select(Function(p) p.Trim()).ToArray())
        Assert.Equal("Renoviranje magacin|000001|Ana", Procitano)
        ' The project code goes out quoted as '12', not as a number.
        Assert.Contains("EXEC SP_ZacuvajProekt @Broj_Proekt='12', @ImeProekt='Renoviranje magacin', @Sifra_Kup='000001'", Sql.Log())
    End Sub

    <Fact>
    Public Sub StatusNaKreditSeZacuvuvaIPovtornoOtvora()
        Dim Procitano As String = Nothing
        Sql.VoEkran(Of WTrgP.MaskKreditStatus)(Poraki, SqlStandIn.Meni("a-kreditstatus"),
            Sub(m)
                Vnesi(m, "txtSifra", "3")
                ' The first save has no name, which gives the m-ImeGr message.
                Pritisni(m, "cmdPotv")
                Vnesi(m, "txtIme", "Utuzen")
                ' The closed flag N is read back as typed.
                Vnesi(m, "txtDaliZatvoren", "N")
                Pritisni(m, "cmdPotv")
                Vnesi(m, "txtSifra", "3")
                Procitano = SqlStandIn.Kontrola(m, "txtIme").Text & "|" & SqlStandIn.Kontrola(m, "txtDaliZatvoren").Text
            End Sub)
        ' Saved without a name first: the program's own message.
        Assert.Equal({Nevneseno("m-ImeGr")}, Poraki.Select(Function(p) p.Trim()).ToArray())
        Assert.Equal("Utuzen|N", Procitano)
        Assert.Single(Sql.Log().Split({vbLf}, StringSplitOptions.None).Where(Function(l) l.Contains("EXEC SP_ZacuvajKreditStatus")))
    End Sub

    <Fact>
    Public Sub KamatnaStapkaSeZacuvuvaIPovtornoOtvora()
        Dim Procitano As String = Nothing
        Sql.VoEkran(Of WTrgP.MaskKStapki)(Poraki, SqlStandIn.Meni("a-kstapki"),
            Sub(m)
                ' Setting the date and tabbing on makes the screen load the rate stored for that
                ' date.
                Dim Otvori = Sub(Den As Date)
                                 Dim Datum = CType(SqlStandIn.Kontrola(m, "txtDatum"), DateTimePicker)
                                 Datum.Focus()
                                 Datum.Value = Den
                                 m.SelectNextControl(Datum, True, True, True, True)
                             End Sub
                Otvori(New Date(2026, 7, 7))
                Vnesi(m, "txtGReal", "9.75")
                Pritisni(m, "cmdPotv")
                ' The date moves away and back so that txtGReal is reloaded from what was stored,
                ' not left over from typing.
                Otvori(New Date(2026, 1, 1))
                Otvori(New Date(2026, 7, 7))
                Procitano = SqlStandIn.Kontrola(m, "txtGReal").Text
            End Sub)
        Assert.Empty(Poraki)
        ' TrimEnd strips the stored decimal zeros, so "9.7500" compares as "9.75".
        Assert.Equal("9.75", Procitano.TrimEnd("0"c))
        Assert.Contains("EXEC SP_ZacuvajKStapki @Datum_Od='2026-07-07", Sql.Log())
    End Sub

    <Fact>
    Public Sub RevalorizacionaStapkaSeZacuvuvaIPovtornoOtvora()
        ' Both yearly rates of a new date are typed on the screen, saved and shown again.
        Dim Procitano As String = Nothing
        Sql.VoEkran(Of WTrgP.MaskKStapki)(Poraki, SqlStandIn.Meni("a-kstapki"),
            Sub(m)
                Dim Otvori = Sub(Den As Date)
                                 Dim Datum = CType(SqlStandIn.Kontrola(m, "txtDatum"), DateTimePicker)
                                 Datum.Focus()
                                 Datum.Value = Den
                                 m.SelectNextControl(Datum, True, True, True, True)
                             End Sub
                ' The same round trip as above, on a new date, with the revaluation rate typed as
                ' well.
                Otvori(New Date(2026, 8, 8))
                Vnesi(m, "txtGReal", "8.25")
                Vnesi(m, "txtGReval", "3.5")
                Pritisni(m, "cmdPotv")
                Otvori(New Date(2026, 1, 1))
                Otvori(New Date(2026, 8, 8))
                ' Both values have their trailing zeros trimmed. For example, "3.5000" becomes
                ' "3.5".
                Procitano = SqlStandIn.Kontrola(m, "txtGReal").Text.TrimEnd("0"c) & "|" & SqlStandIn.Kontrola(m, "txtGReval").Text.TrimEnd("0"c)
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("8.25|3.5", Procitano)
        Assert.Contains("EXEC SP_ZacuvajKStapki @Datum_Od='2026-08-08", Sql.Log())
    End Sub

    <Fact>
    Public Sub NastanVoDnevnikSeZacuvuvaIPovtornoOtvora()
        Dim Procitano As String = Nothing
        Sql.VoEkran(Of WTrgP.MaskDnevAkt)(Poraki, SqlStandIn.Meni("a-vnes_dnev"),
            Sub(m)
                ' Record number 5 is typed as the key; after the save it reopens the same entry.
                Vnesi(m, "txtSifra", "5")
                Vnesi(m, "txtKomint", "000001")
                Vnesi(m, "txtOpisAkt", "Poseta kaj kupuvacot")
                Pritisni(m, "cmdPotv")
                Vnesi(m, "txtSifra", "5")
                Procitano = SqlStandIn.Kontrola(m, "txtKomint").Text & "|" & SqlStandIn.Kontrola(m, "txtOpisAkt").Text
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("000001|Poseta kaj kupuvacot", Procitano)
        Assert.Contains("EXEC SP_ZacuvajDnevnik @IdDnevnik=5, @Sifra_Kup='000001'", Sql.Log())
    End Sub

    <Fact>
    Public Sub PlanNaRutaSeZacuvuvaIPovtornoOtvora()
        Dim Posle As String() = Nothing
        Sql.VoEkran(Of WTrgP.MaskRutiPlan)(Poraki, SqlStandIn.Meni("a-rutiplan"),
            Sub(m)
                ' Salesman 71's Monday (1) from today: two clients in visiting order.
                Vnesi(m, "txtSifra_Pat", "71")
                Vnesi(m, "txtDenOdNedela", "1")
                VnesiRed(m, "lstRutiPlan", 1, {"sifkup"}, {"txtSifra_Kup"}, {"000002"})
                VnesiRed(m, "lstRutiPlan", 2, {"sifkup"}, {"txtSifra_Kup"}, {"000001"})
                Pritisni(m, "cmdPotv")
                Vnesi(m, "txtSifra_Pat", "71")
                Vnesi(m, "txtDenOdNedela", "1")
                ' rbr is numbered from the row order, while imekup and adresa come from the client
                ' table for each typed code.
                Posle = Redovi(m, "lstRutiPlan", "rbr", "sifkup", "imekup", "adresa")
            End Sub)
        ' The plans valid today (a-preglrutiplan, compact as the screen proposes) of salesman 71.
        Dim Pregled As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgRuti)(Poraki, SqlStandIn.Meni("a-preglrutiplan"),
            Sub(p)
                Vnesi(p, "txtSifra_Pat", "71")
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Pritisni(p, "cmdPrikazi")
                ' The report gives the town (SMesto), whereas the plan's grid gave the street
                ' address.
                Pregled = RedoviNaPregled("DenOdNedela", "Rbr", "Sifra_Kup", "SMesto")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"1|000002|Dobavuvac|Ulica 2", "2|000001|Kupuvac|Ulica 1"}, Posle)
        Assert.Equal({"1 1 000002 Bitola", "1 2 000001 Skopje"}, Pregled)
        ' The plan is stored valid from today.
        Assert.Contains("EXEC sp_ZacuvajRutiPlan @Sifra_Pat='71', @Datum_Od='" & Date.Today.ToString("yyyy-MM-dd"), Sql.Log())
    End Sub

    <Fact>
    Public Sub KomintentiNaPatnikSeZacuvuvaatIPovtornoOtvoraat()
        Dim Posle As String() = Nothing
        Sql.VoEkran(Of WTrgP.MaskKomintPat)(Poraki, SqlStandIn.Meni("a-komintpat"),
            Sub(m)
                Vnesi(m, "txtSifPat", "71")
                ' Two clients are typed on rows 1 and 2 and read back in that order after the
                ' reopen.
                VnesiRed(m, "lstKupObj", 1, {"komint"}, {"txtSifKup"}, {"000001"})
                VnesiRed(m, "lstKupObj", 2, {"komint"}, {"txtSifKup"}, {"000002"})
                Pritisni(m, "cmdPotv")
                Vnesi(m, "txtSifPat", "71")
                Posle = Redovi(m, "lstKupObj", "komint", "imekomint")
            End Sub)
        ' The review of salesman 71's clients (a-pregl-komintpat), then the clients 000001-000003
        ' given to no salesman (a-komint-bez-komintpat).
        Dim Pregled As String() = Nothing, BezPatnik As String() = Nothing
        ' Each menu code opens its own screen. Kod decides which fields are typed and which result
        ' variable receives the rows.
        For Each Kod As String In {"a-pregl-komintpat", "a-komint-bez-komintpat"}
            Sql.VoEkran(Of WTrgP.PodgKomintPat)(Poraki, SqlStandIn.Meni(Kod),
                Sub(p)
                    If Kod = "a-pregl-komintpat" Then
                        Vnesi(p, "txtPat", "71")
                        Pritisni(p, "cmdPrikazi")
                        Pregled = RedoviNaPregled("Sifra_Pat", "Sifra_Kup", "SMesto")
                    Else
                        Vnesi(p, "txtKom", "000001")
                        Vnesi(p, "txtKomDo", "000003")
                        Pritisni(p, "cmdPrikazi")
                        ' The range 000001 to 000003 leaves out the two clients just given to
                        ' salesman 71, so only 000003 remains.
                        BezPatnik = RedoviNaPregled("Sifra_Kup", "ImeKup")
                    End If
                End Sub)
        Next
        Assert.Empty(Poraki)
        Assert.Equal({"000001|Kupuvac", "000002|Dobavuvac"}, Posle)
        Assert.Equal({"71 000001 Skopje", "71 000002 Bitola"}, Pregled)
        Assert.Equal({"000003 Partner GmbH"}, BezPatnik)
        Assert.Contains("EXEC sp_ZacuvajKomintPat @Sifra_Pat='71', @Sifra_Kup='000002'", Sql.Log())
    End Sub

    <Fact>
    Public Sub MerchandisingPozicijaIVrednostNaLista()
        ' Pozicija and Lista hold the two screens' fields, read after each reopen and joined by
        ' "|".
        Dim Pozicija As String = Nothing, Lista As String = Nothing
        ' A new position (2, a number up to 10), then a value of the seeded list position 1.
        Sql.VoEkran(Of WTrgP.MaskMCKatPoz)(Poraki, SqlStandIn.Meni("a-mcpozicii"),
            Sub(m)
                Vnesi(m, "txtSifra", "2")
                Vnesi(m, "txtImeMCPoz", "Facing")
                Vnesi(m, "txtSkrMCPoz", "FAC")
                Vnesi(m, "txtTip", "I")
                ' txtDozvVredDo reads back as "10.00", because the stored number is shown with two
                ' decimals.
                Vnesi(m, "txtDozvVredDo", "10")
                Pritisni(m, "cmdPotv")
                Vnesi(m, "txtSifra", "2")
                Pozicija = String.Join("|", {"txtImeMCPoz", "txtSkrMCPoz", "txtTip", "txtDozvVredDo"}.Select(Function(k) SqlStandIn.Kontrola(m, k).Text))
            End Sub)
        Sql.VoEkran(Of WTrgP.MaskMCLista)(Poraki, SqlStandIn.Meni("a-mclisti"),
            Sub(m)
                ' The value is typed under the seeded position 1, with list number 3 as its own
                ' key.
                Vnesi(m, "txtSif_MCPozicija", "1")
                Vnesi(m, "txtBrMCLista", "3")
                Vnesi(m, "txtImeMCLista", "Vo visina na oci")
                Vnesi(m, "txtSkrImeMCLista", "OCI")
                Vnesi(m, "txtAktiven", "D")
                Vnesi(m, "txtRbr", "1")
                Pritisni(m, "cmdPotv")
                Vnesi(m, "txtSif_MCPozicija", "1")
                Vnesi(m, "txtBrMCLista", "3")
                Lista = String.Join("|", {"txtImeMCLista", "txtRbr", "txtAktiven"}.Select(Function(k) SqlStandIn.Kontrola(m, k).Text))
            End Sub)
        ' The merchandisers' records of client 000001 over all dates (a-mcpregtrans), and the
        ' state at its shop on 2026-12-12 (a-mcsostdat): its last record, of 2026-12-08.
        Dim Zapisi As String() = Nothing, Sostojba As String() = Nothing
        For Each Kod As String In {"a-mcpregtrans", "a-mcsostdat"}
            Sql.VoEkran(Of WTrgP.PodgPregTrans)(Poraki, SqlStandIn.Meni(Kod),
                Sub(p)
                    Vnesi(p, "txtKomint", "000001")
                    If Kod = "a-mcpregtrans" Then
                        ' All dates are selected, so every record of the client is listed.
                        CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = True
                    Else
                        ' The state date is 2026-12-12, and only the record of 2026-12-08, the
                        ' latest up to that date, is shown.
                        CType(SqlStandIn.Kontrola(p, "txtOd"), DateTimePicker).Value = New Date(2026, 12, 12)
                    End If
                    CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                    Pritisni(p, "cmdPrikazi")
                    Dim Redovi As String() = RedoviNaPregled("Datum", "Sifra_Kup", "ImeMCPozicija", "Vrednost")
                    ' Both reports are read with the same columns, and Kod routes the rows to
                    ' their variable.
                    If Kod = "a-mcpregtrans" Then Zapisi = Redovi Else Sostojba = Redovi
                End Sub)
        Next
        Assert.Empty(Poraki)
        Assert.Equal({"2026-12-01 000001 Polica Dolu", "2026-12-08 000001 Polica Na visina na oci"}, Zapisi)
        Assert.Equal({"2026-12-08 000001 Polica Na visina na oci"}, Sostojba)
        Assert.Equal("Facing|FAC|I|10.00", Pozicija)
        Assert.Equal("Vo visina na oci|1|D", Lista)
        Assert.Contains("EXEC sp_ZacuvajMCLista @Sif_MCPozicija='1', @Br_MCLista=3", Sql.Log())
    End Sub

    ''' <summary>
    ''' A code table's screen as a user keeps it: the code and fields typed and saved (add), the
    ''' code typed again to find it, fields changed and saved (change), found once more; returns
    ''' the fields as found last, joined by "|".
    ''' </summary>
    Private Function DodajNajdiIzmeni(Of T As Form)(ByVal Kod As String, ByVal Sifra As String, ByVal Polinja As String(), ByVal Novi As String(), ByVal Izmeneti As String()) As String
        ' An instance method, because it uses the fixture and Poraki. Polinja, Novi and Izmeneti
        ' are parallel arrays of equal length.
        Dim Procitano As String = Nothing
        Sql.VoEkran(Of T)(Poraki, SqlStandIn.Meni(Kod),
            Sub(m)
                ' The first pass adds the record. The second pass retypes the code, which loads
                ' the stored record, and then sends the change.
                For Each Vrednosti As String() In {Novi, Izmeneti}
                    Vnesi(m, "txtSifra", Sifra)
                    For i As Integer = 0 To Polinja.Length - 1
                        ' A Nothing entry skips its field, so the field keeps what the code's
                        ' lookup loaded. For example, a-vidprodobj with Novi {"Market", "Market"}
                        ' and Izmeneti {Nothing, "Supermarket"} ends as "Market|Supermarket".
                        If Vrednosti(i) IsNot Nothing Then Vnesi(m, Polinja(i), Vrednosti(i))
                    Next
                    Pritisni(m, "cmdPotv")
                Next
                Vnesi(m, "txtSifra", Sifra)
                ' The Text of each field is read unchanged, without trimming.
                Procitano = String.Join("|", Polinja.Select(Function(p) SqlStandIn.Kontrola(m, p).Text))
            End Sub)
        Return Procitano
    End Function

    <Fact>
    Public Sub PodelbaNaKomintentiDodajNajdiIzmeni()
        ' a-podel_komint: client-type groups, kinds of point of sale, sales channels.
        Assert.Equal("Golemoprodazba", DodajNajdiIzmeni(Of WTrgP.MaskTipKup)("a-gtipkup", "G1", {"txtIme"}, {"Veleprodazba"}, {"Golemoprodazba"}))
        Assert.Equal("Market|Supermarket", DodajNajdiIzmeni(Of WTrgP.MaskVidProdObj)("a-vidprodobj", "3", {"txtIme", "txtAltIme"}, {"Market", "Market"}, {Nothing, "Supermarket"}))
        Assert.Equal("Horeca|Hotels", DodajNajdiIzmeni(Of WTrgP.MaskTipKomint)("a-kanalprod", "4", {"txtIme", "txtAltIme"}, {"Horeka", "Hotels"}, {"Horeca", Nothing}))
        Assert.Empty(Poraki)
        Dim Log As String = Sql.Log()
        Assert.Contains("EXEC SP_ZacuvajGTipKup @TipKup='G1', @ImeTipKup='Veleprodazba'", Log)
        Assert.Contains("EXEC SP_IzmeniGTipKup @TipKup='G1', @ImeTipKup='Golemoprodazba'", Log)
        Assert.Contains("EXEC SP_IzmeniVidProdObj @Sifra_VPJ='3', @Ime_VPJ='Market', @Alt_Ime_VPJ='Supermarket'", Log)
        Assert.Contains("EXEC SP_IzmeniTipKomint @Sifra_Tip='4', @ImeTip='Horeca', @Alt_ImeTip='Hotels'", Log)
    End Sub

    <Fact>
    Public Sub PomosniTabeliNaArtikliDodajNajdiIzmeni()
        ' a-sm-artpom: an assortment, an area, a kind of article by how it is kept.
        Assert.Equal("Pijaloci", DodajNajdiIzmeni(Of WTrgP.MaskAsortiman)("a-asortiman", "7", {"txtIme"}, {"Pijalok"}, {"Pijaloci"}))
        Assert.Equal("Sokovi i vodi", DodajNajdiIzmeni(Of WTrgP.MaskOblast)("a-oblast", "8", {"txtIme"}, {"Sokovi"}, {"Sokovi i vodi"}))
        ' Only the fourth field changes, from D to N. The other three keep their loaded values.
        Assert.Equal("Usluga|N|D|N", DodajNajdiIzmeni(Of WTrgP.MaskTipArtZal)("a-tipartzal", "3", {"txtIme", "txtImaNabCena", "txtImaProdCena", "txtSeVodiZalihaMag"}, {"Usluga", "N", "D", "D"}, {Nothing, Nothing, Nothing, "N"}))
        Assert.Empty(Poraki)
        Dim Log As String = Sql.Log()
        Assert.Contains("EXEC sp_IzmeniAsortiman @Sifra_Asort='7', @Ime_Asort='Pijaloci'", Log)
        Assert.Contains("EXEC sp_IzmeniOblast @Sifra_Oblast='8', @Ime_Oblast='Sokovi i vodi'", Log)
        Assert.Contains("EXEC sp_IzmeniTipArtZal @Sifra_TipArtZal=3, @Ime_TipArtZal='Usluga', @ImaNabCena='N', @ImaProdCena='D', @SeVodiZalihaMag='N'", Log)
    End Sub

    <Fact>
    Public Sub TrosociDodajNajdiIzmeni()
        ' a-trosok: a cost centre (its unit and capacity are on the screen only in the agriculture
        ' setup), a kind of cost (its type only in one firm's setup), a fourth kind of cost.
        Assert.Equal("Magacin", DodajNajdiIzmeni(Of WTrgP.MaskTrosokMesto)("a-trosokmesto", "5", {"txtImeTrosM"}, {"Prodavnica"}, {"Magacin"}))
        Assert.Equal("Gorivo", DodajNajdiIzmeni(Of WTrgP.MaskTrosokvid)("a-trosokvid", "6", {"txtImeTrosV"}, {"Goriva"}, {"Gorivo"}))
        Assert.Equal("Rezija", DodajNajdiIzmeni(Of WTrgP.MaskTrosok4Tip)("a-trosok4tip", "9", {"txtIme4Tros"}, {"Rezii"}, {"Rezija"}))
        Assert.Empty(Poraki)
        Dim Log As String = Sql.Log()
        Assert.Contains("EXEC SP_IzmeniTrosokMesto @Sifra_TrosM=5, @ImeTrosM='Magacin'", Log)
        Assert.Contains("EXEC SP_IzmeniTrosokVid @Sifra_TrosV=6, @ImeTrosV='Gorivo'", Log)
        Assert.Contains("EXEC SP_IzmeniTrosok4Tip @Sifra_4Tros=9, @Ime4Tros='Rezija'", Log)
    End Sub

    <Fact>
    Public Sub RegionNaKomintentiDodajNajdiIzmeni()
        ' a-sm-kompom: a region of clients (its towns, a-grad, are kept already).
        Assert.Equal("Istocen region", DodajNajdiIzmeni(Of WTrgP.MaskRegion)("a-gregion", "4", {"txtIme"}, {"Istok"}, {"Istocen region"}))
        Assert.Empty(Poraki)
        Assert.Contains("EXEC SP_ZacuvajGRegion @Sifra_Reg='4', @ImeRegion='Istok'", Sql.Log())
        Assert.Contains("EXEC SP_IzmeniGRegion @Sifra_Reg='4', @ImeRegion='Istocen region'", Sql.Log())
    End Sub

    <Fact>
    Public Sub LokacijaNaProdazbaDodajNajdiIzmeni()
        ' a-sm-orgpom: a location of sale of the org units, with its group.
        Assert.Equal("Trgovski centar|TC", DodajNajdiIzmeni(Of WTrgP.MaskLokOrg)("a-lokorg", "2", {"txtIme", "txtGrpLokOrg"}, {"Centar", "TC"}, {"Trgovski centar", Nothing}))
        Assert.Empty(Poraki)
        Assert.Contains("EXEC SP_IzmeniLokOrg @Sifra_LokOrg=2, @ImeLokOrg='Trgovski centar', @GrpLokOrg='TC'", Sql.Log())
    End Sub

    ''' <summary>The review grid the screen opened, its rows as the given columns joined by " " (closed after reading).</summary>
    Private Shared Function RedoviNaPregled(ByVal ParamArray Koloni As String()) As String()
        ' Last takes the most recently opened report window, so only the report just shown is
        ' read.
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
        ' Convert.ToString turns a DBNull cell into an empty string, so a row with an empty first
        ' column starts with a space and is dropped.
        Dim Redovi As String() = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of System.Data.DataRowView)().
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Convert.ToString(r(k))))).Where(Function(r) Not r.StartsWith(" ")).ToArray()
        ' The window is closed after reading, so the next call's Last finds the newly opened
        ' report.
        Izv.Close()
        Return Redovi
    End Function

    <Fact>
    Public Sub AvtoServisPregledNaNaloziPoFaza()
        Dim Otvoreni As String() = Nothing, Zatvoreni As String() = Nothing
        ' The car service toolbar's intake (a-autoauto) lists unit 94's open orders of client
        ' 000001; its closing (a-servis_auto-zatv), with closed orders only, the closed one.
        For Each Kod As String In {"a-autoauto", "a-servis_auto-zatv"}
            Sql.VoEkran(Of WTrgP.PodgAutoInter)(Poraki, SqlStandIn.Meni(Kod),
                Sub(p)
                    Vnesi(p, "txtOrgEd", "94")
                    Vnesi(p, "txtKomint", "000001")
                    If Kod = "a-servis_auto-zatv" Then
                        ' Both boxes are set so that only closed orders are asked for; the call
                        ' below shows this as @Otv_Zatv='Z'.
                        CType(SqlStandIn.Kontrola(p, "chOtvoreni"), CheckBox).Checked = False
                        CType(SqlStandIn.Kontrola(p, "chZatvoreni"), CheckBox).Checked = True
                    End If
                    Pritisni(p, "cmdPrikazi")
                    Dim Redovi As String() = RedoviNaPregled("Broj_RabN", "Sifra_Kup", "ImeKlient", "Sifra_Proiz", "Garancija")
                    If Kod = "a-autoauto" Then Otvoreni = Redovi Else Zatvoreni = Redovi
                End Sub)
        Next
        Assert.Empty(Poraki)
        Assert.Equal({"1 000001 Marko 002001 N"}, Otvoreni)
        Assert.Equal({"2 000001 Ana 002001 D"}, Zatvoreni)
        ' @PodGarancija='S' is the value sent for warranty in these runs, since the warranty
        ' filter was left as the screen opened it.
        Assert.Contains("EXEC sp_Pregl_RabNal_Servis @Sifra_Oe=94, @DatumOtv_Od=NULL, @DatumOtv_Do=NULL, @Sifra_Kup='000001', @PodGarancija='S', @Otv_Zatv='Z'", Sql.Log())
    End Sub

    <Fact>
    Public Sub FinansiskaTabelaSeZacuvuvaPregleduvaIPresmetuva()
        Dim Stavki As String() = Nothing, Konta As String() = Nothing, Pregled As String() = Nothing, Presmetano As String() = Nothing
        ' a-fittab: table 1 (a-fitab) with a row of revenue taken from account 7600's credit
        ' balance, saved and reopened; its definition reviewed (a-pregl_def_fitab); the table
        ' computed (a-pregl_fitab).
        Sql.VoEkran(Of WTrgP.MaskFiTab)(Poraki, SqlStandIn.Meni("a-fitab"),
            Sub(m)
                Vnesi(m, "txtFiId", "1")
                Vnesi(m, "txtIme", "Prihodi")
                ' Row 1 is a revenue line taken from K, the credit side, with sign +.
                VnesiRed(m, "lstStavki", 1, {"opis", "odkade", "znak"}, {"txtOpis", "txtOdKade", "txtZnak"}, {"Prihodi od prodazba", "K", "+"})
                ' Down to the next row and back, as a user moves: the row takes its number.
                CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd).OdiNaRedicaKolona(2, "opis")
                CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd).OdiNaRedicaKolona(1, "odkade")
                ' The account grid holds the accounts of the current table row: 7600 with SP, the
                ' credit balance.
                VnesiRed(m, "lstKonta", 1, {"kto", "dp", "znak"}, {"txtKto", "txtDP", "txtZnakK"}, {"7600", "SP", "+"})
                ' Moving to row 2 leaves the typed account row.
                CType(SqlStandIn.Kontrola(m, "lstKonta"), WTrgP.NasLstEd).OdiNaRedicaKolona(2, "kto")
                Pritisni(m, "cmdPotv")
                Vnesi(m, "txtFiId", "1")
                Stavki = Redovi(m, "lstStavki", "rbr", "opis", "odkade", "znak")
                ' egzak and tpv were never typed, and they come back as D and V.
                Konta = Redovi(m, "lstKonta", "kto", "egzak", "tpv", "dp", "znak")
            End Sub)
        Sql.VoEkran(Of WTrgP.PodgFiTabela)(Poraki, SqlStandIn.Meni("a-pregl_def_fitab"),
            Sub(p)
                Vnesi(p, "txtFiTabela", "1")
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Pritisni(p, "cmdPrikazi")
                Pregled = RedoviNaPregled("RbrFi", "Opis", "OdKade", "Kto_Anal", "D_P_SD_SP")
            End Sub)
        Sql.VoEkran(Of WTrgP.PodgFiTabela)(Poraki, SqlStandIn.Meni("a-pregl_fitab"),
            Sub(p)
                Vnesi(p, "txtFiTabela", "1")
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Pritisni(p, "cmdPrikazi")
                Presmetano = RedoviNaPregled("RbrFi", "Opis", "Iznos")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"1|Prihodi od prodazba|K|+"}, Stavki)
        Assert.Equal({"7600|D|V|SP|+"}, Konta)
        Assert.Equal({"1 Prihodi od prodazba K 7600 SP"}, Pregled)
        ' The table computed (a-pregl_fitab): the credit balance of 7600 up to today, the 1180 of
        ' income posted in journal 10/1.
        Assert.Equal({"1 Prihodi od prodazba 1180"}, Presmetano)
        ' The computation runs from 1 January of the current year, with no org-unit group.
        Assert.Contains("EXEC sp_OdFiTabela @FiID=1, @Za_GrOrgEd=NULL, @Datum_Od='" & Date.Today.Year & "-01-01", Sql.Log())
        Assert.Contains("EXEC sp_ZacuvajFiKonta @FiId=1, @RbrFi=1, @Kto_Anal='7600'", Sql.Log())
    End Sub

    <Fact>
    Public Sub FinansiskaTabelaBrisenjeNaPoslednotoRedGoBriseSamoNegovotoKonto()
        Dim Stavki As String() = Nothing, Konta As String() = Nothing
        ' a-fitab: table 2 with rows 1 (account 7600) and 2 (account 1200), saved and reopened;
        ' row 2, the last numbered one, deleted and the table saved again: 7600 stays with row 1.
        Sql.VoEkran(Of WTrgP.MaskFiTab)(Poraki, SqlStandIn.Meni("a-fitab"),
            Sub(m)
                ' l is kept so that the cursor can be moved on the table's rows without looking
                ' the grid up again.
                Dim l = CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd)
                Vnesi(m, "txtFiId", "2")
                Vnesi(m, "txtIme", "Prihodi i pobaruvanja")
                ' Each inner array holds the row number, the description and that row's account.
                For Each r In {({"1", "Prihodi", "7600"}), ({"2", "Pobaruvanja", "1200"})}
                    VnesiRed(m, "lstStavki", CInt(r(0)), {"opis", "odkade", "znak"}, {"txtOpis", "txtOdKade", "txtZnak"}, {r(1), "K", "+"})
                    ' Down to the next row and back, as a user moves: the row takes its number.
                    l.OdiNaRedicaKolona(CInt(r(0)) + 1, "opis")
                    l.OdiNaRedicaKolona(CInt(r(0)), "odkade")
                    ' The account always goes on row 1 of lstKonta, because that grid shows only
                    ' the accounts of the current table row.
                    VnesiRed(m, "lstKonta", 1, {"kto", "dp", "znak"}, {"txtKto", "txtDP", "txtZnakK"}, {r(2), "SP", "+"})
                    CType(SqlStandIn.Kontrola(m, "lstKonta"), WTrgP.NasLstEd).OdiNaRedicaKolona(2, "kto")
                Next
                Pritisni(m, "cmdPotv")
                Vnesi(m, "txtFiId", "2")
                ' Row 2 is selected so that cmdBrisiRed removes it.
                l.OdiNaRedicaKolona(2, "opis")
                Pritisni(m, "cmdBrisiRed")
                Pritisni(m, "cmdPotv")
                Vnesi(m, "txtFiId", "2")
                Stavki = Redovi(m, "lstStavki", "rbr", "opis")
                ' Returning to row 1 makes lstKonta show row 1's accounts before they are read.
                l.OdiNaRedicaKolona(1, "odkade")
                Konta = Redovi(m, "lstKonta", "kto")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"1|Prihodi"}, Stavki)
        Assert.Equal({"7600"}, Konta)
        ' The save of row 2's account did happen before the delete.
        Assert.Contains("EXEC sp_ZacuvajFiKonta @FiId=2, @RbrFi=2, @Kto_Anal='1200'", Sql.Log())
        ' Account 1200 must never have been written under row 1.
        Assert.DoesNotContain("@FiId=2, @RbrFi=1, @Kto_Anal='1200'", Sql.Log())
    End Sub

    <Fact>
    Public Sub KlasaISintetickoKontoDodajNajdiIzmeni()
        ' a-sm-drgpom: a class of the chart of accounts and a synthetic account in it.
        Assert.Equal("Prihodi|PRIH", DodajNajdiIzmeni(Of WTrgP.MaskKlas)("a-klas", "7", {"txtIme", "txtSIme"}, {"Prihod", "PR"}, {"Prihodi", "PRIH"}))
        Assert.Equal("Prihodi od prodazba na stoki", DodajNajdiIzmeni(Of WTrgP.MaskSint)("a-sint", "761", {"txtIme"}, {"Prihodi od stoki"}, {"Prihodi od prodazba na stoki"}))
        Assert.Empty(Poraki)
        Assert.Contains("EXEC SP_IzmeniKlas @Kto_Klas='7', @ImeKlasa='Prihodi'", Sql.Log())
        Assert.Contains("EXEC SP_IzmeniSint @Kto_Sint='761', @ImeSint='Prihodi od prodazba na stoki'", Sql.Log())
    End Sub

    <Fact>
    Public Sub ServisZemjodNarackaZaMontazaSePrimaIPovtornoOtvora()
        Dim Broj As String = Nothing, Procitano As String = Nothing, Montaza As Boolean
        ' a-servis-zemjod's intake (a-servis_rn_priem_zik): an air-conditioning order of unit 94,
        ' the mounting option chosen; saved and reopened.
        Sql.VoEkran(Of WTrgP.MsgKraj)(Poraki,
            Sub()
                ' The mounting intake under its own menu code; it is opened directly, so the last
                ' callback answers its MsgKraj.
                Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-servis_rn_priem_zik", "", "", "", Nothing, Nothing)
                Vnesi(m, "txtSifOETros", "94")
                Dim Pole As Control = SqlStandIn.Kontrola(m, "txtBrRabNal")
                Pole.Focus()
                ' The proposed number is read while the field has focus, before tabbing on.
                Broj = Pole.Text
                m.SelectNextControl(Pole, True, True, True, True)
                Vnesi(m, "txtSifKup", "000002")
                Vnesi(m, "txtImeKlient", "Petar")
                Vnesi(m, "txtOpis", "Montaza na klima")
                Vnesi(m, "txtSifProiz", "002001")
                ' Choosing the mounting option is what sends @Tip_Operacija='M' in the save
                ' checked below.
                CType(SqlStandIn.Kontrola(m, "optAltMont"), RadioButton).Checked = True
                Pritisni(m, "cmdPotv")
                Vnesi(m, "txtSifOETros", "94")
                Vnesi(m, "txtBrRabNal", Broj)
                Procitano = SqlStandIn.Kontrola(m, "txtSifKup").Text & "|" & SqlStandIn.Kontrola(m, "txtImeKlient").Text & "|" & SqlStandIn.Kontrola(m, "txtOpis").Text
                ' The option is read after the reopen, so it reflects what was stored.
                Montaza = CType(SqlStandIn.Kontrola(m, "optAltMont"), RadioButton).Checked
                m.Close()
            End Sub, Sub(q) q.DialogResult = DialogResult.Yes)
        Assert.Empty(Poraki)
        ' Unit 94 holds orders 1 and 2 (seed/93-servis.sql) and 94 (seed/99i-bazaak2.sql).
        Assert.Equal("95", Broj)
        Assert.Equal("000002|Petar|Montaza na klima", Procitano)
        Assert.True(Montaza)
        ' Single requires exactly one save line for 94/95.
        Dim Zacuvaj As String = Sql.Log().Split({vbLf}, StringSplitOptions.None).Single(Function(l) l.Contains("EXEC SP_ZacuvajRabNal @Sifra_oeRab=94, @Broj_RabN=95 OUTPUT"))
        Assert.Contains("@Tip_Operacija='M'", Zacuvaj)
    End Sub
    <Fact>
    Public Sub ServisnaNarackaGiCuvaRabotniteCasoviKajZemjod()
        ' Konfig zemjod: service order 93/1 (a-servis_rn_priem) opens with its labour hours (3 hours
        ' of worker 9301 at 500); its description changed and the machine typed, saved, the hours
        ' are written again and come back with it.
        Dim Polje = GetType(WTrgP.TekParam).GetField("Zemjod")
        ' The old value is kept so that Finally can restore it for the other tests in the
        ' collection.
        Dim Bese As Object = Polje.GetValue(Nothing)
        Dim Casovi As String() = Nothing, Posle As String() = Nothing, Opis As String = Nothing
        Try
            Sql.VoEkran(Of WTrgP.MsgKraj)(Poraki,
                Sub()
                    ' After the login, which reads Konfig into TekParam.
                    Polje.SetValue(Nothing, "D")
                    Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-servis_rn_priem", "", "", "", Nothing, Nothing)
                    ' Otvori types unit 93 and order 1 to load the order, then returns the
                    ' labour-hours rows.
                    Dim Otvori = Function()
                                     Vnesi(m, "txtSifOETros", "93")
                                     Vnesi(m, "txtBrRabNal", "1")
                                     Return Redovi(m, "lstRabCasovi", "sif-rab", "ime-rab", "operac", "rab-casovi", "cena-cas")
                                 End Function
                    ' The hours are read before any change, so that they can be compared with the
                    ' hours after the save.
                    Casovi = Otvori()
                    Vnesi(m, "txtOpis", "Servis traktor i prikolka")
                    Vnesi(m, "txtSifProiz", "930001")
                    Pritisni(m, "cmdPotv")
                    Posle = Otvori()
                    Opis = SqlStandIn.Kontrola(m, "txtOpis").Text
                    m.Close()
                End Sub, Sub(q) q.DialogResult = DialogResult.Yes)
        Finally
            ' The setting is restored even if the screen throws.
            Polje.SetValue(Nothing, Bese)
        End Try
        Assert.Empty(Poraki)
        ' ".0000" is stripped before ".00", so hours 3.0000 and price 500.0000 compare as 3 and
        ' 500.
        Assert.Equal({"9301|Marko Markovski|Popravka|3|500"}, Casovi.Select(Function(r) r.Replace(".0000", "").Replace(".00", "")).ToArray())
        ' The hours after the save must equal those before it, row for row.
        Assert.Equal(Casovi, Posle)
        Assert.Equal("Servis traktor i prikolka", Opis)
        ' The hours are deleted and then written again; the statements are matched only up to the
        ' RabNalID parameter.
        Assert.Contains("EXEC sp_BrisiRabNalIzrab @RabNalID=", Sql.Log())
        Assert.Contains("EXEC sp_ZacuvajRabNalIzrab @RabNalID=", Sql.Log())
    End Sub

End Class
