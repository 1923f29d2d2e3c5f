Imports System.IO
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Report options that the stand-in's procedures accepted and dropped,
''' chosen on their screens as a user does.
''' </summary>
<Collection("WTrgP")>
Public Class ParamOpc9Tests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        Pole.Focus()
        Pole.Text = Tekst
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    ''' <summary>Presses Prikazi with Excel saving into a new folder; the used rows of that workbook, cells joined by spaces.</summary>
    Private Shared Function VoExcel(ByVal Ekran As Form) As String()
        Dim Papka As String = Path.Combine(Path.GetTempPath(), "WTrgP.Tests-p9-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Papka)
        Environment.SetEnvironmentVariable("EXCEL_FOLDER", Papka)
        CType(SqlStandIn.Kontrola(Ekran, "cmdPrikazi"), Button).PerformClick()
        Using k As New ClosedXML.Excel.XLWorkbook(Directory.GetFiles(Papka, "*.xlsx").Single())
            Return k.Worksheet(1).RowsUsed().Select(Function(r) String.Join(" ", r.CellsUsed().Where(Function(c) Not c.HasFormula).Select(Function(c) c.GetString().Trim()).Where(Function(s) s <> ""))).Where(Function(s) s <> "").ToArray()
        End Using
    End Function

    ''' <summary>Chooses Ekran, presses Prikazi and reads the grid's columns Koloni joined by blanks (rows whose first is empty left out); closes it.</summary>
    Private Shared Function Ekran(ByVal Forma As Form, ByVal ParamArray Koloni As String()) As String()
        CType(SqlStandIn.Kontrola(Forma, "btnEkran"), RadioButton).Checked = True
        CType(SqlStandIn.Kontrola(Forma, "cmdPrikazi"), Button).PerformClick()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
        Dim Rezultat As String() = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of System.Data.DataRowView)().
            Where(Function(r) Convert.ToString(r(Koloni(0))).Trim() <> "").
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) If(TypeOf r(k) Is Decimal OrElse TypeOf r(k) Is Double, CDec(r(k)).ToString("0.##"), Convert.ToString(r(k)).Trim())))).ToArray()
        Izv.Close()
        Return Rezultat
    End Function

    ' a-sol, unit 57, March 2024 (seed/98s-sttizv.sql): chocolate of hierarchy 5711 to Market 57 and
    ' sweets of 5712 to Diskont 57; "alt. ime" ticked shows the hierarchies' and articles' alternative names.
    <Fact>
    Public Sub SoldSoAlternativniIminja()
        Dim Bez As String() = Nothing, So As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgSalesToTrade)(Poraki, SqlStandIn.Meni("a-sol"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "57")
                CType(SqlStandIn.Kontrola(p, "txtOd"), WTrgP.DatumTextBox).Value = New Date(2024, 3, 1)
                CType(SqlStandIn.Kontrola(p, "txtDo"), WTrgP.DatumTextBox).Value = New Date(2024, 3, 31)
                CType(SqlStandIn.Kontrola(p, "optKolic"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "chAltIme"), CheckBox).Checked = False
                Bez = VoExcel(p)
                CType(SqlStandIn.Kontrola(p, "chAltIme"), CheckBox).Checked = True
                So = VoExcel(p)
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"5711 Cokoladni 57 57001 Cokolado 57 20", "5712 Bonboni 57 57002 Bonboni 57 60"}, Bez.Skip(4).ToArray())
        Assert.Equal({"5711 Chocolate 57 57001 Chocolate bar 57 20", "5712 Candies 57 57002 Candies 57 60"}, So.Skip(4).ToArray())
        Assert.Contains("@Koi_Iminja='A'", Sql.Log())
    End Sub
    ' a-proizv_spec_pak, articles 250001 to 250002 (seed/99zz-param9.sql): the brand, the brand group
    ' and the article marks keep their articles' packaging.
    <Fact>
    Public Sub SpecifikacijaNaPakuvanjePoBrendIOznaki()
        Dim Site As String() = Nothing, Brend As String() = Nothing, Grupa As String() = Nothing, Oznaka As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgPrKatSpecPakuv)(Poraki, SqlStandIn.Meni("a-proizv_spec_pak"),
            Sub(p)
                Vnesi(p, "txtArtOd", "250001")
                Vnesi(p, "txtArtDo", "250002")
                Site = Ekran(p, "Sifra_Art")
                Vnesi(p, "txtBrandOd", "26")
                Brend = Ekran(p, "Sifra_Art")
                Vnesi(p, "txtBrandOd", "")
                Vnesi(p, "txtZBrand", "25")
                Grupa = Ekran(p, "Sifra_Art")
                Vnesi(p, "txtZBrand", "")
                Vnesi(p, "txtDrugo7", "25")
                Oznaka = Ekran(p, "Sifra_Art")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"250001", "250002"}, Site)
        Assert.Equal({"250002"}, Brend)
        Assert.Equal({"250001"}, Grupa)
        Assert.Equal({"250002"}, Oznaka)
    End Sub
    ' a-preg_sost_GR, bread 003001's recipe R1 (of 1.12.2026: the period, from 1.1 of this year
    ' unless typed, is typed from 1.1.2026) at the last purchase price in unit 1: "cena so danok"
    ' adds each material's tax to its price and value.
    <Fact>
    Public Sub RecepturaSoDanok()
        Dim Bez As String() = Nothing, So As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgSostavGR)(Poraki, SqlStandIn.Meni("a-preg_sost_GR"),
            Sub(p)
                Vnesi(p, "txtArt", "003001")
                CType(SqlStandIn.Kontrola(p, "txtOd"), WTrgP.DatumTextBox).Value = New Date(2026, 1, 1)
                Vnesi(p, "txtKontrSer", "R1")
                CType(SqlStandIn.Kontrola(p, "optPoslNab"), RadioButton).Checked = True
                Vnesi(p, "txtSifOE", "1")
                CType(SqlStandIn.Kontrola(p, "chSoDanok"), CheckBox).Checked = False
                Bez = Ekran(p, "Sifra_Sur", "Cena", "Iznos")
                CType(SqlStandIn.Kontrola(p, "chSoDanok"), CheckBox).Checked = True
                So = Ekran(p, "Sifra_Sur", "Cena", "Iznos")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"001001 38.5 2310", "001002 45 90"}, Bez)
        ' 5 % tax on flour and sugar.
        Assert.Equal({"001001 40.43 2425.5", "001002 47.25 94.5"}, So)
    End Sub
    ' a-kusok_visok_popis, unit 25's count of 30.11.2026 (seed/99zz-param9.sql): the location keeps
    ' its articles, with "kontra" the others.
    <Fact>
    Public Sub KusokVisokPoLokacija()
        Dim Site As String() = Nothing, NaLok As String() = Nothing, Kontra As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgPopis)(Poraki, SqlStandIn.Meni("a-kusok_visok_popis"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "25")
                CType(SqlStandIn.Kontrola(p, "txtOd"), WTrgP.DatumTextBox).Value = New Date(2026, 11, 30)
                Site = Ekran(p, "Sifra_Art", "Popis", "KnigSost")
                Vnesi(p, "txtLok", "L25")
                NaLok = Ekran(p, "Sifra_Art", "Popis", "KnigSost")
                CType(SqlStandIn.Kontrola(p, "chLok"), CheckBox).Checked = True
                Kontra = Ekran(p, "Sifra_Art", "Popis", "KnigSost")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"250001 9 10", "250002 6 5"}, Site)
        Assert.Equal({"250001 9 10"}, NaLok)
        Assert.Equal({"250002 6 5"}, Kontra)
    End Sub
End Class
