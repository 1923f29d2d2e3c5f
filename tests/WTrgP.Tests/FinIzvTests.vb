Imports System.Data
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The finance reports from their menu codes against the SQL Server stand-in (seed
''' 30-finansii.sql and 98i-finizv.sql): filters typed as a user does, Prikazi pressed, the rows of
''' the report window read, and one harmless mistake per job answered by the program's own message.
''' </summary>
<Collection("WTrgP")>
Public Class FinIzvTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    Private Sub VoProgram(ByVal Akcija As Action(Of WTrgP.mdiPrv), ParamArray Da() As String)
        Assert.True(Sql.Zapocni("", "", Sub(f) If TypeOf f Is WTrgP.KorNajavi Then SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
            Sub(g)
                Dim Odgovoreni As New HashSet(Of Form)
                Using Odgovor As New Timer With {.Interval = 100}
                    AddHandler Odgovor.Tick,
                        Sub()
                            For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x.Modal AndAlso Not TypeOf x Is WTrgP.mdiPrv AndAlso Not Odgovoreni.Contains(x)).ToList()
                                Odgovoreni.Add(f)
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


    ''' <summary>Opens the menu code, runs Filter on its screen, presses Prikazi and returns the report's rows.</summary>
    Private Function Izvestaj(Of T As Form)(ByVal Kod As String, ByVal Filter As Action(Of T)) As List(Of String)
        Dim Redovi As List(Of String) = Nothing
        VoProgram(Sub(g)
                      Dim p As T = Otvori(Of T)(g, Kod)
                      If Filter IsNot Nothing Then Filter(p)
                      Kopce(p, "cmdPrikazi") : Redovi = Izvestaj()
                  End Sub)
        Return Redovi
    End Function

    <Fact>
    Public Sub NeplateniDokumentiPoStarost()
        ' The supplier's D-46 of 004601 is open 372 and due on 27.6., more than the 60 days of the scale.
        Dim Redovi As List(Of String) = Izvestaj(Of WTrgP.PodgSpecNenplPob)("a-nepl_fakt", Nothing)
        Assert.Contains("004601|Partner 46|372|0|0|372", Redovi)
        Assert.Contains("EXEC sp_SpecPob @Sifra_Za='2'", Sql.Log())
    End Sub

    <Fact>
    Public Sub KnigaNaVlezniFakturi()
        ' Document and journal dates from 1.1.2026 (the screen's default is 1 January of this year).
        Dim Redovi As List(Of String) = Izvestaj(Of WTrgP.PodgKnigaFakt)("a-knfakt",
            Sub(p)
                Datum(p, "txtOd", New Date(2026, 1, 1)) : Datum(p, "txtDatNalOd", New Date(2026, 1, 1))
            End Sub)
        Assert.Contains(Redovi, Function(r) r.StartsWith("46|802|Faktura od dobavuvac|1|D-46|") AndAlso r.EndsWith("|004601|Partner 46|2200|472|400|72|0|40|1"))
        Assert.DoesNotContain(Redovi, Function(r) r.Contains("|F-4601|"))
    End Sub

    <Fact>
    Public Sub AnalitikaProtivGlavnaKniga()
        Dim Redovi As List(Of String) = Izvestaj(Of WTrgP.PodgKnigaFakt)("a-komp_anfin_gk",
            Sub(p)
                ' The mistake: no account.
                Kopce(p, "cmdPrikazi")
                Vnesi(p, "txtKto", "1200")
                ' Journal dates from 1.1.2026 (the screen's default is 1 January of this year).
                Datum(p, "txtDatNalOd", New Date(2026, 1, 1))
            End Sub)
        Assert.Contains(Poraki, Function(p) p.Contains("Vn kto"))
        ' Journal 10/1: F-100 (1180) and its payment (500) on 1200, the ledger holds the invoice only.
        Assert.Contains("10|1|1200|680|1180|-500", Redovi)
    End Sub

    <Fact>
    Public Sub SporedbaMaterijalnoFinansisko()
        ' Journal dates from 1.1.2026 (the screen's default is 1 January of this year).
        Dim Redovi As List(Of String) = Izvestaj(Of WTrgP.PodgSporMatFin)("a-spor_matfin", Sub(p) Datum(p, "txtDatOd", New Date(2026, 1, 1)))
        Assert.Contains(Redovi, Function(r) r.StartsWith("1|102|1|") AndAlso r.EndsWith("|000001|4750.0000|0|4750"))
    End Sub

    <Fact>
    Public Sub AnalizaZaKompenzacija()
        ' 004601 owes 780 as buyer and is owed 372 as supplier: 372 can be offset.
        Dim Redovi As List(Of String) = Izvestaj(Of WTrgP.PodgZaKompenz)("a-anal_komp", Nothing)
        Assert.Contains("004601|Partner 46|780|372|372", Redovi)
    End Sub

    <Fact>
    Public Sub AnalizaNaKompenzacii()
        ' Dates from 1.1.2026 (the screen's default is 1 January of this year).
        Dim Redovi As List(Of String) = Izvestaj(Of WTrgP.PodgAnalKompenz)("a-komp_anal", Sub(p) Datum(p, "txtOd", New Date(2026, 1, 1)))
        Assert.Contains("4601|06/20/2026 00:00:00|004601|Partner 46|Kompenzacija 46|100|100", Redovi)
    End Sub

    <Fact>
    Public Sub NaplataNaFakturi()
        ' F-4601: 1180, of it 300 paid and 100 compensated; document dates from 1.1.2026 (the
        ' screen's default is 1 January of this year).
        Dim Redovi As List(Of String) = Izvestaj(Of WTrgP.PodgKnigaFaktNapl)("a-napl", Sub(p) Datum(p, "txtOd", New Date(2026, 1, 1)))
        Assert.Contains("004601|Partner 46|46|801|Faktura kon kupuvac|1|F-4601|06/10/2026 00:00:00|2026-07-10|1180|400|780", Redovi)
    End Sub

    <Fact>
    Public Sub SpecifikacijaPoKonta()
        Dim Redovi As List(Of String) = Izvestaj(Of WTrgP.PodgSpecPoKonta)("a-speckta", Nothing)
        Assert.Contains("1200|004601|Partner 46|1180|300|880", Redovi)
        Assert.Contains("2200|004601|Partner 46|0|472|-472", Redovi)
    End Sub

    <Fact>
    Public Sub OtvoreniStavkiNaDobavuvaci()
        Dim Redovi As List(Of String) = Izvestaj(Of WTrgP.PodgSpecOtvSta)("a-dob",
            Sub(p)
                ' The mistake: a top-N list longer than the program takes.
                Vnesi(p, "txtTopN", "40000") : Kopce(p, "cmdPrikazi")
                Vnesi(p, "txtTopN", "")
            End Sub)
        Assert.Contains(Poraki, Function(p) p.Contains("Vn1do30000"))
        Assert.Contains(Redovi, Function(r) r.StartsWith("004601|Partner 46|46|802|Faktura od dobavuvac|1|D-46|") AndAlso r.Contains("|2200|0|472|100|-372|"))
    End Sub

    <Fact>
    Public Sub SpecifikacijaZaNaplata()
        ' In grid view (sp_SpecifikacijaNaKomintenti.xml), client 004601 only: owes 780, is owed 372.
        Dim Redovi As String() = Nothing
        VoProgram(Sub(g)
                      Dim p As WTrgP.PodgSpecKomNaplata = Otvori(Of WTrgP.PodgSpecKomNaplata)(g, "a-speckom_zanaplata")
                      Vnesi(p, "txtSifraOd", "004601") : Vnesi(p, "txtSifraDo", "004601")
                      CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                      Kopce(p, "cmdPrikazi")
                      Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
                      Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                      Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                          Where(Function(r) Not IsDBNull(r("Sifra_Kup"))).
                          Select(Function(r) String.Join("|", {"Sifra_Kup", "ImeKup", "Pobaruvanja", "Obvrski", "ZaNaplata"}.Select(Function(k) Convert.ToString(r(k))))).ToArray()
                      Izv.Close()
                  End Sub)
        Assert.Equal({"004601|Partner 46|780|372|408"}, Redovi)
        Assert.Contains("@Sifra_Kup_Od='004601', @Sifra_Kup_Do='004601'", Sql.Log())
    End Sub

    <Fact>
    Public Sub KursnaListaSeZacuvuvaIOtvora()
        Dim Redovi As New List(Of String)
        VoProgram(Sub(g)
                      Dim m As WTrgP.MaskKrsVaznost = Otvori(Of WTrgP.MaskKrsVaznost)(g, "a-krsvaznost")
                      Datum(m, "txtdatum", New Date(2026, 6, 20))
                      Dim l As WTrgP.NasLstEd = Grid(m, "lstKrsVaznost")
                      l.OdiNaRedicaKolona(1, "val")
                      ' EUR: selling, buying, middle and market rate.
                      Kelii(m, "978", "61.7", "61.3", "61.5", "61.6")
                      Kopce(m, "cmdPotv")
                      ' The list of 20.6. reopened.
                      Datum(m, "txtdatum", New Date(2026, 6, 20))
                      For r As Integer = 1 To l.BrojNaRedici
                          If l.Pole("val", r) <> "" Then Redovi.Add(String.Join("|", {"val", "imeval", "prod", "kup", "sred", "paz"}.Select(Function(k) l.Pole(k, r))))
                      Next
                  End Sub, "Dali moze")
        Assert.Equal({"978|EUR|61.7000|61.3000|61.5000|61.6000"}, Redovi)
        Dim Log As String = Sql.Log()
        Assert.Contains("EXEC sp_BrisiKrsVaznost @Datum='2026-06-20", Log)
        Assert.Contains("EXEC sp_ZacuvajKrsVaznost @Datum='2026-06-20 00:00:00.000', @SImeVal='978', @KursKupoven=61.3, @KursProdazen=61.7, @KursSreden=61.5, @KursPazaren=61.6", Log)
    End Sub

    Private Shared Sub Datum(ByVal Ekran As Form, ByVal Ime As String, ByVal Den As Date)
        Dim Pole As Object = SqlStandIn.Kontrola(Ekran, Ime)
        CType(Pole, Control).Focus()
        Pole.Value = Den
        Ekran.SelectNextControl(CType(Pole, Control), True, True, True, True)
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub TrgovskaKnigaSeZacuvuvaIOtvora()
        Dim Opis As String = "", Prod As String = "", Nab As String = ""
        VoProgram(Sub(g)
                      Dim m As WTrgP.MaskKnigaTrg = Otvori(Of WTrgP.MaskKnigaTrg)(g, "a-knigatrg")
                      Vnesi(m, "txtInterenBr", "4601")
                      Vnesi(m, "txtBroj", "TK-46") : Vnesi(m, "txtOpis", "Popis 46")
                      Vnesi(m, "txtProdVred", "1000") : Vnesi(m, "txtNabVred", "800")
                      ' The mistake: the entry saved without its unit.
                      Vnesi(m, "txtSifraOE", "") : Kopce(m, "cmdPotv")
                      Vnesi(m, "txtSifraOE", "1") : Kopce(m, "cmdPotv")
                      ' Entry 4601 reopened.
                      Vnesi(m, "txtInterenBr", "4601")
                      Opis = SqlStandIn.Kontrola(m, "txtOpis").Text : Prod = SqlStandIn.Kontrola(m, "txtProdVred").Text : Nab = SqlStandIn.Kontrola(m, "txtNabVred").Text
                  End Sub, "Dali moze")
        Assert.Contains(Poraki, Function(p) p.Contains("SAMO ZA Org.ed. 1"))
        Assert.Equal("Popis 46|1000.00|800.00", Opis & "|" & Prod & "|" & Nab)
        Assert.Contains("EXEC SP_ZacuvajKnigaTrg @InterenBr=4601, @Datum_Dok='2026-12-15 00:00:00.000'".Replace("2026-12-15", Date.Today.ToString("yyyy-MM-dd")), Sql.Log())
        Assert.Contains("@Broj='TK-46', @Opis='Popis 46', @ProdVredn=1000, @VkalkDan=0, @ObvrskaDan=0, @VrednProd=0, @Sifra_OE=1, @NabVred=800", Sql.Log())
    End Sub

    <Fact>
    Public Sub TrgovskaKnigaGoCuvaDatumotNaKnizenje()
        ' Entry 4602 of 10.12.2026 is posted on 12.12.2026; reopened, left through its unchanged
        ' document date and saved again, it keeps its posting date.
        VoProgram(Sub(g)
                      Dim m As WTrgP.MaskKnigaTrg = Otvori(Of WTrgP.MaskKnigaTrg)(g, "a-knigatrg")
                      Vnesi(m, "txtInterenBr", "4602")
                      Datum(m, "txtDatDok", New Date(2026, 12, 10)) : Datum(m, "txtDatKnz", New Date(2026, 12, 12))
                      Vnesi(m, "txtOpis", "Popis 46 b") : Kopce(m, "cmdPotv")
                      Vnesi(m, "txtInterenBr", "4602")
                      Vnesi(m, "txtDatDok", Nothing)
                      Vnesi(m, "txtOpis", "Popis 46 v") : Kopce(m, "cmdPotv")
                  End Sub, "Dali moze")
        Assert.Contains("EXEC SP_IzmeniKnigaTrg @InterenBr=4602, @Datum_Dok='2026-12-10 00:00:00.000', @Datum_knz='2026-12-12 00:00:00.000'", Sql.Log())
    End Sub
    <Fact>
    Public Sub KarticaNaOrganizacionaEdinica()
        Dim Redovi As List(Of String) = Izvestaj(Of WTrgP.PodgKartOrgEd)("a-kart_orged",
            Sub(p)
                ' The mistake: no unit.
                Kopce(p, "cmdPrikazi")
                Vnesi(p, "txtOrgEd", "1")
                ' Document dates from 1.1.2026 (the screen's default is 1 January of this year).
                Datum(p, "txtOd", New Date(2026, 1, 1))
            End Sub)
        Assert.Contains(Poraki, Function(p) p.Contains("Nema vnesena organizaciona edinica"))
        Assert.Contains("1|801|Faktura kon kupuvac|1|F-100|12/01/2026 00:00:00|000001|Kupuvac|1200|1180|0|0|0|0", Redovi)
        Assert.Contains("1|803|Uplata od kupuvac|1||12/05/2026 00:00:00|000001|Kupuvac|1200|0|500|0|0|0", Redovi)
        Assert.DoesNotContain(Redovi, Function(r) r.Contains("F-4601"))
    End Sub

    <Fact>
    Public Sub OcekuvanaRealizacija()
        ' F-4601 (780 open) falls due on 10.7.
        Dim Redovi As List(Of String) = Izvestaj(Of WTrgP.PodgOcekRealiz)("a-ocek_realiz",
            Sub(p)
                Vnesi(p, "txtKniga", "1")
                ' The mistake: a period longer than 20 days, not confirmed.
                Datum(p, "txtOd", New Date(2026, 6, 1)) : Datum(p, "txtDo", New Date(2026, 7, 15))
                Kopce(p, "cmdPrikazi")
                Datum(p, "txtOd", New Date(2026, 7, 1))
            End Sub)
        Assert.Contains(Poraki, Function(p) p.Contains("Pov Od20"))
        Assert.Equal({"004601|Partner 46|46|801|1|F-4601|06/10/2026 00:00:00|2026-07-10|780"}, Redovi)
        ' The unconfirmed run sent nothing.
        Assert.Equal(1, Sql.Log().Split({"EXEC sp_OcekuvRealizPoKomint"}, StringSplitOptions.None).Length - 1)
    End Sub

    <Fact>
    Public Sub DnevenFinansiskiIzvestaj()
        Dim Redovi As List(Of String) = Izvestaj(Of WTrgP.PodgKnigaFakt)("a-dfi",
            Sub(p)
                ' The mistake: no unit.
                Kopce(p, "cmdPrikazi")
                Vnesi(p, "txtOrgEd", "1")
                ' Document dates from 1.12.2026 (the screen's default is the first of this month).
                Datum(p, "txtOd", New Date(2026, 12, 1))
            End Sub)
        Assert.Contains(Poraki, Function(p) p.Contains("Nema vnesena organizaciona edinica"))
        ' Unit 1's documents by day and type, under the unit's name and place.
        Assert.Contains("2026-12-01|102|Priem vo maloprodazba|1|4750|0|4750|Centrala|Skopje|", Redovi)
        Assert.Contains("EXEC sp_Kniga_FiskIzv @Sifra_OE=1, @Koi_OE=NULL", Sql.Log())
    End Sub

End Class
