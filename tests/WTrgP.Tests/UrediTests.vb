Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The devices, from the tile box the workstation UREDI gets from KonfMeniUser (WTrgP started
''' with OZN=UREDI): the scale on a serial line (a-magstavr), labels of changed prices
''' (a-pec_labeli), scanner orders (a-nar-odscanpal) and the OIC fiscal printer. A serial device is
''' played on the far end of a socat pty pair whose near end is the COM port (RS232_COM&lt;n&gt;).
''' </summary>
<Collection("WTrgP")>
Public Class UrediTests
    Implements IDisposable, IClassFixture(Of UrediTests.Stampac)
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Labeli As Stampac
    Private ReadOnly Poraki As New List(Of String)
    Private ReadOnly Papka As String = Path.Combine(Path.GetTempPath(), "WTrgP.Tests-uredi-" & Guid.NewGuid().ToString("N"))

    ''' <summary>
    ''' A CUPS server of the tests' own (cupsd on a socket, CUPS_SERVER) with the queues Labeli (the
    ''' first, so the default) and PDF, whose jobs stay in its spool folder. It starts before the
    ''' program first asks for printers, which Mono and CUPS then keep for the process.
    ''' </summary>
    Public Class Stampac
        Implements IDisposable
        Public ReadOnly Spool As String
        Private ReadOnly Cupsd As Process

        Public Sub New()
            Dim D As String = Path.Combine(Path.GetTempPath(), "WTrgP.Tests-cups-" & Guid.NewGuid().ToString("N"))
            Spool = Path.Combine(D, "spool")
            For Each p As String In {"spool", "cache", "state", "log", "tmp"}
                Directory.CreateDirectory(Path.Combine(D, p))
            Next
            File.WriteAllText(Path.Combine(D, "cupsd.conf"), "Listen " & D & "/cups.sock" & vbLf & "PreserveJobFiles Yes" & vbLf &
                              "<Policy default>" & vbLf & "<Limit All>" & vbLf & "Order deny,allow" & vbLf & "</Limit>" & vbLf & "</Policy>" & vbLf)
            File.WriteAllText(Path.Combine(D, "cups-files.conf"), "FileDevice Yes" & vbLf & "ServerRoot " & D & vbLf & "RequestRoot " & Spool & vbLf &
                              "CacheDir " & D & "/cache" & vbLf & "StateDir " & D & "/state" & vbLf & "TempDir " & D & "/tmp" & vbLf & "ErrorLog " & D & "/log/error_log" & vbLf)
            Cupsd = Process.Start(New ProcessStartInfo("cupsd", "-f -c " & D & "/cupsd.conf -s " & D & "/cups-files.conf") With {.UseShellExecute = False})
            Environment.SetEnvironmentVariable("CUPS_SERVER", D & "/cups.sock")
            For i As Integer = 1 To 50
                If File.Exists(D & "/cups.sock") Then Exit For
                Thread.Sleep(100)
            Next
            Process.Start(New ProcessStartInfo("lpadmin", "-p Labeli -E -v file:/dev/null -m raw") With {.UseShellExecute = False}).WaitForExit()
            ' The printer the shipped Pret.xml names (the README's PDF); its jobs go to the same spool.
            Process.Start(New ProcessStartInfo("lpadmin", "-p PDF -E -v file:/dev/null -m raw") With {.UseShellExecute = False}).WaitForExit()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Cupsd.Kill()
        End Sub
    End Class

    Public Sub New(ByVal Fixture As SqlStandIn, ByVal Printer As Stampac)
        Sql = Fixture
        Labeli = Printer
        Directory.CreateDirectory(Papka)
        SqlStandIn.Postavi("MeniOznPCIkona", "UREDI")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SqlStandIn.Postavi("MeniOznPCIkona", "")
    End Sub

    ''' <summary>Opens a code of the UREDI tile box as the workstation's menu holds it.</summary>
    Private Shared Function OdUredi(ByVal Kod As String) As Action
        Return Sub()
                   Dim Kvadrati = CType(GetType(WTrgP.MeniDef).GetField("MeniKvadr", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).GetValue(Nothing), String()())
                   Assert.Equal({"Uredi", "a-magstavr", "a-pec_labeli", "a-nar-odscanpal"}, Kvadrati(0))
                   SqlStandIn.Meni(Kod)()
               End Sub
    End Function

    ''' <summary>Runs Test with COM n on a socat pty pair; Test plays the device on its far end.</summary>
    Private Sub SoUred(ByVal Com As Integer, ByVal Test As Action(Of FileStream))
        Dim Port As String = Path.Combine(Papka, "com" & Com), Ured As String = Path.Combine(Papka, "ured" & Com)
        Dim Socat As Process = Process.Start(New ProcessStartInfo("socat", "pty,raw,echo=0,link=" & Port & " pty,raw,echo=0,link=" & Ured) With {.UseShellExecute = False})
        Try
            For i As Integer = 1 To 50
                If File.Exists(Port) AndAlso File.Exists(Ured) Then Exit For
                Thread.Sleep(100)
            Next
            Environment.SetEnvironmentVariable("RS232_COM" & Com, Port)
            Using Drug As New FileStream(Ured, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1)
                Test(Drug)
            End Using
        Finally
            Socat.Kill()
        End Try
    End Sub

    ''' <summary>
    ''' Starts the program and runs Otvori in its main window. A timer of the test's own hands each
    ''' open window outside the main one to Korak at every tick; one that Korak does not answer (False)
    ''' is closed and its text written down in Poraki. Korak must not wait: a device's dialog opens
    ''' its port after a DoEvents in its Load, or runs its whole transfer in a tick of its own.
    ''' </summary>
    Private Sub VoGlaven(ByVal Otvori As Action(Of WTrgP.mdiPrv), ByVal Korak As Func(Of Form, Boolean))
        Assert.True(Sql.Zapocni("", "", Sub(f) SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
            Sub(g)
                Using Tajmer As New System.Windows.Forms.Timer With {.Interval = 200}
                    AddHandler Tajmer.Tick,
                        Sub()
                            For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso Not x.IsMdiChild AndAlso x IsNot g).ToList()
                                If Not Korak(f) Then
                                    Poraki.Add(SqlStandIn.TekstNaPoraka(f))
                                    f.Close()
                                End If
                            Next
                        End Sub
                    Tajmer.Start()
                    Otvori(g)
                End Using
            End Sub))
    End Sub

    ''' <summary>Types into a field as a user does, so that its Validated handler runs.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Pole As String, ByVal Tekst As String, ByVal Sledno As String)
        SqlStandIn.Kontrola(Ekran, Pole).Focus()
        SqlStandIn.Kontrola(Ekran, Pole).Text = Tekst
        SqlStandIn.Kontrola(Ekran, Sledno).Focus()
        Application.DoEvents()
    End Sub

    Private Shared Sub Cekaj(ByVal Uslov As Func(Of Boolean), ByVal Sekundi As Integer)
        Dim Kraj As Date = Date.Now.AddSeconds(Sekundi)
        While Not Uslov() AndAlso Date.Now < Kraj
            Application.DoEvents()
            Thread.Sleep(50)
        End While
    End Sub

    <Fact>
    Public Sub VagaNaSeriskaLinijaJaDavaKolicinataNaStavkata()
        ' The scale (SeriskiOdVaga) sends CR-terminated lines, here every 250 ms; the weight is
        ' characters 8-15. Once no line comes for about five seconds the weight is stable and fills
        ' the row.
        Dim Tezina As String = "", Kolic As String = ""
        SoUred(1, Sub(Ured)
                      Using Zapri As New ManualResetEventSlim
                          Dim Vaga As New Thread(Sub()
                                                     Dim Red As Byte() = Text.Encoding.ASCII.GetBytes("ST,GS,+ 0012.345kg" & vbCr)
                                                     While Not Zapri.Wait(250)
                                                         Ured.Write(Red, 0, Red.Length)
                                                     End While
                                                 End Sub)
                          Vaga.Start()
                          Try
                              VoGlaven(
                                  Sub(g)
                                      OdUredi("a-magstavr")()
                                      Dim m As WTrgP.MaskMagStavr = g.MdiChildren.OfType(Of WTrgP.MaskMagStavr)().Single()
                                      Vnesi(m, "txtSifOETros", "1", "txtSifDok")
                                      Vnesi(m, "txtSifDok", "20", "txtBrDok")
                                      SqlStandIn.Kontrola(m, "txtSifra_kup").Focus()
                                      Application.DoEvents()
                                      CType(SqlStandIn.Kontrola(m, "cmdOdVaga"), Button).PerformClick()
                                      Kolic = CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd).Pole("kolic", 1)
                                      CType(SqlStandIn.Kontrola(m, "cmdPotv"), Button).PerformClick()
                                      CType(SqlStandIn.Kontrola(m, "cmdKraj"), Button).PerformClick()
                                  End Sub,
                                  Function(v)
                                      If TypeOf v IsNot WTrgP.NorrelorOdVaga Then
                                          Return False
                                      ElseIf Tezina <> "" Then
                                          ' Stable: the row is filled and the dialog clears its weight.
                                          If SqlStandIn.Kontrola(v, "txtTezina").Text = "" Then CType(SqlStandIn.Kontrola(v, "cmdVoRed"), Button).PerformClick()
                                      ElseIf SqlStandIn.Kontrola(v, "txtSifArt").Text = "" Then
                                          Vnesi(v, "txtSifArt", "001001", "txtTara")
                                      ElseIf SqlStandIn.Kontrola(v, "txtTezina").Text <> "" Then
                                          Tezina = SqlStandIn.Kontrola(v, "txtTezina").Text
                                          Zapri.Set()
                                      End If
                                      Return True
                                  End Function)
                          Finally
                              Zapri.Set()
                              Vaga.Join()
                          End Try
                      End Using
                  End Sub)

        Assert.Empty(Poraki)
        Assert.Equal(12.345D, CDec(Tezina))
        Assert.Equal(12.345D, CDec(Kolic))
        Dim Log As String = Sql.Log()
        Assert.Contains("EXEC SP_ZacuvajDokr @Sifra_oe=1, @Sifra_dok=20", Log)
        Assert.Matches("EXEC sp_ZacuvajMagStavr @DokrId=\d+, @Rbr=1, @Sifra_Oe='1', @VlIzl='V', @Sifra_Art='001001', @Kolic=12\.345", Log)
    End Sub

    <Fact>
    Public Sub SkenerotPrakaZapisiOdKoiSePraviNaracka()
        ' scanpal_xp 'X': after the installation's c:\scanpal\wzemi.bat, ScanRut takes the records
        ' on COM Port_Scanp (3): "qyqy", the record, a two-character sum and CR, answered ACK; the
        ' first record counts the others ("qkqk2"), three Chr(200) end. A record is the article's
        ' code (6 characters) and the quantity.
        Dim Bat As String = Path.Combine(Environment.CurrentDirectory, "c:\scanpal\wzemi.bat")
        Dim Mapa As String = Path.Combine(Environment.CurrentDirectory, "c:")
        Process.Start("sh", "-c ""mkdir -p '" & Mapa & "/scanpal' && printf '#!/bin/sh\n' > '" & Bat & "' && chmod +x '" & Bat & "' && cp '" & Bat & "' '" & Mapa & "/scanpal/wzemi.bat'""").WaitForExit()
        Dim Zapisi As New List(Of Byte)
        For Each z As String In {"qkqk2", "0010015", "0010023"}
            Dim Suma As Integer = ("qyqy" & z).Sum(Function(c) AscW(c))
            Zapisi.AddRange(Text.Encoding.ASCII.GetBytes("qyqy" & z))
            Zapisi.AddRange({Suma \ 256, Suma Mod 256}.Select(Function(b) CByte(If(b = 13, 14, b))))
            Zapisi.Add(13)
        Next
        Zapisi.AddRange({200, 200, 200})
        Dim Tekst As String = ""

        Try
            SoUred(3, Sub(Ured)
                          ' The scanner sends once the program asks (NAK).
                          Dim Skener As New Thread(Sub()
                                                       Try
                                                           Dim Primeno As String = ""
                                                           While Not Primeno.Contains("NAK")
                                                               Primeno &= ChrW(Ured.ReadByte())
                                                           End While
                                                           Ured.Write(Zapisi.ToArray(), 0, Zapisi.Count)
                                                       Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is ArgumentException
                                                           ' The line went down: nothing was asked.
                                                       End Try
                                                   End Sub) With {.IsBackground = True}
                          Skener.Start()
                          VoGlaven(
                              Sub(g)
                                  OdUredi("a-nar-odscanpal")()
                                  Dim o As WTrgP.ObrDokOdScanpal = g.MdiChildren.OfType(Of WTrgP.ObrDokOdScanpal)().Single()
                                  Vnesi(o, "txtSifra_kup", "000001", "txtDatum")
                                  CType(SqlStandIn.Kontrola(o, "cmdObrabotka"), Button).PerformClick()
                                  Tekst = SqlStandIn.Kontrola(o, "TekstPoraki").Text
                                  CType(SqlStandIn.Kontrola(o, "cmdKraj"), Button).PerformClick()
                              End Sub,
                              Function(f) TypeOf f Is WTrgP.ScanRut)
                      End Sub)
        Finally
            Process.Start("rm", "-rf '" & Bat & "' '" & Mapa & "'").WaitForExit()
        End Try

        ' The one window besides: how many copies to print (Izbor.Opcii), closed, so none.
        Assert.Single(Poraki)
        Assert.Contains("Prevzemeno vo dokument 1-951/1", Tekst)
        Dim Log As String = Sql.Log()
        Assert.Contains("EXEC SP_ZacuvajNaracki @Sifra_oe=1, @Sifra_nar=951, @Broj_nar=1 OUTPUT, @identif_br='', @Sifra_Kup='000001'", Log)
        Assert.Contains("@Broj_nar=1, @RBr=1, @Sifra_art='001001', @Kolic=5,", Log)
        Assert.Contains("@Broj_nar=1, @RBr=2, @Sifra_art='001002', @Kolic=3,", Log)
    End Sub

    <Fact>
    Public Sub SkenerotScanpalPrakaZapisSoSumaNa200()
        ' scanpal_xp 'D': ScanpalRut reads COM 1 unasked, in the same protocol. The record 0010010099
        ' (99 of 001001) sums to 968, so its sum's second character is Chr(200), yet only three end.
        Dim Bat As String = Path.Combine(Environment.CurrentDirectory, "c:\scanpal\wzemi.bat")
        Dim Mapa As String = Path.Combine(Environment.CurrentDirectory, "c:")
        Process.Start("sh", "-c ""mkdir -p '" & Mapa & "/scanpal' && printf '#!/bin/sh\n' > '" & Bat & "' && chmod +x '" & Bat & "' && cp '" & Bat & "' '" & Mapa & "/scanpal/wzemi.bat'""").WaitForExit()
        Dim Zapisi As New List(Of Byte)
        For Each z As String In {"qkqk2", "0010023", "0010010099"}
            Dim Suma As Integer = ("qyqy" & z).Sum(Function(c) AscW(c))
            Zapisi.AddRange(Text.Encoding.ASCII.GetBytes("qyqy" & z))
            Zapisi.AddRange({Suma \ 256, Suma Mod 256}.Select(Function(b) CByte(If(b = 13, 14, b))))
            Zapisi.Add(13)
        Next
        Zapisi.AddRange({200, 200, 200})
        Using k As New SqlClient.SqlCommand("UPDATE Konfig SET scanpal_xp = 'D'", New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"))
            k.Connection.Open()
            k.ExecuteNonQuery()
            Try
                SoUred(1, Sub(Ured)
                              ' Waits in the line until the dialog reads it.
                              Ured.Write(Zapisi.ToArray(), 0, Zapisi.Count)
                              VoGlaven(
                                  Sub(g)
                                      OdUredi("a-nar-odscanpal")()
                                      Dim o As WTrgP.ObrDokOdScanpal = g.MdiChildren.OfType(Of WTrgP.ObrDokOdScanpal)().Single()
                                      Vnesi(o, "txtSifra_kup", "000001", "txtDatum")
                                      CType(SqlStandIn.Kontrola(o, "cmdObrabotka"), Button).PerformClick()
                                      CType(SqlStandIn.Kontrola(o, "cmdKraj"), Button).PerformClick()
                                  End Sub,
                                  Function(f) TypeOf f Is WTrgP.ScanpalRut)
                          End Sub)
            Finally
                k.CommandText = "UPDATE Konfig SET scanpal_xp = 'X'"
                k.ExecuteNonQuery()
                k.Connection.Dispose()
                Process.Start("rm", "-rf '" & Bat & "' '" & Mapa & "'").WaitForExit()
            End Try
        End Using

        ' Only how many copies to print: no warning of a record missing.
        Assert.Single(Poraki)
        Assert.Contains("@RBr=2, @Sifra_art='001001', @Kolic=99,", Sql.Log())
    End Sub

    <Fact>
    Public Sub ProdazbaNaKasaSePecatiNaOicFiskalniotPrinter()
        ' Konfig.xml's FiscPrn D (set here as the start would read it) sends the register's receipt
        ' to IzvFiscDuna, the OIC printer's driver, which reads the sale's items back.
        Dim OicLog As String = Path.Combine(Papka, "oic.log")
        Environment.SetEnvironmentVariable("OICFISCAL_LOG", OicLog)
        VoGlaven(
            Sub(g)
                WTrgP.Zemi.FiscPrn = "D"
                SqlStandIn.Meni("a-prod")()
                Dim m As WTrgP.MaskProd = g.MdiChildren.OfType(Of WTrgP.MaskProd)().Single()
                Vnesi(m, "txtSifArt", "002001", "txtKolic")
                CType(SqlStandIn.Kontrola(m, "cmdPotvPec"), Button).PerformClick()
                CType(SqlStandIn.Kontrola(m, "cmdKraj"), Button).PerformClick()
            End Sub,
            Function(f)
                If TypeOf f Is WTrgP.KorNajavi Then
                    SqlStandIn.VnesiNajava(f, "operator", "lozinka")
                ElseIf TypeOf f Is WTrgP.NorrelorNacKasaGrid Then
                    ' The whole amount in cash (F8), then confirmed.
                    CType(SqlStandIn.Kontrola(f, "cmdPrikazi"), Button).PerformClick()
                    CType(SqlStandIn.Kontrola(f, "btnPnlPotvrdi"), Button).PerformClick()
                Else
                    Return False
                End If
                Return True
            End Function)
        Assert.Empty(Poraki)
        Assert.Matches("EXEC sp_StavkiPoDok @Sifra_OE=1, @Sifra_Dok=100, @Broj_Dok=\d+", Sql.Log())
        Dim Smetka As String = File.ReadAllText(OicLog)
        Assert.Contains("OpenReceipt() = True", Smetka)
        Assert.Contains("ReceiptItem(""Sok portokal 1l"", A, 88.50, 1.00, l, 88.50) = True", Smetka)
        Assert.Contains("CloseReceipt(88.50, 88.50, 0.00, fptIncrement) = True", Smetka)
    End Sub

    ''' <summary>
    ''' Runs Pecati on a label screen that Otvori opens, with Konfig.xml's Stampac set to the test's queue
    ''' (one label a page: BrEtikHor, BrEtikVert; otherwise the labels overprint one another; the
    ''' client labels' K settings: without a font size GDI+ refuses to draw the name)
    ''' Labeli; the text of the page it printed (the new job in the spool), read with Ghostscript, as lines.
    ''' </summary>
    Private Function PecatiEtiketi(Of T As Form)(ByVal Otvori As Action, ByVal Popolni As Action(Of T)) As String()
        Dim Pred As String() = Directory.GetFiles(Labeli.Spool, "d*")
        Sql.VoEkran(Of T)(Poraki,
            Sub()
                File.WriteAllText(Path.Combine(Papka, "Konfig.xml"), File.ReadAllText(Path.Combine(Sql.Papka, "Konfig.xml")).Replace("</Konfig>", "<Stampac>Labeli</Stampac><BrEtikHor>1</BrEtikHor><BrEtikVert>1</BrEtikVert>" &
                    "<BrEtikHorK>1</BrEtikHorK><BrEtikVertK>1</BrEtikVertK><SirImeKom>300</SirImeKom><VisImeKom>30</VisImeKom><SifKomY>40</SifKomY><FontImeKom>DejaVu Sans</FontImeKom><GolFontImeKom>10</GolFontImeKom></Konfig>"))
                SqlStandIn.Postavi("PatekaKonfig", Papka & Path.DirectorySeparatorChar)
                Otvori()
            End Sub,
            Sub(p)
                Popolni(p)
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
            End Sub)
        Dim Novi As String() = Directory.GetFiles(Labeli.Spool, "d*").Except(Pred).ToArray()
        Assert.True(Novi.Length = 1, "Printed jobs: " & Novi.Length & "; " & String.Join(" | ", Poraki) & " | " & String.Join(" | ", Sql.Log().Split(CChar(vbLf)).Where(Function(l) l.Contains("rror") OrElse l.Contains("Komint"))))
        Dim Rabota As String = Novi(0)
        Dim Gs As Process = Process.Start(New ProcessStartInfo("gs", "-q -dNOPAUSE -dBATCH -sDEVICE=txtwrite -sOutputFile=- " & Rabota) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim Strana As String = Gs.StandardOutput.ReadToEnd()
        Gs.WaitForExit()
        Return Strana.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(r) r.Trim()).ToArray()
    End Function

    <Fact>
    Public Sub EtiketiNaIzbraniArtikliSePecatat()
        ' a-pec_lab_tekzal, articles by choice: unit 1, juice 002001 typed in the grid, one label each.
        Dim Redovi As String() = PecatiEtiketi(Of WTrgP.PodgPecLabeli)(SqlStandIn.Meni("a-pec_lab_tekzal"),
            Sub(p)
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = "1"
                CType(SqlStandIn.Kontrola(p, "chPoIzbor"), CheckBox).Checked = True
                Dim Lista = CType(SqlStandIn.Kontrola(p, "lstArt"), WTrgP.NasLstEd)
                Lista.OdiNaRedicaKolona(1, "Sifra")
                SqlStandIn.Kontrola(p, "txtSifArt").Text = "002001"
                Lista.OdiNaRedicaKolona(2, "Sifra")
                SqlStandIn.Kontrola(p, "txtBrEtik").Text = "1"
            End Sub)
        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_EtiketiArt @Sifra_OE=1, @Sifra_Art='002001'", Sql.Log())
        Assert.Equal({"SOK PORTOKAL 1L", "002001", "5310000000036"}, Redovi.Take(3))
    End Sub

    <Fact>
    Public Sub EtiketiNaNarackaSePecatat()
        ' a-pec_lab_ponar: order 55/1 of unit 1 (flour 001001 x 4, juice 002001 x 1), one label an item.
        Dim Redovi As String() = PecatiEtiketi(Of WTrgP.PodgPecLabeli)(SqlStandIn.Meni("a-pec_lab_ponar"),
            Sub(p)
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = "1"
                SqlStandIn.Kontrola(p, "txtTipNar").Text = "55"
                SqlStandIn.Kontrola(p, "txtBrDok").Text = "1"
                SqlStandIn.Kontrola(p, "txtBrEtik").Text = "1"
            End Sub)
        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_Pregled_Narac_Art @Sifra_Nar=55, @Sifra_OE=1, @KoiOE=NULL, @Broj_Nar_Od=1, @Broj_Nar_Do=1", Sql.Log())
        Assert.Equal({"BRASNO T-400 1KG", "001001", "5310000000012"}, Redovi.Take(3))
        Assert.Contains("SOK PORTOKAL 1L", Redovi)
    End Sub

    <Fact>
    Public Sub EtiketiNaDokumentSePecatat()
        ' a-pec_lab_prdok: the receipt 20/1 of unit 1 (sugar 001002, juice 002001), one label an item.
        Dim Redovi As String() = PecatiEtiketi(Of WTrgP.PodgPecLabeli)(SqlStandIn.Meni("a-pec_lab_prdok"),
            Sub(p)
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = "1"
                SqlStandIn.Kontrola(p, "txtSifraDok").Text = "20"
                SqlStandIn.Kontrola(p, "txtBrDok").Text = "1"
                SqlStandIn.Kontrola(p, "txtBrEtik").Text = "1"
            End Sub)
        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_StavkiPoDok @Sifra_OE=1, @Sifra_Dok=20, @Broj_Dok=1,", Sql.Log())
        Assert.Equal({"SECER KRISTAL 1KG", "001002", "5310000000029"}, Redovi.Take(3))
        Assert.Contains("SOK PORTOKAL 1L", Redovi)
    End Sub

    <Fact>
    Public Sub EtiketiNaKomintentiSePecatat()
        ' a-etik_komint: the labels of the clients 000001 to 000001, one each.
        Dim Redovi As String() = PecatiEtiketi(Of WTrgP.PodgPregKomint)(SqlStandIn.Meni("a-etik_komint"),
            Sub(p)
                SqlStandIn.Kontrola(p, "txtKomintOd").Text = "000001"
                SqlStandIn.Kontrola(p, "txtKomintDo").Text = "000001"
                SqlStandIn.Kontrola(p, "txtBrEtik").Text = "1"
            End Sub)
        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_PregledKomintObj @Komint_Od='000001', @Komint_Do='000001'", Sql.Log())
        ' The name over the barcode of the code (with its digits).
        Assert.Equal({"Kupuvac", "000001"}, Redovi)
    End Sub

    <Fact>
    Public Sub EtiketaNaPromenetaCenaSePecatiNaStampacot()
        ' The label printer is Konfig.xml's Stampac (here in the test's own copy of Konfig.xml).
        Dim Redovi As String() = PecatiEtiketi(Of WTrgP.PodgPecLabeli)(OdUredi("a-pec_labeli"),
            Sub(p) Assert.Equal("Labeli", SqlStandIn.Kontrola(p, "lblStampac").Text))
        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_IzvRazlCeni @Sifra_OE=1, @KoiOE=NULL, @Datum_Od='" & Date.Today.ToString("yyyy-MM-dd"), Sql.Log())
        ' Name, code, barcode as the shipped Konfig.xml lays them out, and the price block (of the
        ' price 60 only its fraction and the currency print under Mono: README).
        Assert.Equal({"SECER KRISTAL 1KG", "001002", "5310000000029"}, Redovi.Take(3))
        Assert.Contains("den.", Redovi)
    End Sub

End Class
