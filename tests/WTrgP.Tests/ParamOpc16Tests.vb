Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Report options that the screen sends and the stand-in's procedure used to drop,
''' chosen as a user does. The rows are seed/99zz-param16.sql's: unit 33's invoices of March 2033.
''' </summary>
<Collection("WTrgP")>
Public Class ParamOpc16Tests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Types Tekst into a field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        If TypeOf Pole Is DateTimePicker Then
            CType(Pole, DateTimePicker).Value = Date.Parse(Tekst)
            Return
        ElseIf TypeOf Pole Is WTrgP.DatumTextBox Then
            CType(Pole, WTrgP.DatumTextBox).Value = Date.Parse(Tekst)
            Return
        End If
        Pole.Focus()
        Pole.Text = Tekst
        Ekran.SelectNextControl(Pole, True, True, True, True)
        Application.DoEvents()
    End Sub

    ''' <summary>Ticks (or clears) a check box.</summary>
    Private Shared Sub Stikliraj(ByVal Ekran As Form, ByVal Ime As String, ByVal Vklucen As Boolean)
        CType(SqlStandIn.Kontrola(Ekran, Ime), CheckBox).Checked = Vklucen
        Application.DoEvents()
    End Sub

    ''' <summary>Ticks (or clears) the item of code Kod in a checked list.</summary>
    Private Shared Sub Cekiraj(ByVal Ekran As Form, ByVal Lista As String, ByVal Kod As String, Optional ByVal Vklucen As Boolean = True)
        Dim l = CType(SqlStandIn.Kontrola(Ekran, Lista), CheckedListBox)
        Dim i As Integer = Enumerable.Range(0, l.Items.Count).First(Function(k) CType(l.Items(k), WTrgP.ArrListBox).getKod.Trim() = Kod)
        l.SetItemChecked(i, Vklucen)
        Application.DoEvents()
    End Sub

    Private Shared Function Tekst(ByVal Vrednost As Object) As String
        If TypeOf Vrednost Is Decimal OrElse TypeOf Vrednost Is Double Then Return CDec(Vrednost).ToString("0.##")
        Return Convert.ToString(Vrednost).Trim()
    End Function

    ''' <summary>
    ''' Chooses Preview, presses Prikazi and reads the given table of the viewer it opened (Procedura:
    ''' the main one or a sub-report's): the given columns of each row joined by blanks; closes it.
    ''' </summary>
    Private Shared Function VoPregled(ByVal Ekran As Form, ByVal Procedura As String, ByVal ParamArray Koloni As String()) As String()
        CType(SqlStandIn.Kontrola(Ekran, "btnPreview"), RadioButton).Checked = True
        CType(SqlStandIn.Kontrola(Ekran, "cmdPrikazi"), Button).PerformClick()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Viewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
        Viewer.ShowNthPage(Izv.dsTek.Tables.IndexOf(Procedura) + 1)
        Dim Rezultat As String() = Viewer.Controls.OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().
            Where(Function(r) Not r.IsNewRow AndAlso Tekst(r.Cells(Koloni(0)).Value) <> "").
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Tekst(r.Cells(k).Value)))).ToArray()
        Izv.Close()
        Return Rezultat
    End Function

    ''' <summary>The review grid the screen opened, its rows as the given columns joined by "|" (closed after reading).</summary>
    Private Shared Function Izvestaj(ByVal ParamArray Koloni As String()) As String()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
        Dim Redovi As String() = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of System.Data.DataRowView)().
            Select(Function(r) String.Join("|", Koloni.Select(Function(k) Tekst(r(k))))).Where(Function(r) Not r.StartsWith("|")).ToArray()
        Izv.Close()
        Return Redovi
    End Function

    ' a-prod_obj_brojn for unit 33 in March 2033: each article once; article mark Drugo1 33 keeps
    ' 033001, client mark 33 (003301) 033001 and 033003, town G33 (003302) 033002, location L33 033003,
    ' brand 33 033002; "Razbij" counts 033003 as its 033001 and 033002; by entry date (33/10/2 was
    ' entered in April) 33/10/1's 033001 and 033003.
    <Fact>
    Public Sub ProdazbaPoBrojNaObjektiPoOznakiGradLokacijaBrendSostavIDatumVnes()
        Dim Site, Drugo, Klasa, Grad, Lok, Brend, Razbij, DatVnes As String()
        Dim Proc As String = "sp_ProdPoKomObj"
        Dim Koloni As String() = {"Sifra_Art", "BrojObj", "Kolic", "Iznos"}
        Sql.VoEkran(Of WTrgP.PodgProdPoObj)(Poraki, SqlStandIn.Meni("a-prod_obj_brojn"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "33")
                Vnesi(p, "txtOd", "2033-03-01")
                Vnesi(p, "txtDo", "2033-03-31")
                Site = VoPregled(p, Proc, Koloni)
                Vnesi(p, "txtDrugo1", "33")
                Drugo = VoPregled(p, Proc, Koloni)
                Vnesi(p, "txtDrugo1", "")
                Vnesi(p, "txtPod1", "33")
                Klasa = VoPregled(p, Proc, Koloni)
                Vnesi(p, "txtPod1", "")
                Cekiraj(p, "lstGradovi", "G33")
                Grad = VoPregled(p, Proc, Koloni)
                Cekiraj(p, "lstGradovi", "G33", False)
                Vnesi(p, "txtLok", "L33")
                Lok = VoPregled(p, Proc, Koloni)
                Vnesi(p, "txtLok", "")
                Vnesi(p, "txtBrandOd", "33")
                Brend = VoPregled(p, Proc, Koloni)
                Vnesi(p, "txtBrandOd", "")
                Stikliraj(p, "chRazbij", True)
                Razbij = VoPregled(p, Proc, Koloni)
                Stikliraj(p, "chRazbij", False)
                Stikliraj(p, "chDatVnes", True)
                DatVnes = VoPregled(p, Proc, Koloni)
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"033001 1 2 200", "033002 1 3 30", "033003 1 2 100"}, Site)
        Assert.Equal({"033001 1 2 200"}, Drugo)
        Assert.Equal({"033001 1 2 200", "033003 1 2 100"}, Klasa)
        Assert.Equal({"033002 1 3 30"}, Grad)
        Assert.Equal({"033003 1 2 100"}, Lok)
        Assert.Equal({"033002 1 3 30"}, Brend)
        Assert.Equal({"033001 1 4 250", "033002 2 5 80"}, Razbij)
        Assert.Equal({"033001 1 2 200", "033003 1 2 100"}, DatVnes)
    End Sub

    ' a-prod_obj_brojn: the client mark 33 (003301) is typed into the client subdivision field the
    ' screen shows, and keeps 033001 and 033003.
    <Fact>
    Public Sub ProdazbaPoBrojNaObjektiPoOznakaNaKupuvacotOdEkranot()
        Dim Klasa As String() = Nothing
        Dim NaEkranot As Boolean = False
        Sql.VoEkran(Of WTrgP.PodgProdPoObj)(Poraki, SqlStandIn.Meni("a-prod_obj_brojn"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "33")
                Vnesi(p, "txtOd", "2033-03-01")
                Vnesi(p, "txtDo", "2033-03-31")
                NaEkranot = SqlStandIn.Kontrola(p, "txtPod1").FindForm() Is p
                Vnesi(p, "txtPod1", "33")
                Klasa = VoPregled(p, "sp_ProdPoKomObj", "Sifra_Art", "BrojObj", "Kolic", "Iznos")
            End Sub)
        Assert.Empty(Poraki)
        Assert.True(NaEkranot)
        Assert.Equal({"033001 1 2 200", "033003 1 2 100"}, Klasa)
    End Sub
    ' a-promcenaproc for unit group GR33 (no unit): 10 % more on 033001 (100 to 110), kept as a price
    ' change of unit 33, which a-izv_prom_ceni for unit 33 lists with the unit's stock (-2: two sold).
    <Fact>
    Public Sub PromenaNaCeniVoProcentZaGrupaNaOrgEd()
        Dim Promeni As String() = Nothing
        Sql.VoEkran(Of WTrgP.ObrPromCenaProc)(Poraki, SqlStandIn.Meni("a-promcenaproc"),
            Sub(e)
                Vnesi(e, "txtGOrgEd", "GR33")
                Vnesi(e, "txtSifArtOd", "033001")
                Vnesi(e, "txtSifArtDo", "033001")
                Vnesi(e, "txtProcent", "10")
                CType(SqlStandIn.Kontrola(e, "cmdObrabotka"), Button).PerformClick()
                Application.DoEvents()
            End Sub)
        Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-izv_prom_ceni"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "33")
                Stikliraj(p, "chSite", True)
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Promeni = Izvestaj("Sifra_Art", "Kolic", "PocetnaCena", "KrajnaCena")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"033001|-2|100|110"}, Promeni)
    End Sub
    ' a-promtar for the output ledger ("I") without "Stavki", unit 33 in March 2033: 33/10/1 and 33/10/2
    ' (300 and 30 at 5 %), in the sums and in "Podelba 1"; with the journal dates of March only
    ' 33/10/1, whose journal 33/1 is of 10.3 (33/10/2's 33/2 is of 10.4).
    <Fact>
    Public Sub PrometPoTarifiPoDatumNaNalog()
        Dim Site, SitePod, Mart, MartPod As String()
        Sql.VoEkran(Of WTrgP.PodgPromTar)(Poraki, SqlStandIn.Meni("a-promtar"),
            Sub(p)
                Vnesi(p, "txtKniga", "I")
                Vnesi(p, "txtOrgEd", "33")
                Vnesi(p, "txtOd", "2033-03-01")
                Vnesi(p, "txtDo", "2033-03-31")
                Stikliraj(p, "chStavki", False)
                Stikliraj(p, "chSubRPod1", True)
                Site = VoPregled(p, "sp_PrometTarifiSum", "POsn", "BrDok", "Iznos")
                SitePod = VoPregled(p, "sp_Promet_Tarifi_Podelba1", "POsn", "BrDok", "Iznos")
                Vnesi(p, "txtDatNalOd", "2033-03-01")
                Vnesi(p, "txtDatNalDo", "2033-03-31")
                Stikliraj(p, "chSite1", False)
                Mart = VoPregled(p, "sp_PrometTarifiSum", "POsn", "BrDok", "Iznos")
                MartPod = VoPregled(p, "sp_Promet_Tarifi_Podelba1", "POsn", "BrDok", "Iznos")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"5 2 330"}, Site)
        Assert.Equal({"5 2 330"}, SitePod)
        Assert.Equal({"5 1 300"}, Mart)
        Assert.Equal({"5 1 300"}, MartPod)
    End Sub
    ' a-ceni_otst for unit 33, closed in May 2033: order 33/1's products 033004 and 033005 taken in at 60
    ' and 6 against 25 apiece of material; with the products' mark Drugo1 33 only 033004.
    <Fact>
    Public Sub OtstapuvanjeNaCeniPoOznakaNaProizvod()
        Dim Site, Drugo As String()
        Sql.VoEkran(Of WTrgP.PodgKaloRazl)(Poraki, SqlStandIn.Meni("a-ceni_otst"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "33")
                Vnesi(p, "txtOd", "2033-05-01")
                Vnesi(p, "txtDo", "2033-05-31")
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Site = Izvestaj("Sifra_Art", "Kolic", "Cena", "CenaPresm", "Razlika")
                Vnesi(p, "txtDrugo1", "33")
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Drugo = Izvestaj("Sifra_Art", "Kolic", "Cena", "CenaPresm", "Razlika")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"033004|2|60|25|35", "033005|2|6|25|-19"}, Site)
        Assert.Equal({"033004|2|60|25|35"}, Drugo)
    End Sub
End Class
