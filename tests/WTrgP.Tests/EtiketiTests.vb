Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Labels and electronic shelf labels from their menu codes against the SQL Server stand-in (seed
''' 98u-etiketi.sql: unit 59 whose orange juice 002001 carries the electronic label 5901, a receipt of
''' 12 l and its price change 902 from 90 to 95). Label prints go to UrediTests' CUPS queue Labeli; the
''' label screens list the templates that ship with the program (002_WTrgP/src/Etiketi).
''' </summary>
<Collection("WTrgP")>
Public Class EtiketiTests
    Implements IClassFixture(Of UrediTests.Stampac)
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Labeli As UrediTests.Stampac
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn, ByVal Printer As UrediTests.Stampac)
        Sql = Fixture
        Labeli = Printer
    End Sub

    ''' <summary>Types Tekst into a field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        Pole.Focus()
        Pole.Text = Tekst
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    ''' <summary>Clicks a button of the screen as a user does: the button takes the focus first.</summary>
    Private Shared Sub Pritisni(ByVal Ekran As Form, ByVal Ime As String)
        Dim Kopce As Button = CType(SqlStandIn.Kontrola(Ekran, Ime), Button)
        Kopce.Focus()
        Application.DoEvents()
        Kopce.PerformClick()
    End Sub

    ''' <summary>
    ''' Runs Akcija with the shelf-label device's stand-in (stubs/ESL, the program's ESL.dll) logging to
    ''' a file of its own (ESL_LOG); what the device received, one line a call.
    ''' </summary>
    Private Shared Function VoUred(ByVal Akcija As Action) As String()
        Dim Log As String = Path.Combine(Path.GetTempPath(), "WTrgP.Tests-esl-" & Guid.NewGuid().ToString("N") & ".log")
        Environment.SetEnvironmentVariable("ESL_LOG", Log)
        Try
            Akcija()
        Finally
            Environment.SetEnvironmentVariable("ESL_LOG", Nothing)
        End Try
        If Not File.Exists(Log) Then Return {}
        Dim Redovi As String() = File.ReadAllLines(Log)
        File.Delete(Log)
        Return Redovi
    End Function

    ''' <summary>What the device gets from one send of the screen: open, antenna 1 on, the labels, antennas off, close.</summary>
    Private Shared Function Prakjanje(ByVal ParamArray Labeli As String()) As String()
        Return {"OPT 1 192.168.0.249 4001 -> 1", "INS 1 0 0 0 0 0 0 0 1 -> 1"}.Concat(Labeli).Concat({"INS 1 0 0 0 0 0 0 0 3 -> 1", "CPT 1 192.168.0.249 4001 -> 1"}).ToArray()
    End Function

    ''' <summary>
    ''' Opens the menu code's screen and runs Akcija on it. The program's questions (MsgKraj) are
    ''' answered "Vo red"; its messages (MsgOpst from Msg.Por, MsgKraj) go to Kazani by their text,
    ''' other windows to Poraki (the main window's tile box aside). With Konfig given, a copy of
    ''' Konfig.xml of the test's own adds it, and its label printer is the queue Labeli, one label a page.
    ''' </summary>
    Private Sub VoEkranSoPoraki(Of T As Form)(ByVal Kod As String, ByVal Kazani As List(Of String), ByVal Akcija As Action(Of T), Optional ByVal Konfig As String = Nothing)
        Sql.VoEkran(Of Form)(Poraki,
            Sub()
                If Konfig IsNot Nothing Then
                    Dim Papka As String = Path.Combine(Path.GetTempPath(), "WTrgP.Tests-etiketi-" & Guid.NewGuid().ToString("N"))
                    Directory.CreateDirectory(Papka)
                    File.WriteAllText(Path.Combine(Papka, "Konfig.xml"), File.ReadAllText(Path.Combine(Sql.Papka, "Konfig.xml")).Replace("</Konfig>", "<Stampac>Labeli</Stampac><BrEtikHor>1</BrEtikHor><BrEtikVert>1</BrEtikVert>" & Konfig & "</Konfig>"))
                    SqlStandIn.Postavi("PatekaKonfig", Papka & Path.DirectorySeparatorChar)
                End If
                Dim m As T = CType(WTrgP.MeniAktSite.MeniAkt(Kod, "", "", "", Nothing, Nothing), T)
                Akcija(m)
                If Not m.IsDisposed Then m.Close()
            End Sub,
            Sub(d)
                If TypeOf d Is WTrgP.MsgKraj Then
                    Kazani.Add(CObj(d).Poraka)
                    CType(SqlStandIn.Kontrola(d, "KopceDA"), Button).PerformClick()
                ElseIf TypeOf d Is WTrgP.MsgOpst Then
                    Kazani.Add(CObj(d).Poraka)
                ElseIf TypeOf d IsNot WTrgP.MeniKvadr Then
                    Poraki.Add(d.GetType().Name & " " & SqlStandIn.TekstNaPoraka(d))
                End If
            End Sub)
    End Sub

    ''' <summary>
    ''' Runs Pecati, which prints labels on the queue Labeli; the text of the one job it printed (the
    ''' new file in the spool), read with Ghostscript, as lines.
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

    <Fact>
    Public Sub ElektronskaLabelaSeZacuvuvaIPovtornoOtvora()
        Dim Nova As String = "", Promeneta As String = ""
        ' a-vnes-labeli: flour 001001 of unit 59 gets label 5902, which reopens; changed to 5903 it
        ' reopens with 5903.
        Sql.VoEkran(Of WTrgP.MaskElekLabeli)(Poraki, SqlStandIn.Meni("a-vnes-labeli"),
            Sub(m)
                For Each Labela As String In {"5902", "5903"}
                    Vnesi(m, "txtSifOE", "59")
                    Vnesi(m, "txtSifArt", "001001")
                    If Labela = "5903" Then Nova = SqlStandIn.Kontrola(m, "txtIDLabela").Text
                    Vnesi(m, "txtIDLabela", Labela)
                    Pritisni(m, "cmdPotv")
                Next
                Vnesi(m, "txtSifOE", "59")
                Vnesi(m, "txtSifArt", "001001")
                Promeneta = SqlStandIn.Kontrola(m, "txtIDLabela").Text
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"5902", "5903"}, {Nova, Promeneta})
        Dim Log As String = Sql.Log()
        Assert.Contains("EXEC sp_ZacuvajElekLabeli @Sifra_OE='59', @Sifra_art='001001', @IDLabela='5902'", Log)
        Assert.Contains("EXEC sp_IzmeniElekLabeli @Sifra_OE='59', @Sifra_art='001001', @IDLabela='5903'", Log)
    End Sub

    <Fact>
    Public Sub ElektronskiLabeliPoZaliha()
        ' a-zal-elek-labeli: unit 59's labelled articles in stock (juice 002001, label 5901, at the
        ' unit's current price 95, its change of 12.5.2024) go to the shelf-label device: label 5901
        ' gets the digits of 95.00 (15 a blank place).
        Dim Ured As String() = VoUred(
            Sub()
                Sql.VoEkran(Of WTrgP.PodgElekLabeli)(Poraki, SqlStandIn.Meni("a-zal-elek-labeli"),
                    Sub(p)
                        Vnesi(p, "txtOrgEd", "59")
                        Vnesi(p, "txtArtOd", "002001")
                        Vnesi(p, "txtArtDo", "002001")
                        Pritisni(p, "cmdPrikazi")
                    End Sub)
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal(Prakjanje("INS 1 5901 15 15 9 5 0 0 1 -> 1", "label 5901 got 95.00 (sector 1)"), Ured)
        Assert.Contains("EXEC sp_lanvenex_zaliha_oe_esl @Sifra_OE=59, @Koi_Artikli='S', @Tip_Podr='S', @Sifra_Od='002001', @Sifra_Do='002001'", Sql.Log())
    End Sub

    <Fact>
    Public Sub ElektronskiLabeliPoRazlikaVoCeni()
        ' a-razl-elek-labeli: unit 59's price change 902 of 12.5.2024 sends juice 002001's label 5901
        ' its new price 95; with no kind of change checked first the program's own message, nothing
        ' read, and the device opened and closed with no label.
        Dim Ured As String() = VoUred(
            Sub()
                Sql.VoEkran(Of WTrgP.PodgElekLabeli)(Poraki, SqlStandIn.Meni("a-razl-elek-labeli"),
                    Sub(p)
                        Vnesi(p, "txtOrgEd", "59")
                        CType(SqlStandIn.Kontrola(p, "txtOd"), DateTimePicker).Value = New Date(2024, 5, 12)
                        CType(SqlStandIn.Kontrola(p, "opt902"), CheckBox).Checked = False
                        Pritisni(p, "cmdPrikazi")
                        CType(SqlStandIn.Kontrola(p, "opt902"), CheckBox).Checked = True
                        Pritisni(p, "cmdPrikazi")
                    End Sub)
            End Sub)
        Assert.Contains("Odberete sifra na razlika!", Assert.Single(Poraki))
        Assert.Equal(Prakjanje().Concat(Prakjanje("INS 1 5901 15 15 9 5 0 0 1 -> 1", "label 5901 got 95.00 (sector 1)")), Ured)
        Assert.Single(Sql.Log().Split({vbLf}, StringSplitOptions.None).Where(Function(l) l.Contains("EXEC sp_IzvRazlCeni_esl @Sifra_OE=59, @KoiOE=NULL, @Datum_Od='2024-05-12")))
    End Sub

    <Fact>
    Public Sub SlobodnaEtiketaSoBarKodSePecati()
        ' a-pecetik_slob: the juice's barcode typed in the grid, one copy, one label a page, on the
        ' label printer Labeli; without a printer chosen first the program's own message.
        Dim Kazani As New List(Of String)
        Dim Strana As String() = Ispecateno(
            Sub()
                VoEkranSoPoraki(Of WTrgP.PodgBarKod)("a-pecetik_slob", Kazani,
                    Sub(p)
                        Dim Lista = CType(SqlStandIn.Kontrola(p, "lstBarKod"), WTrgP.NasLstEd)
                        Lista.OdiNaRedicaKolona(1, "BarKod")
                        SqlStandIn.Kontrola(p, "txtBarKod").Text = "5310000000036"
                        Lista.OdiNaRedicaKolona(2, "BarKod")
                        For Each Pole As String() In {New String() {"txtLMarg", "5"}, New String() {"txtTMarg", "5"}, New String() {"txtSirina", "2"},
                                                      New String() {"txtVisina", "10"}, New String() {"txtBrEtikHor", "1"}, New String() {"txtBrEtikVert", "1"}, New String() {"txtBrKopii", "1"}}
                            Vnesi(p, Pole(0), Pole(1))
                        Next
                        Pritisni(p, "cmdPrikazi")
                        CType(SqlStandIn.Kontrola(p, "lstPrinteri"), ListBox).SelectedItem = "Labeli"
                        Pritisni(p, "cmdPrikazi")
                    End Sub)
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"Odb pec"}, Kazani)
        Assert.Contains("5310000000036", String.Join(" ", Strana).Replace(" ", ""))
    End Sub

    <Fact>
    Public Sub EtiketiPoSeriskiBroeviNaDokument()
        ' a-pecetik_serbr (a-pecetik_kontrlist opens the same screen the same way): the receipt 20/1
        ' of unit 59, one label for its item with the juice's serial code, after the program's
        ' question; without the document's number first the program's own message.
        Dim Kazani As New List(Of String)
        Dim Strana As String() = Ispecateno(
            Sub()
                VoEkranSoPoraki(Of WTrgP.PodgRabNalog)("a-pecetik_serbr", Kazani,
                    Sub(p)
                        Vnesi(p, "txtOrgEd", "59")
                        Vnesi(p, "txtSifraDok", "20")
                        Pritisni(p, "cmdPrikazi")
                        Vnesi(p, "txtBrDok", "1")
                        Pritisni(p, "cmdPrikazi")
                    End Sub, "<BrEtikHorLANRAVAN>1</BrEtikHorLANRAVAN><BrEtikVertLANRAVAN>1</BrEtikVertLANRAVAN><FontImeArtLANRAVAN>DejaVu Sans</FontImeArtLANRAVAN>" &
                             "<GFontImeArtLANRAVAN>10</GFontImeArtLANRAVAN><FontKolicLANRAVAN>DejaVu Sans</FontKolicLANRAVAN><GFontKolicLANRAVAN>10</GFontKolicLANRAVAN><RectImeSirLANRAVAN>300</RectImeSirLANRAVAN>" &
                             "<RectImeVisLANRAVAN>30</RectImeVisLANRAVAN><KolicMIKY>40</KolicMIKY><LotBrMIKY>60</LotBrMIKY><RokMIKY>80</RokMIKY><BarKodMIKY>100</BarKodMIKY><VisinaBarLANRAVAN>20</VisinaBarLANRAVAN><SirinaBarLANRAVAN>1</SirinaBarLANRAVAN>")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"Dali pec etik dok", "Nema vneseno broj na dokument. Procesirajte pak", "Dali pec etik dok"}, Kazani)
        ' Name, code and unit, the lot's date 10.5.24 with the serial code's characters 14-16, the serial code.
        Assert.Equal({"SOK PORTOKAL 1L", "2001 l", "100524001", "5310000000036001P002001"}, Strana)
        Assert.Contains("EXEC sp_PodigniMagStavr_Oe_Dok_Broj @Sifra_OE=59, @Sifra_Dok=20, @Broj_Dok=1", Sql.Log())
    End Sub

    <Fact>
    Public Sub EtiketaPoSeriskiBrojSoKratokLotSePecati()
        ' a-pecetik_serbr on the receipt 20/1 of unit 59 whose item's lot is only 4 characters (2405):
        ' the label is printed with that lot as it is and no expiry date.
        Dim Kazani As New List(Of String)
        Dim Strana As String()
        Izvrsi("UPDATE MagStavr SET LotBr = '2405' WHERE Sifra_Oe = 59 AND SpecOzn = '5310000000036001P002001'")
        Try
            Strana = Ispecateno(
                Sub()
                    VoEkranSoPoraki(Of WTrgP.PodgRabNalog)("a-pecetik_serbr", Kazani,
                        Sub(p)
                            Vnesi(p, "txtOrgEd", "59")
                            Vnesi(p, "txtSifraDok", "20")
                            Vnesi(p, "txtBrDok", "1")
                            Pritisni(p, "cmdPrikazi")
                        End Sub, "<BrEtikHorLANRAVAN>1</BrEtikHorLANRAVAN><BrEtikVertLANRAVAN>1</BrEtikVertLANRAVAN><FontImeArtLANRAVAN>DejaVu Sans</FontImeArtLANRAVAN>" &
                                 "<GFontImeArtLANRAVAN>10</GFontImeArtLANRAVAN><FontKolicLANRAVAN>DejaVu Sans</FontKolicLANRAVAN><GFontKolicLANRAVAN>10</GFontKolicLANRAVAN><RectImeSirLANRAVAN>300</RectImeSirLANRAVAN>" &
                                 "<RectImeVisLANRAVAN>30</RectImeVisLANRAVAN><KolicMIKY>40</KolicMIKY><LotBrMIKY>60</LotBrMIKY><RokMIKY>80</RokMIKY><BarKodMIKY>100</BarKodMIKY><VisinaBarLANRAVAN>20</VisinaBarLANRAVAN><SirinaBarLANRAVAN>1</SirinaBarLANRAVAN>")
                End Sub)
        Finally
            Izvrsi("UPDATE MagStavr SET LotBr = '240510' WHERE Sifra_Oe = 59 AND SpecOzn = '5310000000036001P002001'")
        End Try
        Assert.Empty(Poraki)
        Assert.Equal({"Dali pec etik dok"}, Kazani)
        Assert.Equal({"SOK PORTOKAL 1L", "2001 l", "2405", "5310000000036001P002001"}, Strana)
    End Sub

    <Fact>
    Public Sub EtiketiNaWhmLokacii()
        ' a-pec_lok_whm: the labels of unit 59's locations at x E (E-01 and E-02), one each on the
        ' printer chosen, by the template that ships in C:\ib\Etiketi\ (Osnovna: name, coordinates,
        ' section), which the screen lists and has checked.
        Dim Kazani As New List(Of String)
        Dim Strana As String() = Ispecateno(
            Sub()
                VoEkranSoPoraki(Of WTrgP.PodgEtikWhmLok)("a-pec_lok_whm", Kazani,
                    Sub(p)
                        Assert.True(CType(Assert.Single(p.Controls.Find("Osnovna", True)), RadioButton).Checked)
                        Vnesi(p, "txtOrgEd", "59")
                        Vnesi(p, "txtLokX", "E")
                        CType(SqlStandIn.Kontrola(p, "cboPrinteri"), ComboBox).SelectedItem = "Labeli"
                        Pritisni(p, "cmdPrikazi")
                    End Sub)
            End Sub)
        Assert.Empty(Poraki)
        Assert.Empty(Kazani)
        ' Each location's name, its coordinates and its section E.
        Assert.Equal({"REGAL E POLICA 1", "E 1 1", "E", "REGAL E POLICA 2", "E 1 2", "E"}, Strana)
        Assert.Contains("EXEC sp_Pecati_Whm_LokEtik @Sifra_Oe=59, @Lokac_ID=NULL, @Lokac_X='E'", Sql.Log())
    End Sub

    <Fact>
    Public Sub GS1EtiketaSoRokILot()
        ' a-etik-rok-lot: the juice's box (packing 1 of 6 l), 2 boxes, lot 5901, expiry 31.12.2027,
        ' on the printer chosen, by the template that ships in Etiketi/GS1 beside the exe (Osnovna,
        ' the one listed and checked); printed before the article is typed: the program's own message.
        Dim Kazani As New List(Of String)
        Dim Strana As String() = Ispecateno(
            Sub()
                VoEkranSoPoraki(Of WTrgP.PodgEtikABarPak)("a-etik-rok-lot", Kazani,
                    Sub(p)
                        Pritisni(p, "cmdPrikazi")
                        Vnesi(p, "txtArtOd", "002001")
                        Vnesi(p, "txtKatPak", "1")
                        Vnesi(p, "txtKolic", "2")
                        Vnesi(p, "txtRok", "271231")
                        Vnesi(p, "txtLot", "5901")
                        CType(SqlStandIn.Kontrola(p, "cboPrinteri"), ComboBox).SelectedItem = "Labeli"
                        Pritisni(p, "cmdPrikazi")
                        ' Closed with its own button: on leaving the article the screen proposes
                        ' packing 0, which is no packing type, so the field holds the window open.
                        Pritisni(p, "cmdKraj")
                    End Sub)
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"Vn artikl"}, Kazani)
        ' Name, code, content, boxes and quantity, expiry, lot (each under its heading, in the
        ' program's Latin letters for Cyrillic), and the GS1 code as printed under its barcode.
        Assert.Equal({"Sok portokal 1l", "[IFRA NA ARTIKAL", "002001", "SODR@INA", "5310000000036", "BR. KUTIJA         KOL.ED.MERA",
                      "2                  12 l", "UPOTREBLIVO DO", "31.12.2027", "LOT", "5901", "(01)15310000000033(15)271231(10)5901"}, Strana)
        Assert.Contains("EXEC sp_DajPodatArtZaWHMEtik @Sifra_Art='002001', @Sifra_KatPak='1', @Rok='271231', @LotBr='5901', @DaliMK='D', @Kolic=2", Sql.Log())
    End Sub

    <Fact>
    Public Sub EtiketiNaDokumentPoNovo()
        ' a-pec_lab_prdok2 (the newer label screen, PodgPecEtik2): the receipt 20/1 of unit 59 (juice
        ' 002001), one label an item on the printer chosen, by the template that ships in
        ' C:\ib\wtrg\Etiketi\ (Osnovna, the one listed and checked); without the document's number
        ' first the program's own message.
        Dim Kazani As New List(Of String)
        Dim Strana As String() = Ispecateno(
            Sub()
                VoEkranSoPoraki(Of WTrgP.PodgPecEtik2)("a-pec_lab_prdok2", Kazani,
                    Sub(p)
                        Vnesi(p, "txtOrgEd", "59")
                        Vnesi(p, "txtSifraDok", "20")
                        CType(SqlStandIn.Kontrola(p, "cboPrinteri"), ComboBox).SelectedItem = "Labeli"
                        Pritisni(p, "cmdPrikazi")
                        Vnesi(p, "txtBrDok", "1")
                        Pritisni(p, "cmdPrikazi")
                    End Sub)
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"Nema vneseno broj na dokument. Procesirajte pak"}, Kazani)
        ' The name, the price 90 with its decimals and currency, the barcode's digits and the code.
        Assert.Equal({"SOK PORTOKAL 1L", "90        00", "den.", "5310000000036           002001"}, Strana)
        Assert.Contains("EXEC sp_StavkiPoDok @Sifra_OE=59, @Sifra_Dok=20, @Broj_Dok=1", Sql.Log())
    End Sub

    <Fact>
    Public Sub EtiketiNaPromenetiCeniPoNovo()
        ' a-pec_lab_razl2 (PodgPecEtik2 for price changes): unit 59's change 902 of 12.5.2024 gives
        ' the juice's label at its new price 95, by the shipped template.
        Dim Kazani As New List(Of String)
        Dim Strana As String() = Ispecateno(
            Sub()
                VoEkranSoPoraki(Of WTrgP.PodgPecEtik2)("a-pec_lab_razl2", Kazani,
                    Sub(p)
                        Vnesi(p, "txtOrgEd", "59")
                        CType(SqlStandIn.Kontrola(p, "txtOd"), DateTimePicker).Value = New Date(2024, 5, 12)
                        CType(SqlStandIn.Kontrola(p, "cboPrinteri"), ComboBox).SelectedItem = "Labeli"
                        Pritisni(p, "cmdPrikazi")
                    End Sub)
            End Sub)
        Assert.Empty(Poraki)
        Assert.Empty(Kazani)
        Assert.Equal({"SOK PORTOKAL 1L", "95        00", "den.", "5310000000036           002001"}, Strana)
        Assert.Contains("EXEC sp_IzvRazlCeni @Sifra_OE=59, @KoiOE=NULL, @Datum_Od='2024-05-12", Sql.Log())
    End Sub

    <Fact>
    Public Sub EtiketiNaTekovnaZalihaPoNovo()
        ' a-pec_lab_tekzal2 (PodgPecEtik2 for the stock): unit 59's juice 002001 in stock, one label
        ' at its current price 95 (unit 59's change of 12.5.2024, the one a-promcen shows), by the shipped template.
        Dim Kazani As New List(Of String)
        Dim Strana As String() = Ispecateno(
            Sub()
                VoEkranSoPoraki(Of WTrgP.PodgPecEtik2)("a-pec_lab_tekzal2", Kazani,
                    Sub(p)
                        Vnesi(p, "txtOrgEd", "59")
                        Vnesi(p, "txtArtOd", "002001")
                        Vnesi(p, "txtArtDo", "002001")
                        CType(SqlStandIn.Kontrola(p, "cboPrinteri"), ComboBox).SelectedItem = "Labeli"
                        Pritisni(p, "cmdPrikazi")
                    End Sub)
            End Sub)
        Assert.Empty(Poraki)
        Assert.Empty(Kazani)
        Assert.Equal({"SOK PORTOKAL 1L", "95        00", "den.", "5310000000036           002001"}, Strana)
        Assert.Contains("EXEC sp_lanvenex_zaliha_oe @Sifra_OE=59", Sql.Log())
    End Sub

    <Fact>
    Public Sub KoordinatiBezSablonNeSeZapisuvaat()
        ' a-pec_lab_prdok2 while C:\ib\wtrg\Etiketi\ holds no template: the coordinates tab has no
        ' layout loaded, and its save button leaves the screen without an error.
        Dim Sablon As String = "C:\ib\wtrg\Etiketi\/Osnovna.xml", Trgnat As String = "WTrgP.Tests-Osnovna.xml.tmp"
        Dim Kazani As New List(Of String)
        File.Move(Sablon, Trgnat)
        Try
            VoEkranSoPoraki(Of WTrgP.PodgPecEtik2)("a-pec_lab_prdok2", Kazani,
                Sub(p)
                    CType(SqlStandIn.Kontrola(p, "MojTabCel"), TabControl).SelectedTab = CType(SqlStandIn.Kontrola(p, "MojTabProba"), TabPage)
                    Pritisni(p, "cmdXML")
                End Sub)
        Finally
            File.Move(Trgnat, Sablon)
        End Try
        Assert.Empty(Poraki)
        Assert.Empty(Kazani)
    End Sub

    <Fact>
    Public Sub EtiketiNaNarackaSoCenaNaPaket()
        ' a-pec_lab_ponar in the extra layout ("d": prices without and with tax, pieces a pack and
        ' the pack's price): order 55/1 of unit 1 (flour 001001 x 4, juice 002001 x 1 at 75 with 18 %
        ' tax), one label an item; the juice comes in packs of 12 (KatArt.ImaKomerc), so its label
        ' shows 12 x 75.00 = 900.00 a pack and 12 a pack. The layout (Konfig) puts the name, the pack's
        ' price and the pieces a pack at the label's top, the other fields below them.
        Dim Kazani As New List(Of String)
        Dim Strana As String()
        Izvrsi("UPDATE KatArt SET imakomerc = 12 WHERE Sifra_Art = '002001'")
        Try
            Strana = Ispecateno(
                Sub()
                    VoEkranSoPoraki(Of WTrgP.PodgPecLabeli)("a-pec_lab_ponar", Kazani,
                        Sub(p)
                            Vnesi(p, "txtOrgEd", "1")
                            Vnesi(p, "txtTipNar", "55")
                            Vnesi(p, "txtBrDok", "1")
                            Vnesi(p, "txtBrEtik", "1")
                            CType(SqlStandIn.Kontrola(p, "opt5"), RadioButton).Checked = True
                            Pritisni(p, "cmdPrikazi")
                        End Sub,
                        "<BrEtikHorD>1</BrEtikHorD><BrEtikVertD>1</BrEtikVertD><R0S>300</R0S><R0V>600</R0V>" &
                        "<FImeArt>DejaVu Sans</FImeArt><GFImeArt>10</GFImeArt><FNaslov>DejaVu Sans</FNaslov><GFNaslov>7</GFNaslov>" &
                        "<FCenaG>DejaVu Sans</FCenaG><GFCenaG>12</GFCenaG><FCenaS>DejaVu Sans</FCenaS><GFCenaS>12</GFCenaS><FCenaM>DejaVu Sans</FCenaM><GFCenaM>9</GFCenaM>" &
                        "<DImeArtX>5</DImeArtX><DImeArtY>5</DImeArtY><R1S>290</R1S><R1V>20</R1V>" &
                        "<DCenaPakX>0</DCenaPakX><DCenaPakY>30</DCenaPakY><R7S>290</R7S><R7V>60</R7V>" &
                        "<DParcPakX>0</DParcPakX><DParcPakY>100</DParcPakY><R4S>40</R4S><R4V>120</R4V>" &
                        "<DCenaBezY>300</DCenaBezY><DCenaSoY>300</DCenaSoY><DSifArtY>300</DSifArtY><DDDVY>300</DDDVY><NCenaBezY>300</NCenaBezY><NCenaSoY>300</NCenaSoY>" &
                        "<NKartonY>300</NKartonY><NDDVY>300</NDDVY><NCenaPakY>300</NCenaPakY><DSifBarY>400</DSifBarY>")
                End Sub)
        Finally
            Izvrsi("UPDATE KatArt SET imakomerc = 0 WHERE Sifra_Art = '002001'")
        End Try
        Assert.Empty(Poraki)
        Assert.Empty(Kazani)
        Assert.Contains("EXEC sp_Pregled_Narac_Art @Sifra_Nar=55, @Sifra_OE=1, @KoiOE=NULL, @Broj_Nar_Od=1, @Broj_Nar_Do=1", Sql.Log())
        Assert.Equal({"SOK PORTOKAL 1L", "900.00", "12"}, Strana.SkipWhile(Function(r) r <> "SOK PORTOKAL 1L").Take(3))
    End Sub

    <Fact>
    Public Sub EtiketaSoBrojNaDokumentVoSvojStil()
        ' a-pec_lab_prdok2 by a template of the user's own in C:\ib\wtrg\Etiketi\ (BrDok: only the
        ' document's number, in bold DejaVu Sans; no firm line, so no style of the firm's): the receipt
        ' 20/1 of unit 59 gives one label "TK: 59-20/1" in the bold face. The template goes where the
        ' screen lists it and where it reads it (see WTrgP.vbproj's label templates).
        Dim Sablon As String = "<?xml version=""1.0"" encoding=""utf-8""?><Etiketi><Etiketa><TopMarg>5</TopMarg><LeftMarg>5</LeftMarg>" &
            "<BrEtikHor>1</BrEtikHor><BrEtikVert>1</BrEtikVert><ImePec>N</ImePec><CenaPec>N</CenaPec><StCenaPec>N</StCenaPec><ECenaPec>N</ECenaPec>" &
            "<SifArtPec>N</SifArtPec><BarKodPec>N</BarKodPec><BrDokPec>D</BrDokPec><BrDokPecX>0</BrDokPecX><BrDokPecY>0</BrDokPecY>" &
            "<BrDokPecFont>DejaVu Sans</BrDokPecFont><BrDokPecGFont>10</BrDokPecGFont><BrDokPecSFont>B</BrDokPecSFont></Etiketa></Etiketi>"
        Dim Listana As String = "C:\ib\wtrg\Etiketi\/BrDok.xml", Citana As String = "C:/ib/wtrg/Etiketi/BrDok.xml", Imenuvana As String = "C:\ib\wtrg\Etiketi\BrDok.xml"
        Dim Kazani As New List(Of String)
        Dim Strana As String()
        File.WriteAllText(Listana, Sablon)
        File.WriteAllText(Citana, Sablon)
        ' The file of that whole name, beside the others: Mono (MONO_IOMAP) writes no such name itself.
        Process.Start(New ProcessStartInfo("cp", "-- """ & Citana & """ """ & Imenuvana & """") With {.UseShellExecute = False}).WaitForExit()
        Try
            Strana = Ispecateno(
                Sub()
                    VoEkranSoPoraki(Of WTrgP.PodgPecEtik2)("a-pec_lab_prdok2", Kazani,
                        Sub(p)
                            CType(p.Controls.Find("BrDok", True).Single(), RadioButton).Checked = True
                            Vnesi(p, "txtOrgEd", "59")
                            Vnesi(p, "txtSifraDok", "20")
                            Vnesi(p, "txtBrDok", "1")
                            CType(SqlStandIn.Kontrola(p, "cboPrinteri"), ComboBox).SelectedItem = "Labeli"
                            Pritisni(p, "cmdPrikazi")
                        End Sub)
                End Sub)
        Finally
            File.Delete(Listana)
            File.Delete(Citana)
            File.Delete(Imenuvana)
        End Try
        Assert.Empty(Poraki)
        Assert.Empty(Kazani)
        Assert.Equal({"TK: 59-20/1"}, Strana)
        ' The page's only face, as the printer gets it.
        Dim Rabota As String = File.ReadAllText(Directory.GetFiles(Labeli.Spool, "d*").OrderBy(Function(f) f).Last())
        Assert.Equal({"DejaVuSans-Bold"}, Regex.Matches(Rabota, "%%BeginResource: font (\S+)").Cast(Of Match)().Select(Function(m) m.Groups(1).Value))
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
    Public Sub SeriskiKodoviNaEtiketiSeFormiraatIBrisat()
        ' Konfig SerBrVoMagStavr: a-pecetik_serbr on unit 93's receipt 20/3 (made for labels) opens
        ' the labels' dialog: bread 930001 (3) and flour 930002 (2) have no serial codes yet; F8
        ' makes a code a piece; opened again it shows them, deleting the bread's row drops the
        ' bread's codes and deleting the labels drops the rest. Printing is declined each time.
        Dim Otvoreni As New List(Of String()), PoRed As String() = Nothing, PoBrisi As String() = Nothing
        Dim Kazani As New List(Of String)
        Dim Redovi = Function(f As Form)
                         Dim Lista = CType(SqlStandIn.Kontrola(f, "lstStavki"), WTrgP.NasLstEd)
                         Return Enumerable.Range(1, Lista.BrojNaRedici).Select(Function(r) Lista.Pole("sifart", r) & "|" & Lista.Pole("vostavr", r) & "|" & Lista.Pole("vomagstavr1", r)).
                             Where(Function(r) r <> "||").ToArray()
                     End Function
        Izvrsi("UPDATE Konfig SET SerBrVoMagStavr = 'D'")
        Try
            Assert.True(Sql.Zapocni("", "", Sub(f) SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
                Sub(g)
                    Dim Videni As New List(Of Form)
                    Using Tajmer As New Timer With {.Interval = 50}
                        AddHandler Tajmer.Tick,
                            Sub()
                                For Each d As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso Not x.IsMdiChild AndAlso x IsNot g AndAlso Not Videni.Contains(x)).ToList()
                                    Videni.Add(d)
                                    If TypeOf d Is WTrgP.NorrelorFormEtik Then
                                        Otvoreni.Add(Redovi(d))
                                        Dim Dijalog As Form = d
                                        If Otvoreni.Count = 1 Then
                                            d.BeginInvoke(New Action(Sub() CType(SqlStandIn.Kontrola(Dijalog, "btnPotvrdi"), Button).PerformClick()))
                                        Else
                                            d.BeginInvoke(New Action(
                                                Sub()
                                                    CType(SqlStandIn.Kontrola(Dijalog, "btnBrisiRed"), Button).PerformClick()
                                                    PoRed = Redovi(Dijalog)
                                                    CType(SqlStandIn.Kontrola(Dijalog, "btnBrisiEtik"), Button).PerformClick()
                                                    PoBrisi = Redovi(Dijalog)
                                                    CType(SqlStandIn.Kontrola(Dijalog, "btnOdiNazad"), Button).PerformClick()
                                                End Sub))
                                        End If
                                    ElseIf TypeOf d Is WTrgP.MsgKraj Then
                                        Dim Poraka As String = CObj(d).Poraka
                                        Kazani.Add(Poraka)
                                        CType(SqlStandIn.Kontrola(d, If(Poraka.StartsWith("Dali pec"), "KopceNE", "KopceDA")), Button).PerformClick()
                                    ElseIf TypeOf d Is WTrgP.MsgKopce Then
                                        Kazani.Add(SqlStandIn.Kontrola(d, "lblPoraka").Text)
                                        d.Close()
                                    ElseIf TypeOf d IsNot WTrgP.MeniKvadr Then
                                        Poraki.Add(d.GetType().Name & " " & SqlStandIn.TekstNaPoraka(d))
                                        d.Close()
                                    End If
                                Next
                            End Sub
                        Tajmer.Start()
                        Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-pecetik_serbr", "", "", "", Nothing, Nothing)
                        Vnesi(m, "txtOrgEd", "93")
                        Vnesi(m, "txtSifraDok", "20")
                        Vnesi(m, "txtBrDok", "3")
                        CType(SqlStandIn.Kontrola(m, "cmdPrikazi"), Button).PerformClick()
                        CType(SqlStandIn.Kontrola(m, "cmdPrikazi"), Button).PerformClick()
                        m.Close()
                    End Using
                End Sub))
        Finally
            Izvrsi("UPDATE Konfig SET SerBrVoMagStavr = NULL")
        End Try
        Assert.Empty(Poraki)
        Assert.Equal(2, Otvoreni.Count)
        Assert.Equal({"930001|3|0", "930002|2|0"}, Otvoreni(0))
        Assert.Equal({"930001|3|3", "930002|2|2"}, Otvoreni(1))
        Assert.Equal({"930001|3|0", "930002|2|2"}, PoRed)
        Assert.Equal({"930001|3|0", "930002|2|0"}, PoBrisi)
        Assert.Equal({"Etik uspesno form", "Dali pec etik dok", "Dali brisi etik", "Uspesno bris", "Dali brisi etik", "Uspesno bris", "Dali pec etik dok"}, Kazani)
        Assert.Contains("EXEC SP_ZacuvajLotSer @SpecOzn='20209300010000000311', @Sifra_Art='930001'", Sql.Log())
        Assert.Contains("EXEC SP_ZacuvajLotSer @SpecOzn='20209300020000000211', @Sifra_Art='930002'", Sql.Log())
        Assert.Contains("EXEC sp_BrisiMagStavr_Art @DokrID=", Sql.Log())
        Assert.Contains("EXEC sp_BrisiLotSer_PoDokrId @DokrID=", Sql.Log())
    End Sub
End Class
