Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Issue 23: customer cards and loyalty. Each job is run in its screen as a user does, from the
''' stored rows of seed/98q-kartkor.sql: unit 55, client 550001 with holders 55000001 (300 charged,
''' 100 paid) and 55000002 (150 charged), their register sales of June 2024; unit 1's e-mail holders
''' 55000011 and 55000012.
''' </summary>
<Collection("WTrgP")>
Public Class KartKorTests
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
        Application.DoEvents()
    End Sub

    Private Shared Sub Pritisni(ByVal Ekran As Form, ByVal Ime As String)
        CType(SqlStandIn.Kontrola(Ekran, Ime), Button).PerformClick()
        Application.DoEvents()
    End Sub

    Private Shared Sub Datum(ByVal Ekran As Form, ByVal Ime As String, ByVal Den As Date)
        Dim Pole As Object = SqlStandIn.Kontrola(Ekran, Ime)
        CType(Pole, Control).Focus()
        Pole.Value = Den
        Ekran.SelectNextControl(CType(Pole, Control), True, True, True, True)
    End Sub

    ''' <summary>The rows the newest report window shows in its print viewer, cells joined by "|"; the window is closed.</summary>
    Private Shared Function Pecatenje() As String()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Tabela As DataGridView = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single().Controls.OfType(Of DataGridView)().First()
        Dim Redovi As String() = Tabela.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).
            Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell)().Select(Function(c) Convert.ToString(c.Value).Replace(".0000", "").Replace(".00", "")))).ToArray()
        Izv.Close()
        Return Redovi
    End Function

    ''' <summary>Runs a-grpuplkor for client 550001 up to 30.6.2024 and returns its message.</summary>
    Private Function GrupnaUplata() As String
        Dim Poraka As String = Nothing
        Sql.VoEkran(Of WTrgP.ObrGrupnaUplKor)(Poraki, SqlStandIn.Meni("a-grpuplkor"),
            Sub(o)
                Vnesi(o, "txtSifKup", "550001")
                Datum(o, "txtDatDo", New Date(2024, 6, 30))
                Pritisni(o, "cmdObrabotka")
                Poraka = SqlStandIn.Kontrola(o, "TekstPoraki").Text
            End Sub)
        Return Poraka
    End Function

    <Fact>
    Public Sub GrupnaUplataGoZatvoraDolgotNaKartickite()
        Dim Prva As String = GrupnaUplata(), Vtora As String = GrupnaUplata()
        Dim Uplata As String = Nothing
        Sql.VoEkran(Of WTrgP.MaskKartProm)(Poraki, SqlStandIn.Meni("a-kartupl"),
            Sub(m)
                Vnesi(m, "txtSifraOe", "1")
                Vnesi(m, "txtBrojSka", "4204")
                Datum(m, "txtDatumSka", New Date(2024, 6, 30))
                Vnesi(m, "txtSifraKor", "55000001")
                Uplata = SqlStandIn.Kontrola(m, "txtKomint").Text & "|" & SqlStandIn.Kontrola(m, "txtIznos").Text
            End Sub)
        Assert.Empty(Poraki)
        ' 55000001 owed 200 and 55000002 150: two payments; the second run finds nothing owed.
        Assert.StartsWith("Vneseni 2 uplati", Prva)
        Assert.StartsWith("Vneseni 0 uplati", Vtora)
        Assert.Equal("550001|200.00", Uplata)
        Assert.Contains("EXEC SP_ZacuvajKartProm @Sifra_Mark=1, @Sifra_Oe=1, @Sifra_Kor='55000002', @Sifra_Nac=99, @Datum_Ska='2024-06-30 00:00:00.000', @Broj_Ska=4205, @Dolzi=0, @Pobaruva=150", Sql.Log())
    End Sub

    <Fact>
    Public Sub GrupnaUplataBezKomintent()
        Dim Poraka As String = Nothing
        Sql.VoEkran(Of WTrgP.ObrGrupnaUplKor)(Poraki, SqlStandIn.Meni("a-grpuplkor"),
            Sub(o)
                Datum(o, "txtDatDo", New Date(2024, 6, 30))
                Pritisni(o, "cmdObrabotka")
                Poraka = SqlStandIn.Kontrola(o, "TekstPoraki").Text
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("VNESETE KOMINTENT", Poraka)
    End Sub
End Class
