Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The start of WTrgP through modPrv's own code: KorNajavi, the connection to the SQL Server
''' stand-in, the user's rights and menus, the main window.
''' </summary>
<Collection("WTrgP")>
Public Class NajavaTests
    Private ReadOnly Sql As SqlStandIn

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    <Fact>
    Public Sub NajavaOtvoraGlavenProzorecSoMenijata()
        Dim Menija As New List(Of String), Kopcinja As Integer, Kvadrati As Integer
        Dim Glaven As Boolean = Sql.Zapocni("", "", Sub(f) SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
            Sub(g)
                Menija.AddRange(g.Menu.MenuItems.Cast(Of MenuItem)().Select(Function(m) m.Text))
                Kopcinja = g.Controls.OfType(Of ToolBar)().Single().Buttons.Count
                Kvadrati = g.MdiChildren.OfType(Of WTrgP.MeniKvadr)().Count()
            End Sub)

        Assert.True(Glaven)
        Assert.NotEmpty(Menija)
        Assert.DoesNotContain("", Menija.Select(Function(m) m.Trim()))
        Assert.True(Kopcinja > 0)
        Assert.Equal(1, Kvadrati)
        Dim Log As String = Sql.Log()
        Assert.Contains("LOGIN operator database wtrg", Log)
        Assert.Contains("EXEC sp_NajdiKorisnikID @ImeNaKorisnik='operator'", Log)
    End Sub

    <Fact>
    Public Sub PogresnaLozinkaJaviGreskaIPraSaPovtorno()
        Dim Prozorci As New List(Of String)
        Dim Glaven As Boolean = Sql.Zapocni("", "", Sub(f)
                                                        If TypeOf f Is WTrgP.KorNajavi Then
                                                            Prozorci.Add("KorNajavi")
                                                            If Prozorci.Count = 1 Then SqlStandIn.VnesiNajava(f, "operator", "pogresna") Else f.Close()
                                                        Else
                                                            Prozorci.Add(SqlStandIn.TekstNaPoraka(f))
                                                            f.Close()
                                                        End If
                                                    End Sub)

        Assert.False(Glaven)
        Assert.Equal(3, Prozorci.Count)
        Assert.Equal("KorNajavi", Prozorci(0))
        Assert.Contains("18456", Prozorci(1))
        Assert.Equal("KorNajavi", Prozorci(2))
        Assert.Contains("LOGIN operator database wtrg: login failed", Sql.Log())
    End Sub
End Class
