Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The lists of articles (a-pregart), clients (a-pregkomint) and objects (a-pregobj):
''' each opens from its menu entry and shows in the viewer the seeded rows of seed/10-osnovni.sql;
''' the invoices bought by card holders (a-kart_preglfakt) those of seed/98o-pregledi.sql.
''' </summary>
<Collection("WTrgP")>
Public Class PreglediTests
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

    <Fact>
    Public Sub ArtikliteSePokazuvaatSoImeto()
        Dim Redovi As String() = Pregled(Of WTrgP.PodgArt)("a-pregart", Nothing,
            Function(r) r.Cells("Sifra_Art").Value.ToString() & " " & r.Cells("ImeArt").Value.ToString())
        Assert.Empty(Poraki)
        Assert.Subset(New HashSet(Of String)(Redovi), New HashSet(Of String)({"001001 Brasno T-400 1kg", "002001 Sok portokal 1l"}))
        Assert.Contains("EXEC sp_Katart_Pregled @Od=NULL", Sql.Log())
    End Sub

    <Fact>
    Public Sub KomintentiteSePokazuvaat()
        Dim Redovi As String() = Pregled(Of WTrgP.PodgPregKomint)("a-pregkomint", Nothing,
            Function(r) r.Cells("Sifra_Kup").Value.ToString() & " " & r.Cells("ImeKup").Value.ToString())
        Assert.Empty(Poraki)
        Assert.Contains("000001 Kupuvac", Redovi)
        Assert.Contains("EXEC sp_PregledKomint ", Sql.Log())
    End Sub

    <Fact>
    Public Sub ObjektiteSePokazuvaat()
        Dim Redovi As String() = Pregled(Of WTrgP.PodgPrObjekti)("a-pregobj", Nothing,
            Function(r) r.Cells("Sifra_Kup").Value.ToString() & " " & r.Cells("Adresa").Value.ToString())
        Assert.Empty(Poraki)
        Assert.Contains("000001 Ulica 1", Redovi)
        Assert.Contains("EXEC sp_PregledNaObjekti ", Sql.Log())
    End Sub

    ' Seed 98o: unit 52's invoice 10/1 of 10.12.2026 on the card of holder 00005201, 2 kg of flour at 55.
    <Fact>
    Public Sub FakturiteNaKorisniciteSePokazuvaat()
        Dim Redovi As String() = Pregled(Of WTrgP.PodgKorisnici)("a-kart_preglfakt",
            Sub(p)
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = "52"
                SqlStandIn.Kontrola(p, "txtTipDok").Text = "10"
                CType(SqlStandIn.Kontrola(p, "txtOd"), WTrgP.DatumTextBox).Value = #12/1/2026#
                CType(SqlStandIn.Kontrola(p, "txtDo"), WTrgP.DatumTextBox).Value = #12/31/2026#
            End Sub,
            Function(r) r.Cells("Broj_Dok").Value.ToString() & " " & r.Cells("Sifra_Kor").Value.ToString() & " " & CDec(r.Cells("Iznos").Value).ToString("0.##"))
        Assert.Empty(Poraki)
        Assert.Equal({"1 00005201 110"}, Redovi)
        Assert.Contains("EXEC sp_PreglFakturi_Korisnici ", Sql.Log())
    End Sub
End Class
