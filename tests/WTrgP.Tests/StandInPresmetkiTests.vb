Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The recipes' price choice, the travel costs' end date, the credit
''' status lists, posting the register's bills, unit 14's documents and the scale reopened.
''' </summary>
<Collection("WTrgP")>
Public Class StandInPresmetkiTests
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

    Private Shared Sub Datum(ByVal Ekran As Form, ByVal Ime As String, ByVal D As Date)
        Dim Pole = CType(SqlStandIn.Kontrola(Ekran, Ime), DateTimePicker)
        Pole.Focus()
        Pole.Value = D
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    ''' <summary>Chooses Ekran, presses Prikazi and reads the grid's columns Koloni joined by blanks (rows whose first is empty left out); closes it.</summary>
    Private Shared Function Ekran(ByVal Forma As Form, ByVal ParamArray Koloni As String()) As String()
        CType(SqlStandIn.Kontrola(Forma, "btnEkran"), RadioButton).Checked = True
        CType(SqlStandIn.Kontrola(Forma, "cmdPrikazi"), Button).PerformClick()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().LastOrDefault()
        If Izv Is Nothing Then Return {}
        Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
        Dim Rezultat As String() = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of System.Data.DataRowView)().
            Where(Function(r) Convert.ToString(r(Koloni(0))).Trim() <> "").
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) If(TypeOf r(k) Is Decimal OrElse TypeOf r(k) Is Double, CDec(r(k)).ToString("0.##"), Convert.ToString(r(k)).Trim())))).ToArray()
        Izv.Close()
        Return Rezultat
    End Function

    Private Shared Function Procitaj(ByVal Upit As String) As Object
        Dim cn As SqlClient.SqlConnection = CType(SqlStandIn.ModPrv.GetField("cn").GetValue(Nothing), SqlClient.SqlConnection)
        Using k As New SqlClient.SqlCommand(Upit, cn)
            Return k.ExecuteScalar()
        End Using
    End Function

    ' a-preg_sost_GR, bread 003001's recipe R1 of 1.12.2026 (the period, from 1.1 of this year
    ' unless typed, is typed from 1.1.2026) in unit 1 (group PL): the planned price is the
    ' group's planned price list (sugar 62 from 1.1.2026, flour none), the average purchase price
    ' that of unit 1's receipts (flour 100 at 38.5 and 50 at 39).
    <Fact>
    Public Sub RecepturaPoPlanskaIProsecnaNabavnaCena()
        Dim Planska As String() = Nothing, Prosecna As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgSostavGR)(Poraki, SqlStandIn.Meni("a-preg_sost_GR"),
            Sub(p)
                Vnesi(p, "txtArt", "003001")
                Datum(p, "txtOd", New Date(2026, 1, 1))
                Vnesi(p, "txtKontrSer", "R1")
                Vnesi(p, "txtSifOE", "1")
                CType(SqlStandIn.Kontrola(p, "chSoDanok"), CheckBox).Checked = False
                CType(SqlStandIn.Kontrola(p, "optPlanska"), RadioButton).Checked = True
                Planska = Ekran(p, "Sifra_Sur", "Cena", "Iznos")
                CType(SqlStandIn.Kontrola(p, "optProsNab"), RadioButton).Checked = True
                Prosecna = Ekran(p, "Sifra_Sur", "Cena", "Iznos")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"001001 0 0", "001002 62 124"}, Planska)
        Assert.Equal({"001001 38.67 2320", "001002 45 90"}, Prosecna)
    End Sub

    ' a-preg_doktros, unit 86 up to 11.11.2026: the program sends the day after, 12.11, which is
    ' past the range; up to 12.11 the fuel of that day is listed.
    <Fact>
    Public Sub TrosociNaPatniciDoKrajotNaOpsegot()
        Dim Do11 As String() = Nothing, Do12 As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgIzvNaplata)(Poraki, SqlStandIn.Meni("a-preg_doktros"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "86")
                Datum(p, "txtDatOd", New Date(2026, 1, 1))
                Datum(p, "txtDatDo", New Date(2026, 11, 11))
                Do11 = Ekran(p, "Opis", "Iznos")
                Datum(p, "txtDatDo", New Date(2026, 11, 12))
                Do12 = Ekran(p, "Opis", "Iznos")
            End Sub)
        Assert.DoesNotContain("Gorivo 86 1500", Do11)
        Assert.Contains("Gorivo 86 1500", Do12)
    End Sub

    ' a-specifkredit: "Status" lists the open credit statuses, "Zatv" the closed one (DaliZatvoren D).
    <Fact>
    Public Sub StatusiNaKreditOtvoreniIZatvoreni()
        Dim Status As String() = Nothing, Zatv As String() = Nothing
        Dim Stavki = Function(p As Form, Ime As String)
                         Dim l = CType(SqlStandIn.Kontrola(p, Ime), CheckedListBox)
                         Return l.Items.Cast(Of Object)().Select(Function(i) l.GetItemText(i).Trim()).ToArray()
                     End Function
        Sql.VoEkran(Of WTrgP.PodgSpecifKredit)(Poraki, SqlStandIn.Meni("a-specifkredit"),
            Sub(p)
                Status = Stavki(p, "lstStatus")
                Zatv = Stavki(p, "lstStatusZatv")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"(1) Redovno", "(89) Status 89"}, Status)
        Assert.Equal({"(9) Zatvoren"}, Zatv)
    End Sub

    ' a-azurdok, unit 87's register bills 100/1 to 100/3 of 4.10.2027: posted on the type's account.
    <Fact>
    Public Sub SmetkiOdKasaSeAzuriraat()
        Dim Tekst As String = Nothing
        Dim Nalozi As Object = Nothing
        Sql.VoEkran(Of WTrgP.obrKniz)(Poraki, SqlStandIn.Meni("a-azurdok"),
            Sub(e)
                Vnesi(e, "txtOrgEd", "87")
                Vnesi(e, "txtSifDok", "100")
                Vnesi(e, "txtBrDokOd", "1")
                Vnesi(e, "txtBrDokDo", "3")
                Datum(e, "txtDatOd", New Date(2025, 1, 1))
                Datum(e, "txtDatDo", New Date(2027, 12, 31))
                CType(SqlStandIn.Kontrola(e, "cmdObrabotka"), Button).PerformClick()
                Tekst = SqlStandIn.Kontrola(e, "TekstPoraki").Text.Trim()
                Nalozi = Procitaj("SELECT COUNT(*) FROM Dokr WHERE Sifra_oe = 87 AND Sifra_dok = 100 AND Broj_nal > 0")
            End Sub)
        Assert.Empty(Poraki)
        Assert.StartsWith("A`urirano", Tekst)
        Assert.Equal(3, Convert.ToInt32(Nalozi))
    End Sub

    ' a-kartart "So nabavna" (the items with their documents), 140001 in unit 14 from 15.11 to
    ' 16.12.2026: the receipt 14/20/3 of 50 and the issue 14/10/2 of 30.
    <Fact>
    Public Sub KarticaSoNabavnaNaEdinica14()
        Dim Redovi As String() = Nothing, Broj As String = Nothing
        Sql.VoEkran(Of WTrgP.PodgKartArt)(Poraki, SqlStandIn.Meni("a-kartart"),
            Sub(p)
                Vnesi(p, "txtArt", "140001") : Vnesi(p, "txtOrgEd", "14")
                CType(SqlStandIn.Kontrola(p, "txtOd"), DateTimePicker).Value = New Date(2026, 11, 15)
                CType(SqlStandIn.Kontrola(p, "txtDo"), DateTimePicker).Value = New Date(2026, 12, 16)
                CType(SqlStandIn.Kontrola(p, "optNabVProdI"), RadioButton).Checked = True
                Redovi = Ekran(p, "Broj_Dok", "Sifra_Dok", "Vlez", "Izlez")
            End Sub)
        ' A new receipt of unit 14 in a-magstavr is offered the number after 14/20/3.
        Sql.VoEkran(Of WTrgP.MaskMagStavr)(Poraki, SqlStandIn.Meni("a-magstavr"),
            Sub(m)
                Vnesi(m, "txtSifOETros", "14")
                Vnesi(m, "txtSifDok", "20")
                Broj = SqlStandIn.Kontrola(m, "txtBrDok").Text.Trim()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"3 20 50 0", "2 10 0 30"}, Redovi)
        Assert.Equal("4", Broj)
    End Sub

End Class
