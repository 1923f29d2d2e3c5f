Imports System.IO
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The exports through SQL Server's bcp, in unit 65 (seed/98za-bcp.sql): the
''' program's Shell("bcp ...") reaches the stand-in bcp (stubs/Bcp) through a launcher on PATH in
''' the test's own folder; the site's batch files (wvoapt.bat) are not there.
''' </summary>
<Collection("WTrgP")>
Public Class BcpTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)
    Private ReadOnly Papka As String = Path.Combine(Path.GetTempPath(), "WTrgP.Tests-bcp-" & Process.GetCurrentProcess().Id) & Path.DirectorySeparatorChar

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
        Directory.CreateDirectory(Papka & "bin")
        ' The launcher "bcp" on PATH runs the stand-in bcp.exe, as a user sets it up.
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
                    SqlStandIn.ModPrv.GetField("PatekaRaskn").SetValue(Nothing, Papka)
                    SqlStandIn.ModPrv.GetField("PatekaIzv").SetValue(Nothing, Papka)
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
    Public Sub EksportotGiPisuvaArtikliteISostojbataNaEdinicata()
        ' The unit with the register's XML prices (Konfig org_ed_so_ceni_kasa_xml) is 65.
        Dim Tekst As String = ""
        Try
            VoEkran(Of WTrgP.ObrExp)("a-export",
                Sub(o)
                    CType(SqlStandIn.Kontrola(o, "cmdObrabotka"), Button).PerformClick()
                    Tekst = SqlStandIn.Kontrola(o, "TekstPoraki").Text
                End Sub,
                Sub() WTrgP.Zemi.OrgEdSoCeniKasaXML = 65)
        Finally
            WTrgP.Zemi.OrgEdSoCeniKasaXML = 0
        End Try
        Assert.Contains("Prefrleni se sostojbi/ceni", Tekst)
        Assert.Contains(File.ReadAllLines(Papka & "grupi1.txt"), Function(r) r.StartsWith("001" & vbTab & "Prehrana" & vbTab))
        Assert.Contains("65001" & vbTab & "Caj kamilica 65" & vbTab & "5310000650010" & vbTab & "kg" & vbTab & "000001" & vbTab & "2" & vbTab & "M", File.ReadAllLines(Papka & "Katart1.txt"))
        Assert.Equal({"65" & vbTab & "65001" & vbTab & "65.000000" & vbTab & "40.000000"}, File.ReadAllLines(Papka & "Lanvenex1.txt"))
        ' The site's wvoapt.bat is not in PatekaIzv: Shell's error is the program's last message.
        Assert.Equal({"File not found."}, Poraki.Select(Function(p) p.Trim()))
    End Sub

    <Fact>
    Public Sub PrefrlanjetoVoObjektotGiPisuvaArtikliteSostojbataICeniteNaEdinicata()
        ' The user's own unit is 65; the articles changed or received in the last so many days,
        ' without the loyalty cards. The screen counts the days back from today: 1000 at the real
        ' clock (17.12.2026), later as many as reach back past unit 65's receipt of 10.6.2024.
        Dim BrDena As Integer = Math.Max(1000, (Date.Today - New Date(2024, 6, 10)).Days + 30)
        Dim Moja As String = WTrgP.Zemi.MojaOrgEd
        Dim Tekst As String = ""
        Try
            VoEkran(Of WTrgP.ObrPrefMaticVoObj)("a-matkonobj",
                Sub(o)
                    Assert.Equal("65", SqlStandIn.Kontrola(o, "txtOrgEd1").Text)
                    SqlStandIn.Kontrola(o, "txtBrDena").Text = CStr(BrDena)
                    CType(SqlStandIn.Kontrola(o, "chKart"), CheckBox).Checked = False
                    CType(SqlStandIn.Kontrola(o, "cmdObrabotka"), Button).PerformClick()
                    Tekst = SqlStandIn.Kontrola(o, "TekstPoraki").Text
                End Sub,
                Sub() WTrgP.Zemi.MojaOrgEd = "65")
        Finally
            WTrgP.Zemi.MojaOrgEd = Moja
        End Try
        Assert.Contains("Prefrleni se razliki", Tekst)
        Assert.Equal({"65001" & vbTab & "Caj kamilica 65"}, File.ReadAllLines(Papka & "KatArt1.txt").Select(Function(r) String.Join(vbTab, r.Split(vbTab(0)).Take(2))))
        Assert.Equal({"65001" & vbTab & "40.000000" & vbTab & "65.000000"}, File.ReadAllLines(Papka & "LanveNex1.txt"))
        Assert.Equal({"65001" & vbTab & "100.000000" & vbTab & "0.000000" & vbTab & "40.000000" & vbTab & "S"}, File.ReadAllLines(Papka & "PoslCeni.txt"))
        Assert.Equal("", File.ReadAllText(Papka & "KartKor1.txt"))
        Assert.Empty(Poraki)
    End Sub

    <Fact>
    Public Sub PrefrlanjetoBezCeniGiBriseCeniteOdPrethodnoto()
        ' A run with the prices, then one with the prices box unticked: the prices file the unit
        ' reads is emptied, so it does not take the old prices again.
        Dim BrDena As Integer = Math.Max(1000, (Date.Today - New Date(2024, 6, 10)).Days + 30)
        Dim Moja As String = WTrgP.Zemi.MojaOrgEd
        Try
            For Each Ceni As Boolean In {True, False}
                VoEkran(Of WTrgP.ObrPrefMaticVoObj)("a-matkonobj",
                    Sub(o)
                        SqlStandIn.Kontrola(o, "txtBrDena").Text = CStr(BrDena)
                        CType(SqlStandIn.Kontrola(o, "chKart"), CheckBox).Checked = False
                        CType(SqlStandIn.Kontrola(o, "chCeni"), CheckBox).Checked = Ceni
                        CType(SqlStandIn.Kontrola(o, "cmdObrabotka"), Button).PerformClick()
                    End Sub,
                    Sub() WTrgP.Zemi.MojaOrgEd = "65")
                If Ceni Then Assert.NotEmpty(File.ReadAllLines(Papka & "PoslCeni.txt"))
            Next
        Finally
            WTrgP.Zemi.MojaOrgEd = Moja
        End Try
        Assert.Equal("", File.ReadAllText(Papka & "PoslCeni.txt"))
        Assert.Empty(Poraki)
    End Sub
    <Fact>
    Public Sub KonsolidacijataGiPisuvaZalihiteNaEdinicataZaSkenerot()
        Dim Tekst As String = ""
        ' The installation's c:\Scanpal: this Mono takes it as the folder c:/Scanpal of the working
        ' folder (backslashes as folders, case kept), the C:/Scanpal/ that ships beside the exe.
        VoEkran(Of WTrgP.ObrKonScanpal)("a-konscanpal",
            Sub(o)
                SqlStandIn.Kontrola(o, "txtSifOE").Text = "65"
                CType(SqlStandIn.Kontrola(o, "chSiteArt"), CheckBox).Checked = True
                CType(SqlStandIn.Kontrola(o, "cmdObrabotka"), Button).PerformClick()
                Tekst = SqlStandIn.Kontrola(o, "TekstPoraki").Text
            End Sub)
        Dim Redovi As String() = File.ReadAllLines("c:/Scanpal/Lanvenex_s.txt")
        File.Delete("c:/Scanpal/Lanvenex_s.txt")
        ' Unit 65's stock of 65001, then every other article with nothing (all articles checked).
        Assert.Equal("65001" & vbTab & "100.000000" & vbTab & "35.000000" & vbTab & "40.000000" & vbTab, Redovi(0))
        Assert.Contains("001001" & vbTab & "0.000000" & vbTab & "0.000000" & vbTab & "0.000000" & vbTab, Redovi)
        Assert.Contains("Prefrleni se zalihi, ceni", Tekst)
        ' The site's c:\scanpal\wprati.bat is not there: Shell's error is the program's message.
        Assert.Equal({"File not found."}, Poraki.Select(Function(p) p.Trim()))
    End Sub

    ''' <summary>Runs SQL text on the stand-in, as the operator.</summary>
    Private Sub Izvrsi(ByVal Tekst As String)
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand(Tekst, v)
            v.Open()
            k.ExecuteNonQuery()
        End Using
    End Sub

    <Fact>
    Public Sub KonsolidacijataSoSiteArtikliGiPrakaSamoDozvolenite()
        ' Konfig prov_optdozv Z, unit 92 (no stock rows), all articles checked: the yogurt 920003
        ' the unit may keep (OptZalPoOe Dozvoleno D) goes to the scanner, the cheese 920002 it may
        ' not keep (N) does not.
        Izvrsi("UPDATE Konfig SET prov_optdozv = 'Z'")
        Try
            VoEkran(Of WTrgP.ObrKonScanpal)("a-konscanpal",
                Sub(o)
                    SqlStandIn.Kontrola(o, "txtSifOE").Text = "92"
                    CType(SqlStandIn.Kontrola(o, "chSiteArt"), CheckBox).Checked = True
                    CType(SqlStandIn.Kontrola(o, "cmdObrabotka"), Button).PerformClick()
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET prov_optdozv = NULL")
        End Try
        Dim Sifri As String() = File.ReadAllLines("c:/Scanpal/Lanvenex_s.txt").Select(Function(r) r.Split(vbTab(0))(0)).ToArray()
        File.Delete("c:/Scanpal/Lanvenex_s.txt")
        Assert.Contains("920003", Sifri)
        Assert.DoesNotContain("920002", Sifri)
    End Sub

    <Fact>
    Public Sub KonsolidacijataBezEdinicaNePravNista()
        Dim Tekst As String = ""
        VoEkran(Of WTrgP.ObrKonScanpal)("a-konscanpal",
            Sub(o)
                SqlStandIn.Kontrola(o, "txtSifOE").Text = ""
                CType(SqlStandIn.Kontrola(o, "cmdObrabotka"), Button).PerformClick()
                Tekst = SqlStandIn.Kontrola(o, "TekstPoraki").Text
            End Sub)
        ' The screen's own message; nothing is exported and no batch file is started.
        Assert.Equal("Nepostoi OE", Tekst)
        Assert.Empty(Poraki)
    End Sub
End Class
