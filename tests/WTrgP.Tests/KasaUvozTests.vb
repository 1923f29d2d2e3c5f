' Checks that the a-raskn register screen stores each kind of transfer file: count sheets, orders,
' fiscal turnover, card holders' turnover and sales by serial number. Each test has Rasknizi write
' its rows into a per-process temp folder and point the program's PatekaRaskn field there.
' Rasknizi then opens the screen inside the started program, runs processing and returns the
' screen's message text. The test checks the logged procedure call, that text and the stored rows,
' which Vrednost reads back as one string. Any unexpected window lands in Poraki, so each test
' that asserts it empty fails on stray messages.
Imports System.IO
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The register's other files of a-raskn (ObrRasknKasa), in unit 63 (seed/98y-kasauvoz.sql): count
''' sheets, orders, fiscal turnover, card holders' turnover and sales by serial number, each file
''' in the transfer folder loaded on the server (BULK INSERT) and stored by the screen.
''' </summary>
<Collection("WTrgP")>
Public Class KasaUvozTests
    ''' <summary>
    ''' Shared through the "WTrgP" collection, so these tests do not run in parallel with the
    ''' collection's other classes.
    ''' </summary>
    Private ReadOnly Sql As SqlStandIn
    ''' <summary>
    ''' xUnit builds a new instance per test, so this list starts empty for every Fact.
    ''' </summary>
    Private ReadOnly Poraki As New List(Of String)
    ''' <summary>
    ''' The process id keeps simultaneous runs apart, and the trailing separator lets Papka &amp;
    ''' Ime form a full path by plain concatenation.
    ''' </summary>
    Private ReadOnly Papka As String = Path.Combine(Path.GetTempPath(), "WTrgP.Tests-kasauvoz-" & Process.GetCurrentProcess().Id) & Path.DirectorySeparatorChar

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
        Directory.CreateDirectory(Papka)
    End Sub

    ''' <summary>Runs SQL text on the stand-in, as the operator; the first value it gives.</summary>
    Private Function Vrednost(ByVal Tekst As String) As String
        ' Pooling is off, so every query opens its own connection and none stays open between
        ' tests.
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand(Tekst, v)
            v.Open()
            ' Convert.ToString turns a null or DBNull result into an empty string; a count of no
            ' rows comes back as "0".
            Return Convert.ToString(k.ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' Runs a-raskn (the sales file's posting unchecked) on the file of that name (its rows) in the
    ''' transfer folder, answering the screen's question with yes; the screen's messages.
    ''' </summary>
    Private Function Rasknizi(ByVal Ime As String, ByVal ParamArray Redovi As String()) As String
        ' Every row, the last included, ends with CRLF, so the last row also ends in the "\n" row
        ' terminator the bulk call names.
        File.WriteAllText(Papka & Ime, String.Join(vbCrLf, Redovi) & vbCrLf)
        ' Set before the screen opens, so processing looks for the file in Papka.
        SqlStandIn.ModPrv.GetField("PatekaRaskn").SetValue(Nothing, Papka)
        Dim Tekst As String = ""
        Try
            Assert.True(Sql.Zapocni("", "", Sub(f) SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
                Sub(g)
                    ' The WinForms timer ticks on the UI thread, so it can still answer windows
                    ' while the screen's processing waits on them.
                    Using Tajmer As New System.Windows.Forms.Timer With {.Interval = 200}
                        AddHandler Tajmer.Tick,
                            Sub()
                                ' A snapshot, because closing forms changes Application.OpenForms
                                ' during the loop; the main window and MDI screens are left alone.
                                For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso Not x.IsMdiChild AndAlso x IsNot g).ToList()
                                    ' The screen's question is answered yes; any other window is
                                    ' recorded and closed so that Assert.Empty(Poraki) fails.
                                    If TypeOf f Is WTrgP.MsgKraj Then
                                        CType(SqlStandIn.Kontrola(f, "KopceDA"), Button).PerformClick()
                                    Else
                                        Poraki.Add(SqlStandIn.TekstNaPoraka(f))
                                        f.Close()
                                    End If
                                Next
                            End Sub
                        Tajmer.Start()
                        SqlStandIn.Meni("a-raskn")()
                        ' Single fails if the menu entry opened no screen or more than one.
                        Dim o As WTrgP.ObrRasknKasa = g.MdiChildren.OfType(Of WTrgP.ObrRasknKasa)().Single()
                        ' Unchecked so the run leaves out the sales file's posting.
                        CType(SqlStandIn.Kontrola(o, "chPromet"), CheckBox).Checked = False
                        CType(SqlStandIn.Kontrola(o, "cmdObrabotka"), Button).PerformClick()
                        ' PerformClick runs the processing synchronously, so the message box
                        ' already holds the full run's text.
                        Tekst = SqlStandIn.Kontrola(o, "TekstPoraki").Text
                        ' Disposing the MDI screens means the next test opens a fresh screen.
                        For Each f As Form In g.MdiChildren
                            f.Dispose()
                        Next
                    End Using
                End Sub))
        Finally
            ' Runs even when the run throws; only the file goes, the folder stays for later tests.
            File.Delete(Papka & Ime)
        End Try
        Return Tekst
    End Function

    ''' <summary>
    ''' The expected string is ordered by Broj, then Sifra_art: sheet 1's one row, then sheet 2's
    ''' two rows.
    ''' </summary>
    <Fact>
    Public Sub PopisniListiOdKasataSeZacuvuvaat()
        ' Sheet 1 of unit 63's count of 10.4.2027 is stored already; sheet 2 is new.
        Dim Tekst As String = Rasknizi("WPopis1.txt", "63,1,2027-04-10,001001,3", "63,2,2027-04-10,001002,4", "63,2,2027-04-10,002001,6")
        Assert.Contains("EXEC sp_Citaj_BulkPopis @BulkFile='" & Papka & "WPopis1.txt', @BulkFieldTerminator=',', @BulkRowTerminator='\n'", Sql.Log())
        Assert.Contains("Zemeni podatoci od popis vo TMP. od WPopis1.txt", Tekst)
        Assert.Contains("Vneseni novi zapisi vo popisni listi.", Tekst)
        Assert.Equal("1 001001 3, 2 001002 4, 2 002001 6", Vrednost("SELECT group_concat(Broj || ' ' || Sifra_art || ' ' || Popis, ', ') FROM (SELECT * FROM LPopis WHERE IDPopis = 63 ORDER BY Broj, Sifra_art)"))
        Assert.Empty(Poraki)
    End Sub

    <Fact>
    Public Sub PopisBezOtvorenPopisNeSeZacuvuva()
        Dim Tekst As String = Rasknizi("WPopis2.txt", "63,1,2027-04-11,001001,1")
        ' No count of unit 63 on 11.4.2027: the screen says so and stores nothing.
        Assert.Contains("Popisot za org.ed. 63 od 04/11/2027 00:00:00 ne e otvoren", Tekst)
        ' Joined through Popis by date, so 0 means no line was stored under any count of that day.
        Assert.Equal("0", Vrednost("SELECT COUNT(*) FROM LPopis l JOIN Popis p ON p.IDPopis = l.IDPopis WHERE date(p.Datum) = '2027-04-11'"))
    End Sub

    <Fact>
    Public Sub NarackaOdKasataSeZacuvuva()
        Dim Tekst As String = Rasknizi("WNarac1.txt", "63,7,2027-04-12,001001,5,brasno", "63,7,2027-04-12,002001,2,sok")
        Assert.Contains("EXEC sp_Citaj_BulkNaracki @BulkFile='" & Papka & "WNarac1.txt'", Sql.Log())
        Assert.Contains("Vnesena naracka 63/7", Tekst)
        ' The rows carry a sixth, description field, so the call without description is not used.
        Assert.DoesNotContain("sp_Citaj_BulkNaracki_BezOpis", Sql.Log())
        ' Stored as order type 940 (no DefTipNarRaskn), the description as the item's name.
        Assert.Equal("940 2027-04-12: 001001 5 brasno, 002001 2 sok", Vrednost("SELECT n.Sifra_nar || ' ' || date(n.Datum_nar) || ': ' || group_concat(s.Sifra_Art || ' ' || s.Kolic || ' ' || s.ImeMat, ', ') FROM Naracki n JOIN StaNaracki s ON s.NarID = n.NarID WHERE n.Sifra_oe = 63 AND n.Broj_nar = 7"))
        Assert.Empty(Poraki)
    End Sub

    <Fact>
    Public Sub StavkiteNaNarackataOdKasataImaatRedniBroevi()
        ' Each line of an order keeps its own number, in the file's order.
        Dim Tekst As String = Rasknizi("WNarac2.txt", "63,8,2027-04-13,001001,1,brasno", "63,8,2027-04-13,002001,3,sok")
        Assert.Contains("Vnesena naracka 63/8", Tekst)
        ' Ordering by StaNarID follows insertion, so RBr 1 and 2 match the file's row order.
        Assert.Equal("1 001001, 2 002001", Vrednost("SELECT group_concat(r, ', ') FROM (SELECT s.RBr || ' ' || s.Sifra_Art AS r FROM Naracki n JOIN StaNaracki s ON s.NarID = n.NarID WHERE n.Sifra_oe = 63 AND n.Broj_nar = 8 ORDER BY s.StaNarID)"))
    End Sub

    <Fact>
    Public Sub FiskalenPrometSeZacuvuva()
        Dim Tekst As String = Rasknizi("WFisk1.txt", "63,2027-04-14,1,1180,105,0,1000,85,200,12,30")
        Assert.Contains("EXEC sp_Citaj_BulkFisk @BulkFile='" & Papka & "WFisk1.txt'", Sql.Log())
        Assert.Contains("Vnesen fiskalen promet 63-", Tekst)
        ' POsn1 and POsn2 are expected as 18 and 5, values the file row does not hold.
        Assert.Equal("2027-04-14 1 1180 105 1000 85 200 12 30 18 5", Vrednost("SELECT date(Datum_Dok) || ' ' || BrKasa || ' ' || Tar1 || ' ' || Tar2 || ' ' || Gotovina || ' ' || Cek || ' ' || Kredit || ' ' || Br_Smetki || ' ' || Linii || ' ' || POsn1 || ' ' || POsn2 FROM FiskProm WHERE Sifra_OE = 63"))
        Assert.Empty(Poraki)
    End Sub

    <Fact>
    Public Sub PrometNaKarticiteSeZacuvuva()
        ' Holder 63000001's entry is stored with his client; holder 63000099 is not known.
        Dim Tekst As String = Rasknizi("WKart1.txt", "63,63,6301,63000001,1,2027-04-15,450,0,F,45", "63,63,6302,63000099,1,2027-04-15,90,0,F,9")
        Assert.Contains("EXEC sp_Citaj_BulkKartKor @BulkFile='" & Papka & "WKart1.txt'", Sql.Log())
        Assert.DoesNotContain("sp_Citaj_BulkKartKor_BezKlubDolzi", Sql.Log())
        Assert.Contains("Vneseni novi zapisi vo Kartici.", Tekst)
        ' Only one entry is expected: the known holder's row with client 63001; nothing is stored
        ' for 63000099.
        Assert.Equal("6301 63000001 450 F 63001 45", Vrednost("SELECT group_concat(Broj_Ska || ' ' || Sifra_Kor || ' ' || Dolzi || ' ' || FraUpl || ' ' || Sifra_Kup || ' ' || KlubDolzi, ', ') FROM KartProm WHERE Sifra_Oe = 63"))
        Assert.Empty(Poraki)
    End Sub

    <Fact>
    Public Sub ProdazbaSoKontrolniBroeviSeZacuvuva()
        ' The fifth field is empty in both rows; each serial number becomes its own row.
        Dim Tekst As String = Rasknizi("WGB1.txt", "63,04/16/2027,001002,SN63-1,,63,1", "63,04/16/2027,001002,SN63-2,,63,1")
        Assert.Contains("EXEC sp_Citaj_BulkProdSoKontr @BulkFile='" & Papka & "WGB1.txt'", Sql.Log())
        Assert.Contains("Vneseni novi zapisi vo ProdKontrSer.", Tekst)
        ' Datum comes back as stored, month first, as the file gave it.
        Assert.Equal("04/16/2027 001002 SN63-1 63 1, 04/16/2027 001002 SN63-2 63 1", Vrednost("SELECT group_concat(Datum || ' ' || Sifra_Art || ' ' || KontrSer1 || ' ' || Cena || ' ' || Kolic, ', ') FROM ProdKontrSer WHERE Sifra_Mark = 63"))
        Assert.Empty(Poraki)
    End Sub

End Class
