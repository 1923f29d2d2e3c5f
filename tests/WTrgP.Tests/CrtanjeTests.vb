Imports System.Drawing
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' What WTrgP draws under Mono, read back from the controls' own painting
''' (DrawToBitmap): the report grid's rows, the left panel's entries, the screens' buttons.
''' </summary>
<Collection("WTrgP")>
Public Class CrtanjeTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>How many colours the control draws inside Oblast: one where no text is drawn.</summary>
    Private Shared Function Boi(ByVal c As Control, ByVal Oblast As Rectangle) As Integer
        Using b As New Bitmap(c.Width, c.Height)
            c.DrawToBitmap(b, New Rectangle(0, 0, c.Width, c.Height))
            Dim Site As New HashSet(Of Integer)
            For x As Integer = Oblast.Left + 1 To Oblast.Right - 2
                For y As Integer = Oblast.Top + 1 To Oblast.Bottom - 2
                    Site.Add(b.GetPixel(x, y).ToArgb())
                Next
            Next
            Return Site.Count
        End Using
    End Function

    ''' <summary>How many pixel columns of the control hold ink (a colour other than its corner's).</summary>
    Private Shared Function Koloni(ByVal c As Control) As Integer
        Using b As New Bitmap(c.Width, c.Height)
            c.DrawToBitmap(b, New Rectangle(0, 0, c.Width, c.Height))
            Dim Pozadina As Color = b.GetPixel(c.Width - 1, c.Height - 1)
            Return Enumerable.Range(0, c.Width).Count(Function(x) Enumerable.Range(0, c.Height).Any(Function(y) b.GetPixel(x, y) <> Pozadina))
        End Using
    End Function

    <Fact>
    Public Sub EkranotNaIzvestajotGiCrtaRedovitePovtorno()
        Dim Boja As Integer, Redovi As Integer
        Sql.VoEkran(Of WTrgP.PodgZalPoOE)(Poraki, SqlStandIn.Meni("a-tekzal"),
            Sub(p)
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = "1"
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Dim Izv = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Mreza = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).Count
                ' Shown, then painted again: the second row's article code is still drawn.
                Mreza.Refresh()
                Application.DoEvents()
                Boja = Boi(Mreza, Mreza.GetCellBounds(1, 1))
                Izv.Close()
            End Sub)

        Assert.True(Redovi > 1)
        Assert.True(Boja > 2, "colours in the cell: " & Boja)
    End Sub

    <Fact>
    Public Sub LeviotPanelGoPokazuvaMenitoNaEkranot()
        Dim Necrtani As New List(Of String), Ekrani As New List(Of String)
        Assert.True(Sql.Zapocni("", "", Sub(f) SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
            Sub(g)
                Dim Panel As Control = SqlStandIn.Kontrola(g, "pnlLevoPrv")
                ' After login the tiles' entries (&Тековен залихи …): each name drawn whole, ink
                ' across at least half its width.
                Application.DoEvents()
                Necrtani.AddRange(Panel.Controls.OfType(Of LinkLabel)().Where(Function(l) l.Text <> "" AndAlso
                    Koloni(l) * 2 <= TextRenderer.MeasureText(l.Text, l.Font).Width).Select(Function(l) l.Text))
                If Not Panel.Controls.OfType(Of LinkLabel)().Any() Then Necrtani.Add("(no entries)")
                ' The trial balance becomes the active screen: its list (a-gknal …) comes to the left,
                ' and a click on an entry opens its screen.
                SqlStandIn.Meni("a-brutobilans")()
                Application.DoEvents()
                Dim Stavka = Panel.Controls.OfType(Of LinkLabel)().FirstOrDefault(Function(l) l.Name = "a-gknal")
                If Stavka Is Nothing Then Return
                GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Stavka, {EventArgs.Empty})
                Application.DoEvents()
                Ekrani.AddRange(g.MdiChildren.Select(Function(f) f.GetType().Name))
                For Each f As Form In g.MdiChildren
                    f.Dispose()
                Next
            End Sub))

        Assert.Empty(Necrtani)
        Assert.Contains("MaskGKNal", Ekrani)
    End Sub

    <Fact>
    Public Sub KopcinjataNaEkranotGiPokazuvaatNatpisite()
        Dim Boja As New List(Of Integer)
        Sql.VoEkran(Of WTrgP.ObrZbPrevForm)(Poraki, SqlStandIn.Meni("a-zb-prev-form"),
            Sub(p)
                For Each Ime As String In {"cmdRaspr", "cmdSite", "cmdNiedno"}
                    Dim k As Control = SqlStandIn.Kontrola(p, Ime)
                    ' Inside the button's edges: its face alone, or its caption on it.
                    Boja.Add(Boi(k, New Rectangle(4, 4, k.Width - 8, k.Height - 8)))
                Next
                ' Closing validates the empty second type box, which the screen refuses with its message.
                p.Close()
            End Sub)

        Assert.Equal(3, Boja.Count)
        Assert.True(Boja.All(Function(b) b > 2), "colours on the buttons: " & String.Join(", ", Boja))
    End Sub

    ' a-tekzal, unit 1, Ekran: the first row is selected by its header and deleted with Delete,
    ' then Dijagram; its panel is taken over with Pregled. The chart groups the rows left and
    ' opens its window, with no message.
    <Fact>
    Public Sub DijagramotGoCrtaIzvestajotSoIzbrisanRed()
        Dim Izbrisan As Boolean, Dijagram As Boolean
        ' The report shows its Dijagram button only where the site keeps Konfig grid2dijagram.
        Izvrsi("UPDATE Konfig SET grid2dijagram = 'D'")
        Try
            Assert.True(Sql.Zapocni("", "", Sub(f) SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
                Sub(g)
                    Dim Videni As New List(Of Form)
                    Using Tajmer As New System.Windows.Forms.Timer With {.Interval = 200}
                        AddHandler Tajmer.Tick, Sub() Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso Not f.IsMdiChild AndAlso f IsNot g AndAlso Not TypeOf f Is WTrgP.IzvPreglOpst AndAlso Not TypeOf f Is WTrgP.shPreglDijagram AndAlso Not Videni.Contains(f)).ToList().ForEach(
                            Sub(f)
                                Videni.Add(f)
                                If TypeOf f Is WTrgP.NasPanelPopUpDijagram Then
                                    CType(SqlStandIn.Kontrola(f, "cmdBaraj"), Button).PerformClick()
                                Else
                                    Poraki.Add(SqlStandIn.TekstNaPoraka(f))
                                    f.Close()
                                End If
                            End Sub)
                        Tajmer.Start()
                        SqlStandIn.Meni("a-tekzal")()
                        Dim p As WTrgP.PodgZalPoOE = g.MdiChildren.OfType(Of WTrgP.PodgZalPoOE)().Single()
                        SqlStandIn.Kontrola(p, "txtOrgEd").Text = "1"
                        CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                        CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                        Dim Izv = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                        Dim Mreza = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                        Dim Tabela As DataTable = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().First().Row.Table
                        Mreza.Focus()
                        Mreza.Select(0)
                        Dim Dolu As Message = Message.Create(Mreza.Handle, &H100, New IntPtr(Keys.Delete), IntPtr.Zero)
                        If Mreza.PreProcessControlMessage(Dolu) <> PreProcessControlState.MessageProcessed Then Mreza.WindowTarget.OnMessage(Dolu)
                        Application.DoEvents()
                        Izbrisan = Tabela.Rows.Cast(Of DataRow)().Any(Function(r) r.RowState = DataRowState.Deleted)
                        CType(SqlStandIn.Kontrola(Izv, "btnDiagram"), Button).PerformClick()
                        Dijagram = Application.OpenForms.OfType(Of WTrgP.shPreglDijagram)().Any()
                        Application.OpenForms.OfType(Of WTrgP.shPreglDijagram)().ToList().ForEach(Sub(d) d.Close())
                        ' Mono leaves the other windows disabled after the panel hides itself (Deaktiviraj),
                        ' and a disabled window takes no Close.
                        Application.OpenForms.Cast(Of Form)().ToList().ForEach(Sub(f) f.Enabled = True)
                        Izv.Close()
                        For Each f As Form In g.MdiChildren
                            f.Dispose()
                        Next
                    End Using
                End Sub))
        Finally
            Izvrsi("UPDATE Konfig SET grid2dijagram = NULL")
        End Try

        Assert.True(Izbrisan)
        Assert.Empty(Poraki)
        Assert.True(Dijagram)
    End Sub

    Private Sub Izvrsi(ByVal Tekst As String)
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand(Tekst, v)
            v.Open()
            k.ExecuteNonQuery()
        End Using
    End Sub
End Class
