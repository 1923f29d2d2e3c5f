Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The register's files and the scanners, in unit 62 (seed/98x-kasafajl.sql):
''' a register's sales file loaded into PRODAZBA and posted (a-raskn), the receiving slip and the
''' picking list of an order (a-naracka_scan, Konfig SifAvtoDel D), a count sheet from the
''' scanner's dBASE file (a-od-scanpal) and an XML file opened through the program's file dialog
''' and saved (a-edit_xml).
''' </summary>
<Collection("WTrgP")>
Public Class KasaFajlTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)
    Private ReadOnly Papka As String = Path.Combine(Path.GetTempPath(), "WTrgP.Tests-kasafajl-" & Process.GetCurrentProcess().Id) & Path.DirectorySeparatorChar

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
        Directory.CreateDirectory(Papka)
    End Sub

    ''' <summary>
    ''' Starts the program, opens the menu code and runs Akcija on the screen of type T that it
    ''' opens in the main window; the windows Odgovor knows are answered by it, every other window
    ''' is written down in Poraki and closed (report windows stay).
    ''' </summary>
    Private Sub VoEkran(Of T As Form)(ByVal Kod As String, ByVal Odgovor As Func(Of Form, Boolean), ByVal Akcija As Action(Of T))
        Assert.True(Sql.Zapocni("", "", Sub(f) SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
            Sub(g)
                Dim Videni As New List(Of Form)
                Using Tajmer As New System.Windows.Forms.Timer With {.Interval = 200}
                    AddHandler Tajmer.Tick,
                        Sub()
                            For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso Not x.IsMdiChild AndAlso x IsNot g AndAlso Not Videni.Contains(x) AndAlso Not TypeOf x Is WTrgP.IzvPreglOpst).ToList()
                                Videni.Add(f)
                                If Not Odgovor(f) Then
                                    Poraki.Add(SqlStandIn.TekstNaPoraka(f))
                                    f.Close()
                                End If
                            Next
                        End Sub
                    Tajmer.Start()
                    SqlStandIn.Meni(Kod)()
                    Akcija(g.MdiChildren.OfType(Of T)().Single())
                    For Each f As Form In g.MdiChildren
                        f.Dispose()
                    Next
                End Using
            End Sub))
    End Sub

    ''' <summary>Answers the program's question (MsgKraj) with yes.</summary>
    Private Shared Function Da(ByVal d As Form) As Boolean
        If Not TypeOf d Is WTrgP.MsgKraj Then Return False
        CType(SqlStandIn.Kontrola(d, "KopceDA"), Button).PerformClick()
        Return True
    End Function

    ''' <summary>The rows of the report window the screen opened (its first page), then closes it.</summary>
    Private Shared Function Izvestaj() As String()
        Dim Kraj As Date = Date.Now.AddSeconds(10)
        Do While Not Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Any() AndAlso Date.Now < Kraj
            Application.DoEvents()
        Loop
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
        Dim Viewer As CrystalDecisions.Windows.Forms.CrystalReportViewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
        Viewer.ShowNthPage(1)
        Dim Grid As DataGridView = Viewer.Controls.OfType(Of DataGridView)().Single()
        Dim Redovi As String() = Grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell)().Select(Function(c) Convert.ToString(c.Value)))).ToArray()
        Izv.Close()
        Return Redovi
    End Function

    ''' <summary>Runs SQL text on the stand-in, as the operator; the first value it gives.</summary>
    Private Function Vrednost(ByVal Tekst As String) As String
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand(Tekst, v)
            v.Open()
            Return Convert.ToString(k.ExecuteScalar())
        End Using
    End Function

    ''' <summary>Runs a-raskn on the register's file (its rows) in the transfer folder; the screen's messages.</summary>
    Private Function Rasknizi(ByVal ParamArray Redovi As String()) As String
        File.WriteAllText(Papka & "WPromet1.txt", String.Join(vbCrLf, Redovi) & vbCrLf)
        SqlStandIn.ModPrv.GetField("PatekaRaskn").SetValue(Nothing, Papka)
        Dim Tekst As String = ""
        VoEkran(Of WTrgP.ObrRasknKasa)("a-raskn", AddressOf Da,
            Sub(o)
                CType(SqlStandIn.Kontrola(o, "cmdObrabotka"), Button).PerformClick()
                Tekst = SqlStandIn.Kontrola(o, "TekstPoraki").Text
            End Sub)
        File.Delete(Papka & "WPromet1.txt")
        Return Tekst
    End Function

    <Fact>
    Public Sub FajlotNaKasataSeVcituvaVoProdazbaISeKnizi()
        ' Register 1 of market 62 on 15.3.2027: 2 kg of sugar at 63 and 1 l of juice at 90.
        Dim Tekst As String = Rasknizi("62,001002,1,03/15/2027,03/15/2027,63,2,0", "62,002001,1,03/15/2027,03/15/2027,90,1,0")
        Assert.Contains("EXEC sp_Citaj_BulkPromet @BulkFile='" & Papka & "WPromet1.txt', @BulkFieldTerminator=',', @BulkRowTerminator='\n'" & vbLf, Sql.Log().Replace(vbCrLf, vbLf))
        Assert.Contains("Zemeni podatoci od proda`ba vo TMP. od WPromet1.txt", Tekst)
        Assert.Contains("Vneseno. za market 62, datum 15/03/27 - dokument 100", Tekst)

        ' The sales report of unit 62 for March 2027 lists the posted sale by article.
        Dim Rez As String() = {}
        VoEkran(Of WTrgP.PodgOpst)("a-toprealiz", Function(d) False,
            Sub(p)
                SqlStandIn.Kontrola(p, "txtOrgEd").Text = "62"
                CType(SqlStandIn.Kontrola(p, "txtOd"), DateTimePicker).Value = New Date(2027, 3, 1)
                CType(SqlStandIn.Kontrola(p, "txtDo"), DateTimePicker).Value = New Date(2027, 3, 31)
                CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Rez = Izvestaj()
            End Sub)
        Assert.Equal({"001002|Secer kristal 1kg|kg|1|2|126", "002001|Sok portokal 1l|l|1|1|90"}, Rez)
        Assert.Empty(Poraki)
    End Sub

    <Fact>
    Public Sub FajlotSoNepostoeckiArtiklNeSeVnesuva()
        Dim Tekst As String = Rasknizi("62,62999,2,03/16/2027,03/16/2027,10,1,0")
        Assert.Contains("NE POSTOJAT ARTIKLITE 62999", Tekst)
        Assert.Equal("0", Vrednost("SELECT COUNT(*) FROM PRODAZBA WHERE SIFRA_ART = '62999'"))
    End Sub

    <Fact>
    Public Sub PriemnicaIListaZaPodigawePoNarackataSoSifAvtoDel()
        ' An installation with SifAvtoDel D in Konfig (read at the login) gets the print options
        ' receiving slip, picking, packing list and price form in place of the value options.
        Vrednost("UPDATE Konfig SET sifavtodel = 'D'")
        Dim Priemnica As String() = {}, Lista As String() = {}
        Try
            VoEkran(Of WTrgP.PodgNarackaScanPal)("a-naracka_scan", Function(d) False,
                Sub(p)
                    For Each Pole As String() In {({"txtOrgEd", "62"}), ({"txtSifraNarac", "55"}), ({"txtBrNarac", "1"})}
                        SqlStandIn.Kontrola(p, Pole(0)).Focus()
                        SqlStandIn.Kontrola(p, Pole(0)).Text = Pole(1)
                    Next
                    CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                    CType(SqlStandIn.Kontrola(p, "optRecSlip"), RadioButton).Checked = True
                    CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                    Priemnica = Izvestaj()
                    CType(SqlStandIn.Kontrola(p, "optPickList"), RadioButton).Checked = True
                    CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                    Lista = Izvestaj()
                End Sub)
        Finally
            Vrednost("UPDATE Konfig SET sifavtodel = NULL")
        End Try
        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_StavkiPoNaracSlip @Sifra_OE=62, @Sifra_Nar=55, @Broj_Nar=1", Sql.Log())
        ' Buyer 000001's order 62/55/1: flour 4 kg (from A-01) and juice 2 l; unit 62 has no flour.
        Assert.Equal({"1|03/12/2027 00:00:00|000001|Kupuvac|1|001001|Brasno T-400 1kg|kg|5310000000012|4.0000|",
                      "1|03/12/2027 00:00:00|000001|Kupuvac|2|002001|Sok portokal 1l|l|5310000000036|2.0000|"}, Priemnica)
        ' (The juice's stock is left out: the register's sale of the other test may have posted it.)
        Assert.Equal({"1|001001|Brasno T-400 1kg|kg|5310000000012|A-01|4.0000|55.000000|0", "2|002001|Sok portokal 1l|l|5310000000036||2.0000|75.000000"},
                     Lista.Select(Function(r) If(r.StartsWith("2|"), r.Substring(0, r.LastIndexOf("|"c)), r)))
    End Sub

    ''' <summary>
    ''' Runs a-od-scanpal for unit 62 on the day given: the installation's c:\scanpal\wzemi.bat
    ''' (Mono's Shell looks for it as c:/scanpal/wzemi.bat, then starts the file of the literal
    ''' name, so both are written) and the scanner's table primi.dbf (field zapis: the article's code and the quantity counted)
    ''' in C:\Scanpal\, the C:/Scanpal/ that ships beside the exe, read with Konfig scanpal_xp Xp; the
    ''' screen's messages.
    ''' </summary>
    Private Function OdSkener(ByVal Datum As Date, ByVal Xp As String, ByVal ParamArray Zapisi As String()) As String
        Dim Bat As String = Path.Combine(Environment.CurrentDirectory, "c:\scanpal\wzemi.bat")
        Process.Start("sh", "-c ""printf '#!/bin/sh\n' > '" & Bat & "' && chmod +x '" & Bat & "' && mkdir -p c:/scanpal && cp '" & Bat & "' c:/scanpal/wzemi.bat""").WaitForExit()
        ' The scanner's dBASE III table: one character field of 20.
        Using w As New BinaryWriter(File.Create(Papka & "primi.dbf"))
            w.Write(New Byte() {3, 127, 3, 20}) : w.Write(Zapisi.Length) : w.Write(CShort(65)) : w.Write(CShort(21)) : w.Write(New Byte(19) {})
            w.Write(Encoding.ASCII.GetBytes("zapis".PadRight(11, ChrW(0)))) : w.Write(CByte(AscW("C"c))) : w.Write(New Byte(3) {})
            w.Write(CByte(20)) : w.Write(New Byte(14) {}) : w.Write(CByte(&HD))
            For Each z As String In Zapisi
                w.Write(Encoding.ASCII.GetBytes(" " & z.PadRight(20)))
            Next
            w.Write(CByte(&H1A))
        End Using
        ' Copied by an outside program into the scanner's folder.
        File.Move(Papka & "primi.dbf", "C:/Scanpal/primi.dbf")
        ' N: an installation whose scanner leaves its table in c:\scanpal (neither D nor X); the
        ' seed's X reads a scanner on a serial line.
        Dim Bese As String = Vrednost("SELECT scanpal_xp FROM Konfig")
        Vrednost("UPDATE Konfig SET scanpal_xp = '" & Xp & "'")
        Dim Tekst As String = ""
        Try
            ' The serial scanner's window (scanpal_xp X) is left to close itself.
            VoEkran(Of WTrgP.ObrOdScanpal)("a-od-scanpal", Function(f) TypeOf f Is WTrgP.ScanRut OrElse Da(f),
                Sub(o)
                    SqlStandIn.Kontrola(o, "txtSifOE").Text = "62"
                    CType(SqlStandIn.Kontrola(o, "txtDatum"), DateTimePicker).Value = Datum
                    CType(SqlStandIn.Kontrola(o, "cmdObrabotka"), Button).PerformClick()
                    Tekst = SqlStandIn.Kontrola(o, "TekstPoraki").Text
                End Sub)
        Finally
            Vrednost("UPDATE Konfig SET scanpal_xp = '" & Bese & "'")
            Process.Start("rm", "-rf '" & Bat & "' c:/scanpal/wzemi.bat C:/Scanpal/primi.dbf").WaitForExit()
        End Try
        Return Tekst
    End Function

    <Fact>
    Public Sub PopisnaListaOdSkenerotSeZacuvuva()
        ' Flour 001001: 7 counted, juice 002001: 2, on sheet 1 (the scanner's numbers start at 5001
        ' only after a sheet of theirs).
        Dim Tekst As String = OdSkener(New Date(2027, 3, 20), "N", "0010017", "0020012")
        Assert.Contains("Prevzemam Tabela primi so 2 zapisi.", Tekst)
        Assert.Equal("1 1 001001 7, 1 2 002001 2", Vrednost("SELECT group_concat(Broj || ' ' || Rbr || ' ' || Sifra_art || ' ' || Popis, ', ') FROM LPopis WHERE IDPopis = 30"))
        ' The message of the sheet's number, then the print options (closed: nothing printed).
        Assert.Equal(2, Poraki.Count)
    End Sub

    <Fact>
    Public Sub SkenerBezPopisZaDenotNeJaPraznitLentata()
        ' No count of unit 62 on 21.3.2027: the screen says so before the batch runs.
        Dim Tekst As String = OdSkener(New Date(2027, 3, 21), "N", "0010017")
        ' (Its text "nemapopis" is missing from the program's strings, which then show the key.)
        Assert.Equal("Nemapopis", Tekst)
        Assert.Empty(Poraki)
    End Sub

    <Fact>
    Public Sub SkenerVoZatvorenPopisNeSeJaviKakoVnesen()
        ' Unit 62's count of 22.3.2027 is closed: the sheet is refused, and the screen says so
        ' instead of announcing and printing a sheet.
        Dim Tekst As String = OdSkener(New Date(2027, 3, 22), "N", "0010017")
        Assert.Contains("Neuspesno" & vbCrLf & "Zatvpopis", Tekst)
        Assert.DoesNotContain("Uspesno", Tekst)
        Assert.Empty(Poraki)
        Assert.Equal("0", Vrednost("SELECT COUNT(*) FROM LPopis WHERE IDPopis = 31"))
    End Sub

    <Fact>
    Public Sub SkenerNaLinijataBezZapisiNeJaviUspesno()
        ' The seed's scanner on line COM3 (scanpal_xp X), with no device there: nothing is received.
        Dim Linija As String = Environment.GetEnvironmentVariable("RS232_COM3")
        Environment.SetEnvironmentVariable("RS232_COM3", Papka & "nema-skener")
        Dim Tekst As String
        Try
            Tekst = OdSkener(New Date(2027, 3, 20), "X")
        Finally
            Environment.SetEnvironmentVariable("RS232_COM3", Linija)
        End Try
        Assert.Contains("Ne uspeav da dobijam nieden podatok", Tekst)
        Assert.DoesNotContain("Uspesno", Tekst)
    End Sub

    ''' <summary>
    ''' Opens the file through the screen's own open dialog (Mono's FileDialog: its file-name box
    ''' and its Open button, kept in private fields; the dialog is modal, so a timer of its own
    ''' answers it), then returns its grid's first table.
    ''' </summary>
    Private Function Otvori(ByVal Ekran As Form, ByVal Fajl As String) As DataTable
        Dim Dijalog As Object = Ekran.GetType().GetField("OFD", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Ekran)
        Dim Pole = Function(Ime As String) CType(GetType(FileDialog).GetField(Ime, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Dijalog), Control)
        Using Tajmer As New System.Windows.Forms.Timer With {.Interval = 200}
            AddHandler Tajmer.Tick, Sub()
                                        If Not Pole("fileNameComboBox").Visible Then Return
                                        Pole("fileNameComboBox").Text = Fajl
                                        CType(Pole("openSaveButton"), Button).PerformClick()
                                    End Sub
            Tajmer.Start()
            ' The screen then binds the grid and calls DataGrid.Expand(-1) (every row, in .NET),
            ' which Mono's DataGrid takes as a row's index and throws; a user gets Mono's error
            ' window, and the file's text is not put on the second tab.
            Assert.Throws(Of IndexOutOfRangeException)(Sub() CType(SqlStandIn.Kontrola(Ekran, "cmdOpenXML"), Button).PerformClick())
        End Using
        Return CType(CType(SqlStandIn.Kontrola(Ekran, "grd_Data"), DataGrid).DataSource, DataSet).Tables(0)
    End Function

    <Fact>
    Public Sub XmlDatotekaSeOtvoraPrekuDijalogotMenuvaIZacuvuva()
        Dim Fajl As String = Papka & "Kasi.xml"
        File.WriteAllText(Fajl, "<Kasi><Kasa><Broj>1</Broj><Ime>Kasa</Ime></Kasa></Kasi>")
        Dim Pred As String = "", Potoa As String = ""
        VoEkran(Of WTrgP.PodgOpst)("a-edit_xml", Function(d) d.GetType().Name = "DialogForm",
            Sub(p)
                Dim Tabela As DataTable = Otvori(p, Fajl)
                Pred = Tabela.TableName & " " & Tabela.Rows(0)("Broj") & " " & Tabela.Rows(0)("Ime")
                ' The name changed in the grid (its tab in front) and saved.
                Tabela.Rows(0)("Ime") = "Kasa Sever"
                CType(SqlStandIn.Kontrola(p, "cmdPrikazi"), Button).PerformClick()
                Tabela = Otvori(p, Fajl)
                Potoa = Tabela.Rows(0)("Ime").ToString()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("Kasa 1 Kasa", Pred)
        Assert.Equal("Kasa Sever", Potoa)
        Assert.Contains("<Ime>Kasa Sever</Ime>", File.ReadAllText(Fajl))
    End Sub

End Class
