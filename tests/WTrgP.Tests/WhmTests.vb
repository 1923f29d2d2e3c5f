' Drives warehouse screens opened from menu codes through the SqlStandIn fixture and checks the
' results against the screens, the report windows and SqlStandIn's log. Vnesi types a value into a
' field and tabs out of it, Klikni presses a button, and VnesiRed writes grid cells one at a time.
' Most tests save a record, load the same key again, and compare the grid rows read by Redovi or
' StavkiPromena. Pregled wraps the review screens that open an IzvPreglOpst grid. Tests that pass
' a form handler collect message texts in their own Poraka list, and Poraki must stay empty. Tests
' that change Konfig through Izvrsi reset it in Finally.
Imports System.Data
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The warehouse (WHM), second part: the code tables of a-whmmagdef (packing types,
''' operators, location groups, operators' warehouse rights, barcodes per packing), the warehouse
''' documents and their reviews, and the label screens, driven from the menu.
''' </summary>
<Collection("WTrgP")>
Public Class WhmTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
        ' The pointer is moved to the screen's top-left corner on the UI side, so each test starts
        ' with it in the same place.
        Sql.VoUi(Sub() Cursor.Position = Drawing.Point.Empty)
    End Sub

    ''' <summary>Types Tekst into a field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        ' Focus is given first, so that the later move has a field to leave and its Leave and
        ' Validated handlers run.
        Pole.Focus()
        Pole.Text = Tekst
        ' The arguments (forward, tab stops only, nested, wrap) move focus as the Tab key does;
        ' without this the typed text would never be validated.
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    Private Shared Sub Klikni(ByVal Ekran As Form, ByVal Ime As String)
        CType(SqlStandIn.Kontrola(Ekran, Ime), Button).PerformClick()
    End Sub

    ''' <summary>
    ''' Counts the log lines that contain Tekst, for statements that must run an exact number of
    ''' times rather than just appear; the log is split on line feeds.
    ''' </summary>
    Private Shared Function LogRedovi(ByVal Log As String, ByVal Tekst As String) As Integer
        Return Log.Split({vbLf}, StringSplitOptions.None).Count(Function(l) l.Contains(Tekst))
    End Function

    <Fact>
    Public Sub TipPakuvanjeSeZacuvuvaIPovtornoOtvora()
        Dim Vrednost As String = Nothing
        Sql.VoEkran(Of WTrgP.MaskTipKatPakuv)(Poraki, SqlStandIn.Meni("a-tippakuv"),
            Sub(m)
                Vnesi(m, "txtSifra", "5")
                ' Without a name the save is refused with the program's message.
                Klikni(m, "cmdPotv")
                Vnesi(m, "txtIme", "Paleta")
                Vnesi(m, "txtSifra_Pak", "1")
                Klikni(m, "cmdPotv")
                Vnesi(m, "txtSifra", "5")
                ' Typing key 5 again reloads the saved record, so Vrednost reflects what was
                ' stored and not what was typed.
                Vrednost = SqlStandIn.Kontrola(m, "txtIme").Text & "|" & SqlStandIn.Kontrola(m, "txtSifra_Pak").Text
            End Sub)
        ' The static field resTek is read by reflection and called late-bound with CallByName, so
        ' the expected message is built from the same resource strings the screen uses.
        Dim Res As Object = SqlStandIn.ModPrv.GetField("resTek").GetValue(Nothing)
        ' Exactly one message is expected, the one from the refused first save; the second save
        ' must raise none.
        Assert.Equal({String.Concat({"nevneseno", "pole", "m-ImeTar"}.Select(Function(k) CStr(CallByName(Res, "GetStrRob", CallType.Method, k))))}, Poraki.Select(Function(p) p.Trim()).ToArray())
        Assert.Equal("Paleta|1", Vrednost)
        ' A count of one shows that the accepted save ran exactly once.
        Assert.Equal(1, LogRedovi(Sql.Log(), "EXEC SP_ZacuvajTipKatPakuv @Sifra_KatPak='5', @ImeKatPak='Paleta', @Sifra_Pak=1"))
    End Sub

    <Fact>
    Public Sub OperatorSeZacuvuvaIPovtornoOtvora()
        Dim Vrednost As String = Nothing
        Sql.VoEkran(Of WTrgP.MaskOperatori)(Poraki, SqlStandIn.Meni("a-operatori"),
            Sub(m)
                Vnesi(m, "txtSifra", "7")
                Vnesi(m, "txtIme", "Magacioner Sedum")
                Vnesi(m, "txtLogin_Ime", "magacin7")
                Vnesi(m, "txtSifra_Oe", "1")
                ' Without a password the save is refused with the program's message.
                Klikni(m, "cmdPotv")
                Vnesi(m, "txtLozinka", "sedum")
                Klikni(m, "cmdPotv")
                Vnesi(m, "txtSifra", "7")
                Vrednost = String.Join("|", {"txtIme", "txtLogin_Ime", "txtSifra_Oe", "txtAktiven"}.Select(Function(k) SqlStandIn.Kontrola(m, k).Text))
            End Sub)
        Dim Res As Object = SqlStandIn.ModPrv.GetField("resTek").GetValue(Nothing)
        ' This screen's message is built with GetString rather than GetStrRob, from its own three
        ' keys.
        Assert.Equal({String.Concat({"nevneseno", "pole", "m-lozinka"}.Select(Function(k) CStr(CallByName(Res, "GetString", CallType.Method, k))))}, Poraki.Select(Function(p) p.Trim()).ToArray())
        ' txtAktiven is never typed, yet it must read D after the reload.
        Assert.Equal("Magacioner Sedum|magacin7|1|D", Vrednost)
        Assert.Contains("EXEC sp_ZacuvajOperatori @Sifra_Oper='7', @Ime_Oper='Magacioner Sedum', @Lozinka='sedum', @Login_Ime='magacin7', @Sifra_Oe='1'", Sql.Log())
        ' The login name is also checked against existing logins when the record is saved.
        Assert.Contains("EXEC rk_ProveriDaliPostoilogin @Login_Ime='magacin7'", Sql.Log())
    End Sub

    ''' <summary>Types a grid row cell by cell as a user does, then moves up to the first row.</summary>
    Private Shared Sub VnesiRed(ByVal Ekran As Form, ByVal Mreza As String, ByVal Red As Integer, ByVal Koloni As String(), ByVal Polinja As String(), ByVal Vrednosti As String())
        ' Koloni, Polinja and Vrednosti are matched by index; the loop runs over Koloni, so the
        ' other two arrays must be at least as long.
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, Mreza), WTrgP.NasLstEd)
        For i As Integer = 0 To Koloni.Length - 1
            ' OdiNaRedicaKolona puts the grid's cursor on the cell, and the matching editor field
            ' then receives the value, as when a user types into that cell.
            Lista.OdiNaRedicaKolona(Red, Koloni(i))
            SqlStandIn.Kontrola(Ekran, Polinja(i)).Text = Vrednosti(i)
        Next
        ' Moving back to row 1 is what stores a row typed lower down; when Red is 1 this move
        ' stays on the same row, so callers then move to row 2 themselves to store it.
        Lista.OdiNaRedicaKolona(1, Koloni(0))
    End Sub

    ''' <summary>The grid's rows as "col1|col2|..." of the given columns.</summary>
    Private Shared Function Redovi(ByVal Ekran As Form, ByVal Mreza As String, ByVal ParamArray Koloni As String()) As String()
        Dim Lista = CType(SqlStandIn.Kontrola(Ekran, Mreza), WTrgP.NasLstEd)
        ' Grid rows are numbered from 1; a row whose columns are all empty joins to pipes only
        ' (e.g. "||") and is dropped, which removes the trailing empty row.
        Return Enumerable.Range(1, Lista.Items.Count).Select(Function(r) String.Join("|", Koloni.Select(Function(k) Lista.Pole(k, r)))).
            Where(Function(s) s.Trim("|"c) <> "").ToArray()
    End Function

    <Fact>
    Public Sub GrupaNaLokaciiSeZacuvuvaIPovtornoOtvora()
        Dim Posle As String() = Nothing
        Sql.VoEkran(Of WTrgP.MaskWhmLokacGrupi)(Poraki, SqlStandIn.Meni("a-whmlokacgrupi"),
            Sub(m)
                Vnesi(m, "txtOrgEd", "1")
                Vnesi(m, "txtGr", "001")
                ' The row is stored into the grid as the cursor leaves it for the next, empty row (Enter after the last cell).
                VnesiRed(m, "lstSostav", 1, {"lokcid", "prioritet"}, {"txtLokacID", "txtPrioritet"}, {"A-02", "1"})
                CType(SqlStandIn.Kontrola(m, "lstSostav"), WTrgP.NasLstEd).DodajRedica()
                CType(SqlStandIn.Kontrola(m, "lstSostav"), WTrgP.NasLstEd).OdiNaRedicaKolona(2, "lokcid")
                Klikni(m, "cmdPotv")
                Vnesi(m, "txtOrgEd", "1")
                Vnesi(m, "txtGr", "001")
                ' Typing the same unit and group again reloads the group, so Posle shows the
                ' stored composition.
                Posle = Redovi(m, "lstSostav", "lokcid", "ime", "prioritet")
            End Sub)
        Assert.Empty(Poraki)
        ' The location's name comes from the unit's locations.
        Assert.Equal({"A-02|Regal A polica 2|1"}, Posle)
        Assert.Contains("EXEC SP_ZacuvajWhmLokacGrupi @Sifra_Oe='1', @Sifra_Gr='001', @Lokac_ID='A-02', @Prioritet='1'", Sql.Log())
    End Sub

    <Fact>
    Public Sub BrisenjeNaGrupaGiOstavaDrugiteGrupiNaEdinicata()
        Dim Posle As String() = Nothing
        ' Here T is Form, so the handler sees every form that opens; the screen is opened directly
        ' with MeniAkt so that the same form m serves all the steps.
        Sql.VoEkran(Of Form)(Poraki, Sub()
                                         Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-whmlokacgrupi", "", "", "", Nothing, Nothing)
                                         ' Groups 945 and 990 of unit 1 get a location each; deleting 945 leaves 990 as it was.
                                         For Each Gr As String In {"945", "990"}
                                             Vnesi(m, "txtOrgEd", "1")
                                             Vnesi(m, "txtGr", Gr)
                                             VnesiRed(m, "lstSostav", 1, {"lokcid", "prioritet"}, {"txtLokacID", "txtPrioritet"}, {"A-02", "1"})
                                             CType(SqlStandIn.Kontrola(m, "lstSostav"), WTrgP.NasLstEd).DodajRedica()
                                             CType(SqlStandIn.Kontrola(m, "lstSostav"), WTrgP.NasLstEd).OdiNaRedicaKolona(2, "lokcid")
                                             Klikni(m, "cmdPotv")
                                         Next
                                         Vnesi(m, "txtOrgEd", "1")
                                         Vnesi(m, "txtGr", "945")
                                         Klikni(m, "cmdBrisi")
                                         Vnesi(m, "txtOrgEd", "1")
                                         Vnesi(m, "txtGr", "990")
                                         Posle = Redovi(m, "lstSostav", "lokcid", "prioritet")
                                         m.Close()
                                     End Sub, Sub(f)
                                                  ' The program asks before it deletes: answered yes.
                                                  If TypeOf f Is WTrgP.MsgKraj Then CType(SqlStandIn.Kontrola(f, "KopceDA"), Button).PerformClick() : Return
                                                  ' MeniKvadr is left alone rather than counted as a
                                                  ' message.
                                                  If TypeOf f Is WTrgP.MeniKvadr Then Return
                                                  ' Any other form is an unexpected message: its text
                                                  ' goes into Poraki, which fails the final
                                                  ' Assert.Empty, and the form is closed so the test
                                                  ' can go on.
                                                  Poraki.Add(SqlStandIn.TekstNaPoraka(f))
                                                  f.Close()
                                              End Sub)
        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_BrisiWhmLokacGrupi @Sifra_Oe='1', @Sifra_Gr='945'", Sql.Log())
        ' Group 990 still has its row after 945 was deleted.
        Assert.Equal({"A-02|1"}, Posle)
    End Sub

    <Fact>
    Public Sub PravataNaOperatorVoMagacinSeZacuvuvaat()
        Dim Pred As String() = Nothing, Posle As String() = Nothing
        Sql.VoEkran(Of WTrgP.MaskWHMPrivOper)(Poraki, SqlStandIn.Meni("a-whm_priv_oper"),
            Sub(m)
                Vnesi(m, "txtSifOper", "1")
                Vnesi(m, "txtSifOrg", "1")
                ' Read before any change: the three rights rows exist with no value in moze.
                Pred = Redovi(m, "lstPrivil", "ime", "moze")
                ' The right to receive goods is given; moving up to the first row stores the row.
                VnesiRed(m, "lstPrivil", 2, {"moze", "opc1"}, {"txtMoze", "txtOpc1"}, {"D", "A"})
                Klikni(m, "cmdPotv")
                Vnesi(m, "txtSifOper", "1")
                Vnesi(m, "txtSifOrg", "1")
                Posle = Redovi(m, "lstPrivil", "ime", "moze", "opc1")
            End Sub)
        Assert.Empty(Poraki)
        Assert.Equal({"IZDAVANJE|", "PRIEM|", "PROMENA LOKACIJA|"}, Pred)
        ' Only the PRIEM row gains values; the other two rows stay empty.
        Assert.Equal({"IZDAVANJE||", "PRIEM|D|A", "PROMENA LOKACIJA||"}, Posle)
        Assert.Contains("EXEC SP_ZacuvajWHMPrivOper @Sifra_Oe_WHM='1', @Sifra_Oper='1', @ImePrivilWHM='PRIEM', @Moze_Vlez='D', @Opc_Spec1='A'", Sql.Log())
    End Sub

    <Fact>
    Public Sub BarkodoviPoPakuvanjeSeZacuvuvaatIDvaIstiSeOdbivaat()
        Dim Pred As String() = Nothing, Posle As String() = Nothing
        Sql.VoEkran(Of WTrgP.MaskABarPak)(Poraki, SqlStandIn.Meni("a-barpak"),
            Sub(m)
                Vnesi(m, "txtSifra_Art", "001002")
                Pred = Redovi(m, "lstStavki", "barkod", "sifpak", "ime", "zakolic")
                ' The same column and field arrays serve both attempts at typing row 2.
                Dim Koloni As String() = {"barkod", "sifpak", "zakolic", "opis"}, Polinja As String() = {"txtBarKOd", "txtKatPak", "txtZaKolic", "txtOpis"}
                ' The box's barcode typed again: the save is refused with the program's message.
                VnesiRed(m, "lstStavki", 2, Koloni, Polinja, {"15310000000026", "1", "20", "Kutija 20"})
                Klikni(m, "cmdPotv")
                ' The refused row is still in the grid, so row 2 is simply overwritten with a new
                ' barcode and saved again.
                VnesiRed(m, "lstStavki", 2, Koloni, Polinja, {"25310000000023", "1", "20", "Kutija 20"})
                Klikni(m, "cmdPotv")
                Vnesi(m, "txtSifra_Art", "001002")
                Posle = Redovi(m, "lstStavki", "barkod", "ime", "zakolic", "opis")
            End Sub)
        ' Only the duplicate message is expected, so the second save went through.
        Assert.Equal({"Ima dva isti barkodovi 15310000000026"}, Poraki.Select(Function(p) p.Trim()).ToArray())
        Assert.Equal({"15310000000026|1|Kutija|10"}, Pred)
        ' The name column shows Kutija, coming from packing 1, and the second row holds the new
        ' barcode.
        Assert.Equal({"15310000000026|Kutija|10|Kutija 10", "25310000000023|Kutija|20|Kutija 20"}, Posle)
        Assert.Contains("EXEC SP_ZacuvajABarPak @Sifra_Art='001002', @Nom='25310000000023'", Sql.Log())
    End Sub

    ''' <summary>Runs a review screen on the grid ("Ekran") with the fields typed in order: its report's rows, the columns joined.</summary>
    Private Function Pregled(Of T As Form)(ByVal Kod As String, ByVal Polinja As String(), ByVal Vrednosti As String(), ParamArray Koloni As String()) As String()
        ' Filled inside the lambda and returned after VoEkran finishes.
        Dim Redovi As String() = Nothing
        Sql.VoEkran(Of T)(Poraki, SqlStandIn.Meni(Kod),
            Sub(p)
                For i As Integer = 0 To Polinja.Length - 1
                    Dim Pole As Control = SqlStandIn.Kontrola(p, Polinja(i))
                    If TypeOf Pole Is CheckBox Then
                        ' A check box is ticked for "D" and cleared for any other value.
                        CType(Pole, CheckBox).Checked = (Vrednosti(i) = "D")
                        Continue For
                    End If
                    ' A date field (given as yyyy-MM-dd) takes the focus, gets the date, and is left.
                    If TypeOf Pole Is WTrgP.DatumTextBox Then
                        Pole.Focus()
                        CType(Pole, WTrgP.DatumTextBox).Value = Date.ParseExact(Vrednosti(i), "yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture)
                        p.SelectNextControl(Pole, True, True, True, True)
                        Continue For
                    End If
                    Vnesi(p, Polinja(i), Vrednosti(i))
                Next
                ' btnEkran makes the result open in an IzvPreglOpst with the DataGrid dgIzv, which
                ' is read below; btnPreview opens a report viewer instead.
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Klikni(p, "cmdPrikazi")
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                ' The rows are read from the grid's bound list through its CurrencyManager. The
                ' columns are joined with spaces and ".0000" is removed, so 10.0000 compares as
                ' 10. Blank rows are dropped, as are rows whose first column is empty, because
                ' those start with a space; empty middle columns keep their spaces, e.g. "2 001001
                ' 6   6" at the scan-list test.
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                    Select(Function(r) String.Join(" ", Koloni.Select(Function(k) Convert.ToString(r(k)).Replace(".0000", "")))).
                    Where(Function(r) r.Trim() <> "" AndAlso Not r.StartsWith(" ")).ToArray()
                ' Closed so that the next Single lookup finds only a new window.
                Izv.Close()
            End Sub)
        Return Redovi
    End Function

    <Fact>
    Public Sub PregledNaBarkodoviPoPakuvanje()
        Dim Redovi As String() = Pregled(Of WTrgP.PodgABarPak)("a-pregl-abarpak", {"txtArtOd", "txtArtDo"}, {"001001", "001002"}, "Sifra_Art", "Nom", "ImeKatPak", "ZaKolic")
        Assert.Empty(Poraki)
        Assert.Contains("001002 15310000000026 Kutija 10", Redovi)
        Assert.Contains("EXEC sp_Pregl_ABarPak @Sifra_Art_Od='001001', @Sifra_Art_Do='001002'", Sql.Log())
    End Sub

    <Fact>
    Public Sub MagacinskiDokumentGiPokazuvaStavkiteBezTipSeOdbiva()
        Dim Redovi As String() = Nothing, Poraka As New List(Of String)
        ' The handler records the text of each MsgOpst into Poraka instead of Poraki.
        Sql.VoEkran(Of WTrgP.MsgOpst)(Poraki,
            Sub()
                Dim p As Form = WTrgP.MeniAktSite.MeniAkt("a-mag_priemizlez", "", "", "", Nothing, Nothing)
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Vnesi(p, "txtOrgEd", "1")
                Vnesi(p, "txtBrDok", "1")
                ' Without the document type the program asks for it.
                Klikni(p, "cmdPrikazi")
                Vnesi(p, "txtSifraDok", "20")
                Klikni(p, "cmdPrikazi")
                ' Only the second click opens a report, so Single holds.
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                ' Rows without an article code are skipped before the four columns are joined.
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                    Where(Function(r) Convert.ToString(r("Sifra_Art")) <> "").
                    Select(Function(r) String.Join(" ", {"Sifra_Art", "LotBr", "Lokacija", "Kolic"}.Select(Function(k) Convert.ToString(r(k)).Replace(".0000", "")))).ToArray()
                Izv.Close()
                p.Close()
            End Sub, Sub(m) Poraka.Add(m.Poraka))
        Assert.Empty(Poraki)
        ' One message only, so the second click with the type filled in passed.
        Assert.Equal({WTrgP.ResNasi.ResPorDaj().GetStrRob("VnTipDok")}, Poraka)
        ' Unit 1's receipt 20/1 put its sugar on the two locations.
        Assert.Equal({"001002 L-2611 A-01 60", "001002 L-2611 A-02 40"}, Redovi)
        Assert.Contains("EXEC sp_PodigniMagStavr_Oe_Dok_Broj @Sifra_OE=1, @Broj_Dok=1, @Sifra_Dok=20", Sql.Log())
    End Sub

    <Fact>
    Public Sub DokumentZaPromenaNaLokacijaGiPokazuvaStavkite()
        ' The fields are typed in the order given, so the unit and type are set before the number
        ' is left.
        Dim Redovi As String() = Pregled(Of WTrgP.PodgWHM)("a-mag_promlokstatus", {"txtOrgEd", "txtSifraDok", "txtBrDok"}, {"41", "860", "1"}, "Sifra_Art", "LotBr", "Lokacija", "Kolic")
        Assert.Empty(Poraki)
        ' Unit 41's change 860/1 took 10 l off M-01 and put them on M-02.
        Assert.Equal({"002001 L-4101 M-01 -10", "002001 L-4101 M-02 10"}, Redovi)
        Assert.Contains("EXEC sp_PodigniMagStavr_Oe_Dok_Broj @Sifra_OE=41, @Broj_Dok=1, @Sifra_Dok=860", Sql.Log())
    End Sub

    ''' <summary>The rows of ObrPromStatusWHM's grid: location, lot, quantity, status.</summary>
    Private Shared Function StavkiPromena(ByVal e As Form) As String()
        ' Decimal quantities read as "20.0000" become "20" here.
        Return Redovi(e, "lstStavki", "lokacID", "lot", "kolic", "sts").Select(Function(r) r.Replace(".0000", "")).ToArray()
    End Function

    <Fact>
    Public Sub PromenaNaLokacijaFormiraDokument()
        Dim Pred As String() = Nothing, Posle As String() = Nothing, Poraka As New List(Of String)
        ' Each message is recorded as its two text parts joined together.
        Sql.VoEkran(Of WTrgP.MsgKopce)(Poraki,
            Sub()
                Dim e As Form = WTrgP.MeniAktSite.MeniAkt("a-magpromlokac", "", "", "", Nothing, Nothing)
                Vnesi(e, "txtSifOe", "41")
                ' Without an article the program asks for one.
                Klikni(e, "cmdPrikazi")
                Vnesi(e, "txtSifArt", "002001")
                Vnesi(e, "txtLokac", "M-01")
                Klikni(e, "cmdPrikazi")
                Pred = StavkiPromena(e)
                ' 5 l of the lot go to M-02; moving on to the next row stores the row.
                VnesiRed(e, "lstStavki", 1, {"kolicnov", "lokac"}, {"txtKolicNov", "txtPloviLokac"}, {"5", "M-02"})
                ' Moving to row 2 stores row 1 with the new quantity and location.
                CType(SqlStandIn.Kontrola(e, "lstStavki"), WTrgP.NasLstEd).OdiNaRedicaKolona(2, "kolicnov")
                Klikni(e, "cmdObrabotka")
                Vnesi(e, "txtSifOe", "41")
                Vnesi(e, "txtSifArt", "002001")
                Vnesi(e, "txtLokac", "M-01")
                ' Showing the same article and location again reads the rows after the move.
                Klikni(e, "cmdPrikazi")
                Posle = StavkiPromena(e)
                e.Close()
            End Sub, Sub(m) Poraka.Add(m.Poraka & m.Poraka2))
        Assert.Empty(Poraki)
        ' Two messages: the missing article, then the formed document.
        Assert.Equal(2, Poraka.Count)
        Assert.Contains("Vnesete Artikal", Poraka(0))
        Assert.Contains("Formiran e Dokument 41-860\", Poraka(1))
        Assert.Equal({"M-01|L-4101|20|1"}, Pred)
        ' 20 on M-01 less the 5 moved gives 15.
        Assert.Equal({"M-01|L-4101|15|1"}, Posle)
        Assert.Contains("@Sifra_art='002001', @Kolic=-5", Sql.Log())
    End Sub

    <Fact>
    Public Sub PromenaNaLokacijaBezKolicinaNeFormiraDokument()
        ' The log's length before the test, so the check below looks only at what this test wrote.
        Dim Poraka As New List(Of String), Pocetok As Integer = Sql.Log().Length
        Sql.VoEkran(Of WTrgP.MsgKopce)(Poraki,
            Sub()
                Dim e As Form = WTrgP.MeniAktSite.MeniAkt("a-magpromlokac", "", "", "", Nothing, Nothing)
                Vnesi(e, "txtSifOe", "41")
                Vnesi(e, "txtSifArt", "002001")
                Vnesi(e, "txtLokac", "M-01")
                Klikni(e, "cmdPrikazi")
                ' The row gets a new location, but its new quantity is left at zero.
                VnesiRed(e, "lstStavki", 1, {"lokac"}, {"txtPloviLokac"}, {"M-02"})
                CType(SqlStandIn.Kontrola(e, "lstStavki"), WTrgP.NasLstEd).OdiNaRedicaKolona(2, "kolicnov")
                Klikni(e, "cmdObrabotka")
                e.Close()
            End Sub, Sub(m) Poraka.Add(m.Poraka & m.Poraka2))
        Assert.Empty(Poraki)
        ' Nothing moves, so no (empty) document is formed.
        Assert.Empty(Poraka)
        Assert.DoesNotContain("sp_ZacuvajDokr", Sql.Log().Substring(Pocetok))
    End Sub

    <Fact>
    Public Sub PromenaNaStatusFormiraDokument()
        Dim Pred As String() = Nothing, Posle As String() = Nothing, Poraka As New List(Of String), Karantin As String() = Nothing
        Sql.VoEkran(Of WTrgP.MsgKopce)(Poraki,
            Sub()
                Dim e As Form = WTrgP.MeniAktSite.MeniAkt("a-magpromstatus", "", "", "", Nothing, Nothing)
                ' Three passes: the first reads the status 1 rows and processes the change, the
                ' second reads status 1 again, and the third reads status 3.
                For Each Status As String In {"1", "1", "3"}
                    Vnesi(e, "txtSifOe", "41")
                    Vnesi(e, "txtSifArt", "002001")
                    Vnesi(e, "txtStatus", Status)
                    Klikni(e, "cmdPrikazi")
                    If Pred Is Nothing Then
                        Pred = StavkiPromena(e)
                        ' 4 l on M-02 go into quarantine (status 3); the next row stores the row.
                        Dim Red As Integer = Array.FindIndex(Pred, Function(r) r.StartsWith("M-02|")) + 1
                        VnesiRed(e, "lstStavki", Red, {"kolicnov", "sts"}, {"txtKolicNov", "txtPloviKatSts"}, {"4", "3"})
                        ' Moving one row past the last listed row stores the edited row.
                        CType(SqlStandIn.Kontrola(e, "lstStavki"), WTrgP.NasLstEd).OdiNaRedicaKolona(Pred.Length + 1, "kolicnov")
                        Klikni(e, "cmdObrabotka")
                    ElseIf Posle Is Nothing Then
                        Posle = StavkiPromena(e)
                    Else
                        Karantin = StavkiPromena(e)
                    End If
                Next
                e.Close()
            End Sub, Sub(m) Poraka.Add(m.Poraka & m.Poraka2))
        Assert.Empty(Poraki)
        Assert.Contains("Formiran e Dokument 41-860\", Poraka.Single())
        ' Takes the quantity (third column) of the single M-02 row as a decimal.
        Dim M02 = Function(Redovi As String()) CDec(Redovi.Single(Function(r) r.StartsWith("M-02|")).Split("|"c)(2))
        ' Status 1 on M-02 must drop by exactly the 4 moved, whatever the starting amount.
        Assert.Equal(M02(Pred) - 4, M02(Posle))
        ' Under status 3, M-02 shows only the 4 quarantined.
        Assert.Equal({"M-02|L-4101|4|3"}, Karantin)
    End Sub

    <Fact>
    Public Sub KriticnaZalihaVoPikingZonata()
        Dim Redovi As String() = Pregled(Of WTrgP.PodgWHM)("a-wms-kritzal", {"txtOrgEd"}, {"41"}, "Lokac_ID", "Sifra_Art", "Paketi", "Kolic")
        Assert.Empty(Poraki)
        ' Unit 41's picking location M-02 holds one box of juice, fewer than the 10 asked for.
        Assert.Single(Redovi, Function(r) r.StartsWith("M-02 002001 "))
        Assert.DoesNotContain(Redovi, Function(r) r.StartsWith("M-01"))
        Assert.Contains("EXEC sp_WHM_Kontrola_Pick_Desktop @Sifra_Oe_WHM='41', @MinZalPak=10", Sql.Log())
    End Sub

    <Fact>
    Public Sub GeneriranjeNaLokaciiVoSekcija()
        Dim Poraka As New List(Of String)
        Sql.VoEkran(Of WTrgP.MsgOpst)(Poraki,
            Sub()
                Dim e As Form = WTrgP.MeniAktSite.MeniAkt("a-gener_lokacii", "", "", "", Nothing, Nothing)
                Vnesi(e, "txtOrgEd", "41")
                Vnesi(e, "txtID", "M")
                ' The second pass repeats every field with an upper level of 2, which the program
                ' accepts.
                For Each Do_Y As String In {"0", "2"}
                    ' First the levels run backwards (2 to 0): the program says so and makes nothing.
                    Vnesi(e, "txtLokX", "M")
                    Vnesi(e, "txtLokY", "1")
                    Vnesi(e, "txtLokY_Do", Do_Y)
                    Vnesi(e, "txtLokZ", "1")
                    Vnesi(e, "txtLokZ_Do", "2")
                    Vnesi(e, "txtlokac_DaliPovekeArt", "N")
                    Vnesi(e, "txtLokac_DaliPovekeLot", "D")
                    Klikni(e, "cmdObrabotka")
                Next
                e.Close()
            End Sub, Sub(m) Poraka.Add(m.Poraka))
        ' Runs after VoEkran has closed the generating screen, reading unit 41's section M.
        Dim Redovi As String() = Pregled(Of WTrgP.PodgWhmSekcii)("a-prlokacmag", {"txtOrgEd", "txtSolsalixID"}, {"41", "M"}, "Lokac_ID", "Lokac_BarKod")
        Assert.Empty(Poraki)
        ' A single message, so the second pass raised none.
        Assert.Equal({WTrgP.ResNasi.ResPorDaj().GetStrRob("Y1pomY2")}, Poraka)
        ' Two levels of two places each, beside the seeded M-01 and M-02.
        Assert.Equal({"M-01 2100000000415", "M-01-01 M-01-01", "M-01-02 M-01-02", "M-02 2100000000422", "M-02-01 M-02-01", "M-02-02 M-02-02"}, Redovi)
        ' The logged call must carry the start values and the upper level of 2 from the second
        ' pass.
        Assert.Contains("EXEC sp_WHM_GenerLokacPoSolsalix @Sifra_oe=41, @Solsalix_ID='M', @Lokac_X='M', @Poc_Y=1, @Poc_Z=1, @Poc_W=0, @Kr_Y=2", Sql.Log())
    End Sub

    <Fact>
    Public Sub BrisenjeNaDokumentBezNalog()
        Dim Poraka As New List(Of String), Tekstovi As New List(Of String)
        Sql.VoEkran(Of WTrgP.MsgOpst)(Poraki,
            Sub()
                Dim e As Form = WTrgP.MeniAktSite.MeniAkt("a-brisenje-dok", "", "", "", Nothing, Nothing)
                ' The receipt 20/1 is booked: the program refuses it. 20/2 is deleted, and a second try finds nothing.
                For Each Broj As String In {"1", "2", "2"}
                    Vnesi(e, "txtSifraOE", "41")
                    Vnesi(e, "txtSifraDok", "20")
                    Vnesi(e, "txtBrDok", Broj)
                    ' TekstPoraki is cleared before each click, so each entry holds only that
                    ' click's text.
                    SqlStandIn.Kontrola(e, "TekstPoraki").Text = ""
                    Klikni(e, "cmdObrabotka")
                    Tekstovi.Add(SqlStandIn.Kontrola(e, "TekstPoraki").Text)
                Next
                e.Close()
            End Sub, Sub(m) Poraka.Add(m.Poraka))
        Dim Res As Object = SqlStandIn.ModPrv.GetField("resTek").GetValue(Nothing)
        Assert.Empty(Poraki)
        ' The booked document is reported through a message box, so it adds an empty entry to
        ' Tekstovi.
        Assert.Equal({WTrgP.ResNasi.ResPorDaj().GetStrRob("dok-e-azuriran")}, Poraka)
        ' The expected texts are, in order, empty, then izbrisano, then nebrise, all built from
        ' resTek.
        Assert.Equal({"", CStr(CallByName(Res, "GetStrRob", CallType.Method, "izbrisano")), CStr(CallByName(Res, "GetStrRob", CallType.Method, "nebrise"))}, Tekstovi)
        ' The call for 20/2 is logged twice, so the second try that finds nothing still reaches
        ' the procedure.
        Assert.Equal(2, LogRedovi(Sql.Log(), "EXEC sp_BrisiDokument @Sifra_OE=41, @Sifra_Dok=20, @Broj_Dok=2"))
    End Sub

    <Fact>
    Public Sub AnalizaNaWmsDokumenti()
        ' chSite is given "D", so Pregled ticks it.
        Dim Redovi As String() = Pregled(Of WTrgP.PodgAnalWHM)("a-anal_WMSdok", {"txtOrgEdWHM", "chSite", "txtSifArt"}, {"41", "D", "002001"}, "Sifra_Dok", "Broj_Dok", "Lokacija", "Kolic")
        Assert.Empty(Poraki)
        ' Unit 41's receipt and its change from M-01 to M-02.
        Assert.Equal({"20 1 M-01 30", "860 1 M-01 -10", "860 1 M-02 10"}, Redovi.Where(Function(r) r.StartsWith("20 ") OrElse r.StartsWith("860 1 ")).ToArray())
        ' The unit filter goes out as NULL.
        Assert.Contains("EXEC sp_Anal_WMS_Dok @Sifra_OE_WHM=41, @Sifra_OE=NULL, @KoiOE=NULL, @Sifra_Art_Od='002001'", Sql.Log())
    End Sub

    <Fact>
    Public Sub SpecifikacijaNaWmsDokumenti()
        Dim Redovi As String() = Pregled(Of WTrgP.PodgAnalWHM)("a-spec_WMSdok", {"txtOrgEdWHM", "chSite"}, {"41", "D"}, "Sifra_Dok", "Sifra_Art", "Vlez", "Izlez")
        Assert.Empty(Poraki)
        ' The receipt took in 30 l of juice; a change gives out as much as it takes in.
        Assert.Contains("20 002001 30 0", Redovi)
        ' A change row passes when its third and fourth fields, Vlez and Izlez, are equal.
        Assert.Single(Redovi, Function(r) r.StartsWith("860 002001 ") AndAlso r.Split(" "c)(2) = r.Split(" "c)(3))
        Assert.Contains("EXEC sp_Specif_WMS_Dok @Sifra_OE_WHM=41", Sql.Log())
    End Sub

    <Fact>
    Public Sub AnalizaNaSkenListi()
        ' The screen's Datdok runs from 1 January of this year to today: the lists' year (2026) is typed.
        Dim Redovi As String() = Pregled(Of WTrgP.PodgWHM)("a-anal_scan_lista", {"txtOrgEd", "txtScLista", "txtOd", "txtDo"}, {"41", "2", "2026-01-01", "2026-12-31"}, "Broj_Lista", "Sifra_Art", "KolScan", "Sifra_Dok", "Broj_Dok", "Razlika")
        Assert.Empty(Poraki)
        ' List 1 went into the receipt 20/1 whole; list 2 is in no document yet.
        Assert.Equal({"1 002001 30 20 1 0", "2 001001 6   6"}, Redovi)
        Assert.Contains("EXEC sp_PreglScanListiPoDat @Sifra_Oe=41, @Tip_Lista=2", Sql.Log())
    End Sub

    <Fact>
    Public Sub StatusNaStavkiteNaDokumentSeZacuvuva()
        Dim Pred As String() = Nothing, Posle As String() = Nothing, Poraka As New List(Of String)
        Sql.VoEkran(Of WTrgP.MsgOpst)(Poraki,
            Sub()
                Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-magstatus", "", "", "", Nothing, Nothing)
                ' Unit 41 has no receipt 20/9: the program says so.
                For Each Broj As String In {"9", "3"}
                    Vnesi(m, "txtSifOE", "41")
                    Vnesi(m, "txtSifDok", "20")
                    Vnesi(m, "txtBrDok", Broj)
                Next
                Pred = Redovi(m, "lstStavki", "sifart", "lokac", "kolic", "status")
                ' The flour goes into quarantine; moving on to the next row stores the row.
                VnesiRed(m, "lstStavki", 1, {"status"}, {"txtKatStatus"}, {"3"})
                CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd).OdiNaRedicaKolona(2, "status")
                Klikni(m, "cmdPotv")
                Vnesi(m, "txtSifOE", "41")
                Vnesi(m, "txtSifDok", "20")
                Vnesi(m, "txtBrDok", "3")
                Posle = Redovi(m, "lstStavki", "sifart", "lokac", "kolic", "status")
                m.Close()
            End Sub, Sub(p) Poraka.Add(p.Poraka))
        Assert.Empty(Poraki)
        ' One message, from the missing document 20/9.
        Assert.Equal({WTrgP.ResNasi.ResPorDaj().GetStrRob("doknepost")}, Poraka)
        Assert.Equal({"001001|M-02|4|1"}, Pred.Select(Function(r) r.Replace(".0000", "")).ToArray())
        Assert.Equal({"001001|M-02|4|3"}, Posle.Select(Function(r) r.Replace(".0000", "")).ToArray())
        Assert.Contains("@Sifra_KatStatus='3'", Sql.Log())
    End Sub

    <Fact>
    Public Sub PakingListaNaDokumentot()
        Dim Redovi As String() = Nothing, Poraka As New List(Of String)
        Sql.VoEkran(Of WTrgP.MsgOpst)(Poraki,
            Sub()
                Dim p As Form = WTrgP.MeniAktSite.MeniAkt("a-pec_paklista", "", "", "", Nothing, Nothing)
                CType(SqlStandIn.Kontrola(p, "btnEkran"), RadioButton).Checked = True
                Vnesi(p, "txtOrgEd", "41")
                Vnesi(p, "txtSifraDok", "20")
                ' Unit 41 has no receipt 20/9: the program says so.
                For Each Broj As String In {"9", "1"}
                    Vnesi(p, "txtBrDok", Broj)
                    Klikni(p, "cmdPrikazi")
                Next
                ' The failed try for 20/9 opened no report, so Single finds the one from 20/1.
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Single()
                Dim Mreza As DataGrid = CType(SqlStandIn.Kontrola(Izv, "dgIzv"), DataGrid)
                Redovi = CType(Mreza.BindingContext(Mreza.DataSource, Mreza.DataMember), CurrencyManager).List.Cast(Of DataRowView)().
                    Where(Function(r) Convert.ToString(r("Sifra_Art")) <> "").
                    Select(Function(r) String.Join(" ", {"Sifra_Art", "LotBr", "Lokacija", "Paketi", "Kolic"}.Select(Function(k) Convert.ToString(r(k)).Replace(".0000", "")))).ToArray()
                Izv.Close()
                p.Close()
            End Sub, Sub(m) Poraka.Add(m.Poraka))
        Assert.Empty(Poraki)
        Assert.Equal({WTrgP.ResNasi.ResPorDaj().GetStrRob("NemaDok")}, Poraka)
        ' The receipt's 3 boxes of juice on M-01.
        Assert.Equal({"002001 L-4101 M-01 3 30"}, Redovi)
        Assert.Contains("EXEC sp_KontrolenList_Priem @Sifra_OE=41, @Broj_Dok=1, @Sifra_Dok=20", Sql.Log())
    End Sub
    ''' <summary>Runs SQL text on the stand-in, as the operator; gives the first value.</summary>
    Private Function Izvrsi(ByVal Tekst As String) As String
        ' Pooling=false gives every call its own connection, and Using closes it afterwards.
        Using v As New SqlClient.SqlConnection("Data Source=" & Sql.ImeServer & ";Initial Catalog=wtrg;User ID=operator;Password=lozinka;Pooling=false"),
              k As New SqlClient.SqlCommand(Tekst, v)
            v.Open()
            ' ExecuteScalar gives the first column of the first row; Convert.ToString turns
            ' Nothing or DBNull into an empty string.
            Return Convert.ToString(k.ExecuteScalar())
        End Using
    End Function

    <Fact>
    Public Sub DokumentOdSkenListaJaPrevzemaListata()
        ' Konfig whm (read at the login): a-magstavr, a new receipt of unit 93, "Od scan lista" lists
        ' the unit's input lists not yet taken (1 of 2.7.2027); picked, its flour and bread fill the
        ' items per article, lot and location; saved, the items are the document's and the list is
        ' marked as taken into it.
        Dim Listi As String() = Nothing, Stavki As String() = Nothing
        ' Set before the screen opens, and reset to NULL in Finally so a failing test does not
        ' leave it set.
        Izvrsi("UPDATE Konfig SET whm = 'D'")
        Try
            ' The handler receives the frmMatic picker that cmdOdScanLista opens.
            Sql.VoEkran(Of WTrgP.frmMatic)(Poraki,
                Sub()
                    Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-magstavr", "", "", "", Nothing, Nothing)
                    Vnesi(m, "txtSifOETros", "93")
                    Vnesi(m, "txtSifDok", "20")
                    SqlStandIn.Kontrola(m, "txtSifra_kup").Focus()
                    Application.DoEvents()
                    Klikni(m, "cmdOdScanLista")
                    Dim l = CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd)
                    ' Grid rows are counted with BrojNaRedici; rows with all four fields empty
                    ' join to "|||" and are dropped.
                    Stavki = Enumerable.Range(1, l.BrojNaRedici).Select(Function(r) l.Pole("sifart", r) & "|" & l.Pole("lot", r) & "|" & l.Pole("lokac", r) & "|" & l.Pole("kolic", r)).
                        Where(Function(r) r <> "|||").ToArray()
                    Klikni(m, "cmdPotv")
                    m.Close()
                End Sub,
                Sub(p)
                    Dim l = CType(SqlStandIn.Kontrola(p, "lsvMatic"), WTrgP.NasLstEd)
                    Listi = Enumerable.Range(1, l.BrojNaRedici).Select(Function(r) l.Pole("Broj_Lista", r).Trim() & "|" & l.Pole("Sifra_Oe", r).Trim() & "|" & l.Pole("Datum_Lista", r).Trim()).ToArray()
                    l.OdiNaRedicaKolona(1, "Broj_Lista")
                    ' JaviPrifateno is not public, so it is invoked by reflection on the selected
                    ' row 1 to accept the pick.
                    l.GetType().GetMethod("JaviPrifateno", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(l, Nothing)
                End Sub)
        Finally
            Izvrsi("UPDATE Konfig SET whm = NULL")
        End Try
        Assert.Empty(Poraki)
        Assert.Equal({"1|93|2027-07-02"}, Listi)
        Assert.Equal({"930002|L-9301|P-01|3", "930001|L-9302|P-02|2"}, Stavki)
        Dim Dokument As String = Izvrsi("SELECT d.Sifra_dok || '/' || d.Broj_dok || ' ' || (SELECT group_concat(m.Sifra_Art || ':' || CAST(m.Kolic AS INT)) FROM MagStavr m WHERE m.DokrID = d.DokrID) " &
                                        "FROM ScanLista l JOIN Dokr d ON d.DokrID = l.DokrID WHERE l.Sifra_Oe = 93 AND l.Tip_Lista = 2 AND l.Broj_Lista = 1")
        ' The document number can be any number, but its items must be bread 3 and flour 2, in
        ' that order.
        Assert.Matches("^20/\d+ 930002:3,930001:2$", Dokument)
    End Sub

    <Fact>
    Public Sub MagacinskiStavkiNaTipVoStavrGiZadrzuvaatCeniteNaStavkite()
        ' Konfig MagSt_VoStavr_TipD 20 (read as the screen opens): a-magstavr on unit 93's receipt
        ' 20/3 (3 bread at 32, 2 kg flour at 25), 5 bread typed on its warehouse items and saved: the
        ' document's item of bread becomes 5 at the price its item had, the flour it no longer has.
        Izvrsi("UPDATE Konfig SET MagSt_VoStavr_TipD = '20'")
        Try
            ' Every MsgKraj question is answered with KopceDA.
            Sql.VoEkran(Of WTrgP.MsgKraj)(Poraki,
                Sub()
                    Dim m As Form = WTrgP.MeniAktSite.MeniAkt("a-magstavr", "", "", "", Nothing, Nothing)
                    Vnesi(m, "txtSifOETros", "93")
                    Vnesi(m, "txtSifDok", "20")
                    Vnesi(m, "txtBrDok", "3")
                    ' Row 1 gets bread 930001 and quantity 5, then moving to row 2 stores it.
                    VnesiRed(m, "lstStavki", 1, {"sifart", "kolic"}, {"txtSifArt", "txtKolic"}, {"930001", "5"})
                    CType(SqlStandIn.Kontrola(m, "lstStavki"), WTrgP.NasLstEd).OdiNaRedicaKolona(2, "sifart")
                    Klikni(m, "cmdPotv")
                    m.Close()
                End Sub, Sub(q) CType(SqlStandIn.Kontrola(q, "KopceDA"), Button).PerformClick())
        Finally
            Izvrsi("UPDATE Konfig SET MagSt_VoStavr_TipD = NULL")
        End Try
        Assert.Empty(Poraki)
        Assert.Contains("EXEC sp_PodigniStavr_DokrIDArt @DokrID=", Sql.Log())
        ' Only bread is left on the document, at 5 pieces and the old price of 32; the flour is
        ' gone.
        Assert.Equal("930001 5 32", Izvrsi("SELECT group_concat(s.Sifra_Art || ' ' || CAST(s.Kolic AS INT) || ' ' || CAST(s.DokCena AS INT)) FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID " &
                                           "WHERE d.Sifra_oe = 93 AND d.Sifra_dok = 20 AND d.Broj_dok = 3"))
    End Sub

    <Fact>
    Public Sub MagacinskiDokumentSoCeniGiPecatiCeniteNaStavkite()
        ' a-mag_priemizlez with "Pecati ceni" ticked, unit 1's receipt 20/1 previewed: the price
        ' layout's rows carry the sugar's price from the document's item (45).
        Dim Redovi As String() = Nothing, Poraka As New List(Of String)
        Sql.VoEkran(Of WTrgP.MsgOpst)(Poraki,
            Sub()
                Dim p As Form = WTrgP.MeniAktSite.MeniAkt("a-mag_priemizlez", "", "", "", Nothing, Nothing)
                CType(SqlStandIn.Kontrola(p, "btnPreview"), RadioButton).Checked = True
                CType(SqlStandIn.Kontrola(p, "chPecCeni"), CheckBox).Checked = True
                Vnesi(p, "txtOrgEd", "1")
                Vnesi(p, "txtSifraDok", "20")
                Vnesi(p, "txtBrDok", "1")
                Klikni(p, "cmdPrikazi")
                ' Last is used rather than Single, taking the newest report window.
                Dim Izv As WTrgP.IzvPreglOpst = Application.OpenForms.OfType(Of WTrgP.IzvPreglOpst)().Last()
                Dim Pregled As CrystalDecisions.Windows.Forms.CrystalReportViewer = Izv.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().Single()
                Pregled.ShowNthPage(1)
                Dim Mreza As DataGridView = Pregled.Controls.OfType(Of DataGridView)().Single()
                ' The new-row placeholder is skipped. A missing column shows as "-", text is kept
                ' as it is, and numbers are formatted "0.##" in the invariant culture, so 45.0000
                ' becomes "45".
                Redovi = Mreza.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).
                    Select(Function(r) String.Join(" ", {"Sifra_Art", "Lokacija", "Kolic", "DokCena"}.Select(Function(k) If(Not Mreza.Columns.Contains(k), "-", If(TypeOf r.Cells(k).Value Is String, r.Cells(k).Value, Convert.ToDecimal(r.Cells(k).Value).ToString("0.##", Globalization.CultureInfo.InvariantCulture)))))).ToArray()
                Izv.Close()
                p.Close()
            End Sub, Sub(m) Poraka.Add(m.Poraka))
        Assert.Empty(Poraki)
        ' The preview must raise no message.
        Assert.Empty(Poraka)
        Assert.Equal({"001002 A-01 60 45", "001002 A-02 40 45"}, Redovi)
        Assert.Contains("EXEC sp_PodigniMagStavr_OeDokBroj_Ceni @Sifra_OE=1, @Broj_Dok=1, @Sifra_Dok=20", Sql.Log())
    End Sub

End Class
