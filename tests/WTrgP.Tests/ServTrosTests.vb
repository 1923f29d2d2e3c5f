Imports System.Data
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The service work orders' consumption report (a-potr-servis, PodgPreglServis with KojIzv "TROS"):
''' unit 68's order with its parts at their stored cost; and the list of brand groups (a-drg_podel1)
''' (seed/98zd-servtros.sql).
''' </summary>
<Collection("WTrgP")>
Public Class ServTrosTests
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

    ''' <summary>The rows of the last grid report shown, as the given columns joined by spaces.</summary>
    Private Shared Function RedoviNaPregled(ByVal ParamArray Koloni As String()) As String()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
        Dim Redovi As String() = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Convert.ToString(r(k))))).Where(Function(r) Not r.StartsWith(" ")).ToArray()
        Izv.Close()
        Return Redovi
    End Function

    <Fact>
    Public Sub PotrosokPoServisniNalozi()
        Dim Redovi As String() = Nothing
        ' a-potr-servis: in 2024 unit 68's order 1 used 3 pieces of sugar 001002 at their cost of 45.
        Sql.VoEkran(Of WTrgP.PodgPreglServis)(Poraki, SqlStandIn.Meni("a-potr-servis"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "68")
                CType(SqlStandIn.Kontrola(p, "txtDo"), DateTimePicker).Value = New Date(2024, 12, 31)
                CType(SqlStandIn.Kontrola(p, "txtOd"), DateTimePicker).Value = New Date(2024, 1, 1)
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Redovi = RedoviNaPregled("Broj_RabN", "Sifra_Kup", "Sifra_Art", "Izlez", "Cena", "Iznos")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"1 000001 001002 3 45 135"}, Redovi.Select(Function(r) Text.RegularExpressions.Regex.Replace(r, "\.0+(?= |$)", "")).ToArray())
        Assert.Contains("EXEC sp_Kartica_Art_RabNal_Servis_Tros @Sifra_Art=NULL, @KontrSer=NULL, @Sifra_Oe=68", Sql.Log())
    End Sub

    <Fact>
    Public Sub PregledNaZbirniBrendovi()
        Dim Redovi As String() = Nothing
        ' a-drg_podel1: the stored brand group 68 in the list of DrgPodel1.
        Sql.VoEkran(Of WTrgP.PodgBezParam)(Poraki, SqlStandIn.Meni("a-drg_podel1"),
            Sub(p)
                CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Dim Izv As Form = Application.OpenForms.Cast(Of Form)().Last(Function(f) f.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Any())
                Dim Viewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
                Redovi = Viewer.Controls.OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().
                    Select(Function(r) Convert.ToString(r.Cells("Sifra_oe").Value) & " " & Convert.ToString(r.Cells("Imeorg").Value)).ToArray()
                Izv.Close()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Contains("68 Brendovi 68", Redovi)
        Assert.Contains("EXEC sp_Matic_Pregled @Tabela='DrgPodel1'", Sql.Log())
    End Sub
End Class
