Imports System.Data
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The commercial report screens' options, groupings and outputs that ended in error 2812 (issue 39),
''' chosen as a user does: the option, then Ekran (the rows in a grid) or Preview (the viewer). The
''' rows are seed/99b-izvkomerc.sql's: unit 87's documents and routes of September 2027.
''' </summary>
<Collection("WTrgP")>
Public Class IzvKomercOpcTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Types Tekst into a field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        If TypeOf Pole Is DateTimePicker Then
            CType(Pole, DateTimePicker).Value = Date.Parse(Tekst)
            Return
        End If
        Pole.Focus()
        Pole.Text = Tekst
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    Private Shared Sub Izberi(ByVal Ekran As Form, ByVal Ime As String)
        Dim Kopce As Control = SqlStandIn.Kontrola(Ekran, Ime)
        If TypeOf Kopce Is RadioButton Then CType(Kopce, RadioButton).Checked = True Else CType(Kopce, CheckBox).Checked = True
    End Sub

    Private Shared Function Tekst(ByVal Vrednost As Object) As String
        If TypeOf Vrednost Is Decimal OrElse TypeOf Vrednost Is Double Then Return CDec(Vrednost).ToString("0.##")
        Return Convert.ToString(Vrednost).Trim()
    End Function

    ''' <summary>
    ''' Chooses Ekran (Izlez "btnEkran") or Preview ("btnPreview"), presses Prikazi and reads the report
    ''' window it opened: the grid's rows or the viewer's, as the given columns joined by blanks (rows
    ''' whose first column is empty, the grid's totals, left out).
    ''' </summary>
    Private Shared Function Prikazi(ByVal Ekran As Form, ByVal Izlez As String, ByVal ParamArray Koloni As String()) As String()
        Izberi(Ekran, Izlez)
        CType(SqlStandIn.Kontrola(Ekran, "cmdPrikazi"), Button).PerformClick()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Redovi As IEnumerable(Of Func(Of String, Object))
        If Izlez = "btnEkran" Then
            Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
            Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                Select(Function(r) New Func(Of String, Object)(Function(k) r(k)))
        Else
            Dim Viewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
            Redovi = Viewer.Controls.OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().
                Select(Function(r) New Func(Of String, Object)(Function(k) r.Cells(k).Value))
        End If
        Dim Rezultat As String() = Redovi.Where(Function(r) Tekst(r(Koloni(0))) <> "").
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Tekst(r(k))))).ToArray()
        Izv.Close()
        Return Rezultat
    End Function

    ' a-periodruti grouped by salesman ("Grp po Patnik") for group G87 in September 2027: salesman 87
    ' planned 3 visits and made 2 (invoices of 1000 and 500), 88 planned 1 and made it (300). In the
    ' grid (sp_Pregl_periodRuti_NS) and in the viewer (sp_Pregl_periodRuti); with "Vrednosti" at rate 2
    ' the KPI report (sp_Pregl_PeriodRutiPoVrednosti) adds the value per visit and in the currency.
    <Fact>
    Public Sub PeriodicenPregledNaRutiPoPatnik()
        Dim Ekran As String() = Nothing, Preview As String() = Nothing, Vrednosti As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgRuti)(Poraki, SqlStandIn.Meni("a-periodruti"),
            Sub(p)
                Vnesi(p, "txtGrPat", "G87")
                Vnesi(p, "txtDatOd", "2027-09-01")
                Vnesi(p, "txtDatDo", "2027-09-30")
                Izberi(p, "optPatnik")
                Ekran = Prikazi(p, "btnEkran", "Sifra_Pat", "Planirani", "Poseteni", "Proc_Poseta", "Iznos")
                Preview = Prikazi(p, "btnPreview", "Sifra_Pat", "Planirani", "Poseteni", "Br_Dok", "Iznos")
                Izberi(p, "ChSoVrednosti")
                Vnesi(p, "txtKurs", "2")
                Vrednosti = Prikazi(p, "btnEkran", "Sifra_Pat", "Denovi", "Poseteni", "Iznos_Poseta", "Iznos_Val")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"87 3 2 66.67 1500", "88 1 1 100 300"}, Ekran)
        Assert.Equal({"87 3 2 2 1500", "88 1 1 1 300"}, Preview)
        Assert.Equal({"87 2 2 750 750", "88 1 1 300 150"}, Vrednosti)
        Assert.Contains("EXEC sp_Pregl_periodRuti_NS @Sifra_Pat=NULL, @Sifra_GrPat='G87'", Sql.Log())
    End Sub
End Class
