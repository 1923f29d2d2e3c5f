Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Closing and resetting screens as a user does under Mono: a record screen (MaskOpst) closed with
''' its title-bar ×, a document screen's item list reset, log off/on with a record screen open.
''' </summary>
<Collection("WTrgP")>
Public Class FormiTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)
    Private Glavni As Integer = 0

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>
    ''' Runs Cekor in the main window g, answering what opens beside it as the user does: logs in
    ''' again, says "Vo red" to the program's questions; a new main window is counted and closed.
    ''' </summary>
    Private Sub VoGlaven(ByVal g As Form, ByVal Cekor As Action)
        Using Tajmer As New Timer With {.Interval = 200}
            AddHandler Tajmer.Tick,
                Sub()
                    Dim f As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(x) x.Visible AndAlso Not x.IsMdiChild AndAlso x IsNot g)
                    If TypeOf f Is WTrgP.KorNajavi Then
                        SqlStandIn.VnesiNajava(f, "operator", "lozinka")
                    ElseIf TypeOf f Is WTrgP.MsgKraj Then
                        CType(SqlStandIn.Kontrola(f, "KopceDA"), Button).PerformClick()
                    ElseIf f IsNot Nothing Then
                        If TypeOf f Is WTrgP.mdiPrv Then Glavni = Application.OpenForms.OfType(Of WTrgP.mdiPrv)().Count(Function(m) m.Visible) Else Poraki.Add(SqlStandIn.TekstNaPoraka(f))
                        f.Close()
                    End If
                End Sub
            Tajmer.Start()
            Cekor()
        End Using
    End Sub

    <Fact>
    Public Sub ZapisZatvorenSoKrstceGlavniotProzorecOstanuva()
        Dim Zatvoren As Boolean
        Assert.True(Sql.Zapocni("", "", Sub(f) SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
            Sub(g)
                SqlStandIn.Meni("a-podgr")()
                Dim e As Form = g.MdiChildren.OfType(Of WTrgP.MaskPodgrupi)().Single()
                ' Mono's title bar of an MDI child: its × pressed and let go.
                Dim Kopcinja As Object = GetType(Form).GetField("window_manager", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(e).TitleButtons
                Dim x As Integer = Kopcinja.CloseButton.Rectangle.X + 2, y As Integer = Kopcinja.CloseButton.Rectangle.Y + 2
                VoGlaven(g, Sub()
                                Kopcinja.MouseDown(x, y)
                                Kopcinja.MouseUp(x, y)
                            End Sub)
                Zatvoren = e.IsDisposed AndAlso g.Visible AndAlso Not g.MdiChildren.Contains(e)
            End Sub))

        Assert.True(Zatvoren)
        Assert.Empty(Poraki)
    End Sub

    <Fact>
    Public Sub PonistenDokumentNeGiCuvaStaviteStavki()
        Dim Nov As String() = Nothing, Ponisten As String() = Nothing
        Sql.VoEkran(Of WTrgP.MaskDokr)(Poraki, SqlStandIn.Meni("a-matdok"),
            Sub(e)
                Dim Lista As WTrgP.NasLstEd = CType(e.Controls.Find("Mojlist", True).Single(), WTrgP.NasLstEd)
                Dim Redici = Function() Lista.Items.Cast(Of ListViewItem)().Select(Function(r) String.Join("|", r.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(s) s.Text))).ToArray()
                Nov = Redici()
                ' Items as a loaded document puts them in (MaskDokrStavki.ZemiStavkiOdObj), then Poništi.
                For i As Integer = 1 To 4
                    Lista.DodajRedica(Enumerable.Repeat(CStr(i), Lista.Columns.Count - 1).ToArray())
                Next
                CType(SqlStandIn.Kontrola(e, "cmdPonisti"), Button).PerformClick()
                Ponisten = Redici()
            End Sub)

        ' The reset list is the new document's: its empty rows, none of the items.
        Assert.Equal(Nov, Ponisten)
    End Sub

    <Fact>
    Public Sub OdjavaNajavaSoOtvorenZapisOstavaEdenGlavenProzorec()
        Assert.True(Sql.Zapocni("", "", Sub(f) SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
            Sub(g)
                SqlStandIn.Meni("a-podgr")()
                VoGlaven(g, SqlStandIn.Meni("a-logoff-on"))
            End Sub))

        Assert.Empty(Poraki)
        Assert.Equal(1, Glavni)
    End Sub

    ''' <summary>
    ''' The authorization for deleting the database takes its fixed code as typed in its field and
    ''' refuses another; the code itself is not in the program's file.
    ''' </summary>
    <Fact>
    Public Sub AvtorizacijaSoFiksenKodNeGoCuvaKodotVoProgramata()
        Dim Odgovori As New List(Of Boolean)
        Assert.True(Sql.Zapocni("", "", Sub(f) SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
            Sub(g)
                For Each Kod As String In {"brisgod2", "brisgod3"}
                    Using Tajmer As New Timer With {.Interval = 200}
                        AddHandler Tajmer.Tick,
                            Sub()
                                Dim f As Form = Application.OpenForms.OfType(Of WTrgP.KorNorrelorLoz)().FirstOrDefault(Function(x) x.Visible)
                                If f Is Nothing Then Return
                                Dim Pole As Control = SqlStandIn.Kontrola(f, "txtIzbor1")
                                Pole.Focus()
                                Pole.Text = Kod
                                CType(SqlStandIn.Kontrola(f, "KopceDA"), Button).PerformClick()
                                If f.Visible Then CType(SqlStandIn.Kontrola(f, "KopceNE"), Button).PerformClick()
                            End Sub
                        Tajmer.Start()
                        Odgovori.Add(WTrgP.KorNorrelorLoz.AvtorizirajBrisenjeNaBaza())
                    End Using
                Next
            End Sub))

        Assert.Equal({True, False}, Odgovori.ToArray())
        ' The program's strings are UTF-16, at even or odd offsets in the file.
        Dim Programa As Byte() = IO.File.ReadAllBytes(GetType(WTrgP.KorNorrelorLoz).Assembly.Location)
        Assert.DoesNotContain("BRISGOD2", Text.Encoding.Unicode.GetString(Programa) & Text.Encoding.Unicode.GetString(Programa, 1, Programa.Length - 1))
    End Sub
End Class
