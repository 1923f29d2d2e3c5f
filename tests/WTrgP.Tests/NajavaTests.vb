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
        Dim Prozorci As New List(Of String), Menija As New List(Of String), Levo As New List(Of String)
        Dim Kopcinja, Paneli As Integer
        ' Text past this length is what this test's start added to the shared log.
        Dim Pred As Integer = Sql.Log().Length
        Dim Glaven As Boolean = Sql.Zapocni("", "",
            Sub(f)
                Prozorci.Add(f.GetType().Name)
                ' Any form other than the login window is closed, so an unexpected dialog ends up
                ' in Prozorci and fails the single-name assertion.
                If TypeOf f Is WTrgP.KorNajavi Then SqlStandIn.VnesiNajava(f, "operator", "lozinka") Else f.Close()
            End Sub,
            Sub(g)
                Menija.AddRange(g.Menu.MenuItems.Cast(Of MenuItem)().Select(Function(m) m.Text.Trim()))
                Kopcinja = g.Controls.OfType(Of ToolBar)().Single().Buttons.Count
                Paneli = g.MdiChildren.OfType(Of WTrgP.MeniKvadr)().Single().Controls.Count
                Levo.AddRange(g.pnlLevoPrv.Controls.OfType(Of LinkLabel)().Select(Function(l) l.Name))
            End Sub)

        Assert.True(Glaven)
        Assert.Equal({"KorNajavi"}, Prozorci)
        Assert.NotEmpty(Menija)
        Assert.DoesNotContain("", Menija)
        Assert.True(Kopcinja > 0)
        Assert.True(Paneli > 0)
        Assert.Contains("a-tekzal", Levo)
        Dim Log As String = Sql.Log().Substring(Pred)
        ' Searching from the first LOGIN entry skips whatever the start logged before signing in.
        Assert.StartsWith("LOGIN operator database wtrg" & vbLf, Log.Substring(Log.IndexOf("LOGIN")))
        Assert.Contains("EXEC sp_NajdiKorisnikID @ImeNaKorisnik='operator'", Log)
    End Sub

    <Fact>
    Public Sub PogresnaLozinkaJaviGreskaIPraSaPovtorno()
        Dim Prozorci As New List(Of String)
        Dim Pred As Integer = Sql.Log().Length
        Dim Glaven As Boolean = Sql.Zapocni("", "",
            Sub(f)
                If TypeOf f Is WTrgP.KorNajavi Then
                    Prozorci.Add("KorNajavi")
                    ' Wrong password on the first login; the login window shown again after the
                    ' error is closed, so the start ends without a main window.
                    If Prozorci.Count = 1 Then SqlStandIn.VnesiNajava(f, "operator", "pogresna") Else f.Close()
                Else
                    Prozorci.Add(SqlStandIn.TekstNaPoraka(f))
                    f.Close()
                End If
            End Sub)

        Assert.False(Glaven)
        Assert.Equal(3, Prozorci.Count)
        Assert.Equal("KorNajavi", Prozorci(0))
        Assert.Contains("Greska Broj:  18456", Prozorci(1))
        Assert.Equal("KorNajavi", Prozorci(2))
        Assert.Contains("LOGIN operator database wtrg: login failed", Sql.Log().Substring(Pred))
    End Sub
End Class
