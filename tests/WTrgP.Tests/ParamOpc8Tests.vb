Imports System.Data
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Options of report screens that the stand-in's procedures accepted and dropped (issue 53), chosen
''' as a user does: the fields, then Ekran (the rows in a grid). Rows in seed/99zz-param8.sql (unit 24).
''' </summary>
<Collection("WTrgP")>
Public Class ParamOpc8Tests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
        Sql.VoUi(Sub() Cursor.Position = Drawing.Point.Empty)
    End Sub

    ''' <summary>Types Tekst into a visible field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        Assert.True(Pole.Visible, Ime)
        Pole.Focus()
        Pole.Text = Tekst
        Ekran.SelectNextControl(Pole, True, True, True, True)
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Chooses Ekran (where the screen shows the choice), presses Prikazi and reads the grid it opened
    ''' as the given columns joined by blanks (rows whose first column is empty left out); closes it.
    ''' </summary>
    Private Shared Function Ekran(ByVal Forma As Form, ByVal ParamArray Koloni As String()) As String()
        Dim Izbor = CType(SqlStandIn.Kontrola(Forma, "btnEkran"), RadioButton)
        If Izbor.Visible Then Izbor.Checked = True
        CType(SqlStandIn.Kontrola(Forma, "cmdPrikazi"), Button).PerformClick()
        Application.DoEvents()
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
        Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
        Dim Rezultat As String() = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
            Where(Function(r) Convert.ToString(r(Koloni(0))).Trim() <> "").
            Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Convert.ToString(r(k)).Trim()))).ToArray()
        Izv.Close()
        Return Rezultat
    End Function

    ' a-pregl-abarpak, articles 240001 to 240002: both cartons; the article mark Drugo1 945 keeps
    ' 240001, the division 72 keeps 240002.
    <Fact>
    Public Sub BarkodoviPoDivizijaIOznakaNaArtikal()
        Dim Site As String() = Nothing, SoOznaka As String() = Nothing, SoDivizija As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgABarPak)(Poraki, SqlStandIn.Meni("a-pregl-abarpak"),
            Sub(p)
                Vnesi(p, "txtArtOd", "240001")
                Vnesi(p, "txtArtDo", "240002")
                Site = Ekran(p, "Sifra_Art", "Nom")
                Vnesi(p, "txtDrugo1", "945")
                SoOznaka = Ekran(p, "Sifra_Art", "Nom")
                Vnesi(p, "txtDrugo1", "")
                Vnesi(p, "txtDivizija", "72")
                SoDivizija = Ekran(p, "Sifra_Art", "Nom")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"240001 15310000000241", "240002 15310000000242"}, Site)
        Assert.Equal({"240001 15310000000241"}, SoOznaka)
        Assert.Equal({"240002 15310000000242"}, SoDivizija)
    End Sub
End Class
