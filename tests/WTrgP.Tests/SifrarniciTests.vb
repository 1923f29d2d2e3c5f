' Drives the program's master-data screens through their own controls. Each test opens a screen by
' its menu code inside VoMaska or Sql.VoEkran, and then works on it with three helpers: Vnesi
' types into a field and moves focus so that its Validated handler runs, Odberi picks a code in a
' combo box, and Pritisni clicks a button. Every window the screen raises is either answered by a
' handler or written into Poraki, so Assert.Empty(Poraki) shows that no message appeared. Results
' are checked twice: by typing the code again and reading the reloaded fields, and by finding the
' expected procedure calls in Sql.Log(). Tests that switch a Konfig flag through a-konfigizm set
' it back to N in a Finally block.
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The master data from the Артикли menu, as a user keeps it: articles (a-katart), clients
''' (a-komint) and a code table (tariffs, a-tarifi) are added, found again with their stored values,
''' changed and deleted through the screens' own code against the SQL stand-in's seed.
''' </summary>
<Collection("WTrgP")>
Public Class SifrarniciTests
    ''' <summary>
    ''' xUnit shares one fixture object across the WTrgP collection, so every test in this class
    ''' works against the same SqlStandIn and its log.
    ''' </summary>
    Private ReadOnly Sql As SqlStandIn
    ''' <summary>
    ''' xUnit builds a new instance of this class for each test, so this list starts empty every
    ''' time and Assert.Empty(Poraki) covers only the current test's windows.
    ''' </summary>
    Private ReadOnly Poraki As New List(Of String)

    ''' <summary>
    ''' xUnit passes in the collection's fixture because of the Collection attribute on the class.
    ''' </summary>
    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Types Tekst into a field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        ' The field is focused first so that leaving it later is a real focus change; without
        ' that, no Validating or Validated event would run for it.
        Pole.Focus()
        Pole.Text = Tekst
        ' The arguments are forward, tabStopOnly, nested and wrap. Moving to the next tab stop
        ' this way is what makes the screen accept the text, for example by loading a stored
        ' record when a code field is left.
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    ''' <summary>Opens a code-list combo box (it fills on entry), picks the code and moves on.</summary>
    Private Shared Sub Odberi(ByVal Ekran As Form, ByVal Ime As String, ByVal Sifra As String)
        Dim Lista As ComboBox = CType(SqlStandIn.Kontrola(Ekran, Ime), ComboBox)
        ' The box is filled only when it is entered, so Focus must come before Items is searched.
        Lista.Focus()
        ' Every item is cast to OpstSifrovnik and its code is compared after Trim, so codes stored
        ' with padding still match. First throws when no item has the code, which makes the test
        ' fail at the pick.
        Lista.SelectedItem = Lista.Items.Cast(Of WTrgP.OpstSifrovnik)().First(Function(s) s.Sifra.Trim() = Sifra)
        Ekran.SelectNextControl(Lista, True, True, True, True)
    End Sub

    Private Shared Sub Pritisni(ByVal Ekran As Form, ByVal Kopce As String)
        ' The control is cast to Button and clicked with PerformClick, which raises Click as a
        ' user's click would.
        CType(SqlStandIn.Kontrola(Ekran, Kopce), Button).PerformClick()
    End Sub

    ''' <summary>
    ''' Runs Rabota on the screen of the menu code; the program's questions (MsgKraj: delete?) are
    ''' answered yes, every other window is written down in Poraki.
    ''' </summary>
    Private Sub VoMaska(ByVal Kod As String, ByVal Rabota As Action(Of Form))
        ' The screen is opened, worked on and closed all inside VoEkran, so a window raised during
        ' closing is handled by the same rules. The last lambda answers each MsgKraj by clicking
        ' its KopceDA button.
        Sql.VoEkran(Of WTrgP.MsgKraj)(Poraki, Sub()
                                                  ' Only Kod differs between the calls to MeniAkt in
                                                  ' this file; the other arguments are always the same
                                                  ' empty strings and Nothing.
                                                  Dim Maska As Form = WTrgP.MeniAktSite.MeniAkt(Kod, "", "", "", Nothing, Nothing)
                                                  Rabota(Maska)
                                                  Maska.Close()
                                              End Sub, Sub(m) Pritisni(m, "KopceDA"))
    End Sub

    <Fact>
    Public Sub PostoeckiArtiklSeOtvoraSoZacuvanotoIme()
        Dim Ime As String = Nothing
        VoMaska("a-katart", Sub(m)
                                ' 001001 is a seed article. Leaving the code field loads it, and
                                ' the name field then holds the stored name.
                                Vnesi(m, "txtSifra", "001001")
                                Ime = SqlStandIn.Kontrola(m, "txtIme").Text
                            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("Brasno T-400 1kg", Ime)
        ' Assert.Contains compares exact text, so the quoting and spacing of the logged call must
        ' match this string character for character.
        Assert.Contains("EXEC sp_PodigniMatic @Sifra='001001', @Tabela='Katart'", Sql.Log())
    End Sub

    <Fact>
    Public Sub NovArtiklSeZacuvuvaMenuvaIBrise()
        Dim Iminja As New List(Of String)
        VoMaska("a-katart", Sub(m)
                                ' The same session goes through insert, reload, update, reload,
                                ' delete and reload on one code. Each reading is taken after the
                                ' code has been typed again, so it comes from stored data and not
                                ' from what was left in the fields.
                                Vnesi(m, "txtSifra", "009901")
                                Vnesi(m, "txtIme", "Test artikl")
                                ' Tariff 001 shows in the combo as "(001)  DDV 18% (A)", the text
                                ' read back below.
                                Odberi(m, "lstSifTar", "001")
                                Vnesi(m, "txtEdM", "kom")
                                Vnesi(m, "txtMatUsl", "M")
                                Odberi(m, "lstSifPodg", "000002")
                                ' The first save of this code is logged as SP_ZacuvajArtikl.
                                Pritisni(m, "cmdPotv")
                                Vnesi(m, "txtSifra", "009901")
                                Iminja.Add(SqlStandIn.Kontrola(m, "txtIme").Text & "|" & CType(SqlStandIn.Kontrola(m, "lstSifTar"), ComboBox).Text)
                                Vnesi(m, "txtIme", "Test artikl 2")
                                ' Saving a code that already exists is logged as SP_IzmeniArtikl
                                ' instead.
                                Pritisni(m, "cmdPotv")
                                Vnesi(m, "txtSifra", "009901")
                                Iminja.Add(SqlStandIn.Kontrola(m, "txtIme").Text)
                                ' Deleting asks a MsgKraj question, which VoMaska answers yes. An
                                ' unanswered question would block the test.
                                Pritisni(m, "cmdBrisi")
                                Vnesi(m, "txtSifra", "009901")
                                ' Once the article is deleted, typing its code leaves the name
                                ' empty, which is the third expected reading.
                                Iminja.Add(SqlStandIn.Kontrola(m, "txtIme").Text)
                            End Sub)
        Assert.Empty(Poraki)
        ' The readings are checked in order: the name with the tariff text after the first save,
        ' the new name after the update, and an empty name after the delete.
        Assert.Equal({"Test artikl|(001)  DDV 18% (A)", "Test artikl 2", ""}, Iminja.ToArray())
        Dim Log As String = Sql.Log()
        Assert.Contains("EXEC SP_ZacuvajArtikl @Sifra_Art='009901', @ImeArt='Test artikl'", Log)
        Assert.Contains("EXEC SP_IzmeniArtikl @Sifra_Art='009901', @ImeArt='Test artikl 2'", Log)
        Assert.Contains("EXEC sp_BrisiKatArt @Sifra_Art='009901'", Log)
    End Sub

    <Fact>
    Public Sub NovKomintentSeZacuvuvaMenuvaIBrise()
        Dim Vrednosti As New List(Of String)
        VoMaska("a-komint", Sub(m)
                                ' The short code "50" is stored padded to six digits: the log
                                ' shows '000050'.
                                Vnesi(m, "txtSifra", "50")
                                Vnesi(m, "txtIme", "Nov kupuvac")
                                Vnesi(m, "txtAdresa", "Ulica 2")
                                Vnesi(m, "txtMesto", "Bitola")
                                Pritisni(m, "cmdPotv")
                                Vnesi(m, "txtSifra", "50")
                                Vrednosti.Add(SqlStandIn.Kontrola(m, "txtIme").Text & "|" & SqlStandIn.Kontrola(m, "txtAdresa").Text & "|" & SqlStandIn.Kontrola(m, "txtMesto").Text)
                                Vnesi(m, "txtMesto", "Ohrid")
                                ' The second save, with only txtMesto changed to Ohrid, is the one
                                ' logged as SP_IzmeniKomint.
                                Pritisni(m, "cmdPotv")
                                Vnesi(m, "txtSifra", "50")
                                Vrednosti.Add(SqlStandIn.Kontrola(m, "txtMesto").Text)
                                Pritisni(m, "cmdBrisi")
                                Vnesi(m, "txtSifra", "50")
                                Vrednosti.Add(SqlStandIn.Kontrola(m, "txtIme").Text)
                            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"Nov kupuvac|Ulica 2|Bitola", "Ohrid", ""}, Vrednosti.ToArray())
        Assert.Contains("EXEC SP_IzmeniKomint @Sifra_Kup='000050'", Sql.Log())
        ' The client is deleted through sp_BrisiMatic with its padded code and the table name
        ' Komint.
        Assert.Contains("EXEC sp_BrisiMatic @Sifra='000050', @Tabela='Komint'", Sql.Log())
    End Sub

    <Fact>
    Public Sub NovaTarifaSeZacuvuvaMenuvaIBrise()
        Dim Vrednosti As New List(Of String)
        VoMaska("a-tarifi", Sub(m)
                                ' This code table pads to three digits, so "3" is logged as '003'.
                                Vnesi(m, "txtSifra", "3")
                                Vnesi(m, "txtIme", "DDV 10%")
                                Vnesi(m, "txtProcOsn", "10")
                                Pritisni(m, "cmdPotv")
                                Vnesi(m, "txtSifra", "3")
                                ' The percentage typed as "10" reads back as "10.0000", with four
                                ' decimals.
                                Vrednosti.Add(SqlStandIn.Kontrola(m, "txtIme").Text & "|" & SqlStandIn.Kontrola(m, "txtProcOsn").Text)
                                Vnesi(m, "txtIme", "DDV 10% (V)")
                                Pritisni(m, "cmdPotv")
                                Vnesi(m, "txtSifra", "3")
                                Vrednosti.Add(SqlStandIn.Kontrola(m, "txtIme").Text)
                                Pritisni(m, "cmdBrisi")
                                Vnesi(m, "txtSifra", "3")
                                Vrednosti.Add(SqlStandIn.Kontrola(m, "txtIme").Text)
                            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"DDV 10%|10.0000", "DDV 10% (V)", ""}, Vrednosti.ToArray())
        ' The tariff is deleted through SP_BrisiMatic with table name TARIFI, with the table name
        ' in upper case.
        Assert.Contains("EXEC SP_BrisiMatic @Sifra='003', @Tabela='TARIFI'", Sql.Log())
    End Sub

    <Fact>
    Public Sub ArtiklBezTarifaNeSeZacuvuva()
        VoMaska("a-katart", Sub(m)
                                ' No tariff is picked for this article, so the save must be
                                ' refused.
                                Vnesi(m, "txtSifra", "009002")
                                Vnesi(m, "txtIme", "Bez tarifa")
                                Pritisni(m, "cmdPotv")
                            End Sub)
        ' Exactly one window is expected: the message about the missing field.
        Assert.Single(Poraki)
        ' The program's text: "not entered" + "field" + the tariff field's name, from its resources.
        Dim Res As Object = SqlStandIn.ModPrv.GetField("resTek").GetValue(Nothing)
        ' The expected text is built from the program's own resources: "nevneseno", "pole" and
        ' "tarifa" are read with GetStrRob through a late-bound call and joined without
        ' separators. resTek is read by reflection as a static field of ModPrv. The message is
        ' compared after Trim.
        Assert.Equal(String.Concat({"nevneseno", "pole", "tarifa"}.Select(Function(k) CStr(CallByName(Res, "GetStrRob", CallType.Method, k)))), Poraki(0).Trim())
        ' Besides the message, no save call for this code may appear in the log.
        Assert.DoesNotContain("SP_ZacuvajArtikl @Sifra_Art='009002'", Sql.Log())
    End Sub

    ''' <summary>
    ''' The other code tables of the Артикли and Комитенти menus: a code typed with its fields (Name=value,
    ''' joined by |) is saved, typed again to find its stored values, its name changed and found again.
    ''' </summary>
    <Theory>
    <InlineData("a-grad", "7", "txtIme=Kumanovo|txtOddal=40.00|txtBrZiteli=25000")>
    <InlineData("a-grnar", "3", "txtIme=Izvoz|txtVlIzlNar=I|txtSifNarZatv=55")>
    <InlineData("a-karakt", "4", "txtIme=Sirina|txtSkrOzn=sirina_cm|txtMaxDec=2|txtDefVredn=1.5")>
    <InlineData("a-tipprodmesto", "2", "txtImeTipProdM=Market")>
    <InlineData("a-golprodmesto", "2", "ImeGolemina=Golemo")>
    <InlineData("a-fixtekst", "5", "txtIme=Pozdrav|txtFixTekst=Vi blagodarime")>
    <InlineData("a-tarmodel", "M93", "txtIme=Model 93")>
    <InlineData("a-verntraenje", "93", "txtIme=Dve godini")>
    <InlineData("a-viddog", "D93", "txtIme=Godisen dogovor")>
    <InlineData("a-fixtekst-n", "105", "txtIme=Grupa pozdravi|txtFixTekst=Prijaten den")>
    <InlineData("a-kdr1", "6", "txtIme=Objekt A|txtKompr=D")>
    <InlineData("a-kdr2", "6", "txtIme=Grupa B")>
    <InlineData("a-kdr3", "6", "txtIme=Oznaka C")>
    <InlineData("a-podel4", "6", "txtIme=Rok 30")>
    <InlineData("a-podel5", "6", "txtIme=Podelba 5")>
    <InlineData("a-podel6", "6", "txtIme=Podelba 6")>
    <InlineData("a-podel7", "6", "txtIme=Podelba 7")>
    Public Sub SifrarnikSeZacuvuvaINaogjaIMenuva(ByVal Kod As String, ByVal Sifra As String, ByVal Polinja As String)
        ' Each data row is split into Name and value pairs. For example,
        ' "txtIme=Izvoz|txtVlIzlNar=I|txtSifNarZatv=55" becomes {txtIme, Izvoz}, {txtVlIzlNar, I}
        ' and {txtSifNarZatv, 55}. A value containing = or | would split wrongly, and no data row
        ' has one.
        Dim Pola = Polinja.Split("|"c).Select(Function(p) p.Split("="c)).ToArray()
        Dim Procitani As String = Nothing, Izmeneto As String = Nothing
        VoMaska(Kod, Sub(m)
                         Vnesi(m, "txtSifra", Sifra)
                         ' The fields are typed in the order given in the data row.
                         For Each p In Pola
                             Vnesi(m, p(0), p(1))
                         Next
                         Pritisni(m, "cmdPotv")
                         Vnesi(m, "txtSifra", Sifra)
                         ' The values read back are joined into the same Name=value|... form.
                         ' Assert.Equal(Polinja, Procitani) therefore needs every field to show
                         ' exactly what was typed, such as "40.00" in txtOddal or "1.5" in
                         ' txtDefVredn.
                         Procitani = String.Join("|", Pola.Select(Function(p) p(0) & "=" & SqlStandIn.Kontrola(m, p(0)).Text))
                         ' The first pair's field gets the new name. That is txtIme in most rows,
                         ' but txtImeTipProdM or ImeGolemina in two of them, so the field comes
                         ' from the data and is not fixed.
                         Vnesi(m, Pola(0)(0), "Izmeneto")
                         ' The second save is an update of the same code, and it is read back
                         ' after the code is typed again.
                         Pritisni(m, "cmdPotv")
                         Vnesi(m, "txtSifra", Sifra)
                         Izmeneto = SqlStandIn.Kontrola(m, Pola(0)(0)).Text
                     End Sub)
        Assert.Empty(Poraki)
        Assert.Equal(Polinja, Procitani)
        Assert.Equal("Izmeneto", Izmeneto)
    End Sub

    <Fact>
    Public Sub SifrarnikSoPogresnaSifraIliBezImeNeSeZacuvuva()
        ' A group of fiscal texts (a-fixtekst-n) takes codes from 100 on; a town (a-grad) needs its name.
        VoMaska("a-fixtekst-n", Sub(m)
                                    ' a-fixtekst-n refuses codes below 100, so 5 must produce the
                                    ' message "Sifrata ne smee da e pomala od 100".
                                    Vnesi(m, "txtSifra", "5")
                                    Vnesi(m, "txtIme", "Mala sifra")
                                    Pritisni(m, "cmdPotv")
                                End Sub)
        VoMaska("a-grad", Sub(m)
                              ' The town gets a distance but no name (txtIme), so it must produce
                              ' the missing-field message for ImeGrad.
                              Vnesi(m, "txtSifra", "8")
                              Vnesi(m, "txtOddal", "15")
                              Pritisni(m, "cmdPotv")
                          End Sub)
        Dim Res As Object = SqlStandIn.ModPrv.GetField("resTek").GetValue(Nothing)
        ' The expected text is built as in ArtiklBezTarifaNeSeZacuvuva, with the resource key
        ' ImeGrad in place of tarifa.
        Dim ImeGrad As String = String.Concat({"nevneseno", "pole", "ImeGrad"}.Select(Function(k) CStr(CallByName(Res, "GetStrRob", CallType.Method, k))))
        ' The two messages must come in the order the screens were opened, each trimmed.
        Assert.Equal({"Sifrata ne smee da e pomala od 100", ImeGrad}, Poraki.Select(Function(p) p.Trim()).ToArray())
        ' The trailing comma ties the match to code 5 alone. A call for code 50 would read "=50,"
        ' and would not match.
        Assert.DoesNotContain("SP_ZacuvajFixTekstN @Sifra_FixTekst=5,", Sql.Log())
        Assert.DoesNotContain("SP_ZacuvajGrad @Sifra_Grad=8,", Sql.Log())
    End Sub

    <Fact>
    Public Sub NivoaNaZalihaNaArtiklSeZacuvuvaat()
        ' a-optzal_oe: the article, then a row of its levels in unit 2 (unit, name, allowed, minimum,
        ' maximum, optimal, compulsory), saved and found again.
        Dim Red As String = Nothing
        VoMaska("a-optzal_oe", Sub(m)
                                   ' The article code is typed first, so the grid belongs to
                                   ' article 001002.
                                   Vnesi(m, "txtSifArt", "001002")
                                   Dim Lista = CType(SqlStandIn.Kontrola(m, "lstOptZalOE"), WTrgP.NasLstEd)
                                   ' The row's seven values follow the grid's columns: unit 2, an
                                   ' empty name, allowed D, minimum 20, maximum 80, optimal 40 and
                                   ' compulsory 5.
                                   Lista.DodajRedica({"2", "", "D", "20", "80", "40", "5"})
                                   Pritisni(m, "cmdPotv")
                                   Vnesi(m, "txtSifArt", "001002")
                                   ' Grid rows are numbered from 1 to BrojNaRedici. After the
                                   ' reload, the row whose oe column trims to "2" is searched for,
                                   ' and First throws if none is there.
                                   Dim i As Integer = Enumerable.Range(1, Lista.BrojNaRedici).First(Function(r) Lista.Pole("oe", r).Trim() = "2")
                                   ' The name column is left out. The numbers read back with four
                                   ' decimals, so "20" becomes "20.0000".
                                   Red = String.Join(" ", {"oe", "dozv", "min", "max", "opt", "MustStock"}.Select(Function(k) Lista.Pole(k, i).Trim()))
                               End Sub)
        Assert.Empty(Poraki)
        ' The row is saved through sp_ZacuvajOptZalPoOe with the article, the unit and the allowed
        ' flag.
        Assert.Contains("EXEC sp_ZacuvajOptZalPoOe @Sifra_Art='001002', @Sifra_OE='2', @Dozvoleno='D'", Sql.Log())
        Assert.Equal("2 D 20.0000 80.0000 40.0000 5.0000", Red)
    End Sub

    <Fact>
    Public Sub DoznakaVoStranstvoSeZacuvuvaIOtvoraBezGreska()
        ' a-1450: a new payment order abroad is saved, the screen starts afresh (no "GrOdPoc") and
        ' the order is found again by its number.
        Dim Opis As String = Nothing
        VoMaska("a-1450", Sub(m)
                              ' The payment order is keyed by its number, which is typed again
                              ' after the save to reload it.
                              Vnesi(m, "txtBrDozn", "777")
                              Vnesi(m, "txtNalOpis", "Uplata za usluga")
                              Pritisni(m, "cmdPotv")
                              Vnesi(m, "txtBrDozn", "777")
                              Opis = SqlStandIn.Kontrola(m, "txtNalOpis").Text
                          End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("Uplata za usluga", Opis)
        ' The number is logged without quotes and followed by a comma, so the match cannot hit a
        ' longer number such as 7770.
        Assert.Contains("EXEC SP_ZacuvajDoznaka @Broj_Doznaka=777,", Sql.Log())
    End Sub

    <Fact>
    Public Sub NeprocitlivDoznakiXmlSeNePrepisuvaSoPraznaTabela()
        ' a-1450, the coordinates tab: a Doznaki.xml that cannot be read is reported, and saving
        ' the empty grid leaves the file as it was.
        Dim Papka As String = IO.Path.Combine(IO.Path.GetTempPath(), "doznaki-" & Guid.NewGuid().ToString("N"))
        ' A fresh folder named with a Guid in "N" format keeps this file apart from other runs.
        Dim Fajl As String = IO.Path.Combine(Papka, "Doznaki.xml")
        IO.Directory.CreateDirectory(Papka)
        ' The file holds XML whose elements are never closed, so reading it as a data set fails.
        IO.File.WriteAllText(Fajl, "<NewDataSet><Doznaka>")
        ' The screen's path setting is pointed at the temp folder, with a trailing "/", for the
        ' length of the test.
        SqlStandIn.Postavi("PatekaVirmani", Papka & "/")
        Try
            VoMaska("a-1450", Sub(m)
                                  Dim Tabovi As TabControl = CType(SqlStandIn.Kontrola(m, "MojTabCel"), TabControl)
                                  ' The coordinates tab is selected before its button is used.
                                  Tabovi.SelectedTab = CType(SqlStandIn.Kontrola(m, "MojTabKoord"), TabPage)
                                  ' DoEvents lets the tab change and any handlers queued by it run
                                  ' before the click.
                                  Application.DoEvents()
                                  ' cmdXML saves the grid, which is empty here because the file
                                  ' could not be read.
                                  Pritisni(m, "cmdXML")
                              End Sub)
            ' The file must still hold the same broken text, which shows the empty grid did not
            ' overwrite it.
            Assert.Equal("<NewDataSet><Doznaka>", IO.File.ReadAllText(Fajl))
            ' Here Poraki is expected to be non-empty: the read failure is reported in a window,
            ' which VoMaska records.
            Assert.NotEmpty(Poraki)
        Finally
            ' The path is set back to the application's folder and the temp folder is deleted even
            ' when an assertion failed.
            SqlStandIn.Postavi("PatekaVirmani", AppDomain.CurrentDomain.BaseDirectory)
            IO.Directory.Delete(Papka, True)
        End Try
    End Sub

    <Fact>
    Public Sub AnalitikaNaDoznakiOdZacuvaniteZaNalogodavac()
        ' a-anal_1450 previewed: the stored orders of ordering client 000001, all entry and due dates.
        Dim Redici As String() = Nothing
        ' The report screen is opened through SqlStandIn.Meni, and the handler gets the PodgOpst
        ' window.
        Sql.VoEkran(Of WTrgP.PodgOpst)(Poraki, SqlStandIn.Meni("a-anal_1450"),
            Sub(p)
                ' The fields are set directly, without Vnesi, so no field's validation runs before
                ' the report is shown.
                SqlStandIn.Kontrola(p, "txtNal").Text = "000001"
                CType(SqlStandIn.Kontrola(p, "chSite"), CheckBox).Checked = True
                CType(SqlStandIn.Kontrola(p, "chSiteVal"), CheckBox).Checked = True
                ' The preview option is chosen so the report opens in a viewer instead of being
                ' printed.
                CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                Pritisni(p, "cmdPrikazi")
                ' Single requires exactly one IzvPreglOpst to be open, the one cmdPrikazi just
                ' showed.
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                ' The report viewer is expected as the only one among the window's direct
                ' controls.
                Dim Pregled As CrystalDecisions.Windows.Forms.CrystalReportViewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
                ' The first page is shown so the viewer's grid is filled before it is read.
                Pregled.ShowNthPage(1)
                ' Each row becomes "number beneficiary amount". Convert.ToString turns DBNull into
                ' an empty string.
                Redici = Pregled.Controls.OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().
                    Select(Function(r) String.Join(" ", {"Broj_Doznaka", "Vo_Korist", "Iznos"}.Select(Function(k) Convert.ToString(r.Cells(k).Value)))).ToArray()
                ' The report window is closed inside the handler, before the test's assertions
                ' run.
                Izv.Close()
            End Sub)
        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_Anal_1450_1451 ", Sql.Log())
        ' Exactly one stored order matches client 000001: 901, to Partner GmbH, for 1250.
        Assert.Equal({"901 Partner GmbH 1250"}, Redici)
    End Sub

    ''' <summary>The rows of the list (Pregled) the screen opened in its grid, as Koloni joined by | (rows with the first one empty left out); the list closes.</summary>
    Private Shared Function RedoviNaPregled(ByVal ParamArray Koloni As String()) As String()
        ' Single fails if no list window is open, or if more than one is.
        Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
        Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
        ' The rows come from the grid's bound list through its CurrencyManager and not from the
        ' painted cells, so rows scrolled out of view are read too. A DBNull value in the first
        ' column converts to "", so such rows are dropped.
        Dim Redovi As String() = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of System.Data.DataRowView)().
            Where(Function(r) Convert.ToString(r(Koloni(0))) <> "").Select(Function(r) String.Join("|", Koloni.Select(Function(k) Convert.ToString(r(k))))).ToArray()
        ' The list is closed before returning, so the next call to this function finds only the
        ' list opened after it.
        Izv.Close()
        Return Redovi
    End Function

    <Fact>
    Public Sub StilVelicinaISkalaNaVeliciniSeZacuvuvaat()
        ' The clothing code tables: style 93001 (a-stilovi), sizes 931 and 932 (a-velicini-t) and
        ' scale 93S of those two sizes in that order (a-def-serii-t) are saved with F8 and typed
        ' again; the style's name is changed and the scale deleted.
        Dim Stil As String = Nothing, Velicina As String = Nothing, Skala As String = Nothing, PoBrisenje As String = Nothing
        Dim ListaStilovi As String() = Nothing, ListaSkali As String() = Nothing
        VoMaska("a-stilovi", Sub(m)
                                 ' The style is saved under 93001 and then reloaded with the same
                                 ' code to be renamed. The second save is an update.
                                 Vnesi(m, "txtSifra", "93001")
                                 Vnesi(m, "txtIme", "Klasicen")
                                 Pritisni(m, "cmdPotv")
                                 Vnesi(m, "txtSifra", "93001")
                                 Vnesi(m, "txtIme", "Klasicen kroj")
                                 Pritisni(m, "cmdPotv")
                                 Vnesi(m, "txtSifra", "93001")
                                 Stil = SqlStandIn.Kontrola(m, "txtIme").Text
                                 ' Pregled lists the stored styles. RedoviNaPregled reads them and
                                 ' closes the list.
                                 Pritisni(m, "cmdPreg")
                                 ListaStilovi = RedoviNaPregled("Sifra_Stil", "ImeStil")
                             End Sub)
        VoMaska("a-velicini-t", Sub(m)
                                    ' Two sizes are saved one after the other in the same session,
                                    ' each with its own save.
                                    For Each v In {({"931", "Mala", "S", "EU"}), ({"932", "Sredna", "M", "EU"})}
                                        Vnesi(m, "txtSifra", v(0))
                                        Vnesi(m, "txtIme", v(1))
                                        Vnesi(m, "txtSkrIme", v(2))
                                        Vnesi(m, "txtOpcStandard", v(3))
                                        Pritisni(m, "cmdPotv")
                                    Next
                                    Vnesi(m, "txtSifra", "932")
                                    ' Only size 932 is read back. Its name, short name and
                                    ' standard are joined with |.
                                    Velicina = String.Join("|", {"txtIme", "txtSkrIme", "txtOpcStandard"}.Select(Function(k) SqlStandIn.Kontrola(m, k).Text))
                                End Sub)
        VoMaska("a-def-serii-t", Sub(m)
                                     ' The scale's code and name are typed first, then its items
                                     ' in the lstStavki grid.
                                     Vnesi(m, "txtSifra_VelSkala", "93S")
                                     Vnesi(m, "txtIme_VelSkala", "Zenska")
                                     Dim Lista = CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd)
                                     ' For rows 1 and 2, the grid moves to the sifra column and
                                     ' the size code goes straight into its editor field
                                     ' txtSifra_Velic: 930 + 1 gives 931, and 930 + 2 gives 932.
                                     For Each r In {1, 2}
                                         Lista.OdiNaRedicaKolona(r, "sifra")
                                         SqlStandIn.Kontrola(m, "txtSifra_Velic").Text = CStr(930 + r)
                                     Next
                                     ' The grid goes back to row 1 before the save, after the
                                     ' second row has been typed.
                                     Lista.OdiNaRedicaKolona(1, "sifra")
                                     Pritisni(m, "cmdPotv")
                                     Vnesi(m, "txtSifra_VelSkala", "93S")
                                     ' The rows run from 1 to Items.Count. Each is shown as "code
                                     ' name" and trimmed, and empty rows are left out, giving
                                     ' "Zenska:931 Mala,932 Sredna". The names are filled in from
                                     ' the sizes saved above.
                                     Skala = SqlStandIn.Kontrola(m, "txtIme_VelSkala").Text & ":" & String.Join(",", Enumerable.Range(1, Lista.Items.Count).
                                         Select(Function(r) (Lista.Pole("sifra", r).Trim() & " " & Lista.Pole("ime", r).Trim()).Trim()).Where(Function(t) t <> ""))
                                     Pritisni(m, "cmdPreg")
                                     ' The scale list has one line per item: scale, position, size
                                     ' code and size name.
                                     ListaSkali = RedoviNaPregled("Sifra_VelSkala", "RbrVoSkala", "Sifra_Velic", "ImeVelic")
                                     ' Deleting the scale asks MsgKraj, which VoMaska answers yes.
                                     ' After the delete, typing 93S leaves the name empty.
                                     Pritisni(m, "cmdBrisi")
                                     Vnesi(m, "txtSifra_VelSkala", "93S")
                                     PoBrisenje = SqlStandIn.Kontrola(m, "txtIme_VelSkala").Text
                                 End Sub)
        Assert.Empty(Poraki)
        Assert.Equal("Klasicen kroj", Stil)
        Assert.Equal("Sredna|M|EU", Velicina)
        Assert.Equal("Zenska:931 Mala,932 Sredna", Skala)
        Assert.Equal("", PoBrisenje)
        Assert.Equal({"93001|Klasicen kroj"}, ListaStilovi)
        ' The list shows every scale; unit 92's 92S (seed/99g-bazaak.sql) stands beside this one.
        Assert.Equal({"93S|1|931|Mala", "93S|2|932|Sredna"}, ListaSkali.Where(Function(r) r.StartsWith("93S")).ToArray())
        ' The second item is logged with RbrVoSkala=2, which shows that the order of the grid's
        ' rows is kept.
        Assert.Contains("EXEC sp_ZacuvajVelicSkalaStav @Sifra_VelSkala='93S', @RbrVoSkala=2, @Sifra_Velic=932", Sql.Log())
        Assert.Contains("EXEC sp_BrisiVelicSkala @Sifra_VelSkala='93S'", Sql.Log())
    End Sub

    <Fact>
    Public Sub DodatniteListiNaArtiklotSeZacuvuvaatSoNego()
        Dim Procitano As New List(Of String)
        ' With Konfig katprior_vidobj D and oemdali D (a-konfigizm), a-katart shows the kinds of
        ' points of sale (on its other tab) and the makers' numbers: cheese 920002 gets kind 921
        ' checked and the numbers OEM-92-A and OEM-92-B and is saved; opened again, it shows them.
        Dim Konfig = Sub(Pole As String, Vrednost As String)
                         Sql.VoEkran(Of WTrgP.ObrKonfigIzm)(Poraki, SqlStandIn.Meni("a-konfigizm"),
                             Sub(k)
                                 Vnesi(k, "txtPole", Pole) : Vnesi(k, "txtGolemina", "1") : Vnesi(k, "txtVrednost", Vrednost) : Vnesi(k, "txtAkcija", "D")
                                 Pritisni(k, "cmdObrabotka")
                             End Sub)
                     End Sub
        ' Both flags are set before a-katart is opened.
        Konfig("katprior_vidobj", "D") : Konfig("oemdali", "D")
        Try
            VoMaska("a-katart", Sub(m)
                                    ' 920002 is a seed article. Its extra lists are filled after
                                    ' it has loaded.
                                    Vnesi(m, "txtSifra", "920002")
                                    Dim Oem = CType(SqlStandIn.Kontrola(m, "lstOEM"), WTrgP.NasLstEd)
                                    For Each r As Integer In {1, 2}
                                        Oem.OdiNaRedicaKolona(r, "oem")
                                        ' Chr(64 + r) gives "A" for row 1 and "B" for row 2, so
                                        ' the numbers become OEM-92-A and OEM-92-B.
                                        SqlStandIn.Kontrola(m, "txtOEM").Text = "OEM-92-" & Chr(64 + r)
                                    Next
                                    ' The grid goes back to row 1 before the save, as in the
                                    ' size-scale grid of StilVelicinaISkalaNaVeliciniSeZacuvuvaat.
                                    Oem.OdiNaRedicaKolona(1, "oem")
                                    Dim Lista = CType(SqlStandIn.Kontrola(m, "lstKatPriorVidObj"), WTrgP.OpstChkListBox)
                                    ' The list is on the screen's other tab: that tab is chosen first.
                                    CType(Lista.Parent.Parent, TabControl).SelectedTab = CType(Lista.Parent, TabPage)
                                    ' DoEvents lets the tab switch finish before the list is
                                    ' focused.
                                    Application.DoEvents()
                                    Lista.Focus()
                                    For i As Integer = 0 To Lista.Items.Count - 1
                                        ' Each item's code is read through the late-bound getKod
                                        ' property and trimmed. Only the item whose code is 921 is
                                        ' checked.
                                        If Convert.ToString(CallByName(Lista.Items(i), "getKod", CallType.Get)).Trim() = "921" Then Lista.SetItemChecked(i, True)
                                    Next
                                    ' Focus leaves the list, as Vnesi does for text fields, before
                                    ' the save.
                                    m.SelectNextControl(Lista, True, True, True, True)
                                    Pritisni(m, "cmdPotv")
                                    Vnesi(m, "txtSifra", "920002")
                                    ' DajListaCekirani is filtered of Nothing entries before the
                                    ' codes are joined.
                                    Procitano.Add(String.Join(",", Lista.DajListaCekirani().Where(Function(c) c IsNot Nothing)))
                                    Procitano.Add(String.Join(",", Enumerable.Range(1, Oem.BrojNaRedici).Select(Function(r) Oem.Pole("oem", r).Trim()).Where(Function(t) t <> "")))
                                End Sub)
        Finally
            ' The flags go back to N whatever happened, so later tests see the screen without
            ' these lists.
            Konfig("katprior_vidobj", "N") : Konfig("oemdali", "N")
        End Try
        Assert.Empty(Poraki)
        Assert.Equal({"921", "OEM-92-A,OEM-92-B"}, Procitano.ToArray())
        ' Saving the points-of-sale kind goes through sp_ZacuvajKatPrior_VidObj with the article
        ' and the kind 921.
        Assert.Contains("EXEC sp_ZacuvajKatPrior_VidObj @Sifra_Art='920002', @Sifra_VPJ='921'", Sql.Log())
        ' The second number, OEM-92-B, must be logged too, which shows that both grid rows were
        ' saved.
        Assert.Contains("EXEC sp_ZacuvajKatartOEM @Sifra_Art='920002', @OEMBroj='OEM-92-B'", Sql.Log())
    End Sub

    <Fact>
    Public Sub SlikataNaKomintentotSeCuvaIBrise()
        Dim Sliki As New List(Of String)
        ' With Konfig slikakompodigni D (a-konfigizm), a-komint shows client 920001's picture (2 x 1
        ' pixels); saved, the client keeps it; "Brisi slika" from the picture's menu and saved, it
        ' has none when opened again.
        Dim Konfig = Sub(Vrednost As String)
                         ' The same a-konfigizm sequence as in
                         ' DodatniteListiNaArtiklotSeZacuvuvaatSoNego, here for the one flag
                         ' slikakompodigni.
                         Sql.VoEkran(Of WTrgP.ObrKonfigIzm)(Poraki, SqlStandIn.Meni("a-konfigizm"),
                             Sub(k)
                                 Vnesi(k, "txtPole", "slikakompodigni") : Vnesi(k, "txtGolemina", "1") : Vnesi(k, "txtVrednost", Vrednost) : Vnesi(k, "txtAkcija", "D")
                                 Pritisni(k, "cmdObrabotka")
                             End Sub)
                     End Sub
        Konfig("D")
        Try
            VoMaska("a-komint", Sub(m)
                                    Dim Slika = CType(SqlStandIn.Kontrola(m, "pboxSlika"), PictureBox)
                                    ' Vidi records the picture's size as "WxH", or "-" when there
                                    ' is no image. For client 920001 that is "2x1".
                                    Dim Vidi = Sub() Sliki.Add(If(Slika.Image Is Nothing, "-", Slika.Image.Width & "x" & Slika.Image.Height))
                                    Vnesi(m, "txtSifra", "920001")
                                    Vidi()
                                    Pritisni(m, "cmdPotv")
                                    Vnesi(m, "txtSifra", "920001")
                                    Vidi()
                                    ' The menu item is found by its text "Brisi slika". Single
                                    ' fails unless exactly one item has that text.
                                    Slika.ContextMenu.MenuItems.Cast(Of MenuItem)().Single(Function(i) i.Text = "Brisi slika").PerformClick()
                                    ' Saving after the picture has been removed is what deletes it
                                    ' from storage (sp_BrisiKomSliki).
                                    Pritisni(m, "cmdPotv")
                                    Vnesi(m, "txtSifra", "920001")
                                    Vidi()
                                End Sub)
        Finally
            Konfig("N")
        End Try
        Assert.Empty(Poraki)
        ' The readings are the picture on load, the picture after the first save, and no picture
        ' after the delete and second save.
        Assert.Equal({"2x1", "2x1", "-"}, Sliki.ToArray())
        Assert.Contains("EXEC sp_ZacuvajKomSliki @Sifra_Kup='920001'", Sql.Log())
        Assert.Contains("EXEC sp_BrisiKomSliki @Sifra_Kup='920001'", Sql.Log())
    End Sub

    <Fact>
    Public Sub DvojnaAlternativnaSifraSePrasuva()
        Dim Prasanja As New List(Of String)
        ' With Konfig ProvDuplaAltSifra D (a-konfigizm), a-katart asks before keeping an alternative
        ' code another article has: cheese 920002 gets ALT-92, which yogurt 920003 has; the question
        ' names 920003 (answered yes, the code is kept and saved).
        Dim Konfig = Sub(Vrednost As String)
                         Sql.VoEkran(Of WTrgP.ObrKonfigIzm)(Poraki, SqlStandIn.Meni("a-konfigizm"),
                             Sub(k)
                                 Vnesi(k, "txtPole", "ProvDuplaAltSifra") : Vnesi(k, "txtGolemina", "1") : Vnesi(k, "txtVrednost", Vrednost) : Vnesi(k, "txtAkcija", "D")
                                 Pritisni(k, "cmdObrabotka")
                             End Sub)
                     End Sub
        Konfig("D")
        Try
            ' The test runs its own VoEkran instead of VoMaska, because the handler records the
            ' question's labels before answering yes.
            Sql.VoEkran(Of WTrgP.MsgKraj)(Poraki,
                Sub()
                    Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-katart", "", "", "", Nothing, Nothing)
                    Vnesi(m, "txtSifra", "920002")
                    Dim Alt As Control = SqlStandIn.Kontrola(m, "txtAltSifra")
                    ' The field is on another tab of the screen: that tab is chosen first.
                    Dim Strana As Control = Alt.Parent
                    ' The loop walks up the parents until it reaches a TabPage. When none is
                    ' found, no tab is selected.
                    While Strana IsNot Nothing AndAlso Not TypeOf Strana Is TabPage : Strana = Strana.Parent : End While
                    If Strana IsNot Nothing Then CType(Strana.Parent, TabControl).SelectedTab = CType(Strana, TabPage)
                    ' DoEvents lets the tab switch finish before the field is typed into.
                    Application.DoEvents()
                    Vnesi(m, "txtAltSifra", "ALT-92")
                    ' A second DoEvents lets anything queued by leaving txtAltSifra run before the
                    ' save.
                    Application.DoEvents()
                    Pritisni(m, "cmdPotv")
                    m.Close()
                End Sub,
                Sub(d)
                    ' The labels are collected from the dialog's direct controls and from their
                    ' own children, two levels deep, and joined by spaces.
                    Prasanja.Add(String.Join(" ", d.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(c.Controls.Cast(Of Control)())).OfType(Of Label)().Select(Function(l) l.Text)))
                    ' Answering yes keeps the duplicate code, so the save goes ahead.
                    Pritisni(d, "KopceDA")
                End Sub)
        Finally
            Konfig("N")
        End Try
        ' At least one question must name 920003, the yogurt that already has ALT-92.
        Assert.Contains(Prasanja, Function(p) p.Contains("920003"))
        Assert.Contains("EXEC sp_ProveriKatartAlt_Sifra @Sifra_Art='920002', @Alt_Sifra='ALT-92'", Sql.Log())
        ' The article's save must carry the alternative code, as "@AltSifra='ALT-92'" somewhere in
        ' the log.
        Assert.Contains("@AltSifra='ALT-92'", Sql.Log())
    End Sub

    <Fact>
    Public Sub KarakteristikiteNaSedmataPodelbaSePokazuvaatZaArtiklot()
        Dim Redovi As String() = Nothing
        ' a-katart: yogurt 920003 of seventh mark 927 shows that mark's characteristics, colour with
        ' its value white and weight without one.
        VoMaska("a-katart", Sub(m)
                                Vnesi(m, "txtSifra", "920003")
                                ' The characteristics grid fills when the article loads, from its
                                ' seventh mark (927).
                                Dim Lista = CType(SqlStandIn.Kontrola(m, "lstKarakt"), WTrgP.NasLstEd)
                                ' Items are indexed from 0, and subitems 1 to 3 are read, so
                                ' column 0 is skipped. A row whose three cells are empty joins to
                                ' "||", which Trim("|"c) turns into "", so the row is dropped.
                                ' "922|Tezina 92|" is kept because it has a name.
                                Redovi = Enumerable.Range(0, Lista.Items.Count).Select(Function(r) String.Join("|", Enumerable.Range(1, 3).Select(Function(k) Lista.Items(r).SubItems(k).Text.Trim()))).
                                    Where(Function(t) t.Trim("|"c) <> "").ToArray()
                            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"921|Boja 92|bela", "922|Tezina 92|"}, Redovi)
        ' The characteristics are read through sp_DajKaraktZaDrugo7 with mark 927 and the article.
        Assert.Contains("EXEC sp_DajKaraktZaDrugo7 @Sifra_7=927, @Sifra_Art='920003'", Sql.Log())
    End Sub

    <Fact>
    Public Sub DoznakiteNaNalogodavacotSeNudatVoListata()
        ' a-1450: ordering client 009401 typed, "pick" lists the client's stored payment orders
        ' (seed/99i-bazaak2.sql: 940 to Dobavuvac 94 GmbH, 400 EUR); the list is closed unchosen and
        ' the screen's question on closing it answered yes.
        Dim Redici As String() = Nothing
        ' With Of Form, the handler gets every window, so it decides which ones to read, answer,
        ' skip or record.
        Sql.VoEkran(Of Form)(Poraki,
            Sub()
                Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-1450", "", "", "", Nothing, Nothing)
                ' The ordering client is typed first, so the pick list shows only that client's
                ' orders.
                Vnesi(m, "txtKom", "009401")
                Pritisni(m, "cmdPick")
                ' Closing the screen asks a MsgKraj question, which the handler answers yes.
                m.Close()
            End Sub,
            Sub(f)
                If TypeOf f Is WTrgP.IzvPreglPick Then
                    Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(f, "dgIzv"), DataGrid)
                    ' Rows whose Broj_Doznaka is DBNull are left out. Each remaining row becomes
                    ' "number beneficiary currency amount".
                    Redici = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of System.Data.DataRowView)().
                        Where(Function(r) Not IsDBNull(r("Broj_Doznaka"))).Select(Function(r) String.Join(" ", {"Broj_Doznaka", "ImeKorisnik", "KojaVal", "Iznos"}.Select(Function(k) Convert.ToString(r(k))))).ToArray()
                ElseIf TypeOf f Is WTrgP.MsgKraj Then
                    Pritisni(f, "KopceDA")
                ElseIf Not f.IsMdiChild Then
                    ' The screen itself is an MDI child and is not recorded. Any other window
                    ' counts as an unexpected message.
                    Poraki.Add(SqlStandIn.TekstNaPoraka(f))
                End If
            End Sub)
        Assert.Empty(Poraki)
        ' Client 009401 has one stored order: 940, to Dobavuvac 94 GmbH, 400 EUR.
        Assert.Equal({"940 Dobavuvac 94 GmbH EUR 400"}, Redici)
        Assert.Contains("EXEC sp_picklist_doznaki @Sifra_Firma='009401'", Sql.Log())
    End Sub

    <Fact>
    Public Sub VelicinataBojataILokacijataNaNovArtiklSeCuvaat()
        Dim Procitano As New List(Of String)
        ' With Konfig daliboivel D, sifavtodel D and odmavoarkakat D (a-konfigizm), a-katart keeps a
        ' new service 000001 of subgroup 000001 with size scale 92S, forced sizes and free colours;
        ' its first location is written down and it goes to the registers' catalogue at once. Opened
        ' again it shows them; deleted, its settings go with it.
        Dim Konfig = Sub(Pole As String, Vrednost As String)
                         ' The same a-konfigizm sequence as in the other flag tests, here for
                         ' daliboivel, sifavtodel and odmavoarkakat.
                         Sql.VoEkran(Of WTrgP.ObrKonfigIzm)(Poraki, SqlStandIn.Meni("a-konfigizm"),
                             Sub(k)
                                 Vnesi(k, "txtPole", Pole) : Vnesi(k, "txtGolemina", "1") : Vnesi(k, "txtVrednost", Vrednost) : Vnesi(k, "txtAkcija", "D")
                                 Pritisni(k, "cmdObrabotka")
                             End Sub)
                     End Sub
        Konfig("daliboivel", "D") : Konfig("sifavtodel", "D") : Konfig("odmavoarkakat", "D")
        Try
            VoMaska("a-katart", Sub(m)
                                    ' A field on another tab of the screen: that tab is chosen first.
                                    Dim NaStrana = Sub(Ime As String, Tekst As String)
                                                       ' NaStrana selects the tab that holds the named
                                                       ' field, then types into it with Vnesi.
                                                       Dim Strana As Control = SqlStandIn.Kontrola(m, Ime).Parent
                                                       While Strana IsNot Nothing AndAlso Not TypeOf Strana Is TabPage : Strana = Strana.Parent : End While
                                                       If Strana IsNot Nothing Then CType(Strana.Parent, TabControl).SelectedTab = CType(Strana, TabPage)
                                                       Application.DoEvents()
                                                       Vnesi(m, Ime, Tekst)
                                                   End Sub
                                    ' Article code 000001 is saved as a service (U) in subgroup
                                    ' 000001.
                                    Vnesi(m, "txtSifra", "000001")
                                    Vnesi(m, "txtIme", "Usluga 92")
                                    Odberi(m, "lstSifTar", "001")
                                    Vnesi(m, "txtEdM", "kom")
                                    Vnesi(m, "txtMatUsl", "U")
                                    Odberi(m, "lstSifPodg", "000001")
                                    ' The size scale 92S comes from the seed. Typing it fills
                                    ' lblIme_VelSkala with "Skala 92".
                                    NaStrana("txtSifra_VelSkala", "92S")
                                    NaStrana("txtForsVelic", "D")
                                    NaStrana("txtForsBoja", "N")
                                    Pritisni(m, "cmdPotv")
                                    Vnesi(m, "txtSifra", "000001")
                                    ' Five values are read after the reload: the name, the scale
                                    ' code, the scale's name, the forced-size flag and the
                                    ' forced-colour flag.
                                    Procitano.Add(String.Join("|", {"txtIme", "txtSifra_VelSkala", "lblIme_VelSkala", "txtForsVelic", "txtForsBoja"}.Select(Function(k) SqlStandIn.Kontrola(m, k).Text.Trim())))
                                    ' Deleting the article also removes its size and colour
                                    ' settings (sp_BrisiKatVelicBoja), so both fields read empty
                                    ' afterwards.
                                    Pritisni(m, "cmdBrisi")
                                    Vnesi(m, "txtSifra", "000001")
                                    ' Both fields are empty, so the reading is the single "|".
                                    Procitano.Add(SqlStandIn.Kontrola(m, "txtIme").Text & "|" & SqlStandIn.Kontrola(m, "txtSifra_VelSkala").Text)
                                End Sub)
        Finally
            Konfig("daliboivel", "N") : Konfig("sifavtodel", "N") : Konfig("odmavoarkakat", "N")
        End Try
        Assert.Empty(Poraki)
        Assert.Equal({"Usluga 92|92S|Skala 92|D|N", "|"}, Procitano.ToArray())
        Dim Log As String = Sql.Log()
        Assert.Contains("EXEC sp_ZacuvajKatVelicBoja @Sifra_Art='000001', @Sifra_VelSkala='92S', @ForsVelic='D', @ForsBoi='N'", Log)
        ' The regex requires the rest of this logged line, after the code, to contain no "-"
        ' character before the line break.
        Assert.Matches("EXEC sp_ZacuvajKatLokProm_Inic @Sifra_Art='000001'[^\n-]*\n", Log)
        ' The call must end right after the code, with an optional \r before \n, so it takes no
        ' other arguments.
        Assert.Matches("EXEC rk_Polni_ArkaKat @Sifra_Art='000001'\r?\n", Log)
        Assert.Contains("EXEC sp_BrisiKatVelicBoja @Sifra_Art='000001'", Log)
    End Sub

    <Fact>
    Public Sub ArtiklotSePrefrlaNaNovReferentenBroj()
        Dim Iminja As New List(Of String)
        Dim Predlog As String = Nothing
        ' With Konfig altsifime_prvekr 2 and itidali D (a-konfigizm), a-katart's button "prom-ref-broj"
        ' moves a saved article to a new code: 920009 (saved first) is offered -920009 and takes 920010
        ' typed instead (confirmed); 920010 then opens with its name, 920009 is gone.
        Dim Konfig = Sub(Pole As String, Vrednost As String)
                         Sql.VoEkran(Of WTrgP.ObrKonfigIzm)(Poraki, SqlStandIn.Meni("a-konfigizm"),
                             Sub(k)
                                 Vnesi(k, "txtPole", Pole) : Vnesi(k, "txtGolemina", "1") : Vnesi(k, "txtVrednost", Vrednost) : Vnesi(k, "txtAkcija", "D")
                                 Pritisni(k, "cmdObrabotka")
                             End Sub)
                     End Sub
        ' altsifime_prvekr takes the value 2 here, while the other flags take D.
        Konfig("altsifime_prvekr", "2") : Konfig("itidali", "D")
        Try
            ' The program's dialogs: the new code's question (Izbor) and the confirmation (MsgKraj)
            ' are answered yes, every other window is written down.
            Sql.VoEkran(Of Form)(Poraki,
                Sub()
                    Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-katart", "", "", "", Nothing, Nothing)
                    Vnesi(m, "txtSifra", "920009")
                    Vnesi(m, "txtIme", "Kaskaval 92")
                    Odberi(m, "lstSifTar", "001")
                    Vnesi(m, "txtEdM", "kg")
                    Vnesi(m, "txtMatUsl", "M")
                    Odberi(m, "lstSifPodg", "000001")
                    ' 920009 is saved first, so the code change works on a stored article.
                    Pritisni(m, "cmdPotv")
                    Vnesi(m, "txtSifra", "920009")
                    ' cmdPromRefBroj opens an Izbor dialog offering a new code. The handler below
                    ' fills that dialog in.
                    Pritisni(m, "cmdPromRefBroj")
                    ' After the move, 920010 loads with the article's name.
                    Vnesi(m, "txtSifra", "920010")
                    Iminja.Add(SqlStandIn.Kontrola(m, "txtIme").Text)
                    ' The moved article is deleted (MsgKraj answered yes). Typing 920009
                    ' afterwards finds nothing, which shows the old code is gone.
                    Pritisni(m, "cmdBrisi")
                    Vnesi(m, "txtSifra", "920009")
                    Iminja.Add(SqlStandIn.Kontrola(m, "txtIme").Text)
                    m.Close()
                End Sub,
                Sub(d)
                    If TypeOf d Is WTrgP.Izbor Then
                        Dim Polinja As New List(Of Control)
                        ' Sobiraj walks the controls depth first and collects every TextBox in
                        ' Controls order. It calls itself through the variable it is assigned to.
                        Dim Sobiraj As Action(Of Control) = Sub(c)
                                                                 If TypeOf c Is TextBox Then Polinja.Add(c)
                                                                 For Each v As Control In c.Controls : Sobiraj(v) : Next
                                                             End Sub
                        Sobiraj(d)
                        ' The first text box holds the offered code, "-920009", which is recorded
                        ' before being overwritten with 920010.
                        Predlog = Polinja(0).Text
                        Polinja(0).Text = "920010"
                        ' Setting DialogResult closes the modal dialog with Yes, as confirming it
                        ' would.
                        d.DialogResult = DialogResult.Yes
                    ElseIf TypeOf d Is WTrgP.MsgKraj Then
                        Pritisni(d, "KopceDA")
                    ElseIf TypeOf d IsNot WTrgP.MeniKvadr Then
                        Poraki.Add(SqlStandIn.TekstNaPoraka(d))
                    End If
                End Sub)
        Finally
            Konfig("altsifime_prvekr", "N") : Konfig("itidali", "N")
        End Try
        ' Here Poraki must hold exactly one message, the success text "Uspesno prefleno na
        ' 920010".
        Assert.Equal({"Uspesno prefleno na 920010"}, Poraki.Select(Function(p) p.Trim()).ToArray())
        Assert.Equal("-920009", Predlog)
        Assert.Equal({"Kaskaval 92", ""}, Iminja.ToArray())
        ' The move is logged as sp_Delta_SifArt with the old and new codes.
        Assert.Contains("EXEC sp_Delta_SifArt @sifra_art_Star='920009', @sifra_art_Nov='920010'", Sql.Log())
    End Sub

    <Fact>
    Public Sub PregledNaSifrarnikGiListaSiteSifri()
        ' a-rasa's Pregled lists every stored breed: the lookup's procedure gets no code then.
        Dim Lista As String() = Nothing
        VoMaska("a-rasa", Sub(m)
                              ' Pregled is pressed with no code typed, so the list holds every
                              ' stored breed.
                              Pritisni(m, "cmdPreg")
                              Lista = RedoviNaPregled("Sif_Rasa", "ImeRasa")
                          End Sub)
        ' Contains checks for one whole element of the array, the row "1|Holstajn".
        Assert.Contains("1|Holstajn", Lista)
    End Sub
    <Fact>
    Public Sub KomintentSoObjektiSeBriseSoNiv()
        ' With Konfig dm5 D (a-konfigizm), a-komint deletes client 004401 together with its two
        ' objects; typed again, the code finds no client.
        Dim Iminja As New List(Of String)
        Dim Konfig = Sub(Vrednost As String)
                         Sql.VoEkran(Of WTrgP.ObrKonfigIzm)(Poraki, SqlStandIn.Meni("a-konfigizm"),
                             Sub(k)
                                 ' The same a-konfigizm sequence as in the other flag tests, here
                                 ' for dm5.
                                 Vnesi(k, "txtPole", "dm5") : Vnesi(k, "txtGolemina", "1") : Vnesi(k, "txtVrednost", Vrednost) : Vnesi(k, "txtAkcija", "D")
                                 Pritisni(k, "cmdObrabotka")
                             End Sub)
                     End Sub
        Konfig("D")
        Try
            VoMaska("a-komint", Sub(m)
                                    ' Seed client 004401 has two objects. Its name is read before
                                    ' the delete.
                                    Vnesi(m, "txtSifra", "004401")
                                    Iminja.Add(SqlStandIn.Kontrola(m, "txtIme").Text.Trim())
                                    ' The delete question is answered yes by VoMaska.
                                    Pritisni(m, "cmdBrisi")
                                    Vnesi(m, "txtSifra", "004401")
                                    Iminja.Add(SqlStandIn.Kontrola(m, "txtIme").Text.Trim())
                                End Sub)
        Finally
            Konfig("N")
        End Try
        Assert.Empty(Poraki)
        Assert.Equal({"Kupuvac 44", ""}, Iminja.ToArray())
        ' The client's objects are deleted through SP_BrisiKObjektI_Za_Kup with the client's code.
        Assert.Contains("EXEC SP_BrisiKObjektI_Za_Kup @Sifra_Kup='004401'", Sql.Log())
    End Sub
    <Fact>
    Public Sub ArtiklSoForsiraniBoiDobivaOsnovnaPodsifra()
        ' With Konfig daliboivel D and avt_form_katpodsifra D (a-konfigizm), a-katart saves shirt
        ' 440001 with forced colours: the shirt gets its default sub-code, without a message.
        Dim Konfig = Sub(Pole As String, Vrednost As String)
                         Sql.VoEkran(Of WTrgP.ObrKonfigIzm)(Poraki, SqlStandIn.Meni("a-konfigizm"),
                             Sub(k)
                                 ' The same a-konfigizm sequence as in the other flag tests, here
                                 ' for daliboivel and avt_form_katpodsifra.
                                 Vnesi(k, "txtPole", Pole) : Vnesi(k, "txtGolemina", "1") : Vnesi(k, "txtVrednost", Vrednost) : Vnesi(k, "txtAkcija", "D")
                                 Pritisni(k, "cmdObrabotka")
                             End Sub)
                     End Sub
        Dim Boja As String = Nothing
        Konfig("daliboivel", "D") : Konfig("avt_form_katpodsifra", "D")
        Try
            VoMaska("a-katart", Sub(m)
                                    Vnesi(m, "txtSifra", "440001")
                                    ' The forced-colour field is on another tab. The same parent
                                    ' walk as in the other tests selects that tab.
                                    Dim Strana As Control = SqlStandIn.Kontrola(m, "txtForsBoja").Parent
                                    While Strana IsNot Nothing AndAlso Not TypeOf Strana Is TabPage : Strana = Strana.Parent : End While
                                    If Strana IsNot Nothing Then CType(Strana.Parent, TabControl).SelectedTab = CType(Strana, TabPage)
                                    Application.DoEvents()
                                    Vnesi(m, "txtForsBoja", "D")
                                    Pritisni(m, "cmdPotv")
                                    Vnesi(m, "txtSifra", "440001")
                                    ' After the reload, the forced-colour flag must read back as
                                    ' D.
                                    Boja = SqlStandIn.Kontrola(m, "txtForsBoja").Text.Trim()
                                End Sub)
        Finally
            Konfig("daliboivel", "N") : Konfig("avt_form_katpodsifra", "N")
        End Try
        Assert.Empty(Poraki)
        Assert.Equal("D", Boja)
        ' The save must call sp_ZacuvajIzmeniDefKatPodSifra for 440001. Together with the empty
        ' Poraki, this shows the default sub-code was made without any message.
        Assert.Contains("EXEC sp_ZacuvajIzmeniDefKatPodSifra @Sifra_Art='440001'", Sql.Log())
    End Sub

End Class
