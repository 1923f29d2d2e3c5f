Imports System.Data
Imports System.IO
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The procedures of the processing and printing screens, each
''' through its screen as a user runs it, on the rows of seed/99p-obr2.sql (unit 51, clients 0051xx).
''' </summary>
<Collection("WTrgP")>
Public Class Obr2OpcTests
    Implements IClassFixture(Of UrediTests.Stampac)
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Labeli As UrediTests.Stampac
    Private ReadOnly Poraki As New List(Of String)
    Private ReadOnly Papka As String = Path.Combine(Path.GetTempPath(), "WTrgP.Tests-obr2-" & Process.GetCurrentProcess().Id) & Path.DirectorySeparatorChar

    Public Sub New(ByVal Fixture As SqlStandIn, ByVal Printer As UrediTests.Stampac)
        Sql = Fixture
        Labeli = Printer
        Sql.VoUi(Sub() Cursor.Position = Drawing.Point.Empty)
        Directory.CreateDirectory(Papka & "bin")
        ' The launcher "bcp" on PATH runs the stand-in bcp.exe, as a user sets it up (BcpTests).
        Dim Bcp As String = Path.GetFullPath(Path.Combine(Sql.Papka, "..", "..", "..", "..", "..", "stubs", "Bcp", "bin", "Debug", "net48", "bcp.exe"))
        File.WriteAllText(Papka & "bin/bcp", "#!/bin/sh" & vbLf & "exec mono """ & Bcp & """ ""$@""" & vbLf)
        Process.Start("chmod", "+x """ & Papka & "bin/bcp""").WaitForExit()
        Dim Pat As String = Environment.GetEnvironmentVariable("PATH")
        If Not Pat.StartsWith(Papka & "bin:") Then Environment.SetEnvironmentVariable("PATH", Papka & "bin:" & Pat)
    End Sub

    ''' <summary>Types Tekst into a field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        Pole.Focus()
        Pole.Text = Tekst
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    Private Shared Sub Datum(ByVal Ekran As Form, ByVal Ime As String, ByVal d As Date)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        If TypeOf Pole Is DateTimePicker Then CType(Pole, DateTimePicker).Value = d Else CType(Pole, WTrgP.DatumTextBox).Value = d
    End Sub

    Private Shared Sub Pritisni(ByVal Ekran As Form, ByVal Kopce As String)
        CType(SqlStandIn.Kontrola(Ekran, Kopce), Button).PerformClick()
        Application.DoEvents()
    End Sub

    Private Shared Sub Stikni(ByVal Ekran As Form, ByVal Ime As String, ByVal Da As Boolean)
        CType(SqlStandIn.Kontrola(Ekran, Ime), CheckBox).Checked = Da
    End Sub

    ''' <summary>A field or property of the screen that is not a control (as DokObrTests does).</summary>
    Private Shared Function Del(ByVal Obj As Object, ByVal Ime As String) As Object
        Dim Tip As Type = Obj.GetType()
        Do
            Dim p As Reflection.PropertyInfo = Tip.GetProperty(Ime, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.DeclaredOnly)
            If p IsNot Nothing Then Return p.GetValue(Obj, Nothing)
            Dim f As Reflection.FieldInfo = Tip.GetField(Ime, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.DeclaredOnly)
            If f IsNot Nothing Then Return f.GetValue(Obj)
            Tip = Tip.BaseType
        Loop
    End Function

    Private Sub Izvrsi(ByVal Tekst As String)
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand(Tekst, v)
            v.Open()
            k.ExecuteNonQuery()
        End Using
    End Sub

    Private Function Vrednost(ByVal Tekst As String) As String
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand(Tekst, v)
            v.Open()
            Return Convert.ToString(k.ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' a-virman with Konfig ExpVirZaBanka 'KOM,TUT': the list tab's export buttons write the orders of
    ''' May 2028 (entered here) paid from an account at that bank through bcp, per recipient when "grouped" is ticked
    ''' (NalKomerc.txt: 005101's 100 and 250.50 to 005102 as one row, 40 to 005103), else per order
    ''' (NalTutunska.txt: 005102's 75 to 005103).
    ''' </summary>
    <Fact>
    Public Sub VirmanEksportiraNaloziteZaBankata()
        ' 005101 paid 005102 twice (100 and 250.50) and 005103 once (40) from its account at Komercijalna
        ' banka (300) in May 2028, and 005102 paid 005103 75 from Tutunska banka (210).
        Izvrsi("INSERT INTO Virmani (Sifra_Virman, Sifra_Nal, Sifra_Prim, Pov_Nal, Pov_Prim, Banka_Nal, Banka_Prim, Ska_Nal, Ska_Prim, Iznos, Cel, Sifra, Nacin, Dat_Dok, Dat_Val, Sifra_Oe) VALUES " &
            "('PP30', '005101', '005102', '', '51-1', 'Komercijalna banka', 'Tutunska banka', '300-0000051001-01', '210-0000051002-02', 100, 'Faktura 51-1', '930', '1', '2028-05-03', '2028-05-03', 51), " &
            "('PP30', '005101', '005102', '', '51-2', 'Komercijalna banka', 'Tutunska banka', '300-0000051001-01', '210-0000051002-02', 250.5, 'Faktura 51-2', '930', '1', '2028-05-04', '2028-05-04', 51), " &
            "('PP30', '005101', '005103', '', '51-3', 'Komercijalna banka', 'Stopanska banka', '300-0000051001-01', '200-0000051003-03', 40, 'Faktura 51-3', '930', '1', '2028-05-05', '2028-05-05', 51), " &
            "('PP30', '005102', '005103', '', '51-4', 'Tutunska banka', 'Stopanska banka', '210-0000051002-02', '200-0000051003-03', 75, 'Faktura 51-4', '930', '1', '2028-05-05', '2028-05-05', 51)")
        Izvrsi("UPDATE Konfig SET ExpVirZaBanka = 'KOM,TUT'")
        Try
            Sql.VoEkran(Of WTrgP.PodgVirman)(Poraki, SqlStandIn.Meni("a-virman"),
                Sub(v)
                    SqlStandIn.ModPrv.GetField("PatekaRaskn").SetValue(Nothing, Papka)
                    Dim Tabovi As TabControl = CType(SqlStandIn.Kontrola(v, "MojTabCel"), TabControl)
                    Tabovi.SelectedTab = CType(SqlStandIn.Kontrola(v, "MojTabIzv"), TabPage)
                    Application.DoEvents()
                    Datum(v, "txtDatDokOd", New Date(2028, 5, 1))
                    Datum(v, "txtDatDokDo", New Date(2028, 5, 31))
                    Stikni(v, "optGrZbKomint", True)
                    Pritisni(v, "cmdExportKom")
                    Stikni(v, "optGrZbKomint", False)
                    Pritisni(v, "cmdExportTut")
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET ExpVirZaBanka = NULL")
            Izvrsi("DELETE FROM Virmani WHERE Sifra_Oe = 51")
        End Try
        Dim Kom As String() = File.ReadAllLines(Papka & "NalKomerc.txt")
        Assert.Equal(2, Kom.Length)
        Assert.StartsWith("300-0000051001-01" & vbTab & "Platec Obr2" & vbTab & "210-0000051002-02" & vbTab & "Primac Edno" & vbTab & "Tutunska banka" & vbTab & "2" & vbTab & "350.50", Kom(0))
        Assert.StartsWith("300-0000051001-01" & vbTab & "Platec Obr2" & vbTab & "200-0000051003-03" & vbTab & "Primac Dve" & vbTab & "Stopanska banka" & vbTab & "1" & vbTab & "40.00" & vbTab & "Faktura 51-3", Kom(1))
        Assert.Equal({"210-0000051002-02" & vbTab & "Primac Edno" & vbTab & "200-0000051003-03" & vbTab & "Primac Dve" & vbTab & "Stopanska banka" & vbTab & "1" & vbTab & "75.00" & vbTab & "Faktura 51-4" & vbTab & "51-4" & vbTab & "930" & vbTab & "05052028"},
                     File.ReadAllLines(Papka & "NalTutunska.txt"))
        Assert.Contains(Poraki, Function(p) p.Contains("FORMIRAN E FILE " & Papka & "NalKomerc.txt"))
    End Sub

    ''' <summary>
    ''' a-trg_kniga_disk with "form numbers" ticked: the book of unit 51 opened on 1.5.2028 numbers its
    ''' documents; those of 3.5. to 31.5. keep their number (sp_ZapisiBroeviNaDok): invoices 51/10/1 and
    ''' 51/10/2 are entries 3 and 4 after receipt 51/20/1 and that day's price change. No report comes.
    ''' </summary>
    <Fact>
    Public Sub TrgovskaKnigaZapisuvaBroeviNaDokumentite()
        Sql.VoEkran(Of WTrgP.PodgIzvTrgKniga)(Poraki, SqlStandIn.Meni("a-trg_kniga_disk"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "51")
                Datum(p, "txtOtv", New Date(2028, 5, 1))
                Datum(p, "txtPoc", New Date(2028, 5, 3))
                Datum(p, "txtKraj", New Date(2028, 5, 31))
                Stikni(p, "chFormBr", True)
                CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                Pritisni(p, "cmdPrikazi")
            End Sub)
        Assert.Empty(Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)())
        Assert.Equal("10/1:3 10/2:4", Vrednost("SELECT group_concat(Sifra_Dok || '/' || Broj_Dok || ':' || RBr, ' ') FROM (SELECT * FROM TrgKnigaBroevi WHERE Knigata_OE = 51 ORDER BY RBr)"))
    End Sub

    ''' <summary>
    ''' Runs Pecati, which prints labels on the queue Labeli (UrediTests' CUPS queue); the text of the
    ''' one job it printed, read with Ghostscript, as lines (as EtiketiTests does).
    ''' </summary>
    Private Function Ispecateno(ByVal Pecati As Action) As String()
        Dim Pred As String() = Directory.GetFiles(Labeli.Spool, "d*")
        Pecati()
        Dim Novi As String() = Directory.GetFiles(Labeli.Spool, "d*").Except(Pred).ToArray()
        Assert.True(Novi.Length = 1, "Printed jobs: " & Novi.Length & "; " & String.Join(" | ", Poraki))
        Dim Gs As Process = Process.Start(New ProcessStartInfo("gs", "-q -dNOPAUSE -dBATCH -sDEVICE=txtwrite -sOutputFile=- " & Novi(0)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim Strana As String = Gs.StandardOutput.ReadToEnd()
        Gs.WaitForExit()
        Return Strana.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(r) r.Trim()).ToArray()
    End Function

    ''' <summary>
    ''' a-pec_lab_prdok2 with "raised prices": of receipt 51/20/1 only the box 510001, whose price rose
    ''' that day, gets its label (sp_PecEtik_RazlCeni); the bag, whose price fell, none.
    ''' </summary>
    <Fact>
    Public Sub EtiketiSamoNaZgolemeniCeni()
        Dim Strana As String() = Ispecateno(
            Sub()
                Sql.VoEkran(Of WTrgP.PodgPecEtik2)(Poraki, SqlStandIn.Meni("a-pec_lab_prdok2"),
                    Sub(p)
                        Vnesi(p, "txtOrgEd", "51")
                        Vnesi(p, "txtSifraDok", "20")
                        Vnesi(p, "txtBrDok", "1")
                        CType(SqlStandIn.Kontrola(p, "optZgolCeni"), RadioButton).Checked = True
                        CType(SqlStandIn.Kontrola(p, "cboPrinteri"), ComboBox).SelectedItem = "Labeli"
                        Pritisni(p, "cmdPrikazi")
                    End Sub)
            End Sub)
        Assert.Contains("EXEC sp_PecEtik_RazlCeni @ZgolNam='Z', @Sifra_OE=51, @Sifra_Dok=20, @Broj_Dok=1", Sql.Log())
        Assert.Contains(Strana, Function(r) r.Contains("510001"))
        Assert.DoesNotContain(Strana, Function(r) r.Contains("510002"))
    End Sub

    ''' <summary>
    ''' a-zal-pelvelin in the viewer and in the grid: unit 51's stock of 510001 to 510002 by colour and size (the items keep
    ''' none: one blank row an article), the box 10 in less 3 and 2 out, the bag 20 in
    ''' (sp_Zaliha_Datum_BoiGolemini).
    ''' </summary>
    <Fact>
    Public Sub ZalihaPoBoiIGoleminiVoPregled()
        Dim Redici As String() = Nothing, Ekran As String() = Nothing
        Sql.VoEkran(Of WTrgP.PodgZalPoPelveLin)(Poraki, SqlStandIn.Meni("a-zal-pelvelin"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "51")
                Vnesi(p, "txtArtOd", "510001")
                Vnesi(p, "txtArtDo", "510002")
                CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                Pritisni(p, "cmdPrikazi")
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Pregled As CrystalDecisions.Windows.Forms.CrystalReportViewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
                Pregled.ShowNthPage(1)
                Dim Mreza As DataGridView = Pregled.Controls.OfType(Of DataGridView)().Single()
                Redici = Mreza.Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells("Sifra_Art").Value.ToString() & " " & CDec(r.Cells("Zaliha").Value).ToString("0", Globalization.CultureInfo.InvariantCulture)).ToArray()
                Izv.Close()
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Pritisni(p, "cmdPrikazi")
                Izv = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Tabela As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                Ekran = CType(Tabela.BindingContext(Tabela.DataSource, Tabela.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                    Where(Function(r) Not IsDBNull(r("Sifra_Art"))).Select(Function(r) r("Sifra_Art").ToString() & " " & CDec(r("Zaliha")).ToString("0", Globalization.CultureInfo.InvariantCulture)).ToArray()
                Izv.Close()
            End Sub)
        Assert.Equal({"510001 5", "510002 20"}, Redici)
        Assert.Equal({"510001 5", "510002 20"}, Ekran)
    End Sub

    ''' <summary>
    ''' a-matdok on site B (Konfig imeovojobj): unit 51's invoice 10/1, kept at this site, opens; its
    ''' receipt 20/1, kept at the head office, is refused with the program's message and not opened
    ''' (sp_NajdiKonfNasObjDok).
    ''' </summary>
    <Fact>
    Public Sub DokumentSeOtvoraSamoNaObjektotKadeSeVodi()
        Dim Faktura As String = "", Priem As String = ""
        Izvrsi("UPDATE Konfig SET imeovojobj = 'B'")
        Try
            Sql.VoEkran(Of Form)(Poraki,
                Sub()
                    Dim Maska As Form = WTrgP.MeniAktSite.MeniAkt("a-matdok", "", "", "", Nothing, Nothing)
                    For Each p As String() In {({"txtSifra_oe", "51"}), ({"txtSifra_dok", "10"}), ({"txtBroj_dok", "1"})}
                        Vnesi(Maska, p(0), p(1))
                    Next
                    Faktura = CType(Del(Maska, "MojDokr"), WTrgP.BazaDokr).SostObj.ToString() & " " & SqlStandIn.Kontrola(Maska, "txtSifra_kup").Text.Trim()
                    Maska.Close()
                    Maska = WTrgP.MeniAktSite.MeniAkt("a-matdok", "", "", "", Nothing, Nothing)
                    For Each p As String() In {({"txtSifra_oe", "51"}), ({"txtSifra_dok", "20"}), ({"txtBroj_dok", "1"})}
                        Vnesi(Maska, p(0), p(1))
                    Next
                    Priem = CType(Del(Maska, "MojDokr"), WTrgP.BazaDokr).SostObj.ToString()
                    Maska.Close()
                End Sub,
                Sub(m)
                    If m.IsMdiChild Then Return
                    If TypeOf m Is WTrgP.MsgKraj Then CType(SqlStandIn.Kontrola(m, "KopceDA"), Button).PerformClick() : Return
                    Poraki.Add(If(TypeOf m Is WTrgP.MsgOpst, SqlStandIn.Kontrola(m, "txtPoraka").Text, SqlStandIn.TekstNaPoraka(m)))
                    m.Close()
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET imeovojobj = NULL")
        End Try
        Assert.Equal(1, Poraki.Count)
        Assert.Equal("DefiniranOdBaza 005102", Faktura)
        Assert.Equal("Nedefiniran", Priem)
        Assert.Contains("EXEC sp_NajdiKonfNasObjDok @Tabela='DOKR', @Sifra_dok=20, @Sifra_oe=51", Sql.Log())
    End Sub

    ''' <summary>
    ''' a-naracka_scan with "print by order date": of unit 51's orders 55/5101 to 55/5103 those of 6.5.2028
    ''' (5101: 2 boxes, 5103: 4 boxes) each in the viewer, not 5102 of the day after (sp_Naracki_ZaDatum).
    ''' </summary>
    <Fact>
    Public Sub NarackiPoDatumNaNaracka()
        Dim Redovi As New List(Of String)
        Sql.VoEkran(Of WTrgP.PodgNarackaScanPal)(Poraki, SqlStandIn.Meni("a-naracka_scan"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "51")
                Vnesi(p, "txtSifraNarac", "55")
                Vnesi(p, "txtBrNarac", "5101")
                Vnesi(p, "txtBrNaracDo", "5103")
                Stikni(p, "chPecPoDatNar", True)
                Datum(p, "txtDatNar", New Date(2028, 5, 6))
                CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                Pritisni(p, "cmdPrikazi")
                For Each Izv As WTrgP.IzvPreglOpst In Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().ToList()
                    Dim Pregled As CrystalDecisions.Windows.Forms.CrystalReportViewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
                    Pregled.ShowNthPage(1)
                    Dim Mreza As DataGridView = Pregled.Controls.OfType(Of DataGridView)().Single()
                    Redovi.AddRange(Mreza.Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells("Sifra_Art").Value.ToString() & " " & CDec(r.Cells("Kolic").Value).ToString("0", Globalization.CultureInfo.InvariantCulture)))
                    Izv.Close()
                Next
            End Sub)
        Assert.Equal({"510001 2", "510001 4"}, Redovi.OrderBy(Function(r) r))
        Assert.Contains("EXEC sp_Naracki_ZaDatum @Datum_Nar='2028-05-06", Sql.Log())
    End Sub

    ''' <summary>
    ''' a-matdok with Konfig prevz_scanpal and scan_dokbr 'D': on a new invoice 51/10/5199 the scanner button lists the
    ''' scanner's orders (type 951) not yet realised, unit 51's 5104 to 005102 but not the realised 5105
    ''' (sp_List_Naracki); closed without a choice, the invoice (not a receipt) takes nothing, with the
    ''' program's message.
    ''' </summary>
    <Fact>
    Public Sub SkenerotGiNudiNerealiziraniteNaracki()
        Dim Lista As New List(Of String)
        Izvrsi("UPDATE Konfig SET prevz_scanpal = 'D', scan_dokbr = 'D'")
        Try
            Sql.VoEkran(Of Form)(Poraki,
                Sub()
                    Dim Maska As Form = WTrgP.MeniAktSite.MeniAkt("a-matdok", "", "", "", Nothing, Nothing)
                    For Each p As String() In {({"txtSifra_oe", "51"}), ({"txtSifra_dok", "10"}), ({"txtBroj_dok", "5199"})}
                        Vnesi(Maska, p(0), p(1))
                    Next
                    Pritisni(Maska, "cmdScanpal")
                    Maska.Close()
                End Sub,
                Sub(m)
                    If m.IsMdiChild Then Return
                    If TypeOf m Is WTrgP.PickListNar Then
                        Dim l As Object = Del(m, "lsvMatic")
                        For i As Integer = 1 To CInt(l.BrojNaRedici)
                            If CStr(l.Pole("sifra_oe", i)).Trim() = "51" Then Lista.Add(CStr(l.Pole("dok", i)).Trim() & " " & CStr(l.Pole("identif", i)).Trim() & " " & CStr(l.Pole("imekup", i)).Trim())
                        Next
                    ElseIf TypeOf m Is WTrgP.MsgKraj Then
                        CType(SqlStandIn.Kontrola(m, "KopceDA"), Button).PerformClick() : Return
                    Else
                        Poraki.Add(If(TypeOf m Is WTrgP.MsgOpst, SqlStandIn.Kontrola(m, "txtPoraka").Text, SqlStandIn.TekstNaPoraka(m)))
                    End If
                    m.Close()
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET prevz_scanpal = NULL, scan_dokbr = NULL")
        End Try
        Assert.Equal(1, Lista.Count)
        Assert.EndsWith("5104 Skener 5104 Primac Edno", Lista(0))
        Assert.Equal({"Dokpriem"}, Poraki)
        Assert.Contains("EXEC sp_List_Naracki @Sifra_Nar_List='(951)'", Sql.Log())
    End Sub

    ''' <summary>
    ''' a-naracka_scan with "po lokacija" ticked (Konfig PecNaracPoLok D ticks it): order 6/55/6001 is printed
    ''' once per location of its items (sp_VratiLokacii), A6 with its 3 boxes, B6 with its 7 bags.
    ''' </summary>
    <Fact>
    Public Sub NarackaPoLokacii()
        Dim Redovi As New List(Of String)
        Sql.VoEkran(Of WTrgP.PodgNarackaScanPal)(Poraki, SqlStandIn.Meni("a-naracka_scan"),
            Sub(p)
                Vnesi(p, "txtOrgEd", "6")
                Vnesi(p, "txtSifraNarac", "55")
                Vnesi(p, "txtBrNarac", "6001")
                Stikni(p, "chLok", True)
                CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                Pritisni(p, "cmdPrikazi")
                For Each Izv As WTrgP.IzvPreglOpst In Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().ToList()
                    Dim Pregled As CrystalDecisions.Windows.Forms.CrystalReportViewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
                    Pregled.ShowNthPage(1)
                    Dim Mreza As DataGridView = Pregled.Controls.OfType(Of DataGridView)().Single()
                    Redovi.Add(String.Join(",", Mreza.Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells("Sifra_Art").Value.ToString() & " " & CDec(r.Cells("Kolic").Value).ToString("0", Globalization.CultureInfo.InvariantCulture))))
                    Izv.Close()
                Next
            End Sub)
        Assert.Equal({"600001 3", "600002 7"}, Redovi.OrderBy(Function(r) r))
        Assert.Contains("EXEC sp_VratiLokacii @Sifra_OE=6, @Sifra_Nar=55, @Broj_Nar='6001'", Sql.Log())
    End Sub

End Class
