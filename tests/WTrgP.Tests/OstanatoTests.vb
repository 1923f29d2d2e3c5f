Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Leftovers: an order from sales and stock (a-podg_narac_prodzal, seed/98z-ostanato.sql's shop 64)
''' and the article list (a-pregart) over a typed code range.
''' </summary>
<Collection("WTrgP")>
Public Class OstanatoTests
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

    ''' <summary>Runs a list screen in the viewer (Pred sets its fields): the rows as Red gives them.</summary>
    Private Function Pregled(Of T As Form)(ByVal Kod As String, ByVal Pred As Action(Of T), ByVal Red As Func(Of DataGridViewRow, String)) As String()
        Dim Rezultat As String() = Nothing
        Sql.VoEkran(Of T)(Poraki, SqlStandIn.Meni(Kod),
            Sub(p)
                If Pred IsNot Nothing Then Pred(p)
                CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
                Dim Viewer As CrystalDecisions.Windows.Forms.CrystalReportViewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
                Rezultat = Viewer.Controls.OfType(Of DataGridView)().First().Rows.Cast(Of DataGridViewRow)().Select(Red).ToArray()
                Izv.Close()
            End Sub)
        Return Rezultat
    End Function

    ''' <summary>The rows of the grid report that is open (those with Kluc filled), columns joined by |; closes it.</summary>
    Private Shared Function Tabela(ByVal Kluc As String, ByVal ParamArray Koloni As String()) As String()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
        Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
        Dim Rez = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of System.Data.DataRowView)().
            Where(Function(r) Not IsDBNull(r(Kluc))).Select(Function(r) String.Join("|", Koloni.Select(Function(k) Convert.ToString(r(k))))).ToArray()
        Izv.Close()
        Return Rez
    End Function

    ' Shop 64 sold 7 T-shirts 640001 in 2024 and holds 2: order 5. By colour and size, only
    ' those with stock: red M sold 3, 2 in stock, order 1 (red L, sold out, is left out).
    <Fact>
    Public Sub NarackaSporedProdazbaIZaliha()
        Dim Bez As String() = Nothing, So As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgEvidF)(Poraki, SqlStandIn.Meni("a-podg_narac_prodzal"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "64")
                Vnesi(p, "txtZOrgEd", "64")
                CType(SqlStandIn.Kontrola(p, "txtOd"), WTrgP.DatumTextBox).Value = New Date(2024, 1, 1)
                CType(SqlStandIn.Kontrola(p, "txtDo"), WTrgP.DatumTextBox).Value = New Date(2024, 12, 31)
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Bez = Tabela("Sifra_Art", "Sifra_Art", "Prodazba", "Zaliha", "Naracka")
                CType(SqlStandIn.Kontrola(p, "chPrikGolBoi"), CheckBox).Checked = True
                CType(SqlStandIn.Kontrola(p, "chSamoSoZal"), CheckBox).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                So = Tabela("Sifra_Art", "Sifra_Art", "Boja", "Golemina", "Prodazba", "Zaliha", "Naracka")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"640001|7|2|5"}, Bez)
        Assert.Equal({"640001|CRVENA|M|3|2|1"}, So)
        Assert.Contains("EXEC sp_Prodazba_Zaliha_ZaNaracka @KoiArt='S', @SoBoiGolemini='N', @Sifra_OE_Prod=64, @Sifra_OE_Zal=64, @Datum_Prod_Od='2024-01-01 00:00:00.000', @Datum_Prod_Do='2024-12-31 00:00:00.000'", Sql.Log())
        Assert.Contains("EXEC sp_Prodazba_Zaliha_ZaNaracka @KoiArt='Z', @SoBoiGolemini='D', @Sifra_OE_Prod=64, @Sifra_OE_Zal=64", Sql.Log())
    End Sub

    ' The range's bounds are article lookups (TugaSifra "KatArt"): a code that is no article (001999)
    ' is refused and keeps the focus, so the screen cannot be left (the hang of the earlier test);
    ' the last article of the range (001002) is taken, and the list shows seed 10's 001001 and 001002.
    <Fact>
    Public Sub ArtikliteVoOpsegSePokazuvaat()
        Dim Odbien As Boolean = False
        Dim Redovi As String() = Pregled(Of WTrgP.PodgArt)("a-pregart",
            Sub(p)
                Vnesi(p, "txtArtOd", "001001")
                Vnesi(p, "txtArtDo", "001999")
                Odbien = SqlStandIn.Kontrola(p, "txtArtDo").Focused
                Vnesi(p, "txtArtDo", "001002")
                Assert.False(SqlStandIn.Kontrola(p, "txtArtDo").Focused)
            End Sub,
            Function(r) r.Cells("Sifra_Art").Value.ToString())
        Assert.True(Odbien)
        Assert.Empty(Poraki)
        Assert.Equal({"001001", "001002"}, Redovi)
        Assert.Contains("EXEC SP_lkpSleden_KatArt @Sifra='001999', @Tabela='KatArt', @Nacin='Tocen'", Sql.Log())
        Assert.Contains("EXEC sp_Katart_Pregled @Od='001001', @Do='001002'", Sql.Log())
    End Sub
End Class
