Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The loyalty cards' export of a-matkonobj (KartKor1.txt, SalKor1.txt, CenKor1.txt through bcp)
''' and the confirmation of an order to a supplier opened straight from the menu (a-potv_narac), in
''' unit 71 (seed/98zg-kartexp.sql). The program's Shell("bcp ...") reaches the stand-in bcp
''' (stubs/Bcp) through a launcher on PATH in the test's own folder, as in BcpTests.
''' </summary>
<Collection("WTrgP")>
Public Class KartExpTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)
    Private ReadOnly Papka As String = Path.Combine(Path.GetTempPath(), "WTrgP.Tests-kartexp-" & Process.GetCurrentProcess().Id) & Path.DirectorySeparatorChar

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
        Directory.CreateDirectory(Papka & "bin")
        Dim Bcp As String = Path.GetFullPath(Path.Combine(Sql.Papka, "..", "..", "..", "..", "..", "stubs", "Bcp", "bin", "Debug", "net48", "bcp.exe"))
        File.WriteAllText(Papka & "bin/bcp", "#!/bin/sh" & vbLf & "exec mono """ & Bcp & """ ""$@""" & vbLf)
        Process.Start("chmod", "+x """ & Papka & "bin/bcp""").WaitForExit()
        Dim Pat As String = Environment.GetEnvironmentVariable("PATH")
        If Not Pat.StartsWith(Papka & "bin:") Then Environment.SetEnvironmentVariable("PATH", Papka & "bin:" & Pat)
    End Sub

    ''' <summary>Opens the menu code after Pred and runs Akcija on its screen; every window it shows is written down in Poraki and closed.</summary>
    Private Sub VoEkran(Of T As Form)(ByVal Kod As String, ByVal Akcija As Action(Of T), Optional ByVal Pred As Action = Nothing)
        Assert.True(Sql.Zapocni("", "", Sub(f) SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
            Sub(g)
                Dim Videni As New List(Of Form)
                Using Tajmer As New System.Windows.Forms.Timer With {.Interval = 200}
                    AddHandler Tajmer.Tick,
                        Sub()
                            For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso Not x.IsMdiChild AndAlso x IsNot g AndAlso Not Videni.Contains(x)).ToList()
                                Videni.Add(f)
                                Poraki.Add(SqlStandIn.TekstNaPoraka(f))
                                f.Close()
                            Next
                        End Sub
                    Tajmer.Start()
                    If Pred IsNot Nothing Then Pred()
                    SqlStandIn.Meni(Kod)()
                    Akcija(g.MdiChildren.OfType(Of T)().Single())
                    For Each f As Form In g.MdiChildren
                        f.Dispose()
                    Next
                End Using
            End Sub))
    End Sub

    <Fact>
    Public Sub IzvozotGiPisuvaKarticiteDodadeniIliMenuvaniOdDenot()
        ' Only the cards: the holders added or changed since 1.1.2024 (the days back counted from today).
        Dim Tekst As String = "", Moja As String = WTrgP.Zemi.MojaOrgEd
        Try
            VoEkran(Of WTrgP.ObrPrefMaticVoObj)("a-matkonobj",
                Sub(o)
                    Assert.Equal("71", SqlStandIn.Kontrola(o, "txtOrgEd1").Text)
                    SqlStandIn.Kontrola(o, "txtBrDena").Text = (Date.Today - New Date(2024, 1, 1)).Days.ToString()
                    For Each Ime As String In {"chArt", "chSost", "chCeni"}
                        CType(SqlStandIn.Kontrola(o, Ime), CheckBox).Checked = False
                    Next
                    CType(SqlStandIn.Kontrola(o, "chKart"), CheckBox).Checked = True
                    CType(SqlStandIn.Kontrola(o, "cmdObrabotka"), Button).PerformClick()
                    Tekst = SqlStandIn.Kontrola(o, "TekstPoraki").Text
                End Sub,
                Sub()
                    SqlStandIn.ModPrv.GetField("PatekaRaskn").SetValue(Nothing, Papka)
                    WTrgP.Zemi.MojaOrgEd = "71"
                End Sub)
        Finally
            WTrgP.Zemi.MojaOrgEd = Moja
        End Try
        Assert.Contains("Prefrleni se korisnici na kartici", Tekst)
        Assert.Contains("Prefrleni se ceni za korisnici na kartici", Tekst)
        ' 71000001 of card type 0008 (its fixed discount 0) and 71000002 without a type; 71000003
        ' was added in 2023 and not changed since.
        Assert.Equal({String.Join(vbTab, "71", "71000001", "Marija Kartova", "Ohrid", "Ilindenska 71", "6000", "046710001", "7101990455001", "D", "3000.000000", "8", "5.00", "0.00", "Petar Kartov", "7102990455002", "", "", "A71001"),
                      String.Join(vbTab, "71", "71000002", "Stojan Novak", "Struga", "Prespanska 7", "6330", "046710002", "7103990455003", "D", "0.000000", "", "0.00", "", "", "", "", "", "A71002")},
                     File.ReadAllLines(Papka & "KartKor1.txt").Where(Function(r) r.StartsWith("71" & vbTab)).OrderBy(Function(r) r))
        ' The holder's balance: charged 400, paid 150; nothing charged this month.
        Assert.Contains("71000001" & vbTab & "250.00" & vbTab & "0.00", File.ReadAllLines(Papka & "SalKor1.txt"))
        Assert.Contains("INSERT INTO ##PomKartKor71 (Sifra_OE, Sifra_Kor", Sql.Log())
        Assert.Empty(Poraki)
    End Sub

    ''' <summary>Runs one statement on the stand-in (the site's settings in Konfig), as KasaFajlTests does.</summary>
    Private Sub Izvrsi(ByVal Tekst As String)
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand(Tekst, v)
            v.Open()
            k.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Opens a-potv_narac from the menu in a site whose orders to suppliers are unit 71's (Konfig rnar_oe), types the order number over the proposed one and leaves the field; Akcija gets the screen and its items.</summary>
    Private Sub VoNaracka(ByVal Broj As String, ByVal Akcija As Action(Of WTrgP.MaskPotvNarac, DataTable))
        Izvrsi("UPDATE Konfig SET rnar_oe = '71'")
        Try
            VoEkran(Of WTrgP.MaskPotvNarac)("a-potv_narac",
                Sub(m)
                    Dim Pole As Control = SqlStandIn.Kontrola(m, "txtBroj_Nar")
                    Pole.Focus()
                    Pole.Text = Broj
                    SqlStandIn.Kontrola(m, "txtDogovor").Focus()
                    Akcija(m, CType(m.GetType().GetField("TekTabela", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(m), DataTable))
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET rnar_oe = '1'")
        End Try
    End Sub

    <Fact>
    Public Sub PotvrdataNaNarackataOdMenitoSeZacuvuvaISePovtornoNaoga()
        Dim Stavki As String = "", Povtorno As String = ""
        VoNaracka("1", Sub(m, t)
                           Stavki = String.Join(" ", t.Rows.Cast(Of DataRow)().Select(Function(r) r("Sifra_Art").ToString() & "/" & r("Naracka").ToString() & "/" & r("DokCena").ToString()))
                           t.Rows(0)("Naracka") = 25
                           GetType(Control).GetMethod("OnKeyUp", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(m, New Object() {New KeyEventArgs(Keys.F8)})
                       End Sub)
        VoNaracka("1", Sub(m, t) Povtorno = String.Join(" ", t.Rows.Cast(Of DataRow)().Select(Function(r) r("Sifra_Art").ToString() & "/" & r("Naracka").ToString())))
        ' Order 1's coffee: 20 kg at 20, confirmed 25 kg; order 1 is changed, not a new one.
        Assert.Equal("71001/20.0000/20.000000", Stavki)
        Assert.Contains("EXEC SP_IzmeniNaracki @Sifra_oe=71, @Sifra_nar=50, @Broj_nar=1, @identif_br='', @Sifra_Kup='71001',", Sql.Log())
        Assert.Contains("EXEC sp_ZacuvajStaNaracki @Sifra_oe=71, @Sifra_nar=50, @Broj_nar=1, @RBr=1, @Sifra_art='71001', @Kolic=25, @DokCena=20.000000,", Sql.Log())
        Assert.Equal("71001/25.0000", Povtorno)
        Assert.Empty(Poraki)
    End Sub
End Class
