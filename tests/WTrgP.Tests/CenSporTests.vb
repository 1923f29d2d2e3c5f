Imports System.Data
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Price tables and comparisons (MeniDod86, MeniDod20, MeniDod2). Each job opens from its
''' menu code, works on the stand-in's stored rows of unit 58 (seed/98t-censpor.sql) and is checked
''' against what reached the stand-in.
''' </summary>
<Collection("WTrgP")>
Public Class CenSporTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Types Tekst into a field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        Pole.Focus()
        Pole.Text = Tekst
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    Private Shared Sub Pritisni(ByVal Ekran As Form, ByVal Kopce As String)
        CType(SqlStandIn.Kontrola(Ekran, Kopce), Button).PerformClick()
    End Sub

    ''' <summary>The rows of the last grid report shown, as the given columns joined by spaces.</summary>
    Private Shared Function RedoviNaPregled(ByVal ParamArray Koloni As String()) As String()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
        Dim Redovi As String() = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Convert.ToString(r(k))))).Where(Function(r) Not r.StartsWith(" ")).ToArray()
        Izv.Close()
        Return Redovi
    End Function

    ''' <summary>The rows of the last report in the viewer, as the given columns joined by spaces.</summary>
    Private Shared Function RedoviVoViewer(ByVal ParamArray Koloni As String()) As String()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Tabela As DataGridView = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single().Controls.OfType(Of DataGridView)().First()
        Dim Redovi As String() = Tabela.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Convert.ToString(r.Cells(k).Value)))).ToArray()
        Izv.Close()
        Return Redovi
    End Function

    <Fact>
    Public Sub SifriNaKomintentotSePokazuvaat()
        Dim Site As String() = Nothing, Od As String() = Nothing
        ' a-preg_komart: supplier 580001's own codes of its two articles; from article 580002 on, one.
        Sql.VoEkran(Of WTrgP.PodgKomSifArt)(Poraki, SqlStandIn.Meni("a-preg_komart"),
            Sub(p)
                Vnesi(p, "txtKom", "580001")
                Pritisni(p, "cmdPrikazi")
                Site = RedoviVoViewer("Sifra_Kup", "Sifra_art", "ImeArt", "Sifra_Art_Kup")
                Vnesi(p, "txtArtOd", "580002")
                Pritisni(p, "cmdPrikazi")
                Od = RedoviVoViewer("Sifra_art", "Sifra_Art_Kup")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"580001 580001 Caj 58 100g K58-1", "580001 580002 Med 58 1kg K58-2"}, Site)
        Assert.Equal({"580002 K58-2"}, Od)
        Assert.Contains("EXEC sp_PreglSifKupArt @Sifra_Art_Od='580002', @Sifra_Art_Do=NULL, @Sifra_Kup='580001'", Sql.Log())
    End Sub

    ''' <summary>Ticks the item with the code Kod in a code check list, as a user clicks it.</summary>
    Private Shared Sub Cekiraj(ByVal Ekran As Form, ByVal Lista As String, ByVal Kod As String)
        Dim l = CType(SqlStandIn.Kontrola(Ekran, Lista), CheckedListBox)
        Dim i As Integer = Enumerable.Range(0, l.Items.Count).First(Function(k) CType(l.Items(k), WTrgP.ArrListBox).getKod.Trim() = Kod)
        l.SetItemChecked(i, True)
    End Sub

    <Fact>
    Public Sub GrupaNaKupuvaciSoKomintentite()
        Dim Redovi As String() = Nothing
        ' a-pr_gr_kup: group 58 ticked, shown with its clients.
        Sql.VoEkran(Of WTrgP.PodgPrGrKup)(Poraki, SqlStandIn.Meni("a-pr_gr_kup"),
            Sub(p)
                Cekiraj(p, "lstGrKup", "58")
                CType(SqlStandIn.Kontrola(p, "optKomint"), RadioButton).Checked = True
                Pritisni(p, "cmdPrikazi")
                Redovi = RedoviNaPregled("Sif_GrKup", "ImeGrKup", "Sifra_Kup", "ImeKup")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"58 Dobavuvaci 58 580001 Dobavuvac 58"}, Redovi)
        Assert.Contains("EXEC sp_Pregled_GrKup @Sif_GrKup='''58''', @Sifra_Div=NULL, @Prikazi='K'", Sql.Log())
    End Sub

    <Fact>
    Public Sub SporedbaSoFiksniteCeni()
        Dim Razliki As String() = Nothing, Site As String() = Nothing
        ' a-sporedba: unit 58 sells 580001 at 100 against the fixed 120 of its group 58 (580002 at 50
        ' as fixed): the differences alone, then every article.
        Sql.VoEkran(Of WTrgP.PodgSporedba)(Poraki, SqlStandIn.Meni("a-sporedba"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "58")
                Pritisni(p, "cmdPrikazi")
                Razliki = RedoviNaPregled("Sifra_Art", "Zaliha", "Cena", "CenaFix", "Razlika").Select(Function(r) r.Replace(".0000", "")).ToArray()
                CType(SqlStandIn.Kontrola(p, "chSamoRazliki"), CheckBox).Checked = False
                Pritisni(p, "cmdPrikazi")
                Site = RedoviNaPregled("Sifra_Art", "Cena", "CenaFix").Select(Function(r) r.Replace(".0000", "")).ToArray()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"580001 10 100 120 -20"}, Razliki)
        Assert.Equal({"580001 100 120", "580002 50 50"}, Site)
        Assert.Contains("EXEC sp_Sporedba_Lanvenex_CenGrOrg_Local @Sifra_OE=58, @SamoSoZal='D', @SamoRazliki='D'", Sql.Log())
    End Sub

    ''' <summary>Unit 58's articles with their purchase price (KatArt.Nabavna) as its current stock (a-tekzal) shows them.</summary>
    Private Function NabavniVoZaliha() As String()
        Dim Rezultat As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgZalPoOE)(Poraki, SqlStandIn.Meni("a-tekzal"),
            Sub(p)
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = "58"
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Pritisni(p, "cmdPrikazi")
                Rezultat = RedoviNaPregled("Sifra_Art", "Nabavna").Select(Function(r) r.Replace(".0000", "")).ToArray()
            End Sub)
        Return Rezultat
    End Function

    <Fact>
    Public Sub DogovorenaNabavnaCenaVoKatalogot()
        Dim Uspeh As Boolean, Pred As String() = Nothing, Posle As String() = Nothing
        ' a-obrnabdog: article 580001's list of 200 less 10 % and its supplier's 5 % on group 1 give
        ' its purchase price 171; 580002 has no list and keeps 0.
        Pred = NabavniVoZaliha()
        Sql.VoEkran(Of WTrgP.ObrSMNabDog)(Poraki, SqlStandIn.Meni("a-obrnabdog"),
            Sub(o)
                Pritisni(o, "cmdObrabotka")
                Uspeh = SqlStandIn.Kontrola(o, "TekstPoraki").BackColor = Drawing.Color.YellowGreen
            End Sub)
        Posle = NabavniVoZaliha()
        Assert.Empty(Poraki)
        Assert.Equal({"580001 0", "580002 0"}, Pred)
        Assert.Equal({"580001 171", "580002 0"}, Posle)
        Assert.True(Uspeh)
        Assert.Contains("EXEC sp_sm_obrnabdog ", Sql.Log())
    End Sub

    <Fact>
    Public Sub CeniPoGrupaSoOznakaDrugaNabavnaIPeriodicenCenovnik()
        Dim Grupi As String = Nothing, Nabavna2 As String = Nothing, Cena As String = Nothing
        ' a-CenGrOrg with Konfig CenGrOrgPoOznaka D, DrBazaSifKup 920001 and Ne902AkoPerCen D
        ' (a-konfigizm): the groups' mark asked first (Z92) leaves only group KNIZ92; butter 920004
        ' shows client 920001's contract price 45 as its second purchase price; its price in KNIZ92
        ' set to 70 replaces that group's price only, and unit 92, where periodic price list 2 holds
        ' the butter, gets no price change.
        Dim Konfig = Sub(Pole As String, Vrednost As String)
                         Sql.VoEkran(Of WTrgP.ObrKonfigIzm)(Poraki, SqlStandIn.Meni("a-konfigizm"),
                             Sub(k)
                                 Vnesi(k, "txtPole", Pole) : Vnesi(k, "txtGolemina", CStr(Math.Max(1, Vrednost.Length))) : Vnesi(k, "txtVrednost", Vrednost) : Vnesi(k, "txtAkcija", "D")
                                 Pritisni(k, "cmdObrabotka")
                             End Sub)
                     End Sub
        Konfig("CenGrOrgPoOznaka", "D") : Konfig("DrBazaSifKup", "920001") : Konfig("Ne902AkoPerCen", "D")
        Try
            Sql.VoEkran(Of Form)(Poraki,
                Sub()
                    Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-CenGrOrg", "", "", "", Nothing, Nothing)
                    Dim Lista = CType(SqlStandIn.Kontrola(m, "lstCenGrOrg"), WTrgP.NasLstEd)
                    Vnesi(m, "txtSifArt", "920004")
                    Application.DoEvents()
                    Grupi = String.Join(",", Enumerable.Range(1, Lista.BrojNaRedici).Select(Function(r) Lista.Pole("grorg", r).Trim()).Where(Function(t) t <> ""))
                    Nabavna2 = SqlStandIn.Kontrola(m, "txtNabCena1").Text
                    Lista.OdiNaRedicaKolona(1, "cena")
                    SqlStandIn.Kontrola(m, "txtCena").Text = "70"
                    ' The row takes the price once the grid goes to another row.
                    Lista.OdiNaRedicaKolona(2, "cena")
                    Pritisni(m, "cmdPotv")
                    Vnesi(m, "txtSifArt", "920004")
                    Application.DoEvents()
                    Cena = Lista.Pole("cena", 1).Trim()
                    m.Close()
                End Sub,
                Sub(d)
                    If TypeOf d Is WTrgP.NorrelorOznGrOrg Then
                        CType(d, WTrgP.NorrelorOznGrOrg).txtOzn.Text = "Z92"
                    ElseIf TypeOf d Is WTrgP.MsgKraj Then
                        Pritisni(d, "KopceDA")
                    ElseIf TypeOf d IsNot WTrgP.MeniKvadr Then
                        Poraki.Add(SqlStandIn.TekstNaPoraka(d))
                    End If
                End Sub)
        Finally
            Konfig("CenGrOrgPoOznaka", "N") : Konfig("DrBazaSifKup", "") : Konfig("Ne902AkoPerCen", "N")
        End Try
        Assert.Empty(Poraki)
        Assert.Equal("KNIZ92", Grupi)
        Assert.Equal("45.00", Nabavna2)
        Assert.Equal("70.00", Cena)
        Dim Log As String = Sql.Log()
        Assert.Contains("EXEC sp_PodigniArt_i_Cen1Kup @Sifra_Art='920004', @Sifra_Kup='920001'", Log)
        Assert.Contains("EXEC sp_BrisiCenGrOrg1GrOrg @Sifra_art='920004', @Sif_GrOrg='KNIZ92'", Log)
        Assert.Contains("EXEC sp_ArtEVoPerCenovnikPoOE @Sifra_Art='920004'", Log)
        Assert.DoesNotContain("EXEC sp_902 @Sifra_oe='92', @Sifra_Art='920004'", Log)
    End Sub
End Class
