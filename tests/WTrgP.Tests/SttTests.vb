Imports System.IO
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Management reports of MeniDod50 typed into their screens as a user does, against
''' unit 51's stock and sales of March 2023 (seed/98m-stt.sql).
''' </summary>
<Collection("WTrgP")>
Public Class SttTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)
    Private ReadOnly Papka As String = Path.Combine(Path.GetTempPath(), "WTrgP.Tests-stt-" & Guid.NewGuid().ToString("N"))

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
        Directory.CreateDirectory(Papka)
    End Sub

    ''' <summary>Types Tekst into a field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        Pole.Focus()
        Pole.Text = Tekst
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    Private Shared Sub Datum(ByVal Ekran As Form, ByVal Ime As String, ByVal Vrednost As Date)
        CType(SqlStandIn.Kontrola(Ekran, Ime), WTrgP.DatumTextBox).Value = Vrednost
    End Sub

    ''' <summary>The used rows of the single workbook Excel showed, cells joined by spaces (formulas left out).</summary>
    Private Function Kniga() As String()
        Using k As New ClosedXML.Excel.XLWorkbook(Directory.GetFiles(Papka, "*.xlsx").Single())
            Return k.Worksheet(1).RowsUsed().Select(Function(r) String.Join(" ", r.CellsUsed().Where(Function(c) Not c.HasFormula).Select(Function(c) c.GetString().Trim()).Where(Function(s) s <> ""))).Where(Function(s) s <> "").ToArray()
        End Using
    End Function

    <Fact>
    Public Sub OutOfStockIKriticnaZaliha()
        ' a-outof: unit 51, 1.-31.3.2023: sugar sold out on 15.03 heads the out-of-stock list; flour
        ' (30 left, 13 days at March's rate) is critical, not out. Excel is shown after the first
        ' list, so the saved workbook holds that list (Excel turns the code into the number 1002).
        Environment.SetEnvironmentVariable("EXCEL_FOLDER", Papka)
        Sql.VoEkran(Of WTrgP.PodgOutOf)(Poraki, SqlStandIn.Meni("a-outof"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "51")
                Datum(p, "txtOd", New Date(2023, 3, 1))
                Datum(p, "txtDo", New Date(2023, 3, 31))
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
            End Sub)
        Assert.Empty(Poraki)
        Dim Redovi As String() = Kniga()
        Assert.Contains("OUT OF STOCKLIST - TELNEVEX PRODUCTS", Redovi)
        Assert.Equal("1002 Secer kristal 1kg 2023-03-15", Redovi.Last())
        Assert.DoesNotContain(Redovi, Function(r) r.Contains("Brasno") OrElse r.Contains("Sok"))
        Assert.Contains("EXEC sp_Zaliha_KriticnaZaliha @Sifra_OE=51", Sql.Log())
    End Sub

    <Fact>
    Public Sub OutOfStockSamoZaPodgrupata()
        ' a-outof for unit 51 in March 2023 with subgroup 000001 (flour and sugar): the subgroup
        ' typed on the screen reaches the procedure, and sugar still heads the list.
        Environment.SetEnvironmentVariable("EXCEL_FOLDER", Papka)
        Sql.VoEkran(Of WTrgP.PodgOutOf)(Poraki, SqlStandIn.Meni("a-outof"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "51")
                Datum(p, "txtOd", New Date(2023, 3, 1))
                Datum(p, "txtDo", New Date(2023, 3, 31))
                Vnesi(p, "txtPodg", "000001")
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("1002 Secer kristal 1kg 2023-03-15", Kniga().Last())
        Assert.Contains("@Sifra_Podg='000001'", Sql.Log())
    End Sub

    <Fact>
    Public Sub ProdazbaPoTipKupuvacIHierarhija()
        ' a-mes_trade: unit 51, quantities up to 31.3.2023: flour and sugar (subgroup 000001) to
        ' type T51 40 in March, 45 since January, 5 in March 2022; to type M 80; juice 10 to T51.
        Environment.SetEnvironmentVariable("EXCEL_FOLDER", Papka)
        Sql.VoEkran(Of WTrgP.PodgSalesToTrade)(Poraki, SqlStandIn.Meni("a-mes_trade"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "51")
                Datum(p, "txtOd", New Date(2023, 3, 31))
                CType(SqlStandIn.Kontrola(p, "optKolic"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
            End Sub)
        Assert.Empty(Poraki)
        Dim Redovi As String() = Kniga()
        ' Columns Maloprodazba (M) and Trgovija 51; a row per subgroup (Excel shows 000001 as 1):
        ' March 2022 and since 1.1.2022, then March 2023 and since 1.1.2023.
        Assert.Contains("Maloprodazba Trgovija 51 TOTAL Maloprodazba Trgovija 51 TOTAL", Redovi)
        Assert.Equal({"1 Brasno i secer 0 5 0 5", "1 Brasno i secer 80 40 80 45", "2 Sokovi 10 10"},
                     Redovi.Where(Function(r) r.StartsWith("1 Brasno i secer 0 5") OrElse r.StartsWith("1 Brasno i secer 80") OrElse r.StartsWith("2 Sokovi 10")).ToArray())
        Assert.Contains("@PrikaziSto='K'", Sql.Log())
        Assert.Contains("@KojIzv='T'", Sql.Log())
    End Sub

    <Fact>
    Public Sub ProdazbaPoKanaliIHierarhija()
        ' a-mes_kanali: unit 51, quantities up to 31.3.2023 by the buyer's kind: 000512
        ' (Golemoprodazba) 80 of subgroup 000001, 000511 (Maloprodazba) 40 and 10 of juice.
        Environment.SetEnvironmentVariable("EXCEL_FOLDER", Papka)
        Sql.VoEkran(Of WTrgP.PodgSalesToTrade)(Poraki, SqlStandIn.Meni("a-mes_kanali"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "51")
                Datum(p, "txtOd", New Date(2023, 3, 31))
                CType(SqlStandIn.Kontrola(p, "optKolic"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
            End Sub)
        Assert.Empty(Poraki)
        Dim Redovi As String() = Kniga()
        ' Each subgroup's row, then its group's (summed by formulas): March 2022/2023 and since 1.1.
        Assert.Contains("Golemoprodazba Maloprodazba TOTAL Golemoprodazba Maloprodazba TOTAL", Redovi)
        Assert.Equal({"1 Brasno i secer 0 5 0 5", "1 Prehrana", "2 Sokovi 0 0", "2 Pijaloci", "1 Brasno i secer 80 40 80 45", "1 Prehrana", "2 Sokovi 10 10"},
                     Redovi.Skip(5).Take(9).Where(Function(r) Not r.StartsWith("Category") AndAlso Not r.StartsWith("Golemo")).ToArray())
        Assert.Contains("@KojIzv='K'", Sql.Log())
    End Sub

    <Fact>
    Public Sub SoldDistribucijaNaTopArtikli()
        ' a-sol: unit 51, 1.-31.3.2023, the 2 best sold articles of March: flour to both buyers
        ' (40 and 30), sugar to 000512 (50); juice (10) is not among them.
        Environment.SetEnvironmentVariable("EXCEL_FOLDER", Papka)
        Sql.VoEkran(Of WTrgP.PodgSalesToTrade)(Poraki, SqlStandIn.Meni("a-sol"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "51")
                Datum(p, "txtOd", New Date(2023, 3, 1))
                Datum(p, "txtDo", New Date(2023, 3, 31))
                SqlStandIn.Kontrola(p, "txtTopN").Text = "2"
                Datum(p, "txtOdTopN", New Date(2023, 3, 1))
                Datum(p, "txtDoTopN", New Date(2023, 3, 31))
                CType(SqlStandIn.Kontrola(p, "optKolic"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
            End Sub)
        Assert.Empty(Poraki)
        Dim Redovi As String() = Kniga()
        ' A column per buyer; a row per subgroup and article (Excel shows the codes as numbers).
        Assert.Contains("Market 51 Veletrgovija 51", Redovi(2))
        Assert.Equal({"1 Brasno i secer 1001 Brasno T-400 1kg 40 30", "1 Brasno i secer 1002 Secer kristal 1kg 50"}, Redovi.Skip(4).ToArray())
        Assert.Contains("@KojIzv='P'", Sql.Log())
        Assert.Contains("@TopKolku=2", Sql.Log())
    End Sub

    <Fact>
    Public Sub ProdazbaPoRegioni()
        ' a-mes_area: unit 51, quantities up to 31.3.2023 by the buyer's region: R52 (000512) 80,
        ' R51 (000511) 40 of subgroup 000001 and 10 of juice.
        Environment.SetEnvironmentVariable("EXCEL_FOLDER", Papka)
        Sql.VoEkran(Of WTrgP.PodgSalesToTrade)(Poraki, SqlStandIn.Meni("a-mes_area"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "51")
                Datum(p, "txtOd", New Date(2023, 3, 31))
                CType(SqlStandIn.Kontrola(p, "optKolic"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
            End Sub)
        Assert.Empty(Poraki)
        Dim Redovi As String() = Kniga()
        Assert.Contains("Region 51 Sever Region 51 Jug TOTAL Region 51 Sever Region 51 Jug TOTAL", Redovi)
        Assert.Contains("1 Brasno i secer 5 0 5 0", Redovi)
        Assert.Contains("1 Brasno i secer 40 80 45 80", Redovi)
        Assert.Contains("@KojIzv='R'", Sql.Log())
    End Sub
End Class
