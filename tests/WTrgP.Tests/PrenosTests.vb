Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Transfers run from their menu entries against the stand-ins: the Excel import of card holders
''' (a-excel-kartkor), the .dbf import from a scanner folder (a-prevz-od-baza) and the document
''' transfer to the central server (wTrgSrv).
''' </summary>
<Collection("WTrgP")>
Public Class PrenosTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)
    Private ReadOnly Papka As String = Path.Combine(Path.GetTempPath(), "WTrgP.Tests-prenos-" & Guid.NewGuid().ToString("N"))

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
        Directory.CreateDirectory(Papka)
    End Sub

    <Fact>
    Public Sub ExcelImportNaKartickiZapisuvaNoviKorisnici()
        Dim Fajl As String = Path.Combine(Papka, "kartki.xlsx")
        Dim Kniga As Excel.Workbook = New Excel.ApplicationClass().Workbooks.Add()
        Dim List As Excel.Worksheet = Kniga.Worksheets(1)
        Dim Redovi As Object()() = {New Object() {"MatBr", "Ime", "Prezime", "", "Sifra"},
                                    New Object() {"1234567", "Ana", "Petrova", "", "000101"},
                                    New Object() {"7654321", "Marko", "Markov", "", "000102"}}
        For r As Integer = 0 To Redovi.Length - 1
            For k As Integer = 0 To 4
                List.Cells(r + 1, k + 1).Value = Redovi(r)(k)
            Next
        Next
        List.SaveAs(Fajl)
        Kniga.Close()
        Dim Tekst As String = ""

        Sql.VoEkran(Of WTrgP.ObrExcelKartKor)(Poraki, SqlStandIn.Meni("a-excel-kartkor"),
            Sub(e)
                SqlStandIn.Kontrola(e, "txtPatekaXLS").Text = Fajl
                SqlStandIn.Kontrola(e, "txtLimit").Text = "5000"
                SqlStandIn.Kontrola(e, "txtSifKup").Text = "000001"
                SqlStandIn.Kontrola(e, "txtSifra_TipKartKor").Text = "0008"
                CType(SqlStandIn.Kontrola(e, "cmdObrabotka"), Button).PerformClick()
                Tekst = SqlStandIn.Kontrola(e, "TekstPoraki").Text
            End Sub)

        Assert.Empty(Poraki)
        ' Excel gives the numeric card codes as numbers, as it does on the site.
        Assert.Contains("Korisnik : 101..........NOV KORISNIK", Tekst)
        Assert.Contains("Korisnik : 102..........NOV KORISNIK", Tekst)
        Dim Log As String = Sql.Log()
        Assert.Contains("EXEC sp_ProveriMaticen @MatBr='1234567', @Sifra_Kor='101'", Log)
        Assert.Contains("@ImeKor='Marko Markov'", Log)
    End Sub

    <Fact>
    Public Sub DbfOdPapkaNaSkenerotSePrevzemaVoKomintenti()
        ' The batch file the screen runs first (Shell "c:\usg1\wmark.bat") marks the scanner's data
        ' on the site. Mono's Shell looks for it through MONO_IOMAP (c:/usg1/wmark.bat) and starts
        ' the file of the literal name, so both are written, by an outside program.
        Dim Bat As String = Path.Combine(Environment.CurrentDirectory, "c:\usg1\wmark.bat")
        Dim Mapa As String = Path.Combine(Environment.CurrentDirectory, "c:")
        Process.Start("sh", "-c ""mkdir -p '" & Mapa & "/usg1' && printf '#!/bin/sh\n' > '" & Bat & "' && chmod +x '" & Bat & "' && cp '" & Bat & "' '" & Mapa & "/usg1/wmark.bat'""").WaitForExit()
        ZapisiDbf(Path.Combine(Papka, "qw1komin.dbf"),
                  {"Sifra_Kup", "imekup", "adresa", "posta", "smesto", "zemja", "telefon", "fax", "ziro", "danocen", "banka"},
                  {New String() {"77", "Trgovija Dooel", "Partizanska 5", "1000", "Skopje", "MK", "02111222", "", "", "4030999", ""}})
        Dim Status As New List(Of String)

        Try
            Sql.VoEkran(Of WTrgP.PrevzDbf)(Poraki, SqlStandIn.Meni("a-prevz-od-baza"),
                Sub(e)
                    SqlStandIn.Kontrola(e, "txtPatekaDBF").Text = Papka & Path.DirectorySeparatorChar
                    CType(SqlStandIn.Kontrola(e, "cmdPocni"), Button).PerformClick()
                    For Each s As ListViewItem In CType(SqlStandIn.Kontrola(e, "lvwStatus"), ListView).Items
                        Status.Add(String.Join("|", s.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(p) p.Text)))
                    Next
                End Sub)
        Finally
            Process.Start("rm", "-rf '" & Bat & "' '" & Mapa & "/usg1'").WaitForExit()
        End Try

        Assert.Contains(Status, Function(s) s.Contains("qw1komin"))
        Assert.Contains("@Sifra_Kup='000077', @ImeKup='Trgovija Dooel'", Sql.Log())
    End Sub

    <Fact>
    Public Sub PrenosVoCentralataGiPrakaKomintentiteNaWebServisot()
        ' The proxy takes its address from the setting WTrgP.WebRefSrv.wTrgSrv of the .config;
        ' the web services stand-in is started on that port of 127.0.0.1, and nothing runs unless
        ' the setting points there (never at the address written in the proxy).
        Dim Url As New Uri(CStr(Activator.CreateInstance(GetType(WTrgP.mdiPrv).Assembly.GetType("WTrgP.WebRefSrv.wTrgSrv")).Url))
        Assert.Equal("127.0.0.1", Url.Host)
        Dim WsLog As String = Path.Combine(Papka, "ws.log")
        Dim Exe As String = Path.Combine(Sql.Papka, "WebServices.exe")
        Dim Server As Process = Process.Start(New ProcessStartInfo("mono", """" & Exe & """ " & Url.Port & " """ & WsLog & """") With {.UseShellExecute = False})
        Dim Status As String = ""

        Try
            Threading.Thread.Sleep(1500)
            ' The launcher of the transfer screen (no menu code reaches it) opens it as a dialog.
            Sql.VoEkran(Of WTrgP.PrefDokVoDrFirma)(Poraki, Sub() GetType(WTrgP.MeniAktSite).GetMethod("PrefDokVoDrFirma", BindingFlags.Static Or BindingFlags.NonPublic).Invoke(Nothing, New Object() {""}),
                Sub(f)
                    For Each Ch As String In {"chPratiDok", "chPratiNar", "chFinDok", "chPratiArt", "chPratiPodSifr"}
                        CType(SqlStandIn.Kontrola(f, Ch), CheckBox).Checked = False
                    Next
                    CType(SqlStandIn.Kontrola(f, "chPratiKom"), CheckBox).Checked = True
                    CType(SqlStandIn.Kontrola(f, "cmdPocni"), Button).PerformClick()
                    Status = SqlStandIn.Kontrola(f, "lblStatus").Text
                End Sub)
        Finally
            Server.Kill()
        End Try

        Assert.Empty(Poraki)
        Assert.Equal("GOTOVO", Status)
        Assert.Contains("EXEC sp_DajKomintZaPrenos", Sql.Log())
        Dim Log As String = File.ReadAllText(WsLog)
        Assert.Contains("PratiKomint", Log)
        Assert.Contains("Kupuvac", Log)
    End Sub

    <Fact>
    Public Sub PrenosNaDokumentiBezKonfiguracijaNemaNoviDokumenti()
        ' No transfer configuration is kept (KonfDokPrenos is empty): sending the documents finds
        ' none to send, and the run ends as done.
        Dim Url As New Uri(CStr(Activator.CreateInstance(GetType(WTrgP.mdiPrv).Assembly.GetType("WTrgP.WebRefSrv.wTrgSrv")).Url))
        Dim Server As Process = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(Sql.Papka, "WebServices.exe") & """ " & Url.Port & " """ & Path.Combine(Papka, "ws.log") & """") With {.UseShellExecute = False})
        Dim Status As String = "", TekNar As String = ""

        Try
            Threading.Thread.Sleep(1500)
            Sql.VoEkran(Of WTrgP.PrefDokVoDrFirma)(Poraki, Sub() GetType(WTrgP.MeniAktSite).GetMethod("PrefDokVoDrFirma", BindingFlags.Static Or BindingFlags.NonPublic).Invoke(Nothing, New Object() {""}),
                Sub(f)
                    For Each Ch As String In {"chPratiKom", "chPratiNar", "chFinDok", "chPratiArt", "chPratiPodSifr"}
                        CType(SqlStandIn.Kontrola(f, Ch), CheckBox).Checked = False
                    Next
                    CType(SqlStandIn.Kontrola(f, "chPratiDok"), CheckBox).Checked = True
                    CType(SqlStandIn.Kontrola(f, "cmdPocni"), Button).PerformClick()
                    Status = SqlStandIn.Kontrola(f, "lblStatus").Text
                    TekNar = SqlStandIn.Kontrola(f, "lblTekNar").Text
                End Sub)
        Finally
            Server.Kill()
        End Try

        Assert.Empty(Poraki)
        Assert.Equal("GOTOVO", Status)
        Assert.Equal("NEMA novi dok.", TekNar)
    End Sub

    <Fact>
    Public Sub KarticaVoTabelaSeIzvezuvaVoExcel()
        ' The card is shown in the grid ("Ekran"), laid out by sp_stavr_kart_art.xml beside the
        ' program; its Excel button hands the grid to Excel, which the stand-in saves into
        ' EXCEL_FOLDER as it shows it.
        Environment.SetEnvironmentVariable("EXCEL_FOLDER", Papka)

        Sql.VoEkran(Of WTrgP.PodgKartArt)(Poraki, SqlStandIn.Meni("a-kartart"),
            Sub(p)
                SqlStandIn.Kontrola(p, "txtArt").Text = "1001"
                CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = True
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                CType(SqlStandIn.Kontrola(Izv, "btnExcel"), Button).PerformClick()
                Izv.Close()
            End Sub)

        Assert.Empty(Poraki)
        Using Kniga As New ClosedXML.Excel.XLWorkbook(Directory.GetFiles(Papka, "*.xlsx").Single())
            Dim Kelii As String() = Kniga.Worksheet(1).CellsUsed().Select(Function(c) c.GetString()).ToArray()
            Assert.Contains("Vlez", Kelii)
            Assert.Contains("Vredn. vlez", Kelii)
            Assert.Equal({"17", "3", "5"}, Kelii.Where(Function(k) k = "3" OrElse k = "5" OrElse k = "17").OrderBy(Function(k) k).ToArray())
        End Using
    End Sub

    ''' <summary>Writes a dBASE III table of character fields, as the scanners' programs do.</summary>
    Private Shared Sub ZapisiDbf(ByVal Fajl As String, ByVal Polinja As String(), ByVal Zapisi As String()())
        Const Dolz As Integer = 30
        Using w As New BinaryWriter(File.Create(Fajl))
            w.Write(CByte(3)) : w.Write(New Byte() {126, 1, 1})
            w.Write(Zapisi.Length)
            w.Write(CShort(32 + 32 * Polinja.Length + 1))
            w.Write(CShort(1 + Dolz * Polinja.Length))
            w.Write(New Byte(19) {})
            For Each p As String In Polinja
                w.Write(Encoding.ASCII.GetBytes(p.PadRight(11, ChrW(0))))
                w.Write(CByte(AscW("C"c))) : w.Write(New Byte(3) {})
                w.Write(CByte(Dolz)) : w.Write(New Byte(14) {})
            Next
            w.Write(CByte(&HD))
            For Each z As String() In Zapisi
                w.Write(CByte(AscW(" "c)))
                For Each v As String In z
                    w.Write(Encoding.GetEncoding(1252).GetBytes(v.PadRight(Dolz)))
                Next
            Next
            w.Write(CByte(&H1A))
        End Using
    End Sub

End Class
