Imports System.Data
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The finance report screens' other choices against the SQL Server stand-in (seed
''' 99a-izvfin.sql, unit 86): the option chosen as a user chooses it, Prikazi pressed, and the rows
''' of the report window (viewer or "Ekran" grid) read.
''' </summary>
<Collection("WTrgP")>
Public Class IzvFinOpcTests
    Implements IClassFixture(Of UrediTests.Stampac)
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Stampac As UrediTests.Stampac
    Private ReadOnly Poraki As New List(Of String)

    ''' <summary>Printer is UrediTests' CUPS queue Labeli, which keeps each printed job in its spool.</summary>
    Public Sub New(ByVal Fixture As SqlStandIn, ByVal Printer As UrediTests.Stampac)
        Sql = Fixture
        Stampac = Printer
    End Sub

    Private Sub VoProgram(ByVal Akcija As Action(Of WTrgP.mdiPrv))
        Assert.True(Sql.Zapocni("", "", Sub(f) If TypeOf f Is WTrgP.KorNajavi Then SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
            Sub(g)
                Dim Odgovoreni As New HashSet(Of Form)
                Dim Zatvora As Boolean = False
                Using Odgovor As New Timer With {.Interval = 100}
                    AddHandler Odgovor.Tick,
                        Sub()
                            For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x.Modal AndAlso Not TypeOf x Is WTrgP.mdiPrv AndAlso Not Odgovoreni.Contains(x)).ToList()
                                Odgovoreni.Add(f)
                                ' The print's "how many copies" (Izbor) is confirmed as it stands; it is no message.
                                If TypeOf f Is WTrgP.Izbor Then f.DialogResult = DialogResult.Yes : Continue For
                                ' A screen closed at the end with an entry begun: the entry is left (Yes), as a user leaves it.
                                If Zatvora AndAlso Kontroli(f).Any(Function(c) c.Text = "Ponisti vns") Then f.DialogResult = DialogResult.Yes : Continue For
                                Poraki.Add(SqlStandIn.TekstNaPoraka(f) & vbLf & String.Join(vbLf, Kontroli(f).Select(Function(c) c.Text)))
                                f.DialogResult = DialogResult.No
                            Next
                        End Sub
                    Odgovor.Start()
                    Akcija(g)
                    Zatvora = True
                    For Each f As Form In g.MdiChildren
                        f.Close()
                        Application.DoEvents()
                    Next
                End Using
            End Sub))
    End Sub

    Private Shared Function Kontroli(ByVal c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(Kontroli(x)))
    End Function

    ''' <summary>Sets Konfig columns (name, value pairs) as a-konfigizm would.</summary>
    Private Sub Konfig(ParamArray Pola() As String)
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false")
            v.Open()
            For i As Integer = 0 To Pola.Length - 1 Step 2
                Using k As New SqlClient.SqlCommand("UPDATE Konfig SET [" & Pola(i) & "] = @v", v)
                    k.Parameters.AddWithValue("@v", Pola(i + 1))
                    k.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    ''' <summary>Opens a menu code as the menu does; returns its screen.</summary>
    Private Shared Function Otvori(Of T As Form)(ByVal g As WTrgP.mdiPrv, ByVal Kod As String) As T
        SqlStandIn.Meni(Kod)()
        Application.DoEvents()
        Return g.MdiChildren.OfType(Of T)().Last()
    End Function

    ''' <summary>Types Vrednost into the field and leaves it with Tab.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Pole As String, ByVal Vrednost As String)
        Dim c As Control = SqlStandIn.Kontrola(Ekran, Pole)
        c.Focus()
        c.Text = Vrednost
        Ekran.SelectNextControl(c, True, True, True, True)
        Application.DoEvents()
    End Sub

    ''' <summary>Ticks a check box or chooses a radio button.</summary>
    Private Shared Sub Izberi(ByVal Ekran As Form, ByVal Ime As String, Optional ByVal Da As Boolean = True)
        Dim c As Control = SqlStandIn.Kontrola(Ekran, Ime)
        If TypeOf c Is RadioButton Then CType(c, RadioButton).Checked = Da Else CType(c, CheckBox).Checked = Da
        Application.DoEvents()
    End Sub

    Private Shared Sub Kopce(ByVal Ekran As Form, ByVal Ime As String)
        CType(SqlStandIn.Kontrola(Ekran, Ime), Button).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>The rows the newest report window shows (viewer or "Ekran" grid), cells joined by "|"; the window is closed.</summary>
    Private Shared Function Izvestaj() As List(Of String)
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Redovi As List(Of String)
        Dim Pregled = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().SingleOrDefault()
        If Pregled IsNot Nothing Then
            Dim Tabela As DataGridView = Pregled.Controls.OfType(Of DataGridView)().Single()
            Redovi = Tabela.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).
                Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell)().Select(Function(c) Convert.ToString(c.Value)))).ToList()
        Else
            Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
            Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                Select(Function(r) String.Join("|", r.Row.ItemArray.Select(Function(v) Convert.ToString(v)))).ToList()
        End If
        Izv.Close()
        Return Redovi
    End Function

    ''' <summary>The rows of one table (a subreport's) of the newest report window's data, cells joined by "|".</summary>
    Private Shared Function Tabela(ByVal Ime As String) As List(Of String)
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Return Izv.dsTek.Tables(Ime).Rows.Cast(Of DataRow)().Select(Function(r) String.Join("|", r.ItemArray.Select(Function(v) Convert.ToString(v)))).ToList()
    End Function

    ''' <summary>Sets a date field as the user picks it.</summary>
    Private Shared Sub Datum(ByVal Ekran As Form, ByVal Pole As String, ByVal Vrednost As Date)
        CType(SqlStandIn.Kontrola(Ekran, Pole), DateTimePicker).Value = Vrednost
        Application.DoEvents()
    End Sub

    ''' <summary>Runs Test with the Konfig columns (name, value pairs) set, and clears them after it.</summary>
    Private Sub SoKonfig(ByVal Test As Action, ParamArray Pola() As String)
        Konfig(Pola)
        Try
            Test()
        Finally
            Konfig(Pola.Select(Function(v, i) If(i Mod 2 = 0, v, "")).ToArray())
        End Try
    End Sub

    <Fact>
    Public Sub DeviznaSpecifikacijaNaKupuvaci()
        ' a-specifkup with "Dev spec", in the viewer and on the screen; with divisions kept (Konfig
        ' divizspec D) and division 86 typed, by division, in the currency and in denars; with the
        ' opening balance.
        Dim Pregled, Ekran, DevDiv, Div, PocSaldo As List(Of String)
        SoKonfig(Sub()
                     VoProgram(Sub(g)
                                   Dim p = Otvori(Of WTrgP.PodgSpecKom)(g, "a-specifkup")
                                   Izberi(p, "chDevizna") : Kopce(p, "cmdPrikazi") : Pregled = Izvestaj()
                                   Izberi(p, "btnEkran") : Kopce(p, "cmdPrikazi") : Ekran = Izvestaj()
                                   Vnesi(p, "txtDivizija", "86") : Kopce(p, "cmdPrikazi") : DevDiv = Izvestaj()
                                   Izberi(p, "chDevizna", False) : Kopce(p, "cmdPrikazi") : Div = Izvestaj()
                                   ' "Prik. so pocetno saldo" (the fourth entry of the list) from 1.11.
                                   Dim s = Otvori(Of WTrgP.PodgSpecKom)(g, "a-specifkup")
                                   Vnesi(s, "txtSifraOd", "008601") : Vnesi(s, "txtSifraDo", "008601")
                                   Izberi(s, "chSite", False) : Datum(s, "txtOd", New Date(2026, 11, 1)) : Datum(s, "txtDo", New Date(2026, 11, 30))
                                   CType(SqlStandIn.Kontrola(s, "lstKojaSpec"), ListBox).TopIndex = 3
                                   Kopce(s, "cmdPrikazi") : PocSaldo = Tabela("sp_Specif_Komint_Sum") : Izvestaj()
                               End Sub)
                 End Sub, "divizspec", "D")

        Assert.Empty(Poraki)
        ' F-8600, F-8601 and F-8602 (32 EUR, 1968 den.) and the payment of 10 EUR (615 den.).
        Assert.Contains("008601|Kupuvac 86|978|1968|615|1353|32|10|22|22|4", Pregled)
        Assert.Contains(Ekran, Function(r) r.StartsWith("008601|Kupuvac 86|978|1968|615|1353|32|10|22|22|4"))
        ' Division 86 without F-8602.
        Assert.Contains(DevDiv, Function(r) r.StartsWith("008601|Kupuvac 86|86|Divizija 86|978|1353|615|738|22|10|12|12|3"))
        Assert.Contains(Div, Function(r) r.StartsWith("008601|Kupuvac 86|86|Divizija 86|1353|615|738|738|3"))
        Assert.DoesNotContain(Div, Function(r) r.Contains("Divizija 87"))
        ' F-8600 of 1.10. before the period, F-8601, F-8602 and the payment within it.
        Assert.Equal({"008601|Kupuvac 86|123|0|1845|615|1353"}, PocSaldo)
    End Sub

    <Fact>
    Public Sub AnalitikaPoKomintentNaEkran()
        ' a-analfindok "Po komint" with "Ekran": unit 86's documents of November, with their items
        ' (the box the option ticks) and as the client's total.
        Dim Stavki, Zbirno As List(Of String)
        VoProgram(Sub(g)
                      Dim p = Otvori(Of WTrgP.PodgAnalFinDok)(g, "a-analfindok")
                      Datum(p, "txtOd", New Date(2026, 11, 1)) : Datum(p, "txtDo", New Date(2026, 11, 30))
                      Vnesi(p, "txtOrgEd", "86")
                      Izberi(p, "optPoKomint") : Izberi(p, "btnEkran") : Kopce(p, "cmdPrikazi") : Stavki = Izvestaj()
                      Izberi(p, "chStavki", False) : Kopce(p, "cmdPrikazi") : Zbirno = Izvestaj()
                  End Sub)

        Assert.Empty(Poraki)
        Assert.Contains(Stavki, Function(r) r.StartsWith("008601|Kupuvac 86|86|801|Faktura kon kupuvac|8602|F-8602|"))
        Assert.Contains(Stavki, Function(r) r.StartsWith("008602|Dobavuvac 86|86|802|Faktura od dobavuvac|8601|D-8601|"))
        Assert.Contains(Zbirno, Function(r) r.StartsWith("008601|Kupuvac 86||||||||3|1845.00|615.00|180.00|0.00|1230|1230|1230|D|"))
        Assert.Contains(Zbirno, Function(r) r.StartsWith("008602|Dobavuvac 86||||||||1|0.00|2460.00|360.00|0.00|0|2460|-2460|D|"))
    End Sub

    <Fact>
    Public Sub AnalitikaNaFinDokImeNaKomintentDo()
        ' a-analfindok, partners from 008601 to 008602: each code field shows its own partner's name.
        Dim Od As String = "", Do1 As String = ""
        VoProgram(Sub(g)
                      Dim p = Otvori(Of WTrgP.PodgAnalFinDok)(g, "a-analfindok")
                      Vnesi(p, "txtKomint", "008601") : Vnesi(p, "txtKomintDo", "008602")
                      Od = SqlStandIn.Kontrola(p, "lblImeKomint").Text : Do1 = SqlStandIn.Kontrola(p, "lblImeKomintDo").Text
                  End Sub)

        Assert.Empty(Poraki)
        Assert.Equal({"Kupuvac 86", "Dobavuvac 86"}, {Od.Trim(), Do1.Trim()})
    End Sub

    <Fact>
    Public Sub KarticaNaKupuvacDeviznaZatvoreniIPoDivizii()
        ' a-kartkup for 008601 in November: the foreign-currency card and statement, the card with
        ' its settlements, the settled items, and (Konfig divizspec D) the card by divisions.
        Dim Dev, DevEkran, Ios, Zatv, ZatvStavki, Divizii As List(Of String)
        SoKonfig(Sub()
                     VoProgram(Sub(g)
                                   Dim p = Otvori(Of WTrgP.PodgKartIOS)(g, "a-kartkup")
                                   Vnesi(p, "txtKomint", "8601")
                                   Datum(p, "txtOd", New Date(2026, 11, 1)) : Datum(p, "txtDo", New Date(2026, 11, 30))
                                   Izberi(p, "btnDevKart") : Kopce(p, "cmdPrikazi") : Dev = Izvestaj()
                                   Izberi(p, "btnEkran") : Kopce(p, "cmdPrikazi") : DevEkran = Izvestaj()
                                   Izberi(p, "btnDevIOS") : Kopce(p, "cmdPrikazi") : Ios = Izvestaj()
                                   Izberi(p, "btnKart") : Izberi(p, "chZatv") : Kopce(p, "cmdPrikazi") : Zatv = Izvestaj()
                                   Izberi(p, "btnZatvStavki") : Kopce(p, "cmdPrikazi") : ZatvStavki = Izvestaj()
                                   Izberi(p, "btnKart") : Izberi(p, "chZatv", False) : Izberi(p, "chPoDivizii") : Kopce(p, "cmdPrikazi") : Divizii = Izvestaj()
                               End Sub)
                 End Sub, "divizspec", "D")

        Assert.Empty(Poraki)
        ' F-8601: 20 EUR, 10 of them paid.
        Assert.Contains(Dev, Function(r) r.StartsWith("86|1|801|Faktura kon kupuvac|8601|F-8601|") AndAlso r.EndsWith("|978|61.500000|1230.00|0.00|20.00|0.00|10|0|10"))
        Assert.Contains(DevEkran, Function(r) r.StartsWith("86|1|803|Uplata od kupuvac|8601||"))
        ' The statement: what is open, without the payment that closed in full.
        Assert.Contains(Ios, Function(r) r.StartsWith("86|1|801|Faktura kon kupuvac|8602|F-8602|"))
        Assert.DoesNotContain(Ios, Function(r) r.Contains("|803|"))
        ' The payment of 20.11. closed 615 of F-8601, 12 days before it was due.
        Assert.Contains(Zatv, Function(r) r.Contains("|F-8601|") AndAlso r.Contains("|803|Uplata od kupuvac|8601||") AndAlso r.Contains("|615|-12|615|"))
        Assert.Contains(ZatvStavki, Function(r) r.Contains("|F-8601|") AndAlso r.Contains("|615|615|803|Uplata od kupuvac|8601||") AndAlso r.Contains("|615.00|-12"))
        Assert.DoesNotContain(ZatvStavki, Function(r) r.Contains("|F-8602|"))
        Assert.Contains(Divizii, Function(r) r.StartsWith("86|801|Faktura kon kupuvac|8602|F-8602|") AndAlso r.Contains("|87|Divizija 87|"))
    End Sub

    <Fact>
    Public Sub BrutoBilansStranskiIPoDivizii()
        ' a-brutobilans for unit 86 in November: the plain trial balance, with the accounts' names in
        ' the second language ("Stranski"), and (Konfig divizspec D) by divisions on the screen.
        Dim Bilans, Stranski, Divizii As List(Of String)
        SoKonfig(Sub()
                     VoProgram(Sub(g)
                                   Dim p = Otvori(Of WTrgP.PodgBrutoBilans)(g, "a-brutobilans")
                                   Vnesi(p, "txtOrgEd", "86")
                                   Datum(p, "txtDatNalOd", New Date(2026, 11, 1)) : Datum(p, "txtDatNalDo", New Date(2026, 11, 30))
                                   Kopce(p, "cmdPrikazi") : Bilans = Izvestaj()
                                   Izberi(p, "chStranski") : Kopce(p, "cmdPrikazi") : Stranski = Izvestaj()
                                   Izberi(p, "chStranski", False) : Izberi(p, "chPoDivizii") : Izberi(p, "btnEkran") : Kopce(p, "cmdPrikazi") : Divizii = Izvestaj()
                               End Sub)
                 End Sub, "divizspec", "D")

        Assert.Empty(Poraki)
        ' Journal 10/86: F-8601 and F-8602 (1845) and the payment (615) on 1200.
        Assert.Contains("1200|Pobaruvanja od kupuvaci|120|Pobaruvanja od kupuvaci|1|86|0|0|1845|615|1845|615|1230|0", Bilans)
        Assert.Contains("7686|Prihodi od uslugi 86|768||7|86|0|0|0|1845|0|1845|0|1845", Bilans)
        Assert.Contains(Stranski, Function(r) r.StartsWith("7686|Revenue 86|768|"))
        ' F-8602 is division 87's.
        Assert.Contains(Divizii, Function(r) r.StartsWith("87|Divizija 87|1200|Pobaruvanja od kupuvaci|120|Pobaruvanja od kupuvaci|1|86|0|0|615|0|615|0|615|0|"))
        Assert.Contains(Divizii, Function(r) r.StartsWith("86|Divizija 86|1200|Pobaruvanja od kupuvaci|120|Pobaruvanja od kupuvaci|1|86|0|0|1230|615|1230|615|615|0|"))
    End Sub

    <Fact>
    Public Sub KarticaNaKontoSoSubanalitikaIPoDivizii()
        ' a-kartanal for account 1200 of unit 86 in November: the card, by client, and (Konfig
        ' divizspec D) by divisions on the screen; a-kartsint for its synthetic account 120.
        Dim Kartica, SubAnal, Divizii, Sint As List(Of String)
        SoKonfig(Sub()
                     VoProgram(Sub(g)
                                   Dim p = Otvori(Of WTrgP.PodgKartAnal)(g, "a-kartanal")
                                   Vnesi(p, "txtKto", "1200") : Vnesi(p, "txtOrgEd", "86")
                                   Datum(p, "txtDatNalOd", New Date(2026, 11, 1)) : Datum(p, "txtDatNalDo", New Date(2026, 11, 30))
                                   Kopce(p, "cmdPrikazi") : Kartica = Izvestaj()
                                   Izberi(p, "chSoSubAnal") : Kopce(p, "cmdPrikazi") : SubAnal = Izvestaj()
                                   Izberi(p, "chSoSubAnal", False) : Izberi(p, "chPoDivizii") : Izberi(p, "btnEkran") : Kopce(p, "cmdPrikazi") : Divizii = Izvestaj()
                                   Dim s = Otvori(Of WTrgP.PodgKartAnal)(g, "a-kartsint")
                                   Vnesi(s, "txtSKto", "120") : Vnesi(s, "txtOrgEd", "86")
                                   Datum(s, "txtDatNalOd", New Date(2026, 11, 1)) : Datum(s, "txtDatNalDo", New Date(2026, 11, 30))
                                   Kopce(s, "cmdPrikazi") : Sint = Izvestaj()
                               End Sub)
                 End Sub, "divizspec", "D")

        Assert.Empty(Poraki)
        ' The summary posting of journal 10/86 as its three documents, the balance running.
        Assert.Contains(Kartica, Function(r) r.StartsWith("10|86|") AndAlso r.Contains("|1200|Pobaruvanja od kupuvaci|120|86|Edinica 86|Faktura 8602|F-8602|008601|Kupuvac 86|801|8602|87|615|0|978|10|0|1845"))
        Assert.Contains(SubAnal, Function(r) r.Contains("|Uplata po F-8601||008601|Kupuvac 86|803|8601|86|0|615|978|0|10|"))
        Assert.Contains(Divizii, Function(r) r.Contains("|F-8602|008601|Kupuvac 86|801|8602|87|Divizija 87|615|0|978|10|0|615|"))
        Assert.Contains(Sint, Function(r) r.Contains("|1200|Pobaruvanja od kupuvaci|120|86|Edinica 86|Faktura 8601|F-8601|"))
    End Sub

    <Fact>
    Public Sub PregledNaNalogStandardenIPoDivizii()
        ' a-preglnalog for journal 10/86: its postings, the summary posting on 1200 as its three
        ' documents; detailed and (Konfig divizspec D) by divisions on the screen.
        Dim Nalog, Divizii As List(Of String)
        SoKonfig(Sub()
                     VoProgram(Sub(g)
                                   Dim p = Otvori(Of WTrgP.PodgPreglNalog)(g, "a-preglnalog")
                                   Vnesi(p, "txtTipNal", "10") : Vnesi(p, "txtBrNal", "86")
                                   Kopce(p, "cmdPrikazi") : Nalog = Izvestaj()
                                   Izberi(p, "optOpsiren") : Izberi(p, "chPoDivizii") : Izberi(p, "btnEkran") : Kopce(p, "cmdPrikazi") : Divizii = Izvestaj()
                               End Sub)
                 End Sub, "divizspec", "D")

        Assert.Empty(Poraki)
        Assert.Contains(Nalog, Function(r) r.StartsWith("10|86|") AndAlso r.Contains("|1200|Pobaruvanja od kupuvaci|120|Pobaruvanja od kupuvaci|86|Edinica 86|008601|Kupuvac 86|801|8602|") AndAlso r.Contains("|615|0|978|10|0|87|"))
        Assert.Contains(Nalog, Function(r) r.Contains("|7686|Prihodi od uslugi 86|768||86|Edinica 86|||||") AndAlso r.Contains("|Prihod 86||0|1845|"))
        Assert.Contains(Divizii, Function(r) r.Contains("|801|8602|") AndAlso r.Contains("|87|Divizija 87|"))
    End Sub

    <Fact>
    Public Sub ListaNaNaloziSostojbaNaKonta()
        ' a-pregl_nalozi "Sostojba na konta" for November: what the ledger books per account.
        Dim Konta As List(Of String)
        VoProgram(Sub(g)
                      Dim p = Otvori(Of WTrgP.PodgPreglNalozi)(g, "a-pregl_nalozi")
                      Datum(p, "txtDatNalOd", New Date(2026, 11, 1)) : Datum(p, "txtDatNalDo", New Date(2026, 11, 30))
                      Izberi(p, "optSostKta") : Kopce(p, "cmdPrikazi") : Konta = Izvestaj()
                  End Sub)

        Assert.Empty(Poraki)
        Assert.Contains(Konta, Function(r) r.StartsWith("7686|Prihodi od uslugi 86|768|1|0|1845|-1845|"))
        Assert.Contains(Konta, Function(r) r.StartsWith("1200|Pobaruvanja od kupuvaci|120|"))
    End Sub

    <Fact>
    Public Sub DepozitiNaKorisnici()
        ' a-izvdepoz for holder 00008601 in November: each deposit with what is left, and the
        ' specification (Specif N) of the holder's totals.
        Dim Depoziti, Specif As List(Of String)
        VoProgram(Sub(g)
                      Dim p = Otvori(Of WTrgP.PodgKorisnici)(g, "a-izvdepoz")
                      Datum(p, "txtOd", New Date(2026, 11, 1)) : Datum(p, "txtDo", New Date(2026, 11, 30))
                      Vnesi(p, "txtKor", "00008601")
                      Kopce(p, "cmdPrikazi") : Depoziti = Izvestaj()
                      Vnesi(p, "txtSpecif", "N") : Kopce(p, "cmdPrikazi") : Specif = Izvestaj()
                  End Sub)

        Assert.Empty(Poraki)
        Assert.Contains(Depoziti, Function(r) r.StartsWith("8602|") AndAlso r.EndsWith("|00008601|Korisnik 86|008601|Kupuvac 86|0.00|2000.00|3000"))
        Assert.Contains(Specif, Function(r) r.StartsWith("|") AndAlso r.EndsWith("|00008601|Korisnik 86|008601|Kupuvac 86|5000.00|2000.00|3000"))
    End Sub

    <Fact>
    Public Sub KontrolenPregledNaKorisnici()
        ' a-kart_kontr_pregl for client 008601: its holder without a card type or limit.
        Dim Redovi As List(Of String)
        VoProgram(Sub(g)
                      Dim p = Otvori(Of WTrgP.PodgKorisnici)(g, "a-kart_kontr_pregl")
                      Vnesi(p, "txtKomint", "8601")
                      Kopce(p, "cmdPrikazi") : Redovi = Izvestaj()
                  End Sub)

        Assert.Empty(Poraki)
        Assert.Equal({"86|00008601|Korisnik 86|Strumica|008601|Kupuvac 86||0|D"}, Redovi)
    End Sub

    <Fact>
    Public Sub KnigaFakturiPoNaplata()
        ' a-napl for 008601: "Po uplati", what the payment of 20.11. paid of F-8601 (12 days before
        ' its due date); "Kniga izlezni fakturi", every invoice with what is paid of it; with the EOS
        ' box (Konfig IzvAgencija E) the same payments for the agency, on the screen.
        Dim Uplati, Kniga, Eos As List(Of String)
        SoKonfig(Sub()
                     VoProgram(Sub(g)
                                   Dim p = Otvori(Of WTrgP.PodgKnigaFaktNapl)(g, "a-napl")
                                   Vnesi(p, "txtKomintOd", "8601") : Vnesi(p, "txtKomintDo", "8601")
                                   Datum(p, "txtOd", New Date(2026, 10, 1)) : Datum(p, "txtDo", New Date(2026, 11, 30))
                                   Izberi(p, "optPoUpl") : Kopce(p, "cmdPrikazi") : Uplati = Izvestaj()
                                   Izberi(p, "chEOS") : Kopce(p, "cmdPrikazi") : Eos = Izvestaj()
                                   Izberi(p, "chEOS", False)
                                   Izberi(p, "optPoFri") : Izberi(p, "optKnIzlFakt") : Kopce(p, "cmdPrikazi") : Kniga = Izvestaj()
                               End Sub)
                 End Sub, "IzvAgencija", "E")

        Assert.Contains(Eos, Function(r) r.StartsWith("008601|Kupuvac 86||86|Edinica 86|86|801|Faktura kon kupuvac|8601|F-8601|") AndAlso r.Contains("|803|Uplata od kupuvac|8601|") AndAlso r.Contains("|615|615|18|-12"))
        Assert.DoesNotContain(Eos, Function(r) r.Contains("|F-8602|"))
        Assert.Contains(Uplati, Function(r) r.StartsWith("008601|Kupuvac 86||86|Edinica 86|86|801|Faktura kon kupuvac|8601|F-8601|") AndAlso r.EndsWith("|1230|180|803|Uplata od kupuvac|8601|11/20/2026 00:00:00|615|615|18|-12"))
        Assert.DoesNotContain(Uplati, Function(r) r.Contains("|F-8602|"))
        Assert.Contains(Kniga, Function(r) r.Contains("|87|801|Faktura kon kupuvac|8602|F-8602|") AndAlso r.EndsWith("|615|0|||||0|615||"))
    End Sub

    <Fact>
    Public Sub BlagajnickiIzvestajVoDevizi()
        ' a-blag_izv for unit 86's cash statement 86/1 of 20.11.: its receipt in euros, and the
        ' totals per currency that a statement in foreign currency adds.
        Dim Stavki, Sumi As List(Of String)
        VoProgram(Sub(g)
                      Dim p = Otvori(Of WTrgP.PodgBlagajna)(g, "a-blag_izv")
                      Vnesi(p, "txtTipNal", "86") : Vnesi(p, "txtBrNal", "1")
                      Izberi(p, "btnEkran") : Kopce(p, "cmdPrikazi")
                      Sumi = Tabela("sp_Blagajnicki_Izv_Sum") : Stavki = Izvestaj()
                  End Sub)

        Assert.Empty(Poraki)
        Assert.Contains(Stavki, Function(r) r.StartsWith("1|P|1|11/20/2026 00:00:00|1200|008601|Kupuvac 86|Kupuvac 86|Uplata vo evra||615.00|0.00|0|1|D"))
        Assert.Equal({"978|0|615|0|615|0|10|0|10"}, Sumi)
    End Sub

    <Fact>
    Public Sub OcekuvanaRealizacijaPoSkala()
        ' a-ocek_realiz "Po skala" on 15.11.2026 for the buyers from 008601: F-8600 already due,
        ' F-8602 due within 15 days, F-8601 within 30; by months both within the first.
        Dim Denovi, Meseci As List(Of String)
        VoProgram(Sub(g)
                      Dim p = Otvori(Of WTrgP.PodgOcekRealiz)(g, "a-ocek_realiz")
                      Vnesi(p, "txtKniga", "1") : Izberi(p, "chPoSkala")
                      Vnesi(p, "txtKomintOd", "8601") : Datum(p, "txtOd", New Date(2026, 11, 15))
                      Kopce(p, "cmdPrikazi") : Denovi = Izvestaj()
                      Izberi(p, "optSkala2") : Kopce(p, "cmdPrikazi") : Meseci = Izvestaj()
                  End Sub)

        Assert.Empty(Poraki)
        Assert.Contains(Denovi, Function(r) r.StartsWith("008601|Kupuvac 86|123|615|615|0|0|0|0|1353|"))
        Assert.Contains(Meseci, Function(r) r.StartsWith("008601|Kupuvac 86|123|1230|0|0|0|0|0|1353|"))
    End Sub

    <Fact>
    Public Sub TrosociNaPatniciPoGrupaOrgEd()
        ' a-preg_doktros for the group of units G86 in November: unit 86's fuel.
        Dim Redovi As List(Of String)
        VoProgram(Sub(g)
                      Dim p = Otvori(Of WTrgP.PodgIzvNaplata)(g, "a-preg_doktros")
                      Vnesi(p, "txtGOrgEd", "G86")
                      Datum(p, "txtDatOd", New Date(2026, 11, 1)) : Datum(p, "txtDatDo", New Date(2026, 11, 30))
                      Kopce(p, "cmdPrikazi") : Redovi = Izvestaj()
                  End Sub)

        Assert.Empty(Poraki)
        Assert.Equal({"86|Edinica 86|11/12/2026 00:00:00|1|Gorivo 86|1000|1200|1500.00"}, Redovi)
    End Sub

    <Fact>
    Public Sub KarticaNaKupuvacPoPatnikIParalelnaBaza()
        ' a-kartkup for 008601 in November: "Po patnik" for sales rep 86 (F-8602 only); with a
        ' parallel database (Konfig Paralelna_Baza, here this same database) each document from
        ' both; with Konfig KartKomint_PrikGot D where each comes from.
        Dim Patnik, DveBazi, SoDokr As List(Of String)
        SoKonfig(Sub()
                     VoProgram(Sub(g)
                                   Dim p = Otvori(Of WTrgP.PodgKartIOS)(g, "a-kartkup")
                                   Vnesi(p, "txtKomint", "8601")
                                   Datum(p, "txtOd", New Date(2026, 11, 1)) : Datum(p, "txtDo", New Date(2026, 11, 30))
                                   Izberi(p, "chPoPatnik") : Vnesi(p, "txtPat", "86") : Kopce(p, "cmdPrikazi") : Patnik = Izvestaj()
                                   Izberi(p, "chPoPatnik", False) : Vnesi(p, "txtPat", "")
                                   Izberi(p, "chParBaza") : Kopce(p, "cmdPrikazi") : DveBazi = Izvestaj()
                                   Izberi(p, "chParBaza", False) : Kopce(p, "cmdPrikazi") : SoDokr = Izvestaj()
                               End Sub)
                 End Sub, "Paralelna_Baza", "wtrg", "KartKomint_PrikGot", "D")

        Assert.Empty(Poraki)
        Assert.Equal(1, Patnik.Count)
        Assert.Contains("|F-8602|", Patnik(0))
        Assert.Contains("|86|Patnik 86|", Patnik(0))
        Assert.Equal(2, DveBazi.Where(Function(r) r.Contains("|F-8601|")).Count())
        Assert.Contains(DveBazi, Function(r) r.StartsWith("2|wtrg|86|801|Faktura kon kupuvac|8601|F-8601|"))
        Assert.Contains(SoDokr, Function(r) r.StartsWith("F|86|803|Uplata od kupuvac|8601||"))
    End Sub

    <Fact>
    Public Sub PregledNaAvtomatskoKontiranje()
        ' a-avtkont's Pregled: the rules with their groups' and accounts' names, and the document
        ' types of their document groups (unit group KNIZ66 of seed 98zb-avtkont.sql).
        Dim Pravila, TipoviDok As List(Of String)
        VoProgram(Sub(g)
                      Dim p = Otvori(Of WTrgP.MaskAvtKont)(g, "a-avtkont")
                      Kopce(p, "cmdPreg")
                      TipoviDok = Tabela("sp_PregledAvtKont_TipDok") : Pravila = Izvestaj()
                  End Sub)

        Assert.Empty(Poraki)
        Assert.Contains(Pravila, Function(r) r.StartsWith("KNIZ66|Knizenje 66|USLUGA66|") AndAlso r.Contains("|66760|Prihodi od uslugi 66|"))
        Assert.Contains(TipoviDok, Function(r) r.StartsWith("USLUGA66|660|"))
    End Sub

    <Fact>
    Public Sub OtvoreniStavkiSoParalelnaBaza()
        ' a-kup for 008601 with a parallel database (Konfig Paralelna_Baza, here this same one): the
        ' open invoices of both databases.
        Dim Redovi As List(Of String)
        SoKonfig(Sub()
                     VoProgram(Sub(g)
                                   Dim p = Otvori(Of WTrgP.PodgSpecOtvSta)(g, "a-kup")
                                   Vnesi(p, "txtSifraOd", "008601") : Vnesi(p, "txtSifraDo", "008601")
                                   Izberi(p, "chParBaza") : Kopce(p, "cmdPrikazi") : Redovi = Izvestaj()
                               End Sub)
                 End Sub, "Paralelna_Baza", "wtrg")

        Assert.Empty(Poraki)
        Assert.Contains(Redovi, Function(r) r.StartsWith("1|wtrg|008601|Kupuvac 86|86|801|Faktura kon kupuvac|8601|F-8601|") AndAlso r.Contains("|1230|0|615|615|"))
        Assert.Contains(Redovi, Function(r) r.StartsWith("2|wtrg|008601|Kupuvac 86|86|801|Faktura kon kupuvac|8601|F-8601|"))
    End Sub

    <Fact>
    Public Sub NeplateniDokumentiSoParalelnaBaza()
        ' a-nepl_fakt for the supplier 008602 on 30.11.2026 with a parallel database (Konfig
        ' Paralelna_Baza, this same one): D-8601, due on 20.11., within the 60 days, per database.
        Dim Redovi As List(Of String)
        SoKonfig(Sub()
                     VoProgram(Sub(g)
                                   Dim p = Otvori(Of WTrgP.PodgSpecNenplPob)(g, "a-nepl_fakt")
                                   Vnesi(p, "txtSifraOd", "008602") : Vnesi(p, "txtSifraDo", "008602")
                                   Datum(p, "txtDatDokDo", New Date(2026, 11, 30)) : Datum(p, "txtDatPresm", New Date(2026, 11, 30))
                                   Izberi(p, "chParBaza") : Kopce(p, "cmdPrikazi") : Redovi = Izvestaj()
                               End Sub)
                 End Sub, "Paralelna_Baza", "wtrg")

        Assert.Empty(Poraki)
        Assert.Equal({"1|008602|Dobavuvac 86|2460|0|2460|0", "2|008602|Dobavuvac 86|2460|0|2460|0"}, Redovi)
    End Sub

    ''' <summary>Ticks the item with the code Kod in a code check list, as a user clicks it.</summary>
    Private Shared Sub Cekiraj(ByVal Ekran As Form, ByVal Lista As String, ByVal Kod As String)
        Dim l = CType(SqlStandIn.Kontrola(Ekran, Lista), CheckedListBox)
        Dim i As Integer = Enumerable.Range(0, l.Items.Count).First(Function(k) CType(l.Items(k), WTrgP.ArrListBox).getKod.Trim() = Kod)
        l.SetItemChecked(i, True)
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub SpecifikacijaSoNefakturiraniIspratnici()
        ' a-specifkup for buyer 000095 (seed 95-isporaki.sql) with "Nefakturirani ispratnici", a box
        ' Konfig KojaFirma VELLAZO shows: its balance without the delivery notes 1 to 4 that no
        ' collective invoice holds yet, and those notes (6000) beside it, on the screen.
        Dim Redovi As List(Of String)
        SoKonfig(Sub()
                     VoProgram(Sub(g)
                                   Dim p = Otvori(Of WTrgP.PodgSpecKom)(g, "a-specifkup")
                                   Vnesi(p, "txtSifraOd", "000095") : Vnesi(p, "txtSifraDo", "000095")
                                   Izberi(p, "chNefaktIspr") : Kopce(p, "cmdPrikazi") : Redovi = Izvestaj()
                               End Sub)
                 End Sub, "KojaFirma", "VELLAZO")

        Assert.Empty(Poraki)
        Assert.Equal({"000095"}, Redovi.Where(Function(r) Not r.StartsWith("|")).Select(Function(r) r.Split("|"c)(0)).ToArray())
        Assert.Contains(Redovi, Function(r) r.StartsWith("000095|") AndAlso r.Contains("|4|6000|"))
    End Sub

    <Fact>
    Public Sub OtvoreniStavkiZaVirmaniNaEkran()
        ' a-kup for 008601 on the screen with its items and Konfig DaliVirman D: the grid laid out
        ' for payment orders (sp_SpecIOSVirman) lists the open invoices.
        Dim Redovi As List(Of String)
        SoKonfig(Sub()
                     VoProgram(Sub(g)
                                   Dim p = Otvori(Of WTrgP.PodgSpecOtvSta)(g, "a-kup")
                                   Vnesi(p, "txtSifraOd", "008601") : Vnesi(p, "txtSifraDo", "008601")
                                   Izberi(p, "btnEkran") : Kopce(p, "cmdPrikazi") : Redovi = Izvestaj()
                               End Sub)
                 End Sub, "DaliVirman", "D")

        Assert.Empty(Poraki)
        Assert.Contains(Redovi, Function(r) r.StartsWith("008601|Kupuvac 86|86|801|Faktura kon kupuvac|8601|F-8601|") AndAlso r.Contains("|1230|0|615|615|"))
        Assert.Contains(Redovi, Function(r) r.StartsWith("008601|Kupuvac 86|86|801|Faktura kon kupuvac|8602|F-8602|"))
    End Sub

    <Fact>
    Public Sub ZatvorenDijalogZaVirmaniNeZacuvuvaNalozi()
        ' a-dob for 008602 on the screen, Konfig DaliVirman and MarkDokZaAvtVnIzvod D: D-8601 (2460 owed)
        ' is marked for payment; F8 opens the payment-order dialog, which the user closes: no order.
        Dim Pred As Integer = Sql.Log().Length
        SoKonfig(Sub()
                     VoProgram(Sub(g)
                                   Dim p = Otvori(Of WTrgP.PodgSpecOtvSta)(g, "a-dob")
                                   Vnesi(p, "txtSifraOd", "008602") : Vnesi(p, "txtSifraDo", "008602")
                                   Izberi(p, "btnEkran") : Kopce(p, "cmdPrikazi")
                                   Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
                                   GetType(Control).GetMethod("OnKeyUp", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Izv, New Object() {New KeyEventArgs(Keys.F8)})
                                   Izv.Close()
                               End Sub)
                 End Sub, "DaliVirman", "D", "MarkDokZaAvtVnIzvod", "D")

        Assert.Contains(Poraki, Function(p) p.Contains("Nalogodavac"))
        Assert.DoesNotContain(Poraki, Function(p) p.Contains("virmani"))
        Assert.DoesNotContain("sp_ZacuvajVirmani", Sql.Log().Substring(Pred))
    End Sub

    <Fact>
    Public Sub NeplateniDokumentiKonsolidiranoIPlus()
        ' a-nepl_fakt (the suppliers) for 008601 and 008602 on 30.11.2026: "Konsolidirano" on the
        ' screen (Konfig DaliAvic D) nets each supplier's two sides; with Konfig FirmaRPT LJM the
        ' report comes from sp_SpecPob_Plus.
        Dim Konsol, Plus As List(Of String)
        SoKonfig(Sub()
                     VoProgram(Sub(g)
                                   Dim p = Otvori(Of WTrgP.PodgSpecNenplPob)(g, "a-nepl_fakt")
                                   Vnesi(p, "txtSifraOd", "008601") : Vnesi(p, "txtSifraDo", "008602")
                                   Datum(p, "txtDatDokDo", New Date(2026, 11, 30)) : Datum(p, "txtDatPresm", New Date(2026, 11, 30))
                                   Izberi(p, "chKonsol") : Izberi(p, "btnEkran") : Kopce(p, "cmdPrikazi") : Konsol = Izvestaj()
                               End Sub)
                 End Sub, "DaliAvic", "D")
        SoKonfig(Sub()
                     VoProgram(Sub(g)
                                   Dim p = Otvori(Of WTrgP.PodgSpecNenplPob)(g, "a-nepl_fakt")
                                   Vnesi(p, "txtSifraOd", "008601") : Vnesi(p, "txtSifraDo", "008602")
                                   Datum(p, "txtDatDokDo", New Date(2026, 11, 30)) : Datum(p, "txtDatPresm", New Date(2026, 11, 30))
                                   Izberi(p, "btnEkran") : Kopce(p, "cmdPrikazi") : Plus = Izvestaj()
                               End Sub)
                 End Sub, "FirmaRPT", "LJM")

        Assert.Empty(Poraki)
        ' D-8601 (2460) owed to 008602, due on 20.11., within the 60 days; 008601 is no supplier.
        Assert.Contains(Konsol, Function(r) r.StartsWith("008602|Dobavuvac 86|0|2460|2460|0|2460|0|"))
        Assert.DoesNotContain(Konsol, Function(r) r.StartsWith("008601|"))
        Assert.Contains(Plus, Function(r) r.StartsWith("008602|Dobavuvac 86|2460|0|2460|0"))
        Assert.Contains("EXEC sp_SpecPob_Plus @Sifra_Za='2'", Sql.Log())
    End Sub

    <Fact>
    Public Sub KorisnickaTabelaPoEdiniciGrupiPeriodiIRaspored()
        ' Table 86 for November: a-pregl_fitab by units (86 and 1 ticked, saved for the report as
        ' group COSTMO) and by unit group G86; a-pregl_per_fitab with two periods (Konfig KojaFirma
        ' ELLEBEX, October beside November) and for the period with the year before and the
        ' cumulative (KojaFirma TX); a-pregl_fitab's cost distribution by unit (Konfig FinIzvSys D).
        Dim PoEd, PoGr, DvaPer, TX, Raspored As List(Of String)
        VoProgram(Sub(g)
                      Dim p = Otvori(Of WTrgP.PodgFiTabela)(g, "a-pregl_fitab")
                      Vnesi(p, "txtFiTabela", "86")
                      Datum(p, "txtOd", New Date(2026, 11, 1)) : Datum(p, "txtDo", New Date(2026, 11, 30))
                      Izberi(p, "btnEkran")
                      Izberi(p, "optPoOrgEd") : Cekiraj(p, "lstOrgEd", "86") : Cekiraj(p, "lstOrgEd", "1")
                      Kopce(p, "cmdPrikazi") : PoEd = Izvestaj()
                      Izberi(p, "optPoGOrgEd") : Cekiraj(p, "lstGOrgEd", "G86")
                      Kopce(p, "cmdPrikazi") : PoGr = Izvestaj()
                  End Sub)
        SoKonfig(Sub()
                     VoProgram(Sub(g)
                                   Dim p = Otvori(Of WTrgP.PodgFiTabela)(g, "a-pregl_per_fitab")
                                   Vnesi(p, "txtFiTabela", "86") : Vnesi(p, "txtOrgEd", "86")
                                   Datum(p, "txtOd", New Date(2026, 11, 1)) : Datum(p, "txtDo", New Date(2026, 11, 30))
                                   Datum(p, "txtOd2", New Date(2026, 10, 1)) : Datum(p, "txtDo2", New Date(2026, 10, 31))
                                   Izberi(p, "btnEkran") : Izberi(p, "optDvaPer") : Kopce(p, "cmdPrikazi") : DvaPer = Izvestaj()
                               End Sub)
                 End Sub, "KojaFirma", "ELLEBEX")
        SoKonfig(Sub()
                     VoProgram(Sub(g)
                                   Dim p = Otvori(Of WTrgP.PodgFiTabela)(g, "a-pregl_per_fitab")
                                   Vnesi(p, "txtFiTabela", "86") : Vnesi(p, "txtOrgEd", "86")
                                   Datum(p, "txtOd", New Date(2026, 11, 1)) : Datum(p, "txtDo", New Date(2026, 11, 30))
                                   Izberi(p, "btnEkran") : Izberi(p, "optPoPer") : Kopce(p, "cmdPrikazi") : TX = Izvestaj()
                               End Sub)
                 End Sub, "KojaFirma", "TX")
        SoKonfig(Sub()
                     VoProgram(Sub(g)
                                   Dim p = Otvori(Of WTrgP.PodgFiTabela)(g, "a-pregl_fitab")
                                   Vnesi(p, "txtFiTabela", "86") : Vnesi(p, "txtOrgEd", "86")
                                   Datum(p, "txtOd", New Date(2026, 11, 1)) : Datum(p, "txtDo", New Date(2026, 11, 30))
                                   Izberi(p, "btnEkran") : Kopce(p, "cmdPrikazi") : Raspored = Izvestaj()
                               End Sub)
                 End Sub, "FinIzvSys", "D")

        Assert.Empty(Poraki)
        ' Journal 10/86: 1845 of income on 7686 and 615 on the bank account 1000, unit 86's.
        ' The rows of each table row (the grid's own total rows have no table number).
        Assert.Equal({"86|1|Prihodi 86|K|1", "86|1|Prihodi 86|K|86|Edinica 86|1845", "86|2|Banka 86|K|1", "86|2|Banka 86|K|86|Edinica 86|615"},
                     PoEd.Where(Function(r) r.StartsWith("86|")).Select(Function(r) If(r.Contains("|86|Edinica 86|"), String.Join("|", r.Split("|"c).Take(7)), String.Join("|", r.Split("|"c).Take(5)))).ToArray())
        Assert.Contains("EXEC sp_OdFiTabelaPoOrgEd @FiID=86, @Za_GrOrgEd='COSTMO'", Sql.Log())
        Assert.Equal({"86|1|Prihodi 86|K|G86|Grupa 86|1845", "86|2|Banka 86|K|G86|Grupa 86|615"}, PoGr.Where(Function(r) r.StartsWith("86|")).Select(Function(r) String.Join("|", r.Split("|"c).Take(7))).ToArray())
        Assert.Equal({"86|1|Prihodi 86|K|1845|0|-1845", "86|2|Banka 86|K|615|0|-615"}, DvaPer.Where(Function(r) r.StartsWith("86|")).Select(Function(r) String.Join("|", r.Split("|"c).Take(7))).ToArray())
        Assert.Equal({"86|1|Prihodi 86|K|1845|0|1845|0", "86|2|Banka 86|K|615|0|615|0"}, TX.Where(Function(r) r.StartsWith("86|")).Select(Function(r) String.Join("|", r.Split("|"c).Take(8))).ToArray())
        Assert.Equal({"ORGTROS|86||Edinica 86|2460"}, Raspored.Where(Function(r) r.StartsWith("ORGTROS|")).Select(Function(r) String.Join("|", r.Split("|"c).Take(5))).ToArray())
    End Sub

    <Fact>
    Public Sub KorisnickaTabelaZaEdnaCekiranaEdinica()
        ' Table 86 for November by units with only unit 86 ticked: the report holds unit 86 alone
        ' (saved for the report as group COSTMO), not every unit with postings.
        Dim PoEd As List(Of String) = Nothing
        VoProgram(Sub(g)
                      Dim p = Otvori(Of WTrgP.PodgFiTabela)(g, "a-pregl_fitab")
                      Vnesi(p, "txtFiTabela", "86")
                      Datum(p, "txtOd", New Date(2026, 11, 1)) : Datum(p, "txtDo", New Date(2026, 11, 30))
                      Izberi(p, "btnEkran")
                      Izberi(p, "optPoOrgEd") : Cekiraj(p, "lstOrgEd", "86")
                      Kopce(p, "cmdPrikazi") : PoEd = Izvestaj()
                  End Sub)
        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_OdFiTabelaPoOrgEd @FiID=86, @Za_GrOrgEd='COSTMO'", Sql.Log())
        Assert.Equal({"86|1|Prihodi 86|K|86|Edinica 86|1845", "86|2|Banka 86|K|86|Edinica 86|615"},
                     PoEd.Where(Function(r) r.StartsWith("86|")).Select(Function(r) String.Join("|", r.Split("|"c).Take(7))).ToArray())
    End Sub

    ''' <summary>a-knfakt for unit 86 in November on the screen: the rows of each choice in turn (radio buttons, several separated by commas).</summary>
    Private Function KnigiNaFakturi(ByVal Izbori As String()) As List(Of List(Of String))
        Dim Rez As New List(Of List(Of String))
        VoProgram(Sub(g)
                      Dim p = Otvori(Of WTrgP.PodgKnigaFakt)(g, "a-knfakt")
                      Izberi(p, "chSite", False)
                      Datum(p, "txtOd", New Date(2026, 11, 1)) : Datum(p, "txtDo", New Date(2026, 11, 30))
                      ' Journal dates in November too (the screen's default is 1 January of this year to today).
                      Datum(p, "txtDatNalOd", New Date(2026, 11, 1)) : Datum(p, "txtDatNalDo", New Date(2026, 11, 30))
                      Vnesi(p, "txtOrgEd", "86") : Izberi(p, "btnEkran")
                      For Each i As String In Izbori
                          For Each o As String In i.Split(","c)
                              Izberi(p, o)
                          Next
                          ' The grid's own total rows (no code in the first column) are left out.
                          Kopce(p, "cmdPrikazi") : Rez.Add(Izvestaj().Where(Function(r) Not r.StartsWith("|")).ToList())
                      Next
                  End Sub)
        Return Rez
    End Function

    <Fact>
    Public Sub KnigiNaFakturiPoDrzavi()
        ' a-knfakt for unit 86 in November on the screen: F-8601 (180 VAT) is the issued invoice and
        ' D-8601 (360 VAT) the received one, both in journal 10. Konfig drzava unset (MK): the
        ' issued book, and the cost book of the cost journals (Konfig listtipnaltros 10); BH: the
        ' received book of regular invoices and of advances, the issued book; SR and HR: issued and
        ' received; KS with journal 10 a cost journal (Konfig TipNalTros_KS): the sales book, the
        ' purchase book without the cost journal's invoice, and the cost book.
        Dim MK, BH, SR, HR, KS As List(Of List(Of String))
        SoKonfig(Sub() MK = KnigiNaFakturi({"optIzlez", "optTros"}), "listtipnaltros", "10")
        SoKonfig(Sub() BH = KnigiNaFakturi({"optVlez", "optGrpAvansna", "optIzlez,optGrpRedovna"}), "drzava", "BH")
        SoKonfig(Sub() SR = KnigiNaFakturi({"optIzlez", "optVlez"}), "drzava", "SR")
        SoKonfig(Sub() HR = KnigiNaFakturi({"optIzlez", "optVlez"}), "drzava", "HR")
        SoKonfig(Sub() KS = KnigiNaFakturi({"optIzlez", "optVlez", "optTros"}), "drzava", "KS", "TipNalTros_KS", "10")

        Assert.Empty(Poraki)
        Dim Izlezna As Predicate(Of List(Of String)) = Function(l) l.Count = 1 AndAlso l(0).StartsWith("86|801|Faktura kon kupuvac|8601|F-8601|") AndAlso l(0).Contains("|008601|Kupuvac 86|1200|1230|1050|180|0|10|86|")
        Dim Vlezna As Predicate(Of List(Of String)) = Function(l) l.Count = 1 AndAlso l(0).StartsWith("86|802|Faktura od dobavuvac|8601|D-8601|") AndAlso l(0).Contains("|008602|Dobavuvac 86|2200|2460|2100|360|0|10|86|")
        Assert.True(Izlezna(MK(0)), String.Join(vbLf, MK(0)))
        Assert.True(Vlezna(MK(1)), String.Join(vbLf, MK(1)))
        Assert.True(Vlezna(BH(0)), String.Join(vbLf, BH(0)))
        Assert.Empty(BH(1))
        Assert.True(Izlezna(BH(2)), String.Join(vbLf, BH(2)))
        Assert.True(Izlezna(SR(0)) AndAlso Vlezna(SR(1)), String.Join(vbLf, SR(0).Concat(SR(1))))
        Assert.True(Izlezna(HR(0)) AndAlso Vlezna(HR(1)), String.Join(vbLf, HR(0).Concat(HR(1))))
        Assert.True(Izlezna(KS(0)), String.Join(vbLf, KS(0)))
        Assert.Empty(KS(1))
        Assert.True(Vlezna(KS(2)), String.Join(vbLf, KS(2)))
        Dim Log As String = Sql.Log()
        Assert.Contains("EXEC sp_Kniga_FaktVl_BH @Dok_Od_Dokr='D', @Dok_Od_KasStav='N', @DaliPrenIzlez='N', @KojaKnigaFakt='A'", Log)
        Assert.Contains("EXEC sp_Kniga_Fakt_KS @KojaKnigaFakt='S', @Sifra_Za='2'", Log)
    End Sub

    <Fact>
    Public Sub PriznanicaOdFinDokSePecati()
        ' a-findok: a cash receipt of type 886 (printed at once, Odma_KP) of 500 from 008603, saved
        ' and printed: the receipt is read as a cash book entry and goes to the printer.
        Dim Pred As Integer = Directory.GetFiles(Stampac.Spool, "d*").Length
        VoProgram(Sub(g)
                      Dim e = Otvori(Of WTrgP.MaskFinDok)(g, "a-findok")
                      For Each p As String() In {({"txtSifOE", "86"}), ({"txtSifDok", "886"}), ({"txtBrDok", "1"}), ({"txtSifKom", "8603"}),
                                                  ({"txtIznos", "500"}), ({"txtOpis", "Uplata vo gotovo"})}
                          Vnesi(e, p(0), p(1))
                      Next
                      Kopce(e, "cmdPotvPec")
                  End Sub)

        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_Pregl_AnFinDok @Sifra_Dok=886, @Sifra_Oe=86, @Broj_Dok=1, @P_I='P'", Sql.Log())
        Assert.Equal(Pred + 1, Directory.GetFiles(Stampac.Spool, "d*").Length)
    End Sub

    <Fact>
    Public Sub UplataNaKarticaSePecati()
        ' a-kartupl: holder 00008601's payment of 300 in unit 86, saved and printed: the payment
        ' card with its amount goes to the printer.
        Dim Pred As Integer = Directory.GetFiles(Stampac.Spool, "d*").Length
        VoProgram(Sub(g)
                      Dim m = Otvori(Of WTrgP.MaskKartProm)(g, "a-kartupl")
                      Vnesi(m, "txtSifraOe", "86")
                      SqlStandIn.Kontrola(m, "txtBrojSka").Focus()
                      Application.DoEvents()
                      Vnesi(m, "txtBrojSka", SqlStandIn.Kontrola(m, "txtBrojSka").Text)
                      Vnesi(m, "txtSifraKor", "00008601")
                      Vnesi(m, "txtKomint", SqlStandIn.Kontrola(m, "txtKomint").Text)
                      Vnesi(m, "txtIznos", "300")
                      Kopce(m, "cmdPotvPec")
                  End Sub)

        Assert.Empty(Poraki)
        Assert.Matches("EXEC sp_PecatiKartProm_ZaUpl @Sifra_Mark=\d+, @Sifra_Oe=86, @Sifra_Kor='00008601', @Sifra_Nac=99, ", Sql.Log())
        Assert.Equal(Pred + 1, Directory.GetFiles(Stampac.Spool, "d*").Length)
    End Sub

    <Fact>
    Public Sub NalogNaEkran()
        ' a-nalog for journal 10/86 on the screen, whose grid did not ship: its client documents.
        Dim Nalog As List(Of String)
        VoProgram(Sub(g)
                      Dim n = Otvori(Of WTrgP.PodgFinNal)(g, "a-nalog")
                      Vnesi(n, "txtTipNal", "10") : Vnesi(n, "txtBrNal", "86") : Vnesi(n, "txtOrgEd", "86")
                      Izberi(n, "btnEkran") : Kopce(n, "cmdPrikazi") : Nalog = Izvestaj()
                  End Sub)

        Assert.Empty(Poraki)
        Assert.Contains(Nalog, Function(r) r.StartsWith("10|86|") AndAlso r.Contains("|86|801|Faktura kon kupuvac|8601|F-8601|"))
    End Sub

    <Fact>
    Public Sub KarticaPoOrgEdNaEkran()
        ' a-kart_orged for 008601 in unit 86 on the screen, whose grid did not ship: its documents.
        Dim Kartica As List(Of String)
        VoProgram(Sub(g)
                      Dim k = Otvori(Of WTrgP.PodgKartOrgEd)(g, "a-kart_orged")
                      Vnesi(k, "txtKomint", "008601") : Vnesi(k, "txtKomintDo", "008601") : Vnesi(k, "txtOrgEd", "86")
                      ' Documents from 1.1.2026 (the screen's default is 1 January of this year).
                      Datum(k, "txtOd", New Date(2026, 1, 1))
                      Izberi(k, "btnEkran") : Kopce(k, "cmdPrikazi") : Kartica = Izvestaj()
                  End Sub)

        Assert.Empty(Poraki)
        Assert.Contains(Kartica, Function(r) r.StartsWith("86|803|Uplata od kupuvac|8601||"))
    End Sub

    <Fact>
    Public Sub KarticaPoOrgEdSamoZaKomintentot()
        ' a-kart_orged for 008602 in unit 86: its invoice D-8601 only, none of 008601's documents.
        Dim Kartica As List(Of String)
        VoProgram(Sub(g)
                      Dim k = Otvori(Of WTrgP.PodgKartOrgEd)(g, "a-kart_orged")
                      Vnesi(k, "txtKomint", "008602") : Vnesi(k, "txtKomintDo", "008602") : Vnesi(k, "txtOrgEd", "86")
                      Datum(k, "txtOd", New Date(2026, 1, 1))
                      Izberi(k, "btnEkran") : Kopce(k, "cmdPrikazi") : Kartica = Izvestaj()
                  End Sub)

        Assert.Empty(Poraki)
        Assert.Contains(Kartica, Function(r) r.Contains("|D-8601|"))
        Assert.DoesNotContain(Kartica, Function(r) r.Contains("|008601|"))
    End Sub

    <Fact>
    Public Sub PriznaniciNaEkran()
        ' a-kasa_primi for cash book 86's receipt 1 on the screen, whose grid did not ship: 615 from
        ' 008601.
        Dim Priznanici As List(Of String)
        VoProgram(Sub(g)
                      Dim b = Otvori(Of WTrgP.PodgBlagajna)(g, "a-kasa_primi")
                      Vnesi(b, "txtTipNal", "86") : Vnesi(b, "txtBrNal", "1") : Vnesi(b, "txtBrNalDo", "1")
                      Izberi(b, "btnEkran") : Kopce(b, "cmdPrikazi") : Priznanici = Izvestaj()
                  End Sub)

        Assert.Empty(Poraki)
        Assert.Contains(Priznanici, Function(r) r.Contains("|86|P|1||1|") AndAlso r.Contains("|1200|008601|615.00|0.00|"))
    End Sub

    <Fact>
    Public Sub PriznanicaZaKasovProgramPaNaEkran()
        ' a-kasa_primi with Konfig draft_kasaprimi C: printing receipt 1 of cash book 86 hands it to the
        ' cash program c:\kas2\kaspi, missing here (one message); the same receipt then still shows on the screen.
        Dim Priznanici As List(Of String)
        SoKonfig(Sub()
                     VoProgram(Sub(g)
                                   Dim b = Otvori(Of WTrgP.PodgBlagajna)(g, "a-kasa_primi")
                                   Vnesi(b, "txtTipNal", "86") : Vnesi(b, "txtBrNal", "1") : Vnesi(b, "txtBrNalDo", "1")
                                   Izberi(b, "btnPrint") : Kopce(b, "cmdPrikazi")
                                   Izberi(b, "btnEkran") : Kopce(b, "cmdPrikazi") : Priznanici = Izvestaj()
                               End Sub)
                 End Sub, "draft_kasaprimi", "C")

        Assert.StartsWith("System.IO.FileNotFoundException", Assert.Single(Poraki))
        Assert.Contains(Priznanici, Function(r) r.Contains("|86|P|1||1|"))
    End Sub
End Class
