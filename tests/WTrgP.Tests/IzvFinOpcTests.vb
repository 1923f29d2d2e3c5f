Imports System.Data
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The finance report screens' other choices (issue 39) against the SQL Server stand-in (seed
''' 99a-izvfin.sql, unit 86): the option chosen as a user chooses it, Prikazi pressed, and the rows
''' of the report window (viewer or "Ekran" grid) read.
''' </summary>
<Collection("WTrgP")>
Public Class IzvFinOpcTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    Private Sub VoProgram(ByVal Akcija As Action(Of WTrgP.mdiPrv))
        Assert.True(Sql.Zapocni("", "", Sub(f) If TypeOf f Is WTrgP.KorNajavi Then SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
            Sub(g)
                Dim Odgovoreni As New HashSet(Of Form)
                Using Odgovor As New Timer With {.Interval = 100}
                    AddHandler Odgovor.Tick,
                        Sub()
                            For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x.Modal AndAlso Not TypeOf x Is WTrgP.mdiPrv AndAlso Not Odgovoreni.Contains(x)).ToList()
                                Odgovoreni.Add(f)
                                Poraki.Add(SqlStandIn.TekstNaPoraka(f) & vbLf & String.Join(vbLf, Kontroli(f).Select(Function(c) c.Text)))
                                f.DialogResult = DialogResult.No
                            Next
                        End Sub
                    Odgovor.Start()
                    Akcija(g)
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
        Assert.Contains("008601|Kupuvac 86|EUR|1968|615|1353|32|10|22|22|4", Pregled)
        Assert.Contains(Ekran, Function(r) r.StartsWith("008601|Kupuvac 86|EUR|1968|615|1353|32|10|22|22|4"))
        ' Division 86 without F-8602.
        Assert.Contains(DevDiv, Function(r) r.StartsWith("008601|Kupuvac 86|86|Divizija 86|EUR|1353|615|738|22|10|12|12|3"))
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
        Assert.Contains(Dev, Function(r) r.StartsWith("86|1|801|Faktura kon kupuvac|8601|F-8601|") AndAlso r.EndsWith("|EUR|61.500000|1230.00|0.00|20.00|0.00|10|0|10"))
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
        Assert.Contains(Kartica, Function(r) r.StartsWith("10|86|") AndAlso r.Contains("|1200|Pobaruvanja od kupuvaci|120|86|Edinica 86|Faktura 8602|F-8602|008601|Kupuvac 86|801|8602|87|615|0|EUR|10|0|1845"))
        Assert.Contains(SubAnal, Function(r) r.Contains("|Uplata po F-8601||008601|Kupuvac 86|803|8601|86|0|615|EUR|0|10|"))
        Assert.Contains(Divizii, Function(r) r.Contains("|F-8602|008601|Kupuvac 86|801|8602|87|Divizija 87|615|0|EUR|10|0|615|"))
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
        Assert.Contains(Nalog, Function(r) r.StartsWith("10|86|") AndAlso r.Contains("|1200|Pobaruvanja od kupuvaci|120|Pobaruvanja od kupuvaci|86|Edinica 86|008601|Kupuvac 86|801|8602|") AndAlso r.Contains("|615|0|EUR|10|0|87|"))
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
        ' its due date); "Kniga izlezni fakturi", every invoice with what is paid of it.
        Dim Uplati, Kniga As List(Of String)
        VoProgram(Sub(g)
                      Dim p = Otvori(Of WTrgP.PodgKnigaFaktNapl)(g, "a-napl")
                      Vnesi(p, "txtKomintOd", "8601") : Vnesi(p, "txtKomintDo", "8601")
                      Datum(p, "txtOd", New Date(2026, 10, 1)) : Datum(p, "txtDo", New Date(2026, 11, 30))
                      Izberi(p, "optPoUpl") : Kopce(p, "cmdPrikazi") : Uplati = Izvestaj()
                      Izberi(p, "optPoFri") : Izberi(p, "optKnIzlFakt") : Kopce(p, "cmdPrikazi") : Kniga = Izvestaj()
                  End Sub)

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
        Assert.Equal({"EUR|0|615|0|615|0|10|0|10"}, Sumi)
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
End Class
