Imports System.Data
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Report options that ended in error 2812, chosen as a user does: the option,
''' then Ekran (the rows in a grid) or Preview (the viewer). The rows are seed/99m-izvcd.sql's: unit 99's
''' sales of October 2027 and of October 2026.
''' </summary>
<Collection("WTrgP")>
Public Class IzvCDOpcTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
        Sql.VoUi(Sub() Cursor.Position = Drawing.Point.Empty)
    End Sub

    Private Shared Sub Izberi(ByVal Ekran As Form, ByVal Ime As String, Optional ByVal Vklucen As Boolean = True)
        Dim Kopce As Control = SqlStandIn.Kontrola(Ekran, Ime)
        If TypeOf Kopce Is RadioButton Then CType(Kopce, RadioButton).Checked = Vklucen Else CType(Kopce, CheckBox).Checked = Vklucen
        Application.DoEvents()
    End Sub

    Private Shared Sub Cekiraj(ByVal Ekran As Form, ByVal Lista As String, ByVal Kod As String)
        Dim l = CType(SqlStandIn.Kontrola(Ekran, Lista), CheckedListBox)
        Dim i As Integer = Enumerable.Range(0, l.Items.Count).First(Function(k) CType(l.Items(k), WTrgP.ArrListBox).getKod.Trim() = Kod)
        l.SetItemChecked(i, True)
        Application.DoEvents()
    End Sub

    Private Shared Function Tekst(ByVal Vrednost As Object) As String
        If TypeOf Vrednost Is Decimal OrElse TypeOf Vrednost Is Double Then Return CDec(Vrednost).ToString("0.##")
        Return Convert.ToString(Vrednost).Trim()
    End Function

    ''' <summary>
    ''' Chooses Ekran (Izlez "btnEkran") or Preview ("btnPreview"), presses Prikazi and reads the report
    ''' window it opened (the grid's rows or the viewer's), as the given columns joined by blanks (rows
    ''' whose first column is empty, the grid's totals, left out); closes it.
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

    ''' <summary>Runs one statement on the stand-in (the site's settings in Konfig), as KartExpTests does.</summary>
    Private Sub Izvrsi(ByVal Tekst As String)
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand(Tekst, v)
            v.Open()
            k.ExecuteNonQuery()
        End Using
    End Sub

    ' a-prod_po_dob in a site whose Konfig PrethBaza names last year's database (a-konfigizm sets it):
    ' "Prethodna baza", "Prikazi razlika" and the grouping by subgroup (sp_ProdPoDob_Sporedba) for unit 99
    ' in October 2027, with 5 % VAT: flour of 009901 sold 10 for 525 against 4 for 210 a year before, rice
    ' and water of 009902 5 for 315 (none before) and 20 for 420 (10 for 210 before).
    <Fact>
    Public Sub ProdazbaPoDobavuvaciSporedenaSoPrethodnataBaza()
        Dim Redovi As String() = Nothing, Preview As String() = Nothing
        Izvrsi("UPDATE Konfig SET PrethBaza = 'wtrg2026'")
        Try
            Sql.VoEkran(Of WTrgP.PodgProd)(Poraki, SqlStandIn.Meni("a-prod_po_dob"),
                Sub(p)
                    Cekiraj(p, "lstOrgEd", "99")
                    CType(SqlStandIn.Kontrola(p, "txtDatOd"), DateTimePicker).Value = New Date(2027, 10, 1)
                    CType(SqlStandIn.Kontrola(p, "txtDatDo"), DateTimePicker).Value = New Date(2027, 10, 31)
                    Izberi(p, "chPrethBaza")
                    Izberi(p, "chPrikRazl")
                    Izberi(p, "chGrupirajPodg")
                    Dim Koloni As String() = {"Sifra_Dob", "Sifra_Podg", "Kolic", "VrProdazna", "Kolic_Preth", "VrProdazna_Preth", "RazlProdazna"}
                    Redovi = Prikazi(p, "btnEkran", Koloni)
                    Preview = Prikazi(p, "btnPreview", Koloni)
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET PrethBaza = NULL")
        End Try
        Assert.Empty(Poraki)
        Assert.Equal({"009901 990001 10 525 4 210 315", "009902 990002 20 420 10 210 210", "009902 990001 5 315 0 0 315"}, Redovi)
        Assert.Equal(Redovi, Preview)
        Assert.Contains("EXEC sp_ProdPoDob_Sporedba", Sql.Log())
    End Sub
End Class
