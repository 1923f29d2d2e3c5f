Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Leftovers: the article list (a-pregart) over a typed code range.
''' </summary>
<Collection("WTrgP")>
Public Class OstanatoTests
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

    ' The range's bounds are article lookups (TugaSifra "KatArt"): a code that is no article (001999)
    ' is refused and keeps the focus, so the screen cannot be left (the hang of the earlier test);
    ' the last article of the range (001002) is taken, and the list shows seed 10's 001001 and 001002.
    <Fact>
    Public Sub ArtikliteVoOpsegSePokazuvaat()
        Dim Odbien As Boolean = False
        Dim Redovi As String() = Pregled(Of WTrgP.PodgArt)("a-pregart",
            Sub(p)
                Vnesi(p, "txtArtOd", "001001")
                Vnesi(p, "txtArtDo", "001999")
                Odbien = SqlStandIn.Kontrola(p, "txtArtDo").Focused
                Vnesi(p, "txtArtDo", "001002")
                Assert.False(SqlStandIn.Kontrola(p, "txtArtDo").Focused)
            End Sub,
            Function(r) r.Cells("Sifra_Art").Value.ToString())
        Assert.True(Odbien)
        Assert.Empty(Poraki)
        Assert.Equal({"001001", "001002"}, Redovi)
        Assert.Contains("EXEC SP_lkpSleden_KatArt @Sifra='001999', @Tabela='KatArt', @Nacin='Tocen'", Sql.Log())
        Assert.Contains("EXEC sp_Katart_Pregled @Od='001001', @Do='001002'", Sql.Log())
    End Sub
End Class
