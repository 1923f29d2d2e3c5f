Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The finance jobs from their menu codes against the SQL Server stand-in (stubs/SqlServer, seed
''' 30-finansii.sql: invoice F-100 of buyer 000001 with its payment, from journal 10/1, the
''' supplier's invoice D-7 of 000002, and the foreign buyer 000003's EUR invoice and paid invoice
''' F-190 of November): fields typed and left as a user does, the screen's own
''' buttons pressed, the result read from the stand-in's log, the reopened record or the report
''' window, and one harmless mistake per job answered by the program's own message.
''' </summary>
<Collection("WTrgP")>
Public Class FinansiiTests
    Implements IClassFixture(Of UrediTests.Stampac)
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Stampac As UrediTests.Stampac
    Private ReadOnly Poraki As New List(Of String)

    ''' <summary>Printer is UrediTests' CUPS queue Labeli, which keeps each printed job in its spool.</summary>
    Public Sub New(ByVal Fixture As SqlStandIn, ByVal Printer As UrediTests.Stampac)
        ' The X pointer off the main menu, whose entries' hover handlers swap the focus endlessly.
        Fixture.VoUi(Sub() Cursor.Position = Drawing.Point.Empty)
        Sql = Fixture
        Stampac = Printer
    End Sub

    ''' <summary>
    ''' Starts the program and runs Akcija in its main window. Each dialog the program opens
    ''' meanwhile is written down in Poraki (its texts) and answered Yes when its text holds one of
    ''' Da, otherwise No (which closes a message).
    ''' </summary>
    ''' <summary>When set, fills in each dialog before it is answered (a question's field).</summary>
    Private Popolni As Action(Of Form)

    Private Sub VoProgram(ByVal Akcija As Action(Of WTrgP.mdiPrv), ParamArray Da() As String)
        Assert.True(Sql.Zapocni("", "", Sub(f) If TypeOf f Is WTrgP.KorNajavi Then SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
            Sub(g)
                Dim Odgovoreni As New HashSet(Of Form)
                Using Odgovor As New Timer With {.Interval = 100}
                    AddHandler Odgovor.Tick,
                        Sub()
                            For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x.Modal AndAlso Not TypeOf x Is WTrgP.mdiPrv AndAlso Not Odgovoreni.Contains(x)).ToList()
                                Odgovoreni.Add(f)
                                If Popolni IsNot Nothing Then Popolni(f)
                                Dim Tekst As String = SqlStandIn.TekstNaPoraka(f) & vbLf & String.Join(vbLf, Kontroli(f).Select(Function(c) c.Text))
                                Poraki.Add(Tekst)
                                f.DialogResult = If(Da.Any(Function(d) Tekst.Contains(d)), DialogResult.Yes, DialogResult.No)
                            Next
                        End Sub
                    Odgovor.Start()
                    Akcija(g)
                    ' The screens close while their questions are still answered (Yes: leave the entry).
                    Da = Da.Concat({"Ponisti vns"}).ToArray()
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

    ''' <summary>Types Vrednost (Nothing: leaves the text) into the field and leaves it with Tab.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Pole As String, ByVal Vrednost As String)
        Dim c As Control = SqlStandIn.Kontrola(Ekran, Pole)
        c.Focus()
        If Vrednost IsNot Nothing Then c.Text = Vrednost
        Ekran.SelectNextControl(c, True, True, True, True)
        Application.DoEvents()
    End Sub

    ''' <summary>In a grid the current cell's editor takes each value (Nothing: as it is) and Enter moves on.</summary>
    Private Shared Sub Kelii(ByVal Ekran As Form, ParamArray Vrednosti() As String)
        For Each v As String In Vrednosti
            Dim c As Control = Ekran.ActiveControl
            If v IsNot Nothing Then c.Text = v
            GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, New Object() {New KeyEventArgs(Keys.Enter)})
            Application.DoEvents()
        Next
    End Sub

    Private Shared Sub Kopce(ByVal Ekran As Form, ByVal Ime As String)
        CType(SqlStandIn.Kontrola(Ekran, Ime), Button).PerformClick()
        Application.DoEvents()
    End Sub

    Private Shared Function Grid(ByVal Ekran As Form, ByVal Ime As String) As WTrgP.NasLstEd
        Return CType(SqlStandIn.Kontrola(Ekran, Ime), WTrgP.NasLstEd)
    End Function

    ''' <summary>The rows the newest report window shows in its viewer, cells joined by "|"; the window is closed.</summary>
    Private Shared Function Izvestaj() As List(Of String)
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Tabela As DataGridView = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single().Controls.OfType(Of DataGridView)().Single()
        Dim Redovi As List(Of String) = Tabela.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).
            Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell)().Select(Function(c) Convert.ToString(c.Value)))).ToList()
        Izv.Close()
        Return Redovi
    End Function

    <Fact>
    Public Sub FinDokSeZacuvuvaOtvaraMenuvaIBrise()
        Dim Otvoreni As New List(Of String)
        Dim ExtBrDok As String = "", Iznos As String = ""
        VoProgram(Sub(g)
                      Dim e As WTrgP.MaskFinDok = Otvori(Of WTrgP.MaskFinDok)(g, "a-findok")
                      ' A buyer's invoice 1-801/50 of 2360 with 360 VAT, saved.
                      For Each p As String() In {({"txtSifOE", "1"}), ({"txtSifDok", "801"}), ({"txtBrDok", "50"}), ({"txtSifKom", "1"}), ({"txtExtBrDok", "F-200"}),
                                                  ({"txtRok", "30"}), ({"txtIznos", "2360"}), ({"txtDDV1", "360"}), ({"txtOpis", "Faktura 200"})}
                          Vnesi(e, p(0), p(1))
                      Next
                      Kopce(e, "cmdPotv")
                      ' Reopened, its description changed and saved.
                      Vnesi(e, "txtSifOE", "1") : Vnesi(e, "txtSifDok", "801") : Vnesi(e, "txtBrDok", "50")
                      ExtBrDok = SqlStandIn.Kontrola(e, "txtExtBrDok").Text : Iznos = SqlStandIn.Kontrola(e, "txtIznos").Text
                      Vnesi(e, "txtOpis", "Faktura 200 za uslugi")
                      Kopce(e, "cmdPotv")
                      ' A payment of the buyer lists its open invoices.
                      Vnesi(e, "txtSifOE", "1") : Vnesi(e, "txtSifDok", "803") : Vnesi(e, "txtBrDok", "50") : Vnesi(e, "txtSifKom", "1")
                      Dim l As WTrgP.NasLstEd = Grid(e, "lstStavki")
                      For r As Integer = 1 To l.BrojNaRedici
                          Otvoreni.Add(l.Pole("brdok", r) & "|" & l.Pole("nezatv", r))
                      Next
                      ' The mistake: the payment saved without its buyer.
                      Vnesi(e, "txtSifKom", "") : Vnesi(e, "txtIznos", "100")
                      Kopce(e, "cmdPotv")
                      Kopce(e, "cmdPonisti")
                      ' The invoice is deleted.
                      Vnesi(e, "txtSifOE", "1") : Vnesi(e, "txtSifDok", "801") : Vnesi(e, "txtBrDok", "50")
                      Kopce(e, "cmdBrisi")
                  End Sub, "Prodolzi", "Dali moze")

        Assert.Equal("F-200", ExtBrDok)
        Assert.Equal("2360.00", Iznos)
        Assert.Contains(Otvoreni, Function(s) s.StartsWith("F-200   (1-801/50)|2360"))
        Assert.Contains(Otvoreni, Function(s) s.StartsWith("F-100   (1-801/1)|680"))
        Assert.Contains(Poraki, Function(p) p.Contains("1-803/50: "))
        Dim Log As String = Sql.Log()
        Assert.Contains("EXEC SP_ZacuvajANFINDOK @Sifra_oe=1, @Sifra_dok=801, @Broj_Dok=50 OUTPUT, @BrojDok='F-200', @Sifra_nal=10", Log)
        Assert.Contains("@Dolzi=2360, @Pobaruva=0", Log)
        Assert.Contains("@Opis='Faktura 200 za uslugi'", Log)
        Assert.Contains("EXEC sp_BrisiANFINDOK @Sifra_OE=1, @Sifra_Dok=801, @Broj_Dok='50'", Log)
        Assert.DoesNotContain("SP_ZacuvajANFINDOK @Sifra_oe=1, @Sifra_dok=803", Log)
    End Sub

    <Fact>
    Public Sub GKNalSoKomintentSeZacuvuvaIOtvora()
        Dim Redovi As New List(Of String)
        VoProgram(Sub(g)
                      Dim e As WTrgP.MaskGKNal = Otvori(Of WTrgP.MaskGKNal)(g, "a-gknal")
                      ' Journal type 10 proposes its next journal, 2.
                      Vnesi(e, "txtSifNal", "10") : Vnesi(e, "txtBrNal", Nothing)
                      Grid(e, "lstStavki").OdiNaRedicaKolona(1, "kto")
                      ' The buyer's invoice on 1200 (date, unit, buyer, term, number, debit, credit,
                      ' description), then the income on 7600 (date, debit, credit, description).
                      Kelii(e, "1200", Nothing, "1", "1", Nothing, "F-300", "2360", Nothing, "Faktura 300")
                      Kelii(e, "7600", Nothing, Nothing, "2360", "Prihod od uslugi")
                      ' The mistake: a posting on the buyers' account without its buyer.
                      Kelii(e, "1200", Nothing, "1", "", Nothing, Nothing, "100", Nothing, "Bez kupuvac")
                      Kopce(e, "cmdPonisti")
                      ' Journal 10/2 reopened.
                      Vnesi(e, "txtSifNal", "10") : Vnesi(e, "txtBrNal", "2")
                      Dim l As WTrgP.NasLstEd = Grid(e, "lstStavki")
                      For r As Integer = 1 To l.BrojNaRedici
                          Redovi.Add(String.Join("|", {"kto", "sifoe", "sifkup", "brdok", "dolzi", "pobar", "opis"}.Select(Function(k) l.Pole(k, r))))
                      Next
                  End Sub, "Dali moze")

        Assert.Contains(Poraki, Function(p) p.Contains("Vn komint"))
        Assert.Equal("1200|1|000001|F-300|2360.00|0.00|Faktura 300", Redovi(0))
        Assert.Equal("7600||||0.00|2360.00|Prihod od uslugi", Redovi(1))
        Dim Log As String = Sql.Log()
        ' The posting with a buyer is a summary posting with no amounts of its own; the amount, its
        ' number and description go to the buyer's document of type 801 in the row's unit.
        Assert.Contains("@Sifra_OE='1', @FDrugo1=NULL, @FDrugo2=NULL, @FDrugo3=NULL, @Kto_Anal='1200', @Dolzi=0, @Pobaruva=0", Log)
        Assert.Contains("@Sifra_dok=801, @Broj_Dok=2 OUTPUT, @BrojDok='F-300', @Sifra_nal=10, @Broj_nal=2", Log)
        Assert.Contains("@Opis='Faktura 300', @Broj_Kalk=NULL, @Sifra_DokDK=NULL, @Odnadvor='F'", Log)
        Assert.Contains("@Kto_Anal='7600', @Dolzi=0, @Pobaruva=2360", Log)
        Assert.Contains("@Opis='Prihod od uslugi'", Log)
    End Sub

    <Fact>
    Public Sub PreglNaloziOtvoraNalogVoGKNal()
        Dim Nalozi As New List(Of String)
        Dim Stavki As New List(Of String)
        VoProgram(Sub(g)
                      Dim p As WTrgP.PodgPreglNalozi = Otvori(Of WTrgP.PodgPreglNalozi)(g, "a-pregl_nalozi")
                      Kopce(p, "cmdPrikazi")
                      Dim Izv As WTrgP.IzvPreglNal = Application.OpenForms.OfType(Of WTrgP.IzvPreglNal)().Last()
                      Dim Tabela As DataTable = CType(GetType(WTrgP.IzvPreglOpst).GetProperty("gTabelata", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Izv, Nothing), DataTable)
                      For Each r As DataRow In Tabela.Rows
                          Nalozi.Add(String.Join("|", {"Sifra_Nal", "Broj_Nal", "ImeNal", "BrStavki", "Dolzi", "Pobaruva"}.Select(Function(k) Convert.ToString(r(k)))))
                      Next
                      ' A double-click on the journal 10/1 (its row), answered "x-azur", opens it in
                      ' the journal screen, whose bTimer types its type and number.
                      Dim Izberi As MethodInfo = GetType(WTrgP.IzvPreglOpst).GetMethod("TojNestoIzbra", BindingFlags.Instance Or BindingFlags.NonPublic)
                      Izberi.Invoke(Izv, New Object() {Nalozi.FindIndex(Function(n) n.StartsWith("10|1|")), "Broj_Nal"})
                      Dim e As WTrgP.MaskGKNal = g.MdiChildren.OfType(Of WTrgP.MaskGKNal)().Single()
                      Dim l As WTrgP.NasLstEd = Grid(e, "lstStavki")
                      Dim Kraj As Date = Date.Now.AddSeconds(10)
                      Do While l.Pole("kto", 1) = "" AndAlso Date.Now < Kraj
                          Application.DoEvents()
                          Threading.Thread.Sleep(50)
                      Loop
                      For r As Integer = 1 To l.BrojNaRedici
                          Stavki.Add(l.Pole("kto", r) & "|" & l.Pole("dolzi", r) & "|" & l.Pole("pobar", r))
                      Next
                      Izv.Close()
                  End Sub, "Izberi")

        Assert.Contains("10|1|Nalog za knizenje|2|1180|1180", Nalozi)
        Assert.Contains("1200|1180.00|0.00", Stavki)
        Assert.Contains("7600|0.00|1180.00", Stavki)
        Assert.Contains("EXEC sp_PodigniSiteGStavOdGkNal @Sifra_Nal=10, @Broj_Nal='1'", Sql.Log())
    End Sub

    <Fact>
    Public Sub KarticaNaKupuvacIDobavuvac()
        Dim Kup As List(Of String) = Nothing, Dob As List(Of String) = Nothing
        VoProgram(Sub(g)
                      Dim p As WTrgP.PodgKartIOS = Otvori(Of WTrgP.PodgKartIOS)(g, "a-kartkup")
                      ' The mistake: the card asked for without a buyer.
                      Kopce(p, "cmdPrikazi")
                      ' Documents from 1.1.2026 (the screen's default is 1 January of this year).
                      CType(SqlStandIn.Kontrola(p, "txtOd"), DateTimePicker).Value = New Date(2026, 1, 1)
                      Vnesi(p, "txtKomint", "1") : Kopce(p, "cmdPrikazi") : Kup = Izvestaj()
                      Dim d As WTrgP.PodgKartIOS = Otvori(Of WTrgP.PodgKartIOS)(g, "a-kartdob")
                      CType(SqlStandIn.Kontrola(d, "txtOd"), DateTimePicker).Value = New Date(2026, 1, 1)
                      Vnesi(d, "txtKomint", "2") : Kopce(d, "cmdPrikazi") : Dob = Izvestaj()
                  End Sub)

        Assert.Contains(Poraki, Function(p) p.Contains("Vn komint"))
        Assert.Contains(Kup, Function(r) r.StartsWith("1|801|Faktura kon kupuvac|1|F-100|") AndAlso r.EndsWith("|Faktura za uslugi|1180|0|500|0|680"))
        Assert.Contains(Kup, Function(r) r.StartsWith("1|803|Uplata od kupuvac|1||") AndAlso r.EndsWith("|Uplata po F-100|0|500|0|500|0"))
        Assert.Contains(Dob, Function(r) r.StartsWith("1|802|Faktura od dobavuvac|1|D-7|") AndAlso r.Contains("|Faktura od dobavuvac|0|590|"))
    End Sub

    <Fact>
    Public Sub SpecifikacijaNaKupuvaciIDobavuvaci()
        Dim Kup As List(Of String) = Nothing, Dob As List(Of String) = Nothing
        VoProgram(Sub(g)
                      Dim p As WTrgP.PodgSpecKom = Otvori(Of WTrgP.PodgSpecKom)(g, "a-specifkup")
                      ' The mistake: both the document and the posting dates bound; the program says
                      ' so and shows the specification within both.
                      CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = False
                      CType(SqlStandIn.Kontrola(p, "chSite1"), CheckBox).Checked = False
                      Kopce(p, "cmdPrikazi") : Kup = Izvestaj()
                      Dim d As WTrgP.PodgSpecKom = Otvori(Of WTrgP.PodgSpecKom)(g, "a-specifdob")
                      Kopce(d, "cmdPrikazi") : Dob = Izvestaj()
                  End Sub)

        Assert.Contains(Poraki, Function(p) p.Contains("Ne dat nal dat dok") OrElse p.Contains("NeDatNalDatDok"))
        Assert.Contains(Kup, Function(r) r.StartsWith("000001|Kupuvac|"))
        Assert.Contains(Dob, Function(r) r.StartsWith("000002|Dobavuvac|"))
        Assert.Contains("EXEC sp_Specif_Komint @Sifra_Za='2'", Sql.Log())
    End Sub

    <Fact>
    Public Sub AnalitikaNaFinDokumenti()
        Dim Redovi As List(Of String) = Nothing
        VoProgram(Sub(g)
                      Dim p As WTrgP.PodgAnalFinDok = Otvori(Of WTrgP.PodgAnalFinDok)(g, "a-analfindok")
                      ' Documents from 1.1.2026 (the screen's default is 1 January of this year).
                      CType(SqlStandIn.Kontrola(p, "txtOd"), DateTimePicker).Value = New Date(2026, 1, 1)
                      Kopce(p, "cmdPrikazi") : Redovi = Izvestaj()
                  End Sub)

        Assert.Contains(Redovi, Function(r) r.StartsWith("1|Centrala|801|Faktura kon kupuvac|1|F-100|") AndAlso r.Contains("|000001|Kupuvac|1200|Faktura za uslugi|"))
        Assert.Contains(Redovi, Function(r) r.StartsWith("1|Centrala|802|Faktura od dobavuvac|1|D-7|") AndAlso r.Contains("|000002|Dobavuvac|2200|Faktura od dobavuvac|"))
    End Sub

    <Fact>
    Public Sub OtvoreniStavkiNaKupuvaci()
        Dim Redovi As List(Of String) = Nothing
        VoProgram(Sub(g)
                      Dim p As WTrgP.PodgSpecOtvSta = Otvori(Of WTrgP.PodgSpecOtvSta)(g, "a-kup")
                      ' The mistake: a top-N list longer than the program takes.
                      Vnesi(p, "txtTopN", "40000") : Kopce(p, "cmdPrikazi")
                      Vnesi(p, "txtTopN", "") : Kopce(p, "cmdPrikazi") : Redovi = Izvestaj()
                  End Sub)

        Assert.Contains(Poraki, Function(p) p.Contains("Vn1do30000"))
        Assert.Contains(Redovi, Function(r) r.StartsWith("000001|Kupuvac|1|801|Faktura kon kupuvac|1|F-100|") AndAlso r.Contains("|1200|1180|0|500|680|"))
    End Sub

    <Fact>
    Public Sub BlagajnaZapisVoBlagajnickiIzvestaj()
        Dim Redovi As List(Of String) = Nothing
        VoProgram(Sub(g)
                      Dim k As WTrgP.MaskKasStav = Otvori(Of WTrgP.MaskKasStav)(g, "a-kasa")
                      ' A receipt of the cash book 30 in its statement 1.
                      Vnesi(k, "txtSifNal", "30") : Vnesi(k, "txtPI", "P") : Vnesi(k, "txtBrDok", Nothing) : Vnesi(k, "txtBrNal", "1")
                      ' The mistake: a buyer's receipt without its amount.
                      Vnesi(k, "txtKto", "1200") : Vnesi(k, "txtSifKom", "1") : Kopce(k, "cmdPotv")
                      ' A cash sale of 300 on the income account.
                      Vnesi(k, "txtSifKom", "") : Vnesi(k, "txtKto", "7600") : Vnesi(k, "txtIznos", "300") : Vnesi(k, "txtOpis", "Gotovinska prodazba")
                      Kopce(k, "cmdPotv")
                      Dim b As WTrgP.PodgBlagajna = Otvori(Of WTrgP.PodgBlagajna)(g, "a-blag_izv")
                      Vnesi(b, "txtTipNal", "30") : Vnesi(b, "txtBrNal", "1") : Kopce(b, "cmdPrikazi") : Redovi = Izvestaj()
                  End Sub)

        Assert.Contains(Poraki, Function(p) p.Contains("Izbrisi go komintentot - iznosot e 0"))
        Assert.Contains("EXEC sp_ZacuvajKasStav @Sifra_Nal=30, @P_I='P', @Broj_Dok=1, @broj_Nal=1", Sql.Log())
        Assert.Contains(Redovi, Function(r) r.StartsWith("1|P|1|") AndAlso r.Contains("|7600||||Gotovinska prodazba||300"))
    End Sub

    <Fact>
    Public Sub IsplatnicaZbirenKasovPregledIAnaliza()
        Dim Isplatnica As List(Of String) = Nothing, Zbiren As List(Of String) = Nothing, Analiza As List(Of String) = Nothing
        VoProgram(Sub(g)
                      Dim k As WTrgP.MaskKasStav = Otvori(Of WTrgP.MaskKasStav)(g, "a-kasa")
                      ' A payout of the cash book 30 in its statement 1: goods bought for 250 in cash.
                      Vnesi(k, "txtSifNal", "30") : Vnesi(k, "txtPI", "I") : Vnesi(k, "txtBrDok", Nothing) : Vnesi(k, "txtBrNal", "1")
                      Dim Broj As String = SqlStandIn.Kontrola(k, "txtBrDok").Text
                      Vnesi(k, "txtKto", "6600") : Vnesi(k, "txtIznos", "250") : Vnesi(k, "txtOpis", "Kupena stoka") : Kopce(k, "cmdPotv")
                      ' Its payout slip (a-kasa_primi): first without the number (the program asks for it).
                      Dim p As WTrgP.PodgBlagajna = Otvori(Of WTrgP.PodgBlagajna)(g, "a-kasa_primi")
                      Vnesi(p, "txtTipNal", "30") : Vnesi(p, "txtkasa", "I") : Kopce(p, "cmdPrikazi")
                      Vnesi(p, "txtBrNal", Broj) : Vnesi(p, "txtBrNalDo", Broj) : Kopce(p, "cmdPrikazi") : Isplatnica = Izvestaj()
                      ' The summary of the cash statement 30/1 (a-zb_kaspregl) on the goods account.
                      Dim z As WTrgP.PodgBlagajna = Otvori(Of WTrgP.PodgBlagajna)(g, "a-zb_kaspregl")
                      Vnesi(z, "txtTipNal", "30") : Vnesi(z, "txtBrNal", "1") : Vnesi(z, "txtKto", "6600") : Kopce(z, "cmdPrikazi") : Zbiren = Izvestaj()
                      ' The analytics of the cash book (a-anal_kasovi) on that account, grouped by account.
                      Dim a As WTrgP.PodgAnalKasovi = Otvori(Of WTrgP.PodgAnalKasovi)(g, "a-anal_kasovi")
                      Vnesi(a, "txtTipNal", "30") : Vnesi(a, "txtKto", "6600")
                      ' Statements from 1.1.2026 (the screen's default is 1 January of this year; 30/1 is of 1.12.2026).
                      CType(SqlStandIn.Kontrola(a, "txtDatNalOd"), DateTimePicker).Value = New Date(2026, 1, 1)
                      CType(SqlStandIn.Kontrola(a, "optPoKonto"), RadioButton).Checked = True
                      CType(SqlStandIn.Kontrola(a, "chGrup"), CheckBox).Checked = True
                      Kopce(a, "cmdPrikazi") : Analiza = Izvestaj()
                  End Sub)
        Assert.Contains(Poraki, Function(p) p.Contains("Nema vneseno broj na dokument"))
        Assert.Contains(Isplatnica, Function(r) r.Contains("|I|") AndAlso r.Contains("|6600|") AndAlso r.Contains("Kupena stoka") AndAlso r.EndsWith("|250"))
        Assert.Equal({"6600|Stoki vo magacin|0|250|1|1"}, Zbiren.ToArray())
        Assert.Equal({"6600||||||6600|||||0|250"}, Analiza.ToArray())
    End Sub

    <Fact>
    Public Sub DeviznaBlagajnaZapis()
        Dim Kurs As String = "", Denari As String = ""
        VoProgram(Sub(g)
                      Dim k As WTrgP.MaskKasStav = Otvori(Of WTrgP.MaskKasStav)(g, "a-devkasa")
                      ' A payout from the cash book 30 in its statement 1 for a price difference; the mistake: saved
                      ' without the currency. Then 10 EUR at the listed rate.
                      Vnesi(k, "txtSifNal", "30") : Vnesi(k, "txtPI", "I") : Vnesi(k, "txtBrDok", Nothing) : Vnesi(k, "txtBrNal", "1")
                      Vnesi(k, "txtKto", "6690") : Vnesi(k, "txtOpis", "Razlika vo EUR")
                      Kopce(k, "cmdPotv")
                      Vnesi(k, "txtSifVal", "978") : Vnesi(k, "txtIznos", "10")
                      Kurs = SqlStandIn.Kontrola(k, "txtKurs").Text : Denari = SqlStandIn.Kontrola(k, "txtIznDenZaDevDok").Text
                      Kopce(k, "cmdPotv")
                  End Sub)
        Assert.Contains(Poraki, Function(p) p.Contains("Vn valuta"))
        ' The rate of the day against the base currency, and the denars at it.
        Assert.Equal({"61.5", "615"}, {Kurs, Denari})
        Assert.Contains("@Kto_Anal='6690', @Sifra_Kup=NULL, @Dolzi=0, @Pobaruva=615, @Dev_Dolzi=0, @Dev_Pobar=10, @Kurs=61.5, @KojaVal='978'", Sql.Log())
    End Sub

    <Fact>
    Public Sub IzvodIsplataNaDobavuvac()
        Dim Redovi As List(Of String) = Nothing
        Dim Otvoreni As New List(Of String)
        VoProgram(Sub(g)
                      Dim b As WTrgP.PodgBlagajna = Otvori(Of WTrgP.PodgBlagajna)(g, "a-blag_izv")
                      ' The mistake: the statement asked for without its type.
                      Kopce(b, "cmdPrikazi")
                      Dim k As WTrgP.MaskKasStav = Otvori(Of WTrgP.MaskKasStav)(g, "a-kasa")
                      ' A payout to the supplier from the bank account (type 20), in statement 1.
                      Vnesi(k, "txtSifNal", "20") : Vnesi(k, "txtPI", "I") : Vnesi(k, "txtBrDok", Nothing) : Vnesi(k, "txtBrNal", "1")
                      Vnesi(k, "txtIznos", "590") : Vnesi(k, "txtOpis", "Isplata D-7") : Vnesi(k, "txtKto", "2200") : Vnesi(k, "txtSifKom", "2")
                      Dim l As WTrgP.NasLstEd = Grid(k, "lstStavki")
                      For r As Integer = 1 To l.BrojNaRedici
                          Otvoreni.Add(l.Pole("brdok", r) & "|" & l.Pole("nezatv", r))
                      Next
                      Kopce(k, "cmdPotv")
                      Vnesi(b, "txtTipNal", "20") : Vnesi(b, "txtBrNal", "1") : Kopce(b, "cmdPrikazi") : Redovi = Izvestaj()
                  End Sub)

        Assert.Contains(Poraki, Function(p) p.Contains("Nema vnesena priznanicata"))
        Assert.Contains(Otvoreni, Function(s) s.StartsWith("D-7   (1-802/1)|590"))
        Dim Log As String = Sql.Log()
        Assert.Contains("EXEC sp_ZacuvajKasStav @Sifra_Nal=20, @P_I='I', @Broj_Dok=1, @broj_Nal=1", Log)
        Assert.Contains("EXEC SP_ZacuvajANFINDOK @Sifra_oe=1, @Sifra_dok=814", Log)
        Assert.Contains(Redovi, Function(r) r.StartsWith("1|I|1|") AndAlso r.Contains("|2200|000002|Dobavuvac||Isplata D-7||0") AndAlso r.Contains("|590"))
    End Sub

    <Fact>
    Public Sub PreglNaFinRazlPokazuvaStavki()
        Dim Redovi As List(Of String) = Nothing
        VoProgram(Sub(g)
                      Dim p As WTrgP.PodgPrMatNal = Otvori(Of WTrgP.PodgPrMatNal)(g, "a-pregl_finrazl")
                      ' The mistake: the review asked for without the document's number.
                      Vnesi(p, "txtOrgEd", "1") : Kopce(p, "cmdPrikazi")
                      ' The stored difference 1/3.
                      Vnesi(p, "txtBrNal", "3") : Kopce(p, "cmdPrikazi") : Redovi = Izvestaj()
                  End Sub)

        Assert.Contains(Poraki, Function(p) p.Contains("VnOrgEdBrDok") OrElse p.Contains("Vn org ed br dok"))
        Assert.Contains("EXEC sp_PodigniRazlFinDat @Sifra_OE=1, @Broj_RazlFin=3", Sql.Log())
        ' Juice written down by 40 on exit.
        Assert.Equal({"002001|Sok portokal 1l|l|0|40||0.0000"}, Redovi)
    End Sub

    <Fact>
    Public Sub PreglNaRazlProdPokazuvaStavki()
        Dim Redovi As List(Of String) = Nothing
        VoProgram(Sub(g)
                      Dim p As WTrgP.PodgPrMatNal = Otvori(Of WTrgP.PodgPrMatNal)(g, "a-pregl_razlprod")
                      ' The stored retail price difference 1/1 (seed/40-analizi.sql).
                      Vnesi(p, "txtOrgEd", "1") : Vnesi(p, "txtBrNal", "1") : Kopce(p, "cmdPrikazi") : Redovi = Izvestaj()
                  End Sub)
        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_PodigniRazlProdDat @Sifra_OE=1, @Broj_RazlProd=1", Sql.Log())
        ' The juice's 48 l from 90 to 95: 240 in.
        Assert.Equal("002001|Sok portokal 1l|l|48.0000|90.0000|95.0000|240|0|001|18.00", Redovi.Single())
    End Sub

    <Fact>
    Public Sub PreglNaPocetniNabavniCeni()
        Dim Redovi As List(Of String) = Nothing
        VoProgram(Sub(g)
                      Dim p As WTrgP.PodgPecKonsig = Otvori(Of WTrgP.PodgPecKonsig)(g, "a-pregpoc_nabC")
                      ' The mistake: the review asked for without a unit.
                      Kopce(p, "cmdPrikazi")
                      ' Unit 94's opening purchase prices (seed/92-uslovi.sql).
                      Vnesi(p, "txtOrgEd", "94") : Kopce(p, "cmdPrikazi") : Redovi = Izvestaj()
                  End Sub)
        Assert.Contains(Poraki, Function(p) p.Contains("Nema vnesena organizaciona edinica"))
        Assert.Contains("EXEC sp_PreglPocNabCeni @Sifra_OE=94", Sql.Log())
        Assert.Contains("94|001001|Brasno T-400 1kg|kg|30.0000|12/01/2026 00:00:00", Redovi)
    End Sub

    <Fact>
    Public Sub VirmanSeZacuvuvaOtvoraIPecati()
        ' The slip settings that ship beside the program: Pret.xml (the printer PDF, the tests' own queue)
        ' and Virmani.xml (the layout of the four forms PP10, PP30, PP40, PP50).
        Dim Pred As Integer = Directory.GetFiles(Stampac.Spool, "d*").Length
        Dim Otvoreno As String = "", Lista As New List(Of String)
        VoProgram(Sub(g)
                      Dim v As WTrgP.PodgVirman = Otvori(Of WTrgP.PodgVirman)(g, "a-virman")
                      Dim Tabovi As TabControl = CType(SqlStandIn.Kontrola(v, "MojTabCel"), TabControl)
                      Tabovi.SelectedTab = CType(SqlStandIn.Kontrola(v, "MojTabOsnoven"), TabPage)
                      Application.DoEvents()
                      ' The mistake: the order saved without its ordering party.
                      Vnesi(v, "txtNalog", "")
                      CType(SqlStandIn.Kontrola(v, "chSamoSave"), CheckBox).Checked = True
                      Kopce(v, "cmdPrikazi")
                      ' An order PP30 of 000001 to the supplier 000002 for its invoice D-7, only saved.
                      Vnesi(v, "txtNalog", "1") : Vnesi(v, "txtPrimac", "2") : Vnesi(v, "txtIznos", "590")
                      Vnesi(v, "txtPovPrim", "D-7") : Vnesi(v, "txtCel", "Plakanje po faktura D-7") : Vnesi(v, "txtSifra", "290")
                      CType(SqlStandIn.Kontrola(v, "chSamoSave"), CheckBox).Checked = True
                      Kopce(v, "cmdPrikazi")
                      ' The list's tab lists the stored orders; a double-click on the order reopens it
                      ' in the first tab, where it is printed.
                      Tabovi.SelectedTab = CType(SqlStandIn.Kontrola(v, "MojTabIzv"), TabPage)
                      Application.DoEvents()
                      Kopce(v, "cmdPrikazi")
                      Dim Izv As WTrgP.IzvPreglExcel = Application.OpenForms.OfType(Of WTrgP.IzvPreglExcel)().Last()
                      Dim Tabela As DataTable = CType(GetType(WTrgP.IzvPreglOpst).GetProperty("gTabelata", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Izv, Nothing), DataTable)
                      For Each r As DataRow In Tabela.Rows.Cast(Of DataRow)().Where(Function(x) Convert.ToString(x("VirID")) <> "")
                          Lista.Add(String.Join("|", {"VirID", "Sifra_Virman", "ImeNal", "ImePrim", "Iznos", "Pov_Prim"}.Select(Function(k) Convert.ToString(r(k)))))
                      Next
                      GetType(WTrgP.IzvPreglOpst).GetMethod("TojNestoIzbra", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Izv, New Object() {0, "VirID"})
                      Application.DoEvents()
                      Otvoreno = String.Join("|", {"txtNalog", "txtPrimac", "txtIznos", "txtPovPrim", "txtCel"}.Select(Function(k) SqlStandIn.Kontrola(v, k).Text))
                      Kopce(v, "cmdPrikazi")
                      If Izv.Visible Then Izv.Close()
                      ' The list again, of the PP10 orders only (the list's third entry, Pp10).
                      Tabovi.SelectedTab = CType(SqlStandIn.Kontrola(v, "MojTabIzv"), TabPage)
                      Application.DoEvents()
                      CType(SqlStandIn.Kontrola(v, "lstKoiVirm"), ListBox).SelectedIndex = 2
                      Kopce(v, "cmdPrikazi")
                      For Each f As Form In Application.OpenForms.OfType(Of WTrgP.IzvPreglExcel)().ToList() : f.Close() : Next
                  End Sub)

        Assert.Contains(Poraki, Function(p) p.Contains("VnNalogPrim") OrElse p.Contains("Vn nalog"))
        Dim Log As String = Sql.Log()
        Assert.Contains("EXEC sp_ZacuvajVirmani @Sifra_Virman='PP30', @Sifra_Nal='000001', @Sifra_Ban_Nal='1', @Sifra_Prim='000002', @Sifra_Ban_Prim='1', @Pov_Nal='', @Pov_Prim='D-7', @Banka_Nal='Komercijalna banka', @Banka_Prim='Stopanska banka', @Ska_Nal='300000000001111', @Ska_Prim='210000000002222', @Iznos=590.00", Log)
        Assert.Equal({"1|PP30|Kupuvac|Dobavuvac|590|D-7"}, Lista.Select(Function(r) r.Replace(".00", "")).ToArray())
        Assert.Contains("EXEC sp_IzmeniVirmani @VirID=1", Log)
        Assert.Equal("000001|000002|590.00|D-7|Plakanje po faktura D-7", Otvoreno)
        ' The reopened order went to the printer.
        Assert.Equal(Pred + 1, Directory.GetFiles(Stampac.Spool, "d*").Length)
        Assert.Contains("@KoiVirmani='PP10'", Log)
    End Sub

    <Fact>
    Public Sub KursniRazlikiSePresmetuvaatIKniziraat()
        Dim Pred As List(Of String) = Nothing, Posle As List(Of String) = Nothing
        Dim Poraka As String = "", Rezultat As String = ""
        VoProgram(Sub(g)
                      Dim o As WTrgP.ObrKursniRazl = Otvori(Of WTrgP.ObrKursniRazl)(g, "a-kursnirazl")
                      ' The mistake: the processing started without the currency.
                      Kopce(o, "cmdObrabotka")
                      Poraka = SqlStandIn.Kontrola(o, "TekstPoraki").Text
                      ' Unit 1 in EUR up to today: the differences listed, then posted and listed again.
                      Vnesi(o, "txtSifVal", "978") : Vnesi(o, "txtOrgEd", "1")
                      Kopce(o, "cmdPrik") : Pred = RedoviKurs(o)
                      Kopce(o, "cmdObrabotka")
                      Rezultat = SqlStandIn.Kontrola(o, "TekstPoraki").Text
                      Kopce(o, "cmdPrik") : Posle = RedoviKurs(o)
                  End Sub)

        Assert.Equal("Vnesi Val", Poraka)
        ' The export invoice of 100 EUR posted at 61.3 is worth 6150 at today's 61.5.
        Assert.Contains("000003|Partner GmbH|K|1200|100|6130|6150|20", Pred)
        Assert.Contains("VNESENI SE 1 DOKUMENTI", Rezultat)
        Assert.Contains("@Sifra_Za='1', @Sifra_Kup='000003', @Dolzi=20, @Pobaruva=0", Sql.Log())
        Assert.Contains("EXEC SP_ZacuvajANFINDOK @Sifra_oe=1, @Sifra_dok=809", Sql.Log())
        Assert.Contains("000003|Partner GmbH|K|1200|100|6150|6150|0", Posle)
    End Sub

    ''' <summary>The exchange-difference list's rows with a client, cells joined by "|" (amounts without trailing decimals).</summary>
    Private Shared Function RedoviKurs(ByVal o As Form) As List(Of String)
        Dim l As WTrgP.NasLstEd = Grid(o, "lstStavki")
        Dim Redovi As New List(Of String)
        For r As Integer = 1 To l.BrojNaRedici
            If l.Pole("sifkup", r) <> "" Then Redovi.Add(String.Join("|", {"sifkup", "imekup", "kd", "kto", "sdev", "sden", "sdenkurs", "krsrazl"}.
                Select(Function(k) Text.RegularExpressions.Regex.Replace(l.Pole(k, r), "\.0+$", ""))))
        Next
        Return Redovi
    End Function

    <Fact>
    Public Sub FinOdobrenijaSeGenerirajatIOtvoraat()
        Dim Poraka As String = "", Rezultat As String = "", Otvoreno As String = "", Stavki As New List(Of String)
        Dim Pecateno As List(Of String) = Nothing, Analitika As List(Of String) = Nothing
        ' The screen takes invoices from its (greyed) start date, 1 January of this year unless Konfig
        ' PocDatFakZaOdob gives one: set through a-konfigizm to 1.1.2026, so that F-190 of November
        ' 2026 counts in later years too; the next login reads it.
        Dim Konfig = Sub(Vrednost As String)
                         VoProgram(Sub(g)
                                       Dim e As WTrgP.ObrKonfigIzm = Otvori(Of WTrgP.ObrKonfigIzm)(g, "a-konfigizm")
                                       Vnesi(e, "txtPole", "PocDatFakZaOdob")
                                       ' A field with no value yet asks for its type (char proposed) and size.
                                       If SqlStandIn.Kontrola(e, "cboDataType").Visible Then Vnesi(e, "cboDataType", Nothing) : Vnesi(e, "txtGolemina", "10")
                                       Vnesi(e, "txtVrednost", Vrednost) : Vnesi(e, "txtAkcija", "D")
                                       Kopce(e, "cmdObrabotka")
                                   End Sub)
                     End Sub
        Konfig("2026-01-01")
        Try
            VoProgram(Sub(g)
                          Dim o As WTrgP.ObrOdobrenija = Otvori(Of WTrgP.ObrOdobrenija)(g, "a-vnes_finodb")
                          ' Payments of November 2026 (the screen's default ends today, where later seeds' payments
                          ' come in; the approval takes the end date); not printed.
                          CType(SqlStandIn.Kontrola(o, "txtDatOd"), DateTimePicker).Value = New Date(2026, 11, 1)
                          CType(SqlStandIn.Kontrola(o, "txtDatDo"), DateTimePicker).Value = New Date(2026, 11, 30)
                          Vnesi(o, "txtPecOdob", "N")
                          ' The mistake: the processing started without the account.
                          Vnesi(o, "txtKto", "") : Kopce(o, "cmdObrabotka")
                          Poraka = SqlStandIn.Kontrola(o, "TekstPoraki").Text
                          Vnesi(o, "txtKto", "1200") : Kopce(o, "cmdObrabotka")
                          Rezultat = SqlStandIn.Kontrola(o, "TekstPoraki").Text
                          ' The approval 1-311/1 reopened on the single approval's screen.
                          Dim m As WTrgP.MaskFinOdobr = Otvori(Of WTrgP.MaskFinOdobr)(g, "a-poed-vnes_finodb")
                          Vnesi(m, "txtSifOE", "1") : Vnesi(m, "txtSifDok", "311") : Vnesi(m, "txtBrDok", "1")
                          Otvoreno = String.Join("|", {"txtSifKom", "txtKto", "txtIznos", "txtDDV1"}.Select(Function(k) SqlStandIn.Kontrola(m, k).Text))
                          Dim l As WTrgP.NasLstEd = Grid(m, "lstStavki")
                          For r As Integer = 1 To l.BrojNaRedici
                              If l.Pole("brdok", r) <> "" Then Stavki.Add(l.Pole("brdok", r) & "|" & l.Pole("izndok", r) & "|" & l.Pole("nezatv", r))
                          Next
                          ' Printed on the screen (a-pec_finodb) and in the approvals' analytics of November 2026
                          ' (a-anal_finodb; the screen's default is 1 January of this year to today).
                          Dim p As WTrgP.PodgFinOZ = Otvori(Of WTrgP.PodgFinOZ)(g, "a-pec_finodb")
                          Vnesi(p, "txtOrgEd", "1") : Vnesi(p, "txtSifraDok", "311") : Vnesi(p, "txtBrDok", "1") : Kopce(p, "cmdPrikazi") : Pecateno = Izvestaj()
                          Dim a As WTrgP.PodgFinOZ = Otvori(Of WTrgP.PodgFinOZ)(g, "a-anal_finodb")
                          CType(SqlStandIn.Kontrola(a, "txtOd"), DateTimePicker).Value = New Date(2026, 11, 1)
                          CType(SqlStandIn.Kontrola(a, "txtDo"), DateTimePicker).Value = New Date(2026, 11, 30)
                          Kopce(a, "cmdPrikazi") : Analitika = Izvestaj()
                      End Sub, "Prodolzi")
        Finally
            Konfig("")
        End Try

        Assert.Equal("MORA DA SE VNESE KONTO", Poraka)
        Assert.Contains("VNESENI SE 1 STAVKI", Rezultat)
        Dim Log As String = Sql.Log()
        ' Buyer 000003's 5% of the invoice F-190 of 1180 paid within its term: 59 with 9 VAT.
        Assert.Contains("EXEC SP_ZacuvajANFINDOK @Sifra_oe=1, @Sifra_dok=311, @Broj_Dok=1 OUTPUT", Log)
        Assert.Contains("@Sifra_Kup='000003', @Dolzi=-59, @Pobaruva=0", Log)
        Assert.Contains("@AnID_Fak=21, @POsn=18, @Proc_Odobr=5, @Iznos_Fra=1180.00, @AnID_Upl=22", Log)
        Assert.Equal("000003|1200|-59.00|-9.00", Otvoreno)
        Assert.Equal({"2-801/90|1180|1180"}, Stavki.Select(Function(s) s.Replace(".00", "")).ToArray())
        ' The printed approval: the invoice 2-801/90 of 1180 at 18% VAT, 5% of it 59 with 9 VAT.
        Assert.Equal(1, Pecateno.Count)
        Assert.StartsWith("1|311|1|F-190|2|801|90|", Pecateno(0))
        Assert.EndsWith("|1180.00|18.00|5.00|59|9", Pecateno(0))
        Assert.Equal(1, Analitika.Count)
        Assert.StartsWith("000003|Partner GmbH|1|311|1|", Analitika(0))
        Assert.EndsWith("|-59|-9|2|801|90|F-190|1180.00|5.00", Analitika(0))
    End Sub

    <Fact>
    Public Sub BlagajnaSoVidNaKasaVoKlucot()
        Dim Broj As String = "", Iznosi As New List(Of String)
        ' With Konfig kasstavso4kluca D (a-konfigizm), a-kasa keys an entry also by its kind of cash
        ' desk: cash book 92, receipt, kind KAR, the number proposed counting only that kind's
        ' entries (1, though the fiscal desk's receipt 5 is there); a cash sale of 300 on 7600 saved; opened again by its key it shows 300, is changed
        ' to 350 and saved; opened again it shows 350.
        Dim Konfig = Sub(Vrednost As String)
                         VoProgram(Sub(g)
                                       Dim e As WTrgP.ObrKonfigIzm = Otvori(Of WTrgP.ObrKonfigIzm)(g, "a-konfigizm")
                                       Vnesi(e, "txtPole", "kasstavso4kluca") : Vnesi(e, "txtGolemina", "1") : Vnesi(e, "txtVrednost", Vrednost) : Vnesi(e, "txtAkcija", "D")
                                       Kopce(e, "cmdObrabotka")
                                   End Sub)
                     End Sub
        Dim Kluc = Sub(k As Form, BrDok As String)
                       Vnesi(k, "txtSifNal", "92") : Vnesi(k, "txtTipBlag", "KAR") : Vnesi(k, "txtPI", "P") : Vnesi(k, "txtBrDok", BrDok)
                   End Sub
        Konfig("D")
        Try
            VoProgram(Sub(g)
                          Dim k As WTrgP.MaskKasStav = Otvori(Of WTrgP.MaskKasStav)(g, "a-kasa")
                          Kluc(k, Nothing)
                          Broj = SqlStandIn.Kontrola(k, "txtBrDok").Text
                          Vnesi(k, "txtBrNal", "1") : Vnesi(k, "txtKto", "7600") : Vnesi(k, "txtIznos", "300") : Vnesi(k, "txtOpis", "Prodazba KAR")
                          Kopce(k, "cmdPotv")
                      End Sub)
            VoProgram(Sub(g)
                          Dim k As WTrgP.MaskKasStav = Otvori(Of WTrgP.MaskKasStav)(g, "a-kasa")
                          Kluc(k, Broj)
                          Iznosi.Add(SqlStandIn.Kontrola(k, "txtIznos").Text)
                          Vnesi(k, "txtIznos", "350")
                          Kopce(k, "cmdPotv")
                      End Sub, "Prodolzi izm")
            VoProgram(Sub(g)
                          Dim k As WTrgP.MaskKasStav = Otvori(Of WTrgP.MaskKasStav)(g, "a-kasa")
                          Kluc(k, Broj)
                          Iznosi.Add(SqlStandIn.Kontrola(k, "txtIznos").Text)
                      End Sub, "Ponisti izm")
        Finally
            Konfig("N")
        End Try
        Assert.Equal("1", Broj)
        Assert.Equal({"300.00", "350.00"}, Iznosi.ToArray())
        Assert.Contains("EXEC sp_DajMaxBrDok @Sifra_Nal='92', @P_I='P', @TipBlag='KAR'", Sql.Log())
        Assert.Contains("EXEC sp_IzmeniKasStav4 @Sifra_Nal=92, @P_I='P', @Broj_Dok=1, @TipBlag='KAR'", Sql.Log())
    End Sub

    <Fact>
    Public Sub SaldoNaKontoDoDatumotNaNalogot()
        ' a-gknal: journal 10/1 (of 1.12.2026) opened, account 9201 typed on a line, the link
        ' "m-prik_saldo" shows its balance up to the journal's date: 1000 less 300 (the 50 of
        ' 20.12.2026 is later).
        VoProgram(Sub(g)
                      Dim e As WTrgP.MaskGKNal = Otvori(Of WTrgP.MaskGKNal)(g, "a-gknal")
                      Vnesi(e, "txtSifNal", "10") : Vnesi(e, "txtBrNal", "1")
                      Grid(e, "lstStavki").OdiNaRedicaKolona(Grid(e, "lstStavki").BrojNaRedici, "kto")
                      Kelii(e, "9201")
                      Poraki.Clear()
                      GetType(Control).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(SqlStandIn.Kontrola(e, "lblPrikSaldoZaKonto"), New Object() {EventArgs.Empty})
                      Application.DoEvents()
                      Kopce(e, "cmdPonisti")
                  End Sub, "Dali moze")
        Assert.Contains("EXEC sp_PrikSaldoZaKonto @Kto_Anal='9201', @Datum='2026-12-01", Sql.Log())
        Assert.Contains(Poraki, Function(p) p.Contains("700"))
    End Sub

    <Fact>
    Public Sub IsplatataGoZemaZbirotNaGrupataSoF10()
        ' a-kasa, cash book 94, statement 1 (seed/99i-bazaak2.sql: receipts of 100 and 50 of the cash
        ' group G94, 30 of X94): a payout, F10 in its amount, group G94 typed in the question: the
        ' amount becomes the group's 150 and the group goes to the entry.
        Dim Iznos As String = "", Grupa As String = ""
        Popolni = Sub(f)
                      If TypeOf f Is WTrgP.Izbor Then f.Controls.OfType(Of TextBox)().First().Text = "g94"
                  End Sub
        Try
            VoProgram(Sub(g)
                          Dim k As WTrgP.MaskKasStav = Otvori(Of WTrgP.MaskKasStav)(g, "a-kasa")
                          Vnesi(k, "txtSifNal", "94") : Vnesi(k, "txtPI", "I") : Vnesi(k, "txtBrDok", Nothing) : Vnesi(k, "txtBrNal", "1")
                          Dim Pole As Control = SqlStandIn.Kontrola(k, "txtIznos")
                          Pole.Focus()
                          GetType(Control).GetMethod("OnKeyUp", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Pole, New Object() {New KeyEventArgs(Keys.F10)})
                          Application.DoEvents()
                          Iznos = Pole.Text
                          Grupa = SqlStandIn.Kontrola(k, "txtKasaGrupa").Text
                      End Sub, "Zbir za grp")
        Finally
            Popolni = Nothing
        End Try
        Assert.Equal("150.00", Iznos)
        Assert.Equal("G94", Grupa)
        Assert.Contains("EXEC sp_BlagSumKPZaGrupa @Sifra_Nal='94', @Broj_Nal='1', @KasaGrupa='G94', @Sifra_Nac=NULL", Sql.Log())
    End Sub

    <Fact>
    Public Sub KluceviteNaStavkataSeCuvaatSoNea()
        ' Konfig finizvsys D: journal 78/1 in a-gknal (seed/99o-baza3.sql), the rent of 500 on
        ' account 4780 spread by the financial keys 781 (300) and 782 (200): its description changed
        ' and the row left, so it is saved with its keys; reopened, the posting has the same keys,
        ' and passing its credit opens the keys' dialog with their names.
        Dim Iminja As New List(Of String), Kluc As String = "", Opis As String = "", Povtorno As String = ""
        Dim Konfig = Sub(Vrednost As String)
                         VoProgram(Sub(g)
                                       Dim e As WTrgP.ObrKonfigIzm = Otvori(Of WTrgP.ObrKonfigIzm)(g, "a-konfigizm")
                                       Vnesi(e, "txtPole", "finizvsys") : Vnesi(e, "txtGolemina", "1") : Vnesi(e, "txtVrednost", Vrednost) : Vnesi(e, "txtAkcija", "D")
                                       Kopce(e, "cmdObrabotka")
                                   End Sub)
                     End Sub
        Popolni = Sub(f)
                      If TypeOf f Is WTrgP.NorrelorGstFinKluc Then
                          Dim l As WTrgP.NasLstEd = Grid(f, "lstStavki")
                          For r As Integer = 1 To l.BrojNaRedici
                              If l.Pole("Sifra_Kluc", r).Trim() <> "" Then Iminja.Add(l.Pole("Sifra_Kluc", r).Trim() & " " & l.Pole("ImeKluc", r).Trim())
                          Next
                      End If
                  End Sub
        Konfig("D")
        Try
            VoProgram(Sub(g)
                          Dim e As WTrgP.MaskGKNal = Otvori(Of WTrgP.MaskGKNal)(g, "a-gknal")
                          Vnesi(e, "txtSifNal", "78") : Vnesi(e, "txtBrNal", "1")
                          Grid(e, "lstStavki").OdiNaRedicaKolona(1, "opis")
                          Application.DoEvents()
                          Kluc = SqlStandIn.Kontrola(e, "txtFinKluc").Text
                          Kelii(e, "Zakupnina 78 dekemvri")
                          Grid(e, "lstStavki").OdiNaRedicaKolona(2, "kto")
                          Application.DoEvents()
                          Kopce(e, "cmdPonisti")
                          Vnesi(e, "txtSifNal", "78") : Vnesi(e, "txtBrNal", "1")
                          Grid(e, "lstStavki").OdiNaRedicaKolona(1, "dolzi")
                          Application.DoEvents()
                          Opis = Grid(e, "lstStavki").Pole("opis", 1)
                          Povtorno = SqlStandIn.Kontrola(e, "txtFinKluc").Text
                          Kelii(e, Nothing, Nothing)
                      End Sub, "Dali moze")
        Finally
            Popolni = Nothing
            Konfig("N")
        End Try
        Assert.Equal("781:300.00:::N::prodavnica|782:200.00:::N::magacin|", Kluc)
        Assert.Equal({"781 Prodavnica 78", "782 Magacin 78"}, Iminja.Distinct().ToArray())
        Assert.Equal("Zakupnina 78 dekemvri", Opis)
        Assert.Equal(Kluc, Povtorno)
        Dim Log As String = Sql.Log()
        Assert.Contains("EXEC sp_BrisiGstFinKluc @GstID=", Log)
        Assert.Contains("@RbrStavka=2, @Sifra_Kluc=782, @Iznos=200.00,", Log)
    End Sub

    <Fact>
    Public Sub UplataVoBlagajnaDobivaFakturaIENeizmenliva()
        ' With Konfig fakt_od_kasa_AM D (a-konfigizm), a-kasa: a receipt of cash book 6 in statement 1 from
        ' client 000601 (seed/99x-baza6.sql) of 118 on the buyers' account, saved and its documents printed:
        ' the payment gets its invoice of type 10 (sp_VnesFaktOdUplati) and the entry is marked posted
        ' (sp_OznProknizenKasStav), so opened again the program refuses to change it.
        Dim Broj As String = ""
        Dim Konfig = Sub(Vrednost As String)
                         VoProgram(Sub(g)
                                       Dim e As WTrgP.ObrKonfigIzm = Otvori(Of WTrgP.ObrKonfigIzm)(g, "a-konfigizm")
                                       Vnesi(e, "txtPole", "fakt_od_kasa_AM") : Vnesi(e, "txtGolemina", "1") : Vnesi(e, "txtVrednost", Vrednost) : Vnesi(e, "txtAkcija", "D")
                                       Kopce(e, "cmdObrabotka")
                                   End Sub)
                     End Sub
        Konfig("D")
        Try
            VoProgram(Sub(g)
                          Dim k As WTrgP.MaskKasStav = Otvori(Of WTrgP.MaskKasStav)(g, "a-kasa")
                          Vnesi(k, "txtSifNal", "6") : Vnesi(k, "txtPI", "P") : Vnesi(k, "txtBrDok", Nothing) : Vnesi(k, "txtBrNal", "1")
                          Broj = SqlStandIn.Kontrola(k, "txtBrDok").Text
                          Vnesi(k, "txtKto", "1200") : Vnesi(k, "txtSifKom", "000601") : Vnesi(k, "txtIznos", "118") : Vnesi(k, "txtOpis", "Avans 6")
                          Kopce(k, "cmdPotv")
                      End Sub, "okumenti")
            Poraki.Clear()
            VoProgram(Sub(g)
                          Dim k As WTrgP.MaskKasStav = Otvori(Of WTrgP.MaskKasStav)(g, "a-kasa")
                          Vnesi(k, "txtSifNal", "6") : Vnesi(k, "txtPI", "P") : Vnesi(k, "txtBrDok", Broj)
                      End Sub)
        Finally
            Konfig("")
        End Try
        Assert.Contains(Poraki, Function(p) p.Contains("Proknizenkstav"))
        Dim Log As String = Sql.Log()
        Assert.Contains("EXEC sp_VnesFaktOdUplati @Sifra_Dok=", Log)
        ' The invoice made is printed with its client's line.
        Assert.Matches("EXEC sp_StavkiPoDok @Sifra_OE=1, @Sifra_Dok=10, @Broj_Dok=\d+, [^\n]*@Sifra_Kup='000601'", Log)
        Assert.Contains("EXEC sp_OznProknizenKasStav @Broj_Dok=" & Broj & ", @Sifra_Nal=6, @P_I='P'", Log)
    End Sub

    <Fact>
    Public Sub GKNalUplataSoZatvoranjeNeGoMenuvaZnakot()
        ' a-gknal, journal type 78: buyer 002801's payment of 100 in unit 28 on 1200 (number F-2801)
        ' closes its invoice F-2801 (seed/99zz-param11.sql; F6, "+", F6); its credit then typed as
        ' -100 is refused, as its debit would be, and the closing stays.
        Dim Zatv As String = ""
        VoProgram(Sub(g)
                      Dim e As WTrgP.MaskGKNal = Otvori(Of WTrgP.MaskGKNal)(g, "a-gknal")
                      Vnesi(e, "txtSifNal", "78") : Vnesi(e, "txtBrNal", Nothing)
                      Grid(e, "lstStavki").OdiNaRedicaKolona(1, "kto")
                      Kelii(e, "1200", Nothing, "28", "2801", Nothing, "F-2801", Nothing, "100")
                      Dim Kluc = Sub(k As Keys)
                                     GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(e, New Object() {New KeyEventArgs(k)})
                                     Application.DoEvents()
                                 End Sub
                      Kluc(Keys.F6)
                      GetType(Control).GetMethod("OnKeyPress", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(e.ActiveControl, New Object() {New KeyPressEventArgs("+"c)})
                      Application.DoEvents()
                      Kluc(Keys.F6)
                      Grid(e, "lstStavki").OdiNaRedicaKolona(1, "pobar")
                      Kelii(e, "-100")
                      Dim l As WTrgP.NasLstEd = Grid(e, "lstStZatv")
                      For r As Integer = 1 To l.BrojNaRedici
                          If l.Pole("ok", r) = "+" Then Zatv &= l.Pole("brdok", r).Trim() & "|" & l.Pole("iznzazatv", r)
                      Next
                      Kopce(e, "cmdPonisti")
                  End Sub, "Dali moze")

        Assert.Contains(Poraki, Function(p) p.Contains("Ne moze dr str"))
        Assert.Equal("F-2801|100.00", Zatv)
    End Sub
End Class
