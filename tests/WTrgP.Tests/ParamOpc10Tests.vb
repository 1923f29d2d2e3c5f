Imports System.Data
Imports System.Windows.Forms
Imports CrystalDecisions.Windows.Forms
Imports Xunit

''' <summary>
''' Report options that the stand-in's procedures accepted and dropped (procedures M–Z),
''' chosen as a user does: the option, then Ekran (the rows in a grid).
''' </summary>
<Collection("WTrgP")>
Public Class ParamOpc10Tests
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

    Private Shared Function Tekst(ByVal Vrednost As Object) As String
        If TypeOf Vrednost Is Decimal OrElse TypeOf Vrednost Is Double Then Return CDec(Vrednost).ToString("0.##")
        Return Convert.ToString(Vrednost).Trim()
    End Function

    ''' <summary>Types Tekst into a field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        Pole.Focus()
        Pole.Text = Tekst
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    ''' <summary>
    ''' Chooses Ekran, presses Prikazi and reads the grid it opened as the given columns joined by blanks
    ''' (rows whose first column is empty, the grid's totals, left out); closes it.
    ''' </summary>
    Private Shared Function Ekran(ByVal Forma As Form, ByVal ParamArray Koloni As String()) As String()
        Izberi(Forma, "btnEkran")
        CType(SqlStandIn.Kontrola(Forma, "cmdPrikazi"), Button).PerformClick()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
        Dim Rezultat As String() = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
            Where(Function(r) Tekst(r(Koloni(0))) <> "").
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Tekst(r(k))))).ToArray()
        Izv.Close()
        Return Rezultat
    End Function

    ''' <summary>
    ''' Chooses Preview, presses Prikazi and reads the viewer's rows on every page (the report's, then its
    ''' subreports') that has the given columns, joined by blanks; closes it.
    ''' </summary>
    Private Shared Function Preview(ByVal Forma As Form, ByVal ParamArray Koloni As String()) As String()
        Izberi(Forma, "btnPreview")
        CType(SqlStandIn.Kontrola(Forma, "cmdPrikazi"), Button).PerformClick()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Pregled As CrystalReportViewer = Izv.Controls.OfType(Of CrystalReportViewer)().Single()
        Dim Rez As New List(Of String)
        Dim Strana As Integer = 1
        Do
            Pregled.ShowNthPage(Strana)
            If Pregled.GetCurrentPageNumber() <> Strana Then Exit Do
            Dim Mreza As DataGridView = Pregled.Controls.OfType(Of DataGridView)().Single()
            If Koloni.All(Function(k) Mreza.Columns.Contains(k)) Then
                Rez.AddRange(Mreza.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).
                             Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Tekst(r.Cells(k).Value)))))
            End If
            Strana += 1
        Loop
        Izv.Close()
        Return Rez.ToArray()
    End Function

    ''' <summary>Sets a date field as a user does: it takes the focus, gets the date, and is left.</summary>
    Private Shared Sub VnesiDatum(ByVal Ekran As Form, ByVal Ime As String, ByVal Datum As Date)
        Dim Pole = CType(SqlStandIn.Kontrola(Ekran, Ime), WTrgP.DatumTextBox)
        Pole.Focus()
        Pole.Value = Datum
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    ''' <summary>Runs one statement on the stand-in (the site's settings in Konfig), as IzvCDOpcTests does.</summary>
    Private Sub Izvrsi(ByVal Tekst As String)
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand(Tekst, v)
            v.Open()
            k.ExecuteNonQuery()
        End Using
    End Sub

    ' a-blan_pop_lista in a site with the special list (Konfig Spec_Pop_Lista, sp_spec_pop_lista), unit 26
    ' for January 2031: coffee (brand 2601) and tea (brand 2602); the collective brand 26 keeps the coffee.
    <Fact>
    Public Sub SpecijalnaPopisnaListaPoZbirenBrand()
        Dim Site As String() = Nothing, PoZbiren As String() = Nothing
        Izvrsi("UPDATE Konfig SET Spec_Pop_Lista = 'D'")
        Try
            Sql.VoEkran(Of WTrgP.PodgBlanPopLista)(Poraki, SqlStandIn.Meni("a-blan_pop_lista"),
                Sub(p)
                    Vnesi(p, "txtOrgEd", "26")
                    CType(SqlStandIn.Kontrola(p, "txtPocDat"), DateTimePicker).Value = New Date(2031, 1, 1)
                    CType(SqlStandIn.Kontrola(p, "txtDatSost"), DateTimePicker).Value = New Date(2031, 1, 31)
                    Site = Ekran(p, "Sifra_Art", "Vlez", "Zaliha")
                    Vnesi(p, "txtSifZbiren", "26")
                    PoZbiren = Ekran(p, "Sifra_Art", "Vlez", "Zaliha")
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET Spec_Pop_Lista = NULL")
        End Try
        Assert.Empty(Poraki)
        Assert.Equal({"260001 10 10", "260002 5 5"}, Site)
        Assert.Equal({"260001 10 10"}, PoZbiren)
        Assert.Contains("@Sifra_ZBrand=26", Sql.Log())
    End Sub
    ' a-kartart of 260001 in unit 26: its price differences (sp_Stavr_RazlProd) and, with "Metg", its
    ' financial ones (sp_stavr_RazlFin) of 6.1.2031 were booked in journals of 10.1 and 10.2.2031; the
    ' journal dates 1 to 31.1.2031 keep those of the first.
    <Fact>
    Public Sub KarticaArtiklPoDatumNalog()
        Dim Prod As String() = Nothing, ProdNal As String() = Nothing, Fin As String() = Nothing, FinNal As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgKartArt)(Poraki, SqlStandIn.Meni("a-kartart"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "26")
                Vnesi(p, "txtArt", "260001")
                Izberi(p, "chSite")
                Prod = Preview(p, "Broj_RazlProd", "Vr_Vlez")
                Izberi(p, "optMetg")
                Fin = Preview(p, "Broj_RazlFin", "Vr_Vlez")
                VnesiDatum(p, "txtDatNalOd", New Date(2031, 1, 1))
                VnesiDatum(p, "txtDatNalDo", New Date(2031, 1, 31))
                FinNal = Preview(p, "Broj_RazlFin", "Vr_Vlez")
                Izberi(p, "optStandard")
                ProdNal = Preview(p, "Broj_RazlProd", "Vr_Vlez")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"2601 30", "2602 40"}, Prod)
        Assert.Equal({"2601 30"}, ProdNal)
        Assert.Equal({"2601 10", "2602 20"}, Fin)
        Assert.Equal({"2601 10"}, FinNal)
    End Sub
End Class
