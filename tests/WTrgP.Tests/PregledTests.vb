Imports System.Data
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The code-table lists under a-pdrugimat: each opens from its menu entry in grid view
''' ("Ekran") and shows the table's stored codes with their names through sp_Matic_Pregled.
''' </summary>
<Collection("WTrgP")>
Public Class PregledTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ' The list's grid view: opens Kod, shows it as a grid and gives its rows as "code name".
    Private Function Pregled(ByVal Kod As String) As String()
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgBezParam)(Poraki, SqlStandIn.Meni(Kod),
            Sub(p)
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                    Select(Function(r) Convert.ToString(r(0)) & " " & Convert.ToString(r(1))).ToArray()
                Izv.Close()
            End Sub)
        Return Redovi
    End Function

    ' Currencies (seed 94), order types (seed 10), packaging (seed 95) and the codes of seed 97:
    ' client levels, cities, regions, account classes, synthetic accounts, account groups, markets
    ' and customs tariff numbers, each a table of its own.
    <Theory>
    <InlineData("a-preg_krslista", "KrsLista", "978 EUR", "840 USD")>
    <InlineData("a-preg_tipnar", "TipNarac", "10 Profaktura", "55 Naracka od kupuvac")>
    <InlineData("a-pr_ambal", "KatAmb", "009501 Gajba plasticna")>
    <InlineData("a-pr_nivo", "Nivo", "97 Maloprodazba")>
    <InlineData("a-preg_grad", "Grad", "9700 Skopje")>
    <InlineData("a-pregregion", "Gregion", "97 Skopski region")>
    <InlineData("a-preg_klas", "Klas", "9 Vonbilansna evidencija")>
    <InlineData("a-preg_sint", "Sint", "970 Vonbilansni sredstva")>
    <InlineData("a-preg_granal", "GrAnal", "97 Vonbilansni")>
    <InlineData("a-pregmark", "Marketi", "000097 Market Karpos")>
    <InlineData("a-preg_cbroevi", "CBroevi", "2201100000 Mineralna voda")>
    Public Sub ListataGiPokazuvaZacuvaniteSifri(ByVal Kod As String, ByVal Tabela As String, ByVal ParamArray Sifri As String())
        Dim Redovi As String() = Pregled(Kod)
        Assert.Empty(Poraki)
        Assert.Subset(New HashSet(Of String)(Redovi), New HashSet(Of String)(Sifri))
        Assert.Contains("EXEC sp_Matic_Pregled @Tabela='" & Tabela, Sql.Log())
    End Sub
End Class
