Imports System.IO
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The exports through SQL Server's bcp (issues 19 and 20), in unit 65 (seed/98za-bcp.sql): the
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
        Assert.Contains("001" & vbTab & "Prehrana" & vbTab & vbTab, File.ReadAllLines(Papka & "grupi1.txt"))
        Assert.Contains(File.ReadAllLines(Papka & "Katart1.txt"), Function(r) r.StartsWith("001001" & vbTab & "Brasno T-400 1kg" & vbTab))
        Assert.Equal({"65" & vbTab & "001001" & vbTab & "65.000000" & vbTab & "40.000000"}, File.ReadAllLines(Papka & "Lanvenex1.txt"))
        ' The site's wvoapt.bat is not in PatekaIzv: Shell's error is the program's last message.
        Assert.Equal({"File not found."}, Poraki.Select(Function(p) p.Trim()))
    End Sub
End Class
