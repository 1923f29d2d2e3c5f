' Tests for the program's loan, reminder, interest-list and card-account screens, each driven
' through SqlStandIn as a user would drive them. A test opens a screen by menu code, either with
' SqlStandIn.Meni or with MeniAktSite.MeniAkt inside Sql.VoEkran. It then fills fields with Vnesi,
' Datum and VnesiRed, which focus a control, set it and move on so the screen's own validation
' runs, and presses buttons with Pritisni. Results are read back from the screen, from report
' windows (Izvestaj, Pecatenje), from edit grids (Redovi) or straight from the database
' (Procitaj). The checks compare number-normalised text (Brojki) and look in Sql.Log() for the
' exact stored-procedure calls. Konfig changes and thread-culture changes are undone inside the
' same test.
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Customer cards, loans and interest. Each job is typed into its screen as a user does,
''' saved and reopened, or its report is shown from stored rows (seed/98f-kartici.sql: card holder
''' 00004201, loan 1/42 with three instalments of 1000, the first paid; holder 00004202, loans 1/43 and 1/44).
''' </summary>
<Collection("WTrgP")>
Public Class KarticiTests
    ''' <summary>
    ''' Windows other than the type given to VoEkran are collected here. Most tests assert that it
    ''' is empty, so any unexpected window fails the test; a few compare its trimmed texts with the
    ''' program's expected message.
    ''' </summary>
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    ''' <summary>
    ''' The SqlStandIn fixture of the WTrgP collection is kept for every test. Rows one test saves
    ''' or inserts through it stay in the database for later tests.
    ''' </summary>
    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Types Tekst into a field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        ' The field is focused before its text is set. Moving focus away afterwards then raises
        ' its Validating/Validated events, which a bare Text assignment would not do.
        Pole.Focus()
        Pole.Text = Tekst
        ' The arguments are forward, tab stops only, nested and wrap. Focus leaves the field even
        ' when it is the last one in the tab order.
        Ekran.SelectNextControl(Pole, True, True, True, True)
        ' Queued messages are pumped here, so that whatever the field's handlers post or show is
        ' handled before the test reads or types the next thing.
        Application.DoEvents()
    End Sub

    Private Shared Sub Pritisni(ByVal Ekran As Form, ByVal Ime As String)
        ' PerformClick raises Click only when the button can be selected. A disabled or hidden
        ' button is silently skipped rather than failing here.
        CType(SqlStandIn.Kontrola(Ekran, Ime), Button).PerformClick()
        ' This lets message boxes or windows opened by the click be handled and picked up by
        ' VoEkran before the next step.
        Application.DoEvents()
    End Sub

    ''' <summary>Sets a date field and moves on.</summary>
    Private Shared Sub Datum(ByVal Ekran As Form, ByVal Ime As String, ByVal Den As Date)
        ' Declared as Object so that Value can be set late-bound on whichever date control the
        ' screen uses.
        Dim Pole As Object = SqlStandIn.Kontrola(Ekran, Ime)
        CType(Pole, Control).Focus()
        Pole.Value = Den
        ' Unlike Vnesi there is no DoEvents after moving on. The following Vnesi or Pritisni pumps
        ' the messages instead.
        Ekran.SelectNextControl(CType(Pole, Control), True, True, True, True)
    End Sub

    ''' <summary>
    ''' Opens the menu code's screen and runs Akcija on it; the program's own messages of type T
    ''' (MsgKopce from Msg.Kazi, MsgOpst from Msg.Por) go to Kazani, other windows to Poraki.
    ''' </summary>
    Private Sub VoMaska(Of T As Form)(ByVal Kod As String, ByVal Kazani As List(Of String), ByVal Akcija As Action(Of Form))
        ' The action passed to VoEkran opens the screen itself, so the screen is not a child found
        ' afterwards. Messages of type T go to the second callback rather than to Poraki.
        Sql.VoEkran(Of T)(Poraki,
            Sub()
                ' MeniAkt is given only the menu code; the other arguments are empty strings and
                ' Nothing, and the returned form is the screen Akcija works on.
                Dim m As Form = WTrgP.MeniAktSite.MeniAkt(Kod, "", "", "", Nothing, Nothing)
                Akcija(m)
                ' The screen is closed once Akcija is done, so the next test starts with it gone.
                m.Close()
            End Sub, Sub(p)
                         Dim o As Object = p
                         ' A MsgKopce carries two texts, which are joined with a space; any other
                         ' message type yields only Poraka. Both are trimmed, so tests compare
                         ' exact strings such as "Ili rata ili uplata".
                         Kazani.Add(If(TypeOf p Is WTrgP.MsgKopce, o.Poraka & " " & o.Poraka2, CStr(o.Poraka)).Trim())
                     End Sub)
    End Sub

    ''' <summary>The text the screen's error provider (GreskaProv) shows beside a field.</summary>
    Private Shared Function GreskaKaj(ByVal Ekran As Form, ByVal Pole As Control) As String
        ' GreskaProv is read by reflection from a non-public instance field. A screen without that
        ' field leaves GetField returning Nothing, and the call then throws.
        Dim Prov = CType(Ekran.GetType().GetField("GreskaProv", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(Ekran), ErrorProvider)
        ' An ErrorProvider returns an empty string for a control with no error set. A field that
        ' passed validation therefore reads as "".
        Return Prov.GetError(Pole)
    End Function

    ''' <summary>The review grid the screen opened, its rows as the given columns joined by "|" (closed after reading).</summary>
    Private Shared Function Izvestaj(ByVal ParamArray Koloni As String()) As String()
        ' Last() takes the most recently opened report window. Because each call closes the window
        ' it read, successive calls read successive reports.
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        ' The review window shows its rows in a DataGrid named dgIzv, not in a DataGridView.
        Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
        ' Rows are taken from the grid's CurrencyManager, so they come in the order and filter the
        ' grid shows. Rows whose first requested column is empty are dropped, because their joined
        ' text starts with "|".
        Dim Redovi As String() = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of System.Data.DataRowView)().
            Select(Function(r) String.Join("|", Koloni.Select(Function(k) Convert.ToString(r(k))))).Where(Function(r) Not r.StartsWith("|")).ToArray()
        Izv.Close()
        Return Redovi
    End Function

    ''' <summary>
    ''' The replacements run in this order. For "1000.0000", replacing ".00" first would leave
    ''' "100000", while taking ".0000" first gives "1000". " 00:00:00" is removed so that a date
    ''' such as "2026-12-01 00:00:00" compares as "2026-12-01".
    ''' </summary>
    Private Shared Function Brojki(ByVal Redovi As String()) As String()
        Return Redovi.Select(Function(r) r.Replace(".0000", "").Replace(".00", "").Replace(" 00:00:00", "")).ToArray()
    End Function

    <Fact>
    Public Sub UplataPoKreditSeZacuvuvaIPovtornoOtvora()
        Dim Broj As String = Nothing, Procitano As String = Nothing, Kazani As New List(Of String)
        ' MsgKopce is the message type collected here, so the refusal shown when both amounts are
        ' filled ends up in Kazani.
        VoMaska(Of WTrgP.MsgKopce)("a-upl_pokredit", Kazani,
            Sub(m)
                Vnesi(m, "txtOrgEd", "1")
                Vnesi(m, "txtBrKredit", "43")
                ' The transaction number the screen proposes for loan 1/43 is read and typed back,
                ' so its validation runs with it; the test expects 2.
                Broj = SqlStandIn.Kontrola(m, "txtRbrTrans").Text
                Vnesi(m, "txtRbrTrans", Broj)
                ' Filling both the instalment (Dolzi) and the payment (Pobaruva) is refused on
                ' save, and nothing is stored.
                Vnesi(m, "txtDolzi", "1000")
                Vnesi(m, "txtPobaruva", "1000")
                Pritisni(m, "cmdPotv")
                ' With Dolzi back at 0 only the payment of 1000 remains, so the second save goes
                ' through with the new due date.
                Vnesi(m, "txtDolzi", "0")
                Datum(m, "txtDatDosp", New Date(2027, 1, 5))
                Pritisni(m, "cmdPotv")
                ' Typing the key again (unit, loan, transaction number) loads the stored
                ' transaction, which shows that the save reached the database.
                Vnesi(m, "txtOrgEd", "1")
                Vnesi(m, "txtBrKredit", "43")
                Vnesi(m, "txtRbrTrans", Broj)
                ' The date is read through the late-bound Value and formatted as yyyy-MM-dd, so
                ' the check does not depend on the machine's date format.
                Procitano = SqlStandIn.Kontrola(m, "txtPobaruva").Text & "|" & Format(CDate(CType(SqlStandIn.Kontrola(m, "txtDatDosp"), Object).Value), "yyyy-MM-dd")
            End Sub)
        Assert.Empty(Poraki)
        ' Both an instalment and a payment typed: the program's own message, nothing saved.
        Assert.Equal({"Ili rata ili uplata"}, Kazani.ToArray())
        Assert.Equal("2", Broj)
        ' ".00" is removed, so a stored amount shown as "1000.00" compares as "1000".
        Assert.Equal("1000|2027-01-05", Procitano.Replace(".00", ""))
        Assert.Contains("EXEC sp_ZacuvajKreditTransakc @Sifra_oe='1', @Broj_kredit=43, @Rbr_KreditTrans=2", Sql.Log())
    End Sub

    Private Shared Function Procitaj(ByVal Upit As String) As Object
        ' Statements run on the program's own connection, read by reflection from ModPrv's cn
        ' field. That connection must already be open, which holds once VoEkran has logged the
        ' program in.
        Dim cn As SqlClient.SqlConnection = CType(SqlStandIn.ModPrv.GetField("cn").GetValue(Nothing), SqlClient.SqlConnection)
        Using k As New SqlClient.SqlCommand(Upit, cn)
            ' For INSERT and UPDATE there is no result set, so ExecuteScalar returns Nothing. Only
            ' the SELECT calls use the returned value.
            Return k.ExecuteScalar()
        End Using
    End Function

    <Fact>
    Public Sub UplataKojaZatvoraDveRatiSeMenuvaIGiZadrzuvaDvataVrski()
        ' Loan 1/45 of holder 00004202: instalments 1 and 2 of 500, both paid by payment 3 (two
        ' links). The payment's due date is changed and saved: both links are written again.
        Dim Posle As String = Nothing, Kazani As New List(Of String)
        ' MsgKopce messages are routed to Kazani, which must stay empty here: the due-date change
        ' must be accepted without any message.
        VoMaska(Of WTrgP.MsgKopce)("a-upl_pokredit", Kazani,
            Sub(m)
                ' Loan 1/45 is created for holder 00004202 with two instalments and a total
                ' principal of 1000.
                Procitaj("INSERT INTO Kredit (Sifra_oe, Broj_kredit, Sifra_Kor, Datum_Kredit, DatumPoc_Kredit, Broj_rati, VkupenProcQualerex, Nacin_presm, VkupnaGlavnica, VkupnaKamata, PlatenoVednas, Kurs, OpisKredit, Status_kredit, ProcQualerex) " &
                         "VALUES (1, 45, '00004202', '2026-11-01', '2026-12-01', 2, 0, 1, 1000, 0, 0, 1, 'Masina', 1, 0)")
                ' The rows are instalments 1 and 2 of 500 each, marked paid (Plateno_Dolzi 500),
                ' and payment 3 of 1000 (Plateno_Pobaruva 1000).
                Procitaj("INSERT INTO KreditTransakc (Sifra_oe, Broj_kredit, Rbr_KreditTrans, Dolzi, Pobaruva, Kurs, Datum_Dosp, Plateno_Dolzi, Plateno_Pobaruva) " &
                         "VALUES (1, 45, 1, 500, 0, 1, '2026-12-01', 500, 0), (1, 45, 2, 500, 0, 1, '2027-01-01', 500, 0), (1, 45, 3, 0, 1000, 1, '2026-12-10', 0, 1000)")
                ' Each link ties payment 3 of loan 45 to one instalment for 500, which is the
                ' state the save must rebuild.
                Procitaj("INSERT INTO KreditVrskaZatv VALUES (1, 45, 3, 1, 45, 1, 500, '2026-12-10'), (1, 45, 3, 1, 45, 2, 500, '2026-12-10')")
                Vnesi(m, "txtOrgEd", "1")
                Vnesi(m, "txtBrKredit", "45")
                Vnesi(m, "txtRbrTrans", "3")
                ' Only the payment's due date changes, from 10.12 to 11.12.2026, before it is
                ' saved.
                Datum(m, "txtDatDosp", New Date(2026, 12, 11))
                Pritisni(m, "cmdPotv")
                ' Two links and a paid total of 500 + 500 = 1000 mean that saving rewrote both
                ' links and left the instalments paid.
                Posle = Procitaj("SELECT COUNT(*) FROM KreditVrskaZatv WHERE Broj_Kredit_1 = 45 AND Rbr_KreditTrans_1 = 3").ToString() & "|" &
                        Procitaj("SELECT SUM(Plateno_Dolzi) FROM KreditTransakc WHERE Sifra_oe = 1 AND Broj_kredit = 45").ToString()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Empty(Kazani)
        ' SUM over a decimal column gives text such as "1000.00", which is why ".00" is removed
        ' before comparing.
        Assert.Equal("2|1000", Posle.Replace(".00", ""))
    End Sub

    <Fact>
    Public Sub NovaUplataGoZacuvuvaPredlozeniotKursSoSiteDecimali()
        ' Konfig kredit_def_kurs 61.537: a new payment on loan 1/46 proposes that rate, and tabbing
        ' through the field keeps it whole (not 61.54) for the save.
        Dim Kurs As String = Nothing, Kazani As New List(Of String)
        ' VoEkran is called directly, not through VoMaska, so that the Konfig change can be
        ' wrapped around the whole screen session in Try/Finally.
        Sql.VoEkran(Of WTrgP.MsgKopce)(Poraki,
            Sub()
                ' The default rate is set before the screen opens, so a new payment on this loan
                ' proposes 61.537.
                Procitaj("UPDATE Konfig SET kredit_def_kurs = 61.537")
                Try
                    Procitaj("INSERT INTO Kredit (Sifra_oe, Broj_kredit, Sifra_Kor, Datum_Kredit, DatumPoc_Kredit, Broj_rati, VkupenProcQualerex, Nacin_presm, VkupnaGlavnica, VkupnaKamata, PlatenoVednas, Kurs, OpisKredit, Status_kredit, ProcQualerex) " &
                             "VALUES (1, 46, '00004202', '2026-11-01', '2026-12-01', 1, 0, 1, 600, 0, 0, 1, 'Frizider', 1, 0)")
                    Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-upl_pokredit", "", "", "", Nothing, Nothing)
                    Vnesi(m, "txtOrgEd", "1")
                    Vnesi(m, "txtBrKredit", "46")
                    ' The proposed transaction number is typed back so the field's validation
                    ' accepts it.
                    Vnesi(m, "txtRbrTrans", SqlStandIn.Kontrola(m, "txtRbrTrans").Text)
                    Vnesi(m, "txtPobaruva", "600")
                    ' The proposed rate is typed back unchanged, as tabbing through the field
                    ' would do. The stored Kurs shows whether that pass kept all three decimals.
                    Vnesi(m, "txtKurs", SqlStandIn.Kontrola(m, "txtKurs").Text)
                    Datum(m, "txtDatDosp", New Date(2027, 1, 5))
                    Pritisni(m, "cmdPotv")
                    ' The rate is read straight from KreditTransakc after the save, not from the
                    ' screen.
                    Kurs = Procitaj("SELECT Kurs FROM KreditTransakc WHERE Sifra_oe = 1 AND Broj_kredit = 46").ToString()
                    m.Close()
                Finally
                    ' The default is reset even if the screen throws, so later tests do not see
                    ' the rate.
                    Procitaj("UPDATE Konfig SET kredit_def_kurs = NULL")
                End Try
            End Sub, Sub(p)
                         Dim o As Object = p
                         ' Same routing as in VoMaska: a MsgKopce gives its two texts joined by a
                         ' space, any other message gives its Poraka, trimmed.
                         Kazani.Add(If(TypeOf p Is WTrgP.MsgKopce, o.Poraka & " " & o.Poraka2, CStr(o.Poraka)).Trim())
                     End Sub)
        Assert.Empty(Poraki)
        Assert.Empty(Kazani)
        ' The column stores extra decimal places, so trailing zeros are trimmed: for example,
        ' "61.537000" becomes "61.537".
        Assert.Equal("61.537", Kurs.TrimEnd("0"c))
    End Sub

    <Fact>
    Public Sub PregledKartickaSpecifikacijaISkalaNaKrediti()
        Dim Pregled As String() = Nothing, Rati As String() = Nothing, Kart As String() = Nothing, Spec As String() = Nothing, Skala As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgKredit)(Poraki, SqlStandIn.Meni("a-pregledkredit"),
            Sub(p)
                Vnesi(p, "txtSifra_Kor", "00004201")
                Pritisni(p, "cmdPrikazi")
                ' The same review window reads the loans of holder 00004201, one row per loan with
                ' its totals and status name.
                Pregled = Izvestaj("Broj_kredit", "ImeKor", "Vkupno", "Plateno", "Dolg", "ImeStatusKredit")
                ' optSoRati switches the same screen to one row per instalment, with Ostatok =
                ' Dolzi - Plateno (1000 - 1000 = 0 for the first).
                CType(SqlStandIn.Kontrola(p, "optSoRati"), RadioButton).Checked = True
                Pritisni(p, "cmdPrikazi")
                Rati = Izvestaj("Rbr_KreditTrans", "Datum_Dosp", "Dolzi", "Plateno", "Ostatok")
            End Sub)
        Sql.VoEkran(Of WTrgP.PodgKartKredit)(Poraki, SqlStandIn.Meni("a-kartkredit"),
            Sub(p)
                Vnesi(p, "txtSifOE", "1")
                Vnesi(p, "txtBrKredit", "42")
                Pritisni(p, "cmdPrikazi")
                ' The loan card lists every transaction with a running Saldo, whether charge or
                ' payment.
                Kart = Izvestaj("Rbr_KreditTrans", "Datum", "Dolzi", "Pobaruva", "Saldo")
            End Sub)
        Sql.VoEkran(Of WTrgP.PodgSpecifKredit)(Poraki, SqlStandIn.Meni("a-specifkredit"),
            Sub(p)
                Vnesi(p, "txtSifra_Kor", "00004201")
                Pritisni(p, "cmdPrikazi")
                Spec = Izvestaj("Sifra_Kor", "BrojKrediti", "Vkupno", "Plateno", "Dolg")
            End Sub)
        Sql.VoEkran(Of WTrgP.PodgKreditSkalaDatum)(Poraki, SqlStandIn.Meni("a-kreditskaladatum"),
            Sub(p)
                ' The scale report takes loans up to 31.12.2026 and counts days late as of
                ' 15.2.2027.
                Datum(p, "txtDatum_Kredit_Do", New Date(2026, 12, 31))
                Datum(p, "txtDatum_Presm", New Date(2027, 2, 15))
                Vnesi(p, "txtSifra_Kor", "00004201")
                ' The typed 30 becomes the scale bound; the log check below shows it passed to the
                ' procedure as '30,'.
                Vnesi(p, "txtNadPodX", "30")
                Pritisni(p, "cmdPrikazi")
                Skala = Izvestaj("Rbr_KreditTrans", "Denovi", "Neplateno", "Skala")
            End Sub)
        Assert.Empty(Poraki)
        ' Loan 1/42: 3000 in three instalments, the first paid by payment 4.
        Assert.Equal({"42|Marija Kreditna|3000|1000|2000|Redovno"}, Brojki(Pregled))
        Assert.Equal({"1|2026-12-01|1000|1000|0", "2|2027-01-01|1000|0|1000", "3|2027-02-01|1000|0|1000"}, Brojki(Rati))
        ' The running Saldo is traced as follows: instalment 1 +1000 gives 1000, payment 4 -1000
        ' gives 0, instalment 2 gives 1000, and instalment 3 gives 2000.
        Assert.Equal({"1|2026-12-01|1000|0|1000", "4|2026-12-01|0|1000|0", "2|2027-01-01|1000|0|1000", "3|2027-02-01|1000|0|2000"}, Brojki(Kart))
        ' One loan for the holder, with the same 3000 / 1000 / 2000 as the overview row.
        Assert.Equal({"00004201|1|3000|1000|2000"}, Brojki(Spec))
        ' On 15.2.2027 instalment 2 is 45 days late (above the 30-day scale), instalment 3 14 days.
        Assert.Equal({"2|45|1000|-1", "3|14|1000|30"}, Brojki(Skala))
        Assert.Contains("EXEC sp_Krediti_SkalaNaDatumi @Datum_kredit_Do='2026-12-31 00:00:00.000', @Datum_Presm='2027-02-15 00:00:00.000', @Sifra_Kor='00004201', @Skala='30,'", Sql.Log())
    End Sub
    ''' <summary>The rows the newest report window shows in its print viewer, cells joined by "|"; the window is closed.</summary>
    Private Shared Function Pecatenje() As String()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        ' The first DataGridView inside the CrystalReportViewer holds the printed rows.
        Dim Tabela As DataGridView = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single().Controls.OfType(Of DataGridView)().First()
        ' Values are not normalised here, and callers apply Brojki where they need it.
        ' Convert.ToString turns an empty or DBNull cell into "", which gives the "||" in the
        ' reminder rows.
        Dim Redovi As String() = Tabela.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).
            Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell)().Select(Function(c) Convert.ToString(c.Value)))).ToArray()
        Izv.Close()
        Return Redovi
    End Function

    <Fact>
    Public Sub PecatenjeNaRatiIOpomenaZaKredit()
        Dim Rati As String() = Nothing, Opomena As String() = Nothing, Kazani As New List(Of String)
        VoMaska(Of WTrgP.MsgOpst)("a-pecdok_kredit", Kazani,
            Sub(p)
                ' btnPreview sends the report to the screen instead of the printer, so Pecatenje
                ' can read it.
                CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                Vnesi(p, "txtOrgEd", "1")
                ' The first press comes before a loan number is typed, and it brings the screen's
                ' own message into Kazani (type MsgOpst here).
                Pritisni(p, "cmdPrikazi")
                Vnesi(p, "txtBrKredit", "42")
                CType(SqlStandIn.Kontrola(p, "optRati"), RadioButton).Checked = True
                Pritisni(p, "cmdPrikazi")
                Rati = Pecatenje()
                CType(SqlStandIn.Kontrola(p, "optOpomena"), RadioButton).Checked = True
                ' The date of calculation decides the days late: from 1.1.2027 to 15.2.2027 is 31
                ' + 14 = 45, and from 1.2.2027 it is 14.
                Datum(p, "txtDatPresm", New Date(2027, 2, 15))
                Pritisni(p, "cmdPrikazi")
                Opomena = Pecatenje()
            End Sub)
        Assert.Empty(Poraki)
        ' Printed without a loan number: the program's own message.
        Assert.Equal({"Vn org ed br dok"}, Kazani.ToArray())
        Assert.Equal({"1|2026-12-01|1000|1000|0", "2|2027-01-01|1000|0|1000", "3|2027-02-01|1000|0|1000"}, Brojki(Rati))
        ' The reminder on 15.2.2027: the two unpaid instalments and the days they are late.
        Assert.Equal({"1|42|00004201|Marija Kreditna||Bitola|2|2027-01-01|1000|45", "1|42|00004201|Marija Kreditna||Bitola|3|2027-02-01|1000|14"}, Brojki(Opomena))
    End Sub
    <Fact>
    Public Sub OpomenaZaKreditSeZacuvuvaIPovtornoOtvora()
        Dim Broj As String = Nothing, Nepoznat As String = Nothing, Procitano As String = Nothing, Kazani As New List(Of String)
        ' MsgKopce messages must stay empty: an unknown reminder type is marked beside the field,
        ' not in a message.
        VoMaska(Of WTrgP.MsgKopce)("a-opomenakredit", Kazani,
            Sub(m)
                Vnesi(m, "txtOrgEd", "1")
                Vnesi(m, "txtBrKredit", "42")
                ' The field is focused before its text is read, and the number found there is
                ' typed back. The test expects 1, the first reminder of loan 1/42.
                SqlStandIn.Kontrola(m, "txtBrOpomena").Focus()
                Broj = SqlStandIn.Kontrola(m, "txtBrOpomena").Text
                Vnesi(m, "txtBrOpomena", Broj)
                Datum(m, "txtDatOpomena", New Date(2027, 1, 20))
                ' Type 77 is not stored, so the error provider marks the field; 42 is then typed
                ' over it.
                Vnesi(m, "txtTip_Opomena", "77")
                Nepoznat = GreskaKaj(m, SqlStandIn.Kontrola(m, "txtTip_Opomena"))
                Vnesi(m, "txtTip_Opomena", "42")
                Vnesi(m, "txtKratok_Opis_Opomena", "Rata 2 docni")
                Pritisni(m, "cmdPotv")
                Vnesi(m, "txtOrgEd", "1")
                Vnesi(m, "txtBrKredit", "42")
                Vnesi(m, "txtBrOpomena", Broj)
                ' Reopening by key loads the stored reminder, and lblIme shows the name looked up
                ' for type 42.
                Procitano = SqlStandIn.Kontrola(m, "txtTip_Opomena").Text & "|" & SqlStandIn.Kontrola(m, "lblIme").Text & "|" & SqlStandIn.Kontrola(m, "txtKratok_Opis_Opomena").Text
            End Sub)
        Assert.Empty(Poraki)
        Assert.Empty(Kazani)
        Assert.Equal("1", Broj)
        ' An unknown reminder type: the program marks the field "Nepostoi".
        Assert.Equal("Nepostoi", Nepoznat)
        Assert.Equal("42|Pismena opomena|Rata 2 docni", Procitano)
        Assert.Contains("EXEC sp_ZacuvajKreditOpomena @Sifra_oe='1', @Broj_kredit=42, @Broj_Opomena=1, @Datum_Opomena='2027-01-20 00:00:00.000', @Tip_Opomena='42'", Sql.Log())
    End Sub
    <Fact>
    Public Sub ZatvoranjeNaKredit()
        Dim Saldo As String = Nothing, Posle As String = Nothing, Pat As Integer = 0
        ' a-zatv-kredit opens loan 1/44 read-only; its button opens the closing (ObrZatvKredit).
        Sql.VoEkran(Of WTrgP.ObrZatvKredit)(Poraki,
            Sub()
                ' Pass 1 opens the closing and is refused with the open status; pass 2 closes the
                ' loan with status 9; pass 3 only reads the loan back.
                For i As Integer = 1 To 3
                    ' A fresh a-zatv-kredit screen is opened on each pass, and the loan's unit and
                    ' number are typed again.
                    Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-zatv-kredit", "", "", "", Nothing, Nothing)
                    Vnesi(m, "txtSifOE", "1")
                    Vnesi(m, "txtBroj_Kredit", "44")
                    If i = 3 Then
                        Posle = SqlStandIn.Kontrola(m, "lblImeStatus").Text & "|" & SqlStandIn.Kontrola(m, "lblSumSaldo").Text
                        m.Close()
                    Else
                        ' The button opens ObrZatvKredit, which VoEkran hands to the callback
                        ' below.
                        Pritisni(m, "cmdZatvoriKredit")
                    End If
                Next
            End Sub,
            Sub(z)
                ' Pat counts the closing screens opened, so the callback knows whether this is the
                ' first or second attempt.
                Pat += 1
                ' The balance offered for closing is 800 on both passes, since the refused first
                ' attempt wrote nothing.
                Saldo = SqlStandIn.Kontrola(z, "txtSaldo").Text
                ' First with the loan's own status (1, open), refused; then Zatvoren (9).
                If Pat = 2 Then CType(SqlStandIn.Kontrola(z, "lstKreditStatus"), Object).NajdiPrikazi("9", "Zatvoren")
                Pritisni(z, "cmdObrabotka")
            End Sub)
        ' The open status is refused; once closed, the loan opens with the program's note that it is
        ' closed and a balance of 0: the 800 still owed is written off as a charge of -800.
        Assert.Equal({"Nesoodveten STATUS NA KREDIT", "KREDITOT E VEKE ZATVOREN"}, Poraki.Select(Function(p) p.Trim()).Where(Function(p) p <> "").ToArray())
        Assert.Equal("800", Saldo)
        Assert.EndsWith("|0.00", Posle)
        ' Closing writes transaction 2 with Dolzi -800, which brings the balance from 800 to the
        ' 0.00 read on pass 3.
        Assert.Contains("EXEC sp_ZacuvajKreditTransakc @Sifra_oe='1', @Broj_kredit=44, @Rbr_KreditTrans=2, @Dolzi=-800, @Pobaruva=0", Sql.Log())
        Assert.Contains("EXEC SP_Stavi_Status_Kredit @Sifra_Oe='1', @Broj_Kredit='44', @Status_Kredit='9'", Sql.Log())
    End Sub
    ''' <summary>Types a grid row cell by cell as a user does (a date as yyyy-MM-dd into its date editor), then moves up to the first row.</summary>
    Private Shared Sub VnesiRed(ByVal Ekran As Form, ByVal Mreza As String, ByVal Red As Integer, ByVal Koloni As String(), ByVal Polinja As String(), ByVal Vrednosti As String())
        ' The grid is a NasLstEd. Its rows are numbered from 1, matching the Enumerable.Range(1,
        ' ...) used in Redovi.
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, Mreza), WTrgP.NasLstEd)
        For i As Integer = 0 To Koloni.Length - 1
            ' Moving to a cell puts the grid in that cell, and the value is then given to the
            ' screen's editor control for the column (Polinja(i)), not to the grid.
            Lista.OdiNaRedicaKolona(Red, Koloni(i))
            Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Polinja(i))
            If TypeOf Pole Is WTrgP.OpstTextDatum Then
                ' Dates are parsed with the invariant culture, so "2026-11-01" means the same day
                ' whatever culture the test has switched the thread to.
                CType(Pole, WTrgP.OpstTextDatum).DatumBox.Value = Date.Parse(Vrednosti(i), Globalization.CultureInfo.InvariantCulture)
            Else
                Pole.Text = Vrednosti(i)
            End If
        Next
        ' Moving back to row 1 makes the grid leave the row just typed, so its last cell is taken
        ' before the next step.
        Lista.OdiNaRedicaKolona(1, Koloni(0))
    End Sub

    ''' <summary>The grid's filled rows as "col1|col2|..." of the given columns.</summary>
    Private Shared Function Redovi(ByVal Ekran As Form, ByVal Mreza As String, ByVal ParamArray Koloni As String()) As String()
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, Mreza), WTrgP.NasLstEd)
        ' Cells come from Lista.Pole(column, row) trimmed. Rows whose cells are all empty join to
        ' only "|" characters and are left out.
        Return Enumerable.Range(1, Lista.BrojNaRedici).Select(Function(r) String.Join("|", Koloni.Select(Function(k) Lista.Pole(k, r).Trim()))).
            Where(Function(s) s.Trim("|"c) <> "").ToArray()
    End Function

    <Fact>
    Public Sub KamatnaListaSeZacuvuvaIPovtornoOtvora()
        Dim Broj As String = Nothing, Zaglavje As String = Nothing, Posle As String() = Nothing
        ' The grid column names, paired by position with the editor controls in Polinja.
        Dim Koloni As String() = {"brdok", "datfak", "rok", "datupl", "iznos"}
        Dim Polinja As String() = {"txtExtBrDok", "txtDatDok", "txtRok", "txtDatUpl", "txtIznos"}
        Sql.VoEkran(Of WTrgP.MaskKLista)(Poraki, SqlStandIn.Meni("a-klistad"),
            Sub(m)
                ' The grid keeps its dates as the machine shows them and reads them back
                ' (Konv.TxtVoDate): here on a Macedonian machine.
                Dim Kultura As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
                ' The culture is set for the whole screen session and put back after the reopened
                ' rows are read.
                Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("mk-MK")
                SqlStandIn.Kontrola(m, "txtBrDok").Focus()
                ' The proposed list number is taken from the field once it has focus, then typed
                ' back.
                Broj = SqlStandIn.Kontrola(m, "txtBrDok").Text
                Vnesi(m, "txtBrDok", Broj)
                Vnesi(m, "txtSifKom", "000001")
                Datum(m, "txtDatKli", New Date(2026, 12, 31))
                Vnesi(m, "txtOpis", "Kamata 2026")
                VnesiRed(m, "lstStavki", 1, Koloni, Polinja, {"F-4201", "2026-11-01", "30", "2026-12-16", "10000"})
                ' For invoice F-4202, 5.11.2026 plus 10 days gives a due date of 15.11.2026. The
                ' payment on 10.11.2026 comes before that and brings the program's message.
                VnesiRed(m, "lstStavki", 2, Koloni, Polinja, {"F-4202", "2026-11-05", "10", "2026-11-10", "2500"})
                ' Only the payment date of row 2 is retyped, to 20.12.2026, which is after the due
                ' date, so the row is accepted.
                VnesiRed(m, "lstStavki", 2, {"datupl"}, {"txtDatUpl"}, {"2026-12-20"})
                Pritisni(m, "cmdPotv")
                ' Typing the saved number again reloads the header and rows from the database.
                Vnesi(m, "txtBrDok", Broj)
                Zaglavje = SqlStandIn.Kontrola(m, "txtSifKom").Text & "|" & SqlStandIn.Kontrola(m, "txtOpis").Text & "|" & SqlStandIn.Kontrola(m, "lblVkIzn").Text
                ' datdosp is not typed; it is the due date the screen derives from datfak and rok
                ' (1.11 + 30 days gives 1.12).
                Posle = Redovi(m, "lstStavki", "brdok", "datfak", "rok", "datdosp", "datupl", "iznos")
                Threading.Thread.CurrentThread.CurrentCulture = Kultura
            End Sub)
        ' The second invoice first paid before it fell due: the program's own message.
        Assert.Equal({"Datumot na uplata treba da e pogolem od Dospevanje"}, Poraki.Select(Function(p) p.Trim()).ToArray())
        Assert.StartsWith("000001|Kamata 2026|", Zaglavje)
        ' The values come back in the culture's form: short dates such as 01.11.26 and amounts
        ' with a decimal comma, 10000,00.
        Assert.Equal({"F-4201|01.11.26|30|01.12.26|16.12.26|10000,00", "F-4202|05.11.26|10|15.11.26|20.12.26|2500,00"}, Posle)
        Assert.Contains("EXEC SP_ZacuvajKLista @Broj=" & Broj & ", @Datum_Qualerex='2026-12-20 00:00:00.000', @Iznos=2500, @Datum_Fakt='2026-11-05 00:00:00.000', @Rok_Dosp=10, @Identif_Br='F-4202'", Sql.Log())
    End Sub
    <Fact>
    Public Sub PecatenjeIAnalitikaNaKamatniListi()
        Dim Lista As String() = Nothing, Analitika As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgBlagajna)(Poraki, SqlStandIn.Meni("a-pecklisti"),
            Sub(p)
                CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                Vnesi(p, "txtBrNal", "4201")
                ' The increase of 1.5 points is added to the list's rate (existing comment: 10.5 +
                ' 1.5 = 12).
                Vnesi(p, "txtZgol", "1.5")
                Pritisni(p, "cmdPrikazi")
                Lista = Pecatenje()
            End Sub)
        Sql.VoEkran(Of WTrgP.PodgAKListi)(Poraki, SqlStandIn.Meni("a-anal_kamlisti"),
            Sub(p)
                CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                Datum(p, "txtOd", New Date(2026, 12, 1))
                Datum(p, "txtDo", New Date(2026, 12, 31))
                Vnesi(p, "txtKom", "000001")
                Vnesi(p, "txtBrKL", "4201")
                Vnesi(p, "txtBrKLDo", "4201")
                Pritisni(p, "cmdPrikazi")
                Analitika = Pecatenje()
            End Sub)
        Assert.Empty(Poraki)
        ' List 4201 at 10.5 % (a-kstapki, from 1.1.2026) raised by 1.5: 15 and 35 days past due.
        Assert.Equal({"F-4211|2026-11-01|30|2026-12-01|2026-12-16|10000|15|12|49.32", "F-4212|2026-11-05|10|2026-11-15|2026-12-20|2500|35|12|28.77"}, Brojki(Lista))
        ' The analysis reckons at the rate itself: 43.15 + 25.17.
        Assert.Equal({"4201|2026-12-31|000001|Kupuvac|2|12500|68.32"}, Analitika)
        Assert.Contains("EXEC sp_PresmKamataKomb @Broj_KLista=4201, @Zgolemuvanje=1.5", Sql.Log())
    End Sub
    <Fact>
    Public Sub StapkiNaKamatnaListaSeZacuvuvaatIPovtornoOtvoraat()
        Dim Posle As String() = Nothing, Postoi As String = Nothing
        Dim Koloni As String() = {"datum-od", "stapka"}, Polinja As String() = {"txtDatum_Od", "txtStapka"}
        Sql.VoEkran(Of WTrgP.MaskKStapki1)(Poraki, SqlStandIn.Meni("a-kstapki1"),
            Sub(m)
                Dim Kultura As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
                ' A Macedonian machine showing dates as dd.MM.yyyy, the form the screen compares them in.
                Dim Mk As New Globalization.CultureInfo("mk-MK")
                ' A CultureInfo made with its constructor is not read-only, so its date pattern
                ' can be changed before it becomes the thread's culture.
                Mk.DateTimeFormat.ShortDatePattern = "dd.MM.yyyy"
                Threading.Thread.CurrentThread.CurrentCulture = Mk
                Vnesi(m, "txtBrQualerexLista", "4201")
                VnesiRed(m, "lstSostav", 1, Koloni, Polinja, {"2026-01-01", "8.5"})
                ' Row 2 gets the same start date as row 1, which the screen refuses.
                VnesiRed(m, "lstSostav", 2, Koloni, Polinja, {"2026-01-01", "9.25"})
                ' The error is read from the date editor's DatumBox, where the screen places it,
                ' not from the OpstTextDatum around it.
                Postoi = GreskaKaj(m, CType(SqlStandIn.Kontrola(m, "txtDatum_Od"), WTrgP.OpstTextDatum).DatumBox)
                ' Row 2 is retyped with 1.7.2026, which is accepted.
                VnesiRed(m, "lstSostav", 2, Koloni, Polinja, {"2026-07-01", "9.25"})
                Pritisni(m, "cmdPotv")
                Vnesi(m, "txtBrQualerexLista", "4201")
                Posle = Redovi(m, "lstSostav", "datum-od", "stapka")
                Threading.Thread.CurrentThread.CurrentCulture = Kultura
            End Sub)
        Assert.Empty(Poraki)
        ' The same date twice: the program marks the date "Postoi" and keeps the row from moving on.
        Assert.Equal("Postoi", Postoi)
        ' The rows come back in the culture set above: a dd.MM.yyyy date with a time part, and
        ' rates with a decimal comma and four decimals.
        Assert.Equal({"01.01.2026 00:00:00|8,5000", "01.07.2026 00:00:00|9,2500"}, Posle)
        Assert.Contains("EXEC SP_ZacuvajKStapki1 @BrQualerexLista=4201, @Datum_Od='2026-07-01 00:00:00.000', @God_Real_St=9.25", Sql.Log())
    End Sub
    ''' <summary>Types the key of a card holder's entry as a-kartprom shows it: unit, holder, date, way of payment, number.</summary>
    Private Shared Sub KlucNaKartProm(ByVal m As Form, ByVal Kor As String, ByVal Den As Date, ByVal Broj As String)
        Vnesi(m, "txtSifraOe", "1")
        Vnesi(m, "txtSifraKor", Kor)
        Datum(m, "txtDatumSka", Den)
        Vnesi(m, "txtSifraNac", "1")
        SqlStandIn.Kontrola(m, "txtBrojSka").Focus()
        ' With an empty Broj the number field is left focused and untyped; the caller then reads
        ' the number it holds.
        If Broj <> "" Then Vnesi(m, "txtBrojSka", Broj)
    End Sub

    <Fact>
    Public Sub SmetkaNaKarticaSeZacuvuvaIPovtornoOtvora()
        Dim Broj As String = Nothing, Procitano As String = Nothing
        Sql.VoEkran(Of WTrgP.MaskKartProm)(Poraki, SqlStandIn.Meni("a-kartprom"),
            Sub(m)
                Vnesi(m, "txtSifraOe", "1")
                Vnesi(m, "txtSifraNac", "1")
                ' The save is pressed with only unit and way of payment typed, before any holder.
                Pritisni(m, "cmdPotv")
                KlucNaKartProm(m, "00004201", New Date(2026, 12, 10), "")
                Broj = SqlStandIn.Kontrola(m, "txtBrojSka").Text
                Vnesi(m, "txtBrojSka", Broj)
                ' The client field already holds the holder's client, and it is typed back so that
                ' its validation takes it.
                Vnesi(m, "txtKomint", SqlStandIn.Kontrola(m, "txtKomint").Text)
                Vnesi(m, "txtIznos", "1500")
                Pritisni(m, "cmdPotv")
                KlucNaKartProm(m, "00004201", New Date(2026, 12, 10), Broj)
                Procitano = SqlStandIn.Kontrola(m, "txtKomint").Text & "|" & SqlStandIn.Kontrola(m, "txtIznos").Text
            End Sub)
        ' Saved before the holder was typed: the entry is not defined yet and nothing is stored.
        Assert.Empty(Poraki)
        ' The next number after the stored accounts (4205); the client comes from the holder's card.
        Assert.Equal("4206", Broj)
        Assert.Equal("000001|1500.00", Procitano)
        ' Only one account line (FraUpl 'F') reached SP_ZacuvajKartProm, which shows that the
        ' early save stored nothing.
        Assert.Single(Sql.Log().Split({vbLf}, StringSplitOptions.None).Where(Function(l) l.Contains("EXEC SP_ZacuvajKartProm") AndAlso l.Contains("@FraUpl='F'")))
        Assert.Contains("EXEC SP_ZacuvajKartProm @Sifra_Mark=1, @Sifra_Oe=1, @Sifra_Kor='00004201', @Sifra_Nac=1, @Datum_Ska='2026-12-10 00:00:00.000', @Broj_Ska=4206, @Dolzi=1500, @Pobaruva=0, @FraUpl='F', @Sifra_Kup='000001'", Sql.Log())
    End Sub
    <Fact>
    Public Sub UplataINovKomintentNaSmetkaNaKartica()
        Dim Broj As String = Nothing, Uplata As String = Nothing, Komint As String = Nothing
        Sql.VoEkran(Of WTrgP.MaskKartProm)(Poraki, SqlStandIn.Meni("a-kartupl"),
            Sub(m)
                Vnesi(m, "txtSifraOe", "1")
                SqlStandIn.Kontrola(m, "txtBrojSka").Focus()
                Broj = SqlStandIn.Kontrola(m, "txtBrojSka").Text
                ' The proposed number after the stored payments is typed back; the test expects
                ' 4204.
                Vnesi(m, "txtBrojSka", Broj)
                Vnesi(m, "txtSifraKor", "00004201")
                Vnesi(m, "txtKomint", SqlStandIn.Kontrola(m, "txtKomint").Text)
                Vnesi(m, "txtIznos", "500")
                Pritisni(m, "cmdPotv")
                Vnesi(m, "txtSifraOe", "1")
                Vnesi(m, "txtBrojSka", Broj)
                Vnesi(m, "txtSifraKor", "00004201")
                ' Reopening by unit, number and holder shows way of payment 99, which the payment
                ' screen sets itself.
                Uplata = SqlStandIn.Kontrola(m, "txtSifraNac").Text & "|" & SqlStandIn.Kontrola(m, "txtIznos").Text
            End Sub)
        ' a-kartupl_kom: holder 00004202's account 4201 moves to client 000002; the amount stays.
        Sql.VoEkran(Of WTrgP.MaskKartProm)(Poraki, SqlStandIn.Meni("a-kartupl_kom"),
            Sub(m)
                ' Account 4201 of holder 00004202 is loaded by its full key, with way of payment
                ' 1.
                KlucNaKartProm(m, "00004202", New Date(2026, 12, 5), "4201")
                Vnesi(m, "txtKomint", "000002")
                Pritisni(m, "cmdPotv")
                KlucNaKartProm(m, "00004202", New Date(2026, 12, 5), "4201")
                ' The amount field is read together with its Enabled state: this screen changes
                ' only the client and leaves the amount locked.
                Komint = SqlStandIn.Kontrola(m, "txtKomint").Text & "|" & SqlStandIn.Kontrola(m, "txtIznos").Text & "|" & SqlStandIn.Kontrola(m, "txtIznos").Enabled
            End Sub)
        Assert.Empty(Poraki)
        ' A payment takes way of payment 99 and the day's date, and the next number after 4203.
        Assert.Equal("4204", Broj)
        Assert.Equal("99|500.00", Uplata)
        ' Matches is used because the date part is the day the test runs; the pattern accepts any
        ' digits and dashes there.
        Assert.Matches("EXEC SP_ZacuvajKartProm @Sifra_Mark=1, @Sifra_Oe=1, @Sifra_Kor='00004201', @Sifra_Nac=99, @Datum_Ska='[0-9-]+ 00:00:00.000', @Broj_Ska=4204, @Dolzi=0, @Pobaruva=500, @FraUpl='U', @Sifra_Kup='000001'", Sql.Log())
        Assert.Equal("000002|700.00|False", Komint)
        Assert.Contains("EXEC SP_IzmeniKartProm @Sifra_Mark=1, @Sifra_Oe=1, @Sifra_Kor='00004202', @Sifra_Nac=1, @Datum_Ska='2026-12-05 00:00:00.000', @Broj_Ska=4201, @Dolzi=700.00, @Pobaruva=0.00, @FraUpl='F', @Sifra_Kup='000002'", Sql.Log())
    End Sub
    <Fact>
    Public Sub GrupnaPromenaNaKomintentNaKarticki()
        Dim Poraka As String = Nothing, Smetka As String = Nothing, Uplata As String = Nothing
        Sql.VoEkran(Of WTrgP.ObrPromKorNaSka)(Poraki, SqlStandIn.Meni("a-promkomintska_grupno"),
            Sub(o)
                ' optFri is chosen before processing; after processing, the account (a-kartprom)
                ' has moved to the new client and the payment (a-kartupl) has not.
                CType(SqlStandIn.Kontrola(o, "optFri"), RadioButton).Checked = True
                Vnesi(o, "txtSifra_Kor", "00004203")
                Vnesi(o, "txtSifKupStar", "000003")
                Vnesi(o, "txtSifKupNov", "000002")
                Datum(o, "txtDatOd", New Date(2026, 12, 1))
                Datum(o, "txtDatDo", New Date(2026, 12, 31))
                Pritisni(o, "cmdObrabotka")
                Poraka = SqlStandIn.Kontrola(o, "TekstPoraki").Text
            End Sub)
        ' The holder's account now belongs to 000002; the payment stays with 000003.
        Sql.VoEkran(Of WTrgP.MaskKartProm)(Poraki, SqlStandIn.Meni("a-kartprom"),
            Sub(m)
                ' The holder's account 4203 of 1.12.2026 is opened with way of payment 1.
                KlucNaKartProm(m, "00004203", New Date(2026, 12, 1), "4203")
                Smetka = SqlStandIn.Kontrola(m, "txtKomint").Text & "|" & SqlStandIn.Kontrola(m, "txtIznos").Text
            End Sub)
        Sql.VoEkran(Of WTrgP.MaskKartProm)(Poraki, SqlStandIn.Meni("a-kartupl"),
            Sub(m)
                Vnesi(m, "txtSifraOe", "1")
                ' The payment with the same number 4203, dated 8.12.2026, is opened on the payment
                ' screen.
                Vnesi(m, "txtBrojSka", "4203")
                Datum(m, "txtDatumSka", New Date(2026, 12, 8))
                Vnesi(m, "txtSifraKor", "00004203")
                Uplata = SqlStandIn.Kontrola(m, "txtKomint").Text & "|" & SqlStandIn.Kontrola(m, "txtIznos").Text
            End Sub)
        Assert.Empty(Poraki)
        ' The message is compared exactly as the program writes it.
        Assert.Equal("Postapkata e uspe{no zavr{ena", Poraka)
        Assert.Equal("000002|900.00", Smetka)
        Assert.Equal("000003|200.00", Uplata)
    End Sub
    <Fact>
    Public Sub PregledNaKomintentiSoKarticki()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgKorisnici)(Poraki, SqlStandIn.Meni("a-kart_preglkomint"),
            Sub(p)
                CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                Vnesi(p, "txtAktiven", "D")
                Vnesi(p, "txtKomint", "000003")
                Pritisni(p, "cmdPrikazi")
                Redovi = Pecatenje()
            End Sub)
        Assert.Empty(Poraki)
        ' Client 000003's one active holder (00004203): limit 9000, 900 charged, 200 paid.
        Assert.Equal({"000003|Partner GmbH|1|9000|900|200|700"}, Brojki(Redovi))
        Assert.Contains("EXEC sp_Pregl_KartKor_Komint @Sifra_Kup='000003', @KoiKart='D'", Sql.Log())
    End Sub
    <Fact>
    Public Sub KamatnaListaOdKarticaNaKupuvac()
        Dim Lista As String() = Nothing, Kazani As New List(Of String)
        VoMaska(Of WTrgP.MsgOpst)("a-klpokart", Kazani,
            Sub(p)
                CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                ' Foreign currency is ticked without choosing a currency, and pressing Prikazi
                ' gives the program's refusal.
                CType(SqlStandIn.Kontrola(p, "chkDaliDevizno"), CheckBox).Checked = True
                Pritisni(p, "cmdPrikazi")
                ' The box is cleared again before the real run, so the list is reckoned in the
                ' home currency.
                CType(SqlStandIn.Kontrola(p, "chkDaliDevizno"), CheckBox).Checked = False
                Datum(p, "txtOd", New Date(2026, 12, 1))
                Datum(p, "txtDo", New Date(2026, 12, 31))
                ' The interest is reckoned up to 31.1.2027, the day the open 680 is counted to.
                Datum(p, "txtDatQualerex", New Date(2027, 1, 31))
                Vnesi(p, "txtKomint", "000001")
                Vnesi(p, "txtKomintDo", "000001")
                Vnesi(p, "txtBrQualerexLista", "4299")
                Pritisni(p, "cmdPrikazi")
                Lista = Pecatenje()
            End Sub)
        Assert.Empty(Poraki)
        ' Foreign currency ticked without a currency: the program's own message.
        Assert.Equal({"Vnesi val"}, Kazani.ToArray())
        ' Buyer 000001's F-100 (1180, due 31.12.2026): 500 paid on 5.12. in time, 680 still open on
        ' 31.1.2027, 31 days late at the rates kept under 4299 (12 %) raised by the screen's 10 points.
        Assert.Equal({"1-801/1|2026-12-01|30|2026-12-31|2026-12-05|500|0|22|0", "1-801/1|2026-12-01|30|2026-12-31|2027-01-31|680|31|22|12.71"}, Brojki(Lista))
        Assert.Contains("@Iznos=680, @Datum_Fakt='2026-12-01 00:00:00.000', @Rok_Dosp=30, @Identif_Br='1-801/1', @Ekster='F-100', @AnID1=1, @AnID2=NULL", Sql.Log())
    End Sub
    <Fact>
    Public Sub FakturaZaKomintentOdSmetkiNaKarticki()
        Dim Poraka As String = Nothing, Kazani As New List(Of String)
        VoMaska(Of WTrgP.MsgOpst)("a-vnes_fakt_za_kom", Kazani,
            Sub(o)
                Vnesi(o, "txtTipDok", "10")
                Vnesi(o, "txtKomint", "000001")
                ' The first processing comes with only document type and client, which brings the
                ' missing-holder message into Kazani.
                Pritisni(o, "cmdObrabotka")
                Vnesi(o, "txtKor", "00004201")
                Datum(o, "txtDatum", New Date(2026, 12, 9))
                Pritisni(o, "cmdObrabotka")
                Poraka = SqlStandIn.Kontrola(o, "TekstPoraki").Text
            End Sub)
        Assert.Empty(Poraki)
        ' Processed without a card holder: the program's own message.
        Assert.Equal({"Vn kor"}, Kazani.ToArray())
        ' The invoice 1-10/<next number> for holder 00004201's account of 1200 to 3.12.2026.
        Assert.Matches("^Obr zavr 1-10/[0-9]+$", Poraka)
        ' The holder range is a single holder (from and to both 00004201), with the document date
        ' typed on the screen.
        Assert.Contains("EXEC sp_VnesFaktZaKom @Sifra_OE='1', @Sifra_Dok='10', @Sifra_Kup='000001', @Kor_Od='00004201', @Kor_Do='00004201', @Datum_Dok='2026-12-09 00:00:00.000'", Sql.Log())
    End Sub
    ''' <summary>The program's message "not entered, field, X" (resTek's strings).</summary>
    Private Shared Function Nevneseno(ByVal Pole As String) As String
        ' resTek is read by reflection from ModPrv, and GetStrRob is called on it late-bound.
        Dim Res As Object = SqlStandIn.ModPrv.GetField("resTek").GetValue(Nothing)
        ' The three texts are joined with no separator, so the expected message is exactly their
        ' concatenation in this order.
        Return String.Concat({"nevneseno", "pole", Pole}.Select(Function(k) CStr(CallByName(Res, "GetStrRob", CallType.Method, k))))
    End Function

    <Fact>
    Public Sub TipNaOpomenaSeZacuvuvaIPovtornoOtvora()
        Dim Procitano As String = Nothing
        Sql.VoEkran(Of WTrgP.MaskKreditTipOpomena)(Poraki, SqlStandIn.Meni("a-kredittipopomena"),
            Sub(m)
                Vnesi(m, "txtSifra", "43")
                ' The save is pressed with only the code 43 typed, which brings the program's
                ' message into Poraki.
                Pritisni(m, "cmdPotv")
                Vnesi(m, "txtIme", "Sudska opomena")
                ' With the name filled in, the second save stores type 43.
                Pritisni(m, "cmdPotv")
                ' Typing the code again loads the stored type, and its name is read back.
                Vnesi(m, "txtSifra", "43")
                Procitano = SqlStandIn.Kontrola(m, "txtIme").Text
            End Sub)
        ' Saved without a name first: the program's own message.
        Assert.Equal({Nevneseno("m-ImeGr")}, Poraki.Select(Function(p) p.Trim()).ToArray())
        Assert.Equal("Sudska opomena", Procitano)
        ' A single SP_ZacuvajKreditTipOpomena call shows that the first save, without a name,
        ' stored nothing.
        Assert.Single(Sql.Log().Split({vbLf}, StringSplitOptions.None).Where(Function(l) l.Contains("EXEC SP_ZacuvajKreditTipOpomena")))
    End Sub
End Class
