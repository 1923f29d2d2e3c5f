Imports System.Data
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Reading procedures the stand-in lacked (a missing one answers error 2812), met on a
''' screen's usual path: the report of a screen with its default output, a code typed into a field.
''' The salesmen's routes are seed/98g-akcii.sql's: salesman 71 on 10.7.2027 planned 000001, who got
''' invoice 43/10/1 that day, and 000002.
''' </summary>
<Collection("WTrgP")>
Public Class ProcCitanjeTests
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

    ''' <summary>
    ''' Types the fields, presses the report button with "Ekran" chosen and reads the
    ''' rows of the grid window ("Ekran") it opened: the given columns, joined.
    ''' </summary>
    Private Function VoTabela(Of T As Form)(ByVal Kod As String, ByVal Polinja As String(), ByVal Vrednosti As String(), ByVal ParamArray Koloni As String()) As String()
        Dim Rezultat As String() = Nothing
        Sql.VoEkran(Of T)(Poraki, SqlStandIn.Meni(Kod),
            Sub(p)
                For i As Integer = 0 To Polinja.Length - 1
                    Dim Pole As Control = SqlStandIn.Kontrola(p, Polinja(i))
                    If TypeOf Pole Is DateTimePicker Then CType(Pole, DateTimePicker).Value = Date.Parse(Vrednosti(i)) Else Vnesi(p, Polinja(i), Vrednosti(i))
                Next
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                Rezultat = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                    Where(Function(r) Not IsDBNull(r(Koloni(0)))).
                    Select(Function(r) String.Join(" ", Koloni.Select(Function(k) If(TypeOf r(k) Is Decimal OrElse TypeOf r(k) Is Double, CDec(r(k)).ToString("0.##"), Convert.ToString(r(k)))))).ToArray()
                Izv.Close()
            End Sub)
        Return Rezultat
    End Function

    ' "Ekran" (the rows in a grid, output "G") runs the _NS variants of the procedures behind a-detalruti and a-periodruti.
    <Fact>
    Public Sub PosetiPoRutiVoTabela()
        Dim Polinja As String() = {"txtSifra_Pat", "txtDatOd", "txtDatDo"}, Vrednosti As String() = {"71", "2027-07-01", "2027-07-11"}
        Dim Detalno As String() = VoTabela(Of WTrgP.PodgRuti)("a-detalruti", Polinja, Vrednosti, "Sifra_Kup", "Poseten", "Iznos")
        Dim PoDatum As String() = VoTabela(Of WTrgP.PodgRuti)("a-periodruti", Polinja, Vrednosti, "Proc_Poseta", "Planirani", "Poseteni")
        Assert.Empty(Poraki)
        Assert.Equal({"000001 D 560.3", "000002 N 0"}, Detalno)
        Assert.Equal({"50 2 1"}, PoDatum)
        Assert.Contains("EXEC sp_Pregl_DetalRuti_NS @Sifra_Pat='71'", Sql.Log())
    End Sub

    ' a-virman, payment orders by documents: the unit, the document type and the numbers typed fill the
    ' list of the documents with their client, amount and giro account (seed/98zv-proccitanje.sql).
    <Fact>
    Public Sub VirmaniPoDokumentiListaNaDokumentite()
        Dim Lista As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgVirman)(Poraki, SqlStandIn.Meni("a-virman"),
            Sub(v)
                Dim Tabovi As TabControl = CType(SqlStandIn.Kontrola(v, "MojTabCel"), TabControl)
                Tabovi.SelectedTab = CType(SqlStandIn.Kontrola(v, "MojTabPrv"), TabPage)
                Application.DoEvents()
                CType(SqlStandIn.Kontrola(v, "txtDatOd"), DateTimePicker).Value = New Date(2027, 8, 1)
                CType(SqlStandIn.Kontrola(v, "txtDatDo"), DateTimePicker).Value = New Date(2027, 8, 31)
                Vnesi(v, "txtOrgEd", "85")
                Vnesi(v, "txtSifDok", "10")
                Vnesi(v, "txtBrDokOd", "1")
                Vnesi(v, "txtBrDokDo", "3")
                Lista = CType(SqlStandIn.Kontrola(v, "lblOpisDok"), ListBox).Items.Cast(Of Object)().Select(Function(r) r.ToString()).ToArray()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"", "008501  Platec 85", "1180.0000  Den", "300000000008501  Banka 85", "", "008501  Platec 85", "590.0000  Den", "300000000008501  Banka 85"}, Lista)
    End Sub
End Class
