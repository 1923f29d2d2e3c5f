Imports System.Data
Imports System.Windows.Forms
Imports CrystalDecisions.Windows.Forms
Imports Xunit

''' <summary>
''' The choices of the material reports' screens (IzvMater*) that called a procedure the stand-in
''' lacked: each screen opened from its menu code, the filters typed, the option chosen, then
''' "Ekran" (grid) or "Preview" (viewer) and Prikazi; the rows read back from the report window.
''' The rows come from seed/99c-izvmater.sql (unit 88, article 880001, client 008801).
''' </summary>
<Collection("WTrgP")>
Public Class IzvMaterOpcTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Types a value into a field as a user does, moving the focus on so it is taken.</summary>
    Private Shared Sub Vnesi(ByVal p As Form, ByVal Ime As String, ByVal Vrednost As String)
        Dim c As Control = SqlStandIn.Kontrola(p, Ime)
        c.Focus()
        c.Text = Vrednost
        p.SelectNextControl(c, True, True, True, True)
    End Sub

    Private Shared Sub Stikliraj(ByVal p As Form, ByVal Ime As String, ByVal Da As Boolean)
        Dim c As Control = SqlStandIn.Kontrola(p, Ime)
        If TypeOf c Is RadioButton Then CType(c, RadioButton).Checked = Da Else CType(c, CheckBox).Checked = Da
    End Sub

    ''' <summary>Presses Prikazi with "Ekran" (grid) or "Preview" (viewer) chosen.</summary>
    Private Shared Sub Prikazi(ByVal p As Form, ByVal VoTabela As Boolean)
        CType(SqlStandIn.Kontrola(p, If(VoTabela, "btnEkran", "btnPreview")), RadioButton).Checked = True
        CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
    End Sub

    ''' <summary>The report window Prikazi opened.</summary>
    Private Shared Function Izvestaj() As WTrgP.IzvPreglOpst
        Return Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
    End Function

    ''' <summary>The grid's rows ("Ekran"), total rows left out: the given columns joined; the window is closed.</summary>
    Private Shared Function VoTabela(ParamArray Koloni() As String) As String()
        Dim Izv As WTrgP.IzvPreglOpst = Izvestaj()
        Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
        Dim Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().ToList()
        Izv.Close()
        Return Redovi.Where(Function(r) Not IsDBNull(r(Koloni(0)))).
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Convert.ToString(r(k))))).ToArray()
    End Function

    ''' <summary>
    ''' The viewer's rows ("Preview") on every page (one page a table: the report's, then its
    ''' subreports') that has the given columns, joined; the window is closed.
    ''' </summary>
    Private Shared Function VoPregled(ParamArray Koloni() As String) As String()
        Dim Izv As WTrgP.IzvPreglOpst = Izvestaj()
        Dim Pregled As CrystalReportViewer = Izv.Controls.OfType(Of CrystalReportViewer)().Single()
        Dim Rez As New List(Of String)
        Dim Strana As Integer = 1
        Do
            Pregled.ShowNthPage(Strana)
            If Pregled.GetCurrentPageNumber() <> Strana Then Exit Do
            Dim Mreza As DataGridView = Pregled.Controls.OfType(Of DataGridView)().Single()
            If Koloni.All(Function(k) Mreza.Columns.Contains(k)) Then
                Rez.AddRange(Mreza.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).
                             Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Convert.ToString(r.Cells(k).Value)))))
            End If
            Strana += 1
        Loop
        Izv.Close()
        Return Rez.ToArray()
    End Function

    ''' <summary>How many times the stand-in has answered 2812 so far.</summary>
    Private Function Neuspesni() As Integer
        Return Sql.Log().Split({vbLf}, StringSplitOptions.None).Count(Function(l) l.Contains("error 2812"))
    End Function

    ''' <summary>
    ''' a-kartart, the item card of 880001 in unit 88: "Pofaktnar" lists the order with what was
    ''' invoiced on it; "Razlceni" adds the price change of 2026-10-20 as a subreport; "Metg" (at
    ''' purchase prices) the financial difference of 2026-10-25, with its 18 % tax ("So danok" is on).
    ''' </summary>
    <Fact>
    Public Sub KarticaArtiklPoNarackiRazlikiIMetg()
        Dim PoNar As String() = Nothing, Razl As String() = Nothing, Fin As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Sql.VoEkran(Of WTrgP.PodgKartArt)(Poraki, SqlStandIn.Meni("a-kartart"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "88")
                Vnesi(p, "txtArt", "880001")
                Stikliraj(p, "chPoFaktNar", True)
                Prikazi(p, True)
                PoNar = VoTabela("Broj_Nar", "Sifra_Kup", "Naracano", "Fakturirano", "Ostanato")
                Stikliraj(p, "chPoFaktNar", False)
                Stikliraj(p, "chRazCeni", True)
                Prikazi(p, False)
                Razl = VoPregled("Sifra_Razl", "Broj_Razl", "Razlika")
                Stikliraj(p, "chRazCeni", False)
                Stikliraj(p, "optMetg", True)
                Prikazi(p, False)
                Fin = VoPregled("Broj_RazlFin", "Vr_Vlez")
            End Sub)

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Equal({"8801 008801 6.0000 4 2"}, PoNar)
        Assert.Equal({"902 8801 60"}, Razl)
        Assert.Equal({"8801 14.16"}, Fin)
    End Sub

    ''' <summary>
    ''' a-tekzal in unit 88: "Razbij" counts the 3 sets 880002 as their 6 pieces of 880001 (8 of its
    ''' own); "Ceni na datum" gives the stock on the day; without "Stavki" the stock sums per subgroup.
    ''' </summary>
    <Fact>
    Public Sub TekovnaZalihaRazbienaNaDatumIBezStavki()
        Dim Razb As String() = Nothing, NaDatum As String() = Nothing, Sum As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Sql.VoEkran(Of WTrgP.PodgZalPoOE)(Poraki, SqlStandIn.Meni("a-tekzal"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "88")
                Stikliraj(p, "chRazbij", True)
                Prikazi(p, True)
                Razb = VoTabela("Sifra_Art", "Zaliha")
                Stikliraj(p, "chRazbij", False)
                Stikliraj(p, "chNaBaranDatum", True)
                Prikazi(p, True)
                NaDatum = VoTabela("Sifra_Art", "Zaliha")
                Stikliraj(p, "chNaBaranDatum", False)
                Stikliraj(p, "chStavki", False)
                Prikazi(p, True)
                Sum = VoTabela("Sifra_Podg", "BrArt", "Zaliha")
            End Sub)

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Equal({"880001 14", "880003 -1", "880009 -5"}, Razb)
        Assert.Equal({"880001 8", "880002 3", "880003 -1", "880009 -5"}, NaDatum)
        Assert.Equal({"000001 4 5"}, Sum)
    End Sub

    ''' <summary>
    ''' a-analmatdok in unit 88: "Zbirno" sums the documents per type; "Po art" adds the subgroup
    ''' subreport; "Meni fin razl" the financial difference of 2026-10-25.
    ''' </summary>
    <Fact>
    Public Sub AnalizaMatDokZbirnoPoArtIFinRazliki()
        Dim Zbir As String() = Nothing, Podgr As String() = Nothing, Fin As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-analmatdok"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "88")
                Stikliraj(p, "optZbirno", True)
                Prikazi(p, True)
                Zbir = VoTabela("Sifra_Dok", "BrDok", "Kolic", "Iznos")
                Stikliraj(p, "optZbirno", False)
                Stikliraj(p, "chArtikli", True)
                Prikazi(p, False)
                Podgr = VoPregled("Sifra_Podg", "Kolic", "Iznos")
                Stikliraj(p, "chArtikli", False)
                Stikliraj(p, "chFinRazl", True)
                Prikazi(p, False)
                Fin = VoPregled("Broj_RazlFin", "Sifra_Art", "Vlez")
            End Sub)

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Equal({"10 1 10 500", "20 3 15 660", "75 1 0 0"}, Zbir)
        ' The articles' rows (without tax), then the subgroup subreport with tax.
        Assert.Equal({"000001 16 820", "000001 3 240", "000001 1 50", "000001 5 50", "000001 25 1368.8"}, Podgr)
        Assert.Equal({"8801 880001 14.16"}, Fin)
    End Sub

    ''' <summary>a-ORC_podok "Po dok": invoice 8802 of unit 88, its value against its purchase value.</summary>
    <Fact>
    Public Sub OstvarenaRazlikaPoDokumenti()
        Dim Redici As String() = Nothing
        Dim Pred As Integer = Neuspesni()
        Sql.VoEkran(Of WTrgP.PodgORCPoDok)(Poraki, SqlStandIn.Meni("a-ORC_podok"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "88")
                Stikliraj(p, "optDokum", True)
                Prikazi(p, True)
                Redici = VoTabela("Broj_Dok", "Iznos", "Nabavna", "Razlika")
            End Sub)

        Assert.Empty(Poraki)
        Assert.Equal(Pred, Neuspesni())
        Assert.Equal({"8802 500 260 240"}, Redici)
    End Sub
End Class
