Imports System.Data
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Report options that the stand-in's procedures accepted and dropped (issue 53, procedures M–Z),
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
End Class
