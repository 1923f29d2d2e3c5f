Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The stock-count jobs of menu Попис from their menu codes against the SQL Server
''' stand-in (seed 98a-popis.sql: unit 37 with 50 kg sugar in stock; count 37 of 31.03.2025,
''' processed: flour 5, sugar 47, juice 4; count 38 of 30.06.2025, its sheet changed since: sugar
''' 48, juice 3): processing, closing and reopening a count, and the count reports,
''' each with one harmless mistake answered by the program's own message.
''' </summary>
<Collection("WTrgP")>
Public Class PopisTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>
    ''' Starts the program and runs Akcija in its main window; each dialog the program opens
    ''' meanwhile is written down in Poraki (its texts) and closed.
    ''' </summary>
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

    ''' <summary>Opens a menu code as the menu does; returns its screen.</summary>
    Private Shared Function Otvori(Of T As Form)(ByVal g As WTrgP.mdiPrv, ByVal Kod As String) As T
        SqlStandIn.Meni(Kod)()
        Application.DoEvents()
        Return g.MdiChildren.OfType(Of T)().Last()
    End Function

    ''' <summary>Types Vrednost into the field (a date into a date field) and leaves it with Tab.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Pole As String, ByVal Vrednost As Object)
        Dim c As Control = SqlStandIn.Kontrola(Ekran, Pole)
        c.Focus()
        If TypeOf Vrednost Is Date Then
            CType(c, DateTimePicker).Value = CDate(Vrednost)
        ElseIf TypeOf Vrednost Is Boolean Then
            CType(c, CheckBox).Checked = CBool(Vrednost)
        Else
            c.Text = CStr(Vrednost)
        End If
        Ekran.SelectNextControl(c, True, True, True, True)
        Application.DoEvents()
    End Sub

    Private Shared Sub Kopce(ByVal Ekran As Form, ByVal Ime As String)
        CType(SqlStandIn.Kontrola(Ekran, Ime), Button).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>The texts above the last report's rows (its title and parameters).</summary>
    Private Shared Zaglavie As String = ""

    ''' <summary>The rows the open report windows show in their viewers, in the order they opened, cells joined by "|"; the windows are closed.</summary>
    Private Shared Function Izvestaj() As List(Of String)
        Dim Redovi As New List(Of String)
        For Each Izv As WTrgP.IzvPreglOpst In Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().ToList()
            Zaglavie = String.Join(vbLf, Kontroli(Izv).OfType(Of Label)().Select(Function(l) l.Text))
            Dim Tabela As DataGridView = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single().Controls.OfType(Of DataGridView)().Single()
            Redovi.AddRange(Tabela.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).
                Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell)().Select(Function(c) Broj(c.Value)))))
            Izv.Close()
        Next
        Return Redovi
    End Function

    ''' <summary>A cell's value as text, numbers without trailing zeros and dates as yyyy-MM-dd.</summary>
    Private Shared Function Broj(ByVal v As Object) As String
        If TypeOf v Is Date Then Return CDate(v).ToString("yyyy-MM-dd")
        If TypeOf v Is Decimal OrElse TypeOf v Is Double Then Return Convert.ToDecimal(v).ToString("0.##", Globalization.CultureInfo.InvariantCulture)
        Return Convert.ToString(v)
    End Function

    Private Shared Function Procitaj(ByVal Upit As String) As Object
        Dim cn As SqlClient.SqlConnection = CType(SqlStandIn.ModPrv.GetField("cn").GetValue(Nothing), SqlClient.SqlConnection)
        Using k As New SqlClient.SqlCommand(Upit, cn)
            Return k.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' Runs count report Kod (PodgPopis) twice: first with the fields of Greska (a mistake), then
    ''' with those of Polinja; returns the second run's rows.
    ''' </summary>
    Private Function Pregled(ByVal Kod As String, ByVal Greska As Object(), ByVal Polinja As Object()) As List(Of String)
        Dim Redovi As List(Of String) = Nothing
        VoProgram(Sub(g)
                      Dim p As WTrgP.PodgPopis = Otvori(Of WTrgP.PodgPopis)(g, Kod)
                      For Each Vnes As Object() In {Greska, Polinja}
                          For i As Integer = 0 To Vnes.Length - 1 Step 2
                              Vnesi(p, CStr(Vnes(i)), Vnes(i + 1))
                          Next
                          Kopce(p, "cmdPrikazi")
                          Redovi = Izvestaj()
                      Next
                  End Sub)
        Return Redovi
    End Function

    ''' <summary>The columns Koloni of a report row, joined by "|".</summary>
    Private Shared Function Koloni(ByVal Red As String, ParamArray Broevi() As Integer) As String
        Dim Celii As String() = Red.Split("|"c)
        Return String.Join("|", Broevi.Select(Function(k) Celii(k)))
    End Function

    Private Shared ReadOnly Mart As New Date(2025, 3, 31)

    <Fact>
    Public Sub ObrabotkaNaPopisot()
        Dim Tekst As New List(Of String), Redovi As List(Of String) = Nothing, Izmenet As Object = Nothing
        VoProgram(Sub(g)
                      Dim o As WTrgP.ObrKnizPopis = Otvori(Of WTrgP.ObrKnizPopis)(g, "a-rpopis")
                      ' A day without a count of the unit, then count 38 against the stock of its day.
                      For Each Den As Date In {New Date(2025, 5, 31), New Date(2025, 6, 30)}
                          Vnesi(o, "txtSifOE", "37")
                          Vnesi(o, "txtDatum", Den)
                          CType(SqlStandIn.Kontrola(o, "btnZalDat"), RadioButton).Checked = True
                          Vnesi(o, "txtDatSost", Den)
                          Kopce(o, "cmdObrabotka")
                          Tekst.Add(SqlStandIn.Kontrola(o, "TekstPoraki").Text)
                      Next
                      Izmenet = Procitaj("SELECT Izmenet FROM Popis WHERE IDPopis = 38")
                      ' The processed count as a-kusok_visok_popis shows it.
                      Dim p As WTrgP.PodgPopis = Otvori(Of WTrgP.PodgPopis)(g, "a-kusok_visok_popis")
                      Vnesi(p, "txtOrgEd", "37")
                      Vnesi(p, "txtOd", New Date(2025, 6, 30))
                      Kopce(p, "cmdPrikazi")
                      Redovi = Izvestaj()
                  End Sub)
        Assert.Equal({"Nemapopis", "Uspesno"}, Tekst.Select(Function(t) t.Trim()).ToArray())
        Assert.Contains("EXEC SP_ZacuvajRPopis @IDPopis=38, @Sifra_art='001002', @Popis=48, @KnigSost=50, @Cena=60", Sql.Log())
        ' Sugar 48 counted against 50 in stock: 2 short (120); juice 3 over (225).
        Assert.Equal({"001002|48|50|-2|2|0|120|0", "002001|3|0|3|0|3|0|225"}, Redovi.Select(Function(r) Koloni(r, 4, 9, 10, 18, 19, 20, 23, 24)).ToArray())
        Assert.Equal("N", Izmenet)
    End Sub

    ''' <summary>Runs processing screen T of menu code Kod on unit 37's count of Den; returns its message.</summary>
    Private Shared Function Obrabotka(Of T As Form)(ByVal g As WTrgP.mdiPrv, ByVal Kod As String, ByVal Den As Date) As String
        Dim o As T = Otvori(Of T)(g, Kod)
        Vnesi(o, "txtSifOE", "37")
        Vnesi(o, "txtDatum", Den)
        If TypeOf o Is WTrgP.ObrZatvPopis Then Vnesi(o, "txtDatDok", Den)
        Kopce(o, "cmdObrabotka")
        Obrabotka = SqlStandIn.Kontrola(o, "TekstPoraki").Text.Trim()
        o.Close()
    End Function

    <Fact>
    Public Sub ZatvoranjeIOtvoranjeNaPopisot()
        Dim Tekst As New List(Of String), Zatvoren As String = "", Otvoren As String = ""
        Dim Stanje = Function() String.Join("|", Procitaj("SELECT Zatvoren || '|' || Broj_dok_k || '|' || Broj_dok_v FROM Popis WHERE IDPopis = 37"),
                                            Procitaj("SELECT group_concat(Sifra_Dok || '/' || Broj_Dok || ' ' || Sifra_Art || ' ' || VlIzl || ' ' || CAST(Kolic AS INT), ', ') FROM Stavr WHERE Sifra_OE = 37 AND Sifra_Dok IN ('991', '992')"))
        VoProgram(Sub(g)
                      ' Count 37 of 31.03.2025 is open: a-opopis has nothing to reopen.
                      Tekst.Add(Obrabotka(Of WTrgP.ObrOtvPopis)(g, "a-opopis", Mart))
                      Tekst.Add(Obrabotka(Of WTrgP.ObrZatvPopis)(g, "a-zpopis", Mart))
                      Zatvoren = Stanje()
                      ' Closed once, it is not closed again.
                      Tekst.Add(Obrabotka(Of WTrgP.ObrZatvPopis)(g, "a-zpopis", Mart))
                      Tekst.Add(Obrabotka(Of WTrgP.ObrOtvPopis)(g, "a-opopis", Mart))
                      Otvoren = Stanje()
                  End Sub)
        Assert.Equal("Trebazatv", Tekst(0))
        Assert.Equal({"Vnesendokkus", "Vnesendokvis", "", "Uspesno"}, Tekst(1).Split({vbCrLf, vbLf}, StringSplitOptions.None))
        Assert.Equal({"Zatvpopis", "Uspesno"}, Tekst.Skip(2))
        ' Closed: the shortage document 991/1 (3 kg sugar out), the surplus 992/1 (flour 5, juice 4 in).
        Assert.Equal("D|1|1|991/1 001002 I 3, 992/1 001001 V 5, 992/1 002001 V 4", Zatvoren)
        Assert.Contains("EXEC sp_IzmeniPopis3 @IDPopis=37, @Broj_dokK=1, @Broj_dokV=1, @Sifra_OE=37", Sql.Log())
        ' Reopened: both documents deleted.
        Assert.Equal("N|0|0|", Otvoren)
    End Sub

    <Fact>
    Public Sub PregledNaPopisi()
        ' A day without a count shows nothing; 31.03.2025 the count with its 2 sheets and 3 lines.
        Dim Redovi = Pregled("a-preg_popisi", {"txtOrgEd", "37", "txtOd", New Date(2025, 5, 31)}, {"txtOrgEd", "37", "txtOd", Mart})
        Assert.Equal({"37|37|Popis magacin|2025-03-31|Popis prv kvartal|N|N|N|2|3|991|0|992|0"}, Redovi)
        Assert.Contains("EXEC sp_PregledPopis @Sifra_OE=37, @Datum='2025-03-31 00:00:00.000'", Sql.Log())
    End Sub

    <Fact>
    Public Sub ListaNaPopisniListi()
        ' January has no count; the year the three sheets of the two counts, lines and quantity.
        Dim Redovi = Pregled("a-lista_popis", {"txtOrgEd", "37", "txtOd", New Date(2025, 1, 1), "txtDo", New Date(2025, 2, 1)},
                             {"txtOrgEd", "37", "txtOd", New Date(2025, 1, 1), "txtDo", New Date(2025, 12, 31)})
        Assert.Equal({"37|1|2|52", "37|2|1|4", "38|1|2|51"}, Redovi.Select(Function(r) Koloni(r, 0, 5, 6, 7)).ToArray())
        Assert.Contains("EXEC sp_Pregled_LPopis @Sifra_OE=37, @Datum='2025-01-01 00:00:00.000', @Datum_Do='2025-12-31 00:00:00.000'", Sql.Log())
    End Sub

    <Fact>
    Public Sub ListaNaPopisniListiNepoznataEdinica()
        ' Unit 37, then unit 777 that does not exist, each run with F8: the program says so, and the
        ' second header does not keep unit 37's line.
        Dim Zaglavija As New List(Of String)
        VoProgram(Sub(g)
                      Dim p As WTrgP.PodgPopis = Otvori(Of WTrgP.PodgPopis)(g, "a-lista_popis")
                      For Each Edinica As String In {"37", "777"}
                          Vnesi(p, "txtOrgEd", Edinica)
                          GetType(Control).GetMethod("OnKeyUp", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(p, New Object() {New KeyEventArgs(Keys.F8)})
                          Izvestaj()
                          Zaglavija.Add(Zaglavie)
                      Next
                      Vnesi(p, "txtOrgEd", "")
                  End Sub)
        Assert.Contains(Poraki, Function(m) m.Contains("Nepoz org ed"))
        Assert.Contains("37 Popis magacin", Zaglavija(0))
        Assert.DoesNotContain("Popis magacin", Zaglavija(1))
    End Sub

    <Fact>
    Public Sub ArtikliNaPopisnaLista()
        ' No sheet number: the program asks for one.
        Dim Redovi = Pregled("a-art_popis", {"txtOrgEd", "37", "txtOd", Mart, "txtBrLista", ""}, {"txtOrgEd", "37", "txtOd", Mart, "txtBrLista", "1"})
        Assert.Contains(Poraki, Function(p) p.Contains("Vn br pop lst"))
        Assert.Equal({"1|001001|5", "1|001002|47"}, Redovi.Select(Function(r) Koloni(r, 3, 4, 7)).ToArray())
        ' Sheets 1 to 3: the count's sheets 1 and 2, one report each.
        Redovi = Pregled("a-art_popis", {}, {"txtOrgEd", "37", "txtOd", Mart, "txtBrLista", "1", "txtBrListaDo", "3"})
        Assert.Equal({"1|001001|5", "1|001002|47", "2|002001|4"}, Redovi.Select(Function(r) Koloni(r, 3, 4, 7)).ToArray())
    End Sub

    <Fact>
    Public Sub KusokVisokPoPopis()
        ' No unit: the program asks for one. Shortage 3 kg sugar (180), surplus 5 kg flour and 4 l juice.
        Dim Redovi = Pregled("a-kusok_visok_popis", {"txtOrgEd", "", "txtOd", Mart}, {"txtOrgEd", "37", "txtOd", Mart})
        Assert.Contains(Poraki, Function(p) p.Contains("Nema vnesena organizaciona edinica"))
        Assert.Equal({"001001|0|5|0|275", "001002|3|0|180|0", "002001|0|4|0|300"}, Redovi.Select(Function(r) Koloni(r, 4, 19, 20, 23, 24)).ToArray())
        Assert.Contains("@KusokVisok='KV'", Sql.Log())
        ' Without items: the count's totals only, counted 3395, book 3000, short 180, over 575.
        Pregled("a-kusok_visok_popis", {}, {"txtOrgEd", "37", "txtOd", Mart, "chStavki", False})
        Assert.Contains("Popis = 3395.00" & vbLf & "  Zaliha = 3000.00" & vbLf & "  Kusok = 180.00" & vbLf & "  Visok = 575.00", Zaglavie.Replace(vbCr, ""))
        Assert.Contains("EXEC sp_Sum_RPopis @Sifra_OE=37, @Datum='2025-03-31 00:00:00.000'", Sql.Log())
    End Sub

    <Fact>
    Public Sub ZalihaPoPopis()
        ' The counted and the book stock with their values at the count's prices.
        Dim Redovi = Pregled("a-zaliha_popis", {"txtOrgEd", "", "txtOd", Mart}, {"txtOrgEd", "37", "txtOd", Mart})
        Assert.Contains(Poraki, Function(p) p.Contains("Nema vnesena organizaciona edinica"))
        Assert.Equal({"001001|5|0|275|0", "001002|47|50|2820|3000", "002001|4|0|300|0"}, Redovi.Select(Function(r) Koloni(r, 4, 9, 10, 21, 22)).ToArray())
    End Sub

    <Fact>
    Public Sub KusokVisokPoCeni()
        ' Price, articles, quantity and value short and over, per price.
        Dim Redovi = Pregled("a-manjak_poceni", {"txtOrgEd", "", "txtOd", Mart}, {"txtOrgEd", "37", "txtOd", Mart})
        Assert.Contains(Poraki, Function(p) p.Contains("Nema vnesena organizaciona edinica"))
        Assert.Equal({"75|1|0|4|0|300", "60|1|3|0|180|0", "55|1|0|5|0|275"}, Redovi)
    End Sub

    <Fact>
    Public Sub ArtiklVoPopisniListi()
        ' An article code not in the catalogue shows nothing; flour, counted on sheet 1, line 1.
        Dim Redovi = Pregled("a-art_vo_popis", {"txtOrgEd", "37", "txtOd", Mart, "txtArtOd", "001009"}, {"txtOrgEd", "37", "txtOd", Mart, "txtArtOd", "001001"})
        Assert.Equal({"37|Popis magacin|2025-03-31|1|1|001001|Brasno T-400 1kg|kg|5"}, Redovi)
        Assert.Contains("EXEC sp_Art_VoPopis @Sifra_OE=37, @Datum='2025-03-31 00:00:00.000', @Sifra_Art='001001'", Sql.Log())
    End Sub

    ''' <summary>Runs inventory report Kod (PodgPopisInventar) once per set of fields; returns each run's rows.</summary>
    Private Function Inventar(ByVal Kod As String, ParamArray Vnesuvanja As Object()()) As List(Of List(Of String))
        Dim Site As New List(Of List(Of String))
        VoProgram(Sub(g)
                      Dim p As Form = Otvori(Of Form)(g, Kod)
                      For Each Vnes As Object() In Vnesuvanja
                          For i As Integer = 0 To Vnes.Length - 1 Step 2
                              Vnesi(p, CStr(Vnes(i)), Vnes(i + 1))
                          Next
                          Kopce(p, "cmdPrikazi")
                          Site.Add(Izvestaj())
                      Next
                  End Sub)
        Return Site
    End Function

    <Fact>
    Public Sub PopisnaListaNaInventar()
        ' No list number: the program asks for the unit and number; list 37/1 holds refrigerator 100001 at 000001.
        Dim Redovi = Inventar("a-popL_inventar", {"txtOrgEd", "37", "txtBrOd", ""}, {"txtOrgEd", "37", "txtBrOd", "1"})
        Assert.Contains(Poraki, Function(p) p.Contains("Vn org ed br dok"))
        Assert.Empty(Redovi(0))
        Assert.Equal({"37|1|2025-04-15|000001|Kupuvac||100001|Frizider 300 l|1|000001"}, Redovi(1))
        Assert.Contains("EXEC sp_Pregled_Popis_Inventar @Sifra_OE=37, @Broj_InvP=1", Sql.Log())
    End Sub

    <Fact>
    Public Sub AnalitikaNaPopisiNaInventar()
        Dim Redovi = Inventar("a-popA_inventar", {"txtOrgEd", "37", "txtDatOd", New Date(2025, 1, 1), "txtDatDo", New Date(2025, 3, 31)},
                              {"txtOrgEd", "37", "txtDatOd", New Date(2025, 1, 1), "txtDatDo", New Date(2025, 12, 31)})
        ' Counted refrigerators: none in the first quarter; in 2025 100001, found once (15.04.2025).
        Assert.DoesNotContain(Redovi(0), Function(r) r.StartsWith("100001|"))
        Assert.Contains("100001|Frizider 300 l|000001|Kupuvac|||1", Redovi(1))
        Assert.Contains("@Datum_Do='2025-12-31 00:00:00.000', @BrojInvP_Od=NULL, @BrojInvP_Do=NULL, @SoStavki='D', @PrikSitePM='N', @Popisani='D', @NePopisani='N'", Sql.Log())
    End Sub
    <Fact>
    Public Sub PopisnaListaPrevzemaMagacinskiStavkiNaDokument()
        ' Unit 93 keeping lots (OrgEd LotoviIma D): a-lpopis, "Prevzemi", asked for receipt 93/20/1,
        ' whose warehouse items hold 15 and 25 bread 930001 in two lots: the sheet gets 40 bread.
        Dim Redovi As String() = Nothing
        Dim Izvrsi = Sub(Tekst As String)
                         Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
                               k As New SqlClient.SqlCommand(Tekst, v)
                             v.Open()
                             k.ExecuteNonQuery()
                         End Using
                     End Sub
        Izvrsi("UPDATE OrgEd SET LotoviIma = 'D' WHERE Sifra_OE = 93")
        Izvrsi("INSERT INTO MagStavr (DokrID, Rbr, Sifra_Oe, VlIzl, Sifra_Art, Kolic, Paketi, LotBr) SELECT DokrID, 1, 93, 'V', '930001', 15, 0, 'L-9311' FROM Dokr WHERE Sifra_oe = 93 AND Sifra_dok = 20 AND Broj_dok = 1")
        Izvrsi("INSERT INTO MagStavr (DokrID, Rbr, Sifra_Oe, VlIzl, Sifra_Art, Kolic, Paketi, LotBr) SELECT DokrID, 2, 93, 'V', '930001', 25, 0, 'L-9312' FROM Dokr WHERE Sifra_oe = 93 AND Sifra_dok = 20 AND Broj_dok = 1")
        Try
            Assert.True(Sql.Zapocni("", "", Sub(f) SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
                Sub(g)
                    Using Odgovor As New Timer With {.Interval = 100}
                        Dim Odgovoreni As New HashSet(Of Form)
                        AddHandler Odgovor.Tick,
                            Sub()
                                For Each d As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x.Modal AndAlso x IsNot g AndAlso Not Odgovoreni.Contains(x)).ToList()
                                    Odgovoreni.Add(d)
                                    If TypeOf d Is WTrgP.Izbor Then
                                        ' Unit, type and number of the document, in the dialog's order.
                                        Dim Polinja = Kontroli(d).OfType(Of TextBox)().Where(Function(c) c.Visible AndAlso Not c.ReadOnly).OrderBy(Function(c) c.Top).ThenBy(Function(c) c.Left).ToList()
                                        For i As Integer = 0 To 2
                                            Polinja(i).Text = {"93", "20", "1"}(i)
                                        Next
                                        CType(SqlStandIn.Kontrola(d, "KopceDA"), Button).PerformClick()
                                    Else
                                        Poraki.Add(d.GetType().Name & ": " & SqlStandIn.TekstNaPoraka(d) & vbLf & String.Join(vbLf, Kontroli(d).Select(Function(c) c.Text)))
                                        d.DialogResult = DialogResult.No
                                    End If
                                Next
                            End Sub
                        Odgovor.Start()
                        Dim e As WTrgP.MaskLPopis = Otvori(Of WTrgP.MaskLPopis)(g, "a-lpopis")
                        Vnesi(e, "txtSifOE", "93")
                        Kopce(e, "cmdPrevzMagDok")
                        Dim Lista As Object = SqlStandIn.Kontrola(e, "lstLPopis")
                        Redovi = Enumerable.Range(1, CInt(Lista.BrojNaRedici)).Select(Function(r) CStr(Lista.Pole("art", r)) & "|" & CStr(Lista.Pole("kol", r))).Where(Function(r) r <> "|").ToArray()
                        e.Close()
                        Application.DoEvents()
                    End Using
                End Sub))
        Finally
            Izvrsi("DELETE FROM MagStavr WHERE Sifra_Oe = 93 AND LotBr IN ('L-9311', 'L-9312')")
            Izvrsi("UPDATE OrgEd SET LotoviIma = NULL WHERE Sifra_OE = 93")
        End Try
        Assert.Empty(Poraki)
        Assert.Equal({"930001|40"}, Redovi.Select(Function(r) r.Replace(".0000", "")).ToArray())
        Assert.Contains("EXEC sp_DajZbStavOdMagStavr @DokrID=", Sql.Log())
    End Sub

    <Fact>
    Public Sub PopisnaListaPrevzemaStavkiPoBojaIVelicina()
        ' With Konfig daliboivel D (a-konfigizm), a-lpopis "Prevzemi" for receipt 44/20/4401, whose
        ' warehouse items hold shirt 440001 in lots "440001 44:441" (10 and 5) and "440001 44:442"
        ' (7): the sheet gets one row per colour and size, 15 of size 441 and 7 of size 442.
        Dim Redovi As String() = Nothing
        Dim Konfig = Sub(Vrednost As String)
                         Sql.VoEkran(Of WTrgP.ObrKonfigIzm)(Poraki, SqlStandIn.Meni("a-konfigizm"),
                             Sub(k)
                                 Vnesi(k, "txtPole", "daliboivel") : Vnesi(k, "txtGolemina", "1") : Vnesi(k, "txtVrednost", Vrednost) : Vnesi(k, "txtAkcija", "D")
                                 Kopce(k, "cmdObrabotka")
                             End Sub)
                     End Sub
        Konfig("D")
        Try
            Assert.True(Sql.Zapocni("", "", Sub(f) SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
                Sub(g)
                    Using Odgovor As New Timer With {.Interval = 100}
                        Dim Odgovoreni As New HashSet(Of Form)
                        AddHandler Odgovor.Tick,
                            Sub()
                                For Each d As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x.Modal AndAlso x IsNot g AndAlso Not Odgovoreni.Contains(x)).ToList()
                                    Odgovoreni.Add(d)
                                    If TypeOf d Is WTrgP.Izbor Then
                                        ' Unit, type and number of the document, in the dialog's order.
                                        Dim Polinja = Kontroli(d).OfType(Of TextBox)().Where(Function(c) c.Visible AndAlso Not c.ReadOnly).OrderBy(Function(c) c.Top).ThenBy(Function(c) c.Left).ToList()
                                        For i As Integer = 0 To 2
                                            Polinja(i).Text = {"44", "20", "4401"}(i)
                                        Next
                                        CType(SqlStandIn.Kontrola(d, "KopceDA"), Button).PerformClick()
                                    Else
                                        Poraki.Add(d.GetType().Name & ": " & SqlStandIn.TekstNaPoraka(d) & vbLf & String.Join(vbLf, Kontroli(d).Select(Function(c) c.Text)))
                                        d.DialogResult = DialogResult.No
                                    End If
                                Next
                            End Sub
                        Odgovor.Start()
                        Dim e As WTrgP.MaskLPopis = Otvori(Of WTrgP.MaskLPopis)(g, "a-lpopis")
                        Vnesi(e, "txtSifOE", "44")
                        Kopce(e, "cmdPrevzMagDok")
                        Dim Lista As Object = SqlStandIn.Kontrola(e, "lstLPopis")
                        Redovi = Enumerable.Range(1, CInt(Lista.BrojNaRedici)).Select(Function(r) CStr(Lista.Pole("art", r)) & "|" & CStr(Lista.Pole("boja", r)) & "|" & CStr(Lista.Pole("vel", r)) & "|" & CStr(Lista.Pole("kol", r))).Where(Function(r) r <> "|||").ToArray()
                        e.Close()
                        Application.DoEvents()
                    End Using
                End Sub))
        Finally
            Konfig("N")
        End Try
        Assert.Empty(Poraki)
        Assert.Equal({"440001|44|441|15", "440001|44|442|7"}, Redovi.Select(Function(r) r.Replace(".0000", "")).ToArray())
        Assert.Contains("EXEC sp_DajZbStavOdMagStavrPelveLin @DokrID=", Sql.Log())
    End Sub

End Class
