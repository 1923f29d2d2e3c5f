Imports System.Data
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The service work orders' consumption by article (a-potr-servis "po artikli",
''' sp_Specif_RabNal_Servis_Tros) and the projects' review by article (a-preglproekti,
''' sp_proekt_pregl_art), over unit 72's orders, project and documents (seed/98zh-servproekt.sql).
''' </summary>
<Collection("WTrgP")>
Public Class ServProektTests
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

    ''' <summary>The last grid report window shown.</summary>
    Private Shared Function Pregled() As WTrgP.IzvPreglOpst
        Return Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
    End Function

    ''' <summary>The rows of a grid report window, as the given columns joined by spaces (numbers without trailing zeros).</summary>
    Private Shared Function RedoviNaPregled(ByVal Izv As WTrgP.IzvPreglOpst, ByVal ParamArray Koloni As String()) As String()
        Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
        Return CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Convert.ToString(r(k))))).Where(Function(r) Not r.StartsWith(" ")).
            Select(Function(r) Text.RegularExpressions.Regex.Replace(r, "\.0+(?= |$)", "")).ToArray()
    End Function

    Private Shared Sub ZatvoriPregledi()
        For Each f As Form In Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().ToList()
            f.Close()
        Next
    End Sub

    <Fact>
    Public Sub PotrosokPoArtikli()
        Dim Redovi As String() = Nothing, Karta As String() = Nothing
        ' a-potr-servis "po artikli": in 2024 unit 72's orders 2 and 3 used 2 + 3 filters 72001 at 100 and 110
        ' (530, 106 on average) and a belt 72002 at 30; order 1 of 2023 stays out. The filters' row picked
        ' opens their consumption card over the same period.
        Sql.VoEkran(Of WTrgP.PodgPreglServis)(Poraki, SqlStandIn.Meni("a-potr-servis"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "72")
                CType(SqlStandIn.Kontrola(p, "txtDo"), DateTimePicker).Value = New Date(2024, 12, 31)
                CType(SqlStandIn.Kontrola(p, "txtOd"), DateTimePicker).Value = New Date(2024, 1, 1)
                CType(SqlStandIn.Kontrola(p, "chSpecif"), CheckBox).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Dim Spec As WTrgP.IzvPreglOpst = Pregled()
                Redovi = RedoviNaPregled(Spec, "Sifra_Art", "ImeArt", "Izlez", "Cena", "Iznos")
                GetType(WTrgP.IzvPreglOpst).GetMethod("TojNestoIzbra", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Spec, {0, "Sifra_Art"})
                If Pregled() IsNot Spec Then Karta = RedoviNaPregled(Pregled(), "Broj_RabN", "Sifra_Art", "Izlez", "Cena", "Iznos")
                ZatvoriPregledi()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"72001 Filter 72 5 106 530", "72002 Remen 72 1 30 30"}, Redovi)
        Assert.Equal({"2 72001 2 100 200", "3 72001 3 110 330"}, Karta)
        Assert.Contains("EXEC sp_Specif_RabNal_Servis_Tros @Sifra_Art=NULL, @KontrSer=NULL, @Sifra_Oe=72", Sql.Log())
        Assert.Contains("EXEC sp_Kartica_Art_RabNal_Servis_Tros @Sifra_Art='72001', @KontrSer=NULL, @Sifra_Oe=NULL", Sql.Log())
    End Sub

    <Fact>
    Public Sub ProektPoArtikli()
        Dim Redovi As String() = Nothing
        ' a-preglproekti by articles: project 007200's receipts 72/20/1 (2 filters at 100, 4 belts at 30) and
        ' 72/20/2 (a filter at 105), one row per item, by article.
        Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-preglproekti"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "72")
                Vnesi(p, "txtProekt", "007200")
                CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = True
                CType(SqlStandIn.Kontrola(p, "optPoArtikli"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Redovi = RedoviNaPregled(Pregled(), "Sifra_Art", "FraNar", "Sifra_Dok", "Broj_Dok", "Kolic", "Cena", "Iznos")
                ZatvoriPregledi()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"72001 F 20 1 2 100 200", "72001 F 20 2 1 105 105", "72002 F 20 1 4 30 120"}, Redovi)
        Assert.Contains("EXEC sp_proekt_pregl_art @Sifra_OE='72', @Broj_Proekt=7200", Sql.Log())
    End Sub
End Class
